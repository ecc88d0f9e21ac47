''' <summary>
''' BRIDGE-MIB dot1dStpPortState values.
''' </summary>
Public Enum StpPortState
    Disabled_disabled = 1
    Blocking_blocking = 2
    Listening_Listeing = 3
    Learning_Learing = 4
    Forwarding_forwarding = 5
    Broken_broken = 6
End Enum
