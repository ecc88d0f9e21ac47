''' <summary>
''' Answer of an LDAP query: Status/StatusText tell how it went, Results holds one entry per
''' object found.
''' </summary>
<Serializable>
Public Class LDAPResults
    Public Property Status As Boolean
    Public Property StatusText As String
    Public Property Results As List(Of LDAPResult)

    Public Sub New()
    End Sub
End Class
