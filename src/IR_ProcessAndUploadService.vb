Imports System.ServiceModel

''' <summary>
''' Svc_R_ProcessData acts on data already sent through Svc_R_UploadData. Uploading, processing,
''' monitoring and error lookup all share one R_UploadAndProcessKey, so a changed key loses the link
''' to the earlier steps.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_ProcessAndUploadService

#Region "Process & Upload"
    ''' <summary>
    ''' delete upload file
    ''' </summary>
    ''' <param name="poData"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_DeleteUpload(ByVal poData As R_UploadData)

    ''' <summary>
    ''' Upload Data that bigger from 1 MB
    ''' </summary>
    ''' <param name="poData"></param>
    ''' <remarks></remarks>
    <OperationContract()> _
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_UploadData(ByVal poData As R_UploadData)

    ''' <summary>
    ''' Process Data that already Uploaded
    ''' </summary>
    ''' <param name="podata"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_ProcessData(ByVal podata As R_UploadCommand)

    ''' <summary>
    ''' Progress is looked up by the same R_UploadAndProcessKey that R_UploadData and
    ''' R_UploadCommand carry.
    ''' </summary>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_MonitoringProcess(ByVal poMonitorParam As R_UploadAndProcessKey) As R_MonitoringReturn

    ''' <summary>
    ''' Get sequence no yang terdapat Error Message
    ''' </summary>
    ''' <param name="poErrorStatusParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetErrorProcess(ByVal poErrorStatusParam As R_UploadAndProcessKey) As List(Of R_ErrorStatusReturn)

#End Region

End Interface
