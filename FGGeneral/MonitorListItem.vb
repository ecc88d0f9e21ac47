''' <summary>
''' One monitor in a monitor list; Device is the device's address as an INET_ATON number.
''' </summary>
<Serializable>
Public Class MonitorListItem
    Public Property MonitorID As Integer
    Public Property MonitorType As MonitorType
    Public Property Device As String
End Class
