''' <summary>
''' Parameter for sending Email via clienthook
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_EmailEngineCommandPar
    ''' <summary>
    ''' Svc_R_EmailEngineProcessData takes this structure and returns a String.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public PROGRAM_ID As String
    Public Message As R_EmailEngineMessage
    ''' <summary>
    ''' Attachments and Embeddeds list R_EmailEngineBackFile entries, which name a file by id, name,
    ''' extension and an R_EmailEngineKey rather than by a FilePath as R_EmailEngineFrontFile does.
    ''' </summary>
    Public Attachments As List(Of R_EmailEngineBackFile)
    Public Embeddeds As List(Of R_EmailEngineBackFile)
    Public CSMTP_TYPE_ID As String
End Structure

<Serializable()> _
Public Structure R_EmailEngineKey
    ''' <summary>
    ''' Holds the same three fields as R_UploadAndProcessKey, but as a separate type, so one cannot
    ''' be passed where the other is expected.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public KEY_GUID As String
End Structure

<Serializable()> _
Public Structure R_EmailEngineDataPar
    Public Key As R_EmailEngineKey
    ''' <summary>
    ''' SEQ_NO numbers the DATA piece sent under Key through Svc_R_EmailEngineLoadData.
    ''' </summary>
    Public SEQ_NO As Integer
    Public DATA As Byte()
End Structure

<Serializable()> _
Public Structure R_EmailEngineMessage
    Public EMAIL_FROM As String
    Public EMAIL_TO As String
    Public EMAIL_CC As String
    Public EMAIL_BCC As String
    Public EMAIL_SUBJECT As String
    Public EMAIL_BODY As String
    Public FLAG_HTML As Boolean
End Structure

<Serializable()> _
Public Structure R_EmailEngineBackFile
    Public FileId As String
    Public FileName As String
    Public FileExtension As String
    Public Key As R_EmailEngineKey
End Structure
