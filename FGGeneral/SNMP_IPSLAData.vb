''' <summary>
''' Outcome of creating an IP SLA monitor, with the row index it got on the device.
''' </summary>
<Serializable>
Public Class SNMP_IPSLAData
    Public Property Status As Boolean
    Public Property StatusText As String
    Public Property IPSLAIndex As Integer

    Public Sub New()
    End Sub
End Class
