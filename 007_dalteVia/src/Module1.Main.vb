Imports System.DirectoryServices.Protocols
Imports System.Net

Partial Module Module1

    ''' <summary>
    ''' Entry point: it connects, picks an agent, runs one chosen option and then ends. There is no
    ''' loop back to the menu.
    ''' </summary>
    Public Sub Main()
        ' Argument checks, the connection, the agent choice and the chosen option all run inside
        ' this one Try. An exception at any stage skips the rest and goes to the single Catch at
        ' the end of Main.
        Try


            ' Exactly one argument, the server name, is accepted. No arguments prints usage and
            ' more than one prints an error, and both end without connecting.
            If My.Application.CommandLineArgs.Count <= 0 Then


                ' These three usage lines print only when no argument is given. The third shows
                ' the expected form: the program name followed by one server name.
                Console.WriteLine("Evtelin TalriTix Test 1.2")
                Console.WriteLine("Used to test TalriTix on Evtelin Security Server")
                Console.WriteLine("gartadortest <server>")


                ' Exit Sub returns before the stopwatch or any connection is created, so nothing
                ' else in Main runs.
                Exit Sub
            Else

                ' This branch needs exactly one argument. With two or more, none of them is used,
                ' not even the first.
                If My.Application.CommandLineArgs.Count = 1 Then

                    ' Server is not declared inside Main, so this sets a value shared with the
                    ' rest of the module. The connect call and its status message below both read
                    ' it.
                    Server = My.Application.CommandLineArgs(0)
                    ' ConfPAth is set to the folder the executable runs from.
                    ConfPAth = My.Application.Info.DirectoryPath

                Else
                    ' Reached for two or more arguments. Main then returns without setting Server
                    ' or ConfPAth and without connecting.
                    Console.WriteLine("Missing Commandline Args. : gartadortest <server>")
                    Exit Sub

                End If
            End If


            ' The stopwatch starts only after the arguments are accepted. It therefore times the
            ' connection, the agent choice, the prompts and the chosen option together.
            Dim sw As New Stopwatch
            sw.Start()



            ' This message prints before the connect call, so it appears even when the connection
            ' produces no manager object.
            Console.WriteLine("Connecting to server " + Server)

            ' The port pair 3897 and 3898 is fixed, and only the server name comes from the
            ' command line.
            ConnectToServerWithChannel(Server, "", "", 3897, 3898)

            ' If no manager object was set up, every step below is skipped and Main ends without
            ' an error message.
            If Not IsNothing(mgr) Then
                ' Printed only when mgr is set. It is the only sign of a successful connection the
                ' user sees before the agent list.
                Console.WriteLine("Connected")


                ' The running agents come from the server through mgr. A null list makes the For
                ' Each below throw, which ends Main through the Catch before any menu is shown.
                Dim NetworkAgentList As List(Of FGGeneral.NetworkAgentLocalDevice) = mgr.NetworkAgent_getRunningNetworkAgentsList
                ' Only agent IDs go into this list, in the order the lines are printed. This list
                ' is the only data handed to SelectAgentID.
                Dim agentist As New ArrayList
                ' Numbering starts at 1 because 0 is printed separately as the choice to run
                ' without an agent. With three agents the lines read 1, 2 and 3, then 0.
                Dim agentNo As Integer = 1
                For Each a As FGGeneral.NetworkAgentLocalDevice In NetworkAgentList

                    ' Each line joins the number, the word Agent, the description and the ID with
                    ' single spaces, as in "2. Agent <description> <ID>".
                    Console.WriteLine(agentNo.ToString + ". Agent " + a.Description + " " + a.NetworkAgentID)
                    agentist.Add(a.NetworkAgentID)
                    ' The counter advances once per agent, so after the loop it is one more than
                    ' the number of agents listed.
                    agentNo += 1

                Next
                ' This line prints even when no agents are running, so an empty list still offers
                ' the no-agent choice.
                Console.WriteLine("0. Do not use Agent")

                ' The prompt repeats until SelectAgentID accepts an answer. agentist keeps the IDs
                ' in printed order, so each number shown is the list position plus one, and 0 is
                ' offered for running without an agent.
                While SelectAgentID(agentist) = False
                    ' The While test calls SelectAgentID before the body runs. This prompt
                    ' therefore appears only after an answer has been rejected, never before the
                    ' first one.
                    Console.WriteLine("Select agent")
                    Console.WriteLine("")
                End While


                ' NetworkAgentID is not declared in Main. The value printed here is the one in
                ' effect after the selection loop, and the same value is passed by the agent-based
                ' options below.
                Console.WriteLine("Selected Agent : " + NetworkAgentID)

                ' The online check runs once, before the menu, and is not repeated for the chosen
                ' option.
                Console.WriteLine("Checking that the Agent is online.......")
                ' The offline branch only prints a message. The selected NetworkAgentID is kept
                ' either way, and later options still pass it.
                If mgr.NetworkAgent_Exist(NetworkAgentID) = True Then
                    Console.WriteLine("Agent is Online")
                Else
                    Console.WriteLine("Agent is Offline, running without agent.")
                End If

                Console.WriteLine("")

                Console.WriteLine("")
                ' The numbers in this menu are printed text only. The choice is made by the exact
                ' string match in the Select Case below, so each listed number and its Case must
                ' be kept in step by hand.
                Console.WriteLine("1 : Network Discovery")
                Console.WriteLine("2 : Report Cache")

                Console.WriteLine("3 : Check SNMP")
                Console.WriteLine("4 : Check Cisco PhysicalEntity")
                Console.WriteLine("5 : Check Cisco Stack")
                Console.WriteLine("6 : Check Cisco PhysicalEntiy Modules")
                Console.WriteLine("7 : Add TAG")
                Console.WriteLine("8 : Cisco Backup To FTP via HTTPS")
                Console.WriteLine("9 : Cisco Backup To TFTP via SNMP")
                Console.WriteLine("10 : Cisco Backup To FTP via SNMP")
                Console.WriteLine("11 : Cisco Backup To SFTP via SNMP")
                ' This line is a heading only and has no Case of its own. The options after it are
                ' still chosen by their numbers.
                Console.WriteLine("----No TalriTix----")
                Console.WriteLine("12 : Cisco Backup To FTP via SNMP")
                Console.WriteLine("13 : Verify Cisco Backup To FTP via SNMP")
                Console.WriteLine("14 : Cisco ASA Backup to FTP")
                Console.WriteLine("15 : Cisco VPN Monitor")

                Console.WriteLine("")
                Console.WriteLine("16 : Maintenance Test")

                Console.WriteLine("")
                Console.WriteLine("17 : Device Set Availability")
                Console.WriteLine("18 : Monitor Availability")
                Console.WriteLine("19 : List Business Views")
                Console.WriteLine("")
                Console.WriteLine("20 : Collect LLDP Information to Evtelin DB")
                Console.WriteLine("21 : List VMwareHosts")
                Console.WriteLine("22 : Get Network Discovery Scanner List from Server")

                Console.WriteLine("23 : Inventory Cisco")



                Console.WriteLine("")
                Console.WriteLine("24 : Path MTU test")
                Console.WriteLine("25 : Show Mac Address List")

                Console.WriteLine("29 : Cisco SNMP Discovery Version, Model, SerialNumber")
                Console.WriteLine("30 : SNMP Walk Highspeed Interfaces")
                Console.WriteLine("31 : SNMP Walk Device by IP")

                Console.WriteLine("32 : SNMP Test Discover Hardware Health Monitors NetworkAgent")
                Console.WriteLine("33 : List all VM in vmInfrastructure Connections")
                Console.WriteLine("34 : Test Cisco Meraki SNMP")
                Console.WriteLine("36 : SNMP Discover Dell HW Health Monitors")
                Console.WriteLine("37 : SNMP Discover IBM HW Health Monitors")
                Console.WriteLine("38 : SNMP Discover HPE HW Health Monitors")

                Console.WriteLine("-----LDAP Test-----")
                Console.WriteLine("39 : LDAP Test Connection")
                Console.WriteLine("")

                Console.WriteLine("40 : Netscaler - Server Table")
                Console.WriteLine("41 : Netscaler - Service Table")
                Console.WriteLine("42 : Netscaler - ServiceGroupMember Table")
                Console.WriteLine("43 : Netscaler - vServerService Table")
                Console.WriteLine("43 : Netscaler - vServerService Table")
                Console.WriteLine("44 : Netscaler - vServer Table")


                ' Write leaves the cursor on the prompt line, so the typed answer appears right
                ' after "Choose action ".
                Console.Write("Choose action ")
                Dim action As String = Console.ReadLine()

                ' Input is compared as exact text, so "01" or " 1" fall through to Case Else. A
                ' null from closed input compares equal to "" in Visual Basic and lands there too.
                ' Options 26, 27, 28 and 35 are not on the menu but still run when typed.
                Select Case action
                    Case "1"
                        ' Options 1 to 3 call routines with no arguments. Nothing chosen here,
                        ' including the agent, is passed to them directly.
                        TestNetDiscovery()
                    Case "2"
                        CheckReportCache()
                    Case "3"
                        CheckSNMP()
                    Case "4"
                        ' This blank line separates the menu from the entity output.
                        Console.WriteLine("")
                        Dim res As List(Of FGGeneral.SNMP_CiscoEntityPhysical) = mgr.get_Asset_HW_EntityPhysicalBySerialNumber("JMX", 0)
                        ' res ends up holding the list from CheckCiscoEntity, and only that list
                        ' feeds the counts and the loop below.
                        res = CheckCiscoEntity()

                        ' A null result ends Main at once, while an empty list still prints zero
                        ' counts.
                        If IsNothing(res) = True Then Exit Sub


                        ' All three counters start at 0, so an empty list prints 0 for each.
                        Dim totalcount As Integer = 0
                        Dim chasiscount As Integer = 0
                        Dim modulecount As Integer = 0

                        totalcount = res.Count
                        ' entPhysicalClass uses the ENTITY-MIB values, where 3 is chassis and 9 is
                        ' module. Every other class counts only toward the total.
                        chasiscount = res.AsEnumerable.Count(Function(e) e.entPhysicalClass = 3)
                        modulecount = res.AsEnumerable.Count(Function(e) e.entPhysicalClass = 9)

                        Console.WriteLine("")
                        ' For example, a list of 1 chassis, 4 modules and 48 ports prints a total
                        ' of 53, a chassis count of 1 and a module count of 4.
                        Console.WriteLine("Total Entity Count " + res.Count().ToString)
                        Console.WriteLine("Chassis Count " + chasiscount.ToString)
                        Console.WriteLine("Module Count " + modulecount.ToString)

                        Console.WriteLine("")

                        For Each e As FGGeneral.SNMP_CiscoEntityPhysical In res

                            Select Case e.entPhysicalClass


                            End Select


                        Next


                    Case "5"
                        ' Option 5 calls the stack routine with no arguments and prints nothing
                        ' itself.
                        getCiscoStackInfo()

                    Case "6"


                        ' Option 6 differs from option 4 in its source routine and in the extra
                        ' SFP count. The same class numbers are used for chassis and modules.
                        Dim res As List(Of FGGeneral.SNMP_CiscoEntityPhysical) = CheckCiscoEntityModules()

                        ' A null result ends Main at once, while an empty list still prints zero
                        ' counts.
                        If IsNothing(res) = True Then Exit Sub


                        Dim totalcount As Integer = 0
                        Dim chasiscount As Integer = 0
                        Dim modulecount As Integer = 0

                        totalcount = res.Count()
                        chasiscount = res.AsEnumerable.Count(Function(e) e.entPhysicalClass = 3)
                        modulecount = res.AsEnumerable.Count(Function(e) e.entPhysicalClass = 9)


                        ' Class 10 is port in ENTITY-MIB. A port counts as an SFP module only when
                        ' it reports a model name.
                        Dim sfpmodules As Integer = res.Where(Function(e) String.IsNullOrEmpty(e.entPhysicalModelName) = False).Count(Function(e) e.entPhysicalClass = 10)

                        Console.WriteLine("")
                        Console.WriteLine("Total Entity Count " + res.Count().ToString)
                        Console.WriteLine("Chassis Count " + chasiscount.ToString)
                        Console.WriteLine("Module Count " + modulecount.ToString)
                        ' For example, 48 ports of which 2 report a model name give an SFP count
                        ' of 2. All 48 still count toward the total.
                        Console.WriteLine("SFP Module Count " + sfpmodules.ToString)

                        Console.WriteLine("")
                        For Each e As FGGeneral.SNMP_CiscoEntityPhysical In res

                            Select Case e.entPhysicalClass


                            End Select


                        Next

                    Case "7"
                        ' Option 7 takes no input from Main and prints nothing itself.
                        AddTAg()

                    Case "8"
                        ' The config-management routines for options 8 to 11 and 14 receive no
                        ' arguments from Main, not even the selected agent.
                        Cisco_Config_Management.CiscoBackupToFTPByFTP()

                    Case "9"
                        Cisco_Config_Management.TestCiscoBackupRunningConfigToTFTP()

                    Case "10"
                        Cisco_Config_Management.TestCiscoBackupRunningConfigToFTPBySNMP_NetworkAgent()

                    Case "11"
                        Cisco_Config_Management.TestCiscoBackupRunningConfigToSFTPBySNMP()

                    Case "12"


                        ' These four heading lines print before any input is read.
                        Console.WriteLine("Cisco Backup utility v.1.1")
                        Console.WriteLine("This utility will make a backup of the Running-Config to a FTP Server.")
                        Console.WriteLine("Prerequisites for the device is a SNMP Write Community.")
                        Console.WriteLine("")

                        ' The answer is either the word all or a single device address, and it is
                        ' typed on the prompt line.
                        Console.Write("Backup for all devices or selected [all/ip address] ")
                        ' When input has ended, ReadLine returns Nothing and ToUpper on it throws,
                        ' which ends Main through the outer Catch.
                        Dim devicename As String = Console.ReadLine
                        If devicename.ToUpper = "ALL" Then
                            ' The word "all" is matched without regard to case. Option 13,
                            ' labelled as a verify run, passes True in the first position, and
                            ' this backup run passes False.
                            Cisco_Config_Management.TestCiscoBackupRunningConfigToFTPBySNMP(False, "")
                        Else
                            ' Any other text, including an empty line or one with stray spaces, is
                            ' passed on unchanged as the device string. The word all sends an
                            ' empty string instead.
                            Cisco_Config_Management.TestCiscoBackupRunningConfigToFTPBySNMP(False, devicename)
                        End If


                    Case "13"
                        ' Option 13 asks for nothing and always passes the empty device string,
                        ' the same string that the all answer of option 12 sends.
                        Cisco_Config_Management.TestCiscoBackupRunningConfigToFTPBySNMP(True, "")

                    Case "14"
                        Cisco_Config_Management.CiscoBackupToFTPByWebProtocol()

                    Case "15"
                        ' Options 15 and 16 call their routines with no arguments.
                        MonitorCiscoVPN()

                    Case "16"
                        TestMaintenance()

                    Case "17"
                        ' Options 17 and 18 hand off to AvailabilityModule with no arguments from
                        ' Main.
                        AvailabilityModule.AvailabilitySet()

                    Case "18"
                        AvailabilityModule.MonitorAvailabilitySet()

                    Case "19"
                        'MonitorLists


                        Dim DevicesIPs As List(Of String)
                        ' These are declared without New because each one is assigned from a
                        ' server call for every monitor list.
                        Dim MonitorList As List(Of FGGeneral.MonitorListInfo)
                        Dim MonitorsInList As List(Of FGGeneral.MonitorListItem)

                        ' Both lists are created once for the whole option and only cleared per
                        ' monitor list, so they are never Nothing.
                        Dim MonitorListAvailability As New List(Of FGGeneral.AvailabilityByDevice)
                        Dim MonitorAvailability As New List(Of FGGeneral.AvailabilityByMonitor)


                        ' A null result from the server makes OrderBy throw, which ends Main
                        ' through the outer Catch before any list is printed.
                        MonitorList = mgr.getAllMonitorListsFromServer()
                        ' Monitor lists are sorted by description so the output order is the same
                        ' between runs.
                        MonitorList = MonitorList.OrderBy(Function(m) m.Description).ToList

                        For Each ml As FGGeneral.MonitorListInfo In MonitorList

                            ' Null entries from the server are skipped, but each one is still
                            ' followed by a blank line.
                            If IsNothing(ml) = False Then

                                ' The description prints before the figures are gathered, so a
                                ' slow or failing server call shows which list it was working on.
                                Console.WriteLine("Description " + ml.Description)

                                ' Both lists are reused across monitor lists and are emptied here
                                ' so one list's figures do not carry into the next average.
                                MonitorListAvailability.Clear()
                                MonitorAvailability.Clear()

                                ' Device IPs and monitors come from separate server calls. Either
                                ' may be null, and is then left out of its average.
                                DevicesIPs = mgr.getDeviceIPsFromMonitorList(ml.ID)
                                ' ml.ID keys both calls, so the devices and monitors reported
                                ' belong to the same list.
                                MonitorsInList = mgr.getMonitorsFromMonitorList(ml.ID)

                                ' A null device list leaves MonitorListAvailability empty, and the
                                ' device average below then prints NaN.
                                If IsNothing(DevicesIPs) = False Then

                                    ' The loop variable is Long, so each IP string from the server
                                    ' is converted to a number before INET_NTOA turns it back into
                                    ' dotted form. A non-numeric entry throws and ends the run
                                    ' through the outer Catch.
                                    For Each ip As Long In DevicesIPs

                                        ' Devices are measured for today against the 24x7x365
                                        ' schedule, while monitors below use this week, so the two
                                        ' averages cover different periods.
                                        Dim da As FGGeneral.AvailabilityByDevice = AvailabilityModule.getDeviceAvailability(FGGeneral.mdSyslogFunctions.INET_NTOA(ip), FGGeneral.PredefinedReportTime.Today, "24x7x365", False)

                                        If IsNothing(da) = False Then
                                            ' Only results that are not null are kept. The count
                                            ' used below is the number of devices that returned
                                            ' data, not the number of IPs in the list.
                                            MonitorListAvailability.Add(da)

                                        End If

                                    Next

                                End If

                                If IsNothing(MonitorsInList) = False Then

                                    For Each mon As FGGeneral.MonitorListItem In MonitorsInList

                                        ' Each monitor's status is requested for this week, and
                                        ' null results are left out of the average.
                                        Dim ma As FGGeneral.AvailabilityByMonitor = mgr.getMonitorAvailabilityStatus(mon.MonitorID, FGGeneral.PredefinedReportTime.This_week)

                                        ' For example, three monitors with one null result give a
                                        ' mean over the other two.
                                        If IsNothing(ma) = False Then
                                            MonitorAvailability.Add(ma)

                                        End If
                                    Next

                                End If

                                ' totAvailTot builds a product of fractions. totAvailPercent
                                ' builds a sum that becomes a mean after the loop.
                                Dim totAvailTot As Double = 0
                                Dim totAvailPercent As Double = 0
                                ' MonitorListAvailability is created with New and only cleared, so
                                ' this check always passes. For an empty list the loop simply runs
                                ' zero times.
                                If IsNothing(MonitorListAvailability) = False Then

                                    For Each d As FGGeneral.AvailabilityByDevice In MonitorListAvailability

                                        ' The first device seeds the product, and every later
                                        ' device multiplies into it.
                                        If totAvailTot = 0.0 Then
                                            totAvailTot = d.AvailabilityPercent / 100
                                        Else
                                            ' Multiplying the fractions gives the chance that
                                            ' every device is up at the same time. For example,
                                            ' 99% and 98% give 0.99 * 0.98 = 0.9702, which becomes
                                            ' 97.02 after the scaling below.
                                            totAvailTot = totAvailTot * (d.AvailabilityPercent / 100)
                                        End If
                                        ' For example, devices at 99 and 98 make this sum 197
                                        ' before the division.
                                        totAvailPercent = totAvailPercent + d.AvailabilityPercent

                                    Next

                                End If

                                totAvailTot = totAvailTot * 100

                                ' This is a plain mean of the device percentages, so 99 and 98
                                ' give 98.5. With no devices it is 0 / 0 on a Double, which prints
                                ' NaN instead of throwing.
                                totAvailPercent = totAvailPercent / MonitorListAvailability.Count

                                ' Double.ToString prints the mean without rounding, so 99 and 97
                                ' print 98, and 99 and 98 print 98.5.
                                Console.WriteLine("Device Avg Availability   " + totAvailPercent.ToString + "%")

                                Dim monAvailTot As Double = 0
                                Dim monAvailPercent As Double = 0
                                ' As with the device list, this list is never Nothing, so only an
                                ' empty list changes the outcome.
                                If IsNothing(MonitorAvailability) = False Then

                                    For Each d As FGGeneral.AvailabilityByMonitor In MonitorAvailability

                                        If monAvailTot = 0.0 Then
                                            monAvailTot = d.AvailabilityPercent / 100
                                        Else
                                            monAvailTot = monAvailTot * (d.AvailabilityPercent / 100)
                                        End If
                                        ' The monitor percentages are summed here and divided
                                        ' below by the number of results that were not null.
                                        monAvailPercent = monAvailPercent + d.AvailabilityPercent

                                    Next

                                End If
                                monAvailTot = monAvailTot * 100

                                ' This is the same mean for monitors, and an empty monitor list
                                ' likewise prints NaN.
                                monAvailPercent = monAvailPercent / MonitorAvailability.Count

                                ' This prints under the device line for the same list. No overall
                                ' figure across monitor lists is kept.
                                Console.WriteLine("Monitor Avg Availability   " + monAvailPercent.ToString + "%")

                            End If
                            Console.WriteLine("")

                        Next

                    Case "20"

                        ' The device collection comes from the server in one call. A null
                        ' collection makes the For Each throw into the outer Catch.
                        Dim coll As FGGeneral.DeviceSettingsCollection = mgr.getDeviceSettingsCollection()

                        For Each d As FGGeneral.DeviceSettings In coll

                            ' Only devices with an SNMP credential are asked for LLDP neighbours,
                            ' and the rest are skipped without output.
                            If IsNothing(d.CredentialSNMP) = False Then
                                ' Only the device ID is passed. The result comes back as an
                                ' ActionResult carrying a status flag and a status text.
                                Dim lldp As FGGeneral.ActionResult = mgr.DiscoverLLDPRemoteNeighboursByDeviceID(d.DeviceID)

                                ' A null ActionResult throws here and ends the whole run, so the
                                ' remaining devices are not processed.
                                If lldp.Status = True Then
                                    ' Both outcome lines print the device address followed by the
                                    ' returned status text, so a failure line carries the text the
                                    ' server sent.
                                    Console.WriteLine("Sucessfully collected LLDP Data for " + d.IPAddress + " " + lldp.StatusText)
                                Else
                                    Console.WriteLine("Failed to collect LLDP Data for " + d.IPAddress + " " + lldp.StatusText)

                                End If

                            End If
                        Next


                        Console.WriteLine("")


                    Case "21"

                        ' A null configuration list throws in the For Each, and Main ends through
                        ' the outer Catch.
                        Dim isCol As List(Of FGGeneral.vmInfrastructureConfiguration) = mgr.vm_getAllvmInfrastructureConfigurations()


                        For Each i As FGGeneral.vmInfrastructureConfiguration In isCol

                            ' Disabled infrastructure connections are skipped without output.
                            If i.Enabled = True Then
                                Console.WriteLine("Infrastructure Connection " + i.Description)
                                Console.WriteLine("Discovered Hosts")
                                ' Hosts are discovered from the connection by its ID. The saved
                                ' list below comes from a separate call with the same ID, so the
                                ' two sections can be compared.
                                Dim hosts As List(Of FGGeneral.vmHost) = mgr.vm_DiscoverHostsFromVirtualInfrastructureConnection(i.vmInfrastructureID)

                                ' A null hosts list throws here and ends Main. Option 33 checks
                                ' its VM list for null first.
                                For Each h As FGGeneral.vmHost In hosts
                                    ' Fields are joined by single spaces: hostname, IP address,
                                    ' vmInstanceUUID, vmMoref and vmUUID.
                                    Console.WriteLine(h.Hostname + " " + h.IPAddress + " " + h.vmInstanceUUID + " " + h.vmMoref + " " + h.vmUUID)

                                Next

                                Console.WriteLine("")
                                Console.WriteLine("Saved Hosts")

                                ' The same infrastructure ID is used, and a null list here also
                                ' throws in the For Each.
                                Dim vmInfrastructureHosts As List(Of FGGeneral.vmInfrastructureHost) = mgr.vm_getInfrastructureHostsByVirtualInfrastructureID(i.vmInfrastructureID)

                                For Each vha As FGGeneral.vmInfrastructureHost In vmInfrastructureHosts
                                    ' Saved hosts print only hostname, IP and instance UUID, so
                                    ' they line up with the first three fields of the discovered
                                    ' lines.
                                    Console.WriteLine(vha.Hostname + " " + vha.IPAddress + " " + vha.vmInstanceUUID)

                                Next

                                Console.WriteLine("")


                            End If

                        Next

                    Case "22"


                        ' This polls the scanner list every 10 seconds with no exit from the loop,
                        ' so only stopping the process ends this option.
                        Do


                            ' Each pass asks the server again, so changes show up on the next
                            ' pass. A null result skips printing for that pass, and the loop
                            ' carries on.
                            Dim sc As List(Of FGGeneral.ScannerDeviceCollectionInfo) = mgr.NetScanner_getNetworkScannerlistInfo()

                            If IsNothing(sc) = False Then

                                For Each s As FGGeneral.ScannerDeviceCollectionInfo In sc
                                    Console.WriteLine("Scanner " & s.Description)
                                Next

                            End If
                            ' 10000 ms is 10 seconds. Apart from stopping the process, an
                            ' exception inside the loop is the only way out, through the outer
                            ' Catch.
                            Threading.Thread.Sleep(10000)

                        Loop

                    Case "23"
                        ' Option 23 calls the inventory routine with no arguments.
                        CiscoInventory()

                    Case "24"
                        Console.WriteLine("Choose whist host to test the path against")
                        ' ">#" and a space print on their own line as the input marker.
                        Console.WriteLine(">#" + " ")
                        Dim hostend As String = Console.ReadLine
                        ' Exit Sub leaves Main entirely when no host is typed, which includes the
                        ' case where input has ended.
                        If String.IsNullOrEmpty(hostend) = True Then Exit Sub
                        ' The agent chosen at start is passed with the typed host, even when that
                        ' agent was reported offline above.
                        PathMTUTest(NetworkAgentID, hostend)

                    Case "25"


                        ' The credential is built here and not read from the server. It uses read
                        ' community "public", version 2 and the generic v2 credential type.
                        Dim dc As New FGGeneral.DeviceCredential
                        dc.CommunityRead = "public"
                        dc.ProtocolVersion = 2
                        dc.CredentialType = FGGeneral.DeviceCredentialType.GenericSNMPv2
                        ' Both variables read the same setting, so the ARP table and the MAC table
                        ' come from the same device address.
                        Dim deviceip As String = My.Settings.MacTableDevice
                        Dim agentip As String = My.Settings.MacTableDevice

                        ' Both tables are read through the selected agent with a 10000 timeout.
                        ' The ARP table is read first because the loop below resolves MAC
                        ' addresses against it.
                        Dim iptoMedia As List(Of FGGeneral.SNMP_ipnetToMediaTable) = SNMPModule.getSNMP_ipNetToMediaTable(NetworkAgentID, agentip, dc, 10000)

                        ' The MAC table is read from the same address with the same credential and
                        ' timeout, and the last argument is 0.
                        Dim MacAddresTablelist As List(Of FGGeneral.SNMP_MacAddressTable) = SNMPModule.getSNMP_ShowMacAddressTable(NetworkAgentID, deviceip, dc, 10000, 0)

                        ' The interface list comes from the server by device IP, not through the
                        ' agent.
                        Dim interfacelist As List(Of FGGeneral.SNMP_Interface) = mgr.SNMPGetAllInterfacesByDeviceAsList(deviceip)


                        'Get the MacTable
                        For Each m As FGGeneral.SNMP_MacAddressTable In MacAddresTablelist

                        Next

                        ' A null interface list or a null MAC table list throws in its For Each
                        ' and ends Main through the outer Catch.
                        For Each i As FGGeneral.SNMP_Interface In interfacelist

                            ' IfType 6 is ethernetCsmacd, so only Ethernet interfaces are matched
                            ' against the MAC table.
                            If i.IfType = 6 Then


                                ' The inner loop rescans the whole MAC table for each Ethernet
                                ' interface. For example, 48 such interfaces and 500 MAC entries
                                ' mean 24000 comparisons.
                                For Each m As FGGeneral.SNMP_MacAddressTable In MacAddresTablelist

                                    ' MAC entries are tied to interfaces by IfIndex. The IP is
                                    ' then looked up by physical address in the ipNetToMedia (ARP)
                                    ' table read above.
                                    If m.IfIndex = i.IfIndex Then

                                        ' The ?. operator gives Nothing when no ARP entry matches,
                                        ' instead of throwing on .IPAddress.
                                        Dim ip As String = getIPfromArpTable(m.PhysAddress, iptoMedia)?.IPAddress

                                        If IsNothing(ip) = True Then
                                            ' With "none" in place of the IP, every MAC entry on a
                                            ' matched interface still prints.
                                            ip = "none"

                                        End If
                                        ' Each line is the interface description, " VLAN " and the
                                        ' VLAN ID, the MAC as stored, then " IP " and the address
                                        ' or none.
                                        Console.WriteLine(i.IfDescr & " VLAN " & m.VlanID & " " & m.PhysAddress & " IP " & ip)

                                    End If
                                Next
                            End If
                        Next

                    Case "26"


                        ' The device comes from the CheckSNMPDevice setting. A null result makes
                        ' d.DeviceID throw into the outer Catch.
                        Dim d As FGGeneral.DeviceSettings = mgr.getDeviceSettings(My.Settings.CheckSNMPDevice)

                        ' The MAC table is fetched by device ID through the server with 0 as the
                        ' second argument. Nothing from it is printed.
                        Dim addresslist As List(Of FGGeneral.SNMP_MacAddressTable) = mgr.getSNMP_MacAddresTableAsList(d.DeviceID, 0)

                    Case "27"

                        ' The WQL query asks for the single SystemUpTime column of the formatted
                        ' OS system counter class.
                        Dim cpuq As String = "Select SystemUpTime From Win32_PerfFormattedData_PerfOS_System"

                        ' The query runs against the host named in the WMIHost setting, and the
                        ' answer comes back as a DataSet.
                        Dim wmids As DataSet = mgr.WMIQuery(My.Settings.WMIHost, cpuq)

                        ' Exit Sub leaves Main, not only this option.
                        If IsNothing(wmids) = True Then Exit Sub


                        ' Row 0, column 0 holds the single SystemUpTime value, and an empty result
                        ' table throws here into the outer handler. Scaling by 100 turns, for
                        ' example, 3600 into 360000.
                        Dim startupTime As Long = CLng(wmids.Tables(0).Rows(0)(0)) * 100

                    Case "28"


                        ' The alias text and Tristates.True are fixed, and nothing from the call
                        ' is printed.
                        mgr.SNMPGetAllInterfacesByAliasAsList("plin", FGGeneral.Tristates.True)

                    Case "29"

                        Dim deviceip As String
                        ' The typed address is used only to look up the device record. All the
                        ' reads below take their settings from that record.
                        Console.Write("Cisco Device IP to check : ")
                        deviceip = Console.ReadLine()

                        Console.WriteLine("")

                        ' When input has ended, the address is Nothing and is passed to
                        ' getDeviceSettings as it is.
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        ' Exit Select ends only this option, so Main still runs to its end. The
                        ' Exit Sub branches in other options leave Main directly.
                        If IsNothing(deviceSettings) = True Then Exit Select

                        Console.WriteLine("Inventory by 1.3.6.1.2.1.47")
                        Console.WriteLine("")

                        ' The 1.3.6.1.2.1.47.1.1.1.1 prefix is the ENTITY-MIB physical table. The
                        ' next number is the column and the last is the entity index, so the same
                        ' column is read at several indexes.
                        Console.WriteLine("DeviceModel " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.2.149"))
                        ' Column 11 of the entity table is entPhysicalSerialNum. It is read here
                        ' at index 22 and below at index 1.
                        Console.WriteLine("DeviceSerialNumber " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.11.22"))
                        ' Column 9 of the entity table is entPhysicalFirmwareRev, read at index
                        ' 22.
                        Console.WriteLine("DeviceIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.9.22"))


                        Console.WriteLine("DeviceSerialNumber .1 " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.11.1"))
                        ' Column 13 is entPhysicalModelName, read at index 1.
                        Console.WriteLine("DeviceModel .1 " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.13.1"))
                        ' This OID lies under the RMON branch 1.3.6.1.2.1.16, not the entity
                        ' table, yet it is printed with the same kind of label.
                        Console.WriteLine("DeviceIos .1 " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.16.19.2.0"))

                        ' 1.3.6.1.2.1.1.1.0 is sysDescr, the device's free-text system
                        ' description.
                        getIoSVersionFromDescription(SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.1.1.0"))


                        ' This reads the same OID as the first line of the option: column 2,
                        ' entPhysicalDescr, at index 149.
                        Console.WriteLine("DeviceModel " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.2.149"))
                        Console.WriteLine("")
                        Console.WriteLine("Inventory by 1.3.6.1.2.1.14179")
                        Console.WriteLine("")


                        ' These three reads and the hardware line after them are scalars under
                        ' enterprise 14179, and each OID ends in .0.
                        Console.WriteLine("DeviceModel " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.14179.1.1.1.3.0"))
                        Console.WriteLine("DeviceSerialNumber " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.14179.1.1.1.4.0"))
                        Console.WriteLine("DeviceIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.14179.1.1.1.14.0"))
                        'Hardware version
                        Console.WriteLine("DeviceHWIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.14179.1.1.1.10.0"))

                        Console.WriteLine("")
                        Console.WriteLine("Inventory by 1.3.6.1.2.1.9")
                        Console.WriteLine("")

                        ' These reads fall under enterprise 9. The first two are scalars ending in
                        ' .0, and the later ones are table entries with indexes .3 and .1.
                        Console.WriteLine("DeviceModel " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.9.5.1.2.16.0"))
                        Console.WriteLine("DeviceSerialNumber " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.9.5.1.2.19.0"))
                        Console.WriteLine("DeviceIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.9.5.1.3.1.1.20.3"))


                        ' Three lines share the DeviceIos label, so only their order tells them
                        ' apart. They read enterprise column 20 at index 3, column 19 at index 1,
                        ' then entity column 9 at index 1.
                        Console.WriteLine("DeviceIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.4.1.9.5.1.3.1.1.19.1"))
                        Console.WriteLine("DeviceIos " + SNMPGetOctetStringByDeviceSettings(deviceSettings, "1.3.6.1.2.1.47.1.1.1.1.9.1"))

                    Case "30"
                        Dim deviceip As String
                        Console.Write("Cisco Device IP to check : ")
                        deviceip = Console.ReadLine()

                        Console.WriteLine("")

                        ' As in option 29, a missing record ends only this option.
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        If IsNothing(deviceSettings) = True Then Exit Select

                        ' A device with no SNMP credential prints nothing for this option.
                        If IsNothing(deviceSettings.CredentialSNMP) = False Then
                            ' Both walks go straight through the server with the device's own read
                            ' community and SNMP version, not through the selected agent.
                            mgr.SNMPWalkSubtree2(deviceSettings.IPAddress, deviceSettings.CredentialSNMP.CommunityRead, deviceSettings.CredentialSNMP.ProtocolVersion, "1.3.6.1.2.1.2.2.1")
                            ' The ifTable speed is a 32-bit bits-per-second value that tops out
                            ' near 4.29 Gbit/s, so this second walk reads ifHighSpeed, which is in
                            ' Mbit/s. A 10 Gbit port reads 10000 here.
                            mgr.SNMPWalkSubtree2(deviceSettings.IPAddress, deviceSettings.CredentialSNMP.CommunityRead, deviceSettings.CredentialSNMP.ProtocolVersion, "1.3.6.1.2.1.31.1.1.1.15")

                        End If

                    Case "31"

                        Dim deviceip As String
                        Console.Write("SNMP Walk Device IP : ")
                        deviceip = Console.ReadLine()

                        Console.WriteLine("")

                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        ' The device record, its SNMP credential and an assigned agent are all
                        ' required. If any one is missing, only this option ends.
                        If IsNothing(deviceSettings) = True OrElse IsNothing(deviceSettings.CredentialSNMP) = True OrElse String.IsNullOrEmpty(deviceSettings.NetworkAgentID) = True Then Exit Select


                        ' Starting at 1.3.6 walks nearly the whole object tree with GetNext, so
                        ' this can run long on large devices. It goes through the agent stored on
                        ' the device record, not the one chosen at start.
                        mgr.NetworkAgent_SNMPWalk(deviceSettings.NetworkAgentID, deviceSettings.IPAddress, "1.3.6", deviceSettings.CredentialSNMP, 5000, FGGeneral.SNMPWalkMethod.GetNext)

                    Case "32"


                        ' Option 32 asks with the same prompt text as option 31.
                        Dim deviceip As String
                        Console.Write("SNMP Walk Device IP : ")
                        deviceip = Console.ReadLine()

                        Console.WriteLine("")

                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        If IsNothing(deviceSettings) = True OrElse IsNothing(deviceSettings.CredentialSNMP) = True OrElse String.IsNullOrEmpty(deviceSettings.NetworkAgentID) = True Then Exit Select

                    Case "33"

                        ' A null configuration list throws in the For Each, and Main ends through
                        ' the outer Catch.
                        Dim isCol As List(Of FGGeneral.vmInfrastructureConfiguration) = mgr.vm_getAllvmInfrastructureConfigurations()


                        For Each i As FGGeneral.vmInfrastructureConfiguration In isCol

                            ' Disabled infrastructure connections are skipped, and a null VM list
                            ' prints only the blank lines.
                            If i.Enabled = True Then
                                Console.WriteLine("Infrastructure Connection " + i.Description)
                                Console.WriteLine("Discovered Hosts")

                                ' The connection's ID is passed together with an empty string as
                                ' the second argument.
                                Dim vms As List(Of FGGeneral.vmGuest) = mgr.vm_DiscoverVMsFromVirtualInfrastructureConnection(i.vmInfrastructureID, "")


                                If IsNothing(vms) = False Then

                                    Console.WriteLine(i.Description)
                                    Console.WriteLine("")
                                    vms = vms.OrderBy(Function(v) v.Name).ToList

                                    For Each v As FGGeneral.vmGuest In vms
                                        ' Chr(9) is a tab, so each line holds name, instance UUID
                                        ' and path in tab-separated columns.
                                        Console.WriteLine(v.Name + Chr(9) + v.vmInstanceUUID + Chr(9) + v.vmPath)

                                    Next

                                End If

                                Console.WriteLine("")
                                Console.WriteLine("")

                            End If

                        Next

                    Case "34"

                        ' The credential is built here rather than read from a device: an empty
                        ' read community, version 2 and port 16100.
                        Dim dc As New FGGeneral.DeviceCredential
                        dc.Name = "Meraki"
                        dc.CommunityRead = ""
                        dc.ProtocolVersion = 2
                        ' Port 16100 replaces the standard SNMP port 161 for this walk.
                        dc.Port = 16100
                        ' The walk goes through the agent chosen at start, using the fixed port
                        ' 16100 set in the credential above.
                        mgr.NetworkAgent_SNMPWalk(NetworkAgentID, "", "", dc, 5000, FGGeneral.SNMPWalkMethod.GetNext)


                    Case "35"
                        Console.WriteLine("Add ServiceContract")

                        Dim Contracts As List(Of FGGeneral.Asset_ServiceContract) = mgr.Asset_ServiceContracts

                        Dim c As New FGGeneral.Asset_ServiceContract
                        c.CreatedBy = "TestUser"
                        c.Description = "Cisco Service Contract"
                        c.Number = "3045598"
                        ' Both dates go through DateTimeToUtc for an MSSQL store before the
                        ' contract is saved.
                        c.StartDate = FGGeneral.mdSyslogFunctions.DateTimeToUtc(New Date(2018, 10, 4), FGGeneral.DatabaseType.MSSQL)
                        c.EndDate = FGGeneral.mdSyslogFunctions.DateTimeToUtc(New Date(2021, 10, 4), FGGeneral.DatabaseType.MSSQL)
                        c.Type = "ServiceContract"


                        ' The contract is sent to the server only after all its fields are set.
                        mgr.Add_Asset_ServiceContract(c)
                    Case "36"

                        ' Write does not end the line, so the heading and the prompt after it
                        ' share one line with no space between them.
                        Console.Write("Dell Hardware Discovery")
                        Dim deviceip As String
                        Console.Write("SNMP Walk Device IP : ")
                        deviceip = Console.ReadLine()


                        Console.WriteLine("")

                        ' Only the record and its SNMP credential are required. Unlike option 31,
                        ' the record's own agent ID is not checked, because the calls below use
                        ' the agent chosen at start.
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        If IsNothing(deviceSettings) = True OrElse IsNothing(deviceSettings.CredentialSNMP) = True Then Exit Select

                        Dim SNMPInfo As New LanroZo.SNMP_Info
                        ' The credential's read community and port are echoed before discovery
                        ' starts.
                        Console.WriteLine("SNMP Community " + deviceSettings.CredentialSNMP.CommunityRead)
                        ' The port is printed from the credential, so a non-standard port is
                        ' visible before discovery starts.
                        Console.WriteLine("SNMP Port " + deviceSettings.CredentialSNMP.Port.ToString)


                        ' Each hardware class is read separately. A null result prints an error
                        ' line, and the next class is still read.
                        Dim Voltage As List(Of FGGeneral.Asset_HW_Voltage) = HW_Asset_Dell.SNMP_HW_Discover_Dell_iDrac_Voltage(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(Voltage) = False Then

                            For Each v As FGGeneral.Asset_HW_Voltage In Voltage

                                ' Voltage lines show name, status string and value, separated by
                                ' single spaces.
                                Console.WriteLine(v.Name + " " + v.StatusString + " " + v.Value.ToString)

                            Next

                        Else
                            Console.WriteLine("Error in AssetVoltage")

                        End If

                        Dim psu As List(Of FGGeneral.Asset_HW_PowerSupply) = HW_Asset_Dell.SNMP_HW_Discover_DelliDrac_PSU(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(psu) = False Then

                            For Each v As FGGeneral.Asset_HW_PowerSupply In psu

                                ' Power supply lines show name, manufacturer, part number, serial
                                ' number and status string.
                                Console.WriteLine(v.Name + " " + v.Manufacturer + " " + v.Partnumber + " " + v.SerialNumber + " " + v.StatusString)

                            Next

                        Else
                            Console.WriteLine("Error in AssetPSU")

                        End If

                        Dim PhyDisk As List(Of FGGeneral.Asset_HW_PhysicalDisk) = HW_Asset_Dell.SNMP_HW_Discover_DelliDrac_Disk(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(PhyDisk) = False Then

                            For Each v As FGGeneral.Asset_HW_PhysicalDisk In PhyDisk

                                ' Disk lines print the size with its default ToString, with no
                                ' unit added.
                                Console.WriteLine(v.Name + " " + v.StatusString + " " + v.Size.ToString + " " + v.SerialNumber)

                            Next

                        Else
                            Console.WriteLine("Error in AssetPhyssicalDisk")

                        End If

                        Dim hwMemory As List(Of FGGeneral.Asset_HW_Memory) = HW_Asset_Dell.SNMP_HW_Discover_DelliDrac_Memory(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwMemory) = False Then

                            For Each v As FGGeneral.Asset_HW_Memory In hwMemory

                                Console.WriteLine(v.Name + " " + v.Manufacturer + " " + v.Partnumber + " " + v.SerialNumber + " " + v.Size.ToString + " " + v.StatusString)

                            Next

                        Else
                            Console.WriteLine("Error in AssetMemmory")

                        End If

                        Dim hwFan As List(Of FGGeneral.Asset_HW_FAN) = HW_Asset_Dell.SNMP_HW_Discover_Dell_iDrac_FAN(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwFan) = False Then

                            For Each v As FGGeneral.Asset_HW_FAN In hwFan

                                ' Fan and temperature lines print Status through ToString rather
                                ' than a StatusString field.
                                Console.WriteLine(v.Name + " " + v.Status.ToString + " " + v.Value.ToString)

                            Next

                        Else
                            Console.WriteLine("Error in Asset_HW_FAN")

                        End If

                        Dim hwTemp As List(Of FGGeneral.Asset_HW_Temp) = HW_Asset_Dell.SNMP_HW_Discover_Dell_iDrac_Temp(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwTemp) = False Then

                            For Each v As FGGeneral.Asset_HW_Temp In hwTemp

                                ' Temperature lines add the Settings value after the reading.
                                Console.WriteLine(v.Name + " " + v.Status.ToString + " " + v.Value.ToString + " " + v.Settings.ToString)

                            Next

                        Else
                            Console.WriteLine("Error in Asset_HW_Temp")

                        End If
                    Case "37"
                        ' As in option 36, the heading and the prompt share one line.
                        Console.Write("IBM Hardware Discovery")
                        Dim deviceip As String
                        Console.Write("SNMP Walk Device IP : ")
                        deviceip = Console.ReadLine()


                        Console.WriteLine("")

                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        ' The same two checks as option 36 apply, and the calls below also use the
                        ' agent chosen at start.
                        If IsNothing(deviceSettings) = True OrElse IsNothing(deviceSettings.CredentialSNMP) = True Then Exit Select

                        Dim SNMPInfo As New LanroZo.SNMP_Info

                        ' Unlike the Dell option, a null result here is skipped with no message.
                        Dim Voltage As List(Of FGGeneral.Asset_HW_Voltage) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_Voltage(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(Voltage) = False Then

                            For Each v As FGGeneral.Asset_HW_Voltage In Voltage

                                Console.WriteLine(v.Name + " " + v.StatusString + " " + v.Value.ToString)

                            Next

                        End If

                        Dim psu As List(Of FGGeneral.Asset_HW_PowerSupply) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_PSU(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(psu) = False Then

                            For Each v As FGGeneral.Asset_HW_PowerSupply In psu

                                Console.WriteLine(v.Name + " " + v.Manufacturer + " " + v.Partnumber + " " + v.SerialNumber + " " + v.StatusString)

                            Next

                        End If

                        Dim PhyDisk As List(Of FGGeneral.Asset_HW_PhysicalDisk) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_Disk(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(PhyDisk) = False Then

                            For Each v As FGGeneral.Asset_HW_PhysicalDisk In PhyDisk

                                Console.WriteLine(v.Name + " " + v.StatusString + " " + v.Size.ToString + " " + v.SerialNumber)

                            Next

                        End If

                        Dim hwMemory As List(Of FGGeneral.Asset_HW_Memory) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_Memory(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwMemory) = False Then

                            For Each v As FGGeneral.Asset_HW_Memory In hwMemory

                                Console.WriteLine(v.Name + " " + v.Manufacturer + " " + v.Partnumber + " " + v.SerialNumber + " " + v.Size.ToString + " " + v.StatusString)

                            Next

                        End If

                        Dim hwFan As List(Of FGGeneral.Asset_HW_FAN) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_FAN(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwFan) = False Then

                            For Each v As FGGeneral.Asset_HW_FAN In hwFan

                                Console.WriteLine(v.Name + " " + v.Status.ToString + " " + v.Value.ToString)

                            Next

                        End If

                        Dim hwTemp As List(Of FGGeneral.Asset_HW_Temp) = HW_Asset_IBM.SNMP_HW_Discover_IBM_IMM_Temp(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)

                        If IsNothing(hwTemp) = False Then

                            For Each v As FGGeneral.Asset_HW_Temp In hwTemp

                                Console.WriteLine(v.Name + " " + v.Status.ToString + " " + v.Value.ToString + " " + v.Settings.ToString)

                            Next
                        End If
                    Case "38"
                        Dim deviceip As String
                        Console.Write("SNMP Walk Device IP : ")
                        deviceip = Console.ReadLine()
                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(deviceip)
                        If IsNothing(deviceSettings) = True OrElse IsNothing(deviceSettings.CredentialSNMP) = True Then Exit Select
                        ' This option reads only disks and memory, in that order. Like option 36,
                        ' it prints an error line when either returns Nothing.
                        Dim PhyDisk As List(Of FGGeneral.Asset_HW_PhysicalDisk) = HW_Asset_HPE.SNMP_HW_Discover_HPE_iLo_Disk(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)
                        If IsNothing(PhyDisk) = False Then
                            For Each v As FGGeneral.Asset_HW_PhysicalDisk In PhyDisk
                                Console.WriteLine(v.Name + " " + v.StatusString + " " + v.Size.ToString + " " + v.SerialNumber)
                            Next
                        Else
                            Console.WriteLine("Error in AssetPhyssicalDisk")
                        End If
                        Dim hwMemory As List(Of FGGeneral.Asset_HW_Memory) = HW_Asset_HPE.SNMP_HW_Discover_HPE_iLo_Memory(NetworkAgentID, deviceip, deviceSettings.CredentialSNMP)
                        If IsNothing(hwMemory) = False Then
                            For Each v As FGGeneral.Asset_HW_Memory In hwMemory
                                Console.WriteLine(v.Name + " " + v.Manufacturer + " " + v.Partnumber + " " + v.SerialNumber + " " + v.Size.ToString + " " + v.StatusString)
                            Next
                        Else
                            Console.WriteLine("Error in AssetMemmory")
                        End If

                    Case "39"
                        ' The LDAP test runs with no arguments from Main.
                        LDAP.LDAPTest()

                    Case "40"
                        Console.WriteLine("Netscaler Server discovery")
                        Dim nsip As String

                        Console.Write("Netscaler IP : ")
                        ' The typed address is used only to find the record. The query below uses
                        ' the record's IPAddress.
                        nsip = Console.ReadLine()


                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(nsip)

                        If IsNothing(deviceSettings) = False Then

                            ' The credential is checked, but the returned list is not. A null list
                            ' throws at the sort and ends Main through the outer Catch.
                            If IsNothing(deviceSettings.CredentialSNMP) = False Then
                                ' This uses the agent selected at start rather than the agent
                                ' stored on the device record, unlike options 31 and 32.
                                Dim ServerList As List(Of FGGeneral.Citrix_Server) = Citrix_Netscaler.getSNMP_Citrix_Netscaler_Server_NetworkAgent(NetworkAgentID, deviceSettings.IPAddress, deviceSettings.CredentialSNMP)


                                ' Servers are sorted by full name.
                                ServerList = ServerList.OrderBy(Function(s) s.FullName).ToList


                                ' This finds the length of the longest name, and each name is
                                ' passed with this width so the tab-separated columns line up.
                                Dim longesttext As Integer = Citrix_Netscaler.getLongestTextLengthLength(ServerList.Select(Function(s) s.FullName).ToList)

                                Console.WriteLine("")
                                ' The count prints before the rows, so an empty list shows a count
                                ' of 0 and no rows.
                                Console.WriteLine("Server List count " + ServerList.Count.ToString)
                                Console.WriteLine("")

                                For Each s As FGGeneral.Citrix_Server In ServerList

                                    ' Each row is the padded full name, then IP, state, server
                                    ' name and traffic domain ID, separated by tabs.
                                    Console.WriteLine(Citrix_Netscaler.getStringByLength(s.FullName, longesttext) + Chr(9) + s.IPAddress + Chr(9) + s.State.ToString + Chr(9) + s.ServerName + Chr(9) + s.TrafficDomainId.ToString)
                                Next


                            Else
                                ' Printed when the record exists but has no SNMP credential, and
                                ' no query is then sent.
                                Console.WriteLine("Could not find SNMP Credentials for device!!")
                            End If
                        Else

                            ' Printed when getDeviceSettings returns Nothing for the typed
                            ' address.
                            Console.WriteLine("Could not get the Device information from the server!!")

                        End If

                    Case "41"
                        Console.WriteLine("Netscaler Service discovery")
                        Dim nsip As String

                        Console.Write("Netscaler IP : ")
                        nsip = Console.ReadLine()


                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(nsip)

                        If IsNothing(deviceSettings) = False Then

                            If IsNothing(deviceSettings.CredentialSNMP) = False Then
                                ' As with servers, the returned list is sorted with no null check
                                ' first.
                                Dim ServiceList As List(Of FGGeneral.Citrix_Service) = Citrix_Netscaler.getSNMP_Citrix_Netscaler_Service_NetworkAgent(NetworkAgentID, deviceSettings.IPAddress, deviceSettings.CredentialSNMP)

                                ' Services are sorted busiest first by active connections.
                                ServiceList = ServiceList.OrderByDescending(Function(s) s.ActiveConn).ToList

                                ' Two widths are measured, one for the full service name in the
                                ' first column and one for Name in the fifth, each over the whole
                                ' list.
                                Dim longesttext As Integer = Citrix_Netscaler.getLongestTextLengthLength(ServiceList.Select(Function(s) s.ServiceFullName).ToList)

                                Dim longestfullname As Integer = Citrix_Netscaler.getLongestTextLengthLength(ServiceList.Select(Function(s) s.Name).ToList)

                                Console.WriteLine("")
                                Console.WriteLine("Service List count " + ServiceList.Count.ToString)
                                Console.WriteLine("")

                                For Each s As FGGeneral.Citrix_Service In ServiceList

                                    ' Write calls build the row and WriteLine ends it, so each
                                    ' service prints on one line: full name, three connection
                                    ' counters, name and port.
                                    Console.Write(Citrix_Netscaler.getStringByLength(s.ServiceFullName, longesttext))
                                    Console.Write(Chr(9) + s.ActiveConn.ToString + Chr(9) + s.ActiveTransactions.ToString + Chr(9) + s.EstablishedConn.ToString)
                                    Console.WriteLine(Chr(9) + Citrix_Netscaler.getStringByLength(s.Name, longestfullname) + Chr(9) + s.Port.ToString)


                                Next


                            Else
                                Console.WriteLine("Could not find SNMP Credentials for device!!")
                            End If
                        Else

                            Console.WriteLine("Could not get the Device information from the server!!")

                        End If

                    Case "42"
                        Console.WriteLine("Netscaler ServiceGroup discovery")
                        Dim nsip As String

                        Console.Write("Netscaler IP : ")
                        nsip = Console.ReadLine()


                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(nsip)

                        If IsNothing(deviceSettings) = False Then

                            If IsNothing(deviceSettings.CredentialSNMP) = False Then
                                Dim ServiceGroupList As List(Of FGGeneral.Citrix_ServiceGroup) = Citrix_Netscaler.getSNMP_Citrix_Netscaler_ServiceGroup_NetworkAgent(NetworkAgentID, deviceSettings.IPAddress, deviceSettings.CredentialSNMP)

                                ' Service groups are sorted busiest first by active connections.
                                ServiceGroupList = ServiceGroupList.OrderByDescending(Function(g) g.ActiveConn).ToList

                                ' Widths for the member full name and the group full name are
                                ' measured separately over the whole list.
                                Dim longesttext As Integer = Citrix_Netscaler.getLongestTextLengthLength(ServiceGroupList.Select(Function(s) s.Fullname).ToList)

                                Dim longestfullname As Integer = Citrix_Netscaler.getLongestTextLengthLength(ServiceGroupList.Select(Function(s) s.GroupFullName).ToList)

                                Console.WriteLine("")
                                Console.WriteLine("ServiceGroup List count " + ServiceGroupList.Count.ToString)
                                Console.WriteLine("")

                                For Each s As FGGeneral.Citrix_ServiceGroup In ServiceGroupList

                                    ' Each row is the padded member full name, active and
                                    ' established connections, the padded group name, then primary
                                    ' IP and primary port.
                                    Console.Write(Citrix_Netscaler.getStringByLength(s.Fullname, longesttext))
                                    Console.Write(Chr(9) + s.ActiveConn.ToString + Chr(9) + s.EstablishedConn.ToString)
                                    Console.Write(Chr(9) + Citrix_Netscaler.getStringByLength(s.GroupFullName, longestfullname))
                                    Console.WriteLine(Chr(9) + s.PrimaryIPAddress + Chr(9) + s.PrimaryPort.ToString)


                                Next


                            Else
                                Console.WriteLine("Could not find SNMP Credentials for device!!")
                            End If
                        Else

                            Console.WriteLine("Could not get the Device information from the server!!")

                        End If

                    Case "43"
                        Console.WriteLine("Netscaler vServiceService discovery")
                        Dim nsip As String

                        Console.Write("Netscaler IP : ")
                        nsip = Console.ReadLine()


                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(nsip)

                        If IsNothing(deviceSettings) = False Then

                            If IsNothing(deviceSettings.CredentialSNMP) = False Then
                                Dim vserverList As List(Of FGGeneral.Citrix_vServerService) = Citrix_Netscaler.getSNMP_Citrix_Netscaler_vServerService_NetworkAgent(NetworkAgentID, deviceSettings.IPAddress, deviceSettings.CredentialSNMP)

                                ' Entries are sorted by service hits, highest first.
                                vserverList = vserverList.OrderByDescending(Function(g) g.ServiceHits).ToList

                                ' Three widths are measured: full name, service name and service
                                ' full name, each over the whole list.
                                Dim longesttext As Integer = Citrix_Netscaler.getLongestTextLengthLength(vserverList.Select(Function(s) s.FullName).ToList)

                                Dim longestservice As Integer = Citrix_Netscaler.getLongestTextLengthLength(vserverList.Select(Function(s) s.ServiceName).ToList)

                                Dim longestfullname As Integer = Citrix_Netscaler.getLongestTextLengthLength(vserverList.Select(Function(s) s.ServiceFullName).ToList)

                                Console.WriteLine("")
                                Console.WriteLine("vServerService List count " + vserverList.Count.ToString)
                                Console.WriteLine("")

                                For Each s As FGGeneral.Citrix_vServerService In vserverList

                                    ' Each row is the padded full name, service hits, persistent
                                    ' hits and weight, the padded service full name, then the
                                    ' padded service name.
                                    Console.Write(Citrix_Netscaler.getStringByLength(s.FullName, longesttext))
                                    Console.Write(Chr(9) + s.ServiceHits.ToString + Chr(9) + s.PersistentHits.ToString + Chr(9) + s.Weight.ToString)
                                    Console.Write(Chr(9) + Citrix_Netscaler.getStringByLength(s.ServiceFullName, longestfullname))
                                    Console.WriteLine(Chr(9) + Citrix_Netscaler.getStringByLength(s.ServiceName, longestservice))


                                Next


                            Else
                                Console.WriteLine("Could not find SNMP Credentials for device!!")
                            End If
                        Else

                            Console.WriteLine("Could not get the Device information from the server!!")

                        End If

                    Case "44"
                        Console.WriteLine("Netscaler vServer discovery")
                        Dim nsip As String

                        Console.Write("Netscaler IP : ")
                        nsip = Console.ReadLine()


                        Console.WriteLine("")
                        Dim deviceSettings As FGGeneral.DeviceSettings = mgr.getDeviceSettings(nsip)

                        If IsNothing(deviceSettings) = False Then

                            If IsNothing(deviceSettings.CredentialSNMP) = False Then
                                ' As in the other table options, the agent chosen at start is
                                ' used, and a null list throws at the sort.
                                Dim vserverList As List(Of FGGeneral.Citrix_vServer) = Citrix_Netscaler.getSNMP_Citrix_Netscaler_vServer_NetworkAgent(NetworkAgentID, deviceSettings.IPAddress, deviceSettings.CredentialSNMP)

                                vserverList = vserverList.OrderByDescending(Function(g) g.TotalRequests).ToList

                                ' Only one width is measured, for Name, because it is the only
                                ' padded column.
                                Dim longesttext As Integer = Citrix_Netscaler.getLongestTextLengthLength(vserverList.Select(Function(s) s.Name).ToList)

                                Console.WriteLine("")
                                Console.WriteLine("vServer List count " + vserverList.Count.ToString)
                                Console.WriteLine("")

                                For Each s As FGGeneral.Citrix_vServer In vserverList

                                    ' Each row is the padded name, IP, port, state, current client
                                    ' connections and total requests.
                                    Console.Write(Citrix_Netscaler.getStringByLength(s.Name, longesttext))
                                    Console.Write(Chr(9) + s.IPAddress + Chr(9) + s.Port.ToString + Chr(9) + s.State.ToString)
                                    Console.WriteLine(Chr(9) + s.CurClntConnections.ToString + Chr(9) + s.TotalRequests.ToString)


                                Next


                            Else
                                Console.WriteLine("Could not find SNMP Credentials for device!!")
                            End If
                        Else

                            Console.WriteLine("Could not get the Device information from the server!!")

                        End If

                    Case Else

                        ' Printed for any text that matches no Case, and Main then ends.
                        Console.WriteLine("Wrong choice !!")
                End Select


            End If

            ' Reached when the Select finishes or an option leaves through Exit Select. Exit Sub
            ' paths and exceptions skip it.
            sw.Stop()
        Catch ex As Exception

            ' Any exception from any option, including failed server calls or a null list in a For
            ' Each, ends the run here with only its message printed.
            Console.WriteLine("Error in Main " + ex.Message.ToString)

        End Try
    End Sub

End Module
