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
