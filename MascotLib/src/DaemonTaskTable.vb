' Holds daemon task rows in memory and reads and writes them through a DaemonTaskMethods object
' that does all the database work. Each DataRow that comes back is turned into a DaemonTaskRow by
' CreateDaemonTask, which clears its Dirty flag so only later edits count as changes. The
' single-task setters fetch a fresh copy by ID, change fields and write it back at once, without
' touching the rows already in the list. Reload replaces the list contents, and Update() writes
' back only the rows marked dirty. Sort and clause strings are kept on the DaemonTaskMethods
' object, not here.
Imports MascotDataAccess

Public Class DaemonTaskTable
    Inherits List(Of DaemonTaskRow)
    Implements IDaemonDataSource
    ''' <summary>
    ''' Created once in the constructor and used by every method for database access, so all callers
    ''' of this table share its connection and its sort and clause settings.
    ''' </summary>
    Private m_TaskSet As DaemonTaskMethods = Nothing
    ''' <summary>
    ''' Fixed value returned by the Source property.
    ''' </summary>
    Private Const m_ksSource As String = "Mascot_Daemon_Tasks"

    ''' <summary>
    ''' Only the data-access helper is set up here; the list stays empty until Reload or
    ''' GetRequestQueueTasks fills it.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        m_TaskSet = New DaemonTaskMethods(conn)
    End Sub
    ''' <summary>
    ''' Get a specific task
    ''' </summary>
    ''' <param name="iTaskID">Task ID to get</param>
    ''' <returns>Daemon task object or Nothing</returns>
    Public Function GetTask(iTaskID As Integer) As DaemonTaskRow
        Dim dsTask As DataSet, theTask As DaemonTaskRow = Nothing
        dsTask = m_TaskSet.GetTask(iTaskID)
        ' A task ID is expected to match zero or one row: zero returns Nothing, and more than one
        ' row is raised as an error rather than picking one of them.
        Select Case dsTask.Tables(0).Rows.Count
            Case 0
                ' No rows; so task not found
            Case 1
                ' The returned row is a new object, separate from any list entry with the same ID,
                ' so changes to it do not show up in the list.
                theTask = CreateDaemonTask(dsTask.Tables(0).Rows(0))
            Case Else
                Throw New ApplicationException("Too many rows returned from GetTask")
        End Select
        Return theTask
    End Function
    ''' <summary>
    ''' Return all tasks that need to be processed; start via a request queue or a timer
    ''' </summary>
    ''' <returns>Number of tasks available</returns>
    Public Function GetRequestQueueTasks() As Integer
        Dim dsRequred As DataSet = m_TaskSet.GetRequestQueueTasks
        ' Rows are appended without clearing first, so calling this after Reload, or calling it
        ' twice, can leave the same task in the list more than once.
        For Each row As DataRow In dsRequred.Tables(0).Rows
            Add(CreateDaemonTask(row))
        Next
        ' Returns the size of the whole list, not just the rows added by this call.
        Return Count
    End Function
    ''' <summary>
    ''' Get the number of files submitted to this task
    ''' </summary>
    ''' <param name="dt">The task to test</param>
    ''' <returns>Number of files found</returns>
    Public Function GetFileCountForTask(ByVal dt As DaemonTaskRow) As Integer
        Return m_TaskSet.GetFileCountForTask(dt.task_UID)
    End Function
    ''' <summary>
    ''' Set the new status of the task
    ''' </summary>
    ''' <param name="iTaskID">Task to update</param>
    ''' <param name="sStatus">New status</param>
    Public Sub SetTaskStatus(iTaskID As Integer, sStatus As String)
        Dim task As DaemonTaskRow
        task = GetTask(iTaskID)
        ' An unknown ID throws rather than doing nothing, so a status change is never lost without
        ' notice.
        If task Is Nothing Then Throw New ApplicationException(String.Format("DaemonTaskTable: Can't find task for ID {0} when setting status to {1}", iTaskID, sStatus))
        task.task_status = sStatus
        ' Writes straight to the database whatever the Dirty flag says, because this row is not
        ' held in the list that Update() scans.
        Update(task)
    End Sub
    ''' <summary>
    ''' Set the new status, request, and response of the task
    ''' </summary>
    ''' <param name="iTaskID">Task to update</param>
    ''' <param name="sStatus">New status</param>
    ''' <param name="sActionRequest">New action request</param>
    ''' <param name="sActionResponse">New action response</param>
    Public Sub SetTaskStatus(iTaskID As Integer, sStatus As String,
                          sActionRequest As String, sActionResponse As String)
        Dim task As DaemonTaskRow
        task = GetTask(iTaskID)
        ' Fails the same way as the single-field overload if the ID is unknown.
        If task Is Nothing Then Throw New ApplicationException(String.Format("DaemonTaskTable: Can't find task for ID {0} when setting status to {1}", iTaskID, sStatus))
        task.task_status = sStatus
        task.action_request = sActionRequest
        ' All three fields are replaced, so passing Nothing for the request or response clears it.
        task.action_response = sActionResponse
        Update(task)
    End Sub
    ''' <summary>
    ''' Add a new requested action to a task
    ''' </summary>
    ''' <param name="iTaskID">Task to update</param>
    ''' <param name="sActionRequest">New action request</param>
    Public Sub SetTaskActionRequest(iTaskID As Integer,
                                    sActionRequest As String)
        ' Set the action field.
        Dim task As DaemonTaskRow = GetTask(iTaskID)
        If task Is Nothing Then Throw New MascotTaskException(iTaskID, "Could not find task")
        ' Already pending
        If Utilities.GetFieldOrDefault(task.action_request, "") <> "" _
            Or Utilities.GetFieldOrDefault(task.action_response, "") <> "" Then
            ' Only one action may be outstanding: a value in either the request or the response
            ' blocks a new one. For example, an empty request with the response "done" is still
            ' rejected. Nothing counts as empty here.
            Throw New MascotTaskException(iTaskID, "This command is not valid at the moment")
        End If

        task.action_request = sActionRequest
        ' The check above already found the response empty; this stores Nothing in place of an
        ' empty string.
        task.action_response = Nothing
        Try
            Update(task)
        Catch ex As Exception
            ' Any failure during the write is rewrapped with the task ID, keeping only the
            ' original message, so callers catch one exception type.
            Throw New MascotTaskException(iTaskID, String.Format("Failed to update task: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same fetch, change and write sequence as the status setters.
    ''' </summary>
    Public Sub SetTaskStartTime(iTaskID As Integer, start As Date)
        Dim task As DaemonTaskRow
        task = GetTask(iTaskID)
        If task Is Nothing Then Throw New ApplicationException(String.Format("DaemonTaskTable: Can't find task for ID {0} when setting start_time to {1}", iTaskID, start))
        task.start_time = start
        Update(task)
    End Sub

    ''' <summary>
    ''' Used by Reload to build each task row and put it into the list.
    ''' </summary>
    Private Function AddTaskRow(dr As DataRow) As DaemonTaskRow
        Dim task As DaemonTaskRow = CreateDaemonTask(dr)
        Add(task)
        Return task
    End Function

    ''' <summary>
    ''' Copies each column by name into a new row; if the result set lacks any of these columns, the
    ''' DataRow indexer throws.
    ''' </summary>
    Private Function CreateDaemonTask(dr As DataRow) As DaemonTaskRow
        Dim task As New DaemonTaskRow
        With task
            .task_UID = DBHelper.GetFieldInteger(dr("task_UID"))
            .task_label = DBHelper.GetFieldString(dr("task_label"))
            .parameter_set = DBHelper.GetFieldString(dr("parameter_set"))
            .import_filter = DBHelper.GetFieldString(dr("import_filter"))
            .filter_options = DBHelper.GetFieldString(dr("filter_options"))
            .schedule_type = DBHelper.GetFieldString(dr("schedule_type"))
            .new_files_only = DBHelper.GetFieldBoolean(dr("new_files_only"))
            .start_time = DBHelper.GetFieldDate(dr("start_time"))
            .monitor_directory = DBHelper.GetFieldString(dr("monitor_directory"))
            .monitor_filename = DBHelper.GetFieldString(dr("monitor_filename"))
            .follow_up = DBHelper.GetFieldShort(dr("follow_up"))
            .fu_score = DBHelper.GetFieldInteger(dr("fu_score"))
            .fu_repeat = DBHelper.GetFieldBoolean(dr("fu_repeat"))
            .fu_number = DBHelper.GetFieldInteger(dr("fu_number"))
            .fu_interval = DBHelper.GetFieldString(dr("fu_interval"))
            .fu_move = DBHelper.GetFieldBoolean(dr("fu_move"))
            .fu_discard = DBHelper.GetFieldBoolean(dr("fu_discard"))
            .fu_task = DBHelper.GetFieldString(dr("fu_task"))
            .task_status = DBHelper.GetFieldString(dr("task_status"))
            .sub_directories = DBHelper.GetFieldBoolean(dr("sub_directories"))
            .user_name = DBHelper.GetFieldString(dr("user_name"))
            .computer_name = DBHelper.GetFieldString(dr("computer_name"))
            .auto_print = DBHelper.GetFieldBoolean(dr("auto_print"))
            .pre_task_command = DBHelper.GetFieldString(dr("pre_task_command"))
            .pre_task_wait = DBHelper.GetFieldBoolean(dr("pre_task_wait"))
            .pre_task_halt = DBHelper.GetFieldBoolean(dr("pre_task_halt"))
            .pre_search_command = DBHelper.GetFieldString(dr("pre_search_command"))
            .pre_search_wait = DBHelper.GetFieldBoolean(dr("pre_search_wait"))
            .pre_search_halt = DBHelper.GetFieldBoolean(dr("pre_search_halt"))
            .post_search_command = DBHelper.GetFieldString(dr("post_search_command"))
            .post_search_wait = DBHelper.GetFieldBoolean(dr("post_search_wait"))
            .post_search_halt = DBHelper.GetFieldBoolean(dr("post_search_halt"))
            .post_task_command = DBHelper.GetFieldString(dr("post_task_command"))
            .post_task_wait = DBHelper.GetFieldBoolean(dr("post_task_wait"))
            .post_task_halt = DBHelper.GetFieldBoolean(dr("post_task_halt"))
            .action_request = DBHelper.GetFieldString(dr("action_request"))
            .action_response = DBHelper.GetFieldString(dr("action_response"))
            .merge_data_files = DBHelper.GetFieldBoolean(dr("merge_data_files"))
            .search_priority = DBHelper.GetFieldShort(dr("search_priority"))
            .mascot_user_id = DBHelper.GetFieldString(dr("mascot_user_id"))
            .filter_fields = DBHelper.GetFieldString(dr("filter_fields"))
            .export_fields = DBHelper.GetFieldString(dr("export_fields"))
            .start_after = DBHelper.GetFieldString(dr("start_after"))
        End With
        ' Reset after the fields are filled in, so a freshly read task counts as unchanged for the
        ' Dirty check and for Update().
        task.Dirty = False
        Return task
    End Function


    Public ReadOnly Property Source As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    ''' <summary>
    ''' True if any row in the list has been changed since it was read; an empty list gives False.
    ''' </summary>
    Public ReadOnly Property Dirty As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each row As DaemonTaskRow In Me
                If row.Dirty Then Return True
            Next
            Return False
        End Get
    End Property

    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Dim dsTasks As DataSet

        ' Clearing first makes Reload replace the list instead of adding to it.
        Clear()

        ' Get the tasks
        dsTasks = m_TaskSet.GetTasks
        For Each row As DataRow In dsTasks.Tables(0).Rows
            AddTaskRow(row)
        Next

        ' Count equals the number of rows just read, since the list was emptied first.
        Return Count
    End Function

    Public Sub Update() Implements IDaemonDataSource.Update
        For Each task As DaemonTaskRow In Me
            ' Rows that have not changed are skipped, so a list read with no edits causes no
            ' writes.
            If task.Dirty Then m_TaskSet.Update(task)
        Next
    End Sub

    ''' <summary>
    ''' Writes the given record without checking its Dirty flag.
    ''' </summary>
    Public Sub Update(ByVal record As DaemonDataRecord) Implements IDaemonDataSource.Update
        m_TaskSet.Update(record)
    End Sub

    Public Function GetAllDistinctValues(sFieldName As String) As DaemonDataFieldCollection
        Dim dsValues As DataSet
        Dim dfc As New DaemonDataFieldCollection
        Dim iNext As Integer = 0

        dsValues = m_TaskSet.GetAllDistinctValues(sFieldName)

        ' Each distinct value becomes a string field, keyed by the field name plus a zero-based
        ' counter; for "user_name" with two values the keys are "user_name0" and "user_name1".
        For Each row As DataRow In dsValues.Tables(0).Rows
            dfc.Add(sFieldName & iNext.ToString,
                    New DaemonDataField(sFieldName,
                                        row(sFieldName),
                                        eDaemonDataFieldType.eString))
            iNext += 1
        Next
        Return dfc
    End Function

    Public Function AddNew(record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        ' The new ID is one above the current highest task number; if the highest is 41, the new
        ' task gets 42.
        Dim recordUID As Integer = m_TaskSet.GetMaxTaskNumber + 1

        ' The record must be a DaemonTaskRow, or this cast throws. The new task is written to the
        ' database but not added to the list.
        DirectCast(record, DaemonTaskRow).task_UID = recordUID
        m_TaskSet.AddNew(record)
        Return recordUID
    End Function

    Public Sub Delete(record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        ' The database row is deleted first and then removed from the list; if the record is not
        ' in the list, List.Remove just returns False.
        m_TaskSet.Delete(record)
        Remove(DirectCast(record, DaemonTaskRow))
    End Sub

    ''' <summary>
    ''' Reads and writes pass straight through to the DaemonTaskMethods object, which stores the
    ''' value.
    ''' </summary>
    Public Property SortString As String Implements IDaemonDataSource.SortString
        Get
            Return m_TaskSet.SortString
        End Get
        Set(value As String)
            m_TaskSet.SortString = value
        End Set
    End Property

    Public Property ClauseString As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_TaskSet.ClauseString
        End Get
        Set(value As String)
            m_TaskSet.ClauseString = value
        End Set
    End Property
End Class
