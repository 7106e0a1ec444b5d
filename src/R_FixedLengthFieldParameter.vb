''' <summary>
''' Read-only description of one fixed-length field: its order, name, width in characters and .NET
''' type.
''' </summary>
Public Class R_FixedLengthFieldParameter
    Public ReadOnly Property Order() As Integer
        Get
            Return _Order
        End Get
    End Property
    Private _Order As Integer

    Public ReadOnly Property FieldName() As String
        Get
            Return _FieldName
        End Get
    End Property
    Private _FieldName As String

    Public ReadOnly Property FieldLength() As Integer
        Get
            Return _FieldLength
        End Get
    End Property
    Private _FieldLength As Integer

    Public ReadOnly Property FieldType() As Type
        Get
            Return _FieldType
        End Get
    End Property
    Private _FieldType As Type

    ''' <summary>
    ''' Kept private so every instance goes through the four-argument constructor, which chains here
    ''' before setting all four fields.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(pnOrder As Int32, pcFieldName As String, pnFieldLength As Int32, poFieldType As Type)
        Me.New()
        _Order = pnOrder
        _FieldName = pcFieldName
        _FieldLength = pnFieldLength
        _FieldType = poFieldType
    End Sub
End Class
