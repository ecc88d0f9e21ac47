''' <summary>
''' One memory module as read from a server's hardware management controller (iDRAC, IMM, iLO).
''' </summary>
<Serializable>
Public Class Asset_HW_Memory
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property BankLocation As String
    Public Property Manufacturer As String
    Public Property Partnumber As String
    Public Property SerialNumber As String
    Public Property Size As Long
    Public Property Speed As Integer
End Class
