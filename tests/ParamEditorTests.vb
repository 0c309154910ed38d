Imports System.Threading
Imports System.Windows.Forms
Imports MascotLib

''' <summary>
''' The GUI (with the search-server stand-in), started once for the Parameter Editor tests.
''' </summary>
Public Class ParamEditorFixture
    Implements IDisposable
    ''' <summary>
    ''' The tests build their file and database paths under this folder.
    ''' </summary>
    Public Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "param_tests")
    Friend ReadOnly Main As Daemon.frmMain
    Private ReadOnly Server As Process

    Public Sub New()
        FreshDir(Dir, True)
        SetMachinePreferences(Dir, 18296, ShortDelays.Concat({"ShowAllMods", "0"}).ToArray())
        Server = StartSearchServer(18296)
        Thread.Sleep(2000)
        Main = ShowMain()
        ' Tab 3 is the Parameter Editor; any test that leaves it switches back.
        Main.tabMain.SelectedIndex = 3
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleared before closing, so no unsaved parameter changes are pending when the form
        ' closes; then the engine and the server process are stopped.
        Daemon.modGlobalGUI.ParamDirty = False
        Main.Close()
        StopGuiEngine(0)
        Server.Kill()
    End Sub
End Class

Public Class ParamEditorTests
    Implements IClassFixture(Of ParamEditorFixture)
    Private ReadOnly Main As Daemon.frmMain

    ''' <summary>
    ''' xUnit makes a new instance for each test while the fixture stays shared, so this reset runs
    ''' before every test.
    ''' </summary>
    Public Sub New(fixture As ParamEditorFixture)
        Main = fixture.Main
        Daemon.modGlobalGUI.ParamDirty = False
        Main.cmdParamNew.PerformClick()
    End Sub

    ' Runs open (which shows a dialog of type T) while act works the dialog
    Private Shared Sub WithDialog(Of T As Form)(act As Action(Of T), open As Action)
        ' Only a form of type T is handled. Any other form is passed over with False, and True
        ' marks the awaited dialog as done.
        WhileDialogs(open, Function(f)
                               If TypeOf f IsNot T Then Return False
                               act(f)
                               Return True
                           End Function)
    End Sub

    ''' <summary>
    ''' Packs every control a parameter set stores into one string, with lists joined by commas and
    ''' fields by bars, so a whole editor state compares in one assert.
    ''' </summary>
    Private Function EditorState() As String
        Dim m = Main
        Return String.Join("|", {m.txtParamCOM.Text, m.txtParamTOL.Text, m.cboParamTOLU.Text, m.cboParamPFA.Text, m.cboParamCLE.Text, m.cboParamCHARGE.Text,
            m.cboParamREPORT.Text, m.cboParamTARGET_FDR_PERCENT.Text, m.cboParamTAXONOMY.Text, m.optParamMASS_avg.Checked, m.chkParamSEARCH.Checked,
            m.chkParamDECOY.Checked, m.chkParamERRORTOLERANT.Checked, m.chkParamPERCOLATE.Checked, m.cboParamCrossLinking.Text,
            String.Join(",", m.lstParamDB.Items.Cast(Of Object)), String.Join(",", m.lstParamMODS.Items.Cast(Of Object)), String.Join(",", m.lstParamIT_MODS.Items.Cast(Of Object))})
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SavedSetOpensWithTheSameControls(fromFile As Boolean)
        ' The global flag switches storage between .par files and the database; the Finally puts
        ' True back whatever the asserts do.
        Utilities.g_bparametersFromFile = fromFile
        Try
            Main.txtParamCOM.Text = "round trip"
            Main.txtParamTOL.Text = "10"
            Main.cboParamTOLU.SelectedItem = "ppm"
            Main.cboParamPFA.SelectedIndex = 2
            Main.cboParamCLE.SelectedItem = "Lys-C"
            Main.cboParamREPORT.SelectedItem = "AUTO"
            Main.cboParamTARGET_FDR_PERCENT.SelectedItem = "5%"
            Main.optParamMASS_avg.Checked = True
            Main.chkParamDECOY.Checked = True
            Main.chkParamPERCOLATE.Checked = True
            Main.lstParamDB.Items.AddRange({"SwissProt", "contaminants"})
            Main.lstParamMODS.Items.Add("Carbamidomethyl (C)")
            Main.lstParamIT_MODS.Items.AddRange({"Oxidation (M)", "Phospho (ST)"})
            Dim sState As String = EditorState()
            ' A file set is named by its full path, a database set by its label.
            Dim sName As String = If(fromFile, Path.Combine(ParamEditorFixture.Dir, "parameters", "trip.par"), "trip")
            ' The name goes into the label's Tag before Save; after reopening, the label's Text
            ' must show that same name.
            Main.lblParamPfile.Tag = sName
            Main.cmdParamSave.PerformClick()
            Assert.False(Daemon.modGlobalGUI.ParamDirty)
            Main.cmdParamNew.PerformClick()
            ' If New left the controls unchanged, the final comparison would prove nothing.
            Assert.NotEqual(sState, EditorState())
            If fromFile Then
                Main.OpenParameterFile(sName)
            Else
                ' A database set is opened through the label chooser dialog, while a file set is
                ' opened directly by its path.
                WithDialog(Of Daemon.frmChooseParamSetLabel)(Sub(f)
                                                                 f.cboParamSetOpen.SelectedItem = "trip"
                                                                 f.cmdOK.PerformClick()
                                                             End Sub, AddressOf Main.cmdParamOpen.PerformClick)
            End If
            Assert.Equal(sName, Main.lblParamPfile.Text)
            Assert.Equal(sState, EditorState())
        Finally
            Utilities.g_bparametersFromFile = True
        End Try
    End Sub

    ' Edit > Preferences moves the parameter sets to the database and back; each time the Task Editor's New
    ' and Run search with the default set of the new place, with no restart of the GUI
    <Fact>
    Public Sub DefaultSetOfTheStorageChosenInPreferencesIsSearched()
        ' Database storage is tried first and then files, both in the same running GUI.
        For Each fromFile As Boolean In {False, True}
            WithDialog(Of Daemon.frmPreferences)(Sub(f)
                                                     If fromFile Then f.m_radSearchParmsTextFiles.Checked = True Else f.m_radSearchParmsDatabase.Checked = True
                                                     f.cmdSave.PerformClick()
                                                 End Sub, AddressOf Main.mnuEditPreferences.PerformClick)
            Main.tabMain.SelectedIndex = 2
            Main.cmdTaskNew.PerformClick()
            ' New takes the default set of the storage just chosen: default.par in the parameters
            ' folder, or the database set labelled default.
            Assert.Equal(If(fromFile, Path.Combine(ParamEditorFixture.Dir, "parameters", "default.par"), "default"), Main.txtTaskParam.Text)
            Main.txtTaskLabel.Text = "default set " & fromFile
            Main.lstTaskFiles.Items.Add(WriteMgf(Path.Combine(ParamEditorFixture.Dir, fromFile & ".mgf")))
            Main.cmdTaskRun.PerformClick()
            ' Polls the task database, with a limit of 90, until the task is completed and has a
            ' result with a returned value and a non-empty accession. If the wait fails, the GUI
            ' log is the failure message.
            Assert.True(WaitUntil(Function()
                                      Using db As New MascotDataAccess.MascotDBConnection($"data source='{Path.Combine(ParamEditorFixture.Dir, "TaskDB.vdb5")}'", 5)
                                          Dim tasks As New DaemonTaskTable(db)
                                          tasks.Reload()
                                          ' Single fails if the label is missing or repeated;
                                          ' because the label includes the loop value, the two
                                          ' passes make distinct tasks.
                                          Dim task As DaemonTaskRow = tasks.Single(Function(x) x.task_label = Main.txtTaskLabel.Text)
                                          Dim results As New DaemonResultTable(db)
                                          results.LoadResultsForTask(task.task_UID.Value)
                                          Return task.task_status = "completed" And results.Any(Function(r) r.returned.HasValue And r.accession > "")
                                      End Using
                                  End Function, 90), ReadLog(ParamEditorFixture.Dir))
            ' Back to the editor tab for the next pass and the next test.
            Main.tabMain.SelectedIndex = 3
        Next
    End Sub

    <Fact>
    Public Sub DatabasesDialogMovesADatabaseIntoTheSet()
        WithDialog(Of Daemon.frmDatabases)(Sub(f)
                                               ' The available list shows names with leading
                                               ' spaces, while the set's list receives the trimmed
                                               ' name.
                                               f.lstAvailableDB.SelectedItem = "     contaminants"
                                               f.cmdAvailable2Selected.PerformClick()
                                               f.cmdOK.PerformClick()
                                           End Sub, AddressOf Main.cmdParamDB.PerformClick)
        Assert.Equal({"contaminants"}, Main.lstParamDB.Items.Cast(Of String))
        Assert.True(Daemon.modGlobalGUI.ParamDirty)
    End Sub

    <Fact>
    Public Sub DatabasesDialogRefusesASecondDatabaseBeforeServer23()
        Main.lstParamDB.Items.Add("SwissProt")
        Dim sVersion As String = Daemon.modGlobalGUI.ServerVersion
        Daemon.modGlobalGUI.ServerVersion = "2.2"
        Dim bOk As Boolean = True
        Try
            WithDialog(Of Daemon.frmDatabases)(Sub(f)
                                                   f.lstAvailableDB.SelectedItem = "     contaminants"
                                                   f.cmdAvailable2Selected.PerformClick()
                                                   bOk = f.cmdOK.Enabled
                                                   f.cmdCancel.PerformClick()
                                               End Sub, AddressOf Main.cmdParamDB.PerformClick)
        Finally
            Daemon.modGlobalGUI.ServerVersion = sVersion
        End Try
        Assert.False(bOk)
        Assert.Equal({"SwissProt"}, Main.lstParamDB.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub ModificationsDialogSetsFixedAndVariableMods()
        ' The fixed and variable lists fill from the same list of all modifications, each through
        ' its own button.
        WithDialog(Of Daemon.frmModifications)(Sub(f)
                                                   f.lstAllMods.SelectedItem = "Carbamidomethyl (C)"
                                                   f.cmdAll2Fixed.PerformClick()
                                                   f.lstAllMods.SelectedItem = "Phospho (ST)"
                                                   f.cmdAll2Variable.PerformClick()
                                                   f.cmdOK.PerformClick()
                                               End Sub, AddressOf Main.cmdParamMODS.PerformClick)
        Assert.Equal({"Carbamidomethyl (C)"}, Main.lstParamMODS.Items.Cast(Of String))
        Assert.Equal({"Phospho (ST)"}, Main.lstParamIT_MODS.Items.Cast(Of String))
        Assert.True(Daemon.modGlobalGUI.ParamDirty)
    End Sub
End Class
