''' <summary>
''' LLDP-MIB LldpPortIdSubtype values.
''' </summary>
Public Enum LldpPortIdSubtype
    interfaceAlias = 1
    portComponent = 2
    macAddress = 3
    networkAddress = 4
    interfaceName = 5
    agentCircuitId = 6
    local = 7
End Enum
