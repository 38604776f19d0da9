' Main window that sizes itself on Load and, only on its first activation, loads the log file. It
' ends the application if loading fails.
Option Strict Off
Option Explicit On

Friend Class captpsrvF
	Inherits System.Windows.Forms.Form
    Dim boFirstActivate As Boolean
	
    Private Sub captpsrvF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		
		' Activated fires each time the window regains focus, and this flag keeps the file from
		' loading again.
		If boFirstActivate Then
			Exit Sub
		End If
		
		boFirstActivate = True
		
		Me.Refresh()
		rtText1.Refresh()
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		' Lets the form and the wait cursor paint before the load blocks the UI thread.
		System.Windows.Forms.Application.DoEvents()
		
		If Not Load_KBildRTF() Then
			System.Windows.Forms.Application.Exit()
		End If
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
    Private Sub captpsrvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'TOP, LEFT und SIZE StArbeitsbereiche
        Me.Text = AppTitle
        Me.Left = My.Computer.Screen.WorkingArea.Left + 150
        Me.Top = My.Computer.Screen.WorkingArea.Top + 50
        Me.Width = 500
        Me.Height = My.Computer.Screen.WorkingArea.Height - 100

    End Sub
End Class
