Option Strict Off
Option Explicit On

Imports System.IO
Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the task on the Task Editor to the task database as a new task with a Run request, and
    ''' for a batch (now, timed, after) one file row a data file, due when the schedule says; the
    ''' engine picks it up from there.
    ''' </summary>
    Private Sub cmdTaskRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskRun.Click
        ' When ValidateTaskLabel fails, the handler returns and nothing is written to the
        ' database.
        If Not ValidateTaskLabel() Then Exit Sub
        ' The ItemData key, not the display text, is stored in import_filter and used to fetch the
        ' utility XML; the cast assumes every combo entry is a ComboItemDataStr.
        Dim sFilter As String = CType(cboTaskFilter.SelectedItem, ComboItemDataStr).ItemData
        Dim task As New DaemonTaskRow
        With task
            .task_label = txtTaskLabel.Text
            .task_status = "new"
            .action_request = "Run"
            ' In file mode the parameter path is stored as the UNCName that GetUNCPath returns; a
            ' set label is stored exactly as typed.
            .parameter_set = If(Utilities.g_bparametersFromFile, UNCPath.GetUNCPath(txtTaskParam.Text).UNCName, txtTaskParam.Text)
            .import_filter = sFilter
            ' At most one of the two is set: the Distiller filter takes TaskOptionsDistiller, any
            ' other filter above index 0 stores its utility XML HTML-encoded, and index 0 leaves
            ' both empty.
            If sFilter = "Mascot Distiller" Then
                .filter_options = TaskOptionsDistiller
            ElseIf cboTaskFilter.SelectedIndex > 0 Then
                .filter_fields = Net.WebUtility.HtmlEncode(oUtilXmlAccess.GetUtilityOuterXML(sFilter))
            End If
            ' "No running batch tasks" (-1) has nothing to wait on: the task starts now
            Dim bAfter As Boolean = optTaskSched_after.Checked AndAlso CType(cboTaskStartAfter.SelectedItem, ComboItemDataInt).ItemData <> -1
            ' The first match wins, in the order monitor, timed, after, follower, then now. So an
            ' "after" choice with the -1 entry selected falls through, and follower is checked, or
            ' the task becomes "now".
            .schedule_type = If(optTaskSched_monitor.Checked, "monitor", If(optTaskSched_timed.Checked, "timed", If(bAfter, "after", If(optTaskSched_follower.Checked, "follower", "now"))))
            ' A task that is not timed gets the current time as its start, so it is due at once.
            .start_time = If(optTaskSched_timed.Checked, TaskDateTimePicker.Value, Now)
            ' start_after stores the combo's display text, not its integer ItemData.
            If bAfter Then .start_after = cboTaskStartAfter.Text
            ' Only monitor tasks get a directory, but the file mask and the new-only, subdirectory
            ' and merge flags are saved for every schedule type.
            If optTaskSched_monitor.Checked Then .monitor_directory = UNCPath.GetUNCPath(txtTaskPath.Text).UNCName
            .monitor_filename = txtTaskWild.Text
            .new_files_only = chkTaskNewOnly.Checked
            .sub_directories = chkTaskSubDir.Checked
            .merge_data_files = chkTaskMergeFiles.Checked
            ' follow_up is the combo index, and 0 means none, matching the enabling done in
            ' cboTaskFU_SelectedIndexChanged.
            .follow_up = cboTaskFU.SelectedIndex
            ' Val returns 0 for text that is not numeric, so a bad score is saved as 0. The CInt
            ' and CShort conversions of the combo texts below raise an exception on such text
            ' instead.
            .fu_score = CInt(Val(txtTaskFUScore.Text))
            .fu_repeat = chkTaskFURepeat.Checked
            .fu_number = CInt(cboTaskFUNumber.Text)
            .fu_interval = cboTaskFUInterval.Text
            .fu_move = chkTaskFUMove.Checked
            .fu_discard = chkTaskFUDiscard.Checked
            .fu_task = cboTaskFUTask.Text
            .search_priority = CShort(cboTaskSearchPriority.Text)
            ' When the owner combo is disabled, mascot_user_id is left unset. When it is enabled,
            ' the selected index is used directly as a position in spoofable.
            If cboTaskOwner.Enabled Then .mascot_user_id = spoofable(cboTaskOwner.SelectedIndex).user_id.ToString
            .computer_name = myComputerName
            .user_name = Environment.UserName
            ' The pre/post commands, waits, halts and export fields are copied from form-level
            ' values, not from controls on this tab.
            .pre_task_command = PreTaskCommand
            .pre_task_wait = PreTaskWait
            .pre_task_halt = PreTaskHalt
            .pre_search_command = PreSearchCommand
            .pre_search_wait = PreSearchWait
            .pre_search_halt = PreSearchHalt
            .post_search_command = PostSearchCommand
            .post_search_wait = PostSearchWait
            .post_search_halt = PostSearchHalt
            .post_task_command = PostTaskCommand
            .post_task_wait = PostTaskWait
            .post_task_halt = PostTaskHalt
            .export_fields = ExportFields
        End With
        ' One connection serves the task row and all its file rows, and it is disposed when the
        ' block ends.
        Using DB As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim iUID As Integer = TryToAddNew(New DaemonTaskTable(DB), task)
            ' A UID of 0 is taken as a failed add: no file rows are written and the form stays on
            ' this tab.
            If iUID = 0 Then Exit Sub
            ' Monitor and follower tasks get no file rows even if the list holds paths. Every
            ' other type gets one row per listed path, each due now.
            If task.schedule_type <> "monitor" And task.schedule_type <> "follower" Then
                For Each sFile As String In lstTaskFiles.Items
                    ' Unlike the task row, the result of each file add is not checked.
                    TryToAddNew(New DaemonFileTable(DB, iUID), New DaemonFileRow With {.task_UID = iUID, .file_name = UNCPath.GetUNCPath(sFile).UNCName, .next_action = Now})
                Next
            End If
        End Using
        ' The status display is refreshed before switching to tab 0.
        StatusRefresh()
        tabMain.SelectedIndex = 0
    End Sub

    Private Sub cmdTaskBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskBrowse.Click
        ' The dialog opens at the current path, and the text changes only on OK.
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtTaskPath.Text}
            If dlg.ShowDialog() = DialogResult.OK Then txtTaskPath.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub cmdTaskFileAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskFileAdd.Click
        ' dlgFileOpen is also used by the parameter picker, so its filter, name and directory are
        ' reset here, and Multiselect is turned back off afterwards.
        dlgFileOpen.Filter = "All files (*.*)|*.*"
        dlgFileOpen.FileName = ""
        dlgFileOpen.InitialDirectory = DataPath
        dlgFileOpen.Multiselect = True
        If dlgFileOpen.ShowDialog() = DialogResult.OK Then
            AddTaskFiles(dlgFileOpen.FileNames)
            ' DataPath keeps the folder of FileName, the first selected file, for the next browse.
            DataPath = Path.GetDirectoryName(dlgFileOpen.FileName)
        End If
        dlgFileOpen.Multiselect = False
    End Sub

    Private Sub cmdTaskFolderAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskFolderAdd.Click
        Using dlg As New FolderBrowserDialog With {.SelectedPath = DataPath}
            ' A chosen folder is added as a single entry and is not expanded into its files.
            If dlg.ShowDialog() = DialogResult.OK Then AddTaskFiles({dlg.SelectedPath})
        End Using
    End Sub

    Private Sub cmdTaskFileDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskFileDelete.Click
        ' The selection is copied to a list first, because removing items changes SelectedItems
        ' while it is being enumerated.
        For Each o As Object In lstTaskFiles.SelectedItems.Cast(Of Object).ToList()
            lstTaskFiles.Items.Remove(o)
        Next
    End Sub

    Private Sub lstTaskFiles_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstTaskFiles.DragEnter
        ' Only file drops are accepted; any other data shows the no-drop effect.
        e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub lstTaskFiles_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstTaskFiles.DragDrop
        ' Dropped folders are kept as single paths, just as with the folder button.
        AddTaskFiles(CType(e.Data.GetData(DataFormats.FileDrop), String()))
    End Sub

    ' Adds each path not yet in the task's file list
    Private Sub AddTaskFiles(ByVal sFiles() As String)
        For Each sFile As String In sFiles
            ' Contains uses exact string equality, so the same file written with different case or
            ' another path form is added again.
            If Not lstTaskFiles.Items.Contains(sFile) Then lstTaskFiles.Items.Add(sFile)
        Next
    End Sub

    ''' <summary>
    ''' The task's parameter set: a .par file in file mode, else a set label from the task database.
    ''' </summary>
    Private Sub cmdTaskParamAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskParamAdd.Click
        ' g_bparametersFromFile is the same switch that decides the UNC conversion of the
        ' parameter when the task is saved.
        If Utilities.g_bparametersFromFile Then
            dlgFileOpen.Filter = "Parameter files (*.par)|*.par"
            dlgFileOpen.FileName = ""
            dlgFileOpen.InitialDirectory = Path.Combine(myAppDataPath, "parameters")
            If dlgFileOpen.ShowDialog() = DialogResult.OK Then txtTaskParam.Text = dlgFileOpen.FileName
        Else
            ' ParamSetLabel is set to "open" before the dialog and read after it; an empty value
            ' leaves the text box unchanged.
            ParamSetLabel = "open"
            Call New frmChooseParamSetLabel().ShowDialog()
            If ParamSetLabel <> "" Then txtTaskParam.Text = ParamSetLabel
        End If
    End Sub

    ' Item 0 is "--- None ---", which has no options
    Private Sub cboTaskFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTaskFilter.SelectedIndexChanged
        cmdTaskOptions.Enabled = cboTaskFilter.SelectedIndex > 0
    End Sub

    ' The options of an import utility (frmOptionsGeneric); there is no options form for Distiller
    Private Sub cmdTaskOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskOptions.Click
        Dim sFilter As String = CType(cboTaskFilter.SelectedItem, ComboItemDataStr).ItemData
        If sFilter <> "Mascot Distiller" Then
            Call New frmOptionsGeneric With {.Utility = sFilter}.ShowDialog()
        End If
    End Sub

    ' A follow-up (score or probability) enables its score and choices
    Private Sub cboTaskFU_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTaskFU.SelectedIndexChanged
        ' Index 0 disables all four controls together. Changing the enabled state of move and
        ' repeat also fires their EnabledChanged handlers below, which update the dependent
        ' combos.
        For Each c As Control In {txtTaskFUScore, chkTaskFUDiscard, chkTaskFUMove, chkTaskFURepeat}
            c.Enabled = cboTaskFU.SelectedIndex > 0
        Next
    End Sub

    Private Sub chkTaskFUMove_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkTaskFUMove.CheckStateChanged, chkTaskFUMove.EnabledChanged
        ' This handler covers both events, so the follow-up task list is enabled only while move
        ' is both enabled and checked.
        cboTaskFUTask.Enabled = chkTaskFUMove.Enabled And chkTaskFUMove.Checked
    End Sub

    Private Sub chkTaskFURepeat_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkTaskFURepeat.CheckStateChanged, chkTaskFURepeat.EnabledChanged
        cboTaskFUNumber.Enabled = chkTaskFURepeat.Enabled And chkTaskFURepeat.Checked
        ' The interval follows the number combo, so both require repeat to be enabled and checked.
        cboTaskFUInterval.Enabled = cboTaskFUNumber.Enabled
    End Sub

    Private Sub cmdTaskExternal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTaskExternal.Click
        Call New frmActions().ShowDialog()
    End Sub

End Class
