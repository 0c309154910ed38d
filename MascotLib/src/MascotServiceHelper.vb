Imports System.ServiceProcess
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Windows.Forms

''' <summary>
''' Starts, stops and probes the MascotDaemonEngine, which runs either as a Windows service or as a
''' plain executable, and talks to the running engine through a .NET Remoting IPC proxy.
''' </summary>
Public Class MascotServiceHelper
    Implements IDisposable
    ''' <summary>
    ''' Cached remoting proxy, filled on the first successful call of GetRemotingServiceObj and
    ''' reused by later calls; Dispose does not clear it.
    ''' </summary>
    Dim m_obj As IInterCommunication = Nothing
    ''' <summary>
    ''' Channel registered while building the proxy, kept so that Dispose can unregister it.
    ''' </summary>
    Dim m_ipcCh As IChannel = Nothing

    ''' <summary>
    ''' Reports whether the engine answers IsAlive over remoting. A proxy that cannot be built and a
    ''' call that throws both give False; the silent flag is not used here.
    ''' </summary>
    Public Function BlipService(ByRef silent As Boolean) As Boolean
        m_obj = GetRemotingServiceObj()
        Try
            If Not (m_obj Is Nothing) Then
                ' Activator.GetObject does not contact the server, so this call is the first real
                ' round trip and the place where a missing engine shows up as an exception.
                Return m_obj.IsAlive()
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Picks the start path from the registry. If a MascotDaemonEngine service entry with a display
    ''' name exists, the service controller is used; otherwise the executable is launched.
    ''' </summary>
    Public Function StartMascotDaemonService(ByRef silent As Boolean) As Boolean
        If GetRunAsService() Then
            Return StartAsService(silent)
        Else
            Return StartAsApplication(silent)
        End If
    End Function

    Public Function StopMascotDaemonService(ByRef silent As Boolean) As Boolean
        'Check if running as a service. If not running as a service assume running as a Windows Forms application
        m_obj = GetRemotingServiceObj()
        ' If no proxy can be built, the engine counts as already stopped, so True is returned
        ' after the message.
        If (m_obj Is Nothing) Then
            ShowMessage("Mascot Daemon Service is not running", silent)
            Return True
        End If

        Dim bRunAsService As Boolean = True

        Try
            ' Asks the running engine how it was started, so the stop path follows the engine's
            ' own mode rather than the registry check used when starting.
            bRunAsService = m_obj.RunningAsService
        Catch ex As Exception
            ShowMessage("Failed to contact Mascot Daemon Service", silent)
            ' An engine that cannot be reached is treated as nothing to stop, so True is returned.
            Return True
        End Try

        If bRunAsService Then
            ' StopService and StopApplication are declared to return Object, hence the CBool
            ' conversions.
            Return CBool(StopService(silent))
        Else
            Return CBool(StopApplication(silent))
        End If

    End Function

    ''' <summary>
    ''' Shared, so callers can test the install mode without an instance. The service counts as
    ''' installed when its key under HKLM holds a non-empty DisplayName. If the key is absent,
    ''' OpenSubKey returns Nothing and the GetValue call throws; the exception is swallowed,
    ''' filename stays Nothing and the result is False.
    ''' </summary>
    Public Shared Function GetRunAsService() As Boolean
        Dim bisService As Boolean
        Dim key As Microsoft.Win32.RegistryKey
        Dim filename As String
        Try
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\services\MascotDaemonEngine", False)
            filename = key.GetValue("DisplayName")
        Catch ex As Exception
            Console.WriteLine("Exception expected - no registry entry for service")
        Finally
            If key IsNot Nothing Then key.Close()
        End Try

        If String.IsNullOrEmpty(filename) Then
            bisService = False
        Else
            bisService = True
        End If

        Return bisService

    End Function

    ''' <summary>
    ''' Builds the proxy once. It registers an IPC channel with port name MascotClient, authorizes
    ''' the account group of the world SID, then requests a proxy for the engine's well-known URI.
    ''' Any failure returns Nothing and leaves m_obj empty, so the next call tries again.
    ''' </summary>
    Private Function GetRemotingServiceObj() As IInterCommunication
        If (m_obj Is Nothing) Then
            Try
                Dim clientSinkProvider As New System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
                Dim serverSinkProvider As New System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
                ' The world SID is translated to its account name because authorizedGroup takes a
                ' name, and that name varies with the Windows language.
                Dim secId As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing)
                Dim secName As New System.Security.Principal.NTAccount(secId.Translate(GetType(System.Security.Principal.NTAccount)).ToString())

                Dim properties As System.Collections.IDictionary = New System.Collections.Hashtable
                properties.Item("portName") = "MascotClient"
                properties.Item("authorizedGroup") = secName.Value()
                m_ipcCh = New System.Runtime.Remoting.Channels.Ipc.IpcChannel(properties, clientSinkProvider, serverSinkProvider)
                ' The second argument is False, so the channel is registered without requesting
                ' security.
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_ipcCh, False)

                m_obj = DirectCast(Activator.GetObject(GetType(IInterCommunication), "ipc://MascotDaemonServer/MascotDaemonServiceRemote"), IInterCommunication)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Return m_obj
    End Function

    ''' <summary>
    ''' Polls the service up to five times, one second apart. Stopped or Paused triggers Start with
    ''' a one-second wait, and Running returns True. A pending state records a phrase for the final
    ''' message. Example: a service that stays in StartPending for all five passes ends with "Mascot
    ''' Daemon Engine Service is being started" and returns False.
    ''' </summary>
    Private Function StartAsService(bSilent As Boolean) As Boolean
        Dim strExtra As String = ""
        Dim bRunning As Boolean = False

        Try
            Using svc As New ServiceController("MascotDaemonEngine")
                Try
                    For i As Short = 1 To 5
                        Select Case svc.Status
                            Case ServiceControllerStatus.Stopped, ServiceControllerStatus.Paused
                                Try
                                    svc.Start()
                                    ' WaitForStatus throws System.ServiceProcess.TimeoutException
                                    ' if the service is not Running within one second.
                                    svc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromMilliseconds(1000))
                                Catch ex3 As System.ServiceProcess.TimeoutException
                                    'not running yet - the loop checks the status again
                                Catch ex2 As Exception

                                    ' Any start failure other than a timeout ends the method.
                                    ' Access denied gets an administrator hint; both messages pass
                                    ' False for silent, so they are shown even in silent mode.
                                    If ex2.InnerException.Message = "Access is denied" = True Then
                                        ShowMessage(
                                           "You don't have the rights to start a Windows service" & vbCrLf & vbCrLf &
                                           "Run Mascot Daemon as an administrator or start the Mascot Daemon Engine service from the Windows control panel", False)
                                    Else
                                        ShowMessage(String.Format("Failed to start Mascot Daemon Service: {0}", ex2.Message), False)
                                    End If
                                    Return False
                                End Try

                            Case ServiceControllerStatus.StartPending
                                strExtra = "is being started"
                            Case ServiceControllerStatus.StopPending
                                strExtra = "is in the process of being stopped"
                            Case ServiceControllerStatus.Running
                                Return True
                            Case ServiceControllerStatus.ContinuePending
                                strExtra = "is in the process of being continued"
                            Case ServiceControllerStatus.PausePending
                                strExtra = "is in the process of being paused"
                            Case Else
                        End Select
                        ' One-second pause between passes, so the loop spans about five seconds
                        ' plus any start waits.
                        System.Threading.Thread.Sleep(1000)
                    Next
                Catch ex As Exception
                    ShowMessage(String.Format("Unable to communicate with Mascot Daemon Engine Service: {0}", ex.Message), bSilent)
                    Return False
                End Try
            End Using
        Catch ex1 As Exception
            ShowMessage(String.Format("Failed to connect to Mascot Daemon Engine Service: {0}", ex1.Message), bSilent)
            Return False
        End Try
        ' Reached only after five passes without seeing Running. strExtra holds the last pending
        ' state seen, or stays empty if only Stopped or Paused passes occurred.
        ShowMessage(String.Format("Mascot Daemon Engine Service {0}", strExtra), bSilent)
        ' bRunning is not changed in this method, so this path returns False.
        Return bRunning
    End Function

    ''' <summary>
    ''' Launches the engine executable through Utilities._ExecCmd. A launch that throws is logged to
    ''' the Windows event log and leaves retVal at 0, which is then reported as a failure.
    ''' </summary>
    Private Function StartAsApplication(bsilent As Boolean) As Boolean

        Dim retVal As Integer = 0
        Try
            retVal = Utilities._ExecCmd("MascotDaemonEngine.exe", "", False, ProcessWindowStyle.Normal)
        Catch ex As Exception
            MascotLog.CreateWindowsEventLogEntry(String.Format("Failed to launch Mascot Daemon Engine: {0}", ex.Message), EventLogEntryType.Error, "Mascot Daemon")
        End Try
        ' The five-second pause runs whether or not the launch succeeded.
        System.Threading.Thread.Sleep(5000)
        If retVal = 0 Then
            ShowMessage("Failed to start the Mascot Daemon Engine", bsilent)
            Return False
        Else
            ShowMessage("Mascot Daemon Engine is running", bsilent)
            Return True
        End If
    End Function


    ''' <summary>
    ''' Stopping counterpart of StartAsService, with up to five one-second passes. Running or Paused
    ''' issues Stop and waits until Stopped; the next pass then sees Stopped and returns True.
    ''' Because the return type is Object, callers convert the result with CBool.
    ''' </summary>
    Private Function StopService(bSilent As Boolean) As Object
        Dim strExtra As String = ""
        Dim bRunning As Boolean = False
        Try
            Using svc As New ServiceController("MascotDaemonEngine")
                Try
                    For i As Short = 1 To 5
                        Select Case svc.Status
                            Case ServiceControllerStatus.Stopped
                                Return True
                            Case ServiceControllerStatus.StartPending  'ServiceStatus = 2
                                strExtra = "is being started"
                            Case ServiceControllerStatus.StopPending  'ServiceStatus = 3
                                strExtra = "is in the process of being stopped"
                            Case ServiceControllerStatus.Running, ServiceControllerStatus.Paused
                                Try
                                    svc.Stop()
                                    ' No timeout is given, so this call blocks for as long as the
                                    ' service takes to stop.
                                    svc.WaitForStatus(ServiceControllerStatus.Stopped)
                                Catch ex2 As Exception
                                    ShowMessage(String.Format("Failed to stop Mascot Daemon Engine Service: {0}", ex2.Message), bSilent)
                                    Return False
                                End Try
                            Case ServiceControllerStatus.ContinuePending 'ServiceStatus = 5
                                strExtra = "is in the process of being continued"
                            Case ServiceControllerStatus.PausePending 'ServiceStatus = 6
                                strExtra = "is in the process of being paused"
                            Case Else
                        End Select
                        System.Threading.Thread.Sleep(1000)
                    Next
                Catch ex As Exception
                    ShowMessage(String.Format("Unable to communicate with Mascot Daemon Engine Service: {0}", ex.Message), bSilent)
                    Return False
                End Try
            End Using
        Catch ex1 As Exception
            ShowMessage(String.Format("Failed to connect to Mascot Daemon Engine Service: {0}", ex1.Message), bSilent)
            Return False
        End Try
        ' Reached only if the service never showed Stopped within five passes; the message names
        ' the last pending state, and False is returned.
        ShowMessage(String.Format("Mascot Daemon Engine Service {0}", strExtra), bSilent)
        Return bRunning
    End Function

    ''' <summary>
    ''' Used when the engine runs as an application: asks it, through the proxy that
    ''' StopMascotDaemonService has already set in m_obj, to shut itself down. Any exception from
    ''' the call gives False.
    ''' </summary>
    Private Function StopApplication(bsilent As Boolean)
        Try
            m_obj.StopService()
            ShowMessage("Mascot Daemon Engine is not running", bsilent)

        Catch ex As Exception
            ShowMessage("Failed to stop Mascot Daemon Engine", bsilent)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Unregisters the IPC channel and ignores errors, such as a channel that is already
    ''' unregistered. m_obj and m_ipcCh keep their values.
    ''' </summary>
    Private Sub ReleaseRemotingServiceObj()
        If Not (m_ipcCh Is Nothing) Then
            Try
                System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(m_ipcCh)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' All user feedback goes through here. The silent flag suppresses the error box, but callers
    ''' that pass a literal False always show it.
    ''' </summary>
    Private Sub ShowMessage(sMsg As String, bSilent As Boolean)
        If bSilent = False Then
            MessageBox.Show(sMsg, "Mascot Daemon", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first Dispose with disposing True releases the channel; later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                ReleaseRemotingServiceObj()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
