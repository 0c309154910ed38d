Imports matrix_science.mascot_daemon

Partial Class frmSampleMap
    Inherits System.Windows.Forms.Form

    Private Sub frmSampleMap_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'The list rowsList is only populated if the sender is frmMain,
        'otherwise this form was called either from frmOpenSampleMap.cmdOpen_Click, frmMain.cmdConfig_Click, or frmNewSampleMap.cmdLoadNew_Click
        Me.HelpContext()
        ' DoEvents lets the wait cursor appear before the grid is filled.
        Me.UseWaitCursor = True
        Application.DoEvents()
        SetupDataGridView()
        PopulateDataGridView()
        'Now populate quantitation combo box
        For i As Integer = 0 To frmMain.cboParamQUANTITATION.Items.Count - 1
            cboQuantMethod.Items.Add(frmMain.cboParamQUANTITATION.Items(i))
        Next i
        If cboQuantMethod.Items.Count = 0 Then
            MsgBox("Cannot proceed - no quantitation methods returned by Mascot Server", MsgBoxStyle.OkOnly, "Mascot Daemon")
            bMapDirty = CStr(False)
            Me.Close()
            Exit Sub
        End If
        cboQuantMethod.SelectedIndex = 0

        'populate contaminant database combo box
        cboContaminantDB.Items.Add("None")
        For Each itm As KeyValuePair(Of String, String) In frmMain.m_allDB
            cboContaminantDB.Items.Add(itm.Key)
        Next
        ' "None" is always item 0, so a new map starts with no contaminant database.
        cboContaminantDB.SelectedIndex = 0

        If loadMap Then
            'load settings from sample map if loading an existing one, then show defaults
            cboQuantMethod.SelectedItem = SmDt.ExtendedProperties.Item("QuantMethod")
            ' Matched by item text, so a stored name that is no longer in m_allDB leaves "None"
            ' selected.
            cboContaminantDB.SelectedItem = SmDt.ExtendedProperties.Item("ContaminantDB")
            dSigThreshPep = CDbl(SmDt.ExtendedProperties.Item("SigThreshPep"))
            dTargetFDR = CDbl(SmDt.ExtendedProperties.Item("TargetFDR"))
            bFDRType = CBool(SmDt.ExtendedProperties.Item("FDRType"))
            dOutlierSigLev = CDbl(SmDt.ExtendedProperties.Item("OutlierSigLev"))
            bOutputUnique = CBool(SmDt.ExtendedProperties.Item("OutputUnique"))
            ' Older maps may lack these keys. OutputAverage then defaults to False, and
            ' AveragePeptideSelection keeps the field's default value.
            If SmDt.ExtendedProperties.ContainsKey("OutputAverage") Then
                bOutputAvergeIntensity = CBool(SmDt.ExtendedProperties.Item("OutputAverage"))
            Else
                bOutputAvergeIntensity = False
            End If
            If SmDt.ExtendedProperties.ContainsKey("AveragePeptideSelection") Then
                ' The stored value is converted implicitly to the enum type.
                eTopNSelection = SmDt.ExtendedProperties.Item("AveragePeptideSelection")
            End If
        Else
            'if creating new map then set combo box to value of most recently selected quant method
            Dim sQuantMethod As String = getQuantMethodName()
            ' In VB a Nothing string compares as "", so both Nothing and empty stop the new map
            ' here.
            If sQuantMethod > "" Then
                cboQuantMethod.SelectedItem = sQuantMethod
            Else
                MsgBox("Cannot proceed - no quantitation method specified in parameter set (parameter set changed or deleted?)", MsgBoxStyle.OkOnly, "Mascot Daemon")
                bMapDirty = CStr(False)
                Me.Close()
                Exit Sub
            End If
            Dim taskIsPercolate As Boolean = GUIHelper.IsTaskPercolateSet(iTaskUid, strADOConnect, iOdbcDbEngine)
            ' Shown only for new maps, and only until the user dismisses it with the check box
            ' ticked.
            If taskIsPercolate = True And GUIHelper.IsMessageDismissed("percolate_quant_summary_warn", myAppDataPath) = False Then
                Dim infoDlg As New FrmDismissibleDialog
                infoDlg.Text = "Mascot Daemon"
                infoDlg.DisplayText = "Please note: Refinement with machine learning is not" & vbCrLf & "supported for quantitation summary generation in this" & vbCrLf & "version of Mascot Daemon"
                infoDlg.StartPosition = FormStartPosition.CenterScreen
                Dim infoDlgResult = infoDlg.ShowDialog
                ' The choice is recorded only when the dialog is closed with OK and the box is
                ' ticked.
                If infoDlgResult = DialogResult.OK And infoDlg.CheckBox1.Checked Then
                    'record this user response so that the message is not displayed again in future
                    GUIHelper.RecordDoNoShowAgain("percolate_quant_summary_warn", myAppDataPath)
                End If
            End If
        End If

        ' Index 0 and -1 (no match for a stored method) both count as no method chosen. Editing
        ' and both saves stay off until another method is picked.
        If cboQuantMethod.SelectedIndex < 1 Then
            MsgBox("Select the correct quantitation method before making any changes to the sample map.", MsgBoxStyle.OkOnly, "Mascot Daemon")
            searchDGV.Enabled = False
            cmdSaveQS.Enabled = False
            cmdSaveSM.Enabled = False
            cboContaminantDB.Enabled = False
        Else
            searchDGV.Enabled = True
            cmdSaveQS.Enabled = True
            cmdSaveSM.Enabled = True
            cboContaminantDB.Enabled = True
        End If

        Me.UseWaitCursor = False
        Application.DoEvents()

    End Sub

    Private Sub SetupDataGridView()
        ''This is called once per invocation of this form, at FormLoad
        With searchDGV.ColumnHeadersDefaultCellStyle
            .Font = New Font(searchDGV.Font, FontStyle.Bold)
            .WrapMode = DataGridViewTriState.False
        End With

        With searchDGV
            .Name = "searchDGV"
            .Location = New Point(8, 8)
            .Size = New Size(500, 250)
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            ' Copies cell text only, so pasted blocks line up with cells.
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersHeight = 30
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .GridColor = Color.Black
            .RowHeadersVisible = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = True
            .AllowUserToResizeRows = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .MultiSelect = True
            .Dock = DockStyle.Fill
            .AutoGenerateColumns = False
            Dim newColInclude As New DataGridViewCheckBoxColumn()
            newColInclude.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            newColInclude.Name = "Include"
            newColInclude.HeaderText = ""
            .Columns.Add(DirectCast(newColInclude, DataGridViewColumn))
            '' Initialize remaining columns.
            .ColumnCount = 11
            ' ColumnCount 11 appends ten text columns after Include. CellBeginEdit and the context
            ' menu depend on these indices 0 to 10.
            .Columns(1).Name = "Task"
            .Columns(1).HeaderText = "Task"
            .Columns(2).Name = "Task name"
            .Columns(2).HeaderText = "Task name"
            .Columns(3).Name = "Raw file path"
            .Columns(3).HeaderText = "Raw file path"
            .Columns(4).Name = "Raw file name"
            .Columns(4).HeaderText = "Raw file name"
            .Columns(5).Name = "Parameter set"
            .Columns(5).HeaderText = "Parameter set"
            .Columns(6).Name = "Fasta(s)"
            .Columns(6).HeaderText = "Fasta(s)"
            .Columns(7).Name = "Submitted"
            .Columns(7).HeaderText = "Submitted"
            .Columns(8).Name = "rover_path"
            .Columns(8).HeaderText = "rover_path"
            ' rover_path and result_url stay hidden but remain available to the context menu.
            .Columns(8).Visible = False
            .Columns(9).Name = "result_url"
            .Columns(9).HeaderText = "result_url"
            .Columns(9).Visible = False
            .Columns(10).Name = "Fraction"
            .Columns(10).HeaderText = "Fraction"
        End With

    End Sub

    ''' <summary>
    ''' Places the floating check box over the Include header cell, using that cell's display
    ''' rectangle.
    ''' </summary>
    Private Sub ResetHeaderCheckBoxLocation(ByVal ColumnIndex As Integer, ByVal RowIndex As Integer)
        ''Used to reset the location of the header check box
        ''associated with the first column on the display.

        '' Get the column header's bounds.
        Dim columnHeaderCellBounds As Rectangle = searchDGV.GetCellDisplayRectangle(ColumnIndex, RowIndex, True)
        Dim HeaderCheckBoxLoc As System.Drawing.Point = New Point

        ' When the Include column runs past the right edge of the split container, the box is
        ' centred over the full column width. Otherwise the clipped display width is allowed for,
        ' so the box slides left with the column as it scrolls away. For example, with a column 50
        ' wide, a box 15 wide and a displayed rectangle at X 0 and 30 wide, X is 0 + 17.5 + 30 -
        ' 50, about -2.
        If (columnHeaderCellBounds.Location.X + searchDGV.Columns(0).Width > SplitContainer1.Width) Then
            HeaderCheckBoxLoc.X = columnHeaderCellBounds.Location.X + ((searchDGV.Columns(0).Width - hdrChkBox.Width) / 2)
        Else
            HeaderCheckBoxLoc.X = columnHeaderCellBounds.Location.X + ((searchDGV.Columns(0).Width - hdrChkBox.Width) / 2) + columnHeaderCellBounds.Width - searchDGV.Columns(0).Width
        End If

        ''Adjust the y coordinate to center vertically
        HeaderCheckBoxLoc.Y = columnHeaderCellBounds.Location.Y + (columnHeaderCellBounds.Height - hdrChkBox.Height) / 2 + 1

        hdrChkBox.Location = HeaderCheckBoxLoc
    End Sub

    Private Sub hdrChkBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''Act on check box selection in the grid's column header.
        ''If it is checked then all rows are selected; if unchecked
        ''all are unselected.

        For iRowNum As Integer = 0 To searchDGV.RowCount - 1
            ' Each assignment raises CellValueChanged, so ticking the header can mark the map
            ' dirty.
            searchDGV.Item(0, iRowNum).Value = hdrChkBox.Checked
        Next
        ''stop editing current cell in case something was being typed.
        searchDGV.EndEdit()
    End Sub

    ''' <summary>
    ''' Always reads Rows(0) for the header check box size, so the grid must hold at least one row
    ''' by the time this runs.
    ''' </summary>
    Private Sub PopulateDataGridView()
        ''This is called once per invocation of this form, and also at RefreshScreen()
        Dim dgvc As DataGridViewCell
        If loadMap Then
            Dim hdrCol As List(Of String) = New List(Of String)

            ''get a list of original column header text so that new user columns can be added
            For Each col As DataGridViewColumn In searchDGV.Columns
                If col.HeaderText > "" Then
                    hdrCol.Add(col.HeaderText)
                Else
                    hdrCol.Add("Column1")
                End If
            Next

            ' Any table column whose name is not already a header becomes a new text column. The
            ' Include column has an empty header, so it is matched as "Column1", and a table
            ' column with any other first name adds an extra grid column.
            For Each col As DataColumn In SmDt.Columns
                If Not hdrCol.Contains(col.ColumnName) Then
                    Dim newColumn As New DataGridViewTextBoxColumn()
                    newColumn.HeaderText() = col.ColumnName
                    newColumn.Name = col.Caption
                    searchDGV.Columns.Add(newColumn)
                End If
            Next

            ' Values are copied by position, not by name. SmDt's column order must match the grid:
            ' the 11 fixed columns first, then the user columns in the order they were added
            ' above.
            Dim row(SmDt.Columns.Count - 1) As String

            For Each dr As DataRow In SmDt.Rows
                For i As Integer = 0 To SmDt.Columns.Count - 1
                    row(i) = dr(i).ToString
                Next
                searchDGV.Rows.Add(row)
            Next
        Else
            For Each p As SampleMapRows In rowsList
                ' Items must follow the fixed column indices 0 to 10. True becomes the text "True"
                ' for the Include check box, and Fraction starts empty.
                Dim row() As String = {True, p.task_UID, p.task_name, p.raw_file_path, p.raw_file_name,
                       p.parameter_set, p.seq_database, p.submitted, p.rover_path,
                       p.result_url, ""}
                searchDGV.Rows.Add(row)
            Next
        End If

        ''Add the header checkbox for the first column header.
        dgvc = searchDGV.Rows(0).Cells(0)

        ''Set the preferred header checkbox size.
        hdrChkBox.Size = dgvc.ContentBounds.Size

        ''Check the header checkbox.
        hdrChkBox.Checked = True

        ''Add CheckChanged event handler.
        AddHandler hdrChkBox.CheckedChanged, AddressOf hdrChkBox_CheckedChanged

        ''Add the checkbox to the first column's header cell.
        searchDGV.Controls.Add(hdrChkBox)

    End Sub

    Private Sub searchDGV_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles searchDGV.CellBeginEdit
        ''Can edit the include column (for selecting rows) and the columns from index 10 on
        If (e.ColumnIndex > 0) And (e.ColumnIndex < 10) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub searchDGV_CellMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles searchDGV.CellMouseDown
        ' Only non-left clicks record the cell and prepare the menu. A left click leaves iColIndex
        ' and iRowIndex unchanged.
        If e.Button = Windows.Forms.MouseButtons.Left Then Exit Sub
        iColIndex = e.ColumnIndex
        iRowIndex = e.RowIndex

        ''Set up the right click menu
        If e.RowIndex = -1 Then
            OpenMascotResultTSMI.Enabled = False
            LaunchDistillerProjectTSMI.Enabled = False
        Else
            ' Launching Distiller needs a rover_path. Opening the Mascot result is always offered
            ' for a data row.
            If IsNothing(searchDGV.Rows(e.RowIndex).Cells("rover_path").Value) OrElse _
        searchDGV.Rows(e.RowIndex).Cells("rover_path").Value.ToString() = "" Then
                OpenMascotResultTSMI.Enabled = True
                LaunchDistillerProjectTSMI.Enabled = False
            Else
                OpenMascotResultTSMI.Enabled = True
                LaunchDistillerProjectTSMI.Enabled = True
            End If
        End If
        ' Only columns named "user_column" can be renamed or deleted.
        If searchDGV.Columns(e.ColumnIndex).Name = "user_column" Then
            DeleteColumnTSMI.Enabled = True
            EditHeaderTextTSMI.Enabled = True
        Else
            DeleteColumnTSMI.Enabled = False
            EditHeaderTextTSMI.Enabled = False
        End If

        If searchDGV.SelectedCells.Count > 0 Then
            CopyTSMI.Enabled = True
            ''Paste, Cut, and Delete should be disabled when one of the first 10 columns is selected
            Dim c As DataGridViewCell = GetTopLeftCell(searchDGV)

            ' Decided from the cell returned by GetTopLeftCell alone. Columns 0 to 9 are
            ' read-only, so Paste, Cut and Delete stay off there.
            If c.ColumnIndex < 10 Then
                PasteTSMI.Enabled = False
                CutTSMI.Enabled = False
                DeleteTSMI.Enabled = False
            Else
                PasteTSMI.Enabled = True
                CutTSMI.Enabled = True
                DeleteTSMI.Enabled = True
            End If
        Else
            CopyTSMI.Enabled = False
            PasteTSMI.Enabled = False
            CutTSMI.Enabled = False
            DeleteTSMI.Enabled = False
        End If

        ' Filling with integers needs at least two selected cells.
        If searchDGV.SelectedCells.Count > 1 Then
            FillWithIntegersTSMI.Enabled = True
        Else
            FillWithIntegersTSMI.Enabled = False
        End If

    End Sub

    Private Sub searchDGV_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles searchDGV.CellPainting
        ''Check box location needs to be adjusted on occurence of the following events
        ''  - If the column is swapped the original checkbox column may move to a different column index.
        ''    Since the checkbox is static it should move to the column that has the original checkbox.
        ''    For eg. The original first column with checkbox has moved to third column index.
        ''  - Horizontal scrolling - Static checkbox should scroll with the column
        ''  - Column resize - Checkbox should remain with the column that it was originally with.
        ''  - First column resize - When first column is resized then the checkbox should resize itslef.
        ''Apply only checkbox to the cell except row header
        If searchDGV.GetCellDisplayRectangle(0, -1, True).Width = 0 Then
            ' The display rectangle has zero width when the Include column is scrolled out of
            ' view, and the floating box is hidden to match.
            hdrChkBox.Visible = False
        Else
            hdrChkBox.Visible = True
        End If
        ' Only the Include header cell repositions the box.
        If e.RowIndex = -1 AndAlso e.ColumnIndex = 0 Then
            ResetHeaderCheckBoxLocation(e.ColumnIndex, e.RowIndex)
        End If
    End Sub

    Private Sub searchDGV_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles searchDGV.CellValueChanged
        ' While loadMap is True, value changes never set the dirty flag, so filling the grid from
        ' SmDt does not mark the map unsaved.
        If loadMap = False Then SampleMapDirty = True
        ' Spaces typed into an "expression" cell are stored as underscores.
        If searchDGV.Columns(e.ColumnIndex).Name = "expression" Then
            searchDGV.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = searchDGV.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString.Replace(" ", "_")
        End If
    End Sub

    Private Sub searchDGV_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles searchDGV.DataError
        MsgBox("A data grid error has occurred. Please save any changes, close the sample map, and open it again." + vbNewLine + vbNewLine + e.Exception.ToString, MsgBoxStyle.OkOnly, "Mascot Daemon")
    End Sub

    Private Sub searchDGV_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles searchDGV.SortCompare
        'Https://msdn.microsoft.com/en-us/library/wkyysacf.aspx
        If e.Column.Name = "Submitted" Then
            Try
                ' If either value is not a date, the rows count as equal, and there is no further
                ' tie-break for this column.
                e.SortResult = DateTime.Compare(CDate(e.CellValue1), CDate(e.CellValue2))
            Catch ex As Exception
                e.SortResult = 0
            End Try
        ElseIf e.Column.Name = "Fraction" Or e.Column.Name = "Task" Then
            ' Val reads only a leading number, so "12a" gives 12, and empty or non-numeric text
            ' gives 0 and sorts with zero.
            Dim v1 As Double = Val(e.CellValue1)
            Dim v2 As Double = Val(e.CellValue2)
            If v1 < v2 Then
                e.SortResult = -1
            ElseIf v1 > v2 Then
                e.SortResult = 1
            Else
                e.SortResult = 0
            End If
        Else
            e.SortResult = [String].Compare(CStr(e.CellValue1), CStr(e.CellValue2))
        End If

        ' Ties in any other column are broken by Submitted date. A date that fails to convert
        ' leaves the rows equal.
        If e.SortResult = 0 AndAlso e.Column.Name <> "Submitted" Then
            Try
                e.SortResult = DateTime.Compare(CDate(searchDGV.Rows(e.RowIndex1).Cells("Submitted").Value), CDate(searchDGV.Rows(e.RowIndex2).Cells("Submitted").Value))
            Catch ex As Exception
                e.SortResult = 0
            End Try
        End If

        ' Without Handled set, the grid ignores SortResult and uses its own comparison.
        e.Handled = True
    End Sub

    Private Property SampleMapDirty As Boolean
        Get
            ' bMapDirty holds the text written by the setter below. Any other text makes CBool
            ' throw.
            SampleMapDirty = CBool(bMapDirty)
        End Get
        Set(value As Boolean)
            bMapDirty = CStr(value)
            If value Then
                ' A trailing asterisk marks unsaved changes.
                Me.Text = "Sample map - " & sMapName & "*"
            Else
                Me.Text = "Sample map - " & sMapName
            End If
        End Set
    End Property
End Class
