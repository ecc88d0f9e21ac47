''' <summary>
''' The devices of the management server.
''' </summary>
<Serializable>
Public Class DeviceSettingsCollection
    Inherits List(Of DeviceSettings)

    Public Sub New()
    End Sub
End Class
