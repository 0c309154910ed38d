' Validates the sample map grid before quantitation and parses a search-result export into shared
' lookup tables. validateMap checks each included row's fraction number, result URL, Distiller
' project and expression identifiers, and fills the shared lists of identifiers, identifier sets
' and ratio labels. It also clears the database, protein and peptide maps, which
' ParseCombinedResults then refills from a CSV export, linking peptides and proteins in both
' directions. ConfigureHttp builds the shared HttpClient from the stored credential and proxy
' settings. The remaining helpers parse ratio labels, database lists and header rows, and
' UpdateProgress refreshes the progress form and reports cancellation.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports MascotLib
Imports System.Text.RegularExpressions

Partial Class frmSampleMap
    Inherits System.Windows.Forms.Form

#Region " Check Sample Map for validity "
    ''' <summary>
    ''' Returns False at the first problem found, after showing a message box, so later rows are not
    ''' checked; True means every included row passed and the shared lists are complete.
    ''' </summary>
    Private Function validateMap() As Boolean

        ' clear any remnants from any previous validation
        expCols.Clear()
        ' expressionIDcomboList gets one sorted, space-joined set of identifiers per distinct row;
        ' expressionIDList gets each distinct identifier in first-seen order; expressionRatioList
        ' gets "num / ref" labels.
        expressionIDcomboList.Clear()
        expressionIDList.Clear()
        expressionRatioList.Clear()

        ' Emptied here so the parse that follows validation starts without entries left from an
        ' earlier run.
        DbList.Clear()
        ProtInfo.Clear()
        Pep2Prot.Clear()
        Prot2Pep.Clear()

        ' Rows are read by column name and index, so a duplicate header text rejects the map
        ' before any row is examined.
        If HeaderTextIsUnique() = False Then
            MsgBox("Column headers must be unique.", MsgBoxStyle.OkOnly, "Mascot Daemon")
            Return False
        End If

        ' identify the expression ID columns
        For Each searchCol As DataGridViewColumn In searchDGV.Columns()
            ' Several columns can share the Name "expression" while their header texts differ, so
            ' their indexes are kept and their cells are later read by position.
            If searchCol.Name = "expression" Then
                expCols.Add(searchCol.Index)
            End If
        Next searchCol

        ' Both lists hold a key plus a sentinel: a fractioned row adds "key Fr#n" and "key Fr#-1",
        ' and an unfractioned row adds "key" and "key Fr#0". For example, rows "A B" with fraction
        ' 1 then "A B" with no fraction: the second finds "A B Fr#-1" and reports missing fraction
        ' numbers.
        Dim expComboPlusFraction = New List(Of String)()
        Dim expPlusFraction = New List(Of String)()

        For Each sampleRow As DataGridViewRow In searchDGV.Rows

            ' Only rows ticked in Include are checked; the Else branch skips the expression checks
            ' as well.
            If CBool(sampleRow.Cells("Include").Value) = True Then
                ' Val reads leading numeric characters, so "2.5" gives 2.5 against an integer 2
                ' and is rejected, "0" or "abc" give 0 and are rejected, and "3abc" passes as 3.
                If sampleRow.Cells("Fraction").Value > "" Then
                    Dim validateFraction As Double = Val(sampleRow.Cells("Fraction").Value)
                    Dim validateIntFraction As Integer = Val(sampleRow.Cells("Fraction").Value)
                    If (validateIntFraction < 1) Or (validateFraction <> validateIntFraction) Then
                        MsgBox("Fraction numbers must be positive integers.", MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    End If
                End If

                ' make sure result_url contains the currently configured Mascot Server URL
                If Not sampleRow.Cells("result_url").Value.ToString.Contains(MascotServerUrl) Then
                    MsgBox("Search results must be on the Mascot Server specified in Daemon Preferences," &
                           vbCrLf & "(found " & sampleRow.Cells("result_url").Value & ")",
                           MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Return False
                End If

                ' Average and precursor protocols need a Distiller project path that exists on
                ' disk for each included row; an empty path is rejected as well.
                If LCase(Protocol) = "average" Or LCase(Protocol) = "precursor" Then
                    If sampleRow.Cells("rover_path").Value > "" Then
                        If Not File.Exists(sampleRow.Cells("rover_path").Value.ToString()) Then
                            MsgBox("Distiller project file for " & sampleRow.Cells("Raw file name").Value & " cannot be found." &
                                   vbCrLf & "(" & sampleRow.Cells("rover_path").Value & ")", MsgBoxStyle.OkOnly, "Mascot Daemon")
                            Return False
                        End If
                    Else
                        MsgBox("Average or Precursor protocols must use Mascot Distiller for quantitation" & vbCrLf &
                               "No Distiller project for " & sampleRow.Cells("Raw file name").Value,
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    End If
                End If

            Else
                Continue For
            End If

            ' require a sample label in each of the several expression columns
            Dim expList As New List(Of String)
            For Each expID As Integer In expCols
                If sampleRow.Cells(expID).Value = "" Then
                    MsgBox("Expression columns must contain an identifier in every selected row", MsgBoxStyle.OkOnly, "Mascot Daemon")
                    Return False
                End If
                expList.Add(CStr(sampleRow.Cells(expID).Value))
            Next expID
            expList.Sort()
            Dim expComboID As String = Join(expList.ToArray, " ")
            ' create a list of ID combinations from each row
            If Not expressionIDcomboList.Contains(expComboID) Then
                expressionIDcomboList.Add(expComboID)
            End If

            ' creating a list of unique ID + Fraction combinations
            If expCols.Count > 1 Then
                If sampleRow.Cells("Fraction").Value > "" Then
                    If expComboPlusFraction.Contains(CStr(expComboID & " Fr#" & sampleRow.Cells("Fraction").Value)) Then
                        MsgBox("Set of expression identifiers and fraction number must be unique (duplicate value for " & expComboID & ")",
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    ElseIf expComboPlusFraction.Contains(expComboID & " Fr#0") Then
                        MsgBox("Missing fraction number(s) for " & expComboID, MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    Else
                        expComboPlusFraction.Add(CStr(expComboID & " Fr#" & sampleRow.Cells("Fraction").Value))
                        expComboPlusFraction.Add(expComboID & " Fr#-1")
                    End If
                Else
                    If expComboPlusFraction.Contains(expComboID) Then
                        MsgBox("Set of expression identifiers must be unique (duplicate value for " & expComboID & ")",
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    ElseIf expComboPlusFraction.Contains(expComboID & " Fr#-1") Then
                        MsgBox("Missing fraction number(s) for " & expComboID, MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    Else
                        expComboPlusFraction.Add(expComboID)
                        expComboPlusFraction.Add(expComboID & " Fr#0")
                    End If
                End If
            End If

            ' check for uniqueness and missing fraction numbers
            Dim ReferenceExpressionID As String = ""
            ' For precursor and reporter protocols, an identifier containing "*" marks the row's
            ' reference and the others are collected as numerators.
            Dim ReferencedExpressionIDList As New List(Of String)
            For Each expID As Integer In expCols
                ' Same sentinel scheme as the set check, applied to each identifier alone, so one
                ' identifier cannot appear in two rows unless those rows carry different fraction
                ' numbers.
                If sampleRow.Cells("Fraction").Value > "" Then
                    ' with multiple fractions in column, combination of expID and fraction#
                    ' must be unique
                    If expPlusFraction.Contains(CStr(sampleRow.Cells(expID).Value & " Fr#" & sampleRow.Cells("Fraction").Value)) Then
                        MsgBox("Combination of expression identifier and fraction number must be unique (duplicate value for " & sampleRow.Cells(expID).Value & ")",
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    ElseIf expPlusFraction.Contains(CStr(sampleRow.Cells(expID).Value & " Fr#0")) Then
                        MsgBox("Missing fraction number(s) for " & sampleRow.Cells(expID).Value,
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    Else
                        expPlusFraction.Add(CStr(sampleRow.Cells(expID).Value & " Fr#" & sampleRow.Cells("Fraction").Value))
                        expPlusFraction.Add(CStr(sampleRow.Cells(expID).Value & " Fr#-1"))
                    End If
                Else
                    ' single fraction column
                    ' values of expression identifiers must be unique
                    If expPlusFraction.Contains(CStr(sampleRow.Cells(expID).Value)) Then
                        MsgBox("Expression identifiers must be unique (duplicate value for " & sampleRow.Cells(expID).Value & ")",
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    ElseIf expPlusFraction.Contains(CStr(sampleRow.Cells(expID).Value & " Fr#-1")) Then
                        MsgBox("Missing fraction number(s) for " & sampleRow.Cells(expID).Value,
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    Else
                        expPlusFraction.Add(CStr(sampleRow.Cells(expID).Value))
                        expPlusFraction.Add(CStr(sampleRow.Cells(expID).Value & " Fr#0"))
                    End If
                End If

                If Not expressionIDList.Contains(CStr(sampleRow.Cells(expID).Value)) Then
                    expressionIDList.Add(CStr(sampleRow.Cells(expID).Value))
                End If

                ' should only be between precursor or reporter quant components
                If LCase(Protocol) = "precursor" Or LCase(Protocol) = "reporter" Then
                    ' Only one starred identifier is allowed per row; the reference keeps its
                    ' asterisk in the stored value and in the ratio label.
                    If sampleRow.Cells(expID).Value.ToString.Contains("*") Then
                        If ReferenceExpressionID > "" Then
                            MsgBox("A row can only contain a single expression identifier marked as reference by an asterisk",
                                   MsgBoxStyle.OkOnly, "Mascot Daemon")
                            Return False
                        Else
                            ReferenceExpressionID = CStr(sampleRow.Cells(expID).Value)
                        End If
                    Else
                        ReferencedExpressionIDList.Add(CStr(sampleRow.Cells(expID).Value))
                    End If
                End If

            Next expID

            ' list of ratios
            If LCase(Protocol) = "precursor" Or LCase(Protocol) = "reporter" Then
                ' Example: a row with "A*", "B", "C" adds "B / A*" and "C / A*"; a row with no
                ' starred identifier adds no ratios.
                If ReferenceExpressionID > "" Then
                    For Each otherExpressionID As String In ReferencedExpressionIDList
                        Dim expressionRatio As String = otherExpressionID & " / " & ReferenceExpressionID
                        If Not expressionRatioList.Contains(expressionRatio) Then
                            expressionRatioList.Add(expressionRatio)
                        End If
                    Next otherExpressionID
                End If
            End If

        Next sampleRow

        ' if multiple fractions, make sure groups are unique
        If expCols.Count > 1 Then
            For Each sKey As String In expressionIDList
                Dim iCount As Integer = 0
                For Each expressionCombo As String In expressionIDcomboList
                    If expressionCombo.Contains(" " & sKey & " ") _
                    Or expressionCombo.StartsWith(sKey & " ") _
                    Or expressionCombo.EndsWith(" " & sKey) Then
                        iCount += 1
                    End If
                    If iCount > 1 Then
                        MsgBox("Sets of expression identifiers must be unique (duplicate value for " & sKey & " in " & expressionCombo & ")",
                               MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    End If
                Next expressionCombo
            Next sKey
        End If

        ' For the average protocol the reference is chosen over the whole identifier list rather
        ' than per row, and LfqRef stays empty for other protocols.
        LfqRef = ""
        If LCase(Protocol) = "average" Then

            'Check that only one group has an asterisk
            For Each sKey As String In expressionIDList 'groups
                If sKey.Contains("*") Then
                    If LfqRef = "" Then
                        LfqRef = sKey
                    Else
                        MsgBox("Only one expression identifier can be marked by * to show it is the reference sample for ratios.",
                           MsgBoxStyle.OkOnly, "Mascot Daemon")
                        Return False
                    End If
                End If
            Next sKey

            ' Example: identifiers "A*", "B", "C" add "B / A*" and "C / A*"; with no starred
            ' identifier no ratios are added.
            If LfqRef > "" Then
                For Each otherExpressionID As String In expressionIDList
                    If Not otherExpressionID = LfqRef Then
                        Dim LfqRatio As String = otherExpressionID & " / " & LfqRef
                        If Not expressionRatioList.Contains(LfqRatio) Then
                            expressionRatioList.Add(LfqRatio)
                        End If
                    End If
                Next otherExpressionID
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Uses the default string equality of List.Contains, so headers differing only in case count
    ''' as distinct.
    ''' </summary>
    Private Function HeaderTextIsUnique() As Boolean
        Dim headers = New List(Of String)()
        For Each searchCol As DataGridViewColumn In searchDGV.Columns()
            If headers.Contains(searchCol.HeaderText) Then Return False
            headers.Add(searchCol.HeaderText)
        Next searchCol
        Return True
    End Function

    ''' <summary>
    ''' Builds a new handler on every call and replaces MyHttpClient, so the credential and proxy
    ''' settings read here take effect only when this runs again.
    ''' </summary>
    Private Function ConfigureHttp() As Boolean
        ' Use the new .NET HttpClient
        Dim HTTPHandler As New HttpClientHandler

        ' Turn off auto-redirect
        ' This is important otherwise we break the 302/"Object Moved" behaviour in bin/nph-wincgi.exe
        ' As per a comment in the HttpWebRequest.AllowAutoRedirect documentation
        HTTPHandler.AllowAutoRedirect = False
        ' Turn off auto-decompression
        HTTPHandler.AutomaticDecompression = DecompressionMethods.None

        ' Lets the handler pick a client certificate automatically when the server asks for one.
        HTTPHandler.ClientCertificateOptions = ClientCertificateOption.Automatic
        Dim AccCreds As CredentialCache

        '#Setting the User Credencials if Needed
        If Not String.IsNullOrEmpty(Utilities.WebUserName) Or Not String.IsNullOrEmpty(Utilities.WebPassword) Then
            Dim WebUserName As String = ""
            If Not String.IsNullOrEmpty(Utilities.WebUserName) Then
                WebUserName = Utilities.WebUserName
            End If
            Dim WebPassword As String = ""
            If Not String.IsNullOrEmpty(Utilities.WebPassword) Then
                WebPassword = Utilities.WebPassword
            End If

            '//Supply username of basic authenication to logon to Mascot site
            AccCreds = New CredentialCache()
            Dim uri = New Uri(MascotServerUrl)
            ' Credentials are keyed to the scheme, host and port of MascotServerUrl, so every path
            ' on that server uses them; the same credential is registered for five authentication
            ' schemes.
            Dim baseUri = New Uri(uri.GetLeftPart(UriPartial.Authority))
            Dim myWebLogOn = New NetworkCredential(WebUserName, WebPassword)
            AccCreds.Add(baseUri, "Basic", myWebLogOn)
            AccCreds.Add(baseUri, "NTLM", myWebLogOn)
            AccCreds.Add(baseUri, "Digest", myWebLogOn)
            AccCreds.Add(baseUri, "Negotiate", myWebLogOn)
            AccCreds.Add(baseUri, "Kerberos", myWebLogOn)

            ' Can NOT specify both UseDefaultCredentials = True and Credential
            HTTPHandler.Credentials = AccCreds

        End If

        '''' InetAccessType
        '''' 0 (default) = IEProxy
        '''' 1 = Direct
        '''' 2 = Specify proxy

        Select Case Utilities.InetAccessType
            ' Any value other than 0, 1 or 2 leaves UseProxy at the handler default.
            Case 0
                ' Classic behaviour - use the IE proxy.
                HTTPHandler.UseProxy = True
            Case 1
                ' No Proxy
                HTTPHandler.UseProxy = False
            Case 2
                ' Use a proxy.
                ' If sInetProxy is provided, use it.
                HTTPHandler.UseProxy = True
                ' An explicit proxy is set only when the setting is non-empty and longer than
                ' seven characters; otherwise the handler keeps its default proxy while UseProxy
                ' stays True.
                If Not String.IsNullOrEmpty(Utilities.InetProxy) AndAlso Utilities.InetProxy.Length > 7 Then
                    Dim Proxy As Uri = New Uri(Utilities.InetProxy)
                    HTTPHandler.Proxy = New WebProxy(Proxy)

                    ' As with the server login, a proxy credential is built if either part is
                    ' present, with the missing part left empty.
                    If Not String.IsNullOrEmpty(Utilities.ProxyUserName) Or Not String.IsNullOrEmpty(Utilities.ProxyPassword) Then
                        Dim ProxyUserName As String = ""
                        If Not String.IsNullOrEmpty(Utilities.ProxyUserName) Then
                            ProxyUserName = Utilities.ProxyUserName
                        End If
                        Dim ProxyPassword As String = ""
                        If Not String.IsNullOrEmpty(Utilities.ProxyPassword) Then
                            ProxyPassword = Utilities.ProxyPassword
                        End If
                        Dim myProxyLogOn = New NetworkCredential(ProxyUserName, ProxyPassword)
                        HTTPHandler.Proxy.Credentials = myProxyLogOn
                    End If
                End If
        End Select

        ' Initialize a new instance of the HttpClient class.
        MyHttpClient = New HttpClient(HTTPHandler)


    End Function

    ''' <summary>
    ''' Example: "rat A / B*" sets sNum "A" and Sden "B*". The pattern is unanchored and \S+ stops
    ''' at spaces. On no match or an exception the ByRef arguments are left unchanged and False is
    ''' returned.
    ''' </summary>
    Private Function getNumAndDen(ByVal strTemp As String,
                                  ByRef sNum As String,
                                  ByRef Sden As String) As Boolean

        Dim pattern As String = "rat (?<num>\S+) / (?<den>\S+)"

        ' Create
        Try
            Dim r As New System.Text.RegularExpressions.Regex(
                pattern,
                RegexOptions.None)

            Dim m As Match = r.Match(strTemp)

            If m.Success Then
                sNum = m.Groups("num").Value
                Sden = m.Groups("den").Value
                Return True
            End If

        Catch ex As Exception

        End Try


        Return False
    End Function

    ''' <summary>
    ''' A value without "::" becomes a single entry under key 1. Otherwise "1::dbA 2::dbB" gives {1:
    ''' dbA, 2: dbB}; a repeated number makes Add throw, the message is shown and entries added
    ''' before it remain.
    ''' </summary>
    Private Sub getDbList(ByVal strTemp As String,
                          ByRef DbList As Dictionary(Of Integer, String))

        If Not strTemp.Contains("::") Then
            DbList.Add(1, strTemp)
            Exit Sub
        End If

        Dim pattern As String = "(?<num>\d+)::(?<name>\S+)"

        ' Create
        Try
            Dim r As New System.Text.RegularExpressions.Regex(
                pattern,
                RegexOptions.None)

            For Each m As Match In r.Matches(strTemp)
                Dim dbnum As Integer = CInt(m.Groups("num").Value)
                Dim dbname As String = m.Groups("name").Value
                DbList.Add(dbnum, dbname)
            Next

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Mascot Daemon")
        End Try

    End Sub

    ''' <summary>
    ''' Maps each header name to its zero-based field index, so rows can be read by column name; a
    ''' repeated header name makes Add throw.
    ''' </summary>
    Private Sub getColList(ByRef splitWords() As String,
                           ByRef ColList As Dictionary(Of String, Integer))

        For i As Integer = 0 To (splitWords.Length - 1)
            ColList.Add(splitWords(i), i)
        Next i

    End Sub

    ''' <summary>
    ''' DoEvents pumps pending window messages so the label repaints and a cancel click can set
    ''' cancelRequest; a False result tells the caller to stop and the progress form is already
    ''' closed.
    ''' </summary>
    Private Function UpdateProgress(ByVal sMessage As String) As Boolean
        m_frmProgress.lblSampleMapProgress.Text = sMessage
        Application.DoEvents()

        If m_frmProgress.cancelRequest Then
            m_frmProgress.Close()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills DbList, ProtInfo, Pep2Prot and Prot2Pep, which validateMap empties, so calling it
    ''' after validation avoids duplicate-key errors on Add.
    ''' </summary>
    Private Function ParseCombinedResults(ByVal export_path As String) As Boolean
        ' parse search results to normalise in the same way as Mascot Server protein view

        Dim bGetDbList As Boolean = False
        Dim ColList As New Dictionary(Of String, Integer)


        ' read in the combined results file created through an export from search results
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(export_path)

            Try
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(",")
                MyReader.HasFieldsEnclosedInQuotes = True
                MyReader.TrimWhiteSpace = True
                Dim currentLine As String()

                ' Loop through the header lines of the file.
                While Not MyReader.EndOfData

                    currentLine = MyReader.ReadFields()

                    ' Only the first database line is used; the header loop ends at the
                    ' prot_hit_num row, so any lines after it are treated as data.
                    If LCase(currentLine(0)) = "database" And Not bGetDbList Then
                        getDbList(currentLine(1), DbList)
                        bGetDbList = True

                    ElseIf LCase(currentLine(0)) = "prot_hit_num" Then
                        ' build column id dictionary for this query
                        getColList(currentLine, ColList)
                        ' If no prot_hit_num row exists the first loop reads to the end of the
                        ' file, the data loop never runs and True is returned with no proteins.
                        Exit While
                    End If
                End While

                ' now process the data
                While Not MyReader.EndOfData

                    currentLine = MyReader.ReadFields

                    ' Rows for which ReadFields returns no array are skipped.
                    If IsArray(currentLine) Then

                        Dim GenericSequence As Object
                        ' ProtInfo keeps the details from the first row seen for each accession;
                        ' later rows for that protein only add peptides. A missing column name
                        ' throws KeyNotFoundException, which is caught below.
                        If Not ProtInfo.ContainsKey(currentLine(ColList("prot_acc"))) Then
                            Dim ProtLine As New Dictionary(Of String, String)
                            ProtLine.Add("prot_hit_num", currentLine(ColList("prot_hit_num")))
                            ProtLine.Add("prot_family_member", currentLine(ColList("prot_family_member")))
                            ProtLine.Add("prot_desc", currentLine(ColList("prot_desc")))
                            ProtLine.Add("prot_score", currentLine(ColList("prot_score")))
                            ProtLine.Add("prot_mass", currentLine(ColList("prot_mass")))
                            ProtLine.Add("prot_len", currentLine(ColList("prot_len")))
                            ProtInfo.Add(currentLine(ColList("prot_acc")), ProtLine)
                        End If

                        GenericSequence = currentLine(ColList("pep_seq"))

                        GenericSequence = System.Text.RegularExpressions.Regex.Replace(CStr(GenericSequence), "[IL]", "i")

                        ' Pep2Prot and Prot2Pep mirror each other, and their lists never hold the
                        ' same accession or sequence twice.
                        If Pep2Prot.ContainsKey(CStr(GenericSequence)) Then
                            If Not Pep2Prot.Item(CStr(GenericSequence)).Contains(currentLine(ColList("prot_acc"))) Then
                                Pep2Prot.Item(CStr(GenericSequence)).Add(currentLine(ColList("prot_acc")))
                            End If
                        Else
                            Dim ProtAccList = New List(Of String)
                            ProtAccList.Add(currentLine(ColList("prot_acc")))
                            Pep2Prot.Add(CStr(GenericSequence), ProtAccList)
                        End If

                        If Prot2Pep.ContainsKey(currentLine(ColList("prot_acc"))) Then
                            If Not Prot2Pep.Item(currentLine(ColList("prot_acc"))).Contains(CStr(GenericSequence)) Then
                                Prot2Pep.Item(currentLine(ColList("prot_acc"))).Add(CStr(GenericSequence))
                            End If
                        Else
                            Dim PepSeqList = New List(Of String)
                            PepSeqList.Add(CStr(GenericSequence))
                            Prot2Pep.Add(currentLine(ColList("prot_acc")), PepSeqList)
                        End If
                    End If
                End While

            Catch ex As FileIO.MalformedLineException
                ' Any malformed line ends the whole parse with False.
                MsgBox("Line in search result export: " & ex.Message & " is not valid and will be skipped.",
                       MsgBoxStyle.OkOnly, "Mascot Daemon")
                Return False
            Catch ex As Exception
                MsgBox("Error while reading search result export: " & ex.Message, MsgBoxStyle.OkOnly, "Mascot Daemon")
                Return False
            End Try

        End Using

        Return True

    End Function

#End Region

End Class
