''' <summary>
''' Serializable, so policy settings can be sent as one object.
''' </summary>
<Serializable()>
Public Class R_SecurityPolicyParameterDTO

    Public Property lChooseCompanyAtLoginPage As Boolean

    Public Property cSecurityAndAccountPolicy As String

End Class
