' Fills the task-editing controls of the main form from a stored daemon task row, so that task can
' serve as the starting point for a new one. LoadTaskControls reads the row by UID over a
' short-lived database connection. For each combo box it searches the items for the stored value,
' selecting the match or falling back to a fixed index, usually with a warning box. For a filter
' other than none or Distiller it decodes the stored filter fields and passes them to
' GetGenericValues, which copies argument values into the utility XML node held by the shared
' oUtilXmlAccess. It also reloads the file list, the schedule option, the label, the parameter set
' and the pre and post command fields that other form code reads.
Imports System.Data.Odbc
Imports MascotDataAccess
Imports System.Xml
Imports System.IO
Imports System.Net

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Radio button checked when the loaded task's schedule_type is "after".
    ''' </summary>
    Public WithEvents optTaskSched_after As System.Windows.Forms.RadioButton

    '-------------------------------------------------------------------------------
    'Populates the controls used to specify the task
    Private Sub LoadTaskControls(ByRef UID As Integer)
        ' The row is fetched inside the Using block, but its fields are read only after that
        ' connection has been disposed.
        Dim moDaemonTaskTable As MascotLib.DaemonTaskTable
        Dim moDaemonTaskRow As MascotLib.DaemonTaskRow

        Using cn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            moDaemonTaskTable = New MascotLib.DaemonTaskTable(cn)
            moDaemonTaskRow = moDaemonTaskTable.GetTask(UID)
        End Using

        Dim o As Short
        Dim j As Short
        Dim s As String
        Dim oComboItem As ComboItemDataStr

        With moDaemonTaskRow

            'If the user can submit a us
            If cboTaskOwner.Enabled Then

                ' Only runs when the owner combo is enabled and the row has a stored user id.
                ' spoofable is indexed by the same position as the combo items, and user_id is
                ' compared as a string: a stored "5" matches an entry whose user_id is 5. If
                ' nothing matches, a warning is shown and the current owner selection is left
                ' unchanged.
                If .mascot_user_id IsNot Nothing Then

                    'Has this one been set before?
                    o = -1
                    For j = 0 To cboTaskOwner.Items.Count - 1
                        If spoofable(j).user_id.ToString = .mascot_user_id Then
                            o = j
                            Exit For
                        End If
                    Next
                    If o = -1 Then
                        MsgBox("Warning: not authorised to submit a task using the previous Mascot user ID: " & .mascot_user_id, MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Else
                        cboTaskOwner.SelectedIndex = o
                    End If

                End If

            End If

            'Has the filter been set before?
            o = -1
            ' A null filter becomes "--- None ---". The match is made against each item's
            ' ItemData, not its display text, and a missing filter falls back to item 0.
            s = MascotLib.Utilities.GetFieldOrDefault(.import_filter, "--- None ---")
            For j = 0 To cboTaskFilter.Items.Count - 1
                oComboItem = CType(cboTaskFilter.Items(j), ComboItemDataStr)
                If (oComboItem.ItemData = s) Then
                    o = j
                    Exit For
                End If
            Next
            If o = -1 Then
                MsgBox("Warning: specified raw data filter (" & s & ") not available", MsgBoxStyle.OkOnly, "Mascot Daemon")
                cboTaskFilter.SelectedIndex = 0
            Else
                cboTaskFilter.SelectedIndex = o
            End If

            'Load extra info for the selected filter, when it is one of the ones we can cope with internally
            oComboItem = CType(cboTaskFilter.Items(cboTaskFilter.SelectedIndex), ComboItemDataStr)
            ' The branch uses the item that is actually selected, so after a fallback it is item
            ' 0's ItemData that decides which options get loaded.
            Select Case oComboItem.ItemData
                Case "--- None ---"
                    'Do nothing
                Case "Mascot Distiller"
                    ' Distiller options are kept as one string in TaskOptionsDistiller and are not
                    ' parsed here.
                    TaskOptionsDistiller = MascotLib.Utilities.GetFieldOrDefault(.filter_options, "")
                Case Else
                    'Jump into Dispatch Utility processing
                    'First we have to fix XML entities in .filter_fields
                    Dim vstr_fields As String = MascotLib.Utilities.GetFieldOrDefault(.filter_fields, "")
                    ' Entities such as &lt; are decoded back into markup so GetGenericValues
                    ' receives parseable XML. An empty string is passed through unchanged.
                    If vstr_fields <> "" Then vstr_fields = Net.WebUtility.HtmlDecode(vstr_fields)
                    GetGenericValues(oComboItem.ItemData, vstr_fields)
            End Select


            'Has the START AFTER task been set before?
            If .schedule_type = "after" Then
                ' Only a task scheduled "after" another has a start_after value to restore.
                o = -1
                s = MascotLib.Utilities.GetFieldOrDefault(.start_after, "")
                For j = 0 To cboTaskStartAfter.Items.Count - 1
                    If cboTaskStartAfter.Items(j).ToString = s Then
                        o = j
                        Exit For
                    End If
                Next
                If o = -1 Then
                    MsgBox("Warning: Task originally set to start on completion of " & s & ", but this is no longer running.", MsgBoxStyle.OkOnly, "Mascot Daemon")
                    cboTaskStartAfter.SelectedIndex = 0
                    ' Changing the row's schedule_type to "now" makes the schedule option below
                    ' select "now" and lets the file list load under that schedule.
                    .schedule_type = "now"
                Else
                    cboTaskStartAfter.SelectedIndex = o
                End If
            End If

            'Has the follow up interval been set before?
            o = -1
            ' A null interval defaults to "days" and is matched on item text.
            s = MascotLib.Utilities.GetFieldOrDefault(.fu_interval, "days")
            For j = 0 To cboTaskFUInterval.Items.Count - 1
                If cboTaskFUInterval.Items(j).ToString = s Then
                    o = j
                    Exit For
                End If
            Next
            If o = -1 Then
                MsgBox("Warning: invalid value (" & s & ") for follow up interval", MsgBoxStyle.OkOnly, "Mascot Daemon")
                cboTaskFUInterval.SelectedIndex = 0
            Else
                cboTaskFUInterval.SelectedIndex = o
            End If

            'Has the follow up time been set before?
            o = -1
            ' The default 1, or the stored number, is converted to a String when assigned to s, so
            ' it is compared with item text such as "1".
            s = MascotLib.Utilities.GetFieldOrDefault(.fu_number, 1)
            For j = 0 To cboTaskFUNumber.Items.Count - 1
                If cboTaskFUNumber.Items(j).ToString = s Then
                    o = j
                    Exit For
                End If
            Next
            If o = -1 Then
                MsgBox("Warning: invalid value (" & s & ") for follow up number", MsgBoxStyle.OkOnly, "Mascot Daemon")
                cboTaskFUNumber.SelectedIndex = 0
            Else
                cboTaskFUNumber.SelectedIndex = o
            End If

            'Has the follow up task been set before?
            o = -1
            ' An empty follow-up task maps to the "--- None ---" item.
            If MascotLib.Utilities.GetFieldOrDefault(.fu_task, "") = "" Then
                s = "--- None ---"
            Else
                s = .fu_task
            End If
            For j = 0 To cboTaskFUTask.Items.Count - 1
                If cboTaskFUTask.Items(j).ToString = s Then
                    o = j
                    Exit For
                End If
            Next
            If o = -1 Then
                ' The warning appears only when follow-up is switched on (follow_up > 0).
                ' Otherwise the fallback to index 0 happens silently.
                If MascotLib.Utilities.GetFieldOrDefault(.follow_up, CShort(0)) > 0 Then
                    MsgBox("Warning: Task " & s & " is not an active task", MsgBoxStyle.OkOnly, "Mascot Daemon")
                End If

                cboTaskFUTask.SelectedIndex = 0
            Else
                cboTaskFUTask.SelectedIndex = o
            End If

            'Have follow up instructions been set before?
            cboTaskFU.SelectedIndex = MascotLib.Utilities.GetFieldOrDefault(.follow_up, CShort(0))

            ' Each checkbox mirrors a boolean field, and a null field counts as unchecked.
            If MascotLib.Utilities.GetFieldOrDefault(.fu_discard, False) Then
                chkTaskFUDiscard.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskFUDiscard.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If MascotLib.Utilities.GetFieldOrDefault(.fu_move, False) Then
                chkTaskFUMove.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskFUMove.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If MascotLib.Utilities.GetFieldOrDefault(.fu_repeat, False) Then
                chkTaskFURepeat.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskFURepeat.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If MascotLib.Utilities.GetFieldOrDefault(.new_files_only, False) Then
                chkTaskNewOnly.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskNewOnly.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If MascotLib.Utilities.GetFieldOrDefault(.sub_directories, False) Then
                chkTaskSubDir.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskSubDir.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If MascotLib.Utilities.GetFieldOrDefault(.merge_data_files, False) Then
                chkTaskMergeFiles.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkTaskMergeFiles.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            'Has the search priority been set before?
            o = -1
            ' The priority defaults to 0 and is compared as text. An unmatched value falls back to
            ' index 20, not 0.
            s = MascotLib.Utilities.GetFieldOrDefault(.search_priority, 0S)
            For j = 0 To cboTaskSearchPriority.Items.Count - 1
                If cboTaskSearchPriority.Items(j).ToString = s Then
                    o = j
                    Exit For
                End If
            Next
            If o = -1 Then
                MsgBox("Warning: invalid value (" & s & ") for search priority", MsgBoxStyle.OkOnly, "Mascot Daemon")
                cboTaskSearchPriority.SelectedIndex = 20
            Else
                cboTaskSearchPriority.SelectedIndex = o
            End If

            ' When monitor_directory is Nothing, txtTaskPath keeps whatever text it already had.
            If Not (.monitor_directory Is Nothing) Then
                txtTaskPath.Text = MascotLib.Utilities.GetLocalName(.monitor_directory)
            End If

            TaskDateTimePicker.Value = .start_time.Value

            ' Files are listed only for the "now", "timed" and "after" schedules. Monitor and
            ' follower tasks leave the list empty.
            lstTaskFiles.Items.Clear()
            If .schedule_type = "now" Or .schedule_type = "timed" Or .schedule_type = "after" Then

                Dim x As String
                Using cn2 As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim moDaemonFileTable As New MascotLib.DaemonFileTable(cn2, UID)
                    ' The sort is set before Reload, so rows arrive in file_number order.
                    moDaemonFileTable.SortString = "file_number"
                    moDaemonFileTable.Reload()
                    For Each row As MascotLib.DaemonFileRow In moDaemonFileTable

                        ' With merging on, the generated merge file is skipped. It is recognised
                        ' by its last 23 characters matching "mascot_daemon_merge.mgf", ignoring
                        ' case.
                        If MascotLib.Utilities.GetFieldOrDefault(.merge_data_files, False) And LCase(Strings.Right(row.file_name, 23)) = "mascot_daemon_merge.mgf" Then
                            'We do not want to put the merge file in the listbox.
                        Else
                            ' Rows with sample_number above 1 are skipped, so a multi-sample file
                            ' is listed once, through its sample 0, 1 or null row.
                            If MascotLib.Utilities.GetFieldOrDefault(row.sample_number, 0) > 1 Then
                                Continue For
                            End If
                            x = MascotLib.Utilities.GetLocalName(row.file_name)
                            lstTaskFiles.Items.Add(x)
                        End If

                    Next row
                End Using
            End If


            ' A schedule_type not listed here leaves every schedule option unchanged.
            Select Case .schedule_type
                Case "now"
                    optTaskSched_now.Checked = True
                Case "monitor"
                    optTaskSched_monitor.Checked = True
                Case "timed"
                    optTaskSched_timed.Checked = True
                Case "after"
                    optTaskSched_after.Checked = True
                Case "follower"
                    optTaskSched_follower.Checked = True
            End Select

            ' A null score shows as 0.
            txtTaskFUScore.Text = MascotLib.Utilities.GetFieldOrDefault(.fu_score, 0)

            ' This is an ordinal string comparison. An empty, Nothing or single-space label gives
            ' "Copy of Untitled".
            If .task_label > " " Then
                txtTaskLabel.Text = "Copy of " & .task_label
            Else
                txtTaskLabel.Text = "Copy of Untitled"
            End If

            ' With no parameter set, the default is either the default.par path under the app data
            ' folder (file mode) or the name "default".
            If .parameter_set Is Nothing Then
                If MascotLib.Utilities.g_bparametersFromFile Then
                    txtTaskParam.Text = Path.Combine(myAppDataPath, "parameters", "default.par")
                Else
                    txtTaskParam.Text = "default"
                End If
            Else
                If MascotLib.Utilities.g_bparametersFromFile Then
                    txtTaskParam.Text = MascotLib.Utilities.GetLocalName(.parameter_set)
                Else
                    txtTaskParam.Text = .parameter_set
                End If
            End If

            ' A null wildcard defaults to "*.*", which matches every file name.
            txtTaskWild.Text = MascotLib.Utilities.GetFieldOrDefault(.monitor_filename, "*.*")

            ' A non-empty ExportFields string switches the export tell-tale on.
            ExportFields = MascotLib.Utilities.GetFieldOrDefault(.export_fields, "")
            If ExportFields > "" Then
                SetTaskExportTellTale(True)
            Else
                SetTaskExportTellTale(False)
            End If
            ' The command, wait and halt values go into form-level fields rather than controls.
            ' The external tell-tale is lit if any of the four commands is non-empty.
            PreTaskCommand = MascotLib.Utilities.GetFieldOrDefault(.pre_task_command, "")
            PreTaskWait = MascotLib.Utilities.GetFieldOrDefault(.pre_task_wait, False)
            PreTaskHalt = MascotLib.Utilities.GetFieldOrDefault(.pre_task_halt, False)
            PreSearchCommand = MascotLib.Utilities.GetFieldOrDefault(.pre_search_command, "")
            PreSearchWait = MascotLib.Utilities.GetFieldOrDefault(.pre_search_wait, False)
            PreSearchHalt = MascotLib.Utilities.GetFieldOrDefault(.pre_search_halt, False)
            PostSearchCommand = MascotLib.Utilities.GetFieldOrDefault(.post_search_command, "")
            PostSearchWait = MascotLib.Utilities.GetFieldOrDefault(.post_search_wait, False)
            PostSearchHalt = MascotLib.Utilities.GetFieldOrDefault(.post_search_halt, False)
            PostTaskCommand = MascotLib.Utilities.GetFieldOrDefault(.post_task_command, "")
            PostTaskWait = MascotLib.Utilities.GetFieldOrDefault(.post_task_wait, False)
            PostTaskHalt = MascotLib.Utilities.GetFieldOrDefault(.post_task_halt, False)
            If PreTaskCommand > "" Or PreSearchCommand > "" Or PostSearchCommand > "" Or PostTaskCommand > "" Then
                SetTaskExternalTellTale(True)
            Else
                SetTaskExternalTellTale(False)
            End If

        End With

    End Sub
    '-------------------------------------------------------------------------------
    'Update relevant params in the xml according to what is in the node and the schema
    Private Sub GetGenericValues(ByVal sUtility As String, ByRef sXML As String)

        ' The namespace manager resolves the ddiu prefix used in every XPath below.
        Dim oTasksNS As XmlNamespaceManager = oUtilXmlAccess.GetNameSpace
        ' oNode is the live node in the shared document. It is edited in place and written back at
        ' the end.
        Dim oNode As Object = oUtilXmlAccess.GetUtilityNode(sUtility)       'This is an XmlNode

        'Now set the real defaults from the xml in the daemon table.
        Dim oTaskUtilXmlAccess As Object = New MascotLib.UtilXmlAccess(System.IO.Path.Combine(myAppDataPath, "daemon_di_utils.xml"), System.IO.Path.Combine(myAppDataPath, "daemon_di_utils_1.xsd"))
        ' A separate UtilXmlAccess is loaded from the same XML and schema files and its utility
        ' node is replaced by the task's XML. This lets the stored values be read without altering
        ' the shared document.
        oTaskUtilXmlAccess.SetUtilityOuterXML(sUtility, sXML)

        ' Iterating this node walks its child nodes.
        Dim oNodes As Object = oTaskUtilXmlAccess.GetUtilityNode(sUtility)
        Dim oTmpNode As XmlNode

        'Note we must write to our node, not write and replace but we have the disconnected problem.
        'We can only select a set of nodes with the same ns on one line.

        For Each oTmpNode In oNodes
            ' Only ddiu:argument children that carry an arg attribute are copied. Other children
            ' are ignored.
            If oTmpNode.Name = "ddiu:argument" Then
                Dim vstr_param As String = ""
                Dim vstr_value As String = ""
                If oTmpNode.Attributes("arg") IsNot Nothing Then

                    vstr_param = oTmpNode.Attributes.GetNamedItem("arg").Value
                    ' The value is the text of the argument's ddiu:value child.
                    vstr_value = oTmpNode.SelectSingleNode("ddiu:value", oTasksNS).InnerText

                    'Find the same param name in the real xml and set it.
                    If oNode.SelectSingleNode("ddiu:argument[@arg='" & vstr_param & "']", oTasksNS) IsNot Nothing Then
                        ' An argument is copied only if the shared node already has one with the
                        ' same arg name; stored arguments without a match are dropped. For
                        ' example, a stored arg "-o" with value "out" sets the text of the shared
                        ' node's -o value. The name is placed inside single quotes in the XPath.
                        oNode.SelectSingleNode("ddiu:argument[@arg='" & vstr_param & "']/ddiu:value", oTasksNS).InnerText = vstr_value
                    End If

                End If
            End If
        Next

        ' Storing the edited node back makes the task's argument values the current values for
        ' this utility in oUtilXmlAccess.
        oUtilXmlAccess.SetUtilityNode(sUtility, oNode)

    End Sub
End Class
