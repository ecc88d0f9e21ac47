''' <summary>
''' One local port row of the LLDP-MIB lldpLocPortTable.
''' </summary>
<Serializable>
Public Class SNMP_lldpLocPortTable
    Public Property lldpLocPortNum As Long
    Public Property lldpLocPortIdSubtype As Integer
    Public Property lldpLocPortId As String
    Public Property lldpLocPortDesc As String
End Class
