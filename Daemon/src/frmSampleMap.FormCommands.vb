' These handlers back the sample map form: saving or discarding edits on close, opening a grid
' row's search result or Distiller project, editing the quantitation settings, and merging the
' included search results on the Mascot Server. They share state through the form's fields.
' SampleMapDirty is set by edits and read on close, where the save routine's outcome is judged by
' whether it cleared that flag. The settings dialog writes dSigThreshPep, dTargetFDR, bFDRType and
' the other options that ExportCombinedResultsAsync later puts into its URL. A fileset id from
' CreateFilesetAsync is the input ExportCombinedResultsAsync needs, so the two run in that order.
Imports System.Data.OleDb
Imports System.Text
Imports System.Net.Http
Imports System.IO

Imports matrix_science.msparser
Imports matrix_science.mascot_daemon
Imports MascotLib.Utilities

Partial Friend Class frmSampleMap
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the chosen .txt path, or "" when the user cancels. The suggested name is derived
    ''' from the current map. For example, a map saved as run1 with any extension yields run1.txt in
    ''' the map's own folder. An unsaved map starts in DataPath with no name.
    ''' </summary>
    Private Function GetTxtFileName() As String
        'Save to txt file
        ' Display a SaveFileDialog so the user can save the txt file
        'Assign default directory and file name
        Dim sFileName As String
        sFileName = ""
        frmMain.dlgFileSave.DefaultExt = "txt"
        frmMain.dlgFileSave.AddExtension = True
        frmMain.dlgFileSave.Filter = "Quantitation summary files (*.txt)|*.txt"
        frmMain.dlgFileSave.DefaultExt = "txt"
        If sMapPath = "" Then
            frmMain.dlgFileSave.FileName = ""
            frmMain.dlgFileSave.InitialDirectory = DataPath
        Else
            frmMain.dlgFileSave.FileName = Path.GetFileNameWithoutExtension(sMapPath) & ".txt"
            frmMain.dlgFileSave.InitialDirectory = Path.GetDirectoryName(sMapPath)
        End If
        ' On OK the chosen folder is written back to DataPath, so the next save dialog opens where
        ' this one ended.
        If m_frmProgress.ShowSaveDialog(frmMain.dlgFileSave) = DialogResult.OK Then
            sFileName = frmMain.dlgFileSave.FileName
            DataPath = System.IO.Path.GetDirectoryName(sFileName)
        Else
            GetTxtFileName = ""
            Exit Function
        End If

        GetTxtFileName = sFileName
        Exit Function


    End Function

    ''' <summary>
    ''' The flag is only raised when loadMap is False, so filling the combo while a map is being
    ''' loaded does not count as a user edit and does not trigger the save prompt.
    ''' </summary>
    Private Sub cboContaminantDB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboContaminantDB.SelectedIndexChanged
        searchDGV.Select()
        searchDGV.CurrentCell = Nothing
        If loadMap = False Then
            SampleMapDirty = True
        End If

    End Sub

    Private Sub frmSampleMap_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' No branch does anything, so the save prompt below runs whatever the close reason is,
        ' including when the whole application is closing.
        Select Case e.CloseReason
            Case CloseReason.MdiFormClosing    'application is closing
            Case CloseReason.FormOwnerClosing      'The event is raised from owner form closing.
            Case CloseReason.TaskManagerClosing     'The task Manager is closing the application.
            Case CloseReason.UserClosing
            Case Else      'unknown reason
        End Select

        'Open dialogbox if form has been modified
        If SampleMapDirty Then
            ' Setting Cancel to True keeps the form open, which happens when the user picks Cancel
            ' or when a requested save did not succeed.
            e.Cancel = Not (MapQuerySave())
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the form may close. No gives True without saving, Cancel gives False, and
    ''' Yes saves and then gives True only if the save succeeded.
    ''' </summary>
    Private Function MapQuerySave() As Boolean
        Dim iReply As Short
        Dim sMessage As String

        ' A string compared with > "" is True for any non-empty name, so a named map gets the
        ' specific message.
        If sMapName > "" Then
            sMessage = "The contents of [" & sMapName & "] have changed." & vbCrLf & "Do you want to save the changes?"
        Else
            sMessage = "Do you want to save the sample map?"
        End If

        iReply = MsgBox(sMessage, MsgBoxStyle.YesNoCancel, "Mascot Daemon")

        If iReply = MsgBoxResult.Cancel Then ' User is cancelling the close and continues  Editing table.
            MapQuerySave = False
        ElseIf iReply = MsgBoxResult.Yes Then 'Save and continue closing the file
            ' The result is read from SampleMapDirty rather than from the save call, so a save
            ' that fails or is cancelled leaves the flag set and the close is refused.
            SaveSmProc()
            'Before accepting the close - Check if saving is successful
            MapQuerySave = Not (SampleMapDirty)
        ElseIf iReply = MsgBoxResult.No Then 'Do not save.
            'exit sub without saving the file and answer true to close the file
            MapQuerySave = True
        End If

    End Function

    ''' <summary>
    ''' Works on the row whose index was stored in iRowIndex. The URL is opened only when it
    ''' contains the configured server URL as a substring, so results held on another server are
    ''' refused with a message.
    ''' </summary>
    Private Sub OpenMascotResultTSMI_Click(sender As Object, e As EventArgs) Handles OpenMascotResultTSMI.Click
        Dim strText As String = String.Empty
        If searchDGV.Rows(iRowIndex).Cells("result_url").Value.ToString.Contains(MascotServerUrl) Then
            Try
                With searchDGV.Rows(iRowIndex).Cells("result_url")
                    ExecCmd(.Value, strText, False, ProcessWindowStyle.Normal)
                End With
            Catch exc As Exception
                MsgBox(exc.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
            End Try
        Else
            MsgBox("Search results must be on the Mascot Server specified in Daemon Preferences", MsgBoxStyle.OkOnly, "Mascot Daemon")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as opening a result, but the project path must exist on disk before it is
    ''' launched; otherwise the missing path is shown.
    ''' </summary>
    Private Sub LaunchDistillerProjectTSMI_Click(sender As Object, e As EventArgs) Handles LaunchDistillerProjectTSMI.Click
        Dim strText As String = String.Empty
        If File.Exists(searchDGV.Rows(iRowIndex).Cells("rover_path").Value.ToString) Then
            Try
                With searchDGV.Rows(iRowIndex).Cells("rover_path")
                    ExecCmd(.Value, strText, False, ProcessWindowStyle.Normal)
                End With
            Catch exc As Exception
                MsgBox(exc.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
            End Try
        Else
            MsgBox("Distiller project file cannot be found: " & searchDGV.Rows(iRowIndex).Cells("rover_path").Value, MsgBoxStyle.OkOnly, "Mascot Daemon")
        End If
    End Sub

    ''' <summary>
    ''' Finds the QUANTITATION value of the parameter set used by the parent task iTaskUid.
    ''' Depending on g_bparametersFromFile, it reads that value from a local parameter file or from
    ''' the parameters table. It returns "" when the file or parameter set cannot be found.
    ''' </summary>
    Private Function getQuantMethodName() As String
        Dim sLabelAndMethod() As String
        Dim strLine As String = ""
        Dim sQuantMethod As String = ""

        'get name of protocol from parent task
        Dim taskParent As MascotLib.DaemonTaskRow
        ' The connection is disposed at End Using, so only the returned task row is used
        ' afterwards.
        Using mdc As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim tableTasks As New MascotLib.DaemonTaskTable(mdc)
            taskParent = tableTasks.GetTask(iTaskUid)
        End Using
        With taskParent
            If g_bparametersFromFile Then
                sQuantMethod = GetLocalName(.parameter_set)
            Else
                sQuantMethod = .parameter_set
            End If
        End With

        If g_bparametersFromFile Then
            If (Not File.Exists(sQuantMethod)) Then
                Return ""
            End If

            ' Lines are split only at the first "=", so a value that itself contains "=" stays
            ' whole. For example, "QUANTITATION=SILAC K+6 R+6" returns "SILAC K+6 R+6". The key
            ' must match exactly and case-sensitively with no spaces. If no line matches, control
            ' falls off the end of the function and it returns Nothing.
            Using STextFile As New StreamReader(sQuantMethod)
                Do Until STextFile.EndOfStream
                    strLine = STextFile.ReadLine
                    sLabelAndMethod = strLine.Split(New Char() {"="c}, 2)
                    If IsArray(sLabelAndMethod) Then
                        If sLabelAndMethod.Length = 2 And sLabelAndMethod(0) = "QUANTITATION" Then
                            Return sLabelAndMethod(1)
                        End If
                    End If
                Loop
            End Using
        Else
            Using mdc As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim tableParams As New MascotLib.DaemonParamsTable(mdc)
                Dim drParams As MascotLib.DaemonParamsRow
                drParams = tableParams.GetParameterSetWithLabel(sQuantMethod)
                If drParams Is Nothing Then
                    Return ""
                End If
                ' The first field named QUANTITATION whose value is not Nothing wins. If there is
                ' none, the function again ends without an explicit return.
                For Each strFieldName As String In drParams.FieldNames
                    Dim drf As MascotDataAccess.DaemonDataField = drParams.Field(strFieldName)
                    If drf.Value IsNot Nothing Then
                        If strFieldName = "QUANTITATION" Then
                            Return CStr(drf.Value)
                        End If
                    End If
                Next
            End Using
        End If
    End Function

    ''' <summary>
    ''' Copies the form's settings into a modal dialog, and copies them back only when the user
    ''' presses OK. The dialog is disposed at the end because a form shown with ShowDialog is not
    ''' disposed when it closes.
    ''' </summary>
    Private Sub cmdSMSettings_Click(sender As Object, e As EventArgs) Handles cmdSMSettings.Click
        Dim frmSampleMapSettings As New frmSampleMapSettings
        frmSampleMapSettings.txtSigThreshPep.Text = dSigThreshPep.ToString(System.Globalization.CultureInfo.InvariantCulture)

        'Fill the list of FDRs
        frmSampleMapSettings.cboTargetFDR.Items.Clear()
        frmSampleMapSettings.cboTargetFDR.Items.Add("<not set>")
        frmSampleMapSettings.cboTargetFDR.Items.Add("0.1%")
        frmSampleMapSettings.cboTargetFDR.Items.Add("0.2%")
        frmSampleMapSettings.cboTargetFDR.Items.Add("0.5%")
        frmSampleMapSettings.cboTargetFDR.Items.Add("1%")
        frmSampleMapSettings.cboTargetFDR.Items.Add("2%")
        frmSampleMapSettings.cboTargetFDR.Items.Add("5%")
        ' Only the six listed percentages map to an entry. For example, 1.0 selects index 4
        ' ("1%"), while 0 or any other value shows "<not set>". On OK, "<not set>" becomes 0,
        ' which the export treats as no target FDR.
        Select Case dTargetFDR
            Case 0.1
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 1
            Case 0.2
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 2
            Case 0.5
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 3
            Case 1.0
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 4
            Case 2.0
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 5
            Case 5.0
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 6
            Case Else
                frmSampleMapSettings.cboTargetFDR.SelectedIndex = 0
        End Select

        'Fill the list of FDR types
        frmSampleMapSettings.cboFDRType.Items.Clear()
        frmSampleMapSettings.cboFDRType.Items.Add("PSMs")
        frmSampleMapSettings.cboFDRType.Items.Add("Sequences")
        frmSampleMapSettings.cboFDRType.SelectedIndex = 0

        ' bFDRType True means PSM counting and False means sequence counting. Servers older than
        ' 2.6 get a disabled box, and on OK they are forced back to True.
        If AtLeastVersion(ServerVersion, "2.6") Then
            If (Not bFDRType) Then frmSampleMapSettings.cboFDRType.SelectedIndex = 1
        Else ' server 2.5 ignores FDR type
            frmSampleMapSettings.cboFDRType.Enabled = False
        End If

        ' For the replicate protocol the outlier level is fixed at 0.05 and the box is locked, so
        ' any earlier value is overwritten even if the dialog is cancelled.
        If Protocol.ToLower = "replicate" Then
            dOutlierSigLev = 0.05
            frmSampleMapSettings.txtOutlierSigLev.Enabled = False
        End If
        frmSampleMapSettings.txtOutlierSigLev.Text = dOutlierSigLev.ToString(System.Globalization.CultureInfo.InvariantCulture)

        frmSampleMapSettings.chkOutputUnique.Checked = bOutputUnique

        frmSampleMapSettings.cboAveragePeptideSelection.Items.Clear()
        frmSampleMapSettings.cboAveragePeptideSelection.Items.Add("unique_sequence")
        frmSampleMapSettings.cboAveragePeptideSelection.Items.Add("unique_mr") 'Like "unique_sequence" but ignores difference in dynamic modifications (useful for QTofTOF)
        frmSampleMapSettings.cboAveragePeptideSelection.Items.Add("unique_mz") 'Like "unique_mr" but ignores difference in charge states

        Select Case eTopNSelection
            Case TopNIntensity.TopNSelection_e.Unique_sequnce
                frmSampleMapSettings.cboAveragePeptideSelection.SelectedIndex = 0
            Case TopNIntensity.TopNSelection_e.Unique_mr
                frmSampleMapSettings.cboAveragePeptideSelection.SelectedIndex = 1
            Case TopNIntensity.TopNSelection_e.Unique_mz
                frmSampleMapSettings.cboAveragePeptideSelection.SelectedIndex = 2
        End Select

        frmSampleMapSettings.chkOutputAverage.Checked = bOutputAvergeIntensity
        ' The peptide selection list is enabled only when average intensity output starts checked.
        frmSampleMapSettings.cboAveragePeptideSelection.Enabled = bOutputAvergeIntensity

        frmSampleMapSettings.ShowDialog()
        If frmSampleMapSettings.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' Val reads the text as the Leave handlers write it, with a dot as decimal
            ' separator.
            dSigThreshPep = Val(frmSampleMapSettings.txtSigThreshPep.Text)
            Select Case frmSampleMapSettings.cboTargetFDR.SelectedIndex
                Case 1
                    dTargetFDR = 0.1
                Case 2
                    dTargetFDR = 0.2
                Case 3
                    dTargetFDR = 0.5
                Case 4
                    dTargetFDR = 1
                Case 5
                    dTargetFDR = 2
                Case 6
                    dTargetFDR = 5
                Case Else
                    dTargetFDR = 0
            End Select

            If AtLeastVersion(ServerVersion, "2.6") Then
                Select Case frmSampleMapSettings.cboFDRType.SelectedIndex
                    Case 0
                        bFDRType = True
                    Case 1
                        bFDRType = False
                End Select
            Else ' server 2.5 ignores FDR type
                bFDRType = True
            End If

            dOutlierSigLev = Val(frmSampleMapSettings.txtOutlierSigLev.Text)
            bOutputUnique = frmSampleMapSettings.chkOutputUnique.Checked

            bOutputAvergeIntensity = frmSampleMapSettings.chkOutputAverage.Checked


            ' Index order must stay aligned with the three items added above. Any other index
            ' leaves eTopNSelection unchanged.
            Select Case frmSampleMapSettings.cboAveragePeptideSelection.SelectedIndex
                Case 0
                    eTopNSelection = TopNIntensity.TopNSelection_e.Unique_sequnce
                Case 1
                    eTopNSelection = TopNIntensity.TopNSelection_e.Unique_mr
                Case 2
                    eTopNSelection = TopNIntensity.TopNSelection_e.Unique_mz
            End Select

        End If
        frmSampleMapSettings.Dispose()
    End Sub

    ''' <summary>
    ''' The selection is copied as text first and the cells are blanked afterwards. If the clipboard
    ''' is locked by another process, the ExternalException skips the blanking, so nothing is lost.
    ''' Any other exception is swallowed silently.
    ''' </summary>
    Private Sub CutTSMI_Click(sender As Object, e As EventArgs) Handles CutTSMI.Click
        ' Copy to clipboard
        If searchDGV.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
            Try
                ' Add the selection to the clipboard.
                If searchDGV.GetClipboardContent.ContainsText = True Then Clipboard.SetDataObject(searchDGV.GetClipboardContent)
                For Each cell As DataGridViewCell In searchDGV.SelectedCells
                    cell.Value = ""
                Next
            Catch exc2 As System.Runtime.InteropServices.ExternalException
                MsgBox("The Windows clipboard could not be accessed. Please try again.", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Catch exc As Exception
                ' Some other exception occured 
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Points F1 on this form at the quantitation summary topic through the main form's shared
    ''' HelpProvider.
    ''' </summary>
    Private Sub HelpContext()
        frmMain.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
        frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/In_Depth/Quantitation_Summary.htm")
    End Sub

    ''' <summary>
    ''' Writes a tree to the console depth first, one tab per level, with a separator only before
    ''' the top-level call.
    ''' </summary>
    Private Sub PrintTreeNode(tn As TreeNode, Optional level As Integer = 0)
        If level = 0 Then
            Console.WriteLine()
            Console.WriteLine("------------------------------------------------------------------")
            Console.WriteLine()
        End If
        Dim indent As String = New String(vbTab, level)
        Console.WriteLine(indent & "name=""" & tn.Name & """ text=""" & tn.Text & """")
        For Each c As TreeNode In tn.Nodes
            PrintTreeNode(c, level + 1)
        Next
    End Sub

    ''' <summary>
    ''' Progress is shown only while the progress form is visible. When a total percentage is
    ''' supplied it is appended, so a message "Processing" with 42 shows as "Processing (42%)".
    ''' </summary>
    Private Sub distillerProgress_Updated(sender As Object, args As DistillerProgressEventArgs)
        If (m_frmProgress IsNot Nothing) AndAlso (m_frmProgress.Visible) Then
            If args.TotalPercentageCompleted IsNot Nothing Then
                UpdateProgress(String.Format("{0} ({1}%)", args.ProgressMessage, args.TotalPercentageCompleted))
            Else
                UpdateProgress(args.ProgressMessage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the server for a new fileset, then appends the file parameter of every included row
    ''' whose URL contains master_results. It returns the fileset id on success, or "" after telling
    ''' the user what failed.
    ''' </summary>
    Private Async Function CreateFilesetAsync() As Task(Of String)
        Dim sb As New StringBuilder
        Dim myFilset As String = ""
        If GetHttpDocWithLogin(MascotServerUrl, "client.pl?fileset_create", myFilset) Then
            ' A response body starting with "fileset_" is the only accepted sign of success, and
            ' that body is used as the fileset id.
            If myFilset.StartsWith("fileset_", StringComparison.Ordinal) Then

                For Each row As DataGridViewRow In searchDGV.Rows
                    If CBool(row.Cells("Include").Value) Then
                        If InStr(CStr(row.Cells("result_url").Value), "master_results") > 0 Then
                            Dim posFile As Integer
                            ' InStr is 1-based, so posFile - 1 converts it for Substring. For a
                            ' URL ending "master_results.pl?file=../data/F1.dat", this appends
                            ' ";file=../data/F1.dat". If no row qualifies, the append request is
                            ' sent with no files.
                            posFile = InStr(CStr(row.Cells("result_url").Value), "file=")
                            sb.Append(";")
                            sb.Append(row.Cells("result_url").Value.Substring(posFile - 1))

                        End If
                    End If
                Next

                Dim myResults As String = ""
                Dim sFilesetAppend As String = sb.ToString
                If GetHttpDocWithLogin(MascotServerUrl, "client.pl?fileset_append;fileset_id=" & myFilset & sFilesetAppend, myResults) Then
                    ' The server reports a failed append inside the response text, so a reply can
                    ' arrive successfully and still hold "problem=".
                    If myResults.Contains("problem=") Then
                        MsgBox("Unable to create combined result set: " & myResults, MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return ""
                    End If
                Else
                    MsgBox("Unexpected response from Mascot Server: " & myResults, MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Return ""
                End If
            Else
                MsgBox("Unrecognised response from Mascot Server: " & myFilset, MsgBoxStyle.OkOnly, "Mascot Daemon")
                Return ""
            End If
        Else
            MsgBox("No response from Mascot Server " & MascotServerUrl, MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return ""
        End If

        Return myFilset
    End Function

    ''' <summary>
    ''' Builds an export URL for the fileset from the form's settings and downloads the result as
    ''' CSV. It returns the downloaded text, or "" after showing any exception.
    ''' </summary>
    Private Async Function ExportCombinedResultsAsync(fileset As String) As Task(Of String)

        Dim sb As New StringBuilder
        sb.Append(MascotServerUrl)
        sb.Append("export_dat_2.pl?fileset=")
        sb.Append(fileset)
        sb.Append(";do_export=1")
        sb.Append(";_usecache=0")
        sb.Append(";generate_file=1")
        sb.Append(";generate_mime=1")
        sb.Append(";_ignoreionsscorebelow=-1")
        sb.Append(";_server_mudpit_switch=0.000000001")
        ' Invariant culture keeps a dot as the decimal separator, so 0.05 is sent as "0.05" rather
        ' than "0,05" on machines with other regional settings.
        sb.Append(";_sigthreshold=" & dSigThreshPep.ToString(System.Globalization.CultureInfo.InvariantCulture))
        sb.Append(";use_homology=1")
        ' A target FDR of 0 means not set, so the parameter is left out entirely.
        If dTargetFDR > 0 Then sb.Append(";_target_fdr=" & dTargetFDR.ToString(System.Globalization.CultureInfo.InvariantCulture))
        If AtLeastVersion(ServerVersion, "2.6") Then
            If bFDRType Then
                sb.Append(";_fdr_count_type=psm")
            Else
                sb.Append(";_fdr_count_type=seq")
            End If
        End If
        sb.Append(";export_format=CSV")
        sb.Append(";group_family=1")
        sb.Append(";show_decoy=1")  'include the decy search hits
        sb.Append(";show_format=1")
        sb.Append(";show_header=1")
        sb.Append(";show_mods=1")
        sb.Append(";show_params=1")
        sb.Append(";search_master=1")
        sb.Append(";pep_seq=1")
        sb.Append(";peptide_master=1")
        sb.Append(";prot_acc=1")
        sb.Append(";prot_desc=1")
        sb.Append(";prot_hit_num=1")
        sb.Append(";prot_mass=1")
        sb.Append(";prot_len=1")
        sb.Append(";prot_score=1")
        sb.Append(";protein_master=1")
        ' The session id is added only when security is enabled and a session exists, so unsecured
        ' servers never receive it.
        If sessionID <> "" And MascotSecurityEnabled Then
            sb.Append(";sessionID=" & sessionID)
        End If

        Dim myURL As String = sb.ToString

        ConfigureHttp()

        Try
            ' Path.GetTempFileName creates a new empty temporary file and passes its path to the
            ' download helper.
            Dim mimedata As Task(Of String) = GetRequestMimeAsync(System.IO.Path.GetTempFileName, fileset, myURL, "Mascot Daemon")
            Return Await mimedata
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return ""
        End Try

    End Function
End Class
