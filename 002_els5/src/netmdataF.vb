' Dialog that asks for a NetManager number and, on OK, packs a type prefix, the number and the
' fixed suffix "0106" into the form's Tag for the caller. Load picks the title and prefix from the
' device type and prefills the number from the device parameter string. The mouse pointer code
' doubles as a busy flag: while it is nonzero, Esc, OK and closing are all refused. UnloadMode
' records how the form was left.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class netmdataF
	Inherits System.Windows.Forms.Form
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
	Private FormLoaded As Boolean
	
	Public Sub Unload()
		If FormLoaded Then
			UnloadMode = CONSTS.UnloadModeEnum.ulUnload
			Close()
		End If
	End Sub
	
	
	''' <summary>
	''' Only codes 0, 11 and 13 map to cursors; any other raises error 5. The getter returns the
	''' stored code, which the handlers read as the busy flag.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal value As Integer)
			FormMousePtr = value
			Select Case FormMousePtr
				Case 0
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Call Err.Raise(5)
			End Select
		End Set
	End Property
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' Resetting DialogResult to None keeps the button's own result from closing the form while
		' busy.
		If MousePointer <> 0 Then
			DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If MousePointer <> 0 Then
			Exit Sub
		End If
		MousePointer = 11
		If txtNetMSNr.Text = "" Then
			Call xSetFocus(txtNetMSNr, False)
			Call BeepZ()
		Else
			' For example, prefix "C1" and number "12345678" give "C1123456780106".
			Tag = txtSolnoRioTyp.Text & txtNetMSNr.Text & "0106"
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            MousePointer = 0
            DialogResult = System.Windows.Forms.DialogResult.OK
		End If
		' Also runs after the empty-field path, so the cursor returns to default either way.
		MousePointer = 0
	End Sub

    Private Sub netmdataF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.F1 : els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub

    Private Sub netmdataF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub netmdataF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Disposed clears this flag, so only a new instance loads again.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        CenterToParent()
        ' The caller sees "cancel" unless OK replaces the Tag.
        Tag = "cancel"
        frmSolnoRio.Text = ""
        Select Case device.DeviceTyp.Value
            Case "22", "47", "4B", "4F" 'RF Geraet - RF NetManager
                Text = "ELS RF NetManager"
                txtSolnoRioTyp.Text = "C1"
            Case Else
                Text = "ELS NetManager"
                txtSolnoRioTyp.Text = "C0"
        End Select
        If device.DallevexPara.Length = 0 Then
            lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1559))
            txtNetMSNr.Text = ""
        Else
            lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1560))
            ' Mid is 1-based and takes characters 3 to 10; a shorter string yields whatever
            ' remains.
            txtNetMSNr.Text = Mid(device.DallevexPara, 3, 8)
        End If
        lblNetMSNr.Text = LG(290) & VB.Space(1) & ":"
        '
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
    End Sub
    Private Sub netmdataF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MousePointer <> 0 Then
            Call BeepX()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub netmdataF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
