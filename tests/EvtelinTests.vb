Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports FGGeneral
Imports GartaDor
Imports Xunit

''' <summary>
''' Starts Debian's snmpd (tests/data/evtelin/snmpd.conf: communities public/private, v3 users with SHA+AES and
''' MD5+DES) on a free UDP port and Debian's slapd (tests/data/evtelin/slapd.conf, directory.ldif) on a free TCP
''' port of 127.0.0.1, and gives the agent a scratch folder for networkagent.conf.
''' </summary>
Public Class EvtelinFixture
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID folder under the temp path keeps runs apart. Dispose deletes the whole folder.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "evtelintests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly SnmpPort As Integer
    Public ReadOnly LdapPort As Integer
    ''' <summary>
    ''' Both processes are held so that Dispose can stop them.
    ''' </summary>
    Private ReadOnly Snmpd, Slapd As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "snmp"))
        ' Binding to port 0 lets the system pick a free UDP port. The socket is closed again so
        ' snmpd can bind that port.
        Dim l As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        SnmpPort = CType(l.Client.LocalEndPoint, IPEndPoint).Port
        l.Close()
        Dim conf As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "evtelin", "snmpd.conf")
        ' The snmpd flags mean: -f stays in the foreground, -Lo logs to stdout, -C skips the
        ' default config files, and -c loads only the test config. Stdout is redirected and
        ' drained by BeginOutputReadLine so the pipe cannot fill and stall the daemon.
        Dim psi As New ProcessStartInfo("snmpd", "-f -Lo -C -c """ & conf & """ udp:127.0.0.1:" & SnmpPort) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Points snmpd's persistent state at the scratch folder, so a SET made by a test is not
        ' kept in a system directory.
        psi.EnvironmentVariables("SNMP_PERSISTENT_DIR") = Path.Combine(Dir, "snmp")
        Snmpd = Process.Start(psi)
        Snmpd.BeginOutputReadLine()
        ' Polls up to 50 times until snmpget gets a sysName answer. Each try waits up to one
        ' second plus 100 ms, and the loop ends either way.
        For i As Integer = 1 To 50
            If Snmp("snmpget", "1.3.6.1.2.1.1.5.0").Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next

        Dim ldapDir As String = Path.Combine(Dir, "ldap")
        Directory.CreateDirectory(ldapDir)
        Dim data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "evtelin")
        ' The copied config has the fixed database path replaced by this fixture's folder, so each
        ' fixture gets its own directory data.
        File.WriteAllText(Path.Combine(ldapDir, "slapd.conf"), File.ReadAllText(Path.Combine(data, "slapd.conf")).Replace("/tmp/evtelin-slapd", ldapDir))
        ' slapadd loads the LDIF offline and must finish before slapd opens the same database.
        Process.Start(New ProcessStartInfo("slapadd", "-f slapd.conf -l """ & Path.Combine(data, "directory.ldif") & """") With {.WorkingDirectory = ldapDir, .UseShellExecute = False}).WaitForExit()
        LdapPort = FreeTcpPort()
        ' "-d 0" keeps slapd in the foreground, so Kill in Dispose stops it. Stderr is drained for
        ' the same reason as snmpd's stdout.
        Slapd = Process.Start(New ProcessStartInfo("slapd", "-d 0 -f slapd.conf -h ldap://127.0.0.1:" & LdapPort & "/") With {.WorkingDirectory = ldapDir, .UseShellExecute = False, .RedirectStandardError = True})
        Slapd.BeginErrorReadLine()
        WaitForTcpPort(LdapPort)
    End Sub

    ''' <summary>The values Net-SNMP's own tool reads from the test agent, one per line.</summary>
    Public Function Snmp(tool As String, args As String) As String()
        ' The Net-SNMP tool runs with SNMPv2c and the public community. -Oqv prints only the
        ' values, and -t 1 -r 0 gives one second and no retry. Lines are trimmed and stripped of
        ' quotes so a string value compares equal to what the agent returns. No answer gives an
        ' empty array.
        Dim psi As New ProcessStartInfo(tool, "-v2c -c public -Oqv -t 1 -r 0 127.0.0.1:" & SnmpPort & " " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim().Trim(""""c)).ToArray
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In {Snmpd, Slapd}
            Try
                ' Errors are ignored, for example when a process has already exited. The wait is
                ' capped at five seconds per process.
                p.Kill()
                p.WaitForExit(5000)
            Catch
            End Try
        Next
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' The management server stand-in (stubs/EvtelinServer) started as a user starts it, with a jobs file; its printed
''' lines are collected.
''' </summary>
Public Class EvtelinServerProcess
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process
    Private ReadOnly Lines As New List(Of String)

    Public Sub New(dir As String, ParamArray jobs As String())
        ' Each server gets its own port, and the jobs file name carries the port, so servers
        ' sharing Dir never overwrite each other's jobs.
        Port = FreeTcpPort()
        Dim jobsFile As String = Path.Combine(dir, "jobs-" & Port & ".txt")
        File.WriteAllLines(jobsFile, jobs)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EvtelinServer.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ --port " & Port & " """ & jobsFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Server = Process.Start(psi)
        ' Output events arrive on another thread, so Lines is only touched under its lock. A
        ' Nothing line marks the end of the stream and is not stored.
        AddHandler Server.OutputDataReceived, Sub(s, e)
                                                  SyncLock Lines
                                                      If e.Data IsNot Nothing Then Lines.Add(e.Data)
                                                  End SyncLock
                                              End Sub
        Server.BeginOutputReadLine()
        ' The constructor blocks until the server prints "listening", or throws after 30 seconds.
        WaitFor("listening")
    End Sub

    ''' <summary>Waits for a printed line containing Text and returns that line and the ones after it.</summary>
    Public Function WaitFor(text As String, Optional seconds As Integer = 30) As String
        ' Polls every 100 ms for the earliest matching line. Because the search always starts at
        ' the first line, calling twice with the same text returns the same block, as the
        ' registration test relies on.
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do
            SyncLock Lines
                Dim i As Integer = Lines.FindIndex(Function(x) x.Contains(text))
                If i >= 0 Then Return String.Join(vbLf, Lines.Skip(i))
            End SyncLock
            Threading.Thread.Sleep(100)
        Loop While Date.Now < until
        SyncLock Lines
            ' The lock is held while building the message, so the timeout text lists a consistent
            ' snapshot of every line printed so far.
            Throw New TimeoutException("no """ & text & """ in:" & vbLf & String.Join(vbLf, Lines))
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Errors are ignored, for example when the server has already exited.
            Server.Kill()
            Server.WaitForExit(5000)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' The agent's side of the management server link (wcfNetworkAgentClient, mddefaults.StartReconnect, the callback
''' jobs) against the stand-in over WCF net.tcp, and the rules the SNMP and ping jobs rest on.
''' </summary>
Public Class EvtelinTests
    Implements IClassFixture(Of EvtelinFixture)

    Private ReadOnly Fx As EvtelinFixture

    Public Sub New(fx As EvtelinFixture)
        Me.Fx = fx
        ' The agent state lives in shared module members. This constructor runs before each test
        ' and resets them: a private folder for networkagent.conf, a fresh configuration, and the
        ' connection flags. An empty NetworkAgentID makes the agent register instead of logging
        ' on.
        mddefaults.initDebugEventlog()
        AgentPath = Path.Combine(fx.Dir, "agent-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(AgentPath)
        AgentConfiguration = New NetworkAgentConfigurationClass With {.ReconnectTime = 3600, .ConnectionTimeout = 60, .ManagementServer = "127.0.0.1", .AgentIP = "127.0.0.1", .NetworkAgentID = ""}
        ' The reconnect timer is driven by hand here: a timer that never fires on its own.
        reconnectTimer = New Threading.Timer(Sub(state)
                                             End Sub, Nothing, -1, -1)
        AgentConnected = False
        WaitingForDeviceID = False
    End Sub

    Private Function SnmpCred(version As Integer) As DeviceCredential
        ' Points at the fixture's snmpd port, with the read and write communities set in
        ' snmpd.conf.
        Return New DeviceCredential With {.CredentialType = DeviceCredentialType.SNMP, .ProtocolVersion = version, .CommunityRead = "public", .CommunityWrite = "private", .Port = Fx.SnmpPort, .Timeout = 2000}
    End Function

    Private Sub Connect(server As EvtelinServerProcess)
        ' The configuration's port must match the one passed to connectToServer.
        AgentConfiguration.Port = server.Port
        Assert.True(connectToServer("127.0.0.1", server.Port))
    End Sub

    <Fact>
    Public Sub FirstConnectRegistersSavesTheIDAndLogsOnWithIt()
        Using server As New EvtelinServerProcess(Fx.Dir)
            AgentConfiguration.Port = server.Port
            StartReconnect(Nothing)
            ' The third space-separated word of the server's SetNetworkAgentID line is the ID it
            ' handed out. The next WaitFor returns the same line, which also carries the call's
            ' result.
            Dim id As String = server.WaitFor("SetNetworkAgentID ").Split(" "c)(2)
            Assert.Contains("-> True", server.WaitFor("SetNetworkAgentID "))
            Assert.Equal(id, AgentConfiguration.NetworkAgentID)
            Assert.Contains("<NetworkAgentID>" & id & "</NetworkAgentID>", File.ReadAllText(Path.Combine(AgentPath, "networkagent.conf")))
            StartReconnect(Nothing)     ' closes the registration session
            Assert.False(AgentConnected)
            Threading.Thread.Sleep(2000)    ' as the service's reconnect timer, which ticks 10 s later
            StartReconnect(Nothing)     ' logs on with the new ID
            Assert.Contains("Logon " & id, server.WaitFor("Logon "))
            Assert.True(AgentConnected)
            CloseAgentConnection()
        End Using
    End Sub

    <Fact>
    Public Sub LogonRunsTheJobsAndAnswersTheAgentVersion()
        ' A preset ID makes the agent log on directly, with no registration step.
        AgentConfiguration.NetworkAgentID = "agent-logon"
        Using server As New EvtelinServerProcess(Fx.Dir, "GetNetworkAgentVersion")
            Connect(server)
            Assert.True(AgentConnected)
            Assert.Contains("Logon agent-logon", server.WaitFor("Logon "))
            ' The expected version is read from the assembly holding the callback class. The
            ' server prints the job's answer after "->".
            Dim version As String = GetType(CallBackEvtelinNetworkAgent).Assembly.GetName().Version.ToString()
            Assert.Contains("-> " & version, server.WaitFor("job GetNetworkAgentVersion"))
            CloseAgentConnection()
        End Using
    End Sub

    <Fact>
    Public Sub SnmpGetJobOverWcfAnswersWhatTheDeviceHolds()
        AgentConfiguration.NetworkAgentID = "agent-snmp"
        Using server As New EvtelinServerProcess(Fx.Dir, "Cred ProtocolVersion=2 CommunityRead=public Port=" & Fx.SnmpPort & " Timeout=2000", "SNMPget 127.0.0.1 1.3.6.1.2.1.1.5.0")
            Connect(server)
            Dim result As String = server.WaitFor("job SNMPget")
            Assert.Contains("Status=True", result)
            ' The expected value comes from snmpget against the same agent, so the test does not
            ' depend on the host's name. The trailing space makes the value match whole rather
            ' than as a prefix.
            Assert.Contains("DataType=OctetString Value=" & Fx.Snmp("snmpget", "1.3.6.1.2.1.1.5.0")(0) & " ", result)
            CloseAgentConnection()
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectJobClosesTheConnectionAndTheAgentLogsOnAgain()
        AgentConfiguration.NetworkAgentID = "agent-disconnect"
        Using server As New EvtelinServerProcess(Fx.Dir, "Disconnect")
            Connect(server)
            server.WaitFor("job Disconnect")
            ' Gives the callback up to ten seconds (100 × 100 ms) to mark the link as closed.
            For i As Integer = 1 To 100
                If Not AgentConnected Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.False(AgentConnected)
            StartReconnect(Nothing)
            Assert.True(AgentConnected)
            ' A second logon is accepted without the jobs running again.
            server.WaitFor("Logon accepted (jobs already run)")
            CloseAgentConnection()
        End Using
    End Sub

    <Fact>
    Public Sub SyslogPacketWithRelayToServerReachesTheServer()
        AgentConfiguration.NetworkAgentID = "agent-relay"
        ' LogConfList is shared module state. It is cleared before the test and again after it so
        ' the relay entry does not reach other tests.
        LogConfList.Clear()
        LogConfList.Add(New SyslogLogConfiguration With {.IPAddress = "0.0.0.0", .RelayToServer = True})
        Using server As New EvtelinServerProcess(Fx.Dir)
            Connect(server)
            SyslogReceived(New SyslogPacket With {.IPAddress = "127.0.0.9", .Message = "link down on port 7"})
            Dim line As String = server.WaitFor("Syslog from agent agent-relay")
            Assert.Contains("IPAddress=127.0.0.9", line)
            Assert.Contains("Message=link down on port 7", line)
            CloseAgentConnection()
        End Using
        LogConfList.Clear()
    End Sub

    <Fact>
    Public Sub DotNetVersionsJobFallsBackToTheRunningRuntimeWithoutRegistryKeys()
        ' Without registry keys, the result must at least name the version of the runtime the test
        ' runs on.
        Assert.Contains(Environment.Version.ToString, New CallBackEvtelinNetworkAgent().NetworkAgentgetDotNetVersions())
    End Sub

    <Fact>
    Public Sub ConfigurationJobReturnsTheLiveConfiguration()
        ' The job returns the same object, not a copy.
        Assert.Same(AgentConfiguration, New CallBackEvtelinNetworkAgent().NetworkAgentGetNetworkAgentConfiguration())
    End Sub

    <Fact>
    Public Sub AvailabilityPingJobReportsSuccess()
        Dim result As SNMP_Data = New CallBackEvtelinNetworkAgent().NetworkAgentAvailabilityPing("127.0.0.1", 2000, 1)
        Assert.True(result.Status)
        Assert.Equal("Success", result.StatusText)
    End Sub

    <Fact>
    Public Sub PingJobAnswersForTheAddress()
        Dim result As PingReplyStatus = New CallBackEvtelinNetworkAgent().NetworkAgentPing("127.0.0.1", 2000)
        Assert.True(result.Status)
        Assert.Equal("127.0.0.1", result.IPAddress)
    End Sub

    <Fact>
    Public Sub DnsNameJobLooksTheAddressUp()
        Assert.Equal("localhost", New CallBackEvtelinNetworkAgent().NetworkAgentGetDNSName("127.0.0.1"))
    End Sub

    <Fact>
    Public Sub AddressFromDnsJobResolvesTheName()
        Assert.Equal("127.0.0.1", New CallBackEvtelinNetworkAgent().NetworkAgentGetIPaddressFromDNS("localhost"))
    End Sub

    ''' <summary>Windows' SendARP (iphlpapi.dll) does not exist here: the job reports no MAC.</summary>
    <Fact>
    Public Sub ArpJobWithoutSendArpReportsNoMac()
        Dim result As PingReplyStatus = New CallBackEvtelinNetworkAgent().NetworkAgentPingArp("127.0.0.1")
        Assert.False(result.Status)
        Assert.Null(result.MacAddress)
    End Sub

    <Fact>
    Public Sub LdapQueryJobReturnsTheEntriesWithTheAskedAttributes()
        Dim cred As New DeviceCredential With {.CredentialType = DeviceCredentialType.LDAP, .Username = "cn=admin,dc=evtelin,dc=test", .Password = "secret", .Port = Fx.LdapPort}
        ' Binds as the directory admin and asks for persons under the base with only cn and mail.
        ' directory.ldif holds two such entries.
        Dim result As LDAPResults = New CallBackEvtelinNetworkAgent().NetworkAgentLdapQuery("127.0.0.1", 10, cred, "(objectClass=person)", "dc=evtelin,dc=test", New List(Of String) From {"cn", "mail"})
        Assert.True(result.Status, result.StatusText)
        Assert.Equal(2, result.Results.Count)
        Dim ada As LDAPResult = result.Results.Single(Function(r) r.Path.Contains("Ada Lovelace"))
        ' The attribute name is lowered before comparing, so the case the server returns does not
        ' matter.
        Assert.Equal("ada@evtelin.test", ada.LDAPProperties.Single(Function(p) p.PropertyName.ToLower = "mail").Values.Single().Value.ToString)
    End Sub

    ''' <summary>No WMI under Mono: the wrapper reports not connected and the job answers an empty DataSet.</summary>
    <Fact>
    Public Sub WmiQueryJobWithoutWmiAnswersAnEmptyDataSet()
        Dim result As DataSet = New CallBackEvtelinNetworkAgent().NetworkAgentWMIQuery("127.0.0.1", New DeviceCredential, "SELECT Caption FROM Win32_OperatingSystem")
        Assert.Equal(0, result.Tables.Count)
    End Sub

    ''' <summary>
    ''' v3 credentials: an AuthProtocol name outside the list ("SHA" for SHA1) picks no provider, and PrivProtocol
    ''' "DEFAULT" means no privacy: a user that needs both gets no answer either way (the names that work:
    ''' GartaDorSnmpTests).
    ''' </summary>
    <Theory>
    <InlineData("SHA", "AES")>
    <InlineData("SHA1", "DEFAULT")>
    Public Sub SnmpV3NamesOutsideTheMappingGetNoAnswer(auth As String, priv As String)
        Dim cred As DeviceCredential = SnmpCred(3)
        ' This user is defined in snmpd.conf. Nothing returned and Status False both count as no
        ' answer.
        cred.Username = "evtelinsha"
        cred.AuthProtocol = auth
        cred.AuthPassword = "authpass123"
        cred.PrivProtocol = priv
        cred.PrivPassword = "privpass123"
        Dim result As SNMP_Data = New CallBackEvtelinNetworkAgent().NetworkAgentSNMPget("127.0.0.1", "1.3.6.1.2.1.1.5.0", cred, 2000)
        Assert.False(result IsNot Nothing AndAlso result.Status)
    End Sub

    ''' <summary>A set goes with CommunityWrite: the same set is refused when that is the read-only community.</summary>
    <Fact>
    Public Sub SnmpSetUsesTheWriteCommunity()
        ' A random location means a value left behind by an earlier run cannot make the test pass.
        Dim location As String = "Rack " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim values As New List(Of SNMP_Data_Value) From {New SNMP_Data_Value("1.3.6.1.2.1.1.6.0", SNMP_DataType.OctetString, location)}
        Dim readOnlyCred As DeviceCredential = SnmpCred(2)
        readOnlyCred.CommunityWrite = "public"
        ' The read-only attempt runs first and must leave the value unchanged. Only then does the
        ' proper write community set it.
        Assert.False(New CallBackEvtelinNetworkAgent().NetworkAgentSNMPset("127.0.0.1", values, readOnlyCred, 2000).Status)
        Assert.NotEqual(location, Fx.Snmp("snmpget", "1.3.6.1.2.1.1.6.0")(0))
        Assert.True(New CallBackEvtelinNetworkAgent().NetworkAgentSNMPset("127.0.0.1", values, SnmpCred(2), 2000).Status)
        Assert.Equal(location, Fx.Snmp("snmpget", "1.3.6.1.2.1.1.6.0")(0))
    End Sub

    ''' <summary>The payload has the asked size, 32 bytes when 0; TTL and don't-fragment go with it.</summary>
    <Fact>
    Public Sub PingWithOptionsSendsTheGivenSize()
        Dim agent As New CallBackEvtelinNetworkAgent
        ' Asks for a 50-byte payload, with 5 and True as the TTL and don't-fragment options. The
        ' call with defaults must come back with 32 bytes.
        Dim sized As PingReplyStatus = agent.NetworkAgentPingWithOptions("127.0.0.1", 2000, 5, True, 50)
        Assert.True(sized.Status)
        Assert.Equal(50, sized.Buffer.Length)
        Assert.Equal(32, agent.NetworkAgentPingWithOptions("127.0.0.1", 2000).Buffer.Length)
    End Sub

End Class
