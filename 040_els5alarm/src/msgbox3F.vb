' Shows a message dialog from the shared MsgInfo record. On load it takes the caption, text and
' style, picks an icon, reorders the tab stops for DefaultButton2, grows the form to fit the text
' and presets mbRes to Cancel. The buttons write Yes, No or Cancel back, and the Information style
' closes itself after ten seconds.
Option Strict Off
Option Explicit On

Friend Class msgbox3F
	Inherits System.Windows.Forms.Form

	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        MsgInfo.mbRes = MsgBoxResult.Cancel
	End Sub
	
	
	Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        MsgInfo.mbRes = MsgBoxResult.Yes
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	    
	End Sub
	
	  
	Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        MsgInfo.mbRes = MsgBoxResult.No
		Me.DialogResult = System.Windows.Forms.DialogResult.No  'exit form
		
	End Sub
	
	Private Sub msgbox3F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim mbIcon As Integer
        Dim pixY, pixX As Integer
		Dim twpcx, mweitx, emx, lweit1 As Integer
		Dim x1 As Integer
		Dim loop_Renamed, opto, diffo, hoehe As Integer
		
        Me.Text = MsgInfo.cpt
		' add caption to dialog
		Timer1.Enabled = False
		
		' Keeps the icon bits only: style 292 And &HF0 gives 32, the Question image.
		mbIcon = MsgInfo.mbStyle And &HF0s
        ' evaluate bit
		
		Select Case mbIcon
			Case MsgBoxStyle.Critical
                pic1.Image = img1.Images.Item(3) ' select icon type
			Case MsgBoxStyle.Question
                pic1.Image = img1.Images.Item(4) ' select icon type
			Case MsgBoxStyle.Exclamation
                pic1.Image = img1.Images.Item(5) ' select icon type
			Case MsgBoxStyle.Information
                pic1.Image = img1.Images.Item(6) ' select icon type
				' Only the Information style arms this 10000 ms auto-close.
				Timer1.Interval = 10000
				Timer1.Enabled = True
		End Select
		
		' For style 292, 292 And 256 = 256, so No gets TabIndex 0 and takes the first focus.
		If (MsgInfo.mbStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
			cmdYes.TabIndex = 2
			cmdNo.TabIndex = 0
			cmdEsc.TabIndex = 1
		End If
		
		lblText.Text = MsgInfo.txt
		' set the text
		
		lweit1 = CTwipsX(lblText.Left)
		mweitx = CTwipsX(lblText.Width)
		' E.g. 240 + 4000 + 400 = 4640; the form is widened to this, never narrowed.
		emx = lweit1 + mweitx + 400
		twpcx = CTwipsX(Me.Width)
		' check width
		If twpcx < emx Then
			Me.Width = CPixelsX(emx)
		End If
		
		' check heigth
		opto = CTwipsY(lblText.Top)
		' get top of label
		diffo = CTwipsY(cmdYes.Top)
		' get top command buttom
		hoehe = CTwipsY(lblText.Height)
		' get height of lbltext
		pixY = CTwipsY(Me.Height)
		
		' E.g. label top 300 + height 2000 = 2300 > 2200 - 200, so the target is 3500 and a
		' 3000-high form grows by 500.
		If opto + hoehe > diffo - 200 Then
			x1 = opto + hoehe + 1200
			' add grap under the label
			loop_Renamed = x1 - pixY
			If loop_Renamed > 0 Then
                Me.Height = CPixelsY(CTwipsY(Me.Height) + loop_Renamed)
			End If
		End If
		
		CenterForm(Me)
		
		cmdYes.Text = lg(38)
		cmdNo.Text = lg(39)
		cmdEsc.Text = lg(40)
		
		' Answer kept by any close that is not a Yes or No click, the timer's included.
		MsgInfo.mbRes = MsgBoxResult.Cancel

	End Sub

	Private Sub msgbox3F_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Timer1.Enabled = False
        pic1.Image = Nothing
		lblText.Text = ""
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		Timer1.Enabled = False
		
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		
	End Sub
	
End Class
