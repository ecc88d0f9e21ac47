''' <summary>
''' Availability of one monitor over a report period.
''' </summary>
<Serializable>
Public Class AvailabilityByMonitor
    Public Property MonitorID As Integer
    Public Property TimeRange As PredefinedReportTime
    Public Property AvailabilityPercent As Double
End Class
