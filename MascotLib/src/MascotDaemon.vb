Option Explicit On

Imports MascotDataAccess
Imports System.Runtime.Remoting
Imports System.ComponentModel
Imports System.Runtime.InteropServices


''' <summary>
''' Turns a path into its UNC form once, at construction, and exposes the results through read-only
''' properties. A mapped drive is resolved through WNetGetUniversalName. A path on an unconnected
''' drive is matched against this machine's disk shares, which are cached in the Utilities module's
''' Items collection. File and Directory are built from the resolved name, but only when resolution
''' ended with LastError 0. Instances are created only through the shared GetUNCPath functions.
''' </summary>
Public NotInheritable Class UNCPath
  Implements IDisposable

  Private Const UNIVERSAL_NAME_INFO_LEVEL As Integer = 1
  Private Const REMOTE_NAME_INFO_LEVEL As Integer = 2
  Private Const NO_ERROR As Integer = 0
  ''' <summary>
  ''' The resolver branches on these Win32 return codes. ERROR_MORE_DATA means the probe reported
  ''' the buffer size it needs, and ERROR_NOT_CONNECTED sends the path to the local-share lookup.
  ''' </summary>
  Private Const ERROR_MORE_DATA As Integer = 234&
  Private Const ERROR_NOT_CONNECTED As Integer = 2250&

  Dim DirSepChar As String = System.IO.Path.DirectorySeparatorChar.ToString

  ''' <summary>
  ''' Matches the layout that WNetGetUniversalName writes at the start of its buffer for info level
  ''' 2. The three pointers point into that same buffer, so their strings must be copied before the
  ''' buffer is freed.
  ''' </summary>
  Private Structure _REMOTE_NAME_INFO
    Public lpUniversalName As IntPtr
    Public lpConnectionName As IntPtr
    Public lpRemainingPath As IntPtr
  End Structure

  ''' <summary>
  ''' The buffer size is passed ByRef so that a call with too small a buffer can report the size it
  ''' needs.
  ''' </summary>
  <DllImport("mpr.dll", CharSet:=CharSet.Unicode)> _
  Private Shared Function WNetGetUniversalName( _
                    ByVal lpLocalPath As String, _
                    <MarshalAs(UnmanagedType.U4)> ByVal dwInfoLevel As Integer, _
                    ByVal lpBuffer As IntPtr, _
                    <MarshalAs(UnmanagedType.U4)> ByRef lpBufferSize As Integer) _
                    As <MarshalAs(UnmanagedType.U4)> Integer
  End Function

  ''' <summary>
  ''' _origpath keeps the caller's text, and _unc falls back to it whenever no resolution succeeds.
  ''' </summary>
  Private _origpath As String = ""
  Private _unc As String
  Private _connect As String
  Private _path As String
  Private _local As Boolean = False
  ''' <summary>
  ''' Holds the last Win32 code from the resolver, where 0 means resolved. The constructor builds
  ''' File and Directory only when it is 0.
  ''' </summary>
  Private _error As Integer = 0
  Private _fi As System.IO.FileInfo = Nothing
  Private _di As System.IO.DirectoryInfo = Nothing
  Private _isfile As Boolean = False
  Private disposedValue As Boolean = False        ' To detect redundant calls

  Public ReadOnly Property UNCName As String
    Get
      Return _unc
    End Get
  End Property

  Public ReadOnly Property Connection As String
    Get
      Return _connect
    End Get
  End Property

  Public ReadOnly Property Path As String
    Get
      Return _path
    End Get
  End Property

  Public ReadOnly Property OriginalPath As String
    Get
      Return _origpath
    End Get
  End Property

  Public ReadOnly Property IsLocal As Boolean
    Get
      Return _local
    End Get
  End Property

  Public ReadOnly Property LastError As Integer
    Get
      Return _error
    End Get
  End Property

  Public ReadOnly Property IsFile As Boolean
    Get
      Return _isfile
    End Get
  End Property

  Public ReadOnly Property File As System.IO.FileInfo
    Get
      Return _fi
    End Get
  End Property

  Public ReadOnly Property Directory As System.IO.DirectoryInfo
    Get
      Return _di
    End Get
  End Property

  ''' <summary>
  ''' IO.File.Exists tests the original path, not the resolved one. Any path that is not an existing
  ''' file, including one that does not exist, is treated as a directory.
  ''' </summary>
  Private Sub New(ByVal [Path] As String)
    _origpath = [Path]
    GetUniversalName()
    If _error = 0 Then
      If Assign(_isfile, IO.File.Exists([Path])) Then
        _fi = New System.IO.FileInfo(_unc)
        _di = _fi.Directory
      Else
        _di = New System.IO.DirectoryInfo(_unc)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing for a directory path or when resolution left a nonzero error. A Win32Exception
  ''' raised during resolution propagates to the caller.
  ''' </summary>
  Public Shared Function GetUNCFile(ByVal filepath As String) As System.IO.FileInfo
    Dim unc As UNCPath = GetUNCPath(filepath)
    Return unc.File
  End Function

  Public Shared Function GetUNCDir(ByVal filepath As String) As System.IO.DirectoryInfo
    Dim unc As UNCPath = GetUNCPath(filepath)
    Return unc.Directory
  End Function

  ''' <summary>
  ''' The constructor never yields Nothing, so in practice the result depends on LastError being 0.
  ''' </summary>
  Public Shared Function GetUNCPath(ByVal FilePath As String, ByRef UNC As UNCPath) As Boolean
    UNC = GetUNCPath(FilePath)
    Return (Not UNC Is Nothing) AndAlso (UNC.LastError = 0)
  End Function

  Public Shared Function GetUNCPath(ByVal FilePath As String) As UNCPath
    Return New UNCPath(FilePath)
  End Function

  ''' <summary>
  ''' Resets the outputs so that _unc equals the original path unless a later branch replaces it. A
  ''' path on an unconnected drive leaves _error at ERROR_NOT_CONNECTED even when a share matches.
  ''' Because of that, the constructor skips File and Directory for it, and the ByRef GetUNCPath
  ''' returns False.
  ''' </summary>
  Private Sub GetUniversalName()
    Dim buffPtr As IntPtr = IntPtr.Zero
    _connect = ""
    _path = ""
    _unc = _origpath

    Try
      Dim buffSize As Integer = 0
      'First just try to probe the connection for its UNC name
      _error = UNCPath.WNetGetUniversalName(_origpath, REMOTE_NAME_INFO_LEVEL, IntPtr.Size, buffSize)
      If Assign(_local, _error = ERROR_NOT_CONNECTED) Then
        Try
          'The path is local or a drive letter that isn't connected to a network resource, use WMI
          If Items Is Nothing Then LoadLocalShares()
          For Each mo As System.Management.ManagementObject In Items
            ' Matches when the share's local Path is a case-insensitive prefix of the path. Each
            ' later match overwrites an earlier one, so the last matching share wins. For example,
            ' share Data with Path D:\Data and the path D:\Data\run1\f.raw give _connect
            ' \\HOST\Data, _path \run1\f.raw and _unc \\HOST\Data\run1\f.raw.
            If UCase(Left(_origpath, Len(mo("Path")))) = UCase(mo("Path")) Then

              _connect = DirSepChar + DirSepChar + My.Computer.Name + DirSepChar & mo("Name")
              _path = Right(_origpath, Len(_origpath) - Len(mo("Path")))
              ' A share Path that ends in a separator, such as D:\, leaves a remainder without a
              ' leading separator, so one is added before joining.
              If Len(_path) > 0 And Left(_path, 1) <> DirSepChar Then
                _path = DirSepChar + _path
              End If
              _unc = _connect + _path
            End If
          Next

        Catch ex As Exception

        End Try
      Else
        ' Any other code is kept in _error with _unc unchanged, and no exception is thrown.
        If _error = ERROR_MORE_DATA Then
          'Allocate the required memory
          buffPtr = Marshal.AllocCoTaskMem(buffSize)
          ' The second call fills a buffer of exactly the size the probe reported, and Assign
          ' stores its result in _error for the test.
          If Assign(_error, UNCPath.WNetGetUniversalName(_origpath, REMOTE_NAME_INFO_LEVEL, buffPtr, buffSize)) = 0 Then
            'Marshal the returned structure
            Dim info As _REMOTE_NAME_INFO = CType( _
                Marshal.PtrToStructure(buffPtr,  _
                    GetType(_REMOTE_NAME_INFO)), _REMOTE_NAME_INFO)
            ' The UNC name is rebuilt from the connection and the remaining path, and the
            ' universal-name pointer is not read.
            _connect = Marshal.PtrToStringAuto(info.lpConnectionName)
            _path = Marshal.PtrToStringAuto(info.lpRemainingPath)
            _unc = _connect + _path
          Else
            'Throw an exception for the error
            Throw New Win32Exception(_error)
          End If
        Else

        End If
      End If
    Finally
      ' Runs on every path. When no buffer was allocated, buffPtr is still IntPtr.Zero, and
      ' freeing zero does nothing.
      Marshal.FreeCoTaskMem(buffPtr)
    End Try
  End Sub

  ''' <summary>
  ''' The native buffer is already freed inside GetUniversalName, so disposing only drops the
  ''' FileInfo and DirectoryInfo references.
  ''' </summary>
  Private Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If

      _fi = Nothing
      _di = Nothing
    End If
    Me.disposedValue = True
  End Sub


#Region " IDisposable Support "
  'this code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean)
    ' above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

''' <summary>
''' Holds process-wide settings and shared helpers for HTTP calls, child processes, share and path
''' translation, and lock files. Items, declared at the end, is the share cache that UNCPath also
''' reads.
''' </summary>
Public Module Utilities
  Public g_Log As MascotLog = Nothing
  Public DirSepChar As String = System.IO.Path.DirectorySeparatorChar.ToString()
  Public g_bEventsToTable As Boolean = False
  Public g_bparametersFromFile As Boolean = True
  Public CopyEventLogToTable As Boolean = False
  Public InsightIntegration As Boolean = False
  Public UseBatchMode As Boolean = True
  Public CommandLineMode As Boolean = True

  Public WebUserName As String
  Public WebPassword As String
  Public ProxyUserName As String
  Public ProxyPassword As String
  Public MascotUserName As String
  Public MascotPassword As String
  Public InetProxy As String
  Public InetTimeOut As Integer
  Public InetAccessType As Int16
  'Major Protocol is 1 and can be hardcoded if we ever change it
  Public InetProtocolMinor As Integer
  'Minor Protocol is based on Mascot Product Release we call 23
  Public Structure MASCOT_USERS
    'svc_users
    Public user_name As String
    Public user_id As Int16
    Public user_type As Int16
    Public user_full_name As String
    Public user_email As String
  End Structure

  ''' <summary>
  ''' For each character, multiplies its code by fixed factors and by its 1-based position. Str puts
  ''' a leading space before a non-negative number, so the pieces come out space-separated. For
  ''' example, A (65) at position 1 gives about 52.656.
  ''' </summary>
  Public Function Encrypt(ByRef varPass As String) As String
    Dim shCharVal As Int16
    Dim dbCharVal As Double
    Dim EncryptedTemp As String
    EncryptedTemp = ""

    shCharVal = 0

    For shCharVal = 1 To Len(varPass)
      dbCharVal = Asc(Mid$(varPass, shCharVal, 1))
      EncryptedTemp = EncryptedTemp & Str(dbCharVal * 1.45 / 2.13 * 1.19 * shCharVal)
    Next shCharVal

    Return EncryptedTemp
  End Function

  ''' <summary>
  ''' Reverses Encrypt. Trim drops the leading space, the split recovers one number per character,
  ''' and dividing by the same factors and by index+1 restores the code. Converting the Double for
  ''' ChrW rounds away floating error. Empty or Nothing input returns an empty string, and a
  ''' non-numeric piece gives character 0.
  ''' </summary>
  Public Function Decrypt(ByRef varEncrypt As String) As String
    Dim shCharVal As Int16
    Dim dbCharVal As Double
    Dim DecryptTemp As String
    DecryptTemp = ""
    If Not String.IsNullOrEmpty(varEncrypt) Then
      Dim arrValues As String() = Split(Trim(varEncrypt), " ")
      For shCharVal = 0 To UBound(arrValues)
        dbCharVal = Val(Trim(arrValues(shCharVal)))
        dbCharVal = dbCharVal / 1.45 * 2.13 / 1.19 / (shCharVal + 1)
        DecryptTemp = DecryptTemp & ChrW(dbCharVal)
      Next shCharVal
    End If
    Return DecryptTemp
  End Function

  ''' <summary>
  ''' Each overload returns the fallback when the string is Nothing or the nullable has no value,
  ''' and otherwise returns the value.
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As String, _default As String) As String
    Return If(value Is Nothing, _default, value)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As Int16?, _default As Int16) As Int16
    Return If(value.HasValue, value.Value, _default)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As Int32?, _default As Int32) As Int32
    Return If(value.HasValue, value.Value, _default)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As Boolean?, _default As Boolean) As Boolean
    Return If(value.HasValue, value.Value, _default)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As DateTime?, _default As DateTime) As DateTime
    Return If(value.HasValue, value.Value, _default)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As Double?, _default As Double) As Double
    Return If(value.HasValue, value.Value, _default)
  End Function

  <System.Runtime.CompilerServices.Extension()> _
  Public Function GetFieldOrDefault(value As Single?, _default As Single) As Single
    Return If(value.HasValue, value.Value, _default)
  End Function

  ''' <summary>
  ''' get_params.pl is appended directly to sURL, so sURL must end where a script name can follow.
  ''' The result is True only when the fetch succeeds and the lowercased reply contains neither
  ''' failure marker, and any exception gives False.
  ''' </summary>
  Public Function IsServerAlive(ByRef sURL As String, ByRef sUserAgent As String) As Boolean
    Dim bIsAlive As Boolean = False
    Dim sDoc As String

    Try
      If GetHttpDocWrapper(sURL & "get_params.pl?Show=MS_STATUSXML", False, sDoc, sUserAgent) = False Then
        Exit Try
      End If
      If InStr(LCase(sDoc), "<msst:errorcode>327</msst:errorcode>") > 0 Or _
              InStr(LCase(sDoc), "fatal error: failed to initialise the memory map") > 0 Then
        'MascotProxy does not know that we need to restart the server
        Exit Try
      End If
      bIsAlive = True
    Catch loopEx As Exception
    End Try

    Return bIsAlive
  End Function

  Public Function GetHttpDocWrapper(ByRef sURL As String, ByRef bSilent As Boolean, _
                                    ByRef sDocument As String, ByRef sUserAgent As String) As Boolean
    ' The fetched text comes back through the ByRef sDocument, and the return value is the success
    ' flag from SendRequest.
    Dim HttpReq As New HttpRequestResponse("", sURL, sUserAgent)
    Return HttpReq.SendRequest(sDocument, "")
  End Function

  Public Function PostHttpDocWrapper(ByRef sURL As String, ByRef sPostData As String, ByRef bSilent As Boolean, _
                                     ByRef sDocument As String, ByRef sUserAgent As String) As Boolean
    ' Same as the GET wrapper, except that it sends sPostData as a form-encoded POST body.
    Dim HttpReq As New HttpRequestResponse("", sURL, sUserAgent)
    HttpReq.REQUEST_METHOD = "POST"
    HttpReq.CONTENT_TYPE = "application/x-www-form-urlencoded"
    Return HttpReq.SendRequest(sDocument, sPostData)
  End Function

  ''' <summary>
  ''' Adds up file lengths recursively. An unreadable directory raises an exception to the caller
  ''' rather than being skipped.
  ''' </summary>
  Public Function GetFolderSize(ByVal DirPath As String, Optional ByVal IncludeSubFolders As Boolean = True) As Long
    Dim DirInfo As New System.IO.DirectoryInfo(DirPath)
    Dim FileInfo As IO.FileInfo
    Dim ChildDirInfo As IO.DirectoryInfo
    Dim FolderSize As Long

    For Each FileInfo In DirInfo.GetFiles
      FolderSize += FileInfo.Length
    Next
    If IncludeSubFolders Then
      For Each ChildDirInfo In DirInfo.GetDirectories
        FolderSize += GetFolderSize(ChildDirInfo.FullName, True)
      Next
    End If
    Return FolderSize
  End Function

  ''' <summary>
  ''' Returns 0 when no Process object comes back, 1 when a process starts without waiting, and its
  ''' exit code when waiting. An exit code of 0 or 1 therefore looks like those other results. Start
  ''' failures are rethrown as MascotException code MDS1026.
  ''' </summary>
  Public Function _ExecCmd(ByRef CmdLine As String, ByRef Args As String, _
                           ByRef WaitForFinish As Boolean, ByRef WindowType As ProcessWindowStyle) As Integer
    Try
      Dim Ret As Integer = 0

      Dim PSI As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(CmdLine)

      PSI.WindowStyle = WindowType
      If Not String.IsNullOrEmpty(Args) Then
        PSI.Arguments = Args
      End If

      Dim P As System.Diagnostics.Process = System.Diagnostics.Process.Start(PSI)
      If Not P Is Nothing Then
        Ret = 1
      End If

      If WaitForFinish AndAlso Not P Is Nothing Then
        P.WaitForExit()
        Ret = P.ExitCode
      End If
      Return Ret

    Catch eEx As Exception
      Dim sMessage As String = "(MDS1026) : " & eEx.Message
      Throw New MascotException(MascotLog.eEventLevel.eError, 0, "", "", sMessage)
    End Try
  End Function

  ''' <summary>
  ''' Converts a tolerance to absolute mass units, so 10 PPM at mass 1500 gives 0.015 and 0.1 %
  ''' gives 1.5. The unit match is case-sensitive, and an unknown unit returns the absolute
  ''' tolerance unchanged.
  ''' </summary>
  Public Function _tolVal(ByRef tolerance As Single, ByRef unit As String, ByRef mass As Single) As Object
    Try
      If unit = "PPM" Then
        Return (System.Math.Abs(tolerance) * mass / 1000000)
      ElseIf unit = "%" Then
        Return (System.Math.Abs(tolerance) * mass / 100)
      ElseIf unit = "MMU" Then
        Return (System.Math.Abs(tolerance) / 1000)
      Else
        Return System.Math.Abs(tolerance)
      End If
    Catch eEx As Exception
      Dim sMessage As String = "(MDS1055) : " & eEx.Message
      Throw New MascotException(MascotLog.eEventLevel.eError, 0, " ", " ", sMessage)
    End Try
  End Function


  Public Function GetCommandOutput(ByVal sCommandLine As String, ByVal sArgs As String, _
                                   Optional ByVal bStdOut As Boolean = True, _
                                   Optional ByVal bStdErr As Boolean = False, _
                                   Optional ByVal bOEMConvert As Boolean = True) As String
    ' At least one stream must be redirected, or there would be nothing to return.
    If Not bStdOut And Not bStdErr Then
      Throw (New System.ApplicationException("StdOut and StdErr both false"))
    End If
    Using _process As New Process
    Dim retVal As String = String.Empty

    Try
      Dim pInfo As ProcessStartInfo = New ProcessStartInfo(sCommandLine)
      pInfo.Arguments = sArgs
      pInfo.CreateNoWindow = True
      pInfo.UseShellExecute = False

      pInfo.RedirectStandardOutput = bStdOut
      pInfo.RedirectStandardError = bStdErr
      _process.StartInfo = pInfo
      _process.Start()
    Catch eEx As Exception
      Dim sMessage As String = "(MDS1054) : " & eEx.Message
      Throw New MascotException(MascotLog.eEventLevel.eError, 0, " ", " ", sMessage)
    End Try

    ' Reading stderr on a delegate while stdout is read here keeps the child from blocking on a
    ' full stderr pipe. The result is stdout followed by stderr.
    Dim errRead As Func(Of String) = Nothing
    Dim errResult As IAsyncResult = Nothing
    If bStdErr Then
      errRead = AddressOf _process.StandardError.ReadToEnd
      errResult = errRead.BeginInvoke(Nothing, Nothing)
    End If
    If bStdOut Then retVal = _process.StandardOutput.ReadToEnd()
    If bStdErr Then retVal &= errRead.EndInvoke(errResult)

    ' The streams have already reached their end when this wait runs, so it only collects the
    ' exit.
    _process.WaitForExit()
    Return retVal
    End Using
  End Function

  ' Completes when the process exits, or is cancelled with the token.
  Public Function WaitForExitAsync(ByVal process As Process, Optional ByVal cancellationToken As System.Threading.CancellationToken = Nothing) As System.Threading.Tasks.Task
    ' EnableRaisingEvents must be set for Exited to fire. The HasExited check after subscribing
    ' covers a process that ended before the handler was attached. TrySet calls make a second
    ' completion harmless, and the default token never cancels.
    Dim tcs As New System.Threading.Tasks.TaskCompletionSource(Of Boolean)
    process.EnableRaisingEvents = True
    AddHandler process.Exited, Sub() tcs.TrySetResult(True)
    cancellationToken.Register(Sub() tcs.TrySetCanceled())
    If process.HasExited Then tcs.TrySetResult(True)
    Return tcs.Task
  End Function

  Public Sub _TryToUpdate(ByVal Table As IDaemonDataSource)
    Table.Update()
  End Sub

  Public Sub _TryToUpdateRow(ByVal Table As IDaemonDataSource, ByVal Row As DaemonDataRecord)
    Table.Update(Row)
  End Sub

  Public Function _TryToAddNew(ByVal table As IDaemonDataSource, ByVal record As DaemonDataRecord) As Integer
    Return table.AddNew(record)
  End Function

  ''' <summary>
  ''' Stores a value and returns it, so an assignment can sit inside an If test, as UNCPath does.
  ''' </summary>
  Public Function Assign(Of T)(ByRef self As T, Val As T) As T
    self = Val
    Return Val
  End Function

  ''' <summary>
  ''' These writers stay open for the life of the process, so another instance cannot open the lock
  ''' file.
  ''' </summary>
  Dim MascotDaemonLock As System.IO.StreamWriter
  Dim MascotDaemonEngineLock As System.IO.StreamWriter

  ' Fills Items with this machine's disk shares, found through WMI
  Friend Sub LoadLocalShares()
    ' Queries the local root\cimv2 namespace for Type 0 shares and caches them in Items. Failures
    ' from Connect or Get propagate to the caller.
    Dim MyScope As System.Management.ManagementScope = New System.Management.ManagementScope(DirSepChar + DirSepChar + "." + DirSepChar + "root" + DirSepChar + "cimv2")
    Dim MySearcher As System.Management.ManagementObjectSearcher = _
            New System.Management.ManagementObjectSearcher("select Name, Path, Type from win32_share WHERE Type='0'")
    MySearcher.Scope = MyScope
    MyScope.Connect()
    Items = MySearcher.Get()
  End Sub

  ''' <summary>
  ''' Converts \\ThisMachine\Share\rest back to the share's local path. For example,
  ''' \\HOST\Data\run1\f.raw with share Path D:\Data becomes D:\Data\run1\f.raw. The +1 keeps the
  ''' separator when the Path lacks a trailing one. A share name with no following separator,
  ''' another machine, or any WMI failure returns the input unchanged.
  ''' </summary>
  Public Function GetLocalName(ByVal FolderPath As String) As String
    Dim MyLocalName As String
    If Left(FolderPath, 2) <> DirSepChar + DirSepChar Then
      Return FolderPath
    End If
    MyLocalName = DirSepChar + DirSepChar + System.Environment.MachineName
    If UCase(Left(FolderPath, Len(MyLocalName))) <> UCase(MyLocalName) Then
      Return FolderPath
    End If
    If Items Is Nothing Then
      Try
        LoadLocalShares()
      Catch ex As Exception
        Return FolderPath
      End Try
    End If
    Try
      For Each o As System.Management.ManagementObject In Items
        MyLocalName = DirSepChar + DirSepChar + System.Environment.MachineName + DirSepChar & o("Name") & DirSepChar
        If UCase(Left(FolderPath, Len(MyLocalName))) = UCase(MyLocalName) Then
          If Not Right(o("Path"), 1) = DirSepChar Then
            Return o("Path") & Right(FolderPath, Len(FolderPath) - Len(MyLocalName) + 1)
          Else
            Return o("Path") & Right(FolderPath, Len(FolderPath) - Len(MyLocalName))
          End If
        End If
      Next
    Catch ex As Exception
      Return FolderPath
    End Try
    Return FolderPath
  End Function

  ''' <summary>
  ''' Writes the pid into a per-pid file under AppDataPath and keeps the writer open in PidFileLock.
  ''' If the preference cannot be read, it returns True without creating a file.
  ''' </summary>
  Public Function CreatePidLockFile(ByVal pID As Integer) As Boolean
    Dim AppDataPath As String = ""
    Using configreader As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
      Try
        AppDataPath = CType(configreader.GetValue("AppDataPath"), String)
      Catch ex As Exception
        Return True
      End Try
    End Using
    Try
      PidFileLock = New System.IO.StreamWriter(System.IO.Path.Combine(AppDataPath, "MascotDaemonPid_" + pID.ToString + ".lck"))
      PidFileLock.WriteLine(pID.ToString)
      PidFileLock.Flush()
    Catch ex As Exception
      PidFileLock = Nothing
      Return False
    End Try
    Return True
  End Function
  Dim PidFileLock As System.IO.StreamWriter

  ''' <summary>
  ''' Deletes every other pid lock file. A file still held open by a running instance makes deletion
  ''' raise an exception, so the result is False. Files deleted before that point stay deleted.
  ''' </summary>
  Public Function IsMyPidLockFileUnique(ByVal pID As Integer) As Boolean
    Dim AppDataPath As String = ""
    Using configreader As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
      Try
        AppDataPath = CType(configreader.GetValue("AppDataPath"), String)
      Catch ex As Exception
        Return True
      End Try
    End Using
    Try
      For Each f As String In System.IO.Directory.GetFiles(AppDataPath, "MascotDaemonPid_*.lck")
        If f <> System.IO.Path.Combine(AppDataPath, "MascotDaemonPid_" + pID.ToString + ".lck") Then
          System.IO.File.Delete(f)
        End If
      Next
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Returns True when another process holds the lock for sExe. An unknown sExe leaves the file
  ''' name empty, so the writer targets the AppDataPath directory itself, fails, and returns True.
  ''' </summary>
  Public Function NeedToExit(ByVal sExe As String, ByVal pID As Integer) As Boolean
    Dim AppDataPath As String = ""
    Using configreader As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
      Try
        AppDataPath = CType(configreader.GetValue("AppDataPath"), String)
      Catch ex As Exception
        Return True
      End Try
    End Using
    Dim myLockStream As Object = Nothing
    Dim myLockFileName As String = ""
    Select Case sExe
      Case "MascotDaemon"
        myLockStream = MascotDaemonLock
        myLockFileName = "MascotDaemon.lck"
      Case "MascotDaemonEngine"
        myLockStream = MascotDaemonEngineLock
        myLockFileName = "MascotDaemonEngine.lck"
    End Select
    'Is there a lock file ?
    If System.IO.File.Exists(System.IO.Path.Combine(AppDataPath, myLockFileName)) And (Not IsNothing(myLockStream)) Then
      ' we are already running, no race condition here, we own the stream
      Return False
    ElseIf System.IO.File.Exists(System.IO.Path.Combine(AppDataPath, myLockFileName)) Then
      ' there is a file and we do not own the stream, check if we can open it
      Try
        ' Opening a reader fails while another process still holds the writer, because the reader
        ' does not allow existing write access.
        Dim cleanstream As New System.IO.StreamReader(System.IO.Path.Combine(AppDataPath, myLockFileName))
        cleanstream.Close()
      Catch ex As Exception
        Return True
      End Try
    End If
    ' Not running but we may want to run
    Try
      ' A lock file left by an exited process is overwritten here. The writer is then kept in the
      ' module field, so later calls in this process see that they own it.
      myLockStream = New System.IO.StreamWriter(System.IO.Path.Combine(AppDataPath, myLockFileName))
      myLockStream.WriteLine(pID.ToString)
      myLockStream.Flush()
      Select Case sExe
        Case "MascotDaemon"
          MascotDaemonLock = myLockStream
        Case "MascotDaemonEngine"
          MascotDaemonEngineLock = myLockStream
      End Select
      Return False
    Catch ex As Exception
      Return True
    End Try
  End Function

  ''' <summary>
  ''' Nothing until LoadLocalShares first runs, and after that the shown code never refreshes it.
  ''' </summary>
  Public Items As Management.ManagementObjectCollection = Nothing
End Module
