Option Strict Off
Option Explicit On

Imports MascotLib

''' <summary>
''' The GUI's own globals. modGlobal (linked from the engine) holds what GUI and engine share; a VB
''' module cannot be partial, so what only the GUI's forms use stands here.
''' </summary>
Module modGlobalGUI

    Public Const GuiUserAgent As String = "Mascot Daemon"

    Public ServerVersion As String = ""
    Public MascotServerUrl As String = ""
    Public sessionID As String = ""
    Public MascotSecurityEnabled As Boolean
    Public spoofable() As Utilities.MASCOT_USERS

    Public ParamDirty As Boolean
    Public ParamSetLabel As String = ""
    Public parameterSortOrder As ParameterSortPreference
    Public DataPath As String = ""

    ' External commands of the task being edited (frmActions)
    Public PreTaskCommand As String = ""
    Public PreTaskWait As Boolean
    Public PreTaskHalt As Boolean
    Public PreSearchCommand As String = ""
    Public PreSearchWait As Boolean
    Public PreSearchHalt As Boolean
    Public PostSearchCommand As String = ""
    Public PostSearchWait As Boolean
    Public PostSearchHalt As Boolean
    Public PostTaskCommand As String = ""
    Public PostTaskWait As Boolean
    Public PostTaskHalt As Boolean

    Public ExportFields As String = ""
    Public TaskOptionsDistiller As String = ""
    Public oUtilXmlAccess As UtilXmlAccess
    Public g_StatusTreeFilters As StatusTreeFilters

    Public ExitGUI As Boolean
    Public CancelPreferences As Boolean
    Public StillStartingUp As Boolean
    Public DistillerMascotSecurityOK As Boolean
    Public DistillerWebAuthOK As Boolean

    Public Enum ParameterSortPreference
        AlphabeticalAsc
        DateSortedDescending
    End Enum

    ''' <summary>
    ''' The status tree's filters (frmFilters); "--- Any ---" or "" lets every task through.
    ''' </summary>
    Public Structure StatusTreeFilters
        Public active As Boolean
        Public task_status As String
        Public task_type As String
        Public task_name As String
        Public user As String
        Public computer As String
        Public parameter_set As String
        Public import_filter As String
        Public low_task_number As String
        Public high_task_number As String
    End Structure

    ' Shows on the Task Editor's buttons whether export fields / external commands are set.
    Public Sub SetTaskExportTellTale(ByVal bSet As Boolean)
        SetTellTale(frmMain.cmdTaskExport, bSet)
    End Sub

    Public Sub SetTaskExternalTellTale(ByVal bSet As Boolean)
        SetTellTale(frmMain.cmdTaskExternal, bSet)
    End Sub

    Private Sub SetTellTale(ByVal cmd As Button, ByVal bSet As Boolean)
        cmd.Font = New Font(cmd.Font, If(bSet, FontStyle.Bold, FontStyle.Regular))
    End Sub

    ''' <summary>
    ''' WM_VSCROLL (&amp;H115) to a tree view: SB_LINEUP (0) or SB_LINEDOWN (1) scrolls it by one node.
    ''' </summary>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim tvw As TreeView = TryCast(Control.FromHandle(hWnd), TreeView)
        If wMsg = &H115 AndAlso tvw IsNot Nothing AndAlso tvw.TopNode IsNot Nothing Then
            Dim n As TreeNode = If(wParam = 1, tvw.TopNode.NextVisibleNode, tvw.TopNode.PrevVisibleNode)
            If n IsNot Nothing Then tvw.TopNode = n
        End If
        Return 0
    End Function

    ''' <summary>
    ''' CB_LIMITTEXT (321) to a combo box: wParam is the most characters its text may hold.
    ''' </summary>
    Public Function SendMessageByNum(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim cbo As ComboBox = TryCast(Control.FromHandle(New IntPtr(hWnd)), ComboBox)
        If wMsg = 321 AndAlso cbo IsNot Nothing Then cbo.MaxLength = wParam
        Return 0
    End Function

    Public Function ExecCmd(ByRef CmdLine As String, ByRef Args As String, Optional ByRef WaitForFinish As Boolean = False, Optional ByRef WindowType As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
        Return Utilities._ExecCmd(CmdLine, Args, WaitForFinish, WindowType)
    End Function

    ''' <summary>
    ''' Logs the message at its level (0 information, 1 warning, 2 error) and shows it.
    ''' </summary>
    Public Sub DisplayError(ByVal iLevel As Integer, ByVal iTask As Integer, ByVal sLabel As String, ByVal sFile As String, ByVal sMsg As String)
        Utilities.g_Log.AddEvent(CType(iLevel, MascotLog.eEventLevel), iTask, sLabel, sFile, sMsg, False)
        MsgBox(sMsg, If(iLevel = 1, MsgBoxStyle.Exclamation, If(iLevel = 2, MsgBoxStyle.Critical, MsgBoxStyle.Information)), "Mascot Daemon")
    End Sub

    ''' <summary>
    ''' Offers to save the edited parameter set. False: the user cancelled (or the save did not
    ''' happen) and the caller must not go on.
    ''' </summary>
    Public Function QuerySave(ByVal oName As Object) As Boolean
        Select Case MsgBox("Save changes to parameter set " & CStr(oName) & "?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Mascot Daemon")
            Case MsgBoxResult.Yes
                frmMain.tabMain.SelectedIndex = 3
                frmMain.cmdParamSave.PerformClick()
                Return Not ParamDirty
            Case MsgBoxResult.No
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' GET ServerUrl &amp; DocumentPath with the session of the server's login (sessionID= added when
    ''' its security is on). False when no session can be had or the request fails.
    ''' </summary>
    Public Function GetHttpDocWithLogin(ByVal ServerUrl As String, ByVal DocumentPath As String, ByRef sResponse As String) As Boolean
        Dim sAck As String = ""
        On Error GoTo Failed
        If sessionID = "" Then
            MascotLogin(ServerUrl)
        ElseIf MascotSecurityEnabled Then
            ' check that the server has not timed out and forgotten us
            If Utilities.GetHttpDocWrapper(ServerUrl & "login.pl?display=nothing&onerrdisplay=nothing&action=ispermitted&sessionID=" & sessionID & "&sectask=" & SECTASK_DAEMONCLIENT, True, sAck, GuiUserAgent) Then
                If InStr(sAck, "error=") = 0 Or InStr(sAck, "errorstring=") = 0 Or InStr(sAck, "sessionID=") = 0 Or InStr(sAck, sessionID) = 0 Then
                    MascotLogin(ServerUrl)
                End If
            End If
        End If
        If sessionID = "" Then
            sResponse = ""
            Return False
        End If
        If MascotSecurityEnabled Then
            DocumentPath &= If(LCase(DocumentPath) = "get_params.pl", "?", "&") & "sessionID=" & sessionID
        End If
        Return Utilities.GetHttpDocWrapper(ServerUrl & DocumentPath, True, sResponse, GuiUserAgent)
Failed:
        Return False
    End Function

    ' Security disabled gives a session at once; otherwise the user's login, or web
    ' authentication and then a guest login when no user name is set.
    Private Sub MascotLogin(ByVal sUrl As String)
        sessionID = ""
        MascotSecurityEnabled = False
        If Try2GetSessionID(sUrl, "issecuritydisabled") Then Exit Sub
        MascotSecurityEnabled = True
        If Utilities.MascotUserName <> "" Then
            Try2GetSessionID(sUrl, "login&username=" & Uri.EscapeDataString(Utilities.MascotUserName) & "&password=" & Uri.EscapeDataString(Utilities.MascotPassword))
        ElseIf Not Try2GetSessionID(sUrl, "webauthentication") Then
            Try2GetSessionID(sUrl, "guestlogin")
        End If
    End Sub

    ' POSTs a login.pl action; True when the reply has error=0 and a session ID.
    Private Function Try2GetSessionID(ByVal sUrl As String, ByVal sAction As String) As Boolean
        Dim sReply As String = ""
        If Not Utilities.PostHttpDocWrapper(sUrl & "login.pl", "display=nothing&onerrdisplay=nothing&action=" & sAction, True, sReply, GuiUserAgent) Then Return False
        Dim nError As Integer = -9999
        For Each sLine As String In sReply.Split(vbCrLf.ToCharArray())
            Dim sParts() As String = sLine.Split("="c)
            If sParts.Length = 2 Then
                Select Case sParts(0)
                    Case "error" : nError = CInt(Val(sParts(1)))
                    Case "sessionID" : sessionID = sParts(1)
                End Select
            End If
        Next
        Return nError = 0 And sessionID <> ""
    End Function

    ''' <summary>
    ''' Fills spoofable with the server's users (quoted CSV lines: user name, id, type, full name,
    ''' email) when its security is on; False when there is no such list.
    ''' </summary>
    Public Function GetSpoofList(ByVal sURL As String) As Boolean
        Dim sResponse As String = ""
        ReDim spoofable(0)
        If Not GetHttpDocWithLogin(sURL, "get_params.pl?Show=MS_USERS", sResponse) Then Return False
        If Not MascotSecurityEnabled Then Return False
        Dim users As New List(Of Utilities.MASCOT_USERS)
        For Each sLine As String In sResponse.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If InStr(sLine, """,""") > 0 Then
                Dim sParts() As String = Split(sLine.Substring(1, sLine.Length - 2), """,""")
                If UBound(sParts) > 3 Then
                    Dim u As New Utilities.MASCOT_USERS
                    u.user_name = sParts(0)
                    u.user_id = CShort(Val(sParts(1)))
                    u.user_type = CShort(Val(sParts(2)))
                    u.user_full_name = sParts(3)
                    u.user_email = sParts(4)
                    users.Add(u)
                End If
            End If
        Next
        If users.Count = 0 Then Return False
        spoofable = users.ToArray()
        Return True
    End Function

End Module
