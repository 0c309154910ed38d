' Stores the preference form's settings and closes it. The Save handler opens a user-area
' preference store and writes each control's value under a fixed key. Check boxes and option
' buttons become "1" or "0", combo boxes become their selected index as text, and passwords are
' passed through MascotLib.Utilities.Encrypt first. ODBC values are assembled by OdbcPart from
' their flanking labels. Save then writes myAppDataPath a second time, into the global area, and
' clears CancelPreferences before closing, whereas Cancel only closes. The peak list root button
' lets the user pick that folder, starting from an MGF folder under myAppDataPath when none is
' set.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports MascotLib
Imports System.Windows.Forms.Design

Partial Friend Class frmPreferences
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Each ODBC field has a left and a right label around its text box; OdbcPart joins their texts
    ''' with the typed value, so changing a label's text changes the stored string.
    ''' </summary>
    Public WithEvents lblOdbcAdditional As System.Windows.Forms.Label
    Public WithEvents lblOdbcDbEngine As System.Windows.Forms.Label
    Public WithEvents lblOdbcServerRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcServerLeft As System.Windows.Forms.Label
    Public WithEvents lblOdbcPortRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcPortLeft As System.Windows.Forms.Label
    Public WithEvents lblOdbcDatabaseRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcDatabaseLeft As System.Windows.Forms.Label
    Public WithEvents lblOdbcPasswordRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcPasswordLeft As System.Windows.Forms.Label
    Public WithEvents lblOdbcUserRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcUserLeft As System.Windows.Forms.Label
    Public WithEvents lblOdbcDriverRight As System.Windows.Forms.Label
    Public WithEvents lblOdbcDriverLeft As System.Windows.Forms.Label
    Public WithEvents Label_6 As System.Windows.Forms.Label
    Public WithEvents txtPeakListRoot As System.Windows.Forms.TextBox
    Public WithEvents cmdPeakListRoot As System.Windows.Forms.Button
#End Region

	'UPGRADE_WARNING: Event cmdCancel.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub cmdCancel_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdCancel.Click
		' Closes without touching CancelPreferences, so it keeps whatever value it held before;
		' only Save sets it to False.
		Me.Close()
	End Sub

    ''' <summary>
    ''' Writes back every setting Load reads, in the form Load cuts apart (the ODBC parts with their
    ''' label texts, passwords encrypted), one path per import utility, and the application data
    ''' folder for the engine and for the log and lock code that read it from all users' settings.
    ''' </summary>
    Private Sub cmdSave_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdSave.Click
        ' The Using block disposes the store once every key below has been written.
        Using PrefStore As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.eUser, "Preferences", True)
            With PrefStore
                .SetValue("BaseUrl", txtUrl.Text)
                .SetValue("PeakListRoot", txtPeakListRoot.Text)
                ' A ticked box is stored as "1" and an unticked one as "0"; the other flags follow
                ' the same pattern.
                .SetValue("InsightIntegration", If(chkInsightIntegration.Checked, "1", "0"))
                .SetValue("UseBatchMode", If(chkUseBatchMode.Checked, "1", "0"))
                .SetValue("CommandLineMode", If(chkCommandLineMode.Checked, "1", "0"))
                .SetValue("TimeOut", txtTimeout.Text)
                ' SelectedIndex is -1 when no item is chosen, so that case is stored as "-1"; the
                ' other combo boxes stored by index behave the same way.
                .SetValue("AccessType", CStr(cboAccessType.SelectedIndex))
                .SetValue("Proxy", txtProxy.Text)
                ' Only two protocol values are recorded: "0" when optProtocol_0 is checked and "1"
                ' in every other case.
                .SetValue("Protocol", If(optProtocol_0.Checked, "0", "1"))
                .SetValue("OdbcDbEngine", CStr(cboOdbcDbEngine.SelectedIndex))
                ' The driver name is wrapped into a connection-string fragment, so a driver text
                ' of X is saved as "Driver={X};".
                .SetValue("OdbcDbDriver", "Driver={" & cboOdbcDriver.Text & "};")
                .SetValue("OdbcDbUser", OdbcPart(lblOdbcUserLeft, txtOdbcUser, lblOdbcUserRight))
                ' The label texts are joined to the password first and the whole fragment is then
                ' encrypted, so the stored value covers the labels too.
                .SetValue("OdbcDbPassword", MascotLib.Utilities.Encrypt(OdbcPart(lblOdbcPasswordLeft, txtOdbcPassword, lblOdbcPasswordRight)))
                ' VistaDB's database is the path as it stands
                .SetValue("OdbcDbDatabase", If(cboOdbcDbEngine.SelectedIndex = 5, txtOdbcDatabase.Text, OdbcPart(lblOdbcDatabaseLeft, txtOdbcDatabase, lblOdbcDatabaseRight)))
                .SetValue("OdbcDbServer", OdbcPart(lblOdbcServerLeft, txtOdbcServer, lblOdbcServerRight))
                .SetValue("OdbcDbPort", OdbcPart(lblOdbcPortLeft, txtOdbcPort, lblOdbcPortRight))
                .SetValue("OdbcDbAdditional", txtOdbcAdditional.Text)
                .SetValue("TimerTick", txtTimerTick.Text)
                .SetValue("NoDataDelay", txtNoDataDelay.Text)
                .SetValue("LockedOutDelay", txtLockedOutDelay.Text)
                .SetValue("MonitorActionDelay", txtMonitorActionDelay.Text)
                .SetValue("FollowerActionDelay", txtFollowerActionDelay.Text)
                .SetValue("TaskCheckInterval", txtTaskCheckInterval.Text)
                .SetValue("MascotUserName", txtMascotUserName.Text)
                .SetValue("MascotPassword", MascotLib.Utilities.Encrypt(txtMascotPassword.Text))
                .SetValue("ProxyUserName", txtProxyUserName.Text)
                .SetValue("ProxyPassword", MascotLib.Utilities.Encrypt(txtProxyPassword.Text))
                .SetValue("WebUserName", txtWebUserName.Text)
                .SetValue("WebPassword", MascotLib.Utilities.Encrypt(txtWebPassword.Text))
                .SetValue("CopyEventLogToTable", If(m_chkEventLogInDatabase.Checked, "1", "0"))
                .SetValue("ParametersFromFile", If(m_radSearchParmsTextFiles.Checked, "1", "0"))
                .SetValue("EnginePriority", CStr(cboEnginePriority.SelectedIndex))
                .SetValue("DistillerThreads", CStr(cboDistillerThreads.SelectedIndex))
                .SetValue("PeakListEncoding", CStr(cboEncoding.SelectedValue))
                .SetValue("AppDataPath", myAppDataPath)
                ' Names and text boxes are paired by index. The first Nothing name ends the loop,
                ' so entries after it are not saved.
                For Elindex As Integer = 0 To UBound(strDataImportName)
                    If IsNothing(strDataImportName(Elindex)) Then Exit For
                    .SetValue(strDataImportName(Elindex), txtDataImport(Elindex).Text)
                Next
            End With
        End Using
        ' The folder is written again into the global area, in a separate store opened only after
        ' the user store has been disposed.
        Using PrefStore As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.eGlobal, "Preferences", True)
            PrefStore.SetValue("AppDataPath", myAppDataPath)
        End Using
        ' Marks the dialog as saved rather than cancelled before it closes.
        CancelPreferences = False
        Me.Close()
    End Sub

    ' An ODBC part as Load cuts it apart: left label, value, right label; nothing when left blank
    Private Function OdbcPart(lblLeft As Label, txt As TextBox, lblRight As Label) As String
        Return If(txt.Text = "", "", lblLeft.Text & txt.Text & lblRight.Text)
    End Function

    Private Sub cmdPeakListRoot_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdPeakListRoot.Click

        'Put up a dialog to choose the root folder for peak lists

        Dim strFolderPath As String

        ' With no root set, the dialog opens at an MGF subfolder of myAppDataPath; otherwise it
        ' opens at the typed path.
        If txtPeakListRoot.Text = "" Then
            strFolderPath = System.IO.Path.Combine(myAppDataPath, "MGF")
        Else
            strFolderPath = txtPeakListRoot.Text
        End If

        Dim FolderBrowser As New FolderBrowserDialog

        With FolderBrowser
            .Description = "Root folder for files cached by data import filters"
            .SelectedPath = strFolderPath
            .ShowNewFolderButton = True

        End With

        ' The text box changes only when the user confirms with OK; cancelling the dialog keeps
        ' the previous path.
        If FolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPeakListRoot.Text = FolderBrowser.SelectedPath
        End If

    End Sub

End Class
