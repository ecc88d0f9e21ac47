''' <summary>
''' One row of the NetScaler server table (NS-ROOT-MIB serverTable).
''' </summary>
<Serializable>
Public Class Citrix_Server
    Public Property Index As String
    Public Property ServerName As String
    Public Property IPAddress As String
    Public Property FullName As String
    Public Property InetAddress As String
    Public Property State As Integer
    Public Property ServerDelay As Integer
    Public Property InetAddressType As Integer
    Public Property TrafficDomainId As Integer
End Class
