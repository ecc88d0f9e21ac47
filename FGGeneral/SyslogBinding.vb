''' <summary>
''' Address and UDP port a syslog receiver listens on. IPBinding "Any" listens on all addresses.
''' </summary>
<Serializable>
Public Class SyslogBinding
    Public Property IPBinding As String
    Public Property PortBinding As Integer

    Public Sub New()
    End Sub
End Class
