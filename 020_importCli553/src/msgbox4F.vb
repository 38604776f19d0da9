' Four-button yes/yes-all/no/no-all dialog driven by the shared MsgInfo state: Load reads caption,
' text and the No-disabled flag, grows the form to fit the label, and each button writes its
' answer to MsgInfo.mbRes before closing. Callers set MsgInfo first and read mbRes after the form
' closes.
Imports System.Windows.Forms
Imports ELS_CLI_1
Friend Class msgbox4F
	Inherits System.Windows.Forms.Form


	Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
		MsgInfo.mbRes = MsgBoxResult.No
		Me.Close()
	End Sub

	Private Sub cmdNoAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNoAll.Click
		' No-to-all is reported as Cancel.
		MsgInfo.mbRes = MsgBoxResult.Cancel
		Me.Close()
	End Sub

	Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
		MsgInfo.mbRes = MsgBoxResult.Yes
		Me.Close()
	End Sub

	Private Sub cmdYesAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYesAll.Click
		' Yes-to-all uses 8, outside the named MsgBoxResult values, so callers can tell it from
		' Yes.
		MsgInfo.mbRes = CType(8, MsgBoxResult)
		Me.Close()
	End Sub

	Private Sub msgbox4F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim dx As Integer
		Dim dy As Integer
		Dim lbnew As Integer
		Dim yorig, yorig2, ydeb, yfin As Integer
		Dim x2, larg As Integer

		Text = MsgInfo.cpt
		lblText.Text = MsgInfo.txt

		x2 = lblText.Left
		larg = lblText.width
		lbnew = x2 + larg + 26
		yorig = me.width
		If yorig < lbnew Then
			dx = 0
			Me.Width=lbnew
			' Buttons shift by half the growth to stay centred, e.g. width 300 needing 360 gives
			' dx 30.
			dx = (lbnew - yorig) \ 2
			cmdYes.Left=cmdYes.Left+dx
			cmdYesAll.Left=cmdYesAll.Left+dx
			cmdNo.Left=cmdNo.Left+dx
			cmdNoAll.Left=cmdNoAll.Left+dx
		End If
		
		yorig = lblText.Top
		yorig2 = cmdYes.Top
		ydeb = yorig
		yfin = lblText.height
		lbnew = me.height
		If ydeb + yfin > (yorig2 - 13) Then
			' Grows the form so its height reaches label bottom plus 90, e.g. top 20, height 200,
			' form 250 gives dy 60.
			dy = ydeb + yfin + 90 - lbnew
			If dy > 0 Then
				Me.Height=Me.Height+dy
				cmdYes.Top=cmdYes.Top+dy
				cmdYesAll.Top=cmdYesAll.Top+dy
				cmdNo.Top=cmdNo.Top+dy
				cmdNoAll.Top=cmdNoAll.Top+dy
			End If
		End If
		cmdYes.Text = LOAD_LG.lg(30)
		cmdYesAll.Text = LOAD_LG.lg(31)
		cmdNo.Text = LOAD_LG.lg(32)
		cmdNoAll.Text = LOAD_LG.lg(33)
		cmdNo.Enabled = Not MsgInfo.vbNoDisabled
	End Sub
End Class
