Option Explicit On
Imports System.Timers
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting.Channels
Imports System.Windows.Forms
Imports MascotLib
Imports MascotDataAccess

''' <summary>
''' Runs as a Windows service, or as an ordinary process with a small form when the service flag is
''' off or "-debug" is given. In both modes the same OnStart/OnStop pair is used, and a timer polls
''' the task database for requests.
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The designer-generated constructor only builds the timer and sets the service name. All real
    ''' start-up work waits until OnStart.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call Me.InitializeComponent()
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Its Elapsed event drives all polling through tmrRefresh_Tick. The designer sets a 60000 ms
    ''' interval, but OnStart replaces it with task_check_interval seconds converted to
    ''' milliseconds.
    ''' </summary>
    Friend WithEvents tmrRefresh As System.Timers.Timer
    ''' <summary>
    ''' The polling period is in seconds and defaults to 60. OnStart overwrites it from the
    ''' TaskCheckInterval preference. Because the field is a Short, a stored value above 32767
    ''' throws an overflow exception in that assignment.
    ''' </summary>
    Private task_check_interval As Short = 60
    Private m_ipcCh As IChannel = Nothing
    ''' <summary>
    ''' Main's interactive wait loop keeps running while this is True. StopService clears it in
    ''' interactive mode so Main falls through to OnStop.
    ''' </summary>
    Private Shared g_bSleep As Boolean = True
    ''' <summary>
    ''' OnStart assigns this and the Service property exposes it. It stays Nothing until OnStart has
    ''' run.
    ''' </summary>
    Private Shared g_ServiceObj As Service1 = Nothing
    ''' <summary>
    ''' This is a tri-state cache: Nothing means not yet decided. RunningAsService fills it the
    ''' first time it is read, and every later read returns the cached answer.
    ''' </summary>
    Private Shared g_bRunningAsService As System.Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' A value of 0 means no tick is working and 1 means a tick owns the poll. tmrRefresh_Tick sets
    ''' and clears it only through Interlocked so overlapping timer threads cannot both enter.
    ''' </summary>
    Public Shared g_iServiceSyncPoint As Integer = 0       ' Interlocked
    ''' <summary>
    ''' Typed as Object, so Show, DoEvents and Close are late-bound calls. It is only set when not
    ''' running as a service; otherwise it stays Nothing.
    ''' </summary>
    Private Shared m_frm As Object = Nothing
    ''' <summary>
    ''' Created only in interactive mode, with initiallyOwned False, so this process does not take
    ''' ownership. It is kept in a shared field so the named object lasts as long as the process.
    ''' </summary>
    Private Shared m_mtxGlobal As System.Threading.Mutex = Nothing
    ''' <summary>
    ''' This is the session-local counterpart of m_mtxGlobal, built the same way and also only in
    ''' interactive mode.
    ''' </summary>
    Private Shared m_mtxLocal As System.Threading.Mutex = Nothing

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class is disposed even if disposing a component throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' In service mode this ends the whole process at once with exit code 0 instead of returning
    ''' through ServiceBase.Run. Otherwise it only lets Main's wait loop finish. A still-undecided
    ''' g_bRunningAsService counts as False here, which selects the interactive branch.
    ''' </summary>
    Public Shared Sub StopService()
        If g_bRunningAsService Then
            Environment.Exit(0)
        Else
            g_bSleep = False
        End If
    End Sub

    ''' <summary>
    ''' The installer and service APIs, and the form shown in interactive mode, all run on this
    ''' single STA thread.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(ByVal args() As String)
        ' Only "/install" and "/uninstall" are acted on, compared case-insensitively. Any other
        ' first argument falls through to a normal start.
        If args.Length > 0 Then
            Dim Verb = args(0)
            Dim what = ""
            ' The variable what records which verb was being handled, so the shared Catch can name
            ' it in the error box.
            Try
                ' The null-conditional means a Nothing verb compares as Nothing and matches
                ' neither branch.
                If Verb?.ToLower() = "/install" Then
                    what = "install"
                    ' A TransactedInstaller rolls back any installers already run if one of them
                    ' fails. The exception then surfaces in the Catch below.
                    Dim new_ti As New Configuration.Install.TransactedInstaller()
                    Dim new_mysvc As New MascotSvsInstaller()
                    new_ti.Installers.Add(new_mysvc)
                    ' The "/assemblypath=" argument tells the installer which executable to
                    ' register. It is this running assembly, so the service points at the same
                    ' file that was launched.
                    Dim path As String = String.Format("/assemblypath={0}", Reflection.Assembly.GetExecutingAssembly().Location)
                    Dim cmdline As String() = {path}
                    Dim ctx As New Configuration.Install.InstallContext("", cmdline)
                    new_ti.Context = ctx
                    ' Install needs a state dictionary, so a new empty Hashtable is passed.
                    new_ti.Install(New Hashtable())
                    ' This only runs after Install has returned without throwing, so the service
                    ' is already registered when its security is set.
                    SetServiceSecurity()
                    MessageBox.Show("Mascot Daemon Engine successfully installed as Windows service", "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                If Verb?.ToLower() = "/uninstall" Then
                    what = "uninstall"
                    Dim new_ti As New Configuration.Install.TransactedInstaller()
                    Dim new_mysvc As New MascotSvsInstaller()
                    new_ti.Installers.Add(new_mysvc)
                    Dim path As String = String.Format("/assemblypath={0}", Reflection.Assembly.GetExecutingAssembly().Location)
                    Dim cmdline As String() = {path}
                    Dim ctx As New Configuration.Install.InstallContext("", cmdline)
                    new_ti.Context = ctx
                    ' Nothing is passed as saved state because no install-time state is kept
                    ' between runs.
                    new_ti.Uninstall(Nothing)
                    MessageBox.Show("Mascot Daemon Engine  Windows service successfully uninstalled", "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
            Catch ex As Exception
                ' Any failure in either verb ends up here. The process then returns without
                ' starting the engine.
                MessageBox.Show($"The service failed to {what}. Are you logged in as an administrator?", "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End If

        ' This must be set before RunningAsService is first read, because that property checks the
        ' saved arguments for "-debug" and caches the result.
        CmdArgs = Environment.GetCommandLineArgs()
        ' This is the first read of RunningAsService, so it fixes the mode for the rest of the
        ' process.
        If RunningAsService Then
            Dim ServicesToRun() As System.ServiceProcess.ServiceBase
            ' A service application is designed to be run as a service
            ' so that it can be automatically started at bootup and can 
            ' run in the account of a specific user.
            ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1()}
            ' Run blocks until the service control manager stops the service. OnStart and OnStop
            ' are then called by the framework, not by this code.
            System.ServiceProcess.ServiceBase.Run(ServicesToRun)

        Else

            ' In interactive mode the service object is driven by hand: OnStart, then a wait loop,
            ' then OnStop.
            Dim svc As New Service1()

            ' New String(0) {} is a one-element array whose only entry is Nothing. OnStart does
            ' not read its arguments.
            svc.OnStart(New String(0) {})

            Try
                ' Granting the World SID full control lets a process under any account open this
                ' mutex by name.
                Dim securitySettings As System.Security.AccessControl.MutexSecurity = New System.Security.AccessControl.MutexSecurity()
                Dim accessRule As System.Security.AccessControl.MutexAccessRule = New System.Security.AccessControl.MutexAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing), System.Security.AccessControl.MutexRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
                securitySettings.AddAccessRule(accessRule)

                ' If creation fails, for example through lack of rights on the Global namespace,
                ' the error is swallowed and the field stays Nothing.
                m_mtxGlobal = New System.Threading.Mutex(False, "Global\33B948B2-3A72-43A5-BFC4-862A7CDF2C26", Nothing, securitySettings)
            Catch ex As Exception

            End Try
            ' The same world-accessible security is used for the Local mutex. Its failure is also
            ' swallowed, independently of the Global one.
            Try
                Dim securitySettings As System.Security.AccessControl.MutexSecurity = New System.Security.AccessControl.MutexSecurity()
                Dim accessRule As System.Security.AccessControl.MutexAccessRule = New System.Security.AccessControl.MutexAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing), System.Security.AccessControl.MutexRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
                securitySettings.AddAccessRule(accessRule)
                m_mtxLocal = New System.Threading.Mutex(False, "Local\5BCECAC6-AC28-4BA2-825F-14B8504DD045", Nothing, securitySettings)
            Catch ex As Exception

            End Try
            ' The main thread is named only if it has no name yet, since a thread's name can be
            ' set just once.
            If System.Threading.Thread.CurrentThread.Name Is Nothing Then
                System.Threading.Thread.CurrentThread.Name = "Main"
            End If
            ' The loop polls every 100 ms and pumps the form's messages through the late-bound
            ' DoEvents. If OnStart found another instance, StopService has already cleared
            ' g_bSleep, so the loop is skipped and m_frm is never touched.
            Do While g_bSleep
                System.Threading.Thread.Sleep(100)
                m_frm.DoEvents()
            Loop

            ' OnStop is reached once StopService clears g_bSleep. It closes the form, stops jobs
            ' and closes the log.
            svc.OnStop()

        End If

    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tmrRefresh = New System.Timers.Timer()
        CType(Me.tmrRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tmrRefresh
        '
        Me.tmrRefresh.Interval = 60000R
        '
        'Service1
        '
        Me.ServiceName = "MascotDaemonEngine"
        CType(Me.tmrRefresh, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' This returns Nothing until OnStart has stored the instance.
    ''' </summary>
    Public Shared ReadOnly Property Service As Service1
        Get
            Return g_ServiceObj
        End Get
    End Property

    ''' <summary>
    ''' The flag returned by GetRunAsService is combined with the absence of "-debug" in CmdArgs.
    ''' For example, the flag True with "-debug" present gives False, so the engine runs with a
    ''' form. Because it uses And rather than AndAlso, IsCmdArgSet is evaluated in every case.
    ''' </summary>
    Public Shared ReadOnly Property RunningAsService As Boolean
        Get
            If Not g_bRunningAsService.HasValue Then
                g_bRunningAsService = MascotLib.MascotServiceHelper.GetRunAsService() And
                        Not IsCmdArgSet(CmdArgs, "-debug")
            End If
            Return g_bRunningAsService.Value
        End Get
    End Property

    ''' <summary>
    ''' The order matters here: the instance check and the form come first, then the log is opened,
    ''' then IPC is registered, then preferences are read. Last of all the timer starts, and its
    ''' first tick runs DoInitialisation.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' This must be the first statement so the instance is reachable through Service even if a
        ' later step fails.
        g_ServiceObj = Me   ' Set a pointer to this instance for the global fatal error handler
        ' This passes the service name and this process's id. When NeedToExit returns True, the
        ' engine stops without opening the log or starting the timer.
        If Utilities.NeedToExit("MascotDaemonEngine", Process.GetCurrentProcess().Id) Then

            ' A message box is only shown interactively, because a service has no desktop to show
            ' it on.
            If Not RunningAsService Then
                Dim msg = "An instance of Mascot Daemon Engine is already running on this PC." & vbCrLf &
                    vbCrLf &
                    "Multiple instances are not allowed." & vbCrLf &
                    vbCrLf &
                    "If you are trying to install or uninstall the service, close the other instance."
                MessageBox.Show(msg, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' In service mode this ends the process. Interactively it clears g_bSleep so Main
            ' skips its loop.
            StopService()
            Return

        End If
        ' The form is what Main's wait loop pumps through DoEvents.
        If Not RunningAsService Then
            m_frm = New frmSvc()
            m_frm.Show()
        End If


        ' Open the log file
        Utilities.g_Log = New MascotLog(False)
        ' The log must be open before anything below, since every later step, including IPC
        ' failure, reports through g_Log.
        Utilities.g_Log.Open(IO.FileAccess.Write)
        ' The process bitness is reported in the start-up line, taken from
        ' Environment.Is64BitProcess.
        Dim bitness As String = "32-bit"
        If Environment.Is64BitProcess Then
            bitness = "64-bit"
        End If

        ' The banner line marks each start in the log. OnStop writes a matching shut-down banner.
        Utilities.g_Log.AddEvent("----------------------------------------------------- Mascot Daemon engine Start Up -----------------------------------------------------", False)
        ' A zero revision is left out, so the logged version has three parts instead of four.
        If My.Application.Info.Version.Revision > 0 Then
            Utilities.g_Log.AddEvent("Mascot Daemon engine version {0}.{1}.{2}.{3} ({4})", False,
                                            My.Application.Info.Version.Major,
                                            My.Application.Info.Version.Minor,
                                            My.Application.Info.Version.Build,
                                My.Application.Info.Version.Revision, bitness)
        Else
            Utilities.g_Log.AddEvent("Mascot Daemon engine version {0}.{1}.{2} ({3})", False,
                                            My.Application.Info.Version.Major,
                                            My.Application.Info.Version.Minor,
                                            My.Application.Info.Version.Build, bitness)
        End If

        ' Register a server using IPC
        Try
            'Create a binary server and client providers
            Dim clientProv As New BinaryClientFormatterSinkProvider()
            ' Binary formatter sinks are used at both the client and server ends of the channel.
            Dim serverProv As New BinaryServerFormatterSinkProvider()
            'Setup the security identifier for access to the channel ....is required
            'otherwise no one in windows could talk to this channel except an administrator
            ' The following line gives the World SID
            Dim worldSid As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing)
            ' The World SID is translated to its account name on this machine, so the channel's
            ' authorized group is correct whatever the system language.
            Dim account As System.Security.Principal.NTAccount = New System.Security.Principal.NTAccount(worldSid.Translate(GetType(System.Security.Principal.NTAccount)).ToString)

            'Create a property bag for the channel to specify the name port and security settings
            Dim props As IDictionary = New Hashtable()
            ' This port name is the endpoint clients must use to reach the engine over IPC.
            props("portName") = "MascotDaemonServer"
            ' With the world group authorized, callers under any account may connect.
            props("authorizedGroup") = account.Value
            'Create the channel and register it
            m_ipcCh = New IpcChannel(props, clientProv, serverProv)
            ' Passing False registers the channel without remoting's own security layer. Access is
            ' governed by the authorizedGroup set above.
            ChannelServices.RegisterChannel(m_ipcCh, False)
            'Register the remote type
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(
                                                    ServiceInterCommunication),
                                                    "MascotDaemonServiceRemote",
                                                    System.Runtime.Remoting.WellKnownObjectMode.Singleton)

        Catch
            ' An IPC failure is logged but not fatal: the engine keeps running and still polls the
            ' database. m_ipcCh may still hold a channel if the failure came after its creation.
            Utilities.g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, "", "", "(MDS1106) Failed to register Mascot Daemon Service for IPC")
        End Try

        ' The user and machine names are stored in module-level globals used elsewhere in the
        ' engine.
        myUserName = Environment.UserName
        myComputerName = Environment.MachineName
        ' The name is passed in UNC form, two separators followed by the machine name. The return
        ' value is not used here.
        Utilities.GetLocalName(DirSepChar & DirSepChar & myComputerName)

        'section class for retrieving key preferences
        Using pref As New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)
            ' GetValue returns Nothing for a missing preference, and each setting below is only
            ' applied when a value is present.
            Dim vntTemp As Object
            ' The interval is in seconds. For example, a stored 30 makes the timer fire every
            ' 30000 ms.
            vntTemp = pref.GetValue("TaskCheckInterval")
            If vntTemp IsNot Nothing Then
                task_check_interval = CType(vntTemp, Integer)
            End If
            ' EnginePriority maps 0 to Normal, 1 to BelowNormal and 2 to Idle. Any other value
            ' leaves the process priority unchanged.
            vntTemp = pref.GetValue("EnginePriority")
            If vntTemp IsNot Nothing Then
                Dim p As Process = Process.GetCurrentProcess
                Select Case CInt(vntTemp)
                    Case 0
                        p.PriorityClass = ProcessPriorityClass.Normal
                    Case 1
                        p.PriorityClass = ProcessPriorityClass.BelowNormal
                    Case 2
                        p.PriorityClass = ProcessPriorityClass.Idle
                End Select
            End If
        End Using
        ' A Short multiplied by an Integer is done in Integer arithmetic. The default of 60 gives
        ' 60000 ms.
        tmrRefresh.Interval = task_check_interval * 1000

        ' While TaskIndex is 0 the tick runs DoInitialisation instead of polling. DoInitialisation
        ' sets TaskIndex to 1, so polling starts on the following tick.
        tmrRefresh.Enabled = True


    End Sub

    ''' <summary>
    ''' This is reached from the service control manager in service mode, or directly from Main
    ''' interactively.
    ''' </summary>
    Protected Overrides Sub OnStop()

        ' Errors are ignored so that one failing step, such as a job logout, does not stop the
        ' remaining steps. The IPC channel still gets unregistered and the log still gets closed.
        On Error Resume Next

        ' Setting this first makes any tick that starts from now on exit at once, so it does not
        ' touch colJobs while jobs are being stopped.
        ShuttingDown = True
        ' The null-conditional skips Close in service mode, where no form exists.
        m_frm?.Close()

        tmrRefresh.Enabled = False

        ' The result of each logout is not checked; the logout is only attempted.
        Dim bOK As Boolean
        Dim strResponse As String
        ' Each job's timer is stopped before any logout so it cannot start new work mid-shutdown.
        For Each j As Object In colJobs
            j.StopTimer()
            ' A logout request is only sent for jobs that hold a session id and have security
            ' enabled. ReloadJobs and RunNewTask create jobs with an empty session id.
            If j.sessionID <> "" And j.MascotSecurityEnabled Then
                ' This builds the logout URL: the job's server URL, then login.pl with
                ' action=logout and that job's session id.
                Dim logout_url As String = j.task_mascot_url & "login.pl?display=nothing&onerrdisplay=nothing&action=logout&sessionID=" & j.sessionID
                bOK = GetHttpDocWrapper(logout_url, True, strResponse,
                                        "Mascot Daemon Engine")
            End If
        Next

        ' The channel is Nothing when IPC set-up failed before the channel was created. In that
        ' case there is nothing to unregister.
        If m_ipcCh IsNot Nothing Then
            ChannelServices.UnregisterChannel(m_ipcCh)
        End If

        ' strResponse is reused to hold the shut-down banner that matches the one logged at
        ' start-up.
        strResponse = "----------------------------------------------------- Mascot Daemon engine Shut Down -----------------------------------------------------"
        g_Log.AddEvent(MascotLog.eEventLevel.eInformation, 0, " ", " ", strResponse)
        ' The log is closed last, so the steps above can still log.
        g_Log.Close()

    End Sub

    ''' <summary>
    ''' The first timer tick calls this. It checks preferences and the database version, then builds
    ''' colJobs from the database. Any failure stops the engine through StopService rather than
    ''' leaving it half-initialised.
    ''' </summary>
    Private Sub DoInitialisation()
        Dim strMsg As String = String.Empty

        ' Failed preferences stop the engine before any database access is tried.
        If Not LoadPreferences() Then
            StopService()
            Exit Sub
        End If

        ' Only the database version read is covered by LoadError. The handler is switched to
        ' InitError once the version has been checked.
        On Error GoTo LoadError

        ' Get the database version, as we can't proceed unless it's correct
        Dim db_version As String
        ' A short-lived connection is opened just to read the version, and it is disposed at once.
        Using DB As New MascotDBConnection(strADOConnect, iOdbcDbEngine)
            db_version = DB.GetDBVersion()
        End Using
        ' The engine runs only when the reported version equals CurrentDBVersion exactly. "0.0" is
        ' treated as a database that could not be read, and any other mismatch as one needing an
        ' update.
        If db_version <> MascotDBConnection.CurrentDBVersion Then
            If db_version = "0.0" Then
                strMsg = "Cannot retrieve data from current task database. Modify the connection settings or create a new database."
            Else
                strMsg = $"Task database requires updating. Cannot continue. Database version reported is {db_version}"
            End If
            ' The trailing True argument is passed with the error. The engine stops right after.
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", $"(MDS1172) {strMsg}", True)
            StopService()
            Exit Sub
        End If

        ' Errors from TestForDistiller or ReloadJobs now go to InitError. ReloadJobs, however,
        ' catches and logs its own exceptions.
        On Error GoTo InitError
        ' This clears the flag so that ticks, which exit while it is set, can run once
        ' initialisation succeeds.
        ShuttingDown = False
        ' The answer is cached once here. ReloadJobs and RunNewTask read it to choose
        ' clsDistillerJob or clsJob.
        DistillerAvailable = TestForDistiller()

        ' initialise task index
        TaskIndex = 1

        ' initialise the array of clsJob objects representing running tasks
        colJobs = New Collection


        'From here onwards... make db commands to retrieve the data.
        ReloadJobs()

        ' This stops normal flow from running into the error labels below.
        Exit Sub

' Err is copied before Resume, because Resume clears the error object.
LoadError:
        Dim iError As Integer = Err.Number
        Dim strError As String = Err.Description
        ' Resuming to a label leaves error-handling mode, so the On Error Resume Next below takes
        ' effect.
        Resume ReportLoadError
' This is the reporting code for failures while reading the database version.
ReportLoadError:
        On Error Resume Next
        ' This is an ordinal string comparison. A db_version that was never assigned compares as
        ' empty, which is not greater than "0.0", so the unreadable-database message is chosen.
        If db_version > "0.0" Then
            strMsg = "Task database requires updating. Refer to the Daemon documentation for instructions."
        Else
            strMsg = "Cannot retrieve data from current task database. Modify the connection settings or create a new database. " _
                    & "Error number " & Hex(iError) & strError
        End If
        ' Both load-failure messages are logged under code MDS1173.
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", "(MDS1173) " & strMsg, True)
        ' A load failure always stops the engine.
        StopService()
        Exit Sub

' Failures after the version check, such as in TestForDistiller, are reported here with the error
' number and description.
InitError:
        strMsg = "(MDS1000) " & Err.Number & ": " & Err.Description
        g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", strMsg, True)
        StopService()
        Exit Sub

    End Sub

    ''' <summary>
    ''' After a restart this rebuilds the in-memory jobs from the task table. It creates one job for
    ''' each local task that is running or paused, and restores each job's settings, schedule and
    ''' pause state from its row.
    ''' </summary>
    Private Sub ReloadJobs()

        Dim newj As Object
        Dim strResponse As String
        Dim strMsg As String

        Try
            Dim strParamSet As String
            Dim lTaskID As Integer
            Dim strTaskStatus As String
            Dim strTaskLabel As String, bAutoPrint As Boolean

            ' One connection serves the whole reload, and table updates below write through it.
            Using connection As New MascotDBConnection(strADOConnect, iOdbcDbEngine)

                Dim table As New DaemonTaskTable(connection)

                ' Reload fills the table with rows before the loop enumerates them.
                table.Reload()
                For Each row In table
                    ' A "Pending" response with no request left is stale. It is cleared so that
                    ' clients do not wait on a pause that will never happen.
                    If GetFieldOrDefault(row.action_response, "") = "Pending" And
                        GetFieldOrDefault(row.action_request, "") = "" Then
                        row.action_response = ""
                        table.Update(row)
                    End If

                    ' New tasks pass this filter but get no job below. Only running and paused
                    ' tasks are rebuilt, and new ones wait for a "Run" request.
                    If row.task_status = "running" Or row.task_status = "paused" Or row.task_status = "new" Then
                        If row.IsLocalTask(False) Then
                            lTaskID = row.task_UID
                            strTaskStatus = row.task_status
                            strTaskLabel = row.task_label
                            strParamSet = row.parameter_set
                            bAutoPrint = GetFieldOrDefault(row.auto_print, False)
                            If row.IsLocalTask(False) And (strTaskStatus = "running" Or strTaskStatus = "paused") Then
                                ' The cache folder is named from the task's UID and label. For
                                ' example, task 12 labelled "Daily" uses peak_list_root\12 Daily.
                                Dim peak_cache_folder As Object = IO.Path.Combine(peak_list_root, CStr(lTaskID) & " " & strTaskLabel)
                                If Not IO.Directory.Exists(peak_cache_folder) Then
                                    Try
                                        IO.Directory.CreateDirectory(peak_cache_folder)
                                    Catch ex As Exception

                                    End Try
                                    ' The check is repeated because CreateDirectory failures are
                                    ' swallowed. A folder that still does not exist cancels the
                                    ' task.
                                    If Not IO.Directory.Exists(peak_cache_folder) Then
                                        row.task_status = "cancelled"
                                        ' The local status is updated too, so the check below
                                        ' skips creating a job for the cancelled task.
                                        strTaskStatus = "cancelled"
                                        table.Update(row)
                                        g_Log.AddEvent(MascotLog.eEventLevel.eError, lTaskID, strTaskLabel, " ", "(MDS1174) Unable to create peak list cache folder " & peak_cache_folder)
                                    End If
                                End If
                            End If
                            ' This runs for the same tasks as above, minus any just cancelled for
                            ' lack of a cache folder.
                            If row.IsLocalTask(False) And (strTaskStatus = "running" Or strTaskStatus = "paused") Then
                                If DistillerAvailable Then
                                    newj = New clsDistillerJob
                                Else
                                    newj = New clsJob
                                End If
                                ' The keys are "T" followed by the running TaskIndex, for example
                                ' "T1", then "T2". TaskIndex only increases, so keys never repeat
                                ' within a run.
                                colJobs.Add(newj, "T" & CStr(TaskIndex))
                                TaskIndex = TaskIndex + 1
                                ' A paused task, or one with an outstanding Pause request, has its
                                ' timer stopped straight away so it does not start work.
                                If strTaskStatus = "paused" Or GetFieldOrDefault(row.action_request, "") = "Pause" Then
                                    newj.StopTimer()
                                End If
                                ' Paused tasks are restored silently; only running ones are logged
                                ' as resumed.
                                If strTaskStatus = "running" Then
                                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, lTaskID, strTaskLabel, " ", "Resuming running task")

                                End If
                                ' Missing fields fall back to the same defaults that RunNewTask
                                ' uses, so a reloaded job matches a newly started one.
                                newj.follow_up = GetFieldOrDefault(row.follow_up, CType(0, Short))
                                newj.fu_discard = GetFieldOrDefault(row.fu_discard, False)
                                newj.fu_interval = GetFieldOrDefault(row.fu_interval, "days")
                                newj.fu_move = GetFieldOrDefault(row.fu_move, False)
                                newj.fu_number = GetFieldOrDefault(row.fu_number, CType(1, Integer))
                                newj.fu_repeat = GetFieldOrDefault(row.fu_repeat, False)
                                newj.fu_score = GetFieldOrDefault(row.fu_score, CType(0, Integer))
                                newj.fu_task = GetFieldOrDefault(row.fu_task, "--- None ---")
                                newj.import_filter = GetFieldOrDefault(row.import_filter, "--- None ---")
                                newj.filter_options = GetFieldOrDefault(row.filter_options, "")
                                newj.filter_fields = GetFieldOrDefault(row.filter_fields, "")
                                newj.export_fields = GetFieldOrDefault(row.export_fields, "")
                                ' The monitor directory goes through GetLocalName before use.
                                newj.monitor_directory = GetLocalName(GetFieldOrDefault(row.monitor_directory, ""))
                                newj.monitor_filename = GetFieldOrDefault(row.monitor_filename, "*.*")
                                newj.new_files_only = GetFieldOrDefault(row.new_files_only, False)
                                newj.sub_directories = GetFieldOrDefault(row.sub_directories, False)
                                newj.merge_data_files = GetFieldOrDefault(row.merge_data_files, False)
                                newj.search_priority = GetFieldOrDefault(row.search_priority, CType(0, Short))
                                ' The parameter set is a file path when parameters come from
                                ' files, and is then resolved through GetLocalName. Otherwise it
                                ' is a set label used as stored.
                                If g_bparametersFromFile Then
                                    newj.parameter_set = GetLocalName(strParamSet)
                                Else
                                    newj.parameter_set = strParamSet
                                End If
                                newj.schedule_type = row.schedule_type
                                ' start_time is read with .Value, so a null start time throws. The
                                ' Catch below then logs it and abandons the remaining rows.
                                newj.start_time = row.start_time.Value
                                newj.Status = strTaskStatus
                                newj.task_label = strTaskLabel
                                newj.uID = lTaskID
                                ' This uses the same "<UID> <label>" name as the folder checked
                                ' above.
                                newj.Peak_list_cache = IO.Path.Combine(peak_list_root, CStr(lTaskID) & " " & strTaskLabel)
                                newj.auto_print = bAutoPrint
                                newj.start_after = GetFieldOrDefault(row.start_after, "")
                                ' A URL tied to the parameter set takes priority. An empty result
                                ' falls back to default_mascot_url.
                                strResponse = getMascotUrl(strParamSet)
                                If strResponse > "" Then
                                    newj.task_mascot_url = strResponse
                                Else
                                    newj.task_mascot_url = default_mascot_url
                                End If
                                newj.mascot_user_id = row.mascot_user_id
                                ' Each job starts with no session, so OnStop sends no logout for
                                ' it until one is set.
                                newj.sessionID = ""
                                newj.pre_task_command = GetFieldOrDefault(row.pre_task_command, "")
                                newj.pre_task_wait = GetFieldOrDefault(row.pre_task_wait, False)
                                newj.pre_task_halt = GetFieldOrDefault(row.pre_task_halt, False)
                                newj.pre_search_command = GetFieldOrDefault(row.pre_search_command, "")
                                newj.pre_search_wait = GetFieldOrDefault(row.pre_search_wait, False)
                                newj.pre_search_halt = GetFieldOrDefault(row.pre_search_halt, False)
                                newj.post_search_command = GetFieldOrDefault(row.post_search_command, "")
                                newj.post_search_wait = GetFieldOrDefault(row.post_search_wait, False)
                                newj.post_search_halt = GetFieldOrDefault(row.post_search_halt, False)
                                newj.post_task_command = GetFieldOrDefault(row.post_task_command, "")
                                newj.post_task_wait = GetFieldOrDefault(row.post_task_wait, False)
                                newj.post_task_halt = GetFieldOrDefault(row.post_task_halt, False)
                                ' An outstanding Pause request is applied through PauseTask after
                                ' all settings are in place.
                                If GetFieldOrDefault(row.action_request, "") = "Pause" Then
                                    newj.PauseTask()
                                End If

                            End If
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            ' One failing row ends the reload. Jobs already added stay in colJobs.
            strMsg = "(MDS1007) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", strMsg)
        End Try

    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on pool threads, so ticks can overlap. Only one tick at a
    ''' time gets past the guard below.
    ''' </summary>
    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrRefresh.Elapsed

        Dim s As String

        ' CompareExchange sets the flag to 1 only if it was 0 and returns the old value. A
        ' non-zero result means another tick is still working. Or, unlike OrElse, evaluates both
        ' sides, so the exchange is attempted in every case.
        If System.Threading.Interlocked.CompareExchange(g_iServiceSyncPoint, 1, 0) <> 0 Or ShuttingDown Then Exit Sub

        ' The Finally below releases the sync flag on every exit from this Try, including the Exit
        ' Sub statements.
        Try

            ' first time through, do some initialisation
            If TaskIndex = 0 Then
                ' intialisation done in separate function so that it's cleaner codewise.
                DoInitialisation()
                ' Polling waits for the next tick after initialisation.
                Exit Sub
            End If
            ' This is checked again inside the guard, in case shutdown began while this tick was
            ' starting.
            If ShuttingDown Then Exit Sub

            Using connection As New MascotDBConnection(strADOConnect, iOdbcDbEngine)

                ' Both tables load the same request queue. Rows are enumerated from Request_Table,
                ' and every write goes through Response_Table.
                Dim Request_Table = New DaemonTaskTable(connection)
                Request_Table.GetRequestQueueTasks()
                Dim Response_Table = New DaemonTaskTable(connection)
                Response_Table.GetRequestQueueTasks()

                For Each row In Request_Table
                    ' A row with a null request is treated as empty and matches no case.
                    Select Case GetFieldOrDefault(row.action_request, "")
                        ' This is the only process that should write to the status and action_response fields

                        Case "Run"
                            ' RunNewTask writes its own success or error response to the row.
                            RunNewTask(row)

                        Case "Pause"
                            ' A pause only applies to a running task. The matching job is found by
                            ' both UID and label.
                            If row.task_status = "running" Then
                                For Each j In colJobs
                                    If j.uID = row.task_UID.Value And j.task_label = row.task_label Then
                                        ' A busy job is only flagged with PleasePause. The row
                                        ' gets "Pending" and the request is cleared so the next
                                        ' tick does not act on it again.
                                        If j.Job_searching Or j.Job_processing Or j.Job_quanting Or j.Job_import_generic Then
                                            g_Log.AddEvent(MascotLog.eEventLevel.eInformation, j.uID, j.task_label, " ", "Pause pending")
                                            j.PleasePause = True
                                            row.action_request = Nothing
                                            row.action_response = "Pending"
                                            Response_Table.Update(row)
                                        Else
                                            ' An idle job is paused at once through PauseTask.
                                            j.PauseTask()
                                        End If
                                        ' Only the first matching job is acted on. If no job
                                        ' matches, nothing is written and the request is seen
                                        ' again next tick.
                                        Exit For
                                    End If
                                Next j
                            Else
                                row.action_request = Nothing
                                row.action_response = "Error 9009: Attempt to pause a task which is not running"
                                Response_Table.Update(row)
                            End If

                        Case "Resume"
                            ' A resume only applies to a paused task. Any other status gets error
                            ' 9010.
                            If row.task_status = "paused" Then
                                For Each j In colJobs
                                    If j.uID = row.task_UID.Value And j.task_label = row.task_label Then
                                        j.ResumeTask()
                                        Exit For
                                    End If
                                Next j
                            Else
                                row.action_request = Nothing
                                row.action_response = "Error 9010: Attempt to resume a task which is not paused"
                                Response_Table.Update(row)
                            End If

                        Case "Cancel"
                            ' A cancel is accepted only for a paused task. Any other status gets
                            ' error 9011.
                            If row.task_status = "paused" Then
                                For Each j In colJobs
                                    If j.uID = row.task_UID.Value And j.task_label = row.task_label Then
                                        j.CancelTask()
                                        Exit For
                                    End If
                                Next j
                            Else
                                row.action_request = Nothing
                                row.action_response = "Error 9011: Attempt to cancel a task which is not paused"
                                Response_Table.Update(row)
                            End If

                        ' Unknown requests are left untouched on the row.
                        Case Else
                            ' unknown action or error on command line

                    End Select

                Next row
            End Using

        Catch ex As Exception   ' e.g. database is full, or open files limit reached (can't open a dBASE_IPX table if a dBASE_IV one is open)
            ' Message text is matched case-insensitively. The 60-second sleep runs while the sync
            ' flag is still held, so every tick during that minute skips.
            If InStr(ex.Message, "Cannot open any more tables", CompareMethod.Text) Then
                ' do nothing
                ' All tables closed in connection class
                ' Will try again automatically
                System.Threading.Thread.Sleep(60000)

            ElseIf InStr(ex.Message, "another process has locked a portion of the file", CompareMethod.Text) Then
                ' do nothing
                ' Table definition should now have file specified to prevent this
                ' Will try again automatically
                System.Threading.Thread.Sleep(60000)

            Else
                ' Any other error is logged under MDS1003. Polling resumes on the next tick.
                s = "(MDS1003) " & ex.Message
                g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", s, True)

            End If

        Finally
            ' Releasing the flag in Finally lets the next tick run, whatever path this one took.
            System.Threading.Interlocked.Exchange(g_iServiceSyncPoint, 0)
        End Try

    End Sub

    ''' <summary>
    ''' This validates a "Run" request in a fixed order: new status, follow-up task, data files,
    ''' parameters, import filter, then cache folder. The first failure writes its error number to
    ''' action_response and returns False. On success it dates the task's files, marks the task
    ''' running and adds a job to colJobs.
    ''' </summary>
    Private Function RunNewTask(ByVal task As DaemonTaskRow) As Boolean

        Dim d As Date
        Dim nfiles As Integer
        Dim j As Object
        Dim RunNewTask_result As Boolean = False ' Return true if succeeded
        Dim strError As String = "", strParts As String(), taskRunning As DaemonTaskRow
        Dim s As String
        Dim table As DaemonTaskTable
        Dim strPeakListCache As String

        ' The throw is outside the Try, so it reaches the caller, where tmrRefresh_Tick logs it as
        ' MDS1003.
        If task Is Nothing Then Throw New ArgumentException("RunNewTask: null task")
        Try
            Using db_connection As New MascotDBConnection(strADOConnect, iOdbcDbEngine)

                table = New DaemonTaskTable(db_connection)
                With task
                    ' only a new task can be started
                    If .task_status <> "new" Then
                        .action_request = Nothing
                        .action_response = "Error 9000: Cannot run a task unless status is new"
                        table.Update(task)
                        Exit Try
                    End If

                    ' validity check on follow-up task
                    If GetFieldOrDefault(.follow_up, CType(0, Short)) = 1 And GetFieldOrDefault(.fu_move, False) Then
                        If .fu_task Is Nothing Then
                            strError = "Error 9003: Follow-up task not defined"
                        ' The Like pattern needs a leading digit, then anything, then a space. For
                        ' example, "42 Nightly" splits into "42" and "Nightly", and GetTask(42) is
                        ' called. "4x y" also matches, but then Convert.ToInt32 throws and the
                        ' Catch records MDS1004.
                        ElseIf .fu_task Like "#* *" Then
                            ' structured field for fu_task has form nnn xxx where nnn is numeric TaskUID, xxx is TaskLabel
                            strParts = Split(.fu_task, " ", 2)
                            taskRunning = table.GetTask(Convert.ToInt32(strParts(0)))
                            If taskRunning Is Nothing Then
                                strError = "Error 9001: Follow-up task does not exist"
                            ElseIf taskRunning.task_status <> "running" Then
                                strError = "Error 9002: Follow-up task is not running"
                            End If
                        Else
                            strError = "Error 9003: Follow-up task not defined"
                        End If

                    End If
                    If strError > "" Then
                        .action_request = Nothing
                        .action_response = strError
                        table.Update(task)
                        Exit Try
                    End If

                    ' validity check on monitor directory
                    If .schedule_type = "now" Or .schedule_type = "timed" Or .schedule_type = "after" Then
                        nfiles = table.GetFileCountForTask(task)
                        If nfiles = 0 Then
                            .action_request = Nothing
                            .action_response = "Error 9004: No data files specified for batch task"
                            table.Update(task)
                            Exit Try
                        End If
                    End If

                    ' validity check on parameter file or parameter set
                    If g_bparametersFromFile Then
                        ' The parameter file is checked at its local path, the same path the job
                        ' will use.
                        If Not IO.File.Exists(GetLocalName(.parameter_set)) Then
                            strError = "Error 9005: Cannot find parameter file on disk"
                        End If
                    Else
                        Dim param_set_table = New DaemonParamsTable(db_connection)
                        ' When not in file mode, the set is looked up by label in the parameters
                        ' table.
                        Dim your_params As DaemonParamsRow = param_set_table.GetParameterSetWithLabel(.parameter_set)
                        If your_params Is Nothing Then
                            strError = "Error 9006: Cannot find parameter set in table"
                        End If
                    End If
                    If strError > "" Then
                        .action_request = Nothing
                        .action_response = strError
                        table.Update(task)
                        Exit Try
                    End If

                    ' Validity check on import filter
                    Dim strFilter As String, strPath As String
                    strFilter = GetFieldOrDefault(.import_filter, "--- None ---")
                    strPath = ""
                    ' "--- None ---" is also the default for a null filter, so a missing field
                    ' needs no checks.
                    Select Case strFilter
                        Case "--- None ---"
                            ' no checks needed

                        Case "Mascot Distiller"
                            ' more checks may be needed
                            If Not DistillerAvailable Then
                                strError = "Error 9014: Mascot Distiller not found or not operational"
                            End If

                        Case Else
                            ' too many filters to check for individually...

                            Using pref As New PreferenceStore(PreferenceStore.eArea.eUser, "Preferences", False)
                                ' A filter other than these two has its executable path looked up
                                ' in preferences, using the filter name as the key.
                                strPath = pref.GetValue(strFilter)

                                ' A missing key and an empty path both give error 9016. A path to
                                ' a file that does not exist gives 9017.
                                If IsNothing(strPath) Then
                                    strError = "Error 9016: Path for import filter " & strFilter & " not defined in registry"

                                ElseIf strPath > "" Then
                                    ' test presence of application
                                    If Not IO.File.Exists(strPath) Then
                                        strError = "Error 9017: Import filter " & strFilter & " not found"
                                    End If

                                Else
                                    strError = "Error 9016: Path for import filter " & strFilter & " not defined in registry"

                                End If
                            End Using
                    End Select
                    If strError > "" Then
                        .action_request = Nothing
                        .action_response = strError
                        table.Update(task)
                        Exit Try
                    End If

                    ' Validity check that peak list cache is present
                    strPeakListCache = IO.Path.Combine(peak_list_root, $"{ .task_UID.Value} { .task_label}")
                    If Not IO.Directory.Exists(strPeakListCache) Then
                        ' Have another go...
                        Try
                            IO.Directory.CreateDirectory(strPeakListCache)
                        Catch ex As Exception

                        End Try
                        ' The directory is checked again because CreateDirectory errors are
                        ' swallowed.
                        If Not IO.Directory.Exists(strPeakListCache) Then
                            ' write error message and give up
                            strError = "Error 9015: Cannot create peak list cache folder"
                            .action_request = Nothing
                            .action_response = strError
                            table.Update(task)
                            Exit Try
                        End If
                    End If

                    Select Case .schedule_type
                        Case "now"
                            ' "now" makes the files due immediately.
                            d = Now
                        Case "timed"
                            ' "timed" uses the task's stored start time.
                            d = .start_time.Value
                        Case "after"
                            ' "after" moves the files 36500 days, about a century, into the
                            ' future. They are due at that date until their dates are set again.
                            d = Date.FromOADate(Now.ToOADate + 36500)
                        Case Else
                            ' What?? never get here...
                    End Select
                    ' the task's files are due at the schedule's date (an after task's are re-stamped
                    ' when the task it follows ends)
                    If d <> Nothing Then
                        ' Every file row of this task gets the same next_action date, and each is
                        ' written back through TryToUpdateRow.
                        Dim fileTable As New DaemonFileTable(db_connection, .task_UID.Value)
                        fileTable.Reload()
                        For Each f As DaemonFileRow In fileTable
                            f.next_action = d
                            TryToUpdateRow(fileTable, f)
                        Next
                    End If

                    ' validity check complete, now update status of task in database
                    .task_status = "running"
                    .action_request = Nothing
                    .action_response = "OK"
                    ' The task is marked running before its job exists. A failure after this point
                    ' still reaches the Catch, which overwrites the response.
                    table.Update(task)

                    ' The job class depends on DistillerAvailable, as in ReloadJobs.
                    If DistillerAvailable Then
                        j = New clsDistillerJob
                    Else
                        j = New clsJob
                    End If

                    ' The job gets the next "T" key and TaskIndex moves on, as in ReloadJobs.
                    colJobs.Add(j, "T" & CStr(TaskIndex))
                    TaskIndex = TaskIndex + 1
                    j.follow_up = GetFieldOrDefault(.follow_up, CType(0, Short))
                    j.fu_discard = GetFieldOrDefault(.fu_discard, False)
                    j.fu_interval = GetFieldOrDefault(.fu_interval, "days")
                    j.fu_move = GetFieldOrDefault(.fu_move, False)
                    j.fu_number = GetFieldOrDefault(.fu_number, CType(1, Integer))
                    j.fu_repeat = GetFieldOrDefault(.fu_repeat, False)
                    j.fu_score = GetFieldOrDefault(.fu_score, CType(0, Integer))
                    j.fu_task = GetFieldOrDefault(.fu_task, "--- None ---")
                    j.import_filter = GetFieldOrDefault(.import_filter, "--- None ---")
                    j.filter_options = GetFieldOrDefault(.filter_options, "")
                    j.filter_fields = GetFieldOrDefault(.filter_fields, "")
                    j.export_fields = GetFieldOrDefault(.export_fields, "")
                    j.monitor_directory = GetLocalName(GetFieldOrDefault(.monitor_directory, ""))
                    j.monitor_filename = GetFieldOrDefault(.monitor_filename, "*.*")
                    j.new_files_only = GetFieldOrDefault(.new_files_only, False)
                    j.sub_directories = GetFieldOrDefault(.sub_directories, False)
                    j.merge_data_files = GetFieldOrDefault(.merge_data_files, False)
                    j.search_priority = GetFieldOrDefault(.search_priority, CType(0, Short))
                    If g_bparametersFromFile Then
                        j.parameter_set = GetLocalName(.parameter_set)
                    Else
                        j.parameter_set = .parameter_set
                    End If
                    j.schedule_type = .schedule_type
                    j.start_time = .start_time.Value
                    j.Status = .task_status
                    j.task_label = .task_label
                    j.uID = .task_UID.Value
                    ' Nullable ToString gives the UID's digits, so the path matches the folder
                    ' checked above.
                    j.Peak_list_cache = IO.Path.Combine(peak_list_root, .task_UID.ToString & " " & .task_label)
                    j.auto_print = GetFieldOrDefault(.auto_print, False)
                    j.start_after = GetFieldOrDefault(.start_after, "")
                    ' As in ReloadJobs, an empty URL for the parameter set falls back to
                    ' default_mascot_url.
                    s = getMascotUrl(.parameter_set)

                    If s > "" Then
                        j.task_mascot_url = s
                    Else
                        j.task_mascot_url = default_mascot_url
                    End If
                    j.mascot_user_id = .mascot_user_id
                    j.sessionID = ""
                    j.pre_task_command = GetFieldOrDefault(.pre_task_command, "")
                    j.pre_task_wait = GetFieldOrDefault(.pre_task_wait, False)
                    j.pre_task_halt = GetFieldOrDefault(.pre_task_halt, False)
                    j.pre_search_command = GetFieldOrDefault(.pre_search_command, "")
                    j.pre_search_wait = GetFieldOrDefault(.pre_search_wait, False)
                    j.pre_search_halt = GetFieldOrDefault(.pre_search_halt, False)
                    j.post_search_command = GetFieldOrDefault(.post_search_command, "")
                    j.post_search_wait = GetFieldOrDefault(.post_search_wait, False)
                    j.post_search_halt = GetFieldOrDefault(.post_search_halt, False)
                    j.post_task_command = GetFieldOrDefault(.post_task_command, "")
                    j.post_task_wait = GetFieldOrDefault(.post_task_wait, False)
                    j.post_task_halt = GetFieldOrDefault(.post_task_halt, False)
                    g_Log.AddEvent(MascotLog.eEventLevel.eInformation, .task_UID.Value, .task_label, " ", "Starting new task")

                    ' True is only reached after every check passed and the job was added.
                    RunNewTask_result = True
                End With

            End Using
        Catch ex As Exception
            ' Unexpected errors are logged under MDS1004 and recorded on the row. A validation
            ' message already set in strError is preferred over the exception text.
            s = "(MDS1004) " & ex.Message
            g_Log.AddEvent(MascotLog.eEventLevel.eError, 0, " ", " ", s)

            task.action_request = Nothing
            task.action_response = If(strError > "", strError, s)
            ' A fresh connection is opened because the one used above has already been disposed by
            ' its Using block.
            Using db_connection2 = New MascotDBConnection(strADOConnect, iOdbcDbEngine)
                Dim table2 = New DaemonTaskTable(db_connection2)
                table2.Update(task)
            End Using
        End Try

        ' False means the request was rejected or failed. The reason is in the row's
        ' action_response.
        Return RunNewTask_result

    End Function

End Class
