''' <summary>
''' upload options enum for key value list
''' </summary>
''' <remarks></remarks>
Public Enum eUploadType
    ''' <summary>
    ''' Members match R_IAttachFile, R_IProcessFile and R_IBatchProcess by name. AttachFile is 0 and
    ''' so is the default.
    ''' </summary>
    AttachFile
    ProcessFile
    BatchProcess
End Enum

''' <summary>
''' parameter upload file
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_UploadPar
    ''' <summary>
    ''' This carries COMPANY_ID and USER_ID but no KEY_GUID, unlike R_UploadAndProcessKey.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public File As R_File
    Public FilePath As String
    Public ClassName As String
    ''' <summary>
    ''' BigObject is Object here, but Byte() in R_AttachFilePar and R_BatchProcessPar.
    ''' </summary>
    Public BigObject As Object
    Public UserParameters As List(Of R_KeyValue)
End Structure
