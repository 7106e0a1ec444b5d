Imports System.ServiceModel

''' <summary>
''' Both checks take the same R_LicenseActivationDTO and return R_LicenseActivationResult, so one
''' parameter value can serve either call.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_LicenseActivationService

#Region "License Activation"
    ''' <summary>
    ''' Check License
    ''' </summary>
    ''' <param name="poParameter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_CheckLicense(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult

    ''' <summary>
    ''' Check Activation
    ''' </summary>
    ''' <param name="poParameter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_CheckActivation(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult
#End Region

End Interface
