''' <summary>
''' One physical disk as read from a server's hardware management controller.
''' </summary>
<Serializable>
Public Class Asset_HW_PhysicalDisk
    Inherits Asset_HW_Status
    Public Property Index As Long
    Public Property Name As String
    Public Property Manufacturer As String
    Public Property PartNumber As String
    Public Property SerialNumber As String
    Public Property Type As String
    Public Property BayLocation As String
    Public Property Size As Long
End Class
