''' <summary>
''' One LLDP neighbour joined to the local interface it was seen on.
''' </summary>
<Serializable>
Public Class SNMP_LLDP_Interface
    Public Property DeviceID As String
    Public Property RemotePortDescription As String
    Public Property RemoteSystem As String
    Public Property RemoteChassisID As String
    Public Property RemoteHostname As String
    Public Property RemoteLocalPortNum As Long
    Public Property LocalIfIndex As Long
    Public Property RemoteManagementAddress As List(Of String) = New List(Of String)
End Class
