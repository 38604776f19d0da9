' Applies a reader's second-type setting (DeviceTyp2) to the device and to the reader table,
' choosing a protocol per type code. Some RF types first need a master card in txtMasterCard,
' which is filled from the VC_C1 configuration when exactly one master card exists. Several
' branches run a whole exchange themselves (S8/Q, ">" with checksum, "R°" authentication, RF or
' USB authentication) and leave. Types 11, 13 and 16 only build sendData, tDatNr and cb_B and fall
' through to LoopEndRC. That section updates DX_S1 (and DX_C2), then either queues an online "CT"
' command or writes the bytes with the "B" command. The array ar holds the row's stored values and
' is refreshed only after a successful update.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports System.Threading
Imports System.IO.Ports
Imports System.Math
Imports SKWSOCK5
Imports DOMCOM5e
Imports exccom4.DAUEND5

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' The branches that exchange commands with the device set MousePointer to DXS1_IDX and disable
	''' cmdOk, cmdEsc and cmdConfigTTyp2 while the exchange runs.
	''' </summary>
	Private Sub cmdConfigTTyp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfigTTyp2.Click
		Dim TTyp, tDatNr, I, V, t_B As Integer
        ' Byte count given to Set_EpromAddr for the final "B" write. Types 11 and 13 send one
        ' byte; type 16 raises it to 4 because its payload is four two-character parts.
        Dim cb_B As Byte = 1
        Dim sendData, vcmd, DSS, DS9, DS10, DebL As String
        Dim is_PrgErrOK, isOnline, conByL, doorPINCODE, isLANDAVEX_CHG As Boolean
        Dim readData As String = ""
        Dim buf As String = ""
        Dim dspData As String = ""
        ' Only type 16 fills this, with the cbGoTime and cbOutOfField selections. It is compared
        ' with the stored ar(DXC2_IDX).
        Dim dxLANDAVEX As String = ""

        ' DoEvents(False) lets the form process the tab change before the blocking device exchange
        ' starts.
        If (TabX.TabPages(TabX.SelectedIndex).Name <> _TabX_Other.Name) Then
            TabX.SelectedTab = _TabX_Other
            DoEvents(False)
        End If
		xSetFocus(TabX, False)
		' If txtMasterCard is empty and no master card exists, the check is skipped and the
		' handler goes on. With more than one card and an empty field, the message below ends the
		' handler before any button is disabled.
		If device.DeviceTyp2.Value = "48" Or device.DeviceTyp2.Value = "53" Or device.DeviceTyp2.Value = "58" Or device.DeviceTyp2.Value = "62" Or device.DeviceTyp2.Value = "28" Or device.DeviceTyp2.Value = "29" Or device.DeviceTyp2.Value = "26" Then
			If txtMasterCard.Text.Length = 0 Then
				If MASTERCARD1.Get_MasterCardCount() > 0 Then
					If MASTERCARD1.Get_MasterCardCount() = 1 Then
						Select Case device.DeviceTyp2.Value
							Case "48", "53", "58", "62", "28", "29", "26"
                                Dim vc_c1s As String = Read_VarConfig("VC_C1", False)
                                Dim vc_c1_HRNr As String = ""
                                Dim vc_c1_HRDesc As String = ""
                                If vc_c1s = "" Then
                                    vc_c1_HRNr = ""
                                    vc_c1_HRDesc = ""
                                ElseIf vc_c1s.Length = DXI4_IDX Then
                                    Dim vc_c1_HRKartenNr As Object = Mid(vc_c1s, 3, 8)
                                    ' The HR number is the 9 characters at FTKL_IDX. If they are
                                    ' all zeros, it is rebuilt from the first 2 and next 8
                                    ' characters. For example, a value starting "1234567890" gives
                                    ' "12.34567890".
                                    vc_c1_HRNr = Mid(vc_c1s, FTKL_IDX, 9)
                                    If vc_c1_HRNr = StringS("0", 9) Then
                                        vc_c1_HRNr = Mid(vc_c1s, 1, 2) & "." & Mid(vc_c1s, 3, 8)
                                    End If
                                    vc_c1_HRDesc = MASTERCARD1.Get_MasterCardDescription(vc_c1_HRNr)
                                Else
                                    vc_c1_HRNr = ""
                                    vc_c1_HRDesc = ""
                                End If
                                With txtMasterCard
                                    .Text = vc_c1_HRNr
                                    .Tag = vc_c1_HRDesc
                                    ' Text holds the HR number, its Tag the description, and
                                    ' lblMasterCard.Tag the master card ID looked up for that
                                    ' number.
                                    lblMasterCard.Tag = MASTERCARD1.GetMasterCardIDForHRNumber(vc_c1_HRNr)
                                    .Text = vc_c1_HRNr
                                End With
						End Select
					End If
					If txtMasterCard.Text.Length = 0 Then
						MsgBox1(Translation.Translate("Authentisieren nur mit einer zugeordneten Masterkarte möglich!"), MsgBoxStyle.Critical, "")
						Exit Sub
					End If
				End If
			End If
		End If
		Select Case device.DeviceTyp2.Value
			Case "08", "09"
                ' Einstellparameter bearbeiten
                MousePointer = DXS1_IDX
                cmdOk.Enabled = False
                cmdEsc.Enabled = False
                cmdConfigTTyp2.Enabled = False
                vcmd = "S8"
                ' The first try sends S8 with -1 as the serial. Only if that fails is the device's
                ' own serial set and "Q" sent as a second try. LG(1188) or LG(1189) reports the
                ' second try.
                DOMCOM1.dalvobex.Set_HandheldDevice(valHexStrB(device.DeviceTyp.Value), -1)
                is_PrgErrOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 2, True, readData) 'HT4 255=all/progr. reader
                If is_PrgErrOK Then
                    MsgBox1(LG(1187), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                Else
                    DOMCOM1.dalvobex.Set_HandheldDevice(valHexStrB(device.DeviceTyp.Value), valHexStrI(device.DeviceSNr.Value))
                    vcmd = "Q"
                    is_PrgErrOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 2, True, readData)
                    If is_PrgErrOK Then
                        MsgBox1(LG(1188), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                    Else
                        MsgBox1(LG(1189), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "")
                    End If
                End If
                cmdOk.Enabled = True
                cmdEsc.Enabled = True
                cmdConfigTTyp2.Enabled = True
                xSetFocus(cmdConfigTTyp2, False)
                MousePointer = 0
                Exit Sub
			Case "11"
				' The Build_tTyp2 byte is sent as two hex digits to address DXC1_IDX, and dspData
				' logs the same value.
				TTyp = Build_tTyp2()
                sendData = hex0(TTyp, 2)
                dspData = using1S(LG(789), hex0(TTyp, 2)) ' "Einstellbyte hex %s"
                tDatNr = DXC1_IDX
			Case "13"
				TTyp = Build_tTyp2()
                ' Only the value 1 maps to "0A"; every other value sends "5A".
                If TTyp = &H1S Then
                    sendData = "0A"
                    dspData = LSE_Deister_Disabled
                Else
                    sendData = "5A"
                    dspData = LSE_Deister_Enabled
                End If
                tDatNr = DXT2_IDX
			' The packet is "08" plus the 8-digit system number, then a checksum byte. The
			' checksum is the sum of the five hex byte pairs, masked to 8 bits. For example,
			' 12345678 gives "0812345678", whose bytes 8+18+52+86+120 = 284, and 284 And 255 = 28,
			' appended as "1C".
			Case "15", "32", "34", "36", "3C", "3E", "3F"
				MousePointer = DXS1_IDX
                cmdConfigTTyp2.Enabled = False
                cmdOk.Enabled = False
                cmdEsc.Enabled = False
                ' When the system number is 0, nothing is sent and the buttons are restored.
                If Build_AnlagenNrHex(0, buf) Then
                    sendData = "08" & buf
                    V = 0
                    For I = 1 To 9 Step 2
                        t_B = valHexStrB(Mid(sendData, I, 2))
                        V = V + t_B
                    Next I
                    V = V And 255
                    sendData = sendData & hex0(V, 2)
                    vcmd = ">"
                    'with multi reader 4.23 have a bug with Send an sono_Cmd and >-Command: no SONO Data in ReturnFeld => only using Progr. Reader
                    DOMCOM1.dalvobex.Set_EpromAddr(Len(sendData) \ 2, -1)
                    DOMCOM1.dalvobex.Set_EpromHexBuf(sendData)
                    is_PrgErrOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 3, deviceX.IsProgramer, readData) 'HT4 255=all/progr. reader
                    Pause(200)
                    ' After a successful send it waits 2 seconds in total. The reported outcome
                    ' then depends on the user's answer to LG(1550), not on a device reply.
                    If is_PrgErrOK Then
                        Pause(1800)
                        If MsgBox1(LG(1550), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                            MsgBox1(LG(1187), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                        Else
                            MsgBox1(LG(1189), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "")
                        End If
                    End If
                End If

                cmdConfigTTyp2.Enabled = True
                cmdOk.Enabled = True
                cmdEsc.Enabled = True
                xSetFocus(cmdConfigTTyp2, False)
                MousePointer = 0
                Exit Sub
			Case "16"
				' con_READRANGE is the stored DX_S1 value. TTyp bits are decoded: 128 sets conByL,
				' 64 doorPINCODE, and 16, 4 and 1 build the acoustic value.
				Dim con_READRANGE As Integer = valI(ar(DXS1_IDX), False)
				TTyp = Build_tTyp2()
                conByL = True : If (TTyp And 128I) = 0I Then conByL = False

                'WITHOUT PINCODE (or) AND (?)...
                doorPINCODE = True : If (TTyp And 64I) = 0I Then doorPINCODE = False
                ' laut Vorgabe von Deister
                Dim acousticSignal As Integer = 4
                ' Bit 16 gives a base of 4 (otherwise 0), bit 4 adds 1 and bit 1 adds 2. For
                ' example, TTyp 21 (16+4+1) gives 7, sent as "07"; TTyp 0 gives "00".
                If (TTyp And 16I) = 0I Then acousticSignal = 0
                ' WITHOUT BICOLOR
                If (TTyp And 4I) = 4I Then acousticSignal = acousticSignal + 1
                ' WITHOUT ACUSTIC
                If (TTyp And 1I) = 1I Then acousticSignal = acousticSignal + 2
                Dim DS9_ReadRange As String = str0(acousticSignal, 2)
                ' The "old -> new" text is produced only when the setting changed, and it goes
                ' only to the log line.
                If TTyp <> con_READRANGE Then
                    Dim cb As String = Build_tTyp2Einst(con_READRANGE)
                    Dim _cb As String = Build_tTyp2Einst(TTyp)
                    dspData = LG(84) & ": " & cb & " -> " & _cb
                End If
				Dim DS13_BetätigungsAbstich As String = hex0(1, 2)
                ' The leading number of cbGoTime is multiplied by MTRA_IDX, then clamped to the
                ' range MTRA_IDX to 250 so it fits one hex byte.
                Dim BetätigungsDauer As Integer = GetLeftNumeric(Selected_cb(cbGoTime), 6) * MTRA_IDX
                If BetätigungsDauer < MTRA_IDX Then BetätigungsDauer = MTRA_IDX
                If BetätigungsDauer > 250 Then BetätigungsDauer = 250
                Dim DS11_BetätigungsDauer As String = hex0(BetätigungsDauer, 2)
                ' Tuer nach einer Zeit erneut schliesen | Betätigungsabstich (Schließverzögerung)
                Dim DS8_Betätigung As String
                ' Bit 64 selects "03"; without it the byte is "00".
                If doorPINCODE Then DS8_Betätigung = "03" Else DS8_Betätigung = "00"

                '# [2017-10-22]: Zutrittskontrolle (DXC2)
                dxLANDAVEX = Selected_cb(cbGoTime) & ";" & Selected_cb(cbOutOfField)
                If dxLANDAVEX = ";" Then
                    dxLANDAVEX = ""
                End If
                isLANDAVEX_CHG = (dxLANDAVEX <> ar(DXC2_IDX))
                '- [2017-10-22]: Zutrittskontrolle (DXC2)

                sendData = DS13_BetätigungsAbstich & DS11_BetätigungsDauer & DS8_Betätigung & DS9_ReadRange
				cb_B = 4
				tDatNr = 57

			Case "21", "22", "40", "41", "47", "49", "4B", "4D", "4F"
                ' For IsELSPro47 the user must confirm the configured master card with OK; Cancel
                ' leaves before anything is disabled.
                If (IsELSPro47 = True) AndAlso (MsgBox1(MasterCardInfo(), MsgBoxStyle.OkCancel, "") <> MsgBoxResult.Ok) Then Exit Sub
				MousePointer = DXS1_IDX
                cmdConfigTTyp2.Enabled = False
                cmdOk.Enabled = False
                cmdEsc.Enabled = False
                ' "R°" is sent with a 5-byte buffer holding DeviceTyp2 and DeviceSNr. Success
                ' requires the reply to echo exactly that string at length MTRA_IDX; any other
                ' reply is logged and shown as an error.
                vcmd = "R°"
                DOMCOM1.dalvobex.Set_EpromAddr(5, -1)
                DOMCOM1.dalvobex.Set_EpromHexBuf(_DeviceTyp2 & _DeviceSNr)
                is_PrgErrOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 2, deviceX.IsProgramer, readData) 'HT4 255=all/progr. reader
                Pause(200)
                If is_PrgErrOK Then
                    If (readData.Length = MTRA_IDX) AndAlso (readData = _DeviceTyp2 & _DeviceSNr) Then
                        'command B (send Masterkarte to Masterleser) is acknowledged
                        If ar(DXC1_IDX).Length = 0 Then
                            ' The Prop tab is shown and the version read runs, then date and time
                            ' are set. The handler continues only if LastDCReturnCode is 0 after
                            ' the first and -4 after the second; otherwise it leaves without the
                            ' success message.
                            If IsELSPro47 Then
                                cmdConfigTTyp2.Enabled = True
                                MousePointer = 0
                                TabX.SelectedTab = _TabX_Prop
                                Pause(200)
                                cmdGetVersion_Click(cmdGetVersion, New System.EventArgs())
                                If Not (DOMCOM1.LastDCReturnCode = 0) Then Exit Sub
                                cmdSetDateTime_Click(cmdSetDateTime, New System.EventArgs())
                                If Not (DOMCOM1.LastDCReturnCode = -4) Then Exit Sub
                                MsgBox1(LG(1187), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                                Exit Sub
                            End If
                            MsgBox1(LG(1187), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                        Else
                            MsgBox1(LG(1188), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "")
                        End If
                        ' ELS PRO 4.7 Undef Key after auth. Lesegerät
                        If ar(DXC1_IDX).Length = SP_L_IDX Then
                            ar(DXC1_IDX) += "xx"
                            Undef_PRO_AESKey32(device.DeviceNr, ar(DXC1_IDX))
                        End If
                    Else
                        ' response on ID wrong, so lesegerät isn't the master reader
                        Dim errMsg As String = using1S("Command: R (SendAuthent) failed with wrong ReturnData: #.!", DATABASE.AddChr34(readData))
                        DisplayDebug(errMsg, True)
                        MsgBox1(errMsg, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "")
                    End If
                End If
                cmdConfigTTyp2.Enabled = True
                cmdOk.Enabled = True
                cmdEsc.Enabled = True
                xSetFocus(cmdConfigTTyp2, False)
                MousePointer = 0
                Exit Sub
            Case "26", "2D", "2E", "2F", "48", "50", "53", "58", "5C", "62", "6D", "71", "28", "29"
                MousePointer = DXS1_IDX
                cmdConfigTTyp2.Enabled = False
                cmdOk.Enabled = False
                cmdEsc.Enabled = False
                ' Authentication is left to RFSTICK1, and failure only shows LG(1189). The
                ' shared-key call below runs whether or not authentication succeeded.
                If Not RFSTICK1.Handle_RF_DeviceAuthentication(device.DeviceTyp.Value, device.DeviceTyp2.Value, device.DeviceSNr.Value, device.DeviceDesc, True) Then
                    MsgBox1(LG(1189), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "") ' Ungültige Karte erkannt oder Lesegerät antwortet nicht
                End If
                ' +++ 2013-04-18 secret key 
                Dim vahref As Boolean
                DOMCOM1.PRO_SetSharedKey("", "", "", vahref, False, False)
                ' --- 2013-04-18 secret key 

                cmdOk.Enabled = True
                cmdEsc.Enabled = True
                cmdConfigTTyp2.Enabled = True
                xSetFocus(cmdConfigTTyp2, False)
                MousePointer = 0
                Exit Sub
			Case "24", "63"
				MousePointer = DXS1_IDX
                cmdConfigTTyp2.Enabled = False
                cmdOk.Enabled = False
                cmdEsc.Enabled = False
                ' Same pattern as the RF branch, but through the USB authentication call and
                ' without the shared-key reset.
                If Not RFSTICK1.Handle_USB_DeviceAuthentication(device.DeviceTyp.Value, device.DeviceSNr.Value, device.DeviceDesc, False) Then
                    MsgBox1(LG(1189), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "") ' Ungültige Karte erkannt oder Lesegerät antwortet nicht
                End If
                cmdOk.Enabled = True
                cmdEsc.Enabled = True
                cmdConfigTTyp2.Enabled = True
                xSetFocus(cmdConfigTTyp2, False)
                MousePointer = 0
                Exit Sub
			' Unlisted types only beep; nothing is written to the table or the device.
			Case Else
				BeepZ()
				MousePointer = 0
				Exit Sub
		End Select
' Reached only from types 11, 13 and 16, which have set TTyp, sendData and tDatNr.
LoopEndRC: 
		MousePointer = DXS1_IDX
		cmdConfigTTyp2.Enabled = False
		cmdOk.Enabled = False
		cmdEsc.Enabled = False

		Buttons_Enable(False, True, True)
		' The row is updated only when CStr(TTyp) differs from the stored DX_S1 or DX_C2 changed.
		' Quotes in the operator name are doubled. A failed update jumps to LoopEndi, so nothing
		' is sent to the device and ar keeps its old values.
		If ar(DXS1_IDX) <> CStr(TTyp) Or isLANDAVEX_CHG Then
			DSS = using1S("update # ", xtable)
			DS9 = "DX_S1=" & CStr(TTyp) & ","
			If isLANDAVEX_CHG Then
				dspData = AddByComma(dspData, LG(111)) & ": " 'Elektromagnetische Türerffnung
				dspData &= using2S("# -> #", ar(DXC2_IDX), dxLANDAVEX)
				DS9 = DS9 & "DX_C2=" & EncloseOrNull(dxLANDAVEX) & ","
			End If
			DebL = LeserName50(device.DeviceNr, ar(5), ar(8), ar(2)) + " : "
            DebL = AddByComma(DebL, dspData)
			DS9 &= "letzteaenderung_am=now(*),"
			DS9 &= using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))
            ' The device number comes from txtEdit(0) through Val, so non-numeric text yields 0.
            DS10 = DSS & using2S("set # where devicenr=#", DS9, CStr(CLng(Val(txtEdit(0).Text))))
            If SQL_ExecUpdateStatement(TBL_LESER, "", DebL, DS10, 0, False, bediener, DeviceMandant, True) Then
                ar(DXS1_IDX) = CStr(TTyp)
                If device.DeviceTyp2.Value = "16" Then ar(DXC2_IDX) = dxLANDAVEX
            Else
                GoTo LoopEndi
            End If
		End If
        ' With DEFAULT_ELS_VERSION, online needs ELSLINE_ONLINE2, ActiveOnLoad and handheld index
        ' 0. Otherwise it needs ELSLINE_ONLINE2 and cbAK index 1. Online, the bytes are not
        ' written here; only "CT" is queued, followed by a one-second pause.
        If DEFAULT_ELS_VERSION Then
            isOnline = (ELSLINE_ONLINE2 And ActiveOnLoad And cbHandheld.SelectedIndex = 0)
        Else
            isOnline = (ELSLINE_ONLINE2 And cbAK.SelectedIndex = 1)
        End If
        If isOnline Then
            If Send_OnlineCmd("CT", device.DeviceNr, 0, "null", True, 0, False) Then Pause(1000) ' Einstellungen verzögert übertragen
        Else
            vcmd = "B"
            ' Writes cb_B bytes of sendData at address tDatNr.
            DOMCOM1.dalvobex.Set_EpromAddr(cb_B, tDatNr)
            DOMCOM1.dalvobex.Set_EpromHexBuf(sendData)
            If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 0, deviceX.IsProgramer, readData) Then 'HT4 255=all/progr. reader
                is_PrgErrOK = True
                ' Type 16 also writes one byte at address 73, the leading digit of cbOutOfField
                ' times MTRA_IDX with the same clamp. A failure here jumps to LoopEndi without any
                ' message.
                If device.DeviceTyp2.Value = "16" Then
                    tDatNr = 73
                    I = GetLeftNumeric(Selected_cb(cbOutOfField), 1) * MTRA_IDX
                    If I < MTRA_IDX Then I = MTRA_IDX
                    If I > 250 Then I = 250
                    sendData = hex0(I, 2)
                    DOMCOM1.dalvobex.Set_EpromAddr(1, tDatNr)
                    DOMCOM1.dalvobex.Set_EpromHexBuf(sendData)
                    If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), vcmd, -1, 2, False, readData) Then GoTo LoopEndi 'HT4

                    ' The sequence "2", then "9", then "1" is sent with 400 ms pauses. "1" is
                    ' still sent when "9" fails.
                    If ButShortDistance Then
                        'new command to set timeout of the reader to normal timeout
                        If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "2", -1, 2, False, readData) Then GoTo LoopEndi 'HT4 255=all/progr. reader
                        Pause(400)
                        DOMCOM1.dalvobex.Set_EpromAddr(1, -1)
                        ' CInt(True) is -1, so Abs gives 1 and the value is MTRA_IDX; False gives
                        ' "00".
                        sendData = str0(Abs(CInt(conByL)) * MTRA_IDX, 2)
                        DOMCOM1.dalvobex.Set_EpromHexBuf(sendData)
                        is_PrgErrOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "9", DXC4_IDX, 2, False, readData) 'HT4 255=all/progr. reader
                        ' A failed "9" shows a German or English message according to xLG_DB and
                        ' disables the short-distance checkbox. Because is_PrgErrOK stays False,
                        ' LG(790) is not shown.
                        If Not is_PrgErrOK Then 'Command is not known in V1.06
                            If xLG_DB = 1I Then 'German
                                DS9 = "Einstellen der Lese-Reichweite nicht möglich.!" & vbCrLf
                                DS9 = DS9 & "(INFO: Einstellen der Lese-Reichweite wird momentan abgeschaltet.)"
                            Else 'English
                                DS9 = "Setting reading range failed.!" & vbCrLf
                                DS9 = DS9 & "(INFO: Setting reading range will be momentary disabled.)"
                            End If
                            MsgBox1(DS9, MsgBoxStyle.Information, "")
                            chkShortDistance.CheckState = System.Windows.Forms.CheckState.Unchecked
                            chkShortDistance.Enabled = False
                        End If
                        Pause(400)
                        If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "1", -1, 2, False, readData) Then GoTo LoopEndi 'HT4 255=all/progr. reader
                    End If
                End If
                If is_PrgErrOK Then
                    MsgBox1(LG(790), MsgBoxStyle.Information, "")
                End If
            End If
        End If
' Common exit for the fall-through path: restores Buttons_Enable, the three buttons, focus and the
' cursor.
LoopEndi:
		Buttons_Enable(True, True, True)
		cmdConfigTTyp2.Enabled = True
		cmdOk.Enabled = True
		cmdEsc.Enabled = True
		xSetFocus(cmdConfigTTyp2, False)
		MousePointer = 0
    End Sub

    ' The system number (ANLAGEN_NR unless one is given) as 8 digits, as the master cards carry it.
    Private Function Build_AnlagenNrHex(ByVal AnlagenNr As Integer, ByRef buf As String) As Boolean
        ' Returns False when both the argument and ANLAGEN_NR are 0, which the caller treats as
        ' nothing to send; buf is filled even then.
        If AnlagenNr = 0 Then AnlagenNr = ANLAGEN_NR
        buf = str0(AnlagenNr, 8)
        Return AnlagenNr <> 0
    End Function

    ' Names the master card that the configuration gives the device.
    Private Function MasterCardInfo() As String
        ' Uses the default master card's HR number. Format2 combines its description and the
        ' number for the confirmation prompt before "R°".
        Dim hr As String = MASTERCARD1.GetDefaultMasterCardHRNumber()
        Return Format2(MASTERCARD1.GetMasterCardDescriptionForHRNumber(hr), hr)
    End Function

End Class
