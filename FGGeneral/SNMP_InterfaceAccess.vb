''' <summary>
''' The access VLAN of one interface (CISCO-VLAN-MEMBERSHIP-MIB vmVlan).
''' </summary>
<Serializable>
Public Class SNMP_InterfaceAccess
    Public Property IfIndex As Long
    Public Property VlaNId As Integer
End Class
