''' <summary>
''' One fan probe; Value is the reading the controller reports.
''' </summary>
<Serializable>
Public Class Asset_HW_FAN
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
End Class
