' Shows the options for the given machine-learning adapters in a fixed-size dialog. SetupForm has
' GUIHelper build their controls in FlowLayoutPanel1, and UpdateSelectedValues has GUIHelper read
' that same panel back. OK marks the parameters as changed, while Cancel does not.
Imports System.Collections.Generic
Imports matrix_science.mascot_daemon
Imports Matrix = matrix_science.msparser

Public Class FrmOptionsMachineLearning

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK

        ' Set on every OK, even when no option was altered.
        ParamDirty = True
        Me.Close()
    End Sub


    Public Sub SetupForm(ByVal adapters As List(Of MachineLearningAdapter))
        matrix_science.mascot_daemon.GUIHelper.SetupMLAdapterOptions(Me.FlowLayoutPanel1, adapters)
    End Sub

    Public Sub UpdateSelectedValues()
        matrix_science.mascot_daemon.GUIHelper.UpdateMLAdapterSettings(Me.FlowLayoutPanel1)
    End Sub

    Private Sub FrmOptionsMachineLearning_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FlowLayoutPanel1.SetFlowBreak(cbMascotFeatures, True)
        FlowLayoutPanel1.AutoScroll = True

        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
    End Sub
End Class
