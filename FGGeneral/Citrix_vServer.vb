''' <summary>
''' One row of the NetScaler virtual server table.
''' </summary>
<Serializable>
Public Class Citrix_vServer
    ''' <summary>
    ''' Compared with Citrix_Service, this row holds only address, port, type, state and traffic
    ''' counters. Port, Type and State stay Integer, and every counter from CurClntConnections down
    ''' is Long.
    ''' </summary>
    Public Property Index As String
    Public Property Name As String
    Public Property IPAddress As String
    Public Property Port As Integer
    Public Property Type As Integer
    Public Property State As Integer
    Public Property CurClntConnections As Long
    Public Property CurSrvConnections As Long
    Public Property SurgeCount As Long
    Public Property TotalRequests As Long
    Public Property TotalRequestBytes As Long
    Public Property TotalResponses As Long
    Public Property TotalResponseBytes As Long
    Public Property TotalPktsRecvd As Long
    Public Property TotalPktsSent As Long
End Class
