''' <summary>
''' Class untuk tahap 3 process and Upload
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure R_MonitoringReturn
    ''' <summary>
    ''' Svc_R_MonitoringProcess returns this for one R_UploadAndProcessKey. lFinish is an Integer,
    ''' not a Boolean.
    ''' </summary>
    Public IStep As Integer
    Public lFinish As Integer
    Public ProcessStatus As String
End Structure
