' Reads and writes per-device SPS settings for the deviceF form. It assigns an SPS configuration
' to a device by inserting or updating a row in one of three per-type assignment tables. It
' deletes a configuration together with its assignments under one commit. It also shows, checks
' and saves the I/O byte fields DX_C1 and DX_S4/DX_S8. The Get_..._deviceF routines fill
' txtEdit(8..12) and copy each text into its Tag, and the matching Check_..._deviceF routines
' compare the trimmed text with that Tag, so a Get must run before its Check. Type code "12"
' selects the MFS tables, "15" the OEM tables and "32".."3F" the ACM tables, and Config_PTG_IO
' sends a stored DX_C1 to a type "18" device through progdev.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module SPS1
	
	'19.03.2012 NEU:
	Public Function Insert_SPS_Config_Zuo(ByVal DeviceTyp2 As String, ByVal SPS_ConfigNr As Integer, ByVal SPS_Desc As String, ByRef xdev As CONSTS.DeviceType, ByRef zx() As Integer, ByVal Zuo_Changed As Boolean) As Boolean
		
		Dim SPS_Zz(3) As Integer
		Dim SPS_Fp(3) As Boolean
		Dim SQL_Cmd As String
		Dim SQL_Table As String
		Dim SQL_Values, LI1, LI2 As String
		Dim SQL_Erfolg As Boolean
		Dim xLI3 As String
		Dim xWert As VB6.FixedLengthString
		Dim i As Integer
		Dim HoldOk As Boolean
		
		Insert_SPS_Config_Zuo = False
		
		' Only MFS ("12"), OEM ("15") and the ACM type codes are accepted; any other type beeps
		' and returns False before the database is touched.
		Dim IsProDevice As Boolean = (DeviceTyp2 = "12")
		Dim IsProBSDevice As Boolean = (DeviceTyp2 = "15")
		Dim IsACMDevice As Boolean
		Select Case DeviceTyp2
			Case "32", "34", "36", "3C", "3E", "3F"
				IsACMDevice = True
		End Select
		
		If Not (IsProDevice Or IsProBSDevice Or IsACMDevice) Then
			BeepX()
			Exit Function
		End If
		
		' With a fixed length of 66, the Tag text assigned below is padded with spaces or cut to
		' 66 characters, so the Mid writes always land inside the string.
		xWert = New VB6.FixedLengthString(66, " ")
		
		SQL_Values = CStr(xdev.DeviceNr) & ","
		SQL_Values = SQL_Values & CStr(SPS_ConfigNr) & ","
		
		If IsACMDevice Then
			
			xWert.Value = CStr(deviceF.lblSPS(1).Tag) '"AA000000000000000000"
			
			'für jede Zeitzone die Fernprogrammierung der SPS-Zeiten erlaubt sein:
			For i = 0 To 3
				' Zone i's flag is character i+1 of lblSPS(2).Tag; a "1" makes the zone value
				' integer-divided by 10 before encoding, e.g. 125 becomes 12, while any other
				' character keeps it unchanged.
				SPS_Fp(i) = (Mid(CStr(deviceF.lblSPS(2).Tag), i + 1, 1) = "1")
				If SPS_Fp(i) Then
					SPS_Zz(i) = zx(i) \ 10
				Else
					SPS_Zz(i) = zx(i)
				End If
			Next 
			' The zones fill characters 1-2, 3-6, 7-10 and 11-14 as hex0 fields of width 2 or 4,
			' zx(4) goes to the four characters at SPS_ZZ_OFS_ACM, and the rest of the Tag text is
			' kept.
			Mid(xWert.Value, 1, 2) = hex0(SPS_Zz(0), 2)
			Mid(xWert.Value, 3, 4) = hex0(SPS_Zz(1), 4)
			Mid(xWert.Value, 7, 4) = hex0(SPS_Zz(2), 4)
			Mid(xWert.Value, 11, 4) = hex0(SPS_Zz(3), 4)
			Mid(xWert.Value, SPS_ZZ_OFS_ACM, 4) = hex0(zx(4), 4)
			
			SQL_Values = SQL_Values & AddHk(xWert.Value) & ","
			
		Else
			
			' Column order for the MFS and OEM tables: DeviceNr, config number, ZeitzonenNr from
			' zx(4), Z1..Z4 from zx(0..3), then timestamp and user.
			SQL_Values = SQL_Values & CStr(zx(4)) & ","
			SQL_Values = SQL_Values & CStr(zx(0)) & ","
			SQL_Values = SQL_Values & CStr(zx(1)) & ","
			SQL_Values = SQL_Values & CStr(zx(2)) & ","
			SQL_Values = SQL_Values & CStr(zx(3)) & ","
			
		End If
		
		SQL_Values = SQL_Values & "now(*),"
		SQL_Values = SQL_Values & AddHk(bediener)
		' LI2 keeps the config-number assignment for the later update; the table and column suffix
		' follow the device type: OEM for "15", ACM for the ACM codes, MFS otherwise.
		If IsProBSDevice Then
			LI2 = "SPS_ConfigNr_OEM=" & CStr(SPS_ConfigNr) & ", "
			SQL_Table = "quadalin.OEM_SPS_Zuordnung"
		ElseIf IsACMDevice Then 
			LI2 = "SPS_ConfigNr_ACM=" & CStr(SPS_ConfigNr) & ", "
			SQL_Table = "quadalin.ACM_SPS_Zuordnung"
		Else
			LI2 = "SPS_ConfigNr=" & CStr(SPS_ConfigNr) & ", "
			SQL_Table = "quadalin.MFS_SPS_Zuordnung"
		End If
		SQL_Cmd = using2S("insert into # values(#)", SQL_Table, SQL_Values)
		LI1 = LeserName(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
		xLI3 = using2S(LG(349), LI1, SPS_Desc)
		' The insert passes -193 together with HoldOk; when the call succeeds and HoldOk comes
		' back set, the row for this DeviceNr is rewritten by the update below with the same
		' values.
		SQL_Erfolg = SQL_ExecInsertStatement(TBL_SPSZUORDNUNG, "", xLI3, SQL_Cmd, -193, HoldOk, bediener, xdev.DeviceMndt, True)
		If SQL_Erfolg Then
			If HoldOk Then
				SQL_Values = LI2 'SPS_ConfigNr=...,bzw SPS_ConfigNr_OEM=...,
				If IsACMDevice Then
					SQL_Values = SQL_Values & "Z66=" & AddHk(xWert.Value) & ","
				Else
					SQL_Values = SQL_Values & "ZeitzonenNr=" & CStr(zx(4)) & ","
					SQL_Values = SQL_Values & "Z1=" & CStr(zx(0)) & ","
					SQL_Values = SQL_Values & "Z2=" & CStr(zx(1)) & ","
					SQL_Values = SQL_Values & "Z3=" & CStr(zx(2)) & ","
					SQL_Values = SQL_Values & "Z4=" & CStr(zx(3)) & ","
				End If
				SQL_Values = SQL_Values & "LetzteAenderung_am=now(*),"
				SQL_Values = SQL_Values & "LetzteAenderung_von=" & AddHk(bediener)
				SQL_Cmd = using2S("update # set # ", SQL_Table, SQL_Values)
				SQL_Cmd = SQL_Cmd & "where DeviceNr=" & CStr(xdev.DeviceNr)
				' When Zuo_Changed is False, the update is logged with the reader name plus
				' LG(350) instead of the insert's text.
				If Not Zuo_Changed Then
					SQL_Values = LG(350) 'sps config geändert (nur tabelle DSRZ 100)
					xLI3 = using2S("# - #", LI1, SQL_Values)
				End If
				SQL_Erfolg = SQL_ExecUpdateStatement(TBL_SPSZUORDNUNG, "", xLI3, SQL_Cmd, 0, HoldOk, bediener, xdev.DeviceMndt, True)
				If Not SQL_Erfolg Then
					Exit Function
				End If
			End If
			' True after a successful insert, or after an insert followed by a successful update;
			' a failed insert or failed update leaves False.
			Insert_SPS_Config_Zuo = True
		End If
	End Function
	
	
	Public Function Delete_SPS_Config(ByVal DeviceTyp As String, ByVal xSPS_ConfigNr As Integer, ByVal SPS_ConfigCnt As Integer, ByVal xSPS_Desc As String, ByRef DisplayInfo As Boolean) As Boolean
		
		Dim SQL_Condit As String
		Dim SQL_Cmd As String
		Dim SQL_Table As String
		Dim LI1 As String
		Dim LI2 As String
		Dim HoldOk As Boolean
		Dim IsMKEY As Boolean
		Dim p1 As Integer
		Dim AskCrit As String
		
		Delete_SPS_Config = False
		
		IsMKEY = (DeviceTyp = "12")
		Dim IsProBSDevice As Boolean = (DeviceTyp = "15")
		Dim IsACMDevice As Boolean
		Select Case DeviceTyp
			Case "32", "34", "36", "3C", "3E", "3F"
				IsACMDevice = True
		End Select
		
		If Not (IsMKEY Or IsProBSDevice Or IsACMDevice) Then
			BeepX()
			Exit Function
		End If
		' Configuration 1 cannot be deleted while SPS_ConfigCnt shows further configurations; the
		' user is told and nothing is deleted.
		If xSPS_ConfigNr = 1 And SPS_ConfigCnt > 1 Then
			LI1 = using1S(LG(845), xSPS_Desc) 'es existieren noch weitere SPS-Einstellungen
			LI2 = "( " & LG(846) & " )" 'diese müssen zuvor gelöscht werden.
			MsgBox1(LI1 & vbNewLine & LI2, MsgBoxStyle.Exclamation, "")
			Exit Function
		End If
		
		' One where-clause serves both the assignment table and the configuration table, because
		' each pair uses the same config-number column.
		If IsProBSDevice Then
			SQL_Table = "quadalin.OEM_SPS_Zuordnung"
			SQL_Condit = "where SPS_ConfigNr_OEM=" & CStr(xSPS_ConfigNr)
		ElseIf IsACMDevice Then 
			SQL_Table = "quadalin.ACM_SPS_Zuordnung"
			SQL_Condit = "where SPS_ConfigNr_ACM=" & CStr(xSPS_ConfigNr)
		Else
			SQL_Table = "quadalin.MFS_SPS_Zuordnung"
			SQL_Condit = "where SPS_ConfigNr=" & CStr(xSPS_ConfigNr)
		End If
		
		' Counts the devices assigned to this configuration; HoldOk set here is treated as a
		' database error and ends with False.
		p1 = Get_Result(SQL_Table, "count(DeviceNr)", SQL_Condit, HoldOk)
		If HoldOk Then
			Exit Function 'db error
		End If
		
		' Chooses the count text for the confirmation: LG(847) for configuration 1 without
		' assignments, LG(848) for exactly one, otherwise LG(849) with the number, so another
		' configuration with no devices shows 0 there.
		If p1 = 0 And xSPS_ConfigNr = 1 Then
			'keine Device-Zuordnungen! Zwar existiert noch die Einstellung,
			'aber es sind keine Geräte dem Benutzer zugeordnet! Die müsste er als erstes
			'anlegen!
			LI1 = LG(847)
		ElseIf p1 = 1 Then 
			'1 Geräte ist dem Benutzer zugeordnet!
			LI1 = LG(848)
		Else
			LI1 = using1I(LG(849), p1) '# Geräte sind dem Benutzer zugeordnet!
		End If
		LI2 = vbNewLine & "( " & LI1 & " )"
		
		AskCrit = using2S(LG(284) & LI2, LG(212), xSPS_Desc)
		If MsgBox1(AskCrit, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
			Exit Function
		End If
		
		' Assignments are deleted only if some exist; both deletes pass False as last argument and
		' become final with the Commit below, while any failure rolls back and returns False.
		If p1 > 0 Then
			SQL_Cmd = using2S("DELETE FROM # #", SQL_Table, SQL_Condit)
			If Not SQL_ExecDeleteStatement(TBL_SPSZUORDNUNG, "", "", SQL_Cmd, 100, HoldOk, "", -1, False) Then
				Rollback()
				GoTo Delete_SPS_Config_Exit
			End If
		End If
		
		If IsProBSDevice Then
			SQL_Table = "quadalin.SPS_Config_OEM"
		ElseIf IsACMDevice Then 
			SQL_Table = "quadalin.SPS_Config_ACM"
		Else
			SQL_Table = "quadalin.SPS_Config"
		End If
		SQL_Cmd = using2S("DELETE FROM # #", SQL_Table, SQL_Condit)
		If Not SQL_ExecDeleteStatement(TBL_SPSCONFIG, "", xSPS_Desc, SQL_Cmd, 100, HoldOk, bediener, device.DeviceMndt, False) Then
			Rollback()
			GoTo Delete_SPS_Config_Exit
		End If
		
		If Not Commit() Then
			Rollback()
			GoTo Delete_SPS_Config_Exit
		End If
		' DisplayInfo tells the caller whether assignments were removed along with the
		' configuration.
		DisplayInfo = (p1 > 0) 'sps u. zuordung gelöscht!
		Delete_SPS_Config = True
		
		Exit Function
		
		'probably a db-error
Delete_SPS_Config_Exit: 
		Exit Function
		
	End Function
	
	
	Public Function Get_PTG_IO_Config_deviceF(ByVal xConfig As String) As Boolean
		
		Dim StartPos As Integer
		Dim Value As Integer
		Dim j As Short
		
		' Resets all eight lblSPS labels and switches the panel to the PTG layout: lblEdit 12-19
		' hidden, rows 21-23 and 26-28 and txtEdit 9-11 shown.
		With deviceF
			For j = 0 To 7 '0..7
				.lblSPS(j).Text = ""
				.ToolTip1.SetToolTip(.lblSPS(j), "")
				.lblSPS(j).Tag = ""
			Next 
			
			For j = 12 To 19
				.lblEdit(j).Visible = False
			Next 
			
			For j = 21 To 23
				.lblEdit(j).Visible = True
			Next 
			
			For j = 1 To 3
				.txtEdit(8 + j).Visible = True
			Next 
			
			For j = 26 To 28
				.lblEdit(j).Visible = True
			Next 
			
			'DX_C1:
			.lblEdit(20).Text = LG(1246) & " :" 'PTG
			.lblEdit(21).Text = LG(1282) & " :" 'Triebstellen
			.lblEdit(22).Text = LG(1283) & " 1 :" 'Beleuchtung 1
			.lblEdit(23).Text = LG(1283) & " 2 :" 'Beleuchtung 2
			.lblEdit(24).Text = LG(1284) & " :" 'Türstatus
			
			' xConfig is read as five two-character fields at positions 1, 3, 5, 7 and 9 by
			' valHexStrB into txtEdit(8..12); each Tag keeps the shown text so that
			' Check_PTG_IO_Config_deviceF can detect edits.
			StartPos = 1
			For j = 0 To 4
				Value = valHexStrB(Mid(xConfig, StartPos, 2))
				StartPos = StartPos + 2
				.txtEdit(8 + j).Enabled = True
				.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				.txtEdit(8 + j).Text = CStr(Value)
				.txtEdit(8 + j).Tag = .txtEdit(8 + j).Text
			Next 
			' Users whose device access is ACCESS_SELECT get the five boxes disabled in the
			' read-only colour; the function returns True in every case.
			If ZUGRIFFSRECHT(ZGR_GERAETE) = ACCESS_SELECT Then
				For j = 0 To 4
					.txtEdit(8 + j).Enabled = (False)
					.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				Next 
			End If
		End With
		
		Get_PTG_IO_Config_deviceF = True
	End Function
	
	
	''' <summary>
	''' Shows on deviceF the times of SPS configuration SelConfigNr for an MFS (12), OEM (15) or ACM
	''' device in txtEdit(8..12), in the units Check_SPS_Config_deviceF takes back: the device's own
	''' values while SelConfigNr is its stored SPS_ConfigNr, else those of the configuration. For ACM
	''' the 66-character value goes to lblSPS(1).Tag and the zones' remote flags to lblSPS(2).Tag.
	''' </summary>
	Public Function Get_SPS_Config_deviceF(ByVal DeviceTyp2 As String, ByVal SelConfigNr As Integer, ByVal SPS_ConfigNr As Integer, ByVal DeviceNr As Integer) As Boolean
		Dim d(,) As String
		Dim n, j As Integer
		Dim zz(4) As String
		Dim OwnRow As Boolean = (SelConfigNr = SPS_ConfigNr)
		ReDim d(1, 5)
		Select Case DeviceTyp2
			Case "12", "15"
				' Z1..Z4 are stored in tenths.
				If OwnRow Then
					If Not ReadXRowsXFields(IIf(DeviceTyp2 = "12", "quadalin.MFS_SPS_Zuordnung", "quadalin.OEM_SPS_Zuordnung"), "Z1,Z2,Z3,Z4,ZeitzonenNr", "where DeviceNr=" & DeviceNr, "", 5, 1, d, 100, n) Then Exit Function
					For j = 0 To 4
						If n > 0 Then zz(j) = CStr(IIf(j < 4, valI(d(1, j + 1), False) \ 10, valI(d(1, j + 1), False)))
					Next
				End If
			Case "32", "34", "36", "3C", "3E", "3F"
				If Not ReadXRowsXFields("quadalin.SPS_Config_ACM", "Z66,Z1_Edit,Z2_Edit,Z3_Edit,Z4_Edit", "where SPS_ConfigNr_ACM=" & SelConfigNr, "", 5, 1, d, 100, n) Then Exit Function
				deviceF.lblSPS(1).Tag = d(1, 1)
				deviceF.lblSPS(2).Tag = Left(d(1, 2), 1) & Left(d(1, 3), 1) & Left(d(1, 4), 1) & Left(d(1, 5), 1)
				If OwnRow Then
					Dim z66 As String = Get_Field("quadalin.ACM_SPS_Zuordnung", "Z66", "where DeviceNr=" & DeviceNr)
					If z66 <> "" Then deviceF.lblSPS(1).Tag = z66
				End If
				' Widths and places as Insert_SPS_Config_Zuo writes them; a zone without remote
				' programming is stored in tenths.
				Dim x As String = CStr(deviceF.lblSPS(1).Tag)
				Dim pos() As Integer = {1, 3, 7, 11, SPS_ZZ_OFS_ACM}
				For j = 0 To 4
					If Len(x) >= pos(j) + 1 Then
						n = valHexStrI(Mid(x, pos(j), IIf(j = 0, 2, 4)))
						If j < 4 AndAlso Mid(CStr(deviceF.lblSPS(2).Tag), j + 1, 1) <> "1" Then n = n \ 10
						zz(j) = CStr(n)
					End If
				Next
			Case Else
				Exit Function
		End Select
		For j = 0 To 4
			deviceF.txtEdit(8 + j).Text = zz(j)
			deviceF.txtEdit(8 + j).Tag = zz(j)
		Next
		Get_SPS_Config_deviceF = True
	End Function

	Public Function Check_PTG_IO_Config_deviceF(ByRef DXC1 As String, ByRef IO_changed As Boolean) As Boolean
		
		Dim LI1 As String
		Dim In1(4) As String
		Dim Changed(4) As Boolean
		Dim IsChanged As Boolean
		Dim Max_Value() As Integer = {254, 254, 254, 254, 31}
		Dim WERT As Integer
		Dim j As Short
		With deviceF
			DXC1 = ""
			IO_changed = False
			
			' Only changed fields are validated: the first four must be 1..254 and the fifth 1..31
			' or 0, so e.g. 255 in txtEdit(8) beeps, focuses that box and returns False before any
			' Tag or database value changes.
			For j = 0 To 4
				In1(j) = Trim(.txtEdit(8 + j).Text)
				Changed(j) = (In1(j) <> CStr(.txtEdit(8 + j).Tag))
				If Changed(j) Then
					IsChanged = True
					WERT = valI(In1(j), False)
					If Not (j = 4 And WERT = 0) Then
						Select Case WERT
							Case 1 To Max_Value(j) 'OK
							Case Else 'error
								BeepZ()
								xSetFocus(.txtEdit(8 + j), False)
								Exit Function
						End Select
					End If
				End If
			Next 
			' DXC1 is rebuilt from all five fields, changed or not, plus a trailing "0", giving
			' six fields; Config_PTG_IO expects DX_C1 to be six bytes (twelve characters) long.
			For j = 0 To 4
				'neuen wert übernehmen:
				.txtEdit(8 + j).Tag = In1(j)
				
				'string für update bereitstellen:
				DXC1 = DXC1 & ByteStringToHex(In1(j))
			Next 
			DXC1 = DXC1 & ByteStringToHex("0") 'CFG7 neu wird gelöscht!
			
			' The device field and its change record are written only when a field changed; with
			' no change the result is True and IO_changed False, and a failed write returns False.
			If IsChanged Then
				LI1 = LG(494) 'config changes
				If Not Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_C1", DXC1, LI1, bediener, True) Then
					GoTo Check_PTG_IO_Config_deviceF_Exit
				End If
				If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), "", bediener, -1, True) Then
					GoTo Check_PTG_IO_Config_deviceF_Exit
				End If
				IO_changed = True
			End If
		End With
		Check_PTG_IO_Config_deviceF = True
		Exit Function
		
Check_PTG_IO_Config_deviceF_Exit: 
	End Function
	
	
	Public Sub Config_PTG_IO(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
		
		Dim SQL_Table As String
		Dim SQL_Field As String
		Dim SQL_Condit As String
		Dim sIO As String
		Dim xProgInfo As String
		Dim Info1 As String
		Dim ShowAlarm As Boolean
		
		ShowAlarm = False
		' Only type "18" devices are handled; any other type returns at once with DbError
		' untouched.
		If CStr(xdevice(dIdx).DeviceTyp.Value) = "18" Then
			SPS_EpromLen(1) = 6
			'Config aus Datenbank abrufen, bzw. read-failseave-Datei:
			SQL_Table = "quadalin.Devices"
			SQL_Field = "DX_C1"
			SQL_Condit = "where DeviceNr=" & CStr(xdevice(dIdx).DeviceNr)
			' An empty DX_C1 or a database error ends the routine without programming the device.
			sIO = Get_Field(SQL_Table, SQL_Field, SQL_Condit, DbError, False)
			If sIO = "" Or DbError Then
				Exit Sub
			End If
			
			Info1 = LeserName(CInt(xdevice(dIdx).DeviceNr), CInt(xdevice(dIdx).LeserNr), xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbNewLine
			xProgInfo = LG(494) & " .........." 'DIO-config
			lblProgdevInfo.Text = Info1 & xProgInfo
			pause(200)
			
			SPS_EpromBuf(1) = sIO
			' The stored value must be exactly SPS_EpromLen(1)*2 = 12 characters; any other length
			' shows a debug message and sends nothing.
			If SPS_EpromLen(1) * 2 <> Len(SPS_EpromBuf(1)) Then
				Dim Fehler As String
				Fehler = using1S(LG(772), LG(494))
				MsgBoxDbg(Format2(Fehler, sIO), MsgBoxStyle.Exclamation, "")
				Exit Sub
			End If
			pbProgdev.Value = 0
			pbProgdev.Maximum = 1
			pause(200)
			' OnlineStatus is set to -3 before progdev and read back afterwards: 0 marks the
			' device's DeviceTypDesc as "error", any other value is reset to 0.
			xdevice(dIdx).OnlineStatus = -3
			progdev(1, "F8", TaggedDevices, ShowAlarm, pbProgdev, -1)
			If xdevice(dIdx).OnlineStatus = 0 Then
				'Error!
				xdevice(dIdx).DeviceTypDesc = "error"
				Exit Sub
			End If
			xdevice(dIdx).OnlineStatus = 0
			pause(200)
		End If
	End Sub
	
	
	'mVerz:
	Public Function Get_PRO_IO_Config_deviceF(ByVal IsProBSDevice As Boolean, ByVal xConfig4 As String, ByVal xConfig8 As String) As Boolean
		
		' Shows the DX_S4 and DX_S8 values in the PRO layout: the PTG rows are hidden, txtEdit(8)
		' and txtEdit(12) take DX_S4, and txtEdit(9) and txtEdit(10) take DX_S8.
		Dim StartPos As Integer
		Dim Value As Integer
		Dim j As Short
		Dim tDXS8(2) As Integer
		
		With deviceF
			For j = 0 To 7 '0..7
				.lblSPS(j).Text = ""
				.ToolTip1.SetToolTip(.lblSPS(j), "")
				.lblSPS(j).Tag = ""
			Next 
			
			For j = 12 To 19
				.lblEdit(j).Visible = False
			Next 
			
			For j = 21 To 23
				.lblEdit(j).Visible = False
			Next 
			
			For j = 1 To 3
				.txtEdit(8 + j).Visible = False
			Next 
			
			For j = 26 To 28
				.lblEdit(j).Visible = False
			Next 
			
			'DX_S4:
			.lblEdit(20).Text = LG(1370) & " :" '"PTG 18"
			.lblEdit(21).Text = ""
			.lblEdit(22).Text = ""
			.lblEdit(23).Text = ""
			.lblEdit(24).Text = LG(1284) & " :" 'Türstatus
			
			' Step 4 visits only j=0 and j=4 while StartPos still advances by two, so characters
			' 1-2 of xConfig4 go to txtEdit(8) and characters 3-4 go to txtEdit(12).
			StartPos = 1
			For j = 0 To 4 Step 4
				Value = valHexStrB(Mid(xConfig4, StartPos, 2))
				StartPos = StartPos + 2
				.txtEdit(8 + j).Enabled = True
				.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				.txtEdit(8 + j).Text = CStr(Value)
				.txtEdit(8 + j).Tag = .txtEdit(8 + j).Text
			Next 
			If ZUGRIFFSRECHT(ZGR_GERAETE) = ACCESS_SELECT Then
				For j = 0 To 4 Step 4
					.txtEdit(8 + j).Enabled = (False)
					.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				Next 
			End If
			
			'DX_S8:
			tDXS8(0) = valHexStrB(Mid(xConfig8, 3, 2))
			' The first field of xConfig8 is skipped: characters 3-4 and 5-6 become tDXS8(0) and
			' tDXS8(1) for txtEdit(9) and txtEdit(10).
			tDXS8(1) = valHexStrB(Mid(xConfig8, 5, 2))
			
			'Ofs frequenz aktivieren im txtEdit_11:
			.lblEdit(21).Visible = True 'ofs-frequenz
			.txtEdit(9).Visible = True
			'abh. bbus-type-flag: Tür2, Türöffnung ofset:
			.lblEdit(22).Visible = (IsProBSDevice) 'ofs-frequenz
			' txtEdit(10) and its label are shown only for OEM devices (IsProBSDevice).
			.txtEdit(10).Visible = (IsProBSDevice)
			
			.lblEdit(21).Text = LG(1450) & " :" 'ofs-frequenz
			.lblEdit(22).Text = LG(1451) & " :" 'tür2/tool/tot
			
			Dim ZT(2) As Boolean
			' Editing txtEdit(9) needs more than ACCESS_SELECT plus UserIsDBA, and txtEdit(10)
			' also needs IsProBSDevice; otherwise the box is disabled in the read-only colour.
			ZT(0) = Not (ZUGRIFFSRECHT(ZGR_GERAETE) = ACCESS_SELECT)
			ZT(1) = (ZT(0) And UserIsDBA)
			ZT(2) = (ZT(0) And UserIsDBA And IsProBSDevice)
			For j = 1 To 2
				If ZT(j) Then
					.txtEdit(8 + j).Enabled = True
					.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				Else
					.txtEdit(8 + j).Enabled = False
					.txtEdit(8 + j).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				End If
			Next 
			
			'.txtEdit(9)
			.txtEdit(9).Text = CStr(tDXS8(0))
			.txtEdit(9).Tag = .txtEdit(9).Text
			
			'.txtEdit(10)
			.txtEdit(10).Text = CStr(tDXS8(1))
			.txtEdit(10).Tag = .txtEdit(10).Text
		End With
		
		Get_PRO_IO_Config_deviceF = True
	End Function
	
	
	Public Function Check_PRO_IO_Config4_deviceF(ByRef DXS4 As String, ByRef IO_changed As Boolean) As Boolean
		
		Dim LI1 As String
		Dim [In](4) As String
		Dim Changed(4) As Boolean
		Dim IsChanged As Boolean
		' Only indexes 0 and 4 are visited (Step 4), so the zero entries never apply; txtEdit(8)
		' must be 1..30 and txtEdit(12) 1..31 or 0, and txtEdit(9) and txtEdit(10) are not saved
		' here.
		Dim Max_Value() As Integer = {30, 0, 0, 0, 31} 'ptg18,tür2/tool/tot
		Dim WERT As Integer
		Dim xWert As Integer
		Dim txt2 As String
		Dim j As Short
		With deviceF
			DXS4 = ""
			IO_changed = False
			
			For j = 0 To 4 Step 4
				[In](j) = Trim(.txtEdit(8 + j).Text)
				Changed(j) = ([In](j) <> CStr(.txtEdit(8 + j).Tag))
				If Changed(j) Then
					IsChanged = True
					WERT = valI([In](j), False)
					If Not (j = 4 And WERT = 0) Then
						Select Case WERT
							Case 1 To Max_Value(j) 'OK
								'txtEdit(4) = "Türöffnungszeit":
								If j = 4 Then
									' When the changed door value is set, a configuration is
									' selected in cbSPSConfig and txtOfficeZE is shown,
									' MIFARE1.Check_ZZoneInZZone gets the new value and the office
									' value; a True result switches tabs, shows LG(1825) with both
									' numbers and returns False.
									If .cbSPSConfig.ListIndex > 0 Then
										If .txtOfficeZE.Visible Then
											Dim nVal1 As Integer = WERT
											Dim nVal2 As Integer = valI(.txtOfficeZE.Text, False)
											If nVal1 > 0 Then
												If MIFARE1.Check_ZZoneInZZone(nVal1, nVal2) Then
													.TabX.SelectedTab = ._TabX_Switch
													xSetFocus(._txtEdit_12, False)
													MsgBox1(using2I(LG(1825), nVal1, nVal2), MsgBoxStyle.Exclamation, "")
													Exit Function
													
												End If
											End If
										End If
									End If
								End If
							Case Else 'error
								.TabX.SelectedTab = ._TabX_Switch
								xSetFocus(.txtEdit(8 + j), False)
								BeepZ()
								Exit Function
						End Select
					End If
				End If
			Next 
			
			For j = 0 To 4 Step 4
				'neuen wert übernehmen:
				.txtEdit(8 + j).Tag = [In](j)
				
				'string für update bereitstellen:
				DXS4 = DXS4 & ByteStringToHex([In](j))
			Next 
			
			' valHexStrI turns the hex text of both fields into one integer, and DX_S4 is stored
			' as that number's decimal text rather than as the DXS4 string.
			xWert = valHexStrI(DXS4)
			
			If IsChanged Then
				Dim txt As String
				Dim sTmp As String
				txt = ""
				' The log text names each changed field as label=value, joined by AddByComma when
				' both fields changed.
				If Changed(0) Then
					sTmp = LG(1370) & "=" & [In](0)
					txt = sTmp
				End If
				If Changed(4) Then
					sTmp = LG(1284) & "=" & [In](4)
					txt = AddByComma(txt, sTmp) 'mit Komma einfügen
				End If
				txt2 = Format2(LG(494), txt) 'config changes
				LI1 = txt2
				If Not Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_S4", CStr(xWert), LI1, bediener, True) Then
					GoTo Check_PRO_IO_Config4_deviceF_Exit
				End If
				If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), "", bediener, -1, True) Then
					GoTo Check_PRO_IO_Config4_deviceF_Exit
				End If
				IO_changed = True
			End If
		End With
		' True also when nothing changed; a failed database write jumps past this line and returns
		' False.
		Check_PRO_IO_Config4_deviceF = True
		Exit Function
		
Check_PRO_IO_Config4_deviceF_Exit: 
	End Function
	
End Module
