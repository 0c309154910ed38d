<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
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
  Public WithEvents lblCopyright As System.Windows.Forms.Label
  Public WithEvents lblVersion As System.Windows.Forms.Label
  Private WithEvents lblMessage As System.Windows.Forms.Label
  Friend WithEvents m_tmrClose As System.Windows.Forms.Timer
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.lblCopyright = New System.Windows.Forms.Label()
    Me.lblVersion = New System.Windows.Forms.Label()
    Me.lblMessage = New System.Windows.Forms.Label()
    Me.m_tmrClose = New System.Windows.Forms.Timer(Me.components)
    Me.SuspendLayout()
    '
    'lblCopyright
    '
    Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
    Me.lblCopyright.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblCopyright.ForeColor = System.Drawing.Color.White
    Me.lblCopyright.Location = New System.Drawing.Point(27, 213)
    Me.lblCopyright.Name = "lblCopyright"
    Me.lblCopyright.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblCopyright.Size = New System.Drawing.Size(272, 14)
    Me.lblCopyright.TabIndex = 3
    Me.lblCopyright.Text = " lblCopyright"
    Me.lblCopyright.Visible = False
    '
    'lblVersion
    '
    Me.lblVersion.BackColor = System.Drawing.Color.Transparent
    Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblVersion.ForeColor = System.Drawing.Color.White
    Me.lblVersion.Location = New System.Drawing.Point(27, 190)
    Me.lblVersion.Name = "lblVersion"
    Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblVersion.Size = New System.Drawing.Size(151, 14)
    Me.lblVersion.TabIndex = 1
    Me.lblVersion.Text = " lblVersion"
    Me.lblVersion.Visible = False
    '
    'lblMessage
    '
    Me.lblMessage.BackColor = System.Drawing.Color.Transparent
    Me.lblMessage.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblMessage.ForeColor = System.Drawing.Color.White
    Me.lblMessage.Location = New System.Drawing.Point(27, 122)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblMessage.Size = New System.Drawing.Size(198, 48)
    Me.lblMessage.TabIndex = 0
    Me.lblMessage.Text = " lblMessage"
    Me.lblMessage.Visible = False
    '
    'frmSplash
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.BackColor = System.Drawing.Color.White
    Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
    Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
    Me.ClientSize = New System.Drawing.Size(450, 306)
    Me.ControlBox = False
    Me.Controls.Add(Me.lblCopyright)
    Me.Controls.Add(Me.lblVersion)
    Me.Controls.Add(Me.lblMessage)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(14, 91)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmSplash"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.ResumeLayout(False)

  End Sub
#End Region 
End Class
