''' <summary>
''' One row of the BRIDGE-MIB dot1dBasePortTable, read for one VLAN.
''' </summary>
<Serializable>
Public Class SNMP_Base_PortTable
    Public Property VlanID As Integer
    Public Property BasePort As Long
    Public Property BaseIfPortIndex As Long
    Public Property BasePortCircuit As String
    Public Property BasePortDelayExceededDiscards As Long
    Public Property BasePortMtuExceededDiscards As Long
End Class
