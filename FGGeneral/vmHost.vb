''' <summary>
''' A hypervisor host discovered through a virtual infrastructure connection.
''' </summary>
<Serializable>
Public Class vmHost
    Public Property Hostname As String
    Public Property IPAddress As String
    Public Property vmInstanceUUID As String
    Public Property vmMoref As String
    Public Property vmUUID As String
End Class
