' Four-button dialog where each button stores its result in mbRes and closes the form; on load it
' takes caption and text from cpt and txt, enlarges itself to fit the label, and captions the
' buttons from lg.
Option Strict Off
Option Explicit On
Imports ELS_CLI_1.MsgInfo
Friend Class msgbox4F
	Inherits System.Windows.Forms.Form

	Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
		
		mbRes = MsgBoxResult.No
		Me.Close()
		
	End Sub

	Private Sub cmdNoAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNoAll.Click
		
		' The no-to-all button reports Cancel.
		mbRes = MsgBoxResult.Cancel
		Me.Close()
		
	End Sub

	Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
		
		mbRes = MsgBoxResult.Yes
		Me.Close()
		
	End Sub

	Private Sub cmdYesAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYesAll.Click
		
		' 8 is not a named MsgBoxResult member, so yes-to-all stays distinct from every standard
		' result.
		mbRes = CType(8, MsgBoxResult)
		Me.Close()
		
	End Sub

	Private Sub msgbox4F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim mx, my, dx, dy As Integer
		Dim tx, ty, th As Integer
		Dim dh As Integer
		
		Me.Text = cpt
		lblText.Text = txt
		
		tx = lblText.Left
		mx = lblText.Width
		mx = tx + mx + 26
		
		
		dx =  Me.Width
		' The form widens to the label's right edge plus 26, and the buttons shift by half the
		' increase to stay centred. For example, Left 20, Width 400 and form width 300 give width
		' 446 and a shift of 73.
		If dx < mx Then
			Me.Width = mx
			dx = (mx - dx) \ 2
			cmdYes.Left = cmdYes.Left + dx
			cmdYesAll.Left = cmdYesAll.Left + dx
			cmdNo.Left = cmdNo.Left + dx
			cmdNoAll.Left = cmdNoAll.Left + dx
		End If
		
		ty = lblText.Top
		tx = cmdYes.Top
		th = lblText.Height
		dy =  Me.Height
		' The form grows only when the label bottom comes within 13 of the buttons. It grows to
		' the label bottom plus 90 and pushes the buttons down by the same amount, and it never
		' shrinks.
		If ty + th > tx - 13 Then
			my = ty + th + 90
			dh = my - dy
			If dh > 0 Then
				Me.Height = Me.Height + dh
				cmdYes.Top = cmdYes.Top + dh
				cmdYesAll.Top = cmdYesAll.Top + dh
				cmdNo.Top = cmdNo.Top + dh
				cmdNoAll.Top = cmdNoAll.Top + dh
			End If
		End If
		
		cmdYes.Text = lg(30)
		cmdYesAll.Text = lg(31)
		cmdNo.Text = lg(32)
		cmdNoAll.Text = lg(33)
		
		cmdNo.Enabled = Not vbNoDisabled
	End Sub
End Class
