''' <summary>
''' Describes where to find a class: its directory, DLL, namespace and class name.
''' </summary>
Public Class R_FactoryRegisterDTO
    Public Property DllDirectory As String

    Public Property DllName As String

    Public Property DllClassName As String = ""

    Public Property DllNameSpace As String = ""
End Class
