''' <summary>
''' One syslog message as received: the sender's address, the date, facility and severity from the
''' &lt;PRI&gt; part, and the message text (returned by ToString).
''' </summary>
<Serializable>
Public Class SyslogPacket
    ''' <summary>Address of the sender, as text.</summary>
    Public Property IPAddress As String
    ''' <summary>Time stamp of the message, or the time it was received when it carries none.</summary>
    Public Property [Date] As Date
    ''' <summary>PRI divided by 8: 0 kernel ... 23 local7.</summary>
    Public Property Facility As Integer
    ''' <summary>PRI modulo 8: 0 emergency ... 7 debug.</summary>
    Public Property Severity As Integer
    ''' <summary>The message after the &lt;PRI&gt; part.</summary>
    Public Property Message As String

    Public Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return Message
    End Function
End Class
