Imports MascotDataAccess

''' <summary>
''' One Mascot_Daemon_Events row: an event MascotLog copies to the table. Each setter stores the
''' typed value, replaces the DaemonDataField under the column key, and marks the row dirty.
''' </summary>
Public Class DaemonEventRow
    Inherits MascotDataAccess.DaemonDataRecord
    ''' <summary>
    ''' Each backing field starts as Nothing, so a column reads back as null until a setter or the
    ''' table loader assigns it; the getters return these fields unchanged.
    ''' </summary>
    Private m_event_number As Nullable(Of Integer) = Nothing
    Private m_user_name As String = Nothing
    Private m_computer_name As String = Nothing
    Private m_event_type As String = Nothing
    Private m_date_time As Nullable(Of Date) = Nothing
    Private m_task_number As Nullable(Of Integer) = Nothing
    Private m_task_label As String = Nothing
    Private m_data_file As String = Nothing
    Private m_message As String = Nothing

    ''' <summary>
    ''' The key of the record; DaemonEventTable.AddNew assigns it as the table's highest event
    ''' number plus one before the insert, so callers need not set it for a new row.
    ''' </summary>
    Public Property event_number() As Nullable(Of Integer)
        Get
            Return m_event_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_event_number = Value
            ' The string key must match the column name CreateDaemonEvent reads from the DataRow,
            ' so a rename has to change both places; a null Value is handed to the DaemonDataField
            ' constructor unchanged.
            MyBase.Field("event_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            ' Dirty is raised on every assignment, even of the same value, so
            ' DaemonEventTable.Update will send the row; the loader clears it again after filling
            ' the row.
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' String columns accept Nothing as well as empty text, and the backing field keeps the two
    ''' apart.
    ''' </summary>
    Public Property user_name() As String
        Get
            Return m_user_name
        End Get
        Set(ByVal Value As String)
            m_user_name = Value
            MyBase.Field("user_name") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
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

    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(ByVal Value As String)
            m_event_type = Value
            MyBase.Field("event_type") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property date_time() As Nullable(Of Date)
        Get
            Return m_date_time
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_date_time = Value
            ' Dates use the eDate type code (3), unlike the eInteger code used for event_number
            ' and task_number.
            MyBase.Field("date_time") = New DaemonDataField(Value, eDaemonDataFieldType.eDate)
            Dirty = True
        End Set
    End Property

    Public Property task_number() As Nullable(Of Integer)
        Get
            Return m_task_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_task_number = Value
            MyBase.Field("task_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    Public Property task_label() As String
        Get
            Return m_task_label
        End Get
        Set(ByVal Value As String)
            m_task_label = Value
            MyBase.Field("task_label") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property data_file() As String
        Get
            Return m_data_file
        End Get
        Set(ByVal Value As String)
            m_data_file = Value
            MyBase.Field("data_file") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' message is the last column set by CreateDaemonEvent; a new column needs a property here
    ''' built the same way and a matching line in that loader.
    ''' </summary>
    Public Property message() As String
        Get
            Return m_message
        End Get
        Set(ByVal Value As String)
            m_message = Value
            MyBase.Field("message") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

End Class
