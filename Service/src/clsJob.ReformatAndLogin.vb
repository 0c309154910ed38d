' Converts three kinds of peak-list text file into BEGIN IONS / END IONS blocks written to a
' caller-supplied TextWriter, and manages the login session with the search server over HTTP. The
' login methods share the class fields sessionID, MascotSecurityEnabled and spoofable: MascotLogin
' fills sessionID through Try2GetSessionID, and GetHttpDocWithLogin, GetSpoofList and
' isDaemonPermitted then depend on it. GetHttpDocWithLogin logs in by itself when sessionID is
' empty, so callers need not call MascotLogin first. SetMySpoof builds on GetSpoofList to reduce
' spoofable to the one account this job runs as. The rest of the file runs external commands,
' pauses a failing import task, and declares overridable distiller hooks.
Option Strict Off
Option Explicit On
Imports MascotLib
Imports System.ServiceProcess
Imports MascotDataAccess
Imports Microsoft.Win32


Partial Friend Class clsJob

    ''' <summary>
    ''' Reads the file named by s line by line, using blReadingASpectrum to switch between looking
    ''' for a header line and copying fragment lines. A header line opens a block only when its
    ''' first two columns are both positive numbers. After that, each line that starts with a
    ''' positive number is copied as it stands, and the first line that does not closes the block.
    ''' Nothing is assigned to the function result.
    ''' </summary>
    Protected Function reformatDTA(ByRef s As String, ByRef objOutTS As System.IO.TextWriter) As String
        Dim sText, sParts() As String
        Dim dblMassThisCharge, dblScansThisSpectrum As Double
        Dim intChargeThisCharge As Int16
        Dim blReadingASpectrum As Boolean = False

        ' A runtime error on any statement lets execution go on to the next statement rather than
        ' leaving the routine.
        On Error Resume Next
        Using inpTS As New System.IO.StreamReader(s)

            sText = inpTS.ReadLine()
            Do While sText IsNot Nothing
                If blReadingASpectrum Then
                    'this line should contain a fragment ion mass and intensity separated by a space
                    If Val(sText) > 0 Then 'fragment mass
                        objOutTS.WriteLine(sText)
                    Else
                        'end of spectrum
                        blReadingASpectrum = False
                        objOutTS.WriteLine()
                        objOutTS.WriteLine("END IONS")
                        objOutTS.WriteLine()
                    End If
                Else
                    'this line should be a parent mass and intensity and may be followed by M+ / M++ etc
                    'or this line should be "First Scan" and the next a second scan (will ignore these two)
                    If Val(sText) > 0 Then 'parent mass
                        ' A tab takes priority over a space as separator. A limit of 3 keeps the
                        ' charge alone in the second part and any further columns in the third,
                        ' e.g. "1001.0 2" gives "1001.0" and "2".
                        If InStr(sText, vbTab) > 0 Then
                            sParts = Split(sText, vbTab, 3)
                        Else
                            sParts = Split(sText, " ", 3)
                        End If
                        ' At least two columns are needed: the mass and the charge.
                        If UBound(sParts) > 0 Then 'second element should be a charge number (plus or whatever)
                            'ignore any more columns
                            If ((Val(sParts(0)) > 0) And (Val(sParts(1)) > 0)) Then
                                objOutTS.WriteLine("BEGIN IONS")
                                objOutTS.WriteLine("TITLE=" & s)
                                dblMassThisCharge = Val(sParts(0))
                                ' Val returns a Double, and the assignment rounds it to Int16. So
                                ' "2.0" gives 2, but "0.4" passes the check above yet becomes 0.
                                ' In that case no CHARGE line is written and the mass is left
                                ' unconverted.
                                intChargeThisCharge = Val(sParts(1))
                                If intChargeThisCharge > 0 Then
                                    ' Turns the singly protonated mass in the file into m/z for
                                    ' the stated charge. For example, 1001.0 at charge 2 gives
                                    ' (1001.0 + 1 × 1.007276) / 2 = 501.003638.
                                    dblMassThisCharge = (dblMassThisCharge + (intChargeThisCharge - 1 _
                                        ) * 1.007276) / intChargeThisCharge
                                    objOutTS.WriteLine("CHARGE=" & intChargeThisCharge & "+")
                                End If
                                ' Str puts a leading space before a non-negative number, and Right
                                ' drops that first character. So " 501.003638" is written as
                                ' "501.003638".
                                objOutTS.WriteLine("PEPMASS=" _
                                    & Right(Str(dblMassThisCharge), Len(Str(dblMassThisCharge)) - 1))
                                'and set a flag so that we can look out for fragment ions
                                blReadingASpectrum = True
                            End If
                        End If
                    End If
                End If
                sText = inpTS.ReadLine()
            Loop
            ' Closes the last block when the file ends without a trailing non-numeric line.
            If blReadingASpectrum Then
                objOutTS.WriteLine()
                objOutTS.WriteLine("END IONS")
                objOutTS.WriteLine()
            End If

        End Using
    End Function

    ''' <summary>
    ''' Works like reformatDTA, except that each header line must carry mass, intensity and charge
    ''' in that order. The mass is written unchanged, with no charge conversion.
    ''' </summary>
    Protected Sub reformatPKL(ByRef s As String, ByRef objOutTS As System.IO.TextWriter)
        On Error Resume Next
        Dim sText, sParts() As String
        Dim blReadingASpectrum As Boolean = False
        Dim iSpectrumCounter As Integer = 1
        Using inpTS As New System.IO.StreamReader(s)
            sText = inpTS.ReadLine()
            Do While sText IsNot Nothing
                If blReadingASpectrum Then
                    'this line should contain a fragment ion mass and intensity separated by a space
                    If Val(sText) > 0 Then 'fragment mass
                        objOutTS.WriteLine(sText)
                    Else
                        'end of spectrum
                        blReadingASpectrum = False
                        objOutTS.WriteLine()
                        objOutTS.WriteLine("END IONS")
                        objOutTS.WriteLine()
                    End If
                Else
                    'this line should be a parent mass, intensity and charge number
                    If Val(sText) > 0 Then 'parent mass
                        If InStr(sText, vbTab) > 0 Then
                            sParts = Split(sText, vbTab, 3)
                        Else
                            sParts = Split(sText, " ", 3)
                        End If
                        ' UBound > 1 means all three columns are present. With the split limit of
                        ' 3, anything after the charge stays in the third part, and Val reads only
                        ' its leading number.
                        If UBound(sParts) > 1 Then
                            If ((Val(sParts(0)) > 0) And (Val(sParts(2)) > 0)) Then
                                objOutTS.WriteLine("BEGIN IONS")
                                ' The running query number keeps the titles of several spectra
                                ' from the same file distinct. For example, the second block gets
                                ' "(query 2)".
                                objOutTS.WriteLine("TITLE=" & s & " (query " & iSpectrumCounter & ")")
                                ' CInt rounds the charge text, so "2.0" is written as "2+".
                                objOutTS.WriteLine("CHARGE=" & CInt(sParts(2)) & "+")
                                objOutTS.WriteLine("PEPMASS=" & sParts(0))
                                iSpectrumCounter += 1

                                'and set a flag so that we can look out for fragment ions
                                blReadingASpectrum = True
                            End If
                        End If
                    End If
                End If
                sText = inpTS.ReadLine()
            Loop
            If blReadingASpectrum Then
                blReadingASpectrum = False
                objOutTS.WriteLine()
                objOutTS.WriteLine("END IONS")
                objOutTS.WriteLine()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Handles files made of "list:" sections. Each section gives one block: its title comes from
    ''' the "list:" line, its precursor mass from the first positive number on the following "mode:"
    ''' line, and its fragments from the numeric lines that follow.
    ''' </summary>
    Protected Sub reformatASC(ByRef s As String, ByRef objOutTS As System.IO.TextWriter)
        On Error Resume Next
        Dim sText, sParts() As String
        Dim blReadingASpectrum As Boolean
        Dim sFields As String
        Dim i As Int16

        Dim sMassThisCharge, sNextNum As String
        Using inpTS As New System.IO.StreamReader(s)
            blReadingASpectrum = False
            sText = inpTS.ReadLine()
            Do While sText IsNot Nothing
                ' Lines before the first "list:" line are skipped, matched without regard to case.
                If LCase(Left(sText, 5)) = "list:" Then
                    Exit Do
                End If
                sText = inpTS.ReadLine()
            Loop

            ' When the inner fragment loop stops at a "list:" line, sText still holds that line,
            ' so this outer loop opens the next block with it as the title. At end of file sText
            ' is Nothing and the loop ends.
            Do While sText IsNot Nothing
                objOutTS.WriteLine("BEGIN IONS")
                blReadingASpectrum = True
                ' Drops the first six characters, the "list: " prefix, so "list: run5" gives the
                ' title "run5".
                sFields = "TITLE=" & Right(sText, Len(sText) - 6)
                objOutTS.WriteLine(sFields)
                sText = inpTS.ReadLine()  'line scan
                Do While sText IsNot Nothing
                    If LCase(Left(sText, 5)) = "mode:" Then
                        Exit Do
                    End If
                    sText = inpTS.ReadLine()  'mode
                Loop
                ' Splits the "mode:" line on tabs if it has any, otherwise on spaces, with no
                ' limit. The first field whose Val is positive becomes PEPMASS, so the "mode:"
                ' label itself is passed over.
                If InStr(sText, vbTab) > 0 Then
                    sParts = Split(sText, vbTab, -1)
                Else
                    sParts = Split(sText, " ", -1)
                End If
                For i = 0 To UBound(sParts)
                    If Val(sParts(i)) > 0 Then
                        objOutTS.WriteLine("PEPMASS=" & sParts(i))
                        Exit For
                    End If
                Next
                sText = inpTS.ReadLine() 'first line of fragments
                Do While sText IsNot Nothing
                    ' On a fragment line the first positive number is skipped, and the second and
                    ' third are written as mass and intensity. For example, "3 250.1 300" is
                    ' written as "250.1 300".
                    If Val(sText) > 0 Then
                        If InStr(sText, vbTab) > 0 Then
                            sParts = Split(sText, vbTab, -1)
                        Else
                            sParts = Split(sText, " ", -1)
                        End If
                        sNextNum = ""
                        sMassThisCharge = ""
                        For i = 0 To UBound(sParts)
                            If Val(sParts(i)) > 0 Then
                                If sNextNum = "" Then
                                    sNextNum = sParts(i)
                                Else
                                    If sMassThisCharge = "" Then
                                        sMassThisCharge = sParts(i)
                                    Else
                                        objOutTS.WriteLine(sMassThisCharge & " " & sParts(i))
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' A non-numeric line that is not "list:" is ignored. A "list:" line ends
                        ' the current block.
                        If LCase(Left(sText, 5)) = "list:" Then
                            objOutTS.WriteLine()
                            objOutTS.WriteLine("END IONS")
                            objOutTS.WriteLine()
                            'end of spectrum
                            blReadingASpectrum = False
                            'and go back to start the next "list:" spectrum
                            Exit Do
                        End If
                    End If
                    sText = inpTS.ReadLine()
                Loop
            Loop
            If blReadingASpectrum Then
                objOutTS.WriteLine()
                objOutTS.WriteLine("END IONS")
                objOutTS.WriteLine()
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Sends one login.pl request for the given action and reads back error, errorstring and
    ''' sessionID. A True result means "no definite refusal": success, an unknown action, an
    ''' unreachable server, a malformed reply, or a caught error. In those cases the caller checks
    ''' sessionID or tries again later. False means the server answered with a non-zero error code.
    ''' </summary>
    Public Function Try2GetSessionID(ByRef sURL As String, ByRef sUsername As String, ByRef sPassword As String, ByRef action As String) As Boolean
        Dim sErrString, sKey, sValue, sLine As String
        Dim sLines() As String
        Dim sParts() As String
        Dim eol As String
        Dim sRequest As String
        Dim myMsg As String
        Dim nError As Short = -9999
        Dim myHttpStr As String = ""

        On Error GoTo L0

        ' The username and password are URL-escaped, so characters such as "&" or "=" in them
        ' cannot break the form body.
        Select Case action
            Case "login"
                sRequest = "display=nothing&onerrdisplay=nothing&action=login" _
                    & "&username=" & System.Uri.EscapeDataString(sUsername) _
                    & "&password=" & System.Uri.EscapeDataString(sPassword)
            Case "issecuritydisabled"
                sRequest = "display=nothing&onerrdisplay=nothing&action=issecuritydisabled"
            Case "webauthentication"
                sRequest = "display=nothing&onerrdisplay=nothing&action=webauthentication"
            Case "guestlogin"
                sRequest = "display=nothing&onerrdisplay=nothing&action=guestlogin"
            Case Else
                Return True
        End Select

        If Not PostHttpDocWrapper(sURL & "login.pl", sRequest, True, myHttpStr, "Mascot Daemon Engine") Then
            'we can't connect to the Mascot Server at the moment
            Return True   'True tells the calling routine to try again later
        End If


        ' An empty reply sets sessionID to a fixed marker text and counts as success. A non-empty
        ' reply must contain all three keys; if any one is missing, the reply is treated as
        ' malformed.
        If myHttpStr = "" Then
            sessionID = "Mascot Server 2.0"
            Return True
        ElseIf ((InStr(myHttpStr, "error=") = 0) Or (InStr(myHttpStr, "errorstring=") = 0) Or (InStr(myHttpStr, "sessionID=") = 0)) Then
            'the web server accepted the connection but returned a malformed page
            Return True   'set True to tell the calling routine to try again later
        End If

        If InStr(myHttpStr, vbCrLf) Then
            eol = vbCrLf
        Else
            eol = vbLf
        End If
        ' Splitting on the character array breaks at CR and at LF separately, so CRLF text gives
        ' empty entries in between. Those entries are dropped by the "=" test.
        sLines = myHttpStr.Split(eol.ToCharArray)
        For Each sLine In sLines
            If sLine.Contains("=") Then
                sParts = sLine.Split("=".ToCharArray)
                ' Only lines with exactly one "=" are used, so a value that itself contains "=" is
                ' ignored.
                If sParts.Length = 2 Then
                    sKey = sParts(0)
                    sValue = sParts(1)
                    Select Case sKey
                        Case "error"
                            nError = Val(sValue)
                        Case "errorstring"
                            sErrString = sValue
                        Case "sessionID"
                            sessionID = sValue

                    End Select
                End If
            End If
        Next

        If nError = 0 Then
            Return True
        Else
            ' Only the login and guestlogin actions log a refusal. The other actions return False
            ' without logging.
            If (action = "login") Or (action = "guestlogin") Then
                If ((nError = -4) Or (nError = -5)) Then
                    myMsg = "A user name and password are required to login to this Mascot Server"
                ElseIf (nError = 4381) Then
                    myMsg = "Unable to login to Mascot Server: Cannot use a Mascot Integra login for Mascot Daemon"
                Else
                    myMsg = "Unable to login to Mascot Server (" & sURL & "): " & sErrString
                End If
                g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", "(MDS1169) " & myMsg, False)
                'don't pause the task - the central Mascot Daemon will handle this case
            End If

            Return False
        End If

' Any runtime error is logged and reported as True, so the caller treats it as something to try
' again later.
L0:
        myMsg = "(MDS1078) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", myMsg, False)
        Return True
    End Function

    ''' <summary>
    ''' Downloads the account list and rebuilds spoofable with one entry per account. It needs
    ''' security to be enabled and a session already in place; otherwise it returns False and leaves
    ''' spoofable as it was.
    ''' </summary>
    Public Function GetSpoofList(ByRef sURL As String) As Boolean
        Dim sResponse As String
        Dim sErrString As String
        Dim sLines() As String
        Dim sParts() As String
        Dim sEOL As String

        GetSpoofList = False

        On Error GoTo L0
        If MascotSecurityEnabled = False Or sessionID = "" Then
            Exit Function
        End If

        If Not GetHttpDocWithLogin(sURL, "get_params.pl?Show=MS_USERS", sResponse) Then
            Exit Function
        End If

        If InStr(sResponse, vbCrLf) Then
            sEOL = vbCrLf
        Else
            sEOL = vbLf
        End If
        Dim i As Int16
        sLines = Split(sResponse, sEOL, -1, CompareMethod.Binary)
        ' The array always holds one spare slot at the end. Each parsed row fills that slot and
        ' then grows the array by one.
        ReDim spoofable(0)
        If IsArray(sLines) Then
            For i = 0 To UBound(sLines)
                'Response contains one line for each available account, with the quoted fields
                'user_name, user_id, user_type (0=administrator, 1=standard user), user_full_name and user_email

                If InStr(sLines(i), """,""") > 0 Then
                    ' Drops the opening and closing quote, so that splitting on the "," separator
                    ' leaves bare field values.
                    sLines(i) = Right(sLines(i), Len(sLines(i)) - 1)
                    sLines(i) = Left(sLines(i), Len(sLines(i)) - 1)
                    sParts = Split(sLines(i), """,""", -1, CompareMethod.Binary)
                    If IsArray(sParts) Then
                        ' All five fields are required. Rows with fewer are skipped.
                        If UBound(sParts) > 3 Then
                            spoofable(UBound(spoofable)).user_name = sParts(0)
                            spoofable(UBound(spoofable)).user_id = Val(sParts(1))
                            spoofable(UBound(spoofable)).user_type = Val(sParts(2))
                            spoofable(UBound(spoofable)).user_full_name = sParts(3)
                            spoofable(UBound(spoofable)).user_email = sParts(4)
                            ReDim Preserve spoofable(UBound(spoofable) + 1)
                        End If
                    End If
                End If
            Next
        End If
        ' Removes the spare slot. For example, two parsed rows leave UBound 2, which is trimmed to
        ' 1, giving two entries. With no rows, the single empty slot stays and the result is
        ' False.
        If UBound(spoofable) > 0 Then
            ReDim Preserve spoofable(UBound(spoofable) - 1)
            Return True
        End If
        Exit Function

L0:
        sErrString = "(MDS1079) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sErrString, False)
        Return False
    End Function

    ''' <summary>
    ''' Clears sessionID and then tries, in order: the security-disabled check, and then either a
    ''' named login or web authentication followed by guest login. It stops at the first attempt
    ''' that leaves a non-empty sessionID. myMascotSecurityEnabled is True unless the first check
    ''' succeeded.
    ''' </summary>
    Public Overloads Function MascotLogin(ByVal myMascotServerUrl As String, ByVal myMascotUserName As String, ByVal myMascotPassword As String, ByRef myMascotSecurityEnabled As Boolean) As Boolean
        Dim errString2 As String


        ' sessionID must be cleared first, because Try2GetSessionID sets it only when a reply
        ' carries it. Without clearing, an old session could look like a fresh success.
        sessionID = ""
        On Error GoTo L0
        myMascotSecurityEnabled = False
        If Try2GetSessionID(myMascotServerUrl, "", "", "issecuritydisabled") Then
            If sessionID <> "" Then Return True
        End If

        myMascotSecurityEnabled = True

        If myMascotUserName <> "" Then
            ' A False from the named login means the server refused it. The method then gives up
            ' without trying the web or guest routes.
            If Try2GetSessionID(myMascotServerUrl, myMascotUserName, myMascotPassword, "login") Then
                If sessionID <> "" Then Return True
            Else
                Return False
            End If
        Else
            If Try2GetSessionID(myMascotServerUrl, "", "", "webauthentication") Then
                If sessionID <> "" Then Return True
            End If

            If Try2GetSessionID(myMascotServerUrl, "", "", "guestlogin") Then
                If sessionID <> "" Then Return True
            End If
        End If
        Return False

L0:
        errString2 = "(MDS1080) " & Err.Number & ": " & Err.Description
        'don't pause the task - the central Mascot Daemon will handle this case
        'also, possibly have got in here because the maximum number of connections to the server has been exceeded
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", errString2, False)
        Return False

    End Function

    ''' <summary>
    ''' Fetches ServerUrl &amp; DocumentPath. It logs in first if no session exists, and when
    ''' security is enabled it first asks the server whether the current session is still accepted,
    ''' logging in again if not. It returns False with an empty sResponse when no session can be
    ''' obtained.
    ''' </summary>
    Public Overloads Function GetHttpDocWithLogin(ByVal ServerUrl As String, ByVal DocumentPath As String, ByRef sResponse As String) As Boolean
        Dim sAckResponse As String

        GetHttpDocWithLogin = False
        On Error Resume Next

        If sessionID = "" Then
            'need to login first
            MascotLogin(ServerUrl, MascotUserName, MascotPassword, MascotSecurityEnabled)
        End If

        If Not (sessionID = "" Or MascotSecurityEnabled = False) Then
            'if we have already logged in, just check that Mascot has not timed out and forgotten us
            sAckResponse = ""
            If GetHttpDocWrapper(ServerUrl & "login.pl?display=nothing&onerrdisplay=nothing&action=ispermitted&sessionID=" & sessionID & "&sectask=" & SECTASK_DAEMONCLIENT, True, sAckResponse, "Mascot Daemon Engine") Then
                ' Logs in again if any expected key is missing, or if the reply does not echo the
                ' current sessionID.
                If ((InStr(sAckResponse, "error=") = 0) Or (InStr(sAckResponse, "errorstring=") = 0) Or (InStr(sAckResponse, "sessionID=") = 0) Or (InStr(sAckResponse, sessionID) = 0)) Then
                    'we have no access to the Mascot server - give it another go
                    MascotLogin(ServerUrl, MascotUserName, MascotPassword, MascotSecurityEnabled)
                End If
            End If
        End If


        If sessionID = "" Then
            'we have tried really hard to find a session ID and failed - just return empty handed
            sResponse = ""
            Exit Function
        End If

        If MascotSecurityEnabled Then
            ' Only the bare "get_params.pl" path starts a query string with "?". Every other path
            ' is taken to have a query already and gets "&". For example, GetSpoofList's
            ' "get_params.pl?Show=MS_USERS" becomes "get_params.pl?Show=MS_USERS&sessionID=…".
            If LCase(DocumentPath) = "get_params.pl" Then
                DocumentPath = DocumentPath & "?sessionID=" & sessionID
            Else
                DocumentPath = DocumentPath & "&sessionID=" & sessionID
            End If
        End If

        GetHttpDocWithLogin = GetHttpDocWrapper(ServerUrl & DocumentPath, False, sResponse, "Mascot Daemon Engine")

    End Function

    ''' <summary>
    ''' Reduces spoofable to a single entry: the account matching this job. If the list cannot be
    ''' fetched or no account matches, the single entry is a blank one with empty names and zero
    ''' ids.
    ''' </summary>
    Protected Sub SetMySpoof(ByRef sURL As String)
        On Error Resume Next
        If GetSpoofList(sURL) Then
            Dim i As Short
            Dim iSpoofIndex As Short = -1
            ' The job's mascot_user_id is used when present. Otherwise the match falls back to
            ' comparing MascotUserName with the account names. Either way the first match wins.
            If IsDBNull(mascot_user_id) OrElse String.IsNullOrEmpty(mascot_user_id) Then
                For i = 0 To UBound(spoofable)
                    If spoofable(i).user_name = MascotUserName Then
                        iSpoofIndex = i
                        Exit For
                    End If
                Next
            Else
                For i = 0 To UBound(spoofable)
                    If spoofable(i).user_id = CInt(mascot_user_id) Then
                        iSpoofIndex = i
                        Exit For
                    End If
                Next
            End If
            If iSpoofIndex > -1 Then
                spoofable(0) = spoofable(iSpoofIndex)
                ReDim Preserve spoofable(0)
            Else
                ReDim spoofable(0)
                spoofable(0).user_email = ""
                spoofable(0).user_full_name = ""
                spoofable(0).user_id = 0
                spoofable(0).user_name = ""
                spoofable(0).user_type = 0
            End If
        Else
            ReDim spoofable(0)
            spoofable(0).user_email = ""
            spoofable(0).user_full_name = ""
            spoofable(0).user_id = 0
            spoofable(0).user_name = ""
            spoofable(0).user_type = 0
        End If


    End Sub

    ''' <summary>
    ''' Returns True without any request when there is no session or security is disabled. Otherwise
    ''' it asks login.pl whether this session may run the daemon task. bSilent suppresses both the
    ''' wrapper's own reporting and the log entries here.
    ''' </summary>
    Protected Function isDaemonPermitted(ByRef sURL As String, ByRef bSilent As Boolean) As Boolean
        On Error Resume Next

        Dim sErrString, sAckResponse As String
        isDaemonPermitted = True

        If Not (sessionID = "" Or MascotSecurityEnabled = False) Then
            'if we have already logged in, just check that Mascot has not timed out and forgotten us
            If GetHttpDocWrapper(sURL & "login.pl?display=nothing&onerrdisplay=nothing&action=ispermitted&sessionID=" & sessionID & "&sectask=" & SECTASK_DAEMONCLIENT, bSilent, sAckResponse, "Mascot Daemon Engine") Then
                ' The same reply check as in GetHttpDocWithLogin. Here a failed check returns
                ' False instead of logging in again.
                If ((InStr(sAckResponse, "error=") = 0) Or (InStr(sAckResponse, "errorstring=") = 0) Or (InStr(sAckResponse, "sessionID=") = 0) Or (InStr(sAckResponse, sessionID) = 0)) Then
                    If Not bSilent Then
                        sErrString = "(MDS1171) Mascot Daemon is not permitted to connect to " & sURL
                        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sErrString, False)
                    End If

                    Return False
                End If
            Else
                If Not bSilent Then
                    sErrString = "(MDS1170) Unable to connect to " & sURL
                    g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, " ", sErrString, False)
                End If
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs _ExecCmd and returns its exit code. A MascotException is logged and turned into -1.
    ''' </summary>
    Public Function ExecCmd(ByRef CmdLine As String, ByRef Args As String, ByRef WaitForFinish As Boolean, ByRef WindowType As ProcessWindowStyle) As Integer
        Dim myExecCmd As Integer
        Try
            myExecCmd = _ExecCmd(CmdLine, Args, WaitForFinish, WindowType)
            ' A non-zero code is logged only when the call waited for the process to finish.
            If (WaitForFinish And (myExecCmd <> 0)) Then
                g_Log.AddEvent(MascotLog.eEventLevel.eInformation, uID, task_label, my_data_file, "Return value from " & CmdLine & " was " & CStr(myExecCmd), t_CurrentResult)

            End If
            Return myExecCmd

        Catch e As MascotException
            ' After the exception is logged, execution reaches Return -1, which the caller takes as
            ' a failed exit code, not as a zero one.
            g_Log.AddEvent(e.Category, uID, task_label, my_data_file, "(MDS1105) " & e.Message, t_CurrentResult)
        End Try

        Return -1

    End Function
    ''' <summary>
    ''' Logs the task database problem and pauses the task. It clears PleasePause before calling
    ''' PauseTask, clears my_job_import_generic, and always returns False.
    ''' </summary>
    Private Function AbandonGeneric() As Boolean
        'for now, at least, simply abandon the task until the system administrator decides it's time to run it
        g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, "(MDS1177) Pausing data import task because of a task database problem", t_CurrentResult)
        PleasePause = False
        PauseTask()
        my_job_import_generic = False
        Return False
    End Function


    ''' <summary>
    ''' Calling this or any of the distiller members below on a plain clsJob raises
    ''' ApplicationException. They only behave differently in a derived class that overrides them.
    ''' </summary>
    Protected Overridable Function ServiceDistiller() As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Function UpdateDistillerSearchStatus(ByRef Status As modGlobal.DISTILLER_STATUS_INFO) As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Function ImportDistiller(ByRef sample_number As Integer) As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Function DistillerQuantitateService() As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Function DistillerQuantitateInit() As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Sub DestroyDistillerObjects()
        Throw New ApplicationException("Distiller code called from clsJob")
    End Sub

    Protected Overridable Function CreateNewDistillerEntries() As Integer
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function

    Protected Overridable Function InitialiseDistiller() As Boolean
        Throw New ApplicationException("Distiller code called from clsJob")
    End Function


    Protected Sub Class_Terminate_Renamed()
        'make sure that any objects created in the class_initialize event are destroyed in the ..terminate event

    End Sub

End Class
