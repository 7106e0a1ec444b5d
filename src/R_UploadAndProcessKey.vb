''' <summary>
''' Key parameter
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_UploadAndProcessKey
    ''' <summary>
    ''' Upload, command, monitoring and error lookups all share this key. R_EmailEngineKey has the
    ''' same shape but is a separate type.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public KEY_GUID As String
End Structure
