' Defines the WCF session contract a network agent uses to log on, register itself, read the
' server time and send syslog packets, with a callback channel back to the agent.
Option Strict On
Option Explicit On
Imports System.ServiceModel

''' <summary>
''' SessionMode.Required makes WCF reject bindings without sessions; the callback contract lets the
''' service call the agent over that same session.
''' </summary>
<ServiceContract(SessionMode:=SessionMode.Required, CallbackContract:=GetType(ICallBackEvtelinNetworkAgent))>
Public Interface IEvtelinNetworkAgent
    <OperationContract()>
    Function NetworkAgentLogon(ByVal NetworkAgentID As String, ByVal UniqeID As String, Optional ByVal AgentIP As String = "") As Boolean

    ''' <summary>
    ''' One-way, so the agent does not wait for the service and gets no result or fault back.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub NetworkAgentConnectFirstTime(ByVal Hostname As String, ByVal IPAddress As String, ByVal UniqeID As String)

    <OperationContract()>
    Function NetworkAgentGetServerTime() As Date

    ''' <summary>
    ''' Also one-way, so the agent can send syslog packets without waiting on each one.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub NetworkAgentSendSyslog(ByVal NetworkAgentID As String, ByVal SyslogData As FGGeneral.SyslogPacket)

End Interface
