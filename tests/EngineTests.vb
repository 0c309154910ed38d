Imports System.Threading
Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' The engine, MascotDaemonEngine.exe, started as an app (-debug) on a task database made by
''' modGlobal.UpdateDbCreateNewTables, and reached as the GUI reaches it: task rows and the IPC channel.
''' </summary>
Public Class EngineTests
    ''' <summary>
    ''' All tests here share this one folder under the temp path, so each test deletes or rebuilds
    ''' the pieces it reads back (event log, task file, uploads, monitored folders) before use.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "engine_tests")
    ' The ODBC connection string's parts, as the preferences keep them: PostgreSQL (4), or MariaDB for mySQL (2)
    Private Shared Function Odbc(engine As Integer) As String()
        ' Callers index into this array by position: 0 driver, 1 user, 2 password, 3 database, 4
        ' server, 5 port. MakeDatabase depends on that order when it writes the preferences.
        If engine = 2 Then Return {"Driver={MySQL ODBC 8.0 Unicode Driver};", "Uid=daemon;", "Pwd=daemon;", "Database=daemon_test;", "Server=localhost;", "Port=3306;"}
        Return {"Driver={PostgreSQL Unicode};", "Uid=daemon;", "Pwd=daemon;", "Database=daemon_test;", "Server=localhost;", "Port=5432;"}
    End Function

    ' Makes the task database at the given version and the preferences that point the engine at it
    Private Shared Function MakeDatabase(engine As Integer, Optional version As String = MascotDBConnection.CurrentDBVersion) As String
        ' The folder may not exist yet on a first run, so it is created before anything is deleted
        ' or written in it.
        Directory.CreateDirectory(Dir)
        ' Removes the event log left by an earlier test before a new engine writes to it.
        File.Delete(Path.Combine(Dir, "Mascot_Daemon_Event_Log.csv"))
        Dim sFile As String = Path.Combine(Dir, "TaskDB.vdb5")
        File.Delete(sFile)
        Dim parts() As String = Odbc(engine)
        ' Engine 5 opens the file-based database directly, while the others join the six ODBC
        ' parts into one string, e.g. "Driver={PostgreSQL
        ' Unicode};Uid=daemon;Pwd=daemon;Database=daemon_test;Server=localhost;Port=5432;".
        Dim conn As String = If(engine = 5, $"data source='{sFile}'", String.Join("", parts))
        Using db As New MascotDBConnection(conn, engine)
            ' Declared As Object so one variable can hold either provider's command; the
            ' Connection assignment and the SQL helper then reach it through late binding.
            Dim cmd As Object = If(engine = 5, New VistaDB.Provider.VistaDBCommand(), New System.Data.Odbc.OdbcCommand())
            cmd.Connection = db.GetMascotDB()
            ' Drops every daemon table, so a shared server database starts empty. Errors are
            ' swallowed because a table may not exist, as with the freshly deleted file for engine
            ' 5.
            For Each t In {"Tasks", "Files", "Results", "Parameters", "Events", "Heartbeat", "DB_ver"}
                Try
                    Service.modGlobal.SimpleSQLExecute(cmd, "DROP TABLE Mascot_Daemon_" & t)
                Catch
                End Try
            Next
            ' Builds the full table set through the same routine the service uses, so the schema
            ' matches what the engine expects.
            Assert.True(Service.modGlobal.UpdateDbCreateNewTables(db.GetMascotDB(), engine))
            db.SetDBVersion(version)
        End Using
        ' Writes key/value pairs for the engine. The password goes in encrypted, and for engine 5
        ' the database entry is the file path while the other ODBC parts are still written.
        ' TaskCheckInterval "1" keeps the engine polling often.
        SetMachinePreferences(Dir, 9, "OdbcDbDriver", parts(0), "OdbcDbUser", parts(1), "OdbcDbPassword", Utilities.Encrypt(parts(2)), "OdbcDbServer", parts(4),
            "OdbcDbPort", parts(5), "OdbcDbEngine", engine.ToString(), "OdbcDbDatabase", If(engine = 5, sFile, parts(3)), "TaskCheckInterval", "1")
        ' The connection string is returned so tests can open their own connections to the same
        ' database the engine uses.
        Return conn
    End Function

    ' Adds a new task with a Run request, as the Task Editor does, and waits for the engine's answer
    Private Shared Function RunTask(conn As String, engine As Integer, filter As String, withFile As Boolean) As String
        ' A one-line parameter file is enough here, because these calls only check the engine's
        ' answer to the Run request.
        Dim parFile As String = Path.Combine(Dir, "test.par")
        File.WriteAllText(parFile, "CLE=Trypsin" & vbCrLf)
        Dim id As Integer
        Using db As New MascotDBConnection(conn, engine)
            ' AddNew returns the new task's id, which the file row and the polling below both
            ' need.
            id = New DaemonTaskTable(db).AddNew(New DaemonTaskRow With {.task_label = "engine test", .task_status = "new",
                .schedule_type = "now", .start_time = Now, .computer_name = Environment.MachineName, .parameter_set = parFile,
                .import_filter = filter, .action_request = "Run"})
            ' The file row is optional, so a caller can send a Run request for a task that has no
            ' data files at all.
            If withFile Then Call New DaemonFileTable(db, id).AddNew(New DaemonFileRow With {.task_UID = id, .file_name = parFile, .next_action = Now})
        End Using
        Dim answer As String = Nothing
        ' Each poll opens a fresh connection and reads the row again, so the engine's write is
        ' seen as soon as it lands. The loop stops once action_response is no longer Nothing.
        WaitUntil(Function()
                      Using db As New MascotDBConnection(conn, engine)
                          answer = New DaemonTaskTable(db).GetTask(id).action_response
                      End Using
                      Return answer IsNot Nothing
                  End Function)
        Return answer
    End Function

    ''' <summary>
    ''' Runs once per engine code: 2 and 4 go through ODBC to a server on localhost, and 5 uses the
    ''' local file.
    ''' </summary>
    <Theory>
    <InlineData(2)>
    <InlineData(4)>
    <InlineData(5)>
    Public Sub EngineStartsAnswersRunAndStopsOverIpc(engine As Integer)
        Dim conn As String = MakeDatabase(engine)
        WithEngine(Sub(proc)
                       ' The task has no data file and no import filter, and the test checks only
                       ' that the answer begins with the 9004 error code.
                       Assert.StartsWith("Error 9004", RunTask(conn, engine, "--- None ---", False))
                       Assert.Contains("Mascot Daemon engine Start Up", ReadLog(Dir))
                       ' Reaches the running engine over IPC the way the GUI does: first a blip,
                       ' then a stop request, and each call must report success.
                       Using helper As New MascotServiceHelper()
                           Assert.True(helper.BlipService(True))
                           Assert.True(helper.StopMascotDaemonService(True))
                       End Using
                       ' After the stop request the engine process must exit on its own within 20
                       ' seconds. The StopEngine call in WithEngine's Finally then runs on an
                       ' already-exited process.
                       Assert.True(proc.WaitForExit(20000))
                   End Sub, False)
    End Sub

    <Fact>
    Public Sub DistillerTaskIsRefusedWithoutDistiller()
        Dim conn As String = MakeDatabase(5)
        ' Unlike RunTask's Theory above, this task has a data file row and asks for the import
        ' filter that needs an outside program. The expected answer is the exact 9014 message, and
        ' no search server is started.
        WithEngine(Sub() Assert.Equal("Error 9014: Mascot Distiller not found or not operational", RunTask(conn, 5, "Mascot Distiller", True)), False)
    End Sub

    <Fact>
    Public Sub EngineRefusesDatabaseAtAnotherVersion()
        ' The database is stamped with a version other than the current one, so the engine is
        ' expected to stop during start-up.
        MakeDatabase(5, "2.5.0.9")
        ' StartEngine is called directly rather than through WithEngine, because the engine is
        ' meant to exit by itself.
        Using proc As Process = StartEngine()
            Try
                Assert.True(proc.WaitForExit(30000))
            Finally
                ' Kills the process if the 30-second wait failed, so a hung engine does not
                ' outlive the test.
                If Not proc.HasExited Then proc.Kill()
            End Try
        End Using
        ' The log line must name the version the database reported, which ties the refusal to the
        ' value written by MakeDatabase.
        Assert.Contains("(MDS1172) Task database requires updating. Cannot continue. Database version reported is 2.5.0.9", ReadLog(Dir))
    End Sub

    ' Points the engine at the search-server stand-in with short delays
    Private Shared Sub UseSearchServer()
        ' Deletes uploads from earlier tests, since later checks take the single file in this
        ' folder with Single().
        If Directory.Exists(Path.Combine(Dir, "uploads")) Then Directory.Delete(Path.Combine(Dir, "uploads"), True)
        ' Adds the server URL and one-second monitor and follower delays to the ShortDelays pairs,
        ' written as one flat key/value list.
        SetPreferences(ShortDelays.Concat({"BaseUrl", "http://127.0.0.1:18089/mascot/cgi/", "MonitorActionDelay", "1", "FollowerActionDelay", "1"}).ToArray())
    End Sub

    ' Adds a task with a Run request and a file row for each data file, as the Task Editor does
    Private Shared Function AddTask(conn As String, task As DaemonTaskRow, ParamArray files() As String) As Integer
        Dim parFile As String = Path.Combine(Dir, "search.par")
        ' Any .txt data file switches the search to PMF, which puts extra lines after SEARCH=. For
        ' pmf.txt the file begins "SEARCH=PMF", then "TOL=0.5", "TOLU=Da" and "MASS=Monoisotopic";
        ' otherwise it is just "SEARCH=MIS".
        Dim search As String = If(files.Any(Function(f) f.EndsWith(".txt")), "PMF" & vbCrLf & "TOL=0.5" & vbCrLf & "TOLU=Da" & vbCrLf & "MASS=Monoisotopic", "MIS")
        ' with a blank line, as a parameter file edited by hand may hold
        File.WriteAllText(parFile, "SEARCH=" & search & vbCrLf & vbCrLf & "DB=SwissProt" & vbCrLf & "CLE=Trypsin" & vbCrLf & "FORMAT=Mascot generic" & vbCrLf)
        ' Always engine 5, so every test using this helper runs against the local file database
        ' made by MakeDatabase(5).
        Using db As New MascotDBConnection(conn, 5)
            With task
                .task_status = "new" : .start_time = Now : .computer_name = Environment.MachineName
                ' If(x, y) keeps a parameter set or import filter the caller already set, e.g.
                ' "saved set" or "PeakListConverter", and fills in the defaults only when they are
                ' Nothing.
                .parameter_set = If(.parameter_set, parFile) : .import_filter = If(.import_filter, "--- None ---") : .action_request = "Run"
            End With
            Dim id As Integer = New DaemonTaskTable(db).AddNew(task)
            For Each sFile In files
                ' One file row per data file, each due now, so the engine can pick them up on its
                ' next check.
                Call New DaemonFileTable(db, id).AddNew(New DaemonFileRow With {.task_UID = id, .file_name = sFile, .next_action = Now})
            Next
            Return id
        End Using
    End Function

    Private Shared Function GetTask(conn As String, id As Integer) As DaemonTaskRow
        ' A new connection on every call means WaitUntil polls see rows the engine has just
        ' written, not a cached copy.
        Using db As New MascotDBConnection(conn, 5)
            Return New DaemonTaskTable(db).GetTask(id)
        End Using
    End Function

    ' The task's result rows that came back from the search server
    Private Shared Function Returned(conn As String, id As Integer) As Integer
        Using db As New MascotDBConnection(conn, 5)
            Dim results As New DaemonResultTable(db)
            results.LoadResultsForTask(id)
            ' Counts only rows that have both a returned value and an accession, which are the
            ' results that came back from the server.
            Return results.Where(Function(r) r.returned.HasValue And r.accession > "").Count()
        End Using
    End Function

    ' Runs the body with the engine started, and with the search-server stand-in unless told otherwise
    Private Shared Sub WithEngine(body As Action(Of Process), Optional withServer As Boolean = True)
        ' The server is started before the engine, on port 18089, with its data folder set to
        ' uploads; later tests read what it stored there.
        Dim server As Process = If(withServer, StartSearchServer(18089, $" -data ""{Path.Combine(Dir, "uploads")}"""), Nothing)
        Using proc As Process = StartEngine()
            Try
                body(proc)
            Finally
                ' StopEngine and killing the server both run in Finally, so a failed assertion
                ' inside the body still leaves no process behind.
                StopEngine(proc)
                ' The null-conditional call covers runs started with withServer False, where
                ' server is Nothing.
                server?.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MonitoredFolderFileIsSearched()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        Dim folder As String = Path.Combine(Dir, "monitored")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        ' new_files_only means the file must turn up after the task has started watching the
        ' folder.
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "monitor", .schedule_type = "monitor",
            .monitor_directory = folder, .monitor_filename = "*.mgf", .new_files_only = True})
        WithEngine(Sub()
                                Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "running"))
                                ' Gives the running task time to take its first look at the empty
                                ' folder, so c.mgf arrives afterward as a new file.
                                Thread.Sleep(3000)
                                ' The file is written outside the folder and then moved in, so the
                                ' engine never sees a half-written file.
                                File.Move(WriteMgf(Path.Combine(Dir, "c.mgf")), Path.Combine(folder, "c.mgf"))
                                ' The log is passed as the failure message, so a timeout shows
                                ' what the engine did.
                                Assert.True(WaitUntil(Function() Returned(conn, id) = 1, 60), ReadLog(Dir))
                            End Sub)
    End Sub

    ' Writes a request as the Status tab does, after clearing the last answer, and waits for the engine's answer
    Private Shared Function Request(conn As String, id As Integer, action As String) As String
        Using db As New MascotDBConnection(conn, 5)
            Dim table As New DaemonTaskTable(db)
            Dim task As DaemonTaskRow = table.GetTask(id)
            ' Clears the previous answer first. Otherwise the wait below would see the earlier
            ' "OK" at once and return before the engine handles the new request.
            task.action_response = Nothing
            table.Update(task)
            table.SetTaskActionRequest(id, action)
        End Using
        Dim task2 As DaemonTaskRow = Nothing
        ' Assign stores each fetched row in task2 and returns it, so the lambda can test it and
        ' the caller can keep the last row read.
        WaitUntil(Function() Assign(task2, GetTask(conn, id)).action_response IsNot Nothing)
        ' Joins status and answer, e.g. "paused OK", so one Equal checks both.
        Return task2.task_status & " " & task2.action_response
    End Function

    <Fact>
    Public Sub RunningTaskIsPausedResumedAndCancelled()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' Watching an empty folder keeps the monitor task running with nothing to search, which
        ' leaves it in place for the requests below.
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "monitor", .schedule_type = "monitor",
            .monitor_directory = Path.Combine(Dir, "empty"), .monitor_filename = "*.mgf"})
        Directory.CreateDirectory(Path.Combine(Dir, "empty"))
        WithEngine(Sub()
                                ' The first OK is the answer to the Run request written by
                                ' AddTask; Pause must not be sent before it.
                                Assert.True(WaitUntil(Function() GetTask(conn, id).action_response = "OK"))
                                Assert.Equal("paused OK", Request(conn, id, "Pause"))
                                Assert.Equal("running OK", Request(conn, id, "Resume"))
                                ' Cancel is refused while the task runs, and the status stays
                                ' "running". It succeeds only after the second Pause.
                                Assert.Equal("running Error 9011: Attempt to cancel a task which is not paused", Request(conn, id, "Cancel"))
                                Assert.Equal("paused OK", Request(conn, id, "Pause"))
                                Assert.Equal("cancelled OK", Request(conn, id, "Cancel"))
                            End Sub)
    End Sub

    <Fact>
    Public Sub TaskLeftRunningIsCancelledAtStartWhenItsPeakListCacheCannotBeMade()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' No folder can be made under a file
        Dim blocker As String = Path.Combine(Dir, "not-a-folder")
        ' An empty file at this path makes the MGF folder beneath it impossible to create.
        File.WriteAllText(blocker, "")
        SetPreferences("PeakListRoot", Path.Combine(blocker, "MGF"))
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "left running", .schedule_type = "now"}, WriteMgf(Path.Combine(Dir, "a.mgf")))
        ' As an engine that stopped left it: running, with the answer Pending to a request it took
        Using db As New MascotDBConnection(conn, 5)
            Dim table As New DaemonTaskTable(db)
            Dim task As DaemonTaskRow = table.GetTask(id)
            ' Fakes the state an engine that stopped partway would leave behind: status running,
            ' no request, and a Pending answer.
            task.task_status = "running" : task.action_request = Nothing : task.action_response = "Pending"
            table.Update(task)
        End Using
        WithEngine(Sub()
                       ' On start the engine should cancel the task rather than run it, because
                       ' the peak list cache cannot be made.
                       Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "cancelled"), ReadLog(Dir))
                       ' The Pending answer must be gone; Nothing and an empty string both pass
                       ' through If(...).
                       Assert.Equal("", If(GetTask(conn, id).action_response, ""))
                   End Sub)
        ' Checked after the engine has stopped, to confirm no result rows were written for the
        ' cancelled task.
        Assert.Equal(0, Returned(conn, id))
    End Sub

    <Fact>
    Public Sub FailingPreTaskCommandWithWaitAndHaltPausesTask()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        Dim output As String = Path.Combine(Dir, "pretask.txt")
        File.Delete(output)
        ' The shell writes its expanded <taskname> to a file and exits with 3. With wait and halt
        ' set, that failure should pause the task.
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "external", .schedule_type = "now",
            .pre_task_command = $"sh -c ""echo <taskname> > {output}; exit 3""", .pre_task_wait = True, .pre_task_halt = True}, WriteMgf(Path.Combine(Dir, "a.mgf")))
        ' A command that cannot be started halts its task too
        Dim missing As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "missing", .schedule_type = "now",
            .pre_task_command = Path.Combine(Dir, "no-such-command"), .pre_task_wait = True, .pre_task_halt = True}, WriteMgf(Path.Combine(Dir, "b.mgf")))
        WithEngine(Sub()
                                Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "paused"), ReadLog(Dir))
                                ' Reading back "external", the task label, shows the placeholder
                                ' was replaced before the command ran.
                                Assert.Equal("external", File.ReadAllText(output).Trim())
                                ' A missing executable must lead to the same paused state as a
                                ' non-zero exit.
                                Assert.True(WaitUntil(Function() GetTask(conn, missing).task_status = "paused"), ReadLog(Dir))
                            End Sub)
    End Sub

    <Fact>
    Public Sub MergedDataFilesAreSearchedAsOne()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "merge", .schedule_type = "now", .merge_data_files = True}, WriteMgf(Path.Combine(Dir, "a.mgf")), WriteMgf(Path.Combine(Dir, "bb.mgf")))
        WithEngine(Sub()
                                Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir))
                                ' The two files are searched as one, so exactly one result row
                                ' comes back.
                                Assert.Equal(1, Returned(conn, id))
                            End Sub)
        Dim merged As String = File.ReadAllText(Path.Combine(Dir, "MGF", id & " merge", "mascot_daemon_merge.mgf"))
        ' Split returns one piece more than the number of separators, so a count of 2 means the
        ' merged file holds two BEGIN IONS blocks.
        Assert.Equal(2, Split(merged, "BEGIN IONS").Length - 1)
    End Sub

    <Fact>
    Public Sub ImportUtilityConvertsTheDataFileThatIsSearched()
        FreshDir(Dir, True)
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' The converter is an outside program: a script that logs its arguments and copies its input to the -o path
        Dim script As String = Path.Combine(Dir, "convert.sh"), args As String = Path.Combine(Dir, "convert.args")
        ' The script writes each argument on its own line and copies its first argument to its
        ' third, the path after -o.
        File.WriteAllText(script, $"#!/bin/sh{vbLf}printf '%s\n' ""$@"" > '{args}'{vbLf}cp ""$1"" ""$3""{vbLf}")
        ' Makes the script executable, so the engine can start it directly.
        Process.Start("chmod", $"+x ""{script}""").WaitForExit()
        SetPreferences("PeakListConverter", script)
        Dim utilityList As New UtilXmlAccess(Path.Combine(Dir, "daemon_di_utils.xml"), Path.Combine(Dir, "daemon_di_utils_1.xsd"))
        Dim data As String = WriteMgf(Path.Combine(Dir, "sample.raw"))
        ' The utility's XML definition is HTML-encoded and stored with the task, where the engine
        ' reads the converter settings from it.
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "import", .schedule_type = "now", .import_filter = "PeakListConverter",
            .filter_fields = Net.WebUtility.HtmlEncode(utilityList.GetUtilityOuterXML("PeakListConverter"))}, data)
        WithEngine(Sub()
                       Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir))
                       Assert.Equal(1, Returned(conn, id))
                   End Sub)
        Dim received() As String = File.ReadAllLines(args)
        ' The first two arguments must be the data file and -o, in that order.
        Assert.Equal({data, "-o"}, received.Take(2))
        Assert.EndsWith(".mgf", received(2))
        ' Identical contents show that the file the engine then used is the converter's output,
        ' the copy made by cp.
        Assert.Equal(File.ReadAllText(data), File.ReadAllText(received(2)))
    End Sub

    <Fact>
    Public Sub PmfStopMassesAreLeftOutOfTheUpload()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' One mass pair per line, with a # comment line first. The peak at 1234.8 is 0.2 from the
        ' listed 1234.6, while 1000.5 is far from both listed masses.
        File.WriteAllText(Path.Combine(Dir, "Mascot_Daemon_PMF_stop_masses.txt"), "# mono, average" & vbLf & "1234.6,1235.4" & vbLf)
        Dim peaks As String = Path.Combine(Dir, "pmf.txt")
        File.WriteAllText(peaks, "1000.5 100" & vbLf & "1234.8 50" & vbLf)
        Dim uploads As String = Path.Combine(Dir, "uploads")
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "pmf", .schedule_type = "now"}, peaks)
        Try
            WithEngine(Sub() Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir)))
        Finally
            ' Deleted in Finally, so stop masses do not leak into later PMF uploads.
            File.Delete(Path.Combine(Dir, "Mascot_Daemon_PMF_stop_masses.txt"))
        End Try
        ' Single() expects exactly one upload, which relies on UseSearchServer having emptied the
        ' folder.
        Dim upload As String = File.ReadAllText(Directory.GetFiles(uploads, "*.upload").Single())
        Assert.Contains("1000.5 100", upload)
        Assert.DoesNotContain("1234.8", upload)
    End Sub

    <Fact>
    Public Sub FailingQueriesMoveToFollowerTaskAndAreSearchedThere()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' The follower must already be running before a task can hand queries to it.
        Dim follower As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "follower", .schedule_type = "follower"})
        WithEngine(Sub()
                                Assert.True(WaitUntil(Function() GetTask(conn, follower).task_status = "running"))
                                ' fu_task names the follower as its id, a space and its label,
                                ' e.g. "3 follower".
                                Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "first", .schedule_type = "now", .follow_up = 1,
                                    .fu_score = 1000, .fu_move = True, .fu_task = follower & " follower"}, WriteMgf(Path.Combine(Dir, "a.mgf")))
                                Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir))
                                ' The moved queries must come back as one result row on the
                                ' follower itself.
                                Assert.True(WaitUntil(Function() Returned(conn, follower) = 1, 60), ReadLog(Dir))
                            End Sub)
    End Sub

    <Fact>
    Public Sub OldTaskDatabaseGetsTheMissingTablesAndColumns()
        Directory.CreateDirectory(Dir)
        Dim sFile As String = Path.Combine(Dir, "OldTaskDB.vdb5")
        File.Delete(sFile)
        Using db As New MascotDBConnection($"data source='{sFile}'", 5)
            ' Builds a task table with only five columns and no other tables, as a task database
            ' made before the newer tables and columns existed.
            Service.modGlobal.SimpleSQLExecute(New VistaDB.Provider.VistaDBCommand() With {.Connection = db.GetMascotDB()},
                "CREATE TABLE Mascot_Daemon_Tasks (task_UID integer, task_label text, auto_print smallint, pre_task_wait smallint, action_request text)")
            ' GetDBVersion reports "2.0.5" for this database.
            Assert.Equal("2.0.5", db.GetDBVersion())
            Assert.True(Service.modGlobal.UpdateDbCreateNewTables(db.GetMascotDB(), 5))
            Dim table As New DaemonTaskTable(db)
            ' merge_data_files and filter_fields were not in the old table, so this insert works
            ' only if the update added them.
            table.AddNew(New DaemonTaskRow With {.task_label = "old", .merge_data_files = True, .filter_fields = "f"})
            table.Reload()
            Assert.True(table.Single().merge_data_files)
            ' The Files table now exists and holds no rows.
            Assert.Equal(0, New DaemonFileTable(db).Reload())
        End Using
    End Sub

    <Fact>
    Public Sub DistillerImportBehindTheLicenceCheckIsSearched()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        Dim data As String = Path.Combine(Dir, "sample.raw")
        File.WriteAllText(data, "BEGIN IONS" & vbLf & "PEPMASS=612.3" & vbLf & "CHARGE=2+" & vbLf & "175.1 30" & vbLf & "END IONS" & vbLf)
        File.WriteAllText(Path.Combine(Dir, "distiller.opt"), "")
        ' Passed through unchanged, appended after the options file path exactly as the task row
        ' stores it.
        Const filterOptions As String = ",0,False,True,,,0,0,0,0,0,,False"
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "distiller", .schedule_type = "now",
            .import_filter = "Mascot Distiller", .filter_options = Path.Combine(Dir, "distiller.opt") & filterOptions}, data)
        Dim job As Object = Nothing
        ' What Service1 does when TestForDistiller has passed: the log, preferences, version and job list
        Utilities.g_Log = New MascotLog(False)
        Utilities.g_Log.Open(FileAccess.Write)
        Assert.True(Service.modGlobal.LoadPreferences())
        Service.modGlobal.sDistillerVersion = "2.8"
        Service.modGlobal.colJobs = New Collection
        Service.modGlobal.TaskIndex = 1
        ' Uses the same "<id> <label>" folder naming that the merge test reads under MGF.
        Dim cache As String = Path.Combine(Service.modGlobal.peak_list_root, id & " distiller")
        Directory.CreateDirectory(cache)
        Using db As New MascotDBConnection(conn, 5)
            ' The task is marked running before the job is created, as the engine would have done.
            Call New DaemonTaskTable(db).SetTaskStatus(id, "running")
        End Using
        Dim server As Process = StartSearchServer(18089, $" -data ""{Path.Combine(Dir, "uploads")}""")
        ' Reset in Finally, so later tests do not see the flag still set.
        mdroapi.AgentMgr.Installed = True
        Try
            job = New Service.clsDistillerJob()
            ' the data sources of a session whose licence was accepted
            job.GetType().GetField("objDSC", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(job,
                New mdroapi.DataSourceCollection With {.Session = New mdroapi.AgentMgr})
            Service.modGlobal.colJobs.Add(job, "T1")
            ' Copies the task row's values into the job by hand, because no engine is running to
            ' load them.
            job.uID = id : job.task_label = "distiller" : job.schedule_type = "now" : job.start_time = Now : job.Status = "running"
            job.import_filter = "Mascot Distiller" : job.filter_options = Path.Combine(Dir, "distiller.opt") & filterOptions
            job.parameter_set = Path.Combine(Dir, "search.par") : job.fu_task = "--- None ---" : job.Peak_list_cache = cache
            job.task_mascot_url = Service.modGlobal.default_mascot_url : job.sessionID = ""
            Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir))
            Assert.Equal(1, Returned(conn, id))
            ' The peak list name ends in "___sample.raw.-1.mgf", and exactly one such file must be
            ' in the cache.
            Dim peakList As String = Directory.GetFiles(cache, "*___sample.raw.-1.mgf").Single()
            Assert.Contains("TITLE=1: Spectrum 1 Scan 1 (sample.raw)", File.ReadAllText(peakList))
            Assert.Contains("TITLE=1: Spectrum 1 Scan 1 (sample.raw)", File.ReadAllText(Directory.GetFiles(Path.Combine(Dir, "uploads")).Single()))
        Finally
            mdroapi.AgentMgr.Installed = False
            ' The null-conditional covers the constructor throwing before job is set. StopTimer
            ' keeps the job from running after the test.
            job?.StopTimer()
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub TaskWithDatabaseParameterSetIsSearched()
        Dim conn As String = MakeDatabase(5)
        UseSearchServer()
        ' With "0", parameter_set is read as the label of a set saved in the database rather than
        ' as a file path.
        SetPreferences("ParametersFromFile", "0")
        Using db As New MascotDBConnection(conn, 5)
            Call New DaemonParamsTable(db).AddNew(New DaemonParamsRow With {.parameter_set_label = "saved set", .SEARCH = "MIS",
                .DB = "SwissProt", .CLE = "Trypsin", .FORMAT = "Mascot generic", .TOL = 1.5, .REPORT = 10, .last_modified = Now})
        End Using
        ' parameter_set must match the saved row's label exactly.
        Dim id As Integer = AddTask(conn, New DaemonTaskRow With {.task_label = "db params", .schedule_type = "now", .parameter_set = "saved set"}, WriteMgf(Path.Combine(Dir, "a.mgf")))
        WithEngine(Sub()
                                Assert.True(WaitUntil(Function() GetTask(conn, id).task_status = "completed", 60), ReadLog(Dir))
                                Assert.Equal(1, Returned(conn, id))
                            End Sub)
        ' The DB value from the saved set must reach the upload the server stored.
        Assert.Contains("SwissProt", File.ReadAllText(Directory.GetFiles(Path.Combine(Dir, "uploads")).Single()))
    End Sub
End Class
