Imports System.Environment
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.AccessControl
Imports MascotLib


''' <summary>
''' Members of this module are shared by the whole process, so values set by LoadPreferences and
''' TestForDistiller are read directly by every other caller.
''' </summary>
Module modGlobal

    ''' <summary>
    ''' The separator as a String, so that it can be joined to paths with &amp; instead of going
    ''' through Path.Combine.
    ''' </summary>
    Public DirSepChar As String = Path.DirectorySeparatorChar.ToString()

    ''' <summary>
    ''' LoadPreferences first sets this to a default folder under CommonApplicationData, then
    ''' replaces it if the store holds an AppDataPath value.
    ''' </summary>
    Public myAppDataPath As String
    Public myComputerName As String
    Public myUserName As String

    Public Const ThisApp As String = "Mascot Daemon Engine"

    ''' <summary>
    ''' IsCmdArgSet indexes its argument with UBound and (i), so this is expected to hold an array
    ''' of argument strings; when it holds anything else, IsCmdArgSet simply reports False.
    ''' </summary>
    Public CmdArgs As Object

    ''' <summary>
    ''' LoadPreferences derives this from the default application data folder before it reads the
    ''' store, so a stored AppDataPath does not move it; only a stored PeakListRoot does.
    ''' </summary>
    Public peak_list_root As String
    Public insight_integration As Integer
    Public default_mascot_url As String
    Public use_batch_mode As Integer
    Public command_line_mode As Integer
    ''' <summary>
    ''' Built by LoadPreferences. For engines other than VistaDB it is the plain concatenation of
    ''' the ODBC settings and includes the decrypted password; only a masked copy is ever logged.
    ''' </summary>
    Public strADOConnect As String
    ''' <summary>
    ''' Holds a MascotDataAccess.MascotDBConnection.eDbEngine value, copied from the OdbcDbEngine
    ''' setting; zero when that setting is absent.
    ''' </summary>
    Public iOdbcDbEngine As Integer

    ' In service mode the following relate to the db.
    ' In application mode they are set from the interactive form.
    ' All timings are in seconds.
    Public timer_tick_delay As Short ' checking for new data
    Public no_data_delay As Short ' checking for new data
    Public locked_out_delay As Short ' task queue full at the Mascot server
    Public monitor_action_delay As Short ' time between monitor action polls
    Public follower_action_delay As Short ' time between follower action polls

    Public Const dtYearZero As Date = #1/1/2001 1:01:01 AM#

    Public ShuttingDown As Boolean

    Public colJobs As Collection
    Public TaskIndex As Short = 0

    Public Const TaskLabelNone As String = "--- None ---"
    ''' <summary>
    ''' Also used as a folder name when TestForDistiller builds its default executable path.
    ''' </summary>
    Public Const TaskLabelDistiller As String = "Mascot Distiller"

    Public DistillerAvailable As Boolean
    ''' <summary>
    ''' Built by TestForDistiller by joining the parts of the library's Version array with dots, for
    ''' example {2, 7, 1} becomes "2.7.1".
    ''' </summary>
    Public sDistillerVersion As String
    ''' <summary>
    ''' TestForDistiller first holds the full executable path here, then reduces it to the
    ''' containing directory once the file is found.
    ''' </summary>
    Public myDistillerPath As String
    ''' <summary>
    ''' Set only when the /features output contains both "2.2.1" and "2.2.3".
    ''' </summary>
    Public DistillerQuantOK As Boolean
    Public DistillerSearchOK As Boolean
    ''' <summary>
    ''' Set when the executable's four-part version, with each part weighted by 1000, reaches
    ''' 2003001101.
    ''' </summary>
    Public DistillerQuantSecurityOK As Boolean
    Public MultiSiteMods As Boolean

    ' Mascot data sources (i.e. JDF file to be converted to peak list format):
    Public Const mdroDataSourceFormatText As Int16 = &H0
    Public Const mdroDataSourceFormatAnalyst As Int16 = &H1
    Public Const mdroDataSourceFormatMasslynx As Int16 = &H2
    Public Const mdroDataSourceFormatVoyager As Int16 = &H3
    Public Const mdroDataSourceFormatXcalibur As Int16 = &H4
    Public Const mdroDataSourceFormatBrukerTof As Int16 = &H5
    Public Const mdroDataSourceFormatBrukerTrap As Int16 = &H6
    Public Const mdroDataSourceFormatKratos As Int16 = &H7
    Public Const mdroDataSourceFormatLCMSSolution As Int16 = &H8
    Public Const mdroDataSourceFormatAgilentTrap As Int16 = &H9
    Public Const mdroDataSourceFormatMzXML As Int16 = &HA
    Public Const mdroDataSourceFormatAgilentTof As Int16 = &HB
    Public Const mdroDataSourceFormatBrukerBAF As Int16 = &HC
    Public Const mdroDataSourceFormatAgilentQTof As Int16 = &HD
    Public Const mdroDataSourceFormatMzML As Int16 = &HE
    Public Const mdroDataSourceFormatMasslynxMSE As Int16 = &HF

    ' Mascot peak list formats
    Public Const mdroPeakListFormatMGF As Int16 = &H0
    Public Const mdroPeakListFormatComprehensive As Int16 = &H1
    Public Const mdroPeakListFormatDTA As Int16 = &H2
    Public Const mdroPeakListFormatMZData As Int16 = &H3

    ' Temporal location in a specified data file.
    Public Const mdroUnitsScanNumber As Int16 = &H0
    Public Const mdroUnitsSeconds As Int16 = &H3
    Public Const mdroUnitsMinutes As Int16 = &H4

    ' Processing status
    Public Const mdroProcessingStatusUnknown As Int16 = -1
    Public Const mdroProcessingStatusInProgress As Int16 = &H0
    Public Const mdroProcessingStatusCompleted As Int16 = &H1
    Public Const mdroProcessingStatusCancelled As Int16 = &H2
    Public Const mdroProcessingStatusError As Int16 = &H3

    ' Mass types
    Public Const mdroMassTypeMZ As Int16 = &H0
    Public Const mdroMassTypeMHPlusNeg As Int16 = &H1
    Public Const mdroMassTypeMr As Int16 = &H2

    ' Flags for and IDaemonResultsInput object
    Public Const mdroStmOpFlagRead As Int16 = &H1
    Public Const mdroStmOpFlagWrite As Int16 = &H2

    ' Flags for ADODB.Stream
    Public Const stmobjFileModeFlagRead As Int16 = &H1
    ''' <summary>
    ''' Each of these flags is a distinct bit from 1 to 128, so modes can be combined with Or; for
    ''' example, Read Or Write gives 3.
    ''' </summary>
    Public Const stmobjFileModeFlagWrite As Int16 = &H2
    Public Const stmobjFileModeFlagAppend As Int16 = &H4
    Public Const stmobjFileModeFlagTruncate As Int16 = &H8
    Public Const stmobjFileModeFlagCreate As Int16 = &H10
    Public Const stmobjFileModeFlagNewOnly As Int16 = &H20
    Public Const stmobjFileModeFlagAddBOM As Int16 = &H40
    Public Const stmobjFileModeFlagBinary As Int16 = &H80

    ' Flags for manipulating projects
    Public Const mdroProjectFlagReadOnly As Int16 = &H1
    Public Const mdroProjectFlagOverwrite As Int16 = &H4

    ' Used by a OpenJobStream call to identify the purpose of the new
    ' stream object
    Public Const mdroProjectStmFlagRead As Int16 = &H1
    Public Const mdroProjectStmFlagWrite As Int16 = &H2

    Public Const mdroProjectStmProcOpts As Int16 = &H0
    Public Const mdroProjectStmPeakLists As Int16 = &H1
    Public Const mdroProjectStmSearchStatus As Int16 = &H2
    Public Const mdroProjectStmRover As Int16 = &H4 '*obsolete

    ' Controller's identifier
    Public Const mdroProjectCtlrIdNone As Int16 = &H0
    Public Const mdroProjectCtlrIdDaemon As Int16 = &H1
    Public Const mdroProjectCtlrIdRover As Int16 = &H2 '*obsolete

    Public Const mdroNoDissociationValue As Long = -1
    Public Const mdroUnknownDissociation As Long = 0
    Public Const mdroCollisionInducedDissociation As Long = 1000133
    Public Const mdroBeamTypeCID As Long = 1000422
    Public Const mdroHigherEnergyBeamTypeCID As Long = 1002481
    Public Const mdroTrapTypeCID As Long = 1002472
    Public Const mdroPlasmaDesorption As Long = 1000134
    Public Const mdroPostSourceDecay As Long = 1000135
    Public Const mdroSurfaceInducedDissociation As Long = 1000136
    Public Const mdroBlackbodyInfraredRadiativeDissociation As Long = 1000242
    Public Const mdroElectronCaptureDissociation As Long = 1000250
    Public Const mdroInfraredMultiphotonDissociation As Long = 1000262
    Public Const mdroSustainedOffResonanceIrradiation As Long = 1000281
    Public Const mdroLowEnergyCollisionInducedDissociation As Long = 1000433
    Public Const mdroPhotoDissociation As Long = 1000435
    Public Const mdroElectronTransferDissociation As Long = 1000598
    Public Const mdroPulsedQDissociation As Long = 1000599
    Public Const mdroInSourceCollisionInducedDissociation As Long = 1001880
    Public Const mdroLIFT As Long = 1002000

    ' from mascot-smtpc.exe header file
    Public Const SECTASK_DAEMONCLIENT As Int16 = 19&
    Public Const SECTASK_UPLOAD_DISTILLER_XML As Integer = 27&

    ''' <summary>
    ''' A value type: assigning one instance to another copies each field, but the lines array is a
    ''' reference, so both copies point at the same array.
    ''' </summary>
    Public Structure RESULT_INFO
        Public file As String
        Public release As String
        Public queries As Integer
        Public num_hits As Integer
        Public h1 As String
        Public h1_text As String
        Public reptype As String
        Public sigscoreprot As Double
        Public selectpeptides As Int16
        Public resultsperlscript As String
        Public resultsUrl As String
        Public exportpath As String
        Public lines() As String
    End Structure

    Public Structure DISTILLER_STATUS_INFO
        Public TaskId As String
        Public Title As String
        Public Server As String
        Public ResultsFile As String
        Public SubmittedAt As String
        Public StatusMsg As String
        Public ErrorCode As Long
    End Structure

    ' Submission state of a file while a job works on it (DaemonFileRow.state)
    Public Enum eJobStates
        SUBMITTING = 1
    End Enum

    ''' <summary>
    ''' Filled field by field by LoadPreferences from the OdbcDb* settings; any setting that is
    ''' absent leaves its field as Nothing. No separators are inserted between the fields when they
    ''' are joined, so any keyword or delimiter must be part of the stored value itself.
    ''' </summary>
    Public Structure ODBC_CONNECTION_PARAMS
        Public engine As Integer
        Public driver As String
        Public user As String
        Public password As String
        Public database As String
        Public server As String
        Public port As String
        Public additional As String
    End Structure

    ''' <summary>
    ''' Returns a change-notification handle, or INVALID_HANDLE_VALUE on failure; the handle is
    ''' waited on with WaitForSingleObject, re-armed with FindNextChangeNotification after each
    ''' signal, and released with FindCloseChangeNotification.
    ''' </summary>
    Public Declare Function FindFirstChangeNotification Lib "kernel32" _
            Alias "FindFirstChangeNotificationA" _
            (ByVal lpPathName As String, ByVal bWatchSubtree As Integer, _
            ByVal dwNotifyFilter As Integer) As Integer
    Public Declare Function FindCloseChangeNotification Lib "kernel32" (ByVal hChangeHandle As Integer) As Integer
    Public Declare Function FindNextChangeNotification Lib "kernel32" (ByVal hChangeHandle As Integer) As Integer
    ''' <summary>
    ''' Returns WAIT_OBJECT_0 when the handle is signalled before dwMilliseconds elapse.
    ''' </summary>
    Public Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

    ' GenerateCIMResponse and NodeLockValues are exposed by cimhlpr.dll
    ' and are requested by ordinal.
    Private Declare Function GenerateCIMResponse Lib "cimhlpr.dll" Alias "#1" _
        (ByVal uuid As Object, ByVal primer As Object, ByRef response As Object, _
        ByRef retCode As Integer) As Integer

    Private Declare Function NodeLockValues Lib "cimhlpr.dll" Alias "#2" _
        (ByRef value1 As Object, ByRef value2 As Object, ByRef value3 As Object) As Integer

    ''' <summary>
    ''' These bits are combined with Or to build the dwNotifyFilter argument of
    ''' FindFirstChangeNotification.
    ''' </summary>
    Public Const FILE_NOTIFY_CHANGE_FILE_NAME As Integer = &H1
    Public Const FILE_NOTIFY_CHANGE_DIR_NAME As Integer = &H2
    Public Const FILE_NOTIFY_CHANGE_ATTRIBUTES As Integer = &H4
    Public Const FILE_NOTIFY_CHANGE_SIZE As Integer = &H8
    Public Const FILE_NOTIFY_CHANGE_LAST_WRITE As Integer = &H10
    Public Const FILE_NOTIFY_CHANGE_LAST_ACCESS As Integer = &H20
    Public Const FILE_NOTIFY_CHANGE_CREATION As Integer = &H40
    Public Const FILE_NOTIFY_CHANGE_SECURITY As Integer = &H100
    Public Const INVALID_HANDLE_VALUE As Integer = (-1)
    Public Const WAIT_OBJECT_0 As Integer = 0
    Public Const FILE_ACTION_ADDED As Integer = 1
    Public Const ERROR_INVALID_FUNCTION As Integer = 1

    ' from Shell Ex help desktop.chm
    Public Declare Function FindExecutable Lib "shell32.dll" _
        Alias "FindExecutableA" (ByVal lpFile As String, _
        ByVal lpDirectory As String, _
        ByVal lpResult As String) As Integer

    ' --------------------------------------------------------------------
    Public Function LoadPreferences() As Boolean

        ' Defaults are assigned first and then overwritten by each recognised key, so a key
        ' missing from the store keeps its default. The function returns True only after the
        ' database probe; an empty store, a bad or missing BaseUrl, or any exception gives False.
        ' A CInt or CShort on text that is not numeric, or that is out of range, throws into the
        ' outer Catch, which logs MDS1042.
        Dim sErr As String = String.Empty
        Try

            ' Create defaults in the registry if the registry keys/values do not exist
            Dim objPref As New MascotLib.PreferenceStore(MascotLib.PreferenceStore.eArea.eUser, "Preferences", False)
            ' An empty dictionary means that nothing was read from the Preferences area, and
            ' nothing below can be configured without it.
            Dim AllSettings As MascotLib.StringDictionary = objPref.GetAllSettings()
            If AllSettings.Count() = 0 Then

                MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1187) Unable to load preferences from registry.", _
                                        True)
                Return False
            End If

            '
            ' Mascot server installation to use remotely
            MascotLib.Utilities.InetTimeOut = 300
            ' The internet defaults are set before the loop for the same reason as the other
            ' defaults: any of TimeOut, AccessType, Proxy or Protocol missing from the store keeps
            ' the value written here.
            MascotLib.Utilities.InetAccessType = 0

            MascotLib.Utilities.InetProxy = ""
            MascotLib.Utilities.InetProtocolMinor = 0

            myAppDataPath = Path.Combine(GetFolderPath(SpecialFolder.CommonApplicationData), "QuasaNix", "Mascot Daemon")
            peak_list_root = Path.Combine(myAppDataPath, "MGF")
            insight_integration = 0
            use_batch_mode = 1
            command_line_mode = 1

            ' Delays are in seconds: 10 for the timer tick and for no data, and 60 for lock-out
            ' and for the monitor and follower polls.
            timer_tick_delay = 10
            no_data_delay = 10
            locked_out_delay = 60 * 1
            monitor_action_delay = 60 * 1
            follower_action_delay = 60 * 1

            ' If authentication is required at the Mascot server or a proxy then
            ' hook these variables up to the Elan Connection string. For the
            ' moment they are zero length strings.
            MascotLib.Utilities.MascotUserName = ""
            MascotLib.Utilities.MascotPassword = ""
            MascotLib.Utilities.ProxyUserName = ""
            MascotLib.Utilities.ProxyPassword = ""
            MascotLib.Utilities.WebUserName = ""
            MascotLib.Utilities.WebPassword = ""

            Dim KeyName, Setting As String
            ' Loop through each known key/value pair and set the default in this module.
            Dim ODBC As New ODBC_CONNECTION_PARAMS()

            ' Keys that no Case matches are ignored. The order of processing follows the
            ' dictionary's own key order, which only matters for BaseUrl, because a bad BaseUrl
            ' returns before any later keys are read.
            For Each KeyName In AllSettings.Keys
                Setting = AllSettings(KeyName)

                Select Case KeyName

                    Case "BaseUrl"
                        If Setting.Length() < 15 Or Not (Setting.StartsWith("http://") Or Setting.StartsWith("https://")) Then
                            sErr = "(MDS1175) Mascot URL must start with http:// or https://"
                            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, _
                                         False)
                            Return False

                        Else
                            default_mascot_url = Setting
                        End If


                    Case "PeakListRoot"
                        peak_list_root = MascotLib.Utilities.GetLocalName(Setting)

                    Case "AppDataPath"
                        myAppDataPath = MascotLib.Utilities.GetLocalName(Setting)

                    Case "InsightIntegration"
                        insight_integration = CInt(Setting)

                    Case "UseBatchMode"
                        use_batch_mode = CInt(Setting)

                    Case "CommandLineMode"
                        command_line_mode = CInt(Setting)


                    Case "TimeOut"
                        MascotLib.Utilities.InetTimeOut = CInt(Setting)
                    Case "AccessType"
                        MascotLib.Utilities.InetAccessType = CShort(Setting)
                    Case "Proxy"
                        MascotLib.Utilities.InetProxy = Setting
                    Case "Protocol"
                        MascotLib.Utilities.InetProtocolMinor = CInt(Setting)


                    Case "OdbcDbEngine"
                        ODBC.engine = CInt(Setting)
                    Case "OdbcDbDriver"
                        ODBC.driver = Setting
                    Case "OdbcDbUser"
                        ODBC.user = Setting
                    Case "OdbcDbPassword"
                        ODBC.password = MascotLib.Utilities.Decrypt(Setting)
                    Case "OdbcDbDatabase"
                        ODBC.database = Setting
                    Case "OdbcDbServer"
                        ODBC.server = Setting
                    Case "OdbcDbPort"
                        ODBC.port = Setting
                    Case "OdbcDbAdditional"
                        ODBC.additional = Setting

                    ' Instance values - not global
                    Case "TimerTick"
                        ' CShort raises an overflow for values above 32767; the outer Catch then
                        ' makes the whole load return False.
                        timer_tick_delay = CShort(Setting)
                    Case "NoDataDelay"
                        no_data_delay = CShort(Setting)
                    Case "LockedOutDelay"
                        locked_out_delay = CShort(Setting)
                    Case "MonitorActionDelay"
                        monitor_action_delay = CShort(Setting)
                    Case "FollowerActionDelay"
                        follower_action_delay = CShort(Setting)

                    Case "MascotUserName"
                        MascotLib.Utilities.MascotUserName = Setting
                    Case "MascotPassword"
                        MascotLib.Utilities.MascotPassword = MascotLib.Utilities.Decrypt(Setting)
                    Case "ProxyUserName"
                        MascotLib.Utilities.ProxyUserName = Setting
                    Case "ProxyPassword"
                        MascotLib.Utilities.ProxyPassword = MascotLib.Utilities.Decrypt(Setting)
                    Case "WebUserName"
                        MascotLib.Utilities.WebUserName = Setting
                    Case "WebPassword"
                        MascotLib.Utilities.WebPassword = MascotLib.Utilities.Decrypt(Setting)

                    Case "ParametersFromFile"
                        ' Any stored value other than "0", including empty text, turns the flag
                        ' on.
                        MascotLib.Utilities.g_bparametersFromFile = CBool(IIf(Setting = "0", False, True))
                    Case "CopyEventLogToTable"
                        MascotLib.Utilities.g_bEventsToTable = CBool(IIf(Setting = "0", False, True))


                End Select
            Next

            ' A module-level String starts as Nothing, and VB's = treats Nothing as equal to "",
            ' so a store with no BaseUrl key fails here on the first call. On a later call, the
            ' URL kept from the previous load is used instead.
            If default_mascot_url = "" Then
                sErr = "(MDS1176) No default Mascot URL in registry"
                MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, _
                  False)
                Return False
            End If

            ' Quick connection test to Mascot server to get Mascot version number
            Dim oHre As New MascotLib.HttpRequestResponse("", default_mascot_url & "client.pl?version", ThisApp)

            iOdbcDbEngine = ODBC.engine

            ' VistaDB only needs the database field. Example: a database value of tasks.vdb gives
            ' the string data source='tasks.vdb', and the other ODBC fields are ignored.
            If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then
                Dim sb As New StringBuilder
                sb.Append("data source='")
                sb.Append(ODBC.database)
                sb.Append("'")

                strADOConnect = sb.ToString()

                MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, 0, " ", " ", "Using embedded VistaDB database: " + ODBC.database, False)
            Else
                ' Note that this string can and will contain a password, so don't assign 
                ' it to a global variable that might appear in trace or debug messages.
                Dim sb As New StringBuilder
                ' The fields are appended in a fixed order (driver, user, password, database,
                ' server, port, additional), and each field's own text supplies the keywords and
                ' delimiters.
                sb.Append(ODBC.driver)
                sb.Append(ODBC.user)
                sb.Append(ODBC.password)
                sb.Append(ODBC.database)
                sb.Append(ODBC.server)
                sb.Append(ODBC.port)
                sb.Append(ODBC.additional)

                strADOConnect = sb.ToString()
                ' Mask password in connection string
                If ODBC.password > "" Then
                    Dim iEqualsPos As Integer = ODBC.password.IndexOf("="c)
                    Dim strPassword As String = ODBC.password.Substring(iEqualsPos + 1, ODBC.password.Length() - iEqualsPos - 2)
                    Dim strPasswordMasked As String = ODBC.password.Replace(strPassword, "******")
                    sb.Replace(ODBC.password, strPasswordMasked)
                End If
                MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, 0, " ", " ", "Database connection string: " + sb.ToString(), False)
            End If

            ' The connection exists only to probe the schema and is disposed when the Using block
            ' ends.
            Using objMasterConnection As New MascotDataAccess.MascotDBConnection(strADOConnect, iOdbcDbEngine)
                ' Test that current dataspace configuration is up-to-date
                Dim dt As MascotLib.DaemonEventTable = Nothing
                Try
                    ' make a throwaway reference to a table to test the version
                    ' this table is always there in all versions
                    ' you cannot create table definitions here because they depend on the version number
                    ' so see if the table's not there, make the whole thing
                    dt = New MascotLib.DaemonEventTable(objMasterConnection)
                    ' If loading the event table succeeds, the database is treated as usable. Any
                    ' exception leaves dt as Nothing, and the existing log object stays in place.
                    dt.Reload()
                Catch
                    dt = Nothing
                End Try

                If Not dt Is Nothing Then
                    ' The old log is closed before it is replaced, so its output is released
                    ' before the new log, built from the database settings and the
                    ' CopyEventLogToTable flag, is opened for writing.
                    MascotLib.Utilities.g_Log.Close()
                    MascotLib.Utilities.g_Log = New MascotLib.MascotLog( _
                        MascotLib.Utilities.g_bEventsToTable, _
                        strADOConnect, _
                        iOdbcDbEngine)
                    MascotLib.Utilities.g_Log.Open(FileAccess.Write)

                End If
            End Using

            Return True

        Catch ex As Exception
            ' Inside a Catch block, Err reflects the caught exception, so its number and
            ' description describe the failure.
            sErr = "(MDS1042) " & Err.Number & ": " & Err.Description
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, _
                                True)
        Finally

        End Try
        ' Reached only after the Catch has run, because every successful path returns earlier.
        Return False

    End Function

    ' --------------------------------------------------------------------
    ' Test to see if Mascot Distiller has been installed and is licensed

    Public Function TestForDistiller() As Boolean
        ' The checks run in stages: the COM class can be created, the library version is at least
        ' 2.6, the licence challenge is answered by Register and Probe, then the executable is
        ' located and its version and features are read. Once Register and Probe succeed, the
        ' result is True whatever the later steps find; those steps only set myDistillerPath and
        ' the four feature flags.
        Dim bRetVal As Boolean = False
        Dim vValues As Object
        Dim sReply As String
        Dim I As Short
        Dim hResult As Integer
        Dim myBuf As String

        Dim objTest As mdroapi.AgentMgr
        Try
            ' This first instance only tests whether the COM class can be created; it is not used
            ' afterwards.
            objTest = New mdroapi.AgentMgr
        Catch objEx As Exception
            ' can come back Required library MASCOTC_v23.dll or MascotDistillerMedia.dll not licensed (ErrorCode -2147220991)
            If DirectCast(objEx, System.Runtime.InteropServices.COMException).ErrorCode <> -2147221164 Then ' Class not registered (-2147221164)
                ' A class-not-registered error is expected when the library is not installed, so
                ' only other COM errors are logged. Either way, the function returns False.
                MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1107) " + objEx.Message, False)
            End If
            Return bRetVal
        End Try

        Dim objAgentMgr As New mdroapi.AgentMgr
        ' Have the name of the Distiller license library, get it's version number
        Dim objDistiller As New mdroapi.Distiller
        Try
            sDistillerVersion = ""
            vValues = objDistiller.Version
            ' Example: a Version array of {2, 7, 1} builds "2.7.1"; no dot is added after the last
            ' element.
            For I = LBound(vValues) To UBound(vValues)
                sDistillerVersion = sDistillerVersion & vValues(I)
                If I < UBound(vValues) Then sDistillerVersion = sDistillerVersion & "."
            Next I
        Catch ex As Exception
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1108) " + ex.Message, False)
            Return bRetVal
        End Try
        ' Val stops at the second dot, so "2.7.1" gives 2.7 and passes, while "2.5.9" gives 2.5
        ' and is rejected.
        If Val(sDistillerVersion) < 2.6 Then
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, 0, " ", " ", _
                                        "Found unsupported version of Mascot Distiller library (MDRO) version " + sDistillerVersion, False)
            Return bRetVal
        End If
        MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, 0, " ", " ", "Found Mascot Distiller library (MDRO) version " & sDistillerVersion, False)
        ' Now to unlock the Distiller licence
        If Val(sDistillerVersion) >= 2.3 Then
            ' The manager's Context is sent as the primer. If CIMClientResponse fails, it returns
            ' an empty reply, and that reply is still passed to Register below.
            sReply = CIMClientResponse("ff0a27e4-91df-4689-8478-be9cd6808c35", objAgentMgr.Context)
        Else
            sReply = CIMClientResponse("637d2fed-c76b-4f5b-955d-29df6c6a9222", objAgentMgr.Context)
        End If


        Try
            ' Register and then Probe must both succeed; any exception from either one is reported
            ' as a missing licence and gives False.
            objAgentMgr.Register(sReply)
            objAgentMgr.Probe(0)
        Catch ex As Exception
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, 0, " ", " ", _
                                       "Unable to locate a valid product licence for using Mascot Distiller as data import filter", False)
            Return bRetVal
        End Try
        bRetVal = True

        ' Now check for distiller
        myDistillerPath = Path.Combine("C:\", "Program Files", "QuasaNix", TaskLabelDistiller, "MascotDistiller.exe")

        ' FindExecutable writes a null-terminated path into this preallocated buffer. A buffer
        ' still equal to 255 spaces afterwards means that nothing was written.
        myBuf = Strings.Space(255)

        Dim sTmp As String = Path.Combine(My.Application.Info.DirectoryPath, "dummy.rov")
        hResult = FindExecutable(sTmp, Nothing, myBuf)
        If hResult <= 22 Or IsNothing(myBuf) Or myBuf = Strings.Space(255) Then
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eWarning, 0, " ", " ", _
                        "No file association found for Distiller project files (*.rov). Suggest re-installing Distiller.", False)
        Else
            I = CShort(InStr(myBuf, vbNullChar))
            If I > 20 Then
                myDistillerPath = Left(myBuf, I - 1)
            End If
        End If
        ' If the executable is missing, the function returns True with the feature flags left as
        ' they were.
        If Not File.Exists(myDistillerPath) Then
            Return bRetVal
        End If

        ' From here on, myDistillerPath holds only the directory, and the file name is kept
        ' separately for building the command lines.
        Dim sDistillerExe As String = Path.GetFileName(myDistillerPath)
        myDistillerPath = Path.GetDirectoryName(myDistillerPath)

        ' Check feature level
        DistillerQuantOK = False
        ' All four flags are cleared before they are derived again, so a repeated call cannot keep
        ' values from an earlier run.
        DistillerSearchOK = False
        DistillerQuantSecurityOK = False
        MultiSiteMods = False

        ' Have we got a modern enough version of Mascot Distiller?
        If Val(sDistillerVersion) >= 2.3 Then
            sReply = MascotLib.Utilities.GetCommandOutput(Path.Combine(myDistillerPath, sDistillerExe), "/version", True, False, True)
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eInformation, 0, " ", " ", _
                "Found Mascot Distiller Workstation version " + sReply, False)

            ' Do we need to apply a patch to fix a security vulnerability in pre-2.3.1.1101?
            ' Or to fix a problem matching MS/MS data to MS data in pre-2.3.3.1000?
            If Val(sReply) > 0 Then
                ' The padding guarantees at least four parts: "2.3" becomes "2.3.0.0.0", so
                ' indexes 0 to 3 read 2, 3, 0, 0.
                Dim sOctets() As String = Split(sReply + ".0.0.0", ".") ' padding for release with 2 digit rather than 4 digit version number
                If IsArray(sOctets) Then
                    Dim lDistillerVersionNumber As Decimal = ((((Val(sOctets(0)) * 1000) + Val(sOctets(1))) * 1000) + Val(sOctets(2))) * 1000 + Val(sOctets(3))
                    If lDistillerVersionNumber >= 2003001101D Then
                        DistillerQuantSecurityOK = True
                    End If
                    If lDistillerVersionNumber >= 2004003000D Then
                        MultiSiteMods = True
                    End If
                End If
            End If


            ' Quantitation is only checked inside the search branch, so output that contains
            ' "2.2.3" but not "2.2.1" leaves both flags False.
            sReply = MascotLib.Utilities.GetCommandOutput(Path.Combine(myDistillerPath, sDistillerExe), "/features", True, False, True)
            If sReply > "" Then
                If InStr(sReply, "2.2.1") > 0 Then
                    DistillerSearchOK = True
                    If InStr(sReply, "2.2.3") > 0 Then
                        ' Check that the product licence is activated for quantitation
                        DistillerQuantOK = True
                    End If
                End If
            End If
        End If
        Return bRetVal
    End Function

    ' --------------------------------------------------------------------
    Public Function CIMClientResponse(ByVal uuid As String, ByVal primer As String) As String
        ' Calls GenerateCIMResponse, which is resolved by ordinal #1, and returns its response as
        ' a string only when the call returns 0. On any other result it logs the result in hex,
        ' adding the return code after a colon when that code is non-zero, and returns an empty
        ' string. Example: a result of -2147467259 with rc 5 is logged as 80004005:5.
        CIMClientResponse = ""
        Dim rc As Integer = 0
        Dim response As Object = Nothing
        Dim hResult As Object = GenerateCIMResponse(uuid, primer, response, rc)
        If 0 = hResult Then
            CIMClientResponse = CStr(response)
        Else
            Dim myHex As String = Hex(hResult)
            ' append the return code when it is set
            If Not (0 = rc) Then
                myHex = myHex & ":" & CStr(rc)
            End If
            Dim sErr As String = "(MDS1075) " & CStr(-2147220991) & ": CIMClientResponse " & myHex
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
        End If
    End Function

    ' --------------------------------------------------------------------
    Public Function TryToUpdate(ByVal Table As MascotLib.IDaemonDataSource)
        ' A single attempt with no retry: any exception from Utilities._TryToUpdate is logged as
        ' MDS1110 and turned into False.
        Dim bOK As Boolean = True
        Dim sErr As String = ""
        Try
            Utilities._TryToUpdate(Table)
        Catch ex As Exception
            sErr = "(MDS1110) Error updating " & Table.ToString() & " " & ex.Message
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
            bOK = False
        End Try
        TryToUpdate = bOK
    End Function

    ' --------------------------------------------------------------------
    Public Function TryToUpdateRow(ByVal Table As MascotLib.IDaemonDataSource, _
                                       ByVal Row As MascotDataAccess.DaemonDataRecord) As Boolean
        ' Works the same way as TryToUpdate, but for one row, and logs failures as MDS1188.
        Dim bOK As Boolean = True
        Dim sErr As String = ""
        Try
            Utilities._TryToUpdateRow(Table, Row)
        Catch ex As Exception
            sErr = "(MDS1188) Error updating " & Table.ToString() & " " & ex.Message
            MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
            bOK = False
        End Try
        TryToUpdateRow = bOK
    End Function

    ' --------------------------------------------------------------------
    Public Function TryToAddNew(ByVal Table As MascotLib.IDaemonDataSource, ByVal record As MascotDataAccess.DaemonDataRecord) As Integer
        ' Retries until an attempt succeeds or eleven attempts have failed, then returns 0, so
        ' callers must treat 0 as "no record added".
        Dim iID As Integer
        Dim sErr As String = ""
        Dim I As Integer = 0
        Do While True
            Try
                iID = Utilities._TryToAddNew(Table, record)
                Exit Do
            Catch ex As Exception
                I += 1
                ' Only this error, matched without regard to case, waits 60 seconds before the
                ' next attempt; other errors retry at once. Because the wait comes before the
                ' limit check, eleven such failures take about eleven minutes.
                If InStr(ex.Message, "Cannot open any more tables", CompareMethod.Text) <> 0 Then
                    Threading.Thread.Sleep(60 * 1000)
                End If
                If I > 10 Then
                    sErr = "(MDS1111) Error adding record to " & Table.Source & " " & ex.Message
                    MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
                    iID = 0
                    Exit Do
                End If
            End Try
        Loop
        TryToAddNew = iID
    End Function

    ' --------------------------------------------------------------------
    ' In service mode we need to form the connection string for the
    ' Mascot database.
    Function getMascotUrl(ByRef parameter_set As String) As String
        Return ""
    End Function

    ' --------------------------------------------------------------------
    Public Sub DelayTime(ByRef Seconds As Integer)
        ' This routine provides a delay of the given number of seconds
        On Error Resume Next
        ' Waits by spinning while pumping window messages, rather than sleeping. Example: with
        ' TickCount at 1000 and Seconds at 5, the target is 6000. A zero or negative Seconds gives
        ' a target that is not above the current time, so no wait happens. The caller's Seconds is
        ' not changed.
        Dim NewTime As Integer
        Dim I As Integer
        NewTime = Environment.TickCount
        I = NewTime + Seconds * 1000
        If I > NewTime Then
            Do Until Environment.TickCount >= I
                Application.DoEvents()
            Loop
        End If
    End Sub

    ' --------------------------------------------------------------------
    Public Function GetMascotErrorText(ByRef URL As String, ByRef errNum As Short, ByVal taskID As String, ByVal ServerVersion As String) As String
        ' The function's return value is set to "Error n" first, so any failed fetch, or the error
        ' handler, returns that text; for example, errNum 42 gives "Error 42". Servers at version
        ' 2.5.1 or later are asked for the task's last error, falling back to the numeric lookup
        ' when the reply is blank or starts with "problem=". The URL is joined directly to the
        ' script names.
        Dim ret As String = ""
        On Error GoTo ErrorHandler
        GetMascotErrorText = "Error " & errNum
        ' Version 2.5.1 has a much-simplified client.pl?last_error&task_id=error_message
        If AtLeastVersion(ServerVersion, "2.5.1") Then

            Dim sUrl As String = URL & "client.pl?last_error&task_id=" & taskID
            If MascotLib.Utilities.GetHttpDocWrapper(sUrl, False, ret, ThisApp) Then
                If String.IsNullOrWhiteSpace(ret) Or Left(ret, 8) = "problem=" Then
                    sUrl = URL & "ms-geterror.exe?" & errNum
                    If MascotLib.Utilities.GetHttpDocWrapper(sUrl, False, ret, ThisApp) Then
                        Return ret
                    End If
                Else
                    Return ret
                End If
            End If
        Else ' for compatibility with older versions of Mascot that do not have this command
            Dim sUrl As String = URL & "ms-geterror.exe?" & errNum
            If MascotLib.Utilities.GetHttpDocWrapper(sUrl, False, ret, ThisApp) Then
                Return ret
            End If
        End If
        Exit Function

ErrorHandler:
        Dim sErr As String = "(MDS1043) " & Err.Number & ": " & Err.Description
        MascotLib.Utilities.g_Log.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", sErr, False)
    End Function

    Public Function tolVal(ByRef tolerance As Single, ByRef unit As String, _
                                        ByRef mass As Single) As Object
        Try
            ' Only a MascotException is caught. It is logged at the level held in its Category,
            ' and Nothing is returned; other exception types reach the caller.
            Return Utilities._tolVal(tolerance, unit, mass)

        Catch ex As MascotException
            MascotLib.Utilities.g_Log.AddEvent(ex.Category, 0, " ", " ", "(MDS1112) " + ex.Message, False)
            Return Nothing
        End Try

    End Function

    ' --------------------------------------------------------------------
    Function IsCmdArgSet(ByRef CmdArgs As Object, ByRef strTest As String) As Boolean
        ' Matching ignores case because both sides pass through UCase. If the CmdArgs parameter,
        ' which hides the module field of the same name, is Nothing or is not an array, UBound
        ' throws and the empty Catch leaves the result False.
        Dim iRow As Short
        Dim bFound As Boolean

        bFound = False
        Try
            For iRow = 0 To UBound(CmdArgs)
                If UCase(CmdArgs(iRow)) = UCase(strTest) Then
                    bFound = True
                    Exit For
                End If
            Next
        Catch
        End Try
        IsCmdArgSet = bFound

    End Function

    ' --------------------------------------------------------------------
    Public Sub SetServiceSecurity()

        ' Need to give readers and executers permission to start and trigger 
        ' this service, in addition to those already provided by windows.

        ' Add Access Control parameters for this service.  
        ' Get user permissions.  If READ permission is present modify permissions.
        ' Also include permissions for EVERYONE.
        Dim ss As New ServiceProcessSecurity(True, _
           Security.AccessControl.ResourceType.Service, _
           "MascotDaemonEngine", AccessControlSections.Access)

        ' Only the Access section is requested, so the SDDL is a D: list of ACEs, and the text
        ' appended below becomes one more ACE at the end of that list. Each call appends the entry
        ' again.
        Dim sddl As String = ss.GetSecurityDescriptorSddlForm _
                      (AccessControlSections.Access)

        sddl += "(A;;RPWPDT;;;WD)"
        'this permission grants the Everyone group. Change WD to another two character string 
        '({BA|AU}) to target another group (BA = Built-in administrators, AU = All users.) 
        ' RP Start the service 
        ' WP Stop the service 
        ' DT Pause / continue the service 

        ss.SetSecurityDescriptorSddlForm(sddl, AccessControlSections.Access)
        ss.save()

    End Sub

    '-------------------------------------------------------------------------
    Public Function AtLeastVersion(ByRef got As String, ByRef want As String) As Boolean
        AtLeastVersion = False
        If got = "" Then Exit Function
        If Val(got) = 0 Then Exit Function

        Dim sOctets() As String = Split(got + ".0.0", ".") ' padding for release with 2 digit rather than 4 digit version number
        If Not IsArray(sOctets) Then Exit Function

        Dim MyValue As Double = ((Val(sOctets(0)) * 1000) + Val(sOctets(1))) * 1000 + Val(sOctets(2))

        If want = "" Then Exit Function
        If Val(want) = 0 Then Exit Function

        sOctets = Split(want + ".0.0", ".") ' padding for release with 2 digit rather than 4 digit version number
        If Not IsArray(sOctets) Then Exit Function
        Dim MyCheck As Double = ((Val(sOctets(0)) * 1000) + Val(sOctets(1))) * 1000 + Val(sOctets(2))

        If MyValue >= MyCheck Then Return True
    End Function

    ' ---------------------------------------------------------------------------
    ' variable modWords is uninitialised on entry and points to the array on exit.
    Public Sub SplitModString(ByVal sModList As String, ByRef modWords As String())
        ' See if comma or @ list separator, precedence to @ in this case, otherwise no separator

        If sModList = "" Then
            ' Empty input gives a one-element array holding an empty string, never an empty array.
            modWords = {""}
            Exit Sub
        End If


        ' First, look for the at (@) symbol in the modification list, as this indicates we
        ' are using the new separator. Do not expect any mixing between the two forms.
        Dim re As New Regex("@")
        Dim MyMatches As MatchCollection = re.Matches(sModList)
        ' These variables hold counts of matches, not positions; spacePos counts occurrences of a
        ' space followed by an opening parenthesis.
        Dim atPos As Integer = MyMatches.Count ' switch to @ separator if all the spaces are replaced by @ symbol and comma appears
        re = New Regex(",")
        MyMatches = re.Matches(sModList)
        Dim commaPos As Integer = MyMatches.Count
        re = New Regex(" \(")
        MyMatches = re.Matches(sModList)
        Dim spacePos As Integer = MyMatches.Count
        ' Traces: "Oxidation (M)" is kept whole. "A (X)@B (Y,Z)" splits on @ only, so the comma
        ' stays inside its item. "Dimethyl (K, N-term)" has a comma and one " (", so it stays
        ' whole. "Phospho (ST), Oxidation (M)" splits on the comma, and the second item keeps its
        ' leading space because nothing is trimmed.
        If commaPos = 0 And atPos = 0 Then ' No comma and no at sign so
            modWords = {sModList}
        ElseIf atPos > 0 Then ' At length not equal to zero then
            modWords = sModList.Split("@".ToCharArray())
        ElseIf spacePos = 1 Then ' Comma and no at sign and just one plain modification
            modWords = {sModList}
        Else ' Not special case at, but either a modification with expansion or just multiple modifications
            modWords = sModList.Split(",".ToCharArray())
        End If
    End Sub

    ' --------------------------------------------------------------------
    Public Function GetMascotExecutablePath(ByVal mascot_task_id As String) As String
        ' Returns the server's install root only when all of the following hold: the registry
        ' names a MonitorFolder, a sibling cgi folder holds nph-mascot.exe, ms-status.exe exits
        ' with 0, and ms-searchcontrol reports id_assigned for the task. Any other outcome returns
        ' an empty string.
        Dim login_path As String
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        Dim sCwd As String
        Try
            ' The key under Wow6432Node is tried first. If neither key exists, regKey stays
            ' Nothing, and reading ValueCount throws into the Catch, which returns an empty
            ' string.
            regKey = Microsoft.Win32.Registry. _
                LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\QuasaNix\Mascot\1.00\", False)
            If IsNothing(regKey) Then
                regKey = Microsoft.Win32.Registry. _
                        LocalMachine.OpenSubKey("SOFTWARE\QuasaNix\Mascot\1.00\", False)
            End If
            If regKey.ValueCount > 0 Then
                login_path = CType(regKey.GetValue("MonitorFolder"), String)
                If IsNothing(login_path) Then
                    Return ""
                Else
                    If (File.Exists(Path.Combine(login_path, "..\cgi\nph-mascot.exe"))) Then
                        ' Example: a MonitorFolder of D:\srv\data is checked against
                        ' D:\srv\cgi\nph-mascot.exe, and the root becomes D:\srv. A trailing
                        ' backslash on the folder would make GetParent return the folder itself.
                        login_path = Directory.GetParent(login_path).ToString
                    Else
                        Return ""
                    End If
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        Finally
            If Not regKey Is Nothing Then regKey.Close()
        End Try

        sCwd = My.Computer.FileSystem.CurrentDirectory
        Try
            ' The working directory is process-wide, so each Finally puts back the directory saved
            ' before the first change.
            My.Computer.FileSystem.CurrentDirectory = Path.Combine(login_path, "x-cgi")
            Dim sExe As String = "ms-status.exe"
            Dim sArg As String = ""
            Dim iResult As Integer = MascotLib.Utilities._ExecCmd(sExe, sArg, True, ProcessWindowStyle.Hidden)
            If iResult <> 0 Then
                Return ""
            End If
        Catch ex As MascotLib.MascotException
            Return ""
        Finally
            My.Computer.FileSystem.CurrentDirectory = sCwd
        End Try

        Dim sMascotRunning As String

        Try
            My.Computer.FileSystem.CurrentDirectory = Path.Combine(login_path, "bin")
            ' Run ms-searchcontrol to check on current status
            Dim myProcessStart As New ProcessStartInfo("ms-searchcontrol.exe")
            ' Double quotes are removed from the task id before it is wrapped in quotes; for
            ' example, ab"c becomes --taskID "abc".
            myProcessStart.Arguments = "--status --taskID """ & Replace(mascot_task_id, """", "") & """"
            myProcessStart.CreateNoWindow = True
            myProcessStart.UseShellExecute = False
            myProcessStart.RedirectStandardOutput = True
            Using myProcess As New Process
                myProcess.StartInfo = myProcessStart
                myProcess.Start()
                Using rd As StreamReader = myProcess.StandardOutput
                    ' Standard output is read to the end before WaitForExit, so a child process
                    ' that fills the pipe cannot block while this process waits for it to exit.
                    sMascotRunning = rd.ReadToEnd
                End Using
                myProcess.WaitForExit()
            End Using
        Catch ex As Exception
            Return ""
        Finally
            My.Computer.FileSystem.CurrentDirectory = sCwd
        End Try

        If sMascotRunning.Contains("id_assigned") Then
            Return login_path
        Else
            Return ""
        End If
    End Function

    ' --------------------------------------------------------------------
    ' Runs one SQL statement through a command whose connection is set and open.
    Public Sub SimpleSQLExecute(ByVal command As Object, ByVal sql As String)
        ' Late binding on Object lets the same call drive both a VistaDBCommand and an
        ' OdbcCommand; any error goes to the caller.
        command.CommandText = sql
        command.ExecuteNonQuery()
    End Sub

    ' --------------------------------------------------------------------
    ' Creates the task database tables that do not exist yet, and adds to existing tables the
    ' columns that an older version of the database lacks. The caller writes the version row.
    ' Column types: K integer key, I integer, S short, B flag (stored as 1/0), D date and time,
    ' F single, T text, V text of up to 255 characters.
    Public Function UpdateDbCreateNewTables(ByVal connection As Object, ByVal engine As Integer) As Boolean
        ' Each row pairs a table name with its column list, so adding a column to a list is
        ' enough: on the next run, databases that lack it get it through ALTER TABLE, while new
        ' databases get it in CREATE TABLE. Column order in the list becomes the order in CREATE
        ' TABLE.
        Dim tables As String(,) = {
            {"Mascot_Daemon_Tasks", "task_UID K,task_label T,parameter_set T,import_filter T,filter_options T,schedule_type T," &
                "new_files_only B,start_time D,monitor_directory T,monitor_filename T,follow_up S,fu_score I,fu_repeat B," &
                "fu_number I,fu_interval T,fu_move B,fu_discard B,fu_task T,task_status T,sub_directories B,user_name T," &
                "computer_name T,auto_print B,pre_task_command T,pre_task_wait B,pre_task_halt B,pre_search_command T," &
                "pre_search_wait B,pre_search_halt B,post_search_command T,post_search_wait B,post_search_halt B," &
                "post_task_command T,post_task_wait B,post_task_halt B,action_request T,action_response T,merge_data_files B," &
                "search_priority S,mascot_user_id T,filter_fields T,export_fields T,start_after T,msm_user_name T,msm_group_name T"},
            {"Mascot_Daemon_Files", "file_number K,task_UID I,file_name T,next_action D,file_comment V,file_size I," &
                "size_checked D,intermediate T,sample_number I,mascot_task_id T,peak_list T,result_number I"},
            {"Mascot_Daemon_Results", "result_number K,task_UID I,accession T,hit_mass I,hit_score I,title_text T," &
                "seq_database T,input_data_file T,result_url T,submitted D,returned D,result_comment T,auto_print B," &
                "distiller_project T,event_log_message V,mascot_task_id T"},
            {"Mascot_Daemon_Parameters", "parameter_set_label V,COM T,SEG F,TOL F,TOLU T,ITOL F,ITOLU T,PFA I,DB T,MODS T," &
                "MASS T,CLE T,SEARCH T,USERNAME T,USEREMAIL T,CHARGE T,REPORT I,OVERVIEW T,FORMAT T,IT_MODS T,PRECURSOR F," &
                "TAXONOMY T,REPTYPE T,ICAT T,INSTRUMENT T,QUANTITATION T,PEP_ISOTOPE_ERROR I,DECOY T,ERRORTOLERANT T," &
                "last_modified D,TARGET_FDR_PERCENT T,CROSSLINKING T,ET_CLASSIFICATIONS T,PERCOLATE T,ML_ADAPTER_PARAM T"},
            {"Mascot_Daemon_Events", "event_number K,user_name T,computer_name T,event_type T,date_time D,task_number I," &
                "task_label T,data_file T,message T"},
            {"Mascot_Daemon_Heartbeat", "row_number K,computer_name T,last_modified D"},
            {"Mascot_Daemon_DB_ver", "sVersion T"}}

        ' The SQL types of K I S B D F T V for each engine; PostgreSQL takes no 1/0 in a boolean column
        Dim sTypes As String = "integer primary key|integer|smallint|smallint|datetime|real|text|varchar(255)"
        ' Each list must stay in the KISBDFTV order, because a column's letter is looked up by
        ' position. Engines not named here, including VistaDB and mySQL, use the default list.
        Select Case engine
            Case MascotDataAccess.MascotDBConnection.eDbEngine.Postgre
                sTypes = sTypes.Replace("datetime", "timestamp")
            Case MascotDataAccess.MascotDBConnection.eDbEngine.Oracle
                sTypes = "number(10) primary key|number(10)|number(5)|number(5)|date|binary_float|nvarchar2(2000)|nvarchar2(255)"
            Case MascotDataAccess.MascotDBConnection.eDbEngine.SQLserver
                sTypes = "int primary key|int|smallint|smallint|datetime|real|nvarchar(max)|nvarchar(255)"
        End Select
        Dim types() As String = sTypes.Split("|"c)

        Dim command As Object
        If engine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then
            ' The command type must match the connection's provider; the connection is assumed to
            ' be open already.
            command = New VistaDB.Provider.VistaDBCommand()
        Else
            command = New System.Data.Odbc.OdbcCommand()
        End If
        command.Connection = connection
        Try
            For t As Integer = 0 To tables.GetUpperBound(0)
                ' The columns the table has now, or Nothing when there is no such table
                Dim existing As New List(Of String)
                Try
                    ' The condition returns no rows but still yields the schema. Any failure here,
                    ' not only a missing table, is treated as "table absent", and the CREATE that
                    ' follows then decides the result.
                    command.CommandText = "select * from " & tables(t, 0) & " where 1 = 0"
                    Using rd As IDataReader = command.ExecuteReader()
                        For Each row As DataRow In rd.GetSchemaTable().Rows
                            ' Names are lowercased because engines may report column names in a
                            ' different case from the one in the specs.
                            existing.Add(row("ColumnName").ToString().ToLower())
                        Next
                    End Using
                Catch ex As Exception
                    existing = Nothing
                End Try

                Dim columns As New List(Of String)
                For Each sColumn As String In tables(t, 1).Split(","c)
                    Dim parts() As String = sColumn.Split(" "c)
                    ' MySQL reserves row_number
                    Dim sName As String = If(engine = MascotDataAccess.MascotDBConnection.eDbEngine.mySQL And parts(0) = "row_number", "`row_number`", parts(0))
                    ' Example: "fu_score I" has IndexOf 1, giving "fu_score integer" by default or
                    ' "fu_score number(10)" on Oracle.
                    Dim sDef As String = sName & " " & types("KISBDFTV".IndexOf(parts(1)))
                    If existing Is Nothing Then
                        columns.Add(sDef)
                    ElseIf Not existing.Contains(parts(0).ToLower()) Then
                        ' " primary key" is stripped because ALTER only adds a plain column to an
                        ' existing table; a missing K column is added as an ordinary integer.
                        SimpleSQLExecute(command, "ALTER TABLE " & tables(t, 0) & " ADD " & sDef.Replace(" primary key", ""))
                    End If
                Next
                If existing Is Nothing Then
                    ' Example on SQL Server: the heartbeat table becomes CREATE TABLE
                    ' Mascot_Daemon_Heartbeat (row_number int primary key, computer_name
                    ' nvarchar(max), last_modified datetime).
                    SimpleSQLExecute(command, "CREATE TABLE " & tables(t, 0) & " (" & String.Join(", ", columns) & ")")
                End If
            Next
        Catch ex As Exception
            ' Tables created or altered before the failure stay as they are; nothing is undone.
            ' The ?. keeps a missing log object from raising a second error.
            MascotLib.Utilities.g_Log?.AddEvent(MascotLib.MascotLog.eEventLevel.eError, 0, " ", " ", "Unable to create or update the task database tables: " & ex.Message, False)
            Return False
        End Try
        Return True
    End Function

End Module
