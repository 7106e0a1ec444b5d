Imports System.Globalization
Imports System.Threading

''' <summary>
''' Checks the per-thread context stores of R_Utility: the keyed and whole-dictionary forms of the
''' ordinary context, the separate streaming context, and message lookups that depend on culture.
''' </summary>
Public Class ContextTests
    <Fact>
    Public Sub Context_ByKeyAndWhole_StreamingKeptApart_PerThread()
        ' Both stores are cleared first so that values left on this thread by another test cannot
        ' leak in; once cleared, a whole read and a keyed read both give Nothing.
        R_Utility.R_SetContext(Nothing)
        R_Utility.R_SetStreamingContext(Nothing)
        Assert.Null(R_Utility.R_GetContext())
        Assert.Null(R_Utility.R_GetContext("USER_ID"))

        ' A value set under an enumerator key is read back under the same key, while the streaming
        ' store keeps its own entries: USER_ID is not visible there, and CHUNK is its only key.
        R_Utility.R_SetContext(R_InternalContextVarEnumerator.USER_ID, "admin")
        R_Utility.R_SetStreamingContext("CHUNK", 5)
        Assert.Equal("admin", R_Utility.R_GetContext(R_InternalContextVarEnumerator.USER_ID))
        Assert.Equal(5, R_Utility.R_GetStreamingContext("CHUNK"))
        Assert.Null(R_Utility.R_GetStreamingContext("USER_ID"))
        Assert.Equal(New String() {"CHUNK"}, R_Utility.R_GetStreamingContext().Keys.ToArray)

        ' Setting a whole dictionary replaces the context rather than merging into it, so
        ' COMPANY_ID can be read but the earlier USER_ID is gone.
        R_Utility.R_SetContext(New Dictionary(Of String, Object) From {{"COMPANY_ID", "C1"}})
        Assert.Equal("C1", R_Utility.R_GetContext()("COMPANY_ID"))
        Assert.Null(R_Utility.R_GetContext("USER_ID"))

        ' A fresh thread sees Nothing in both stores, which shows that values set here belong only
        ' to the thread that set them.
        Dim loSeen As Object() = Nothing
        Dim loThread As New Thread(Sub() loSeen = {R_Utility.R_GetContext(), R_Utility.R_GetStreamingContext()})
        loThread.Start()
        loThread.Join()
        Assert.Equal(New Object() {Nothing, Nothing}, loSeen)
        ' Cleared again so that the next test on this thread starts empty.
        R_Utility.R_SetContext(Nothing)
        R_Utility.R_SetStreamingContext(Nothing)
    End Sub

    ''' <summary>
    ''' With no context culture, the thread's UI culture decides the text, and invariant gives
    ''' English; an explicit CultureInfo overrides it, and the id matches in either case, as
    ''' "err001" shows.
    ''' </summary>
    <Fact>
    Public Sub GetMessage_ByTypeAndAssembly_InThreadOrContextCulture()
        Dim loOldCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            R_Utility.R_SetContext(Nothing)
            Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture
            Assert.Equal("Record not found", R_Utility.R_GetMessage(GetType(ContextTests), "ERR001"))
            Assert.Equal("Record not found", R_Utility.R_GetMessage("RCommon.Tests", "err001"))
            Assert.Equal("Data tidak ditemukan", R_Utility.R_GetMessage(GetType(ContextTests), "ERR001", New CultureInfo("id-ID")))

            ' R_GetError and R_GetErrorDetail use the same lookup, putting the id in ErrNo and the
            ' text in ErrDescp.
            Dim loError As R_Error = R_Utility.R_GetError(GetType(ContextTests), "ERR001")
            Assert.Equal("ERR001 Record not found", loError.ErrNo & " " & loError.ErrDescp)
            Dim loDetail As R_ErrorDetail = R_Utility.R_GetErrorDetail(GetType(ContextTests), "ERR001")
            Assert.Equal("ERR001 Record not found", loDetail.ErrNo & " " & loDetail.ErrDescp)

            ' A CULTURE entry in the context takes precedence over the thread's invariant UI
            ' culture, for both the type form and the assembly-name form.
            R_Utility.R_SetContext(R_InternalContextVarEnumerator.CULTURE, "id-ID")
            Assert.Equal("Data tidak ditemukan", R_Utility.R_GetMessage(GetType(ContextTests), "ERR001"))
            Assert.Equal("Data tidak ditemukan", R_Utility.R_GetMessage("RCommon.Tests", "ERR001"))
        Finally
            ' Restores both the context and the thread culture even when an assertion above fails.
            R_Utility.R_SetContext(Nothing)
            Thread.CurrentThread.CurrentUICulture = loOldCulture
        End Try
    End Sub

    ''' <summary>
    ''' Covers three failure shapes: an unknown id gives Nothing, an assembly without such a
    ''' resource gives the id followed by "not found on resources!", and an unknown assembly gives
    ''' text starting "[id] - ".
    ''' </summary>
    <Fact>
    Public Sub GetMessage_MissingIdOrResource()
        Assert.Null(R_Utility.R_GetMessage(GetType(ContextTests), "NOPE"))
        Assert.Equal("ERR001 not found on resources!", R_Utility.R_GetMessage(GetType(R_Utility), "ERR001"))
        Assert.StartsWith("[ERR001] - ", R_Utility.R_GetMessage("NoSuchAssembly", "ERR001"))
    End Sub
End Class
