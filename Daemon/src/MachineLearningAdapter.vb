Namespace Global.matrix_science.mascot_daemon

    ''' <summary>
    ''' A set of extra features offered to machine learning (Percolator) beside those Mascot
    ''' calculates; listed by name in the parameter set's ML_ADAPTER_PARAM and chosen in
    ''' FrmOptionsMachineLearning.
    ''' </summary>
    Public Class MachineLearningAdapter
        Public Property Name As String
        Public Property Enabled As Boolean
    End Class

End Namespace
