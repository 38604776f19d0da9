' Dialog for editing a device's IPv4 address or host name, subnet mask and gateway. Load fills the
' fields from the caller-set properties and the current device record. The OK handler checks each
' field in turn, resolves host names, rewrites numeric entries in converted form, and looks for
' other devices with the same address before closing with an OK result. A nonzero MousePointer
' value (11 while OK runs) acts as a busy flag that blocks a second OK, Escape and closing.
' UnloadMode and Tag record how the dialog was left.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class ipdataF
	Inherits System.Windows.Forms.Form
	
	Private _IPv4_Addr As String = ""
	''' <summary>
	''' Set before showing to preload the address field; if it is empty, Load falls back to the
	''' device's stored IP address.
	''' </summary>
	Public Property IPv4_HostName() As String
		Get
			Return _IPv4_HostName
		End Get
		Set(ByVal Value As String)
			_IPv4_HostName = Value
		End Set
	End Property
	Private _IPv4_HostName As String = ""
	''' <summary>
	''' The address the device already has; an entry equal to it skips the duplicate search.
	''' </summary>
	Public Property IPv4_Addr() As String
		Get
			Return _IPv4_Addr
		End Get
		Set(ByVal Value As String)
			_IPv4_Addr = Value
		End Set
	End Property
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	''' <summary>
	''' Acts only on a loaded form and marks the close as programmatic through UnloadMode before
	''' closing.
	''' </summary>
	Public Sub Unload()
		If (FormLoaded) Then
			UnloadMode = CONSTS.UnloadModeEnum.ulUnload
			Me.Close()
		End If
	End Sub

	Private FormMousePtr As Integer
	''' <summary>
	''' Only 0, 11 and 13 are accepted; any other value raises run-time error 5. A nonzero value
	''' also serves as the busy flag read by the button and closing handlers.
	''' </summary>
	Private Property MousePointer() As Integer
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 'vbDefault
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'vbHourglass ' WaitCursor
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'AppStarting
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
		Get
			Return FormMousePtr
		End Get
	End Property
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' While OK is still working, clearing DialogResult keeps the form open instead of
		' cancelling it.
		If (MousePointer <> 0) Then
			Me.DialogResult = System.Windows.Forms.DialogResult.None ' No Modal (Macht Unload)
		Else
			UnloadMode = CONSTS.UnloadModeEnum.ulCancel
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		End If
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		' Ignores a second click while a check runs; 11 marks the form busy until LNX resets it.
		If (MousePointer <> 0) Then Exit Sub
		MousePointer = 11
		
		Dim Check As New IP_FCT
		
		Dim sIP_Addr As String
		Dim sInput As String
		
		Dim IsHostname As Boolean
		
		sInput = CheckSql(txtIPAddr.Text, True)
		If sInput = "" Then
			Call xSetFocus(txtIPAddr, False)
			Call BeepZ()
			GoTo LNX
		End If
		
		' A numeric address is passed through IpToLong and then LongToIP and written back, so the
		' field shows the converted form.
		If Check.IsIpAddr((sInput)) Then
			sIP_Addr = Check.LongToIP(Check.IpToLong(sInput))
			txtIPAddr.Text = sIP_Addr
		Else
			If (Check.IsInvalidHostname(sInput)) Then
				Call xSetFocus(txtIPAddr, False)
				Call BeepZ()
				GoTo LNX
			End If
			If (Check.IsIncompleteIpAddr(sInput)) Then
				Call xSetFocus(txtIPAddr, False)
				Call BeepZ()
				GoTo LNX
			End If
			' Any other input is treated as a host name and resolved; an empty result means
			' resolution failed, and the message names the input.
			sIP_Addr = Check.Get_RemoteIP(sInput, 0)
			If sIP_Addr = "" Then
				Call Display_HostnameErrorMsg(sInput, True)
				Call xSetFocus(txtIPAddr, False)
				Call BeepZ()
				GoTo LNX
			End If
			IsHostname = True
		End If
		
		' Mask and gateway must be numeric addresses and are converted and written back the same
		' way.
		sInput = txtIPMask.Text
		If sInput = "" Then
			Call xSetFocus(txtIPMask, False)
			Call BeepZ()
			GoTo LNX
		ElseIf Not Check.IsIpAddr(sInput) Then
			Call xSetFocus(txtIPMask, False)
			Call BeepZ()
			GoTo LNX
		End If
		
		sInput = Check.LongToIP(Check.IpToLong(sInput))
		txtIPMask.Text = sInput
		
		sInput = txtGateway.Text
		If sInput = "" Then
			Call xSetFocus(txtGateway, False)
			Call BeepZ()
			GoTo LNX
		ElseIf Not Check.IsIpAddr(sInput) Then
			Call xSetFocus(txtGateway, False)
			Call BeepZ()
			GoTo LNX
		End If
		
		sInput = Check.LongToIP(Check.IpToLong(sInput))
		txtGateway.Text = sInput
		
		If (sIP_Addr = _IPv4_Addr) Then GoTo LOK
		
		Dim IsDoubleIP As Boolean
		Dim DoubleDeviceNr As Integer
		Dim FCheck As Integer
		Dim Fail As Boolean
		
		IsDoubleIP = LINE1.CheckForDoubleIPAddress((sIP_Addr), CStr(ELS_5.device.DeviceNr), DoubleDeviceNr, FCheck, Fail)
		If (Fail) Then GoTo LNX
		
		' For a host name, the resolved address is searched first, then the typed name itself, so
		' a match on either form counts as a duplicate.
		If (Not IsDoubleIP) Then
			If (IsHostname) Then
				sIP_Addr = txtIPAddr.Text
				IsDoubleIP = LINE1.CheckForDoubleIPAddress((sIP_Addr), CStr(ELS_5.device.DeviceNr), DoubleDeviceNr, FCheck, Fail)
				If (Fail) Then GoTo LNX
			End If
		End If
		
		If (IsDoubleIP) Then
			
			Dim DeviceTsp As String
			DeviceTsp = "DX_S0"
			
			Dim xWhere As String
			xWhere = WhereDeviceNr(ELS_5.device.DeviceNr)
			
			Dim SteuerTyp As Integer
			' Whether a duplicate is allowed depends on the device's DX_S0 value and the FCheck
			' value from the search. 2, or 3 on a type-16 device, rejects; 1 and 3 need FCheck
			' equal to that value; 4 also needs RFNM_eXtendedDevices; any other value leaves
			' IsValid False. Example: 3 on another type with FCheck 3 is accepted.
			SteuerTyp = Get_Result("quadalin.Devices", DeviceTsp, xWhere, Fail)
			If (Fail) Then GoTo LNX
			
			Dim IsRfFarming As Boolean
			IsRfFarming = (ELS_5.device.DeviceTyp.Value = "16")
			
			Dim IsValid As Boolean
			If (SteuerTyp = 2) Or (SteuerTyp = 3 And IsRfFarming) Then 
				IsValid = False
			ElseIf (SteuerTyp = 1) Then 
				IsValid = (FCheck = 1)
			ElseIf (SteuerTyp = 3) Then 
				IsValid = (FCheck = 3)
			ElseIf (SteuerTyp = 4) Then 
				If (RFNM_eXtendedDevices) Then
					IsValid = (FCheck = 4)
				End If
			End If
			If (Not IsValid) Then
				Call xSetFocus(txtIPAddr, False)
				If (IsHostname) Then
					sInput = (LG(209) & ": " & sIP_Addr) & " (" & txtIPAddr.Text & ")"
				Else
					sInput = LG(209) & ": " & sIP_Addr
				End If
				sInput = using1S(LG(178), sInput) & vbNewLine
				sInput = sInput & "(" & Get_LeserName50(DoubleDeviceNr) & ")" & vbNewLine & vbNewLine
				sInput = (sInput & LG(405))
				Call MsgBox1(sInput, vbExclamation, "")
				' In debug mode the user can still accept the duplicate with OK; Cancel keeps the
				' dialog open.
				If (DO_DEBUGMODE) Then 
					sInput = "INFO: Can be continued, because DebugMode.!"
					If (MsgBox1(sInput, MsgBoxStyle.OkCancel Or vbInformation Or _
						MsgBoxStyle.DefaultButton2, "DEBUGMODE") = MsgBoxResult.Cancel) Then 
						GoTo LNX
					End If
				Else 
					GoTo LNX
				End If
			End If
		End If
LOK: 
		
		' Tag changes from the "cancel" set in Load, so callers can tell that the dialog was
		' confirmed.
		Me.Tag = "ok"
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		MousePointer = 0
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
' Every failed check jumps here without setting DialogResult, so the dialog stays open with focus
' on the rejected field; resetting the cursor clears the busy flag.
LNX: 
		Check = Nothing
		MousePointer = 0
	End Sub
	
	Private Sub ipdataF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Select Case KeyCode
				Case System.Windows.Forms.Keys.F1
					My.Forms.els5F.ShowHelpContextID(0)
			End Select
		End If
	End Sub
	
	Private Sub ipdataF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	Private FormLoaded As Boolean
	Private Sub ipdataF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		' Setup runs once per instance; Disposed clears FormLoaded again.
		If Not FormLoaded Then
			FormLoaded = True
			
			UnloadMode = CONSTS.UnloadModeEnum.ulLoading
			Call Me.CenterToParent()
			
			Me.Text = LG(1331) & " ..."
			Me.Tag = "cancel"
			
			frmIP.Text = ""
			
			lblIPAddr.Text = LG(209) & " :"
			lblIPMask.Text = LG(1301) & " :"
			lblGateway.Text = LG(1302) & " :"
			If _IPv4_HostName = "" Then
				_IPv4_HostName = ELS_5.device.IP_Adresse
			End If
			' The Tags keep the starting values next to the editable text.
			txtIPAddr.Tag = _IPv4_HostName
			txtIPMask.Tag = ELS_5.device.IP_SubnetMask
			txtGateway.Tag = ELS_5.device.IP_Gateway
			
			txtIPAddr.Text = txtIPAddr.Tag
			txtIPMask.Text = txtIPMask.Tag
			txtGateway.Text = txtGateway.Tag
			
			cmdOk.Text = LG(9)
			cmdEsc.Text = LG(10)
		End If
	End Sub
	
	Private Sub ipdataF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		' Refuses to close while OK processing is busy.
		If (MousePointer <> 0) Then
			Call BeepX()
			Cancel = True
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub ipdataF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
End Class
