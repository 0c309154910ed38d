' Talks to the search server over HTTP to build and download CSV result exports for the sample
' map. CreateFilesetAsync gets a new fileset ID from the server and appends the result file of
' each ticked master_results row. ExportCombinedResultsAsync then requests a CSV export of that
' fileset, while ExportSingleResultsAsync requests a per-file CSV export with peptide quantitation
' columns. Both exporters pass their URL to GetRequestMimeAsync, which streams the MIME reply,
' shows the server's progress lines on the shared m_frmProgress label, and writes the wanted part
' to a temporary file whose name it returns. Failures appear as a message box plus an empty
' string, which callers treat as "stop" or "skip this row".
Imports System.Text

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmSampleMap
	Inherits System.Windows.Forms.Form

	' Collect relevant search result IDs
	' Then create a fileset for them
	Private Async Function CreateFilesetAsync() As Task(Of String)

		Dim sb As StringBuilder
		Dim response As String
		Dim appendResponse As String
		Dim stemp As String
		Dim drow As DataGridViewRow

		sb = New StringBuilder

		response = ""
		' The fileset_create reply is the new ID itself; a reply that does not start with
		' "fileset_" is treated as an error.
		If GetHttpDocWithLogin(MascotServerUrl, "client.pl?fileset_create", response) Then
			If response.StartsWith("fileset_", StringComparison.Ordinal) Then
				For Each drow In searchDGV.Rows
					If CBool(drow.Cells("Include").Value) Then
						' Only rows whose URL contains master_results are added, and other ticked
						' rows are left out of the fileset without a message.
						If InStr(drow.Cells("result_url").Value, "master_results") > 0 Then
							' Grab the result id part of the URL
							Dim startpos As Integer
							startpos = InStr(drow.Cells("result_url").Value, "file=")
							sb.Append(";")
							' Substring(startpos - 1) keeps "file=" itself, so "...?file=F1.dat"
							' appends ";file=F1.dat", and two rows give ";file=A;file=B".
							sb.Append(drow.Cells("result_url").Value.Substring(startpos - 1))
						End If
					End If
				Next

				appendResponse = ""
				stemp = sb.ToString()

				' Add the search results to the fileset
				If GetHttpDocWithLogin(MascotServerUrl, "client.pl?fileset_append;fileset_id=" & response & stemp, appendResponse) Then
					' A successful HTTP reply can still carry a failure, signalled by "problem="
					' in its body.
					If appendResponse.Contains("problem=") Then
						MsgBox("Unable to create combined result set: " & appendResponse, MsgBoxStyle.OkOnly, "Mascot Daemon")
						Return ""
					End If
				Else
					MsgBox("Unexpected response from Mascot Server: " & appendResponse, MsgBoxStyle.OkOnly, "Mascot Daemon")
					Return ""
				End If
			Else
				MsgBox("Unrecognised response from Mascot Server: " & response, MsgBoxStyle.OkOnly, "Mascot Daemon")
				Return ""
			End If
		Else
			MsgBox("No response from Mascot Server " & MascotServerUrl, MsgBoxStyle.OkOnly, "Mascot Daemon")
			Return ""
		End If

		' response still holds the fileset_create reply, which is the fileset ID callers pass on
		' to the export.
		Return response
	End Function

	' Export combined results from relevant result ids
	' NB - exports MIME and writes to tmp file
	Private Async Function ExportCombinedResultsAsync(ByVal FilesetID As String) As Task(Of String)

		Dim myurl As String

		Dim sb As StringBuilder

		sb = New StringBuilder()
		sb.Append(MascotServerUrl)
		sb.Append("export_dat_2.pl?fileset=")
		sb.Append(FilesetID)
		sb.Append(";do_export=1")
		sb.Append(";_usecache=0") ' perhaps not strictly necessary, but safe...
		sb.Append(";generate_file=1")
		sb.Append(";generate_mime=1")
		' Both exporters send the same filtering settings so merged and per-file results are
		' filtered alike. Numbers use the invariant culture so a decimal comma never reaches the
		' URL.
		sb.Append(";_ignoreionsscorebelow=-1")
		sb.Append(";_server_mudpit_switch=0.000000001")
		sb.Append(";_sigthreshold=" & dSigThreshPep.ToString(System.Globalization.CultureInfo.InvariantCulture))
		sb.Append(";use_homology=1")

		' A target FDR is sent only when it is positive, so 0 leaves the parameter out.
		If dTargetFDR > 0.0 Then
			sb.Append(";_target_fdr=" & dTargetFDR.ToString(System.Globalization.CultureInfo.InvariantCulture))
		End If

		' The count type is sent only when AtLeastVersion accepts ServerVersion as 2.6 or later.
		' bFDRType True sends "psm" and False sends "seq".
		If AtLeastVersion(ServerVersion, ("2.6")) Then
			' Sort out FDR Type. Mascot Server 2.6 or newer
			If bFDRType Then
				sb.Append(";_fdr_count_type=psm")
			Else
				sb.Append(";_fdr_count_type=seq")
			End If

		End If

		sb.Append(";export_format=CSV")
		sb.Append(";group_family=1")
		sb.Append(";show_decoy=1")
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

		' The session ID is added only when security is enabled and an ID exists.
		If Not sessionID = "" And MascotSecurityEnabled Then
			sb.Append(";sessionID=" & sessionID)
		End If
		myurl = sb.ToString

		' And do it....
		ConfigureHttp()

		Try
			' GetTempFileName creates an empty temp file, which GetRequestMimeAsync deletes unless
			' it becomes the output. Any exception, including the one for a saved error page, is
			' shown here and turned into an empty string.
			Return Await GetRequestMimeAsync(IO.Path.GetTempFileName(), FilesetID, myurl, "Mascot Daemon")

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
			Return ""
		End Try

	End Function


	' Export single search result in mime form
	Private Async Function ExportSingleResultsAsync(resultFile As String) As Task(Of String)

		Dim myurl As String

		Dim sb As StringBuilder

		sb = New StringBuilder()
		sb.Append(MascotServerUrl)
		sb.Append("export_dat_2.pl?file=")
		sb.Append(resultFile)
		sb.Append(";do_export=1")
		sb.Append(";_usecache=0") ' perhaps not strictly necessary, but safe...
		sb.Append(";generate_file=1")
		sb.Append(";generate_mime=1")
		sb.Append(";_ignoreionsscorebelow=-1")
		sb.Append(";_server_mudpit_switch=0.000000001")
		sb.Append(";_sigthreshold=" & dSigThreshPep.ToString(System.Globalization.CultureInfo.InvariantCulture))
		sb.Append(";use_homology=1")

		If dTargetFDR > 0.0 Then
			sb.Append(";_target_fdr=" & dTargetFDR.ToString(System.Globalization.CultureInfo.InvariantCulture))
		End If

		If AtLeastVersion(ServerVersion, ("2.6")) Then
			' Sort out FDR Type. Mascot Server 2.6 or newer
			If bFDRType Then
				sb.Append(";_fdr_count_type=psm")
			Else
				sb.Append(";_fdr_count_type=seq")
			End If

		End If

		sb.Append(";export_format=CSV")

		sb.Append(";group_family=1")
		sb.Append(";search_master=1")
		sb.Append(";pep_seq=1")
		sb.Append(";pep_exp_z=1")
		sb.Append(";pep_var_mod=1")
		sb.Append(";pep_quant=1")
		sb.Append(";show_pep_dupes=1")
		sb.Append(";peptide_master=1")
		sb.Append(";prot_acc=1")
		sb.Append(";prot_hit_num=1")
		sb.Append(";protein_master=1")

		If Not sessionID = "" And MascotSecurityEnabled Then
			sb.Append(";sessionID=" & sessionID)
		End If
		myurl = sb.ToString

		' And do it....
		ConfigureHttp()

		Try
			Return Await GetRequestMimeAsync(IO.Path.GetTempFileName(), resultFile, myurl, "Mascot Daemon")

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
			Return ""
		End Try

	End Function

	' Read a MIME export from the server and write the results part to file
	' Returns the name of the file written
	Private Async Function GetRequestMimeAsync(ByVal tmpFile As String, ByVal resultID As String, ByVal url As String, ByVal caption As String) As Task(Of String)

		Dim outFile As String
		Dim fileMarker As String
		Dim bProgressParts As Boolean
		Dim fnum As Short
		Dim pos As Integer
		Dim line As String
		Dim boundary As String
		Dim ext As String
		Dim progressParts As String()

		outFile = ""
		fileMarker = "xyzzy_foo_bar"
		' For a single file the marker is "filename=" plus the base name of resultID, so
		' "../data/F1.dat" gives "filename=F1". Fileset IDs keep the fixed marker and are matched
		' by the ".csv" test below.
		If Not resultID.Contains("fileset") Then
			fileMarker = "filename=" & IO.Path.GetFileNameWithoutExtension(resultID)
		End If
		bProgressParts = False
		' For servers that AtLeastVersion accepts as 2.7 or later, progress lines are split on
		' commas into fields below.
		If AtLeastVersion(ServerVersion, "2.7") Then
			bProgressParts = True
		End If

		Try
			Using reader As New IO.StreamReader(Await MyHttpClient.GetStreamAsync(url))
				line = ""
				boundary = ""
				' Find the MIME boundary
				Do While Not reader.EndOfStream
					line = reader.ReadLine()
					' The first line starting with "--" becomes the boundary; later lines starting
					' with it are part breaks and are skipped.
					If boundary = "" And line.StartsWith("--") Then
						boundary = line
						Exit Do
					End If
				Loop

				' Report progress until the results part is found
				Do
					line = Await reader.ReadLineAsync()
					If IsNothing(line) Then
						Exit Do
					End If
					If line.StartsWith(boundary) Then
						' Part boundary - nothing to do
					Else
						If line.Contains(fileMarker) Then
							' The extension is everything after the last "=", so a header ending
							' "filename=F1.csv" gives an output name of tmpFile plus ".F1.csv".
							pos = InStrRev(line, "=", -1, CompareMethod.Text)
							ext = Mid(line, pos + 1)
							outFile = tmpFile & "." & ext
							fnum = CShort(FreeFile())
							FileOpen(fnum, outFile, OpenMode.Output)
							Exit Do
						End If
						' A fileset export writes into tmpFile itself, which is why the Finally
						' block keeps tmpFile when outFile equals it.
						If resultID.Contains("fileset") AndAlso line.Contains("filename=") AndAlso line.Contains(".csv") Then
							outFile = tmpFile
							fnum = CShort(FreeFile())
							FileOpen(fnum, outFile, OpenMode.Output)
							Exit Do
						End If
						' Error pages are copied whole into tmpFile before the exception is
						' thrown, so the message can tell the user where to read them.
						If line.Contains("<TITLE>Fatal Error</TITLE>") Or line.Contains("<title>Matrix Science - Not logged in</title>") Or line.Contains("<h1>Software error:</h1>") Then
							' Save the error page for the user
							outFile = tmpFile
							fnum = CShort(FreeFile())
							FileOpen(fnum, outFile, OpenMode.Output)
							PrintLine(fnum, line)
							Do While Not reader.EndOfStream
								line = reader.ReadLine()
								PrintLine(fnum, line)
							Loop
							Throw New Exception("Failed to export search results for " & resultID & ". Details in " & outFile)
						End If
						If bProgressParts Then
							progressParts = line.Split(",".ToCharArray())
							' Five fields are expected. With "x,Searching,45,2,3-->" the label
							' shows "Searching 45% file number 2 of 3", and a 0 in the fourth
							' field shows only the percentage. Lines of any other shape are shown
							' as they are.
							If IsArray(progressParts) AndAlso progressParts.GetUpperBound(0) = 4 Then
								progressParts(4) = progressParts(4).Replace("-->", "")
								If Val(progressParts(3)) = 0 Then
									m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & progressParts(1) & " " & progressParts(2) & "%"
								Else
									m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & progressParts(1) & " " & progressParts(2) & "% file number " & progressParts(3) & " of " & progressParts(4)
								End If
							Else
								m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & line
							End If
						Else
							m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & line
						End If
						' Cancelling returns an empty string, and the Finally block still runs and
						' deletes tmpFile.
						If m_frmProgress.cancelRequest Then
							m_frmProgress.Close()
							Return ""
						End If
					End If
				Loop

				' Skip the part headers
				Do While Not reader.EndOfStream
					line = reader.ReadLine()
					' A MIME part's headers end at the first blank line, so the content starts
					' after it.
					If line = "" Then
						Exit Do
					End If
				Loop

				m_frmProgress.lblSampleMapProgress.Text = "Writing search results to disk"
				If m_frmProgress.cancelRequest Then
					m_frmProgress.Close()
					FileClose(fnum)
					If outFile <> "" Then IO.File.Delete(outFile)
					Return ""
				End If

				' Write out the part up to the closing boundary
				boundary &= "--"
				Do
					line = Await reader.ReadLineAsync()
					If IsNothing(line) Then
						Exit Do
					End If
					If line = boundary Then
						Exit Do
					End If
					PrintLine(fnum, line)
				Loop
				reader.Close()
			End Using
		Catch ex As Exception
			' Only the message is kept, and the exporters show it in a message box.
			Throw New Exception(ex.Message)
		Finally
			' Runs on success, cancel and error alike: it closes the output file and removes the
			' empty temp file unless that file became the output.
			FileClose(fnum)
			If outFile <> tmpFile Then IO.File.Delete(tmpFile)
		End Try

		Return outFile
	End Function

End Class
