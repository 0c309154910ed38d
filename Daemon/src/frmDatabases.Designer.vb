<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabases
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdSelected2Available = New System.Windows.Forms.Button()
        Me.cmdAvailable2Selected = New System.Windows.Forms.Button()
        Me.lstSelectedDB = New System.Windows.Forms.ListBox()
        Me.lstAvailableDB = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(473, 323)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(81, 33)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(377, 323)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(81, 33)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdSelected2Available
        '
        Me.cmdSelected2Available.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelected2Available.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelected2Available.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelected2Available.Enabled = False
        Me.cmdSelected2Available.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelected2Available.Location = New System.Drawing.Point(273, 99)
        Me.cmdSelected2Available.Name = "cmdSelected2Available"
        Me.cmdSelected2Available.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelected2Available.Size = New System.Drawing.Size(33, 25)
        Me.cmdSelected2Available.TabIndex = 15
        Me.cmdSelected2Available.Text = "<"
        Me.cmdSelected2Available.UseVisualStyleBackColor = False
        '
        'cmdAvailable2Selected
        '
        Me.cmdAvailable2Selected.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAvailable2Selected.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAvailable2Selected.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAvailable2Selected.Enabled = False
        Me.cmdAvailable2Selected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAvailable2Selected.Location = New System.Drawing.Point(273, 67)
        Me.cmdAvailable2Selected.Name = "cmdAvailable2Selected"
        Me.cmdAvailable2Selected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAvailable2Selected.Size = New System.Drawing.Size(33, 25)
        Me.cmdAvailable2Selected.TabIndex = 14
        Me.cmdAvailable2Selected.Text = ">"
        Me.cmdAvailable2Selected.UseVisualStyleBackColor = False
        '
        'lstSelectedDB
        '
        Me.lstSelectedDB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSelectedDB.BackColor = System.Drawing.SystemColors.Window
        Me.lstSelectedDB.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSelectedDB.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSelectedDB.Location = New System.Drawing.Point(321, 43)
        Me.lstSelectedDB.Name = "lstSelectedDB"
        Me.lstSelectedDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSelectedDB.Size = New System.Drawing.Size(233, 108)
        Me.lstSelectedDB.Sorted = True
        Me.lstSelectedDB.TabIndex = 13
        '
        'lstAvailableDB
        '
        Me.lstAvailableDB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAvailableDB.BackColor = System.Drawing.SystemColors.Window
        Me.lstAvailableDB.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstAvailableDB.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstAvailableDB.Location = New System.Drawing.Point(25, 45)
        Me.lstAvailableDB.Name = "lstAvailableDB"
        Me.lstAvailableDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstAvailableDB.Size = New System.Drawing.Size(233, 264)
        Me.lstAvailableDB.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(321, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(233, 17)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Selected databases"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(22, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(233, 17)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Available databases"
        '
        'frmDatabases
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 375)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdSelected2Available)
        Me.Controls.Add(Me.cmdAvailable2Selected)
        Me.Controls.Add(Me.lstSelectedDB)
        Me.Controls.Add(Me.lstAvailableDB)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(594, 414)
        Me.Name = "frmDatabases"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Databases"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdSelected2Available As System.Windows.Forms.Button
    Public WithEvents cmdAvailable2Selected As System.Windows.Forms.Button
    Public WithEvents lstSelectedDB As System.Windows.Forms.ListBox
    Public WithEvents lstAvailableDB As System.Windows.Forms.ListBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
#End Region
End Class
