' Handles the button that reads the device list out of the connected handheld and merges it into
' the database. It pages through the handheld's memory with DOMCOM1.Send_DomCom until it gets an
' empty reply, a cancel or a failed send. Each reply is cut into fixed-size records; the record
' size depends on which handheld generation was detected. Each record gives a type code, a serial
' number and, on newer handhelds, configuration blocks that are checked against the database
' through SB_ZM_RD, DEVICE1 and MASTERCARD1. All counted changes are committed or rolled back
' together at Cleanup, and then a summary is shown.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports els5.CONSTS

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Control leaves the record loop through three labels: nextdevice skips to the next record,
	''' Cleanup ends processing but still commits or rolls back, and canceled_exit skips both commit
	''' and summary and only restores the UI.
	''' </summary>
	Public Sub cmdGetDevices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGetDevices.Click
        ' Set by CheckAndUpdateMastercardDevice. Once True, processing stops, and Cleanup shows
        ' only a fixed message instead of committing or summarising.
        Dim Mifare_is_attached As Boolean = False 'MIFGHF
        Dim have_change_Mifare As Boolean = False 'MIFGHF
        
        ' Only indexes 1 to 3 are used. The array is cleared for every record so that one record's
        ' reader blocks never carry over to the next.
        Dim rd_values(3) As String

        ' Reused for every record. In the default version Get_Device_Zuordnung refills it;
        ' otherwise its DeviceNr is overwritten with the current device.
        Dim DeviceZuordnung As ZuoDeviceType
        DeviceZuordnung.Initialize()

        Dim hex_typ, snr, devicestr, messagestr, virtualstr, devicemessagestr As String
        Dim MsgSel60Str2, MsgSel60Str3, MsgSel60Str4 As String
        Dim ZugeordnetDevices As String
        Dim scard_data As String
        Dim zm_conf_hex, zm_config_str As String
        Dim pro_value, acm_value As String
        Dim pStr As String
        Dim strData As String = ""
        Dim leserstr As String = ""
        Dim leserdesc As String = ""
        Dim msg As String = ""

        Dim Send_ok, Error_found As Boolean
        Dim Databasechanged As Boolean
        Dim response As Boolean
        Dim insertflag, RecordOK As Boolean
        Dim IsVirtualHere, IsMifareHere As Boolean
		
		Dim ChangeCode As MsgBoxResult
		
		Dim PflegeModus As Boolean
        Dim DeviceAdded, DeviceStatusChanged As Boolean
		
		Dim GetModus_change_max_Trsp As Boolean
		Dim GetModus_change_zm_conf, GetModus_change_rd_conf As Boolean
		Dim GetModus_change_pro_conf, GetModus_change_acm26_conf As Boolean
		
		' These counters accumulate across all pages. At Cleanup, InsertAnzahl and the Auto*
		' counters decide whether a commit is attempted, and GetModeAnzahl, AutoOtherHeldAnzahl,
		' WrongStatusAnzahl and WrongMandantAnzahl feed the summary.
		Dim StartHeldMandant, GetModeAnzahl, InsertAnzahl As Integer
		Dim AutoInsertAnzahl, AutoDeleteAnzahl, AutoAlreadyAnzahl, WrongStatusAnzahl, WrongMandantAnzahl, AutoOtherHeldAnzahl As Integer
		Dim BenNr As Integer
		Dim DeviceInfoNr, Get_Trsp As Integer
		
		Dim RecordLen As Integer
		Dim Total_CSN_Begin_idx As Integer
		Dim idx As Integer
		Dim defect_lsb As Integer
		Dim handheld_version As Integer
		Dim handheld_firmware As Integer
		Dim trsp_value As Integer
		Dim rd_max As Integer
		Dim zm_conf_nr As Integer
        Dim mfk_len As Byte

        Dim have_mifare As Boolean
		
		' The busy cursor stays until canceled_exit resets MousePointer to 0.
		MousePointer = DXS1_IDX

        ' DoEvents lets the tab switch render before the device queries start.
        If TabX.TabPages.Item(TabX.SelectedIndex).Name <> _TabX_Hheld.Name Then
            TabX.SelectedTab = _TabX_Hheld
            ELS5_FCT.DoEvents(False)
        End If
		
        ' Reset so that a cancel from an earlier run does not abort this one. It is checked both
        ' before and after every send.
        CancelRequest = False
        
        Buttons_Enable(False, True, True)

        ' Disabled for the whole run; every exit path reaches canceled_exit, which enables it
        ' again.
        TabX.Enabled = False

        ' Outside the default version, lstDevice collects this run's results, so it starts empty.
        If Not DEFAULT_ELS_VERSION Then lstDevice.Clear()
		
		' For type 04 handhelds, a preliminary query returns a type code built from the 2nd and
		' 4th reply characters. Comparing that code with ZE_B_IDX selects a record length of 6 or
		' 5 and the matching paged command. From here on, handheld_version doubles as the record
		' length in characters.
		If IsTyp04Hheld = True Then
			scard_data = "Q"
			If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), scard_data, -1, 0, deviceX.IsProgramer, msg) = False Then GoTo canceled_exit
			
			hex_typ = Mid(msg, 2, 1) & Mid(msg, 4, 1)
			
			If valB(hex_typ) >= ZE_B_IDX Then
				handheld_version = 6
                scard_data = "P8X"
			Else
				handheld_version = 5
                scard_data = "B8"
			End If
			
		ElseIf IsTyp08Hheld = True Then 
			
			' Firmware below 44 gives 65-character records, anything else 75. For every other
			' handheld type handheld_firmware stays 0, so the firmware >= 55 checks further down
			' can only pass for type 08.
			If HANDHELD1.Get_HandheldVersion2(device.DeviceNr, handheld_firmware) = False Then GoTo canceled_exit
			
            If handheld_firmware < 44 Then
                handheld_version = 65
                scard_data = "A8"
            Else
                handheld_version = 75
                scard_data = "7"
                ' Only 75-character handhelds turn on the per-record DeviceTypSNrExists and
                ' VirtualDeviceExists lookups.
                have_mifare = DEVICE1.DeviceTypExists("'42'", Error_found) 'MIFGHF
            End If
        Else 
            handheld_version = 5
            scard_data = "B8"
        End If
		
        ' The first DXI4_IDX characters of the device description are passed to every SB_ZM_RD
        ' check.
        pStr = Mid(device.DeviceDesc, 1, DXI4_IDX)
        ' Starting at -1 makes the first request send page 0. Each pass of the loop then asks for
        ' the next page.
        defect_lsb = -1
		Do
			
			If CancelRequest = True Then Exit Do
			defect_lsb = defect_lsb + 1
			
			Send_ok = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), scard_data, defect_lsb, 0, deviceX.IsProgramer, strData)
			
			If CancelRequest = True Or Send_ok = False Then Exit Do
			
			' An empty reply ends paging normally. If the length is not a multiple of the record
			' size, Send_ok is set False; the run then goes on to Cleanup but shows no summary.
			' Example: with 65-character records, 130 characters are two records, while 131 is an
			' error.
			RecordLen = Len(strData)
			If RecordLen = 0 Then Exit Do
            If (RecordLen Mod handheld_version) <> 0 Then
                MsgBoxDbg(using1I("GET_DEVICES: MOD-#-ERROR", handheld_version), MsgBoxStyle.Exclamation, "")
                Send_ok = False
                Exit Do
            End If
			
			' Total_CSN_Begin_idx is the 1-based start of each record. For 75-character records
			' that is 1, 76, 151 and so on. All Mid offsets below are relative to it.
			For Total_CSN_Begin_idx = 1 To RecordLen Step handheld_version
                GetModeAnzahl = GetModeAnzahl + 1
				
				' Character 0 of the record is the type; characters 1 to 4 form the serial number.
				' Both pass through hex0 with width 2, and virtualstr joins them as type.serial.
				hex_typ = hex0(Asc(Mid(strData, Total_CSN_Begin_idx, 1)), 2)
				devicestr = AddHk(hex_typ)
				snr = ""
				
				For idx = 1 To 4
					snr = snr & hex0(Asc(Mid(strData, Total_CSN_Begin_idx + idx, 1)), 2)
				Next idx
				messagestr = AddHk(snr)
				virtualstr = hex_typ & "." & snr
				devicemessagestr = ""
                ' Each record starts from these sentinel values. Later guards (trsp_value <> -1,
                ' zm_conf_nr <> -1, pro_value.Length = 40, rd_max <> 0) skip an update whenever
                ' the record did not supply that value.
                mfk_len = 255
                trsp_value = -1
                zm_conf_nr = -1
                zm_config_str = ""
                rd_max = -1
                Array.Clear(rd_values, 0, rd_values.Length)
                acm_value = ""
                pro_value = ""
                IsMifareHere = False
				IsVirtualHere = False 'MIFGHF
				
                ' In 6-character records, character 5 selects the maximum trsp. A value of 8 gives
                ' 500 for types 11 and 13 and 1000 for type 12; a value of 50 gives 3000 for any
                ' type. Any other value leaves -1, so no trsp update is made.
                If handheld_version = 6 Then
                    mfk_len = CByte(Asc(Mid(strData, Total_CSN_Begin_idx + 5, 1)))

                    Select Case mfk_len
                        Case 8
                            Select Case hex_typ
                                Case "11", "13"
                                    trsp_value = 500
                                Case "12"
                                    trsp_value = 1000
                            End Select
                        Case 50
                            trsp_value = 3000
                    End Select
                End If
				
                If handheld_version = 65 Or handheld_version = 75 Then

                    ' In 65/75-character records, characters 5 to 44 hold a 40-character
                    ' description, which goes through CheckSql before it can be stored. Character
                    ' 45 is the length byte that the type-specific cases below read.
                    devicemessagestr = CheckSql(Mid(strData, Total_CSN_Begin_idx + 5, 40), True)

                    mfk_len = CByte(Asc(Mid(strData, Total_CSN_Begin_idx + 45, 1)))

                    ' If the type and serial already exist, the virtual lookup is skipped.
                    ' IsVirtualHere only affects the trsp choice for types 26 and 36. Lookup
                    ' errors jump to canceled_exit, which bypasses both commit and rollback.
                    If have_mifare Then
                        IsMifareHere = DEVICE1.DeviceTypSNrExists(hex_typ, snr, Error_found)
                        If Error_found Then
                            GoTo canceled_exit
                        End If
                        If Not IsMifareHere Then
                            IsVirtualHere = DEVICE1.VirtualDeviceExists(hex_typ, snr, BenNr, Error_found)
                            If Error_found Then
                                GoTo canceled_exit
                            End If
                        End If
                    End If

                    Select Case hex_typ
                        Case "11", "13"
                            Select Case mfk_len
                                Case 8
                                    trsp_value = 500
                                Case 50
                                    trsp_value = 3000
                            End Select
                        Case "12"
                            Select Case mfk_len
                                Case 8
                                    trsp_value = 1000
                                Case 50
                                    trsp_value = 3000
                            End Select
                        Case "15"
                            Select Case mfk_len
                                Case 3
                                    trsp_value = 1000
                                Case 63
                                    trsp_value = 3000
                            End Select
                            ' Five characters starting at offset 47 form a 10-hex-digit
                            ' configuration, which ZMConf10ToLong converts. The raw MTRA_IDX
                            ' characters from offset 45 are kept as hex in zm_config_str for
                            ' CheckAndUpdateZMConf.
                            zm_conf_hex = hex0(Asc(Mid(strData, Total_CSN_Begin_idx + 47, 1)), 2)
                            For idx = 1 To 4
                                zm_conf_hex = zm_conf_hex & hex0(Asc(Mid(strData, Total_CSN_Begin_idx + 47 + idx, 1)), 2)
                            Next idx
                            zm_conf_nr = SB_ZM_RD.ZMConf10ToLong(zm_conf_hex)
                            zm_config_str = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, MTRA_IDX), False)
                        Case "16"
                        Case "21", "22"
                            pro_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, DXI4_IDX), False)
                            If handheld_version = 75 Then acm_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 65, MTRA_IDX), False)
                        Case "32", "34"
                            trsp_value = 1000
                            ' For these types rd_max is taken directly from character 46. The
                            ' three 5-character reader blocks start at offsets 47, 52 and 57.
                            rd_max = Asc(Mid(strData, Total_CSN_Begin_idx + 46, 1))

                            rd_values(1) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 47, 5), False)
                            rd_values(2) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 52, 5), False)
                            rd_values(3) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 57, 5), False)
                        Case "26", "36"
                            ' In intelligent mode a record found as virtual gets 3000, and any
                            ' other record gets 300. Outside intelligent mode the value is always
                            ' 3000.
                            If PRO_TRSMODE_INTELLIGENT = True Then
                                If IsVirtualHere = True Then
                                    trsp_value = 3000
                                Else
                                    trsp_value = 300
                                End If
                            Else
                                trsp_value = 3000
                            End If

                            rd_values(1) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, 5), False)
                            rd_values(2) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 50, 5), False)
                            rd_values(3) = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 55, 5), False)

                            ' rd_max counts only the blocks whose hex is neither all F nor all 0
                            ' over MTRA_IDX characters. Example: blocks X, FFFF…, 0000… give
                            ' rd_max 1. A count of 0 later skips CheckAndUpdateRDConf.
                            rd_max = 0

                            If rd_values(1) <> StringS(UCase("f"), MTRA_IDX) Then
                                If rd_values(1) <> StringS(UCase("0"), MTRA_IDX) Then rd_max = rd_max + 1
                            End If
                            If rd_values(2) <> StringS(UCase("f"), MTRA_IDX) Then
                                If rd_values(2) <> StringS(UCase("0"), MTRA_IDX) Then rd_max = rd_max + 1
                            End If
                            If rd_values(3) <> StringS(UCase("f"), MTRA_IDX) Then
                                If rd_values(3) <> StringS(UCase("0"), MTRA_IDX) Then rd_max = rd_max + 1
                            End If

                            If hex_typ = "26" Then
                                ' For type 26 the pro block starts at the same offset 45 as the
                                ' reader blocks, so the same characters feed both.
                                pro_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, DXI4_IDX), False)
                                If handheld_version = 75 Then acm_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 65, MTRA_IDX), False)
                            End If

                        Case "40", "41", "47", "49", "4B", "4D", "4F"
                            ' The pro block is taken from offset 45 with length DXI4_IDX. The acm
                            ' block at offset 65 exists only in 75-character records.
                            pro_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, DXI4_IDX), False)
                            If handheld_version = 75 Then acm_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 65, MTRA_IDX), False)
                        Case "48"
                            ' Type 48, and every type not listed above, gets pro/acm data only
                            ' when MIFARE1.IsMifareDevice accepts its type code.
                            If MIFARE1.IsMifareDevice(hex_typ, False) = True Then 'MIFGHF
                                pro_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, DXI4_IDX), False)
                                If handheld_version = 75 Then acm_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 65, MTRA_IDX), False)
                            End If
                        Case Else
                            If MIFARE1.IsMifareDevice(hex_typ, False) = True Then 'MIFGHF
                                pro_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 45, DXI4_IDX), False)
                                If handheld_version = 75 Then
                                    acm_value = StringToHex2x(Mid(strData, Total_CSN_Begin_idx + 65, MTRA_IDX), False)
                                End If
                            End If
                    End Select
                End If

                Select Case hex_typ
                    ' Only these types are processed further; any other type gets a debug message
                    ' and counts only toward GetModeAnzahl. Types 28 and 29 are accepted here but
                    ' fell into Case Else when the configuration was parsed.
                    Case "11", "12", "13", "15", "16", "21", "22", "26", "32", "34", "36", "40", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                        ' When the record exists, this call fills BenNr, leserstr, leserdesc,
                        ' DeviceInfoNr and Get_Trsp, which the checks below rely on.
                        If DEVICE1.Get_DeviceInfo("", devicestr, messagestr, BenNr, leserstr, leserdesc, DeviceInfoNr, Get_Trsp) = True Then
                            insertflag = True

                            ' For a known record on a type 08 handheld, each configuration check
                            ' sets its GetModus_change_* flag, and Cleanup uses those flags for a
                            ' configuration-only commit. On a failure, control jumps to Cleanup
                            ' with Error_found set. Cleanup still commits any counted inserts;
                            ' Error_found only suppresses the summary.
                            If IsTyp08Hheld = True Then
                                If hex_typ = "15" AndAlso zm_conf_nr <> -1 Then
                                    If SB_ZM_RD.CheckAndUpdateZMConf(hex_typ, BenNr, zm_conf_nr, zm_config_str, pStr, False, GetModus_change_zm_conf) = False Then
                                        Error_found = True
                                        GoTo Cleanup
                                    End If
                                End If
                                If hex_typ = "26" Or hex_typ = "32" Or hex_typ = "34" Or hex_typ = "36" Then
                                    If rd_max <> 0 Then
                                        If SB_ZM_RD.CheckAndUpdateRDConf(hex_typ, BenNr, Get_Trsp, rd_max, rd_values, pStr, False, GetModus_change_rd_conf) = False Then
                                            Error_found = True
                                            GoTo Cleanup
                                        End If
                                    End If

                                End If
                                ' pro_value is checked only when the hex conversion produced
                                ' exactly 40 characters.
                                If pro_value.Length = 40 Then
                                    If SB_ZM_RD.CheckAndUpdateProConf(hex_typ, BenNr, Get_Trsp, pro_value, acm_value, pStr, False, GetModus_change_pro_conf) = False Then
                                        Error_found = True
                                        GoTo Cleanup
                                    End If
                                End If

                                If hex_typ = "26" AndAlso acm_value.Length = DXI4_IDX Then
                                    If SB_ZM_RD.CheckAndUpdateAcm26Conf(hex_typ, BenNr, Get_Trsp, pro_value, acm_value, pStr, False, GetModus_change_acm26_conf) = False Then
                                        Error_found = True
                                        GoTo Cleanup
                                    End If
                                End If

                                ' On firmware 55 or later, the mastercard check ends the whole run
                                ' if a card is attached and changed, if an error occurs, or if
                                ' has_change_mifare comes back True.
                                If hex_typ = "26" Or hex_typ = "2E" Or hex_typ = "2F" Or hex_typ = "48" Or hex_typ = "28" Or hex_typ = "29" Then
                                    If handheld_firmware >= 55 Then
                                        Dim has_change_mifare As Boolean = Nothing

                                        have_change_Mifare = MASTERCARD1.CheckAndUpdateMastercardDevice(device.DeviceNr, BenNr, hex_typ, snr, leserdesc, response, Error_found, has_change_mifare, Mifare_is_attached)

                                        If (Mifare_is_attached AndAlso have_change_Mifare <> False) OrElse Error_found = True OrElse has_change_mifare Then
                                            GoTo Cleanup
                                        End If
                                    End If
                                End If
                            End If

                            ' Runs for any record whose type and length byte produced a trsp
                            ' value, on every handheld type.
                            If trsp_value <> -1 Then
                                If DEVICE1.CheckAndUpdateMaxTrsp(hex_typ, BenNr, trsp_value, False, GetModus_change_max_Trsp) = False Then
                                    Error_found = True
                                    GoTo Cleanup
                                End If
                            End If
                        Else
                            ' No database record exists for this type and serial. If an earlier
                            ' record already attached a mastercard, the run stops here.
                            If Mifare_is_attached = True Then
                                GoTo Cleanup
                            End If

                            If IsTyp08Hheld = True Then
                                ' On type 08 handhelds the prompt label also shows the record's
                                ' description.
                                leserdesc = virtualstr & " " & AddHdLR(devicemessagestr)
                            Else
                                leserdesc = virtualstr
                            End If
                            ' The prompt appears until the user picks result 8 or Cancel; either
                            ' choice suppresses it for the rest of the run. ChangeCode keeps its
                            ' last value, so after Cancel every later unknown record is declined.
                            ' After 8, every later one is inserted.
                            If Not (DeviceAdded Or DeviceStatusChanged) Then
                                msg = DEVICE1.Get_DeviceTypDesc(hex_typ, Error_found)

                                If Error_found Then GoTo Cleanup
                                ' The suffix is added for trsp 3000 unless the type starts with
                                ' "4" or is 36, 3E or 3F. Example: type 12 with length byte 50
                                ' gets it; type 36 does not.
                                If trsp_value = 3000 AndAlso Mid(hex_typ, 1, 1) <> "4" Then
                                    If hex_typ <> "36" AndAlso hex_typ <> "3E" AndAlso hex_typ <> "3F" Then msg = msg & " XL"
                                End If

                                msg = using2S(LG(166), ar(8), msg & " " & leserdesc) & vbCrLf
                                msg = msg & LG(1034) & vbCrLf & vbCrLf 'DOMHID
                                msg = msg & LG(1035)
                                ChangeCode = MsgBox4(msg)

                                ' A result of 8 sets DeviceAdded, which inserts this record and
                                ' every later unknown record without asking.
                                DeviceAdded = (ChangeCode = CType(8, MsgBoxResult))
                                If DeviceAdded = False Then DeviceStatusChanged = (ChangeCode = MsgBoxResult.Cancel)
                            End If

                            If DeviceAdded Or ChangeCode = MsgBoxResult.Yes Then
                                ' After the insert, Get_DeviceInfo is read again to get the new
                                ' BenNr and Get_Trsp, which the mastercard, configuration and trsp
                                ' checks below need.
                                If DEVICE1.Insert_Device_Dummy(devicestr, messagestr, devicemessagestr, 0, bediener, MANDANT1.Get_MandantNr_cb(cbMandant), 0, BenNr, False) = False Then
                                    Error_found = True
                                    GoTo Cleanup
                                End If
                                If DEVICE1.Get_DeviceInfo("", devicestr, messagestr, BenNr, leserstr, leserdesc, DeviceInfoNr, Get_Trsp) = False Then
                                    MsgBoxDbg(using1S(LG(165), virtualstr), MsgBoxStyle.Exclamation, "")
                                    Error_found = True
                                    GoTo Cleanup
                                End If
                                InsertAnzahl = InsertAnzahl + 1

                                ' This repeats the known-record checks against the newly inserted
                                ' entry; here the mastercard check runs before the configuration
                                ' checks.
                                If hex_typ = "26" Or hex_typ = "2E" Or hex_typ = "2F" Or hex_typ = "48" Or hex_typ = "28" Or hex_typ = "29" Then
                                    If handheld_firmware >= 55 Then
                                        Dim has_change_mifare As Boolean = Nothing

                                        have_change_Mifare = MASTERCARD1.CheckAndUpdateMastercardDevice(device.DeviceNr, BenNr, hex_typ, snr, leserdesc, response, Error_found, has_change_mifare, Mifare_is_attached)

                                        If (Mifare_is_attached AndAlso have_change_Mifare <> False) OrElse Error_found = True OrElse has_change_mifare Then
                                            GoTo Cleanup
                                        End If
                                    End If
                                End If

                                If IsTyp08Hheld = True Then
                                    If hex_typ = "15" AndAlso zm_conf_nr <> -1 Then
                                        If SB_ZM_RD.CheckAndUpdateZMConf(hex_typ, BenNr, zm_conf_nr, zm_config_str, pStr, False, GetModus_change_zm_conf) = False Then
                                            Error_found = True
                                            GoTo Cleanup
                                        End If
                                    End If
                                    If hex_typ = "26" Or hex_typ = "32" Or hex_typ = "34" Or hex_typ = "36" Then
                                        If rd_max <> 0 Then
                                            If SB_ZM_RD.CheckAndUpdateRDConf(hex_typ, BenNr, Get_Trsp, rd_max, rd_values, pStr, False, GetModus_change_rd_conf) = False Then
                                                Error_found = True
                                                GoTo Cleanup
                                            End If
                                        End If

                                    End If
                                    If pro_value.Length = 40 Then
                                        If SB_ZM_RD.CheckAndUpdateProConf(hex_typ, BenNr, Get_Trsp, pro_value, acm_value, pStr, False, GetModus_change_pro_conf) = False Then
                                            Error_found = True
                                            GoTo Cleanup
                                        End If
                                    End If

                                End If
                                If trsp_value <> -1 Then
                                    If DEVICE1.CheckAndUpdateMaxTrsp(hex_typ, BenNr, trsp_value, False, GetModus_change_max_Trsp) = False Then
                                        Error_found = True
                                        GoTo Cleanup
                                    End If
                                End If
                                ' insertflag True sends the new record into the assignment step
                                ' below. A declined record is only listed, and only outside the
                                ' default version.
                                insertflag = True
                            Else
                                insertflag = False
                                If DEFAULT_ELS_VERSION = False Then
                                    lstDevice.AddItem(virtualstr)
                                End If
                            End If
                        End If

                        ' In the default version the existing assignment is read, and PflegeModus
                        ' is True when any device already holds the record. Otherwise DeviceNr is
                        ' forced to the current device, so the record always takes the
                        ' already-assigned branch.
                        If insertflag = True Then
                            If DEFAULT_ELS_VERSION = True Then
                                HANDHELD1.Get_Device_Zuordnung(BenNr, DeviceZuordnung, Error_found)
                                If Error_found = True Then
                                    GoTo Cleanup
                                End If
                                PflegeModus = DeviceZuordnung.DeviceNr > 0
                            Else
                                DeviceZuordnung.DeviceNr = device.DeviceNr
                                PflegeModus = False
                            End If
                            StartHeldMandant = MANDANT1.Get_Device_Mandant(BenNr, Error_found)
                            If Error_found = True Then
                                GoTo Cleanup
                            End If
                            ' If the record is already assigned here, it counts as a wrong mandant
                            ' when a mandant is selected and differs. The default version, or a
                            ' wrong mandant, skips listing the record.
                            If DeviceZuordnung.DeviceNr = device.DeviceNr Then
                                RecordOK = True
                                If mandant.MandantSelected = True Then
                                    If StartHeldMandant <> mandant.MandantNr Then
                                        WrongMandantAnzahl = WrongMandantAnzahl + 1
                                        RecordOK = False
                                    End If
                                End If
                                If DEFAULT_ELS_VERSION = True Or RecordOK = False Then
                                    GoTo nextdevice
                                End If
                                ' When there is no reader string, the list entry falls back to
                                ' BenNr.
                                If leserstr = "" Then
                                    msg = Format2(leserdesc, LG(169) & ": " & CStr(BenNr))
                                Else
                                    msg = Format2(leserdesc, leser & ": " & leserstr)
                                End If
                                lstDevice.AddItem(msg)
                            Else
                                ' A record held by another device is refused and counted in
                                ' WrongStatusAnzahl when its status is 1, or when DeviceMandant is
                                ' set and differs. Otherwise any old assignment is deleted
                                ' (PflegeModus) and the record is assigned to this device.
                                If DEVICE1.Get_Device_Status(BenNr, Error_found) = 1 Then
                                    WrongStatusAnzahl = WrongStatusAnzahl + 1
                                    msg = using2S(LG(166), ar(8), DEVICE1.LeserName(BenNr, leserstr, leserdesc, _DeviceTyp)) & " "
                                    msg = msg & LG(167)
                                    MsgBox1(msg, MsgBoxStyle.Information, "")
                                ElseIf Error_found = True Then
                                    GoTo Cleanup
                                ElseIf DeviceMandant <> 0 And StartHeldMandant <> DeviceMandant Then 
                                    WrongStatusAnzahl = WrongStatusAnzahl + 1
                                    msg = using2S(LG(166), ar(8), DEVICE1.LeserName(BenNr, leserstr, leserdesc, _DeviceTyp)) & " "
                                    msg = msg & LG(168)
                                    MsgBox1(msg, MsgBoxStyle.Information, "")
                                Else
                                    If PflegeModus = True Then
                                        If DEVICE1.Delete_Device_Zuordnung(BenNr, "", -1, False, AutoDeleteAnzahl) = False Then
                                            Error_found = True
                                            GoTo Cleanup
                                        End If
                                    End If
                                    If DEVICE1.Insert_Device_Zuordnung(device.DeviceNr, BenNr, bediener, MANDANT1.Get_MandantNr_cb(cbMandant), False, AutoInsertAnzahl, AutoAlreadyAnzahl) = False Then
                                        Error_found = True
                                        GoTo Cleanup
                                    End If
                                    AutoOtherHeldAnzahl = AutoOtherHeldAnzahl + 1
                                End If
                            End If
                        End If
                    Case Else
                        MsgBoxDbg(using1S(LG(170), Format2(devicestr, messagestr)), MsgBoxStyle.Exclamation, "")
                End Select
nextdevice:
            Next Total_CSN_Begin_idx
		Loop 
		
Cleanup: 
        
        ' Reached when the page loop ends and from the error jumps. An attached mastercard skips
        ' both commit and rollback here and shows only a message.
        If Mifare_is_attached = True Then
            MsgBox1("Changes found!!!", MsgBoxStyle.Information, "")
        Else
		    ' A commit is attempted whenever any insert or assignment was counted. On success in
		    ' the default version, the tree and lists are refreshed. On failure, everything is
		    ' rolled back, the list is cleared and the summary is skipped.
		    If InsertAnzahl > 0 Or AutoOtherHeldAnzahl > 0 Or AutoDeleteAnzahl > 0 Or AutoInsertAnzahl > 0 Or AutoAlreadyAnzahl > 0 Then
			    If Commit() = True Then
                    If DEFAULT_ELS_VERSION = True Then
                        Get_Zugeordnete_Geraete(True)
                        Databasechanged = True
                    End If
				
                    If InsertAnzahl > 0 And DEFAULT_ELS_VERSION = True Then
                        ' Key string for the device's tree node, built from its type value and
                        ' device number.
                        ZugeordnetDevices = "tvlv-geraet_HX_" & device.DeviceTyp.Value & "_" & CStr(device.DeviceNr)
                        HANDHELD1.Get_Handheld_DevicesShort_lv1(device.DeviceNr, ZugeordnetDevices, My.Forms.els5F.lv1)
                        DEVICE1.Get_Devices_lv2(device.DeviceNr, My.Forms.els5F.lv2, False)
				    End If
				
				    ' GRUPPE1 receives the three assignment counters to display the resulting
				    ' rights changes.
				    GRUPPE1.RechteAenderungenAnzeigen(AutoInsertAnzahl, AutoDeleteAnzahl, AutoAlreadyAnzahl)
			    Else
				    Rollback()
				
                    If DEFAULT_ELS_VERSION = True Then
                        Get_Zugeordnete_Geraete(True)
                    Else
                        lstDevice.Clear()
                    End If
                    GoTo canceled_exit
			    End If
		    Else
                ' Config-only changes are committed on their own. If that commit fails, they are
                ' rolled back and the summary below is not shown.
                If GetModus_change_max_Trsp Or GetModus_change_zm_conf Or GetModus_change_rd_conf Or GetModus_change_pro_conf Or GetModus_change_acm26_conf Then
                    If Commit() = False Then Rollback() : Error_found = True
                End If
            End If
		
            ' Outside the default version, a count of listed entries is appended to the text
            ' stored in lblEdit(7).Tag. One entry uses the singular text.
            If DEFAULT_ELS_VERSION = False Then
                If lstDevice.ListCount = 1 Then
                    msg = LG(953)
                Else
                    msg = using1I(LG(954), lstDevice.ListCount)
                End If
                lblEdit(7).Text = CStr(lblEdit(7).Tag) & vbCrLf & msg
            End If

		    ' The summary is shown only when no send failed, nobody cancelled and no error was
		    ' flagged.
		    If Not (Send_ok = False Or CancelRequest = True Or Error_found = True) Then
		        ' Each count picks a zero, one or many text. Zero counts for the optional parts
		        ' leave them empty, and they are omitted from the message.
		        Select Case GetModeAnzahl
			        Case 0
				        msg = LG(171)
			        Case 1
				        msg = LG(172)
			        Case Else
				        msg = using1I(LG(173), GetModeAnzahl)
		        End Select
		        Select Case AutoOtherHeldAnzahl
			        Case 0
				        MsgSel60Str2 = ""
			        Case 1
				        MsgSel60Str2 = LG(174)
			        Case Else
				        MsgSel60Str2 = using1I(LG(175), AutoOtherHeldAnzahl)
		        End Select
		        Select Case WrongStatusAnzahl
			        Case 0
				        MsgSel60Str3 = ""
			        Case 1
				        MsgSel60Str3 = LG(176)
			        Case Else
				        MsgSel60Str3 = using1I(LG(177), WrongStatusAnzahl)
		        End Select
		        Select Case WrongMandantAnzahl
			        Case 0
				        MsgSel60Str4 = ""
			        Case 1
				        MsgSel60Str4 = LG(881)
			        Case Else
				        MsgSel60Str4 = using1I(LG(882), WrongMandantAnzahl)
		        End Select
		        ' Each non-empty optional part is added on its own line below the record count.
		        If MsgSel60Str2 <> "" Then 
			        msg = msg & vbCrLf & MsgSel60Str2
		        End If
		        If MsgSel60Str3 <> "" Then 
			        msg = msg & vbCrLf & MsgSel60Str3
		        End If
		        If MsgSel60Str4 <> "" Then 
			        msg = msg & vbCrLf & MsgSel60Str4
		        End If
		        MsgBox1(msg, MsgBoxStyle.Information, "")
		    End If
        End If
' Every path ends here and restores the tab, buttons and cursor. Focus moves to lstDevice only
' after a successful commit in the default version, the only case that sets Databasechanged.
canceled_exit: 
        TabX.Enabled = True
		If Databasechanged = True Then xSetFocus(lstDevice, False)
		
        Buttons_Enable(True, True, True)
        
		MousePointer = 0
	End Sub
End Class
