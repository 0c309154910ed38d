<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSampleMapSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSigThreshPep = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOutlierSigLev = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboFDRType = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkOutputUnique = New System.Windows.Forms.CheckBox()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.cboTargetFDR = New System.Windows.Forms.ComboBox()
        Me.chkLfqRefStar = New System.Windows.Forms.CheckBox()
        Me.chkOutputAverage = New System.Windows.Forms.CheckBox()
        Me.cboAveragePeptideSelection = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(84, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(220, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Significance threshold for peptide matches"
        '
        'txtSigThreshPep
        '
        Me.txtSigThreshPep.Location = New System.Drawing.Point(310, 58)
        Me.txtSigThreshPep.Name = "txtSigThreshPep"
        Me.txtSigThreshPep.Size = New System.Drawing.Size(76, 20)
        Me.txtSigThreshPep.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(54, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Target FDR"
        '
        'txtOutlierSigLev
        '
        Me.txtOutlierSigLev.Location = New System.Drawing.Point(310, 133)
        Me.txtOutlierSigLev.Name = "txtOutlierSigLev"
        Me.txtOutlierSigLev.Size = New System.Drawing.Size(76, 20)
        Me.txtOutlierSigLev.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(251, 98)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "for"
        '
        'cboFDRType
        '
        Me.cboFDRType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFDRType.FormattingEnabled = True
        Me.cboFDRType.Location = New System.Drawing.Point(286, 94)
        Me.cboFDRType.Name = "cboFDRType"
        Me.cboFDRType.Size = New System.Drawing.Size(100, 21)
        Me.cboFDRType.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(87, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(217, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Significance level for ratio outlier detection"
        '
        'chkOutputUnique
        '
        Me.chkOutputUnique.Location = New System.Drawing.Point(57, 170)
        Me.chkOutputUnique.Name = "chkOutputUnique"
        Me.chkOutputUnique.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkOutputUnique.Size = New System.Drawing.Size(329, 17)
        Me.chkOutputUnique.TabIndex = 10
        Me.chkOutputUnique.Text = "Output expression data for peptides unique to family member"
        Me.chkOutputUnique.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(319, 268)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 12
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(222, 268)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(79, 23)
        Me.OK_Button.TabIndex = 11
        Me.OK_Button.Text = "OK"
        '
        'cboTargetFDR
        '
        Me.cboTargetFDR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTargetFDR.FormattingEnabled = True
        Me.cboTargetFDR.Location = New System.Drawing.Point(124, 94)
        Me.cboTargetFDR.Name = "cboTargetFDR"
        Me.cboTargetFDR.Size = New System.Drawing.Size(110, 21)
        Me.cboTargetFDR.TabIndex = 13
        '
        'chkLfqRefStar
        '
        Me.chkLfqRefStar.Location = New System.Drawing.Point(49, 17)
        Me.chkLfqRefStar.Name = "chkLfqRefStar"
        Me.chkLfqRefStar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkLfqRefStar.Size = New System.Drawing.Size(337, 24)
        Me.chkLfqRefStar.TabIndex = 1
        Me.chkLfqRefStar.Text = "Output ratios to reference sample for label-free"
        Me.chkLfqRefStar.UseVisualStyleBackColor = True
        Me.chkLfqRefStar.Visible = False
        '
        'chkOutputAverage
        '
        Me.chkOutputAverage.AutoSize = True
        Me.chkOutputAverage.Location = New System.Drawing.Point(31, 208)
        Me.chkOutputAverage.Name = "chkOutputAverage"
        Me.chkOutputAverage.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkOutputAverage.Size = New System.Drawing.Size(213, 17)
        Me.chkOutputAverage.TabIndex = 14
        Me.chkOutputAverage.Text = "Output Top-3 (Average) intensity values"
        Me.chkOutputAverage.UseVisualStyleBackColor = True
        '
        'cboAveragePeptideSelection
        '
        Me.cboAveragePeptideSelection.FormattingEnabled = True
        Me.cboAveragePeptideSelection.Location = New System.Drawing.Point(265, 205)
        Me.cboAveragePeptideSelection.Name = "cboAveragePeptideSelection"
        Me.cboAveragePeptideSelection.Size = New System.Drawing.Size(121, 21)
        Me.cboAveragePeptideSelection.TabIndex = 15
        '
        'frmSampleMapSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(435, 315)
        Me.Controls.Add(Me.cboAveragePeptideSelection)
        Me.Controls.Add(Me.chkOutputAverage)
        Me.Controls.Add(Me.cboTargetFDR)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.chkOutputUnique)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cboFDRType)
        Me.Controls.Add(Me.txtOutlierSigLev)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSigThreshPep)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkLfqRefStar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSampleMapSettings"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sample map settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSigThreshPep As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOutlierSigLev As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboFDRType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkOutputUnique As System.Windows.Forms.CheckBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents cboTargetFDR As System.Windows.Forms.ComboBox
    Friend WithEvents chkLfqRefStar As System.Windows.Forms.CheckBox
    Friend WithEvents chkOutputAverage As System.Windows.Forms.CheckBox
    Friend WithEvents cboAveragePeptideSelection As System.Windows.Forms.ComboBox
End Class
