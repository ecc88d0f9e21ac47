''' <summary>
''' Whether a device record is in use on the management server.
''' </summary>
Public Enum DeviceState
    Active = 1
End Enum
