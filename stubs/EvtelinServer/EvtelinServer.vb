' Stand-in for the Evtelin management server that the network agent (005 GartaDor) connects to. It hosts the WCF
' contract IEvtelinNetworkAgent on net.tcp://127.0.0.1:3898/NetworkAgentService (security None, large message
' limits, session required): it gives a first-time agent an ID (callback NetworkAgentSetNetworkAgentID), accepts
' logons, answers NetworkAgentGetServerTime, prints every relayed syslog packet, and on the first logon calls the
' agent back with the jobs it was given (see AgentJobs.vb) and prints each result.
'
' EvtelinServer.exe [--address 127.0.0.1] [--port 3898] [JOBSFILE | "JOB LINE" ...]
' Mono's WCF makes two-way callbacks only from inside a service operation of the same session, so the ID callback
' runs inside NetworkAgentConnectFirstTime and the jobs inside NetworkAgentLogon; the one-way disconnect is sent
' after the logon has answered.
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports IXRAVIO.Evtelin.Agent.Contracts

Module EvtelinServer

    Function Main(args As String()) As Integer
        Dim address As String = "127.0.0.1"
        Dim port As Integer = 3898
        Dim jobLines As New List(Of String)
        Dim i As Integer = 0
        Do While i < args.Length
            Select Case args(i)
                Case "--address"
                    address = args(i + 1)
                    i += 2
                Case "--port"
                    port = CInt(args(i + 1))
                    i += 2
                Case Else
                    ' An existing file is a jobs file, anything else one job line.
                    If IO.File.Exists(args(i)) Then
                        jobLines.AddRange(IO.File.ReadAllLines(args(i)))
                    Else
                        jobLines.Add(args(i))
                    End If
                    i += 1
            End Select
        Loop
        Try
            Dim host As ServiceHost = StartAgentHost(address, port, jobLines)
            SyslogServerManagerHost.StartConsoleHost(address)
            Print("EvtelinServer listening on " & host.Description.Endpoints(0).Address.ToString & " with " & NetworkAgentService.Jobs.Count & " job(s)")
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
            Return 0
        Catch ex As Exception
            Print("EvtelinServer failed: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Opens the agent service on net.tcp with the binding the agent uses, minus reliable sessions (Mono has none).
    ''' </summary>
    Public Function StartAgentHost(Address As String, Port As Integer, JobLines As List(Of String)) As ServiceHost
        NetworkAgentService.Jobs = AgentJobs.ParseJobs(JobLines)
        NetworkAgentService.JobsDone = False
        Dim binding As New NetTcpBinding(SecurityMode.None)
        binding.MaxBufferPoolSize = 2147483647
        binding.MaxReceivedMessageSize = 2147483647
        binding.MaxBufferSize = 2147483647
        binding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max
        binding.SendTimeout = New TimeSpan(0, 10, 0)
        ' A logged-on agent stays silent for long times, so the session must outlive it.
        binding.ReceiveTimeout = New TimeSpan(1, 0, 0, 0)
        Dim host As New ServiceHost(GetType(NetworkAgentService))
        host.AddServiceEndpoint(GetType(IEvtelinNetworkAgent), binding, "net.tcp://" & Address & ":" & Port & "/NetworkAgentService")
        host.Description.Behaviors.Find(Of ServiceDebugBehavior)().IncludeExceptionDetailInFaults = True
        host.Open()
        Return host
    End Function

    Public Sub Print(Text As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss") & " " & Text)
    End Sub

End Module
