''' <summary>
''' Kind of a DeviceCredential. The names are also the keys of the credential groups in the
''' scanner's credentials screen (ToString). SNMPV2 and GenericSNMPv2 are one value.
''' </summary>
<Serializable>
Public Enum DeviceCredentialType
    WMI = 0
    SNMP = 1
    VMware = 2
    HTTP = 3
    HTTPS = 4
    Telnet = 5
    SSH = 6
    LDAP = 7
    LDAPS = 8
    ' DMTF Redfish login; AuthProtocol says HTTP or HTTPS.
    Redfish = 9
    ActiveDirectory = 10
    SAN = 11
    vCenter = 12
    SNMPV2 = 13
    GenericSNMPv2 = 13
End Enum
