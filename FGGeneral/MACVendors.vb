''' <summary>
''' One line of MacVendors.xml: MACPrefix is the first six hex digits of a MAC address, upper case
''' and without separators.
''' </summary>
<Serializable>
Public Class MACVendors
    Public Property MACPrefix As String
    Public Property MacVendor As String

    Public Sub New()
    End Sub
End Class
