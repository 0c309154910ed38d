' Loads a saved search parameter set into the main form's parameter controls, either from a
' key=value text file or from a labelled row in the parameter database table, chosen by
' Utilities.g_bparametersFromFile. OpenParameterFile resets the form, then passes each key/value
' pair to populateParameterFields, which picks the matching control for the key and shows a
' warning message box when a value needs a newer server or names a database or modification
' missing from m_allDB or m_allMods. After loading, it fills defaults for DECOY and
' TARGET_FDR_PERCENT if absent, refreshes two button tooltips, reruns the SEARCH checkbox handler
' and clears ParamDirty.
Option Compare Binary
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports MascotDataAccess
Imports MascotLib

Partial Friend Class frmMain
    Inherits Form

    ''' <summary>
    ''' Selection for the CROSSLINKING key; a value with no matching item falls back to index 0
    ''' rather than being added.
    ''' </summary>
    Public WithEvents cboParamCrossLinking As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Items are compared as display text, for example "1%" or "(no target)", so the raw file value
    ''' is rewritten before matching, and unmatched values are appended as new items.
    ''' </summary>
    Public WithEvents cboParamTARGET_FDR_PERCENT As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Its Enabled state decides whether OpenParameterFile refreshes the error tolerant class
    ''' tooltip after loading.
    ''' </summary>
    Public WithEvents cmdParamETModClasses As System.Windows.Forms.Button

    ''' <summary>
    ''' Keys are compared case-sensitively and unknown keys are ignored. Because strValue is ByRef,
    ''' the REPORT and TARGET_FDR_PERCENT branches also rewrite the caller's variable. DB, MODS and
    ''' IT_MODS append to their lists without clearing them, so a key repeated in one source adds
    ''' its entries twice.
    ''' </summary>
    Private Sub populateParameterFields(ByRef Label As String, ByRef strValue As String, ByRef strFileName As String)
        ' Populate the controls given key/value pair
        ' This means you can do the parameter file version for both
        ' text file and entry in "params" table in database
        Dim obj As Object
        ' Database names from a DB value split on commas.
        Dim y() As String
        Dim i As Short
        Dim iFound As Short
        Dim strV() As String

        ' Option Compare Binary makes these matches exact, so "tolu" or "db" falls through and is
        ' ignored.
        Select Case Label
            Case "COM"
                txtParamCOM.Text = strValue
            Case "SEG"
                txtParamSEG.Text = strValue
            Case "TOL"
                txtParamTOL.Text = strValue
            Case "TOLU"
                ' Each unit maps to a fixed index, assuming the combo lists Da, mmu, %, ppm in
                ' that order; any other unit leaves the current selection as it was.
                Select Case strValue
                    Case "Da"
                        cboParamTOLU.SelectedIndex = 0
                    Case "mmu"
                        cboParamTOLU.SelectedIndex = 1
                    Case "%"
                        cboParamTOLU.SelectedIndex = 2
                    Case "ppm"
                        cboParamTOLU.SelectedIndex = 3
                End Select
            Case "ITOL"
                txtParamITOL.Text = strValue
            Case "ITOLU"
                ' Unlike TOLU there is no % entry, so ppm is index 2 here. With an older server
                ' ppm falls back to Da while ITOL keeps its number.
                Select Case strValue
                    Case "Da"
                        cboParamITOLU.SelectedIndex = 0
                    Case "mmu"
                        cboParamITOLU.SelectedIndex = 1
                    Case "ppm"
                        If AtLeastVersion(ServerVersion, "2.5") Then
                            cboParamITOLU.SelectedIndex = 2
                        Else
                            MsgBox("Warning: Parameter set specifies ppm as unit for fragment tolerance, which requires Mascot Server 2.5 or later.", vbOKOnly, "Mascot Daemon")
                            cboParamITOLU.SelectedIndex = 0
                        End If
                End Select
            Case "PFA"
                ' The value is used directly as the index; a non-numeric value makes CInt throw,
                ' and an out-of-range number makes the assignment throw.
                cboParamPFA.SelectedIndex = CInt(strValue)
            Case "DB"
                y = Split(strValue, ",")
                If IsArray(y) = True Then
                    ' For example "dbA,dbB" gives UBound 1, so more than one database was
                    ' requested.
                    If UBound(y) > 0 Then
                        ' More than one database, 2.3 feature
                        If Not AtLeastVersion(ServerVersion, "2.3") Then
                            MsgBox("Warning: Parameter set specifies multiple database, which requires Mascot Server 2.3 or later.", vbOKOnly, "Mascot Daemon")
                            ' Re-splitting the first name gives a one-element array, so only "dbA"
                            ' is kept on an older server.
                            y = Split(CStr(y(0)), ",")
                        End If
                    End If
                    For Each obj In y
                        ' Skips empty names produced by ",," or a trailing comma.
                        If Not String.IsNullOrEmpty(CStr(obj)) Then
                            lstParamDB.Items.Add(obj)
                            ' An unavailable database is still added to the list; the user is only
                            ' warned.
                            If Not m_allDB.ContainsKey(CStr(obj)) Then
                                MsgBox("Warning: Database specified in " & Path.GetFileName(strFileName) & " is not currently available: " & CStr(obj), vbOKOnly, "Mascot Daemon")
                            End If
                        End If
                    Next obj
                End If
            Case "MODS"
                ' SplitModString fills strV with the individual modification names.
                SplitModString(strValue, strV)
                For Each obj In strV
                    If Not String.IsNullOrEmpty(CStr(obj)) Then
                        lstParamMODS.Items.Add(obj)
                        If Not m_allMods.ContainsKey(CStr(obj)) Then
                            MsgBox("Warning: Modification specified in " & Path.GetFileName(strFileName) & " is not currently available: " & CStr(obj), vbOKOnly, "Mascot Daemon")
                        End If
                    End If
                Next obj
            Case "MASS"
                ' Only the exact text "Average" selects average masses; any other value, including
                ' empty, selects monoisotopic.
                If strValue = "Average" Then
                    optParamMASS_mono.Checked = False
                    optParamMASS_avg.Checked = True
                Else
                    optParamMASS_mono.Checked = True
                    optParamMASS_avg.Checked = False
                End If
            Case "CLE"
                ' An enzyme not in the list is appended and selected, so the file's value is kept
                ' even if the server list lacks it.
                iFound = -1
                For i = 0 To CShort(cboParamCLE.Items.Count - 1)
                    If (cboParamCLE.Items(i).ToString = strValue) Then
                        iFound = i
                        Exit For
                    End If
                Next i
                If iFound > -1 Then
                    cboParamCLE.SelectedIndex = iFound
                Else
                    cboParamCLE.Items.Add(strValue)
                    cboParamCLE.SelectedIndex = cboParamCLE.Items.Count - 1
                End If
            Case "SEARCH"
                ' Only "MIS" checks the box; every other value unchecks it.
                If strValue = "MIS" Then
                    chkParamSEARCH.CheckState = CheckState.Checked
                Else
                    chkParamSEARCH.CheckState = CheckState.Unchecked
                End If
            Case "USERNAME"
                txtParamUSERNAME.Text = strValue
            Case "USEREMAIL"
                txtParamUSEREMAIL.Text = strValue
            Case "CHARGE"
                iFound = -1
                For i = 0 To CShort(cboParamCHARGE.Items.Count - 1)
                    If cboParamCHARGE.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                If iFound > -1 Then
                    cboParamCHARGE.SelectedIndex = iFound
                Else
                    ' An unmatched charge selects the fixed index 11, so the combo must hold at
                    ' least twelve items.
                    cboParamCHARGE.SelectedIndex = 11
                End If
            Case "REPORT"
                ' A stored "0" is shown as the AUTO item before matching.
                If strValue = "0" Then
                    strValue = "AUTO"
                End If
                iFound = -1
                For i = 0 To CShort(cboParamREPORT.Items.Count - 1)
                    If cboParamREPORT.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                If iFound > -1 Then
                    cboParamREPORT.SelectedIndex = iFound
                Else
                    cboParamREPORT.SelectedIndex = 0
                End If
            Case "TARGET_FDR_PERCENT"
                ' For example "1" becomes "1%" and "0" becomes "(no target)", matching the combo's
                ' display text.
                If strValue = "0" Then
                    ' add string to combo
                    strValue = "(no target)"
                Else
                    strValue = strValue & "%"
                End If
                iFound = -1
                For i = 0 To CShort(cboParamTARGET_FDR_PERCENT.Items.Count - 1)
                    If cboParamTARGET_FDR_PERCENT.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                If iFound > -1 Then
                    cboParamTARGET_FDR_PERCENT.SelectedIndex = iFound
                Else
                    cboParamTARGET_FDR_PERCENT.Items.Add(strValue)
                    cboParamTARGET_FDR_PERCENT.SelectedIndex = cboParamTARGET_FDR_PERCENT.Items.Count - 1
                End If
            Case "FORMAT"
                ' FORMAT, TAXONOMY, INSTRUMENT, QUANTITATION and CROSSLINKING all default to index
                ' 0 when no item matches, so an unknown value silently becomes the first entry.
                iFound = 0
                For i = 0 To CShort(cboParamFORMAT.Items.Count - 1)
                    If cboParamFORMAT.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                cboParamFORMAT.SelectedIndex = iFound
            Case "IT_MODS"
                SplitModString(strValue, strV)
                For Each obj In strV
                    If Not String.IsNullOrEmpty(CStr(obj)) Then
                        lstParamIT_MODS.Items.Add(obj)
                        If Not m_allMods.ContainsKey(CStr(obj)) Then
                            MsgBox("Warning: Modification specified in " & Path.GetFileName(strFileName) & " is not currently available: " & CStr(obj), vbOKOnly, "Mascot Daemon")
                        End If
                    End If
                Next
            Case "PEP_ISOTOPE_ERROR"
                ' Like PFA, the value is used directly as the index.
                cboParamPEP_ISOTOPE_ERROR.SelectedIndex = CInt(strValue)
            Case "TAXONOMY"
                iFound = 0
                For i = 0 To CShort(cboParamTAXONOMY.Items.Count - 1)
                    If cboParamTAXONOMY.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                cboParamTAXONOMY.SelectedIndex = iFound
            Case "INSTRUMENT"
                iFound = 0
                For i = 0 To CShort(cboParamINSTRUMENT.Items.Count - 1)
                    If cboParamINSTRUMENT.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                cboParamINSTRUMENT.SelectedIndex = iFound
            Case "QUANTITATION"
                iFound = 0
                For i = 0 To CShort(cboParamQUANTITATION.Items.Count - 1)
                    If cboParamQUANTITATION.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                cboParamQUANTITATION.SelectedIndex = iFound
            Case "CROSSLINKING"
                iFound = 0
                For i = 0 To CShort(cboParamCrossLinking.Items.Count - 1)
                    If cboParamCrossLinking.Items(i).ToString() = strValue Then
                        iFound = i
                        Exit For
                    End If
                Next i
                cboParamCrossLinking.SelectedIndex = iFound
            Case "DECOY"
                ' Only "1" checks DECOY; "0", empty or any other value unchecks it.
                If strValue = "1" Then
                    chkParamDECOY.CheckState = CheckState.Checked
                Else
                    chkParamDECOY.CheckState = CheckState.Unchecked
                End If
            Case "ERRORTOLERANT"
                If strValue = "1" Then
                    chkParamERRORTOLERANT.CheckState = CheckState.Checked
                Else
                    chkParamERRORTOLERANT.CheckState = CheckState.Unchecked
                End If
            Case "ET_CLASSIFICATIONS"
                ' On an older server this only warns; the classes are still loaded into
                ' m_selectedETModClasses.
                If Not AtLeastVersion(ServerVersion, "2.8.102") Then
                    MsgBox("Warning: Parameter set specifies error tolerant modification classes, which requires Mascot Server 3 or later.", vbOKOnly, "Mascot Daemon")
                End If
                matrix_science.mascot_daemon.GUIHelper.LoadSelectedETModsFromParameterSet(m_selectedETModClasses, m_allModClasses, strValue)
            Case "PERCOLATE"
                ' The warning does not stop the checkbox from being set below.
                If Not AtLeastVersion(ServerVersion, "2.8.241") Then
                    MsgBox("Warning: Parameter set specifies machine learning rescoring with Percolator as the default which requires Mascot Server 3 or later.", vbOKOnly, "Mascot Daemon")
                End If
                If strValue = "1" Then
                    chkParamPERCOLATE.CheckState = CheckState.Checked
                Else
                    chkParamPERCOLATE.CheckState = CheckState.Unchecked
                End If
            Case "ML_ADAPTER_PARAM"
                ' Unlike the two keys above, an older server skips loading these settings
                ' entirely.
                If Not AtLeastVersion(ServerVersion, "2.8.241") Then
                    MsgBox("Warning: Parameter set specifies machine learning adapter settings, which requires Mascot Server 3 or later.  These values will be ignored.", vbOKOnly, "Mascot Daemon")
                Else
                    matrix_science.mascot_daemon.GUIHelper.LoadMLAdapterSettingsFromParameterSet(m_allMLAdapters, strValue)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' strFileName is a file path in file mode or a parameter set label in database mode.
    ''' </summary>
    Public Sub OpenParameterFile(ByRef strFileName As String)
        Dim strLine As String
        Dim strBits() As String
        Dim obj As Object
        Dim bComplete As Boolean = False
        Dim bTFComplete As Boolean = False
        Dim bExists As Boolean
        Dim y() As String
        Dim i As Short
        Dim iFound As Short
        Dim strV() As String

        ' Called before any values are read, so keys missing from the source keep the state
        ' NewParameterForm sets.
        NewParameterForm()

        If Utilities.g_bparametersFromFile Then
            ' From parameters file
            bExists = File.Exists(strFileName)
            If bExists = True Then
                Using fsIn As StreamReader = New StreamReader(strFileName)
                    lblParamPfile.Text = strFileName
                    While Not (fsIn.EndOfStream)
                        strLine = fsIn.ReadLine
                        ' A limit of two splits only at the first "=", so "COM=a=b" gives key COM
                        ' and value "a=b". A line with no "=" yields one element and is skipped.
                        strBits = strLine.Split("=".ToCharArray, 2)
                        If IsArray(strBits) Then
                            If strBits.Length = 2 Then
                                populateParameterFields(strBits(0), strBits(1), strFileName)
                                ' These flags record whether the source held keys that older
                                ' parameter sets lack, so defaults can be filled in afterwards.
                                If strBits(0).Equals("DECOY") Then
                                    bComplete = True
                                ElseIf strBits(0).Equals("TARGET_FDR_PERCENT") Then
                                    ' target added Feb09
                                    bTFComplete = True
                                End If
                            End If
                        End If
                    End While
                End Using
                ' Tag is set only after the whole file has been read, while Text was set when the
                ' file opened.
                lblParamPfile.Tag = strFileName
            Else
                ' Exiting here skips the defaults, tooltips and ParamDirty reset, leaving the form
                ' as NewParameterForm set it.
                MsgBox("Warning: Parameter file not found: " & strFileName, vbOKOnly, "Mascot Daemon")
                Exit Sub
            End If
        Else
            ' From parameters table in SQLlite / VistaDB
            Using db As MascotDBConnection = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim p As DaemonParamsTable = New DaemonParamsTable(db)
                Dim param As DaemonParamsRow = Nothing

                ' A lookup error is reported, then param stays Nothing, so the user also sees the
                ' not-found message below.
                Try
                    param = p.GetParameterSetWithLabel(strFileName)
                Catch ex As Exception
                    MsgBox(String.Format("Failed to get parameter set for {0}: {1}", strFileName, ex.Message), vbOKOnly, "Mascot Daemon")
                End Try

                If param Is Nothing Then
                    MsgBox("Warning: Parameter set not found: " & strFileName, vbOKOnly, "Mascot Daemon")
                    Exit Sub
                Else
                    For Each strK As String In param.FieldNames
                        ' Fields with no value are skipped, so their controls keep the new-form
                        ' state.
                        If param.Field(strK).Value IsNot Nothing Then
                            populateParameterFields(strK, param.Field(strK).Value, strFileName)
                            If strK.Equals("DECOY") Then
                                bComplete = True
                            ElseIf strK.Equals("TARGET_FDR_PERCENT") Then
                                bTFComplete = True
                            End If
                        End If
                    Next strK
                    lblParamPfile.Text = strFileName
                    lblParamPfile.Tag = strFileName
                End If
            End Using
        End If

        ' A set without DECOY gets it unchecked, the same as an explicit "0".
        If Not bComplete Then
            populateParameterFields("DECOY", "0", strFileName)
        End If
        ' target added Feb09
        'old style no target set
        If Not bTFComplete Then
            ' Passing "0" selects or adds the "(no target)" entry.
            populateParameterFields("TARGET_FDR_PERCENT", "0", strFileName)
        End If

        ' Tooltips are refreshed only for enabled buttons, using the collections loaded above.
        If cmdParamETModClasses.Enabled Then
            matrix_science.mascot_daemon.GUIHelper.SetETModClassesTooltip(cmdParamETModClasses, ToolTip1, m_selectedETModClasses)
        End If

        If cmdParamMLOptions.Enabled Then
            matrix_science.mascot_daemon.GUIHelper.SetMLAdapterFeaturesTooltip(cmdParamMLOptions, ToolTip1, m_allMLAdapters)
        End If

        ' The handler is called directly because a CheckStateChanged event only fires when the
        ' state changes, and loading may leave it unchanged.
        chkParamSEARCH_CheckStateChanged(chkParamSEARCH, New System.EventArgs())
        ' Reset after every loading step, including the handler call above, so the loaded set
        ' starts out unmodified.
        ParamDirty = False

    End Sub

End Class
