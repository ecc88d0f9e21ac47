''' <summary>
''' One binding of a service to a NetScaler virtual server.
''' </summary>
<Serializable>
Public Class Citrix_vServerService
    Public Property Index As String
    Public Property ServiceName As String
    Public Property ServiceFullName As String
    Public Property FullName As String
    Public Property ServiceHits As Long
    Public Property PersistentHits As Long
    Public Property Weight As Integer
    Public Property ServiceEntityType As Integer
End Class
