''' <summary>
''' When a schedule runs.
''' </summary>
Public Enum ScheduleDateTimeType
    Recurrent_scheduled_One_time = 1
End Enum
