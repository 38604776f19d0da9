' Three-button message dialog driven by the shared MsgInfo record. Load reads the caption, text
' and style from it, and the button handlers write the chosen MsgBoxResult back to MsgInfo.mbRes.
' Load first sets mbRes to Cancel, so closing the form any other way, including the
' information-style timeout, reports Cancel.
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
		Me.DialogResult = System.Windows.Forms.DialogResult.No
	End Sub
	
	Private Sub msgbox3F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
        Me.Text = MsgInfo.cpt
        Timer1.Enabled = False
        ' Masking with &HF0 keeps only the icon bits of the style. Information messages also arm a
        ' 10-second timer that dismisses the dialog.
        Select Case MsgInfo.mbStyle And &HF0S
            Case MsgBoxStyle.Critical
                pic1.Image = img1.Images.Item(3)
            Case MsgBoxStyle.Question
                pic1.Image = img1.Images.Item(4)
            Case MsgBoxStyle.Exclamation
                pic1.Image = img1.Images.Item(5)
            Case MsgBoxStyle.Information
                pic1.Image = img1.Images.Item(6)
                Timer1.Interval = 10000
                Timer1.Enabled = True
        End Select
        ' With DefaultButton2, No gets the lowest tab index, so it takes the initial focus.
        If (MsgInfo.mbStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
            cmdYes.TabIndex = 2 : cmdNo.TabIndex = 0 : cmdEsc.TabIndex = 1
        End If
        lblText.Text = MsgInfo.txt
        Dim w1, dy, dh, formh As Integer
        ' Widens the form when the label's right edge plus a 400-unit margin would not fit.
        w1 = CTwipsX(lblText.Left) + CTwipsX(lblText.Width) + 400
        If CTwipsX(Me.Width) < w1 Then
            Me.Width = CPixelsX(w1)
        End If
        dy = CTwipsY(lblText.Top)
        Dim btnTop As Integer = CTwipsY(cmdYes.Top)
        dh = CTwipsY(lblText.Height)
        formh = CTwipsY(Me.Height)
        ' If the label's bottom comes within 200 units of the buttons, the form grows so that the
        ' label bottom plus 1200 fits. For example, top 300, height 2000, buttons at 1800 and form
        ' height 3000 give 300 + 2000 + 1200 - 3000 = 500 extra.
        If dy + dh > btnTop - 200 Then
            dh = dy + dh + 1200 - formh
            If dh > 0 Then Me.Height = CPixelsY(CTwipsY(Me.Height) + dh)
        End If
        CenterForm(Me)
        cmdYes.Text = lg(38) ' "Yes"
        cmdNo.Text = lg(39) '"No"
        cmdEsc.Text = lg(40) '"Esc"
        MsgInfo.mbRes = MsgBoxResult.Cancel

    End Sub
	
	Private Sub msgbox3F_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		
		Timer1.Enabled = False
        pic1.Image = Nothing
        lblText.Text = ""
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        ' mbRes still holds the Cancel set in Load, so a timeout reports Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
End Class
