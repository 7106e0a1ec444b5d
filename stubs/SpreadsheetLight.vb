' Stand-in for SpreadsheetLight, which no registry serves. It holds only the SLDocument members
' that R_Excel.R_WriteToExcel(DataTable, ...) calls and hands the work on to ClosedXML.
Imports ClosedXML.Excel

Namespace SpreadsheetLight
    Public Class SLDocument
        Implements IDisposable

        Private _Workbook As XLWorkbook
        Private _SelectedName As String

        ''' <summary>
        ''' A new workbook with one sheet, "Sheet1", selected.
        ''' </summary>
        Public Sub New()
            _Workbook = New XLWorkbook
            _SelectedName = _Workbook.AddWorksheet("Sheet1").Name
        End Sub

        ''' <summary>
        ''' The file opened with its first sheet selected.
        ''' </summary>
        Public Sub New(pcFileName As String)
            _Workbook = New XLWorkbook(pcFileName)
            _SelectedName = _Workbook.Worksheet(1).Name
        End Sub

        Public Function SelectWorksheet(pcName As String) As Boolean
            If Not _Workbook.Worksheets.Contains(pcName) Then Return False
            _SelectedName = pcName
            Return True
        End Function

        ''' <summary>
        ''' Adds the sheet and selects it; False when the name is taken.
        ''' </summary>
        Public Function AddWorksheet(pcName As String) As Boolean
            If _Workbook.Worksheets.Contains(pcName) Then Return False
            _SelectedName = _Workbook.AddWorksheet(pcName).Name
            Return True
        End Function

        ''' <summary>
        ''' False for a missing sheet and for the selected one.
        ''' </summary>
        Public Function DeleteWorksheet(pcName As String) As Boolean
            If Not _Workbook.Worksheets.Contains(pcName) OrElse pcName.Equals(_SelectedName, StringComparison.OrdinalIgnoreCase) Then Return False
            _Workbook.Worksheets.Delete(pcName)
            Return True
        End Function

        Public Function HideWorksheet(pcName As String) As Boolean
            If Not _Workbook.Worksheets.Contains(pcName) Then Return False
            _Workbook.Worksheet(pcName).Hide()
            Return True
        End Function

        ''' <summary>
        ''' Writes the table into the selected sheet from the 1-based row and column: the column
        ''' names on the first row when asked, the rows below them.
        ''' </summary>
        Public Sub ImportDataTable(pnRow As Integer, pnCol As Integer, poTable As DataTable, plWithHeader As Boolean)
            Dim loSheet As IXLWorksheet = _Workbook.Worksheet(_SelectedName)
            If plWithHeader Then
                For lnCol As Integer = 0 To poTable.Columns.Count - 1
                    loSheet.Cell(pnRow, pnCol + lnCol).Value = poTable.Columns(lnCol).ColumnName
                Next
                pnRow += 1
            End If
            For lnRow As Integer = 0 To poTable.Rows.Count - 1
                For lnCol As Integer = 0 To poTable.Columns.Count - 1
                    loSheet.Cell(pnRow + lnRow, pnCol + lnCol).Value = poTable.Rows(lnRow)(lnCol)
                Next
            Next
        End Sub

        Public Sub SaveAs(pcFileName As String)
            _Workbook.SaveAs(pcFileName)
        End Sub

        Public Sub Save()
            _Workbook.Save()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Workbook.Dispose()
        End Sub
    End Class
End Namespace
