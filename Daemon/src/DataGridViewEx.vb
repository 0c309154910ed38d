''' <summary>
''' Blocks the Delete, Ctrl+V and Ctrl+X keys whenever any selected cell lies in columns 0 through
''' 9, so those columns cannot be cleared, pasted into or cut from the keyboard.
''' </summary>
Public Class DataGridViewEx
    Inherits DataGridView

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Delete Or keyData = (Keys.V Or Keys.Control) Or keyData = (Keys.X Or Keys.Control) Then
            If Me.SelectedCells.Count > 0 Then
                For Each dgvc As DataGridViewCell In Me.SelectedCells
                    If dgvc.ColumnIndex >= 0 AndAlso dgvc.ColumnIndex < 10 Then
                        ' Returning True marks the key as handled, so one such cell blocks the key
                        ' for the whole selection.
                        Return True
                    End If
                Next

            End If

        End If

        Return MyBase.ProcessCmdKey(msg, keyData)   '  after filtering

    End Function

End Class
