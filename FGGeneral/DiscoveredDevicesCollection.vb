''' <summary>
''' The devices of one scan with its counters and the time it took (Stopwatch ticks).
''' </summary>
<Serializable>
Public Class DiscoveredDevicesCollection
    Inherits List(Of DiscoveredDevice)

    Public Property DiscoveredDevices As Integer
    Public Property NotDiscoveredetDevices As Integer
    Public Property DiscoveryTimeTicks As Long

    Public Sub New()
    End Sub
End Class
