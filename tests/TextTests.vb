Imports System.IO
Imports System.Text

Public Class TextItem
    Public Property Code As String
    Public Property Qty As Integer
End Class

Public Class TextHeader
    Public Property Mark As String
    Public Property Name As String
End Class

''' <summary>
''' Checks R_Text reading and writing of fixed-length and delimited files, including header/detail
''' files, against the literal file text.
''' </summary>
Public Class TextTests
    Private ReadOnly _Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
    ''' <summary>
    ''' The fields are listed Qty first, yet the column order follows the first argument: Code takes
    ''' 5 characters, then Qty takes 3, so "BB    22" reads as Code "BB" and Qty 22.
    ''' </summary>
    Private ReadOnly _FixedFields As New List(Of R_FixedLengthFieldParameter) From {New R_FixedLengthFieldParameter(2, "Qty", 3, GetType(Integer)), New R_FixedLengthFieldParameter(1, "Code", 5, GetType(String))}
    ''' <summary>
    ''' Code takes a fourth argument, True; the write tests show such values written inside double
    ''' quotes.
    ''' </summary>
    Private ReadOnly _DelimitedFields As New List(Of R_DelimiterFieldParameter) From {New R_DelimiterFieldParameter(1, "Code", GetType(String), True), New R_DelimiterFieldParameter(2, "Qty", GetType(Integer))}

    ''' <summary>
    ''' Writes text only when some is given, so the same helper also names output files and files
    ''' that do not exist.
    ''' </summary>
    Private Function _File(pcName As String, Optional pcText As String = Nothing) As String
        Dim lcPath As String = Path.Combine(_Folder, pcName)
        If pcText IsNot Nothing Then File.WriteAllText(lcPath, pcText)
        Return lcPath
    End Function

    ''' <summary>
    ''' Ends every line, the last one included, with Environment.NewLine to match what the writer
    ''' produces.
    ''' </summary>
    Private Shared Function _Lines(ParamArray pcLines As String()) As String
        Return String.Concat(pcLines.Select(Function(x) x & Environment.NewLine))
    End Function

    Private Shared Function _Describe(poList As IEnumerable(Of TextItem)) As String
        Return String.Join(";", poList.Select(Function(x) x.Code & "=" & x.Qty))
    End Function

    <Fact>
    Public Sub ReadFromFile_FixedLength_SkipsHeader_StopsAtMaxRecord()
        ' Lines end in vbLf only; the first line is skipped as a header, and pnMaxRecord 2 stops
        ' reading before "CCC  333".
        Dim lcFile As String = _File("fixed.txt", "CODE QTY" & vbLf & "A      1" & vbLf & "BB    22" & vbLf & "CCC  333" & vbLf)
        Assert.Equal("A=1;BB=22", _Describe(R_Text.R_ReadFromFile(Of TextItem)(lcFile, _FixedFields, pnMaxRecord:=2)))
    End Sub

    <Fact>
    Public Sub ReadFromFile_Delimited_QuotedString()
        ' The quoted "A,1" keeps its comma as part of Code.
        Dim lcFile As String = _File("items.csv", "Code,Qty" & vbLf & """A,1"",5" & vbLf & "B,6" & vbLf)
        Assert.Equal("A,1=5;B=6", _Describe(R_Text.R_ReadFromFile(Of TextItem)(lcFile, _DelimitedFields)))
    End Sub

    <Fact>
    Public Sub ReadFromFile_LogErrorAndContinue_WritesTheErrorFile()
        ' Under LogErrorAndContinue, "B,x", whose Qty is not an integer, is left out of the result
        ' and its text goes to the error file, while A and C are still read.
        Dim lcFile As String = _File("bad.csv", "Code,Qty" & vbLf & "A,1" & vbLf & "B,x" & vbLf & "C,3" & vbLf)
        Dim lcErrorFile As String = _File("bad.err")
        Assert.Equal("A=1;C=3", _Describe(R_Text.R_ReadFromFile(Of TextItem)(lcFile, _DelimitedFields, pcErrorFile:=lcErrorFile, peErrorMode:=R_Text.R_ErrorMode.LogErrorAndContinue)))
        Assert.Contains("B,x", File.ReadAllText(lcErrorFile))
    End Sub

    <Fact>
    Public Sub ReadAndWrite_CheckTheirParameters()
        ' A missing input file is reported as "Please set File Name"; LogErrorAndContinue without
        ' an error file reports "Please set ErrorFile" even though this file is missing too; a
        ' blank output name fails like the first case.
        Dim loEx = Assert.Throws(Of R_Exception)(Function() R_Text.R_ReadFromFile(Of TextItem)(_File("none.csv"), _DelimitedFields))
        Assert.Equal("Please set File Name", loEx.ErrorList.Single.ErrDescp)
        loEx = Assert.Throws(Of R_Exception)(Function() R_Text.R_ReadFromFile(Of TextItem)(_File("none.txt"), _FixedFields, peErrorMode:=R_Text.R_ErrorMode.LogErrorAndContinue))
        Assert.Equal("Please set ErrorFile", loEx.ErrorList.Single.ErrDescp)
        loEx = Assert.Throws(Of R_Exception)(Sub() R_Text.R_WriteToFile(New List(Of TextItem), " ", _FixedFields))
        Assert.Equal("Please set File Name", loEx.ErrorList.Single.ErrDescp)
    End Sub

    <Fact>
    Public Sub WriteToFile_FixedLength_FromListAndTable_WithHeader()
        ' With the header, names are cut to the field width ("Code" becomes "Cod"); strings are
        ' padded on the right and numbers aligned to the right, so Code 3 plus Qty 5 gives "A  " +
        ' "    1".
        Dim loList As New List(Of TextItem) From {New TextItem With {.Code = "A", .Qty = 1}, New TextItem With {.Code = "B", .Qty = 22}}
        Dim lcFile As String = _File("out.txt")
        R_Text.R_WriteToFile(loList, lcFile, New List(Of R_FixedLengthFieldParameter) From {New R_FixedLengthFieldParameter(1, "Code", 3, GetType(String)), New R_FixedLengthFieldParameter(2, "Qty", 5, GetType(Integer))}, True)
        Assert.Equal(_Lines("Cod  Qty", "A      1", "B     22"), File.ReadAllText(lcFile))

        ' A DataTable made by R_ConvertTo writes the same rows with no header line; with Code 5
        ' and Qty 3, row A becomes "A    " + "  1".
        Dim loTable As DataTable = R_Utility.R_ConvertTo(loList)
        R_Text.R_WriteToFile(loTable, lcFile, _FixedFields)
        Assert.Equal(_Lines("A      1", "B     22"), File.ReadAllText(lcFile))
    End Sub

    <Fact>
    Public Sub WriteToFile_Delimited_FromListAndTable_InTheEncodingGiven()
        ' With no encoding given, "Ä" is written as "?", while UTF8 keeps it; "\t" is passed as
        ' two characters yet produces a real tab, and Code stays quoted in both files.
        Dim loList As New List(Of TextItem) From {New TextItem With {.Code = "Ä", .Qty = 1}}
        Dim lcFile As String = _File("out.csv")
        R_Text.R_WriteToFile(loList, lcFile, _DelimitedFields, plWithHeader:=True)
        Assert.Equal(_Lines("Code,Qty", """?"",1"), File.ReadAllText(lcFile))

        R_Text.R_WriteToFile(R_Utility.R_ConvertTo(loList), lcFile, _DelimitedFields, "\t", plWithHeader:=True, poEncoding:=Encoding.UTF8)
        Assert.Equal(_Lines("Code" & vbTab & "Qty", """Ä""" & vbTab & "1"), File.ReadAllText(lcFile))
    End Sub

    <Fact>
    Public Sub HdDtFile_FixedLength_ReadThenWrittenBackTheSame()
        ' By default, a line starting with "@" in the one-character Mark field is a header with a
        ' 5-character Name, and the detail lines after it belong to it; writing the result back
        ' reproduces the text exactly.
        Dim lcText As String = _Lines("@Head1", "A      1", "B      2", "@Head2", "C      3")
        Dim loHeaderFields As New List(Of R_FixedLengthFieldParameter) From {New R_FixedLengthFieldParameter(1, "Mark", 1, GetType(String)), New R_FixedLengthFieldParameter(2, "Name", 5, GetType(String))}
        Dim loRead = R_Text.R_ReadHdDtFile(Of TextHeader, TextItem)(_File("hd.txt", lcText), loHeaderFields, _FixedFields)
        Assert.Equal("Head1:A=1;B=2|Head2:C=3", String.Join("|", loRead.Select(Function(x) x.Key.Name & ":" & _Describe(x.Value))))

        R_Text.R_WriteHdDtFile(loRead, _File("hd2.txt"), loHeaderFields, _FixedFields)
        Assert.Equal(lcText, File.ReadAllText(_File("hd2.txt")))
    End Sub

    <Fact>
    Public Sub HdDtFile_Delimited_ReadThenWrittenBackTheSame()
        ' With MasterIfEnds, a line ending in ";@" is a header, so Name is field 1 and Mark field
        ' 2; D;4 follows Head2 and is grouped under it.
        Dim lcText As String = _Lines("Head1;@", "A;1", "Head2;@", "C;3", "D;4")
        Dim loHeaderFields As New List(Of R_DelimiterFieldParameter) From {New R_DelimiterFieldParameter(1, "Name", GetType(String)), New R_DelimiterFieldParameter(2, "Mark", GetType(String))}
        Dim loDetailFields As New List(Of R_DelimiterFieldParameter) From {New R_DelimiterFieldParameter(1, "Code", GetType(String)), New R_DelimiterFieldParameter(2, "Qty", GetType(Integer))}
        Dim loRead = R_Text.R_ReadHdDtFile(Of TextHeader, TextItem)(_File("hd.csv", lcText), loHeaderFields, loDetailFields, ";", peSelectorMode:=R_Text.R_SelectorMode.MasterIfEnds)
        Assert.Equal("Head1:A=1|Head2:C=3;D=4", String.Join("|", loRead.Select(Function(x) x.Key.Name & ":" & _Describe(x.Value))))

        R_Text.R_WriteHdDtFile(loRead, _File("hd2.csv"), loHeaderFields, loDetailFields, ";", peSelectorMode:=R_Text.R_SelectorMode.MasterIfEnds)
        Assert.Equal(lcText, File.ReadAllText(_File("hd2.csv")))
    End Sub
End Class
