''' <summary>
''' Class to expose data in the Results table
''' </summary>
Public Class DaemonResultRow
    Inherits MascotDataAccess.DaemonDataRecord

    ''' <summary>
    ''' Every backing field starts as Nothing, so a row made with New holds no values until a setter
    ''' runs. Each property below pairs one of these fields with a base-record Field entry under the
    ''' same column name. A new property must set both, or the getter and the Field entry will
    ''' disagree.
    ''' </summary>
    Private m_result_number As Nullable(Of Integer) = Nothing
    Private m_task_UID As Nullable(Of Integer) = Nothing
    Private m_accession As String = Nothing
    Private m_hit_mass As Nullable(Of Integer) = Nothing
    Private m_hit_score As Nullable(Of Integer) = Nothing
    Private m_title_text As String = Nothing
    Private m_seq_database As String = Nothing
    Private m_input_data_file As String = Nothing
    Private m_result_url As String = Nothing
    Private m_submitted As Nullable(Of Date) = Nothing
    Private m_returned As Nullable(Of Date) = Nothing
    Private m_result_comment As String = Nothing
    Private m_auto_print As Nullable(Of Boolean) = Nothing
    Private m_distiller_project As String = Nothing
    Private m_event_log_message As String = Nothing
    Private m_mascot_task_id As String = Nothing


    ''' <summary>
    ''' DaemonResultTable.AddNew sets this key through this setter before calling m_Results.AddNew.
    ''' It uses GetMaxResultNumber() + 1, so a highest stored number of 41 gives 42, and the Field
    ''' entry already holds 42 when the record is written.
    ''' </summary>
    Public Property result_number() As Nullable(Of Integer)
        Get
            Return m_result_number
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_result_number = Value
            ' Each setter replaces the Field entry with a new DaemonDataField tagged with the
            ' column kind: eInteger here, and eString, eDate or eBoolean in the other setters. A
            ' changed column type needs its tag changed too.
            Field("result_number") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eInteger)
            ' Dirty is raised on every assignment, even when the value is unchanged.
            ' CreateDaemonResult fills all the properties and only then clears Dirty. Loaded rows
            ' therefore start clean, and the table's Update() writes only rows changed afterwards.
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' LoadResultsForTask and DeleteForTaskID select results by this value. DeleteForTaskID
    ''' compares task_UID.Value with the requested id for every in-memory row.
    ''' </summary>
    Public Property task_UID() As Nullable(Of Integer)
        Get
            Return m_task_UID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_task_UID = Value
            Field("task_UID") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Accession, like every String property here, is stored as given, including Nothing, with an
    ''' eString tag.
    ''' </summary>
    Public Property accession() As String
        Get
            Return m_accession
        End Get
        Set(ByVal Value As String)
            m_accession = Value
            Field("accession") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' The hit mass is held as a whole number. The table fills it through GetFieldInteger, so the
    ''' column is read as an integer, not a fractional mass.
    ''' </summary>
    Public Property hit_mass() As Nullable(Of Integer)
        Get
            Return m_hit_mass
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_hit_mass = Value
            Field("hit_mass") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' The hit score follows the same integer path as hit_mass, with an eInteger tag.
    ''' </summary>
    Public Property hit_score() As Nullable(Of Integer)
        Get
            Return m_hit_score
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_hit_score = Value
            Field("hit_score") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set
    End Property

    Public Property title_text() As String
        Get
            Return m_title_text
        End Get
        Set(ByVal Value As String)
            m_title_text = Value
            Field("title_text") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property seq_database() As String
        Get
            Return m_seq_database
        End Get
        Set(ByVal Value As String)
            m_seq_database = Value
            Field("seq_database") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    Public Property input_data_file() As String
        Get
            Return m_input_data_file
        End Get
        Set(ByVal Value As String)
            m_input_data_file = Value
            Field("input_data_file") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' The result location is kept as plain text; nothing here checks its form.
    ''' </summary>
    Public Property result_url() As String
        Get
            Return m_result_url
        End Get
        Set(ByVal Value As String)
            m_result_url = Value
            Field("result_url") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Submitted and returned are separate timestamps, each with an eDate tag. Neither setter
    ''' compares them with the other, so their order is not enforced here.
    ''' </summary>
    Public Property submitted() As Nullable(Of Date)
        Get
            Return m_submitted
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_submitted = Value
            Field("submitted") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eDate)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Returned may stay Nothing while submitted is set; the setter accepts either independently.
    ''' </summary>
    Public Property returned() As Nullable(Of Date)
        Get
            Return m_returned
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_returned = Value
            Field("returned") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eDate)
            Dirty = True
        End Set
    End Property

    Public Property result_comment() As String
        Get
            Return m_result_comment
        End Get
        Set(ByVal Value As String)
            m_result_comment = Value
            Field("result_comment") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' A Nullable(Of Boolean) keeps three states (True, False, Nothing), and the eBoolean tag goes
    ''' with the field whichever state is set.
    ''' </summary>
    Public Property auto_print() As Nullable(Of Boolean)
        Get
            Return m_auto_print
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            m_auto_print = Value
            Field("auto_print") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eBoolean)
            Dirty = True
        End Set
    End Property

    Public Property distiller_project() As String
        Get
            Return m_distiller_project
        End Get
        Set(ByVal Value As String)
            m_distiller_project = Value
            Field("distiller_project") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' The event log text is stored as given, like the other strings, and setting it also marks the
    ''' row Dirty.
    ''' </summary>
    Public Property event_log_message() As String
        Get
            Return m_event_log_message
        End Get
        Set(ByVal Value As String)
            m_event_log_message = Value
            Field("event_log_message") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' This text identifier is kept apart from the integer task_UID. Setting one never changes the
    ''' other.
    ''' </summary>
    Public Property mascot_task_id() As String
        Get
            Return m_mascot_task_id
        End Get
        Set(ByVal Value As String)
            m_mascot_task_id = Value
            Field("mascot_task_id") = New MascotDataAccess.DaemonDataField(Value, MascotDataAccess.eDaemonDataFieldType.eString)
            Dirty = True
        End Set
    End Property

End Class
