''' <summary>
''' One neighbour row of the CISCO-CDP-MIB cdpCacheTable.
''' </summary>
<Serializable>
Public Class SNMP_CiscoCDPCacheEntry
    ''' <summary>
    ''' The table is keyed by cdpCacheIfIndex and cdpCacheDeviceIndex. This text index is kept
    ''' alongside them.
    ''' </summary>
    Public Property Index As String
    Public Property cdpCacheIfIndex As Long
    Public Property cdpCacheDeviceIndex As Long
    Public Property cdpCacheAddressType As Integer
    ''' <summary>
    ''' The address is held as text, not as raw octets. cdpCacheAddressType says which protocol the
    ''' address belongs to.
    ''' </summary>
    Public Property cdpCacheAddress As String
    Public Property cdpCacheVersion As String
    Public Property cdpCacheDeviceId As String
    Public Property cdpCacheDevicePort As String
    Public Property cdpCachePlatform As String
    Public Property cdpCacheCapabilities As String
    Public Property cdpCacheVTPMgmtDomain As String
    Public Property cdpCacheNativeVLAN As Integer
    ''' <summary>
    ''' CISCO-CDP-MIB values: 1 unknown, 2 half duplex, 3 full duplex.
    ''' </summary>
    Public Property cdpCacheDuplex As Integer
    Public Property cdpCacheApplianceID As Integer
    Public Property cdpCacheVlanID As Integer
    Public Property cdpCachePowerConsumption As Long
    Public Property cdpCacheMTU As Long
    Public Property cdpCacheSysName As String
    Public Property cdpCacheSysObjectID As String
    Public Property cdpCachePrimaryMgmtAddrType As Integer
    Public Property cdpCachePrimaryMgmtAddr As String
    Public Property cdpCacheSecondaryMgmtAddr As String
    Public Property cdpCachePhysLocation As String
    ''' <summary>
    ''' A TimeStamp in hundredths of a second of sysUpTime, which getPrettyTimeFromSysUptime can
    ''' format.
    ''' </summary>
    Public Property cdpCacheLastChange As Long
End Class
