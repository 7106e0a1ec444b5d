''' <summary>
''' batch process param
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_BatchProcessPar
    Public Key As R_UploadAndProcessKey
    ''' <summary>
    ''' BigObject is raw bytes here, while R_BatchParameter holds BigObject as Object.
    ''' </summary>
    Public BigObject As Byte()
    Public UserParameters As List(Of R_KeyValue)
End Structure


''' <summary>
''' batch parameter
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_BatchParameter
    ''' <summary>
    ''' Company and user come as separate fields, not wrapped in an R_UploadAndProcessKey.
    ''' </summary>
    Public COMPANY_ID As String
    Public USER_ID As String
    Public ClassName As String
    Public BigObject As Object
    Public UserParameters As List(Of R_KeyValue)
End Structure

''' <summary>
''' Interface name of batch process class name
''' </summary>
''' <remarks></remarks>
Public Interface R_IBatchProcess
    ''' <summary>
    ''' The parameter is a structure passed ByVal, so fields reassigned here do not reach the
    ''' caller. The list and array it refers to are still shared.
    ''' </summary>
    Sub R_BatchProcess(ByVal poBatchProcessPar As R_BatchProcessPar)
End Interface
