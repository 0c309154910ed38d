' Declares a data source of DaemonDataRecord items: reloading, adding, updating and deleting
' records, with sort and clause strings and a dirty flag.
Imports MascotDataAccess

Public Interface IDaemonDataSource
    ReadOnly Property Source() As String
    ReadOnly Property Dirty() As Boolean
    Function Reload() As Integer
    Overloads Sub Update()
    Overloads Sub Update(ByVal record As DaemonDataRecord)
    Function AddNew(ByVal record As DaemonDataRecord) As Integer
    Overloads Sub Delete(ByVal record As DaemonDataRecord)
    Property SortString() As String
    Property ClauseString() As String
End Interface
