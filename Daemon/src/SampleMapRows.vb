Namespace Global.matrix_science.mascot_daemon

    ''' <summary>
    ''' One search result offered for a new sample map: frmMain copies it from a DaemonResultRow
    ''' and frmSampleMap turns it into a grid row.
    ''' </summary>
    Public Class SampleMapRows
        Public Property task_UID As Integer?
        Public Property task_name As String
        Public Property parameter_set As String
        Public Property rover_path As String
        Public Property raw_file_path As String
        Public Property raw_file_name As String
        Public Property result_url As String
        Public Property submitted As Date?
        Public Property seq_database As String
    End Class

End Namespace
