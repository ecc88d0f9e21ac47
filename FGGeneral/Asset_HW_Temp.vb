''' <summary>
''' One temperature probe; Settings is the controller's threshold.
''' </summary>
<Serializable>
Public Class Asset_HW_Temp
    Public Property Index As Long
    Public Property Name As String
    Public Property Value As Double
    Public Property Settings As Double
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
