Imports MascotDataAccess

''' <summary>
''' Provides a generic list of DaemonResultRows, to pass to the UI
''' </summary>
''' <remarks></remarks>
Public Class DaemonResultTable
    Inherits List(Of DaemonResultRow)
    Implements IDaemonDataSource

    Private m_Results As DaemonResultMethods = Nothing
    Private Const m_ksSource As String = "Mascot_Daemon_Results"

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New()
        m_Results = New DaemonResultMethods(conn)
        ' This table is a member of the daemon "parent" data.
        ' It should always be filled with results relating to the current task
        ' Other results records should be left in the database
    End Sub

#Region " Row management "

    ''' <summary>
    ''' Replaces the list contents with the given task's rows and returns how many were loaded. A
    ''' task with no results leaves the list empty.
    ''' </summary>
    Public Function LoadResultsForTask(iTaskID As Integer) As Integer
        ' Get all of the rows for a given task and fill the table
        Clear()
        Dim result_table As DataSet = m_Results.GetResultsForTask(iTaskID)
        For Each dr As DataRow In result_table.Tables(0).Rows
            AddRow(dr)
        Next
        Return Count
    End Function

    Private Function AddRow(ByVal dr As DataRow) As DaemonResultRow
        Dim result As DaemonResultRow = CreateDaemonResult(dr)
        MyBase.Add(result)
        Return result
    End Function

    Private Function CreateDaemonResult(ByVal dr As DataRow) As DaemonResultRow
        Dim result As DaemonResultRow = New DaemonResultRow
        With result
            .result_number = DBHelper.GetFieldInteger(dr("result_number"))
            .task_UID = DBHelper.GetFieldInteger(dr("task_UID"))
            .accession = DBHelper.GetFieldString(dr("accession"))
            .hit_mass = DBHelper.GetFieldInteger(dr("hit_mass"))
            .hit_score = DBHelper.GetFieldInteger(dr("hit_score"))
            .title_text = DBHelper.GetFieldString(dr("title_text"))
            .seq_database = DBHelper.GetFieldString(dr("seq_database"))
            .input_data_file = DBHelper.GetFieldString(dr("input_data_file"))
            .result_url = DBHelper.GetFieldString(dr("result_url"))
            .submitted = DBHelper.GetFieldDate(dr("submitted"))
            .returned = DBHelper.GetFieldDate(dr("returned"))
            .result_comment = DBHelper.GetFieldString(dr("result_comment"))
            ' Bool as integer in parent store, as Bool in MMDS
            .auto_print = DBHelper.GetFieldBoolean(dr("auto_print"))
            .distiller_project = DBHelper.GetFieldString(dr("distiller_project"))
            .event_log_message = DBHelper.GetFieldString(dr("event_log_message"))
            .mascot_task_id = DBHelper.GetFieldString(dr("mascot_task_id"))
        End With
        ' Every setter sets Dirty, so each freshly loaded row would otherwise be flagged. Clearing
        ' it here keeps Update from writing back unchanged rows.
        result.Dirty = False
        Return result
    End Function

    Public Overloads Function GetResultNumber(iResultNumber As Integer) As DaemonResultRow
        ' Result numbers are unique and I can't see why I'd want to retrieve more than one at a time
        Dim result As DaemonResultRow = Nothing
        Dim result_table As DataSet = m_Results.GetResultNumber(iResultNumber)
        Select Case result_table.Tables(0).Rows.Count
            Case 0
            Case 1
                ' The row is built but not added to this list, so a lookup leaves the loaded set
                ' unchanged.
                result = CreateDaemonResult(result_table.Tables(0).Rows(0))
            Case Else
                ' More than one row for a result number is treated as an error rather than picking
                ' one.
                Throw New ApplicationException("Too many rows returned from GetResult")
        End Select
        Return result
    End Function

    Public Overloads Sub DeleteForTaskID(iTaskID As Integer)
        ' Remove the DB rows and the in-memory rows
        m_Results.DeleteForTaskID(iTaskID)
        Dim idx As Integer
        Dim result As DaemonResultRow = Nothing
        idx = 0
        While idx < Count
            result = Me(idx)
            ' Calling .Value throws InvalidOperationException for a row whose task_UID is unset,
            ' so every loaded row is expected to carry one.
            If result.task_UID.Value = iTaskID Then
                RemoveAt(idx)
                ' RemoveAt shifts every later row down one place, so stepping back makes the loop
                ' look at the same index again. For example, after removing index 2, the row that
                ' was at index 3 is checked next at index 2.
                idx -= 1
            End If
            idx += 1
        End While
    End Sub

#End Region

#Region " IDaemonDataSource "

    Public ReadOnly Property Dirty As Boolean Implements IDaemonDataSource.Dirty
        Get
            For Each p As DaemonResultRow In Me
                If p.Dirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property Source As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    ''' <summary>
    ''' Refresh data from data source, return number of rows retrieved
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        ' get all of the rows
        Clear()
        ' Unlike LoadResultsForTask, this loads every results row and replaces any task-only
        ' contents.
        Dim results_table As DataSet = m_Results.GetResults()
        For Each dr As DataRow In results_table.Tables(0).Rows
            AddRow(dr)
        Next
        Return Count
    End Function

    ''' <summary>
    ''' Updates database and resets Dirty flags
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each p As DaemonResultRow In Me
            If p.Dirty Then
                m_Results.Update(p)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Updates a single record in the database
    ''' </summary>
    Public Sub Update(record As DaemonDataRecord) Implements IDaemonDataSource.Update
        m_Results.Update(record)
    End Sub

    ''' <summary>
    ''' Add a new record to the database, throws an exception if failed
    ''' </summary>
    Public Function AddNew(record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        ' Standard IDS method to say "make up the Primary Key for this record using the
        ' next available value in the table" may not be correct for all cases
        Dim iNextKey As Integer = m_Results.GetMaxResultNumber() + 1
        ' Only a DaemonResultRow can be passed here; any other record type raises
        ' InvalidCastException. Setting result_number through its property also marks the record
        ' dirty.
        DirectCast(record, DaemonResultRow).result_number = iNextKey
        Dim iReturnKey As Integer = m_Results.AddNew(record)
        ' The key returned is whatever the insert reports, passed through unchanged.
        Return iReturnKey
    End Function

    ''' <summary>
    ''' Delete a record from the database
    ''' </summary>
    Public Sub Delete(record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_Results.Delete(record)
    End Sub

    ''' <summary>
    ''' Sort string exposed from DaemonOdbcCommand
    ''' </summary>
    Public Property SortString As String Implements IDaemonDataSource.SortString
        Get
            Return m_Results.SortString
        End Get
        Set(value As String)
            m_Results.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Clause string exposed from DaemonOdbcCommand
    ''' </summary>
    Public Property ClauseString As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_Results.ClauseString
        End Get
        Set(value As String)
            m_Results.ClauseString = value
        End Set
    End Property

#End Region

End Class
