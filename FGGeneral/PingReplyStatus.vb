''' <summary>
''' Answer of a ping or an ARP request: Status is True when the address replied.
''' </summary>
<Serializable>
Public Class PingReplyStatus
    Public Property Status As Boolean
    Public Property StatusText As String
    Public Property IPAddress As String
    Public Property RTT As Long
    Public Property TTL As Integer
    Public Property Buffer As Byte()
    Public Property MacAddress As String

    Public Sub New()
    End Sub
End Class
