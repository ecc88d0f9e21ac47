' Stand-in for the Evtelin management server: ISyslogServerManager for consoles (007 dalteVia), published over
' .NET Remoting (TcpChannel) at tcp://127.0.0.1:3897/SyslogServerManager. Its data (agents, credentials, devices,
' monitor lists, availability samples, tags, user profiles, chart cache, update paths, VMware infrastructures, service
' contracts, schedules) comes from a fixture file (SyslogServerManager.json beside the exe, see ServerFixture.vb);
' what a console adds or deletes changes that data for the rest of the run, the file is not written. GetDataset does
' not run the SQL (there is no SQL Server here): it returns the rows of the fixture's sample table for the query's
' source table and columns, for the device the query names. The NetworkAgent_* members run the job on the network
' agent through the agent's own class CallBackEvtelinNetworkAgent (005 GartaDor), loaded into this process, because
' Mono's WCF makes two-way callbacks only inside an operation of the agent's session.
Imports System.Data
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Text.RegularExpressions
Imports FGGeneral

''' <summary>
''' Answers the console-facing interface calls from the loaded fixture, and changes to that data
''' stay in memory for the rest of the run. StartConsoleHost builds the manager from the fixture and
''' agent paths, then StartRemotingHost registers a TCP channel and publishes the one instance, with
''' no lease expiry. Every NetworkAgent_* call first checks the agent ID against the fixture's agent
''' list, then calls the agent object by late binding. That agent object is created from the agent
''' assembly on first use, under a lock, and kept for later calls. If the load fails, Agent stays
''' Nothing, so the next call tries again, and meanwhile the callers, including the LLDP discovery
''' and SNMPWalkSubtree2, get Nothing.
''' </summary>
Public Class SyslogServerManager
    Inherits MarshalByRefObject
    Implements ISyslogServerManager

    Private ReadOnly Data As ServerFixture
    Private ReadOnly AgentPath As String
    Private Agent As Object

    Public Sub New(Fixture As ServerFixture, AgentAssemblyPath As String)
        Data = Fixture
        AgentPath = AgentAssemblyPath
    End Sub

    ''' <summary>Publishes Manager at tcp://Address:Port/SyslogServerManager.</summary>
    Public Shared Function StartRemotingHost(Manager As SyslogServerManager, Address As String, Port As Integer) As TcpChannel
        Dim props As New Hashtable
        props("name") = "SyslogServerManager"
        props("port") = Port
        props("bindTo") = Address
        Dim serverProvider As New BinaryServerFormatterSinkProvider
        serverProvider.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full
        Dim channel As New TcpChannel(props, New BinaryClientFormatterSinkProvider, serverProvider)
        ChannelServices.RegisterChannel(channel, False)
        RemotingServices.Marshal(Manager, "SyslogServerManager", GetType(ISyslogServerManager))
        Return channel
    End Function

    ''' <summary>The published object lives as long as the process.</summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

#Region "Network agents"

    ''' <summary>
    ''' The agent's class CallBackEvtelinNetworkAgent, loaded from GartaDor.exe on first use; Nothing when the agent ID is
    ''' not a registered agent or the assembly cannot be loaded.
    ''' </summary>
    Private Function GetAgent(NetworkAgentID As String) As Object
        If Not NetworkAgent_Exist(NetworkAgentID) Then
            Print("No registered agent " & NetworkAgentID)
            Return Nothing
        End If
        SyncLock Me
            If IsNothing(Agent) Then
                Try
                    Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(AgentPath)
                    Agent = Activator.CreateInstance(asm.GetType("GartaDor.CallBackEvtelinNetworkAgent", True))
                    ' What the agent's service start sets up for its jobs: its folder (here the folder this stand-in
                    ' runs in, where the agent leaves its SNMPWalk_* files) and its debug event log.
                    asm.GetType("GartaDor.Startup", True).GetField("AgentPath").SetValue(Nothing, Environment.CurrentDirectory)
                    asm.GetType("GartaDor.mddefaults", True).GetMethod("initDebugEventlog").Invoke(Nothing, Nothing)
                Catch ex As Exception
                    Print("Cannot load the agent from " & AgentPath & ": " & ex.Message)
                End Try
            End If
            Return Agent
        End SyncLock
    End Function

    Public Function NetworkAgent_getRunningNetworkAgentsList() As List(Of NetworkAgentLocalDevice) Implements ISyslogServerManager.NetworkAgent_getRunningNetworkAgentsList
        Print("NetworkAgent_getRunningNetworkAgentsList")
        Return Data.Agents
    End Function

    Public Function NetworkAgent_Exist(NetworkAgentID As String) As Boolean Implements ISyslogServerManager.NetworkAgent_Exist
        Return Not String.IsNullOrEmpty(NetworkAgentID) AndAlso Data.Agents.Any(Function(a) a.NetworkAgentID = NetworkAgentID)
    End Function

    Public Function NetworkAgent_SNMPWalk(NetworkAgentID As String, IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Optional Method As SNMPWalkMethod = SNMPWalkMethod.WalkDefault) As List(Of SNMP_Walk_Data) Implements ISyslogServerManager.NetworkAgent_SNMPWalk
        Print("NetworkAgent_SNMPWalk " & NetworkAgentID & " " & IPAddress & " " & OID)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentSNMPWalk(IPAddress, OID, Cred, Timeout, Method)
    End Function

    Public Function NetworkAgent_SNMPGet(NetworkAgentID As String, IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer) As SNMP_Data Implements ISyslogServerManager.NetworkAgent_SNMPGet
        Print("NetworkAgent_SNMPGet " & NetworkAgentID & " " & IPAddress & " " & OID)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentSNMPget(IPAddress, OID, Cred, Timeout)
    End Function

    Public Function NetworkAgent_SNMPgetArray(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data) Implements ISyslogServerManager.NetworkAgent_SNMPgetArray
        Print("NetworkAgent_SNMPgetArray " & NetworkAgentID & " " & IPAddress)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentSNMPgetArray(IPAddress, SNMPValues, Cred, Timeout)
    End Function

    Public Function NetworkAgent_SNMPgetnextArray(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data) Implements ISyslogServerManager.NetworkAgent_SNMPgetnextArray
        Print("NetworkAgent_SNMPgetnextArray " & NetworkAgentID & " " & IPAddress)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentSNMPgetnextArray(IPAddress, SNMPValues, Cred, Timeout)
    End Function

    Public Function NetworkAgent_SNMPSet(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data Implements ISyslogServerManager.NetworkAgent_SNMPSet
        Print("NetworkAgent_SNMPSet " & NetworkAgentID & " " & IPAddress)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentSNMPset(IPAddress, SNMPValues, Cred, Timeout)
    End Function

    Public Function NetworkAgent_Ping(NetworkAgentID As String, IPAddress As String, Timeout As Integer) As PingReplyStatus Implements ISyslogServerManager.NetworkAgent_Ping
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentPing(IPAddress, Timeout)
    End Function

    Public Function NetworkAgent_PingArp(NetworkAgentID As String, IPAddress As String) As PingReplyStatus Implements ISyslogServerManager.NetworkAgent_PingArp
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentPingArp(IPAddress)
    End Function

    Public Function NetworkAgent_PingWithOptions(NetworkAgentID As String, IPAddress As String, Timeout As Integer, TTL As Integer, DontFragment As Boolean, MTUSize As Integer) As PingReplyStatus Implements ISyslogServerManager.NetworkAgent_PingWithOptions
        Print("NetworkAgent_PingWithOptions " & NetworkAgentID & " " & IPAddress & " " & MTUSize)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentPingWithOptions(IPAddress, Timeout, TTL, DontFragment, MTUSize)
    End Function

    Public Function NetworkAgent_GetDNSName(NetworkAgentID As String, IPAddress As String) As String Implements ISyslogServerManager.NetworkAgent_GetDNSName
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentGetDNSName(IPAddress)
    End Function

    Public Function NetworkAgent_WMIQuery(NetworkAgentID As String, IPAddress As String, Credential As DeviceCredential, WMIQuery As String) As DataSet Implements ISyslogServerManager.NetworkAgent_WMIQuery
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentWMIQuery(IPAddress, Credential, WMIQuery)
    End Function

    Public Function NetworkAgent_LdapQuery(NetworkAgentID As String, Hostname As String, Timeout As Integer, Cred As DeviceCredential, Query As String, BaseDN As String, PropertiesToLoad As List(Of String)) As LDAPResults Implements ISyslogServerManager.NetworkAgent_LdapQuery
        Print("NetworkAgent_LdapQuery " & NetworkAgentID & " " & Hostname & " " & Query)
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentLdapQuery(Hostname, Timeout, Cred, Query, BaseDN, PropertiesToLoad)
    End Function

    Public Sub NetworkAgent_StartSyslogServerBinding(NetworkAgentID As String, BindingID As String) Implements ISyslogServerManager.NetworkAgent_StartSyslogServerBinding
        Dim a As Object = GetAgent(NetworkAgentID)
        If Not IsNothing(a) Then a.NetworkAgentStartSyslogServerBinding(BindingID)
    End Sub

    Public Function NetworkAgent_getSyslogserverBindingsAsList(NetworkAgentID As String) As List(Of String) Implements ISyslogServerManager.NetworkAgent_getSyslogserverBindingsAsList
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Dim bindings As New List(Of String)
        For Each b In a.NetworkAgentGetSyslogServerBindingsAsList()
            bindings.Add(b.ToString)
        Next
        Return bindings
    End Function

    Public Function NetworkAgent_GetSyslogLogConfigurationsAsList(NetworkAgentID As String) As List(Of SyslogLogConfiguration) Implements ISyslogServerManager.NetworkAgent_GetSyslogLogConfigurationsAsList
        Dim a As Object = GetAgent(NetworkAgentID)
        If IsNothing(a) Then Return Nothing
        Return a.NetworkAgentGetSyslogLogConfigurationsAsList()
    End Function

    Public Sub NetworkAgent_AddSyslogLogconfguration(NetworkAgentID As String, LogConfiguration As SyslogLogConfiguration) Implements ISyslogServerManager.NetworkAgent_AddSyslogLogconfguration
        Dim a As Object = GetAgent(NetworkAgentID)
        If Not IsNothing(a) Then a.NetworkAgentAddSyslogLogConfiguration(LogConfiguration)
    End Sub

#End Region

#Region "Devices and credentials"

    ''' <summary>A copy of the device record with its credentials filled in from their IDs.</summary>
    Private Function WithCredentials(Device As DeviceSettings) As DeviceSettings
        If IsNothing(Device) Then Return Nothing
        Device.CredentialSNMP = Data.Credentials.FirstOrDefault(Function(c) c.ID = Device.CredentialSNMP_ID)
        Device.CredentialWeb = Data.Credentials.FirstOrDefault(Function(c) c.ID = Device.CredentialWeb_ID)
        Return Device
    End Function

    Public Function getDeviceSettings(IPAddress As String) As DeviceSettings Implements ISyslogServerManager.getDeviceSettings
        Print("getDeviceSettings " & IPAddress)
        Return WithCredentials(Data.Devices.FirstOrDefault(Function(d) d.IPAddress = IPAddress))
    End Function

    Public Function getDeviceSettingsCollection() As DeviceSettingsCollection Implements ISyslogServerManager.getDeviceSettingsCollection
        Print("getDeviceSettingsCollection")
        Dim coll As New DeviceSettingsCollection
        coll.AddRange(Data.Devices.Select(Function(d) WithCredentials(d)))
        Return coll
    End Function

    Public Function getDeviceSettingsByDeviceOID(SysObjectID As String) As List(Of DeviceSettings) Implements ISyslogServerManager.getDeviceSettingsByDeviceOID
        Print("getDeviceSettingsByDeviceOID " & SysObjectID)
        Return Data.Devices.Where(Function(d) Not IsNothing(d.SNMP_SysObjectID) AndAlso d.SNMP_SysObjectID.StartsWith(SysObjectID)).Select(Function(d) WithCredentials(d)).ToList
    End Function

    Public Function getDeviceSettingsByNetworkAgentID(NetworkAgentID As String) As List(Of DeviceSettings) Implements ISyslogServerManager.getDeviceSettingsByNetworkAgentID
        Return Data.Devices.Where(Function(d) d.NetworkAgentID = NetworkAgentID).Select(Function(d) WithCredentials(d)).ToList
    End Function

    Public Function GetAllDeviceCredentials() As List(Of DeviceCredential) Implements ISyslogServerManager.GetAllDeviceCredentials
        Print("GetAllDeviceCredentials")
        Return Data.Credentials
    End Function

    ''' <summary>
    ''' Walks the device's LLDP remote table (LLDP-MIB lldpRemSysName) through its agent and keeps the neighbour names
    ''' found for the device.
    ''' </summary>
    Public Function DiscoverLLDPRemoteNeighboursByDeviceID(DeviceID As String) As ActionResult Implements ISyslogServerManager.DiscoverLLDPRemoteNeighboursByDeviceID
        Print("DiscoverLLDPRemoteNeighboursByDeviceID " & DeviceID)
        Dim result As New ActionResult
        Dim d As DeviceSettings = WithCredentials(Data.Devices.FirstOrDefault(Function(x) x.DeviceID = DeviceID))
        If IsNothing(d) Then
            result.StatusText = "Unknown device"
            Return result
        End If
        Dim walk As List(Of SNMP_Walk_Data) = NetworkAgent_SNMPWalk(d.NetworkAgentID, d.IPAddress, "1.0.8802.1.1.2.1.4.1.1.9", d.CredentialSNMP, 5000, SNMPWalkMethod.WalkWithinSubtree)
        If IsNothing(walk) Then
            result.StatusText = "No answer through agent " & d.NetworkAgentID
            Return result
        End If
        Data.LLDPNeighbours(DeviceID) = walk.Select(Function(w) w.Value.ToString).ToList
        result.Status = True
        result.StatusText = walk.Count & " neighbours"
        Return result
    End Function

    Public Function SNMPGetAllInterfacesByDeviceAsList(IPAddress As String) As List(Of SNMP_Interface) Implements ISyslogServerManager.SNMPGetAllInterfacesByDeviceAsList
        Print("SNMPGetAllInterfacesByDeviceAsList " & IPAddress)
        Return Data.Interfaces.Where(Function(i) i.DeviceIP = IPAddress).Select(Function(i) i.Interface).ToList
    End Function

    ''' <summary>Interfaces whose alias contains IfAlias; Active True keeps those with oper status up (1) only.</summary>
    Public Function SNMPGetAllInterfacesByAliasAsList(IfAlias As String, Active As Tristates) As List(Of SNMP_Interface) Implements ISyslogServerManager.SNMPGetAllInterfacesByAliasAsList
        Print("SNMPGetAllInterfacesByAliasAsList " & IfAlias & " " & Active.ToString)
        Dim found = Data.Interfaces.Where(Function(i) Not IsNothing(i.IfAlias) AndAlso i.IfAlias.IndexOf(IfAlias, StringComparison.OrdinalIgnoreCase) >= 0).Select(Function(i) i.Interface)
        If Active = Tristates.True Then found = found.Where(Function(i) i.IfOperStatus = 1)
        Dim list = found.ToList
        Print("  " & list.Count & " interface(s)")
        Return list
    End Function

    Public Function getSNMP_MacAddresTableAsList(DeviceID As String, VlanID As Integer) As List(Of SNMP_MacAddressTable) Implements ISyslogServerManager.getSNMP_MacAddresTableAsList
        Print("getSNMP_MacAddresTableAsList " & DeviceID & " " & VlanID)
        Dim list = Data.MacTables.Where(Function(m) m.DeviceID = DeviceID AndAlso (VlanID = 0 OrElse m.Entry.VlanID = VlanID)).Select(Function(m) m.Entry).ToList
        Print("  " & list.Count & " entries")
        Return list
    End Function

    ''' <summary>A walk made by the server itself: it goes through the first registered agent with a v1/v2c credential.</summary>
    Public Function SNMPWalkSubtree2(IPAddress As String, Community As String, Version As Integer, OID As String) As List(Of SNMP_Walk_Data) Implements ISyslogServerManager.SNMPWalkSubtree2
        Dim cred As New DeviceCredential With {.CredentialType = DeviceCredentialType.SNMP, .CommunityRead = Community, .ProtocolVersion = Version, .Timeout = 5000}
        Dim d As DeviceSettings = Data.Devices.FirstOrDefault(Function(x) x.IPAddress = IPAddress)
        If Not IsNothing(d) AndAlso Not IsNothing(WithCredentials(d).CredentialSNMP) Then cred.Port = d.CredentialSNMP.Port
        Dim walk = NetworkAgent_SNMPWalk(Data.Agents.FirstOrDefault()?.NetworkAgentID, IPAddress, OID, cred, 5000, SNMPWalkMethod.WalkWithinSubtree)
        Print("  " & If(IsNothing(walk), "no answer", walk.Count & " rows"))
        Return walk
    End Function

    ''' <summary>WMI cannot run here: the answer is the fixture's sample table for the queried class and host.</summary>
    Public Function WMIQuery(IPAddress As String, Query As String) As DataSet Implements ISyslogServerManager.WMIQuery
        Print("WMIQuery " & IPAddress & " " & Query)
        Return Data.SampleRows(Query, "host", IPAddress)
    End Function

    ''' <summary>Device CLI commands are not run by this stand-in: the command is printed and Nothing returned.</summary>
    Public Function getPIX_CLI(Username As String, Password As String, IPAddress As String, Command As String, Port As Integer) As String Implements ISyslogServerManager.getPIX_CLI
        Print("getPIX_CLI " & IPAddress & ":" & Port & " " & Command)
        Return Nothing
    End Function

#End Region

#Region "Assets"

    Public Function get_Asset_HW_EntityPhysicalBySerialNumber(SerialNumber As String, Limit As Integer) As List(Of SNMP_CiscoEntityPhysical) Implements ISyslogServerManager.get_Asset_HW_EntityPhysicalBySerialNumber
        Print("get_Asset_HW_EntityPhysicalBySerialNumber " & SerialNumber)
        Dim found = Data.Entities.Where(Function(e) Not IsNothing(e.entPhysicalSerialNum) AndAlso e.entPhysicalSerialNum.StartsWith(SerialNumber))
        If Limit > 0 Then found = found.Take(Limit)
        Return found.ToList
    End Function

    Public Function CheckIfExist_Asset_HW_EntityPhysical(DeviceID As String, Index As Long) As ActionResult Implements ISyslogServerManager.CheckIfExist_Asset_HW_EntityPhysical
        Dim exists As Boolean = Data.Entities.Any(Function(e) e.DeviceID = DeviceID AndAlso e.Index = Index)
        Return New ActionResult With {.Status = True, .StatusText = If(exists, "TRUE", "FALSE")}
    End Function

    Public Function Add_Asset_HW_EntityPhysical(Entity As SNMP_CiscoEntityPhysical) As ActionResult Implements ISyslogServerManager.Add_Asset_HW_EntityPhysical
        Print("Add_Asset_HW_EntityPhysical " & Entity.DeviceID & " " & Entity.Index & " " & Entity.entPhysicalName)
        Data.Entities.Add(Entity)
        Return New ActionResult With {.Status = True}
    End Function

    Public Function Asset_ServiceContracts() As List(Of Asset_ServiceContract) Implements ISyslogServerManager.Asset_ServiceContracts
        Print("Asset_ServiceContracts " & Data.ServiceContracts.Count)
        Return Data.ServiceContracts
    End Function

    Public Function Add_Asset_ServiceContract(Contract As Asset_ServiceContract) As ActionResult Implements ISyslogServerManager.Add_Asset_ServiceContract
        Print("Add_Asset_ServiceContract " & Contract.Number & " " & Contract.Description & " " & Contract.StartDate & "-" & Contract.EndDate & " by " & Contract.CreatedBy)
        Data.ServiceContracts.Add(Contract)
        Return New ActionResult With {.Status = True}
    End Function

#End Region

#Region "Monitor lists and availability"

    Public Function getAllMonitorListsFromServer() As List(Of MonitorListInfo) Implements ISyslogServerManager.getAllMonitorListsFromServer
        Print("getAllMonitorListsFromServer")
        Return Data.MonitorLists.Select(Function(m) m.Info).ToList
    End Function

    Public Function getDeviceIPsFromMonitorList(MonitorListID As Integer) As List(Of String) Implements ISyslogServerManager.getDeviceIPsFromMonitorList
        Print("getDeviceIPsFromMonitorList " & MonitorListID)
        Dim ml = Data.MonitorLists.FirstOrDefault(Function(m) m.Info.ID = MonitorListID)
        If IsNothing(ml) Then Return New List(Of String)
        Return ml.Devices.Select(Function(ip) mdSyslogFunctions.INET_ATON(ip).ToString).ToList
    End Function

    Public Function getMonitorsFromMonitorList(MonitorListID As Integer) As List(Of MonitorListItem) Implements ISyslogServerManager.getMonitorsFromMonitorList
        Print("getMonitorsFromMonitorList " & MonitorListID)
        Dim ml = Data.MonitorLists.FirstOrDefault(Function(m) m.Info.ID = MonitorListID)
        If IsNothing(ml) Then Return New List(Of MonitorListItem)
        Return ml.Monitors
    End Function

    Public Function getMonitorAvailabilityStatus(MonitorID As Integer, TimeRange As PredefinedReportTime) As AvailabilityByMonitor Implements ISyslogServerManager.getMonitorAvailabilityStatus
        Print("getMonitorAvailabilityStatus " & MonitorID & " " & TimeRange.ToString)
        Dim found As AvailabilityByMonitor = Data.MonitorAvailability.FirstOrDefault(Function(m) m.MonitorID = MonitorID AndAlso m.TimeRange = TimeRange)
        If Not IsNothing(found) Then Print("  " & found.AvailabilityPercent & "%")
        Return found
    End Function

    Public Function GetDataset(Query As String, StartRecord As Integer, MaxRecords As Integer, TableName As String, Username As String, Password As String) As DataSetResult Implements ISyslogServerManager.GetDataset
        Dim m As Match = Regex.Match(Query, "device = (\d+)")
        Dim ds As DataSet = Data.SampleRows(Query, "device", If(m.Success, m.Groups(1).Value, Nothing))
        Print("GetDataset " & If(m.Success, "device " & m.Groups(1).Value & " ", "") & If(IsNothing(ds), "no sample table", ds.Tables(0).Rows.Count & " rows"))
        Return New DataSetResult With {.Data = ds}
    End Function

#End Region

#Region "Maintenance and tags"

    Public Function Maint_DeviceEnterMaintenanceModeByDeviceName(DeviceName As String, Username As String, Comment As String, UseEndTime As Boolean, EndTime As Date) As ActionResult Implements ISyslogServerManager.Maint_DeviceEnterMaintenanceModeByDeviceName
        Dim d = Data.Devices.FirstOrDefault(Function(x) String.Equals(x.HostName, DeviceName, StringComparison.OrdinalIgnoreCase))
        If IsNothing(d) Then
            Print("Maint_DeviceEnterMaintenanceModeByDeviceName " & DeviceName & ": unknown device")
            Return New ActionResult With {.StatusText = "Unknown device"}
        End If
        If Not Data.Maintenance.Contains(d.DeviceID) Then Data.Maintenance.Add(d.DeviceID)
        Print("Maint_DeviceEnterMaintenanceModeByDeviceName " & DeviceName & " by " & Username & ": " & Data.Maintenance.Count & " device(s) in maintenance")
        Return New ActionResult With {.Status = True}
    End Function

    Public Function Maint_DeviceExitMaintenanceModeByDeviceName(DeviceName As String, Username As String) As ActionResult Implements ISyslogServerManager.Maint_DeviceExitMaintenanceModeByDeviceName
        Dim d = Data.Devices.FirstOrDefault(Function(x) String.Equals(x.HostName, DeviceName, StringComparison.OrdinalIgnoreCase))
        If IsNothing(d) Then
            Print("Maint_DeviceExitMaintenanceModeByDeviceName " & DeviceName & ": unknown device")
            Return New ActionResult With {.StatusText = "Unknown device"}
        End If
        Data.Maintenance.Remove(d.DeviceID)
        Print("Maint_DeviceExitMaintenanceModeByDeviceName " & DeviceName & " by " & Username & ": " & Data.Maintenance.Count & " device(s) in maintenance")
        Return New ActionResult With {.Status = True}
    End Function

    Public Function Tags_CheckIfExist_ByTagName(TagName As String) As ActionResult Implements ISyslogServerManager.Tags_CheckIfExist_ByTagName
        Dim exists As Boolean = Data.Tags.Any(Function(t) t.TagName = TagName)
        Print("Tags_CheckIfExist_ByTagName " & TagName & ": " & exists.ToString)
        Return New ActionResult With {.Status = True, .StatusText = If(exists, "TRUE", "FALSE")}
    End Function

    Public Function Tags_Add_Tag(TagName As String, TagDescription As String) As ActionResult Implements ISyslogServerManager.Tags_Add_Tag
        Dim tag As New TagData With {.TagID = If(Data.Tags.Count = 0, 1, Data.Tags.Max(Function(t) t.TagID) + 1), .TagName = TagName, .TagDescription = TagDescription}
        Data.Tags.Add(tag)
        Print("Tags_Add_Tag " & tag.TagID & " " & TagName)
        Return New ActionResult With {.Status = True, .StatusText = tag.TagID.ToString}
    End Function

    Public Function Tags_Get_All_Tags() As List(Of TagData) Implements ISyslogServerManager.Tags_Get_All_Tags
        Return Data.Tags
    End Function

#End Region

#Region "User profiles and chart cache"

    Public Function loadRemoteUserProfile(UserName As String) As UserProfile Implements ISyslogServerManager.loadRemoteUserProfile
        Dim p As UserProfile = Data.UserProfiles.FirstOrDefault(Function(u) u.UserName = UserName)
        Print("loadRemoteUserProfile """ & UserName & """: " & If(IsNothing(p), "not found", p.DynamicDashBoardCollection.Count & " dashboard(s)"))
        Return p
    End Function

    Public Function getChartCacheListFromServer() As List(Of String) Implements ISyslogServerManager.getChartCacheListFromServer
        Return Data.ChartCache.Select(Function(c) c.ChartCacheID).ToList
    End Function

    Public Function getChartCacheConfListFromServer() As ChartCacheConfCollection Implements ISyslogServerManager.getChartCacheConfListFromServer
        Print("getChartCacheConfListFromServer " & Data.ChartCache.Count)
        Return Data.ChartCache
    End Function

    Public Function RemoveDashboardObjectFromCacheList(ChartCacheID As String) As Boolean Implements ISyslogServerManager.RemoveDashboardObjectFromCacheList
        Dim removed As Integer = Data.ChartCache.RemoveAll(Function(c) c.ChartCacheID = ChartCacheID)
        Print("RemoveDashboardObjectFromCacheList " & ChartCacheID & ": " & removed & " removed, " & Data.ChartCache.Count & " left")
        Return removed > 0
    End Function

#End Region

#Region "Schedules and network scanner"

    Public Function AddSchedule(Schedule As ScheduleSettings) As ActionResult Implements ISyslogServerManager.AddSchedule
        Data.Schedules.Add(Schedule)
        Dim settings As DiscoverySettings = Schedule.ScheduleData.OfType(Of DiscoverySettings).FirstOrDefault
        Print("AddSchedule " & Schedule.Action.ToString & " """ & Schedule.Description & """ " & Schedule.ScheduleDatetimeType.ToString &
              If(IsNothing(settings), "", " " & mdSyslogFunctions.INET_NTOA(settings.StartIP) & "-" & mdSyslogFunctions.INET_NTOA(settings.EndIP) & " SNMP " & settings.useSNMP & " ICMP " & settings.useIcmp & " ARP " & settings.useArp & " WMI " & settings.useWMI) &
              ": " & Data.Schedules.Count & " schedule(s)")
        Return New ActionResult With {.Status = True}
    End Function

    ''' <summary>The network scans scheduled so far.</summary>
    Public Function NetScanner_getNetworkScannerlistInfo() As List(Of ScannerDeviceCollectionInfo) Implements ISyslogServerManager.NetScanner_getNetworkScannerlistInfo
        Print("NetScanner_getNetworkScannerlistInfo")
        Return Data.Schedules.Where(Function(s) s.Action = ScheduleActions.ExecuteNetworkDevicesScanning).Select(Function(s) New ScannerDeviceCollectionInfo With {.Description = s.Description}).ToList
    End Function

#End Region

#Region "Update paths"

    Public Function getAllUpdatePathsAsList() As List(Of UpdatePath) Implements ISyslogServerManager.getAllUpdatePathsAsList
        Return Data.UpdatePaths
    End Function

    Public Function checkUpdatePathExist(Path As UpdatePath) As Boolean Implements ISyslogServerManager.checkUpdatePathExist
        Return Data.UpdatePaths.Any(Function(p) p.Path = Path.Path AndAlso p.PathType = Path.PathType)
    End Function

    Public Function AddUpdatePath(Path As UpdatePath) As ActionResult Implements ISyslogServerManager.AddUpdatePath
        Print("AddUpdatePath " & Path.Path)
        Data.UpdatePaths.Add(Path)
        Return New ActionResult With {.Status = True}
    End Function

#End Region

#Region "Virtual infrastructure"

    Public Function vm_getAllvmInfrastructureConfigurations() As List(Of vmInfrastructureConfiguration) Implements ISyslogServerManager.vm_getAllvmInfrastructureConfigurations
        Print("vm_getAllvmInfrastructureConfigurations")
        Return Data.vmInfrastructures.Select(Function(v) v.Configuration).ToList
    End Function

    Public Function vm_DiscoverHostsFromVirtualInfrastructureConnection(vmInfrastructureID As String) As List(Of vmHost) Implements ISyslogServerManager.vm_DiscoverHostsFromVirtualInfrastructureConnection
        Print("vm_DiscoverHostsFromVirtualInfrastructureConnection " & vmInfrastructureID)
        Return Data.vmInfrastructures.Where(Function(v) v.Configuration.vmInfrastructureID = vmInfrastructureID).SelectMany(Function(v) v.Hosts).ToList
    End Function

    Public Function vm_getInfrastructureHostsByVirtualInfrastructureID(vmInfrastructureID As String) As List(Of vmInfrastructureHost) Implements ISyslogServerManager.vm_getInfrastructureHostsByVirtualInfrastructureID
        Print("vm_getInfrastructureHostsByVirtualInfrastructureID " & vmInfrastructureID)
        Return Data.vmInfrastructures.Where(Function(v) v.Configuration.vmInfrastructureID = vmInfrastructureID).SelectMany(Function(v) v.SavedHosts).ToList
    End Function

    ''' <summary>The infrastructure's virtual machines whose name contains Filter (all for an empty filter).</summary>
    Public Function vm_DiscoverVMsFromVirtualInfrastructureConnection(vmInfrastructureID As String, Filter As String) As List(Of vmGuest) Implements ISyslogServerManager.vm_DiscoverVMsFromVirtualInfrastructureConnection
        Print("vm_DiscoverVMsFromVirtualInfrastructureConnection " & vmInfrastructureID)
        Return Data.vmInfrastructures.Where(Function(v) v.Configuration.vmInfrastructureID = vmInfrastructureID).SelectMany(Function(v) v.Guests).Where(Function(g) String.IsNullOrEmpty(Filter) OrElse g.Name.Contains(Filter)).ToList
    End Function

#End Region

End Class

Public Module SyslogServerManagerHost

    ''' <summary>
    ''' Publishes ISyslogServerManager on Address:3897 with the fixture SyslogServerManager.json and the agent class
    ''' from GartaDor.exe, both looked for beside this exe; EVTELIN_FIXTURE and EVTELIN_AGENT name other files.
    ''' </summary>
    Public Sub StartConsoleHost(Address As String)
        Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim fixturePath As String = If(Environment.GetEnvironmentVariable("EVTELIN_FIXTURE"), IO.Path.Combine(baseDir, "SyslogServerManager.json"))
        Dim agentPath As String = Environment.GetEnvironmentVariable("EVTELIN_AGENT")
        If String.IsNullOrEmpty(agentPath) Then
            agentPath = IO.Path.Combine(baseDir, "GartaDor.exe")
            If Not IO.File.Exists(agentPath) Then agentPath = IO.Path.GetFullPath(IO.Path.Combine(baseDir, "..", "..", "..", "..", "..", "005_GartaDor", "src", "bin", "Debug", "net48", "GartaDor.exe"))
        End If
        Try
            Dim manager As New SyslogServerManager(ServerFixture.Load(fixturePath), agentPath)
            SyslogServerManager.StartRemotingHost(manager, Address, 3897)
            Print("SyslogServerManager listening on tcp://" & Address & ":3897/SyslogServerManager with " & fixturePath)
        Catch ex As Exception
            ' The agents' side goes on without the consoles' side.
            Print("SyslogServerManager not started: " & ex.Message)
        End Try
    End Sub

End Module
