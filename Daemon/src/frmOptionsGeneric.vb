' Builds an options dialog at run time from the XML description of one data import utility, then
' writes the edited values back to that description and saves it to a file. The Load handler walks
' the utility's argument nodes and, for each recognised type, adds a label and an input control to
' a flow layout, filling slot after slot of parallel arrays. Those arrays, the argument node and
' the namespace manager are the state shared by the OK, Reset, browse and Leave handlers. OK
' validates every slot first and only then copies values into the node, hands it back through
' oUtilXmlAccess and saves it, so one invalid field leaves the XML unchanged.
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports MascotLib

Friend Class frmOptionsGeneric
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Name of the utility to edit; the caller must set it before the form loads, because Load uses
    ''' it for the title and to fetch the utility node.
    ''' </summary>
    Public Utility As String
    ''' <summary>
    ''' The utility's XML node, edited in place by OK and then returned through SetUtilityNode;
    ''' typed Object, so the later innertext writes are late bound.
    ''' </summary>
    Dim oUtilNode As Object
    ''' <summary>
    ''' Resolves the ddiu prefix used in every XPath query on the utility node.
    ''' </summary>
    Dim m_NsMgr As XmlNamespaceManager
    ''' <summary>
    ''' Parallel arrays indexed by the same slot number. Load fills slots 0, 1, 2 and so on without
    ''' gaps, and only the arrays matching a slot's type get a control. A slot with a Nothing
    ''' argument name marks the end of the list for the OK and Reset loops, so the node must list no
    ''' more than 100 recognised arguments.
    ''' </summary>
    Dim lblDataImport(99) As Label
    Dim txtDataImport(99) As TextBox
    Dim cmdDataImport(99) As Button
    Dim cboDataImport(99) As ComboBox
    Dim chkDataImport(99) As CheckBox
    Dim strDataImportArg(99) As String
    Dim strDataImportType(99) As String

    ''' <summary>
    ''' Each argument row is a right-aligned label followed by its input control. A flow break after
    ''' the last control of the row puts the next argument on a new line.
    ''' </summary>
    Private Sub frmOptionsGeneric_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sUtility As String
        Dim dCount As Integer
        Dim xNode As XmlNode
        Dim iCount As Integer

        HelpContext()
        ' Falls back to the raw utility name when the XML gives no description.
        sUtility = oUtilXmlAccess.description(Utility)
        If sUtility = "" Then sUtility = Utility
        Me.Text = sUtility & " data import options"
        Me.oUtilNode = oUtilXmlAccess.GetUtilityNode(Utility)

        m_NsMgr = oUtilXmlAccess.GetNameSpace

        dCount = 0

        ' Only ddiu:argument children become rows; other children of the utility node are skipped.
        For Each xNode In Me.oUtilNode

            If xNode.Name = "ddiu:argument" Then
                ' iCount becomes 1 only for a recognised type, so an argument of any other type
                ' leaves no gap in the slot numbering.
                iCount = 0
                ' The label and the stored argument name and type are shared by every type; the
                ' second Select below adds the type-specific control to the same slot.
                Select Case xNode.SelectSingleNode("ddiu:type", m_NsMgr).InnerText
                    Case "integer", "float", "string", "combo", "checkbox", "file"
                        Me.strDataImportArg(dCount) = xNode.Attributes.GetNamedItem("arg").Value
                        Me.strDataImportType(dCount) = xNode.SelectSingleNode("ddiu:type", m_NsMgr).InnerText

                        iCount = 1
                        'add label control array

                        Me.lblDataImport(dCount) = New Label
                        With Me.lblDataImport(dCount)
                            .Width = 150
                            .Height = 25
                            .TextAlign = System.Drawing.ContentAlignment.MiddleRight
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                            .Text = xNode.SelectSingleNode("ddiu:field_label", m_NsMgr).InnerText
                        End With
                        Me.ToolTip1.SetToolTip(Me.lblDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.lblDataImport(dCount))

                End Select

                ' Type strings are compared case-sensitively, so "Integer" would match neither
                ' Select and get no row.
                Select Case xNode.SelectSingleNode("ddiu:type", m_NsMgr).InnerText

                    Case "integer", "float", "string"

                        Me.txtDataImport(dCount) = New TextBox
                        With Me.txtDataImport(dCount)
                            .Width = 250
                            .Height = 25
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        End With

                        Me.ToolTip1.SetToolTip(Me.txtDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.txtDataImport(dCount))
                        Me.FlowLayoutPanel1.SetFlowBreak(Me.txtDataImport(dCount), True)

                        ' The stored value is shown as is, then reformatted below for numeric
                        ' types.
                        Me.txtDataImport(dCount).Text = xNode.SelectSingleNode("ddiu:value", m_NsMgr).InnerText

                        'for the integer and float datatypes, ensure value is correct format
                        'this is required as expert level utility can be modified outside of the DaemonConfig.xml file
                        If xNode.SelectSingleNode("ddiu:type", m_NsMgr).InnerText = "integer" Then
                            ' Stored numbers are read with the invariant culture but shown with
                            ' ToString in the current culture. For example, "1.5" in the XML shows
                            ' as "1,5" where the decimal separator is a comma. A value that
                            ' doesn't parse makes Parse throw while the form loads.
                            If Me.txtDataImport(dCount).Text <> "" Then
                                Me.txtDataImport(dCount).Text = Integer.Parse(Me.txtDataImport(dCount).Text, System.Globalization.CultureInfo.InvariantCulture).ToString
                            End If
                            ' The Leave handlers reformat or clear the box as soon as the user
                            ' leaves it, before OK validates it again.
                            AddHandler txtDataImport(dCount).Leave, AddressOf Me.txtDataImport_integer_Leave
                        ElseIf xNode.SelectSingleNode("ddiu:type", m_NsMgr).InnerText = "float" Then
                            If Me.txtDataImport(dCount).Text <> "" Then
                                Me.txtDataImport(dCount).Text = Double.Parse(Me.txtDataImport(dCount).Text, System.Globalization.CultureInfo.InvariantCulture).ToString
                            End If
                            AddHandler txtDataImport(dCount).Leave, AddressOf Me.txtDataImport_float_Leave
                        End If

                    Case "combo"
                        Dim x_enum As XmlNode
                        Dim x As XmlNode
                        Dim intSelectedIndex As Integer = 0

                        Me.cboDataImport(dCount) = New ComboBox
                        With Me.cboDataImport(dCount)
                            .Width = 250
                            .Height = 25
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                            .DropDownStyle = ComboBoxStyle.DropDownList
                        End With

                        Me.ToolTip1.SetToolTip(Me.cboDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.cboDataImport(dCount))
                        Me.FlowLayoutPanel1.SetFlowBreak(Me.cboDataImport(dCount), True)

                        x_enum = xNode.SelectSingleNode("ddiu:enum", m_NsMgr)
                        Me.cboDataImport(dCount).Items.Clear()
                        ' Each enum child becomes an item holding its display text and its value
                        ' attribute. If several children carry the stored value, the last one is
                        ' selected. If none matches, the first item is selected.
                        For Each x In x_enum
                            Me.cboDataImport(dCount).Items.Add(New ComboItemDataStr(x.InnerText, x.Attributes.GetNamedItem("value").Value))
                            If x.Attributes.GetNamedItem("value").Value = xNode.SelectSingleNode("ddiu:value", m_NsMgr).InnerText Then
                                intSelectedIndex = Me.cboDataImport(dCount).Items.Count - 1
                            End If
                        Next
                        Me.cboDataImport(dCount).SelectedIndex = intSelectedIndex

                    Case "checkbox"

                        Me.chkDataImport(dCount) = New CheckBox
                        With Me.chkDataImport(dCount)
                            .Width = 250
                            .Height = 25
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        End With

                        Me.ToolTip1.SetToolTip(Me.chkDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.chkDataImport(dCount))
                        Me.FlowLayoutPanel1.SetFlowBreak(Me.chkDataImport(dCount), True)

                        ' Only the exact lowercase text "true" checks the box; any other value
                        ' leaves it unchecked.
                        If xNode.SelectSingleNode("ddiu:value", m_NsMgr).InnerText = "true" Then
                            Me.chkDataImport(dCount).Checked = True
                        End If

                    Case "file"

                        ' Narrower than the other inputs (220 instead of 250) to leave room for
                        ' the 30-pixel browse button on the same row.
                        Me.txtDataImport(dCount) = New TextBox
                        With Me.txtDataImport(dCount)
                            .Width = 220
                            .Height = 25
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        End With

                        Me.ToolTip1.SetToolTip(Me.txtDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.txtDataImport(dCount))

                        Me.cmdDataImport(dCount) = New Button
                        With Me.cmdDataImport(dCount)
                            .Width = 30
                            .Height = 20
                            .Anchor = AnchorStyles.Top Or AnchorStyles.Right
                            .Text = "..."
                        End With

                        'cmdDataImportN control array
                        Me.ToolTip1.SetToolTip(Me.cmdDataImport(dCount), xNode.SelectSingleNode("ddiu:tooltip", m_NsMgr).InnerText)
                        Me.FlowLayoutPanel1.Controls.Add(Me.cmdDataImport(dCount))
                        Me.FlowLayoutPanel1.SetFlowBreak(Me.cmdDataImport(dCount), True)
                        ' All browse buttons share one handler, which finds its slot by comparing
                        ' the sender with the button array.
                        AddHandler cmdDataImport(dCount).Click, AddressOf Me.cmdDataImport_Click
                        Me.txtDataImport(dCount).Text = xNode.SelectSingleNode("ddiu:value", m_NsMgr).InnerText

                End Select


                dCount += iCount
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs in two passes over the slots. The first trims, validates and normalises each text box
    ''' and returns at the first error, after a message box and before anything is written. The
    ''' second copies every control's value into its ddiu:value node. The node is then stored and
    ''' the file saved, and the form closes only after the save returns.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim i As Integer

        For i = 0 To 99
            If IsNothing(Me.strDataImportArg(i)) Then Exit For
            ' Looks up the argument node by its arg attribute to read the optional minimum and
            ' maximum limits.
            Dim x As XmlNode = oUtilNode.SelectSingleNode(String.Format("ddiu:argument[@arg='{0}']", Me.strDataImportArg(i)), m_NsMgr)

            Select Case strDataImportType(i)
                Case "integer"

                    txtDataImport(i).Text = Trim(txtDataImport(i).Text)
                    If txtDataImport(i).Text <> "" Then
                        Dim iInput As Integer
                        Try
                            ' CInt reads the text in the current culture and rounds a fractional
                            ' value instead of rejecting it, so "3.7" passes as 4 and is written
                            ' back as "4".
                            iInput = CInt(txtDataImport(i).Text)
                        Catch ex As Exception
                            Dim message = lblDataImport(i).Text & " must be an integer or left empty"
                            MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                            Exit Sub
                        End Try
                        ' A limit applies only when its node exists and isn't empty. For example,
                        ' with minimum "1", an input of 0 shows "… cannot be less than 1" and
                        ' nothing is saved.
                        If Not IsNothing(x.SelectSingleNode("ddiu:minimum", m_NsMgr)) Then
                            If x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText <> "" Then
                                If iInput < Integer.Parse(x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText, System.Globalization.CultureInfo.InvariantCulture) Then
                                    Dim message = lblDataImport(i).Text & " cannot be less than " & x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText
                                    MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                                    Exit Sub
                                End If
                            End If
                        End If
                        If Not IsNothing(x.SelectSingleNode("ddiu:maximum", m_NsMgr)) Then
                            If x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText <> "" Then
                                If iInput > Integer.Parse(x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText, System.Globalization.CultureInfo.InvariantCulture) Then
                                    Dim message = lblDataImport(i).Text & " cannot be greater than " & x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText
                                    MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' Writes the parsed value back so the second pass reads normalised text.
                        txtDataImport(i).Text = iInput.ToString
                    End If
                Case "float"

                    txtDataImport(i).Text = Trim(txtDataImport(i).Text)
                    If txtDataImport(i).Text <> "" Then
                        Dim fInput As Double
                        Try
                            fInput = CDbl(txtDataImport(i).Text)
                        Catch ex As Exception
                            Dim message = lblDataImport(i).Text & " must be an floating point number or left empty"
                            MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                            Exit Sub
                        End Try
                        If Not IsNothing(x.SelectSingleNode("ddiu:minimum", m_NsMgr)) Then
                            If x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText <> "" Then
                                If fInput < Double.Parse(x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText, System.Globalization.CultureInfo.InvariantCulture) Then
                                    Dim message = lblDataImport(i).Text & " cannot be less than " & x.SelectSingleNode("ddiu:minimum", m_NsMgr).InnerText
                                    MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                                    Exit Sub
                                End If
                            End If
                        End If
                        If Not IsNothing(x.SelectSingleNode("ddiu:maximum", m_NsMgr)) Then
                            If x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText <> "" Then
                                If fInput > Double.Parse(x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText, System.Globalization.CultureInfo.InvariantCulture) Then
                                    Dim message = lblDataImport(i).Text & " cannot be greater than " & x.SelectSingleNode("ddiu:maximum", m_NsMgr).InnerText
                                    MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' ToString without a culture shows the number with the current culture's
                        ' separator, which CDbl in the second pass reads back the same way.
                        txtDataImport(i).Text = fInput.ToString
                    End If
                Case "string"
                    'no validation required as long as method doesn't have own local node
                    txtDataImport(i).Text = Trim(txtDataImport(i).Text)
                Case "file"
                    txtDataImport(i).Text = Trim(txtDataImport(i).Text)
                    ' File.Exists is false for an empty path too, so a file argument can't be
                    ' saved while its box is empty.
                    If Not File.Exists(txtDataImport(i).Text) Then
                        Dim message = "File specified in " & lblDataImport(i).Text & " doesn't exist"
                        MsgBox(message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Exit Sub
                    End If

            End Select
        Next


        'write user changes to the utility node

        Dim i2 As Integer

        ' Every slot passed validation, so the CInt and CDbl conversions here work on text the
        ' first pass already accepted.
        For i2 = 0 To 99
            If IsNothing(Me.strDataImportArg(i2)) Then Exit For
            Dim xPath = String.Format("ddiu:argument[@arg='{0}']/ddiu:value", Me.strDataImportArg(i2))

            Select Case strDataImportType(i2)
                Case "integer"

                    If txtDataImport(i2).Text <> "" Then
                        ' Integers are written with the current culture's ToString, while floats
                        ' below are written with the invariant culture.
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = CInt(Me.txtDataImport(i2).Text).ToString
                    Else
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = ""
                    End If

                Case "float"

                    If txtDataImport(i2).Text <> "" Then
                        ' Writing with the invariant culture turns "1,5" typed under a
                        ' comma-decimal culture back into "1.5" in the XML, matching how Load and
                        ' Reset parse it.
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = CDbl(Me.txtDataImport(i2).Text).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = ""
                    End If
                Case "string", "file"
                    oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = txtDataImport(i2).Text
                Case "combo"

                    Dim dataItem As ComboItemDataStr
                    ' Stores the selected item's value attribute, not its display text.
                    dataItem = Me.cboDataImport(i2).Items(Me.cboDataImport(i2).SelectedIndex)
                    oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = CType(dataItem, ComboItemDataStr).ItemData

                Case "checkbox"
                    If (Me.chkDataImport(i2).Checked) Then
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = "true"
                    Else
                        oUtilNode.SelectSingleNode(xPath, m_NsMgr).innertext = "false"
                    End If
            End Select

        Next

        ' Hands the edited node back before saving, so the saved file contains these changes.
        oUtilXmlAccess.SetUtilityNode(Utility, oUtilNode)


        ' The user preference store supplies the application data folder that the file is saved
        ' in.
        Dim oPref As PreferenceStore = New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)

        Try
            'save user modifications to daemon_di_utils.xml located in the application data folder
            oUtilXmlAccess.SaveToFile(System.IO.Path.Combine(CStr(oPref.GetValue("AppDataPath")), "daemon_di_utils.xml"))
        Finally
            ' Finally disposes the preference store whether or not the save throws; if it throws,
            ' the exception skips Close and the form stays open.
            If Not oPref Is Nothing Then
                oPref.Dispose()
            End If
        End Try

        Me.Close()

    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without writing anything, so changes in the controls, including a Reset, are
        ' discarded.
        Me.Close()
    End Sub

    Private Sub cmdDataImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Index As Integer

        ' Finds the slot whose button raised the event by reference comparison. The matching text
        ' box and label share that slot.
        For Index = 0 To UBound(cmdDataImport, 1)
            If Not IsNothing(cmdDataImport(Index)) Then
                If cmdDataImport(Index) Is eventSender Then
                    frmMain.dlgFileOpen.Title = "Browse for " & lblDataImport(Index).Text
                    frmMain.dlgFileOpen.Filter = "(*.*)|*.*"
                    ' The dialog belongs to frmMain and is reused by other code, so every property
                    ' this use depends on is set again here.
                    frmMain.dlgFileOpen.FileName = ""
                    frmMain.dlgFileOpen.CheckFileExists = True
                    frmMain.dlgFileOpen.CheckPathExists = True
                    If txtDataImport(Index).Text <> "" Then
                        ' Starts browsing in the folder of the path already in the box; an empty
                        ' box leaves the dialog's previous folder unchanged.
                        frmMain.dlgFileOpen.InitialDirectory = IO.Path.GetDirectoryName(txtDataImport(Index).Text)
                    End If
                    If frmMain.dlgFileOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' The box changes only when the user confirms a file; Cancel leaves the
                        ' old path.
                        txtDataImport(Index).Text = frmMain.dlgFileOpen.FileName
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub txtDataImport_integer_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' eventSender is late bound as the text box that lost focus; the string comparison is true
        ' for any non-empty text.
        If eventSender.Text > "" Then
            Try
                ' Normalises the text, for example " 12 " becomes "12"; text CInt can't convert is
                ' cleared rather than kept.
                eventSender.Text() = CInt(eventSender.Text).ToString
            Catch ex As Exception
                eventSender.Text() = ""
            End Try
        End If
    End Sub

    Private Sub txtDataImport_float_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If eventSender.Text > "" Then
            Try
                ' Uses CDbl in the current culture, matching the culture OK uses when it reads the
                ' box.
                eventSender.Text() = CDbl(eventSender.Text).ToString
            Catch ex As Exception
                eventSender.Text() = ""
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts each argument's ddiu:default_value into its control without touching the XML; OK must
    ''' be pressed to keep the defaults. Every argument must have a default_value node.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim i As Integer

        For i = 0 To 99
            If IsNothing(Me.strDataImportArg(i)) Then Exit For
            Dim x As XmlNode = oUtilNode.SelectSingleNode(String.Format("ddiu:argument[@arg='{0}']", Me.strDataImportArg(i)), m_NsMgr)

            Dim strDataDefault As String = x.SelectSingleNode("ddiu:default_value", m_NsMgr).InnerText

            Select Case strDataImportType(i)
                Case "integer"
                    If strDataDefault = "" Then
                        txtDataImport(i).Text = ""
                    Else
                        ' Defaults are parsed with the invariant culture, like stored values in
                        ' Load, then shown in the current culture.
                        txtDataImport(i).Text = Integer.Parse(strDataDefault, System.Globalization.CultureInfo.InvariantCulture).ToString
                    End If
                Case "float"
                    If strDataDefault = "" Then
                        txtDataImport(i).Text = ""
                    Else
                        txtDataImport(i).Text = Double.Parse(strDataDefault, System.Globalization.CultureInfo.InvariantCulture).ToString
                    End If
                Case "string", "file"
                    txtDataImport(i).Text = strDataDefault
                Case "combo"

                    Dim n As Integer
                    Dim intSelectedIndex As Integer = 0

                    Dim dataItem As ComboItemDataStr

                    ' Selects the first item whose value equals the default, and falls back to the
                    ' first item when none matches.
                    For n = 0 To Me.cboDataImport(i).Items.Count - 1
                        dataItem = Me.cboDataImport(i).Items(n)
                        If dataItem.ItemData = strDataDefault Then
                            intSelectedIndex = n
                            Exit For
                        End If
                    Next
                    Me.cboDataImport(i).SelectedIndex = intSelectedIndex
                Case "checkbox"
                    ' Any default other than the exact text "true" clears the box.
                    If strDataDefault = "true" Then
                        Me.chkDataImport(i).Checked = True
                    Else
                        Me.chkDataImport(i).Checked = False
                    End If
            End Select

        Next
    End Sub

    'this sub sets the help topic that is shown when the F1 key is pressed on the form

    Private Sub HelpContext()
        ' The help keyword below is a topic path within the help file that HelpProvider1 uses.
        frmMain.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
        frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/In_Depth/Data_Import_Filters.htm")
    End Sub

End Class
