Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' The Task Editor's Run on frmMain's default instance (the form's own buttons), and the engine that
''' the GUI's start starts, running the task against the search-server stand-in. The engine's delays
''' are shortened through its preferences.
''' </summary>
Public Class TaskRunTests
    ''' <summary>
    ''' A folder and port (18091) of its own, kept apart from the status tests' folder and port
    ''' 18093.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "taskrun_tests")
    Private Shared ReadOnly DbFile As String = Path.Combine(Dir, "TaskDB.vdb5")

    ''' <summary>
    ''' Each test gets a fresh folder, a search server, the form's default instance and the engine
    ''' that the form's start starts. All of them are stopped after the body, even when an assertion
    ''' throws.
    ''' </summary>
    Private Shared Sub WithGui(body As Action(Of Daemon.frmMain))
        TestHelpers.WithGui(Dir, 18091, body, ShortDelays)
    End Sub

    ' Fills the Task Editor as a user does (New, label, data files, schedule) and presses Run
    Private Shared Function RunFromEditor(main As Daemon.frmMain, label As String, schedule As Windows.Forms.RadioButton, start As Date, ParamArray files() As String) As Integer
        ' Tab 2 is the Task Editor, and New clears it before the label, files and schedule are
        ' set.
        main.tabMain.SelectedIndex = 2
        main.cmdTaskNew.PerformClick()
        main.txtTaskLabel.Text = label
        For Each f In files
            main.lstTaskFiles.Items.Add(WriteMgf(f))
        Next
        schedule.Checked = True
        ' Used as the start time for a timed task. It is also set for the other schedules.
        main.TaskDateTimePicker.Value = start
        main.cmdTaskRun.PerformClick()
        Using db As New MascotDBConnection($"data source='{DbFile}'", 5)
            Dim tasks As New DaemonTaskTable(db)
            tasks.Reload()
            ' Labels differ between tests, so Single finds the task that Run just stored. It
            ' throws if Run stored none or more than one.
            Return tasks.Where(Function(t) t.task_label = label).Single().task_UID.Value
        End Using
    End Function

    Private Shared Function GetTask(id As Integer) As DaemonTaskRow
        Using db As New MascotDBConnection($"data source='{DbFile}'", 5)
            Return New DaemonTaskTable(db).GetTask(id)
        End Using
    End Function

    ' The task's result rows that came back filled from the search server
    Private Shared Function Results(id As Integer) As List(Of DaemonResultRow)
        Using db As New MascotDBConnection($"data source='{DbFile}'", 5)
            Dim table As New DaemonResultTable(db)
            table.LoadResultsForTask(id)
            ' Only results that the server filled in are counted: those with a returned time, an
            ' accession and a URL.
            Return table.Where(Function(r) r.returned.HasValue And r.accession > "" And r.result_url > "").ToList()
        End Using
    End Function

    Private Shared Function Completed(id As Integer) As Boolean
        Return GetTask(id).task_status = "completed"
    End Function

    <Fact>
    Public Sub TaskWithTwoDataFilesRunsToCompletion()
        WithGui(Sub(main)
                    Dim id As Integer = RunFromEditor(main, "two files", main.optTaskSched_now, Now, Path.Combine(Dir, "a.mgf"), Path.Combine(Dir, "bb.mgf"))
                    ' Waits up to 120 seconds. The two files must give two filled results.
                    Assert.True(WaitUntil(Function() Completed(id), 120))
                    Assert.Equal(2, Results(id).Count)
                End Sub)
    End Sub

    <Fact>
    Public Sub TaskWithMissingParameterSetIsAnsweredWithItsError()
        WithGui(Sub(main)
                    main.tabMain.SelectedIndex = 2
                    main.cmdTaskNew.PerformClick()
                    main.txtTaskParam.Text = Path.Combine(Dir, "parameters", "missing.par")
                    main.lstTaskFiles.Items.Add(Path.Combine(Dir, "a.mgf"))
                    main.cmdTaskRun.PerformClick()
                    ' The database is new, so this is task 1. The engine reports the missing file
                    ' in action_response and leaves the status at "new".
                    Assert.True(WaitUntil(Function() GetTask(1).action_response IsNot Nothing))
                    Assert.Equal("Error 9005: Cannot find parameter file on disk", GetTask(1).action_response)
                    Assert.Equal("new", GetTask(1).task_status)
                End Sub)
    End Sub

    <Fact>
    Public Sub TimedTaskWaitsForItsStartTime()
        WithGui(Sub(main)
                    ' Starts 20 seconds ahead. The check below shows that the search was not
                    ' submitted before start_time.
                    Dim id As Integer = RunFromEditor(main, "timed", main.optTaskSched_timed, Now.AddSeconds(20), Path.Combine(Dir, "t.mgf"))
                    Assert.True(WaitUntil(Function() Completed(id), 90))
                    Assert.True(Results(id).Single().submitted >= GetTask(id).start_time)
                End Sub)
    End Sub

    <Fact>
    Public Sub AfterTaskWaitsForItsPredecessor()
        WithGui(Sub(main)
                    Dim first As Integer = RunFromEditor(main, "first", main.optTaskSched_now, Now, Path.Combine(Dir, "f.mgf"))
                    ' Waits until the first task is running so that the "after" task has a
                    ' predecessor to name. start_after holds "<id> <label>", for example "3
                    ' first".
                    Assert.True(WaitUntil(Function() GetTask(first).task_status = "running"))
                    Dim after As Integer = RunFromEditor(main, "after", main.optTaskSched_after, Now, Path.Combine(Dir, "s.mgf"))
                    Assert.Equal($"{first} first", GetTask(after).start_after)
                    Assert.True(WaitUntil(Function() Completed(after), 120))
                    ' The second search must be submitted no earlier than the first search's
                    ' result returned.
                    Assert.True(Results(after).Single().submitted >= Results(first).Single().returned)
                    ' with no running batch task left, the list's placeholder is nothing to wait on: the task starts now
                    Dim alone As Integer = RunFromEditor(main, "alone", main.optTaskSched_after, Now, Path.Combine(Dir, "n.mgf"))
                    Assert.Equal("now", GetTask(alone).schedule_type)
                    Assert.True(WaitUntil(Function() Completed(alone), 120))
                End Sub)
    End Sub
End Class
