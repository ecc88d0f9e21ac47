''' <summary>
''' One property of an LDAP object with all its values.
''' </summary>
<Serializable>
Public Class LDAPProperty
    Public Property PropertyName As String
    Public Property Values As List(Of LDAPPropertyValue)

    Public Sub New()
    End Sub
End Class
