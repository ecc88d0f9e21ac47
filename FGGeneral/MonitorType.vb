''' <summary>
''' What a monitor reads.
''' </summary>
<Serializable>
Public Enum MonitorType
    CPU = 1
    Storage = 2
    StorageMonitor = 2
    Disk = 2
    Memory = 3
    VirtualMemory = 4
    Process = 5
End Enum
