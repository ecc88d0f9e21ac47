Imports System.Diagnostics
Imports System.Linq
Imports System.Net
Imports FGGeneral
Imports LanroZo
Imports Xunit

''' <summary>
''' 008 LanroZo: the public calls of SNMP_Info, as a caller makes them, against the snmpd fixture (standard MIBs,
''' "host/port" as the address) and the vendor tables that stubs/SnmpDevice serves (data/cisco.txt, wlc.txt,
''' brocade.txt, lldp.txt). Expected values come from the data files or from the net-snmp command-line tools.
''' </summary>
<Collection("snmpd")>
Public Class LanroZoTests

    ''' <summary>
    ''' The agent address is in the "host/port" form.
    ''' </summary>
    Private Const Agent As String = SnmpdFixture.Address
    ''' <summary>
    ''' No agent listens on this port, so calls to it can only time out.
    ''' </summary>
    Private Const NoAgent As String = "127.0.0.1/16169"
    Private ReadOnly Info As New SNMP_Info
    ''' <summary>
    ''' Collects every ReturnError event, so tests can assert whether an error was reported.
    ''' </summary>
    Private ReadOnly Errors As New List(Of String)

    Public Sub New()
        AddHandler Info.ReturnError, Sub(s, m) Errors.Add(s & ": " & m)
    End Sub

    ''' <summary>Runs a net-snmp tool (snmpget, snmpwalk) on the fixture's agent and returns its value lines.</summary>
    Private Shared Function Cli(tool As String, community As String, oid As String) As String()
        ' -On prints numeric OIDs, -Oqv prints only the value, and -Ot prints time ticks as a
        ' plain number, so the output compares directly with SNMP_Info's values.
        Dim psi As New ProcessStartInfo(tool, "-v2c -c " & community & " -On -Oqv -Ot 127.0.0.1:" & SnmpdFixture.Port & " " & oid) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' An empty MIBS stops net-snmp from loading MIB files, so the output does not depend on
        ' which MIBs are installed.
        psi.EnvironmentVariables("MIBS") = ""
        Using p As Process = Process.Start(psi)
            Dim lines() As String = p.StandardOutput.ReadToEnd().Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            p.WaitForExit()
            ' Each line is one value. Surrounding whitespace and the quotes net-snmp puts around
            ' strings are removed.
            Return lines.Select(Function(l) l.Trim().Trim(""""c).Trim()).ToArray()
        End Using
    End Function

    ' ---- system group, versions, walk, set, timeout ----

    <Fact>
    Public Sub SystemGroupGetsReturnTheAgentsValues()
        Assert.Equal(Cli("snmpget", "public", "1.3.6.1.2.1.1.1.0")(0), Info.getSNMP_SysDescr(Agent, "public", "").Value)
        Assert.Equal("1.3.6.1.4.1.8072.3.2.10", Info.getSNMP_SysObjectID(Agent, "public", "", 1).Value)
        Assert.Equal(Cli("snmpget", "public", "1.3.6.1.2.1.1.4.0")(0), Info.getSNMP_Syscontact(Agent, "public", "").Value)
        Assert.Equal(Cli("snmpget", "public", "1.3.6.1.2.1.1.5.0")(0), Info.getSNMP_SysName(Agent, "public", "").Value)
        Assert.Equal(Cli("snmpget", "public", "1.3.6.1.2.1.1.6.0")(0), Info.getSNMP_SysLocation(Agent, "public", "").Value)
        ' Uptime is read in time ticks, hundredths of a second. The second read comes after the
        ' first, so it must lie within 1000 ticks (10 s) above it.
        Dim uptime As Long = Info.get_snmpuptime(Agent, "public", "")
        Dim withResponse As SNMP_Data = Info.get_SNMPUptimeWithResponse(Agent, "public", "")
        Assert.True(uptime > 0)
        Assert.True(withResponse.Status)
        Assert.InRange(CLng(withResponse.Value), uptime, uptime + 1000)
    End Sub

    <Fact>
    Public Sub SubtreeWalksReturnEveryRow()
        Dim descr() As String = Cli("snmpwalk", "public", "1.3.6.1.2.1.2.2.1.2")
        ' The first walk takes the "host/port" address. The second takes host and port separately,
        ' with a 3000 timeout. Both must match the command-line walk row for row.
        Assert.Equal(descr, Info.WalkSubTree(Agent, "public", 2, "1.3.6.1.2.1.2.2.1.2").Select(Function(w) CStr(w.Value)).ToArray())
        Dim walk2 As List(Of SNMP_Walk_Data) = Info.WalkSubTree2(SnmpdFixture.Host, "public", 2, "1.3.6.1.2.1.2.2.1.2", 3000, SnmpdFixture.Port)
        Assert.Equal(descr, walk2.Select(Function(w) CStr(w.Value)).ToArray())
        ' A row OID ends with its interface index, here 1.
        Assert.Equal("1.3.6.1.2.1.2.2.1.2.1", walk2(0).OID)
    End Sub

    <Fact>
    Public Sub SetOnTheWriteCommunityIsKept()
        ' Written on the private community and read back on public.
        Dim result As SNMP_Data = Info.SNMPSet(Agent, "private", 2, "1.3.6.1.2.1.1.6.0", "Rack 7", SNMP_DataType.String)
        Assert.True(result.Status, result.StatusText)
        Assert.Equal("Rack 7", Info.SNMPGet(Agent, "public", 2, "1.3.6.1.2.1.1.6.0"))
    End Sub

    <Fact>
    Public Sub NoAgentOnThePortTimesOut()
        ' A 300 timeout with no retry keeps each failing call short. Info is created per test, so
        ' these settings do not carry over to other tests.
        Info.SNMP_TimeOut = 300
        Info.SNMP_Retry = 0
        Dim result As SNMP_Data = Info.getSNMP_SysDescr(NoAgent, "public", "")
        Assert.False(result.Status)
        ' The failure is reported through ReturnError as well as through Status.
        Assert.NotEmpty(Errors)
        ' On failure SNMPGet returns an empty string instead of throwing.
        Assert.Equal("", Info.SNMPGet(NoAgent, "public", 2, "1.3.6.1.2.1.1.5.0", 300))
        Assert.False(Info.SNMPSet(NoAgent, "private", 2, "1.3.6.1.2.1.1.6.0", "x", SNMP_DataType.String).Status)
    End Sub

    <Fact>
    Public Sub AgentErrorsGiveNoValue()
        ' no such object (v1 noSuchName, v2c noSuchObject), a set on the read-only community, and a set of a type
        ' that SNMPSet does not send
        Assert.False(Info.getSNMP_Data(Agent, "public", "", "1.3.6.1.2.1.1.99.0").Status)
        Assert.False(Info.getSNMP_Data(Agent, "public", "", "1.3.6.1.2.1.1.99.0", 2).Status)
        ' Row 99 does not exist, so version 1 gets an error and the value is an empty string.
        Assert.Equal("", Info.SNMPGet(Agent, "public", 1, "1.3.6.1.4.1.9.9.42.1.2.10.1.2.99"))
        ' public is the read-only community, so the set is refused.
        Assert.False(Info.SNMPSet(Agent, "public", 2, "1.3.6.1.2.1.1.6.0", "x", SNMP_DataType.String).Status)
        Assert.False(Info.SNMPSet(Agent, "private", 2, "1.3.6.1.2.1.1.6.0", 5, SNMP_DataType.Gauge32).Status)
    End Sub

    ''' <summary>An OID value, a Counter64 over v2c, and the OID that answered a GetNext.</summary>
    <Fact>
    Public Sub GetDataReadsOidValuesAndHonoursVersion2()
        Assert.Equal("1.3.6.1.4.1.8072.3.2.10", Info.getSNMP_Data(Agent, "public", "", "1.3.6.1.2.1.1.2.0").Value)
        ' Counter64 values exist only from version 2c on, hence the version argument 2.
        Dim hcIn As SNMP_Data = Info.getSNMP_Data(Agent, "public", "", "1.3.6.1.2.1.31.1.1.1.6.1", 2)
        Assert.True(hcIn.Status, hcIn.StatusText)
        Assert.Equal("Counter64", hcIn.DataType)
        ' GetNext from the column OID answers with its first instance, the .0 scalar.
        Assert.Equal("1.3.6.1.2.1.1.1.0", Info.getNextSNMP_Data(Agent, "public", "", "1.3.6.1.2.1.1.1", 2).OID)
    End Sub

    ' ---- interfaces, counters, CPU and memory, Cisco tables, discovery, writes, v3, OID names ----

    ''' <summary>An interface with index 1000 (a bridge made for the test): the count is not the last index.</summary>
    <Fact>
    Public Sub InterfaceCountIsTheNumberOfInterfaces()
        ' Creates a bridge interface with index 1000, so the last interface index differs from the
        ' number of interfaces. Creating it needs the right to change network links.
        Process.Start("ip", "link add lanrozo0 index 1000 type bridge").WaitForExit()
        Try
            Dim until As Date = Date.Now.AddSeconds(20)
            ' Polls, for up to 20 s, until snmpd's interface table shows the new index.
            Do Until Cli("snmpwalk", "public", "1.3.6.1.2.1.2.2.1.1").Last() = "1000" OrElse Date.Now > until
                Threading.Thread.Sleep(500)
            Loop
            Assert.Equal(Cli("snmpwalk", "public", "1.3.6.1.2.1.2.2.1.1").Length, Info.getSNMP_InterfaceCount(Agent, "public", ""))
        Finally
            ' Removes the bridge even when the assert fails, so other tests see the usual
            ' interfaces.
            Process.Start("ip", "link del lanrozo0").WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub L4_InterfaceInventory()
        Dim descr() As String = Cli("snmpwalk", "public", "1.3.6.1.2.1.2.2.1.2")
        Dim indexes() As String = Cli("snmpwalk", "public", "1.3.6.1.2.1.2.2.1.1")
        ' All three readers must return the same rows, in the same order, as the command-line
        ' walks of descriptions and indexes.
        For Each table As ArrayList In {Info.getSNMP_IfIndex(Agent, "public", ""), Info.getSNMP_FiberIfIndex(Agent, "public", ""), Info.getSNMP_IfIndexAll(Agent, "public", "")}
            Assert.Equal(descr, table.Cast(Of SNMP_IfIndexOperationalStatus).Select(Function(i) i.NodeDescr).ToArray())
            Assert.Equal(indexes, table.Cast(Of SNMP_IfIndexOperationalStatus).Select(Function(i) CStr(i.NodeIndex)).ToArray())
        Next
        Assert.Equal(indexes.Length, Info.getSNMP_InterfaceCount(Agent, "public", ""))
        Assert.Equal(indexes, Info.getSNMP_InterfaceIndexNumber(Agent, "public", "").Cast(Of Object).Select(Function(i) CStr(i)).ToArray())
    End Sub

    <Fact>
    Public Sub L5_InterfaceCountersAndUptimeComeThroughEvents()
        Dim counters As New List(Of Object())
        Dim inOut As New List(Of Long())
        Dim uptimes As New List(Of Long)
        ' The handler keeps only some parameters, in this order: 0 interface, 1 in octets, 2 out
        ' octets, 3 failed, 4 version, 5 HC in, 6 HC out, 7 oper status, 8 type, 9 b, 10 g. The
        ' asserts below index into that array.
        AddHandler Info.ReturnSNMPInOutAllCounters, Sub(dt, ip, itf, inOct, outOct, a, b, c, d, e, f, g, h, i, j, failed, nu, ou, ver, hcIn, k, l, hcOut, m, n, adm, oper, last, text, type) counters.Add({itf, inOct, outOct, failed, ver, hcIn, hcOut, oper, type, b, g})
        AddHandler Info.ReturnSNMPInOut, Sub(dt, ip, itf, inOct, outOct, failed) inOut.Add({itf, inOct, outOct, If(failed, 1, 0)})
        AddHandler Info.ReturnSNMPUptime, Sub(u) uptimes.Add(u)
        ' Read before the calls. Counters only grow, so later readings must lie between loIn and
        ' loIn plus 100000, which allows for traffic in between.
        Dim loIn As Long = CLng(Cli("snmpget", "public", "1.3.6.1.2.1.2.2.1.10.1")(0))

        ' Each of the three counter readers raises ReturnSNMPInOutAllCounters once,
        ' getSNMP_InOutBytes raises ReturnSNMPInOut, and get_snmpuptime raises ReturnSNMPUptime.
        ' That gives the counts 3, 1 and 1 asserted below.
        Info.getSNMP_IfInterfaceCounter(Agent, "public", "", 1, Now)
        Info.getSNMP_IfInterfaceHighPerfCounter(Agent, "public", "", 1, Now)
        Info.getSNMP_IfFibreChannelInterfaceCounter(Agent, "public", "", 1, Now)
        Info.getSNMP_InOutBytes(Agent, "public", "", 1)
        Info.get_snmpuptime(Agent, "public", "")

        Assert.Equal(3, counters.Count)
        Assert.InRange(CLng(counters(0)(1)), loIn, loIn + 100000)      ' 32-bit counters, v1
        Assert.Equal({1, False, 1}, {counters(0)(0), counters(0)(3), counters(0)(4)})
        ' The HC counter arrives unsigned 64-bit, so it is converted through CULng before InRange.
        Assert.InRange(CLng(CULng(counters(1)(5))), loIn, loIn + 100000) ' ifHC counters, v2c
        Assert.Equal(2, counters(1)(4))
        ' fibre channel port 1 of data/brocade.txt: rx 2000, tx 1000, multicast 30 / 40, oper 1, type 1
        Assert.Equal({1, 2000L, 1000L, False, 1, 1, 30L, 40L}, {counters(2)(0), counters(2)(1), counters(2)(2), counters(2)(3), counters(2)(7), counters(2)(8), counters(2)(9), counters(2)(10)})
        Assert.Equal(1, inOut.Count)
        ' The failed flag was stored as 1 or 0, so 0 means the read succeeded.
        Assert.Equal(0L, inOut(0)(3))
        Assert.InRange(inOut(0)(1), loIn, loIn + 100000)
        Assert.Single(uptimes)
    End Sub

    <Fact>
    Public Sub L6_CiscoAndWlcCpuAndMemory()
        ' data/cisco.txt and data/wlc.txt
        Assert.Equal(7L, Info.getSNMPCiscoCPU5Min(Agent, "public", "", ""))
        Assert.Equal(9L, Info.getSNMPCiscoOldCPU5Min(Agent, "public", "", ""))
        Assert.Equal(31457280L, Info.getSNMPCiscoMemUsed(Agent, "public", "", ""))
        Assert.Equal(41943040L, Info.getSNMPCiscoMemFree(Agent, "public", "", ""))
        Assert.Equal(52428800L, Info.getSNMPCiscoOldMemFree(Agent, "public", "", ""))
        Assert.Equal(268435456L, Info.getSNMPCiscoOldMemTotal(Agent, "public", "", ""))
        Assert.Equal(12L, Info.getSNMPCiscoWLC_CPU(Agent, "public", 2))
        Assert.Equal(1000000L, Info.getSNMPCiscoWLC_TotalMem(Agent, "public", 2))
        Assert.Equal(400000L, Info.getSNMPCiscoWLC_FreeMem(Agent, "public", 2))
        ' No reader reported an error along the way.
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub L6_HostResourcesCpuMemoryAndStorage()
        Dim memKB As Long = CLng(Cli("snmpget", "public", "1.3.6.1.2.1.25.2.2.0")(0))
        ' The fixture's memory size is in kilobytes. getSNMPWindowsMemTotal returns bytes (×1024),
        ' while getHostRessourcesTotalMem returns kilobytes.
        Assert.Equal(memKB * 1024, Info.getSNMPWindowsMemTotal(Agent, "public", "", 2))
        Assert.Equal(memKB, Info.getHostRessourcesTotalMem(Agent, "public", 2))
        Assert.True(Info.getSNMPWindowsMemUsed(Agent, "public", "", 2) > 0)
        Assert.Equal(Cli("snmpwalk", "public", "1.3.6.1.2.1.25.5.1.1.2").Length, Info.getHostRessourcesMemForProc(Agent, "public", 2).Count)
        ' Storage row 1, with the version passed as the string "2".
        Dim storage As SNMP_Data = Info.getHostRessourcesStorageUsed(Agent, "public", "2", 1)
        Assert.True(storage.Status, storage.StatusText)
        ' Value is an ArrayList. Only its first two entries are compared, against the command-line
        ' values of the first two columns queried for row 1.
        Assert.Equal({"1.3.6.1.2.1.25.2.3.1.4.1", "1.3.6.1.2.1.25.2.3.1.5.1", "1.3.6.1.2.1.25.2.3.1.6.1"}.Select(Function(o) Cli("snmpget", "public", o)(0)).Take(2).ToArray(), CType(storage.Value, ArrayList).Cast(Of String).Take(2).ToArray())
        ' snmpd fills hrProcessorLoad (a one-minute average) about a minute after it starts.
        Dim deadline As Date = Now.AddSeconds(90)
        ' Polls every 2 s, for up to 90 s, while every line still reads "No Such".
        While Cli("snmpwalk", "public", "1.3.6.1.2.1.25.3.3.1.2").All(Function(l) l.StartsWith("No Such")) AndAlso Now < deadline
            Threading.Thread.Sleep(2000)
        End While
        Dim loads() As Long = Cli("snmpwalk", "public", "1.3.6.1.2.1.25.3.3.1.2").Select(Function(l) CLng(l)).ToArray()
        Assert.Equal(loads.Length, Info.getHostRessources_CPU_OIDS(Agent, "public", 2).Count)
        ' Allows 5 points of slack on both sides, since the load can change between the
        ' command-line read and this one.
        Assert.InRange(Info.getSNMPWindowsCPU1Min(Agent, "public", "", 2), loads.Min() - 5, loads.Max() + 5)
    End Sub

    <Fact>
    Public Sub L7_CiscoSaveRunningConfig()
        ' Refused sets (read-only community) leave no copy state to read, once an earlier copy row is destroyed.
        Info.SNMPSet(Agent, "private", 2, "1.3.6.1.4.1.9.9.96.1.1.1.1.14.27", 6, SNMP_DataType.Integer)
        Assert.False(Info.CiscoSaveRunningConfig(Agent, "public", "public", 2))
        Assert.True(Info.CiscoSaveRunningConfig(Agent, "public", "private", 2))
        ' After a successful save, the copy row's column 10 holds the value the command-line read
        ' shows.
        Assert.Equal("3", Cli("snmpget", "public", "1.3.6.1.4.1.9.9.96.1.1.1.1.10.27")(0))
        ' the copy row 27: protocol, source, destination as written, row status active
        Assert.Equal({"4", "3", "1"}, {"3", "4", "14"}.Select(Function(c) Cli("snmpget", "public", "1.3.6.1.4.1.9.9.96.1.1.1.1." & c & ".27")(0)).ToArray())
    End Sub

    <Fact>
    Public Sub L7_IpSlaMonitorIsCreatedReadAndCleared()
        ' The fixture's first two rows are indexes 1 and 2, with the tags asserted.
        Dim before As SNMP_RttAdminCollection = Info.getSNMP_rttMonCtrlAdminIndex(Agent, "public", 2)
        Assert.Equal({"gw-ping", "dns-probe"}, before.Select(Function(r) r.rttMonCtrlAdminTag).Take(2).ToArray())
        Assert.Equal({1, 2}, before.Select(Function(r) r.rttMonCtrlAdminIndex).Take(2).ToArray())
        Dim index As Integer = Info.getNextIPSLAIndex(Agent, "public", 2)
        ' The next index is the smallest number from 1 to 255 that no existing row uses.
        Assert.Equal(Enumerable.Range(1, 255).First(Function(i) Not before.Any(Function(r) r.rttMonCtrlAdminIndex = i)), index)

        Dim monitor As New SNMP_rttMonitor With {.rttMonEchoAdminProtocol = IPSLA_RTT_Monitor_Protocols.icmpEcho, .rttMonCtrlAdminRttType = 1,
            .rttMonCtrlAdminTag = "probe", .rttMonEchoAdminTartgetAddress = "127.0.0.9", .rttMonEchoAdminSourceAddress = "127.0.0.1",
            .rttMonCtrlAdminFrequency = 60, .rttMonEchoAdminPktDataRequestSize = 28, .rttMonScheduleAdminRttStartTime = 1, .rttMonScheduleAdminRttLife = 3600}
        ' Takes the read community first and the write community second. The new row gets the
        ' index predicted above.
        Dim created As SNMP_IPSLAData = Info.setSNMP_IPSLA_Monitor(Agent, "public", "private", 2, monitor)
        Assert.True(created.Status, created.StatusText)
        Assert.Equal(index, created.IPSLAIndex)
        ' The created row is now in use, so the next free index moves up by one.
        Assert.Equal(index + 1, Info.getNextIPSLAIndex(Agent, "public", 2))
        Dim row As String = "." & index
        ' Reads six cells of the new row back through snmpget. Each IPv4 address comes back as
        ' four hex octets, one per byte.
        Assert.Equal({"1", "probe", "2", "7F 00 00 09", "7F 00 00 01", "1"}, {"1.1.9", "1.1.3", "2.1.1", "2.1.2", "2.1.6", "5.1.2"}.Select(Function(c) Cli("snmpget", "public", "1.3.6.1.4.1.9.9.42.1.2." & c & row)(0)).ToArray())
        Dim after As SNMP_RttAdminCollection = Info.getSNMP_rttMonCtrlAdminIndex(Agent, "public", 2)
        ' Find gives the position of an index within the collection, and -1 when the index is
        ' absent, as the last assert relies on.
        Assert.Equal("probe", after(after.Find(index)).rttMonCtrlAdminTag)

        Dim latest As SNMP_Data = Info.readLatestIPSLA_MonitorValue(Agent, "public", 2, 1)
        Assert.True(latest.Status)
        Assert.Equal("4", latest.Value)

        Assert.True(Info.clearSNMP_IPSLA_Monitor(Agent, "public", "private", 2, index))
        Assert.Equal(-1, Info.getSNMP_rttMonCtrlAdminIndex(Agent, "public", 2).Find(index))
    End Sub

    <Fact>
    Public Sub L7_CiscoTableReadersWalkTheColumnsSideBySide()
        ' Each row is an array of Vb, one per column, joined with "|". For example, "1|10" is one
        ' row with two columns.
        Dim text = Function(rows As ArrayList) rows.Cast(Of Org.Snmp.Snmp_pp.Vb()).Select(Function(r) String.Join("|", r.Select(Function(v) v.Value.ToString))).ToArray()
        Assert.Equal({"1|10", "2|20"}, text(Info.getCiscoPortSecurityStatus(Agent, "public", 2)))
        Assert.Equal({"10", "20"}, text(Info.getCiscoVlanMemberShipUntagged(Agent, "public", 2)))
        Assert.Equal({"1", "2"}, text(Info.getCiscoVlanTrunkStatus(Agent, "public", 2)))
        Assert.Equal(2, Info.getCiscoCDPCache(Agent, "public", 2).Count)
        Assert.Contains("sw-core-2", text(Info.getCiscoAllCDPEntries(Agent, "public", 2)))
        ' Skip(1) drops the first value and compares the rest.
        Assert.Equal({"Gi0/24", "sw-core-1"}, text(Info.getCiscoRemoteLLDPEntries(Agent, "public", 2)).Skip(1).ToArray())
        Assert.Equal(6, Info.getCiscoLocalLLDPEntries(Agent, "public", 2).Count)
        Assert.Equal({"staff", "guest", "STAFF", "GUEST"}, text(Info.getCiscoWLANConfig(Agent, "public", 2)))
    End Sub

    <Fact>
    Public Sub L7_IpRouteAndNetToMediaTables()
        ' The count must equal the number of values in the command-line walk of each table.
        Assert.Equal(Cli("snmpwalk", "public", "1.3.6.1.2.1.4.21").Length, Info.getSNMPipRoute(Agent, "public", 2).Count)
        Assert.Equal(Cli("snmpwalk", "public", "1.3.6.1.2.1.4.22").Length, Info.getSNMPipNetToMediaTable(Agent, "public", 2).Count)
    End Sub

    <Fact>
    Public Sub L8_DiscoverFibreChannelPortsAndHostResources()
        ' The fibre channel ports come from the stub's data, two of them with the descriptions,
        ' address and statuses asserted.
        Dim ports As List(Of SNMP_IfIndexOperationalStatus) = Info.DiscoverFibreChanelPorts(Agent, "public", 2).Cast(Of SNMP_IfIndexOperationalStatus).ToList()
        Assert.Equal({"Data Port-1", "Data Port-2"}, ports.Select(Function(p) p.NodeDescr).ToArray())
        Assert.Equal({"20:01:00:05:1E:01:02:03", "2", "2", "10"}, {ports(0).NodePhysAddress, CStr(ports(1).NodeAdminStatus), CStr(ports(1).NodeOperStatus), CStr(ports(1).NodeType)})
        Assert.Equal(SNMP_InterfaceType.FibreChannel, ports(0).InterfaceType)

        Dim storage() As String = Cli("snmpwalk", "public", "1.3.6.1.2.1.25.2.3.1.3")
        ' Keeps only the storage entries. Active must be True exactly for rows whose type is
        ' hrStorageFixedDisk.
        Dim configs As List(Of SNMPMonitorConfiguration) = Info.DiscoverHostResouces(Agent, "public", 2).Cast(Of SNMPMonitorConfiguration).Where(Function(c) c.MonType = MonitorType.Storage).ToList()
        Assert.Equal(storage, configs.Select(Function(c) c.Description).ToArray())
        Dim types() As String = Cli("snmpwalk", "public", "1.3.6.1.2.1.25.2.3.1.2")
        Assert.Equal(types.Select(Function(t) t = ".1.3.6.1.2.1.25.2.1.4").ToArray(), configs.Select(Function(c) c.Active).ToArray())
    End Sub

    <Fact>
    Public Sub L9_WriteLocationContactAndSysName()
        Assert.True(Info.WriteSNMPLocation(Agent, "public", "private", "Room 1").Status)
        Assert.True(Info.WriteSNMPContact(Agent, "public", "private", "noc").Status)
        Assert.True(Info.WriteSNMPSysName(Agent, "public", "private", Dns.GetHostName()).Status)
        ' Each walk yields one line, so the expected array is contact, name, location.
        Assert.Equal({"noc", Dns.GetHostName(), "Room 1"}, Cli("snmpwalk", "public", "1.3.6.1.2.1.1.4").Concat(Cli("snmpwalk", "public", "1.3.6.1.2.1.1.5")).Concat(Cli("snmpwalk", "public", "1.3.6.1.2.1.1.6")).ToArray())
    End Sub

    <Fact>
    Public Sub L10_SysDescrOverSnmpV3AuthPriv()
        ' No community is given; the call is made at version 3.
        Dim result As SNMP_Data = Info.getSNMP_SysDescrV3(Agent, "", "", 3)
        Assert.True(result.Status, result.StatusText)
        Assert.Equal(Cli("snmpget", "public", "1.3.6.1.2.1.1.1.0")(0), result.Value)
    End Sub

    <Fact>
    Public Sub L11_OidNameOfTheEnterprise()
        ' The enterprise part of the OID is mapped to a name. An OID outside the enterprises
        ' branch gives an empty string.
        Assert.Equal("net-snmp", Info.getOIDName(CStr(Info.getSNMP_SysObjectID(Agent, "public", "", 2).Value)))
        Assert.Equal("ciscoSystems", Info.getOIDName("1.3.6.1.4.1.9.1.1208"))
        Assert.Equal("", Info.getOIDName("1.3.6.1.2.1.1"))
    End Sub

    <Fact>
    Public Sub ValueOfAnotherTypeFailsTheReader()
        ' row 200 of the rttMon control table answers its RttType column with a string
        Dim typeCell As String = "1.3.6.1.4.1.9.9.42.1.2.1.1.4.200"
        ' Writes a string into row 200's RttType cell, so the control-table reader meets a value
        ' of an unexpected type.
        Assert.True(Info.SNMPSet(Agent, "private", 2, typeCell, "echo", SNMP_DataType.String).Status)
        Try
            ' On that mismatch the reader returns Nothing and reports through ReturnError instead
            ' of throwing.
            Assert.Null(Info.getSNMP_rttMonCtrlAdminIndex(Agent, "public", 2))
            Assert.NotEmpty(Errors)
        Finally
            ' Writes 6 into column 9 of row 200 even after a failure. The last assert shows that
            ' the reader works again afterwards.
            Info.SNMPSet(Agent, "private", 2, "1.3.6.1.4.1.9.9.42.1.2.1.1.9.200", 6, SNMP_DataType.Int)
        End Try
        Assert.NotNull(Info.getSNMP_rttMonCtrlAdminIndex(Agent, "public", 2))
    End Sub

End Class
