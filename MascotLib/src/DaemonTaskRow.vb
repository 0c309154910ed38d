' Holds one daemon task record as typed, nullable values, each mirrored into the base record's
' named field collection. Every property setter does three things in order: it stores the value in
' its private field, replaces the entry under a string key in Me.Field with a new DaemonDataField
' carrying a type tag, and sets Dirty. Getters return only the private copy, so the private field
' and the Field entry agree only when values are assigned through these setters. IsLocalTask
' compares the stored computer name with the name of the machine running the code.
Imports MascotDataAccess

Public Class DaemonTaskRow
  Inherits DaemonDataRecord


  ''' <summary>
  ''' Every field starts as Nothing, meaning not yet set. The value-type fields use Nullable so an
  ''' unset value stays distinct from 0, False or DateTime.MinValue, and a getter can hand that
  ''' Nothing back to the caller.
  ''' </summary>
  Private m_task_UID As Nullable(Of Integer) = Nothing
  Private m_task_label As String = Nothing
  Private m_parameter_set As String = Nothing
  Private m_import_filter As String = Nothing
  Private m_filter_options As String = Nothing

  ''' <summary>
  ''' Scheduling and monitoring settings. schedule_type is free text here and no values are checked
  ''' in this class, while new_files_only is a three-state flag (True, False or unset).
  ''' </summary>
  Private m_schedule_type As String = Nothing
  Private m_new_files_only As Nullable(Of Boolean) = Nothing
  ''' <summary>
  ''' The only date-valued field. Its setter tags it eDate, so any other DateTime field added later
  ''' would need the same tag.
  ''' </summary>
  Private m_start_time As Nullable(Of DateTime) = Nothing
  Private m_monitor_directory As String = Nothing
  Private m_monitor_filename As String = Nothing

  ''' <summary>
  ''' The follow-up group mixes widths: follow_up is Int16 (tagged eShort), fu_score and fu_number
  ''' are Integer (tagged eInteger), and fu_interval is kept as a string rather than a number or
  ''' time span.
  ''' </summary>
  Private m_follow_up As Nullable(Of Int16) = Nothing
  Private m_fu_score As Nullable(Of Integer) = Nothing
  Private m_fu_repeat As Nullable(Of Boolean) = Nothing
  Private m_fu_number As Nullable(Of Integer) = Nothing
  Private m_fu_interval As String = Nothing

  Private m_fu_move As Nullable(Of Boolean) = Nothing
  Private m_fu_discard As Nullable(Of Boolean) = Nothing
  Private m_fu_task As String = Nothing
  Private m_task_status As String = Nothing
  Private m_sub_directories As Nullable(Of Boolean) = Nothing
  Private m_user_name As String = Nothing
  Private m_computer_name As String = Nothing
  Private m_auto_print As Nullable(Of Boolean) = Nothing
  Private m_pre_task_command As String = Nothing
  Private m_pre_task_wait As Nullable(Of Boolean) = Nothing
  Private m_pre_task_halt As Nullable(Of Boolean) = Nothing

  ''' <summary>
  ''' The pre-task, pre-search, post-search and post-task settings each come as a command string
  ''' plus separate wait and halt flags. Each of the three can be unset on its own, so a command may
  ''' be present with no wait or halt value recorded.
  ''' </summary>
  Private m_pre_search_command As String = Nothing
  Private m_pre_search_wait As Nullable(Of Boolean) = Nothing
  Private m_pre_search_halt As Nullable(Of Boolean) = Nothing
  Private m_post_search_command As String = Nothing
  Private m_post_search_wait As Nullable(Of Boolean) = Nothing
  Private m_post_search_halt As Nullable(Of Boolean) = Nothing
  Private m_post_task_command As String = Nothing
  Private m_post_task_wait As Nullable(Of Boolean) = Nothing
  Private m_post_task_halt As Nullable(Of Boolean) = Nothing

  ''' <summary>
  ''' action_request and action_response are plain strings with no checks or pairing in this class.
  ''' Setting one does not touch the other.
  ''' </summary>
  Private m_action_request As String = Nothing
  Private m_action_response As String = Nothing
  Private m_merge_data_files As Nullable(Of Boolean) = Nothing
  ''' <summary>
  ''' search_priority is Int16 and is tagged eShort like follow_up. A wider type would need both the
  ''' field and the tag changed together.
  ''' </summary>
  Private m_search_priority As Nullable(Of Int16) = Nothing
  Private m_mascot_user_id As String = Nothing

  Private m_filter_fields As String = Nothing
  Private m_export_fields As String = Nothing
  Private m_start_after As String = Nothing

  'User/group security fields
  Private m_msm_user_name As String = Nothing
  Private m_msm_group_name As String = Nothing

  ''' <summary>
  ''' Only runs the base constructor. This class adds no Field entries of its own at construction,
  ''' so entries for this class's properties appear only once their setters have run.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The setter pattern used by every property follows. Assigning Nothing still stores a Field
  ''' entry that holds Nothing with the type tag. Dirty is set on every assignment, even when the
  ''' new value equals the old one, so setting task_label to "A" twice marks the record dirty both
  ''' times.
  ''' </summary>
  Public Property task_UID() As Nullable(Of Integer)
    Get
      Return m_task_UID
    End Get
    Set(ByVal value As Nullable(Of Integer))
      m_task_UID = value
      ' Assigning Me.Field under the same key replaces the previous DaemonDataField, so a
      ' DaemonDataField object obtained from an earlier assignment does not change when the
      ' property is set again.
      Me.Field("task_UID") = New DaemonDataField(value, eDaemonDataFieldType.eInteger)
      ' Dirty is set after the Field entry is written, so by the time Dirty is True the entry
      ' already holds the new value. Nothing in this class clears Dirty.
      Me.Dirty = True
    End Set
  End Property
  Public Property task_label() As String
    Get
      Return m_task_label
    End Get
    Set(ByVal value As String)
      m_task_label = value
      ' The key string is a literal copy of the property name. Renaming the property does not
      ' rename the key, and a mistyped key would create a second, unrelated entry while the getter
      ' still returns the private field.
      Me.Field("task_label") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property parameter_set() As String
    Get
      Return m_parameter_set
    End Get
    Set(ByVal value As String)
      m_parameter_set = value
      Me.Field("parameter_set") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property import_filter() As String
    Get
      Return m_import_filter
    End Get
    Set(ByVal value As String)
      m_import_filter = value
      Me.Field("import_filter") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property filter_options() As String
    Get
      Return m_filter_options
    End Get
    Set(ByVal value As String)
      m_filter_options = value
      Me.Field("filter_options") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property schedule_type() As String
    Get
      Return m_schedule_type
    End Get
    Set(ByVal value As String)
      m_schedule_type = value
      Me.Field("schedule_type") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  ''' <summary>
  ''' Nullable(Of Boolean) is tagged eBoolean. The Field entry then holds one of three states, and
  ''' this class does not fold Nothing into False.
  ''' </summary>
  Public Property new_files_only() As Nullable(Of Boolean)
    Get
      Return m_new_files_only
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_new_files_only = value
      Me.Field("new_files_only") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property start_time() As Nullable(Of DateTime)
    Get
      Return m_start_time
    End Get
    Set(ByVal value As Nullable(Of DateTime))
      m_start_time = value
      Me.Field("start_time") = New DaemonDataField(value, eDaemonDataFieldType.eDate)
      Me.Dirty = True
    End Set
  End Property
  Public Property monitor_directory() As String
    Get
      Return m_monitor_directory
    End Get
    Set(ByVal value As String)
      m_monitor_directory = value
      Me.Field("monitor_directory") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property monitor_filename() As String
    Get
      Return m_monitor_filename
    End Get
    Set(ByVal value As String)
      m_monitor_filename = value
      Me.Field("monitor_filename") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property follow_up() As Nullable(Of Int16)
    Get
      Return m_follow_up
    End Get
    Set(ByVal value As Nullable(Of Int16))
      m_follow_up = value
      ' The type tag must agree with the declared property type: Int16 is tagged eShort, while the
      ' Integer properties fu_score and fu_number are tagged eInteger.
      Me.Field("follow_up") = New DaemonDataField(value, eDaemonDataFieldType.eShort)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_score() As Nullable(Of Integer)
    Get
      Return m_fu_score
    End Get
    Set(ByVal value As Nullable(Of Integer))
      m_fu_score = value
      Me.Field("fu_score") = New DaemonDataField(value, eDaemonDataFieldType.eInteger)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_repeat() As Nullable(Of Boolean)
    Get
      Return m_fu_repeat
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_fu_repeat = value
      Me.Field("fu_repeat") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_number() As Nullable(Of Integer)
    Get
      Return m_fu_number
    End Get
    Set(ByVal value As Nullable(Of Integer))
      m_fu_number = value
      Me.Field("fu_number") = New DaemonDataField(value, eDaemonDataFieldType.eInteger)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_interval() As String
    Get
      Return m_fu_interval
    End Get
    Set(ByVal value As String)
      m_fu_interval = value
      Me.Field("fu_interval") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_move() As Nullable(Of Boolean)
    Get
      Return m_fu_move
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_fu_move = value
      Me.Field("fu_move") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_discard() As Nullable(Of Boolean)
    Get
      Return m_fu_discard
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_fu_discard = value
      Me.Field("fu_discard") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property fu_task() As String
    Get
      Return m_fu_task
    End Get
    Set(ByVal value As String)
      m_fu_task = value
      Me.Field("fu_task") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property task_status() As String
    Get
      Return m_task_status
    End Get
    Set(ByVal value As String)
      m_task_status = value
      Me.Field("task_status") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property sub_directories() As Nullable(Of Boolean)
    Get
      Return m_sub_directories
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_sub_directories = value
      Me.Field("sub_directories") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  ''' <summary>
  ''' user_name, mascot_user_id and msm_user_name are three separate string fields under three
  ''' separate keys. Setting one leaves the others unchanged.
  ''' </summary>
  Public Property user_name() As String
    Get
      Return m_user_name
    End Get
    Set(ByVal value As String)
      m_user_name = value
      Me.Field("user_name") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  ''' <summary>
  ''' computer_name is the value IsLocalTask reads. It is stored exactly as assigned, and the
  ''' case-insensitive comparison happens only in that function.
  ''' </summary>
  Public Property computer_name() As String
    Get
      Return m_computer_name
    End Get
    Set(ByVal value As String)
      m_computer_name = value
      Me.Field("computer_name") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property auto_print() As Nullable(Of Boolean)
    Get
      Return m_auto_print
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_auto_print = value
      Me.Field("auto_print") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_task_command() As String
    Get
      Return m_pre_task_command
    End Get
    Set(ByVal value As String)
      m_pre_task_command = value
      Me.Field("pre_task_command") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_task_wait() As Nullable(Of Boolean)
    Get
      Return m_pre_task_wait
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_pre_task_wait = value
      Me.Field("pre_task_wait") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_task_halt() As Nullable(Of Boolean)
    Get
      Return m_pre_task_halt
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_pre_task_halt = value
      Me.Field("pre_task_halt") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_search_command() As String
    Get
      Return m_pre_search_command
    End Get
    Set(ByVal value As String)
      m_pre_search_command = value
      Me.Field("pre_search_command") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_search_wait() As Nullable(Of Boolean)
    Get
      Return m_pre_search_wait
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_pre_search_wait = value
      Me.Field("pre_search_wait") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property pre_search_halt() As Nullable(Of Boolean)
    Get
      Return m_pre_search_halt
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_pre_search_halt = value
      Me.Field("pre_search_halt") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_search_command() As String
    Get
      Return m_post_search_command
    End Get
    Set(ByVal value As String)
      m_post_search_command = value
      Me.Field("post_search_command") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_search_wait() As Nullable(Of Boolean)
    Get
      Return m_post_search_wait
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_post_search_wait = value
      Me.Field("post_search_wait") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_search_halt() As Nullable(Of Boolean)
    Get
      Return m_post_search_halt
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_post_search_halt = value
      Me.Field("post_search_halt") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_task_command() As String
    Get
      Return m_post_task_command
    End Get
    Set(ByVal value As String)
      m_post_task_command = value
      Me.Field("post_task_command") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_task_wait() As Nullable(Of Boolean)
    Get
      Return m_post_task_wait
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_post_task_wait = value
      Me.Field("post_task_wait") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property post_task_halt() As Nullable(Of Boolean)
    Get
      Return m_post_task_halt
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_post_task_halt = value
      Me.Field("post_task_halt") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property action_request() As String
    Get
      Return m_action_request
    End Get
    Set(ByVal value As String)
      m_action_request = value
      Me.Field("action_request") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property action_response() As String
    Get
      Return m_action_response
    End Get
    Set(ByVal value As String)
      m_action_response = value
      Me.Field("action_response") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property
  Public Property merge_data_files() As Nullable(Of Boolean)
    Get
      Return m_merge_data_files
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      m_merge_data_files = value
      Me.Field("merge_data_files") = New DaemonDataField(value, eDaemonDataFieldType.eBoolean)
      Me.Dirty = True
    End Set
  End Property
  Public Property search_priority() As Nullable(Of Int16)
    Get
      Return m_search_priority
    End Get
    Set(ByVal value As Nullable(Of Int16))
      m_search_priority = value
      Me.Field("search_priority") = New DaemonDataField(value, eDaemonDataFieldType.eShort)
      Me.Dirty = True
    End Set
  End Property
  ''' <summary>
  ''' mascot_user_id is held as a string rather than a number, so no numeric parsing or range check
  ''' happens here.
  ''' </summary>
  Public Property mascot_user_id() As String
    Get
      Return m_mascot_user_id
    End Get
    Set(ByVal value As String)
      m_mascot_user_id = value
      Me.Field("mascot_user_id") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  ''' <summary>
  ''' filter_fields and export_fields are single strings. Any list structure inside them is not
  ''' split or checked by this class.
  ''' </summary>
  Public Property filter_fields() As String
    Get
      Return m_filter_fields
    End Get
    Set(ByVal value As String)
      m_filter_fields = value
      Me.Field("filter_fields") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  Public Property export_fields() As String
    Get
      Return m_export_fields
    End Get
    Set(ByVal value As String)
      m_export_fields = value
      Me.Field("export_fields") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  ''' <summary>
  ''' start_after is a string, unlike start_time, which is a nullable DateTime. The two are stored
  ''' under separate keys with separate type tags.
  ''' </summary>
  Public Property start_after() As String
    Get
      Return m_start_after
    End Get
    Set(ByVal value As String)
      m_start_after = value
      Me.Field("start_after") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  ''' <summary>
  ''' msm_user_name and msm_group_name follow the same setter pattern as every other property. They
  ''' get no extra handling in this class.
  ''' </summary>
  Public Property msm_user_name() As String
    Get
      Return m_msm_user_name
    End Get
    Set(ByVal value As String)
      m_msm_user_name = value
      Me.Field("msm_user_name") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  Public Property msm_group_name() As String
    Get
      Return m_msm_group_name
    End Get
    Set(ByVal value As String)
      m_msm_group_name = value
      Me.Field("msm_group_name") = New DaemonDataField(value, eDaemonDataFieldType.eString)
      Me.Dirty = True
    End Set
  End Property

  ''' <summary>
  ''' Returns True when this task's computer_name matches the current machine's name, ignoring case,
  ''' and False otherwise. For example, computer_name "lab-pc" on a machine named "LAB-PC" gives
  ''' True, because both sides become "LAB-PC" after ToUpper.
  ''' </summary>
  Public Function IsLocalTask(ByRef showMessage As Boolean) As Boolean
    ' The result starts as True and is only ever changed to False. If an exception is thrown
    ' before any comparison sets it, the function therefore still returns True.
    Dim retValue As Boolean = True

    Try
      ' When no computer name has been recorded, the task counts as non-local whenever the machine
      ' reports a non-empty name. An empty string in computer_name is not Nothing, so it falls
      ' through to the comparison below instead, and "" differs from any non-empty machine name,
      ' which also gives False.
      If Me.computer_name Is Nothing Then
        If System.Environment.MachineName <> "" Then retValue = False
      End If
      ' This check is independent of the one above rather than an Else branch. Because the first
      ' block never changes computer_name, exactly one of the two blocks applies on each call.
      If Not Me.computer_name Is Nothing Then
        ' String.ToUpper uses the current culture's casing rules, so both sides are upper-cased
        ' with the same rules before the ordinary "<>" comparison.
        If Me.computer_name.ToUpper <> System.Environment.MachineName.ToUpper Then retValue = False
      End If
    Catch exp As Exception
      ' Any exception, for example from reading Environment.MachineName, is logged at error level
      ' with the code MDS1049 and the exception message, then swallowed. The caller receives
      ' retValue as it stood when the exception occurred.
      g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, String.Empty, String.Empty, "(MDS1049) : " & exp.Message)
    End Try
    Return retValue
  End Function
End Class
