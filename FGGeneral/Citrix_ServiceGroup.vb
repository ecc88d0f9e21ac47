''' <summary>
''' One row of the NetScaler service group member table.
''' </summary>
<Serializable>
Public Class Citrix_ServiceGroup
    ''' <summary>
    ''' A group member row has the same shape as Citrix_Service but adds Primary* address fields,
    ''' ServerName and Weight. Several names differ slightly (SurgeCount, AvgSvrTTFB,
    ''' TicksSinceLastChange), so code that copies between the two classes has to map each property
    ''' by hand.
    ''' </summary>
    Public Property Index As String
    Public Property Name As String
    Public Property PrimaryIPAddress As String
    Public Property GslbSiteName As String
    Public Property GroupFullName As String
    Public Property Fullname As String
    Public Property PrimaryInetAddress As String
    Public Property ServerName As String
    Public Property TrafficDomain As String
    Public Property PrimaryPort As Integer
    Public Property ServiceType As Integer
    Public Property State As Integer
    Public Property Weight As Integer
    Public Property AvgTransactionTime As Integer
    ''' <summary>
    ''' PrimaryInetAddressType says how to read PrimaryInetAddress; in INET-ADDRESS-MIB, 1 is IPv4
    ''' and 2 is IPv6.
    ''' </summary>
    Public Property PrimaryInetAddressType As Integer
    ''' <summary>
    ''' As in Citrix_Service, the counters from here down are Long, so large totals do not overflow.
    ''' </summary>
    Public Property MaxReqPerConn As Long
    Public Property EstablishedConn As Long
    Public Property ActiveConn As Long
    Public Property SurgeCount As Long
    Public Property TotalRequests As Long
    Public Property TotalRequestBytes As Long
    Public Property TotalResponses As Long
    Public Property TotalResponseBytes As Long
    Public Property TotalPktsRecvd As Long
    Public Property TotalPktsSent As Long
    Public Property TotalSynsRecvd As Long
    Public Property AvgSvrTTFB As Long
    Public Property TotalJsTransactions As Long
    Public Property dosQDepth As Long
    Public Property CurClntConnections As Long
    Public Property RequestRate As Long
    Public Property RxBytesRate As Long
    Public Property TxBytesRate As Long
    Public Property SynfloodRate As Long
    Public Property TicksSinceLastChange As Long
End Class
