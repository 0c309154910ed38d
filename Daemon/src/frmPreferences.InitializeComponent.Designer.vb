Partial Class frmPreferences
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreferences))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.tabPreferences = New System.Windows.Forms.TabControl()
        Me.TabPageIntranet = New System.Windows.Forms.TabPage()
        Me.Label_4 = New System.Windows.Forms.Label()
        Me.Label_3 = New System.Windows.Forms.Label()
        Me.Label_2 = New System.Windows.Forms.Label()
        Me.Label_0 = New System.Windows.Forms.Label()
        Me.Label_5 = New System.Windows.Forms.Label()
        Me.Label_8 = New System.Windows.Forms.Label()
        Me.cboAccessType = New System.Windows.Forms.ComboBox()
        Me.txtProxy = New System.Windows.Forms.TextBox()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.optProtocol_0 = New System.Windows.Forms.RadioButton()
        Me.optProtocol_1 = New System.Windows.Forms.RadioButton()
        Me.TabPageDataImport = New System.Windows.Forms.TabPage()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label_6 = New System.Windows.Forms.Label()
        Me.txtPeakListRoot = New System.Windows.Forms.TextBox()
        Me.cmdPeakListRoot = New System.Windows.Forms.Button()
        Me.TabPageODBC = New System.Windows.Forms.TabPage()
        Me.txtOdbcAdditional = New System.Windows.Forms.TextBox()
        Me.lblOdbcAdditional = New System.Windows.Forms.Label()
        Me.lblOdbcDbEngine = New System.Windows.Forms.Label()
        Me.txtOdbcServer = New System.Windows.Forms.TextBox()
        Me.lblOdbcServerRight = New System.Windows.Forms.Label()
        Me.lblOdbcServerLeft = New System.Windows.Forms.Label()
        Me.txtOdbcPort = New System.Windows.Forms.TextBox()
        Me.lblOdbcPortRight = New System.Windows.Forms.Label()
        Me.lblOdbcPortLeft = New System.Windows.Forms.Label()
        Me.txtOdbcDatabase = New System.Windows.Forms.TextBox()
        Me.lblOdbcDatabaseRight = New System.Windows.Forms.Label()
        Me.lblOdbcDatabaseLeft = New System.Windows.Forms.Label()
        Me.txtOdbcPassword = New System.Windows.Forms.TextBox()
        Me.lblOdbcPasswordRight = New System.Windows.Forms.Label()
        Me.lblOdbcPasswordLeft = New System.Windows.Forms.Label()
        Me.txtOdbcUser = New System.Windows.Forms.TextBox()
        Me.lblOdbcUserRight = New System.Windows.Forms.Label()
        Me.lblOdbcUserLeft = New System.Windows.Forms.Label()
        Me.lblOdbcDriverRight = New System.Windows.Forms.Label()
        Me.lblOdbcDriverLeft = New System.Windows.Forms.Label()
        Me.cboOdbcDriver = New System.Windows.Forms.ComboBox()
        Me.cboOdbcDbEngine = New System.Windows.Forms.ComboBox()
        Me.lblOdbcIntro = New System.Windows.Forms.Label()
        Me.TabPageTimer = New System.Windows.Forms.TabPage()
        Me.Label_9 = New System.Windows.Forms.Label()
        Me.Label_10 = New System.Windows.Forms.Label()
        Me.Label_11 = New System.Windows.Forms.Label()
        Me.Label_13 = New System.Windows.Forms.Label()
        Me.Label_14 = New System.Windows.Forms.Label()
        Me.Label_16 = New System.Windows.Forms.Label()
        Me.txtTimerTick = New System.Windows.Forms.TextBox()
        Me.txtNoDataDelay = New System.Windows.Forms.TextBox()
        Me.txtLockedOutDelay = New System.Windows.Forms.TextBox()
        Me.txtMonitorActionDelay = New System.Windows.Forms.TextBox()
        Me.txtFollowerActionDelay = New System.Windows.Forms.TextBox()
        Me.txtTaskCheckInterval = New System.Windows.Forms.TextBox()
        Me.TabPageAuthentication = New System.Windows.Forms.TabPage()
        Me.Frame_0 = New System.Windows.Forms.GroupBox()
        Me.txtMascotUserName = New System.Windows.Forms.TextBox()
        Me.txtMascotPassword = New System.Windows.Forms.TextBox()
        Me.Label_12 = New System.Windows.Forms.Label()
        Me.Label_15 = New System.Windows.Forms.Label()
        Me.Frame_1 = New System.Windows.Forms.GroupBox()
        Me.txtProxyPassword = New System.Windows.Forms.TextBox()
        Me.txtProxyUserName = New System.Windows.Forms.TextBox()
        Me.Label_18 = New System.Windows.Forms.Label()
        Me.Label_17 = New System.Windows.Forms.Label()
        Me.Frame_2 = New System.Windows.Forms.GroupBox()
        Me.txtWebPassword = New System.Windows.Forms.TextBox()
        Me.txtWebUserName = New System.Windows.Forms.TextBox()
        Me.Label_20 = New System.Windows.Forms.Label()
        Me.Label_19 = New System.Windows.Forms.Label()
        Me.TabPageGeneral = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboEncoding = New System.Windows.Forms.ComboBox()
        Me.chkCommandLineMode = New System.Windows.Forms.CheckBox()
        Me.chkUseBatchMode = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboEnginePriority = New System.Windows.Forms.ComboBox()
        Me.chkInsightIntegration = New System.Windows.Forms.CheckBox()
        Me.m_chkEventLogInDatabase = New System.Windows.Forms.CheckBox()
        Me.m_radSearchParmsDatabase = New System.Windows.Forms.RadioButton()
        Me.m_radSearchParmsTextFiles = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdBackup = New System.Windows.Forms.Button()
        Me.cmdRestore = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboDistillerThreads = New System.Windows.Forms.ComboBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.tabPreferences.SuspendLayout()
        Me.TabPageIntranet.SuspendLayout()
        Me.TabPageDataImport.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.TabPageODBC.SuspendLayout()
        Me.TabPageTimer.SuspendLayout()
        Me.TabPageAuthentication.SuspendLayout()
        Me.Frame_0.SuspendLayout()
        Me.Frame_1.SuspendLayout()
        Me.Frame_2.SuspendLayout()
        Me.TabPageGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(368, 328)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Location = New System.Drawing.Point(272, 328)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(81, 25)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'tabPreferences
        '
        Me.tabPreferences.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabPreferences.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabPreferences.Controls.Add(Me.TabPageIntranet)
        Me.tabPreferences.Controls.Add(Me.TabPageDataImport)
        Me.tabPreferences.Controls.Add(Me.TabPageODBC)
        Me.tabPreferences.Controls.Add(Me.TabPageTimer)
        Me.tabPreferences.Controls.Add(Me.TabPageAuthentication)
        Me.tabPreferences.Controls.Add(Me.TabPageGeneral)
        Me.tabPreferences.ItemSize = New System.Drawing.Size(42, 21)
        Me.tabPreferences.Location = New System.Drawing.Point(8, 8)
        Me.tabPreferences.Name = "tabPreferences"
        Me.tabPreferences.SelectedIndex = 4
        Me.tabPreferences.Size = New System.Drawing.Size(510, 313)
        Me.tabPreferences.TabIndex = 2
        '
        'TabPageIntranet
        '
        Me.TabPageIntranet.Controls.Add(Me.Label_4)
        Me.TabPageIntranet.Controls.Add(Me.Label_3)
        Me.TabPageIntranet.Controls.Add(Me.Label_2)
        Me.TabPageIntranet.Controls.Add(Me.Label_0)
        Me.TabPageIntranet.Controls.Add(Me.Label_5)
        Me.TabPageIntranet.Controls.Add(Me.Label_8)
        Me.TabPageIntranet.Controls.Add(Me.cboAccessType)
        Me.TabPageIntranet.Controls.Add(Me.txtProxy)
        Me.TabPageIntranet.Controls.Add(Me.txtTimeout)
        Me.TabPageIntranet.Controls.Add(Me.txtUrl)
        Me.TabPageIntranet.Controls.Add(Me.optProtocol_0)
        Me.TabPageIntranet.Controls.Add(Me.optProtocol_1)
        Me.TabPageIntranet.Location = New System.Drawing.Point(4, 25)
        Me.TabPageIntranet.Name = "TabPageIntranet"
        Me.TabPageIntranet.Size = New System.Drawing.Size(502, 284)
        Me.TabPageIntranet.TabIndex = 0
        Me.TabPageIntranet.Text = "Intranet"
        Me.TabPageIntranet.UseVisualStyleBackColor = True
        '
        'Label_4
        '
        Me.Label_4.BackColor = System.Drawing.SystemColors.Control
        Me.Label_4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_4.Location = New System.Drawing.Point(40, 212)
        Me.Label_4.Name = "Label_4"
        Me.Label_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_4.Size = New System.Drawing.Size(137, 17)
        Me.Label_4.TabIndex = 7
        Me.Label_4.Text = "HTTP proxy server"
        '
        'Label_3
        '
        Me.Label_3.BackColor = System.Drawing.SystemColors.Control
        Me.Label_3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_3.Location = New System.Drawing.Point(40, 180)
        Me.Label_3.Name = "Label_3"
        Me.Label_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_3.Size = New System.Drawing.Size(137, 17)
        Me.Label_3.TabIndex = 5
        Me.Label_3.Text = "HTTP access type"
        '
        'Label_2
        '
        Me.Label_2.BackColor = System.Drawing.SystemColors.Control
        Me.Label_2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_2.Location = New System.Drawing.Point(40, 147)
        Me.Label_2.Name = "Label_2"
        Me.Label_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_2.Size = New System.Drawing.Size(137, 17)
        Me.Label_2.TabIndex = 3
        Me.Label_2.Text = "HTTP timeout (seconds)"
        '
        'Label_0
        '
        Me.Label_0.BackColor = System.Drawing.SystemColors.Control
        Me.Label_0.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_0.Location = New System.Drawing.Point(40, 59)
        Me.Label_0.Name = "Label_0"
        Me.Label_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_0.Size = New System.Drawing.Size(353, 17)
        Me.Label_0.TabIndex = 0
        Me.Label_0.Text = "Mascot server URL, up to and including cgi directory, "
        '
        'Label_5
        '
        Me.Label_5.BackColor = System.Drawing.SystemColors.Control
        Me.Label_5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_5.Location = New System.Drawing.Point(40, 75)
        Me.Label_5.Name = "Label_5"
        Me.Label_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_5.Size = New System.Drawing.Size(353, 17)
        Me.Label_5.TabIndex = 1
        Me.Label_5.Text = "( e.g. http://your_server/mascot/cgi/ )"
        '
        'Label_8
        '
        Me.Label_8.BackColor = System.Drawing.SystemColors.Control
        Me.Label_8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_8.Location = New System.Drawing.Point(40, 243)
        Me.Label_8.Name = "Label_8"
        Me.Label_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_8.Size = New System.Drawing.Size(137, 17)
        Me.Label_8.TabIndex = 9
        Me.Label_8.Text = "HTTP protocol"
        '
        'cboAccessType
        '
        Me.cboAccessType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAccessType.BackColor = System.Drawing.SystemColors.Window
        Me.cboAccessType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboAccessType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboAccessType.Location = New System.Drawing.Point(190, 179)
        Me.cboAccessType.Name = "cboAccessType"
        Me.cboAccessType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboAccessType.Size = New System.Drawing.Size(198, 21)
        Me.cboAccessType.TabIndex = 6
        '
        'txtProxy
        '
        Me.txtProxy.AcceptsReturn = True
        Me.txtProxy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxy.BackColor = System.Drawing.SystemColors.Window
        Me.txtProxy.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProxy.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtProxy.Location = New System.Drawing.Point(190, 211)
        Me.txtProxy.MaxLength = 0
        Me.txtProxy.Name = "txtProxy"
        Me.txtProxy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProxy.Size = New System.Drawing.Size(198, 20)
        Me.txtProxy.TabIndex = 8
        '
        'txtTimeout
        '
        Me.txtTimeout.AcceptsReturn = True
        Me.txtTimeout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimeout.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTimeout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimeout.Location = New System.Drawing.Point(190, 146)
        Me.txtTimeout.MaxLength = 0
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTimeout.Size = New System.Drawing.Size(198, 20)
        Me.txtTimeout.TabIndex = 4
        '
        'txtUrl
        '
        Me.txtUrl.AcceptsReturn = True
        Me.txtUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUrl.BackColor = System.Drawing.SystemColors.Window
        Me.txtUrl.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUrl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUrl.Location = New System.Drawing.Point(40, 99)
        Me.txtUrl.MaxLength = 0
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUrl.Size = New System.Drawing.Size(422, 20)
        Me.txtUrl.TabIndex = 2
        '
        'optProtocol_0
        '
        Me.optProtocol_0.BackColor = System.Drawing.SystemColors.Control
        Me.optProtocol_0.Checked = True
        Me.optProtocol_0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optProtocol_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProtocol_0.Location = New System.Drawing.Point(190, 243)
        Me.optProtocol_0.Name = "optProtocol_0"
        Me.optProtocol_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optProtocol_0.Size = New System.Drawing.Size(81, 17)
        Me.optProtocol_0.TabIndex = 10
        Me.optProtocol_0.TabStop = True
        Me.optProtocol_0.Text = "HTTP/1.0"
        Me.optProtocol_0.UseVisualStyleBackColor = False
        '
        'optProtocol_1
        '
        Me.optProtocol_1.BackColor = System.Drawing.SystemColors.Control
        Me.optProtocol_1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optProtocol_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProtocol_1.Location = New System.Drawing.Point(278, 243)
        Me.optProtocol_1.Name = "optProtocol_1"
        Me.optProtocol_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optProtocol_1.Size = New System.Drawing.Size(73, 17)
        Me.optProtocol_1.TabIndex = 11
        Me.optProtocol_1.TabStop = True
        Me.optProtocol_1.Text = "HTTP/1.1"
        Me.optProtocol_1.UseVisualStyleBackColor = False
        '
        'TabPageDataImport
        '
        Me.TabPageDataImport.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabPageDataImport.Location = New System.Drawing.Point(4, 25)
        Me.TabPageDataImport.Name = "TabPageDataImport"
        Me.TabPageDataImport.Size = New System.Drawing.Size(502, 284)
        Me.TabPageDataImport.TabIndex = 1
        Me.TabPageDataImport.Text = "Data import filters"
        Me.TabPageDataImport.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.Label_6)
        Me.FlowLayoutPanel1.Controls.Add(Me.txtPeakListRoot)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdPeakListRoot)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(28, 13)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(449, 268)
        Me.FlowLayoutPanel1.TabIndex = 43
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'Label_6
        '
        Me.Label_6.BackColor = System.Drawing.SystemColors.Control
        Me.Label_6.Cursor = System.Windows.Forms.Cursors.Default
        Me.FlowLayoutPanel1.SetFlowBreak(Me.Label_6, True)
        Me.Label_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_6.Location = New System.Drawing.Point(3, 0)
        Me.Label_6.Name = "Label_6"
        Me.Label_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_6.Size = New System.Drawing.Size(419, 17)
        Me.Label_6.TabIndex = 0
        Me.Label_6.Text = "Root folder for files cached by data import filters"
        '
        'txtPeakListRoot
        '
        Me.txtPeakListRoot.AcceptsReturn = True
        Me.txtPeakListRoot.BackColor = System.Drawing.SystemColors.Window
        Me.txtPeakListRoot.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FlowLayoutPanel1.SetFlowBreak(Me.txtPeakListRoot, True)
        Me.txtPeakListRoot.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPeakListRoot.Location = New System.Drawing.Point(3, 20)
        Me.txtPeakListRoot.MaxLength = 0
        Me.txtPeakListRoot.Name = "txtPeakListRoot"
        Me.txtPeakListRoot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPeakListRoot.Size = New System.Drawing.Size(419, 20)
        Me.txtPeakListRoot.TabIndex = 1
        '
        'cmdPeakListRoot
        '
        Me.cmdPeakListRoot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPeakListRoot.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPeakListRoot.Cursor = System.Windows.Forms.Cursors.Default
        Me.FlowLayoutPanel1.SetFlowBreak(Me.cmdPeakListRoot, True)
        Me.cmdPeakListRoot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPeakListRoot.Location = New System.Drawing.Point(333, 46)
        Me.cmdPeakListRoot.Name = "cmdPeakListRoot"
        Me.cmdPeakListRoot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPeakListRoot.Size = New System.Drawing.Size(89, 25)
        Me.cmdPeakListRoot.TabIndex = 2
        Me.cmdPeakListRoot.Text = "Browse ..."
        Me.cmdPeakListRoot.UseVisualStyleBackColor = False
        '
        'TabPageODBC
        '
        Me.TabPageODBC.Controls.Add(Me.txtOdbcAdditional)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcAdditional)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcDbEngine)
        Me.TabPageODBC.Controls.Add(Me.txtOdbcServer)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcServerRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcServerLeft)
        Me.TabPageODBC.Controls.Add(Me.txtOdbcPort)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcPortRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcPortLeft)
        Me.TabPageODBC.Controls.Add(Me.txtOdbcDatabase)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcDatabaseRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcDatabaseLeft)
        Me.TabPageODBC.Controls.Add(Me.txtOdbcPassword)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcPasswordRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcPasswordLeft)
        Me.TabPageODBC.Controls.Add(Me.txtOdbcUser)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcUserRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcUserLeft)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcDriverRight)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcDriverLeft)
        Me.TabPageODBC.Controls.Add(Me.cboOdbcDriver)
        Me.TabPageODBC.Controls.Add(Me.cboOdbcDbEngine)
        Me.TabPageODBC.Controls.Add(Me.lblOdbcIntro)
        Me.TabPageODBC.Location = New System.Drawing.Point(4, 25)
        Me.TabPageODBC.Name = "TabPageODBC"
        Me.TabPageODBC.Size = New System.Drawing.Size(502, 284)
        Me.TabPageODBC.TabIndex = 2
        Me.TabPageODBC.Text = "ODBC connection"
        Me.TabPageODBC.UseVisualStyleBackColor = True
        '
        'txtOdbcAdditional
        '
        Me.txtOdbcAdditional.Location = New System.Drawing.Point(163, 235)
        Me.txtOdbcAdditional.Name = "txtOdbcAdditional"
        Me.txtOdbcAdditional.Size = New System.Drawing.Size(274, 20)
        Me.txtOdbcAdditional.TabIndex = 0
        '
        'lblOdbcAdditional
        '
        Me.lblOdbcAdditional.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcAdditional.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcAdditional.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcAdditional.Location = New System.Drawing.Point(46, 234)
        Me.lblOdbcAdditional.Name = "lblOdbcAdditional"
        Me.lblOdbcAdditional.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcAdditional.Size = New System.Drawing.Size(114, 21)
        Me.lblOdbcAdditional.TabIndex = 22
        Me.lblOdbcAdditional.Text = "Additional arguments"
        Me.lblOdbcAdditional.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOdbcDbEngine
        '
        Me.lblOdbcDbEngine.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcDbEngine.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcDbEngine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcDbEngine.Location = New System.Drawing.Point(46, 58)
        Me.lblOdbcDbEngine.Name = "lblOdbcDbEngine"
        Me.lblOdbcDbEngine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcDbEngine.Size = New System.Drawing.Size(72, 21)
        Me.lblOdbcDbEngine.TabIndex = 2
        Me.lblOdbcDbEngine.Text = "Engine"
        Me.lblOdbcDbEngine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdbcServer
        '
        Me.txtOdbcServer.Location = New System.Drawing.Point(121, 198)
        Me.txtOdbcServer.Name = "txtOdbcServer"
        Me.txtOdbcServer.Size = New System.Drawing.Size(94, 20)
        Me.txtOdbcServer.TabIndex = 17
        '
        'lblOdbcServerRight
        '
        Me.lblOdbcServerRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcServerRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcServerRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcServerRight.Location = New System.Drawing.Point(219, 197)
        Me.lblOdbcServerRight.Name = "lblOdbcServerRight"
        Me.lblOdbcServerRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcServerRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcServerRight.TabIndex = 18
        Me.lblOdbcServerRight.Text = ";"
        Me.lblOdbcServerRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcServerLeft
        '
        Me.lblOdbcServerLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcServerLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcServerLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcServerLeft.Location = New System.Drawing.Point(46, 197)
        Me.lblOdbcServerLeft.Name = "lblOdbcServerLeft"
        Me.lblOdbcServerLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcServerLeft.Size = New System.Drawing.Size(72, 21)
        Me.lblOdbcServerLeft.TabIndex = 16
        Me.lblOdbcServerLeft.Text = "Server="
        Me.lblOdbcServerLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdbcPort
        '
        Me.txtOdbcPort.Location = New System.Drawing.Point(343, 198)
        Me.txtOdbcPort.Name = "txtOdbcPort"
        Me.txtOdbcPort.Size = New System.Drawing.Size(94, 20)
        Me.txtOdbcPort.TabIndex = 20
        '
        'lblOdbcPortRight
        '
        Me.lblOdbcPortRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcPortRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcPortRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcPortRight.Location = New System.Drawing.Point(440, 197)
        Me.lblOdbcPortRight.Name = "lblOdbcPortRight"
        Me.lblOdbcPortRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcPortRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcPortRight.TabIndex = 21
        Me.lblOdbcPortRight.Text = ";"
        Me.lblOdbcPortRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcPortLeft
        '
        Me.lblOdbcPortLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcPortLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcPortLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcPortLeft.Location = New System.Drawing.Point(264, 197)
        Me.lblOdbcPortLeft.Name = "lblOdbcPortLeft"
        Me.lblOdbcPortLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcPortLeft.Size = New System.Drawing.Size(73, 21)
        Me.lblOdbcPortLeft.TabIndex = 19
        Me.lblOdbcPortLeft.Text = "Port="
        Me.lblOdbcPortLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdbcDatabase
        '
        Me.txtOdbcDatabase.Location = New System.Drawing.Point(121, 163)
        Me.txtOdbcDatabase.Name = "txtOdbcDatabase"
        Me.txtOdbcDatabase.Size = New System.Drawing.Size(316, 20)
        Me.txtOdbcDatabase.TabIndex = 14
        '
        'lblOdbcDatabaseRight
        '
        Me.lblOdbcDatabaseRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcDatabaseRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcDatabaseRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcDatabaseRight.Location = New System.Drawing.Point(440, 162)
        Me.lblOdbcDatabaseRight.Name = "lblOdbcDatabaseRight"
        Me.lblOdbcDatabaseRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcDatabaseRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcDatabaseRight.TabIndex = 15
        Me.lblOdbcDatabaseRight.Text = ";"
        Me.lblOdbcDatabaseRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcDatabaseLeft
        '
        Me.lblOdbcDatabaseLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcDatabaseLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcDatabaseLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcDatabaseLeft.Location = New System.Drawing.Point(46, 162)
        Me.lblOdbcDatabaseLeft.Name = "lblOdbcDatabaseLeft"
        Me.lblOdbcDatabaseLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcDatabaseLeft.Size = New System.Drawing.Size(72, 21)
        Me.lblOdbcDatabaseLeft.TabIndex = 13
        Me.lblOdbcDatabaseLeft.Text = "Database="
        Me.lblOdbcDatabaseLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdbcPassword
        '
        Me.txtOdbcPassword.Location = New System.Drawing.Point(343, 129)
        Me.txtOdbcPassword.Name = "txtOdbcPassword"
        Me.txtOdbcPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtOdbcPassword.Size = New System.Drawing.Size(94, 20)
        Me.txtOdbcPassword.TabIndex = 11
        '
        'lblOdbcPasswordRight
        '
        Me.lblOdbcPasswordRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcPasswordRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcPasswordRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcPasswordRight.Location = New System.Drawing.Point(440, 128)
        Me.lblOdbcPasswordRight.Name = "lblOdbcPasswordRight"
        Me.lblOdbcPasswordRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcPasswordRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcPasswordRight.TabIndex = 12
        Me.lblOdbcPasswordRight.Text = ";"
        Me.lblOdbcPasswordRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcPasswordLeft
        '
        Me.lblOdbcPasswordLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcPasswordLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcPasswordLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcPasswordLeft.Location = New System.Drawing.Point(264, 128)
        Me.lblOdbcPasswordLeft.Name = "lblOdbcPasswordLeft"
        Me.lblOdbcPasswordLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcPasswordLeft.Size = New System.Drawing.Size(73, 21)
        Me.lblOdbcPasswordLeft.TabIndex = 10
        Me.lblOdbcPasswordLeft.Text = "Password="
        Me.lblOdbcPasswordLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdbcUser
        '
        Me.txtOdbcUser.Location = New System.Drawing.Point(121, 129)
        Me.txtOdbcUser.Name = "txtOdbcUser"
        Me.txtOdbcUser.Size = New System.Drawing.Size(94, 20)
        Me.txtOdbcUser.TabIndex = 8
        '
        'lblOdbcUserRight
        '
        Me.lblOdbcUserRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcUserRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcUserRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcUserRight.Location = New System.Drawing.Point(219, 128)
        Me.lblOdbcUserRight.Name = "lblOdbcUserRight"
        Me.lblOdbcUserRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcUserRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcUserRight.TabIndex = 9
        Me.lblOdbcUserRight.Text = ";"
        Me.lblOdbcUserRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcUserLeft
        '
        Me.lblOdbcUserLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcUserLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcUserLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcUserLeft.Location = New System.Drawing.Point(46, 128)
        Me.lblOdbcUserLeft.Name = "lblOdbcUserLeft"
        Me.lblOdbcUserLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcUserLeft.Size = New System.Drawing.Size(72, 21)
        Me.lblOdbcUserLeft.TabIndex = 7
        Me.lblOdbcUserLeft.Text = "User="
        Me.lblOdbcUserLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOdbcDriverRight
        '
        Me.lblOdbcDriverRight.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcDriverRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcDriverRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcDriverRight.Location = New System.Drawing.Point(440, 91)
        Me.lblOdbcDriverRight.Name = "lblOdbcDriverRight"
        Me.lblOdbcDriverRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcDriverRight.Size = New System.Drawing.Size(25, 21)
        Me.lblOdbcDriverRight.TabIndex = 6
        Me.lblOdbcDriverRight.Text = "};"
        Me.lblOdbcDriverRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOdbcDriverLeft
        '
        Me.lblOdbcDriverLeft.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcDriverLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcDriverLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcDriverLeft.Location = New System.Drawing.Point(46, 91)
        Me.lblOdbcDriverLeft.Name = "lblOdbcDriverLeft"
        Me.lblOdbcDriverLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcDriverLeft.Size = New System.Drawing.Size(72, 21)
        Me.lblOdbcDriverLeft.TabIndex = 4
        Me.lblOdbcDriverLeft.Text = "Driver={"
        Me.lblOdbcDriverLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboOdbcDriver
        '
        Me.cboOdbcDriver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOdbcDriver.FormattingEnabled = True
        Me.cboOdbcDriver.Location = New System.Drawing.Point(121, 92)
        Me.cboOdbcDriver.Name = "cboOdbcDriver"
        Me.cboOdbcDriver.Size = New System.Drawing.Size(316, 21)
        Me.cboOdbcDriver.TabIndex = 5
        '
        'cboOdbcDbEngine
        '
        Me.cboOdbcDbEngine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOdbcDbEngine.FormattingEnabled = True
        Me.cboOdbcDbEngine.Location = New System.Drawing.Point(121, 59)
        Me.cboOdbcDbEngine.Name = "cboOdbcDbEngine"
        Me.cboOdbcDbEngine.Size = New System.Drawing.Size(186, 21)
        Me.cboOdbcDbEngine.TabIndex = 3
        '
        'lblOdbcIntro
        '
        Me.lblOdbcIntro.BackColor = System.Drawing.SystemColors.Control
        Me.lblOdbcIntro.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOdbcIntro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOdbcIntro.Location = New System.Drawing.Point(46, 15)
        Me.lblOdbcIntro.Name = "lblOdbcIntro"
        Me.lblOdbcIntro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOdbcIntro.Size = New System.Drawing.Size(419, 33)
        Me.lblOdbcIntro.TabIndex = 1
        Me.lblOdbcIntro.Text = "To change the task database used by Daemon, first select the database engine, the" & _
    "n edit the default ODBC connection string"
        '
        'TabPageTimer
        '
        Me.TabPageTimer.Controls.Add(Me.Label_9)
        Me.TabPageTimer.Controls.Add(Me.Label_10)
        Me.TabPageTimer.Controls.Add(Me.Label_11)
        Me.TabPageTimer.Controls.Add(Me.Label_13)
        Me.TabPageTimer.Controls.Add(Me.Label_14)
        Me.TabPageTimer.Controls.Add(Me.Label_16)
        Me.TabPageTimer.Controls.Add(Me.txtTimerTick)
        Me.TabPageTimer.Controls.Add(Me.txtNoDataDelay)
        Me.TabPageTimer.Controls.Add(Me.txtLockedOutDelay)
        Me.TabPageTimer.Controls.Add(Me.txtMonitorActionDelay)
        Me.TabPageTimer.Controls.Add(Me.txtFollowerActionDelay)
        Me.TabPageTimer.Controls.Add(Me.txtTaskCheckInterval)
        Me.TabPageTimer.Location = New System.Drawing.Point(4, 25)
        Me.TabPageTimer.Name = "TabPageTimer"
        Me.TabPageTimer.Size = New System.Drawing.Size(502, 284)
        Me.TabPageTimer.TabIndex = 3
        Me.TabPageTimer.Text = "Timer settings"
        Me.TabPageTimer.UseVisualStyleBackColor = True
        '
        'Label_9
        '
        Me.Label_9.BackColor = System.Drawing.SystemColors.Control
        Me.Label_9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_9.Location = New System.Drawing.Point(45, 73)
        Me.Label_9.Name = "Label_9"
        Me.Label_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_9.Size = New System.Drawing.Size(275, 17)
        Me.Label_9.TabIndex = 0
        Me.Label_9.Text = "Timer tick interval (between 1 and 60 seconds)"
        '
        'Label_10
        '
        Me.Label_10.BackColor = System.Drawing.SystemColors.Control
        Me.Label_10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_10.Location = New System.Drawing.Point(45, 105)
        Me.Label_10.Name = "Label_10"
        Me.Label_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_10.Size = New System.Drawing.Size(275, 17)
        Me.Label_10.TabIndex = 2
        Me.Label_10.Text = "Delay after opening empty dataset (seconds)"
        '
        'Label_11
        '
        Me.Label_11.BackColor = System.Drawing.SystemColors.Control
        Me.Label_11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_11.Location = New System.Drawing.Point(45, 137)
        Me.Label_11.Name = "Label_11"
        Me.Label_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_11.Size = New System.Drawing.Size(275, 17)
        Me.Label_11.TabIndex = 4
        Me.Label_11.Text = "File size must be constant for at least (seconds)"
        '
        'Label_13
        '
        Me.Label_13.BackColor = System.Drawing.SystemColors.Control
        Me.Label_13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_13.Location = New System.Drawing.Point(45, 169)
        Me.Label_13.Name = "Label_13"
        Me.Label_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_13.Size = New System.Drawing.Size(275, 17)
        Me.Label_13.TabIndex = 6
        Me.Label_13.Text = "Minimum delay between monitor searches (seconds)"
        '
        'Label_14
        '
        Me.Label_14.BackColor = System.Drawing.SystemColors.Control
        Me.Label_14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_14.Location = New System.Drawing.Point(45, 201)
        Me.Label_14.Name = "Label_14"
        Me.Label_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_14.Size = New System.Drawing.Size(275, 17)
        Me.Label_14.TabIndex = 8
        Me.Label_14.Text = "Minimum delay between follower searches (seconds)"
        '
        'Label_16
        '
        Me.Label_16.BackColor = System.Drawing.SystemColors.Control
        Me.Label_16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_16.Location = New System.Drawing.Point(45, 233)
        Me.Label_16.Name = "Label_16"
        Me.Label_16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_16.Size = New System.Drawing.Size(275, 17)
        Me.Label_16.TabIndex = 10
        Me.Label_16.Text = "Task action polling interval (seconds)"
        '
        'txtTimerTick
        '
        Me.txtTimerTick.AcceptsReturn = True
        Me.txtTimerTick.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimerTick.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimerTick.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTimerTick.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimerTick.Location = New System.Drawing.Point(326, 72)
        Me.txtTimerTick.MaxLength = 0
        Me.txtTimerTick.Name = "txtTimerTick"
        Me.txtTimerTick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTimerTick.Size = New System.Drawing.Size(126, 20)
        Me.txtTimerTick.TabIndex = 1
        '
        'txtNoDataDelay
        '
        Me.txtNoDataDelay.AcceptsReturn = True
        Me.txtNoDataDelay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNoDataDelay.BackColor = System.Drawing.SystemColors.Window
        Me.txtNoDataDelay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNoDataDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNoDataDelay.Location = New System.Drawing.Point(326, 104)
        Me.txtNoDataDelay.MaxLength = 0
        Me.txtNoDataDelay.Name = "txtNoDataDelay"
        Me.txtNoDataDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNoDataDelay.Size = New System.Drawing.Size(126, 20)
        Me.txtNoDataDelay.TabIndex = 3
        '
        'txtLockedOutDelay
        '
        Me.txtLockedOutDelay.AcceptsReturn = True
        Me.txtLockedOutDelay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLockedOutDelay.BackColor = System.Drawing.SystemColors.Window
        Me.txtLockedOutDelay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLockedOutDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLockedOutDelay.Location = New System.Drawing.Point(326, 136)
        Me.txtLockedOutDelay.MaxLength = 0
        Me.txtLockedOutDelay.Name = "txtLockedOutDelay"
        Me.txtLockedOutDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLockedOutDelay.Size = New System.Drawing.Size(126, 20)
        Me.txtLockedOutDelay.TabIndex = 5
        '
        'txtMonitorActionDelay
        '
        Me.txtMonitorActionDelay.AcceptsReturn = True
        Me.txtMonitorActionDelay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMonitorActionDelay.BackColor = System.Drawing.SystemColors.Window
        Me.txtMonitorActionDelay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMonitorActionDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMonitorActionDelay.Location = New System.Drawing.Point(326, 168)
        Me.txtMonitorActionDelay.MaxLength = 0
        Me.txtMonitorActionDelay.Name = "txtMonitorActionDelay"
        Me.txtMonitorActionDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMonitorActionDelay.Size = New System.Drawing.Size(126, 20)
        Me.txtMonitorActionDelay.TabIndex = 7
        '
        'txtFollowerActionDelay
        '
        Me.txtFollowerActionDelay.AcceptsReturn = True
        Me.txtFollowerActionDelay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFollowerActionDelay.BackColor = System.Drawing.SystemColors.Window
        Me.txtFollowerActionDelay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFollowerActionDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFollowerActionDelay.Location = New System.Drawing.Point(326, 200)
        Me.txtFollowerActionDelay.MaxLength = 0
        Me.txtFollowerActionDelay.Name = "txtFollowerActionDelay"
        Me.txtFollowerActionDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFollowerActionDelay.Size = New System.Drawing.Size(126, 20)
        Me.txtFollowerActionDelay.TabIndex = 9
        '
        'txtTaskCheckInterval
        '
        Me.txtTaskCheckInterval.AcceptsReturn = True
        Me.txtTaskCheckInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTaskCheckInterval.BackColor = System.Drawing.SystemColors.Window
        Me.txtTaskCheckInterval.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTaskCheckInterval.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTaskCheckInterval.Location = New System.Drawing.Point(326, 232)
        Me.txtTaskCheckInterval.MaxLength = 0
        Me.txtTaskCheckInterval.Name = "txtTaskCheckInterval"
        Me.txtTaskCheckInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTaskCheckInterval.Size = New System.Drawing.Size(126, 20)
        Me.txtTaskCheckInterval.TabIndex = 11
        '
        'TabPageAuthentication
        '
        Me.TabPageAuthentication.Controls.Add(Me.Frame_0)
        Me.TabPageAuthentication.Controls.Add(Me.Frame_1)
        Me.TabPageAuthentication.Controls.Add(Me.Frame_2)
        Me.TabPageAuthentication.Location = New System.Drawing.Point(4, 25)
        Me.TabPageAuthentication.Name = "TabPageAuthentication"
        Me.TabPageAuthentication.Size = New System.Drawing.Size(502, 284)
        Me.TabPageAuthentication.TabIndex = 4
        Me.TabPageAuthentication.Text = "Authentication"
        Me.TabPageAuthentication.UseVisualStyleBackColor = True
        '
        'Frame_0
        '
        Me.Frame_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame_0.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_0.Controls.Add(Me.txtMascotUserName)
        Me.Frame_0.Controls.Add(Me.txtMascotPassword)
        Me.Frame_0.Controls.Add(Me.Label_12)
        Me.Frame_0.Controls.Add(Me.Label_15)
        Me.Frame_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_0.Location = New System.Drawing.Point(16, 199)
        Me.Frame_0.Name = "Frame_0"
        Me.Frame_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_0.Size = New System.Drawing.Size(478, 73)
        Me.Frame_0.TabIndex = 2
        Me.Frame_0.TabStop = False
        Me.Frame_0.Text = "Mascot Security"
        '
        'txtMascotUserName
        '
        Me.txtMascotUserName.AcceptsReturn = True
        Me.txtMascotUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMascotUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtMascotUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMascotUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMascotUserName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtMascotUserName.Location = New System.Drawing.Point(128, 22)
        Me.txtMascotUserName.MaxLength = 0
        Me.txtMascotUserName.Name = "txtMascotUserName"
        Me.txtMascotUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMascotUserName.Size = New System.Drawing.Size(334, 20)
        Me.txtMascotUserName.TabIndex = 1
        '
        'txtMascotPassword
        '
        Me.txtMascotPassword.AcceptsReturn = True
        Me.txtMascotPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMascotPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtMascotPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMascotPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMascotPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtMascotPassword.Location = New System.Drawing.Point(128, 47)
        Me.txtMascotPassword.MaxLength = 0
        Me.txtMascotPassword.Name = "txtMascotPassword"
        Me.txtMascotPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtMascotPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMascotPassword.Size = New System.Drawing.Size(334, 20)
        Me.txtMascotPassword.TabIndex = 3
        '
        'Label_12
        '
        Me.Label_12.BackColor = System.Drawing.SystemColors.Control
        Me.Label_12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_12.Location = New System.Drawing.Point(30, 23)
        Me.Label_12.Name = "Label_12"
        Me.Label_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_12.Size = New System.Drawing.Size(75, 17)
        Me.Label_12.TabIndex = 0
        Me.Label_12.Text = "User name"
        '
        'Label_15
        '
        Me.Label_15.BackColor = System.Drawing.SystemColors.Control
        Me.Label_15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_15.Location = New System.Drawing.Point(30, 48)
        Me.Label_15.Name = "Label_15"
        Me.Label_15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_15.Size = New System.Drawing.Size(75, 17)
        Me.Label_15.TabIndex = 2
        Me.Label_15.Text = "Password"
        '
        'Frame_1
        '
        Me.Frame_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame_1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_1.Controls.Add(Me.txtProxyPassword)
        Me.Frame_1.Controls.Add(Me.txtProxyUserName)
        Me.Frame_1.Controls.Add(Me.Label_18)
        Me.Frame_1.Controls.Add(Me.Label_17)
        Me.Frame_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_1.Location = New System.Drawing.Point(16, 119)
        Me.Frame_1.Name = "Frame_1"
        Me.Frame_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_1.Size = New System.Drawing.Size(478, 73)
        Me.Frame_1.TabIndex = 1
        Me.Frame_1.TabStop = False
        Me.Frame_1.Text = "Proxy Server Authentication"
        '
        'txtProxyPassword
        '
        Me.txtProxyPassword.AcceptsReturn = True
        Me.txtProxyPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtProxyPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProxyPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtProxyPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtProxyPassword.Location = New System.Drawing.Point(128, 47)
        Me.txtProxyPassword.MaxLength = 0
        Me.txtProxyPassword.Name = "txtProxyPassword"
        Me.txtProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProxyPassword.Size = New System.Drawing.Size(334, 20)
        Me.txtProxyPassword.TabIndex = 3
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.AcceptsReturn = True
        Me.txtProxyUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProxyUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtProxyUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProxyUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtProxyUserName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtProxyUserName.Location = New System.Drawing.Point(128, 22)
        Me.txtProxyUserName.MaxLength = 0
        Me.txtProxyUserName.Name = "txtProxyUserName"
        Me.txtProxyUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProxyUserName.Size = New System.Drawing.Size(334, 20)
        Me.txtProxyUserName.TabIndex = 1
        '
        'Label_18
        '
        Me.Label_18.BackColor = System.Drawing.SystemColors.Control
        Me.Label_18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_18.Location = New System.Drawing.Point(30, 48)
        Me.Label_18.Name = "Label_18"
        Me.Label_18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_18.Size = New System.Drawing.Size(75, 17)
        Me.Label_18.TabIndex = 2
        Me.Label_18.Text = "Password"
        '
        'Label_17
        '
        Me.Label_17.BackColor = System.Drawing.SystemColors.Control
        Me.Label_17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_17.Location = New System.Drawing.Point(30, 23)
        Me.Label_17.Name = "Label_17"
        Me.Label_17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_17.Size = New System.Drawing.Size(75, 17)
        Me.Label_17.TabIndex = 0
        Me.Label_17.Text = "User name"
        '
        'Frame_2
        '
        Me.Frame_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame_2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_2.Controls.Add(Me.txtWebPassword)
        Me.Frame_2.Controls.Add(Me.txtWebUserName)
        Me.Frame_2.Controls.Add(Me.Label_20)
        Me.Frame_2.Controls.Add(Me.Label_19)
        Me.Frame_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_2.Location = New System.Drawing.Point(16, 39)
        Me.Frame_2.Name = "Frame_2"
        Me.Frame_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_2.Size = New System.Drawing.Size(478, 73)
        Me.Frame_2.TabIndex = 0
        Me.Frame_2.TabStop = False
        Me.Frame_2.Text = "Web Server Authentication"
        '
        'txtWebPassword
        '
        Me.txtWebPassword.AcceptsReturn = True
        Me.txtWebPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtWebPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWebPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWebPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtWebPassword.Location = New System.Drawing.Point(128, 47)
        Me.txtWebPassword.MaxLength = 0
        Me.txtWebPassword.Name = "txtWebPassword"
        Me.txtWebPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWebPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWebPassword.Size = New System.Drawing.Size(334, 20)
        Me.txtWebPassword.TabIndex = 3
        '
        'txtWebUserName
        '
        Me.txtWebUserName.AcceptsReturn = True
        Me.txtWebUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtWebUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWebUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWebUserName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtWebUserName.Location = New System.Drawing.Point(128, 22)
        Me.txtWebUserName.MaxLength = 0
        Me.txtWebUserName.Name = "txtWebUserName"
        Me.txtWebUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWebUserName.Size = New System.Drawing.Size(334, 20)
        Me.txtWebUserName.TabIndex = 1
        '
        'Label_20
        '
        Me.Label_20.BackColor = System.Drawing.SystemColors.Control
        Me.Label_20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_20.Location = New System.Drawing.Point(30, 48)
        Me.Label_20.Name = "Label_20"
        Me.Label_20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_20.Size = New System.Drawing.Size(75, 17)
        Me.Label_20.TabIndex = 2
        Me.Label_20.Text = "Password"
        '
        'Label_19
        '
        Me.Label_19.BackColor = System.Drawing.SystemColors.Control
        Me.Label_19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_19.Location = New System.Drawing.Point(30, 23)
        Me.Label_19.Name = "Label_19"
        Me.Label_19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_19.Size = New System.Drawing.Size(75, 17)
        Me.Label_19.TabIndex = 0
        Me.Label_19.Text = "User name"
        '
        'TabPageGeneral
        '
        Me.TabPageGeneral.Controls.Add(Me.Label4)
        Me.TabPageGeneral.Controls.Add(Me.cboDistillerThreads)
        Me.TabPageGeneral.Controls.Add(Me.Label3)
        Me.TabPageGeneral.Controls.Add(Me.cboEncoding)
        Me.TabPageGeneral.Controls.Add(Me.chkCommandLineMode)
        Me.TabPageGeneral.Controls.Add(Me.CheckBox1)
        Me.TabPageGeneral.Controls.Add(Me.chkUseBatchMode)
        Me.TabPageGeneral.Controls.Add(Me.Label2)
        Me.TabPageGeneral.Controls.Add(Me.cboEnginePriority)
        Me.TabPageGeneral.Controls.Add(Me.chkInsightIntegration)
        Me.TabPageGeneral.Controls.Add(Me.m_chkEventLogInDatabase)
        Me.TabPageGeneral.Controls.Add(Me.m_radSearchParmsDatabase)
        Me.TabPageGeneral.Controls.Add(Me.m_radSearchParmsTextFiles)
        Me.TabPageGeneral.Controls.Add(Me.Label1)
        Me.TabPageGeneral.Location = New System.Drawing.Point(4, 25)
        Me.TabPageGeneral.Name = "TabPageGeneral"
        Me.TabPageGeneral.Size = New System.Drawing.Size(502, 284)
        Me.TabPageGeneral.TabIndex = 5
        Me.TabPageGeneral.Text = "General"
        Me.TabPageGeneral.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(38, 216)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(113, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Peak list file encoding:"
        '
        'cboEncoding
        '
        Me.cboEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncoding.FormattingEnabled = True
        Me.cboEncoding.Location = New System.Drawing.Point(186, 213)
        Me.cboEncoding.Name = "cboEncoding"
        Me.cboEncoding.Size = New System.Drawing.Size(138, 21)
        Me.cboEncoding.TabIndex = 10
        '
        'chkCommandLineMode
        '
        Me.chkCommandLineMode.AutoSize = True
        Me.chkCommandLineMode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCommandLineMode.Checked = True
        Me.chkCommandLineMode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCommandLineMode.Location = New System.Drawing.Point(38, 182)
        Me.chkCommandLineMode.Name = "chkCommandLineMode"
        Me.chkCommandLineMode.Size = New System.Drawing.Size(230, 17)
        Me.chkCommandLineMode.TabIndex = 8
        Me.chkCommandLineMode.Text = "Command line search submission if possible"
        Me.chkCommandLineMode.UseVisualStyleBackColor = True
        '
        'chkUseBatchMode
        '
        Me.chkUseBatchMode.AutoSize = True
        Me.chkUseBatchMode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkUseBatchMode.Checked = True
        Me.chkUseBatchMode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseBatchMode.Location = New System.Drawing.Point(38, 150)
        Me.chkUseBatchMode.Name = "chkUseBatchMode"
        Me.chkUseBatchMode.Size = New System.Drawing.Size(208, 17)
        Me.chkUseBatchMode.TabIndex = 7
        Me.chkUseBatchMode.Text = "Use batch mode for search submission"
        Me.chkUseBatchMode.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(38, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Engine process priority:"
        '
        'cboEnginePriority
        '
        Me.cboEnginePriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEnginePriority.FormattingEnabled = True
        Me.cboEnginePriority.Location = New System.Drawing.Point(186, 85)
        Me.cboEnginePriority.Name = "cboEnginePriority"
        Me.cboEnginePriority.Size = New System.Drawing.Size(138, 21)
        Me.cboEnginePriority.TabIndex = 5
        '
        'chkInsightIntegration
        '
        Me.chkInsightIntegration.AutoSize = True
        Me.chkInsightIntegration.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkInsightIntegration.Location = New System.Drawing.Point(38, 54)
        Me.chkInsightIntegration.Name = "chkInsightIntegration"
        Me.chkInsightIntegration.Size = New System.Drawing.Size(237, 17)
        Me.chkInsightIntegration.TabIndex = 3
        Me.chkInsightIntegration.Text = "Auto-export Mascot Distiller quantitation XML"
        Me.chkInsightIntegration.UseVisualStyleBackColor = True
        '
        'm_chkEventLogInDatabase
        '
        Me.m_chkEventLogInDatabase.AutoSize = True
        Me.m_chkEventLogInDatabase.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m_chkEventLogInDatabase.Location = New System.Drawing.Point(38, 246)
        Me.m_chkEventLogInDatabase.Name = "m_chkEventLogInDatabase"
        Me.m_chkEventLogInDatabase.Size = New System.Drawing.Size(177, 17)
        Me.m_chkEventLogInDatabase.TabIndex = 6
        Me.m_chkEventLogInDatabase.Text = "Duplicate event log to database"
        Me.m_chkEventLogInDatabase.UseVisualStyleBackColor = True
        Me.m_chkEventLogInDatabase.Visible = False
        '
        'm_radSearchParmsDatabase
        '
        Me.m_radSearchParmsDatabase.AutoSize = True
        Me.m_radSearchParmsDatabase.Location = New System.Drawing.Point(262, 22)
        Me.m_radSearchParmsDatabase.Name = "m_radSearchParmsDatabase"
        Me.m_radSearchParmsDatabase.Size = New System.Drawing.Size(71, 17)
        Me.m_radSearchParmsDatabase.TabIndex = 2
        Me.m_radSearchParmsDatabase.Text = "Database"
        Me.m_radSearchParmsDatabase.UseVisualStyleBackColor = True
        '
        'm_radSearchParmsTextFiles
        '
        Me.m_radSearchParmsTextFiles.AutoSize = True
        Me.m_radSearchParmsTextFiles.Checked = True
        Me.m_radSearchParmsTextFiles.Location = New System.Drawing.Point(186, 22)
        Me.m_radSearchParmsTextFiles.Name = "m_radSearchParmsTextFiles"
        Me.m_radSearchParmsTextFiles.Size = New System.Drawing.Size(70, 17)
        Me.m_radSearchParmsTextFiles.TabIndex = 1
        Me.m_radSearchParmsTextFiles.TabStop = True
        Me.m_radSearchParmsTextFiles.Text = "Text Files"
        Me.m_radSearchParmsTextFiles.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(38, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Save search parameters in:"
        '
        'cmdBackup
        '
        Me.cmdBackup.Enabled = False
        Me.cmdBackup.Location = New System.Drawing.Point(12, 328)
        Me.cmdBackup.Name = "cmdBackup"
        Me.cmdBackup.Size = New System.Drawing.Size(81, 25)
        Me.cmdBackup.TabIndex = 3
        Me.cmdBackup.Text = "Backup..."
        Me.cmdBackup.UseVisualStyleBackColor = True
        Me.cmdBackup.Visible = False
        '
        'cmdRestore
        '
        Me.cmdRestore.Enabled = False
        Me.cmdRestore.Location = New System.Drawing.Point(109, 328)
        Me.cmdRestore.Name = "cmdRestore"
        Me.cmdRestore.Size = New System.Drawing.Size(81, 25)
        Me.cmdRestore.TabIndex = 4
        Me.cmdRestore.Text = "Restore..."
        Me.cmdRestore.UseVisualStyleBackColor = True
        Me.cmdRestore.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(38, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(197, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Max.threads per Mascot Distiller process"
        '
        'cboDistillerThreads
        '
        Me.cboDistillerThreads.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDistillerThreads.FormattingEnabled = True
        Me.cboDistillerThreads.Location = New System.Drawing.Point(260, 115)
        Me.cboDistillerThreads.Name = "cboDistillerThreads"
        Me.cboDistillerThreads.Size = New System.Drawing.Size(64, 21)
        Me.cboDistillerThreads.TabIndex = 12
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(38, 148)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(208, 17)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "Use batch mode for search submission"
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        '
        'frmPreferences
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(527, 359)
        Me.Controls.Add(Me.cmdRestore)
        Me.Controls.Add(Me.cmdBackup)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.tabPreferences)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(184, 250)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPreferences"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.tabPreferences.ResumeLayout(False)
        Me.TabPageIntranet.ResumeLayout(False)
        Me.TabPageIntranet.PerformLayout()
        Me.TabPageDataImport.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.TabPageODBC.ResumeLayout(False)
        Me.TabPageODBC.PerformLayout()
        Me.TabPageTimer.ResumeLayout(False)
        Me.TabPageTimer.PerformLayout()
        Me.TabPageAuthentication.ResumeLayout(False)
        Me.Frame_0.ResumeLayout(False)
        Me.Frame_0.PerformLayout()
        Me.Frame_1.ResumeLayout(False)
        Me.Frame_1.PerformLayout()
        Me.Frame_2.ResumeLayout(False)
        Me.Frame_2.PerformLayout()
        Me.TabPageGeneral.ResumeLayout(False)
        Me.TabPageGeneral.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
