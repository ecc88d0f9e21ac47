''' <summary>
''' One device as the management server keeps it: its address, its agent and its credentials.
''' </summary>
<Serializable>
Public Class DeviceSettings
    Public Property DeviceID As String
    Public Property IPAddress As String
    Public Property HostName As String
    Public Property NetworkAgentID As String
    Public Property SNMP_SysObjectID As String
    Public Property Status As Integer
    Public Property State As DeviceState
    Public Property CredentialSNMP_ID As String
    Public Property CredentialSNMP As DeviceCredential
    Public Property CredentialWeb_ID As String
    Public Property CredentialWeb As DeviceCredential
End Class
