''' <summary>
''' One IPsec (phase 2) tunnel of CISCO-IPSEC-FLOW-MONITOR-MIB cipSecTunnelTable.
''' </summary>
<Serializable>
Public Class secTunnelEntryPhaseTwo
    Public Property Index As String
    Public Property InSaEncryptAlgorithm As Integer
    Public Property OutSaEncryptAlgorithm As Integer
    Public Property InSaEspAuthAlgorithm As Integer
    Public Property OutSaEspAuthAlgorithm As Integer
    Public Property HcInOctets As Long
    Public Property HcOutOctets As Long
End Class
