''' <summary>
''' A service contract in the asset register; dates are seconds since 1970-01-01.
''' </summary>
<Serializable>
Public Class Asset_ServiceContract
    Public Property CreatedBy As String
    Public Property Description As String
    Public Property Number As String
    Public Property StartDate As Long
    Public Property EndDate As Long
    Public Property Type As String
End Class
