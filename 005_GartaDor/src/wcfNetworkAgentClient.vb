Imports IXRAVIO.Evtelin.Agent.Contracts
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports FGGeneral

''' <summary>
''' Keeps one duplex connection to the management server in module-level fields. connectToServer
''' rebuilds every field on each call, CloseAgentConnection tears them down, and the Faulted and
''' Closed handlers clear AgentConnected.
''' </summary>
Module wcfNetworkAgentClient

    ''' <summary>
    ''' Set True only when NetworkAgentLogon returns True; cleared by Faulted, Closed and
    ''' EndpointNotFoundException. SyslogReceived checks it before relaying.
    ''' </summary>
    Public AgentConnected As Boolean
    ''' <summary>
    ''' This binding is reused across reconnects, and its settings are reapplied on every
    ''' connectToServer call.
    ''' </summary>
    Public newBinding As New NetTcpBinding
    Public epAddress As EndpointAddress
    Public callback As ICallBackEvtelinNetworkAgent
    Public factory As DuplexChannelFactory(Of IEvtelinNetworkAgent)
    Public nsClient As IEvtelinNetworkAgent
    Public conText As InstanceContext
    ''' <summary>
    ''' Set after the first-time registration call, which is made when the configuration holds no
    ''' agent ID.
    ''' </summary>
    Public WaitingForDeviceID As Boolean
#Region "NetWorkAgent Related"
    ''' <summary>
    ''' Returns True once the channel is created and the logon or registration call returns without
    ''' throwing, even when NetworkAgentLogon returns False. Any exception returns False.
    ''' </summary>
    Public Function connectToServer(ByVal Server As String, ByVal ServerPort As String) As Boolean

        Try
            ' The previous factory is shut down before the fields are cleared, so a reconnect does
            ' not leave the old channel open.
            If Not IsNothing(factory) Then
                ' Mono's Close throws on a factory that is already closed (after NetworkAgentDisconnect).
                If factory.State = CommunicationState.Faulted OrElse factory.State = CommunicationState.Closed Then
                    factory.Abort()
                Else
                    factory.Close()
                End If

            End If

            epAddress = Nothing

            factory = Nothing
            nsClient = Nothing
            conText = Nothing


            ' The server name is stored before the attempt, so it is kept even if the connection
            ' fails.
            AgentConfiguration.ManagementServer = Server
            epAddress = New EndpointAddress("net.tcp://" & Server & ":" & ServerPort & "/NetworkAgentService")

            ' callback must be a singleton.
            conText = New InstanceContext(New CallBackEvtelinNetworkAgent)


            ' Mono has no reliable sessions: ReliableSession is Nothing there.
            If Not IsNothing(newBinding.ReliableSession) Then
                newBinding.ReliableSession.Enabled = True
                newBinding.ReliableSession.Ordered = True
                newBinding.ReliableSession.InactivityTimeout = New TimeSpan(0, 10, 0)
            End If
            ' 2147483647 is Int32.MaxValue, which removes the size limits on buffers and messages.
            newBinding.MaxBufferPoolSize = 2147483647
            newBinding.MaxReceivedMessageSize = 2147483647
            newBinding.MaxBufferSize = 2147483647
            newBinding.OpenTimeout = New TimeSpan(0, 0, 0, AgentConfiguration.ConnectionTimeout, 0)
            newBinding.SendTimeout = New TimeSpan(0, 0, 0, AgentConfiguration.ConnectionTimeout, 0)
            newBinding.ReceiveTimeout = New TimeSpan(0, 0, 0, AgentConfiguration.ConnectionTimeout, 0)
            newBinding.CloseTimeout = New TimeSpan(0, 0, 0, AgentConfiguration.ConnectionTimeout, 0)
            newBinding.Security.Mode = SecurityMode.None
            newBinding.TransferMode = TransferMode.Buffered
            factory = New DuplexChannelFactory(Of IEvtelinNetworkAgent)(conText, newBinding, epAddress)

            ' geef de callback singleton aan de factory.
            Dim newBehaviour As New CallbackBehaviorAttribute
            newBehaviour.MaxItemsInObjectGraph = 2147483647
            newBehaviour.IncludeExceptionDetailInFaults = True
            newBehaviour.ConcurrencyMode = ConcurrencyMode.Multiple
            newBehaviour.UseSynchronizationContext = True

            ' The behavior collection is keyed by type and rejects duplicates, so any existing
            ' callback behavior is removed before a new one is added.
            factory.Endpoint.Behaviors.Remove(GetType(CallbackBehaviorAttribute))
            ' Mono's CallbackBehaviorAttribute throws NotImplementedException when the channel is created.
            If Type.GetType("Mono.Runtime") Is Nothing Then factory.Endpoint.Behaviors.Add(newBehaviour)

            ' The factory and the channel share the same Faulted and Closed handlers, so a failure
            ' of either one clears AgentConnected.
            AddHandler factory.Faulted, AddressOf ClientChannelFaulted
            AddHandler factory.Closed, AddressOf ClientChannelClosed
            AddHandler factory.Opened, AddressOf ClientChannelOpened
            AddHandler factory.Closing, AddressOf ClientChannelClosing
            AddHandler factory.Opening, AddressOf ClientChannelOpening

            nsClient = factory.CreateChannel
            ' add event handlers
            AddHandler CType(nsClient, ICommunicationObject).Faulted, AddressOf ClientChannelFaulted
            AddHandler CType(nsClient, ICommunicationObject).Closing, AddressOf ClientChannelClosing
            AddHandler CType(nsClient, ICommunicationObject).Closed, AddressOf ClientChannelClosed

            ' login in the management server.
            If Not String.IsNullOrEmpty(AgentConfiguration.NetworkAgentID) Then

                ' getUniqeID can throw; the general Catch then returns False.
                If nsClient.NetworkAgentLogon(AgentConfiguration.NetworkAgentID, getUniqeID(),
                   AgentConfiguration.AgentIP) Then
                    AgentConnected = True
                End If

            Else
                ' first time a Network agent started.
                nsClient.NetworkAgentConnectFirstTime(GetLocalFQDN(), AgentConfiguration.AgentIP, getUniqeID())
                WaitingForDeviceID = True
            End If
            Return True

        Catch ex As EndpointNotFoundException
            ' Only this exception path clears AgentConnected; the other Catch blocks leave it as
            ' it was.
            AgentConnected = False
            Return False

        Catch ex As FaultException

            Return False
        Catch ex As CommunicationException

            Return False
        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors are swallowed, so a failed send drops the packet; this includes the case where
    ''' nsClient is Nothing after CloseAgentConnection.
    ''' </summary>
    Public Sub NetworkAgentSendSyslog(ByVal NetworkAgentID As String, ByVal SyslogData As SyslogPacket)
        Try

            If Not String.IsNullOrEmpty(NetworkAgentID) Then
                nsClient.NetworkAgentSendSyslog(NetworkAgentID, SyslogData)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds "&lt;computer SID&gt;-&lt;machine name&gt;" and rethrows any error to the caller.
    ''' </summary>
    Public Function getUniqeID() As String
        Try
            Dim MID As String = WindowsRelated.getComputerSID()
            Dim compname As String = Environment.MachineName
            Return MID & "-" & compname
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' For host "pc1" and domain "corp.local", returns "pc1.corp.local". When the host already
    ''' contains the domain, or the domain is empty (every string contains ""), the bare host name
    ''' is returned. Returns "" on error.
    ''' </summary>
    Public Function GetLocalFQDN() As String
        Dim ComputerName As String
        Try
            Dim domainName As String = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            Dim hostName As String = Net.Dns.GetHostName()

            If Not hostName.Contains(domainName) Then
                ComputerName = hostName & "." & domainName

                Return ComputerName
            Else
                Return hostName
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region
    ''' <summary>
    ''' A faulted factory is aborted, because Close on a faulted object throws. The fields are
    ''' cleared on both the normal path and the error path, so connectToServer starts from nothing.
    ''' </summary>
    Public Sub CloseAgentConnection()
        Try
            If IsNothing(factory) = False Then
                If factory.State = CommunicationState.Faulted Then
                    factory.Abort()
                Else
                    factory.Close()
                End If
                epAddress = Nothing
                factory = Nothing
                nsClient = Nothing
                conText = Nothing
            End If
        Catch ex As Exception
            If IsNothing(factory) = False Then factory.Abort()
            epAddress = Nothing
            factory = Nothing
            nsClient = Nothing
            conText = Nothing
        End Try
    End Sub

    Private Sub ClientChannelOpening(sender As Object, e As EventArgs)

        mddefaults.DebugEventlog.WriteEntry("WCF NetworkAgent ClientChannelOpening", EventLogEntryType.Information, 505)

    End Sub
    Private Sub ClientChannelOpened(sender As Object, e As EventArgs)

        mddefaults.DebugEventlog.WriteEntry("WCF NetworkAgent ClientChannelOpened", EventLogEntryType.Information, 505)

    End Sub
    Private Sub ClientChannelClosed(sender As Object, e As EventArgs)

        mddefaults.DebugEventlog.WriteEntry("WCF NetworkAgent ClientChannelClosed", EventLogEntryType.Information, 505)

        ' Close events from both the factory and the channel mark the agent as disconnected.
        AgentConnected = False

    End Sub
    Private Sub ClientChannelClosing(sender As Object, e As EventArgs)

        mddefaults.DebugEventlog.WriteEntry("WCF NetworkAgent ClientChannelClosing", EventLogEntryType.Information, 505)

    End Sub

    Private Sub ClientChannelFaulted(sender As Object, e As EventArgs)

        mddefaults.DebugEventlog.WriteEntry("WCF NetworkAgent ClientChannelFaulted", EventLogEntryType.Error, 506)
        ' A fault marks the agent as disconnected, so SyslogReceived stops relaying until a logon
        ' succeeds again.
        AgentConnected = False

    End Sub


End Module
