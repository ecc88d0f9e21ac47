''' <summary>
''' One IKE (phase 1) tunnel of CISCO-IPSEC-FLOW-MONITOR-MIB cikeTunnelTable.
''' </summary>
<Serializable>
Public Class IPSEC_Tunnel
    ''' <summary>
    ''' TunnelIndex is the numeric row index of cikeTunnelTable, unlike the text indexes of the
    ''' NetScaler rows.
    ''' </summary>
    Public Property TunnelIndex As Long
    ''' <summary>
    ''' The local and the remote end are each described by the same four fields: a type code, then
    ''' value, address and name texts.
    ''' </summary>
    Public Property TunLocalType As Integer
    Public Property TunLocalValue As String
    Public Property TunLocalAddr As String
    Public Property TunLocalName As String
    Public Property TunRemoteType As Integer
    Public Property TunRemoteValue As String
    Public Property TunRemoteAddr As String
    Public Property TunRemoteName As String
    ''' <summary>
    ''' Negotiation mode, Diffie-Hellman group, encryption, hash and authentication are kept as raw
    ''' MIB integers; nothing in this class turns them into names.
    ''' </summary>
    Public Property TunNegoMode As Integer
    Public Property TunDiffHellmanGrp As Integer
    Public Property TunEncryptAlgo As Integer
    Public Property TunHashAlgo As Integer
    Public Property TunAuthMethod As Integer
    ''' <summary>
    ''' Lifetime, active time and the octet and packet counters are Long, while the refresh counts
    ''' and the phase 2 exchange counts are Integer.
    ''' </summary>
    Public Property TunLifeTime As Long
    Public Property TunActiveTime As Long
    Public Property TunSaRefreshThreshold As Integer
    Public Property TunTotalRefreshes As Integer
    Public Property TunInOctets As Long
    Public Property TunInPkts As Long
    Public Property TunInDropPkts As Long
    Public Property TunInNotiFys As Long
    Public Property TunInP2Exchg As Integer
    Public Property TunInP2ExchgInvalids As Integer
    Public Property TunInP2ExchgRejects As Integer
    Public Property TunInP2SaDelRequests As Integer
    Public Property TunOutOctets As Long
    Public Property TunOutPkts As Long
    Public Property TunOutDropPkts As Long
    Public Property TunOutNotiFys As Long
    Public Property TunOutP2Exchg As Integer
    Public Property TunOutP2ExchgInvalids As Integer
    Public Property TunOutP2ExchgRejects As Integer
    Public Property TunOutP2SaDelRequests As Integer
    Public Property TunStatus As Integer
End Class
