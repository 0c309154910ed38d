' Drives the main form's task status view and its new-task editor. EnableButtons4Task maps a
' task's image key to the enabled state of the status buttons, the Action menu and the context
' menu. The status list view turns cells tagged "Hyperlink" into clickable links, and the context
' menu is enabled according to server version, StatusDisplay and the selection. Parameter text
' boxes set the shared ParamDirty flag on every edit and normalise numbers when focus leaves.
' NewTaskForm resets every task-editor control from preferences, the utility XML and the task
' database. PopulateStatus builds the task tree and produces the image keys that
' EnableButtons4Task later receives.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports MascotLib
Imports MascotLib.utilities
Imports System.IO
Imports MascotDataAccess

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by NewTaskForm with the running or paused tasks scheduled "now", "timed" or "after".
    ''' Each item carries the task UID, and the item "No running batch tasks" carries -1.
    ''' </summary>
    Public WithEvents cboTaskStartAfter As System.Windows.Forms.ComboBox

    '
    ' Only buttons available are those relevant
    ' to the current task state
    '
    Private Sub EnableButtons4Task(ByVal Imagekey As String)

        ' Clone is enabled for every task state. Only Delete, Pause, Resume and Cancel depend on
        ' the key.
        cmdStatusClone.Enabled = True
        mnuActionClone.Enabled = True
        CloneToolStripMenuItem.Enabled = True

        ' The key is the image key chosen in PopulateStatus: "pending", "follower", or the raw
        ' task_status. Each case sets the same twelve controls so the three control groups always
        ' agree.
        Select Case Imagekey
            ' A running task, including a running follower, can only be paused.
            Case "running", "follower"
                cmdStatusDelete.Enabled = False
                cmdStatusPause.Enabled = True
                cmdStatusResume.Enabled = False
                cmdStatusCancel.Enabled = False
                mnuActionDelete.Enabled = False
                mnuActionPause.Enabled = True
                mnuActionResume.Enabled = False
                mnuActionCancel.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                PauseToolStripMenuItem.Enabled = True
                ResumeToolStripMenuItem.Enabled = False
                CancelToolStripMenuItem.Enabled = False

            ' A paused task can be resumed or cancelled, but it still cannot be deleted.
            Case "paused"
                cmdStatusDelete.Enabled = False
                cmdStatusPause.Enabled = False
                cmdStatusResume.Enabled = True
                cmdStatusCancel.Enabled = True
                mnuActionDelete.Enabled = False
                mnuActionPause.Enabled = False
                mnuActionResume.Enabled = True
                mnuActionCancel.Enabled = True
                DeleteToolStripMenuItem.Enabled = False
                PauseToolStripMenuItem.Enabled = False
                ResumeToolStripMenuItem.Enabled = True
                CancelToolStripMenuItem.Enabled = True

            ' "pending" means the task is new or already has an action request waiting, so every
            ' state-changing action is blocked until that request is handled.
            Case "pending"
                cmdStatusDelete.Enabled = False
                cmdStatusPause.Enabled = False
                cmdStatusResume.Enabled = False
                cmdStatusCancel.Enabled = False
                mnuActionDelete.Enabled = False
                mnuActionPause.Enabled = False
                mnuActionResume.Enabled = False
                mnuActionCancel.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                PauseToolStripMenuItem.Enabled = False
                ResumeToolStripMenuItem.Enabled = False
                CancelToolStripMenuItem.Enabled = False

            ' Covers "completed", "cancelled" and any other key: Delete is the only available
            ' action.
            Case Else
                cmdStatusDelete.Enabled = True
                cmdStatusPause.Enabled = False
                cmdStatusResume.Enabled = False
                cmdStatusCancel.Enabled = False
                mnuActionDelete.Enabled = True
                mnuActionPause.Enabled = False
                mnuActionResume.Enabled = False
                mnuActionCancel.Enabled = False
                DeleteToolStripMenuItem.Enabled = True
                PauseToolStripMenuItem.Enabled = False
                ResumeToolStripMenuItem.Enabled = False
                CancelToolStripMenuItem.Enabled = False

        End Select

    End Sub

    Private Sub lvwStatus_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStatus.MouseMove

        Dim hitInfo As ListViewHitTestInfo

        ' The cursor is reset on every move so the hand disappears as soon as the pointer leaves a
        ' hyperlink cell.
        hitInfo = Me.lvwStatus.HitTest(e.Location)
        Me.lvwStatus.Cursor = Cursors.Default
        ' Only subitems whose Tag text is exactly "Hyperlink" act as links, and
        ' lvwStatus_MouseClick applies the same test.
        If hitInfo.SubItem IsNot Nothing Then
            If hitInfo.SubItem.Tag IsNot Nothing Then
                If hitInfo.SubItem.Tag.ToString() = "Hyperlink" Then
                    Me.lvwStatus.Cursor = Cursors.Hand
                End If
            End If
        End If

    End Sub

    Private Sub lvwStatus_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStatus.MouseClick

        Dim sURL As String
        Dim sResult As String = String.Empty
        Dim sTaskID As String

        Dim hitInfo As ListViewHitTestInfo

        hitInfo = Me.lvwStatus.HitTest(e.Location)

        ' Right clicks are left to lvwStatus_MouseUp, which prepares the context menu.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If

        If hitInfo.SubItem IsNot Nothing Then
            If hitInfo.SubItem.Tag IsNot Nothing AndAlso hitInfo.SubItem.Tag.ToString() = "Hyperlink" Then
                ' A cell reading "Cancel Search 1234" yields task id "1234", which is sent to the
                ' Mascot server as client.pl?kill_job&task_id=1234 through an authenticated
                ' request.
                If InStr(hitInfo.SubItem.Text, "Cancel Search") <> 0 Then
                    sTaskID = hitInfo.SubItem.Text.Replace("Cancel Search ", "")
                    GetHttpDocWithLogin(MascotServerUrl, "client.pl?kill_job&task_id=" & sTaskID, sURL)
                Else
                    Try
                        ' Any other link text is handed to ExecCmd as a command. A failure is
                        ' shown in a message box rather than propagated out of the event handler.
                        ExecCmd(hitInfo.SubItem.Text, sResult) 'the hyperlink may be changed to something else
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                    End Try
                End If
            End If
        End If

    End Sub

    'Mouse Up event handler for Task list area
    Private Sub lvwStatus_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStatus.MouseUp

        'determine what to pop up on the menu by location of the mouse when rt clicked
        If e.Button = System.Windows.Forms.MouseButtons.Right Then

            'Load Open in Distiller Menu Item
            If StatusDisplay = "task" AndAlso lvwStatus.SelectedItems.Count > 1 AndAlso AtLeastVersion(ServerVersion, "2.4") Then
                ' Opening the selection needs the task view, at least two selected rows, and a
                ' server at version 2.4 or later.
                OpenToolStripMenuItem.Enabled = True
            Else
                OpenToolStripMenuItem.Enabled = False
            End If

            ' Quantitation and sample-map items need a 2.5 or later server. Loading a sample map
            ' also needs either a selection or the result view.
            If AtLeastVersion(ServerVersion, "2.5") Then
                QuantitationSummaryToolStripMenuItem.Enabled = True
                NewSampleMapToolStripMenuItem.Enabled = True
                If lvwStatus.SelectedItems.Count > 0 Then
                    LoadSampleMapToolStripMenuItem.Enabled = True
                ElseIf StatusDisplay = "result" Then
                    LoadSampleMapToolStripMenuItem.Enabled = True
                Else
                    LoadSampleMapToolStripMenuItem.Enabled = False
                End If

            Else
                QuantitationSummaryToolStripMenuItem.Enabled = False
                NewSampleMapToolStripMenuItem.Enabled = False
                LoadSampleMapToolStripMenuItem.Enabled = False
            End If

            'Enable Delete tasks menu item
            If StatusDisplay = "root" Then
                ' Deleting tasks is offered only in the root view with a selection. The final
                ' decision is left to canDeleteSelectedTasks.
                If lvwStatus.SelectedItems.Count > 0 Then
                    deleteTasksToolStripMenuItem_.Enabled = canDeleteSelectedTasks()
                Else
                    deleteTasksToolStripMenuItem_.Enabled = False
                End If
            Else
                deleteTasksToolStripMenuItem_.Enabled = False
            End If
        End If

    End Sub

    Private Sub txtParamCOM_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamCOM.TextChanged

        ' ParamDirty is the form-wide flag that every parameter text box sets on any change,
        ' including text rewritten by the Leave handlers.
        ParamDirty = True

    End Sub

    Private Sub txtParamITOL_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamITOL.Leave

        ' Normalises the text through a Single round trip. For example, "0.50" becomes "0.5", text
        ' that will not convert falls back to 0.05, and empty text is left unchanged.
        Dim fITOL As Single
        Dim fDefaultITOL As Single

        fDefaultITOL = 0.05F

        ' A string comparison with "" is true for any non-empty text.
        If txtParamITOL.Text > "" Then
            Try
                fITOL = CSng((txtParamITOL.Text))
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamITOL.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamITOL.Text = fITOL.ToString()
            Catch ex As Exception
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamITOL.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamITOL.Text = fDefaultITOL.ToString()
            End Try
        End If

    End Sub

    Private Sub txtParamITOL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamITOL.TextChanged

        ParamDirty = True

    End Sub

    Private Sub txtParamSEG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamSEG.Leave

        ' Unlike the tolerance boxes, unconvertible text is cleared instead of replaced by a
        ' default.
        Dim fSEG As Double
        If txtParamSEG.Text > "" Then
            Try
                fSEG = CDbl((txtParamSEG.Text))
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamSEG.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamSEG.Text = fSEG.ToString()
            Catch ex As Exception
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamSEG.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamSEG.Text = ""
            End Try
        End If
        ' Zero is treated as no value. For example, "0.0" converts to 0, is written back as "0",
        ' and is then cleared here.
        If txtParamSEG.Text = "0" Then
            txtParamSEG.Text = ""
        End If
    End Sub

    Private Sub txtParamSEG_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamSEG.TextChanged

        ParamDirty = True

    End Sub

    Private Sub txtParamTOL_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamTOL.Leave

        ' Same normalisation as txtParamITOL_Leave, with 0.05 as the fallback for text that will
        ' not convert.
        Dim fTOL As Single
        Dim fDefaultTol As Single

        fDefaultTol = 0.05F

        If txtParamTOL.Text > "" Then
            Try
                fTOL = CSng((txtParamTOL.Text))
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamTOL.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamTOL.Text = fTOL.ToString()
            Catch ex As Exception
                'UPGRADE_WARNING: Couldn't resolve default property of object txtParamTOL.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                txtParamTOL.Text = fDefaultTol.ToString()
            End Try
        End If
    End Sub

    Private Sub txtParamTOL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamTOL.TextChanged

        ParamDirty = True

    End Sub

    Private Sub txtParamUSEREMAIL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamUSEREMAIL.TextChanged

        ParamDirty = True

    End Sub

    Private Sub txtParamUSERNAME_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParamUSERNAME.TextChanged

        ParamDirty = True

    End Sub

    Private Sub NewTaskForm() Handles cmdTaskNew.Click

        Dim idx As Short
        Dim iDefaultFilter As Short

        ' The owner list and its frame stay disabled unless GetSpoofList succeeds.
        With cboTaskOwner
            .Items.Clear()
            .Enabled = False
            Frame_10.Enabled = False
            If GetSpoofList(MascotServerUrl) = True Then
                Frame_10.Enabled = True
                .Enabled = True
                iDefaultFilter = 0
                ' Lists every spoofable user and preselects the current Mascot user. If that user
                ' is absent, the first entry stays selected.
                For idx = 0 To UBound(spoofable)
                    .Items.Add(spoofable(idx).user_name)
                    If spoofable(idx).user_name = Utilities.MascotUserName Then
                        iDefaultFilter = idx
                    End If
                Next idx
                .SelectedIndex = iDefaultFilter
            End If
        End With

        ' The filter list always starts with "--- None ---", adds Mascot Distiller when available,
        ' then adds each utility from the XML file. Each item's data is the utility name and its
        ' label is the description, or the name when the description is empty.
        Using oPreferences As New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)
            With cboTaskFilter
                .Items.Clear()
                .Items.Add(New ComboItemDataStr("--- None ---", "--- None ---"))
                If DistillerAvailable = True Then
                    .Items.Add(New ComboItemDataStr("Mascot Distiller", "Mascot Distiller"))
                End If
                Try
                    ' oUtilXmlAccess is rebuilt from the application data folder each time the
                    ' form is reset, validated against the accompanying schema file.
                    oUtilXmlAccess = New UtilXmlAccess(IO.Path.Combine(myAppDataPath, "daemon_di_utils.xml"), IO.Path.Combine(myAppDataPath, "daemon_di_utils_1.xsd"))
                    Dim sUtil As String
                    Dim qs_description As String
                    Dim sLabel As String
                    Dim qs_path As String
                    For Each sUtil In oUtilXmlAccess.UtilityNames()
                        qs_description = oUtilXmlAccess.description(sUtil)
                        If qs_description = "" Then
                            qs_description = sUtil
                        End If
                        sLabel = qs_description
                        qs_path = CStr(oPreferences.GetValue(sUtil))
                        ' A utility is offered only when the user preference holds a non-empty
                        ' path to a file that exists.
                        If Not IsNothing(qs_path) Then
                            If qs_path > "" Then
                                If IO.File.Exists(qs_path) Then
                                    .Items.Add(New ComboItemDataStr(sLabel, sUtil))
                                End If
                            End If
                        End If
                    Next
                Catch et As Exception
                    ' On an error the entries already added remain, and the selection is still
                    ' reset to "--- None ---" below.
                    MessageBox.Show(et.Message, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End Try
                .SelectedIndex = 0
            End With
        End Using

        With cboTaskSearchPriority
            .Items.Clear()
            ' Priorities run from -20 to 0, so index 20 selects "0".
            For idx = -20 To 0
                .Items.Add(CStr(idx))
            Next idx
            .SelectedIndex = 20
        End With

        With cboTaskStartAfter
            .Items.Clear()
            ' Each table read opens its own connection, which the Using block disposes even if
            ' loading fails.
            Using oConn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Try
                    Dim otaskTable As New DaemonTaskTable(oConn)
                    otaskTable.Reload()
                    With otaskTable
                        Dim otaskRow As DaemonTaskRow
                        For Each otaskRow In otaskTable
                            With otaskRow
                                ' Only tasks that can still be waited on are offered: those with a
                                ' direct schedule and status paused or running. The label is "UID
                                ' label", e.g. "17 Batch A", with the UID as the item data.
                                If (.schedule_type = "now" Or .schedule_type = "timed" Or .schedule_type = "after") And _
                                   (.task_status = "paused" Or .task_status = "running") Then
                                    cboTaskStartAfter.Items.Add(New ComboItemDataInt( _
                                        .task_UID.Value.ToString & " " & .task_label, .task_UID.Value))
                                End If
                            End With
                        Next
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End Try
            End Using
            ' The -1 sentinel guarantees an item, so setting SelectedIndex to 0 cannot fail on an
            ' empty list.
            If .Items.Count = 0 Then
                .Items.Add(New ComboItemDataInt("No running batch tasks", -1))
            End If
            .SelectedIndex = 0
        End With

        With cboTaskFUInterval
            .Items.Clear()
            .Items.Add("minutes")
            .Items.Add("hours")
            .Items.Add("days")
            .Items.Add("weeks")
            .Items.Add("months")
            ' Index 2 selects "days" as the default follow-up interval unit.
            .SelectedIndex = 2
        End With

        With cboTaskFUNumber
            .Items.Clear()
            ' Follow-up counts run from 1 to 59, and index 0 selects 1.
            For idx = 1 To 59
                .Items.Add(CStr(idx))
            Next idx
            .SelectedIndex = 0
        End With

        With cboTaskFUTask
            .Items.Clear()
            ' "--- None ---" carries -1, and follower tasks that are not cancelled follow with
            ' their UID as data.
            .Items.Add(New ComboItemDataInt("--- None ---", -1))
            Using oConn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Try
                    Dim otaskTable As New DaemonTaskTable(oConn)
                    otaskTable.Reload()
                    With otaskTable
                        Dim otaskRow As DaemonTaskRow
                        For Each otaskRow In otaskTable
                            With otaskRow
                                If .schedule_type = "follower" And .task_status <> "cancelled" Then
                                    cboTaskFUTask.Items.Add(New ComboItemDataInt( _
                                        .task_UID.Value.ToString & " " & .task_label, _
                                        .task_UID.Value))
                                End If
                            End With
                        Next
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End Try
            End Using
            .SelectedIndex = 0
        End With

        With cboTaskFU
            .Items.Clear()
            .Items.Add("No follow-up required")
            .Items.Add("If score less than")
            .Items.Add("If probability that match is random > 1 in")
            ' Index 0 selects "No follow-up required".
            .SelectedIndex = 0
        End With
        chkTaskFUDiscard.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkTaskFUMove.CheckState = System.Windows.Forms.CheckState.Checked
        chkTaskFURepeat.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkTaskNewOnly.CheckState = System.Windows.Forms.CheckState.Checked
        chkTaskMergeFiles.CheckState = System.Windows.Forms.CheckState.Unchecked
        txtTaskPath.Text = ""
        chkTaskSubDir.CheckState = System.Windows.Forms.CheckState.Unchecked
        TaskDateTimePicker.Value = System.DateTime.Now
        lstTaskFiles.Items.Clear()
        optTaskSched_now.Checked = True
        ' The handler is called directly because setting Checked to a value it already has raises
        ' no CheckedChanged. The direct call keeps the dependent scheduling controls consistent
        ' either way.
        optTaskSched_CheckedChanged(optTaskSched_now, New EventArgs)
        txtTaskFUScore.Text = "0"
        txtTaskLabel.Text = "Untitled"
        ' The parameter source is a full path to default.par under the application data folder
        ' when parameters come from files, otherwise the name "default".
        If Utilities.g_bparametersFromFile Then
            txtTaskParam.Text = IO.Path.Combine(myAppDataPath, "parameters", "default.par")
        Else
            txtTaskParam.Text = "default"
        End If
        txtTaskWild.Text = "*.*"

        ' Clears the command, wait and halt settings for all four external command hooks
        ' (pre-task, pre-search, post-search, post-task) so nothing carries over from a previous
        ' task.
        PreTaskCommand = ""
        PreTaskWait = False
        PreTaskHalt = False

        PreSearchCommand = ""
        PreSearchWait = False
        PreSearchHalt = False

        PostSearchCommand = ""
        PostSearchWait = False
        PostSearchHalt = False

        PostTaskCommand = ""
        PostTaskWait = False
        PostTaskHalt = False

        ExportFields = ""
        ' Export fields are cleared and both tell-tale indicators are switched off to match.
        SetTaskExportTellTale(False)
        SetTaskExternalTellTale(False)

    End Sub


    Private Sub PopulateStatus()

        ' The root node's key "root" is what the lookup below uses to find the parent for each
        ' task node.
        tvwStatus.Nodes.Add("root", "Task Database", "shutfile", "shutfile")


        Dim tasknode As String
        Dim tasktext As String
        Dim sImageKey As String
        Using oConn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Try
                Dim otaskTable As New DaemonTaskTable(oConn)
                otaskTable.Reload()
                With otaskTable
                    Dim otaskRow As DaemonTaskRow
                    For Each otaskRow In otaskTable
                        With otaskRow
                            ' Tasks with any status other than these five are not shown in the
                            ' tree.
                            If .task_status = "running" Or _
                               .task_status = "paused" Or _
                               .task_status = "new" Or _
                               .task_status = "completed" Or _
                               .task_status = "cancelled" Then
                                tasknode = "task_" & .task_UID.Value.ToString()
                                tasktext = .task_UID.Value.ToString() + ": " + .task_label
                                ' A task with a non-empty action request shows as "pending"
                                ' whatever its status. For example, a running task awaiting a
                                ' pause request gets "pending", so EnableButtons4Task blocks every
                                ' action for it.
                                If GetFieldOrDefault(.action_request, "") <> "" Or _
                                   .task_status = "new" Then
                                    sImageKey = "pending"
                                ElseIf .schedule_type = "follower" And _
                                       .task_status = "running" Then
                                    sImageKey = "follower"
                                Else
                                    sImageKey = .task_status
                                End If
                                ' Find searches the whole tree by key and takes the first match,
                                ' which is the root node added above.
                                Dim newNode As TreeNode = tvwStatus.Nodes.Find("root", True)(0).Nodes.Add(tasknode, tasktext, sImageKey, sImageKey)
                                ' The tag combines schedule type, UID and status, e.g.
                                ' "timed_17_paused".
                                newNode.Tag = .schedule_type + "_" & .task_UID.Value.ToString() & "_" & .task_status()
                                'in order to display the expand + for the new node add a fake child node "dummy_tasknode", it will be replaced in task treview when expanded,tvwStatus_BeforeExpand called before tvwStatus_AfterSelect
                                newNode.Nodes.Add("dummy_" & tasknode, "")
                            End If
                        End With
                    Next

                End With
            Catch ex As Exception
                ' An error part-way through leaves the nodes already added in the tree.
                MessageBox.Show(ex.Message, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Using
        ' The root is expanded so the task nodes are visible.
        tvwStatus.Nodes(0).Expand()
        ' Clearing and then setting the selection moves it onto the root. The explicit
        ' tvwStatus_AfterSelect call loads the root's contents whether or not the assignment
        ' raised the event.
        tvwStatus.SelectedNode = Nothing
        tvwStatus.SelectedNode = tvwStatus.Nodes(0)
        tvwStatus_AfterSelect(tvwStatus, New TreeViewEventArgs(tvwStatus.Nodes(0)))
    End Sub


End Class
