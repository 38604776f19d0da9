' Reads a device's software version and maximum transponder count, opens the configuration dialogs
' that fit the device type, and loads and checks the SPS/IO configuration. Get_Version takes one
' of three paths (online, a Butler reader with serial FFFFFFFF, or direct commands through
' DOMCOM1.Send_DomCom) and writes the result into txtEdit(3). On newer Pro and Acm3 firmware it
' calls Check_EvtXMode, which stores a mode flag in ar(SP_L_IDX). All of this shares the form's ar
' array and the _DeviceTyp and _DeviceSNr fields. Get_SPS_Config or Get_PTG_IO_Config fill
' cbSPSConfig, and Check_SPS_Config then validates that selection.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Control array; index 3 shows the version text and transponder count, and its Tag receives a
	''' recalculated count.
	''' </summary>
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	
	
	''' <summary>
	''' Has no Handles clause and is reached through cmdRFIO_Click. Type "2E" and Acm3E devices get
	''' validconfigF, Acm3F gets validconfig2F, and "2F" gets validconfig3F. The ElseIf order means
	''' a device that is both Acm3F and "2F" gets validconfig2F. Any other type opens nothing.
	''' </summary>
	Private Sub cmdValidTo_Click()
		Dim IsRFIO As Boolean
		Dim IsRFIO2 As Boolean
		IsRFIO = (_DeviceTyp = "2E")
		IsRFIO2 = (_DeviceTyp = "2F")
		If IsRFIO Or IsAcm3EDevice Then
			Dim validconfigFDlg As New validconfigF
            validconfigFDlg.ShowDialog()
            Pause(100)
			validconfigFDlg.Dispose()
        ElseIf IsAcm3FDevice Then
            Dim validconfigFDlg As New validconfig2F
            validconfigFDlg.ShowDialog()
            Pause(100)
			validconfigFDlg.Dispose()
			
		ElseIf IsRFIO2 Then 
			Dim validconfigFDlg As New validconfig3F
            validconfigFDlg.ShowDialog()
            Pause(100)
			validconfigFDlg.Dispose()
		End If
	End Sub
	
	''' <summary>
	''' Serves both buttons. The four types that cmdValidTo_Click handles are routed there. Every
	''' other type gets the generic rfioconfigF dialog.
	''' </summary>
	Private Sub cmdRFIO_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRFIO.Click, cmdRFIO2.Click
		Dim IsRFIO, IsRFIO2 As Boolean
		IsRFIO = (_DeviceTyp = "2E")
		IsRFIO2 = (_DeviceTyp = "2F")
		
		If IsRFIO Or IsRFIO2 Or IsAcm3EDevice Or IsAcm3FDevice Then
			cmdValidTo_Click()
			Exit Sub
		End If
		Dim rfioconfigFDlg As New rfioconfigF
        rfioconfigFDlg.ShowDialog()
        Pause(100)
		rfioconfigFDlg.Dispose()
		
	End Sub
	
	''' <summary>
	''' Uses the default comportF form instance, shown modally and then unloaded.
	''' </summary>
	Private Sub DisplayComPorts()
        comportF.ShowDialog()
        Pause(100)
		comportF.Unload()
	End Sub
	
	''' <summary>
	''' Reads a software ID from the device: MF devices use command "_4*" with -2, others "4³" with
	''' -1. It maps the ID to a flag character: "01" gives "F", "02" gives "0", and anything else
	''' gives "1". The flag is written to position 16 of ar(SP_L_IDX) and saved. Returns False if
	''' either the command or the save fails.
	''' </summary>
	Private Function Check_EvtXMode() As Boolean
		Dim SoftwareID As String
		Dim Answer As String
		Dim DeviceSFMode As String
        Dim cmd_ok As Boolean

        dalvobex.Set_EpromAddr(0, -1)
        SoftwareID = ""
		If (IsXxxMFDevice = True) Then
			DeviceSFMode = "_4*"
            cmd_ok = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), DeviceSFMode, -2, 2, False, SoftwareID)
        Else
            DeviceSFMode = "4³"
            cmd_ok = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), DeviceSFMode, -1, 2, False, SoftwareID)
        End If
        If (cmd_ok = False) Then
            Check_EvtXMode = False
            Exit Function
        End If
        Select Case SoftwareID
            Case "01"
                Answer = UCase("f")
                ' Only IDs "01" and "02" set a tooltip; for other IDs picSF is hidden below
                ' instead.
                ToolTip1.SetToolTip(picSF, TTText(Format2(LG(1540), LG(1541))))
            Case "02"
                Answer = "0"
                ToolTip1.SetToolTip(picSF, TTText(Format2(LG(1540), LG(1542))))
            Case Else
                Answer = "1"
        End Select
		' The Mid statement needs ar(SP_L_IDX) to have at least 16 characters. The record is saved
		' only when the flag actually changes. Example: ID "02" with a stored "1" becomes "0", is
		' saved, and picSF is shown.
		If Mid(ar(SP_L_IDX), 16, 1) <> Answer Then
			Mid(ar(SP_L_IDX), 16, 1) = Answer
			If DEVICE2.UpdateDxSPEreigLog(device.DeviceNr, ar(SP_L_IDX)) = False Then
                Check_EvtXMode = False
                Exit Function
            End If
        End If
        If (Answer = "1") Then
            picSF.Visible = False
        Else
            picSF.Visible = True
        End If
        Check_EvtXMode = True
    End Function
	
	Private Sub Get_Version()
        Dim DomComAnswer As String = ""
        Dim Data_xx1 As String = ""
		Dim Ver_ok As String = ""
        Dim TTSoftware As String = ""
        Dim TTReturn As String = ""

        ' Buttons are disabled while the device is queried; every path ends at exit_Get_Version3,
        ' which re-enables them.
        Buttons_Enable(False, True, True)
		txtEdit(3).Text = ""

        Dim max_allowed_trs As Integer
        Dim max_allowed_trs_tmp As Integer
        Dim ValPtr1 As Integer
		Dim sendCmd_declared As Boolean
		Dim ver_declared As Boolean
		Dim ValPtr As Boolean
		Dim Is_BatCond_IO_ReaderModus As Boolean
        ' This reader-mode flag is passed to each Send_DomCom call in this method.
        Is_BatCond_IO_ReaderModus = (DeviceX.IsProgramer Or IsButlerReader Or IsAcmReader Or IsAcmMFReader)
        ' Online path: the version comes from the online service, and the count is the stored
        ' ar(MTRA_IDX), with none of the type-based adjustments below.
        If ELSLINE_ONLINE2 And Not Is_BatCond_IO_ReaderModus Then
            If IsProOnline Then
                If IsXxxMFDevice = True Then
                    If Not IsAcmMFDevice Then
                        DisplayBatteryStatus("")
                    End If
                Else
                    DisplayBatteryStatus("")
                End If
            End If
            TTSoftware = ONLINE.Get_OnlineVersion(device.DeviceNr, ValPtr)
            ' sendCmd_declared is the negation of the ValPtr output and decides whether the
            ' version text is shown.
            sendCmd_declared = Not ValPtr
            max_allowed_trs = valI(ar(MTRA_IDX), False)
            ver_declared = True
        ElseIf (IsButlerReader And (Device.DeviceSNr.Value = "FFFFFFFF")) Then
            If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "2", -1, 2, Is_BatCond_IO_ReaderModus, DomComAnswer) Then
                GoTo exit_Get_Version3
            End If

            Pause(400)
            On Error Resume Next
            DOMCOM1.xcomm1.Output = Chr(&H4S) & Chr(&H12S) & Chr(&H80S) & Chr(&H96S)
            Call Pause(40)
            On Error GoTo 0
            dalvobex.Set_EpromAddr(0, -1)
			If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "9", &H72, 2, Is_BatCond_IO_ReaderModus, DomComAnswer) Then
				GoTo exit_Get_Version3
			End If
			If Asc(Mid(DomComAnswer, 1, 1)) = ZE_B_IDX Then
				TTSoftware = using2I("V#.#", Asc(Mid(DomComAnswer, 2, 1)), Asc(Mid(DomComAnswer, 3, 1)))
            Else
                TTSoftware = LG(351)
            End If
            sendCmd_declared = True
            ver_declared = False
        Else
            ' In the direct path, Butler devices first receive command "0"; a failed send ends the
            ' method.
            If (IsButlerReader Or IsButDevice) = True Then
                If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "0", -1, 2, Is_BatCond_IO_ReaderModus, DomComAnswer) Then
                    GoTo exit_Get_Version3
                End If
            End If

            If (IsProDevice = True And Not IsXxxMFDevice) Then
                If (ar(6) = "") Then
                    ' For a Pro non-MF device with empty ar(6), the device data is fetched again
                    ' when Shift is held or when the stored ar(DXC1_IDX) is not exactly 32
                    ' characters long.
                    If (SpecialKeyPressed(System.Windows.Forms.Keys.ShiftKey) Or Not Len(ar(DXC1_IDX)) = 32) Then
                        Dim some_answer As String
                        some_answer = ""
                        If Not GetPRODeviceData(device.DeviceNr, _DeviceTyp, _DeviceTyp2, _DeviceSNr, ar(8), some_answer) Then
                            GoTo exit_Get_Version3
                        End If
                        ar(DXC1_IDX) = some_answer
                    End If
                End If
            End If

			If IsButlerReader Or IsOemDevice Or IsButDevice Or IsAcmReader Or IsAcmDevice Then
				dalvobex.Set_EpromAddr(0, -1)
                If Not DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "Q8", -1, 2, Is_BatCond_IO_ReaderModus, Data_xx1) Then
                    GoTo exit_Get_Version3
                End If
            End If
            ' The CCI I/O handling applies to the listed DeviceTyp2 codes and also to any Pro
            ' device that is not MF.
            Dim IsCciIO As Boolean
            Select Case device.DeviceTyp2.Value
                Case "33", "34", "35", "36", "3C", "3E", "3F"
                    IsCciIO = True
            End Select
            If IsCciIO = False Then IsCciIO = IsProDevice And Not IsXxxMFDevice
            If IsCciIO Then
                Dim kbD As My.MyKeyboard = My.Computer.Keyboard
                ' The Shift+ScrollLock combination without Alt writes a Hitag-S key (decrypted
                ' here, plus a suffix) with command "W8". With Ctrl held, one key is written.
                ' Otherwise a second key is tried, and if that write fails a third is tried; each
                ' outcome has its own message.
                If kbD.ShiftKeyDown And kbD.ScrollLock And Not kbD.AltKeyDown Then
                    dalvobex.Set_EpromAddr(DXI2_IDX, -1)
                    Dim aes As New AES128
                    If kbD.CtrlKeyDown Then
                        Dim DOMKEY_Str As String = aes.Decrypt4_32("152EE672FDAEA2E150C81FF6CE1ECDBD", aes.ELS2Key)
                        DOMKEY_Str += "4854"
                        dalvobex.Set_EpromHexBuf(DOMKEY_Str)
                        If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "W8", -1, 2, Is_BatCond_IO_ReaderModus, TTReturn) Then
                            MsgBox1("Hitag-S <DOMKEY> successfully back to <DEFKEY>.", MsgBoxStyle.Information, "")
                        End If
                    Else
                        Dim DEFKEY_Str As String = aes.Decrypt4_32("3B74D68DA9D285BDD04AABB5BE956A71", aes.ELS2Key)
                        DEFKEY_Str += "8AA0"
                        dalvobex.Set_EpromHexBuf(DEFKEY_Str)
                        If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "W8", -1, 2, Is_BatCond_IO_ReaderModus, TTReturn) Then
                            MsgBox1("Hitag-S <DEFKEY> already changed to <DOMKEY>.", MsgBoxStyle.Information, "")
                        Else
                            Dim TOPKEY_Str As String = aes.Decrypt4_32("636FA88CFB85547BE20EBEF6D90DB7E1", aes.ELS2Key)
                            TOPKEY_Str += "8AA0"
                            dalvobex.Set_EpromHexBuf(TOPKEY_Str)
                            If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "W8", -1, 2, Is_BatCond_IO_ReaderModus, TTReturn) Then
                                MsgBox1("Hitag-S <DEFKEY> successfully changed to <DOMKEY>.", MsgBoxStyle.Information, "")
                            End If
                        End If
                    End If
                    aes = Nothing
                End If
                kbD = Nothing
            End If
            ' MF devices and MF readers return raw data for "U*", which MIFARE1.Build_Version
            ' turns into text. All other devices return the version text for "Q" directly.
            If (IsXxxMFDevice Or IsAcmMFReader) Then
                Dim BuildPtr1 As Integer
                Dim BuildPtr2 As Integer
                domcom5e.Set_DataAddr(0, -1)
                sendCmd_declared = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "U*", -2, 2, False, DomComAnswer)
                If (sendCmd_declared = False) Then
                    GoTo exit_Get_Version3
                End If
                TTSoftware = MIFARE1.Build_Version(DomComAnswer, BuildPtr1, BuildPtr2)
            Else
                sendCmd_declared = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "Q", -1, 0, Is_BatCond_IO_ReaderModus, TTSoftware)
                If (sendCmd_declared = False) Then
                    GoTo exit_Get_Version3
                End If
            End If

            ' Digits 2 and 4 of a "V#.#" string form the version number; for example "V4.7" gives
            ' "47", so ValPtr1 is 47.
            ValPtr1 = valI(Mid(TTSoftware, 2, 1) & Mid(TTSoftware, 4, 1), False)
            If (IsButlerReader Or IsButDevice) Then
                ' When the last two characters of the version, as read by valB, exceed 3, a second
                ' version is read at &H47. The text then becomes, for example, "V2.1 - " followed
                ' by the last 8 characters of the original.
                If (valB(VB.Right(TTSoftware, 2)) > 3) Then
                    dalvobex.Set_EpromAddr(0, -1)
                    If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "9", &H47, 2, Is_BatCond_IO_ReaderModus, TTReturn) Then
                        Data_xx1 = using2I("V#.#", Asc(Mid(TTReturn, 1, 1)), Asc(Mid(TTReturn, 2, 1)))
                        TTReturn = VB.Right(TTSoftware, 8)
                        TTSoftware = Data_xx1 & " - " & TTReturn
                    End If
                End If

                ver_declared = True
                Ver_ok = "FF"
            Else
                ' Pro devices check the event mode only when the version number exceeds DXI4_IDX.
                ' They then read the battery status: MF devices use "Q6*" with data byte 00 when
                ' Ctrl+Shift is pressed and 01 otherwise, other devices use "S8°". Acm MF devices
                ' skip the battery read.
                If (IsProDevice) Then 
                    If (ValPtr1 > DXI4_IDX) Then 
                        If Not Check_EvtXMode() Then
                            GoTo exit_Get_Version3
                        End If
                    End If

                    If Not IsAcmMFDevice Then
                        If IsXxxMFDevice Then
                            Dim kb As Microsoft.VisualBasic.Devices.Keyboard = My.Computer.Keyboard
                            Dim SFMode_int As Integer
                            Dim SFMode_str As String
                            Dim DeviceSFMode As String
                            If MIFARE1.CtrlShiftPressed Then
                                SFMode_int = 0
                            Else
                                SFMode_int = 1
                            End If
                            SFMode_str = hex0(SFMode_int, 2)
                            domcom5e.Set_DataAddr(1, -1)
                            domcom5e.Set_DataHexBuf(SFMode_str)
                            DeviceSFMode = "Q6*"
                            SFMode_int = -2
                            If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), DeviceSFMode, SFMode_int, 2, Is_BatCond_IO_ReaderModus, DomComAnswer) Then
                                DisplayBatteryStatus(DomComAnswer)
                            End If
                        Else
                            If DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "S8°", 1, 2, Is_BatCond_IO_ReaderModus, DomComAnswer) Then
                                DisplayBatteryStatus(DomComAnswer)
                            End If
                        End If
                    End If

                    ver_declared = True
                    Ver_ok = "FF"
                ElseIf IsAcmMFReader Then
                    ver_declared = False
                ElseIf (IsOemDevice And Not (VB.Left(TTSoftware, 2) = "V1") Or IsAcmReader Or IsAcmDevice) Then
                    If IsAcm3Device Then
                        If (ValPtr1 >= AEAM_IDX) Then
                            If Not Check_EvtXMode() Then
                                GoTo exit_Get_Version3
                            End If
                        End If
                    End If

                    ver_declared = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "S8X", -1, 2, Is_BatCond_IO_ReaderModus, TTReturn)
                    Ver_ok = Mid(TTReturn, 1, 2)
                Else
                    ' Other devices: the second address argument is 6 for a programmer and 4
                    ' otherwise, and command "C" returns the two-character code into Ver_ok.
                    Dim sendCmdadd As Byte
                    If deviceX.IsProgramer Then
                        sendCmdadd = 6
                    Else
                        sendCmdadd = 4
                    End If
                    dalvobex.Set_EpromAddr(1, sendCmdadd)
					ver_declared = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "C", -1, 0, Is_BatCond_IO_ReaderModus, Ver_ok)
				End If
			End If
            ' If no version code was obtained, the count calculation is skipped; only the version
            ' text is shown and no count is appended.
            If (ver_declared = False) Then
                GoTo exit_Get_Version
            End If

            ' The count starts from the stored value and is overridden by the Ver_ok code and the
            ' device type. Example: Ver_ok "08" with DeviceTyp "12" gives 1000. Codes not listed
            ' keep the stored value.
            max_allowed_trs_tmp = valI(ar(MTRA_IDX), False)
            max_allowed_trs = max_allowed_trs_tmp

            If deviceX.IsProgramer Then
                Select Case Ver_ok
                    Case "12"
                        If IsTyp08Hheld Then
                            max_allowed_trs = 1000
                        Else
                            max_allowed_trs = 500
                        End If
                    Case "51"
                        If IsTyp04Hheld Then
                            max_allowed_trs = 2000
                        ElseIf IsTyp06Hheld Then
                            max_allowed_trs = 10
                        ElseIf IsTyp08Hheld Then
                            max_allowed_trs = 3000
                        End If
                    Case "FF"
                        If IsTyp06Hheld Then
                            max_allowed_trs = 10
                        End If
                End Select
            Else
                Select Case Ver_ok
                    Case "03"
                        If (IsOemDevice Or IsAcmDevice) Then
                            max_allowed_trs = 1000
                        ElseIf IsAcmReader Then
                            max_allowed_trs = 0
                        End If
                    Case "08"

                        Select Case device.DeviceTyp.Value
                            Case "11"
                                max_allowed_trs = 500
                            Case "12"
                                max_allowed_trs = 1000
                            Case "13"
                                max_allowed_trs = 500
                            Case "14"
                                max_allowed_trs = 10
                        End Select

                    Case "0F"
                        If IsAcmDevice Then
                            max_allowed_trs = 3000
                        ElseIf IsAcmReader Then
                            max_allowed_trs = 0
                        End If
                    Case "32"
                        max_allowed_trs = 3000
                    Case "3F"
                        If IsOemDevice Then
                            max_allowed_trs = 3000
                        End If
                    Case "FF"
                        If IsXxxMFDevice Then
 
                            max_allowed_trs = HANDHELD1.Get_MaxTransponder_Typ(_DeviceTyp)
                        Else
                            If (IsProDevice) Then
                                Select Case device.DeviceTyp.Value
                                    Case "40"
                                        max_allowed_trs = 1000
                                    Case "42"
                                        max_allowed_trs = 3000
                                    Case Else
                                        If PRO_TRSMODE_INDIZIERT Then
                                            max_allowed_trs = 32000
                                        ElseIf PRO_TRSMODE_INTELLIGENT Then
                                            max_allowed_trs = 300
                                        Else
                                            max_allowed_trs = 3000
                                        End If
                                End Select
                            End If
                        End If
                End Select
                ' These Acm family rules run after the Ver_ok table, so they win over it. Acm3 C
                ' and the indexed mode give 32000, the intelligent mode gives 300, and most other
                ' cases give 3000.
                If (IsAcm1Device Or IsAcm2Device) Then
                    max_allowed_trs = 1000
                ElseIf (IsAcm3Device = True) Then
                    If (IsAcm3CDevice = True) Then
                        max_allowed_trs = 32000
                    ElseIf (IsAcm3EDevice = True) Then
                        max_allowed_trs = 3000
                    ElseIf (IsAcm3FDevice = True) Then
                        max_allowed_trs = 3000
                    ElseIf (IsVirtualDevice = True) Then
                        max_allowed_trs = 3000
                    ElseIf PRO_TRSMODE_INDIZIERT Then
                        max_allowed_trs = 32000
                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                        max_allowed_trs = 300
                    Else
                        max_allowed_trs = 3000
                    End If
                End If
            End If

            ' Tag is written only when the derived count differs from the stored one; otherwise it
            ' keeps its earlier value.
            If (max_allowed_trs <> max_allowed_trs_tmp) Then
                txtEdit(3).Tag = CStr(max_allowed_trs)
            End If
        End If
' Reached by falling through or directly when the version code was missing. The text is shown only
' when sendCmd_declared is set.
exit_Get_Version:
        If sendCmd_declared Then
            txtEdit(3).Text = " " & TTSoftware
            ' Only text shaped like "V5.3" is parsed, which gives 53. A zero result is not stored.
            ' A failed save jumps past the count display.
            If Mid(TTSoftware, 1, 1) = "V" And Mid(TTSoftware, 3, 1) = "." Then
                ValPtr1 = valI(Mid(TTSoftware, 2, 1) & Mid(TTSoftware, 4, 1), False)
                If (ValPtr1 > 0) Then
                    If DEVICE2.UpdateDxVersion(device.DeviceNr, ValPtr1) = False Then
                        GoTo exit_Get_Version3
                    End If
                    Select Case device.DeviceTyp.Value
                        Case "08", "09"
							' Types "08" and "09" below version 54 show an information message.
							' For "V5.3", Mid returns "5.3" for that message.
							If ValPtr1 < 54 Then
                                Dim msg_str As String

                                msg_str = using1S(LG(1435), Mid(TTSoftware, 2, 3)) & vbCrLf
                                msg_str += (using2I(LG(1436), 5, 4)) & Space(16) & vbCrLf & vbCrLf
                                msg_str += LG(1437)
                                MsgBox1(msg_str, MsgBoxStyle.Information, "")
                            End If
                    End Select
                End If
            End If
        End If
exit_Get_Version2:
        ' The count is appended as " - n". Type 06 handhelds use the "# *200" format instead. A
        ' plain "0", such as the Acm reader result for code "03", appends nothing.
        If ver_declared Then
            Dim hh_cnt As String
            If IsTyp06Hheld Then
                hh_cnt = using1I("# *200", max_allowed_trs)
			Else
                hh_cnt = CStr(max_allowed_trs)
            End If
			If (hh_cnt <> "0") Then txtEdit(3).Text = txtEdit(3).Text & " - " & hh_cnt
        End If
' Every path through the method ends here.
exit_Get_Version3:
		Buttons_Enable(True, True, True)
	End Sub
	
	''' <summary>
	''' Checkbox i-1 contributes xBit(i-1)*xBit(i-1). Build_tTyp2Einst reads back bits 1, 4, 16 and
	''' 64, and bit 128 marks short distance.
	''' </summary>
	Private Function Build_tTyp2() As Integer
		Dim i As Integer
		Dim tTyp2 As Integer
		
		For i = 1 To 4
			If chkOnlineCardread.Item(i - 1).CheckState = 1 Then tTyp2 = tTyp2 Or xBit(i - 1) * xBit(i - 1)
		Next 
		' Bit 128 is set only for But devices with short distance checked.
		If IsButDevice And chkShortDistance.CheckState = 1 Then tTyp2 = tTyp2 Or 128
		Build_tTyp2 = tTyp2
	End Function
	
	''' <summary>
	''' Produces one "1" or "0" per bit 1, 4, 16 and 64. When ButShortDistance is set it adds "-" if
	''' bit 128 is set and "*" otherwise. Example: 145 (1+16+128) gives "1010-".
	''' </summary>
	Private Function Build_tTyp2Einst(ByVal tTyp2 As Integer) As String
		If ((tTyp2 And 1) = 1) Then
            Build_tTyp2Einst = "1"
		Else
            Build_tTyp2Einst = "0"
		End If
		If ((tTyp2 And 4) = 4) Then
            Build_tTyp2Einst = Build_tTyp2Einst & "1"
		Else
            Build_tTyp2Einst = Build_tTyp2Einst & "0"
		End If
		If ((tTyp2 And 16) = 16) Then
            Build_tTyp2Einst = Build_tTyp2Einst & "1"
		Else
            Build_tTyp2Einst = Build_tTyp2Einst & "0"
		End If
		If ((tTyp2 And 64) = 64) Then
            Build_tTyp2Einst = Build_tTyp2Einst & "1"
		Else
            Build_tTyp2Einst = Build_tTyp2Einst & "0"
		End If
		If ButShortDistance Then
            If ((tTyp2 And 128) = 128) Then
                Build_tTyp2Einst = Build_tTyp2Einst & "-"
            Else
                Build_tTyp2Einst = Build_tTyp2Einst & "*"
			End If
		End If
	End Function
	
	''' <summary>
	''' Returns True without checking when nothing is selected in cbSPSConfig. Otherwise it
	''' validates by family: PTG devices, Pro devices (which pass two checks in order), and all
	''' others. The helpers may set SPS_changed.
	''' </summary>
	Private Function Check_SPS_Config(ByRef SPS_changed As Boolean) As Boolean
		Dim ReaderX(4) As Integer
        Dim Ptg_IO_Config As String = ""
        Dim Pro_IO_Config1 As String = ""
		Dim Pro_IO_Config2 As String = ""
        Dim read3Axis_cardReader As Integer = -1
        Dim lightBarrier_Typ As Integer = -1

        If (cbSPSConfig.SelectedIndex = -1) Then
            Check_SPS_Config = True
            Exit Function
        End If

        If (IsPtgDevice) Then
            If Not Check_PTG_IO_Config_deviceF(Ptg_IO_Config, SPS_changed) Then
				GoTo Error_Check_SPS_Config
			End If
		ElseIf IsProDevice Then
            If Not Check_PRO_IO_Config4_deviceF(Pro_IO_Config1, SPS_changed) Then
                GoTo Error_Check_SPS_Config
            End If

            ' For the second Pro check, the MF flag also covers Bsl devices and DeviceTyp2 "47".
            Dim aIsXxxMFDevice As Boolean = (IsBslDevice Or IsXxxMFDevice Or (_DeviceTyp2 = "47"))
            If Not Check_PRO_IO_Config8_deviceF(IsProBSDevice, aIsXxxMFDevice, Pro_IO_Config2, read3Axis_cardReader, lightBarrier_Typ, SPS_changed) Then
                GoTo Error_Check_SPS_Config
            End If

		Else
            If Not Check_SPS_Config_deviceF(_DeviceTyp2, SPS_ConfigNr, ReaderX, SPS_changed) Then
				GoTo Error_Check_SPS_Config
			End If
		End If
		Check_SPS_Config = True
		
' Success arrives here with True already set. The failure jumps arrive with the function's default
' value of False.
Error_Check_SPS_Config: 
	End Function
	
	''' <summary>
	''' Reads the stored configuration number, and stops if ErrCaseDl reports an error. A copy of
	''' the number goes to the combo fill, and both the copy and the field are then passed to
	''' Get_SPS_Config_deviceF.
	''' </summary>
	Private Sub Get_SPS_Config()
        Dim SPS_ConfigNr_tmp As Integer
        Dim ErrCaseDl As Boolean

        SPS_ConfigNr = Get_SPS_ConfigNr(_DeviceTyp2, device.DeviceNr, ErrCaseDl)
        If ErrCaseDl Then Exit Sub
        SPS_ConfigNr_tmp = SPS_ConfigNr
        Get_SPS_Config_cb(_DeviceTyp, _DeviceTyp2, SPS_ConfigNr_tmp, cbSPSConfig)
        Get_SPS_Config_deviceF(_DeviceTyp2, SPS_ConfigNr_tmp, SPS_ConfigNr, device.DeviceNr)
    End Sub
	
	''' <summary>
	''' Adds a single entry with the device type name in angle brackets and selects it, so
	''' Check_SPS_Config does not take its early exit on SelectedIndex -1.
	''' </summary>
	Private Sub Get_PTG_IO_Config()
        cbSPSConfig.Items.Clear()
        cbSPSConfig.Items.Add("<" & xDeviceTypen(DXT2_IDX) & ">")
		cbSPSConfig.SelectedIndex = 0
        ' A stored configuration whose length is not DXS0_IDX is replaced by the fixed default
        ' string before it is loaded.
        If (Len(ar(DXC1_IDX)) <> DXS0_IDX) Then ar(DXC1_IDX) = "043C01010000"
        Get_PTG_IO_Config_deviceF(ar(DXC1_IDX))
    End Sub
End Class
