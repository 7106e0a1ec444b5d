Imports log4net
Imports log4net.Appender

Public Class LoggerTests
    <Fact>
    Public Sub Logger_WritesErrorsAndDetails_AtEachLevel()
        Dim loAppender As New MemoryAppender
        ' A MemoryAppender on the repository of R_LoggerBase's assembly captures the events, which
        ' are then filtered by this logger's name.
        log4net.Config.BasicConfigurator.Configure(LogManager.GetRepository(GetType(R_LoggerBase).Assembly), loAppender)
        Dim loLogger As New R_LoggerBase(GetType(LoggerTests))
        Dim loEx As New R_Exception
        ' An R_Exception logs one trimmed "[No] description" line per error, then one indented
        ' "[detail No]" line per detail, at the level of the call; a plain exception or text logs
        ' only its message.
        loEx.Add("12", " Bad value ", "01", "Field X")

        loLogger.Error(loEx)
        loLogger.Debug(loEx)
        loLogger.Info(New Exception("plain"))
        loLogger.Error("text")

        Dim lcLines = loAppender.GetEvents().Where(Function(x) x.LoggerName = GetType(LoggerTests).FullName).Select(Function(x) x.Level.Name & " " & x.RenderedMessage)
        Assert.Equal(New String() {"ERROR [12] Bad value", "ERROR    [detail 01] Field X", "DEBUG [12] Bad value", "DEBUG    [detail 01] Field X", "INFO plain", "ERROR text"}, lcLines.ToArray)
    End Sub
End Class
