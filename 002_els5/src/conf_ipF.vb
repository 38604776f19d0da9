''' <summary>
''' Configures the network module attached to the current device record. It talks to the module
''' through DOMCOM1.dalvobex and Send_DomCom, over TCP port 19000 or, when DEVICE1.IsRS232IPConfig
''' is set, over the COM port. It can also find the module by an encrypted UDP broadcast whose
''' replies wsock_DataArrival1 parses. The length of the stored DallevexPara picks the run in
''' cmdConfig_Click: empty starts a search, 14 chars gets a new key and all data, and 46 chars reads
''' each setting and writes back only the differences, each run wrapped in a login and a logout that
''' decides whether the module saves. The field dallevex carries the module's type, serial, version
''' and label between steps, LineData carries the target address and port, and ActionCmd with
''' DeviceFoundCnt links the broadcast sender to the reply handler. Each exchange first calls
''' Set_DomComAES_Dallevex so the key matches DallevexPara, logs to lstInfo with error lines
''' flagged, and stores results in quadalin.Devices and in the device record.
''' </summary>
Friend Class conf_ipF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Written to LineData.ip when the line is not online or the device is a com server, so later
	''' Set/Get commands carry a zero address.
	''' </summary>
	Private Const IP_NONE As String = "0.0.0.0"
	''' <summary>
	''' Fallback broadcast target, used only when the ini file has no "BroadcastIP" entry under
	''' "Settings".
	''' </summary>
	Private Const BROADCAST_IP As String = "255.255.255.255"
	''' <summary>
	''' A login gives up once the module has answered "busy" more than this many times, so it tries
	''' at most four times, about one second apart.
	''' </summary>
	Private Const MAX_BUSYCNT As Integer = 3
	
	''' <summary>
	''' Indexes into deviceF.txtEdit. IP_A_TXT holds the address or host name typed on the device
	''' form; IP_M_TXT and IP_G_TXT receive the mask and gateway after they have been saved here.
	''' </summary>
	Private Const IP_A_TXT As Integer = 5
	Private Const IP_P_TXT As Integer = 6
	Private Const IP_M_TXT As Integer = 15
	Private Const IP_G_TXT As Integer = 16
	
	''' <summary>
	''' UDP socket used only by the broadcast search; its DataArrival and xError events are handled
	''' at the end of the class.
	''' </summary>
	Private WithEvents wsock As sylevio.winsock
	
	''' <summary>
	''' AES(False) gives the key for broadcast frames; AES(True) gives the default DomCom key used
	''' while DallevexPara carries no key of its own.
	''' </summary>
	Private AES As AES128
	Private IPF As IP_FCT
	''' <summary>
	''' The module currently being handled. It is filled by the broadcast replies, the serial "V_"
	''' query, the selection list or Set_DomComAES_Dallevex, and its type and serial address every
	''' Send_DomCom call.
	''' </summary>
	Private dallevex As CONSTS.DallevexType
	''' <summary>
	''' Filled by Get_LinePCNameAndPortNr before a configuration run; ip/ipHex8 and
	''' PSrvPort/portHex4 are compared with, or sent to, the module by the PSrv commands.
	''' </summary>
	Private LineData As CONSTS.LineDataType
	''' <summary>
	''' ActionCmd is the broadcast command letter whose replies are currently expected; the reply
	''' handler compares it and may switch it to "E". PushPara18 holds 18 hex chars from the ini
	''' file, or is empty.
	''' </summary>
	Private ActionCmd, IPHostname, LocalHostIP, PushPara18 As String
	''' <summary>
	''' FormClosing refuses a user close during a run only while this is ulUser; Unload and cmdEsc
	''' change it so their close goes through.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' DeviceFoundCnt counts the valid replies to the current broadcast; -1 marks a bad or "E"
	''' reply and ends the search. UDP_BroadcastPort is chosen in Load from the module kind.
	''' </summary>
	Private FormMousePtr, DeviceFoundCnt, UDP_BroadcastPort As Integer
	''' <summary>
	''' All set once in conf_ipF_Load from the device record; FormLoaded keeps Load from running
	''' twice for one instance.
	''' </summary>
	Private IsHostname, DallevexComServer, IsButDevice, FormLoaded, RFNetManager, ITTNetManager As Boolean
	
	''' <summary>
	''' Clears both lists and drops the helpers. ulUnload is set before Close so that FormClosing
	''' does not cancel the close even while the busy cursor is shown.
	''' </summary>
	Public Sub Unload()
		lstInfo.Items.Clear()
		lstFound.Items.Clear()
		wsock = Nothing
		IPF = Nothing
		AES = Nothing
		dallevex = Nothing
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Doubles as the busy flag: cmdChangeIP_Click ignores clicks and FormClosing blocks a user
	''' close while it is nonzero. Only 0 (default), 11 (wait) and 13 (app starting) are accepted;
	''' any other value raises error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			Return FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0
					Me.Cursor = System.Windows.Forms.Cursors.Default
					lstInfo.Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
					lstInfo.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
					lstInfo.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Builds the two-line header from the device form and the device record. It also sets
	''' IPHostname and IsHostname, which cmdChangeIP_Click and Save_IPData later use as the form's
	''' address text.
	''' </summary>
	Private Sub SetInfoCaption()
		Dim FormatStr As String
		
		FormatStr = deviceF.cmdConfigIPDevice.Text
		FormatStr = FormatStr & " - IP: " & ELS_5.device.IP_Adresse
		
		IPHostname = deviceF.txtEdit(IP_A_TXT).Text
		' A host name is assumed whenever the text is not an IP literal; the name is then shown
		' after the address.
		IsHostname = Not IPF.IsIpAddr(IPHostname)
		If IsHostname Then
			FormatStr = FormatStr & " (" & IPHostname & ")"
		End If
		
		If DallevexComServer Then
			FormatStr = FormatStr & " - (" & ELS_5.LG(231) & ")" & vbCrLf
		Else
			FormatStr = FormatStr & vbCrLf
		End If
		
		FormatStr = FormatStr & "-> " & AddChr34(ELS_5.device.DeviceDesc) & " - "
		
		Dim TypI As Integer
		' The device type is parsed as hex to index xDeviceTypen. Outside its bounds no type name
		' is added, and only the "(type.serial)" suffix follows.
		TypI = valHexStrI(ELS_5.device.DeviceTyp.Value)
		If TypI >= LBound(xDeviceTypen) And TypI <= UBound(xDeviceTypen) Then
			FormatStr = FormatStr & xDeviceTypen(TypI)
		End If
		FormatStr = FormatStr & using2S(" (#.#)", ELS_5.device.DeviceTyp.Value, ELS_5.device.DeviceSNr.Value)
		lblInfo.Text = FormatStr
	End Sub
	
	''' <summary>
	''' Appends one log line and selects it so the list scrolls to the end. Error lines get ItemData
	''' 1, which SearchListErrItem uses to jump back to the first failure.
	''' </summary>
	Private Sub AddList(ByVal s As String, Optional ByVal IsErrMsg As Boolean = False)
		' The socket events may arrive off the UI thread; such calls are re-run on the form's
		' thread through Invoke with the same arguments.
		If lstInfo.InvokeRequired Then
			Dim d As New AddListCallback(AddressOf AddList)
			Me.Invoke(d, New Object() {s, IsErrMsg})
		Else
			lstInfo.AddItem(s)
			lstInfo.ListIndex = lstInfo.ListCount - 1
			If IsErrMsg Then
				lstInfo.ItemData(lstInfo.ListIndex) = 1
			End If
		End If
	End Sub
	Public Delegate Sub AddListCallback(ByVal s As String, ByVal IsErrMsg As Boolean)
	
	''' <summary>
	''' Same marshalling for lstFound, whose entries are written by the "V" reply handler and split
	''' by position in SelectDallevexDevice.
	''' </summary>
	Private Sub AddListFound(ByVal s As String)
		If lstFound.InvokeRequired Then
			Dim d As New AddListFoundCallback(AddressOf AddListFound)
			Me.Invoke(d, New Object() {s})
		Else
			lstFound.AddItem(s)
		End If
	End Sub
	Public Delegate Sub AddListFoundCallback(ByVal s As String)
	
	''' <summary>
	''' Run at the end of each operation: after a 200 ms pause it selects the first line flagged by
	''' AddList. With no flagged line the selection stays on the last entry.
	''' </summary>
	Private Sub SearchListErrItem()
		Dim i As Integer
		
		For i = 0 To lstInfo.ListCount - 1
			If lstInfo.ItemData(i) <> 0 Then
				pause(200)
				lstInfo.ListIndex = i
				Exit Sub
			End If
		Next 
	End Sub
	
	''' <summary>
	''' Maps the device type to the two 2-hex-digit values sent by "S_" and "D" and checked after
	''' "G_" and in the "D" reply. For a com server the result is "00" plus "A2" for type "18" and
	''' "1A" otherwise, unless debug mode or NetManagerDCSDevice=1 selects the full table. Example
	''' outside com server: "16" gives "10","42". Example: a com server with NetManagerDCSDevice=1
	''' and type "15" gives "01","42" from the table, then "00","42".
	''' </summary>
	Private Sub Get_DlgTypAndRS232Para(ByVal DeviceTyp As String, ByRef dlgTyp2 As String, ByRef RS232Para2 As String)
		Dim IsTCM As Boolean
		Dim xName As String
		If DallevexComServer Then
			xName = "NetManagerDCSDevice"
			' IsTCM is read only for com servers; otherwise it stays False and the first branch
			' below cannot be taken.
			IsTCM = (SearchIniString(ELS5_Inifile, "Settings", xName, "0") = "1")
		End If
		
		' Reached only for com servers without debug mode and without the ini flag.
		If Not (DO_DEBUGMODE Or IsTCM) And DallevexComServer Then
			dlgTyp2 = "00"
			Select Case DeviceTyp
				Case "18"
					RS232Para2 = "A2"
				Case Else
					RS232Para2 = "1A"
			End Select
		Else
			Select Case DeviceTyp
				Case "11"
					dlgTyp2 = "03"
					RS232Para2 = "1A"
				Case "15", "32", "34", "36", "3C", "3E", "3F"
					dlgTyp2 = "01"
					RS232Para2 = "42"
				Case "22", "47", "4B", "4F"
					dlgTyp2 = "FF"
					RS232Para2 = "42"
				Case "16"
					dlgTyp2 = "10"
					RS232Para2 = "42"
				Case "18"
					dlgTyp2 = "20"
					RS232Para2 = "A2"
				Case Else
					dlgTyp2 = "02"
					RS232Para2 = "1A"
			End Select
		End If
		' The full table may give another first value, but a com server always ends with "00".
		If DallevexComServer Then dlgTyp2 = "00"
	End Sub
	
	Private Function Get_LinePCNameAndPortNr() As Boolean
		Dim ip, PCName, RemoteIP As String
		Dim LineNr As Integer
		Dim Fault As Boolean
		
		If ELSLINE_ONLINE2 And Not DallevexComServer Then
			LineNr = device.LineNr
			If LineNr = 0 Then
				If device.OnlineStatus > 0 And DO_DEBUGMODE Then
					MsgBox1("Fehler: LineNr = 0", MsgBoxStyle.Exclamation, "DEBUGMODE")
				End If
				PCName = PC_NAME
				LineData.ip = LocalHostIP
				LineData.ipHex8 = IPF.IpToString4Hex(LineData.ip)
			Else
				PCName = Get_LinePCName(LineNr, Fault)
				If Fault Then Exit Function
			End If
			' An empty line PC name falls back to PC_NAME, or to the socket's host name when
			' PC_NAME is empty as well.
			If PCName = "" Then
				If PC_NAME = "" Then
					PCName = wsock.LocalHostName
				Else
					PCName = PC_NAME
				End If
			End If
			If LineNr > 0 Then
				LineData.ip = ""
				
				ip = Get_LinePSrvIP2(LineNr, Fault)
				If Fault Then Exit Function
				
				' With no configured server IP, this PC uses its local IP, and another PC uses its
				' first resolved address.
				If ip = "" Then
					If StrEqual(PCName, PC_NAME) Then
						LineData.ip = LocalHostIP
					Else
						LineData.ip = IPF.Get_RemoteIP(PCName, 0)
					End If
				Else
					' A configured IP is accepted only if it is among the PC's first four resolved
					' addresses. If resolution runs out first, an error for the configured IP is
					' shown, and the first resolved address is then used.
					Dim i As Integer
					For i = 0 To 3
						RemoteIP = IPF.Get_RemoteIP(PCName, i)
						If RemoteIP = "" Then
							If ip <> "" Then
								Display_HostnameErrorMsg(ip, False)
							End If
							Exit For
						ElseIf RemoteIP = ip Then
							LineData.ip = RemoteIP
							Exit For
						End If
					Next 
					If LineData.ip = "" Then
						If StrEqual(PCName, PC_NAME) Then
							LineData.ip = LocalHostIP
						Else
							LineData.ip = IPF.Get_RemoteIP(PCName, 0)
						End If
					End If
				End If
				' Reached with an empty address when the PC name resolves to nothing; the run
				' stops here.
				If LineData.ip = "" Then
					Display_HostnameErrorMsg(PCName, False)
					Exit Function
				End If
				LineData.ipHex8 = IPF.IpToString4Hex(LineData.ip)
				
				LineData.PSrvPort = Get_LinePSrvPort(LineNr, Fault)
				If Fault Then Exit Function
				
				If LineData.PSrvPort < 1024 Or LineData.PSrvPort > 32000 Then
					LineData.PSrvPort = 9600 + LineNr
				End If
			End If
			If device.LineNr = 0 Then
				LineData.PSrvPort = Get_LinePSrvPort(1, Fault)
				If Fault Then Exit Function
				
				If LineData.PSrvPort = 0 Then LineData.PSrvPort = 9601
			End If
			' Four hex digits for the protocol; 9603 becomes "2583".
			LineData.portHex4 = hex0(LineData.PSrvPort, 4)
		Else
			LineData.portHex4 = StringS("0", 4)
			LineData.ipHex8 = StringS("0", 8)
			LineData.ip = IP_NONE
			LineData.PSrvPort = 0
		End If
		Get_LinePCNameAndPortNr = True
	End Function
	
	''' <summary>
	''' Manual entry of the module data. Only a 14-char value is accepted; otherwise False is
	''' returned and DallevexPara is unchanged.
	''' </summary>
	Private Function Change_SolnoRioData(ByRef DallevexPara As String) As Boolean
		Dim xName, SolnoRioData As String
		Dim Status As System.Windows.Forms.DialogResult
		
		xName = "SolnoRio-IPConfig"
		' Asks first, with "No" as the default button. netmdataF returns its entered value in Tag,
		' which is read before the form is unloaded.
		If MsgBox1(RenameIfRFOrITTNM(device.DeviceTyp2.Value, Format2(LG(1561), xName)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
			Dim f As New netmdataF
			
			Status = f.ShowDialog()
			SolnoRioData = CStr(f.Tag)
			pause(100)
			f.Unload()
			If Status = System.Windows.Forms.DialogResult.OK Then
				If SolnoRioData.Length = 14 Then
					DallevexPara = SolnoRioData
					Change_SolnoRioData = True
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Lets the user pick one module found by "V". RF and ITT NetManagers only see the list. True
	''' is returned only for other types, after a confirmed choice, with dallevex filled from it.
	''' </summary>
	Private Function SelectDallevexDevice() As Boolean
		Dim TypeStr, SNr, Vers, LabelNr, IP_Adresse, FormatStr As String
		Dim li As System.Windows.Forms.ListViewItem
		Dim i, idx As Integer
		Dim Status As System.Windows.Forms.DialogResult
		
		' The captions and columns are set on selectF's default instance; the local f is only a
		' shortcut, and later lines use selectF directly.
		Dim f As selectF = selectF
		If RFNetManager Or ITTNetManager Then
			f.Text = RenameIfRFOrITTNM(device.DeviceTyp2.Value, Format2(LG(1299), "Virgin") & " ...")
			FormatStr = using1I(LG(579), lstFound.Items.Count) & " <" & LG(401) & ">"
		Else
			f.Text = RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1305))
			FormatStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1306))
			FormatStr = Format2(FormatStr, LG(1333) & "!")
		End If
		f.lblSelect.Text = FormatStr
		f.lvSelect.Clear(True)
		f.lvSelect.ColumnHeaders.Add(LG(255), 90)
		f.lvSelect.ColumnHeaders.Add(LG(256), 28)
		f.lvSelect.ColumnHeaders.Add(LG(290), 62)
		f.lvSelect.ColumnHeaders.Add(LG(207), 40)
		f.lvSelect.ColumnHeaders.Add(LG(1333), 80)
		f.lvSelect.ColumnHeaders.Add(LG(209), 94)
		f.lvSelect.MultiSelect = False
		f = Nothing
		
		' Each lstFound entry is split by position: chars 1-2 type, 3-10 serial, 11-14 version,
		' 15-36 label as 11 hex-encoded bytes, and the sender's IP from 37 on.
		For i = 0 To lstFound.Items.Count - 1
			FormatStr = lstFound.List(i)
			TypeStr = Mid(FormatStr, 1, 2)
			SNr = Mid(FormatStr, 3, 8)
			Vers = Mid(FormatStr, 11, 4)
			LabelNr = Hex2StringToString(Mid(FormatStr, 15, 22))
			IP_Adresse = Mid(FormatStr, 37)
			With selectF.lvSelect
				li = .ListItems.Add(RenameIfRFOrITTNM(device.DeviceTyp2.Value, "ELS NetManager"), SEL_ICON_DALLEVEX)
				idx = li.Index
				.xSubItems(idx, 1) = TypeStr
				.xSubItems(idx, 2) = SNr
				.xSubItems(idx, 3) = Vers
				.xSubItems(idx, 4) = LabelNr
				.xSubItems(idx, 5) = IP_Adresse
			End With
		Next 
		selectF.Width = 480
		CenterForm(selectF, Nothing)
		selectF.HelpContextID = 0
		Status = selectF.ShowDialog()
		DoEvents(False)
		If Status = System.Windows.Forms.DialogResult.OK Then
			If Not (RFNetManager Or ITTNetManager) Then
				With selectF.lvSelect.SelectedItem()
					FormatStr = .Text & ": "
					FormatStr = FormatStr & Format2(.SubItems(1).Text & "." & .SubItems(2).Text, .SubItems(4).Text)
					If MsgBox1(using1S(LG(258), FormatStr), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
						' The column order used when filling the list is the order read back here:
						' type, serial, version, label, IP.
						dallevex.Typ.Value = .SubItems(1).Text
						dallevex.SerienNr.Value = .SubItems(2).Text
						dallevex.Version.Value = .SubItems(3).Text
						dallevex.LabelNr = .SubItems(4).Text
						dallevex.IP_Adresse = .SubItems(5).Text
						Return True
					End If
				End With
			End If
		End If
	End Function
	
	''' <summary>
	''' Sets the key for the next DomCom exchange. A 46-char DallevexPara carries its own 32-hex key
	''' at positions 15 to 46 and is passed with True; anything shorter uses the key from AES(True)
	''' with False. Type, serial and version come from the first 14 chars, so an empty value leaves
	''' them empty.
	''' </summary>
	Private Sub Set_DomComAES_Dallevex(ByVal DallevexPara As String)
		Dim AESKey32 As String
		
		If Len(DallevexPara) = 46 Then
			AESKey32 = Mid(DallevexPara, 15, 32)
			DOMCOM1.dalvobex.THK_SetAESKeyBuf32(AESKey32, True)
		Else
			AESKey32 = AES(True)
			DOMCOM1.dalvobex.THK_SetAESKeyBuf32(AESKey32, False)
		End If
		
		dallevex.Typ.Value = Mid(DallevexPara, 1, 2)
		dallevex.SerienNr.Value = Mid(DallevexPara, 3, 8)
		dallevex.Version.Value = Mid(DallevexPara, 11, 4)
		dallevex.Description = RenameIfRFOrITTNM(device.DeviceTyp2.Value, "ELS NetManager")
	End Sub
	
	''' <summary>
	''' Only the exact AES error text counts. IsAESError is set even when the user declines, so the
	''' login can stop without also offering the general re-init.
	''' </summary>
	Private Function CheckDallevexNewInit(ByVal retinfo As String, ByRef IsAESError As Boolean) As Boolean
		If retinfo = "Error message: <AES> received.!" Then
			IsAESError = True
			If MsgBox1(RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1318)) & vbCrLf & LG(1319) & vbCrLf & vbCrLf & RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1322)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
				Return True
			End If
		End If
	End Function
	
	''' <summary>
	''' Any "busy" reply returns True so the login retries. The ByRef counter grows each time; once
	''' it passes MAX_BUSYCNT a message is shown, and the caller then gives up.
	''' </summary>
	Private Function CheckDallevexBusy(ByVal retinfo As String, ByRef BusyCnt As Integer) As Boolean
		If retinfo = "Error message: <BSY> received.!" Then
			incrI(BusyCnt, 1)
			If BusyCnt > MAX_BUSYCNT Then MsgBox1(RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1318)) & vbCrLf & LG(1320) & vbCrLf & vbCrLf & LG(1321), MsgBoxStyle.Information, "")
			Return True
		End If
	End Function
	
	''' <summary>
	''' TCP only: over RS232 it returns False without sending. The module must answer exactly "[RST]
	''' OK".
	''' </summary>
	Private Function SendDallevex_ResetCmd(ByVal DallevexPara As String) As Boolean
		Dim s, msg, IP_Adresse, Port, retinfo As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			SendDallevex_ResetCmd = False
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "RESET" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
			AddList(msg)
			
			' Set_EpromAddr always receives the byte length of the hex payload set next; 0 here
			' means "X_" carries no payload.
			DOMCOM1.dalvobex.Set_EpromAddr(0, -1)
			If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "X_", -1, 2, False, retinfo) Then
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			Else
				If retinfo <> "[RST] OK" Then
					BeepZ()
					AddList(Format2(LG(751), retinfo), True)
					AddList(StringS("-", 150))
				Else
					s = "Reset"
					AddList(s & " -> " & LG(9))
					AddList(StringS("-", 150))
					SendDallevex_ResetCmd = True
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Logs in with the key from DallevexPara; success needs the reply to equal type and serial. On
	''' failure it may offer a re-init. NewInitRequired then comes back True, with DallevexPara cut to
	''' 14 chars (AES error, key dropped) or emptied (other error, full search), and the function
	''' returns True so the caller can loop back.
	''' </summary>
	Private Function SendDallevex_LoginCmd(ByRef DallevexPara As String, ByVal EnableNewInitAESError As Boolean, ByVal EnableNewInitOtherError As Boolean, ByRef NewInitRequired As Boolean) As Boolean
		Dim DallevexTypSNrVer, msg, Port, retinfo, IP_Adresse As String
		Dim i As Integer
		Dim IsAESError As Boolean
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		' The loop repeats only on a busy reply; every other outcome ends at ConnectDallevexExit
		' after one pass.
		Do
			If (DEVICE1.IsRS232IPConfig) Then
				msg = LG(1121) & xxCOM(2) & " - "
				msg = msg & "(Login)"
				IP_Adresse = ""
				Port = ""
			Else
				msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
				msg = msg & "(TCP: " & "Login" & ")"
				IP_Adresse = device.IP_Adresse
				Port = "19000"
			End If
			AddList(msg)
			
			If (DEVICE1.IsRS232IPConfig) Then
			End If
			
			If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "I_", -1, 2, False, retinfo) Then
				If retinfo <> "" Then
					'Error
					AddList(retinfo)
					AddList(StringS("-", 150))
					' The busy counter is the local i. After more than MAX_BUSYCNT busy replies
					' the function ends with False; otherwise it waits one second and sends "I_"
					' again.
					If CheckDallevexBusy(retinfo, i) Then
						If i > MAX_BUSYCNT Then GoTo ConnectDallevexExit
						pause(1 * 1000)
						GoTo ConnectDallevexLoopNext1
					Else
						' The AES re-init is checked first. If it is declined, the general re-init
						' below is not offered.
						If EnableNewInitAESError Then
							NewInitRequired = CheckDallevexNewInit(retinfo, IsAESError)
							If NewInitRequired Then
								DallevexPara = Mid(DallevexPara, 1, 14)
								SendDallevex_LoginCmd = True
								GoTo ConnectDallevexExit
							ElseIf IsAESError Then 
								GoTo ConnectDallevexExit
							End If
						End If
					End If
				End If
				' Failures without error text, and errors other than AES, reach the general
				' re-init offer, which defaults to "No" and is skipped when the caller disabled
				' it.
				If Not EnableNewInitOtherError Then GoTo ConnectDallevexExit
				msg = RenameIfRFOrITTNM(device.DeviceTyp2.Value, LG(1322))
				If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
					NewInitRequired = True
					DallevexPara = ""
					SendDallevex_LoginCmd = True
				End If
			Else
				' A good login reply is exactly the 10 chars of module type and serial.
				DallevexTypSNrVer = dallevex.Typ.Value & dallevex.SerienNr.Value
				If retinfo <> DallevexTypSNrVer Then
					BeepZ()
					AddList(Format2(LG(751), retinfo), True)
					AddList("(" & LG(9) & " = " & DallevexTypSNrVer & ")")
					AddList(StringS("-", 150))
				Else
					AddList(LG(2) & " -> " & LG(9))
					AddList(StringS("-", 150))
					SendDallevex_LoginCmd = True
				End If
			End If
			GoTo ConnectDallevexExit
ConnectDallevexLoopNext1: 
		Loop 
ConnectDallevexExit: 
	End Function
	
	''' <summary>
	''' Ends the session; SaveConfig becomes one byte (CInt(True) is -1, so Abs gives 1 and hex
	''' "01"; False gives "00"). The reply must be type, serial and that byte, e.g. type and serial
	''' followed by "01".
	''' </summary>
	Private Function SendDallevex_LogoutCmd(ByVal DallevexPara As String, ByVal SaveConfig As Boolean) As Boolean
		Dim SaveConfigHex2, retinfo, str As String
		Dim DallevexTypSNrVerSave, msg, IP_Adresse, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & using1I("(Logout(#))", CShort(CStr(Math.Abs(CInt(SaveConfig)))))
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & using1I("(TCP: " & "Logout(#)" & ")", CShort(CStr(Math.Abs(CInt(SaveConfig)))))
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		' Same byte as shown in the log line; Set_EpromAddr gets 1 because the payload is that one
		' byte.
		SaveConfigHex2 = hex0(Math.Abs(CInt(SaveConfig)), 2)
		DOMCOM1.dalvobex.Set_EpromAddr(1, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(SaveConfigHex2)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "O_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerSave = dallevex.Typ.Value & dallevex.SerienNr.Value & SaveConfigHex2
			If retinfo <> DallevexTypSNrVerSave Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerSave & ")")
				AddList(StringS("-", 150))
			Else
				str = "Logout"
				AddList(str & " -> " & LG(9))
				AddList(StringS("-", 150))
				SendDallevex_LogoutCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Switches the module's event mode with "B_" and returns True only if the module confirmed it.
	''' ModuleOK is set True on every failure path and the result is its negation. With DoLogInOut
	''' the call opens and closes its own session, and the logout asks the module to save only when
	''' nothing failed.
	''' </summary>
	Private Function SendDallevex_StatusCmd(ByVal DallevexPara As String, ByVal SetActive As Boolean, ByVal DoLogInOut As Boolean) As Boolean
		Dim str, retinfo, SetActiveHex2, DallevexTypSNrVerStatus, DallevexTypSNrVerSetActive As String
		Dim LCDDeviceTyp, LCDDeviceSNr, LCDDeviceTypSNr As String, LoginOK, LogoutOK, ModuleOK As Boolean, msg, IP_Adresse, Port As String
		
		retinfo = ""
		If DoLogInOut Then
			AddList(StringS("-", 150))
			' Both re-init options are disabled, so a failed login simply returns False.
			If Not SendDallevex_LoginCmd(DallevexPara, False, False, LoginOK) OrElse LoginOK Then GoTo StatusExit
		End If
		
		If (DEVICE1.IsRS232IPConfig) Then
			If SetActive Then
				str = "(EnableEventMode)"
			Else
				str = "(DisableEventMode)"
			End If
			msg = LG(1121) & xxCOM(2)
			msg = msg & " - " & str
			IP_Adresse = ""
			Port = ""
		Else
			If SetActive Then
				str = "(TCP: " & "EnableEventMode" & ")"
			Else
				str = "(TCP: " & "DisableEventMode" & ")"
			End If
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & str
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		SetActiveHex2 = hex0(Math.Abs(CInt(SetActive)), 2)
		
		' RF modules also get the device type and serial before the mode byte (6 bytes in all) and
		' must echo all of it after their own type and serial. Other modules get just the mode
		' byte.
		If RFNetManager Then
			LCDDeviceTyp = device.DeviceTyp2.Value
			LCDDeviceSNr = device.DeviceSNr.Value
			LCDDeviceTypSNr = LCDDeviceTyp & LCDDeviceSNr
			DOMCOM1.dalvobex.Set_EpromAddr(6, -1)
			DallevexTypSNrVerSetActive = LCDDeviceTypSNr & SetActiveHex2
			DOMCOM1.dalvobex.Set_EpromHexBuf(DallevexTypSNrVerSetActive)
		Else
			LCDDeviceTyp = ""
			LCDDeviceSNr = ""
			LCDDeviceTypSNr = ""
			DOMCOM1.dalvobex.Set_EpromAddr(1, -1)
			DOMCOM1.dalvobex.Set_EpromHexBuf(SetActiveHex2)
		End If
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "B_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				BeepZ()
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
			' A transport failure still reaches the logout, but that logout does not save.
			ModuleOK = True
			GoTo LogoutStatus
		End If
		If RFNetManager Then
			DallevexTypSNrVerSetActive = dallevex.Typ.Value & dallevex.SerienNr.Value & LCDDeviceTypSNr & SetActiveHex2
			' An RF reply of 22 chars with the right module prefix but another tail is examined
			' further. A different device type or serial is reported as such; a final byte of "FF"
			' gives the LG(1458) message, flagged as an error only when DoLogInOut is set. Any
			' other difference falls through to the generic mismatch.
			If retinfo <> DallevexTypSNrVerSetActive AndAlso Len(retinfo) = 22 AndAlso Mid(retinfo, 1, 10) = Mid(DallevexTypSNrVerSetActive, 1, 10) Then
				Dim DeviceTyp2, DeviceSNr, DeviceTypSNr, FormatStr As String
				DeviceTyp2 = Mid(retinfo, 11, 2)
				DeviceSNr = Mid(retinfo, 13, 8)
				If DeviceTyp2 <> LCDDeviceTyp Or DeviceSNr <> LCDDeviceSNr Then
					DeviceTypSNr = DeviceTyp2 & "." & DeviceSNr
					FormatStr = LG(1323) & ": " & LG(205) & " = " & DeviceTypSNr
					AddList(FormatStr, True)
					AddList(StringS("-", 150))
					ModuleOK = True
					GoTo LogoutStatus
				End If
				If Mid(retinfo, 21, 2) = "FF" Then
					FormatStr = using2S(LG(1458), device.DeviceTyp2.Value, device.DeviceSNr.Value)
					AddList(FormatStr, DoLogInOut)
					AddList(StringS("-", 150))
					ModuleOK = True
					GoTo LogoutStatus
				End If
			End If
		Else
			DallevexTypSNrVerSetActive = dallevex.Typ.Value & dallevex.SerienNr.Value & SetActiveHex2
		End If
		If retinfo <> DallevexTypSNrVerSetActive Then
			BeepZ()
			AddList(Format2(LG(751), retinfo), True)
			AddList("(" & LG(9) & " = " & DallevexTypSNrVerSetActive & ")")
			AddList(StringS("-", 150))
			ModuleOK = True
		Else
			If SetActive Then
				DallevexTypSNrVerStatus = LG(1324)
			Else
				DallevexTypSNrVerStatus = LG(1325)
			End If
			AddList(DallevexTypSNrVerStatus & " -> " & LG(9))
			AddList(StringS("-", 150))
		End If
		
' Reached from every outcome after the send, so a session opened above is always closed.
LogoutStatus: 
		If DoLogInOut Then
			LogoutOK = Not ModuleOK
			If Not SendDallevex_LogoutCmd(DallevexPara, LogoutOK) Then GoTo StatusExit
		End If
		
		' When DoLogInOut is set and the logout fails, the jump skips this line and the result
		' stays False.
		SendDallevex_StatusCmd = Not ModuleOK
		
StatusExit: 
	End Function
	
	''' <summary>
	''' Reads version and label data. It refreshes the DX_I3 label number in the database. When the
	''' reported version differs from the one in DallevexPara, it writes the new version into
	''' positions 11 to 14 and stores the result in DX_C3. It returns True only after those updates
	''' succeeded or were not needed.
	''' </summary>
	Private Function SendDallevex_VersionCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNr, retinfo, str, IP_Adresse, VersionStr As String
		Dim DallevexTypSNrVerAES, ip, msg, Port As String
		Dim VersionIO As String
		Dim DallevexVer1, DallevexVer2, IOVer1, IOVer2 As Integer
		Dim SinglePort, DXI3, DeviceNr As String
		Dim DLGInOut, LabelNr, LabelNr2 As String
		Dim IsVersion106, DbError As Boolean
		
		retinfo = ""
		' In debug mode the 2-byte payload comes from "NetManagerVersionIO"; any value that is not
		' four hex digits is replaced with str0(0, 4) and written back.
		If DO_DEBUGMODE Then
			DLGInOut = SearchIniString(ELS5_Inifile, "Settings", "NetManagerVersionIO", "")
			If Len(DLGInOut) = 4 AndAlso IsNumeric("&H" & DLGInOut) Then
			Else
				DLGInOut = str0(0, 4)
				WriteIniString(ELS5_Inifile, "Settings", "NetManagerVersionIO", DLGInOut)
			End If
		Else
			DLGInOut = str0(0, 4)
		End If
		
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(NetManager version I/O data)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: NetManager version I/O data)"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		If DO_DEBUGMODE Then
			msg = msg & " -> " & DLGInOut
		End If
		
		' dallevex.Version.Value is read as a decimal number. From 106 on, the request is listed
		' before sending. For lower values it is listed only after a good reply, and a "<CMD>"
		' error reply is shown only in debug mode.
		IsVersion106 = (valI(dallevex.Version.Value, False) >= 106)
		' Decides when the request line is logged, see the comment above.
		If IsVersion106 Then AddList(msg)
		
		DOMCOM1.dalvobex.Set_EpromAddr(2, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(DLGInOut)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "U_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				If IsVersion106 Then
					'Error
					BeepZ()
					AddList(retinfo, True)
					AddList(StringS("-", 150))
				ElseIf DO_DEBUGMODE AndAlso retinfo <> "Error message: <CMD> received.!" Then
					AddList(msg)
					AddList(retinfo, True)
					AddList(StringS("-", 150))
				End If
			End If
		Else
			If Not IsVersion106 Then AddList(msg)
			DallevexTypSNr = dallevex.Typ.Value & dallevex.SerienNr.Value
			' A usable reply is exactly 46 chars and starts with the module type and serial.
			If Microsoft.VisualBasic.Strings.Left(retinfo, 10) <> DallevexTypSNr Or Len(retinfo) <> 46 Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList(StringS("-", 150))
			Else
				' Reply layout: chars 11-14 are two version bytes shown as "V#.#", 15-20 three
				' bytes shown as dotted decimal, 21-42 the label as 11 hex-encoded bytes, 43-46
				' four raw chars.
				DallevexVer1 = valHexStrI(Mid(retinfo, 11, 2))
				DallevexVer2 = valHexStrI(Mid(retinfo, 13, 2))
				VersionStr = using2I("V#.#", DallevexVer1, DallevexVer2)
				
				ip = str0(valHexStrI(Mid(retinfo, 15, 2)), 2)
				ip = ip & "." & str0(valHexStrI(Mid(retinfo, 17, 2)), 2)
				ip = ip & "." & str0(valHexStrI(Mid(retinfo, 19, 2)), 2)
				LabelNr2 = Hex2StringToString(Mid(retinfo, 21, 22))
				LabelNr = Mid(retinfo, 43, 4)
				str = ">>>>: " & VersionStr & " - " & ip & " - " & LabelNr2 & " - " & LabelNr
				AddList(str)
				str = "Version I/O data"
				AddList(str & " -> " & LG(9))
				AddList(StringS("-", 150))
				dallevex.LabelNr = LabelNr2
				
				' DX_I3 is written only when it differs from the stored value; a read error skips
				' every update and leaves the result False.
				DXI3 = CStr(Build_LabelNrI())
				DeviceNr = DATABASE.WhereDeviceNr(device.DeviceNr)
				str = Get_Field("quadalin.Devices", "DX_I3", DeviceNr, DbError, False)
				If Not DbError Then
					If DXI3 = str OrElse UpdateX_DeviceFeldX(device.DeviceNr, "DX_I3", DXI3, True) Then
						' Chars 11-14 of DallevexPara hold the stored version; a mismatch with the
						' reply's version triggers the update below.
						DallevexTypSNrVerAES = Mid(DallevexPara, 11, 4)
						SinglePort = Mid(retinfo, 11, 4)
						If DallevexTypSNrVerAES <> SinglePort Then
							IOVer1 = valHexStrI(Mid(DallevexTypSNrVerAES, 1, 2))
							IOVer2 = valHexStrI(Mid(DallevexTypSNrVerAES, 3, 2))
							VersionIO = using2I("V#.#", IOVer1, IOVer2)
							str = "NetManager version: " & VersionIO & " -> " & VersionStr
							' The Mid statement replaces only the version part of the local
							' DallevexPara copy; the key part is kept.
							Mid(DallevexPara, 11, 4) = SinglePort
							If Not Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_C3", DallevexPara, str, bediener, True) Then
								GoTo DoneSendDallevex_VersionCmd
							End If
							device.DallevexPara = DallevexPara
							deviceF.lblEdit(39).Text = ".........."
							msg = LG(428) & " :" & vbCrLf & vbCrLf & str
						End If
						' Also reached when the versions match, so an unchanged module counts as
						' success.
						SendDallevex_VersionCmd = True
					End If
				End If
			End If
		End If
DoneSendDallevex_VersionCmd: 
	End Function
	
	''' <summary>
	''' Asks the module for its status byte and compares it with what the line and device state
	''' require. It returns True only when nothing needed correcting. A wrong event mode is
	''' corrected with SendDallevex_StatusCmd, which logs in and out on its own.
	''' </summary>
	Private Function SendDallevex_AliveCmd(ByVal DallevexPara As String, Optional ByVal JustConfigured As Boolean = False) As Boolean
		Dim DallevexTypSNr, retinfo, msg, IP_Adresse, Port As String
		Dim DisplayInfoMsg, LCDDeviceTypSNr As String
		Dim LCDKeyOK, DisableRequired, EnableRequired As Boolean, RetByte As Byte
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Alive)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Alive" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		' RF modules get the device type and serial as a 5-byte payload; other modules get no
		' payload.
		If RFNetManager Then
			LCDDeviceTypSNr = device.DeviceTyp2.Value & device.DeviceSNr.Value
			DOMCOM1.dalvobex.Set_EpromAddr(5, -1)
			DOMCOM1.dalvobex.Set_EpromHexBuf(LCDDeviceTypSNr)
		Else
			DOMCOM1.dalvobex.Set_EpromAddr(0, -1)
			LCDDeviceTypSNr = ""
		End If
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "A_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNr = dallevex.Typ.Value & dallevex.SerienNr.Value
			' A usable reply is 12 chars: module type and serial followed by one status byte.
			If Microsoft.VisualBasic.Strings.Left(retinfo, 10) <> DallevexTypSNr Or Len(retinfo) <> 12 Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				DallevexTypSNr = DallevexTypSNr & "XX"
				AddList("(" & LG(9) & " = " & DallevexTypSNr & ")")
				AddList(StringS("-", 150))
			Else
				' Bit 0 is reported with the same texts StatusCmd uses for enabling (1324) and
				' disabling (1325). Bit 0 set while the line is offline or the device is offline
				' requires a disable; bit 0 clear on an online line with an online device outside
				' com servers requires an enable. Example: 0x05 on an online device means bit 0
				' and bit 2 set and bit 1 missing.
				RetByte = valHexStrB(Mid(retinfo, 11, 2))
				
				LCDKeyOK = ELSLINE_ONLINE2
				
				DisplayInfoMsg = ""
				If (RetByte And &H1) = &H1 Then
					If Not LCDKeyOK Or device.OnlineStatus = 0 Then
						DisplayInfoMsg = LG(1323) & ": "
						DisableRequired = True
					End If
					AddList(DisplayInfoMsg & LG(1324), DisplayInfoMsg <> "")
				Else
					If LCDKeyOK And device.OnlineStatus <> 0 And Not DallevexComServer Then
						DisplayInfoMsg = LG(1323) & ": "
						EnableRequired = True
					End If
					AddList(DisplayInfoMsg & LG(1325), DisplayInfoMsg <> "")
				End If
				If DisplayInfoMsg <> "" Then BeepZ()
				
				' Bits 1 and 2 are checked only in that online case; a missing bit 2 is not
				' reported right after a configuration (JustConfigured).
				If LCDKeyOK And device.OnlineStatus <> 0 And Not DallevexComServer Then
					If (RetByte And 2) = 2 Then
						AddList(LG(1326), False)
					Else
						DisplayInfoMsg = LG(1323) & ": "
						AddList(DisplayInfoMsg & LG(1327), True)
						BeepZ()
					End If
				End If
				
				If LCDKeyOK And device.OnlineStatus <> 0 And Not DallevexComServer Then
					If (RetByte And 4) = 4 Then
						AddList(using1S(LG(1328), "ELS5 PSRV"), False)
					ElseIf Not JustConfigured Then
						DisplayInfoMsg = LG(1323) & ": "
						AddList(DisplayInfoMsg & using1S(LG(1329), "ELS5 PSRV"), True)
						BeepZ()
					End If
				End If
				
				AddList(StringS("-", 150))
				
				' At most one correction can be required. A correction that fails leaves the
				' result False, and so does one that succeeds, since the state only matched after
				' it.
				If Not DisableRequired OrElse SendDallevex_StatusCmd(DallevexPara, False, True) Then
					If Not EnableRequired OrElse SendDallevex_StatusCmd(DallevexPara, True, True) Then
						SendDallevex_AliveCmd = Not (DisableRequired Or EnableRequired)
					End If
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Sends a new 16-byte module key inside the session opened with the old key. It then stores
	''' type, serial, version and key in DX_C3 through WriteDallevex_TypSNrVer.
	''' </summary>
	Private Function SendDallevex_SetAESKeyCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerAESKey, AESKey, compi, msg, retinfo, IP_Adresse, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		' The new key comes from AES.DallevexKey; com servers pass their type and serial, and
		' other modules pass a fixed placeholder string.
		If DallevexComServer Then
			compi = dallevex.Typ.Value & dallevex.SerienNr.Value
			AESKey = AES.DallevexKey(True, True, compi)
		Else
			AESKey = AES.DallevexKey(True, False, "..........")
		End If
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Set NetManager AES key)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: Set NetManager AES key)"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		' 16 payload bytes, the 32-hex key. The reply must echo the module type, serial and the
		' same key.
		DOMCOM1.dalvobex.Set_EpromAddr(16, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(AESKey)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "K_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerAESKey = dallevex.Typ.Value & dallevex.SerienNr.Value & AESKey
			If retinfo <> DallevexTypSNrVerAESKey Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				' The expected value contains the plain key, so it is logged only in debug mode.
				If DO_DEBUGMODE Then AddList("(" & LG(9) & " = " & DallevexTypSNrVerAESKey & ")")
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerAESKey = "NetManager AES key"
				AddList(DallevexTypSNrVerAESKey & " -> " & LG(9))
				AddList(StringS("-", 150))
				' The key reaches DX_C3 encrypted with AES.ELS2Key; if that database write fails
				' the function returns False although the module already holds the new key.
				If WriteDallevex_TypSNrVer(AESKey, False) Then SendDallevex_SetAESKeyCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Sends LineData's port and server IP with "Q_". The payload is 2 port bytes plus the IP
	''' bytes, e.g. "2583" followed by ipHex8 for port 9603, and the reply must echo type, serial
	''' and that payload.
	''' </summary>
	Private Function SendDallevex_SetPSrvIPParaCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerPort, retinfo, msg, IP_Adresse, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & using1S("(Set <#> IP data)", "ELS5 PSRV")
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & using1S("(TCP: " & "Set <#> IP data" & ")", "ELS5 PSRV")
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		DOMCOM1.dalvobex.Set_EpromAddr(CByte(2 + Len(LineData.ipHex8) \ 2), -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(LineData.portHex4 & LineData.ipHex8)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "Q_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerPort = dallevex.Typ.Value & dallevex.SerienNr.Value & LineData.portHex4 & LineData.ipHex8
			If retinfo <> DallevexTypSNrVerPort Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerPort & ")")
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerPort = using1S(LG(185), LineData.ip) & " / " & using1I(LG(186), LineData.PSrvPort)
				AddList(DallevexTypSNrVerPort & " -> " & LG(9))
				AddList(StringS("-", 150))
				SendDallevex_SetPSrvIPParaCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Tells the module which device it serves with "S_": device type (2 hex), serial (8), then the
	''' two values from Get_DlgTypAndRS232Para, 14 hex chars or 7 bytes in all. A com server not
	''' serving a type "16" device sends "FF" and "FFFFFFFF" instead of type and serial.
	''' </summary>
	Private Function SendDallevex_SetDeviceCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerDevice, dlgTyp2, RS232Para2, DeviceTyp2, DeviceSNr2, msg, retinfo, TypeSNr, IP_Adresse, Port As String
		
		dlgTyp2 = ""
		RS232Para2 = ""
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Set device data)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Set device data" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		Get_DlgTypAndRS232Para(device.DeviceTyp2.Value, dlgTyp2, RS232Para2)
		If DallevexComServer And Not IsButDevice Then
			DeviceTyp2 = StringS(UCase("f"), 2)
			DeviceSNr2 = StringS(UCase("f"), 8)
		Else
			DeviceTyp2 = device.DeviceTyp2.Value
			DeviceSNr2 = device.DeviceSNr.Value
		End If
		
		TypeSNr = DeviceTyp2 & DeviceSNr2 & dlgTyp2 & RS232Para2
		DOMCOM1.dalvobex.Set_EpromAddr(CByte(Len(TypeSNr) \ 2), -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(TypeSNr)
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "S_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & TypeSNr
			If retinfo <> DallevexTypSNrVerDevice Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerDevice = LG(205) & "/RS232-" & LG(494) & " -> " & LG(9)
				AddList(DallevexTypSNrVerDevice)
				AddList(StringS("-", 150))
				SendDallevex_SetDeviceCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Sends address, mask and gateway with "T_", each converted by IPF.IpToString4Hex. The byte
	''' count passed to Set_EpromAddr is derived from the combined hex length, and the reply must
	''' echo type, serial and that payload.
	''' </summary>
	Private Function SendDallevex_SetIPParaCmd(ByVal DallevexPara As String, ByVal xIPAddr As String, ByVal xIPMask As String, ByVal xIPGate As String) As Boolean
		Dim DallevexTypSNrVerDevice As String
		Dim msg As String, TypeSNr As String, retinfo As String
		Dim IP_Addresse As String, IP_Mask As String, IP_Gate As String
		Dim IP_Adresse As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Set NetManager IP data)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Set NetManager IP data" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		TypeSNr = IPF.IpToString4Hex(xIPAddr) & IPF.IpToString4Hex(xIPMask) & IPF.IpToString4Hex(xIPGate)
		DOMCOM1.dalvobex.Set_EpromAddr(CByte(Len(TypeSNr) \ 2), -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(TypeSNr)
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "T_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & TypeSNr
			If retinfo <> DallevexTypSNrVerDevice Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				IP_Addresse = using1S(LG(185), xIPAddr)
				IP_Mask = LG(1301) & "=" & xIPMask
				IP_Gate = LG(1302) & "=" & xIPGate
				DallevexTypSNrVerDevice = IP_Addresse & " / " & IP_Mask & " / " & IP_Gate & " -> " & LG(9)
				AddList(DallevexTypSNrVerDevice)
				AddList(StringS("-", 150))
				SendDallevex_SetIPParaCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' ITT modules only; every other kind returns True at once. The "C7" value is read from the
	''' configuration; a read error returns False with DbError set, which the caller treats as an
	''' abort without logout. An empty value sends nothing and returns True. The names go out
	''' hex-encoded with "1_", over TCP only, and must be echoed.
	''' </summary>
	Private Function SendDallevex_SetDbServerNames(ByVal DallevexPara As String, ByRef DbError As Boolean) As Boolean
		If Not ITTNetManager Then
			Return True
		End If
		Dim DBServerNames As String = Read_VarConfig("C7", DbError)
		If DbError Then
			Return False
		End If
		If DBServerNames = "" Then
			Return True
		End If
		Dim DBServerNamesHex2 As String, DallevexTypSNrVerDevice As String
		DBServerNamesHex2 = StringToHex2x(DBServerNames, False)
		
		Dim msg As String, retinfo As String
		Dim IP_Adresse As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
		msg = msg & "(TCP: " & "Set ITT NetManager server names" & ")"
		IP_Adresse = device.IP_Adresse
		Port = "19000"
		
		AddList(msg)
		
		DOMCOM1.dalvobex.Set_EpromAddr(CByte(Len(DBServerNamesHex2) \ 2), -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(DBServerNamesHex2)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "1_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & DBServerNamesHex2
			If retinfo <> DallevexTypSNrVerDevice Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerDevice = "Database server names" & " = " & DBServerNames
				AddList(DallevexTypSNrVerDevice & " -> " & LG(9))
				AddList(StringS("-", 150))
				SendDallevex_SetDbServerNames = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Sends PushPara18 with "L_" and expects it echoed after type and serial. On success the
	''' echoed 18 hex chars are shown as four 4-digit groups and one 2-digit group, the same layout
	''' the ini setting uses.
	''' </summary>
	Private Function SendDallevex_SetPushParaCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerDevice As String
		Dim msg As String, retinfo As String
		Dim IP_Adresse As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Set NetManager push parameter)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Set NetManager push parameter" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		DOMCOM1.dalvobex.Set_EpromAddr(CByte(Len(PushPara18) \ 2), -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(PushPara18)
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "L_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & PushPara18
			If retinfo <> DallevexTypSNrVerDevice Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerDevice = "Parameter=" & Mid(retinfo, 11, 4) & "." & Mid(retinfo, 15, 4) & "." & Mid(retinfo, 19, 4) & "." & Mid(retinfo, 23, 4) & "." & Mid(retinfo, 27, 2)
				AddList(DallevexTypSNrVerDevice & " -> " & LG(9))
				AddList(StringS("-", 150))
				SendDallevex_SetPushParaCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Reads the module's device data with "G_" and compares it with what SetDeviceCmd would send.
	''' An exact match returns True. A 24-char reply with the right module prefix but a different
	''' device or different dlg/RS232 part adds a line to ConfigMsg, sets NewDataRequired and
	''' returns True so the caller writes it back. Other replies return False.
	''' </summary>
	Private Function SendDallevex_GetDeviceCmd(ByVal DallevexPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
		Dim DallevexTypSNrVerDevice As String, dlgTyp As String, RS232Para As String, RS232Para_Test As String, RS232Para_New As String
		Dim DeviceTyp2 As String, DeviceSNr2 As String, DeviceTyp2_Test As String, DeviceSNr2_Test As String
		Dim msg As String, retinfo As String, DeviceTypSNr2 As String, DeviceTypSNr2_Test As String, IP_Adresse As String, Port As String
		
		retinfo = ""
		dlgTyp = ""
		RS232Para = ""
		
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Get device data)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Get device data" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "G_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			' Builds the expected value the same way SendDallevex_SetDeviceCmd builds its payload,
			' including the all-F device for com servers.
			Get_DlgTypAndRS232Para(device.DeviceTyp2.Value, dlgTyp, RS232Para)
			If DallevexComServer And Not IsButDevice Then
				DeviceTyp2 = StringS(UCase("f"), 2)
				DeviceSNr2 = StringS(UCase("f"), 8)
			Else
				DeviceTyp2 = device.DeviceTyp2.Value
				DeviceSNr2 = device.DeviceSNr.Value
			End If
			DeviceTypSNr2 = DeviceTyp2 & DeviceSNr2
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & DeviceTypSNr2 & dlgTyp & RS232Para
			If retinfo <> DallevexTypSNrVerDevice Then
				If Len(retinfo) = 24 Then
					If Mid(retinfo, 1, 10) = Mid(DallevexTypSNrVerDevice, 1, 10) Then
						DeviceTyp2_Test = Mid(retinfo, 11, 2)
						DeviceSNr2_Test = Mid(retinfo, 13, 8)
						If DeviceTyp2_Test <> DeviceTyp2 Or DeviceSNr2_Test <> DeviceSNr2 Then
							DeviceTypSNr2_Test = DeviceTyp2_Test & "." & DeviceSNr2_Test
							DeviceTypSNr2 = DeviceTyp2 & "." & DeviceSNr2
							msg = LG(205) & ": " & DeviceTypSNr2_Test & " -> " & DeviceTypSNr2
							AddList(msg)
							ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							NewDataRequired = True
							SendDallevex_GetDeviceCmd = True
							Exit Function
						End If
						' Only reached when type and serial match, so a difference here lies in
						' the dlg/RS232 chars 21-24.
						If Mid(retinfo, 21, 2) <> dlgTyp Or Mid(retinfo, 23, 2) <> RS232Para Then
							RS232Para_Test = Mid(retinfo, 21, 4)
							RS232Para_New = dlgTyp & RS232Para
							msg = "RS232-" & LG(494) & ": " & RS232Para_Test & " -> " & RS232Para_New
							AddList(msg)
							ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							NewDataRequired = True
							SendDallevex_GetDeviceCmd = True
							Exit Function
						End If
					End If
				End If
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				AddList(">>>>: " & DeviceTyp2 & "." & DeviceSNr2 & " (" & dlgTyp & RS232Para & ")")
				msg = LG(205) & "/RS232-" & LG(494) & " -> " & LG(9)
				AddList(msg)
				msg = StringS("-", 150)
				AddList(msg)
				SendDallevex_GetDeviceCmd = True
				Exit Function
			End If
		End If
	End Function
	
	''' <summary>
	''' Reads address, mask and gateway with "H_". A 34-char reply is module prefix (10), address
	''' (8), mask (8) and gateway (8). The first 18 chars must match, so the module's address must
	''' already be right. Only mask or gateway differences are reported for correction: they extend
	''' ConfigMsg, set NewDataRequired and return True. Anything else is a mismatch and returns
	''' False.
	''' </summary>
	Private Function SendDallevex_GetIPParaCmd(ByVal DallevexPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
		Dim DallevexTypSNrVerDevice As String
		Dim msg As String, retinfo As String
		Dim IP_Mask As String, IP_Gate As String
		Dim IPMask_CMT As String, IPGate_CMT As String
		Dim IP_Adresse_PC As String, Port As String
		
		retinfo = ""
		
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Get NetManager IP data)"
			IP_Adresse_PC = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Get NetManager IP data" & ")"
			IP_Adresse_PC = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		If Not Send_DomCom(IP_Adresse_PC, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "H_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value
			DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_Adresse)
			DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_SubnetMask)
			DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_Gateway)
			If retinfo <> DallevexTypSNrVerDevice Then
				If Len(retinfo) = 34 Then
					If Mid(retinfo, 1, 18) = Mid(DallevexTypSNrVerDevice, 1, 18) Then
						IPMask_CMT = Mid(retinfo, 19, 8)
						' The 8 hex chars are parsed to an Integer and turned back into dotted
						' form by IPF.LongToIP before the string comparison with the device
						' record.
						Dim IPMaskLong1 As Integer = valHexStrI(IPMask_CMT)
						IP_Mask = IPF.LongToIP(IPMaskLong1)
						If IP_Mask <> device.IP_SubnetMask Then
							msg = LG(1301) & ": " & IP_Mask & " -> " & device.IP_SubnetMask
							AddList(msg)
							ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							NewDataRequired = True
						End If
						IPGate_CMT = Mid(retinfo, 27, 8)
						Dim IPGateLong As Integer = valHexStrI(IPGate_CMT)
						IP_Gate = IPF.LongToIP(IPGateLong)
						If IP_Gate <> device.IP_Gateway Then
							msg = LG(1302) & ": " & IP_Gate & " -> " & device.IP_Gateway
							AddList(msg)
							ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							NewDataRequired = True
						End If
						If NewDataRequired Then
							SendDallevex_GetIPParaCmd = True
							Exit Function
						End If
					End If
				End If
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				msg = ">>>>: " & device.IP_Adresse & ", " & device.IP_SubnetMask & ", " & device.IP_Gateway
				AddList(msg)
				msg = LG(209) & ", " & LG(1301) & ", " & LG(1302) & " -> " & LG(9)
				AddList(msg)
				msg = StringS("-", 150)
				AddList(msg)
				SendDallevex_GetIPParaCmd = True
				Exit Function
			End If
		End If
	End Function
	
	Private Function SendDallevex_GetPSrvIPParaCmd(ByVal DallevexPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
		If device.LineNr = 0 AndAlso ELSLINE_ONLINE2 AndAlso Not DallevexComServer Then
			Return True
		End If
		Dim DallevexTypSNrVerPort As String
		Dim ip As String, Port1 As Integer, IPLong As Integer
		Dim msg As String, retinfo As String
		Dim IP_Adresse_PC As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & using1S("(Get <#> IP data)", "ELS5 PSRV")
			IP_Adresse_PC = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & using1S("(TCP: " & "Get <#> IP data" & ")", "ELS5 PSRV")
			IP_Adresse_PC = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		If Not Send_DomCom(IP_Adresse_PC, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "R_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerPort = dallevex.Typ.Value & dallevex.SerienNr.Value
			
			DallevexTypSNrVerPort = DallevexTypSNrVerPort & LineData.portHex4 & LineData.ipHex8
			
			If retinfo <> DallevexTypSNrVerPort Then
				If Len(retinfo) >= 22 Then
					If Mid(retinfo, 1, 10) = Mid(DallevexTypSNrVerPort, 1, 10) Then
						DallevexTypSNrVerPort = Mid(retinfo, 11, 4)
						Port1 = valHexStrI(DallevexTypSNrVerPort)
						DallevexTypSNrVerPort = Mid(retinfo, 15, 8)
						IPLong = valHexStrI(DallevexTypSNrVerPort)
						ip = IPF.LongToIP(IPLong)
						If Port1 <> LineData.PSrvPort Or ip <> LineData.ip Then
							msg = "ELS5 PSRV - "
							msg = msg & LG(209) & ":" & LG(210) & ": " & ip & ":" & Port1 & " -> " & LineData.ip & ":" & LineData.PSrvPort
							AddList(msg)
							ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							NewDataRequired = True
							SendDallevex_GetPSrvIPParaCmd = True
							Exit Function
						End If
					End If
				End If
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerPort & ")")
				AddList(StringS("-", 150))
			Else
				msg = ">>>>: " & LineData.ip & ":" & LineData.PSrvPort
				AddList(msg)
				msg = LG(209) & ", " & LG(210) & " -> " & LG(9)
				AddList(msg)
				msg = StringS("-", 150)
				AddList(msg)
				SendDallevex_GetPSrvIPParaCmd = True
				Exit Function
			End If
		End If
	End Function
	
	''' <summary>
	''' Returns False only when "NetManagerPushPara" is missing, checked through the "@" default. A
	''' present setting returns True even when malformed; PushPara18 is then empty. The local fault
	''' ends True only for five dot-separated hex groups of lengths 4,4,4,4,2:
	''' "0001.0002.0003.0004.05" becomes "000100020003000405".
	''' </summary>
	Private Function ReadInifilePushPara() As Boolean
		PushPara18 = SearchIniString(ELS5_Inifile, "Settings", "NetManagerPushPara", "@")
		If PushPara18 = "@" Then
			PushPara18 = ""
			Return False
		End If
		Dim ar() As String
		ar = Split(PushPara18, ".", , vbTextCompare)
		Dim i As Integer, fault As Boolean
		fault = (UBound(ar) = 4)
		If fault Then
			For i = 0 To 4
				If fault Then
					If i = 4 Then
						fault = (Len(ar(i)) = 2)
					Else
						fault = (Len(ar(i)) = 4)
					End If
				End If
				' IsNumeric with the "&H" prefix accepts a group only if it parses as hex.
				If fault Then fault = IsNumeric("&H" & ar(i))
			Next
		End If
		PushPara18 = ""
		If fault Then
			For i = 0 To 4
				PushPara18 = PushPara18 & ar(i)
			Next
		End If
		Return True
	End Function
	
	''' <summary>
	''' Runs only when the ini setting exists; otherwise it returns True with nothing sent. The "J_"
	''' reply must be 28 chars: prefix plus 18 hex chars. With an empty PushPara18 (malformed
	''' setting) the module's value is shown and accepted; otherwise a difference extends ConfigMsg,
	''' sets NewDataRequired and returns True.
	''' </summary>
	Private Function SendDallevex_GetPushParaCmd(ByVal DallevexPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
		Dim PushParaInifileExists As Boolean = ReadInifilePushPara()
		If Not PushParaInifileExists Then
			Return True
		End If
		Dim DallevexTypSNrVerDevice As String
		Dim msg As String, retinfo As String
		Dim IP_Adresse_PC As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Get NetManager push parameter)"
			IP_Adresse_PC = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Get NetManager push parameter" & ")"
			IP_Adresse_PC = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		If Not Send_DomCom(IP_Adresse_PC, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "J_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value
			If Microsoft.VisualBasic.Strings.Left(retinfo, 10) <> DallevexTypSNrVerDevice Or Len(retinfo) <> 28 Then
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList(StringS("-", 150))
			Else
				If PushPara18 = "" OrElse Mid(retinfo, 11) = PushPara18 Then
					DallevexTypSNrVerDevice = Mid(retinfo, 11, 4) & "." & Mid(retinfo, 15, 4) & "." & Mid(retinfo, 19, 4) & "." & Mid(retinfo, 23, 4) & "." & Mid(retinfo, 27, 2)
					AddList(">>>>: " & DallevexTypSNrVerDevice)
					If PushParaInifileExists Then
						AddList("Parameter" & " -> " & LG(9))
					End If
					AddList(StringS("-", 150))
					SendDallevex_GetPushParaCmd = True
				Else
					msg = "Parameter: " & Mid(retinfo, 11) & " -> " & PushPara18
					AddList(msg)
					ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
					NewDataRequired = True
					SendDallevex_GetPushParaCmd = True
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Asks with "G_" and a one-byte payload of 01 which device the module is bound to. The reply
	''' must be the module prefix, "01", the device type and serial (22 chars). A device of
	''' "FF"/"FFFFFFFF" gives the LG(1458) message, flagged as an error only over TCP. Another
	''' device is reported as wrong. Both return False.
	''' </summary>
	Private Function SendDallevex_GetProDeviceCmd(ByVal DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerDevice As String, DeviceTypSNr2 As String, DeviceTypSNr2_2 As String
		Dim DeviceTyp2 As String, DeviceSNr2 As String, DeviceTyp2_2 As String, DeviceSNr2_2 As String
		Dim msg As String, retinfo As String
		Dim IP_Adresse As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Get device data)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Get device data" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		Dim Buffer3 As String = hex0(1, 2)
		
		DOMCOM1.dalvobex.Set_EpromAddr(1, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(Buffer3)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "G_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			DeviceTyp2 = device.DeviceTyp2.Value
			DeviceSNr2 = device.DeviceSNr.Value
			DeviceTypSNr2 = DeviceTyp2 & DeviceSNr2
			DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & Buffer3 & DeviceTypSNr2
			If retinfo <> DallevexTypSNrVerDevice Then
				If Len(retinfo) = 22 Then
					If Mid(retinfo, 1, 12) = Mid(DallevexTypSNrVerDevice, 1, 12) Then
						DeviceTyp2_2 = Mid(retinfo, 13, 2)
						DeviceSNr2_2 = Mid(retinfo, 15, 8)
						If DeviceTyp2_2 <> DeviceTyp2 Or DeviceSNr2_2 <> DeviceSNr2 Then
							DeviceTypSNr2_2 = DeviceTyp2_2 & "." & DeviceSNr2_2
							If DeviceTyp2_2 = "FF" And DeviceSNr2_2 = "FFFFFFFF" Then
								msg = using2S(LG(1458), DeviceTyp2, DeviceSNr2)
								AddList(msg, Not DEVICE1.IsRS232IPConfig)
							Else
								msg = LG(1323) & ": " & LG(205) & " = " & DeviceTypSNr2_2
								AddList(msg, True)
							End If
							AddList(StringS("-", 150))
							SendDallevex_GetProDeviceCmd = False
							Exit Function
						End If
					End If
				End If
				BeepZ()
				AddList(Format2(LG(751), retinfo), True)
				AddList("(" & LG(9) & " = " & DallevexTypSNrVerDevice & ")")
				AddList(StringS("-", 150))
			Else
				If DO_DEBUGMODE Then
					msg = ">>>>: " & "[" & Buffer3 & "] " & DeviceTyp2 & "." & DeviceSNr2
				Else
					msg = ">>>>: " & DeviceTyp2 & "." & DeviceSNr2
				End If
				AddList(msg)
				msg = LG(205) & " -> " & LG(9)
				AddList(msg)
				msg = StringS("-", 150)
				AddList(msg)
				SendDallevex_GetProDeviceCmd = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Fetches the Protector key material with "W_", sending the device type and serial as payload.
	''' The result is compared, after encryption with AES.ELS2Key, with device.ProAESKey32. A change
	''' is written to DX_C1 at once, and CommitRequired is set so the caller sends "RD". Key values
	''' are logged only as dots.
	''' </summary>
	Private Function SendDallevex_GetProAESKeyCmd(ByVal DallevexPara As String, ByRef CommitRequired As Boolean, ByRef ConfigMsg As String) As Boolean
		Dim DallevexTypSNrVerStatus, DallevexTypSNrVerAES As String
		Dim VersNr As String, ELS2AESKeyNew As String
		Dim msg As String, retinfo As String, CmdBufHex As String
		Dim IP_Adresse As String, Port As String
		
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		If (DEVICE1.IsRS232IPConfig) Then
			msg = LG(1121) & xxCOM(2) & " - "
			msg = msg & "(Get Protector AES key)"
			IP_Adresse = ""
			Port = ""
		Else
			msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
			msg = msg & "(TCP: " & "Get Protector AES key" & ")"
			IP_Adresse = device.IP_Adresse
			Port = "19000"
		End If
		AddList(msg)
		
		CmdBufHex = device.DeviceTyp2.Value & device.DeviceSNr.Value
		DOMCOM1.dalvobex.Set_EpromAddr(5, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(CmdBufHex)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "W_", -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			End If
		Else
			' Reply chars 11-12 of "FF" on a 44-char reply mean the module reports no usable key.
			' The LG(1458) message is shown, the device binding is logged through
			' SendDallevex_GetProDeviceCmd, and the function returns False.
			DallevexTypSNrVerAES = dallevex.Typ.Value & dallevex.SerienNr.Value & "FF"
			If Microsoft.VisualBasic.Strings.Left(retinfo, 12) = DallevexTypSNrVerAES And Len(retinfo) = 44 Then
				msg = using2S(LG(1458), device.DeviceTyp2.Value, device.DeviceSNr.Value)
				AddList(msg, Not DEVICE1.IsRS232IPConfig)
				AddList(StringS("-", 150))
				SendDallevex_GetProDeviceCmd(DallevexPara)
			Else
				Dim DefKey As Boolean
				Dim VersNr2 As Integer
				DefKey = False
				' The byte at chars 11-12 must be a single set bit (1, 2, 4 … 128); any other
				' value, including 0, is treated as a bad reply.
				VersNr2 = valHexStrI(Mid(retinfo, 11, 2))
				Select Case VersNr2
					Case 1, 2, 4, 8, 16, 32, 64, 128
					Case Else
						DefKey = True
				End Select
				DallevexTypSNrVerAES = dallevex.Typ.Value & dallevex.SerienNr.Value
				If Microsoft.VisualBasic.Strings.Left(retinfo, 10) <> DallevexTypSNrVerAES Or DefKey Or Len(retinfo) <> 44 Then
					BeepZ()
					AddList(Format2(LG(751), retinfo), True)
					AddList(StringS("-", 150))
				Else
					' The 32 chars from position 13 on are the material that AES.Encrypt4_32 turns
					' into the stored key.
					VersNr = Mid(retinfo, 13)
					ELS2AESKeyNew = AES.Encrypt4_32(VersNr, AES.ELS2Key)
					If ELS2AESKeyNew <> device.ProAESKey32 Then
						PRO_SetAES128Key("  ", Space(8), False)
						If Not Write_ProAESKey(ELS2AESKeyNew) Then Exit Function
						' The change is logged only for a configured module (46 chars), and enters
						' ConfigMsg only when an earlier key existed.
						If Len(DallevexPara) = 46 Then
							If device.ProAESKey32 = "" Then
								msg = "Protector AES key: " & StringS(".", 16)
								AddList(msg)
							Else
								msg = "Protector AES key: " & StringS(".", 16) & " -> " & StringS(".", 16)
								AddList(msg)
								ConfigMsg = AddByVbCrLf(ConfigMsg, msg)
							End If
						End If
						device.ProAESKey32 = ELS2AESKeyNew
						CommitRequired = True
					End If
					If Len(DallevexPara) = 46 AndAlso Not CommitRequired Then
						If DO_DEBUGMODE Then
							DallevexTypSNrVerStatus = "[" & Mid(retinfo, 11, 2) & "] " & StringS(".", 16)
						Else
							DallevexTypSNrVerStatus = StringS(".", 16)
						End If
						msg = ">>>>: " & DallevexTypSNrVerStatus
						AddList(msg)
					End If
					DallevexTypSNrVerStatus = "Protector AES key"
					AddList(DallevexTypSNrVerStatus & " -> " & LG(9))
					msg = StringS("-", 150)
					AddList(msg)
					SendDallevex_GetProAESKeyCmd = True
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' For ITT over TCP only; over RS232 it returns False without any exchange. Blank module fields
	''' fall back to "CF", "FFFFFFFF" and "0100", so a 14-char value exists for the default key.
	''' Unlike the other Get commands, mask and gateway flow from the module into the device record
	''' here. Success needs type "CF" on an ITT device; DallevexPara is then set to 14 chars and
	''' stored.
	''' </summary>
	Private Function SendPELSAZO_GetSerialNrCmd(ByRef DallevexPara As String) As Boolean
		Dim DallevexTypSNrVerPort, Model, msg, Ver0, SerialNr, Config, SubStr As String
		Dim ip, Gateway As String
		Dim IntIP As Integer
		Dim NetMaskChanged, GateChanged As Boolean
		
		If (DEVICE1.IsRS232IPConfig) Then Return False
		
		DallevexTypSNrVerPort = ""
		If Trim(dallevex.Typ.Value) = "" Then
			Model = "CF"
		Else
			Model = dallevex.Typ.Value
		End If
		If Trim(dallevex.SerienNr.Value) = "" Then
			SerialNr = "FFFFFFFF"
		Else
			SerialNr = dallevex.SerienNr.Value
		End If
		If Trim(dallevex.Version.Value) = "" Then
			Ver0 = "0100"
		Else
			Ver0 = dallevex.Version.Value
		End If
		Config = Model & SerialNr & Ver0
		' A value of 14 chars makes Set_DomComAES_Dallevex take the key from AES(True).
		Set_DomComAES_Dallevex(Config)
		
		msg = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
		msg = msg & "(TCP: " & "Get device data" & ")"
		Dim IP_Adresse As String = device.IP_Adresse
		Dim Port As String = "19000"
		
		AddList(msg)
		
		' Payload is the device's DeviceTyp and DeviceSNr; the reply is addressed by the fallback
		' type and serial set above.
		DOMCOM1.dalvobex.Set_EpromAddr(5, -1)
		DOMCOM1.dalvobex.Set_EpromHexBuf(device.DeviceTyp.Value & device.DeviceSNr.Value)
		
		If Not Send_DomCom(IP_Adresse, Port, dallevex.Typ.Value, dallevex.SerienNr.Value, dallevex.Description, "0_", -1, 2, False, DallevexTypSNrVerPort) Then
			If DallevexTypSNrVerPort <> "" Then
				'Error
				AddList(DallevexTypSNrVerPort, True)
				AddList(StringS("-", 150))
			End If
		Else
			' Reply layout: module type 2, serial 8, version 4, mask 8 hex, gateway 8 hex, then
			' the hex-encoded label from char 31 on. dallevex is overwritten before the type check
			' below.
			dallevex.Typ.Value = Mid(DallevexTypSNrVerPort, 1, 2)
			dallevex.SerienNr.Value = Mid(DallevexTypSNrVerPort, 3, 8)
			dallevex.Version.Value = Mid(DallevexTypSNrVerPort, 11, 4)
			ip = Mid(DallevexTypSNrVerPort, 15, 8)
			IntIP = valHexStrI(ip)
			ip = IPF.LongToIP(IntIP)
			If device.IP_SubnetMask <> ip Then
				msg = LG(1301) & ": " & device.IP_SubnetMask & " -> " & ip
				AddList(msg)
				device.IP_SubnetMask = ip
				NetMaskChanged = True
			End If
			Gateway = Mid(DallevexTypSNrVerPort, 23, 8)
			IntIP = valHexStrI(Gateway)
			Gateway = IPF.LongToIP(IntIP)
			If device.IP_Gateway <> Gateway Then
				msg = LG(1302) & ": " & device.IP_Gateway & " -> " & Gateway
				AddList(msg)
				device.IP_Gateway = Gateway
				GateChanged = True
			End If
			dallevex.LabelNr = Hex2StringToString(Mid(DallevexTypSNrVerPort, 31))
			' Only changed fields are saved, and the form's text boxes are refreshed only after
			' the database update succeeded.
			If NetMaskChanged Or GateChanged Then
				If Save_IPData(IPHostname, False, NetMaskChanged, GateChanged) Then
					deviceF.txtEdit(IP_M_TXT).Text = device.IP_SubnetMask
					deviceF.txtEdit(IP_G_TXT).Text = device.IP_Gateway
				End If
			End If
			
			msg = using2S(LG(1308), dallevex.Typ.Value, dallevex.SerienNr.Value)
			msg = RenameIfRFOrITTNM(device.DeviceTyp2.Value, msg)
			SubStr = "V" & valHexStrB(Mid(dallevex.Version.Value, 1, 2)) & "." & valHexStrB(Mid(dallevex.Version.Value, 3, 2))
			msg = msg & " - " & SubStr
			SubStr = LG(1333) & ": " & dallevex.LabelNr
			msg = msg & " - " & SubStr
			AddList(msg)
			
			Dim TypeOK As Boolean
			' TypeOK stays False for any type other than "CF", and also for "CF" on a device that
			' is not ITT.
			If dallevex.Typ.Value = "CF" Then TypeOK = ITTNetManager
			If Not TypeOK Then
				BeepZ()
				msg = LG(1323) & ": " & LG(303) & " = " & dallevex.Typ.Value
				AddList(msg, True)
				Dim xName, xHexValue As String
				xName = "DOM ITT (NetManager)"
				xHexValue = "CF"
				msg = "(" & LG(9) & " = " & Format2(xName, xHexValue) & ")"
				AddList(msg)
				AddList(StringS("-", 150))
				Return False
			End If
			
			msg = LG(205) & " -> " & LG(9)
			AddList(msg)
			msg = StringS("-", 150)
			AddList(msg)
			If WriteDallevex_TypSNrVer("", False) = False Then Return False
			
			DallevexPara = dallevex.Typ.Value & dallevex.SerienNr.Value & dallevex.Version.Value
			Return True
		End If
	End Function
	
	''' <summary>
	''' Builds one encrypted broadcast frame for ActionCmd. Hex of the command char plus para is
	''' padded with "00" to whole 15-byte blocks. Each block gets a header byte, is encrypted to 16
	''' bytes with AES(False), and is fed into a CRC. Frame: STX, bufl*16+2, the blocks, the CRC low
	''' byte, the CRC high byte, ETX. Example "V" with empty para: 1 payload byte, one block, header
	''' 17, length byte 18, 21 chars in all.
	''' </summary>
	Private Function BuildDallevexCmd(ByVal para As String) As String
		Dim cmd As String
		Dim safe(15) As Byte
		Dim Key As String
		Dim DallevexStr As String
		Dim pl_len As Integer
		Dim ptr As Integer
		Dim i As Integer
		Dim bufl As Integer
		Dim found As Integer
		Dim nr As Short
		Dim c As Integer
		
		cmd = hex0(Asc(ActionCmd), 2) & para
		' pl_len counts payload bytes, including the command byte; it drives the header of the
		' last block.
		pl_len = Len(cmd) \ 2
		
		'additional data to fill block
		Do While Len(cmd) Mod 30 <> 0
			cmd = cmd & "00"
		Loop 
		
		Key = AES(False)
		DallevexStr = ""
		bufl = Len(cmd) \ 30
		found = 0
		nr = 0
		c = 1
		
		For i = 1 To bufl
			incrI(found, 1)
			
			' Blocks before the last get header 15, and each takes 15 from pl_len. The last gets
			' 16 plus the bytes left: for "P" 18-15=3, so 19. wsock_DataArrival1 checks replies
			' against the same rule.
			If found = bufl Then 
				ptr = 16 + pl_len
			Else
				ptr = 15
				pl_len = pl_len - 15
			End If
			
			safe(0) = CByte(ptr)
			
			For ptr = 1 To 15
				safe(ptr) = valHexStrB(Mid(cmd, c, 2))
				incrI(c, 2)
			Next 
			
			AES.Encrypt4(safe, Key, 10)
			
			For ptr = 0 To 15
				DallevexStr = DallevexStr & Chr(safe(ptr))
				' The CRC runs over the encrypted bytes, which is what the reply handler verifies
				' on incoming frames.
				nr = M16C_crc16(safe(ptr), nr)
			Next 
		Next i
		
		cmd = hex0(nr, 4)
		Dim b1, b2 As Byte
		' hex0 gives the CRC high byte first; the frame stores the low byte first.
		b1 = valHexStrB(Mid(cmd, 1, 2))
		b2 = valHexStrB(Mid(cmd, 3, 2))
		
		cmd = Chr(2) & Chr(bufl * 16 + 2)
		cmd = cmd & DallevexStr & Chr(b2) & Chr(b1) & Chr(3)
		
		BuildDallevexCmd = cmd
	End Function
	
	''' <summary>
	''' Finds the module by UDP broadcast and gives it the device's IP data. On success DallevexPara
	''' becomes type, serial and version (14 chars) and is stored in the database. Over RS232 the
	''' serial search runs instead.
	''' </summary>
	Private Function SetDallevex_IPAddrByBroadcast(ByRef DallevexPara As String) As Boolean
		Dim FormatStr, IPAddr_PC, DallevexTypSNrVerDevice As String
		
		Dim DallevexTypSNrVerPort As String = ""
		Dim Buffer31 As String = ""
		lstFound.Items.Clear()
		If DEVICE1.IsRS232IPConfig Then
			SetDallevex_IPAddrByBroadcast = SetDallevex_IPAddrByRS232(DallevexPara)
			Exit Function
		Else
			' Any runtime error in the TCP path ends at SearchDallevexError, which shows it and
			' returns False.
			On Error GoTo SearchDallevexError
			wsock.Protocol = System.Net.Sockets.ProtocolType.Udp
			wsock.RemoteHost = SearchIniString(ELS5_Inifile, "Settings", "BroadcastIP", BROADCAST_IP)
			wsock.RemotePort = UDP_BroadcastPort
			' Binds to the local IP chosen in Load when there is one; otherwise it listens on
			' every interface.
			IPAddr_PC = xsock4.LocalHostIP2
			If IPAddr_PC = "" Then
				AddList("Starting UDP-Listener on all ports ...")
				wsock.Bind(wsock.LocalPort, "")
			Else
				AddList(using1S("Starting UDP-Listener (#) on all ports", IPAddr_PC))
				wsock.Bind(wsock.LocalPort, IPAddr_PC)
			End If
			
			DeviceFoundCnt = 0
			
			' Com servers skip the device-specific "D" search and go straight to the search for
			' unconfigured modules.
			If DallevexComServer Then GoTo SearchVirgin
			
			' "D" asks for the module already bound to this device. Payload: device type, serial
			' and the Get_DlgTypAndRS232Para values, which the reply handler checks before filling
			' dallevex.
			ActionCmd = "D"
			DallevexTypSNrVerDevice = device.DeviceTyp2.Value & device.DeviceSNr.Value
			Get_DlgTypAndRS232Para(device.DeviceTyp2.Value, Buffer31, DallevexTypSNrVerPort)
			DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & Buffer31 & DallevexTypSNrVerPort
			DallevexTypSNrVerDevice = BuildDallevexCmd(DallevexTypSNrVerDevice)
			' A 4-second wait is armed and polled while DoEvents lets wsock_DataArrival1 run. A
			' "D" match re-arms it at 400 ms, so the search ends shortly after a reply while late
			' duplicates can still be counted.
			xTimer1(4000, 1)
			wsock.SendData(DallevexTypSNrVerDevice)
			AddList(wsock.LocalIP & " -> " & "255.255.255.255" & ":" & wsock.RemotePort & " - " & "(Broadcast: Device ?)")
			Do Until xTimer1(0, 2)
				DoEvents(True)
			Loop
			wsock.xClose()
			' -1 means a bad or "E" reply; the search ends without trying "V".
			If DeviceFoundCnt = -1 Then GoTo SearchDallevexExit
CheckIPAddrCnt:
			If DeviceFoundCnt > 0 Then
				' More than one module claiming the device ends the search with False; nothing is
				' changed.
				If DeviceFoundCnt <> 1 Then GoTo SearchDallevexExit
				' The note is shown only when the module already answers from the device's
				' address. "P" is sent in either case.
				If dallevex.IP_Adresse = device.IP_Adresse Then
					IPAddr_PC = dallevex.IP_Adresse
					DallevexTypSNrVerDevice = dallevex.Typ.Value & "." & dallevex.SerienNr.Value
					FormatStr = using2S(LG(1314), IPAddr_PC, DallevexTypSNrVerDevice)
					FormatStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, FormatStr)
					AddList(FormatStr)
					AddList(StringS("-", 150))
				End If
				' "P" sends module type and serial plus the device's address, mask and gateway (18
				' bytes, two blocks). The handler checks the echo, raises DeviceFoundCnt and ends
				' the wait at once.
				ActionCmd = "P"
				DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value
				DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_Adresse)
				DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_SubnetMask)
				DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & IPF.IpToString4Hex(device.IP_Gateway)
				DallevexTypSNrVerDevice = BuildDallevexCmd(DallevexTypSNrVerDevice)
				xTimer1(4000, 1)
				wsock.RemoteHost = SearchIniString(ELS5_Inifile, "Settings", "BroadcastIP", BROADCAST_IP)
				wsock.RemotePort = UDP_BroadcastPort
				wsock.SendData(DallevexTypSNrVerDevice)
				FormatStr = "(Broadcast: Set NetManager IP data)"
				AddList(wsock.LocalIP & " -> " & "255.255.255.255" & ":" & wsock.RemotePort & " - " & FormatStr)
				Do Until xTimer1(0, 2)
					DoEvents(True)
				Loop
				wsock.xClose()
				' A confirmed "P" raises the count to 2; the LG(1315) note and the 2-second pause
				' occur when it stayed at 1, so when no reply came. The record is written in both
				' cases.
				If DeviceFoundCnt = -1 Then GoTo SearchDallevexExit
				If DeviceFoundCnt = 1 Then
					DallevexTypSNrVerDevice = dallevex.Typ.Value & "." & dallevex.SerienNr.Value
					FormatStr = using1S(LG(1315), DallevexTypSNrVerDevice)
					FormatStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, FormatStr)
					AddList(FormatStr)
					AddList(StringS("-", 150))
					pause(2000)
				End If
				
				If WriteDallevex_TypSNrVer("", False) = False Then GoTo SearchDallevexExit
				
				DallevexPara = dallevex.Typ.Value & dallevex.SerienNr.Value & dallevex.Version.Value
				
				SetDallevex_IPAddrByBroadcast = True
				GoTo SearchDallevexExit
			End If
			
			FormatStr = using2S(LG(1310), device.DeviceTyp2.Value, device.DeviceSNr.Value)
			FormatStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, FormatStr)
			AddList(FormatStr)
			AddList(StringS("-", 150))
' Also reached after a "D" search found nothing, once LG(1310) has been logged.
SearchVirgin:
			' "V" has no payload; the handler adds each answering module to lstFound and raises
			' the count.
			ActionCmd = "V"
			DallevexTypSNrVerDevice = BuildDallevexCmd("")
			xTimer1(4000, 1)
			wsock.RemoteHost = SearchIniString(ELS5_Inifile, "Settings", "BroadcastIP", BROADCAST_IP)
			wsock.RemotePort = UDP_BroadcastPort
			wsock.SendData(DallevexTypSNrVerDevice)
			AddList(wsock.LocalIP & " -> " & "255.255.255.255" & ":" & wsock.RemotePort & " - " & "(Broadcast: Virgin ?)")
			Do Until xTimer1(0, 2)
				DoEvents(True)
			Loop
			wsock.xClose()
			' If any module answered, the user picks one. A confirmed choice continues as a single
			' "D" match; declining ends the search with False. With no answer, LG(1311) is logged.
			If DeviceFoundCnt <> -1 Then
				If DeviceFoundCnt <> 0 Then
					' SelectDallevexDevice returns True only for modules that are neither RF nor
					' ITT, and only after the user confirms. The chosen module then goes through
					' the "P" step like a "D" match.
					If SelectDallevexDevice() Then
						DallevexPara = dallevex.Typ.Value & dallevex.SerienNr.Value & dallevex.Version.Value
						DeviceFoundCnt = 1
						GoTo CheckIPAddrCnt
					Else
						GoTo SearchDallevexExit
					End If
				End If
				FormatStr = LG(1311)
				FormatStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, FormatStr)
				AddList(FormatStr)
				AddList(StringS("-", 150))
			End If
		End If
SearchDallevexExit: 
		' Cleared on every exit so that late replies fail the command check in wsock_DataArrival1.
		ActionCmd = ""
		Exit Function
SearchDallevexError: 
		Display_ErrMsg(Err, Me.Name, "SetDallevex_IPAddrByBroadcast", "", False)
		Resume SearchDallevexExit
		Resume Next
	End Function
	
	''' <summary>
	''' Serial counterpart of the search: it sends "V_" to the fixed serial "FFFFFFFF" with a module
	''' type chosen by kind (C1 RF, CF ITT, C0 otherwise). A 36-char reply gives type, serial,
	''' version and label. The type must fit the kind, and then the record is written and
	''' DallevexPara gets 14 chars. It does not send any IP data.
	''' </summary>
	Private Function SetDallevex_IPAddrByRS232(ByRef DallevexPara As String) As Boolean
		Dim DallevexTypSNr As String
		Dim retinfo, IpVersion, TypeSNr, LabelNr As String
		Dim DallevexTypSNrVerDevice As String
		
		On Error GoTo SearchRS232Error
		retinfo = ""
		Set_DomComAES_Dallevex(DallevexPara)
		
		TypeSNr = LG(1121) & xxCOM(2) & " - "
		TypeSNr = TypeSNr & "(Virgin ?)"
		AddList(TypeSNr)
		TypeSNr = "V_"
		Dim DevTyp As String
		If RFNetManager Then
			DevTyp = "C1"
		ElseIf ITTNetManager Then
			DevTyp = "CF"
		Else
			DevTyp = "C0"
		End If
		
		' A failure without error text is reported with LG(1312); an error text is logged as an
		' error.
		If Not Send_DomCom("", "", DevTyp, "FFFFFFFF", dallevex.Description, TypeSNr, -1, 2, False, retinfo) Then
			If retinfo <> "" Then
				'Error
				AddList(retinfo, True)
				AddList(StringS("-", 150))
			Else
				DallevexTypSNrVerDevice = LG(1312)
				DallevexTypSNrVerDevice = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DallevexTypSNrVerDevice)
				AddList(DallevexTypSNrVerDevice)
				AddList(StringS("-", 150))
			End If
			Exit Function
		End If
		If Len(retinfo) <> 36 Then
			BeepZ()
			AddList(Format2(LG(751), retinfo), True)
			AddList(StringS("-", 150))
			Exit Function
		End If
		dallevex.Typ.Value = Mid(retinfo, 1, 2)
		dallevex.SerienNr.Value = Mid(retinfo, 3, 8)
		dallevex.Version.Value = Mid(retinfo, 11, 4)
		dallevex.LabelNr = Hex2StringToString(Mid(retinfo, 15))
		DallevexTypSNr = using2S(LG(1308), dallevex.Typ.Value, dallevex.SerienNr.Value)
		DallevexTypSNr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DallevexTypSNr)
		IpVersion = "V" & valHexStrB(Mid(dallevex.Version.Value, 1, 2)) & "." & valHexStrB(Mid(dallevex.Version.Value, 3, 2))
		DallevexTypSNr = DallevexTypSNr & " - " & IpVersion
		LabelNr = LG(1333) & ": " & dallevex.LabelNr
		DallevexTypSNr = DallevexTypSNr & " - " & LabelNr
		AddList(DallevexTypSNr)
		
		Dim IsDeviceTypeOK As Boolean
		' "C0" is accepted for any kind that is not RF, including ITT; any type outside the three
		' listed is rejected.
		Select Case dallevex.Typ.Value
			Case "C0"
				IsDeviceTypeOK = Not RFNetManager
			Case "C1"
				IsDeviceTypeOK = RFNetManager
			Case "CF"
				IsDeviceTypeOK = ITTNetManager
		End Select
		If Not IsDeviceTypeOK Then
			BeepZ()
			TypeSNr = LG(1323) & ": " & LG(303) & " = " & dallevex.Typ.Value
			AddList(TypeSNr, True)
			Dim xName, xHexValue As String
			Dim fmt As String
			If RFNetManager Then
				xName = "ELS RF NetManager"
				xHexValue = "C1"
			ElseIf ITTNetManager Then
				xName = "DOM ITT (NetManager)"
				xHexValue = "CF"
			Else
				xName = "ELS NetManager"
				xHexValue = "C0"
			End If
			fmt = "(" & LG(9) & " = " & Format2(xName, xHexValue) & ")"
			AddList(fmt)
			AddList(StringS("-", 150))
			Return False
		End If
		
		AddList(StringS("-", 150))
		If WriteDallevex_TypSNrVer("", False) = False Then Exit Function
		
		DallevexPara = dallevex.Typ.Value & dallevex.SerienNr.Value & dallevex.Version.Value
		
		Return True
SearchRS232Exit:
		Exit Function
SearchRS232Error:
		Display_ErrMsg(Err, Me.Name, "SetDallevex_IPAddrByRS232", "", False)
		Resume SearchRS232Exit
	End Function
	
	''' <summary>
	''' Builds the DX_I3 integer from dallevex.LabelNr, first deriving a label from the serial when
	''' none is known. For serial "12345678" on a non-RF module the label becomes "12??0122136"
	''' (22136 = &amp;H5678). The integer is then "12" &amp; "00" &amp; "5678" = &amp;H12005678 =
	''' 302012024. Chars 5 and 6 of the label do not enter the number. ITT modules always get 0 and
	''' an 11-zero label.
	''' </summary>
	Private Function Build_LabelNrI() As Integer
		Dim str As String
		
		If ITTNetManager Then
			dallevex.LabelNr = StringS("0", 11)
			Return 0
		End If
		
		' Without a known label one is derived from the serial, "??05" for RF and "??01" for
		' others, before the integer is built.
		If dallevex.LabelNr = "" Then
			If RFNetManager Then
				dallevex.LabelNr = Mid(dallevex.SerienNr.Value, 1, 2) & "??05"
			Else
				dallevex.LabelNr = Mid(dallevex.SerienNr.Value, 1, 2) & "??01"
			End If
			dallevex.LabelNr = dallevex.LabelNr & str0(valHexStrI(Mid(dallevex.SerienNr.Value, 5, 4)), 5)
		End If
		
		str = Mid(dallevex.LabelNr, 1, 2)
		If Mid(dallevex.LabelNr, 3, 2) = "??" Then
			str = str & "00"
		Else
			str = str & Mid(dallevex.LabelNr, 3, 2)
		End If
		str = str & hex0(valI(Mid(dallevex.LabelNr, 7, 5), False), 4)
		Return valHexStrI(str)
	End Function
	
	''' <summary>
	''' With extended RF devices, copies this module's DallevexPara to other RF records (DX_S0=4) that
	''' share the host address from the record or the form. Only records that already hold a
	''' different 46-char value are changed: their DX_C1 is reset to 32 zeros and "RD" is sent to
	''' each. Returns True when there is nothing to do.
	''' </summary>
	Private Function Write_RFNM_AESKeyIfEqualIpAddr(ByVal DXI3 As Integer, ByVal DallevexTypSNrVerKey As String) As Boolean
		
		If Not RFNM_eXtendedDevices Then
			Return True
		End If
		
		Dim ip1, ip2, where As String
		ip1 = device.IP_Adresse
		ip2 = deviceF.txtEdit(IP_A_TXT).Text
		If StrEqual(ip1, ip2) Then
			' Single quotes are doubled so the values stay inside the SQL string literals. If the
			' record and the form name the same host, only one term is used.
			where = using1S("where (TCP_HostAdresse='#')", Replace(ip1, "'", "''"))
		Else
			where = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", Replace(ip1, "'", "''"), Replace(ip2, "'", "''"))
		End If
		where = where & using1I(" and (DX_S0=4) and not (DeviceNr=#)", device.DeviceNr)
		Dim table, xfields, xFieldData(,) As String
		Dim rowcnt, fieldcnt, rowsRead As Integer
		Dim err, ok As Boolean
		table = "quadalin.Devices"
		xfields = "DeviceNr,DX_C3"
		fieldcnt = 2
		
		' The count sizes the read buffer; a count error returns False, and zero matches return
		' True.
		rowcnt = Get_Count(table, where, 0, err)
		If err Then
			Exit Function
		End If
		If rowcnt = 0 Then
			Return True
		End If
		ReDim xFieldData(rowcnt, fieldcnt)
		If Not ReadXRowsXFields(table, xfields, where, "", fieldcnt, rowcnt, xFieldData, 0, rowsRead, ok, 0, 0) Then
			Exit Function
		End If
		
		Dim i As Integer, DeviceNrs As String
		Dim xName As String
		DeviceNrs = ""
		For i = 1 To rowsRead
			' Rows are 1-based, with column 1 DeviceNr and column 2 DX_C3. Records without a
			' 46-char value, or already holding this one, are not listed.
			If Len(xFieldData(i, 2)) = 46 Then
				If xFieldData(i, 2) <> DallevexTypSNrVerKey Then
					DeviceNrs = AddByComma1(DeviceNrs, xFieldData(i, 1))
				End If
			End If
		Next
		If DeviceNrs = "" Then Return True
		
		table = "quadalin.Devices"
		xName = using1S("update # set ", table)
		xName = xName & "DX_I3=" & DXI3
		' DX_I3 is taken over too, and DX_C1 is reset to 32 zeros in the same update.
		xName = xName & ",DX_C1=" & AddHk(StringS("0", 32))
		xName = xName & ",DX_C3=" & AddHk(DallevexTypSNrVerKey)
		xName = xName & using1S(" where DeviceNr in (#)", DeviceNrs)
		
		Dim dummyResultCount As Boolean
		If SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, "", xName, 0, dummyResultCount, "", -1, False) = False Then
			Exit Function
		End If
		
		Dim xAr() As String
		xAr = Split(DeviceNrs, ",", , vbTextCompare)
		Dim DevNr As Integer
		' "RD" goes to each changed record in turn; the first failure returns False and leaves the
		' rest unsent.
		For i = 1 To xAr.Length
			DevNr = valI(xAr(i - 1), False)
			If Not Send_OnlineCmd("RD", DevNr, 0, "", False, 0, False) Then
				Exit Function
			End If
		Next
		Return True
		
	End Function
	
	''' <summary>
	''' Stores type, serial, version and optionally the key in DX_C3, together with the DX_I3 label
	''' number. A 32-hex key is encrypted with AES.ELS2Key first unless ELS2KeyDone is set; the
	''' stored value is then 46 chars. device.DallevexPara changes only after the update succeeded.
	''' </summary>
	Private Function WriteDallevex_TypSNrVer(Optional ByVal AESKey32 As String = "", Optional ByVal ELS2KeyDone As Boolean = False) As Boolean
		Dim DallevexTypSNrVerDevice, CommitComment, dlgInfo, whereExpr, table As String
		Dim DXI3 As Integer
		Dim dlgok, dummyResultCount As Boolean
		
		DallevexTypSNrVerDevice = dallevex.Typ.Value & dallevex.SerienNr.Value & dallevex.Version.Value
		If Len(AESKey32) = 32 Then
			If ELS2KeyDone Then
				DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & AESKey32
			Else
				' The stored value is DallevexPara followed by the encrypted key.
				Dim AESKey32ELSKey As String = AES.Encrypt4_32(AESKey32, AES.ELS2Key)
				DallevexTypSNrVerDevice = DallevexTypSNrVerDevice & AESKey32ELSKey
			End If
		End If
		' Build_LabelNrI may also fill dallevex.LabelNr, which is why it runs before the update.
		DXI3 = Build_LabelNrI()
		
		With device
			table = "quadalin.Devices"
			whereExpr = using1S("update # set ", table)
			whereExpr = whereExpr & "DX_I3=" & DXI3 & ","
			whereExpr = whereExpr & "DX_C3=" & AddHk(DallevexTypSNrVerDevice)
			whereExpr = whereExpr & " where DeviceNr=" & .DeviceNr
			dlgInfo = LeserName50(.DeviceNr, .LeserNr, .DeviceDesc, .DeviceTyp.Value) & " : "
			' With a key, the commit comment names no data and shows only "...".
			If AESKey32 = "" Then
				CommitComment = AddByComma(dlgInfo, using1S(LG(185), .IP_Adresse))
				CommitComment = AddByComma(CommitComment, using1S(LG(1313), dallevex.Typ.Value & "." & dallevex.SerienNr.Value))
				CommitComment = RenameIfRFOrITTNM(.DeviceTyp2.Value, CommitComment)
			Else
				CommitComment = "NetManager AES key=..."
				CommitComment = AddByComma(dlgInfo, CommitComment)
			End If
			dlgok = SQL_ExecUpdateStatement(TBL_LESER, .DeviceTyp.Value, CommitComment, whereExpr, 0, dummyResultCount, bediener, .DeviceMndt, False)
			If dlgok Then
				' After a 46-char value is written, RF modules pass it to other RF records at the
				' same address; the outcome of that step does not change the return value. The
				' button text changes to LG(1304).
				If Len(DallevexTypSNrVerDevice) = 46 Then
					If RFNetManager Then Write_RFNM_AESKeyIfEqualIpAddr(DXI3, DallevexTypSNrVerDevice)
					cmdConfig.Text = LG(1304) & " ..."
				End If
				.DallevexPara = DallevexTypSNrVerDevice
				Return True
			End If
		End With
	End Function
	
	''' <summary>
	''' Writes the Protector key to DX_C1 of this device only; True when the update succeeded.
	''' </summary>
	Private Function Write_ProAESKey(ByVal AESKey32 As String) As Boolean
		With device
			Dim whereExpr, table As String
			table = "quadalin.Devices"
			whereExpr = using1S("update # set ", table)
			whereExpr = whereExpr & "DX_C1=" & AddHk(AESKey32)
			whereExpr = whereExpr & " where DeviceNr=" & .DeviceNr
			
			Dim commitComment As String
			commitComment = LeserName50(.DeviceNr, .LeserNr, .DeviceDesc, .DeviceTyp.Value) & " : "
			commitComment = AddByComma(commitComment, "Protector AES key=...")
			Dim dummyResultCount, dlgok As Boolean
			dlgok = SQL_ExecUpdateStatement(TBL_LESER, .DeviceTyp.Value, commitComment, whereExpr, 0, dummyResultCount, bediener, .DeviceMndt, False)
			If dlgok Then
				Return True
			End If
		End With
	End Function
	
	''' <summary>
	''' Updates only the changed IP fields, plus the change time and operator. Mask and gateway are
	''' stored as integers through IPF.IpToLong in DX_I1 and DX_I2. Com servers not serving a type
	''' "16" device, and RF modules, update every record with the old host address IPAddrOld; other
	''' devices update only their own record.
	''' </summary>
	Private Function Save_IPData(ByVal IPAddrOld As String, ByVal IpAddrChanged As Boolean, ByVal MaskChanged As Boolean, ByVal GateChanged As Boolean) As Boolean
		Dim dlgInfo As String
		Dim IPMaskLong1 As Integer, IPGateLong As Integer
		Dim xfield As String
		
		xfield = ""
		dlgInfo = Get_LeserName50(device.DeviceNr)
		
		If IpAddrChanged Then
			xfield = xfield & "TCP_HostAdresse=" & EncloseOrNull(device.IP_Adresse) & ","
			dlgInfo = AddByComma(dlgInfo, using1S(LG(185), device.IP_Adresse))
		End If
		
		If MaskChanged Then
			IPMaskLong1 = IPF.IpToLong(device.IP_SubnetMask)
			xfield = xfield & using1I("DX_I1=#,", IPMaskLong1)
			dlgInfo = AddByComma(dlgInfo, LG(1301) & "=" & device.IP_SubnetMask)
		End If
		
		If GateChanged Then
			IPGateLong = IPF.IpToLong(device.IP_Gateway)
			xfield = xfield & using1I("DX_I2=#,", IPGateLong)
			dlgInfo = AddByComma(dlgInfo, LG(1302) & "=" & device.IP_Gateway)
		End If
		
		' These two fields are always set, so the statement is valid even when no flag is set.
		xfield = xfield & "letzteaenderung_am=now(*),"
		xfield = xfield & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))
		
		Dim table, xdp As String, dummyResultCount As Boolean
		table = "quadalin.Devices"
		xdp = using1S("update # ", table)
		
		If DallevexComServer And Not IsButDevice Then
			xdp = xdp & using2S("set # where TCP_HostAdresse='#'", xfield, Replace(IPAddrOld, "'", "''"))
		ElseIf RFNetManager Then
			xdp = xdp & using2S("set # where TCP_HostAdresse='#'", xfield, Replace(IPAddrOld, "'", "''"))
		Else
			xdp = xdp & using2S("set # where DeviceNr=#", xfield, CStr(device.DeviceNr))
		End If
		Return SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, dlgInfo, xdp, 0, dummyResultCount, bediener, device.DeviceMndt, True)
		
	End Function
	
	''' <summary>
	''' Changes the module's address, mask or gateway inside one session opened with the stored
	''' DallevexPara. The record's IP is restored to Buffer2 on every early exit. After a saved
	''' logout the record and form are updated, the address is re-checked with Alive, and the device
	''' is told "RD" when the database save succeeded.
	''' </summary>
	Private Sub cmdChangeIP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeIP.Click
		Dim Status As System.Windows.Forms.DialogResult
		Dim Buffer1, Buffer2, IP_Adresse, IP_Mask, IP_Gate As String
		Dim IPAddrChanged, IPMaskChanged, IPGateChanged, IPAddr_PC_Direct, LoginNewInit As Boolean
		
		' A click during another run is ignored; the wait cursor marks this one as running.
		If MousePointer <> 0 Then
			Exit Sub
		Else
			MousePointer = 11
		End If
		cmdEsc.Enabled = False
		cmdConfig.Enabled = False
		Buffer2 = device.IP_Adresse
		ipdataF.IPv4_Addr = Buffer2
		' With a host name, the record temporarily holds the name, so that re-entering the same
		' name in the dialog does not count as a change.
		If IsHostname Then device.IP_Adresse = IPHostname
		Status = ipdataF.ShowDialog()
		DoEvents(False)
		If Status <> System.Windows.Forms.DialogResult.OK Then GoTo ConnectIPDone1
		
		IPAddrChanged = (device.IP_Adresse <> ipdataF.txtIPAddr.Text)
		IPMaskChanged = (device.IP_SubnetMask <> ipdataF.txtIPMask.Text)
		IPGateChanged = (device.IP_Gateway <> ipdataF.txtGateway.Text)
		
		If Not (IPAddrChanged Or IPMaskChanged Or IPGateChanged) Then
			device.IP_Adresse = Buffer2
			GoTo ConnectIPDone1
		End If
		
		lstInfo.Items.Clear()
		pause(200)
		Buffer1 = device.DallevexPara
		' Both re-init options are disabled, so any login failure just ends the change.
		If Not SendDallevex_LoginCmd(Buffer1, False, False, LoginNewInit) Or LoginNewInit Then
			device.IP_Adresse = Buffer2
			GoTo ConnectIPDone1
		End If
		
		If IPF.IsIpAddr(ipdataF.txtIPAddr.Text) Then
			IP_Adresse = ipdataF.txtIPAddr.Text
		Else
			IP_Adresse = IPF.Get_RemoteIP(ipdataF.txtIPAddr.Text, 0)
			If IP_Adresse = "" Then
				Display_HostnameErrorMsg(ipdataF.txtIPAddr.Text, True)
				device.IP_Adresse = Buffer2
				SendDallevex_LogoutCmd(Buffer1, False)
				GoTo ConnectIPDone1
			End If
			' For a typed host name the module receives the resolved address, while the record
			' keeps the name.
			IPAddr_PC_Direct = True
		End If
		IP_Mask = ipdataF.txtIPMask.Text
		IP_Gate = ipdataF.txtGateway.Text
		
		If SendDallevex_SetIPParaCmd(Buffer1, IP_Adresse, IP_Mask, IP_Gate) = False Then
			device.IP_Adresse = Buffer2
			SendDallevex_LogoutCmd(Buffer1, False)
			GoTo ConnectIPDone1
		End If
		' Only a logout that saves keeps the new data in the module; if it fails, nothing is
		' written to the database.
		If SendDallevex_LogoutCmd(Buffer1, True) = False Then
			device.IP_Adresse = Buffer2
			GoTo ConnectIPDone1
		End If
		
		If IPAddr_PC_Direct Then
			device.IP_Adresse = ipdataF.txtIPAddr.Text
		Else
			device.IP_Adresse = IP_Adresse
		End If
		device.IP_SubnetMask = IP_Mask
		device.IP_Gateway = IP_Gate
		Dim rc As Boolean = Save_IPData(IPHostname, IPAddrChanged, IPMaskChanged, IPGateChanged)
		
		deviceF.txtEdit(IP_A_TXT).Text = device.IP_Adresse
		deviceF.txtEdit(IP_M_TXT).Text = device.IP_SubnetMask
		deviceF.txtEdit(IP_G_TXT).Text = device.IP_Gateway
		
		' After the form shows the host name, the record goes back to the resolved address for the
		' following Alive exchange.
		If IPAddr_PC_Direct Then
			device.IP_Adresse = IP_Adresse
		End If
		CloseSock4(xsock4, True)
		pause(1000)
		' JustConfigured is False, so a missing PSRV bit is reported.
		SendDallevex_AliveCmd(Buffer1, False)
		If rc Then Send_OnlineCmd("RD", device.DeviceNr, 0, "", True, 0, False)
		SetInfoCaption()
		
ConnectIPDone1:
		CloseSock4(xsock4, True)
		SearchListErrItem()
		ipdataF.Unload()
		cmdEsc.Enabled = True
		cmdConfig.Enabled = True
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Main configuration run, driven by the length of DallevexPara. 0 means search for and identify
	''' the module. 14 means a known module without a key: set the key and all data. 46 means a
	''' configured module: read each setting and write only what differs. A re-init chosen at login
	''' cuts DallevexPara back and jumps to loop_ConnectDallevex.
	''' </summary>
	Private Sub cmdConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfig.Click
		Dim ok, dbNameError, StatusError, FE, PushParaOK, NewDataRequired, NewInitRequired, ProAESKeyChanged As Boolean
		Dim ConfigReadOK, SaveDataError, AliveOK, EventModeActive As Boolean
		Dim ConfigMsg, DallevexPara, SavedDallevexPara, SavedProAESKey32 As String
		
		MousePointer = 11
		cmdEsc.Enabled = False
		cmdConfig.Enabled = False
		cmdChangeIP.Enabled = False
		lstInfo.Items.Clear()
		pause(200)
		' Commit() is called before the run, and Rollback() at DoneNetManagerConfig on every exit.
		Commit()
		
		' Restored when a first setup fails or when a configured module needed no change.
		SavedDallevexPara = device.DallevexPara
		SavedProAESKey32 = device.ProAESKey32
		
		If Get_LinePCNameAndPortNr() = False Then GoTo DoneNetManagerConfig
		DallevexPara = device.DallevexPara
		' Any other stored length is treated as empty and leads to a new search.
		Select Case Len(DallevexPara)
			Case 0, 14, 46
			Case Else
				DallevexPara = ""
		End Select
loop_ConnectDallevex:
		If DallevexPara.Length = 0 Then
			' ITT tries the direct serial query first; if it fails, the broadcast search still
			' runs.
			If ITTNetManager AndAlso SendPELSAZO_GetSerialNrCmd(DallevexPara) Then
				pause(1000)
			ElseIf Not SetDallevex_IPAddrByBroadcast(DallevexPara) Then
				' Manual entry through Change_SolnoRioData is offered only for non-ITT TCP setups; it
				' yields a 14-char DallevexPara.
				If ITTNetManager OrElse DEVICE1.IsRS232IPConfig OrElse Not Change_SolnoRioData(DallevexPara) Then GoTo DoneNetManagerConfig
			ElseIf RFNetManager Then
				pause(3000)
			Else
				pause(2000)
			End If
		End If
		If DallevexPara.Length = 14 Then
			' FE allows the general re-init only on the first pass. After a loop back
			' NewInitRequired is True, so only the AES re-init can be offered again.
			FE = Not NewInitRequired
			NewInitRequired = True
			
			If SendDallevex_LoginCmd(DallevexPara, True, FE, ok) = False Then GoTo DoneNetManagerConfig
			' ok means the user chose a re-init and DallevexPara was shortened; the run restarts
			' with it.
			If ok Then
				ok = False
				GoTo loop_ConnectDallevex
			End If
			' The session keeps the key it logged in with. From here device.DallevexPara holds the
			' new 46-char value, while the local DallevexPara keeps the 14-char one for the logout.
			If SendDallevex_SetAESKeyCmd(DallevexPara) Then
				If RFNetManager Then
					ConfigMsg = ""
					' RF modules read the Protector key instead of being sent device data; a
					' failure aborts only over TCP.
					If Not SendDallevex_GetProAESKeyCmd(DallevexPara, ProAESKeyChanged, ConfigMsg) AndAlso Not DEVICE1.IsRS232IPConfig Then GoTo logout1
				ElseIf Not SendDallevex_SetDeviceCmd(DallevexPara) Then
					GoTo logout1
				End If
				' Over TCP the address data are not sent here. Over RS232 the "T_" command must
				' succeed before the PSrv data follow.
				If Not DEVICE1.IsRS232IPConfig OrElse SendDallevex_SetIPParaCmd(DallevexPara, device.IP_Adresse, device.IP_SubnetMask, device.IP_Gateway) Then
					If SendDallevex_SetPSrvIPParaCmd(DallevexPara) Then
						If Not DallevexComServer Then
							EventModeActive = (ELSLINE_ONLINE2 And device.OnlineStatus <> 0)
							' The event mode is set to match the line and device state; a failure
							' aborts only over TCP.
							If SendDallevex_StatusCmd(DallevexPara, EventModeActive, False) = False AndAlso Not DEVICE1.IsRS232IPConfig Then GoTo logout1
						End If
						' Marks that the required setup went through. It becomes the logout's save
						' flag, and later ITT name or push parameter steps do not clear it.
						PushParaOK = True
						If ITTNetManager AndAlso Not SendDallevex_SetDbServerNames(DallevexPara, dbNameError) Then
							' A database read error leaves the session open and goes straight to
							' the end; a send failure logs out without saving.
							If Not dbNameError Then GoTo logout1
							GoTo DoneNetManagerConfig
						End If
						' The push parameter is sent only for a valid 18-char setting, and its
						' result does not change PushParaOK.
						If ReadInifilePushPara() AndAlso Len(PushPara18) = 18 Then
							SendDallevex_SetPushParaCmd(DallevexPara)
						End If
					End If
				End If
			End If
logout1:
			If SendDallevex_LogoutCmd(DallevexPara, PushParaOK) Then
				If PushParaOK Then
					CloseSock4(xsock4, True)
					pause(1000)
					' After SetAESKeyCmd the record holds the 46-char value, so Alive already uses
					' the new key; JustConfigured suppresses the PSRV warning.
					DallevexPara = device.DallevexPara
					SendDallevex_AliveCmd(DallevexPara, True)
				End If
			End If
			
			If PushParaOK Then
				Send_OnlineCmd("RD", device.DeviceNr, 0, "", True, 0, False)
				GoTo DoneNetManagerConfig
			End If
			' A failed setup puts back the previous values; if a configured value existed, the run
			' ends without changing the button.
			device.DallevexPara = SavedDallevexPara
			device.ProAESKey32 = SavedProAESKey32
			If device.DallevexPara <> "" Then GoTo DoneNetManagerConfig
			cmdConfig.Text = LG(1303) & " ..."
		ElseIf DallevexPara.Length = 46 Then
			SaveDataError = False
			PushParaOK = False
			ConfigMsg = ""
			
			FE = Not NewInitRequired
			NewInitRequired = True
			If SendDallevex_LoginCmd(DallevexPara, True, FE, ok) = False Then GoTo DoneNetManagerConfig
			If ok Then
				ok = False
				GoTo loop_ConnectDallevex
			End If
			' For RF a failed Protector read over TCP sets SaveDataError: the logout does not
			' save, and the Alive check is skipped.
			If RFNetManager Then
				If SendDallevex_GetProAESKeyCmd(DallevexPara, ProAESKeyChanged, ConfigMsg) = False Then
					If DEVICE1.IsRS232IPConfig = False Then
						SaveDataError = True
						GoTo logout2
					End If
				End If
			ElseIf SendDallevex_GetDeviceCmd(DallevexPara, NewDataRequired, ConfigMsg) = False Then
				GoTo logout2
			Else
				If NewDataRequired Then
					If SendDallevex_SetDeviceCmd(DallevexPara) = False Then
						GoTo logout2
					End If
					NewDataRequired = False
					PushParaOK = True
				End If
			End If
			
			' Each Get/Set pair reads, writes only on difference, and resets NewDataRequired so
			' the next comparison starts clean.
			If SendDallevex_GetIPParaCmd(DallevexPara, NewDataRequired, ConfigMsg) Then
				If NewDataRequired Then
					If SendDallevex_SetIPParaCmd(DallevexPara, device.IP_Adresse, device.IP_SubnetMask, device.IP_Gateway) = False Then
						GoTo logout2
					End If
					NewDataRequired = False
					PushParaOK = True
				End If
				
				If SendDallevex_GetPSrvIPParaCmd(DallevexPara, NewDataRequired, ConfigMsg) Then
					If NewDataRequired Then
						If SendDallevex_SetPSrvIPParaCmd(DallevexPara) = False Then
							GoTo logout2
						End If
						NewDataRequired = False
						PushParaOK = True
					End If
					
					If ITTNetManager AndAlso Not SendDallevex_SetDbServerNames(DallevexPara, dbNameError) Then
						If Not dbNameError Then GoTo logout2
						GoTo DoneNetManagerConfig
					End If
					If SendDallevex_GetPushParaCmd(DallevexPara, NewDataRequired, ConfigMsg) Then
						If NewDataRequired Then
							If SendDallevex_SetPushParaCmd(DallevexPara) = False Then
								GoTo logout2
							End If
							NewDataRequired = False
							PushParaOK = True
						End If
						' ConfigReadOK is set only when every read reached its end, even if
						' nothing was written.
						ConfigReadOK = True
					End If
				End If
			End If
logout2:
			AliveOK = False
			' The module is asked to save when something was written or when the full read
			' succeeded.
			If SendDallevex_LogoutCmd(DallevexPara, PushParaOK Or ConfigReadOK) Then
				If SaveDataError Then GoTo DoneNetManagerConfig
				CloseSock4(xsock4, True)
				pause(1000)
				AliveOK = SendDallevex_AliveCmd(DallevexPara)
				' With nothing written, the change-IP button depends on the other records at the
				' same address (mode 3 for com servers, 4 for RF), or on the device being offline.
				If PushParaOK = False Then
					If DallevexComServer And Not IsButDevice Then
						cmdChangeIP.Enabled = StatusNotSetAllIPxAddress(3, device.IP_Adresse, IPHostname, StatusError)
						If StatusError Then GoTo DoneNetManagerConfig
					ElseIf RFNetManager Then
						cmdChangeIP.Enabled = StatusNotSetAllIPxAddress(4, device.IP_Adresse, IPHostname, StatusError)
						If StatusError Then GoTo DoneNetManagerConfig
					Else
						cmdChangeIP.Enabled = (device.OnlineStatus = 0)
					End If
				End If
			End If
			' Any write, or a changed Protector key, sends "RD"; the summary from ConfigMsg is
			' shown when it has lines.
			If PushParaOK Or ProAESKeyChanged Then
				Send_OnlineCmd("RD", device.DeviceNr, 0, "", True, 0, False)
				If ConfigMsg = "" Then GoTo DoneNetManagerConfig
				MsgBox1(LG(428) & " :" & vbCrLf & vbCrLf & ConfigMsg, MsgBoxStyle.Information, "")
			Else
				device.DallevexPara = SavedDallevexPara
				device.ProAESKey32 = SavedProAESKey32
				' The version is read only after a complete read and a clean Alive check, with the
				' restored DallevexPara.
				If ConfigReadOK AndAlso AliveOK Then
					SendDallevex_VersionCmd(device.DallevexPara)
				End If
			End If
		Else
			' Reached when the search reported success but left no 14- or 46-char DallevexPara.
			BeepZ()
		End If
DoneNetManagerConfig:
		Rollback()
		CloseSock4(xsock4, True)
		SearchListErrItem()
		cmdConfig.Enabled = True
		cmdEsc.Enabled = True
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Setting DialogResult closes the modal form; ulCancel lets FormClosing skip the busy check.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub conf_ipF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
		
		' Only a plain F1 opens the help; any modifier key ignores the press.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		Select Case KeyCode
			Case System.Windows.Forms.Keys.F1
				els5F.ShowHelpContextID(0)
		End Select
	End Sub
	
	Private Sub conf_ipF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		' From the first show on, a user close is refused while the busy cursor is set.
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	''' <summary>
	''' Runs once per instance. It resets dallevex and creates the helpers, then picks the local IP:
	''' with fewer than two network cards the socket's own address is used. It derives the RF
	''' (ProgFlag 4), ITT (ProgFlag 2 with type "3F") and com-server (ProgFlag 3) flags and the UDP
	''' port. It may adopt a matching record's DallevexPara and labels the buttons.
	''' </summary>
	Private Sub conf_ipF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		Dim LocalIP, CardName As String
		Dim IsImportant, Fault As Boolean
		Dim num As Integer
		
		If FormLoaded Then
			Exit Sub
		Else
			FormLoaded = True
		End If
		
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		LoadFormSettings(Me)
		
		' Resetting to Nothing and then calling Initialize gives the module data a clean start for
		' this form.
		dallevex = Nothing
		dallevex.Initialize()
		
		AES = New AES128
		IPF = New IP_FCT
		wsock = New sylevio.winsock
		DOMCOM1.dalvobex.THK_AESCount = 0
		
		CardName = ""
		If NetworkCardCount(PC_NAME, CardName, IsImportant) < 2 Then
			xsock4.LocalHostIP2 = ""
		End If
		LocalIP = xsock4.LocalHostIP2
		If LocalIP = "" Then
			LocalHostIP = wsock.LocalIP
		Else
			LocalHostIP = LocalIP
		End If
		
		If DEVICE1.IsRS232IPConfig Then
			Text = deviceF.Text & " - COM" & xxCOM(2)
		Else
			Text = deviceF.Text & " - IP: " & LocalHostIP
		End If
		BackColor = System.Drawing.ColorTranslator.FromOle(15794175)
		pic.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
		pic.Image = deviceF.pic.Image
		
		ITTNetManager = False
		RFNetManager = (device.ProgFlag = 4)
		If RFNetManager Then
			' RF modules use 19001+10 = 19011, ITT 19021, and all others 19001.
			UDP_BroadcastPort = valI("19001", False) + 10
			' An RF device without a key may take over the full DallevexPara of another RF record at
			' the same address. Declining disables configuration.
			If RFNM_eXtendedDevices AndAlso Len(device.DallevexPara) <> 46 Then
				Dim msg As String, ipPC As String, ip1 As String, ip2 As String
				ip1 = device.IP_Adresse
				ip2 = deviceF.txtEdit(IP_A_TXT).Text
				' CheckForDoubleIPxAddress in mode 4 looks for another RF record at either
				' address; num receives its device number and ipPC its DallevexPara, which must
				' hold 46 chars.
				If CheckForDoubleIPxAddress(4, ip1, ip2, device.DeviceNr, num, ipPC, Fault) AndAlso Len(ipPC) = 46 Then
					If StrEqual(ip1, ip2) Then
						msg = LG(209) & ": " & ip1
					Else
						msg = LG(209) & ": " & Format2(ip1, ip2)
					End If
					msg = using1S(LG(178), msg) & Space(10) & vbCrLf
					msg = msg & "(" & Get_LeserName50(num) & ")" & vbCrLf & vbCrLf
					msg = msg & LG(1459)
					If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
						device.DallevexPara = ipPC
						Set_DomComAES_Dallevex(ipPC)
						' The key part (chars 15-46) is stored already encrypted, so
						' ELS2KeyDone=True keeps it from being encrypted twice.
						WriteDallevex_TypSNrVer(Mid(ipPC, 15, 32), True)
						Commit()
						msg = LG(1460) & vbCrLf
						msg = msg & LG(1461) & Space(10)
						MsgBox1(msg, MsgBoxStyle.Information, "")
					Else
						' Declining disables the Config button for this session.
						cmdConfig.Enabled = False
					End If
				End If
			End If
		Else
			ITTNetManager = (device.ProgFlag = 2 And device.DeviceTyp.Value = "3F")
			If ITTNetManager Then
				UDP_BroadcastPort = valI("19001", False) + 20
			Else
				UDP_BroadcastPort = valI("19001", False)
			End If
		End If
		
		IsButDevice = (device.DeviceTyp.Value = "16")
		DallevexComServer = (device.ProgFlag = 3)
		' A com server takes over a matching record's DallevexPara without asking.
		If DallevexComServer And Not IsButDevice AndAlso Len(device.DallevexPara) <> 46 Then
			Dim ipPC As String, ip1 As String, ip2 As String
			ip1 = device.IP_Adresse
			ip2 = deviceF.txtEdit(IP_A_TXT).Text
			' Same lookup in mode 3 for com servers, with only an information message.
			If CheckForDoubleIPxAddress(3, ip1, ip2, device.DeviceNr, num, ipPC, Fault) AndAlso Len(ipPC) = 46 Then
				device.DallevexPara = ipPC
				Set_DomComAES_Dallevex(ipPC)
				WriteDallevex_TypSNrVer(Mid(ipPC, 15, 32), True)
				Commit()
				ipPC = LG(494) & " - " & Format2("ELS NetManager", LG(231)) & " = ok"
				MsgBox1(ipPC, MsgBoxStyle.Information, "")
			End If
		End If
		
		SetInfoCaption()
		lblInfo.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
		cmdChangeIP.Text = LG(1331)
		cmdChangeIP.Enabled = False
		' The button label shows whether the module already holds a key.
		If Len(device.DallevexPara) = 46 Then
			cmdConfig.Text = LG(1304) & " ..."
		Else
			cmdConfig.Text = LG(1303) & " ..."
		End If
		cmdEsc.Text = LG(379)
	End Sub
	
	Private Sub conf_ipF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Only a user close is refused during a run; closes through Unload or Esc always go
		' through and save the form settings.
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			If MousePointer <> 0 Then
				eventArgs.Cancel = True
				Exit Sub
			End If
		End If
		
		SaveFormSettings(Me)
	End Sub
	
	Private Sub conf_ipF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		' Resets the guard so that conf_ipF_Load runs again when the form is loaded anew.
		FormLoaded = False
	End Sub
	
	''' <summary>
	''' Parses one UDP reply to the broadcast in progress. Any malformed or unexpected reply sets
	''' DeviceFoundCnt to -1, and SetDallevex_IPAddrByBroadcast gives up after its wait ends.
	''' </summary>
	Private Sub wsock_DataArrival1(ByVal bytesTotal As Integer) Handles wsock.DataArrival
		Dim Dat1(15) As Byte
		Dim Dat2(15) As Byte
		Dim DataStr, Buffer2, retinfo, dlgTyp2, RS232Para2, Key As String
		Dim l1, A, BlockCnt, i, Pos, B As Integer
		
		DataStr = ""
		dlgTyp2 = ""
		RS232Para2 = ""
		
		On Error GoTo WsockDataArrivalError
		
		wsock.GetData(DataStr)
		l1 = Len(DataStr)
		' A frame is STX, length byte, 16-byte blocks, two CRC bytes and ETX, 16*n+5 chars: 21 for
		' one block, 37 for two.
		A = l1 - 5
		If A Mod 16 <> 0 Then
			retinfo = "Error: DataLen"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		BlockCnt = A \ 16
		' Replies with no block or with more than two blocks are rejected.
		If BlockCnt = 0 Or BlockCnt > 2 Then
			retinfo = "Error: DataLen"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		If Mid(DataStr, 1, 1) <> Chr(2) Then
			retinfo = "Error: STX"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		' The length byte must equal the total minus 3: 18 for one block, 34 for two.
		A = Asc(Mid(DataStr, 2, 1))
		If A <> l1 - 3 Then
			retinfo = "Error: LEN"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		
		' The CRC runs over the encrypted blocks and the two stored CRC bytes; an intact frame
		' brings the result to 0.
		Dim CRC16 As Short = 0
		Pos = 3
		For i = 0 To 15
			Dat1(i) = CByte(Asc(Mid(DataStr, Pos, 1)))
			Pos += 1
			CRC16 = M16C_crc16(Dat1(i), CRC16)
		Next 
		If BlockCnt = 2 Then
			For i = 0 To 15
				Dat2(i) = CByte(Asc(Mid(DataStr, Pos, 1)))
				Pos += 1
				CRC16 = M16C_crc16(Dat2(i), CRC16)
			Next 
		End If
		
		Dim bByte1, bByte2 As Byte
		bByte1 = CByte(Asc(Mid(DataStr, Pos, 1)))
		bByte2 = CByte(Asc(Mid(DataStr, Pos + 1, 1)))
		CRC16 = M16C_crc16(bByte1, CRC16)
		CRC16 = M16C_crc16(bByte2, CRC16)
		If CRC16 <> 0 Then
			retinfo = "Error: CRC"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		
		If Mid(DataStr, l1, 1) <> Chr(3) Then
			retinfo = "Error: ETX"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		
		' Decrypted with the same AES(False) key that BuildDallevexCmd uses.
		Key = AES(False)
		AES.Decrypt4(Dat1, Key, 10)
		If BlockCnt = 2 Then AES.Decrypt4(Dat2, Key, 10)
		
		B = Dat1(0)
		
		' The header bytes mirror BuildDallevexCmd. A single block must start with 0x1n. With two
		' blocks the first must be exactly 15 and the second 0x1n, where n is the byte count in
		' the last block.
		If BlockCnt = 1 Then
			If (B And &HF0) <> &H10 Then
				retinfo = "Error: AES-1"
				AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
				DeviceFoundCnt = -1
				Exit Sub
			End If
		ElseIf B <> 15 Then 
			retinfo = "Error: AES-1"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		Else
			B = Dat2(0)
			If (B And &HF0) <> &H10 Then
				retinfo = "Error: AES-1"
				AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
				DeviceFoundCnt = -1
				Exit Sub
			End If
		End If
		
		' A is the payload byte count: n for one block, 15+n for two, so a "P" reply with a second
		' header of 0x13 gives 18.
		A = B And &HF
		If A = 0 Then
			retinfo = "Error: AES-2"
			AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
			DeviceFoundCnt = -1
			Exit Sub
		End If
		If BlockCnt = 2 Then
			incrI(A, 15)
		End If
		
		Buffer2 = ""
		' Buffer2 is the payload as hex; char 1-2 is the command byte, so the fields start at char
		' 3.
		For i = 1 To MinI(15, A)
			Buffer2 = Buffer2 & hex0(Dat1(i), 2)
		Next 
		If BlockCnt = 2 Then
			For i = 1 To A - 15
				Buffer2 = Buffer2 & hex0(Dat2(i), 2)
			Next 
		End If
		
		' The reply's command byte is the sent letter with bit 0x20 flipped. An "E" reply is
		' accepted during any phase and switches the handling to the error report.
		If Chr(Dat1(1) Xor &H20) <> ActionCmd Then
			If Chr(Dat1(1) Xor &H20) = "E" Then
				ActionCmd = "E"
			Else
				retinfo = "Error: CMD"
				AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
				DeviceFoundCnt = -1
				AddList("Data: " & Buffer2)
				Exit Sub
			End If
		End If
		
		Select Case ActionCmd
			' A "D" reply of 15 bytes: command, device type, serial (4), dlg/RS232 (2), module
			' type, serial (4) and version (2). Device and dlg/RS232 must match this device before
			' the module fields are taken.
			Case "D"
				If A <> 15 Then
					retinfo = "Error: DATALEN"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				If Mid(Buffer2, 3, 2) <> device.DeviceTyp2.Value Then
					retinfo = "Error: DEVICETYPE"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				If Mid(Buffer2, 5, 8) <> device.DeviceSNr.Value Then
					retinfo = "Error: DEVICESNR"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				Get_DlgTypAndRS232Para(device.DeviceTyp2.Value, dlgTyp2, RS232Para2)
				DataStr = dlgTyp2 & RS232Para2
				If Mid(Buffer2, 13, 4) <> DataStr Then
					retinfo = "Error: DTYP/RS232"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				
				dallevex.Typ.Value = Mid(Buffer2, 17, 2)
				dallevex.SerienNr.Value = Mid(Buffer2, 19, 8)
				dallevex.Version.Value = Mid(Buffer2, 27, 4)
				dallevex.IP_Adresse = wsock.RemoteHostIP
				incrI(DeviceFoundCnt, 1)
				DataStr = using2S(LG(1308), dallevex.Typ.Value, dallevex.SerienNr.Value)
				DataStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DataStr)
				DataStr = DataStr & " - V" & valHexStrB(Mid(dallevex.Version.Value, 1, 2)) & "." & valHexStrB(Mid(dallevex.Version.Value, 3, 2))
				DataStr = DataStr & " - " & using1S(LG(185), wsock.RemoteHostIP)
				retinfo = using2S(LG(1309), device.DeviceTyp.Value, device.DeviceSNr.Value)
				AddList(DataStr)
				AddList(retinfo)
				AddList(StringS("-", 150))
				' Re-arms the sender's wait at 400 ms, so the search ends soon while further
				' replies can still raise the count.
				xTimer1(400, 1)
			' An "E" reply of 9 bytes names a module by type and serial; bytes 7-9 are shown as
			' three chars in LG(1316), and the count becomes -1 to end the search.
			Case "E"
				If A <> 9 Then
					retinfo = "Error: DATALEN"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				DataStr = using2S(LG(1308), Mid(Buffer2, 3, 2), Mid(Buffer2, 5, 8))
				DataStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DataStr)
				DataStr = DataStr & " - " & using1S(LG(185), wsock.RemoteHostIP)
				AddList(DataStr)
				retinfo = Chr(Dat1(7)) & Chr(Dat1(8)) & Chr(Dat1(9))
				retinfo = using1S(LG(1316), retinfo)
				retinfo = RenameIfRFOrITTNM(device.DeviceTyp2.Value, retinfo)
				AddList(retinfo)
				AddList(StringS("-", 150))
				DeviceFoundCnt = -1
			Case "P"
				If A <> 18 Then
					retinfo = "Error: DATALEN"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				DataStr = hex0(Dat1(2), 2)
				If DataStr <> dallevex.Typ.Value Then
					retinfo = "Error: MODULETYPE"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				retinfo = ""
				For i = 3 To 6
					retinfo = retinfo & hex0(Dat1(i), 2)
				Next 
				If retinfo <> dallevex.SerienNr.Value Then
					retinfo = "Error: MODULESNR"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				For i = 7 To 10
					If i = 7 Then
						DataStr = CStr(Dat1(i))
					Else
						DataStr = DataStr & "." & CStr(Dat1(i))
					End If
				Next 
				If DataStr <> device.IP_Adresse Then
					retinfo = "Error: IP-ADDRESS"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				For i = 11 To 14
					If i = 11 Then
						DataStr = CStr(Dat1(i))
					Else
						DataStr = DataStr & "." & CStr(Dat1(i))
					End If
				Next 
				If DataStr <> device.IP_SubnetMask Then
					retinfo = "Error: IP-SUBNETMASK"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				DataStr = CStr(Dat1(15))
				For i = 1 To 3
					DataStr = DataStr & "." & CStr(Dat2(i))
				Next 
				If DataStr <> device.IP_Gateway Then
					retinfo = "Error: IP-GATEWAY"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				
				incrI(DeviceFoundCnt, 1)
				DataStr = device.IP_Adresse
				retinfo = dallevex.Typ.Value & "." & dallevex.SerienNr.Value
				DataStr = using2S(LG(1317), DataStr, retinfo)
				DataStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DataStr)
				AddList(DataStr)
				DataStr = "(" & LG(1301) & ": " & device.IP_SubnetMask & " - " & LG(1302) & ": " & device.IP_Gateway & ")"
				AddList(DataStr)
				AddList(StringS("-", 150))
				' A confirmed "P" ends the sender's wait at once.
				xTimer1(0, 1)
			Case "V"
				' A "V" reply holds command, module type, serial (4), version (2) and label (11):
				' 19 bytes. lstFound stores it without the command byte and with the sender's IP
				' appended. SelectDallevexDevice splits entries by position and relies on this
				' layout.
				If A <> 19 Then
					retinfo = "Error: DATALEN"
					AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
					DeviceFoundCnt = -1
					AddList("Data: " & Buffer2)
					Exit Sub
				End If
				AddListFound(Mid(Buffer2, 3) & wsock.RemoteHostIP)
				incrI(DeviceFoundCnt, 1)
				DataStr = using2S(LG(1308), Mid(Buffer2, 3, 2), Mid(Buffer2, 5, 8))
				DataStr = RenameIfRFOrITTNM(device.DeviceTyp2.Value, DataStr)
				DataStr = DataStr & " - V" & Dat1(7) & "." & Dat1(8)
				DataStr = DataStr & " - " & using1S(LG(185), wsock.RemoteHostIP)
				AddList(DataStr)
				AddList(StringS("-", 150))
			' Any other state of ActionCmd, including the empty value after a search, makes the
			' reply an error.
			Case Else
				retinfo = "Error: CMD"
				AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & retinfo)
				DeviceFoundCnt = -1
				AddList("Data: " & Buffer2)
		End Select
WsockDataArrivalExit:
		Exit Sub
' Runtime errors while parsing are logged without the error flag and leave DeviceFoundCnt as it
' was.
WsockDataArrivalError:
		Dim eNumber As Integer
		Dim eDescription As String
		eNumber = Err.Number
		eDescription = Err.Description
		AddList(using1I(LG(772), eNumber) & " - " & eDescription)
		Resume WsockDataArrivalExit
	End Sub
	
	''' <summary>
	''' Socket errors are logged as error lines so that SearchListErrItem can find them.
	''' </summary>
	Private Sub wsock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles wsock.xError
		AddList(using1I(LG(772), Number) & " - " & Description, True)
	End Sub
	
End Class
