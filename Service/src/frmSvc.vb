Imports System.Windows.Forms

''' <summary>
''' The window the engine shows while it runs as an application rather than as a Windows service.
''' Service1.Main keeps the engine alive in a loop that calls DoEvents, which pumps this window's messages.
''' </summary>
Public Class frmSvc
    Inherits Form

    Public Sub New()
        MyBase.New()
        Me.Text = ThisApp
    End Sub

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

End Class
