''' <summary>
''' How a rule condition compares its value.
''' </summary>
Public Enum ThresholdCheckType
    Equal = 0
End Enum
