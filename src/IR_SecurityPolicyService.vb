Imports System.ServiceModel

''' <summary>
''' Svc_R_GetSecurityPolicyParameter takes no input. Several operations take
''' pcSecurityAndAccountPolicy as a plain string beside the company and user ids.
''' Svc_R_GetCurrentDate returns a String, not a DateTime, so callers must parse it. The two lockout
''' resets, Svc_R_UpdatePassword and Svc_R_LoginValidation return nothing, so their failure can
''' surface only as an R_ServiceExceptions fault. Svc_R_CheckPasswordHistory and
''' Svc_R_SecurityPolicyLogon instead answer with a Boolean.
''' </summary>
<ServiceContract()>
<R_BindingMode(eBindingMode.Regular)>
Public Interface IR_SecurityPolicyService

#Region "Get Security Policy"
    ''' <summary>
    ''' Get security policy
    ''' </summary>
    ''' <param name="poParameter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetSecurityPolicy(ByVal poParameter As R_SecurityPolicyDTO) As R_SecurityPolicyDTO

#End Region

#Region "Security Policy Param"
    ''' <summary>
    ''' Get security policy parameter
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetSecurityPolicyParameter() As R_SecurityPolicyParameterDTO

#End Region

#Region "Password History"
    ''' <summary>
    ''' Check Password History
    ''' </summary>
    ''' <param name="pcCompanyId"></param>
    ''' <param name="pcUserId"></param>
    ''' <param name="pcHashPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_CheckPasswordHistory(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcHashPassword As String, ByVal pcSecurityAndAccountPolicy As String) As Boolean


#End Region

#Region "Current Date"
    ''' <summary>
    ''' Get Current Date from VM00
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_GetCurrentDate() As String

#End Region

#Region "Reset Lockout Threshold"
    ''' <summary>
    ''' Reset Lockout Threshold
    ''' </summary>
    ''' <param name="pcCompanyId"></param>
    ''' <param name="pcUserId"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_ResetAccountLockoutThreshold(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)
#End Region

#Region "Reset Lockout Duration"
    ''' <summary>
    ''' Reset Lockout Duration
    ''' </summary>
    ''' <param name="pcCompanyId"></param>
    ''' <param name="pcUserId"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_ResetAccountLockoutDuration(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)
#End Region

#Region "Update Password"
    ''' <summary>
    ''' Update Password
    ''' </summary>
    ''' <param name="poParameter"></param>
    ''' <param name="pcHashPassword"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_UpdatePassword(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String, ByVal pcHashCurrentPassword As String)
#End Region

#Region "Security Policy Logon"
    ''' <summary>
    ''' Security Policy Logon
    ''' </summary>
    ''' <param name="poParameter"></param>
    ''' <param name="pcHashPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Function Svc_R_SecurityPolicyLogon(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String) As Boolean

#End Region

#Region "Login Validation"
    ''' <summary>
    ''' Check Validation
    ''' </summary>
    ''' <param name="poParam"></param>
    ''' <param name="pcCompId"></param>
    ''' <param name="pcUserId"></param>
    ''' <param name="pcPassword"></param>
    ''' <remarks></remarks>
    <OperationContract()>
    <FaultContract(GetType(R_ServiceExceptions))>
    Sub Svc_R_LoginValidation(ByVal poParam As R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String)
#End Region

End Interface
