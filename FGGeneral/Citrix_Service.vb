''' <summary>
''' One row of the NetScaler service table (NS-ROOT-MIB serviceTable).
''' </summary>
<Serializable>
Public Class Citrix_Service
    ''' <summary>
    ''' Index is kept as text here, while the hardware part classes use a Long index. Every property
    ''' is an auto-property of a Serializable class, so renaming one also renames the backing field
    ''' that binary serialization matches by name.
    ''' </summary>
    Public Property Index As String
    Public Property Name As String
    Public Property IPAddress As String
    Public Property GslbSiteName As String
    Public Property ServiceFullName As String
    ''' <summary>
    ''' InetAddress is read together with InetAddressType; in INET-ADDRESS-MIB a type of 1 means
    ''' IPv4 and 2 means IPv6.
    ''' </summary>
    Public Property InetAddress As String
    Public Property TdId As String
    Public Property Port As Integer
    Public Property Type As Integer
    Public Property State As Integer
    Public Property AvgTransactionTime As Integer
    Public Property InetAddressType As Integer
    Public Property GslbState As Integer
    ''' <summary>
    ''' The counters from here down are Long, so values above Integer.MaxValue (2,147,483,647) still
    ''' fit.
    ''' </summary>
    Public Property MaxReqPerConn As Long
    Public Property EstablishedConn As Long
    Public Property ActiveConn As Long
    Public Property SurgedCount As Long
    Public Property TotalRequests As Long
    Public Property TotalRequestBytes As Long
    Public Property TotalResponses As Long
    Public Property TotalResponseBytes As Long
    Public Property TotalPktsRecvd As Long
    Public Property TotalPktsSent As Long
    Public Property TotalSynsRecvd As Long
    Public Property AvgSrvTTFB As Long
    Public Property TotalJsTransatcions As Long
    Public Property dosQDepth As Long
    Public Property CurClntConnections As Long
    Public Property RequestRate As Long
    Public Property RxBytesRate As Long
    Public Property TxBytesRate As Long
    Public Property SynfloodRate As Long
    Public Property TicksSinceLastStateChange As Long
    Public Property TotalClients As Long
    Public Property TotalServers As Long
    Public Property MaxClients As Long
    Public Property ActiveTransactions As Long
    Public Property CurSrvrConnections As Long
End Class
