''' <summary>
''' Holds one SNMP community name, version number and description, with a fresh GUID string as ID
''' for every new instance.
''' </summary>
Public Class SNMPCommunity
    Public ID As String = System.Guid.NewGuid.ToString
    Public CommunityName As String
    Public SNMPVersion As Integer
    Public Description As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal Community As String, ByVal version As Integer, ByVal description As String)
        CommunityName = Community
        SNMPVersion = version
        Me.Description = description
    End Sub

End Class
