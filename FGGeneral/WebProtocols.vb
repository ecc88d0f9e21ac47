''' <summary>
''' Web protocol of a request.
''' </summary>
Public Enum WebProtocols
    HTTP = 0
    HTTPS = 1
End Enum
