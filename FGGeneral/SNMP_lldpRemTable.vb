''' <summary>
''' One neighbour row of the LLDP-MIB lldpRemTable.
''' </summary>
<Serializable>
Public Class SNMP_lldpRemTable
    ''' <summary>
    ''' The table is keyed by this time mark, lldpRemLocalPortNum and lldpRemIndex together.
    ''' </summary>
    Public Property lldpRemTimeMark As Long
    Public Property lldpRemLocalPortNum As Long
    Public Property lldpRemIndex As Long
    Public Property lldpRemChassisIdSubtype As LldpChassisIdSubtype
    ''' <summary>
    ''' Its meaning depends on lldpRemChassisIdSubtype, e.g. a MAC address that ByteToMacAddress can
    ''' format.
    ''' </summary>
    Public Property lldpRemChassisId As String
    Public Property lldpRemPortIdSubtype As LldpPortIdSubtype
    Public Property lldpRemPortId As String
    Public Property lldpRemPortDesc As String
    Public Property lldpRemSysName As String
    Public Property lldpRemSysdesc As String
End Class
