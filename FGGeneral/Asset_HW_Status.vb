''' <summary>
''' The status a server's hardware management controller reports for one part: a number (Dell, HPE) or a text
''' (IBM). The readers set either name and the console prints either, so both are the one value.
''' </summary>
<Serializable>
Public MustInherit Class Asset_HW_Status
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
