Option Strict Off
Option Explicit On

Imports System.IO
Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub cmdParamNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdParamNew.Click, mnuFileNew.Click
        ' Both the button and the File menu item run this; when the set has unsaved edits,
        ' QuerySave is asked first, and a False result leaves the editor untouched.
        If ParamDirty AndAlso Not QuerySave(lblParamPfile.Tag) Then Exit Sub
        NewParameterForm()
    End Sub

    Private Sub cmdParamOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdParamOpen.Click, mnuFileOpen.Click
        If ParamDirty AndAlso Not QuerySave(lblParamPfile.Tag) Then Exit Sub
        ' An empty name means the dialog or label chooser was cancelled, so nothing is opened.
        ' Unsaved edits have already been handled above by that point.
        Dim sName As String = ChooseParameterSet("open", dlgFileOpen)
        If sName <> "" Then OpenParameterFile(sName)
    End Sub

    Private Sub cmdParamSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdParamSave.Click, mnuFileSave.Click
        ' An empty Tag means no name is recorded for the set in the editor, so Save falls back to
        ' Save As to ask for one.
        If CStr(lblParamPfile.Tag) = "" Then
            cmdParamSaveAs_Click(sender, e)
        Else
            SaveParameterSet(CStr(lblParamPfile.Tag))
        End If
    End Sub

    Private Sub cmdParamSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdParamSaveAs.Click, mnuFileSaveAs.Click
        Dim sName As String = ChooseParameterSet("save", dlgFileSave)
        If sName <> "" Then SaveParameterSet(sName)
    End Sub

    Private Sub mnuFileDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFileDelete.Click
        Dim sName As String = ChooseParameterSet("delete", dlgFileOpen)
        If sName = "" Then Exit Sub
        ' The same flag that ChooseParameterSet tests decides the store, so sName is a file path
        ' in one branch and a table label in the other.
        If Utilities.g_bparametersFromFile Then
            File.Delete(sName)
        Else
            Using db As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim p As New DaemonParamsTable(db)
                p.Delete(p.GetParameterSetWithLabel(sName))
            End Using
        End If
        ' The editor keeps the deleted set's values, no longer saved anywhere
        If sName = CStr(lblParamPfile.Tag) Then lblParamPfile.Text = "" : lblParamPfile.Tag = ""
    End Sub

    ''' <summary>
    ''' A .par file in the parameters folder (ParametersFromFile) or a label of the parameters
    ''' table, chosen for sMode "open", "delete" or "save"; "" when cancelled.
    ''' </summary>
    Private Function ChooseParameterSet(ByVal sMode As String, ByVal dlg As FileDialog) As String
        ' With files, the result is the full path the standard dialog returns; Cancel gives "".
        If Utilities.g_bparametersFromFile Then
            dlg.InitialDirectory = Path.Combine(myAppDataPath, "parameters")
            dlg.Filter = "Parameter files (*.par)|*.par|All files (*.*)|*.*"
            dlg.DefaultExt = "par"
            dlg.FileName = ""
            Return If(dlg.ShowDialog() = DialogResult.OK, dlg.FileName, "")
        End If
        ' ParamSetLabel is set to the mode before the label dialog and returned after it closes,
        ' so the result is whatever that dialog leaves in it.
        ParamSetLabel = sMode
        Using f As New frmChooseParamSetLabel
            f.ShowDialog()
        End Using
        Return ParamSetLabel
    End Function

    ''' <summary>
    ''' Writes the editor's controls as the set sName, every key in the form OpenParameterFile
    ''' reads back: KEY=value lines in the file, or the row of that label (replaced or added).
    ''' A key with no value is left out (a row gets null).
    ''' </summary>
    Private Sub SaveParameterSet(ByVal sName As String)
        Dim row As New DaemonParamsRow
        With row
            .COM = txtParamCOM.Text
            ' Numeric fields go through ParamNumber, so text such as "" or "abc" becomes null
            ' instead of making CSng throw.
            .SEG = ParamNumber(txtParamSEG.Text)
            .TOL = ParamNumber(txtParamTOL.Text)
            .TOLU = cboParamTOLU.Text
            .ITOL = ParamNumber(txtParamITOL.Text)
            .ITOLU = cboParamITOLU.Text
            ' SelectedIndex is -1 when nothing is selected, and that value is stored as it is.
            .PFA = cboParamPFA.SelectedIndex
            ' List entries are joined, databases with commas and modifications with "@". For
            ' example, items A and B give "A,B".
            .DB = String.Join(",", lstParamDB.Items.Cast(Of Object))
            .MODS = String.Join("@", lstParamMODS.Items.Cast(Of Object))
            .MASS = If(optParamMASS_avg.Checked, "Average", "Monoisotopic")
            .CLE = cboParamCLE.Text
            .SEARCH = If(chkParamSEARCH.Checked, "MIS", "PMF")
            .USERNAME = txtParamUSERNAME.Text
            .USEREMAIL = txtParamUSEREMAIL.Text
            .CHARGE = cboParamCHARGE.Text
            ' Val reads the leading number, so "50" gives 50 and text with no leading digits gives
            ' 0.
            .REPORT = CInt(Val(cboParamREPORT.Text))
            .FORMAT = cboParamFORMAT.Text
            .IT_MODS = String.Join("@", lstParamIT_MODS.Items.Cast(Of Object))
            .TAXONOMY = cboParamTAXONOMY.Text
            .INSTRUMENT = cboParamINSTRUMENT.Text
            .QUANTITATION = cboParamQUANTITATION.Text
            .PEP_ISOTOPE_ERROR = cboParamPEP_ISOTOPE_ERROR.SelectedIndex
            .CROSSLINKING = cboParamCrossLinking.Text
            ' For example, "1%" becomes "1" and "(no target)" becomes "0".
            .TARGET_FDR_PERCENT = Replace(Replace(cboParamTARGET_FDR_PERCENT.Text, "(no target)", "0"), "%", "")
            .DECOY = If(chkParamDECOY.Checked, "1", "0")
            .ERRORTOLERANT = If(chkParamERRORTOLERANT.Checked, "1", "0")
            .ET_CLASSIFICATIONS = String.Join(",", m_selectedETModClasses)
            ' Unlike DECOY, an unchecked box gives "" here, so the loop below turns it to null and
            ' it drops out of the saved set.
            .PERCOLATE = If(chkParamPERCOLATE.Checked, "1", "")
            .ML_ADAPTER_PARAM = If(chkParamPERCOLATE.Checked, String.Join(",", m_allMLAdapters.Where(Function(a) a.Enabled).Select(Function(a) a.Name)), "")
        End With
        ' CStr of Nothing is "", so null numbers stay null. Every other empty string becomes
        ' Nothing, while "0" is kept.
        For Each sKey As String In row.FieldNames
            If CStr(row.Field(sKey).Value) = "" Then row.Field(sKey).Value = Nothing
        Next
        Try
            If Utilities.g_bparametersFromFile Then
                ' Null fields are skipped, so the file holds one KEY=value line per field that has
                ' a value, in FieldNames order.
                File.WriteAllLines(sName, row.FieldNames.Where(Function(k) row.Field(k).Value IsNot Nothing).Select(Function(k) k & "=" & CStr(row.Field(k).Value)))
            Else
                row.parameter_set_label = sName
                row.last_modified = Now()
                Using db As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                    Dim p As New DaemonParamsTable(db)
                    If p.GetParameterSetWithLabel(sName) Is Nothing Then p.AddNew(row) Else p.Update(row)
                End Using
            End If
        Catch ex As Exception
            ' On failure the name label and the dirty flag keep their old values, so the set still
            ' counts as unsaved.
            MsgBox("Unable to save parameter set " & sName & ": " & ex.Message, vbOKOnly, "Mascot Daemon")
            Exit Sub
        End Try
        ' Text and Tag both take the name; Tag is what Save and Delete compare against.
        lblParamPfile.Text = sName
        lblParamPfile.Tag = sName
        ParamDirty = False
    End Sub

    ''' <summary>
    ''' For example, "0.5" gives 0.5, while "" or any text IsNumeric rejects gives Nothing.
    ''' </summary>
    Private Shared Function ParamNumber(ByVal sText As String) As Single?
        If IsNumeric(sText) Then Return CSng(sText)
        Return Nothing
    End Function

    Private Sub cmdParamMODS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdParamMODS.Click
        Using f As New frmModifications
            f.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' A selection change in any of these combos, or toggling the decoy box, marks the set as
    ''' unsaved, which New and Open check before replacing it.
    ''' </summary>
    Private Sub Param_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles cboParamCHARGE.SelectedIndexChanged, cboParamCLE.SelectedIndexChanged, cboParamFORMAT.SelectedIndexChanged, cboParamINSTRUMENT.SelectedIndexChanged, cboParamITOLU.SelectedIndexChanged, cboParamPEP_ISOTOPE_ERROR.SelectedIndexChanged, cboParamPFA.SelectedIndexChanged, cboParamQUANTITATION.SelectedIndexChanged, cboParamREPORT.SelectedIndexChanged, cboParamTAXONOMY.SelectedIndexChanged, cboParamTOLU.SelectedIndexChanged, cboParamTARGET_FDR_PERCENT.SelectedIndexChanged, cboParamCrossLinking.SelectedIndexChanged, chkParamDECOY.CheckStateChanged
        ParamDirty = True
    End Sub

    Private Sub chkParamERRORTOLERANT_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkParamERRORTOLERANT.CheckStateChanged
        ' the error tolerant classes button follows the box
        chkParamSEARCH_CheckStateChanged(chkParamSEARCH, e)
    End Sub

    ' The lists are narrow: the tooltip shows the selected entries in full
    Private Sub lstParam_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstParamDB.SelectedIndexChanged, lstParamMODS.SelectedIndexChanged, lstParamIT_MODS.SelectedIndexChanged
        ' The sender is cast, so one handler serves all three lists. With nothing selected, the
        ' joined string and the tooltip are empty.
        ToolTip1.SetToolTip(sender, String.Join(", ", CType(sender, ListBox).SelectedItems.Cast(Of Object)))
    End Sub

End Class
