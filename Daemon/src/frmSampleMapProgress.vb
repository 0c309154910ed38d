''' <summary>
''' Progress window that disables its owner while open and re-enables it on close. Cancel sets both
''' a flag and a shared token source, so running work can check either; ShowSaveDialog parents save
''' dialogs to this window.
''' </summary>
Public Class frmSampleMapProgress

    Public cts As New Threading.CancellationTokenSource
    Public cancelRequest As Boolean = False

    Private Sub frmSampleMapProgress_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Owner must be set before showing.
        Owner.Enabled = True
        Application.DoEvents()
    End Sub

    Private Sub frmSampleMapProgress_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.CenterToParent()
        Owner.Enabled = False
        Application.DoEvents()
    End Sub

    Private Sub cmdSampleMapCalcCancel_Click(sender As Object, e As EventArgs) Handles cmdSampleMapCalcCancel.Click
        cancelRequest = True
        cts.Cancel()
        Application.DoEvents()
    End Sub

    Public Function ShowSaveDialog(ByVal sfd As SaveFileDialog) As DialogResult
        Return sfd.ShowDialog(Me)
    End Function

End Class
