Namespace Global.matrix_science.mascot_daemon

    Public Class DistillerHelpers

        ''' <summary>
        ''' True when a dotted version such as "2.8.100.114" is at least major.minor.build.revision.
        ''' Nothing or "" (no Distiller found) gives False; missing parts count as 0.
        ''' </summary>
        Public Shared Function IsDistillerVersionNewerOrTheSame(ByVal sVersion As String, ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer) As Boolean
            If String.IsNullOrEmpty(sVersion) Then Return False
            Dim want() As Integer = {major, minor, build, revision}
            Dim got() As String = sVersion.Trim.Split("."c)
            For i As Integer = 0 To 3
                Dim v As Integer = 0
                If i < got.Length Then Integer.TryParse(got(i), v)
                If v <> want(i) Then Return v > want(i)
            Next
            Return True
        End Function

    End Class

End Namespace
