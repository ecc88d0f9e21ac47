''' <summary>
''' One cached chart query on the management server.
''' </summary>
<Serializable>
Public Class ChartCacheConf
    Public Property ChartCacheID As String
    Public Property MonitorType As String
    Public Property deviceip As Long
    Public Property DashboardDescription As String
    Public Property LastQueryTime As Long
End Class
