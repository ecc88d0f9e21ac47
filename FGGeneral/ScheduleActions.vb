''' <summary>
''' What a schedule runs.
''' </summary>
Public Enum ScheduleActions
    ExecuteNetworkDevicesScanning = 1
End Enum
