''' <summary>
''' One value of an LDAP property; PropertyType is the .NET type name of Value.
''' </summary>
<Serializable>
Public Class LDAPPropertyValue
    Public Property PropertyType As String
    Public Property Value As Object

    Public Sub New()
    End Sub
End Class
