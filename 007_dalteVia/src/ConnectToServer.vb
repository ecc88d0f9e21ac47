Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Partial Module Module1

    ''' <summary>
    ''' Sets mgr to the management server's ISyslogServerManager, published over .NET Remoting at
    ''' tcp://ServerName:ServerPort/SyslogServerManager. The channel is registered once. The console
    ''' passes no user name or password, and the channel sends none. AgentPort is the server's port
    ''' for the network agents; the console does not use it. Activator.GetObject only builds the
    ''' proxy, so a server that does not answer shows at the first call.
    ''' </summary>
    Public Sub ConnectToServerWithChannel(ByVal ServerName As String, ByVal Username As String, ByVal Password As String, ByVal ServerPort As Integer, ByVal AgentPort As Integer)
        Try
            If IsNothing(channel) Then
                Dim props As New Hashtable
                props("name") = "SyslogServerManagerClient"
                props("port") = 0
                Dim serverProvider As New BinaryServerFormatterSinkProvider
                serverProvider.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full
                channel = New TcpChannel(props, New BinaryClientFormatterSinkProvider, serverProvider)
                ChannelServices.RegisterChannel(channel, False)
            End If

            mgr = CType(Activator.GetObject(GetType(ISyslogServerManager), "tcp://" & ServerName & ":" & ServerPort.ToString & "/SyslogServerManager"), ISyslogServerManager)
            SyslogServerManager = mgr
        Catch ex As Exception
            Console.WriteLine("Error connecting to server " + ex.Message)
            mgr = Nothing
        End Try
    End Sub

End Module
