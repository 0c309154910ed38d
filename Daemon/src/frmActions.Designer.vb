<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmActions
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents chkActionsPostTaskHalt As System.Windows.Forms.CheckBox
	Public WithEvents chkActionsPostTaskWait As System.Windows.Forms.CheckBox
	Public WithEvents cboActionsPostTask As System.Windows.Forms.ComboBox
	Public WithEvents _Frame1_3 As System.Windows.Forms.GroupBox
	Public WithEvents chkActionsPostSearchHalt As System.Windows.Forms.CheckBox
	Public WithEvents chkActionsPostSearchWait As System.Windows.Forms.CheckBox
	Public WithEvents cboActionsPostSearch As System.Windows.Forms.ComboBox
	Public WithEvents _Frame1_2 As System.Windows.Forms.GroupBox
	Public WithEvents chkActionsPreSearchHalt As System.Windows.Forms.CheckBox
	Public WithEvents chkActionsPreSearchWait As System.Windows.Forms.CheckBox
	Public WithEvents cboActionsPreSearch As System.Windows.Forms.ComboBox
	Public WithEvents _Frame1_1 As System.Windows.Forms.GroupBox
	Public WithEvents chkActionsPreTaskHalt As System.Windows.Forms.CheckBox
	Public WithEvents chkActionsPreTaskWait As System.Windows.Forms.CheckBox
	Public WithEvents cboActionsPreTask As System.Windows.Forms.ComboBox
	Public WithEvents _Frame1_0 As System.Windows.Forms.GroupBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmActions))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._Frame1_3 = New System.Windows.Forms.GroupBox()
        Me.chkActionsPostTaskHalt = New System.Windows.Forms.CheckBox()
        Me.chkActionsPostTaskWait = New System.Windows.Forms.CheckBox()
        Me.cboActionsPostTask = New System.Windows.Forms.ComboBox()
        Me._Frame1_2 = New System.Windows.Forms.GroupBox()
        Me.chkActionsPostSearchHalt = New System.Windows.Forms.CheckBox()
        Me.chkActionsPostSearchWait = New System.Windows.Forms.CheckBox()
        Me.cboActionsPostSearch = New System.Windows.Forms.ComboBox()
        Me._Frame1_1 = New System.Windows.Forms.GroupBox()
        Me.chkActionsPreSearchHalt = New System.Windows.Forms.CheckBox()
        Me.chkActionsPreSearchWait = New System.Windows.Forms.CheckBox()
        Me.cboActionsPreSearch = New System.Windows.Forms.ComboBox()
        Me._Frame1_0 = New System.Windows.Forms.GroupBox()
        Me.chkActionsPreTaskHalt = New System.Windows.Forms.CheckBox()
        Me.chkActionsPreTaskWait = New System.Windows.Forms.CheckBox()
        Me.cboActionsPreTask = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me._Frame1_3.SuspendLayout()
        Me._Frame1_2.SuspendLayout()
        Me._Frame1_1.SuspendLayout()
        Me._Frame1_0.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Frame1_3
        '
        Me._Frame1_3.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_3.Controls.Add(Me.chkActionsPostTaskHalt)
        Me._Frame1_3.Controls.Add(Me.chkActionsPostTaskWait)
        Me._Frame1_3.Controls.Add(Me.cboActionsPostTask)
        Me._Frame1_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Frame1_3.Location = New System.Drawing.Point(16, 256)
        Me._Frame1_3.Name = "_Frame1_3"
        Me._Frame1_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_3.Size = New System.Drawing.Size(369, 73)
        Me._Frame1_3.TabIndex = 5
        Me._Frame1_3.TabStop = False
        Me._Frame1_3.Text = "After completing task"
        '
        'chkActionsPostTaskHalt
        '
        Me.chkActionsPostTaskHalt.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPostTaskHalt.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPostTaskHalt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPostTaskHalt.Location = New System.Drawing.Point(208, 48)
        Me.chkActionsPostTaskHalt.Name = "chkActionsPostTaskHalt"
        Me.chkActionsPostTaskHalt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPostTaskHalt.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPostTaskHalt.TabIndex = 17
        Me.chkActionsPostTaskHalt.Text = "Halt on error"
        Me.chkActionsPostTaskHalt.UseVisualStyleBackColor = False
        '
        'chkActionsPostTaskWait
        '
        Me.chkActionsPostTaskWait.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPostTaskWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPostTaskWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPostTaskWait.Location = New System.Drawing.Point(16, 48)
        Me.chkActionsPostTaskWait.Name = "chkActionsPostTaskWait"
        Me.chkActionsPostTaskWait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPostTaskWait.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPostTaskWait.TabIndex = 16
        Me.chkActionsPostTaskWait.Text = "Wait for completion"
        Me.chkActionsPostTaskWait.UseVisualStyleBackColor = False
        '
        'cboActionsPostTask
        '
        Me.cboActionsPostTask.BackColor = System.Drawing.SystemColors.Window
        Me.cboActionsPostTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboActionsPostTask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboActionsPostTask.Location = New System.Drawing.Point(16, 24)
        Me.cboActionsPostTask.Name = "cboActionsPostTask"
        Me.cboActionsPostTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboActionsPostTask.Size = New System.Drawing.Size(337, 21)
        Me.cboActionsPostTask.TabIndex = 15
        Me.cboActionsPostTask.Text = "cboActionsPreTask"
        '
        '_Frame1_2
        '
        Me._Frame1_2.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_2.Controls.Add(Me.chkActionsPostSearchHalt)
        Me._Frame1_2.Controls.Add(Me.chkActionsPostSearchWait)
        Me._Frame1_2.Controls.Add(Me.cboActionsPostSearch)
        Me._Frame1_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Frame1_2.Location = New System.Drawing.Point(16, 176)
        Me._Frame1_2.Name = "_Frame1_2"
        Me._Frame1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_2.Size = New System.Drawing.Size(369, 73)
        Me._Frame1_2.TabIndex = 4
        Me._Frame1_2.TabStop = False
        Me._Frame1_2.Text = "After each search"
        '
        'chkActionsPostSearchHalt
        '
        Me.chkActionsPostSearchHalt.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPostSearchHalt.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPostSearchHalt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPostSearchHalt.Location = New System.Drawing.Point(208, 48)
        Me.chkActionsPostSearchHalt.Name = "chkActionsPostSearchHalt"
        Me.chkActionsPostSearchHalt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPostSearchHalt.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPostSearchHalt.TabIndex = 14
        Me.chkActionsPostSearchHalt.Text = "Halt on error"
        Me.chkActionsPostSearchHalt.UseVisualStyleBackColor = False
        '
        'chkActionsPostSearchWait
        '
        Me.chkActionsPostSearchWait.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPostSearchWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPostSearchWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPostSearchWait.Location = New System.Drawing.Point(16, 48)
        Me.chkActionsPostSearchWait.Name = "chkActionsPostSearchWait"
        Me.chkActionsPostSearchWait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPostSearchWait.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPostSearchWait.TabIndex = 13
        Me.chkActionsPostSearchWait.Text = "Wait for completion"
        Me.chkActionsPostSearchWait.UseVisualStyleBackColor = False
        '
        'cboActionsPostSearch
        '
        Me.cboActionsPostSearch.BackColor = System.Drawing.SystemColors.Window
        Me.cboActionsPostSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboActionsPostSearch.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboActionsPostSearch.Location = New System.Drawing.Point(16, 24)
        Me.cboActionsPostSearch.Name = "cboActionsPostSearch"
        Me.cboActionsPostSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboActionsPostSearch.Size = New System.Drawing.Size(337, 21)
        Me.cboActionsPostSearch.TabIndex = 12
        Me.cboActionsPostSearch.Text = "cboActionsPreTask"
        '
        '_Frame1_1
        '
        Me._Frame1_1.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_1.Controls.Add(Me.chkActionsPreSearchHalt)
        Me._Frame1_1.Controls.Add(Me.chkActionsPreSearchWait)
        Me._Frame1_1.Controls.Add(Me.cboActionsPreSearch)
        Me._Frame1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Frame1_1.Location = New System.Drawing.Point(16, 96)
        Me._Frame1_1.Name = "_Frame1_1"
        Me._Frame1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_1.Size = New System.Drawing.Size(369, 73)
        Me._Frame1_1.TabIndex = 3
        Me._Frame1_1.TabStop = False
        Me._Frame1_1.Text = "Before each search"
        '
        'chkActionsPreSearchHalt
        '
        Me.chkActionsPreSearchHalt.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPreSearchHalt.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPreSearchHalt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPreSearchHalt.Location = New System.Drawing.Point(208, 48)
        Me.chkActionsPreSearchHalt.Name = "chkActionsPreSearchHalt"
        Me.chkActionsPreSearchHalt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPreSearchHalt.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPreSearchHalt.TabIndex = 11
        Me.chkActionsPreSearchHalt.Text = "Halt on error"
        Me.chkActionsPreSearchHalt.UseVisualStyleBackColor = False
        '
        'chkActionsPreSearchWait
        '
        Me.chkActionsPreSearchWait.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPreSearchWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPreSearchWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPreSearchWait.Location = New System.Drawing.Point(16, 48)
        Me.chkActionsPreSearchWait.Name = "chkActionsPreSearchWait"
        Me.chkActionsPreSearchWait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPreSearchWait.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPreSearchWait.TabIndex = 10
        Me.chkActionsPreSearchWait.Text = "Wait for completion"
        Me.chkActionsPreSearchWait.UseVisualStyleBackColor = False
        '
        'cboActionsPreSearch
        '
        Me.cboActionsPreSearch.BackColor = System.Drawing.SystemColors.Window
        Me.cboActionsPreSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboActionsPreSearch.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboActionsPreSearch.Location = New System.Drawing.Point(16, 24)
        Me.cboActionsPreSearch.Name = "cboActionsPreSearch"
        Me.cboActionsPreSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboActionsPreSearch.Size = New System.Drawing.Size(337, 21)
        Me.cboActionsPreSearch.TabIndex = 9
        Me.cboActionsPreSearch.Text = "cboActionsPreTask"
        '
        '_Frame1_0
        '
        Me._Frame1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Frame1_0.Controls.Add(Me.chkActionsPreTaskHalt)
        Me._Frame1_0.Controls.Add(Me.chkActionsPreTaskWait)
        Me._Frame1_0.Controls.Add(Me.cboActionsPreTask)
        Me._Frame1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Frame1_0.Location = New System.Drawing.Point(16, 16)
        Me._Frame1_0.Name = "_Frame1_0"
        Me._Frame1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Frame1_0.Size = New System.Drawing.Size(369, 73)
        Me._Frame1_0.TabIndex = 2
        Me._Frame1_0.TabStop = False
        Me._Frame1_0.Text = "Before starting task"
        '
        'chkActionsPreTaskHalt
        '
        Me.chkActionsPreTaskHalt.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPreTaskHalt.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPreTaskHalt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPreTaskHalt.Location = New System.Drawing.Point(208, 48)
        Me.chkActionsPreTaskHalt.Name = "chkActionsPreTaskHalt"
        Me.chkActionsPreTaskHalt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPreTaskHalt.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPreTaskHalt.TabIndex = 8
        Me.chkActionsPreTaskHalt.Text = "Halt on error"
        Me.chkActionsPreTaskHalt.UseVisualStyleBackColor = False
        '
        'chkActionsPreTaskWait
        '
        Me.chkActionsPreTaskWait.BackColor = System.Drawing.SystemColors.Control
        Me.chkActionsPreTaskWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkActionsPreTaskWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkActionsPreTaskWait.Location = New System.Drawing.Point(16, 48)
        Me.chkActionsPreTaskWait.Name = "chkActionsPreTaskWait"
        Me.chkActionsPreTaskWait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkActionsPreTaskWait.Size = New System.Drawing.Size(137, 21)
        Me.chkActionsPreTaskWait.TabIndex = 7
        Me.chkActionsPreTaskWait.Text = "Wait for completion"
        Me.chkActionsPreTaskWait.UseVisualStyleBackColor = False
        '
        'cboActionsPreTask
        '
        Me.cboActionsPreTask.BackColor = System.Drawing.SystemColors.Window
        Me.cboActionsPreTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboActionsPreTask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboActionsPreTask.Location = New System.Drawing.Point(16, 24)
        Me.cboActionsPreTask.Name = "cboActionsPreTask"
        Me.cboActionsPreTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboActionsPreTask.Size = New System.Drawing.Size(337, 21)
        Me.cboActionsPreTask.TabIndex = 6
        Me.cboActionsPreTask.Text = "cboActionsPreTask"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(312, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(224, 344)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'frmActions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(401, 384)
        Me.Controls.Add(Me._Frame1_3)
        Me.Controls.Add(Me._Frame1_2)
        Me.Controls.Add(Me._Frame1_1)
        Me.Controls.Add(Me._Frame1_0)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(174, 122)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmActions"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me._Frame1_3.ResumeLayout(False)
        Me._Frame1_2.ResumeLayout(False)
        Me._Frame1_1.ResumeLayout(False)
        Me._Frame1_0.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
