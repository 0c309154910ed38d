Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSampleMapProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSampleMapProgress))
        Me.lblSampleMapProgress = New System.Windows.Forms.Label()
        Me.cmdSampleMapCalcCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSampleMapProgress
        '
        Me.lblSampleMapProgress.AutoEllipsis = True
        Me.lblSampleMapProgress.Location = New System.Drawing.Point(44, 32)
        Me.lblSampleMapProgress.Name = "lblSampleMapProgress"
        Me.lblSampleMapProgress.Size = New System.Drawing.Size(467, 44)
        Me.lblSampleMapProgress.TabIndex = 0
        Me.lblSampleMapProgress.Text = "Label1"
        '
        'cmdSampleMapCalcCancel
        '
        Me.cmdSampleMapCalcCancel.Location = New System.Drawing.Point(451, 90)
        Me.cmdSampleMapCalcCancel.Name = "cmdSampleMapCalcCancel"
        Me.cmdSampleMapCalcCancel.Size = New System.Drawing.Size(96, 27)
        Me.cmdSampleMapCalcCancel.TabIndex = 1
        Me.cmdSampleMapCalcCancel.Text = "Cancel"
        Me.cmdSampleMapCalcCancel.UseVisualStyleBackColor = True
        '
        'frmSampleMapProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 127)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdSampleMapCalcCancel)
        Me.Controls.Add(Me.lblSampleMapProgress)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSampleMapProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Creating quantitation summary"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSampleMapProgress As System.Windows.Forms.Label
    Friend WithEvents cmdSampleMapCalcCancel As System.Windows.Forms.Button
End Class
