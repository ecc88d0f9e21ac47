''' <summary>
''' A connection from the management server to a virtual infrastructure (vCenter or ESXi host).
''' </summary>
<Serializable>
Public Class vmInfrastructureConfiguration
    Public Property vmInfrastructureID As String
    Public Property Description As String
    Public Property Enabled As Boolean
End Class
