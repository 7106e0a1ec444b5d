' Wraps a log4net logger obtained for a given type and forwards error, debug and info messages to
' it. The exception overloads of Debug, Info and Error(ex) flatten an R_Exception into one line
' per R_Error, plus an indented line per detail, trimming numbers and descriptions. Other
' exceptions log only their message. Every method goes through the Log property, so assigning Log
' redirects all output.
Imports log4net
Public Class R_LoggerBase

    Private m_Log As ILog

    ''' <summary>
    ''' Private so that callers must supply a type and every instance starts with a logger; a Log of
    ''' Nothing would make every method throw.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(poClassType As Type)
        m_Log = LogManager.GetLogger(poClassType)
    End Sub

    ' Allow the client to get access to the log, making its methods available
    ' directly 
    Public Property Log() As ILog
        Get
            Return m_Log
        End Get
        Set(ByVal value As ILog)
            m_Log = value
        End Set
    End Property

    Public Sub [Error](msg As String)
        Log.Error(msg)
    End Sub

    Public Sub [Error](msg As String, ex As Exception)
        ' For an R_Exception, msg is not written; the exception object itself goes to log4net's
        ' Error(object), not to this class's Error(ex) overload.
        If TypeOf ex Is R_Exception Then
            Log.Error(ex)
        Else
            Log.Error(msg, ex)
        End If
    End Sub

    Public Sub [Error](ex As Exception)
        If TypeOf ex Is R_Exception Then
            ' Example: error "E01 " with two details yields "[E01] desc", then two lines starting
            ' with three spaces and "[detail ...]".
            For Each loError As R_Error In (CType(ex, R_Exception)).ErrorList
                Log.Error("[" & loError.ErrNo.Trim & "] " & loError.ErrDescp.Trim)
                If loError.HasErrorDetail Then
                    For Each loErrorDetail As R_ErrorDetail In loError.ErrorDetails
                        Log.Error("   [detail " & loErrorDetail.ErrNo.Trim & "] " & loErrorDetail.ErrDescp.Trim)
                    Next
                End If
            Next
        Else
            ' Only the message is written, without stack trace or inner exceptions.
            Log.Error(ex.Message)
        End If
    End Sub

    Public Sub Debug(msg As String)
        Log.Debug(msg)
    End Sub

    Public Sub Debug(ex As Exception)
        If TypeOf ex Is R_Exception Then
            For Each loError As R_Error In (CType(ex, R_Exception)).ErrorList
                Log.Debug("[" & loError.ErrNo.Trim & "] " & loError.ErrDescp.Trim)
                If loError.HasErrorDetail Then
                    For Each loErrorDetail As R_ErrorDetail In loError.ErrorDetails
                        Log.Debug("   [detail " & loErrorDetail.ErrNo.Trim & "] " & loErrorDetail.ErrDescp.Trim)
                    Next
                End If
            Next
        Else
            Log.Debug(ex.Message)
        End If
    End Sub

    Public Sub Info(msg As String)
        Log.Info(msg)
    End Sub

    Public Sub Info(ex As Exception)
        If TypeOf ex Is R_Exception Then
            For Each loError As R_Error In (CType(ex, R_Exception)).ErrorList
                Log.Info("[" & loError.ErrNo.Trim & "] " & loError.ErrDescp.Trim)
                If loError.HasErrorDetail Then
                    For Each loErrorDetail As R_ErrorDetail In loError.ErrorDetails
                        Log.Info("   [detail " & loErrorDetail.ErrNo.Trim & "] " & loErrorDetail.ErrDescp.Trim)
                    Next
                End If
            Next
        Else
            Log.Info(ex.Message)
        End If
    End Sub
End Class
