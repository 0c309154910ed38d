Imports MascotDataAccess

''' <summary>
''' In-memory list of event rows, filled by Reload and written back by Update.
''' </summary>
Public Class DaemonEventTable
    Inherits System.Collections.Generic.List(Of DaemonEventRow)
    Implements IDaemonDataSource
    ''' <summary>
    ''' All database work goes through this DaemonEventMethods object, built once from the
    ''' connection; the list itself only caches rows.
    ''' </summary>
    Private m_Events As MascotDataAccess.DaemonEventMethods = Nothing
    Private Const m_ksSource As String = "Mascot_Daemon_Events"

    ''' <summary>
    ''' conn is passed on to DaemonEventMethods; the table keeps no reference of its own.
    ''' </summary>
    Public Sub New(ByRef conn As MascotDBConnection)
        m_Events = New DaemonEventMethods(conn)
    End Sub

    ''' <summary>
    ''' AddRow is the only place Reload appends to the list, so each loaded row arrives with Dirty
    ''' already False.
    ''' </summary>
    Private Function AddRow(ByVal dr As DataRow) As DaemonEventRow
        AddRow = MyClass.CreateDaemonEvent(dr)
        MyBase.Add(AddRow)
    End Function

    Private Function CreateDaemonEvent(ByVal dr As DataRow) As DaemonEventRow
        CreateDaemonEvent = New DaemonEventRow

        With CreateDaemonEvent
            ' Each DBHelper call turns the raw DataRow item into the typed value the setter
            ' expects; the column names here must match the keys the row's setters register.
            .event_number = DBHelper.GetFieldInteger(dr.Item("event_number"))
            .user_name = DBHelper.GetFieldString(dr.Item("user_name"))
            .computer_name = DBHelper.GetFieldString(dr.Item("computer_name"))
            .event_type = DBHelper.GetFieldString(dr.Item("event_type"))
            .date_time = DBHelper.GetFieldDate(dr.Item("date_time"))
            .task_number = DBHelper.GetFieldInteger(dr.Item("task_number"))
            .task_label = DBHelper.GetFieldString(dr.Item("task_label"))
            .data_file = DBHelper.GetFieldString(dr.Item("data_file"))
            .message = DBHelper.GetFieldString(dr.Item("message"))
        End With

        ' Must follow the setters, which mark the row dirty.
        CreateDaemonEvent.Dirty = False

    End Function

#Region " Interface: IDaemonDataSource "

    Public ReadOnly Property Dirty() As Boolean Implements IDaemonDataSource.Dirty
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property Source() As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        Dim rows As DataSet
        Dim row As DataRow

        ' Clearing first means a second Reload replaces the cached rows instead of adding
        ' duplicates; the return value is the number of rows now held.
        Me.Clear()
        rows = m_Events.GetEvents()

        ' Only the first table of the returned DataSet is read.
        For Each row In rows.Tables(0).Rows
            Me.AddRow(row)
        Next
        Return MyBase.Count

    End Function

    Public Sub Update() Implements IDaemonDataSource.Update
        Dim row As DaemonEventRow

        ' Only rows whose Dirty flag is set are written, one Update call per row, so freshly
        ' loaded rows cost nothing until a setter touches them.
        For Each row In Me
            If row.Dirty Then
                m_Events.Update(row)
            End If
        Next

    End Sub

    ''' <summary>
    ''' This overload writes the given record directly, whether or not it is dirty or held in this
    ''' list.
    ''' </summary>
    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_Events.Update(record)
    End Sub

    ''' <summary>
    ''' The record gets the next event number (the table's maximum plus one) and is inserted; it is
    ''' not appended to this list.
    ''' </summary>
    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) _
    As Integer Implements IDaemonDataSource.AddNew
        ' Example: if the highest stored event_number is 41, the record is given 42, inserted, and
        ' 42 is returned.
        Dim iNextKey As Integer = m_Events.GetMaxEventNumber() + 1
        ' DirectCast throws InvalidCastException unless record is a DaemonEventRow.
        DirectCast(record, DaemonEventRow).event_number = iNextKey
        m_Events.AddNew(record)
        AddNew = iNextKey

    End Function

    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_Events.Delete(record)
    End Sub

    ''' <summary>
    ''' Sort and clause text are stored on m_Events rather than here; these properties only pass
    ''' them through.
    ''' </summary>
    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_Events.SortString
        End Get
        Set(ByVal Value As String)
            m_Events.SortString = Value
        End Set

    End Property

    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_Events.ClauseString
        End Get
        Set(ByVal Value As String)
            m_Events.ClauseString = Value
        End Set

    End Property

#End Region
End Class
