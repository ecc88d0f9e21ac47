''' <summary>
''' A process running on a host (HOST-RESOURCES-MIB hrSWRunTable).
''' </summary>
<Serializable>
Public Class ProcessInfo
    Public Property ProcessID As Long
    Public Property ProcessName As String
End Class
