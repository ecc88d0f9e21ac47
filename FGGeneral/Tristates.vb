''' <summary>
''' True, False or not set.
''' </summary>
Public Enum Tristates
    [False] = 0
    [True] = 1
End Enum
