''' <summary>
''' The BRIDGE-MIB dot1dStp scalars of a bridge.
''' </summary>
<Serializable>
Public Class SNMP_Dot1dSTP
    Public Property ProtocolSpecification As StpProtocolSpecification
    Public Property STPPriority As Integer
    ''' <summary>
    ''' TimeTicks: hundredths of a second since the last topology change.
    ''' </summary>
    Public Property TimeSinceTopologyChange As Long
    Public Property TopChanges As Integer
    Public Property DesignatedRoot As String
    Public Property RootCost As Integer
    Public Property RootPort As Integer
    ''' <summary>
    ''' MaxAge through HoldTime are the timers in use, learned from the root. The Bridge values
    ''' below are this bridge's own. All are in hundredths of a second.
    ''' </summary>
    Public Property MaxAge As Integer
    Public Property HelloTime As Integer
    Public Property HoldTime As Integer
    Public Property ForwardDely As Integer
    Public Property BridgeMaxAge As Integer
    Public Property BridgeHelloTime As Integer
    Public Property BridgeForwardDelay As Integer
End Class
