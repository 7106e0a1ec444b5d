''' <summary>
''' class yang berisi definisi file
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_File
    ''' <summary>
    ''' This holds only the file's id, description and extension, with no bytes and no path.
    ''' </summary>
    Public FileId As String
    Public FileDescription As String
    Public FileExtension As String
End Structure
