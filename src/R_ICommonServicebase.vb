Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports R_StreamExtendedLibrary

''' <summary>
''' Standard Proses Status Reporting to UI
''' </summary>
''' <remarks></remarks>
Public Enum eProcessResultMode
    ''' <summary>
    ''' Success is 0, so an eProcessResultMode that is never set reads as Success.
    ''' </summary>
    Success
    Fail
End Enum

''' <summary>
''' This Enumeration be used to set current CRUD mode in transaction UI that 
''' handled by Service.R_ServiceClientModule
''' </summary>
''' <remarks></remarks>
Public Enum eCRUDMode
    ''' <summary>
    ''' NormalMode is 0, so an unset eCRUDMode passed to Svc_R_Save arrives as NormalMode.
    ''' </summary>
    NormalMode
    AddMode
    EditMode
    DeleteMode
End Enum

''' <summary>
''' This Enumeration be used to set current culture in current working thread
''' from setinfolanguage.ashx
''' </summary>
''' <remarks></remarks>
Public Enum eCulture
    ''' <summary>
    ''' Values start at 1, so the default value 0 of an eCulture matches no member.
    ''' </summary>
    English = 1
    Indonesian = 2
    Japan = 3
End Enum

''' <summary>
''' The base of every DTO that R_ICommonServicebase(Of E) carries.
''' </summary>
<Serializable()>
Public Class R_DTOBase

End Class

''' <summary>
''' Each closed type E, which must derive from R_DTOBase, gives its own get, save and delete
''' contract. Every operation may fault with R_ServiceExceptions.
''' </summary>
<ServiceContract()>
Public Interface R_ICommonServicebase(Of E As R_DTOBase)

    ''' <summary>
    ''' This method used to get record
    ''' </summary>
    ''' <param name="poEntity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetRecord(ByVal poEntity As E) As E

    ''' <summary>
    ''' This method used to saving query data
    ''' </summary>
    ''' <param name="poEntity"></param>
    ''' <param name="poCRUDMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_Save(ByVal poEntity As E, ByVal poCRUDMode As eCRUDMode) As E

    ''' <summary>
    ''' This method used to delete query data
    ''' </summary>
    ''' <param name="poEntity"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_Delete(ByVal poEntity As E)

End Interface
