''' <summary>
''' What to do with syslog messages from one source address ("0.0.0.0" for every source without
''' its own entry): write them to file, relay them to the server, and only those that contain one
''' of the Filter texts (all when Filter is empty).
''' </summary>
<Serializable>
Public Class SyslogLogConfiguration
    Public Property IPAddress As String
    Public Property Filter As New List(Of String)
    Public Property LogToFile As Boolean
    Public Property RelayToServer As Boolean

    Public Sub New()
    End Sub
End Class
