Imports System.Windows.Forms
Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' The GUI with its engine and the search-server stand-in, started once for the Status and Event Log tests.
''' </summary>
Public Class StatusFixture
    Implements IDisposable
    ''' <summary>
    ''' Shared so that AddRunTask can build paths without an instance. The fixture's constructor
    ''' deletes and recreates this folder through FreshDir, so each run of the class starts with an
    ''' empty task database.
    ''' </summary>
    Public Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "status_tests")
    ''' <summary>
    ''' The same file that SetMachinePreferences gives the engine as OdbcDbDatabase, so the rows
    ''' these tests write are the rows the engine and the form read.
    ''' </summary>
    Public ReadOnly Conn As String = $"data source='{Path.Combine(Dir, "TaskDB.vdb5")}'"
    Friend ReadOnly Main As Daemon.frmMain
    ''' <summary>
    ''' Both processes belong to the fixture, and Dispose ends both of them.
    ''' </summary>
    Private ReadOnly Server, Engine As Process

    Public Sub New()
        FreshDir(Dir)
        ' Every task that AddRunTask makes names this parameter set, and
        ' CloneCarriesTaskIntoEditor expects this path in the editor.
        File.WriteAllText(Path.Combine(Dir, "search.par"), "SEARCH=MIS" & vbCrLf & "DB=SwissProt" & vbCrLf & "FORMAT=Mascot generic" & vbCrLf)
        ' Port 18093 must match the search server started on the next line and the result URLs
        ' that AddRunTask writes. ShortDelays sets the engine's timer and check intervals to 1, so
        ' the waits in the tests stay within their limits.
        SetMachinePreferences(Dir, 18093, ShortDelays)
        Server = StartSearchServer(18093)
        ' the task database and this test's engine, up before the start blips it
        Using db As New MascotDBConnection(Conn, 5)
            Service.modGlobal.UpdateDbCreateNewTables(db.GetMascotDB(), 5)
            db.SetDBVersion(MascotDBConnection.CurrentDBVersion)
        End Using
        Engine = StartEngine()
        ' Blocks until the engine's "Start Up" entry appears in the event log, or until
        ' WaitUntil's default of 30 seconds passes, before the form is shown.
        WaitUntil(Function() ReadLog(Dir).Contains("Start Up"))
        ' One default instance of the form serves every test in the class, so state that a test
        ' leaves on it carries over to the next test.
        Main = ShowMain()
        ' the IPC name is machine-wide: the refreshes blip no engine (-debug), this test's engine is reached by its rows
        Daemon.modGlobal.CmdArgs = {"MascotDaemon.exe", "-debug"}
    End Sub

    ''' <summary>
    ''' Closes the form first. The engine is then stopped over its IPC channel so that it closes its
    ''' socket, and the server is killed last.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Close()
        StopEngine(Engine)
        Server.Kill()
    End Sub
End Class

''' <summary>
''' All tests share one form and one database. Each test therefore makes its own tasks and finds
''' them by their new ids, never by position or count.
''' </summary>
Public Class StatusTests
    Implements IClassFixture(Of StatusFixture)
    Private ReadOnly F As StatusFixture
    Private ReadOnly Main As Daemon.frmMain

    Public Sub New(fixture As StatusFixture)
        F = fixture
        Main = fixture.Main
        ' Goes back to the Status tab (index 0), because a test such as Clone leaves the form on
        ' the editor tab (index 2).
        Main.tabMain.SelectedIndex = 0
    End Sub

    ' A task as the engine leaves it once run: task, file and result rows (one per data file)
    Private Function AddRunTask(label As String, status As String, ParamArray files() As String) As Integer
        ' A status of "new" also sets action_request to "Run", and the pause test relies on the
        ' engine running such a task. Any other status gets one filled result row per file, whose
        ' URL names F{id}{i}; for example, task 4's second file gives F41.
        Dim id As Integer
        Using db As New MascotDBConnection(F.Conn, 5)
            id = New DaemonTaskTable(db).AddNew(New DaemonTaskRow With {.task_label = label, .task_status = status, .schedule_type = "now",
                .start_time = Now, .computer_name = Environment.MachineName, .parameter_set = Path.Combine(StatusFixture.Dir, "search.par"),
                .import_filter = "--- None ---", .user_name = "tester", .action_request = If(status = "new", "Run", Nothing)})
            For i = 0 To files.Length - 1
                Dim sFile As String = Path.Combine(StatusFixture.Dir, files(i))
                ' A mass of 500+i gives each file of a task its own peak, such as 500 and 501.
                ' WriteMgf returns the path it wrote, which becomes file_name.
                Call New DaemonFileTable(db, id).AddNew(New DaemonFileRow With {.task_UID = id, .file_name = WriteMgf(sFile, 500 + i), .next_action = Now})
                If status <> "new" Then Call New DaemonResultTable(db).AddNew(New DaemonResultRow With {.task_UID = id, .input_data_file = sFile,
                    .result_url = $"http://127.0.0.1:18093/mascot/cgi/master_results_2.pl?file=../data/F{id}{i}.dat", .submitted = Now, .returned = Now})
            Next
        End Using
        Return id
    End Function

    Private Function SelectTask(id As Integer) As TreeNode
        ' Refreshes first so that the tree is rebuilt from the database and includes rows just
        ' added. Nodes are keyed "task_" & id under "root".
        Main.cmdStatusRefresh.PerformClick()
        Dim node As TreeNode = Main.tvwStatus.Nodes("root").Nodes("task_" & id)
        Main.tvwStatus.SelectedNode = node
        Return node
    End Function

    Private Function TaskRow(id As Integer) As DaemonTaskRow
        ' Opens a new connection on each call, so polling through WaitUntil sees the engine's
        ' latest writes.
        Using db As New MascotDBConnection(F.Conn, 5)
            Return New DaemonTaskTable(db).GetTask(id)
        End Using
    End Function

    <Fact>
    Public Sub TreeAndListShowTaskAndItsResults()
        Dim id As Integer = AddRunTask("shown", "completed", "a.mgf", "b.mgf")
        Dim node As TreeNode = SelectTask(id)
        Assert.Equal(id & ": shown", node.Text)
        Assert.Equal({"a.mgf", "b.mgf"}, Main.lvwStatus.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        ' Sub-item 7 of a file's list row holds its result URL.
        Assert.Contains("master_results_2.pl?file=", Main.lvwStatus.Items(0).SubItems(7).Text)
        node.Expand()
        Assert.Equal({"a.mgf", "b.mgf"}, node.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' Selecting a result child switches the list to name/value rows, and the value cell of
        ' result_url is tagged "Hyperlink".
        Main.tvwStatus.SelectedNode = node.Nodes(0)
        Dim url As ListViewItem = Main.lvwStatus.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "result_url")
        Assert.Equal("Hyperlink", url.SubItems(1).Tag)
    End Sub

    <Fact>
    Public Sub ResultNodeButtonsFollowItsOwnTask()
        Dim done As Integer = AddRunTask("done", "completed", "x.mgf")
        Dim running As Integer = AddRunTask("still running", "running", "y.mgf")
        Dim node As TreeNode = SelectTask(running)
        node.Expand()
        ' A completed task is selected first, so the checks below show that the buttons follow the
        ' running task that owns the child node rather than the last task chosen.
        Main.tvwStatus.SelectedNode = Main.tvwStatus.Nodes("root").Nodes("task_" & done)
        Assert.True(Main.cmdStatusDelete.Enabled)
        Main.tvwStatus.SelectedNode = node.Nodes(0)
        Assert.False(Main.cmdStatusDelete.Enabled)
        Assert.True(Main.cmdStatusPause.Enabled)
    End Sub

    <Fact>
    Public Sub PauseOfRunningTaskIsAnsweredByEngine()
        ' Five data files give the task several searches to go through, while the test waits for
        ' it to reach "running".
        Dim id As Integer = AddRunTask("to pause", "new", "p1.mgf", "p2.mgf", "p3.mgf", "p4.mgf", "p5.mgf")
        WaitUntil(Function() TaskRow(id).task_status = "running")
        ' the refresh clears the engine's OK to Run; the running task offers Pause
        SelectTask(id)
        Assert.True(Main.cmdStatusPause.Enabled)
        Main.cmdStatusPause.PerformClick()
        Dim row As DaemonTaskRow = TaskRow(id)
        ' Any of three states passes, because the engine can act between the click and this read:
        ' the request recorded, the engine's "Pending" answer, or the task already paused.
        Assert.True(row.action_request = "Pause" Or row.action_response = "Pending" Or row.task_status = "paused")
        WaitUntil(Function() TaskRow(id).task_status = "paused", 60)
        Assert.Equal("paused", TaskRow(id).task_status)
        SelectTask(id)
        ' Once the task is paused, both Resume and Cancel are offered.
        Assert.True(Main.cmdStatusResume.Enabled And Main.cmdStatusCancel.Enabled)
    End Sub

    <Fact>
    Public Sub CloneCarriesTaskIntoEditor()
        Dim id As Integer = AddRunTask("original", "completed", "c.mgf")
        SelectTask(id)
        Main.cmdStatusClone.PerformClick()
        ' Clone moves to the Task Editor (tab 2) and puts "Copy of " before the label.
        Assert.Equal(2, Main.tabMain.SelectedIndex)
        Assert.Equal("Copy of original", Main.txtTaskLabel.Text)
        Assert.Equal(Path.Combine(StatusFixture.Dir, "search.par"), Main.txtTaskParam.Text)
        Assert.Equal({Path.Combine(StatusFixture.Dir, "c.mgf")}, Main.lstTaskFiles.Items.Cast(Of Object).Select(Function(o) o.ToString()))
    End Sub

    <Fact>
    Public Sub DeleteRemovesRowsFolderAndNode()
        Dim id As Integer = AddRunTask("gone", "completed", "d.mgf")
        ' A folder under PeakListRoot (Dir\MGF) named "<id> <label>", for example "12 gone".
        ' Delete must remove it along with the rows.
        Dim folder As String = Path.Combine(StatusFixture.Dir, "MGF", id & " gone")
        Directory.CreateDirectory(folder)
        SelectTask(id)
        Main.cmdStatusDelete.PerformClick()
        Assert.Null(TaskRow(id))
        Using db As New MascotDBConnection(F.Conn, 5)
            ' Reload and LoadResultsForTask return the number of rows loaded, so 0 shows that no
            ' file or result rows remain for the id.
            Assert.Equal(0, New DaemonFileTable(db, id).Reload())
            Assert.Equal(0, New DaemonResultTable(db).LoadResultsForTask(id))
        End Using
        Assert.False(Directory.Exists(folder))
        Assert.Null(Main.tvwStatus.Nodes("root").Nodes("task_" & id))
    End Sub

    <Fact>
    Public Sub FilterKeepsOnlyMatchingTasks()
        ' No data files are passed, so each of these tasks has only a task row.
        Dim keep As Integer = AddRunTask("filter keep", "completed")
        Dim drop As Integer = AddRunTask("filter drop", "completed")
        SelectTask(drop)
        ' Sets the filter directly. Its task name "KEEP" differs in case from the labels, so the
        ' test expects a case-insensitive match.
        Daemon.modGlobalGUI.g_StatusTreeFilters = New Daemon.modGlobalGUI.StatusTreeFilters With {.active = True, .task_name = "KEEP"}
        Try
            ' The Filters dialog blocks PerformClick. WhileDialogs presses its OK from a timer,
            ' and the dialog fills in the "--- Any ---" status checked below.
            WhileDialogs(AddressOf Main.cmdStatusFilters.PerformClick, Function(f) Press(f, "OK"))
            Dim root As TreeNode = Main.tvwStatus.Nodes("root")
            Assert.Equal({"task_" & keep}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
            Assert.Equal("--- Any ---", Daemon.modGlobalGUI.g_StatusTreeFilters.task_status)
        Finally
            ' Turned off in Finally so that later tests on the shared form see every task. The
            ' refresh below shows the dropped task again.
            Daemon.modGlobalGUI.g_StatusTreeFilters.active = False
        End Try
        Main.cmdStatusRefresh.PerformClick()
        Assert.NotNull(Main.tvwStatus.Nodes("root").Nodes("task_" & drop))
    End Sub

    <Fact>
    Public Sub EventLogLineOfEachCategoryShowsItsImage()
        ' written as the GUI logs (DisplayError), read back by the refresh
        Dim log As MascotLog = Utilities.g_Log
        ' Each level gets its own message text, so the lookup below finds its line among entries
        ' from other runs. Last takes the newest one if the same text was logged earlier.
        Dim levels() As MascotLog.eEventLevel = {MascotLog.eEventLevel.eInformation, MascotLog.eEventLevel.eWarning, MascotLog.eEventLevel.eError}
        For Each level In levels
            log.AddEvent(level, 7, "log test", "e.mgf", "message " & level.ToString())
        Next
        Main.cmdStatusRefresh.PerformClick()
        Dim keys() As String = {"event", "warning", "error"}
        For k = 0 To 2
            Dim sMessage As String = "message " & levels(k).ToString()
            ' Sub-item 5 holds the message, and sub-items 2 to 4 hold the values passed to
            ' AddEvent after the level.
            Dim item As ListViewItem = Main.lvwEvent.Items.Cast(Of ListViewItem).Last(Function(i) i.SubItems(5).Text = sMessage)
            Assert.Equal(keys(k), item.ImageKey)
            Assert.Equal({"7", "log test", "e.mgf"}, {item.SubItems(2).Text, item.SubItems(3).Text, item.SubItems(4).Text})
        Next
    End Sub
End Class
