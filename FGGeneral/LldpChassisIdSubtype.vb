''' <summary>
''' LLDP-MIB LldpChassisIdSubtype values.
''' </summary>
Public Enum LldpChassisIdSubtype
    chassisComponent = 1
    interfaceAlias = 2
    portComponent = 3
    macAddress = 4
    networkAddress = 5
    interfaceName = 6
    local = 7
End Enum
