''' <summary>
''' One row of the interfaces table (IF-MIB ifTable).
''' </summary>
<Serializable>
Public Class SNMP_Interface
    Public Property IfIndex As Long
    Public Property IfDescr As String
    Public Property IfType As Integer
    Public Property IfMTU As Integer
    Public Property IfSpeed As Long
    Public Property IfPhysAddress As String
    Public Property IfAdminStatus As Integer
    Public Property IfOperStatus As Integer
    Public Property IfLastChange As String
End Class
