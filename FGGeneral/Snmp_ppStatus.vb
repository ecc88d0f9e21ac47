''' <summary>
''' Kind of SNMP failure that SNMP_Info reports through its ReturnSNMPError event (the codes of
''' SnmpStatusCode: 0 success, -5 timeout).
''' </summary>
<Serializable>
Public Enum Snmp_ppStatus
    Success = 0
    Timeout = -5
End Enum
