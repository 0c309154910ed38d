' Builds a multipart/form-data body that describes the current peak-list file and submits it to a
' Mascot server, either by an HTTP POST or by piping it into a local executable's standard input.
' MakeMime composes the search title and stores the head of the body in strMime. SubmitSearch
' relies on that value, refusing to submit while strMime is empty. SubmitSearch asks client.pl for
' a task ID and action string, then passes the head, the file bytes or in-memory content, and a
' closing boundary to Head2Post or ExecMascot. After a successful submission it records the time
' and title and writes the file row back to the database.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.ServiceProcess
Imports System.Threading
Imports System.Text
Imports MascotLib
Imports MascotDataAccess

Partial Friend Class clsJob


#Region "Data"

    ''' <summary>
    ''' Separator between form parts: MakeMime opens each part with "--" plus this value, and
    ''' SubmitSearch closes the body with "--" plus this value plus "--".
    ''' </summary>
    Protected Const strBoundary As String = "---------------------------gc0p4Jq49782jU35Frq980"
    ''' <summary>
    ''' Content-Type value that Head2Post gives the POST; it carries the boundary so the server can
    ''' split the parts.
    ''' </summary>
    Protected Const strHeader As String = "multipart/form-data; boundary=" & strBoundary & vbCrLf
    ''' <summary>
    ''' Header prefix for each form part; the quoted field name is appended after it.
    ''' </summary>
    Protected Const strContent As String = "Content-Disposition: form-data; name="

#End Region


#Region "Methods"


    ''' <summary>
    ''' Produces only the head of the body, up to the file data; SubmitSearch or ExecMascot appends
    ''' the data and the closing boundary. Any runtime error jumps to MakeMime_Error, which logs
    ''' MDS1034 and leaves strMime holding whatever it held before.
    ''' </summary>
    Protected Sub MakeMime()

        Dim sMsg As String
        Dim I As Integer
        Dim aReplace() As String
        Dim vfTag As Object

        Dim sb As New StringBuilder

        Console.WriteLine(Now & " " & CStr(uID) & " Enter MakeMime")

        On Error GoTo MakeMime_Error

        ' setup the search title
        With t_CurrentFile
            ' A null file_comment counts the same as an empty secondary title.
            If .file_comment Is Nothing Then
                secondary_search_title = ""
            Else
                secondary_search_title = .file_comment
            End If
        End With

        ' Both titles present combine as tagged plus the secondary in brackets, e.g. "Run A" and
        ' "repeat" give "Run A (repeat)".
        If tagged_search_title <> "" And secondary_search_title = "" Then
            ' only tagged title
            my_search_title = tagged_search_title
        ElseIf tagged_search_title = "" And secondary_search_title <> "" Then
            ' only secondary title
            my_search_title = secondary_search_title
        ElseIf tagged_search_title <> "" And secondary_search_title <> "" Then
            ' tagged and secondary titles
            my_search_title = tagged_search_title & " (" & secondary_search_title & ")"
        Else
            ' no titles
            my_search_title = ""
        End If

        ' do substitutions
        For Each vfTag In tag_list
            ' Each tag_list entry holds a placeholder and its replacement joined by a null
            ' character; element 0 is the placeholder and element 1 the replacement.
            aReplace = Split(CStr(vfTag), vbNullChar)
            ' Matching ignores case, and only the first occurrence of each placeholder is
            ' replaced.
            I = InStr(1, my_search_title, aReplace(0), CompareMethod.Text)
            If I > 0 Then
                ' Splices the replacement in place of the match, e.g. title "ab<x>cd" with "<x>"
                ' found at I=3 and replacement "Z": Left gives "ab", Right takes 7-3+1-3=2
                ' characters "cd", result "abZcd".
                my_search_title = Left(my_search_title, I - 1) & aReplace(1) & Right(my_search_title, Len(my_search_title) - I + 1 - Len(aReplace(0)))
            End If
        Next vfTag
        ' The built-in placeholders use the same first-occurrence splice, filled from the data
        ' file name and path.
        I = InStr(1, my_search_title, "<datafilename>", CompareMethod.Text)
        If I > 0 Then
            my_search_title = Left(my_search_title, I - 1) & my_data_file & Right(my_search_title, Len(my_search_title) - I + 1 - Len("<datafilename>"))
        End If
        I = InStr(1, my_search_title, "<datafilepath>", CompareMethod.Text)
        If I > 0 Then
            my_search_title = Left(my_search_title, I - 1) & my_data_path & Right(my_search_title, Len(my_search_title) - I + 1 - Len("<datafilepath>"))
        End If
        ' With an empty peak_list the <cachedpeaklist> placeholder is left in the title as literal
        ' text.
        If GetFieldOrDefault(t_CurrentFile.peak_list, "") <> "" Then
            I = InStr(1, my_search_title, "<cachedpeaklist>", CompareMethod.Text)
            If I > 0 Then
                my_search_title = Left(my_search_title, I - 1) & GetFieldOrDefault(t_CurrentFile.peak_list, "") & Right(my_search_title, Len(my_search_title) - I + 1 - Len("<cachedpeaklist>"))
            End If
        End If
        ' Likewise <samplenumber> is replaced only when the sample number is above zero.
        If GetFieldOrDefault(t_CurrentFile.sample_number, 0) > 0 Then
            I = InStr(1, my_search_title, "<samplenumber>", CompareMethod.Text)
            If I > 0 Then
                my_search_title = Left(my_search_title, I - 1) & GetFieldOrDefault(t_CurrentFile.sample_number, 0) & Right(my_search_title, Len(my_search_title) - I + 1 - Len("<samplenumber>"))
            End If
        End If

        With sb
            .Append(strMimeProto)
            .Append("--")
            ' The boundary sits just after strMimeProto, so "--" plus strBoundary marks the start
            ' of the first (COM) part.
            .Append(strBoundary)
            .Append(vbCrLf)
            .Append(strContent)
            .Append("""COM""")
            .Append(vbCrLf)
            .Append(vbCrLf)
            .Append(my_search_title)
            .Append(vbCrLf)
            .Append("--")
            .Append(strBoundary)
            .Append(vbCrLf)
            .Append(strContent)
            ' With intermediate set, FILE is sent as a plain form value holding the path.
            ' Otherwise it becomes a file part named by the path, and the raw data follows the
            ' blank line, preceded by the sFormat line when one is set.
            If GetFieldOrDefault(t_CurrentFile.intermediate, "") <> "" Then
                .Append("""FILE""")
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append(my_data_path)
                .Append(vbCrLf)
            Else
                .Append("""FILE""; filename=")
                .Append("""")
                .Append(my_data_path)
                .Append("""")
                .Append(vbCrLf)
                .Append(vbCrLf)
                If sFormat <> "" Then
                    .Append(sFormat)
                    .Append(vbCrLf)
                End If
            End If
        End With
        ' strMime is assigned only here, so an error above leaves it unset, and SubmitSearch
        ' treats an empty strMime as nothing to send.
        strMime = sb.ToString

        Exit Sub


MakeMime_Error:

        sMsg = "(MDS1034) " & CStr(Err.Number) & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, sMsg, t_CurrentResult)
    End Sub

    ''' <summary>
    ''' Expects the file state to be null or SUBMITTING, as the assertions check around the network
    ''' call. Failures caused by missing data or the transport pause the task. Failures reported by
    ''' client.pl only log and return.
    ''' </summary>
    Protected Sub SubmitSearch()
        Debug.Assert(t_CurrentFile.state Is Nothing OrElse CInt(t_CurrentFile.state) = eJobStates.SUBMITTING)
        Console.WriteLine(Now & " " & CStr(uID) & " Enter SubmitSearch")

        'do we have a data file?
        Dim my_action_string As String = ""
        Dim reason As String
        Dim upload_file_exists, no_file, no_content As Boolean
        ' Data counts as present when upload_content is non-empty, or else when upload_path exists
        ' with a length above zero.
        no_file = True
        no_content = (upload_content = "")
        If no_content Then
            upload_file_exists = IO.File.Exists(upload_path)
            If upload_file_exists Then
                If CDec((New FileInfo(upload_path)).Length) > 0 Then
                    no_file = False
                End If
            End If
        Else
            no_file = False
        End If
        ' Without a MIME head or data the search is abandoned: the searching flag is cleared and
        ' the task paused.
        If strMime = "" Or no_file Then
            reason = "(MDS1158) No data to upload"
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, reason, t_CurrentResult)
            'No data to upload, whip out before we confuse anyone...
            my_job_searching = False
            PleasePause = False
            PauseTask()
            Exit Sub
        End If

        ' Closing boundary: CRLF, "--", boundary, "--", CRLF, which ends the last (FILE) part.
        Dim sTail As String = vbCrLf & "--" & strBoundary & "--" & ControlChars.CrLf
        ' UTF-8 without a byte-order mark, so the encoded head starts with the body text itself
        ' and the lengths add up exactly.
        Dim utf8enc8 As UTF8Encoding = New UTF8Encoding(False)
        Dim bByteHead As Byte() = utf8enc8.GetBytes(strMime)
        Dim bByteTail As Byte() = utf8enc8.GetBytes(sTail)
        Dim bBuff As Byte()
        ' Total body size for Content-Length, e.g. a 400-byte head and a 10,000-byte file give
        ' 10,400 plus the tail's byte count.
        Dim cPostSize As Decimal = 0
        If upload_content = "" Then
            cPostSize = bByteHead.Length + CDec((New FileInfo(upload_path)).Length) + bByteTail.Length
        Else
            ' we need the length of the encoded binary
            bBuff = utf8enc8.GetBytes(upload_content)
            cPostSize = bByteHead.Length + bBuff.Length + bByteTail.Length
        End If

        Dim sFetched As String
        'To see if search was accepted, parse what searchcontrol returns.
        Debug.Assert(t_CurrentFile.state Is Nothing OrElse CInt(t_CurrentFile.state) = eJobStates.SUBMITTING)
        ' client.pl replies with lines of KEYWORD or KEYWORD=argument. If the fetch fails, the
        ' method returns without pausing the task.
        If Not GetHttpDocWithLogin(task_mascot_url, "client.pl?create_task_id", sFetched) Then Exit Sub
        Debug.Assert(t_CurrentFile.state Is Nothing OrElse CInt(t_CurrentFile.state) = eJobStates.SUBMITTING)
        Dim delimiter As String
        ' Lines are split on CRLF when the reply contains any, otherwise on LF alone.
        If InStr(sFetched, vbCrLf) Then
            delimiter = vbCrLf
        Else
            delimiter = vbLf
        End If
        Dim aLines() As String
        aLines = Split(sFetched, delimiter)
        If IsArray(aLines) Then
            Dim line_number As Short
            Dim keyword, arg As String
            For line_number = 0 To UBound(aLines)
                ' A line may be like this...
                ' KEYWORD
                ' KEYWORD=
                ' KEYWORD=some_parameters
                If InStr(aLines(line_number), "=") > 0 Then
                    ' See if we have a keyword and at least one arg
                    Dim split_array() As String
                    ' A limit of 2 keeps any further "=" characters inside the argument.
                    split_array = Split(aLines(line_number), "=", 2)
                    If IsArray(split_array) Then
                        keyword = split_array(0)
                        If UBound(split_array) > 0 Then
                            arg = split_array(1)
                        End If
                    Else
                        keyword = aLines(line_number)
                    End If
                Else
                    keyword = aLines(line_number)
                End If
                ' Keywords match regardless of case and unknown keywords are ignored; "problem"
                ' and "searchcontrol-error" log the argument and abandon the submission.
                Select Case LCase(keyword)
                    Case "problem"
                        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1159) " & arg, t_CurrentResult)
                        Exit Sub
                    Case "taskid"
                        t_CurrentFile.mascot_task_id = arg
                        t_CurrentResult.mascot_task_id = arg
                    Case "actionstring"
                        my_action_string = arg
                    Case "searchcontrol-error"
                        g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1160) Error return from ms-searchcontrol.exe: " & arg, t_CurrentResult)
                        Exit Sub
                End Select

            Next
        End If

        ' A task ID that is empty or "0" means the server did not create a task.
        If String.IsNullOrEmpty(t_CurrentFile.mascot_task_id) OrElse t_CurrentFile.mascot_task_id = "0" Then
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1161) Invalid task ID from client.pl", t_CurrentResult)
            Exit Sub
        End If
        If my_action_string = "" Then
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1162) No action string from client.pl", t_CurrentResult)
            Exit Sub
        End If

        Dim sCmdPath As String
        sCmdPath = ""
        ' Local mode is used only when command_line_mode is 1 and an executable path is found; an
        ' empty path falls back to HTTP below.
        If (command_line_mode = 1) Then 'use local mode
            sCmdPath = GetMascotExecutablePath(t_CurrentFile.mascot_task_id)
        End If

        If sCmdPath = "" Then
            Dim s As String
            ' Arguments are appended to the URL separated by "+", e.g. task ID 1234 adds
            ' "+--taskID+1234". The session ID is added only when security is enabled and a
            ' session exists.
            If sessionID <> "" And MascotSecurityEnabled = True Then
                s = task_mascot_url & my_action_string & helperArg _
                & "+--" & "taskID" & "+" & t_CurrentFile.mascot_task_id _
                & "+--" & "sessionID" & "+" & sessionID
            Else
                s = task_mascot_url & my_action_string & helperArg _
                & "+--" & "taskID" & "+" & t_CurrentFile.mascot_task_id
            End If
            ' The batch flag is added only for servers at version 2.5 or later with use_batch_mode
            ' set to 1.
            If AtLeastVersion(ServerVersion, "2.5") And use_batch_mode = 1 Then
                s = s + "+-batch"
            End If

            ' Drops any response and request left from an earlier submission, because Head2Post
            ' reuses these shared fields.
            If Not m_response Is Nothing Then
                m_response.Close()
                m_response = Nothing
            End If
            If Not m_request Is Nothing Then
                m_request.Abort()
                m_request = Nothing
            End If
            ' Head2Post already logs its own failure, so this branch only stops searching and
            ' pauses.
            If Not Head2Post(s, bByteHead, upload_path, bBuff, bByteTail, cPostSize) Then
                '"Stop searching for this request" must be the only condition for falling through to here
                my_job_searching = False
                PleasePause = False
                PauseTask()
                Exit Sub
            End If
        Else

            Dim sHelperArg As String
            If sessionID <> "" And MascotSecurityEnabled = True Then
                ' On the command line the arguments are separated by spaces and begin with the
                ' last character of helperArg.
                sHelperArg = Right(helperArg, 1) & " --taskID " & t_CurrentFile.mascot_task_id _
                & " --sessionID " & sessionID
            Else
                sHelperArg = Right(helperArg, 1) & " --taskID " & t_CurrentFile.mascot_task_id
            End If

            ' ExecMascot gets the head and tail as strings, not as the byte arrays used for HTTP,
            ' because it writes text to the process input.
            If Not ExecMascot(sCmdPath, my_action_string, sHelperArg, strMime, upload_path, upload_content, sTail) Then
                my_job_searching = False
                PleasePause = False
                PauseTask()
                Exit Sub
            End If
        End If

        ' The working priority is the configured search_priority negated.
        temp_search_priority = CShort(search_priority * -1)
        my_job_searching = True

        With t_CurrentResult
            .submitted = Now
            ' The title stored in both the result and the file row is cut to 255 characters.
            .result_comment = Left(my_search_title, 255)
            If sCmdPath = "" Then
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search submitted by HTTP", t_CurrentResult)
            Else
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Search submitted at command line", t_CurrentResult)
            End If
        End With
        With t_CurrentFile
            .file_comment = Left(my_search_title, 255)
        End With
        ' The file row is written back; if the update fails, the Distiller status is not touched.
        Using conn As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            Dim t_DBFiles As New DaemonFileTable(conn, uID)
            If Not TryToUpdateRow(t_DBFiles, t_CurrentFile) Then Exit Sub
        End Using
        ' Distiller status is reported only when the rover_path file exists and the import filter
        ' is Mascot Distiller; the time is converted to UTC first.
        If (IO.File.Exists(rover_path)) And (import_filter = "Mascot Distiller") Then
            StatusInfo.TaskId = t_CurrentFile.mascot_task_id
            StatusInfo.Title = my_search_title
            StatusInfo.Server = task_mascot_url
            StatusInfo.StatusMsg = "Search submitted"
            StatusInfo.SubmittedAt = Now.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ssZ")
            UpdateDistillerSearchStatus(StatusInfo)
        End If
    End Sub

    ''' <summary>
    ''' Runs strAction from the "cgi" folder under LocalMascotDir and writes the head, the data and
    ''' the tail to its standard input. Returns True once input is closed, without waiting for the
    ''' process to exit. Any exception is logged as MDS1192 and gives False.
    ''' </summary>
    Protected Function ExecMascot(ByVal LocalMascotDir As String, ByVal strAction As String, ByVal sArgs As String, ByRef strMime As String, ByRef filePath As String, ByRef upload_content As String, ByRef sMimeTail As String) As Boolean

        Dim initialDirectory As String = My.Computer.FileSystem.CurrentDirectory
        Try
            ' The current directory belongs to the whole process, so the Finally block restores it
            ' whether or not the launch succeeds.
            My.Computer.FileSystem.CurrentDirectory = IO.Path.Combine(LocalMascotDir, "cgi")
            Dim psi As New ProcessStartInfo(strAction)
            psi.Arguments = sArgs
            psi.CreateNoWindow = True
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True

            Using myProcess As New Process()
            myProcess.StartInfo = psi
            myProcess.Start()

            Using ms As StreamWriter = myProcess.StandardInput
                ms.Write(strMime)
                If upload_content = "" Then
                    ' The file is read as text and re-encoded by the writer, in chunks of 4097
                    ' characters (a VB array bound of 4096 gives 4097 elements).
                    Using fi As StreamReader = New StreamReader(filePath)
                        Dim chunk(4096) As Char
                        Dim nChars As Integer = fi.Read(chunk, 0, chunk.Length)
                        While nChars > 0
                            ms.Write(chunk, 0, nChars)
                            nChars = fi.Read(chunk, 0, chunk.Length)
                        End While
                    End Using
                Else
                    ms.Write(upload_content)
                End If
                ms.Write(sMimeTail)
                ms.Close()
            End Using
            End Using

        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1192) " & ex.Message, t_CurrentResult)
            Return False
        Finally
            My.Computer.FileSystem.CurrentDirectory = initialDirectory
        End Try

        Return True

    End Function

    ''' <summary>
    ''' First sends a HEAD to client.pl to settle authentication and see which scheme the request
    ''' ended up using, then POSTs the body with an exact Content-Length. m_request is replaced by
    ''' the POST request, and for NTLM the response is kept in m_response.
    ''' </summary>
    Protected Function Head2Post(ByVal m_URI As String, ByRef byMimeHead() As Byte, ByVal filePath As String, ByRef byBuffer() As Byte, _
    ByRef byMimeTail() As Byte, ByVal cPostSize As Decimal) As Boolean

        ' do a HEAD to make sure server has valid auth credentials

        Dim head_response As WebResponse
        Dim sAuthChallenge As String
        Dim m_URLhead As String

        ' construct URL with frig to prevent request being sent with Transfer-Encoding: chunked
        m_URLhead = task_mascot_url & "client.pl?version"

        ' The HEAD timeouts are InetTimeOut seconds converted to milliseconds, e.g. 60 gives
        ' 60000.
        m_request = DirectCast(HttpWebRequest.Create(m_URLhead), HttpWebRequest)
        m_request.PreAuthenticate = True
        m_request.Method = "HEAD"
        m_request.Timeout = InetTimeOut * 1000 ' in milliseconds
        m_request.ReadWriteTimeout = InetTimeOut * 1000 ' in milliseconds
        m_request.AllowWriteStreamBuffering = True ' processing the return doc
        m_request.AllowAutoRedirect = False
        m_request.UnsafeAuthenticatedConnectionSharing = True
        ' InetProtocolMinor selects HTTP/1.0 when 0 and HTTP/1.1 for any other value.
        If InetProtocolMinor = 0 Then
            ' Cannot specify HTTP/1.0 on a POST with expect-100 or a transfer-Encoding: chunked
            ' due to a bug in the HttpWebRequest class.
            m_request.ProtocolVersion = System.Net.HttpVersion.Version10
        Else
            m_request.ProtocolVersion = System.Net.HttpVersion.Version11
        End If
        m_request.UserAgent = "Mascot Daemon Engine"
        m_request.ServicePoint.ConnectionLimit = 32
        m_request.ServicePoint.Expect100Continue = False 'no need for 100-Continue response here

        setCredentials()

        Try
            ' A failed HEAD logs MDS1100 and returns False before any POST is attempted.
            head_response = m_request.GetResponse()
            Console.WriteLine("Status from HEAD " & DirectCast(head_response, HttpWebResponse).StatusDescription)
            head_response.Close()
        Catch ex As Exception
            ' for unrecognised errors, WebResponse can be null
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1100) " & ex.Message, t_CurrentResult)
            Return False
        End Try

        ' The scheme is read from the Authorization header that the HEAD request carried. Only the
        ' "NTLM" result changes how the POST behaves.
        If IsNothing(m_request.Headers("Authorization")) Then
            sAuthChallenge = "None"
        ElseIf Left(m_request.Headers("Authorization"), 11) = "Negotiate Y" Then
            sAuthChallenge = "Kerberos" ' server uses Keberos/Negotiate
        ElseIf Left(m_request.Headers("Authorization"), 11) = "Negotiate T" Then
            sAuthChallenge = "NTLM" ' server uses Challenge/Response in a Negotiate stream
        ElseIf Left(m_request.Headers("Authorization"), 4) = "NTLM" Then
            sAuthChallenge = "NTLM"
        ElseIf Left(m_request.Headers("Authorization"), 5) = "Basic" Then
            sAuthChallenge = "Basic"
        Else
            sAuthChallenge = "Unknown"
        End If

        ' Now do the real POST

        m_request = DirectCast(HttpWebRequest.Create(m_URI), HttpWebRequest)
        m_request.PreAuthenticate = True
        m_request.Method = "POST"
        ' -1 disables both timeouts, so a large upload or a slow server never times out the POST.
        m_request.Timeout = -1 ' in milliseconds
        m_request.ReadWriteTimeout = -1 ' in milliseconds
        If sAuthChallenge = "NTLM" Then
            m_request.AllowWriteStreamBuffering = True
        Else
            'allow windows to buffer POST data if, and only if, the NT challenge has been satisfied
            m_request.AllowWriteStreamBuffering = False
        End If
        ' note we can not specify content-length here as we have a multipart/form-data content type.
        ' if we do a get request, this removes the hidden fields from the form and so mascot will not work.
        ' if we do a post without content-length, then we get 411 length required from the server....
        ' the solution is to specify content-length and stream the content into the Stream we get from GetRequestStream() (below)
        m_request.ContentType = strHeader ' result is "multipart/form-data; boundary=-----------------------------LongNumberOfDigits" & vbCrLf
        m_request.AllowAutoRedirect = False
        m_request.UnsafeAuthenticatedConnectionSharing = True
        If InetProtocolMinor = 0 Then
            ' Cannot specify HTTP/1.0 on a POST with expect-100 or a transfer-Encoding: chunked
            ' due to a bug in the HttpWebRequest class.
            m_request.ProtocolVersion = System.Net.HttpVersion.Version10
        Else
            m_request.ProtocolVersion = System.Net.HttpVersion.Version11
        End If
        m_request.UserAgent = "Mascot Daemon Engine"
        m_request.ServicePoint.ConnectionLimit = 32
        m_request.ServicePoint.Expect100Continue = False 'no need for 100-Continue response here

        setCredentials()

        'Calculate and set the content length to make performance better
        m_request.ContentLength = Convert.ToInt64(cPostSize)
        Try
            Using strmStream As IO.Stream = m_request.GetRequestStream()

                strmStream.Write(byMimeHead, 0, byMimeHead.Length)
                ' A Nothing buffer means the data is still on disk, so the file is copied in
                ' 4097-byte chunks rather than loaded whole.
                If IsNothing(byBuffer) Then
                    Using fstrmFile As IO.FileStream = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
                        Dim byChunk(4096) As Byte
                        Dim nBytes As Integer = fstrmFile.Read(byChunk, 0, byChunk.Length)
                        While nBytes > 0
                            strmStream.Write(byChunk, 0, nBytes)
                            nBytes = fstrmFile.Read(byChunk, 0, byChunk.Length)
                        End While
                    End Using
                Else
                    strmStream.Write(byBuffer, 0, byBuffer.Length)
                End If

                strmStream.Write(byMimeTail, 0, byMimeTail.Length)
                strmStream.Close()
            End Using
            ' Only for NTLM is the response read here and kept in m_response. Errors from it go to
            ' the console only and do not make the method fail.
            If sAuthChallenge = "NTLM" Then
                ' only for NTLM: client has buffered all our data, but we need to let server respond
                ' before buffering completes, otherwise we'll hang on NT challenge/response
                ' the Response property calls invalidates the Stream so we can't get any more data
                'this request is part of NTLM challenge/response
                Try
                    m_response = m_request.GetResponse()
                    Console.WriteLine("Status from POST " & DirectCast(m_response, HttpWebResponse).StatusDescription)
                Catch ex As Exception
                    ' for unrecognised errors, WebResponse can be null
                    'expected error, don't want to send it to the log
                    Console.WriteLine("Error from POST " & ex.Message)
                End Try
            End If
        Catch exio As System.IO.IOException
            ' An IOException while writing is logged with a hint that the upload may exceed the
            ' web server's limit.
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1186) " & exio.Message, t_CurrentResult)
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "Is peak list size greater than web server upload limit?", t_CurrentResult)
            Return False
        Catch ex As System.Net.WebException
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1101) " & ex.Message, t_CurrentResult)
            Return False
        Catch ex As Exception
            g_Log.AddEvent(MascotLog.eEventLevel.eWarning, uID, task_label, my_data_file, "(MDS1102) " & ex.Message, t_CurrentResult)
            Return False
        End Try
        ' True means the whole body was written; outside NTLM no response has been read yet at
        ' this point.
        Return True
    End Function

#End Region

End Class
