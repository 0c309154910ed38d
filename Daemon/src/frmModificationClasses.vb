' Lets the user pick error tolerant modification classes by moving names between an available list
' box and a selected list box. On load, the selection is copied from frmMain, and every other key
' of frmMain.m_allModClasses becomes available. The private lists hold the state, and DisplayLists
' redraws both boxes from them after each move. OK writes the selection back to frmMain and sets
' ParamDirty, while Cancel simply discards the working lists.
Imports System.Windows

Friend Class frmModificationClasses
    ''' <summary>
    ''' Working copy of the chosen classes in the order they were chosen; it is copied to frmMain
    ''' only on OK.
    ''' </summary>
    Private sSelected As New List(Of String)
    Private sModClasses As New List(Of String)
    ''' <summary>
    ''' Classes not yet chosen, sorted alphabetically each time DisplayLists runs.
    ''' </summary>
    Private sModClassesAvailable As New List(Of String)


    Private Sub cmdAvailable2Selected_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAvailable2Selected.Click
        Dim sModClass As String

        If lstAvailableModClasses.Items.Count = 0 Then
            Exit Sub
        End If
        If lstAvailableModClasses.SelectedIndex = -1 Then
            Exit Sub
        End If
        sModClass = lstAvailableModClasses.SelectedItem.ToString
        ' Trimmed before the lookup, so spaces around the displayed item do not stop the match.
        sModClass = sModClass.Trim
        If sModClassesAvailable.IndexOf(sModClass) <> -1 Then
            sModClassesAvailable.RemoveAt(sModClassesAvailable.IndexOf(sModClass))
        End If
        sSelected.Add(sModClass)
        DisplayLists()
        ' DisplayLists has just cleared and refilled both boxes, leaving neither with a selection,
        ' so both move buttons end up disabled until an item is picked again.
        If lstAvailableModClasses.SelectedIndex = -1 Or lstAvailableModClasses.Items.Count = 0 Then
            cmdAvailable2Selected.Enabled = False
        End If
        If lstSelectedModClasses.SelectedIndex = -1 Or lstSelectedModClasses.Items.Count = 0 Then
            cmdSelected2Available.Enabled = False
        End If
        SetOkButton()


    End Sub

    Private Sub cmdSelected2Available_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelected2Available.Click
        Dim sModClass As String

        If lstSelectedModClasses.Items.Count = 0 Then
            Exit Sub
        End If
        If lstSelectedModClasses.SelectedIndex = -1 Then
            Exit Sub
        End If
        sModClass = lstSelectedModClasses.SelectedItem.ToString.Trim
        ' Appended unsorted; DisplayLists sorts the available list before showing it.
        sModClassesAvailable.Add(sModClass)
        sSelected.RemoveAt(sSelected.IndexOf(sModClass))
        DisplayLists()
        If lstAvailableModClasses.SelectedIndex = -1 Or lstAvailableModClasses.Items.Count = 0 Then
            cmdAvailable2Selected.Enabled = False
        End If
        If lstSelectedModClasses.SelectedIndex = -1 Or lstSelectedModClasses.Items.Count = 0 Then
            cmdSelected2Available.Enabled = False
        End If
        SetOkButton()

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim i As Short

        ' Cleared and refilled rather than replaced, so frmMain keeps the same collection object.
        frmMain.m_selectedETModClasses.Clear()

        For i = 0 To sSelected.Count - 1
            frmMain.m_selectedETModClasses.Add(sSelected(i))
        Next

        ' Hands frmMain's modification-classes button, its tooltip and the new selection to
        ' GUIHelper, so the tooltip reflects what was chosen.
        matrix_science.mascot_daemon.GUIHelper.SetETModClassesTooltip(frmMain.cmdParamETModClasses, frmMain.ToolTip1, frmMain.m_selectedETModClasses)

        ParamDirty = True
        Me.Close()
        Exit Sub

    End Sub

    Private Sub frmModificationClasses_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim bIsDecoy As Boolean = False
        Dim sClassNames() As String
        Dim i As Short

        Me.Text = "Mascot Daemon: Select Error tolerant modification classes"

        HelpContext()

        Dim sEachModClass As String

        ' Copied item by item, so moves made in this dialog leave frmMain untouched until OK.
        For Each sEachModClass In frmMain.m_selectedETModClasses
            sSelected.Add(sEachModClass)
        Next

        For Each sEachModClass In frmMain.m_allModClasses.Keys
            sModClasses.Add(sEachModClass)
            ' A class that is already selected is left out of the available list, so no name
            ' appears in both.
            If Not sSelected.Contains(sEachModClass) Then
                sModClassesAvailable.Add(sEachModClass)
            End If
        Next

        DisplayLists()

        SetOkButton()

        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub HelpContext()

        frmMain.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Reference/Parameter_Editor_Tab.htm")

    End Sub

    Private Sub lstAvailableClasses_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAvailableModClasses.SelectedIndexChanged
        ' A move button stays usable only while its own box has a selected item.
        cmdAvailable2Selected.Enabled = Not (lstAvailableModClasses.SelectedIndex = -1)

    End Sub

    Private Sub lstSelectedClasses_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstSelectedModClasses.SelectedIndexChanged
        cmdSelected2Available.Enabled = Not (lstSelectedModClasses.SelectedIndex = -1)
    End Sub

    ''' <summary>
    ''' OK needs at least one class selected. Two or more classes also need
    ''' AtLeastVersion(ServerVersion, "2.8.102") to hold, while a single class is accepted whatever
    ''' the server version is.
    ''' </summary>
    Private Sub SetOkButton()

        cmdOK.Enabled = True

        If sSelected.Count = 0 Then
            cmdOK.Enabled = False
        End If

        If sSelected.Count > 1 Then
            If Not AtLeastVersion(ServerVersion, "2.8.102") Then
                cmdOK.Enabled = False
            End If
        End If

    End Sub

    Private Sub DisplayLists()
        Dim i As Short

        lstSelectedModClasses.Items.Clear()
        If sSelected.Count > 0 Then
            For i = 0 To sSelected.Count - 1
                lstSelectedModClasses.Items.Add(sSelected(i))
            Next i
        End If
        lstAvailableModClasses.Items.Clear()
        ' The list itself is sorted rather than the box, so positions in the box match positions
        ' in sModClassesAvailable.
        lstAvailableModClasses.Sorted = False
        If sModClassesAvailable.Count > 0 Then
            sModClassesAvailable.Sort()
            For i = 0 To sModClassesAvailable.Count - 1
                lstAvailableModClasses.Items.Add(sModClassesAvailable(i))
            Next i
        End If

    End Sub
End Class
