''' <summary>
''' Up or down, for a device and for one availability sample.
''' </summary>
Public Enum DeviceStatus
    StatusDown = 0
    StatusUp = 1
End Enum
