''' <summary>
''' A job the management server runs on a schedule; ScheduleData holds the job's settings.
''' </summary>
<Serializable>
Public Class ScheduleSettings
    Public Property Action As ScheduleActions
    Public Property Description As String
    Public Property ScheduleDatetimeType As ScheduleDateTimeType
    Public Property ScheduleData As List(Of Object) = New List(Of Object)
End Class
