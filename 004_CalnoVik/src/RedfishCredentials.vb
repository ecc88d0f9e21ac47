''' <summary>
''' Holds one Redfish login with its protocol name and port; each new instance gets a fresh GUID
''' string as ID, and neither constructor sets Domain.
''' </summary>
Public Class RedfishCredentials
    Public ID As String = System.Guid.NewGuid.ToString
    Public Username As String
    Public Password As String
    Public Domain As String
    Public Description As String
    Public Protocol As String
    Public ProtPort As Integer

    Public Sub New()

    End Sub
    Public Sub New(ByVal User As String, ByVal Passwd As String, ByVal Prot As String, ByVal Port As Integer, ByVal description As String)

        Username = User
        Password = Passwd
        Protocol = Prot
        ProtPort = Port
        Me.Description = description
    End Sub

End Class
