' Exercises the preferences dialog and the engine that reads what it saves. The constructor, which
' xUnit runs anew for each test, gives the GUI's globals a fresh app data folder, a finished
' start-up, a -debug command line and an open event log. Buttons that open file or message dialogs
' are run through Answer or WhileDialogs, which fill in and close those dialogs.
Imports System.Windows.Forms
Imports MascotDataAccess
Imports MascotLib
Imports Daemon

''' <summary>
''' The preferences dialog: what it saves is what it and the engine load back; backup and restore of the
''' task database; the ODBC drivers as unixODBC lists them; Edit > Preferences asking again for unusable ones.
''' </summary>
Public Class PreferencesTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "prefs_tests")

    Public Sub New()
        FreshDir(Dir, True)
        modGlobal.myAppDataPath = Dir
        modGlobalGUI.oUtilXmlAccess = Nothing
        modGlobalGUI.StillStartingUp = False
        modGlobal.CmdArgs = {"MascotDaemon.exe", "-debug"}
        Utilities.g_Log = New MascotLog(False)
        Utilities.g_Log.Open(FileAccess.Write)
    End Sub

    Private Shared Function ShowPreferences() As frmPreferences
        Dim f As New frmPreferences
        f.Show()
        Return f
    End Function

    ' Runs the action, answering each dialog it opens: a file name where one is asked for, then OK or Open
    Private Shared Sub Answer(sFile As String, action As Action)
        ' Every editable drop-down on the dialog gets the file name, and then OK or Open is
        ' pressed. Returning False lets WhileDialogs go on answering each further dialog the
        ' action opens.
        WhileDialogs(action, Function(f)
                                 For Each c In AllControls(f).OfType(Of ComboBox).Where(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                                     c.Text = sFile
                                 Next
                                 Press(f, "OK", "Open")
                                 Return False
                             End Function)
    End Sub

    <Fact>
    Public Sub SavedPreferencesAreLoadedBackByDialogAndEngine()
        Dim f As frmPreferences = ShowPreferences()
        f.txtUrl.Text = "http://127.0.0.1:18092/mascot/cgi/"
        ' Engine index 4 offers the PostgreSQL Unicode driver, as the odbcinst.ini test also
        ' shows.
        f.cboOdbcDbEngine.SelectedIndex = 4
        f.cboOdbcDriver.SelectedItem = "PostgreSQL Unicode"
        f.txtOdbcUser.Text = "daemon"
        f.txtOdbcPassword.Text = "daemon"
        f.txtOdbcDatabase.Text = "daemon_test"
        f.txtMascotPassword.Text = "secret"
        f.FlowLayoutPanel1.Controls.OfType(Of TextBox).Last().Text = "/bin/true"
        ' A click on the batch-mode box reaches the box that is saved, with no other box on top of it
        Dim batch As CheckBox = f.chkUseBatchMode
        DirectCast(batch.Parent.Parent, TabControl).SelectedTab = DirectCast(batch.Parent, TabPage)
        Assert.Same(batch, batch.Parent.GetChildAtPoint(New Drawing.Point(batch.Left + 5, batch.Top + 5), GetChildAtPointSkip.Invisible))
        f.cmdSave.PerformClick()
        Assert.False(modGlobalGUI.CancelPreferences)

        Dim g As frmPreferences = ShowPreferences()
        ' Server and port were never typed, yet the reloaded dialog shows localhost and 5432
        ' filled in.
        Assert.Equal({"PostgreSQL Unicode", "daemon", "daemon", "daemon_test", "localhost", "5432", "secret", "/bin/true"},
                     {g.cboOdbcDriver.Text, g.txtOdbcUser.Text, g.txtOdbcPassword.Text, g.txtOdbcDatabase.Text, g.txtOdbcServer.Text, g.txtOdbcPort.Text,
                      g.txtMascotPassword.Text, g.FlowLayoutPanel1.Controls.OfType(Of TextBox).Last().Text})
        g.Close()

        ' The engine builds its ODBC connection string from the saved values in the order Driver,
        ' Uid, Pwd, Database, Server, Port, each part ending with a semicolon.
        Assert.True(Service.modGlobal.LoadPreferences())
        Assert.Equal("Driver={PostgreSQL Unicode};Uid=daemon;Pwd=daemon;Database=daemon_test;Server=localhost;Port=5432;", Service.modGlobal.strADOConnect)
        Assert.Equal("http://127.0.0.1:18092/mascot/cgi/", Service.modGlobal.default_mascot_url)
        Assert.Equal("secret", Utilities.MascotPassword)
        ' The app data path is saved to both the engine's global and the machine-wide preference.
        Assert.Equal(Dir, Service.modGlobal.myAppDataPath)
        Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
            Assert.Equal(Dir, p.GetValue("AppDataPath"))
        End Using
    End Sub

    <Fact>
    Public Sub BackupIsRestoredIntoAnEmptyDatabaseAtTheEnginesVersion()
        ' Both files and any earlier export are removed first, so the backup that Single finds
        ' later is this run's only one.
        Dim sFrom As String = Path.Combine(Dir, "from.vdb5"), sTo As String = Path.Combine(Dir, "to.vdb5")
        File.Delete(sFrom)
        File.Delete(sTo)
        For Each sOld In Directory.GetFiles(Dir, "*_TaskDB_Export.xml")
            File.Delete(sOld)
        Next
        ' Engine 5 uses a VistaDB file. The tables are created and stamped with the current
        ' version, and one task with a quote in its label is added to check that it survives
        ' export and import.
        modGlobal.iOdbcDbEngine = 5
        modGlobal.strADOConnect = $"data source='{sFrom}'"
        Using db As New MascotDBConnection(modGlobal.strADOConnect, 5)
            Assert.True(modGlobal.UpdateDbCreateNewTables(db.GetMascotDB(), 5))
            db.SetDBVersion(MascotDBConnection.CurrentDBVersion)
            Call New DaemonTaskTable(db).AddNew(New DaemonTaskRow With {.task_label = "it's saved", .task_status = "new", .schedule_type = "now", .start_time = Now})
        End Using
        Dim f As frmPreferences = ShowPreferences()
        ' Tab 2 holds the backup and restore buttons.
        f.tabPreferences.SelectedIndex = 2
        Answer("", Sub() f.cmdBackup.PerformClick())
        Dim sBackup As String = Directory.GetFiles(Dir, "*_TaskDB_Export.xml").Single()

        ' The restore target is a file that doesn't exist yet, so the restored database must come
        ' out at the engine's current version.
        modGlobal.strADOConnect = $"data source='{sTo}'"
        Answer(sBackup, Sub() f.cmdRestore.PerformClick())
        ' A restore sets the GUI's exit flag; the test resets it so that later tests see a running
        ' GUI.
        Assert.True(modGlobalGUI.ExitGUI)
        modGlobalGUI.ExitGUI = False
        Using db As New MascotDBConnection(modGlobal.strADOConnect, 5)
            Assert.Equal(MascotDBConnection.CurrentDBVersion, db.GetDBVersion())
            Dim tasks As New DaemonTaskTable(db)
            tasks.Reload()
            Assert.Equal("it's saved", tasks.Cast(Of DaemonTaskRow).Single().task_label)
        End Using
    End Sub

    ' Edit > Preferences with a task database that can't be opened asks again, as the start does; the GUI and
    ' a restarted engine then work on the connection given there
    <Fact>
    Public Sub UnusableConnectionSavedFromTheMenuIsAskedForAgain()
        ' Each preferences form is handled once. The first save uses a wrong password and the
        ' second the right one, and returning True after the second ends the handling.
        Dim shown As New List(Of Form)
        Assert.True(WithGui(Dir, 18094, Sub(main)
                                            WhileDialogs(AddressOf main.mnuEditPreferences.PerformClick,
                                                         Function(f)
                                                             If TypeOf f IsNot frmPreferences OrElse shown.Contains(f) Then Return False
                                                             shown.Add(f)
                                                             Dim p As frmPreferences = CType(f, frmPreferences)
                                                             p.cboOdbcDbEngine.SelectedIndex = 4
                                                             p.cboOdbcDriver.SelectedItem = "PostgreSQL Unicode"
                                                             p.txtOdbcUser.Text = "daemon"
                                                             p.txtOdbcPassword.Text = If(shown.Count = 1, "wrong", "daemon")
                                                             p.txtOdbcDatabase.Text = "daemon_test"
                                                             p.cmdSave.PerformClick()
                                                             Return shown.Count = 2
                                                         End Function)
                                            Assert.Equal(2, shown.Count)
                                            main.tabMain.SelectedIndex = 2
                                            main.cmdTaskNew.PerformClick()
                                            ' The saved connection is the one from the second
                                            ' dialog, with the right password.
                                            Assert.Contains("Pwd=daemon;", modGlobal.strADOConnect)
                                            ' Two engine start-ups in the log show that the engine
                                            ' was restarted after the working connection was
                                            ' saved.
                                            Assert.True(WaitUntil(Function() Text.RegularExpressions.Regex.Matches(ReadLog(Dir), "engine Start Up").Count = 2))
                                        End Sub))
    End Sub

    <Fact>
    Public Sub OdbcDriversOfTheEngineComeFromOdbcinstIni()
        ' ODBCSYSINI makes unixODBC read odbcinst.ini from the test folder, and this file lists
        ' two drivers.
        File.WriteAllText(Path.Combine(Dir, "odbcinst.ini"), "[PostgreSQL Unicode]" & vbLf & "Driver=psqlodbcw.so" & vbLf & "[MariaDB Unicode]" & vbLf & "Driver=libmaodbc.so" & vbLf)
        Environment.SetEnvironmentVariable("ODBCSYSINI", Dir)
        Try
            Dim f As frmPreferences = ShowPreferences()
            ' Switching the engine away and back makes the dialog fill its driver list again; for
            ' engine 4 only the PostgreSQL driver is offered.
            f.cboOdbcDbEngine.SelectedIndex = 0
            f.cboOdbcDbEngine.SelectedIndex = 4
            Assert.Equal({"PostgreSQL Unicode"}, f.cboOdbcDriver.Items.Cast(Of String))
            f.Close()
        Finally
            ' Cleared whatever happens, so later tests use the system's own driver list.
            Environment.SetEnvironmentVariable("ODBCSYSINI", Nothing)
        End Try
    End Sub
End Class
