''' <summary>
''' A network agent registered with the management server.
''' </summary>
<Serializable>
Public Class NetworkAgentLocalDevice
    Public Property NetworkAgentID As String
    Public Property Description As String
End Class
