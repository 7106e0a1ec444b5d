''' <summary>
''' Basic structure for value pair list... tolong untuk foreach ValueName harus dibuatkan property+nama yang sama
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_KeyValue
    ''' <summary>
    ''' Value is typed Object, so whatever is stored in it must itself be serializable to cross the
    ''' service.
    ''' </summary>
    Public Key As String
    Public Value As Object
End Structure
