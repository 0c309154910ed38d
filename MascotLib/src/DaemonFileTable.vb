' Keeps an in-memory list of daemon file rows and passes changes to the database through a
' DaemonFileMethods helper built from the connection and task ID. Reload clears the list and
' refills it from GetFiles, converting each DataRow with CreateDaemonFile so loaded rows start
' clean. The lookup functions scan that list, except GetFileNameWithTask, which queries the
' database directly. Update writes back only rows flagged Dirty, and AddNew assigns the next file
' number from a cached maximum before inserting.
Imports MascotDataAccess

Public Class DaemonFileTable
    Inherits System.Collections.Generic.List(Of DaemonFileRow)
    Implements IDaemonDataSource
    ''' <summary>
    ''' Database helper used by every load, update, insert and delete; created once in the
    ''' constructor.
    ''' </summary>
    Private m_FileSet As DaemonFileMethods = Nothing
    Private m_iTaskID As Integer = 0
    Private Const m_ksSource As String = "Mascot_Daemon_Files"
    ''' <summary>
    ''' Cached highest file number; 0 means unknown, so AddNew reads it from the database.
    ''' </summary>
    Private m_MaxFileNumber As Integer = 0

    Public Sub New(ByRef conn As MascotDBConnection, _
                   ByVal iTaskID As Integer)
        m_iTaskID = iTaskID
        m_FileSet = New DaemonFileMethods(conn, m_iTaskID)
     End Sub

    Public Sub New(ByRef conn As MascotDBConnection)
        MyClass.New(conn, -1)
    End Sub   

    ''' <summary>
    ''' Linear scan of the loaded list that returns the first row whose file_number matches, or
    ''' Nothing; a row with a null file_number makes .Value throw.
    ''' </summary>
    Public Function GetFileNumber(ByVal iFileNumber As Integer) As DaemonFileRow
        Dim row As DaemonFileRow

        GetFileNumber = Nothing
        For Each row In Me
            If row.file_number.Value = iFileNumber Then
                GetFileNumber = row
                Exit Function
            End If
        Next
    End Function
    Public Function GetFileName(ByVal sFileName As String) As DaemonFileRow
        Dim row As DaemonFileRow

        GetFileName = Nothing
        For Each row In Me
            If row.file_name = sFileName Then
                GetFileName = row
                Exit Function
            End If
        Next
    End Function
    
    ''' <summary>
    ''' Queries the database rather than the list, and the row it builds is not added to the list.
    ''' No match gives Nothing; more than one match throws ApplicationException.
    ''' </summary>
    Public Function GetFileNameWithTask(ByVal sFileName As String, ByVal iTaskID As Integer) As DaemonFileRow
        Dim rows As DataSet 
        GetFileNameWithTask = Nothing
        rows = m_FileSet.GetFileNameWithTask(sFileName, iTaskID)
        Select Case rows.Tables(0).Rows.Count
            Case 0
            Case 1
                GetFileNameWithTask = CreateDaemonFile(rows.Tables(0).Rows(0))
            Case Else
                Throw New ApplicationException("Too many rows returned from GetFileNameWithTask")
        End Select
    End Function
    Private Function AddRow(ByVal dr As DataRow) As DaemonFileRow
        AddRow = MyClass.CreateDaemonFile(dr)
        MyBase.Add(AddRow)
    End Function
 
    Private Function CreateDaemonFile(ByVal dr As DataRow) As DaemonFileRow
        CreateDaemonFile = New DaemonFileRow
        With CreateDaemonFile
            .file_number = DBHelper.GetFieldInteger(dr.Item("file_number"))
            .task_UID = DBHelper.GetFieldInteger(dr.Item("task_UID"))
            .file_name = DBHelper.GetFieldString(dr.Item("file_name"))
            .next_action = DBHelper.GetFieldDate(dr.Item("next_action"))
            .file_comment = DBHelper.GetFieldString(dr.Item("file_comment"))
            .file_size = DBHelper.GetFieldInteger(dr.Item("file_size"))
            .size_checked = DBHelper.GetFieldDate(dr.Item("size_checked"))
            .intermediate = DBHelper.GetFieldString(dr.Item("intermediate"))
            .sample_number = DBHelper.GetFieldInteger(dr.Item("sample_number"))
            .mascot_task_id = DBHelper.GetFieldString(dr.Item("mascot_task_id"))
            .peak_list = DBHelper.GetFieldString(dr.Item("peak_list"))
            .result_number = DBHelper.GetFieldInteger(dr.Item("result_number"))
        End With
        ' Clearing the flag after the fields are filled keeps a freshly loaded row from being
        ' written back by Update.
        CreateDaemonFile.Dirty = False
    End Function
    ' Remove all files for a given TaskID
    Public Sub DeleteForTaskID(ByVal iTaskID As Integer)
        ' Deletes in the database first, then drops matching rows from the list without reloading
        ' it.
        m_FileSet.DeleteForTaskID(iTaskID)
        Dim row As DaemonFileRow = Nothing
        Dim iRow As Integer = 0
        While iRow < Me.Count
            row = Me.Item(iRow)
            If row.task_UID.Value = iTaskID Then
                Me.RemoveAt(iRow)
                ' Stepping back after RemoveAt makes the next pass re-check this index, which now
                ' holds the following row; e.g. with task IDs 5,5,7 and iTaskID 5, index 0 is
                ' removed twice before 7 is reached.
                iRow -= 1
            End If
            iRow += 1
        End While
    End Sub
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

        ' Clearing first means the list holds only what GetFiles returns now; only the first table
        ' of the DataSet is read.
        Me.Clear()
        rows = m_FileSet.GetFiles()
        For Each row In rows.Tables(0).Rows
            Me.AddRow(row)
        Next
        Return MyBase.Count

    End Function

    Public Sub Update() Implements IDaemonDataSource.Update
        Dim row As DaemonFileRow

        For Each row In Me
            If row.Dirty Then
                m_FileSet.Update(row)
            End If
        Next

    End Sub

    Public Sub Update(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Update
        m_FileSet.Update(record)
    End Sub
    Public Function AddNew(ByVal record As MascotDataAccess.DaemonDataRecord) _
    As Integer Implements IDaemonDataSource.AddNew
        Dim iNewFileName As Integer
        
        ' Setting maxfilenumber to 0 to force real max value.
        If (m_MaxFileNumber = 0) Then
            m_MaxFileNumber = m_FileSet.GetMaxFileNumber()
        End If
        ' Example: if the database maximum is 41, the first call reads 41 and assigns 42, and a
        ' later call on the same table assigns 43 without querying. The DirectCast requires record
        ' to be a DaemonFileRow.
        iNewFileName = m_MaxFileNumber + 1
        DirectCast(record, DaemonFileRow).file_number = iNewFileName
        ' Resetting the cache before the insert means that if AddNew throws, the next call
        ' re-reads the maximum from the database rather than trusting the cache.
        m_MaxFileNumber = 0
        m_FileSet.AddNew(record)
        ' After addnew op, set maxrecord to new record value
        m_MaxFileNumber = iNewFileName
        ' Returns the assigned file number; the new row is not added to the in-memory list.
        AddNew = iNewFileName
    End Function

    Public Sub Delete(ByVal record As MascotDataAccess.DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_FileSet.Delete(record)
    End Sub

    Public Property SortString() As String Implements IDaemonDataSource.SortString
        Get
            Return m_FileSet.SortString
        End Get
        Set(ByVal Value As String)
            m_FileSet.SortString = Value
        End Set

    End Property

    Public Property ClauseString() As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_FileSet.ClauseString
        End Get
        Set(ByVal Value As String)
            m_FileSet.ClauseString = Value
        End Set

    End Property

#End Region
End Class
