' Prepares a search job for submission and then tracks its progress on a Mascot server.
' Housekeeping checks that the job's parameter set exists, either as a file or as a labelled row
' in the daemon parameters table. It then calls MakeUpload, which builds the multipart form
' prototype into strMimeProto, and decides whether data files may be merged and how the import
' filter is configured; a failed check pauses the task. SearchRunning reads the first status line
' that client.pl returns for the submitted task. It then waits, retries, abandons the search or
' hands the finished search to FollowUp.
Imports System.Text
Imports System.IO
Imports System.Net
Imports MascotLib
Imports MascotDataAccess

Partial Class clsJob
#Region "Member declarations"

    'handle multiple Mascot instances
#End Region

#Region "Housekeeping"
    ''' <summary>
    ''' This prepares a job for submission and returns True when it is ready. On a missing parameter
    ''' set, a search form that could not be built, or a merge requested for a non-MS/MS search, it
    ''' logs a warning, pauses the task and returns False.
    ''' </summary>
    Protected Function Housekeeping()
        ' Any runtime error in the checks below is caught and logged under code MDS1014 with the
        ' error number and description; PauseTask is not called on that path.
        Try

        Console.WriteLine(Now() & " " & uID & " Enter Housekeeping")

        'make sure we've got the form ..
        MakeTags()

        'check the param set exists
        Dim Msg As String
        Dim boolFound As Boolean
        Dim oda As MascotDBConnection
        Dim oodbc As MascotDBConnection

        ' boolFound starts False and is set only when the parameter set is found. With
        ' g_bparametersFromFile set, parameter_set is a file path that must exist on disk;
        ' otherwise it is a label that must match a row in the daemon parameters table.
        boolFound = False
        If g_bparametersFromFile Then
            If File.Exists(parameter_set) Then
                boolFound = True
            End If
        Else
            ' The connection is opened only for this lookup and disposed in the Finally block, so
            ' it is released even when the query throws.
            oda = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Try
                If Not New DaemonParamsTable(oda).GetParameterSetWithLabel(parameter_set) Is Nothing Then
                    boolFound = True
                End If
            Finally
                If Not oda Is Nothing Then
                    oda.Dispose()
                End If
            End Try
        End If

        ' MakeUpload logs its own failure, so only the pause is needed on that branch; a missing
        ' parameter set is logged with MDS1146 before pausing.
        If boolFound Then
            'go make the form that's going to be posted for a new search ..
            If Not MakeUpload() Then
                PauseTask()
                Return False
            End If
        Else
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", _
                "(MDS1146) Parameter set (" & parameter_set & ") not found", False)
            PauseTask()
            Return False
        End If
        ' A second connection loads this job's rows from the daemon file table, keyed by uID, so
        ' that its data files can be counted.
        oodbc = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
        Try
            Dim tblDaemonFile As New DaemonFileTable(oodbc, uID)
            tblDaemonFile.Reload()
            ' Merging is switched off for monitor and follower schedules and whenever fewer than
            ' two data files are listed. With one file, a non-MS/MS search therefore passes the
            ' next check. With two or more files on another schedule and merge_data_files set,
            ' SEARCH must be MIS.
            If my_schedule_type = "monitor" Or my_schedule_type = "follower" _
                Or tblDaemonFile.Count < 2 Then
                merge_data_files = False
            End If
        Finally
            If Not oodbc Is Nothing Then
                oodbc.Dispose()
            End If
        End Try
        ' UCase$ makes the comparison case-insensitive, so a stored value of "mis" also counts as
        ' an MS/MS search.
        If merge_data_files And UCase$(GetSearchParameterValue("SEARCH", "")) <> "MIS" Then
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", _
                "(MDS1147) Data files can only be merged for MS/MS search", False)
            PauseTask()
            Return False
        End If

        'tweak up the filter off the DAT file first parameter line to match with filter file disk location

        If import_filter <> "" And import_filter <> "--- None ---" And import_filter <> "Mascot Distiller" Then
            ' Only a named filter other than "--- None ---" and "Mascot Distiller" is configured
            ' here. Its disk path is read from the user preferences under the filter's own name.
            ' The utility XML and its schema are both located under the AppDataPath preference.
            Dim moPrefs As PreferenceStore
            moPrefs = New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)

            Try
                import_filter_path = moPrefs.GetValue(import_filter)
                oUtilXmlAccess = New UtilXmlAccess(System.IO.Path.Combine(moPrefs.GetValue("AppDataPath"), "daemon_di_utils.xml"), System.IO.Path.Combine(moPrefs.GetValue("AppDataPath"), "daemon_di_utils_1.xsd"))
            Finally
                ' The preference store is disposed once all the paths have been read;
                ' oUtilXmlAccess was built from those paths, so it is still used below.
                If Not moPrefs Is Nothing Then
                    moPrefs.Dispose()
                End If
            End Try
            ' filter_fields is HTML-decoded and then written as the outer XML of the utility named
            ' by import_filter, so an entity-encoded value becomes XML markup again.
            If filter_fields <> "" Then filter_fields = WebUtility.HtmlDecode(filter_fields)
            oUtilXmlAccess.SetUtilityOuterXML(import_filter, filter_fields)
        End If

        Return True
        Catch
        Dim Msg As String = "(MDS1014) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", Msg, False)
        End Try
    End Function
#End Region

#Region "Creating the upload form"
    ''' <summary>
    ''' Builds the multipart form prototype for a new search and stores it in strMimeProto. FORMVER
    ''' with value 1.01 always comes first. USERID, MULTI_SITE_MODS and LIBRARY_SEARCH follow when
    ''' their conditions hold, and the parameter set's own fields come last. Each part has the same
    ''' layout: "--" and strBoundary, a line of strContent with the quoted field name, a blank line,
    ''' the value and a newline.
    ''' </summary>
    Protected Function MakeUpload() As Boolean

        Dim strNewline As String
        Dim strFormField() As String
        Dim strTagval() As String
        Dim strNextTag() As String
        Dim strValues As Object
        Dim strValue As Object
        Dim odbc As MascotDBConnection
        Dim dpar As DaemonParamsRow
        Dim table_dpar As DaemonParamsTable
        Dim strTag As String
        Dim strVal() As String
        Dim strVal2 As String

        Const MIME_NEWLINE As String = vbNewLine

        Dim sbMime As StringBuilder = New StringBuilder

        Try
            'add the compulsory bit at the start
            sbMime.Append("--")
            sbMime.Append(strBoundary)
            sbMime.Append(MIME_NEWLINE)
            sbMime.Append(strContent)
            sbMime.Append("""FORMVER""")
            sbMime.Append(MIME_NEWLINE)
            sbMime.Append(MIME_NEWLINE)
            sbMime.Append("1.01")
            sbMime.Append(MIME_NEWLINE)

            ' The USERID part is added only when mascot_user_id is set. Its value is the user_id
            ' of the first element of spoofable.
            If Not mascot_user_id Is Nothing Then
                sbMime.Append("--")
                sbMime.Append(strBoundary)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(strContent)
                sbMime.Append("""")
                sbMime.Append("USERID")
                sbMime.Append("""")
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(CStr(spoofable(0).user_id))
                sbMime.Append(MIME_NEWLINE)
            End If

            ' MULTI_SITE_MODS=1 needs all three conditions: MultiSiteMods is set, the import
            ' filter is Mascot Distiller, and AtLeastVersion accepts ServerVersion against 2.4.0.
            If MultiSiteMods And import_filter = "Mascot Distiller" _
                And AtLeastVersion(ServerVersion, "2.4.0") Then
                sbMime.Append("--")
                sbMime.Append(strBoundary)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(strContent)
                sbMime.Append("""")
                sbMime.Append("MULTI_SITE_MODS")
                sbMime.Append("""")
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append("1")
                sbMime.Append(MIME_NEWLINE)
            End If

            ' LIBRARY_SEARCH=1 depends only on the server version and is sent when AtLeastVersion
            ' accepts 2.5.100.
            If AtLeastVersion(ServerVersion, "2.5.100") Then
                sbMime.Append("--")
                sbMime.Append(strBoundary)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(strContent)
                sbMime.Append("""")
                sbMime.Append("LIBRARY_SEARCH")
                sbMime.Append("""")
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append(MIME_NEWLINE)
                sbMime.Append("1")
                sbMime.Append(MIME_NEWLINE)
            End If

            'now add the tags from the dat files or database
            If g_bparametersFromFile Then 'fill in the form with the tags from .dat file
                ' In file mode, parameter_set is a path and each line is a NAME=value pair. The
                ' Using block closes the reader even when a later step throws.
                Using objReader As StreamReader = New StreamReader(parameter_set)
                    Do While Not objReader.EndOfStream
                        strNewline = objReader.ReadLine
                        ' The limit of 2 splits at the first "=" only, so "COM=a=b" gives "COM"
                        ' and "a=b" and the value keeps its own equals signs. A line without
                        ' "=", such as a blank one, adds no field.
                        strNextTag = strNewline.Split("=".ToCharArray(), 2)
                        ' QUANTITATION is remembered in quant_method and is still sent as a form
                        ' field by the final branch. COM is only stored in tagged_search_title and
                        ' never becomes a form field.
                        If IsArray(strNextTag) Then
                            If strNextTag.Length = 2 And strNextTag(0) = "QUANTITATION" Then
                                quant_method = strNextTag(1)
                            End If
                            If strNextTag.Length = 2 And strNextTag(0) = "COM" Then
                                'we want this one to line up with a number of similar tagged searches
                                tagged_search_title = strNextTag(1)
                            ElseIf strNextTag.Length = 2 And (strNextTag(0) = "MODS" Or strNextTag(0) = "IT_MODS") Then
                                ' SplitModString fills the array with the individual
                                ' modifications. Each non-empty one becomes a separate part under
                                ' the same name, so a MODS line holding two modifications yields
                                ' two MODS parts.
                                SplitModString(strNextTag(1), strFormField)
                                For Each strField As String In strFormField
                                    If Not String.IsNullOrEmpty(strField) Then
                                        sbMime.Append("--")
                                        sbMime.Append(strBoundary)
                                        sbMime.Append(MIME_NEWLINE)
                                        sbMime.Append(strContent)
                                        sbMime.Append("""")
                                        sbMime.Append(strNextTag(0))
                                        sbMime.Append("""")
                                        sbMime.Append(MIME_NEWLINE)
                                        sbMime.Append(MIME_NEWLINE)
                                        sbMime.Append(strField)
                                        sbMime.Append(MIME_NEWLINE)
                                    End If
                                Next
                            ElseIf strNextTag.Length = 2 Then
                                ' For USERNAME and USEREMAIL, each tag_list entry is split on the
                                ' null character into a key and a replacement, and the value is
                                ' replaced when it equals the key. The scan continues after a
                                ' match, so later entries are compared with the already replaced
                                ' value.
                                If strNextTag(0) = "USERNAME" Or strNextTag(0) = "USEREMAIL" Then
                                    For Each strValues In tag_list
                                        strTagval = strValues.ToString.Split(vbNullChar)
                                        If strNextTag(1) = strTagval(0) Then
                                            strNextTag(1) = strTagval(1)
                                        End If
                                    Next
                                End If
                                sbMime.Append("--")
                                sbMime.Append(strBoundary)
                                sbMime.Append(MIME_NEWLINE)
                                sbMime.Append(strContent)
                                sbMime.Append("""")
                                sbMime.Append(strNextTag(0))
                                sbMime.Append("""")
                                sbMime.Append(MIME_NEWLINE)
                                sbMime.Append(MIME_NEWLINE)
                                sbMime.Append(strNextTag(1))
                                sbMime.Append(MIME_NEWLINE)
                            End If
                        End If
                    Loop
                End Using
            Else 'fill in the form with the tags from the database
                ' Database mode mirrors the file branch, reading the labelled row's fields by name
                ' and skipping fields whose value is Nothing. If no row has the label, the form
                ' keeps only the leading fixed parts and True is still returned.
                odbc = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Try
                    table_dpar = New DaemonParamsTable(odbc)
                    dpar = table_dpar.GetParameterSetWithLabel(parameter_set)
                    If Not dpar Is Nothing Then
                        With dpar
                            For Each strTag In .FieldNames
                                strValue = .Field(strTag).Value
                                If Not strValue Is Nothing Then
                                    ' The handling matches file mode: QUANTITATION is recorded and
                                    ' also sent, COM is only recorded, and MODS and IT_MODS are
                                    ' split into one part per modification.
                                    If strTag = "QUANTITATION" Then
                                        quant_method = CType(strValue, String)
                                    End If
                                    If strTag = "COM" Then
                                        tagged_search_title = CType(strValue, String)
                                    ElseIf strTag = "MODS" Or strTag = "IT_MODS" Then
                                        SplitModString(CType(strValue, String), strVal)
                                        For Each strVal2 In strVal
                                            If Not String.IsNullOrEmpty(strVal2) Then
                                                sbMime.Append("--")
                                                sbMime.Append(strBoundary)
                                                sbMime.Append(MIME_NEWLINE)
                                                sbMime.Append(strContent)
                                                sbMime.Append("""")
                                                sbMime.Append(strTag)
                                                sbMime.Append("""")
                                                sbMime.Append(MIME_NEWLINE)
                                                sbMime.Append(MIME_NEWLINE)
                                                sbMime.Append(strVal2)
                                                sbMime.Append(MIME_NEWLINE)
                                            End If
                                        Next
                                    Else
                                        ' The key replacement works as in file mode, comparing the
                                        ' Object value strValue with the first piece of each
                                        ' tag_list entry.
                                        If strTag = "USERNAME" Or strTag = "USEREMAIL" Then
                                            For Each strValues In tag_list
                                                strTagval = strValues.ToString.Split(vbNullChar)
                                                If strValue = strTagval(0) Then
                                                    strValue = strTagval(1)
                                                End If
                                            Next
                                        End If
                                        sbMime.Append("--")
                                        sbMime.Append(strBoundary)
                                        sbMime.Append(MIME_NEWLINE)
                                        sbMime.Append(strContent)
                                        sbMime.Append("""")
                                        sbMime.Append(strTag)
                                        sbMime.Append("""")
                                        sbMime.Append(MIME_NEWLINE)
                                        sbMime.Append(MIME_NEWLINE)
                                        ' Numeric fields are written with the invariant culture,
                                        ' so a Single always uses "." as its decimal separator
                                        ' whatever the service locale.
                                        Select Case .Field(strTag).Type
                                            Case eDaemonDataFieldType.eInteger
                                                sbMime.Append(CType(strValue, Integer).ToString(System.Globalization.CultureInfo.InvariantCulture))
                                            Case eDaemonDataFieldType.eSingle
                                                sbMime.Append(CType(strValue, Single).ToString(System.Globalization.CultureInfo.InvariantCulture))
                                            Case Else
                                                sbMime.Append(strValue)
                                        End Select
                                        sbMime.Append(MIME_NEWLINE)
                                    End If
                                End If
                            Next
                        End With
                    End If
                Finally
                    ' Disposing in Finally releases the connection even if a field conversion
                    ' throws, for example when a stored value cannot be converted to Integer or
                    ' Single.
                    If Not odbc Is Nothing Then
                        odbc.Dispose()
                    End If
                End Try
            End If

            ' The prototype ends after the last field, with no closing boundary line. If an error
            ' occurs, it is logged, strMimeProto keeps its earlier value and False is returned.
            strMimeProto = sbMime.ToString
            Return True
        Catch e As Exception
            Dim Msg As String = "(MDS1015) " & e.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, " ", Msg, False)
            Return False
        End Try
    End Function
#End Region

#Region "Running a search"
    ''' <summary>
    ''' Checks the Mascot server once for the current task's status and acts on it. A pause request
    ''' stops the job at once, and nothing is fetched within the first 10 seconds after submission.
    ''' Only the first line of the status reply is used, parsed as name=value. Its lower-cased name
    ''' decides between waiting, logging, retrying, abandoning and FollowUp. Any runtime error is
    ''' logged under MDS1016 and the sub exits.
    ''' </summary>
    Protected Sub SearchRunning()
        Dim strcommand As String
        Dim param_value() As String
        Dim strParams() As String
        Dim taskpar As String
        Dim param_name As String
        Dim task_value As String

        Console.WriteLine(Now() & " " & uID & " Enter SearchRunning")
        On Error GoTo SearchRunning_Error

        ' A pending pause clears both my_job_searching and PleasePause before PauseTask, so the
        ' request is acted on only once.
        If PleasePause Then
            my_job_searching = False
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        ' Elapsed time is compared as OLE Automation date values, where one day is 1.0. Ten
        ' seconds is 10 / 86400 = 0.000115740..., so for a search submitted 5 seconds ago the sub
        ' returns without contacting the server.
        If Date.FromOADate(Now.ToOADate - CType(t_CurrentResult.submitted, Date).ToOADate()) < Date.FromOADate(0.00011574074074074075) Then 'wait 10 seconds
            Exit Sub
        End If

        'We'll need a new copy
        If Not GetHttpDocWithLogin(task_mascot_url, "client.pl?status&task_id=" & t_CurrentFile.mascot_task_id, taskpar) Then Exit Sub

        ' This point is reached only when GetHttpDocWithLogin succeeded; on failure the sub has
        ' already returned with nothing changed. The reply is split on CRLF if it contains one,
        ' otherwise on LF, and only the first line is kept.
        If InStr(taskpar, vbCrLf) Then
            strcommand = vbCrLf
        Else
            strcommand = vbLf
        End If
        strParams = Split(taskpar, strcommand)
        If IsArray(strParams) Then
            If UBound(strParams) > -1 Then
                taskpar = strParams(0)
            End If
        End If
        ' The status line is split at the first "=" only, so "error=2" gives the name "error" and
        ' the value "2". A line without "=", such as "queued", is all name, and task_value stays
        ' Nothing.
        If InStr(taskpar, "=") > 0 Then
            param_value = Split(taskpar, "=", 2)
            If IsArray(param_value) Then
                param_name = param_value(0)
                If UBound(param_value) > 0 Then
                    task_value = param_value(1)
                End If
            End If
        Else
            param_name = taskpar
        End If

        Select Case LCase(param_name)
            Case "problem"
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, _
                "(MDS1148) " & task_value, t_CurrentResult)
            Case "unknown_id"
                'this means that we didn't get given a task ID, or another instance of Mascot
                'has deleted us.
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, _
                    "(MDS1149) Invalid task ID", t_CurrentResult)
                ' The Distiller status is updated only when rover_path exists on disk and the
                ' import filter is Mascot Distiller; the same test guards each later status
                ' update.
                If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                    StatusInfo.StatusMsg = "Invalid task ID"
                    UpdateDistillerSearchStatus(StatusInfo)
                End If
                AbandonSearch()
            Case "id_assigned"
                ' Four hours is 4 / 24 = 0.1666... days. A task still only id_assigned after that
                ' is logged and resubmitted through RetrySearch, while a younger one is left to
                ' wait.
                If Date.FromOADate(Now.ToOADate() - CType(t_CurrentResult.submitted, Date).ToOADate()) > Date.FromOADate(0.16666666666666666) Then '4 hours
                    g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, _
                        "(MDS1150) Failed to reach queued or running status after 4 hours", t_CurrentResult)
                    If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                        StatusInfo.StatusMsg = "Failed to reach queued or running status after 4 hours"
                        UpdateDistillerSearchStatus(StatusInfo)
                    End If
                    RetrySearch()
                Else
                    'just wait for it to complete
                End If
            Case "queued"
                Exit Sub
            Case "running"
                ' A priority held in temp_search_priority is sent once with nice_job when the
                ' search is seen running, then reset to -1 so that it is not sent again. The reply
                ' overwrites taskpar and is not inspected.
                If temp_search_priority > -1 Then
                    GetHttpDocWithLogin(task_mascot_url, "client.pl?nice_job&task_id=" & t_CurrentFile.mascot_task_id & "&nice_value=" & temp_search_priority, taskpar)
                    temp_search_priority = -1
                End If
            Case "complete"
                ' The results cache is checked before follow-up. Each branch that abandons the
                ' search exits early, as does each that only waits, so the next poll can look again.
                If GetHttpDocWithLogin(task_mascot_url, "client.pl?results_cache_status&task_id=" & t_CurrentFile.mascot_task_id, taskpar) Then
                    ' InStr returns a position or 0, so each test is true when the text appears
                    ' anywhere in the reply. Missing result files and an unknown ID both abandon
                    ' the search.
                    If InStr(taskpar, "missing_resultsfile") Or _
                        InStr(taskpar, "missing_results_filename") Then
                        If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                            StatusInfo.StatusMsg = "No result file"
                            UpdateDistillerSearchStatus(StatusInfo)
                        End If
                        AbandonSearch()
                        Exit Sub
                    ElseIf InStr(taskpar, "unknown_id") Then 'this means that we didn't get given a task ID correctly
                        If File.Exists(rover_path) And import_filter = "Mascot Distiller" Then
                            StatusInfo.StatusMsg = "Invalid task ID"
                            UpdateDistillerSearchStatus(StatusInfo)
                        End If
                        AbandonSearch()
                        Exit Sub
                    ElseIf InStr(taskpar, "creating=") Then
                        'it's in hand now
                        Exit Sub
                    ElseIf InStr(taskpar, "not_created") Then
                        ' When the cache has not been created, a create_results_cache request is
                        ' sent and the sub returns, so a later status check finds the cache being
                        ' created or ready.
                        GetHttpDocWithLogin(task_mascot_url, "client.pl?create_results_cache&task_id=" & t_CurrentFile.mascot_task_id, taskpar)
                        Exit Sub
                    End If
                End If

                ' This is reached when the cache reply names none of the tested states, or when
                ' the cache request itself failed. The search is then treated as complete and
                ' FollowUp gets 0.
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, _
                    "Search completed", t_CurrentResult)
                FollowUp(0)
            Case "error"
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, _
                    "Search failed", t_CurrentResult)
                ' The error status carries a code that is converted to Int16 for FollowUp; a
                ' non-numeric value raises an error that jumps to the MDS1016 handler.
                FollowUp(CType(task_value, Int16))
            ' A searchcontrol-error status is only logged, and no other action is taken here.
            Case "searchcontrol-error"
                g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, _
                    "(MDS1151) Error return from ms-searchcontrol.exe: " & task_value, t_CurrentResult)
        End Select

        Exit Sub
SearchRunning_Error:
        ' Resume SearchRunning_Exit clears the error state before leaving, and the On Error Resume
        ' Next at the exit label covers only the end of the sub.
        Dim Msg As String = "(MDS1016) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, Msg, t_CurrentResult)
        Resume SearchRunning_Exit
SearchRunning_Exit:
        On Error Resume Next
    End Sub
#End Region

End Class
