''' <summary>
''' Request and result shapes for license activation: identifiers go in, and a success flag and
''' error text come out.
''' </summary>
Public Class R_LicenseActivationDTO
    Public Property CCOMPANY_ID As Object

    Public Property CAPPLICATION_ID As Object
End Class

Public Class R_LicenseActivationResult
    Public Property IsSuccess As Boolean

    Public Property [Exception] As String
End Class
