''' <summary>
''' Settings of one network discovery scan of an IPv4 range (INET_ATON numbers).
''' </summary>
<Serializable>
Public Class DiscoverySettings
    Public Property Descriptions As String
    Public Property NetworkAgentID As String
    Public Property StartIP As Long
    Public Property EndIP As Long
    Public Property SNMPTimeout As Integer
    Public Property ICMPTimeout As Integer
    Public Property WMITimeout As Integer
    Public Property useArp As Boolean
    Public Property useIcmp As Boolean
    Public Property useSNMP As Boolean
    Public Property useWMI As Boolean
    Public Property Credentials As List(Of DeviceCredential)
End Class
