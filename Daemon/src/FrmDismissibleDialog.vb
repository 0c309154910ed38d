''' <summary>
''' Shows the caller-set DisplayText in a fixed-border dialog with a "don't show again" check box.
''' DisplayText must be set before the form loads. The button closes the dialog with
''' DialogResult.OK.
''' </summary>
Public Class FrmDismissibleDialog
    Public DisplayText As String

    Private Sub FrmDismissibleDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = DisplayText
        Label1.AutoSize = True
        CheckBox1.Text = "Don't show this message again"
        CheckBox1.AutoSize = True
        FormBorderStyle = FormBorderStyle.FixedDialog

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
        Me.Close()

    End Sub
End Class
