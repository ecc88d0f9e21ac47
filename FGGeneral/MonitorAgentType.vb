''' <summary>
''' What collects the readings of a monitor. snmp and SNMPMonitor are one value.
''' </summary>
<Serializable>
Public Enum MonitorAgentType
    snmp = 1
    SNMPMonitor = 1
End Enum
