' Turns one raw data file into a peak list through the mdroapi objects, then can pass the saved
' project to the Distiller executable for import or quantitation. InitialiseDistiller registers a
' client with the agent manager, and CreateNewDistillerEntries adds one file-table row for each
' sample after the first. ImportDistiller configures the data source and output format and starts
' asynchronous peak picking. ServiceDistiller is polled until the peak lists finish: it writes the
' output, moves on to the next sample and records the result. DistillerQuantitateInit starts the
' external process and DistillerQuantitateService polls it; both read filter_options by fixed
' comma-separated position.
Option Strict Off
Option Explicit On 
Imports System.IO
Imports MascotLib
Imports MascotLib.Utilities
Imports MascotLib.MascotLog.eEventLevel
Imports System.Runtime.InteropServices
Imports mdroapi
Imports mdroapi.DataSource

Friend Class clsDistillerJob
    Inherits clsJob

    ''' <summary>
    ''' Stays Nothing until InitialiseDistiller or ImportDistiller builds it and attaches the objAM
    ''' session; DestroyDistillerObjects sets it back to Nothing, which is the "not initialised"
    ''' test.
    ''' </summary>
    Private objDSC As mdroapi.DataSourceCollection = Nothing
    ''' <summary>
    ''' These API objects are created with the job and rebuilt on demand in ImportDistiller after
    ''' DestroyDistillerObjects has cleared them; they hold settings between the import call and
    ''' later ServiceDistiller polls.
    ''' </summary>
    Private objDistiller As New mdroapi.Distiller
    Private objDSParams As New mdroapi.DataSourceParams
    Private objPklFmtOpts As New mdroapi.PeakListFormatOptions
    Private objPklCol As New mdroapi.PeakListCollection
    ''' <summary>
    ''' The agent manager is not released by DestroyDistillerObjects, so its registration outlives
    ''' each run and is reused as the Session for every other mdroapi object here.
    ''' </summary>
    Private objAM As New mdroapi.AgentMgr

    ''' <summary>
    ''' Inclusive sample range for the current run, set by ImportDistiller; ServiceDistiller
    ''' advances CurrentDistillerSample through it one sample per completed peak-list job.
    ''' </summary>
    Private FirstDistillerSample As Short
    Private LastDistillerSample As Short
    ''' <summary>
    ''' Set by DistillerQuantitateInit and read by DistillerQuantitateService to choose the
    ''' .import.err or .quant.err file and to decide whether to export results.
    ''' </summary>
    Private just_import As Boolean

    ''' <summary>
    ''' Handle of the running Distiller executable; it is Nothing when no import or quantitation is
    ''' running, and CloseQuantHandles releases it.
    ''' </summary>
    Private m_QuantProc As Process = Nothing

    ''' <summary>
    ''' Runs the one-time setup only while objDSC is Nothing, so repeated calls do no work and
    ''' return True. Any error is logged and gives False, and objDSC stays Nothing so the next call
    ''' tries again.
    ''' </summary>
    Protected Overrides Function InitialiseDistiller() As Boolean

        On Error GoTo InitialiseDistiller_error

        Dim sClientName As String

        InitialiseDistiller = False

        If IsNothing(objDSC) Then

            ' Val reads the leading number only, so a version string of "2.4.1" gives 2.4 and
            ' takes the first branch; an empty or non-numeric version gives 0.
            If Val(sDistillerVersion) >= 2.3 Then
                ' identify a "quant decoy"
                sClientName = CIMClientResponse("YOUR-QUANT-CLIENT-ID", objAM.Context)
            Else
                ' identify a "decoy"
                sClientName = CIMClientResponse("YOUR-CLIENT-ID", objAM.Context)
            End If

            ' The client must be registered before the collection below is given objAM as its
            ' session.
            objAM.Register(sClientName)

            objDSC = New mdroapi.DataSourceCollection
            objDSC.Session = objAM

        End If

        InitialiseDistiller = True

        Exit Function

InitialiseDistiller_error:
        ' On Error handling jumps here from any failed step above, including the registration.
        g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1113) " & Err.Description, t_CurrentResult)
        InitialiseDistiller = False

    End Function

    ''' <summary>
    ''' Returns -1 when no extra rows are needed, 0 on failure (including a missing or short option
    ''' list), and 1 once a row has been added for every sample after the first.
    ''' </summary>
    Protected Overrides Function CreateNewDistillerEntries() As Integer
        '----------------------------------------------------------------------------
        ' Purpose: Using the results table create a DAEMON_FILE_TABLE entry
        '          for the result file.
        ' Outputs: Success/failure
        '----------------------------------------------------------------------------

        Dim filters() As String
        Dim file_name, file_comment, intermediate As String
        Dim file_size As Integer
        Dim sample_number As Integer
        Dim sample As Short
        ' dtYearZero marks "unset" throughout this class. Dates are copied only when
        ' they are later than it.
        Dim size_checked As DateTime = dtYearZero

        System.Console.WriteLine(Now() & " " & uID & " Enter CreateNewDistillerEntries")
        CreateNewDistillerEntries = 0

        Try
            'parse part of filter options used in this function
            filters = Split(filter_options, ",")

            ' UBound below 12 means fewer than 13 comma-separated fields, so the positions this
            ' class reads are not all present; only positions 1 and 2 are used in this method.
            If Not IsArray(filters) Then
                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1087) Mascot Distiller import filter options missing", t_CurrentResult)
                Exit Function
            ElseIf UBound(filters) < 12 Then
                g_Log.AddEvent(eWarning, uID, task_label, my_data_file, "Mascot Distiller import filter options are out of date", t_CurrentResult)
                Exit Function
            End If

            ' Position 1 of the options selects the data-source type and is passed with the file
            ' path so the data source can count its samples.
            sample_number = objDSC.GetSampleCount(CInt(filters(1)), _
                                                  my_data_path)

            ' Position 2 being true, or a file with a single sample, needs no extra rows; the
            ' caller gets -1 instead of the success value 1.
            If CBool(filters(2)) Or sample_number = 1 Then
                Return -1
            End If

            'fill in file parameters
            file_name = t_CurrentFile.file_name
            ' Optional columns of the current row are read with defaults so that only values that
            ' are really set get copied into the new rows below.
            file_comment = GetFieldOrDefault(t_CurrentFile.file_comment, "")
            file_size = GetFieldOrDefault(t_CurrentFile.file_size, 0)
            size_checked = GetFieldOrDefault(t_CurrentFile.size_checked, dtYearZero)
            intermediate = GetFieldOrDefault(t_CurrentFile.intermediate, "")

            Using MDBase As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)

                Dim file_table As New DaemonFileTable(MDBase, uID)

                Dim working_file As DaemonFileRow

                ' Rows are made for samples 2 through N; for a file with 4 samples that is rows 2,
                ' 3 and 4, and each one copies the current row's file name, comment, size, size
                ' date and intermediate.
                For sample = 2 To CShort(sample_number)

                    working_file = New DaemonFileRow
                    With working_file
                        .task_UID = uID
                        .file_name = file_name
                        .next_action = DateTime.Now

                        If file_comment > "" Then
                            .file_comment = file_comment
                        End If

                        If file_size > 0 Then
                            .file_size = file_size
                        End If

                        If size_checked > dtYearZero Then
                            .size_checked = size_checked
                        End If

                        If intermediate > "" Then
                            .intermediate = intermediate
                        End If

                        .sample_number = sample

                    End With

                    ' Stops at the first row that cannot be added and returns 0; any rows already
                    ' added for lower sample numbers stay in the table.
                    If TryToAddNew(file_table, working_file) = 0 Then
                        CreateNewDistillerEntries = 0
                        Exit Function
                    End If

                Next

            End Using

            ' Reached only when every sample row was added.
            CreateNewDistillerEntries = 1

        Catch ex As Exception
            g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1088) " & ex.Message, t_CurrentResult)
        End Try

    End Function

    ''' <summary>
    ''' A sample_number above zero processes just that sample; zero or less processes every sample
    ''' from 1 to the file's sample count. Returns True only after the peak-list job has started;
    ''' ServiceDistiller then polls that job.
    ''' </summary>
    Protected Overrides Function ImportDistiller(ByRef sample_number As Integer) As Boolean
        '------------------------------------------------------------------------------
        ' Purpose: Request results from Mascot DS and request that they be deposited
        '          in a file.
        ' Outputs: Success/failure
        '------------------------------------------------------------------------------
        System.Console.WriteLine(CStr(Now) & " " & uID & " Enter ImportDistiller")

        Dim filters(), sScanRange As String

        Dim sWork, sURL As String

        Dim mascotVersion() As String
        Dim sResult As String

        Dim lFirstScan As Integer
        Dim lLastScan As Integer


        ImportDistiller = False

        Try
            '------------------------------------------------------------------------------
            'parse filter options used in this function
            filters = Split(filter_options, ",")

            ' Lists of 13 to 15 fields are accepted but padded to 16 below, so positions 13 to 15
            ' can always be read later in this method.
            If Not IsArray(filters) Then
                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1115) Mascot Distiller import filter options missing", t_CurrentResult)
                Exit Function
            ElseIf UBound(filters) < 12 Then
                g_Log.AddEvent(eWarning, uID, task_label, my_data_file, "Mascot Distiller import filter options are out of date", t_CurrentResult)
                Exit Function
            ElseIf UBound(filters) < 15 Then
                ' The padded values turn off instrument output (position 13 is "False"), so the
                ' values at positions 14 and 15 are not used.
                ReDim Preserve filters(15)
                filters(13) = "False"
                filters(14) = "Default"
                filters(15) = "0"
            End If

            ' Rebuilt here because DestroyDistillerObjects clears objDSC after each run; a failure
            ' to attach the session is logged but processing carries on.
            If IsNothing(objDSC) Then
                objDSC = New mdroapi.DataSourceCollection
                Try
                    objDSC.Session = objAM
                Catch ex2 As Exception
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1089) " & ex2.Message, t_CurrentResult)
                End Try
            End If

            ' ByRef parameter, but it is only read here. CurrentDistillerSample starts at
            ' FirstDistillerSample and is advanced by ServiceDistiller.
            If sample_number > 0 Then
                FirstDistillerSample = CShort(sample_number)
                LastDistillerSample = CShort(sample_number)
            Else
                'import in task
                FirstDistillerSample = 1
                ' Counting samples needs the data-source type from position 1 and the full data
                ' path.
                LastDistillerSample = CShort(objDSC.GetSampleCount(CInt(filters(1)), _
                                                                   my_data_path))
            End If
            CurrentDistillerSample = FirstDistillerSample

            ' From version 2.3 on, the Distiller object is given the registered session before any
            ' processing options are set.
            If Val(sDistillerVersion) >= 2.3 Then
                If IsNothing(objDistiller) Then objDistiller = New mdroapi.Distiller
                Try
                    objDistiller.Session = objAM
                Catch ex2 As Exception
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1090) " & ex2.Message, t_CurrentResult)
                End Try
            End If

            ' Position 0 names a processing options file; it is passed through GetLocalName before
            ' loading, and the options are handed to the Distiller object.
            Dim po As New ProcessingOptions
            po.LoadFromFile(MascotLib.Utilities.GetLocalName(filters(0)))
            objDistiller.ProcessingOptions = po
            If IsNothing(objDSParams) Then
                objDSParams = New mdroapi.DataSourceParams
            End If

            ''''''''''''''''''''''''''''''''''''''
            'scan type and centroiding
            objDSParams.ScanType = mdroApi.mdroScanType_e.mdroScanTypeMS
            ' Every import reads MS scans; position 3 tells the data source whether those scans
            ' are already centroided.
            objDSParams.IsCentroided = CBool(filters(3))

            '------------------------------------------------------------------------------
            'output format
            '----------------------------------------------
            'File Format
            If IsNothing(objPklFmtOpts) Then
                objPklFmtOpts = New mdroapi.PeakListFormatOptions
            End If
            ' MGF with the "mgf" extension is the default; position 9 can switch it below, and
            ' Extension decides the output file name used here and in ServiceDistiller.
            objPklFmtOpts.Format = mdroApi.mdroPeakListFormat_e.mdroPeakListFormatMGF
            Extension = "mgf"
            objPklFmtOpts.ProcessingOptionsHeader = True
            '----------------------------------------------
            'MS/MS Data    
            objPklFmtOpts.TitleTimeUnits = mdroapi.mdroUnits_e.mdroUnitsMinutes
            objPklFmtOpts.TitleIncludeScanLabel = True
            objPklFmtOpts.TitleIncludeDataSourceName = True
            ' Title and mass-type settings below depend on the Distiller version and, for some
            ' options, on the search server's version read through client.pl.
            If Val(sDistillerVersion) >= 2.0 Then
                objPklFmtOpts.TitlePrefixPeakListNumber = True

                objPklFmtOpts.PeptideIonsMassType = mdroApi.mdroMassType_e.mdroMassTypeMZ
                objPklFmtOpts.FragmentIonsMassType = mdroApi.mdroMassType_e.mdroMassTypeMZ

                '"This is not a bug. Virtually all MSMS files circa 2004 to 2008 used the mz retention time convention for the 
                'extra data at the end of the BEGIN IONS line. In more recent revisions of the MGF file format, a space replacesthe tab (mz retent_time). 
                'To account for this, Mascot 2.2 can load spaces, or tabs, or both. However, you should be aware that files written using a recent version 
                'of the software will only specify a single mode with a space, e.g. mz retent_time."

                Dim bpre23 As Boolean
                bpre23 = False
                sURL = task_mascot_url & "client.pl?version"
                If GetHttpDocWrapper(sURL, True, sResult, "Mascot Daemon Engine") Then
                    ' Drops everything up to and including "Version" and the character after it.
                    ' For example, with "Mascot Version 2.2.07", InStr gives 8 and Len gives 21,
                    ' so Right keeps 21 - 8 - 7 = 6 characters, "2.2.07", and Val of that is 2.2.
                    ' If the request fails, sResult stays empty and every later Val(sResult) test
                    ' is 0, so the older-server branches below are taken.
                    sResult = Right(sResult, Len(sResult) - InStr(sResult, "Version") - 7)

                    ' Splitting "2.2.07" gives three parts, "2", "2" and "07". mascotVersion stays
                    ' unset when the request fails, so later IsArray tests on it are False.
                    mascotVersion = Split(sResult, ".")

                    If IsArray(mascotVersion) Then
                        If UBound(mascotVersion) > 1 Then
                            ' A 2.1 server with a third part above 1 sets the flag; for example
                            ' "2.1.03" sets it and "2.1.01" does not.
                            If Val(mascotVersion(0)) = 2 And Val(mascotVersion(1)) = 1 And Val(mascotVersion(2)) > 1 Then
                                bpre23 = True
                            End If
                        End If


                    End If

                    ' Val stops at the second dot, so "2.2.07" gives 2.2, which is above 2.1 and
                    ' sets the flag.
                    If Val(sResult) > 2.1 Then
                        bpre23 = True
                    End If

                End If

                ' With the flag set, multiple precursor charges stay in one peak list and a SCANS
                ' parameter is added to the MGF; otherwise charges are split and no SCANS line is
                ' written.
                If bpre23 Then
                    objPklFmtOpts.SeparateMultiPrecursorCharges = False
                    objPklFmtOpts.AddMGFScansParameter = True
                Else
                    'this is the original default, remains most recent
                    objPklFmtOpts.SeparateMultiPrecursorCharges = True
                    objPklFmtOpts.AddMGFScansParameter = False
                End If

            Else
                objPklFmtOpts.DechargeFragmentIons = False 'if not version 2, then no TitleMass option avilable so automatically calculated
            End If

            ' After the padding above the array has at least 16 entries, so this test is met
            ' whenever this line is reached.
            If UBound(filters) > 3 Then
                ' Position 6 holds the range units: 0 switches title times to seconds, 2 means
                ' scan numbers (see the range code below), and any other value keeps minutes.
                Select Case Val(filters(6))
                    Case 0
                        objPklFmtOpts.TitleTimeUnits = mdroapi.mdroUnits_e.mdroUnitsSeconds
                End Select

                ' Position 9 picks the peak-list format, and the Extension set with it is how
                ' ServiceDistiller later finds the file.
                Select Case Val(filters(9))
                    Case 1
                        'Comprehensive
                        objPklFmtOpts.Format = mdroApi.mdroPeakListFormat_e.mdroPeakListFormatComprehensive
                        Extension = "txt"
                    Case 2
                        'Mz Data
                        objPklFmtOpts.Format = mdroApi.mdroPeakListFormat_e.mdroPeakListFormatMZData
                        Extension = "mzData"
                    Case Else 'MGF
                End Select

                ' From version 2.0 on, positions 7 and 8 are mass-type values; for older versions
                ' a value of 1 at position 8 turns on fragment-ion decharging instead.
                If Val(sDistillerVersion) >= 2.0 Then
                    objPklFmtOpts.PeptideIonsMassType = CInt(filters(7))
                    objPklFmtOpts.FragmentIonsMassType = CInt(filters(8))
                Else
                    If Val(filters(8)) = 1 Then
                        objPklFmtOpts.DechargeFragmentIons = True
                    End If
                End If
            End If
            '------------------------------------------------------------------------------
            'pass MGF user parameters to Mascot server
            If Val(sDistillerVersion) >= 2.2 Then

                ' Raw scan parameters are added only when the server reports 2.3 or later; a
                ' failed version request gives Val 0, which leaves them off.
                objPklFmtOpts.AddMGFRawScansParameter = False
                If Val(sResult) >= 2.3 Then
                    objPklFmtOpts.AddMGFRawScansParameter = True
                End If

                objPklFmtOpts.MGFUserParams = True

                If IsArray(mascotVersion) Then
                    If UBound(mascotVersion) > 1 Then
                        ' And binds tighter than Or, so this reads as "exactly 2.3 with a third
                        ' part above 1", or "Val above 2.3". For example "2.3.02" and "2.4.0" both
                        ' turn separate raw-file parameters on, and "2.3.01" turns them off.
                        If Val(mascotVersion(0)) = 2 And Val(mascotVersion(1)) = 3 And Val(mascotVersion(2)) > 1 Or Val(sResult) > 2.3 Then
                            'combine multiple RAW/MGF files
                            objPklFmtOpts.MGFSeparateRawFileParams = True
                        Else
                            objPklFmtOpts.MGFSeparateRawFileParams = False
                        End If
                    End If
                End If


                objPklFmtOpts.UseSNRatioAsIntensity = False
                ' Position 12 set to the text "False" makes signal-to-noise ratio be used as
                ' intensity; any other text keeps normal intensities.
                If UBound(filters) > 11 Then
                    If filters(12) = "False" Then
                        objPklFmtOpts.UseSNRatioAsIntensity = True
                    End If
                End If
            End If

            If Val(sDistillerVersion) >= 2.4 Then
                Dim feature As New mdroapi.DistillerFeatures
                ' A 64-bit process lets the library choose the thread count (-1), while a 32-bit
                ' process is held to one thread.
                If System.Environment.Is64BitProcess Then
                    feature.MaxThreads = -1
                Else
                    feature.MaxThreads = 1
                End If
                objDistiller.Features = feature
            End If

            ' Multiple precursor m/z values are allowed only when both Distiller and the server
            ' are 2.5 or later; for example Distiller 2.5 with a 2.4 server keeps a single
            ' precursor m/z.
            If Val(sDistillerVersion) >= 2.5 And Val(sResult) >= 2.5 Then
                objPklFmtOpts.SinglePrecursorMZ = False
            Else
                objPklFmtOpts.SinglePrecursorMZ = True
            End If

            'pass MSCV instrument and dissociation type to Mascot server
            If Val(sDistillerVersion) >= 2.6 And Val(sResult) >= 2.2 Then
                ' Instrument and dissociation type are written only when position 13 parses as
                ' true; position 14 is the instrument choice and position 15 must parse as a
                ' number.
                If CBool(filters(13)) Then
                    objPklFmtOpts.OutputInstrument = True
                    objPklFmtOpts.OutputInstrumentChoice = filters(14)
                    objPklFmtOpts.OutputInstrumentDissType = CLng(filters(15))
                End If
            End If
            '-----------------------------------------------------------------------------------
            'process some scans
            If LastDistillerSample > FirstDistillerSample Then
                ' A run over several samples gets a fixed label; a single-sample run is labelled
                ' with that sample's name instead.
                sScanRange = "All samples in file"
            Else
                sScanRange = ""
            End If

            If sScanRange = "" Then

                ' The sample name is used first and the sample comment is the fallback, each cut
                ' to 255 characters before it is stored as the file comment.
                Dim vInfo As Object = objDSC.GetSampleInfo(CInt(filters(1)), _
                                                            my_data_path, _
                                                            FirstDistillerSample)
                sScanRange = Left(vInfo.SampleName, 255)
                If sScanRange = "" Then
                    sScanRange = Left(vInfo.Comment, 255)
                End If

            End If

            ' The label is written to the file row before processing, so it is saved even if a
            ' later step fails.
            t_CurrentFile.file_comment = sScanRange

            Using MDBase As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)

                Dim file_table As New DaemonFileTable(MDBase, uID)

                ' A failed database update ends the import with False, before any output is
                ' deleted or any data source is opened.
                If Not TryToUpdateRow(file_table, t_CurrentFile) Then Exit Function

            End Using

            '------------------------------------------------------------------------------
            'service RAW files

            If System.IO.File.Exists(MungFilePath(my_data_path, Extension)) Then
                ' An existing output file with the same name is deleted first, so that output is
                ' written to a fresh file.
                sWork = "Output file already exists (" & MungFilePath(my_data_path, Extension) & ") and will be over-written"
                g_Log.AddEvent(eWarning, uID, task_label, my_data_file, sWork, t_CurrentResult)
                System.IO.File.Delete(MungFilePath(my_data_path, Extension))
            End If

            'Open dsc for reading
            Try
                ' If the data source rejects the parameter object with this exact message, it is
                ' opened again with no parameters; any other failure is logged and the import
                ' returns False.
                objDSC.Open(CInt(filters(1)), my_data_path, FirstDistillerSample, objDSParams)
            Catch ex As Exception
                If ex.Message = "This data source does not require any additional parameters." Then
                    objDSC.Open(CInt(filters(1)), my_data_path, FirstDistillerSample, Reflection.Missing.Value)
                Else
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1183) " & ex.Message, t_CurrentResult)
                    Exit Function
                End If

            End Try

            g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "Begin Mascot Distiller processing", t_CurrentResult)

            ' process whole file by default
            lFirstScan = objDSC.Scans(1).Id
            ' Scans are indexed from 1, so the defaults are the Ids of the first and last scans
            ' and cover the whole file.
            lLastScan = objDSC.Scans(objDSC.Scans.Count).Id

            ' Positions 4 and 5 are the start and end of a subrange; if either is filled in, the
            ' whole-file defaults are replaced.
            If UBound(filters) > 3 Then
                'process a subrange

                If filters(4) <> "" Or filters(5) <> "" Then
                    ' For a time range the scans are walked in order. For a scan-number range
                    ' (units 2) the values are used directly as Ids.
                    If Val(filters(6)) <> 2 Then
                        Dim sc As ScanCollection = objDSC.Scans
                        For index As Integer = 1 To CInt(sc.Count)

                            ' lFirstScan ends on the last scan whose time is below the start. For
                            ' example, with times 1, 2, 3, 4 and 5 and a range of 2.5 to 4, the
                            ' first index is 2, the last index is 4, and the loop stops at 5.
                            If sc(index).Item(objPklFmtOpts.TitleTimeUnits) < Val(filters(4)) Then
                                lFirstScan = index
                            ElseIf sc(index).Item(objPklFmtOpts.TitleTimeUnits) <= Val(filters(5)) Then
                                lLastScan = index
                            Else
                                Exit For
                            End If

                        Next index
                        ' The loop above stored collection indexes; these lines turn them back
                        ' into scan Ids for the checks and the Subset call below.
                        lFirstScan = sc(lFirstScan).Id
                        lLastScan = sc(lLastScan).Id
                        sc = Nothing
                    Else
                        If filters(4) <> "" Then
                            lFirstScan = CInt(Val(filters(4)))
                        End If
                        If filters(5) <> "" Then
                            lLastScan = CInt(Val(filters(5)))
                        End If
                    End If
                    ' The range must be in order and inside the file's first and last scan Ids; if
                    ' not, it is logged and the import returns False.
                    If lFirstScan > lLastScan Or lFirstScan < objDSC.Scans(1).Id Or lLastScan > objDSC.Scans(objDSC.Scans.Count).Id Then
                        g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1117) Invalid scan range: " & lFirstScan & " to " & lLastScan, t_CurrentResult)
                        Exit Function
                    End If
                End If

            End If

            If IsNothing(objPklCol) Then
                objPklCol = New mdroapi.PeakListCollection
            End If

            ' CreatePeakLists starts the work and returns a collection whose Status
            ' ServiceDistiller polls; the empty collection made just above is replaced here.
            objPklCol = objDistiller.CreatePeakLists(objDSC.Scans.Subset(lFirstScan, lLastScan))

            ' This flag marks the job as busy until ServiceDistiller clears it on completion,
            ' pause or error.
            my_job_processing = True    ' we're off looking for some peaks from Mascot DS

            ImportDistiller = True

        Catch ex As Exception
            Dim sErrMsg As String = "(MDS1064) " & ex.Message

            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)

        End Try

    End Function

    ''' <summary>
    ''' Called on each poll. It returns False while processing is still in progress, on pause and on
    ''' error. When a sample finishes, its output is saved and the next sample starts, or the whole
    ''' run is completed and recorded.
    ''' </summary>
    Protected Overrides Function ServiceDistiller() As Boolean
        '----------------------------------------------------------------------------
        ' Purpose: Check on the status of the Distiller request. If it is complete
        '          save the result to file and mark the FILE table as done.
        ' Outputs: Success/failure
        '----------------------------------------------------------------------------
        Dim sErrMsg As String = ""
        Dim lErrNumber As Integer

        'sample
        Dim oResult As Object
        Dim lFile As Short
        Dim lRow As Integer

        Dim rover_project As mdroapi.MDROProject
        Dim prl As mdroapi.MDROProjectIOStream

        ' Used only when a project file is saved after the first version-2.0 export.
        Dim mdro_pjmgr As New mdroapi.MDROProjectManager

        ServiceDistiller = False

        System.Console.WriteLine(CStr(Now) & " " & uID & " Enter ServiceDistiller")

        Try
            '------------------------------------------------------------------------------
            If PleasePause Then
                ' A pause request cancels the peak-list job, frees all API objects and pauses the
                ' task; the sample range is not kept, so a later run starts from a new import.
                objPklCol.CancelProcessing()
                DestroyDistillerObjects()
                g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "Mascot Distiller processing cancelled", t_CurrentResult)
                PleasePause = False
                PauseTask()
                my_job_processing = False
                Exit Function
            End If
            '------------------------------------------------------------------------------

            If objPklCol.Status = mdroapi.mdroProcessingStatus_e.mdroProcessingStatusInProgress Then

                'Still processing
                Exit Function

            Else
                Dim filters() As String
                ' The options string is split again because only the raw string is kept between
                ' polls; positions 1 and 10 are read below.
                filters = Split(filter_options, ",")

                If objPklCol.Status = mdroapi.mdroProcessingStatus_e.mdroProcessingStatusCompleted Then
                    If Val(sDistillerVersion) >= 2.0 Then
                        ' From version 2.0 on, peak lists are exported through a COM stream object
                        ' opened on the output path.
                        oResult = CreateObject("MatrixSci.FileIOStream")
                        Dim FileWriteAccess As Integer = 2 * 8 + 6  'MGF::patched FileIOStream + FileIOMgr.h
                        oResult.Open(MungFilePath(my_data_path, Extension), FileWriteAccess)
                        objPklCol.ExportPeakLists(oResult, objPklFmtOpts)
                        oResult.Close()
                        oResult = Nothing


                        ' Position 10 set to 1 saves a project file next to the data file with the
                        ' "rov" extension; rover_path is kept for the later quantitation and
                        ' search-status steps.
                        If Val(filters(10)) = 1 Then  'save project
                            rover_path = MungFilePath(my_data_path, "rov")

                            If System.IO.File.Exists(rover_path) Then
                                sErrMsg = "Distiller project file already exists (" & rover_path & ") and will be over-written"
                                g_Log.AddEvent(eWarning, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                                System.IO.File.Delete(rover_path)
                            End If


                            Try
                                mdro_pjmgr.Session = objAM
                            Catch ex2 As Exception
                                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1091) " & ex2.Message, t_CurrentResult)
                            End Try

                            ' The project is created from the open data-source collection, so it
                            ' refers to the sample that is currently open.
                            rover_project = mdro_pjmgr.Create(rover_path, _
                                                            mdroProjectType_e.mdroProjectTypeRover, _
                                                            objDSC)
                            If Err.Number = 0 Then

                                ' Peak lists and then processing options are each written to their
                                ' own project stream, and each stream is closed before the next
                                ' one is opened.
                                prl = rover_project.OpenStream(mdroProjectOpenMode_e.mdroProjectOpenModeWrite, mdroApi.mdroProjectStm_e.mdroProjectStmPeakLists)
                                objPklCol.SaveToStream(prl)
                                prl.Close()

                                prl = rover_project.OpenStream(mdroProjectOpenMode_e.mdroProjectOpenModeWrite, mdroApi.mdroProjectStm_e.mdroProjectStmProcOpts)
                                objPklCol.ProcessingOptions.SaveToStream(prl)
                                prl.Close()


                                ' Control of the project is taken before saving;
                                ' UpdateDistillerSearchStatus later refuses to write unless the
                                ' project's controller is the daemon.
                                rover_project.AcquireControl()
                                rover_project.Save()
                                rover_project.Close()
                                rover_project = Nothing
                                mdro_pjmgr = Nothing

                                sErrMsg = "Created Mascot Distiller project file " & rover_path
                                g_Log.AddEvent(eInformation, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                            Else
                                sErrMsg = Err.Number & " " & Err.Description & " when trying to create Mascot Distiller project file " & rover_path

                                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1119) " & sErrMsg, t_CurrentResult)

                            End If
                        End If

                    Else
                        'mgf first
                        lFile = FreeFile()
                        ' Older versions get the formatted lines in memory and append them with
                        ' the legacy file API; a trailing blank line follows each sample's block.
                        FileOpen(lFile, _
                                 MungFilePath(my_data_path, Extension), _
                                 OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)

                        If objPklCol.Count > 0 Then
                            Dim vData() As Object = objPklCol.MergeFormattedPeakData(objPklFmtOpts)
                            For lRow = LBound(vData) To UBound(vData)
                                PrintLine(lFile, vData(lRow))
                            Next
                            PrintLine(lFile)

                        End If

                        Dim dummy(0) As Integer
                        dummy(0) = lFile
                        FileClose(dummy)

                    End If

                ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusError Then
                    'processing error
                    objPklCol.GetLastError()
                    ' GetLastError is called before the Err values are used in the message.
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1120) mdroProcessingStatusError " & Err.Number & ": " & Err.Description, t_CurrentResult)
                ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusCancelled Then
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1121) mdroProcessingStatusCancelled", t_CurrentResult)
                ElseIf objPklCol.Status = mdroProcessingStatus_e.mdroProcessingStatusUnknown Then
                    'Cancel task
                    objPklCol.CancelProcessing()
                    ' An unknown status is cancelled and logged, then the run moves on like the
                    ' other finished states.
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1122) mdroProcessingStatusUnknown", t_CurrentResult)
                End If

                If Val(sDistillerVersion) >= 2.2 Then
                    ' Turning user parameters off after the first export means that only the first
                    ' sample's output gets them.
                    objPklFmtOpts.MGFUserParams = False
                End If

                ' While samples remain, the current sample is closed, the next one is opened and a
                ' new job is started on all of its scans; the subrange applies only to the first
                ' sample.
                If CurrentDistillerSample < LastDistillerSample Then
                    objDSC.CloseAll()

                    CurrentDistillerSample += 1

                    Try
                        objDSC.Open(CInt(filters(1)), my_data_path, CurrentDistillerSample, objDSParams)
                    Catch ex As Exception
                        If ex.Message = "This data source does not require any additional parameters." Then
                            objDSC.Open(CInt(filters(1)), my_data_path, CurrentDistillerSample, Reflection.Missing.Value)
                        Else
                            g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1184) " & ex.Message, t_CurrentResult)
                        End If
                    End Try

                    ' The new collection replaces the finished one, and the method returns False
                    ' so polling continues.
                    objPklCol = objDistiller.CreatePeakLists(objDSC.Scans)
                    Exit Function

                Else
                    'complete
                    g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "End Mascot Distiller processing", t_CurrentResult)
                    ' Objects are freed before the file checks, so no code after this point can
                    ' reach the API objects.
                    my_job_processing = False
                    DestroyDistillerObjects()

                    Using MDBase As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)

                        Dim file_table As New DaemonFileTable(MDBase, uID)

                        If System.IO.File.Exists(MungFilePath(my_data_path, Extension)) Then

                            ' Output of 3 bytes or less counts as empty. A non-empty file becomes
                            ' both the upload path and the row's peak_list, stored as a UNC path.
                            If New System.IO.FileInfo(MungFilePath(my_data_path, Extension)).Length > 3 Then
                                ' We are allowing for a CF/LF EOF here - not ideal!

                                ' Check we only have one output file
                                ' and presume here that we haven't actually
                                ' renamed it - so it shoulld be called
                                ' (e.g.) "sample.raw" thus we'll set the
                                ' import path to "sample.mgf" here

                                upload_path = MungFilePath(my_data_path, Extension)
                                ' The UNC form of the path is the one stored in the database row.
                                t_CurrentFile.peak_list = UNCPath.GetUNCPath(MungFilePath(my_data_path, Extension)).UNCName
                                If Not TryToUpdateRow(file_table, t_CurrentFile) Then
                                    ServiceDistiller = AbandonDistiller()
                                    Exit Function
                                End If

                            Else
                                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1123) Empty MGF from Mascot Distiller (check parameters)", t_CurrentResult)
                                ' When output is empty or missing, next_action is cleared and the
                                ' next check waits no_data_delay, counted in seconds. OADate is in
                                ' days, so 600 seconds adds 600/3600/24, about 0.0069 days, which
                                ' is 10 minutes.
                                t_CurrentFile.next_action = dtYearZero
                                If Not TryToUpdateRow(file_table, t_CurrentFile) Then
                                    ServiceDistiller = AbandonDistiller()
                                    Exit Function
                                End If
                                ' Also reached when the row update succeeds; only the update
                                ' failure above leaves through AbandonDistiller.
                                Me.next_class_action = Date.FromOADate(DateAndTime.Now.ToOADate + no_data_delay / 3600 / 24)
                            End If
                        Else
                            g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1124) No data from Mascot Distiller (check parameters)", t_CurrentResult)
                            t_CurrentFile.next_action = dtYearZero
                            If Not TryToUpdateRow(file_table, t_CurrentFile) Then
                                ServiceDistiller = AbandonDistiller()
                                Exit Function
                            End If
                            Me.next_class_action = Date.FromOADate(DateAndTime.Now.ToOADate + no_data_delay / 3600 / 24)


                        End If
                        ' When data files are merged, next_action is cleared again even after a
                        ' successful peak-list export.
                        If merge_data_files Then
                            t_CurrentFile.next_action = dtYearZero
                            If Not TryToUpdateRow(file_table, t_CurrentFile) Then
                                ServiceDistiller = AbandonDistiller()
                                Exit Function
                            End If
                        End If

                    End Using

                    ' Declares the output as Mascot generic format, whatever format was chosen at
                    ' position 9.
                    sFormat = "FORMAT=Mascot generic"


                End If

                ServiceDistiller = True
            End If

        Catch ex As Exception

            sErrMsg = "(MDS1067) " & ex.Message

            ' The error number is saved before more calls can change Err; it decides between
            ' waiting and pausing below.
            lErrNumber = Err.Number

            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
            ' The completion branch may already have released the peak lists.
            If Not IsNothing(objPklCol) Then objPklCol.CancelProcessing()
            DestroyDistillerObjects()
            my_job_processing = False


            ' For this error code the file row is reset and retried after the no-data delay
            ' instead of pausing the task.
            If lErrNumber = -2147219416 Then   ' Mascot server not responding
                t_CurrentFile.next_action = dtYearZero
                Using MDBase As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)

                    Dim file_table As New DaemonFileTable(MDBase, uID)

                    If Not TryToUpdateRow(file_table, t_CurrentFile) Then
                        ServiceDistiller = False
                        Exit Function
                    End If

                End Using
                Me.next_class_action = Date.FromOADate(DateAndTime.Now.ToOADate + no_data_delay / 3600 / 24)

            Else
                ' Every other exception clears any pending pause request and pauses the task.
                PleasePause = False
                PauseTask()         ' Otherwise it just hammers the Mascot server
            End If


            ServiceDistiller = False

        End Try

    End Function

    ''' <summary>
    ''' Keeps objAM, so the registered session is reused; everything else is left for
    ''' ImportDistiller to rebuild.
    ''' </summary>
    Protected Overrides Sub DestroyDistillerObjects()
        'free up resources used to talk to Mascot

        On Error Resume Next
        ' Resume Next lets this run when objDSC is already Nothing or a close fails, so the object
        ' references below are still cleared.
        objDSC.CloseAll()
        objDSC = Nothing
        objDistiller = Nothing
        objDSParams = Nothing
        objPklFmtOpts = Nothing
        objPklCol = Nothing

    End Sub

    ''' <summary>
    ''' Always returns False so that callers can return its result directly. Errors from cancelling,
    ''' logging or pausing are ignored.
    ''' </summary>
    Private Function AbandonDistiller() As Boolean

        On Error Resume Next
        'database error - try to kill the task
        objPklCol.CancelProcessing()
        g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "Pausing Mascot Distiller task because of a task database problem", t_CurrentResult)
        PleasePause = False
        PauseTask()
        my_job_processing = False
        On Error GoTo 0

        Return False
    End Function

    ''' <summary>
    ''' Closing frees the handle held by this object; it does not stop the external process, and the
    ''' field is cleared even if Close throws.
    ''' </summary>
    Private Sub CloseQuantHandles()
        'release the exported process handle if it exists

        If m_QuantProc IsNot Nothing Then
            Try
                ' Close is inside a Try so a failure is logged and the field is still reset below.
                m_QuantProc.Close()

            Catch ex As Exception
                g_Log.AddEvent(eError, uID, task_label, my_data_file, String.Format("(MDS1092) Exception on Close Quant Handle: {0}", ex.Message), t_CurrentResult)
            End Try

        End If

        m_QuantProc = Nothing

    End Sub

    ''' <summary>
    ''' Returns True only when the external process has started; the project file must exist first.
    ''' Success sets my_job_quanting so that DistillerQuantitateService takes over the polling.
    ''' </summary>
    Protected Overrides Function DistillerQuantitateInit() As Boolean
        'do any initialisation required to quantitate after or during 
        'a file import. Turns on the background process if any tasks 
        'require it.

        Dim bResult As Boolean = False
        Dim auto_options() As String
        Dim quant_model As String
        Dim local_command_line As String
        Dim auth_options As String
        Dim sErrMsg As String
        Dim sArguments As String
        Dim pinfo As ProcessStartInfo

        Try
            'Check the project file exists to quantitate

            If System.IO.File.Exists(rover_path) = False Then

                sErrMsg = "(MDS1125) Mascot Distiller project file not found: " & rover_path
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try

            End If

            auto_options = Split(filter_options, ",")
            ' Position 11 holds the quantitation model: "0" means import only, "-1" means use the
            ' defaults, and any other value is passed on as the model name.
            quant_model = auto_options(11)

            '------------------------------------------------------------------------------
            'security options
            If DistillerQuantSecurityOK And MascotUserName > "" And MascotPassword > "" Then
                ' The password is added only together with a user name; with security off or no
                ' user name, no credentials are passed.
                auth_options = " -username " & MascotUserName & " -password " & MascotPassword
            ElseIf DistillerQuantSecurityOK And MascotUserName > "" Then
                auth_options = " -username " & MascotUserName
            Else
                auth_options = ""
            End If

            ' Import only is chosen when the model is "0", no quant method is set, the method is
            ' "none", or quantitation is not available; each mode writes its own err and log files
            ' next to the project.
            If quant_model = "0" Or quant_method = "" Or LCase(quant_method) = "none" Or Not DistillerQuantOK Then
                ' Not quantitation - simply import the results into the project
                local_command_line = Chr(34) & System.IO.Path.Combine(myDistillerPath, "MascotDistiller.exe") & Chr(34)

                sArguments = Chr(34) & rover_path & Chr(34) & _
                             " -batch -task_id " & t_CurrentResult.mascot_task_id & _
                             " -e " & Chr(34) & rover_path & ".import.err" & Chr(34) & _
                             " -logfile " & Chr(34) & rover_path & ".import.log" & Chr(34) & _
                             " -loglevel 7" & _
                             auth_options
                ' Recorded so that the service method reads the .import.err file and skips the
                ' export step.
                just_import = True
            Else
                ' "-1" becomes an empty model, so the command line ends up with "-quantitate" and
                ' no model name after it.
                If quant_model = "-1" Then
                    ' Using default options for quantitation...
                    quant_model = ""
                End If

                ' This is a quantitation experiment - do it all in one go...
                local_command_line = Chr(34) & System.IO.Path.Combine(myDistillerPath, "MascotDistiller.exe") & Chr(34)

                sArguments = Chr(34) & rover_path & Chr(34) & _
                             " -batch -quantitate " & quant_model & _
                             " -task_id " & t_CurrentResult.mascot_task_id & _
                             " -e " & Chr(34) & rover_path & ".quant.err" & Chr(34) & _
                             " -logfile " & Chr(34) & rover_path & ".quant.log" & Chr(34) & _
                             " -loglevel 7" & _
                             auth_options

                g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "Begin Mascot Distiller quantitation", t_CurrentResult)
                just_import = False
            End If

            ' The executable path is built with quotes and the window is hidden; the arguments are
            ' always non-empty here, so the guard below always sets them.
            pinfo = New ProcessStartInfo(local_command_line)
            pinfo.WindowStyle = ProcessWindowStyle.Hidden

            If Not String.IsNullOrEmpty(sArguments) Then
                pinfo.Arguments = sArguments
            End If

            Try
                m_QuantProc = System.Diagnostics.Process.Start(pinfo)
            Catch ex As Exception
                sErrMsg = "(MDS1093) Exception executing Distiller for quantitation : " & ex.Message
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try
            End Try

            ' Process.Start can return Nothing without throwing, so that case is logged on its
            ' own.
            If m_QuantProc Is Nothing Then

                sErrMsg = "(MDS1094) Failed to execute Distiller using command line: " & local_command_line
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try

            End If


            ' Set only after a process object has been obtained; every exit path before this line
            ' leaves bResult False.
            my_job_quanting = True

            bResult = True

        Catch ex As Exception
            sErrMsg = "(MDS1082) " & ex.Message
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)

        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Polls the external process until it exits, logs its result, and then stores the project path
    ''' in the result table. Nothing converts to False for a Boolean, so the caller gets False from
    ''' every path.
    ''' </summary>
    Protected Overrides Function DistillerQuantitateService() As Boolean
        'track quantitation progress

        Dim sErrMsg As String = String.Empty

        System.Console.WriteLine(CStr(Now) & " " & uID & " Enter DistillerQuantitateService")
        '----------------------------------------------------------------------------
        ' Check for pause signal  
        Try
            ' On a pause request the handle is released without waiting for the process; the
            ' warning is logged only for quantitation, not for a plain import.
            If PleasePause Then
                my_job_quanting = False
                CloseQuantHandles()

                If just_import = False Then
                    g_Log.AddEvent(eWarning, uID, task_label, my_data_file, "Mascot Distiller quantitation still in progress", t_CurrentResult)
                End If
                PleasePause = False
                PauseTask()
                Exit Function
            End If

            ' Check if quantitation has finished...
            If m_QuantProc.HasExited = False Then
                ' While the process is still running, the method returns before the result-table
                ' update further down.
                Exit Function
            End If

            ' Quant has complete...
            ' Look for error logs...
            If m_QuantProc.ExitCode = 0 Then

                ' Exit code 0 counts as success; export runs only for quantitation, and only when
                ' insight_integration is positive.
                If Not just_import Then
                    ' Done - log that...
                    g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "End Mascot Distiller quantitation", t_CurrentResult)

                    ' Export data if we want...
                    If insight_integration > 0 Then
                        DistillerQuantitateExport()
                    End If
                End If

            Else
                ' Find error file(s) and read to get error message
                ' And log - flagging failure
                sErrMsg = ""
                ' Only the first line of the matching err file becomes the logged message.
                If just_import Then
                    If System.IO.File.Exists(rover_path & ".import.err") Then
                        Using reader As New System.IO.StreamReader(String.Format("{0}.import.err", rover_path))
                            sErrMsg = reader.ReadLine
                        End Using


                        g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1127) Mascot Distiller search import error: " & sErrMsg, t_CurrentResult)
                    End If

                Else
                    If System.IO.File.Exists(rover_path & ".quant.err") Then

                        Using reader As New System.IO.StreamReader(String.Format("{0}.quant.err", rover_path))
                            ' The reader is closed before logging, so the err file is not held
                            ' open.
                            sErrMsg = reader.ReadLine
                        End Using

                        g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1128) Mascot Distiller quantitation error: " & sErrMsg, t_CurrentResult)
                    End If
                End If

                '
                ' Just in case...
                '
                If sErrMsg = "" Then
                    ' Covers a non-zero exit with no err file or an empty first line, so every
                    ' failure logs at least the exit code.
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1129) Mascot Distiller exited with code " & m_QuantProc.ExitCode & " but no error message.", t_CurrentResult)
                End If

            End If

            ' Reached after both success and failure, and ends quant tracking either way.
            my_job_quanting = False
            CloseQuantHandles()

        Catch ex As Exception
            sErrMsg = "(MDS1083) " & ex.Message
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
            my_job_quanting = False
            CloseQuantHandles()
            Exit Function

        End Try


        'update the distiller project file into the results database
        If System.IO.File.Exists(Me.rover_path) Then
            ' The project path is stored in UNC form on the current result row once the process
            ' has exited, whatever its exit code.
            Me.t_CurrentResult.distiller_project = UNCPath.GetUNCPath(Me.rover_path).UNCName

            Using dbase As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim result_table As New DaemonResultTable(dbase)
                Try
                    ' Errors from this database update are swallowed, so a failure here never
                    ' changes the method's result.
                    _TryToUpdateRow(result_table, Me.t_CurrentResult)
                Catch ex As Exception
                    'ignore
                End Try

            End Using
        End If

        ' Nothing converts to False, the same value as the early exits above.
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the executable to write quantitation results to a ".quant.xml" file beside the project,
    ''' and waits for it to finish, so the calling poll is blocked until the export is done.
    ''' </summary>
    Private Sub DistillerQuantitateExport()
        'Export the quantitation results to XML

        Dim export_process As System.Diagnostics.Process
        Dim sErrMsg As String
        Dim sArguments As String
        Dim local_command_line As String
        Dim auth_options As String

        '------------------------------------------------------------------------------
        'Check the project file exists to quantitate
        If System.IO.File.Exists(Me.rover_path) = False Then

            sErrMsg = "(MDS1130) Mascot Distiller project file not found: " & Me.rover_path
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
            Exit Sub

        End If

        '------------------------------------------------------------------------------
        'security options
        If DistillerQuantSecurityOK And MascotUserName > "" And MascotPassword > "" Then
            auth_options = " -username " & MascotUserName & " -password " & MascotPassword
        ElseIf DistillerQuantSecurityOK And MascotUserName > "" Then
            auth_options = " -username " & MascotUserName
        Else
            auth_options = ""
        End If

        ' This is a quantitation experiment - do it all in one go...
        local_command_line = Chr(34) & System.IO.Path.Combine(myDistillerPath, "MascotDistiller.exe") & Chr(34)
        ' Export uses the same credential rules as DistillerQuantitateInit, with its own export
        ' err and log files.
        sArguments = Chr(34) & Me.rover_path & Chr(34) & _
                            " -batch -quantout " & _
                            Chr(34) & Me.rover_path & ".quant.xml" & Chr(34) & _
                            " -task_id " & t_CurrentResult.mascot_task_id & _
                            " -e " & Chr(34) & Me.rover_path & ".export.err" & Chr(34) & _
                            " -logfile " & Chr(34) & Me.rover_path & ".export.log" & Chr(34) & _
                            " -loglevel 7" & _
                            auth_options

        ' Open a process to start exporting the data...

        Dim pinfo As New ProcessStartInfo(local_command_line)
        pinfo.WindowStyle = ProcessWindowStyle.Hidden

        If Not String.IsNullOrEmpty(sArguments) = True Then
            pinfo.Arguments = sArguments

        End If

        export_process = Nothing

        Try
            ' WaitForExit blocks until the export process ends; its exit code is not read here, so
            ' the success message below depends only on the process having run.
            export_process = System.Diagnostics.Process.Start(pinfo)
            ' This should mean that we've started the app - now wait for it to finish...

            export_process.WaitForExit()
            export_process.Close()

        Catch ex As Exception
            sErrMsg = "(MDS1095) Exception trying to export Distiller quantitation results: " & ex.Message
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
            Exit Sub

        End Try

        ' Did that work...?
        If export_process Is Nothing Then
            ' We failed - exit
            sErrMsg = "(MDS1096) Failed to export Distiller quantitation results. See " & _
                      Me.rover_path & ".export.err for details."
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)

        Else
            ' Presume we suceeded...
            g_Log.AddEvent(eInformation, uID, task_label, my_data_file, "Mascot Distiller quantitation results exported to XML", t_CurrentResult)

        End If

    End Sub

#Region "DESIGN PATTERNS - rough draft"
    ''' <summary>
    ''' Writes a search-status entry for Status.TaskId into the project file. Returns True only
    ''' after the project has been opened, checked for daemon ownership, updated and closed; any
    ''' early exit leaves the result False.
    ''' </summary>
    Protected Overrides Function UpdateDistillerSearchStatus(ByRef Status As DISTILLER_STATUS_INFO) As Boolean

        Dim rover_project As mdroapi.MDROProject
        Dim prl As mdroapi.MDROProjectIOStream
        Dim sErrMsg As String

        Dim mdro_pjmgr As New mdroapi.MDROProjectManager
        Dim oMSS As New mdroapi.MascotSearchStatus
        Dim oMSSC As New mdroapi.MascotSearchStatusCollection

        Try
            UpdateDistillerSearchStatus = False

            'Verify exists
            If System.IO.File.Exists(Me.rover_path) = False Then

                sErrMsg = "(MDS1136) Mascot Distiller project file not found: " & Me.rover_path
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try

            End If

            Try
                mdro_pjmgr.Session = objAM
            Catch ex2 As Exception
                g_Log.AddEvent(eError, uID, task_label, my_data_file, "(MDS1099) " & ex2.Message, t_CurrentResult)
            End Try

            ' The project is opened with mode value 0; the Err test below then decides whether to
            ' go on.
            rover_project = mdro_pjmgr.Open(Me.rover_path, _
                                            0)
            If Not Err.Number = 0 Then
                sErrMsg = "(MDS1137) " & Err.Number & " " & Err.Description & " when trying to open Mascot Distiller project file " & Me.rover_path

                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Err.Clear()
                Exit Try
            End If

            ' Only a project whose controller is the daemon is updated; ServiceDistiller takes
            ' that control when it creates the project.
            If rover_project.ControllerId <> mdroProjectCtlrId_e.mdroProjectCtlrIdDaemon Then

                sErrMsg = "(MDS1138) Mascot Daemon is not the owner of Mascot Distiller project file " & Me.rover_path
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try

            End If

            'open searchstatus object in project file if exists
            Try
                ' A project with no search-status stream ends up in the empty Catch below, and an
                ' empty collection is then saved with just this task's entry.
                prl = rover_project.OpenStream(mdroApi.mdroProjectOpenMode_e.mdroProjectOpenModeRead, mdroApi.mdroProjectStm_e.mdroProjectStmSearchStatus)
                oMSSC.LoadFromStream(prl)
                prl.Close()


                If Err.Number = 0 Then

                    'check if a previous status entry exists for the task id being resubmitted and delete from object
                    oMSS = oMSSC.ItemByTaskID(Status.TaskId)

                    If Err.Number = 0 Then
                        ' The existing entry is removed but oMSS still refers to it, so fields not
                        ' supplied below keep their old values when it is added again.
                        oMSSC.Remove(oMSS)
                    Else
                        'OK
                    End If
                Else
                    'no search status in project
                End If
            Catch ex As Exception
                'file could not be loaded for whatever reason
            End Try


            'treat search engine returned values according to the Distiller requirements
            'only set value when provided by Search Status Info structure
            If Not Status.TaskId = "" Then oMSS.TaskId = Status.TaskId
            ' Empty strings and a zero error code mean "not supplied", so these fields are only
            ' set when a value is given.
            If Not Status.Title = "" Then oMSS.Title = Status.Title
            If Not Status.Server = "" Then oMSS.Server = Status.Server
            If Not Status.ResultsFile = "" Then oMSS.ResultsFile = Status.ResultsFile
            If Not Status.ErrorCode = 0 Then oMSS.ErrorCode = CInt(Status.ErrorCode)
            If Not Status.StatusMsg = "" Then oMSS.StatusMsg = Status.StatusMsg
            If Not Status.SubmittedAt = "" Then oMSS.SubmittedAt = Status.SubmittedAt

            'add task status information to search status collection
            oMSSC.Add(oMSS)

            'save search status
            prl = rover_project.OpenStream(mdroApi.mdroProjectOpenMode_e.mdroProjectOpenModeWrite, mdroApi.mdroProjectStm_e.mdroProjectStmSearchStatus)
            ' The stream is written and closed before the project itself is saved.
            oMSSC.SaveToStream(prl)
            prl.Close()

            If Not Err.Number = 0 Then
                sErrMsg = "(MDS1139) " & Err.Number & " " & Err.Description & " when trying to add status to Mascot Distiller project file " & Me.rover_path

                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                Exit Try
            End If

            Try
                ' A failed save is logged through either the Err test or the Catch, and the
                ' project is still closed afterwards.
                rover_project.Save()

                If Not Err.Number = 0 Then
                    sErrMsg = "(MDS1140) " & Err.Number & " " & Err.Description & " when trying to save Mascot Distiller project file " & Me.rover_path
                    g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
                End If
            Catch ex As Exception
                sErrMsg = "(MDS1180) " & ex.Message & " when trying to save Mascot Distiller project file " & Me.rover_path
                g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)
            End Try


            rover_project.Close()
            rover_project = Nothing
            mdro_pjmgr = Nothing

            ' Reached even after a logged save failure, so True means the update was attempted,
            ' not that the save worked.
            Return True

        Catch ex As Exception
            sErrMsg = "(MDS1077) " & ex.Message
            g_Log.AddEvent(eError, uID, task_label, my_data_file, sErrMsg, t_CurrentResult)

        End Try

    End Function

#End Region

End Class
