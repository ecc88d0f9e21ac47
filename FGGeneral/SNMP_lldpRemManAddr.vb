''' <summary>
''' One management address of an LLDP neighbour (LLDP-MIB lldpRemManAddrTable).
''' </summary>
<Serializable>
Public Class SNMP_lldpRemManAddr
    Public Property lldpRemIndex As Long
    Public Property lldpRemLocalPortNum As Long
    Public Property lldpRemManAddr As String
    Public Property lldpRemManAddrSubType As Integer
    Public Property lldpRemManAddrIfSubtype As Integer
    Public Property lldpRemManAddrIfId As Long
    Public Property lldpRemManAddrOID As String
    Public Property IpVersion As Integer
End Class
