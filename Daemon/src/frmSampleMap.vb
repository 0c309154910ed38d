Imports System.Xml
Imports matrix_science.mascot_daemon
Imports MascotLib
Imports MascotDataAccess
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmSampleMap
    Inherits System.Windows.Forms.Form

    Friend rowsList As New List(Of SampleMapRows)
    Friend loadMap As Boolean
    Friend SmDt As New DataTable
    Friend sMapPath As String
    Friend sMapName As String
    Friend bMapDirty As String
    Friend iTaskUid As String

    ''' <summary>
    ''' Both significance levels start at 0.05, with target FDR 0 and FDR type False, until some
    ''' code assigns new values.
    ''' </summary>
    Private dSigThreshPep As Double = 0.05
    Private dTargetFDR As Double = 0
    Private bFDRType As Boolean = False
    Private dOutlierSigLev As Double = 0.05
    Private bOutputUnique As Boolean = False
    Private bOutputAvergeIntensity As Boolean = False
    ''' <summary>
    ''' Set from the integer 1, so it holds whichever TopNSelection_e member has the value 1.
    ''' </summary>
    Private eTopNSelection As TopNIntensity.TopNSelection_e = 1
    ''' <summary>
    ''' Declared without a value, so it is Nothing until some code assigns a client.
    ''' </summary>
    Private MyHttpClient As System.Net.Http.HttpClient

    Private m_frmProgress As frmSampleMapProgress

    ''' <summary>
    ''' Created with the form, but InitializeComponent adds it to no control, so it is not shown
    ''' until some code places it.
    ''' </summary>
    Private hdrChkBox As New CheckBox

    Dim Protocol As String
    Dim ComponentList As New List(Of String)
    Dim RatioList As New List(Of String)
    Dim LfqRef As String
    ''' <summary>
    ''' Adding a key that is already present throws, while assigning through the indexer replaces
    ''' the value.
    ''' </summary>
    Dim Ratio2Component As New Dictionary(Of String, String)
    Dim expCols As New List(Of Integer)
    Dim expressionIDcomboList As New List(Of String)
    Dim expressionIDList As New List(Of String)
    Dim expressionRatioList As New List(Of String)
    Dim DbList As New Dictionary(Of Int32, String)

    ''' <summary>
    ''' Two-level lookup: each outer key maps to its own inner string-to-string dictionary, which
    ''' must be created and stored before values can go under that key.
    ''' </summary>
    Dim ProtInfo As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Each key maps to a list that must exist before Add; reading a missing key through the
    ''' indexer throws KeyNotFoundException.
    ''' </summary>
    Dim Pep2Prot As New Dictionary(Of String, List(Of String))
    Dim Prot2Pep As New Dictionary(Of String, List(Of String))

    Dim iColIndex As Int32
    Dim iRowIndex As Int32

    ''' <summary>
    ''' Starts as an empty document with no root element until XML is loaded into it.
    ''' </summary>
    Dim quantMethodFile As New XmlDocument

    ''' <summary>
    ''' Both stay Nothing until assigned, so members must not be called on them before then.
    ''' </summary>
    Dim topNIntensity_ As TopNIntensity
    Dim topNUniqueIntensity_ As TopNIntensity

    ''' <summary>
    ''' Field initializers above run before this body, so the lists and dictionaries already exist
    ''' when InitializeComponent wires up the controls and when any event is raised by the designer
    ''' code.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form release its handle and child controls even if disposing
        ' the component container throws.
        Try
            ' Components are released only on an explicit Dispose call, not from the finalizer,
            ' where other managed objects may already be gone.
            If disposing AndAlso components IsNot Nothing Then
                ' SampleMapCMS was created with this container, so disposing it here also disposes
                ' the context menu.
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSampleMap))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.searchDGV = New Daemon.DataGridViewEx()
        Me.SampleMapCMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditHeaderTextTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddColumnTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteColumnTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FillWithIntegersTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenMascotResultTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.LaunchDistillerProjectTSMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSMSettings = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboContaminantDB = New System.Windows.Forms.ComboBox()
        Me.cboQuantMethod = New System.Windows.Forms.ComboBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdSaveSM = New System.Windows.Forms.Button()
        Me.cmdSaveQS = New System.Windows.Forms.Button()
        Me.CutTSMI = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.searchDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SampleMapCMS.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.searchDGV)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.AutoScroll = True
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdSMSettings)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cboContaminantDB)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cboQuantMethod)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdClose)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdSaveSM)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdSaveQS)
        Me.SplitContainer1.Size = New System.Drawing.Size(1082, 461)
        Me.SplitContainer1.SplitterDistance = 390
        Me.SplitContainer1.TabIndex = 0
        '
        'searchDGV
        '
        Me.searchDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.searchDGV.ContextMenuStrip = Me.SampleMapCMS
        Me.searchDGV.Location = New System.Drawing.Point(3, 3)
        Me.searchDGV.Name = "searchDGV"
        Me.searchDGV.Size = New System.Drawing.Size(642, 277)
        Me.searchDGV.TabIndex = 0
        '
        'SampleMapCMS
        '
        Me.SampleMapCMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditHeaderTextTSMI, Me.ToolStripMenuItem2, Me.AddColumnTSMI, Me.DeleteColumnTSMI, Me.ToolStripMenuItem1, Me.CopyTSMI, Me.PasteTSMI, Me.CutTSMI, Me.DeleteTSMI, Me.ToolStripMenuItem3, Me.FillWithIntegersTSMI, Me.ToolStripMenuItem4, Me.OpenMascotResultTSMI, Me.LaunchDistillerProjectTSMI})
        Me.SampleMapCMS.Name = "SampleMapCMS"
        Me.SampleMapCMS.Size = New System.Drawing.Size(324, 248)
        '
        'EditHeaderTextTSMI
        '
        Me.EditHeaderTextTSMI.Name = "EditHeaderTextTSMI"
        Me.EditHeaderTextTSMI.Size = New System.Drawing.Size(323, 22)
        Me.EditHeaderTextTSMI.Text = "Edit header text"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(320, 6)
        '
        'AddColumnTSMI
        '
        Me.AddColumnTSMI.Name = "AddColumnTSMI"
        Me.AddColumnTSMI.Size = New System.Drawing.Size(323, 22)
        Me.AddColumnTSMI.Text = "Add column"
        '
        'DeleteColumnTSMI
        '
        Me.DeleteColumnTSMI.Name = "DeleteColumnTSMI"
        Me.DeleteColumnTSMI.Size = New System.Drawing.Size(323, 22)
        Me.DeleteColumnTSMI.Text = "Delete column"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(320, 6)
        '
        'CopyTSMI
        '
        Me.CopyTSMI.Name = "CopyTSMI"
        Me.CopyTSMI.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyTSMI.Size = New System.Drawing.Size(323, 22)
        Me.CopyTSMI.Text = "Copy cells"
        '
        'PasteTSMI
        '
        Me.PasteTSMI.Name = "PasteTSMI"
        Me.PasteTSMI.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteTSMI.Size = New System.Drawing.Size(323, 22)
        Me.PasteTSMI.Text = "Paste cells"
        '
        'DeleteTSMI
        '
        Me.DeleteTSMI.Name = "DeleteTSMI"
        Me.DeleteTSMI.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.DeleteTSMI.Size = New System.Drawing.Size(323, 22)
        Me.DeleteTSMI.Text = "Delete cells"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(320, 6)
        '
        'FillWithIntegersTSMI
        '
        Me.FillWithIntegersTSMI.Name = "FillWithIntegersTSMI"
        Me.FillWithIntegersTSMI.Size = New System.Drawing.Size(323, 22)
        Me.FillWithIntegersTSMI.Text = "Fill with integer series"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(320, 6)
        '
        'OpenMascotResultTSMI
        '
        Me.OpenMascotResultTSMI.Name = "OpenMascotResultTSMI"
        Me.OpenMascotResultTSMI.Size = New System.Drawing.Size(323, 22)
        Me.OpenMascotResultTSMI.Text = "Open Mascot Server result summary in browser"
        '
        'LaunchDistillerProjectTSMI
        '
        Me.LaunchDistillerProjectTSMI.Name = "LaunchDistillerProjectTSMI"
        Me.LaunchDistillerProjectTSMI.Size = New System.Drawing.Size(323, 22)
        Me.LaunchDistillerProjectTSMI.Text = "Open project in Mascot Distiller"
        '
        'cmdSMSettings
        '
        Me.cmdSMSettings.Location = New System.Drawing.Point(566, 21)
        Me.cmdSMSettings.Name = "cmdSMSettings"
        Me.cmdSMSettings.Size = New System.Drawing.Size(72, 23)
        Me.cmdSMSettings.TabIndex = 10
        Me.cmdSMSettings.Text = "Settings ..."
        Me.cmdSMSettings.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Contaminant DB"
        '
        'cboContaminantDB
        '
        Me.cboContaminantDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboContaminantDB.FormattingEnabled = True
        Me.cboContaminantDB.Location = New System.Drawing.Point(106, 23)
        Me.cboContaminantDB.Name = "cboContaminantDB"
        Me.cboContaminantDB.Size = New System.Drawing.Size(157, 21)
        Me.cboContaminantDB.TabIndex = 8
        '
        'cboQuantMethod
        '
        Me.cboQuantMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboQuantMethod.FormattingEnabled = True
        Me.cboQuantMethod.Location = New System.Drawing.Point(292, 23)
        Me.cboQuantMethod.Name = "cboQuantMethod"
        Me.cboQuantMethod.Size = New System.Drawing.Size(224, 21)
        Me.cboQuantMethod.TabIndex = 7
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(986, 21)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdSaveSM
        '
        Me.cmdSaveSM.Location = New System.Drawing.Point(646, 21)
        Me.cmdSaveSM.Name = "cmdSaveSM"
        Me.cmdSaveSM.Size = New System.Drawing.Size(129, 23)
        Me.cmdSaveSM.TabIndex = 4
        Me.cmdSaveSM.Text = "Save sample map ..."
        Me.cmdSaveSM.UseVisualStyleBackColor = True
        '
        'cmdSaveQS
        '
        Me.cmdSaveQS.Location = New System.Drawing.Point(783, 21)
        Me.cmdSaveQS.Name = "cmdSaveQS"
        Me.cmdSaveQS.Size = New System.Drawing.Size(163, 23)
        Me.cmdSaveQS.TabIndex = 5
        Me.cmdSaveQS.Text = "Save quantitation summary ..."
        Me.cmdSaveQS.UseVisualStyleBackColor = True
        '
        'CutTSMI
        '
        Me.CutTSMI.Name = "CutTSMI"
        Me.CutTSMI.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutTSMI.Size = New System.Drawing.Size(323, 22)
        Me.CutTSMI.Text = "Cut cells"
        '
        'frmSampleMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(1082, 461)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSampleMap"
        Me.Text = "SampleMap"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.searchDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SampleMapCMS.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' These fields stay Nothing until InitializeComponent assigns them, and their Handles clauses
    ''' attach only at that assignment.
    ''' </summary>
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' Its ContextMenuStrip is SampleMapCMS, so right-clicking the grid opens that menu.
    ''' </summary>
    Friend WithEvents searchDGV As Daemon.DataGridViewEx
    Friend WithEvents cmdSaveSM As System.Windows.Forms.Button
    Friend WithEvents cmdSaveQS As System.Windows.Forms.Button
    ''' <summary>
    ''' Its DialogResult is Cancel and it is the form's CancelButton, so pressing Esc or clicking it
    ''' closes a modal form with Cancel.
    ''' </summary>
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    ''' <summary>
    ''' The menu shows its items in AddRange order, not declaration order, which is why Cut appears
    ''' between Paste and Delete.
    ''' </summary>
    Friend WithEvents SampleMapCMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditHeaderTextTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteColumnTSMI As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Ctrl+C, Ctrl+V, Ctrl+X and Delete are menu shortcuts, handled through the grid's context
    ''' menu while the grid has focus.
    ''' </summary>
    Friend WithEvents CopyTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillWithIntegersTSMI As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Both combo boxes use DropDownList style, so the user can only pick from items already in
    ''' their lists.
    ''' </summary>
    Friend WithEvents cboQuantMethod As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddColumnTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboContaminantDB As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenMascotResultTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LaunchDistillerProjectTSMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdSMSettings As System.Windows.Forms.Button
    Friend WithEvents CutTSMI As System.Windows.Forms.ToolStripMenuItem
End Class
