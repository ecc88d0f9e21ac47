''' <summary>
''' One resource of a device to monitor over SNMP: the OID that reads it and how it is shown.
''' </summary>
<Serializable>
Public Class SNMPMonitorConfiguration
    Public Property MonAgentType As MonitorAgentType
    Public Property MonType As MonitorType
    Public Property OID As String
    Public Property Description As String
    Public Property Active As Boolean

    Public Sub New()
    End Sub
End Class
