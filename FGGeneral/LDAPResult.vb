''' <summary>
''' One object found by an LDAP query: its path and the properties that were loaded.
''' </summary>
<Serializable>
Public Class LDAPResult
    Public Property Path As String
    Public Property LDAPProperties As List(Of LDAPProperty)

    Public Sub New()
    End Sub
End Class
