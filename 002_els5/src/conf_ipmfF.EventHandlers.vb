' Event handlers for the form that configures the IP settings of one device reached through a
' cable or over RF. Load copies the device's type, serial and flags into form-level state and may
' offer to adopt the data of an entry that already uses the same IP. cmdConfig_Click runs the
' setup steps in a loop that repeats while a step reports a changed shared key, then either saves
' or restores DallevexPara. Every path out of cmdConfig_Click goes through one cleanup block.
' wsock_DataArrival is the UDP receive path: it filters packets by length, source and destination,
' unpacks them and reports back through DeviceFoundCnt, wsock_xdata and xTimer1, which the
' configuration steps share with it.
Imports cyviLor
Imports skwsock5

Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#End Region 'Windows Form Designer generated code "

    '

    Public Delegate Sub AddListCallback(s As String, IsErrMsg As Boolean)

    ''' <summary>
    ''' Disables the buttons and shows the hourglass for the whole run; FormClosing refuses a user
    ''' close while the pointer is not the default. Every exit jumps to L_End, which re-enables only
    ''' Config and Esc; Change IP and RFNM are re-enabled only in the no-save branch further down.
    ''' </summary>
    Private Sub cmdConfig_Click(sender As Object, e As EventArgs) Handles cmdConfig.Click
        '   Konfigurieren des Gerätes auf das über das Kabel (RS232Port oder USBPort) des PCs angeschlossenen ELS
        '   ====================================================================================================
        Dim DeviceNS10 As String = ""
        Dim DevSNr As String = ""
        Dim doIP As Boolean, doMask As Boolean, doHostname As Boolean
        Dim doSave As Boolean
        Dim SharedKeyChanged As Boolean
        Dim KeyReset As Boolean
        Dim NeedSNr As Boolean
        ' Snapshot taken after the first Commit, so it can be written back if the run ends without
        ' saving.
        Dim DallevexPara_WithoutChangeIP As String
        '
        CPUidAndSharedKey_Changed = False
        ConfigViaPSRV = False
        MousePointer = MousePointerConstants.vbHourglass
        cmdEsc.Enabled = False
        cmdConfig.Enabled = False
        cmdChangeIP.Enabled = False
        cmdRFNM.Enabled = False
        PortRedirected = False
        lstInfo.Items.Clear()
        pause(200)
        PRO_SetSharedKey("", "", "", KeyReset, False, False)
        ' ---------------------------------------------------------------
        Commit()
        '
        DallevexPara_WithoutChangeIP = device.DallevexPara
        '
        If Get_LinePCNameAndPortNr() Then
            '
            ' ==========
            '
            DeviceNS10 = device.DallevexPara
            ' -----------
            Select Case Len(DeviceNS10)
                ' Only lengths 0, 10 and 74 are kept; any other length, for example 12 characters,
                ' is treated as empty, which forces the serial-assignment branch below.
                Case 0, 10, 74
                    ' ok
                Case Else
                    DeviceNS10 = ""
            End Select
            ' The loop repeats the IP step and the PSrv step whenever one of them reports
            ' SharedKeyChanged, and sets ConfigErrorBefore each time. It is left only by Exit Do
            ' after a pass with no key change, or by GoTo L_End on failure.
            Do While True
                '
                AddList(StringS("-", 150), False)
                ' The serial-assignment branch runs when no value is known, or when an RF
                ' NetManager is assigned and only the 10-character form is present; a 74-character
                ' value skips it.
                If DeviceNS10.Length = 0 OrElse (AcmRFNM_Assigned And DeviceNS10.Length = 10) Then
                    ' < Config-SNr >
                    If IsRFIPConfig Then
                        If AcmRFNM_Assigned Then
                            If Not SetDevice_IPAddrViaRFStick(DeviceNS10, doIP, DevSNr) Then
                                DevSNr = ""
                                GoTo L_End
                            End If
                        Else
                            ' Config-SNr == DeviceSNr
                            '   ==>> Eingabe IPDaten gg dev
                            ' ---
                            If DeviceNS10.Length <> 10 Then
                                ' Without an RF NetManager, the value is built from the type and
                                ' serial read in Load. NeedSNr makes the save block write them
                                ' later through WriteIPDevice_TypSNr.
                                DeviceNS10 = DeviceTyp & DeviceSNr
                                NeedSNr = True
                            Else
                                ' ok
                            End If
                        End If
                    Else
                        If Not SetDevice_IPAddrViaDeviceListener(DeviceNS10, doIP, DevSNr) Then
                            ' DeviceFoundCnt = -3 is set by wsock_DataArrival for a foreign system
                            ' number or a failed unpack; in that case no fallback is tried.
                            ' Otherwise Change_SolnoRioData is attempted, and on success control
                            ' jumps to L_300 with doSave already set.
                            If DeviceFoundCnt <> -3 Then
                                If Change_SolnoRioData(DeviceNS10) Then
                                    doSave = True
                                    GoTo L_300
                                Else
                                    DevSNr = ""
                                    GoTo L_End
                                End If
                            Else
                                DevSNr = ""
                                GoTo L_End
                            End If
                        Else
                            ' ok
                        End If
                    End If
                    ' ---------------------------------------------------------------------------------
                    cmdConfig.Text = LG(1304) & " ..."
                    ' Set here so the data are saved even if the later steps change no IP field.
                    doSave = True
                End If
                '
  L_300:
                ' ========================>
                ' Set IPAddr, SubNetMask and GateWay:
                ' ========================>
                If Not SetDevice_IPAddrViaRFOrIP(DeviceNS10, doIP, doMask, doHostname, DevSNr, SharedKeyChanged) Then
                    ' On failure, the work done so far is committed only if a save was pending.
                    ' Clearing DevSNr suppresses the success message at L_End.
                    If doSave Then
                        Commit()
                    End If
                    DevSNr = ""
                    ConfigErrorBefore = True
                    '
                    If PortRedirected Then
                        ' change to RFNM:
                        ' -----
                        AddList(StringS("-", 150), False)
                        ' With a redirected port, the RFNM RTI data are set and routing is marked
                        ' as set before the PSrv parameters are sent once more. The result of that
                        ' call is not checked, and the handler still ends.
                        AddList(StringS("-", 150), False)
                        RFSTICK1.Set_RTIData(rtiData_RFNM)
                        DOMCOM1.RoutingAlreadySet = True
                        SetDevice_PSrvIPPara(DeviceNS10, DevSNr, SharedKeyChanged)
                        '
                    End If
                    GoTo L_End
                Else ' OK:
                    '
                End If
                ' -------------------------------------------------------------
                If SharedKeyChanged Then
                    ' A key change in the IP step skips the PSrv step and starts the next pass of
                    ' the loop.
                    SharedKeyChanged = False
                    ConfigErrorBefore = True
                Else
                    If Not doSave Then
                        ' Equivalent to doIP Or doMask Or doHostname; an earlier doSave = True is
                        ' never reset.
                        doSave = If(doIP OrElse doMask, True, doHostname)
                    End If
                    ' -------------------------------------------------------------
                    If Not SetDevice_PSrvIPPara(DeviceNS10, DevSNr, SharedKeyChanged) Then
                        DevSNr = ""
                        ConfigErrorBefore = True
                        GoTo L_End
                    Else ' ok
                    End If
                    If SharedKeyChanged Then
                        SharedKeyChanged = False
                        ConfigErrorBefore = True
                    Else
                        ' The only normal exit: the IP and PSrv steps both passed without a key
                        ' change.
                        Exit Do
                    End If
                End If
            Loop
            '
            If doSave Then
                ' If Save_IPData fails, the RD command is not sent and the Rollback at L_End
                ' discards uncommitted changes.
                If Not Save_IPData(IPHostname, doIP, doMask, doHostname) Then
                    GoTo L_End
                End If
                ' Type and serial are written only for RF configuration without an RF NetManager,
                ' and only when NeedSNr was set in the loop.
                If IsRFIPConfig Then
                    If Not AcmRFNM_Assigned Then
                        If NeedSNr Then
                            If Not WriteIPDevice_TypSNr(False, "") Then
                                GoTo L_End
                            End If
                        End If
                    End If
                End If
                '
                cmdConfig.Text = LG(1304) & " ..."
                ' After a successful save, the RD online command goes to device.DeviceNr.
                Send_OnlineCmd("RD", device.DeviceNr, 0, "", True, 0, False)
            Else
                ' Earlier steps may have overwritten DallevexPara; without a save it is set back to
                ' the snapshot.
                If device.DallevexPara <> DallevexPara_WithoutChangeIP Then
                    ' Restores the snapshot from before the loop.
                    device.DallevexPara = DallevexPara_WithoutChangeIP
                Else
                    ' The buttons are only re-enabled when DallevexPara is unchanged; Change IP
                    ' stays off for DHCP devices.
                    cmdChangeIP.Enabled = Not DHCP_Enabled
                    cmdRFNM.Enabled = AcmRFNM_Assigned
                End If
                ' In the no-save path, a commit happens only when the shared-key flag was raised
                ' elsewhere or a serial is still set to be reported.
                If CPUidAndSharedKey_Changed OrElse DevSNr <> "" Then
                    Commit()
                End If
            End If
            '
            If AcmRFNM_Assigned Then
                ' The RFNM entry is updated after both the save and the no-save path, but not
                ' after a jump to L_End.
                Call InsertOrUpdate_RFNM(DeviceNS10)
            End If
            '
        Else
            ' ok
        End If
        '
L_End:
        ' Every failure path clears DevSNr, so this message appears only when the run did not fail
        ' on one of those paths.
        If DevSNr <> "" Then
            MsgBox1(LG(428) & " :" & vbCrLf & vbCrLf & DevSNr, MsgBoxStyle.Information, "")
        End If
        ' Runs on every exit and after any Commit above, so only changes not yet committed are
        ' discarded.
        Call Rollback() ' 03.02.2015
        ' A SocketState of 0 is treated as closed; any other state closes the socket.
        If wsock.SocketState <> 0 Then ' Not closed
            Call wsock.xClose()
        End If
        ' Called on every exit, whatever the state of wsock.
        CloseSock5(xsock5, True) ' additionaly: unload socket-object always!
        If ConfigViaPSRV Then ' Konfiguration Ethernet Gerät via PRouter auf PC (statisches Verfahren)
            ' When configuration went through PSrv, the routing fields of xsock5 are put back to
            ' fixed values, so a later run starts from the same settings.
            xsock5.PSrvIPAddr = ""
            xsock5.PSrvIPPort = 9601
            xsock5.SendUdpViaPSrv = False
            xsock5.LocalBindPort = 0
            ConfigViaPSRV = False
        End If
        ' Clearing LastIP and re-enabling Config and Esc leaves the form ready for another run.
        LastIP = ""
        SearchListErrItem()
        cmdConfig.Enabled = True
        cmdEsc.Enabled = True
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    ''' <summary>
    ''' ulCancel keeps FormClosing from refusing the close, because it refuses only while UnloadMode
    ''' is ulUser. Setting DialogResult closes a modal form.
    ''' </summary>
    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Only keys pressed without Shift, Ctrl or Alt are handled: Space sets ShiftPressed and F1
    ''' opens help with context 0.
    ''' </summary>
    Private Sub conf_ipmfF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '   KeyDown - Event (Tastatur)
        '   ==========================
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case Keys.Space : ShiftPressed = True
                Case Keys.F1 : els5F.ShowHelpContextID(0)
                Case Else ' NOP
            End Select
        End If
    End Sub

    Private Sub conf_ipmfF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' From here on, FormClosing treats a close as user-initiated and may refuse it during a
        ' run.
        UnloadMode = UnloadModeEnum.ulUser
        ' -----
    End Sub

    ''' <summary>
    ''' The conf_ipmfF_loaded guard makes a second Load a no-op; Disposed clears it again.
    ''' </summary>
    Private Sub conf_ipmfF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '   ==========================================================================================
        Dim LocOrSrvName As String
        Dim HostIP2 As String
        Dim IsManyServers As Boolean
        '
        If conf_ipmfF_loaded Then
            GoTo L_exit
        End If
        conf_ipmfF_loaded = True
        '
        UnloadMode = UnloadModeEnum.ulLoading
        ' ------------------------------------------------------------------
        LoadFormSettings(Me)
        Call Set_SM_PrivateKey_X()
        ' This flag picks the RF or the listener path in cmdConfig_Click and the form title.
        IsRFIPConfig = IsRS232IPConfig
        DeviceTyp = device.DeviceTyp.Value ' 2D, 2E, 2F, 6D
        DeviceTyp2 = device.DeviceTyp2.Value ' 26, 62
        DeviceSNr = device.DeviceSNr.Value
        DeviceDesc = StringMaxChars(device.DeviceDesc, 50)
        ' Devices that pass IsElsTWDevice use RFNM type "26" and all others use "62", the same two
        ' codes that wsock_DataArrival derives from DeviceTyp.
        If IsElsTWDevice(DeviceTyp2, True) Then
            IsELSTW = True
            RFNM_TYP = "26"
            RFNM_DESC = "ELS ACM RF NetManager V7/V8"
        Else
            RFNM_TYP = "62"
            RFNM_DESC = "ENiQ ACM RF NetManager"
        End If
        RFNM_ShortDesc = "ACM-RFNM"
        IPDevice = New IPDeviceType
        IPDevice.Initialize()
        IPF = New IP_FCT
        wsock = New skwsock5.winsock
        LocOrSrvName = ""
        ' With fewer than two network cards, the second host IP is cleared and the socket's own
        ' LocalIP is used. Otherwise the second IP is pushed into the socket as its local IP.
        If NetworkCardCount(PC_NAME, LocOrSrvName, IsManyServers) < 2 Then
            xsock5.LocalHostIP2 = ""
        End If
        HostIP2 = xsock5.LocalHostIP2
        If HostIP2 = "" Then
            LocalHostIP = wsock.LocalIP
        Else
            LocalHostIP = HostIP2
            wsock.LocalIP = HostIP2
        End If
        ' ----
        If IsRFIPConfig Then
            LocOrSrvName = " >>> RF"
            Text = deviceF.Text & " - " & LG(494) & LocOrSrvName
        Else
            Text = deviceF.Text & " - IP: " & LocalHostIP
        End If
        BackColor = ColorTranslator.FromOle(&HF0FFFF)
        ' ------
        pic.BackColor = ColorTranslator.FromOle(&H80000005)
        pic.Image = deviceF.pic.Image
        ' ------
        UDP_DevicePort = Get_UDP_DevicePort("")
        ' From ProgFlag: 6 sets both DHCP_Enabled and AcmRFNM_Assigned, 5 sets only
        ' AcmRFNM_Assigned and 8 sets only DHCP_Enabled.
        DHCP_Enabled = (device.ProgFlag = 6) OrElse (device.ProgFlag = 8)
        DoubleIpAddrLineNr = 0
        ConfigErrorBefore = False
        AcmRFNM_Assigned = (device.ProgFlag = 5 OrElse device.ProgFlag = 6)
        ' The duplicate-IP check runs only for an RF NetManager device without DHCP, using the
        ' subnet mask from the device form.
        If AcmRFNM_Assigned AndAlso Not DHCP_Enabled Then
            Dim IPAddr As String, SubNetMask As String, MsgTxt As String
            Dim LineNr As Integer, IsPCi As Boolean
            Dim RetVal As String
            With device
                IPAddr = .IP_Adresse
                SubNetMask = deviceF.txtEdit(5).Text
            End With
            If CheckForDoubleIPxAddress(device.ProgFlag, IPAddr, SubNetMask, device.DeviceNr, LineNr, RetVal, IsPCi) Then
                ' Only a 74-character RetVal is handled. If the device already has a 10- or
                ' 74-character DallevexPara, only the line number is kept; otherwise the user is
                ' asked whether to adopt the other entry.
                If RetVal.Length = 74 Then
                    If device.DallevexPara.Length = 10 OrElse device.DallevexPara.Length = 74 Then
                        ' ok (via Listener)
                        Dim RFNM_LineNr As Integer = Get_LineNr(LineNr, IsPCi)
                        ' Stays 0 unless Get_LineNr returns a positive line.
                        If RFNM_LineNr > 0 Then
                            DoubleIpAddrLineNr = RFNM_LineNr
                        Else
                            ' ok
                        End If
                        '
                        If Not CheckMasterkartForRFNetManagerClientDevice(deviceF.txtEdit(5).Text, deviceF.txtMasterCard, deviceF.lblMasterCard) Then
                            ' If the master-card check fails, configuration stays disabled for
                            ' this session of the form.
                            cmdConfig.Enabled = False
                        End If
                    Else
                        ' When StrEqual finds the IP and the mask equal, only the IP is shown;
                        ' otherwise Format2 combines both.
                        If StrEqual(IPAddr, SubNetMask) Then
                            MsgTxt = LG(209) & ": " & IPAddr
                        Else
                            MsgTxt = LG(209) & ": " & Format2(IPAddr, SubNetMask)
                        End If
                        MsgTxt = using1S(LG(178), MsgTxt) & Space(10) & vbCrLf
                        MsgTxt = MsgTxt & "(" & Get_LeserName50(LineNr) & ")" & vbCrLf & vbCrLf
                        MsgTxt = MsgTxt & LG(1459)
                        ' No is the default button, and answering No disables configuration. Yes
                        ' takes the first 10 characters of RetVal as DallevexPara and applies the
                        ' full 74 characters through Set_IPDeviceValues.
                        If MsgBox1(MsgTxt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                            device.DallevexPara = Mid(RetVal, 1, 10)
                            Call Set_IPDeviceValues(RetVal)
                            If Not CheckMasterkartForRFNetManagerClientDevice(deviceF.txtEdit(5).Text, deviceF.txtMasterCard, deviceF.lblMasterCard) Then
                                cmdConfig.Enabled = False
                            Else
                                Call WriteIPDevice_TypSNr(True, "")
                                MsgTxt = LG(1460) & vbCrLf
                                MsgTxt = MsgTxt & LG(1461) & Space(10)
                                Call MsgBox1(MsgTxt, MsgBoxStyle.Information, "")
                            End If
                        Else
                            cmdConfig.Enabled = False
                        End If
                    End If
                End If
            End If
        End If
        ' ----
        SetInfoCaption()
        lblInfo.BackColor = ColorTranslator.FromOle(&H80000005)
        cmdChangeIP.Text = LG(1331) 'Neue IP setzen
        cmdChangeIP.Enabled = False
        ' The caption depends on whether DallevexPara already holds a value.
        If device.DallevexPara.Length > 0 Then
            cmdConfig.Text = LG(1304) & " ..." ' Setzen IP Param
        Else
            cmdConfig.Text = LG(1303) & " ..." ' IP Parameter setzen
        End If

        ' -------------------------------------------------------------
        ' 2017-09-21 RFNetMan Cards entfallen, stattdessen durch Mobiles Gerät ersetzt:
        cmdRFNM.Visible = False
        ' The button is hidden here; cmdConfig_Click may later set Enabled, but it stays
        ' invisible.
        cmdRFNM.Enabled = False
        ToolTip1.SetToolTip(cmdRFNM, RFNM_DESC)
        ' 2017-09-21 RFNetMan Cards entfallen, stattdessen durch Mobiles Gerät ersetzt.
        ' -------------------------------------------------------------
        '
        cmdEsc.Text = LG(379) 'Beenden
L_exit:
    End Sub

    ''' <summary>
    ''' The close is refused while UnloadMode is ulUser and the pointer is not the default, which is
    ''' the case while cmdConfig_Click runs. A refused close skips SaveFormSettings.
    ''' </summary>
    Private Sub conf_ipmfF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '   ==================
        If UnloadMode = UnloadModeEnum.ulUser AndAlso MousePointer <> MousePointerConstants.vbDefault Then
            ' 05.10.2018: __Cancel__
            e.Cancel = True
            GoTo L_exit
        Else
            ' continue:
        End If
        SaveFormSettings(Me)
L_exit:
    End Sub

    Private Sub conf_ipmfF_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Resets the guard so the next instance of the form runs its full Load.
        conf_ipmfF_loaded = False
    End Sub

    Private Sub wsock_Close() Handles wsock.Close
        '   -
        '   =
        AddList("UDP-Listener closed.", False)
        ' Short pause after logging the close.
        pause(200)
        '   ====================================================================================================
    End Sub

    ''' <summary>
    ''' Any runtime error goes to Err1, which logs the number and text and leaves through L_exit.
    ''' </summary>
    Private Sub wsock_DataArrival(bytesTotal As Integer) Handles wsock.DataArrival
        Dim cmdChar As Byte, PacketSCmd As Byte
        Dim IsKeyApplyPacket As Boolean
        Dim RTick_PacketCounter As Integer
        Dim _10CardDevBytes(15) As Byte, _11Reserve(15) As Byte
        Dim BytesS As String
        Dim strErr As String, DestTyp_SNr As String, SourceTyp_SNr As String
        Dim RTick_PublicKey_X As String
        Dim rxData As String
        Dim SessionKeyRTI As String
        '
        Dim RTI_SharedKey32 As String
        Dim DLL_Error_Nr As Integer, DLL_Err_Msg As String
        '
        rxData = ""
        SessionKeyRTI = StringS("0", 64)
        '
        On Error GoTo Err1
        wsock.GetData(rxData)
        ' bytesTotal is replaced by the length of the data actually read, and the length checks
        ' below use this value.
        bytesTotal = Len(rxData) ' = (BytesS Andere Datentyp gleichsetzen)
        BytesS = StringToHex2x(rxData, False)
        If DO_DEBUGMODE Then
            AddList("wsock_DataArrival - " & bytesTotal & " Bytes - " & Mid(BytesS, 1, 80) & "...", False)
        Else
            ' ok
        End If
        ' In BytesS, the first two 10-character fields are the destination and source type+serial,
        ' and characters 21-22 hold cmdChar.
        DestTyp_SNr = Mid(BytesS, 1, 10)
        SourceTyp_SNr = Mid(BytesS, 11, 10)
        ' --
        cmdChar = valHexStrI(Mid(BytesS, 21, 2))
        ' For wsock_cmd 97, the listed lengths are dropped. Length 191 continues only when
        ' characters 27-28 are "61". Length 227 continues only when characters 195-200 are
        ' "010101": a session key is then built from the 64 characters at 113 and the private key,
        ' and the packet counter is read from the 8 characters at 179. Any other length falls
        ' through.
        If wsock_cmd = 97 Then
            Select Case bytesTotal
                Case 47, 61, 75, 83, 89, 97, 103, 111, 117, 125, 131, 139, 145, 153, 159, 167, 173, 181, 187, 195, 201, 209, 223, 237
                    Exit Sub
                Case 191 ' ACMID-USB-A Config - direct über RS232 oder USB-Kabel mit angesteckter WiFi-Antenne:
                    If Mid(BytesS, 27, 2) = "61" Then ' xPacketData(3)
                        '   DataLen: 011B (283) -> der Device Resonse-Packet count
                        '   ALIVE  1D (Normal Mode)
                        If DO_DEBUGMODE Then
                            strErr = "Plain ALIVE received from: " & SourceTyp_SNr & " /  to Dest: " & DestTyp_SNr
                            AddList(strErr, False)
                        End If
                    Else
                        Exit Sub
                    End If
                Case 227 ' vordef f NACK
                    ' SRVC ACK 0x61:
                    If Mid(BytesS, 195, 6) = "010101" Then
                        RTick_PublicKey_X = Mid(BytesS, 113, 64)
                        SessionKeyRTI = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(RTick_PublicKey_X, SM_PrivateKey_X)
                        RTick_PacketCounter = valH8LoHi(Mid(BytesS, 179, 8))
                        IsKeyApplyPacket = True
                    Else
                        Exit Sub
                    End If
                Case Else
            End Select
        End If
        '
        Dim xDevType As String
        ' Maps 2D, 2E and 2F to "26" and 6D to "62"; other types use DeviceTyp2. Example: type 2E
        ' with serial S is accepted only from source "26" & S.
        Select Case DeviceTyp
            Case "2D", "2E", "2F"
                xDevType = "26"
            Case "6D"
                xDevType = "62"
            Case Else
                xDevType = DeviceTyp2
        End Select
        If SourceTyp_SNr <> xDevType & DeviceSNr Then
            If DO_DEBUGMODE Then
                strErr = wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & SourceTyp_SNr & " -> Ignored.!"
                AddList(strErr, False)
            Else
                ' ok
            End If
            Exit Sub
        Else
            ' ok
        End If
        ' -----------------------------------------------------------------
        If DO_DEBUGMODE Then
            strErr = wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & SourceTyp_SNr
            AddList(strErr, False)
        Else
            ' ok
        End If
        ' Accepted destinations are "01FFFFFFFF" or "01" plus ANLAGEN_NR padded by str0 to 8
        ' characters. Any other destination logs the foreign system number and sets DeviceFoundCnt
        ' = -3, which cmdConfig_Click checks.
        Select Case DestTyp_SNr
            Case "01" & "FFFFFFFF", "01" & str0(ANLAGEN_NR, 8) 'DestTyp_SNr (Absenderdaten)
                ' ok ?? neuer Konfig-Packet
            Case Else
                strErr = using2S("Alive from device: #.# has been received.", xDevType, DeviceSNr)
                AddList(strErr, False)
                strErr = using1S("But the device is currently assigned to a different System number: #.!", RemoveLeadingNulls(Mid(DestTyp_SNr, 3)))
                AddList(strErr, True)
                DeviceFoundCnt = -3
                Call xTimer1(0, 1)
                Exit Sub
        End Select
        '
        ' ======================================
        Dim RdrSNr As Integer
        Dim RdrTyp As Byte
        Dim CommandDataS As String
        '
        CommandDataS = ""
        ' Type and serial are parsed from their hex text for Unpack_PacketData.
        RdrTyp = valHexStrB(xDevType)
        RdrSNr = valHexStrI(DeviceSNr)
        '
        ' Crypt Key setzen:
        If wsock_cmd = 97 Then
            ' (nur) bei Key Apply auch der neue Shared Device Key:
            Call RFSTICK1.Set_CryptedService5e(xDevType, DeviceSNr, SessionKeyRTI, IsKeyApplyPacket, RTick_PacketCounter)
        Else
            ' ok (setzt nur CryptMode auf true)
        End If
        ' DLL_Mode is 1 only around the unpack and is set back to 0 right after it.
        DOMCOM1.domcom5e.DLL_Mode = 1
        DLL_Error_Nr = DOMCOM1.domcom5e.Unpack_PacketData(RdrTyp, RdrSNr, BytesS, PacketSCmd, 128, CommandDataS)
        DOMCOM1.domcom5e.DLL_Mode = 0
        If Not DLL_Error_Nr = 0 Then
            strErr = "Error: Unpack_PacketData"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & strErr, False)
            DeviceFoundCnt = -3
            Exit Sub
        Else
        End If
        bytesTotal = CommandDataS.Length \ 2
        '
        If PacketSCmd <> wsock_cmd Then
            ' -NACK.!
            If DO_DEBUGMODE Then
                AddList(using1S("wsock_DataArrival - 0x# Packet ignored.!", hex0(PacketSCmd, 2)), False)
            Else
                ' ok
            End If
            Exit Sub
        End If
        ' For commands other than 97, the unpacked data are left in wsock_xdata, the found count
        ' is raised and xTimer1 is triggered.
        If PacketSCmd <> 97 Then
            wsock_xdata = CommandDataS
            incrI(DeviceFoundCnt, 1)
            Call xTimer1(0, 1)
            Exit Sub
        End If
        ' -----
        bcData_XDEV = RFSTICK1.Build_BroadcastData(Mid(CommandDataS, 1, 122))
        With bcData_XDEV
            ._00_DEST_TYP_SNR = DestTyp_SNr
            ._01_SOURCE_TYP_SNR = SourceTyp_SNr
        End With
        ' -------------------------------------------------------------------
        RTI_SharedKey32 = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(bcData_XDEV._04_KEY_DEV_PUB, SM_PrivateKey_X)
        DOMCOM1.domcom5e.RTI_SharedKey32 = RTI_SharedKey32
        DOMCOM1.domcom5e.RTI_PacketCounter = bcData_XDEV._06_CNT_SM_DL
        rtiData_XDEV = RFSTICK1.Build_RTIData()
        If DO_DEBUGMODE Then
            AddList("wsock_DataArrival - cmd = 0x" & hex0(wsock_cmd, 2) & " - PacketCounter = " & bcData_XDEV._06_CNT_SM_DL, False)
        Else
            ' ok
        End If
        '
        Call incrI(DeviceFoundCnt, 1)
        IPDevice.IP_Addr = wsock.RemoteHostIP
        ' ProCPUSharedKey is filled only when empty, as the CPU id followed by the shared key; an
        ' existing value is kept.
        If device.ProCPUSharedKey.Length = 0 Then
            device.ProCPUSharedKey = bcData_XDEV._03_CPU_ID & RTI_SharedKey32
        Else
            '
        End If
        ' Triggered only after IP_Addr and the key fields are set.
        Call xTimer1(0, 1)
        '   ====================================================================================================
L_exit:
        Exit Sub
Err1:
        ' The error is logged through the same message text as wsock_xError, but without the error
        ' flag.
        DLL_Error_Nr = Err.Number
        DLL_Err_Msg = Err.Description
        AddList(using1I(LG(772), DLL_Error_Nr) & " - " & DLL_Err_Msg, False)
        Resume L_exit
    End Sub

    Private Sub wsock_xError(Number As Integer, Description As String, Source As String) Handles wsock.xError

        ' Logged as an error line, and SocketError is raised for the configuration steps to see.
        AddList(using1I(LG(772), Number) & " - " & Description, True)
        SocketError = True

    End Sub

End Class
