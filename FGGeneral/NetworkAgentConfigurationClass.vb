''' <summary>
''' Settings of a network agent, kept in networkagent.conf beside the agent. Times are seconds.
''' </summary>
<Serializable>
Public Class NetworkAgentConfigurationClass
    Public Property ReconnectTime As Integer
    Public Property ConnectionTimeout As Integer
    Public Property ManagementServer As String
    Public Property Port As Integer
    Public Property AgentIP As String
    Public Property AgentMacAddress As String
    Public Property NetworkAgentID As String
    Public Property EnableSyslogServer As Boolean
    Public Property SyslogServerBinding As New List(Of SyslogBinding)
    Public Property LogConfigurations As New List(Of SyslogLogConfiguration)
    ''' <summary>Source addresses the syslog receivers accept; "0.0.0.0" for all.</summary>
    Public Property AllowedIP As New List(Of String)
    ''' <summary>Folder of the syslog files, one subfolder per source address.</summary>
    Public Property LogPath As String

    Public Sub New()
    End Sub
End Class
