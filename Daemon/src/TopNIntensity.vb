Imports System.Windows.Forms

Namespace Global.matrix_science.mascot_daemon

    ''' <summary>
    ''' Top-N (Average) intensity of a protein: the mean of its N most intense peptides, per
    ''' expression identifier, read from the quantitation result tree that frmSampleMap builds
    ''' (peptide &gt; expression identifiers &gt; fraction &gt; charge &gt; varMods &gt; "int &lt;ID&gt;").
    ''' </summary>
    Public Class TopNIntensity

        ''' <summary>
        ''' What counts as one peptide: unique_sequence keeps charge states and modifications
        ''' apart, unique_mr ignores differences in modifications, unique_mz also ignores charge.
        ''' </summary>
        Public Enum TopNSelection_e
            Unique_sequnce = 1
            Unique_mr = 2
            Unique_mz = 3
        End Enum

        Public Property ExpressionIDcomboList As List(Of String)
        Public Property ProteinToPeptides As Dictionary(Of String, List(Of String))
        Public Property PeptideToProteins As Dictionary(Of String, List(Of String))
        Public Property Selection As TopNSelection_e

        Private ReadOnly m_n As Integer
        Private ReadOnly m_uniqueOnly As Boolean

        ''' <param name="n">how many of the most intense peptides are averaged</param>
        ''' <param name="uniqueOnly">only peptides that match no other protein</param>
        Public Sub New(ByVal n As Integer, ByVal uniqueOnly As Boolean)
            m_n = n
            m_uniqueOnly = uniqueOnly
        End Sub

        ''' <summary>
        ''' The varMods nodes (one per peptide match) under a peptide node, for the given
        ''' expression identifier combinations.
        ''' </summary>
        Friend Shared Iterator Function PsmNodes(ByVal pepNode As TreeNode, ByVal combos As List(Of String)) As IEnumerable(Of TreeNode)
            For Each combo As String In combos
                If pepNode.Nodes(combo) Is Nothing Then Continue For
                For Each fraction As TreeNode In pepNode.Nodes(combo).Nodes
                    For Each charge As TreeNode In fraction.Nodes
                        For Each mods As TreeNode In charge.Nodes
                            Yield mods
                        Next
                    Next
                Next
            Next
        End Function

        ''' <summary>
        ''' Mean intensity of the protein's N most intense peptides for one expression identifier,
        ''' each peptide summed over its fractions and matches; Nothing when no peptide has one.
        ''' </summary>
        Public Function GetAverageIntensity(ByVal protAcc As String, ByVal expressionID As String, ByVal root As TreeNode) As Double?
            If Not ProteinToPeptides.ContainsKey(protAcc) Then Return Nothing
            Dim peptides As New Dictionary(Of String, Double)
            For Each pep As String In ProteinToPeptides(protAcc)
                If m_uniqueOnly AndAlso PeptideToProteins(pep).Count > 1 Then Continue For
                If root.Nodes(pep) Is Nothing Then Continue For
                For Each mods As TreeNode In PsmNodes(root.Nodes(pep), ExpressionIDcomboList)
                    Dim v As Double
                    If mods.Nodes("int " & expressionID) Is Nothing OrElse Not Double.TryParse(mods.Nodes("int " & expressionID).Text, v) Then Continue For
                    Dim sKey As String = pep
                    If Selection <> TopNSelection_e.Unique_mz Then sKey &= " " & mods.Parent.Name
                    If Selection = TopNSelection_e.Unique_sequnce Then sKey &= " " & mods.Name
                    If peptides.ContainsKey(sKey) Then peptides(sKey) += v Else peptides.Add(sKey, v)
                Next
            Next
            If peptides.Count = 0 Then Return Nothing
            Return peptides.Values.OrderByDescending(Function(x) x).Take(m_n).Average()
        End Function

    End Class

End Namespace
