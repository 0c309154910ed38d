' Builds the sample-map grid's quantitation columns from a quantitation method fetched from Mascot
' Server, and supplies the grid's column and cell editing commands. Choosing a method clears
' ComponentList, RatioList and Ratio2Component, fills them by parsing either the server's XML
' method file (server 2.7 or later) or a per-method HTML page, and sets Protocol. The components
' then become "Intensity" columns named "expression", which are removed and re-added on each
' change unless a saved map is loading. User columns are named "user_column", and only those can
' be renamed or deleted. Copy, paste, clear and fill act on the selected cells through their
' bounding rectangle.
Imports System.Windows.Forms
Imports System.Xml
Imports VistaDB.DDA
Imports VistaDB.Provider
Imports System.Drawing.Printing
Imports matrix_science.msparser
Imports matrix_science.mascot_daemon
Imports System.Text.RegularExpressions

Partial Friend Class frmSampleMap

    Inherits System.Windows.Forms.Form

    'Quantitation variables

    Private Sub ParseQuantMethodFromHtml(ByRef s As String)
        Dim I As Integer
        Dim J As Integer
        Dim X As Integer
        Dim y As Integer
        Dim Z As Integer
        Dim sHTML As String

        ' Searches a lower-cased copy but cuts text from the original s, so matches ignore case
        ' while extracted names keep their case; LCase keeps the length, so positions found in
        ' sHTML index s directly. InStr and Mid are 1-based, and each offset added below is the
        ' length of the marker just found.
        sHTML = LCase(s)

        ' The 38 added below is the length of this protocol marker, so Mid starts at the first
        ' character of the protocol name and stops before the closing "</h2></td></tr>".
        I = InStr(sHTML, "<tr><td><h2>protocol</h2></td><td><h2>", CompareMethod.Text)
        If I > 0 Then
            J = InStr(I, sHTML, "</h2></td></tr>", CompareMethod.Text)
            If J > 0 Then
                Protocol = Mid(s, I + 38, J - I - 38)
            End If
        End If

        ' Average and replicate protocols get the single component "LFQ" and no component rows are
        ' read; ratios are parsed only for the other protocols.
        If LCase(Protocol) = "average" Or LCase(Protocol) = "replicate" Then
            ComponentList.Add("LFQ")
        Else
            If (LCase(Protocol) <> "replicate") Then

                ' Every component row in the page is read in turn; 33 is the marker length, and
                ' the next search starts from the end of the row just taken so no row is read
                ' twice.
                I = InStr(sHTML, "<tr><td><b>component</b></td><td>", CompareMethod.Text)
                Do While I > 0
                    J = InStr(I, sHTML, "</td></tr>", CompareMethod.Text)
                    If J > 0 Then
                        ComponentList.Add(Mid(s, I + 33, J - I - 33))
                    End If
                    I = InStr(J, sHTML, "<tr><td><b>component</b></td><td>", CompareMethod.Text)
                Loop
            End If
            'And get the ratio elements
            I = InStr(sHTML, "<tr><td><b>ratio</b></td><td>", CompareMethod.Text)
            Do While I > 0
                J = InStr(I, sHTML, "</td></tr>", CompareMethod.Text)
                If J > 0 Then
                    Dim sRatioName As String

                    Dim sNumerator As String
                    Dim sDenominator As String

                    ' Offset 29 is the ratio marker length. The ratio name goes into RatioList,
                    ' and later Ratio2Component maps it to an expression built from the numerator
                    ' and denominator rows.
                    sRatioName = Mid(s, I + 29, J - I - 29)   'ratio name could have been edited in report already, Generated elements will be built from parts
                    RatioList.Add(sRatioName)

                    sNumerator = ""
                    ' X is the first "</table>" after the ratio row, so numerator and denominator
                    ' rows are only taken while they lie before it; rows belonging to a later
                    ' table are ignored.
                    X = InStr(J, sHTML, "</table>", CompareMethod.Text)      'Limit search to the junk Mascot puts in for LFQ ratio - defs
                    Dim NumCount As Integer = 1
                    ' Numerator rows are numbered, so the search asks for "numerator 1", then
                    ' "numerator 2" and so on, stopping at the first number not found before X. 35
                    ' is the marker length for a one-digit number.
                    y = InStr(J, sHTML, "<tr><td><b>numerator " + NumCount.ToString + "</b></td><td>", CompareMethod.Text)      'get separator
                    Do While y > 0 And y < X
                        ' J is moved to the separator that follows the component name; the
                        ' coefficient text is taken from 38 characters past J up to the end of the
                        ' row.
                        J = InStr(y, sHTML, "</td><td><b>", CompareMethod.Text)
                        Dim sNumerator_component_Name As String = Mid(s, y + 35, J - y - 35)
                        Dim InnerJ As Integer = InStr(J, sHTML, "</td></tr>", CompareMethod.Text) 'Still in HTML doc
                        Dim sNumerator_component_Coeff As String = Mid(s, J + 38, InnerJ - J - 38)
                        ' A coefficient of 1 is left out of the expression. Example: rows A with 1
                        ' and B with 2 give "A + 2 x B + ", and the trailing " + " is cut below to
                        ' give "A + 2 x B".
                        If CType(sNumerator_component_Coeff, Single) = 1 Then
                            sNumerator = sNumerator & sNumerator_component_Name & " + "
                        Else
                            sNumerator = sNumerator & sNumerator_component_Coeff & " x " & sNumerator_component_Name & " + "
                        End If

                        NumCount += 1
                        y = InStr(InnerJ, sHTML, "<tr><td><b>numerator " + NumCount.ToString + "</b></td><td>", CompareMethod.Text)      'Should be no untroductory spaces, tabs etc.
                    Loop
                    ' Each term ends in " + " (3 characters), so dropping the last 3 leaves the
                    ' terms joined by plus signs; " / " then separates the numerator from the
                    ' denominator terms appended next.
                    sNumerator = Mid(sNumerator, 1, sNumerator.Length - 3) 'Remove the superfluous trailing "+"
                    sNumerator = sNumerator & " / "

                    NumCount = 1
                    ' Denominator rows are read the same way, with 37 being the marker length of
                    ' "denominator 1". Their terms are appended to sNumerator after the " / ", so
                    ' that one string holds the whole ratio.
                    y = InStr(J, sHTML, "<tr><td><b>denominator " + NumCount.ToString + "</b></td><td>", CompareMethod.Text)      'get separator
                    Do While y > 0 And y < X
                        J = InStr(y, sHTML, "</td><td><b>", CompareMethod.Text)
                        Dim sDenominator_component_Name As String = Mid(s, y + 37, J - y - 37)
                        Dim InnerJ As Integer = InStr(J, sHTML, "</td></tr>", CompareMethod.Text) 'Still in HTML doc
                        Dim sDenominator_component_Coeff As String = Mid(s, J + 38, InnerJ - J - 38)
                        If CType(sDenominator_component_Coeff, Single) = 1 Then
                            sNumerator = sNumerator & sDenominator_component_Name & " + "
                        Else
                            sNumerator = sNumerator & sDenominator_component_Coeff & " x " & sDenominator_component_Name & " + "
                        End If
                        NumCount += 1
                        y = InStr(J, sHTML, "<tr><td><b>denominator " + NumCount.ToString + "</b></td><td>", CompareMethod.Text)      'Should be no untroductory spaces, tabs etc.
                    Loop
                    ' Example: numerator A and B with 2, and denominator C, end as "A + 2 x B /
                    ' C".
                    sNumerator = Mid(sNumerator, 1, sNumerator.Length - 3) 'Remove the superfluous trailing "+"

                    Ratio2Component.Add(sRatioName, sNumerator)

                End If

                ' Searching from J, which now points at the last row read, moves on to the next
                ' ratio row; the loop ends when no further ratio marker exists.
                I = InStr(J, sHTML, "<tr><td><b>ratio</b></td><td>", CompareMethod.Text)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Looks up the method element whose name attribute equals method_name in quantMethodFile,
    ''' which must already be loaded, and returns whether it was found. For the match it reads the
    ''' following elements in document order, filling ComponentList, RatioList and Ratio2Component
    ''' and setting Protocol, and it returns True on the first protocol element or on the start of
    ''' another method element.
    ''' </summary>
    Private Function ParseQuantMethodFromXml(ByRef method_name As String) As Boolean
        Dim found As Boolean

        found = False
        Using xmlReader = New XmlNodeReader(quantMethodFile)                ' Need to create own xmlreader as VistaDB uses its own
            xmlReader.MoveToContent()                                       ' This advances to the root element
            ' Moves to the first method element; the Do loop then tests each sibling method in
            ' turn through ReadToNextSibling until one matches or none are left.
            xmlReader.ReadToFollowing("method")
            Do
                If xmlReader.GetAttribute("name") = method_name Then
                    found = True
                    Protocol = ""
                    While (xmlReader.Read())
                        If xmlReader.NodeType = XmlNodeType.Element Then
                            Select Case xmlReader.Name
                                Case "component"
                                    ' A component is only skipped for replicate if the protocol
                                    ' was already read. Protocol is otherwise empty, as it is
                                    ' reset when the method matches.
                                    If (LCase(Protocol) <> "replicate") Then
                                        ComponentList.Add(xmlReader.GetAttribute("name"))
                                    End If
                                    Continue While
                                Case "report_ratio"
                                    Dim sRatioName As String
                                    Dim sNumerator As String
                                    Dim sDenominator As String
                                    ' Within a report_ratio, each numerator_component and
                                    ' denominator_component adds a term such as "2 x B + ",
                                    ' leaving out a coefficient of 1. The end tag of report_ratio
                                    ' closes the expression.
                                    sRatioName = xmlReader.GetAttribute("name")
                                    RatioList.Add(sRatioName)
                                    sNumerator = ""
                                    sDenominator = ""
                                    While (xmlReader.Read())
                                        If xmlReader.NodeType = XmlNodeType.Element Then
                                            Select Case xmlReader.Name
                                                Case "numerator_component"
                                                    If CType(xmlReader.GetAttribute("coefficient"), Single) = 1 Then
                                                        sNumerator = sNumerator & xmlReader.GetAttribute("name") & " + "
                                                    Else
                                                        sNumerator = sNumerator & xmlReader.GetAttribute("coefficient") & " x " & xmlReader.GetAttribute("name") & " + "
                                                    End If
                                                Case "denominator_component"
                                                    If CType(xmlReader.GetAttribute("coefficient"), Single) = 1 Then
                                                        sDenominator = sDenominator & xmlReader.GetAttribute("name") & " + "
                                                    Else
                                                        sDenominator = sDenominator & xmlReader.GetAttribute("coefficient") & " x " & xmlReader.GetAttribute("name") & " + "
                                                    End If
                                            End Select
                                        ElseIf xmlReader.NodeType = XmlNodeType.EndElement Then
                                            If xmlReader.Name = "report_ratio" Then
                                                ' Both parts lose their trailing " + " and are
                                                ' joined as "numerator / denominator", the same form
                                                ' the HTML parser produces, for example "A + 2 x B /
                                                ' C".
                                                sNumerator = Mid(sNumerator, 1, sNumerator.Length - 3) 'Remove the superfluous trailing "+"
                                                sDenominator = Mid(sDenominator, 1, sDenominator.Length - 3) 'Remove the superfluous trailing "+"
                                                Ratio2Component.Add(sRatioName, sNumerator & " / " & sDenominator)
                                                Exit While
                                            End If
                                        End If
                                    End While
                                ' The protocol is the name of the first element inside protocol.
                                ' Average and replicate replace any components already read with
                                ' the single entry "LFQ". Reading stops at that point, so elements
                                ' after the protocol are not parsed.
                                Case "protocol"
                                    While (xmlReader.Read())
                                        If xmlReader.NodeType = XmlNodeType.Element Then
                                            Protocol = xmlReader.Name
                                            If LCase(Protocol) = "average" Or LCase(Protocol) = "replicate" Then
                                                If ComponentList.Count > 0 Then
                                                    ComponentList.Clear()
                                                End If
                                                ComponentList.Add("LFQ")
                                            End If
                                            Return found
                                        End If
                                    End While
                                    Continue While
                                ' Reaching the next method's start tag means the matched method
                                ' had no protocol element; the method returns with what was
                                ' collected so far.
                                Case "method"
                                    Return found
                            End Select
                        End If
                    End While
                End If
            Loop While (xmlReader.ReadToNextSibling("method"))
        End Using
        ' Reached only when the document runs out, either because no method matched (False) or
        ' because the matched method ended the document.
        Return found
    End Function
    ''' <summary>
    ''' Columns.Remove by name removes one column with that name, so the loop repeats until no
    ''' column named "expression" is left; every quantitation column shares that name.
    ''' </summary>
    Private Sub DeleteOldColumns()
        ' Deletes all quantification columns
        Do While searchDGV.Columns.Contains("expression")
            searchDGV.Columns.Remove("expression")
        Loop
    End Sub
    Private Sub AddNewColumns()
        ' Adds quantitation columns
        Dim column As DataGridViewTextBoxColumn
        For Each element In ComponentList
            column = New DataGridViewTextBoxColumn()
            column.HeaderText = "Intensity " & element
            ' Giving every quantitation column the same name is what lets DeleteOldColumns find
            ' them all; the header text shows which component the column is for.
            column.Name = "expression"
            searchDGV.Columns.Add(column)
        Next element
    End Sub
    ''' <summary>
    ''' Refetches and reparses the chosen method, then rebuilds the quantitation columns. The grid
    ''' and save buttons are disabled first and re-enabled only when the fetch, the parse and the
    ''' protocol check all succeed; any exit in between leaves them disabled.
    ''' </summary>
    Private Sub cboQuantMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboQuantMethod.SelectedIndexChanged

        ' Disable everything whilst in the fetch and parse phase
        searchDGV.Enabled = False
        cmdSaveSM.Enabled = False
        cmdSaveQS.Enabled = False
        cboContaminantDB.Enabled = False
        cmdClose.Select()
        ' While a saved map is loading, the change comes from code rather than the user, so the
        ' map is not marked as modified.
        If Not loadMap Then SampleMapDirty = True
        ' The three collections are cleared before parsing because both parsers only add to them.
        If cboQuantMethod.SelectedIndex > 0 Then
            Me.UseWaitCursor = True
            ' Lets the form repaint and show the wait cursor before the blocking server request
            ' starts.
            Application.DoEvents()
            ComponentList.Clear()
            RatioList.Clear()
            Ratio2Component.Clear()
            ' Servers of version 2.7 or later supply every method in one XML document, which is
            ' cached in quantMethodFile and fetched only when it is still empty. Older servers are
            ' asked for one method at a time as HTML.
            If AtLeastVersion(ServerVersion, "2.7") Then
                If IsNothing(quantMethodFile.DocumentElement) Then ' Possible this was already done when user clicks the quantitation expression button. 
                    Dim sXmlDoc As String
                    If Not GetHttpDocWithLogin(MascotServerUrl, "client.pl?quant_xml", sXmlDoc) Then
                        Me.UseWaitCursor = False
                        MsgBox("Cannot proceed - unable to get quantitation methods from Mascot Server", MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Exit Sub
                    Else
                        Try
                            quantMethodFile.LoadXml(sXmlDoc)
                        Catch ex As Exception
                            Me.UseWaitCursor = False
                            MsgBox("Cannot proceed - unable to get quantitation methods from Mascot Server", MsgBoxStyle.OkOnly, "Mascot Daemon")
                            Exit Sub
                        End Try
                    End If
                End If
                If Not ParseQuantMethodFromXml(cboQuantMethod.SelectedItem.ToString) Then
                    Me.UseWaitCursor = False
                    MsgBox("Unable to get quantitation method from Mascot Server for " & cboQuantMethod.SelectedItem.ToString,
                            MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Exit Sub
                End If

            Else
                Dim sHTML As String
                ' The method name is escaped so that spaces or symbols in it survive inside the
                ' query string.
                If GetHttpDocWithLogin(MascotServerUrl, "client.pl?quant_method&method=" & Uri.EscapeDataString(cboQuantMethod.SelectedItem.ToString), sHTML) = False Then
                    Me.UseWaitCursor = False
                    MsgBox("Unable to get quantitation method from Mascot Server for " & cboQuantMethod.SelectedItem.ToString, MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Exit Sub
                End If
                ParseQuantMethodFromHtml(sHTML)
            End If
            Me.UseWaitCursor = False
            Application.DoEvents()
            ' Precursor, average and reporter are always accepted. Replicate is accepted only when
            ' the Distiller version check passes, and any other protocol gets a warning and stops
            ' here.
            Dim isReplicateProtocol As Boolean = LCase(Protocol) = "replicate"
            If LCase(Protocol) <> "precursor" And LCase(Protocol) <> "average" And LCase(Protocol) <> "reporter" Then
                If Not (isReplicateProtocol And DistillerHelpers.IsDistillerVersionNewerOrTheSame(sDistillerVersion, 2, 8, 100, 1)) Then
                    Dim sWarning As String
                    If isReplicateProtocol Then
                        sWarning = "Replicate support requires Mascot Distiller 3.0 or later"
                    Else
                        sWarning = "Only Precursor, Average and Reporter protocols are supported"
                    End If
                    MsgBox(sWarning, MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Exit Sub
                End If
            End If
            'Re-enable everything once the fetch and parse phase is over
            searchDGV.Enabled = True
            cmdSaveSM.Enabled = True
            cmdSaveQS.Enabled = True
            cboContaminantDB.Enabled = True
            searchDGV.Select()
            searchDGV.CurrentCell = Nothing
            ' During map loading, the columns saved with the map are kept instead of being rebuilt
            ' from the method.
            If Not loadMap Then
                DeleteOldColumns()
                AddNewColumns()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns added by the user are named "user_column", which marks them as the only ones the
    ''' rename and delete commands will touch.
    ''' </summary>
    Private Sub AddColumnTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddColumnTSMI.Click
        Dim column As DataGridViewTextBoxColumn
        column = New DataGridViewTextBoxColumn()
        column.HeaderText = "Edit me"
        column.Name = "user_column"
        searchDGV.Columns.Add(column)
    End Sub

    Private Sub frmSampleMap_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' loadMap stays True until the form is first shown, so changes made by code while the map
        ' is loading neither mark it dirty nor rebuild columns; after that, user edits set
        ' SampleMapDirty.
        If loadMap Then
            loadMap = False
            SampleMapDirty = False
        Else

        End If

    End Sub

    ''' <summary>
    ''' iColIndex picks the column to act on; quantitation and other built-in columns are left alone
    ''' because their name is not "user_column".
    ''' </summary>
    Private Sub DeleteColumnTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteColumnTSMI.Click
        If searchDGV.Columns(iColIndex).Name = "user_column" Then
            searchDGV.Columns.Remove(searchDGV.Columns(iColIndex))
        End If
    End Sub

    Private Sub EditHeaderTextTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditHeaderTextTSMI.Click
        Dim sHeaderText As String
        If searchDGV.Columns(iColIndex).Name = "user_column" Then
            sHeaderText = InputBox("Enter new column header text", "Mascot Daemon", searchDGV.Columns(iColIndex).HeaderText)
            ' Cancelling the input box returns an empty string, and the header is only replaced
            ' when the text is non-empty.
            If sHeaderText > "" Then
                searchDGV.Columns(iColIndex).HeaderText = sHeaderText
            End If
        End If
    End Sub



    Private Sub CopyTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyTSMI.Click
        'checks if we have something or to be copy
        If searchDGV.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
            ' An ExternalException means the clipboard is held by another process, and the user is
            ' asked to retry; any other failure is ignored silently.
            Try
                'copy to clipboard
                If searchDGV.GetClipboardContent.ContainsText Then Clipboard.SetDataObject(searchDGV.GetClipboardContent)
            Catch ex As System.Runtime.InteropServices.ExternalException
                MsgBox("The Windows clipboard could not be accessed. Please try again.", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Catch ex As Exception
                'No error message, user probably selected Copy without any cell selection
            End Try
        End If
    End Sub


    'returns the first DataGridViewCell Bject
    Private Function GetTopLeftCell(ByVal dgView As DataGridViewEx) As DataGridViewCell
        'checks there are selected cells or not
        If dgView.SelectedCells.Count = 0 Then
            Return Nothing
        End If

        'seeds minimum value
        Dim iMinRowIndex As Integer = dgView.Rows.Count - 1
        ' Row and column minimums are found independently, so the result is the corner of the
        ' selection's bounding rectangle and need not itself be selected. Example: cells at (row
        ' 2, column 5) and (row 4, column 1) give row 2, column 1.
        Dim iMinColIndex As Integer = dgView.Columns.Count - 1

        For Each dgvCell As DataGridViewCell In dgView.SelectedCells
            If dgvCell.RowIndex < iMinRowIndex Then iMinRowIndex = dgvCell.RowIndex
            If dgvCell.ColumnIndex < iMinColIndex Then iMinColIndex = dgvCell.ColumnIndex
        Next
        ' The grid indexer takes the column first, then the row.
        Return dgView(iMinColIndex, iMinRowIndex)
    End Function

    'returns the last DataGridViewCell that fell within the range
    Private Function GetBottomRightCell(ByVal dgView As DataGridViewEx) As DataGridViewCell
        'checks there are selected cells or not
        If dgView.SelectedCells.Count = 0 Then Return Nothing

        'seeds minimum value
        Dim iMaxRowIndex As Integer = 0
        ' The maximums start at 0 and rise to the largest selected row and column, so for the
        ' example above the bottom-right corner is row 4, column 5.
        Dim iMaxColIndex As Integer = 0

        For Each dgvCell As DataGridViewCell In dgView.SelectedCells
            If dgvCell.RowIndex > iMaxRowIndex Then iMaxRowIndex = dgvCell.RowIndex
            If dgvCell.ColumnIndex > iMaxColIndex Then iMaxColIndex = dgvCell.ColumnIndex
        Next
        Return dgView(iMaxColIndex, iMaxRowIndex)
    End Function


    ''' <summary>
    ''' Turns tab-and-newline text into a table keyed by 0-based row and then column index. Example:
    ''' "a&lt;tab&gt;b" newline "c&lt;tab&gt;d" newline gives row 0 with a and b, and row 1 with c
    ''' and d.
    ''' </summary>
    Private Function ClipboardValues(ByVal clipboardvalue As String) As Dictionary(Of Integer, Dictionary(Of Integer, String))

        ' Spreadsheet copies end with a newline; removing it keeps the split from producing an
        ' empty final row.
        If clipboardvalue.EndsWith(Environment.NewLine) Then clipboardvalue = clipboardvalue.Substring(0, clipboardvalue.Length - Environment.NewLine.Length)
        Dim array As String() = Regex.Split(clipboardvalue, Environment.NewLine)
        Dim values As New Dictionary(Of Integer, Dictionary(Of Integer, String))
        For i As Integer = 0 To array.Length - 1
            ' Trimming removes spaces at the ends of each row before it is split into cells on
            ' tabs.
            array(i) = Trim(array(i))
            values(i) = New Dictionary(Of Integer, String)
            Dim tempstr As String() = array(i).Split(vbTab)
            If tempstr.Length = 0 Then
                values(i)(0) = String.Empty
                Continue For
            End If
            For j = 0 To tempstr.Length - 1
                values(i)(j) = tempstr(j)
            Next
        Next
        Return values
    End Function
    Private Sub PasteTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteTSMI.Click

        ' first finds and checks the target cells (selected ones)
        If searchDGV.SelectedCells.Count = 0 Then
            MsgBox("You must select a target cell or cell range for a paste operation", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return
        End If

        'gets the upper left and lower right cell of the selection
        Dim dgvStartCell As DataGridViewCell = GetTopLeftCell(searchDGV)
        ' Both corners come from the bounding rectangle, so a scattered selection is treated as
        ' the whole rectangle between them.
        Dim dgvEndCell As DataGridViewCell = GetBottomRightCell(searchDGV)

        'evaluates if it is more than one cell to be populated
        Dim rowsCount As Integer = dgvEndCell.RowIndex - dgvStartCell.RowIndex + 1
        Dim columnsCount As Integer = dgvEndCell.ColumnIndex - dgvStartCell.ColumnIndex + 1
        ' then gets values from the clipboard
        Dim clipValues As Dictionary(Of Integer, Dictionary(Of Integer, String))
        ' clipValues has one entry per clipboard row, and the column count is taken from row 0
        ' only.
        clipValues = ClipboardValues(Clipboard.GetText)


        'validates that the paste range is a multiple of the copy range
        'in the case of a single row or column, allows pasting anywhere
        Dim mrowsCount As Integer
        ' A one-row target pastes the clipboard block once. Otherwise the target row count must
        ' equal the block's or be a whole multiple of it. Example: 6 target rows with 2 clipboard
        ' rows repeat the block 3 times.
        If rowsCount = 1 Then
            mrowsCount = 1
        ElseIf rowsCount = clipValues.Keys.Count Then
            mrowsCount = 1
        ElseIf rowsCount Mod clipValues.Keys.Count <> 0 Then
            MsgBox("Destination range isn't a multiple of source range", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return
        Else
            ' The Mod test above has already proven the division exact, so converting the result
            ' to Integer loses nothing.
            mrowsCount = rowsCount / clipValues.Keys.Count
        End If
        Dim mcolumnsCount As Integer
        If columnsCount = 1 Then
            mcolumnsCount = 1
        ElseIf columnsCount = clipValues(0).Keys.Count Then
            mcolumnsCount = 1
        ElseIf columnsCount Mod clipValues(0).Keys.Count <> 0 Then
            MsgBox("Destination range isn't a multiple of source range", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return
        Else
            mcolumnsCount = columnsCount / clipValues(0).Keys.Count
        End If

        'if clipboard cell range does not fit the current datagridview maximums
        If dgvStartCell.RowIndex + clipValues.Keys.Count > searchDGV.Rows.Count Or _
            dgvStartCell.ColumnIndex + clipValues(0).Keys.Count > searchDGV.Columns.Count Then
            ' Shown when a single copy of the clipboard block, placed at the top-left target cell,
            ' would run past the last row or column; repeats of the block are checked cell by cell
            ' instead.
            MsgBox("Range of cells to be copied overflows grid boundaries", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return
        End If

        'strats pasting
        Dim iRow As Integer = dgvStartCell.RowIndex
        ' Rows of the block are written one after another, mrowsCount times, each row repeated
        ' mcolumnsCount times across. iRow and iCol keep moving, so repeats tile down and to the
        ' right.
        For i As Integer = 1 To mrowsCount
            For Each rowItem As Integer In clipValues.Keys
                Dim iCol As Integer = dgvStartCell.ColumnIndex
                For j As Integer = 1 To mcolumnsCount
                    For Each colItem As Integer In clipValues(rowItem).Keys
                        ' Cells that fall outside the grid during tiling are skipped rather than
                        ' written.
                        If iCol <= searchDGV.Columns.Count - 1 And iRow <= searchDGV.Rows.Count - 1 Then
                            Dim dgvCell As DataGridViewCell = searchDGV(iCol, iRow)
                            dgvCell.Value = clipValues(rowItem)(colItem)
                        End If
                        iCol += 1
                    Next
                Next
                iRow += 1
            Next
        Next
    End Sub

    Private Sub DeleteTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteTSMI.Click


        ' Every selected cell is set to an empty string, whether or not the cells form a
        ' rectangle.
        If searchDGV.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
            Try
                For Each cell As DataGridViewCell In searchDGV.SelectedCells
                    cell.Value = ""
                Next
            Catch ex As System.Exception
                ' Do nothing
            End Try
        End If
    End Sub

    Private Sub FillWithIntegersTSMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillWithIntegersTSMI.Click


        ' first finds and checks the target cells (selected ones)
        'gets the upper left and lower right cell of the selection
        Dim dgvStartCell As DataGridViewCell = GetTopLeftCell(searchDGV)
        Dim dgvEndCell As DataGridViewCell = GetBottomRightCell(searchDGV)
        ' GetTopLeftCell and GetBottomRightCell return Nothing together when nothing is selected.
        If dgvStartCell Is Nothing Or dgvEndCell Is Nothing Then
            MsgBox("You must select a range of cells within a single column", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return
        End If

        'evaluates if it is more than one cell to be populated
        Dim rowsCount As Integer = dgvEndCell.RowIndex - dgvStartCell.RowIndex + 1
        Dim columnsCount As Integer = dgvEndCell.ColumnIndex - dgvStartCell.ColumnIndex + 1
        ' Numbering needs at least two rows in one column. Example: a selection from row 3 to row
        ' 5 gets "1", "2" and "3", stored as strings like other cell text.
        If rowsCount > 1 And columnsCount = 1 Then
            Dim iVal As Integer = 1
            For iRow = dgvStartCell.RowIndex To dgvEndCell.RowIndex
                searchDGV.Item(dgvStartCell.ColumnIndex, iRow).Value = CStr(iVal)
                iVal += 1
            Next
        Else
            MsgBox("You must select a range of cells within a single column", MsgBoxStyle.OkOnly, "Mascot Daemon")
        End If
    End Sub

End Class
