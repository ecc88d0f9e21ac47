''' <summary>
''' One dashboard of a user profile; DockBase64 is its panel layout (XML) in Base64.
''' </summary>
<Serializable>
Public Class DashBoardPanelObject
    Public Property Description As String
    Public Property DockBase64 As String
End Class
