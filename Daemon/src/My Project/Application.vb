Namespace My
    ' The GUI starts with frmMain's default instance: the dialogs reach the main form through it.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Daemon.frmMain
        End Sub
    End Class
End Namespace
