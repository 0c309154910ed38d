' Lets the user edit the four external commands run before and after a task and before and after a
' search, each with a Wait flag and a Halt flag. On load, each combo box is filled with the
' current command, a no-process entry and every distinct command already stored in the daemon task
' table. The checkboxes are then set from the shared flag variables. OK writes the chosen text and
' both flags back to those same shared variables and calls SetTaskExternalTellTale with whether
' any command is set; Cancel only closes. Each Halt box is enabled only while its Wait box is
' checked.
Imports MascotDataAccess

Friend Class frmActions
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Halt is disabled first and re-enabled only on Checked, so both Unchecked and Indeterminate
    ''' leave it disabled. The other three Wait handlers apply the same rule to their own Halt box.
    ''' </summary>
    Private Sub chkActionsPostSearchWait_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActionsPostSearchWait.CheckStateChanged
		chkActionsPostSearchHalt.Enabled = False
		If chkActionsPostSearchWait.CheckState = System.Windows.Forms.CheckState.Checked Then chkActionsPostSearchHalt.Enabled = True
	End Sub
    Private Sub chkActionsPostTaskWait_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActionsPostTaskWait.CheckStateChanged
		chkActionsPostTaskHalt.Enabled = False
		If chkActionsPostTaskWait.CheckState = System.Windows.Forms.CheckState.Checked Then chkActionsPostTaskHalt.Enabled = True
	End Sub
    Private Sub chkActionsPreSearchWait_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActionsPreSearchWait.CheckStateChanged
		chkActionsPreSearchHalt.Enabled = False
		If chkActionsPreSearchWait.CheckState = System.Windows.Forms.CheckState.Checked Then chkActionsPreSearchHalt.Enabled = True
	End Sub
    Private Sub chkActionsPreTaskWait_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActionsPreTaskWait.CheckStateChanged
		chkActionsPreTaskHalt.Enabled = False
		If chkActionsPreTaskWait.CheckState = System.Windows.Forms.CheckState.Checked Then chkActionsPreTaskHalt.Enabled = True
	End Sub
    ''' <summary>
    ''' Closes without writing any shared command or flag variable, so the values in force when the
    ''' dialog opened stay unchanged.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click


        ' Text typed by the user is used when no list entry is selected; otherwise the selected
        ' item is used. The result is trimmed, and the no-process entry becomes an empty string,
        ' so " run.bat " is stored as "run.bat" and the no-process entry as "".
        If cboActionsPreTask.SelectedIndex = -1 Then
            PreTaskCommand = cboActionsPreTask.Text
        Else
            PreTaskCommand = cboActionsPreTask.SelectedItem.ToString
        End If
        PreTaskCommand = Trim(PreTaskCommand)
        If (PreTaskCommand = "--- No external process ---") Then PreTaskCommand = ""
        ' The box is briefly enabled, its state is read, and its Enabled value is then put back. A
        ' Halt box that stayed checked but was disabled because Wait was cleared therefore still
        ' saves as True.
        Dim lEnabled As Boolean = chkActionsPreTaskWait.Enabled
        If Not lEnabled Then
            chkActionsPreTaskWait.Enabled = True
        End If
        PreTaskWait = (chkActionsPreTaskWait.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPreTaskWait.Enabled = lEnabled
        lEnabled = chkActionsPreTaskHalt.Enabled
        If Not lEnabled Then
            chkActionsPreTaskHalt.Enabled = True
        End If
        PreTaskHalt = (chkActionsPreTaskHalt.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPreTaskHalt.Enabled = lEnabled


        ' The same read, trim and no-process mapping, followed by the flag reads, for the
        ' pre-search box.
        If cboActionsPreSearch.SelectedIndex = -1 Then
            PreSearchCommand = cboActionsPreSearch.Text
        Else
            PreSearchCommand = cboActionsPreSearch.SelectedItem.ToString
        End If
        PreSearchCommand = Trim(PreSearchCommand)
        If (PreSearchCommand = "--- No external process ---") Then PreSearchCommand = ""
        lEnabled = chkActionsPreSearchWait.Enabled
        If Not lEnabled Then
            chkActionsPreSearchWait.Enabled = True
        End If
        PreSearchWait = (chkActionsPreSearchWait.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPreSearchWait.Enabled = lEnabled
        lEnabled = chkActionsPreSearchHalt.Enabled
        If Not lEnabled Then
            chkActionsPreSearchHalt.Enabled = True
        End If
        PreSearchHalt = (chkActionsPreSearchHalt.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPreSearchHalt.Enabled = lEnabled


        ' The same steps for the post-search command and its two flags.
        If cboActionsPostSearch.SelectedIndex = -1 Then
            PostSearchCommand = cboActionsPostSearch.Text
        Else
            PostSearchCommand = cboActionsPostSearch.SelectedItem.ToString
        End If
        PostSearchCommand = Trim(PostSearchCommand)
        If (PostSearchCommand = "--- No external process ---") Then PostSearchCommand = ""
        lEnabled = chkActionsPostSearchWait.Enabled
        If Not lEnabled Then
            chkActionsPostSearchWait.Enabled = True
        End If
        PostSearchWait = (chkActionsPostSearchWait.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPostSearchWait.Enabled = lEnabled
        lEnabled = chkActionsPostSearchHalt.Enabled
        If Not lEnabled Then
            chkActionsPostSearchHalt.Enabled = True
        End If
        PostSearchHalt = (chkActionsPostSearchHalt.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPostSearchHalt.Enabled = lEnabled


        ' The same steps for the post-task command and its two flags.
        If cboActionsPostTask.SelectedIndex = -1 Then
            PostTaskCommand = cboActionsPostTask.Text
        Else
            PostTaskCommand = cboActionsPostTask.SelectedItem.ToString
        End If
        PostTaskCommand = Trim(PostTaskCommand)
        If (PostTaskCommand = "--- No external process ---") Then PostTaskCommand = ""
        lEnabled = chkActionsPostTaskWait.Enabled
        If Not lEnabled Then
            chkActionsPostTaskWait.Enabled = True
        End If
        PostTaskWait = (chkActionsPostTaskWait.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPostTaskWait.Enabled = lEnabled
        lEnabled = chkActionsPostTaskHalt.Enabled
        If Not lEnabled Then
            chkActionsPostTaskHalt.Enabled = True
        End If
        PostTaskHalt = (chkActionsPostTaskHalt.CheckState <> System.Windows.Forms.CheckState.Unchecked)
        chkActionsPostTaskHalt.Enabled = lEnabled


        ' A non-empty string compares greater than "", so the call gets True as soon as any one of
        ' the four commands is set, and False only when all four are empty.
        If (PreTaskCommand > "") Or (PreSearchCommand > "") Or (PostSearchCommand > "") Or (PostTaskCommand > "") Then
            SetTaskExternalTellTale(True)
        Else
            SetTaskExternalTellTale(False)
        End If


        Me.Close()
    End Sub
    Private Sub frmActions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Mascot Daemon: External processes"
        HelpContext()

        ' Each of the four combo boxes is sent the same window message, with the same arguments,
        ' through its handle before its list is filled.
        Call SendMessageByNum(Me.cboActionsPreTask.Handle.ToInt32, 321, 2048, 0)
        Call SendMessageByNum(Me.cboActionsPreSearch.Handle.ToInt32, 321, 2048, 0)
        Call SendMessageByNum(Me.cboActionsPostSearch.Handle.ToInt32, 321, 2048, 0)
        Call SendMessageByNum(Me.cboActionsPostTask.Handle.ToInt32, 321, 2048, 0)


        ' One connection serves all four distinct-value queries and is disposed at End Using,
        ' before the checkboxes are set.
        Using lMascotDB As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim ltblDaemonTask As New MascotLib.DaemonTaskTable(lMascotDB)
            Dim lDistinctValues As DaemonDataFieldCollection
            Dim lIndex As Short
            Dim lDistinct As DaemonDataField = Nothing

            lDistinctValues = ltblDaemonTask.GetAllDistinctValues("pre_task_command")
            cboActionsPreTask.Items.Clear()
            ' Items go in this order: the current command if there is one, the no-process entry,
            ' then every distinct stored value. Index 0 is therefore the current command, or the
            ' no-process entry when none is set. For example, with "run.bat" current and stored
            ' values "a.bat" and "run.bat", the list reads run.bat, no-process, a.bat, run.bat.
            If (PreTaskCommand <> "") Then
                cboActionsPreTask.Items.Add(PreTaskCommand)
            End If

            cboActionsPreTask.Items.Add("--- No external process ---")
            For Each lDistinct In lDistinctValues.Values
                cboActionsPreTask.Items.Add(lDistinct.Value)
            Next lDistinct
            cboActionsPreTask.SelectedIndex = 0
            If (PreTaskCommand <> "") Then
                Dim lIndex2 As Short = -1
                ' The search takes the first item whose text equals the command, which is the one
                ' added at index 0, so the selection stays on that entry.
                For lIndex = 0 To cboActionsPreTask.Items.Count - 1
                    If (cboActionsPreTask.Items(lIndex).ToString = PreTaskCommand) Then
                        lIndex2 = lIndex
                        Exit For
                    End If
                Next lIndex
                If (lIndex2 > -1) Then
                    cboActionsPreTask.SelectedIndex = lIndex2
                End If
            End If


            ' The pre-search box is filled and selected in the same way from the
            ' pre_search_command column.
            lDistinctValues = ltblDaemonTask.GetAllDistinctValues("pre_search_command")
            cboActionsPreSearch.Items.Clear()
            If (PreSearchCommand <> "") Then
                cboActionsPreSearch.Items.Add(PreSearchCommand)
            End If

            cboActionsPreSearch.Items.Add("--- No external process ---")
            For Each lDistinct In lDistinctValues.Values
                cboActionsPreSearch.Items.Add(lDistinct.Value)
            Next lDistinct
            cboActionsPreSearch.SelectedIndex = 0
            If (PreSearchCommand <> "") Then
                Dim lIndex2 As Short = -1
                For lIndex = 0 To cboActionsPreSearch.Items.Count - 1
                    If (cboActionsPreSearch.Items(lIndex).ToString = PreSearchCommand) Then
                        lIndex2 = lIndex
                        Exit For
                    End If
                Next lIndex
                If (lIndex2 > -1) Then
                    cboActionsPreSearch.SelectedIndex = lIndex2
                End If
            End If


            ' The post-search box is filled and selected in the same way from the
            ' post_search_command column.
            lDistinctValues = ltblDaemonTask.GetAllDistinctValues("post_search_command")
            cboActionsPostSearch.Items.Clear()
            If (PostSearchCommand <> "") Then
                cboActionsPostSearch.Items.Add(PostSearchCommand)
            End If

            cboActionsPostSearch.Items.Add("--- No external process ---")
            For Each lDistinct In lDistinctValues.Values
                cboActionsPostSearch.Items.Add(lDistinct.Value)
            Next lDistinct
            cboActionsPostSearch.SelectedIndex = 0
            If (PostSearchCommand <> "") Then
                Dim lIndex2 As Short = -1
                For lIndex = 0 To cboActionsPostSearch.Items.Count - 1
                    If (cboActionsPostSearch.Items(lIndex).ToString = PostSearchCommand) Then
                        lIndex2 = lIndex
                        Exit For
                    End If
                Next lIndex
                If (lIndex2 > -1) Then
                    cboActionsPostSearch.SelectedIndex = lIndex2
                End If
            End If


            ' The post-task box is filled and selected in the same way from the post_task_command
            ' column.
            lDistinctValues = ltblDaemonTask.GetAllDistinctValues("post_task_command")
            cboActionsPostTask.Items.Clear()
            If (PostTaskCommand <> "") Then
                cboActionsPostTask.Items.Add(PostTaskCommand)
            End If

            cboActionsPostTask.Items.Add("--- No external process ---")
            For Each lDistinct In lDistinctValues.Values
                cboActionsPostTask.Items.Add(lDistinct.Value)
            Next lDistinct
            cboActionsPostTask.SelectedIndex = 0
            If (PostTaskCommand <> "") Then
                Dim lIndex2 As Short = -1
                For lIndex = 0 To cboActionsPostTask.Items.Count - 1
                    If (cboActionsPostTask.Items(lIndex).ToString = PostTaskCommand) Then
                        lIndex2 = lIndex
                        Exit For
                    End If
                Next lIndex
                If (lIndex2 > -1) Then
                    cboActionsPostTask.SelectedIndex = lIndex2
                End If
            End If
        End Using


        ' set display options
        If PreTaskHalt Then chkActionsPreTaskHalt.CheckState = System.Windows.Forms.CheckState.Checked
        If PreTaskWait Then chkActionsPreTaskWait.CheckState = System.Windows.Forms.CheckState.Checked
        ' The flags only ever switch boxes on here, so a False flag leaves the box in its designed
        ' state. The handler is called directly because assigning an unchanged CheckState raises
        ' no event, yet Halt's Enabled state must still follow Wait. Halt is set before Wait, so
        ' it keeps a True value even when it ends up disabled.
        chkActionsPreTaskWait_CheckStateChanged(chkActionsPreTaskWait, New System.EventArgs())

        If PreSearchHalt Then chkActionsPreSearchHalt.CheckState = System.Windows.Forms.CheckState.Checked
        If PreSearchWait Then chkActionsPreSearchWait.CheckState = System.Windows.Forms.CheckState.Checked
        ' The direct call makes sure the pre-search Halt box's Enabled state matches its Wait box,
        ' even when no event fired.
        chkActionsPreSearchWait_CheckStateChanged(chkActionsPreSearchWait, New System.EventArgs())

        If PostSearchHalt Then chkActionsPostSearchHalt.CheckState = System.Windows.Forms.CheckState.Checked
        If PostSearchWait Then chkActionsPostSearchWait.CheckState = System.Windows.Forms.CheckState.Checked
        chkActionsPostSearchWait_CheckStateChanged(chkActionsPostSearchWait, New System.EventArgs())

        If PostTaskHalt Then chkActionsPostTaskHalt.CheckState = System.Windows.Forms.CheckState.Checked
        If PostTaskWait Then chkActionsPostTaskWait.CheckState = System.Windows.Forms.CheckState.Checked
        ' The direct call does the same for the post-task pair, the last of the four.
        chkActionsPostTaskWait_CheckStateChanged(chkActionsPostTaskWait, New System.EventArgs())

        ' Pending window messages are processed before Load returns, after all four lists and
        ' eight checkboxes have been set.
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Registers a topic navigator and page keyword for this form with the main form's
    ''' HelpProvider, so help requested on this dialog opens the External Processes reference page.
    ''' </summary>
    Private Sub HelpContext()
        frmMain.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/External_Processes_Dialog.htm")
    End Sub

End Class
