Imports System.IO
Imports System.Windows.Forms

Namespace Global.matrix_science.mascot_daemon

    Public Class GUIHelper

        ''' <summary>
        ''' The value of one key of a task's parameter set, read the way frmSampleMap reads
        ''' QUANTITATION: from the .par file, or from the stored set with that label. Nothing when
        ''' the task, the set or the key is missing.
        ''' </summary>
        Private Shared Function GetTaskParameter(ByVal taskUid As Integer, ByVal sKey As String, ByVal conn As String, ByVal engine As Integer) As String
            Using mdc As New MascotDataAccess.MascotDBConnection(conn, engine)
                Dim task As MascotLib.DaemonTaskRow = New MascotLib.DaemonTaskTable(mdc).GetTask(taskUid)
                If task Is Nothing Then Return Nothing
                If MascotLib.g_bparametersFromFile Then
                    Dim sFile As String = MascotLib.GetLocalName(task.parameter_set)
                    If Not File.Exists(sFile) Then Return Nothing
                    For Each strLine As String In File.ReadAllLines(sFile)
                        Dim parts() As String = strLine.Split(New Char() {"="c}, 2)
                        If parts.Length = 2 AndAlso parts(0) = sKey Then Return parts(1)
                    Next
                Else
                    Dim drParams = New MascotLib.DaemonParamsTable(mdc).GetParameterSetWithLabel(task.parameter_set)
                    If drParams Is Nothing Then Return Nothing
                    For Each strFieldName As String In drParams.FieldNames
                        If strFieldName = sKey AndAlso drParams.Field(strFieldName).Value IsNot Nothing Then Return CStr(drParams.Field(strFieldName).Value)
                    Next
                End If
            End Using
            Return Nothing
        End Function

        Public Shared Function IsTaskPercolateSet(ByVal taskUid As String, ByVal conn As String, ByVal engine As Integer) As Boolean
            Return GetTaskParameter(CInt(taskUid), "PERCOLATE", conn, engine) = "1"
        End Function

        ''' <summary>
        ''' Field 11 of the task's import filter options, the quantitation range that the engine
        ''' hands to Distiller; "" when the task or the field is missing.
        ''' </summary>
        Public Shared Function GetTaskQuantRange(ByVal taskUid As Integer?, ByVal conn As String, ByVal engine As Integer) As String
            If Not taskUid.HasValue Then Return ""
            Using mdc As New MascotDataAccess.MascotDBConnection(conn, engine)
                Dim task As MascotLib.DaemonTaskRow = New MascotLib.DaemonTaskTable(mdc).GetTask(taskUid.Value)
                If task Is Nothing OrElse task.filter_options Is Nothing Then Return ""
                Dim options() As String = Split(task.filter_options, ",")
                If options.Length > 11 Then Return Trim(options(11))
            End Using
            Return ""
        End Function

        ' A dismissed message leaves an empty file "<key>.dismissed" in the application data folder.
        Private Shared Function DismissedFile(ByVal sKey As String, ByVal appDataPath As String) As String
            Return Path.Combine(appDataPath, sKey & ".dismissed")
        End Function

        Public Shared Function IsMessageDismissed(ByVal sKey As String, ByVal appDataPath As String) As Boolean
            Return File.Exists(DismissedFile(sKey, appDataPath))
        End Function

        Public Shared Sub RecordDoNoShowAgain(ByVal sKey As String, ByVal appDataPath As String)
            File.WriteAllText(DismissedFile(sKey, appDataPath), "")
        End Sub

        ''' <summary>
        ''' For a task node ("task_&lt;uid&gt;") or one of its result nodes ("result_&lt;n&gt;"):
        ''' the task's UID, parameter set and label, and the result numbers to keep (the result
        ''' node's, or those of the rows selected in the task's result list; none means all).
        ''' </summary>
        Public Shared Function TryGetTaskSampleMapDetailsForNode(ByVal node As TreeNode, ByVal lvw As ListView, ByVal conn As String, ByVal engine As Integer,
                                                                 ByRef taskUid As Integer?, ByRef paramSet As String, ByRef taskName As String,
                                                                 ByRef resultNumbers As List(Of Integer)) As Boolean
            If node Is Nothing Then Return False
            Dim taskNode As TreeNode = node
            If node.Name.StartsWith("result_") Then taskNode = node.Parent
            If taskNode Is Nothing OrElse Not taskNode.Name.StartsWith("task_") Then Return False
            Dim uid As Integer
            If Not Integer.TryParse(taskNode.Name.Substring(5), uid) Then Return False

            Using mdc As New MascotDataAccess.MascotDBConnection(conn, engine)
                Dim task As MascotLib.DaemonTaskRow = New MascotLib.DaemonTaskTable(mdc).GetTask(uid)
                If task Is Nothing Then Return False
                taskUid = uid
                paramSet = task.parameter_set
                taskName = task.task_label
                If node IsNot taskNode Then
                    resultNumbers.Add(CInt(node.Name.Substring(7)))
                ElseIf lvw.SelectedItems.Count > 0 Then
                    ' The task's result list shows each result's URL in column 7.
                    Dim results As New MascotLib.DaemonResultTable(mdc)
                    results.LoadResultsForTask(uid)
                    For Each li As ListViewItem In lvw.SelectedItems
                        For Each r As MascotLib.DaemonResultRow In results
                            If li.SubItems.Count > 7 AndAlso r.result_url = li.SubItems(7).Text Then resultNumbers.Add(r.result_number.Value)
                        Next
                    Next
                End If
            End Using
            Return True
        End Function

        ''' <summary>
        ''' ET_CLASSIFICATIONS holds the chosen error tolerant modification classes, comma
        ''' separated. A class not yet known is added to the list of all classes.
        ''' </summary>
        Public Shared Sub LoadSelectedETModsFromParameterSet(ByVal selected As List(Of String), ByVal allModClasses As SortedList(Of String, String), ByVal sValue As String)
            selected.Clear()
            For Each sClass As String In Split(sValue, ",")
                sClass = Trim(sClass)
                If sClass = "" OrElse selected.Contains(sClass) Then Continue For
                selected.Add(sClass)
                If Not allModClasses.ContainsKey(sClass) Then allModClasses.Add(sClass, sClass)
            Next
        End Sub

        Public Shared Sub SetETModClassesTooltip(ByVal button As Button, ByVal tip As ToolTip, ByVal selected As List(Of String))
            If selected.Count = 0 Then
                tip.SetToolTip(button, "All modification classes")
            Else
                tip.SetToolTip(button, "Selected classes: " & String.Join(", ", selected))
            End If
        End Sub

        ''' <summary>
        ''' ML_ADAPTER_PARAM lists the adapters in use, comma separated. Listed adapters are
        ''' enabled (and added if unknown); the others are disabled.
        ''' </summary>
        Public Shared Sub LoadMLAdapterSettingsFromParameterSet(ByVal adapters As List(Of MachineLearningAdapter), ByVal sValue As String)
            Dim names As New List(Of String)
            For Each sName As String In Split(sValue, ",")
                If Trim(sName) > "" Then names.Add(Trim(sName))
            Next
            For Each a As MachineLearningAdapter In adapters
                a.Enabled = names.Remove(a.Name)
            Next
            For Each sName As String In names
                adapters.Add(New MachineLearningAdapter With {.Name = sName, .Enabled = True})
            Next
        End Sub

        Public Shared Sub SetupMLAdapterOptions(ByVal panel As FlowLayoutPanel, ByVal adapters As List(Of MachineLearningAdapter))
            For Each a As MachineLearningAdapter In adapters
                Dim cb As New CheckBox With {.Text = a.Name, .Checked = a.Enabled, .Tag = a, .AutoSize = True}
                panel.Controls.Add(cb)
                panel.SetFlowBreak(cb, True)
            Next
        End Sub

        Public Shared Sub UpdateMLAdapterSettings(ByVal panel As FlowLayoutPanel)
            For Each c As Control In panel.Controls
                If TypeOf c.Tag Is MachineLearningAdapter Then DirectCast(c.Tag, MachineLearningAdapter).Enabled = DirectCast(c, CheckBox).Checked
            Next
        End Sub

        Public Shared Sub SetMLAdapterFeaturesTooltip(ByVal button As Button, ByVal tip As ToolTip, ByVal adapters As List(Of MachineLearningAdapter))
            Dim names As New List(Of String) From {"Mascot"}
            For Each a As MachineLearningAdapter In adapters
                If a.Enabled Then names.Add(a.Name)
            Next
            tip.SetToolTip(button, "Features: " & String.Join(", ", names))
        End Sub

    End Class

End Namespace
