' Reads and writes Excel workbooks, and carries errors across service calls. R_Excel reads
' worksheets into a DataSet through the ACE OLE DB provider. It writes them back either through
' OLE DB (drop, create and insert for each table) or through SpreadsheetLight for a single
' DataTable. Each R_Excel method stores failures in an R_Exception while it works, releases its
' connection or document in Finally, and only then calls ThrowExceptionIfErrors. R_Exception holds
' R_Error items, each with R_ErrorDetail entries. It can turn them into a SoapException message or
' a FaultException carrying R_ServiceExceptions, and its Add(Exception) reads both forms back into
' errors.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports SpreadsheetLight
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.ServiceModel


''' <summary>
''' String keys whose values are spelled exactly like their constant names.
''' </summary>
Public Class R_InternalContextVarEnumerator
    'Culture
    Public Const CULTURE_FORMAT_DecimalSeparator As String = "CULTURE_FORMAT_DecimalSeparator"
    Public Const CULTURE_FORMAT_GroupSeparator As String = "CULTURE_FORMAT_GroupSeparator"
    Public Const CULTURE_FORMAT_LongDate As String = "CULTURE_FORMAT_LongDate"
    Public Const CULTURE_FORMAT_ShortDate As String = "CULTURE_FORMAT_ShortDate"
    Public Const CULTURE_FORMAT_LongTime As String = "CULTURE_FORMAT_LongTime"
    Public Const CULTURE_FORMAT_ShortTime As String = "CULTURE_FORMAT_ShortTime"
    Public Const CULTURE As String = "CULTURE"
    Public Const CRYSTALKEY As String = "CRYSTALKEY"
    Public Const ACCESS_TOKEN As String = "ACCESS_TOKEN"
    Public Const COMPUTER_ID As String = "COMPUTER_ID"
    Public Const USER_ID As String = "USER_ID"
    Public Const USER_NAME As String = "USER_NAME"
    Public Const COMPANY_ID As String = "COMPANY_ID"
    Public Const PROGRAM_ID As String = "PROGRAM_ID"
    Public Const AUTO_INCREMENT_IsAutoIncrement As String = "AUTO_INCREMENT_IsAutoIncrement"
    Public Const AUTO_INCREMENT_KeyGUID As String = "AUTO_INCREMENT_KeyGUID"
    Public Const CULTURE_MENU As String = "CULTURE_MENU"

    Public Const CHUNK_SIZE As String = "CHUNK_SIZE"
    Public Const APPLICATION_ID As String = "APPLICATION_ID"
    
End Class

Public Class R_Excel
#Region "Read From Excel"
    ''' <summary>
    ''' HDR=YES takes the first row as column names, and IMEX=1 makes the provider read mixed-type
    ''' columns as text. The 32 and 64 forms differ only by a space after "User ID=", and {0} takes
    ''' the file path.
    ''' </summary>
    Private Const _excelReadConnectionString32 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID= Admin;Password=;Extended Properties=""Excel 12.0;HDR=YES;IMEX=1"";"
    Private Const _excelReadConnectionString64 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID=Admin;Password=;Extended Properties=""Excel 12.0;HDR=YES;IMEX=1"";"
    ''' <summary>
    ''' Same as above but with HDR=NO, so the first row is read as data and the provider names the
    ''' columns F1, F2 and so on.
    ''' </summary>
    Private Const _excelReadNoHeaderConnectionString32 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID= Admin;Password=;Extended Properties=""Excel 12.0;HDR=NO;IMEX=1"";"
    Private Const _excelReadNoHeaderConnectionString64 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID=Admin;Password=;Extended Properties=""Excel 12.0;HDR=NO;IMEX=1"";"

    ''' <summary>
    ''' Reads into a new DataSet with no range; a pcTableNames of Nothing means every worksheet is
    ''' read.
    ''' </summary>
    Public Shared Function R_ReadFromExcel(ByVal pcFileName As String, Optional ByVal pcTableNames As String() = Nothing, Optional ByVal plWithHeader As Boolean = True) As DataSet
        Dim loResult As DataSet
        loResult = R_ReadFromExcel(pcFileName, New DataSet, pcTableNames, "", plWithHeader)
        Return loResult
    End Function
    ''' <summary>
    ''' Fills poDataSet with one DataTable per matching worksheet and returns that same DataSet.
    ''' Sheet names are matched against pcTableNames without regard to case. Any failure, such as a
    ''' missing file or provider, is stored and thrown as an R_Exception only after the connection
    ''' has been closed.
    ''' </summary>
    Public Shared Function R_ReadFromExcel(ByVal pcFileName As String, ByVal poDataSet As DataSet, Optional ByVal pcTableNames As String() = Nothing, Optional ByVal pcRange As String = "", Optional ByVal plWithHeader As Boolean = True) As DataSet
        Dim loException As New R_Exception
        Dim lcConnStr As String
        Dim loExcelConnection As OleDbConnection = Nothing
        Dim loSchema As DataTable
        Dim lcTableName As String
        Dim loExcelDataAdapter As OleDbDataAdapter = Nothing

        Try
            'read file
            If Environment.Is64BitProcess = True Then
                If plWithHeader = True Then
                    lcConnStr = String.Format(_excelReadConnectionString64, pcFileName)
                Else
                    lcConnStr = String.Format(_excelReadNoHeaderConnectionString64, pcFileName)
                End If
            Else
                If plWithHeader = True Then
                    lcConnStr = String.Format(_excelReadConnectionString32, pcFileName)
                Else
                    lcConnStr = String.Format(_excelReadNoHeaderConnectionString32, pcFileName)
                End If
            End If

            ' A range is only applied when exactly one table name is given. Example: {"Sheet1"}
            ' with "A1:C10" reads "Sheet1$A1:C10", but with Nothing or two names the range is
            ' dropped.
            If pcTableNames Is Nothing Then pcRange = ""
            If pcTableNames IsNot Nothing AndAlso pcTableNames.Count <> 1 Then pcRange = ""

            loExcelConnection = New OleDbConnection(lcConnStr)
            loExcelConnection.Open()

            ' The restriction asks only for objects of type TABLE. ACE lists worksheets with a
            ' trailing "$", quoted when the name has spaces (as in 'My Sheet$'), and lists named
            ' ranges without one.
            loSchema = loExcelConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each dr As DataRow In loSchema.Rows
                ' Example: 'My Sheet$' becomes My Sheet, which serves both as the compare key and
                ' as the DataTable name.
                lcTableName = dr(_tableName).ToString().Replace("$", String.Empty).Replace("'", String.Empty)
                ' Only names containing "$" are read, which leaves out workbook-level named
                ' ranges.
                If dr(_tableName).ToString().Contains("$") AndAlso _
                   ((pcTableNames IsNot Nothing AndAlso pcTableNames.Where(Function(x) x.Equals(lcTableName, StringComparison.InvariantCultureIgnoreCase)).Count > 0) OrElse pcTableNames Is Nothing) Then
                    loExcelDataAdapter = New OleDbDataAdapter(dr(_tableName).ToString() + pcRange.Trim(), loExcelConnection)

                    ' TableDirect lets the sheet name plus the range stand as the whole command
                    ' text, with no SELECT.
                    loExcelDataAdapter.SelectCommand.CommandType = CommandType.TableDirect
                    ' Rows stay in the Added state, so passing this DataSet to the DataSet
                    ' overload of R_WriteToExcel inserts them through DataAdapter.Update.
                    loExcelDataAdapter.AcceptChangesDuringFill = False

                    ' Filling an existing table of the same name appends rows to it, so without a
                    ' primary key a second call with the same DataSet doubles the data.
                    loExcelDataAdapter.Fill(poDataSet, lcTableName)
                End If
            Next
            loExcelConnection.Close()
        Catch ex As Exception
            loException.Add(ex)
        Finally
            If loExcelDataAdapter IsNot Nothing Then
                loExcelDataAdapter = Nothing
                loSchema = Nothing
            End If
            If Not loExcelConnection Is Nothing Then
                loExcelConnection.Close()
                loExcelConnection.Dispose()
            End If
            loExcelConnection = Nothing
        End Try

        ' The throw comes here, after Finally, so the connection is already closed when the error
        ' reaches the caller.
        loException.ThrowExceptionIfErrors()

        Return poDataSet
    End Function
#End Region

#Region "Write To Excel"
    Private Const _excelWriteConnectionString64 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID=Admin;Password=;Extended Properties=""Excel 12.0;HDR=YES"";"
    Private Const _excelWriteConnectionString32 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""{0}"";User ID=Admin;Password=;Extended Properties=""Excel 12.0;HDR=YES"";"
    Private Const _excelSelect As String = "select * from [{0}]"
    Private Const _tableName As String = "TABLE_NAME"
    Private Const _tableCreate As String = "CREATE TABLE [{0}] ("
    Private Const _tableColumn As String = "[{0}] {1}{2}"
    Private Const _tableDelete As String = "DROP TABLE [{0}]"

    ''' <summary>
    ''' Matches on the full CLR type name. Int64, Double and Int32 become NUMERIC; every other type,
    ''' including Decimal, DateTime and Boolean, becomes TEXT.
    ''' </summary>
    Private Shared Function getColumnType(ByVal poDataColumn As DataColumn) As String
        Dim lcResult As String = "TEXT"
        Select Case poDataColumn.DataType.ToString
            Case "System.Int64", "System.Double", "System.Int32"
                lcResult = "NUMERIC"
            Case Else
                lcResult = "TEXT"
        End Select
        Return lcResult
    End Function

    ''' <summary>
    ''' Writes to DataSetName plus ".xls", a relative path, and replaces any file already there.
    ''' Example: a DataSet named Orders goes to Orders.xls.
    ''' </summary>
    Public Shared Sub R_WriteToExcel(ByVal poDataSet As DataSet)
        R_WriteToExcel(poDataSet, poDataSet.DataSetName + ".xls", False)
    End Sub

    ''' <summary>
    ''' For each table: drop its sheet, create it from the column list, then insert the rows through
    ''' a command builder. With plAppend False an existing file is deleted first. With True the file
    ''' is kept, but each table's sheet is still dropped and rebuilt, so only sheets for other
    ''' tables survive.
    ''' </summary>
    Public Shared Sub R_WriteToExcel(ByVal poDataSet As DataSet, ByVal pcFileName As String, ByVal plAppend As Boolean)
        Dim loException As New R_Exception
        Dim lcConnStr As String
        Dim loExcelConnection As OleDbConnection = Nothing
        Dim loExcelCommand As OleDbCommand = Nothing
        Dim loExcelDataAdapter As OleDbDataAdapter = Nothing
        Dim loExcelCommandBuilder As OleDbCommandBuilder = Nothing
        Dim sb As StringBuilder = Nothing

        Try
            GC.Collect()

            If Environment.Is64BitProcess = True Then
                lcConnStr = String.Format(_excelWriteConnectionString64, pcFileName)
            Else
                lcConnStr = String.Format(_excelWriteConnectionString32, pcFileName)
            End If

            If System.IO.File.Exists(pcFileName) = True AndAlso _
                plAppend = False Then
                System.IO.File.Delete(pcFileName)
            End If

            loExcelConnection = New OleDbConnection(lcConnStr)
            loExcelConnection.Open()

            For Each dt As DataTable In poDataSet.Tables

                sb = New StringBuilder
                Dim lcTableName As String = dt.TableName
                ' Names with "-" are wrapped in single quotes inside the brackets; Sales-2 becomes
                ' ['Sales-2'].
                lcTableName = IIf(lcTableName.Contains("-"), "'" + lcTableName + "'", lcTableName)
                ' The drop fails when the sheet does not exist yet, as in a new file; that error
                ' is swallowed so the create step still runs.
                Try
                    loExcelCommand = New OleDbCommand(String.Format(_tableDelete, lcTableName), loExcelConnection)
                    loExcelCommand.ExecuteNonQuery()
                Catch ex As Exception
                End Try
                'write header
                sb.AppendFormat(_tableCreate, lcTableName)
                ' Each column adds "[name] TYPE" followed by "," or, for the last ordinal, ")".
                ' Example: Id (Int32) and Name (String) give CREATE TABLE [T] ([Id] NUMERIC,[Name]
                ' TEXT).
                For Each dc As DataColumn In poDataSet.Tables(dt.TableName).Columns
                    sb.AppendFormat(_tableColumn, dc.ColumnName, getColumnType(dc), IIf(dc.Ordinal = dt.Columns.Count - 1, ")", ","))
                Next

                loExcelCommand = New OleDbCommand(sb.ToString, loExcelConnection)
                loExcelCommand.ExecuteNonQuery()

                ' The SELECT gives the command builder the schema it needs for the INSERT, and the
                ' bracket quotes let column names with spaces through.
                loExcelDataAdapter = New OleDbDataAdapter(String.Format(_excelSelect, lcTableName), loExcelConnection)
                loExcelCommandBuilder = New OleDbCommandBuilder(loExcelDataAdapter)
                loExcelCommandBuilder.QuotePrefix = "["
                loExcelCommandBuilder.QuoteSuffix = "]"

                Try
                    loExcelDataAdapter.InsertCommand = loExcelCommandBuilder.GetInsertCommand()
                    ' Update inserts only rows in the Added state. Insert errors for one table are
                    ' collected, and the loop goes on to the next table.
                    loExcelDataAdapter.Update(poDataSet, dt.TableName)
                Catch ex As Exception
                    loException.Add(ex)
                End Try
            Next
        Catch ex As Exception
            loException.Add(ex)
        Finally
            sb = Nothing

            If Not loExcelDataAdapter Is Nothing Then
                loExcelDataAdapter.Dispose()
            End If
            loExcelDataAdapter = Nothing
            loExcelCommandBuilder = Nothing

            If Not loExcelCommand Is Nothing Then
                loExcelCommand.Dispose()
            End If
            loExcelCommand = Nothing

            If Not loExcelConnection Is Nothing Then
                loExcelConnection.Close()
                loExcelConnection.Dispose()
            End If
            loExcelConnection = Nothing
        End Try

        loException.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Writes one DataTable with SpreadsheetLight to the sheet named by its TableName, starting at
    ''' pnStartingRow and pnStartingCol, both 1-based. plCreateNewFile deletes an existing file;
    ''' otherwise the existing workbook is opened and saved in place. Without plCreateNewWorkSheet,
    ''' cells are written over whatever the sheet already holds.
    ''' </summary>
    Public Shared Sub R_WriteToExcel(ByVal poDataTable As DataTable, ByVal pcFileName As String, ByVal plCreateNewFile As Boolean _
                                     , ByVal plCreateNewWorkSheet As Boolean, Optional ByVal plWithHeader As Boolean = True _
                                     , Optional ByVal pnStartingRow As Integer = 1, Optional ByVal pnStartingCol As Integer = 1)
        Dim loException As New R_Exception
        Dim loDocument As SLDocument = Nothing
        ' True means a new workbook is built and saved with SaveAs; False means an existing file
        ' is opened and saved back with Save.
        Dim llWrittenFile As Boolean
        ' Name of a helper sheet that is selected and then hidden when plCreateNewWorkSheet is
        ' set.
        Dim lcSisipanName As String = "_Sisipan"

        Try
            llWrittenFile = True
            If System.IO.File.Exists(pcFileName) = True Then
                If plCreateNewFile = True Then
                    System.IO.File.Delete(pcFileName)
                Else
                    llWrittenFile = False
                End If
            End If

            If llWrittenFile = True Then
                loDocument = New SLDocument
            Else
                loDocument = New SLDocument(pcFileName)
            End If

            If plCreateNewWorkSheet = True Then
                ' Selecting the helper sheet first takes the selection off the target sheet before
                ' the target is deleted. SelectWorksheet returns False when the sheet is missing.
                If loDocument.SelectWorksheet(lcSisipanName) = False Then
                    loDocument.AddWorksheet(lcSisipanName)
                    loDocument.SelectWorksheet(lcSisipanName)
                End If

                ' Deleting and re-adding gives an empty sheet with the same name. When no such
                ' sheet existed, DeleteWorksheet returns False and the sheet is added further down
                ' instead.
                If loDocument.DeleteWorksheet(poDataTable.TableName) = True Then
                    loDocument.AddWorksheet(poDataTable.TableName)
                End If

                ' The helper sheet stays in the saved workbook, hidden.
                loDocument.HideWorksheet(lcSisipanName)
            End If

            ' Selects the target so that ImportDataTable writes there, adding the sheet first if
            ' it is missing.
            If loDocument.SelectWorksheet(poDataTable.TableName) = False Then
                loDocument.AddWorksheet(poDataTable.TableName)
                loDocument.SelectWorksheet(poDataTable.TableName)
            End If

            ' With plWithHeader the column names fill the starting row, and the data begins one
            ' row below it.
            loDocument.ImportDataTable(pnStartingRow, pnStartingCol, poDataTable, plWithHeader)

            If llWrittenFile = True Then
                loDocument.SaveAs(pcFileName)
            Else
                loDocument.Save()
            End If
        Catch ex As Exception
            loException.Add(ex)
        Finally

            If Not loDocument Is Nothing Then
                loDocument.Dispose()
                loDocument = Nothing
            End If
        End Try

        loException.ThrowExceptionIfErrors()
    End Sub
#End Region
End Class

''' <summary>
''' An unchangeable number and description pair; R_Error keeps a list of these.
''' </summary>
<Serializable()> _
Public Class R_ErrorDetail
    Private lcErrNo As String
    Private lcErrDescp As String

    Public ReadOnly Property ErrNo() As String
        Get
            Return lcErrNo
        End Get
    End Property
    Public ReadOnly Property ErrDescp() As String
        Get
            Return lcErrDescp
        End Get
    End Property

    Public Sub New(ByVal pcErrNo As String, ByVal pcErrDescp As String)
        lcErrNo = pcErrNo
        lcErrDescp = pcErrDescp
    End Sub
End Class

''' <summary>
''' This is a serializable, read-only error: a number, a description and its details. It travels
''' inside R_ServiceExceptions, so its fields are written whole by DataContractSerializer.
''' </summary>
<Serializable()> _
Public Class R_Error
    Private lcErrNo As String
    Private lcErrDescp As String
    Private loErrorDetails As List(Of R_ErrorDetail)

    Public ReadOnly Property ErrNo() As String
        Get
            Return lcErrNo
        End Get
    End Property
    Public ReadOnly Property ErrDescp() As String
        Get
            Return lcErrDescp
        End Get
    End Property
    ''' <summary>
    ''' Never Nothing, so details can be added to it.
    ''' </summary>
    Public ReadOnly Property ErrorDetails() As List(Of R_ErrorDetail)
        Get
            Return loErrorDetails
        End Get
    End Property
    Public ReadOnly Property HasErrorDetail() As Boolean
        Get
            Return loErrorDetails.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Passes Nothing on, and the next constructor replaces it with an empty list.
    ''' </summary>
    Public Sub New(ByVal pcErrNo As String, ByVal pcErrDescp As String)
        Me.New(pcErrNo, pcErrDescp, Nothing)
    End Sub
    Public Sub New(ByVal pcErrNo As String, ByVal pcErrDescp As String, ByVal poErrorDetails As List(Of R_ErrorDetail))
        lcErrNo = pcErrNo
        lcErrDescp = pcErrDescp
        ' A passed list is stored as is, not copied, so later changes made by the caller show up
        ' in ErrorDetails.
        loErrorDetails = If(poErrorDetails, New List(Of R_ErrorDetail))
    End Sub
End Class

''' <summary>
''' Collects R_Error items while work goes on, then throws itself once at the end; Haserror tells
''' whether anything was collected.
''' </summary>
<Serializable()> _
Public Class R_Exception
    Inherits System.Exception
    Private loErrors As List(Of R_Error)

    Public ReadOnly Property Haserror() As Boolean
        Get
            Return loErrors.Count > 0
        End Get
    End Property

    Public Sub New()
        loErrors = New List(Of R_Error)
    End Sub
    ''' <summary>
    ''' As in R_Error, a given list is kept by reference, and Nothing gives a new empty list.
    ''' </summary>
    Public Sub New(ByVal poErrors As List(Of R_Error))
        Me.New()
        If poErrors IsNot Nothing Then
            loErrors = poErrors
        Else
            loErrors = New List(Of R_Error)
        End If
    End Sub

    ''' <summary>
    ''' ErrorList and GetErrorList both return the same live list, not a copy.
    ''' </summary>
    Public ReadOnly Property ErrorList() As List(Of R_Error)
        Get
            Return loErrors
        End Get
    End Property

    Public Function GetErrorList() As List(Of R_Error)
        Return loErrors
    End Function

    Public Sub Add(ByVal poError As R_Error)
        loErrors.Add(poError)
    End Sub
    Public Sub Add(ByVal pcErrNo As String, ByVal pcErrDescp As String)
        loErrors.Add(New R_Error(pcErrNo, pcErrDescp))
    End Sub
    Public Sub Add(ByVal pcErrNo As String, ByVal pcErrDescp As String, ByVal poErrorDetails As List(Of R_ErrorDetail))
        loErrors.Add(New R_Error(pcErrNo, pcErrDescp, poErrorDetails))
    End Sub

    ''' <summary>
    ''' Builds one error that has exactly one detail.
    ''' </summary>
    Public Sub Add(ByVal pcErrNo As String, ByVal pcErrDescp As String, ByVal pcErrDtNo As String, ByVal pcErrDtDescp As String)
        Dim loRError As R_Error

        loRError = New R_Error(pcErrNo, pcErrDescp)
        loRError.ErrorDetails.Add(New R_ErrorDetail(pcErrDtNo, pcErrDtDescp))

        Add(loRError)
    End Sub

    ''' <summary>
    ''' Turns any exception into R_Error items. A SoapException is parsed from its message text, a
    ''' FaultException of R_ServiceExceptions adds its Detail list, and an R_Exception adds its own
    ''' list. Any other exception becomes one error numbered from the Visual Basic Err.Number, and
    ''' Nothing is ignored.
    ''' </summary>
    Public Sub Add(ByVal poException As System.Exception)
        Dim loSoapEx As SoapException
        Dim lcErrors() As String
        Dim lcErrorSingle() As String
        Dim lcError() As String
        Dim lnCounter As Integer
        Dim lcErrNo As String
        Dim lcErrDescp As String
        Dim loRError As R_Error = Nothing

        If TypeOf (poException) Is SoapException Then
            loSoapEx = poException
            Dim loList As New List(Of R_Error)

            ' This reads back the format built by ConvertAndThrowToSOAPExceptionIfErrors. Each
            ' non-empty "@" segment becomes one R_Error, so "@@" between errors adds none: its
            ' first "|" part is the error and the later parts are its details.
            lcErrors = loSoapEx.Message.Split("@".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            ' Example: "Bad input`E01|Field empty`D01@@Other`E02" yields E01 "Bad input" with
            ' detail D01 "Field empty", then E02 "Other". A part with no "`" gets the number
            ' "001".
            For Each lcErrorLine As String In lcErrors
                lcErrorSingle = lcErrorLine.Split("|".ToCharArray)
                lnCounter = 1
                For Each lcErrDtl As String In lcErrorSingle
                    If lnCounter = 1 Then
                        ' The description sits before the "`" and the number after it, in the
                        ' order ConvertAndThrowToSOAPExceptionIfErrors writes them.
                        lcError = lcErrDtl.Split("`".ToCharArray)
                        If lcError.Count > 1 Then
                            lcErrNo = lcError(1)
                        Else
                            lcErrNo = "001"
                        End If

                        lcErrDescp = lcError(0)
                        loRError = New R_Error(lcErrNo, lcErrDescp)
                    Else
                        lcError = lcErrDtl.Split("`".ToCharArray)
                        If lcError.Count > 1 Then
                            lcErrNo = lcError(1)
                        Else
                            lcErrNo = "001"
                        End If

                        lcErrDescp = lcError(0)
                        loRError.ErrorDetails.Add(New R_ErrorDetail(lcErrNo, lcErrDescp))
                    End If

                    lnCounter = lnCounter + 1
                Next

                loList.Add(loRError)
            Next
            ' Errors go into a local list and are added together once the whole message has been
            ' parsed.
            loErrors.AddRange(loList)
            loSoapEx = Nothing
        Else
            If TypeOf (poException) Is FaultException(Of R_ServiceExceptions) Then
                loErrors.AddRange(DirectCast(poException, FaultException(Of R_ServiceExceptions)).Detail.Exceptions)
            Else
                If TypeOf (poException) Is R_Exception Then
                    loErrors.AddRange(DirectCast(poException, R_Exception).GetErrorList())
                Else
                    If poException IsNot Nothing Then
                        ' Without a TargetSite only the message is kept; otherwise detail "01"
                        ' names the failing method and its declaring type.
                        If poException.TargetSite Is Nothing Then
                            Add(Err.Number.ToString, poException.Message)
                        Else
                            ' A message that mentions "Serial Number" gets a fixed contact detail
                            ' instead of the method name.
                            If poException.Message.Contains("Serial Number") Then
                                Add(Err.Number.ToString, poException.Message, "01", "Please contact Northwind")
                            Else
                                Add(Err.Number.ToString, poException.Message, "01", "function " & poException.TargetSite.Name & " on object " & poException.TargetSite.DeclaringType.FullName)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Before throwing, errors whose trimmed description equals "ErrLang" in any case are removed.
    ''' The throw happens whenever the list was non-empty on entry, even if the filter empties it.
    ''' </summary>
    Public Sub ThrowExceptionIfErrors()
        If loErrors.Count > 0 Then
            loErrors = loErrors.Where(Function(x) x.ErrDescp.Trim.Equals("ErrLang", StringComparison.InvariantCultureIgnoreCase) = False).ToList()
            Throw Me
        End If
    End Sub

    ''' <summary>
    ''' Wraps all errors in R_ServiceExceptions and throws a FaultException with an empty reason;
    ''' Add on the receiving side reads Detail.Exceptions back.
    ''' </summary>
    Public Sub ConvertAndThrowToServiceExceptionIfErrors()
        Dim loServiceExceptions As R_ServiceExceptions
        If loErrors.Count > 0 Then
            loServiceExceptions = New R_ServiceExceptions
            loServiceExceptions.Add(Me)
            Throw New FaultException(Of R_ServiceExceptions)(loServiceExceptions, "")
        End If
    End Sub

    ''' <summary>
    ''' Builds one message in the form Add parses: errors joined by "@@", each written as
    ''' description`number, and each detail added after it with a "|" prefix. Example: E01 "Bad
    ''' input" with detail D01 "Field empty" gives "Bad input`E01|Field empty`D01".
    ''' </summary>
    Public Sub ConvertAndThrowToSOAPExceptionIfErrors()
        Dim lcError As String

        If loErrors.Count > 0 Then
            lcError = ""

            For Each loRError As R_Error In loErrors
                lcError += IIf(String.IsNullOrEmpty(lcError), "", "@@") + loRError.ErrDescp.Trim + "`" + loRError.ErrNo.Trim
                If loRError.HasErrorDetail Then
                    For Each loRErrorDt As R_ErrorDetail In loRError.ErrorDetails
                        lcError += IIf(String.IsNullOrEmpty(lcError), "", "|") + loRErrorDt.ErrDescp.Trim + "`" + loRErrorDt.ErrNo.Trim
                    Next
                End If
            Next

            ' The message is cut to 500 characters, which can split the last error or detail
            ' partway through.
            If lcError.Length > 500 Then lcError = lcError.Substring(0, 500)
            Throw New SoapException(lcError, SoapException.ServerFaultCode, "Library")
        End If
    End Sub

End Class


''' <summary>
''' Describes one field of a delimited record: its position, name, CLR type and whether its value is
''' quoted.
''' </summary>
Public Class R_DelimiterFieldParameter

    Private _Order As Integer
    Private _FieldName As String
    Private _FieldType As System.Type
    Private _IsFieldQuoted As Boolean
    Public ReadOnly Property Order As Integer
        Get
            Return _Order
        End Get
    End Property
    Public ReadOnly Property FieldName As String
        Get
            Return _FieldName
        End Get
    End Property
    Public ReadOnly Property FieldType As System.Type
        Get
            Return _FieldType
        End Get
    End Property
    Public Property IsFieldQuoted As Boolean
        Set(value As Boolean)
            _IsFieldQuoted = value
        End Set
        Get
            Return _IsFieldQuoted
        End Get
    End Property

    ''' <summary>
    ''' Private, so every instance goes through the constructor below.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Quoting is kept only when the type's name is String; for other types the flag ends as False,
    ''' whatever was passed. Example: (1, "Amount", GetType(Decimal), True) leaves IsFieldQuoted
    ''' False. The setter can still change it afterwards.
    ''' </summary>
    Public Sub New(ByVal pnOrder As Integer, ByVal pcFieldName As String, ByVal poFieldType As System.Type, Optional ByVal plIsFieldQouted As Boolean = False)
        Me.New()
        _Order = pnOrder
        _FieldName = pcFieldName
        _FieldType = poFieldType
        _IsFieldQuoted = False
        If _FieldType.Name.Trim.Equals(GetType(String).Name.Trim, StringComparison.InvariantCultureIgnoreCase) Then
            _IsFieldQuoted = plIsFieldQouted
        End If
    End Sub
End Class

'R_ServiceExceptions
<System.Runtime.Serialization.DataContract(Name:="R_ServiceExceptions")> _
Public Class R_ServiceExceptions
    ''' <summary>
    ''' The data contract exposes this list under the name Exceptions, and it travels as the
    ''' FaultException detail.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="Exceptions")> _
    Public Exceptions As List(Of R_Error)

    Public Sub New()
        Me.Exceptions = New List(Of R_Error)
    End Sub
    Public Sub Add(ByVal pcErrNo As String, ByVal pcErrDescp As String)
        Exceptions.Add(New R_Error(pcErrNo, pcErrDescp))
    End Sub
    ''' <summary>
    ''' An R_Exception adds its own R_Error objects; any other exception that is not Nothing becomes
    ''' one error holding Err.Number and its message.
    ''' </summary>
    Public Sub Add(ByVal poException As System.Exception)
        If TypeOf (poException) Is R_Exception Then
            Exceptions.AddRange(DirectCast(poException, R_Exception).GetErrorList())
        Else
            If poException IsNot Nothing Then Add(Err.Number.ToString, poException.Message)
        End If
    End Sub
End Class
