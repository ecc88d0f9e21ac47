''' <summary>
''' A console user's profile as stored on the management server, with the user's dashboards.
''' </summary>
<Serializable>
Public Class UserProfile
    Public Property UserName As String
    Public Property DynamicDashBoardCollection As List(Of DashBoardPanelObject)
End Class
