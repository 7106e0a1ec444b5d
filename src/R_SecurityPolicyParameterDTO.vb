''' <summary>
''' Serializable, so policy settings can be sent as one object.
''' </summary>
<Serializable()>
Public Class R_SecurityPolicyParameterDTO

    Public Property lChooseCompanyAtLoginPage As Boolean

    Public Property cSecurityAndAccountPolicy As String

End Class

''' <summary>
''' The security policy that IR_SecurityPolicyService takes and returns.
''' </summary>
<Serializable()>
Public Class R_SecurityPolicyDTO

End Class
