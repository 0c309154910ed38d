Imports System.Globalization
Imports System.Text
Imports matrix_science.mascot_daemon

Partial Friend Class frmSampleMap
    Inherits System.Windows.Forms.Form

#Region "Quantitation summary rows"

    ' Per expression ratio, the median of all peptide ratios outside contaminant proteins, worked
    ' out once per result tree. Protein ratios are divided by it, as the protein view normalises.
    Private ratioNormalisation As Dictionary(Of String, Double)
    Private ratioNormalisationRoot As TreeNode

    ''' <summary>
    ''' Tab separated header: the protein columns, then per expression ratio and identifier the
    ''' ratio and intensity columns, repeated for unique peptides and Top-3 averages when set.
    ''' </summary>
    Private Function makeHeaderRow(ByVal sb As StringBuilder) As String
        sb.Append("prot_acc" & vbTab & "prot_hit_num" & vbTab & "prot_family_member" & vbTab & "prot_desc" & vbTab & "prot_score" & vbTab & "prot_mass" & vbTab & "prot_len")
        For Each sPrefix As String In If(bOutputUnique, {"", "unique "}, {""})
            For Each sRatio As String In expressionRatioList
                sb.Append(vbTab & sPrefix & "ratio " & sRatio)
            Next
            For Each sID As String In expressionIDList
                sb.Append(vbTab & sPrefix & "intensity " & sID)
            Next
        Next
        If bOutputAvergeIntensity Then
            For Each sPrefix As String In If(bOutputUnique, {"", "unique "}, {""})
                For Each sID As String In expressionIDList
                    sb.Append(vbTab & sPrefix & "top3 intensity " & sID)
                Next
            Next
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' One protein's line, in the order of makeHeaderRow. A protein ratio is the median of its
    ''' peptide ratios over the normalisation median; an intensity is the sum over its peptides.
    ''' </summary>
    Private Function makeRow(ByVal sb As StringBuilder, ByVal protAcc As String, ByVal root As TreeNode) As String
        If ratioNormalisationRoot IsNot root Then
            ratioNormalisationRoot = root
            ratioNormalisation = New Dictionary(Of String, Double)
            Dim peps As New List(Of String)
            For Each kv As KeyValuePair(Of String, List(Of String)) In Pep2Prot
                If kv.Value.Exists(Function(acc) Not IsContaminant(acc)) Then peps.Add(kv.Key)
            Next
            For Each sRatio As String In expressionRatioList
                Dim dMedian As Double? = Median(PeptideRatios(peps, sRatio, root))
                ratioNormalisation.Add(sRatio, If(dMedian.HasValue, dMedian.Value, 1))
            Next
        End If

        Dim info As Dictionary(Of String, String) = ProtInfo(protAcc)
        sb.Append(protAcc)
        For Each sField As String In {"prot_hit_num", "prot_family_member", "prot_desc", "prot_score", "prot_mass", "prot_len"}
            sb.Append(vbTab & info(sField))
        Next

        Dim proteinPeps As List(Of String) = If(Prot2Pep.ContainsKey(protAcc), Prot2Pep(protAcc), New List(Of String))
        Dim pepSets As New List(Of List(Of String)) From {proteinPeps}
        If bOutputUnique Then pepSets.Add(proteinPeps.FindAll(Function(p) Pep2Prot(p).Count = 1))
        For Each peps As List(Of String) In pepSets
            For Each sRatio As String In expressionRatioList
                Dim dMedian As Double? = Median(PeptideRatios(peps, sRatio, root))
                sb.Append(vbTab & FormatValue(If(dMedian.HasValue, dMedian / ratioNormalisation(sRatio), Nothing)))
            Next
            For Each sID As String In expressionIDList
                Dim dSum As Double? = Nothing
                For Each pep As String In peps
                    If root.Nodes(pep) Is Nothing Then Continue For
                    For Each psm As TreeNode In TopNIntensity.PsmNodes(root.Nodes(pep), expressionIDcomboList)
                        Dim v As Double
                        If LeafValue(psm, "int " & sID, v) Then dSum = If(dSum, 0) + v
                    Next
                Next
                sb.Append(vbTab & FormatValue(dSum))
            Next
        Next

        If bOutputAvergeIntensity Then
            For Each topN As TopNIntensity In {topNIntensity_, topNUniqueIntensity_}
                If topN Is Nothing OrElse (topN Is topNUniqueIntensity_ And Not bOutputUnique) Then Continue For
                For Each sID As String In expressionIDList
                    sb.Append(vbTab & FormatValue(topN.GetAverageIntensity(protAcc, sID, root)))
                Next
            Next
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Peptide ratios for an expression ratio such as "A / B*": every "rat A / B*" value of the
    ''' peptide matches, or, for a peptide without any, its summed "int A" over its summed "int B*".
    ''' </summary>
    Private Function PeptideRatios(ByVal peps As List(Of String), ByVal sRatio As String, ByVal root As TreeNode) As List(Of Double)
        Dim values As New List(Of Double)
        Dim sNum As String = "", sDen As String = ""
        If Not getNumAndDen("rat " & sRatio, sNum, sDen) Then Return values
        For Each pep As String In peps
            If root.Nodes(pep) Is Nothing Then Continue For
            Dim bFound As Boolean = False
            Dim dNum As Double = 0, dDen As Double = 0, v As Double
            For Each psm As TreeNode In TopNIntensity.PsmNodes(root.Nodes(pep), expressionIDcomboList)
                If LeafValue(psm, "rat " & sRatio, v) AndAlso v > 0 AndAlso Not Double.IsInfinity(v) Then
                    values.Add(v)
                    bFound = True
                End If
                If LeafValue(psm, "int " & sNum, v) Then dNum += v
                If LeafValue(psm, "int " & sDen, v) Then dDen += v
            Next
            If Not bFound AndAlso dNum > 0 AndAlso dDen > 0 Then values.Add(dNum / dDen)
        Next
        Return values
    End Function

    Private Shared Function LeafValue(ByVal psm As TreeNode, ByVal sName As String, ByRef v As Double) As Boolean
        Return psm.Nodes(sName) IsNot Nothing AndAlso Double.TryParse(psm.Nodes(sName).Text, v)
    End Function

    Private Shared Function Median(ByVal values As List(Of Double)) As Double?
        If values.Count = 0 Then Return Nothing
        values.Sort()
        Dim i As Integer = values.Count \ 2
        Return If(values.Count Mod 2 = 1, values(i), (values(i - 1) + values(i)) / 2)
    End Function

    Private Shared Function FormatValue(ByVal v As Double?) As String
        Return If(v.HasValue, v.Value.ToString("G6", CultureInfo.InvariantCulture), "")
    End Function

    ''' <summary>
    ''' True when the accession comes from the chosen contaminant database: "n::accession" is from
    ''' database n of DbList, a plain accession from database 1.
    ''' </summary>
    Private Function IsContaminant(ByVal protAcc As String) As Boolean
        If cboContaminantDB.SelectedIndex < 1 Then Return False
        Dim iDb As Integer = 1
        If protAcc.Contains("::") Then Integer.TryParse(Split(protAcc, "::")(0), iDb)
        Return DbList.ContainsKey(iDb) AndAlso DbList(iDb) = cboContaminantDB.SelectedItem.ToString
    End Function

#End Region

End Class
