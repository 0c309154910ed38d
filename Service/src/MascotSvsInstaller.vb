Imports System.Configuration.Install
Imports System.ServiceProcess

''' <summary>
''' Installs the engine as the Windows service MascotDaemonEngine (Service1.Main, /install and /uninstall).
''' </summary>
Public Class MascotSvsInstaller
    Inherits Installer

    Public Sub New()
        MyBase.New()
        Installers.Add(New ServiceProcessInstaller With {.Account = ServiceAccount.LocalSystem})
        Installers.Add(New ServiceInstaller With {.ServiceName = "MascotDaemonEngine", .DisplayName = ThisApp,
                                                  .StartType = ServiceStartMode.Automatic})
    End Sub

End Class
