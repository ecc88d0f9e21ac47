''' <summary>
''' The database a value is prepared for.
''' </summary>
Public Enum DatabaseType
    MSSQL = 0
    Mysql = 1
End Enum
