''' <summary>
''' One entry of the IP-MIB ipNetToMediaTable (ARP table).
''' </summary>
<Serializable>
Public Class SNMP_ipnetToMediaTable
    Public Property IfIndex As String
    Public Property ID As String
    Public Property PhysAddress As String
    Public Property IPAddress As String
End Class
