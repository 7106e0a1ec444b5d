''' <summary>
''' Class apa saja yang akan dibalikan ke client ketika ada error
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_ErrorStatusReturn
    ''' <summary>
    ''' Items of the list returned by Svc_R_GetErrorProcess, each pairing a SeqNo with its message.
    ''' </summary>
    Public SeqNo As Integer
    Public ErrorMessage As String
End Structure
