''' <summary>
''' One physical disk as read from a server's hardware management controller.
''' </summary>
<Serializable>
Public Class Asset_HW_PhysicalDisk
    Public Property Index As Long
    Public Property Name As String
    Public Property Manufacturer As String
    Public Property PartNumber As String
    Public Property SerialNumber As String
    Public Property Type As String
    Public Property BayLocation As String
    Public Property Size As Long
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
