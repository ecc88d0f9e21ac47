''' <summary>
''' One voltage probe.
''' </summary>
<Serializable>
Public Class Asset_HW_Voltage
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
    Public Property Status As Integer
    Public Property StatusString As String
End Class
