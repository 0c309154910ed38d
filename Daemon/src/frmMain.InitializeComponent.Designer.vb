Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdStatusFilters = New System.Windows.Forms.Button
		Me.chkParamPERCOLATE = New System.Windows.Forms.CheckBox
		Me.tabMain = New System.Windows.Forms.TabControl
		Me._tabMain_TabPage0 = New System.Windows.Forms.TabPage
		Me.cmdStatusRefresh = New System.Windows.Forms.Button
		Me.lvwStatus = New System.Windows.Forms.ListView
		Me.mnuStatusCombine = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.QuantitationSummaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.NewSampleMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.LoadSampleMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ilsIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.cmdStatusCancel = New System.Windows.Forms.Button
		Me.cmdStatusDelete = New System.Windows.Forms.Button
		Me.cmdStatusClone = New System.Windows.Forms.Button
		Me.cmdStatusResume = New System.Windows.Forms.Button
		Me.cmdStatusPause = New System.Windows.Forms.Button
		Me.tvwStatus = New System.Windows.Forms.TreeView
		Me.mnuStatusList = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.PauseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ResumeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.CloneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.CancelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me._tabMain_TabPage1 = New System.Windows.Forms.TabPage
		Me.lvwEvent = New System.Windows.Forms.ListView
		Me._tabMain_TabPage2 = New System.Windows.Forms.TabPage
		Me.Frame_3 = New System.Windows.Forms.GroupBox
		Me.txtTaskLabel = New System.Windows.Forms.TextBox
		Me.cmdTaskNew = New System.Windows.Forms.Button
		Me.cmdTaskRun = New System.Windows.Forms.Button
		Me.Frame_4 = New System.Windows.Forms.GroupBox
		Me.cmdTaskParamAdd = New System.Windows.Forms.Button
		Me.txtTaskParam = New Daemon.PathLabel
		Me.mnuTaskParamSet = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.OpenInParameterEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.Frame_5 = New System.Windows.Forms.GroupBox
		Me.chkTaskMergeFiles = New System.Windows.Forms.CheckBox
		Me.cmdTaskFolderAdd = New System.Windows.Forms.Button
		Me.cmdTaskFileAdd = New System.Windows.Forms.Button
		Me.cmdTaskFileDelete = New System.Windows.Forms.Button
		Me.chkTaskNewOnly = New System.Windows.Forms.CheckBox
		Me.cmdTaskBrowse = New System.Windows.Forms.Button
		Me.txtTaskPath = New System.Windows.Forms.TextBox
		Me.chkTaskSubDir = New System.Windows.Forms.CheckBox
		Me.txtTaskWild = New System.Windows.Forms.TextBox
		Me.lstTaskFiles = New System.Windows.Forms.ListBox
		Me.Label_21 = New System.Windows.Forms.Label
		Me.Label_23 = New System.Windows.Forms.Label
		Me.Label_17 = New System.Windows.Forms.Label
		Me.Label_20 = New System.Windows.Forms.Label
		Me.Frame_7 = New System.Windows.Forms.GroupBox
		Me.cboTaskFUNumber = New System.Windows.Forms.ComboBox
		Me.cboTaskFUInterval = New System.Windows.Forms.ComboBox
		Me.cboTaskFUTask = New System.Windows.Forms.ComboBox
		Me.chkTaskFUDiscard = New System.Windows.Forms.CheckBox
		Me.chkTaskFURepeat = New System.Windows.Forms.CheckBox
		Me.chkTaskFUMove = New System.Windows.Forms.CheckBox
		Me.cboTaskFU = New System.Windows.Forms.ComboBox
		Me.txtTaskFUScore = New System.Windows.Forms.TextBox
		Me.Frame_8 = New System.Windows.Forms.GroupBox
		Me.cmdTaskOptions = New System.Windows.Forms.Button
		Me.cboTaskFilter = New System.Windows.Forms.ComboBox
		Me.Frame_9 = New System.Windows.Forms.GroupBox
		Me.cmdTaskExport = New System.Windows.Forms.Button
		Me.cmdTaskExternal = New System.Windows.Forms.Button
		Me.Frame_10 = New System.Windows.Forms.GroupBox
		Me.cboTaskOwner = New System.Windows.Forms.ComboBox
		Me.Frame_6 = New System.Windows.Forms.GroupBox
		Me.cboTaskStartAfter = New System.Windows.Forms.ComboBox
		Me.optTaskSched_after = New System.Windows.Forms.RadioButton
		Me.TaskDateTimePicker = New System.Windows.Forms.DateTimePicker
		Me.cboTaskSearchPriority = New System.Windows.Forms.ComboBox
		Me.optTaskSched_follower = New System.Windows.Forms.RadioButton
		Me.optTaskSched_now = New System.Windows.Forms.RadioButton
		Me.optTaskSched_monitor = New System.Windows.Forms.RadioButton
		Me.optTaskSched_timed = New System.Windows.Forms.RadioButton
		Me.Label_24 = New System.Windows.Forms.Label
		Me._tabMain_TabPage3 = New System.Windows.Forms.TabPage
		Me.Frame_0 = New System.Windows.Forms.GroupBox
		Me.cmdParamSave = New System.Windows.Forms.Button
		Me.cmdParamOpen = New System.Windows.Forms.Button
		Me.cmdParamSaveAs = New System.Windows.Forms.Button
		Me.cmdParamNew = New System.Windows.Forms.Button
		Me.lblParamPfile = New Daemon.PathLabel
		Me.Label_15 = New System.Windows.Forms.Label
		Me.Frame_1 = New System.Windows.Forms.GroupBox
		Me.cmdParamDB = New System.Windows.Forms.Button
		Me.cmdParamMODS = New System.Windows.Forms.Button
		Me.lstParamDB = New System.Windows.Forms.ListBox
		Me.cboParamPEP_ISOTOPE_ERROR = New System.Windows.Forms.ComboBox
		Me.cboParamCHARGE = New System.Windows.Forms.ComboBox
		Me.chkParamDECOY = New System.Windows.Forms.CheckBox
		Me.cboParamOPTIONS = New System.Windows.Forms.ComboBox
		Me.txtParamTOL = New System.Windows.Forms.TextBox
		Me.cboParamTAXONOMY = New System.Windows.Forms.ComboBox
		Me.cboParamTOLU = New System.Windows.Forms.ComboBox
		Me.txtParamSEG = New System.Windows.Forms.TextBox
		Me.cboParamREPORT = New System.Windows.Forms.ComboBox
		Me.optParamMASS_avg = New System.Windows.Forms.RadioButton
		Me.optParamMASS_mono = New System.Windows.Forms.RadioButton
		Me.lstParamIT_MODS = New System.Windows.Forms.ListBox
		Me.lstParamMODS = New System.Windows.Forms.ListBox
		Me.cboParamPFA = New System.Windows.Forms.ComboBox
		Me.cboParamCLE = New System.Windows.Forms.ComboBox
		Me.txtParamCOM = New System.Windows.Forms.TextBox
		Me.txtParamUSEREMAIL = New System.Windows.Forms.TextBox
		Me.txtParamUSERNAME = New System.Windows.Forms.TextBox
		Me.Label_11 = New System.Windows.Forms.Label
		Me.Label_25 = New System.Windows.Forms.Label
		Me.Label_14 = New System.Windows.Forms.Label
		Me.Label_13 = New System.Windows.Forms.Label
		Me.Label_12 = New System.Windows.Forms.Label
		Me.Label_10 = New System.Windows.Forms.Label
		Me.Label_9 = New System.Windows.Forms.Label
		Me.Label_8 = New System.Windows.Forms.Label
		Me.Label_7 = New System.Windows.Forms.Label
		Me.Label_6 = New System.Windows.Forms.Label
		Me.Label_5 = New System.Windows.Forms.Label
		Me.Label_4 = New System.Windows.Forms.Label
		Me.Label_3 = New System.Windows.Forms.Label
		Me.Label_2 = New System.Windows.Forms.Label
		Me.Label_1 = New System.Windows.Forms.Label
		Me.Label_0 = New System.Windows.Forms.Label
		Me.Frame_2 = New System.Windows.Forms.GroupBox
		Me.cmdParamMLOptions = New System.Windows.Forms.Button
		Me.cmdParamETModClasses = New System.Windows.Forms.Button
		Me.cboParamTARGET_FDR_PERCENT = New System.Windows.Forms.ComboBox
		Me.Label_28 = New System.Windows.Forms.Label
		Me.cboParamCrossLinking = New System.Windows.Forms.ComboBox
		Me.Label_27 = New System.Windows.Forms.Label
		Me.chkParamERRORTOLERANT = New System.Windows.Forms.CheckBox
		Me.cboParamQUANTITATION = New System.Windows.Forms.ComboBox
		Me.cboParamINSTRUMENT = New System.Windows.Forms.ComboBox
		Me.chkParamSEARCH = New System.Windows.Forms.CheckBox
		Me.cboParamFORMAT = New System.Windows.Forms.ComboBox
		Me.txtParamITOL = New System.Windows.Forms.TextBox
		Me.cboParamITOLU = New System.Windows.Forms.ComboBox
		Me.Label_26 = New System.Windows.Forms.Label
		Me.Label_22 = New System.Windows.Forms.Label
		Me.Label_19 = New System.Windows.Forms.Label
		Me.Label_18 = New System.Windows.Forms.Label
		Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
		Me._tmrJob_0 = New System.Windows.Forms.Timer(Me.components)
		Me.dlgFileOpen = New System.Windows.Forms.OpenFileDialog
		Me.WebBrowser = New System.Windows.Forms.WebBrowser
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileNew = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileDelete = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuNull0_0 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEditCut = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEditCopy = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEditPaste = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEditClear = New System.Windows.Forms.ToolStripMenuItem
		Me._mnuNull2_1 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuEditPreferences = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuEditADO = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuNull3 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuEditRefresh = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuHelpHelp = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuNull4 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuAction = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionPause = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionResume = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionClone = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionCancel = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionDelete = New System.Windows.Forms.ToolStripMenuItem
		Me.dlgFileSave = New System.Windows.Forms.SaveFileDialog
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
		Me.tabMain.SuspendLayout()
		Me._tabMain_TabPage0.SuspendLayout()
		Me.mnuStatusCombine.SuspendLayout()
		Me.mnuStatusList.SuspendLayout()
		Me._tabMain_TabPage1.SuspendLayout()
		Me._tabMain_TabPage2.SuspendLayout()
		Me.Frame_3.SuspendLayout()
		Me.Frame_4.SuspendLayout()
		Me.mnuTaskParamSet.SuspendLayout()
		Me.Frame_5.SuspendLayout()
		Me.Frame_7.SuspendLayout()
		Me.Frame_8.SuspendLayout()
		Me.Frame_9.SuspendLayout()
		Me.Frame_10.SuspendLayout()
		Me.Frame_6.SuspendLayout()
		Me._tabMain_TabPage3.SuspendLayout()
		Me.Frame_0.SuspendLayout()
		Me.Frame_1.SuspendLayout()
		Me.Frame_2.SuspendLayout()
		Me.MainMenu1.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdStatusFilters
		'
		Me.cmdStatusFilters.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdStatusFilters.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusFilters.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusFilters.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusFilters.Location = New System.Drawing.Point(103, 425)
		Me.cmdStatusFilters.Name = "cmdStatusFilters"
		Me.cmdStatusFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusFilters.Size = New System.Drawing.Size(81, 25)
		Me.cmdStatusFilters.TabIndex = 9
		Me.cmdStatusFilters.Text = "Filter..."
		Me.ToolTip1.SetToolTip(Me.cmdStatusFilters, "All tasks displayed on status tree")
		Me.cmdStatusFilters.UseVisualStyleBackColor = False
		'
		'chkParamPERCOLATE
		'
		Me.chkParamPERCOLATE.AutoSize = True
		Me.chkParamPERCOLATE.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkParamPERCOLATE.Location = New System.Drawing.Point(164, 70)
		Me.chkParamPERCOLATE.Name = "chkParamPERCOLATE"
		Me.chkParamPERCOLATE.Size = New System.Drawing.Size(107, 17)
		Me.chkParamPERCOLATE.TabIndex = 117
		Me.chkParamPERCOLATE.Text = "Machine learning"
		Me.ToolTip1.SetToolTip(Me.chkParamPERCOLATE, "Refine results with machine learning (Percolator)")
		Me.chkParamPERCOLATE.UseVisualStyleBackColor = True
		'
		'tabMain
		'
		Me.tabMain.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
		Me.tabMain.Controls.Add(Me._tabMain_TabPage0)
		Me.tabMain.Controls.Add(Me._tabMain_TabPage1)
		Me.tabMain.Controls.Add(Me._tabMain_TabPage2)
		Me.tabMain.Controls.Add(Me._tabMain_TabPage3)
		Me.tabMain.ItemSize = New System.Drawing.Size(42, 18)
		Me.tabMain.Location = New System.Drawing.Point(8, 27)
		Me.tabMain.Name = "tabMain"
		Me.tabMain.SelectedIndex = 3
		Me.tabMain.Size = New System.Drawing.Size(667, 481)
		Me.tabMain.TabIndex = 0
		'
		'_tabMain_TabPage0
		'
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusFilters)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusRefresh)
		Me._tabMain_TabPage0.Controls.Add(Me.lvwStatus)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusCancel)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusDelete)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusClone)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusResume)
		Me._tabMain_TabPage0.Controls.Add(Me.cmdStatusPause)
		Me._tabMain_TabPage0.Controls.Add(Me.tvwStatus)
		Me._tabMain_TabPage0.Location = New System.Drawing.Point(4, 22)
		Me._tabMain_TabPage0.Name = "_tabMain_TabPage0"
		Me._tabMain_TabPage0.Size = New System.Drawing.Size(659, 455)
		Me._tabMain_TabPage0.TabIndex = 0
		Me._tabMain_TabPage0.Text = "Status"
		Me._tabMain_TabPage0.UseVisualStyleBackColor = True
		'
		'cmdStatusRefresh
		'
		Me.cmdStatusRefresh.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdStatusRefresh.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusRefresh.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusRefresh.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusRefresh.Location = New System.Drawing.Point(16, 425)
		Me.cmdStatusRefresh.Name = "cmdStatusRefresh"
		Me.cmdStatusRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusRefresh.Size = New System.Drawing.Size(81, 25)
		Me.cmdStatusRefresh.TabIndex = 3
		Me.cmdStatusRefresh.Text = "Refresh (F5)"
		Me.cmdStatusRefresh.UseVisualStyleBackColor = False
		'
		'lvwStatus
		'
		Me.lvwStatus.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
		Me.lvwStatus.BackColor = System.Drawing.SystemColors.Window
		Me.lvwStatus.ContextMenuStrip = Me.mnuStatusCombine
		Me.lvwStatus.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwStatus.FullRowSelect = True
		Me.lvwStatus.HideSelection = False
		Me.lvwStatus.LabelWrap = False
		Me.lvwStatus.Location = New System.Drawing.Point(208, 16)
		Me.lvwStatus.Name = "lvwStatus"
		Me.lvwStatus.Size = New System.Drawing.Size(435, 403)
		Me.lvwStatus.SmallImageList = Me.ilsIcons
		Me.lvwStatus.TabIndex = 2
		Me.lvwStatus.UseCompatibleStateImageBehavior = False
		Me.lvwStatus.View = System.Windows.Forms.View.Details
		'
		'mnuStatusCombine
		'
		Me.mnuStatusCombine.ImageScalingSize = New System.Drawing.Size(32, 32)
		Me.mnuStatusCombine.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.QuantitationSummaryToolStripMenuItem})
		Me.mnuStatusCombine.Name = "mnuStatusCombine"
		Me.mnuStatusCombine.Size = New System.Drawing.Size(220, 48)
		'
		'OpenToolStripMenuItem
		'
		Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
		Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
		Me.OpenToolStripMenuItem.Text = "Open merged search report"
		'
		'QuantitationSummaryToolStripMenuItem
		'
		Me.QuantitationSummaryToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewSampleMapToolStripMenuItem, Me.LoadSampleMapToolStripMenuItem})
		Me.QuantitationSummaryToolStripMenuItem.Name = "QuantitationSummaryToolStripMenuItem"
		Me.QuantitationSummaryToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
		Me.QuantitationSummaryToolStripMenuItem.Text = "Quantitation summary"
		'
		'NewSampleMapToolStripMenuItem
		'
		Me.NewSampleMapToolStripMenuItem.Name = "NewSampleMapToolStripMenuItem"
		Me.NewSampleMapToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
		Me.NewSampleMapToolStripMenuItem.Text = "New sample map ..."
		'
		'LoadSampleMapToolStripMenuItem
		'
		Me.LoadSampleMapToolStripMenuItem.Name = "LoadSampleMapToolStripMenuItem"
		Me.LoadSampleMapToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
		Me.LoadSampleMapToolStripMenuItem.Text = "Load sample map ..."
		'
		'ilsIcons
		'
		Me.ilsIcons.ImageStream = CType(resources.GetObject("ilsIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ilsIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ilsIcons.Images.SetKeyName(0, "error")
		Me.ilsIcons.Images.SetKeyName(1, "pending")
		Me.ilsIcons.Images.SetKeyName(2, "completed")
		Me.ilsIcons.Images.SetKeyName(3, "dragdrop1")
		Me.ilsIcons.Images.SetKeyName(4, "cancelled")
		Me.ilsIcons.Images.SetKeyName(5, "shutfile")
		Me.ilsIcons.Images.SetKeyName(6, "openfile")
		Me.ilsIcons.Images.SetKeyName(7, "follower")
		Me.ilsIcons.Images.SetKeyName(8, "event")
		Me.ilsIcons.Images.SetKeyName(9, "dragdrop3")
		Me.ilsIcons.Images.SetKeyName(10, "dragdrop2")
		Me.ilsIcons.Images.SetKeyName(11, "paused")
		Me.ilsIcons.Images.SetKeyName(12, "running")
		Me.ilsIcons.Images.SetKeyName(13, "warning")
		'
		'cmdStatusCancel
		'
		Me.cmdStatusCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdStatusCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusCancel.Enabled = False
		Me.cmdStatusCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStatusCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusCancel.Location = New System.Drawing.Point(498, 425)
		Me.cmdStatusCancel.Name = "cmdStatusCancel"
		Me.cmdStatusCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusCancel.Size = New System.Drawing.Size(65, 25)
		Me.cmdStatusCancel.TabIndex = 7
		Me.cmdStatusCancel.Text = "&Cancel"
		Me.cmdStatusCancel.UseVisualStyleBackColor = False
		'
		'cmdStatusDelete
		'
		Me.cmdStatusDelete.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdStatusDelete.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusDelete.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusDelete.Enabled = False
		Me.cmdStatusDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStatusDelete.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusDelete.Location = New System.Drawing.Point(578, 425)
		Me.cmdStatusDelete.Name = "cmdStatusDelete"
		Me.cmdStatusDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusDelete.Size = New System.Drawing.Size(65, 25)
		Me.cmdStatusDelete.TabIndex = 8
		Me.cmdStatusDelete.Text = "&Delete"
		Me.cmdStatusDelete.UseVisualStyleBackColor = False
		'
		'cmdStatusClone
		'
		Me.cmdStatusClone.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdStatusClone.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusClone.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusClone.Enabled = False
		Me.cmdStatusClone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStatusClone.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusClone.Location = New System.Drawing.Point(418, 425)
		Me.cmdStatusClone.Name = "cmdStatusClone"
		Me.cmdStatusClone.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusClone.Size = New System.Drawing.Size(65, 25)
		Me.cmdStatusClone.TabIndex = 6
		Me.cmdStatusClone.Text = "C&lone"
		Me.cmdStatusClone.UseVisualStyleBackColor = False
		'
		'cmdStatusResume
		'
		Me.cmdStatusResume.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdStatusResume.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusResume.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusResume.Enabled = False
		Me.cmdStatusResume.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStatusResume.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusResume.Location = New System.Drawing.Point(338, 425)
		Me.cmdStatusResume.Name = "cmdStatusResume"
		Me.cmdStatusResume.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusResume.Size = New System.Drawing.Size(65, 25)
		Me.cmdStatusResume.TabIndex = 5
		Me.cmdStatusResume.Text = "&Resume"
		Me.cmdStatusResume.UseVisualStyleBackColor = False
		'
		'cmdStatusPause
		'
		Me.cmdStatusPause.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdStatusPause.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStatusPause.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStatusPause.Enabled = False
		Me.cmdStatusPause.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStatusPause.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStatusPause.Location = New System.Drawing.Point(258, 425)
		Me.cmdStatusPause.Name = "cmdStatusPause"
		Me.cmdStatusPause.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStatusPause.Size = New System.Drawing.Size(65, 25)
		Me.cmdStatusPause.TabIndex = 4
		Me.cmdStatusPause.Text = "Pa&use"
		Me.cmdStatusPause.UseVisualStyleBackColor = False
		'
		'tvwStatus
		'
		Me.tvwStatus.AllowDrop = True
		Me.tvwStatus.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
		Me.tvwStatus.ContextMenuStrip = Me.mnuStatusList
		Me.tvwStatus.HideSelection = False
		Me.tvwStatus.ImageIndex = 0
		Me.tvwStatus.ImageList = Me.ilsIcons
		Me.tvwStatus.Indent = 12
		Me.tvwStatus.ItemHeight = 17
		Me.tvwStatus.Location = New System.Drawing.Point(16, 16)
		Me.tvwStatus.Name = "tvwStatus"
		Me.tvwStatus.SelectedImageIndex = 4
		Me.tvwStatus.ShowRootLines = False
		Me.tvwStatus.Size = New System.Drawing.Size(177, 403)
		Me.tvwStatus.TabIndex = 1
		'
		'mnuStatusList
		'
		Me.mnuStatusList.ImageScalingSize = New System.Drawing.Size(32, 32)
		Me.mnuStatusList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PauseToolStripMenuItem, Me.ResumeToolStripMenuItem, Me.CloneToolStripMenuItem, Me.CancelToolStripMenuItem, Me.DeleteToolStripMenuItem})
		Me.mnuStatusList.Name = "mnuStatusList"
		Me.mnuStatusList.Size = New System.Drawing.Size(117, 114)
		'
		'PauseToolStripMenuItem
		'
		Me.PauseToolStripMenuItem.Name = "PauseToolStripMenuItem"
		Me.PauseToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.PauseToolStripMenuItem.Text = "Pause"
		'
		'ResumeToolStripMenuItem
		'
		Me.ResumeToolStripMenuItem.Name = "ResumeToolStripMenuItem"
		Me.ResumeToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.ResumeToolStripMenuItem.Text = "Resume"
		'
		'CloneToolStripMenuItem
		'
		Me.CloneToolStripMenuItem.Name = "CloneToolStripMenuItem"
		Me.CloneToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.CloneToolStripMenuItem.Text = "Clone"
		'
		'CancelToolStripMenuItem
		'
		Me.CancelToolStripMenuItem.Name = "CancelToolStripMenuItem"
		Me.CancelToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.CancelToolStripMenuItem.Text = "Cancel"
		'
		'DeleteToolStripMenuItem
		'
		Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
		Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
		Me.DeleteToolStripMenuItem.Text = "Delete"
		'
		'_tabMain_TabPage1
		'
		Me._tabMain_TabPage1.Controls.Add(Me.lvwEvent)
		Me._tabMain_TabPage1.Location = New System.Drawing.Point(4, 22)
		Me._tabMain_TabPage1.Name = "_tabMain_TabPage1"
		Me._tabMain_TabPage1.Size = New System.Drawing.Size(659, 455)
		Me._tabMain_TabPage1.TabIndex = 1
		Me._tabMain_TabPage1.Text = "Event Log"
		Me._tabMain_TabPage1.UseVisualStyleBackColor = True
		'
		'lvwEvent
		'
		Me.lvwEvent.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.lvwEvent.BackColor = System.Drawing.SystemColors.Window
		Me.lvwEvent.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwEvent.FullRowSelect = True
		Me.lvwEvent.HideSelection = False
		Me.lvwEvent.LabelWrap = False
		Me.lvwEvent.Location = New System.Drawing.Point(12, 16)
		Me.lvwEvent.Name = "lvwEvent"
		Me.lvwEvent.Size = New System.Drawing.Size(644, 439)
		Me.lvwEvent.SmallImageList = Me.ilsIcons
		Me.lvwEvent.TabIndex = 9
		Me.lvwEvent.UseCompatibleStateImageBehavior = False
		Me.lvwEvent.View = System.Windows.Forms.View.Details
		'
		'_tabMain_TabPage2
		'
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_3)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_4)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_5)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_7)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_8)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_9)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_10)
		Me._tabMain_TabPage2.Controls.Add(Me.Frame_6)
		Me._tabMain_TabPage2.Location = New System.Drawing.Point(4, 22)
		Me._tabMain_TabPage2.Name = "_tabMain_TabPage2"
		Me._tabMain_TabPage2.Size = New System.Drawing.Size(659, 455)
		Me._tabMain_TabPage2.TabIndex = 2
		Me._tabMain_TabPage2.Text = "Task Editor"
		Me._tabMain_TabPage2.UseVisualStyleBackColor = True
		'
		'Frame_3
		'
		Me.Frame_3.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_3.Controls.Add(Me.txtTaskLabel)
		Me.Frame_3.Controls.Add(Me.cmdTaskNew)
		Me.Frame_3.Controls.Add(Me.cmdTaskRun)
		Me.Frame_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_3.Location = New System.Drawing.Point(193, 19)
		Me.Frame_3.Name = "Frame_3"
		Me.Frame_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_3.Size = New System.Drawing.Size(446, 49)
		Me.Frame_3.TabIndex = 68
		Me.Frame_3.TabStop = False
		Me.Frame_3.Text = "Task"
		'
		'txtTaskLabel
		'
		Me.txtTaskLabel.AcceptsReturn = True
		Me.txtTaskLabel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtTaskLabel.BackColor = System.Drawing.SystemColors.Window
		Me.txtTaskLabel.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTaskLabel.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTaskLabel.Location = New System.Drawing.Point(16, 19)
		Me.txtTaskLabel.MaxLength = 0
		Me.txtTaskLabel.Name = "txtTaskLabel"
		Me.txtTaskLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTaskLabel.Size = New System.Drawing.Size(254, 20)
		Me.txtTaskLabel.TabIndex = 2
		'
		'cmdTaskNew
		'
		Me.cmdTaskNew.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdTaskNew.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskNew.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskNew.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskNew.Location = New System.Drawing.Point(277, 16)
		Me.cmdTaskNew.Name = "cmdTaskNew"
		Me.cmdTaskNew.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskNew.Size = New System.Drawing.Size(75, 25)
		Me.cmdTaskNew.TabIndex = 3
		Me.cmdTaskNew.Text = "New"
		Me.cmdTaskNew.UseVisualStyleBackColor = False
		'
		'cmdTaskRun
		'
		Me.cmdTaskRun.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdTaskRun.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskRun.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskRun.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskRun.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskRun.Location = New System.Drawing.Point(357, 16)
		Me.cmdTaskRun.Name = "cmdTaskRun"
		Me.cmdTaskRun.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskRun.Size = New System.Drawing.Size(75, 25)
		Me.cmdTaskRun.TabIndex = 4
		Me.cmdTaskRun.Text = "Run"
		Me.cmdTaskRun.UseVisualStyleBackColor = False
		'
		'Frame_4
		'
		Me.Frame_4.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.Frame_4.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_4.Controls.Add(Me.cmdTaskParamAdd)
		Me.Frame_4.Controls.Add(Me.txtTaskParam)
		Me.Frame_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_4.Location = New System.Drawing.Point(20, 71)
		Me.Frame_4.Name = "Frame_4"
		Me.Frame_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_4.Size = New System.Drawing.Size(278, 49)
		Me.Frame_4.TabIndex = 69
		Me.Frame_4.TabStop = False
		Me.Frame_4.Text = "Parameter set"
		'
		'cmdTaskParamAdd
		'
		Me.cmdTaskParamAdd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdTaskParamAdd.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskParamAdd.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskParamAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskParamAdd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskParamAdd.Location = New System.Drawing.Point(245, 19)
		Me.cmdTaskParamAdd.Name = "cmdTaskParamAdd"
		Me.cmdTaskParamAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskParamAdd.Size = New System.Drawing.Size(26, 19)
		Me.cmdTaskParamAdd.TabIndex = 6
		Me.cmdTaskParamAdd.Text = "..."
		Me.cmdTaskParamAdd.UseVisualStyleBackColor = False
		'
		'txtTaskParam
		'
		Me.txtTaskParam.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtTaskParam.BackColor = System.Drawing.SystemColors.Control
		Me.txtTaskParam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.txtTaskParam.ContextMenuStrip = Me.mnuTaskParamSet
		Me.txtTaskParam.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtTaskParam.ForeColor = System.Drawing.SystemColors.ControlText
		Me.txtTaskParam.Location = New System.Drawing.Point(16, 19)
		Me.txtTaskParam.Name = "txtTaskParam"
		Me.txtTaskParam.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTaskParam.Size = New System.Drawing.Size(223, 20)
		Me.txtTaskParam.TabIndex = 5
		'
		'mnuTaskParamSet
		'
		Me.mnuTaskParamSet.ImageScalingSize = New System.Drawing.Size(32, 32)
		Me.mnuTaskParamSet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenInParameterEditorToolStripMenuItem})
		Me.mnuTaskParamSet.Name = "mnuTaskParamSet"
		Me.mnuTaskParamSet.Size = New System.Drawing.Size(208, 26)
		'
		'OpenInParameterEditorToolStripMenuItem
		'
		Me.OpenInParameterEditorToolStripMenuItem.Name = "OpenInParameterEditorToolStripMenuItem"
		Me.OpenInParameterEditorToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
		Me.OpenInParameterEditorToolStripMenuItem.Text = "Open in Parameter Editor"
		'
		'Frame_5
		'
		Me.Frame_5.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_5.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_5.Controls.Add(Me.chkTaskMergeFiles)
		Me.Frame_5.Controls.Add(Me.cmdTaskFolderAdd)
		Me.Frame_5.Controls.Add(Me.cmdTaskFileAdd)
		Me.Frame_5.Controls.Add(Me.cmdTaskFileDelete)
		Me.Frame_5.Controls.Add(Me.chkTaskNewOnly)
		Me.Frame_5.Controls.Add(Me.cmdTaskBrowse)
		Me.Frame_5.Controls.Add(Me.txtTaskPath)
		Me.Frame_5.Controls.Add(Me.chkTaskSubDir)
		Me.Frame_5.Controls.Add(Me.txtTaskWild)
		Me.Frame_5.Controls.Add(Me.lstTaskFiles)
		Me.Frame_5.Controls.Add(Me.Label_21)
		Me.Frame_5.Controls.Add(Me.Label_23)
		Me.Frame_5.Controls.Add(Me.Label_17)
		Me.Frame_5.Controls.Add(Me.Label_20)
		Me.Frame_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_5.Location = New System.Drawing.Point(20, 123)
		Me.Frame_5.Name = "Frame_5"
		Me.Frame_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_5.Size = New System.Drawing.Size(278, 315)
		Me.Frame_5.TabIndex = 71
		Me.Frame_5.TabStop = False
		Me.Frame_5.Text = "Data file list"
		'
		'chkTaskMergeFiles
		'
		Me.chkTaskMergeFiles.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.chkTaskMergeFiles.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskMergeFiles.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskMergeFiles.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskMergeFiles.Location = New System.Drawing.Point(16, 292)
		Me.chkTaskMergeFiles.Name = "chkTaskMergeFiles"
		Me.chkTaskMergeFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskMergeFiles.Size = New System.Drawing.Size(209, 17)
		Me.chkTaskMergeFiles.TabIndex = 14
		Me.chkTaskMergeFiles.Text = "Merge MS/MS files into single search"
		Me.chkTaskMergeFiles.UseVisualStyleBackColor = False
		'
		'cmdTaskFolderAdd
		'
		Me.cmdTaskFolderAdd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdTaskFolderAdd.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskFolderAdd.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskFolderAdd.Enabled = False
		Me.cmdTaskFolderAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskFolderAdd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskFolderAdd.Location = New System.Drawing.Point(84, 263)
		Me.cmdTaskFolderAdd.Name = "cmdTaskFolderAdd"
		Me.cmdTaskFolderAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskFolderAdd.Size = New System.Drawing.Size(83, 25)
		Me.cmdTaskFolderAdd.TabIndex = 12
		Me.cmdTaskFolderAdd.Text = "Add Folder ..."
		Me.cmdTaskFolderAdd.UseVisualStyleBackColor = False
		'
		'cmdTaskFileAdd
		'
		Me.cmdTaskFileAdd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdTaskFileAdd.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskFileAdd.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskFileAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskFileAdd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskFileAdd.Location = New System.Drawing.Point(173, 263)
		Me.cmdTaskFileAdd.Name = "cmdTaskFileAdd"
		Me.cmdTaskFileAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskFileAdd.Size = New System.Drawing.Size(83, 25)
		Me.cmdTaskFileAdd.TabIndex = 13
		Me.cmdTaskFileAdd.Text = "Add Files ..."
		Me.cmdTaskFileAdd.UseVisualStyleBackColor = False
		'
		'cmdTaskFileDelete
		'
		Me.cmdTaskFileDelete.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdTaskFileDelete.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskFileDelete.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskFileDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskFileDelete.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskFileDelete.Location = New System.Drawing.Point(6, 262)
		Me.cmdTaskFileDelete.Name = "cmdTaskFileDelete"
		Me.cmdTaskFileDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskFileDelete.Size = New System.Drawing.Size(72, 25)
		Me.cmdTaskFileDelete.TabIndex = 11
		Me.cmdTaskFileDelete.Text = "Delete"
		Me.cmdTaskFileDelete.UseVisualStyleBackColor = False
		'
		'chkTaskNewOnly
		'
		Me.chkTaskNewOnly.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskNewOnly.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskNewOnly.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskNewOnly.Location = New System.Drawing.Point(16, 244)
		Me.chkTaskNewOnly.Name = "chkTaskNewOnly"
		Me.chkTaskNewOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskNewOnly.Size = New System.Drawing.Size(193, 17)
		Me.chkTaskNewOnly.TabIndex = 82
		Me.chkTaskNewOnly.Text = "New files only"
		Me.chkTaskNewOnly.UseVisualStyleBackColor = False
		'
		'cmdTaskBrowse
		'
		Me.cmdTaskBrowse.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdTaskBrowse.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskBrowse.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskBrowse.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskBrowse.Location = New System.Drawing.Point(173, 88)
		Me.cmdTaskBrowse.Name = "cmdTaskBrowse"
		Me.cmdTaskBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskBrowse.Size = New System.Drawing.Size(75, 25)
		Me.cmdTaskBrowse.TabIndex = 10
		Me.cmdTaskBrowse.Text = "Browse ..."
		Me.cmdTaskBrowse.UseVisualStyleBackColor = False
		'
		'txtTaskPath
		'
		Me.txtTaskPath.AcceptsReturn = True
		Me.txtTaskPath.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtTaskPath.BackColor = System.Drawing.SystemColors.Window
		Me.txtTaskPath.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTaskPath.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTaskPath.Location = New System.Drawing.Point(16, 64)
		Me.txtTaskPath.MaxLength = 0
		Me.txtTaskPath.Name = "txtTaskPath"
		Me.txtTaskPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTaskPath.Size = New System.Drawing.Size(230, 20)
		Me.txtTaskPath.TabIndex = 80
		Me.txtTaskPath.Visible = False
		'
		'chkTaskSubDir
		'
		Me.chkTaskSubDir.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskSubDir.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskSubDir.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskSubDir.Location = New System.Drawing.Point(16, 220)
		Me.chkTaskSubDir.Name = "chkTaskSubDir"
		Me.chkTaskSubDir.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskSubDir.Size = New System.Drawing.Size(193, 17)
		Me.chkTaskSubDir.TabIndex = 79
		Me.chkTaskSubDir.Text = "Include sub-folders"
		Me.chkTaskSubDir.UseVisualStyleBackColor = False
		'
		'txtTaskWild
		'
		Me.txtTaskWild.AcceptsReturn = True
		Me.txtTaskWild.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtTaskWild.BackColor = System.Drawing.SystemColors.Window
		Me.txtTaskWild.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTaskWild.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTaskWild.Location = New System.Drawing.Point(16, 152)
		Me.txtTaskWild.MaxLength = 0
		Me.txtTaskWild.Name = "txtTaskWild"
		Me.txtTaskWild.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTaskWild.Size = New System.Drawing.Size(230, 20)
		Me.txtTaskWild.TabIndex = 13
		Me.txtTaskWild.Visible = False
		'
		'lstTaskFiles
		'
		Me.lstTaskFiles.AllowDrop = True
		Me.lstTaskFiles.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.lstTaskFiles.BackColor = System.Drawing.SystemColors.Window
		Me.lstTaskFiles.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstTaskFiles.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstTaskFiles.HorizontalScrollbar = True
		Me.lstTaskFiles.Location = New System.Drawing.Point(6, 64)
		Me.lstTaskFiles.Name = "lstTaskFiles"
		Me.lstTaskFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstTaskFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.lstTaskFiles.Size = New System.Drawing.Size(265, 160)
		Me.lstTaskFiles.TabIndex = 9
		Me.lstTaskFiles.Visible = False
		'
		'Label_21
		'
		Me.Label_21.BackColor = System.Drawing.SystemColors.Control
		Me.Label_21.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_21.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_21.Location = New System.Drawing.Point(16, 40)
		Me.Label_21.Name = "Label_21"
		Me.Label_21.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_21.Size = New System.Drawing.Size(193, 17)
		Me.Label_21.TabIndex = 74
		Me.Label_21.Text = "Specify path to root folder"
		Me.Label_21.Visible = False
		'
		'Label_23
		'
		Me.Label_23.BackColor = System.Drawing.SystemColors.Control
		Me.Label_23.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_23.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_23.Location = New System.Drawing.Point(16, 24)
		Me.Label_23.Name = "Label_23"
		Me.Label_23.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_23.Size = New System.Drawing.Size(193, 33)
		Me.Label_23.TabIndex = 75
		Me.Label_23.Text = "Drag and drop data files into the area below or click on Add ..."
		'
		'Label_17
		'
		Me.Label_17.BackColor = System.Drawing.SystemColors.Control
		Me.Label_17.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_17.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_17.Location = New System.Drawing.Point(16, 128)
		Me.Label_17.Name = "Label_17"
		Me.Label_17.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_17.Size = New System.Drawing.Size(193, 17)
		Me.Label_17.TabIndex = 83
		Me.Label_17.Text = "Optional wild card file or folder name"
		Me.Label_17.Visible = False
		'
		'Label_20
		'
		Me.Label_20.BackColor = System.Drawing.SystemColors.Control
		Me.Label_20.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_20.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_20.Location = New System.Drawing.Point(16, 24)
		Me.Label_20.Name = "Label_20"
		Me.Label_20.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_20.Size = New System.Drawing.Size(193, 217)
		Me.Label_20.TabIndex = 78
		Me.Label_20.Text = "A follow-up task does not have a pre-defined list of data files. It runs continuo" & _
			"usly, waiting to receive data from other tasks."
		Me.Label_20.Visible = False
		'
		'Frame_7
		'
		Me.Frame_7.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_7.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_7.Controls.Add(Me.cboTaskFUNumber)
		Me.Frame_7.Controls.Add(Me.cboTaskFUInterval)
		Me.Frame_7.Controls.Add(Me.cboTaskFUTask)
		Me.Frame_7.Controls.Add(Me.chkTaskFUDiscard)
		Me.Frame_7.Controls.Add(Me.chkTaskFURepeat)
		Me.Frame_7.Controls.Add(Me.chkTaskFUMove)
		Me.Frame_7.Controls.Add(Me.cboTaskFU)
		Me.Frame_7.Controls.Add(Me.txtTaskFUScore)
		Me.Frame_7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_7.Location = New System.Drawing.Point(305, 324)
		Me.Frame_7.Name = "Frame_7"
		Me.Frame_7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_7.Size = New System.Drawing.Size(337, 114)
		Me.Frame_7.TabIndex = 73
		Me.Frame_7.TabStop = False
		Me.Frame_7.Text = "Follow-up"
		'
		'cboTaskFUNumber
		'
		Me.cboTaskFUNumber.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskFUNumber.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskFUNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskFUNumber.Enabled = False
		Me.cboTaskFUNumber.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskFUNumber.Location = New System.Drawing.Point(176, 62)
		Me.cboTaskFUNumber.Name = "cboTaskFUNumber"
		Me.cboTaskFUNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskFUNumber.Size = New System.Drawing.Size(65, 21)
		Me.cboTaskFUNumber.TabIndex = 29
		'
		'cboTaskFUInterval
		'
		Me.cboTaskFUInterval.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskFUInterval.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskFUInterval.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskFUInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskFUInterval.Enabled = False
		Me.cboTaskFUInterval.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskFUInterval.Location = New System.Drawing.Point(256, 62)
		Me.cboTaskFUInterval.Name = "cboTaskFUInterval"
		Me.cboTaskFUInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskFUInterval.Size = New System.Drawing.Size(65, 21)
		Me.cboTaskFUInterval.TabIndex = 30
		'
		'cboTaskFUTask
		'
		Me.cboTaskFUTask.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskFUTask.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskFUTask.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskFUTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskFUTask.Enabled = False
		Me.cboTaskFUTask.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskFUTask.Location = New System.Drawing.Point(136, 86)
		Me.cboTaskFUTask.Name = "cboTaskFUTask"
		Me.cboTaskFUTask.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskFUTask.Size = New System.Drawing.Size(185, 21)
		Me.cboTaskFUTask.TabIndex = 32
		'
		'chkTaskFUDiscard
		'
		Me.chkTaskFUDiscard.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskFUDiscard.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskFUDiscard.Enabled = False
		Me.chkTaskFUDiscard.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskFUDiscard.Location = New System.Drawing.Point(40, 42)
		Me.chkTaskFUDiscard.Name = "chkTaskFUDiscard"
		Me.chkTaskFUDiscard.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskFUDiscard.Size = New System.Drawing.Size(143, 17)
		Me.chkTaskFUDiscard.TabIndex = 27
		Me.chkTaskFUDiscard.Text = "Discard results"
		Me.chkTaskFUDiscard.UseVisualStyleBackColor = False
		'
		'chkTaskFURepeat
		'
		Me.chkTaskFURepeat.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskFURepeat.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskFURepeat.Enabled = False
		Me.chkTaskFURepeat.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskFURepeat.Location = New System.Drawing.Point(40, 65)
		Me.chkTaskFURepeat.Name = "chkTaskFURepeat"
		Me.chkTaskFURepeat.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskFURepeat.Size = New System.Drawing.Size(130, 17)
		Me.chkTaskFURepeat.TabIndex = 28
		Me.chkTaskFURepeat.Text = "Repeat at intervals of"
		Me.chkTaskFURepeat.UseVisualStyleBackColor = False
		'
		'chkTaskFUMove
		'
		Me.chkTaskFUMove.BackColor = System.Drawing.SystemColors.Control
		Me.chkTaskFUMove.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkTaskFUMove.Enabled = False
		Me.chkTaskFUMove.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkTaskFUMove.Location = New System.Drawing.Point(40, 88)
		Me.chkTaskFUMove.Name = "chkTaskFUMove"
		Me.chkTaskFUMove.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkTaskFUMove.Size = New System.Drawing.Size(89, 17)
		Me.chkTaskFUMove.TabIndex = 31
		Me.chkTaskFUMove.Text = "Pass data to"
		Me.chkTaskFUMove.UseVisualStyleBackColor = False
		'
		'cboTaskFU
		'
		Me.cboTaskFU.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskFU.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskFU.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskFU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskFU.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskFU.Location = New System.Drawing.Point(16, 16)
		Me.cboTaskFU.Name = "cboTaskFU"
		Me.cboTaskFU.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskFU.Size = New System.Drawing.Size(241, 21)
		Me.cboTaskFU.TabIndex = 25
		'
		'txtTaskFUScore
		'
		Me.txtTaskFUScore.AcceptsReturn = True
		Me.txtTaskFUScore.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.txtTaskFUScore.BackColor = System.Drawing.SystemColors.Window
		Me.txtTaskFUScore.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtTaskFUScore.Enabled = False
		Me.txtTaskFUScore.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtTaskFUScore.Location = New System.Drawing.Point(270, 17)
		Me.txtTaskFUScore.MaxLength = 0
		Me.txtTaskFUScore.Name = "txtTaskFUScore"
		Me.txtTaskFUScore.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtTaskFUScore.Size = New System.Drawing.Size(49, 20)
		Me.txtTaskFUScore.TabIndex = 26
		'
		'Frame_8
		'
		Me.Frame_8.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_8.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_8.Controls.Add(Me.cmdTaskOptions)
		Me.Frame_8.Controls.Add(Me.cboTaskFilter)
		Me.Frame_8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_8.Location = New System.Drawing.Point(305, 71)
		Me.Frame_8.Name = "Frame_8"
		Me.Frame_8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_8.Size = New System.Drawing.Size(337, 49)
		Me.Frame_8.TabIndex = 76
		Me.Frame_8.TabStop = False
		Me.Frame_8.Text = "Data import filter"
		'
		'cmdTaskOptions
		'
		Me.cmdTaskOptions.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdTaskOptions.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskOptions.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskOptions.Enabled = False
		Me.cmdTaskOptions.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskOptions.Location = New System.Drawing.Point(248, 16)
		Me.cmdTaskOptions.Name = "cmdTaskOptions"
		Me.cmdTaskOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskOptions.Size = New System.Drawing.Size(75, 25)
		Me.cmdTaskOptions.TabIndex = 16
		Me.cmdTaskOptions.Text = "Options ..."
		Me.cmdTaskOptions.UseVisualStyleBackColor = False
		'
		'cboTaskFilter
		'
		Me.cboTaskFilter.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskFilter.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskFilter.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskFilter.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskFilter.ItemHeight = 13
		Me.cboTaskFilter.Location = New System.Drawing.Point(12, 18)
		Me.cboTaskFilter.Name = "cboTaskFilter"
		Me.cboTaskFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskFilter.Size = New System.Drawing.Size(217, 21)
		Me.cboTaskFilter.TabIndex = 15
		'
		'Frame_9
		'
		Me.Frame_9.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_9.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_9.Controls.Add(Me.cmdTaskExport)
		Me.Frame_9.Controls.Add(Me.cmdTaskExternal)
		Me.Frame_9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_9.Location = New System.Drawing.Point(305, 276)
		Me.Frame_9.Name = "Frame_9"
		Me.Frame_9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_9.Size = New System.Drawing.Size(337, 45)
		Me.Frame_9.TabIndex = 92
		Me.Frame_9.TabStop = False
		Me.Frame_9.Text = "Actions"
		'
		'cmdTaskExport
		'
		Me.cmdTaskExport.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cmdTaskExport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskExport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskExport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskExport.Location = New System.Drawing.Point(60, 13)
		Me.cmdTaskExport.Name = "cmdTaskExport"
		Me.cmdTaskExport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskExport.Size = New System.Drawing.Size(123, 25)
		Me.cmdTaskExport.TabIndex = 25
		Me.cmdTaskExport.Text = "Auto-export ..."
		Me.cmdTaskExport.UseVisualStyleBackColor = False
		'
		'cmdTaskExternal
		'
		Me.cmdTaskExternal.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cmdTaskExternal.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTaskExternal.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTaskExternal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskExternal.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTaskExternal.Location = New System.Drawing.Point(198, 13)
		Me.cmdTaskExternal.Name = "cmdTaskExternal"
		Me.cmdTaskExternal.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTaskExternal.Size = New System.Drawing.Size(123, 25)
		Me.cmdTaskExternal.TabIndex = 24
		Me.cmdTaskExternal.Text = "External processes ..."
		Me.cmdTaskExternal.UseVisualStyleBackColor = False
		'
		'Frame_10
		'
		Me.Frame_10.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.Frame_10.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_10.Controls.Add(Me.cboTaskOwner)
		Me.Frame_10.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_10.Location = New System.Drawing.Point(20, 19)
		Me.Frame_10.Name = "Frame_10"
		Me.Frame_10.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_10.Size = New System.Drawing.Size(166, 49)
		Me.Frame_10.TabIndex = 103
		Me.Frame_10.TabStop = False
		Me.Frame_10.Text = "Owner"
		'
		'cboTaskOwner
		'
		Me.cboTaskOwner.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskOwner.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskOwner.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskOwner.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskOwner.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskOwner.Location = New System.Drawing.Point(16, 19)
		Me.cboTaskOwner.Name = "cboTaskOwner"
		Me.cboTaskOwner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskOwner.Size = New System.Drawing.Size(133, 21)
		Me.cboTaskOwner.TabIndex = 1
		'
		'Frame_6
		'
		Me.Frame_6.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right))
		Me.Frame_6.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_6.Controls.Add(Me.cboTaskStartAfter)
		Me.Frame_6.Controls.Add(Me.optTaskSched_after)
		Me.Frame_6.Controls.Add(Me.TaskDateTimePicker)
		Me.Frame_6.Controls.Add(Me.cboTaskSearchPriority)
		Me.Frame_6.Controls.Add(Me.optTaskSched_follower)
		Me.Frame_6.Controls.Add(Me.optTaskSched_now)
		Me.Frame_6.Controls.Add(Me.optTaskSched_monitor)
		Me.Frame_6.Controls.Add(Me.optTaskSched_timed)
		Me.Frame_6.Controls.Add(Me.Label_24)
		Me.Frame_6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_6.Location = New System.Drawing.Point(305, 123)
		Me.Frame_6.Name = "Frame_6"
		Me.Frame_6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_6.Size = New System.Drawing.Size(337, 147)
		Me.Frame_6.TabIndex = 72
		Me.Frame_6.TabStop = False
		Me.Frame_6.Text = "Schedule"
		'
		'cboTaskStartAfter
		'
		Me.cboTaskStartAfter.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboTaskStartAfter.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskStartAfter.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskStartAfter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskStartAfter.Enabled = False
		Me.cboTaskStartAfter.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskStartAfter.Location = New System.Drawing.Point(144, 55)
		Me.cboTaskStartAfter.Name = "cboTaskStartAfter"
		Me.cboTaskStartAfter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskStartAfter.Size = New System.Drawing.Size(177, 21)
		Me.cboTaskStartAfter.TabIndex = 104
		'
		'optTaskSched_after
		'
		Me.optTaskSched_after.BackColor = System.Drawing.SystemColors.Control
		Me.optTaskSched_after.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTaskSched_after.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTaskSched_after.Location = New System.Drawing.Point(12, 56)
		Me.optTaskSched_after.Name = "optTaskSched_after"
		Me.optTaskSched_after.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTaskSched_after.Size = New System.Drawing.Size(134, 17)
		Me.optTaskSched_after.TabIndex = 103
		Me.optTaskSched_after.TabStop = True
		Me.optTaskSched_after.Text = "Start on completion of"
		Me.optTaskSched_after.UseVisualStyleBackColor = False
		'
		'TaskDateTimePicker
		'
		Me.TaskDateTimePicker.CustomFormat = "ddMMMMyyyy - HH:mm"
		Me.TaskDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.TaskDateTimePicker.Location = New System.Drawing.Point(121, 33)
		Me.TaskDateTimePicker.Name = "TaskDateTimePicker"
		Me.TaskDateTimePicker.ShowUpDown = True
		Me.TaskDateTimePicker.Size = New System.Drawing.Size(200, 20)
		Me.TaskDateTimePicker.TabIndex = 19
		'
		'cboTaskSearchPriority
		'
		Me.cboTaskSearchPriority.BackColor = System.Drawing.SystemColors.Window
		Me.cboTaskSearchPriority.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboTaskSearchPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboTaskSearchPriority.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboTaskSearchPriority.Location = New System.Drawing.Point(264, 95)
		Me.cboTaskSearchPriority.Name = "cboTaskSearchPriority"
		Me.cboTaskSearchPriority.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboTaskSearchPriority.Size = New System.Drawing.Size(57, 21)
		Me.cboTaskSearchPriority.TabIndex = 22
		'
		'optTaskSched_follower
		'
		Me.optTaskSched_follower.BackColor = System.Drawing.SystemColors.Control
		Me.optTaskSched_follower.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTaskSched_follower.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTaskSched_follower.Location = New System.Drawing.Point(12, 96)
		Me.optTaskSched_follower.Name = "optTaskSched_follower"
		Me.optTaskSched_follower.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTaskSched_follower.Size = New System.Drawing.Size(126, 17)
		Me.optTaskSched_follower.TabIndex = 21
		Me.optTaskSched_follower.TabStop = True
		Me.optTaskSched_follower.Text = "Follow-up"
		Me.optTaskSched_follower.UseVisualStyleBackColor = False
		'
		'optTaskSched_now
		'
		Me.optTaskSched_now.BackColor = System.Drawing.SystemColors.Control
		Me.optTaskSched_now.Checked = True
		Me.optTaskSched_now.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTaskSched_now.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTaskSched_now.Location = New System.Drawing.Point(12, 16)
		Me.optTaskSched_now.Name = "optTaskSched_now"
		Me.optTaskSched_now.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTaskSched_now.Size = New System.Drawing.Size(126, 17)
		Me.optTaskSched_now.TabIndex = 17
		Me.optTaskSched_now.TabStop = True
		Me.optTaskSched_now.Text = "Start now"
		Me.optTaskSched_now.UseVisualStyleBackColor = False
		'
		'optTaskSched_monitor
		'
		Me.optTaskSched_monitor.BackColor = System.Drawing.SystemColors.Control
		Me.optTaskSched_monitor.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTaskSched_monitor.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTaskSched_monitor.Location = New System.Drawing.Point(12, 76)
		Me.optTaskSched_monitor.Name = "optTaskSched_monitor"
		Me.optTaskSched_monitor.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTaskSched_monitor.Size = New System.Drawing.Size(126, 17)
		Me.optTaskSched_monitor.TabIndex = 20
		Me.optTaskSched_monitor.TabStop = True
		Me.optTaskSched_monitor.Text = "Real-time monitor"
		Me.optTaskSched_monitor.UseVisualStyleBackColor = False
		'
		'optTaskSched_timed
		'
		Me.optTaskSched_timed.BackColor = System.Drawing.SystemColors.Control
		Me.optTaskSched_timed.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTaskSched_timed.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTaskSched_timed.Location = New System.Drawing.Point(12, 36)
		Me.optTaskSched_timed.Name = "optTaskSched_timed"
		Me.optTaskSched_timed.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTaskSched_timed.Size = New System.Drawing.Size(102, 17)
		Me.optTaskSched_timed.TabIndex = 18
		Me.optTaskSched_timed.TabStop = True
		Me.optTaskSched_timed.Text = "Start at"
		Me.optTaskSched_timed.UseVisualStyleBackColor = False
		'
		'Label_24
		'
		Me.Label_24.BackColor = System.Drawing.SystemColors.Control
		Me.Label_24.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_24.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_24.Location = New System.Drawing.Point(176, 99)
		Me.Label_24.Name = "Label_24"
		Me.Label_24.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_24.Size = New System.Drawing.Size(81, 17)
		Me.Label_24.TabIndex = 102
		Me.Label_24.Text = "Search priority"
		Me.Label_24.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'_tabMain_TabPage3
		'
		Me._tabMain_TabPage3.Controls.Add(Me.Frame_0)
		Me._tabMain_TabPage3.Controls.Add(Me.Frame_1)
		Me._tabMain_TabPage3.Controls.Add(Me.Frame_2)
		Me._tabMain_TabPage3.Location = New System.Drawing.Point(4, 22)
		Me._tabMain_TabPage3.Name = "_tabMain_TabPage3"
		Me._tabMain_TabPage3.Size = New System.Drawing.Size(659, 455)
		Me._tabMain_TabPage3.TabIndex = 3
		Me._tabMain_TabPage3.Text = "Parameter Editor"
		Me._tabMain_TabPage3.UseVisualStyleBackColor = True
		'
		'Frame_0
		'
		Me.Frame_0.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.Frame_0.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_0.Controls.Add(Me.cmdParamSave)
		Me.Frame_0.Controls.Add(Me.cmdParamOpen)
		Me.Frame_0.Controls.Add(Me.cmdParamSaveAs)
		Me.Frame_0.Controls.Add(Me.cmdParamNew)
		Me.Frame_0.Controls.Add(Me.lblParamPfile)
		Me.Frame_0.Controls.Add(Me.Label_15)
		Me.Frame_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_0.Location = New System.Drawing.Point(14, 13)
		Me.Frame_0.Name = "Frame_0"
		Me.Frame_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_0.Size = New System.Drawing.Size(630, 49)
		Me.Frame_0.TabIndex = 47
		Me.Frame_0.TabStop = False
		Me.Frame_0.Text = "Parameter set"
		'
		'cmdParamSave
		'
		Me.cmdParamSave.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamSave.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamSave.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamSave.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamSave.Location = New System.Drawing.Point(480, 16)
		Me.cmdParamSave.Name = "cmdParamSave"
		Me.cmdParamSave.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamSave.Size = New System.Drawing.Size(65, 25)
		Me.cmdParamSave.TabIndex = 27
		Me.cmdParamSave.Text = "Save"
		Me.cmdParamSave.UseVisualStyleBackColor = False
		'
		'cmdParamOpen
		'
		Me.cmdParamOpen.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamOpen.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamOpen.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamOpen.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamOpen.Location = New System.Drawing.Point(410, 16)
		Me.cmdParamOpen.Name = "cmdParamOpen"
		Me.cmdParamOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamOpen.Size = New System.Drawing.Size(65, 25)
		Me.cmdParamOpen.TabIndex = 26
		Me.cmdParamOpen.Text = "Open ..."
		Me.cmdParamOpen.UseVisualStyleBackColor = False
		'
		'cmdParamSaveAs
		'
		Me.cmdParamSaveAs.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamSaveAs.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamSaveAs.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamSaveAs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamSaveAs.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamSaveAs.Location = New System.Drawing.Point(551, 16)
		Me.cmdParamSaveAs.Name = "cmdParamSaveAs"
		Me.cmdParamSaveAs.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamSaveAs.Size = New System.Drawing.Size(71, 25)
		Me.cmdParamSaveAs.TabIndex = 28
		Me.cmdParamSaveAs.Text = "Save As ..."
		Me.cmdParamSaveAs.UseVisualStyleBackColor = False
		'
		'cmdParamNew
		'
		Me.cmdParamNew.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamNew.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamNew.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamNew.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamNew.Location = New System.Drawing.Point(341, 16)
		Me.cmdParamNew.Name = "cmdParamNew"
		Me.cmdParamNew.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamNew.Size = New System.Drawing.Size(65, 25)
		Me.cmdParamNew.TabIndex = 25
		Me.cmdParamNew.Text = "New"
		Me.cmdParamNew.UseVisualStyleBackColor = False
		'
		'lblParamPfile
		'
		Me.lblParamPfile.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.lblParamPfile.BackColor = System.Drawing.SystemColors.Control
		Me.lblParamPfile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblParamPfile.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblParamPfile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblParamPfile.Location = New System.Drawing.Point(80, 19)
		Me.lblParamPfile.Name = "lblParamPfile"
		Me.lblParamPfile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblParamPfile.Size = New System.Drawing.Size(254, 19)
		Me.lblParamPfile.TabIndex = 77
		'
		'Label_15
		'
		Me.Label_15.BackColor = System.Drawing.SystemColors.Control
		Me.Label_15.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_15.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_15.Location = New System.Drawing.Point(8, 20)
		Me.Label_15.Name = "Label_15"
		Me.Label_15.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_15.Size = New System.Drawing.Size(65, 17)
		Me.Label_15.TabIndex = 67
		Me.Label_15.Text = "Filename:"
		Me.Label_15.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame_1
		'
		Me.Frame_1.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_1.Controls.Add(Me.cmdParamDB)
		Me.Frame_1.Controls.Add(Me.cmdParamMODS)
		Me.Frame_1.Controls.Add(Me.lstParamDB)
		Me.Frame_1.Controls.Add(Me.cboParamPEP_ISOTOPE_ERROR)
		Me.Frame_1.Controls.Add(Me.cboParamCHARGE)
		Me.Frame_1.Controls.Add(Me.chkParamDECOY)
		Me.Frame_1.Controls.Add(Me.cboParamOPTIONS)
		Me.Frame_1.Controls.Add(Me.txtParamTOL)
		Me.Frame_1.Controls.Add(Me.cboParamTAXONOMY)
		Me.Frame_1.Controls.Add(Me.cboParamTOLU)
		Me.Frame_1.Controls.Add(Me.txtParamSEG)
		Me.Frame_1.Controls.Add(Me.cboParamREPORT)
		Me.Frame_1.Controls.Add(Me.optParamMASS_avg)
		Me.Frame_1.Controls.Add(Me.optParamMASS_mono)
		Me.Frame_1.Controls.Add(Me.lstParamIT_MODS)
		Me.Frame_1.Controls.Add(Me.lstParamMODS)
		Me.Frame_1.Controls.Add(Me.cboParamPFA)
		Me.Frame_1.Controls.Add(Me.cboParamCLE)
		Me.Frame_1.Controls.Add(Me.txtParamCOM)
		Me.Frame_1.Controls.Add(Me.txtParamUSEREMAIL)
		Me.Frame_1.Controls.Add(Me.txtParamUSERNAME)
		Me.Frame_1.Controls.Add(Me.Label_11)
		Me.Frame_1.Controls.Add(Me.Label_25)
		Me.Frame_1.Controls.Add(Me.Label_14)
		Me.Frame_1.Controls.Add(Me.Label_13)
		Me.Frame_1.Controls.Add(Me.Label_12)
		Me.Frame_1.Controls.Add(Me.Label_10)
		Me.Frame_1.Controls.Add(Me.Label_9)
		Me.Frame_1.Controls.Add(Me.Label_8)
		Me.Frame_1.Controls.Add(Me.Label_7)
		Me.Frame_1.Controls.Add(Me.Label_6)
		Me.Frame_1.Controls.Add(Me.Label_5)
		Me.Frame_1.Controls.Add(Me.Label_4)
		Me.Frame_1.Controls.Add(Me.Label_3)
		Me.Frame_1.Controls.Add(Me.Label_2)
		Me.Frame_1.Controls.Add(Me.Label_1)
		Me.Frame_1.Controls.Add(Me.Label_0)
		Me.Frame_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_1.Location = New System.Drawing.Point(14, 67)
		Me.Frame_1.Name = "Frame_1"
		Me.Frame_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_1.Size = New System.Drawing.Size(630, 279)
		Me.Frame_1.TabIndex = 48
		Me.Frame_1.TabStop = False
		Me.Frame_1.Text = "All Searches"
		'
		'cmdParamDB
		'
		Me.cmdParamDB.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamDB.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamDB.Location = New System.Drawing.Point(277, 99)
		Me.cmdParamDB.Name = "cmdParamDB"
		Me.cmdParamDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamDB.Size = New System.Drawing.Size(121, 25)
		Me.cmdParamDB.TabIndex = 115
		Me.cmdParamDB.Text = "Select Databases"
		Me.cmdParamDB.UseVisualStyleBackColor = False
		'
		'cmdParamMODS
		'
		Me.cmdParamMODS.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdParamMODS.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamMODS.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamMODS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamMODS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamMODS.Location = New System.Drawing.Point(277, 153)
		Me.cmdParamMODS.Name = "cmdParamMODS"
		Me.cmdParamMODS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamMODS.Size = New System.Drawing.Size(121, 25)
		Me.cmdParamMODS.TabIndex = 114
		Me.cmdParamMODS.Text = "Select Modifications"
		Me.cmdParamMODS.UseVisualStyleBackColor = False
		'
		'lstParamDB
		'
		Me.lstParamDB.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.lstParamDB.BackColor = System.Drawing.SystemColors.Window
		Me.lstParamDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstParamDB.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstParamDB.Location = New System.Drawing.Point(98, 99)
		Me.lstParamDB.Name = "lstParamDB"
		Me.lstParamDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstParamDB.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.lstParamDB.Size = New System.Drawing.Size(168, 30)
		Me.lstParamDB.TabIndex = 113
		'
		'cboParamPEP_ISOTOPE_ERROR
		'
		Me.cboParamPEP_ISOTOPE_ERROR.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamPEP_ISOTOPE_ERROR.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamPEP_ISOTOPE_ERROR.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamPEP_ISOTOPE_ERROR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamPEP_ISOTOPE_ERROR.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamPEP_ISOTOPE_ERROR.Location = New System.Drawing.Point(573, 240)
		Me.cboParamPEP_ISOTOPE_ERROR.Name = "cboParamPEP_ISOTOPE_ERROR"
		Me.cboParamPEP_ISOTOPE_ERROR.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamPEP_ISOTOPE_ERROR.Size = New System.Drawing.Size(41, 21)
		Me.cboParamPEP_ISOTOPE_ERROR.TabIndex = 112
		'
		'cboParamCHARGE
		'
		Me.cboParamCHARGE.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamCHARGE.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamCHARGE.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamCHARGE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamCHARGE.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamCHARGE.Location = New System.Drawing.Point(517, 208)
		Me.cboParamCHARGE.Name = "cboParamCHARGE"
		Me.cboParamCHARGE.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamCHARGE.Size = New System.Drawing.Size(97, 21)
		Me.cboParamCHARGE.TabIndex = 110
		'
		'chkParamDECOY
		'
		Me.chkParamDECOY.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.chkParamDECOY.BackColor = System.Drawing.SystemColors.Control
		Me.chkParamDECOY.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkParamDECOY.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkParamDECOY.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkParamDECOY.Location = New System.Drawing.Point(277, 130)
		Me.chkParamDECOY.Name = "chkParamDECOY"
		Me.chkParamDECOY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkParamDECOY.Size = New System.Drawing.Size(105, 17)
		Me.chkParamDECOY.TabIndex = 105
		Me.chkParamDECOY.Text = "Decoy"
		Me.chkParamDECOY.UseVisualStyleBackColor = False
		'
		'cboParamOPTIONS
		'
		Me.cboParamOPTIONS.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamOPTIONS.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamOPTIONS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamOPTIONS.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamOPTIONS.Location = New System.Drawing.Point(304, 0)
		Me.cboParamOPTIONS.Name = "cboParamOPTIONS"
		Me.cboParamOPTIONS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamOPTIONS.Size = New System.Drawing.Size(49, 21)
		Me.cboParamOPTIONS.TabIndex = 96
		Me.cboParamOPTIONS.Visible = False
		'
		'txtParamTOL
		'
		Me.txtParamTOL.AcceptsReturn = True
		Me.txtParamTOL.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.txtParamTOL.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamTOL.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamTOL.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamTOL.Location = New System.Drawing.Point(405, 241)
		Me.txtParamTOL.MaxLength = 0
		Me.txtParamTOL.Name = "txtParamTOL"
		Me.txtParamTOL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamTOL.Size = New System.Drawing.Size(49, 20)
		Me.txtParamTOL.TabIndex = 65
		'
		'cboParamTAXONOMY
		'
		Me.cboParamTAXONOMY.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboParamTAXONOMY.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamTAXONOMY.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamTAXONOMY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamTAXONOMY.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamTAXONOMY.Location = New System.Drawing.Point(98, 72)
		Me.cboParamTAXONOMY.Name = "cboParamTAXONOMY"
		Me.cboParamTAXONOMY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamTAXONOMY.Size = New System.Drawing.Size(316, 21)
		Me.cboParamTAXONOMY.TabIndex = 32
		'
		'cboParamTOLU
		'
		Me.cboParamTOLU.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamTOLU.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamTOLU.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamTOLU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamTOLU.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamTOLU.Location = New System.Drawing.Point(461, 240)
		Me.cboParamTOLU.Name = "cboParamTOLU"
		Me.cboParamTOLU.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamTOLU.Size = New System.Drawing.Size(65, 21)
		Me.cboParamTOLU.TabIndex = 41
		'
		'txtParamSEG
		'
		Me.txtParamSEG.AcceptsReturn = True
		Me.txtParamSEG.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.txtParamSEG.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamSEG.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamSEG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamSEG.Location = New System.Drawing.Point(509, 103)
		Me.txtParamSEG.MaxLength = 0
		Me.txtParamSEG.Name = "txtParamSEG"
		Me.txtParamSEG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamSEG.Size = New System.Drawing.Size(73, 20)
		Me.txtParamSEG.TabIndex = 40
		'
		'cboParamREPORT
		'
		Me.cboParamREPORT.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamREPORT.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamREPORT.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamREPORT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamREPORT.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamREPORT.Location = New System.Drawing.Point(509, 73)
		Me.cboParamREPORT.Name = "cboParamREPORT"
		Me.cboParamREPORT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamREPORT.Size = New System.Drawing.Size(73, 21)
		Me.cboParamREPORT.TabIndex = 33
		'
		'optParamMASS_avg
		'
		Me.optParamMASS_avg.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.optParamMASS_avg.BackColor = System.Drawing.SystemColors.Control
		Me.optParamMASS_avg.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.optParamMASS_avg.Cursor = System.Windows.Forms.Cursors.Default
		Me.optParamMASS_avg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optParamMASS_avg.Location = New System.Drawing.Point(277, 208)
		Me.optParamMASS_avg.Name = "optParamMASS_avg"
		Me.optParamMASS_avg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optParamMASS_avg.Size = New System.Drawing.Size(105, 17)
		Me.optParamMASS_avg.TabIndex = 39
		Me.optParamMASS_avg.TabStop = True
		Me.optParamMASS_avg.Text = "Average"
		Me.optParamMASS_avg.UseVisualStyleBackColor = False
		'
		'optParamMASS_mono
		'
		Me.optParamMASS_mono.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.optParamMASS_mono.BackColor = System.Drawing.SystemColors.Control
		Me.optParamMASS_mono.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.optParamMASS_mono.Cursor = System.Windows.Forms.Cursors.Default
		Me.optParamMASS_mono.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optParamMASS_mono.Location = New System.Drawing.Point(277, 190)
		Me.optParamMASS_mono.Name = "optParamMASS_mono"
		Me.optParamMASS_mono.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optParamMASS_mono.Size = New System.Drawing.Size(105, 17)
		Me.optParamMASS_mono.TabIndex = 38
		Me.optParamMASS_mono.TabStop = True
		Me.optParamMASS_mono.Text = "Monoisotopic"
		Me.optParamMASS_mono.UseVisualStyleBackColor = False
		'
		'lstParamIT_MODS
		'
		Me.lstParamIT_MODS.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.lstParamIT_MODS.BackColor = System.Drawing.SystemColors.Window
		Me.lstParamIT_MODS.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstParamIT_MODS.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstParamIT_MODS.Location = New System.Drawing.Point(98, 211)
		Me.lstParamIT_MODS.Name = "lstParamIT_MODS"
		Me.lstParamIT_MODS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstParamIT_MODS.Size = New System.Drawing.Size(168, 43)
		Me.lstParamIT_MODS.TabIndex = 37
		'
		'lstParamMODS
		'
		Me.lstParamMODS.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.lstParamMODS.BackColor = System.Drawing.SystemColors.Window
		Me.lstParamMODS.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstParamMODS.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstParamMODS.Location = New System.Drawing.Point(98, 150)
		Me.lstParamMODS.Name = "lstParamMODS"
		Me.lstParamMODS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstParamMODS.Size = New System.Drawing.Size(168, 43)
		Me.lstParamMODS.TabIndex = 36
		'
		'cboParamPFA
		'
		Me.cboParamPFA.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamPFA.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamPFA.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamPFA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamPFA.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamPFA.Location = New System.Drawing.Point(565, 171)
		Me.cboParamPFA.Name = "cboParamPFA"
		Me.cboParamPFA.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamPFA.Size = New System.Drawing.Size(49, 21)
		Me.cboParamPFA.TabIndex = 35
		'
		'cboParamCLE
		'
		Me.cboParamCLE.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.cboParamCLE.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamCLE.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamCLE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamCLE.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamCLE.Location = New System.Drawing.Point(509, 136)
		Me.cboParamCLE.Name = "cboParamCLE"
		Me.cboParamCLE.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamCLE.Size = New System.Drawing.Size(105, 21)
		Me.cboParamCLE.TabIndex = 34
		'
		'txtParamCOM
		'
		Me.txtParamCOM.AcceptsReturn = True
		Me.txtParamCOM.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtParamCOM.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamCOM.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamCOM.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamCOM.Location = New System.Drawing.Point(98, 48)
		Me.txtParamCOM.MaxLength = 0
		Me.txtParamCOM.Name = "txtParamCOM"
		Me.txtParamCOM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamCOM.Size = New System.Drawing.Size(516, 20)
		Me.txtParamCOM.TabIndex = 31
		'
		'txtParamUSEREMAIL
		'
		Me.txtParamUSEREMAIL.AcceptsReturn = True
		Me.txtParamUSEREMAIL.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtParamUSEREMAIL.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamUSEREMAIL.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamUSEREMAIL.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamUSEREMAIL.Location = New System.Drawing.Point(395, 23)
		Me.txtParamUSEREMAIL.MaxLength = 0
		Me.txtParamUSEREMAIL.Name = "txtParamUSEREMAIL"
		Me.txtParamUSEREMAIL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamUSEREMAIL.Size = New System.Drawing.Size(219, 20)
		Me.txtParamUSEREMAIL.TabIndex = 30
		'
		'txtParamUSERNAME
		'
		Me.txtParamUSERNAME.AcceptsReturn = True
		Me.txtParamUSERNAME.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamUSERNAME.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamUSERNAME.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamUSERNAME.Location = New System.Drawing.Point(98, 23)
		Me.txtParamUSERNAME.MaxLength = 0
		Me.txtParamUSERNAME.Name = "txtParamUSERNAME"
		Me.txtParamUSERNAME.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamUSERNAME.Size = New System.Drawing.Size(199, 20)
		Me.txtParamUSERNAME.TabIndex = 29
		'
		'Label_11
		'
		Me.Label_11.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_11.BackColor = System.Drawing.SystemColors.Control
		Me.Label_11.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_11.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_11.Location = New System.Drawing.Point(410, 210)
		Me.Label_11.Name = "Label_11"
		Me.Label_11.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_11.Size = New System.Drawing.Size(100, 17)
		Me.Label_11.TabIndex = 111
		Me.Label_11.Text = "Peptide charge"
		Me.Label_11.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_25
		'
		Me.Label_25.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_25.BackColor = System.Drawing.SystemColors.Control
		Me.Label_25.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_25.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_25.Location = New System.Drawing.Point(525, 242)
		Me.Label_25.Name = "Label_25"
		Me.Label_25.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_25.Size = New System.Drawing.Size(41, 17)
		Me.Label_25.TabIndex = 109
		Me.Label_25.Text = "# 13C"
		Me.Label_25.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_14
		'
		Me.Label_14.BackColor = System.Drawing.SystemColors.Control
		Me.Label_14.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_14.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_14.Location = New System.Drawing.Point(16, 75)
		Me.Label_14.Name = "Label_14"
		Me.Label_14.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_14.Size = New System.Drawing.Size(76, 17)
		Me.Label_14.TabIndex = 63
		Me.Label_14.Text = "Taxonomy"
		Me.Label_14.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_13
		'
		Me.Label_13.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_13.BackColor = System.Drawing.SystemColors.Control
		Me.Label_13.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_13.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_13.Location = New System.Drawing.Point(423, 75)
		Me.Label_13.Name = "Label_13"
		Me.Label_13.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_13.Size = New System.Drawing.Size(79, 17)
		Me.Label_13.TabIndex = 62
		Me.Label_13.Text = "Report top"
		Me.Label_13.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_12
		'
		Me.Label_12.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_12.BackColor = System.Drawing.SystemColors.Control
		Me.Label_12.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_12.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_12.Location = New System.Drawing.Point(420, 174)
		Me.Label_12.Name = "Label_12"
		Me.Label_12.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_12.Size = New System.Drawing.Size(139, 18)
		Me.Label_12.TabIndex = 61
		Me.Label_12.Text = "Max. missed cleavages"
		Me.Label_12.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_10
		'
		Me.Label_10.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_10.BackColor = System.Drawing.SystemColors.Control
		Me.Label_10.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_10.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_10.Location = New System.Drawing.Point(589, 75)
		Me.Label_10.Name = "Label_10"
		Me.Label_10.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_10.Size = New System.Drawing.Size(25, 17)
		Me.Label_10.TabIndex = 60
		Me.Label_10.Text = "hits"
		Me.Label_10.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_9
		'
		Me.Label_9.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_9.BackColor = System.Drawing.SystemColors.Control
		Me.Label_9.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_9.Location = New System.Drawing.Point(325, 242)
		Me.Label_9.Name = "Label_9"
		Me.Label_9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_9.Size = New System.Drawing.Size(73, 17)
		Me.Label_9.TabIndex = 59
		Me.Label_9.Text = "Peptide tol. ±"
		Me.Label_9.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_8
		'
		Me.Label_8.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_8.BackColor = System.Drawing.SystemColors.Control
		Me.Label_8.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_8.Location = New System.Drawing.Point(589, 104)
		Me.Label_8.Name = "Label_8"
		Me.Label_8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_8.Size = New System.Drawing.Size(25, 17)
		Me.Label_8.TabIndex = 58
		Me.Label_8.Text = "kDa"
		Me.Label_8.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_7
		'
		Me.Label_7.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_7.BackColor = System.Drawing.SystemColors.Control
		Me.Label_7.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_7.Location = New System.Drawing.Point(429, 138)
		Me.Label_7.Name = "Label_7"
		Me.Label_7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_7.Size = New System.Drawing.Size(65, 17)
		Me.Label_7.TabIndex = 57
		Me.Label_7.Text = "Enzyme"
		Me.Label_7.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_6
		'
		Me.Label_6.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.Label_6.BackColor = System.Drawing.SystemColors.Control
		Me.Label_6.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_6.Location = New System.Drawing.Point(8, 214)
		Me.Label_6.Name = "Label_6"
		Me.Label_6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_6.Size = New System.Drawing.Size(84, 33)
		Me.Label_6.TabIndex = 56
		Me.Label_6.Text = "Variable modifications"
		Me.Label_6.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_5
		'
		Me.Label_5.BackColor = System.Drawing.SystemColors.Control
		Me.Label_5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_5.Location = New System.Drawing.Point(304, 24)
		Me.Label_5.Name = "Label_5"
		Me.Label_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_5.Size = New System.Drawing.Size(89, 19)
		Me.Label_5.TabIndex = 55
		Me.Label_5.Text = "User email"
		Me.Label_5.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_4
		'
		Me.Label_4.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.Label_4.BackColor = System.Drawing.SystemColors.Control
		Me.Label_4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_4.Location = New System.Drawing.Point(413, 104)
		Me.Label_4.Name = "Label_4"
		Me.Label_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_4.Size = New System.Drawing.Size(89, 17)
		Me.Label_4.TabIndex = 54
		Me.Label_4.Text = "Protein mass"
		Me.Label_4.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_3
		'
		Me.Label_3.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.Label_3.BackColor = System.Drawing.SystemColors.Control
		Me.Label_3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_3.Location = New System.Drawing.Point(8, 155)
		Me.Label_3.Name = "Label_3"
		Me.Label_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_3.Size = New System.Drawing.Size(84, 33)
		Me.Label_3.TabIndex = 53
		Me.Label_3.Text = "Fixed modifications"
		Me.Label_3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_2
		'
		Me.Label_2.BackColor = System.Drawing.SystemColors.Control
		Me.Label_2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_2.Location = New System.Drawing.Point(8, 50)
		Me.Label_2.Name = "Label_2"
		Me.Label_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_2.Size = New System.Drawing.Size(84, 17)
		Me.Label_2.TabIndex = 52
		Me.Label_2.Text = "Search title"
		Me.Label_2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_1
		'
		Me.Label_1.BackColor = System.Drawing.SystemColors.Control
		Me.Label_1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_1.Location = New System.Drawing.Point(8, 104)
		Me.Label_1.Name = "Label_1"
		Me.Label_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_1.Size = New System.Drawing.Size(84, 17)
		Me.Label_1.TabIndex = 51
		Me.Label_1.Text = "Databases"
		Me.Label_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_0
		'
		Me.Label_0.BackColor = System.Drawing.SystemColors.Control
		Me.Label_0.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_0.Location = New System.Drawing.Point(8, 24)
		Me.Label_0.Name = "Label_0"
		Me.Label_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_0.Size = New System.Drawing.Size(84, 17)
		Me.Label_0.TabIndex = 50
		Me.Label_0.Text = "User name"
		Me.Label_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame_2
		'
		Me.Frame_2.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.Frame_2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame_2.Controls.Add(Me.cmdParamMLOptions)
		Me.Frame_2.Controls.Add(Me.chkParamPERCOLATE)
		Me.Frame_2.Controls.Add(Me.cmdParamETModClasses)
		Me.Frame_2.Controls.Add(Me.cboParamTARGET_FDR_PERCENT)
		Me.Frame_2.Controls.Add(Me.Label_28)
		Me.Frame_2.Controls.Add(Me.cboParamCrossLinking)
		Me.Frame_2.Controls.Add(Me.Label_27)
		Me.Frame_2.Controls.Add(Me.chkParamERRORTOLERANT)
		Me.Frame_2.Controls.Add(Me.cboParamQUANTITATION)
		Me.Frame_2.Controls.Add(Me.cboParamINSTRUMENT)
		Me.Frame_2.Controls.Add(Me.chkParamSEARCH)
		Me.Frame_2.Controls.Add(Me.cboParamFORMAT)
		Me.Frame_2.Controls.Add(Me.txtParamITOL)
		Me.Frame_2.Controls.Add(Me.cboParamITOLU)
		Me.Frame_2.Controls.Add(Me.Label_26)
		Me.Frame_2.Controls.Add(Me.Label_22)
		Me.Frame_2.Controls.Add(Me.Label_19)
		Me.Frame_2.Controls.Add(Me.Label_18)
		Me.Frame_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame_2.Location = New System.Drawing.Point(14, 352)
		Me.Frame_2.Name = "Frame_2"
		Me.Frame_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame_2.Size = New System.Drawing.Size(630, 95)
		Me.Frame_2.TabIndex = 49
		Me.Frame_2.TabStop = False
		Me.Frame_2.Text = "MS/MS"
		'
		'cmdParamMLOptions
		'
		Me.cmdParamMLOptions.Location = New System.Drawing.Point(277, 66)
		Me.cmdParamMLOptions.Name = "cmdParamMLOptions"
		Me.cmdParamMLOptions.Size = New System.Drawing.Size(76, 23)
		Me.cmdParamMLOptions.TabIndex = 118
		Me.cmdParamMLOptions.Text = "Features"
		Me.cmdParamMLOptions.UseVisualStyleBackColor = True
		'
		'cmdParamETModClasses
		'
		Me.cmdParamETModClasses.BackColor = System.Drawing.SystemColors.Control
		Me.cmdParamETModClasses.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdParamETModClasses.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdParamETModClasses.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdParamETModClasses.Location = New System.Drawing.Point(142, 39)
		Me.cmdParamETModClasses.Name = "cmdParamETModClasses"
		Me.cmdParamETModClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdParamETModClasses.Size = New System.Drawing.Size(121, 25)
		Me.cmdParamETModClasses.TabIndex = 116
		Me.cmdParamETModClasses.Text = "Select Classes"
		Me.cmdParamETModClasses.UseVisualStyleBackColor = False
		'
		'cboParamTARGET_FDR_PERCENT
		'
		Me.cboParamTARGET_FDR_PERCENT.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamTARGET_FDR_PERCENT.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamTARGET_FDR_PERCENT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamTARGET_FDR_PERCENT.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamTARGET_FDR_PERCENT.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.cboParamTARGET_FDR_PERCENT.Location = New System.Drawing.Point(72, 68)
		Me.cboParamTARGET_FDR_PERCENT.Name = "cboParamTARGET_FDR_PERCENT"
		Me.cboParamTARGET_FDR_PERCENT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamTARGET_FDR_PERCENT.Size = New System.Drawing.Size(74, 21)
		Me.cboParamTARGET_FDR_PERCENT.TabIndex = 111
		'
		'Label_28
		'
		Me.Label_28.BackColor = System.Drawing.SystemColors.Control
		Me.Label_28.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_28.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_28.Location = New System.Drawing.Point(8, 69)
		Me.Label_28.Name = "Label_28"
		Me.Label_28.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_28.Size = New System.Drawing.Size(65, 17)
		Me.Label_28.TabIndex = 112
		Me.Label_28.Text = "Target FDR"
		Me.Label_28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboParamCrossLinking
		'
		Me.cboParamCrossLinking.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboParamCrossLinking.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamCrossLinking.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamCrossLinking.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamCrossLinking.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamCrossLinking.Location = New System.Drawing.Point(509, 68)
		Me.cboParamCrossLinking.Name = "cboParamCrossLinking"
		Me.cboParamCrossLinking.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamCrossLinking.Size = New System.Drawing.Size(105, 21)
		Me.cboParamCrossLinking.TabIndex = 109
		'
		'Label_27
		'
		Me.Label_27.BackColor = System.Drawing.SystemColors.Control
		Me.Label_27.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_27.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_27.Location = New System.Drawing.Point(439, 69)
		Me.Label_27.Name = "Label_27"
		Me.Label_27.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_27.Size = New System.Drawing.Size(65, 17)
		Me.Label_27.TabIndex = 110
		Me.Label_27.Text = "Crosslinking"
		Me.Label_27.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'chkParamERRORTOLERANT
		'
		Me.chkParamERRORTOLERANT.BackColor = System.Drawing.SystemColors.Control
		Me.chkParamERRORTOLERANT.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkParamERRORTOLERANT.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkParamERRORTOLERANT.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkParamERRORTOLERANT.Location = New System.Drawing.Point(8, 42)
		Me.chkParamERRORTOLERANT.Name = "chkParamERRORTOLERANT"
		Me.chkParamERRORTOLERANT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkParamERRORTOLERANT.Size = New System.Drawing.Size(129, 17)
		Me.chkParamERRORTOLERANT.TabIndex = 108
		Me.chkParamERRORTOLERANT.Text = "Error tolerant search"
		Me.chkParamERRORTOLERANT.UseVisualStyleBackColor = False
		'
		'cboParamQUANTITATION
		'
		Me.cboParamQUANTITATION.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboParamQUANTITATION.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamQUANTITATION.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamQUANTITATION.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamQUANTITATION.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamQUANTITATION.Location = New System.Drawing.Point(509, 42)
		Me.cboParamQUANTITATION.Name = "cboParamQUANTITATION"
		Me.cboParamQUANTITATION.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamQUANTITATION.Size = New System.Drawing.Size(105, 21)
		Me.cboParamQUANTITATION.TabIndex = 106
		'
		'cboParamINSTRUMENT
		'
		Me.cboParamINSTRUMENT.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
		Me.cboParamINSTRUMENT.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamINSTRUMENT.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamINSTRUMENT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamINSTRUMENT.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamINSTRUMENT.Location = New System.Drawing.Point(509, 16)
		Me.cboParamINSTRUMENT.Name = "cboParamINSTRUMENT"
		Me.cboParamINSTRUMENT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamINSTRUMENT.Size = New System.Drawing.Size(105, 21)
		Me.cboParamINSTRUMENT.TabIndex = 97
		'
		'chkParamSEARCH
		'
		Me.chkParamSEARCH.BackColor = System.Drawing.SystemColors.Control
		Me.chkParamSEARCH.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkParamSEARCH.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkParamSEARCH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkParamSEARCH.Location = New System.Drawing.Point(8, 18)
		Me.chkParamSEARCH.Name = "chkParamSEARCH"
		Me.chkParamSEARCH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkParamSEARCH.Size = New System.Drawing.Size(129, 17)
		Me.chkParamSEARCH.TabIndex = 42
		Me.chkParamSEARCH.Text = "MS/MS Ions search"
		Me.chkParamSEARCH.UseVisualStyleBackColor = False
		'
		'cboParamFORMAT
		'
		Me.cboParamFORMAT.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamFORMAT.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamFORMAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamFORMAT.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamFORMAT.Location = New System.Drawing.Point(209, 16)
		Me.cboParamFORMAT.Name = "cboParamFORMAT"
		Me.cboParamFORMAT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamFORMAT.Size = New System.Drawing.Size(143, 21)
		Me.cboParamFORMAT.TabIndex = 43
		'
		'txtParamITOL
		'
		Me.txtParamITOL.AcceptsReturn = True
		Me.txtParamITOL.BackColor = System.Drawing.SystemColors.Window
		Me.txtParamITOL.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtParamITOL.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtParamITOL.Location = New System.Drawing.Point(356, 43)
		Me.txtParamITOL.MaxLength = 0
		Me.txtParamITOL.Name = "txtParamITOL"
		Me.txtParamITOL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtParamITOL.Size = New System.Drawing.Size(28, 20)
		Me.txtParamITOL.TabIndex = 44
		'
		'cboParamITOLU
		'
		Me.cboParamITOLU.BackColor = System.Drawing.SystemColors.Window
		Me.cboParamITOLU.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboParamITOLU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboParamITOLU.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboParamITOLU.Location = New System.Drawing.Point(388, 43)
		Me.cboParamITOLU.Name = "cboParamITOLU"
		Me.cboParamITOLU.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboParamITOLU.Size = New System.Drawing.Size(49, 21)
		Me.cboParamITOLU.TabIndex = 45
		'
		'Label_26
		'
		Me.Label_26.BackColor = System.Drawing.SystemColors.Control
		Me.Label_26.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_26.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_26.Location = New System.Drawing.Point(439, 42)
		Me.Label_26.Name = "Label_26"
		Me.Label_26.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_26.Size = New System.Drawing.Size(65, 17)
		Me.Label_26.TabIndex = 107
		Me.Label_26.Text = "Quantitation"
		Me.Label_26.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_22
		'
		Me.Label_22.BackColor = System.Drawing.SystemColors.Control
		Me.Label_22.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_22.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_22.Location = New System.Drawing.Point(439, 16)
		Me.Label_22.Name = "Label_22"
		Me.Label_22.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_22.Size = New System.Drawing.Size(65, 17)
		Me.Label_22.TabIndex = 98
		Me.Label_22.Text = "Instrument"
		Me.Label_22.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_19
		'
		Me.Label_19.BackColor = System.Drawing.SystemColors.Control
		Me.Label_19.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_19.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_19.Location = New System.Drawing.Point(279, 45)
		Me.Label_19.Name = "Label_19"
		Me.Label_19.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_19.Size = New System.Drawing.Size(73, 17)
		Me.Label_19.TabIndex = 66
		Me.Label_19.Text = "MS/MS tol. ±"
		Me.Label_19.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label_18
		'
		Me.Label_18.BackColor = System.Drawing.SystemColors.Control
		Me.Label_18.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label_18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label_18.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label_18.Location = New System.Drawing.Point(139, 20)
		Me.Label_18.Name = "Label_18"
		Me.Label_18.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label_18.Size = New System.Drawing.Size(64, 17)
		Me.Label_18.TabIndex = 64
		Me.Label_18.Text = "Data format"
		Me.Label_18.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'tmrRefresh
		'
		Me.tmrRefresh.Interval = 60000
		'
		'_tmrJob_0
		'
		Me._tmrJob_0.Interval = 30000
		'
		'WebBrowser
		'
		Me.WebBrowser.AllowWebBrowserDrop = False
		Me.WebBrowser.Location = New System.Drawing.Point(48, 117)
		Me.WebBrowser.Name = "WebBrowser"
		Me.WebBrowser.Size = New System.Drawing.Size(209, 233)
		Me.WebBrowser.TabIndex = 95
		Me.WebBrowser.TabStop = False
		'
		'MainMenu1
		'
		Me.HelpProvider1.SetHelpKeyword(Me.MainMenu1, "")
		Me.HelpProvider1.SetHelpString(Me.MainMenu1, "")
		Me.MainMenu1.ImageScalingSize = New System.Drawing.Size(32, 32)
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuHelp, Me.mnuAction})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.HelpProvider1.SetShowHelp(Me.MainMenu1, True)
		Me.MainMenu1.Size = New System.Drawing.Size(692, 24)
		Me.MainMenu1.TabIndex = 96
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNew, Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileSaveAs, Me.mnuFileDelete, Me._mnuNull0_0, Me.mnuFileExit})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(37, 20)
		Me.mnuFile.Text = "&File"
		'
		'mnuFileNew
		'
		Me.mnuFileNew.Name = "mnuFileNew"
		Me.mnuFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
		Me.mnuFileNew.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileNew.Text = "&New ..."
		'
		'mnuFileOpen
		'
		Me.mnuFileOpen.Name = "mnuFileOpen"
		Me.mnuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
		Me.mnuFileOpen.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileOpen.Text = "&Open ..."
		'
		'mnuFileSave
		'
		Me.mnuFileSave.Enabled = False
		Me.mnuFileSave.Name = "mnuFileSave"
		Me.mnuFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
		Me.mnuFileSave.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileSave.Text = "&Save"
		'
		'mnuFileSaveAs
		'
		Me.mnuFileSaveAs.Name = "mnuFileSaveAs"
		Me.mnuFileSaveAs.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileSaveAs.Text = "Save &As ..."
		'
		'mnuFileDelete
		'
		Me.mnuFileDelete.Name = "mnuFileDelete"
		Me.mnuFileDelete.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileDelete.Text = "Delete ..."
		'
		'_mnuNull0_0
		'
		Me._mnuNull0_0.Name = "_mnuNull0_0"
		Me._mnuNull0_0.Size = New System.Drawing.Size(155, 6)
		'
		'mnuFileExit
		'
		Me.mnuFileExit.Name = "mnuFileExit"
		Me.mnuFileExit.Size = New System.Drawing.Size(158, 22)
		Me.mnuFileExit.Text = "E&xit"
		'
		'mnuEdit
		'
		Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditCut, Me.mnuEditCopy, Me.mnuEditPaste, Me.mnuEditClear, Me._mnuNull2_1, Me.mnuEditPreferences, Me.mnuEditADO, Me.mnuNull3, Me.mnuEditRefresh})
		Me.mnuEdit.Name = "mnuEdit"
		Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
		Me.mnuEdit.Text = "&Edit"
		'
		'mnuEditCut
		'
		Me.mnuEditCut.Enabled = False
		Me.mnuEditCut.Name = "mnuEditCut"
		Me.mnuEditCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
		Me.mnuEditCut.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditCut.Text = "Cu&t"
		'
		'mnuEditCopy
		'
		Me.mnuEditCopy.Enabled = False
		Me.mnuEditCopy.Name = "mnuEditCopy"
		Me.mnuEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
		Me.mnuEditCopy.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditCopy.Text = "&Copy"
		'
		'mnuEditPaste
		'
		Me.mnuEditPaste.Enabled = False
		Me.mnuEditPaste.Name = "mnuEditPaste"
		Me.mnuEditPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
		Me.mnuEditPaste.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditPaste.Text = "&Paste"
		'
		'mnuEditClear
		'
		Me.mnuEditClear.Name = "mnuEditClear"
		Me.mnuEditClear.ShortcutKeys = System.Windows.Forms.Keys.Delete
		Me.mnuEditClear.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditClear.Text = "Cle&ar"
		'
		'_mnuNull2_1
		'
		Me._mnuNull2_1.Name = "_mnuNull2_1"
		Me._mnuNull2_1.Size = New System.Drawing.Size(181, 6)
		'
		'mnuEditPreferences
		'
		Me.mnuEditPreferences.Name = "mnuEditPreferences"
		Me.mnuEditPreferences.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditPreferences.Text = "Pre&ferences"
		'
		'mnuEditADO
		'
		Me.mnuEditADO.Name = "mnuEditADO"
		Me.mnuEditADO.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditADO.Text = "&ODBC Information ..."
		'
		'mnuNull3
		'
		Me.mnuNull3.Name = "mnuNull3"
		Me.mnuNull3.Size = New System.Drawing.Size(181, 6)
		'
		'mnuEditRefresh
		'
		Me.mnuEditRefresh.Name = "mnuEditRefresh"
		Me.mnuEditRefresh.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mnuEditRefresh.Size = New System.Drawing.Size(184, 22)
		Me.mnuEditRefresh.Text = "&Refresh"
		'
		'mnuHelp
		'
		Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpHelp, Me.mnuNull4, Me.mnuHelpAbout})
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
		Me.mnuHelp.Text = "&Help"
		'
		'mnuHelpHelp
		'
		Me.mnuHelpHelp.Name = "mnuHelpHelp"
		Me.mnuHelpHelp.Size = New System.Drawing.Size(201, 22)
		Me.mnuHelpHelp.Text = "Mascot Daemon &Help ..."
		'
		'mnuNull4
		'
		Me.mnuNull4.Name = "mnuNull4"
		Me.mnuNull4.Size = New System.Drawing.Size(198, 6)
		'
		'mnuHelpAbout
		'
		Me.mnuHelpAbout.Name = "mnuHelpAbout"
		Me.mnuHelpAbout.Size = New System.Drawing.Size(201, 22)
		Me.mnuHelpAbout.Text = "&About ..."
		'
		'mnuAction
		'
		Me.mnuAction.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuActionPause, Me.mnuActionResume, Me.mnuActionClone, Me.mnuActionCancel, Me.mnuActionDelete})
		Me.mnuAction.Name = "mnuAction"
		Me.mnuAction.Size = New System.Drawing.Size(54, 20)
		Me.mnuAction.Text = "Action"
		Me.mnuAction.Visible = False
		'
		'mnuActionPause
		'
		Me.mnuActionPause.Enabled = False
		Me.mnuActionPause.Name = "mnuActionPause"
		Me.mnuActionPause.Size = New System.Drawing.Size(116, 22)
		Me.mnuActionPause.Text = "Pause"
		'
		'mnuActionResume
		'
		Me.mnuActionResume.Enabled = False
		Me.mnuActionResume.Name = "mnuActionResume"
		Me.mnuActionResume.Size = New System.Drawing.Size(116, 22)
		Me.mnuActionResume.Text = "Resume"
		'
		'mnuActionClone
		'
		Me.mnuActionClone.Enabled = False
		Me.mnuActionClone.Name = "mnuActionClone"
		Me.mnuActionClone.Size = New System.Drawing.Size(116, 22)
		Me.mnuActionClone.Text = "Clone"
		'
		'mnuActionCancel
		'
		Me.mnuActionCancel.Enabled = False
		Me.mnuActionCancel.Name = "mnuActionCancel"
		Me.mnuActionCancel.Size = New System.Drawing.Size(116, 22)
		Me.mnuActionCancel.Text = "Cancel"
		'
		'mnuActionDelete
		'
		Me.mnuActionDelete.Enabled = False
		Me.mnuActionDelete.Name = "mnuActionDelete"
		Me.mnuActionDelete.Size = New System.Drawing.Size(116, 22)
		Me.mnuActionDelete.Text = "Delete"
		'
		'HelpProvider1
		'
		Me.HelpProvider1.HelpNamespace = ""
		'
		'frmMain
		'
		Me.AcceptButton = Me.cmdStatusRefresh
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(692, 521)
		Me.Controls.Add(Me.tabMain)
		Me.Controls.Add(Me.WebBrowser)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 42)
		Me.MinimumSize = New System.Drawing.Size(708, 560)
		Me.Name = "frmMain"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.tabMain.ResumeLayout(False)
		Me._tabMain_TabPage0.ResumeLayout(False)
		Me.mnuStatusCombine.ResumeLayout(False)
		Me.mnuStatusList.ResumeLayout(False)
		Me._tabMain_TabPage1.ResumeLayout(False)
		Me._tabMain_TabPage2.ResumeLayout(False)
		Me.Frame_3.ResumeLayout(False)
		Me.Frame_3.PerformLayout()
		Me.Frame_4.ResumeLayout(False)
		Me.mnuTaskParamSet.ResumeLayout(False)
		Me.Frame_5.ResumeLayout(False)
		Me.Frame_5.PerformLayout()
		Me.Frame_7.ResumeLayout(False)
		Me.Frame_7.PerformLayout()
		Me.Frame_8.ResumeLayout(False)
		Me.Frame_9.ResumeLayout(False)
		Me.Frame_10.ResumeLayout(False)
		Me.Frame_6.ResumeLayout(False)
		Me._tabMain_TabPage3.ResumeLayout(False)
		Me.Frame_0.ResumeLayout(False)
		Me.Frame_1.ResumeLayout(False)
		Me.Frame_1.PerformLayout()
		Me.Frame_2.ResumeLayout(False)
		Me.Frame_2.PerformLayout()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
