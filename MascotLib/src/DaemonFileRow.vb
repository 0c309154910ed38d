Imports MascotDataAccess

''' <summary>
''' One Mascot_Daemon_Files row: a data file of a task. Each setter stores the typed value, replaces
''' the DaemonDataField under the column key, and marks the row dirty.
''' </summary>
Public Class DaemonFileRow
    Inherits MascotDataAccess.DaemonDataRecord
    ''' <summary>
    ''' Fields start as Nothing and change only through the property setters, so each getter shows
    ''' the last value set or loaded, or Nothing.
    ''' </summary>
    Private m_file_number As Nullable(Of Integer) = Nothing
    Private m_task_UID As Nullable(Of Integer) = Nothing
    Private m_file_name As String = Nothing
    Private m_next_action As Nullable(Of Date) = Nothing
    Private m_file_comment As String = Nothing
    Private m_file_size As Nullable(Of Integer) = Nothing
    Private m_size_checked As Nullable(Of Date) = Nothing
    Private m_intermediate As String = Nothing
    Private m_sample_number As Nullable(Of Integer) = Nothing
    Private m_mascot_task_id As String = Nothing
    Private m_peak_list As String = Nothing
    Private m_result_number As Nullable(Of Integer) = Nothing

    ''' <summary>
    ''' Submission state of the file while a job works on it (an eJobStates value); it is no column,
    ''' so it registers no field and is never written.
    ''' </summary>
    Public state As Nullable(Of Integer) = Nothing

    Public Property file_number() As Nullable(Of Integer)
        Get
            Return m_file_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_file_number = Value
            ' The key equals the property name; code that reads or writes columns by name relies
            ' on the two staying the same.
            MyBase.Field("file_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            ' Dirty is set on every assignment, even when the value does not change, so any write
            ' makes the row eligible for saving.
            Dirty = True
        End Set
    End Property

    Public Property task_UID() As Nullable(Of Integer)
        Get
            Return m_task_UID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_task_UID = Value
            ' task_UID is stored as an eInteger field like the other numeric columns; a Nothing
            ' value is handed to DaemonDataField unchanged.
            MyBase.Field("task_UID") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    Public Property file_name() As String
        Get
            Return m_file_name
        End Get
        Set(ByVal Value As String)
            m_file_name = Value
            ' String setters accept Nothing and empty text alike and keep them distinct in the
            ' backing field.
            MyBase.Field("file_name") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property next_action() As Nullable(Of Date)
        Get
            Return m_next_action
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_next_action = Value
            ' next_action and size_checked are the two date columns and the only ones here tagged
            ' eDate.
            MyBase.Field("next_action") = New DaemonDataField(Value, eDaemonDataFieldType.eDate)
            Dirty = True
        End Set
    End Property

    Public Property file_comment() As String
        Get
            Return m_file_comment
        End Get
        Set(ByVal Value As String)
            m_file_comment = Value
            MyBase.Field("file_comment") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' file_size is an Integer, so it can hold at most 2,147,483,647; a larger size does not fit
    ''' this property.
    ''' </summary>
    Public Property file_size() As Nullable(Of Integer)
        Get
            Return m_file_size
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_file_size = Value
            MyBase.Field("file_size") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    Public Property size_checked() As Nullable(Of Date)
        Get
            Return m_size_checked
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_size_checked = Value
            MyBase.Field("size_checked") = New DaemonDataField(Value, eDaemonDataFieldType.eDate)
            Dirty = True
        End Set
    End Property

    Public Property intermediate() As String
        Get
            Return m_intermediate
        End Get
        Set(ByVal Value As String)
            m_intermediate = Value
            MyBase.Field("intermediate") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property sample_number() As Nullable(Of Integer)
        Get
            Return m_sample_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_sample_number = Value
            ' file_number, task_UID, file_size, sample_number and result_number are the five
            ' integer columns of this row.
            MyBase.Field("sample_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    Public Property mascot_task_id() As String
        Get
            Return m_mascot_task_id
        End Get
        Set(ByVal Value As String)
            m_mascot_task_id = Value
            ' mascot_task_id is text, so no numeric conversion takes place when it is set.
            MyBase.Field("mascot_task_id") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property peak_list() As String
        Get
            Return m_peak_list
        End Get
        Set(ByVal Value As String)
            m_peak_list = Value
            MyBase.Field("peak_list") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property result_number() As Nullable(Of Integer)
        Get
            Return m_result_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_result_number = Value
            ' Each of the twelve properties registers exactly one column key; adding a column
            ' means adding a backing field and a property built the same way.
            MyBase.Field("result_number") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

End Class
