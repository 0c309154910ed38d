Imports System.Reflection.Assembly
Imports System.ComponentModel
Imports System.EventArgs
Imports System.Diagnostics.EventLog
Imports System.Resources.ResourceManager
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal


''' <summary>
''' Named String-to-String dictionary type, returned by GetAllSettings.
''' </summary>
Public Class StringDictionary
    Inherits Dictionary(Of String, String)
End Class


''' <summary>
''' Reads and writes values under Software\QuasaNix\MascotDaemon\&lt;Location&gt; in HKLM or HKCU.
''' The key is opened lazily and held open until Location changes or Dispose runs.
''' </summary>
Public Class PreferenceStore
    Implements IDisposable	   'needed to support using construct

    Const m_ksMascotDaemonRootKey As String = "Software\QuasaNix\MascotDaemon"

    ''' <summary>
    ''' m_Key and m_key in this class are the same field, because Visual Basic identifiers are
    ''' case-insensitive.
    ''' </summary>
    Dim m_RootKey As Microsoft.Win32.RegistryKey = Nothing
    Dim m_Key As Microsoft.Win32.RegistryKey = Nothing
    Dim m_Area As eArea
    Dim m_sLocation As String = ""
    Dim m_bWritable As Boolean = False

    Public Enum eArea
        eGlobal
        eUser
    End Enum

    Public Property Location() As String
        Get
            Return m_sLocation
        End Get
        Set(ByVal value As String)
            ' Changing the location closes the open key, so the next access opens the new path;
            ' assigning the same value keeps the key open.
            If m_sLocation <> value Then
                CloseKey()
            End If
            m_sLocation = value
        End Set
    End Property

    Public ReadOnly Property Area() As eArea
        Get
            Return m_Area
        End Get
    End Property

    Public ReadOnly Property Writable() As Boolean
        Get
            Return m_bWritable
        End Get
    End Property

    ''' <summary>
    ''' Opens without creating, so a missing key gives False rather than being created; an open
    ''' failure also gives False. The key stays open afterwards.
    ''' </summary>
    Public ReadOnly Property Exists() As Boolean
        Get
            Try
                Call OpenKey(False)
            Catch ex As Exception
                Return False
            End Try
            Return Not m_key Is Nothing
        End Get
    End Property

    ''' <summary>
    '''Constructor for object to manipulate and access persistent settings
    ''' </summary>
    ''' <param name="Area">Whether setting is applicable for all users or just the current user</param>
    ''' <param name="sLocation">Name (not full path) of registry key.</param>
    ''' <param name="bWritable">If true then changes can be written otherwise read-only</param>
    ''' <remarks></remarks>
    Public Sub New(Area As eArea, sLocation As String, bWritable As Boolean)
        m_Area = Area
        m_sLocation = sLocation
        m_bWritable = bWritable
    End Sub

    ''' <summary>
    ''' Opens the key and creates it if missing; a value name that does not exist gives Nothing.
    ''' </summary>
    Public Function GetValue(sValueName As String)
        OpenKey()
        Return m_key.GetValue(sValueName)
    End Function

    Public Sub SetValue(sValueName As String, sValue As Object)
        OpenKey()
        m_Key.SetValue(sValueName, sValue)
    End Sub


    ''' <summary>
    ''' Each value goes through CStr, so numeric values become text, and a value CStr cannot convert
    ''' throws. An empty key gives an empty dictionary.
    ''' </summary>
    Public Function GetAllSettings() As StringDictionary
        OpenKey()
        Dim oValues As New StringDictionary
        Dim names As String() = m_key.GetValueNames
        For Each name As String In names
            oValues.Add(name, CStr(m_key.GetValue(name)))
        Next
        Return oValues
    End Function

    Public Function GetAllSettingNames() As String()
        OpenKey()
        Return m_key.GetValueNames()
    End Function

    ''' <summary>
    ''' Unlike the instance methods, sLocation here is relative to the hive root, not to the
    ''' MascotDaemon root key. An area outside the enum leaves key as Nothing, so the result is
    ''' False.
    ''' </summary>
    Public Shared Function ExistsKey(Area As eArea, sLocation As String) As Boolean
        Dim RootKey As Microsoft.Win32.RegistryKey = Nothing
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Dim bExists As Boolean = False

        Select Case Area
            Case eArea.eGlobal
                RootKey = Registry.LocalMachine
                key = RootKey.OpenSubKey(sLocation, False)
            Case eArea.eUser
                RootKey = Registry.CurrentUser
                key = RootKey.OpenSubKey(sLocation, False)
        End Select
        bExists = Not key Is Nothing
        If Not key Is Nothing Then
            key.Close()
        End If
        If Not RootKey Is Nothing Then
            RootKey.Close()
        End If
        Return bExists
    End Function

    ''' <summary>
    ''' Opens the key once and caches it; later calls reuse it. With bCreate, a missing key is
    ''' created and the world SID's account gets full control with container and object inheritance,
    ''' so every user can later read and write it. Failures are rethrown as ApplicationException
    ''' carrying the key path.
    ''' </summary>
    Private Sub OpenKey(Optional bCreate As Boolean = True)
        If String.IsNullOrEmpty(m_sLocation) Then
            Throw New ApplicationException("Failed to open registry key - location not set")
        End If
        If (m_Key Is Nothing) Then
            Select Case m_Area
                Case eArea.eGlobal
                    m_RootKey = Registry.LocalMachine
                Case eArea.eUser
                    m_RootKey = Registry.CurrentUser
            End Select
            Try
                ' OpenSubKey returns Nothing for a missing key rather than throwing; the create
                ' step below handles that case.
                m_key = m_RootKey.OpenSubKey(Path.Combine(m_ksMascotDaemonRootKey, m_sLocation), m_bWritable)
            Catch ex As Exception
                Throw New ApplicationException(String.Format("Unable to open registry key {0}", Path.Combine(Microsoft.Win32.Registry.LocalMachine.Name, m_ksMascotDaemonRootKey, m_sLocation)))
            End Try
        End If
        Try
            If m_key Is Nothing AndAlso bCreate Then
                ' CreateSubKey opens the new key for writing, regardless of m_bWritable.
                m_key = m_RootKey.CreateSubKey(Path.Combine(m_ksMascotDaemonRootKey, m_sLocation))
                Try
                Dim dirInfo As RegistrySecurity = m_key.GetAccessControl()
                Dim secId As New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)
                Dim secName As NTAccount = DirectCast(secId.Translate(GetType(NTAccount)), NTAccount)
                Dim accRule As RegistryAccessRule = New RegistryAccessRule(
                                      secName.ToString(),
                                      RegistryRights.FullControl,
                                      InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                                      PropagationFlags.None,
                                      AccessControlType.Allow)
                dirInfo.AddAccessRule(accRule)
                m_key.SetAccessControl(dirInfo)
                Catch ex As PlatformNotSupportedException
                    ' Mono's registry keeps no access rules: the new key keeps its defaults.
                End Try
            End If
        Catch ex As Exception
            Dim strMsg As String
            ' The message shows which step failed: no key means creation failed, and an existing
            ' key means the security change failed.
            If m_key Is Nothing Then strMsg = "Unable to create registry key {0}" Else strMsg = "Unable to change security settings for registry key {0}"
            Throw New ApplicationException(String.Format(strMsg, Path.Combine(Microsoft.Win32.Registry.LocalMachine.Name, m_ksMascotDaemonRootKey, m_sLocation)))
        End Try
    End Sub

    ''' <summary>
    ''' Closes both keys and clears them so that OpenKey will reopen; a second call does nothing.
    ''' </summary>
    Private Sub CloseKey()
        If Not m_key Is Nothing Then
            m_key.Close()
            m_key = Nothing
        End If
        If Not m_RootKey Is Nothing Then
            m_RootKey.Close()
            m_RootKey = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseKey()
    End Sub
End Class
