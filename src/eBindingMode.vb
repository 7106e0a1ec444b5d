''' <summary>
''' Binding mode of a service contract
''' </summary>
''' <remarks></remarks>
Public Enum eBindingMode
    ''' <summary>
    ''' Regular is 0 and so is the default. Every interface here that carries R_BindingMode uses
    ''' Regular.
    ''' </summary>
    Regular
    Streaming
End Enum

''' <summary>
''' Names the binding mode of a service contract; R_WCFUtility._GetBinding reads it.
''' </summary>
<AttributeUsage(AttributeTargets.Interface)>
Public Class R_BindingModeAttribute
    Inherits Attribute
    Private _BindingMode As eBindingMode

    Public ReadOnly Property BindingMode As eBindingMode
        Get
            Return _BindingMode
        End Get
    End Property

    Public Sub New(ByVal peBindingMode As eBindingMode)
        _BindingMode = peBindingMode
    End Sub
End Class
