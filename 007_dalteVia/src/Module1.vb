' Module-level fields hold shared state for the whole program: device settings, a TCP remoting
' channel, syslog manager references, and lists of found and unfound discovered devices.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports FGGeneral

Partial Module Module1
    Public LocalDeviceSettingsCollection As New DeviceSettingsCollection
    Dim channel As Runtime.Remoting.Channels.Tcp.TcpChannel
    Public SyslogServerManager As ISyslogServerManager
    Public mgr As ISyslogServerManager
    Public NetworkAgentID As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it do not throw
    ''' before it is assigned.
    ''' </summary>
    Public ConfPAth As String = ""
    Public Server As String = ""
    Public DeviceNotFound As New List(Of DiscoveredDevice)
    Public DeviceFound As New List(Of DiscoveredDevice)
End Module
