Imports System.ServiceModel

''' <summary>
''' Service which read on the caller (web/rdc) sides
''' </summary>
''' <remarks></remarks>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_EmailEngineService

#Region "Email Engine"
    ''' <summary>
    ''' Bigger from 1 MB
    ''' </summary>
    ''' <param name="poData"></param>
    ''' <remarks></remarks>
    <OperationContract()> _
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_EmailEngineLoadData(ByVal poData As R_EmailEngineDataPar)

    ''' <summary>
    ''' Bigger from 1 MB
    ''' </summary>
    ''' <param name="podata"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_EmailEngineProcessData(ByVal podata As R_EmailEngineCommandPar) As String
#End Region


End Interface
