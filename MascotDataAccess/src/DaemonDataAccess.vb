' Builds SQL text for the daemon's events, files and heartbeat tables and runs it through either
' the VistaDB provider or ODBC, picking the provider on each call from the connection's DbEngine.
' A DaemonDataRecord holds named DaemonDataField values, and each field renders itself as a SQL
' literal. DaemonOdbcCommand joins those literals into insert and update statements, and the
' per-table subclasses supply the table name and key column and build their own selects. Commands
' are created without a connection; the Run helpers attach m_conn.GetMascotDB just before
' executing. On Oracle, very long string literals are split into concatenated to_nclob pieces.
Imports System.Text

''' <summary>
''' One column value for a record; the Type tag, not the runtime type of Value, decides how the
''' value is rendered as SQL.
''' </summary>
Public Class DaemonDataField
    Public Name As String
    Public Value As Object
    Public Type As eDaemonDataFieldType


    Public Sub New(ByVal _Name As String, ByVal _Value As Object, ByVal _Type As eDaemonDataFieldType)
        Name = _Name
        Value = _Value
        Type = _Type
    End Sub

    ''' <summary>
    ''' Leaves Name empty; the record's Field setter stamps the key into Name, so values stored that
    ''' way get their column name there.
    ''' </summary>
    Public Sub New(ByVal _Value As Object, ByVal _Type As eDaemonDataFieldType)
        Name = ""
        Value = _Value
        Type = _Type
    End Sub

    ''' <summary>
    ''' Returns the value as SQL literal text to be concatenated into a statement. Nothing gives the
    ''' unquoted keyword null, and a Type that matches no case gives an empty string. conn is read
    ''' for EscapeBackSlashes and DbEngine.
    ''' </summary>
    Public Function ToDataBaseValue(ByRef conn As MascotDBConnection) As String
        If Value Is Nothing Then
            Return "null"
        End If

        Dim sTmp As String = ""
        Select Case Type
            Case eDaemonDataFieldType.eBoolean
                ' Booleans are written as 1 or 0, not as true/false keywords.
                sTmp = CStr(IIf(CBool(Value), "1", "0"))

            Case eDaemonDataFieldType.eString
                ' Order matters: quotes are doubled before the outer quotes are added, so the
                ' wrapping quotes stay single. For example, O'B\c becomes 'O''B\\c' when
                ' backslashes are escaped. This case returns directly instead of falling through
                ' to the shared return.
                Dim string_builder As New StringBuilder(Value.ToString)
                'Replace any zero chars with spaces and replace single quotes with 2 single quotes
                string_builder.Replace(vbNullChar, " "c)
                string_builder.Replace("'", "''")
                'Escape any backslashes if required
                If conn.EscapeBackSlashes Then
                    string_builder.Replace("\", "\\")
                End If
                string_builder.Insert(0, "'"c)
                string_builder.Append("'"c)
                Return string_builder.ToString

            Case eDaemonDataFieldType.eDate
                ' Invariant culture keeps the slashes and colons fixed whatever the machine's
                ' locale, giving year/month/day with 24-hour time.
                sTmp = String.Format("'{0}'", CDate(Value).ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                If conn.DbEngine = eDatabaseType.eOracle Then
                    ' Oracle wraps the quoted text in TO_DATE, with a mask that mirrors the .NET
                    ' pattern above.
                    sTmp = "TO_DATE(" & sTmp & ", 'YYYY/MM/DD HH24:MI:SS')"
                End If

            Case eDaemonDataFieldType.eShort, eDaemonDataFieldType.eInteger
                ' Both short and integer go through CInt, which rounds fractional values half to
                ' even and throws OverflowException outside the Int32 range.
                sTmp = CInt(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)

            Case eDaemonDataFieldType.eSingle
                ' Invariant culture makes the decimal separator a dot, as SQL expects.
                sTmp = CSng(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)

        End Select
        Return sTmp
    End Function
End Class

''' <summary>
''' Keys are column names, compared with the default case-sensitive string comparer.
''' </summary>
Public Class DaemonDataFieldCollection
    Inherits Dictionary(Of String, DaemonDataField)
End Class

''' <summary>
''' Base for a row: a name-to-field map plus a Dirty flag, which DaemonOdbcCommand.Update clears
''' after a successful update.
''' </summary>
Public MustInherit Class DaemonDataRecord
    Private m_bDirty = False
    Private m_Fields As New DaemonDataFieldCollection

    Public Property Dirty() As Boolean
        Get
            Return m_bDirty
        End Get
        Set(ByVal value As Boolean)
            m_bDirty = value
        End Set
    End Property

    ''' <summary>
    ''' The getter throws KeyNotFoundException for an absent column. The setter stamps the key into
    ''' the field's Name and then adds the field or replaces the existing one.
    ''' </summary>
    Default Public Property Field(ByVal sName As String) As DaemonDataField
        Get
            Return m_Fields.Item(sName)
        End Get
        Set(ByVal value As DaemonDataField)
            value.Name = sName
            If m_Fields.ContainsKey(sName) Then
                m_Fields(sName) = value
            Else
                m_Fields.Add(sName, value)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Live view of the keys; insert and update both walk it, so column order in the SQL follows
    ''' dictionary enumeration order.
    ''' </summary>
    Public ReadOnly Property FieldNames() As Dictionary(Of String, DaemonDataField).KeyCollection
        Get
            Return m_Fields.Keys
        End Get
    End Property

End Class

Public Class DaemonEventMethods
    Inherits DaemonOdbcCommand

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub


    Public Function GetEvents() As DataSet
        'get all events
        Dim sqlCmd As Object
        ' SortString is appended verbatim after order by; an empty value leaves the rows
        ' unordered.
        Dim str As New StringBuilder("select * FROM Mascot_Daemon_Events")
        If Not String.IsNullOrEmpty(MyBase.SortString) Then
            str.AppendFormat(" order by {0}", MyBase.SortString)
        End If
        ' sqlCmd is typed Object, so the call is late-bound and the RunCommandDataSet overload is
        ' chosen at run time from the concrete command class.
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(str.ToString)
        Else
            sqlCmd = New Odbc.OdbcCommand(str.ToString)

        End If
        sqlCmd.CommandType = CommandType.Text
        Return RunCommandDataSet(sqlCmd)
    End Function

    ''' <summary>
    ''' MAX over an empty table yields DBNull, which maps to 0, so a caller adding one starts
    ''' numbering at 1.
    ''' </summary>
    Public Function GetMaxEventNumber() As Integer
        Dim sqlCmd As Object
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand("SELECT MAX(event_number) AS maxUID FROM Mascot_Daemon_Events")
        Else
            sqlCmd = New Odbc.OdbcCommand("SELECT MAX(event_number) AS maxUID FROM Mascot_Daemon_Events")

        End If
        sqlCmd.CommandType = CommandType.Text
        Dim iNum = RunCommandScalar(sqlCmd)
        If IsDBNull(iNum) Then
            Return 0
        Else
            Return Convert.ToInt32(iNum)
        End If
    End Function

    ''' <summary>
    ''' event_number is not assigned here, so the record must already carry it.
    ''' </summary>
    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Events")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Events", "event_number")
    End Function

    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Throw New NotImplementedException("DaemonEventMethods.Delete")
    End Sub


End Class

''' <summary>
''' Bound to one task id at construction; GetFiles uses it, while GetFileNameWithTask and
''' DeleteForTaskID use the id passed to them.
''' </summary>
Public Class DaemonFileMethods
    Inherits DaemonOdbcCommand

    Private m_iTaskID As Integer = 0

    Public Sub New(ByRef conn As MascotDBConnection, ByVal iTaskID As Integer)
        MyBase.New(conn)
        m_iTaskID = iTaskID
    End Sub

    Public Function GetFiles() As DataSet
        'get the files of the task
        Dim sqlCmd As Object
        ' The task id is an Integer, so formatting it into the text yields only a number.
        Dim str As New StringBuilder(String.Format("select * FROM Mascot_Daemon_Files WHERE task_UID = {0}", m_iTaskID))
        If Not String.IsNullOrEmpty(MyBase.SortString) Then
            str.AppendFormat(" order by {0}", MyBase.SortString)
        End If
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(str.ToString)
        Else
            sqlCmd = New Odbc.OdbcCommand(str.ToString)

        End If
        sqlCmd.CommandType = CommandType.Text
        Return RunCommandDataSet(sqlCmd)
    End Function

    Public Function GetFileNameWithTask(ByVal sFileName As String, ByVal iTaskID As Integer) As DataSet
        'get the file with the given name for the given task
        Dim sqlCmd As Object
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            ' The file name goes in as a parameter. VistaDB binds by the @file_name name; ODBC
            ' binds the ? by position, so the name there is only a label. Nothing is sent as an
            ' empty string.
            sqlCmd = New VistaDB.Provider.VistaDBCommand(String.Format("select * FROM Mascot_Daemon_Files WHERE task_UID = {0} AND file_name = @file_name", iTaskID))
            sqlCmd.Parameters.AddWithValue("@file_name", If(sFileName, ""))
        Else
            sqlCmd = New Odbc.OdbcCommand(String.Format("select * FROM Mascot_Daemon_Files WHERE task_UID = {0} AND file_name = ?", iTaskID))
            sqlCmd.Parameters.AddWithValue("file_name", If(sFileName, ""))

        End If
        sqlCmd.CommandType = CommandType.Text
        Return RunCommandDataSet(sqlCmd)
    End Function

    Public Function GetMaxFileNumber() As Integer
        Dim sqlCmd As Object
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand("SELECT MAX(file_number) AS maxUID FROM Mascot_Daemon_Files")
        Else
            sqlCmd = New Odbc.OdbcCommand("SELECT MAX(file_number) AS maxUID FROM Mascot_Daemon_Files")

        End If
        sqlCmd.CommandType = CommandType.Text
        Dim iNum = RunCommandScalar(sqlCmd)
        If IsDBNull(iNum) Then
            Return 0
        Else
            Return Convert.ToInt32(iNum)
        End If
    End Function

    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Files")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Files", "file_number")
    End Function

    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Throw New NotImplementedException("DaemonFileMethods.Delete")
    End Sub

    ''' <summary>
    ''' Removes every file row for the given task in one statement; the affected-row count is
    ''' discarded.
    ''' </summary>
    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        Dim sqlCmd As Object
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(String.Format("DELETE FROM Mascot_Daemon_Files WHERE Mascot_Daemon_Files.task_UID = {0}", iTaskID))
        Else
            sqlCmd = New Odbc.OdbcCommand(String.Format("DELETE FROM Mascot_Daemon_Files WHERE Mascot_Daemon_Files.task_UID = {0}", iTaskID))
        End If

        sqlCmd.CommandType = CommandType.Text
        MyBase.RunCommandNonQuery(sqlCmd)
    End Sub
End Class

Public Class DaemonHeartbeatMethods
    Inherits DaemonOdbcCommand

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub


    Public Function GetHeartbeats() As DataSet
        'get all heartbeats
        Dim sqlCmd As Object
        Dim str As New StringBuilder("select * FROM Mascot_Daemon_Heartbeat")
        If Not String.IsNullOrEmpty(MyBase.SortString) Then
            str.AppendFormat(" order by {0}", MyBase.SortString)
        End If
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(str.ToString)
        Else
            sqlCmd = New Odbc.OdbcCommand(str.ToString)

        End If
        sqlCmd.CommandType = CommandType.Text
        Return RunCommandDataSet(sqlCmd)
    End Function

    Public Function GetMaxHeartbeatNumber() As Integer
        Dim sqlCmd As Object
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand("SELECT MAX(row_number) AS maxRow FROM Mascot_Daemon_Heartbeat")
        Else
            sqlCmd = New Odbc.OdbcCommand("SELECT MAX(row_number) AS maxRow FROM Mascot_Daemon_Heartbeat")

        End If
        sqlCmd.CommandType = CommandType.Text
        Dim iNum = RunCommandScalar(sqlCmd)
        If IsDBNull(iNum) Then
            Return 0
        Else
            Return Convert.ToInt32(iNum)
        End If
    End Function

    Public Function AddNew(ByVal record As DaemonDataRecord) As Integer
        ' Numbers the new row one past the current maximum, for example max 7 gives 8 and an empty
        ' table gives 1. row_number must already exist in the record, because the Field getter
        ' throws otherwise.
        Dim iNum = GetMaxHeartbeatNumber() + 1
        record.Field("row_number").Value = iNum
        Return MyBase.AddNew(record, "Mascot_Daemon_Heartbeat")
    End Function

    Public Function Update(ByVal record As DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Heartbeat", "row_number")
    End Function

    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Throw New NotImplementedException("DaemonHeartbeatMethods.Delete")
    End Sub


End Class

''' <summary>
''' Shared command plumbing: provider-specific execution helpers plus generic insert and update
''' builders driven by a record's fields.
''' </summary>
Public MustInherit Class DaemonOdbcCommand
    ''' <summary>
    ''' Each Run helper assigns command.Connection from this object before executing.
    ''' </summary>
    Protected m_conn As MascotDBConnection
    Private m_sSortStr As String = "" 'sort string for after order by in sql statement
    Private m_sClauseStr As String = "" 'clause string for after where in sql statement

    Public MustOverride Sub Delete(ByVal record As DaemonDataRecord)

    Public Sub New(ByRef conn As MascotDBConnection)
        m_conn = conn
    End Sub

    ''' <summary>
    ''' The data adapter's Fill opens the connection if it is closed and restores its earlier state
    ''' afterwards.
    ''' </summary>
    Public Function RunCommandDataSet(ByVal command As Odbc.OdbcCommand) As DataSet
        Dim ds As New DataSet
        command.Connection = m_conn.GetMascotDB
        Dim da As New Odbc.OdbcDataAdapter(command)
        da.Fill(ds)
        Return ds
    End Function

    Public Function RunCommandDataSet(ByVal command As VistaDB.Provider.VistaDBCommand) As DataSet
        Dim ds As New DataSet
        command.Connection = m_conn.GetMascotDB
        Dim da As New VistaDB.Provider.VistaDBDataAdapter(command)
        da.Fill(ds)
        Return ds
    End Function

    ''' <summary>
    ''' The parameter is untyped, so Connection and ExecuteScalar are late-bound and work with
    ''' either provider's command.
    ''' </summary>
    Public Function RunCommandScalar(ByVal command) As Object
        command.Connection = m_conn.GetMascotDB
        Return command.ExecuteScalar
    End Function

    Public Function RunCommandNonQuery(ByVal command) As Integer
        command.Connection = m_conn.GetMascotDB
        Return command.ExecuteNonQuery
    End Function

    ''' <summary>
    ''' Writes the column list and then the value list from the same FieldNames enumeration, so
    ''' names and values line up by position. The record needs at least one field, because the
    ''' trailing ", " is removed on the assumption that one was written. Returns the affected-row
    ''' count.
    ''' </summary>
    Public Overridable Function AddNew(ByVal record As DaemonDataRecord, ByVal sTable As String) As Integer
        Dim sCmdStr As New StringBuilder()
        sCmdStr.AppendFormat("insert into {0} (", sTable)

        'Add the field names
        Dim sName As String
        For Each sName In record.FieldNames
            sCmdStr.AppendFormat("{0}, ", sName)
        Next
        sCmdStr.Remove(sCmdStr.Length - 2, 2)
        sCmdStr.Append(") values (")

        'Add the values
        Dim sqlCmd As Object = Nothing
        For Each sName In record.FieldNames
            Dim sValue = record.Field(sName).ToDataBaseValue(m_conn)
            ' 4002 allows for the two outer quotes, so this triggers when the inner text exceeds
            ' 4000 characters. For example, a 4003-character literal has 4001 inner characters and
            ' becomes two pieces of 4000 and 1.
            If Len(sValue) > 4002 And m_conn.DbEngine = eDatabaseType.eOracle Then
                'The length is greater than 4000. Split it into a number of texts
                AppendOracleClobChunks(sCmdStr, sValue)
                sCmdStr.Append(", ")
            Else
                ' A leading quote marks a quoted literal, which gets the N prefix for national
                ' text on SQL Server 2005 and Oracle. Oracle dates start with TO_DATE, so they are
                ' left unprefixed.
                If (m_conn.DbEngine = eDatabaseType.eSqlServer2005 Or m_conn.DbEngine = eDatabaseType.eOracle) And Left(sValue, 1) = "'" Then
                    sCmdStr.AppendFormat("N{0}, ", sValue)
                Else
                    sCmdStr.AppendFormat("{0}, ", sValue)
                End If
            End If
        Next
        sCmdStr.Remove(sCmdStr.Length - 2, 2)
        sCmdStr.Append(")")

        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(sCmdStr.ToString)
        Else
            sqlCmd = New Odbc.OdbcCommand(sCmdStr.ToString)
        End If

        Return RunCommandNonQuery(sqlCmd)
    End Function

    ''' <summary>
    ''' Key columns are left out of the set list and become the where clause, joined by and. For
    ''' example, keys {"event_number"} give "update T set a = 1, b = 'x' where event_number = 5".
    ''' Dirty is cleared only after the command runs without throwing.
    ''' </summary>
    Public Function Update(ByVal record As DaemonDataRecord, ByVal sTable As String, ByVal ParamArray Keys() As String) As Integer
        Dim KeysList As New List(Of String)(Keys)
        Dim sCmdStr As New StringBuilder()
        sCmdStr.AppendFormat("update {0} set ", sTable)

        'Add the values
        For Each sName In record.FieldNames
            If Not KeysList.Contains(sName) Then
                Dim sValue = record.Field(sName).ToDataBaseValue(m_conn)
                If Len(sValue) > 4002 And m_conn.DbEngine = eDatabaseType.eOracle Then
                    'The length is greater than 4000. Split it into a number of texts
                    sCmdStr.AppendFormat("{0} = ", sName)
                    AppendOracleClobChunks(sCmdStr, sValue)
                    sCmdStr.Append(", ")
                Else
                    If (m_conn.DbEngine = eDatabaseType.eSqlServer2005 Or m_conn.DbEngine = eDatabaseType.eOracle) And Left(sValue, 1) = "'" Then
                        sCmdStr.AppendFormat("{0} = N{1}, ", sName, sValue)
                    Else
                        sCmdStr.AppendFormat("{0} = {1}, ", sName, sValue)
                    End If
                End If
            End If
        Next
        ' Trims the trailing ", "; at least one non-key field is needed for a valid set list.
        sCmdStr.Remove(sCmdStr.Length - 2, 2)

        sCmdStr.Append(" where ")
        For Each sKey In KeysList
            ' Each key must be present in the record, because the Field getter throws for absent
            ' names.
            sCmdStr.AppendFormat("{0} = {1} and ", sKey, record.Field(sKey).ToDataBaseValue(m_conn))
        Next
        ' 5 is the length of the trailing " and ".
        sCmdStr.Remove(sCmdStr.Length - 5, 5)

        Dim sqlCmd
        If m_conn.DbEngine = eDatabaseType.eVistaDB Then
            sqlCmd = New VistaDB.Provider.VistaDBCommand(sCmdStr.ToString)
        Else
            sqlCmd = New Odbc.OdbcCommand(sCmdStr.ToString)
        End If

        Dim iNum = RunCommandNonQuery(sqlCmd)
        record.Dirty = False
        Return iNum
    End Function

    'Appends a quoted string literal as to_nclob pieces of at most 4000 characters,
    'never splitting an escaped quote or backslash pair between two pieces
    Private Sub AppendOracleClobChunks(ByVal sb As StringBuilder, ByVal sLiteral As String)
        ' Strips the outer quotes that ToDataBaseValue added; each piece is re-quoted on its own
        ' below.
        Dim sInner As String = sLiteral.Substring(1, sLiteral.Length - 2)
        Dim iStart As Integer = 0
        While iStart < sInner.Length
            Dim iEnd As Integer = iStart
            While iEnd < sInner.Length
                Dim iTokenLen As Integer = 1
                Dim c As Char = sInner(iEnd)
                ' Treats an escaped pair ('' or \\ when backslashes are escaped) as one
                ' two-character token, so a piece never ends between the two halves of an escape.
                ' The bounds check lets a final single character count as one.
                If (c = "'"c OrElse (c = "\"c AndAlso m_conn.EscapeBackSlashes)) AndAlso iEnd + 1 < sInner.Length Then
                    iTokenLen = 2
                End If
                ' Ends the piece before it would exceed 4000 characters. For example, with 3999
                ' characters used and a '' token next, 4001 > 4000, so the pair starts the next
                ' piece.
                If iEnd + iTokenLen - iStart > 4000 Then Exit While
                iEnd += iTokenLen
            End While
            ' Each piece becomes its own quoted to_nclob call, and the pieces are joined with
            ' Oracle's || operator.
            sb.AppendFormat("to_nclob('{0}') || ", sInner.Substring(iStart, iEnd - iStart))
            iStart = iEnd
        End While
        ' Drops the trailing " || " (four characters) left after the last piece.
        sb.Remove(sb.Length - 4, 4)
    End Sub

    ''' <summary>
    ''' Text placed verbatim after order by in the subclasses' select statements.
    ''' </summary>
    Public Property SortString() As String
        Get
            Return m_sSortStr
        End Get
        Set(ByVal value As String)
            m_sSortStr = value
        End Set
    End Property

    Public Property ClauseString() As String
        Get
            Return m_sClauseStr
        End Get
        Set(ByVal value As String)
            m_sClauseStr = value
        End Set
    End Property

End Class
