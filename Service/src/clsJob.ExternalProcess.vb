Imports MascotLib
Imports System.IO
Imports System.IO.Compression
Imports System.Net

Partial Friend Class clsJob
  'File object. Theoretically there can be many data files in a search task, but I'm sticking with one. 
  ' This object has all the child objects for that file. 

  'Results object.
  'There are results child objects for this result object.

  'Table ID number

  'File-specific information

  'Added 12/1/2012 for XTandem options

  Protected Sub setCredentials()
    ' Default credentials are set first. They stay in effect unless web user credentials are
    ' configured further down, which replace them with a credential cache.
    m_request.Credentials = CredentialCache.DefaultCredentials

    ' InetAccessType 0 leaves the request's proxy as it is, 1 clears it so the request goes
    ' direct, and 2 applies the configured proxy. Any other value changes nothing here.
    Select Case Utilities.InetAccessType
      Case 0 'No internet access
      Case 1 'Direct internet access
        m_request.Proxy = Nothing
      Case 2 'Proxy server access
        Dim bHasProxy As Boolean
        bHasProxy = Not String.IsNullOrEmpty(Utilities.InetProxy)
        ' A proxy string must be longer than 7 characters to be used; otherwise the request keeps
        ' its existing proxy and no proxy credentials are set.
        bHasProxy = bHasProxy AndAlso Utilities.InetProxy.Length > 7
        If bHasProxy Then
          Dim proxyUri As System.Uri
          proxyUri = New System.Uri(Utilities.InetProxy)

          Dim web_proxy As WebProxy
          web_proxy = New WebProxy(proxyUri)
          m_request.Proxy = web_proxy

          bHasProxy = Not String.IsNullOrEmpty(Utilities.ProxyUserName)
          ' Proxy credentials are attached when either the user name or the password is set. A
          ' missing one is written back to Utilities as "", so the shared setting itself changes.
          bHasProxy = bHasProxy Or Not String.IsNullOrEmpty(Utilities.ProxyPassword)
          If bHasProxy Then
            If String.IsNullOrEmpty(Utilities.ProxyUserName) = True Then Utilities.ProxyUserName = ""
            If String.IsNullOrEmpty(Utilities.ProxyPassword) = True Then Utilities.ProxyPassword = ""

            m_request.Proxy.Credentials = New System.Net.NetworkCredential(Utilities.ProxyUserName, Utilities.ProxyPassword)
          End If
        End If
    End Select

    ' Web credentials follow the same rule: either field being set is enough, and a missing field
    ' is stored back as "".
    Dim hasUserCredentials As Boolean = Not String.IsNullOrEmpty(Utilities.WebUserName) Or Not String.IsNullOrEmpty(Utilities.WebPassword)
    If hasUserCredentials Then
      If String.IsNullOrEmpty(Utilities.WebUserName) = True Then Utilities.WebUserName = ""
      If String.IsNullOrEmpty(Utilities.WebPassword) = True Then Utilities.WebPassword = ""

      ' New Uri throws if task_mascot_url is not an absolute URI; the error propagates to the
      ' caller because this sub has no handler.
      Dim uri As Uri = New Uri(task_mascot_url)
      Dim credCache As CredentialCache = New CredentialCache
      Dim cred As NetworkCredential = New NetworkCredential(Utilities.WebUserName, Utilities.WebPassword)

      ' One credential is registered under five authentication schemes for the same URI, so the
      ' cache can answer whichever scheme the server challenges with. A fresh cache is built on
      ' each call, so the Add calls cannot collide with earlier entries.
      credCache.Add(uri, "Basic", cred)
      credCache.Add(uri, "NTLM", cred)
      credCache.Add(uri, "Digest", cred)
      credCache.Add(uri, "Negotiate", cred)
      credCache.Add(uri, "Kerberos", cred)

      m_request.Credentials = credCache
    End If

  End Sub

  ''' <summary>
  ''' Runs external processes.
  ''' </summary>
  ''' <param name="stage">PreTask, PreSearch, PostSearch, PostTask</param>
  ''' <returns>Boolean: True = success, False = error</returns>
  ''' <remarks>Not event driven.</remarks>
  Protected Function ExternalProcess(ByRef stage As String _
    , ByRef filename As String _
    , ByRef resultsUrl As String _
    , ByRef exportpath As String) As Object
    Const sMOD_NAME As String = "(MDS1036) "

    Dim sArg As String = System.String.Empty
    ' Any runtime error jumps to ERR_HANDLER, which logs it and exits. An error before the result
    ' is set to True returns Nothing, and an error after that returns True.
    On Error GoTo ERR_HANDLER

    Dim iRC As Integer

    Dim bWait As Boolean
    Dim bHalt As Boolean
    Dim sCmd As String

    ' Setup the pre-processing external program call
    Select Case stage
      ' An unrecognised stage leaves sCmd as Nothing and bWait and bHalt as False. Trim then gives
      ' "", so nothing is launched and the result is True.
      Case "PreTask"
        sCmd = pre_task_command
        bWait = pre_task_wait
        bHalt = pre_task_halt
      Case "PreSearch"
        sCmd = pre_search_command
        bWait = pre_search_wait
        bHalt = pre_search_halt
      Case "PostSearch"
        sCmd = post_search_command
        bWait = post_search_wait
        bHalt = post_search_halt
      Case "PostTask"
        sCmd = post_task_command
        bWait = post_task_wait
        bHalt = post_task_halt
    End Select

    ' Placeholders are substituted only when the command contains both "<" and ">". Each tag_list
    ' entry is a tag and its value separated by a null character, and only the first occurrence of
    ' each tag is replaced, matched case-insensitively.
    If InStr(1, sCmd, "<", CompareMethod.Text) > 0 And InStr(1, sCmd, ">", CompareMethod.Text) > 0 Then
      For Each obj_string As Object In tag_list
        Dim tag_list_item() As String = Split(CStr(obj_string), vbNullChar)
        iRC = InStr(1, sCmd, tag_list_item(0), CompareMethod.Text)
        If iRC > 0 Then
          ' Left keeps the text before the tag and Right keeps the text after it. For "run <a> x"
          ' with tag "<a>" at position 5, Left(4) gives "run " and Right(9-5+1-3=2) gives " x".
          sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & tag_list_item(1) & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len(tag_list_item(0)))
        End If
      Next
      ' Data file placeholders are filled only for PreSearch and PostSearch. A placeholder whose
      ' value is empty is left in the command literally.
      If stage = "PreSearch" Or stage = "PostSearch" Then
        If my_data_file > "" Then
          iRC = InStr(1, sCmd, "<datafilename>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & my_data_file & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<datafilename>"))
          End If

        End If
        If my_data_path > "" Then
          iRC = InStr(1, sCmd, "<datafilepath>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & my_data_path & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<datafilepath>"))
          End If

        End If
        If Utilities.GetFieldOrDefault(t_CurrentFile.peak_list, "") <> "" Then
          iRC = InStr(1, sCmd, "<cachedpeaklist>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & Utilities.GetFieldOrDefault(t_CurrentFile.peak_list, "") & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<cachedpeaklist>"))
          End If
        End If
        ' The sample number is substituted only when it is greater than zero. A null, zero or
        ' negative sample number leaves "<samplenumber>" in the command.
        If Utilities.GetFieldOrDefault(t_CurrentFile.sample_number, 0) > 0 Then
          iRC = InStr(1, sCmd, "<samplenumber>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & Utilities.GetFieldOrDefault(t_CurrentFile.sample_number, 0) & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<samplenumber>"))
          End If
        End If
      End If
      ' Result placeholders are filled only for PostSearch, and only when filename is non-empty;
      ' resultsUrl is substituted even if it is itself empty.
      If stage = "PostSearch" Then
        If Len(filename) > 0 Then
          iRC = InStr(1, sCmd, "<resulturl>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & resultsUrl & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<resulturl>"))
          End If

          iRC = InStr(1, sCmd, "<resultfilepath>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & filename & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<resultfilepath>"))
          End If

          ' Only "/" is treated as a separator. "results/x/F001.dat" gives "F001.dat", while a
          ' path using backslashes is used whole.
          Dim i_file As Short = InStrRev(filename, "/")

          Dim sTempfile As String
          If i_file > 0 Then
            sTempfile = Microsoft.VisualBasic.Right(filename, Microsoft.VisualBasic.Len(filename) - i_file)
          Else
            sTempfile = filename
          End If

          iRC = InStr(1, sCmd, "<resultfilename>", CompareMethod.Text)
          If iRC > 0 Then
            sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & sTempfile & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<resultfilename>"))
          End If

          ' "<exportfilepath>" is replaced only when that path exists as a local file.
          If File.Exists(exportpath) Then
            iRC = InStr(1, sCmd, "<exportfilepath>", CompareMethod.Text)
            If iRC > 0 Then
              '16 September 2014 Changed to the cached local file path for the exported PDF file.

              sCmd = Microsoft.VisualBasic.Left(sCmd, iRC - 1) & exportpath & Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - iRC + 1 - Microsoft.VisualBasic.Len("<exportfilepath>"))
            End If
          End If
        End If
      End If
    End If

    ' Launch the pre/post processing program
    ExternalProcess = True
    ' Trimming first lets a leading quote be detected at position 1.
    sCmd = Trim(sCmd)
    'Null command is a no-op, not an error. 
    If Microsoft.VisualBasic.Len(sCmd) > 0 Then
      Dim i_arg As Short = 0
      ' For a quoted program, i_arg is the position just after the closing quote. For "\"C:\p
      ' q.exe\" -a", the closing quote is at 12, so i_arg is 13; the program keeps its quotes and
      ' the argument is "-a".
      If Microsoft.VisualBasic.Left(sCmd, 1) = Chr(34) Then
        i_arg = InStr(2, sCmd, Chr(34), CompareMethod.Text) + 1
        If i_arg > 0 And i_arg < Microsoft.VisualBasic.Len(sCmd) Then
          Dim my_cmd As String = Trim(Microsoft.VisualBasic.Left(sCmd, i_arg))
          Dim my_arg As String = Trim(Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - i_arg))
          If Microsoft.VisualBasic.Len(my_arg) > 0 Then
            sCmd = my_cmd
            sArg = my_arg
          End If
        End If
      ElseIf Left(sCmd, 1) = Chr(39) Then
        ' Single-quoted program names are split the same way as double-quoted ones.
        i_arg = InStr(2, sCmd, Chr(39), CompareMethod.Text) + 1
        If i_arg > 0 And i_arg < Microsoft.VisualBasic.Len(sCmd) Then
          Dim my_cmd As String = Trim(Microsoft.VisualBasic.Left(sCmd, i_arg))
          Dim my_arg As String = Trim(Microsoft.VisualBasic.Right(sCmd, Microsoft.VisualBasic.Len(sCmd) - i_arg))
          If Microsoft.VisualBasic.Len(my_arg) > 0 Then
            sCmd = my_cmd
            sArg = my_arg
          End If
        End If

      Else
        ' Unquoted commands split at the first space after the first character, so everything
        ' after that space becomes one argument string.
        i_arg = InStr(2, sCmd, " ", CompareMethod.Text)
        If i_arg > 0 And i_arg < Microsoft.VisualBasic.Len(sCmd) Then
          Dim mytemp() As String = Split(sCmd, " ", 2, CompareMethod.Text)

          If Microsoft.VisualBasic.Len(Trim(mytemp(0))) > 0 Then sCmd = Trim(mytemp(0))
          If Microsoft.VisualBasic.Len(Trim(mytemp(1))) > 0 Then sArg = Trim(mytemp(1))

        End If
      End If
      iRC = ExecCmd(sCmd, sArg, bWait, ProcessWindowStyle.Normal)
      ' The exit code counts only when the stage both waits and halts; a non-zero code then
      ' returns False. Otherwise the result stays True whatever the program returns.
      If bWait = True And bHalt = True Then
        If Not iRC = 0 Then
          ExternalProcess = False
        End If
      End If
    End If
    Exit Function

ERR_HANDLER:
    Dim sMsg As String
    ' The message is the module code, the error number and its description, logged against the
    ' current data file and result.
    sMsg = sMOD_NAME & Err.Number & ": " & Err.Description
    Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, uID, task_label, my_data_file, sMsg, t_CurrentResult)

    Exit Function

  End Function

#Region " Generic Post/Pre Task Functions"
  ''' <summary> - Generates Argument String for process execution
  ''' <para>If a no_print attribute is set, it will continue and return nothing.</para></summary>
  ''' <param name="node">The node, representing a program class object.</param>
  ''' <param name="sValue">A results data, generated for the program execution.</param>
  ''' <returns>A string, representing the arguments to be used with the program.</returns>
  Public Function GenericArgString(ByVal node As Xml.XmlNode, ByVal sValue As String) As String
    Dim bNoPrint As Boolean = False
    Dim sParam As String
    ' Flag attributes go through CBool, so they take text such as "True", "False" or a number.
    If Not IsNothing(node.Attributes.GetNamedItem("no_print")) Then
      sParam = node.Attributes.GetNamedItem("no_print").Value
      If sParam > "" Then bNoPrint = CBool(sParam)
    End If
    ' The node must carry an "arg" attribute. With no_print set or an empty arg, only the value is
    ' emitted, space-prefixed, or "" when the value is empty.
    If bNoPrint Or node.Attributes.GetNamedItem("arg").Value = "" Then
      If sValue <> "" Then
        Return " " & sValue
      End If
      Return ""
    End If

    Dim bPrintIfEmpty As Boolean = False
    If Not IsNothing(node.Attributes.GetNamedItem("print_if_empty")) Then
      sParam = node.Attributes.GetNamedItem("print_if_empty").Value
      If sParam > "" Then bPrintIfEmpty = CBool(sParam)
    End If
    ' An empty value with print_if_empty gives the bare flag; for arg "-v" this returns " -v".
    If sValue = "" And bPrintIfEmpty Then Return " " & node.Attributes.GetNamedItem("arg").Value

    Dim bNoSpace As Boolean = False
    If Not IsNothing(node.Attributes.GetNamedItem("no_space")) Then
      sParam = node.Attributes.GetNamedItem("no_space").Value
      If sParam > "" Then bNoSpace = CBool(sParam)
    End If
    ' With arg "-t" and value "5", no_space gives " -t5". An empty value also lands here and gives
    ' the bare " -t".
    If bNoSpace Or sValue = "" Then
      Return " " & node.Attributes.GetNamedItem("arg").Value & sValue
    End If

    ' The default form separates flag and value with a space; for arg "-t" and value "5" this
    ' gives " -t 5".
    Return " " & node.Attributes.GetNamedItem("arg").Value & " " & sValue

  End Function
#End Region
End Class
