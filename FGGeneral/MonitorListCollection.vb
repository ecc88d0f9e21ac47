''' <summary>
''' A list of monitor configurations.
''' </summary>
<Serializable>
Public Class MonitorListCollection
    Inherits List(Of SNMPMonitorConfiguration)

    Public Sub New()
    End Sub
End Class
