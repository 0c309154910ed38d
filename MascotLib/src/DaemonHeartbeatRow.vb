' Holds one heartbeat record (row number, computer name, last-modified date) for the daemon data
' layer. Each setter stores the value locally, copies it into the base record's Field entry under
' the column name with a type tag, and marks the record Dirty, so DaemonHeartbeatTable.Update will
' write it back.
Imports MascotDataAccess

Public Class DaemonHeartbeatRow
    Inherits MascotDataAccess.DaemonDataRecord
    Private m_row_number As Nullable(Of Integer) = Nothing
    Private m_computer_name As String = Nothing
    Private m_last_modified As Nullable(Of Date) = Nothing

    Public Property row_number() As Nullable(Of Integer)
        Get
            Return m_row_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_row_number = Value
            ' The Field key matches the column name read by
            ' DaemonHeartbeatTable.CreateDaemonHeartbeat.
            MyBase.Field("row_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set

    End Property

    Public Property computer_name() As String
        Get
            Return m_computer_name
        End Get
        Set(ByVal Value As String)
            m_computer_name = Value
            MyBase.Field("computer_name") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property last_modified() As Nullable(Of Date)
        Get
            Return m_last_modified
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_last_modified = Value
            MyBase.Field("last_modified") = New DaemonDataField(Value, eDaemonDataFieldType.eDate)
            Dirty = True
        End Set

    End Property

End Class
