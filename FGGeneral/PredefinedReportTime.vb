''' <summary>
''' Report periods that SetPredefinedReportTime turns into a time range.
''' </summary>
Public Enum PredefinedReportTime
    Today = 0
    This_week = 1
    LastMonth = 2
End Enum
