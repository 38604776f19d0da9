Imports ELS5.DOMCOM1
Imports ELS5.DEVICE1
Imports ELS5.DEVICE2
Imports ELS5.CONSTS
Imports ELS5.ELS_5
Imports ELS5.ELS5_FCT
Imports ELS5.IPF
Imports ELS5.MIFARE1
Imports ELS5.DATABASE

Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

#Region " ----- INMODULE SET CONFIG VIA RFM/RFNM ----- "

    ''' <summary>
    ''' Runs the whole IP setup for one device and returns True on success, or when NewInitRequired
    ''' is set so the caller can start again. DallevexPara is changed in place: a key may be appended
    ''' to it, and on a confirmed reinit it is cut back to its first 10 characters.
    ''' </summary>
    Private Function SetDevice_IPAddrViaRFOrIP(ByRef DallevexPara As String, ByRef IpAddrChanged As Boolean, ByRef MaskChanged As Boolean, ByRef GateChanged As Boolean, ByRef ConfigMsg As String, ByRef NewInitRequired As Boolean) As Boolean

        Dim s As String
        SetDevice_IPAddrViaRFOrIP = False
        ' With an empty parameter nothing can be addressed, so this shows a message and returns
        ' False.
        If DallevexPara = "" Then
            s = "Internal Error: IP-Devicetype and IP-Serialnumber not set.!"
            MsgBox1(s, MsgBoxStyle.Critical, "")
            Exit Function
        End If

        Set_IPDeviceValues(DallevexPara)

        Dim st As String
        Dim s2 As String
        Dim s1 As String
        Dim Retour As String = ""
        On Error GoTo ErrorHandler

        Dim uipa As String, uipport As String, pt As String, RoutePrefix As String
        ' The first 2 characters are the type and the next 8 are the serial number. Example:
        ' "2D12345678" gives "2D" and "12345678".
        Dim p2 As String = Mid(DallevexPara, 1, 2)
        Dim sn As String = Mid(DallevexPara, 3, 8)

        ' The UDP socket is only set up for direct IP access. RF and PSRV paths never use xsock5
        ' here.
        If Not IsRFIPConfig AndAlso Not ConfigViaPSRV Then
            CloseSock5(xsock5, True)               ' UDP-SOCKET FOR ALIVE-RECEIVING (3DES_CBC)
            ' Falls back to the stored device address when the IP settings hold no address.
            If IPDevice.IP_Addr = "" Then IPDevice.IP_Addr = device.IP_Adresse
            xsock5.Settings = IPDevice.IP_Addr
            xsock5.CommPort = UDP_DevicePort
            xsock5.xProtocol = skwsock5.xsock.ProtocolEnum.UDP
        End If


        '##### ACM-RFNM FOUND: GET NEW SHARED KEY VIA RF, TO CONFIG AND SEND ALIVE REQUEST TO THE IP-DEVICE #####
        '##### GET ACM-RFNM ALIVE DATA, TO GET THE SHARED KEY BY RF BEFORE CONFIG IP-DEVICE AND ALIVE REQUEST #####
        If AcmRFNM_Assigned AndAlso DallevexPara.Length = 10 Then

            ' ACM-RFNM AS RF-DEVICE: USE RF
            ' ACM-RFNM REDIRECTED:   USE RF
            If IsRFIPConfig Then
                pt = "RF:"
                RoutePrefix = ""
                uipa = ""
                uipport = ""
            Else
                pt = "UDP:"
                uipa = IPDevice.IP_Addr
                uipport = UDP_DevicePort
                RoutePrefix = LocalHostIP & " -> " & uipa & ":" & uipport & " - "
            End If

            s1 = using1S("(# Get <ACM-RFNM> alive data)", pt)
            s = RoutePrefix & s1
            AddList(s, False)

            Dim xwtOnline As Boolean = Not IsRFIPConfig
            ' 24 hex zeros make the 12-byte sequence number.
            Dim xseqNr As String = StringS("0", 24)               ' ONLINE-DEVICE: 12 BYTE SEQUENCE-NR

            If IsRFIPConfig Then If Not RF_Init_STKCom2() Then Exit Function       ' SET DATABSE-BASIC-PARA AND INIT SERIAL PORT (STKCom2)

            Dim xrate As Boolean
            If Not RFSTICK1.Get_AliveRequest(ANLAGEN_NR, p2, sn, RFNM_DESC, xwtOnline, xwtOnline, xseqNr, xrate) Then
                s = "ERROR " & s1
                AddList(s, False)
                Exit Function
            End If

            '##### ACM-RFNM IS RF, IP-DEVICE IS IP RFSTICK: SET CPUKEY FOR IP-DEVICE (+HEADER) & CONTINUE (DO NOT RETURN) #####
            If xrate Then                          ' SHARED KEY CHANGED: RETURN NEW SHARED KEY
                ' Appending the returned key lets the next block run in the same call, because
                ' that block only runs when the parameter then has 74 characters.
                Dim xkey As String = RFSTICK1.Get_SharedKey(xBroadcastData._04_KEY_DEV_PUB)
                DallevexPara = DallevexPara & xkey
            End If

        End If

        '##### ACM-RFNM FOUND: SEND ACM-CONFIG, GET ALIVE DATA FROM THE ACM-RFNM AND SET THE NEW IP-CONFIG #####
        '##### GET INFO ABOUT ACM-RFNM VIA REDIRECTED IP OR RF (IF REDIRECTED) AND SEND ALIVE REQUEST TO IP-DEVICE #####
        If AcmRFNM_Assigned AndAlso DallevexPara.Length = 74 Then

            If IsRFIPConfig Then                                                                ' ACM-RFNM AS IP: GET ALIVE-DATA VIA IP-NET
                If Not RF_Init_STKCom2() Then Exit Function
                If RF_OnlineChannel <> 0 Then xBroadcastData._11_RF_CHANNEL = RF_OnlineChannel
                pt = "RF:" : RoutePrefix = "" : uipa = "" : uipport = ""
                s1 = using1S("(# Get <ACM-RFNM> alive data)", pt)
                s = RoutePrefix & s1
                AddList(s, False)

                Dim xseqNr As String = StringS("0", 24)
                Dim xrate As Boolean
                If Not RFSTICK1.Get_AliveRequest(ANLAGEN_NR, p2, sn, RFNM_DESC, False, False, xseqNr, xrate) Then
                    s = "ERROR " & s1
                    AddList(s, True)
                    Exit Function
                End If

                ' SET FIXED SHARED KEY FOR IP-RFSTICK
                domcom5e.RTI_PublicKey32 = "ENiQ ACM RF NetManager"
                ' Everything after the 10-character type and serial is taken as the shared key.
                domcom5e.RTI_SharedKey32 = Mid(DallevexPara, 11)

                Dim xerr As Boolean
                If Not PRO_SetSharedKey(p2, sn, RFNM_DESC, xerr, False, True) Then Exit Function
            End If

            ' SET TYPE-SNR FOR THE IP-RFSTICK
            AcmRFNM_TypSNr = p2 & sn
            s = RFNM_DESC & " (ACM-RFNM) = " & p2 & "." & sn
            AddList(s, False)

            If Not IsRFIPConfig Then                                                            ' ACM-RFNM AS RF, REDIRECTED: GET SHARED-KEY TO CONNECT TO IP-RFSTICK
                domcom5e.RTI_PublicKey32 = "ENiQ ACM RF NetManager"
                domcom5e.RTI_SharedKey32 = Mid(DallevexPara, 11)                                  ' GET SHARED-KEY TO SET FIXED SHARED KEY AND CONNECT TO THE REMOTE IP-RFSTICK
            End If


            ' SEND GET #Version TO GET THE VERSION BEFORE THE LABELNR IS BUILD (@ IP-BY-RF-C)
            If IsRFIPConfig Then                                                                ' ACM-RFNM AS IP: GET ALIVE-DATA VIA IP-NET
                pt = "RF:" : RoutePrefix = "" : uipa = "" : uipport = ""
            Else                                                                                ' ACM-RFNM AS RF, REDIRECTED: GET ALIVE-DATA VIA IP-NET
                pt = "UDP:" : uipa = IPDevice.IP_Addr : uipport = UDP_DevicePort
                RoutePrefix = LocalHostIP & " -> " & uipa & ":" & uipport & " - "
            End If
            s1 = using1S("(# Get <ACM-RFNM> version data)", pt)
            s = RoutePrefix & s1
            AddList(s, False)
            s2 = "U*"
            ' Address 0 with no payload buffer is used for plain read requests such as U* and FA*.
            domcom5e.Set_DataAddr(0, -1)
            If Not Send_DomCom(uipa, uipport, p2, sn, RFNM_DESC, s2, -2, 2, False, Retour) Then
                s = "ERROR " & Format2(s1, Retour)
                AddList(s, False)
                GoTo EndIPSetAlive
            End If

            ' vers is built from the 2nd and 4th characters of the label. Example: a label whose
            ' 2nd and 4th characters are 2 and 6 gives 26, which selects the reply layout below.
            Dim ii3 = 0, i4 = 0, s3 = MIFARE1.Build_Version(Retour, ii3, i4)
            Dim vers = valI(Mid(s3, 2, 1) & Mid(s3, 4, 1), False)
            ' The version is reset to "0000" while the label is stored.
            IPDevice.Version.Value = "0000"
            IPDevice.LabelNr = s3
            s = ">>>> " & s3 & " / Revision: " & ii3
            AddList(s, False)
            AddList(StringS("-", 150), False)

            ' SET LABELNR AT DEVICETABLE
            Dim nrI3 As String = Build_LabelNrI()
            Dim devnr As String = DATABASE.WhereDeviceNr(device.DeviceNr)
            Dim notf As Boolean
            Dim exist_nrI3 As String = ELS5.ELS_5.Get_Field("domtronic.Devices", "DX_I3", devnr, notf, False)
            ' If the device row is not found, the function returns False before anything is
            ' written.
            If notf Then Exit Function
            ' DX_I3 is only written when the label number differs, so repeating the setup makes no
            ' database change.
            If nrI3 <> exist_nrI3 Then
                If Not UpdateX_DeviceFeldX(device.DeviceNr, "DX_I3", nrI3, True) Then Exit Function
                If exist_nrI3 <> "" Then
                    ' The stored number is shown as 8 hex digits. Digit 1 is the major version and
                    ' digit 2 the minor one, so a value starting 0x26 reads V2.6; digits 3-8 are
                    ' shown as three pairs.
                    Dim sHex As String = Hex0(valI(exist_nrI3, False), 8)                        ' OLD-VALUE
                    Dim sMaj As String = Mid(sHex, 1, 1) : Dim sMin As String = Mid(sHex, 2, 1) : Dim sOldLabel As String = using2S("V#.#", sMaj, sMin)      ' OLD/NEW LABELNR
                    sHex = Hex0(valI(nrI3, False), 8)                                            ' NEW-VALUE
                    sMaj = Mid(sHex, 1, 1) : sMin = Mid(sHex, 2, 1) : Dim sNewLabel As String = using2S("V#.#", sMaj, sMin)      ' OLD/NEW LABELNR
                    Dim sVers = "NetManager Version: " & sOldLabel & " -> " & sNewLabel
                    Dim sNotify As String = RFNM_DESC : sNotify = sNotify & vbCrLf & LG(290) & ": " & sn
                    sNotify = sNotify & vbCrLf & LG(207) & ": " & Mid(sHex, 1, 1) & "." & Mid(sHex, 2, 1) & " - "
                    sNotify = sNotify & Mid(sHex, 3, 2) & "." & Mid(sHex, 5, 2) & "." & Mid(sHex, 7, 2)
                    deviceF.lblEdit(39).Text = sNotify

                    s = LG(428) & " :" & vbCrLf & vbCrLf & sVers
                End If
            End If

            ' ##### SET DATE/TIME TO <ACM-RFNM> #####
            s1 = using1S("(# Set <ACM-RFNM> date/time)", pt)
            s = RoutePrefix & s1
            AddList(s, False)
            s2 = "C4*"
            ' Sends seconds since 1970 in UTC plus one, as 8 hex digits, written at data address
            ' 4.
            st = MIFARE1.hex0LoHi(MIFARE1.Set_DateTimeS_1970(Date.UtcNow) + 1, 8)
            domcom5e.Set_DataAddr(4, -1)
            domcom5e.Set_DataHexBuf(st)
            If Not Send_DomCom(uipa, uipport, p2, sn, RFNM_DESC, s2, -2, 2, False, Retour) Then
                s = "ERROR " & Format2(s1, Retour)
                AddList(s, False)
                GoTo EndIPSetAlive
            End If
            s = "Set <ACM-RFNM> date/time"
            s = s & " -> " & LG(9)
            AddList(s, False)
            AddList(StringS("-", 150), False)

            ' ##### GET ALIVE DEVICE-CONFIG FOR IP-DEVICE (2000ms ONLINE TIMEOUT: ALIVE DATA SENDED DIRECTLY TO SOCKET AND NOT BUFFERED!) #####
            s1 = using1S("(# Get <ACM-RFNM> alive config)", pt)
            s = RoutePrefix & s1
            AddList(s, False)
            s2 = "FA*"
            domcom5e.Set_DataAddr(0, -1)
            If Not Send_DomCom(uipa, uipport, p2, sn, RFNM_DESC, s2, -2, 2, False, Retour) Then
                s = "ERROR " & Format2(s1, Retour)
                AddList(s, True)
                GoTo EndIPSetAlive
            End If

            Dim aliveOK As Boolean
            Dim ixa As Integer = 0
            ' The reply layout depends on the version. From 26 on, the reply is 174 hex characters
            ' (87 bytes) and the buffer fields start at character 135. Up to 25, it is 164
            ' characters (82 bytes) and they start at character 125.
            If IsELSTW Then vers = MaxI(vers, 26)                                               ' IF <#> IS ELS/TW AND VERION<=25 FORCE VERSION 26 (OFFSET NEVER SET!)
            If vers >= 26 Then                                                                  ' VERSIONS = 26/27/28
                aliveOK = Retour.Length = 174 : ixa = 135
            Else                                                                                ' VERSIONS <= 25
                aliveOK = Retour.Length = 164 : ixa = 125
            End If
            ' A reply of any other length is skipped silently: nothing is changed and the flow
            ' goes on.
            If aliveOK Then

                ' The buffer length is 8 hex characters at ixa, and the offset is the next 8
                ' characters.
                Dim aLen = valH8LoHi(Mid(Retour, ixa, 8))                                       ' GET BUFFER LENGTH AT BLOCK_P1
                aLen = aLen \ 1024                                                              ' /1024: ITERATOR RESET IDX NEW BLOCK
                Dim ax2 = valH8LoHi(Mid(Retour, ixa + 8, 8))                                    ' GET OFFSET AT BLOCK_P1
                s = LG(1742) & " = " & aLen & " " & LG(225)
                ' On this path only the length is checked; the offset is kept as it is when the
                ' length is already 480.
                If aLen = 480 Then
                    s = s & " -> " & LG(9)
                    AddList(s, False)
                Else
                    ' SET SPECIAL ALIVE CONFIG
                    AddList(">>>>: " & s, False)
                    aLen = 480 * 1024                                                           ' *1024: 0x00078000
                    ' Only the two 8-character fields inside the received block are patched. The
                    ' rest of the reply is sent back unchanged with EA*.
                    Mid(Retour, ixa, 8) = MIFARE1.hex0LoHi(aLen, 8)                             ' NEW BUFFER LENGTH = 491520 = 0x00078000
                    ax2 = Random_AliveOffset(aLen)                                              ' NEW OFFSET

                    Mid(Retour, ixa + 8, 8) = MIFARE1.hex0LoHi(ax2, 8)                          ' MERGE

                    s1 = using1S("(# Set <ACM-RFNM> alive config)", pt)
                    s = RoutePrefix & s1
                    AddList(s, False)
                    s2 = "EA*"
                    ' \ binds tighter than And, so this is the byte count of the hex block: 174 \
                    ' 2 = 87, or 164 \ 2 = 82.
                    Dim ix As Byte = CByte(Retour.Length \ 2 And 255)   ' // = BACK TO BYTE
                    domcom5e.Set_DataAddr(ix, -1)
                    domcom5e.Set_DataHexBuf(Retour)
                    ' Retour is overwritten by this reply, so the patched block is no longer
                    ' available after the send.
                    If Not Send_DomCom(uipa, uipport, p2, sn, RFNM_DESC, s2, -2, 2, False, Retour) Then
                        s = "ERROR " & Format2(s1, Retour)
                        AddList(s, True)
                        GoTo EndIPSetAlive
                    End If
                    aLen = aLen \ 1024                                                          ' /1024: ITERATOR RESET IDX NEW BLOCK
                    s = LG(1742) & " = " & aLen & " " & LG(225)
                    s = s & " -> " & LG(9)
                    AddList(s, False)
                End If

            End If

            s = StringS("-", 150)
            AddList(s, False)


            ' SET CARD FEATURES & MIXED MODE FOR IP-DEVICES ELS/ELA (DEVICE & CARD-TABLEVIEW UPDATE!)
            If Not SetDevice_SpecialCard_01(p2, sn, RFNM_ShortDesc, ConfigMsg) Then GoTo EndIPSetAlive
            If Not SetDevice_SpecialCard_08(p2, sn, RFNM_ShortDesc, ConfigMsg) Then GoTo EndIPSetAlive


            ' SET FIXED CPUKEY FOR THE IP-DEVICE (DEVICE-TABLEVIEW UPDATE!)
            ' UPDATE DOMTRONIC-READER AND LABELNR DIRECTLY AFTER SET NEW CPUKEY (IF DEPENDS DEVICES ARE PRESENT!)
            ' ---------------------------------------------------------------------------------------------------
            ' FIRST: SET NEW CPUID AND SHARED KEY WITHOUT CHECK SYNC-DOMTRONIC-READER OR LABEL-NR
            ' ---------------------------------------------------------------------------------------------------
            If Not SetDevice_ConfigIPParaAndSetSync(DallevexPara, ConfigMsg, NewInitRequired) Then GoTo EndIPSetAlive
            ' Returns before any further step so that the caller runs the whole setup again with
            ' the new init.
            If NewInitRequired Then Return True


            ' BUILD NEW CONNECTION PARAMETERS FOR ACM-RFNM (BY RF CHIP ON IP-DEVICE!)
            ' -----------------------------------------------------------------------
            rtiData_RFNM = RFSTICK1.Build_RTIData()

        End If

        If Not AcmRFNM_Assigned Then
            ' Without a network manager, keys and sync are set here instead of inside the
            ' 74-character block above.
            If Not SetDevice_ConfigIPParaAndSetSync(DallevexPara, ConfigMsg, NewInitRequired) Then GoTo EndIPSetAlive
            If NewInitRequired Then Return True
        End If

        ' ##### SEND DEVICE SPECIFIC ALIVE BROADCAST (FIRST ALIVE AFTER RESET, DIRECT SEND TO IP IF IT FAILS!) #####
        ' ---------------------------------------------------------------------------------------------------------

        Dim rfIpErr As Boolean = True           ' SET PRESET AS NEW ALIVE HAS BEEN SENDED ALREADY
        Dim xrateDev As Boolean
        If IsRFIPConfig Then pt = "RF:" : uipa = "" : uipport = "" : RoutePrefix = "" Else pt = "UDP:" : uipa = IPDevice.IP_Addr : uipport = UDP_DevicePort : RoutePrefix = LocalHostIP & " -> " & uipa & ":" & uipport & " - "
        s1 = using2S("(# Get <#> version data)", pt, DeviceDesc)
        s = RoutePrefix & s1
        AddList(s, False)
        s2 = "U*"
        domcom5e.Set_DataAddr(0, -1)
        ' Only for a redirected network manager reached over UDP. The device alive request is then
        ' sent from a socket bound to the device port.
        If AcmRFNM_Assigned AndAlso DallevexPara.Length = 74 AndAlso Not IsRFIPConfig Then
            If Not ConfigViaPSRV Then
                CloseSock5(xsock5, True)                        ' FORCE CLOSE UDP SOCKET
                xsock5.LocalBindPort = UDP_DevicePort           ' SET SENDER PORT
            End If
            domcom5e.Set_DataAddr(0, -1)
            If Not RFSTICK1.Get_AliveRequest(ANLAGEN_NR, DeviceTyp2, DeviceSNr, DeviceDesc, True, True, "", xrateDev) Then
                s = "ERROR ALIVE-REQUEST " & s1
                AddList(s, True)
                rfIpErr = False
                GoTo EndIPSetAlive
            End If

            ' When the shared key did not change, the destination is reset to the broadcast
            ' address "01.FFFFFFFF" and the default service is set again.
            If Not xrateDev AndAlso xBroadcastData._00_DEST_TYP_SNR <> "01.FFFFFFFF" Then
                xBroadcastData._00_DEST_TYP_SNR = "01.FFFFFFFF"
                RFSTICK1.Set_DefaultService5e(DeviceTyp2, DeviceSNr)
            End If

        End If

        ' GET VERSION & BUILD LABELNR
        ' ---------------------------
        If Not Send_DomCom(uipa, uipport, DeviceTyp, DeviceSNr, DeviceDesc, s2, -2, 2, False, Retour) Then
            s = "ERROR " & Format2(s1, Retour)
            AddList(s, True)
        Else
            ' Alive data is copied only once. A later copy happens only after a forced re-read.
            If bcData_XDEV._03_CPU_ID Is Nothing Then bcData_XDEV = RFSTICK1.Copy_BroadcastData(xBroadcastData)         ' SAVE ALIVE DATA & SERIAL-NR

            Dim ii3 = 0, i4 = 0, s3 = MIFARE1.Build_Version(Retour, ii3, i4)
            Dim vers1 As Integer = valI(Mid(s3, 2, 1) & Mid(s3, 4, 1), False)
            s = ">>>> " & s3 & " / Revision: " & ii3
            AddList(s, False)
            AddList(StringS("-", 150), False)

            ' IF BROADCAST K2: CHECK AND UPDATE CPUID AND SHARED KEY ------------------------------------------------
            st = bcData_XDEV._03_CPU_ID & domcom5e.RTI_SharedKey32
            ' The CPU ID and the shared key together must be 88 characters. Any other length only
            ' beeps and continues without writing the key.
            If st.Length = 88 Then
                If device.ProCPUSharedKey <> st Then
                    If Not Write_CPUidAndSharedKey(bcData_XDEV._03_CPU_ID, domcom5e.RTI_SharedKey32, False) Then GoTo EndIPSetAlive
                    ' The stored value is the same concatenation, so the next run compares equal
                    ' and skips the write.
                    device.ProCPUSharedKey = st : CPUidAndSharedKey_Changed = True        ' NEW SHARED KEY IS WRITTEN TO DATABASE!
                    If DO_DEBUGMODE AndAlso DeviceTyp <> "2D" AndAlso DeviceTyp <> "6D" Then
                        s = "'Public key' device has been changed.!"
                        AddList(s, False)
                        ConfigMsg = AddByVbCrLf(ConfigMsg, s)
                    End If
                End If
            Else
                Beep()
            End If


            ' SET CARD FEATURES & MIXED MODE FOR IP-DEVICES ELS/ELA (DEVICE & CARD-TABLEVIEW UPDATE!)
            If AcmRFNM_Assigned Then
                If Not SetDevice_SpecialCard_01(DeviceTyp, DeviceSNr, DeviceDesc, ConfigMsg) Then GoTo EndIPSetAlive
                If Not SetDevice_SpecialCard_08(DeviceTyp, DeviceSNr, DeviceDesc, ConfigMsg) Then GoTo EndIPSetAlive
                If Not SetDevice_OnlineAliveTime(DeviceTyp, DeviceSNr, DeviceDesc, ConfigMsg) Then GoTo EndIPSetAlive
                Dim initX_RF As Boolean
                If Not SetDevice_DeviceConfig(DeviceTyp, DeviceSNr, DeviceDesc, initX_RF, ConfigMsg) Then GoTo EndIPSetAlive
                ' A config change requires fresh alive data; otherwise the later steps would use
                ' the old shared key and sync.
                If initX_RF Then                            ' FORCE GET ALIVE DATA AGAIN: NEW SHARED KEY & SYNC FOR RFNM!
                    If Not RFSTICK1.Handle_DeviceBroadcast2(DeviceTyp2, DeviceSNr, "", False) Then GoTo EndIPSetAlive
                    bcData_XDEV = RFSTICK1.Copy_BroadcastData(xBroadcastData)     ' SAVE ALIVE DATA & SERIAL-NR
                End If
            End If


            ' SET SYNC FOR DRIVERLESS DEVICES (RFNM + DOMREADER)
            If AcmRFNM_Assigned Then
                If Not SetDevice_ConfigSyncDataDevice(DallevexPara, ConfigMsg, NewInitRequired) Then GoTo EndIPSetAlive
            End If

            If Not AcmRFNM_Assigned Then

                '##### INIT NEW ALIVE-TIME (ALIVE-INIT-CONFIG) WITH DEVICE (2000ms ONLINE TIMEOUT: ALIVE DATA SENDED DIRECTLY TO SOCKET AND NOT BUFFERED!) #####
                s1 = using2S("(# Get <#> alive config)", pt, DeviceDesc)
                s = RoutePrefix & s1
                AddList(s, False)
                s2 = "FA*"
                domcom5e.Set_DataAddr(0, -1)
                If Not Send_DomCom(uipa, uipport, p2, sn, DeviceDesc, s2, -2, 2, False, Retour) Then
                    s = "ERROR " & Format2(s1, Retour)
                    AddList(s, True)
                    GoTo EndIPSetAlive
                End If

                Dim aliveOK As Boolean
                Dim ixa As Integer = 0
                If IsELSTW Then vers1 = MaxI(vers1, 26)                                               ' IF <#> IS ELS/TW AND VERION<=25 FORCE VERSION 26 (OFFSET NEVER SET!)
                If vers1 >= 26 Then                                                                  ' VERSIONS = 26/27/28
                    aliveOK = Retour.Length = 174 : ixa = 135
                Else                                                                                ' VERSIONS <= 25
                    aliveOK = Retour.Length = 164 : ixa = 125
                End If
                If aliveOK Then

                    Dim aLen = valH8LoHi(Mid(Retour, ixa, 8))                                       ' GET BUFFER LENGTH AT BLOCK_P1
                    aLen = aLen \ 1024                                                              ' /1024: ITERATOR RESET IDX NEW BLOCK
                    Dim ax2 = valH8LoHi(Mid(Retour, ixa + 8, 8))                                    ' GET OFFSET AT BLOCK_P1
                    s = LG(1742) & " = " & aLen & " " & LG(225)
                    ' On this path the config is rewritten when the length is not 480, or when the
                    ' offset is 0 or 21588.
                    If aLen = 480 AndAlso ax2 > 0 AndAlso ax2 <> 21588 Then
                        s = s & " -> " & LG(9)
                        AddList(s, False)
                    Else
                        ' SET SPECIAL ALIVE CONFIG
                        AddList(">>>>: " & s, False)
                        aLen = 480 * 1024                                                           ' *1024: 0x00078000
                        Mid(Retour, ixa, 8) = MIFARE1.hex0LoHi(aLen, 8)                             ' NEW BUFFER LENGTH = 491520 = 0x00078000
                        ax2 = Random_AliveOffset(aLen)                                              ' NEW OFFSET

                        Mid(Retour, ixa + 8, 8) = MIFARE1.hex0LoHi(ax2, 8)                          ' MERGE

                        s1 = using2S("(# Set <#> alive config)", pt, DeviceDesc)
                        s = RoutePrefix & s1
                        AddList(s, False)
                        s2 = "EA*"
                        Dim ix As Byte = CByte(Retour.Length \ 2 And 255)   ' // = BACK TO BYTE
                        domcom5e.Set_DataAddr(ix, -1)
                        domcom5e.Set_DataHexBuf(Retour)
                        If Not Send_DomCom(uipa, uipport, p2, sn, DeviceDesc, s2, -2, 2, False, Retour) Then
                            s = "ERROR " & Format2(s1, Retour)
                            AddList(s, True)
                            GoTo EndIPSetAlive
                        End If
                        aLen = aLen \ 1024                                                          ' /1024: ITERATOR RESET IDX NEW BLOCK
                        s = LG(1742) & " = " & aLen & " " & LG(225)
                        s = s & " -> " & LG(9)
                        AddList(s, False)
                    End If

                End If

                s = StringS("-", 150)
                AddList(s, False)

                ' SET CARD FEATURES & MIXED MODE FOR IP-DEVICES ELS/ELA
                If Not SetDevice_SpecialCard_01(p2, sn, DeviceDesc, ConfigMsg) Then GoTo EndIPSetAlive
                ' The second card setting is only sent to types 2D and 6D.
                If (p2 = "2D" OrElse p2 = "6D") AndAlso Not SetDevice_SpecialCard_08(p2, sn, DeviceDesc, ConfigMsg) Then GoTo EndIPSetAlive

            End If


            ' Single-line If with an Else on the continued line. The label only changes the log
            ' text.
            If AcmRFNM_Assigned AndAlso DallevexPara.Length = 74 Then s1 = using1S("(# Get <ACM-RFNM> online config)", pt) _
            Else s1 = using2S("(# Get <#> online config)", pt, DeviceDesc)
            s = RoutePrefix & s1
            AddList(s, False)
            Dim Tx1 = New TReq : Tx1.Initialize()
            s2 = "J6*"                                                                                              ' 1.ONLINE CONFIG
            st = Build_Online_AA_Config(Tx1)
            ' Byte count of the built config; the same \ and And order as above.
            Dim ix3 As Byte = CByte(Len(st) \ 2 And 255)                                                                ' // = BACK TO BYTE
            domcom5e.Set_DataAddr(ix3, -1)
            domcom5e.Set_DataHexBuf(st)
            If AcmRFNM_Assigned Then
                ' Restores the routing built from the network manager before sending, so the J6*
                ' request is routed through it.
                RFSTICK1.Set_RTIData(rtiData_RFNM) : RoutingAlreadySet = True
                If IsRFIPConfig AndAlso RF_OnlineChannel <> 0 Then xBroadcastData._11_RF_CHANNEL = RF_OnlineChannel   ' GET/SET NEW RF-CHANNEL FROM/FOR RF_STICK
            End If
            ' A failed read falls through to EndIPSetAlive, so no IP change is written.
            If Not Send_DomCom(uipa, uipport, p2, sn, DeviceDesc, s2, -2, 2, False, Retour) Then
                s = "ERROR " & Format2(s1, Retour)
                AddList(s, True)
            Else
                Dim i5 = Retour.Length
                Tx1.SetData(Retour)                             ' .. LOAD CONFIG TO EDIT .........
                Dim ip As String = IPF.LongToIP(Tx1.T02_Config.C03_Dev_IP)
                Dim sm As String = IPF.LongToIP(Tx1.T02_Config.C04_Dev_SNM)
                Dim gw As String = IPF.LongToIP(Tx1.T02_Config.C05_Dev_Gateway)
                Dim rj6 As Boolean
                ' In DHCP mode, values go from the device to the database record. In static mode
                ' they go from the record to the device.
                If DHCP_Enabled Then
                    ' This exact address, mask and no-gateway triple is rejected with a message,
                    ' and nothing is stored.
                    If ip = "192.168.47.11" AndAlso sm = "255.255.255.0" AndAlso gw = IP_NONE Then
                        s = "ERROR " & s1
                        AddList(s, True)
                        s = LG(1579) & vbCrLf
                        s = s & "(" & ip & ", " & sm & ", " & gw & ")" & vbCrLf & vbCrLf
                        s = s & using1S(LG(1580), AddChr34(DeviceDesc))
                        MsgBox1(s, MsgBoxStyle.Exclamation, "")
                        GoTo EndIPSetAlive
                    End If
                    ' IpAddrChanged and the other flags only mark changes to the stored record
                    ' here. The device itself is only written below when DHCP was off.
                    IPDevice.IP_Addr = ip : IPDevice.IP_Mask = sm : IPDevice.IP_Gate = gw
                    If device.IP_Adresse <> IPDevice.IP_Addr Then s = LG(209) & ": " & device.IP_Adresse & " -> " & IPDevice.IP_Addr _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : device.IP_Adresse = IPDevice.IP_Addr _
                    : IpAddrChanged = True

                    If device.IP_SubnetMask <> IPDevice.IP_Mask Then s = LG(1301) & ": " & device.IP_SubnetMask & " -> " & IPDevice.IP_Mask _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : device.IP_SubnetMask = IPDevice.IP_Mask _
                    : MaskChanged = True

                    If device.IP_Gateway <> IPDevice.IP_Gate Then s = LG(1302) & ": " & device.IP_Gateway & " -> " & IPDevice.IP_Gate _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : device.IP_Gateway = IPDevice.IP_Gate _
                    : GateChanged = True

                    ' 14 in C01_Disable stands for DHCP enabled. Any other value triggers a write
                    ' that turns DHCP on.
                    If Tx1.T02_Config.C01_Disable <> 14 Then rj6 = True : s = "DHCP-Enabled: 0 -> 1" : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s)
                    ' If DHCP was already on, nothing is sent to the device.
                    If Not rj6 Then GoTo EndIPOnlineConfig

                    ' T01_Update = 5 marks the IP config as changed, so the device takes over the
                    ' new values.
                    Tx1.T01_Update = 5                                                      ' IP CONFIG CHANGED
                    Tx1.T02_Config.C01_Disable = 14                                         ' DHCP = 1 (ENABLED)
                    s1 = using1S("(# Set device online config)", pt)
                    s = RoutePrefix & s1
                    AddList(s, False)
                    s2 = "J6*"
                    st = Build_Online_AA_Config(Tx1)
                    Dim ix4 As Byte = CByte(Len(st) \ 2 And 255)                                                                ' // = BACK TO BYTE
                    domcom5e.Set_DataAddr(ix4, -1)
                    domcom5e.Set_DataHexBuf(st)
                    If Not Send_DomCom(uipa, uipport, p2, sn, DeviceDesc, s2, -2, 2, False, Retour) Then
                        s = "ERROR " & s1
                        If Retour <> "" Then s = s & " - " & Retour
                        AddList(s, False) : GoTo EndIPSetAlive
                    End If

                Else    '##### NOW CHANGE IP TO EXPECTED NEW IP WHEN OLD IP IS DIFFERENT! #####
                    ' The expected values come from the database record and replace what the
                    ' device reported.
                    IPDevice.IP_Addr = device.IP_Adresse : IPDevice.IP_Mask = device.IP_SubnetMask : IPDevice.IP_Gate = device.IP_Gateway

                    If ip <> device.IP_Adresse Then rj6 = True _
                    : s = LG(209) & ": " & ip & " -> " & device.IP_Adresse _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : IpAddrChanged = True

                    If sm <> device.IP_SubnetMask Then rj6 = True _
                    : s = LG(1301) & ": " & sm & " -> " & device.IP_SubnetMask _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : MaskChanged = True

                    If gw <> device.IP_Gateway Then rj6 = True _
                    : s = LG(1302) & ": " & gw & " -> " & device.IP_Gateway _
                    : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s) : GateChanged = True

                    ' IP_M_TXT stands for DHCP disabled. A device still in DHCP mode is rewritten
                    ' even when the address, mask and gateway match.
                    If Tx1.T02_Config.C01_Disable <> IP_M_TXT Then rj6 = True : s = "DHCP-Enabled: 1 -> 0" : AddList(s, False) : ConfigMsg = AddByVbCrLf(ConfigMsg, s)
                    If rj6 Then
                        Tx1.T01_Update = 5                                                      ' IP CONFIG CHANGED
                        Tx1.T02_Config.C01_Disable = IP_M_TXT                                   ' DHCP = 0 (DISABLED)
                        ' The address fields are only overwritten in this branch, so an unchanged
                        ' config is never sent.
                        Tx1.T02_Config.C03_Dev_IP = IPF.IpToLong(device.IP_Adresse)
                        Tx1.T02_Config.C04_Dev_SNM = IPF.IpToLong(device.IP_SubnetMask)
                        Tx1.T02_Config.C05_Dev_Gateway = IPF.IpToLong(device.IP_Gateway)
                        s1 = using1S("(# Set device online config)", pt)
                        s = RoutePrefix & s1
                        AddList(s, False)
                        s2 = "J6*"
                        st = Build_Online_AA_Config(Tx1)
                        Dim ix4 As Byte = CByte(Len(st) \ 2 And 255)                                                                ' // = BACK TO BYTE
                        domcom5e.Set_DataAddr(ix4, -1)
                        domcom5e.Set_DataHexBuf(st)
                        If Not Send_DomCom(uipa, uipport, p2, sn, DeviceDesc, s2, -2, 2, False, Retour) Then
                            s = "ERROR " & s1
                            If Retour <> "" Then s = s & " - " & Retour
                            AddList(s, False) : GoTo EndIPSetAlive
                        End If
                    End If
                End If

' Reached directly when DHCP was already enabled and nothing had to be sent.
EndIPOnlineConfig:
                s = ">>>>: " & device.IP_Adresse & ", " & device.IP_SubnetMask & ", " & device.IP_Gateway : AddList(s, False)
                ' The "no change" line is only logged when no value differed and nothing was
                ' written.
                If Not (IpAddrChanged Or MaskChanged Or GateChanged Or rj6) _
                Then s = LG(209) & ", " & LG(1301) & ", " & LG(1302) & " -> " & LG(9) _
                : AddList(s, False)
                s = StringS("-", 150)
                AddList(s, False)
                ' True is only returned once the online config was read and any needed write
                ' succeeded.
                Return True
            End If

        End If
' Every failure with a network manager assigned ends here. Yes sets NewInitRequired, drops any
' appended key by cutting the parameter to 10 characters, and returns True; No returns False.
EndIPSetAlive:  If AcmRFNM_Assigned AndAlso rfIpErr Then
            Dim tNot = RenameIfRFOrITTNM(DeviceTyp2, LG(1322))
            If MsgBox1(tNot, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes _
            Then Exit Function
            NewInitRequired = True : DallevexPara = Mid(DallevexPara, 1, 10) : Return True
        End If
        ' Without a network manager, every failure returns False with no prompt.
        Exit Function

        '#######################################################################################################
ErrorHandler:   Display_ErrMsg(Err(), Me.Name, "SetDevice_IPAddrViaRFOrIP", "", False) : Resume EndIPSetAlive
    End Function

#End Region

End Class
