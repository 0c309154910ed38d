' Keeps the status tree in step with the task table, and also handles task deletion, loading
' results under a task, default parameter creation, help topics, task label cleanup and dragging
' result nodes onto follower tasks. StatusRefresh runs on a timer tick, a button and a menu item.
' It reloads every task row, adds or recolours nodes keyed "task_<UID>", and removes nodes for
' tasks that are gone, in another status or filtered out. Task nodes get a placeholder child so
' they can be expanded, and AddResultNodes replaces it with "result_<number>" children. The drag
' handlers set indrag, which StatusRefresh checks so it does not change the tree during a drag.
Option Explicit On
Imports System.IO
Imports System.Threading
Imports matrix_science.mascot_daemon
Imports matrix_science.msparser
Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sUID is a task UID held as text. It is converted to an integer for the table calls, and is
    ''' also used to build the peak list folder name "&lt;UID&gt; &lt;label&gt;" and the tree key
    ''' "task_&lt;UID&gt;".
    ''' </summary>
    Private Sub DeleteTask(ByRef sUID As String)
        ' Removes a task (and all Results / Data belonging to it) from the system.

        Dim StatusTask As MascotLib.DaemonTaskRow
        Dim StatusTaskTable As MascotLib.DaemonTaskTable
        Dim sTaskName As String
        Dim sTaskUIDString As String

        Using DBConnect = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            StatusTaskTable = New MascotLib.DaemonTaskTable(DBConnect)
            StatusTask = StatusTaskTable.GetTask(Convert.ToInt32(sUID))

            ' The label is read before the row is deleted, because the peak list folder removed
            ' below is named from it after the row is gone.
            sTaskName = StatusTask.task_label

            ' A task with a request or response still outstanding is being handled by the engine,
            ' so the delete is refused and no rows, files or nodes are removed.
            If Utilities.GetFieldOrDefault(StatusTask.action_request, "") <> "" Or Utilities.GetFieldOrDefault(StatusTask.action_response, "") <> "" Then
                MsgBox("Sorry, this command is not valid at the moment", vbOKOnly, "Mascot Daemon")
                Exit Sub

            Else

                ' If the task row cannot be deleted, the method returns before touching file rows,
                ' result rows, folders or the tree.
                Try
                    StatusTaskTable.Delete(StatusTask)
                Catch ex As Exception
                    Exit Sub
                End Try

            End If

        End Using

        ' A second connection removes the task's file and result rows, which is reached only after
        ' the task row itself was deleted.
        Using DBConnect = New MascotDBConnection(strADOConnect, iOdbcDbEngine)

            Dim fileTable = New MascotLib.DaemonFileTable(DBConnect)
            fileTable.DeleteForTaskID(Convert.ToInt32(sUID))

            Dim resultTable = New MascotLib.DaemonResultTable(DBConnect)
            resultTable.DeleteForTaskID(Convert.ToInt32(sUID))
        End Using

        ' Make sure the peaklist file and the associated results files are removed too
        Dim Progress_Folder As String
        ' For example, task 12 labelled "Run A" maps to the folder "12 Run A" under
        ' peak_list_root.
        Progress_Folder = Path.Combine(peak_list_root, sUID + " " + sTaskName)
        If Directory.Exists(Progress_Folder) Then
            ' A folder that cannot be deleted is reported, but the tree node is still removed
            ' below.
            Try
                Directory.Delete(Progress_Folder, True)
            Catch ex As Exception
                MessageBox.Show(String.Format("Unable to delete {0}", Progress_Folder), "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        sTaskUIDString = "task_" + sUID

        ' Task nodes sit directly under the root node, so only that level is searched; the string
        ' indexer gives Nothing when no node has that key.
        Dim oObject As TreeNode = tvwStatus.Nodes("root").Nodes(sTaskUIDString)
        If Not oObject Is Nothing Then
            oObject.Remove()
        End If
        ' The selection handler is re-run for whatever node is now selected, so the list view
        ' follows the removal.
        tvwStatus_AfterSelect(tvwStatus, New TreeViewEventArgs(tvwStatus.SelectedNode))

    End Sub

    ''' <summary>
    ''' Expects a task node named "task_&lt;UID&gt;" with at least one child. StatusRefresh
    ''' guarantees this by giving any task node with no children a placeholder before calling this
    ''' method.
    ''' </summary>
    Private Sub AddResultNodes(ByRef ThisNode As TreeNode)
        ' The placeholder is named "dummy_task_<UID>" and has no text. It is removed here so that
        ' only real result nodes remain.
        If Microsoft.VisualBasic.Left(ThisNode.FirstNode().Name, 5) = "dummy" Then
            ThisNode.FirstNode().Remove()
        End If

        ' ThisNode = "task_x" - find tasks and put in results tree for that task
        ' Need to check whether results have already been added to this node or not

        Dim ResultUIDString As String
        Dim Result As MascotLib.DaemonResultRow
        Dim filename As String
        Dim StartPos As Short

        ' For "task_42", element 1 is "42", the task UID whose results are loaded.
        Dim TaskString() As String = Split(ThisNode.Name, "_")
        Using DBConnect = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim resultTable = New MascotLib.DaemonResultTable(DBConnect)
            ' Sorting by result_number makes new child nodes appear in result order.
            resultTable.SortString = "result_number"
            resultTable.LoadResultsForTask(Convert.ToInt32(TaskString(1)))

            For Each Result In resultTable
                ResultUIDString = "result_" + CStr(Result.result_number.Value)

                ' Only add results for which nodes do not already exist
                Dim oFound As TreeNode = ThisNode.Nodes(ResultUIDString)
                ' Existing result nodes are kept, so repeated calls on a running task add only the
                ' results that appeared since the last call.
                If oFound Is Nothing Then
                    ' Only the text after the last DirSepChar is shown. For example,
                    ' "C:\data\run1.mgf" with "\" gives StartPos 8 and shows Right(16 - 8) =
                    ' "run1.mgf".
                    StartPos = InStrRev(Result.input_data_file, DirSepChar)
                    If StartPos > 0 Then
                        filename = Microsoft.VisualBasic.Right(Result.input_data_file, Len(Result.input_data_file) - StartPos)
                    Else
                        filename = Result.input_data_file
                    End If
                    ' The task node is looked up again by name across the whole tree, and the
                    ' child is added to the first match. The "result_<number>" key lets the next
                    ' call detect that this result is already shown.
                    tvwStatus.Nodes.Find(ThisNode.Name, True)(0).Nodes.Add(ResultUIDString, filename, "shutfile", "openfile")
                End If
            Next
        End Using

    End Sub

    Private Sub StatusRefresh() Handles tmrRefresh.Tick, cmdStatusRefresh.Click, mnuEditRefresh.Click
        ' Nothing is done while tvwStatus_ItemDrag has a drag in progress, so nodes are not
        ' removed or added under it.
        If indrag Then Exit Sub

        ' CompareExchange changes m_iInStatusRefresh from 0 to 1 only when it was 0. A tick or
        ' click that arrives while a refresh is still running, for instance while one of its
        ' message boxes is open, therefore returns at once. Finally sets the flag back to 0.
        If Interlocked.CompareExchange(m_iInStatusRefresh, 1, 0) <> 0 Then Exit Sub

        Dim savedCursor As Cursor
        savedCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Try

            Dim Colour As String
            ' Starts as every node under root, keyed by name. Each task that is listed in an
            ' accepted status and passes the filter is removed from it, so the nodes left after
            ' the loop are the ones to delete.
            Dim StatusDaemonFull As Dictionary(Of String, TreeNode) = New Dictionary(Of String, TreeNode)
            Dim Local As Boolean
            Dim ActionValuePresent As Boolean
            Dim ResultString As String
            Dim TaskString As String
            Dim DoneChangeForRefresh As Boolean = False

            Dim NewTask As TreeNode = Nothing

            ' Check that tree has got all required tasks at the start
            Dim RootNodeFrameCheck As TreeNode = tvwStatus.Nodes("root")
            If Not RootNodeFrameCheck Is Nothing Then
                For Each supple As TreeNode In RootNodeFrameCheck.Nodes
                    StatusDaemonFull.Add(supple.Name, supple)
                Next
            End If ' Not RootNodeFrameCheck is Nothing Then

            Using DBConnect = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim taskTable = New MascotLib.DaemonTaskTable(DBConnect)
                taskTable.Reload()
                For Each Task As MascotLib.DaemonTaskRow In taskTable

                    Local = False
                    If Not Task.computer_name Is Nothing Then
                        ' Computer names are compared without regard to case. Only tasks owned by
                        ' this computer have their responses cleared or acted on below.
                        If UCase(Task.computer_name) = UCase(myComputerName) Then Local = True
                    End If

                    ' A task counts as busy when a request is waiting, or when a response other
                    ' than "OK" is present. Busy tasks are drawn with the "pending" image.
                    ActionValuePresent = False
                    If Utilities.GetFieldOrDefault(Task.action_request, "") <> "" Then
                        ActionValuePresent = True
                    ElseIf Utilities.GetFieldOrDefault(Task.action_response, "") <> "" And Utilities.GetFieldOrDefault(Task.action_response, "") <> "OK" Then
                        ActionValuePresent = True
                    End If

                    ' Responses are handled only for local tasks with no outstanding request. "OK"
                    ' is cleared, "Pending" is left alone, and any other text is shown as an error
                    ' and the task is marked cancelled. If TryToUpdate returns False the refresh
                    ' stops here, and Finally still restores the cursor and the busy flag.
                    If Local And Utilities.GetFieldOrDefault(Task.action_request, "") = "" Then
                        If Utilities.GetFieldOrDefault(Task.action_response, "") = "OK" Then
                            Task.action_response = Nothing
                            If Not TryToUpdate(taskTable) Then Exit Sub
                        ElseIf Utilities.GetFieldOrDefault(Task.action_response, "") <> "" And Utilities.GetFieldOrDefault(Task.action_response, "") <> "Pending" Then
                            MsgBox("Daemon Engine reports unexpected error with task " & Task.task_UID.Value.ToString & ": " & Task.task_label & vbNewLine & Task.action_response & vbNewLine & "Task will be cancelled", vbOKOnly, "Mascot Daemon")
                            ' Cleared so that in this same pass the task is drawn with the
                            ' "cancelled" image rather than "pending".
                            ActionValuePresent = False
                            Task.action_response = Nothing
                            Task.task_status = "cancelled"
                            If Not TryToUpdate(taskTable) Then Exit Sub
                        End If
                    End If
                    ' Tasks in any other status get no node. Because they stay in
                    ' StatusDaemonFull, an existing node for them is removed after the loop.
                    If Task.task_status = "running" Or Task.task_status = "paused" Or Task.task_status = "new" Or Task.task_status = "completed" Or Task.task_status = "cancelled" Then
                        ' Apply any filtering
                        If g_StatusTreeFilters.active Then
                            ' A filter field holding "--- Any ---" or blank is ignored. A task
                            ' failing any field is skipped, which leaves its node in
                            ' StatusDaemonFull so it is removed. Task name and parameter set match
                            ' as substrings regardless of case.
                            If g_StatusTreeFilters.task_status <> "--- Any ---" AndAlso Task.task_status <> g_StatusTreeFilters.task_status Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.task_type <> "--- Any ---" AndAlso Task.schedule_type <> g_StatusTreeFilters.task_type Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.task_name <> "" AndAlso (Not Task.task_label.ToUpper().Contains(g_StatusTreeFilters.task_name.ToUpper())) Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.user <> "--- Any ---" AndAlso Task.user_name <> g_StatusTreeFilters.user Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.computer <> "--- Any ---" AndAlso Task.computer_name <> g_StatusTreeFilters.computer Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.parameter_set <> "" AndAlso Not Task.parameter_set.ToUpper().Contains(g_StatusTreeFilters.parameter_set.ToUpper()) Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.import_filter <> "--- Any ---" AndAlso Task.import_filter <> g_StatusTreeFilters.import_filter Then
                                Continue For
                            End If
                            ' Both bounds are inclusive: with low "10" and high "20", tasks 10
                            ' through 20 are kept.
                            If g_StatusTreeFilters.low_task_number <> "" AndAlso Task.task_UID.Value < CInt(g_StatusTreeFilters.low_task_number) Then
                                Continue For
                            End If
                            If g_StatusTreeFilters.high_task_number <> "" AndAlso Task.task_UID.Value > CInt(g_StatusTreeFilters.high_task_number) Then
                                Continue For
                            End If
                        End If

                        ' Add all active tasks to status tree
                        TaskString = "task_" + Task.task_UID.Value.ToString
                        ' Display text, for example "42: Nightly run".
                        ResultString = Task.task_UID.Value.ToString + ": " + Task.task_label
                        Colour = "pending"

                        ' Existing nodes are found by key and reused, so their expansion state and
                        ' result children survive each refresh.
                        NewTask = RootNodeFrameCheck.Nodes(TaskString)
                        If NewTask Is Nothing Then
                            NewTask = RootNodeFrameCheck.Nodes.Add(TaskString, ResultString, Colour, Colour)
                            ' The Tag joins schedule type, UID and status with "_", for example
                            ' "follower_42_running". tvwStatus_DragOver tests its first eight
                            ' characters for "follower". The Tag is set only when the node is
                            ' created, so later status changes do not update it.
                            NewTask.Tag = Task.schedule_type + "_" + Task.task_UID.Value.ToString + "_" + Task.task_status
                            ' The empty "dummy_" child gives the node an expand glyph before any
                            ' results are loaded. AddResultNodes removes it.
                            NewTask.Nodes.Add("dummy_" + TaskString, "")
                            NewTask.Collapse()
                            DoneChangeForRefresh = True
                        End If

                        ' MainState first
                        If ActionValuePresent Or Task.task_status = "new" Then
                            Colour = "pending"
                        ElseIf Task.schedule_type = "follower" And Task.task_status = "running" Then
                            Colour = "follower"
                        Else
                            Colour = Task.task_status
                        End If

                        ' Change ImageStatus if different
                        If NewTask.ImageKey <> Colour Then
                            NewTask.ImageKey = Colour
                            NewTask.SelectedImageKey = Colour
                            DoneChangeForRefresh = True
                        End If

                        ' A task whose children were all removed gets the placeholder back. This
                        ' keeps the task expandable and meets the precondition of AddResultNodes.
                        If NewTask.GetNodeCount(False) = 0 Then
                            NewTask.Nodes.Add("dummy_" + TaskString, "")
                            NewTask.Collapse()
                        End If


                        ' Check for progress
                        If NewTask.IsExpanded And Task.task_status = "running" Then
                            ' Only expanded running tasks get new result children on each tick;
                            ' collapsed or finished tasks are not read here.
                            AddResultNodes(NewTask)
                        End If
                        StatusDaemonFull.Remove(TaskString)
                    End If
                Next
            End Using

            'Examine the redundant or irrelevant Daemon Objects in the current Frame
            For Each supple As TreeNode In StatusDaemonFull.Values
                ' The nodes left over are for tasks that were deleted, are in an unlisted status,
                ' or failed the filter.
                supple.Remove()
                DoneChangeForRefresh = True
            Next ' supple

            ' Update the result listview if required.
            Dim results As DaemonResultTable
            Dim result_string() As String
            Dim res_num As Long

            ' Refresh only if a task is selected
            If Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 4) = "task" And Not tvwStatus.SelectedNode.IsExpanded Then
                ' Display Progress
                Using DBConnect2 = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    results = New MascotLib.DaemonResultTable(DBConnect2)
                    result_string = Split(tvwStatus.SelectedNode.Name, "_")
                    res_num = results.LoadResultsForTask(result_string(1))
                    If lvwStatus.Items.Count <> res_num Then
                        tvwStatus_AfterSelect(tvwStatus, New TreeViewEventArgs(tvwStatus.SelectedNode))
                    End If
                    results = Nothing
                End Using
            ElseIf Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 6) = "result" Then
                ' If the task is running then re-load the results listview
                If tvwStatus.SelectedNode.Parent.SelectedImageKey = "running" And tvwStatus.SelectedNode Is tvwStatus.SelectedNode.Parent.LastNode Or DoneChangeForRefresh Then
                    tvwStatus_AfterSelect(tvwStatus, New TreeViewEventArgs(tvwStatus.SelectedNode))
                End If
            ElseIf (Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 4) = "root" And DoneChangeForRefresh) Or (Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 4) = "task" And lvwStatus.Items.Count <> tvwStatus.SelectedNode.GetNodeCount(False)) Then

                tvwStatus_AfterSelect(tvwStatus, New TreeViewEventArgs(tvwStatus.SelectedNode))
            End If

            If Microsoft.VisualBasic.Left(tvwStatus.SelectedNode.Name, 4) = "task" Then
                ' The selected task's image key, which reflects the state shown, decides which
                ' buttons are enabled.
                EnableButtons4Task(tvwStatus.SelectedNode.ImageKey)
            End If

            Dim sLogString As String
            ' Lines appended to the event log stream since the last tick are read to the end and
            ' passed one by one to ReadEventLogLine.
            Do While Not m_Log.EndOfStream
                sLogString = m_Log.ReadLine
                ReadEventLogLine(sLogString)
            Loop

            Me.Cursor = savedCursor

            ' The service check is skipped when the -debug argument is set or the GUI is exiting.
            ' If the blip fails, the user may decline; otherwise the service is stopped, started
            ' again after 5 seconds, and given another 5 seconds. These waits run inside this
            ' handler.
            If Not IsCmdArgSet(CmdArgs, "-debug") And Not ExitGUI Then
                ' Call the service "blip" function. We supress mail sending here, as reports are not generated
                ' by daemon blip requests
                Using helper As New MascotServiceHelper
                    If Not helper.BlipService(True) Then
                        If MsgBox("Mascot Daemon engine has stopped unexpectedly. Try to start it?", vbYesNo, "Mascot Daemon") = vbNo Then
                            Exit Sub
                        End If
                        ' Blip failed, the service has stopped. Try to restart it.
                        helper.StopMascotDaemonService(True)
                        Threading.Thread.Sleep(5000)
                        If Not helper.StartMascotDaemonService(True) Then
                            MsgBox("Mascot Daemon engine failed to start.", vbOKOnly, "Mascot Daemon")
                            Exit Sub
                        End If
                        Threading.Thread.Sleep(5000)
                    End If
                End Using
            End If

        Catch
        Finally
            Me.Cursor = savedCursor
            Interlocked.Exchange(m_iInStatusRefresh, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure a default parameter set exists. Depending on Utilities.g_bparametersFromFile, it
    ''' is either default.par in the "parameters" folder under the app data path or a row labelled
    ''' "default" in the parameters table.
    ''' </summary>
    Private Sub ConfirmParameterDefaultsExist()
        If Utilities.g_bparametersFromFile Then
            ' Need a file to exist
            Dim sParametersFilePath = Path.Combine(Daemon.myAppDataPath, "parameters", "default.par")
            If File.Exists(sParametersFilePath) And DaemonHelpers.ShouldUpdateDefaultParFile(sParametersFilePath, Daemon.myAppDataPath) Then
                ' data should be used from the file - do nothing
            End If
            ' An existing file is left as it is. The file is created only when absent, as UTF-8,
            ' with one KEY=value line per setting. The values largely match those of the database
            ' row built below.
            If Not File.Exists(sParametersFilePath) Then
                Using outputFile As New StreamWriter(Path.Combine(Daemon.myAppDataPath, "parameters", "default.par"), False, System.Text.Encoding.UTF8)
                    outputFile.WriteLine("COM=<taskname> (<parameters>), submitted from Daemon on <localhost>")
                    outputFile.WriteLine("SEG=")
                    outputFile.WriteLine("TOL=0.6")
                    outputFile.WriteLine("TOLU=Da")
                    outputFile.WriteLine("ITOL=0.6")
                    outputFile.WriteLine("ITOLU=Da")
                    outputFile.WriteLine("PFA=1")
                    outputFile.WriteLine("DB=SwissProt")
                    outputFile.WriteLine("MODS=")
                    outputFile.WriteLine("MASS=Monoisotopic")
                    outputFile.WriteLine("CLE=Trypsin")
                    outputFile.WriteLine("SEARCH=MIS")
                    outputFile.WriteLine("USERNAME=<mascot_user_full_name>")
                    outputFile.WriteLine("USEREMAIL=<mascot_user_email>")
                    outputFile.WriteLine("CHARGE=2+ and 3+")
                    outputFile.WriteLine("REPORT=0")
                    outputFile.WriteLine("FORMAT=Mascot generic")
                    outputFile.WriteLine("IT_MODS=Oxidation (M)")
                    outputFile.WriteLine("TAXONOMY=All entries")
                    outputFile.WriteLine("INSTRUMENT=Default")
                    outputFile.WriteLine("TARGET_FDR_PERCENT=1")
                    outputFile.WriteLine("DECOY=1")
                End Using
            End If
        Else
            Using DbConnect = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim parametersTable = New MascotLib.DaemonParamsTable(DbConnect)

                Dim defaultParameters As MascotLib.DaemonParamsRow = Nothing
                ' If the lookup fails, the error is shown and defaultParameters stays Nothing, so
                ' a new default row is added below.
                Try
                    defaultParameters = parametersTable.GetParameterSetWithLabel("default")
                Catch ex As Exception
                    MsgBox(String.Format("Failed to to get default parameter set: {0}", ex.Message), vbOKOnly, "Mascot Daemon")
                End Try

                ' If they exist, check to see if one needs updating.
                If Not defaultParameters Is Nothing Then
                    ' When ShouldUpdateDefaultDefaultRow returns True, the row found is set aside
                    ' and a freshly built default row is added through TryToAddNew.
                    If DaemonHelpers.ShouldUpdateDefaultDefaultRow(parametersTable, defaultParameters, Daemon.myAppDataPath) Then
                        defaultParameters = Nothing
                    End If
                End If

                ' If there aren't any default parameters, make some up
                If defaultParameters Is Nothing Then
                    defaultParameters = New MascotLib.DaemonParamsRow
                    With defaultParameters
                        .parameter_set_label = "default"
                        .COM = "<taskname> (<parameters>), submitted from Daemon on <localhost>"
                        .TOL = 0.6
                        .TOLU = "Da"
                        .ITOL = 0.6
                        .ITOLU = "Da"
                        .PFA = 1
                        .DB = "SwissProt"
                        .MASS = "Monoisotopic"
                        .CLE = "Trypsin"
                        .SEARCH = "MIS"
                        .USERNAME = "<mascot_user_full_name>"
                        .USEREMAIL = "<mascot_user_email>"
                        .CHARGE = "2+ and 3+"
                        .REPORT = 0
                        .FORMAT = "Mascot generic"
                        .IT_MODS = "Oxidation (M)"
                        .TAXONOMY = "All entries"
                        .INSTRUMENT = "Default"
                        .TARGET_FDR_PERCENT = "1"
                        .DECOY = "1"
                        ' Stamped with the local time at which the row is built.
                        .last_modified = Now()
                    End With ' defaultParameters
                    TryToAddNew(parametersTable, defaultParameters)
                End If

            End Using
        End If
    End Sub

    ''' <summary>
    ''' Sets the form's F1 help to an introduction topic and gives each of the first four tabs its
    ''' own topic. The tab indexes are fixed: 0 status, 1 event log, 2 task editor, 3 parameter
    ''' editor.
    ''' </summary>
    Private Sub HelpContext()
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpKeyword(Me, "Documents/Introduction.htm")
        Me.HelpProvider1.SetHelpNavigator(tabMain.TabPages(0), HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpKeyword(tabMain.TabPages(0), "Documents/Reference/Status_Tab.htm")
        Me.HelpProvider1.SetHelpNavigator(tabMain.TabPages(1), HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpKeyword(tabMain.TabPages(1), "Documents/Reference/Event_Log_Tab.htm")
        Me.HelpProvider1.SetHelpNavigator(tabMain.TabPages(2), HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpKeyword(tabMain.TabPages(2), "Documents/Reference/Task_Editor_Tab.htm")
        Me.HelpProvider1.SetHelpNavigator(tabMain.TabPages(3), HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpKeyword(tabMain.TabPages(3), "Documents/Reference/Parameter_Editor_Tab.htm")
    End Sub

    ''' <summary>
    ''' Cleans txtTaskLabel in place and returns True in every case.
    ''' </summary>
    Private Function ValidateTaskLabel() As Boolean
        ' Replace control characters, commas, underscores and characters not allowed in file names by " "
        Dim ch(), bad_ch As Char
        Dim i As Short
        Dim label_string As String
        Dim label_len As Short

        ch = Path.GetInvalidFileNameChars()
        label_string = txtTaskLabel.Text

        label_len = Len(label_string)
        ' Mid$ positions start at 1. Character codes below 32, code 44 (comma) and code 95
        ' (underscore) become spaces; for example, "a_b,c" becomes "a b c".
        For i = 1 To label_len
            If AscW(Mid$(label_string, i, 1)) < 32 Then Mid$(label_string, i, 1) = " "
            If AscW(Mid$(label_string, i, 1)) = 44 Then Mid$(label_string, i, 1) = " "
            If AscW(Mid$(label_string, i, 1)) = 95 Then Mid$(label_string, i, 1) = " "
        Next
        ' Every occurrence of each invalid file name character is replaced, because the label
        ' becomes part of the peak list folder name "<UID> <label>".
        For Each bad_ch In ch
            i = InStr(label_string, CStr(bad_ch))
            While i > 0
                Mid$(label_string, i, 1) = " "
                i = InStr(label_string, CStr(bad_ch))
            End While
        Next
        ' Trim removes spaces left at either end; for example, "_run_" becomes " run " and then
        ' "run".
        txtTaskLabel.Text = Trim(label_string)

        Return True
    End Function

    ''' <summary>
    ''' Only nodes whose name starts with "resu", that is result nodes, can be dragged, and only as
    ''' a copy. indrag stays True for the whole DoDragDrop call, which returns when the drag ends,
    ''' so StatusRefresh skips while it runs.
    ''' </summary>
    Private Sub tvwStatus_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwStatus.ItemDrag

        ' only allows dragging of files
        If e.Item.GetType Is GetType(System.Windows.Forms.TreeNode) Then
            Dim thisNode As TreeNode = DirectCast(e.Item, TreeNode)
            If thisNode.Name.Substring(0, 4).ToLower = "resu" Then
                indrag = True
                Me.DoDragDrop(e.Item, DragDropEffects.Copy)
                indrag = False
            End If
        End If
    End Sub

    Private Sub tvwStatus_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwStatus.DragOver

        ' See if we need to scroll (use a 20 pixel margin)
        Dim p As Point = tvwStatus.PointToClient(Cursor.Position)
        ' When the cursor is within 20 pixels of the bottom or top edge, a scroll message is sent
        ' to the tree so that hidden targets come into view. The third argument differs between
        ' the two edges.
        If p.Y > tvwStatus.Height - 20 Then
            SendMessage(tvwStatus.Handle, &H115, 1, 1)
        ElseIf p.Y < 20 Then
            SendMessage(tvwStatus.Handle, &H115, 0, 1)
        End If

        ' The default is no drop; only the checks below can allow a copy.
        e.Effect = DragDropEffects.None

        ' check it is a node on the tree being dragged
        Dim dragNode As System.Windows.Forms.TreeNode
        ' GetData returns Nothing when the dragged data is not a TreeNode, for example files
        ' dragged in from outside.
        dragNode = e.Data.GetData("System.Windows.Forms.TreeNode", True)

        If dragNode Is Nothing Then Exit Sub

        ' get the object under the cursor
        Dim targetPoint As Point = DirectCast(sender, TreeView).PointToClient(New Point(e.X, e.Y))

        Dim targetNode As TreeNode = DirectCast(sender, TreeView).GetNodeAt(targetPoint)

        ' A drop is accepted only when the node comes from this same tree and lands on a task
        ' whose Tag, set when StatusRefresh created it, starts with "follower".
        If dragNode.TreeView Is tvwStatus And Not targetNode Is Nothing Then
            If Not targetNode.Tag Is Nothing AndAlso targetNode.Tag.ToString.Substring(0, 8).ToLower = "follower" Then  'drop to a Follower task
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub

End Class
