' Runs Mascot Distiller in batch mode on a project file so that it writes the quantitation results
' to an XML file beside that project, and returns whether the export could be launched.
' Credentials from Utilities become command-line switches only when the matching Distiller flag
' allows them. The process is awaited, so the caller's UI stays live, and every failure is
' reported in a message box before False is returned.
Option Explicit On
Option Compare Binary

Imports MascotLib

Partial Class frmSampleMap
    Inherits System.Windows.Forms.Form

#Region "Distiller Quant Export"

    Private Async Function DistillerQuantExportAsync(ByVal rover_path As Object) As Task(Of Boolean)

        If Not (IO.File.Exists(rover_path)) Then
            MsgBox("Mascot Distiller project file not found: " & rover_path, vbOKOnly, "Mascot Daemon")
            Return False
        End If

        Dim args As String
        ' A password is passed only together with a username, and the check that a value is
        ' greater than "" skips empty values; for example, a username "u" with an empty password
        ' yields only " -username u".
        If (DistillerMascotSecurityOK And (Utilities.MascotUserName > "") And (Utilities.MascotPassword > "")) Then
            args = " -username " & Utilities.MascotUserName & " -password " & Utilities.MascotPassword
        ElseIf (DistillerMascotSecurityOK And (Utilities.MascotUserName > "")) Then
            args = " -username " & Utilities.MascotUserName
        Else
            args = ""
        End If

        If (DistillerWebAuthOK And (Utilities.WebUserName > "") And (Utilities.WebPassword > "")) Then
            args &= " -webServerUsername " & Utilities.WebUserName & " -webServerPassword " & Utilities.WebPassword
        ElseIf (DistillerWebAuthOK And (Utilities.WebUserName > "")) Then
            args &= " -webServerUsername " & Utilities.WebUserName
        End If

        Dim strProg As String = """" & IO.Path.Combine(myDistillerPath, "MascotDistiller.exe") & """"
        ' With rover_path C:\a.rov, results go to C:\a.rov.quant.xml, errors to
        ' C:\a.rov.export.err and the log to C:\a.rov.export.log, with the credential switches
        ' appended last.
        Dim strParam As String = """" & rover_path & """ -batch -quantout """ & rover_path & ".quant.xml""" &
                               " -e """ & rover_path & ".export.err"" -logfile """ & rover_path & ".export.log"" -loglevel 7" & args

        Dim startInfo = New System.Diagnostics.ProcessStartInfo(strProg)
        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        startInfo.UseShellExecute = False
        If Not String.IsNullOrEmpty(strParam) Then
            startInfo.Arguments = strParam
        End If

        Dim pr As Process = Nothing

        Try
            pr = Process.Start(startInfo)
            ' Passing Nothing as the token means this wait cannot be cancelled.
            Await Utilities.WaitForExitAsync(pr, Nothing)
            pr.Close()
        Catch ex As Exception
            MsgBox("Exception trying to export Distiller quantitation results: " & ex.Message, vbOKOnly, "Mascot Daemon")
            Return False
        End Try

        ' Process.Start returns Nothing when no new process was started.
        If pr Is Nothing Then
            MsgBox("Failed to export Distiller quantitation results. See " & rover_path & ".export.err for details.", vbOKOnly, "Mascot Daemon")
            Return False
        End If

        Return True

    End Function

#End Region

End Class
