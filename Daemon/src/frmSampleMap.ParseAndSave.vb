' Builds a shared TreeNode hierarchy from quantitation search results for one sample-map grid row,
' and saves the grid as an XML sample map. parseQuantXml streams a quantitation XML file and
' parseQuantCsv reads a comma-separated export. Both first sort the row's experiment columns into
' a standard (the cell containing '*') and the other components. They then file each peptide under
' peptide, expressionIDcombo, fraction (joined with the query number for CSV), charge and
' modifications, and hang 'int …', 'tot_int' and 'rat … / …' nodes on that last node. Because
' every level is looked up by key before being added, repeated calls with the same root merge
' results from several rows and files. Saving copies the grid into a DataTable carrying the quant
' settings, writes it with its schema and remembers the chosen path.
Imports System.ComponentModel
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Friend Class frmSampleMap
    Inherits System.Windows.Forms.Form

#Region "XML parse"

    ''' <summary>
    ''' The tree is built in place under root, so nodes added before an exception stay there. The
    ''' branch variable is carried from one XML element to the next: ratio, partner and
    ''' absoluteValue elements attach to the node of the most recent peptideMatch, so they rely on
    ''' one having been read first.
    ''' </summary>
    Private Sub parseQuantXml(ByRef root As TreeNode, ByRef DGVRow As System.Windows.Forms.DataGridViewRow, ByVal expressionIDcombo As String, ByVal xml_path As String)
        Dim branch As TreeNode
        Dim fraction As String = CStr(DGVRow.Cells("Fraction").Value)
        ' An empty fraction cell becomes "0" so it still yields a usable node key.
        If fraction = "" Then fraction = "0"

        ' Read out the experimental order; if 2 components of a ratio set, set the study variable to the denominator
        Dim sStudyVariable As String = ""
        ' cols with info learned from column name
        Dim relCompCols As New List(Of String)
        ' relevant components
        Dim RelCompDict As New Dictionary(Of String, String) ' Key == component name; value = isotope label name
        Dim IsotopeDict As New Dictionary(Of String, String) ' key==isotope label name, value=component name;
        ' peptides found for the RAWfiles in the rel row
        Dim FoundPepComponents As New List(Of String)
        ' Only one standard is kept: if several cells contain '*', the last one visited wins.
        For Each expCol In expCols ' all the cols with Info
            ' check for the standard
            If DGVRow.Cells(expCol).Value.ToString.Contains("*"c) Then
                sStudyVariable = CStr(DGVRow.Cells(expCol).Value)
            Else
                relCompCols.Add(CStr(DGVRow.Cells(expCol).Value))
            End If
            ' The header is split at its first space only, and the text after that space is the
            ' component name. A header with no space has no second element and indexing it fails.
            Dim header As String() = Split(Me.searchDGV.Columns(expCol).HeaderText, " ", 2)
            ' Dictionary.Add throws on a repeated key, so component names, and (for IsotopeDict)
            ' cell values, must be distinct across the row's experiment columns.
            RelCompDict.Add(header(1), CStr(DGVRow.Cells(expCol).Value))
            IsotopeDict.Add(CStr(DGVRow.Cells(expCol).Value), header(1))
        Next

        ' we need to add the ratios to be of similar structure as in the Daemon simple.html suming the total intensity for now we
        ' have to create the nodes children nodes (ratios)
        If LCase(Protocol) = "precursor" Then
            If sStudyVariable > "" Then
                ' For example, component "B" with standard "A*" becomes "rat B / A*" unless
                ' Ratio2Component already holds the label pair in either order. Listed ratios get
                ' "placeholder" nodes under every peptideMatch, so they exist even when no
                ' matching originalRatio follows.
                For Each comp In relCompCols
                    ' check if they are part of the Ratio2Component-list then the ratio component has the component-name else the component name itself
                    If Ratio2Component.ContainsValue(IsotopeDict.Item(comp) & " / " & IsotopeDict.Item(sStudyVariable)) Or Ratio2Component.ContainsValue(IsotopeDict.Item(sStudyVariable) & " / " & IsotopeDict.Item(comp)) Then
                        ' we dont need to create this ratio as it will be introduced as ratio bulk; we will add it though to the FoundPepCompoments in the branch
                    Else
                        ' we must create the nodeList for this one
                        FoundPepComponents.Add("rat " & comp & " / " & sStudyVariable)
                    End If
                Next
            End If
        End If

        Dim component As String = ""
        Dim ratio As String = ""
        ' A forward-only reader keeps memory flat for large files; whole subtrees that are not
        ' needed are passed over with Skip.
        Using reader As XmlReader = XmlReader.Create(xml_path)
            reader.MoveToContent()
            Dim skipped As Boolean = False
            ' Skip already leaves the reader on the next node, so Read must not run again in that
            ' case or that node would be lost; the flag suppresses one Read.
            While skipped OrElse reader.Read()
                skipped = False
                If reader.NodeType = XmlNodeType.Element Then
                    Select Case reader.Name
                        Case "peptideMatch"
                            Dim sPepStr As String = reader.GetAttribute("pepStr")
                            sPepStr = Regex.Replace(sPepStr, "[IL]", "i")
                            ' Looking up a TreeNodeCollection by a missing key returns Nothing,
                            ' which is how each level is found or created.
                            If root.Nodes(sPepStr) Is Nothing Then
                                branch = root.Nodes.Add(sPepStr, "")
                            Else
                                branch = root.Nodes.Item(sPepStr)
                            End If
                            If branch.Nodes(expressionIDcombo) Is Nothing Then
                                branch = branch.Nodes.Add(expressionIDcombo, "")
                            Else
                                branch = branch.Nodes.Item(expressionIDcombo)
                            End If
                            If branch.Nodes(fraction) Is Nothing Then
                                branch = branch.Nodes.Add(fraction, "")
                            Else
                                branch = branch.Nodes.Item(fraction)
                            End If

                            Dim chargeState As String = reader.GetAttribute("chargeState")
                            If branch.Nodes(chargeState) Is Nothing Then
                                branch = branch.Nodes.Add(chargeState, "")
                            Else
                                branch = branch.Nodes.Item(chargeState)
                            End If

                            Dim varMods As String = reader.GetAttribute("varMods")
                            If branch.Nodes(varMods) Is Nothing Then
                                branch = branch.Nodes.Add(varMods, "")
                            Else
                                branch = branch.Nodes.Item(varMods)
                            End If

                            ' When the same peptide path appears again, the first displayIntensity
                            ' stays and later ones are ignored.
                            If branch.Nodes("tot_int") Is Nothing Then
                                branch.Nodes.Add("tot_int", reader.GetAttribute("displayIntensity"))
                            End If
                            ' we have to create the nodes children nodes (ratios)
                            If LCase(Protocol) = "precursor" Then
                                If sStudyVariable > "" Then
                                    If FoundPepComponents.Count > 0 Then
                                        For Each newRatio In FoundPepComponents
                                            ' These placeholders are overwritten by a later
                                            ' originalRatio for the same pair; any that are never
                                            ' matched keep the text "placeholder".
                                            branch.Nodes.Add(newRatio, "placeholder")
                                        Next
                                    End If
                                End If
                            End If

                        Case "xic"
                            reader.Skip()
                            skipped = True

                        Case "correctionMatrixJI"
                            reader.Skip()
                            skipped = True

                        Case "predictionMatrix"
                            reader.Skip()
                            skipped = True

                        Case "perfectObservedSpectrum"
                            reader.Skip()
                            skipped = True

                        Case "originalRatio"
                            ' Only ratios flagged as both included and valid are used; all others
                            ' leave the tree unchanged.
                            If reader.GetAttribute("inc") = "true" And reader.GetAttribute("valid") = "true" Then
                                If LCase(Protocol) = "precursor" Then
                                    If sStudyVariable > "" Then
                                        ' The ratio attribute must be a key of Ratio2Component,
                                        ' otherwise Item throws.
                                        Dim CompName As String = Ratio2Component.Item(reader.GetAttribute("ratio"))
                                        For Each component2 In relCompCols
                                            Dim newRatio As String = "rat " & component2 & " / " & sStudyVariable
                                            ' A stored value is kept unless it is still the
                                            ' placeholder, so the first matching ratio for a node
                                            ' wins.
                                            If CompName = IsotopeDict.Item(component2) & " / " & IsotopeDict.Item(sStudyVariable) Then
                                                If branch.Nodes(newRatio) Is Nothing Then
                                                    branch.Nodes.Add(newRatio, reader.GetAttribute("value"))
                                                ElseIf branch.Nodes(newRatio).Text = "placeholder" Then
                                                    branch.Nodes(newRatio).Text = reader.GetAttribute("value")
                                                End If
                                                Exit For
                                            ElseIf CompName = IsotopeDict.Item(sStudyVariable) & " / " & IsotopeDict.Item(component2) Then
                                                ' we want to add the reciprokal
                                                Dim valueStr As Double = 1 / Double.Parse(reader.GetAttribute("value"), System.Globalization.CultureInfo.InvariantCulture)
                                                If branch.Nodes(newRatio) Is Nothing Then
                                                    branch.Nodes.Add(newRatio, valueStr.ToString(System.Globalization.CultureInfo.InvariantCulture))
                                                ElseIf branch.Nodes(newRatio).Text = "placeholder" Then
                                                    branch.Nodes(newRatio).Text = valueStr.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If

                                Else 'no ratios in LFQ only components
                                    ' component here is whatever the last partner element set,
                                    ' which outside the precursor protocol is always "LFQ", so an
                                    ' experiment column whose header ends in "LFQ" must exist.
                                    If branch.Nodes("int " & RelCompDict(component)) Is Nothing Then
                                        branch.Nodes.Add("int " & RelCompDict(component), reader.GetAttribute("value"))
                                    End If
                                End If
                            End If

                        Case "hitRatios"
                            reader.Skip()
                            skipped = True

                        ' The partner component is remembered for the absoluteValue or
                        ' originalRatio elements that follow it.
                        Case "partner"
                            If LCase(Protocol) = "precursor" Then
                                component = reader.GetAttribute("component")
                            Else
                                component = "LFQ"
                            End If

                        Case "absoluteValue"
                            If LCase(Protocol) = "precursor" Then
                                ' Keyed by the isotope label for the partner component; the first
                                ' value for a label is kept.
                                If branch.Nodes("int " & RelCompDict(component)) Is Nothing Then
                                    branch.Nodes.Add("int " & RelCompDict(component), reader.GetAttribute("value"))
                                End If
                            End If

                        Case "rawfiles"
                            reader.Skip()
                            skipped = True

                        Case "header"
                            reader.Skip()
                            skipped = True

                        Case "mqm:quantitation"
                            reader.Skip()
                            skipped = True

                        Case "peptideGrouping"
                            reader.Skip()
                            skipped = True

                        ' Reading stops at the first of these elements, so only the peptideMatch
                        ' data that precedes them is used.
                        Case "proteinHit"
                            Exit While

                        Case "peptide"
                            Exit While

                        Case "averageResult"
                            Exit While
                    End Select
                End If
            End While
            reader.Close()
        End Using
    End Sub

#End Region
#Region "csv parse"

    ''' <summary>
    ''' The CSV tree differs from the XML one: the fraction level is "fraction query", and all
    ''' intensities, the total and the ratios are computed from the row's reporter columns.
    ''' </summary>
    Private Sub parseQuantCsv(ByRef root As TreeNode, ByRef DGVRow As System.Windows.Forms.DataGridViewRow, ByVal expressionIDcombo As String, ByVal csv_path As String)
        Dim branch As TreeNode
        Dim fraction As String = CStr(DGVRow.Cells("Fraction").Value)
        If fraction = "" Then fraction = "0"

        Dim sStudyVariable As String = ""
        ' cols with info learned from column name
        Dim relCompCols As New List(Of String)
        ' relevant components
        Dim RelCompDict As New Dictionary(Of String, String) ' Key == component name; value = isotope label name
        ' Same column sorting as parseQuantXml, without the reverse label map because ratios are
        ' computed here and not looked up.
        For Each expCol In expCols ' all the cols with Info
            ' check for the standard
            If DGVRow.Cells(expCol).Value.ToString.Contains("*"c) Then
                sStudyVariable = CStr(DGVRow.Cells(expCol).Value)
            Else
                relCompCols.Add(CStr(DGVRow.Cells(expCol).Value))
            End If
            Dim header As String() = Split(Me.searchDGV.Columns(expCol).HeaderText, " ", 2)
            RelCompDict.Add(header(1), CStr(DGVRow.Cells(expCol).Value))
        Next

        Dim sPepSeq As String = ""
        Dim sExpZ As String = ""
        Dim colIndex As New Dictionary(Of String, Integer)
        Using parser As VB.FileIO.TextFieldParser = New VB.FileIO.TextFieldParser(csv_path)
            Dim currentrow As String()
            Try
                ' Reading Data
                parser.TextFieldType = VB.FileIO.FieldType.Delimited
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = True
                'Read headers and interpret indexes
                ' expecting at least one header row with Q1 and the protein hit info
                Do While Not parser.EndOfData
                    currentrow = parser.ReadFields
                    If LCase(currentrow(0)) = "prot_hit_num" Then
                        ' colIndex is filled from the header row; pep_seq, pep_query, pep_exp_z
                        ' and pep_var_mod_pos must be among its keys.
                        getColList(currentrow, colIndex)
                        Exit Do
                    End If
                Loop

                ' Reading values
                Do While Not parser.EndOfData
                    currentrow = parser.ReadFields

                    ' Rows whose fields cannot be read are ignored.
                    If IsArray(currentrow) Then
                        sPepSeq = currentrow(colIndex("pep_seq"))
                        sPepSeq = Regex.Replace(sPepSeq, "[IL]", "i")
                        If root.Nodes(sPepSeq) Is Nothing Then
                            branch = root.Nodes.Add(sPepSeq, "")
                        Else
                            branch = root.Nodes.Item(sPepSeq)
                        End If
                        If branch.Nodes(expressionIDcombo) Is Nothing Then
                            branch = branch.Nodes.Add(expressionIDcombo, "")
                        Else
                            branch = branch.Nodes.Item(expressionIDcombo)
                        End If
                        ' Adding the query number keeps each spectrum separate within a fraction,
                        ' e.g. "2 145" for query 145 of fraction 2.
                        Dim fracPepQuery As String = fraction & " " & currentrow(colIndex("pep_query"))

                        If branch.Nodes(fracPepQuery) Is Nothing Then
                            branch = branch.Nodes.Add(fracPepQuery, "")
                        Else
                            ' already imported so fromat changed ( protero vs mascot)
                            Continue Do
                        End If

                        sExpZ = currentrow(colIndex("pep_exp_z"))
                        If branch.Nodes(sExpZ) Is Nothing Then
                            branch = branch.Nodes.Add(sExpZ, "")
                        Else
                            branch = branch.Nodes.Item(sExpZ)
                        End If

                        Dim pepVarMods As String = currentrow(colIndex("pep_var_mod_pos"))
                        ' With no variable modifications, a string of zeros the length of the
                        ' sequence is used, e.g. "PEPTiDE" gives "0.0000000.0", so unmodified
                        ' peptides share one key.
                        If pepVarMods = "" Then pepVarMods = "0." & New String("0"c, sPepSeq.Length) & ".0"

                        If branch.Nodes(pepVarMods) Is Nothing Then
                            branch = branch.Nodes.Add(pepVarMods, "")
                        Else
                            branch = branch.Nodes.Item(pepVarMods)
                        End If

                        ' The columns after the named ones are read as reporter/intensity pairs;
                        ' the loop bound makes sure z + 1 is still in the row.
                        Dim z As Integer = colIndex.Keys.Count
                        Dim totInt As Double = 0
                        Dim sReporter As String
                        Dim sIntensity As String
                        Do While z < currentrow.Length - 1
                            sReporter = currentrow(z)
                            sIntensity = currentrow(z + 1)
                            ' Empty reporter names and intensities of "---" or "###" are left out
                            ' of both the nodes and the total.
                            If sReporter > "" AndAlso sIntensity <> "---" AndAlso sIntensity <> "###" Then
                                If ComponentList.Contains(sReporter) Then
                                    ' Only reporters in ComponentList are counted, and each must
                                    ' also be a key of RelCompDict, otherwise Item throws.
                                    branch.Nodes.Add("int " & RelCompDict.Item(sReporter), sIntensity)
                                    totInt += CDbl(sIntensity)
                                End If
                            End If
                            z += 2
                        Loop

                        branch.Nodes.Add("tot_int", CStr(totInt))

                        ' Ratios need both a standard and a non-zero standard intensity. For
                        ' example, 200 over a standard of 100 gives "2", and a zero standard
                        ' writes no ratio.
                        If sStudyVariable > "" Then
                            If Not IsNothing(branch.Nodes("int " & sStudyVariable)) Then
                                If CDbl(branch.Nodes("int " & sStudyVariable).Text) <> 0 Then
                                    For Each comp In relCompCols
                                        sReporter = "rat " & comp & " / " & sStudyVariable
                                        If Not IsNothing(branch.Nodes("int " & comp)) Then
                                            sIntensity = CStr(CDbl(branch.Nodes("int " & comp).Text) / CDbl(branch.Nodes("int " & sStudyVariable).Text))
                                            branch.Nodes.Add(sReporter, sIntensity)
                                        End If

                                    Next
                                End If
                            End If
                        End If
                    End If
                Loop
            Catch ex As VB.FileIO.MalformedLineException
                MsgBox("Line in search result export: " & ex.Message & " is not valid and will be skipped.", MsgBoxStyle.OkOnly, "Mascot Daemon")
                m_frmProgress.Close()
                Return
            Catch ex As Exception
                MsgBox("Error while reading search result export: " & ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                m_frmProgress.Close()
                Return
            End Try
            parser.Close()
        End Using
    End Sub

#End Region

#Region "Sample map handling"

    Private Sub cmdSaveSM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveSM.Click
        SaveSmProc()
    End Sub

    ''' <summary>
    ''' The path, name and dirty flag are updated only after WriteXml returns, so a failed write
    ''' leaves them unchanged.
    ''' </summary>
    Private Sub SaveSmProc()
        ' Column headers must be unique
        If Not HeaderTextIsUnique() Then
            MsgBox("Column headers must be unique.", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Exit Sub
        End If

        Dim NewFile As String = GetXmlFileName()
        ' An empty name means the save dialog was cancelled.
        If NewFile = "" Then Exit Sub

        Dim dt As DataTable = GetSampleMapDataTable()
        ' Writing the schema keeps the column definitions and the table's extended properties
        ' together with the data.
        dt.WriteXml(NewFile, System.Data.XmlWriteMode.WriteSchema)

        sMapPath = NewFile
        sMapName = System.IO.Path.GetFileNameWithoutExtension(NewFile)

        SampleMapDirty = False
    End Sub

    ''' <summary>
    ''' Copy searchDGV contents into a data table
    ''' </summary>
    Private Function GetSampleMapDataTable() As DataTable
        ' Column names come from the header text and captions from the internal column names, so
        ' both survive in the saved file. Every column is typed as String.
        Dim dt As New DataTable

        For Each column As DataGridViewColumn In searchDGV.Columns
            Dim dc As DataColumn = New DataColumn()
            dc.ColumnName = column.HeaderText
            dc.Caption = column.Name
            dc.DataType = GetType(String)
            dt.Columns.Add(dc)
        Next

        ' One slot per grid column, so the buffer matches the table width; it is reused for each
        ' row. (Mono's GetColumnCount(None) counts no columns.)
        Dim tableRow(searchDGV.Columns.Count - 1) As Object
        For Each DGVrow As DataGridViewRow In searchDGV.Rows
            For j As Integer = 0 To DGVrow.Cells.Count - 1
                tableRow(j) = DGVrow.Cells(j).Value
            Next
            dt.Rows.Add(tableRow)
        Next

        dt.TableName = "MascotDaemonSampleMap"
        ' Both combo boxes need a selected item, otherwise ToString is called on Nothing and
        ' throws.
        dt.ExtendedProperties.Add("QuantMethod", cboQuantMethod.SelectedItem.ToString())
        dt.ExtendedProperties.Add("ContaminantDB", cboContaminantDB.SelectedItem.ToString())
        dt.ExtendedProperties.Add("SigThreshPep", CStr(dSigThreshPep))
        dt.ExtendedProperties.Add("TargetFDR", CStr(dTargetFDR))
        dt.ExtendedProperties.Add("FDRType", CStr(bFDRType))
        dt.ExtendedProperties.Add("OutlierSigLev", CStr(dOutlierSigLev))
        dt.ExtendedProperties.Add("OutputUnique", CStr(bOutputUnique))
        dt.ExtendedProperties.Add("OutputAverage", CStr(bOutputAvergeIntensity))
        ' The selection mode is stored as its integer value, not its name.
        dt.ExtendedProperties.Add("AveragePeptideSelection", CStr(CInt(eTopNSelection)))

        Return dt
    End Function

    ''' <summary>
    ''' Returns the path chosen in the main form's shared save dialog, or "" when it is cancelled.
    ''' </summary>
    Private Function GetXmlFileName() As String
        Dim NewFile As String = ""
        frmMain.dlgFileSave.DefaultExt = "xml"
        frmMain.dlgFileSave.AddExtension = True
        frmMain.dlgFileSave.Filter = "Sample map files (*.xml)|*.xml"
        frmMain.dlgFileSave.DefaultExt = "xml"
        ' A new map opens in the last data folder; a saved map reopens its own file and folder.
        If sMapPath = "" Then
            frmMain.dlgFileSave.FileName = ""
            frmMain.dlgFileSave.InitialDirectory = DataPath
        Else
            frmMain.dlgFileSave.FileName = System.IO.Path.GetFileName(sMapPath)
            frmMain.dlgFileSave.InitialDirectory = System.IO.Path.GetDirectoryName(sMapPath)
        End If

        If frmMain.dlgFileSave.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            NewFile = frmMain.dlgFileSave.FileName
            ' The chosen folder becomes the default for later file dialogs.
            DataPath = System.IO.Path.GetDirectoryName(NewFile)
        Else
            NewFile = ""
        End If

        Return NewFile
    End Function
#End Region
End Class
