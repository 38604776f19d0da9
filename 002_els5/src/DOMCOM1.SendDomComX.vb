' Sends one command to a device and turns the outcome into a text answer in retinfo and a Boolean
' result. It first maps the device type and command to a one-character send code, a set of
' device-family flags and a reply timeout in milliseconds. It then picks a transport: TCP through
' xsock4 or xsock5 when an IP is given, otherwise a serial or IR port, an RF stick object, or a
' USB HID device. Key setup happens before the send. The send-and-check part loops through GoTo
' labels, where several result codes jump back to DoSendCmd under capped counters. Module-level
' state such as LastIP, LastPort, the stick objects and DC_CancelRequest is read and updated here,
' so each call depends on what the previous one left behind.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module DOMCOM1
	
	
	''' <summary>
	''' Returns True when the command counts as done, which includes several exits that send
	''' nothing: ignored commands, commands a device type does not answer, and send-only requests.
	''' It returns False whenever Exit_Renamed is reached without setting it. retinfo receives
	''' either the reply data RC or a message text. BlockNr -2 marks a command already in final form
	''' that is sent untranslated, and BlockNr -1 hides the block number in debug output.
	''' </summary>
	Function Send_DomComX(ByVal xIP As String, ByVal xPort As String, ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByVal cmd2 As String, ByVal BlockNr As Integer, ByVal DataRequest As Integer, ByVal IsHandheld As Boolean, ByRef retinfo As String) As Boolean
		Dim WaitDataR, iComPort, iWaitDataR, CmdErrCount, ReqStatusCount, CmdErrRetry, CommRetry, NoDataRetry, IfcRetry As Integer
		Dim SendOnly_cmd, SendCmd_cmd, RetryWithWaitDataMsg, ByPassRF_STD, Req_NO_DEVICE, CloseIP As Boolean
		Dim AlphaTronicDevice, SimpleAlphaTronicDevice, OldAlphaTronicDevice As Boolean
		Dim WriteCmd, FromGrToTop, FromTopNextPar, Error_OnOff, WriteTrsReq, Start_Ampel As Boolean
		Dim er_underline, StickCom, NoBlockNr, IR_Connett, IRDongleReinit, RFStickCom, ErbTrsReq, UseUSB, first_cmd As Boolean
		Dim ZusatzInfo As Byte
		Dim CmdIgnored, CmdIgnored2, dataReward, REQ_KEYFILE, REQ_KEYFILE2, REQ_KEYFILE3, KeyFileDummy As Boolean
		Dim MsgText, RC, SendCmd, DeviceZHKType, ErrText As String
		Dim DC_Timeout, Results, DayNr, commport, BurstNr, BurstMax As Integer
		Dim WinSockEnabled, Req As Boolean
		Dim iDeviceTyp As Byte
		Dim iDeviceSNr, gr_number As Integer
		Dim OrgCmd, OrgCmd2 As String
		Dim DevNames() As String
		Dim ProductId As UShort
		Dim DevCount, Multiplier As Integer
		Dim portName As String
		Dim RFCmd As Byte
		Dim aesObj As AES128
		Dim prokey As String
		
		' Starting at 2 shortens the -5 and 20 resend loops, which run while ReqStatusCount is at
		' most 3. The Z/Z8/1³ conversion of result 2 still happens, because 2 is below 3.
		If VERSION_CHECK Then ReqStatusCount = 2
		
		retinfo = ""
		RC = ""
		' DC_Timeout is the reply wait in milliseconds. The family and command branches below
		' override it, and AddTimeout2 is applied last.
		DC_Timeout = MAX_TIMEOUT2
		DeviceZHKType = DeviceTyp
		
		' Type "42" is replaced by a two-character type read from stored device data, and any
		' other length raises error 5. DeviceZHKType carries this resolved type for family
		' selection and the send. DeviceTyp keeps the caller's value for handheld checks, key
		' lookups and messages. A missing block number or a failed lookup ends the call with
		' False.
		If DeviceTyp = "42" Then
			gr_number = Get_GeraetDeviceNr(DeviceTyp, DeviceSNr, NoBlockNr)
			If NoBlockNr OrElse Not Get_DeviceOtherData(gr_number, 300, "DeviceTyp", RC, "") Then GoTo Exit_Renamed
			
			If RC.Length = 2 Then
				DeviceZHKType = RC
			Else
				Err.Raise(5, , "Chameleon device type not found.!")
			End If
		End If
		
		' TCP is used only when an IP is given. An open direct-connect form with an IR entry
		' selected overrides that choice, and blanking xIP and xPort sends the call down the
		' serial path.
		WinSockEnabled = xIP <> ""
		If WinSockEnabled Then
			If directconnectF_active Then
				If DirectCast(directconnectF.cbIR, ComboBox).SelectedIndex >= 0 Then
					WinSockEnabled = False
					xIP = ""
					xPort = ""
				End If
			End If
		End If
		
		' Builds the send character for dalvobex.Send_Command. Four two-character commands map to
		' fixed codes. Other commands of two or more characters use their first character, with
		' bit 7 set when the second character is "8": "A8" gives Chr(65 Or 128) = Chr(193), and
		' "M8°" gives Chr(205). Shorter commands are sent unchanged.
		If cmd2.Length >= 2 Then
			If cmd2 = "R6" Then
				SendCmd = Chr(178)
			ElseIf cmd2 = "U6" Then 
				SendCmd = Chr(181)
			ElseIf cmd2 = "V6" Then 
				SendCmd = Chr(182)
			ElseIf cmd2 = "W6" Then 
				SendCmd = Chr(183)
			Else
				SendCmd = Mid(cmd2, 1, 1)
				If Mid(cmd2, 2, 1) = "8" Then
					SendCmd = Chr(Asc(SendCmd) Or 128)
				End If
			End If
		Else
			SendCmd = cmd2
		End If
		' Types 04 to 09 are treated as handhelds even when the caller passes False, and 24 and 63
		' never are.
		If Not IsHandheld Then
			Select Case DeviceTyp
				Case "04", "05", "06", "07", "08", "09"
					IsHandheld = True
			End Select
		End If
		Select Case DeviceTyp
			Case "24", "63"
				IsHandheld = False
		End Select
		' The 08/09, 0E and 31/33/35/3D groups are fixed by type. For other handhelds, the
		' ZusatzInfo value from dalvobex.Get_HandheldDevice, passed through hex0 with width 2, can
		' still select the 08/09 group. StickCom is set only when IRDongle1 is positive and TCP is
		' off.
		If IsHandheld Then
			AlphaTronicDevice = (DeviceTyp = "08") Or (DeviceTyp = "09")
			SimpleAlphaTronicDevice = (DeviceTyp = "0E")
			OldAlphaTronicDevice = (DeviceTyp = "31") Or (DeviceTyp = "33") Or (DeviceTyp = "35") Or (DeviceTyp = "3D")
			
			If Not (AlphaTronicDevice Or SimpleAlphaTronicDevice Or OldAlphaTronicDevice) Then
				dalvobex.Get_HandheldDevice(ZusatzInfo, iComPort, iWaitDataR)
				Select Case hex0(ZusatzInfo, 2)
					Case "08", "09"
						AlphaTronicDevice = True
				End Select
			End If
			
			If (AlphaTronicDevice Or SimpleAlphaTronicDevice Or OldAlphaTronicDevice) AndAlso IRDongle1 > 0 Then
				StickCom = Not (WinSockEnabled)
			End If
		Else
			' Non-handheld devices get one family flag from DeviceZHKType. That flag then selects
			' the timeouts, the key setup and the transport used below.
			Select Case DeviceZHKType
				Case "15"
					WriteCmd = True
				Case "16"
					FromGrToTop = True
				Case "18"
					FromTopNextPar = True
				Case "21", "22"
					WriteTrsReq = True
					' With no online line, no TCP and no IR dongle configured, IRDongle2 is
					' switched to 1 and saved to the ini file, so this and later calls use the IR
					' stick. The 40/41/49/4B/4D/4F group repeats this.
					If (ELSLINE_ONLINE2 Or WinSockEnabled) OrElse (IRDongle2 <> 0) Then
						
					Else
						IRDongle2 = 1
						WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_IRDongle", CStr(IRDongle2))
					End If
				Case "32", "34", "36", "3C", "3E", "3F"
					Error_OnOff = True
				Case "40", "41", "49", "4B", "4D", "4F"
					WriteTrsReq = True
					If (ELSLINE_ONLINE2 Or WinSockEnabled) OrElse (IRDongle2 <> 0) Then
						
					Else
						IRDongle2 = 1
						WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_IRDongle", CStr(IRDongle2))
					End If
				Case "47"
					Start_Ampel = True
					RFStickCom = Not WinSockEnabled
				' With DataRequest 0, the command is turned into a request with reply (DataRequest
				' 2). Any other value except 2 returns True at once without sending. BlockNr -2
				' keeps cmd2 as given with the long wait and resets BlockNr to -1. Otherwise
				' TranslateToMifareCmd rewrites cmd2. An empty result counts as done when
				' CmdIgnored is set, and otherwise shows an internal error and returns False.
				Case "26", "2D", "2E", "2F", "48", "50", "53", "58", "5C", "62", "6D", "71", "28", "29"
					SendOnly_cmd = Not (DataRequest = 2)
					If SendOnly_cmd Then
						If DataRequest = 0 Then
							SendOnly_cmd = False
							DataRequest = 2
						Else
							Send_DomComX = True
							GoTo Exit_Renamed
						End If
					End If
					If BlockNr = -2 Then
						DC_Timeout = MAX_WAITDATA
						BlockNr = -1
					Else
						OrgCmd = cmd2
						cmd2 = TranslateToMifareCmd(DeviceZHKType, cmd2, BlockNr, CmdIgnored, DC_Timeout)
						If cmd2 = "" Then
							If CmdIgnored Then
								retinfo = using1S("<Command: # ignored.!>", OrgCmd)
								Send_DomComX = True
								GoTo Exit_Renamed
							End If
							MsgBox1(using1S("<Internal error: cmd2: # not translated to Mifare command.!>", AddChr34(OrgCmd)), MsgBoxStyle.Exclamation, "")
							Send_DomComX = False
							GoTo Exit_Renamed
						End If
					End If
					Select Case DeviceZHKType
						Case "26", "2D", "2E", "2F", "62", "6D", "71"
					End Select
					' first_cmd marks this RF group. It skips the command-specific SendOnly
					' handling below and sends through Send_DomCom5, with RFStickCom selecting the
					' serial RF stick when TCP is off. SendOnly_cmd is False from here on.
					first_cmd = True
					RFStickCom = Not WinSockEnabled
				' Types 24 and 63 go over USB HID, using the same BlockNr -2 and translation
				' handling as above; "N8*" sent as given waits 2000 ms. The device is searched
				' once with 8801 and ProductId 293 (4865 for type 63) and kept in mFindDev and
				' mDevComm. Exactly one match is required: none, several, or a Nothing name clears
				' mFindDev and raises error 5, so the next call searches again.
				Case "24", "63"
					DC_Timeout = MAX_WAITDATA
					ErbTrsReq = True
					If BlockNr = -2 Then
						Select Case cmd2
							Case "N8*"
								DC_Timeout = 2000
							Case Else
								DC_Timeout = MAX_WAITDATA
						End Select
						BlockNr = -1
					Else
						OrgCmd2 = cmd2
						cmd2 = TranslateToMifareCmd(DeviceZHKType, cmd2, BlockNr, CmdIgnored2, DC_Timeout)
						If cmd2 = "" Then
							If CmdIgnored2 Then
								retinfo = using1S("<Command: # ignored.!>", OrgCmd2)
								Send_DomComX = True
								GoTo Exit_Renamed
							End If
							MsgBox1(using1S("<Internal error: cmd2: # not translated to Mifare command.!>", AddChr34(OrgCmd2)), MsgBoxStyle.Exclamation, "")
							Send_DomComX = False
							GoTo Exit_Renamed
						End If
					End If
					StickCom = False
					UseUSB = True
					If mFindDev Is Nothing Then
						ProductId = 293
						If DeviceZHKType = "63" Then
							ProductId = 4865
						End If
						mFindDev = New DOMHID.FindDevices(8801, ProductId)
						DevCount = mFindDev.GetFoundCount()
						DevNames = mFindDev.GetFoundNames()
						If DevCount = 1 Then
							If DevNames(0) Is Nothing Then
								mFindDev = Nothing
								ErrText = "USB Devices found: " & CStr(DevCount) & vbCrLf & "Error: DeviceName Is Nothing.!" & Space(IP_CLOSECOUNT)
								ErrText = ErrText & vbCrLf & vbCrLf & LG(1262)
								Err.Raise(5, , ErrText)
							End If
							mDevComm = mFindDev.OpenDevice(0)
							domcom5e.USB_Object = mDevComm
							pause(200)
						Else
							mFindDev = Nothing
							ErrText = "USB Devices found: " & CStr(DevCount) & Space(IP_CLOSECOUNT)
							ErrText = ErrText & vbCrLf & vbCrLf & LG(1262)
							Err.Raise(5, , ErrText)
						End If
					End If
			End Select
			' These families use the IR stick only on a local link. TCP or an active modem program
			' leaves StickCom False. Start_Ampel is not part of this test.
			If (WriteCmd Or FromGrToTop Or Error_OnOff Or WriteTrsReq) AndAlso IRDongle2 > 0 Then
				StickCom = Not (WinSockEnabled Or ModemProgIsActive)
			End If
		End If
		
		' Handheld timeouts work as follows. F, H, S1, S2, C8 and F8 get per-group values, for
		' example C8 on 08/09 waits 5000 ms locally and 2500 ms over TCP. D8 uses MAX_TIMEOUT2_L1.
		' For other commands, 08/09 and 31/33/35/3D keep MAX_TIMEOUT2, 0E keeps it except 2000 ms
		' for 3, 5 and 6, and the remaining handhelds use MAX_TIMEOUT2_L1.
		If IsHandheld Then
			Select Case cmd2
				Case "F", "H", "S1", "S2", "C8", "F8"
					If AlphaTronicDevice Then
						If cmd2 = "C8" Then
							If WinSockEnabled Then
								DC_Timeout = 2500
							Else
								DC_Timeout = 5000
							End If
						Else
							DC_Timeout = MAX_TIMEOUT2_L1
						End If
					ElseIf SimpleAlphaTronicDevice Or WriteCmd Or FromGrToTop Or OldAlphaTronicDevice Or Error_OnOff Or WriteTrsReq Or Start_Ampel Then
						DC_Timeout = 2000
					Else
						DC_Timeout = MAX_TIMEOUT2_L2
					End If
				Case "D8"
					DC_Timeout = MAX_TIMEOUT2_L1
				Case Else
					If Not (AlphaTronicDevice Or WriteCmd Or OldAlphaTronicDevice Or ErbTrsReq Or Error_OnOff Or WriteTrsReq Or Start_Ampel) Then
						If SimpleAlphaTronicDevice Or FromGrToTop Then
							Select Case cmd2
								Case "3", "5", "6"
									DC_Timeout = 2000
							End Select
						Else
							DC_Timeout = MAX_TIMEOUT2_L1
						End If
					End If
			End Select
			' Over TCP, the 08/09 group never waits less than 1500 ms.
			If (AlphaTronicDevice And WinSockEnabled) AndAlso DC_Timeout < 1500 Then
				DC_Timeout = 1500
			End If
			Select Case DeviceTyp
				Case "35"
					Select Case cmd2
						Case "1³"
							DC_Timeout = 3000
					End Select
			End Select
		ElseIf FromGrToTop Then
			Select Case cmd2
				Case "H"
					If ModemProgIsActive Then
						DC_Timeout = 1333
					ElseIf WinSockEnabled Then
						DC_Timeout = MAX_TIMEOUT2_L1
					Else
						DC_Timeout = 8000
					End If
				Case "9"
					Select Case BlockNr
						Case 28, 85, 86
							DC_Timeout = 1200
					End Select
				Case "3", "5", "6"
					DC_Timeout = 2000
			End Select
		ElseIf FromTopNextPar Then
			If cmd2 = "H" Then
				If ModemProgIsActive Then
					DC_Timeout = 133
				ElseIf WinSockEnabled Then
					DC_Timeout = MAX_TIMEOUT1
				Else
					DC_Timeout = 800
				End If
			End If
		ElseIf Error_OnOff Then
			If cmd2 = "X" Then
				DC_Timeout = 20
			End If
			If DeviceZHKType = "36" OrElse DeviceZHKType = "3C" OrElse DeviceZHKType = "3E" OrElse DeviceZHKType = "3F" Then
				Multiplier = 1
				If DeviceZHKType = "3F" Then
					If WinSockEnabled Then
						Multiplier = 2
					Else
						Multiplier = 4
					End If
				End If
				Select Case cmd2
					Case "D"
						DC_Timeout = 1500 * Multiplier
					Case "K"
						DC_Timeout = 1500 * Multiplier
					Case "L", "P8"
						DC_Timeout = MAX_WAITDATA * Multiplier
					Case "F", "G"
						DC_Timeout = MAX_WAITDATA * Multiplier
					Case "G8³"
						DC_Timeout = 4900
					Case "C8³"
						DC_Timeout = 4900
					Case "J8³"
						DC_Timeout = 4900
				End Select
			End If
		ElseIf WriteTrsReq Or Start_Ampel Or first_cmd Then
			If first_cmd Then
				DC_Timeout = MaxI(MAX_WAITDATA, DC_Timeout)
			Else
				Select Case cmd2
					Case "H"
						DC_Timeout = MAX_TIMEOUT1
					Case "F8°"
						DC_Timeout = 4900
					Case "W°"
						DC_Timeout = 4900
					Case "H8°"
						DC_Timeout = 4900
					Case Else
						DC_Timeout = 300
				End Select
				If Not StickCom Then
					If RFStickCom Then
						DC_Timeout = DC_Timeout + 300
					Else
						DC_Timeout = DC_Timeout + 2700
						DC_Timeout \= 2
					End If
				End If
			End If
		End If
		
		' Sets whether a reply is read. SendOnly_cmd is True unless DataRequest is 2, except that
		' ">" is always send-only after moving the IR dongle to xxCOM(2), and "R" always reads.
		' The listed R, M and Q cases return True with the LG(351) text and send nothing.
		If Not first_cmd Then
			Select Case cmd2
				Case ">"
					If StickCom Then
						If xcomm1.CommPort <> xxCOM(2) Then
							CloseComm(xcomm1)
							xcomm1.CommPort = xxCOM(2)
						End If
						Init_IR_Dongle(DeviceZHKType, IsHandheld, False)
					End If
					SendOnly_cmd = True
				Case "R"
					If IsHandheld Or DeviceTyp = "14" Or DeviceTyp = "18" Then
						retinfo = LG(351)
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
					If StickCom And (WriteCmd Or FromGrToTop Or Error_OnOff Or WriteTrsReq) Then
						retinfo = LG(351)
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
					If Start_Ampel Then
						retinfo = LG(351)
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
					SendOnly_cmd = False
				Case "M"
					If IsHandheld Then
						retinfo = LG(351)
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
					SendOnly_cmd = Not (DataRequest = 2)
				Case "Q"
					If FromTopNextPar Then
						retinfo = LG(351)
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
					SendOnly_cmd = Not (DataRequest = 2)
				Case Else
					SendOnly_cmd = Not (DataRequest = 2)
			End Select
			' A second character "_" marks an underscore command. "I_" waits MAX_TIMEOUT2_L1, and
			' the others wait 500 ms over TCP or MAX_WAITDATA locally. These commands return RC
			' directly and keep THK_AESCount.
			er_underline = Mid(cmd2, 2, 1) = "_"
			If er_underline Then
				If cmd2 = "I_" Then
					DC_Timeout = MAX_TIMEOUT2_L1
				ElseIf WinSockEnabled Then
					DC_Timeout = 500
				Else
					DC_Timeout = MAX_WAITDATA
				End If
			End If
		End If
		' SendCmd_cmd is True only for send-only commands with DataRequest 0. Send-only commands
		' with any other value are treated as done further below without sending, except for a few
		' types.
		SendCmd_cmd = SendOnly_cmd And DataRequest = 0
		
		' LastIP and LastPort record the connection already set up, so the socket is rebuilt only
		' when the address or port changes. For WriteTrsReq or Start_Ampel on the same address,
		' the key is set again with dataReward True, and a failure blanks LastIP so the setup
		' below runs.
		If WinSockEnabled Then
			If (WriteTrsReq Or Start_Ampel) AndAlso (xIP = LastIP And xPort = LastPort) Then
				dataReward = True
				If Not (PRO_SetAES128Key(DeviceTyp, DeviceSNr, dataReward)) Then LastIP = ""
			End If
			If xIP <> LastIP Or xPort <> LastPort Then
				' first_cmd devices use xsock5 with the ELS protocol and a shared key. If the key
				' fails, a message is shown only when REQ_KEYFILE is set. Either failure returns
				' False before LastIP is stored, so the next call tries the setup again.
				If first_cmd Then
					CloseSock5(xsock5, True)
					xsock5.Settings = xIP
					xsock5.CommPort = valI(xPort, False)
					xsock5.xProtocol = skwsock5.xsock.ProtocolEnum.ELS
					If PRO_SetSharedKey(DeviceTyp, DeviceSNr, DeviceDesc, REQ_KEYFILE, WinSockEnabled, False) Then
					ElseIf REQ_KEYFILE Then 
						MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
						MsgText = MsgText & LG(1262) & "!" & vbCrLf
						MsgText = MsgText & "(" & LG(1180) & " ? / " & LG(207) & " ?)"
						MsgBox1(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
						
						GoTo Exit_Renamed
					Else
						GoTo Exit_Renamed
					End If
					
				Else
					' Other devices use xsock4, and Set_IPProtocol4 sets its protocol. With ELS,
					' THK_SetAES128Key must succeed. If it does not, the user is told, "M" and
					' "M8°" still return True with "STATUS 1", a send-only "D" with SendCmd_cmd
					' returns True, and the rest return False.
					CloseSock4(xsock4, True)
					xsock4.Settings = xIP
					xsock4.CommPort = valI(xPort, False)
					Set_IPProtocol4(DeviceTyp, DeviceSNr)
					If xsock4.xProtocol = sylevio.xsock.ProtocolEnum.ELS Then
						If THK_SetAES128Key(DeviceTyp, DeviceZHKType, DeviceSNr) Then
						Else
							MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
							MsgText = MsgText & RenameIfRFOrITTNM(DeviceZHKType, LG(1307))
							MsgBox1(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
							If (cmd2 = "M") Or (cmd2 = "M8°") Then
								retinfo = "STATUS 1"
								Send_DomComX = True
								GoTo Exit_Renamed
							End If
							If (cmd2 = "D") AndAlso SendCmd_cmd Then
								Send_DomComX = True
							End If
							
							GoTo Exit_Renamed
						End If
					Else
						' Outside underscore commands, THK_AESCount restarts whenever a non-ELS
						' socket is set up.
						If er_underline = False Then dalvobex.THK_AESCount = 0
						' A PRO device on TCP gets its own key (the zero key without one), not the last device's.
						If WriteTrsReq Or Start_Ampel Then PRO_SetAES128Key(DeviceTyp, DeviceSNr, False)
					End If
				End If
				' Stored only after a successful setup, so any failed setup is tried again on the
				' next call.
				LastIP = xIP
				LastPort = xPort
			End If
		Else
			' Blanking LastIP makes the next TCP call set up its socket again.
			If LastIP <> "" Then
				LastIP = ""
				LastPort = ""
			End If
			' Handhelds use xxCOM(1) and others xxCOM(2). The port is closed and reassigned only
			' when it differs, with the IR dongle re-initialised after a change. The RF and USB
			' groups never touch xcomm1 here.
			If IsHandheld Then
				commport = xxCOM(1)
			Else
				commport = xxCOM(2)
			End If
			If Not (Start_Ampel Or first_cmd Or ErbTrsReq) Then
				If xcomm1.CommPort <> commport Then
					CloseComm(xcomm1)
					xcomm1.CommPort = commport
					If StickCom Then
						Init_IR_Dongle(DeviceZHKType, IsHandheld, False)
					End If
				End If
			End If
			
			If er_underline = False Then dalvobex.THK_AESCount = 0
			
			' On USB, K2*, B2* and N8* wait at least 1600 ms without a shared key. Every other
			' command needs PRO_SetSharedKey to succeed, or the call ends with False, with a
			' message only when REQ_KEYFILE2 is set.
			If ErbTrsReq Then
				Select Case cmd2
					Case "K2*", "B2*", "N8*"
						DC_Timeout = MaxI(DC_Timeout, 1600)
					Case Else
						If Not PRO_SetSharedKey(DeviceTyp, DeviceSNr, DeviceDesc, REQ_KEYFILE2, False, False) Then
							If Not REQ_KEYFILE2 Then GoTo Exit_Renamed
							MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
							MsgText = MsgText & LG(1262) & "!" & vbCrLf
							MsgText = MsgText & "(" & LG(1180) & " ? / " & LG(207) & " ?)"
							MsgBox1(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
							
							GoTo Exit_Renamed
						End If
				End Select
			End If
			
			
			' On serial RF, 9*, Q* and B2* wait at least 1600 ms, K2* at least 2400 ms, and P6*
			' and YA* keep their wait. None of these need the shared key, which the other commands
			' require as above.
			If first_cmd Then
				Select Case cmd2
					Case "9*", "Q*", "B2*"
						DC_Timeout = MaxI(DC_Timeout, 1600)
					Case "K2*"
						DC_Timeout = MaxI(DC_Timeout, 2400)
					Case "P6*", "YA*"
						
					Case Else
						If Not PRO_SetSharedKey(DeviceTyp, DeviceSNr, DeviceDesc, REQ_KEYFILE3, False, False) Then
							If Not REQ_KEYFILE3 Then GoTo Exit_Renamed
							MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
							MsgText = MsgText & LG(1262) & "!" & vbCrLf
							MsgText = MsgText & "(" & LG(1180) & " ? / " & LG(207) & " ?)"
							MsgBox1(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
							
							GoTo Exit_Renamed
						End If
				End Select
			End If
			
			' N, O°, R°, R6 and U6 are sent without the AES key. For other commands, a send-only
			' request without SendCmd_cmd returns True quietly when the key is missing. The rest
			' show a message, with "M" and "M8°" returning True and "STATUS 1", and a send-only
			' "D" with SendCmd_cmd returning True.
			If (WriteTrsReq Or Start_Ampel) AndAlso Not PRO_SetAES128Key(DeviceTyp, DeviceSNr, False) Then
				Select Case cmd2
					Case "N", "O°", "R°", "R6", "U6"
					Case Else
						If SendOnly_cmd And Not SendCmd_cmd Then
							Send_DomComX = True
							GoTo Exit_Renamed
						End If
						
						MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
						MsgText = MsgText & LG(1262) & "!" & vbCrLf
						MsgText = MsgText & "(" & LG(1180) & " ? / " & LG(207) & " ?)"
						MsgBox1(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
						If (cmd2 = "M") Or (cmd2 = "M8°") Then
							retinfo = "STATUS 1"
							Send_DomComX = True
							GoTo Exit_Renamed
						End If
						
						If (cmd2 = "D") AndAlso SendCmd_cmd Then
							Send_DomComX = True
						End If
						
						GoTo Exit_Renamed
				End Select
			End If
		End If
		
		' After incrI applies AddTimeout2, the wait is raised to at least 100 ms.
		If AddTimeout2 <> 0 Then
			incrI(DC_Timeout, AddTimeout2)
			If DC_Timeout < 100 Then DC_Timeout = 100
		End If
		
		' Send-only requests that need no reply return True here without sending. Types 04, 05,
		' 11, 12 and 13, and the ">" command, are still sent.
		If SendOnly_cmd AndAlso Not SendCmd_cmd Then
			Select Case DeviceTyp
				Case "04", "05", "11", "12", "13"
				Case Else
					If cmd2 <> ">" Then
						Send_DomComX = True
						GoTo Exit_Renamed
					End If
			End Select
		End If
' This label is reached again after the user agrees to retry. For WriteTrsReq on the IR stick, a
' StopTimerHT(2) value over 2000 re-initialises the dongle and skips the send. Result -5 with
' ReqStatusCount 1 then goes straight to the burst handling.
SendCommand: 
		If WriteTrsReq Then
			If StickCom AndAlso StopTimerHT(2) > 2000 Then
				IRDongleReinit = True
				Init_IR_Dongle(DeviceZHKType, IsHandheld, True)
				ReqStatusCount = 1
				Results = -5
				GoTo CheckResult
			End If
		End If
' Every resend comes back to this label. For WriteTrsReq on the stick, each pass adds another 100
' ms to DC_Timeout, so the wait grows with each retry.
DoSendCmd: 
		If DC_CancelRequest Then GoTo Exit_Renamed
		WaitDataR = MAX_WAITDATA
		' Only non-handheld commands that are send-only with SendCmd_cmd get their wait from
		' Get_WaitData. All others use MAX_WAITDATA.
		If Not IsHandheld AndAlso (SendOnly_cmd And SendCmd_cmd) Then
			WaitDataR = Get_WaitData(DeviceTyp, cmd2, True)
		End If
		If WriteTrsReq Then
			If StickCom Then DC_Timeout = DC_Timeout + 100
		End If
		If DO_DEBUGMODE Then
			If (Not first_cmd) AndAlso (Not ErbTrsReq) Then
				DisplayDebug2(StringS("-", 150), Color.Black, True)
				If BlockNr = -1 Then
					DisplayDebug("Command: " & cmd2 & " ..........", True)
				Else
					DisplayDebug("Command: " & cmd2 & " {" & CStr(BlockNr) & "} ..........", True)
				End If
			End If
			If Not (WriteTrsReq Or Start_Ampel Or first_cmd Or ErbTrsReq) Then SendTimer1(1)
		End If
		
		' The USB branch compares iDeviceTyp with 36, and the type-1 "T" resend parses the same
		' strings with "&H". Type "24" therefore matches 36.
		iDeviceTyp = valHexStrB(DeviceZHKType)
		iDeviceSNr = valHexStrI(DeviceSNr)
		
		' Start_Ampel uses DalraDex and any other RF or Mifare command on serial uses STKCom2. The
		' other object is cleaned up first, so only one stick object is held at a time.
		If RFStickCom OrElse first_cmd Then
			' portName is only filled for the debug line that reports where the stick was found.
			portName = ""
			' Each stick object is created once and reused. FindPortNameAndOpen runs only while
			' PortName is empty, and its failure raises error -2147221304 with LG(1609).
			If Start_Ampel Then
				If RFSTICK1.stkcom2 IsNot Nothing Then
					RFSTICK1.stkcom2.CleanUp()
					RFSTICK1.stkcom2 = Nothing
					domcom5e.RF_Object = Nothing
				End If
				If STKCOM_4.dalradex Is Nothing Then
					STKCOM_4.dalradex = New DalraDex.DalraDexDll()
					STKCOM_4.DestSyncWord = &HD391
					STKCOM_4.DestRFChannel = -1
					pause(500)
				End If
				If STKCOM_4.dalradex.PortName = "" Then
					If Not STKCOM_4.dalradex.FindPortNameAndOpen(portName) Then
						Err.Raise(-2147221304, , LG(1609))
					End If
					DisplayDebug2(using1S("USB RF-Stick found on #.!", portName), Color.Blue, True)
				End If
			ElseIf Not WinSockEnabled Then
				If STKCOM_4.dalradex IsNot Nothing Then
					STKCOM_4.dalradex.CleanUp()
					STKCOM_4.dalradex = Nothing
				End If
				If RFSTICK1.stkcom2 Is Nothing Then
					RFSTICK1.stkcom2 = New STKCom2.STKCom2Dll()
					domcom5e.RF_Object = RFSTICK1.stkcom2
					STKCOM_4.DestSyncWord = &HD391
					STKCOM_4.DestRFChannel = -1
				End If
				If RFSTICK1.stkcom2.PortName = "" Then
					If Not RFSTICK1.stkcom2.FindPortNameAndOpen(portName) Then
						Err.Raise(-2147221304, , LG(1609))
					End If
					DisplayDebug2(using1S("USB RF-Stick found on #.!", portName), Color.Blue, True)
				End If
			End If
			
			' RFCmd is the low byte of the send character, so "A8", whose send character is
			' Chr(193), gives 193.
			RFCmd = CByte(Asc(SendCmd) And &HFF)
			' N, O°, R°, R6 and U6 use the key from aesObj.ProKey(False) converted by
			' StringToHex2x, and R6 and U6 also pass it to dalvobex. Other commands use
			' PRO_AESKey32 after DecryptELS2.
			If Start_Ampel Then
				Select Case cmd2
					Case "N", "O°", "R°", "R6", "U6"
						aesObj = New AES128
						STKCOM_4.dalradex.AESKey32 = StringToHex2x(aesObj.ProKey(False), False)
						If (cmd2 = "R6") OrElse (cmd2 = "U6") Then dalvobex.PRO_SetAESKeyBuf32(STKCOM_4.dalradex.AESKey32, False)
						aesObj = Nothing
					Case Else
						prokey = DecryptELS2(PRO_AESKey32)
						STKCOM_4.dalradex.AESKey32 = prokey
				End Select
				Results = Send_DalraDex(iDeviceTyp, iDeviceSNr, RFCmd, cmd2, BlockNr, DC_Timeout, RC)
			Else
				Results = Send_DomCom5(iDeviceTyp, iDeviceSNr, cmd2, BlockNr, DC_Timeout, WinSockEnabled, False, RC)
			End If
		ElseIf UseUSB Then
			Results = Send_DomCom5(iDeviceTyp, iDeviceSNr, cmd2, BlockNr, DC_Timeout, False, True, RC)
			If cmd2 = "K2*" AndAlso iDeviceTyp = 36 Then
				Results = -4
			End If
		Else
			' This path sends the one-character SendCmd rather than cmd2, with MAX_TIMEOUT1 as a
			' separate first timeout.
			Results = dalvobex.Send_Command(iDeviceTyp, iDeviceSNr, SendCmd, BlockNr, MAX_TIMEOUT1, DC_Timeout, WaitDataR, SendOnly_cmd, SendCmd_cmd, IsHandheld, WinSockEnabled, StickCom, RC)
		End If
		' LastDCReturnCode keeps the raw code before the retry handling below changes Results.
		LastDCReturnCode = Results
		
		' Results 0 and -4 count as success throughout: the matching case below does nothing, and
		' these two codes stop the HT and MF timers.
		If WriteTrsReq Then
			If StickCom AndAlso ((Results = 0) Or (Results = -4)) Then StopTimerHT(1)
		End If
		If first_cmd AndAlso ((Results = 0) Or (Results = -4)) Then
			StopTimerMF(1)
		End If
		If DO_DEBUGMODE Then
			DisplayDebug("Command: " & cmd2 & " - rc: " & CStr(Results) & " - data: " & AsciiStr(RC), True)
			If (first_cmd Or ErbTrsReq) Then
				DisplayDebug("RecvBuf: " & domcom5e.Get_RecvBufDebug(), True)
			Else
				DisplayDebug("SendBuf: " & dalvobex.Get_SendBufDebug(), True)
				If Start_Ampel Then
					If WinSockEnabled Then
						DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufDebug(), True)
					Else
						DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufXDebug(), True)
					End If
				Else
					DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufDebug(), True)
				End If
			End If
			If Not ((Results = 0) Or (Results = -4)) Then BeepZ()
		End If
		' After a cancel, the call ends with False unless the send succeeded.
		If DC_CancelRequest Then
			If Results <> -4 Then
				If Results <> 0 Then GoTo Exit_Renamed
			End If
		End If
		If Error_OnOff AndAlso cmd2 = "X" Then
			Send_DomComX = True
			GoTo Exit_Renamed
		End If
		If ErbTrsReq AndAlso Results = -5 Then
			If cmd2 = "N8*" Then
				retinfo = "<NODATA>"
				Send_DomComX = True
				GoTo Exit_Renamed
			End If
		End If
		
		
		' Result 2 for Z, Z8 and 1³ becomes -5 after 100 ms while ReqStatusCount is below 3, so it
		' goes through the -5 resend path.
		If Results = 2 Then
			Select Case cmd2
				Case "Z", "Z8", "1³"
					If ReqStatusCount < 3 Then
						pause(100)
						Results = -5
					End If
			End Select
		End If
' Results -999 ends with False and no message. Each other code either resends through DoSendCmd
' under its own counter or sets retinfo. A non-empty retinfo after the Select means failure.
CheckResult: 
		If Results <> -999 Then
			Select Case Results
				' CloseIP closes only the serial port at the end. DBA users see RC appended to the
				' text.
				Case -23
					retinfo = LG(835)
					CloseIP = True
					If UserIsDBA Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & RC
					End If
					
				Case -22
					retinfo = LG(833)
					CloseIP = True
					If UserIsDBA Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & RC
					End If
					
				Case -21
					If WinSockEnabled Then
						retinfo = LG(833)
					Else
						retinfo = LG(836)
					End If
					CloseIP = True
					If UserIsDBA Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & RC
					End If
					
				Case -20
					retinfo = LG(837)
					
				' A three-character RC is inserted into LG(772), and any other RC is returned as
				' it is.
				Case -10
					If Len(RC) = 3 Then
						retinfo = using1S(LG(772), RC)
					Else
						retinfo = RC
					End If
					
				Case -9
					If RFStickCom Then
						retinfo = "STKCom2.STKCom2Dll not initialized.!"
					Else
						retinfo = "domcom.xComm not initialized.!"
					End If
					
				' Handhelds outside the three fixed groups get LG(744) without a resend. Others
				' resend up to three times with a MAX_TIMEOUT1 pause, except G6*, underscore
				' commands, 08/09 over TCP, and WriteTrsReq or Start_Ampel. CommRetry is shared
				' with -7, so both codes together allow three resends.
				Case -8
					If IsHandheld And (Not (AlphaTronicDevice Or SimpleAlphaTronicDevice Or OldAlphaTronicDevice)) Then
						retinfo = LG(744)
					Else
						If first_cmd Then
							Select Case cmd2
								Case "G6*"
									
								Case Else
									CommRetry = CommRetry + 1
									If CommRetry <= 3 Then
										pause(MAX_TIMEOUT1)
										RetryWithWaitDataMsg = True
										GoTo DoSendCmd
									End If
							End Select
						Else
							If (Not er_underline) AndAlso Not (AlphaTronicDevice And WinSockEnabled) AndAlso Not (WriteTrsReq Or Start_Ampel) Then
								CommRetry = CommRetry + 1
								If CommRetry <= 3 Then
									pause(MAX_TIMEOUT1)
									RetryWithWaitDataMsg = True
									GoTo DoSendCmd
								End If
							End If
						End If
						retinfo = LG(745)
					End If
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & RC & ")"
					End If
					
				' Each resend goes out as send-only with SendCmd_cmd set, and RetryWithWaitDataMsg
				' changes the later -2 and -5 texts.
				Case -7
					CommRetry = CommRetry + 1
					If CommRetry <= 3 Then
						SendOnly_cmd = True
						SendCmd_cmd = True
						RetryWithWaitDataMsg = True
						GoTo DoSendCmd
					End If
					retinfo = LG(749)
					
				' Over TCP, "X_" returns RC with False and no message box. Other failures name the
				' address or the COM port.
				Case -6
					If WinSockEnabled Then
						If cmd2 = "X_" Then
							retinfo = RC
							Send_DomComX = False
							GoTo Exit_Renamed
						End If
						retinfo = using2S(LG(746), xIP, xPort)
					Else
						retinfo = using1I(LG(747), xcomm1.CommPort)
					End If
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & RC
					End If
					
				' Result -5 means no answer, and this is its retry logic. At ReqStatusCount 0, the
				' IR stick is re-initialised once and the command resent. For WriteTrsReq at count
				' 1, up to BurstMax bursts are sent 2000 ms apart (1 for R°, else 3). A successful
				' burst sets IR_Connett and resends, going straight to count 3 in debug mode or
				' for N, O° and R°. If every burst fails, the count becomes 3 without a resend.
				Case -5
					If StickCom And ReqStatusCount = 0 Then
						Init_IR_Dongle(DeviceZHKType, IsHandheld, True)
						ReqStatusCount = ReqStatusCount + 1
						GoTo DoSendCmd
					End If
					If WriteTrsReq And StickCom Then
						Select Case ReqStatusCount
							Case 1
								If Not IRDongleReinit Then
									DisplayDebug("Waiting 1000 ms ...", True)
									pause(MAX_WAITDATA)
								End If
								If cmd2 = "R°" Then
									BurstMax = 1
								Else
									BurstMax = 3
								End If
								For BurstNr = 1 To BurstMax
									If Send_IR_Burst(DeviceZHKType) Then
										If DO_DEBUGMODE Then
											ReqStatusCount = 3
										Else
											Select Case cmd2
												Case "N", "O°", "R°"
													ReqStatusCount = 3
											End Select
										End If
										IR_Connett = True
										Exit For
									End If
									If DO_DEBUGMODE Then BeepZ()
									If BurstNr < BurstMax Then
										DisplayDebug("Waiting 2000 ms ...", True)
										pause(2000)
									End If
								Next BurstNr
								If BurstNr <= BurstMax Then
									ReqStatusCount = ReqStatusCount + 1
									GoTo DoSendCmd
								End If
								ReqStatusCount = 3
							Case Is <= 3
								ReqStatusCount = ReqStatusCount + 1
								GoTo DoSendCmd
						End Select
					ElseIf er_underline Then
						If SendCmd = "V" Then GoTo Exit_Renamed
					Else
						' Except for 08/09 over TCP, the command is resent while ReqStatusCount
						' stays at 3 or below, and never for "R". Starting from 0, that gives
						' three resends. first_cmd waits 200 ms and flags E4* for a packet retry,
						' and the others wait MAX_TIMEOUT1.
						If Not (AlphaTronicDevice And WinSockEnabled) Then
							ReqStatusCount = ReqStatusCount + 1
							If (ReqStatusCount <= 3) AndAlso (cmd2 <> "R") Then
								If first_cmd Then
									If cmd2 = "E4*" Then
										domcom5e.NextIsPacketRetry = True
									End If
									pause(200)
									GoTo DoSendCmd
								End If
								pause(MAX_TIMEOUT1)
								GoTo DoSendCmd
							End If
						End If
					End If
					' Except for R and S8, the RF and USB groups blank LastIP, call
					' PRO_SetSharedKey with empty arguments and close USB, so the next call sets
					' up again. Handhelds or the IR stick may prompt: OK resets the counter and
					' restarts at SendCommand with ByPassRF_STD set, so the prompt appears once.
					' Cancel sets DC_CancelRequest and returns False.
					If RetryWithWaitDataMsg Then
						retinfo = LG(748)
					Else
						If WriteTrsReq And StickCom And Not IR_Connett Then
							retinfo = LG(1369)
						Else
							retinfo = LG(749)
						End If
						Select Case cmd2
							Case "R", "S8"
							Case Else
								If first_cmd OrElse ErbTrsReq Then
									LastIP = ""
									PRO_SetSharedKey("", "", "", KeyFileDummy, False, False)
									If ErbTrsReq Then
										CloseUSB()
									End If
								End If
								If (IsHandheld Or StickCom) And Not ByPassRF_STD Then
									' For WriteTrsReq, N, O° and R° never prompt, and the other
									' commands prompt only when no burst connected.
									Select Case cmd2
										Case "N", "O°", "R°"
											Req = Not WriteTrsReq
										Case Else
											If WriteTrsReq Then
												Req = Not (IR_Connett)
											Else
												Req = True
											End If
									End Select
									If Req Then
										MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
										If StickCom Then
											MsgText = MsgText & LG(1179)
										Else
											MsgText = MsgText & LG(750)
										End If
										If MsgBox1(retinfo & vbCrLf & MsgText & Space(IP_CLOSECOUNT), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, LG(760)) = MsgBoxResult.Cancel Then
											DC_CancelRequest = True
											GoTo Exit_Renamed
										End If
										retinfo = ""
										ReqStatusCount = 0
										ByPassRF_STD = True
										GoTo SendCommand
									End If
								End If
						End Select
					End If
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & RC & ")"
					End If
					
				Case -4, 0
					
				' Handhelds get the "no device" prompt at the end. Others resend up to three times
				' as a full request, with both send-only flags off.
				Case -3
					If IsHandheld Then
						Req_NO_DEVICE = True
					Else
						IfcRetry = IfcRetry + 1
						If IfcRetry <= 3 Then
							SendOnly_cmd = False
							SendCmd_cmd = False
							RetryWithWaitDataMsg = True
							GoTo DoSendCmd
						End If
					End If
					retinfo = LG(751)
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & RC & ")"
					End If
					
				' Non-R commands are resent up to three times, and a send-only command is switched
				' to a full request. After that, an RC of "[0]" starts up to three more rounds as
				' send-only with CmdErrCount reset. That allows 1 + 3 + 3 × 4 = 16 sends while RC
				' stays "[0]".
				Case -2
					If IsHandheld Then
						Req_NO_DEVICE = True
					Else
						CmdErrCount = CmdErrCount + 1
						If (CmdErrCount <= 3) AndAlso (cmd2 <> "R") Then
							If Not SendOnly_cmd Then GoTo DoSendCmd
							SendOnly_cmd = False
							SendCmd_cmd = False
							GoTo DoSendCmd
						End If
						
						If (cmd2 <> "R") AndAlso (RC = "[0]") Then
							CmdErrRetry = CmdErrRetry + 1
							If CmdErrRetry <= 3 Then
								SendOnly_cmd = True
								SendCmd_cmd = True
								CmdErrCount = 0
								GoTo DoSendCmd
							End If
						End If
					End If
					If RetryWithWaitDataMsg Then
						retinfo = LG(752)
					Else
						If cmd2 = "R" Then
							retinfo = LG(753)
						Else
							retinfo = LG(754)
						End If
					End If
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & RC & ")"
					End If
					
				Case -1
					retinfo = using1S("INTERNER FEHLER: Kommando: # wurde in 'DOMCOM' nicht gefunden.!", cmd2)
					If (UserIsDBA And DO_DEBUGMODE) Then
						If RC <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & RC & ")"
					End If
					
				' For "H", the code waits 2000 ms and sends "T" through dalvobex, where -4 counts
				' as success. "M" is accepted without data, and first_cmd commands fail with
				' LG(755). Others wait MAX_WAITDATA and resend up to seven times, turning a full
				' request into send-only with SendCmd_cmd first.
				Case 1
					Select Case cmd2
						Case "H"
							pause(2000)
							If dalvobex.Send_Command(CByte("&H" & DeviceZHKType), CInt("&H" & DeviceSNr), "T", 0, MAX_TIMEOUT1, DC_Timeout, WaitDataR, True, True, IsHandheld, WinSockEnabled, StickCom, RC) = -4 Then
								Results = -4
								Req = False
							Else
								Req = True
							End If
							
						Case "M"
							Req = False
						Case Else
							If first_cmd Then
								retinfo = LG(755)
								Req = False
							Else
								Req = True
							End If
					End Select
					If Req Then
						pause(MAX_WAITDATA)
						NoDataRetry = NoDataRetry + 1
						If NoDataRetry <= 7 Then
							If (cmd2 <> "R") And (Not SendOnly_cmd) Then
								SendOnly_cmd = True
								SendCmd_cmd = True
								GoTo DoSendCmd
							Else
								GoTo DoSendCmd
							End If
						End If
						retinfo = LG(755)
					End If
					
				' Several read commands count as success with RC "<NODATA>", and W8 ends with
				' False and no message. "E" on non-handhelds sets Results to 0 but also fills
				' retinfo, so it still takes the message path below.
				Case 2
					If IsHandheld Then
						Select Case cmd2
							Case "I", "J", "S", "U", "Y", "L8"
								Results = 0
								RC = "<NODATA>"
							Case "W8"
								GoTo Exit_Renamed
							Case "IA*"
								Results = 0
								RC = "<NODATA>"
							Case Else
								retinfo = LG(756) & vbCrLf
								retinfo = retinfo & "(" & LG(1261) & ")"
						End Select
					Else
						Select Case cmd2
							Case "3", "S", "U", "Y", "L8", "IA*"
								Results = 0
								RC = "<NODATA>"
							Case "W8"
								GoTo Exit_Renamed
							Case "E"
								Results = 0
								retinfo = LG(757)
							Case "4", "6"
								retinfo = "[" & LG(242) & "]" & vbCrLf & vbCrLf
								retinfo = retinfo & LG(269) & vbCrLf
								retinfo = retinfo & LG(374)
							Case Else
								retinfo = LG(756) & vbCrLf
								retinfo = retinfo & "(" & LG(1261) & ")"
						End Select
					End If
					
				' Code 5 counts as success at once, and code 8 after a MAX_TIMEOUT1 pause.
				Case 5
					Results = 0
					
				Case 8
					pause(MAX_TIMEOUT1)
					Results = 0
					
				' Code 20 shares ReqStatusCount with -5, resending up to three times 100 ms apart.
				Case 20
					ReqStatusCount = ReqStatusCount + 1
					If ReqStatusCount <= 3 Then
						pause(100)
						GoTo DoSendCmd
					End If
					retinfo = "Read/Write access denied.!"
					
				Case Else
					retinfo = "Unknown ReturnCode: " & CStr(Results) & " received from domcom.Send_Command()."
			End Select
		Else
			Send_DomComX = False
			GoTo Exit_Renamed
		End If
		
		' Unless VERSION_CHECK is set, every command except R and S8 shows the device description
		' followed by retinfo. After a "no device" result, OK resends the command as send-only,
		' and any other answer returns False. The function stays False on this path.
		If retinfo <> "" Then
			If CloseIP Then
				If WinSockEnabled = False Then CloseComm(xcomm1)
			End If
			If VERSION_CHECK = False Then
				Select Case cmd2
					Case "R", "S8"
					Case Else
						MsgText = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, NoBlockNr)
						If Req_NO_DEVICE Then
							MsgText = MsgText & LG(750) & Space(IP_CLOSECOUNT)
							If MsgBoxDbg(retinfo & vbCrLf & MsgText, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, LG(760)) <> MsgBoxResult.Ok Then GoTo Exit_Renamed
							Req_NO_DEVICE = False
							retinfo = ""
							SendOnly_cmd = True
							SendCmd_cmd = True
							GoTo DoSendCmd
						End If
						MsgText = MsgText & retinfo
						MsgBoxDbg(MsgText, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LG(760))
				End Select
			End If
		ElseIf SendOnly_cmd AndAlso Not SendCmd_cmd Then
			' A send-only command with no error returns True with an empty retinfo.
			Send_DomComX = True
		ElseIf er_underline Then
			' Underscore commands return RC and succeed only for Results 0. A failure beeps,
			' except for U_.
			retinfo = RC
			If Results <> 0 Then
				Select Case cmd2
					Case "U_"
					Case Else
						BeepZ()
				End Select
			End If
			Send_DomComX = (Results = 0)
		Else
			' WriteTrsReq and Start_Ampel return RC with True for every command except "E", which
			' goes through the per-command handling.
			If WriteTrsReq Or Start_Ampel Then
				Select Case cmd2
					Case "E"
						
					Case Else
						retinfo = RC
						Send_DomComX = True
						GoTo Exit_Renamed
				End Select
			End If
			
			' The RF and USB groups return RC with True.
			If first_cmd OrElse ErbTrsReq Then
				retinfo = RC
				Send_DomComX = True
			Else
				' Most groups below copy RC and jump to Exit_Renamed (False) when Results is not
				' -4, and some jump only when Results is neither -4 nor 0. Reaching the end of the
				' Select returns True. For D, K and P8, a 0 result therefore returns RC with
				' False, while -4 returns True with an empty retinfo. Case Else returns RC with
				' False.
				Select Case cmd2
					Case "&", "%"
						retinfo = RC
						
					Case "B", "C", "Q8", "S8X"
						retinfo = RC
						
					Case "M"
						
						' "M" returns RC only for types 34, 36, 3C, 3E and 3F, and the others get
						' "STATUS 1".
						If (DeviceZHKType = "34") OrElse (DeviceZHKType = "36") OrElse (DeviceZHKType = "3C") OrElse (DeviceZHKType = "3E") OrElse (DeviceZHKType = "3F") Then
							retinfo = RC
						Else
							retinfo = "STATUS 1"
						End If
						
					Case "R"
						' The write groups keep characters 1 to 2 and 9 to 10 of RC, so
						' "AB123456CD" gives "ABCD".
						If WriteCmd Or Error_OnOff Or WriteTrsReq Or Start_Ampel Then
							retinfo = Mid(RC, 1, 2) & Mid(RC, 9, 2)
						Else
							retinfo = RC
						End If
					Case "9", "N", "Q"
						retinfo = RC
						
					Case "E"
						Select Case Len(RC)
								'e [1/2/3/4/5/6 Time] [Time 1]...[Time 36] e Return String: 1/2/3/4/5/6 Time<CR>Time 1<CR>...<CR>Time 36<CR>Switch Mode<CR>Display Off<CR>
							Case 43
								' A 43-character reply starting with a digit 0 to 6 and a space
								' has that digit replaced by wTag(digit). For example, "3 ..."
								' becomes wTag(3) followed by the text from the third character
								' onward.
								Select Case Mid(RC, 1, 2)
									Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
										DayNr = valI(Mid(RC, 1, 1), False)
										retinfo = wTag(DayNr) & " " & Mid(RC, 3)
										
									Case Else
										retinfo = RC
										
								End Select
							Case Else
								retinfo = RC
						End Select
						
					Case "D", "K", "P8"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						' After -4, non-handheld FromGrToTop devices pause MAX_TIMEOUT1 before
						' returning True.
						If FromGrToTop AndAlso Not IsHandheld Then
							pause(MAX_TIMEOUT1)
						End If
						
					Case "F", "G", "H", "D8"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "L", "S1", "S2", "F8", "G8"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "V", "W"
						If Results <> -4 Then
							retinfo = RC
							If Results <> 0 Then GoTo Exit_Renamed
						End If
						
					Case "I", "J"
						If Results <> -4 Then
							retinfo = RC
							If Results <> 0 Then GoTo Exit_Renamed
						Else
							retinfo = RC
							' On -4, devices outside 08/09 return False with RC for any BlockNr
							' other than 0. Block 0 returns "<NODATA>" with True.
							If Not AlphaTronicDevice Then
								If BlockNr <> 0 Then GoTo Exit_Renamed
								retinfo = "<NODATA>"
							End If
						End If
						
					Case "T", "S", "U", "B8", "C8", "O8", "3"
						If Results <> -4 Then
							retinfo = RC
							If Results <> 0 Then GoTo Exit_Renamed
						End If
						
					Case "A8", "E8", "7"
						If Results <> -4 Then
							retinfo = RC
							If Results <> 0 Then GoTo Exit_Renamed
						End If
						
					Case "S8", "0", "1", "2", "4", "5", "6"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
					Case "P8X"
						retinfo = RC
						
					Case "Y", "L8", "V8"
						retinfo = RC
						If Results <> 0 Then GoTo Exit_Renamed
						
					Case "U8", "T8", "Z", "Z8", "M8", "W8"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "J8³", "M8³"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "O8³", "G8³"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "B8³", "C8³", "O³"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					Case "3³", "4³"
						If Results <> -4 Then
							retinfo = RC
							If Results <> 0 Then GoTo Exit_Renamed
						End If
						
					Case "1³"
						If Results <> -4 Then
							retinfo = RC
							GoTo Exit_Renamed
						End If
						
					' These three commands return True for any result, with RC copied only for 0.
					Case "5*", "6*", "8*"
						If Results = 0 Then
							retinfo = RC
						End If
						
					Case Else
						retinfo = RC
						GoTo Exit_Renamed
						
				End Select
				
				Send_DomComX = True
			End If
		End If
		
' Every exit lands here. The caller gets whatever Send_DomComX holds, which is False unless it was
' set.
Exit_Renamed: 
		
	End Function
End Module
