' Sends HTTP requests and reads their replies, defines two exception types that carry task
' details, and keeps a CSV event log. HttpRequestResponse takes its credential, proxy and protocol
' defaults from Utilities; callers may override them through its properties before calling
' SendRequest or SendRequestMime. Each call builds a fresh HttpBaseClass and request, decodes the
' reply as Windows-1252 text, and rethrows failures with the message text. MascotLog must first be
' put in read or write mode by Open, because ReadLine, EndOfStream and AddEvent check that mode.
' AddEvent writes to the CSV file and can also write to the Windows event log and a database
' table; Close, also reached through Dispose, releases the file objects.
Imports System
Imports System.Text
Imports System.IO
Imports System.Data
Imports System.ComponentModel
Imports System.Net

Imports MascotDataAccess

Public Class HttpRequestResponse
    Private URI As String
    Private Request As String
    Private UserAgent As String
    ''' <summary>
    ''' These defaults are copied from Utilities when the object is created, so later changes in
    ''' Utilities do not reach an existing instance.
    ''' </summary>
    Private UserName As String = Utilities.WebUserName
    Private UserPwd As String = Utilities.WebPassword
    Private ProxyServer As String = Utilities.InetProxy
    Private ProxyUsrName As String = Utilities.ProxyUserName
    Private ProxyUserPwd As String = Utilities.ProxyPassword
    ''' <summary>
    ''' SendRequest upper-cases this before matching, so "post" behaves like "POST".
    ''' </summary>
    Private RequestMethod As String = "GET"
    Private AccessType As Integer = Utilities.InetAccessType
    Private ProtocolMinor As Integer = Utilities.InetProtocolMinor
    Private ContentType As String = "text/html"

    ''' <summary>
    ''' Request is not sent as a body; it is handed to HttpBaseClass together with the user agent on
    ''' every call.
    ''' </summary>
    Public Sub New(pRequest As String, pURI As String, pUserAgent As String)
        Request = pRequest
        URI = pURI
        UserAgent = pUserAgent
    End Sub

    Public Property HTTP_USER_NAME() As String
        Get
            Return UserName
        End Get
        Set(ByVal Value As String)
            UserName = Value
        End Set
    End Property
    Public Property HTTP_USER_PASSWORD() As String
        Get
            Return UserPwd
        End Get
        Set(ByVal Value As String)
            UserPwd = Value
        End Set
    End Property
    Public Property PROXY_SERVER() As String
        Get
            Return ProxyServer
        End Get
        Set(ByVal Value As String)
            ProxyServer = Value
        End Set
    End Property
    Public Property PROXY_USERNAME() As String
        Get
            Return ProxyUsrName
        End Get
        Set(ByVal Value As String)
            ProxyUsrName = Value
        End Set
    End Property
    Public Property PROXY_USERPWD() As String
        Get
            Return ProxyUserPwd
        End Get
        Set(ByVal Value As String)
            ProxyUserPwd = Value
        End Set
    End Property
    Public Property REQUEST_METHOD() As String
        Get
            Return RequestMethod
        End Get
        Set(ByVal Value As String)
            RequestMethod = Value
        End Set
    End Property
    Public Property ACCESS_TYPE() As Integer
        Get
            Return AccessType
        End Get
        Set(ByVal Value As Integer)
            AccessType = Value
        End Set
    End Property
    Public Property PROTOCOL_MINOR() As Integer
        Get
            Return ProtocolMinor
        End Get
        Set(ByVal Value As Integer)
            ProtocolMinor = Value
        End Set
    End Property
    Public Property CONTENT_TYPE() As String
        Get
            Return ContentType
        End Get
        Set(ByVal Value As String)
            ContentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only for a reply status below 300. sResponse is cleared first and then holds
    ''' either the reply body or, on failure, the exception message before the rethrow. sPostData is
    ''' read only for POST.
    ''' </summary>
    Public Function SendRequest(ByRef sResponse As String, ByRef sPostData As String) As Boolean
        Dim myHttpWebRequest As HttpWebRequest
        Dim bReturn As Boolean = False
        Dim Attributes As New System.Collections.Specialized.NameValueCollection

        Dim myBaseClass As New HttpBaseClass(UserName, UserPwd, ProxyServer, ProxyUsrName, ProxyUserPwd, AccessType, ProtocolMinor, ContentType, UserAgent, Request)

        sResponse = ""
        Try
            Select Case UCase(RequestMethod)
                Case "GET"
                    myHttpWebRequest = myBaseClass.CreateWebRequest(URI, Attributes, RequestMethod, -1)
                Case "POST"
                    Dim myUTF8Encoder As New System.Text.UTF8Encoding()
                    ' The UTF-8 byte count, not the character count, is passed on, so the declared
                    ' length matches the bytes written below; for "héllo" that is 6, not 5.
                    Dim bBuf As Byte() = myUTF8Encoder.GetBytes(sPostData)

                    myHttpWebRequest = myBaseClass.CreateWebRequest(URI, Attributes, RequestMethod, bBuf.Length)
                    ' The body must be written and the stream closed before GetResponse is called.
                    Dim myWriteStream As Stream = myHttpWebRequest.GetRequestStream
                    myWriteStream.Write(bBuf, 0, bBuf.Length)
                    myWriteStream.Close()
            End Select

            Dim myHttpWebResponse As HttpWebResponse
            myHttpWebResponse = myHttpWebRequest.GetResponse()
            ' The body is decoded as code page 1252 whatever charset the server declares.
            Dim win1252encoding As Encoding = System.Text.Encoding.GetEncoding(1252)

            Using readStream As New System.IO.StreamReader(myHttpWebResponse.GetResponseStream(), win1252encoding)
                sResponse = readStream.ReadToEnd
                readStream.Close()
            End Using
            ' For example, 200 gives True. Error statuses that GetResponse raises as WebException
            ' reach the catch instead.
            bReturn = (myHttpWebResponse.StatusCode < 300)
            myHttpWebResponse.Close()

        Catch ex As WebException
            ' InlineAssignHelper stores the message in the ByRef sResponse and returns it, so the
            ' caller's variable holds the text even though the method throws.
            Throw CatchHttpExceptions(InlineAssignHelper(sResponse, ex.Message))
        Catch ex As Exception
            ' Non-web failures are rethrown as a plain Exception carrying only the message text.
            Throw New Exception(InlineAssignHelper(sResponse, ex.Message))
        Finally
            myBaseClass = Nothing
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Reads a multipart-style reply line by line, copies the body of the part whose header names
    ''' resfile, and returns the path of the written copy. Filename stays empty until a matching
    ''' header is found and is cleared again for a status of 300 or above.
    ''' </summary>
    Function SendRequestMime(ByVal sFilePath As String, ByVal sError As String, ByVal resfile As String) As String
        Dim Filename As String = ""
        Dim Attributes As New System.Collections.Specialized.NameValueCollection

        Dim myBaseClass As New HttpBaseClass(UserName, UserPwd, ProxyServer, ProxyUsrName, ProxyUserPwd, AccessType, ProtocolMinor, ContentType, UserAgent, Request)
        Try
            Dim myHttpWebRequest As HttpWebRequest = myBaseClass.CreateWebRequest(URI, Attributes, RequestMethod, -1)

            Dim myHttpWebResponse As HttpWebResponse
            myHttpWebResponse = myHttpWebRequest.GetResponse()
            Dim win1252encoding As Encoding = System.Text.Encoding.GetEncoding(1252)

            Using readStream As New System.IO.StreamReader(myHttpWebResponse.GetResponseStream(), win1252encoding)
                Dim sLine As String = ""
                Dim sLastBoundary As String = ""
                Dim fnum As Short
                Dim pos As Integer
                Dim tempfilename As String

                Try
                'read headers until first boundary
                Do While Not readStream.EndOfStream
                    sLine = readStream.ReadLine()
                    ' The first line starting with "--" is taken as the part boundary; earlier
                    ' lines are skipped.
                    If sLastBoundary = "" And Left(sLine, 2) = "--" Then
                        sLastBoundary = sLine
                        Exit Do
                    End If
                Loop
                'read headers until file stream
                Do While Not readStream.EndOfStream
                    sLine = readStream.ReadLine()

                    ' Only the name without extension is matched; for resfile "C:\x\result.dat"
                    ' the header must contain "filename=result".
                    If sLine.Contains("filename=" & IO.Path.GetFileNameWithoutExtension(resfile)) Then
                        ' The text after the last "=" becomes the name; for "...;
                        ' filename=result.txt" and sFilePath "C:\out\job1" the file is
                        ' "C:\out\job1.result.txt".
                        pos = InStrRev(sLine, "=", -1, CompareMethod.Text)
                        tempfilename = Mid(sLine, pos + 1)       'get contents filename
                        Filename = sFilePath & "." & tempfilename
                        ' Both paths are resolved, so a name containing "..\" that leads out of
                        ' sFilePath's directory is refused before anything is written.
                        If Not String.Equals(Path.GetDirectoryName(Path.GetFullPath(Filename)),
                                             Path.GetDirectoryName(Path.GetFullPath(sFilePath)),
                                             StringComparison.OrdinalIgnoreCase) Then
                            Throw New IOException("Invalid file name in response: " & tempfilename)
                        End If
                        ' OpenMode.Output creates the file, or truncates an existing one.
                        fnum = FreeFile()
                        FileOpen(fnum, Filename, OpenMode.Output)  'open filehandle
                        Exit Do
                    End If
                Loop
                ' read till first data line
                Do While Not readStream.EndOfStream
                    ' The blank line ends the part's headers; content starts on the next line.
                    sLine = readStream.ReadLine()
                    If sLine = "" Then
                        Exit Do
                    End If
                Loop
                ' The closing boundary is the opening one plus "--", for example "--abc" becomes
                ' "--abc--".
                sLastBoundary = sLastBoundary & "--"
                'read till last boundary
                Do While Not readStream.EndOfStream
                    sLine = readStream.ReadLine()
                    If sLine = sLastBoundary Then
                        Exit Do
                    End If
                    ' PrintLine adds its own line terminator to each copied line.
                    PrintLine(fnum, sLine) 'write file
                Loop
                readStream.Close()
                Finally
                    ' The file handle is released even if reading the reply fails.
                    FileClose(fnum)
                End Try
            End Using
            If myHttpWebResponse.StatusCode >= 300 Then 'discard the filename on webserver failure
                Filename = ""
            End If

            myHttpWebResponse.Close()

        Catch ex As WebException
            Throw CatchHttpExceptions(InlineAssignHelper(sError, ex.Message))
        Catch ex As Exception
            Throw New Exception(InlineAssignHelper(sError, ex.Message))
        Finally
            myBaseClass = Nothing
        End Try
        Return Filename
    End Function

    ''' <summary>
    ''' Prefixes "HTTP error: " so callers can tell web failures apart by the message.
    ''' </summary>
    Private Function CatchHttpExceptions(ByVal ErrMsg As String) As WebException
        ErrMsg = "HTTP error: " & ErrMsg

        Return New WebException(ErrMsg)
    End Function

    ''' <summary>
    ''' Assigns and returns in one expression, so a message can be stored in a ByRef argument and
    ''' thrown in the same statement.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class

''' <summary>
''' Carries the same level, task number, label and data file that the detailed AddEvent overloads
''' take, so a handler can log them unchanged.
''' </summary>
Public Class MascotException
    Inherits Exception
    Private m_Category As MascotLog.eEventLevel
    Private m_iTask As Integer
    Private m_sTaskLabel As String
    Private m_sDataFile As String

    Public Sub New(ByVal Category As MascotLog.eEventLevel, ByVal iTask As Integer, ByVal sTaskLabel As String, ByVal sDataFile As String, ByVal sMessage As String)
        MyBase.New(sMessage)

        m_Category = Category
        m_iTask = iTask
        m_sTaskLabel = sTaskLabel
        m_sDataFile = sDataFile
    End Sub

    Public ReadOnly Property Category() As MascotLog.eEventLevel
        Get
            Return m_Category
        End Get
    End Property
    Public ReadOnly Property Task() As Integer
        Get
            Return m_iTask
        End Get
    End Property
    Public ReadOnly Property TaskLabel() As String
        Get
            Return m_sTaskLabel
        End Get
    End Property
    Public ReadOnly Property DataFile() As String
        Get
            Return m_sDataFile
        End Get
    End Property
End Class

Public Class MascotTaskException
    Inherits Exception
    Private m_iTaskID As Integer

    Public Sub New(ByVal iTaskID As Integer, ByVal sMessage As String)
        MyBase.New(sMessage)

        m_iTaskID = iTaskID
    End Sub

    Public ReadOnly Property TaskID() As Integer
        Get
            Return m_iTaskID
        End Get
    End Property
End Class

Public Class MascotLog
    Implements IDisposable

    ''' <summary>
    ''' Lets a MascotLog be used in a Using block; Close does all the work.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values are 0, 1 and 2; AddEvent maps each to the text "Event", "Warning" or "Error" and to
    ''' an EventLogEntryType.
    ''' </summary>
    Public Enum eEventLevel
        eInformation = 0
        eWarning
        eError
    End Enum

    Private m_twLogFile As TextWriter = Nothing
    Private m_fsLogFile As FileStream = Nothing
    Private m_srEventLog As StreamReader = Nothing
    Private m_Log2Table As Boolean = False
    ''' <summary>
    ''' Used to open database connections only when logging to the table or updating a result row.
    ''' </summary>
    Private m_strADOConnect As String
    Private m_iOdbcDbEngine As Integer
    ''' <summary>
    ''' The ReadWrite default is accepted by neither the read nor the write members, so Open must
    ''' run before them.
    ''' </summary>
    Private m_AccessType As FileAccess = FileAccess.ReadWrite

    ''' <summary>
    ''' Opens the file on first use; if it still could not be opened, returns True so read loops end
    ''' at once.
    ''' </summary>
    Public ReadOnly Property EndOfStream() As Boolean
        Get
            If m_AccessType <> FileAccess.Read Then
                Throw New ApplicationException("MascotLog not opened in read mode")
            End If
            If m_srEventLog Is Nothing Then
                Me.OpenForReading()
            End If
            If Not m_srEventLog Is Nothing Then
                Return m_srEventLog.EndOfStream
            Else
                Return True
            End If
        End Get
    End Property

    Public Sub New()
        ' default
    End Sub
    Public Sub New(ByVal Log2Table As Boolean)
        m_Log2Table = Log2Table
    End Sub
    Public Sub New(ByVal Log2Table As Boolean, ByVal strADOConnect As String, ByVal iOdbcDbEngine As Integer)
        m_Log2Table = Log2Table
        m_strADOConnect = strADOConnect
        m_iOdbcDbEngine = iOdbcDbEngine
    End Sub

    ''' <summary>
    ''' The mode is stored before the open is attempted, so it stays set even if the file cannot be
    ''' opened; ReadWrite throws.
    ''' </summary>
    Public Sub Open(ByVal AccessType As FileAccess)
        m_AccessType = AccessType

        Select Case AccessType
            Case FileAccess.Read
                Me.OpenForReading()
            Case FileAccess.Write
                Me.OpenForWriting()
            Case Else
                Throw New ApplicationException("Invalid FileAccess type for MascotLog")
        End Select
    End Sub

    ''' <summary>
    ''' Each field is set to Nothing even if its Close throws, so calling Close again does nothing.
    ''' </summary>
    Public Sub Close()
        If Not (m_twLogFile Is Nothing) Then
            Try
                m_twLogFile.Close()
            Finally
                m_twLogFile = Nothing
            End Try
        End If
        If Not m_srEventLog Is Nothing Then
            Try
                m_srEventLog.Close()
            Finally
                m_srEventLog = Nothing
            End Try
        End If
        If Not m_fsLogFile Is Nothing Then
            Try
                m_fsLogFile.Close()
            Finally
                m_fsLogFile = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Throws unless the log is in write mode. The CSV write happens only when a writer exists;
    ''' Windows and table logging are opt-in.
    ''' </summary>
    Public Sub AddEvent(ByRef Category As MascotLog.eEventLevel, ByRef iTask As Integer, ByRef sTaskLabel As String, ByRef sDataFile As String, ByVal sMessage As String, Optional ByVal bWindowsEventLog As Boolean = False)
        If m_AccessType <> FileAccess.Write Then
            Throw New ApplicationException("MascotLog not opened in write mode")
        End If

        Dim sCategoryString As String
        ' Holds the task number as text, or a single space when iTask is 0, for the TaskUID
        ' column.
        Dim strEventTime As String = IIf(iTask = 0, " ", iTask.ToString)

        sCategoryString = ""

        ' remove unwanted characters
        If Not IsNothing(sMessage) Then
            If (sMessage.Length > 0) Then
                ' Null, LF and CR become spaces so each event stays on one CSV line.
                Dim sb As New StringBuilder(sMessage)
                sb.Replace(vbNullChar, " ")
                sb.Replace(vbLf, " ")
                sb.Replace(vbCr, " ")
                sMessage = sb.ToString()
            End If
        End If
        If Not IsNothing(sDataFile) Then
            If (sDataFile.Length > 0) Then
                ' Commas would shift the CSV columns. Because sDataFile is ByRef, the caller's
                ' variable also receives the edited value.
                sDataFile = sDataFile.Replace(",", " ")
            End If
        End If

        ' A Category outside the three values leaves the category column empty.
        Select Case Category
            Case eEventLevel.eInformation
                sCategoryString = "Event"
            Case eEventLevel.eWarning
                sCategoryString = "Warning"
            Case eEventLevel.eError
                sCategoryString = "Error"
        End Select

        'Write time,signal,message to file.
        If Not (m_twLogFile Is Nothing) Then
            ' Another process may have written to the log since: append at its end
            DirectCast(m_twLogFile, StreamWriter).BaseStream.Seek(0, SeekOrigin.End)
            ' Field order matches the header written by OpenForWriting; time and date use the
            ' current culture's string format.
            m_twLogFile.WriteLine(sCategoryString & "," _
            & CType(TimeOfDay(), String) & "," _
            & CType(Today(), String) & "," _
            & strEventTime & "," _
            & sTaskLabel & "," _
            & sDataFile & "," _
            & sMessage)
            ' Flushed at once so a separate reader sees the line without waiting for Close.
            m_twLogFile.Flush()
        End If

        If (bWindowsEventLog = True) Then
            Dim sType As EventLogEntryType = EventLogEntryType.Information
            Select Case Category
                Case eEventLevel.eInformation
                    sType = EventLogEntryType.Information
                Case eEventLevel.eWarning
                    sType = EventLogEntryType.Warning
                Case eEventLevel.eError
                    sType = EventLogEntryType.Error
            End Select

            MascotLog.CreateWindowsEventLogEntry(sMessage, sType)
        End If

        ' Each event opens and closes its own connection.
        If (m_Log2Table = True) Then
            Using newConnection As New MascotDataAccess.MascotDBConnection(m_strADOConnect, m_iOdbcDbEngine)
                Dim DaemonEvents As New DaemonEventTable(newConnection)
                ' run insert SP
                Dim eventRow As New DaemonEventRow()

                With eventRow
                    .user_name = System.Environment.UserName
                    .computer_name = System.Environment.MachineName
                    .event_type = sCategoryString
                    .date_time = Date.Now

                    ' Nothing, empty and single-space labels or data files compare not greater
                    ' than " ", so those columns are left unset, as is a zero task.
                    If (iTask <> 0) Then .task_number = iTask
                    If (sTaskLabel > " ") Then .task_label = sTaskLabel
                    If (sDataFile > " ") Then .data_file = sDataFile
                    .message = sMessage
                End With

                Try
                    Utilities._TryToAddNew(DaemonEvents, eventRow)
                Catch ex As Exception
                    ' A failed insert does not reach the caller; it is reported to the Windows
                    ' event log instead.
                    MascotLog.CreateWindowsEventLogEntry(String.Format("Failed to add event to event table. Message: {0}; {1}", sMessage, ex.Message), EventLogEntryType.Error)
                End Try
            End Using
        End If
    End Sub

    Public Sub AddEvent(ByRef Category As MascotLog.eEventLevel, ByRef iTask As Integer, ByRef sTaskLabel As String, ByRef sDataFile As String, ByVal sMessage As String, ByVal bWinLog As Boolean, ByVal ParamArray args() As Object)
        ' sMessage is a String.Format pattern; braces in it must be escaped as "{{" and "}}".
        Me.AddEvent(Category, iTask, sTaskLabel, sDataFile, String.Format(sMessage, args), bWinLog)
    End Sub

    Public Sub AddEvent(ByVal sMessage As String, Optional ByVal bWinLog As Boolean = False)
        ' Informational event with no task, label or data file.
        Me.AddEvent(MascotLog.eEventLevel.eInformation, 0, String.Empty, String.Empty, sMessage, bWinLog)
    End Sub

    Public Sub AddEvent(ByVal sMessage As String, ByVal bWinLog As Boolean, ByVal ParamArray args() As Object)
        Me.AddEvent(String.Format(sMessage, args), bWinLog)
    End Sub

    ''' <summary>
    ''' Logs to the file like the main overload, without the Windows log, then stamps the message on
    ''' ResultRow and writes that row back. It does nothing more when the row or its input_data_file
    ''' is Nothing.
    ''' </summary>
    Public Sub AddEvent(ByRef Category As MascotLog.eEventLevel, ByRef iTask As Integer, ByRef sTaskLabel As String, ByRef sDataFile As String, ByVal sMessage As String, ByRef ResultRow As DaemonResultRow)
        Me.AddEvent(Category, iTask, sTaskLabel, sDataFile, sMessage)
        If IsNothing(ResultRow) Then Return
        If IsNothing(ResultRow.input_data_file) Then Return

        With ResultRow
            ' A non-empty message gets the current date and time in front and is cut to 255
            ' characters, date prefix included.
            If sMessage > "" Then
                sMessage = Date.Now.ToString & " " & sMessage
                .event_log_message = Left(sMessage, 255)
            End If

            Using newConnection As New MascotDataAccess.MascotDBConnection(m_strADOConnect, m_iOdbcDbEngine)
                Dim oResultTable As New DaemonResultTable(newConnection)
                ' run update SP
                Try
                    ' Any exception from the update is ignored.
                    Utilities._TryToUpdateRow(oResultTable, ResultRow)
                Catch ex As Exception
                End Try
            End Using
        End With
    End Sub

    ''' <summary>
    ''' Opens the file on first use; returns Nothing at end of file or when no file could be opened.
    ''' </summary>
    Public Function ReadLine() As String
        If m_AccessType <> FileAccess.Read Then
            Throw New ApplicationException("Mascot Daemon log file not opened in read mode")
        End If

        If m_srEventLog Is Nothing Then
            Me.OpenForReading()
        End If
        If Not m_srEventLog Is Nothing Then
            Return m_srEventLog.ReadLine()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Registering a source may fail without sufficient rights; both steps ignore errors, so this
    ''' never throws to its caller.
    ''' </summary>
    Public Shared Sub CreateWindowsEventLogEntry(ByVal sText As String, ByVal type As EventLogEntryType, Optional ByVal sAppDomainName As String = "QuasaNix Mascot Daemon")
        Try
            If (EventLog.SourceExists(sAppDomainName) = False) Then
                EventLog.CreateEventSource(sAppDomainName, "Application")
            End If
        Catch
        End Try
        Try
            Dim log As New EventLog
            With log
                .Source = sAppDomainName
                .WriteEntry(sText, type)
            End With
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The writer may keep the file open, so it is opened with FileShare.ReadWrite. A missing
    ''' file leaves m_srEventLog as Nothing, so EndOfStream then returns True and ReadLine
    ''' returns Nothing. The first line is a header and is always skipped.
    ''' </summary>
    Private Sub OpenForReading()
        ' Open stream to read the log file.
        Dim sFullPath As String
        ' The log lives in the folder named by the global "AppDataPath" preference, the same path
        ' OpenForWriting uses.
        Using oPrefs As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
            sFullPath = CStr(oPrefs.GetValue("AppDataPath"))
            sFullPath = Path.Combine(sFullPath, "Mascot_Daemon_Event_Log.csv")
        End Using
        Try
            If File.Exists(sFullPath) Then
                m_fsLogFile = New FileStream(sFullPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                m_srEventLog = New StreamReader(m_fsLogFile)
                m_srEventLog.ReadLine() ' ditch the headers

                ' For a 5000-byte file the reader jumps to byte 3464; DiscardBufferedData drops
                ' text already buffered from the start, and the partial line is skipped, so only
                ' the last whole lines are returned.
                If (New FileInfo(sFullPath).Length > 2048) Then
                    ' No point in reading the whole log file
                    m_srEventLog.BaseStream.Seek(-1536, SeekOrigin.End)
                    m_srEventLog.DiscardBufferedData()

                    ' The seek probably gave as a line fragment, so read to the next one.
                    m_srEventLog.ReadLine()
                End If
            End If
        Catch ex As Exception
            ' The reader stays Nothing after a failure, which EndOfStream and ReadLine treat as an
            ' empty log.
            MascotLog.CreateWindowsEventLogEntry(String.Format("(MDS1085) Failed to open Mascot Daemon log file for reading: {0}", ex.Message), EventLogEntryType.Error)
        End Try

    End Sub
    Private Sub OpenForWriting()
        ' Open the Mascot Daemon log file in append mode.

        Try
            Using oPrefs As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
                ' True opens in append mode; the file is written as UTF-16 (Encoding.Unicode).
                m_twLogFile = New StreamWriter(Path.Combine(CStr(oPrefs.GetValue("AppDataPath")), "Mascot_Daemon_Event_Log.csv"),
                                               True, System.Text.Encoding.Unicode)
                ' A new log starts with the header line the reader skips.
                If DirectCast(m_twLogFile, StreamWriter).BaseStream.Length = 0 Then m_twLogFile.WriteLine("Category,Time,Date,TaskUID,Label,DataFile,Message")
            End Using
        Catch ex As Exception
            ' The failure is recorded through AddEvent with the Windows log switched on; the CSV
            ' line is written only if a writer was created before the error.
            Me.AddEvent(eEventLevel.eError, 0, String.Empty, String.Empty, String.Format("(MDS1086) Failed to open Mascot Daemon log file for writing: {0}", ex.Message), True)
        End Try
    End Sub
End Class
