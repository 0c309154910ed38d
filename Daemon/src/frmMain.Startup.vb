Option Strict Off
Option Explicit On

Imports System.IO
Imports MascotDataAccess
Imports MascotLib
Imports matrix_science.mascot_daemon

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ' The sections of server.dat (the bare get_params.pl), each a list of its lines.
    Private m_serverLists As New Dictionary(Of String, List(Of String))

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        CmdArgs = Environment.GetCommandLineArgs()
        myComputerName = Environment.MachineName
        SetUpAppDataPath()

        ' One GUI at a time
        If Utilities.NeedToExit("MascotDaemon", Process.GetCurrentProcess().Id) Then
            MsgBox("Mascot Daemon is already running", vbOKOnly, "Mascot Daemon")
            ' Closing from Load still runs FormClosing, where m_Log is still Nothing at this
            ' point; that is why FormClosing tests it before calling Close. Exit Sub stops the
            ' rest of Load from running.
            Me.Close()
            Exit Sub
        End If
        ' Two logs are opened. g_Log is opened for writing, and m_Log is opened for reading. m_Log
        ' feeds lvwEvent here, and StatusRefresh drains it again on every tick.
        Utilities.g_Log = New MascotLog(False)
        Utilities.g_Log.Open(FileAccess.Write)

        m_frmSplash.Show()
        m_frmSplash.ShowMessage("Loading preferences ...")
        ' StillStartingUp makes UsePreferences show its progress on the splash screen. It is
        ' cleared only after the tree, editors, log and engine have all been set up.
        StillStartingUp = True
        ' Missing or bad preferences, or a task database that can't be had: ask for preferences
        Do Until LoadPreferences() AndAlso TaskDatabaseReady()
            m_frmSplash.Hide()
            frmPreferences.ShowDialog()
            ' Leaving the preferences dialog by cancelling closes the form, because the loop
            ' cannot end without valid preferences and a ready database.
            If CancelPreferences Then
                Me.Close()
                Exit Sub
            End If
            m_frmSplash.Show()
        Loop
        DistillerAvailable = TestForDistiller()

        m_Log = New MascotLog
        m_Log.Open(FileAccess.Read)
        ' The CSV holds the time at index 1 and the date at index 2. ReadEventLogLine swaps them,
        ' putting sParts(2) as the item text and sParts(1) first among the subitems, so the row
        ' matches this column order.
        For Each sColumn As String In {"Date", "Time", "Task", "Label", "Data file", "Message"}
            lvwEvent.Columns.Add(sColumn, If(sColumn = "Message", 400, 80))
        Next
        ' The sorter is attached before any items are added, so lvwStatus_ColumnClick only needs
        ' to change its column and order and then call Sort.
        m_lvwStatusSorter = New ListViewColumnSorter
        lvwStatus.ListViewItemSorter = m_lvwStatusSorter
        deleteTasksToolStripMenuItem_ = New ToolStripMenuItem("Delete tasks")
        mnuStatusCombine.Items.Add(deleteTasksToolStripMenuItem_)
        ' This handler re-checks canDeleteSelectedTasks itself, so the item works whatever its
        ' enabled state.
        AddHandler deleteTasksToolStripMenuItem_.Click, AddressOf deleteTasksToolStripMenuItem__Click

        HelpContext()
        UsePreferences()
        ' Every line already in the log is loaded once here. The stream keeps its position, so
        ' StatusRefresh reads only lines written after this point.
        Do While Not m_Log.EndOfStream
            ReadEventLogLine(m_Log.ReadLine)
        Loop

        ' With -debug, the engine service is neither checked nor started, both here and in
        ' StatusRefresh.
        If Not IsCmdArgSet(CmdArgs, "-debug") Then
            m_frmSplash.ShowMessage("Starting Mascot Daemon engine ...")
            Using helper As New MascotServiceHelper
                If Not helper.BlipService(True) Then helper.StartMascotDaemonService(True)
            End Using
        End If

        ' The timer starts only after the status tree has been filled, because each StatusRefresh
        ' tick reads tvwStatus.SelectedNode.
        tmrRefresh.Enabled = True
        Me.Text = "Mascot Daemon"
        tabMain.SelectedIndex = 0
        StillStartingUp = False
        m_frmSplash.DelayClose(1)
    End Sub

    ' The work that follows the preferences, at start-up and after Edit > Preferences: the server's
    ' version and lists, the default parameter set where parameters are now kept, the status and both editors
    Private Sub UsePreferences()
        ' The URL is reset on every call, so a server changed in Preferences takes effect here.
        MascotServerUrl = default_mascot_url
        If StillStartingUp Then m_frmSplash.ShowMessage("Contacting Mascot Server ...")
        If GetHttpDocWithLogin(MascotServerUrl, "client.pl?version", ServerVersion) Then
            ' InStr gives the 1-based position of "Version", and adding 8 skips the word and the
            ' space after it. For example, "Version 2.8.3" plus a trailing newline gives "2.8.3".
            ' If "Version" is absent, InStr returns 0, so the text is kept from character 8
            ' onward.
            ServerVersion = Mid(ServerVersion, InStr(ServerVersion, "Version") + 8).TrimEnd()
        Else
            ServerVersion = ""
        End If
        Dim sParams As String = ""
        ' server.dat is rewritten only when the fetch succeeds. Otherwise ReadServerDat reads any
        ' copy left on disk by an earlier run.
        If GetHttpDocWithLogin(MascotServerUrl, "get_params.pl", sParams) Then
            File.WriteAllText(Path.Combine(myAppDataPath, "server.dat"), sParams)
        End If
        ReadServerDat()

        If StillStartingUp Then m_frmSplash.ShowMessage("Loading tasks ...")
        ' The folder must exist before ConfirmParameterDefaultsExist can write default.par into
        ' it. CreateDirectory does nothing if the folder is already there.
        Directory.CreateDirectory(Path.Combine(myAppDataPath, "parameters"))
        ConfirmParameterDefaultsExist()
        tvwStatus.Nodes.Clear()
        PopulateStatus()
        ' Both editors are rebuilt after ReadServerDat, because FillParamCombo takes its lists
        ' from m_serverLists.
        NewTaskForm()
        NewParameterForm()
    End Sub

    ''' <summary>
    ''' The task database at CurrentDBVersion: tables created when there are none, added to when
    ''' older (the same all-in-one code), then the version row written.
    ''' </summary>
    Private Function TaskDatabaseReady() As Boolean
        ' The method returns False after a failed update or any exception, which makes the loop in
        ' frmMain_Load show Preferences again. The version is written only after a successful
        ' update, so a failed one is tried again on the next pass.
        Try
            Using DB As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim sVersion As String = DB.GetDBVersion()
                If sVersion = MascotDBConnection.CurrentDBVersion Then Return True
                ' A reported version of "1.0" is shown as "Creating". Any other version that
                ' differs from CurrentDBVersion is shown as "Updating".
                m_frmSplash.ShowMessage(If(sVersion = "1.0", "Creating", "Updating") & " the task database ...")
                If modGlobal.UpdateDbCreateNewTables(DB.GetMascotDB(), iOdbcDbEngine) Then
                    DB.SetDBVersion(MascotDBConnection.CurrentDBVersion)
                    Return True
                End If
                MsgBox("Unable to create or update the task database (version " & sVersion & ")", vbOKOnly, "Mascot Daemon")
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Mascot Daemon")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A header line such as "[TOLU]" starts a new list under the key "TOLU". Lines before the
    ''' first header are dropped because lst is still Nothing. A repeated header replaces the
    ''' earlier list, and blank lines and lines holding only two quote characters are skipped.
    ''' </summary>
    Private Sub ReadServerDat()
        Dim sFile As String = Path.Combine(myAppDataPath, "server.dat")
        Dim lst As List(Of String) = Nothing
        m_serverLists.Clear()
        If File.Exists(sFile) Then
            For Each sLine As String In File.ReadAllLines(sFile)
                sLine = sLine.Trim()
                If sLine.StartsWith("[") Then
                    lst = New List(Of String)
                    m_serverLists(sLine.Trim("[]".ToCharArray())) = lst
                ElseIf sLine <> "" AndAlso sLine <> """""" AndAlso lst IsNot Nothing Then
                    lst.Add(sLine)
                End If
            Next
        End If
        m_allDB.Clear()
        For Each sLine As String In ServerList("DB_type")
            ' The key is the text before the first space, and the value is the text after it. For
            ' example, "db1 some text" maps "db1" to "some text". A line with no space maps the
            ' whole line to itself, because InStr returns 0 and Mid then starts at character 1.
            m_allDB(sLine.Split(" "c)(0)) = Mid(sLine, InStr(sLine, " ") + 1)
        Next
        m_allMods.Clear()
        ' Both sections go into one dictionary, so a name listed in both is simply overwritten
        ' rather than causing an error.
        For Each sLine As String In ServerList("MODS").Concat(ServerList("HIDDEN_MODS"))
            m_allMods(sLine) = sLine
        Next
        m_allModClasses.Clear()
        For Each sLine As String In ServerList("MOD_CLASSES")
            m_allModClasses(sLine) = sLine
        Next
        ' The adapter list is cleared first, so each call rebuilds it rather than appending to it.
        m_allMLAdapters.Clear()
        For Each sLine As String In ServerList("ML_ADAPTERS")
            m_allMLAdapters.Add(New MachineLearningAdapter With {.Name = sLine})
        Next
    End Sub

    Private Function ServerList(ByVal sSection As String) As List(Of String)
        Dim lst As List(Of String) = Nothing
        ' A missing section gives a new empty list, so callers can call Count, ToArray or Concat
        ' without testing for Nothing. Adding to that list never changes m_serverLists.
        If m_serverLists.TryGetValue(sSection, lst) Then Return lst
        Return New List(Of String)
    End Function

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Unsaved parameter edits prompt a save unless ExitGUI is set. If QuerySave returns False,
        ' the close is cancelled and the timer and log are left running.
        If ParamDirty And Not ExitGUI Then
            If Not QuerySave(lblParamPfile.Tag) Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' The timer is stopped before the log is closed, because StatusRefresh reads
        ' m_Log.EndOfStream on each tick.
        tmrRefresh.Enabled = False
        If m_Log IsNot Nothing Then m_Log.Close()
    End Sub

    ''' <summary>
    ''' Clears the parameter editor and fills its lists from server.dat, or where the server gives
    ''' none, from the fixed lists OpenParameterFile reads them by (CHARGE falls back to item 11).
    ''' </summary>
    Private Sub NewParameterForm()
        lblParamPfile.Text = ""
        ' The Tag holds the parameter file path that FormClosing passes to QuerySave.
        lblParamPfile.Tag = ""
        For Each txt As TextBox In {txtParamCOM, txtParamSEG, txtParamTOL, txtParamITOL, txtParamUSERNAME, txtParamUSEREMAIL}
            txt.Text = ""
        Next
        lstParamDB.Items.Clear()
        lstParamMODS.Items.Clear()
        lstParamIT_MODS.Items.Clear()
        m_selectedETModClasses.Clear()
        ' The adapters are kept but switched off, so the list from server.dat survives a reset of
        ' the form.
        m_allMLAdapters.ForEach(Sub(a) a.Enabled = False)
        FillParamCombo(cboParamTOLU, "TOLU", {"Da", "mmu", "%", "ppm"}, 0)
        FillParamCombo(cboParamITOLU, "ITOLU", {"Da", "mmu", "ppm"}, 0)
        ' The fixed PFA list runs from "0" to "9", and index 1 selects "1".
        FillParamCombo(cboParamPFA, "PFA", Enumerable.Range(0, 10).Select(Function(i) CStr(i)).ToArray(), 1)
        FillParamCombo(cboParamPEP_ISOTOPE_ERROR, "PEP_ISOTOPE_ERROR", Enumerable.Range(0, 4).Select(Function(i) CStr(i)).ToArray(), 0)
        ' A fixed list: OpenParameterFile takes item 11 for a charge it doesn't know
        FillParamCombo(cboParamCHARGE, "", {"8-", "7-", "6-", "5-", "4-", "3-", "2-", "1-", "Mr", "1+", "2+", "2+ and 3+", "3+", "4+", "5+", "6+", "7+", "8+"}, 11)
        FillParamCombo(cboParamREPORT, "REPORT", {"AUTO", "5", "10", "20", "30", "50", "100", "200", "500", "1000"}, 0)
        FillParamCombo(cboParamTARGET_FDR_PERCENT, "TARGET_FDR_PERCENT", {"(no target)", "0.1%", "0.5%", "1%", "2%", "5%"}, 0)
        FillParamCombo(cboParamFORMAT, "FORMAT", {"Mascot generic"}, 0)
        ' These fixed lists are empty. Without a server section the combo stays empty and has no
        ' selection, because Count is not greater than 0.
        FillParamCombo(cboParamCLE, "CLE", {}, 0)
        FillParamCombo(cboParamTAXONOMY, "TAXONOMY", {}, 0)
        FillParamCombo(cboParamINSTRUMENT, "INSTRUMENT", {}, 0)
        FillParamCombo(cboParamQUANTITATION, "QUANTITATION", {}, 0)
        FillParamCombo(cboParamCrossLinking, "CROSSLINKING", {}, 0)
        optParamMASS_mono.Checked = True
        chkParamDECOY.CheckState = CheckState.Unchecked
        chkParamERRORTOLERANT.CheckState = CheckState.Unchecked
        chkParamPERCOLATE.CheckState = CheckState.Unchecked
        chkParamSEARCH.CheckState = CheckState.Checked
        ' The handler is called directly because setting the check state to its current value
        ' raises no event. ParamDirty is cleared afterwards because the handler sets it to True.
        chkParamSEARCH_CheckStateChanged(chkParamSEARCH, New EventArgs)
        ParamDirty = False
    End Sub

    ' The list of the server.dat section, or where the server gives none, the fixed list
    Private Sub FillParamCombo(ByVal cbo As ComboBox, ByVal sSection As String, ByVal sFixed() As String, ByVal iDefault As Integer)
        cbo.Items.Clear()
        cbo.Items.AddRange(If(ServerList(sSection).Count > 0, ServerList(sSection).ToArray(), sFixed))
        ' If iDefault is past the end of the list, the combo is left with no selection instead of
        ' throwing.
        If cbo.Items.Count > iDefault Then cbo.SelectedIndex = iDefault
    End Sub

    ''' <summary>
    ''' The MS/MS group's controls work only for an MS/MS ions search (SEARCH=MIS); its error
    ''' tolerant classes and machine learning need a server that has them.
    ''' </summary>
    Private Sub chkParamSEARCH_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkParamSEARCH.CheckStateChanged
        Dim bMIS As Boolean = chkParamSEARCH.CheckState = CheckState.Checked
        For Each c As Control In Frame_2.Controls
            If c IsNot chkParamSEARCH Then c.Enabled = bMIS
        Next
        ' The percolator option needs both an MS/MS search and a server version of at least
        ' 2.8.241. ServerVersion is "" when the version request failed.
        chkParamPERCOLATE.Enabled = bMIS And AtLeastVersion(ServerVersion, "2.8.241")
        ' The machine learning options follow the percolator box, and are enabled only when it is
        ' both enabled and checked.
        cmdParamMLOptions.Enabled = chkParamPERCOLATE.Enabled And chkParamPERCOLATE.Checked
        cmdParamETModClasses.Enabled = bMIS And chkParamERRORTOLERANT.Checked And AtLeastVersion(ServerVersion, "2.8.102")
        ParamDirty = True
    End Sub

    ''' <summary>
    ''' Shows the controls of the chosen schedule: the file list for a batch (now, timed, after),
    ''' the folder and file pattern for a monitored folder, the note for a follower.
    ''' </summary>
    Private Sub optTaskSched_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The now, timed and after schedules all take a list of files, so they share the same
        ' controls.
        Dim bFiles As Boolean = optTaskSched_now.Checked Or optTaskSched_timed.Checked Or optTaskSched_after.Checked
        Dim bMonitor As Boolean = optTaskSched_monitor.Checked
        For Each c As Control In {lstTaskFiles, Label_23, cmdTaskFileAdd, cmdTaskFolderAdd, cmdTaskFileDelete, chkTaskMergeFiles}
            c.Visible = bFiles
        Next
        For Each c As Control In {txtTaskPath, Label_21, txtTaskWild, Label_17, chkTaskSubDir, chkTaskNewOnly, cmdTaskBrowse}
            c.Visible = bMonitor
        Next
        Label_20.Visible = optTaskSched_follower.Checked
        TaskDateTimePicker.Enabled = optTaskSched_timed.Checked
        cboTaskStartAfter.Enabled = optTaskSched_after.Checked
    End Sub

    ''' <summary>
    ''' Fills lvwStatus for the selected node: the tasks (root), the results of a task, or the
    ''' fields of one result (its URL a link; a search still running can be cancelled).
    ''' </summary>
    Private Sub tvwStatus_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwStatus.AfterSelect
        If e.Node Is Nothing Then Exit Sub
        ' Node names have the form "kind_id", so "task_12" gives "task" and "12". A "dummy_"
        ' placeholder matches no case, so the list is simply left empty.
        Dim sName() As String = Split(e.Node.Name, "_")
        ' The matching EndUpdate is in Finally, so an exception cannot leave the list frozen.
        lvwStatus.BeginUpdate()
        lvwStatus.Items.Clear()
        ' The columns are rebuilt each time because the root, task and result views use different
        ' columns.
        lvwStatus.Columns.Clear()
        Try
            Using DBConnect As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Select Case sName(0)
                    Case "root"
                        StatusDisplay = "root"
                        AddStatusColumns("Status", "Task", "Parameter set", "Schedule", "Import filter", "User", "Computer")
                        Dim taskTable As New DaemonTaskTable(DBConnect)
                        taskTable.Reload()
                        For Each t As DaemonTaskRow In taskTable
                            ' Only tasks that still have a node under root are listed, meaning
                            ' those kept by StatusRefresh's filters. Each row takes its image from
                            ' that node, so the list matches the tree.
                            Dim n As TreeNode = e.Node.Nodes("task_" & t.task_UID.Value)
                            If n IsNot Nothing Then
                                ' The second column reads "UID: label", for example "12: Run A".
                                ' deleteTasksToolStripMenuItem__Click parses the UID back out of
                                ' the text before the colon.
                                lvwStatus.Items.Add(New ListViewItem({t.task_status, t.task_UID.Value & ": " & t.task_label, t.parameter_set, t.schedule_type, t.import_filter, t.user_name, t.computer_name}, n.ImageKey))
                            End If
                        Next
                    Case "task"
                        StatusDisplay = "task"
                        AddStatusColumns("Data file", "Accession", "Mass", "Score", "Title", "Database", "Submitted", "Result")
                        Dim results As New DaemonResultTable(DBConnect)
                        results.SortString = "result_number"
                        results.LoadResultsForTask(CInt(sName(1)))
                        For Each r As DaemonResultRow In results
                            ' Only the file name after the last DirSepChar is shown. A result with
                            ' no returned value is shown as running.
                            lvwStatus.Items.Add(New ListViewItem({Mid(r.input_data_file, InStrRev(r.input_data_file, DirSepChar) + 1), r.accession, r.hit_mass.ToString(), r.hit_score.ToString(), r.title_text, r.seq_database, r.submitted.ToString(), r.result_url}, If(r.returned.HasValue, "completed", "running")))
                        Next
                        EnableButtons4Task(e.Node.ImageKey)
                    Case "result"
                        StatusDisplay = "result"
                        EnableButtons4Task(e.Node.Parent.ImageKey)
                        AddStatusColumns("Field", "Value")
                        ' For a result node, sName(1) is the result number rather than a task UID.
                        Dim r As DaemonResultRow = New DaemonResultTable(DBConnect).GetResultNumber(CInt(sName(1)))
                        If r IsNot Nothing Then
                            For Each sField As String In r.FieldNames
                                Dim item As ListViewItem = lvwStatus.Items.Add(sField)
                                item.SubItems.Add(CStr(r.Field(sField).Value))
                                If sField = "result_url" Then SetHyperlink(item)
                            Next
                            ' The cancel link appears only for a search that has not returned and
                            ' that has a Mascot task ID.
                            If Not r.returned.HasValue AndAlso Utilities.GetFieldOrDefault(r.mascot_task_id, "") <> "" Then
                                Dim item As ListViewItem = lvwStatus.Items.Add("Search")
                                item.SubItems.Add("Cancel Search " & r.mascot_task_id)
                                SetHyperlink(item)
                            End If
                        End If
                End Select
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            lvwStatus.EndUpdate()
        End Try
    End Sub

    Private Sub AddStatusColumns(ByVal ParamArray sColumns() As String)
        For Each sColumn As String In sColumns
            lvwStatus.Columns.Add(sColumn, 100)
        Next
    End Sub

    Private Sub SetHyperlink(ByVal item As ListViewItem)
        ' Without this setting, each subitem takes the item's style, and the blue ForeColor would
        ' not show.
        item.UseItemStyleForSubItems = False
        item.SubItems(1).Tag = "Hyperlink"
        item.SubItems(1).ForeColor = Color.Blue
    End Sub

    ''' <summary>
    ''' One line of the event log CSV (category, time, date, task, label, data file, message; the
    ''' message may hold commas) as a row of the Event Log tab, with its category's image.
    ''' </summary>
    Private Sub ReadEventLogLine(ByVal sLine As String)
        If sLine Is Nothing Then Exit Sub
        ' The limit of 7 keeps any commas in the last field. For example, "error,t,d,12,Run
        ' A,a.mgf,failed, retry" gives the message "failed, retry".
        Dim sParts() As String = sLine.Split(New Char() {","c}, 7)
        If sParts.Length < 7 Then Exit Sub
        ' The lowercased category is also the image key for the row, so only categories that have
        ' an image are accepted.
        Dim sKey As String = LCase(sParts(0))
        If sKey <> "event" And sKey <> "warning" And sKey <> "error" Then Exit Sub
        Dim item As ListViewItem = lvwEvent.Items.Add(sParts(2), sKey)
        item.SubItems.AddRange({sParts(1), sParts(3), sParts(4), sParts(5), sParts(6)})
        ' EnsureVisible scrolls to each new line, so the newest entry stays in view.
        item.EnsureVisible()
    End Sub

    ''' <summary>
    ''' True when every task selected in the root view may be deleted: none running, paused or
    ''' with a request pending.
    ''' </summary>
    Private Function canDeleteSelectedTasks() As Boolean
        For Each li As ListViewItem In lvwStatus.SelectedItems
            Select Case li.ImageKey
                ' StatusRefresh gives the image "follower" to a running follower task, and
                ' "pending" to new tasks and to tasks with a request or response outstanding.
                Case "running", "follower", "paused", "pending"
                    Return False
            End Select
        Next
        ' An empty selection returns False, so the delete does nothing.
        Return lvwStatus.SelectedItems.Count > 0
    End Function

    Private Sub deleteTasksToolStripMenuItem__Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not canDeleteSelectedTasks() Then Exit Sub
        ' The selection is copied to a list first, because DeleteTask calls tvwStatus_AfterSelect,
        ' which clears lvwStatus while the loop is still running.
        For Each li As ListViewItem In lvwStatus.SelectedItems.Cast(Of ListViewItem).ToList()
            DeleteTask(Split(li.SubItems(1).Text, ":")(0))
        Next
    End Sub

End Class
