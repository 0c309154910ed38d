Option Strict Off
Option Explicit On

''' <summary>
''' The export of a task's results: edits ExportFields, the export_dat_2.pl parameters that the
''' engine appends to its export request, one name=value a line here.
''' </summary>
Friend Class frmOptionsExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one export parameter a line. ExportFields stores the same parameters joined by
    ''' "&amp;".
    ''' </summary>
    Private txtFields As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Me.Text = "Mascot Daemon: Export of search results"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.CancelButton = cmdCancel
        Me.Size = New Size(420, 320)
        Dim pnlButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pnlButtons.Controls.Add(cmdOK)
        pnlButtons.Controls.Add(cmdCancel)
        Me.Controls.Add(txtFields)
        Me.Controls.Add(New Label With {.Text = "Export parameters (name=value, one a line; none: no export)", .Dock = DockStyle.Top, .Height = 20})
        Me.Controls.Add(pnlButtons)
        ' Each "&" becomes a line break, so "a=1&b=2" shows as two lines.
        txtFields.Text = Replace(ExportFields, "&", vbCrLf)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Splitting on CR and LF with empty entries removed, then trimming and dropping blanks,
        ' turns " a=1 " + CRLF + CRLF + "b=2" into "a=1&b=2". Cancel skips this, so ExportFields
        ' keeps its old value.
        ExportFields = Join(txtFields.Text.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToArray(), "&")
        ' Any non-empty string compares greater than "", so the tell-tale is set only when at
        ' least one parameter remains.
        SetTaskExportTellTale(ExportFields > "")
    End Sub
End Class
