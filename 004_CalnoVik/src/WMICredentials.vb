''' <summary>
''' Holds one WMI login of username, password and domain with a description; each new instance gets
''' a fresh GUID string as ID.
''' </summary>
Public Class WMICredentials
    Public ID As String = System.Guid.NewGuid.ToString
    Public Username As String
    Public Password As String
    Public Domain As String
    Public Description As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal User As String, ByVal Passwd As String, ByVal Dom As String, ByVal description As String)
        Username = User
        Password = Passwd
        Domain = Dom
        Me.Description = description
    End Sub

End Class
