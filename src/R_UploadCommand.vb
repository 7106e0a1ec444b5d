''' <summary>
''' parameter process data 
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_UploadCommand
    Public Key As R_UploadAndProcessKey
    Public File As R_File
    ''' <summary>
    ''' If this is left unset, the command is read as AttachFile, because that member is 0.
    ''' </summary>
    Public UploadType As eUploadType
    Public ClassName As String
    Public UserParameters As List(Of R_KeyValue)
End Structure
