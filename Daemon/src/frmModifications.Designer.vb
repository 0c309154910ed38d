Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmModifications
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(Disposing As Boolean)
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
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents chkShowAllMods As System.Windows.Forms.CheckBox
    Public WithEvents cmdFixed2All As System.Windows.Forms.Button
    Public WithEvents cmdAll2Fixed As System.Windows.Forms.Button
    Public WithEvents cmdAll2Variable As System.Windows.Forms.Button
    Public WithEvents cmdVariable2All As System.Windows.Forms.Button
    Public WithEvents lstVariableMods As System.Windows.Forms.ListBox
    Public WithEvents lstFixedMods As System.Windows.Forms.ListBox
    Public WithEvents lstAllMods As System.Windows.Forms.ListBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModifications))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkShowAllMods = New System.Windows.Forms.CheckBox()
        Me.cmdFixed2All = New System.Windows.Forms.Button()
        Me.cmdAll2Fixed = New System.Windows.Forms.Button()
        Me.cmdAll2Variable = New System.Windows.Forms.Button()
        Me.cmdVariable2All = New System.Windows.Forms.Button()
        Me.lstVariableMods = New System.Windows.Forms.ListBox()
        Me.lstFixedMods = New System.Windows.Forms.ListBox()
        Me.lstAllMods = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(472, 328)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(81, 33)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(376, 328)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(81, 33)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'chkShowAllMods
        '
        Me.chkShowAllMods.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShowAllMods.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowAllMods.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowAllMods.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowAllMods.Location = New System.Drawing.Point(64, 328)
        Me.chkShowAllMods.Name = "chkShowAllMods"
        Me.chkShowAllMods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowAllMods.Size = New System.Drawing.Size(145, 25)
        Me.chkShowAllMods.TabIndex = 7
        Me.chkShowAllMods.Text = "Show all modifications"
        Me.chkShowAllMods.UseVisualStyleBackColor = False
        '
        'cmdFixed2All
        '
        Me.cmdFixed2All.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFixed2All.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFixed2All.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFixed2All.Enabled = False
        Me.cmdFixed2All.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFixed2All.Location = New System.Drawing.Point(272, 104)
        Me.cmdFixed2All.Name = "cmdFixed2All"
        Me.cmdFixed2All.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFixed2All.Size = New System.Drawing.Size(33, 25)
        Me.cmdFixed2All.TabIndex = 6
        Me.cmdFixed2All.Text = "<"
        Me.cmdFixed2All.UseVisualStyleBackColor = False
        '
        'cmdAll2Fixed
        '
        Me.cmdAll2Fixed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAll2Fixed.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAll2Fixed.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAll2Fixed.Enabled = False
        Me.cmdAll2Fixed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAll2Fixed.Location = New System.Drawing.Point(272, 72)
        Me.cmdAll2Fixed.Name = "cmdAll2Fixed"
        Me.cmdAll2Fixed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAll2Fixed.Size = New System.Drawing.Size(33, 25)
        Me.cmdAll2Fixed.TabIndex = 5
        Me.cmdAll2Fixed.Text = ">"
        Me.cmdAll2Fixed.UseVisualStyleBackColor = False
        '
        'cmdAll2Variable
        '
        Me.cmdAll2Variable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAll2Variable.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAll2Variable.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAll2Variable.Enabled = False
        Me.cmdAll2Variable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAll2Variable.Location = New System.Drawing.Point(272, 232)
        Me.cmdAll2Variable.Name = "cmdAll2Variable"
        Me.cmdAll2Variable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAll2Variable.Size = New System.Drawing.Size(33, 25)
        Me.cmdAll2Variable.TabIndex = 4
        Me.cmdAll2Variable.Text = ">"
        Me.cmdAll2Variable.UseVisualStyleBackColor = False
        '
        'cmdVariable2All
        '
        Me.cmdVariable2All.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVariable2All.BackColor = System.Drawing.SystemColors.Control
        Me.cmdVariable2All.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdVariable2All.Enabled = False
        Me.cmdVariable2All.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdVariable2All.Location = New System.Drawing.Point(272, 264)
        Me.cmdVariable2All.Name = "cmdVariable2All"
        Me.cmdVariable2All.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdVariable2All.Size = New System.Drawing.Size(33, 25)
        Me.cmdVariable2All.TabIndex = 3
        Me.cmdVariable2All.Text = "<"
        Me.cmdVariable2All.UseVisualStyleBackColor = False
        '
        'lstVariableMods
        '
        Me.lstVariableMods.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVariableMods.BackColor = System.Drawing.SystemColors.Window
        Me.lstVariableMods.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstVariableMods.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstVariableMods.Location = New System.Drawing.Point(320, 208)
        Me.lstVariableMods.Name = "lstVariableMods"
        Me.lstVariableMods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstVariableMods.Size = New System.Drawing.Size(233, 108)
        Me.lstVariableMods.Sorted = True
        Me.lstVariableMods.TabIndex = 2
        '
        'lstFixedMods
        '
        Me.lstFixedMods.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFixedMods.BackColor = System.Drawing.SystemColors.Window
        Me.lstFixedMods.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstFixedMods.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstFixedMods.Location = New System.Drawing.Point(320, 48)
        Me.lstFixedMods.Name = "lstFixedMods"
        Me.lstFixedMods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstFixedMods.Size = New System.Drawing.Size(233, 108)
        Me.lstFixedMods.Sorted = True
        Me.lstFixedMods.TabIndex = 1
        '
        'lstAllMods
        '
        Me.lstAllMods.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAllMods.BackColor = System.Drawing.SystemColors.Window
        Me.lstAllMods.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstAllMods.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstAllMods.Location = New System.Drawing.Point(24, 24)
        Me.lstAllMods.Name = "lstAllMods"
        Me.lstAllMods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstAllMods.Size = New System.Drawing.Size(233, 290)
        Me.lstAllMods.Sorted = True
        Me.lstAllMods.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(320, 184)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(233, 17)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Variable Modifications"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(320, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(233, 17)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Fixed Modifications"
        '
        'frmModifications
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(578, 375)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkShowAllMods)
        Me.Controls.Add(Me.cmdFixed2All)
        Me.Controls.Add(Me.cmdAll2Fixed)
        Me.Controls.Add(Me.cmdAll2Variable)
        Me.Controls.Add(Me.cmdVariable2All)
        Me.Controls.Add(Me.lstVariableMods)
        Me.Controls.Add(Me.lstFixedMods)
        Me.Controls.Add(Me.lstAllMods)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 30)
        Me.MinimumSize = New System.Drawing.Size(594, 414)
        Me.Name = "frmModifications"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
