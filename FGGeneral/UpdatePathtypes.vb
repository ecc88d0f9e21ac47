''' <summary>
''' Who uses an update path.
''' </summary>
Public Enum UpdatePathtypes
    NetworkAgent = 1
End Enum
