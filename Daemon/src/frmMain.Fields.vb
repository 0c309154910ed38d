' Holds the designer-side half of the main window: the constructor, the Dispose override, and the
' WithEvents fields for the status, event and task controls. The same class also has fields shared
' across its other partial files. Those fields are lookup lists for modifications, databases,
' modification classes and machine-learning adapters, plus counters and flags. Each collection is
' created with the form, so code elsewhere can use them without first checking for Nothing.
Option Strict Off
Option Explicit On

Imports matrix_science.mascot_daemon
Imports matrix_science.msparser
Imports ms_peak_processing
Imports ms_internal.ui
Imports ms_internal.log
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Net.Http
Imports System.Net.Http.Headers


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' The controls below stay Nothing until InitializeComponent runs, so nothing should touch them
    ''' before this call returns.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call; on the finalizer path it is False,
        ' and managed components are then left alone.
        If Disposing Then
            ' components can be Nothing when the form holds no designer components, so it is
            ' checked before Dispose is called.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' This base call runs whether Disposing is True or False, so the form's own resources are
        ' always released.
        MyBase.Dispose(Disposing)
    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses in the other partial files bind to these controls, and
    ''' assigning a new control to one of these fields moves those handlers to it.
    ''' </summary>
    Public WithEvents cmdStatusRefresh As System.Windows.Forms.Button
    Public WithEvents lvwStatus As System.Windows.Forms.ListView
    Public WithEvents cmdStatusCancel As System.Windows.Forms.Button
    Public WithEvents cmdStatusDelete As System.Windows.Forms.Button
    Public WithEvents cmdStatusClone As System.Windows.Forms.Button
    Public WithEvents cmdStatusResume As System.Windows.Forms.Button
    Public WithEvents cmdStatusPause As System.Windows.Forms.Button
    Public WithEvents tvwStatus As System.Windows.Forms.TreeView
    Public WithEvents _tabMain_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents lvwEvent As System.Windows.Forms.ListView
    Public WithEvents _tabMain_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents txtTaskLabel As System.Windows.Forms.TextBox
    Public WithEvents cmdTaskNew As System.Windows.Forms.Button
    Public WithEvents cmdTaskRun As System.Windows.Forms.Button
    Public WithEvents Frame_3 As System.Windows.Forms.GroupBox
    Public WithEvents cmdTaskParamAdd As System.Windows.Forms.Button
    Public WithEvents txtTaskParam As Daemon.PathLabel
    Public WithEvents Frame_4 As System.Windows.Forms.GroupBox
    Public WithEvents chkTaskMergeFiles As System.Windows.Forms.CheckBox
    Public WithEvents cmdTaskFolderAdd As System.Windows.Forms.Button
    Public WithEvents cmdTaskFileAdd As System.Windows.Forms.Button
    Public WithEvents cmdTaskFileDelete As System.Windows.Forms.Button
    Public WithEvents chkTaskNewOnly As System.Windows.Forms.CheckBox
    Public WithEvents cmdTaskBrowse As System.Windows.Forms.Button
    Public WithEvents txtTaskPath As System.Windows.Forms.TextBox
    Public WithEvents chkTaskSubDir As System.Windows.Forms.CheckBox
    Public WithEvents txtTaskWild As System.Windows.Forms.TextBox
    Public WithEvents lstTaskFiles As System.Windows.Forms.ListBox
    Public WithEvents Label_21 As System.Windows.Forms.Label
    Public WithEvents Label_23 As System.Windows.Forms.Label
    Public WithEvents Label_17 As System.Windows.Forms.Label
    Public WithEvents Label_20 As System.Windows.Forms.Label
    Public WithEvents Frame_5 As System.Windows.Forms.GroupBox
    Public WithEvents cboTaskSearchPriority As System.Windows.Forms.ComboBox
    Public WithEvents optTaskSched_follower As System.Windows.Forms.RadioButton
    Public WithEvents optTaskSched_now As System.Windows.Forms.RadioButton
    Public WithEvents optTaskSched_monitor As System.Windows.Forms.RadioButton
    Public WithEvents optTaskSched_timed As System.Windows.Forms.RadioButton
    Public WithEvents Label_24 As System.Windows.Forms.Label
    Public WithEvents Frame_6 As System.Windows.Forms.GroupBox
    Public WithEvents cboTaskFUNumber As System.Windows.Forms.ComboBox
    Public WithEvents cboTaskFUInterval As System.Windows.Forms.ComboBox
    Public WithEvents cboTaskFUTask As System.Windows.Forms.ComboBox
    Public WithEvents chkTaskFUDiscard As System.Windows.Forms.CheckBox
    Public WithEvents chkTaskFURepeat As System.Windows.Forms.CheckBox
    Public WithEvents chkTaskFUMove As System.Windows.Forms.CheckBox
    Public WithEvents cboTaskFU As System.Windows.Forms.ComboBox
    Public WithEvents txtTaskFUScore As System.Windows.Forms.TextBox
    Public WithEvents Frame_7 As System.Windows.Forms.GroupBox
#End Region 

    ''' <summary>
    ''' Being Shared, this is a single slot for the whole class rather than one per frmMain
    ''' instance.
    ''' </summary>
    Private Shared m_Me As frmMain

#Region "Fields"
    ''' <summary>
    ''' Field initializers run after MyBase.New and before InitializeComponent, so the splash form
    ''' exists before any control is created.
    ''' </summary>
    Private m_frmSplash As New frmSplash
    Private m_bLoadingListView As Boolean = False
#End Region

#Region "Form Code"
    ''' <summary>
    ''' An Integer rather than a Boolean, so it can hold values above one; it starts at zero.
    ''' </summary>
    Private m_iInStatusRefresh As Integer = 0
#End Region

#Region "Resume Code"
    ''' <summary>
    ''' SortedList keeps entries ordered by key using the default string comparer, and Add throws if
    ''' a key is already present.
    ''' </summary>
    Private m_allMods As SortedList(Of String, String) = New SortedList(Of String, String)
    ''' <summary>
    ''' Friend, so other types in the same assembly can read and change this list directly.
    ''' </summary>
    Friend m_allDB As SortedList(Of String, String) = New SortedList(Of String, String)
#End Region

#Region "Event Settings Code"
    ''' <summary>
    ''' Like m_allDB, this is Friend and is created empty, so callers get a list with zero entries
    ''' rather than Nothing.
    ''' </summary>
    Friend m_allModClasses As SortedList(Of String, String) = New SortedList(Of String, String)
    Friend m_selectedETModClasses As List(Of String) = New List(Of String)
#End Region

    ''' <summary>
    ''' Starts as an empty list, so loops over it simply do nothing until adapters are added.
    ''' </summary>
    Private m_allMLAdapters As List(Of MachineLearningAdapter) = New List(Of MachineLearningAdapter)
End Class
