Imports System.Text
Imports VistaDB.Provider
Imports System.Data.Odbc

''' <summary>
''' Reads and changes rows of Mascot_Daemon_Results; a result is keyed by result_number and linked
''' to its task by task_UID.
''' </summary>
Public Class DaemonResultMethods
    Inherits DaemonOdbcCommand

    ''' <summary>
    ''' Instantiate a new object for accessing results
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub

    ''' <summary>
    ''' get all rows in the Mascot_Daemon_Results table
    ''' </summary>
    ''' <returns>All Mascot_Daemon_Results values</returns>
    ''' <remarks>Not suitable for large tables</remarks>
    Public Function GetResults() As DataSet
        Dim cmd As Object
        Dim sbSQL As System.Text.StringBuilder = New System.Text.StringBuilder("select * FROM Mascot_Daemon_Results")

        'If we have a "where" clause then append it.
        If Not String.IsNullOrEmpty(ClauseString) Then
            ' ClauseString and SortString go into the SQL text unchanged, so both must use syntax
            ' and column names valid on either engine; the where part is always placed before
            ' order by.
            sbSQL.AppendFormat(" where {0}", ClauseString)
        End If

        'If we have a sort order clause then append it
        If Not String.IsNullOrEmpty(SortString) Then
            sbSQL.AppendFormat(" order by {0}", SortString)
        End If

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(sbSQL.ToString)
        Else
            cmd = New OdbcCommand(sbSQL.ToString)
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function


    Public Function GetResultNumber(ByVal iResultNumber As Integer) As DataSet
        Dim cmd As Object

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            ' result_number is an Integer, so it is formatted straight into the SQL text instead
            ' of being bound as a parameter.
            cmd = New VistaDBCommand(String.Format("select * from Mascot_Daemon_Results where result_number = {0}", iResultNumber))
        Else
            cmd = New OdbcCommand(String.Format("select * from Mascot_Daemon_Results where result_number = {0}", iResultNumber))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    ''' <summary>
    ''' Returns the highest result_number in use, for example 7 when rows 3 and 7 exist.
    ''' </summary>
    Public Function GetMaxResultNumber() As Integer
        Dim iMaxID As Object
        Dim cmd As Object

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand("SELECT MAX(result_number) AS maxUID FROM Mascot_Daemon_Results")
        Else
            cmd = New OdbcCommand("SELECT MAX(result_number) AS maxUID FROM Mascot_Daemon_Results")
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        iMaxID = RunCommandScalar(cmd)

        ' MAX over an empty table returns NULL, so an empty table gives 0 here.
        If IsDBNull(iMaxID) Then
            Return 0
        Else
            Return Convert.ToInt32(iMaxID)
        End If
    End Function

    Public Function GetResultsForTask(ByVal iTaskID As Integer) As DataSet
        Dim cmd As Object
        ' The task ID is formatted into the text first, so any sort order is appended after the
        ' WHERE clause.
        Dim sbSQL As System.Text.StringBuilder = New System.Text.StringBuilder(String.Format("select * FROM Mascot_Daemon_Results WHERE task_UID = {0}", iTaskID))

        'If we have a sort order clause then append it
        If Not String.IsNullOrEmpty(SortString) Then
            sbSQL.AppendFormat(" order by {0}", SortString)
        End If

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(sbSQL.ToString)
        Else
            cmd = New OdbcCommand(sbSQL.ToString)
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    ''' <summary>
    ''' Add a new result table entry
    ''' </summary>
    ''' <param name="record">Param list for a new result entry</param>
    ''' <returns>New result's result_number</returns>
    ''' <remarks></remarks>
    Public Overloads Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Results")
    End Function

    ''' <summary>
    ''' Update result table entry
    ''' </summary>
    ''' <param name="record">The record holding the new values</param>
    ''' <returns>number of rows affected</returns>
    ''' <remarks></remarks>
    Public Overloads Function Update(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        Return MyBase.Update(record, "Mascot_Daemon_Results", New String() {"result_number"})
    End Function

    ''' <summary>
    ''' delete a result
    ''' </summary>
    ''' <param name="record">Record that is to be deleted</param>
    ''' <remarks></remarks>
    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim sData As Object
        Dim iResultNumber As Integer

        'We require the result_number column.
        sData = record("result_number").Value
        ' Only a missing value is rejected here; Convert.ToInt32 throws on DBNull or non-numeric
        ' data before any delete runs.
        If sData Is Nothing Then
            Throw New ApplicationException("Result record not found when deleting")
        Else
            iResultNumber = Convert.ToInt32(sData)
        End If

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE result_number = {0}", iResultNumber))
        Else
            cmd = New OdbcCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE result_number = {0}", iResultNumber))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        RunCommandNonQuery(cmd)
    End Sub

    ''' <summary>
    ''' Removes every result of one task in one statement; a task with no results simply affects
    ''' zero rows.
    ''' </summary>
    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        Dim cmd As Object
        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE Mascot_Daemon_Results.task_UID = {0}", iTaskID))
        Else
            cmd = New OdbcCommand(String.Format("DELETE FROM Mascot_Daemon_Results WHERE Mascot_Daemon_Results.task_UID = {0}", iTaskID))
        End If

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        RunCommandNonQuery(cmd)
    End Sub
End Class
