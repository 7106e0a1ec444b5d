''' <summary>
''' Serializable pivot template parameters: company, user and program identifiers, a broadcast flag,
''' raw template bytes and CBY.
''' </summary>
<Serializable()>
Public Class R_PivotPar

    Public Property CCOMPANY_ID As String

    Public Property CUSER_ID As String

    Public Property CPROGRAM_ID As String

    Public Property CTEMPLATE_ID As String

    Public Property LTEMPLATE_BROADCAST As Boolean

    Public Property OTEMPLATE_DATA As Byte()

    Public Property CBY As String

End Class
