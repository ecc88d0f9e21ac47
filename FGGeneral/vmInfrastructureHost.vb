''' <summary>
''' A hypervisor host saved for a virtual infrastructure connection.
''' </summary>
<Serializable>
Public Class vmInfrastructureHost
    Public Property Hostname As String
    Public Property IPAddress As String
    Public Property vmInstanceUUID As String
End Class
