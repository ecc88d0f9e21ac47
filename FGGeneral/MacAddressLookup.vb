''' <summary>
''' Result of a MAC vendor lookup.
''' </summary>
<Serializable>
Public Class MacAddressLookup
    Public Property MacPrefix As String
    Public Property Vendor As String

    Public Sub New()
    End Sub
End Class
