' These handlers on the main form build a new sample map from selected task results, or load a
' saved map from XML, and pass either one to frmSampleMap, which is shown modally. They also
' handle the machine learning and modification class controls in the parameter editor. For a new
' map, task ids, names and parameter sets come from the list view selection or from a helper call
' on the selected tree node. The daemon result table is then reloaded and matching rows are copied
' into the map form. Both map paths turn off the refresh timer while the dialog is open and turn
' it back on in a Finally block.
Imports System.IO
Imports matrix_science.mascot_daemon
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Sample mapping options"

    ''' <summary>
    ''' Fills frmMap.rowsList with one SampleMapRows for each usable result of the chosen tasks,
    ''' then shows the map form unsaved and unnamed.
    ''' </summary>
    Private Sub NewSampleMapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NewSampleMapToolStripMenuItem.Click
        Dim frmMap As New frmSampleMap
        frmMap.loadMap = False
        Dim tIDs As New List(Of Integer)

        ' The saved cursor is restored in both outcome branches below.
        Dim oldCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Pull together all the tasks selected:
        ' Can be single top node, or list of subnodes
        ' Check: if singular task, get task name and result set
        Dim li As ListViewItem
        Dim tasks As New Dictionary(Of Integer, String)
        Dim tParams As New Dictionary(Of Integer, String)
        Dim sTmpParSet As String = ""
        ' With the root node selected, the second subitem of each selected row is read as
        ' "uid:name". For example "12: Daily run" gives key 12 and name "Daily run". The third
        ' subitem holds the parameter set.
        If (Me.tvwStatus.SelectedNode.Name = "root") Then
            For Each li In Me.lvwStatus.SelectedItems
                Dim tmpstr() As String = Split(li.SubItems(1).Text, ":")
                tasks.Add(tmpstr(0), Trim(tmpstr(1)))
                tParams.Add(tmpstr(0), li.SubItems(2).Text)
                ' The first selected task sets the reference parameter set and the map's iTaskUid.
                If sTmpParSet = "" Then
                    frmMap.iTaskUid = CInt(tmpstr(0))
                    sTmpParSet = li.SubItems(2).Text
                End If
            Next
        End If
        ' This fallback runs when the root was not selected or produced no tasks. When the helper
        ' returns True, iTuid, sTmpParSet and fRes describe one task, and a non-empty tIDs limits
        ' the map to those result numbers.
        If tasks.Keys.Count = 0 Then
            Dim iTuid As Integer? = Nothing
            Dim fRes As String = ""
            If GUIHelper.TryGetTaskSampleMapDetailsForNode(Me.tvwStatus.SelectedNode, Me.lvwStatus, strADOConnect, iOdbcDbEngine, iTuid, sTmpParSet, fRes, tIDs) Then
                frmMap.iTaskUid = iTuid
                tParams.Add(iTuid, sTmpParSet)
                tasks.Add(iTuid, fRes)
            End If
        End If
        ' The warning appears at most once and only advises the user. The map is still built.
        For Each v As String In tParams.Values
            If v <> sTmpParSet Then
                MsgBox("Warning: These tasks don't all use the same parameter set. Verify that the selected quantitation method is valid for all samples.", vbOKOnly, "Mascot Daemon")
                Exit For
            End If
        Next v

        ' Retrieve the result rows
        ' Loop result list. If DR task matches selected list, add that to rowsList
        ' Will need to convert DR fields to SMR fields
        Dim resList As MascotLib.DaemonResultTable
        Dim i As Long
        Using MascotDBConn As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            resList = New MascotLib.DaemonResultTable(MascotDBConn)
            ' Reload returns the row count, and the rows are walked only when that count is
            ' positive.
            i = resList.Reload()
            If i > 0 Then
                For Each dr As MascotLib.DaemonResultRow In resList
                    ' for each valid result add to rowsList.
                    With dr
                        ' A result is kept only when it belongs to a chosen task, its accession is
                        ' not "<error>" and its result URL is non-empty.
                        If tasks.ContainsKey(.task_UID) AndAlso .accession <> "<error>" AndAlso .result_url > "" Then
                            ' An empty tIDs accepts every result of the task. Otherwise only the
                            ' listed result numbers pass.
                            If tIDs.Count > 0 And Not tIDs.Contains(.result_number) Then
                                ' ignore this file
                            Else
                                Dim rowsList As New SampleMapRows
                                rowsList.task_UID = .task_UID
                                rowsList.task_name = tasks(.task_UID)
                                rowsList.parameter_set = tParams(.task_UID)
                                rowsList.rover_path = .distiller_project
                                rowsList.raw_file_path = .input_data_file
                                rowsList.raw_file_name = Path.GetFileName(.input_data_file)
                                rowsList.result_url = .result_url
                                rowsList.submitted = .submitted
                                rowsList.seq_database = .seq_database
                                frmMap.rowsList.Add(rowsList)
                            End If
                        End If
                    End With
                Next dr
            End If
        End Using

        ' With no path or name and the dirty flag set, the map form treats this map as new and
        ' unsaved.
        frmMap.sMapPath = ""
        frmMap.sMapName = ""
        frmMap.bMapDirty = True

        ' The timer stays off while the modal dialog is open. Finally turns it back on even if the
        ' dialog throws.
        If (frmMap.rowsList.Count > 0) Then
            Me.tmrRefresh.Enabled = False
            Try
                frmMap.ShowDialog()
            Finally
                Me.tmrRefresh.Enabled = True
                Me.Cursor = oldCursor
            End Try
        Else
            Me.Cursor = oldCursor
            ' The message depends on whether whole tasks or individual results were selected.
            If Me.tvwStatus.SelectedNode.Name = "root" Then
                MsgBox("No valid results in selected tasks", vbOKOnly, "Mascot Daemon")
            Else
                MsgBox("No valid selected results", vbOKOnly, "Mascot Daemon")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens a chosen sample map XML file and gives its table to frmSampleMap in load mode.
    ''' </summary>
    Private Sub LoadSampleMapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LoadSampleMapToolStripMenuItem.Click

        Dim sInFile As String = ""

        dlgFileOpen.Filter = "Sample map XML file (*.xml)|*.xml"
        dlgFileOpen.FileName = ""
        dlgFileOpen.CheckFileExists = True
        dlgFileOpen.CheckPathExists = True
        ' The dialog starts in DataPath, and DataPath is updated to the folder of the chosen file
        ' for next time.
        dlgFileOpen.InitialDirectory = DataPath
        If dlgFileOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            sInFile = dlgFileOpen.FileName
            DataPath = System.IO.Path.GetDirectoryName(sInFile)
        Else
            Exit Sub
        End If

        Dim smDt As New DataTable
        Try
            ' The schema is read before the data so the DataTable gets its columns. Any read
            ' failure is shown to the user and the load stops.
            smDt.ReadXmlSchema(sInFile)
            smDt.ReadXml(sInFile)
        Catch ex As Exception
            MsgBox("File does not appear to be a Mascot Daemon sample map (" & ex.Message & ")", vbOKOnly, "Mascot Daemon")
            Exit Sub
        End Try

        ' This check rejects valid XML that is not a sample map table.
        If (smDt.TableName <> "MascotDaemonSampleMap") Then
            MsgBox("File does not appear to be a Mascot Daemon sample map", vbOKOnly, "Mascot Daemon")
            Exit Sub
        End If

        ' Read complete - map on smDt
        ' Find tasks, get result urls.
        Dim frmMap As New frmSampleMap

        frmMap.loadMap = True
        frmMap.SmDt = smDt
        ' reset mapPath for saving.
        frmMap.sMapPath = sInFile
        frmMap.sMapName = Path.GetFileNameWithoutExtension(sInFile)
        frmMap.bMapDirty = False

        ' UseWaitCursor is cleared again in the Finally block after the dialog closes.
        Me.UseWaitCursor = True
        Me.tmrRefresh.Enabled = False
        Application.DoEvents()
        Try
            frmMap.ShowDialog()
        Finally
            Me.UseWaitCursor = False
            Me.tmrRefresh.Enabled = True
            Application.DoEvents()
        End Try

    End Sub
#End Region

    Private Sub cmdParamETModClasses_Click(sender As Object, e As System.EventArgs) Handles cmdParamETModClasses.Click
        Dim fETMods As New frmModificationClasses()
        ' Show opens the form modelessly, so this handler returns at once.
        fETMods.Show()
    End Sub

    Private Sub cmdParamETModClasses_EnabledChanged(sender As Object, e As System.EventArgs) Handles cmdParamETModClasses.EnabledChanged
        'Whenever the Enabled property of cmdParamETModClasses changes, set the ToolTip
        If Me.cmdParamETModClasses.Enabled Then
            ' The tooltip is refreshed only while the button is enabled.
            GUIHelper.SetETModClassesTooltip(Me.cmdParamETModClasses, ToolTip1, m_selectedETModClasses)
        End If
    End Sub

    Private Sub cmdParamMLOptions_Click(sender As Object, e As EventArgs) Handles cmdParamMLOptions.Click
        Dim mlOptionsForm As FrmOptionsMachineLearning = New FrmOptionsMachineLearning
        mlOptionsForm.Owner = Me
        mlOptionsForm.StartPosition = FormStartPosition.CenterParent

        ' The form is set up from m_allMLAdapters, and choices are applied only when the user
        ' confirms with OK.
        mlOptionsForm.SetupForm(m_allMLAdapters)

        Dim dlgResult As DialogResult = mlOptionsForm.ShowDialog()
        If dlgResult = System.Windows.Forms.DialogResult.OK Then
            mlOptionsForm.UpdateSelectedValues()
        End If

        ' The tooltip is refreshed whatever the dialog result.
        GUIHelper.SetMLAdapterFeaturesTooltip(Me.cmdParamMLOptions, ToolTip1, m_allMLAdapters)
    End Sub

    ''' <summary>
    ''' Machine learning cannot be combined with error tolerant searching or with a crosslinking
    ''' method. A conflicting tick is undone with a message.
    ''' </summary>
    Private Sub chkParamPERCOLATE_CheckedChanged(sender As Object, e As EventArgs) Handles chkParamPERCOLATE.CheckedChanged
        If chkParamPERCOLATE.CheckState = CheckState.Checked And chkParamERRORTOLERANT.CheckState = CheckState.Checked Then
            MsgBox("Cannot select both Machine learning and Error tolerant", vbOKOnly, "Mascot Daemon")
            chkParamPERCOLATE.CheckState = CheckState.Unchecked
        End If
        ' Index 0 of the crosslinking list is treated as no crosslinking. Unchecking here raises
        ' CheckedChanged again, and that second run sees the box unchecked.
        If cboParamCrossLinking.SelectedIndex > 0 And chkParamPERCOLATE.CheckState = CheckState.Checked Then
            MsgBox("Cannot select Machine learning and a crosslinking method", vbOKOnly, "Mascot Daemon")
            chkParamPERCOLATE.CheckState = CheckState.Unchecked
        End If
        ' The options button is enabled only while the box stays ticked, and its EnabledChanged
        ' handler refreshes its tooltip.
        cmdParamMLOptions.Enabled = chkParamPERCOLATE.CheckState = CheckState.Checked
        ParamDirty = True
    End Sub

    ''' <summary>
    ''' Keeps the adapter tooltip current whenever the button becomes enabled, for example from the
    ''' checkbox handler above.
    ''' </summary>
    Private Sub cmdParamMLOptions_EnabledChanged(sender As Object, e As EventArgs) Handles cmdParamMLOptions.EnabledChanged
        'Whenever the Enabled property of cmdParamMLOptions changes, set the ToolTip
        If Me.cmdParamMLOptions.Enabled Then
            GUIHelper.SetMLAdapterFeaturesTooltip(Me.cmdParamMLOptions, ToolTip1, m_allMLAdapters)
        End If
    End Sub
End Class
