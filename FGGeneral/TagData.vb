''' <summary>
''' A tag on the management server.
''' </summary>
<Serializable>
Public Class TagData
    Public Property TagID As Integer
    Public Property TagName As String
    Public Property TagDescription As String
End Class
