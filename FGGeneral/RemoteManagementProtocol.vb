''' <summary>
''' Protocol of a remote management session started on a device.
''' </summary>
<Serializable>
Public Enum RemoteManagementProtocol
    SSH = 0
    Telnet = 1
End Enum
