Public Class Record
    Public Property Code As String
    Public Property Qty As Integer
End Class

''' <summary>
''' Reads the delimited file named on the command line (a header line, then Code,Qty lines) and
''' prints a line per record; on an R_Exception prints each error and exits with 1.
''' </summary>
Module Program
    Function Main(pcArgs As String()) As Integer
        Dim loFields As New List(Of R_DelimiterFieldParameter) From {
            New R_DelimiterFieldParameter(1, "Code", GetType(String)),
            New R_DelimiterFieldParameter(2, "Qty", GetType(Integer))}
        Try
            For Each loRecord As Record In R_Text.R_ReadFromFile(Of Record)(pcArgs.FirstOrDefault(), loFields)
                Console.WriteLine(loRecord.Code & ": " & loRecord.Qty)
            Next
        Catch ex As R_Exception
            For Each loError As R_Error In ex.ErrorList
                Console.WriteLine("[" & loError.ErrNo & "] " & loError.ErrDescp)
            Next
            Return 1
        End Try
        Return 0
    End Function
End Module
