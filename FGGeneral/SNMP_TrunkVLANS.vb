''' <summary>
''' The VLAN bitmaps allowed on a trunk port (CISCO-VTP-MIB vlanTrunkPortVlansEnabled, 2k, 3k, 4k).
''' </summary>
<Serializable>
Public Class SNMP_TrunkVLANS
    Public Property VLANS As Byte()
    Public Property VLANS2K As Byte()
    Public Property VLANS3K As Byte()
    Public Property VLANS4K As Byte()
End Class
