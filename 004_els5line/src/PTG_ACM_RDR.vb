' Switches pass control on and off for card readers, and while it runs, tells readers to lock or
' free a card after it was used. Init_PassControl reads the line's status bits from the database
' and builds xxxFoLeser, a per-reader map of follow-up readers, while setting bits in each
' device's UmStatus. Check_PassControl is polled and activates the mode once enough mapped readers
' are online; Handle_UmCmd reacts to status changes in the database; Stop_PassControl shuts the
' mode down. MakeAcmUMMELD and MakePtgUMMELD read AcmUmCard/PtgUmCard, which the caller fills
' beforehand, and send commands along the follow-up map after placing the card data in the shared
' domcom eprom buffer.
Option Strict Off
Option Explicit On

Module PTG_ACM_RDR
	'===============================================================================
	' Modul PTG_ACM_RDR
	' - Funktionen zur Ansteuerung von PTG- und ACM-Lesern
	'===============================================================================
	
	Private umgemeldet(254) As Boolean
	''' <summary>
	''' Per-run flags indexed by device index. umgemeldet marks readers already sent a command in
	''' the current MakeXxxUMMELD run, so no reader gets two commands; umsperren marks readers still
	''' to be locked. Both are cleared at the start of each run, and the loops stay within 1..254 to
	''' match their bounds.
	''' </summary>
	Private umsperren(254) As Boolean
	
	''' <summary>
	''' DoPassControl mirrors bit 1 of the database status. UmAkFailedMsg lets the reader-failure
	''' text lg(186) be written once; it is then cleared until Get_UmStatus re-arms it.
	''' </summary>
	Private DoPassControl As Boolean
	Private UmAkFailedMsg As Boolean
	
	''' <summary>
	''' dh counts Check_PassControl calls that passed all checks; activation happens only on every
	''' second such call, and dh is reset to 0 at that point.
	''' </summary>
	Dim dh As Integer
	
	Public Const MAX_DENIED_PER_MINUTE As Integer = 20
	Public Const MAX_DENIED_PER_10_SEC_ALL As Integer = 1
	
	''' <summary>
	''' The denied counters are reset here whenever pass control is switched on or off.
	''' </summary>
	Public PassDeniedSekX As Integer
	Public PassDeniedSekAll As Integer
	Public PassDeniedCntX As Integer
	Public PassDeniedCntAll As Integer
	
	Public PassControlMode2 As Boolean
	
	''' <summary>
	''' PassControlActive is True while the mode runs. Counter60_UM, set by Stop_PassControl, lets
	''' the next Check_PassControl continue even when PassControlOk is False. PassControlOk records
	''' whether the last check or shutdown succeeded.
	''' </summary>
	Public PassControlActive As Boolean
	Public Counter60_UM As Boolean
	Public PassControlOk As Boolean
	
	''' <summary>
	''' Card waiting for a lock/free command; it must be filled before MakePtgUMMELD or
	''' MakeAcmUMMELD is called.
	''' </summary>
	Public PtgUmCard As PtgUmCardType
	Public AcmUmCard As AcmUmCardType
	
	Public PTG_CUSTOM_DATA As String
	
	Public LastPtgTrsNr As Integer
	Public LastAcmTrsTypSNr As String
	
	''' <summary>
	''' xxxFoLeser(d).FoLeser(r) = 1 means reader r is a follow-up of reader d. Init_PassControl
	''' sizes the outer array. xxxUmStatus is the last status word read, and Handle_UmCmd compares
	''' its bit 1 with a fresh read.
	''' </summary>
	Private xxxFoLeser() As FoLeserType
	Private xxxUmStatus As Integer
	
	
	''' <summary>
	''' The VBFixedArray attribute alone allocates nothing, so Initialize must run before FoLeser is
	''' indexed.
	''' </summary>
	Structure FoLeserType
		<VBFixedArray(254)> Dim FoLeser() As Byte
		
		Public Sub Initialize()
			ReDim FoLeser(254)
		End Sub
	End Structure
	
	''' <summary>
	''' TrspTyp2 and TrspSNr8 together form the 10-character identifier sent to most ACM readers.
	''' TrspIdx4 is sent to index-based readers instead, and StammNr = 0 suppresses that send.
	''' Initialize fills the fixed strings with blanks.
	''' </summary>
	Structure AcmUmCardType
		<VBFixedString(2)> Dim TrspTyp2 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
		<VBFixedString(8)> Dim TrspSNr8 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
		<VBFixedString(4)> Dim TrspIdx4 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
		Dim StammNr As Integer
		Dim DeviceIndex As Integer
		Dim SetCardFree As Boolean
		Public Sub Initialize()
			TrspTyp2 = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(2, " ")
			TrspSNr8 = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(8, " ")
			TrspIdx4 = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(4, " ")
		End Sub
	End Structure
	
	Structure PtgUmCardType
		Dim CardNumber As Integer
		Dim DeviceIndex As Integer
		Dim SetCardFree As Boolean
	End Structure
	
	''' <summary>
	''' Must run before AcmUmCard is used, because its fixed-length strings exist only after
	''' Initialize.
	''' </summary>
	Sub PTG_ACM_RDR_Initialize()
		PtgUmCard = New PtgUmCardType
		AcmUmCard = New AcmUmCardType
		AcmUmCard.Initialize()
	End Sub
	
	''' <summary>
	''' Builds the 12-character PTG payload. It swaps the last two character pairs of the six
	''' characters from hex0, then writes each character's code as two hex digits. If hex0 yields
	''' "123456", tmp2 is "125634" and the result is "313235363334", because "1" has code 49 = hex
	''' 31.
	''' </summary>
	Private Function CardLongToHex12(ByVal cardL As Integer) As String
		Dim tmp As String
		Dim tmp2 As String
		tmp = hex0(cardL, 6)
		tmp2 = Mid(tmp, 1, 2) & Mid(tmp, 5, 2) & Mid(tmp, 3, 2)
		tmp = hex0(Asc(Mid(tmp2, 1, 1)), 2)
		tmp = tmp & hex0(Asc(Mid(tmp2, 2, 1)), 2)
		tmp = tmp & hex0(Asc(Mid(tmp2, 3, 1)), 2)
		tmp = tmp & hex0(Asc(Mid(tmp2, 4, 1)), 2)
		tmp = tmp & hex0(Asc(Mid(tmp2, 5, 1)), 2)
		tmp = tmp & hex0(Asc(Mid(tmp2, 6, 1)), 2)
		
		CardLongToHex12 = tmp
		
	End Function
	
	''' <summary>
	''' A reader counts as online only when OnlineStatus is negative. Otherwise the function returns
	''' False and, unless DisplayErrMsg is False, logs the reader name with text lg(89).
	''' </summary>
	Private Function LeserIsOnline(ByVal i As Integer, Optional ByVal DisplayErrMsg As Boolean = True) As Boolean
		Dim Leser As String
		
		If xDevice(i).OnlineStatus < 0 Then
			LeserIsOnline = True
		ElseIf DisplayErrMsg Then
			Leser = LeserNameX(xDevice(i))
			onlineF.AddToText(Chr(9) & using1S(lg(89), Leser), 12, False, False)
		End If
	End Function
	
	''' <summary>
	''' Reads column LX_I1 of the current line (xLineNr) from quadalin.Lines; DbError reports a
	''' failed query.
	''' </summary>
	Private Sub Get_UmStatX(ByRef umStat As Integer, ByRef DbError As Boolean)
		Dim stm As String
		Dim where As String
		Dim col As String
		
		stm = "quadalin.Lines"
		col = "LX_I1"
		where = "where LineNr=" & xLineNr
		umStat = Get_Result(stm, col, where, DbError)
	End Sub
	
	''' <summary>
	''' Bit 1 turns pass control on and bit 2 selects mode 2, so status 3 sets both. PassControlOk
	''' and UmAkFailedMsg start equal to DoPassControl. On a database error the function returns
	''' False and changes no flag.
	''' </summary>
	Private Function Get_UmStatus() As Boolean
		Dim DbError As Boolean
		Dim umStat As Integer
		Get_UmStatX(umStat, DbError)
		If Not DbError Then
			DoPassControl = (umStat And 1) = 1 ' Passkontrolle = 1
			PassControlMode2 = (umStat And 2) = 2 ' Modus 2 aktiv
			PassControlOk = DoPassControl
			UmAkFailedMsg = DoPassControl
			xxxUmStatus = umStat
			Get_UmStatus = True
		End If
	End Function
	
	''' <summary>
	''' Compares bit 1 of the stored status with a fresh read. A change from on to off stops pass
	''' control with a message. A change from off to on logs lg(185) and runs Init_PassControl,
	''' which updates xxxUmStatus through Get_UmStatus when it reads the status. In all other cases
	''' only a change of bit 2 is reported and applied. A failed initialization also sets DbError.
	''' </summary>
	Sub Handle_UmCmd(ByRef DbError As Boolean)
		Dim umStat As Integer
		Dim DetectNewPassControl As Boolean
		Dim DetectNewPassControlOff As Boolean
		Dim DetectNewPassControlMode As Boolean
		Dim DetectOldPassControlMode As Boolean
		Dim msg As String
		
		DetectOldPassControlMode = ((xxxUmStatus And 1) = 1)
		Get_UmStatX(umStat, DbError)
		If Not DbError Then
			DetectNewPassControl = (umStat And 1) = 1 ' Passkontrolle = 1
			DetectNewPassControlOff = Not DetectNewPassControl
			DetectNewPassControlMode = (umStat And 2) = 2 ' Modus 2 aktiv
			If (DetectOldPassControlMode And DetectNewPassControlOff) Then ' nun keine UMASC/PTG mehr
				Stop_PassControl(True)
				DoPassControl = False
				xxxUmStatus = umStat
				Exit Sub
			End If
			If (DetectNewPassControl And (Not DetectOldPassControlMode)) Then ' nun UMASC aktivieren
				onlineF.AddToText(lg(185), 3, False, False)
				If Not Init_PassControl Then
					DbError = True
					Exit Sub
				End If
			Else
				' A mode change is applied even while bit 1 is off; in that case lg(189) is
				' combined into the message with Format2.
				If DetectNewPassControlMode <> PassControlMode2 Then ' Mode umschalten
					If DetectNewPassControl Then
						If DetectNewPassControlMode Then
							msg = lg(183) '# "PassControl auf Modus 2 (online, dauerhaft) umgestellt"
						Else
							msg = lg(184) '# "PassControl auf Modus 1 (aussteuerung) umgestellt"
						End If
					Else
						If DetectNewPassControlMode Then
							msg = Format2(lg(183), lg(189)) '# "PassControl auf Modus 2 (online, dauerhaft) umgestellt ... PassControl wieder ausgeschaltet"
						Else
							msg = Format2(lg(184), lg(189)) '# "PassControl auf Modus 1 (aussteuerung) umgestellt ... PassControl wieder ausgeschaltet"
						End If
					End If
					onlineF.AddToText(msg, 2, False, False)
					PassControlMode2 = DetectNewPassControlMode
				End If
				xxxUmStatus = umStat
			End If
		End If
	End Sub
	
	''' <summary>
	''' Sends the ACM "X8" command for AcmUmCard. The reader where the card was seen gets mode 0 to
	''' free the card or mode 1 to lock it. When locking, each follow-up of that reader gets mode 0,
	''' then every reader marked in umsperren gets mode 1, with at most one command per reader. An
	''' offline reader or a failed send stops pass control.
	''' </summary>
	Sub MakeAcmUMMELD()
		Dim tk1 As String
		Dim TrspTypSNr As String
		Dim SendCmd As Boolean
		Dim di As Integer
		Dim sts As CHAR_
		Dim msg As String = ""
		Dim dIdx As Integer
		Dim idx As Integer
		Dim i As Integer
		Dim mode As Integer
		
		Array.Clear(umgemeldet, 0, umgemeldet.Length)
		Array.Clear(umsperren, 0, umsperren.Length)
		
		TrspTypSNr = AcmUmCard.TrspTyp2.Value & AcmUmCard.TrspSNr8.Value
		
'---------------------------- AcmUmCard.SetCardFree --------------------------------------------------------
		If AcmUmCard.SetCardFree = True Then
			mode = 0
		Else
			mode = 1
		End If
		
		dIdx = AcmUmCard.DeviceIndex
		' If the card's own reader is offline, control goes straight to SendError.
		If LeserIsOnline(dIdx, True) Then
			SendCmd = True
			tk1 = "X8"
			
			' "3C" readers, and "36" readers when PRO_TRSMODE_INDIZIERT is set, receive the
			' 4-character index at eprom address 2. With StammNr = 0 nothing is sent and the run
			' ends without an error.
			If xDevice(dIdx).DeviceTyp1.Value = "3C" Then ' cardscan-spezifisch
				If AcmUmCard.StammNr = 0 Then
					SendCmd = False
				Else
					domcom.Set_EpromHexBuf(AcmUmCard.TrspIdx4.Value)
					domcom.Set_EpromAddr(2, -1)
				End If
			ElseIf PRO_TRSMODE_INDIZIERT = True And xDevice(dIdx).DeviceTyp1.Value = "36" Then 'an=36

				If AcmUmCard.StammNr = 0 Then
					SendCmd = False
				Else
					domcom.Set_EpromHexBuf(AcmUmCard.TrspIdx4.Value)
					domcom.Set_EpromAddr(2, -1)
				End If
				
			Else
				' Any other reader gets the 10-character type and serial number at eprom address
				' 5.
				domcom.Set_EpromHexBuf(TrspTypSNr)
				domcom.Set_EpromAddr(5, -1) '5=Ausweis
			End If
			
			' The buffer and address set above are reused for every follow-up send below, so all
			' readers receive the same card data.
			If SendCmd Then
				SetDCThreadsSendDataAll()
				' SetDCThreadSendStruc hands the command to a DC thread, and RunDCThreads runs it
				' below. Only when it returns False is the command sent directly. A failed direct
				' send marks the reader as disconnected.
				If Not SetDCThreadSendStruc(dIdx, tk1, mode, False) Then
					If Not Send_DomCom(xDevice(dIdx), tk1, mode, 2, msg, True) Then
						Call SetNoConnection(xDevice(dIdx), False)
						GoTo SendError
					End If
				End If
				umgemeldet(dIdx) = True
				
				If AcmUmCard.SetCardFree = False Then
					
					mode = 0
					' Worked case: reader 1 has follow-up 2, and reader 2 has follow-up 3. Locking
					' at 1 sends mode 1 to reader 1 and mode 0 to reader 2, and marks reader 3,
					' which the locking loop below then sends mode 1.
					For di = 1 To MinI(ActiveDevices, 254)
						If xxxFoLeser(dIdx).FoLeser(di) = 1 Then
							For i = 1 To MinI(ActiveDevices, 254)
								If xxxFoLeser(di).FoLeser(i) = 1 Then
									umsperren(i) = True 'Leser Benutzer
								End If
							Next i
							If umgemeldet(di) = False Then
								
								If Not LeserIsOnline(di, True) Then GoTo SendError
								If Not SetDCThreadSendStruc(di, tk1, mode, False) Then
									If Not Send_DomCom(xDevice(di), tk1, mode, 2, msg, True) Then
										Call SetNoConnection(xDevice(di), False)
										GoTo SendError
									End If
								End If
								umgemeldet(di) = True
							End If
						End If
					Next di
					
					' Leser wieder sperren
					For di = 1 To MinI(ActiveDevices, 254)
						' Readers that list the card's reader as a follow-up are marked for
						' locking, together with all their own follow-ups. Readers already
						' contacted in this run are skipped.
						If xDevice(di).UmStatus > 0 Then
							If Not umgemeldet(di) Then
								For i = 1 To MinI(ActiveDevices, 254)
									If xxxFoLeser(di).FoLeser(i) = 1 Then
										If i = dIdx Then
											umsperren(di) = True
											For idx = 1 To MinI(ActiveDevices, 254)
												If xxxFoLeser(di).FoLeser(idx) = 1 Then
													umsperren(idx) = True
												End If
											Next idx
										End If
									End If
								Next i
							End If
						End If
					Next di
					' Leser wieder sperren Ende
					
					mode = 1
					' Mode 1 goes only to readers not yet contacted, so a reader freed above is
					' never locked again in the same run.
					For di = 1 To MinI(ActiveDevices, 254)
						If umsperren(di) = True And umgemeldet(di) = False Then
							If Not LeserIsOnline(di, True) Then GoTo SendError
							If Not SetDCThreadSendStruc(di, tk1, mode, False) Then
								If Not Send_DomCom(xDevice(di), tk1, mode, 2, msg, True) Then
									Call SetNoConnection(xDevice(di), False)
									GoTo SendError
								End If
							End If
							umgemeldet(di) = True
						End If
					Next di
				End If
				
				' A failed thread run counts as an error only when DCThreadsAvailable reports
				' available threads; otherwise it is ignored.
				If RunDCThreads(True, dIdx, False) = False Then
					If DCThreadsAvailable(False) Then
						GoTo SendError
					End If
				End If
			End If
		Else
' Reached from the offline check and from every failed send through GoTo. Stop_PassControl(False)
' writes a message only if pass control was active.
SendError: 
			Call Stop_PassControl(False)
			Exit Sub
		End If
	End Sub
	
	''' <summary>
	''' PTG variant: the card number goes as 12 hex characters at eprom address 6 with command "9";
	''' mode 117 frees the card and 112 locks it. It follows the same pattern as the ACM version but
	''' has no relock pass and always sends directly, without DC threads.
	''' </summary>
	Sub MakePtgUMMELD()
		Dim tk1 As String
		Dim CardHex12 As String
		Dim di As Integer
		Dim sts As CHAR_
		Dim msg As String = ""
		Dim dIdx As Integer
		Dim idx As Integer
		Dim i As Integer
		Dim mode As Byte
		
		Array.Clear(umgemeldet, 0, umgemeldet.Length)
		Array.Clear(umsperren, 0, umsperren.Length)
		
		CardHex12 = CardLongToHex12(PtgUmCard.CardNumber)
		
		'---------------------------- PtgUmCard.SetCardFree --------------------------------------------------------
		If PtgUmCard.SetCardFree = True Then
			mode = 117
		Else
			mode = 112
		End If
		dIdx = PtgUmCard.DeviceIndex
		' i carries the mode to Send_DomCom, so it is reassigned together with mode before each
		' loop.
		i = mode '' 112, 117
		tk1 = "9" '"7"=>"9"
		domcom.Set_EpromHexBuf(CardHex12)
		domcom.Set_EpromAddr(6, -1)
		
		If LeserIsOnline(dIdx, True) Then
			If Not Send_DomCom(xDevice(dIdx), tk1, i, 2, msg, True) Then
				Call SetNoConnection(xDevice(dIdx), False)
				GoTo SendError
			End If
			umgemeldet(dIdx) = True
			
			If PtgUmCard.SetCardFree = False Then
				' Follow-up readers are freed with 117, and their own follow-ups are collected for
				' locking with 112 in the next loop.
				mode = 117
				i = mode
				For di = 1 To MinI(ActiveDevices, 254)
					If xxxFoLeser(dIdx).FoLeser(di) = 1 Then
						For idx = 1 To MinI(ActiveDevices, 254)
							If xxxFoLeser(di).FoLeser(idx) = 1 Then
								umsperren(idx) = True
							End If
						Next idx
						If umgemeldet(di) = False Then
							
							If Not LeserIsOnline(di, True) Then GoTo SendError
							If Not Send_DomCom(xDevice(di), tk1, i, 2, msg, True) Then
								Call SetNoConnection(xDevice(di), False)
								GoTo SendError
							End If
							umgemeldet(di) = True
						End If
					End If
				Next di
				
				mode = 112
				i = mode
				For di = 1 To MinI(ActiveDevices, 254)
					If umsperren(di) = True And umgemeldet(di) = False Then
						
						If Not LeserIsOnline(di, True) Then GoTo SendError
						If Not Send_DomCom(xDevice(di), tk1, i, 2, msg, True) Then
							Call SetNoConnection(xDevice(di), False)
							GoTo SendError
						End If
						umgemeldet(di) = True
					End If
				Next di
			End If
		Else
SendError: 
			Call Stop_PassControl(False)
			Exit Sub
		End If
	End Sub
	
	''' <summary>
	''' Always clears the PSrv flag first. If the mode is active, ACM lines ("32") send X8 mode 2 to
	''' all readers and set the PSrv flag again if that fails; PTG lines send command 75 instead.
	''' The mode, the counters and status bar item 9 are then reset. If the mode is inactive and
	''' DoInfoMsg is False, it returns without a message.
	''' </summary>
	Sub Stop_PassControl(ByVal DoInfoMsg As Boolean)
		Dim ppi As Integer
		
		Call SetPSrvUmmeld(False)
		If PassControlActive Then
			' Lets the next Check_PassControl try to switch on again even if this shutdown leaves
			' PassControlOk False.
			Counter60_UM = True
			onlineF.AddToText(lg(188) & "...", 3, False, False) '# "Passkontrolle wird ausgeschaltet!"
			If TYP_UM_RDR1 = "32" Then
				PassControlOk = Send_AcmUMcmd_All
				If PassControlOk = False Then Call SetPSrvUmmeld(True)
			Else
				PassControlOk = Send_PtgUMcmd_All(75)
			End If
			PassControlActive = False
			onlineF.stb2.Items(9).Visible = False
			PassDeniedCntX = 0
			PassDeniedCntAll = 0
		ElseIf DoInfoMsg = False Then
			Exit Sub
		End If
		onlineF.AddToText(lg(189), 1, False, False) '# "Passkontrolle ist nun ausgeschaltet."
	End Sub
	
	''' <summary>
	''' Polled check that waits 60 seconds after PServStartSek. It acts only while pass control is
	''' configured and not yet active. Every UM reader with UmStatus not 0 must be online (-1), and
	''' at least two readers must have follow-ups (bit 1). ACM lines then only set the PSrv flag.
	''' PTG lines send 127 and then 74 to every PTG reader.
	''' </summary>
	Sub Check_PassControl()
		Dim xdev As DeviceType
		Dim Leser As String
		Dim UmOnlineCount As Integer
		Dim i As Integer
		Dim SendUmmeld As Boolean
		
		If PServStartSek > 0 Then
			If TagesSekDiff(PServStartSek) < 60 Then Exit Sub
		End If
		PServStartSek = 0
		SendUmmeld = Counter60_UM
		Counter60_UM = False
		If DoPassControl = False Then Exit Sub
		If PassControlActive Then Exit Sub
		' Stops only when the previous check failed and no Stop_PassControl has set Counter60_UM
		' since.
		If PassControlOk = False Then If SendUmmeld = False Then Exit Sub
		PassControlOk = True
		
		For i = 1 To ActiveDevices
			xdev = xDevice(i)
			Select Case xdev.DeviceTyp2.Value
				Case TYP_UM_RDR1, TYP_UM_RDR2, TYP_UM_RDR3, TYP_UM_RDR4 ' Pruefung nur fuer Ak-Leser
					If xdev.UmStatus <> 0 Then
						If Not xdev.OnlineStatus = -1 Then
							' With UmAkFailedMsg already cleared, the check fails silently at the
							' first offline reader. Otherwise lg(186) is written once, followed by
							' the name of each offline reader.
							If Not UmAkFailedMsg Then
								PassControlOk = False
								Exit Sub
							End If
							If PassControlOk Then
								onlineF.AddToText(lg(186), 4, False, False)
								PassControlOk = False
							End If
							Leser = LeserNameX(xDevice(i))
							onlineF.AddToText(Chr(9) & using1S(lg(89), Leser), 12, False, False)
						End If
						If (xdev.UmStatus And 1) = 1 Then UmOnlineCount = UmOnlineCount + 1
					End If
				Case Else
			End Select
		Next i
		
		If PassControlOk Then
			' With only one reader that has follow-ups, activation is refused; lg(186) is written
			' only if the message is still armed.
			If UmOnlineCount < 2 Then
				If UmAkFailedMsg Then
					onlineF.AddToText(lg(186), 4, False, False)
					UmAkFailedMsg = False
				End If
				PassControlOk = False
				Exit Sub
			End If
			
			' dh advances only on calls that reach this point, so two passing calls are needed,
			' not necessarily consecutive ones.
			dh = dh + 1
			If dh < 2 Then Exit Sub
			dh = 0
			If TYP_UM_RDR1 = "32" Then
				onlineF.AddToText(lg(187), 1, False, False)
				PassDeniedCntX = 0
				PassDeniedCntAll = 0
				Call SetPSrvUmmeld(True)
				PassControlActive = True
				onlineF.stb2.Items(9).Visible = True
				Exit Sub
			End If
			If Send_PtgUMcmd_All(127) = False Then '127= 255 = 0xff, war 255 = 0xFF
				PassControlOk = False
				Exit Sub
			End If
			
			' If 74 fails, 75 (the command Stop_PassControl sends) is sent to all PTG readers and
			' the check counts as failed.
			If Send_PtgUMcmd_All(74) Then
				onlineF.AddToText(lg(187), 1, False, False)
				PassDeniedCntX = 0
				PassDeniedCntAll = 0
				PassControlActive = True
				onlineF.stb2.Items(9).Visible = True
			Else
				Send_PtgUMcmd_All(75)
				PassControlOk = False
			End If
		Else
			' Keeps the failure message quiet on later checks until Get_UmStatus re-arms it.
			UmAkFailedMsg = False
		End If
	End Sub
	
	''' <summary>
	''' Builds "Vx.x - xx." followed by event bytes 4 and 3, each formatted to two places by str0.
	''' For example, bytes 4 = 3 and 3 = 12 give "Vx.x - xx.03.12" if str0 zero-pads. xdev is
	''' updated in every case; the result is True only when the database update succeeds.
	''' </summary>
	Function Build_PtgVersion(ByRef xdev As DeviceType, ByRef xEvent() As Byte, ByVal DoCommit As Boolean) As Boolean
		Dim ptgVersion As String
		Dim hx As String
		
		hx = str0(xEvent(4), 2) & "." & str0(xEvent(3), 2)
		ptgVersion = "Vx.x - xx." & hx
		xdev.DeviceVersion = ptgVersion
		If Set_DeviceVersion(xdev.DeviceNr, ptgVersion, DoCommit) Then
			Build_PtgVersion = True
		End If
	End Function
	
	''' <summary>
	''' Sends command "C" with eprom address 1,4 (reset text) to every UDP2 reader of types
	''' 32/34/36/3C that has UmStatus &gt; 0, except dIdx. The first offline reader or failed send
	''' jumps to SendError, stops pass control and skips the remaining readers.
	''' </summary>
	Sub Check_DallevexDevices(ByVal dIdx As Integer)
		Dim di As Integer
		Dim xdev As DeviceType
		Dim msg As String = ""
		Dim tk1 As String
		
		If Udp2DeviceCnt = 0 Then Exit Sub
		tk1 = "C"
		
		Call domcom.Set_EpromAddr(1, 4) ' Reset Text
		
		SetDCThreadsSendDataAll()
		
		For di = 1 To ActiveDevices
			xdev = xDevice(di)
			Select Case xdev.DeviceTyp2.Value
				Case "32", "34", "36", "3C"
					If xdev.IsUdp2Device Then
						If xdev.UmStatus > 0 Then
							If di <> dIdx Then
								If Not LeserIsOnline(di, False) Then GoTo SendError
								If Not SetDCThreadSendStruc(di, tk1, -1, False) Then
									If Not Send_DomCom(xDevice(di), tk1, -1, 2, msg, True) Then
										Call SetNoConnection(xDevice(di), False)
										GoTo SendError
									End If
								End If
							End If
						End If
					End If
			End Select
		Next di
		
		If Not RunDCThreads(True, 1, False) Then
			If DCThreadsAvailable(False) Then
SendError: 
				Call Stop_PassControl(False)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Sets every ACM-type reader in pass control to mode 2 through X8. The local SendError holds
	''' success: the result is True only if every reader was online and every send worked. Offline
	''' readers do not end the loop. The result is False when ActiveDevices is 0.
	''' </summary>
	Private Function Send_AcmUMcmd_All() As Boolean
		Dim msg As String = ""
		Dim di As Integer
		Dim EpromAdr As Byte
		Dim tk1 As String
		Dim mode As Integer
		Dim SendError As Boolean
		
		If ActiveDevices = 0 Then Exit Function
		
		tk1 = "X8" '###UMASC
		mode = 2
		EpromAdr = 2 '2=Text
		Call domcom.Set_EpromAddr(0, -1)
		
		SetDCThreadsSendDataAll()
		SendError = True
		For di = 1 To ActiveDevices
			Select Case xDevice(di).DeviceTyp2.Value
				Case "32", "34", "36", "3C"
					If xDevice(di).UmStatus > 0 Then
						If Not LeserIsOnline(di, False) Then
							SendError = False
						ElseIf Not SetDCThreadSendStruc(di, tk1, mode, False) Then
							If Not Send_DomCom(xDevice(di), tk1, mode, 2, msg, True) Then
								Call SetNoConnection(xDevice(di), False)
								SendError = False
							End If
						End If
					End If
			End Select
		Next di
		If Not RunDCThreads(True, 1, False) Then
			If DCThreadsAvailable(False) Then SendError = False
		End If
		Send_AcmUMcmd_All = SendError
		
	End Function
	
	''' <summary>
	''' Sends ptgcmd as the mode directly to every PTG reader (type "18") with nonzero UmStatus. The
	''' True/False meaning matches Send_AcmUMcmd_All.
	''' </summary>
	Private Function Send_PtgUMcmd_All(ByVal ptgcmd As Byte) As Boolean
		Dim msg As String = ""
		Dim di As Integer
		Dim EpromAdr As Byte
		Dim sts As CHAR_
		Dim tk1 As String
		Dim mode As Byte
		Dim SendError As Boolean
		
		If ActiveDevices = 0 Then Exit Function
		
		tk1 = "9" '"7"
		mode = ptgcmd
		Call domcom.Set_EpromAddr(0, -1)
		SendError = True
		For di = 1 To ActiveDevices
			If xDevice(di).DeviceTyp1.Value = "18" Then
				If xDevice(di).UmStatus Then
					If Not LeserIsOnline(di, False) Then
						SendError = False
					ElseIf Not Send_DomCom(xDevice(di), tk1, mode, 2, msg, True) Then
						Call SetNoConnection(xDevice(di), False)
						SendError = False
					End If
				End If
			End If
		Next di
		Send_PtgUMcmd_All = SendError
		
	End Function
	
	''' <summary>
	''' Sends ptgcmd to one reader only if it is type "18" and its OnlineStatus is exactly -1;
	''' otherwise it returns False without logging.
	''' </summary>
	Function Send_PtgCmd(ByVal dIdx As Integer, ByVal ptgcmd As Byte) As Boolean
		Dim msg As String = ""
		Dim EpromAdr As Byte
		Dim sts As CHAR_
		Dim tk1 As String
		Dim mode As Byte
		Dim SendError As Boolean
		
		tk1 = "9" '"7"
		mode = ptgcmd
		Call domcom.Set_EpromAddr(0, -1)
		
		SendError = True
		If xDevice(dIdx).DeviceTyp1.Value = "18" Then
			If xDevice(dIdx).OnlineStatus = -1 Then
				Send_PtgCmd = Send_DomCom(xDevice(dIdx), tk1, mode, 2, msg, True)
			End If
		End If
		
	End Function
	
	''' <summary>
	''' Clears every device's UmStatus and reallocates the follow-up map for indices
	''' 0..ActiveDevices before reading the status. If pass control is off, the map shrinks to two
	''' entries and the result is True. Otherwise the map is built for every UM reader type, and a
	''' database error gives False.
	''' </summary>
	Function Init_PassControl() As Boolean
		Dim di As Integer
		
		If ActiveDevices = 0 Then
			ReDim xxxFoLeser(1)
			Init_PassControl = True
			Exit Function
		End If
		ReDim xxxFoLeser(ActiveDevices)
		
		For di = 1 To ActiveDevices
			xDevice(di).UmStatus = 0
			xxxFoLeser(di).Initialize()
		Next di
		
		If Not Get_UmStatus() Then
			Exit Function
		End If
		If Not DoPassControl Then
			ReDim xxxFoLeser(1)
			Init_PassControl = True
			Exit Function
		End If
		For di = 1 To ActiveDevices
			Select Case xDevice(di).DeviceTyp2.Value
				Case TYP_UM_RDR1, TYP_UM_RDR2, TYP_UM_RDR3, TYP_UM_RDR4 ' Pruefung nur fuer Ak-Leser
					If Not Get_FO_Zuordnung(di) Then Exit Function
			End Select
		Next di
		
		Init_PassControl = True
	End Function
	
	''' <summary>
	''' Counts the rows in IO_Device_Zuordnung where this reader is I_DeviceNr with Eingang=0, sizes
	''' Tabs from that count, then reads their O_DeviceNr values. Each output device number is
	''' mapped to a device index. Only UM reader types are flagged as follow-ups and get bit 2. Any
	''' involved reader whose AkStatus is False makes PassControlOk False.
	''' </summary>
	Private Function Get_FO_Zuordnung(ByVal dIdx As Integer) As Boolean
		Dim Tabs(,) As String
		Dim fc As Integer
		Dim stm As String
		Dim col As String
		Dim where As String
		Dim condition As String
		Dim Dev As String
		Dim di As Integer
		Dim RDR As Integer
		Dim RowCnt As Integer
		Dim ColCnt As Integer
		Dim err0 As Boolean
		Dim noValueLst As Boolean
		Dim DbError As Boolean
		
		stm = "quadalin.IO_Device_Zuordnung"
		col = "O_DeviceNr"
		where = " where I_DeviceNr=" & xDevice(dIdx).DeviceNr & " and Eingang=0"
		condition = ""
		
		RowCnt = Get_Count(stm, where, 1, DbError)
		If DbError Then Exit Function
		ColCnt = 1
		ReDim Tabs(RowCnt, ColCnt)
		
		If Not ReadXRowsXFields(stm, col, where, condition, ColCnt, RowCnt, Tabs, IGNORE_ROWNOTFOUND, noValueLst, fc, err0, 0) Then Exit Function
		' Or followed by Xor keeps bit 1 only when rows were found. For example, a value of 2
		' (already a follow-up) becomes 3 and then 2 when fc = 0; bit 2 is unaffected.
		xDevice(dIdx).UmStatus = xDevice(dIdx).UmStatus Or 1
		If fc = 0 Then
			xDevice(dIdx).UmStatus = xDevice(dIdx).UmStatus Xor 1
		ElseIf Not xDevice(dIdx).AkStatus Then
			PassControlOk = False
			If UmAkFailedMsg Then
				Dev = LeserNameX(xDevice(dIdx))
				onlineF.AddToText(lg(186), 4, False, False)
				onlineF.AddToText(Chr(9) & using1S(lg(89), Dev), 12, False, False)
				UmAkFailedMsg = False
			End If
		End If
		
		For di = 1 To fc
			RDR = Get_DeviceIndex(valI(Tabs(di, 1)))
			' Indices outside 1..254 are skipped because they lie beyond FoLeser and the per-run
			' flag arrays.
			If RDR < 1 Or RDR > 254 Then GoTo RedoPLC
			Select Case xDevice(RDR).DeviceTyp2.Value
				Case TYP_UM_RDR1, TYP_UM_RDR2, TYP_UM_RDR3, TYP_UM_RDR4 ' Pruefung nur fuer Ak-Leser
					xxxFoLeser(dIdx).FoLeser(RDR) = 1 ' setze FOL-Flag
					xDevice(RDR).UmStatus = xDevice(RDR).UmStatus Or 2
					If Not xDevice(RDR).AkStatus Then
						PassControlOk = False
						If UmAkFailedMsg Then
							Dev = LeserNameX(xDevice(RDR))
							onlineF.AddToText(lg(186), 4, False, False)
							onlineF.AddToText(Chr(9) & using1S(lg(89), Dev), 12, False, False)
							UmAkFailedMsg = False
						End If
					End If
			End Select
RedoPLC: 
		Next di
		Erase Tabs
		Get_FO_Zuordnung = True
	End Function
End Module
