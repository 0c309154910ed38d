Imports System.IO

''' <summary>
''' Lets the user move database names between the server's available list and the parameter set's
''' selected list; sSelected holds bare names, while the list boxes show decorated text.
''' </summary>
Friend Class frmDatabases
    Inherits System.Windows.Forms.Form

    Private sSelected As New List(Of String)    'list of selected databases
    Private sAA As New List(Of String) 'list of All amino acid databases
    Private sNA As New List(Of String)    'list of All nucleic acid databases
    Private sSL As New List(Of String)    'list of All spectral libraries
    Private sAaAvailable As New List(Of String) 'list of available amino acid databases
    Private sNaAvailable As New List(Of String)   'list of available nucleic acid databases
    Private sSlAvailable As New List(Of String)   'list of available spectral libraries

    Private Sub cmdAvailable2Selected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAvailable2Selected.Click

        If lstAvailableDB.Items.Count = 0 Then Exit Sub
        If lstAvailableDB.SelectedIndex = -1 Then Exit Sub  'no selection

        Dim s As String = lstAvailableDB.SelectedItem.ToString()
        ' Available entries are indented with five spaces under their heading, so trimming
        ' recovers the bare name.
        s = s.Trim()

        'remove from available databases
        If sAaAvailable.IndexOf(s) <> -1 Then
            ' Only the first list that holds the name loses it, checked in AA, NA, SL order.
            sAaAvailable.RemoveAt(sAaAvailable.IndexOf(s))
        ElseIf sNaAvailable.IndexOf(s) <> -1 Then
            sNaAvailable.RemoveAt(sNaAvailable.IndexOf(s))
        ElseIf sSlAvailable.IndexOf(s) <> -1 Then
            sSlAvailable.RemoveAt(sSlAvailable.IndexOf(s))
        End If

        'put into selected list
        sSelected.Add(s)    'FASTA database name
        ' DisplayLists clears and refills both list boxes, which drops any selection, so the move
        ' buttons below end up disabled until the user picks again.
        DisplayLists()   'update screen from selected list

        'force buttons to update
        If lstAvailableDB.SelectedIndex = -1 Or lstAvailableDB.Items.Count = 0 Then 'no selection or empty list
            'no selection
            cmdAvailable2Selected.Enabled = False
        End If
        If lstSelectedDB.SelectedIndex = -1 Or lstSelectedDB.Items.Count = 0 Then
            'no selection
            cmdSelected2Available.Enabled = False
        End If

        SetOkButton()

    End Sub

    Private Sub cmdSelected2Available_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelected2Available.Click


        If lstSelectedDB.Items.Count = 0 Then Exit Sub
        If lstSelectedDB.SelectedIndex = -1 Then Exit Sub  'no selection

        Dim s As String = lstSelectedDB.SelectedItem.ToString()
        ' Selected entries read "name (TYPE)" as built by DisplayLists; the first space-separated
        ' word is taken as the name, so names are expected to contain no spaces.
        Dim sArr() As String = s.Split(New Char() {" "c})  'to strip the type (AA/NA/SL) off  
        Dim sDbType As String = sArr(1)
        Select Case sDbType
            Case "(AA)"

                sAaAvailable.Add(sArr(0))
            Case "(NA)"
                sNaAvailable.Add(sArr(0))
            Case "(SL)"
                sSlAvailable.Add(sArr(0))
            ' An "(unknown type)" entry splits to "(unknown" and lands here, so it leaves the
            ' selected list without rejoining any available list.
            Case Else
        End Select
        sSelected.RemoveAt(sSelected.IndexOf(sArr(0)))
        'force screen update
        DisplayLists()

        'force buttons to update
        If lstAvailableDB.SelectedIndex = -1 Or lstAvailableDB.Items.Count = 0 Then 'no selection or empty list
            'no selection
            cmdAvailable2Selected.Enabled = False
        End If
        If lstSelectedDB.SelectedIndex = -1 Or lstSelectedDB.Items.Count = 0 Then
            'no selection
            cmdSelected2Available.Enabled = False
        End If

        SetOkButton()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim I As Int16

        ' Only bare names go back to the main form, replacing its whole list, and the parameters
        ' are marked as changed.
        With frmMain.lstParamDB
            'Save the  list
            .Items.Clear()
            For I = 0 To sSelected.Count - 1
                .Items.Add(sSelected(I))   'just name
            Next
            ParamDirty = True
        End With


        Me.Close()

    End Sub

    Private Sub frmDatabases_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sTemp As String
        Dim sArr() As String
        Dim bHaveDBs As Boolean = False

        Me.Text = "Mascot Daemon: Select Databases"

        'Put up template help context
        HelpContext()

        'owner draw the available list
        lstAvailableDB.DrawMode = DrawMode.OwnerDrawFixed

        'Get selected dbs from main screen
        For Each j As Object In frmMain.lstParamDB.Items
            ' Filled before server.dat is read so that names already selected are kept out of the
            ' available lists.
            sSelected.Add(CStr(j))
        Next


        ' Read from server .dat files
        ' all search files allowed to be on search server

        Using sDbReader As New StreamReader(Path.Combine(myAppDataPath, "server.dat"))


            ' Each line in the [DB_type] section reads "name TYPE"; lines in any other section are
            ' ignored.
            Do Until sDbReader.EndOfStream

                sTemp = sDbReader.ReadLine

                'remove leading, trailing whitespaces
                sTemp = sTemp.Trim

                'test for new section
                If sTemp.Length > 0 AndAlso sTemp.Substring(0, 1) = "[" Then

                    Select Case sTemp
                        Case "[DB_type]"

                            bHaveDBs = True

                        Case Else
                            bHaveDBs = False
                    End Select
                Else
                    ' Blank lines and a bare pair of quotes carry no database.
                    If sTemp = "" Or sTemp = """""" Then Continue Do

                    If bHaveDBs = True Then
                        sArr = sTemp.Split(New Char() {" "c})
                        ' Types other than AA, NA and SL are skipped.
                        Select Case sArr(1)
                            Case "AA"  'amino acid
                                sAA.Add(sArr(0))
                                If sSelected.IndexOf(sArr(0)) = -1 Then
                                    sAaAvailable.Add(sArr(0))
                                End If
                            Case "NA"  'nucleic acid
                                sNA.Add(sArr(0))
                                If sSelected.IndexOf(sArr(0)) = -1 Then
                                    sNaAvailable.Add(sArr(0))
                                End If
                            Case "SL"   'spectral library

                                sSL.Add(sArr(0))
                                If sSelected.IndexOf(sArr(0)) = -1 Then
                                    sSlAvailable.Add(sArr(0))
                                End If

                        End Select
                    End If

                End If

            Loop

        End Using

        DisplayLists()

        'Work out if OK button should be enabled
        SetOkButton()

        Application.DoEvents()

    End Sub

    Private Sub HelpContext()
        'Provide online help on this screen      

        With frmMain
            'SetHelpNavigator and SetHelpKeyword

            .HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
            .HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Parameter_Editor_Tab.htm")

        End With
    End Sub

    Private Sub lstAvailableDB_DrawItem(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstAvailableDB.DrawItem
        'Changes font to italic for the database type headings
        ' Draws the background color of the ListBox control for each item  
        e.DrawBackground()
        ' Index is -1 when the list has no items; only the background is drawn then.
        If e.Index = -1 Then
            Exit Sub
        End If

        Dim oFont As Font = e.Font
        ' Headings are drawn italic; database names are indented, so they never match a heading's
        ' text.
        Select Case lstAvailableDB.Items(e.Index).ToString()
            Case "Amino acid (AA)"
                oFont = New Font(e.Font, FontStyle.Italic)
            Case "Nucleic acid (NA)"
                oFont = New Font(e.Font, FontStyle.Italic)
            Case "Spectral library (SL)"
                oFont = New Font(e.Font, FontStyle.Italic)
            Case Else
                oFont = New Font(e.Font, FontStyle.Regular)
        End Select

        ' Draw the specified font on the string represented by the item:
        e.Graphics.DrawString(lstAvailableDB.Items(e.Index).ToString(), oFont, System.Drawing.SystemBrushes.ControlText, e.Bounds, StringFormat.GenericDefault)
        oFont.Dispose()


    End Sub

    Private Sub lstAvailableDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAvailableDB.SelectedIndexChanged
        cmdAvailable2Selected.Enabled = Not (lstAvailableDB.SelectedIndex = -1)
        If lstAvailableDB.SelectedItem Is Nothing Then Exit Sub 'no selection
        ' Headings only label groups and must not be moved to the selected list.
        If lstAvailableDB.SelectedItem.ToString() = "Amino acid (AA)" Or _
           lstAvailableDB.SelectedItem.ToString() = "Nucleic acid (NA)" Or _
            lstAvailableDB.SelectedItem.ToString() = "Spectral library (SL)" Then
            'headings cannot be selected
            cmdAvailable2Selected.Enabled = False
        End If
    End Sub

    Private Sub lstSelectedDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelectedDB.SelectedIndexChanged
        cmdSelected2Available.Enabled = Not (lstSelectedDB.SelectedIndex = -1)
    End Sub

    Private Sub SetOkButton()
        'OK button

        'at least one must be selected
        cmdOK.Enabled = True
        If sSelected.Count = 0 Then
            cmdOK.Enabled = False
        End If

        'must be at lease 2.3 for multiple dbs
        If sSelected.Count > 1 Then
            ' One database is allowed on any server version; two or more need version 2.3 or
            ' later.
            If Not (AtLeastVersion(ServerVersion, "2.3")) Then
                cmdOK.Enabled = False
            End If
        End If

    End Sub

    Private Sub DisplayLists()
        'Display left and right list on screen        
        Dim I As Int16

        'Selected list
        lstSelectedDB.Items.Clear()

        If sSelected.Count > 0 Then  'something selected
            For I = 0 To sSelected.Count - 1
                ' The type tag comes from the full server lists, so a name no longer on the server
                ' shows as "(unknown type)"; for example, "foo" found in sAA shows as "foo (AA)".
                If sAA.IndexOf(sSelected(I)) <> -1 Then 'amino acid
                    lstSelectedDB.Items.Add(sSelected(I) & " (" & "AA" & ")")
                ElseIf sNA.IndexOf(sSelected(I)) <> -1 Then 'nucleic acid
                    lstSelectedDB.Items.Add(sSelected(I) & " (" & "NA" & ")")
                ElseIf sSL.IndexOf(sSelected(I)) <> -1 Then 'spectral library
                    lstSelectedDB.Items.Add(sSelected(I) & " (" & "SL" & ")")
                Else
                    lstSelectedDB.Items.Add(sSelected(I) & " (unknown type" & ")")
                End If
            Next I
        End If


        'Available databases, put headings into list
        lstAvailableDB.Items.Clear()
        ' Left unsorted so each heading stays directly above its own group; each group is sorted
        ' in place instead.
        lstAvailableDB.Sorted = False
        'sort
        If sAaAvailable.Count > 0 Then
            lstAvailableDB.Items.Add("Amino acid (AA)")
            sAaAvailable.Sort()
            For I = 0 To sAaAvailable.Count - 1
                lstAvailableDB.Items.Add("     " & sAaAvailable(I))
            Next
        End If
        If sNaAvailable.Count > 0 Then
            lstAvailableDB.Items.Add("Nucleic acid (NA)")
            sNaAvailable.Sort()
            For I = 0 To sNaAvailable.Count - 1
                lstAvailableDB.Items.Add("     " & sNaAvailable(I))
            Next
        End If
        If sSlAvailable.Count > 0 Then
            lstAvailableDB.Items.Add("Spectral library (SL)")
            sSlAvailable.Sort()
            For I = 0 To sSlAvailable.Count - 1
                lstAvailableDB.Items.Add("     " & sSlAvailable(I))
            Next
        End If

    End Sub

End Class
