''' <summary>
''' Plain data holder for one VPN peer: a peer name property plus public tunnel fields for lifetime,
''' status, algorithm codes and octet counts.
''' </summary>
Public Class Cisco_VPN_Peer
    Private _VPN_Peer As String
    Public Property [VPN_Peer]() As String
        Get
            Return _VPN_Peer
        End Get
        Set
            _VPN_Peer = Value
        End Set
    End Property
    Public TunActiveLifetime As Long               '1.3.6.1.4.1.9.9.171.1.3.2.1.3
    Public TunStatus As Integer                    '1.3.6.1.4.1.9.9.171.1.3.2.1.5
    Public TunHashAlgo As Integer                  '1.3.6.1.4.1.9.9.171.1.3.2.1.9
    Public TunAuthMethod As Integer
    Public TunEncryptAlgo As Integer
    ''' <summary>
    ''' Both octet counter pairs are set only by callers; nothing here compares them.
    ''' </summary>
    Public LastTunOctetIn As Long
    Public LastTunOctetOut As Long
    Public TunOctetIn As Long
    Public TunOctetOut As Long


End Class
