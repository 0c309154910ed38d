' Lets the user pick or type a parameter set label to open, delete or save. The shared
' ParamSetLabel carries the mode in and the chosen label out. On load, the mode picks which combo
' box is shown and stored in combo. ParamSetLabel is then cleared. The sort radio buttons reload
' the labels from the database and remember the order in parameterSortOrder. OK writes the
' selected or typed label back.
Option Explicit On

Imports MascotDataAccess
Imports MascotLib

Friend Class frmChooseParamSetLabel
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' This form is also used to get the label for deleting parameter sets
	''' </summary>
	''' <remarks></remarks>

	Dim combo As Object

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' A selected list entry wins. With nothing selected, the combo's trimmed text is returned,
        ' so a typed label can be given.
        If combo.SelectedIndex > -1 Then
            ParamSetLabel = combo.SelectedItem.ToString
        Else
            ParamSetLabel = Trim(CStr(combo.Text))
        End If
        Me.Close()

    End Sub

    Private Sub frmChooseParamSetLabel_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        HelpContext()

        ' ParamSetLabel arrives as a mode keyword. "open" and "delete" both use the open combo,
        ' and delete also relabels OK. Any other value means save.
        If ParamSetLabel = "open" Then
            Me.Text = "Open parameter set"
            cboParamSetOpen.Visible = True
            cboParamSetSave.Visible = False
            combo = cboParamSetOpen
        ElseIf ParamSetLabel = "delete" Then
            Me.Text = "Delete parameter set"
            cboParamSetOpen.Visible = True
            cboParamSetSave.Visible = False
            combo = cboParamSetOpen
            Me.cmdOK.Text = "Delete"
        Else
            Me.Text = "Save parameter set as"
            cboParamSetOpen.Visible = False
            cboParamSetSave.Visible = True
            combo = cboParamSetSave
        End If
        ' Clearing here means closing with Cancel or the title bar leaves the caller an empty
        ' label.
        ParamSetLabel = ""

		' Setting Checked raises CheckedChanged only when the value changes. The shared handler is
		' called directly so the list fills even if the button was already checked. The list may
		' load twice, but it is cleared first each time.
		If parameterSortOrder = ParameterSortPreference.DateSortedDescending Then
			optParamSetSort_date.Checked = True
			optParamSetSort_CheckedChanged(optParamSetSort_date, New System.EventArgs())
		Else
			optParamSetSort_alpha.Checked = True
			optParamSetSort_CheckedChanged(optParamSetSort_alpha, New System.EventArgs())
		End If

		System.Windows.Forms.Application.DoEvents()

	End Sub

    Private Sub HelpContext()

		Call frmMain.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Call frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Parameter_Editor_Tab.htm")

	End Sub

    ''' <summary>
    ''' Saves the chosen sort order, then refills combo with every label from DaemonParamsTable.
    ''' Date order lists newest modified first, and alphabetical order lists A to Z.
    ''' </summary>
    Private Sub optParamSetSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

		' This is re-entrant for some reason. Safer to protect here.
		If combo Is Nothing Then Exit Sub

		If optParamSetSort_alpha.Checked = True Then
			parameterSortOrder = ParameterSortPreference.AlphabeticalAsc
		Else
			parameterSortOrder = ParameterSortPreference.DateSortedDescending
		End If

		Using conn As New MascotDataAccess.MascotDBConnection(modGlobal.strADOConnect, modGlobal.iOdbcDbEngine)

			Dim daemonParamsTable = New DaemonParamsTable(conn)

			' Clearing before the reload keeps entries from piling up on repeated sort changes.
			combo.items.Clear()
			If parameterSortOrder = ParameterSortPreference.DateSortedDescending Then
				daemonParamsTable.SortString = "last_modified DESC"
			Else
				daemonParamsTable.SortString = "parameter_set_label ASC"
			End If
			daemonParamsTable.Reload()

			For Each daemonParamsRow As DaemonParamsRow In daemonParamsTable
				combo.Items.Add(daemonParamsRow.parameter_set_label)
			Next
		End Using

		' Select the first combo item
		If combo.Items.Count > 0 Then
			' OK then returns the first listed label unless the user picks another. With an empty
			' table the index stays -1 and OK falls back to the text.
			combo.SelectedIndex = 0
		End If

	End Sub

    ''' <summary>
    ''' Only the button becoming checked reloads the list. The button being unchecked also raises
    ''' CheckedChanged.
    ''' </summary>
    Private Sub optParamSetSort_alpha_CheckedChanged(sender As Object, e As EventArgs) Handles optParamSetSort_alpha.CheckedChanged
        If optParamSetSort_alpha.Checked Then
            optParamSetSort_CheckedChanged(optParamSetSort_alpha, e)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the alphabetical handler, so one click reloads the list once.
    ''' </summary>
    Private Sub optParamSetSort_date_CheckedChanged(sender As Object, e As EventArgs) Handles optParamSetSort_date.CheckedChanged
        If optParamSetSort_date.Checked Then
            optParamSetSort_CheckedChanged(optParamSetSort_date, e)
        End If

    End Sub

End Class
