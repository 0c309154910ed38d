Imports System.Text
Imports VistaDB.Provider
Imports System.Data.Odbc

''' <summary>
''' Reads and changes rows of Mascot_Daemon_Parameters, where a parameter set is identified by its
''' parameter_set_label.
''' </summary>
Public Class DaemonParamsMethods
    Inherits DaemonOdbcCommand
    ''' <summary>
    ''' Instantiate a new object for accessing parameter sets
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New(conn)
    End Sub

    Public Function GetParameters() As DataSet
        ' Declared as Object so VistaDB and ODBC commands share the late-bound calls below, which
        ' needs Option Strict off.
        Dim cmd As Object
        Dim sbSQL As System.Text.StringBuilder = New System.Text.StringBuilder("select * FROM Mascot_Daemon_Parameters")

        'If we have a sort order clause then append it
        If Not String.IsNullOrEmpty(SortString) Then
            ' SortString is placed into the SQL text as given, so it must be an order-by list
            ' valid on the engine in use.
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
    ''' Delete a param set.
    ''' </summary>
    ''' <param name="record"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Delete(ByVal record As DaemonDataRecord)
        Dim cmd As Object
        Dim sData As Object
        Dim sLabel As String

        'We require the parameter_set_label column.
        sData = record("parameter_set_label").Value
        ' Only a missing value is rejected here; any other value is turned into text and used as
        ' the label to match.
        If sData Is Nothing Then
            Throw New ApplicationException("Parameter set not found")
        Else
            sLabel = sData.ToString
        End If

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand("delete from Mascot_Daemon_Parameters where parameter_set_label = @label")
        Else
            ' ODBC parameters are positional, so the '?' is filled by the order of Parameters and
            ' the name '@label' is ignored; VistaDB binds by that name.
            cmd = New OdbcCommand("delete from Mascot_Daemon_Parameters where parameter_set_label = ?")
        End If
        cmd.Parameters.AddWithValue("@label", sLabel)

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        RunCommandNonQuery(cmd)
    End Sub

    ''' <summary>
    ''' Add a new Parameter set
    ''' </summary>
    ''' <param name="record">The new values</param>
    ''' <returns>The UID of the newly created row</returns>
    ''' <remarks></remarks>
    Public Overloads Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        Return MyBase.AddNew(record, "Mascot_Daemon_Parameters")
    End Function

    ''' <summary>
    ''' Get param set for the label given
    ''' </summary>
    ''' <param name="sLabel">Label for parameter set</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetParameter(ByVal sLabel As String) As DataSet
        Dim cmd As Object

        If m_conn.DbEngine = MascotDBConnection.eDBEngine.VistaDB Then
            cmd = New VistaDBCommand("select * from Mascot_Daemon_Parameters where parameter_set_label = @label")
        Else
            cmd = New OdbcCommand("select * from Mascot_Daemon_Parameters where parameter_set_label = ?")
        End If
        ' A Nothing label is looked up as an empty string.
        cmd.Parameters.AddWithValue("@label", If(sLabel, String.Empty))

        'Set the type of command we are running.
        cmd.CommandType = CommandType.Text

        Return RunCommandDataSet(cmd)
    End Function

    ''' <summary>
    ''' Update a parameter set
    ''' </summary>
    ''' <param name="record">The record holding the new values</param>
    ''' <returns>number of rows affected</returns>
    ''' <remarks></remarks>
    Public Overloads Function Update(ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        ' parameter_set_label is the key column, so the record must carry the label of the row
        ' being changed.
        Return MyBase.Update(record, "Mascot_Daemon_Parameters", New String() {"parameter_set_label"})
    End Function
End Class
