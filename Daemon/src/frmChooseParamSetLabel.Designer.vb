<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmChooseParamSetLabel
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
	Public WithEvents optParamSetSort_date As System.Windows.Forms.RadioButton
	Public WithEvents optParamSetSort_alpha As System.Windows.Forms.RadioButton
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents cboParamSetSave As System.Windows.Forms.ComboBox
	Public WithEvents cboParamSetOpen As System.Windows.Forms.ComboBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChooseParamSetLabel))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.optParamSetSort_date = New System.Windows.Forms.RadioButton()
        Me.optParamSetSort_alpha = New System.Windows.Forms.RadioButton()
        Me.cboParamSetSave = New System.Windows.Forms.ComboBox()
        Me.cboParamSetOpen = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.optParamSetSort_date)
        Me.Frame1.Controls.Add(Me.optParamSetSort_alpha)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(32, 40)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(305, 65)
        Me.Frame1.TabIndex = 4
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Sort by"
        '
        'optParamSetSort_date
        '
        Me.optParamSetSort_date.BackColor = System.Drawing.SystemColors.Control
        Me.optParamSetSort_date.Cursor = System.Windows.Forms.Cursors.Default
        Me.optParamSetSort_date.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optParamSetSort_date.Location = New System.Drawing.Point(48, 40)
        Me.optParamSetSort_date.Name = "optParamSetSort_date"
        Me.optParamSetSort_date.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optParamSetSort_date.Size = New System.Drawing.Size(193, 17)
        Me.optParamSetSort_date.TabIndex = 6
        Me.optParamSetSort_date.TabStop = True
        Me.optParamSetSort_date.Text = "Last modified date descending"
        Me.optParamSetSort_date.UseVisualStyleBackColor = False
        '
        'optParamSetSort_alpha
        '
        Me.optParamSetSort_alpha.BackColor = System.Drawing.SystemColors.Control
        Me.optParamSetSort_alpha.Checked = True
        Me.optParamSetSort_alpha.Cursor = System.Windows.Forms.Cursors.Default
        Me.optParamSetSort_alpha.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optParamSetSort_alpha.Location = New System.Drawing.Point(48, 16)
        Me.optParamSetSort_alpha.Name = "optParamSetSort_alpha"
        Me.optParamSetSort_alpha.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optParamSetSort_alpha.Size = New System.Drawing.Size(193, 17)
        Me.optParamSetSort_alpha.TabIndex = 5
        Me.optParamSetSort_alpha.TabStop = True
        Me.optParamSetSort_alpha.Text = "Alphabetical"
        Me.optParamSetSort_alpha.UseVisualStyleBackColor = False
        '
        'cboParamSetSave
        '
        Me.cboParamSetSave.BackColor = System.Drawing.SystemColors.Window
        Me.cboParamSetSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboParamSetSave.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboParamSetSave.Location = New System.Drawing.Point(32, 16)
        Me.cboParamSetSave.Name = "cboParamSetSave"
        Me.cboParamSetSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboParamSetSave.Size = New System.Drawing.Size(305, 21)
        Me.cboParamSetSave.TabIndex = 3
        Me.cboParamSetSave.Text = "cboParamSetSave"
        '
        'cboParamSetOpen
        '
        Me.cboParamSetOpen.BackColor = System.Drawing.SystemColors.Window
        Me.cboParamSetOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboParamSetOpen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParamSetOpen.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboParamSetOpen.Location = New System.Drawing.Point(32, 16)
        Me.cboParamSetOpen.Name = "cboParamSetOpen"
        Me.cboParamSetOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboParamSetOpen.Size = New System.Drawing.Size(305, 21)
        Me.cboParamSetOpen.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(264, 113)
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
        Me.cmdOK.Location = New System.Drawing.Point(182, 113)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'frmChooseParamSetLabel
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(367, 146)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cboParamSetSave)
        Me.Controls.Add(Me.cboParamSetOpen)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(171, 100)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChooseParamSetLabel"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
