Friend Class frmSplash
	Inherits System.Windows.Forms.Form
	
	
	Private Sub frmSplash_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Click
    Close()
  End Sub
	
	Private Sub frmSplash_KeyPress(ByVal eventSender As Object, ByVal eventArgs As KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
    Close()
    eventArgs.KeyChar = ChrW(KeyAscii)
    If(KeyAscii = 0) Then eventArgs.Handled = true
  End Sub
	
	Private Sub frmSplash_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
    HelpContext()
    lblMessage.Text = " "
    lblVersion.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
    If My.Application.Info.Version.Revision >0 Then lblVersion.Text &= "." & My.Application.Info.Version.Revision
    If Environment.Is64BitProcess Then
      lblVersion.Text &= " (64-bit)"
    Else
      lblVersion.Text &= " (32-bit)"
    End If

    lblCopyright.Text = "Copyright 1999-2024"
    ' Processes pending messages so the labels paint before the caller goes on.
    Application.DoEvents()
  End Sub
	
	Public Sub ShowMessage(ByVal sMsg As String)
    lblMessage.Text = sMsg
    lblMessage.Visible = True
    lblVersion.Visible = True
    lblCopyright.Visible = True
    Application.DoEvents()
  End Sub
	
	Public Sub DelayClose(ByVal iSeconds As Integer)
    lblMessage.Text = ""
    ' Seconds become milliseconds, e.g. 3 gives 3000.
    m_tmrClose.Interval = (iSeconds * 1000)
    m_tmrClose.Enabled = true
    m_tmrClose.Start()
  End Sub
	
	Private Sub lblCopyright_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblCopyright.Click
    Close()
  End Sub
	
	Private Sub lblMessage_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblMessage.Click
    Close()
  End Sub
	
	Private Sub lblVersion_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblVersion.Click
    Close()
  End Sub
	
	Private Sub HelpContext()
    frmMain.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
    frmMain.HelpProvider1.SetHelpKeyword(Me, "Documents/Introduction.htm")
  End Sub
  
  Private Sub m_tmrClose_Tick(sender As Object, e As EventArgs) Handles m_tmrClose.Tick
  ' The first tick ends the delay by dropping opacity to 0.95 and switching to 100 ms ticks; each
  ' later tick subtracts 0.05 until opacity reaches zero.
  If Me.Opacity = 1 Then
    Me.Opacity = 0.95
    Me.m_tmrClose.Interval = 100
  Else
    If Me.Opacity <= 0 Then
      Me.m_tmrClose.Stop()
      Me.Close()
    Else
      Me.Opacity -= 0.05
    End If
  End If
  End Sub
End Class
