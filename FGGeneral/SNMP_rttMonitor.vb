''' <summary>
''' Probe protocol of an IP SLA monitor, numbered as rttMonEchoAdminProtocol (CISCO-RTTMON-TC-MIB
''' RttMonProtocol), because the value is written to the device as it is.
''' </summary>
<Serializable>
Public Enum IPSLA_RTT_Monitor_Protocols
    icmpEcho = 2
    tcpConnect = 24
    udpJitter = 27
End Enum

''' <summary>
''' An IP SLA (rttMon) monitor to create on a Cisco device: the columns of the control, echo and
''' schedule tables that setSNMP_IPSLA_Monitor writes.
''' </summary>
<Serializable>
Public Class SNMP_rttMonitor
    Public Property rttMonCtrlAdminIndex As Integer
    Public Property rttMonCtrlAdminRttType As Integer
    Public Property rttMonCtrlAdminTag As String
    Public Property rttMonCtrlAdminFrequency As Integer
    Public Property rttMonEchoAdminProtocol As IPSLA_RTT_Monitor_Protocols
    Public Property rttMonEchoAdminSourceAddress As String
    ''' <summary>Dotted IPv4 address of the target.</summary>
    Public Property rttMonEchoAdminTartgetAddress As String
    Public Property rttMonEchoAdminTartgetAddressString As String
    Public Property rttMonEchoAdminPktDataRequestSize As Integer
    Public Property rttMonEchoAdminTargetPort As Integer
    Public Property rttMonEchoAdminControlEnable As Integer
    ''' <summary>TimeTicks, hundredths of a second.</summary>
    Public Property rttMonScheduleAdminRttStartTime As Long
    Public Property rttMonScheduleAdminRttLife As Integer

    Public Sub New()
    End Sub
End Class
