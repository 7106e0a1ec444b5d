''' <summary>
''' Parameter for uploading
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_UploadData
    ''' <summary>
    ''' The same structure is sent to both Svc_R_UploadData and Svc_R_DeleteUpload.
    ''' </summary>
    Public Key As R_UploadAndProcessKey
    Public SEQ_NO As Integer
    Public DATA As Byte()
End Structure
