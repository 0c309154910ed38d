' Builds a quantitation summary text file from the sample map, choosing between two routes by
' protocol. For "replicate", a Distiller runner merges each task's quant project into one master
' project, runs quantitation when it is needed, and then exports the summary itself. Any other
' protocol builds a fileset from the selected search results, exports and parses the merged
' results, gathers per-row quant results under one root TreeNode, and writes a header plus one
' line per protein key. A progress form created at the start is shared by every step and is closed
' on most exits. Its cts token or cancelRequest flag is checked after long steps to stop early.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports matrix_science.msparser
Imports Daemon.modGlobal
Imports matrix_science.mascot_daemon

Partial Friend Class frmSampleMap
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' As an Async Sub, each Await hands control back to the UI thread, so the progress form keeps
    ''' repainting while Distiller or the export helpers work.
    ''' </summary>
    Private Async Sub cmdSaveQS_Click(sender As Object, e As EventArgs) Handles cmdSaveQS.Click

        ' A fresh progress form is made on every click. Owning it by this form keeps it above the
        ' sample map.
        m_frmProgress = New frmSampleMapProgress()
        m_frmProgress.Owner = Me
        m_frmProgress.Show()

        ' Whenever UpdateProgress returns False, the handler ends at once without going on to the
        ' next step.
        If UpdateProgress("Validating sample map") = False Then Exit Sub

        If validateMap() = False Then
            m_frmProgress.Close()
            Exit Sub
        End If

        ' LCase makes the protocol test case-insensitive, so "Replicate" also takes this route.
        If LCase(Me.Protocol) = "replicate" Then

            Dim distiller As New DistillerRunner(myDistillerPath)

            ' Credentials are copied onto the runner before it makes any Mascot or web call.
            distiller.MascotPassword = MascotLib.Utilities.MascotPassword
            distiller.MascotUsername = MascotLib.Utilities.MascotUserName
            distiller.WebPassword = MascotLib.Utilities.WebPassword
            distiller.WebUsername = MascotLib.Utilities.WebUserName

            distiller.AddProgressEventHandler(AddressOf distillerProgress_Updated)

            ' Runners older than the four-part version 2, 8, 100, 114 are turned away before any
            ' merging starts.
            If distiller.IsNewerThanOrTheSame(2, 8, 100, 114) = False Then

                m_frmProgress.Close()

                MsgBox("The replicate protocol is not supported.", vbOKOnly, "Mascot Daemon")

                Exit Sub

            End If


            If UpdateProgress("Merging project files") = False Then Exit Sub

            Dim dt = GetSampleMapDataTable()

            Dim multipleQuantDefinitions As Boolean = False

            Dim firstQuantDefinition As String = String.Empty

            ' All tasks must share one quant range. For example, "A","A" keeps "A", while "A","B"
            ' sets the flag. Blank results seen before the first non-blank one are skipped, but a
            ' blank seen after it counts as a difference.
            For Each sampleMapRow In rowsList

                Dim task_uid = sampleMapRow.task_UID

                Dim rangeList = GUIHelper.GetTaskQuantRange(task_uid, strADOConnect, iOdbcDbEngine)

                If String.IsNullOrWhiteSpace(firstQuantDefinition) Then

                    firstQuantDefinition = rangeList

                Else

                    If firstQuantDefinition <> rangeList Then multipleQuantDefinitions = True

                End If

            Next

            ' When definitions differ or none was found, "-1" is passed on to the merge and
            ' quantitation calls in place of a real definition.
            If multipleQuantDefinitions Or String.IsNullOrWhiteSpace(firstQuantDefinition) Then firstQuantDefinition = "-1"


            '*** merge quant project files into one

            Dim masterQuantProjectPath = Await distiller.CreateReplicateMasterProjectFromDataTable(dt, m_frmProgress.cts.Token, firstQuantDefinition)

            ' bDone becomes True only once quantitation results exist, either already present or
            ' just produced.
            Dim bDone As Boolean = False

            ' Cancellation is checked after each awaited Distiller call, because the call can
            ' return after the token was cancelled.
            If m_frmProgress.cts.IsCancellationRequested Then

                m_frmProgress.Close()

                Exit Sub

            End If

            If Not distiller.IsValid Then

                m_frmProgress.Close()

                MsgBox(distiller.LastErrorStr, MsgBoxStyle.Exclamation, "Mascot Daemon")

                Exit Sub

            End If

            If UpdateProgress("Checking for quantitation results") = False Then Exit Sub

            ' need_quant has three states. Nothing means an error, True means quantitation must
            ' run, and False means results exist, so the code goes straight to export.
            Dim need_quant = Await distiller.NeedsQuantifying(masterQuantProjectPath, m_frmProgress.cts.Token)

            If m_frmProgress.cts.IsCancellationRequested Then

                m_frmProgress.Close()

                Exit Sub

            End If

            Dim need_rq_export As Boolean? = Nothing

            If need_quant.HasValue Then

                If need_quant.Value Then

                    If UpdateProgress("Running quantitation") = False Then Exit Sub

                    need_rq_export = Await distiller.RunQuantitation(masterQuantProjectPath, m_frmProgress.cts.Token, firstQuantDefinition)

                    If m_frmProgress.cts.IsCancellationRequested Then

                        m_frmProgress.Close()

                        Exit Sub

                    End If

                    ' Because need_rq_export is nullable, both Nothing and False fall through to
                    ' Case Else and are reported as errors.
                    Select Case need_rq_export

                        Case True

                            bDone = True

                        Case Else

                            m_frmProgress.Close()

                            MsgBox(distiller.LastErrorStr, MsgBoxStyle.Exclamation, "Mascot Daemon")

                            Exit Sub

                    End Select

                Else

                    bDone = True

                End If

            Else

                m_frmProgress.Close()

                MsgBox(distiller.LastErrorStr, MsgBoxStyle.Exclamation, "Mascot Daemon")

                Exit Sub

            End If


            ' The save dialog is shown again until a name is given or the user confirms the
            ' discard. An empty or Nothing name compares as not greater than "".
            Dim doAgain = True

            If bDone Then

                Do While doAgain

                    Dim newQSfilename = GetTxtFileName()

                    If newQSfilename > "" Then

                        doAgain = False

                        m_frmProgress.lblSampleMapProgress.Text = "Writing quantitation summary to" & vbCrLf & newQSfilename
                        Application.DoEvents()

                        '*** request quantitation summary file

                        Dim complete = Await distiller.ExportQuantitationSummary(masterQuantProjectPath, newQSfilename, dt, m_frmProgress.cts.Token)

                        ' The runner writes the summary itself here, from the master project and
                        ' the same data table that was used for the merge.
                        Select Case complete

                            Case True

                                MsgBox("All done. Quantitation summary file is " & newQSfilename, vbOKOnly, "Mascot Daemon")

                            Case False

                                MsgBox(distiller.LastErrorStr, MsgBoxStyle.Exclamation, "Mascot Daemon")

                        End Select

                    Else

                        If MsgBox("Are you sure you want to discard this quantitation summary?", vbYesNo, "Mascot Daemon") = vbYes Then
                            doAgain = False
                        End If

                    End If

                Loop


            End If

            ' The progress form closes whether the summary was written or discarded.
            m_frmProgress.Close()

        Else

            ' Every protocol other than "replicate" takes this route.
            If UpdateProgress("Building fileset for selected search results") = False Then Exit Sub

            Dim simoutpath = Await CreateFilesetAsync()

            ' Each helper returns an empty string on failure, and the handler then stops.
            If simoutpath = "" Then
                m_frmProgress.Close()
                Exit Sub
            End If

            '*** call export on the .simout file

            If UpdateProgress("Exporting merged search results") = False Then Exit Sub

            Dim resultsToParse = Await ExportCombinedResultsAsync(simoutpath)

            If resultsToParse = "" Then
                m_frmProgress.Close()
                Exit Sub
            End If

            '*** read results file and do parsing of top N intensities

            If UpdateProgress("Parsing merged search results") = False Then Exit Sub

            If ParseCombinedResults(resultsToParse) = False Then
                m_frmProgress.Close()
                Exit Sub
            End If

            ' This first pass counts the checked rows, so the label can show "file N of M".
            Dim iRowNumber As Integer = 0
            Dim iRowsChecked As Integer = 0
            For Each dgvR As DataGridViewRow In searchDGV.Rows
                If CBool(dgvR.Cells("Include").Value) Then
                    iRowsChecked += 1
                End If
            Next

            ' rootnode collects the parsed quant data from every included row and is read later by
            ' makeRow.
            Dim rootnode = New TreeNode("Root")

            Dim failurelist As New List(Of String)

            For Each datagridrow As DataGridViewRow In searchDGV.Rows

                If CBool(datagridrow.Cells("Include").Value) Then

                    iRowNumber += 1

                    m_frmProgress.lblSampleMapProgress.Text = "Parsing quantitation results, file " & iRowNumber & " of " & iRowsChecked

                    Application.DoEvents()

                    ' This route polls the cancelRequest flag once per included row instead of
                    ' using the token.
                    If m_frmProgress.cancelRequest Then

                        m_frmProgress.Close()

                        Exit Sub

                    End If


                    Dim filtersstring As String = ""

                    '*** build a string of filteredview-type filters for this search result filename

                    Dim sList As New List(Of String)

                    ' Sorting the expCols cell values makes the filter string independent of
                    ' column order. For example, "Heavy","Control" gives "Control Heavy", since
                    ' Join uses a space.
                    For Each col In expCols
                        sList.Add(CStr(datagridrow.Cells(col).Value))
                    Next
                    sList.Sort()

                    filtersstring = Join(sList.ToArray)


                    ' Precursor and average protocols read a ".quant.xml" file beside rover_path.
                    ' All other protocols export a CSV for each result file.
                    If LCase(Protocol) = "precursor" Or LCase(Protocol) = "average" Then

                        Dim samplecsv As String = CStr(datagridrow.Cells("rover_path").Value)

                        ' A missing XML export is created on demand. If that fails, the row is
                        ' deselected, logged in failurelist and skipped.
                        If System.IO.File.Exists(samplecsv & ".quant.xml") = False Then

                            m_frmProgress.lblSampleMapProgress.Text = "Mascot Distiller quantitation results export not found for " & vbCrLf & datagridrow.Cells("raw file name").Value & vbCrLf & "Now creating this file"

                            Application.DoEvents()

                            Dim bSuccess = Await DistillerQuantExportAsync(samplecsv)

                            If bSuccess = False Then

                                datagridrow.Cells("Include").Value = False

                                failurelist.Add(datagridrow.Cells("rover_path").Value.ToString)

                                Continue For

                            End If

                        End If

                        ' Existence is checked again because a successful export call may still
                        ' leave no file behind. Such rows are deselected in the same way.
                        If System.IO.File.Exists(samplecsv & ".quant.xml") Then

                            parseQuantXml(rootnode, datagridrow, filtersstring, samplecsv & ".quant.xml")

                        Else

                            datagridrow.Cells("Include").Value = False

                            failurelist.Add(datagridrow.Cells("rover_path").Value.ToString)

                            Continue For

                        End If

                    Else

                        ' InStr is 1-based and Substring is 0-based, so iFileVal+4 skips the five
                        ' characters of "file=". For example, "x?file=a.dat" gives 3, and
                        ' Substring(7) gives "a.dat".
                        Dim iFileVal As Integer = InStr(CStr(datagridrow.Cells("result_url").Value), "file=")

                        Dim rawfile As String = datagridrow.Cells("result_url").Value.Substring(iFileVal + 4)


                        Dim samplequantcsv = Await ExportSingleResultsAsync(rawfile)

                        If samplequantcsv = "" Then

                            datagridrow.Cells("Include").Value = False

                            failurelist.Add(datagridrow.Cells("result_url").Value.ToString)

                            Continue For

                        End If

                        parseQuantCsv(rootnode, datagridrow, filtersstring, samplequantcsv)

                    End If

                End If

            Next

            ' Failed rows are already deselected. OK carries on with the rest, and Cancel abandons
            ' the summary.
            If failurelist.Count > 0 Then


                Dim sPrompt = "Failed to export quantitation results from the following. The rows have been de-selected. Choose OK to continue or Cancel to abandon." & vbCrLf & vbCrLf & String.Join(vbCrLf, failurelist)

                Select Case MsgBox(sPrompt, MsgBoxStyle.OkCancel, "Mascot Daemon")

                    Case MsgBoxResult.Cancel

                        'Close down Progress report
                        m_frmProgress.Close()

                        Exit Sub

                End Select

            End If


            If UpdateProgress("Ready to save quantitation summary") = False Then Exit Sub


            '*** average intensities
            If bOutputAvergeIntensity Then
                ' Top-N averaging is set up only when average intensity output is on. The
                ' unique-peptide variant differs only in its second argument and shares the same
                ' maps and selection.
                topNIntensity_ = New TopNIntensity(3, False)
                topNIntensity_.ExpressionIDcomboList = expressionIDcomboList
                topNIntensity_.ProteinToPeptides = Prot2Pep
                topNIntensity_.PeptideToProteins = Pep2Prot
                topNIntensity_.Selection = eTopNSelection

                If bOutputUnique Then
                    topNUniqueIntensity_ = New TopNIntensity(3, True)
                    topNUniqueIntensity_.ExpressionIDcomboList = expressionIDcomboList
                    topNUniqueIntensity_.PeptideToProteins = Pep2Prot
                    topNUniqueIntensity_.ProteinToPeptides = Prot2Pep
                    topNUniqueIntensity_.Selection = eTopNSelection

                End If

            End If

            Dim doAgain = True

            Do While doAgain

                Dim newQSfilename = GetTxtFileName()

                If newQSfilename > "" Then

                    doAgain = False

                    Dim writer As StreamWriter = Nothing

                    Try

                        ' False truncates an existing file. UnauthorizedAccessException and
                        ' IOException are handled here, and any other failure propagates.
                        writer = New StreamWriter(newQSfilename, False, Encoding.UTF8)

                    Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException

                        MsgBox("Unable to save file " & newQSfilename, vbOKOnly, "Mascot Daemon")

                        'Close down Progress report
                        m_frmProgress.Close()

                        Exit Sub

                    End Try

                    ' One StringBuilder is reused for every line. It is cleared after each write,
                    ' so makeHeaderRow and makeRow always start from empty.
                    Dim myRow As New StringBuilder

                    m_frmProgress.lblSampleMapProgress.Text = "Writing quantitation summary to" & vbCrLf & newQSfilename
                    Application.DoEvents()

                    writer.WriteLine(makeHeaderRow(myRow))
                    myRow.Clear()


                    ' Lines follow ProtInfo's key order, one per key.
                    For Each key In ProtInfo.Keys

                        writer.WriteLine(makeRow(myRow, key, rootnode))

                        myRow.Clear()

                    Next
                    writer.Close()

                    MsgBox("All done. Quantitation summary file is " & newQSfilename, vbOKOnly, "Mascot Daemon")

                Else

                    ' Declining the discard shows the save dialog again.
                    If MsgBox("Are you sure you want to discard this quantitation summary?", vbYesNo, "Mascot Daemon") = vbYes Then
                        doAgain = False
                    End If

                End If

            Loop

            'Close down Progress report
            m_frmProgress.Close()

            Return

        End If


    End Sub


End Class
