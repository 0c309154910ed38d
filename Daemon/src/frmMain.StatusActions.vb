Option Strict Off
Option Explicit On

Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The UID of the task selected in the status tree (a result node gives its task), or "".
    ''' </summary>
    Private Function SelectedTaskUID() As String
        Dim n As TreeNode = tvwStatus.SelectedNode
        If n IsNot Nothing AndAlso Microsoft.VisualBasic.Left(n.Name, 6) = "result" Then n = n.Parent
        If n Is Nothing OrElse Microsoft.VisualBasic.Left(n.Name, 5) <> "task_" Then Return ""
        Return Split(n.Name, "_")(1)
    End Function

    ' Writes the request the engine reads (Pause, Resume or Cancel); one request at a time.
    Private Sub RequestTaskAction(ByVal sRequest As String)
        Dim sUID As String = SelectedTaskUID()
        If sUID = "" Then Exit Sub
        Try
            Using DBConnect As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim taskTable As New DaemonTaskTable(DBConnect)
                taskTable.SetTaskActionRequest(CInt(sUID), sRequest)
            End Using
        Catch ex As Exception
            MsgBox("Sorry, " & LCase(ex.Message), vbOKOnly, "Mascot Daemon")
        End Try
        StatusRefresh()
    End Sub

    Private Sub cmdStatusPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStatusPause.Click, mnuActionPause.Click, PauseToolStripMenuItem.Click
        RequestTaskAction("Pause")
    End Sub

    Private Sub cmdStatusResume_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStatusResume.Click, mnuActionResume.Click, ResumeToolStripMenuItem.Click
        RequestTaskAction("Resume")
    End Sub

    Private Sub cmdStatusCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStatusCancel.Click, mnuActionCancel.Click, CancelToolStripMenuItem.Click
        RequestTaskAction("Cancel")
    End Sub

    ' The task's fields into the Task Editor as "Copy of ...", ready to run again.
    Private Sub cmdStatusClone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStatusClone.Click, mnuActionClone.Click, CloneToolStripMenuItem.Click
        Dim sUID As String = SelectedTaskUID()
        If sUID = "" Then Exit Sub
        LoadTaskControls(CInt(sUID))
        tabMain.SelectedIndex = 2
    End Sub

    Private Sub cmdStatusDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStatusDelete.Click, mnuActionDelete.Click, DeleteToolStripMenuItem.Click
        Dim sUID As String = SelectedTaskUID()
        If sUID = "" Then Exit Sub
        DeleteTask(sUID)
        ' The deleted node may have been the selected one: show the task list again.
        tvwStatus.SelectedNode = tvwStatus.Nodes("root")
    End Sub

    ' A task node's results are added when it is expanded (its "dummy_" child only gives the glyph).
    Private Sub tvwStatus_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvwStatus.BeforeExpand
        If Microsoft.VisualBasic.Left(e.Node.Name, 5) = "task_" And e.Node.Nodes.Count > 0 Then AddResultNodes(e.Node)
    End Sub

    ' A click on a column header sorts by it; a second click on the same column reverses the order.
    Private Sub lvwStatus_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvwStatus.ColumnClick
        If e.Column = m_lvwStatusSorter.SortColumn And m_lvwStatusSorter.Order = System.Windows.Forms.SortOrder.Ascending Then
            m_lvwStatusSorter.Order = System.Windows.Forms.SortOrder.Descending
        Else
            m_lvwStatusSorter.Order = System.Windows.Forms.SortOrder.Ascending
        End If
        m_lvwStatusSorter.SortColumn = e.Column
        lvwStatus.Sort()
    End Sub

End Class
