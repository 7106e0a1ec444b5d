Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' Checks R_Excel writing DataTables into sheets of an .xlsx file, and checks that the OleDb read
''' and write paths report their failures as R_Exception.
''' </summary>
Public Class ExcelTests
    Private Shared Function _Table(pcName As String, pcCode As String) As DataTable
        Dim loTable As New DataTable(pcName)
        loTable.Columns.Add("Code", GetType(String))
        loTable.Columns.Add("Qty", GetType(Integer))
        loTable.Rows.Add(pcCode, 7)
        Return loTable
    End Function

    <Fact>
    Public Sub WriteToExcel_DataTable_NewFileThenAnotherSheet()
        ' A fresh GUID name keeps test runs from colliding, and the Finally block deletes the
        ' file.
        Dim lcFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xlsx")
        Try
            ' The first call creates the file with the Orders sheet, header included, starting at
            ' row 2, column 3 (C2); the second call adds an Items sheet to the same file without a
            ' header at A1, and a hidden "_Sisipan" sheet ends up in the workbook.
            R_Excel.R_WriteToExcel(_Table("Orders", "A1"), lcFile, True, True, True, 2, 3)
            R_Excel.R_WriteToExcel(_Table("Items", "B2"), lcFile, False, True, False)

            Using loBook As New XLWorkbook(lcFile)
                Dim loOrders = loBook.Worksheet("Orders")
                Assert.Equal("Code|Qty|A1|7", String.Join("|", loOrders.Cell("C2").Value, loOrders.Cell("D2").Value, loOrders.Cell("C3").Value, loOrders.Cell("D3").Value))
                Assert.Equal("B2", loBook.Worksheet("Items").Cell("A1").Value)
                Assert.Equal(XLWorksheetVisibility.Hidden, loBook.Worksheet("_Sisipan").Visibility)
            End Using
        Finally
            File.Delete(lcFile)
        End Try
    End Sub

    <Fact>
    Public Sub ReadAndWriteExcel_OleDb_EndInAnRException()
        Dim lcFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xlsx")
        ' The file was never created, so reading it must fail, and writing a DataSet must also end
        ' in an R_Exception.
        Assert.Throws(Of R_Exception)(Function() R_Excel.R_ReadFromExcel(lcFile))
        Dim loSet As New DataSet("Book")
        loSet.Tables.Add(_Table("Orders", "A1"))
        Assert.Throws(Of R_Exception)(Sub() R_Excel.R_WriteToExcel(loSet, lcFile, False))
    End Sub
End Class
