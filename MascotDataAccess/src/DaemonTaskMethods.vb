Imports System.Data.Odbc
Imports System.Text.RegularExpressions
Imports VistaDB.Provider

''' <summary>
''' Reads and changes rows of Mascot_Daemon_Tasks, keyed by task_UID, and counts a task's rows in
''' Mascot_Daemon_Files.
''' </summary>
Public Class DaemonTaskMethods
    Inherits DaemonOdbcCommand

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub

    ''' <summary>
    ''' Writes every column of every row to the trace listeners, one "name = value" line each, with
    ''' a line of '=' signs after each row.
    ''' </summary>
    Private Sub DisplayData(ByVal table As DataTable)
        For Each row As DataRow In table.Rows
            For Each col As DataColumn In table.Columns
                System.Diagnostics.Trace.WriteLine(String.Format("{0} = {1}", col.ColumnName, row(col)))
            Next
            System.Diagnostics.Trace.WriteLine("============================")
        Next
    End Sub

    ''' <summary>
    ''' get all rows in the Mascot_Daemon_Tasks table
    ''' </summary>
    ''' <returns>All Mascot_Daemon_Tasks values</returns>
    ''' <remarks>Not suitable for large tables</remarks>
    Public Function GetTasks() As DataSet
        Dim cmd As Object
        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            ' Sorted by task_UID so tasks come back in ascending ID order.
            cmd = New VistaDBCommand("select * from Mascot_Daemon_Tasks order by task_UID ASC")
        Else
            cmd = New OdbcCommand("select * from Mascot_Daemon_Tasks order by task_UID ASC")
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    Public Function GetTask(ByVal iTaskID As Integer) As DataSet
        Dim cmd As Object
        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(String.Format("select * from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
        Else
            cmd = New OdbcCommand(String.Format("select * from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    Public Function GetFileCountForTask(ByVal iTaskID As Integer) As Integer
        Dim cmd As Object
        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(String.Format("SELECT COUNT(*) AS fileCount FROM Mascot_Daemon_Files WHERE task_UID = {0}", iTaskID))
        Else
            cmd = New OdbcCommand(String.Format("SELECT COUNT(*) AS fileCount FROM Mascot_Daemon_Files WHERE task_UID = {0}", iTaskID))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        ' COUNT without GROUP BY always yields one row, so a task with no files gives 0, not NULL.
        Return Convert.ToInt32(RunCommandScalar(cmd))
    End Function

    Public Function GetMaxTaskNumber() As Integer
        Dim iMaxID As Object
        Dim cmd As Object

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand("SELECT MAX(task_uid) AS maxUID FROM Mascot_Daemon_Tasks")
        Else
            cmd = New OdbcCommand("SELECT MAX(task_uid) AS maxUID FROM Mascot_Daemon_Tasks")
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        iMaxID = RunCommandScalar(cmd)

        ' As for results, NULL from MAX on an empty table becomes 0.
        If IsDBNull(iMaxID) Then
            Return 0
        Else
            Return Convert.ToInt32(iMaxID)
        End If
    End Function

    Public Function GetRequestQueueTasks() As DataSet
        Dim cmd As Object
        Dim sSQL As String

        'We need to get all tasks of this machine with a pending action ('Run','Pause','Cancel','Resume')
        sSQL = "SELECT * FROM Mascot_Daemon_Tasks WHERE (action_request = 'Run' OR action_request = 'Pause' OR action_request = 'Cancel' OR action_request = 'Resume') AND computer_name = "

        ' Only tasks for this machine are returned; the name is bound by '@computer' on VistaDB
        ' and by position on ODBC.
        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(sSQL & "@computer")
        Else
            cmd = New OdbcCommand(sSQL & "?")
        End If
        cmd.Parameters.AddWithValue("@computer", System.Environment.MachineName)

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    Public Function GetAllDistinctValues(ByVal sFieldName As String) As DataSet
        Dim cmd As Object
        Dim sSQL As String

        'Only a plain column name may be used here
        If Not Regex.IsMatch(If(sFieldName, String.Empty), "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid field name", "sFieldName")
        End If

        ' A column name cannot be passed as a parameter, so it is joined into the text after the
        ' pattern check; it must also name a real column of Mascot_Daemon_Tasks. IS NOT NULL
        ' leaves one row per distinct non-null value.
        sSQL = "SELECT DISTINCT " & sFieldName & " FROM Mascot_Daemon_Tasks WHERE " & sFieldName & " IS NOT NULL"

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(sSQL)
        Else
            cmd = New OdbcCommand(sSQL)
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    ''' <summary>
    ''' Add a new task table entry
    ''' </summary>
    ''' <param name="record">Param list for a new task entry</param>
    ''' <returns>New task's task_UID</returns>
    ''' <remarks></remarks>
    Public Overloads Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Tasks")
    End Function

    ''' <summary>
    ''' Update task table entry
    ''' </summary>
    ''' <param name="record">The record holding the new values</param>
    ''' <returns>number of rows affected</returns>
    ''' <remarks></remarks>
    Public Overloads Function Update(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        ' task_UID is the key column, so the record must carry the ID of the task being changed.
        Return MyBase.Update(record, "Mascot_Daemon_Tasks", New String() {"task_UID"})
    End Function

    ''' <summary>
    ''' delete a task
    ''' </summary>
    ''' <param name="record">Record that is to be deleted</param>
    ''' <remarks></remarks>
    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim sData As Object
        Dim iTaskID As Integer

        'We require the task_UID column.
        sData = record("task_UID").Value
        ' Only a missing value is rejected here; Convert.ToInt32 throws on DBNull or non-numeric
        ' data before any delete runs.
        If sData Is Nothing Then
            Throw New ApplicationException("Task not found when deleting")
        Else
            iTaskID = Convert.ToInt32(sData)
        End If

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            ' This statement names only Mascot_Daemon_Tasks; the task's results are deleted
            ' through DeleteForTaskID.
            cmd = New VistaDBCommand(String.Format("delete from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
        Else
            cmd = New OdbcCommand(String.Format("delete from Mascot_Daemon_Tasks where task_uid = {0}", iTaskID))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        RunCommandNonQuery(cmd)
    End Sub
End Class
