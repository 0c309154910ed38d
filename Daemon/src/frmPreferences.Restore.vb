' Restores a database from an XML backup. SelectBackupFile lets the user pick the file with the
' main form's open dialog. PopulateTables loads that file into a DataSet and checks that every
' backup table exists in the database. It then sends one literal INSERT per backup row, built to
' suit the configured engine, and IsNumericOrBooleanValue decides which values go in unquoted. The
' first failure shows a message box and returns False, and rows inserted before it are not removed
' here.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports MascotLib

Partial Friend Class frmPreferences
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns True only if every row of every restored table was inserted. With Option Strict Off,
    ''' command is late-bound, so it only needs CommandText and ExecuteNonQuery, but the adapters
    ''' below also need it to be the matching provider's command. When bEscapeBackslashes is set,
    ''' each backslash in text values is doubled.
    ''' </summary>
    Private Function PopulateTables(ByRef command As Object, ByVal bEscapeBackslashes As Boolean, ByVal sFileName As String) As Boolean

        Dim ds As DataSet = New DataSet("TaskDbDataSet")
        ' FileMode.Open throws if the file is missing, and nothing here catches that, so the
        ' exception reaches the caller.
        Using fs As New FileStream(sFileName, FileMode.Open)
            ds.ReadXml(fs)
        End Using
        Dim strTableNameInternal As String = ""

        ' Case-insensitive, so backup table names match the database's table names whatever their
        ' case.
        ' Each backup table is looked for in the database, as Mono's ODBC has no schema collections.
        Dim existingTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The where 1=2 probe matches no rows, so it succeeds exactly when the table exists.
        ' Failures are swallowed, which leaves the table out of the set.
        For Each dt As DataTable In ds.Tables
            Try
                command.CommandText = "SELECT * FROM " & dt.TableName & " where 1=2"
                command.ExecuteNonQuery()
                existingTables.Add(dt.TableName)
            Catch exp As Exception
            End Try
        Next

        For Each dt As DataTable In ds.Tables
            ' The version table is skipped before the existence check, so a database without it
            ' does not block the restore.
            If UCase(dt.TableName) = UCase("Mascot_Daemon_DB_ver") Then
                Continue For
            End If
            Dim oldDt As New DataTable
            ' The first missing table stops the whole restore, even though earlier tables have
            ' already been inserted.
            If Not existingTables.Contains(dt.TableName) Then
                MsgBox("Table not found: " & dt.TableName, vbOKOnly, "Mascot Daemon")
                Return False
            End If
            ' Fills oldDt with the target table's empty result, so it carries only the column list
            ' used to filter the insert below.
            If dt.TableName <> strTableNameInternal Then
                command.CommandText = "SELECT * FROM " & dt.TableName & " where 1=2"
                If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then
                    Dim da = New VistaDB.Provider.VistaDBDataAdapter(command)
                    Try
                        da.Fill(oldDt)
                    Catch exp As Exception
                        MsgBox(exp.Message, vbOKOnly, "Mascot Daemon")
                        Return False
                    End Try
                Else
                    Dim da = New OdbcDataAdapter(command)
                    Try
                        da.Fill(oldDt)
                    Catch exp As Exception
                        MsgBox(exp.Message, vbOKOnly, "Mascot Daemon")
                        Return False
                    End Try
                End If
                strTableNameInternal = dt.TableName
            End If

            For Each dr As DataRow In dt.Rows
                Dim sb As Text.StringBuilder = New Text.StringBuilder()
                sb.AppendFormat("insert into {0} (", dt.TableName)
                For Each dc As DataColumn In dt.Columns
                    ' Only columns in both the backup and the database are written. Backup-only
                    ' columns are dropped, and database-only columns are simply not named.
                    If oldDt.Columns.Contains(dc.ColumnName) Then
                        sb.AppendFormat("{0}, ", dc.ColumnName)
                    End If
                Next
                ' Drops the trailing comma and space left by the loop.
                sb.Remove(sb.Length - 2, 2)
                sb.Append(") values (")
                For Each dc As DataColumn In dt.Columns
                    If oldDt.Columns.Contains(dc.ColumnName) Then
                        Select Case dc.DataType.Name
                            Case "String", "Char"
                                ' DBNull and an empty string both convert to empty text, so either
                                ' one becomes '' rather than NULL.
                                If String.IsNullOrEmpty(dr(dc.Ordinal).ToString()) Then
                                    sb.Append("'', ")
                                Else
                                    Dim sTemp As Text.StringBuilder = New Text.StringBuilder(dr(dc.Ordinal).ToString())
                                    ' Quotes are doubled before backslashes are doubled, so
                                    ' O'Brien becomes 'O''Brien'.
                                    sTemp.Replace("'", "''")
                                    If bEscapeBackslashes Then
                                        sTemp.Replace("\", "\\")
                                    End If
                                    sTemp.Insert(0, "'")
                                    sTemp.Append("'")
                                    Dim myString = sTemp.ToString()
                                    ' 4002 is 4000 characters plus the two quotes. The quotes are
                                    ' stripped and the text is joined from to_nclob pieces of up to
                                    ' 4000 characters, never splitting a doubled quote; for example,
                                    ' 9000 characters gives pieces of 4000, 4000 and 1000.
                                    If Len(myString) > 4002 And iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.Oracle Then
                                        myString = Mid(myString, 2, Len(myString) - 2)
                                        Dim myStart As Integer = 1
                                        While myStart <= Len(myString)
                                            Dim myPiece As String = Mid(myString, myStart, 4000)
                                            ' An odd number of trailing quotes means the cut fell
                                            ' inside a doubled pair. For a piece ending in a
                                            ' single quote, that quote is dropped and starts the
                                            ' next piece, while two trailing quotes are kept.
                                            If (Len(myPiece) - Len(myPiece.TrimEnd("'"c))) Mod 2 = 1 Then
                                                myPiece = Mid(myPiece, 1, Len(myPiece) - 1)
                                            End If
                                            sb.AppendFormat("to_nclob('{0}') || ", myPiece)
                                            myStart += Len(myPiece)
                                        End While
                                        ' Removes the final " || " left after the last piece.
                                        sb.Remove(sb.Length - 4, 4)
                                        sb.Append(", ")
                                    ElseIf (iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.SQLserver Or iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.Oracle) Then
                                        ' The N prefix makes the literal a national (Unicode)
                                        ' string on SQL Server and Oracle.
                                        sb.AppendFormat("N{0}, ", myString)
                                    Else
                                        sb.AppendFormat("{0}, ", myString)
                                    End If
                                End If
                            Case "DateTime"
                                If String.IsNullOrEmpty(dr(dc.Ordinal).ToString()) Then
                                    sb.Append("NULL, ")
                                Else
                                    ' CDate parses the value's text in the current culture, while
                                    ' the output uses a fixed invariant format. Oracle then wraps
                                    ' it in TO_DATE with the matching mask.
                                    Dim strTmp = String.Format("'{0}'", CDate(dr(dc.Ordinal).ToString()).ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                                    If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.Oracle Then
                                        strTmp = "TO_DATE(" & strTmp & ", 'YYYY/MM/DD HH24:MI:SS')"
                                    End If
                                    sb.AppendFormat("{0}, ", strTmp)
                                End If
                            Case Else
                                ' An empty or DBNull value becomes SQL NULL for dates and for
                                ' every other non-text type.
                                If String.IsNullOrEmpty(dr(dc.Ordinal).ToString()) Then
                                    sb.Append("NULL, ")
                                ElseIf IsNumericOrBooleanValue(dr(dc.Ordinal)) Then
                                    ' Numbers go in unquoted as invariant-culture text; booleans go in as 1 or 0.
                                    If TypeOf dr(dc.Ordinal) Is Boolean Then
                                        sb.Append(If(CBool(dr(dc.Ordinal)), "1, ", "0, "))
                                    Else
                                        ' The invariant culture keeps a period as the decimal
                                        ' separator, so 1.5 is written as 1.5 and not 1,5.
                                        sb.AppendFormat("{0}, ", Convert.ToString(dr(dc.Ordinal), System.Globalization.CultureInfo.InvariantCulture))
                                    End If
                                Else
                                    ' Any other type is quoted with its quotes doubled, and
                                    ' backslashes are left as they are.
                                    sb.AppendFormat("'{0}', ", dr(dc.Ordinal).ToString().Replace("'", "''"))
                                End If
                        End Select
                    End If
                Next
                sb.Remove(sb.Length - 2, 2)
                sb.Append(")")
                Try
                    command.CommandText = sb.ToString()
                    command.ExecuteNonQuery()
                Catch exp As Exception
                    ' The message includes the failing SQL so the bad row can be seen. Rows
                    ' inserted before it are not undone here.
                    MsgBox(exp.Message & vbNewLine & vbNewLine & sb.ToString(), vbOKOnly, "Mascot Daemon")
                    Return False
                End Try
            Next
        Next

        Return True

    End Function

    Private Shared Function IsNumericOrBooleanValue(ByVal value As Object) As Boolean
        ' value must not be Nothing, since GetType is called on it. DBNull has its own TypeCode
        ' and so returns False.
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                 TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal, TypeCode.Boolean
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns the chosen path, or "" if the dialog is cancelled. The dialog belongs to the main
    ''' form, so its title, filter and folder are set again on every call.
    ''' </summary>
    Private Function SelectBackupFile() As String
        frmMain.dlgFileOpen.Title = "Browse for Backup file"
        frmMain.dlgFileOpen.Filter = "(*.xml)|*.xml"
        frmMain.dlgFileOpen.FileName = ""
        ' CheckFileExists means the returned path existed when it was chosen, though
        ' PopulateTables still opens it without a check.
        frmMain.dlgFileOpen.CheckFileExists = True
        frmMain.dlgFileOpen.CheckPathExists = True
        frmMain.dlgFileOpen.InitialDirectory = myAppDataPath
        If (frmMain.dlgFileOpen.ShowDialog() = DialogResult.OK) Then
            Return frmMain.dlgFileOpen.FileName
        End If
        Return ""

    End Function

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub

End Class
