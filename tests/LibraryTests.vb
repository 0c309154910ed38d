' Exercises the data-access and utility libraries against real back ends. Generated SQL is
' captured on a local PostgreSQL server over ODBC, database versions are detected on PostgreSQL
' and on a VistaDB file, and preferences, the event log and HTTP each get a round trip of their
' own. PgExec and PgScalar open a new ODBC connection on each call, so no connection is shared
' with the library under test.
Imports System.Data.Odbc
Imports System.Net
Imports MascotDataAccess
Imports MascotLib

' The libraries 002 and 004: generated SQL, database version, event log, preferences, HTTP.
Public Class LibraryTests
    ' Own schema, so the tables other tests make in daemon_test stay out of sight.
    Const PgConn As String = "Driver={PostgreSQL Unicode};Server=localhost;Port=5432;Database=daemon_test;Uid=daemon;Pwd=daemon;ConnSettings=set search_path to libtests"

    Private Shared Sub PgExec(ParamArray sql() As String)
        Using c As New OdbcConnection(PgConn)
            c.Open()
            For Each s In sql
                Using cmd As New OdbcCommand(s, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Shared Function PgScalar(sql As String) As Object
        Using c As New OdbcConnection(PgConn)
            c.Open()
            Return New OdbcCommand(sql, c).ExecuteScalar()
        End Using
    End Function

    ' A fresh schema of its own for each test.
    Private Shared Sub PgFreshSchema()
        ' Cascade drops every table, function and trigger an earlier test left, so each test
        ' starts from an empty schema whatever order the tests run in.
        PgExec("drop schema if exists libtests cascade", "create schema libtests")
    End Sub

    ''' <summary>
    ''' The engine number picks the SQL dialect. Engine 4 writes plain quoted literals, engine 1
    ''' prefixes them with N, and engine 3 prefixes text with N and wraps the date in TO_DATE. In
    ''' each case the quote in the message is doubled, and PostgreSQL runs all three forms.
    ''' </summary>
    <Theory>
    <InlineData(4, "'it''s'", "'2024/03/05 13:04:05'")>
    <InlineData(1, "N'it''s'", "N'2024/03/05 13:04:05'")>
    <InlineData(3, "N'it''s'", "TO_DATE('2024/03/05 13:04:05', 'YYYY/MM/DD HH24:MI:SS')")>
    Public Sub AddNewAndUpdate_WriteEachEnginesLiterals(engine As Integer, sText As String, sDate As String)
        PgFreshSchema()
        ' The trigger copies current_query() into sqllog on each insert or update, so the test
        ' reads back the exact statement the library sent. to_nclob is an identity function, so
        ' engine 3's long-text form runs here too. The stored event 41 makes the number that
        ' AddNew picks observable.
        PgExec("create table Mascot_Daemon_Events (event_number int, user_name text, computer_name text, event_type text, date_time text, task_number int, task_label text, data_file text, message text)",
               "create table sqllog (n serial, q text)",
               "create function to_nclob(text) returns text as 'select $1' language sql",
               "create function logq() returns trigger as 'begin insert into sqllog(q) values (current_query()); return new; end' language plpgsql",
               "create trigger t before insert or update on Mascot_Daemon_Events for each row execute procedure logq()",
               "insert into Mascot_Daemon_Events (event_number) values (41)")
        Using conn As New MascotDBConnection(PgConn, engine)
            Dim table As New DaemonEventTable(conn)
            Dim row As New DaemonEventRow With {.message = "it's", .date_time = #3/5/2024 1:04:05 PM#, .task_number = 7}
            ' With 41 already stored, AddNew returns 42, and the row then carries that number into
            ' the later Update.
            Assert.Equal(42, table.AddNew(row))
            Dim sql = CStr(PgScalar("select q from sqllog order by n desc limit 1"))
            Assert.Contains(sText, sql)
            Assert.Contains(sDate, sql)
            ' The value list of the insert ends with the task number and then the event number,
            ' here 7 and 42.
            Assert.EndsWith("7, 42)", sql)
            Assert.Equal("it's", PgScalar("select message from Mascot_Daemon_Events where event_number = 42"))

            ' A long Oracle text goes in to_nclob pieces of at most 4000 characters, never
            ' splitting a doubled quote; the pieces join back to the text.
            Dim sLong = New String("a"c, 3999) & "'bbb"
            ' Worked case: 3999 letters and then a quote give 4003 characters, and the quote is
            ' doubled in SQL. A first piece of 4000 characters would end between the two quotes,
            ' so engine 3 cuts after the 3999 letters and the second piece starts with the doubled
            ' quote. Other engines write a single literal.
            row.message = sLong
            table.Update(row)
            sql = CStr(PgScalar("select q from sqllog order by n desc limit 1"))
            Assert.Equal(engine = 3, sql.Contains("to_nclob('" & New String("a"c, 3999) & "') || to_nclob('''bbb')"))
            Assert.EndsWith("where event_number = 42", sql)
            Assert.Equal(sLong, PgScalar("select message from Mascot_Daemon_Events where event_number = 42"))
        End Using
    End Sub

    ''' <summary>
    ''' The backslash flag is private and set by the connection itself, so the test forces it by
    ''' reflection to get both outputs from one connection.
    ''' </summary>
    <Fact>
    Public Sub StringLiteral_DoublesBackslashesOnlyWhenEscaping()
        Using conn As New MascotDBConnection(PgConn, 4)
            Dim f As New DaemonDataField("c:\x", eDaemonDataFieldType.eString)
            Assert.Equal("'c:\x'", f.ToDataBaseValue(conn))
            ' Only a MySQL session without NO_BACKSLASH_ESCAPES sets the flag.
            GetType(MascotDBConnection).GetField("m_EscapeBackSlashes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(conn, True)
            Assert.Equal("'c:\\x'", f.ToDataBaseValue(conn))
            Assert.Equal("2", New DaemonDataField(CShort(2), eDaemonDataFieldType.eShort).ToDataBaseValue(conn))
            Assert.Equal("1.5", New DaemonDataField(1.5F, eDaemonDataFieldType.eSingle).ToDataBaseValue(conn))
        End Using
    End Sub

    ''' <summary>
    ''' Each call names a new file in the temp folder, so every VistaDB test starts on a database no
    ''' other run has touched.
    ''' </summary>
    Private Shared Function VistaConn() As String
        Return "data source='" & Path.Combine(Path.GetTempPath(), "libtests_" & Guid.NewGuid().ToString("N") & ".vdb5") & "'"
    End Function

    ''' <summary>
    ''' The version is read from which tables exist, so the cases must run in this order, each
    ''' adding one table through exec, which runs the DDL in the engine's own way. No tables reads
    ''' as 1.0, the task table with these columns as 2.2.x, and a version table holding the current
    ''' version as 2.5.0.5.
    ''' </summary>
    Private Shared Sub VersionCases(sConn As String, engine As Integer, exec As Action(Of String))
        Using conn As New MascotDBConnection(sConn, engine)
            Assert.Equal("1.0", conn.GetDBVersion())
        End Using
        exec("create table Mascot_Daemon_Tasks (task_UID int, auto_print smallint, pre_task_wait smallint null, action_request text, merge_data_files smallint)")
        Using conn As New MascotDBConnection(sConn, engine)
            Assert.Equal("2.2.x", conn.GetDBVersion())
        End Using
        exec("create table Mascot_Daemon_DB_ver (sVersion varchar(20))")
        Using conn As New MascotDBConnection(sConn, engine)
            conn.SetDBVersion(MascotDBConnection.CurrentDBVersion)
            Assert.Equal("2.5.0.5", conn.GetDBVersion())
        End Using
    End Sub

    <Fact>
    Public Sub GetDBVersion_PostgreSqlOverOdbc()
        PgFreshSchema()
        VersionCases(PgConn, 4, Sub(s) PgExec(s))
    End Sub

    <Fact>
    Public Sub GetDBVersion_VistaDB()
        Dim sConn = VistaConn()
        ' Each statement opens its own VistaDB connection and closes it before the library opens
        ' the file again.
        VersionCases(sConn, 5, Sub(s)
                                   Using c As New VistaDB.Provider.VistaDBConnection(sConn)
                                       c.Open()
                                       Dim cmd As New VistaDB.Provider.VistaDBCommand(s)
                                       cmd.Connection = c
                                       cmd.ExecuteNonQuery()
                                   End Using
                               End Sub)
    End Sub

    <Fact>
    Public Sub PreferenceStore_CreatesKeyAndReadsValueBack()
        ' A random key name keeps runs apart. The Finally deletes the whole key tree, and its
        ' False argument stops the delete from throwing if the key was never made.
        Dim sLoc = "LibTest" & Guid.NewGuid().ToString("N")
        Try
            ' The value is written through one store instance and closed before a second instance
            ' reads it, so it must have reached the registry.
            Using p As New PreferenceStore(PreferenceStore.eArea.eUser, sLoc, True)
                p.SetValue("BaseUrl", "http://127.0.0.1:1/mascot/cgi/")
            End Using
            Using p As New PreferenceStore(PreferenceStore.eArea.eUser, sLoc, False)
                Assert.Equal("http://127.0.0.1:1/mascot/cgi/", p.GetValue("BaseUrl"))
            End Using
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\QuasaNix\MascotDaemon\" & sLoc, False)
        End Try
    End Sub

    <Fact>
    Public Sub MascotLog_WritesCsvAndReadsBackItsTail()
        ' The log lives under the global AppDataPath preference, so the test points that
        ' preference at a new temp folder and keeps the old value to put back.
        Dim dir = Path.Combine(Path.GetTempPath(), "libtests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim oldPath As Object
        Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", True)
            oldPath = p.GetValue("AppDataPath")
            p.SetValue("AppDataPath", dir)
        End Using
        Try
            Dim readAll = Function()
                              Dim r As New MascotLog()
                              r.Open(FileAccess.Read)
                              Dim read As New List(Of String)
                              Do While Not r.EndOfStream
                                  read.Add(r.ReadLine())
                              Loop
                              r.Close()
                              Return read
                          End Function
            Dim w As New MascotLog()
            w.Open(FileAccess.Write)
            w.AddEvent(MascotLog.eEventLevel.eWarning, 3, "label", "a,b.mgf", "first")
            w.Close()
            Dim lines = readAll()
            Assert.Single(lines)
            Assert.StartsWith("Warning,", lines(0))
            ' The comma in the data file name comes back as a space, which keeps the CSV fields in
            ' place; the line starts with the level name.
            Assert.EndsWith(",3,label,a b.mgf,first", lines(0))

            w = New MascotLog()
            w.Open(FileAccess.Write)
            For i = 1 To 100
                w.AddEvent(MascotLog.eEventLevel.eError, 0, "", "", "event " & i)
            Next
            w.Close()
            lines = readAll()
            ' After 100 events the reader returns only a tail of 5 to 50 lines, and the last of
            ' them is the newest event.
            Assert.InRange(lines.Count, 5, 50)
            Assert.All(Of String)(lines, Sub(l) Assert.StartsWith("Error,", l))
            Assert.EndsWith(",event 100", lines.Last())
        Finally
            ' The old value is written back if there was one; otherwise the value the test added
            ' is deleted from the machine-wide key.
            Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", True)
                If oldPath IsNot Nothing Then p.SetValue("AppDataPath", oldPath)
            End Using
            If oldPath Is Nothing Then Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\QuasaNix\MascotDaemon\Preferences", True).DeleteValue("AppDataPath", False)
        End Try
    End Sub

    <Fact>
    Public Sub HttpRequestResponse_GetAndPost()
        ' Binding to port 0 lets the system pick a free port; the socket is stopped at once so
        ' that HttpListener can take the same port.
        Dim port = New Sockets.TcpListener(IPAddress.Loopback, 0)
        port.Start()
        Dim url = String.Format("http://127.0.0.1:{0}/cgi/", CType(port.LocalEndpoint, IPEndPoint).Port)
        port.Stop()
        Using listener As New HttpListener()
            listener.Prefixes.Add(url)
            listener.Start()
            Dim server = Threading.Tasks.Task.Run(Sub()
                                                      For i = 1 To 2
                                                          Dim ctx = listener.GetContext()
                                                          Dim body = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                                                          Dim b = Text.Encoding.UTF8.GetBytes(ctx.Request.HttpMethod & " " & ctx.Request.UserAgent & " " & body)
                                                          ctx.Response.ContentLength64 = b.Length
                                                          ctx.Response.OutputStream.Write(b, 0, b.Length)
                                                          ctx.Response.Close()
                                                      Next
                                                  End Sub)
            Utilities.InetTimeOut = 10
            Dim http As New HttpRequestResponse("", url & "client.pl?version", "Test Agent")
            http.ACCESS_TYPE = 1
            Dim sResponse As String = Nothing
            Assert.True(http.SendRequest(sResponse, ""))
            Assert.Equal("GET Test Agent ", sResponse)
            http.REQUEST_METHOD = "POST"
            Assert.True(http.SendRequest(sResponse, "a=1&b=é"))
            ' The server reads the body as UTF-8 and sends it back as UTF-8. The é comes back as
            ' Ã©, because the client reads each of its two UTF-8 bytes as one character.
            Assert.Equal("POST Test Agent a=1&b=Ã©", sResponse)
            server.Wait(5000)
        End Using
    End Sub
End Class
