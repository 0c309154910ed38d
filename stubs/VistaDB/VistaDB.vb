' Stand-in for the VistaDB embedded database engine (namespaces VistaDB, VistaDB.DDA and VistaDB.Provider):
' the connection, command, parameter and data adapter members the program calls, handing every statement on
' to SQLite through Mono.Data.Sqlite. It translates only what the program sends that SQLite lacks:
' "select top N ..." becomes "select ... limit N", 'yyyy/MM/dd HH:mm:ss' literals are stored as
' 'yyyy-MM-dd HH:mm:ss' so that they read back as DateTime, and a missing table is reported as
' "Table does not exist". The data source file is created on first open.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace VistaDB
    ''' <summary>An error raised by the engine, with the engine's own message text.</summary>
    Public Class VistaDBException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class
End Namespace

Namespace VistaDB.DDA
    ''' <summary>The program only imports this namespace; it uses none of its members.</summary>
    Public NotInheritable Class DDANamespace
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace VistaDB.Provider

    Public Class VistaDBConnection
        Inherits DbConnection
        Private m_sConnectionString As String = ""
        Friend ReadOnly Inner As New SqliteConnection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>"data source='path'"; handed on to SQLite with a busy timeout, as the engine and the GUI share the file.</summary>
        Public Overrides Property ConnectionString As String
            Get
                Return m_sConnectionString
            End Get
            Set(ByVal value As String)
                m_sConnectionString = value
                Dim b As New DbConnectionStringBuilder() With {.ConnectionString = value}
                ' Only the data source key is carried over to SQLite; any other key the engine
                ' would read from its connection string, such as an open mode or a password, is
                ' dropped here, and the 30-second busy timeout is fixed whatever the caller asks.
                Dim s As New DbConnectionStringBuilder()
                s("Data Source") = b("data source")
                s("Default Timeout") = 30
                Inner.ConnectionString = s.ConnectionString
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Function GetSchema() As DataTable
            Return Inner.GetSchema()
        End Function

        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            Return Inner.GetSchema(collectionName)
        End Function

        Public Overrides Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable
            Return Inner.GetSchema(collectionName, restrictionValues)
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            ' This hands back SQLite's own transaction rather than the engine's
            ' VistaDBTransaction, so code that casts the result to the engine's transaction type
            ' fails under this stub.
            Return Inner.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New VistaDBCommand() With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class VistaDBParameter
        Friend ReadOnly Inner As SqliteParameter

        Public Sub New(ByVal parameterName As String, ByVal value As Object)
            Inner = New SqliteParameter(parameterName, value)
        End Sub

        Public Property ParameterName As String
            Get
                Return Inner.ParameterName
            End Get
            Set(ByVal value As String)
                Inner.ParameterName = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return Inner.Value
            End Get
            Set(ByVal value As Object)
                Inner.Value = value
            End Set
        End Property
    End Class

    ''' <summary>Parameters are bound by their @name.</summary>
    Public Class VistaDBParameterCollection
        Private ReadOnly m_inner As SqliteParameterCollection

        Friend Sub New(ByVal inner As SqliteParameterCollection)
            m_inner = inner
        End Sub

        Public Function Add(ByVal parameter As VistaDBParameter) As VistaDBParameter
            m_inner.Add(parameter.Inner)
            Return parameter
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As VistaDBParameter
            Return Add(New VistaDBParameter(parameterName, value))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_inner.Count
            End Get
        End Property

        Public Sub Clear()
            m_inner.Clear()
        End Sub
    End Class

    Public Class VistaDBCommand
        Inherits DbCommand
        Private ReadOnly m_cmd As New SqliteCommand()
        Private m_conn As VistaDBConnection
        Private m_sCommandText As String = ""
        Private ReadOnly m_params As VistaDBParameterCollection

        Private Shared ReadOnly s_top As New Regex("^\s*select\s+(distinct\s+)?top\s+(\d+)\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly s_date As New Regex("(?<!')'(\d{4})/(\d{2})/(\d{2})( \d{2}:\d{2}:\d{2})?'(?!')")

        Public Sub New()
            m_params = New VistaDBParameterCollection(m_cmd.Parameters)
        End Sub

        Public Sub New(ByVal commandText As String)
            Me.New()
            m_sCommandText = commandText
        End Sub

        ''' <summary>The SQL in SQLite's dialect.</summary>
        Friend Shared Function Translate(ByVal sql As String) As String
            ' Only a "top" right after the leading select of the whole statement is rewritten:
            ' "select top 5 name from t;" becomes "select name from t limit 5". A top in a
            ' subquery, or after a leading comment, reaches SQLite unchanged and fails, though the
            ' engine accepts it.
            Dim m As Match = s_top.Match(sql)
            If m.Success Then sql = String.Format("select {0}{1} limit {2}", m.Groups(1).Value, m.Groups(3).Value, m.Groups(2).Value)
            Return s_date.Replace(sql, "'$1-$2-$3$4'")
        End Function

        Public Overrides Property CommandText As String
            Get
                Return m_sCommandText
            End Get
            Set(ByVal value As String)
                m_sCommandText = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return m_cmd.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                m_cmd.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return m_cmd.CommandType
            End Get
            Set(ByVal value As CommandType)
                m_cmd.CommandType = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean
            Get
                Return m_cmd.DesignTimeVisible
            End Get
            Set(ByVal value As Boolean)
                m_cmd.DesignTimeVisible = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return m_cmd.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                m_cmd.UpdatedRowSource = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return m_conn
            End Get
            Set(ByVal value As DbConnection)
                m_conn = CType(value, VistaDBConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return m_cmd.Transaction
            End Get
            Set(ByVal value As DbTransaction)
                m_cmd.Transaction = CType(value, SqliteTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As VistaDBParameterCollection
            Get
                Return m_params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return m_cmd.Parameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return m_cmd.CreateParameter()
        End Function

        Public Overrides Sub Cancel()
            m_cmd.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            Ready()
            m_cmd.Prepare()
        End Sub

        Private Sub Ready()
            m_cmd.Connection = If(m_conn Is Nothing, Nothing, m_conn.Inner)
            m_cmd.CommandText = Translate(m_sCommandText)
        End Sub

        ''' <summary>SQLite's "no such table" in the engine's words.</summary>
        Private Shared Function EngineError(ByVal ex As SqliteException) As Exception
            Dim m As Match = Regex.Match(ex.Message, "no such table: (\S+)")
            If m.Success Then Return New Global.VistaDB.VistaDBException("Table does not exist: " & m.Groups(1).Value, ex)
            ' Any other SQLite failure keeps SQLite's message text, so callers see neither the
            ' engine's own wording nor its error numbers.
            Return New Global.VistaDB.VistaDBException(ex.Message, ex)
        End Function

        ''' <summary>
        ''' The rows are read at once and the statement finished, so a reader the caller leaves open
        ''' holds no lock on the file that the engine and the GUI share.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Ready()
            Dim table As New DataTable()
            Try
                Using rd As SqliteDataReader = m_cmd.ExecuteReader(behavior)
                    Dim schema As DataTable = rd.GetSchemaTable()
                    table.Load(rd)
                    For Each col As DataRow In schema.Rows
                        table.Columns(CStr(col("ColumnName"))).AllowDBNull = CBool(col("AllowDBNull"))
                    Next
                End Using
            Catch ex As SqliteException
                Throw EngineError(ex)
            End Try
            Return table.CreateDataReader()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Ready()
            Try
                Return m_cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw EngineError(ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Ready()
            Try
                Return m_cmd.ExecuteScalar()
            Catch ex As SqliteException
                Throw EngineError(ex)
            End Try
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_cmd.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Fill opens a closed connection for the fill and closes it again.</summary>
    Public Class VistaDBDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As VistaDBCommand)
            Me.SelectCommand = selectCommand
        End Sub
    End Class

End Namespace
