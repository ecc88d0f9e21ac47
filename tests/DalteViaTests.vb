Imports System.Data
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports EvtelinServer
Imports FGGeneral
Imports Xunit

''' <summary>
''' The ISyslogServerManager side of the Evtelin stand-in, published in the test process on 127.0.0.1:3897 (the port
''' dalteVia uses), with its fixture SyslogServerManager.json; Reset gives each test a fresh copy of the data. The
''' dalteVia.exe.config beside the tests points the program's fixed addresses at the fixture's 127.0.0.x devices.
''' </summary>
Public Class DalteViaServer
    Implements IDisposable

    ''' <summary>
    ''' Base directory of the test domain. The rewritten config, the fixture JSON, the program run
    ''' and the availability report files all live here, so each path below is built from it.
    ''' </summary>
    Public Shared ReadOnly BinDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Tests read this after a run to see what the program changed through the server, as the
    ''' Schedules, ChartCache and Tags assertions do. Reset replaces the object, so hold no
    ''' reference to it across a Reset.
    ''' </summary>
    Public Data As ServerFixture
    Private Manager As SyslogServerManager
    ''' <summary>
    ''' Kept only so Dispose can unregister it and free port 3897 for the next fixture.
    ''' </summary>
    Private ReadOnly Channel As TcpChannel

    Public Sub New()
        Dim configPath As String = Path.Combine(BinDir, "dalteVia.exe.config")
        Dim config As String = File.ReadAllText(configPath)
        ' Each pair maps an address in the config to a loopback address. Only a whole
        ' <value>…</value> element is replaced, so the same digits elsewhere stay untouched. After
        ' the first rewrite none of the left-hand values remain, so building the fixture again
        ' changes nothing.
        For Each s In {({"192.168.151.1", "127.0.0.11"}), ({"172.31.254.6", "127.0.0.13"}), ({"192.168.150.1", "127.0.0.14"}), ({"10.1.101.240", "127.0.0.21"})}
            config = config.Replace("<value>" & s(0) & "</value>", "<value>" & s(1) & "</value>")
        Next
        ' Written back in place before any test starts the program, which reads this config from
        ' BinDir.
        File.WriteAllText(configPath, config)
        ' The manager below is built on this same object. That is why a test can add a schedule to
        ' Data before a run and see server-side changes in it afterwards.
        Data = ServerFixture.Load(Path.Combine(BinDir, "SyslogServerManager.json"))
        Manager = New SyslogServerManager(Data, "")
        Channel = SyslogServerManager.StartRemotingHost(Manager, "127.0.0.1", 3897)
    End Sub

    ''' <summary>
    ''' Restores the fixture data before each test while keeping the channel open. The old manager
    ''' is disconnected first so the "SyslogServerManager" URI is free. A fresh object built from
    ''' the JSON file is then published under that URI and ISyslogServerManager, so clients reach it
    ''' at the same address as before.
    ''' </summary>
    Public Sub Reset()
        RemotingServices.Disconnect(Manager)
        Data = ServerFixture.Load(Path.Combine(BinDir, "SyslogServerManager.json"))
        Manager = New SyslogServerManager(Data, "")
        RemotingServices.Marshal(Manager, "SyslogServerManager", GetType(ISyslogServerManager))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnect comes before unregistering the channel, so no published object is left on a
        ' closed channel.
        RemotingServices.Disconnect(Manager)
        ChannelServices.UnregisterChannel(Channel)
    End Sub
End Class

''' <summary>
''' xUnit builds one DalteViaServer for the whole class but a new DalteViaTests for each test.
''' Because of this, the constructor's Reset runs before every test and no test sees another's
''' changes.
''' </summary>
Public Class DalteViaTests
    Implements IClassFixture(Of DalteViaServer)

    ''' <summary>
    ''' The agent ID that the fixture's agent list carries. The program prints it in the agent menu
    ''' and after selection.
    ''' </summary>
    Private Const AgentID As String = "4f6b2c1e-3a1d-4c55-9b0e-7d2f5a8e1c01"
    Private ReadOnly Server As DalteViaServer
    ''' <summary>What the stand-in printed during the last run.</summary>
    Private ServerLog As String

    Public Sub New(s As DalteViaServer)
        Server = s
        ' This must run before the test body, because Data is reloaded here and the assertions
        ' read Server.Data afterwards.
        Server.Reset()
    End Sub

    ''' <summary>Runs mono dalteVia.exe with Input typed on stdin and returns what it printed; stopped after Seconds.</summary>
    Private Function Run(Input As String, Optional Args As String = "127.0.0.1", Optional Seconds As Integer = 30) As String
        ' The server prints into this process's console. Console.Out is therefore swapped for a
        ' StringWriter during the run, so that those server lines land in ServerLog rather than in
        ' the output the program returns.
        Dim log As New StringWriter
        Dim consoleOut As TextWriter = Console.Out
        Console.SetOut(log)
        Try
            Return DalteViaDevices.RunIn(DalteViaServer.BinDir, Args, Input, Seconds)
        Finally
            Console.SetOut(consoleOut)
            ServerLog = log.ToString
        End Try
    End Function

    ' D1

    <Fact>
    Public Sub D1_WithoutServerArgumentPrintsUsage()
        ' With an empty argument string the program prints its usage line and returns before any
        ' connection attempt.
        Dim output As String = Run("", "")
        Assert.Contains("gartadortest <server>", output)
        Assert.DoesNotContain("Connecting", output)
    End Sub

    <Fact>
    Public Sub D1_ConnectsListsAgentsAndChecksTheChosenOneOnline()
        ' As the tests use Input, each field between bars is one answer. Here 1 picks the first
        ' listed agent, and 99 is a main-menu choice with no job, which prints "Wrong choice !!".
        Dim output As String = Run("1|99|")
        Assert.Contains("1. Agent GartaDor 127.0.0.1 " & AgentID, output)
        Assert.Contains("0. Do not use Agent", output)
        Assert.Contains("Selected Agent : " & AgentID, output)
        Assert.Contains("Agent is Online", output)
        Assert.Contains("Wrong choice !!", output)
    End Sub

    <Fact>
    Public Sub AgentSelection_AsksAgainOnTextOrOutOfRangeAndZeroRunsWithoutAgent()
        ' The answers "abc" (not a number) and "5" (no such agent) each make the prompt appear
        ' again, and "0" is accepted. The prompt therefore shows three times: splitting on it
        ' gives four pieces, and four minus one is three.
        Dim output As String = Run("abc|5|0|99|")
        Assert.Equal(3, output.Split({"Select agent : "}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Agent is Offline, running without agent.", output)
    End Sub

    ' D3

    <Fact>
    Public Sub Job1_SchedulesTheScanOnTheServer()
        ' The answers are: agent 1, job 1, start address, end address, then five yes/no replies.
        ' The asserted flags show the outcome: ICMP and SNMP on, ARP and WMI off. The run is cut
        ' at six seconds; by then the schedule exists and the scanner list has been asked for.
        Run("1|1|127.0.0.1|127.0.0.3|n|y|Y|n|y|", Seconds:=6)
        Dim schedule As ScheduleSettings = Assert.Single(Server.Data.Schedules)
        Assert.Equal(ScheduleActions.ExecuteNetworkDevicesScanning, schedule.Action)
        Dim settings As DiscoverySettings = Assert.IsType(Of DiscoverySettings)(Assert.Single(schedule.ScheduleData))
        ' The end address is stored in its numeric INET_ATON form, so the expected value is
        ' converted the same way.
        Assert.Equal(mdSyslogFunctions.INET_ATON("127.0.0.3"), settings.EndIP)
        Assert.True(settings.useIcmp And settings.useSNMP And Not settings.useArp And Not settings.useWMI)
        Assert.Equal(3, settings.Credentials.Count)
        Assert.Contains("NetScanner_getNetworkScannerlistInfo", ServerLog)
    End Sub

    ''' <summary>The profiles as the prompt shows them, also with a space after the comma.</summary>
    <Theory>
    <InlineData("user1,user2")>
    <InlineData("user1, user2")>
    Public Sub Job2_DecodesDashboardsAndDeletesUnusedCacheEntries(profiles As String)
        ' Both spellings of the profile list must give the same result. Four dashboard objects are
        ' found, one cache entry is unused, and "y" deletes it, leaving CC-0001 to CC-0004 in that
        ' order.
        Dim output As String = Run("1|2|" & profiles & "|y|")
        Assert.Contains("Found dashboard objects 4", output)
        Assert.Contains("Not Used ID in Chartcache 1", output)
        Assert.Contains("Storage 127.0.0.14 Old storage Response Time 990", output)
        Assert.Equal({"CC-0001", "CC-0002", "CC-0003", "CC-0004"}, Server.Data.ChartCache.Select(Function(c) c.ChartCacheID).ToArray)
    End Sub

    <Fact>
    Public Sub Job2_OtherAnswerThanYesDeletesNothing()
        ' Any answer other than y keeps every entry. With only user1 as profile, two entries count
        ' as unused and all five stay.
        Dim output As String = Run("1|2|user1|no|")
        Assert.Contains("Not Used ID in Chartcache 2", output)
        Assert.Equal(5, Server.Data.ChartCache.Count)
    End Sub

    <Fact>
    Public Sub Job7_AddsTheTagOnce()
        ' The first run adds the tag. The second run finds it and prints "Tag Already Exist". A
        ' total of 2 means the fixture already held one other tag and no duplicate was added.
        Run("1|7|")
        Assert.Single(Server.Data.Tags, Function(t) t.TagName = "Evtelin Security Server")
        Assert.Contains("Tag Already Exist", Run("1|7|"))
        Assert.Equal(2, Server.Data.Tags.Count)
    End Sub

    <Fact>
    Public Sub Job16_PutsTheDeviceIntoMaintenanceAndTakesItOut()
        ' The exit call carries a name that differs only in case from the enter call. The server
        ' log still shows zero devices in maintenance after it.
        Run("1|16|")
        Assert.Contains("Maint_DeviceEnterMaintenanceModeByDeviceName ghs.googlehosted.com by EVTELIN: 1 device(s) in maintenance", ServerLog)
        Assert.Contains("Maint_DeviceExitMaintenanceModeByDeviceName ghs.googlehosted.coM by EVTELIN: 0 device(s) in maintenance", ServerLog)
    End Sub

    <Fact>
    Public Sub Job17_WritesTheAvailabilityReport()
        ' The report file is found as the one new name since this snapshot. It is deleted before
        ' the asserts, so it never stays in BinDir even when an assertion fails.
        Dim before = Directory.GetFiles(DalteViaServer.BinDir, "AvailabilityReport_*.csv")
        Dim output As String = Run("1|17|")
        Dim report As String = Assert.Single(Directory.GetFiles(DalteViaServer.BinDir, "AvailabilityReport_*.csv").Except(before))
        Dim lines As String() = File.ReadAllLines(report)
        File.Delete(report)
        Assert.Equal("E-mail (Exchange);", lines(0))
        Assert.StartsWith("127.0.0.11;Count; 4; Down ;1; Up; 3; Availability; 75.0% ; 100;75;100;0;", lines(1))
        Assert.StartsWith("127.0.0.12;Count; 4; Down ;2; Up; 2; Availability; 50.0% ; 0;50;0;", lines(2))
        ' Every device line has 100 semicolon-separated fields: the fixed summary fields followed
        ' by the per-slot values.
        Assert.Equal(100, lines(1).Split(";"c).Length)
        Assert.Contains("Calls Down 1 UpCalls 3 MaintCalls 1 System Availability 75.0%", output)
        Assert.Contains("LoadMonitorList 54", output)
    End Sub

    <Fact>
    Public Sub Job18_AsksTheMonitorAvailabilityOfLastMonth()
        Dim output As String = Run("1|18|")
        ' The job sends monitor 1716 with the LastMonth period, and the value the server answers
        ' is printed as a percentage.
        Assert.Contains("getMonitorAvailabilityStatus 1716 LastMonth", ServerLog)
        Assert.Contains("Monitor 1716 LastMonth Availability 97.25%", output)
    End Sub

    <Fact>
    Public Sub Job19_ListsBusinessViewsWithAverageAvailability()
        Dim output As String = Run("1|19|")
        ' The program separates its lines with a bare LF, so the expected blocks are joined with
        ' vbLf and not with Environment.NewLine.
        Assert.Contains("Description E-mail (Exchange)" & vbLf & "Device Avg Availability   99.655%" & vbLf & "Monitor Avg Availability   98.75%", output)
        ' Okonomisystem has no monitor values to average. A Double 0/0 is NaN, and that is what is
        ' printed.
        Assert.Contains("Description Okonomisystem" & vbLf & "Device Avg Availability   95.5%" & vbLf & "Monitor Avg Availability   NaN%", output)
    End Sub

    <Fact>
    Public Sub Job20_ReportsDevicesWhoseLLDPDataCannotBeCollected()
        Dim output As String = Run("0|20|")
        Assert.Contains("Failed to collect LLDP Data for 127.0.0.14 No answer through agent", output)
        Assert.DoesNotContain("127.0.0.12", output)
    End Sub

    <Fact>
    Public Sub Job21_ListsEnabledInfrastructuresWithTheirHosts()
        Dim output As String = Run("1|21|")
        ' Discovered hosts print name, address and IDs in that order. The fixture entry carrying
        ' "old ESXi" must be left out of the listing.
        Assert.Contains("Infrastructure Connection vCenter lab" & vbLf & "Discovered Hosts" & vbLf & "esx01.lab 127.0.0.31 52a1-0001 host-101 4c4c-0001" & vbLf & "esx02.lab", output)
        Assert.Contains("Saved Hosts" & vbLf & "esx01.lab 127.0.0.31 52a1-0001", output)
        Assert.DoesNotContain("old ESXi", output)
    End Sub

    <Fact>
    Public Sub Job22_PollsTheScannerList()
        ' This is added to the live Data that the published manager holds, so the program sees the
        ' schedule without reloading. The four-second limit ends the polling job.
        Server.Data.Schedules.Add(New ScheduleSettings With {.Action = ScheduleActions.ExecuteNetworkDevicesScanning, .Description = "nightly scan"})
        Dim output As String = Run("1|22|", Seconds:=4)
        Assert.Contains("NetScanner_getNetworkScannerlistInfo", ServerLog)
        Assert.Contains("Scanner nightly scan", output)
    End Sub

    <Fact>
    Public Sub Job26_27_28_HiddenServerCalls()
        ' "Error in Main" is what the program prints when a job throws, so its absence shows the
        ' hidden option ran through.
        Assert.DoesNotContain("Error in Main", Run("1|26|"))
        Assert.Contains("getSNMP_MacAddresTableAsList D-0001 0", ServerLog)
        Assert.DoesNotContain("Error in Main", Run("1|27|"))
        Assert.Contains("WMIQuery 127.0.0.21 Select SystemUpTime", ServerLog)
        Run("1|28|")
        Assert.Contains("SNMPGetAllInterfacesByAliasAsList plin True", ServerLog)
    End Sub

    <Fact>
    Public Sub Job33_ListsTheVirtualMachinesByName()
        ' The machines are listed sorted by name with tab-separated ID and path. The fixture entry
        ' named legacy must be left out.
        Dim output As String = Run("1|33|")
        Assert.Contains("app02" & vbTab & "5003-0002" & vbTab & "[ds1] app02/app02.vmx" & vbLf & "db01" & vbTab & "5003-0003" & vbTab & "[ds2] db01/db01.vmx" & vbLf & "mail01", output)
        Assert.DoesNotContain("legacy", output)
    End Sub

    <Fact>
    Public Sub Job35_AddsTheServiceContract()
        Run("1|35|")
        ' The fixture holds one contract, so the added contract is the second entry. Its dates are
        ' compared as DateTimeToUtc values.
        Assert.Equal(2, Server.Data.ServiceContracts.Count)
        Dim c As Asset_ServiceContract = Server.Data.ServiceContracts(1)
        Assert.Equal("3045598", c.Number)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2018, 10, 4)), c.StartDate)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2021, 10, 4)), c.EndDate)
    End Sub

    ' Rules the jobs rest on

    Private Shared Function LDAPProp(Name As String, ParamArray Values As Object()) As LDAPProperty
        ' Each value is wrapped with its runtime type name, in the form an LDAP query result
        ' carries.
        Return New LDAPProperty With {.PropertyName = Name, .Values = Values.Select(Function(v) New LDAPPropertyValue With {.PropertyType = v.GetType.ToString, .Value = v}).ToList}
    End Function

    ''' <summary>Option 39 prints what the agent's query returns; timestamps at 0 and expiring accounts are left out.</summary>
    <Fact>
    Public Sub LDAPResult_EachPropertyIsPrintedWithItsValues()
        ' The values cover each printing case. A zero lastLogon is dropped, while accountExpires
        ' at Int64.MaxValue is printed raw. whenCreated is generalized time shown as a date.
        ' memberOf has two values and gives two lines. description is bytes decoded back to text.
        Dim r As New LDAPResult With {.LDAPProperties = New List(Of LDAPProperty) From {
            LDAPProp("sAMAccountName", "administrator"), LDAPProp("accountExpires", Int64.MaxValue), LDAPProp("lastLogon", 0L), LDAPProp("pwdLastSet", 132000000000000000L),
            LDAPProp("whenCreated", "20240131235959.0Z"), LDAPProp("memberOf", "cn=admins", "cn=users"), LDAPProp("description", Text.Encoding.Default.GetBytes("built-in"))}}
        Dim printed As New StringWriter
        Dim consoleOut As TextWriter = Console.Out
        Console.SetOut(printed)
        Try
            dalteVia.LDAP.ShowLDAPResult(New List(Of LDAPResult) From {r})
        Finally
            Console.SetOut(consoleOut)
        End Try
        ' CStr of a Date depends on the current culture, so the expected text is built with the
        ' same conversion the printer uses.
        Assert.Equal({"sAMAccountName : administrator", "accountExpires : 9223372036854775807", "pwdLastSet : 132000000000000000", "whenCreated : " & CStr(New Date(2024, 1, 31, 23, 59, 59)),
                      "memberOf : cn=admins", "memberOf : cn=users", "description : built-in"}, printed.ToString.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub SLAPeriod_ReportTimeRanges()
        ' 2020 is a leap year, so LastMonth ends on 29 February at 23:59:59. Reference day 12
        ' March 2020 is a Thursday, so This_week starts on Monday 9 March. Today runs from
        ' midnight to the reference time.
        Dim reference As New Date(2020, 3, 12, 10, 30, 0)
        Dim lastMonth As ReportTime = mdSyslogFunctions.SetPredefinedReportTime(PredefinedReportTime.LastMonth, reference)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2020, 2, 1)), lastMonth.TimeFrom)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2020, 2, 29, 23, 59, 59)), lastMonth.TimeTo)
        Dim week As ReportTime = mdSyslogFunctions.SetPredefinedReportTime(PredefinedReportTime.This_week, reference)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2020, 3, 9)), week.TimeFrom)
        Dim today As ReportTime = mdSyslogFunctions.SetPredefinedReportTime(PredefinedReportTime.Today, reference)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(New Date(2020, 3, 12)), today.TimeFrom)
        Assert.Equal(mdSyslogFunctions.DateTimeToUtc(reference), today.TimeTo)
    End Sub

    <Fact>
    Public Sub SLAPeriod_SQLFilter()
        ' The periods 24x7x365 and 5x8 add no SQL filter. 8x16x365 adds an hour condition, and
        ' NoWeekend also names 'Sunday'.
        Assert.Equal("", dalteVia.Module1.SLAPeriodToSQL("24x7x365"))
        Assert.Equal("", dalteVia.Module1.SLAPeriodToSQL("5x8"))
        Assert.StartsWith("and (datename(HOUR", dalteVia.Module1.SLAPeriodToSQL("8x16x365"))
        Assert.Contains("'Sunday'", dalteVia.Module1.SLAPeriodToSQL("8x16xNoWeekend"))
    End Sub

    <Fact>
    Public Sub Availability_BucketsMapToUpAndDownAndMaintenanceCountsAsUp()
        ' The column names and types are the ones the conversion reads. Availabilities 100 and
        ' 99.6 count as up and 40 as down. A 0 with Maintenance 1 still counts as up.
        Dim t As New DataTable
        t.Columns.Add("Time of day", GetType(Date))
        t.Columns.Add("Availability", GetType(Double))
        t.Columns.Add("Maintenance", GetType(Integer))
        t.Rows.Add(New Date(2020, 1, 1, 8, 0, 0), 100, 0)
        t.Rows.Add(New Date(2020, 1, 1, 8, 5, 0), 99.6, 0)
        t.Rows.Add(New Date(2020, 1, 1, 8, 10, 0), 40, 0)
        t.Rows.Add(New Date(2020, 1, 1, 8, 15, 0), 0, 1)
        Dim ds As New DataSet
        ds.Tables.Add(t)
        Dim data = dalteVia.AvailabilityModule.DataSetToAvailabilityData("127.0.0.11", ds)
        Assert.Equal({DeviceStatus.StatusUp, DeviceStatus.StatusUp, DeviceStatus.StatusDown, DeviceStatus.StatusUp}, data.Select(Function(d) d.Availability).ToArray)
        ' A missing DataSet gives an empty list, not an exception.
        Assert.Empty(dalteVia.AvailabilityModule.DataSetToAvailabilityData("127.0.0.11", Nothing))
    End Sub

    <Fact>
    Public Sub Availability_ASlotIsDownOnlyWhenEveryDeviceOfTheRuleIsDown()
        ' Both conditions ask for StatusDown, and EvaluateAllConditions needs every one of them to
        ' hold.
        Dim rule As New dalteVia.AvailabilityRule
        rule.Conditions.Add(New dalteVia.DeviceRuleCondition With {.Name = "a", .Status = DeviceStatus.StatusDown})
        rule.Conditions.Add(New dalteVia.DeviceRuleCondition With {.Name = "b", .Status = DeviceStatus.StatusDown})
        ' Builds one time slot: one entry per device with the given status.
        Dim slot = Function(a As DeviceStatus, b As DeviceStatus) New List(Of dalteVia.AvailabilityData) From {
            New dalteVia.AvailabilityData With {.Device = "a", .Availability = a}, New dalteVia.AvailabilityData With {.Device = "b", .Availability = b}}
        Assert.False(rule.EvaluateAllConditions(slot(DeviceStatus.StatusDown, DeviceStatus.StatusUp)))
        Assert.True(rule.EvaluateAllConditions(slot(DeviceStatus.StatusDown, DeviceStatus.StatusDown)))
    End Sub

End Class
