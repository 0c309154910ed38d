' Declares part of the main Windows Forms window: the controls laid out by the form designer (file
' dialogs, context menus, buttons, labels, a check box) and private fields for list sorting,
' drag-and-drop state and a MascotLog instance. The Imports statements apply only to this file and
' bring in file I/O, mail and the Mascot parser namespaces.
#Region "Imports"
Imports system.IO
Imports system.Net.Mail
Imports MascotLib
Imports matrix_science.msparser

' ReSharper disable FunctionComplexityOverflow

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public dlgFileOpen As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Fields declared WithEvents can have their events handled by methods with a Handles clause in
    ''' any part of this partial class; ToolTip1 and dlgFileOpen above lack WithEvents, so their
    ''' events can only be hooked up with AddHandler.
    ''' </summary>
    Friend WithEvents dlgFileSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TaskDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents mnuStatusList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PauseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResumeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CancelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdTaskExport As System.Windows.Forms.Button
    Friend WithEvents cmdStatusFilters As System.Windows.Forms.Button
    Friend WithEvents cmdParamDB As System.Windows.Forms.Button
    Friend WithEvents mnuStatusCombine As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskParamSet As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenInParameterEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuantitationSummaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSampleMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadSampleMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label_27 As System.Windows.Forms.Label
    Friend WithEvents Label_28 As System.Windows.Forms.Label
    Friend WithEvents cmdParamMLOptions As System.Windows.Forms.Button
    Friend WithEvents chkParamPERCOLATE As System.Windows.Forms.CheckBox

#Region "Members"

    ''' <summary>
    ''' Both fields are typed Object, so either can hold any reference; if they are used with
    ''' SyncLock, they must first be set to a non-Nothing instance, because SyncLock on Nothing
    ''' throws.
    ''' </summary>
    Dim g_mutex As Object
    Dim l_mutex As Object

    Private m_lvwStatusSorter As ListViewColumnSorter
    Private SortedColumn As Short ' The Column that a list is sorted by
    Private SortOrder As Short ' 0 = Ascending, 1 = Descending
    Private StatusDisplay As String
    Private indrag As Boolean ' In the throes of a drag-and-drop ?
    Dim m_Log As MascotLog

#End Region

#Region "Document/View/Data events"


#Region "Subroutines"

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can attach to this menu item; any handler
    ''' must be wired up with AddHandler.
    ''' </summary>
    Dim deleteTasksToolStripMenuItem_ As ToolStripMenuItem

#End Region

#End Region

End Class
