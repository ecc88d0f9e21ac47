''' <summary>
''' One power supply as read from a server's hardware management controller.
''' </summary>
<Serializable>
Public Class Asset_HW_PowerSupply
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property Manufacturer As String
    Public Property Partnumber As String
    Public Property SerialNumber As String
    Public Property InputWatts As Long
    Public Property OutputWatts As Long
End Class
