' Lets the user move modification names from an available list into fixed or variable lists, and
' copies the chosen lists back to the main form's parameter lists on OK. Load fills the fixed and
' variable lists from the main form before the available list is built, so that chosen names can
' be removed from it. The available list is read from the sections of server.dat, and the show-all
' checkbox decides whether the hidden section is included. The checkbox state is kept in the user
' preference store: it is read on Load and written on OK. Cancel closes without touching the main
' form.
Option Strict Off
Option Explicit On

Friend Class frmModifications
    Inherits System.Windows.Forms.Form
    Private Sub cmdAll2Fixed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll2Fixed.Click
        moveMod(lstAllMods, lstFixedMods)
    End Sub
    Private Sub cmdAll2Variable_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll2Variable.Click
        moveMod(lstAllMods, lstVariableMods)
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub cmdFixed2All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFixed2All.Click
        moveMod(lstFixedMods, lstAllMods)
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim i As Short

        ' A failure to save the preference is swallowed so the chosen lists are still copied back.
        Try

            ' Store prefs for modifications:
            Using ps As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.eUser, "Preferences", True)
                ' CStr on the enum gives its numeric value, e.g. "1" for Checked, which is the
                ' form Load parses back with CShort.
                ps.SetValue("ShowAllMods", CStr(chkShowAllMods.CheckState))
            End Using

        Catch ex As Exception
        End Try

        ' Send to the form:
        frmMain.lstParamMODS.Items.Clear()

        ' Fixed
        For i = 0 To (lstFixedMods.Items.Count - 1)
            ' The main form's list is cleared first and then refilled in this list's order, so it
            ' ends up matching exactly.
            frmMain.lstParamMODS.Items.Add(lstFixedMods.Items(i).ToString)
        Next

        ' Variable
        frmMain.lstParamIT_MODS.Items.Clear()

        For i = 0 To (lstVariableMods.Items.Count - 1)
            frmMain.lstParamIT_MODS.Items.Add(lstVariableMods.Items(i).ToString)
        Next i
        ' Set on every OK, even if nothing was moved.
        ParamDirty = True
        Me.Close()
    End Sub
    Private Sub cmdVariable2All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVariable2All.Click
        moveMod(lstVariableMods, lstAllMods)
    End Sub
    Private Sub frmModifications_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim str As String
        Dim item As Object

        Me.Text = "Mascot Daemon: Select Modifications"

        ' Help
        HelpContext()

        ' Move the modifications from the parameter editor to this form:

        'If something breaks - just use default behaviour
        Try

            ' Load prefs for modifications:
            Using ps As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.eUser, "Preferences", False)
                ' If there is no store or no key, the box is unchecked. A non-numeric stored value
                ' makes CShort throw, the Catch swallows it, and the designer's state is kept.
                If ps.Exists AndAlso ps.GetValue("ShowAllMods") IsNot Nothing Then
                    chkShowAllMods.CheckState = CType(CShort(ps.GetValue("ShowAllMods")), CheckState)
                Else
                    chkShowAllMods.CheckState = CheckState.Unchecked
                End If
            End Using

        Catch ex As Exception

        End Try


        ' Fixed
        For Each item In frmMain.lstParamMODS.Items
            ' With Option Strict Off, each item is converted implicitly to a String.
            str = item
            lstFixedMods.Items.Add(str)
        Next

        ' Variable
        For Each item In frmMain.lstParamIT_MODS.Items
            str = item
            lstVariableMods.Items.Add(str)
        Next

        ' If setting CheckState above raised the change event, that rebuild ran before the chosen
        ' lists were filled. This call rebuilds the list again so that chosen names are removed
        ' from it.
        chkShowAllMods_CheckStateChanged(chkShowAllMods, New System.EventArgs())

        System.Windows.Forms.Application.DoEvents()


    End Sub
    Private Sub HelpContext()
        ' Ties F1 on this form to the Modifications section of the parameter editor help page.
        frmMain.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
        frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Parameter_Editor_Tab.htm#Modifications")

    End Sub
    Private Sub chkShowAllMods_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShowAllMods.CheckStateChanged
        Dim sLine As String
        Dim bAccept As Boolean
        Dim i As Short, j As Short

        lstAllMods.Items.Clear()

        ' This handler has no Try, so a missing or unreadable server.dat raises out of it, and
        ' also out of Load.
        Using sFile As New System.IO.StreamReader(System.IO.Path.Combine(modGlobal.myAppDataPath, "server.dat"))
            Do Until sFile.EndOfStream
                sLine = sFile.ReadLine()
                sLine = sLine.Trim

                ' Need to work out whether this is a modifications line.
                If (sLine.Length > 0) AndAlso (sLine.Substring(0, 1) = "[") Then
                    ' [MODS] or [HIDDEN_MODS]
                    If sLine = "[MODS]" Then
                        bAccept = True
                    ElseIf sLine = "[HIDDEN_MODS]" Then
                        ' Both Checked and Indeterminate include the hidden section.
                        If Me.chkShowAllMods.CheckState <> CheckState.Unchecked Then
                            ' Only add if we want to see the hidden mods ...
                            bAccept = True
                        Else
                            bAccept = False
                        End If
                    Else
                        bAccept = False
                    End If
                ElseIf (sLine = "" Or sLine = Chr(34)) Then
                    bAccept = False
                Else
                    If bAccept Then
                        lstAllMods.Items.Add(sLine)
                    End If
                End If
            Loop
        End Using

        ' Cross-check against modifications chosen:
        ' 1. fixed
        For i = 0 To (lstFixedMods.Items.Count - 1)
            ' The upper bound is fixed when the loop starts, and RemoveAt shifts later items down.
            ' Exit For stops j from running past the shrunken list, and it also means only the
            ' first matching entry is removed per chosen name.
            For j = 0 To (lstAllMods.Items.Count - 1)
                If lstFixedMods.Items(i).ToString() = lstAllMods.Items(j).ToString() Then
                    lstAllMods.Items.RemoveAt(j)
                    Exit For
                End If
            Next
        Next i

        ' 2. variable
        For i = 0 To (lstVariableMods.Items.Count - 1)
            For j = 0 To (lstAllMods.Items.Count - 1)
                If lstVariableMods.Items(i).ToString() = lstAllMods.Items(j).ToString() Then
                    lstAllMods.Items.RemoveAt(j)
                    Exit For
                End If
            Next
        Next i
    End Sub
    ''' <summary>
    ''' Moves only the selected item and appends it to the end of the target list. Items.Remove
    ''' drops the first item equal to the selection, so if an equal string appears earlier in the
    ''' list, that earlier copy is the one removed.
    ''' </summary>
    Private Sub moveMod(ByRef fromList As System.Windows.Forms.ListBox, ByRef toList As System.Windows.Forms.ListBox)
        Dim sMod As String

        ' No modifications in source list:
        If fromList.Items.Count = 0 Then
            Return
        End If
        ' No selection:
        If fromList.SelectedIndex = -1 Then
            Return
        End If

        sMod = fromList.SelectedItem.ToString()
        fromList.Items.Remove(fromList.SelectedItem)
        toList.Items.Add(sMod)
    End Sub
    Private Sub lstAllMods_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstAllMods.SelectedIndexChanged
        ' Both move buttons are usable only while an available item is selected.
        If Me.lstAllMods.SelectedIndex = -1 Then
            Me.cmdAll2Fixed.Enabled = False
            Me.cmdAll2Variable.Enabled = False
        Else
            Me.cmdAll2Fixed.Enabled = True
            Me.cmdAll2Variable.Enabled = True
        End If
    End Sub

    Private Sub lstFixedMods_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstFixedMods.SelectedIndexChanged
        ' The remove-from-fixed button follows the fixed list's selection.
        If Me.lstFixedMods.SelectedIndex = -1 Then
            Me.cmdFixed2All.Enabled = False
        Else
            Me.cmdFixed2All.Enabled = True
        End If
    End Sub
    Private Sub lstVariableMods_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstVariableMods.SelectedIndexChanged
        ' The remove-from-variable button follows the variable list's selection.
        If Me.lstVariableMods.SelectedIndex = -1 Then
            Me.cmdVariable2All.Enabled = False
        Else
            Me.cmdVariable2All.Enabled = True
        End If
    End Sub
End Class
