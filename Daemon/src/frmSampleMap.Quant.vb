' Runs a quantitation pass over the sample map grid and writes a per-protein summary file. It
' validates the map, has the server group the ticked search results into a fileset, then exports
' and parses the merged results. Next it fills the shared baseNode tree with each ticked row's
' quantitation data. For precursor or average protocols that data comes from a .quant.xml file
' beside the row's project path, which DistillerQuantExportAsync generates when it is missing; for
' other protocols ExportSingleResultsAsync downloads the row's results from the server. The
' summary then writes one line for each ProtInfo key, built from baseNode, so every earlier step
' must finish first. m_frmProgress is shared with the export helpers, which update its label and
' check its cancel flag.
Imports System.IO
Imports System.Text

Partial Friend Class frmSampleMap


  ''' <summary>
  ''' Each failure found by this method's own checks closes the progress form before exiting; when
  ''' UpdateProgress returns False the method exits without closing it here.
  ''' </summary>
  Private Async Sub cmdQuantify()

    ' Setup the progress form
    m_frmProgress = New frmSampleMapProgress
    m_frmProgress.Owner = Me
    m_frmProgress.Show()

    ' Report progress
    If Not UpdateProgress("Validating sample map") Then
      Exit Sub
    Else
      If Not validateMap() Then
        m_frmProgress.Close()
        Exit Sub
      End If
    End If

    ' create fileset...
    If Not UpdateProgress("Building fileset for selected search results") Then
      Exit Sub
    End If

    Dim FilesetID As String

    FilesetID = Await CreateFilesetAsync()
    ' An empty ID is the failure result of CreateFilesetAsync, which has already shown its own
    ' message.
    If FilesetID = "" Then
      m_frmProgress.Close()
      Exit Sub
    End If

    If Not UpdateProgress("Exporting merged search results") Then
      Exit Sub
    End If

    Dim strCombinedResults As String
    strCombinedResults = Await ExportCombinedResultsAsync(FilesetID)
    ' An empty name means the export failed or was cancelled, and the helper has already reported
    ' or closed the progress form.
    If strCombinedResults = "" Then
      m_frmProgress.Close()
      Exit Sub
    End If

    ' Load up the merged results - report progress
    If Not UpdateProgress("Parsing merged search results") Then
      Exit Sub
    Else
      If Not ParseCombinedResults(strCombinedResults) Then
        m_frmProgress.Close()
        Exit Sub
      End If
    End If

    ' The included rows are counted before the main loop so the label can show "file n of N";
    ' nspectraTotCount is the running n.
    Dim nSpectraQuantCount As Integer = 0
    Dim nspectraTotCount As Integer = 0

    ' Count the rows to be quantified
    For Each countRow As DataGridViewRow In searchDGV.Rows
      If CBool(countRow.Cells("Include").Value) Then
        nSpectraQuantCount = nSpectraQuantCount + 1
      End If
    Next

    Dim baseNode As System.Windows.Forms.TreeNode
    baseNode = New System.Windows.Forms.TreeNode("Root")

    Dim missingRover As New List(Of String)


    ' Each ticked row adds its data to baseNode. A row whose data cannot be obtained is unticked
    ' and listed in missingRover, so one bad row does not stop the run.
    For Each drow As DataGridViewRow In searchDGV.Rows

      If Not CBool(drow.Cells("Include").Value) Then
        Continue For
      Else
        nspectraTotCount = nspectraTotCount + 1
      End If

      m_frmProgress.lblSampleMapProgress.Text = "Parsing quantitation results, file " & CStr(nspectraTotCount) & " of " & nSpectraQuantCount
      ' DoEvents lets the label repaint and lets the Cancel button set cancelRequest before the
      ' check below.
      Application.DoEvents()

      If m_frmProgress.cancelRequest Then
        m_frmProgress.Close()
        Exit Sub
      End If

      Dim quantsortKeys As New List(Of String) ' build a list of keys from the drow
      For Each reporterQuantCol In expCols
        quantsortKeys.Add(drow.Cells(reporterQuantCol).Value)
      Next

      ' Sorting before joining gives rows with the same reporter values in a different column
      ' order the same key; for example, values "B" and "A" give "A B".
      quantsortKeys.Sort()

      Dim strSortedQs As String = Join(quantsortKeys.ToArray(), " ")


      ' The protocol is compared case-insensitively, and only "precursor" and "average" take the
      ' local .quant.xml route.
      If LCase(Protocol) = "precursor" Or LCase(Protocol) = "average" Then
        ' For Distiller 3.x need to parse the distiller xml file here.

        ' Apparently in version 3.5 Distiller can write the quantitation results
        ' without any URIs as <rr>_quant.xml file. Look for this

        Dim rovpath As String = drow.Cells("rover_path").Value

        ' The export runs only when the file is missing, so an existing .quant.xml is reused as it
        ' is.
        If Not File.Exists(rovpath & ".quant.xml") Then
          ' Call to Distiller here
          m_frmProgress.lblSampleMapProgress.Text = "Mascot Distiller quantitation results export not found for " & vbCrLf & drow.Cells("raw file name").Value & vbCrLf & "Now creating this file"
          Application.DoEvents()

          If Not Await DistillerQuantExportAsync(rovpath) Then
            drow.Cells("Include").Value = False
            missingRover.Add(drow.Cells("rover_path").Value.ToString)
            Continue For
          End If
        End If

        ' Checked again because DistillerQuantExportAsync returns True once the process exits,
        ' without looking at its exit code or output.
        If Not File.Exists(rovpath & ".quant.xml") Then
          drow.Cells("Include").Value = False
          missingRover.Add(drow.Cells("rover_path").Value.ToString)
          Continue For
        Else
          parseQuantXml(baseNode, drow, strSortedQs, rovpath & ".quant.xml")
        End If

      Else
        ' Need to come up with the results file here
        ' Find the URL for this row.

        ' get the file component of the URL (result id should be enough...)
        ' substring after the file=
        Dim rrfile As Integer
        Dim rrp As String
        Dim resultFile As String

        rrfile = InStr(drow.Cells("result_url").Value, "file=")  ' 4
        ' InStr is 1-based and Substring is 0-based, so this keeps the text after "file=". For
        ' "x?file=F1.dat", InStr gives 3 and Substring(7) gives "F1.dat".
        rrp = drow.Cells("result_url").Value.Substring(rrfile + 4)

        resultFile = Await ExportSingleResultsAsync(rrp)

        ' An empty name covers both a failed export, already reported in a message, and a cancel
        ' during the download.
        If resultFile = "" Then
          ' This row has Include set to false. Ignore! 
          drow.Cells("Include").Value = False
          missingRover.Add(drow.Cells("result_url").Value.ToString)
          Continue For
        Else
          parseQuantCsv(baseNode, drow, strSortedQs, resultFile)
        End If

      End If

    Next

    ' Check there was at least 1 good record
    If missingRover.Count > 0 Then
      Dim missingRoverMsg As String = "Failed to export quantitation results from the following. " & _
                                      "The rows have been de-selected. Choose OK to continue or Cancel to abandon." & vbCrLf & vbCrLf & _
                                      String.Join(vbCrLf, missingRover)
      If MsgBox(missingRoverMsg, MsgBoxStyle.OkCancel, "Mascot Daemon") = MsgBoxResult.Cancel Then
        m_frmProgress.Close()
        Exit Sub
      End If
    End If

    ' Super-congratulations - we got here!
    If Not UpdateProgress("Ready to save quantitation summary") Then
      Exit Sub
    Else
      Dim strTextFname As String
      Dim quantWriter As IO.StreamWriter
      Dim keepLooping As Boolean
      keepLooping = True

      ' The loop ends when a file has been written, when the user confirms discarding the summary,
      ' or when the file cannot be opened. Answering No to the discard prompt asks for a file name
      ' again.
      Do While keepLooping
        strTextFname = GetTxtFileName()

        ' A string compared as greater than "" is any non-empty name.
        If strTextFname > "" Then
          quantWriter = Nothing
          Try
            ' An existing file is overwritten as UTF-8. UnauthorizedAccessException and IOException
            ' are caught here, and they end the run.
            quantWriter = New IO.StreamWriter(strTextFname, False, System.Text.Encoding.UTF8)
          Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException
            MsgBox("Unable to save file " & strTextFname, MsgBoxStyle.OkOnly, "Mascot Daemon")
            m_frmProgress.Close()
            Return
          End Try
          Dim onerow As New StringBuilder

          keepLooping = False

          m_frmProgress.lblSampleMapProgress.Text = "Writing quantitation summary to" & vbCrLf & strTextFname
          Application.DoEvents()
          ' The header goes first, then one line per ProtInfo key. onerow is cleared after each
          ' line so the reused builder carries no text into the next one.
          quantWriter.WriteLine(makeHeaderRow(onerow))
          onerow.Clear()

          For Each protname In ProtInfo.Keys
            ' Build the quant results here....
            quantWriter.WriteLine(makeRow(onerow, protname, baseNode))
            onerow.Clear()
          Next
          quantWriter.Close()

          MsgBox("All done. Quantitation summary file is " & strTextFname, MsgBoxStyle.OkOnly, "Mascot Daemon")
        Else
          If MsgBox("Are you sure you want to discard this quantitation summary?", MsgBoxStyle.YesNo, "Mascot Daemon") = MsgBoxResult.Yes Then
            ' Bail here, deleting this run?
            keepLooping = False
          Else
            ' Keep loop going
          End If
        End If
      Loop

      m_frmProgress.Close()
    End If

  End Sub

  ' Call Mascot Distiller quant export and wait for it to finish
  ' Returns True/False
  Private Async Function DistillerQuantExportAsync(ByVal rovpath As Object) As Task(Of Boolean)

    ' Returns False after a message when the project file is missing, when starting or waiting on
    ' the process throws, or when no process object is returned. True only means the process ran
    ' to exit.
    If Not File.Exists(rovpath) Then
      MsgBox("Mascot Distiller project file not found: " & rovpath, MsgBoxStyle.OkOnly, "Mascot Daemon")
      Return False
    End If

    Dim distauth As String
    ' Server credentials are added only when DistillerMascotSecurityOK is set and a user name
    ' exists. The password is added only when it is non-empty; a user with an empty password gives
    ' just " -username <name>".
    If DistillerMascotSecurityOK And MascotLib.Utilities.MascotUserName > "" And MascotLib.Utilities.MascotPassword > "" Then
      distauth = " -username " & MascotLib.Utilities.MascotUserName & " -password " & MascotLib.Utilities.MascotPassword
    ElseIf DistillerMascotSecurityOK And MascotLib.Utilities.MascotUserName > "" Then
      distauth = " -username " & MascotLib.Utilities.MascotUserName
    Else
      distauth = ""
    End If

    ' Web server credentials follow the same rule and are appended after any server credentials.
    If DistillerWebAuthOK And MascotLib.Utilities.WebUserName > "" And MascotLib.Utilities.WebPassword > "" Then
      distauth = distauth & " -webServerUsername " & MascotLib.Utilities.WebUserName & " -webServerPassword " & MascotLib.Utilities.WebPassword
    ElseIf DistillerWebAuthOK And MascotLib.Utilities.WebUserName > "" Then
      distauth = distauth & " -webServerUsername " & MascotLib.Utilities.WebUserName
    End If

    Dim strEXEarguments As String
    Dim strEXEpath As String

    strEXEpath = """" & IO.Path.Combine(myDistillerPath, "MascotDistiller.exe") & """"
    ' Every output goes beside the project. For a project path P, results go to P.quant.xml,
    ' errors to P.export.err and a log to P.export.log. Each path is quoted so paths with spaces
    ' stay single arguments.
    strEXEarguments = """" & rovpath & """ -batch -quantout """ & rovpath & ".quant.xml""" & " -e """ & rovpath & ".export.err"" -logfile """ & rovpath & ".export.log"" -loglevel 7" & distauth

    Dim startInfo As New System.Diagnostics.ProcessStartInfo(strEXEpath)
    startInfo.WindowStyle = ProcessWindowStyle.Hidden ' NB by default this runs in a visible window
    startInfo.UseShellExecute = False ' Needed to avoid System.ComponentModel.Win32Exception: Access is denied 
    If Not String.IsNullOrEmpty(strEXEarguments) Then startInfo.Arguments = strEXEarguments

    Dim process As System.Diagnostics.Process = Nothing
    Try
      process = System.Diagnostics.Process.Start(startInfo)
      ' Awaiting the exit keeps the form responsive, and cmdQuantify's check for the .quant.xml
      ' file relies on the process having finished.
      Await MascotLib.Utilities.WaitForExitAsync(process)
      process.Close()
    Catch ex As Exception
      MsgBox("Exception trying to export Distiller quantitation results: " & ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
      Return False
    End Try
    If process Is Nothing Then
      MsgBox("Failed to export Distiller quantitation results. See " & rovpath & ".export.err for details.", MsgBoxStyle.OkOnly, "Mascot Daemon")
      Return False
    End If

    Return True

  End Function

End Class
