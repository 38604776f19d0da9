' Main window that shows the log file. It sets its size and position on Load and loads the file
' only once, on its first activation.
Option Strict Off
Option Explicit On 
Friend Class captclisrvF
  Inherits System.Windows.Forms.Form

  Private Sub captclisrvF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
    Static IsFirst As Boolean
    ' IsFirst becomes True after the first activation, so every later activation returns here.
    If IsFirst Then Return
    IsFirst = True
    Me.Refresh()
    rtText1.Refresh()
    Me.Cursor = Cursors.WaitCursor
    Application.DoEvents()
    If Load_KBildRTF() = False Then
      Application.Exit()
    End If
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub captclisrvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Me.Text = AppTitle
    Me.Left = My.Computer.Screen.WorkingArea.Left + 250
    Me.Top = My.Computer.Screen.WorkingArea.Top + 50
    Me.Width = 500
    ' On a working area 1040 pixels high, the window is 940 pixels high.
    Me.Height = My.Computer.Screen.WorkingArea.Height - 100
  End Sub
End Class
