' Stand-in for mdroapi, the COM API of the data-processing program that turns raw data files into
' peak lists (the engine's Distiller import: 003 clsDistillerJob and modGlobal.TestForDistiller),
' and for the COM class "MatrixSci.FileIOStream" the import writes its peak lists through.
' The program is not installed here: AgentMgr answers "Class not registered", as COM does on a
' machine without it, until a test's own call sets AgentMgr.Installed. Its licence calls (Register,
' Probe) always refuse. Installed, it reads a peak list (MGF, or plain "m/z intensity" lines) as the
' data source and writes it back out as MGF: no real peak picking. Only the members called are here.
Imports System.Runtime.InteropServices

Namespace mdroapi

    Public Enum mdroProcessingStatus_e
        mdroProcessingStatusUnknown = -1
        mdroProcessingStatusInProgress = 0
        mdroProcessingStatusCompleted = 1
        mdroProcessingStatusCancelled = 2
        mdroProcessingStatusError = 3
    End Enum

    Public Enum mdroPeakListFormat_e
        mdroPeakListFormatMGF = 0
        mdroPeakListFormatComprehensive = 1
        mdroPeakListFormatMZData = 3
    End Enum

    Public Enum mdroUnits_e
        mdroUnitsSeconds = 3
        mdroUnitsMinutes = 4
    End Enum

    Public Enum mdroMassType_e
        mdroMassTypeMZ = 0
    End Enum

    Public Enum mdroScanType_e
        mdroScanTypeMS = 0
    End Enum

    Public Enum mdroProjectType_e
        mdroProjectTypeRover = 0
    End Enum

    ' the values of modGlobal's mdroProjectStmFlagRead/Write
    Public Enum mdroProjectOpenMode_e
        mdroProjectOpenModeRead = 1
        mdroProjectOpenModeWrite = 2
    End Enum

    Public Enum mdroProjectStm_e
        mdroProjectStmProcOpts = 0
        mdroProjectStmPeakLists = 1
        mdroProjectStmSearchStatus = 2
    End Enum

    Public Enum mdroProjectCtlrId_e
        mdroProjectCtlrIdDaemon = 1
    End Enum

    ''' <summary>The session. Until Installed is set its constructor fails as for an unregistered COM class.</summary>
    Public Class AgentMgr
        ''' <summary>Set by a test to put the stand-in in place for this process.</summary>
        Public Shared Property Installed As Boolean

        Public Sub New()
            If Not Installed Then Throw New COMException("Class not registered", -2147221164)
        End Sub

        ''' <summary>The primer of the licence challenge.</summary>
        Public ReadOnly Property Context As String = Guid.NewGuid().ToString()

        ''' <summary>There is no licence here: every response is refused.</summary>
        Public Sub Register(ByVal response As String)
            Throw New COMException("No valid product licence", -2147220991)
        End Sub

        Public Sub Probe(ByVal feature As Integer)
            Throw New COMException("No valid product licence", -2147220991)
        End Sub
    End Class

    Public Class Distiller
        Public Property Session As AgentMgr
        Public Property ProcessingOptions As ProcessingOptions
        Public Property Features As DistillerFeatures

        ''' <summary>The library version, in parts.</summary>
        Public ReadOnly Property Version As Object = New Integer() {2, 8, 0, 0}

        ''' <summary>The peak lists of the scans: here their peaks as the data source holds them.</summary>
        Public Function CreatePeakLists(ByVal scans As ScanCollection) As PeakListCollection
            Return New PeakListCollection With {.Scans = scans, .ProcessingOptions = ProcessingOptions,
                                                .Status = mdroProcessingStatus_e.mdroProcessingStatusCompleted}
        End Function
    End Class

    Public Class ProcessingOptions
        Friend Text As String = ""

        Public Sub LoadFromFile(ByVal path As String)
            Text = File.ReadAllText(path)
        End Sub

        Public Sub SaveToStream(ByVal stm As MDROProjectIOStream)
            stm.Text = Text
        End Sub
    End Class

    Public Class DistillerFeatures
        Public Property MaxThreads As Integer
    End Class

    Public Class DataSourceParams
        Public Property ScanType As mdroScanType_e
        Public Property IsCentroided As Boolean
    End Class

    Public Class SampleInfo
        Public Property SampleName As String
        Public Property Comment As String = ""
    End Class

    ''' <summary>The open data source: a peak list file of one sample.</summary>
    Public Class DataSourceCollection
        Public Property Session As AgentMgr
        Public ReadOnly Property Scans As ScanCollection

        Public Function GetSampleCount(ByVal format As Integer, ByVal path As String) As Integer
            If Not File.Exists(path) Then Throw New FileNotFoundException("Data file not found: " & path, path)
            Return 1
        End Function

        Public Function GetSampleInfo(ByVal format As Integer, ByVal path As String, ByVal sample As Integer) As SampleInfo
            Return New SampleInfo With {.SampleName = IO.Path.GetFileNameWithoutExtension(path)}
        End Function

        ''' <summary>
        ''' Reads the spectra: MGF blocks (BEGIN IONS ... END IONS, KEY=value lines and peaks), and
        ''' "m/z intensity" lines outside a block as one more spectrum. A spectrum's Id is its SCANS
        ''' value, or else its place in the file.
        ''' </summary>
        Public Sub Open(ByVal format As Integer, ByVal path As String, ByVal sample As Integer, ByVal params As Object)
            Dim all As New List(Of Scan), loose As New Scan, cur As Scan = Nothing
            For Each line As String In File.ReadLines(path).Select(Function(l) l.Trim())
                If line.Equals("BEGIN IONS", StringComparison.OrdinalIgnoreCase) Then
                    cur = New Scan
                ElseIf line.Equals("END IONS", StringComparison.OrdinalIgnoreCase) AndAlso cur IsNot Nothing Then
                    all.Add(cur)
                    cur = Nothing
                ElseIf line <> "" AndAlso (Char.IsDigit(line(0)) OrElse line(0) = "."c) Then
                    Call If(cur, loose).Peaks.Add(line)
                ElseIf cur IsNot Nothing AndAlso line.IndexOf("="c) > 0 Then
                    cur.Params(line.Substring(0, line.IndexOf("="c)).ToUpperInvariant()) = line.Substring(line.IndexOf("="c) + 1)
                End If
            Next
            If loose.Peaks.Count > 0 Then all.Add(loose)
            For i As Integer = 0 To all.Count - 1
                all(i).Id = If(Val(all(i).Param("SCANS")) > 0, CInt(Val(all(i).Param("SCANS"))), i + 1)
            Next
            _Scans = New ScanCollection(all, path)
        End Sub

        Public Sub CloseAll()
            _Scans = Nothing
        End Sub
    End Class

    Public Class Scan
        Public Property Id As Integer
        Friend Params As New Dictionary(Of String, String)
        Friend Peaks As New List(Of String)

        Friend Function Param(ByVal key As String) As String
            Return If(Params.ContainsKey(key), Params(key), "")
        End Function

        ''' <summary>The retention time in the units given (0 where the data source has none).</summary>
        Public ReadOnly Property Item(ByVal units As mdroUnits_e) As Double
            Get
                Return Val(Param("RTINSECONDS")) / If(units = mdroUnits_e.mdroUnitsMinutes, 60, 1)
            End Get
        End Property
    End Class

    ''' <summary>Scans in file order, indexed from 1.</summary>
    Public Class ScanCollection
        Friend ReadOnly List As List(Of Scan)
        Friend ReadOnly Source As String

        Friend Sub New(ByVal scans As IEnumerable(Of Scan), ByVal source As String)
            List = scans.ToList()
            Me.Source = source
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Scan
            Get
                Return List(index - 1)
            End Get
        End Property

        ''' <summary>The scans whose Id lies from firstId to lastId.</summary>
        Public Function Subset(ByVal firstId As Integer, ByVal lastId As Integer) As ScanCollection
            Return New ScanCollection(List.Where(Function(s) s.Id >= firstId AndAlso s.Id <= lastId), Source)
        End Function
    End Class

    Public Class PeakListFormatOptions
        Public Property Format As mdroPeakListFormat_e
        Public Property ProcessingOptionsHeader As Boolean
        Public Property TitleTimeUnits As mdroUnits_e = mdroUnits_e.mdroUnitsMinutes
        Public Property TitleIncludeScanLabel As Boolean
        Public Property TitleIncludeDataSourceName As Boolean
        Public Property TitlePrefixPeakListNumber As Boolean
        Public Property PeptideIonsMassType As mdroMassType_e
        Public Property FragmentIonsMassType As mdroMassType_e
        Public Property SeparateMultiPrecursorCharges As Boolean
        Public Property AddMGFScansParameter As Boolean
        Public Property DechargeFragmentIons As Boolean
        Public Property AddMGFRawScansParameter As Boolean
        Public Property MGFUserParams As Boolean
        Public Property MGFSeparateRawFileParams As Boolean
        Public Property UseSNRatioAsIntensity As Boolean
        Public Property SinglePrecursorMZ As Boolean
        Public Property OutputInstrument As Boolean
        Public Property OutputInstrumentChoice As String
        Public Property OutputInstrumentDissType As Long
    End Class

    Public Class PeakListCollection
        Friend Scans As ScanCollection
        Public Property Status As mdroProcessingStatus_e = mdroProcessingStatus_e.mdroProcessingStatusUnknown
        Public Property ProcessingOptions As ProcessingOptions

        Public ReadOnly Property Count As Integer
            Get
                Return If(Scans Is Nothing, 0, Scans.Count)
            End Get
        End Property

        Public Sub CancelProcessing()
            If Status = mdroProcessingStatus_e.mdroProcessingStatusInProgress Then Status = mdroProcessingStatus_e.mdroProcessingStatusCancelled
        End Sub

        Public Function GetLastError() As String
            Return ""
        End Function

        ''' <summary>Writes the peak lists to a MatrixSci.FileIOStream.</summary>
        Public Sub ExportPeakLists(ByVal stream As Object, ByVal opts As PeakListFormatOptions)
            DirectCast(stream, MatrixSci.FileIOStream).Write(String.Join(vbLf, MergeFormattedPeakData(opts)) & vbLf)
        End Sub

        Public Sub SaveToStream(ByVal stm As MDROProjectIOStream)
            stm.Text = String.Join(vbLf, MergeFormattedPeakData(New PeakListFormatOptions))
        End Sub

        ''' <summary>The peak lists as MGF lines, one block a spectrum, its title made as the options say.</summary>
        Public Function MergeFormattedPeakData(ByVal opts As PeakListFormatOptions) As Object()
            If opts.Format <> mdroPeakListFormat_e.mdroPeakListFormatMGF Then Throw New NotSupportedException("The stand-in writes MGF only")
            Dim lines As New List(Of Object)
            If opts.ProcessingOptionsHeader AndAlso ProcessingOptions IsNot Nothing Then
                lines.AddRange(ProcessingOptions.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) "# " & l))
            End If
            For i As Integer = 1 To Count
                Dim s As Scan = Scans(i)
                Dim title As String = If(opts.TitlePrefixPeakListNumber, i & ": ", "") & If(s.Param("TITLE") <> "", s.Param("TITLE"), "Spectrum " & i)
                If opts.TitleIncludeScanLabel Then title &= " Scan " & s.Id
                If s.Param("RTINSECONDS") <> "" Then title &= " Elution: " & Str(s.Item(opts.TitleTimeUnits)).Trim() & If(opts.TitleTimeUnits = mdroUnits_e.mdroUnitsMinutes, " min", " s")
                If opts.TitleIncludeDataSourceName Then title &= " (" & Path.GetFileName(Scans.Source) & ")"
                lines.Add("BEGIN IONS")
                lines.Add("TITLE=" & title)
                lines.AddRange(s.Params.Where(Function(p) Not {"TITLE", "SCANS", "RAWSCANS", "INSTRUMENT"}.Contains(p.Key)).Select(Function(p) p.Key & "=" & p.Value))
                If opts.AddMGFScansParameter Then lines.Add("SCANS=" & s.Id)
                If opts.AddMGFRawScansParameter Then lines.Add("RAWSCANS=" & s.Id)
                If opts.OutputInstrument Then lines.Add("INSTRUMENT=" & opts.OutputInstrumentChoice)
                lines.AddRange(s.Peaks)
                lines.Add("END IONS")
                lines.Add("")
            Next
            Return lines.ToArray()
        End Function
    End Class

    ''' <summary>A stream of a project, written back into the project on Close.</summary>
    Public Class MDROProjectIOStream
        Friend Text As String = ""
        Friend Project As MDROProject
        Friend Stm As mdroProjectStm_e
        Friend Writing As Boolean

        Public Sub Close()
            If Writing Then Project.Streams(Stm) = Text
        End Sub
    End Class

    ''' <summary>A project file: its controller and its streams, kept as XML.</summary>
    Public Class MDROProject
        Friend Path As String
        Friend Streams As New Dictionary(Of mdroProjectStm_e, String)
        Friend Controller As mdroProjectCtlrId_e

        Public ReadOnly Property ControllerId As mdroProjectCtlrId_e
            Get
                Return Controller
            End Get
        End Property

        Public Function OpenStream(ByVal mode As mdroProjectOpenMode_e, ByVal stm As mdroProjectStm_e) As MDROProjectIOStream
            Dim writing As Boolean = mode = mdroProjectOpenMode_e.mdroProjectOpenModeWrite
            If Not writing AndAlso Not Streams.ContainsKey(stm) Then Throw New COMException("The project has no stream " & stm.ToString())
            Return New MDROProjectIOStream With {.Project = Me, .Stm = stm, .Writing = writing, .Text = If(writing, "", Streams(stm))}
        End Function

        Public Sub AcquireControl()
            Controller = mdroProjectCtlrId_e.mdroProjectCtlrIdDaemon
        End Sub

        Public Sub Save()
            Dim x As New XElement("project", New XAttribute("controller", CInt(Controller)),
                                  Streams.Select(Function(s) New XElement("stream", New XAttribute("id", CInt(s.Key)), s.Value)))
            x.Save(Path)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class MDROProjectManager
        Public Property Session As AgentMgr

        Public Function Create(ByVal path As String, ByVal type As mdroProjectType_e, ByVal dsc As DataSourceCollection) As MDROProject
            Return New MDROProject With {.Path = path}
        End Function

        Public Function Open(ByVal path As String, ByVal mode As Integer) As MDROProject
            Dim x As XElement = XElement.Load(path)
            Dim p As New MDROProject With {.Path = path, .Controller = CInt(x.Attribute("controller"))}
            For Each s As XElement In x.Elements("stream")
                p.Streams(CInt(s.Attribute("id"))) = s.Value
            Next
            Return p
        End Function
    End Class

    Public Class MascotSearchStatus
        Public Property TaskId As String
        Public Property Title As String
        Public Property Server As String
        Public Property ResultsFile As String
        Public Property ErrorCode As Integer
        Public Property StatusMsg As String
        Public Property SubmittedAt As String
    End Class

    ''' <summary>The search statuses of a project, one line each in its stream, fields split by tabs.</summary>
    Public Class MascotSearchStatusCollection
        Private ReadOnly m_Items As New List(Of MascotSearchStatus)

        Public Sub Add(ByVal item As MascotSearchStatus)
            m_Items.Add(item)
        End Sub

        Public Sub Remove(ByVal item As MascotSearchStatus)
            m_Items.Remove(item)
        End Sub

        Public Function ItemByTaskID(ByVal taskId As String) As MascotSearchStatus
            Dim found As MascotSearchStatus = m_Items.Find(Function(s) s.TaskId = taskId)
            If found Is Nothing Then Throw New COMException("No search status for task " & taskId)
            Return found
        End Function

        Public Sub LoadFromStream(ByVal stm As MDROProjectIOStream)
            For Each l As String In stm.Text.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim f() As String = l.Split(vbTab(0))
                m_Items.Add(New MascotSearchStatus With {.TaskId = f(0), .Title = f(1), .Server = f(2), .ResultsFile = f(3),
                                                         .ErrorCode = CInt(f(4)), .StatusMsg = f(5), .SubmittedAt = f(6)})
            Next
        End Sub

        Public Sub SaveToStream(ByVal stm As MDROProjectIOStream)
            stm.Text = String.Join(vbLf, m_Items.Select(Function(s) String.Join(vbTab, s.TaskId, s.Title, s.Server, s.ResultsFile, s.ErrorCode, s.StatusMsg, s.SubmittedAt)))
        End Sub
    End Class

End Namespace

Namespace MatrixSci

    ''' <summary>
    ''' The COM class "MatrixSci.FileIOStream" (CreateObject finds it by its ProgId): a file opened
    ''' with the stmobjFileModeFlag bits of modGlobal (Write 2, Append 4, Truncate 8, Create &amp;H10,
    ''' AddBOM &amp;H40) that the peak lists are written into.
    ''' </summary>
    <ProgId("MatrixSci.FileIOStream")>
    Public Class FileIOStream
        Private m_Writer As StreamWriter

        Public Sub Open(ByVal path As String, ByVal mode As Integer)
            Dim fm As FileMode = If((mode And 4) <> 0, FileMode.Append, If((mode And &H18) <> 0, FileMode.Create, FileMode.Open))
            m_Writer = New StreamWriter(New FileStream(path, fm, If((mode And 2) <> 0, FileAccess.Write, FileAccess.Read)), New Text.UTF8Encoding((mode And &H40) <> 0))
        End Sub

        Friend Sub Write(ByVal text As String)
            m_Writer.Write(text)
        End Sub

        Public Sub Close()
            m_Writer.Close()
        End Sub
    End Class

End Namespace
