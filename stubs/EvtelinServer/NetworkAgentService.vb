' Stand-in for the Evtelin management server: the IEvtelinNetworkAgent service, one instance per agent session.
Imports System.ServiceModel
Imports IXRAVIO.Evtelin.Agent.Contracts
Imports FGGeneral

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerSession, ConcurrencyMode:=ConcurrencyMode.Reentrant)>
Public Class NetworkAgentService
    Implements IEvtelinNetworkAgent

    ''' <summary>The jobs given on the command line; they run on the first logon of this run only.</summary>
    Public Shared Jobs As New List(Of AgentJobs.AgentJob)
    Public Shared JobsDone As Boolean

    Public Sub NetworkAgentConnectFirstTime(Hostname As String, IPAddress As String, UniqeID As String) Implements IEvtelinNetworkAgent.NetworkAgentConnectFirstTime
        Try
            Print("ConnectFirstTime from " & Hostname & " " & IPAddress & " " & UniqeID)
            Dim newID As String = Guid.NewGuid.ToString
            Dim callback = OperationContext.Current.GetCallbackChannel(Of ICallBackEvtelinNetworkAgent)()
            Print("SetNetworkAgentID " & newID & " -> " & callback.NetworkAgentSetNetworkAgentID(newID).ToString)
        Catch ex As Exception
            Print("ConnectFirstTime failed: " & ex.Message)
        End Try
    End Sub

    Public Function NetworkAgentLogon(NetworkAgentID As String, UniqeID As String, Optional AgentIP As String = "") As Boolean Implements IEvtelinNetworkAgent.NetworkAgentLogon
        Print("Logon " & NetworkAgentID & " " & UniqeID & " " & AgentIP)
        If JobsDone Then
            Print("Logon accepted (jobs already run)")
            Return True
        End If
        JobsDone = True
        Dim callback = OperationContext.Current.GetCallbackChannel(Of ICallBackEvtelinNetworkAgent)()
        If AgentJobs.RunJobs(callback, Jobs) Then
            ' One-way and closing the agent's side: sent from another thread once this logon has answered (Mono
            ' raises no OperationCompleted).
            Threading.ThreadPool.QueueUserWorkItem(Sub(state)
                                                       Threading.Thread.Sleep(1000)
                                                       Try
                                                           Print("job Disconnect")
                                                           callback.NetworkAgentDisconnect()
                                                       Catch ex As Exception
                                                           Print("job failed: " & ex.Message)
                                                       End Try
                                                   End Sub)
        End If
        Return True
    End Function

    Public Function NetworkAgentGetServerTime() As Date Implements IEvtelinNetworkAgent.NetworkAgentGetServerTime
        Print("GetServerTime")
        Return Date.Now
    End Function

    Public Sub NetworkAgentSendSyslog(NetworkAgentID As String, SyslogData As SyslogPacket) Implements IEvtelinNetworkAgent.NetworkAgentSendSyslog
        Print("Syslog from agent " & NetworkAgentID & ": " & AgentJobs.Describe(SyslogData))
    End Sub

End Class
