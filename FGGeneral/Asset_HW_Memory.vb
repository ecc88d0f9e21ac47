''' <summary>
''' One memory module as read from a server's hardware management controller (iDRAC, IMM, iLO).
''' </summary>
<Serializable>
Public Class Asset_HW_Memory
    Public Property Index As Long
    Public Property Name As String
    Public Property BankLocation As String
    Public Property Manufacturer As String
    Public Property Partnumber As String
    Public Property SerialNumber As String
    Public Property Size As Long
    Public Property Speed As Integer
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
