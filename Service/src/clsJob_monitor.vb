' Chooses the next data file a daemon task should work on and loads that file's paths into the
' task's fields. MonitorPrep watches a folder for changes, adds newly found files as rows in the
' task's file table, and picks the earliest-scheduled row whose size has stopped changing.
' FollowerPrep and BatchPrep pick only from rows already in the table. Each prep call first clears
' t_CurrentFile and resets t_CurrentResult, then sets t_CurrentFile to the chosen row and sets
' next_class_action. PrepDataPathParams reads t_CurrentFile, so a prep call must have chosen a
' file before it runs.
Imports MascotLib

Imports System.IO

Partial Friend Class clsJob


	''' <summary>
	''' Returns True with t_CurrentFile set when a monitored file is ready. Otherwise it returns
	''' False and next_class_action holds the time of the next check.
	''' </summary>
	Protected Function MonitorPrep() As Boolean
		Dim kb As New StringDictionary
		Dim tmp_monitor_list As New Dictionary(Of String, Integer)
		Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Enter MonitorPrep")
		Dim i As Integer
		MonitorPrep = False
		Dim RV As Integer
		Dim factor As Integer
		Dim fp As String
		Dim folder As String
		Dim frontpath As String
		Dim expandedfolder As String
		Dim fileuri As String
		t_CurrentFile = Nothing
		t_CurrentResult = New DaemonResultRow
		Using dbconn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
			Dim tblFile As New DaemonFileTable(dbconn, uID)
			tblFile.SortString = "next_action asc"
			tblFile.Reload()
			' After the first call, the change handle is polled with a 1 ms wait. If the folder
			' has not changed, the scan is skipped and only rows already in the table are
			' considered.
			If Not FirstTime And hWatched <> 0 Then
				RV = WaitForSingleObject(hWatched, 1)
				If RV <> WAIT_OBJECT_0 Then
					GoTo MonitorPrepOut
				End If
				' Re-arms the notification. If that fails, the handle is dropped, and this test
				' then stays false, so every later call rescans the folder.
				RV = FindNextChangeNotification(hWatched)
				If RV = False Then
					hWatched = 0
				End If
			End If
			' On the first call, files already in the table are put into monitor_list, so FindFile
			' does not report them as new.
			If FirstTime And tblFile.Count > 0 Then
				For Each afile As DaemonFileRow In tblFile
					fp = Utilities.GetLocalName(afile.file_name)
					If Not monitor_list.ContainsKey(fp) Then
						monitor_list.Add(fp, fp)
					End If
				Next
			End If
			If FirstTime Then
				' Derives the folder to watch by cutting at the first wildcard and then back to
				' the last separator, e.g. "C:\data\run*" becomes "C:\data\run*\", then
				' "C:\data\run", then "C:\data\".
				folder = monitor_directory
				If Right(folder, 1) <> DirSepChar Then
					folder = folder & DirSepChar
				End If
				If InStr(folder, "*") > 0 Then
					folder = Left(folder, InStr(folder, "*") - 1)
				End If
				If InStr(folder, "?") > 0 Then
					folder = Left(folder, InStr(folder, "?") - 1)
				End If
				folder = Left(folder, InStrRev(folder, DirSepChar))
				factor = FILE_NOTIFY_CHANGE_FILE_NAME Or FILE_NOTIFY_CHANGE_DIR_NAME
				If hWatched = 0 Then
					hWatched = FindFirstChangeNotification(folder, CInt(sub_directories), factor)
				End If
				' Either of these handle values is treated as having no watch handle.
				If hWatched = FILE_ACTION_ADDED Then
					hWatched = 0
				End If
				If hWatched = INVALID_HANDLE_VALUE Then
					hWatched = 0
				End If
			End If
			' A wildcard path is expanded into kb, one entry per matching folder. A plain path is
			' searched as it stands.
			If (InStr(monitor_directory, "*") > 0) Or (InStr(monitor_directory, "?") > 0) Then
				expandedfolder = ExpandFolder(monitor_directory & DirSepChar & "*", kb)
			Else
				kb.Add(monitor_directory, monitor_directory)
			End If
			For Each frontpath In kb.Values
				RV = FindFile((frontpath), monitor_filename, monitor_list, new_file_list, sub_directories, DataFileIsFolder())
			Next frontpath
			' When the table holds more rows than there are new files, each new file is looked up
			' by its UNC name and added only if it is missing. Otherwise every new file is added
			' without a lookup.
			If tblFile.Count > new_file_list.Count Then
				For Each fileuri In new_file_list.Keys
					fp = UNCPath.GetUNCPath(fileuri).UNCName

					Dim foundit = tblFile.GetFileName(fp)
					If foundit Is Nothing Then
						foundit = New DaemonFileRow
						With foundit
							.task_UID = uID
							.file_name = fp
							' On the first call with new_files_only, pre-existing files are
							' recorded with dtYearZero. Every selection loop skips rows at or
							' before dtYearZero, so these files are never picked.
							If FirstTime And new_files_only Then
								.next_action = dtYearZero
							Else
								.next_action = Now
								If Directory.Exists(fileuri) Then
									Try
										.file_size = TruncateLong(Utilities.GetFolderSize(fileuri, False))
									Catch ex As Exception
										Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, _
										 uID, task_label, " ", ex.Message, False)
										.file_size = -1
									End Try
								ElseIf File.Exists(fileuri) Then
									.file_size = TruncateLong(New FileInfo(fileuri).Length)
								Else
									.file_size = -1
								End If
								.size_checked = Now
							End If
						End With
						' A failed insert returns False at once. This skips the delay clamp and
						' the FirstTime reset and leaves new_file_list unchanged.
						If TryToAddNew(tblFile, foundit) = False Then
							GoTo MonitorPrepExit
						End If
					End If
					tmp_monitor_list.Add(fileuri, 0)
				Next
				' Entries are moved to monitor_list only after the loop, because removing keys
				' from new_file_list while enumerating it would throw.
				For Each fileuri In tmp_monitor_list.Keys
					new_file_list.Remove(fileuri)
					monitor_list.Add(fileuri, fileuri)
				Next
			Else
				For Each fileuri In new_file_list.Keys
					fp = UNCPath.GetUNCPath(fileuri).UNCName

                    Dim newcomer = New DaemonFileRow
					With newcomer
						.task_UID = uID
						.file_name = fp
						If FirstTime And new_files_only Then
							.next_action = dtYearZero
						Else
							.next_action = Now
							If Directory.Exists(fileuri) Then
								Try
									.file_size = TruncateLong(Utilities.GetFolderSize(fileuri, False))
								Catch ex As Exception
									Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, _
									 uID, task_label, " ", ex.Message, False)
									.file_size = -1
								End Try
							ElseIf File.Exists(fileuri) Then
								.file_size = TruncateLong(New FileInfo(fileuri).Length)
							Else
								.file_size = -1
							End If
							.size_checked = Now
						End If
					End With
					If TryToAddNew(tblFile, newcomer) = False Then
						GoTo MonitorPrepExit
					End If
					tmp_monitor_list.Add(fileuri, 0)
				Next
				For Each fileuri In tmp_monitor_list.Keys
					new_file_list.Remove(fileuri)
					monitor_list.Add(fileuri, fileuri)
				Next
			End If
MonitorPrepOut:
			' Defaults the next check to one day ahead. The clamp after the Using block shortens
			' this.
			next_class_action = DateTime.FromOADate(Now.ToOADate + 1)
			For Each aFile As DaemonFileRow In tblFile
				If aFile.next_action.Value > dtYearZero Then
					Dim changetime As Date = System.DateTime.Now
					Dim checktime As DateTime = changetime
					' A row with no size_checked counts as checked just now, so waste is zero and
					' the row is not verified on this pass.
					If aFile.size_checked IsNot Nothing Then
						checktime = aFile.size_checked.Value
					End If
					Dim waste As TimeSpan = changetime - checktime
					If waste.TotalSeconds > locked_out_delay Then
						i = Verify4Monitor(Utilities.GetLocalName(aFile.file_name))
						' A file is taken only when its positive size equals the size stored at
						' the last check. A size that is still changing is stored with its
						' timestamp, to be compared after another locked_out_delay seconds.
						If i > 0 And i = CInt(Utilities.GetFieldOrDefault(aFile.file_size, 0)) Then
							next_class_action = aFile.next_action.Value
							MonitorPrep = True
							t_CurrentFile = aFile
							Exit For
						Else
							aFile.size_checked = Now
							aFile.file_size = Math.Abs(i)
							If Not TryToUpdateRow(tblFile, aFile) Then
								GoTo MonitorPrepExit
							End If
						End If
					End If
				End If
			Next aFile
		End Using
		' Caps the next check at monitor_action_delay seconds from now, converted to days. For
		' example, 300 / 3600 / 24 is about 0.00347 of a day.
		If next_class_action > DateTime.FromOADate(Now.ToOADate + (monitor_action_delay / 3600 / 24)) Then
			next_class_action = DateTime.FromOADate(Now.ToOADate + (monitor_action_delay / 3600 / 24))
		End If
		FirstTime = False
		Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Exit MonitorPrep")
MonitorPrepExit:
	End Function


    ''' <summary>
    ''' Picks the earliest active row that already has intermediate or peak list data, is a
    ''' non-.WIFF file under the ABSciexMSDC filter, or still verifies on disk.
    ''' </summary>
    Protected Function FollowerPrep() As Boolean
        On Error GoTo FollowPrepErr

        Dim sErr As String
        FollowerPrep = False

        Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Enter FollowerPrep")
        next_class_action = DateTime.FromOADate(Now.ToOADate + 1)
        t_CurrentFile = Nothing
        t_CurrentResult = New DaemonResultRow

        Using dbconn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim tblFile As New DaemonFileTable(dbconn, uID)
            tblFile.SortString = "next_action asc"
            tblFile.Reload()

            For Each afile As DaemonFileRow In tblFile
                If afile.next_action > dtYearZero Then
                    If (Utilities.GetFieldOrDefault(afile.intermediate, "") > "") _
                     Or (Utilities.GetFieldOrDefault(afile.peak_list, "") > "") Then
                        next_class_action = CType(afile.next_action, Date)
                        FollowerPrep = True
                        t_CurrentFile = afile
                        Exit For
                    ElseIf (import_filter = "ABSciexMSDC") And Right(UCase(afile.file_name), 5) <> ".WIFF" Then
                        next_class_action = CType(afile.next_action, Date)
                        FollowerPrep = True
                        t_CurrentFile = afile
                        Exit For
                    Else
                        If Verify4Monitor(Utilities.GetLocalName(afile.file_name)) > 0 Then
                            next_class_action = CType(afile.next_action, Date)
                            FollowerPrep = True
                            t_CurrentFile = afile
                            Exit For
                        Else
                            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", _
                             "(MDS1156) " & afile.file_name & " does not exist", False)
                            ' A row whose file is gone is retired by setting it to dtYearZero, so
                            ' the loop moves on and later calls skip it.
                            afile.next_action = dtYearZero
                            If TryToUpdateRow(tblFile, afile) = False Then
                                Exit Function
                            End If
                        End If
                    End If
                End If
            Next afile
        End Using
        If next_class_action > DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24)) Then
            next_class_action = DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24))
        End If
        FirstTime = False
        Exit Function

' On any error, the function returns False and the next attempt is scheduled one follower delay
' ahead.
FollowPrepErr:
        sErr = "(MDS1030) " & CStr(Err.Number) & ": " & Err.Description
        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sErr, False)
        next_class_action = DateTime.FromOADate(Now.ToOADate + (follower_action_delay / 3600 / 24))
    End Function

	''' <summary>
	''' Works like FollowerPrep without the intermediate or peak list shortcut. next_class_action is
	''' changed only when a file is chosen, and there is no delay cap.
	''' </summary>
	Protected Function BatchPrep() As Boolean
		Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Enter BatchPrep")
		BatchPrep = False
		On Error GoTo BatchPrepErr

		t_CurrentFile = Nothing
		t_CurrentResult = New DaemonResultRow

		Dim sErr As String
		Using dbconn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
			Dim tblFile As New DaemonFileTable(dbconn, uID)
			tblFile.SortString = "next_action asc"
			tblFile.Reload()

			For Each afile As DaemonFileRow In tblFile
				If afile.next_action > dtYearZero Then
					If (import_filter = "ABSciexMSDC") And Right(UCase(afile.file_name), 5) <> ".WIFF" Then
						BatchPrep = True
						next_class_action = CType(afile.next_action, Date)
						t_CurrentFile = afile
						Exit For
					ElseIf Verify4Monitor(Utilities.GetLocalName(afile.file_name)) > 0 Then
						BatchPrep = True
						next_class_action = CType(afile.next_action, Date)
						t_CurrentFile = afile
						Exit For
					Else
						Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", _
						 "(MDS1157) " & afile.file_name & " does not exist or is empty", False)
						afile.next_action = dtYearZero
						If TryToUpdateRow(tblFile, afile) = False Then
							Exit Function
						End If
					End If
				End If
			Next afile
		End Using
		FirstTime = False
		Exit Function

BatchPrepErr:
		sErr = "(MDS1031) " & CStr(Err.Number) & ": " & Err.Description
		Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sErr, False)
	End Function

	''' <summary>
	''' Fills the per-file path fields from t_CurrentFile. If t_CurrentFile is Nothing, the first
	''' access raises and the error is only logged.
	''' </summary>
	Protected Sub PrepDataPathParams()
		Dim errstr As String
		On Error GoTo SUB_ERR
		With t_CurrentFile
			my_data_path = Utilities.GetLocalName(.file_name)
			peak_list_save = Utilities.GetFieldOrDefault(.peak_list, "")
			upload_path = Utilities.GetLocalName( _
			 Utilities.GetFieldOrDefault(.peak_list, ""))
			' A peak list path whose file no longer exists is blanked. The value read from the row
			' is still kept in peak_list_save.
			If upload_path > "" Then
				If Not File.Exists(upload_path) Then
					upload_path = ""
				End If
			End If
			upload_content = ""
			rover_path = ""

			If upload_path > "" Then
				' A rover path is used only for peak lists inside Peak_list_cache. It swaps the
				' last three characters, e.g. "x.mgf" becomes "x.rov", and is kept only if that
				' file exists.
				If Left(upload_path, Len(Peak_list_cache)) = Peak_list_cache Then
					rover_path = Left(upload_path, Len(upload_path) - 3) & "rov"
					If Not File.Exists(rover_path) Then
						rover_path = ""
					End If
				End If
			Else
				rover_path = ""
			End If

			On Error Resume Next
			my_data_file = ""
			If File.Exists(my_data_path) Then
				my_data_file = Path.GetFileName(my_data_path)
			ElseIf Directory.Exists(my_data_path) Then
				' Trailing separators are trimmed so a folder such as "C:\data\run1\" yields
				' "run1" rather than an empty name.
				my_data_file = Path.GetFileName(my_data_path.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
			End If
			On Error GoTo SUB_ERR

			file_number = CInt(.file_number)
			' The helper argument is "?1" when the row has no intermediate value and "?4" when it
			' has one.
			If .intermediate Is Nothing Then
				helperArg = "?1"
			Else
				helperArg = "?4"
			End If
		End With

		Exit Sub

SUB_ERR:
		errstr = "(MDS1033) " & CStr(Err.Number) & ": " & Err.Description
		Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, errstr, t_CurrentResult)
	End Sub

	''' <summary>
	''' Reads the whole file as one string, with its length taken from bytes2get.
	''' </summary>
	Protected Function SlurpCompleteFile(ByRef infile As String) As String
		Dim len As Integer
		Dim myfile As Short
		On Error GoTo SUB_ERR

		SlurpCompleteFile = ""
		len = bytes2get(infile)
		' A zero length returns an empty string without opening the file.
		If len = 0 Then
			Exit Function
		End If
		myfile = CShort(FreeFile())
		FileOpen(myfile, infile, OpenMode.Binary, OpenAccess.Read)
		SlurpCompleteFile = InputString(myfile, (len))
		FileClose(myfile)
		myfile = 0
		Exit Function

SUB_ERR:
		Dim msg As String
		msg = "(MDS1068) " & CStr(Err.Number) & ": " & Err.Description
		Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, msg, t_CurrentResult)
		' After logging, control resumes at cleanup, which closes the handle only if it is still
		' open.
		Resume SUB_CLEANUP
SUB_CLEANUP:
		On Error Resume Next
		If myfile Then
			FileClose(myfile)
		End If
	End Function
End Class
