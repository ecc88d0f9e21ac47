' Console diagnostics run against the management layer held in the module field mgr. They
' inventory Cisco entity and stack data, find chart-cache entries that no user dashboard
' references, and exercise network discovery, update paths, syslog bindings, path MTU and
' traceroute through a network agent. Several routines read or overwrite the shared module field
' NetworkAgentID, so the agent used by a later call depends on which routine ran last. Interactive
' routines read console input in a fixed order of prompts. Most routines catch every exception, so
' a failure ends that routine and the menu carries on.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Web
Imports FGGeneral
Imports MongoDB
Imports MongoDB.Driver
Imports MongoDB.Bson

Partial Module Module1

#Region "Command execute"
    ''' <summary>
    ''' Collects ENTITY-MIB physical entries from every device whose settings match the Cisco
    ''' enterprise OID prefix 1.3.6.1.4.1.9. Each device is queried through its network agent when
    ''' it has an agent ID, otherwise directly, with a 5000 ms timeout.
    ''' </summary>
    Private Function CheckCiscoEntityModules() As List(Of SNMP_CiscoEntityPhysical)
        Dim _CollectionResult As New List(Of SNMP_CiscoEntityPhysical)
        Try
            Dim _settingsList As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")
            For Each _setting In _settingsList
                Dim cred As DeviceCredential = _setting.CredentialSNMP
                Dim ip As String = _setting.IPAddress
                ' Overwrites the shared module-level agent ID on each device, so after the loop it
                ' holds the last device's agent.
                NetworkAgentID = _setting.NetworkAgentID

                Console.WriteLine("Hostname " & _setting.HostName & " IP " & _setting.IPAddress)

                Dim _CiscoEntities As List(Of SNMP_CiscoEntityPhysical)

                If Not String.IsNullOrEmpty(_setting.NetworkAgentID) Then
                    _CiscoEntities = NetworkAgent_getCiscoEntityTable(NetworkAgentID, ip, cred, 5000)
                Else
                    _CiscoEntities = getCiscoEntityTable(ip, cred, 5000)
                End If

                If Not IsNothing(_CiscoEntities) Then
                    ' All entries are added to the result; the model-name check below only decides
                    ' which ones are printed as a semicolon-separated line.
                    Dim _newList As List(Of SNMP_CiscoEntityPhysical) = (From c In _CiscoEntities Select c).ToList
                    If Not IsNothing(_newList) Then
                        For Each _itm In _newList
                            If Not String.IsNullOrEmpty(_itm.entPhysicalModelName) Then
                                Console.WriteLine(_setting.HostName & ";" & _setting.IPAddress & ";" & _itm.entPhysicalDescr & ";" & _itm.entPhysicalSerialNum & ";" & _itm.entPhysicalHardwareRev & ";" & _itm.entPhysicalModelName & ";" & CStr(_itm.entPhysicalClass))
                            End If
                        Next
                        _CollectionResult.AddRange(_newList)
                    End If
                End If
            Next

            ' An exception on any device ends the whole scan, and the function returns the
            ' partial list collected so far.
            Return _CollectionResult
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return _CollectionResult
        End Try
    End Function

    ''' <summary>
    ''' Prints the switch stack members and then the stack ports of each Cisco device. Each query
    ''' goes through the device's network agent with a 10000 ms timeout.
    ''' </summary>
    Public Sub getCiscoStackInfo()
        Try
            Dim _settingsList As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")
            For Each _setting In _settingsList
                ' Only devices reached through a talritix are queried. Devices without an agent ID
                ' are skipped silently.
                If Not String.IsNullOrEmpty(_setting.NetworkAgentID) Then
                    Dim cred As DeviceCredential = _setting.CredentialSNMP
                    Dim ip As String = _setting.IPAddress
                    NetworkAgentID = _setting.NetworkAgentID

                    Console.WriteLine("Hostname " & _setting.HostName & " IP " & _setting.IPAddress)
                    ' An exception from either stack query, or a Nothing list, ends the whole sub
                    ' through the empty catch, so later devices are not listed.
                    Dim _switchStack As List(Of SNMP_CiscoStackSwitchInfo) = NetworkAgent_getCiscoStackTable(NetworkAgentID, ip, cred, 10000)
                    Console.WriteLine("Switch Stack")
                    For Each _switch In _switchStack
                        Console.WriteLine("Index " & CStr(_switch.Index) & " Switch Nr " & CStr(_switch.SwitchNumCurrent) & " " & _switch.SwitchMacAddress & "  HW Priority " & CStr(_switch.SwitchHwPriority) & "  SW Priority " & CStr(_switch.SwitchSwPriority) & " Role " & CStr(_switch.SwitchRole))
                    Next

                    Console.WriteLine("")
                    Console.WriteLine("Port Liste")
                    Dim _Ports As List(Of SNMP_CiscoStackPortInfo) = NetworkAgent_getCiscoStackPortInfo(NetworkAgentID, ip, cred, 10000)
                    For Each _port In _Ports
                        Console.WriteLine("Index " & CStr(_port.Index) & " " & _port.StackPortNeighbor & " " & CStr(_port.StackPortOperStatus))
                    Next
                    Console.WriteLine("")
                    Console.WriteLine("")
                End If

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gathers the chart-cache IDs referenced by the dashboards of the profiles the user names. It
    ''' then splits the server's chart-cache configurations into used and unused, lists the unused
    ''' ones and deletes them only after a "y" confirmation.
    ''' </summary>
    Public Sub CheckReportCache()
        Try
            Dim _ReportCacheIDInUse As New List(Of String)
            Dim _FoundReports As New List(Of ChartCacheConf)
            Dim _NotFoundReports As New List(Of ChartCacheConf)
            Console.WriteLine("")
            Console.WriteLine("User Profile Chartcache Check")
            Console.WriteLine("")
            Console.Write("Please enter userprofiles To check user1, user2, user3......")
            ' Entries are trimmed, so "user1, user2" looks up "user2" without the leading space.
            ' Empty input yields one empty name.
            Dim _userprofiles As String() = Split(Console.ReadLine(), ",")
            If Not IsNothing(_userprofiles) Then
                If _userprofiles.Length > 0 Then
                    For i = 0 To _userprofiles.Length - 1
                        Dim _prf As UserProfile = mgr.loadRemoteUserProfile(_userprofiles(i).Trim)
                        If Not IsNothing(_prf) Then
                            'Load dashboards
                            For Each _DashboardPanelObject As DashBoardPanelObject In _prf.DynamicDashBoardCollection
                                ' Each dashboard layout is stored as Base64 text that decodes to
                                ' XML. The bytes are read back through a StreamReader, which uses
                                ' its default encoding detection.
                                Dim _DockBase64 As String = _DashboardPanelObject.DockBase64
                                If Not IsNothing(_DockBase64) Then
                                    Dim _MemStream As New MemoryStream
                                    Dim _Buffer As Byte()
                                    _Buffer = Convert.FromBase64String(_DockBase64)
                                    _MemStream.Write(_Buffer, 0, _Buffer.Length)
                                    _MemStream.Position = 0
                                    Dim sr As New System.IO.StreamReader(_MemStream)
                                    Dim _Xml As String = sr.ReadToEnd

                                    Dim doc As XmlDocument = New XmlDocument()
                                    doc.LoadXml(_Xml)

                                    ' Contents entries are taken only from the children of the
                                    ' root element of the document.
                                    If doc.ChildNodes.Count > 1 Then
                                        Dim listNodes As XmlNodeList = doc.DocumentElement.ChildNodes

                                        For Each _itm As XmlNode In listNodes
                                            If _itm.Name = "Contents" Then
                                                Dim _Contents As XmlNodeList = _itm.ChildNodes
                                                For Each _cItm As XmlNode In _Contents
                                                    If Not String.IsNullOrEmpty(_cItm.Attributes("PersistString").Value.ToString) Then
                                                        ' PersistString is split on single spaces and the
                                                        ' second token is taken as the cache ID. For
                                                        ' example, "Panel abc" records "abc"; a value with
                                                        ' no space records nothing.
                                                        Dim _splite() As String = Split(_cItm.Attributes("PersistString").Value.ToString, " ")
                                                        If _splite.Length > 1 Then
                                                            _ReportCacheIDInUse.Add(_splite(1))
                                                        End If

                                                    End If

                                                Next
                                            End If
                                        Next
                                    End If
                                End If

                            Next

                        End If
                    Next
                    Console.WriteLine("")
                    Console.WriteLine("Found dashboard objects " & _ReportCacheIDInUse.Count)
                    Console.WriteLine("")
                    Dim _ChartCacheList As New ArrayList
                    ' The ArrayList above stays empty, and the chart-cache list call's return
                    ' value is discarded; only the configuration collection below is used for
                    ' matching.
                    mgr.getChartCacheListFromServer()
                    Dim _ChartCacheConfList As ChartCacheConfCollection = mgr.getChartCacheConfListFromServer()

                    For Each _itm As ChartCacheConf In _ChartCacheConfList
                        ' Matching is case-insensitive, so IDs differing only in letter case count
                        ' as used.
                        If ChartCacheIDExist(_ReportCacheIDInUse, _itm.ChartCacheID) Then
                            _FoundReports.Add(_itm)
                        Else
                            _NotFoundReports.Add(_itm)
                        End If
                    Next
                    Console.WriteLine("")
                    Console.WriteLine("Total in chartCache " & _ChartCacheConfList.Count)
                    Console.WriteLine("Used ID in ChartCache " & _FoundReports.Count)
                    Console.WriteLine("Not Used ID in Chartcache " & _NotFoundReports.Count)
                    Console.WriteLine("")

                    Console.WriteLine("")
                    For Each _crt As ChartCacheConf In _NotFoundReports
                        ' deviceip is stored numerically and converted back to dotted form for
                        ' display.
                        Console.WriteLine(_crt.MonitorType.ToString & " " & FGGeneral.mdSyslogFunctions.INET_NTOA(_crt.deviceip) & " " & _crt.DashboardDescription & " Response Time " & _crt.LastQueryTime.ToString)
                    Next

                    Console.WriteLine("")
                    Console.WriteLine("")
                    Console.Write("Are you sure you wan't to delete the unused reports y/n : ")
                    ' ToLower makes "Y" and "y" equivalent; any other answer leaves the cache
                    ' untouched.
                    Dim _cmd As String = Console.ReadLine().ToLower

                    If _cmd = "y" Then
                        For Each _crt As ChartCacheConf In _NotFoundReports
                            Console.WriteLine(_crt.MonitorType.ToString & " " & FGGeneral.mdSyslogFunctions.INET_NTOA(_crt.deviceip) & " " & _crt.DashboardDescription & " Response Time " & _crt.LastQueryTime.ToString)
                            ' Removal goes one ID at a time, so an exception partway through
                            ' leaves the earlier removals in place.
                            mgr.RemoveDashboardObjectFromCacheList(_crt.ChartCacheID)
                        Next
                    End If

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the list holds the ID, ignoring case. A Nothing list falls through to the
    ''' function's default False, and a Nothing ID throws on ToLower and returns False from the
    ''' catch.
    ''' </summary>
    Private Function ChartCacheIDExist(ChartCacheList As List(Of String), ChartCacheID As String) As Boolean
        Try
            If Not IsNothing(ChartCacheList) Then
                For Each _itm As String In ChartCacheList
                    If _itm.ToLower = ChartCacheID.ToLower Then
                        Return True
                    End If
                Next
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the device settings assigned to the given agent ID; a Nothing result is skipped.
    ''' </summary>
    Public Sub ShowDevicesManagedByNetworkAgent(AgentID As String)
        Try
            Dim _deviceSettingList As List(Of DeviceSettings) = mgr.getDeviceSettingsByNetworkAgentID(AgentID)


            If Not IsNothing(_deviceSettingList) Then
                For Each _device In _deviceSettingList

                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds a discovery job from console answers covering the IP range and scan methods, and
    ''' attaches all stored device credentials. It then either schedules the job or runs a scan
    ''' locally and prints the counts and duration.
    ''' </summary>
    Public Sub TestNetDiscovery()
        Try

            Dim _w As New Stopwatch
            _w.Start()
            Dim _credentials As List(Of DeviceCredential) = mgr.GetAllDeviceCredentials
            Dim discoverySettings As New DiscoverySettings
            discoverySettings.Descriptions = "Discovery Test"
            ' The job runs under whatever agent ID the module field holds at this moment.
            discoverySettings.NetworkAgentID = NetworkAgentID
            discoverySettings.SNMPTimeout = 10
            discoverySettings.ICMPTimeout = 25
            discoverySettings.WMITimeout = 25

            Dim StartIP As String = ""
            Dim EndIP As String = ""

            Console.Write("Enter Start IP : ")
            StartIP = Console.ReadLine
            Console.Write("Enter End IP : ")
            EndIP = Console.ReadLine
            ' Both ends of the range are converted to numeric form with INET_ATON before being
            ' stored.
            discoverySettings.StartIP = INET_ATON(StartIP)
            discoverySettings.EndIP = INET_ATON(EndIP)
            ' Each method is enabled only when the answer equals "Y" ignoring case; an empty
            ' answer or anything else disables it.
            If SelectAndMatch("Use ARP Scanning ", "Y") Then
                discoverySettings.useArp = True
            Else
                discoverySettings.useArp = False
            End If

            If SelectAndMatch("Use Icmp Scanning ", "Y") Then
                discoverySettings.useIcmp = True
            Else
                discoverySettings.useIcmp = False
            End If

            If SelectAndMatch("Use SNMP Scanning ", "Y") Then
                discoverySettings.useSNMP = True
            Else
                discoverySettings.useSNMP = False
            End If

            If SelectAndMatch("Use WMI Scanning ", "Y") Then
                discoverySettings.useWMI = True
            Else
                discoverySettings.useWMI = False
            End If

            discoverySettings.Credentials = _credentials

            Dim _schedule As New ScheduleSettings
            Console.Write("Do you wan't to schedule the scanning ?")
            ' The raw answer is compared case-sensitively, so only a lowercase "y" schedules the
            ' job. "n", "Y" or any other text falls through to the immediate local scan.
            Select Case Console.ReadLine
                Case "y"

                    _schedule.Action = ScheduleActions.ExecuteNetworkDevicesScanning
                    _schedule.Description = "Network Scanning"
                    _schedule.ScheduleDatetimeType = ScheduleDateTimeType.Recurrent_scheduled_One_time
                    _schedule.ScheduleData.Add(discoverySettings)
                    mgr.AddSchedule(_schedule)
                    Console.WriteLine("Press any key to stop monitoring")
                    ' Polls the scanner list every 10 seconds. A key press ends the whole sub, so
                    ' the scheduled path never reaches the local scan below.
                    While True
                        Dim List As List(Of ScannerDeviceCollectionInfo) = mgr.NetScanner_getNetworkScannerlistInfo()
                        If Not IsNothing(List) Then
                            For Each item In List

                            Next
                        End If
                        If Console.KeyAvailable Then
                            Console.ReadKey(True)
                            Exit Sub
                        End If
                        Threading.Thread.Sleep(10000)
                    End While
                Case "n"

            End Select
            Console.WriteLine("Starting Scanning............")
            Console.WriteLine("")
            ' The local scan runs in this process with the same settings, and Scan returns before
            ' the results are printed.
            Dim _TestScanner As New netScannerClass
            _TestScanner.ScanSettings = discoverySettings
            _TestScanner.Scan()
            _w.Stop()

            Console.WriteLine("")
            Console.WriteLine("Devices Found : " & CStr(_TestScanner.DeviceCollection.DiscoveredDevices))
            Console.WriteLine("Devices Not Found : " & CStr(_TestScanner.DeviceCollection.NotDiscoveredetDevices))
            ' The duration comes from the scanner's own tick count, not from the stopwatch started
            ' above.
            Console.WriteLine("Scanning Time : " & getPrettyTimeFromTimeticks(_TestScanner.DeviceCollection.DiscoveryTimeTicks))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sends one HTTPS request to an appliance on port 4343 with a 10000 ms timeout. The request
    ''' asks the appliance to copy its running configuration to an FTP server.
    ''' </summary>
    Public Sub TestCiscoASAFirewall()
        Try
            Dim cmd As String = "/admin/exec/copy /noconfirm running-config ftp://cisco:<ftp-password>@10.1.101.211/testfirewall1.txt"
            HTTPTest(WebProtocols.HTTPS, "10.1.101.25:4343", cmd, 10000, "<username>", "<password>", "")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads every update path, then adds a network-agent update path. The existence check keeps
    ''' repeated runs from adding a duplicate entry.
    ''' </summary>
    Public Sub UpdatePathTest()
        Try
            Dim _updatePathList As List(Of UpdatePath) = mgr.getAllUpdatePathsAsList
            For Each _itm In _updatePathList

            Next
            Dim updatepath As New UpdatePath
            updatepath.Description = "Windows Agent Update"
            updatepath.Path = "http://www.updates.example/download/Updateagent/4.5.1"
            updatepath.PathType = UpdatePathtypes.NetworkAgent
            If Not mgr.checkUpdatePathExist(updatepath) Then
                mgr.AddUpdatePath(updatepath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts a syslog server binding on the current agent and reads back its bindings and log
    ''' configurations. It then adds a configuration that relays to a server and logs to file,
    ''' filtered to one message ID.
    ''' </summary>
    Public Sub NetworkAgentBindingTest()
        Try

            mgr.NetworkAgent_StartSyslogServerBinding(NetworkAgentID, "0fa9125b-3d95-4c02-949c-b3bc0fa1c80a")
            Dim _bindings As List(Of String) = mgr.NetworkAgent_getSyslogserverBindingsAsList(NetworkAgentID)
            Dim _configList As List(Of SyslogLogConfiguration) = mgr.NetworkAgent_GetSyslogLogConfigurationsAsList(NetworkAgentID)
            Dim _conf As New SyslogLogConfiguration
            _conf.IPAddress = "10.1.101.25"
            _conf.RelayToServer = True
            _conf.LogToFile = True
            _conf.Filter.Add("%ASA-7-106100")
            mgr.NetworkAgent_AddSyslogLogconfguration(NetworkAgentID, _conf)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Prints the prompt and returns True only when the reply equals Match ignoring case. An empty
    ''' or different reply falls through to the function's default False.
    ''' </summary>
    Function SelectAndMatch(Message As String, Match As String) As Boolean
        Try
            Console.Write(Message)
            Dim _cmd As String = Console.ReadLine()
            If Not String.IsNullOrEmpty(_cmd) Then
                If _cmd.ToLower = Match.ToLower Then
                    Return True
                End If
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads a 1-based agent number. For example, with three agents "2" selects AgentList(1) and
    ''' stores it in the module field NetworkAgentID.
    ''' </summary>
    Function SelectAgentID(AgentList As ArrayList) As Boolean
        Try
            Console.Write("Select agent : ")
            Dim _idx As String = Console.ReadLine
            If Not String.IsNullOrEmpty(_idx) Then
                Dim _nr As Integer = CInt(_idx)
                If _nr > 0 And _nr <= AgentList.Count Then
                    NetworkAgentID = CStr(AgentList(_nr - 1))
                    Return True
                Else
                    ' "0" keeps the current agent and still returns True. Out-of-range numbers
                    ' return False, and non-numeric input throws in CInt and also returns False.
                    If _nr = 0 Then
                        Return True
                    End If
                    Return False
                End If
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends pings through the agent with the don't-fragment flag set and payload sizes from 1430
    ''' to 1476 bytes. It stops at the first reply reporting PacketTooBig.
    ''' </summary>
    Public Sub PathMTUTest(NetworkAgentID As String, Host As String)
        Try
            Dim options As New PingOptions(128, True)
            Dim MaxMTU As Integer = 1430
            For i = MaxMTU To (MaxMTU + 46)
                Dim _pingres As PingReplyStatus = mgr.NetworkAgent_PingWithOptions(NetworkAgentID, Host, 1000, 128, True, i)
                ' The printed MTU adds 28 bytes, the 20-byte IPv4 header plus the 8-byte ICMP
                ' header, so a 1472-byte payload reports 1500.
                Console.WriteLine("Reply from Ping : Buffer = " & CStr(_pingres.Buffer.Count) & " Max MTU = " & CStr(i + 28) & " " & _pingres.StatusText & " RTT " & _pingres.RTT.ToString)
                If _pingres.StatusText = "PacketTooBig" Then
                    Exit For
                End If
            Next


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a traceroute by pinging through the agent with TTL 1, 2 and so on up to TTL, one ping
    ''' per value, and returns the collected text. An empty agent ID returns an empty string, and an
    ''' exception returns Nothing.
    ''' </summary>
    Public Function TracerouteTest(NetworkAgentID As String, Host As String, TTL As Integer, Timeout As Integer, resolveDNS As Boolean)
        Try
            Dim sb As New StringBuilder()
            Dim data As String = "abcdefghijklmopqrstuvwabcdefghi"
            Dim buffer As Byte() = Encoding.ASCII.GetBytes(data)
            Dim timeout1 As Integer = Timeout
            If Not String.IsNullOrEmpty(NetworkAgentID) Then
                For i As Integer = 1 To TTL
                    Dim options As New PingOptions(i, True)
                    ' Each probe uses the hop's TTL without the don't-fragment flag and passes 0
                    ' as the size argument; the ASCII buffer built above is never sent.
                    Dim _pingres As PingReplyStatus = mgr.NetworkAgent_PingWithOptions(NetworkAgentID, Host, Timeout, i, False, 0)
                    If _pingres.Status Then
                        sb.Append("Address: " + _pingres.IPAddress.ToString())
                        sb.Append(Microsoft.VisualBasic.vbNewLine)
                        sb.Append("RoundTrip time: " & CStr(_pingres.RTT))
                        sb.Append(Microsoft.VisualBasic.vbNewLine)
                        sb.Append("Time to live: " & CStr(_pingres.TTL))
                        sb.Append(Microsoft.VisualBasic.vbNewLine)

                        sb.Append("Buffer size: " & CStr(_pingres.Buffer.Length))
                        sb.Append(Microsoft.VisualBasic.vbNewLine)

                    Else
                        ' A failed probe with no responding address is shown as "*". Otherwise the
                        ' intermediate router's address and RTT are recorded.
                        If String.IsNullOrEmpty(_pingres.IPAddress) Then
                            Console.WriteLine("*")
                            sb.Append("*")
                            sb.Append(Microsoft.VisualBasic.vbNewLine)
                        Else
                            sb.Append(_pingres.IPAddress.ToString & " ms " & CStr(_pingres.RTT))
                            sb.Append(Microsoft.VisualBasic.vbNewLine)
                        End If

                        Console.WriteLine(_pingres.Status)
                    End If
                Next
            End If


            Console.WriteLine(sb.ToString)
            Return sb.ToString
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks the Cisco VLAN membership column and turns each row into an ifIndex and VLAN ID pair.
    ''' </summary>
    Public Function NetworkAgent_getCiscoVlanAccessByIfIndex(NetworkAgentID As String, ip As String, Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_InterfaceAccess)
        Dim _SNMPData As New List(Of SNMP_Walk_Data)
        Dim _WalkData As New List(Of SNMP_InterfaceAccess)
        Try
            '.1.3.6.1.4.1.9.9.68.1.2.2.1.2
            _SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.3.6.1.4.1.9.9.68.1.2.2.1.2", Cred, Timeout, SNMPWalkMethod.snmpbulkwalk)
            For Each _itm As SNMP_Walk_Data In _SNMPData
                Dim _idx As Long
                Dim _vni As New SNMP_InterfaceAccess
                ' Removes a leading dot so the last component after splitting is the index. For
                ' example, ".1.3.6.1.4.1.9.9.68.1.2.2.1.2.10101" with value "20" yields IfIndex
                ' 10101 and VlanId 20.
                If _itm.OID.StartsWith(".") Then
                    _itm.OID = Right(_itm.OID, _itm.OID.Length - 1)
                End If
                Dim _spl As String() = Split(_itm.OID, ".")
                ' The index is parsed as Long and then narrowed with CInt, which throws when the
                ' value is above Integer.MaxValue. A non-numeric value also throws, ending the
                ' loop and returning the rows parsed so far.
                _idx = CLng(_spl(_spl.Length - 1))
                _vni.IfIndex = CInt(_idx)
                _vni.VlaNId = CInt(_itm.Value)
                _WalkData.Add(_vni)
            Next
            Return _WalkData
        Catch ex As Exception
            Return _WalkData
        Finally
            ' The return value is already captured before Finally runs, so clearing these locals
            ' does not empty the list the caller receives.
            _SNMPData = Nothing
            _WalkData = Nothing
        End Try
    End Function
End Module
