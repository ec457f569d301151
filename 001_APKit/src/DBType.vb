''' <summary>
''' Fixed integer codes naming database engines; zero is the Unknow member.
''' </summary>
Public Enum DBType
    MSSQL = 1
    Access = 2
    Postgres = 3
    SQLite = 4
    Oracle = 5
    Unknow = 0
End Enum
