Imports System.Threading
Imports System.Threading.Tasks

Namespace Global.matrix_science.mascot_daemon

    ''' <summary>
    ''' Progress reported by DistillerRunner: a message and, where known, the percentage done.
    ''' </summary>
    Public Class DistillerProgressEventArgs
        Inherits EventArgs
        Public Property ProgressMessage As String
        Public Property TotalPercentageCompleted As Integer?
    End Class

    ''' <summary>
    ''' Runs the replicate protocol steps in the processing application (MascotDistiller.exe) found in
    ''' the folder given to New. Its version is read from the executable; where it is missing, no
    ''' version is newer or the same, so the caller refuses the replicate protocol. The merge,
    ''' quantitate and summary steps have no command line known to this program: each reports that
    ''' through IsValid and LastErrorStr.
    ''' </summary>
    Public Class DistillerRunner
        Public Property MascotUsername As String
        Public Property MascotPassword As String
        Public Property WebUsername As String
        Public Property WebPassword As String
        Public Property IsValid As Boolean = True
        Public Property LastErrorStr As String = ""

        Private ReadOnly m_exe As String
        Private Event ProgressUpdated As EventHandler(Of DistillerProgressEventArgs)

        Public Sub New(ByVal distillerPath As String)
            If Not String.IsNullOrEmpty(distillerPath) Then m_exe = IO.Path.Combine(distillerPath, "MascotDistiller.exe")
        End Sub

        Public Sub AddProgressEventHandler(ByVal handler As EventHandler(Of DistillerProgressEventArgs))
            AddHandler ProgressUpdated, handler
        End Sub

        Public Function IsNewerThanOrTheSame(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer) As Boolean
            If m_exe Is Nothing OrElse Not IO.File.Exists(m_exe) Then Return False
            Dim fvi = FileVersionInfo.GetVersionInfo(m_exe)
            Return DistillerHelpers.IsDistillerVersionNewerOrTheSame(fvi.FileMajorPart & "." & fvi.FileMinorPart & "." & fvi.FileBuildPart & "." & fvi.FilePrivatePart, major, minor, build, revision)
        End Function

        Private Function NotAvailable(ByVal sStep As String) As Boolean
            RaiseEvent ProgressUpdated(Me, New DistillerProgressEventArgs With {.ProgressMessage = sStep})
            IsValid = False
            LastErrorStr = sStep & ": not available from Mascot Distiller in this version of Mascot Daemon"
            Return False
        End Function

        Public Function CreateReplicateMasterProjectFromDataTable(ByVal dt As DataTable, ByVal token As CancellationToken, ByVal quantDefinition As String) As Task(Of String)
            NotAvailable("Merging project files")
            Return Task.FromResult(Of String)(Nothing)
        End Function

        Public Function NeedsQuantifying(ByVal projectPath As String, ByVal token As CancellationToken) As Task(Of Boolean?)
            NotAvailable("Checking for quantitation results")
            Return Task.FromResult(Of Boolean?)(Nothing)
        End Function

        Public Function RunQuantitation(ByVal projectPath As String, ByVal token As CancellationToken, ByVal quantDefinition As String) As Task(Of Boolean?)
            NotAvailable("Running quantitation")
            Return Task.FromResult(Of Boolean?)(Nothing)
        End Function

        Public Function ExportQuantitationSummary(ByVal projectPath As String, ByVal outFile As String, ByVal dt As DataTable, ByVal token As CancellationToken) As Task(Of Boolean)
            Return Task.FromResult(NotAvailable("Writing quantitation summary"))
        End Function

    End Class

End Namespace
