''' <summary>
''' process file param
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_ProcessFilePar
    ''' <summary>
    ''' This passes a FilePath, not file bytes, to R_IProcessFile implementations.
    ''' </summary>
    Public Key As R_UploadAndProcessKey
    Public FilePath As String
    Public UserParameters As List(Of R_KeyValue)
End Structure
