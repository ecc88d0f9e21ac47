''' <summary>
''' Kind of log file, which decides how a line is written.
''' </summary>
<Serializable>
Public Enum LogFileType
    Log = 0
    Monitoring = 1
    SYSLOG = 2
    TestLogfileType = 3
End Enum
