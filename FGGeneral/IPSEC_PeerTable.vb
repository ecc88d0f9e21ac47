''' <summary>
''' One IKE peer of CISCO-IPSEC-FLOW-MONITOR-MIB cikePeerTable.
''' </summary>
<Serializable>
Public Class IPSEC_PeerTable
    Public Property PeerLocalAddr As String
End Class
