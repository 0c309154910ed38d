' Loads heartbeat records into an in-memory list and passes edits, inserts and deletes to a
' DaemonHeartbeatMethods helper. Reload clears the list and rebuilds it from GetHeartbeats via
' CreateDaemonHeartbeat, which resets each new row's Dirty flag; Update then sends only rows
' changed since. Lookups by computer name scan the loaded list, so they find nothing until Reload
' has run.
Imports MascotDataAccess

Public Class DaemonHeartbeatTable
    Inherits System.Collections.Generic.List(Of DaemonHeartbeatRow)
    Implements IDaemonDataSource
    Private m_Heartbeats As MascotDataAccess.DaemonHeartbeatMethods = Nothing
    Private Const m_ksSource As String = "Mascot_Daemon_Heartbeat"

    Public Sub New(ByRef conn As MascotDBConnection)
        m_Heartbeats = New DaemonHeartbeatMethods(conn)
    End Sub

    ''' <summary>
    ''' Returns the first matching row or Nothing; a later row with the same name is never returned.
    ''' </summary>
    Public Function GetComputerName(ByVal sComputerName As String) As DaemonHeartbeatRow
        Dim row As DaemonHeartbeatRow

        GetComputerName = Nothing
        For Each row In Me
            If row.computer_name = sComputerName Then
                GetComputerName = row
                Exit Function
            End If
        Next
    End Function

    Private Function AddRow(ByVal dr As DataRow) As DaemonHeartbeatRow
        AddRow = MyClass.CreateDaemonHeartbeat(dr)
        MyBase.Add(AddRow)
    End Function

    Private Function CreateDaemonHeartbeat(ByVal dr As DataRow) As DaemonHeartbeatRow
        CreateDaemonHeartbeat = New DaemonHeartbeatRow

        With CreateDaemonHeartbeat
            .row_number = DBHelper.GetFieldInteger(dr.Item("row_number"))
            .computer_name = DBHelper.GetFieldString(dr.Item("computer_name"))
            .last_modified = DBHelper.GetFieldDate(dr.Item("last_modified"))
        End With

        ' The setters in DaemonHeartbeatRow each set Dirty to True, so it is cleared here or
        ' Update would rewrite every loaded row.
        CreateDaemonHeartbeat.Dirty = False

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

        Me.Clear()
        ' Only the first table of the returned DataSet is read.
        rows = m_Heartbeats.GetHeartbeats()

        For Each row In rows.Tables(0).Rows
            Me.AddRow(row)
        Next
        Return MyBase.Count

    End Function

    Public Sub Update() Implements IDaemonDataSource.Update
        Dim row As DaemonHeartbeatRow

        For Each row In Me
            ' Rows whose Dirty flag was cleared at load and not set since are skipped.
            If row.Dirty Then
                m_Heartbeats.Update(row)
            End If
        Next

    End Sub

    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_Heartbeats.Update(record)
    End Sub

    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) _
    As Integer Implements IDaemonDataSource.AddNew

        ' Unlike DaemonFileTable.AddNew, no key is assigned here; the return value is whatever the
        ' helper's AddNew reports, and the record is not added to the list.
        AddNew = m_Heartbeats.AddNew(record)

    End Function

    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete

        ' Removes only the database row; the record stays in the list until the next Reload.
        m_Heartbeats.Delete(record)

    End Sub

    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_Heartbeats.SortString
        End Get
        Set(ByVal Value As String)
            m_Heartbeats.SortString = Value
        End Set

    End Property

    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_Heartbeats.ClauseString
        End Get
        Set(ByVal Value As String)
            m_Heartbeats.ClauseString = Value
        End Set

    End Property

#End Region
End Class
