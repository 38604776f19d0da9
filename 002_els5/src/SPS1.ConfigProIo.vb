' Configures one networked reader as an I/O device by exchanging a fixed sequence of commands with
' it, and uses values stored in the database to decide what to write. The device type and sub-type
' set flags that choose which branches run. The routine writes a transmission-mode header, reads
' the device's header back, and writes it again with the configured values whenever it differs.
' Further blocks then handle I/O timing, battery, time-zone and client settings, and an optional
' final command when a change needs it. Database failures set DbError. Send failures mark the
' device entry's DeviceTypDesc as "error". Either kind of failure jumps to exit_sub and skips
' every later step.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports DOMDB_0

Partial Module SPS1

    Public Sub Config_PRO_IO(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim EEpromInfo As String = ""
        Dim sField As String
        Dim sWhere As String
        Dim dummy As String
        Dim Kommando As String
        Dim s As String
        Dim s_start As String
        Dim zz_ist As String
        Dim zz_send As String
        Dim zz_old As String
        Dim zz_sw As String
        Dim deviceTyp As String
        Dim deviceTyp2 As String
        Dim deviceSNr As String
        Dim AnzEingänge_Ausgänge As String
        Dim Result As Integer
        Dim Buzzer As Integer
        Dim IO_Server As Boolean
        Dim IO_Client As Boolean
        Dim IO_ELS5 As Boolean
        Dim IO_ELS5COMPATIBILITY As Boolean
        Dim EprCom3 As Boolean
        Dim SecondWrite As Boolean
        Dim BPBuffer As Boolean
        Dim bDefault As Boolean = False
        Dim DxVersion As Integer
        ' Copy of the index used for the With block and for the error marking on
        ' DEVICE1.xdevice(di).
        Dim di As Integer = dIdx

        With DEVICE1.xdevice(di)
            deviceTyp = .DeviceTyp.Value
            deviceTyp2 = .DeviceTyp2.Value
            deviceSNr = .DeviceSNr.Value

            'all devices:
            Select Case deviceTyp
                ' Each Case sets the flags used below. EprCom3 allows the indexed and intelligent
                ' header forms. Type "40" sets no flag, so it takes the default header and skips
                ' the ELS5 and server branches. Type "42" is judged by its sub-type, and unknown
                ' sub-types leave without sending anything.
                Case "21", "22"
                    IO_ELS5COMPATIBILITY = True
                    EprCom3 = True
                Case "40"
                Case "41", "47", "49", "4B", "4D", "4F"
                    ' A device is treated as a server only when its sub-type is "47".
                    IO_Server = (.DeviceTyp2.Value = "47")
                    EprCom3 = True
                Case "42"
                    'sub devices:
                    Select Case deviceTyp2
                        Case "21", "22"
                            IO_ELS5COMPATIBILITY = True
                        Case "26", "48", "28", "29"
                            IO_ELS5 = True
                        Case "41", "47", "49", "4B", "4D", "4F"
                            IO_Server = (.DeviceTyp2.Value = "47")
                        Case Else
                            GoTo exit_sub
                    End Select
                Case Else
                    ' Unknown types continue only if IsMifareDevice accepts them. Such types count
                    ' as ELS5, and some of them also get EprCom3 or the client role ("2E").
                    If Not IsMifareDevice(deviceTyp, True) Then
                        GoTo exit_sub
                    End If
                    IO_ELS5 = True
                    If deviceTyp = "26" OrElse deviceTyp = "2E" OrElse deviceTyp = "2F" OrElse deviceTyp = "48" OrElse deviceTyp = "28" OrElse deviceTyp = "29" Then
                        EprCom3 = True
                    End If
                    IO_Client = (deviceTyp = "2E")
            End Select

            sField = "DX_S4"
            sWhere = WhereDeviceNr(.DeviceNr)
            Result = Get_Result("quadalin.Devices", sField, sWhere, DbError)
            If DbError Then
                GoTo exit_sub
            End If
            ' A zero in DX_S4 is replaced by 1280 before formatting, so the header never carries
            ' zero here.
            If Result = 0 Then
                Result = 1280
            End If
            zz_ist = ELS5_FCT.hex0(Result, 4)

            sField = "DX_I4"
            sWhere = WhereDeviceNr(.DeviceNr)
            Result = Get_Result("quadalin.Devices", sField, sWhere, DbError)
            If DbError Then
                GoTo exit_sub
            End If
            ' Eight-character field from DX_I4. Its first two characters are later used as the I/O
            ' type and its characters 7-8 as an option.
            AnzEingänge_Ausgänge = ELS5_FCT.hex0(Result, 8)

            s_start = LeserName(.DeviceNr, .LeserNr, .DeviceDesc, deviceTyp) & vbNewLine
            s = LG(494) & " .........."
            lblProgdevInfo.Text = s_start & s
            pbProgdev.Value = 0
            ' The maximum of 3 matches the three progress increments made below.
            pbProgdev.Maximum = 3
            ELS5_FCT.pause(100)
            xTimer2(800, 1)

            Kommando = "H8°"

            'Kommando an Leser senden
            dalvobex.Set_EpromAddr(1, -1)
            If PRO_TRSMODE_INDIZIERT And EprCom3 Then
                ' Indexed mode: six-digit ANLAGEN_NR, ten "F" characters, then OBJECT_PWD as eight
                ' hex characters.
                s = ELS5_FCT.str0(ANLAGEN_NR, 6) & ELS5_FCT.StringS(UCase("f"), 10) & ELS5_FCT.hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(ELS5_FCT.hex0(1, 2)) '{01}
            ElseIf PRO_TRSMODE_INTELLIGENT And EprCom3 Then
                Dim GroupNr As Integer = PRO_GetGroupID(.DeviceNr, DbError)
                If DbError Then
                    GoTo exit_sub
                End If
                ' The group number is sent zero-based, so group 1 is sent as 0.
                Dim GroupHex As String = ELS5_FCT.hex0(GroupNr - 1, 4)
                s = ELS5_FCT.str0(ANLAGEN_NR, 6) & ELS5_FCT.str0(.DeviceNr, 6) & GroupHex & ELS5_FCT.hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(ELS5_FCT.hex0(2, 2)) '{02}
            Else
                'default
                If IO_ELS5 Then
                    s = ELS5_FCT.StringS(UCase("0"), 24)
                ElseIf IO_Server Then
                    s = ELS5_FCT.str0(ANLAGEN_NR, 6) & ELS5_FCT.StringS(UCase("f"), 18)
                Else
                    s = ELS5_FCT.StringS(UCase("f"), 24)
                End If
                dalvobex.Set_EpromHexBuf(ELS5_FCT.hex0(0, 2)) '{00}
            End If

            ' The first command sends the mode header. Every send below follows the same pattern:
            ' on failure it marks the device as "error" and leaves the routine.
            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                GoTo exit_sub
            End If
            pbProgdev.Value = pbProgdev.Value + 1

            Kommando = "U8°"
            dalvobex.Set_EpromAddr(12, -1)
            dalvobex.Set_EpromHexBuf(s)
            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                GoTo exit_sub
            End If
            pbProgdev.Value = pbProgdev.Value + 1

            'Kopfdaten aus EProm holen
            Kommando = "Q"
            dalvobex.Set_EpromAddr(0, -1)
            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                GoTo exit_sub
            End If

            ' The version is built from characters 2 and 4 of the reply. For example, a reply
            ' starting "1234" gives "24", which becomes version 24.
            DxVersion = ELS5_FCT.valI(Mid(EEpromInfo, 2, 1) & Mid(EEpromInfo, 4, 1), False)

            If Not DEVICE2.UpdateDxVersion(.DeviceNr, DxVersion) Then
                DbError = True
                GoTo exit_sub
            End If

            ' zz_old stays "FF" unless the device is ELS5, ELS5-compatible with version 33 or
            ' later, or a server.
            zz_old = "FF"
            If IO_ELS5 OrElse (IO_ELS5COMPATIBILITY AndAlso DxVersion >= 33) OrElse IO_Server Then
                Select Case Mid(AnzEingänge_Ausgänge, 1, 2)
                    Case "03", "04", "05", "06"
                        s = ""
                        ' For I/O types 03 to 06, the value comes from DXOD_S2 with a default of
                        ' "32". Only values 1 to 31 are used directly, so that default of 32 falls
                        ' back to MAX_SPS_OEM_ACM.
                        If Not Get_DeviceOtherData(.DeviceNr, 200, "DXOD_S2", s, "32") Then
                            DbError = True
                            GoTo exit_sub
                        End If
                        Result = ELS5_FCT.valI(s, False)
                        Select Case Result
                            Case 1 To 31
                                zz_old = ELS5_FCT.hex0(Result, 2)
                            Case Else
                                zz_old = ELS5_FCT.hex0(MAX_SPS_OEM_ACM, 2)
                        End Select
                    Case Else
                        zz_old = ELS5_FCT.hex0(MAX_SPS_OEM_ACM, 2)
                End Select
            End If

            ' The header is read back into EEpromInfo so it can be compared with the expected
            ' header zz_sw.
            Kommando = "R8°"
            dalvobex.Set_EpromAddr(0, -1)
            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                GoTo exit_sub
            End If

            sField = "BuzzerActive"
            sWhere = WhereDeviceNr(.DeviceNr)
            Buzzer = Get_Result("quadalin.Devices", sField, sWhere, DbError)
            If DbError Then
                GoTo exit_sub
            End If
            ' Expected header: zz_ist (4), the DX_I4 field (8), zz_old (2) and ten "F" characters.
            ' Characters 11-12 fall inside the DX_I4 part.
            zz_sw = zz_ist & AnzEingänge_Ausgänge & zz_old & ELS5_FCT.StringS(UCase("f"), 10)
            ' Everything up to the end of this If, including all of the ELS5 steps, runs only when
            ' the header read back differs from the expected one.
            If EEpromInfo <> zz_sw Then
                ' dummy keeps the header as it was read, because the next send reuses EEpromInfo
                ' for its reply.
                dummy = EEpromInfo
                ' Outside ELS5, a change in characters 11-12 triggers the final "X" command at the
                ' end.
                If Not IO_ELS5 AndAlso Mid(EEpromInfo, 11, 2) <> Mid(zz_sw, 11, 2) Then
                    SecondWrite = True
                End If

                Kommando = "Q8°"
                dalvobex.Set_EpromAddr(12, -1)
                dalvobex.Set_EpromHexBuf(zz_sw)
                If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                    DEVICE1.xdevice(di).DeviceTypDesc = "error"
                    GoTo exit_sub
                End If

                If IO_ELS5 Then
                    Select Case deviceTyp
                        Case "26", "2E", "2F", "48", "29"
                            ' Each branch builds 24 characters: the first two of zz_ist,
                            ' characters 3-16 of the old header, then eight more taken from
                            ' OBJECT_PWD, zeros, or the rest of the old header.
                            zz_send = Mid(zz_ist, 1, 2) & Mid(dummy, 3, 14) & ELS5_FCT.hex0(OBJECT_PWD, 8)
                        Case "2D", "6D"
                            zz_send = Mid(zz_ist, 1, 2) & Mid(dummy, 3, 14) & ELS5_FCT.StringS("0", 8)
                        Case "28"
                            ' Bit 0 of the byte at characters 11-12 follows the buzzer setting: it
                            ' is cleared when BuzzerActive is 1 and set otherwise. For example,
                            ' "0B" becomes "0A" when the buzzer is on.
                            Dim zzo As Byte = CByte("&H" & dummy.Substring(10, 2))
                            Dim nz_mask As Integer = 1
                            If Buzzer = 1 Then
                                zzo = zzo And Not nz_mask
                            Else
                                zzo = zzo Or nz_mask
                            End If
                            Dim s_zzz As String = dummy.Substring(0, 10) & ELS5_FCT.hex0(zzo, 2) & dummy.Substring(12, 4)
                            zz_send = Mid(zz_ist, 1, 2) & Mid(s_zzz, 3, 14) & ELS5_FCT.hex0(OBJECT_PWD, 8)
                        Case "42"
                            ' A "42" device with sub-type "28" gets the same buzzer-bit handling
                            ' as type "28".
                            If deviceTyp2 = "28" Then
                                Dim zzo As Byte = CByte("&H" & dummy.Substring(10, 2))
                                Dim nz_mask As Integer = 1
                                If Buzzer = 1 Then
                                    zzo = zzo And Not nz_mask
                                Else
                                    zzo = zzo Or nz_mask
                                End If
                                Dim s_zzz As String = dummy.Substring(0, 10) & ELS5_FCT.hex0(zzo, 2) & dummy.Substring(12, 4)
                                zz_send = Mid(zz_ist, 1, 2) & Mid(s_zzz, 3, 14) & ELS5_FCT.hex0(OBJECT_PWD, 8)
                            Else
                                zz_send = Mid(zz_ist, 1, 2) & Mid(dummy, 3, 22)
                            End If
                        Case Else
                            zz_send = Mid(zz_ist, 1, 2) & Mid(dummy, 3, 22)
                    End Select
                    ' The data block is written only if it changed. Characters 3-4 are forced to
                    ' "4A", and the substrings require zz_send to be at least 24 characters long.
                    If dummy <> zz_send Then
                        Kommando = "O6*"
                        domcom5e.Set_DataAddr(12, -1)
                        s = zz_send.Substring(0, 2) & "4A" & zz_send.Substring(4, 20)
                        domcom5e.Set_DataHexBuf(s)
                        If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -2, 2, False, EEpromInfo) Then
                            DEVICE1.xdevice(di).DeviceTypDesc = "error"
                            GoTo exit_sub
                        End If
                    End If
                    ' For I/O type "03", a 50-character reply whose last two characters are not
                    ' "01" is written back with those characters set to "01".
                    If Mid(AnzEingänge_Ausgänge, 1, 2) = "03" Then
                        Kommando = "E6*"
                        domcom5e.Set_DataAddr(0, -1)
                        If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -2, 2, False, EEpromInfo) Then
                            DEVICE1.xdevice(di).DeviceTypDesc = "error"
                            GoTo exit_sub
                        End If
                        If EEpromInfo.Length = 50 AndAlso Mid(EEpromInfo, 49, 2) <> "01" Then
                            Kommando = "D6*"
                            zz_send = Mid(EEpromInfo, 1, 48) & "01"
                            domcom5e.Set_DataAddr(25, -1)
                            domcom5e.Set_DataHexBuf(zz_send)
                            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -2, 2, False, EEpromInfo) Then
                                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                                GoTo exit_sub
                            End If
                        End If
                    End If
                    domcom5e.Set_DataAddr(0, -1)
                    ' A 24-character reply is rebuilt from defaults: four 4-character fields, one
                    ' 4-character field and two 2-character fields. Only I/O types 1, 5 and 7
                    ' override part of it.
                    Kommando = "N6*"
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -2, 2, False, EEpromInfo) Then
                        DEVICE1.xdevice(di).DeviceTypDesc = "error"
                        GoTo exit_sub
                    End If
                    If EEpromInfo.Length = 24 Then
                        Dim el_1 As String = Mid(EEpromInfo, 1, 4)
                        Dim el_2 As String = Mid(EEpromInfo, 5, 4)
                        Dim el_3 As String = Mid(EEpromInfo, 9, 4)
                        Dim el_4 As String = Mid(EEpromInfo, 13, 4)
                        Dim el_5 As String = Mid(EEpromInfo, SPS_ZZ_OFS_MFS, 4)
                        Dim el_6 As String = Mid(EEpromInfo, 21, 2)
                        Dim el_7 As String = Mid(EEpromInfo, 23, 2)
                        ' The values just read are replaced by fixed defaults, so the comparison
                        ' below depends only on these defaults and the database overrides.
                        el_1 = "0A00"
                        el_2 = "0A00"
                        el_3 = "1400"
                        el_4 = "1400"
                        el_5 = "1400"
                        el_6 = "04"
                        el_7 = "08"
                        Dim io_typ As Integer = ELS5_FCT.valHexStrI(Mid(AnzEingänge_Ausgänge, 1, 2))
                        Dim io_opt As Integer = ELS5_FCT.valHexStrI(Mid(AnzEingänge_Ausgänge, 7, 2))
                        Select Case io_typ
                            Case 1
                                sField = "DX_S6"
                                sWhere = WhereDeviceNr(.DeviceNr)
                                Result = Get_Result("quadalin.Devices", sField, sWhere, DbError)
                                If DbError Then
                                    GoTo exit_sub
                                End If
                                If Result = 0 Then
                                    ' A zero DX_S6 falls back to 5140. Type 1 uses the first two
                                    ' characters of its four-character form.
                                    Result = 140 + 5000
                                End If
                                el_5 = Mid(ELS5_FCT.hex0(Result, 4), 1, 2) & "00"
                            Case 5
                                ' Type 5 with a nonzero option zeroes el_3. Otherwise it takes the
                                ' last two characters of the DX_S6 value.
                                If io_opt <> 0 Then
                                    el_3 = "0000"
                                Else
                                    sField = "DX_S6"
                                    sWhere = WhereDeviceNr(.DeviceNr)
                                    Result = Get_Result("quadalin.Devices", sField, sWhere, DbError)
                                    If DbError Then
                                        GoTo exit_sub
                                    End If
                                    If Result = 0 Then
                                        Result = 140 + 5000
                                    End If
                                    el_3 = Mid(ELS5_FCT.hex0(Result, 4), 3, 2) & "00"
                                End If
                            Case 7
                                sField = "DX_S7"
                                sWhere = WhereDeviceNr(.DeviceNr)
                                Result = Get_Result("quadalin.Devices", sField, sWhere, DbError)
                                If DbError Then
                                    GoTo exit_sub
                                End If
                                If Result = 0 Then
                                    ' A zero DX_S7 falls back to 1032. Its two halves become el_6
                                    ' and el_7, and a "00" half is replaced by "FF".
                                    Result = 1032
                                End If
                                s = ELS5_FCT.hex0(Result, 4)
                                el_6 = Mid(s, 1, 2)
                                el_7 = Mid(s, 3, 2)
                                If el_6 = "00" Then
                                    el_6 = "FF"
                                End If
                                If el_7 = "00" Then
                                    el_7 = "FF"
                                End If
                        End Select

                        zz_sw = el_1 & el_2 & el_3 & el_4 & el_5 & el_6 & el_7
                        ' The block is written only when it differs from what the device reported.
                        If zz_sw <> EEpromInfo Then
                            Kommando = "M6*"
                            domcom5e.Set_DataAddr(12, -1)
                            domcom5e.Set_DataHexBuf(zz_sw)
                            If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -2, 2, False, EEpromInfo) Then
                                DEVICE1.xdevice(di).DeviceTypDesc = "error"
                                GoTo exit_sub
                            End If
                        End If
                    End If

                    ' Special card 01 is set for every ELS5 device that reaches this point. Card
                    ' 08 is set only for certain sub-types, and for sub-types 48, 53, 28 and 29
                    ' only when an IP address is present.
                    If Not SetDevice_SpecialCard_01(.IP_Adresse, .IP_Port, deviceTyp, deviceTyp2, deviceSNr, .DeviceDesc, .DeviceNr) Then
                        DEVICE1.xdevice(di).DeviceTypDesc = "error"
                        GoTo exit_sub
                    End If
                    If deviceTyp2 = "2D" OrElse deviceTyp2 = "6D" Then
                        If Not SetDevice_SpecialCard_08(.IP_Adresse, .IP_Port, deviceTyp, deviceTyp2, deviceSNr, .DeviceDesc) Then
                            DEVICE1.xdevice(di).DeviceTypDesc = "error"
                            GoTo exit_sub
                        End If
                    ElseIf deviceTyp2 = "48" OrElse deviceTyp2 = "53" OrElse deviceTyp2 = "28" OrElse deviceTyp2 = "29" Then
                        If CStr(.IP_Adresse) <> "" AndAlso Not SetDevice_SpecialCard_08(.IP_Adresse, .IP_Port, deviceTyp, deviceTyp2, deviceSNr, .DeviceDesc) Then
                            DEVICE1.xdevice(di).DeviceTypDesc = "error"
                            GoTo exit_sub
                        End If
                    End If
                End If
            End If

            ' Battery parameters apply only to devices outside the ELS5, compatibility and server
            ' groups, from version 25 onward.
            If Not IO_ELS5COMPATIBILITY AndAlso Not IO_ELS5 AndAlso Not IO_Server AndAlso DxVersion >= 25 Then
                s = ""
                If Not Get_DeviceOtherData(.DeviceNr, 200, "DXOD_S1", s, "0") Then
                    DbError = True
                    GoTo exit_sub
                End If
                Dim BattDepassivParamsIdx As Integer = ELS5_FCT.valI(s, False)
                Select Case BattDepassivParamsIdx
                    ' Indexes 0 to 3 select a 12-character slice of BattDepassivParams4. For
                    ' example, index 2 takes characters 25-36. Any other index uses the literal
                    ' default.
                    Case 0 To 3
                        zz_send = Mid(BattDepassivParams4, 1 + BattDepassivParamsIdx * 12, 12)
                    Case Else
                        zz_send = "001000000000"
                End Select

                Dim OFS_IO_ZEIT_01_3_Bytes As Integer = 129
                Kommando = "D8"
                dalvobex.Set_EpromAddr(6, -1) 'OFS_IO_ZEIT_01_3
                ' The current value is read at address 6 and rewritten only if it differs. A
                ' rewrite also triggers the final "X" command.
                If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, OFS_IO_ZEIT_01_3_Bytes, 2, bDefault, EEpromInfo) Then
                    DEVICE1.xdevice(di).DeviceTypDesc = "error"
                    GoTo exit_sub
                End If
                If EEpromInfo <> zz_send Then
                    Kommando = "C8"
                    dalvobex.Set_EpromAddr(6, -1) 'OFS_IO_ZEIT_01_3
                    dalvobex.Set_EpromHexBuf(zz_send)
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, OFS_IO_ZEIT_01_3_Bytes, 2, bDefault, EEpromInfo) Then
                        DEVICE1.xdevice(di).DeviceTypDesc = "error"
                        GoTo exit_sub
                    End If
                    SecondWrite = True
                End If
            End If

            If IO_Server Then
                ' The time-zone data is sent only when BPBuffer is False after the call. DX_T2 is
                ' then filled with the current time if it was empty.
                Dim TimeZoneInfo2 As String = Get_UTC_TimezoneInfo(BPBuffer)
                If Not BPBuffer Then
                    Kommando = "V6"
                    dalvobex.Set_EpromAddr(MAX_SPS_OEM_ACM, -1)
                    dalvobex.Set_EpromHexBuf(TimeZoneInfo2)
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                        DEVICE1.xdevice(di).DeviceTypDesc = "error"
                        GoTo exit_sub
                    End If

                    Dim timestamp As String = DEVICE1.Get_DeviceFieldX(.DeviceNr, "DX_T2", DbError)
                    If DbError Then
                        GoTo exit_sub
                    End If
                    If timestamp = "" Then
                        timestamp = DATE_CHK.DateToDateTimeDB(Date.Now)
                        If Not DEVICE1.UpdateX_DeviceFeldX(.DeviceNr, "DX_T2", timestamp, True) Then
                            DbError = True
                            GoTo exit_sub
                        End If
                    End If
                End If
            End If

            If IO_Client Then
                ' The client value is the description stored for input -123. Anything other than
                ' six characters is replaced by "001732".
                sWhere = WhereDeviceNr(.DeviceNr) & " and Eingang=-123"
                sField = "Beschreibung"
                s = Get_Field("quadalin.IO_Device_InputDesc", sField, sWhere, DbError, False)
                If DbError Then
                    GoTo exit_sub
                End If
                If VB.Len(s) <> 6 Then
                    s = "001732"
                End If
                Kommando = "3³"
                dalvobex.Set_EpromAddr(3, -1)
                dalvobex.Set_EpromHexBuf(s)
                If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                    DEVICE1.xdevice(di).DeviceTypDesc = "error"
                    GoTo exit_sub
                End If
            End If

            ' The "X" command is sent only after a change that set SecondWrite, and it is followed
            ' by a three-second pause.
            If SecondWrite Then
                Kommando = "X"
                dalvobex.Set_EpromAddr(0, -1)
                If Not Send_DomCom(.IP_Adresse, .IP_Port, deviceTyp, deviceSNr, .DeviceDesc, Kommando, -1, 2, bDefault, EEpromInfo) Then
                    DEVICE1.xdevice(di).DeviceTypDesc = "error"
                    GoTo exit_sub
                End If
                ELS5_FCT.pause(3000)
            End If

            pbProgdev.Value = pbProgdev.Value + 1
            ' Events are pumped until xTimer2(0, 2) reports True. xTimer2(800, 1) was called
            ' before the first command was sent.
            Do While Not xTimer2(0, 2)
                ELS5_FCT.DoEvents(True)
            Loop
        End With
' Success and every failure path end here. Device-side failures are recorded only in
' DeviceTypDesc, not in DbError.
exit_sub:
    End Sub
End Module
