' Fetches a Mascot search's result summary over HTTP, parses its key=value lines into a
' RESULT_INFO, and reduces it to a top-hit accession, score, mass, description, database and
' results URL. It also stores such values on the current result row and downloads an export of a
' results file. The remaining methods move the task between completed, paused, running and
' cancelled. Each state change updates my_status, starts or stops the timer, writes the status to
' the task table through a fresh database connection, and logs an event. Completion and
' cancellation also remove the job from the global colJobs collection.
Option Strict Off
Option Explicit On

Imports MascotLib

Partial Class clsJob

    '===========================================================================================

    Protected Function ParseResult(ByRef strAccession As String, ByRef lngMass As Integer, _
                ByRef lngScore As Integer, ByRef strDescription As String, _
                ByRef strDatabase As String, ByRef strFileName As String, _
                ByRef results As modGlobal.RESULT_INFO) As Boolean

        Dim bSuccess As Boolean
        Dim tempstring, id_line(), header, eol As String
        Dim i As Integer

        ' The outputs are preset to placeholders, so any early False return leaves "<no result>",
        ' zero score and mass, and a generic description.
        bSuccess = False
        strAccession = "<no result>"
        lngScore = 0
        lngMass = 0
        strDescription = "Unable to retrieve result summary"

        ' Until the response has been split, any error goes to ParseResult_Fail. That handler logs
        ' the error number and returns True, with the outputs still at their defaults.
        On Error GoTo ParseResult_Fail

        'Retrieve header
        header = "client.pl?results_header&task_id=" & t_CurrentFile.mascot_task_id
        ' Servers older than 2.4.103, and follow-up searches (follow_up > 0), use the full results
        ' page instead of results_header. For example, ServerVersion "2.3" requests
        ' client.pl?results.
        If Not modGlobal.AtLeastVersion(ServerVersion, "2.4.103") Or follow_up > 0 Then
            header = "client.pl?results&task_id=" & t_CurrentFile.mascot_task_id
        End If

        If Not GetHttpDocWithLogin(task_mascot_url, header, tempstring) Then
            'This is the case when daemon is catching statu between package serialisation
            tempstring = "(MDS1185) Possible timeout waiting for result summary. Will try again in 1 hour."
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, Me.uID, Me.task_label, Me.my_data_file, tempstring, Me.t_CurrentResult)
            Return bSuccess
        End If

        'Analyse result header
        If (InStr(tempstring, vbCrLf) <> 0) Then
            eol = vbCrLf
        Else
            eol = vbLf
        End If
        results.lines = Split(tempstring, eol)

        ' From here on, parse errors (bad numbers included) go to ParseResult_Error. That handler
        ' records the tail of the raw response rather than the defaults.
        On Error GoTo ParseResult_Error

        'Retrieve more info on the page
        If IsArray(results.lines) Then
            For i = 0 To UBound(results.lines)

                ' The split limit of 2 keeps values that contain '=' whole. For example,
                ' "h1_text=a=b" gives key "h1_text" and value "a=b".
                If (InStr(results.lines(i), "=") > 0) Then
                    id_line = Split(results.lines(i), "=", 2)
                    If (UBound(id_line) > 0) Then
                        ' The forward scan stops at the first "ionquery1" or "selectpeptides" line
                        ' and counts that as success. Keys that come after the marker are not
                        ' read. A "problem" key returns True at once, with the outputs still at
                        ' their placeholders.
                        Select Case id_line(0)
                            Case "file"
                                results.file = id_line(1)
                            Case "release"
                                results.release = id_line(1)
                            Case "queries"
                                results.queries = id_line(1)
                            Case "num_hits"
                                results.num_hits = id_line(1)
                            Case "h1"
                                results.h1 = id_line(1)
                            Case "h1_text"
                                results.h1_text = id_line(1)
                            Case "sigscoreprot"
                                ' Invariant culture makes "0.05" parse the same under any locale.
                                ' A non-numeric value throws into ParseResult_Error.
                                results.sigscoreprot = Double.Parse(id_line(1), System.Globalization.CultureInfo.InvariantCulture)
                            Case "resultsperlscript"
                                results.resultsperlscript = id_line(1)
                            Case "ionquery1"
                                bSuccess = True
                                Exit For
                            Case "selectpeptides"
                                ' A non-numeric value, or one outside the Short range, throws into
                                ' ParseResult_Error.
                                results.selectpeptides = CType(id_line(1), Short)
                                bSuccess = True
                                Exit For
                            Case "problem"
                                ' an error
                                Return True
                        End Select
                    End If
                End If
            Next i

            ' Without a marker key, this returns False like the fetch-failure path, and the
            ' outputs keep their placeholders.
            If Not bSuccess Then
                'An error was thrown by the cgi or the cgi timed out
                'The daemon will HangOn until the error disapears after the manual resubmission
                'of the search (Either by the user or the monitor nt service).First case will fail but
                'the daemon is robust enought top catch a new Mascot server at any time (with the same IP).
                tempstring = "(MDS1179) Possible timeout waiting for result summary. Will try again in 1 hour."
                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, tempstring, t_CurrentResult)
                Return bSuccess
            End If

            ' The same version and follow-up test as the page choice applies here. On the full
            ' results page, this backward scan makes the last selectpeptides line override the
            ' value taken in the forward pass.
            If Not modGlobal.AtLeastVersion(ServerVersion, "2.4.103") Or follow_up > 0 Then

                ' If selectpeptides is a fix thing for all the results (this cgi bug was present for
                ' a long time and generates wrong result when selec_pept isn't specified, we can
                ' reparse the header and take the last occurence.
                For i = UBound(results.lines) To 0 Step -1
                    If (InStr(results.lines(i), "=") > 0) Then
                        id_line = Split(results.lines(i), "=", 2)
                        If (UBound(id_line) > 0) Then
                            Select Case id_line(0)
                                Case "selectpeptides"
                                    results.selectpeptides = CType(id_line(1), Short)
                                    Exit For
                            End Select
                        End If
                    End If
                Next i
            End If

            'Retrieve info on file and base probe
            strFileName = results.file
            ' File and database come straight from the "file" and "release" keys, so they stay
            ' empty if the page lacked them.
            strDatabase = results.release

            'Process hit report if required
            If (results.num_hits > 0) Then

                'Get top hit details
                id_line = Split(results.h1, ",")
                ' h1 must have at least four comma-separated fields: field 0 is the accession,
                ' field 1 the score and field 3 the mass, while field 2 is ignored. For example,
                ' "P1,87.4,x,45210.6" gives accession P1, score 87 and mass 45211. With fewer
                ' fields, the placeholders remain.
                If (IsArray(id_line)) Then
                    If (UBound(id_line) > 2) Then
                        strAccession = id_line(0)
                        ' Val reads only the leading number, so "87.4abc" gives 87.4, and the
                        ' conversion to Integer then rounds it.
                        lngScore = CType(Val(id_line(1)), Integer)
                        lngMass = CType(Val(id_line(3)), Integer)
                    End If
                End If

                'Get top hit description
                strDescription = Left(results.h1_text, 250)
            Else
                'No hit reported,so search is truely uninstesting (not just unsucessfull)

                strDescription = "Search did not return any significant hits"

            End If

            'Retrieve info on Result URL
            results.resultsUrl = ""
            ' A string compared with > "" is true for any non-empty value. The URL uses the page's
            ' own results script when one was given, and master_results.pl otherwise.
            If (results.file > "") Then
                If (results.resultsperlscript > "") Then
                    header = task_mascot_url & results.resultsperlscript & "?file="
                Else
                    header = task_mascot_url & "master_results.pl?file="
                End If
                If (InStr(header, "/cgi/../cgi/") > 0) Then
                    ' This collapses the first "/cgi/../cgi/" (12 characters) to "/cgi/". Left
                    ' keeps up to and including "/cgi/" (position + 4), and Right keeps everything
                    ' after the 12-character sequence. For example,
                    ' ".../mascot/cgi/../cgi/x.pl?file=" becomes ".../mascot/cgi/x.pl?file=".
                    header = Left(header, InStr(header, "/cgi/../cgi/") + 4) & Right(header, Len(header) - InStr(header, "/cgi/../cgi/") - 11)
                End If
                results.resultsUrl = header & results.file
            End If
        End If

        ' This point is reached only after a marker key was found, so it returns True.
        Return bSuccess

' Blanks file and database to a single space, marks the accession "<error>" and keeps the last 250
' characters of the raw response as the description. It returns True, unlike the warning paths,
' which return False.
ParseResult_Error:

        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, _
            "(MDS1152) Failed to parse response from ms-searchcontrol.exe: last 250 characters are in result description field", t_CurrentResult)

        strFileName = " "
        strDatabase = " "
        strAccession = "<error>"
        lngScore = 0
        lngMass = 0
        strDescription = Right(tempstring, 250)

        Return True

ParseResult_Fail:

        tempstring = "(MDS1018) " & Err.Number & ": " & Err.Description
        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, tempstring, t_CurrentResult)

        Return True

    End Function

    ''' <summary>
    ''' Copies only the meaningful inputs onto t_CurrentResult: non-empty strings and non-negative
    ''' numbers. Empty or negative values leave the stored field as it was. The row is then written
    ''' through TryToUpdateRow, and the in-memory values stay set even if that write fails.
    ''' </summary>
    Protected Sub HangOnStatus(ByRef strAccession As String, ByRef lngMass As Integer, _
            ByRef lngScore As Integer, ByRef strDescription As String, _
            ByRef strDatabase As String, ByRef strResultsurl As String)

        Dim tempstring As String

        With t_CurrentResult            'Store result information

            If strAccession > "" Then .accession = strAccession
            If lngMass >= 0 Then .hit_mass = lngMass
            If lngScore >= 0 Then .hit_score = lngScore
            If strDescription > "" Then .title_text = strDescription

            If strDatabase > "" Then .seq_database = strDatabase

            ' An "<error>" accession is stored, but it never sets result_url or the returned
            ' timestamp. Those two are set only together, and only from a non-empty URL.
            If strAccession <> "<error>" Then
                If strResultsurl > "" Then
                    .result_url = strResultsurl
                    .returned = Now
                End If
            End If

        End With

        Try
            With t_CurrentResult
                ' Each call opens its own connection, and Using disposes it even when
                ' TryToUpdateRow throws.
                Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
                    Dim daemonResultTable As New MascotLib.DaemonResultTable(daemonDB)
                    modGlobal.TryToUpdateRow(daemonResultTable, t_CurrentResult)
                End Using
            End With

        Catch ex As System.Exception
            tempstring = "(MDS1189) " & Err.Number & ": " & Err.Description
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, tempstring, t_CurrentResult)
        End Try

    End Sub
    '
    Protected Sub ExportResults(resfile As String, ByRef export_path As String)

        ' The request is export_dat_2.pl?file=<resfile>&, then sessionID=<id>& when security is on
        ' and a session exists, then export_fields. SendRequestMime saves the reply under a path
        ' derived from my_data_path and returns that path. If it throws, export_path keeps the
        ' caller's value.
        Dim httpObj As MascotLib.HttpRequestResponse
        Dim request, response As String
        Dim exception As System.Exception

        'Format request and submit it
        request = "export_dat_2.pl?file=" & resfile & "&"
        If sessionID <> "" And MascotSecurityEnabled = True Then
            request = request & "sessionID=" & sessionID & "&"
        End If
        request = request & export_fields
        httpObj = New MascotLib.HttpRequestResponse("", task_mascot_url & request, "Mascot Daemon Engine")
        Try
            export_path = httpObj.SendRequestMime(MungFilePath(my_data_path, "export"), response, resfile)

            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, _
                             "Exported search results to " & export_path, t_CurrentResult)

        Catch exception
            ' If the request left no response text to report, the exception message is logged
            ' instead.
            If response = "" Then
                response = exception.Message
            End If

            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, _
              "(MDS1181) Export of search results failed: " & response, t_CurrentResult)

        End Try

    End Sub
    '
    '===========================================================================================
    '
    Protected Sub TaskComplete()

        ' Ends a finished task. The in-memory status becomes "completed" before anything can fail.
        ' The timer is stopped and disposed, the task table is updated, and the PostTask external
        ' process runs. After that, the event is logged, the Mascot session is logged out and the
        ' folder change notification is closed.
        Dim tempstring As String
        Dim bResult As Boolean

        Console.WriteLine(Now() & " " & uID & " Enter TaskComplete")

        my_status = "completed"
        Try

            StopTimer()

            m_Timer.Dispose()

            Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
                Dim daemonTaskTable As New MascotLib.DaemonTaskTable(daemonDB)
                daemonTaskTable.SetTaskStatus(uID, "completed")
            End Using

            ' If PostTask fails, the task is paused instead, which overwrites the status to
            ' "paused". The Return exits the whole Sub, so the job is never removed from colJobs.
            If (Not ExternalProcess("PostTask", "", "", "")) Then
                PleasePause = False
                PauseTask()
                Return
            End If

            'Logging event
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task completed", False)

            If sessionID <> "" And MascotSecurityEnabled = True Then
                bResult = Utilities.GetHttpDocWrapper(task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & sessionID, True, tempstring, "Mascot Daemon Engine")
            End If

            ' This handle is closed only when a change notification was opened for the task.
            If hWatched <> 0 Then
                modGlobal.FindCloseChangeNotification(hWatched)
            End If

        Catch ex As System.Exception
            tempstring = "(MDS1020) " & Err.Number & ": " & Err.Description
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", tempstring, False)
        End Try

        ' request exclusive access
        Do While System.Threading.Interlocked.CompareExchange(Service1.g_iServiceSyncPoint, 1, 0) <> 0
            System.Threading.Thread.Sleep((1000))
        Loop

        ' The loop above has set g_iServiceSyncPoint from 0 to 1, polling once per second until no
        ' other holder remains. That gives this block exclusive use of colJobs.
        Try

            ' Jobs are keyed "T" plus their control index. Any removal error, such as a missing
            ' key, is swallowed, and the Finally block always resets the sync point to 0.
            modGlobal.colJobs.Remove("T" & CStr(my_control_index))

        Catch ex2 As System.Exception

        Finally

            ' release exclusive access
            System.Threading.Interlocked.Exchange(Service1.g_iServiceSyncPoint, 0)

        End Try

    End Sub
    'Graceful job restart
    Protected Sub RetrySearch()

        ' Clears the task ids on both the file and the result, and empties the tagged title. The
        ' file row is then written back, so it no longer carries the old Mascot task id. If that
        ' write reports failure, the method returns without checking PleasePause.
        Dim tempstring As String
        Dim daemonFileTable As DaemonFileTable

        On Error GoTo RetrySearch_Error

        my_job_searching = False

        t_CurrentFile.mascot_task_id = Nothing
        t_CurrentResult.mascot_task_id = Nothing
        tagged_search_title = ""

        ' update the database in a thread-safe way (create a new MascotDBConnection for this session)
        Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
            daemonFileTable = New MascotLib.DaemonFileTable(daemonDB, uID)
            If Not modGlobal.TryToUpdateRow(daemonFileTable, t_CurrentFile) Then
                Return
            End If
        End Using

        ' A pause requested while searching takes effect here. The flag is cleared first, so it is
        ' acted on once.
        If PleasePause Then
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        Exit Sub

RetrySearch_Error:
        tempstring = "(MDS1021) " & Err.Number & ": " & Err.Description
        MascotLib.Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, Me.uID, Me.task_label, Me.my_data_file, tempstring, Me.t_CurrentResult)

        ' Resume leaves the error handler and clears Err. The recovery block then runs under its
        ' own On Error Resume Next and always pauses the task.
        Resume RetrySearch_Recover

RetrySearch_Recover:
        On Error Resume Next

        my_job_searching = False
        PleasePause = False
        PauseTask()

    End Sub
    '===========================================================================================
    ' Job management procedures
    '''<summary>
    '''pause task
    ''' </summary>
    Public Sub PauseTask()
        ' Only stops the timer without disposing it, so ResumeTask can start it again. The job
        ' stays in colJobs. Any failure is logged with the exception message.
        Dim tempstring As String

        Try

            StopTimer()

            my_status = "paused"

            ' update the database in a thread-safe way (create a new MascotDBConnection for this session)
            Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
                Dim daemonTaskTable As New MascotLib.DaemonTaskTable(daemonDB)
                daemonTaskTable.SetTaskStatus(uID, "paused", Nothing, "OK")
            End Using

            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task paused", t_CurrentResult)

        Catch ex As System.Exception
            tempstring = "(MDS1022) : " & ex.Message
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", tempstring, False)

        End Try

    End Sub


    Public Sub ResumeTask()

        ' The status is set and written before StartTimer. If the database update or the log
        ' throws, the handler logs the error and the timer stays stopped, even though my_status
        ' already reads "running".
        Dim tempstring As String

        On Error GoTo ResumeTask_Error

        my_status = "running"

        ' update the database in a thread-safe way (create a new MascotDBConnection for this session)
        Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
            Dim daemonTaskTable As New MascotLib.DaemonTaskTable(daemonDB)
            daemonTaskTable.SetTaskStatus(uID, "running", Nothing, "OK")
        End Using

        MascotLib.Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", "Task resumed by user", False)

        StartTimer()

        Exit Sub

ResumeTask_Error:

        tempstring = "(MDS1023) " & Err.Number & ": " & Err.Description
        MascotLib.Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, Me.uID, Me.task_label, " ", tempstring, False)

    End Sub

    Public Sub CancelTask()

        ' Follows the same sequence as TaskComplete, but without the PostTask step and with
        ' "cancelled" as the status. Here the colJobs removal sits inside the same Try, so any
        ' earlier exception, such as a failed database update, skips the removal and leaves the
        ' job in the collection.
        Dim tempstring As String
        Dim bResult As Boolean

        my_status = "cancelled"

        Try

            StopTimer()

            m_Timer.Dispose()

            ' update the database in a thread-safe way (create a new MascotDBConnection for this session)
            Using daemonDB As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)
                Dim daemonTaskTable As New MascotLib.DaemonTaskTable(daemonDB)
                daemonTaskTable.SetTaskStatus(uID, "cancelled", Nothing, "OK")
            End Using

            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, " ", _
                "Task cancelled by user", False)

            ' The logout runs only when security is on and a session id exists. Its result is
            ' stored in bResult but not checked.
            If sessionID <> "" And MascotSecurityEnabled = True Then
                bResult = Utilities.GetHttpDocWrapper(task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & sessionID, True, tempstring, "Mascot Daemon Engine")
            End If

            If hWatched <> 0 Then
                modGlobal.FindCloseChangeNotification(hWatched)

            End If

            modGlobal.colJobs.Remove("T" & CStr(my_control_index))

        Catch ex As System.Exception
            tempstring = "(MDS1024) " & Err.Number & ": " & Err.Description
            MascotLib.Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, Me.uID, Me.task_label, " ", tempstring, False)
        End Try

    End Sub


End Class
