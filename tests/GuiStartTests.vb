Imports MascotDataAccess

''' <summary>
''' The GUI's start (frmMain.Load through its default instance, as My.Application runs it) on a fresh
''' machine: preferences present, no task database yet; the search-server stand-in answers.
''' </summary>
Public Class GuiStartTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "gui_tests")

    <Fact>
    Public Sub FreshStartCreatesTaskDatabaseAndOpensMainForm()
        ' without -debug the start starts the engine too
        Assert.True(WithGui(Dir, 18090, Sub(main)
                                            Assert.True(main.Visible)
                                            Assert.Equal(0, main.tabMain.SelectedIndex)
                                            Assert.Equal(4, main.tabMain.TabCount)
                                            Assert.Equal("2.8.300", Daemon.modGlobalGUI.ServerVersion)
                                            Assert.Contains("SwissProt", main.m_allDB.Keys)
                                            Assert.True(File.Exists(Path.Combine(Dir, "parameters", "default.par")))
                                            Using db As New MascotDBConnection($"data source='{Path.Combine(Dir, "TaskDB.vdb5")}'", 5)
                                                Assert.Equal(MascotDBConnection.CurrentDBVersion, db.GetDBVersion())
                                            End Using
                                        End Sub))
    End Sub
End Class
