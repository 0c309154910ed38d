Imports MascotDataAccess

''' <summary>
''' A newer method for returning the parameter sets in the database. Returns DatasourceRecord
''' objects with more strongly-typed data. Should be used in preference to MasParamSets column
''' </summary>
''' <remarks></remarks>
Public Class DaemonParamsTable
    Inherits List(Of DaemonParamsRow)
    Implements IDaemonDataSource

    ''' <summary>
    ''' All reads and writes go through this object; the list itself holds only the rows added by
    ''' Reload.
    ''' </summary>
    Private m_ParameterSet As DaemonParamsMethods = Nothing
    Private Const m_ksSource As String = "Mascot_Daemon_Parameters"

    Public Sub New(ByRef conn As MascotDBConnection)
        MyBase.New()
        m_ParameterSet = New DaemonParamsMethods(conn)
    End Sub

#Region " Get Parameters methods "

    Public Function GetParameterSetWithLabel(sLabel As String) As DaemonParamsRow
        ' Labels are unique and I can't see why I'd want to retrieve more than one at a time
        Dim params As DaemonParamsRow = Nothing
        Dim param_table As DataSet = m_ParameterSet.GetParameter(sLabel)
        Select Case param_table.Tables(0).Rows.Count
            ' No matching label returns Nothing rather than throwing.
            Case 0
            Case 1
                ' The row is built but not added to this list, so a lookup leaves the loaded set
                ' unchanged.
                params = CreateParameter(param_table.Tables(0).Rows(0))
            Case Else
                ' More than one row for a label is treated as an error rather than picking one.
                Throw New ApplicationException("Too many rows returned from GetParameterSetWithlabel")
        End Select
        Return params
    End Function

    Private Function AddRow(ByVal dr As DataRow) As DaemonParamsRow

        Dim param_set As DaemonParamsRow = CreateParameter(dr)
        MyBase.Add(param_set)
        Return param_set

    End Function

    Private Function CreateParameter(ByVal dr As DataRow) As DaemonParamsRow
        Dim param_set As DaemonParamsRow = New DaemonParamsRow
        With param_set
            .parameter_set_label = DBHelper.GetFieldString(dr("parameter_set_label"))
            .COM = DBHelper.GetFieldString(dr("COM"))
            .SEG = DBHelper.GetFieldSingle(dr("SEG"))
            .TOL = DBHelper.GetFieldSingle(dr("TOL"))
            .TOLU = DBHelper.GetFieldString(dr("TOLU"))
            .ITOL = DBHelper.GetFieldSingle(dr("ITOL"))
            .ITOLU = DBHelper.GetFieldString(dr("ITOLU"))
            .PFA = DBHelper.GetFieldInteger(dr("PFA"))
            .DB = DBHelper.GetFieldString(dr("DB"))
            .MODS = DBHelper.GetFieldString(dr("MODS"))
            .MASS = DBHelper.GetFieldString(dr("MASS"))
            .CLE = DBHelper.GetFieldString(dr("CLE"))
            .SEARCH = DBHelper.GetFieldString(dr("SEARCH"))
            .USERNAME = DBHelper.GetFieldString(dr("USERNAME"))
            .USEREMAIL = DBHelper.GetFieldString(dr("USEREMAIL"))
            .CHARGE = DBHelper.GetFieldString(dr("CHARGE"))
            .REPORT = DBHelper.GetFieldInteger(dr("REPORT"))
            .OVERVIEW = DBHelper.GetFieldString(dr("OVERVIEW"))
            .FORMAT = DBHelper.GetFieldString(dr("FORMAT"))
            .IT_MODS = DBHelper.GetFieldString(dr("IT_MODS"))
            .PRECURSOR = DBHelper.GetFieldSingle(dr("PRECURSOR"))
            .TAXONOMY = DBHelper.GetFieldString(dr("TAXONOMY"))
            .REPTYPE = DBHelper.GetFieldString(dr("REPTYPE"))
            .ICAT = DBHelper.GetFieldString(dr("ICAT"))
            .INSTRUMENT = DBHelper.GetFieldString(dr("INSTRUMENT"))
            .QUANTITATION = DBHelper.GetFieldString(dr("QUANTITATION"))
            ' Changes to put PEP_ISOTOPE_ERROR and DECOY into parameters
            .PEP_ISOTOPE_ERROR = DBHelper.GetFieldInteger(dr("PEP_ISOTOPE_ERROR"))
            .DECOY = DBHelper.GetFieldString(dr("DECOY"))
            .ERRORTOLERANT = DBHelper.GetFieldString(dr("ERRORTOLERANT"))
            .TARGET_FDR_PERCENT = DBHelper.GetFieldString(dr("TARGET_FDR_PERCENT"))
            .CROSSLINKING = DBHelper.GetFieldString(dr("CROSSLINKING"))
            .ET_CLASSIFICATIONS = DBHelper.GetFieldString(dr("ET_CLASSIFICATIONS"))
            .PERCOLATE = DBHelper.GetFieldString(dr("PERCOLATE"))
            .ML_ADAPTER_PARAM = DBHelper.GetFieldString(dr("ML_ADAPTER_PARAM"))
            .last_modified = DBHelper.GetFieldDate(dr("last_modified"))
            ' Only the view supplies msuser_name, msgroup_name and mascot_server. Reading a
            ' missing column from a DataRow throws, so rows from the base table skip these three
            ' fields.
            If dr.Table.Columns.Contains("msuser_name") Then
                ' only the view has this extra fields, also parameter_label is different
                .msm_user_name = DBHelper.GetFieldString(dr("msuser_name"))
                .msm_group_name = DBHelper.GetFieldString(dr("msgroup_name"))
                .mascot_server = DBHelper.GetFieldString(dr("mascot_server"))
            End If
        End With
        ' Assigning the fields above may mark the row dirty. Clearing the flag here keeps a
        ' freshly loaded row from being written back by Update.
        param_set.Dirty = False
        Return param_set
    End Function

#End Region

#Region " IDaemonDataSource methods "

    Public ReadOnly Property Source As String Implements IDaemonDataSource.Source
        Get
            Return m_ksSource
        End Get
    End Property

    ''' <summary>
    ''' Refresh data from data source, return number of rows retrieved
    ''' </summary>
    Public Function Reload() As Integer Implements IDaemonDataSource.Reload
        ' Clearing first makes Reload replace the list, so repeated calls never duplicate rows.
        Clear()
        Dim param_table As DataSet = m_ParameterSet.GetParameters()
        For Each dr As DataRow In param_table.Tables(0).Rows
            AddRow(dr)
        Next
        Return Count
    End Function

    ''' <summary>
    ''' Updates database and resets Dirty flags
    ''' </summary>
    Public Sub Update() Implements IDaemonDataSource.Update
        For Each p As DaemonParamsRow In Me
            ' Only dirty rows reach the database, so an unchanged list makes no calls.
            If p.Dirty Then
                m_ParameterSet.Update(p)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Updates a single record in the database
    ''' </summary>
    Public Sub Update(record As DaemonDataRecord) Implements IDaemonDataSource.Update
        m_ParameterSet.Update(record)
    End Sub

    ''' <summary>
    ''' Add a new record to the database, throws an exception if failed
    ''' </summary>
    Public Function AddNew(record As DaemonDataRecord) As Integer Implements IDaemonDataSource.AddNew
        m_ParameterSet.AddNew(record)
        ' This always returns 0, so any failure of the insert has to surface as an exception from
        ' AddNew.
        Return 0
    End Function

    ''' <summary>
    ''' Delete a record from the database
    ''' </summary>
    Public Sub Delete(record As DaemonDataRecord) Implements IDaemonDataSource.Delete
        m_ParameterSet.Delete(record)
    End Sub

    ''' <summary>
    ''' Flag set if records have been changed
    ''' </summary>
    Public ReadOnly Property Dirty As Boolean Implements IDaemonDataSource.Dirty
        Get
            ' An empty list reports not dirty.
            For Each p As DaemonParamsRow In Me
                If p.Dirty Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Sort string exposed from DaemonOdbcCommand
    ''' </summary>
    Public Property SortString As String Implements IDaemonDataSource.SortString
        Get
            ' The sort and clause strings are held by the methods object, not by this list.
            Return m_ParameterSet.SortString
        End Get
        Set(value As String)
            m_ParameterSet.SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Clause string exposed from DaemonOdbcCommand
    ''' </summary>
    Public Property ClauseString As String Implements IDaemonDataSource.ClauseString
        Get
            Return m_ParameterSet.ClauseString
        End Get
        Set(value As String)
            m_ParameterSet.ClauseString = value
        End Set
    End Property

#End Region

End Class
