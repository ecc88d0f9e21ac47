''' <summary>
''' One temperature probe; Settings is the controller's threshold.
''' </summary>
<Serializable>
Public Class Asset_HW_Temp
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
    Public Property Settings As Double
    Public Property Status As Integer
    Public Property StatusString As String
End Class
