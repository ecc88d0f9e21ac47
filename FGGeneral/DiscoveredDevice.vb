''' <summary>
''' What a network scan found out about one address. IPAddress is the address as a number
''' (INET_ATON); RTT is -1 for an address that gave no reply.
''' </summary>
<Serializable>
Public Class DiscoveredDevice
    Public Property IPAddress As Long
    Public Property DNSName As String
    Public Property MacAddress As String
    Public Property RTT As Long
    Public Property Active As Boolean
    Public Property DeviceType As String
    Public Property NetworkAgentID As String
    Public Property SNMPSupport As Boolean
    Public Property SNMPCommunity As String
    Public Property SNMP_OID As String
    Public Property SNMP_SystemDescription As String
    Public Property SNMP_SystemContact As String
    Public Property SNMP_SystemName As String
    Public Property SNMP_SystemLocation As String
    Public Property CredentialSNMP_ID As String
    Public Property WMISupport As Boolean
    Public Property WMIOperatingSystem As String
    Public Property WMIUsername As String
    Public Property WMIPassword As String
    Public Property WMIDomain As String
    Public Property CredentialWMI_ID As String
    Public Property RedfishSupport As Boolean
    Public Property RedfishProduct As String
    Public Property RedfishVendor As String
    Public Property RedfishVersion As String

    Public Sub New()
    End Sub
End Class
