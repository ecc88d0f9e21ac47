''' <summary>
''' VLAN type as the VTP reader numbers it (1 to 6).
''' </summary>
Public Enum vtpVlanType
    cisco3kScsi = 1
    ethernet = 2
    fddi = 3
    tokenRing = 4
    fddiNet = 5
    trNet = 6
End Enum
