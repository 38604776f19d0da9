' Polls device status and runs device programming. Send_Status_Command acts on a device's
' OnlineStatus. Ordinary devices read their status with the "R" command and count down an offline
' counter on failure. UDP2/Mifare devices keep their stored status and send a reconnect command
' when OfflineStatus is -2. A changed status is stored and written through Set_TuerStat.
' Prog_Devices either programs the first locally flagged device through a fixed chain of steps, or
' dials one modem-flagged device. Check_ProgFailed runs after each programming step and clears
' ProgDeviceX for failed devices, so the later steps for that device are skipped.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Partial Module DEVICE1
	'------------------------------------------------------------
	'-----------------------------------
	Public Sub Send_Status_Command(ByRef xdev As CONFIG.DeviceType)
		Dim tAbsNow, tHztDiff As Integer
		Dim Tuer1, s As String
		Dim evtNr1, evtNr2 As Integer
		
		s = ""
		Tuer1 = ""
		
		' OnlineStatus 0 needs nothing, -1 and 1 are polled, and any other value clears the stored
		' door status of ordinary devices.
		Select Case xdev.OnlineStatus
			
			Case 0 'is ok, noting to do
			Case -1, 1
				' Throttling applies only while no modem programming runs. A device still online
				' with messages pending and a known status is skipped. Ordinary devices are polled
				' at most once per 1000 ticks: last 5000, now 5600 gives 600 and exits; now 6200
				' polls and stores 6200.
				If Not ModemProgIsActive Then
					If xdev.OnlineStatus = -1 Then
						If xdev.CheckForMsg Then
							If xdev.TuerStatus <> "" Then
								Exit Sub
							End If
						End If
						If xdev.IsUdp2Device = False AndAlso Not MIFARE1.IsMifareDevice(xdev.DeviceTyp2.Value) Then
							tAbsNow = xdev.LastStatusTime
							tHztDiff = Get_TickCount
							' If the tick count is below the stored time, the difference test is
							' skipped and the poll goes ahead with a reset stored time.
							If tAbsNow <= tHztDiff Then
								If tHztDiff - tAbsNow < 1000 Then
									Exit Sub
								End If
							End If
							xdev.LastStatusTime = tHztDiff
						End If
					End If
				End If
				' These devices get no "R" request, so Tuer1 comes from the stored status, with
				' "----" as placeholder when empty.
				If xdev.IsUdp2Device = True OrElse MIFARE1.IsMifareDevice(xdev.DeviceTyp2.Value) Then
					If xdev.TuerStatus = "" Then
						xdev.TuerStatus = "----"
					End If
					Tuer1 = xdev.TuerStatus
					' OfflineStatus -2 triggers a reconnect attempt: "D" normally, or "P6*" with
					' the data address reset first for UDP56 devices. Success logs history event
					' 258, requests a version read and sets the device online (-1).
					If xdev.OfflineStatus = -2 Then
						If Prepare_Sommerzeit() Then
							Dim Cmd As String
							Dim Cx, ReqLen As Integer
							Cmd = "D" : Cx = -1 : ReqLen = 0
							If xdev.IsUdp56Device Then
								DOMCOM1.domcom5e.Set_DataAddr(CByte(0), -1)
								Cmd = "P6*" : Cx = -2 : ReqLen = 2
							End If
							If DomCom1.Send_DomCom(xdev, Cmd, Cx, ReqLen, s, False) Then
								Tuer1 = xdev.TuerStatus
								Dim rNam As String
								rNam = LeserNameX(xdev)
								onlineF.AddToText(Using1S(lg(160), rNam), 9, False, False)
								HISTORY.Write_HistoryX(xdev, 258, "null", 0, True, True, "")
								ReadVersionRequired = True
								xdev.OnlineStatus = -1
								xdev.LowHighLevelDone = 0
								If Tuer1 = "----" Then
									Set_TuerStat(xdev.DeviceNr, "'FFFF'", True)
								End If
							End If
						End If
					End If
					' In state 1 the device is kept only when the last return code was 2. The code
					' is reset to 0 so the next pass needs a fresh 2. Otherwise the device is
					' disconnected and pass control stops when UmStatus is positive.
					If xdev.OnlineStatus = 1 Then
						If xdev.LastDCReturnCode = 2 Then
							xdev.LastDCReturnCode = 0
						Else
							SetNoConnection(xdev, True)
							If xdev.UmStatus > 0 Then 'AutoStat
								Stop_PassControl(False)
							End If
							Exit Sub
						End If
					End If
				ElseIf Not DomCom1.Send_DomCom(xdev, "R", -1, 0, Tuer1, False) Then
					' OfflineStatus is reset to 4 after each successful poll. The counter then
					' goes 3, 2, 1 on failures, and the fourth consecutive failure reaches 0 and
					' disconnects the device.
					xdev.OfflineStatus = xdev.OfflineStatus - 1
					If xdev.OfflineStatus > 0 Then
						Exit Sub
					End If
					SetNoConnection(xdev, True)
					If xdev.UmStatus > 0 Then 
						Stop_PassControl(False)
					End If
					Exit Sub
				End If
				If xdev.OnlineStatus = -1 Then
					' RepeatCmdCnt -1 asks for queued failed commands to be replayed. The loop
					' calls Repeat_OnlineCmdFailed until it returns False.
					If xdev.RepeatCmdCnt = -1 Then
						xdev.RepeatCmdCnt = 0
						Do While Repeat_OnlineCmdFailed(xdev)
						Loop 
					End If
				ElseIf xdev.OnlineStatus = 1 Then
					' A successful poll in state 1 returns the device to the normal online state
					' -1.
					xdev.OnlineStatus = -1
				End If
				If xdev.IsUdp2Device = True OrElse MIFARE1.IsMifareDevice(xdev.DeviceTyp2.Value) Then
					xdev.CheckForMsg = False
				Else
					'Cases as last elsIf to start with long offline
					If xdev.OfflineStatus = -2 Then
						Dim rNam As String
						' After an ordinary device comes back from long offline, the reconnect is
						' logged and CheckForMsg gets a type-dependent start value.
						rNam = LeserNameX(xdev)
						onlineF.AddToText(Using1S(lg(160), rNam), 9, False, False)
						HISTORY.Write_HistoryX(xdev, 258, "null", 0, True, True, "")
						ReadVersionRequired = True
						xdev.LowHighLevelDone = 0
						Select Case xdev.DeviceTyp2.Value
							Case "11", "12", "13" 'CSP
								xdev.CheckForMsg = 3
							Case "14", "15", "16", "18", "22" 'SLV, SUC, M2, TILO, RTM
								xdev.CheckForMsg = 2
							Case "32", "34"
								xdev.CheckForMsg = 2
							Case "36", "3C", "3E", "3F", "47", "4B", "4F" 'ISW, SIX, VEX, VEX2, VIX2, WIX, WIX2
								xdev.CheckForMsg = 2
							Case "26", "2E", "2F", "48", "28" 'EDW, TELEDW, PLD(2-4)
								xdev.CheckForMsg = False
							Case "50", "53", "58", "5C", "62", "71"
								xdev.CheckForMsg = False
							Case Else
								xdev.CheckForMsg = False
						End Select
					End If
				End If
				' Restarts the failure countdown used by the "R" branch.
				xdev.OfflineStatus = 4
				If DebugOn Then
					If Not xdev.IsUdp2Device AndAlso Not MIFARE1.IsMifareDevice(xdev.DeviceTyp2.Value) Then
						' Only status changes are logged, tracked through TuerStatDbg.
						If xdev.TuerStatDbg.Value <> Tuer1 Then
							onlineF.AddToText(xdev.DeviceTyp2.Value & "." & xdev.DeviceSNr.Value & " - Status=" & Tuer1, 5, True, False)
							xdev.TuerStatDbg.Value = Tuer1
						End If
					End If
				End If
				' Devices with DeviceTyp1 "17" run their IO action on every successful poll, even
				' when the status is unchanged.
				If xdev.DeviceTyp1.Value = "17" Then
					Execute_IO_Action3(xdev)
				End If
				
				'Status bleibt gleich
				If xdev.TuerStatus = Tuer1 Then
					Exit Sub
				End If
				
				Dim isComp1 As Boolean
				Dim isComp2 As Boolean
				Dim isComp3 As Boolean
				Dim isComp4 As Boolean '32,34,36-3F
				Dim isSlvSts As Boolean
				Dim isTiloSts As Boolean
				Dim isUdpSts As Boolean
				Dim isDoorSts As Boolean
				Dim isParkSts As Boolean
				' The flags classify the device type so the status bytes below are read correctly.
				Select Case xdev.DeviceTyp2.Value
					Case "11" 'CSP
						isComp1 = True
					Case "12", "13" 'CSP
						isComp1 = True : isUdpSts = XXX_KDS_DEVICES
					Case "15" 'SUCCESS0(Doors)
						isComp3 = True : isUdpSts = XXX_KDS_DEVICES 'O=O2=3: V=28/2C
					Case "16" 'SLV - SUCCESS'1
						isSlvSts = True
					Case "17" 'M2 - SUCCESS'1
						isComp2 = True
					Case "18" 'TILO - SUCCESS'1
						isTiloSts = True
					Case "22" 'RTM-TZCONTR
						isParkSts = True
					Case "32" 'LESEST
						isComp4 = True
					Case "34" 'PILM-SENSOR
						isComp4 = True
					Case "36", "3C", "3E", "3F" 'ISW(36-3F)
						isComp4 = True
					Case "47" 'IMC-G
						isParkSts = True
					Case "4B" 'IMC-G
						isParkSts = True
					Case "4F" 'IMC-G
						isParkSts = True
					Case "48", "28" 'SHT-READER(TT-Reader)
						isDoorSts = True
					Case "50", "53", "58" 'SHT-READER(TT-Reader)
						isDoorSts = True
					Case "5C" 'SHT-READER(TT-Reader)
						isDoorSts = True
					Case "26", "2E", "2F" 'EDW(26-2F)
						isDoorSts = True
					Case "62" 'V6F-READER
						isDoorSts = True
					Case "71" '[CMT-READER]
						isDoorSts = True
				End Select
				Dim tbeg As Integer
				' Characters 3-4 are a hex byte. With bit 7 set, the new status is not stored;
				' only CheckForMsg is updated. For compact CSP, "00A0" gives &HA0 with only &H20
				' of &H60 set, so CheckForMsg is ORed with 1. Both bits clear or both set give 3.
				tbeg = valHexStrI(Mid(Tuer1, 3, 2))
				If (tbeg And &H80) > 0 Then
					If isComp1 Then 'compact CSP
						If (tbeg And &H60) = 0 Or ((tbeg And &H60) = &H60) Then
							xdev.CheckForMsg = 3
						ElseIf (tbeg And &H20) > 0 Then
							xdev.CheckForMsg = xdev.CheckForMsg Or 1
						ElseIf (tbeg And &H40) > 0 Then
							xdev.CheckForMsg = xdev.CheckForMsg Or 2
						End If
					ElseIf isComp3 Or isComp4 Or isParkSts Then 'SUC_SC/32-3F/22/47/4B/4F
						xdev.CheckForMsg = 2
					ElseIf isSlvSts Then 'SLV
						xdev.CheckForMsg = 2
					ElseIf isTiloSts Then 'TILO
						HISTORY.Get_Events(2, xdev, "V", evtNr1, evtNr2)
						xdev.CheckForMsg = 2
					ElseIf isDoorSts Then 'EDW(26-2F)/SHT/V6F/CMT
						xdev.CheckForMsg = 0
					End If
					If xdev.TuerStatus = "" Then
						xdev.TuerStatus = "----"
					End If
					Exit Sub
				End If
				' New and old first bytes drive the IO action. If the old status is empty or not
				' hex (for example "----"), only the new value goes to Execute_IO_Action2.
				If isComp2 Or isUdpSts Then
					Dim newStat As Integer
					newStat = valHexStrI(Mid(Tuer1, 1, 2))
					If xdev.TuerStatus <> "" AndAlso IsNumeric("&H" & xdev.TuerStatus) Then
						Dim oldStat As Integer
						oldStat = valHexStrI(Mid(xdev.TuerStatus, 1, 2))
						Execute_IO_Action(xdev, newStat, oldStat)
					Else
						Execute_IO_Action2(xdev, newStat)
					End If
				End If
				' The in-memory status is updated before the database write, so the next poll sees
				' it as unchanged.
				xdev.TuerStatus = Tuer1
				Set_TuerStat(xdev.DeviceNr, AddHk(Tuer1), True)
				Exit Sub
			Case Else
				If xdev.IsUdp2Device = False AndAlso Not MIFARE1.IsMifareDevice(xdev.DeviceTyp2.Value) Then
					If xdev.TuerStatus <> "" Then
						' The cleared status is written as an empty quoted value and kept empty in
						' memory.
						Set_TuerStat(xdev.DeviceNr, "''", True)
						xdev.TuerStatus = ""
					End If
				End If
		End Select
	End Sub
	
	''' <summary>
	''' Runs only during local programming. For each device flagged for programming with a failure,
	''' old failed-command entries are replaced by one "PR" entry. Both flags are then cleared,
	''' which makes Prog_Devices skip that device's remaining steps.
	''' </summary>
	Private Sub Check_ProgFailed()
		Dim Idxx As Integer
		If LocalProgIsActive Then
			For Idxx = 1 To ActiveDevices
				If ProgDeviceX(Idxx) Then
					If ProgFailed(Idxx) Then
						DOMCOM1.Delete_OnlineCmdFailed_Device(xDevice(Idxx).DeviceNr)
						DOMCOM1.Insert_OnlineCmdFailed(Idxx, "PR", xDevice(Idxx).DeviceNr, 0, "")
						ProgFailed(Idxx) = False
						ProgDeviceX(Idxx) = False
					End If
				End If
			Next 
		End If
		
	End Sub
	
	Private Sub Display_ProgStart(ByVal dIdx As Integer)
		Dim rNam, Meld As String
		rNam = LeserNameX(xDevice(dIdx))
		Meld = Using1S(lg(316), rNam) & "..."
		onlineF.AddToText(Meld, 3, False, False)
	End Sub
	
	Private Sub Display_ProgOk(ByVal dIdx As Integer)
		Dim rNam, Meld As String
		rNam = LeserNameX(xDevice(dIdx))
		Meld = Using1S(lg(317), rNam)
		onlineF.AddToText(Meld, 2, False, False)
	End Sub
	
	'--------------------------------
	Public Sub Prog_Devices()
		' Keeps the TagesSekNow of the last dial across calls. A dial within 8 seconds of the
		' previous one is made as a fast dial.
		Static df As Integer
		
		Dim Idx0 As Integer
		Dim Idxx, ActX As Integer
		Dim mDailup, somProg As Boolean
		
		ProgIsActive = True
		ShutDownRF = False
		If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then Stop_PassControl(False)
		
		' Only the first device with ProgGeraetDX is programmed per call. Others stay flagged, and
		' ProgDeviceWaiting = 2 requests another run.
		For Idxx = 1 To ActiveDevices
			If ProgGeraetDX(Idxx) Then
				Idx0 = Idxx
				mDailup = True
				Exit For
			End If
		Next 
		If mDailup Then
			ReDim ProgDeviceX(ActiveDevices)
			ProgDeviceX(Idx0) = True
			ProgGeraetDX(Idx0) = False
			LocalProgIsActive = True
			ReDim ProgFailed(ActiveDevices)
			Call Display_ProgStart(Idx0)
			
			' The summer-time step runs first. If it fails, somProg skips every other step and the
			' LoHi reset at the end.
			Prog_Sommerzeit(-1)
			Call Check_ProgFailed()
			If Not ProgDeviceX(Idx0) Then
				somProg = True
			End If
			If Not somProg Then
				Prog_Feiertage(-1)
				Call Check_ProgFailed()
				If ProgDeviceX(Idx0) Then
					Prog_Ferien(-1)
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					If Get_Zeitzonen_XX() Then 'Valid_ZZ
						' Only time zones 1 to 31 marked in ZzoneDa are sent.
						For Idxx = 1 To 31
							If ZzoneDa(Idxx) Then
								Prog_Zeitzone(-1, CStr(Idxx))
								Call Check_ProgFailed()
							End If
						Next 
					End If
				End If
				If ProgDeviceX(Idx0) Then
					Prog_SPS_Config(-1, False)
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					Prog_tTyp2_Config(-1)
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					Call Delete_Stamm_All(-1)
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					' The validity checks run before Insert_Stamm_All, after the device's master
					' records were deleted.
					Call Check_StammGueltigVon()
					Call Check_StammGueltigBis()
					Call Check_StammGueltigX()
					Call Check_StammTempRechteBis()
					Call Check_StammTempRechteVon()
					Call Insert_Stamm_All(-1)
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					If PRO_TRSMODE_INDIZIERT Then
						PRO_IndexProg(Idx0)
					ElseIf PRO_TRSMODE_INTELLIGENT Then 'Intelligentes Protokoll
						PRO_BlacklistProg(Idx0)
					End If
					Call Check_ProgFailed()
				End If
				If ProgDeviceX(Idx0) Then
					PRO_ShutDownRF(Idx0)
					Call Display_ProgOk(Idx0)
				End If
			End If
			' Local state is released. The device flags survive only if another local or modem
			' device still waits.
			LocalProgIsActive = False
			Erase ProgFailed
			mDailup = False
			For Idxx = 1 To ActiveDevices
				If ProgGeraetDX(Idxx) Or ProgModemDX(Idxx) Then
					mDailup = True
					Exit For
				End If
			Next 
			If mDailup Then
				ProgDeviceWaiting = 2
			Else
				Erase ProgGeraetDX
				Erase ProgModemDX
			End If
			
			Erase ProgDeviceX
		Else
			' Only one modem device is dialed per call. Finding a second one sets
			' ProgDeviceWaiting to 2 and stops, and CancelProgram also ends the loop.
			ActX = 0
			For Idxx = 1 To ActiveDevices
				If ProgModemDX(Idxx) Then
					incrI(ActX, 1)
					If ActX > 1 Then
						ProgDeviceWaiting = 2
						Exit For
					End If
					Dim isFastDial As Boolean
					isFastDial = TagesSekDiff(df) < 8
					Call DomCom1.DialAndProg(xDevice(Idxx).DeviceNr, isFastDial)
					ProgModemDX(Idxx) = False
					df = TagesSekNow
					If CancelProgram Then Exit For
				End If
			Next 
			' Flags are erased only when nothing is marked waiting.
			If ProgDeviceWaiting = 0 Then
				Erase ProgGeraetDX
				Erase ProgModemDX
			End If
		End If
		' LowHighLevelDone is reset and the LoHi check value recomputed for every device. The
		' second argument is True only for device 1.
		If Not somProg Then
			CheckMsgDone = False
			For Idxx = 1 To ActiveDevices
				If xDevice(Idxx).LowHighLevelDone Then
					xDevice(Idxx).LowHighLevelDone = 0
				End If
				Call Set_LoHi_CheckValue(xDevice(Idxx), (Idxx = 1))
			Next 
		End If
		ProgIsActive = False
	End Sub
	
	'---------------------------------------------------------
	Public Sub Journalize_Ok_Device(ByRef xdev As CONFIG.DeviceType)
		' Writes journal entry "O" for the reader table. The text is the reader name with lg(147),
		' plus the operator name in lowercase inside angle brackets.
		Dim bTx, bTx1 As String
		bTx = LeserName50(xdev.DeviceNr, xdev.DeviceTyp1.Value, xdev.LeserNr, xdev.DeviceDesc) & " : " & lg(147)
		bTx1 = "<" & LCase(bediener) & ">"
		Write_Journal("O", TBL_LESER, bTx, bTx1, xdev.DeviceMndt, True)
	End Sub
	
End Module
