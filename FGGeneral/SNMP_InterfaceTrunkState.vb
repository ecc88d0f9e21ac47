''' <summary>
''' The trunk state of one interface (CISCO-VTP-MIB vlanTrunkPortDynamicStatus).
''' </summary>
<Serializable>
Public Class SNMP_InterfaceTrunkState
    Public Property IfIndex As Long
    Public Property TrunkState As Interface_TrunkState
End Class
