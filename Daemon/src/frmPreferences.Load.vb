' The form's Load handler fills the preferences dialog with built-in defaults and then overwrites
' them with the user's saved settings. It first reads the data importer definitions from an XML
' file in the app data folder. For each importer it fills one slot of several parallel arrays and
' adds a label, a path box and a Browse button to a flow panel. Each saved key is matched against
' importer names and against fixed setting names. The ODBC fields are unpacked last, so the saved
' engine decides which fields are shown.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports MascotLib
Imports MascotLib.Utilities

Partial Friend Class frmPreferences
	Inherits System.Windows.Forms.Form

	' Data importer global variables

	Private Sub frmPreferences_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Shared slot index into the parallel importer arrays; after the XML loop it equals the
		' number of importers added.
		Dim Elindex As Integer
		Text = "Mascot Daemon: Preferences"

		HelpContext()

		' Reset on every load, before any control is filled.
		CancelPreferences = True

		' Dynamically add in text boxes for each defined data importer

		If IsNothing(oUtilXmlAccess) Then
			' The XML reader is built only once and reused on later loads; if building it throws,
			' the message is shown, the object stays Nothing and no importer controls are added.
			Try
				oUtilXmlAccess = New UtilXmlAccess(Path.Combine(myAppDataPath, "daemon_di_utils.xml"),
												   Path.Combine(myAppDataPath, "daemon_di_utils_1.xsd"))
			Catch ex As Exception
				MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
			End Try
		End If
		Elindex = 0
		If Not IsNothing(oUtilXmlAccess) Then
		' Each utility node fills slot Elindex in every importer array, so the name, description,
		' folder, executable and controls of one importer share an index.
		For Each XMLnode As Xml.XmlNode In oUtilXmlAccess.UtilityNodeList
			' The name attribute is the key later matched against saved setting names to restore
			' that importer's path.
			strDataImportName(Elindex) = XMLnode.Attributes.GetNamedItem("name").Value
			For Each XMLnodechild As Xml.XmlNode In XMLnode
				' Child elements are matched by their prefixed name, so only ddiu: elements are
				' picked up and any others are ignored.
				Select Case XMLnodechild.Name
					Case "ddiu:description"
						strDataImportDescription(Elindex) = XMLnodechild.InnerText
					Case "ddiu:default_exe_dir"
						strDataImportDefault_exe_dir(Elindex) = XMLnodechild.InnerText
					Case "ddiu:exe_name"
						strDataImportExe_name(Elindex) = XMLnodechild.InnerText
				End Select
			Next

			' Label, text box and button are added in that order, and each has a flow break, so
			' each control sits on its own row.
			lblDataImport(Elindex) = New Label
			With lblDataImport(Elindex)
				.Width = 419
				.Height = 17
				.Anchor = AnchorStyles.Top Or AnchorStyles.Left
				.Text = "Full path to " & strDataImportDescription(Elindex)
			End With
			FlowLayoutPanel1.Controls.Add(lblDataImport(Elindex))
			FlowLayoutPanel1.SetFlowBreak(lblDataImport(Elindex), True)

			txtDataImport(Elindex) = New TextBox
			With txtDataImport(Elindex)
				.Width = 419
				.Height = 20
				.Anchor = AnchorStyles.Top Or AnchorStyles.Left
			End With
			FlowLayoutPanel1.Controls.Add(txtDataImport(Elindex))
			FlowLayoutPanel1.SetFlowBreak(txtDataImport(Elindex), True)

			cmdDataImport(Elindex) = New Button
			With cmdDataImport(Elindex)
				.Width = 89
				.Height = 25
				.Anchor = AnchorStyles.Top Or AnchorStyles.Right
				.Text = "Browse..."
			End With
			FlowLayoutPanel1.Controls.Add(cmdDataImport(Elindex))
			FlowLayoutPanel1.SetFlowBreak(cmdDataImport(Elindex), True)
			' Every Browse button is wired to the same handler, so the handler receives no index
			' and must tell the buttons apart from the sender.
			AddHandler cmdDataImport(Elindex).Click, AddressOf cmdDataImport_Click

			Elindex = Elindex + 1
		Next
		End If

		m_chkEventLogInDatabase.Checked = False

		'Check the appropriate radio button
		m_radSearchParmsDatabase.Checked = Not g_bparametersFromFile
		m_radSearchParmsTextFiles.Checked = g_bparametersFromFile

		'Set Insight integration check box
		chkInsightIntegration.Checked = False

		' Set use batch mode on by default
		chkUseBatchMode.Checked = True

		chkCommandLineMode.Checked = True

		'Populate engine priority list
		cboEnginePriority.Items.Clear()
		' The saved EnginePriority is an index into this list, so the item order (0 Normal, 1
		' Below normal, 2 Low) must stay fixed.
		cboEnginePriority.Items.Add("Normal")
		cboEnginePriority.Items.Add("Below normal")
		cboEnginePriority.Items.Add("Low")
		'Set default value = "Below normal"
		cboEnginePriority.SelectedIndex = 1

		' Set number of threads to use for Distiller operations as no. processors available
		cboDistillerThreads.Items.Clear()
		' Index 0 is Auto and index i holds the count i, so a saved index equals a thread count; a
		' 4-core machine gets Auto, 1, 2, 3, 4.
		cboDistillerThreads.Items.Insert(0, "Auto")
		For i As Integer = 1 To Environment.ProcessorCount
			cboDistillerThreads.Items.Insert(i, CStr(i))
		Next
		cboDistillerThreads.SelectedIndex = 0

		'Populate list of code pages
		Dim cpList As New Dictionary(Of Integer, String)
		For Each EncInfo As EncodingInfo In System.Text.Encoding.GetEncodings
			cpList.Add(EncInfo.CodePage, EncInfo.Name)
		Next
		' The binding is made only on the first load; later loads keep the existing source.
		If IsNothing(cboEncoding.DataSource) Then
			cboEncoding.Items.Clear()
			cboEncoding.DataSource = New BindingSource(cpList, Nothing) 'Add code page list
		End If
		cboEncoding.DisplayMember = "Value"
		cboEncoding.ValueMember = "Key"
		cboEncoding.SelectedValue = System.Text.Encoding.Default.CodePage

		' If the system default code page is not in the list, nothing is selected and UTF-8 is
		' used instead.
		If cboEncoding.SelectedIndex = -1 Then
			cboEncoding.SelectedValue = 65001 'UTF-8
		End If

		txtTimeout.Text = "300" '5min
		txtProxy.Text = ""

		cboAccessType.Items.Clear()
		' The saved AccessType is used directly as an index into these three items.
		cboAccessType.Items.Insert(0, "Registry default")
		cboAccessType.Items.Insert(1, "Direct connection")
		cboAccessType.Items.Insert(2, "Proxy server")
		cboAccessType.SelectedIndex = 0

		optProtocol_1.Checked = True

		txtPeakListRoot.Text = Path.Combine(myAppDataPath, "MGF")

		cboOdbcDbEngine.Items.Clear()
		' The saved OdbcDbEngine is an index into this list, and the default of 5 is the embedded
		' engine.
		cboOdbcDbEngine.Items.Insert(0, "Microsoft Access")
		cboOdbcDbEngine.Items.Insert(1, "Microsoft SQL Server")
		cboOdbcDbEngine.Items.Insert(2, "mySQL")
		cboOdbcDbEngine.Items.Insert(3, "Oracle")
		cboOdbcDbEngine.Items.Insert(4, "PostgreSQL")
		cboOdbcDbEngine.Items.Insert(5, "Embedded (VistaDB)")
		OdbcSettings.engine = 5
		ToolTip1.SetToolTip(cboOdbcDbEngine, "Choose database engine")

		txtTimerTick.Text = "10"            '10 sec timer tick interval
		txtNoDataDelay.Text = "10"          '10 second delay after failing to extract a task
		txtLockedOutDelay.Text = "60"       '60 second delay before retrying if locked out
		txtMonitorActionDelay.Text = "60"   '60 second delay between monitor actions
		txtFollowerActionDelay.Text = "60" '1 minute delay between follower actions
		txtTaskCheckInterval.Text = "15"    '15 second delay between checks for completed tasks

		' If the store does not exist, RegFiles keeps whatever value it already held.
		Using PrefStore = New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)
			If PrefStore.Exists Then
				RegFiles = PrefStore.GetAllSettings()
			End If
		End Using
		If Not RegFiles Is Nothing Then
			For Each strName As String In RegFiles.Keys
				Dim strValue As String = RegFiles.Item(strName)

				' The scan stops at the first empty name slot, which marks the end of the filled
				' importers; if every slot is filled it runs to the last index.
				For Elindex = 0 To UBound(strDataImportName)
					If IsNothing(strDataImportName(Elindex)) Then
						Exit For
					ElseIf strDataImportName(Elindex) = strName Then
						txtDataImport(Elindex).Text = strValue
					End If
				Next

				Select Case strName
					Case "BaseUrl"
						txtUrl.Text = strValue
					Case "PeakListRoot"
						txtPeakListRoot.Text = strValue
					Case "InsightIntegration"
						' Flags are stored as text; here any value other than "0" counts as on,
						' but CopyEventLogToTable and ParametersFromFile need exactly "1".
						If strValue = "0" Then
							chkInsightIntegration.Checked = False
						Else
							chkInsightIntegration.Checked = True
						End If
					Case "UseBatchMode"
						If strValue = "0" Then
							chkUseBatchMode.Checked = False
						Else
							chkUseBatchMode.Checked = True
						End If
					Case "CommandLineMode"
						If strValue = "0" Then
							chkCommandLineMode.Checked = False
						Else
							chkCommandLineMode.Checked = True
						End If
					Case "TimeOut"
						txtTimeout.Text = strValue
					Case "AccessType"
						' The value must parse as an integer and be a valid index (0 to 2).
						cboAccessType.SelectedIndex = CInt(strValue)
					Case "Proxy"
						txtProxy.Text = strValue
					Case "Protocol"
						If strValue = "0" Then
							optProtocol_0.Checked = True
						Else
							optProtocol_1.Checked = True
						End If
					Case "OdbcDbEngine"
						OdbcSettings.engine = CInt(strValue)
					Case "OdbcDbDriver"
						OdbcSettings.driver = strValue
					Case "OdbcDbUser"
						OdbcSettings.user = strValue
					Case "OdbcDbPassword"
						' Passwords are stored encrypted and are passed through Decrypt before
						' use.
						OdbcSettings.password = Decrypt(strValue)
					Case "OdbcDbDatabase"
						OdbcSettings.database = strValue
					Case "OdbcDbServer"
						OdbcSettings.server = strValue
					Case "OdbcDbPort"
						OdbcSettings.port = strValue
					Case "OdbcDbAdditional"
						OdbcSettings.additional = strValue
					Case "TimerTick"
						txtTimerTick.Text = strValue
					Case "NoDataDelay"
						txtNoDataDelay.Text = strValue
					Case "LockedOutDelay"
						txtLockedOutDelay.Text = strValue
					Case "MonitorActionDelay"
						txtMonitorActionDelay.Text = strValue
					Case "FollowerActionDelay"
						txtFollowerActionDelay.Text = strValue
					Case "TaskCheckInterval"
						txtTaskCheckInterval.Text = strValue
					Case "MascotUserName"
						txtMascotUserName.Text = strValue
					Case "MascotPassword"
						txtMascotPassword.Text = Decrypt(strValue)
					Case "ProxyUserName"
						txtProxyUserName.Text = strValue
					Case "ProxyPassword"
						txtProxyPassword.Text = Decrypt(strValue)
					Case "WebUserName"
						txtWebUserName.Text = strValue
					Case "WebPassword"
						txtWebPassword.Text = Decrypt(strValue)
					Case "CopyEventLogToTable"
						If strValue = "1" Then
							m_chkEventLogInDatabase.Checked = True
						Else
							m_chkEventLogInDatabase.Checked = False
						End If
					Case "ParametersFromFile"
						If strValue = "1" Then
							m_radSearchParmsDatabase.Checked = False
							m_radSearchParmsTextFiles.Checked = True
						Else
							m_radSearchParmsDatabase.Checked = True
							m_radSearchParmsTextFiles.Checked = False
						End If
					Case "EnginePriority"
						cboEnginePriority.SelectedIndex = CInt(strValue)
					Case "DistillerThreads"
						' Out-of-range thread counts fall back to Auto; for example, a saved 8 on
						' a 4-core machine (Count 5) selects index 0.
						If CInt(strValue) < cboDistillerThreads.Items.Count Then
							cboDistillerThreads.SelectedIndex = CInt(strValue)
						Else
							cboDistillerThreads.SelectedIndex = 0
						End If
					Case "PeakListEncoding"
						cboEncoding.SelectedValue = CInt(strValue)
				End Select
			Next
		End If

		' This runs after every saved key has been read, so the saved engine picks which fields
		' are filled.
		cboOdbcDbEngine.SelectedIndex = OdbcSettings.engine
		' For the embedded engine the database value is a plain path and is shown as stored, with
		' no wrapper text removed.
		If OdbcSettings.engine = 5 Then 'VistaDB - no driver required - use value for database as path
			With OdbcSettings
				If .database > "" Then
					txtOdbcDatabase.Text = .database
				End If
			End With
		Else
			With OdbcSettings
				If .driver > "" Then
					' The stored driver wraps the name with 8 leading and 2 trailing characters,
					' and Substring(8, Length - 10) cuts them off; a 14-character value yields
					' characters 8 to 11. If there is no exact match, FindStringExact gives -1 and
					' nothing is selected.
					cboOdbcDriver.SelectedIndex = cboOdbcDriver.FindStringExact(.driver.Substring(8, .driver.Length - 10))
				End If
				If .user > "" Then
					' Each stored field is the typed value wrapped in the texts of its left and
					' right labels, and the left and right label lengths are cut off; with a left
					' length of 4, a right length of 1 and a value of length 10 this is
					' Substring(4, 5).
					txtOdbcUser.Text = .user.Substring(lblOdbcUserLeft.Text.Length, .user.Length - lblOdbcUserLeft.Text.Length - lblOdbcUserRight.Text.Length)
				End If
				If .password > "" Then
					txtOdbcPassword.Text = .password.Substring(lblOdbcPasswordLeft.Text.Length, .password.Length - lblOdbcPasswordLeft.Text.Length - lblOdbcPasswordRight.Text.Length)
				End If
				If .database > "" Then
					txtOdbcDatabase.Text = .database.Substring(lblOdbcDatabaseLeft.Text.Length, .database.Length - lblOdbcDatabaseLeft.Text.Length - lblOdbcDatabaseRight.Text.Length)
				End If
				If .server > "" Then
					txtOdbcServer.Text = .server.Substring(lblOdbcServerLeft.Text.Length, .server.Length - lblOdbcServerLeft.Text.Length - lblOdbcServerRight.Text.Length)
				End If
				If .port > "" Then
					txtOdbcPort.Text = .port.Substring(lblOdbcPortLeft.Text.Length, .port.Length - lblOdbcPortLeft.Text.Length - lblOdbcPortRight.Text.Length)
				End If
				If .additional > "" Then
					' The additional text is shown as stored, with no wrapper removed.
					txtOdbcAdditional.Text = .additional
				End If
			End With
		End If

	End Sub

	''' <summary>
	''' Points the main form's help provider at the Preferences topic for this form, so help opened
	''' here shows that page.
	''' </summary>
	Private Sub HelpContext()
		' Set provider's help keyword and navigator
		My.Forms.frmMain.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
		My.Forms.frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Preferences_Dialog.htm")
	End Sub

End Class
