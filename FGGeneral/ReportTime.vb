''' <summary>
''' A report time range in seconds since 1970-01-01 (the unit of timecollected).
''' </summary>
<Serializable>
Public Class ReportTime
    Public Property TimeFrom As Long
    Public Property TimeTo As Long
End Class
