Imports System.Threading
Imports System.Windows.Forms
Imports MascotLib

''' <summary>
''' Setup the tests share: a machine's folder and preferences, the search-server stand-in, the engine,
''' the GUI's main form, waits, and a timer that answers the dialogs the forms open.
''' </summary>
Friend Module TestHelpers
    ' The engine's delays, shortened
    Friend ReadOnly ShortDelays() As String = {"TimerTick", "1", "NoDataDelay", "1", "LockedOutDelay", "1", "TaskCheckInterval", "1"}

    ' A fresh folder with the import utility list the installer puts beside the task database: the shipped one, or none listed
    Friend Sub FreshDir(dir As String, Optional shipped As Boolean = False)
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Const Ns As String = "http://www.quasanix.com/xmlns/schema/daemon_di_utils_1"
        If shipped Then
            For Each sFile In {"daemon_di_utils.xml", "daemon_di_utils_1.xsd"}
                File.Copy(Path.Combine(AppContext.BaseDirectory, sFile), Path.Combine(dir, sFile))
            Next
        Else
            File.WriteAllText(Path.Combine(dir, "daemon_di_utils.xml"), $"<utilities xmlns=""{Ns}""/>")
            File.WriteAllText(Path.Combine(dir, "daemon_di_utils_1.xsd"), $"<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""{Ns}"" elementFormDefault=""qualified""><xs:element name=""utilities""/></xs:schema>")
        End If
    End Sub

    ' Writes user preferences given as name/value pairs
    Friend Sub SetPreferences(ParamArray kv() As String)
        Using p As New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", True)
            For i = 0 To kv.Length - 1 Step 2
                p.SetValue(kv(i), kv(i + 1))
            Next
        End Using
    End Sub

    ' The preferences of a machine whose files are in dir (task database TaskDB.vdb5) with the stand-in on port; more pairs add or override
    Friend Sub SetMachinePreferences(dir As String, port As Integer, ParamArray more() As String)
        SetPreferences({"OdbcDbEngine", "5", "OdbcDbDatabase", Path.Combine(dir, "TaskDB.vdb5"), "BaseUrl", $"http://127.0.0.1:{port}/mascot/cgi/",
            "AppDataPath", dir, "PeakListRoot", Path.Combine(dir, "MGF"), "ParametersFromFile", "1"}.Concat(more).ToArray())
        Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", True)
            p.SetValue("AppDataPath", dir)
        End Using
    End Sub

    Friend Function StartSearchServer(port As Integer, Optional args As String = "") As Process
        Return Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(AppContext.BaseDirectory, "SearchServer.exe")}"" {port}{args}") With {.UseShellExecute = False})
    End Function

    Friend Function StartEngine() As Process
        ' A socket left by a killed engine would keep this one from opening its IPC channel
        Using helper As New MascotServiceHelper()
            If Not helper.BlipService(True) Then File.Delete(Path.Combine(Path.GetTempPath(), "MascotDaemonServer"))
        End Using
        Dim exe As String = Path.Combine(AppContext.BaseDirectory, "MascotDaemonEngine.exe")
        Return Process.Start(New ProcessStartInfo("mono", $"""{exe}"" -debug") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory})
    End Function

    ' Stops the engine over its IPC channel, so that it closes the channel; a killed engine leaves its socket behind
    Friend Sub StopEngine(proc As Process)
        If proc.HasExited Then Return
        Using helper As New MascotServiceHelper()
            helper.StopMascotDaemonService(True)
        End Using
        If Not proc.WaitForExit(20000) Then proc.Kill()
    End Sub

    ' Stops the engine the GUI's start started once it answers within the given time; False if it never answered
    Friend Function StopGuiEngine(Optional seconds As Integer = 30) As Boolean
        Using helper As New MascotServiceHelper
            Dim bRunning As Boolean = helper.BlipService(True) OrElse WaitUntil(Function() helper.BlipService(True), seconds)
            If bRunning Then
                helper.StopMascotDaemonService(True)
                WaitUntil(Function() Not helper.BlipService(True))
            End If
            Return bRunning
        End Using
    End Function

    ' frmMain's default instance, shown as My.Application shows it
    Friend Function ShowMain() As Daemon.frmMain
        Dim main As Daemon.frmMain = Daemon.My.MyProject.Forms.frmMain
        main.Show()
        Return main
    End Function

    ' A fresh machine with the stand-in on port; the main form shown (its start creates the task database and
    ' starts the engine), the body run on it, then all stopped. True if the engine the start started answered.
    Friend Function WithGui(dir As String, port As Integer, body As Action(Of Daemon.frmMain), ParamArray prefs() As String) As Boolean
        FreshDir(dir)
        SetMachinePreferences(dir, port, prefs)
        Dim server As Process = StartSearchServer(port)
        Thread.Sleep(2000)
        Dim main As Daemon.frmMain = Daemon.My.MyProject.Forms.frmMain
        Try
            main.Show()
            body(main)
        Finally
            main.Close()
            WithGui = StopGuiEngine()
            server.Kill()
        End Try
    End Function

    Friend Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        For i = 1 To seconds * 5
            If condition() Then Return True
            Thread.Sleep(200)
        Next
        Return False
    End Function

    ' The event log in dir, read while the engine may write it
    Friend Function ReadLog(dir As String) As String
        Dim sFile As String = Path.Combine(dir, "Mascot_Daemon_Event_Log.csv")
        If Not File.Exists(sFile) Then Return ""
        Using fs As New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), rd As New StreamReader(fs)
            Return rd.ReadToEnd()
        End Using
    End Function

    ' A peak list of one spectrum; the mass, unless given, differs with the name's length
    Friend Function WriteMgf(sFile As String, Optional mass As Integer = 0) As String
        File.WriteAllText(sFile, "BEGIN IONS" & vbLf & "PEPMASS=" & If(mass = 0, 500 + sFile.Length, mass) & vbLf & "CHARGE=2+" & vbLf & "110.1 20" & vbLf & "END IONS" & vbLf)
        Return sFile
    End Function

    ' Runs the action while a timer on the UI thread hands each shown dialog (not the main form, nor a preferences
    ' form a test shows modeless) to answer, until answer returns True
    Friend Sub WhileDialogs(action As Action, answer As Func(Of Form, Boolean))
        Using t As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Visible And Not TypeOf f Is Daemon.frmMain And Not (TypeOf f Is Daemon.frmPreferences And Not f.Modal) AndAlso answer(f) Then Return
                                   Next
                                   t.Start()
                               End Sub
            t.Start()
            action()
        End Using
    End Sub

    ' Presses the form's first button that reads one of the texts; False if it has none
    Friend Function Press(f As Form, ParamArray texts() As String) As Boolean
        Dim b As Button = AllControls(f).OfType(Of Button).FirstOrDefault(Function(x) texts.Contains(x.Text.Replace("&", "")))
        b?.PerformClick()
        Return b IsNot Nothing
    End Function

    Friend Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function
End Module
