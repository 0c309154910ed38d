' Runs an external peak-list conversion utility for the current job and later collects what it
' produced. ImportGeneric chooses the output extension and FORMAT line from the utility's format,
' builds a command line from the utility's XML argument nodes and starts the process. When stdout
' capture is on, GenericProcOutputHandler writes each captured line into the output file.
' ServiceGeneric is then polled. It waits for the process to exit, closes the capture, applies
' MergeDTA or RenameOutput handling, and either records the peak list in the daemon file table or
' schedules a retry. The two methods share m_GenericProc, m_StdOut, SaveStdOut, SpecialProcessing,
' the bOUT* flags and import_filter_output_extension, so ImportGeneric must have started the
' process before ServiceGeneric reads it.
Imports MascotDataAccess
Imports MascotLib
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Diagnostics

Partial Friend Class clsJob

    'Job identification

    'Analysis parameters

    'MS/MS

    'stdout capture

    Public Function ImportGeneric(ByRef sample_number As Integer) As Boolean
        Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Enter ImportGeneric")

        ' preparation for this step is the same as for MGF
        ' automatically converts DTA|MGF into right one
        Select Case oUtilXmlAccess.GetFormat(import_filter)
            Case "mzML"
                import_filter_output_extension = "mzml"
                sFormat = "FORMAT=mzML (.mzML)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MZML (.MZML)" Then
                    Dim strDetails As String = "Peak list format in search parameters appears to be incorrect"
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                             strDetails, t_CurrentResult)
                End If
            Case "mzData"
                import_filter_output_extension = "xml"
                sFormat = "FORMAT=mzData (.XML)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MZDATA (.XML)" Then
                    Dim strDetails As String = "Peak list format in search parameters appears to be incorrect"
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                             strDetails, t_CurrentResult)
                End If
            Case "DTA"
                import_filter_output_extension = "dta"
                sFormat = "FORMAT=Sequest (.DTA)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "SEQUEST (.DTA)" Then
                    Dim strDetails As String = "Peak list format in search parameters appears to be incorrect"
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                             strDetails, t_CurrentResult)
                End If
            Case "PKL"
                import_filter_output_extension = "pkl"
                sFormat = "FORMAT=Micromass (.PKL)"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MICROMASS (.PKL)" Then
                    Dim strDetails As String = "Peak list format in search parameters appears to be incorrect"
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                             strDetails, t_CurrentResult)
                End If
            ' Any format other than mzML, mzData, DTA or PKL falls through to Mascot generic with
            ' the .mgf extension.
            Case Else
                import_filter_output_extension = "mgf"
                sFormat = "FORMAT=Mascot generic"
                If UCase(GetSearchParameterValue("FORMAT", "")) <> "MASCOT GENERIC" Then
                    Dim strDetails As String = "Peak list format in search parameters appears to be incorrect"
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                             strDetails, t_CurrentResult)
                End If
        End Select

        Dim XmlUtil As XmlNode
        Dim ArgNodes As Object
        Dim namespc As XmlNamespaceManager
        Dim sName As String
        Dim sType As String

        ' The utility's nodes are walked in document order, so arguments appear on the command
        ' line in the order they are declared in the XML.
        ArgNodes = oUtilXmlAccess.GetUtilityNode(import_filter)
        namespc = oUtilXmlAccess.GetNameSpace()

        Dim ArgString As New System.Text.StringBuilder

        'Loop over parameters
        For Each XmlUtil In ArgNodes
            sName = XmlUtil.Name
            If sName = "ddiu:argument" Then
                sType = XmlUtil.SelectSingleNode("ddiu:type", namespc).InnerText
                ' Integer, float, string and combo values are passed as written, while file values
                ' are wrapped in double quotes so paths containing spaces stay one argument.
                If sType = "integer" Or sType = "float" Then
                    ArgString.Append(GenericArgString(XmlUtil, XmlUtil.SelectSingleNode("ddiu:value", namespc).InnerText))
                ElseIf sType = "string" Then
                    ArgString.Append(GenericArgString(XmlUtil, XmlUtil.SelectSingleNode("ddiu:value", namespc).InnerText))
                ElseIf sType = "combo" Then
                    ArgString.Append(GenericArgString(XmlUtil, XmlUtil.SelectSingleNode("ddiu:value", namespc).InnerText))
                ElseIf sType = "file" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & XmlUtil.SelectSingleNode("ddiu:value", namespc).InnerText & """"))
                ElseIf sType = "checkbox" Then
                    ' A checkbox contributes its argument only when the value text is exactly
                    ' "true" (a case-sensitive comparison), and it is passed with an empty value.
                    If XmlUtil.SelectSingleNode("ddiu:value", namespc).InnerText = "true" Then
                        ArgString.Append(GenericArgString(XmlUtil, ""))
                    End If
                ElseIf sType = "INPATH" Then
                    ' Input arguments come from my_data_path; for C:\data\run1.raw, INFILE gives
                    ' "run1.raw" and INDIR gives "C:\data", both quoted.
                    ArgString.Append(GenericArgString(XmlUtil, """" & my_data_path & """"))
                ElseIf sType = "INFILE" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & Path.GetFileName(my_data_path) & """"))
                ElseIf sType = "INDIR" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & Path.GetDirectoryName(my_data_path) & """"))
                ElseIf sType = "OUTPATH" Then
                    ' The bOUT* flags record which output forms the utility was given, and
                    ' ServiceGeneric uses them to decide whether the output must be located and
                    ' moved.
                    ArgString.Append(GenericArgString(XmlUtil, """" & MungFilePath(my_data_path, import_filter_output_extension) & """"))
                    bOUTPATH = True
                ElseIf sType = "OUTFILE" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & Path.GetFileName(MungFilePath(my_data_path, import_filter_output_extension)) & """"))
                    bOUTFILE = True
                ElseIf sType = "OUTDIR" Then
                    ' OUTDIR, ERRDIR and LOGDIR all point at the peak list cache, whereas the PATH
                    ' and FILE forms are derived from the data file through MungFilePath.
                    ArgString.Append(GenericArgString(XmlUtil, """" & my_peak_list_cache & """"))
                    bOUTDIR = True
                ElseIf sType = "ERRPATH" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & MungFilePath(my_data_path, "err") & """"))
                ElseIf sType = "ERRFILE" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & Path.GetFileName(MungFilePath(my_data_path, "err")) & """"))
                ElseIf sType = "ERRDIR" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & my_peak_list_cache & """"))
                ElseIf sType = "LOGPATH" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & MungFilePath(my_data_path, "log") & """"))
                ElseIf sType = "LOGFILE" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & Path.GetFileName(MungFilePath(my_data_path, "log")) & """"))
                ElseIf sType = "LOGDIR" Then
                    ArgString.Append(GenericArgString(XmlUtil, """" & my_peak_list_cache & """"))
                End If
            ElseIf sName = "ddiu:description" Then
                ' The description names the utility in every later log message and falls back to
                ' the import_filter name when it is blank.
                import_filter_description = XmlUtil.InnerText
                If import_filter_description = "" Then import_filter_description = import_filter
            ElseIf sName = "ddiu:save_stdout" Then
                ' SaveStdOut decides whether the utility's standard output is redirected and
                ' written as the peak list itself.
                SaveStdOut = CBool(XmlUtil.InnerText)
            ElseIf sName = "ddiu:special_processing" Then
                ' SpecialProcessing and the original_path template are read only later, by
                ' ServiceGeneric, after the utility exits.
                SpecialProcessing = XmlUtil.InnerText
                If Not XmlUtil.Attributes.Item("original_path") Is Nothing Then
                    original_path = XmlUtil.Attributes.GetNamedItem("original_path").Value
                End If
            End If
        Next XmlUtil

        ' This only warns. The existing file is replaced either by the capture writer, which opens
        ' without append, or by the utility or the later merge or move.
        If IO.File.Exists(MungFilePath(my_data_path, import_filter_output_extension)) Then
            Dim strDetails As String = "Output file already exists (" &
                MungFilePath(my_data_path, import_filter_output_extension) & ") and will be over-written"
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                     strDetails, t_CurrentResult)
        End If
        Try
            ' Stale DTA files are removed before the run so that the later merge picks up only
            ' this run's output; errors here, for example when nothing matches the pattern, are
            ' ignored.
            If SpecialProcessing = "MergeDTA" Then
                Try
                    Kill(Path.Combine(my_peak_list_cache, "*.DTA"))
                Catch ex As Exception
                    ' Ignore
                End Try
            End If
            Dim GenericArgs As String = ArgString.ToString
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file,
                                     "Begin " & import_filter_description & " processing",
                                     t_CurrentResult)
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file,
                                     "Command line: " & import_filter_path & GenericArgs,
                                     t_CurrentResult)
            'Launch format converson with redirection of standard output
            Dim oProcStart As New ProcessStartInfo(import_filter_path)
            ' The utility runs without a visible window.
            oProcStart.CreateNoWindow = True
            oProcStart.WindowStyle = ProcessWindowStyle.Hidden
            m_GenericProc = New Process
            ' Arguments are set only when at least one argument produced text.
            If Not String.IsNullOrEmpty(GenericArgs) Then oProcStart.Arguments = GenericArgs
            ' Redirecting standard output requires UseShellExecute to be False.
            If SaveStdOut Then
                oProcStart.UseShellExecute = False
                oProcStart.RedirectStandardOutput = True
            End If
            ' A start failure logs MDS1103 and leaves the function returning False, because
            ' ImportGeneric is only set True at the end.
            Try
                m_GenericProc.StartInfo = oProcStart
                m_GenericProc.Start()
            Catch ex As System.Exception
                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                         "(MDS1103) Failed to execute " & import_filter_description & ": " & ex.Message,
                                         t_CurrentResult)
                Exit Function
            End Try
            If SaveStdOut Then
                ' The handler is attached after Start, but no lines are read until
                ' BeginOutputReadLine, so none are lost.
                AddHandler m_GenericProc.OutputDataReceived, AddressOf GenericProcOutputHandler
            End If
            Try
                ' Reading Id throws when the process has no live id, which is treated as a launch
                ' failure (MDS1104, return False).
                Dim procid As Integer = m_GenericProc.Id
            Catch ex As System.Exception
                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                         "(MDS1104) Failed to launch " & import_filter_description,
                                         t_CurrentResult)
                Exit Function
            End Try
            If SaveStdOut Then
                ' The writer must exist before asynchronous reading begins, because each output
                ' event writes straight to m_StdOut.
                m_StdOut = New System.IO.StreamWriter(MungFilePath(my_data_path, import_filter_output_extension), False)
                m_GenericProc.BeginOutputReadLine()
            End If
            ' my_job_import_generic marks the conversion as in progress for ServiceGeneric.
            my_job_import_generic = True
            ImportGeneric = True
        Catch excT As System.Exception
            ' Any other exception is logged as MDS1037 and the function returns False.
            Dim sMessageT As String = "(MDS1037) " & excT.Message
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                     sMessageT, t_CurrentResult)
            Exit Try
        End Try
    End Function

    Protected Sub GenericProcOutputHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
        ' Each line is raised through an event while asynchronous reading is active; the final
        ' event at end of stream carries Nothing as its data.
        m_StdOut.WriteLine(outLine.Data)
    End Sub

    Public Function ServiceGeneric() As Boolean
        Console.WriteLine(CStr(Now) & " " & CStr(uID) & " Enter ServiceGeneric")
        Dim sNextFileName As String

        ' A pending pause request abandons this step: it clears the request, pauses the task and
        ' drops the in-progress flag, and the method returns False.
        If PleasePause Then
            ' We just gave up on this step
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file,
                                     "Import abandoned", t_CurrentResult)
            PleasePause = False
            PauseTask()
            my_job_import_generic = False
            ServiceGeneric = False
        ElseIf Not m_GenericProc.HasExited Then
            ' Not ready yet
            ServiceGeneric = False
        Else
            ' Do it
            my_job_import_generic = False
            ' upload_path stays empty unless a usable peak list is found below, and that emptiness
            ' later selects the retry path.
            upload_path = ""
            ' The captured output is closed whatever the exit code.
            If SaveStdOut Then
                ' Let the redirected output drain before closing the writer
                m_GenericProc.WaitForExit()
                m_StdOut.Flush()
                m_StdOut.Close()
                m_StdOut = Nothing
            End If
            ' A non-zero exit code skips all peak list handling and goes straight to the retry path.
            If m_GenericProc.ExitCode = 0 Then
                If SpecialProcessing = "MergeDTA" Then
                    'Write DTAs to upload file
                    Using objWriter As TextWriter = New StreamWriter(MungFilePath(my_data_path, "mgf"), False, System.Text.Encoding.UTF8)
                        ' Dir is called first with the pattern and then with no arguments to fetch
                        ' the next match until it returns an empty string. The ReadOnly attribute
                        ' adds read-only files to the normal ones.
                        sNextFileName = Dir(Path.Combine(my_peak_list_cache, "*.DTA"), FileAttribute.ReadOnly)
                        Do While sNextFileName <> ""
                            ' Each reformatDTA call writes that DTA's content into objWriter.
                            Dim dta_combined_args As String = reformatDTA(Path.Combine(my_peak_list_cache, sNextFileName), objWriter)
                            sNextFileName = Dir()
                        Loop
                    End Using
                    Try
                        ' The merged DTAs are removed so a later run starts from an empty cache,
                        ' and deletion errors are ignored.
                        Kill(Path.Combine(my_peak_list_cache, "*.DTA"))
                    Catch excT As Exception
                        ' Ignore
                    End Try
                ElseIf SpecialProcessing = "RenameOutput" Then
                    ' Renaming is needed only when the utility was given neither OUTPATH nor both
                    ' OUTDIR and OUTFILE, meaning it chose its own output name. That name is
                    ' rebuilt from the original_path template.
                    If Not bOUTPATH Then
                        If Not bOUTDIR Or Not bOUTFILE Then
                            'Find file to move
                            Dim strInFile As String = original_path
                            ' Template tokens are replaced from the data path. For
                            ' C:\data\run1.raw, "|FILEPATH|\|FILENAME|.|EXTENSION|" becomes
                            ' "C:\data\run1.raw", and "|FILENAME|.txt" becomes "run1.txt".
                            strInFile = strInFile.Replace("|FILEPATH|", Path.GetDirectoryName(my_data_path))
                            strInFile = strInFile.Replace("|FILENAME|", Path.GetFileNameWithoutExtension(my_data_path))
                            strInFile = strInFile.Replace(".|EXTENSION|", Path.GetExtension(my_data_path))
                            ' With OUTDIR set, a relative template is resolved inside the cache; a
                            ' rooted template is left unchanged by Path.Combine.
                            If bOUTDIR Then
                                strInFile = Path.Combine(my_peak_list_cache, strInFile)
                            End If
                            ' The file-name part is used as a search pattern, so wildcards are
                            ' allowed, but exactly one match is required.
                            Dim sf As String() = Directory.GetFiles(Path.GetDirectoryName(strInFile), Path.GetFileName(strInFile))
                            If sf.Length = 0 Then
                                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                                         "(MDS1190) No peak list found at " & strInFile,
                                                         t_CurrentResult)
                            ElseIf sf.Length > 1 Then
                                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                                         "(MDS1193) Wild card path matches multiple files: " & strInFile,
                                                         t_CurrentResult)
                            Else
                                strInFile = sf(0)
                                If System.IO.File.Exists(strInFile) Then
                                    Try
                                        ' File.Move throws if the destination already exists, and
                                        ' that failure is logged as MDS1191.
                                        IO.File.Move(strInFile, MungFilePath(my_data_path, import_filter_output_extension))
                                        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file,
                                                                 "Moved peak list from " & strInFile & " to " &
                                                                 MungFilePath(my_data_path, import_filter_output_extension),
                                                                 t_CurrentResult)
                                    Catch excT As System.Exception
                                        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                                                 "(MDS1191) Unable to move peak list " & strInFile &
                                                                 ": " & excT.Message, t_CurrentResult)
                                    End Try
                                Else
                                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                                             "(MDS1190) No peak list found at " & strInFile,
                                                             t_CurrentResult)
                                End If
                            End If
                        End If
                    End If
                End If

                ' A peak list counts as produced only if it is longer than 3 bytes. Its path is
                ' then stored on the file record, and failing to save that row abandons the step.
                If IO.File.Exists(MungFilePath(my_data_path, import_filter_output_extension)) Then
                    If New FileInfo(MungFilePath(my_data_path, import_filter_output_extension)).Length > 3 Then
                        upload_path = MungFilePath(my_data_path, import_filter_output_extension)
                        t_CurrentFile.peak_list = upload_path
                        Using con As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                            Dim tblFiles As New DaemonFileTable(con, uID)
                            If Not TryToUpdateRow(tblFiles, t_CurrentFile) Then
                                Return AbandonGeneric()
                            End If
                        End Using
                    Else
                        ' A file of 3 bytes or fewer is rejected and logged as MDS1163, so
                        ' upload_path stays empty and the retry path follows.
                        Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                                 "(MDS1163) Zero length output from " & import_filter_description,
                                                 t_CurrentResult)
                    End If
                Else
                    ' A missing output file is logged as MDS1164 and also leads to the retry path.
                    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                             "(MDS1164) No output from " & import_filter_description,
                                             t_CurrentResult)
                End If
            Else
                ' Any non-zero exit code is reported as a presumed crash, with no output handling
                ' attempted.
                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file,
                                         "(MDS1165) " & import_filter_description & " exited without error message, presume crashed",
                                         t_CurrentResult)
            End If

            ' No usable output: the file's next_action is reset, the row is saved, and the next
            ' attempt is scheduled no_data_delay seconds ahead. For example, 300 gives
            ' 300/3600/24, about 0.00347 days, which is five minutes.
            If upload_path = "" Then
                ' No data - retry a while later
                t_CurrentFile.next_action = dtYearZero
                Using con As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim tblFiles As New DaemonFileTable(con, uID)
                    If Not TryToUpdateRow(tblFiles, t_CurrentFile) Then
                        Return AbandonGeneric()
                    End If
                End Using
                next_class_action = Date.FromOADate(Now.ToOADate + no_data_delay / 3600 / 24)
                ServiceGeneric = False
            Else
                Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file,
                                         "End processing with " & import_filter_description,
                                         t_CurrentResult)
                ' True tells the caller that the import step is complete and upload_path holds the
                ' peak list.
                ServiceGeneric = True
            End If
        End If
    End Function

End Class
