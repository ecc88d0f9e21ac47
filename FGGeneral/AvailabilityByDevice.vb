''' <summary>
''' Ping availability of one device over a report period.
''' </summary>
<Serializable>
Public Class AvailabilityByDevice
    Public Property Device As String
    Public Property TimeRange As PredefinedReportTime
    Public Property AvailabilityPercent As Double
    Public Property AvailabilityFailed As Double
    Public Property AvailabilitySuccess As Double
    Public Property TotalAvailability As Double
End Class
