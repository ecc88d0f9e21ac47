Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Serialization
Imports FGGeneral
Imports GartaDor
Imports Xunit

''' <summary>
''' The GartaDor network agent (005) run as a service under mono-service (first start, syslog to log
''' files, stop on SIGTERM), and the syslog rules it rests on: filters, per-source configuration,
''' the parsing of received datagrams.
''' </summary>
Public Class GartaDorTests
    Implements IDisposable

    ''' <summary>
    ''' Every test gets its own scratch folder under the temp path, made unique by a GUID, so one
    ''' test's agent configuration, log folders and lock file never meet another's. xUnit creates a
    ''' new instance for each test, so the constructor and Dispose wrap each test.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "gartadortests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' Deletes the folder recursively, with everything the agent wrote there. It runs after
    ''' StopAgent has already ended the agent process.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Polls every 100 ms until cond holds or the deadline passes, then evaluates cond once more
    ''' for the assert, so a condition that turns true at the last poll still passes. For example,
    ''' 30 seconds allows about 300 polls. cond runs many times, so it must be cheap and change
    ''' nothing.
    ''' </summary>
    Private Shared Sub WaitFor(cond As Func(Of Boolean), seconds As Integer)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until cond() OrElse Date.Now > until
            Threading.Thread.Sleep(100)
        Loop
        Assert.True(cond(), "timed out")
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the operating system choose a free port, and the socket closes again
    ''' when Using ends. Between this call and the agent's bind, another process could take that
    ''' port.
    ''' </summary>
    Private Shared Function FreeUdpPort() As Integer
        Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Return CType(u.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    ''' <summary>
    ''' Binds the sending socket to the given source address, so the receiver sees that address as
    ''' the sender. The later tests use other loopback addresses to act as distinct senders.
    ''' </summary>
    Private Shared Sub SendSyslog(port As Integer, text As String, Optional source As String = "127.0.0.1")
        Using u As New UdpClient(New IPEndPoint(IPAddress.Parse(source), 0))
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            u.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, port))
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing while the file is missing, empty or only half written,
    ''' so WaitFor can poll it. FileShare.ReadWrite lets the file open while the agent still has it
    ''' open for writing.
    ''' </summary>
    Private Shared Function ReadConf(file As String) As NetworkAgentConfigurationClass
        Try
            Using s As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Return CType(New XmlSerializer(GetType(NetworkAgentConfigurationClass)).Deserialize(s), NetworkAgentConfigurationClass)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts the agent the way its README does: GartaDor.exe (copied, so its folder is Dir) under
    ''' mono-service --no-daemon, the libraries beside it as links to the test's own.
    ''' </summary>
    Private Function StartAgent() As Process
        ' The executable is copied because the agent's folder must be Dir. Each library is a
        ' symbolic link, so nothing is copied for it.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(bin, "GartaDor.exe"), Path.Combine(Dir, "GartaDor.exe"))
        For Each dll As String In Directory.GetFiles(bin, "*.dll")
            ' Both paths are quoted in case they contain spaces, and each ln is waited for, so all
            ' links exist before the agent starts.
            Process.Start("ln", "-s """ & dll & """ """ & Path.Combine(Dir, Path.GetFileName(dll)) & """").WaitForExit()
        Next
        ' --no-daemon keeps mono-service in the foreground, so the returned Process is the service
        ' itself and the later SIGTERM reaches it. The lock file name is relative, so it lands in
        ' the working directory Dir.
        Dim psi As New ProcessStartInfo("mono-service", "--no-daemon -l:agent.lock GartaDor.exe") With {.UseShellExecute = False, .WorkingDirectory = Dir, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p As Process = Process.Start(psi)
        ' Reading both redirected streams asynchronously drains the pipes, so the agent never
        ' blocks on a full output buffer. No handler is attached, so the lines are discarded.
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>SIGTERM, as a service manager stops it; the agent must end by itself with code 0.</summary>
    Private Shared Sub StopAgent(p As Process)
        ' Process.Kill would end the agent without its shutdown path. kill -TERM sends the signal
        ' that a service manager uses, so the agent can stop itself.
        Process.Start("kill", "-TERM " & p.Id).WaitForExit()
        ' Waits up to 20 s. On timeout the agent is force-killed before the assert, so a hung
        ' agent does not outlive the test.
        Dim ended As Boolean = p.WaitForExit(20000)
        If Not ended Then p.Kill()
        Assert.True(ended, "agent did not stop on SIGTERM")
        ' ExitCode is read only after the agent has been seen to exit.
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub G1_FirstStartWritesDefaultConfiguration()
        Dim conf As String = Path.Combine(Dir, "networkagent.conf")
        Dim p As Process = StartAgent()
        Try
            ' Waits for a file that deserialises completely, not merely for the file to exist,
            ' because the agent may still be writing it.
            WaitFor(Function() ReadConf(conf) IsNot Nothing, 30)
        Finally
            StopAgent(p)
        End Try
        ' Read again after StopAgent, so the checks see the file as the agent left it. Single()
        ' also proves that the default binding list has exactly one entry.
        Dim c As NetworkAgentConfigurationClass = ReadConf(conf)
        Assert.Equal(10, c.ReconnectTime)
        Assert.Equal(120, c.ConnectionTimeout)
        Assert.Equal(3898, c.Port)
        Assert.False(c.EnableSyslogServer)
        Assert.Equal("Any", c.SyslogServerBinding.Single().IPBinding)
        Assert.Equal(514, c.SyslogServerBinding.Single().PortBinding)
    End Sub

    ''' <summary>The agent creates a log folder that does not exist yet.</summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub G4_SyslogDatagramsThatPassTheFilterLandInTheSourcesLogFile(logFolderExists As Boolean)
        ' Two free ports are taken: one for the syslog receiver, and one for .Port on the
        ' management side, where nothing listens.
        Dim port As Integer = FreeUdpPort()
        Dim logs As String = Path.Combine(Dir, "logs")
        ' The False case leaves the log folder absent, so the agent must create it.
        If logFolderExists Then Directory.CreateDirectory(logs)
        Dim c As New NetworkAgentConfigurationClass With {.ReconnectTime = 300, .ConnectionTimeout = 300, .ManagementServer = "127.0.0.1", .Port = FreeUdpPort(), .EnableSyslogServer = True, .LogPath = logs}
        c.SyslogServerBinding.Add(New SyslogBinding With {.IPBinding = "127.0.0.1", .PortBinding = port})
        ' This entry covers only the loopback sender. Its single filter means that only messages
        ' containing "keep" are logged.
        Dim lc As New SyslogLogConfiguration With {.IPAddress = "127.0.0.1", .LogToFile = True}
        lc.Filter.Add("keep")
        c.LogConfigurations.Add(lc)
        Dim conf As String = Path.Combine(Dir, "networkagent.conf")
        ' The configuration is written before the agent starts, so the agent loads it instead of
        ' writing defaults.
        Using s As New FileStream(conf, FileMode.Create)
            Call New XmlSerializer(GetType(NetworkAgentConfigurationClass)).Serialize(s, c)
        End Using

        Dim p As Process = StartAgent()
        ' Concatenates every .log file in the per-source folder (logs, then the sender address).
        ' It returns an empty string while that folder does not exist yet, so it can be polled.
        Dim logText As Func(Of String) = Function() If(Directory.Exists(Path.Combine(logs, "127.0.0.1")), String.Concat(Directory.GetFiles(Path.Combine(logs, "127.0.0.1"), "*.log").Select(Function(f) File.ReadAllText(f))), "")
        Try
            ' The agent saves its configuration again once its receivers are started.
            WaitFor(Function()
                        ' A saved file with a non-empty AllowedIP list is the sign that the
                        ' receivers are running. UDP does not resend, so a datagram sent before
                        ' that could be lost.
                        Dim saved = ReadConf(conf)
                        Return saved IsNot Nothing AndAlso saved.AllowedIP.Count > 0
                    End Function, 30)
            ' PRI 134 = 16 × 8 + 6, which is facility 16 and severity 6. Only the second line
            ' contains the filter text.
            SendSyslog(port, "<134>Dec 15 10:00:00 sw1 drop this line")
            SendSyslog(port, "<134>Dec 15 10:00:01 sw1 keep this line")
            WaitFor(Function() logText().Contains("keep this line"), 20)
        Finally
            StopAgent(p)
        End Try
        ' The logged line is the sender address, a space, then the message with its <PRI> removed.
        Assert.Contains("127.0.0.1 Dec 15 10:00:01 sw1 keep this line", logText())
        Assert.DoesNotContain("drop this line", logText())
    End Sub

    <Fact>
    Public Sub FilterMatchesWhenAnyFilterTextIsContainedOrThereIsNoFilter()
        Dim lc As New SyslogLogConfiguration
        ' With an empty Filter list, every message matches.
        Assert.True(Startup.ValidateFilter("anything", lc))
        lc.Filter.Add("%ASA-7")
        lc.Filter.Add("LINK-3")
        ' Matching is substring containment: "LINK-3" occurs inside "%LINK-3-UPDOWN". Neither
        ' filter text occurs in the third message, so it fails.
        Assert.True(Startup.ValidateFilter("<187>%LINK-3-UPDOWN: Interface Gi0/1, changed state to down", lc))
        Assert.False(Startup.ValidateFilter("<190>%SYS-5-CONFIG_I: Configured from console", lc))
    End Sub

    ''' <summary>
    ''' A source with its own entry follows it; any other source falls back to the 0.0.0.0 entry.
    ''' </summary>
    <Fact>
    Public Sub PerSourceConfigurationWithTheFallbackEntry()
        ' Drives Startup directly, without the service. AgentConfiguration (for LogPath), Logger
        ' and LogConfList are shared static state, so this test sets all of them before the first
        ' SyslogReceived.
        Dim logs As String = Path.Combine(Dir, "logs")
        Directory.CreateDirectory(logs)
        mddefaults.AgentConfiguration = New NetworkAgentConfigurationClass With {.LogPath = logs}
        ' SyslogReceived writes through this logger, so it must exist before the first packet.
        Startup.Logger = New LogfileLogging(LogFileType.SYSLOG, "Syslog", 100)
        Dim own As New SyslogLogConfiguration With {.IPAddress = "127.0.0.2", .LogToFile = True}
        own.Filter.Add("wanted")
        ' The source's own entry comes first and the any-address fallback second.
        Startup.LogConfList = New List(Of SyslogLogConfiguration) From {own, New SyslogLogConfiguration With {.IPAddress = "0.0.0.0", .LogToFile = True}}

        ' Builds a packet directly, with facility 1 and severity 5, bypassing datagram parsing.
        Dim packet = Function(ip As String, msg As String) New SyslogPacket With {.IPAddress = ip, .Date = Date.Now, .Facility = 1, .Severity = 5, .Message = msg}
        ' This message fails the source's own filter. The check after the wait shows it is not
        ' then logged through the fallback entry either.
        Startup.SyslogReceived(packet("127.0.0.2", "other text"))
        Startup.SyslogReceived(packet("127.0.0.2", "wanted text"))
        Startup.SyslogReceived(packet("127.0.0.3", "other text from a third"))
        ' Reads every file in the source's folder, not only *.log, and returns an empty string
        ' while the folder is absent.
        Dim read = Function(ip As String) If(Directory.Exists(Path.Combine(logs, ip)), String.Concat(Directory.GetFiles(Path.Combine(logs, ip)).Select(Function(f) File.ReadAllText(f))), "")
        ' The writes may not be finished when SyslogReceived returns, hence the wait.
        WaitFor(Function() read("127.0.0.2").Contains("wanted text") AndAlso read("127.0.0.3").Contains("third"), 10)
        Assert.DoesNotContain("other text", read("127.0.0.2"))

        ' Without the 0.0.0.0 entry a source that has none of its own is not logged.
        Startup.LogConfList = New List(Of SyslogLogConfiguration) From {own}
        ' This source has no entry of its own. The wait for the next message, sent after it, gives
        ' it time to be written if it were going to be.
        Startup.SyslogReceived(packet("127.0.0.4", "nobody wants this"))
        Startup.SyslogReceived(packet("127.0.0.2", "wanted again"))
        WaitFor(Function() read("127.0.0.2").Contains("wanted again"), 10)
        Assert.False(Directory.Exists(Path.Combine(logs, "127.0.0.4")))
    End Sub

    ''' <summary>
    ''' Datagrams to a running receiver: sender address, facility and severity from &lt;PRI&gt;, the
    ''' time stamp of an RFC 3164 and of an RFC 5424 header, and the defaults without either; then
    ''' AllowedIP as the agent fills it from networkagent.conf: a listed sender, another one, 0.0.0.0 (any).
    ''' </summary>
    <Fact>
    Public Sub ReceivedDatagramsAreParsedIntoSyslogPackets()
        Dim port As Integer = FreeUdpPort()
        ' The handler runs on the receiver's thread. The BlockingCollection hands packets to the
        ' test thread, and TryTake waits for them with a timeout.
        Dim received As New Concurrent.BlockingCollection(Of SyslogPacket)
        Dim server As New AsyncServer("127.0.0.1", port)
        AddHandler server.SyslogReceived, Sub(s) received.Add(s)
        ' AllowedIP is shared static state read by the receiver. IPAddress.Any in the list admits
        ' every sender. It is set before Start.
        Startup.AllowedIP = New List(Of IPAddress) From {IPAddress.Any}
        Assert.True(server.Start())
        Try
            Dim before As Date = Date.Now
            ' PRI 165 = 20 × 8 + 5, which gives the asserted facility 20 and severity 5. The
            ' padded day is the RFC 3164 form for single-digit days.
            SendSyslog(port, "<165>Mar  5 07:08:09 router1 %SYS-5-CONFIG_I: Configured")
            ' PRI 13 = 1 × 8 + 5. The 1 that follows is the RFC 5424 version. The UTC time stamp
            ' is expected back as local time.
            SendSyslog(port, "<13>1 2024-05-01T10:00:00Z host2 app - - - started")
            SendSyslog(port, "no header at all")
            Dim p1, p2, p3 As SyslogPacket
            ' The checks below take the packets in the order they were sent.
            Assert.True(received.TryTake(p1, 5000))
            Assert.True(received.TryTake(p2, 5000))
            Assert.True(received.TryTake(p3, 5000))

            Assert.Equal("127.0.0.1", p1.IPAddress)
            Assert.Equal(20, p1.Facility)
            Assert.Equal(5, p1.Severity)
            ' An RFC 3164 time stamp carries no year, so the current year is expected.
            Assert.Equal(New Date(Date.Now.Year, 3, 5, 7, 8, 9), p1.Date)
            ' ToString gives the message without its <PRI> prefix.
            Assert.Equal("Mar  5 07:08:09 router1 %SYS-5-CONFIG_I: Configured", p1.ToString)

            Assert.Equal(1, p2.Facility)
            Assert.Equal(5, p2.Severity)
            Assert.Equal(New DateTimeOffset(2024, 5, 1, 10, 0, 0, TimeSpan.Zero).LocalDateTime, p2.Date)

            ' RFC 3164: a message without PRI is user.notice, dated when it arrived.
            Assert.Equal(1, p3.Facility)
            Assert.Equal(5, p3.Severity)
            ' The date of a header-less message is its arrival time, checked with one second of
            ' slack.
            Assert.True(p3.Date >= before.AddSeconds(-1))
            Assert.Equal("no header at all", p3.ToString)

            ' Stopped, the port is free again; started again, it receives again.
            Assert.True(server.StopSyslogServer())
            ' Binding the same port would throw if the stopped receiver still held it. The empty
            ' Using closes the socket again at once, so Start can bind the port.
            Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
            End Using
            Assert.True(server.Start())
            ' PRI 14 = 1 × 8 + 6. After the PRI there is no header, so the text "again" is the
            ' whole message.
            SendSyslog(port, "<14>again")
            Assert.True(received.TryTake(p1, 5000))
            Assert.Equal("again", p1.ToString)

            ' The list is replaced while the receiver runs. The sends below show that it is
            ' consulted for each datagram.
            Startup.AllowedIP = New List(Of IPAddress) From {IPAddress.Parse("127.0.0.62")}
            ' The refused sender goes first. Only the allowed datagram is taken, and the
            ' half-second TryTake at the end confirms that nothing else arrived.
            SendSyslog(port, "not allowed", "127.0.0.63")
            SendSyslog(port, "allowed", "127.0.0.62")
            Assert.True(received.TryTake(p1, 5000))
            Assert.Equal("127.0.0.62 allowed", p1.IPAddress & " " & p1.ToString)
            Assert.False(received.TryTake(p1, 500))
            ' Adding IPAddress.Any to the list opens the receiver to every sender again.
            Startup.AllowedIP.Add(IPAddress.Any)
            SendSyslog(port, "any", "127.0.0.63")
            Assert.True(received.TryTake(p1, 5000))
            Assert.Equal("127.0.0.63 any", p1.IPAddress & " " & p1.ToString)
        Finally
            ' Stops the receiver even after a failed assert, so it does not hold the port past the
            ' test.
            server.StopSyslogServer()
        End Try
    End Sub

End Class

''' <summary>
''' The agent's SNMP jobs (CallBackEvtelinNetworkAgent, as the management server calls them) against the shared
''' snmpd on 127.0.0.1:16161: get, walk, get of several OIDs, subtree walks of several OIDs and set, for v1, v2c
''' and v3, and v3 with each authentication and privacy protocol.
''' </summary>
<Collection("snmpd")>
Public Class GartaDorSnmpTests
    Implements IDisposable

    Private Const Host As String = "127.0.0.1"
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "gartadorsnmp-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' One agent per test instance. Its calls all target the shared snmpd through Host and the port
    ''' set in Cred.
    ''' </summary>
    Private ReadOnly Agent As New CallBackEvtelinNetworkAgent

    ''' <summary>
    ''' As the service starts: its debug event log set up, and its folder (v1 and v2c walks are also saved
    ''' there as files) a scratch one.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Sets up the debug event log, as the service does at start, before any SNMP call.
        mddefaults.initDebugEventlog()
        ' Points AgentPath at the scratch folder, so the files the walks save there are deleted
        ' with it.
        Startup.AgentPath = Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' The defaults describe the v3 user with SHA1 and AES. Version 1 and 2 calls use the read and
    ''' write communities instead. Tests override user, protocols or password through named
    ''' arguments.
    ''' </summary>
    Private Shared Function Cred(version As Integer, Optional user As String = "gdsha1aes", Optional auth As String = "SHA1", Optional priv As String = "AES", Optional authPassword As String = "gdauthpass1") As DeviceCredential
        Return New DeviceCredential With {.ProtocolVersion = version, .Port = 16161, .Timeout = 2000, .CommunityRead = "public", .CommunityWrite = "private",
            .Username = user, .AuthProtocol = auth, .AuthPassword = authPassword, .PrivProtocol = priv, .PrivPassword = "gdprivpass1"}
    End Function

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    Public Sub GetWalkAndSetForEachVersion(version As Integer)
        Dim c As DeviceCredential = Cred(version)
        ' snmpd runs on this host, so its sysName is expected to equal the local host name.
        Dim sysName As SNMP_Data = Agent.NetworkAgentSNMPget(Host, "1.3.6.1.2.1.1.5.0", c, 2000)
        Assert.True(sysName.Status, sysName.StatusText)
        Assert.Equal("OctetString", sysName.DataType)
        Assert.Equal(Dns.GetHostName(), sysName.Value)

        Dim walk As List(Of SNMP_Walk_Data) = Agent.NetworkAgentSNMPWalk(Host, "1.3.6.1.2.1.1", c, 2000, SNMPWalkMethod.WalkWithinSubtree)
        Assert.True(walk.Count >= 8)
        ' A walk within the subtree returns only OIDs under the given prefix plus a dot, so it
        ' stops before the next group.
        Assert.All(walk, Sub(w) Assert.StartsWith("1.3.6.1.2.1.1.", w.OID))
        ' Single() also proves that the walk lists sysName exactly once, and with the same value
        ' as the get.
        Assert.Equal(sysName.Value, walk.Single(Function(w) w.OID = "1.3.6.1.2.1.1.5.0").Value)

        Dim gets As List(Of SNMP_Walk_Data) = Agent.NetworkAgentSNMPgetArray(Host, New List(Of SNMP_Data_Value) From {New SNMP_Data_Value With {.OID = "1.3.6.1.2.1.1.3.0"}, New SNMP_Data_Value With {.OID = "1.3.6.1.2.1.1.5.0"}}, c, 2000)
        ' The results keep the order of the requested OIDs.
        Assert.Equal({"1.3.6.1.2.1.1.3.0", "1.3.6.1.2.1.1.5.0"}, gets.Select(Function(g) g.OID))
        Assert.Equal("TimeTicks", gets(0).DataType)

        Dim subtrees As List(Of SNMP_Walk_Data) = Agent.NetworkAgentSNMPgetnextArray(Host, New List(Of SNMP_Data_Value) From {New SNMP_Data_Value With {.OID = "1.3.6.1.2.1.1.9.1.3"}, New SNMP_Data_Value With {.OID = "1.3.6.1.2.1.1.4"}}, c, 2000)
        ' The expected result is built from the earlier walk: all rows of the first subtree, then
        ' all rows of the second, in list order.
        Dim expected = walk.Where(Function(w) w.OID.StartsWith("1.3.6.1.2.1.1.9.1.3.")).Concat(walk.Where(Function(w) w.OID.StartsWith("1.3.6.1.2.1.1.4.")))
        Assert.Equal(expected.Select(Function(w) w.OID), subtrees.Select(Function(w) w.OID))

        ' The random suffix makes the value differ from any earlier run, so a stale value cannot
        ' pass the read-back.
        Dim location As String = "rack " & version & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim setResult As SNMP_Data = Agent.NetworkAgentSNMPset(Host, New List(Of SNMP_Data_Value) From {New SNMP_Data_Value("1.3.6.1.2.1.1.6.0", SNMP_DataType.String, location)}, c, 2000)
        Assert.True(setResult.Status, setResult.StatusText)
        Assert.Equal(location, Agent.NetworkAgentSNMPget(Host, "1.3.6.1.2.1.1.6.0", c, 2000).Value)
    End Sub

    ''' <summary>noAuthNoPriv (DEFAULT/DEFAULT), authNoPriv (SHA1/DEFAULT) and authPriv with each hash and cipher both sides know.</summary>
    <Theory>
    <InlineData("gdnoauth", "DEFAULT", "DEFAULT")>
    <InlineData("gdsha1auth", "SHA1", "DEFAULT")>
    <InlineData("gdmd5des", "MD5", "DES")>
    <InlineData("gdsha256aes192", "SHA256", "AES192")>
    <InlineData("gdsha384des", "SHA384", "DES")>
    <InlineData("gdsha512aes256", "SHA512", "AES256")>
    Public Sub V3GetWithEachSecurityProtocol(user As String, auth As String, priv As String)
        ' Each user is set up on snmpd with its own pair of authentication and privacy protocols.
        Dim sysName As SNMP_Data = Agent.NetworkAgentSNMPget(Host, "1.3.6.1.2.1.1.5.0", Cred(3, user, auth, priv), 2000)
        Assert.True(sysName.Status, sysName.StatusText)
        Assert.Equal(Dns.GetHostName(), sysName.Value)
    End Sub

    <Fact>
    Public Sub V3SetSendsEveryValueOfItsList()
        Dim c As DeviceCredential = Cred(3)
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Both values travel in one set request. Each is then read back separately.
        Dim setResult As SNMP_Data = Agent.NetworkAgentSNMPset(Host, New List(Of SNMP_Data_Value) From {
            New SNMP_Data_Value("1.3.6.1.2.1.1.6.0", SNMP_DataType.String, "room " & tag), New SNMP_Data_Value("1.3.6.1.2.1.1.4.0", SNMP_DataType.String, "ops " & tag)}, c, 2000)
        Assert.True(setResult.Status, setResult.StatusText)
        Assert.Equal({"room " & tag, "ops " & tag}, {"1.3.6.1.2.1.1.6.0", "1.3.6.1.2.1.1.4.0"}.Select(Function(o) Agent.NetworkAgentSNMPget(Host, o, c, 2000).Value))
    End Sub

    <Fact>
    Public Sub V3WrongPasswordEndsInTheAgentsError()
        ' The stopwatch checks that a wrong password fails within 10 s instead of hanging.
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim sysName As SNMP_Data = Agent.NetworkAgentSNMPget(Host, "1.3.6.1.2.1.1.5.0", Cred(3, authPassword:="wrongpass1"), 2000)
        Assert.False(sysName.Status)
        Assert.StartsWith("SNMPGetV3 Failed", sysName.StatusText)
        Assert.True(sw.ElapsedMilliseconds < 10000)
    End Sub

End Class
