Option Strict Off
Option Explicit On

Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' Filters for the status tree: edits g_StatusTreeFilters ("--- Any ---" or empty lets every task
''' through). The lists offer the values the task table holds.
''' </summary>
Friend Class frmFilters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Item 0 of each list, and the value an unrestricted list saves.
    ''' </summary>
    Private Const sAny As String = "--- Any ---"
    Private chkActive As New CheckBox With {.Text = "Filter the task tree", .AutoSize = True}
    Private cboStatus As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private cboType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private txtName As New TextBox
    Private cboUser As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private cboComputer As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private txtParamSet As New TextBox
    Private cboFilter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private txtLow As New TextBox
    Private txtHigh As New TextBox
    ''' <summary>
    ''' Only OK's click writes the filters back. Both buttons close the dialog through their
    ''' DialogResult, so Cancel leaves g_StatusTreeFilters untouched.
    ''' </summary>
    Private WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "Mascot Daemon: Status filters"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim tbl As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        tbl.Controls.Add(chkActive)
        tbl.SetColumnSpan(chkActive, 2)
        ' Labels and inputs pair by index, and the two-column table puts each label left of its
        ' input. A new field must be added to both arrays at the same position.
        Dim sLabels() As String = {"Task status", "Task type", "Task name contains", "User", "Computer", "Parameter set contains", "Import filter", "Lowest task number", "Highest task number"}
        Dim inputs() As Control = {cboStatus, cboType, txtName, cboUser, cboComputer, txtParamSet, cboFilter, txtLow, txtHigh}
        For i As Integer = 0 To UBound(inputs)
            tbl.Controls.Add(New Label With {.Text = sLabels(i), .AutoSize = True, .Anchor = AnchorStyles.Left})
            inputs(i).Width = 200
            tbl.Controls.Add(inputs(i))
        Next
        ' OK and Cancel take the last row side by side.
        tbl.Controls.Add(cmdOK)
        tbl.Controls.Add(cmdCancel)
        Me.Controls.Add(tbl)

        ' Status and type lists are fixed, and the stored filter value is reselected when it is
        ' one of them.
        FillCombo(cboStatus, {"running", "paused", "new", "completed", "cancelled"}, g_StatusTreeFilters.task_status)
        FillCombo(cboType, {"now", "timed", "after", "monitor", "follower"}, g_StatusTreeFilters.task_type)
        ' User, computer and import filter lists come from the values the task table holds. One
        ' connection serves the three queries and is disposed after them.
        Using oConn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim oTasks As New DaemonTaskTable(oConn)
            FillCombo(cboUser, Distinct(oTasks, "user_name"), g_StatusTreeFilters.user)
            FillCombo(cboComputer, Distinct(oTasks, "computer_name"), g_StatusTreeFilters.computer)
            FillCombo(cboFilter, Distinct(oTasks, "import_filter"), g_StatusTreeFilters.import_filter)
        End Using
        With g_StatusTreeFilters
            chkActive.Checked = .active
            txtName.Text = .task_name
            txtParamSet.Text = .parameter_set
            txtLow.Text = .low_task_number
            txtHigh.Text = .high_task_number
        End With
    End Sub

    Private Function Distinct(ByVal oTasks As DaemonTaskTable, ByVal sColumn As String) As String()
        Dim values As New List(Of String)
        ' Null and empty values are skipped, so no blank entry appears beside "--- Any ---".
        For Each oField As DaemonDataField In oTasks.GetAllDistinctValues(sColumn).Values
            If oField.Value IsNot Nothing AndAlso CStr(oField.Value) <> "" Then values.Add(CStr(oField.Value))
        Next
        Return values.ToArray()
    End Function

    Private Sub FillCombo(ByVal cbo As ComboBox, ByVal values As String(), ByVal sCurrent As String)
        cbo.Items.Add(sAny)
        cbo.Items.AddRange(values)
        ' A stored Nothing selects "--- Any ---". A stored value no longer listed gives IndexOf
        ' -1, and Max turns that into 0. For example, a user gone from the task table shows as
        ' "--- Any ---", and pressing OK then saves that.
        cbo.SelectedIndex = Math.Max(0, cbo.Items.IndexOf(If(sCurrent, sAny)))
    End Sub

    ''' <summary>
    ''' Lists save their shown text, so an unrestricted choice is stored as "--- Any ---". Text
    ''' boxes, including the task-number bounds, are stored as typed, empty or not.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        With g_StatusTreeFilters
            .active = chkActive.Checked
            .task_status = cboStatus.Text
            .task_type = cboType.Text
            .task_name = txtName.Text
            .user = cboUser.Text
            .computer = cboComputer.Text
            .parameter_set = txtParamSet.Text
            .import_filter = cboFilter.Text
            .low_task_number = txtLow.Text
            .high_task_number = txtHigh.Text
        End With
    End Sub
End Class
