''' <summary>
''' An interface with its trunk state and access VLAN.
''' </summary>
<Serializable>
Public Class SNMP_Interface_VLAN_conf
    Public Property IfInterface As SNMP_Interface
    Public Property InterfaceTrunkState As SNMP_InterfaceTrunkState
    Public Property InterfaceAccess As SNMP_InterfaceAccess
End Class
