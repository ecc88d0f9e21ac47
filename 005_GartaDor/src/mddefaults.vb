' Holds the agent's shared state and keeps it connected to a management server. initDebugEventlog
' prepares an Application event log source. InitReconnectTimer needs AgentConfiguration to be set
' first; it starts a timer that runs StartReconnect after a ten-second delay and then every
' ReconnectTime seconds. StartReconnect pauses the timer while it picks a server, from the
' configuration or a DNS lookup, connects through wcfNetworkAgentClient and re-arms the timer. The
' network helpers pick the first interface that is up and read its IPv4 and MAC addresses as
' strings.
Imports FGGeneral
Imports System

Module mddefaults
    ''' <summary>
    ''' The log object exists from module load but has no Source until initDebugEventlog sets one,
    ''' and WriteEntry needs that source.
    ''' </summary>
    Public DebugEventlog As New Diagnostics.EventLog
    Public isRunning As Boolean
    Public reconnectTimerInterval As Integer
    Public reconnectTimer As System.Threading.Timer
    Public AgentConfiguration As NetworkAgentConfigurationClass
    Public LocalMacAddress As String
    Public LocalIP As String

    Public Sub StartAgentServices()

    End Sub
    ''' <summary>
    ''' Debug Eventlog for tracing as program executes.
    ''' </summary>
    Public Sub initDebugEventlog()
        Try
            ' Checking for and creating a source need administrative rights; if either throws, the
            ' catch leaves DebugEventlog without a source.
            If Not Diagnostics.EventLog.SourceExists("GartaDor") Then Diagnostics.EventLog.CreateEventSource("GartaDor", "Application")
            DebugEventlog.Source = "GartaDor"
            DebugEventlog.Log = "Application"
        Catch ex As Exception

        End Try
    End Sub
    Public Sub InitReconnectTimer()
        Try
            ' ReconnectTime is read as seconds, so 30 gives 30000 ms; above about 2147483 seconds
            ' the Integer overflows, and either that or a Nothing AgentConfiguration throws, so no
            ' timer is created.
            reconnectTimerInterval = New TimeSpan(0, 0, AgentConfiguration.ReconnectTime).TotalMilliseconds
            ' An interval of 0 disables periodic ticks, so the timer then fires only once.
            reconnectTimer = New System.Threading.Timer(AddressOf StartReconnect, Nothing, 10000, reconnectTimerInterval)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub StartReconnect(State As Object)
        Try
            ' A port of 0 or less falls back to 3898 and is written back into the configuration.
            If AgentConfiguration.Port <= 0 Then AgentConfiguration.Port = 3898
            If Not wcfNetworkAgentClient.AgentConnected Then
                ' Passing -1, -1 stops further ticks while this attempt runs, so two attempts
                ' cannot overlap; each exit from this branch re-arms the timer with Change(10000,
                ' interval).
                reconnectTimer.Change(-1, -1)
                If String.IsNullOrEmpty(AgentConfiguration.ManagementServer) Then
                    Dim IPProperties As Net.NetworkInformation.IPGlobalProperties = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties
                    If Not String.IsNullOrEmpty(IPProperties.DomainName) Then
                        ' With no server configured, looks for EVTELIN-NETWORKAGENT in the
                        ' machine's own DNS domain.
                        Dim DNSIP As String = NetworkFunctions.GetIPaddressFromDNS("EVTELIN-NETWORKAGENT." & IPProperties.DomainName)
                        If String.IsNullOrEmpty(DNSIP) Then
                            ' A single space is not null or empty, so the DNS lookup is not
                            ' repeated on later ticks; that space is then passed to
                            ' connectToServer as the server name.
                            AgentConfiguration.ManagementServer = " "
                        Else
                            AgentConfiguration.ManagementServer = "EVTELIN-NETWORKAGENT." & IPProperties.DomainName
                        End If
                    Else
                        AgentConfiguration.ManagementServer = " "
                    End If
                End If
                If Not wcfNetworkAgentClient.connectToServer(AgentConfiguration.ManagementServer, AgentConfiguration.Port) Then
                    wcfNetworkAgentClient.AgentConnected = False
                    reconnectTimer.Change(10000, reconnectTimerInterval)
                    Exit Sub
                Else
                    If IsNothing(wcfNetworkAgentClient.nsClient) Then
                        wcfNetworkAgentClient.AgentConnected = False
                        reconnectTimer.Change(10000, reconnectTimerInterval)
                        Exit Sub
                    Else
                        wcfNetworkAgentClient.AgentConnected = True
                    End If
                    reconnectTimer.Change(10000, reconnectTimerInterval)
                    Exit Sub
                End If
            Else
                ' While the agent is connected but has no agent ID, each tick calls
                ' NetworkAgentGetServerTime, and the timer keeps running because this branch never
                ' paused it.
                If String.IsNullOrEmpty(AgentConfiguration.NetworkAgentID) Then
                    wcfNetworkAgentClient.nsClient.NetworkAgentGetServerTime()
                Else
                    ' If the agent has an ID but is still WaitingForDeviceID, the connection is
                    ' closed and marked down, so the next tick takes the reconnect path.
                    If wcfNetworkAgentClient.WaitingForDeviceID Then
                        wcfNetworkAgentClient.CloseAgentConnection()
                        wcfNetworkAgentClient.WaitingForDeviceID = False
                        wcfNetworkAgentClient.AgentConnected = False
                    End If
                End If
            End If
        Catch ex As ServiceModel.EndpointNotFoundException
            ' EndpointNotFoundException and FaultException derive from CommunicationException, so
            ' all three catches act the same and must stay above it to be reached. Any other
            ' exception leaves AgentConnected as it was.
            wcfNetworkAgentClient.AgentConnected = False
        Catch ex As ServiceModel.FaultException
            wcfNetworkAgentClient.AgentConnected = False
        Catch ex As ServiceModel.CommunicationException
            wcfNetworkAgentClient.AgentConnected = False
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Get the first network adapter that is up
    ''' </summary>
    Public Function GetDefaultNetworkInterface() As Net.NetworkInformation.NetworkInterface
        ' Interfaces are taken in the order GetAllNetworkInterfaces lists them, and any type
        ' counts, loopback included, if its status is Up.
        Try
            Dim NetInterfaces As Net.NetworkInformation.NetworkInterface() = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If Not IsNothing(NetInterfaces) Then
                For Each NetInterface As Net.NetworkInformation.NetworkInterface In NetInterfaces
                    If NetInterface.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                        Return NetInterface
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets the Default Network Interface's IP Address
    ''' </summary>
    Public Function GetIPAddressFromDefaultNetworkInterface(NetInterface As Net.NetworkInformation.NetworkInterface) As String
        ' Returns the first IPv4 unicast address and skips IPv6 ones; an interface with only IPv6
        ' addresses gives an empty string.
        Try
            If Not IsNothing(NetInterface) Then
                Dim Props As Net.NetworkInformation.IPInterfaceProperties = NetInterface.GetIPProperties
                If Not IsNothing(Props) Then
                    If Not IsNothing(Props.UnicastAddresses) Then
                        For Each UnicastAddress As Net.NetworkInformation.UnicastIPAddressInformation In Props.UnicastAddresses
                            If UnicastAddress.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                                Return UnicastAddress.Address.ToString
                            End If
                        Next
                    End If
                End If
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function GetMacAddressFromDefaultNetworkInterface(NetInterface As Net.NetworkInformation.NetworkInterface) As String
        Try
            If Not IsNothing(NetInterface) Then
                ' PhysicalAddress.ToString gives hex digits without separators, twelve for an
                ' Ethernet adapter, and an empty string when there is no hardware address.
                Dim Props As Net.NetworkInformation.PhysicalAddress = NetInterface.GetPhysicalAddress
                Return Props.ToString
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Module
