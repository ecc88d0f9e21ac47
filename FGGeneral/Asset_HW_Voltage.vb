''' <summary>
''' One voltage probe.
''' </summary>
<Serializable>
Public Class Asset_HW_Voltage
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
End Class
