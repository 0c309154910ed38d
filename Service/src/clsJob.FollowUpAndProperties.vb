' Finishes a search job and exposes the job's state. FollowUp takes the search's error code,
' retries when the server is busy, and reads the result summary. It then reports status to
' Distiller and applies the follow-up thresholds. Failing queries go into an intermediate
' multipart file. A discarded result is either rescheduled on the current row or queued as a new
' row under another task. The current file row is then updated through the daemon file table, and
' any runtime error pauses the task; MakeTags builds the placeholder list used for tag
' substitution.
Imports MascotLib.Utilities
Imports System.Globalization
Imports System.IO

Partial Friend Class clsJob

    ''' <summary>
    ''' ErrorCode values handled here: 51 means the server is busy, -2 means the search was killed,
    ''' other negatives mean it crashed, 0 means success, and positive values are server error codes
    ''' whose text is fetched from the server.
    ''' </summary>
    Protected Sub FollowUp(ByRef ErrorCode As Short)

        On Error GoTo ErrTrap

        Dim strBuf As String
        Dim fnum As Short
        Dim hit_mass As Integer
        Dim hit_score As Integer
        Dim resultinfo As RESULT_INFO
        Dim search_status As String, hit_database As String, hit_accession As String, results_file As String
        Dim i As Integer
        Dim proceed As Boolean
        Dim next_action As Date
        Dim discarded As Boolean
        Dim sig_score As Single
        Dim lines() As String
        Dim proceedQuery As Boolean
        Dim score As Single
        Dim Prot_score As Single
        Dim sValue As String
        Dim lQuery As Single

        ' A busy server is not treated as a result: the search is retried after the monitor delay
        ' and none of the follow-up or row update below runs.
        If ErrorCode = 51 Then
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Server reports too many searches running, trying once more", t_CurrentResult)
            If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                StatusInfo.StatusMsg = "Too many searches running"
                StatusInfo.ErrorCode = 51
                UpdateDistillerSearchStatus(StatusInfo)
            End If
            DelayTime(monitor_action_delay)
            RetrySearch()
            Exit Sub
        End If

        If ErrorCode < 0 Then
            results_file = " "
            hit_database = " "
            hit_accession = "<error>"
            hit_score = 0
            hit_mass = 0
            ' Negative codes get placeholder result fields so that the status report and row
            ' update further down still have values to store.
            If ErrorCode = -2 Then
                search_status = "Search killed"
            Else
                search_status = "Search crashed"
            End If
        Else
            ' ParseResult is tried up to five times, and each failed attempt clears resultinfo and
            ' sleeps one hour, so this loop can block the thread for about five hours.
            For i = 1 To 5
                proceed = ParseResult(hit_accession, hit_mass, hit_score, search_status, hit_database, results_file, resultinfo)
                If proceed Then
                    Exit For
                Else
                    resultinfo = Nothing
                End If
                Threading.Thread.Sleep(3600000) '1 hour is NOT to big a delay
            Next i
        End If
        ' Only reached with an empty results_file after a non-negative code, because the negative
        ' branch sets it to a single space.
        If results_file = "" Then
            results_file = " "
            hit_database = " "
            hit_accession = "<error>"
            hit_score = 0
            hit_mass = 0
            If ErrorCode > 0 Then
                ' The server's error text is cut to 250 characters before it is stored as the
                ' status.
                search_status = Left(GetMascotErrorText(task_mascot_url, ErrorCode, t_CurrentFile.mascot_task_id, ServerVersion), 250)
            Else
                search_status = "Unable to retrieve result summary"
            End If
        End If

        If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
            If ErrorCode <> 0 Then
                StatusInfo.StatusMsg = search_status
            Else
                StatusInfo.StatusMsg = "Search complete"
            End If
            StatusInfo.ErrorCode = ErrorCode
            StatusInfo.ResultsFile = results_file
            UpdateDistillerSearchStatus(StatusInfo)

            ' Quantitation is started only when the search completed and Distiller reported the
            ' search as OK.
            If StatusInfo.StatusMsg = "Search complete" And DistillerSearchOK Then
                DistillerQuantitateInit()
            End If
        End If

        ' dtYearZero is the value written to next_action when no repeat is scheduled below.
        next_action = dtYearZero 'the beginning of time
        proceed = True
        proceedQuery = True
        discarded = False
        sig_score = 0

        ' This condition is repeated at the three points that open, fill and close the
        ' intermediate file, so fnum is valid only while it holds.
        If (follow_up > 0) And (resultinfo.queries > 0) And (resultinfo.selectpeptides = 1) Then
            fnum = FreeFile()
            ' The intermediate file is a multipart form-data body in the peak list cache, named
            ' after file_number. It holds an INTERMEDIATE part with the results file, then QUE
            ' parts.
            strBuf = Path.Combine(my_peak_list_cache, file_number & ".intermediate")
            FileOpen(fnum, strBuf, OpenMode.Output)
            PrintLine(fnum, "--" & strBoundary)
            PrintLine(fnum, "Content-Disposition: form-data; name=""INTERMEDIATE""" & vbCrLf)
            PrintLine(fnum, results_file)
            Dim user_parameters As String
            ' The task's user parameters are fetched from the server and written as the first QUE
            ' part, but only when the request succeeds and returns text.
            If GetHttpDocWithLogin(task_mascot_url, "client.pl?user_params&task_id=" & t_CurrentFile.mascot_task_id, user_parameters) Then
                If user_parameters <> "" Then
                    PrintLine(fnum, "--" & strBoundary)
                    PrintLine(fnum, "Content-Disposition: form-data; name=""QUE""" & vbCrLf)
                    PrintLine(fnum, user_parameters)
                End If
            End If
        End If

        If follow_up = 2 Then
            If fu_score >= 1 Then
                ' The offset is 10 times log10(fu_score / 20). For example, fu_score 200 gives
                ' +10, fu_score 20 gives 0 and fu_score 2 gives -10. A value below 1 leaves the
                ' offset at 0 and logs an error.
                sig_score = 10 * (Math.Log(fu_score) - Math.Log(20)) / Math.Log(10)
            Else
                g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1153) Invalid probability criterion for follow-up", t_CurrentResult)
            End If
        End If

        If (follow_up > 0) And (resultinfo.queries > 0) And (resultinfo.selectpeptides = 1) Then
            Prot_score = fu_score
            i = 0
            ' Skips ahead to the first line that starts with "ionquery". Query data is read from
            ' there in groups of three lines.
            While (i <= UBound(resultinfo.lines)) AndAlso Not (Left(resultinfo.lines(i), 8) = "ionquery")
                i = i + 1
            End While
            ' Each group holds the query text, its score and its per-query threshold, each written
            ' as "name=value". A line without "=" leaves that field at its default.
            While i + 2 < UBound(resultinfo.lines)
                sValue = ""
                If InStr(resultinfo.lines(i), "=") > 0 Then
                    lines = Split(resultinfo.lines(i), "=", 2)
                    If UBound(lines) > 0 Then sValue = lines(1)
                End If
                score = 0
                If InStr(resultinfo.lines(i + 1), "=") > 0 Then
                    lines = Split(resultinfo.lines(i + 1), "=", 2)
                    ' Scores are parsed with the invariant culture, so a decimal point is expected
                    ' whatever the machine's locale. A non-numeric value raises an error, which
                    ' goes to ErrTrap.
                    If UBound(lines) > 0 Then score = Single.Parse(lines(1), CultureInfo.InvariantCulture)
                End If
                lQuery = 0
                If InStr(resultinfo.lines(i + 2), "=") > 0 Then
                    lines = Split(resultinfo.lines(i + 2), "=", 2)
                    If UBound(lines) > 0 Then lQuery = Single.Parse(lines(1), CultureInfo.InvariantCulture)
                End If
                ' In mode 2 the threshold follows each query. For example, with lQuery 30 and
                ' fu_score 20 (offset 0), a score of 25 fails and 35 passes. In mode 1 the
                ' threshold stays fu_score for every query.
                If follow_up = 2 Then Prot_score = lQuery + sig_score
                ' A query fails if it has no score, if its threshold is -1, or if its score is
                ' under the threshold. A failing query is copied into the intermediate file for a
                ' later search, and proceed becomes False.
                If (score = 0) Or (lQuery = -1) Or (score < Prot_score) Then
                    proceed = False
                    PrintLine(fnum, "--" & strBoundary)
                    PrintLine(fnum, "Content-Disposition: form-data; name=""QUE""" & vbCrLf)
                    PrintLine(fnum, sValue)
                Else
                    ' proceedQuery becomes False once any query passes. This later decides whether
                    ' the discard message is logged instead of reporting the hit.
                    proceedQuery = False
                End If
                i = i + 3
            End While
            If proceed = False Then
                discarded = True
            End If
        End If

        If (follow_up > 0) And (resultinfo.queries > 0) And (resultinfo.selectpeptides = 1) Then
            FileClose(fnum)
            ' fnum is reset to 0 so that the error handler does not close the file a second time.
            fnum = 0
        End If

        ' Protein-level mode. follow_up 1 compares hit_score with fu_score directly, and
        ' follow_up 2 adds the score offset to the protein threshold.
        If resultinfo.selectpeptides = 0 Then
            If follow_up = 1 Then
                If hit_score < fu_score Then
                    discarded = True
                End If
            ElseIf follow_up = 2 Then
                ' sigscoreprot comes from the parsed result; the log offset moves this threshold
                ' up or down.
                If hit_score < resultinfo.sigscoreprot + sig_score Then
                    discarded = True
                End If
            End If
        End If

        If discarded = True Then
            If fu_repeat Then
                ' An unmatched interval leaves next_action at dtYearZero. fu_number is added in
                ' the chosen unit, and weeks are converted to 7 days each.
                Select Case fu_interval
                    Case "minutes"
                        next_action = Date.Now.AddMinutes(fu_number)
                    Case "hours"
                        next_action = Date.Now.AddHours(fu_number)
                    Case "days"
                        next_action = Date.Now.AddDays(fu_number)
                    Case "weeks"
                        next_action = Date.Now.AddDays(fu_number * 7)
                    Case "months"
                        next_action = Date.Now.AddMonths(fu_number)
                End Select
                ' The intermediate path is stored only if the file has content. The current row
                ' keeps it so that its next run searches just the failing queries.
                If (resultinfo.selectpeptides = 1) And (proceed = False) Then
                    If File.Exists(strBuf) Then
                        If New FileInfo(strBuf).Length > 0 Then
                            t_CurrentFile.intermediate = MascotLib.UNCPath.GetUNCPath(strBuf).UNCName
                        End If
                    End If

                    Using MyConnection As _
                      New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                        Dim t As New MascotLib.DaemonFileTable(MyConnection, uID)
                        ' A failed row update ends the method here, skipping the status report,
                        ' PostSearch and the final row update.
                        If Not TryToUpdateRow(t, t_CurrentFile) Then Exit Sub

                    End Using
                End If

            ElseIf fu_move Then
                ' With Like, the pattern "#* *" requires a leading digit and a later space. For
                ' example, "12 My task" passes, and its first token 12 becomes the target task
                ' UID.
                If fu_task = "--- None ---" Or Not fu_task Like "#* *" Then
                    g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1154) Follow-up task not specified", t_CurrentResult)
                Else
                    lines = Split(fu_task, " ")
                    If CInt(lines(0)) < 1 Then
                        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1155) Follow-up task (" & fu_task & ") does not exist", t_CurrentResult)
                    Else

                        Using MyConnection As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                            Dim t As New MascotLib.DaemonFileTable(MyConnection)
                            Dim n_file As New MascotLib.DaemonFileRow
                            With n_file
                                ' The new row points the target task at the same data file, is due
                                ' at once, and takes the title cut to 255 characters as its
                                ' comment.
                                .task_UID = Convert.ToInt32(lines(0))
                                .file_name = MascotLib.UNCPath.GetUNCPath(my_data_path).UNCName
                                .next_action = Date.Now
                                If secondary_search_title > "" Then
                                    .file_comment = Left(secondary_search_title, 255)
                                End If
                                If (resultinfo.selectpeptides = 1) And (proceed = False) Then
                                    If File.Exists(strBuf) Then
                                        If New FileInfo(strBuf).Length > 0 Then
                                            .intermediate = MascotLib.UNCPath.GetUNCPath(strBuf).UNCName
                                        End If
                                    End If
                                End If
                                ' A saved peak list takes priority over the upload path when
                                ' setting the new row's peak list.
                                If peak_list_save > "" Then
                                    .peak_list = peak_list_save
                                ElseIf upload_path > "" Then
                                    .peak_list = MascotLib.UNCPath.GetUNCPath(upload_path).UNCName
                                End If
                            End With
                            ' If the row cannot be added, the jump to ErrZoom leaves the Using
                            ' block (which disposes the connection) and skips reporting,
                            ' PostSearch and the current row update.
                            If TryToAddNew(t, n_file) = 0 Then
                                GoTo ErrZoom
                            End If

                        End Using
                    End If
                End If
            End If
        Else
            ' A result that is kept needs no intermediate file, so it is deleted. Errors are
            ' ignored, for example when the file was never created and strBuf is still unset.
            On Error Resume Next
            If strBuf <> "" Then Kill(strBuf)
            On Error GoTo ErrTrap
        End If

        ' The result is dropped only when discarding is enabled, the result was discarded and no
        ' single query passed. Otherwise the hit is recorded and optionally exported.
        If fu_discard And discarded And proceedQuery Then
            g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search results discarded (score of " & hit_score & " less than specified threshold)", t_CurrentResult)
        Else
            HangOnStatus(hit_accession, hit_mass, hit_score, search_status, hit_database, resultinfo.resultsUrl)
            If export_fields > "" Then ExportResults(resultinfo.file, resultinfo.exportpath)
        End If

        ' When the PostSearch external process fails, the task is paused without updating the file
        ' row.
        If Not ExternalProcess("PostSearch", resultinfo.file, resultinfo.resultsUrl, resultinfo.exportpath) Then
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        ' Clearing mascot_task_id separates the row from the finished search. next_action is
        ' either the repeat time or dtYearZero.
        t_CurrentFile.next_action = next_action
        t_CurrentFile.mascot_task_id = Nothing
        Using MyConnection As _
            New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim t As New MascotLib.DaemonFileTable(MyConnection, uID)
            If Not TryToUpdateRow(t, t_CurrentFile) Then Exit Sub

        End Using
ErrZoom:
        ' Every path that gets this far, including the failed-add jump, clears the searching flag
        ' and honours a pending pause request.
        my_job_searching = False
        If PleasePause Then
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        Exit Sub
ErrTrap:
        ' Any runtime error in FollowUp ends here. The error is logged with its number and
        ' description, then cleanup runs.
        strBuf = "(MDS1025) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strBuf, t_CurrentResult)
        ' Resume clears the error state before cleanup, so that the On Error Resume Next in
        ' ErrTrap2 takes effect.
        Resume ErrTrap2

ErrTrap2:
        On Error Resume Next
        ' Closes the intermediate file if an error struck while it was open, then stops the job
        ' and pauses the task.
        If fnum > 0 Then FileClose(fnum)
        my_job_searching = False
        PleasePause = False
        PauseTask()
        Exit Sub
    End Sub

    Public ReadOnly Property Created() As DateTime
        Get
            Return my_created
        End Get
    End Property

    Public ReadOnly Property Control_index() As Short
        Get
            Return my_control_index
        End Get
    End Property

    Public ReadOnly Property Job_searching() As Boolean
        Get
            Return my_job_searching
        End Get
    End Property

    Public ReadOnly Property Job_processing() As Boolean
        Get
            Return my_job_processing
        End Get
    End Property

    Public ReadOnly Property Job_quanting() As Boolean
        Get
            Return my_job_quanting
        End Get
    End Property

    Public ReadOnly Property Job_import_generic() As Boolean
        Get
            Return my_job_import_generic
        End Get
    End Property

    Public ReadOnly Property Data_file() As String
        Get
            Return my_data_file
        End Get
    End Property

    Public ReadOnly Property Data_path() As String
        Get
            Return my_data_path
        End Get
    End Property

    Public ReadOnly Property Search_title() As String
        Get
            Return my_search_title
        End Get
    End Property

    Public Property schedule_type() As String
        Get
            Return my_schedule_type
        End Get
        Set(ByVal value As String)
            ' Only the listed schedule words are stored. Any other value leaves the previous
            ' setting unchanged.
            Select Case value
                Case "now"
                    my_schedule_type = "now"
                Case "timed"
                    my_schedule_type = "timed"
                Case "after"
                    my_schedule_type = "after"
                Case "monitor"
                    my_schedule_type = "monitor"
                Case "follower"
                    my_schedule_type = "follower"
            End Select
        End Set
    End Property

    Public Property fu_interval() As String
        Get
            Return my_fu_interval
        End Get
        Set(ByVal value As String)
            ' Only these four units are accepted, so FollowUp's "months" case cannot be reached
            ' through this setter. Any other value keeps the old interval.
            Select Case value
                Case "minutes"
                    my_fu_interval = "minutes"
                Case "hours"
                    my_fu_interval = "hours"
                Case "days"
                    my_fu_interval = "days"
                Case "weeks"
                    my_fu_interval = "weeks"
            End Select
        End Set
    End Property

    Public Property Status() As String
        Get
            Return my_status
        End Get
        Set(ByVal value As String)
            ' Unknown status strings are ignored, and the current status is kept.
            Select Case value
                Case "running"
                    my_status = "running"
                Case "paused"
                    my_status = "paused"
                Case "completed"
                    my_status = "completed"
                Case "cancelled"
                    my_status = "cancelled"
                Case "new"
                    my_status = "new"
            End Select
        End Set
    End Property

    Public Property Peak_list_cache() As String
        Get
            Return my_peak_list_cache
        End Get
        Set(ByVal value As String)
            my_peak_list_cache = value
        End Set
    End Property

    Protected Sub MakeTags()
        On Error GoTo ErrTrap

        ' The collection is rebuilt on each call. Every entry is a placeholder tag and its value
        ' joined by a null character, so a reader can split them apart.
        tag_list = New Collection
        tag_list.Add("<taskname>" & vbNullChar & task_label)
        tag_list.Add("<parameters>" & vbNullChar & parameter_set)
        tag_list.Add("<localhost>" & vbNullChar & myComputerName)
        tag_list.Add("<localuser>" & vbNullChar & myUserName)
        tag_list.Add("<msm_user_name>" & vbNullChar & msm_user_name)
        ' The Mascot user fields are taken from the first entry of spoofable.
        tag_list.Add("<mascot_user_id>" & vbNullChar & spoofable(0).user_id)
        tag_list.Add("<mascot_user_name>" & vbNullChar & spoofable(0).user_name)
        tag_list.Add("<mascot_user_full_name>" & vbNullChar & spoofable(0).user_full_name)
        tag_list.Add("<mascot_user_email>" & vbNullChar & spoofable(0).user_email)
        ' The task directory is the peak list root joined with "uID task_label", for example "7
        ' Nightly run".
        tag_list.Add("<task_directory>" & vbNullChar & Path.Combine(peak_list_root, String.Format("{0} {1}", uID, task_label)))
        Exit Sub
ErrTrap:
        Dim strBuf As String = "(MDS1028) " & Err.Number & ": " & Err.Description
        ' Errors are logged with code MDS1028 and not passed on, which can leave tag_list partly
        ' filled.
        g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, uID, task_label, " ", strBuf, False)

    End Sub

End Class
