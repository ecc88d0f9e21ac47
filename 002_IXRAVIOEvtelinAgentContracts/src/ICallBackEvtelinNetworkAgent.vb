Imports System.ServiceModel

''' <summary>
''' The jobs the management server calls back on a connected agent (implemented by the agent's
''' CallBackEvtelinNetworkAgent).
''' </summary>
<ServiceContract()>
Public Interface ICallBackEvtelinNetworkAgent
    ''' <summary>
    ''' Request-reply, like every operation here except NetworkAgentDisconnect, so the calling side
    ''' waits until the agent returns the version string.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentGetNetworkAgentVersion() As String

    <OperationContract()>
    Function NetworkAgentgetDotNetVersions() As List(Of String)

    ''' <summary>
    ''' Takes the whole list of SNMP values, so several OIDs travel in one call instead of one call
    ''' per OID.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentSNMPgetArray(IPAddress As String, SNMPValues As List(Of FGGeneral.SNMP_Data_Value), Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_Walk_Data)

    <OperationContract()>
    Function NetworkAgentSNMPgetnextArray(IPAddress As String, SNMPValues As List(Of FGGeneral.SNMP_Data_Value), Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_Walk_Data)

    <OperationContract()>
    Function NetworkAgentSNMPget(IPAddress As String, OID As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As FGGeneral.SNMP_Data

    ''' <summary>
    ''' Unlike the array calls, this one starts from a single OID, and Method picks the
    ''' SNMPWalkMethod used to step through the values under it.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentSNMPWalk(IPAddress As String, OID As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer, Method As FGGeneral.SNMPWalkMethod) As List(Of FGGeneral.SNMP_Walk_Data)

    ''' <summary>
    ''' Sets a whole list of values in one call but answers with a single SNMP_Data, not one result
    ''' per value.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentSNMPset(IPAddress As String, SNMPValues As List(Of FGGeneral.SNMP_Data_Value), Cred As FGGeneral.DeviceCredential, Timeout As Integer) As FGGeneral.SNMP_Data

    <OperationContract()>
    Function NetworkAgentGetNetworkAgentConfiguration() As FGGeneral.NetworkAgentConfigurationClass

    <OperationContract()>
    Function NetworkAgentSetNetworkAgentID(NetworkAgentID As String) As Boolean

    <OperationContract()>
    Function NetworkAgentAvailabilityPing(IPAddress As String, Timeout As Integer, Retries As Integer) As FGGeneral.SNMP_Data

    ''' <summary>
    ''' The VB compiler fills in Optional defaults at the caller, so when they are omitted, TTL 128,
    ''' no don't-fragment flag and MTUSize 0 are still sent as ordinary values. The module's
    ''' PingWithOptions reads MTUSize 0 as the 32-byte default payload.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentPingWithOptions(IPAddress As String, Timeout As Integer, Optional TTL As Integer = 128, Optional DontFragment As Boolean = False, Optional MTUSize As Integer = 0) As FGGeneral.PingReplyStatus

    <OperationContract()>
    Function NetworkAgentGetDNSName(IPAddress As String) As String

    <OperationContract()>
    Function NetworkAgentGetIPaddressFromDNS(DNSName As String) As String

    <OperationContract()>
    Function NetworkAgentPingArp(IPAddress As String) As FGGeneral.PingReplyStatus

    <OperationContract()>
    Function NetworkAgentPing(IPAddress As String, Timeout As Integer) As FGGeneral.PingReplyStatus

    ''' <summary>
    ''' Empty Query and BaseDN are the defaults here. The module's LDAPQuery reads them as
    ''' (objectClass=*) and as the whole directory, and a Nothing PropertiesToLoad loads all
    ''' properties.
    ''' </summary>
    <OperationContract()>
    Function NetworkAgentLdapQuery(ByVal Hostname As String, ByVal Timeout As Integer, ByVal Cred As FGGeneral.DeviceCredential, Optional ByVal Query As String = "", Optional ByVal BaseDN As String = "", Optional ByVal PropertiesToLoad As List(Of String) = Nothing) As FGGeneral.LDAPResults

    ''' <summary>
    ''' One-way: the agent closes its own connection here, so no reply can follow.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub NetworkAgentDisconnect()

    <OperationContract()>
    Function NetworkAgentWMIQuery(IPAddress As String, Credential As FGGeneral.DeviceCredential, WMIQuery As String) As System.Data.DataSet
End Interface
