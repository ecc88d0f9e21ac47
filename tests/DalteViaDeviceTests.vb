Imports System.IO
Imports System.Threading
Imports FGGeneral
Imports Xunit

''' <summary>
''' The device stand-ins of the dalteVia device jobs and the server they are reached through: Debian's snmpd with
''' tests/data/daltevia/snmpd.conf answering for the fixture's devices (127.0.0.11, .13, .14 and .31-.34 on 16161,
''' 127.0.0.14 also on 161), and the Evtelin server stand-in (EvtelinServer.exe) on 127.0.0.3, which runs the
''' NetworkAgent_* calls on the 005 agent's own class. dalteVia runs from a copy of its build output whose config
''' points the code's fixed addresses at these devices. The test process is connected to the same server (Module1.mgr),
''' so the rule tests call the program's readers as its menu does.
''' </summary>
Public Class DalteViaDevices
    Implements IDisposable

    Public Const ServerAddress As String = "127.0.0.3"
    ''' <summary>
    ''' The agent's ID as the server logs it in its NetworkAgent_* lines; tests match log lines on
    ''' it and pass it to the readers they call.
    ''' </summary>
    Public Const AgentID As String = "4f6b2c1e-3a1d-4c55-9b0e-7d2f5a8e1c01"
    ''' <summary>
    ''' Four levels above the test build folder, the base that every other path here is built on.
    ''' </summary>
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public ReadOnly ServerExe As String = Path.Combine(Root, "stubs", "EvtelinServer", "bin", "Debug", "net48", "EvtelinServer.exe")
    ''' <summary>
    ''' A fresh folder per fixture, deleted in Dispose: the server works in it and dalteVia runs
    ''' from it.
    ''' </summary>
    Public ReadOnly ProgramDir As String = Path.Combine(Path.GetTempPath(), "daltevia-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' snmpd's persistent state goes here and is removed in Dispose, so no run inherits state from
    ''' another.
    ''' </summary>
    Private ReadOnly StateDir As String = Path.Combine(Path.GetTempPath(), "snmpd-dv-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Snmpd As Process
    Private ReadOnly Server As Process
    ''' <summary>
    ''' Appended to by the server's output thread and read by ServerLog, both under SyncLock on this
    ''' builder.
    ''' </summary>
    Private ReadOnly ServerOut As New Text.StringBuilder

    Public Sub New()
        ' snmpd, started from the repository root so that its pass_persist lines find stubs/SnmpDevice
        Directory.CreateDirectory(StateDir)
        Dim listen As String = "udp:127.0.0.11:16161,udp:127.0.0.13:16161,udp:127.0.0.14:161,udp:127.0.0.14:16161,udp:127.0.0.31:16161,udp:127.0.0.32:16161,udp:127.0.0.33:16161,udp:127.0.0.34:16161"
        ' -Lo logs to standard output, where Start waits for the NET-SNMP version line, and the
        ' relative -c path is found from the working directory Root.
        Dim psi As New ProcessStartInfo("snmpd", "-f -Lo -C -c tests/data/daltevia/snmpd.conf " & listen) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Root}
        psi.EnvironmentVariables("MIBS") = ""
        psi.EnvironmentVariables("SNMP_PERSISTENT_DIR") = StateDir
        ' snmpd's output goes into a builder that nothing reads; only its ready line matters.
        Snmpd = Start(psi, "NET-SNMP version", New Text.StringBuilder)

        ' the server stand-in, with the agent from 005's build output
        ' (run in the temporary folder, where the agent leaves its walk files)
        Directory.CreateDirectory(ProgramDir)
        ' The server runs under Mono on ServerAddress; EVTELIN_AGENT names the agent executable it
        ' loads, and MONO_IOMAP=all makes Mono ignore case in file paths.
        psi = New ProcessStartInfo("mono", ServerExe & " --address " & ServerAddress) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = ProgramDir}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("EVTELIN_AGENT") = Path.Combine(Root, "005_GartaDor", "src", "bin", "Debug", "net48", "GartaDor.exe")
        ' Start returns at the listening line, and the rest of the server's output keeps flowing
        ' into ServerOut.
        Server = Start(psi, "EvtelinServer listening", ServerOut)

        ' dalteVia with the addresses of this machine
        Dim buildDir As String = Path.Combine(Root, "007_dalteVia", "src", "bin", "Debug", "net48")
        ' Only the top-level files of the build folder are copied, into the folder the server
        ' already works in.
        For Each f As String In Directory.GetFiles(buildDir)
            File.Copy(f, Path.Combine(ProgramDir, Path.GetFileName(f)))
        Next
        Dim configPath As String = Path.Combine(ProgramDir, "dalteVia.exe.config")
        Dim config As String = File.ReadAllText(configPath)
        For Each s In {({"192.168.151.1", "127.0.0.11"}), ({"172.31.254.6", "127.0.0.11"}), ({"192.168.150.1", "127.0.0.14"}), ({"10.1.101.240", "127.0.0.21"}),
                       ({"dc02.corp.example", "127.0.0.1"}), ({"10.1.101.202", "127.0.0.1"}), ({"db.example", "127.0.0.1"}),
                       ({"10.1.101.9", "127.0.0.11"}), ({"10.1.101.", "127.0.0.1"}), ({"10.1.101.25", "127.0.0.13"})}
            config = config.Replace("<value>" & s(0) & "</value>", "<value>" & s(1) & "</value>")
        Next
        File.WriteAllText(configPath, config)

        ' Connects only after the server has printed its listening line, on ports 3897 and 3898.
        dalteVia.Module1.ConnectToServerWithChannel(ServerAddress, "", "", 3897, 3898)
    End Sub

    Private Function Start(psi As ProcessStartInfo, ready As String, log As Text.StringBuilder) As Process
        ' Handlers are attached before BeginOutputReadLine, and reading only starts there, so the
        ' ready line cannot be missed.
        Dim started As New ManualResetEventSlim(False)
        Dim p As Process = Process.Start(psi)
        AddHandler p.OutputDataReceived, Sub(s, e)
                                             ' Nothing marks the end of the stream and is skipped.
                                             If e.Data Is Nothing Then Return
                                             SyncLock log
                                                 log.AppendLine(e.Data)
                                             End SyncLock
                                             ' The first line containing the ready text releases
                                             ' the wait below.
                                             If e.Data.Contains(ready) Then started.Set()
                                         End Sub
        ' Standard error is read only to keep its pipe drained; its lines are dropped.
        AddHandler p.ErrorDataReceived, Sub(s, e) Return
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        ' Without the ready line within 20 s, Dispose runs and the constructor fails with the
        ' command line in the message.
        If Not started.Wait(20000) Then
            Dispose()
            Throw New InvalidOperationException(psi.FileName & " " & psi.Arguments & " did not start")
        End If
        Return p
    End Function

    ''' <summary>What the server stand-in (and the agent in it) printed, from character From on.</summary>
    Public Function ServerLog(Optional From As Integer = 0) As String
        SyncLock ServerOut
            ' From is a character offset: tests note ServerLog.Length before a run and pass it in,
            ' so only what was printed since is searched. With From 5000 and 5600 characters
            ' logged, the last 600 are returned; a From past the end throws.
            Return ServerOut.ToString(From, ServerOut.Length - From)
        End SyncLock
    End Function

    ''' <summary>Runs mono dalteVia.exe 127.0.0.3 with Input typed on stdin ("|" = Enter); stopped after Seconds.</summary>
    Public Function Run(Input As String, Optional Seconds As Integer = 60, Optional Server As String = ServerAddress, Optional NetNs As String = Nothing) As String
        Return RunIn(ProgramDir, Server, Input, Seconds, NetNs)
    End Function

    ''' <summary>As Run, from Dir, in the network namespace NetNs if one is given.</summary>
    Public Shared Function RunIn(Dir As String, Args As String, Input As String, Seconds As Integer, Optional NetNs As String = Nothing) As String
        ' Without NetNs the command is mono dalteVia.exe Args; with one it is ip netns exec NetNs
        ' mono dalteVia.exe Args, so the program sees only that namespace's network.
        Dim psi As New ProcessStartInfo(If(NetNs Is Nothing, "mono", "ip"), If(NetNs Is Nothing, "", "netns exec " & NetNs & " mono ") & "dalteVia.exe " & Args) With {.WorkingDirectory = Dir, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            ' Standard output is being read before any input is written, so the program cannot
            ' block on a full pipe while the test is still writing.
            Dim output = p.StandardOutput.ReadToEndAsync()
            p.StandardInput.Write(Input.Replace("|", vbLf))
            ' Closing standard input ends the typed answers; any further read by the program gets
            ' end of input.
            p.StandardInput.Close()
            ' SIGTERM, so that Mono writes out what the endless jobs (15, 22) printed
            If Not p.WaitForExit(Seconds * 1000) Then Process.Start("kill", "-TERM " & p.Id).WaitForExit()
            ' This wait has no limit, so the output task holds the whole text by the time Result
            ' is read.
            p.WaitForExit()
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In {Server, Snmpd}
            ' Either field can still be Nothing after a failed start in the constructor, and a
            ' process that has already exited is not killed.
            If p IsNot Nothing AndAlso Not p.HasExited Then
                p.Kill()
                p.WaitForExit()
            End If
        Next
        If Directory.Exists(StateDir) Then Directory.Delete(StateDir, True)
        If Directory.Exists(ProgramDir) Then Directory.Delete(ProgramDir, True)
    End Sub
End Class

Public Class DalteViaDeviceTests
    Implements IClassFixture(Of DalteViaDevices)

    Private ReadOnly D As DalteViaDevices
    ''' <summary>The fixture's SNMP v2c credential (read public, write private, port 16161).</summary>
    Private ReadOnly Cred As New DeviceCredential With {.CredentialType = DeviceCredentialType.SNMP, .CommunityRead = "public", .CommunityWrite = "private", .ProtocolVersion = 2, .Port = 16161, .Timeout = 3000}

    Public Sub New(f As DalteViaDevices)
        D = f
    End Sub

    ' D2: network discovery

    <Fact>
    Public Sub Job1_ScansTheRangeThroughTheAgent()
        Dim before As Integer = D.ServerLog.Length
        Dim output As String = D.Run("1|1|127.0.0.10|127.0.0.14|n|y|y|n|n|")
        Assert.Contains("Devices Found : 5", output)
        ' 1.3.6.1.2.1.1.2.0 is sysObjectID, so the agent must have been asked for the identity of
        ' 127.0.0.11.
        Assert.Contains("NetworkAgent_SNMPGet " & DalteViaDevices.AgentID & " 127.0.0.11 1.3.6.1.2.1.1.2.0", D.ServerLog(before))
    End Sub

    <Fact>
    Public Sub Discovery_SNMPIdentityOfAFoundDevice()
        ' as option 1 sets the scan up, through the agent; option 1 prints only totals
        Dim scanner As New dalteVia.netScannerClass
        ' Start and end are the same address, so exactly one device must be found; the credentials
        ' are fetched from the server through mgr.
        scanner.ScanSettings = New DiscoverySettings With {.NetworkAgentID = DalteViaDevices.AgentID, .SNMPTimeout = 10, .ICMPTimeout = 25,
            .StartIP = mdSyslogFunctions.INET_ATON("127.0.0.11"), .EndIP = mdSyslogFunctions.INET_ATON("127.0.0.11"), .useIcmp = True, .useSNMP = True,
            .Credentials = dalteVia.Module1.mgr.GetAllDeviceCredentials}
        scanner.Scan()
        Dim sw As DiscoveredDevice = scanner.DeviceCollection.Single()
        Assert.Equal({"1.3.6.1.4.1.9.1.1208", "core-switch", "c-snmp-1"}, {sw.SNMP_OID, sw.SNMP_SystemName, sw.CredentialSNMP_ID})
    End Sub

    ' D4: switch jobs through the agent

    <Fact>
    Public Sub Job3_LLDPReportJoinsNeighboursToInterfacesWithTheirManagementAddress()
        Dim output As String = D.Run("1|3|")
        ' A tab separates the interface name from the rest of the line; the management address is
        ' printed on a line of its own.
        Assert.Contains("GigabitEthernet1/0/1" & vbTab & " 10101 00:1A:2B:3C:4D:81 dist-switch-1 uplink to access", output)
        Assert.Contains("LLDP Management IP 127.0.0.21", output)
        Assert.Contains("GigabitEthernet1/0/2" & vbTab & " 10102 00:1A:2B:3C:4D:82 ap-floor2 00:1A:2B:3C:4D:92", output)
    End Sub

    <Fact>
    Public Sub Job4_CiscoEntitiesOfEveryCiscoDevice()
        Dim output As String = D.Run("1|4|")
        Assert.Contains("core-switch;127.0.0.11;Cisco Catalyst 3850 24 port chassis;FOC1234X0AB;16.12.4;V07;WS-C3850-24T;3", output)
        Assert.Contains("access-switch;127.0.0.14;Cisco Catalyst 3850 24 port chassis", output)
        ' 12 is the total over every Cisco device the job reads, not only the two checked above.
        Assert.Contains("Total Entity Count 12", output)
    End Sub

    <Fact>
    Public Sub Job5_StackMembersAndStackPorts()
        Dim output As String = D.Run("1|5|")
        Assert.Contains("Index 2001 Switch Nr 2 00:1A:2B:3C:5E:00  HW Priority 5  SW Priority 1 Role 2", output)
        Assert.Contains("Index 5179 2001 1", output)
        Assert.DoesNotContain("IP 127.0.0.14", output)
    End Sub

    <Fact>
    Public Sub Job6_ModulesAndSFPsAreCounted()
        Dim output As String = D.Run("1|6|")
        Assert.Contains("core-switch;127.0.0.11;1000BaseSX SFP;AGM1515Z0EF;A;GLC-SX-MMD;10", output)
        Assert.Contains("Module Count 3", output)
        Assert.Contains("SFP Module Count 3", output)
    End Sub

    <Fact>
    Public Sub Job23_InventoryGetsOfTheInventoryDevice()
        Dim before As Integer = D.ServerLog.Length
        Dim output As String = D.Run("1|23|")
        ' 1.3.6.1.2.1.47.1.1.1.1.11 is entPhysicalSerialNum, read here for entity 22 through the
        ' agent at 127.0.0.11.
        Assert.Contains("NetworkAgent_SNMPGet " & DalteViaDevices.AgentID & " 127.0.0.11 1.3.6.1.2.1.47.1.1.1.1.11.22", D.ServerLog(before))
        ' The three values are printed on consecutive lines.
        Assert.Contains("Description 1000BaseSX SFP" & vbLf & "Serial Number FOC2222Y1CD" & vbLf & "Firmware 16.12.4r", output)
    End Sub

    <Fact>
    Public Sub Job29_ModelSerialAndImageGets()
        Dim output As String = D.Run("1|29|127.0.0.11|")
        Assert.Contains("DeviceSerialNumber FOC2222Y1CD", output)
        Assert.Contains("DeviceModel .1 WS-C3850-24T", output)
        ' The trailing line feed ensures nothing follows the version on its line.
        Assert.Contains("DeviceIos 16.12.4" & vbLf, output)
    End Sub

    <Fact>
    Public Sub Job30_31_WalksThroughTheServerAndTheDevicesAgent()
        Dim before As Integer = D.ServerLog.Length
        D.Run("1|30|127.0.0.11|")
        D.Run("1|31|127.0.0.32|")
        ' 1.3.6.1.2.1.31.1.1.1.15 is ifHighSpeed; the line feed after 1.3.6 in the next check
        ' keeps a longer OID from matching as a prefix.
        Assert.Contains("NetworkAgent_SNMPWalk " & DalteViaDevices.AgentID & " 127.0.0.11 1.3.6.1.2.1.31.1.1.1.15", D.ServerLog(before))
        Assert.Contains("NetworkAgent_SNMPWalk " & DalteViaDevices.AgentID & " 127.0.0.32 1.3.6" & vbLf, D.ServerLog(before))
    End Sub

    ' D4: configuration backups

    <Theory>
    <InlineData("9")>
    <InlineData("10")>
    <InlineData("11")>
    Public Sub Job9_10_11_CopyThroughTheAgentEndsSuccessful(Choice As String)
        Dim output As String = D.Run("1|" & Choice & "|")
        ' Return value 3 is printed on one line and Successfull on the next.
        Assert.Contains("Return Val 3" & vbLf & "Successfull", output)
        ' The backup file name the copy row holds is a valid path on the server
        Dim names = New LanroZo.SNMP_Info().WalkSubTree2("127.0.0.11", "public", 2, "1.3.6.1.4.1.9.9.96.1.1.1.1.6", 3000, 16161)
        Assert.NotEmpty(names)
        Assert.All(names, Sub(n) Assert.DoesNotMatch("[/: ]", n.Value.ToString))
    End Sub

    <Fact>
    Public Sub Job12_DirectCopyOfTheDevicesWithoutAgent()
        ' The leading 0 reads the devices directly; all and x answer the job's prompts.
        Dim output As String = D.Run("0|12|all|x|")
        Assert.Contains("Device Managed by TalriTix.", output)
        Assert.Contains("Status for 127.0.0.14 Sucessfully copied running-config to FTP Server", output)
    End Sub

    <Fact>
    Public Sub Job13_VerifyOnlyChecksTheDevices()
        Dim output As String = D.Run("0|13|x|")
        Assert.Contains("Device Down 1", output)
        Assert.Contains("Verified device 127.0.0.14 ready for backup", output)
        ' No Return Val line means no copy was started.
        Assert.DoesNotContain("Return Val", output)
    End Sub

    <Fact>
    Public Sub Job8_14_CLICopyGoesToTheServersCLI()
        Dim before As Integer = D.ServerLog.Length
        D.Run("1|8|")
        D.Run("1|14|")
        Dim log As String = D.ServerLog(before)
        Assert.Contains("getPIX_CLI 127.0.0.14:16161 copy+%2fnoconfirm+running-config+ftp", log)
        Assert.Contains("getPIX_CLI 127.0.0.13:8443 copy+%2fnoconfirm+running-config+ftp", log)
    End Sub

    <Fact>
    Public Sub CopyState_FailedRowAndMissingRow()
        ' Row 300 exists and reports a failed copy, so the read succeeds (Status True) with
        ' StatusText Failed. Row 0 is missing, so Status is False and the text is the upper-case
        ' FAILED, which tells the two cases apart.
        Dim failed As ActionResult = dalteVia.Cisco_Config_Management.CiscoGetCopyStatusBySNMP("127.0.0.14", Cred, 300, 3000)
        Assert.True(failed.Status)
        Assert.Equal("Failed", failed.StatusText)
        Assert.Equal("Failed", dalteVia.Cisco_Config_Management.CiscoGetCopyStatusBySNMP_NetworkAgent(DalteViaDevices.AgentID, "127.0.0.11", Cred, 300, 3000).StatusText)
        Dim missing As ActionResult = dalteVia.Cisco_Config_Management.CiscoGetCopyStatusBySNMP("127.0.0.14", Cred, 0, 3000)
        Assert.False(missing.Status)
        Assert.Equal("FAILED", missing.StatusText)
    End Sub

    <Fact>
    Public Sub Job24_PathMTUStopsAtTheLinkMTU()
        ' a network namespace whose loopback link has MTU 1480, with a server stand-in (and its agent) of its own
        Dim ns As String = "dvmtu" & Process.GetCurrentProcess.Id
        Process.Start("ip", "netns add " & ns).WaitForExit()
        ' The namespace's only link is its loopback, brought up with MTU 1480.
        Process.Start("ip", "netns exec " & ns & " ip link set lo up mtu 1480").WaitForExit()
        ' A second server and agent run inside the namespace, because the fixture's server is
        ' outside it.
        Dim psi As New ProcessStartInfo("ip", "netns exec " & ns & " mono " & D.ServerExe) With {
            .WorkingDirectory = D.ProgramDir, .UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("EVTELIN_AGENT") = Path.Combine(D.Root, "005_GartaDor", "src", "bin", "Debug", "net48", "GartaDor.exe")
        Dim output As String
        Try
            Using server As Process = Process.Start(psi)
                ' A fixed four-second pause serves as this server's start; it has no ready check.
                Thread.Sleep(4000)
                output = D.Run("1|24|127.0.0.5|", Server:="127.0.0.1", NetNs:=ns)
                server.Kill()
            End Using
        Finally
            ' The namespace is deleted in Finally, so a failing run does not leave it behind.
            Process.Start("ip", "netns del " & ns).WaitForExit()
        End Try
        Assert.Contains("Max MTU = 1458 Success", output)
        ' Success at 1480 and PacketTooBig at 1481 bracket the link MTU, and the absence of any
        ' 1482 line shows the probe stops at its first failure.
        Assert.Contains("Max MTU = 1480 Success", output)
        Assert.Contains("Max MTU = 1481 PacketTooBig", output)
        Assert.DoesNotContain("Max MTU = 1482", output)
    End Sub

    ' D4: VPN, MAC/ARP

    <Fact>
    Public Sub Job15_VPNMonitorPrintsIkeAndIPsecTunnels()
        ' the peers' country comes from the geo stand-in (MongoDB wire protocol) on 127.0.0.1:27017
        Dim psi As New ProcessStartInfo("mono", "MongoGeo.exe --address 127.0.0.1 --port 27017") With {
            .WorkingDirectory = Path.Combine(D.Root, "stubs", "MongoGeo", "bin", "Debug", "net48"), .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim output As String
        Using geo As Process = Process.Start(psi)
            Thread.Sleep(2000)
            ' Job 15 does not end on its own; Run stops it after 20 s with SIGTERM and returns
            ' what it printed.
            output = D.Run("1|15|127.0.0.13|", Seconds:=20)
            geo.Kill()
        End Using
        ' The peer's country follows the address in brackets, and the connection time is shown in
        ' days, hours, minutes and seconds.
        Assert.Contains("Ike Index 1 Status Up Peer : 192.0.2.10 [Germany] Connection Time : 1d 0h 0m 0s", output)
        Assert.Contains("     Hash :  SHA Encryption : AES256 Auth : PreSharedKey", output)
        Assert.Contains("Index 2 InEncryption : 3DES Auth : HMAC-MD5 InOctets 52428800 OutOctets 10485760", output)
        Assert.Contains("Peer : 198.51.100.20 [United Kingdom]", output)
    End Sub

    ''' <summary>Through the agent (1) or read directly (0), with the code's own v2c credential (port 161).</summary>
    <Theory>
    <InlineData("1")>
    <InlineData("0")>
    Public Sub Job25_MacEntriesOfEthernetInterfacesWithTheirArpAddress(Agent As String)
        Dim output As String = D.Run(Agent & "|25|")
        ' three VTP VLANs, each walked with its own community
        Assert.Equal(6, output.Split({" IP 127.0.0.6"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("GigabitEthernet1/0/2 VLAN 10 00:50:56:01:02:04 IP 127.0.0.62", output)
    End Sub

    <Fact>
    Public Sub VlanRules_VtpNamesTrunkStateAndAccessVlan()
        ' The VLANs come back in this order, and the second one, servers, has MTU 1500.
        Dim vlans As List(Of SNMP_vtpVLAN) = dalteVia.SNMPModule.getSNMP_CiscoActiveVLANS("", "127.0.0.14", Cred, 5000)
        Assert.Equal({"default", "servers", "clients"}, vlans.Select(Function(v) v.VLANName).ToArray)
        Assert.Equal(1500, vlans(1).VLANMTU)
        Dim trunks As List(Of SNMP_InterfaceTrunkState) = dalteVia.Module1.NetworkAgent_getCiscoVlanTrunkStatusByIfIndex(DalteViaDevices.AgentID, "127.0.0.11", Cred, 3000)
        Assert.Equal(Interface_TrunkState.On, trunks.Single(Function(t) t.IfIndex = 10101).TrunkState)
        Assert.Equal(Interface_TrunkState.Off, trunks.Single(Function(t) t.IfIndex = 10102).TrunkState)
        Dim access As List(Of SNMP_InterfaceAccess) = dalteVia.Module1.NetworkAgent_getCiscoVlanAccessByIfIndex(DalteViaDevices.AgentID, "127.0.0.11", Cred, 3000)
        Assert.Equal(20, access.Single(Function(a) a.IfIndex = 10103).VlaNId)
    End Sub

    <Fact>
    Public Sub CDPRows_ColumnsJoinOnTheInterfaceAndDeviceIndex()
        Dim cdp As List(Of SNMP_CiscoCDPCacheEntry) = dalteVia.Module1.NetworkAgent_getCiscoCDPCacheTable(DalteViaDevices.AgentID, "127.0.0.11", Cred, 3000)
        ' Single also proves that device index 2 occurs only once in the whole table.
        Dim ap As SNMP_CiscoCDPCacheEntry = cdp.Single(Function(c) c.cdpCacheDeviceIndex = 2)
        Assert.Equal(10102, ap.cdpCacheIfIndex)
        Assert.Equal("127.0.0.22", ap.cdpCacheAddress)
        Assert.Equal("ap-floor2", ap.cdpCacheDeviceId)
        Assert.Equal("GigabitEthernet0", ap.cdpCacheDevicePort)
        Assert.Equal("cisco AIR-AP2802I-E-K9", ap.cdpCachePlatform)
        ' device index 1 on two interfaces: two neighbours, each with its own columns
        Dim phone As SNMP_CiscoCDPCacheEntry = cdp.Single(Function(c) c.cdpCacheIfIndex = 10103)
        Assert.Equal({"127.0.0.23", "phone-desk3", "Port 1"}, {phone.cdpCacheAddress, phone.cdpCacheDeviceId, phone.cdpCacheDevicePort})
        Assert.Equal("dist-switch-1", cdp.Single(Function(c) c.cdpCacheIfIndex = 10101).cdpCacheDeviceId)
    End Sub

    ' D4: hardware health

    <Fact>
    Public Sub Job36_DellHardwareHealth()
        ' Jobs 36 to 38 each read one vendor's health tables through the agent: Dell at .32, IBM
        ' at .33 and HPE at .34.
        Dim output As String = D.Run("1|36|127.0.0.32|")
        Assert.Contains("System Board 12V PG 3 12000", output)
        Assert.Contains("PS2 Status    4", output)
        Assert.Contains("Physical Disk 0:1:0 3 571392 WBN0ABCD", output)
        Assert.Contains("DIMM.Socket.A1 Hynix Semiconductor HMA82GR7AFR8N-VK 3212A0B4 16777216 3", output)
        Assert.Contains("System Board Fan2 5 840", output)
        Assert.Contains("System Board Inlet Temp 3 230 470", output)
    End Sub

    <Fact>
    Public Sub Job37_IBMHardwareHealth()
        Dim output As String = D.Run("1|37|127.0.0.33|")
        Assert.Contains("Planar 12V Normal 12040", output)
        Assert.Contains("Power Supply 1  94Y8118 K13914AB001 Normal", output)
        Assert.Contains("DIMM 1   1A2B3C4D 0 Normal", output)
        Assert.Contains("Fan 2 Tach Critical 0", output)
        Assert.Contains("Ambient Temp Normal 24 0", output)
    End Sub

    <Fact>
    Public Sub Job38_HPEHardwareHealth()
        Dim output As String = D.Run("1|38|127.0.0.34|")
        Assert.Contains("Port 1I Box 1 Bay 1 2 572325 WFK0XY12", output)
        Assert.Contains("PROC 1 DIMM 2 HPE 815100-B21 4CE0AB13 33554432 2", output)
    End Sub

    ' D4: LDAP

    <Fact>
    Public Sub Job39_LDAPQueriesReachTheDirectoryThroughTheAgent()
        ' slapd with the small directory of tests/data/daltevia/slapd on 127.0.0.1:636 (both LDAP servers of the job)
        Dim data As String = Path.Combine(D.Root, "tests", "data", "daltevia", "slapd")
        ' A fresh state folder holds slapd.conf and the database; it is deleted in Finally, after
        ' slapd has been stopped.
        Dim state As String = Path.Combine(Path.GetTempPath(), "slapd-dv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(state, "db"))
        ' slapd.conf.in is a template in which @DATA@ and @STATE@ are replaced by the data and
        ' state folders.
        File.WriteAllText(Path.Combine(state, "slapd.conf"), File.ReadAllText(Path.Combine(data, "slapd.conf.in")).Replace("@DATA@", data).Replace("@STATE@", state))
        ' slapadd loads directory.ldif into the database before slapd starts.
        Process.Start("slapadd", "-f " & Path.Combine(state, "slapd.conf") & " -l " & Path.Combine(data, "directory.ldif")).WaitForExit()
        Dim psi As New ProcessStartInfo("slapd", "-f " & Path.Combine(state, "slapd.conf") & " -h ldap://127.0.0.1:636/ -d 256") With {.UseShellExecute = False, .RedirectStandardError = True}
        Dim log As New Text.StringBuilder
        Try
            Using slapd As Process = Process.Start(psi)
                AddHandler slapd.ErrorDataReceived, Sub(s, e)
                                                        ' The handler runs on another thread, so appends to
                                                        ' log are locked.
                                                        SyncLock log
                                                            log.AppendLine(e.Data)
                                                        End SyncLock
                                                    End Sub
                slapd.BeginErrorReadLine()
                ' A one-second pause before the job, with no ready check.
                Thread.Sleep(1000)
                D.Run("1|39|")
                slapd.Kill()
                slapd.WaitForExit()
            End Using
        Finally
            Directory.Delete(state, True)
        End Try
        ' The job binds as corp\administrator, an Active Directory logon name that is no LDAP DN, so slapd refuses
        ' the bind (and the job prints nothing by design).
        Assert.Equal(2, log.ToString.Split({"do_bind: invalid dn (corp\administrator)"}, StringSplitOptions.None).Length - 1)
        ' Without From, the whole server log is searched, including the output of earlier tests.
        Assert.Contains("NetworkAgent_LdapQuery " & DalteViaDevices.AgentID & " 127.0.0.1 (samaccountname=administrator)", D.ServerLog)
    End Sub

    ' D4: NetScaler

    <Theory>
    <InlineData("40", "web01" & vbTab & "127.0.0.41" & vbTab & "7" & vbTab & "web01" & vbTab & "0")>
    <InlineData("41", "svc-web01" & vbTab & "3" & vbTab & "2" & vbTab & "12" & vbTab & "svc-web01" & vbTab & "80")>
    <InlineData("42", "sg-app?127.0.0.43?8443" & vbTab & "7" & vbTab & "21" & vbTab & "sg-app" & vbTab & "127.0.0.43" & vbTab & "8443")>
    <InlineData("43", "vs-web" & vbTab & "1500" & vbTab & "40" & vbTab & "1" & vbTab & "svc-web01" & vbTab & "svc-web01")>
    <InlineData("44", "vs-web" & vbTab & "127.0.0.40" & vbTab & "443" & vbTab & "7" & vbTab & "12" & vbTab & "1800")>
    Public Sub Job40_44_NetScalerTables(Choice As String, Line As String)
        Dim output As String = D.Run("1|" & Choice & "|127.0.0.31|")
        Assert.Contains(Line, output)
    End Sub

    <Fact>
    Public Sub NetScalerVServiceReaderReadsTheVServerTable()
        ' Reads the vserver table through the agent with the fixture's credential and no timeout
        ' argument.
        Dim vservers As List(Of Citrix_vServer) = dalteVia.Citrix_Netscaler.getSNMP_Citrix_Netscaler_vService_NetworkAgent(DalteViaDevices.AgentID, "127.0.0.31", Cred)
        Assert.Equal("127.0.0.40", vservers.Single(Function(v) v.Name = "vs-web").IPAddress)
    End Sub

End Class
