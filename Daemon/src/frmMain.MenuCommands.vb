Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The application data folder where the log, lock and pid code reads it (all users' preferences),
    ''' on a first start the installer's folder (the default of LoadPreferences), holding the import
    ''' utility list that ships beside the program.
    ''' </summary>
    Private Sub SetUpAppDataPath()
        Using p As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", True)
            myAppDataPath = CStr(p.GetValue("AppDataPath"))
            If myAppDataPath Is Nothing Then
                myAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "QuasaNix", "Mascot Daemon")
                p.SetValue("AppDataPath", myAppDataPath)
            End If
        End Using
        Directory.CreateDirectory(myAppDataPath)
        For Each sFile As String In {"daemon_di_utils.xml", "daemon_di_utils_1.xsd"}
            If Not File.Exists(Path.Combine(myAppDataPath, sFile)) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFile), Path.Combine(myAppDataPath, sFile))
        Next
    End Sub

    ' Save only for an edited parameter set
    Private Sub mnuFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile.Click
        mnuFileSave.Enabled = ParamDirty
    End Sub

    ' Cut, Copy and Paste for the text box that has the focus: a selection to cut or copy, text to paste
    Private Sub mnuEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEdit.Click
        Dim txt As TextBoxBase = TryCast(ActiveControl, TextBoxBase)
        mnuEditCut.Enabled = txt IsNot Nothing AndAlso txt.SelectionLength > 0
        mnuEditCopy.Enabled = mnuEditCut.Enabled
        mnuEditPaste.Enabled = txt IsNot Nothing AndAlso Clipboard.ContainsText()
    End Sub

    Private Sub mnuEditCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditCut.Click
        If TypeOf ActiveControl Is TextBoxBase Then CType(ActiveControl, TextBoxBase).Cut()
    End Sub

    Private Sub mnuEditCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditCopy.Click
        If TypeOf ActiveControl Is TextBoxBase Then CType(ActiveControl, TextBoxBase).Copy()
    End Sub

    Private Sub mnuEditPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditPaste.Click
        If TypeOf ActiveControl Is TextBoxBase Then CType(ActiveControl, TextBoxBase).Paste()
    End Sub

    ' Clear (its shortcut is the Delete key) removes the selection, or the character after the caret
    Private Sub mnuEditClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditClear.Click
        Dim txt As TextBoxBase = TryCast(ActiveControl, TextBoxBase)
        If txt Is Nothing Then Exit Sub
        If txt.SelectionLength = 0 Then txt.SelectionLength = 1
        txt.SelectedText = ""
    End Sub

    ''' <summary>
    ''' The preferences dialog, with the refresh timer stopped; after a save the preferences are read
    ''' again, the task database made ready, the engine restarted and the GUI set up on them as at start-up.
    ''' </summary>
    Private Sub mnuEditPreferences_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditPreferences.Click
        tmrRefresh.Enabled = False
        Using f As New frmPreferences
            f.ShowDialog(Me)
        End Using
        If ExitGUI Then
            Me.Close()
            Exit Sub
        End If
        If Not CancelPreferences Then
            ' Preferences that can't be used, as at start-up: ask again, or close on Cancel
            Do Until LoadPreferences() AndAlso TaskDatabaseReady()
                Using f As New frmPreferences
                    f.ShowDialog(Me)
                End Using
                If CancelPreferences Then
                    Me.Close()
                    Exit Sub
                End If
            Loop
            If Not IsCmdArgSet(CmdArgs, "-debug") Then
                Using helper As New MascotServiceHelper
                    If helper.BlipService(True) Then
                        helper.StopMascotDaemonService(True)
                        Threading.Thread.Sleep(5000)
                    End If
                    helper.StartMascotDaemonService(True)
                End Using
            End If
            UsePreferences()
        End If
        tmrRefresh.Enabled = True
    End Sub

    ' The task database in use: engine, connection string (password masked) and version
    Private Sub mnuEditADO_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditADO.Click
        Dim sVersion As String
        Try
            Using DB As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                sVersion = DB.GetDBVersion()
            End Using
        Catch ex As Exception
            sVersion = ex.Message
        End Try
        MsgBox("Database engine: " & CType(iOdbcDbEngine, MascotDBConnection.eDbEngine).ToString() & vbCrLf &
               "Connection string: " & Regex.Replace(strADOConnect, "((?:Pwd|Password)=)[^;]*", "$1******", RegexOptions.IgnoreCase) & vbCrLf &
               "Database version: " & sVersion, vbOKOnly, "ODBC Information")
    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelpHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelpHelp.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Topic, "Documents/Introduction.htm")
    End Sub

    ' The splash screen, with its version and copyright, until clicked
    Private Sub mnuHelpAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelpAbout.Click
        Using f As New frmSplash
            f.ShowMessage("")
            f.ShowDialog(Me)
        End Using
    End Sub

End Class
