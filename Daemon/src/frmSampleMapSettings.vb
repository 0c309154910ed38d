''' <summary>
''' Settings dialog where OK and Cancel set DialogResult before closing so the caller can test it,
''' leaving either text box forces its number into a fixed range, and the average-output check box
''' turns the peptide-selection combo on or off.
''' </summary>
Public Class frmSampleMapSettings
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub txtOutlierSigLev_Leave(sender As Object, e As EventArgs) Handles txtOutlierSigLev.Leave
        Dim dVal As Double

        ' Val reads only the leading number and always uses a period as decimal separator, so
        ' "0.1x" gives 0.1 and non-numeric text gives 0, which fails the range check below.
        dVal = Val(txtOutlierSigLev.Text)

        If (dVal >= 0.005 And dVal <= 0.2) Then
            ' Writing back with the invariant culture keeps the period separator that Val needs on
            ' the next read.
            txtOutlierSigLev.Text = dVal.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Else
            ''Did not get an expected value
            MsgBox("Valid range for outlier significance level is 0.005 to 0.2", , "Mascot Daemon")
            txtOutlierSigLev.Text = "0.05"
        End If

    End Sub
    Private Sub txtSigThreshPep_Leave(sender As Object, e As EventArgs) Handles txtSigThreshPep.Leave
        Dim dVal As Double
        dVal = Val(Me.txtSigThreshPep.Text)
        ' Example: empty text gives 0, below 1E-18, so the field resets to 0.05.
        If (dVal >= 0.000000000000000001 And dVal <= 0.99) Then
            Me.txtSigThreshPep.Text = dVal.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Else
            MsgBox("Valid range for significance threshold for peptide matches is 1E-18 to 0.99", , "Mascot Daemon")
            Me.txtSigThreshPep.Text = "0.05"
        End If

    End Sub
    Private Sub cbOutputAverage_CheckedChanged(sender As Object, e As EventArgs) Handles chkOutputAverage.CheckedChanged
        If Me.chkOutputAverage.Checked Then
            Me.cboAveragePeptideSelection.Enabled = True
        Else
            Me.cboAveragePeptideSelection.Enabled = False
        End If
    End Sub
End Class
