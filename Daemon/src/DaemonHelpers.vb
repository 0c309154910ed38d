Option Strict Off
Option Explicit On

Imports System.IO
Imports MascotLib

Namespace Global.matrix_science.mascot_daemon

    ''' <summary>
    ''' Decides when the default parameter set is renewed: when it lacks a key that the current
    ''' default holds. The old set is kept as default_old.par in the parameters folder of the
    ''' application data path and removed, so that the caller writes a fresh default.
    ''' </summary>
    Public Class DaemonHelpers

        Private Shared ReadOnly sCurrentKeys() As String = {"DECOY", "TARGET_FDR_PERCENT"}

        Private Shared Function OldDefaultPath(ByVal sAppData As String) As String
            Return Path.Combine(sAppData, "parameters", "default_old.par")
        End Function

        Public Shared Function ShouldUpdateDefaultParFile(ByVal sPath As String, ByVal sAppData As String) As Boolean
            ' The caller's And calls this for a file not yet written too
            If Not File.Exists(sPath) Then Return False
            Dim keys = File.ReadAllLines(sPath).Select(Function(sLine) sLine.Split("="c)(0)).ToList()
            If sCurrentKeys.All(Function(k) keys.Contains(k)) Then Return False
            File.Copy(sPath, OldDefaultPath(sAppData), True)
            File.Delete(sPath)
            Return True
        End Function

        Public Shared Function ShouldUpdateDefaultDefaultRow(ByVal oTable As DaemonParamsTable, ByVal oRow As DaemonParamsRow, ByVal sAppData As String) As Boolean
            If sCurrentKeys.All(Function(k) oRow.FieldNames.Contains(k) AndAlso oRow.Field(k).Value IsNot Nothing) Then Return False
            Directory.CreateDirectory(Path.GetDirectoryName(OldDefaultPath(sAppData)))
            Using sw As New StreamWriter(OldDefaultPath(sAppData))
                For Each k As String In oRow.FieldNames
                    If oRow.Field(k).Value IsNot Nothing Then sw.WriteLine(k & "=" & CStr(oRow.Field(k).Value))
                Next
            End Using
            oTable.Delete(oRow)
            Return True
        End Function

    End Class

End Namespace
