' Reads and writes flat text files, fixed-width or delimited, either one record per line or as
' master/detail groups, using FileHelpers runtime class builders. Each read and write method sorts
' the caller's field parameters by Order, builds a record class from them at runtime, and hands
' that class to a FileHelperEngine or MasterDetailEngine. For master/detail reads and for all
' writes, reflection helpers copy values by member name between the generated records and the
' caller's objects or DataTable rows. Single-record reads go through a DataTable and
' R_Utility.R_ConvertTo instead. Every writer first reads an empty file named by _EMPTY_TEXT,
' creating it in the working directory when absent. Each read and write method collects exceptions
' in an R_Exception and calls ThrowExceptionIfErrors only after its Finally cleanup.
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.ComponentModel
Imports FileHelpers
Imports FileHelpers.MasterDetail
Imports FileHelpers.RunTime

''' <summary>
''' Every member is Shared, and each call builds its own builders and engines as locals. The only
''' thing calls share is the empty file on disk named by _EMPTY_TEXT.
''' </summary>
Public Class R_Text
    ''' <summary>
    ''' This is a relative path, so it resolves against the process's current directory. Writers
    ''' create it as a zero-length file when it is missing, then read it through the engine they
    ''' just configured.
    ''' </summary>
    Private Const _EMPTY_TEXT As String = "Empty.txt"

    ''' <summary>
    ''' Each method maps these four members one-to-one onto FileHelpers CommonSelector. That
    ''' selector decides which lines are masters; every other line is treated as a detail of the
    ''' master before it.
    ''' </summary>
    Public Enum R_SelectorMode
        ''' <summary>
        ''' Master starts with selector (VB: Left(RowValue, 1) = cSelector)
        ''' </summary>
        MasterIfBegins
        ''' <summary>
        ''' Master ends with selector (VB: Right(RowValue, 1) = cSelector)
        ''' </summary>
        MasterIfEnds
        ''' <summary>
        ''' Master Nama = Code + " " + Selector + " " + Name
        ''' </summary>
        MasterIfContains
        ''' <summary>
        ''' Master enclosed within selector (VB: Left(RowValue, 1) = cSelector && Right(RowValue, 1) = cSelector)
        ''' </summary>
        MasterIfEnclosed
    End Enum

    ''' <summary>
    ''' Error Mode
    ''' </summary>
    Public Enum R_ErrorMode
        ''' <summary>
        ''' Log Error dan lanjutkan proses
        ''' </summary>
        LogErrorAndContinue
        ''' <summary>
        ''' Throw exception 
        ''' </summary>
        ThrowException
    End Enum

    '========================== FIXED LENGTH (.TXT)
#Region "Fixed Length"
#Region "Read Header Detail"
    Public Shared Function R_ReadHdDtFile(Of H, D)(ByVal pcFileName As String,
                                 ByVal poHeaderParameterFields As List(Of R_FixedLengthFieldParameter),
                                 ByVal poDetailParameterFields As List(Of R_FixedLengthFieldParameter),
                                 Optional ByVal peSelectorMode As R_SelectorMode = R_SelectorMode.MasterIfBegins,
                                 Optional ByVal pcSelector As String = "@",
                                 Optional ByVal pcErrorFile As String = "",
                                 Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException) As Dictionary(Of H, List(Of D))
        ' Any exception raised inside the Try is stored here rather than propagating, so the
        ' Finally block always runs before loEx gets to act on it.
        Dim loEx As New R_Exception
        Dim loHeaderFileHelper As FixedLengthClassBuilder = Nothing
        Dim loDetailFileHelper As FixedLengthClassBuilder = Nothing
        Dim loMasterDetailHelper As MasterDetailEngine = Nothing
        Dim laMasterDetailItems As MasterDetails(Of Object, Object)()

        ' This starts as an empty dictionary. If nothing is assigned before the method returns,
        ' the caller gets an empty result.
        Dim loResult As New Dictionary(Of H, List(Of D))
        ' This default stays in effect when peSelectorMode holds a value outside the four enum
        ' members, because the Select Case below has no Case Else.
        Dim loCommonSelector As CommonSelector = CommonSelector.MasterIfBegins

        Try
            ' This check comes first, so a log-mode call without an error file path fails before
            ' any file is opened. Log mode always needs somewhere to save the rejected lines.
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' File.Exists returns False for Nothing, empty and missing paths, so all three end
            ' here with the same message. The test runs on the path as given; trimming happens
            ' after it.
            If Not File.Exists(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Set Enumerator             
            Select Case peSelectorMode
                Case R_SelectorMode.MasterIfBegins
                    loCommonSelector = CommonSelector.MasterIfBegins
                Case R_SelectorMode.MasterIfContains
                    loCommonSelector = CommonSelector.MasterIfContains
                Case R_SelectorMode.MasterIfEnclosed
                    loCommonSelector = CommonSelector.MasterIfEnclosed
                Case R_SelectorMode.MasterIfEnds
                    loCommonSelector = CommonSelector.MasterIfEnds
            End Select

            'Order the Parameter fields
            poHeaderParameterFields = poHeaderParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Header
            'FileHelperEngine, define by header and detail using ClassBuilder
            loHeaderFileHelper = New FixedLengthClassBuilder(GetType(H).Name.Trim)
            ' Fields are added in ascending Order, which fixes their positions in the line.
            ' OrderBy is stable, so parameters with equal Order keep their list order. The class
            ' takes H's name but only the parameter fields, not H's members.
            With loHeaderFileHelper
                For Each loFieldParam In poHeaderParameterFields
                    ' Each field consumes FieldLength characters in turn, so a field starts right
                    ' after the sum of the lengths before it. Example: lengths 3, 10, 5 place the
                    ' third field at characters 14 to 18. TrimMode.Both strips the padding from
                    ' parsed values.
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                Next
                ' AllowVariableLength lets a line's last field be shorter or longer than declared,
                ' instead of raising an error for lines that don't match the summed widths.
                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                ' Blank lines are skipped instead of being parsed as empty records, so a trailing
                ' newline or spacer lines create no entries.
                .IgnoreEmptyLines = True
            End With

            'Order the Parameter fields
            poDetailParameterFields = poDetailParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Detail
            loDetailFileHelper = New FixedLengthClassBuilder(GetType(D).Name.Trim)
            ' The detail layout follows the same rules as the header layout. Its class is named
            ' after D, and it must match the lines that are not masters.
            With loDetailFileHelper
                For Each loFieldParam In poDetailParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                Next
                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            'Set master Datail helper
            loMasterDetailHelper = New MasterDetailEngine(
                                            loHeaderFileHelper.CreateRecordClass,
                                            loDetailFileHelper.CreateRecordClass,
                                            loCommonSelector,
                                            pcSelector.Trim)

            ' SaveAndContinue makes the engine record bad lines and keep going instead of
            ' throwing. Those lines are simply missing from the dictionary; only the error file
            ' shows them.
            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' The result is an array with one MasterDetails entry per master line, each holding
            ' instances of the two generated record classes rather than H or D.
            laMasterDetailItems = loMasterDetailHelper.ReadFile(pcFileName)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' This is reached only after ReadFile returns. If the read throws, no error file
                ' is written and control goes straight to the Catch.
                loMasterDetailHelper.ErrorManager.SaveErrors(pcErrorFile)
            End If

            ' Each master record becomes a new H by copying its public fields into same-named
            ' properties, and its details become a List(Of D) the same way. Keys are fresh
            ' objects, so under default reference equality none collide. If H overrides Equals,
            ' two equal masters make ToDictionary throw, and that exception is collected into
            ' loEx.
            loResult = laMasterDetailItems _
                            .ToDictionary(Function(x) _ConvertFileDTOObject(Of H)(x.Master),
                                          Function(x) _ConvertFileDTOCollection(Of D)(x.Details).ToList)


        Catch ex As Exception
            ' The exception is only recorded here. Cleanup runs first, and loEx is consulted after
            ' the Try block ends.
            loEx.Add(ex)
        Finally
            ' These lines only drop the local references; nothing is closed or disposed.
            If loHeaderFileHelper IsNot Nothing Then loHeaderFileHelper = Nothing
            If loDetailFileHelper IsNot Nothing Then loDetailFileHelper = Nothing
            If loMasterDetailHelper IsNot Nothing Then loMasterDetailHelper = Nothing
        End Try
        ' This runs after cleanup and is loEx's chance to raise whatever was collected before
        ' loResult is returned.
        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function
#End Region

#End Region
    '========================== FIXED LENGTH DELIMITER (.CSV/ .txt)

#Region "Read Header Detail Delimiter"
    Public Shared Function R_ReadHdDtFile(Of H, D)(ByVal pcFileName As String,
                             ByVal poHeaderParameterFields As List(Of R_DelimiterFieldParameter),
                             ByVal poDetailParameterFields As List(Of R_DelimiterFieldParameter),
                             Optional ByVal pcDelimiter As String = ",",
                             Optional ByVal plIsDoubleQuotedString As Boolean = False,
                             Optional ByVal peSelectorMode As R_SelectorMode = R_SelectorMode.MasterIfBegins,
                             Optional ByVal pcSelector As String = "@",
                             Optional ByVal pcErrorFile As String = "",
                             Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException) As Dictionary(Of H, List(Of D))
        Dim loEx As New R_Exception
        Dim loHeaderFileHelper As DelimitedClassBuilder = Nothing
        Dim loDetailFileHelper As DelimitedClassBuilder = Nothing
        Dim loMasterDetailHelper As MasterDetailEngine = Nothing
        Dim laMasterDetailItems As MasterDetails(Of Object, Object)()

        Dim loResult As New Dictionary(Of H, List(Of D))
        Dim loCommonSelector As CommonSelector = CommonSelector.MasterIfBegins

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' A delimiter that is Nothing or blank falls back to a comma. Other values are used
            ' untrimmed, so " ;" stays two characters when passed to the builders.
            If String.IsNullOrWhiteSpace(pcDelimiter) Then pcDelimiter = ","
            If Not File.Exists(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Set Enumerator             
            Select Case peSelectorMode
                Case R_SelectorMode.MasterIfBegins
                    loCommonSelector = CommonSelector.MasterIfBegins
                Case R_SelectorMode.MasterIfContains
                    loCommonSelector = CommonSelector.MasterIfContains
                Case R_SelectorMode.MasterIfEnclosed
                    loCommonSelector = CommonSelector.MasterIfEnclosed
                Case R_SelectorMode.MasterIfEnds
                    loCommonSelector = CommonSelector.MasterIfEnds
            End Select

            'Order the Parameter fields
            poHeaderParameterFields = poHeaderParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Header
            'FileHelperEngine, define by header and detail using ClassBuilder
            loHeaderFileHelper = New DelimitedClassBuilder(GetType(H).Name.Trim,
                                                           pcDelimiter)
            ' Header fields are sorted by Order and matched by position: the n-th delimited value
            ' on a master line goes to the n-th field.
            With loHeaderFileHelper
                For Each loFieldParam In poHeaderParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                    ' Quoting is turned on only for fields whose type name is String. It applies
                    ' to all such fields when plIsDoubleQuotedString is set, or to one field
                    ' through its IsFieldQuoted flag. Fields of other types are left unquoted.
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                     loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        ' LastField is the field added in this same iteration, so the quote flag
                        ' lands on the parameter just processed.
                        .LastField.FieldQuoted = True
                    End If
                Next

                ' Blank lines are skipped, so they never become masters or details.
                .IgnoreEmptyLines = True
            End With

            'Order the Parameter fields
            poDetailParameterFields = poDetailParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Detail
            loDetailFileHelper = New DelimitedClassBuilder(GetType(D).Name.Trim,
                                                           pcDelimiter)
            ' The detail layout uses the same delimiter and quoting rules, and its class is named
            ' after D.
            With loDetailFileHelper
                For Each loFieldParam In poDetailParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                       loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If
                Next

                .IgnoreEmptyLines = True
            End With

            'Set master Datail helper
            loMasterDetailHelper = New MasterDetailEngine(
                                            loHeaderFileHelper.CreateRecordClass,
                                            loDetailFileHelper.CreateRecordClass,
                                            loCommonSelector,
                                            pcSelector.Trim)

            ' In log mode, unparsable lines are recorded and left out of the result instead of
            ' ending the read.
            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' Returns one entry per master, with the details that follow it, as instances of the
            ' generated classes.
            laMasterDetailItems = loMasterDetailHelper.ReadFile(pcFileName)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' The error file is written only when the read itself returned.
                loMasterDetailHelper.ErrorManager.SaveErrors(pcErrorFile)
            End If

            ' Master fields are copied into H properties and detail fields into D properties by
            ' exact name. Members with no counterpart keep their defaults.
            loResult = laMasterDetailItems _
                            .ToDictionary(Function(x) _ConvertFileDTOObject(Of H)(x.Master),
                                          Function(x) _ConvertFileDTOCollection(Of D)(x.Details).ToList)

        Catch ex As Exception
            ' The exception is recorded and cleanup still runs.
            loEx.Add(ex)
        Finally
            If loHeaderFileHelper IsNot Nothing Then loHeaderFileHelper = Nothing
            If loDetailFileHelper IsNot Nothing Then loDetailFileHelper = Nothing
            If loMasterDetailHelper IsNot Nothing Then loMasterDetailHelper = Nothing
        End Try
        ' loEx acts on any collected exception before the dictionary is returned.
        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function
#End Region

#Region "Write Header Detail Text"
    ''' <summary>
    ''' Writes a Dictionary(Of H, List(Of D)) as a fixed-width master/detail file: each key becomes
    ''' a master line followed by its list as detail lines. Any existing file at pcFileName is
    ''' deleted first. An empty list writes a master with no details.
    ''' </summary>
    Public Shared Sub R_WriteHdDtFile(Of H, D)(ByVal poList As Dictionary(Of H, List(Of D)),
                               ByVal pcFileName As String,
                               ByVal poHeaderParameterFields As List(Of R_FixedLengthFieldParameter),
                               ByVal poDetailParameterFields As List(Of R_FixedLengthFieldParameter),
                               Optional ByVal peSelectorMode As R_SelectorMode = R_SelectorMode.MasterIfBegins,
                               Optional ByVal pcSelector As String = "@",
                               Optional ByVal pcErrorFile As String = "",
                               Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                               Optional ByVal poEncoding As Encoding = Nothing)
        Dim loHeaderRecordType As Type = Nothing
        Dim loDetailRecordType As Type = Nothing
        Dim loEx As New R_Exception
        Dim loHeaderFileHelper As FixedLengthClassBuilder = Nothing
        Dim loDetailFileHelper As FixedLengthClassBuilder = Nothing
        Dim loMasterDetailHelper As MasterDetailEngine = Nothing
        Dim laMasterDetailItems As MasterDetails(Of Object, Object)()
        Dim loCommonSelector As CommonSelector = CommonSelector.MasterIfBegins

        Try
            'Validate Mandatory
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                ' Log mode needs an error file path; this fails before the output file is touched.
                Throw New Exception("Please set ErrorFile")
            End If

            ' Only a blank name is rejected. Unlike the readers, the file does not have to exist,
            ' since it is created by the write.
            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            ' The old file is removed so the output never mixes with earlier content, even if the
            ' write later fails.
            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Set Enumerator             
            Select Case peSelectorMode
                Case R_SelectorMode.MasterIfBegins
                    loCommonSelector = CommonSelector.MasterIfBegins
                Case R_SelectorMode.MasterIfContains
                    loCommonSelector = CommonSelector.MasterIfContains
                Case R_SelectorMode.MasterIfEnclosed
                    loCommonSelector = CommonSelector.MasterIfEnclosed
                Case R_SelectorMode.MasterIfEnds
                    loCommonSelector = CommonSelector.MasterIfEnds
            End Select

            'Order the Parameter fields
            poHeaderParameterFields = poHeaderParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Header
            'FileHelperEngine, define by header and detail using ClassBuilder
            loHeaderFileHelper = New FixedLengthClassBuilder(GetType(H).Name.Trim)
            ' The header layout is built in Order sequence, and each field's FieldLength sets its
            ' width in the output line.
            With loHeaderFileHelper
                For Each loFieldParam In poHeaderParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                Next

                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            'Order the Parameter fields
            poDetailParameterFields = poDetailParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Detail
            loDetailFileHelper = New FixedLengthClassBuilder(GetType(D).Name.Trim)
            ' The detail layout is built the same way. Detail values are written in these widths
            ' under each master.
            With loDetailFileHelper
                For Each loFieldParam In poDetailParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                Next

                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            'Set master Datail helper
            loHeaderRecordType = loHeaderFileHelper.CreateRecordClass
            ' Both generated types are kept in locals because the conversion below needs them as
            ' targets for the caller's H and D objects.
            loDetailRecordType = loDetailFileHelper.CreateRecordClass
            loMasterDetailHelper = New MasterDetailEngine(
                                            loHeaderRecordType,
                                            loDetailRecordType,
                                            loCommonSelector,
                                            pcSelector.Trim)

            ' With no encoding given, ASCII is used, and Encoding.ASCII writes any non-ASCII
            ' character as a question mark.
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            loMasterDetailHelper.Encoding = poEncoding

            ' SaveAndContinue lets records that fail to write be logged instead of throwing.
            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            'Get Empty Master DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' This creates a zero-length file in the working directory. Close releases the
                ' handle so the engine can open the same file right after.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            ' Runs a read of the shared empty file through the engine before the data is built.
            ' laMasterDetailItems is reassigned from poList right below.
            laMasterDetailItems = loMasterDetailHelper.ReadFile(_EMPTY_TEXT)

            'Fill Data
            laMasterDetailItems = poList _
                                    .Select(Function(x) New MasterDetails(_ConvertObject(Of H)(x.Key, loHeaderRecordType),
                                                                          _ConvertCollection(Of D)(x.Value, loDetailRecordType).ToArray)) _
                                    .ToArray


            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' Each key is converted by _ConvertObject, which copies H's properties into the header
            ' record's same-named public fields; each list becomes an array of detail records the
            ' same way. Entries are written in the order the dictionary enumerates them.
            loMasterDetailHelper.WriteFile(pcFileName, laMasterDetailItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' This is saved only when WriteFile completed without throwing.
                loMasterDetailHelper.ErrorManager.SaveErrors(pcErrorFile)
            End If


        Catch ex As Exception
            ' Recorded so the Finally block runs before loEx acts.
            loEx.Add(ex)
        Finally
            If loHeaderFileHelper IsNot Nothing Then loHeaderFileHelper = Nothing
            If loDetailFileHelper IsNot Nothing Then loDetailFileHelper = Nothing
            If loMasterDetailHelper IsNot Nothing Then loMasterDetailHelper = Nothing
        End Try
        ' loEx acts on anything collected, after the local references are cleared.
        loEx.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "Write Header Detail Delimiter"
    ''' <summary>
    ''' Delimited form of the master/detail writer. The pipeline is the same as the fixed-width
    ''' writer, but values are joined with pcDelimiter and String fields can be quoted.
    ''' </summary>
    Public Shared Sub R_WriteHdDtFile(Of H, D)(ByVal poList As Dictionary(Of H, List(Of D)),
                               ByVal pcFileName As String,
                               ByVal poHeaderParameterFields As List(Of R_DelimiterFieldParameter),
                               ByVal poDetailParameterFields As List(Of R_DelimiterFieldParameter),
                               Optional ByVal pcDelimiter As String = ",",
                               Optional ByVal plIsDoubleQuotedString As Boolean = False,
                               Optional ByVal peSelectorMode As R_SelectorMode = R_SelectorMode.MasterIfBegins,
                               Optional ByVal pcSelector As String = "@",
                               Optional ByVal pcErrorFile As String = "",
                               Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                               Optional ByVal poEncoding As Encoding = Nothing)
        Dim loHeaderRecordType As Type = Nothing
        Dim loDetailRecordType As Type = Nothing
        Dim loEx As New R_Exception
        Dim loHeaderFileHelper As DelimitedClassBuilder = Nothing
        Dim loDetailFileHelper As DelimitedClassBuilder = Nothing
        Dim loMasterDetailHelper As MasterDetailEngine = Nothing
        Dim laMasterDetailItems As MasterDetails(Of Object, Object)()
        Dim loCommonSelector As CommonSelector = CommonSelector.MasterIfBegins

        Try
            'Validate Mandatory
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' A blank file name is rejected. A missing file is fine, because the write creates it.
            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            ' Deleting first means a failed write leaves no old file behind at that path.
            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Set Enumerator             
            Select Case peSelectorMode
                Case R_SelectorMode.MasterIfBegins
                    loCommonSelector = CommonSelector.MasterIfBegins
                Case R_SelectorMode.MasterIfContains
                    loCommonSelector = CommonSelector.MasterIfContains
                Case R_SelectorMode.MasterIfEnclosed
                    loCommonSelector = CommonSelector.MasterIfEnclosed
                Case R_SelectorMode.MasterIfEnds
                    loCommonSelector = CommonSelector.MasterIfEnds
            End Select

            'Order the Parameter fields
            poHeaderParameterFields = poHeaderParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Header
            'FileHelperEngine, define by header and detail using ClassBuilder
            loHeaderFileHelper = New DelimitedClassBuilder(GetType(H).Name.Trim,
                                                           pcDelimiter)
            ' The sorted order of the header fields becomes the column order of master lines.
            With loHeaderFileHelper
                For Each loFieldParam In poHeaderParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    ' Only fields whose type name is String get quotes, either all of them through
                    ' plIsDoubleQuotedString or individually through IsFieldQuoted.
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                    loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If
                Next

                .IgnoreEmptyLines = True
            End With

            'Order the Parameter fields
            poDetailParameterFields = poDetailParameterFields.OrderBy(Function(x) x.Order).ToList
            'Set Detail
            loDetailFileHelper = New DelimitedClassBuilder(GetType(D).Name.Trim,
                                                           pcDelimiter)
            ' Detail columns follow the sorted detail parameters, using the same delimiter and
            ' quoting rules.
            With loDetailFileHelper
                For Each loFieldParam In poDetailParameterFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                       loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If
                Next

                .IgnoreEmptyLines = True
            End With

            'Set master Datail helper
            loHeaderRecordType = loHeaderFileHelper.CreateRecordClass
            ' The detail record type is the target class for converting each D in the value lists.
            loDetailRecordType = loDetailFileHelper.CreateRecordClass
            loMasterDetailHelper = New MasterDetailEngine(
                                            loHeaderRecordType,
                                            loDetailRecordType,
                                            loCommonSelector,
                                            pcSelector.Trim)
            ' ASCII is used when no encoding is given, and Encoding.ASCII turns non-ASCII
            ' characters into question marks.
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            loMasterDetailHelper.Encoding = poEncoding
            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            'Get Empty Master DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' This creates the shared empty file if it is absent, and closes it at once so the
                ' engine can open it.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            laMasterDetailItems = loMasterDetailHelper.ReadFile(_EMPTY_TEXT)

            'Fill Data
            laMasterDetailItems = poList _
                                    .Select(Function(x) New MasterDetails(_ConvertObject(Of H)(x.Key, loHeaderRecordType),
                                                                          _ConvertCollection(Of D)(x.Value, loDetailRecordType).ToArray)) _
                                    .ToArray


            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loMasterDetailHelper.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' Masters and details are written in dictionary enumeration order, each master
            ' followed by its converted detail records.
            loMasterDetailHelper.WriteFile(pcFileName, laMasterDetailItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' Errors are saved only after a completed write.
                loMasterDetailHelper.ErrorManager.SaveErrors(pcErrorFile)
            End If


        Catch ex As Exception
            ' Recorded for loEx, which acts after cleanup.
            loEx.Add(ex)
        Finally
            If loHeaderFileHelper IsNot Nothing Then loHeaderFileHelper = Nothing
            If loDetailFileHelper IsNot Nothing Then loDetailFileHelper = Nothing
            If loMasterDetailHelper IsNot Nothing Then loMasterDetailHelper = Nothing
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub
#End Region

    ''' <summary>
    ''' Builds one poType instance per DataRow and copies each column into the public field whose
    ''' name matches the column name exactly. Columns without a field are skipped. A value that
    ''' can't be assigned, such as DBNull into a typed field, is swallowed and the field keeps its
    ''' default. Example: columns CODE and NAME against fields CODE, NAME, QTY fill two fields and
    ''' leave QTY at its type's default.
    ''' </summary>
    Private Shared Function _ConvertCollection(ByVal poTable As DataTable,
                                               ByVal poType As Type) As IList(Of Object)
        Dim loResult As IList(Of Object) = New List(Of Object)

        Dim loEntity As Object
        ' Rows are visited in table order, so output lines keep that order. An empty table gives
        ' an empty list.
        For Each loRow As DataRow In poTable.Rows
            loEntity = Activator.CreateInstance(poType)

            For Each loColumn As DataColumn In loRow.Table.Columns
                Try
                    Dim loField As FieldInfo = loEntity.GetType.GetField(loColumn.ColumnName)
                    If loField Is Nothing Then Continue For
                    loField.SetValue(loEntity, loRow(loColumn.ColumnName))
                Catch ex As Exception

                End Try
            Next
            loResult.Add(loEntity)
        Next

        Return loResult
    End Function

    ''' <summary>
    ''' Public helper that maps every item of a non-generic list through _ConvertFileDTOObject and
    ''' keeps their order. It turns the detail arrays of master/detail reads into typed lists; an
    ''' empty input gives an empty list.
    ''' </summary>
    Public Shared Function _ConvertFileDTOCollection(Of T)(ByVal poList As IList) As IList(Of T)
        Dim loResult As New List(Of T)

        For Each loItem In poList
            loResult.Add(_ConvertFileDTOObject(Of T)(loItem))
        Next

        Return loResult
    End Function

    ''' <summary>
    ''' Copies each public field of poObject, found through its runtime type, into T's public
    ''' property of the same name. A missing or read-only property makes the assignment throw inside
    ''' the Try, so that field is skipped and T keeps its default. A Nothing poObject throws before
    ''' the loop.
    ''' </summary>
    Private Shared Function _ConvertFileDTOObject(Of T)(ByVal poObject As Object) As T
        Dim loResult As T
        Dim loType As Type = poObject.GetType
        Dim loFields As FieldInfo() = loType.GetFields()

        ' T needs a public parameterless constructor, or this call throws. Creating it before the
        ' loop means a record with no matching fields still yields a default T.
        loResult = Activator.CreateInstance(Of T)()
        For Each loField In loFields
            Try
                ' When no property matches, loProperty is Nothing and the SetValue below throws;
                ' the empty Catch turns that into a skip.
                Dim loProperty As PropertyInfo = loResult.GetType.GetProperty(loField.Name)

                Dim loValue As Object = loField.GetValue(poObject)
                loProperty.SetValue(loResult, loValue, Nothing)
            Catch ex As Exception

            End Try
        Next

        Return loResult
    End Function

    ''' <summary>
    ''' This function are mainly use for DTO only, where in properties only have get but now set will causing fileHelper error
    ''' At FieldInfo, Field, Property naming are irelevant. 
    ''' </summary>
    ''' <typeparam name="F"></typeparam>
    ''' <param name="poEntity">Entity object, Eg.:  M_GENDER_ (typeof M_GENDER_ )</param>
    ''' <param name="poType">Expected convertion eg: TestClass</param>
    Private Shared Function _ConvertObject(Of F)(ByVal poEntity As F,
                                                 ByVal poType As Type) As Object
        ' Properties are read from the declared type F, not the runtime type of poEntity, so
        ' properties that only a subclass adds are not copied.
        Dim loType As Type = GetType(F)
        Dim loProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(loType)
        ' poType is the generated record class, and its public fields are the write targets. That
        ' is why entities whose properties only have getters can still be written.
        Dim loResult As Object = Activator.CreateInstance(poType)

        For Each loProperty As PropertyDescriptor In loProperties
            Try
                ' Properties with no same-named field are skipped. A value that can't be assigned,
                ' such as a type mismatch, is swallowed and the field keeps its default.
                Dim loField As FieldInfo = loResult.GetType.GetField(loProperty.Name)
                If loField Is Nothing Then Continue For

                Dim loValue As Object = loProperty.GetValue(poEntity)
                loField.SetValue(loResult, loValue)
            Catch ex As Exception

            End Try
        Next

        Return loResult
    End Function

    Private Shared Function _ConvertCollection(Of F)(ByVal poList As IList(Of F),
                                                     ByVal poType As Type) As IList(Of Object)
        ' Each item goes through _ConvertObject in list order. A Nothing list throws when Select
        ' is called, and an empty list gives an empty result.
        Dim loResult As IList(Of Object) = poList.Select(Function(x) _ConvertObject(Of F)(x, poType)) _
            .ToList

        Return loResult
    End Function

#Region " <<<<<<<<<<<<<<<<<<<<<<<<<<< 			FIXED LENGTH				 >>>>>>>>>>>>>>>>>>>>>>>>>>> "

#Region "Read From File"
    ''' <summary>
    ''' Read From TXT File
    ''' </summary>
    ''' <typeparam name="E"></typeparam>
    ''' <param name="pcFileName">File path</param>
    ''' <param name="poFixedLengthFields">Field</param>
    ''' <param name="pnIgnoreFirstLines">Default 1 : Skip Header</param>
    ''' <param name="pcErrorFile">Error File path</param>
    ''' <param name="peErrorMode">Default ThrowException</param>
    Public Shared Function R_ReadFromFile(Of E)(ByVal pcFileName As String,
                                                ByVal poFixedLengthFields As List(Of R_FixedLengthFieldParameter),
                                                Optional ByVal pnIgnoreFirstLines As Integer = 1,
                                                Optional ByVal pnMaxRecord As Integer = 0,
                                                Optional ByVal pcErrorFile As String = "",
                                                Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException) As List(Of E)
        ' Reads a fixed-width file into List(Of E). A record class is built from the sorted
        ' fields, the engine parses the file into a DataTable, and that table is handed to
        ' R_Utility.R_ConvertTo(Of E), whose result is returned.
        Dim loEx As New R_Exception

        Dim loFileHelper As FixedLengthClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim loResultTbl As DataTable = Nothing
        ' This stays Nothing if the Try fails before the conversion.
        Dim loResult As List(Of E) = Nothing

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            If Not File.Exists(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            'Trim
            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Order the Parameter fields
            poFixedLengthFields = poFixedLengthFields.OrderBy(Function(x) x.Order).ToList

            loFileHelper = New FixedLengthClassBuilder(GetType(E).Name.Trim)
            With loFileHelper
                For Each loFieldParam In poFixedLengthFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With
                Next
                ' A positive value skips that many leading lines; the default 1 drops a heading
                ' row. Zero or a negative value leaves the builder's own setting.
                If pnIgnoreFirstLines > 0 Then
                    .IgnoreFirstLines = pnIgnoreFirstLines
                End If
                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            ' The file is decoded as UTF-8 here, whatever encoding the writers used to produce it.
            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass, Encoding.UTF8)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' A positive pnMaxRecord caps how many records are read, so 100 stops after 100
            ' records. Zero or less reads the whole file.
            If pnMaxRecord > 0 Then
                loResultTbl = loFileHelperEngine.ReadFileAsDT(pcFileName, pnMaxRecord)
            Else
                loResultTbl = loFileHelperEngine.ReadFileAsDT(pcFileName)
            End If

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' In log mode, rejected lines are saved here and the rest still reach the
                ' conversion.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If
            'Convert Table to List collection
            loResult = R_Utility.R_ConvertTo(Of E)(loResultTbl)

        Catch ex As Exception
            ' Recorded so the DataTable is still disposed in Finally.
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
            ' The DataTable is only an intermediate and is disposed once its rows have been
            ' converted, or once the read has failed.
            If loResultTbl IsNot Nothing Then
                loResultTbl.Dispose()
                loResultTbl = Nothing
            End If
        End Try
        loEx.ThrowExceptionIfErrors()

        'Return the list
        Return loResult
    End Function
#End Region

#End Region
    '========================== FIXED LENGTH DELIMITER (.CSV/ .txt)

#Region "Read From File"
    ''' <summary>
    ''' Read from CSV File
    ''' </summary>
    ''' <typeparam name="E"></typeparam>
    ''' <param name="pcFileName">File path</param>
    ''' <param name="poDelimiteFields">Field</param>
    ''' <param name="pcDelimiter">Default :","</param>
    ''' <param name="plIsDoubleQuotedString">Default : False</param>
    ''' <param name="pnIgnoreFirstLines">Default 1 : Skip Header</param>
    ''' <param name="pcErrorFile">Error File path</param>
    ''' <param name="peErrorMode">Default ThrowException</param>
    Public Shared Function R_ReadFromFile(Of E)(ByVal pcFileName As String,
                                                ByVal poDelimiteFields As List(Of R_DelimiterFieldParameter),
                                                Optional ByVal pcDelimiter As String = ",",
                                                Optional ByVal plIsDoubleQuotedString As Boolean = False,
                                                Optional ByVal pnIgnoreFirstLines As Integer = 1,
                                                Optional ByVal pnMaxRecord As Integer = 0,
                                                Optional ByVal pcErrorFile As String = "",
                                                Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException) As List(Of E)
        ' Reads a delimited file into List(Of E) through the same DataTable path as the
        ' fixed-width reader, with an optional per-field or global String quoting rule.
        Dim loEx As New R_Exception

        Dim loFileHelper As DelimitedClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim loResultTbl As DataTable = Nothing
        Dim loResult As List(Of E) = Nothing

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' A Nothing or blank delimiter becomes a comma, so the Trim below never sees Nothing.
            If String.IsNullOrWhiteSpace(pcDelimiter) Then pcDelimiter = ","

            If Not File.Exists(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            'Trim
            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim
            ' The delimiter is trimmed here, so " ; " becomes ";". A delimiter made only of spaces
            ' never gets this far, because it was already replaced by a comma.
            pcDelimiter = pcDelimiter.Trim

            'Order the Parameter fields
            poDelimiteFields = poDelimiteFields.OrderBy(Function(x) x.Order).ToList

            loFileHelper = New DelimitedClassBuilder(GetType(E).Name.Trim,
                                                     pcDelimiter)
            With loFileHelper
                For Each loFieldParam In poDelimiteFields
                    With .AddField(loFieldParam.FieldName,
                                   loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    ' Quotes are expected only around fields whose type name is String, for all of
                    ' them or just those flagged IsFieldQuoted.
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                      loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If
                Next

                ' Only positive values override the builder's own IgnoreFirstLines; the default 1
                ' skips one heading line.
                If pnIgnoreFirstLines > 0 Then
                    .IgnoreFirstLines = pnIgnoreFirstLines
                End If
                .IgnoreEmptyLines = True
            End With

            ' No encoding is passed here, so the engine's default applies to this read.
            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If
            ' A positive pnMaxRecord limits the number of records read; zero or less reads
            ' everything.
            If pnMaxRecord > 0 Then
                loResultTbl = loFileHelperEngine.ReadFileAsDT(pcFileName, pnMaxRecord)
            Else
                loResultTbl = loFileHelperEngine.ReadFileAsDT(pcFileName)
            End If

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' The error file is saved only when the read returned.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If
            'Convert Table to List collection
            loResult = R_Utility.R_ConvertTo(Of E)(loResultTbl)

        Catch ex As Exception
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
            ' The table is disposed on both success and failure, since only the converted list
            ' leaves the method.
            If loResultTbl IsNot Nothing Then
                loResultTbl.Dispose()
                loResultTbl = Nothing
            End If
        End Try
        loEx.ThrowExceptionIfErrors()

        'Return the list
        Return loResult
    End Function
#End Region

    ''' <summary>
    ''' Writes a DataTable as fixed-width lines. The record class is named after the table, each row
    ''' is copied into a record by column name, and an optional heading line is built from the field
    ''' names.
    ''' </summary>
    Public Shared Sub R_WriteToFile(ByVal poTable As DataTable,
                                    ByVal pcFileName As String,
                                    ByVal poFixedLengthFields As List(Of R_FixedLengthFieldParameter),
                                    Optional ByVal plWithHeader As Boolean = False,
                                    Optional ByVal pcErrorFile As String = "",
                                    Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                                    Optional ByVal poEncoding As Encoding = Nothing)
        Dim loEx As New R_Exception
        Dim loFileHelper As FixedLengthClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim laItems As IList(Of Object)

        ' Collects the heading, one right-aligned, width-limited name per field, so it lines up
        ' with the data columns.
        Dim lcHeader As New StringBuilder
        Dim lnLenCopy As Integer = 0

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            'Validate Mandatory 

            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            ' Any existing output is removed first, so the file holds only this run's lines.
            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Order the Parameter fields
            poFixedLengthFields = poFixedLengthFields.OrderBy(Function(x) x.Order).ToList

            ' The record class takes the trimmed table name. Only the parameter fields exist in
            ' it, so table columns without a parameter are not written.
            loFileHelper = New FixedLengthClassBuilder(poTable.TableName.Trim)
            With loFileHelper
                For Each loFieldParam In poFixedLengthFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    'Set Header
                    If plWithHeader Then
                        ' The heading cell copies at most FieldLength characters of the name.
                        ' Example: "CODE" in a width of 6 becomes "  CODE", and "DESCRIPTION" in a
                        ' width of 5 becomes "DESCR". The heading's length therefore equals the
                        ' sum of all field lengths.
                        lnLenCopy = CInt(IIf(loFieldParam.FieldName.Length < loFieldParam.FieldLength,
                                             loFieldParam.FieldName.Length,
                                             loFieldParam.FieldLength))

                        lcHeader.Append(loFieldParam.FieldName.Substring(0, lnLenCopy) _
                                        .PadLeft(loFieldParam.FieldLength))
                    End If
                Next

                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            ' The generated class is what the engine reads and writes; the empty read below
            ' obtains an array of it.
            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass)
            ' With no encoding given, ASCII is used and non-ASCII characters come out as question
            ' marks.
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            loFileHelperEngine.Encoding = poEncoding

            'Get Empty DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' Creates the shared empty file when absent, closing it so ReadFile can open it.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            ' The empty file yields no records. The next line uses the element type of the
            ' returned array as the class to instantiate for each DataRow.
            laItems = loFileHelperEngine.ReadFile(_EMPTY_TEXT)
            ' Rows become record instances by exact column and field name matching. Unmatched or
            ' unassignable values are left at their defaults.
            laItems = _ConvertCollection(poTable, laItems.GetType.GetElementType)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' HeaderText is written ahead of the data, so the heading appears as the first line of
            ' the file.
            If plWithHeader Then
                loFileHelperEngine.HeaderText = lcHeader.ToString
            End If

            ' Records are written in DataTable row order, each padded or cut to the field widths.
            loFileHelperEngine.WriteFile(pcFileName, laItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' This is saved only when the write finished without throwing.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If

        Catch ex As Exception
            ' Recorded so cleanup runs before loEx acts.
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' List form of the fixed-width writer. The record class is named after E, and values come from
    ''' E's properties through _ConvertObject instead of DataTable columns.
    ''' </summary>
    Public Shared Sub R_WriteToFile(Of E)(ByVal poList As IList(Of E),
                                    ByVal pcFileName As String,
                                    ByVal poFixedLengthFields As List(Of R_FixedLengthFieldParameter),
                                    Optional ByVal plWithHeader As Boolean = False,
                                    Optional ByVal pcErrorFile As String = "",
                                    Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                                    Optional ByVal poEncoding As Encoding = Nothing)
        Dim loEx As New R_Exception
        Dim loFileHelper As FixedLengthClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim laItems As IList(Of Object)

        Dim lcHeader As New StringBuilder
        Dim lnLenCopy As Integer = 0

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            'Validate Mandatory 

            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Order the Parameter fields
            poFixedLengthFields = poFixedLengthFields.OrderBy(Function(x) x.Order).ToList

            ' The record class takes E's name, but its fields come only from the sorted
            ' parameters.
            loFileHelper = New FixedLengthClassBuilder(GetType(E).Name.Trim)
            With loFileHelper
                For Each loFieldParam In poFixedLengthFields
                    With .AddField(loFieldParam.FieldName, loFieldParam.FieldLength, loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    'Set Header
                    If plWithHeader Then
                        ' Each heading cell is the field name cut to FieldLength and right-aligned
                        ' in that width. For example, "QTY" in 5 becomes "  QTY".
                        lnLenCopy = CInt(IIf(loFieldParam.FieldName.Length < loFieldParam.FieldLength,
                                             loFieldParam.FieldName.Length,
                                             loFieldParam.FieldLength))

                        lcHeader.Append(loFieldParam.FieldName.Substring(0, lnLenCopy) _
                                        .PadLeft(loFieldParam.FieldLength))
                    End If
                Next

                .FixedMode = Global.FileHelpers.FixedMode.AllowVariableLength
                .IgnoreEmptyLines = True
            End With

            ' The effective encoding is the one assigned on the next line: poEncoding, or ASCII
            ' when none is given.
            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass, Encoding.UTF8)
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            loFileHelperEngine.Encoding = poEncoding

            'Get Empty DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' Creates the shared empty file when absent, closing it so the engine can open it.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            laItems = loFileHelperEngine.ReadFile(_EMPTY_TEXT)
            ' The element type of the empty read's array is the conversion target, and each E's
            ' properties fill its same-named public fields.
            laItems = _ConvertCollection(Of E)(poList, laItems.GetType.GetElementType)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If

            ' When requested, the heading built in the field loop becomes the first line of the
            ' file.
            If plWithHeader Then
                loFileHelperEngine.HeaderText = lcHeader.ToString
            End If

            ' Items are written in list order; an empty list writes no data lines.
            loFileHelperEngine.WriteFile(pcFileName, laItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' The error file is written only after the write returns.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If

        Catch ex As Exception
            ' Recorded so cleanup still runs.
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub

#Region " <<<<<<<<<<<<<<<<<<<<<<<<<<< 		FIXED LENGTH DELIMITER			>>>>>>>>>>>>>>>>>>>>>>>>>>> "

#Region "Write To File"

    ''' <summary>
    ''' Write to CSV File
    ''' </summary>
    ''' <param name="poTable">Data</param>
    ''' <param name="pcFileName">File path</param>
    ''' <param name="poDelimiteFields">Field</param>
    ''' <param name="pcDelimiter">Default :","</param>
    ''' <param name="plIsDoubleQuotedString">Default : False</param>
    ''' <param name="plWithHeader">Default : False</param>
    ''' <param name="pcErrorFile">Error File path</param>
    ''' <param name="peErrorMode">Default ThrowException</param>
    Public Shared Sub R_WriteToFile(ByVal poTable As DataTable,
                                    ByVal pcFileName As String,
                                    ByVal poDelimiteFields As List(Of R_DelimiterFieldParameter),
                                    Optional ByVal pcDelimiter As String = ",",
                                    Optional ByVal plIsDoubleQuotedString As Boolean = False,
                                    Optional ByVal plWithHeader As Boolean = False,
                                    Optional ByVal pcErrorFile As String = "",
                                    Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                                    Optional ByVal poEncoding As Encoding = Nothing)
        ' Writes a DataTable as delimited lines. Each row is copied into a record by column name,
        ' String fields are quoted on request, and an optional heading joins the trimmed field
        ' names with the delimiter.
        Dim loEx As New R_Exception
        Dim loFileHelper As DelimitedClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim laItems As IList(Of Object)

        Dim lcHeader As New StringBuilder

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' A blank or Nothing delimiter becomes a comma. It is not trimmed here, so surrounding
            ' spaces reach the builder as given.
            If String.IsNullOrWhiteSpace(pcDelimiter) Then pcDelimiter = ","

            'Validate Mandatory 
            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            ' Removes any earlier output before writing.
            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Order the Parameter fields
            poDelimiteFields = poDelimiteFields.OrderBy(Function(x) x.Order).ToList

            ' The record class is named after the table, and the delimiter goes to the builder
            ' exactly as passed.
            loFileHelper = New DelimitedClassBuilder(poTable.TableName.Trim,
                                                     pcDelimiter)
            With loFileHelper
                For Each loFieldParam In poDelimiteFields
                    With .AddField(loFieldParam.FieldName,
                                   loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    ' Only String-typed fields get quotes, either globally through
                    ' plIsDoubleQuotedString or per field through IsFieldQuoted.
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                      loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If

                    'Set Header
                    If plWithHeader Then
                        ' Names are joined with the delimiter, except that the two-character text
                        ' \t puts a real tab into the heading. Example: fields ID and NAME with
                        ' ";" give "ID;NAME".
                        If lcHeader.Length > 0 _
                            Then lcHeader.Append(IIf(pcDelimiter.Equals("\t", StringComparison.InvariantCultureIgnoreCase),
                                                     vbTab,
                                                     pcDelimiter))

                        lcHeader.Append(loFieldParam.FieldName.Trim)
                    End If
                Next

                ' Blank lines are ignored by the engine; this setting is part of the shared
                ' layout.
                .IgnoreEmptyLines = True
            End With

            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass)
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            ' ASCII is used unless the caller supplies an encoding, so non-ASCII characters become
            ' question marks.
            loFileHelperEngine.Encoding = poEncoding

            'Get Empty DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' Creates the shared empty file when missing, closing the stream so the read can
                ' open it.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            ' The code takes the element type of the returned array as the record class for the
            ' rows.
            laItems = loFileHelperEngine.ReadFile(_EMPTY_TEXT)
            ' Copies each row's columns into the record's fields of the same name; columns without
            ' a field are dropped.
            laItems = _ConvertCollection(poTable, laItems.GetType.GetElementType)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If


            'Set Header
            If plWithHeader Then
                ' The joined field names are written as the first line.
                loFileHelperEngine.HeaderText = lcHeader.ToString
            End If

            ' One delimited line is written per DataRow, in table order.
            loFileHelperEngine.WriteFile(pcFileName, laItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' The error file is saved only after a completed write.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If

        Catch ex As Exception
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' List form of the delimited writer. The record class is named after E, and each item's
    ''' properties fill the record's same-named fields before writing.
    ''' </summary>
    Public Shared Sub R_WriteToFile(Of E)(ByVal poList As IList(Of E),
                                          ByVal pcFileName As String,
                                          ByVal poDelimiteFields As List(Of R_DelimiterFieldParameter),
                                          Optional ByVal pcDelimiter As String = ",",
                                          Optional ByVal plIsDoubleQuotedString As Boolean = False,
                                          Optional ByVal plWithHeader As Boolean = False,
                                          Optional ByVal pcErrorFile As String = "",
                                          Optional ByVal peErrorMode As R_ErrorMode = R_ErrorMode.ThrowException,
                                          Optional ByVal poEncoding As Encoding = Nothing)
        Dim loEx As New R_Exception
        Dim loFileHelper As DelimitedClassBuilder = Nothing
        Dim loFileHelperEngine As FileHelperEngine = Nothing
        Dim laItems As IList(Of Object)

        Dim lcHeader As New StringBuilder

        Try
            If peErrorMode = R_ErrorMode.LogErrorAndContinue AndAlso String.IsNullOrWhiteSpace(pcErrorFile) Then
                Throw New Exception("Please set ErrorFile")
            End If

            ' A blank delimiter falls back to a comma; other values are kept untrimmed.
            If String.IsNullOrWhiteSpace(pcDelimiter) Then pcDelimiter = ","

            'Validate Mandatory 
            If String.IsNullOrWhiteSpace(pcFileName) Then
                Throw New Exception("Please set File Name")
            End If

            ' Deletes earlier output so the file holds only this list.
            If File.Exists(pcFileName) Then
                File.Delete(pcFileName)
            End If

            pcFileName = pcFileName.Trim
            pcErrorFile = pcErrorFile.Trim

            'Order the Parameter fields
            poDelimiteFields = poDelimiteFields.OrderBy(Function(x) x.Order).ToList

            ' The record class takes E's trimmed type name, while its columns come only from the
            ' sorted parameters.
            loFileHelper = New DelimitedClassBuilder(GetType(E).Name.Trim,
                                                     pcDelimiter)
            With loFileHelper
                For Each loFieldParam In poDelimiteFields
                    With .AddField(loFieldParam.FieldName,
                                   loFieldParam.FieldType)
                        .TrimMode = TrimMode.Both
                    End With

                    ' Quotes apply only to fields whose type name is String.
                    If (plIsDoubleQuotedString OrElse loFieldParam.IsFieldQuoted) AndAlso
                      loFieldParam.FieldType.Name.Trim.Equals(GetType(String).Name.Trim) Then

                        .LastField.FieldQuoted = True
                    End If

                    'Set Header
                    If plWithHeader Then
                        ' A separator goes in front of every name except the first. The text \t
                        ' becomes a real tab, so ID, NAME with "\t" give "ID", a tab, then "NAME".
                        If lcHeader.Length > 0 _
                            Then lcHeader.Append(IIf(pcDelimiter.Equals("\t", StringComparison.InvariantCultureIgnoreCase),
                                                     vbTab,
                                                     pcDelimiter))

                        lcHeader.Append(loFieldParam.FieldName.Trim)
                    End If
                Next

                .IgnoreEmptyLines = True
            End With

            loFileHelperEngine = New FileHelperEngine(loFileHelper.CreateRecordClass)
            ' With no encoding given, ASCII is used and non-ASCII text is written as question
            ' marks.
            If poEncoding Is Nothing Then poEncoding = Encoding.ASCII
            loFileHelperEngine.Encoding = poEncoding

            'Get Empty DetailType
            If Not File.Exists(_EMPTY_TEXT) Then
                ' Ensures the empty file exists and is closed before the engine reads it.
                Dim streamW As StreamWriter = System.IO.File.CreateText(_EMPTY_TEXT)
                streamW.Close()
            End If

            laItems = loFileHelperEngine.ReadFile(_EMPTY_TEXT)
            ' Each E is converted through _ConvertObject into an instance of the array's element
            ' type, in list order.
            laItems = _ConvertCollection(Of E)(poList, laItems.GetType.GetElementType)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                loFileHelperEngine.ErrorManager.ErrorMode = ErrorMode.SaveAndContinue
            End If


            'Set Header
            If plWithHeader Then
                ' The heading becomes the first line when plWithHeader is set.
                loFileHelperEngine.HeaderText = lcHeader.ToString
            End If

            ' Writes one delimited line per converted item; an empty list writes no data lines.
            loFileHelperEngine.WriteFile(pcFileName, laItems)

            If peErrorMode = R_ErrorMode.LogErrorAndContinue Then
                ' Errors are saved only after the write finished.
                loFileHelperEngine.ErrorManager.SaveErrors(pcErrorFile)
            End If

        Catch ex As Exception
            loEx.Add(ex)
        Finally
            If loFileHelper IsNot Nothing Then loFileHelper = Nothing
            If loFileHelperEngine IsNot Nothing Then loFileHelperEngine = Nothing
        End Try
        ' loEx acts on anything collected, once the local references are cleared.
        loEx.ThrowExceptionIfErrors()
    End Sub
#End Region

#End Region


End Class
