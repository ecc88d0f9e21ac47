Imports System.Data

''' <summary>
''' The management server's interface for consoles, reached over .NET Remoting. The
''' NetworkAgent_* members run the job on the network agent given by its ID.
''' </summary>
Public Interface ISyslogServerManager

    ' Network agents
    Function NetworkAgent_getRunningNetworkAgentsList() As List(Of NetworkAgentLocalDevice)
    ''' <summary>
    ''' Each NetworkAgent_* call below takes the agent ID as its first argument, so a console can
    ''' check that ID here before using it.
    ''' </summary>
    Function NetworkAgent_Exist(NetworkAgentID As String) As Boolean
    Function NetworkAgent_SNMPWalk(NetworkAgentID As String, IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Optional Method As SNMPWalkMethod = SNMPWalkMethod.WalkDefault) As List(Of SNMP_Walk_Data)
    Function NetworkAgent_SNMPGet(NetworkAgentID As String, IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
    ''' <summary>
    ''' The array variants send many SNMP_Data_Value entries in one call and return a list. SNMPSet
    ''' takes the same list type but answers with a single SNMP_Data.
    ''' </summary>
    Function NetworkAgent_SNMPgetArray(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data)
    Function NetworkAgent_SNMPgetnextArray(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data)
    Function NetworkAgent_SNMPSet(NetworkAgentID As String, IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
    ''' <summary>
    ''' All three ping forms answer with PingReplyStatus. PingArp takes no timeout, and
    ''' PingWithOptions adds TTL, don't-fragment and MTU size.
    ''' </summary>
    Function NetworkAgent_Ping(NetworkAgentID As String, IPAddress As String, Timeout As Integer) As PingReplyStatus
    Function NetworkAgent_PingArp(NetworkAgentID As String, IPAddress As String) As PingReplyStatus
    Function NetworkAgent_PingWithOptions(NetworkAgentID As String, IPAddress As String, Timeout As Integer, TTL As Integer, DontFragment As Boolean, MTUSize As Integer) As PingReplyStatus
    Function NetworkAgent_GetDNSName(NetworkAgentID As String, IPAddress As String) As String
    ''' <summary>
    ''' Both queries run on the agent with a credential passed in. The server-side WMIQuery further
    ''' down takes only an address and a query.
    ''' </summary>
    Function NetworkAgent_WMIQuery(NetworkAgentID As String, IPAddress As String, Credential As DeviceCredential, WMIQuery As String) As DataSet
    Function NetworkAgent_LdapQuery(NetworkAgentID As String, Hostname As String, Timeout As Integer, Cred As DeviceCredential, Query As String, BaseDN As String, PropertiesToLoad As List(Of String)) As LDAPResults
    ''' <summary>
    ''' Bindings are addressed by an ID string, while log configurations travel as whole
    ''' SyslogLogConfiguration objects, the same type that NetworkAgentConfigurationClass lists.
    ''' </summary>
    Sub NetworkAgent_StartSyslogServerBinding(NetworkAgentID As String, BindingID As String)
    Function NetworkAgent_getSyslogserverBindingsAsList(NetworkAgentID As String) As List(Of String)
    Function NetworkAgent_GetSyslogLogConfigurationsAsList(NetworkAgentID As String) As List(Of SyslogLogConfiguration)
    Sub NetworkAgent_AddSyslogLogconfguration(NetworkAgentID As String, LogConfiguration As SyslogLogConfiguration)

    ' Devices and credentials
    Function getDeviceSettings(IPAddress As String) As DeviceSettings
    ''' <summary>
    ''' The full collection is a List(Of DeviceSettings). The two forms below take a value to match
    ''' against SNMP_SysObjectID or NetworkAgentID.
    ''' </summary>
    Function getDeviceSettingsCollection() As DeviceSettingsCollection
    Function getDeviceSettingsByDeviceOID(SysObjectID As String) As List(Of DeviceSettings)
    Function getDeviceSettingsByNetworkAgentID(NetworkAgentID As String) As List(Of DeviceSettings)
    Function GetAllDeviceCredentials() As List(Of DeviceCredential)
    Function DiscoverLLDPRemoteNeighboursByDeviceID(DeviceID As String) As ActionResult
    Function SNMPGetAllInterfacesByDeviceAsList(IPAddress As String) As List(Of SNMP_Interface)
    Function SNMPGetAllInterfacesByAliasAsList(IfAlias As String, Active As Tristates) As List(Of SNMP_Interface)
    Function getSNMP_MacAddresTableAsList(DeviceID As String, VlanID As Integer) As List(Of SNMP_MacAddressTable)
    ''' <summary>
    ''' Unlike NetworkAgent_SNMPWalk, this takes a community and an SNMP version instead of a
    ''' DeviceCredential, and it names no agent.
    ''' </summary>
    Function SNMPWalkSubtree2(IPAddress As String, Community As String, Version As Integer, OID As String) As List(Of SNMP_Walk_Data)
    Function WMIQuery(IPAddress As String, Query As String) As DataSet
    Function getPIX_CLI(Username As String, Password As String, IPAddress As String, Command As String, Port As Integer) As String

    ' Assets
    Function get_Asset_HW_EntityPhysicalBySerialNumber(SerialNumber As String, Limit As Integer) As List(Of SNMP_CiscoEntityPhysical)
    ''' <summary>
    ''' An entity is keyed by device ID and index, so a caller can test for an existing entry before
    ''' calling Add_Asset_HW_EntityPhysical.
    ''' </summary>
    Function CheckIfExist_Asset_HW_EntityPhysical(DeviceID As String, Index As Long) As ActionResult
    Function Add_Asset_HW_EntityPhysical(Entity As SNMP_CiscoEntityPhysical) As ActionResult
    Function Asset_ServiceContracts() As List(Of Asset_ServiceContract)
    Function Add_Asset_ServiceContract(Contract As Asset_ServiceContract) As ActionResult

    ' Monitor lists and availability
    Function getAllMonitorListsFromServer() As List(Of MonitorListInfo)
    Function getDeviceIPsFromMonitorList(MonitorListID As Integer) As List(Of String)
    Function getMonitorsFromMonitorList(MonitorListID As Integer) As List(Of MonitorListItem)
    Function getMonitorAvailabilityStatus(MonitorID As Integer, TimeRange As PredefinedReportTime) As AvailabilityByMonitor
    ''' <summary>
    ''' StartRecord, MaxRecords and TableName match the arguments of DataAdapter.Fill(DataSet,
    ''' startRecord, maxRecords, srcTable). The call also carries its own username and password.
    ''' </summary>
    Function GetDataset(Query As String, StartRecord As Integer, MaxRecords As Integer, TableName As String, Username As String, Password As String) As DataSetResult

    ' Maintenance and tags
    Function Maint_DeviceEnterMaintenanceModeByDeviceName(DeviceName As String, Username As String, Comment As String, UseEndTime As Boolean, EndTime As Date) As ActionResult
    ''' <summary>
    ''' Entering maintenance takes an EndTime together with a UseEndTime flag, while leaving it
    ''' needs only the device name and the user.
    ''' </summary>
    Function Maint_DeviceExitMaintenanceModeByDeviceName(DeviceName As String, Username As String) As ActionResult
    Function Tags_CheckIfExist_ByTagName(TagName As String) As ActionResult
    Function Tags_Add_Tag(TagName As String, TagDescription As String) As ActionResult
    Function Tags_Get_All_Tags() As List(Of TagData)

    ' User profiles and chart cache
    Function loadRemoteUserProfile(UserName As String) As UserProfile
    ''' <summary>
    ''' The chart cache comes back either as plain IDs or as full ChartCacheConf records.
    ''' RemoveDashboardObjectFromCacheList takes a ChartCacheID and answers with a Boolean.
    ''' </summary>
    Function getChartCacheListFromServer() As List(Of String)
    Function getChartCacheConfListFromServer() As ChartCacheConfCollection
    Function RemoveDashboardObjectFromCacheList(ChartCacheID As String) As Boolean

    ' Schedules and network scanner
    Function AddSchedule(Schedule As ScheduleSettings) As ActionResult
    Function NetScanner_getNetworkScannerlistInfo() As List(Of ScannerDeviceCollectionInfo)

    ' Update paths
    Function getAllUpdatePathsAsList() As List(Of UpdatePath)
    ''' <summary>
    ''' The existence check answers with a plain Boolean, while AddUpdatePath answers with
    ''' ActionResult.
    ''' </summary>
    Function checkUpdatePathExist(Path As UpdatePath) As Boolean
    Function AddUpdatePath(Path As UpdatePath) As ActionResult

    ' Virtual infrastructure
    Function vm_getAllvmInfrastructureConfigurations() As List(Of vmInfrastructureConfiguration)
    ''' <summary>
    ''' Each vm_ call takes the ID of one virtual infrastructure configuration. Only guest discovery
    ''' also takes a Filter string.
    ''' </summary>
    Function vm_DiscoverHostsFromVirtualInfrastructureConnection(vmInfrastructureID As String) As List(Of vmHost)
    Function vm_getInfrastructureHostsByVirtualInfrastructureID(vmInfrastructureID As String) As List(Of vmInfrastructureHost)
    Function vm_DiscoverVMsFromVirtualInfrastructureConnection(vmInfrastructureID As String, Filter As String) As List(Of vmGuest)

End Interface
