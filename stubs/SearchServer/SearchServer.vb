' Stand-in for the search server that the engine and the GUI reach over HTTP at the BaseUrl preference
' (http://127.0.0.1:PORT/<folder>/cgi/; any folder, the script is the last part of the path). It runs no search:
' it answers the requests the program sends (login.pl, get_params.pl, client.pl, the upload script that
' create_task_id names, export_dat_2.pl, master_results(_2).pl, ms-geterror.exe), each answer computed from the
' request and from the peak list uploaded for the task. Queries are the BEGIN IONS blocks of an MGF upload, else
' its mass lines, else the QUE parts of a repeat search; each query's peptide, score, threshold and protein are
' derived from its mass, so the same upload always gives the same hits.
' Start: mono SearchServer.exe PORT [-data FOLDER] [-user NAME:PASSWORD[:TYPE]]...
'   -data keeps each upload as FOLDER/<task id>.upload, so results outlive a restart of the stand-in.
'   -user turns security on (login.pl then wants a listed name and password); with no user, security is disabled.
Module SearchServer

    Private Const ServerVersion As String = "2.8.300"
    Private Const UploadScript As String = "search_upload.pl"
    Private Const NoQueriesError As Integer = 7
    Private Const Amino As String = "ACDEFGHIKLMNPQRSTVWY"

    Private ReadOnly Lock As New Object
    Private ReadOnly Tasks As New Dictionary(Of Integer, SearchTask)
    Private ReadOnly Filesets As New Dictionary(Of String, List(Of Integer))
    Private ReadOnly Users As New List(Of String())
    Private ReadOnly Sessions As New Dictionary(Of String, String)
    Private DataFolder As String = ""
    Private NextTaskId As Integer = 1

    ' name, protocol, components, ratios "numerator/denominator"
    Private ReadOnly QuantMethods As String()() = {
        New String() {"Reporter 4-plex", "reporter", "R1 R2 R3 R4", "R2/R1 R3/R1 R4/R1"},
        New String() {"Precursor light-heavy", "precursor", "light heavy", "heavy/light"},
        New String() {"Label-free average", "average", "", ""},
        New String() {"Replicate", "replicate", "", ""}}

    ' Saved by the GUI as server.dat: one [SECTION] per list the parameter editor offers.
    Private ReadOnly ServerDat As String = String.Join(vbLf, {
        "[DB_type]", "SwissProt AA", "contaminants AA", "EST_human NA", "SpectraLib SL", "",
        "[MODS]", "Acetyl (Protein N-term)", "Carbamidomethyl (C)", "Deamidated (NQ)", "Oxidation (M)", "Phospho (ST)", "Phospho (Y)", "",
        "[HIDDEN_MODS]", "Dimethyl (K)", "Methyl (K)", "Sulfo (S)", "",
        "[CLE]", "Trypsin", "Trypsin/P", "Arg-C", "Asp-N", "Chymotrypsin", "Lys-C", "semiTrypsin", "None", "",
        "[TAXONOMY]", "All entries", "Mammalia", "Homo sapiens", "Mus musculus", "Bacteria", "",
        "[INSTRUMENT]", "Default", "ESI-QUAD-TOF", "ESI-TRAP", "ESI-FTICR", "MALDI-TOF-TOF", "ETD-TRAP", "",
        "[QUANTITATION]", "None", String.Join(vbLf, QuantMethods.Select(Function(m) m(0))), "",
        "[CROSSLINKING]", "None", "DSS", "BS3", "",
        "[REPORT]", "AUTO", "5", "10", "20", "30", "50", "100", "200", "",
        "[TARGET_FDR_PERCENT]", "(no target)", "0.1%", "0.2%", "0.5%", "1%", "2%", "5%", "",
        "[MOD_CLASSES]", "Artefact", "Chemical derivative", "Isotopic label", "Multiple", "Post-translational", ""})

    Private Class Query
        Public Mass, Mr, Score As Double
        Public Charge, Threshold, Protein As Integer
        Public Title As String = ""
        Public Seq As String = ""
        Public Ions As New List(Of Double())
    End Class

    Private Class SearchTask
        Public Id As Integer
        Public Params As New Dictionary(Of String, String)
        Public Queries As New List(Of Query)
        Public Uploaded, CacheMade As Boolean
        Public Polls, ErrorCode, ProteinCount As Integer

        Public ReadOnly Property ResultFile As String
            Get
                Return "../data/F" & Id.ToString("000000") & ".dat"
            End Get
        End Property

        Public Function Param(name As String) As String
            Return If(Params.ContainsKey(name), Params(name), "")
        End Function

        Public ReadOnly Property Complete As Boolean
            Get
                Return Uploaded AndAlso ErrorCode = 0 AndAlso Polls >= 2
            End Get
        End Property

        Public Function Status() As String
            If ErrorCode < 0 OrElse (Uploaded AndAlso ErrorCode > 0) Then Return "error=" & ErrorCode
            If Not Uploaded Then Return "id_assigned"
            Polls += 1
            Return If(Polls = 1, "running", "complete")
        End Function

        ' Reads a multipart/form-data upload: the search fields, the FILE part's peak list and, for a repeat
        ' search, the QUE parts; then derives every query's match from its mass.
        Public Sub Load(body As String)
            Dim lines = body.Replace(vbCr, "").Split(CChar(vbLf))
            Dim delim = If(lines.FirstOrDefault(Function(l) l.StartsWith("--")), "--")
            Dim part As New List(Of String)
            For Each line In lines.Concat({delim})
                If line = delim OrElse line = delim & "--" Then
                    Dim blank = part.IndexOf("")
                    If blank > 0 Then
                        Dim head = String.Join(" ", part.Take(blank))
                        Dim content = part.Skip(blank + 1).ToList()
                        Dim name = Regex.Match(head, "name=""([^""]*)""").Groups(1).Value
                        If head.Contains("filename=") Then
                            ReadPeakList(content)
                        ElseIf name = "QUE" Then
                            For Each l In content
                                If l.StartsWith("mass=") Then
                                    Queries.Add(ParseQue(l))
                                ElseIf l.Contains("=") Then
                                    AddParam(l.Split("="c)(0), l.Substring(l.IndexOf("="c) + 1))
                                End If
                            Next
                        ElseIf name <> "" Then
                            AddParam(name, String.Join(vbLf, content))
                        End If
                    End If
                    part.Clear()
                Else
                    part.Add(line)
                End If
            Next
            Uploaded = True
            If Queries.Count = 0 Then ErrorCode = NoQueriesError
            Derive()
        End Sub

        Private Sub AddParam(name As String, value As String)
            Params(name) = If(Params.ContainsKey(name), Params(name) & "," & value, value)
        End Sub

        Private Sub ReadPeakList(data As List(Of String))
            Dim mgf = data.Exists(Function(l) l.Trim().ToUpperInvariant() = "BEGIN IONS")
            Dim q As Query = Nothing
            For Each raw In data
                Dim l = raw.Trim()
                Dim first = Num(l.Split(" "c, CChar(vbTab))(0))
                If l.StartsWith("FORMAT=") Then
                    AddParam("FORMAT", l.Substring(7))
                ElseIf Not mgf Then
                    If first > 0 Then Queries.Add(New Query With {.Mass = first})
                ElseIf l.ToUpperInvariant() = "BEGIN IONS" Then
                    q = New Query
                ElseIf q Is Nothing Then
                ElseIf l.ToUpperInvariant() = "END IONS" Then
                    Queries.Add(q) : q = Nothing
                ElseIf l.StartsWith("PEPMASS=", StringComparison.OrdinalIgnoreCase) Then
                    q.Mass = Num(l.Substring(8).Split(" "c, CChar(vbTab))(0))
                ElseIf l.StartsWith("CHARGE=", StringComparison.OrdinalIgnoreCase) Then
                    q.Charge = CInt(Val(l.Substring(7)))
                ElseIf l.StartsWith("TITLE=", StringComparison.OrdinalIgnoreCase) Then
                    q.Title = l.Substring(6)
                ElseIf first > 0 Then
                    Dim parts = l.Split(" "c, CChar(vbTab))
                    q.Ions.Add({first, If(parts.Length > 1, Num(parts(1)), 1)})
                End If
            Next
        End Sub

        ' A query written back by the engine for a repeat search: "mass=...;charge=...;title=...".
        Private Function ParseQue(text As String) As Query
            Dim q As New Query
            For Each kv In text.Split(";"c)
                Dim v = kv.Substring(kv.IndexOf("="c) + 1)
                If kv.StartsWith("mass=") Then q.Mass = Num(v)
                If kv.StartsWith("charge=") Then q.Charge = CInt(Val(v))
                If kv.StartsWith("title=") Then q.Title = v
            Next
            Return q
        End Function

        ' Each query's peptide, score, identity threshold and protein come from a generator seeded by its mass.
        Private Sub Derive()
            ProteinCount = Math.Max(1, (Queries.Count + 2) \ 3)
            For i = 0 To Queries.Count - 1
                Dim q = Queries(i)
                Dim z = q.Charge
                If q.Charge <= 0 Then q.Charge = Math.Max(1, CInt(Val(Param("CHARGE"))))
                q.Mr = (q.Mass - 1.007276) * If(z > 0 OrElse q.Ions.Count > 0, q.Charge, 1)
                Dim s As Long = CLng(Math.Round(q.Mass * 1000)) Mod 2147483647 + i + 1
                Dim nextRand = Function() As Long
                                   s = s * 48271 Mod 2147483647
                                   Return s
                               End Function
                q.Score = (nextRand() Mod 800) / 10
                q.Threshold = CInt(20 + nextRand() Mod 15)
                q.Protein = CInt(nextRand() Mod ProteinCount)
                Dim sb As New StringBuilder
                For k = 1 To Math.Max(6, Math.Min(30, CInt(q.Mr / 111)))
                    sb.Append(Amino(CInt(nextRand() Mod Amino.Length)))
                Next
                q.Seq = sb.ToString()
            Next
        End Sub
    End Class

    ' A protein hit of one or more searches, with its peptide matches (task, query number, query).
    Private Class Hit
        Public Acc, Desc As String
        Public Score As Double
        Public Mass As Integer
        Public Matches As New List(Of Tuple(Of SearchTask, Integer, Query))
    End Class

    Sub Main(args As String())
        If args.Length < 1 Then
            Console.WriteLine("usage: mono SearchServer.exe PORT [-data FOLDER] [-user NAME:PASSWORD[:TYPE]]...")
            Return
        End If
        For i = 1 To args.Length - 2
            If args(i) = "-data" Then DataFolder = args(i + 1) : Directory.CreateDirectory(DataFolder)
            If args(i) = "-user" Then Users.Add(args(i + 1).Split(":"c))
        Next
        If DataFolder <> "" Then
            For Each f In Directory.GetFiles(DataFolder, "*.upload")
                NextTaskId = Math.Max(NextTaskId, CInt(Val(Path.GetFileNameWithoutExtension(f))) + 1)
            Next
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("search server stand-in on http://127.0.0.1:" & args(0) & "/, security " & If(Users.Count = 0, "disabled", "enabled"))
        Do
            Dim ctx = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub(o) Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ctx As HttpListenerContext)
        Dim reply As String = "", contentType As String = "text/plain", status As Integer = 200
        Dim raw = ctx.Request.RawUrl
        Try
            Dim query = If(raw.Contains("?"), raw.Substring(raw.IndexOf("?"c) + 1), "")
            Dim script = raw.Split("?"c)(0)
            script = script.Substring(script.LastIndexOf("/"c) + 1).ToLowerInvariant()
            Dim body() As Byte
            Using ms As New MemoryStream
                ctx.Request.InputStream.CopyTo(ms)
                body = ms.ToArray()
            End Using
            If ctx.Request.HttpMethod = "POST" AndAlso script <> UploadScript Then query &= "&" & Encoding.UTF8.GetString(body)
            Dim p = ParseQuery(query)
            SyncLock Lock
                If Users.Count > 0 AndAlso NeedsSession(script, p) AndAlso Not Sessions.ContainsKey(Arg(p, "sessionID")) Then
                    reply = If(script = "export_dat_2.pl", "<html><head><TITLE>Fatal Error</TITLE></head><body>Not logged in</body></html>", "problem=Not logged in" & vbLf)
                ElseIf ctx.Request.HttpMethod = "HEAD" Then
                ElseIf script = "login.pl" Then
                    reply = Login(p)
                ElseIf script = "get_params.pl" Then
                    reply = GetParams(p)
                ElseIf script = "client.pl" Then
                    reply = Client(p)
                ElseIf script = UploadScript Then
                    reply = Upload(query, body)
                ElseIf script = "export_dat_2.pl" Then
                    reply = Export(p, contentType)
                ElseIf script = "master_results.pl" OrElse script = "master_results_2.pl" Then
                    reply = ReportPage(p) : contentType = "text/html"
                ElseIf script = "ms-geterror.exe" Then
                    reply = ErrorText(CInt(Val(query)))
                Else
                    status = 404 : reply = "Not found"
                End If
            End SyncLock
        Catch ex As Exception
            status = 500 : reply = "problem=" & ex.Message
        End Try
        Console.WriteLine(ctx.Request.HttpMethod & " " & raw & " -> " & status & " " & reply.Split(CChar(vbLf))(0))
        Try
            Dim bytes = Encoding.UTF8.GetBytes(reply)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = contentType
            ctx.Response.ContentLength64 = bytes.Length
            If ctx.Request.HttpMethod <> "HEAD" Then ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.WriteLine("  reply not delivered: " & ex.Message)
        End Try
    End Sub

    ' Query strings separate fields with "&" or ";"; a field without "=" (the command) gets an empty value.
    Private Function ParseQuery(query As String) As NameValueCollection
        Dim p As New NameValueCollection
        For Each field In query.Split("&"c, ";"c)
            If field = "" Then Continue For
            Dim eq = field.IndexOf("="c)
            p.Add(Decode(If(eq < 0, field, field.Substring(0, eq))), If(eq < 0, "", Decode(field.Substring(eq + 1))))
        Next
        Return p
    End Function

    Private Function Decode(s As String) As String
        Try
            Return Uri.UnescapeDataString(s.Replace("+", " "))
        Catch
            Return s
        End Try
    End Function

    Private Function Arg(p As NameValueCollection, name As String) As String
        Dim v = p.GetValues(name)
        Return If(v Is Nothing, "", v(0))
    End Function

    Private Function NeedsSession(script As String, p As NameValueCollection) As Boolean
        If script = "client.pl" Then Return p.Count = 0 OrElse p.GetKey(0) <> "version"
        If script = "get_params.pl" Then Return Arg(p, "Show").ToUpperInvariant() <> "MS_STATUSXML"
        Return script = "export_dat_2.pl" OrElse script.StartsWith("master_results")
    End Function

    Private Function Login(p As NameValueCollection) As String
        Dim err = 0, errstr = "", sid = ""
        Dim user = Users.Find(Function(u) u(0) = Arg(p, "username"))
        Select Case Arg(p, "action")
            Case "issecuritydisabled"
                If Users.Count = 0 Then sid = "security_disabled" Else err = 1 : errstr = "Security is enabled"
            Case "login"
                If Arg(p, "username") = "" OrElse Arg(p, "password") = "" Then
                    err = -5 : errstr = "A user name and password are required"
                ElseIf user Is Nothing OrElse user(1) <> Arg(p, "password") Then
                    err = 2 : errstr = "Wrong user name or password"
                Else
                    sid = NewSession(user(0))
                End If
            Case "guestlogin"
                user = Users.Find(Function(u) u(0) = "guest")
                If user Is Nothing Then err = 3 : errstr = "Guest login is not allowed" Else sid = NewSession("guest")
            Case "webauthentication"
                err = 4 : errstr = "Web server authentication is not in use"
            Case "ispermitted"
                If Users.Count = 0 OrElse Sessions.ContainsKey(Arg(p, "sessionID")) Then sid = Arg(p, "sessionID") Else err = 5 : errstr = "Not logged in"
            Case "logout"
                Sessions.Remove(Arg(p, "sessionID"))
            Case Else
                err = 6 : errstr = "Unknown action"
        End Select
        Return "error=" & err & vbLf & "errorstring=" & errstr & vbLf & "sessionID=" & sid & vbLf
    End Function

    Private Function NewSession(user As String) As String
        Dim sid = Guid.NewGuid().ToString("N")
        Sessions(sid) = user
        Return sid
    End Function

    Private Function GetParams(p As NameValueCollection) As String
        Select Case Arg(p, "Show").ToUpperInvariant()
            Case "MS_STATUSXML"
                Return "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<msst:status xmlns:msst=""urn:search-server-stand-in:status"">" &
                    "<msst:errorcode>0</msst:errorcode><msst:errorstring>OK</msst:errorstring><msst:tasks>" & Tasks.Count &
                    "</msst:tasks><msst:running>" & Tasks.Values.Where(Function(t) t.Uploaded AndAlso t.Polls < 2 AndAlso t.ErrorCode = 0).Count() &
                    "</msst:running></msst:status>" & vbLf
            Case "MS_USERS"
                Return String.Concat(Users.Select(Function(u, i) """" & u(0) & """,""" & (i + 1) & """,""" & If(u.Length > 2, u(2), "1") &
                                                  """,""" & u(0) & """,""" & u(0) & "@localhost""" & vbLf))
            Case Else
                Return ServerDat & vbLf
        End Select
    End Function

    Private Function FindTask(id As String) As SearchTask
        Dim n As Integer
        If Not Integer.TryParse(id, n) Then Return Nothing
        If Not Tasks.ContainsKey(n) AndAlso DataFolder <> "" AndAlso File.Exists(Path.Combine(DataFolder, n & ".upload")) Then
            Dim t As New SearchTask With {.Id = n, .Polls = 2, .CacheMade = True}
            t.Load(File.ReadAllText(Path.Combine(DataFolder, n & ".upload")))
            Tasks(n) = t
        End If
        Return If(Tasks.ContainsKey(n), Tasks(n), Nothing)
    End Function

    Private Function TaskOfFile(file As String) As SearchTask
        Return FindTask(Regex.Match(file, "F(\d+)\.dat").Groups(1).Value)
    End Function

    Private Function Client(p As NameValueCollection) As String
        Dim cmd = If(p.Count = 0, "", p.GetKey(0))
        Dim t = FindTask(Arg(p, "task_id"))
        Select Case cmd
            Case "version"
                Return "Version " & ServerVersion & vbLf
            Case "create_task_id"
                t = New SearchTask With {.Id = NextTaskId}
                Tasks(t.Id) = t
                NextTaskId += 1
                Return "taskID=" & t.Id & vbLf & "actionstring=" & UploadScript & vbLf
            Case "quant_xml"
                Return QuantXml()
            Case "quant_method"
                Return QuantHtml(Arg(p, "method"))
            Case "fileset_create"
                Dim id = "fileset_" & (Filesets.Count + 1)
                Filesets(id) = New List(Of Integer)
                Return id
            Case "fileset_append"
                Dim id = Arg(p, "fileset_id")
                If Not Filesets.ContainsKey(id) Then Return "problem=Unknown fileset " & id & vbLf
                For Each f In If(p.GetValues("file"), New String() {})
                    Dim ft = TaskOfFile(f)
                    If ft Is Nothing OrElse Not ft.Complete Then Return "problem=Unknown results file " & f & vbLf
                    Filesets(id).Add(ft.Id)
                Next
                Return "fileset_id=" & id & vbLf & "files=" & Filesets(id).Count & vbLf
        End Select
        If t Is Nothing Then Return If(cmd = "status" OrElse cmd = "results_cache_status", "unknown_id", "problem=Unknown task id") & vbLf
        Select Case cmd
            Case "status"
                Return t.Status() & vbLf
            Case "nice_job"
                Return "nice_value=" & Arg(p, "nice_value") & vbLf
            Case "kill_job"
                If t.Complete Then Return "problem=Search already complete" & vbLf
                t.ErrorCode = -2
                Return "killed=" & t.Id & vbLf
            Case "results_cache_status"
                Return If(t.CacheMade, "cache_ready=" & t.ResultFile, "not_created") & vbLf
            Case "create_results_cache"
                t.CacheMade = True
                Return "creating=" & t.ResultFile & vbLf
            Case "results_header", "results"
                If t.ErrorCode <> 0 Then Return "problem=" & ErrorText(t.ErrorCode) & vbLf
                If Not t.Complete Then Return "problem=Search not complete" & vbLf
                Return Summary(t, cmd = "results")
            Case "user_params"
                Return String.Concat(t.Params.Where(Function(kv) kv.Key.StartsWith("USER")).Select(Function(kv) kv.Key & "=" & kv.Value & vbLf))
            Case "last_error"
                Return If(t.ErrorCode = 0, "", ErrorText(t.ErrorCode) & vbLf)
        End Select
        Return "problem=Unknown command " & cmd & vbLf
    End Function

    ' The upload script: "?1+--taskID+N[+--sessionID+S][+-batch]" (?4 for a repeat search) with the form as body.
    Private Function Upload(query As String, body As Byte()) As String
        Dim a = query.Split("+"c).ToList()
        Dim id = If(a.IndexOf("--taskID") >= 0 AndAlso a.IndexOf("--taskID") < a.Count - 1, a(a.IndexOf("--taskID") + 1), "")
        Dim sid = If(a.IndexOf("--sessionID") >= 0 AndAlso a.IndexOf("--sessionID") < a.Count - 1, a(a.IndexOf("--sessionID") + 1), "")
        If Users.Count > 0 AndAlso Not Sessions.ContainsKey(sid) Then Return "problem=Not logged in" & vbLf
        Dim t = FindTask(id)
        If t Is Nothing Then Return "problem=Unknown task id" & vbLf
        If DataFolder <> "" Then File.WriteAllBytes(Path.Combine(DataFolder, t.Id & ".upload"), body)
        t.Load(Encoding.UTF8.GetString(body))
        Return "taskID=" & t.Id & vbLf & "queries=" & t.Queries.Count & vbLf
    End Function

    Private Function ErrorText(code As Integer) As String
        Select Case code
            Case -2 : Return "Search killed"
            Case NoQueriesError : Return "No queries found in the uploaded data"
            Case Else : Return "Error " & code
        End Select
    End Function

    Private Function Fmt(x As Double) As String
        Return x.ToString("0.##", CultureInfo.InvariantCulture)
    End Function

    ' Protein hits of one or more searches, merged by accession, best score first.
    Private Function Hits(sel As IEnumerable(Of SearchTask)) As List(Of Hit)
        Dim byAcc As New Dictionary(Of String, Hit)
        For Each t In sel
            For i = 0 To t.Queries.Count - 1
                Dim q = t.Queries(i)
                Dim acc = "PROT" & (q.Protein + 1).ToString("0000")
                If Not byAcc.ContainsKey(acc) Then byAcc(acc) = New Hit With {.Acc = acc, .Desc = "Stand-in protein " & (q.Protein + 1) & " of " & t.Param("DB")}
                byAcc(acc).Score += q.Score
                byAcc(acc).Mass += CInt(q.Mr)
                byAcc(acc).Matches.Add(Tuple.Create(t, i + 1, q))
            Next
        Next
        For Each h In byAcc.Values
            ' A hit's mass here is the sum of its queries' Mr values, each rounded to a whole
            ' number, plus 5000. It does not come from a protein sequence as in a real search. For
            ' example, two matches with Mr 1000.4 and 1500.6 give 1000 + 1501 + 5000 = 7501.
            h.Score = Math.Round(h.Score) : h.Mass += 5000
        Next
        Return byAcc.Values.OrderByDescending(Function(h) h.Score).ThenBy(Function(h) h.Acc).ToList()
    End Function

    ' results_header / results: the summary lines, ending at selectpeptides=, then for "results" one
    ' ionqueryN= / qscoreN= / qthresholdN= triple per query.
    Private Function Summary(t As SearchTask, full As Boolean) As String
        Dim h = Hits({t})
        Dim sb As New StringBuilder
        sb.Append("file=" & t.ResultFile & vbLf & "release=" & t.Param("DB") & vbLf & "queries=" & t.Queries.Count & vbLf & "num_hits=" & h.Count & vbLf)
        If h.Count > 0 Then sb.Append("h1=" & h(0).Acc & "," & Fmt(h(0).Score) & "," & h(0).Matches.Count & "," & h(0).Mass & vbLf & "h1_text=" & h(0).Desc & vbLf)
        sb.Append("sigscoreprot=" & Fmt(Math.Round(10 * Math.Log10(20.0 * t.ProteinCount), 2)) & vbLf)
        sb.Append("resultsperlscript=master_results.pl" & vbLf)
        Dim msms = t.Queries.Exists(Function(q) q.Ions.Count > 0) OrElse t.Param("SEARCH") = "MIS" OrElse t.Param("INTERMEDIATE") <> ""
        sb.Append("selectpeptides=" & If(msms, 1, 0) & vbLf)
        If full Then
            For i = 0 To t.Queries.Count - 1
                Dim q = t.Queries(i)
                sb.Append("ionquery" & (i + 1) & "=mass=" & Fmt(q.Mass) & ";charge=" & q.Charge & ";title=" & q.Title & vbLf)
                sb.Append("qscore" & (i + 1) & "=" & Fmt(q.Score) & vbLf & "qthreshold" & (i + 1) & "=" & q.Threshold & vbLf)
            Next
        End If
        Return sb.ToString()
    End Function

    Private Function Csv(s As String) As String
        Return If(s.Contains(",") OrElse s.Contains(""""), """" & s.Replace("""", """""") & """", s)
    End Function

    ' export_dat_2.pl?file=... or ?fileset=...: a MIME reply whose one part (filename=<name>.csv) holds the CSV
    ' export, with the columns the request asks for and, with pep_quant, reporter name/intensity pairs.
    Private Function Export(p As NameValueCollection, ByRef contentType As String) As String
        Dim sel As New List(Of SearchTask), name As String
        If Arg(p, "fileset") <> "" Then
            name = Arg(p, "fileset")
            If Filesets.ContainsKey(name) Then sel.AddRange(Filesets(name).Select(Function(i) FindTask(CStr(i))))
        Else
            name = Path.GetFileNameWithoutExtension(Arg(p, "file"))
            Dim t = TaskOfFile(Arg(p, "file"))
            If t IsNot Nothing AndAlso t.Complete Then sel.Add(t)
        End If
        If sel.Count = 0 Then
            contentType = "text/html"
            Return "<html><head><TITLE>Fatal Error</TITLE></head><body>No results file for " & name & "</body></html>" & vbLf
        End If
        Dim flag = Function(k As String) Arg(p, k) = "1"
        Dim sb As New StringBuilder
        Dim dbs = sel.Select(Function(t) t.Param("DB")).Distinct().ToList()
        If flag("show_header") Then
            sb.Append("Header" & vbLf & "Search title," & Csv(sel(0).Param("COM")) & vbLf)
            sb.Append("Database," & Csv(If(dbs.Count = 1, dbs(0), String.Join(" ", dbs.Select(Function(d, i) (i + 1) & "::" & d)))) & vbLf)
            sb.Append("Queries," & sel.Sum(Function(t) t.Queries.Count) & vbLf)
        End If
        Dim cols As New List(Of String) From {"prot_hit_num"}
        If flag("group_family") Then cols.Add("prot_family_member")
        cols.AddRange({"prot_acc", "prot_desc", "prot_score", "prot_mass", "prot_len"}.Where(flag))
        cols.Add("pep_query")
        cols.AddRange({"pep_exp_z", "pep_seq"}.Where(flag))
        If flag("pep_var_mod") Then cols.AddRange({"pep_var_mod", "pep_var_mod_pos"})
        sb.Append(String.Join(",", cols) & vbLf)
        Dim found = Hits(sel)
        For n = 0 To found.Count - 1
            For Each m In found(n).Matches
                Dim q = m.Item3
                Dim v As New Dictionary(Of String, String) From {
                    {"prot_hit_num", CStr(n + 1)}, {"prot_family_member", "1"}, {"prot_acc", found(n).Acc}, {"prot_desc", Csv(found(n).Desc)},
                    {"prot_score", Fmt(found(n).Score)}, {"prot_mass", CStr(found(n).Mass)}, {"prot_len", CStr(found(n).Mass \ 110)},
                    {"pep_query", CStr(m.Item2)}, {"pep_exp_z", CStr(q.Charge)}, {"pep_seq", q.Seq}, {"pep_var_mod", ""}, {"pep_var_mod_pos", ""}}
                sb.Append(String.Join(",", cols.Select(Function(c) v(c))))
                Dim method = QuantMethods.FirstOrDefault(Function(qm) qm(0) = m.Item1.Param("QUANTITATION") AndAlso qm(1) = "reporter")
                If flag("pep_quant") AndAlso method IsNot Nothing Then
                    Dim comps = method(2).Split(" "c)
                    For c = 0 To comps.Length - 1
                        Dim sum As Double = 1
                        For k = c To q.Ions.Count - 1 Step comps.Length
                            sum += q.Ions(k)(1)
                        Next
                        sb.Append("," & comps(c) & "," & Fmt(If(q.Ions.Count = 0, (c + 1) * q.Score + 1, sum)))
                    Next
                End If
                sb.Append(vbLf)
            Next
        Next
        Const boundary As String = "stand-in-export-boundary"
        contentType = "multipart/mixed; boundary=" & boundary
        Return "--" & boundary & vbCrLf & "Content-Disposition: attachment; filename=" & name & ".csv" & vbCrLf &
               "Content-Type: text/csv" & vbCrLf & vbCrLf & sb.ToString() & "--" & boundary & "--" & vbCrLf
    End Function

    ' master_results.pl?file=... and master_results_2.pl?file=...|fileset=...: a small page of the protein hits.
    Private Function ReportPage(p As NameValueCollection) As String
        Dim sel = If(Arg(p, "fileset") <> "" AndAlso Filesets.ContainsKey(Arg(p, "fileset")),
                       Filesets(Arg(p, "fileset")).Select(Function(i) FindTask(CStr(i))).ToList(),
                       {TaskOfFile(Arg(p, "file"))}.Where(Function(t) t IsNot Nothing AndAlso t.Complete).ToList())
        If sel.Count = 0 Then Return "<html><head><TITLE>Fatal Error</TITLE></head><body>No results file</body></html>" & vbLf
        Dim sb As New StringBuilder("<html><head><title>Search results</title></head><body>" & vbLf)
        For Each t In sel
            sb.Append("<p>" & Net.WebUtility.HtmlEncode(t.Param("COM")) & ": " & t.ResultFile & ", database " & t.Param("DB") & ", " & t.Queries.Count & " queries</p>" & vbLf)
        Next
        sb.Append("<table><tr><th>Hit</th><th>Accession</th><th>Score</th><th>Mass</th><th>Peptides</th><th>Description</th></tr>" & vbLf)
        Dim h = Hits(sel)
        For n = 0 To h.Count - 1
            sb.Append("<tr><td>" & (n + 1) & "</td><td>" & h(n).Acc & "</td><td>" & Fmt(h(n).Score) & "</td><td>" & h(n).Mass & "</td><td>" &
                      h(n).Matches.Count & "</td><td>" & Net.WebUtility.HtmlEncode(h(n).Desc) & "</td></tr>" & vbLf)
        Next
        Return sb.Append("</table></body></html>" & vbLf).ToString()
    End Function

    ' client.pl?quant_xml: every method, components first, then report ratios, then the protocol element.
    Private Function QuantXml() As String
        Dim sb As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<quantitation>" & vbLf)
        For Each m In QuantMethods
            sb.Append("  <method name=""" & m(0) & """>" & vbLf)
            For Each c In m(2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                sb.Append("    <component name=""" & c & """/>" & vbLf)
            Next
            For Each r In m(3).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                sb.Append("    <report_ratio name=""" & r & """><numerator_component name=""" & r.Split("/"c)(0) & """ coefficient=""1""/>" &
                          "<denominator_component name=""" & r.Split("/"c)(1) & """ coefficient=""1""/></report_ratio>" & vbLf)
            Next
            sb.Append("    <protocol><" & m(1) & "/></protocol>" & vbLf & "  </method>" & vbLf)
        Next
        Return sb.Append("</quantitation>" & vbLf).ToString()
    End Function

    ' client.pl?quant_method&method=NAME: the same method as an HTML page of table rows.
    Private Function QuantHtml(name As String) As String
        Dim m = QuantMethods.FirstOrDefault(Function(x) x(0) = name)
        If m Is Nothing Then Return "problem=Unknown quantitation method " & name & vbLf
        Dim sb As New StringBuilder("<html><body><table>" & vbLf & "<tr><td><h2>Protocol</h2></td><td><h2>" & m(1) & "</h2></td></tr>" & vbLf & "</table><table>" & vbLf)
        For Each c In m(2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            sb.Append("<tr><td><b>Component</b></td><td>" & c & "</td></tr>" & vbLf)
        Next
        sb.Append("</table>" & vbLf)
        For Each r In m(3).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            sb.Append("<table>" & vbLf & "<tr><td><b>Ratio</b></td><td>" & r & "</td></tr>" & vbLf)
            sb.Append("<tr><td><b>Numerator 1</b></td><td>" & r.Split("/"c)(0) & "</td><td><b>Coefficient =</b></td><td>1</td></tr>" & vbLf)
            sb.Append("<tr><td><b>Denominator 1</b></td><td>" & r.Split("/"c)(1) & "</td><td><b>Coefficient =</b></td><td>1</td></tr>" & vbLf & "</table>" & vbLf)
        Next
        Return sb.Append("</body></html>" & vbLf).ToString()
    End Function

    Private Function Num(s As String) As Double
        Dim d As Double
        Return If(Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d), d, 0)
    End Function

End Module
