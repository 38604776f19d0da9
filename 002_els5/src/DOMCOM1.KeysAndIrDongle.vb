' Prepares a device conversation by choosing and caching its key and by setting up the shared
' serial port and infrared link. PRO_SetSharedKey reads the stored key field for a device type and
' serial number and may run a broadcast or alive-request exchange. It then derives a shared key
' from the device's broadcast public key and the private key that Set_SM_PrivateKey_X loads, and
' hands it to the RF stick layer. PRO_SetAES128Key loads a stored 32-character key in the same
' way. Both remember the last device in Static variables, so repeat calls return early and an
' empty type clears them. Create_DomCom must run first because it builds the communication objects
' that Init_IR_Dongle, Send_IR_Burst and both key routines use.
Option Strict Off
Option Explicit On

Partial Module DOMCOM1


    ''' <summary>
    ''' Returns True when a key is in place or no exchange is needed. Every path that reaches EXITP
    ''' without an assignment returns False. KeyNotFound is only ever set to True, when no usable
    ''' stored key exists or the stored key data is reset after a broadcast.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Function PRO_SetSharedKey(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByRef KeyNotFound As Boolean, ByVal SendViaIP As Boolean, ByVal SetLastDevice As Boolean) As Boolean
        Dim DeviceTyp2 As String = ""
        ' These Static values remember the device whose key was last set and survive between
        ' calls. The EXITP2 path, the no-key path and an empty DeviceTyp clear them.
        Static Laste_DeviceTyp As String = ""
        Static Laste_DeviceSNr As String = ""

        ' Calling with an empty type only clears the cache, which forces the next call to read and
        ' exchange the key again.
        If Trim(DeviceTyp) = "" Then
            Laste_DeviceTyp = ""
            Laste_DeviceSNr = ""
            PRO_SetSharedKey = True
            GoTo EXITP
        End If

        Dim where1 As String
        Dim Field_Key As String
        Dim Sql_Value As String
        Dim not_avail As Boolean
        Dim upd_not_avail As Boolean
        Dim EEP_SET As Boolean
        Dim EEP_Value As String
        Dim EEP_Nonce2 As Boolean
        Dim tmp_DeviceNr As Integer

        ' For type "42" the real type comes from the device's other data. Caching and the type
        ' switches use DeviceTyp2, while the database lookups below still use the DeviceTyp that
        ' was passed in.
        If DeviceTyp = "42" Then
            tmp_DeviceNr = DEVICE1.Get_DeviceNr(DeviceTyp, DeviceSNr, not_avail)
            If not_avail Then Err.Raise(10000, , "Database error")
            If DATABASE.Get_DeviceOtherData(tmp_DeviceNr, 300, "DeviceTyp", DeviceTyp2, "") = False Then Err.Raise(10000, , "Database error")
        Else
            DeviceTyp2 = DeviceTyp
        End If
        If DeviceTyp2 = Laste_DeviceTyp Then
            If DeviceSNr = Laste_DeviceSNr Then
                'Alredy Set
                Select Case DeviceTyp2
                    ' For these types a cached key is reused without any timing check.
                    Case "24", "62", "63", "6D"
                        PRO_SetSharedKey = True
                        GoTo EXITP

                    ' Over IP the cached key is always reused. On the RF online channel, below
                    ' 2500 on StopTimerMF(2) StopTimerMF(1) is called first; otherwise the channel
                    ' field is set to 2. Either way the function returns True without rereading
                    ' the key.
                    Case "26", "2D", "2E", "2F"
                        If SendViaIP = True Then
                            PRO_SetSharedKey = True
                            GoTo EXITP
                        End If
                        If RF_OnlineChannel Then
                            'check if > 2.5 sec is elapsed
                            If StopTimerMF(2) < 2500 Then
                                StopTimerMF(1)
                                PRO_SetSharedKey = True
                                GoTo EXITP
                            End If
                            xBroadcastData._11_RF_CHANNEL = 2
                        End If
                        PRO_SetSharedKey = True
                        GoTo EXITP

                    ' Any other type reuses the cached key only while StopTimerMF(2) is below
                    ' 2500; at 2500 or more the key is read and set again.
                    Case Else
                        'check if > 2.5 sec is elapsed
                        If StopTimerMF(2) >= 2500 Then
                            GoTo CHECK_SET
                        End If
                        StopTimerMF(1)
                        PRO_SetSharedKey = True
                        GoTo EXITP

                End Select
            End If
        End If
CHECK_SET:

        ' Single quotes are doubled so that the type and serial number stay inside the SQL string
        ' literals.
        where1 = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(DeviceTyp, "'", "''"), Replace(DeviceSNr, "'", "''"))
        Field_Key = "DX_C1"
        Sql_Value = Get_Field("quadalin.Devices", Field_Key, where1, not_avail, False)
        If not_avail Then Err.Raise(10000, , "Database error")
        ' A valid stored value is exactly 88 characters: the first 24 are the EEP value and the
        ' remaining 64 start at position 25. A value of any other length is treated as no key.
        If Sql_Value.Length <> 88 Then 'no key exist
            If conf_ipmfF_loaded = True Then
                ' When the configuration is loaded and RTI_PublicKey32 holds this marker text, the
                ' public key is zeroed. The value used becomes 24 zeros followed by the RTI shared
                ' key, with the nonce flag taken from domcom5e.
                If domcom5e.RTI_PublicKey32 = "ENiQ ACM RF NetManager" Then
                    domcom5e.RTI_PublicKey32 = StringS("0", 64)
                    Sql_Value = StringS("0", 24) & domcom5e.RTI_SharedKey32
                    EEP_Nonce2 = domcom5e.RTI_NonceEnabled
                    GoTo CONTINUE1
                End If
            End If
            If RoutingAlreadySet Then GoTo CONTINUE1
            ' Without a key the default service is set, the cache is cleared and KeyNotFound is
            ' reported, and the function returns False.
            RFSTICK1.Set_DefaultService5e(DeviceTyp2, DeviceSNr)

            Laste_DeviceTyp = ""
            Laste_DeviceSNr = ""
            KeyNotFound = True
            GoTo EXITP
        End If
        ' EEP_SET is passed ByRef to Get_AliveRequest, which can reset it. The check after that
        ' call depends on its starting value being True.
        EEP_SET = True
        EEP_Nonce2 = True
CONTINUE1:
        ' When routing is already set, the device is only cached and no key exchange takes place.
        If RoutingAlreadySet Then
            'Service_13_ is used
            Laste_DeviceTyp = DeviceTyp2
            Laste_DeviceSNr = DeviceSNr
            PRO_SetSharedKey = True
            GoTo EXITP
        End If
        Dim Check_BroadcastB As Boolean
        ' Types "24" and "63" (compared on the DeviceTyp that was passed in) use the alive request
        ' instead of the broadcast handshake.
        Check_BroadcastB = (DeviceTyp <> "24" AndAlso DeviceTyp <> "63")
        EEP_Value = Mid$(Sql_Value, 1, 24)
        ' When SetLastDevice is True both exchanges are skipped, and the key is derived from
        ' whatever xBroadcastData already holds.
        If SetLastDevice = False Then
            If Check_BroadcastB And SendViaIP = False Then
                Dim okb As Boolean
                okb = RFSTICK1.Handle_DeviceBroadcast2(DeviceTyp2, DeviceSNr, EEP_Value, False)
                If Not okb Then GoTo EXITP2
                ' Unless the broadcast destination equals this value, the code continues to key
                ' derivation. Otherwise the CPU ID and key data are rewritten with an empty shared
                ' key, DX_C3 is nulled, KeyNotFound is set and the function returns False.
                If xBroadcastData._00_DEST_TYP_SNR <> "01FFFFFFFF" Then GoTo CONTINUE2
                Dim TitleInfo2 As String
                If RFSTICK1.Update_CPU_ID_PrivateKey_SharedKey(DeviceTyp, DeviceSNr, EEP_Value, "", True) = False Then GoTo EXITP
                TitleInfo2 = using1S("update # set DX_C3=null ", "quadalin.Devices")
                TitleInfo2 = TitleInfo2 & where1
                If SQL_ExecUpdateStatement("", "", "", TitleInfo2, 100, upd_not_avail, "", -1, True) = False Then GoTo EXITP
                KeyNotFound = True
                GoTo EXITP
            Else
                If RFSTICK1.Get_AliveRequest(ANLAGEN_NR, DeviceTyp2, DeviceSNr, DeviceDesc, True, SendViaIP, EEP_Value, EEP_SET) = False Then GoTo EXITP2
                ' If the alive request cleared EEP_SET while a nonce was expected, the case is
                ' handled as a missing key and the cache is cleared.
                If EEP_SET = False Then
                    If EEP_Nonce2 = True Then
                        Laste_DeviceTyp = ""
                        Laste_DeviceSNr = ""
                        KeyNotFound = True
                        GoTo EXITP2
                    End If
                End If
            End If
        End If
CONTINUE2:
        StopTimerMF(1)
        Dim Final_SharedKey32 As String
        Final_SharedKey32 = Mid(Sql_Value, 25)
        ' SM_PrivateKey must be loaded before the derivation on the next line reads it.
        Set_SM_PrivateKey_X(DeviceTyp, DeviceSNr)
        ' The shared key comes from the device public key of the last broadcast combined with the
        ' private key.
        Final_SharedKey32 = domcom5e.Create_SharedFromPublicAndPrivateKey(xBroadcastData._04_KEY_DEV_PUB, SM_PrivateKey)
        If RFSTICK1.Update_CPU_ID_PrivateKey_SharedKey(DeviceTyp, DeviceSNr, EEP_Value, Final_SharedKey32, True) = False Then GoTo EXITP
        Dim FrgNonce1 As Boolean
        Dim RFaddress As Integer
        ' The nonce flag and the RF address are taken from the same broadcast data that supplied
        ' the public key.
        FrgNonce1 = xBroadcastData._10_NONCE = 1
        RFaddress = xBroadcastData._06_CNT_SM_DL
        RFSTICK1.Set_CryptedService5e(DeviceTyp2, DeviceSNr, Final_SharedKey32, FrgNonce1, RFaddress)

        ' The device is cached only after the crypted service has been set.
        Laste_DeviceTyp = DeviceTyp2
        Laste_DeviceSNr = DeviceSNr
        PRO_SetSharedKey = True
        GoTo EXITP
' Failed exchanges land here, and clearing the cache makes the next call start over.
EXITP2:
        Laste_DeviceTyp = ""
        Laste_DeviceSNr = ""
EXITP:
    End Function

    ''' <summary>
    ''' Works in two steps. The device row's DX_I5 gives a StammNr, and that Stamms row's ST_C3
    ''' holds a 64-character value that is decrypted into SM_PrivateKey. If the lookup fails or the
    ''' length differs, SM_PrivateKey keeps its previous value.
    ''' </summary>
    Public Sub Set_SM_PrivateKey_X(ByVal DeviceTyp As String, ByVal DeviceSNr As String)
        Dim where1 As String
        Dim Field_Key As String
        Dim Sql_Value As String
        Dim not_avail As Boolean
        Dim tmpstammNr As String

        Field_Key = "DX_I5"
        where1 = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(DeviceTyp, "'", "''"), Replace(DeviceSNr, "'", "''"))
        tmpstammNr = Get_Field("quadalin.Devices", Field_Key, where1, not_avail, False)

        Field_Key = "ST_C3"
        where1 = "where StammNr=" & AddHk(tmpstammNr)
        Sql_Value = Get_Field("quadalin.Stamms", Field_Key, where1, not_avail, False)
        If not_avail = False Then
            If Sql_Value <> "" Then
                If Sql_Value.Length = 64 Then
                    SM_PrivateKey = Decrypt64(Sql_Value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When CheckForLastDevice is True, the call only reports whether this device is the cached
    ''' one. It returns False otherwise, without touching the database.
    ''' </summary>
    Public Function PRO_SetAES128Key(ByVal DeviceTyp As String, ByVal DeviceSNr As String, Optional ByVal CheckForLastDevice As Boolean = False) As Boolean
        Static Laste_DeviceTyp As String = ""
        Static Laste_DeviceSNr As String = ""

        If Trim(DeviceTyp) = "" Then
            Laste_DeviceTyp = ""
            Laste_DeviceSNr = ""
            PRO_AESKey32 = ""
            PRO_SetAES128Key = True
            GoTo EXITP
        End If
        If DeviceTyp = Laste_DeviceTyp Then
            If DeviceSNr = Laste_DeviceSNr Then
                PRO_SetAES128Key = True
                GoTo EXITP
            End If
        End If
        If CheckForLastDevice Then GoTo EXITP

        '=== check if key already set
        Dim where1 As String
        Dim Field_Key As String
        Dim not_avail As Boolean

        where1 = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(DeviceTyp, "'", "''"), Replace(DeviceSNr, "'", "''"))
        Field_Key = "DX_C1"
        PRO_AESKey32 = Get_Field("quadalin.Devices", Field_Key, where1, not_avail, False)

        ' A 34-character value ending in "xx" is cut to its first 32 characters, for example 32
        ' key characters plus "xx" gives the plain 32.
        If Len(PRO_AESKey32) = 34 Then
            Dim PasswordX1 As String = "xx"
            If Right(PRO_AESKey32, 2) = PasswordX1 Then
                Dim decru1 As String
                decru1 = Left(PRO_AESKey32, 32)
                PRO_AESKey32 = decru1
            End If
        End If
        ' Any length other than 32 loads an all-zero key with the flag False, clears the cache and
        ' returns False.
        If Len(PRO_AESKey32) <> 32 Then  'no key exist
            PRO_AESKey32 = StringS("0", 32)
            dalvobex.PRO_SetAESKeyBuf32(PRO_AESKey32, False)
            Laste_DeviceTyp = ""
            Laste_DeviceSNr = ""
        Else
            dalvobex.PRO_SetAESKeyBuf32(PRO_AESKey32, True)
            Laste_DeviceTyp = DeviceTyp
            Laste_DeviceSNr = DeviceSNr
            PRO_SetAES128Key = True
        End If

EXITP:
    End Function

    <DebuggerStepThrough()>
    Public Function Init_IR_Dongle(ByVal DeviceTyp2 As String, ByVal IsPDA As Boolean, ByVal DoTimeCheck As Boolean) As Boolean
        Static Last_Get_DeviceTyp2 As String
        Static Last_Call_Time As Integer
        Static Last_PDA As Integer

        ' Type "47" and an active modem programming run need no dongle setup.
        If DeviceTyp2 = "47" Then
            'WMBUS Function
            Init_IR_Dongle = True
            GoTo EXITP
        End If
        If ModemProgIsActive Then
            Init_IR_Dongle = True
            GoTo EXITP
        End If
        Dim i As Integer
        Dim COMSettings1 As String
        If DoTimeCheck Then
            Dim actVal As Integer
            actVal = TimeToInteger6
            ' A call is skipped only within IP_CLOSECOUNT of the last one, for the same type and
            ' the same PDA choice. A current time below the stored one counts as expired.
            If Not (Last_Call_Time > actVal Or actVal - Last_Call_Time >= IP_CLOSECOUNT) Then
                If DeviceTyp2 = Last_Get_DeviceTyp2 Then
                    If (IsPDA And Last_PDA = 1) Or (Not IsPDA And Last_PDA = 2) Then GoTo EXITP
                End If
            End If
        End If

        ' The port is closed and given 100 before it is reopened, because the open and
        ' control-line sequence below selects the dongle speed.
        If xcomm1.PortOpen Then
            xcomm1.PortOpen = False
            DoWait(100)
        End If
        Dim IRDongle1x As Integer
        ' Last_PDA is recorded even when the chosen dongle setting is not 1 and nothing is
        ' reprogrammed.
        If IsPDA Then
            IRDongle1x = IRDongle1
            Last_PDA = 1
        Else
            IRDongle1x = IRDongle2
            Last_PDA = 2
        End If
        If IRDongle1x = 1 Then
            If DeviceTyp2 = "15" Then
                COMSettings1 = dalvobex.OEM_ComSettings
            Else
                If DeviceTyp2 = "16" Then
                    COMSettings1 = dalvobex.BUT_ComSettings
                Else
                    COMSettings1 = dalvobex.ACM_ComSettings
                End If
            End If
            DisplayDebug2(StringS("-", 150), System.Drawing.Color.Black, True)
            DisplayDebug(Format2("Init_IR_Dongle", COMSettings1), True)

            Dim TextOut1 As Integer
            ' The number of RTS pulses comes from the first four characters of the settings. For
            ' example, "57600,..." gives 2 pulses, and an unknown speed gives none.
            Select Case Left$(COMSettings1, 4)
                Case "1920"
                    TextOut1 = 1
                Case "5760"
                    TextOut1 = 2
                Case "1152"
                    TextOut1 = 3
                Case "3840"
                    TextOut1 = 4
                Case Else
                    TextOut1 = 0
            End Select

            ' The port opens with both lines low, raises them, pulses DTR once and then pulses RTS
            ' TextOut1 times. The port settings are applied only after that.
            xcomm1.RTSEnable = False
            xcomm1.DTREnable = False
            xcomm1.PortOpen = True
            DoWait(1)
            xcomm1.RTSEnable = True
            xcomm1.DTREnable = True
            DoWait(100)

            xcomm1.DTREnable = False
            DoWait(1)
            xcomm1.DTREnable = True
            DoWait(1)

            For i = 1 To TextOut1
                xcomm1.RTSEnable = False
                DoWait(1)
                xcomm1.RTSEnable = True
                DoWait(1)
            Next
            xcomm1.Settings = COMSettings1
            DoWait(50)
            DoEvents(False)
        End If
        ' The time and type are stored even when no reprogramming took place, so the next time
        ' check sees this call.
        Last_Get_DeviceTyp2 = DeviceTyp2
        Last_Call_Time = TimeToInteger6
        Init_IR_Dongle = True
EXITP:
    End Function


    Public Function Send_IR_Burst(ByVal DeviceTyp2 As String) As Boolean
        Dim Sendx As String
        Dim Receivex As String
        Dim Receivey As String
        Dim i As Integer
        Dim SendIR1 As String

        If ModemProgIsActive Then
            Send_IR_Burst = True
            GoTo EXITP
        End If
        ' Only the listed types get a burst; every other type returns True at once.
        Select Case DeviceTyp2
            Case "21", "22", "40", "41", "49", "4B", "4D", "4F"

                ' A cancel request, a missing second dongle or a closed port returns True with no
                ' burst, which the caller cannot tell apart from success.
                If DC_CancelRequest Then
                    Send_IR_Burst = True
                    GoTo EXITP
                End If
                If IRDongle2 = 0 Then
                    Send_IR_Burst = True
                    GoTo EXITP
                End If
                If xcomm1.PortOpen = False Then
                    Send_IR_Burst = True
                    GoTo EXITP
                End If
                DisplayDebug("IR-Burst...", True)

                ' Computed once per run: the saved setting is clamped between MAX_WAITDATA and
                ' 5000 and written back, then scaled and made even. For example, 2000 gives 3890*2
                ' = 7780, and 2500 gives 9725, which becomes 9726.
                Static wait_after_irData As Integer
                If wait_after_irData = 0 Then
                    Dim ToutIn1 As Integer
                    ToutIn1 = valI(GetSetting(AppTitle, "Settings", "IR_Burst_Time", 2000), False)
                    If ToutIn1 < MAX_WAITDATA Then ToutIn1 = MAX_WAITDATA
                    If ToutIn1 > 5000 Then ToutIn1 = 5000
                    SaveSetting(AppTitle, "Settings", "IR_Burst_Time", ToutIn1)
                    wait_after_irData = 3890 * (ToutIn1 / 1000)
                    If wait_after_irData Mod 2 = 1 Then
                        wait_after_irData = wait_after_irData + 1
                    End If
                End If

                ' The buffer holds n filler bytes in alternating pairs plus 5 more. With n even
                ' the Step 2 loop leaves i = n+1, so the trailer fills positions n+1 to n+5
                ' exactly.
                SendIR1 = StringS(" ", wait_after_irData + 5)
                For i = 1 To wait_after_irData Step 2
                    Mid$(SendIR1, i + 0, 1) = Chr(255)
                    Mid$(SendIR1, i + 1, 1) = Chr(165)
                Next
                Sendx = Chr(203) & Chr(255) & Chr(203) & Chr(255) & Chr(203)
                Mid$(SendIR1, i, 5) = Sendx
                Receivex = ""
                ' Stale input is drained first so that a leftover "ACK" cannot count as a reply to
                ' this burst.
                Do While xcomm1.InBufferCount <> 0
                    Receivex = Receivex & xcomm1.Input
                    pause(40)
                Loop

                If DO_DEBUGMODE Then
                    i = Len(Receivex)
                    If i > 0 Then
                        Receivex = StringToHex2x(Receivex, True)
                        ' Debug output shows the byte count and only the last 59 hex characters.
                        If Len(Receivex) > 59 Then
                            Receivex = using2S("[#]....... #", CStr(i), Right(Receivex, 59))
                        End If
                        DisplayDebug("Received (before): " & Receivex, True)
                    End If
                End If

                xcomm1.Output = SendIR1
                Receivex = ""
                Receivey = "ACK"
                ' xTimer2 is started with MAX_TIMEOUT1 and then polled. The burst succeeds as soon
                ' as "ACK" appears anywhere in the input gathered so far.
                xTimer2(MAX_TIMEOUT1, 1)
                Do While xTimer2(0, 2) = False
                    DoEvents(True)
                    If xcomm1.InBufferCount > 0 Then
                        Receivex = Receivex & xcomm1.Input
                        If InStr(1, Receivex, Receivey) > 0 Then
                            DisplayDebug("IR-Burst ok.", True)
                            pause(40)
                            Send_IR_Burst = True
                            GoTo EXITP
                        End If
                    End If
                Loop
                DisplayDebug("IR-Burst failed.!", True)
                If DO_DEBUGMODE Then
                    i = Len(Receivex)
                    If i > 0 Then
                        Receivex = StringToHex2x(Receivex, True)
                        If Len(Receivex) > 59 Then
                            Receivex = using2S("[#]....... #", CStr(i), Right(Receivex, 59))
                        End If
                        DisplayDebug("Received: " & Receivex, True)
                    End If
                End If
                Send_IR_Burst = False
                GoTo EXITP
            Case Else
        End Select
        Send_IR_Burst = True
EXITP:
    End Function


    Public Function Create_DomCom() As Boolean

        ' LoadTxt and OcxName are updated before each creation, so the error message names the
        ' component that failed.
        On Error GoTo DoCleanUp
        Dim LoadTxt As String = "xComm"
        Dim OcxName As String = "skwcomm4.dll"

        xcomm1 = New Global.skwcomm4.xcomm
        LoadTxt = "xsock4"
        OcxName = "sylevio.dll"
        xsock4 = New Global.sylevio.xsock

        LoadTxt = "xsock5"
        OcxName = "skwsock5.dll"
        xsock5 = New Global.sylevio.xsock

        LoadTxt = "dalvobex"
        OcxName = "dalvobex.dll"
        dalvobex = New Global.dalvobex.domcom
        ' dalvobex and domcom5e share the same serial object xcomm1 but get separate socket
        ' objects.
        dalvobex.CommObject = xcomm1 : dalvobex.SockObject = xsock4
        RFSTICK1.stkcom2 = Nothing
        STKCOM_4.dalradex = Nothing

        LoadTxt = "domcom5e"
        OcxName = "domcom5e.dll"
        domcom5e = New Global.domcom5e.domcom
        domcom5e.Set_SourceDevice(1)
        domcom5e.Comm_Object = xcomm1 : domcom5e.Socket_Object = xsock5

        domcom5e.ScrollLockEnabled = DO_DEBUGMODE
        domcom5e.DebugMode = DO_DEBUGMODE

        Create_DomCom = True
EXITP:
        Exit Function
DoCleanUp:
        Dim ErrDis As String = Err.Description
        MsgBoxDbg(using2S(LG(851), LoadTxt, OcxName) & vbCrLf & "(" & ErrDis & ")", MsgBoxStyle.Exclamation)
        Resume EXITP

    End Function

    Public Sub Do_WaitData(ByVal cmd As String, ByVal Step1Index As Integer)
        ' Among the first Step1Index devices whose Step1Done flag is set, the one with the lowest
        ' hex type is chosen, and every flag it checks is cleared. For example, types "21" (33)
        ' and "15" (21) select "15". If no flag is set, entry Step1Index itself is used.
        If Step1Index = 0 Then
            GoTo EXITP
        End If
        Dim act1 As Integer, actEEP As Integer
        Dim Fcount As Integer
        actEEP = 255
        For Fcount = 1 To Step1Index
            If xdevice(Fcount).Step1Done Then 'get next much EEP
                act1 = valHexStrI(xdevice(Fcount).DeviceTyp.Value)
                If act1 < actEEP Then
                    actEEP = act1
                    Step1Index = Fcount
                End If
                xdevice(Fcount).Step1Done = False
            End If
        Next
        Dim DO_Wait As Integer
        DO_Wait = Get_WaitData(xdevice(Step1Index).DeviceTyp.Value, cmd, False)
        ' The wait is a busy loop on xTimer1 that keeps calling DoEvents, so other events can run
        ' during the wait.
        If DO_Wait > 0 Then
            xTimer1(DO_Wait, 1)
            Do While xTimer1(0, 2) = False
                DoEvents(True)
            Loop
        End If
EXITP:
    End Sub

End Module
