''' <summary>
''' A monitor list (business view) and the service level it is measured against.
''' </summary>
<Serializable>
Public Class MonitorListInfo
    Public Property ID As Integer
    Public Property Description As String
    Public Property SLAPeriod As String
    Public Property SLAGoal As Double
End Class
