''' <summary>
''' One fan probe; Value is the reading the controller reports.
''' </summary>
<Serializable>
Public Class Asset_HW_FAN
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
    Public Property Status As Integer
    Public Property StatusString As String
End Class
