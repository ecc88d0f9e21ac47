''' <summary>
''' BRIDGE-MIB dot1dStpPortEnable values.
''' </summary>
Public Enum StpPortEnable
    Enabled_Enabled = 1
    Disabled_Disabled = 2
End Enum
