''' <summary>
''' Spanning tree protocol as the STP reader numbers it (1 to 3).
''' </summary>
Public Enum StpProtocolSpecification
    decLb100_unknown = 1
    iee8021d_dot1d = 2
    ibm_unknown = 3
End Enum
