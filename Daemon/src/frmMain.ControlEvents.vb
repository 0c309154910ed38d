' Handles the main window's control events. Dragging a result node onto a task node in the status
' tree copies that result's data file into the target task as a new file row. Each schedule radio
' button funnels into one shared handler. The two task combo boxes rebuild their lists from the
' task database whenever they open or become enabled. Opening a menu retargets the F1 help
' keywords. A context-menu item groups the selected searches into a server-side fileset and opens
' the merged report. Database access always opens a short-lived connection from strADOConnect and
' iOdbcDbEngine, disposed by Using.
Imports System.Threading
Imports Microsoft.Win32
Imports System.Diagnostics.FileVersionInfo
Imports System.Environment
Imports System.Threading.Thread
Imports MascotDataAccess
Imports MascotLib
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Node names are split on "_" and the second part is read as a number: the result number for
    ''' the dragged node and the task UID for the drop target. Every failed lookup, a missing
    ''' underscore, a non-numeric part, or a drop on empty space where GetNodeAt returns Nothing
    ''' raises an exception. That exception is reported by the single catch at the end. Rule
    ''' violations the user can fix end with a message and Exit Sub.
    ''' </summary>
    Private Sub tvwStatus_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwStatus.DragDrop
        Try
            Dim SourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode", True), TreeNode)
            ' DragEventArgs gives screen coordinates, so they must be converted to tree-client
            ' coordinates before GetNodeAt can find the node under the pointer.
            Dim DropPoint As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
            Dim TargetNode As TreeNode = CType(sender, TreeView).GetNodeAt(DropPoint)
            Dim NameParts() As String = SourceNode.Name.Split("_".ToCharArray())

            ' The Using block disposes the connection on every path out, including the Exit Sub
            ' branches and thrown exceptions.
            Using NewMascotDBConnection = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim dResultTable As DaemonResultTable
                Dim ResultRow As DaemonResultRow
                Dim DataFile As String
                Dim SourceTaskUID As Integer
                Dim dTaskTable As DaemonTaskTable
                Dim TargetTask As DaemonTaskRow
                Dim SourceTask As DaemonTaskRow
                Dim dFileTable As DaemonFileTable
                Dim FileRow As DaemonFileRow
                Dim FileComment As String
                Dim PeakList As String
                Dim Intermediate As String
                Dim NewFileRow As DaemonFileRow

                dResultTable = New DaemonResultTable(NewMascotDBConnection)
                ResultRow = dResultTable.GetResultNumber(CInt(NameParts(1)))
                If ResultRow Is Nothing Then Throw New ApplicationException("No result record for drag source")
                DataFile = ResultRow.input_data_file
                ' task_UID is nullable; Value throws when it is empty, and that exception lands in
                ' the catch below.
                SourceTaskUID = ResultRow.task_UID.Value

                ' NameParts is reused for the target node, and the new row's task_UID is taken
                ' from this second split.
                NameParts = TargetNode.Name.Split("_"c)
                dTaskTable = New DaemonTaskTable(NewMascotDBConnection)
                TargetTask = dTaskTable.GetTask(CInt(NameParts(1)))
                SourceTask = dTaskTable.GetTask(SourceTaskUID)
                If TargetTask Is Nothing Then Throw New ApplicationException("No target task for drag target")
                If SourceTask Is Nothing Then Throw New ApplicationException("No task for drag source")

                ' When the tasks belong to different computers, the file must be named by a path
                ' starting with two DirSepChar characters (a UNC path), because a local path would
                ' not resolve on the other machine.
                If SourceTask.computer_name <> TargetTask.computer_name Then
                    If DataFile.Substring(0, 2) <> DirSepChar & DirSepChar Then
                        MsgBox("Source and target tasks are on different machines," & vbCrLf & "but data file is not specified by a UNC path.", MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Exit Sub
                    End If
                End If

                ' A merging task searches its whole batch as one, so adding a single file
                ' afterwards is refused.
                If TargetTask.merge_data_files Then
                    MsgBox("Cannot drop additional file onto a task that merges a batch of files into a single search", MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Exit Sub
                End If

                dFileTable = New DaemonFileTable(NewMascotDBConnection)
                ' The file row is looked up by name within the source task, because the same file
                ' name can appear under several tasks.
                FileRow = dFileTable.GetFileNameWithTask(DataFile, SourceTaskUID)
                If FileRow Is Nothing Then
                    DisplayError(1, 0, " ", " ", "Cannot find " & DataFile & " in task database")
                    Exit Sub
                End If

                ' Missing fields are mapped to the "<Null>" sentinel so the checks below can use
                ' plain string comparison. A real field holding "<Null>" would be treated as
                ' missing.
                FileComment = Utilities.GetFieldOrDefault(FileRow.file_comment, "<Null>")
                PeakList = Utilities.GetFieldOrDefault(FileRow.peak_list, "<Null>")
                Intermediate = Utilities.GetFieldOrDefault(FileRow.intermediate, "<Null>")

                ' These checks only warn through DisplayError; the new row is still added
                ' afterwards. They apply only when no intermediate file exists, since a task with
                ' an import filter other than "--- None ---" then depends on a cached peak list.
                If Intermediate = "<Null>" Then
                    If SourceTask.import_filter <> "--- None ---" Then
                        If PeakList = "<Null>" Then
                            DisplayError(1, 0, " ", " ", "No cached peak list available for " & DataFile)
                        End If
                    End If
                    If PeakList <> "<Null>" And Not System.IO.File.Exists(Utilities.GetLocalName(PeakList)) Then
                        DisplayError(1, 0, " ", " ", "Cached peak list for " & DataFile & " has been deleted")
                    End If
                End If

                ' The copy is assigned to the target task and stamped with the current time as
                ' next_action. Optional fields are set only when the source had them, so absent
                ' fields stay unset rather than becoming "<Null>".
                NewFileRow = New DaemonFileRow
                With NewFileRow
                    .task_UID = CInt(NameParts(1))
                    .next_action = Now
                    .file_name = DataFile
                    If FileComment <> "<Null>" Then .file_comment = FileComment
                    If PeakList <> "<Null>" Then .peak_list = PeakList
                    If Intermediate <> "<Null>" Then .intermediate = Intermediate
                    TryToAddNew(dFileTable, NewFileRow)
                End With
            End Using
        Catch ex As Exception
            ' Any failure in the lookups or the insert ends here as a single message box, leaving
            ' the task database unchanged unless TryToAddNew had already run.
            MsgBox("Cannot drop file: " & ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
        End Try
    End Sub

    'Mouse down over the tree: could be start of a drag-drop action
    Private Sub tvwStatus_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwStatus.MouseDown
        ' Each mouse-down clears indrag so a new drag starts fresh.
        indrag = False
        ' A right click does not select by itself, so the node under the pointer is selected first
        ' and the context menu acts on it.
        If eventArgs.Button = Windows.Forms.MouseButtons.Right Then
            tvwStatus.SelectedNode = tvwStatus.GetNodeAt(eventArgs.X, eventArgs.Y)
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being cleared as well as the one being set. Forwarding
    ''' only when Checked is True gives the shared handler exactly one call per switch, with the
    ''' newly checked button as sender.
    ''' </summary>
    Private Sub optTaskSched_follower_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTaskSched_follower.CheckedChanged
        If optTaskSched_follower.Checked Then optTaskSched_CheckedChanged(optTaskSched_follower, e)
    End Sub

    Private Sub optTaskSched_monitor_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTaskSched_monitor.CheckedChanged
        If optTaskSched_monitor.Checked Then optTaskSched_CheckedChanged(optTaskSched_monitor, New EventArgs)
    End Sub

    Private Sub optTaskSched_now_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTaskSched_now.CheckedChanged
        If optTaskSched_now.Checked Then optTaskSched_CheckedChanged(optTaskSched_now, e)
    End Sub

    Private Sub optTaskSched_timed_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTaskSched_timed.CheckedChanged
        If optTaskSched_timed.Checked Then optTaskSched_CheckedChanged(optTaskSched_timed, e)
    End Sub

    Private Sub optTaskSched_after_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optTaskSched_after.CheckedChanged
        If optTaskSched_after.Checked Then optTaskSched_CheckedChanged(optTaskSched_after, e)
    End Sub


    ''' <summary>
    ''' Either mass-type button marks the parameter set as changed. ParamDirty is what
    ''' OpenInParameterEditorToolStripMenuItem_Click checks before offering to save.
    ''' </summary>
    Private Sub optParamMASS_avg_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optParamMASS_avg.CheckedChanged
        ParamDirty = True
    End Sub

    Private Sub optParamMASS_mono_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optParamMASS_mono.CheckedChanged
        ParamDirty = True
    End Sub

    ''' <summary>
    ''' A double-click on a list row drills into the child of the selected tree node whose text
    ''' matches that row. This only works when the selected node's name starts with "task";
    ''' right-button double-clicks are ignored.
    ''' </summary>
    Private Sub lvwStatus_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStatus.MouseDoubleClick
        Dim HitTest As ListViewHitTestInfo

        If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

        If tvwStatus.SelectedNode Is Nothing Then Exit Sub
        If Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 4) <> "task" Then Exit Sub
        HitTest = lvwStatus.HitTest(e.Location)

        ' The node is expanded first so its children are shown before one of them is selected. The
        ' first child whose text equals the clicked row wins.
        tvwStatus.SelectedNode.Expand()
        For Each OldNode As TreeNode In tvwStatus.SelectedNode.Nodes
            If HitTest.Item.Text = OldNode.Text Then
                tvwStatus.SelectedNode = OldNode
                Exit Sub
            End If
        Next
    End Sub

    Private Sub cmdTaskExport_Click(sender As Object, e As EventArgs) Handles cmdTaskExport.Click
        Dim fExport As frmOptionsExport
        fExport = New frmOptionsExport
        fExport.ShowDialog()
    End Sub

    Private Sub tabMain_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.ClientSizeChanged
        ' Layout is skipped while minimized, so the sizes computed for the normal window are kept.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ' After 52 pixels of margins, the width is split 177:431 between tree and list, and these
        ' parts sum to 608. For example, a tab width of 660 leaves 608, giving a tree of 177 and a
        ' list of 431 placed at x = 177 + 32 = 209. The Double results are converted back to
        ' Integer widths.
        tvwStatus.Width = (tabMain.Width - 52) * 177 / 608
        tvwStatus.Location = New Point(16, tvwStatus.Location.Y)

        lvwStatus.Width = (tabMain.Width - 52) * 431 / 608
        lvwStatus.Location = New Point(tvwStatus.Width + 32, lvwStatus.Location.Y)
    End Sub

    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        ' Switching tabs reapplies the layout, then moves focus to the first control of the page:
        ' status, event log, task editor or parameter editor, in index order.
        tabMain_ClientSizeChanged(sender, e)

        Select Case tabMain.SelectedIndex
            Case 0
                ' select first control
                cmdStatusRefresh.Select()
            Case 1
                lvwEvent.Select()
            Case 2
                cmdTaskRun.Select()
            Case 3
                cmdParamOpen.Select()
        End Select

    End Sub


    ''' <summary>
    ''' While a menu is open, F1 on the form or any tab page points at that menu's section. On
    ''' close, the per-page defaults are restored. All three Closed handlers write the same
    ''' defaults, so a changed default must be edited in each of them.
    ''' </summary>
    Private Sub mnuFile_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.DropDownClosed
        HelpProvider1.SetHelpKeyword(Me, "Documents/Introduction.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Status_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Event_Log_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Task_Editor_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Parameter_Editor_Tab.htm")
    End Sub

    Private Sub mnuFile_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.DropDownOpened
        HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Menus.htm#File")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Menus.htm#File")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Menus.htm#File")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Menus.htm#File")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Menus.htm#File")
    End Sub

    Private Sub mnuEdit_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit.DropDownClosed
        HelpProvider1.SetHelpKeyword(Me, "Documents/Introduction.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Status_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Event_Log_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Task_Editor_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Parameter_Editor_Tab.htm")
    End Sub

    Private Sub mnuEdit_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit.DropDownOpened
        HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Menus.htm#Edit")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Menus.htm#Edit")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Menus.htm#Edit")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Menus.htm#Edit")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Menus.htm#Edit")
    End Sub

    Private Sub mnuHelp_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.DropDownClosed
        HelpProvider1.SetHelpKeyword(Me, "Documents/Introduction.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Status_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Event_Log_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Task_Editor_Tab.htm")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Parameter_Editor_Tab.htm")
    End Sub

    Private Sub mnuHelp_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.DropDownOpened
        HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Menus.htm#Help")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Menus.htm#Help")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Menus.htm#Help")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Menus.htm#Help")
        HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Menus.htm#Help")
    End Sub


    ''' <summary>
    ''' Opening the list rebuilds it so it reflects the task database at that moment.
    ''' </summary>
    Private Sub cboTaskFUTask_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTaskFUTask.DropDown
        cboTaskFUTask_EnabledChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Rebuilds the follow-up task list while trying to keep the current choice. The selection's
    ''' text is saved, the list is refilled, and FindString then picks the first item that starts
    ''' with that text. If none matches, index 0 is used, which is always the "--- None ---" entry
    ''' with data -1.
    ''' </summary>
    Private Sub cboTaskFUTask_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTaskFUTask.EnabledChanged
        Dim LastItem As String
        Dim iItemFound As Integer

        If cboTaskFUTask.Enabled = False Then Exit Sub

        LastItem = cboTaskFUTask.SelectedItem.ToString

        cboTaskFUTask.Items.Clear()
        cboTaskFUTask.Items.Add(New ComboItemDataInt("--- None ---", -1))

        Using NewMascotDBConnection = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Try
                Dim dTaskTable As DaemonTaskTable = New DaemonTaskTable(NewMascotDBConnection)
                dTaskTable.Reload()

                For Each TaskRow As DaemonTaskRow In dTaskTable
                    With TaskRow
                        ' Only follower tasks that are not cancelled are listed. Each item's text
                        ' is the UID, a space and the label (e.g. "17 label"), and its data is the
                        ' UID.
                        If .schedule_type = "follower" And .task_status <> "cancelled" Then
                            cboTaskFUTask.Items.Add(New ComboItemDataInt(.task_UID.Value & " " & .task_label,
                                                                         .task_UID.Value))
                        End If
                    End With
                Next

            Catch ex As Exception
                ' After a load failure the list still holds the "--- None ---" entry, so the
                ' selection below has an item to use.
                DisplayError(1, 0, " ", " ", "Cannot load follower tasks from task database: " & ex.Message)
            End Try
        End Using

        iItemFound = cboTaskFUTask.FindString(LastItem)
        If iItemFound < 0 Then iItemFound = 0
        cboTaskFUTask.SelectedIndex = iItemFound
    End Sub

    Private Sub cboTaskStartAfter_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTaskStartAfter.DropDown
        cboTaskStartAfter_EnabledChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Builds the "start after" list from batch tasks (schedule now, timed or after) that are
    ''' paused or running. It uses the same save, refill and prefix-match steps as the follow-up
    ''' list, but without a fixed first entry.
    ''' </summary>
    Private Sub cboTaskStartAfter_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTaskStartAfter.EnabledChanged
        Dim LastItem As String
        Dim iItemFound As Integer

        If cboTaskStartAfter.Enabled = False Then Exit Sub

        LastItem = cboTaskStartAfter.SelectedItem.ToString

        cboTaskStartAfter.Items.Clear()

        Using NewMascotDBConnection = New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Try
                Dim dTaskTable As DaemonTaskTable = New DaemonTaskTable(NewMascotDBConnection)
                dTaskTable.Reload()

                For Each TaskRow As DaemonTaskRow In dTaskTable
                    With TaskRow
                        If (.schedule_type = "now" _
                            Or .schedule_type = "timed" _
                            Or .schedule_type = "after") _
                          And (.task_status = "paused" _
                               Or .task_status = "running") Then
                            cboTaskStartAfter.Items.Add(New ComboItemDataInt(.task_UID.Value & " " & .task_label,
                                                                             .task_UID.Value))
                        End If
                    End With
                Next

            Catch ex As Exception
                DisplayError(1, 0, " ", " ", "Cannot load batch tasks from task database: " & ex.Message)
            End Try
        End Using

        With cboTaskStartAfter
            ' A placeholder with data -1 is added only when nothing qualified or loading failed,
            ' so SelectedIndex 0 is always valid.
            If .Items.Count = 0 Then .Items.Add(New ComboItemDataInt("No running batch tasks", -1))
        End With

        iItemFound = cboTaskStartAfter.FindString(LastItem)
        If iItemFound < 0 Then iItemFound = 0
        cboTaskStartAfter.SelectedIndex = iItemFound
    End Sub


    ''' <summary>
    ''' After the modal filter dialog, the tree is reset to a single "root" node, which is selected,
    ''' before StatusRefresh repopulates it. The root is expanded afterwards so the refreshed
    ''' children are visible.
    ''' </summary>
    Private Sub cmdStatusFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStatusFilters.Click
        Dim fForm As frmFilters
        fForm = New frmFilters
        fForm.ShowDialog()
        tvwStatus.Nodes.Clear()
        tvwStatus.Nodes.Add("root", "Task Database", "shutfile", "shutfile")
        tvwStatus.SelectedNode = tvwStatus.Nodes(0)
        StatusRefresh()
        tvwStatus.Nodes(0).Expand()
    End Sub

    ''' <summary>
    ''' After the database dialog closes, each entry in lstParamDB that is not a key of m_allDB
    ''' raises its own warning. The entries are kept, not removed.
    ''' </summary>
    Private Sub cmdParamDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdParamDB.Click
        Dim iReadIndex As Short
        Dim LastParamDB As Short
        Dim fform As frmDatabases
        fform = New frmDatabases
        fform.ShowDialog()

        LastParamDB = lstParamDB.Items.Count - 1
        For iReadIndex = 0 To LastParamDB
            If m_allDB.ContainsKey(lstParamDB.Items(iReadIndex).ToString) = False Then
                MsgBox("Warning: Selected database is not currently available: " &
                        lstParamDB.Items(iReadIndex).ToString, MsgBoxStyle.OkOnly, "Mascot Daemon")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Column 7 of each selected row holds a result URL. Only rows containing "master_results"
    ''' count, and at least two are required. The server base is cut from the last such URL. A
    ''' fileset is created, every qualifying file is appended to it, and the merged report is then
    ''' launched.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        Dim currentCursor As Cursor
        currentCursor = Me.Cursor
        Dim selectedItems As ListView.SelectedListViewItemCollection
        Dim item As ListViewItem
        Dim baseLabel As String = ""
        Dim iPos As Integer
        selectedItems = lvwStatus.SelectedItems
        Dim iCount As Integer = 0

        For Each item In selectedItems
            If InStr(item.SubItems(7).Text, "master_results") > 0 Then
                iCount += 1
                baseLabel = item.SubItems(7).Text
            End If
        Next

        If iCount <= 1 Then
            MsgBox("Selected searches must include at least two with MS/MS results", vbOKOnly, "Mascot Daemon")
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim response As String
        Dim fileset_id = ""

        iPos = InStr(baseLabel, "/cgi/master")
        baseLabel = baseLabel.Substring(0, iPos + 4)

        If GetHttpDocWithLogin(baseLabel, "client.pl?fileset_create", fileset_id) = False Then
            MsgBox("No response from Mascot Server " & baseLabel, vbOKOnly, "Mascot Daemon")
            Me.Cursor = currentCursor
            Exit Sub
        End If

        ' The server must answer with an identifier starting "fileset_"; anything else is shown to
        ' the user and the merge stops.
        If Microsoft.VisualBasic.Left(fileset_id, 8) <> "fileset_" Then
            MsgBox("Unrecognised response from Mascot Server: " & fileset_id, vbOKOnly, "Mascot Daemon")
            Me.Cursor = currentCursor
            Exit Sub
        End If

        For Each item In selectedItems
            If InStr(item.SubItems(7).Text, "master_results") > 0 Then
                ' iPos - 1 converts to a 0-based index, so file_id runs from "file=" to the end of
                ' the URL, e.g. "file=a". It is appended after a ";" in the request.
                iPos = InStr(item.SubItems(7).Text, "file=")
                Dim file_id As String = item.SubItems(7).Text.Substring(iPos - 1)
                response = ""
                If GetHttpDocWithLogin(baseLabel,
                                      "client.pl?fileset_append;fileset_id=" & fileset_id & ";" & file_id,
                                      response) = False Then
                    MsgBox("Unexpected response from Mascot Server: " & response, vbOKOnly, "Mascot Daemon")
                    Me.Cursor = currentCursor
                    Exit Sub
                End If
            End If
        Next

        response = ""

        Try
            ' The cursor is restored on every exit path, including this final one after the report
            ' URL is launched.
            ExecCmd(baseLabel & "master_results_2.pl?fileset=" & fileset_id, response, False, ProcessWindowStyle.Normal)
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Mascot Daemon")
        End Try

        Me.Cursor = currentCursor
    End Sub

    ''' <summary>
    ''' The parameter tab is shown first. With unsaved edits, QuerySave decides: on True the task's
    ''' parameter file is loaded, and on False the view returns to the task editor tab without
    ''' loading.
    ''' </summary>
    Private Sub OpenInParameterEditorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenInParameterEditorToolStripMenuItem.Click
        tabMain.SelectedIndex = 3
        If ParamDirty Then
            If QuerySave(lblParamPfile.Tag) Then
                OpenParameterFile(txtTaskParam.Text)
            Else
                tabMain.SelectedIndex = 2
            End If
        Else
            OpenParameterFile(txtTaskParam.Text)
        End If
    End Sub

End Class
