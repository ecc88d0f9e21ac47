''' <summary>
''' One temperature probe; Settings is the controller's threshold.
''' </summary>
<Serializable>
Public Class Asset_HW_Temp
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
    Public Property Settings As Double
End Class
