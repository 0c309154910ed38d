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
