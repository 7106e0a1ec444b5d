Imports System.ServiceModel

''' <summary>
''' R_PivotPar serves as both query and result for loading and listing. pcMode in
''' Svc_R_SavePivotTemplate is a free String, not eCRUDMode, so the compiler does not check its
''' value.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_PivotService
    ''' <summary>
    ''' Load Pivot/Dashboard Template
    ''' </summary>
    ''' <param name="poPivotPar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_LoadPivotTemplate(ByVal poPivotPar As R_PivotPar) As R_PivotPar

    ''' <summary>
    ''' Load Pivot/Dashboard Template List
    ''' </summary>
    ''' <param name="poPivotPar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_LoadPivotTemplateList(ByVal poPivotPar As R_PivotPar) As List(Of R_PivotPar)

    ''' <summary>
    ''' Delete Template
    ''' </summary>
    ''' <param name="poPivotPar"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_DeletePivotTemplate(ByVal poPivotPar As R_PivotPar)

    ''' <summary>
    ''' Saving Template
    ''' </summary>
    ''' <param name="poPivotPar"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_SavePivotTemplate(ByVal poPivotPar As R_PivotPar, ByVal pcMode As String)
End Interface
