''' <summary>
''' A running syslog receiver as reported to the server: its binding, its UUID and its state.
''' </summary>
<Serializable>
Public Class SyslogBindingInfo
    Public Property IPBinding As String
    Public Property PortBinding As Integer
    Public Property UUID As String
    Public Property State As SyslogServerStatus

    Public Sub New()
    End Sub
End Class
