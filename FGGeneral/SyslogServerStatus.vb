''' <summary>
''' State of a syslog receiver.
''' </summary>
<Serializable>
Public Enum SyslogServerStatus
    Stopped = 0
    Running = 1
    [Error] = 2
End Enum
