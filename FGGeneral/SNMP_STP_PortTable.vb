''' <summary>
''' One row of the BRIDGE-MIB dot1dStpPortTable.
''' </summary>
<Serializable>
Public Class SNMP_STP_PortTable
    Public Property Port As Integer
    Public Property PortPriority As Integer
    ''' <summary>
    ''' dot1dStpPortState, from 1 disabled to 6 broken, as in StpPortState.
    ''' </summary>
    Public Property PortState As StpPortState
    Public Property PortEnable As StpPortEnable
    Public Property PortPathCost As Integer
    Public Property PortDesignatedRoot As String
    Public Property PortDesignatedCost As Integer
    Public Property PortDesignatedBridge As String
    Public Property PortDesignatedPort As String
    Public Property PortForwardTransitions As Integer
    ''' <summary>
    ''' dot1dStpPortPathCost stops at 65535. The 32-bit column carries the larger costs of faster
    ''' links.
    ''' </summary>
    Public Property PortPathCost32 As Integer
End Class
