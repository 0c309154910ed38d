Imports System.Threading
Imports MascotDataAccess
Imports MascotLib

''' <summary>
''' The GUI's start (frmMain.Load through its default instance, as My.Application runs it) on a fresh
''' machine: preferences present, no task database yet; the search-server stand-in answers.
''' </summary>
Public Class GuiStartTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "gui_tests")
    Private Const Ns As String = "http://www.quasanix.com/xmlns/schema/daemon_di_utils_1"

    <Fact>
    Public Sub FreshStartCreatesTaskDatabaseAndOpensMainForm()
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        Dim sFile As String = Path.Combine(Dir, "TaskDB.vdb5")
        ' the import utility list the installer puts beside the task database: none listed
        File.WriteAllText(Path.Combine(Dir, "daemon_di_utils.xml"), $"<utilities xmlns=""{Ns}""/>")
        File.WriteAllText(Path.Combine(Dir, "daemon_di_utils_1.xsd"), $"<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""{Ns}"" elementFormDefault=""qualified""><xs:element name=""utilities""/></xs:schema>")
        Using p As New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", True)
            p.SetValue("OdbcDbEngine", "5")
            p.SetValue("OdbcDbDatabase", sFile)
            p.SetValue("BaseUrl", "http://127.0.0.1:18090/mascot/cgi/")
            p.SetValue("AppDataPath", Dir)
            p.SetValue("PeakListRoot", Path.Combine(Dir, "MGF"))
            p.SetValue("ParametersFromFile", "1")
        End Using
        Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", True)
            p.SetValue("AppDataPath", Dir)
        End Using
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(AppContext.BaseDirectory, "SearchServer.exe")}"" 18090") With {.UseShellExecute = False})
        Thread.Sleep(2000)
        Try
            Dim main As Daemon.frmMain = Daemon.My.MyProject.Forms.frmMain
            main.Show()
            Assert.True(main.Visible)
            Assert.Equal(0, main.tabMain.SelectedIndex)
            Assert.Equal(4, main.tabMain.TabCount)
            Assert.Equal("2.8.300", Daemon.modGlobalGUI.ServerVersion)
            Assert.Contains("SwissProt", main.m_allDB.Keys)
            Assert.True(File.Exists(Path.Combine(Dir, "parameters", "default.par")))
            Using db As New MascotDBConnection($"data source='{sFile}'", 5)
                Assert.Equal(MascotDBConnection.CurrentDBVersion, db.GetDBVersion())
            End Using
            main.Close()
        Finally
            ' without -debug the start has started the engine too
            Using helper As New MascotServiceHelper
                Dim bRunning As Boolean = False
                For i = 1 To 100
                    bRunning = helper.BlipService(True)
                    If bRunning Then Exit For
                    Thread.Sleep(300)
                Next
                If bRunning Then helper.StopMascotDaemonService(True)
                Assert.True(bRunning)
            End Using
            server.Kill()
        End Try
    End Sub
End Class
