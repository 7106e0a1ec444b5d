Imports System.Linq.Expressions

''' <summary>
''' The per-call context: a dictionary of values by key, and a streaming context of its own. Each
''' thread has its own, since each service call runs on a thread of its own.
''' </summary>
Public Class R_Context
    <ThreadStatic()> Private Shared _Context As Dictionary(Of String, Object)
    <ThreadStatic()> Private Shared _StreamingContext As Dictionary(Of String, Object)

    Public Shared Sub R_SetContext(ByVal poData As Dictionary(Of String, Object))
        _Context = poData
    End Sub

    Public Shared Sub R_SetContext(ByVal pcKey As String, ByVal poObject As Object)
        _SetValue(_Context, pcKey, poObject)
    End Sub

    Public Shared Function R_GetContext(ByVal pcKey As String) As Object
        Return _GetValue(_Context, pcKey)
    End Function

    ''' <summary>
    ''' Nothing before anything was set.
    ''' </summary>
    Public Shared Function R_GetContext() As Dictionary(Of String, Object)
        Return _Context
    End Function

    Public Shared Sub R_SetStreamingContext(ByVal poData As Dictionary(Of String, Object))
        _StreamingContext = poData
    End Sub

    Public Shared Sub R_SetStreamingContext(ByVal pcKey As String, ByVal poObject As Object)
        _SetValue(_StreamingContext, pcKey, poObject)
    End Sub

    Public Shared Function R_GetStreamingContext(ByVal pcKey As String) As Object
        Return _GetValue(_StreamingContext, pcKey)
    End Function

    Public Shared Function R_GetStreamingContext() As Dictionary(Of String, Object)
        Return _StreamingContext
    End Function

    ''' <summary>
    ''' The library's own reads of the context, such as the CULTURE of R_Utility.R_GetMessage.
    ''' </summary>
    Public Shared Function _GetInternalContext() As Dictionary(Of String, Object)
        Return R_GetContext()
    End Function

    Public Shared Function _GetInternalContext(ByVal pcKey As String) As Object
        Return R_GetContext(pcKey)
    End Function

    ''' <summary>
    ''' Sets one key, making the dictionary when there is none.
    ''' </summary>
    Private Shared Sub _SetValue(ByRef poContext As Dictionary(Of String, Object), ByVal pcKey As String, ByVal poObject As Object)
        If poContext Is Nothing Then poContext = New Dictionary(Of String, Object)
        poContext(pcKey) = poObject
    End Sub

    ''' <summary>
    ''' The key's value, or Nothing.
    ''' </summary>
    Private Shared Function _GetValue(ByVal poContext As Dictionary(Of String, Object), ByVal pcKey As String) As Object
        Dim loResult As Object = Nothing
        If poContext IsNot Nothing Then poContext.TryGetValue(pcKey, loResult)
        Return loResult
    End Function
End Class
