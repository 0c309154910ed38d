''' <summary>
''' Type codes for daemon data fields; each number is fixed.
''' </summary>
Public Enum eDaemonDataFieldType
    eInteger = 0
    eBoolean = 1
    eString = 2
    eDate = 3
    eShort = 4
    eSingle = 5
End Enum

''' <summary>
''' Database engines the generated SQL treats apart; the numbers are those of
''' MascotDBConnection.eDbEngine, as they are compared with MascotDBConnection.DbEngine.
''' </summary>
Public Enum eDatabaseType
    eSqlServer2005 = 1
    eOracle = 3
    eVistaDB = 5
End Enum
