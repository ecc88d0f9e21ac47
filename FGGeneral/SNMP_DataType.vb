''' <summary>
''' Type of an SNMP value that is sent in a Set or Get request. The callers spell one type in
''' several ways (Int/Integer/Value, TimeTick/TimeTicks, IP/IP_ADDRESS/IPAddress, Gauge/IntegerG32,
''' COUNT64/Counter64): each spelling of one meaning is one value, so Select Case matches it.
''' </summary>
<Serializable>
Public Enum SNMP_DataType
    NULL = 0
    Int = 1
    [Integer] = 1
    Value = 1
    SNMP_Integer = 1
    ASN1Integer = 1
    [String] = 2
    str = 2
    SNMP_String = 2
    SNMP_OctetString = 2
    ASN1OctetString = 2
    TimeTick = 3
    TimeTicks = 3
    ' IP sends the four numbers as an octet string, Address as the IpAddress syntax.
    IP = 4
    IP_ADDRESS = 4
    IPAddress = 4
    SNMP_IP = 4
    Inet = 4
    Address = 5
    COUNT32 = 6
    COUNT64 = 7
    Counter64 = 7
    Gauge = 8
    IntegerG32 = 8
    Counter32 = 6
    Gauge32 = 8
    OctetString = 2
    ' The four numbers of an address as a 4-byte octet string (005's SET path).
    NetAddress = 9
    ObjectIdentifier = 10
    NoSuchInstance = 11
    NoSuchObject = 12
    Unknown = 13
End Enum
