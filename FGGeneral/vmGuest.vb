''' <summary>
''' A virtual machine discovered through a virtual infrastructure connection.
''' </summary>
<Serializable>
Public Class vmGuest
    Public Property Name As String
    Public Property vmInstanceUUID As String
    Public Property vmPath As String
End Class
