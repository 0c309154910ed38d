' Downloads one set of search results from the search server as CSV and writes them to a local
' file. ExportSingleResultsAsync builds the export URL from the form's threshold, FDR and session
' settings. It then hands the URL to GetRequestMimeAsync, which reads the streamed MIME reply line
' by line. That method first finds the boundary, then shows progress lines on m_frmProgress until
' a part header appears, then copies the part body to disk. Error pages in the reply are saved to
' the temp file and raised as exceptions, which the caller shows in a message box.
Imports System.IO

Partial Friend Class frmSampleMap
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns the path of the written CSV, or "" if the export failed or the user cancelled.
    ''' </summary>
    Private Async Function ExportSingleResultsAsync(filePath As String) As Task(Of String)
        Dim sbQuery As New System.Text.StringBuilder

        sbQuery.Append(MascotServerUrl)
        sbQuery.Append("export_dat_2.pl?file=")
        sbQuery.Append(filePath)
        sbQuery.Append(";do_export=1")
        sbQuery.Append(";_usecache=0")
        sbQuery.Append(";generate_file=1")
        sbQuery.Append(";generate_mime=1")
        sbQuery.Append(";_ignoreionsscorebelow=-1")
        sbQuery.Append(";_server_mudpit_switch=0.000000001")
        ' The invariant culture keeps "." as the decimal separator whatever the local settings
        ' are.
        sbQuery.Append(";_sigthreshold=" & Convert.ToString(dSigThreshPep, System.Globalization.CultureInfo.InvariantCulture))
        sbQuery.Append(";use_homology=1")

        ' A target FDR of zero or below leaves the parameter out of the URL.
        If dTargetFDR > 0 Then
            sbQuery.Append(";_target_fdr=" & Convert.ToString(dTargetFDR, System.Globalization.CultureInfo.InvariantCulture))
        End If

        ' The count type is only sent when AtLeastVersion accepts ServerVersion against "2.6";
        ' bFDRType True selects PSM counting, False selects sequence counting.
        If AtLeastVersion(ServerVersion, "2.6") Then
            If bFDRType Then
                sbQuery.Append(";_fdr_count_type=psm")
            Else
                sbQuery.Append(";_fdr_count_type=seq")
            End If
        End If


        sbQuery.Append(";export_format=CSV")
        sbQuery.Append(";group_family=1")
        sbQuery.Append(";search_master=1")
        sbQuery.Append(";pep_seq=1")
        sbQuery.Append(";pep_exp_z=1")
        sbQuery.Append(";pep_var_mod=1")
        sbQuery.Append(";pep_quant=1")
        sbQuery.Append(";show_pep_dupes=1")
        sbQuery.Append(";peptide_master=1")
        sbQuery.Append(";prot_acc=1")
        sbQuery.Append(";prot_hit_num=1")
        sbQuery.Append(";protein_master=1")

        ' The session ID is only added when it is non-empty and security is enabled.
        If sessionID <> "" And MascotSecurityEnabled Then
            sbQuery.Append(";sessionID=" & sessionID)
        End If


        Dim r1 As String = sbQuery.ToString
        ConfigureHttp()

        Try
            ' The temp file's path is the base name for the output; GetRequestMimeAsync may write
            ' to it directly or to "<temp>.<ext>".
            Dim sTempFile As String = Path.GetTempFileName
            Dim sResult As String = Await GetRequestMimeAsync(sTempFile, filePath, r1, "Mascot Daemon")
            ' The empty temp file is removed whenever the result is elsewhere, including a
            ' cancelled export that returns "".
            If sResult <> sTempFile Then File.Delete(sTempFile)
            Return sResult
        Catch ex As Exception
            ' Failures from the request, including error pages, end here as a message box and an
            ' empty result.
            MsgBox(ex.Message, , "Mascot Daemon")
            Return ""
        End Try
    End Function

    Private Async Function GetRequestMimeAsync(sFilePath As String, resfile As String, sURL As String, sUserAgent As String) As Task(Of String)

        Dim sOutFile As String = ""

        ' Fileset results keep this initial value, so their part header is recognised by the later
        ' filename=/.csv branch instead.
        Dim csv_file_name As String = "xyzzy_foo_bar"
        If Not resfile.Contains("fileset") Then
            csv_file_name = "filename=" & Path.GetFileNameWithoutExtension(resfile)
        End If

        Dim bAddCircleBarPercents As Boolean = False
        ' Servers accepted by AtLeastVersion for "2.7" send comma-separated progress lines that
        ' can be parsed into percentages and file counts.
        If AtLeastVersion(ServerVersion, "2.7") Then
            bAddCircleBarPercents = True
        End If

        Dim sOut As Short

        Try

            Using sr As StreamReader = New StreamReader(Await MyHttpClient.GetStreamAsync(sURL))

                Dim input As String = ""
                Dim sBoundary As String = ""
                Dim iEqualsPos As Integer
                Dim sExtension As String

                While Not sr.EndOfStream
                    input = sr.ReadLine()
                    ' The first line starting with "--" is taken as the MIME boundary. Everything
                    ' before it is discarded, unless it is an error page.
                    If sBoundary = "" And input.StartsWith("--") Then
                        sBoundary = input
                        Exit While
                    End If
                    ' Error pages seen before any boundary are copied whole to sFilePath so the
                    ' user can read the details.
                    If input.Contains("<TITLE>Fatal Error</TITLE>") Or input.Contains("<title>Matrix Science - Not logged in</title>") Or input.Contains("<h1>Software error:</h1>") Then
                        sOutFile = sFilePath
                        sOut = FreeFile()
                        FileOpen(sOut, sOutFile, OpenMode.Output)
                        PrintLine(sOut, input)
                        While Not sr.EndOfStream
                            PrintLine(sOut, sr.ReadLine())
                        End While
                        Throw (New Exception("Failed to export search results for " & resfile & ". Details in " & sOutFile))
                    End If
                End While


                ' This is the second phase: progress lines are read until the header of the CSV
                ' part opens an output file.
                While True
                    input = Await sr.ReadLineAsync()

                    If IsNothing(input) Then Exit While

                    If input.StartsWith(sBoundary) Then
                        'Continue
                    ElseIf input.Contains(csv_file_name) Then
                        ' The text after the last "=" in the part header becomes the file
                        ' extension. For example, a header ending "filename=F001234.csv" gives
                        ' "<temp path>.F001234.csv", so the data goes to a sibling file and the
                        ' caller deletes the empty temp file it created.
                        iEqualsPos = InStrRev(input, "=", -1, CompareMethod.Text)
                        sExtension = Mid(input, iEqualsPos + 1)
                        sOutFile = sFilePath & "." & sExtension
                        sOut = FreeFile()
                        FileOpen(sOut, sOutFile, OpenMode.Output)
                        Exit While
                    ElseIf resfile.Contains("fileset") AndAlso input.Contains("filename=") AndAlso input.Contains(".csv") Then
                        'File set or master file
                        sOutFile = sFilePath
                        ' For filesets, the data goes to the temp file itself, so the caller keeps
                        ' it and does not delete it.
                        sOut = FreeFile()
                        FileOpen(sOut, sOutFile, OpenMode.Output)
                        Exit While
                    ElseIf input.Contains("<TITLE>Fatal Error</TITLE>") Or input.Contains("<title>Matrix Science - Not logged in</title>") Or input.Contains("<h1>Software error:</h1>") Then

                        sOutFile = sFilePath
                        sOut = FreeFile()
                        FileOpen(sOut, sOutFile, OpenMode.Output)
                        PrintLine(sOut, input)

                        While Not sr.EndOfStream
                            input = sr.ReadLine()
                            PrintLine(sOut, input)
                        End While


                        Throw (New Exception("Failed to export search results for " & resfile & ". Details in " & sOutFile))
                    Else
                        If bAddCircleBarPercents Then
                            ' For example, "x,Reading,45,2,5-->" splits into five parts and shows
                            ' "Reading 45% file number 2 of 5"; with "0" in the fourth field only
                            ' "Reading 45%" is shown.
                            Dim parts As String() = input.Split(",".ToCharArray)
                            If IsArray(parts) AndAlso parts.GetUpperBound(0) = 4 Then

                                parts(4) = parts(4).Replace("-->", "")

                                If Val(parts(3)) = 0 Then
                                    m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & parts(1) & " " & parts(2) & "%"
                                Else
                                    m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & parts(1) & " " & parts(2) & "% file number " & parts(3) & " of " & parts(4)
                                End If
                            Else
                                m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & input
                            End If
                        Else
                            m_frmProgress.lblSampleMapProgress.Text = "Exporting search results: " & input
                        End If

                        ' The cancel flag is checked after each progress line; returning "" closes
                        ' the progress form and skips writing.
                        If m_frmProgress.cancelRequest Then
                            m_frmProgress.Close()
                            Return ""
                        End If
                    End If
                End While


                'The file name isn't included in the export so look for the first PRT header (blank line)
                While Not sr.EndOfStream
                    ' The remaining part headers are skipped up to the blank line that separates
                    ' them from the CSV body.
                    input = sr.ReadLine()
                    If input = "" Then Exit While
                End While

                m_frmProgress.lblSampleMapProgress.Text = "Writing search results to disk"
                If m_frmProgress.cancelRequest Then
                    m_frmProgress.Close()
                    Return ""
                End If

                'Continue writing
                sBoundary &= "--"
                ' Following MIME framing, the closing delimiter is the boundary plus "--"; every
                ' line before it is copied as CSV data.
                While True
                    input = Await sr.ReadLineAsync()
                    If IsNothing(input) Then
                        Exit While
                    End If
                    If input = sBoundary Then Exit While
                    PrintLine(sOut, input)
                End While

                sr.Close()

            End Using


        Catch ex As Exception
            ' Only the message is passed on, and ExportSingleResultsAsync turns it into the
            ' message box.
            Throw (New Exception(ex.Message))
        Finally
            ' The output file is closed on every path, including error pages, so its contents are
            ' flushed before the caller reads or deletes it.
            FileClose(sOut)
        End Try

        ' This is sFilePath, or sFilePath with the extension from the part header.
        Return sOutFile

    End Function

End Class
