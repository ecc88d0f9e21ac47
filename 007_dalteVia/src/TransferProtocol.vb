' Gives six transfer protocols fixed integer codes, numbered 0 through 5.
Imports System.Data.SqlClient
Imports System.Math
Imports FileTransfer
Public Enum TransferProtocol
    ''' <summary>
    ''' Explicit values keep each code unchanged if members are reordered.
    ''' </summary>
    TFTP = 0
    FTP = 1
    SFTP = 2
    SCP = 3
    HTTP = 4
    HTTPS = 5
End Enum
