' Tracks up to four control areas whose readers act as entry or exit points: it reads each area's
' stay limit, alarm switches and remote hosts from the line's INI file, keeps one row per person
' and area in Stamm_OtherData, and raises overstay, double-access and head-count alarms as history
' events, popup windows, log lines and framed messages to remote hosts. CheckForAreaInOutDevices
' must run first, because it fills the shared AreaCtrl_ arrays and each device's eingang, ausgang
' and ausgZeit entries, which every later check reads. InsertOrUpdateAreaControl handles single
' passages. Check_StammAreaDuration rescans all stays, follows the daylight-saving clock jumps and
' feeds Check_TriggerPersons.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports galrarel
Module DEVICE2
	
	''' <summary>
	''' Tag values that Find_lv places on the find form: KEY_UPDATE when a search is repeated
	''' without showing the form, KEY_INSERT when the dialog is opened.
	''' </summary>
	Public Const KEY_UPDATE As String = "update"
	Public Const KEY_INSERT As String = "insert"
	Public Const KEY_NOTHING As String = "Key_nothing"
	Public Const KEY_CANCEL As String = "cancel"
	
	''' <summary>
	''' The section named by INISEC_AREA_XX only holds the main description; each area has its own
	''' section, built as INISEC_AREA plus a two-digit number, so the areas are "AREA_01" to
	''' "AREA_04".
	''' </summary>
	Public Const INISEC_AREA_XX As String = "AREA_XX"
	Public Const INISEC_AREA As String = "AREA_" 'AREA_01,AREA_02,...
	
	Public Const INI_AreaControlMainDescription As String = "AreaControlMainDescription"
	Public Const INI_AreaDescription As String = "AreaDescription"
	''' <summary>
	''' An area description equal to this entry is treated like an empty one: the whole section is
	''' skipped and the area stays unconfigured.
	''' </summary>
	Public Const INIENTRY_NOAREA As String = "+++"
	Public Const INI_InDeviceID As String = "InDeviceID"
	Public Const INI_OutDeviceID As String = "OutDeviceID"
	''' <summary>
	''' The value is hhmm: "0130" gives 90 minutes; -2 means no limit; other values are clamped to
	''' 1..2000 before the split into hours and minutes.
	''' </summary>
	Public Const INI_TimeDuration As String = "TimeDuration" '(0000-2000)
	''' <summary>
	''' Optional leading "&lt;" or "&gt;" followed by at most four digits; a missing entry counts as
	''' -1, which switches the head-count trigger off in Check_TriggerPersons.
	''' </summary>
	Public Const INI_TriggerPersons As String = "TriggerPersons"
	Public Const INI_AlarmDoubleAccess As String = "AlarmDoubleAccess" ' 0=Off, 1=On
	Public Const INI_AlarmTimeOver As String = "AlarmTimeOver" ' 0=Off, 1=On
	Public Const INI_AlarmIfTriggered As String = "AlarmIfTriggered" ' 0=Off, 1=On
	
	''' <summary>
	''' A TZone of 0 skips the time-zone test, so the alarm popup is always shown; any other value
	''' goes through Check_TimezoneActive, where a negative zone is inverted and values outside
	''' -31..31 always count as active.
	''' </summary>
	Public Const INI_AlarmDoubleAccessTZone As String = "AlarmDoubleAccessTZone" '-31.., 0, 1..31
	Public Const INI_AlarmTimeOverTZone As String = "AlarmTimeOverTZone" '-31.., 0, 1..31
	Public Const INI_AlarmIfTriggeredTZone As String = "AlarmIfTriggeredTZone" '-31.., 0, 1..31
	''' <summary>
	''' Each RemoteHost entry must split on ":" into exactly three parts (host, port, format). RSL5
	''' gives xFormat 1 for every alarm kind; PCNT (xFormat 2) is accepted only for
	''' AlarmIfTriggeredRemoteHost.
	''' </summary>
	Private Const INI_AlarmDoubleAccessRemoteHost As String = "AlarmDoubleAccessRemoteHost" '<IP:Port:Format>
	Private Const INI_AlarmTimeOverRemoteHost As String = "AlarmTimeOverRemoteHost" '<IP:Port:Format>
	Private Const INI_AlarmIfTriggeredRemoteHost As String = "AlarmIfTriggeredRemoteHost" '<IP:Port:Format>
	Private Const INI_AlarmNoConnectionRemoteHost As String = "AlarmNoConnectionRemoteHost" '<IP:Port:Format>
	Private Const IPFormat_RSL5 As String = "RSL5"
	Private Const IPFormat_PCNT As String = "PCNT"
	''' <summary>
	''' An empty rIPAddr means no host is configured. xFormat is 1 or 2, or 0 when unset. HostOk is
	''' overwritten by Send_RemoteHostSX after each send and gates all format 2 frames.
	''' </summary>
	Private Structure RemoteHostType
		Public rIPAddr As String
		Public rPort As Integer
		Public xFormat As Integer
		Public HostOk As Boolean
	End Structure
	''' <summary>
	''' Each sender maps only a subset of these values to a two-letter frame code and returns
	''' without sending for any other value.
	''' </summary>
	Private Enum alStatEnum
		alDoubleAccess = 1
		alDoubleExit = 2
		alTimeOver = 3
		alTriggerOn = 4
		alTriggerOff = 5
		alDeviceOffline = 6
		alDeviceOnline = 7
		alStammEntry = 8
		alStammExit = 9
		alStammReset = 10
		alHostAlive = 11
	End Enum
	''' <summary>
	''' Highest area number (1..4) for which at least one reader was matched; areas below it may
	''' still be unconfigured. All AreaCtrl_ arrays are used from index 1 to 4, and index 0 stays
	''' unused.
	''' </summary>
	Public AreaCtrl_AreaCount As Integer
	''' <summary>
	''' Comma list of the quoted device numbers of all areas, used in SQL "in (...)" clauses; it
	''' stays empty when no area has a reader.
	''' </summary>
	Private AreaCtrl_ReaderListAll As String
	''' <summary>
	''' Per-area comma list of quoted device numbers; an empty list is replaced by "''" so that "in
	''' ('')" is still valid SQL and matches no row.
	''' </summary>
	Public AreaCtrl_ReaderList(4) As String
	Public AreaCtrl_AreaDesc(4) As String
	''' <summary>
	''' Allowed stay in minutes per area; 0 means no limit, either because TimeDuration was -2 or
	''' because the area was never configured.
	''' </summary>
	Public AreaCtrl_Minutes(4) As Integer
	Public AreaCtrl_TriggerPersons(4) As Integer
	Public AreaCtrl_DoubleAccessTZone(4) As Integer
	Public AreaCtrl_TimeOverTZone(4) As Integer
	Public AreaCtrl_IfTriggeredTZone(4) As Integer
	Public AreaCtrl_DoubleAccess(4) As Boolean
	Public AreaCtrl_TimeOver(4) As Boolean
	Public AreaCtrl_IfTriggered(4) As Boolean
	''' <summary>
	''' TriggerMode 0 compares for equality; see Check_TriggerPersons.
	''' </summary>
	Public AreaCtrl_TriggerMode(4) As Byte '1=less, 2=greater as
	Private AreaCtrl_DoubleAccessRemoteHost(4) As RemoteHostType
	Private AreaCtrl_TimeOverRemoteHost(4) As RemoteHostType
	Private AreaCtrl_IfTriggeredRemoteHost(4) As RemoteHostType
	Private AreaCtrl_NoConnectionRemoteHost(4) As RemoteHostType
	''' <summary>
	''' Current number of persons in each area. It is rebuilt from the table by the scans and
	''' adjusted on every passage, and shown in status bar item 2 + area number.
	''' </summary>
	Private AreaCtrl_TrspCount(4) As Integer
	Public ShowAreaTrspListIdx As Integer
	Public stammF_Count As Integer
	Public findF_Active As Boolean
	''' <summary>
	''' LastSundayIn* mark today as a switch day; SummertimeSwitched* record that the clock has
	''' already jumped; SZInfoMessageDone stops the pre-switch message from repeating.
	''' </summary>
	Public LastSundayInMarch As Boolean
	Public LastSundayInOctober As Boolean
	Public SummertimeSwitchedOn As Boolean
	Public SummertimeSwitchedOff As Boolean
	Public SZInfoMessageDone As Boolean
	Public HandleSummerTime As Boolean
	''' <summary>
	''' In October the hour 02:00..02:59 runs twice: RunningHour2A marks the first run,
	''' RunningHour2B the repeated one, and LineStartedInHour2 records that the program was started
	''' during 02:xx.
	''' </summary>
	Public RunningHour2A As Boolean
	Public RunningHour2B As Boolean
	Public LineStartedInHour2 As Boolean
	
	''' <summary>
	''' Only events 257 (sent as offline) and 258 (sent as online) are handled, and only when the
	''' info text contains neither of the two bracketed tags, compared without case. For every area
	''' in which the device is an entry or exit reader and that has a NoConnection host, one frame
	''' is sent.
	''' </summary>
	Public Sub Check_SendNoConnectionRemoteHostDX(ByVal EreignisNr As Integer, ByVal EreignisInfo As String, ByRef xdev As CONFIG.DeviceType)
		'MsgBox1: EreignisNr=257, EreignisInfo=quadalin MsgBox1 - NetManager Info: Disconnected (2004LSKT)
		'MsgBox1: EreignisNr=258, EreignisInfo=quadalin MsgBox1 - NetManager Info: Connected (2004LSKT)
		If EreignisNr = 257 Or EreignisNr = 258 Then
			If InStr(1, EreignisInfo, "[ELS NetManager]", CompareMethod.Text) <= 0 Then
				If InStr(1, EreignisInfo, "[ELS RF NetManager]", CompareMethod.Text) <= 0 Then
					For xarea As Integer = 1 To AreaCtrl_AreaCount
						If xdev.eingang(xarea) Or xdev.ausgang(xarea) Then
							If AreaCtrl_NoConnectionRemoteHost(xarea).rIPAddr <> "" Then
								If EreignisNr = 257 Then
									'Disconnected
									Send_RemoteHostDX(xarea, alStatEnum.alDeviceOffline, _
										xdev.DeviceDesc, AreaCtrl_NoConnectionRemoteHost(xarea))
								Else
									'Connected
									Send_RemoteHostDX(xarea, alStatEnum.alDeviceOnline, _
											xdev.DeviceDesc, AreaCtrl_NoConnectionRemoteHost(xarea))
								End If
							End If
						End If
					Next xarea
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Only xFormat 1 builds a frame; any other format, or an alStat other than offline/online,
	''' returns without sending. The frame has the form shown below, with B as the area number and L
	''' as the line number.
	''' </summary>
	Private Sub Send_RemoteHostDX(ByVal xarea As Integer, ByVal alStat As alStatEnum, ByVal DeviceDesc As String, ByRef RemoteHost As RemoteHostType)
		Dim DataX As CONFIG.DeviceType
		Dim dum As String
		Dim erDatum As String
		Dim LeserNr As String
		Dim DevDesc As String
		Dim lesernam As String
		Dim EventTxt As String
		Dim EventTxtHex As String
		Dim SendBuf As String
		Dim ErrTxt As String
		DataX = New CONFIG.DeviceType
		DataX.Initialize()
		Dim Response As String = ""
		Select Case RemoteHost.xFormat
			Case 1
				'    @FFFF!OF:L01:B21:D2008101219354200:N<2004LSKT>;
				LeserNr = str0(xarea, 2)
				' Date number followed by the six-digit time, so the D field carries date and time
				' in one digit string.
				erDatum = CStr(DateToLong()) & str0(TimeToLong(), 6)
				DevDesc = DeviceDesc
				' The device description is cut to 40 characters, which keeps the frame well below
				' the 255 bytes that CByte allows further down.
				If Len(DevDesc) > 40 Then
					dum = Mid(DevDesc, 1, 40)
					DevDesc = dum
				End If
				Select Case alStat
					Case alStatEnum.alDeviceOffline
						EventTxt = "OF"
					Case alStatEnum.alDeviceOnline
						EventTxt = "ON"
					Case Else
						Exit Sub
				End Select
				lesernam = str0(xLineNr, 2)
				EventTxt = "@FFFF!" & EventTxt & ":L" & lesernam & ":B" & LeserNr & ":D" & erDatum & ":N" & DevDesc & ";"
				' The length field counts every character after "@FFFF", so the total minus 5, as
				' four hex digits: a 50-character frame gives 45 = "002D". The Mid assignment
				' overwrites positions 2..5 in place, so the four F characters must stay exactly
				' four long.
				EventTxtHex = hex0(Len(EventTxt) - 5, 4)
				Mid(EventTxt, 2, 4) = EventTxtHex
				' DataX is a temporary device record that only carries the host address and port;
				' its type and serial fields are filled with F characters.
				DataX.DeviceDesc = RemoteHost.rIPAddr
				DataX.DeviceTyp1.Value = StringS(UCase("f"), 2)
				DataX.DeviceTyp2.Value = StringS(UCase("f"), 2)
				DataX.DeviceSNr.Value = StringS(UCase("f"), 8)
				DataX.IP_Adresse = RemoteHost.rIPAddr
				DataX.Port = CStr(RemoteHost.rPort)
				' SendBuf is the frame as hex text, two characters per byte, so Len \ 2 is the
				' byte count handed to Set_EpromAddr.
				SendBuf = StrHexAscii(EventTxt)
				DOMCOM1.domcom.Set_EpromAddr(CByte(Len(SendBuf) \ 2), -1)
				DOMCOM1.domcom.Set_EpromHexBuf(SendBuf)
				' A failed send is only logged in colour 12 together with the frame and the
				' target; nothing is retried.
				If Not Send_DomCom(DataX, ">", -1, 3, Response, True) Then
					ErrTxt = lg(145) & ": " & EventTxt & " -> " & RemoteHost.rIPAddr & ":" & CStr(RemoteHost.rPort)
					onlineF.AddToText(ErrTxt, 12, False, True)
				End If
		End Select
	End Sub
	
	''' <summary>
	''' Format 1 sends an alarm frame with the person's name; format 2 sends a counter frame with
	''' the area head count, card number and name. Both then share the send steps at Process_Setup.
	''' The sub returns early on an unmapped alStat, an unknown format or a failed name lookup.
	''' </summary>
	Private Sub Send_RemoteHostSX(ByVal xarea As Integer, ByVal alStat As alStatEnum, ByVal StammNr As Integer, ByRef RemoteHost As RemoteHostType, Optional ByVal erDatum As String = "")
		Dim DataX As CONFIG.DeviceType
		Dim dum As String
		Dim LeserNr As String
		Dim StammName As String
		Dim LineNam As String
		Dim Zahl As String = ""
		Dim EventTxt As String
		Dim EventTxtHex As String
		Dim Param1 As String
		Dim SendBuf As String
		Dim ErrTxt As String
		Dim xError As Boolean
		DataX = New CONFIG.DeviceType
		DataX.Initialize()
		Dim Response As String = ""
		Select Case RemoteHost.xFormat
			Case 1
				'    @FFFF!ZA:L01:B01:D20110101213059:N<Name>;
				LeserNr = str0(xarea, 2)
				Param1 = CStr(DateToLong()) & str0(TimeToLong(), 6)
				StammName = STAMM.Get_NameVorname(StammNr, xError)
				' A failed name lookup ends the send without any log line.
				If xError Then Exit Sub
				If Len(StammName) > 40 Then
					dum = Mid(StammName, 1, 40)
					StammName = dum
				End If
				Select Case alStat
					Case alStatEnum.alDoubleAccess
						EventTxt = "DZ"
					Case alStatEnum.alDoubleExit
						EventTxt = "DA"
					Case alStatEnum.alTimeOver
						EventTxt = "ZA"
					Case alStatEnum.alTriggerOn
						EventTxt = "TA"
					Case alStatEnum.alTriggerOff
						EventTxt = "TZ"
					Case alStatEnum.alStammEntry
						EventTxt = "LZ"
					Case alStatEnum.alStammExit
						EventTxt = "LA"
					Case Else
						Exit Sub
				End Select
				LineNam = str0(xLineNr, 2)
				EventTxt = "@FFFF!" & EventTxt & ":L" & LineNam & ":B" & LeserNr & ":D" & Param1 & ":N" & StammName & ";"
				EventTxtHex = hex0(Len(EventTxt) - 5, 4)
				Mid(EventTxt, 2, 4) = EventTxtHex
				GoTo Process_Setup
			Case 2
				' Format 2 frames go out only while the IfTriggered host of this area has HostOk
				' set. Callers that want a reset to go through set it to True first, and the send
				' result then decides its value.
				If AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = False Then
					Exit Sub
				End If
				LeserNr = str0(xarea, 2)
				' A 19-character "yyyy-mm-dd hh:mm:ss" date is packed into 14 digits, for example
				' "2011-01-01 21:30:59" gives "20110101213059"; any other length falls back to the
				' current date and time.
				If Len(erDatum) = 19 Then
					Param1 = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
					Param1 = Param1 & Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)
				Else
					Param1 = CStr(DateToLong()) & str0(TimeToLong(), 6)
				End If
				' StammNr 0 marks an area-level frame: the area description takes the place of the
				' name and the K field stays empty.
				If StammNr > 0 Then
					StammName = STAMM.Get_NameVornameKarte(StammNr, Zahl, xError)
					If xError Then Exit Sub
				Else
					StammName = AreaCtrl_AreaDesc(xarea)
					Zahl = ""
				End If
				If Len(StammName) > 60 Then
					dum = Mid(StammName, 1, 60)
					StammName = dum
				End If
				' The head count goes out as five digits, so 12 gives "00012"; the reset frame
				' always sends "00000".
				Dim AnzahlPerson As String = str0(AreaCtrl_TrspCount(xarea), 5)
				Select Case alStat
					Case alStatEnum.alTriggerOn
						EventTxt = "T+"
					Case alStatEnum.alTriggerOff
						EventTxt = "T-"
					Case alStatEnum.alStammEntry
						EventTxt = "P+"
					Case alStatEnum.alStammExit
						EventTxt = "P-"
					Case alStatEnum.alStammReset
						EventTxt = "P0"
						AnzahlPerson = str0(0, 5)
					Case alStatEnum.alHostAlive
						EventTxt = "A?"
					Case Else
						Exit Sub
				End Select
				LineNam = str0(xLineNr, 2)
				' The card field is the person number with six digits, so 42 gives "000042".
				Dim KartenNr As String = str0(StammNr, 6)
				EventTxt = "@FFFF!" & EventTxt & ":L" & LineNam & ":B" & LeserNr & ":D" & Param1 & ":Z" & AnzahlPerson & ":S" & KartenNr & ":K" & Zahl & ":N" & StammName & ";"
				EventTxtHex = hex0(Len(EventTxt) - 5, 4)
				Mid(EventTxt, 2, 4) = EventTxtHex
			Case Else
				Exit Sub
		End Select
		
Process_Setup: 
		DataX.DeviceDesc = RemoteHost.rIPAddr
		DataX.DeviceTyp1.Value = StringS(UCase("f"), 2)
		DataX.DeviceTyp2.Value = StringS(UCase("f"), 2)
		DataX.DeviceSNr.Value = StringS(UCase("f"), 8)
		DataX.IP_Adresse = RemoteHost.rIPAddr
		DataX.Port = CStr(RemoteHost.rPort)
		SendBuf = StrHexAscii(EventTxt)
		DOMCOM1.domcom.Set_EpromAddr(CByte(Len(SendBuf) \ 2), -1)
		DOMCOM1.domcom.Set_EpromHexBuf(SendBuf)
		' The outcome of every send, for whichever host record was passed, is stored in HostOk of
		' this area's IfTriggered host.
		Dim xOk As Boolean = Send_DomCom(DataX, ">", -1, 3, Response, True)
		AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = xOk
		If xOk = False Then
			' Only format 1 failures are logged. A failed format 2 send just clears HostOk, which
			' blocks further format 2 frames until Check_StammAreaDuration sends a successful
			' reset.
			If RemoteHost.xFormat = 1 Then
				ErrTxt = lg(145) & ": " & EventTxt & " -> " & RemoteHost.rIPAddr & ":" & CStr(RemoteHost.rPort)
				onlineF.AddToText(ErrTxt, 12, False, True)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Any error from Focus (for example a hidden or disposed control) is swallowed.
	''' </summary>
	Public Sub xSetFocus(ByVal ctrl As Control)
		On Error GoTo JS_Error
		ctrl.Focus()
JS_Exit: 
		Exit Sub
JS_Error: 
		Resume JS_Exit
	End Sub
	
	Public Sub UnloadFindForm(ByVal f As findlvF)
		If Not f Is Nothing Then
			f.Unload()
			f = Nothing
		End If
	End Sub
	
	''' <summary>
	''' The find form is created on the first call, placed 44 pixels below the list view's lower
	''' edge, and that first call always opens the dialog. Later calls with FindNext reuse the form
	''' and only run cmdSearchX.
	''' </summary>
	Public Sub Find_lv(ByVal f As Form, ByRef fx As findlvF, ByVal lvX As ctrl_lv, ByRef FindNext As Boolean)
		If fx Is Nothing Then
			fx = New findlvF
			fx.Set_ListView(lvX)
			
			fx.Set_ParentData(f.Left + CType(lvX, Control).Left, f.Top + CType(lvX, Control).Top + CType(lvX, Control).Height + 44, f.Text)
			FindNext = False
		End If
		If FindNext Then
			fx.Tag = KEY_UPDATE
			fx.cmdSearchX()
		Else
			' While the modal dialog is open, findF_Active is True and the list view's automatic
			' back colour is off. AutoSetDisabled makes sure the colour setting is restored only
			' when this call switched it off.
			findF_Active = True
			Dim AutoSetDisabled As Boolean
			If lvX.DisableBackColorAutoSet = False Then
				lvX.DisableBackColorAutoSet = True
				AutoSetDisabled = True
			End If
			fx.Tag = KEY_INSERT
			fx.ShowDialog()
			
			If AutoSetDisabled Then lvX.DisableBackColorAutoSet = False
			findF_Active = False
		End If
	End Sub
	
	''' <summary>
	''' If formatting the date fails, the error is ignored and ds is returned without a value.
	''' </summary>
	Public Function Get_LongDate() As String
		On Error Resume Next
		Dim ds As String = VB6.Format(Today, "Long Date")
		On Error GoTo 0
		Get_LongDate = ds
	End Function
	
	''' <summary>
	''' The current time is taken from XDtDb(False) and cut to "yyyy-mm-dd hh:mm:ss", so both times
	''' come from the same source before the database computes the difference.
	''' </summary>
	Public Function SelectSecondsToNow(ByVal d As String) As Integer
		Dim d2 As String = Mid(XDtDb(False), 1, 19)
		SelectSecondsToNow = SelectSecondsToSeconds(d, d2)
	End Function
	
	Public Function SelectMinutesToNow(ByVal d As String) As Integer
		Dim d2 As String = Mid(XDtDb(False), 1, 19)
		SelectMinutesToNow = SelectMinutesToMinutes(d, d2)
	End Function
	
	''' <summary>
	''' Minutes from d to today's 02:00:00; the daylight-saving corrections use it to tell stays
	''' that began before the switch hour from later ones.
	''' </summary>
	Public Function SelectMinutesToHour2(ByVal d As String) As Integer
		Dim d2 As String = DateToDB() & " 02:00:00"
		SelectMinutesToHour2 = SelectMinutesToMinutes(d, d2)
	End Function
	
	''' <summary>
	''' Both time stamps are compared inside the database. The MSSQL and Firebird expressions yield
	''' d2 minus d1, so a d1 in the past compared with now is positive. Firebird needs rdb$database
	''' as a FROM table, while the other variants select without a table.
	''' </summary>
	Public Function SelectSecondsToSeconds(ByVal d1 As String, ByVal d2 As String) As Integer
		Dim fields As String
		Dim table As String = ""
		If USE_MSSQL Then
			fields = using2S("datediff(second, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
		ElseIf USE_FBSQL Then
			table = "rdb$database"
			fields = using2S("-cast(((cast('#' as timestamp) - cast('#' as timestamp)) * 1440 * 60) as integer)", d1, d2)
		Else
			fields = using2S("seconds('#','#')", d1, d2)
		End If
		Dim EmtpyResultErrorMsg As Boolean
		SelectSecondsToSeconds = Get_Result(table, fields, "", EmtpyResultErrorMsg)
	End Function
	
	''' <summary>
	''' Same as SelectSecondsToSeconds, in whole minutes: with d1 = 10:00 and d2 = 10:45 the MSSQL
	''' and Firebird forms give 45.
	''' </summary>
	Public Function SelectMinutesToMinutes(ByVal d1 As String, ByVal d2 As String) As Integer
		Dim fields As String
		Dim table As String = ""
		If USE_MSSQL Then
			fields = using2S("datediff(minute, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
		ElseIf USE_FBSQL Then
			table = "rdb$database"
			fields = using2S("-cast(((cast('#' as timestamp) - cast('#' as timestamp)) * 1440) as integer)", d1, d2)
		Else
			fields = using2S("minutes('#','#')", d1, d2)
		End If
		Dim EmtpyResultErrorMsg As Boolean
		SelectMinutesToMinutes = Get_Result(table, fields, "", EmtpyResultErrorMsg)
	End Function
	
	''' <summary>
	''' Writes the file name as a first line, then a tab-indented line: with an empty value it uses
	''' lg(149) with item and section, otherwise "item=value" in German when xLG_PG = 1 and in
	''' English otherwise.
	''' </summary>
	Public Sub DisplayIniFileError(ByVal Inifile As String, ByVal xSection As String, ByVal xItem As String, ByVal xItemIs As String)
		Dim dum As String
		dum = using1S(lg(148), Inifile)
		onlineF.AddToText(dum, 4, False, False)
		If xItemIs = "" Then
			dum = vbTab & using2S(lg(149), xItem, xSection)
		Else
			Dim itemx As String = xItem & "=" & xItemIs
			If xLG_PG = 1 Then
				dum = vbTab & using2S("Eintrag: '#' im Abschnitt: '[#]' ist nicht ok.!", itemx, xSection)
			Else
				dum = vbTab & using2S("Item: '#' in section: '[#]' not ok.!", itemx, xSection)
			End If
		End If
		onlineF.AddToText(dum, 12, False, False)
	End Sub
	
	Public Sub ShowAreaTrspList(ByVal xarea As Integer) 'Dispatch menu
		' The area number replaces "#", so area 2 writes AUFENTHALT2.TXT in AppDir; the file is
		' rewritten on every call.
		Dim AreaTrspTxt As String = AppDir & using1I("AUFENTHALT#.TXT", xarea)
		' Errors while writing go to Fehler, which closes the file before reporting. From the
		' Notepad call on, errors go to Fehler2, because the file is already closed there.
		On Error GoTo Fehler
		Dim tstr As String
		Dim xF As Integer = FreeFile()
		FileOpen(xF, AreaTrspTxt, OpenMode.Output)
		PrintLine(xF, "  " & StringS("-", 75))
		PrintLine(xF, "  " & onlineF.Text)
		PrintLine(xF, "  " & Get_LongDate() & " - " & lg(177) & ": " & Mid(TimeString, 1, 5))
		PrintLine(xF, "  " & StringS("-", 75))
		
		Print(xF, "  " & lg(198) & ": " & AreaCtrl_AreaDesc(xarea))
		' Print writes no line end, so the area line is either completed with the stay limit or
		' closed with an explicit vbCrLf.
		If AreaCtrl_Minutes(xarea) <> 0 Then
			tstr = hm60(AreaCtrl_Minutes(xarea))
			PrintLine(xF, " (" & tstr & ")")
		Else
			Print(xF, vbCrLf)
		End If
		
		PrintLine(xF, "  " & StringS("-", 75))
		Print_StammAreaTrsp(xF, xarea)
		PrintLine(xF, "  " & StringS("-", 75))
		FileClose(xF)
		
		On Error GoTo Fehler2
		' Notepad is started maximised and the call waits at most 1000 ms for it.
		Shell("Notepad.exe " & AreaTrspTxt, AppWinStyle.MaximizedFocus, True, 1000)
JS_Exit: 
		Exit Sub
Fehler: 
		MsgBox1(AreaTrspTxt & vbCrLf & vbCrLf & lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
		FileClose(xF)
		Resume JS_Exit
Fehler2: 
		MsgBox1(using2S(lg(4), CStr(Err.Number), "Notepad.exe") & vbCrLf & "(" & Err.Description & ")", MsgBoxStyle.Exclamation, "")
		Resume JS_Exit
	End Sub
	
	''' <summary>
	''' Recounts the persons in the area while writing one report line per present person: entry
	''' time, card name, time spent so far with daylight-saving correction, and "&lt;!&gt;" when the
	''' area limit is reached. It ends by re-running the head-count check and refreshing the status
	''' bar.
	''' </summary>
	Private Sub Print_StammAreaTrsp(ByVal XF As Integer, ByVal xarea As Integer)
		Dim StammNr As Integer
		Dim StammDesc As String
		Dim xwhere As String
		Dim xorder As String
		Dim xkey As String
		Dim StammMinuten As Integer
		Dim Size As Integer
		Dim RecCount As Integer
		Dim ExecResult As Boolean
		Dim FetchDone As Boolean
		Dim Daten(,) As String
		Dim p As Integer
		Dim Minutes, ho, mi As Integer
		' The fixed-length string pads or cuts the card name to 46 characters, so the following
		' columns line up.
		Dim xKartenName As New VB6.FixedLengthString(46)
		Dim dum As String
		Dim er_d As String
		Dim xSZ As String
		Dim result As Integer
		Dim Is2A As Boolean
		Dim Is2B As Boolean
		
		AreaCtrl_TrspCount(xarea) = 0
		xkey = "quadalin.Stamm_OtherData"
		StammDesc = "StammNr,STOD_I2,STOD_T1,STOD_C2"
		xwhere = using1I("where (STOD_I1=#)", xarea)
		' STOD_I2 holds the minutes written by InsertOrUpdateAreaControl: a limit above 0 or -2
		' means the person is inside, -1 means the person has left.
		xwhere = xwhere & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
		xwhere = xwhere & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
		xorder = "order by STOD_T1,STOD_C2"
		
		RecCount = Get_Count(xkey, xwhere, 0, ExecResult)
		' If Get_Count reports ExecResult, the listing is skipped and only the status bar is
		' refreshed with the count, which has just been reset to 0.
		If ExecResult Then GoTo Update_Count
		If RecCount <> 0 Then
			Size = 4
			' Rows 1..RecCount and columns 1..4 are used; index 0 of both dimensions stays empty.
			ReDim Daten(RecCount, Size)
			If Not ReadXRowsXFields(xkey, StammDesc, xwhere, xorder, _
				Size, RecCount, Daten, IGNORE_ROWNOTFOUND, _
				FetchDone, p, ExecResult, 0) Then
				GoTo Exit_Sub
			End If
			
			For RecNr As Integer = 1 To p
				StammNr = valI(Daten(RecNr, 1))
				StammMinuten = valI(Daten(RecNr, 2))
				er_d = Mid(Daten(RecNr, 3), 1, 19)
				' STOD_C2 is "2A" or "2B" only for passages logged in the doubled October hour, as
				' written by InsertOrUpdateAreaControl.
				Is2A = Daten(RecNr, 4) = "2A"
				Is2B = Daten(RecNr, 4) = "2B"
				incrI(AreaCtrl_TrspCount(xarea), 1)
				
				xKartenName.Value = STAMM.Get_KartenName(StammNr)
				dum = WSQLLINE.DateTimeDbToGr(er_d, False)
				Print(XF, "  " & dum & " - " & xKartenName.Value & " -")
				' Minutes from the stored entry time to the current database time; the block below
				' corrects it when the clock jumped in between.
				Minutes = SelectMinutesToNow(er_d)
				
				xSZ = ""
				If HandleSummerTime Then
					If LastSundayInMarch Then
						If Not SummertimeSwitchedOn Then
							' The switch is taken as done once the wall-clock hour is past 2, and
							' after that it stays latched for the day.
							ho = valI(Mid(TimeString, 1, 2))
							SummertimeSwitchedOn = (ho > 2)
						End If
						'S'Freigabezeit': 2011-03-27 ... 02:40:32 - 'aktuelle Zeit': 2011-03-27 ... 03:02:29 -> SZ
						'S'Freigabezeit': 2011-03-27 ... 02:40:32 - 'aktuelle Zeit': 2011-03-27 ... 02:02:29 -> WZ
						result = SelectMinutesToHour2(er_d)
						If result > 0 Then
							If SummertimeSwitchedOn Then 'SZ
								' After the clock skipped 02:00..02:59, a stay from 01:30 read at
								' 03:10 shows 100 minutes but really lasted 40, so 60 is taken
								' off.
								Minutes = Minutes - 60
								If xLG_PG = 1 Then
									xSZ = " <SZ!>"
								Else
									xSZ = " <DST!>"
								End If
							End If
						End If
					ElseIf LastSundayInOctober Then
						If Not SummertimeSwitchedOff Then
							ho = valI(Mid(TimeString, 1, 2))
							SummertimeSwitchedOff = (ho > 2)
						End If
						result = SelectMinutesToHour2(er_d)
						If result > 0 Then
							'result > 0: er_d > "YYYY-10-30 02:00:00"
							If SummertimeSwitchedOff Then
								' After the clock went back, a stay from 01:30 read at 02:30
								' (second run) shows 60 minutes but really lasted 120, so 60 is
								' added.
								Minutes = Minutes + 60
								If xLG_PG = 1 Then
									xSZ = " <SZ!>"
								Else
									xSZ = " <DST!>"
								End If
							End If
						ElseIf result > -60 Then
							'result < 0: er_d < "YYYY-10-30 02:00:00"
							If SummertimeSwitchedOff Then
								' Only passages tagged 2A, from the first 02:xx run, get the extra
								' hour: entry at 02:30 (2A) read at 02:40 in the second run is 70
								' minutes, not 10. 2B passages are only marked.
								If Is2A Then
									Minutes = Minutes + 60
									If xLG_PG = 1 Then
										xSZ = " <SZ!><2A>"
									Else
										xSZ = " <SZ!><2A>"
									End If
								ElseIf Is2B Then
									If xLG_PG = 1 Then
										xSZ = " <SZ!><2B>"
									Else
										xSZ = " <SZ!><2B>"
									End If
								End If
							End If
						End If
					End If
				End If
				
				' Hours are right-aligned to three characters, so 125 minutes prints as "
				' 2h:05m".
				ho = Minutes \ 60
				mi = Minutes Mod 60
				If ho < 10 Then
					Print(XF, "  " & ho)
				ElseIf ho < 100 Then
					Print(XF, " " & ho)
				Else
					Print(XF, CStr(ho))
				End If
				Print(XF, "h:" & str0(mi, 2) & "m")
				If xSZ <> "" Then
					Print(XF, xSZ)
				End If
				If AreaCtrl_Minutes(xarea) <> 0 Then
					If Minutes >= AreaCtrl_Minutes(xarea) Then
						Print(XF, " <!>")
					End If
				End If
				Print(XF, vbCrLf)
			Next RecNr
		End If
		
		' With dIdx -1 and no passage data, the trigger check only compares the recounted total
		' and sends no host-alive frame.
		Check_TriggerPersons(-1, xarea, 0, 0, False)
' On a read failure the code jumps to Exit_Sub and falls through into Update_Count, so the status
' bar is refreshed on every path.
Exit_Sub: 
		Daten = Nothing
Update_Count: 
		onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
		Daten = Nothing
	End Sub
	
	''' <summary>
	''' More than 99 open popups (stammF_Count &gt; 99) are refused: the alarm is only logged, in
	''' German or English.
	''' </summary>
	Private Sub StartPopup(ByVal StammNr As Integer, ByVal xarea As Integer, ByVal Minuten As Integer, ByVal erDatum As String, ByVal StammDesc As String)
		If stammF_Count > 99 Then
			onlineF.AddToText(StringS("-", 70), 0, False, True)
			If xLG_PG = 1 Then
				Dim Message As String = using2S("FEHLER: Alarmfenster (# - #).!", WSQLLINE.DateTimeDbToGr(erDatum, False), StammDesc)
				onlineF.AddToText(Message, 12, False, True)
				onlineF.AddToText("Mehr als 99 Alarmfenster werden bereits angezeigt.!", 12, False, True)
			Else
				Dim Message As String = using2S("ERROR: Alarm window (# - #).!", WSQLLINE.DateTimeDbToGr(erDatum, False), StammDesc)
				onlineF.AddToText(Message, 12, False, True)
				onlineF.AddToText("More than 99 alarm windows are already displayed.!", 12, False, True)
			End If
			onlineF.AddToText(StringS("-", 70), 0, False, True)
			Exit Sub
		End If
		Dim ActiveCount As Integer = stammF_Count
		Dim popupForm As Form = New stammF
		Dim sMinuten As String
		' Minutes take four characters either way: 90 gives "0090", -8 gives "-008". In this
		' module the negative values come from the callers: -7 from the head-count trigger, -8 and
		' -9 from the double-access checks.
		If Minuten < 0 Then
			sMinuten = "-" & str0(System.Math.Abs(Minuten), 3)
		Else
			sMinuten = str0(Minuten, 4)
		End If
		' All popup data is packed into Tag at fixed widths: six-digit person, two-digit area,
		' four-character minutes, then date and description.
		popupForm.Tag = str0(StammNr, 6) & str0(xarea, 2) & sMinuten & erDatum & StammDesc
		popupForm.Show()
		
		xTimer3(5000, 1) 'gleich etwas warten
		' The loop keeps the UI responsive until stammF_Count differs from its value before Show,
		' or until xTimer3(0, 2) returns True after the xTimer3(5000, 1) call.
		While ActiveCount = stammF_Count 'ActiveCount kleiner = Form kann geschlossen werden
			Application.DoEvents()
			If xTimer3(0, 2) Then Exit While
		End While
		Beep()
		Application.DoEvents()
	End Sub
	
	''' <summary>
	''' Writes a history entry that is not bound to a reader: DeviceNr 0, type and serial fields of
	''' F characters, a dotted description and person 0.
	''' </summary>
	Private Function Write_EventX(ByVal EreignisNr As Integer, ByRef EreignisInfo As String) As Boolean
		Dim xDev As CONFIG.DeviceType
		xDev = New CONFIG.DeviceType
		xDev.Initialize()
		xDev.DeviceNr = 0
		xDev.DeviceTyp1.Value = StringS("F", 2)
		xDev.DeviceTyp2.Value = StringS("F", 2)
		xDev.DeviceSNr.Value = StringS("F", 8)
		xDev.DeviceDesc = ".........."
		Write_EventX = HISTORY.Write_HistoryX(xDev, EreignisNr, AddHk(EreignisInfo), _
			0, False, True, "")
	End Function
	
	''' <summary>
	''' An unknown device number returns True without writing, so callers carry on. A failed name
	''' lookup returns False, which makes callers stop.
	''' </summary>
	Private Function Write_Event(ByVal EreignisNr As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal AreaDesc As String, ByVal erDatumXX As String) As Boolean
		Dim DeviceIdx As Integer = DEVICE1.Get_DeviceIndex(DeviceNr)
		If DeviceIdx = 0 Then
			Write_Event = True
			Exit Function
		End If
		Dim StammDesc As String
		Dim dum As String
		Dim StammDesc_Error As Boolean
		StammDesc = STAMM.Get_NameVorname(StammNr, StammDesc_Error)
		If StammDesc_Error Then Exit Function
		' Names and area descriptions longer than 38 characters are cut to 36 plus "..", so a
		' 45-character name becomes 38 characters.
		If Len(StammDesc) > 38 Then
			dum = Mid(StammDesc, 1, 36) & ".."
			StammDesc = dum
		End If
		If Len(AreaDesc) > 38 Then
			dum = Mid(AreaDesc, 1, 36) & ".."
		Else
			dum = AreaDesc
		End If
		StammDesc = AddHk(Format2(StammDesc, dum))
		
		Write_Event = HISTORY.Write_HistoryX(DEVICE1.xDevice(DeviceIdx), EreignisNr, StammDesc, StammNr, False, True, erDatumXX)
	End Function
	
	''' <summary>
	''' DateString is "MM-dd-yyyy" and weekday 7 is Sunday when the week starts on Monday. A Sunday
	''' in March on day 25 or later must be the last one, because March has 31 days: "03-27-2011"
	''' gives True.
	''' </summary>
	Public Function IsLastSundayInMarch() As Boolean
		Dim dum As Boolean
		If Weekday(Now, FirstDayOfWeek.Monday) = 7 Then
			Dim ds As String = DateString
			If valI(Mid(ds, 1, 2)) = 3 Then
				If valI(Mid(ds, 4, 2)) >= (32 - 7) Then
					dum = True
				End If
			End If
		End If
		IsLastSundayInMarch = dum
	End Function
	
	''' <summary>
	''' Same test for October, which also has 31 days: a Sunday on day 25..31 is the last one.
	''' </summary>
	Public Function IsLastSundayInOctober() As Boolean
		Dim dum As Boolean
		If Weekday(Now, FirstDayOfWeek.Monday) = 7 Then
			Dim ds As String = DateString
			If valI(Mid(ds, 1, 2)) = 10 Then
				If valI(Mid(ds, 4, 2)) >= (32 - 7) Then
					dum = True
				End If
			End If
		End If
		IsLastSundayInOctober = dum
	End Function
	
	''' <summary>
	''' Reads elements 0 to iSize inclusive and stops at the first 0; each value goes through its
	''' decimal text to a byte and then to a character, so {65, 66, 0} gives "AB".
	''' </summary>
	Public Function ShortArrayToString(ByRef iArray() As Short, ByVal iSize As Integer) As String
		Dim dum As String = ""
		Dim i As Integer
		Dim bv As Byte
		For i = 0 To iSize
			If iArray(i) = 0 Then Exit For
			bv = valB(CStr(iArray(i)))
			dum = dum & Chr(bv)
		Next i
		ShortArrayToString = dum
	End Function
	
	''' <summary>
	''' Tags the rows of persons still inside with an entry between 02:00:00 and 02:59:59 today as
	''' "2A". This lets passages from the first October hour-2 run get the extra hour later. Without
	''' area readers it returns True without running SQL.
	''' </summary>
	Private Function UpdateTodayHour2A() As Boolean
		If AreaCtrl_ReaderListAll = "" Then
			UpdateTodayHour2A = True
			Exit Function
		End If
		Dim xkey, d1, d2 As String
		Dim ExecResult As Boolean
		Dim Datum_Gr As String = DateToDB()
		xkey = "update quadalin.Stamm_OtherData set STOD_C2='2A'"
		xkey = xkey & " where (STOD_I1 in (1,2,3,4)) and (STOD_I2 >0)"
		d1 = Convert_DateTime(Datum_Gr & " 02:00:00")
		d2 = Convert_DateTime(Datum_Gr & " 02:59:59")
		xkey = xkey & " and " & using2S("(STOD_T1 between # and #)", d1, d2)
		xkey = xkey & " and (STOD_C1 in (" & AreaCtrl_ReaderListAll & "))"
		UpdateTodayHour2A = SQL_ExecUpdateStatement("quadalin.Stamm_OtherData", "", xkey, IGNORE_ROWNOTFOUND, ExecResult, _
			"", -1, True)
	End Function
	
	''' <summary>
	''' At startup, each area with a PCNT host gets a reset frame. HostOk is forced True so the
	''' frame can go out, and then set False in any case, so the next Check_StammAreaDuration sends
	''' the reset again and follows it with all present persons.
	''' </summary>
	Private Sub Check_PersonsCounterInfo()
		If AreaCtrl_AreaCount = 0 Then Exit Sub
		For xarea As Integer = 1 To AreaCtrl_AreaCount
			If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
				If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
					AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = True
					Send_RemoteHostSX(xarea, alStatEnum.alStammReset, 0, AreaCtrl_IfTriggeredRemoteHost(xarea), "")
					AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = False
				End If
			End If
		Next xarea
	End Sub
	
	''' <summary>
	''' AreaCtrl_ZutLastTime keeps the database time of the previous run, so a gap of about an hour
	''' reveals a clock jump. ControlSummerTime then makes the next run set SendDateTime exactly
	''' once.
	''' </summary>
	Private AreaCtrl_ZutLastTime As String
	Private ControlSummerTime As Boolean
	''' <summary>
	''' Each call first follows the daylight-saving state, then, except with InitSummertime, rescans
	''' every ready area: it counts the persons inside, reports overdue stays once, resyncs PCNT
	''' hosts and re-runs the head-count checks.
	''' </summary>
	Public Sub Check_StammAreaDuration(ByVal InitSummertime As Boolean)
		Dim VorPaU_ZutZeit As String
		Dim dIdx As Integer
		Dim AreaOnlineReset(4) As Boolean
		Dim SendSXdataReset(4) As Boolean
		
		Dim Statement As String
		Dim dum As String
		Dim ds As String = "" 'Senden der Area-Anzahl vorbereiten
		
		Dim xkey As String
		Dim Daten(,) As String
		Dim Size As Integer
		Dim RecCount As Integer
		Dim Feld As String
		Dim p As Integer
		Dim Minutes As Integer
		Dim StammDesc As String
		Dim ExecResult As Boolean
		Dim FetchDone As Boolean
		
		Dim Hour, Min As Integer
		Dim XArea As Integer
		Dim StammNr As Integer
		Dim StammMinuten As Integer
		Dim be_erDatum As String
		Dim locDeviceNr As Integer
		Dim xlang As String
		Dim result As Integer
		
		Dim erIs2A As Boolean
		Dim erIs2B As Boolean
		
		Dim RecExecuted As Boolean
		Dim OkDoStartPopup As Boolean
		Dim AlarmTZone As Integer
		Dim TimeNow As Integer
		
		If HandleSummerTime Then
			If ControlSummerTime Then
				SendDateTime = True
				ControlSummerTime = False
			End If
			If AreaCtrl_ZutLastTime <> "" Then
				Minutes = SelectMinutesToNow(AreaCtrl_ZutLastTime)
				' A gap of exactly one minute is the normal case. Only 51..69 minutes forward or
				' backward, on the right Sunday and within the first five minutes after the
				' switch, is taken as the clock change.
				If Minutes <> 1 Then
					If Minutes > (60 - 10) And Minutes < (60 + 10) Then
						If IsLastSundayInMarch() Then
							'Von 03:00 bis 03:04 !
							VorPaU_ZutZeit = Mid(TimeString, 1, 5)
							If VorPaU_ZutZeit = "03:00" Or VorPaU_ZutZeit = "03:01" Or VorPaU_ZutZeit = "03:02" _
									Or VorPaU_ZutZeit = "03:03" Or VorPaU_ZutZeit = "03:04" Then
								onlineF.AddToText(lg(247), 2, False, True) 'Winterzeit -> Sommerzeit  / 3600
								SummertimeSwitchedOn = True
								ControlSummerTime = True
							End If
						End If
					ElseIf Minutes > (-(60) - 10) And Minutes < (-(60) + 10) Then
						If IsLastSundayInOctober() Then
							VorPaU_ZutZeit = Mid(TimeString, 1, 5)
							'Von 02:00 bis 02:04 !
							If VorPaU_ZutZeit = "02:00" Or VorPaU_ZutZeit = "02:01" Or VorPaU_ZutZeit = "02:02" _
									Or VorPaU_ZutZeit = "02:03" Or VorPaU_ZutZeit = "02:04" Then
								onlineF.AddToText(lg(248), 2, False, True) 'Sommerzeit -> Winterzeit / -3600
								SummertimeSwitchedOff = True
								ControlSummerTime = True
							End If
						End If
					End If
				End If
			End If
		End If
		' The new reference time is stored before the checks below. VorPaU_ZutZeit takes "hh:mm"
		' from positions 12..16 of "yyyy-mm-dd hh:mm:ss".
		AreaCtrl_ZutLastTime = WSQLLINE.DateTimeToDB()
		VorPaU_ZutZeit = Mid(AreaCtrl_ZutLastTime, 12, 5)
		' Daylight-saving handling is enabled only if the system zone's rules for this year start
		' in March at hour 2 and end in October at hour 3. HandleSummerTime is never cleared here.
		If InitSummertime Then
			Dim tzCurrent As TimeZone = TimeZone.CurrentTimeZone
			Dim dltChanges As System.Globalization.DaylightTime = tzCurrent.GetDaylightChanges(Now.Year)
			Dim tStart, tEnd As Date
			tStart = dltChanges.Start
			tEnd = dltChanges.End
			
			Dim tzName As String = tzCurrent.DaylightName
			
			If tStart.Month = 3 And tStart.Hour = 2 Then
				If tEnd.Month = 10 And tEnd.Hour = 3 Then
					dum = using1S(lg(244), tzName)
					onlineF.AddToText(vbTab & dum, 2, False, False)
					HandleSummerTime = True
				End If
			End If
			If HandleSummerTime Then
				Hour = valI(Mid(VorPaU_ZutZeit, 1, 2))
				Min = valI(Mid(VorPaU_ZutZeit, 4, 2))
				If IsLastSundayInMarch() Then
					LastSundayInMarch = True
					If Hour > 2 Then
						SummertimeSwitchedOn = True
						onlineF.AddToText(vbTab & lg(247), 4, False, False)
					End If
				ElseIf IsLastSundayInOctober() Then
					LastSundayInOctober = True
					' Starting in 02:xx on the October Sunday leaves open which run of that hour
					' it is, so only LineStartedInHour2 is set. From 03:00 on, the switch is taken
					' as done.
					If Hour = 2 Then
						LineStartedInHour2 = True
					ElseIf Hour > 2 Then
						SummertimeSwitchedOff = True
						onlineF.AddToText(vbTab & lg(248), 4, False, False)
					End If
					If Hour >= 2 Then
						'Aufenthaltszeit darf nicht kleiner werden!
						'zB. 02:05 wenn 03:00 zur WZ wird, die Zeit auf 01:05 gesetzt
						If AreaCtrl_AreaCount > 0 Then
							For xarea1 As Integer = 1 To AreaCtrl_AreaCount
								If AreaCtrl_Minutes(xarea1) <> 0 Then
									' Min is the number of minutes since the last 03:00: at 02:05
									' it gives 5 - 60 = -55, at 03:10 it gives 10. If an area
									' limit is larger, stays started before the program may be
									' judged wrongly, so a warning and a 5-second pause follow for
									' each such area.
									Min = valI(Mid(VorPaU_ZutZeit, 4, 2)) + ((Hour - 3) * 60)
									If Min < AreaCtrl_Minutes(xarea1) Then
										If xLG_PG = 1 Then
											dum = using2S("Startzeit: # kann falsche Resultate bei Kontroll-Bereich: # erzeugen. <!>", VorPaU_ZutZeit, AreaCtrl_AreaDesc(xarea1))
										Else
											dum = using2S("Start time: # may produce wrong results on Control Area: #. <!>", VorPaU_ZutZeit, AreaCtrl_AreaDesc(xarea1))
										End If
										onlineF.AddToText(vbTab & dum, 12, False, True)
										Beep()
										pause(5000)
									End If
								End If
							Next xarea1
						End If
					End If
				End If
			End If
		End If
		
		If HandleSummerTime Then
			' On a switch day between 01:55 and 01:59 one message shows the minutes left: in March
			' 60 - mm (01:57 gives 3), in October 120 - mm (01:57 gives 63, since that clock goes
			' back at 03:00).
			If VorPaU_ZutZeit = "01:55" Or VorPaU_ZutZeit = "01:56" Or VorPaU_ZutZeit = "01:57" Or VorPaU_ZutZeit = "01:58" Or VorPaU_ZutZeit = "01:59" Then
				If IsLastSundayInMarch() Then
					If SZInfoMessageDone Then
					Else
						Minutes = 60 - valI(Mid(VorPaU_ZutZeit, 4, 2))
						dum = using1I(lg(245), Minutes)
						onlineF.AddToText(dum, 2, False, True)
						SZInfoMessageDone = True
						LastSundayInMarch = True 'bei einem StoR kann es sein, dass beim Start der angezeigte Zustand kurzfristig nicht erkannt wird
					End If
				ElseIf IsLastSundayInOctober() Then
					If SZInfoMessageDone Then
					Else
						Minutes = (60 * 2) - valI(Mid(VorPaU_ZutZeit, 4, 2))
						dum = using1I(lg(246), Minutes)
						onlineF.AddToText(dum, 2, False, True)
						SZInfoMessageDone = True
						LastSundayInOctober = True 'bei einem StoR kann es sein, dass beim Start der angezeigte Zustand kurzfristig nicht erkannt wird
					End If
				End If
			ElseIf LastSundayInOctober Then
				' During 02:xx, a program that saw the pre-switch message knows the run from
				' SummertimeSwitchedOff. One started inside hour 2 tags the earlier passages as 2A
				' once the switch is seen, then marks the second run.
				If Mid(VorPaU_ZutZeit, 1, 2) = "02" Then
					If SZInfoMessageDone Then
						If SummertimeSwitchedOff Then
							RunningHour2A = False
							RunningHour2B = True
						Else
							RunningHour2A = True
							RunningHour2B = False
						End If
					Else
						If SummertimeSwitchedOff Then
							If LineStartedInHour2 And Not RunningHour2B Then
								UpdateTodayHour2A()
								RunningHour2A = False
								RunningHour2B = True
							End If
						End If
					End If
				ElseIf (VorPaU_ZutZeit <> "03:00" And VorPaU_ZutZeit <> "03:01" _
						And VorPaU_ZutZeit <> "03:02" And VorPaU_ZutZeit <> "03:03" _
						And VorPaU_ZutZeit <> "03:04") Then
					' Outside 02:xx and 03:00..03:04 the hour-2 flags and the message flag are
					' reset.
					RunningHour2A = False
					RunningHour2B = False
					SZInfoMessageDone = False
				End If
			End If
		End If
		
		' The startup call only resets the PCNT hosts and scans nothing.
		If InitSummertime Then
			Check_PersonsCounterInfo()
			Exit Sub
		End If
		If AreaCtrl_AreaCount = 0 Then Exit Sub
		'Has AreaCtrl_Minutes() from 1..4, so we skip AreaCtrl_Minutes(0)
		If NoMoreEventsAvailable Then
			For XArea = 1 To AreaCtrl_AreaCount
				AreaOnlineReset(XArea) = True
			Next XArea
		Else
			For XArea = 1 To AreaCtrl_AreaCount
				AreaOnlineReset(XArea) = True
				For dIdx = 1 To DEVICE1.ActiveDevices
					If DEVICE1.xDevice(dIdx).OnlineStatus = -1 Then
						If DEVICE1.xDevice(dIdx).ausgZeit(XArea) = 0 Then 'Gerät ist Eingabe
						ElseIf (DEVICE1.xDevice(dIdx).LowHighLevelDone And &H8) <> 0 Then
						Else
							AreaOnlineReset(XArea) = False
							Exit For
						End If
					End If
				Next dIdx
			Next XArea
		End If
		
		For XArea = 1 To AreaCtrl_AreaCount
			If AreaOnlineReset(XArea) Then 'Abteilungsüberwachung
				' ds collects the ready areas as "1,3" for the SQL "in" clause below.
				If ds = "" Then
					ds = CStr(XArea)
				Else
					ds = ds & "," & CStr(XArea)
				End If
				
				If AreaCtrl_IfTriggeredRemoteHost(XArea).rIPAddr <> "" Then
					If AreaCtrl_IfTriggeredRemoteHost(XArea).xFormat = 2 Then
						' A PCNT host without HostOk gets a reset frame. If that send succeeds,
						' every present person of the area is sent again as an entry further down,
						' so the host's count is rebuilt.
						If Not AreaCtrl_IfTriggeredRemoteHost(XArea).HostOk Then
							AreaCtrl_IfTriggeredRemoteHost(XArea).HostOk = True
							Send_RemoteHostSX(XArea, alStatEnum.alStammReset, 0, AreaCtrl_IfTriggeredRemoteHost(XArea), "")
							If AreaCtrl_IfTriggeredRemoteHost(XArea).HostOk Then
								SendSXdataReset(XArea) = True
							End If
						End If
					End If
				End If
			End If
		Next XArea
		' Without any ready area, the counts and the status bar are left untouched.
		If ds = "" Then Exit Sub
		
		' All four counts are cleared, but only ready areas are recounted, so the others show 0
		' until a later scan includes them.
		Array.Clear(AreaCtrl_TrspCount, 0, AreaCtrl_TrspCount.Length)
		Feld = "quadalin.Stamm_OtherData"
		StammDesc = "StammNr,STOD_I1,STOD_I2,STOD_T1,STOD_C1,STOD_C2"
		xkey = ""
		' Empty xkey means no ORDER BY; the rows come in whatever order the database returns.
		Statement = using1S("where (STOD_I1 in (#))", ds)
		Statement = Statement & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
		Statement = Statement & " and (STOD_C1 in (" & AreaCtrl_ReaderListAll & "))"
		
		RecCount = Get_Count(Feld, Statement, 0, ExecResult)
		If Not ExecResult Then
			If RecCount <> 0 Then
				Size = 6
				ReDim Daten(RecCount, Size)
				If Not ReadXRowsXFields(Feld, StammDesc, Statement, xkey, Size, RecCount, Daten, IGNORE_ROWNOTFOUND, _
					FetchDone, p, ExecResult, 0) Then
					GoTo Exit_Sub
				End If
				For RecNr As Integer = 1 To p
					StammNr = valI(Daten(RecNr, 1))
					XArea = valI(Daten(RecNr, 2))
					StammMinuten = valI(Daten(RecNr, 3))
					be_erDatum = Mid(Daten(RecNr, 4), 1, 19)
					locDeviceNr = valI(Daten(RecNr, 5))
					erIs2A = Daten(RecNr, 6) = "2A"
					erIs2B = Daten(RecNr, 6) = "2B"
					' Rows with an area number outside 1..4 are skipped entirely.
					If XArea >= 1 And XArea <= 4 Then
						incrI(AreaCtrl_TrspCount(XArea), 1)
						' -2 (no limit, or already reported) is counted but never checked for
						' overstay.
						If StammMinuten <> -2 Then '-2: Keine Beschränkung gesetzt!
							xlang = AreaCtrl_AreaDesc(XArea)
							Minutes = SelectMinutesToNow(be_erDatum)
							
							If HandleSummerTime Then
								If LastSundayInMarch Then
									If Not SummertimeSwitchedOn Then
										Hour = valI(Mid(TimeString, 1, 2))
										SummertimeSwitchedOn = (Hour > 2)
									End If
									result = SelectMinutesToHour2(be_erDatum)
									If result > 0 Then
										If SummertimeSwitchedOn Then 'SZ
											Minutes = Minutes - 60
										End If
									End If
								ElseIf LastSundayInOctober Then
									If Not SummertimeSwitchedOff Then
										Hour = valI(Mid(TimeString, 1, 2))
										SummertimeSwitchedOff = (Hour > 2)
									End If
									result = SelectMinutesToHour2(be_erDatum)
									If result > 0 Then
										'result > 0: be_erDatum > "YYYY-10-30 02:00:00"
										If SummertimeSwitchedOff Then
											Minutes = Minutes + 60
										End If
									ElseIf result > -60 Then
										'result < 0: be_erDatum < "YYYY-10-30 02:00:00"
										If SummertimeSwitchedOff Then
											If erIs2A Then
												Minutes = Minutes + 60
											End If
										End If
									End If
								End If
							End If
							
							' Overstay reaches its limit: a log line and history event 229 are
							' written, then InsertOrUpdateAreaControl with dIdx -1 sets STOD_I2 to
							' -2, so the same stay is reported only once. A failure of either
							' jumps past the commit.
							If Minutes >= StammMinuten Then
								xkey = STAMM.Get_KartenName(StammNr)
								Hour = StammMinuten \ 60
								Min = StammMinuten Mod 60
								dum = lg(177) & ": >>> "
								dum = dum & str0(Hour, 2) & ":" & str0(Min, 2) & " <<< "
								dum = dum & WSQLLINE.DateTimeDbToGr(be_erDatum, False) & "  >>> "
								dum = dum & xlang & " - " & xkey
								onlineF.AddToText(dum, 12, False, True)
								
								If Write_Event(229, locDeviceNr, StammNr, xlang, "") = False Then
									GoTo Exit_Sub
								End If
								
								' The current time goes in as the event date; in area-control mode
								' InsertOrUpdateAreaControl leaves STOD_T1 unchanged, so the
								' original entry time is kept.
								dum = Left(XDtDb(False), 19)
								If InsertOrUpdateAreaControl(dum, -1, XArea, locDeviceNr, StammNr, -1) = False Then
									GoTo Exit_Sub
								End If
								
								RecExecuted = True
								If AreaCtrl_TimeOver(XArea) Then
									OkDoStartPopup = True
									AlarmTZone = AreaCtrl_TimeOverTZone(XArea)
									' AlarmTZone 0 keeps OkDoStartPopup True, so the popup always
									' opens.
									If AlarmTZone <> 0 Then 'TZone <> 0 => active immer (-31..-01), tzone=0 => never (0), active (01..31)
										TimeToSeconds(TimeNow)
										OkDoStartPopup = Check_TimezoneActive(AlarmTZone, TimeNow)
									End If
									If OkDoStartPopup Then
										StartPopup(StammNr, XArea, StammMinuten, dum, xkey)
									Else
										' ds is no longer needed as the area list here and is
										' reused for the suppressed-alarm message.
										ds = lg(215) & " >>> " & lg(165) & ": " & CStr(AlarmTZone)
										ds = using1S(lg(94), ds)
										onlineF.AddToText(ds, 2, False, True)
									End If
								End If
								
								If AreaCtrl_TimeOverRemoteHost(XArea).rIPAddr <> "" Then
									Send_RemoteHostSX(XArea, alStatEnum.alTimeOver, _
										StammNr, AreaCtrl_TimeOverRemoteHost(XArea), "")
								End If
							End If
						End If
						' After a successful reset each present person, including -2 rows, is
						' resent as an entry with the original time, and the A field carries the
						' count reached so far in this loop.
						If SendSXdataReset(XArea) Then
							If AreaCtrl_IfTriggeredRemoteHost(XArea).rIPAddr <> "" Then
								If AreaCtrl_IfTriggeredRemoteHost(XArea).xFormat = 2 Then
									'Sendet Personenanzahl, hier AreaReset
									Send_RemoteHostSX(XArea, alStatEnum.alStammEntry, StammNr, AreaCtrl_IfTriggeredRemoteHost(XArea), _
										be_erDatum)
								End If
							End If
						End If
					End If
				Next RecNr
				' Commit only after at least one overstay update; a failed commit only beeps.
				If RecExecuted Then
					If Commit() = False Then Beep()
				End If
			End If
			For XArea = 1 To AreaCtrl_AreaCount
				' A host-alive frame is requested only for areas without a data reset in this run.
				' This loop is skipped when the count query fails.
				Check_TriggerPersons(-1, XArea, 0, 0, SendSXdataReset(XArea) = False)
			Next XArea
Exit_Sub: 
			Daten = Nothing
		End If
		
		' All four status bar counters are refreshed, including hidden and unscanned areas.
		For XArea = 1 To 4
			onlineF.stb2.Items(2 + XArea).Text = CStr(AreaCtrl_TrspCount(XArea))
		Next XArea
		Daten = Nothing
	End Sub
	
	''' <summary>
	''' Rebuilds all area settings from scratch: state and device flags are cleared first, so a
	''' missing main description or a device count of 0 leaves every area switched off. Every path
	''' returns True; problems only show up as INI error lines.
	''' </summary>
	Public Function CheckForAreaInOutDevices(ByVal DeviceCnt As Integer, ByVal ShowInfo As Boolean) As Boolean
		Dim dum As String
		Dim Datenx() As String
		Dim z As Integer
		Dim xarea As Integer
		Dim IPAddr1 As String
		Dim Port As Integer
		Dim Info As String
		Dim Infox As String
		Dim valx As String
		Dim dIdx As Integer
		Dim IP_Com1 As IP_FCT
		Dim DeviceFound As Boolean
		Dim measureI As Integer
		Dim measureM As Integer
		Dim xstr As String
		Dim x1str As String
		Dim AreaSec As String
		Dim AreaKey As String
		Dim AreaText As String
		Dim AreaDesc As String
		Dim NumVal As Integer
		Dim VCompare As String
		
		AreaCtrl_AreaCount = 0
		Array.Clear(AreaCtrl_AreaDesc, 0, AreaCtrl_AreaDesc.Length)
		Array.Clear(AreaCtrl_Minutes, 0, AreaCtrl_Minutes.Length)
		Array.Clear(AreaCtrl_TriggerMode, 0, AreaCtrl_TriggerMode.Length)
		Array.Clear(AreaCtrl_TriggerPersons, 0, AreaCtrl_TriggerPersons.Length)
		Array.Clear(AreaCtrl_DoubleAccess, 0, AreaCtrl_DoubleAccess.Length)
		Array.Clear(AreaCtrl_TimeOver, 0, AreaCtrl_TimeOver.Length)
		Array.Clear(AreaCtrl_IfTriggered, 0, AreaCtrl_IfTriggered.Length)
		Array.Clear(AreaCtrl_DoubleAccessTZone, 0, AreaCtrl_DoubleAccessTZone.Length)
		Array.Clear(AreaCtrl_TimeOverTZone, 0, AreaCtrl_TimeOverTZone.Length)
		Array.Clear(AreaCtrl_IfTriggeredTZone, 0, AreaCtrl_IfTriggeredTZone.Length)
		Array.Clear(AreaCtrl_DoubleAccessRemoteHost, 0, AreaCtrl_DoubleAccessRemoteHost.Length)
		Array.Clear(AreaCtrl_TimeOverRemoteHost, 0, AreaCtrl_TimeOverRemoteHost.Length)
		Array.Clear(AreaCtrl_IfTriggeredRemoteHost, 0, AreaCtrl_IfTriggeredRemoteHost.Length)
		Array.Clear(AreaCtrl_NoConnectionRemoteHost, 0, AreaCtrl_NoConnectionRemoteHost.Length)
		Array.Clear(AreaCtrl_ReaderList, 0, AreaCtrl_ReaderList.Length)
		AreaCtrl_ReaderListAll = ""
		
		If DeviceCnt = 0 Then
			CheckForAreaInOutDevices = True
			Exit Function
		End If
		
		For z = 1 To DeviceCnt
			' Only devices 1..DeviceCnt are cleared, so DeviceCnt must not exceed the size of
			' DEVICE1.xDevice.
			Array.Clear(DEVICE1.xDevice(z).eingang, 0, DEVICE1.xDevice(z).eingang.Length)
			Array.Clear(DEVICE1.xDevice(z).ausgang, 0, DEVICE1.xDevice(z).ausgang.Length)
			Array.Clear(DEVICE1.xDevice(z).ausgZeit, 0, DEVICE1.xDevice(z).ausgZeit.Length)
		Next z
		
		AreaSec = INISEC_AREA_XX
		AreaKey = INI_AreaControlMainDescription
		AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
		' Without a main description no area is read at all.
		If AreaText = "" Then
			Return True
		End If
		AreaText = CheckSql(AreaText)
		
		If ShowInfo Then
			onlineF.AddToText(vbTab & AreaText, 2, False, False)
		Else
			If DebugOn Then
				onlineF.AddToText(vbTab & AreaText, 5, False, False)
			End If
		End If
		
		For xarea = 1 To 4
			AreaSec = INISEC_AREA & str0(xarea, 2)
			xstr = ""
			DeviceFound = False
			
			AreaKey = INI_AreaDescription
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			If AreaText = "" OrElse AreaText = INIENTRY_NOAREA Then
				Continue For
			End If
			AreaDesc = CheckSql(AreaText)
			AreaCtrl_AreaDesc(xarea) = AreaDesc
			AreaKey = INI_AlarmDoubleAccess
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_DoubleAccess(xarea) = (AreaText = "1")
			AreaKey = INI_AlarmTimeOver
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_TimeOver(xarea) = (AreaText = "1")
			AreaKey = INI_AlarmIfTriggered
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_IfTriggered(xarea) = (AreaText = "1")
			
			AreaKey = INI_AlarmDoubleAccessTZone
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_DoubleAccessTZone(xarea) = valI(AreaText)
			AreaKey = INI_AlarmTimeOverTZone
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_TimeOverTZone(xarea) = valI(AreaText)
			AreaKey = INI_AlarmIfTriggeredTZone
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			AreaCtrl_IfTriggeredTZone(xarea) = valI(AreaText)
			
			AreaKey = INI_TimeDuration 'value: hhmm
			AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
			' A missing or invalid TimeDuration skips the rest of the section (trigger, hosts and
			' readers), so that area gets no readers and is not counted.
			If AreaText = "" Then
				DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
			ElseIf Not IsNumeric(AreaText) Or Len(AreaText) > 4 Then
				DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
			Else
				NumVal = valI(AreaText)
				' -2 means no limit: Minutes stays 0, and the entry readers get ausgZeit -2, so
				' their rows are never checked for overstay.
				If NumVal = -2 Then
					AreaCtrl_Minutes(xarea) = 0
					Info = AreaDesc & " - " & lg(210) & ": " & "00:00"
					measureM = 0
					measureI = -2
				Else
					' Values are clamped before the split: "2500" becomes 2000, i.e. 20 h = 1200
					' minutes; "0090" gives 0 h plus 90 minutes, since the minute part is not
					' limited to 59; "0" becomes 1 minute.
					If NumVal < 1 Then
						NumVal = 1
					ElseIf NumVal > 2000 Then
						NumVal = 2000
					End If
					AreaText = str0(NumVal, 4)
					measureM = valI(Mid(AreaText, 1, 2))
					measureI = valI(Mid(AreaText, 3, 2))
					measureI = measureI + (measureM * 60)
					AreaCtrl_Minutes(xarea) = measureI
					Info = AreaDesc & " - " & lg(210) & ": " & hm60(measureI)
				End If
				AreaKey = INI_TriggerPersons 'value: < 0000 ; > 0000 ; -1 ; 0000
				AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
				VCompare = AreaText
				If VCompare = "" Then VCompare = "-1"
				' "<0003" gives mode 1 and 3, ">0010" gives mode 2 and 10, "0000" gives mode 0 and
				' 0. A missing entry becomes -1, which passes the checks but disables the trigger.
				If Left(VCompare, 1) = "<" Then
					AreaCtrl_TriggerMode(xarea) = 1
					VCompare = Mid(VCompare, 2)
				ElseIf Left(VCompare, 1) = ">" Then
					AreaCtrl_TriggerMode(xarea) = 2
					VCompare = Mid(VCompare, 2)
				Else
					AreaCtrl_TriggerMode(xarea) = 0
				End If
				' An invalid TriggerPersons value also skips the hosts and readers of this area.
				If Not IsNumeric(VCompare) Or Len(VCompare) > 4 Then
					DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, VCompare)
				Else
					AreaCtrl_TriggerPersons(xarea) = valI(VCompare)
					If AreaCtrl_TriggerPersons(xarea) >= 0 Then
						Info = Info & " / " & lg(213) & " " & AreaText & " " & lg(214)
					End If
					If ShowInfo Then
						onlineF.AddToText(vbTab & Info, 1, False, False)
					Else
						If DebugOn Then
							onlineF.AddToText(vbTab & Info, 5, False, False)
						End If
					End If
					
					IPAddr1 = ""
					Port = 0
					
					AreaKey = INI_AlarmDoubleAccessRemoteHost
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						' The entry must split into exactly three parts, the address must resolve,
						' the port must be numeric and the format must be RSL5; any failure clears
						' IPAddr1.
						Datenx = Split(AreaText, ":", -1, CompareMethod.Text)
						If UBound(Datenx) = 2 Then
							If IP_Com1 Is Nothing Then
								IP_Com1 = New IP_FCT
							End If
							dum = Datenx(0)
							IPAddr1 = IP_Com1.Get_RemoteIP(dum, 0)
							If IPAddr1 <> "" Then
								dum = Datenx(1)
								If IsNumeric(dum) Then
									Port = valI(dum)
									dum = Datenx(2)
									If dum = IPFormat_RSL5 Then
										AreaCtrl_DoubleAccessRemoteHost(xarea).rIPAddr = IPAddr1
										AreaCtrl_DoubleAccessRemoteHost(xarea).rPort = Port
										AreaCtrl_DoubleAccessRemoteHost(xarea).xFormat = 1
									Else
										IPAddr1 = ""
									End If
									If IPAddr1 <> "" Then
										x1str = AreaDesc & " - " & lg(224) & " / " & lg(226)
										x1str = x1str & " -> Alarm an Host:"
										x1str = x1str & IPAddr1 & " - Port: " & CStr(Port) & " "
										x1str = x1str & "(" & Datenx(2) & ")"
										If ShowInfo Then
											onlineF.AddToText(vbTab & x1str, 1, False, False)
										Else
											If DebugOn Then
												onlineF.AddToText(vbTab & x1str, 5, False, False)
											End If
										End If
									End If
								End If
							End If
						End If
						' The error line also appears for a stored host whose port is outside
						' 1..32767.
						If IPAddr1 = "" Or Port < 1 Or Port > 32767 Then
							DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
						End If
					End If
					
					IPAddr1 = ""
					Port = 0
					
					AreaKey = INI_AlarmTimeOverRemoteHost
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						Datenx = Split(AreaText, ":", -1, CompareMethod.Text)
						If UBound(Datenx) = 2 Then
							If IP_Com1 Is Nothing Then
								IP_Com1 = New IP_FCT
							End If
							dum = Datenx(0)
							IPAddr1 = IP_Com1.Get_RemoteIP(dum, 0)
							If IPAddr1 <> "" Then
								dum = Datenx(1)
								If IsNumeric(dum) Then
									Port = valI(dum)
									dum = Datenx(2)
									If dum = IPFormat_RSL5 Then
										AreaCtrl_TimeOverRemoteHost(xarea).rIPAddr = IPAddr1
										AreaCtrl_TimeOverRemoteHost(xarea).rPort = Port
										AreaCtrl_TimeOverRemoteHost(xarea).xFormat = 1
									Else
										IPAddr1 = ""
									End If
									If IPAddr1 <> "" Then
										x1str = AreaDesc & " - " & lg(209) & " > "
										x1str = x1str & hm60(AreaCtrl_Minutes(xarea)) & " -> Alarm an Host:"
										x1str = x1str & IPAddr1 & " - Port: " & CStr(Port) & " "
										x1str = x1str & "(" & Datenx(2) & ")"
										If ShowInfo Then
											onlineF.AddToText(vbTab & x1str, 1, False, False)
										Else
											If DebugOn Then
												onlineF.AddToText(vbTab & x1str, 5, False, False)
											End If
										End If
										x1str = AreaDesc & " - Lesung erfolgt: Zutritt / Austritt"
										x1str = x1str & " -> Alarm an Host:"
										x1str = x1str & IPAddr1 & " - Port: " & CStr(Port) & " "
										x1str = x1str & "(" & Datenx(2) & ")"
										If ShowInfo Then
											onlineF.AddToText(vbTab & x1str, 1, False, False)
										Else
											If DebugOn Then
												onlineF.AddToText(vbTab & x1str, 5, False, False)
											End If
										End If
									End If
								End If
							End If
						End If
						If IPAddr1 = "" Or Port < 1 Or Port > 32767 Then
							DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
						End If
					End If
					
					IPAddr1 = ""
					Port = 0
					
					AreaKey = INI_AlarmIfTriggeredRemoteHost
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						Datenx = Split(AreaText, ":", -1, CompareMethod.Text)
						If UBound(Datenx) = 2 Then
							If IP_Com1 Is Nothing Then
								IP_Com1 = New IP_FCT
							End If
							dum = Datenx(0)
							IPAddr1 = IP_Com1.Get_RemoteIP(dum, 0)
							If IPAddr1 <> "" Then
								dum = Datenx(1)
								If IsNumeric(dum) Then
									Port = valI(dum)
									dum = Datenx(2)
									If dum = IPFormat_RSL5 Then
										AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr = IPAddr1
										AreaCtrl_IfTriggeredRemoteHost(xarea).rPort = Port
										AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 1
									ElseIf dum = IPFormat_PCNT Then
										AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr = IPAddr1
										AreaCtrl_IfTriggeredRemoteHost(xarea).rPort = Port
										AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2
									Else
										IPAddr1 = ""
									End If
									If IPAddr1 <> "" Then
										If AreaCtrl_TriggerMode(xarea) = 1 Then
											valx = "<"
										ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
											valx = ">"
										Else
											valx = ""
										End If
										If dum = IPFormat_PCNT Then
											x1str = AreaDesc & " - " & lg(214)
											x1str = x1str & " -> Info -> Host:"
										Else
											x1str = AreaDesc & " - " & lg(212) & " " & valx & CStr(AreaCtrl_TriggerPersons(xarea))
											x1str = x1str & " -> Alarm an Host:"
										End If
										x1str = x1str & IPAddr1 & " - Port: " & CStr(Port) & " "
										x1str = x1str & "(" & Datenx(2) & ")"
										If ShowInfo Then
											onlineF.AddToText(vbTab & x1str, 1, False, False)
										Else
											If DebugOn Then
												onlineF.AddToText(vbTab & x1str, 5, False, False)
											End If
										End If
									End If
								End If
							End If
						End If
						If IPAddr1 = "" Or Port < 1 Or Port > 32767 Then
							DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
						End If
					End If
					
					IPAddr1 = ""
					Port = 0
					
					AreaKey = INI_AlarmNoConnectionRemoteHost
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						Datenx = Split(AreaText, ":", -1, CompareMethod.Text)
						If UBound(Datenx) = 2 Then
							If IP_Com1 Is Nothing Then
								IP_Com1 = New IP_FCT
							End If
							dum = Datenx(0)
							IPAddr1 = IP_Com1.Get_RemoteIP(dum, 0)
							If IPAddr1 <> "" Then
								dum = Datenx(1)
								If IsNumeric(dum) Then
									Port = valI(dum)
									dum = Datenx(2)
									If dum = IPFormat_RSL5 Then
										AreaCtrl_NoConnectionRemoteHost(xarea).rIPAddr = IPAddr1
										AreaCtrl_NoConnectionRemoteHost(xarea).rPort = Port
										AreaCtrl_NoConnectionRemoteHost(xarea).xFormat = 1
									Else
										IPAddr1 = ""
									End If
									If IPAddr1 <> "" Then
										x1str = AreaDesc & " - " & using1S(lg(96), leser)
										x1str = x1str & " -> Alarm an Host:"
										x1str = x1str & IPAddr1 & " - Port: " & CStr(Port) & " "
										x1str = x1str & "(" & Datenx(2) & ")"
										If ShowInfo Then
											onlineF.AddToText(vbTab & x1str, 1, False, False)
										Else
											If DebugOn Then
												onlineF.AddToText(vbTab & x1str, 5, False, False)
											End If
										End If
									End If
								End If
							End If
						End If
						If IPAddr1 = "" Or Port < 1 Or Port > 32767 Then
							DisplayIniFileError(LINE_Inifile, AreaSec, AreaKey, AreaText)
						End If
					End If
					
					AreaKey = INI_InDeviceID
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						Datenx = Split(AreaText, ",", -1, CompareMethod.Text)
						' Only five-digit numbers are matched, and unknown numbers are skipped
						' without a message. The first matching device gets the area's limit (or
						' -2) in ausgZeit, is marked as an entry reader and is added to the quoted
						' reader list.
						For z = 0 To UBound(Datenx)
							If IsNumeric(Datenx(z)) AndAlso Len(Datenx(z)) = 5 Then
								For dIdx = 1 To DeviceCnt
									If DEVICE1.xDevice(dIdx).DeviceNr = valI(Datenx(z)) Then
										DEVICE1.xDevice(dIdx).ausgZeit(xarea) = measureI
										If xstr = "" Then
											xstr = AreaDesc & " - " & Chr(185) & lg(178) & ": " & DEVICE1.LeserNameX(DEVICE1.xDevice(dIdx))
										Else
											xstr = xstr & " - " & DEVICE1.LeserNameX(DEVICE1.xDevice(dIdx))
										End If
										' After startup the device's CheckForMsg is recomputed: 0
										' for Mifare devices and 2 otherwise, with bit 1 added for
										' types "11", "12" and "13".
										If Not SystemStart Then
											If MIFARE1.IsMifareDevice(DEVICE1.xDevice(dIdx).DeviceTyp2.Value) Then
												DEVICE1.xDevice(dIdx).CheckForMsg = 0
											Else
												DEVICE1.xDevice(dIdx).CheckForMsg = 2
											End If
											Select Case DEVICE1.xDevice(dIdx).DeviceTyp1.Value
												Case "11", "12", "13"
													DEVICE1.xDevice(dIdx).CheckForMsg = DEVICE1.xDevice(dIdx).CheckForMsg Or 1
											End Select
										End If
										DEVICE1.xDevice(dIdx).eingang(xarea) = True
										AreaCtrl_ReaderList(xarea) = AddByComma1(AreaCtrl_ReaderList(xarea), _
											AddHk(CStr(DEVICE1.xDevice(dIdx).DeviceNr)))
										DeviceFound = True
										Exit For
									End If
								Next
							End If
						Next z
					End If
					If xstr <> "" Then
						If ShowInfo Then
							onlineF.AddToText(vbTab & xstr, 0, False, False)
						Else
							If DebugOn Then
								onlineF.AddToText(vbTab & xstr, 5, False, False)
							End If
						End If
					End If
					
					Infox = ""
					AreaKey = INI_OutDeviceID
					AreaText = SearchIniString(LINE_Inifile, AreaSec, AreaKey, "")
					If AreaText <> "" Then
						Datenx = Split(AreaText, ",", -1, CompareMethod.Text)
						For z = 0 To UBound(Datenx)
							If IsNumeric(Datenx(z)) AndAlso Len(Datenx(z)) = 5 Then
								For dIdx = 1 To DeviceCnt
									If DEVICE1.xDevice(dIdx).DeviceNr = valI(Datenx(z)) Then
										' ausgZeit -1 marks an exit reader;
										' InsertOrUpdateAreaControl stores this as STOD_I2, which
										' means the person has left.
										DEVICE1.xDevice(dIdx).ausgZeit(xarea) = -1
										If Infox = "" Then
											Infox = AreaDesc & " - " & Chr(178) & lg(179) & ": " & DEVICE1.LeserNameX(DEVICE1.xDevice(dIdx))
										Else
											Infox = Infox & " - " & DEVICE1.LeserNameX(DEVICE1.xDevice(dIdx))
										End If
										If Not SystemStart Then
											If MIFARE1.IsMifareDevice(DEVICE1.xDevice(dIdx).DeviceTyp2.Value) Then
												DEVICE1.xDevice(dIdx).CheckForMsg = 0
											Else
												DEVICE1.xDevice(dIdx).CheckForMsg = 2
											End If
											Select Case DEVICE1.xDevice(dIdx).DeviceTyp1.Value
												Case "11", "12", "13"
													DEVICE1.xDevice(dIdx).CheckForMsg = DEVICE1.xDevice(dIdx).CheckForMsg Or 1
											End Select
										End If
										DEVICE1.xDevice(dIdx).ausgang(xarea) = True
										AreaCtrl_ReaderList(xarea) = AddByComma1(AreaCtrl_ReaderList(xarea), _
											AddHk(CStr(DEVICE1.xDevice(dIdx).DeviceNr)))
										DeviceFound = True
										Exit For
									End If
								Next
							End If
						Next z
					End If
					If Infox <> "" Then
						If ShowInfo Then
							onlineF.AddToText(vbTab & Infox, 0, False, False)
						Else
							If DebugOn Then
								onlineF.AddToText(vbTab & Infox, 5, False, False)
							End If
						End If
					End If
					
					' A configured area counts only if at least one reader matched;
					' AreaCtrl_AreaCount ends as the highest such area number.
					If DeviceFound Then
						AreaCtrl_AreaCount = xarea
					End If
				End If
			End If
		Next xarea
		
		For xarea = 1 To 4
			' Status bar items for areas above AreaCtrl_AreaCount are hidden, and visible ones get
			' the area description as tooltip.
			onlineF.stb2.Items(2 + xarea).Visible = (xarea <= AreaCtrl_AreaCount)
			If onlineF.stb2.Items(2 + xarea).Visible Then
				onlineF.stb2.Items(2 + xarea).ToolTipText = " " & lg(198) & " " & CStr(xarea) & ": " & AreaCtrl_AreaDesc(xarea) & " "
			End If
		Next xarea
		
		For xarea = 1 To 4
			If AreaCtrl_ReaderList(xarea) = "" Then
				AreaCtrl_ReaderList(xarea) = "''"
			Else
				AreaCtrl_ReaderListAll = AddByComma1(AreaCtrl_ReaderListAll, _
						AreaCtrl_ReaderList(xarea))
			End If
		Next xarea
		If Not IP_Com1 Is Nothing Then IP_Com1 = Nothing
		CheckForAreaInOutDevices = True
	End Function
	
	''' <summary>
	''' Finds the most recent row of the area, by STOD_T1 descending and limited to one row, whose
	''' status fits the trigger direction. It returns its time, reader and person, or zeros when
	''' none exists. DbError is only ever set True, so the caller must start with False.
	''' </summary>
	Private Sub Get_CtrlArea_LastAccessDevice(ByVal xarea As Integer, ByVal TriggeredNow As Boolean, ByRef erDatumXX As String, ByRef DeviceNr As Integer, ByRef StammNr As Integer, ByRef DbError As Boolean)
		Dim p As Integer
		Dim xkey As String
		Dim Daten(,) As String
		Dim Size As Integer
		Dim RecCount As Integer
		Dim Feld As String
		Dim dum As String
		Dim xorder As String
		Dim ExecResult As Boolean
		Dim Trigger1 As Boolean
		Dim Trigger2 As Boolean
		erDatumXX = ""
		DeviceNr = 0
		StammNr = 0
		' Trigger1 selects persons inside, Trigger2 persons who left. With "<0003" a drop to 2 was
		' caused by someone leaving, so the latest exit row is wanted; with ">" the latest entry.
		' Mode 0 with limit 0 behaves like "<", and any other limit takes the latest row of either
		' kind.
		If AreaCtrl_TriggerMode(xarea) = 1 Then
			'TriggerPersons_01=<0003
			If TriggeredNow Then
				Trigger2 = True
			Else
				Trigger1 = True
			End If
		ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
			If TriggeredNow Then
				Trigger1 = True
			Else
				Trigger2 = True
			End If
		ElseIf AreaCtrl_TriggerPersons(xarea) = 0 Then 'TriggerPersons_01=0000  / TriggerPersons_01=0
			If TriggeredNow Then
				Trigger2 = True
			Else
				Trigger1 = True
			End If
		Else
			Trigger1 = True
			Trigger2 = True
		End If
		
		xkey = "quadalin.Stamm_OtherData"
		dum = "StammNr,STOD_T1,STOD_C1"
		Feld = using1I("where (STOD_I1=#)", xarea)
		xorder = "order by STOD_T1 desc"
		If Trigger1 And Trigger2 Then
			Feld = Feld & " and (STOD_I2 <> 0)"
		ElseIf Trigger1 Then
			Feld = Feld & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
		Else
			Feld = Feld & " and (STOD_I2 = -1)"
		End If
		Feld = Feld & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
		
		RecCount = 1
		Size = 3
		ReDim Daten(RecCount, Size)
		Dim EmtyResultErrorMsg As Boolean
		If ReadXRowsXFields(xkey, dum, Feld, xorder, _
			Size, RecCount, Daten, IGNORE_ROWNOTFOUND, _
			EmtyResultErrorMsg, p, ExecResult, 0) Then
			
			If p > 0 Then
				erDatumXX = Daten(1, 2)
				DeviceNr = valI(Daten(1, 3))
				StammNr = valI(Daten(1, 1))
			End If
			
		Else
			DbError = True
		End If
		Daten = Nothing
	End Sub
	
	''' <summary>
	''' Compares the head count with the area's TriggerPersons and acts only when the state changes:
	''' history event 230 or 231, a popup, and a frame to the IfTriggered host. Before that, a PCNT
	''' host gets the passage or a host-alive frame.
	''' </summary>
	Private Sub Check_TriggerPersons(ByVal dIdx As Integer, ByVal xarea As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal SendHostAlive As Boolean)
		Dim Beep As Boolean
		Dim DoAction As Boolean
		Dim Dtime As String
		Dim erDatumXX As String = ""
		Dim Idx As Integer
		Dim DbError As Boolean
		Dim dum As String
		Dim StammName As String
		Dim VCompare As String
		Dim testboolean As Boolean
		Dim newValueKey As String
		Dim oldValue As String
		Dim TimeNow As Integer
		
		' A negative TriggerPersons ends here, so PCNT frames are also never sent for such an
		' area.
		If AreaCtrl_TriggerPersons(xarea) < 0 Then
			CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.SunkenOuter
			Exit Sub
		End If
		
		' If any online reader of the area still lacks bit &H8 in LowHighLevelDone, the border
		' shows Adjust and nothing is evaluated, the same readiness rule as the scan uses.
		For Idx = 1 To DEVICE1.ActiveDevices
			If DEVICE1.xDevice(Idx).OnlineStatus = -1 Then
				If DEVICE1.xDevice(Idx).ausgZeit(xarea) = 0 Then	'Gerät ist Eingabe
				ElseIf (DEVICE1.xDevice(Idx).LowHighLevelDone And &H8) <> 0 Then
				Else
					CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.Adjust
					Exit Sub
				End If
			End If
		Next Idx
		
		If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
			If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
				' A real passage sends P+ when the device is an entry reader of the area and P-
				' otherwise; without a passage, "A?" goes out only when SendHostAlive is set.
				If DeviceNr > 0 And StammNr > 0 And dIdx > 0 Then
					If DEVICE1.xDevice(dIdx).eingang(xarea) Then
						Send_RemoteHostSX(xarea, alStatEnum.alStammEntry, StammNr, _
								AreaCtrl_IfTriggeredRemoteHost(xarea), "")
					Else
						Send_RemoteHostSX(xarea, alStatEnum.alStammExit, StammNr, _
								AreaCtrl_IfTriggeredRemoteHost(xarea), "")
					End If
				ElseIf SendHostAlive Then
					Send_RemoteHostSX(xarea, alStatEnum.alHostAlive, StammNr, _
							AreaCtrl_IfTriggeredRemoteHost(xarea), "")
				End If
			End If
		End If
		
		' Beep, a local Boolean here, is True when the condition is met: with "<0003" and 2
		' persons, 2 < 3 is True; mode 0 needs exact equality.
		If AreaCtrl_TriggerMode(xarea) = 1 Then
			'TriggerPersons_01=<0003
			Beep = AreaCtrl_TrspCount(xarea) < AreaCtrl_TriggerPersons(xarea)
			VCompare = "<"
		ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
			Beep = AreaCtrl_TrspCount(xarea) > AreaCtrl_TriggerPersons(xarea)
			VCompare = ">"
		Else
			Beep = AreaCtrl_TrspCount(xarea) = AreaCtrl_TriggerPersons(xarea)
			VCompare = ""
		End If
		
		DoAction = False
		dum = AreaCtrl_AreaDesc(xarea) & " - "
		If Beep Then
			' The status bar item's Tag holds the last state: "1" met, "0" not met, "" not yet
			' evaluated. Nothing happens while the state stays the same.
			If CStr(onlineF.stb2.Items(2 + xarea).Tag) <> "1" Then
				dum = dum & lg(229)
				onlineF.AddToText(dum, 2, False, False)
				' On the first evaluation the stored setting Area<n>TriggerPersons decides.
				' Previously "0" or unset means the alarm fires; previously "1" means it fires
				' again only if the IfTriggered alarm is switched on.
				If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "" Then
					newValueKey = using1I("Area#TriggerPersons", xarea)
					oldValue = GetSetting(AppTitle, "Settings", newValueKey, "")
					If oldValue = "0" Then
						DoAction = True
					ElseIf oldValue = "1" Then
						If AreaCtrl_IfTriggered(xarea) Then
							DoAction = True
						ElseIf DebugOn Then
							dum = vbTab & "Action=0" & " - LastTriggerState=1"
							onlineF.AddToText(dum, 5, True, False)
						End If
					Else
						DoAction = True
					End If
				Else
					DoAction = True
				End If
				If DoAction Then
					dum = AreaCtrl_AreaDesc(xarea)
					' Without the person behind the change, the latest fitting row gives person,
					' reader and time; without any row, an entry without a reader is written. A
					' failure returns before the Tag is updated, so the change is evaluated again
					' on the next call.
					If DeviceNr > 0 And StammNr > 0 Then
						If Write_Event(230, DeviceNr, StammNr, _
								dum, "") = False Then
							Exit Sub
						End If
					Else
						Get_CtrlArea_LastAccessDevice(xarea, True, _
								erDatumXX, DeviceNr, StammNr, DbError)
						If DbError Then Exit Sub
						If DeviceNr > 0 And StammNr > 0 Then
							If Write_Event(230, DeviceNr, StammNr, _
									dum, erDatumXX) = False Then
								Exit Sub
							End If
						ElseIf Write_EventX(230, dum) = False Then
							Exit Sub
						End If
					End If
					
					If AreaCtrl_IfTriggered(xarea) Then
						testboolean = True
						Idx = AreaCtrl_IfTriggeredTZone(xarea)
						If Idx <> 0 Then 'TZone <> 0 => active immer (-31..-01), tzone=0 => never (0), active (01..31)
							TimeToSeconds(TimeNow)
							testboolean = Check_TimezoneActive(Idx, TimeNow)
						End If
						If testboolean Then
							Dtime = Left(XDtDb(False), 19)
							' The popup text shows the rule, for example "<3", and the popup gets
							' -7 in place of minutes.
							StammName = CStr(AreaCtrl_TriggerPersons(xarea))
							Dim PopupText As String = "(" & lg(213) & " " & VCompare & StammName & " " & lg(214) & ")"
							StartPopup(0, xarea, -7, Dtime, PopupText)
						Else
							dum = lg(215) & " >>> " & lg(165) & ": " & CStr(Idx)
							dum = using1S(lg(94), dum)
							onlineF.AddToText(dum, 2, False, True)
						End If
					End If
					
					' Format 1 hosts get "TA"; format 2 hosts get "T+", and only while HostOk is
					' set.
					If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
						Send_RemoteHostSX(xarea, alStatEnum.alTriggerOn, _
								StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea), "")
					End If
				End If
				onlineF.stb2.Items(2 + xarea).Tag = "1"
				CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.RaisedInner
			End If
		ElseIf CStr(onlineF.stb2.Items(2 + xarea).Tag) <> "0" Then
			dum = dum & lg(230)
			onlineF.AddToText(dum, 2, False, False)
			' On the first evaluation, a stored "0" means the area was already untriggered, so no
			' event is written; any other stored value writes event 231.
			If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "" Then
				newValueKey = using1I("Area#TriggerPersons", xarea)
				oldValue = GetSetting(AppTitle, "Settings", newValueKey, "")
				If oldValue = "0" Then
					If DebugOn Then
						dum = vbTab & "Action=0" & " - LastTriggerState=0"
						onlineF.AddToText(dum, 5, True, False)
					End If
				ElseIf oldValue = "1" Then
					DoAction = True
				Else
					DoAction = True
				End If
			Else
				DoAction = True
			End If
			If DoAction Then
				dum = AreaCtrl_AreaDesc(xarea)
				If DeviceNr > 0 And StammNr > 0 Then
					If Write_Event(231, DeviceNr, StammNr, _
							dum, "") = False Then
						Exit Sub
					End If
				Else
					Get_CtrlArea_LastAccessDevice(xarea, False, _
							erDatumXX, DeviceNr, StammNr, DbError)
					If DbError Then Exit Sub
					If DeviceNr > 0 And StammNr > 0 Then
						If Write_Event(231, DeviceNr, StammNr, _
								dum, erDatumXX) = False Then
							Exit Sub
						End If
					ElseIf Write_EventX(231, dum) = False Then
						Exit Sub
					End If
				End If
				
				If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
					Send_RemoteHostSX(xarea, alStatEnum.alTriggerOff, _
							StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea), "")
				End If
			End If
			' The Tag and border are updated even when DoAction was False, so the next call starts
			' from the new state.
			onlineF.stb2.Items(2 + xarea).Tag = "0"
			CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.SunkenOuter
		End If
	End Sub
	
	''' <summary>
	''' Zone numbers outside -31..31 count as always active. On days where tZn 1 has a vacation or
	''' holiday active, weekday 7 is used, the same index a Sunday gets. A negative zone gives the
	''' opposite answer: -5 is active while zone 5 is not.
	''' </summary>
	Private Function Check_TimezoneActive(ByVal zzone As Integer, ByVal Minuten As Integer) As Boolean
		
		If (zzone < -31) Or (zzone > 31) Then
			Check_TimezoneActive = True
			Exit Function
		End If
		
		Dim tZn As Integer
		Dim xWoTag As Integer
		
		tZn = 1
		If KDS_MIO.IsFerienActive(tZn) = True Then
			xWoTag = 7
		ElseIf KDS_MIO.IsFeiertagActive(tZn) = True Then
			xWoTag = 7
		Else
			xWoTag = Weekday(Now, FirstDayOfWeek.Monday)
		End If
		
		If zzone < 0 Then
			zzone = Math.Abs(zzone)
			Check_TimezoneActive = KDS_MIO.IsZZoneActive(zzone, xWoTag, Minuten) = False
		Else
			Check_TimezoneActive = KDS_MIO.IsZZoneActive(zzone, xWoTag, Minuten)
		End If
	End Function
	
	''' <summary>
	''' With dIdx -1 (area-control mode, used for an overdue stay) the row is set to -2 and the
	''' entry time, reader, counts and remote hosts are left alone. Otherwise a passage stores its
	''' reader's ausgZeit, checks for double entry or exit and adjusts the head count. Returns False
	''' only when a database step fails.
	''' </summary>
	Public Function InsertOrUpdateAreaControl(ByVal erDatum As String, ByVal dIdx As Integer, ByVal xarea As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal StammMndt As Integer) As Boolean
		Dim Daten(,) As String
		Dim xkey As String
		Dim fields As String
		Dim xwhere As String
		Dim xorder As String
		Dim Statement As String
		Dim dum As String
		Dim DbDatum As String
		Dim sStammNr As String
		Dim sDeviceNr As String
		Dim KartenName As String
		Dim tstr As String
		Dim C2Value As String
		Dim MinutesDiff As Integer
		Dim MinutesToNow As Integer
		Dim RecCount As Integer
		Dim NewMinutes As Integer
		Dim OldMinutes As Integer
		Dim Size As Integer
		Dim TZone As Integer
		Dim TimeNow As Integer
		Dim p As Integer
		Dim ExecResult As Boolean
		Dim EmptyResult As Boolean
		Dim InHour2B As Boolean
		Dim OkUpdate As Boolean
		Dim OkDoStartPopup As Boolean
		Dim ShowMsg As Boolean = False
		Dim IsAreaCtrl As Boolean = (dIdx = -1)
		
		If IsAreaCtrl Then
			NewMinutes = -2
		Else
			' A TimeOver host (always format 1) gets "LZ" for an entry reader and "LA" otherwise,
			' before any checks.
			If AreaCtrl_TimeOverRemoteHost(xarea).rIPAddr <> "" Then
				If DEVICE1.xDevice(dIdx).eingang(xarea) Then
					Send_RemoteHostSX(xarea, alStatEnum.alStammEntry, StammNr, AreaCtrl_TimeOverRemoteHost(xarea), "")
				Else
					Send_RemoteHostSX(xarea, alStatEnum.alStammExit, StammNr, AreaCtrl_TimeOverRemoteHost(xarea), "")
				End If
			End If
			NewMinutes = DEVICE1.xDevice(dIdx).ausgZeit(xarea)
			MinutesToNow = SelectMinutesToNow(erDatum)
			' Events more than 10080 minutes (7 days) old are dropped but reported as success;
			' events more than 5 minutes in the future only produce a warning.
			If MinutesToNow > 10080 Then GoTo Exit_True
			If MinutesToNow < 0 AndAlso MinutesToNow < -5 Then
				tstr = WSQLLINE.DateTimeDbToGr(erDatum, False)
				If xLG_PG = 1 Then
					dum = using1S("Ereignisdatum: # liegt in der Zukunft, bitte prüfen. <!>", tstr)
				Else
					dum = using1S("Event date: # is a future date, please check. <!>", tstr)
				End If
				Beep()
				onlineF.AddToText(vbTab & dum, 12, False, True)
			End If
		End If
		
		xkey = "quadalin.Stamm_OtherData"
		sStammNr = CStr(StammNr)
		fields = "STOD_T1,STOD_I2"
		xorder = ""
		xwhere = using2S("where (StammNr=#) and (STOD_I1=#)", sStammNr, CStr(xarea))
		xwhere = xwhere & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
		RecCount = 1
		Size = 2
		ReDim Daten(RecCount, Size)
		' At most one row exists per person and area among this area's readers, so a single-row
		' read is enough.
		If Not ReadXRowsXFields(xkey, fields, xwhere, xorder, Size, RecCount, Daten, IGNORE_ROWNOTFOUND, EmptyResult, p, ExecResult, 0) Then
			GoTo Exit_Function
		End If
		
		If p > 0 Then
			DbDatum = Daten(1, 1)
			OldMinutes = valI(Daten(1, 2))
			' MinutesDiff is the time from the stored passage to this one; a negative value means
			' the event is older than what is stored.
			MinutesDiff = SelectMinutesToMinutes(DbDatum, erDatum)
			If MinutesDiff < 0 Then
				If HandleSummerTime And LastSundayInOctober AndAlso RunningHour2B Then
					tstr = Mid(erDatum, 12, 2)
					If tstr = "02" Then
						InHour2B = True
					End If
				End If
				MinutesToNow = SelectMinutesToNow(erDatum)
				' For a recent event (at most 10 minutes old) a stored time lying in the future is
				' ignored: stored 10:20, event 10:12, now 10:13 gives -7, below -5, so MinutesDiff
				' becomes 1 and the update goes ahead. In the second October hour 2 any future
				' stored time counts.
				If MinutesToNow <= 10 Then
					MinutesToNow = SelectMinutesToNow(DbDatum)
					Dim TimeOk As Boolean
					If InHour2B Then
						TimeOk = MinutesToNow >= 0
					Else
						TimeOk = MinutesToNow >= -5
					End If
					If Not TimeOk Then
						If DebugOn Then
							dum = CStr(xarea) & " : "
							dum = dum & using1I("Zeit in Datenbank (letzte Freigabe) ist # Minuten grösser als die Systemzeit.!", Math.Abs(MinutesDiff))
							onlineF.AddToText(dum, 13, True, False)
							dum = "!!! Zeit in Datenbank wird ignoriert. !!!"
							onlineF.AddToText(dum, 13, True, False)
						End If
						MinutesDiff = 1
					End If
				End If
			End If
			If MinutesDiff >= 0 Then
				OkUpdate = True
				' An exit in the same minute as the stored passage is not written while the reader
				' is not ready (bit 8 clear).
				If Not IsAreaCtrl AndAlso NewMinutes = -1 AndAlso MinutesDiff = 0 AndAlso (DEVICE1.xDevice(dIdx).LowHighLevelDone And 8) = 0 Then
					OkUpdate = False
				End If
				If Not OkUpdate Then
					If DebugOn Then
						dum = CStr(xarea) & " : "
						dum = dum & using2I("Minuten werden nicht auf: # gesetzt - Differenz zur letzten Freigabe: # Minute(n)", NewMinutes, MinutesDiff)
						onlineF.AddToText(dum, 13, True, False)
						dum = "!!! Ereignisse sind noch nicht aktuell. !!!"
						onlineF.AddToText(dum, 13, True, False)
					End If
				Else
					' Double checks run only for ready readers. An entry while the row is not -1
					' (already inside, including -2) is a double entry: event 227, popup -8. An
					' exit while the row is -1 is a double exit: event 228, popup -9. The database
					' row is updated either way.
					If Not IsAreaCtrl AndAlso (DEVICE1.xDevice(dIdx).LowHighLevelDone And 8) = 8 Then
						If NewMinutes <> -1 Then
							If OldMinutes <> -1 Then
								dum = STAMM.Get_KartenName50(StammNr) & " - "
								dum = dum & using1S(lg(225), AreaCtrl_AreaDesc(xarea))
								onlineF.AddToText(dum, 12, False, True)
								If Write_Event(227, DeviceNr, StammNr, AreaCtrl_AreaDesc(xarea), "") = False Then
									GoTo Exit_Function
								End If
								If AreaCtrl_DoubleAccess(xarea) Then
									OkDoStartPopup = True
									TZone = AreaCtrl_DoubleAccessTZone(xarea)
									If TZone <> 0 Then
										TimeToSeconds(TimeNow)
										OkDoStartPopup = Check_TimezoneActive(TZone, TimeNow)
									End If
									If OkDoStartPopup Then
										KartenName = STAMM.Get_KartenName(StammNr)
										StartPopup(StammNr, xarea, -8, erDatum, KartenName)
									Else
										dum = lg(215) & " >>> " & lg(165) & ": " & CStr(TZone)
										dum = using1S(lg(94), dum)
										onlineF.AddToText(dum, 2, False, True)
									End If
								End If
								If AreaCtrl_DoubleAccessRemoteHost(xarea).rIPAddr <> "" Then
									Send_RemoteHostSX(xarea, alStatEnum.alDoubleAccess, StammNr, AreaCtrl_DoubleAccessRemoteHost(xarea), "")
								End If
							End If
						ElseIf OldMinutes = -1 Then
							dum = STAMM.Get_KartenName50(StammNr) & " - "
							dum = dum & using1S(lg(227), AreaCtrl_AreaDesc(xarea))
							onlineF.AddToText(dum, 12, False, True)
							If Write_Event(228, DeviceNr, StammNr, AreaCtrl_AreaDesc(xarea), "") = False Then
								GoTo Exit_Function
							End If
							If AreaCtrl_DoubleAccess(xarea) Then
								OkDoStartPopup = True
								TZone = AreaCtrl_DoubleAccessTZone(xarea)
								If TZone <> 0 Then
									TimeToSeconds(TimeNow)
									OkDoStartPopup = Check_TimezoneActive(TZone, TimeNow)
								End If
								If OkDoStartPopup Then
									KartenName = STAMM.Get_KartenName(StammNr)
									StartPopup(StammNr, xarea, -9, erDatum, KartenName)
								Else
									dum = lg(215) & " >>> " & lg(165) & ": " & CStr(TZone)
									dum = using1S(lg(94), dum)
									onlineF.AddToText(dum, 2, False, True)
								End If
							End If
							If AreaCtrl_DoubleAccessRemoteHost(xarea).rIPAddr <> "" Then
								Send_RemoteHostSX(xarea, alStatEnum.alDoubleExit, StammNr, AreaCtrl_DoubleAccessRemoteHost(xarea), "")
							End If
						End If
					End If
					' The UPDATE reuses xwhere, so it changes exactly the row read above; entry
					' time and reader are set only for real passages.
					Statement = "update " & xkey & " set "
					Statement = Statement & "STOD_I2=" & CStr(NewMinutes) & ","
					If Not IsAreaCtrl Then
						sDeviceNr = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
						Statement = Statement & "STOD_T1=" & Convert_DateTime(erDatum) & ","
						Statement = Statement & "STOD_C1=" & AddHk(sDeviceNr) & ","
					End If
					C2Value = "null"
					' Passages between 02:00 and 02:59 on the October Sunday are tagged "2A" in
					' the first run and "2B" in the second; all other passages clear the tag.
					If Not IsAreaCtrl AndAlso (HandleSummerTime And LastSundayInOctober) AndAlso (RunningHour2A Or RunningHour2B) Then
						tstr = Mid(erDatum, 12, 2)
						If tstr = "02" Then
							If RunningHour2A Then
								C2Value = "'2A'"
							Else
								C2Value = "'2B'"
							End If
						End If
					End If
					Statement = Statement & "STOD_C2=" & C2Value & ","
					Statement = Statement & "LetzteAenderung_am=now(*),"
					Statement = Statement & "LetzteAenderung_von='<elsline>'"
					' MandantNr is written only for a value of 0 or more; -1 keeps the stored one.
					If StammMndt >= 0 Then
						Statement = Statement & ",MandantNr=" & CStr(StammMndt)
					End If
					Statement = Statement & " " & xwhere
					If Not SQL_ExecUpdateStatement(xkey, "", Statement, 0, EmptyResult, "", -1, ShowMsg) Then
						GoTo Exit_Function
					End If
					If DebugOn Then
						dum = CStr(xarea) & " : "
						dum = dum & using2I("Setzte Minuten auf: # - Differenz zur letzten Freigabe: # Minute(n)", NewMinutes, MinutesDiff)
						onlineF.AddToText(dum, 13, True, False)
					End If
					' The count changes only while the status bar shows a number: an exit
					' subtracts 1, any other change adds 1 unless the old value was -2, which was
					' already counted as inside. A negative count is not displayed.
					If IsNumeric(onlineF.stb2.Items(2 + xarea).Text) AndAlso NewMinutes <> OldMinutes AndAlso Not IsAreaCtrl Then
						If NewMinutes = -1 Then
							incrI(AreaCtrl_TrspCount(xarea), -1)
						ElseIf OldMinutes <> -2 Then
							incrI(AreaCtrl_TrspCount(xarea), 1)
						End If
						If AreaCtrl_TrspCount(xarea) >= 0 Then
							onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
						End If
						Check_TriggerPersons(dIdx, xarea, DeviceNr, StammNr, False)
					End If
				End If
			ElseIf DebugOn Then
				dum = CStr(xarea) & " : "
				dum = dum & using2I("Minuten werden nicht auf: # gesetzt - Differenz zur letzten Freigabe: # Minute(n)", NewMinutes, MinutesDiff)
				onlineF.AddToText(dum, 13, True, False)
				dum = "!!! Differenz ist negativ. !!!"
				onlineF.AddToText(dum, 13, True, False)
			End If
		Else
			' No row yet: a new one is inserted in column order person, area, minutes, null, time,
			' reader, hour tag, change stamp and mandant, with a negative mandant stored as 0.
			sDeviceNr = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
			C2Value = "null"
			If (HandleSummerTime And LastSundayInOctober) AndAlso (RunningHour2A Or RunningHour2B) Then
				tstr = Mid(erDatum, 12, 2)
				If tstr = "02" Then
					If RunningHour2A Then
						C2Value = "'2A'"
					Else
						C2Value = "'2B'"
					End If
				End If
			End If
			Statement = "insert into " & xkey & " values ("
			Statement = Statement & CStr(StammNr) & ","
			Statement = Statement & CStr(xarea) & ","
			Statement = Statement & CStr(NewMinutes) & ","
			Statement = Statement & "null,"
			Statement = Statement & Convert_DateTime(erDatum) & ","
			Statement = Statement & AddHk(sDeviceNr) & ","
			Statement = Statement & C2Value & ","
			Statement = Statement & "now(*),'<elsline>',"
			If StammMndt < 0 Then
				StammMndt = 0
			End If
			Statement = Statement & CStr(StammMndt) & ")"
			If Not SQL_ExecInsertStatement(xkey, "", Statement, 0, EmptyResult, "", -1, ShowMsg) Then
				GoTo Exit_Function
			End If
			If DebugOn Then
				dum = CStr(xarea) & " : "
				dum = dum & "Setzte Minuten auf: " & CStr(NewMinutes) & " - <Neueintrag>"
				onlineF.AddToText(dum, 13, True, False)
			End If
			' A new row counts as one more person inside unless it was created by an exit.
			If IsNumeric(onlineF.stb2.Items(2 + xarea).Text) Then
				If NewMinutes <> -1 Then
					incrI(AreaCtrl_TrspCount(xarea), 1)
				End If
				If AreaCtrl_TrspCount(xarea) >= 0 Then
					onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
				End If
				Check_TriggerPersons(dIdx, xarea, DeviceNr, StammNr, False)
			End If
		End If
' The early return for old events and the normal ends reach Exit_True; failed database steps jump
' to Exit_Function and return False.
Exit_True: 
		InsertOrUpdateAreaControl = True
Exit_Function: 
		Daten = Nothing
	End Function
	
	''' <summary>
	''' The INI section is named after the device number; only RandomDevice=1 counts, and a missing
	''' entry counts as "0".
	''' </summary>
	Public Function CheckIsRandomDevice(ByVal DeviceNr As Integer) As Boolean
		Dim Name As String = CStr(DeviceNr)
		Dim Key As String = "RandomDevice"
		CheckIsRandomDevice = SearchIniString(LINE_Inifile, Name, Key, "0") = "1"
	End Function
	
	''' <summary>
	''' Decides whether this passage is redirected to a random check device; DestDeviceNr stays 0
	''' unless a destination is read. IO_Description holds a queue of '0' and '1' draws, and each
	''' call consumes its first character.
	''' </summary>
	Public Sub RandomizeDevice(ByVal dIdx As Integer, ByVal StammTyp As String, ByRef DestDeviceNr As Integer, ByVal EreignisNr As Integer, ByVal StammNrFound As Boolean)
		Dim Name As String
		Dim IniName As String
		Dim IniText As String
		Dim TestMode As String
		Dim Bereich As Single
		Dim Nr As Integer
		Dim Value As Integer
		Dim ZufallsTest As Boolean
		DestDeviceNr = 0
		
		Name = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
		' Without a known person only events 96, 128 and 129 continue; 128 and 129 skip the draw
		' and go straight to the destination.
		If Not StammNrFound Then
			Select Case EreignisNr
				Case 96
				Case 128, 129
					ZufallsTest = True
				Case Else
					Exit Sub
			End Select
		End If
		If ZufallsTest Then
			If DebugOn Then
				onlineF.AddToText("Zufallszahl wird ignoriert.", 13, True, False)
			End If
		Else
			' For events other than 96, the person type's last character selects
			' RandomStammtyp<n>, which must be "1" for the draw to run.
			If EreignisNr <> 96 Then	 'Anmeldekommando
				IniName = "RandomStammtyp" & Right(StammTyp, 1)
				IniText = SearchIniString(LINE_Inifile, Name, IniName, "")
				If IniText = "" Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
					Exit Sub
				ElseIf IniText = "0" Then
					Exit Sub
				ElseIf IniText <> "1" Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
					Exit Sub
				End If
			End If
			If DEVICE1.xDevice(dIdx).IO_Description = "" Then
				IniName = "RandomInterval"
				IniText = SearchIniString(LINE_Inifile, Name, IniName, "")
				If IniText = "" Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
					Exit Sub
				ElseIf IniText = "-1" Then
					If xLG_PG = 1 Then
						onlineF.AddToText("Test-Modus (Zufallszahl)", 13, False, False)
					Else
						onlineF.AddToText("Test mode (Random number)", 13, False, False)
					End If
					GoTo Read_DestDevice
				ElseIf Not IsNumeric(IniText) Or Len(IniText) > 2 Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
					Exit Sub
				End If
				Nr = valI(IniText)
				' The interval must be 4..64. For Nr = 8 the draw gives a value 1..8 that differs
				' from the previous one kept in Wochentag, and with Value 3 the queue becomes
				' "00100000", so exactly the third of the next eight passages is selected.
				If Nr < 4 Or Nr > 64 Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
					Exit Sub
				End If
				Bereich = Nr
				Do
					Value = Int(Rnd() * Bereich)
					Value += 1
				Loop While DEVICE1.xDevice(dIdx).Wochentag = Value
				DEVICE1.xDevice(dIdx).Wochentag = Value
				If DebugOn Then
					onlineF.AddToText(using2I("Zufallszahl aus 1..# = #", Nr, Value), 13, True, False)
				End If
				DEVICE1.xDevice(dIdx).IO_Description = StringS("0", Nr)
				Mid(DEVICE1.xDevice(dIdx).IO_Description, Value, 1) = "1"
			End If
			' The first character decides this passage; the rest stays queued for the following
			' calls.
			ZufallsTest = (Mid(DEVICE1.xDevice(dIdx).IO_Description, 1, 1) = "1")
			TestMode = Mid(DEVICE1.xDevice(dIdx).IO_Description, 2)
			DEVICE1.xDevice(dIdx).IO_Description = TestMode
			If ZufallsTest = False Then
				Exit Sub
			End If
		End If
		
Read_DestDevice: 
		IniName = "RandomDestDeviceID"
		IniText = SearchIniString(LINE_Inifile, Name, IniName, "")
		If IniText = "" Then
			DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
			Exit Sub
		ElseIf Not IsNumeric(IniText) Or Not Len(IniText) = 5 Then
			DisplayIniFileError(LINE_Inifile, Name, IniName, IniText)
			Exit Sub
		Else
			DestDeviceNr = valI(IniText)
		End If
	End Sub
	
	''' <summary>
	''' Same INI lookup as CheckIsRandomDevice, with the key Visitor1DayDevice.
	''' </summary>
	Public Function CheckIsVisitor1DayDevice(ByVal DeviceNr As Integer) As Boolean
		Dim Name As String = CStr(DeviceNr)
		Dim Key As String = "Visitor1DayDevice"
		CheckIsVisitor1DayDevice = SearchIniString(LINE_Inifile, Name, Key, "0") = "1"
	End Function
	''' <summary>
	''' For a visitor type enabled by VisitorStammtyp&lt;n&gt;=1 on this device, an event dated
	''' today and at or before VisitorValidTimeEnds unlocks a person who is not currently valid,
	''' until today hh:mm:59. Returns True only after that update succeeds, and also sets Counter60.
	''' </summary>
	Public Function Validate1DayStamm(ByVal erDatum As String, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal StammTyp As String, ByVal StammMndt As Integer) As Boolean
		Dim Name As String = CStr(DeviceNr)
		Dim IniName As String
		Dim Text As String
		Dim TimeStr1 As String
		Dim Minuten1 As Integer
		Dim Minuten2 As Integer
		Dim String1 As String
		Dim Statement As String
		Dim xerDatum As String
		Dim StammError As Boolean
		Dim EmtpyResultErrorMsg As Boolean
		' Only events dated today count: "2024-05-06 ..." is compared as 20240506 with
		' HISTORY.xActualDate.
		If valI(Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)) = HISTORY.xActualDate Then
			IniName = "VisitorStammtyp" & Right(StammTyp, 1)
			Text = SearchIniString(LINE_Inifile, Name, IniName, "")
			If Text = "" Then
				DisplayIniFileError(LINE_Inifile, Name, IniName, Text)
			ElseIf Text = "0" Then
			ElseIf Text <> "1" Then
				DisplayIniFileError(LINE_Inifile, Name, IniName, Text)
			Else
				TimeStr1 = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2)
				Minuten1 = valI(TimeStr1)
				IniName = "VisitorValidTimeEnds"
				Text = SearchIniString(LINE_Inifile, Name, IniName, "")
				If Text = "" Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, Text)
				ElseIf Not IsNumeric(Text) Or Len(Text) > 4 Then
					DisplayIniFileError(LINE_Inifile, Name, IniName, Text)
				Else
					Minuten2 = valI(Text)
					' Both times are compared as hhmm numbers: an event at 09:15 gives 915, and an
					' end of "1800" lets it pass.
					If Minuten2 >= Minuten1 Then
						If Not STAMM.Check_Stamm_Gueltig(StammNr, StammError) Then
							TimeStr1 = str0(Minuten2, 4)
							' The first 11 characters keep "yyyy-mm-dd " with its space, so "1800"
							' gives "yyyy-mm-dd 18:00:59". IsDate rejects impossible times such as
							' "2575".
							xerDatum = Mid(erDatum, 1, 11) & Mid(TimeStr1, 1, 2) & ":" & Mid(TimeStr1, 3, 2) & ":59"
							If Not IsDate(xerDatum) Then
								DisplayIniFileError(LINE_Inifile, Name, IniName, Text)
							Else
								String1 = STAMM.Get_KartenName50(StammNr) & " :  " & using1I(lg(66), 0)
								Statement = "update quadalin.Stamms set gesperrt=0,"
								Statement = Statement & "gu_von_aktivieren=1"
								Statement = Statement & ",gueltig_von=now(*)"
								Statement = Statement & ",gueltig_bis=" & AddHk(xerDatum)
								Statement = Statement & ",LetzteAenderung_am=now(*)"
								Statement = Statement & ",LetzteAenderung_von=" & AddHk(VALID_LESER)
								Statement = Statement & " where StammNr=" & CStr(StammNr)
								
								If SQL_ExecUpdateStatement(TBL_STAMMSATZ, _
									String1, Statement, 0, EmtpyResultErrorMsg, VALID_LESER, StammMndt, False) Then
									Counter60 = True
									Validate1DayStamm = True
								End If
							End If
						End If
					End If
				End If
			End If
		End If
	End Function
	
End Module
