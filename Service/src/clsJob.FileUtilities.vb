' Helpers for a clsJob search task that read search parameters, filter peptide-mass-fingerprint
' data, find and expand monitored files and folders, size and probe files, name peak-list cache
' files and merge several peak lists into one MGF file. GetSearchParameterValue is the common
' reader: FilterOutStopMasses calls it for the search type, mass type and tolerance, and
' MergeDataFiles calls it for a data format. FindFile and ExpandFolder fill caller-owned
' dictionaries keyed by full path, and Verify4Monitor runs FindFile before probing each file it
' found. Most members log failures through g_Log with an MDS code and return a neutral value
' rather than throwing.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports MascotLib
Imports MascotDataAccess

Partial Friend Class clsJob

    ''' <summary>
    ''' Only PMF searches are filtered: sData is rebuilt without any positive-mass line that lies
    ''' within tolerance of a mass from the stop-mass file in myAppDataPath, so the caller's string
    ''' is replaced.
    ''' </summary>
    Protected Sub FilterOutStopMasses(ByRef sData As String)
        On Error GoTo HandleError

        If UCase$(GetSearchParameterValue("SEARCH", sData)) = "PMF" Then

            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Filtering out stop masses", t_CurrentResult)

            ' Index into the two comma-separated columns of a stop-mass line: 0 picks the first
            ' (monoisotopic) column, and any other MASS value picks the second.
            Dim mass_type As Short
            If UCase$(GetSearchParameterValue("MASS", sData)) = "MONOISOTOPIC" Then
                mass_type = 0
            Else
                mass_type = 1
            End If
            ' Starts with 101 slots; after the 101st stop mass iStops is 101, exceeds the upper
            ' bound 100, and the array grows to 0..201.
            Dim stop_masses(100) As Single
            Dim iStops As Short = 0
            Using FStopFile As TextReader = New StreamReader(IO.Path.Combine(myAppDataPath, "Mascot_Daemon_PMF_stop_masses.txt"))

                Dim sStopLine As String = FStopFile.ReadLine
                While Not sStopLine Is Nothing
                    ' Lines starting with # are skipped, and so is any line without a comma,
                    ' because Split then gives a single element.
                    If Left$(sStopLine, 1) <> "#" Then
                        Dim words As String() = Split(sStopLine, ",", 2)
                        If IsArray(words) Then
                            If UBound(words) = 1 Then
                                stop_masses(iStops) = Val(Trim$(words(mass_type)))
                                iStops = iStops + 1
                                If iStops > UBound(stop_masses) Then
                                    ReDim Preserve stop_masses(iStops + 100)
                                End If
                            End If
                        End If
                    End If
                    sStopLine = FStopFile.ReadLine
                End While

                FStopFile.Close()
                ' With no stop masses read, sData is returned untouched.
                If iStops = 0 Then Exit Sub

                ' Trims the spare slots so only the iStops masses read remain.
                ReDim Preserve stop_masses(iStops - 1)

                Dim tol As Single = GetSearchParameterValue("TOL", sData)
                Dim tolu As String = GetSearchParameterValue("TOLU", sData).ToUpper

                Dim DataLines As String()
                Dim EOLstring As String
                ' Rebuilt data keeps whatever line ending the input used, with CRLF taking
                ' precedence.
                If InStr(sData, vbCrLf) <> 0 Then
                    EOLstring = vbCrLf
                Else
                    EOLstring = vbLf
                End If
                DataLines = Split(sData, EOLstring)
                sData = ""
                If IsArray(DataLines) Then
                    Dim i As Short
                    For i = 0 To UBound(DataLines)
                        ' Test each mass in turn
                        Dim bIsStopMass As Boolean = False
                        Dim dMass As Single = Val(DataLines(i))
                        ' Lines whose Val is not positive, such as parameter or header lines, are
                        ' never tested and are always kept.
                        If dMass > 0 Then
                            For J As Short = 0 To iStops - 1
                                ' The allowed gap comes from tolVal for the TOL value and TOLU
                                ' unit at this line's mass, and the first stop mass within it ends
                                ' the search.
                                If Math.Abs(dMass - stop_masses(J)) <= tolVal(tol, tolu, dMass) Then
                                    ' A set bIsStopMass means the line matched a stop mass and is left
                                    ' out of sData.
                                    bIsStopMass = True
                                    Exit For
                                End If
                            Next J
                        End If
                        If Not bIsStopMass Then
                            ' Every kept line, the last one included, is followed by EOLstring.
                            sData = sData & DataLines(i) & EOLstring
                        End If
                    Next i
                End If
            End Using
        End If
        Exit Sub

HandleError:
        ' On failure the error is logged and sData keeps whatever had been rebuilt when it failed.
        Dim strError As String = "(MDS1039) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strError, t_CurrentResult)

    End Sub

    ''' <summary>
    ''' Returns the text after NAME= on the matching line of sData, matched case-insensitively; when
    ''' no such line exists it falls back to the MIME form in strMimeProto, and it returns an empty
    ''' string when neither holds the parameter.
    ''' </summary>
    Protected Function GetSearchParameterValue(ByRef parameterName As String, ByRef sData As String) As String
        On Error GoTo HandleError

        Dim strValue As String = ""
        Dim iEnd As Integer
        Dim iStart As Integer
        Dim lineEnding As String

        ' The line ending found in sData is used both to anchor the name to a line start and to
        ' find the end of the value.
        If InStr(sData, vbCrLf) <> 0 Then
            lineEnding = vbCrLf
        ElseIf InStr(sData, vbLf) <> 0 Then
            lineEnding = vbLf
        Else
            lineEnding = ""
        End If

        ' Example: in "COM=x" & vbCrLf & "MASS=Monoisotopic" & vbCrLf, MASS gives iStart 6, the
        ' "=" is at 12 and the next CRLF at 25, so Substring(12, 12) yields "Monoisotopic".
        iStart = InStr(1, sData, lineEnding & parameterName & "=", vbTextCompare)
        If iStart = 0 Then
            iStart = InStr(1, sData, parameterName & "=", vbTextCompare)
            ' A name without a preceding line ending counts only at the very start of sData, so a
            ' name embedded mid-line, such as in XMASS=, is not taken.
            If iStart <> 1 Then iStart = 0
        End If
        If iStart > 0 Then
            iStart = InStr(iStart, sData, "=", vbTextCompare)
            iEnd = InStr(iStart, sData, lineEnding, vbTextCompare)
            If iEnd = 0 Then iEnd = Len(sData) + 1
            ' The 1-based position of "=" equals the 0-based index of the first value character,
            ' so the value runs up to but not including the line ending.
            strValue = sData.Substring(iStart, iEnd - (iStart + 1))
        Else
            ' Fallback: in a multipart form the value follows the Content-Disposition header line
            ' and one blank line.
            iStart = InStr(1, strMimeProto, "Content-Disposition: form-data; name=""" & parameterName & """", vbTextCompare)
            If iStart = 0 Then
                Return strValue
            End If

            ' Adding 4 skips the CRLF that ends the header line and the CRLF of the blank line,
            ' landing on the first character of the value.
            iStart = InStr(iStart, strMimeProto, vbCrLf, vbTextCompare) + 4
            If iStart = 0 Then
                Return strValue
            End If

            iEnd = InStr(iStart, strMimeProto, vbCrLf, vbTextCompare)
            If iEnd = 0 Then
                Return strValue
            End If

            ' iStart is 1-based, hence the minus one for Substring; the value stops before the
            ' next CRLF.
            strValue = strMimeProto.Substring(iStart - 1, iEnd - iStart)
        End If

        Return strValue

HandleError:
        Dim strError As String = "(MDS1040) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", strError, False)

        Return strValue
    End Function

    ''' <summary>
    ''' Counts entries in sFol matching the sFile pattern, either folders or normal files as
    ''' FindFolders selects, and adds each match whose full path is not in monitor_list to
    ''' new_file_list; the count also includes matches that are already monitored, and with
    ''' sub_directories it recurses and adds the counts from each subfolder.
    ''' </summary>
    Protected Function FindFile(sFol As String, ByRef sFile As String, ByRef monitor_list As Dictionary(Of String, String), ByRef new_file_list As Dictionary(Of String, String), ByRef sub_directories As Boolean, ByRef FindFolders As Boolean) As Integer

        On Error GoTo HandleError

        ' A trailing separator is ensured so that sFol can be treated as a folder path.
        If Right$(sFol, 1) <> DirSepChar Then
            sFol = sFol & DirSepChar
        End If

        Dim new_file_count As Integer = 0

        If Directory.Exists(sFol) Then
            Dim sEachFile, sFileName As String

            ' Does the file match the given filter.
            If FindFolders Then
                sEachFile = Dir$(IO.Path.Combine(sFol, sFile), FileAttribute.Directory)
            Else
                sEachFile = Dir$(IO.Path.Combine(sFol, sFile), FileAttribute.Normal)
            End If
            ' Dir$() with no arguments continues the enumeration begun above; this loop finishes
            ' before any recursion because the recursive call starts a new Dir$ enumeration.
            Do While sEachFile <> ""
                sFileName = IO.Path.Combine(sFol, sEachFile)
                If ((FindFolders And sEachFile <> "." And sEachFile <> "..") And ((GetAttr(sFileName) And FileAttribute.Directory) = FileAttribute.Directory) Or Not FindFolders) Then
                    new_file_count = new_file_count + 1
                    If Not monitor_list.ContainsKey(sFileName) Then
                        new_file_list.Add(sFileName, sFileName)
                    End If
                End If
                sEachFile = Dir$()
            Loop

            ' check if directory contains directories
            If Directory.GetDirectories(sFol).Length > 0 And sub_directories Then
                Dim aryDirectory As String() = Directory.GetDirectories(sFol)
                For Each folderName As String In aryDirectory
                    ' Subfolders already in new_file_list, such as those matched above when
                    ' FindFolders is set, are not descended into.
                    If new_file_list.ContainsKey(folderName) Then
                        ' we've already seen it - ignore it
                    Else
                        ' Pumping messages keeps the service responsive during deep scans and lets
                        ' a shutdown request end the scan early with a partial count.
                        Application.DoEvents()
                        If ShuttingDown Then
                            Return new_file_count
                        End If
                        new_file_count = new_file_count + FindFile(folderName, sFile, monitor_list, new_file_list, sub_directories, FindFolders)
                    End If
                Next folderName
            End If

        End If

        Return new_file_count

HandleError:
        Dim strError As String = "(MDS1058) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", strError, False)
        ' After an error the count so far is returned, and entries already added to new_file_list
        ' stay there.
        Return new_file_count
    End Function

    ''' <summary>
    ''' Expands a path with wildcards in its folder names breadth-first: each component after the
    ''' root is a search pattern for GetDirectories at that depth, and the folders found at the last
    ''' depth are added to folder_list.
    ''' </summary>
    Protected Function ExpandFolder(sFol As String, ByRef folder_list As Dictionary(Of String, String)) As String
        ' Assumes you've already checked that you are interested in sub directories.
        If folder_list Is Nothing Then
            Throw New ArgumentException("ExpandFolder called with null folder list")
        End If

        Dim folder_root As String = Path.GetPathRoot(sFol)
        ' Example: "C:\data\run*\*" gives root "C:\" and ParsedPath "data\run*", because trailing
        ' stars and then separators are trimmed; the run* pattern inside keeps its star.
        Dim ParsedPath As String = sFol.Remove(0, folder_root.Length).TrimEnd("*".ToCharArray).TrimEnd(DirSepChar.ToCharArray)
        Dim folder_bits As String() = ParsedPath.Split(DirSepChar.ToCharArray)
        Dim the_tree As List(Of String)

        Dim NextFolders As New List(Of String)
        Dim Index As Integer = 0
        the_tree = New List(Of String)
        the_tree.Add(folder_root)
        While the_tree IsNot Nothing
            ' Each pass collects every match of the current pattern under all folders found at the
            ' previous depth; a depth with no matches leaves later passes with nothing to search,
            ' and folder_list gets nothing.
            For Each TreeLimb As String In the_tree
                NextFolders.AddRange(Directory.GetDirectories(TreeLimb, folder_bits(Index), SearchOption.TopDirectoryOnly))
            Next
            If Index < (folder_bits.Length - 1) Then
                Index = Index + 1
                the_tree = NextFolders
                NextFolders = New List(Of String)
            Else
                For Each TreeLimb As String In NextFolders
                    ' folder_list.Add throws if a folder is already present.
                    folder_list.Add(TreeLimb, TreeLimb)
                Next TreeLimb
                the_tree = Nothing
            End If

        End While

        ' Returns the text after the last separator of the original path, "*" in the example
        ' above.
        Return sFol.Substring(sFol.LastIndexOf(New String(DirSepChar.ToCharArray)) + 1)
    End Function

    ''' <summary>
    ''' True only with the Mascot Distiller import filter when the second comma-separated field of
    ''' filter_options is one of the codes 2, 5, 6, 9, 12 or 13.
    ''' </summary>
    Protected Function DataFileIsFolder() As Boolean
        On Error Resume Next

        DataFileIsFolder = False
        If import_filter = "Mascot Distiller" Then
            Dim filter_words As String() = Split(filter_options, ",")
            If IsArray(filter_words) Then
                If CInt(filter_words(1)) = 2 _
                                        Or CInt(filter_words(1)) = 5 _
                                        Or CInt(filter_words(1)) = 6 _
                                        Or CInt(filter_words(1)) = 9 _
                                        Or CInt(filter_words(1)) = 12 _
                                        Or CInt(filter_words(1)) = 13 Then
                    DataFileIsFolder = True
                End If
            End If
        End If

        Return DataFileIsFolder
    End Function

    ''' <summary>
    ''' Marks the current search as abandoned: searching is cleared, the error is logged, and the
    ''' file row is saved with next_action set to dtYearZero.
    ''' </summary>
    Protected Sub AbandonSearch()
        On Error GoTo HandleError
        my_job_searching = False

        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1166) Abandoning search", t_CurrentResult)
        t_CurrentFile.next_action = dtYearZero

        ' Update record in DaemonFile table
        Using dbMascot As MascotDBConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim dtDaemonFile As DaemonFileTable = New DaemonFileTable(dbMascot, uID)
            ' If the row cannot be saved the method returns before any pending pause is handled.
            If Not TryToUpdateRow(dtDaemonFile, t_CurrentFile) Then Exit Sub
        End Using

        ' A pause requested during the search is carried out only after the row is saved.
        If PleasePause Then
            PleasePause = False
            PauseTask()
        End If
        Exit Sub

HandleError:
        Dim AdditionalInfo As String = "(MDS1065) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, AdditionalInfo, t_CurrentResult)
        ' On any error the flags are cleared and the task is paused regardless of whether a pause
        ' was requested.
        Resume CleanUp
CleanUp:
        On Error Resume Next
        my_job_searching = False
        PleasePause = False
        PauseTask()
    End Sub

    ''' <summary>
    ''' Returns the size of a file or folder in bytes, made negative when any file cannot be opened
    ''' for reading, or when probing raises an exception, and 0 when the path does not exist; a
    ''' negative result means the data is not yet ready.
    ''' </summary>
    Protected Function Verify4Monitor(filename As String) As Integer
        Dim dicFilesToInclude As New StringDictionary
        Dim sFileScope As New StringDictionary
        Dim iFileCount As Integer
        Dim iTotalFiles As Integer = 0
        Dim iFilesStatus As Short = 1
        If Directory.Exists(filename) Then
            Try
                ' Every file in the tree is gathered with the "*" pattern and an empty scope, so
                ' all of them are probed.
                iFileCount = Me.FindFile(filename, "*", sFileScope, dicFilesToInclude, True, False)
                iTotalFiles = TruncateLong(Utilities.GetFolderSize(filename, True))
            Catch ex As Exception
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, filename, "(MDS1178) " & ex.Message, t_CurrentResult)
                Return iTotalFiles
            End Try
        Else
            If File.Exists(filename) Then
                dicFilesToInclude.Add(filename, filename)
                iTotalFiles = TruncateLong(New System.IO.FileInfo(filename).Length)
            Else
                Return 0
            End If
        End If
        Dim bFil As String
        Try
            For Each bFil In dicFilesToInclude.Keys
                Dim iFnum As Short = CShort(FreeFile())
                ' Opening and closing each file with shared read access tests that it can be read
                ' at this moment.
                FileOpen(iFnum, bFil, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                FileClose(iFnum)
                If Err.Number <> 0 Then
                    iFilesStatus = -1
                    Exit For
                End If
            Next
        Catch e As Exception
            ' A file that cannot be opened, such as one locked by another process, is not ready.
            Dim Message As String = "(MDS1066) " & e.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, filename, Message, t_CurrentResult)
            Return -iTotalFiles
        End Try
        ' iFilesStatus is 1 or -1, so this only sets the sign of the size.
        iTotalFiles = iTotalFiles * iFilesStatus
        Return iTotalFiles
    End Function

    ''' <summary>
    ''' Values inside the Int32 range are returned unchanged; larger values are replaced by the
    ''' absolute value of their hash code, so they still give a non-negative number.
    ''' </summary>
    Protected Overloads Function TruncateLong(value As Long) As Integer
        If value >= Int32.MinValue And value <= Int32.MaxValue Then
            Return CInt(value)
        Else
            Return Math.Abs(value.GetHashCode)
        End If
    End Function

    ''' <summary>
    ''' Builds the cache path "&lt;16 hex chars&gt;___name[.sample][.ext]" under my_peak_list_cache,
    ''' e.g. "D:\runs\a.raw" with sample 3 and ext "mgf" gives "&lt;hash&gt;___a.raw.3.mgf".
    ''' </summary>
    Protected Function MungFilePath(Path As String, ByRef ext As String) As String
        ' Mung in some results file name details so that we can find peak list files cache from
        ' different files on different dates. Avoid clashes with file in same directory on different
        ' drives by using the path as well.
        Dim outFile As String = IO.Path.GetFileName(Path)
        ' Only the directory part is hashed, so the same file name in different folders or on
        ' different drives gives different cache names.
        Dim inPath As String = IO.Path.GetDirectoryName(Path)

        ' The sample number is added only when one is set, so several samples from one file get
        ' separate cache entries.
        If t_CurrentFile.sample_number IsNot Nothing Then outFile &= "." & t_CurrentFile.sample_number.ToString
        If ext <> "" Then outFile &= "." & ext

        Dim md5Hasher As MD5 = MD5.Create()
        Dim hashValue() As Byte = md5Hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(inPath))

        ' Create a new Stringbuilder to collect the bytes
        ' and create a string.
        Dim sBuilder As New StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer
        ' Only the first 8 of the 16 MD5 bytes are used, giving 16 hex characters.
        For i = 0 To 7
            sBuilder.Append(hashValue(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return IO.Path.Combine(my_peak_list_cache, sBuilder.ToString & "___" & outFile)
    End Function

    ''' <summary>
    ''' Returns the file length minus any trailing 0x1A bytes, or 0 for an empty name or a file
    ''' shorter than 2 bytes.
    ''' </summary>
    Protected Function bytes2get(ByRef infile As String) As Integer
        On Error GoTo HandleError

        bytes2get = 0
        If infile = "" Then
            Exit Function
        End If

        Dim FileFree As Short = CShort(FreeFile())
        FileOpen(FileFree, infile, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)

        Dim end_byte As Byte
        If LOF(FileFree) < 2 Then
            ' file cannot be of zero length
            FileClose(FileFree)
            FileFree = 0
            Exit Function
        End If

        ' File length shouldn't exceed 2Gb (REALLY big) as we will run out of memory.
        bytes2get = CInt(LOF(FileFree))
        ' Do not include any trailing \x1A characters (other programs sometimes write these when merging)
        While bytes2get > 0
            ' In Binary mode positions are 1-based, so reading at bytes2get reads the current last
            ' byte; a 100-byte file ending in two 0x1A bytes gives 98.
            FileGet(FileFree, end_byte, bytes2get)
            If end_byte = 26 Then
                bytes2get = bytes2get - 1
            Else
                Exit While
            End If
        End While
        FileClose(FileFree)
        FileFree = 0
        Return bytes2get

HandleError:
        ' Can't open file or locked
        Dim strError As String = "(MDS1073) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, strError, t_CurrentResult)
        ' After an error the file is closed if still open and whatever length had been computed is
        ' returned.
        Resume CloseFile
CloseFile:
        ' Not going to do anything about an error when trying to close the file
        ' other than make sure it's closed.
        On Error Resume Next
        If FileFree <> 0 Then
            FileClose(FileFree)
        End If
        Return bytes2get
    End Function

    ''' <summary>
    ''' Concatenates every task file's peak list into one MGF in the cache and adds a row for it.
    ''' Returns False on an unmergeable format, a read or write error, shutdown, pause or a failed
    ''' insert.
    ''' </summary>
    Protected Function MergeDataFiles() As Boolean
        Dim blnMergedOK As Boolean = False
        Dim decBytes As Decimal
        Dim strPath, strType As String
        Dim strLine As String = String.Empty
        Dim ThisFile As DaemonFileRow
        Dim newFile As DaemonFileRow

        ' Entry is written to the console as well as the log.
        Console.WriteLine(Now() & " " & uID & " Enter MergeDataFiles")

        ' From here, a failing statement, such as a read or write error, ends the merge unfinished.
        On Error GoTo HandleError
        ' Merge them all together
        Dim chunkFile = Path.Combine(my_peak_list_cache, "mascot_daemon_merge.mgf")

        Dim dbMascot As MascotDBConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
        Using dbMascot
            Dim dtDaemonFile = New DaemonFileTable(dbMascot, uID)
            ' Rows are reloaded so the merge sees the task's current files.
            dtDaemonFile.Reload()
            Using writer As TextWriter = New StreamWriter(chunkFile, False, Encoding.UTF8)
                ' After merging peak lists, insert into the table a new file entry for
                ' the merged file

                For Each ThisFile In dtDaemonFile
                    strPath = GetLocalName(Utilities.GetFieldOrDefault(ThisFile.peak_list, ""))
                    strType = "Mascot generic"
                    ' With no peak list and no import filter the data file itself is merged, using
                    ' the FORMAT value; with an empty sData that value comes from the MIME form.
                    If strPath = "" And import_filter = "--- None ---" Then
                        ' No need to make a peak list file for a Mascot Generic data file
                        strPath = GetLocalName(ThisFile.file_name)
                        strType = GetSearchParameterValue("FORMAT", "")
                    End If

                    ' The merge output itself is skipped by name (23 characters), and the emptied
                    ' path then fails File.Exists.
                    If LCase(Right(strPath, 23)) = "mascot_daemon_merge.mgf" Then
                        strPath = ""
                        strType = ""
                    End If
                    If File.Exists(strPath) Then
                        decBytes = New FileInfo(strPath).Length
                        If decBytes > 0 Then
                            ' Convert the file to Mascot generic in memory
                            ' and write it into the combined file
                            Select Case strType
                                Case "Mascot generic"
                                    Using streamReader As TextReader = New StreamReader(strPath)
                                        strLine = streamReader.ReadLine()
                                        ' Everything before the first BEGIN IONS line is skipped;
                                        ' if the file ends first, nothing from it is written.
                                        Do While streamReader.Peek() >= 0 AndAlso LCase(Left(strLine, 10)) <> "begin ions"
                                            strLine = streamReader.ReadLine()      'look for start of mgf
                                        Loop
                                        If Not (streamReader.Peek < 0) Then
                                            writer.WriteLine(strLine)
                                            Dim linesIn(65529) As Char
                                            ' The rest of the file is copied in 65530-character
                                            ' blocks; a short read shrinks the buffer so that no
                                            ' stale characters from the previous block are
                                            ' written.
                                            Dim linesRead As Integer = streamReader.Read(linesIn, 0, 65530)
                                            If linesRead < 65530 Then ReDim Preserve linesIn(linesRead - 1)
                                            strLine = New String(linesIn)
                                            While linesRead = 65530
                                                writer.Write(strLine)
                                                linesRead = streamReader.Read(linesIn, 0, 65530)
                                                If linesRead < 65530 Then ReDim Preserve linesIn(linesRead - 1)
                                                strLine = New String(linesIn)
                                            End While
                                            ' Do not include any trailing \x1A characters (other programs sometimes write these when merging)
                                            While Len(strLine) > 0
                                                If AscW(Right(strLine, 1)) = 26 Then
                                                    strLine = Left(strLine, Len(strLine) - 1)
                                                Else
                                                    Exit While
                                                End If
                                            End While
                                            writer.Write(strLine)
                                            writer.WriteLine()
                                        End If                   ' if not EOF after reading!
                                    End Using
                                ' These formats are converted to MGF while writing, by the
                                ' reformat helpers.
                                Case "Sequest (.DTA)" : reformatDTA(strPath, writer)
                                Case "Finnigan (.ASC)" : reformatASC(strPath, writer)
                                Case "Micromass (.PKL)" : reformatPKL(strPath, writer)
                                Case Else
                                    ' Any other format stops the merge with False and adds no row.
                                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, "", "(MDS1182) File format cannot be merged in Daemon: " & strType, False)
                                    Return blnMergedOK
                            End Select
                        End If
                    End If
                    ' Shutdown or pause is checked after each file, and either ends the merge with
                    ' False and no new row.
                    Application.DoEvents()
                    If ShuttingDown Then
                        Return blnMergedOK
                    End If
                    If PleasePause Then
                        PleasePause = False
                        PauseTask()
                        Return blnMergedOK
                    End If
                Next
            End Using
            ' The merged file is registered as both the data file and the peak list, ready for
            ' action now, with sample number -1.
            newFile = New DaemonFileRow
            With newFile
                .task_UID = uID
                .file_name = chunkFile
                .next_action = Date.Now
                .peak_list = chunkFile
                .sample_number = -1
            End With

            ' A result of 0 from TryToAddNew counts as a failed insert.
            If TryToAddNew(dtDaemonFile, newFile) = 0 Then
                Return blnMergedOK
            End If
        End Using
        blnMergedOK = True
        Return blnMergedOK

HandleError:
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, "", "(MDS1194) " & Err.Number & ": " & Err.Description, False)
        Return blnMergedOK
    End Function

End Class
