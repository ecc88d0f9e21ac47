''' <summary>
''' One power supply as read from a server's hardware management controller.
''' </summary>
<Serializable>
Public Class Asset_HW_PowerSupply
    Public Property Index As Long
    Public Property Name As String
    Public Property Manufacturer As String
    Public Property Partnumber As String
    Public Property SerialNumber As String
    Public Property InputWatts As Long
    Public Property OutputWatts As Long
    ''' <summary>The controller's status, a number (Dell, HPE) or a text (IBM); StatusString is the same value.</summary>
    Public Property Status As String
    Public Property StatusString As String
        Get
            Return Status
        End Get
        Set(value As String)
            Status = value
        End Set
    End Property
End Class
