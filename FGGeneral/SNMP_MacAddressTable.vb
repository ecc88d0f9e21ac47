''' <summary>
''' One forwarding entry of a switch (BRIDGE-MIB dot1dTpFdbTable), joined to its interface.
''' </summary>
<Serializable>
Public Class SNMP_MacAddressTable
    Public Property PhysAddress As String
    Public Property VlanID As Integer
    Public Property BasePort As Integer
    Public Property Status As Integer
    Public Property IfIndex As Long
End Class
