''' <summary>
''' Serializable parameter set carrying company, program and template identity with the template's
''' raw bytes.
''' </summary>
<Serializable()>
Public Class R_MailMergePar

    Public Property CCOMPANY_ID As String

    Public Property CPROGRAM_ID As String

    Public Property CTEMPLATE_ID As String

    Public Property CTEMPLATE_NAME As String

    Public Property OTEMPLATE_DATA As Byte()

End Class
