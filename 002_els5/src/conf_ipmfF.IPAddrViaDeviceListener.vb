' Finds a networked device, links it to this installation and configures it. Check_UDPListenerLog
' looks for a recent alive record of the device in UDPListener.log. It validates and unpacks that
' record into the shared bcData_XDEV and rtiData_XDEV. SetDevice_IPAddrViaDeviceListener uses that
' result or, failing it, listens live for a single alive answer. It then optionally queries an
' ACM-RFNM net manager, reads the version and writes routing, CPU id, shared key and type/serial.
' State is shared through IPDevice, device, ConfigViaPSRV, xsock5 and the RTI data selected with
' Set_RTIData. RF_Init_STKCom2 prepares the stkcom2 object used as domcom5e's RF object.
Imports STKCom2

Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when every check on the logged alive record passes. On success it also
    ''' fills IPDevice, bcData_XDEV, rtiData_XDEV, the crypted service and possibly
    ''' device.ProCPUSharedKey. The ByRef line number and port are written before validation, so the
    ''' caller must ignore them on False.
    ''' </summary>
    Private Function Check_UDPListenerLog(ByRef PsrvLineNr As String, ByRef PsrvPort As String) As Boolean
        Dim UdpListenerLog As String
        Dim Typ2, DevKey, SourceAddr, IpAddr, DateTimeDb, DestAddress As String
        Dim EncryptedStr As String
        Dim EncyptedData_b As Boolean
        Dim AliveData, AliveTyp, AliveSNr, DevPubK, ShredK As String
        Dim DevTime As Date
        Dim DallevexDest, CFZProto As String
        Dim DestTyp As Byte
        Dim DestSNr As Integer
        Dim IDNr As Integer
        Dim DallevexCmd As Byte

        ' The path is built by plain concatenation, so AppDir must already end with a separator.
        UdpListenerLog = AppDir & "UDPListener.log"

        If FileExists(UdpListenerLog, False) = False Then
            Return False
        End If

        ' Some device types are logged under another type code. For example, DeviceTyp2 "2E" with
        ' DeviceSNr "12345678" is looked up under the key "2612345678".
        Select Case DeviceTyp2
            Case "2D", "2E", "2F"
                Typ2 = "26"
            Case "6D"
                Typ2 = "62"
            Case Else
                Typ2 = DeviceTyp2
        End Select
        DevKey = Typ2 & DeviceSNr

        ' Two-level lookup: the device key's section gives the IP address, and that IP address is
        ' itself a section holding SourceAddress.
        IpAddr = SearchIniString(UdpListenerLog, DevKey, "IPAddress", "")
        If IpAddr = "" Then
            Return False
        End If

        SourceAddr = SearchIniString(UdpListenerLog, IpAddr, "SourceAddress", "")
        ' A 10-character source is split as 2 type characters plus 8 serial characters; any other
        ' length leaves IPDevice's type and serial as they were.
        If SourceAddr.Length = 10 Then
            IPDevice.Typ.Value = Mid(SourceAddr, 1, 2)
            IPDevice.SerienNr.Value = Mid(SourceAddr, 3, 8)
        End If

        PsrvLineNr = SearchIniString(UdpListenerLog, DevKey, "LineNr", "")
        PsrvPort = SearchIniString(UdpListenerLog, DevKey, "IPPort", "")

        DateTimeDb = SearchIniString(UdpListenerLog, DevKey, "DateTime", "")
        DestAddress = SearchIniString(UdpListenerLog, DevKey, "DestAddress", "")
        EncryptedStr = SearchIniString(UdpListenerLog, DevKey, "Encrypted", "")
        AliveData = SearchIniString(UdpListenerLog, DevKey, "AliveData", "")

        ' The first two 10-character fields of the hex alive string are copied into the broadcast
        ' header at the end of this function.
        AliveTyp = Mid(AliveData, 1, 10)
        AliveSNr = Mid(AliveData, 11, 10)

        DevPubK = StringS("0", 64)
        ShredK = StringS("0", 64)

        ' Any value other than "0", including a missing entry (""), is treated as encrypted.
        EncyptedData_b = EncryptedStr <> "0"

        ' Each mode has a fixed record length and marker: 454 characters with "010101" at position
        ' 195 when encrypted, 382 characters with "61" at position 27 otherwise. Only the
        ' encrypted branch derives a key and an IDNr.
        If EncyptedData_b Then
            If AliveData.Length <> 454 Then
                Return False
            End If

            If Mid(AliveData, 195, 6) <> "010101" Then
                Return False
            End If

            ' Characters 113–176 hold the device public key; combining it with SM_PrivateKey_X
            ' yields the shared key used for unpacking and RTI data.
            DevPubK = Mid(AliveData, 113, 64)
            ShredK = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(DevPubK, SM_PrivateKey_X)

            ' The 8 characters at 179 are converted by valH8LoHi into IDNr, which becomes the last
            ' argument of Set_CryptedService5e.
            IDNr = MIFARE1.valH8LoHi(Mid(AliveData, 179, 8))
        Else
            If AliveData.Length <> 382 Then
                Return False
            End If

            If Mid(AliveData, 27, 2) <> "61" Then
                Return False
            End If
        End If

        DevTime = DateTimeDBToDate(DateTimeDb)

        ' Rejects records logged more than 240 minutes ago. For example, a record logged at 10:00
        ' gives 241 at 14:01 and fails.
        If DateDiff(DateInterval.Minute, DevTime, Now, FirstDayOfWeek.Monday, FirstWeekOfYear.Jan1) > 240 Then
            Return False
        End If

        DallevexDest = "01" & str0(ANLAGEN_NR, 8)

        ' The destination must match the mode: "01FFFFFFFF" is accepted only for unencrypted
        ' records, and the address built from ANLAGEN_NR only for encrypted ones. Any other
        ' destination fails.
        Select Case DestAddress
            Case "01FFFFFFFF"
                If EncyptedData_b Then
                    Return False
                End If
            Case DallevexDest
                If Not EncyptedData_b Then
                    Return False
                End If
            Case Else
                Return False
        End Select

        ' The crypted service for this device is registered before Unpack_PacketData runs. The
        ' unencrypted case passes False and 0 instead of IDNr.
        If EncyptedData_b Then
            Set_CryptedService5e(Typ2, DeviceSNr, ShredK, True, IDNr)
        Else
            Set_CryptedService5e(Typ2, DeviceSNr, ShredK, False, 0)
        End If
        DestTyp = valHexStrB(Typ2)
        DestSNr = valHexStrI(DeviceSNr)

        CFZProto = ""
        ' DLL_Mode is 1 only for the duration of the unpack call and is reset to 0 straight after.
        domcom5e.DLL_Mode = 1
        ' The unpacked command arrives in DallevexCmd and the payload in CFZProto. A non-zero
        ' return code or a command other than 97 rejects the record.
        Dim DllReturnCode As Integer = domcom5e.Unpack_PacketData(DestTyp, DestSNr, AliveData, DallevexCmd, 128, CFZProto)
        domcom5e.DLL_Mode = 0
        If DllReturnCode <> 0 Then
            Return False
        End If

        If DallevexCmd <> 97 Then
            Return False
        End If

        ' Only the first 122 payload characters are parsed. The RTI shared key and packet counter
        ' are set before Build_RTIData so rtiData_XDEV carries them.
        bcData_XDEV = Build_BroadcastData(Mid(CFZProto, 1, 122))
        With bcData_XDEV
            ._00_DEST_TYP_SNR = AliveTyp
            ._01_SOURCE_TYP_SNR = AliveSNr

            domcom5e.RTI_SharedKey32 = ShredK
            domcom5e.RTI_PacketCounter = ._06_CNT_SM_DL
            rtiData_XDEV = Build_RTIData()
        End With

        IPDevice.IP_Addr = IpAddr

        ' The value is stored only if empty, as CPU id followed by shared key. It is later used
        ' only if it is exactly 24 + 64 characters long.
        If device.ProCPUSharedKey.Length = 0 Then
            device.ProCPUSharedKey = bcData_XDEV._03_CPU_ID & ShredK
        End If

        ' The log location is listed only in debug mode.
        If DO_DEBUGMODE Then
            AddList(StringS("-", 150), False)
            AddList("Device found in " & AddChr34(UdpListenerLog), False)
            AddList("IP-Address=" & IpAddr & " / Port=" & PsrvPort, False)
            AddList(StringS("-", 150), False)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True only on reaching the end of the success path; every failure jumps to ExitSub
    ''' with the result still False. DallevexPara is input to Set_IPDeviceValues and is replaced on
    ''' success. IpAddrChanged is only ever set to True, and ConfigMsg is passed through to
    ''' Write_RoutingInfo.
    ''' </summary>
    Private Function SetDevice_IPAddrViaDeviceListener(ByRef DallevexPara As String, _
                                                       ByRef IpAddrChanged As Boolean, _
                                                       ByRef ConfigMsg As String) As Boolean

        ' These constants are passed to every Send_DomCom call below.
        Const CFZ_NETADDR As Boolean = False
        Const ALIVE_TIME_DEFAULT As Byte = 2

        Dim DefaultSrvc As String = ""
        Dim HstRoutNoXdev As Integer
        Dim HstRoutNoRFNM As Integer
        Dim FoundRoutingInRFNM As Boolean
        Dim FoundRoutingInXDEV As Boolean
        Dim RFNM_AliveCurrConfigured As Boolean

        Dim LogTxt As String
        Dim SearchTyp As String
        Dim SearchSNr As String
        Dim SearchDesc As String

        Dim PsrvPort As String = ""
        Dim PsrvLinNr As String = ""

        ' This runs before the error handler is installed, so an error here reaches the caller
        ' instead of Display_Error.
        Set_IPDeviceValues(DallevexPara)

        On Error GoTo Display_Error

        Dim PsrvLinNr_i As Integer
        Dim PsrvPort_i As Integer

        Dim IniFn As Boolean
        Dim UdpListenerLog_b As Boolean

        ' The log file is tried first; only if it gives no valid record does the code listen live.
        UdpListenerLog_b = Check_UDPListenerLog(PsrvLinNr, PsrvPort)

        If UdpListenerLog_b Then
            PsrvLinNr_i = valI(PsrvLinNr, False)
            PsrvPort_i = valI(PsrvPort, False)

            ' The packet-server route is used only for ports 9601–9616, with an RFNM assigned and
            ' a serial known. For example, port 9605 qualifies, while 9600 leaves the device
            ' addressed directly.
            Select Case PsrvPort_i
                Case 9601 To 9616
                    If AcmRFNM_Assigned Then
                        If Trim(IPDevice.SerienNr.Value) <> "" Then
                            CloseSock5(xsock5, True)
                            xsock5.xProtocol = skwsock5.xsock.ProtocolEnum.UDP

                            Dim pIp As String = Get_LinePSrvIP2(MaxI(PsrvLinNr_i, 1), IniFn)
                            If pIp = "" Then
                                Dim LocalIP As String = xsock5.LocalHostIP2
                                If LocalIP = "" Then
                                    pIp = wsock.LocalIP
                                Else
                                    pIp = LocalIP
                                End If
                            End If
                            xsock5.PSrvIPAddr = pIp
                            ' When Get_LinePSrvIP2 sets IniFn, setup stops before the port, the
                            ' UDP-via-server flag and ConfigViaPSRV are set.
                            If IniFn Then
                                GoTo ExitSub
                            End If
                            xsock5.PSrvIPPort = PsrvPort_i
                            xsock5.SendUdpViaPSrv = True
                            xsock5.LocalBindPort = Get_UDP_ELSPort()
                            ' With ConfigViaPSRV True, the RFNM request is addressed to IPDevice's
                            ' type/serial and ExitSub leaves xsock5 open.
                            ConfigViaPSRV = True
                        End If
                    End If
            End Select

        Else
            ' Live path: a failed listen start ends the function with False.
            If wsock_Listen(Not IsELSTW) = False Then
                GoTo ExitSub
            End If

            ' The counter and buffer are cleared so only answers during this wait count, and the
            ' A2* command is prepared for the listener.
            DeviceFoundCnt = 0
            wsock_xdata = ""
            wsock_cmd = GenCmdFromCmd2("A2*", "")

            xTimer1(65000, 1)
            AddList(wsock.LocalIP & " <- " & wsock.LocalPort & " - (Listen for device alive >>> RFOnlineCard)", False)

            ' Shift is cleared first so an earlier key press cannot end the wait. The loop pumps
            ' events until xTimer1 reports that the period started above is over, or until Shift
            ' is pressed.
            ShiftPressed = False

            Do Until xTimer1(0, 2)
                DoEvents(True)
                If ShiftPressed Then Exit Do
            Loop

            ' The listener is closed before the count is evaluated.
            wsock.xClose()

            ' Exactly one answering device is required. Zero, negative counts and several devices
            ' all go to DeviceNotFound, where -3 gets its own message.
            If DeviceFoundCnt <= 0 Then
                GoTo DeviceNotFound
            End If

            If DeviceFoundCnt <> 1 Then
                GoTo DeviceNotFound
            End If
        End If

        domcom5e.Get_SourceDevice()
        ' Read from whatever bcData_XDEV holds now; on the log path that is the record unpacked by
        ' Check_UDPListenerLog.
        Dim AliveCurrConfigured As Boolean = bcData_XDEV._10_NONCE = 1

        ' The net manager is first asked under the serial FFFFFFFF. If its reported routing number
        ' is not 1, it is asked again under its own reported serial, and that second answer must
        ' then report 1.
        If AcmRFNM_Assigned Then
            Set_DefaultService5e(RFNM_TYP, "FFFFFFFF")
            LogTxt = "(UDP: Get <ACM-RFNM> alive data)"

            AddList(wsock.LocalIP & " -> " & IPDevice.IP_Addr & ":" & UDP_DevicePort & " - (" & LogTxt & ")", False)

            Dim DevicCmd As String = "B2*"
            ' The request payload is "01", RFNM_TYP, "FFFFFFFF" and 24 zeros, written at data
            ' address 18.
            Dim DevicData As String = "01" & RFNM_TYP & "FFFFFFFF" & StringS("0", 24)
            Dim RFNM_TypSNr As String = ""

            domcom5e.Set_DataAddr(18, -1)
            domcom5e.Set_DataHexBuf(DevicData)
            RoutingAlreadySet = True

            Dim SendOk_b As Boolean

            ' Via the packet server, the request goes to IPDevice's type/serial; otherwise it goes
            ' to RFNM_TYP with the serial FFFFFFFF.
            If ConfigViaPSRV Then
                SendOk_b = Send_DomCom(IPDevice.IP_Addr, _
                                       UDP_DevicePort, _
                                       IPDevice.Typ.Value, IPDevice.SerienNr.Value, _
                                       RFNM_DESC, _
                                       DevicCmd, -2, ALIVE_TIME_DEFAULT, CFZ_NETADDR, _
                                       RFNM_TypSNr)
            Else
                SendOk_b = Send_DomCom(IPDevice.IP_Addr, _
                                       UDP_DevicePort, _
                                       RFNM_TYP, "FFFFFFFF", _
                                       RFNM_DESC, _
                                       DevicCmd, -2, ALIVE_TIME_DEFAULT, CFZ_NETADDR, _
                                       RFNM_TypSNr)
            End If

            If SendOk_b = False Then
                LogTxt = "ERROR " & Format2(LogTxt, RFNM_TypSNr)
                AddList(LogTxt, False)
                GoTo ExitSub
            End If

            ' The answer is parsed. AcmRFNM_TypSNr takes the reported 2-character type plus
            ' 8-character serial that is split further below.
            bcData_RFNM = Build_BroadcastData(RFNM_TypSNr)

            With bcData_RFNM
                ._00_DEST_TYP_SNR = Replace(domcom5e.Get_SourceDevice(), ".", "")
                ._01_SOURCE_TYP_SNR = RFNM_TYP & "FFFFFFFF"
                AcmRFNM_TypSNr = ._02_DEVICE_TYP_SNR
            End With

            Dim SM_PublicKey_X As String = bcData_RFNM._04_KEY_DEV_PUB
            Dim ProtRoutingNo As Integer = bcData_RFNM._05_ROUTING_NO
            Dim SM_PacketCntDL_X As Integer = bcData_RFNM._06_CNT_SM_DL

            RFNM_AliveCurrConfigured = bcData_RFNM._10_NONCE = 1

            If ProtRoutingNo <> 1 Then
                ' The source device is set from ANLAGEN_NR before the second request is sent to
                ' the serial the manager reported.
                domcom5e.Set_SourceDevice(1, valHexStrI(str0(ANLAGEN_NR, 8)))

                If Send_DomCom(IPDevice.IP_Addr, _
                               UDP_DevicePort, _
                               RFNM_TYP, Mid(AcmRFNM_TypSNr, 3, 8), _
                               RFNM_DESC, _
                               DevicCmd, -2, ALIVE_TIME_DEFAULT, CFZ_NETADDR, _
                               RFNM_TypSNr) = False Then
                    LogTxt = "ERROR " & Format2(LogTxt, RFNM_TypSNr)
                    AddList(LogTxt, False)
                    GoTo ExitSub
                End If

                bcData_RFNM = Build_BroadcastData(RFNM_TypSNr)

                With bcData_RFNM
                    ._00_DEST_TYP_SNR = Replace(domcom5e.Get_SourceDevice(), ".", "")
                    ._01_SOURCE_TYP_SNR = ._02_DEVICE_TYP_SNR
                    AcmRFNM_TypSNr = ._02_DEVICE_TYP_SNR
                End With

                SM_PublicKey_X = bcData_RFNM._04_KEY_DEV_PUB
                ProtRoutingNo = bcData_RFNM._05_ROUTING_NO
                SM_PacketCntDL_X = bcData_RFNM._06_CNT_SM_DL

                RFNM_AliveCurrConfigured = bcData_RFNM._10_NONCE = 1

                If ProtRoutingNo <> 1 Then
                    LogTxt = "Alive data (RTNo=" & ProtRoutingNo & ") is not valid.!"
                    MsgBox1(LogTxt, MsgBoxStyle.Exclamation, "")
                    GoTo ExitSub
                End If

                ' Only a configured manager (_10_NONCE = 1) gets a new shared key and crypted
                ' service, registered with its downlink packet counter.
                If RFNM_AliveCurrConfigured Then
                    Dim newSharedKey As String = domcom5e.Create_SharedFromPublicAndPrivateKey(SM_PublicKey_X, SM_PrivateKey_X)
                    Set_CryptedService5e(Mid(AcmRFNM_TypSNr, 1, 2), Mid(AcmRFNM_TypSNr, 3, 8), _
                                         newSharedKey, True, SM_PacketCntDL_X)
                End If
            End If

            ' From here on, IPDevice names the net manager; without an RFNM it names the target
            ' device itself.
            IPDevice.Typ.Value = Mid(AcmRFNM_TypSNr, 1, 2)
            IPDevice.SerienNr.Value = Mid(AcmRFNM_TypSNr, 3, 8)
            IPDevice.Description = RFNM_DESC
            LogTxt = ">>>> " & RFNM_DESC & " = " & IPDevice.Typ.Value & "." & IPDevice.SerienNr.Value

            AddList(LogTxt, False)
            AddList(StringS("-", 150), False)
        Else
            IPDevice.Typ.Value = DeviceTyp
            IPDevice.SerienNr.Value = DeviceSNr
            IPDevice.Description = DeviceDesc
        End If

        ' The new address is adopted only with DHCP enabled; otherwise a mismatch is left as is
        ' and IpAddrChanged is not touched.
        If device.IP_Adresse <> IPDevice.IP_Addr Then
            If DHCP_Enabled Then
                device.IP_Adresse = IPDevice.IP_Addr
                IPHostname = IPDevice.IP_Addr
                IpAddrChanged = True
            End If
        End If

        If AcmRFNM_Assigned Then
            LogTxt = "(UDP: Get <ACM-RFNM> version data)"
        Else
            LogTxt = using1S("(UDP: Get <#> version data)", DeviceDesc)
        End If

        AddList(wsock.LocalIP & " -> " & IPDevice.IP_Addr & ":" & UDP_DevicePort & " - (" & LogTxt & ")", False)
        RoutingAlreadySet = True

        Dim RecvData2 As String = ""
        Dim VersionCmd As String = "U*"

        ' The U* version request uses data address 0 and goes to whichever device IPDevice now
        ' names.
        domcom5e.Set_DataAddr(0, -1)
        If Send_DomCom(IPDevice.IP_Addr, _
                       UDP_DevicePort, _
                       IPDevice.Typ.Value, IPDevice.SerienNr.Value, _
                       IPDevice.Description, _
                       VersionCmd, -2, ALIVE_TIME_DEFAULT, CFZ_NETADDR, _
                       RecvData2) = False Then
            LogTxt = "ERROR " & Format2(LogTxt, RecvData2)
            AddList(LogTxt, False)
            GoTo ExitSub
        End If

        Dim Rev As Integer
        Dim Rev2 As Integer
        Dim Version As String

        Version = Build_Version(RecvData2, Rev, Rev2)
        LogTxt = ">>>> " & Version & " / Revision: " & Rev
        AddList(LogTxt, False)
        AddList(StringS("-", 150), False)

        ' Without an RFNM, routing 254 is written only if the alive data was not yet configured.
        If AcmRFNM_Assigned = False Then
            If AliveCurrConfigured = False Then
                If Write_RoutingInfo(254, False, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If
            End If

            ' Only a stored value of exactly 88 characters is used, split as a 24-character CPU id
            ' and the remaining 64-character shared key.
            If device.ProCPUSharedKey.Length = (24 + 64) Then
                Dim CPUID1 As String = Mid(device.ProCPUSharedKey, 1, 24)
                Dim SM_SharedKey_X As String = Mid(device.ProCPUSharedKey, 25)
                If Write_CPUidAndSharedKey(CPUID1, SM_SharedKey_X, False) = False Then
                    GoTo ExitSub
                End If
                CPUidAndSharedKey_Changed = True
            End If

            If WriteIPDevice_TypSNr(False, "") = False Then
                GoTo ExitSub
            End If

            ' Returned as type plus serial only.
            DallevexPara = IPDevice.Typ.Value & IPDevice.SerienNr.Value
        Else
            ' With an RFNM, the manager's routing is ensured first and rtiData_RFNM is built. The
            ' device's RTI data is then selected to register the device, write its CPU id and key
            ' and ensure its routing. Finally the manager's RTI data is selected again.
            If RFNM_AliveCurrConfigured = False Then
                If Write_RoutingInfo(254, False, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If
                domcom5e.RTI_PublicKey32 = "ENiQ ACM RF NetManager"
            End If

            SearchTyp = IPDevice.Typ.Value
            SearchSNr = IPDevice.SerienNr.Value
            SearchDesc = IPDevice.Description
            DefaultSrvc = ""
            If Search_DeviceRoutingInfo(SearchTyp, SearchSNr, SearchDesc, _
                                        3, HstRoutNoRFNM, FoundRoutingInRFNM, DefaultSrvc) = False Then
                GoTo ExitSub
            End If

            ' After a missing entry is written, the flag is set so later steps treat the manager's
            ' routing as present.
            If FoundRoutingInRFNM = False Then
                If Write_RoutingInfo(255, False, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If
                FoundRoutingInRFNM = True
            End If
            rtiData_RFNM = Build_RTIData()

            ' When talking directly, the socket is rebound to the device port before the
            ' device-side writes.
            If ConfigViaPSRV = False Then
                CloseSock5(xsock5, True)
                xsock5.LocalBindPort = UDP_DevicePort
            End If

            ' This selects the device's RTI data as the context for the following writes until
            ' rtiData_RFNM is selected again.
            Set_RTIData(rtiData_XDEV)

            Dim XDEV_MustBeRegisterById3 As Boolean = False
            Dim TempData As String

            ' If the alive data was not yet configured, the device is queried for its version,
            ' written with routing 254 and rebuilt. The flag records that the manager's routing
            ' must be re-written afterwards.
            If AliveCurrConfigured = False Then
                ' Zielgerät registrieren bzw. ID3 definieren
                Set_DefaultService5e(DeviceTyp2, DeviceSNr)
                LogTxt = using1S("(UDP: Get <#> version data)", DeviceDesc)
                AddList(wsock.LocalIP & " -> " & IPDevice.IP_Addr & ":" & UDP_DevicePort & " - (" & LogTxt & ")", False)
                VersionCmd = "U*"
                TempData = ""
                domcom5e.Set_DataAddr(0, -1)
                If Send_DomCom(IPDevice.IP_Addr, _
                               UDP_DevicePort, _
                               DeviceTyp, DeviceSNr, _
                               DeviceDesc, _
                               VersionCmd, -2, ALIVE_TIME_DEFAULT, CFZ_NETADDR, _
                               TempData) = False Then
                    LogTxt = "ERROR " & Format2(LogTxt, TempData)
                    AddList(LogTxt, False)
                    GoTo ExitSub
                End If

                Version = Build_Version(TempData, Rev, Rev2)
                LogTxt = ">>>> " & Version & " / Revision: " & Rev
                AddList(LogTxt, False)
                AddList(StringS("-", 150), False)

                If Write_RoutingInfo(254, True, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If

                rtiData_XDEV = Build_RTIData()
                XDEV_MustBeRegisterById3 = True
            End If

            ' The CPU id comes from the unpacked broadcast and the key from the current device RTI
            ' data.
            If Write_CPUidAndSharedKey(bcData_XDEV._03_CPU_ID, rtiData_XDEV.SharedKey, False) = False Then
                GoTo ExitSub
            End If
            CPUidAndSharedKey_Changed = True

            SearchTyp = DeviceTyp
            SearchSNr = DeviceSNr
            SearchDesc = DeviceDesc
            DefaultSrvc = ""
            If Search_DeviceRoutingInfo(SearchTyp, SearchSNr, SearchDesc, _
                                        4, HstRoutNoXdev, FoundRoutingInXDEV, DefaultSrvc) = False Then
                GoTo ExitSub
            End If

            If FoundRoutingInXDEV = False Then
                If Write_RoutingInfo(255, True, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If
            End If
            ' Rebuilt after the routing writes so rtiData_XDEV reflects them.
            rtiData_XDEV = Build_RTIData()

            Set_RTIData(rtiData_RFNM)

            If FoundRoutingInRFNM = False Then
                If Write_RoutingInfo(255, False, 1, ConfigMsg) = False Then
                    GoTo ExitSub
                End If
            Else
                ' A newly registered device requires the manager's existing routing entry, at
                ' HstRoutNoRFNM, to be written again.
                If XDEV_MustBeRegisterById3 Then
                    If Write_RoutingInfo(HstRoutNoRFNM, False, 1, ConfigMsg) = False Then
                        GoTo ExitSub
                    End If
                End If
            End If

            If WriteIPDevice_TypSNr(False, rtiData_RFNM.SharedKey) = False Then
                GoTo ExitSub
            End If
            ' Returned as type plus serial plus the manager's shared key.
            DallevexPara = IPDevice.Typ.Value & IPDevice.SerienNr.Value & rtiData_RFNM.SharedKey
        End If

        SetDevice_IPAddrViaDeviceListener = True
        GoTo ExitSub

' Reached only from the live path. The message depends on the RFNM assignment and the -3 count.
DeviceNotFound:

        If AcmRFNM_Assigned Then
            LogTxt = using2S(LG(1310), DeviceTyp2, DeviceSNr)
            LogTxt = DEVICE2.RenameIfRFOrITTNM(DeviceTyp2, LogTxt)
        Else
            If DeviceFoundCnt = -3 Then
                LogTxt = LG(1262)
            Else
                LogTxt = using2S(LG(1578), DeviceTyp2, DeviceSNr)
            End If
        End If

        AddList(LogTxt, False)
        AddList(StringS("-", 150), False)

' Every path ends here. Via the packet server the socket is kept; otherwise xsock5 is closed and
' its bind port reset to 0.
ExitSub:
        If ConfigViaPSRV Then Exit Function
        CloseSock5(xsock5, True)
        xsock5.LocalBindPort = 0
        Exit Function

' Any runtime error after setup is shown, then Resume ExitSub still runs the socket cleanup and
' returns False.
Display_Error:

        Display_ErrMsg(Err, Me.Name, "SetDevice_IPAddrViaDeviceListener", "", False)
        Resume ExitSub

    End Function

    ''' <summary>
    ''' dalradex is cleaned up and released before stkcom2 is used. stkcom2 is created once and
    ''' handed to domcom5e. The port is opened only while PortName is empty, and the function
    ''' returns False with a message when no stick is found.
    ''' </summary>
    Private Function RF_Init_STKCom2() As Boolean

        If dalradex Is Nothing = False Then
            dalradex.CleanUp()
            dalradex = Nothing
        End If

        If stkcom2 Is Nothing Then
            stkcom2 = New STKCom2Dll
            domcom5e.RF_Object = stkcom2
        End If

        If stkcom2.PortName = "" Then
            Dim PortCommNr As String = ""
            ' PortCommNr receives the port that was found and is used only in the debug line; on
            ' failure the message LG(1609) is shown.
            If stkcom2.FindPortNameAndOpen(PortCommNr) = False Then
                MsgBox1(LG(1609), MsgBoxStyle.Exclamation, "")
                Return False
            Else
                DisplayDebug2(using1S("USB RF-Stick found on #.!", PortCommNr), Drawing.Color.Blue, True)
            End If
        End If

        Return True

    End Function

End Class
