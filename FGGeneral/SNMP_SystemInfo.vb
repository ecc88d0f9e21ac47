''' <summary>
''' The SNMPv2-MIB system group of a device.
''' </summary>
<Serializable>
Public Class SNMP_SystemInfo
    Public Property SysDescription As String
    Public Property SysObjectID As String
    Public Property SysUptime As String
    Public Property SysContact As String
    Public Property SysName As String
    Public Property SysLocation As String
    Public Property SysServices As Integer
End Class
