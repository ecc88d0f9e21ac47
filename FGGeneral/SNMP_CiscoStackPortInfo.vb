''' <summary>
''' One stack port of a Cisco StackWise stack (CISCO-STACKWISE-MIB cswStackPortInfoTable).
''' </summary>
<Serializable>
Public Class SNMP_CiscoStackPortInfo
    Public Property Index As Long
    Public Property StackPortOperStatus As Integer
    Public Property StackPortNeighbor As String
End Class
