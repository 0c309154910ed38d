' Exposes an object that .NET Remoting passes by reference, so another running instance can check
' that this one responds, ask whether it runs as a service, and stop it through Service1.
Imports MascotLib
Imports System.Runtime.Remoting


''' <summary>
''' An object for inter-running MascotDaemonServer Services communication.
''' </summary>
Public Class ServiceInterCommunication
    Inherits MarshalByRefObject
    Implements IInterCommunication

    ''' <summary>
    ''' Always returns True, so any answer at all shows the remote instance is reachable.
    ''' </summary>
    Public Function IsAlive() As Boolean Implements IInterCommunication.IsAlive
        Return True
    End Function


    Public ReadOnly Property RunningAsService As Boolean Implements IInterCommunication.RunningAsService
        Get
            Return Service1.RunningAsService
        End Get
    End Property


    ''' <summary>
    ''' Because the object is marshalled by reference, this call runs in the process hosting the
    ''' object, not the caller's.
    ''' </summary>
    Public Sub StopService() Implements IInterCommunication.StopService
        Service1.StopService()
    End Sub

End Class
