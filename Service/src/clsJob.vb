' Runs one scheduled Daemon task on a timer: each Elapsed event calls Take_Action, which either
' keeps serving work already in progress (a running search, Distiller processing or quantitation,
' or a generic import) or takes the next file from the monitor, follower or batch preparation and
' sends it towards a search. The steps hand their state to each other through fields, chiefly
' t_CurrentFile, t_CurrentResult, upload_path, upload_content, next_class_action and the my_job_*
' flags. Interlocked flags keep two runs of one job from overlapping, and a shared flag lets only
' one job at a time do its first pass. On the first pass the job logs in to the Mascot server and
' runs the PreTask command before any file is handled.
Imports MascotLib
Imports System.Timers
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Net.Mime.MediaTypeNames
Imports System.Security.Cryptography
Imports MascotLib.MascotLog
Imports MascotLib.Utilities

Imports MascotDataAccess

Partial Friend Class clsJob
    ''' <summary>
    ''' Created only by StartTimer(Double); StartTimer() throws if it is still Nothing, and
    ''' StopTimer uses it without a check.
    ''' </summary>
    Protected m_Timer As System.Timers.Timer = Nothing
    ''' <summary>
    ''' 0 when idle and 1 while this instance is inside Take_Action; it is set through Interlocked,
    ''' so an Elapsed event that arrives on another thread-pool thread during a run returns at once.
    ''' </summary>
    Protected m_iSyncPoint As Integer = 0
    ''' <summary>
    ''' Shared by every clsJob and used only while FirstTime is set, so at most one job's first pass
    ''' runs at a time.
    ''' </summary>
    Protected Shared m_iSharedSyncPoint As Integer = 0
    'Event record fields
    Public uID As Integer
    Public task_label As String
    Public parameter_set As String
    Public import_filter As String
    Public import_filter_path As String
    Public import_filter_description As String
    Public import_filter_output_extension As String
    Public filter_options As String
    Public filter_fields As String
    Public export_fields As String
    ''' <summary>
    ''' The file row being worked on and its result row, both kept between ticks so a later tick can
    ''' continue the same file.
    ''' </summary>
    Protected t_CurrentFile As New DaemonFileRow
    Protected t_CurrentResult As New DaemonResultRow
    Protected my_schedule_type As String
    Public new_files_only As Boolean
    Public sub_directories As Boolean
    Public start_time As Date
    Public monitor_directory As String
    Public monitor_filename As String
    Public follow_up As Short
    Public fu_score As Integer
    Public fu_repeat As Boolean
    Public fu_number As Integer
    Protected my_fu_interval As String
    Public fu_move As Boolean
    Public fu_discard As Boolean
    Public fu_task As String
    Protected my_status As String
    Public auto_print As Boolean
    Public pre_task_command As String
    Public pre_task_wait As Boolean
    Public pre_task_halt As Boolean
    Public pre_search_command As String
    Public pre_search_wait As Boolean
    Public pre_search_halt As Boolean
    Public post_search_command As String
    Public post_search_wait As Boolean
    Public post_search_halt As Boolean
    Public post_task_command As String
    Public post_task_wait As Boolean
    Public post_task_halt As Boolean
    Public msm_user_name As String
    Public merge_data_files As Boolean
    Public search_priority As Short
    Public mascot_user_id As String
    Public start_after As String            'Whether this job will start after another one

    'Local class members
    Protected my_created As Date
    Protected my_control_index As Short
    ''' <summary>
    ''' While any of these four flags is set, Take_Action hands the tick to the matching service
    ''' routine and does not prepare a new file.
    ''' </summary>
    Protected my_job_searching As Boolean
    Protected my_job_processing As Boolean
    Protected my_job_quanting As Boolean
    Protected my_job_import_generic As Boolean
    Protected my_data_file As String
    Protected my_data_path As String
    Protected my_search_title As String
    Protected my_peak_list_cache As String
    Public PleasePause As Boolean
    Public task_mascot_url As String

    'Local variables
    Protected FirstTime As Boolean
    Protected strMimeProto As String
    Protected strMime As String
    Protected file_number As Integer

    ''' <summary>
    ''' Take_Action returns early while this time lies in the future; the constructor sets it to
    ''' Now, and it moves forward by no_data_delay seconds when a file gives no data.
    ''' </summary>
    Protected next_class_action As Date
    Protected monitor_list As Dictionary(Of String, String)
    Protected new_file_list As Dictionary(Of String, String)
    Protected tagged_search_title As String
    Protected secondary_search_title As String
    Protected tag_list As Collection
    Protected helperArg As String
    ''' <summary>
    ''' Only one of the two carries the data for a submission: upload_content holds it inline, and
    ''' upload_path names a file holding it.
    ''' </summary>
    Protected upload_content As String
    Protected upload_path As String
    Protected temp_search_priority As Short
    Protected peak_list_save As String
    Protected oUtilXmlAccess As Object
    Protected sFormat As String
    Protected SpecialProcessing As String = ""
    Protected original_path As String = ""
    Protected bOUTPATH As Boolean = False
    Protected bOUTFILE As Boolean = False
    Protected bOUTDIR As Boolean = False
    Protected SaveStdOut As Boolean = False
    Protected m_GenericProc As System.Diagnostics.Process = Nothing
    Protected m_StdOut As StreamWriter = Nothing
    Protected ServerVersion As String = ""
    Protected spoofable() As Utilities.MASCOT_USERS
    ''' <summary>
    ''' Take_Action treats an empty value as not yet connected and runs the server check and login
    ''' first.
    ''' </summary>
    Public sessionID As String
    Public MascotSecurityEnabled As Boolean

    'Support for Mascot HTTP server
    Protected m_request As HttpWebRequest
    Protected m_response As WebResponse

    'Support for Mascot Distiller
    Protected hWatched As Integer
    Protected StatusInfo As DISTILLER_STATUS_INFO
    Protected rover_path As String
    Protected quant_method As String
    Protected Extension As String
    Protected CurrentDistillerSample As Short

    ''' <summary>
    ''' Sets next_class_action to Now so the first tick can act at once, then starts the timer with
    ''' timer_tick_delay converted from seconds to milliseconds. Errors are logged with code MDS1012
    ''' and are not raised.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrHandler
        monitor_list = New Dictionary(Of String, String)
        new_file_list = New Dictionary(Of String, String)
        my_created = Now
        next_class_action = Now
        FirstTime = True
        my_job_searching = False
        my_job_processing = False
        my_job_quanting = False
        my_control_index = TaskIndex
        StartTimer(timer_tick_delay * 1000)
        Exit Sub
ErrHandler:
        'User-defined error handler goes here.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1012) " & Err.Number & ": " & Err.Description, False)
    End Sub

    ''' <summary>
    ''' The first call creates the timer and attaches TimerElapsed once. Later calls change the
    ''' interval only when it differs, stopping the timer first, so StartTimer(5000) made twice only
    ''' starts it again.
    ''' </summary>
    Public Sub StartTimer(dInterval As Double)
        If m_Timer Is Nothing Then
            m_Timer = New System.Timers.Timer(dInterval)
            m_Timer.Enabled = True
            AddHandler m_Timer.Elapsed, AddressOf TimerElapsed
        Else
            If m_Timer.Interval <> dInterval Then
                StopTimer()
                m_Timer.Interval = dInterval
            End If
        End If
        StartTimer()
    End Sub

    ''' <summary>
    ''' Throws MascotException if the timer has not been created by the overload that takes an
    ''' interval.
    ''' </summary>
    Public Sub StartTimer()
        If m_Timer Is Nothing Then
            Throw New MascotException(MascotLog.eEventLevel.eError, uID, task_label, " ", "Timer started without being initialised")
        End If
        m_Timer.Start()
    End Sub

    Public Sub StopTimer()
        m_Timer.Stop()
    End Sub

    ''' <summary>
    ''' On the first pass the shared flag is taken before the instance flag, and both are released
    ''' in Finally. After that only the instance flag is used. Exceptions from Take_Action are
    ''' logged (MDS1001 or MDS1002) and are not raised.
    ''' </summary>
    Protected Sub TimerElapsed(sender As Object, e As ElapsedEventArgs)
        If FirstTime Then
            ' CompareExchange returns the old value, so a nonzero result means another job holds
            ' the shared flag.
            If Interlocked.CompareExchange(m_iSharedSyncPoint, 1, 0) <> 0 Then
                Console.WriteLine(Now() & " " & uID & " FirstTime: Attempt to Take_Action blocked by m_iSharedSyncPoint")
                Return
            Else
                Console.WriteLine(Now() & " " & uID & " FirstTime: Attempt to Take_Action allowed by m_iSharedSyncPoint")
            End If

            If Interlocked.CompareExchange(m_iSyncPoint, 1, 0) <> 0 Then
                Console.WriteLine(Now() & " " & uID & " FirstTime: Attempt to Take_Action blocked by m_iSyncPoint")
                ' Releases the shared flag taken just above, so other jobs are not locked out
                ' while this instance is busy.
                Interlocked.Exchange(m_iSharedSyncPoint, 0)
                Return
            End If
            Try
                Take_Action()
            Catch ex As Exception
                Dim sMessage As String = "(MDS1001) " & ex.Message
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sMessage, False)
            Finally
                Interlocked.Exchange(m_iSharedSyncPoint, 0)
                Interlocked.Exchange(m_iSyncPoint, 0)
            End Try
        Else
            If Interlocked.CompareExchange(m_iSyncPoint, 1, 0) <> 0 Then
                Console.WriteLine(Now() & " " & uID & " Attempt to Take_Action blocked by m_iSyncPoint")
                Return
            End If

            Try
                Take_Action()
            Catch ex As Exception
                Dim sMessage As String = "(MDS1002) " & ex.Message
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sMessage, False)
            Finally
                Interlocked.Exchange(m_iSyncPoint, 0)
                ' Stopping and starting again restarts the countdown, so the next tick is measured
                ' from the end of this run. A timer that was disabled during the run stays
                ' stopped.
                If m_Timer.Enabled Then
                    StopTimer()
                    StartTimer()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs one step of the task state machine: connect if needed, continue work in progress,
    ''' honour the wait time and the "after" dependency, prepare the next file, create or reuse its
    ''' result row, find the data to upload, check it, and then submit the search.
    ''' </summary>
    Public Sub Take_Action()
        On Error GoTo ErrHandler

        ' Any failure in the server check, the login or the daemon permission check pauses the
        ' task and ends the tick, so the next tick tries the connection again.
        If sessionID = "" Then
            If IsServerAlive(task_mascot_url, "Mascot Daemon Engine") Then
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Connected to Mascot server at " & task_mascot_url, False)
            Else
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1141) Mascot server at " & task_mascot_url & " is not functioning correctly.", False)
                PauseTask()
                Exit Sub
            End If
            If Not MascotLogin(task_mascot_url, MascotUserName, MascotPassword, MascotSecurityEnabled) Then
                PauseTask()
                Exit Sub
            End If
            If Not isDaemonPermitted(task_mascot_url, False) Then
                PauseTask()
                Exit Sub
            End If

            SetMySpoof(task_mascot_url)
            If GetHttpDocWithLogin(task_mascot_url, "client.pl?version", ServerVersion) Then
                ' InStr gives the 1-based position p of "Version", and Right keeps what follows
                ' the p+7 characters before it. For "abc Version X" (13 characters, p=5) that is
                ' Right(s, 1) = "X". The loop then strips trailing characters with codes below 33,
                ' such as spaces and line ends.
                ServerVersion = Right(ServerVersion, Len(ServerVersion) - InStr(ServerVersion, "Version") - 7)
                Do While AscW(Right(ServerVersion, 1)) < 33
                    ServerVersion = Left(ServerVersion, Len(ServerVersion) - 1)
                Loop
            End If
        End If

        ' Work in progress comes before new work. When ServiceDistiller or ServiceGeneric returns
        ' True, control jumps to L0 to merge or submit what they produced.
        If my_job_searching Then
            SearchRunning()
            Exit Sub
        ElseIf my_job_processing Then
            If ServiceDistiller() Then GoTo L0
            Exit Sub
        ElseIf my_job_quanting Then
            DistillerQuantitateService()
            Exit Sub
        ElseIf my_job_import_generic Then
            If ServiceGeneric() Then GoTo L0
            Exit Sub
        End If

        ' While waiting, an "after" task looks up the task whose ID is the first space-separated
        ' token of start_after. Once that task is neither running nor paused, this task's files
        ' are rescheduled and it starts at once; other schedule types simply wait.
        If next_class_action > Now Then
            'if type is after so the previous job is going to update it
            If my_schedule_type = "after" Then
                Dim arrStartAfterJob As String()
                Dim taskAfter As DaemonTaskRow
                Dim iIncrementSeconds As Int32 = 0

                arrStartAfterJob = Split(start_after, " ")
                Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim temp As DaemonFileRow
                    Dim taskListAfter = New DaemonTaskTable(mascotDbConnection)

                    taskAfter = taskListAfter.GetTask(Convert.ToInt32(arrStartAfterJob(0)))

                    'if the dependent task is working, do not update files T_files state
                    If taskAfter.task_status = "running" Or taskAfter.task_status = "paused" Then
                        Exit Sub
                    Else
                        Dim fileTable As DaemonFileTable
                        fileTable = New DaemonFileTable(mascotDbConnection, uID)
                        fileTable.SortString = "next_action asc"
                        fileTable.Reload()
                        For Each temp In fileTable
                            ' iIncrementSeconds/1800/24 days equals 2×iIncrementSeconds seconds,
                            ' so files in next_action order are spaced two seconds apart; the
                            ' third file (i=2) gets Now plus 4 seconds.
                            temp.next_action = DateTime.FromOADate(Now.ToOADate + iIncrementSeconds / 1800 / 24)
                            iIncrementSeconds = iIncrementSeconds + 1
                            ' A failed update leaves the remaining rows and the task start time
                            ' unchanged and ends the tick, and the next tick tries again.
                            If Not TryToUpdateRow(fileTable, temp) Then
                                Exit Sub
                            End If
                        Next temp

                        taskListAfter.SetTaskStartTime(uID, Now)
                    End If
                End Using

                next_class_action = Now
            Else
                Exit Sub
            End If
        End If

        ' The PreTask command runs only on the first pass, after Housekeeping succeeds. If it
        ' fails, PleasePause is cleared before pausing.
        If FirstTime Then
            If Not Housekeeping() Then
                Exit Sub
            End If

            If Not ExternalProcess("PreTask", "", "", "") Then
                PleasePause = False
                PauseTask()
                Exit Sub
            End If
        End If

        ' Each preparation routine picks the current file. For batch tasks with nothing left, a
        ' successful merge clears merge_data_files and returns, so the next tick reaches
        ' TaskComplete; a failed merge completes the task at once.
        Select Case my_schedule_type
            Case "monitor"
                If Not MonitorPrep() Then Exit Sub
            Case "follower"
                If Not FollowerPrep() Then Exit Sub
            Case Else
                If Not BatchPrep() Then
                    If merge_data_files Then
                        If MergeDataFiles() Then
                            merge_data_files = False
                            Exit Sub
                        End If
                    End If
                    TaskComplete()
                    Exit Sub
                End If
        End Select

        ' The preparation may have pushed next_class_action into the future.
        If next_class_action > Now Then Exit Sub

        PrepDataPathParams()

        ' A file that already has a result number reuses that result row. Otherwise a new row is
        ' added with year-zero submitted and returned times, and its number is written back to the
        ' file row. A failure at either step pauses the task.
        If Not merge_data_files Then
            If GetFieldOrDefault(t_CurrentFile.result_number, 0) > 0 Then
                Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim results = New DaemonResultTable(mascotDbConnection)
                    t_CurrentResult = results.GetResultNumber(t_CurrentFile.result_number)
                End Using
            Else
                t_CurrentResult.task_UID = uID
                t_CurrentResult.input_data_file = UNCPath.GetUNCPath(my_data_path).UNCName
                t_CurrentResult.returned = dtYearZero
                t_CurrentResult.submitted = dtYearZero
                If auto_print Then
                    t_CurrentResult.auto_print = True
                Else
                    t_CurrentResult.auto_print = False
                End If

                Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim results = New DaemonResultTable(mascotDbConnection)

                    If TryToAddNew(results, t_CurrentResult) Then
                        'Update the file entry
                        t_CurrentFile.result_number = t_CurrentResult.result_number
                        Dim files = New DaemonFileTable(mascotDbConnection, uID)
                        If Not TryToUpdateRow(files, t_CurrentFile) Then
                            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Unable to update row in files table", t_CurrentResult)
                            PleasePause = False
                            PauseTask()
                            Exit Sub
                        End If
                    Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Unable to add row to results table", False)
                        PleasePause = False
                        PauseTask()
                        Exit Sub
                    End If
                End Using
            End If
        End If

        ' The file already has a Mascot task ID, so the job switches to polling that search and
        ' does not submit it again.
        If GetFieldOrDefault(t_CurrentFile.mascot_task_id, "") <> "" Then
            merge_data_files = False
            my_job_searching = True
            my_search_title = GetFieldOrDefault(t_CurrentFile.file_comment, "")
            If File.Exists(rover_path) Then
                StatusInfo.TaskId = t_CurrentFile.mascot_task_id
            End If
            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search has already been submitted", t_CurrentResult)
            Exit Sub
        End If

        sFormat = ""

        'Has the file already been imported?
        Dim strIntermediate = GetFieldOrDefault(t_CurrentFile.intermediate, "")

        ' A stored intermediate value means the file was imported before. A value starting with
        ' "--" is used as the upload content itself; any other value is taken as a file name.
        If strIntermediate <> "" Then
            'Yes, grab it
            If Left(strIntermediate, 2) = "--" Then
                upload_path = ""
                upload_content = strIntermediate
            Else
                upload_path = GetLocalName(strIntermediate)
                upload_content = ""
            End If
        Else
            Select Case import_filter
                Case "--- None ---"
                    ' upload_path keeps its value from earlier ticks. A path under peak_list_root
                    ' is sent as Mascot generic format; an empty path makes the raw data file the
                    ' upload.
                    If upload_path > "" Then
                        If Left(upload_path, Len(peak_list_root)) = peak_list_root Then
                            sFormat = "FORMAT=Mascot generic"
                        End If
                    Else
                        upload_path = my_data_path
                    End If
                Case "Mascot Distiller"
                    If Not InitialiseDistiller() Then
                        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of Distiller problem", t_CurrentResult)
                        PleasePause = False
                        PauseTask()
                        Exit Sub
                    End If
                    ' A Nothing sample number means the Distiller group has not been expanded yet.
                    ' The created entries are stored before import, and a sample number of 0 skips
                    ' the import.
                    If t_CurrentFile.sample_number Is Nothing Then
                        ' Mascot Distiller processing on a group of sample spots - set up all the extra files on the first pass
                        t_CurrentFile.sample_number = CreateNewDistillerEntries()
                        Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                            Dim files = New DaemonFileTable(mascotDbConnection, uID)
                            If Not TryToUpdateRow(files, t_CurrentFile) Then
                                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", t_CurrentResult)
                                PleasePause = False
                                PauseTask()
                                Exit Sub
                            End If
                        End Using
                    End If
                    If t_CurrentFile.sample_number.Value <> 0 Then
                        If upload_path = "" Then
                            If ImportDistiller(t_CurrentFile.sample_number.Value) Then Exit Sub
                            DestroyDistillerObjects()
                        End If
                    End If
                Case Else
                    If upload_path = "" Then
                        ' A True return from ImportGeneric ends this tick.
                        If ImportGeneric(-1) Then Exit Sub
                    End If
            End Select
        End If

' Also reached from ServiceDistiller and ServiceGeneric. In merge mode nothing is submitted: the
' file's next_action is set to year zero and saved, and the data waits for MergeDataFiles.
L0:
        If merge_data_files Then
            t_CurrentFile.next_action = dtYearZero
            Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim files = New DaemonFileTable(mascotDbConnection, uID)
                If Not TryToUpdateRow(files, t_CurrentFile) Then
                    merge_data_files = False
                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", t_CurrentResult)
                    PleasePause = False
                    PauseTask()
                End If
            End Using

            Exit Sub
        End If

        ' Data counts as present when the inline content is non-empty, or when the upload file
        ' exists and is longer than 3 bytes, so a 3-byte file is rejected.
        Dim blFileOK As Boolean = False
        If upload_content > "" Then
            blFileOK = True
        ElseIf upload_path > "" Then
            If File.Exists(upload_path) Then
                If (New FileInfo(upload_path).Length) > 3 Then blFileOK = True
            End If
        End If
        ' The logged cause depends on whether the file was imported before and on which filter was
        ' used. The file is then parked with a year-zero next_action, and the job waits
        ' no_data_delay seconds (seconds/3600/24 gives days for the OADate value).
        If blFileOK = False Then
            If GetFieldOrDefault(t_CurrentFile.intermediate, "") <> "" Then
                'File already imported
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1142) No queries selected for repeat search?", t_CurrentResult)
            Else
                'File not imported previously
                Select Case import_filter
                    Case "--- None ---"
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1143) Could not read data file, is it a text file?", t_CurrentResult)
                    Case "Mascot Distiller"
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1144) No data from Mascot Distiller (check parameters)", t_CurrentResult)
                    Case Else
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1145) No output from " & import_filter_description & " (check parameters)", t_CurrentResult)
                End Select
            End If

            t_CurrentFile.next_action = dtYearZero
            Using mascotDbConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim files = New DaemonFileTable(mascotDbConnection, uID)

                If Not TryToUpdateRow(files, t_CurrentFile) Then
                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Pausing task because of a task database problem", t_CurrentResult)
                    PleasePause = False
                    PauseTask()
                    Exit Sub
                End If
            End Using

            next_class_action = DateTime.FromOADate(Now().ToOADate + no_data_delay / 3600 / 24)
            Exit Sub
        End If

        ' Stop masses are removed only from fresh imports, when the stop-masses file exists in the
        ' app data folder and the SEARCH parameter is PMF. Files under 65,536 bytes are read into
        ' memory. Only inline content without "BEGIN IONS" is filtered; larger files go up by path
        ' unchanged.
        If GetFieldOrDefault(t_CurrentFile.intermediate, "") = "" Then
            Dim bStopMasses As Boolean = File.Exists(Path.Combine(myAppDataPath, "Mascot_Daemon_PMF_stop_masses.txt"))
            If bStopMasses And UCase(GetSearchParameterValue("SEARCH", "")) = "PMF" Then
                If (New FileInfo(upload_path).Length) < (64 * 1024) Then
                    upload_content = SlurpCompleteFile(upload_path)
                    upload_path = ""
                End If
                If upload_content > "" And Not upload_content.Contains("BEGIN IONS") Then FilterOutStopMasses(upload_content)
            End If
        End If

        ' The MIME body is built before the PreSearch command runs, and SubmitSearch runs only if
        ' that command succeeds.
        MakeMime()

        If Not ExternalProcess("PreSearch", "", "", "") Then
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        SubmitSearch()
        Exit Sub
' Any runtime error in Take_Action ends the tick with an MDS1013 log entry; the task is not paused
' here.
ErrHandler:
        'User-defined error handler goes here.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1013) " & Err.Number & ": " & Err.Description, t_CurrentResult)
    End Sub

End Class
