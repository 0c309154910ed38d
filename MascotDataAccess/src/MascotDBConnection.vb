Imports VistaDB
Imports VistaDB.Provider
Imports System.Data
Imports System.Data.Odbc

''' <summary>
''' Holds one open connection for its lifetime: VistaDB through its own provider, every other engine
''' through ODBC.
''' </summary>
Public Class MascotDBConnection
    Implements IDisposable
    Public Const CurrentDBVersion As String = "2.5.0.5"
    Public Enum eDbEngine As Integer
        Access = 0
        SQLserver = 1
        mySQL = 2
        Oracle = 3
        Postgre = 4
        VistaDB = 5
    End Enum
    Private m_sConnectionString As String = ""
    Private m_DbEngine As Integer = eDbEngine.Access
    ''' <summary>
    ''' Kept as Object and called late-bound, so the same Open, Close and command code works for
    ''' both connection types.
    ''' </summary>
    Private m_conn As Object
    Private m_EscapeBackSlashes As Boolean = False

    Public Sub New(ByVal sConnectionString As String, ByVal iDbEngine As Integer)
        m_sConnectionString = sConnectionString
        m_DbEngine = iDbEngine
        If m_DbEngine = eDbEngine.VistaDB Then
            m_conn = New VistaDBConnection(m_sConnectionString)
        Else
            m_conn = New OdbcConnection(m_sConnectionString)
        End If
        ' The connection is opened here, so a bad connection string or unreachable server throws
        ' from the constructor.
        m_conn.Open()
        If m_DbEngine = eDbEngine.mySQL Then
            Dim cmd As New OdbcCommand
            cmd.Connection = CType(m_conn, OdbcConnection)
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "select @@SESSION.sql_mode"
            Dim s As String = cmd.ExecuteScalar

            ' Even though MySQL uses a backslash as an escape character, it also requires backslashes to be escaped
            '   ODBC clients are supposed to take care of this automatically; however, the MySQL 4.1 Connector/ODBC replaces 
            '   '\' with '\\' but does not double them again in search patterns, which results in LIKE searches failing when '\' is the search string parameter
            '   Use 2 times to many backslashes and the search will fail
            '   Fortunately, if you set NO_BACKSLASH_ESCAPES in sql_mode then the automatic replacement never occurs

            ' 20101025 (from ODBC documentation for SearchPattern):
            '   The escape character may precede the following characters:
            '         -- the escape character itself
            '         -- any percent symbol (%) or underscore characters (_)
            '   In addition, when using pattern matching in SQL strings for Microsoft Jet, the asterisk (*), question mark (?), 
            '   opening square bracket ([), closing square bracket (]), and pound sign (#) can be used as wildcards.

            If Not s.Contains("NO_BACKSLASH_ESCAPES") Then
                ' Only MySQL can set this flag; it stays False unless the session's sql_mode lacks
                ' NO_BACKSLASH_ESCAPES.
                m_EscapeBackSlashes = True
            End If
        End If
    End Sub

    Public Function GetMascotDB() As Object
        Return m_conn
    End Function

    Public ReadOnly Property EscapeBackSlashes() As Boolean
        Get
            Return m_EscapeBackSlashes
        End Get
    End Property

    Public ReadOnly Property DbEngine() As Integer
        Get
            Return m_DbEngine
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored version, or infers an older one from the task table's columns; some
    ''' failures come back as message text, not an exception.
    ''' </summary>
    Public Function GetDBVersion() As String
        Dim sDBVersion As String = "0.0"
        Dim bHasAutoPrint As Boolean = False
        Dim bHasPreTaskWait As Boolean = False
        Dim bNeedsActionRequestRemoved As Boolean = False
        Dim bAddedMergeDataFiles As Boolean = False
        Dim bRenamedFilterField As Boolean = False

        Try
            sDBVersion = CurrentDBVersion
            Dim dTable As DataTable = Nothing
            Dim cmd As Object
            If m_DbEngine = eDbEngine.VistaDB Then
                cmd = New VistaDBCommand
            Else
                cmd = New OdbcCommand
            End If
            cmd.Connection = m_conn
            ' Each engine needs its own single-row syntax: Oracle uses rownum, MySQL and
            ' PostgreSQL use limit, and the rest use top.
            If m_DbEngine = eDbEngine.Oracle Then
                cmd.CommandText =
                    "select * from Mascot_Daemon_DB_ver where rownum = 1"
            ElseIf m_DbEngine = eDbEngine.mySQL Or m_DbEngine = eDbEngine.Postgre Then
                cmd.CommandText =
                    "select * from Mascot_Daemon_DB_ver limit 1"
            Else
                cmd.CommandText =
                    "select top 1 * from Mascot_Daemon_DB_ver"
            End If


            Dim rd As Object = Nothing
            Try
                rd = cmd.ExecuteReader
                rd.Read()
                sDBVersion = rd("sVersion").ToString
                Return sDBVersion
            Catch ex As Exception
                ' These markers are the ODBC and PostgreSQL missing-table codes and VistaDB's
                ' missing-table text; only a missing table falls through to inference.
                If Not (ex.Message.ToString.Contains("[42S02]") Or ex.Message.ToString.Contains("[42P01]") Or ex.Message.ToString.Contains("Table does not exist")) Then
                    Return ex.Message
                End If
            Finally
                If rd IsNot Nothing Then rd.Close()
            End Try

            ' Version assumed when the task table has every column checked below.
            sDBVersion = "2.3"

            ' Table does not exist, so probably an old DB version
            ' Let's try to find out what the definition of the Mascot_Daemon_Tasks is so that we outta work out what version we are talking about here
            If m_DbEngine = eDbEngine.Oracle Then
                cmd.CommandText =
                    "select * from Mascot_Daemon_Tasks where rownum = 1"
            ElseIf m_DbEngine = eDbEngine.mySQL Or m_DbEngine = eDbEngine.Postgre Then
                cmd.CommandText =
                    "select * from Mascot_Daemon_Tasks limit 1"
            Else
                cmd.CommandText =
                    "select top 1 * from Mascot_Daemon_Tasks"
            End If


            Try
                rd = cmd.ExecuteReader
            Catch ex As Exception   ' Table not found, so must be version 1.0
                If Not (ex.Message.ToString.Contains("[42S02]") Or _
                ex.Message.ToString.Contains("[42P01]") Or _
                ex.Message.ToString.Contains("Table does not exist")) Then
                    Return ex.Message
                End If
                sDBVersion = "1.0"
                Return sDBVersion
            End Try

            ' Column metadata is read, not row data, so an empty task table still gives a version.
            dTable = rd.GetSchemaTable()
            rd.Close()

            Dim columnName As String
            For Each row As DataRow In dTable.Rows
                columnName = row("ColumnName").ToString
                If columnName = "auto_print" Then
                    bHasAutoPrint = True
                ElseIf columnName = "action_request" Then
                    bNeedsActionRequestRemoved = True
                ElseIf columnName = "pre_task_wait" Then
                    ' pre_task_wait counts only when the column allows nulls.
                    bHasPreTaskWait = Convert.ToBoolean(row("AllowDBNull"))
                ElseIf columnName = "merge_data_files" Then
                    bAddedMergeDataFiles = True
                ElseIf columnName = "filter_fields" Then
                    bRenamedFilterField = True
                End If
            Next

            ' Checks run oldest first and the first missing marker decides, e.g. auto_print and a
            ' nullable pre_task_wait but no action_request gives "1.9".
            If Not bHasAutoPrint Then
                sDBVersion = "1.6"
            ElseIf Not bHasPreTaskWait Then
                sDBVersion = "1.7"
            ElseIf Not bNeedsActionRequestRemoved Then
                sDBVersion = "1.9"
            ElseIf Not bAddedMergeDataFiles Then
                sDBVersion = "2.0.5"
            ElseIf Not bRenamedFilterField Then
                sDBVersion = "2.2.x"
            End If

        Catch ex As Exception
            ' Any other failure along the way reports "1.0".
            sDBVersion = "1.0"
        End Try
        Return sDBVersion
    End Function

    ''' <summary>
    ''' Deletes every row, then inserts one, so the table ends with one version row; the steps share
    ''' no transaction, so a failed insert leaves it empty.
    ''' </summary>
    Public Sub SetDBVersion(ByVal sVersion As String)
        Dim cmd As Object

        If m_DbEngine = eDbEngine.VistaDB Then
            cmd = New VistaDBCommand
        Else
            cmd = New OdbcCommand
        End If
        cmd.Connection = m_conn

        cmd.CommandText = "delete from Mascot_Daemon_DB_ver"

        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Failed to delete existing data when setting database version to {0}", sVersion), ex)
        End Try

        If m_DbEngine = eDbEngine.VistaDB Then
            cmd.CommandText = "insert into Mascot_Daemon_DB_ver(sVersion) values (@sVersion)"
            cmd.Parameters.Add(New VistaDBParameter("@sVersion", If(sVersion, "")))
        Else
            ' ODBC binds ? by position, so the parameter name is not used for matching; a null
            ' version is stored as an empty string.
            cmd.CommandText = "insert into Mascot_Daemon_DB_ver(sVersion) values (?)"
            cmd.Parameters.Add(New OdbcParameter("sVersion", If(sVersion, "")))
        End If
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Failed to set database version to {0}", sVersion), ex)
        End Try

    End Sub
    ''' <summary>
    ''' A second Close throws because m_conn is then Nothing; Dispose allows that.
    ''' </summary>
    Public Sub Close()
        m_conn.Close()
        m_conn = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_conn IsNot Nothing Then
            m_conn.Close()
        End If
        m_conn = Nothing
    End Sub

End Class
