<Serializable()> _
Public Structure R_AttachFilePar
    Public Key As R_UploadAndProcessKey
    Public File As R_File
    Public BigObject As Byte()
    Public UserParameters As List(Of R_KeyValue)
End Structure

''' <summary>
''' Interface name of attach file class name
''' </summary>
''' <remarks></remarks>
Public Interface R_IAttachFile
    ''' <summary>
    ''' The parameter is passed ByVal, so reassigned fields do not reach the caller.
    ''' </summary>
    Sub R_AttachFile(ByVal poAttachFile As R_AttachFilePar)
End Interface
