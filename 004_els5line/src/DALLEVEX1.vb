' Keeps the Dallevex units and the Udp56 and Udp78 devices in xDevice in step with this program.
' It does this through alive requests, routing updates, active or inactive switching, parameter
' and AES key reconciliation, and by launching els5psrv.exe. SendDallevexAliveCmd_All is the
' periodic driver: it first runs CheckIPDeviceAlive_All on the Udp56 and Udp78 devices, then polls
' Udp2 devices with A_ through worker threads or one by one, and acts on each status byte by
' calling SetDallevexStatus, CheckDallevexPara or the inline key renewal. Dallevex commands go
' through Send_DomCom on a copy of the table entry whose type and serial are replaced by
' DallevexTyp and DallevexSNr, with the payload first staged through domcom.Set_EpromAddr and
' Set_EpromHexBuf. SetMFDeviceSync rewrites the server address held at a fixed offset of a
' device's routing block through domcom5e. The module-level counters gate every pass.
Option Explicit On

Module DALLEVEX1
    Const ModuleName As String = "DALLEVEX1"

    ''' <summary>
    ''' Device counts per kind, only read in this module. A zero total makes CheckIPDeviceAlive_All,
    ''' SendDallevexAliveCmd_All and Start_ELS5PSRV return early.
    ''' </summary>
    Public Udp2DeviceCnt As Integer
    Public Udp3DeviceCnt As Integer

    ''' <summary>
    ''' When Udp2DeviceCnt equals Udp4DeviceCnt, SendDallevexAliveCmd_All applies the C1 wording to
    ''' its start and end messages before the C0 wording.
    ''' </summary>
    Public Udp4DeviceCnt As Integer
    Public Udp56DeviceCnt As Integer

    Public Udp78DeviceCnt As Integer


    ''' <summary>
    ''' Rewrites the fixed search text in txt according to a Dallevex type code, so that log lines
    ''' carry the wording for that type. It is called on lg(260) texts here and on the alive start
    ''' and end messages.
    ''' </summary>
    Public Function RenameToRFOrITTNM(ByVal DallevexTyp2 As String, _
        ByVal txt As String) As String

        ' InStr with CompareMethod.Text matches regardless of case. When the search text is
        ' absent, txt comes back unchanged whatever the type code.
        If InStr(1, txt, "DOM NetManager", CompareMethod.Text) = 0 Then
            RenameToRFOrITTNM = txt
        ElseIf DallevexTyp2 = "26" Then
            ' Replace starts at position 1 with count -1, so every occurrence is replaced, again
            ' ignoring case. Example: type "26" turns each occurrence into the ACM RF wording.
            RenameToRFOrITTNM = Replace(txt, "DOM NetManager", "ELS ACM RF NetManager", 1, -1, CompareMethod.Text)
        ElseIf DallevexTyp2 = "C0" Then
            RenameToRFOrITTNM = Replace(txt, "DOM NetManager", "ELS NetManager", 1, -1, CompareMethod.Text)
        ElseIf DallevexTyp2 = "C1" Then
            RenameToRFOrITTNM = Replace(txt, "DOM NetManager", "ELS RF NetManager", 1, -1, CompareMethod.Text)
        ElseIf DallevexTyp2 = "CF" Then
            RenameToRFOrITTNM = Replace(txt, "DOM NetManager", "DOM ITT NetManager", 1, -1, CompareMethod.Text)
        Else
            RenameToRFOrITTNM = txt
        End If
    End Function

    ''' <summary>
    ''' Reads a device's routing block (GetRouting, L2*). When the server IP and port stored in it
    ''' differ from xsock5's, it writes the block back (SetRouting, K2*). Returns True when the
    ''' stored address already matched or the write succeeded. Every send failure leaves the
    ''' function's default value of False.
    ''' </summary>
    Public Function SetMFDeviceSync(ByVal dIdx As Integer) As Boolean
        Dim DeviceX As DeviceType
        Dim cmd2, HDATA2, hhh As String
        Dim s1 As String
        Dim s2 As String
        Dim rc As String
        Dim ip1 As String
        Dim port1 As String
        Dim ipp1 As String
        Dim ipp2 As String
        Dim IpX As IP_FCT
        Dim udp5d_por As Integer
        Dim lu4 As Integer
        Dim pNrBuf9 As Byte
        Dim b2 As Boolean

        b2 = False
        DeviceX = xDevice(dIdx)

        ' Udp56 devices are addressed directly through domcom5e.Send_Command. Udp78 devices, in
        ' the last branch, go through Send_DomCom. Every other kind returns False at once.
        If DeviceX.IsUdp56Device Then
            ' The shared key index is set to this device before its serial and key buffers are
            ' read on the next lines.
            domcom5e.ACM_RFNM_SharedKeyIndex = DeviceX.Index

            Dim devTyp2 As String = "26"
            Dim devSNr As String = domcom5e.ACM_RFNM_SNrBuf8
            Dim devKey As String = domcom5e.ACM_RFNM_SharedKeyBuf64

            ' These five device types are addressed as type 62. Every other type keeps 26.
            Select Case DeviceX.DeviceTyp2.Value
                Case "50", "53", "58", "5C", "71"
                    devTyp2 = "62"

            End Select

            ' The hex type and serial strings become the numeric address for Send_Command, for
            ' example "62" becomes byte &H62.
            Dim dtb As Byte = valHexStrB(devTyp2)
            Dim dsl As Integer = valHexStrI(devSNr)
            Dim cb1 As Byte = &H6CS
            Dim cmd1 As String = "L2*"

            ' The L2* payload is a single data byte, "01", which matches the count of 1 given to
            ' Set_DataAddr.
            s2 = hex0(1, 2)

            domcom5e.Set_DataAddr(1, -1)
            domcom5e.Set_DataHexBuf(s2)

            ' In debug mode the command text is built and the stopwatch started, so that the
            ' result line below can show the return code, the reply data and the elapsed
            ' milliseconds.
            If DebugOn Then
                Dim cs As String = ""
                GenCmdFromCmd2(cmd1, cs)
                s1 = "Send_Command( " & devTyp2 & ", " & devSNr & ", " & cs & " )"
                Stoppuhr(1)
            Else
                s1 = ""
            End If

            rc = ""
            lu4 = domcom5e.Send_Command(dtb, dsl, cb1, cmd1, 1000, b2, True, False, False, rc)
            If DebugOn Then
                s1 = s1 & vbTab & " - rc: " & lu4
                If rc <> "" Then s1 = s1 & vbTab & "data: " & rc
                s1 = s1 & vbTab & " - " & Stoppuhr(2) & " mSek."
                onlineF.AddToText(s1, 5, True, False)
            End If

            ' A nonzero return is an error. -5 is reported as a timeout when no data came back.
            ' Any reply data that did arrive is appended to the message.
            If lu4 <> 0 Then
                If rc = "" Then
                    If lu4 = -5 Then
                        s1 = "Timeout on GetRouting-Command.!"
                    Else
                        s1 = using1I("GetRouting-Command returned error code: #", lu4)
                    End If

                Else
                    s1 = using1I("GetRouting-Command returned error code: #", lu4) & vbTab & rc
                End If

                onlineF.AddToText(s1, 13, False, False)

            Else
                ' Hex characters 93 to 104 of the reply are data bytes 46 to 51, counting from
                ' zero. The first eight characters hold the IPv4 address and the last four the
                ' port.
                hhh = Mid$(rc, 93, 12)
                IpX = New IP_FCT

                ' The stored address and port are converted only for the log line written after a
                ' successful rewrite.
                udp5d_por = valHexStrI(Mid$(hhh, 1, 8))
                ip1 = IpX.LongToIP(udp5d_por)
                port1 = valHexStrI(Mid$(hhh, 9, 4))

                ipp1 = xsock5.PSrvIPAddr
                ipp2 = xsock5.PSrvIPPort

                ' The expected value uses the same layout: the socket server IP as eight hex
                ' characters, then the port as four, so port 19000 contributes 4A38.
                s2 = IpX.IpToString4Hex(ipp1) & hex0(valI(ipp2), 4)

                ' A match means routing already points here, so the result is True with nothing
                ' sent.
                If hhh = s2 Then
                    SetMFDeviceSync = True
                Else
                    cb1 = &H6BS
                    cmd1 = "K2*"

                    ' The Mid$ statement overwrites the twelve characters in place and keeps the
                    ' rest of the read block. The changed block, prefixed with 01, becomes the K2*
                    ' payload.
                    Mid$(rc, 93, 12) = s2
                    s2 = hex0(1, 2) & rc

                    ' The byte count is half the hex length, kept within a byte. Example: a
                    ' 120-character reply gives 122 characters with the prefix, so 61 bytes.
                    pNrBuf9 = Len(s2) \ 2 And 255

                    domcom5e.Set_DataAddr(pNrBuf9, -1)
                    domcom5e.Set_DataHexBuf(s2)

                    If DebugOn Then
                        Dim cs As String = ""
                        GenCmdFromCmd2(cmd1, cs)
                        s1 = "Send_Command( " & devTyp2 & ", " & devSNr & ", " & cs & " )"
                        Stoppuhr(1)
                    End If

                    lu4 = domcom5e.Send_Command(dtb, dsl, cb1, cmd1, 1000, b2, True, False, False, rc)
                    If DebugOn Then
                        s1 = s1 & vbTab & " - rc: " & lu4
                        If rc <> "" Then s1 = s1 & vbTab & "data: " & rc
                        s1 = s1 & vbTab & " - " & Stoppuhr(2) & " mSek."
                        onlineF.AddToText(s1, 5, True, False)
                    End If
                    ' K2* failures are reported the same way as the L2* failures above, naming
                    ' SetRouting.
                    If lu4 <> 0 Then
                        If rc = "" Then
                            If lu4 = -5 Then
                                s1 = "Timeout on SetRouting-Command.!"
                            Else
                                s1 = using1I("SetRouting-Command returned error code: #", lu4)
                            End If

                        Else
                            s1 = using1I("SetRouting-Command returned error code: #", lu4) & vbTab & rc
                        End If

                        onlineF.AddToText(s1, 13, False, False)

                    Else
                        ' The success line shows the old address and port from the device, then
                        ' the new ones from the socket.
                        s1 = DeviceX.DeviceDesc & " - " & lg(252) & ":" & lg(253) & ": " & ip1 & ":" & port1 & " -> " & ipp1 & ":" & ipp2
                        onlineF.AddToText(s1, 9, False, False)
                        SetMFDeviceSync = True
                    End If
                End If
            End If

        ElseIf Not DeviceX.IsUdp78Device Then
            SetMFDeviceSync = False

        Else
            rc = ""
            cmd2 = "L2*"
            HDATA2 = hex0(1, 2)
            domcom5e.Set_DataAddr(1, -1)
            domcom5e.Set_DataHexBuf(HDATA2)
            ' The payload is staged before Send_DomCom, as for domcom5e. On failure, OnlineStatus
            ' is set to 1 on the table entry itself, not on the copy DeviceX.
            If Not Send_DomCom(DeviceX, cmd2, -2, 2, rc, True) Then
                DEVICE1.xDevice(dIdx).OnlineStatus = 1

            Else
                ' From here on the Udp78 path repeats the offset 93 comparison and rewrite of the
                ' Udp56 path, using Send_DomCom with K2* instead of Send_Command.
                hhh = Mid$(rc, 93, 12)
                IpX = New IP_FCT

                udp5d_por = valHexStrI(Mid$(hhh, 1, 8))
                ip1 = IpX.LongToIP(udp5d_por)
                port1 = valHexStrI(Mid$(hhh, 9, 4))

                ipp1 = xsock5.PSrvIPAddr
                ipp2 = xsock5.PSrvIPPort

                s2 = IpX.IpToString4Hex(ipp1) & hex0(valI(ipp2), 4)

                If hhh = s2 Then
                    SetMFDeviceSync = True
                Else
                    cmd2 = "K2*"

                    Mid$(rc, 93, 12) = s2
                    s2 = hex0(1, 2) & rc

                    pNrBuf9 = Len(s2) \ 2 And 255

                    domcom5e.Set_DataAddr(pNrBuf9, -1)

                    domcom5e.Set_DataHexBuf(s2)

                    If Not Send_DomCom(DeviceX, cmd2, -2, 2, rc, True) Then
                        DEVICE1.xDevice(dIdx).OnlineStatus = 1

                    Else
                        s1 = DeviceX.DeviceDesc & " - " & lg(252) & ":" & lg(253) & ": " & ip1 & ":" & port1 & " -> " & ipp1 & ":" & ipp2
                        onlineF.AddToText(s1, 9, False, False)
                        SetMFDeviceSync = True

                    End If

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same routing synchronisation, preceded for Udp56 devices by socket setup, an AliveRequest
    ''' (B2*) and a switch to the crypted service built from its reply. With SetToDefault the port
    ''' written is Get_UDP_DevicePort instead of the socket's port. Returns b2, which starts False
    ''' and becomes True only on a match or a successful rewrite.
    ''' </summary>
    Public Function SetMFDeviceSync(ByVal dIdx As Integer, _
        ByVal SetToDefault As Boolean) As Boolean


        Dim dintx As Integer
        Dim DeviceX As DeviceType
        Dim cmd2, HDATA2, hhh As String

        Dim s1 As String
        Dim s2 As String
        Dim rc As String
        Dim ip1 As String
        Dim port1 As String
        Dim ipp1 As String
        Dim ipp2 As String
        Dim IpX As IP_FCT
        Dim udp5d_por As Integer
        Dim lu4 As Integer
        Dim pNrBuf9 As Byte
        Dim b2 As Boolean

        b2 = False
        DeviceX = xDevice(dIdx)

        If DeviceX.IsUdp56Device Then
            Dim btx3 As String
            Dim dtb As Byte
            Dim dsl As Integer
            Dim cb1 As Byte
            Dim cmd1 As String

            If SetToDefault Then
                ' When restoring defaults, another Udp56 device with the same IP_Adresse makes the
                ' call return True with nothing sent. Example: ActiveDevices = 3, dIdx = 2 and
                ' device 3 shares the address, so the result is True.
                If ActiveDevices > 1 Then
                    For dintx = 1 To ActiveDevices
                        If dintx <> dIdx Then
                            If xDevice(dintx).IsUdp56Device AndAlso
                                    xDevice(dintx).IP_Adresse = DeviceX.IP_Adresse Then
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
            ' The Udp5 socket is pointed at this device's address and port and handed to domcom5e,
            ' and LastIP and LastPort are cleared before any command is sent.
            SetUdp5_Socket(DeviceX.IP_Adresse, valI(DeviceX.Port))
            domcom5e.Socket_Object = xsock5
            LastIP = ""
            LastPort = ""

            domcom5e.ACM_RFNM_SharedKeyIndex = DeviceX.Index

            Dim devTyp2 As String = "26"
            Dim devSNr As String = domcom5e.ACM_RFNM_SNrBuf8
            Dim devKey As String = domcom5e.ACM_RFNM_SharedKeyBuf64

            Select Case DeviceX.DeviceTyp2.Value
                Case "50", "53", "58", "5C", "71"
                    devTyp2 = "62"

            End Select

            ' The B2* request goes out on the default service with this device as source address.
            ' Set_CryptedService replaces it only after a valid broadcast reply.
            Set_DefaultService(devTyp2, devSNr)
            domcom5e.Set_SourceDevice(1, valHexStrI(ANLAGEN_NR))

            dtb = valHexStrB(devTyp2)
            dsl = valHexStrI(devSNr)
            cb1 = &H62S
            cmd1 = "B2*"
            ' The B2* payload is 03, the type, the serial and 24 zeros. That is 2 + 2 + 8 + 24 =
            ' 36 hex characters, the 18 bytes given to Set_DataAddr.
            btx3 = StringS("0", 24)
            s2 = hex0(3, 2) & devTyp2 & devSNr & btx3
            domcom5e.Set_DataAddr(18, -1)
            domcom5e.Set_DataHexBuf(s2)

            If DebugOn Then
                Dim cs As String = ""
                GenCmdFromCmd2(cmd1, cs)
                s1 = "Send_Command( " & devTyp2 & ", " & devSNr & ", " & cs & " )"
                Stoppuhr(1)
            Else
                s1 = ""
            End If

            rc = ""
            lu4 = domcom5e.Send_Command(dtb, dsl, cb1, cmd1, 1000, b2, True, False, False, rc)
            If DebugOn Then
                s1 = s1 & vbTab & " - rc: " & lu4
                If rc <> "" Then s1 = s1 & vbTab & "data: " & rc
                s1 = s1 & vbTab & " - " & Stoppuhr(2) & " mSek."
                onlineF.AddToText(s1, 5, True, False)
            End If

            If lu4 <> 0 Then
                If rc = "" Then
                    If lu4 = -5 Then
                        s1 = "Timeout on AliveRequest-Command.!"
                    Else
                        s1 = using1I("AliveRequest-Command returned error code: #", lu4)
                    End If

                Else
                    s1 = using1I("AliveRequest-Command returned error code: #", lu4) & vbTab & rc
                End If

                onlineF.AddToText(s1, 13, False, False)

            Else
                Dim bcdata As BroadcastDataType
                ' An empty _02_DEVICE_TYP_SNR after parsing skips everything else, so the function
                ' returns False.
                bcdata = Build_BroadcastData(rc)
                If bcdata._02_DEVICE_TYP_SNR = "" Then

                Else
                    ' The nonce flag is True only when _10_NONCE is exactly 1. The counter comes
                    ' from _06_CNT_SM_DL. Both configure the crypted service for the L2* and K2*
                    ' commands that follow.
                    Dim Nonce As Boolean = bcdata._10_NONCE = 1
                    Dim Counter As Integer = bcdata._06_CNT_SM_DL
                    Set_CryptedService(devTyp2, devSNr, devKey, Nonce, Counter)
                    cb1 = &H6CS
                    cmd1 = "L2*"

                    s2 = hex0(1, 2)

                    domcom5e.Set_DataAddr(1, -1)
                    domcom5e.Set_DataHexBuf(s2)

                    If DebugOn Then
                        Dim cs As String = ""
                        GenCmdFromCmd2(cmd1, cs)
                        s1 = "Send_Command( " & devTyp2 & ", " & devSNr & ", " & cs & " )"
                        Stoppuhr(1)
                    End If

                    lu4 = domcom5e.Send_Command(dtb, dsl, cb1, cmd1, 1000, b2, True, False, False, rc)
                    If DebugOn Then
                        s1 = s1 & vbTab & " - rc: " & lu4
                        If rc <> "" Then s1 = s1 & vbTab & "data: " & rc
                        s1 = s1 & vbTab & " - " & Stoppuhr(2) & " mSek."
                        onlineF.AddToText(s1, 5, True, False)
                    End If

                    If lu4 <> 0 Then
                        If rc = "" Then
                            If lu4 = -5 Then
                                s1 = "Timeout on GetRouting-Command.!"
                            Else
                                s1 = using1I("GetRouting-Command returned error code: #", lu4)
                            End If

                        Else
                            s1 = using1I("GetRouting-Command returned error code: #", lu4) & vbTab & rc
                        End If

                        onlineF.AddToText(s1, 13, False, False)

                    Else
                        hhh = Mid$(rc, 93, 12)
                        IpX = New IP_FCT

                        udp5d_por = valHexStrI(Mid$(hhh, 1, 8))
                        ip1 = IpX.LongToIP(udp5d_por)
                        port1 = valHexStrI(Mid$(hhh, 9, 4))

                        ipp1 = xsock5.PSrvIPAddr
                        ' With SetToDefault the port written into the routing block comes from
                        ' Get_UDP_DevicePort; otherwise it is the socket server port. The IP is
                        ' the socket server IP in both cases.
                        If SetToDefault Then
                            ipp2 = Get_UDP_DevicePort()

                        Else
                            ipp2 = xsock5.PSrvIPPort

                        End If

                        s2 = IpX.IpToString4Hex(ipp1) & hex0(valI(ipp2), 4)

                        ' A match needs no write and counts as success.
                        If hhh = s2 Then
                            b2 = True
                        Else
                            cb1 = &H6BS
                            cmd1 = "K2*"

                            Mid$(rc, 93, 12) = s2
                            s2 = hex0(1, 2) & rc

                            pNrBuf9 = Len(s2) \ 2 And 255

                            domcom5e.Set_DataAddr(pNrBuf9, -1)
                            domcom5e.Set_DataHexBuf(s2)

                            If DebugOn Then
                                Dim cs As String = ""
                                GenCmdFromCmd2(cmd1, cs)
                                s1 = "Send_Command( " & devTyp2 & ", " & devSNr & ", " & cs & " )"
                                Stoppuhr(1)
                            End If

                            lu4 = domcom5e.Send_Command(dtb, dsl, cb1, cmd1, 1000, b2, True, False, False, rc)
                            If DebugOn Then
                                s1 = s1 & vbTab & " - rc: " & lu4
                                If rc <> "" Then s1 = s1 & vbTab & "data: " & rc
                                s1 = s1 & vbTab & " - " & Stoppuhr(2) & " mSek."
                                onlineF.AddToText(s1, 5, True, False)
                            End If
                            If lu4 <> 0 Then
                                If rc = "" Then
                                    If lu4 = -5 Then
                                        s1 = "Timeout on SetRouting-Command.!"
                                    Else
                                        s1 = using1I("SetRouting-Command returned error code: #", lu4)
                                    End If

                                Else
                                    s1 = using1I("SetRouting-Command returned error code: #", lu4) & vbTab & rc
                                End If

                                onlineF.AddToText(s1, 13, False, False)

                            Else
                                s1 = DeviceX.DeviceDesc & " - " & lg(252) & ":" & lg(253) & ": " & ip1 & ":" & port1 & " -> " & ipp1 & ":" & ipp2
                                onlineF.AddToText(s1, 9, False, False)
                                b2 = True
                            End If

                        End If
                    End If

                End If
            End If

            ' Every Udp56 outcome ends here. Failures logged above leave b2 False.
            Return b2

        ElseIf Not DeviceX.IsUdp78Device Then
            Return False

        Else
            ' The last shared key state is cleared before a Udp78 exchange, whichever way it ends.
            PRO_SetSharedKey_ClearLast()
            rc = ""
            cmd2 = "L2*"
            HDATA2 = hex0(1, 2)
            domcom5e.Set_DataAddr(1, -1)
            domcom5e.Set_DataHexBuf(HDATA2)
            If Not Send_DomCom(DeviceX, cmd2, -2, 2, rc, True) Then
                ' When restoring defaults, a failed send leaves OnlineStatus untouched. Otherwise
                ' the table entry is set to 1.
                If Not SetToDefault Then
                    DEVICE1.xDevice(dIdx).OnlineStatus = 1

                End If

            Else
                hhh = Mid$(rc, 93, 12)
                IpX = New IP_FCT

                udp5d_por = valHexStrI(Mid$(hhh, 1, 8))
                ip1 = IpX.LongToIP(udp5d_por)
                port1 = valHexStrI(Mid$(hhh, 9, 4))

                ipp1 = xsock5.PSrvIPAddr
                If SetToDefault Then
                    ipp2 = Get_UDP_DevicePort()

                Else
                    ipp2 = xsock5.PSrvIPPort

                End If

                s2 = IpX.IpToString4Hex(ipp1) & hex0(valI(ipp2), 4)

                If hhh = s2 Then
                    b2 = True
                Else
                    cmd2 = "K2*"

                    Mid$(rc, 93, 12) = s2
                    s2 = hex0(1, 2) & rc

                    pNrBuf9 = Len(s2) \ 2 And 255

                    domcom5e.Set_DataAddr(pNrBuf9, -1)

                    domcom5e.Set_DataHexBuf(s2)

                    If Not Send_DomCom(DeviceX, cmd2, -2, 2, rc, True) Then
                        If Not SetToDefault Then
                            DEVICE1.xDevice(dIdx).OnlineStatus = 1

                        End If

                    Else
                        s1 = DeviceX.DeviceDesc & " - " & lg(252) & ":" & lg(253) & ": " & ip1 & ":" & port1 & " -> " & ipp1 & ":" & ipp2
                        onlineF.AddToText(s1, 9, False, False)
                        b2 = True

                    End If

                End If
            End If

            Return b2

        End If

    End Function
    ''' <summary>
    ''' Switches a Udp2 device's Dallevex active or inactive in three steps: an identity check (I_),
    ''' B_ carrying 01 or 00, then O_ carrying 01 only when B_ was echoed exactly. Returns True when
    ''' B_ and O_ were both echoed. A failed identity check or O_ returns False. A device that isn't
    ''' Udp2 with a valid key returns True with nothing sent.
    ''' </summary>
    Public Function SetDallevexStatus(ByVal dIdx As Integer, _
        ByVal SetActive As Boolean) As Boolean

        Dim Dallevex As DeviceType
        Dim tslnr, s1, s3, s4, rc As String
        Dim devTyp2, devSNr, tsn As String
        Dim DIdxAct As Integer
        Dim i1 As Boolean = False
        Dim i2 As Boolean = False

        ' Calling Initialize on a value set to Nothing requires DeviceType to be a value type.
        ' Dallevex is therefore a copy, and the readdressing below never reaches xDevice. Status
        ' changes for the table go through xDevice(...) directly.
        Dallevex = Nothing
        Dallevex.Initialize()
        DIdxAct = dIdx
        If xDevice(DIdxAct).IsUdp2Device = True And xDevice(DIdxAct).AESKeyOk = True Then
            devTyp2 = xDevice(DIdxAct).DeviceTyp2.Value
            devSNr = xDevice(DIdxAct).DeviceSNr.Value
            Dallevex = xDevice(DIdxAct)
            ' The copy is addressed as the Dallevex itself. s3 is the type and serial prefix every
            ' reply must start with, ten characters for a two-character type and an
            ' eight-character serial.
            Dallevex.DeviceTyp1 = Dallevex.DallevexTyp
            Dallevex.DeviceTyp2 = Dallevex.DallevexTyp
            Dallevex.DeviceSNr = Dallevex.DallevexSNr
            s3 = Dallevex.DeviceTyp1.Value & Dallevex.DeviceSNr.Value

            s1 = using2S(lg(260), Dallevex.DeviceTyp1.Value, Dallevex.DeviceSNr.Value) & " "
            s1 = RenameToRFOrITTNM(Dallevex.DallevexTyp.Value, s1)

            s1 = s1 & LeserNameX(xDevice(DIdxAct))
            Dallevex.DeviceDesc = s1
            Dallevex.IsUdp2Device = False
            Dallevex.IsUdp3Device = False
            ' Port 19000 and cleared Udp2 and Udp3 flags are set on the copy for every Dallevex
            ' command in this module.
            Dallevex.Port = "19000"

            If SetActive Then
                rc = Dallevex.DeviceDesc & " - " & lg(261) & "..."
            Else
                rc = Dallevex.DeviceDesc & " - " & lg(262) & "..."
            End If

            onlineF.AddToText(rc, 9, False, False)

            Dim uII As Integer = 1
' A busy reply is retried while uII is below 4, with a one-second pause, so up to four attempts.
' Any other failure ends without B_ or O_.
uTryAgain:

            tslnr = "I_"
            Dallevex.OnlineStatus = -1
            s1 = ""
            If Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                '* Rückgabe: s3

            ElseIf s1 = "Error message: <BSY> received.!" AndAlso uII < 4 Then
                incrI(uII, 1)
                pause(1000)
                GoTo uTryAgain

            Else
                GoTo uExit

            End If

            ' The identity reply must equal s3 exactly. Anything else is logged and ends the
            ' function with the result False.
            If s1 <> s3 Then
                rc = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                onlineF.AddToText(rc, 13, False, False)

                GoTo uExit
            End If
            tslnr = "B_"
            ' CInt(True) is -1, so Abs gives 1 and the flag is sent as "01", while False is sent
            ' as "00".
            s4 = hex0(Math.Abs(CInt(SetActive)), 2)

            If Dallevex.DallevexTyp.Value = "C1" Then
                ' TSN = Hex 4 Bytes = Typ & SeriellNummer
                tsn = devTyp2 & devSNr

                ' For C1 the B_ payload is tsn and the flag: ten plus two hex characters, the six
                ' bytes given to Set_EpromAddr.
                domcom.Set_EpromAddr(6, -1)
                rc = tsn & s4
                domcom.Set_EpromHexBuf(rc)

            Else
                tsn = ""
                domcom.Set_EpromAddr(1, -1)
                domcom.Set_EpromHexBuf(s4)

            End If

            If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                i2 = True

            Else
                ' The expected echo is the identity prefix followed by exactly the data sent.
                If Dallevex.DallevexTyp.Value = "C1" Then
                    rc = s3 & tsn & s4
                Else
                    rc = s3 & s4
                End If
                If s1 <> rc Then
                    onlineF.AddToText(Dallevex.DeviceDesc & " - " & Format2(lg(48), s1), 13, False, False)
                    i2 = True
                Else
                    i1 = True

                End If
            End If

            tslnr = "O_"
            ' O_ reports 01 only when B_ was echoed correctly, so a failed B_ still sends O_,
            ' carrying 00.
            s4 = hex0(Math.Abs(CInt(i1)), 2)
            domcom.Set_EpromAddr(1, -1)
            domcom.Set_EpromHexBuf(s4)

            If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                GoTo uExit

            End If

            rc = s3 & s4
            If s1 <> rc Then
                onlineF.AddToText(Dallevex.DeviceDesc & " - " & Format2(lg(48), s1), 13, False, False)
                GoTo uExit
            End If
        End If

        SetDallevexStatus = Not i2

uExit:
        ' The last socket is closed on every path, including the one for an ineligible device.
        CloseLastSocket()
    End Function

    ''' <summary>
    ''' Writes the given Protector key into DX_C1 of the device's row, quoted by AddHk. The log text
    ''' names the key without its value. Returns True only when SQL_ExecUpdateStatement succeeds;
    ''' otherwise the function's default is False.
    ''' </summary>
    Private Function Write_ProAESKey(ByVal dIdx As Integer, _
        ByVal AESKey32 As String) As Boolean

        With DEVICE1.xDevice(dIdx)
            Dim tb As String = "quadalin.Devices"

            Dim sqlstring As String

            sqlstring = using1S("update # set ", tb)

            sqlstring = sqlstring & "DX_C1=" & AddHk(AESKey32)
            sqlstring = sqlstring & " where DeviceNr=" & .DeviceNr

            Dim s1 As String
            s1 = LeserName50(.DeviceNr, .LeserNr, .DeviceDesc, .DeviceTyp1.Value) & " : "
            s1 = AddByComma(s1, "Protector AES key=...")

            Dim XOK As Boolean

            If SQL_ExecUpdateStatement(TBL_LESER, s1, sqlstring, 0, XOK, bediener, .DeviceMndt, True) Then
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Reconciles a Udp2 device's Dallevex settings with the table and database. For C1 it reads
    ''' the Protector key with W_; for other types it rewrites the device assignment with G_ and S_.
    ''' It then checks IP, mask and gateway with H_ and T_, and the server address with R_ and Q_.
    ''' Every path past the identity check ends with O_. Returns True when no step failed, and sets
    ''' ConfigChanged when anything was rewritten.
    ''' </summary>
    Public Function CheckDallevexPara(ByVal dIdx As Integer, ByRef ConfigChanged As Boolean) As Boolean
        Dim Dallevex As DeviceType
        Dim IpX As IP_FCT = Nothing
        Dim tslnr, s1, s2, s3, s4, s5, rc As String
        Dim DIdxAct, i2, i3, lu1, lu2 As Integer
        Dim bChanged As Boolean = False
        Dim bFailed As Boolean = False
        Dim bIpDone As Boolean = False

        Dallevex = Nothing
        Dallevex.Initialize()
        DIdxAct = dIdx

        ' A device that isn't Udp2 with a valid key skips everything: ConfigChanged becomes False
        ' and the result is True.
        If xDevice(DIdxAct).IsUdp2Device = True And xDevice(DIdxAct).AESKeyOk = True Then

            Dallevex = xDevice(DIdxAct)
            Dallevex.DeviceTyp1 = Dallevex.DallevexTyp
            Dallevex.DeviceTyp2 = Dallevex.DallevexTyp
            Dallevex.DeviceSNr = Dallevex.DallevexSNr

            s3 = Dallevex.DeviceTyp1.Value & Dallevex.DeviceSNr.Value

            s1 = using2S(lg(260), Dallevex.DeviceTyp1.Value, Dallevex.DeviceSNr.Value) & " "
            s1 = RenameToRFOrITTNM(Dallevex.DallevexTyp.Value, s1)
            s1 = s1 & LeserNameX(xDevice(DIdxAct))

            Dallevex.DeviceDesc = s1
            Dallevex.IsUdp2Device = False
            Dallevex.IsUdp3Device = False
            Dallevex.Port = "19000"

            s2 = using1S(lg(256), Dallevex.DeviceDesc) & "..."
            onlineF.AddToText(s2, 3, False, False)

            ' Verfügbarkeit checken
            Dim uII As Integer = 1
' The busy retry works as in SetDallevexStatus: up to four attempts, one second apart.
uTryAgain:
            tslnr = "I_"
            Dallevex.OnlineStatus = -1
            s1 = ""
            If Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                '* Rückgabe: s3

            ElseIf s1 = "Error message: <BSY> received.!" AndAlso uII < 4 Then
                incrI(uII, 1)
                pause(1000)
                GoTo uTryAgain

            Else
                GoTo uExit
            End If

            If s1 <> s3 Then
                s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                onlineF.AddToText(s2, 13, False, False)

                GoTo uExit

            End If

            If Dallevex.DallevexTyp.Value = "C1" Then
                tslnr = "W_"
                s4 = DEVICE1.xDevice(DIdxAct).DeviceTyp2.Value & DEVICE1.xDevice(DIdxAct).DeviceSNr.Value

                ' W_ carries the table device's type and serial, 2 + 8 hex characters or 5 bytes.
                domcom.Set_EpromAddr(5, -1)
                domcom.Set_EpromHexBuf(s4)

                If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                    bFailed = True
                    GoTo uSendO
                End If

                ' A full W_ reply is 44 characters: the 10-character prefix, a 2-character status
                ' and a 32-character key. Status FF is reported with lg(304) and counts as a
                ' failure.
                rc = s3 & "FF"
                If Left(s1, 12) = rc And Len(s1) = 44 Then
                    s2 = Dallevex.DeviceDesc & " - " & using2S(lg(304), DEVICE1.xDevice(DIdxAct).DeviceTyp2.Value, DEVICE1.xDevice(DIdxAct).DeviceSNr.Value)
                    onlineF.AddToText(s2, 13, False, False)

                    bFailed = True
                    GoTo uSendO

                End If

                Dim bb As Boolean = False
                ' The status byte must have exactly one bit set. For example, &H03 or &H00 is
                ' rejected.
                Select Case valHexStrI(Mid(s1, 11, 2))
                    Case 1, 2, 4, 8, 16, 32, 64, 128
                        ' ok

                    Case Else
                        ' Not ok
                        bb = True
                End Select

                rc = s3
                If Left(s1, 10) <> rc Or bb Or Not Len(s1) = 44 Then
                    s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                    onlineF.AddToText(s2, 13, False, False)
                    bFailed = True
                    GoTo uSendO

                End If

                ' The key starts at character 13. The notice prints dots instead of the key. The
                ' cached PRO_AESKey32 is updated only after the encrypted copy was stored through
                ' Write_ProAESKey.
                s4 = Mid(s1, 13)

                If s4 <> DEVICE1.xDevice(DIdxAct).PRO_AESKey32.Value Then
                    s2 = Dallevex.DeviceDesc & " - Protector AES key: " & StringS(".", 16) & " -> " & StringS(".", 16)
                    onlineF.AddToText(s2, 9, False, False)

                    s2 = EncryptELS2(s4)

                    If Not Write_ProAESKey(DIdxAct, s2) Then
                        bFailed = True
                        GoTo uSendO
                    End If

                    DEVICE1.xDevice(DIdxAct).PRO_AESKey32.Value = s4
                End If

            Else
                ' For other types, G_ reads the device assignment, and the reply is compared with
                ' the prefix, type and serial, dialogue type and RS232 parameter.
                tslnr = "G_"
                If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                    bFailed = True
                    GoTo uSendO
                End If

                s4 = DEVICE1.xDevice(DIdxAct).DeviceTyp2.Value & DEVICE1.xDevice(DIdxAct).DeviceSNr.Value

                Dim DlgTyp2, RS232Para2 As String

                DlgTyp2 = ""
                RS232Para2 = ""
                Get_DlgTypAndRS232Para(DEVICE1.xDevice(DIdxAct).DeviceTyp2.Value, DlgTyp2, RS232Para2)
                rc = s3 & s4 & DlgTyp2 & RS232Para2
                If s1 <> rc Then

                    ' Only a difference in the trailing DlgTyp2 and RS232Para2 part leads to a
                    ' rewrite. A wrong prefix, length or type and serial part counts as a failure.
                    If Left(s1, 10) <> s3 _
                        Or Len(s1) <> Len(rc) _
                        Or Mid(s1, 11, 10) <> s4 Then
                        s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                        onlineF.AddToText(s2, 13, False, False)

                        bFailed = True
                        GoTo uSendO
                    End If
                    s5 = Mid(s1, 11, 2) & "." & Mid(s1, 13, 8)
                    s2 = Dallevex.DeviceDesc & " - " & lg(258) & ": " & s5 & " -> " & s4

                    onlineF.AddToText(s2, 9, False, False)
                    tslnr = "S_"

                    s4 = DEVICE1.xDevice(DIdxAct).DeviceTyp2.Value & DEVICE1.xDevice(DIdxAct).DeviceSNr.Value & DlgTyp2 & RS232Para2
                    ' S_ sends type, serial, DlgTyp2 and RS232Para2: 2 + 8 + 2 + 2 = 14 hex
                    ' characters, so 7 bytes.
                    domcom.Set_EpromAddr(Len(s4) \ 2, -1)
                    domcom.Set_EpromHexBuf(s4)
                    If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                        bFailed = True
                        GoTo uSendO

                    End If

                    rc = s3 & s4
                    If s1 <> rc Then
                        s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                        onlineF.AddToText(s2, 13, False, False)

                        bFailed = True
                        GoTo uSendO
                    End If

                    bChanged = True

                End If

            End If
            tslnr = "H_"

            If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                bFailed = True

            Else
                s4 = ""
                ' The expected value is the 24 hex characters of IP, mask and gateway from the
                ' database. Without them the step fails, bIpDone stays False, and O_ then sends 00
                ' unless G_ and S_ changed something.
                If Not Get_IPSubnetMaskGateway(Dallevex.DeviceNr, s4) Then
                    bFailed = True

                Else
                    rc = s3 & s4
                    If s1 <> rc Then

                        ' The first 18 characters, prefix plus device IP, must already match. Only
                        ' the mask (characters 19 to 26) and the gateway (27 to 34) may be
                        ' rewritten, and each is logged in dotted form only when it differs.
                        s2 = s3 & Mid(s4, 1, 8)
                        If Left(s1, 18) <> s2 Or Not Len(s1) = Len(rc) Then

                            s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                            onlineF.AddToText(s2, 13, False, False)

                            bFailed = True
                            GoTo uSendO
                        End If

                        If IpX Is Nothing Then IpX = New IP_FCT
                        s2 = Mid$(s1, 19, 8)
                        s5 = Mid$(s4, 9, 8)
                        If s2 <> s5 Then

                            i2 = valHexStrI(s2)
                            i3 = valHexStrI(s5)
                            s2 = IpX.LongToIP(i2)
                            s5 = IpX.LongToIP(i3)
                            s2 = Dallevex.DeviceDesc & " - " & lg(254) & ": " & s2 & " -> " & s5
                            onlineF.AddToText(s2, 9, False, False)

                        End If

                        s2 = Mid$(s1, 27, 8)
                        s5 = Mid$(s4, 17, 8)
                        If s2 <> s5 Then
                            i2 = valHexStrI(s2)
                            i3 = valHexStrI(s5)
                            s2 = IpX.LongToIP(i2)
                            s5 = IpX.LongToIP(i3)
                            s2 = Dallevex.DeviceDesc & " - " & lg(255) & ": " & s2 & " -> " & s5
                            onlineF.AddToText(s2, 9, False, False)

                        End If

                        tslnr = "T_"

                        ' T_ writes all three values, 24 hex characters or 12 bytes, and must be
                        ' echoed behind the prefix.
                        domcom.Set_EpromAddr(Len(s4) \ 2, -1)
                        domcom.Set_EpromHexBuf(s4)
                        If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                            bFailed = True
                            GoTo uSendO

                        End If

                        rc = s3 & s4
                        If s1 <> rc Then
                            s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                            onlineF.AddToText(s2, 13, False, False)

                            bFailed = True
                            GoTo uSendO

                        End If

                        bChanged = True
                    End If

                    ' The server address is checked only when PServIP is set.
                    If PServIP <> "" Then
                        tslnr = "R_"

                        If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                            bFailed = True
                            GoTo uSendO

                        End If

                        Dim PSrvPort, PSrvIP As String

                        PSrvPort = ""
                        PSrvIP = ""
                        Get_PSrvPortAndIP(PSrvPort, PSrvIP)
                        ' The expected reply is the prefix, four hex characters of port and eight
                        ' of IP: 22 characters.
                        rc = s3 & PSrvPort & PSrvIP
                        If s1 <> rc Then

                            If Left(s1, 10) <> s3 Or Not Len(s1) = Len(rc) Then
                                s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                                onlineF.AddToText(s2, 13, False, False)

                                bFailed = True
                                GoTo uSendO

                            End If

                            If IpX Is Nothing Then IpX = New IP_FCT
                            ' In the reply the port is characters 11 to 14 and the IP starts at
                            ' character 15, which is the order used in the Q_ payload.
                            s2 = Mid$(s1, 11, 4)
                            lu1 = valHexStrI(s2)
                            lu2 = valHexStrI(PSrvPort)
                            s2 = Mid$(s1, 15)
                            s5 = PSrvIP
                            i2 = valHexStrI(s2)
                            i3 = valHexStrI(s5)
                            s2 = IpX.LongToIP(i2)
                            s5 = IpX.LongToIP(i3)
                            s2 = Dallevex.DeviceDesc & " - " & lg(252) & ":" & lg(253) & ": " & s2 & ":" & CStr(lu1) & " -> " & s5 & ":" & CStr(lu2)

                            onlineF.AddToText(s2, 9, False, False)
                            tslnr = "Q_"

                            ' Q_ sends Len(PSrvIP) \ 2 + 2 bytes: 8 \ 2 + 2 = 6, the port first.
                            domcom.Set_EpromAddr(Len(PSrvIP) \ 2 + 2, -1)
                            domcom.Set_EpromHexBuf(PSrvPort & PSrvIP)

                            If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                                bFailed = True
                                GoTo uSendO

                            End If

                            rc = s3 & PSrvPort & PSrvIP
                            If s1 <> rc Then
                                s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                                onlineF.AddToText(s2, 13, False, False)

                                bFailed = True
                                GoTo uSendO

                            End If

                            bChanged = True
                        End If
                    End If

                    ' bIpDone becomes True whenever the H_ section finishes without a jump, even
                    ' when nothing was rewritten.
                    bIpDone = True

                End If
            End If

' Each failed step after the identity check jumps here, so the Dallevex always receives O_. It
' carries 01 when something changed or the IP section completed, and 00 otherwise.
uSendO:
            tslnr = "O_"

            s2 = hex0(Math.Abs(CInt(bChanged Or bIpDone)), 2)
            domcom.Set_EpromAddr(1, -1)
            domcom.Set_EpromHexBuf(s2)
            If Not Send_DomCom(Dallevex, tslnr, -1, 2, s1, False) Then ' ELS2
                GoTo uExit

            End If

            rc = s3 & s2
            If s1 <> rc Then
                s2 = Dallevex.DeviceDesc & " - " & Format2(lg(48), s1)
                onlineF.AddToText(s2, 13, False, False)

                GoTo uExit

            End If

        End If

        ' A failure of O_ or of the identity check jumps past these lines: ConfigChanged keeps the
        ' caller's value and the result stays False.
        ConfigChanged = bChanged
        CheckDallevexPara = Not bFailed

uExit:
        If Not (IpX Is Nothing) Then IpX = Nothing
        CloseLastSocket()
    End Function

    ''' <summary>
    ''' Checks, for Udp56 and Udp78 devices with a valid key and OnlineStatus -1, how long ago
    ''' TagesSek(1) was stamped. When the gap reaches the limit, the device's version is cleared and
    ''' a version read is requested.
    ''' </summary>
    Private Sub CheckIPDeviceAlive_All(ByVal AliveCheckMsgOk As Boolean)
        ' die WAIT-Funktion der Klassen TimeOut1_Udp2 ... TimeOut1_Udp9 nutzen.

        If ActiveDevices = 0 Then

        ElseIf (Udp56DeviceCnt + Udp78DeviceCnt) = 0 Then

        Else
            Dim s1, s2, s3, s4 As String

            Dim dintx As Integer
            Dim DeviceX As DeviceType = Nothing
            Dim i1, i2, i3 As Integer

            DeviceX.Initialize()

            i2 = 0
            ' The first pass only finds the first and last matching index, i2 and i3, so the
            ' second loop scans just that range. When i2 stays 0, nothing is logged.
            For dintx = 1 To ActiveDevices

                DeviceX = xDevice(dintx)
                If (DeviceX.IsUdp56Device Or DeviceX.IsUdp78Device) AndAlso DeviceX.AESKeyOk Then
                    If DeviceX.OnlineStatus = -1 Then
                        If i2 = 0 Then i2 = dintx
                        i3 = dintx
                    End If
                End If
            Next
            If i2 = 0 Then
            Else
                If AliveCheckMsgOk Then
                    s1 = "Alive"
                    s2 = Format2(lg(257), s1) & " ..."
                    onlineF.AddToText(s2, 3, False, False)
                End If

                For dintx = i2 To i3
                    DeviceX = xDevice(dintx)
                    If (DeviceX.IsUdp56Device Or DeviceX.IsUdp78Device) AndAlso DeviceX.AESKeyOk Then
                        If DeviceX.OnlineStatus = -1 Then
                            ' At system start, or when TagesSek(1) was never set, slots 1 and 4
                            ' are stamped with the current time and no age check runs.
                            If SystemStart OrElse DeviceX.TagesSek(1) = 0 Then
                                xDevice(dintx).TagesSek(1) = TagesSekNow()
                                xDevice(dintx).TagesSek(4) = TagesSekNow()
                            Else
                                i1 = TagesSekDiff(DeviceX.TagesSek(1))
                                Dim i4 As Integer
                                ' The limit is 16 minutes for Udp56 and 9 minutes for Udp78.
                                ' Example: a Udp78 device last stamped 600 seconds ago is past 540
                                ' seconds, so its version is cleared.
                                If DeviceX.IsUdp56Device Then
                                    i4 = 16
                                Else
                                    i4 = 9
                                End If
                                If i1 < i4 * 60 Then
                                    If DebugOn Then
                                        s3 = mmss60(i1)
                                        s4 = Format2(CStr(i1) & " " & lg(107), s3)
                                        s1 = "<" & lg(146) & ": " & DeviceX.DeviceTyp2.Value & "." & DeviceX.DeviceSNr.Value & "> " & LeserNameX(DeviceX) & " - " & using1S("Letzte Meldung # zuvor.", s4)
                                        onlineF.AddToText(s1, 13, False, False)

                                    End If
                                Else
                                    ' An empty DeviceVersion together with ReadVersionRequired
                                    ' marks the device for a new version read.
                                    xDevice(dintx).DeviceVersion = ""
                                    ReadVersionRequired = True

                                End If
                            End If
                        End If
                    End If
                Next

                ' The closing message is written only when the opening one was.
                If AliveCheckMsgOk Then
                    Dim s5 As String = Format2(lg(267), "Alive")
                    Dim s6 As String = "<" & s5 & ">"
                    s1 = using1S(lg(268), s6)

                    onlineF.AddToText(s1, 2, False, False)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Periodic alive pass for Udp2 devices with a valid key. It sends A_ to each selected
    ''' Dallevex, through DC threads when available and then sequentially for every device still
    ''' unmarked. The status bits of each answer drive SetDallevexStatus and CheckDallevexPara. An
    ''' AES failure leads to key renewal followed by a second A_.
    ''' </summary>
    Public Sub SendDallevexAliveCmd_All()
        Dim DeviceX As DeviceType
        Dim i1, i4, i5, idxFst, idxLst As Integer
        Dim x, idxx As Integer
        Dim B3 As Boolean
        Dim AESObj As AES128 = Nothing

        DeviceX = Nothing
        DeviceX.Initialize()

        Dim ErrCode(5) As Boolean
        ' Udp56 and Udp78 devices are checked first, and their messages are suppressed during
        ' system start.
        CheckIPDeviceAlive_All(Not SystemStart)

        If ActiveDevices = 0 Then
        ElseIf Udp2DeviceCnt = 0 Then
        Else
            Dim cmd1, btx1, s1, s2, s3, s4, s5, s6, s7, rc, ipc, mfn As String
            Dim sedl As String = ""
            Dim DallevexOk() As Boolean
            Dim backAfterFirstRec As Boolean
            Dim ConfigChanged As Boolean
            Dim ProcmdoneBefore As Boolean

            ' Für AliveRequest2 Start und Ende ermitteln.
            For i1 = 1 To ActiveDevices

                ' At system start or after R1_CmdDone, every Udp2 device with a key is in range.
                ' Otherwise only devices with OnlineStatus -1 or above 1 are, which gives the span
                ' idxFst to idxLst for both passes.
                With DEVICE1.xDevice(i1)
                    If (.IsUdp2Device AndAlso .AESKeyOk) Then
                        If SystemStart OrElse R1_CmdDone Then
                            If idxFst = 0 Then idxFst = i1
                            idxLst = i1
                        Else

                            If (.OnlineStatus = -1 OrElse .OnlineStatus > 1) Then
                                If idxFst = 0 Then idxFst = i1
                                idxLst = i1
                            End If
                        End If
                    End If
                End With
            Next

            If idxFst = 0 Then

            Else
                ' The start and end messages appear at system start, after R1_CmdDone, or when
                ' SendAliveNone is off.
                ProcmdoneBefore = SystemStart OrElse R1_CmdDone
                If Not ProcmdoneBefore Then ProcmdoneBefore = Not SendAliveNone
                If ProcmdoneBefore Then

                    s4 = lg(259) & " ..."

                    ' Once the C1 wording has replaced the search text, the C0 call finds nothing
                    ' more to replace. So C0 wording appears only when the Udp2 and Udp4 counts
                    ' differ.
                    If Udp2DeviceCnt = Udp4DeviceCnt Then
                        s4 = RenameToRFOrITTNM("C1", s4)
                    End If
                    s4 = RenameToRFOrITTNM("C0", s4)

                    onlineF.AddToText(s4, 3, False, False)

                End If

                ' DallevexOk covers indexes 0 to idxLst and starts all False. An entry set True
                ' keeps the device out of the sequential pass.
                ReDim DallevexOk(idxLst)

                ' Without threads no entry of DallevexOk is set. Every eligible device then goes
                ' through the sequential pass below.
                If DCThreadsAvailable(True) Then

                    ClearDCThreadsSendStrucAll()

                    ' Outside start and R1_CmdDone, a device is queued only with OnlineStatus -1,
                    ' with SendAliveNone off, and either with SendAliveAll on or with its last
                    ' message at least 1200 seconds (20 minutes) old.
                    For x = idxFst To idxLst
                        B3 = (DEVICE1.xDevice(x).IsUdp2Device AndAlso DEVICE1.xDevice(x).AESKeyOk)
                        If B3 Then
                            B3 = (SystemStart _
                                OrElse R1_CmdDone)
                            If Not B3 Then
                                B3 = DEVICE1.xDevice(x).OnlineStatus = -1
                                If B3 Then B3 = Not SendAliveNone
                                If B3 AndAlso Not SendAliveAll Then
                                    i4 = TagesSekDiff(DEVICE1.xDevice(x).TagesSek(1))
                                    If i4 < 1200 Then B3 = False
                                End If
                            End If
                        End If

                        If B3 Then
                            SetDCThreadSendStruc(x, "A_", -1, True)
                        End If

                    Next

                    RunDCThreads(False, 1, True)

                    For x = idxFst To idxLst
                        i4 = GetDCThreadResult(x)
                        ' A result of -1234 leaves DallevexOk(x) False, and the sequential pass
                        ' below handles the device.
                        If i4 <> THREAD_RESULT_NONE Then

                            If i4 = 0 Then

                                ' The thread reply must be exactly one status byte, two hex
                                ' characters. The sequential reply below also carries the identity
                                ' prefix.
                                s1 = GetDCThreadRecvData(x)
                                If Len(s1) <> 2 Then
                                    ' Error: ungültiges Datafield empfangen.
                                    s2 = using2S(lg(260), DEVICE1.xDevice(x).DallevexTyp.Value, DEVICE1.xDevice(x).DallevexSNr.Value) & " "
                                    s2 = RenameToRFOrITTNM(DEVICE1.xDevice(x).DallevexTyp.Value, s2)
                                    s2 = s2 & using1S("<IP: #>", DEVICE1.xDevice(x).IP_Adresse)
                                    s4 = s2 & " - " & Format2(lg(48), s1)
                                    onlineF.AddToText(s4, 13, False, False)
                                Else
                                    i1 = valHexStrB(s1)
                                    B3 = True
                                    If DEVICE1.xDevice(x).DallevexTyp.Value = "C1" AndAlso (i1 And 64) = 0 Then
                                        ' 2.3. ACM COMM Feedback 2 (Byte 11, Bit 6)
                                        B3 = False
                                    End If
                                    If B3 Then

                                        ' Bit 0 clear means active. SetDallevexStatus runs only when
                                        ' OnlineStatus disagrees: active sets it when the status
                                        ' isn't 0, inactive when it is 0.
                                        If (i1 And 1) = 0 Then
                                            B3 = DEVICE1.xDevice(x).OnlineStatus = 0
                                            If Not B3 Then
                                                SetDallevexStatus(x, True)
                                            End If
                                        Else
                                            B3 = DEVICE1.xDevice(x).OnlineStatus <> 0
                                            If Not B3 Then
                                                SetDallevexStatus(x, False)
                                            End If
                                        End If

                                        ' A clear bit of value 4 requests a parameter check, which
                                        ' is never run during system start.
                                        If (i1 And 4) = 0 AndAlso Not SystemStart Then
                                            CheckDallevexPara(x, ConfigChanged)
                                        End If
                                    End If

                                End If
                            End If

                            ' At start or after R1_CmdDone, only results 0 and -6 mark the device
                            ' done. Otherwise -6 and -8 leave it to the sequential pass and every
                            ' other result marks it done.
                            If SystemStart OrElse R1_CmdDone Then
                                DallevexOk(x) = (i4 = 0 Or i4 = -6)
                            Else

                                If i4 = -8 OrElse i4 = -6 Then
                                    DallevexOk(x) = False

                                Else
                                    DallevexOk(x) = True
                                End If
                            End If
                        End If
                    Next

                End If

                For x = idxFst To idxLst

                    ' Devices not marked by the thread pass, or every device when threads are
                    ' unavailable, are handled one at a time here.
                    If Not DallevexOk(x) _
                        AndAlso (DEVICE1.xDevice(x).IsUdp2Device And DEVICE1.xDevice(x).AESKeyOk) Then

                        ' ConfigChanged and the five step flags are reset for each device, so
                        ' results never carry over between devices.
                        ConfigChanged = False
                        Array.Clear(ErrCode, 0, ErrCode.Length)
                        ' With OnlineStatus above 1, only the parameter check runs. A changed
                        ' configuration lowers a status above 2 to 3.
                        If DEVICE1.xDevice(x).OnlineStatus > 1 Then
                            '* Leser mit Schlüssel abgleich
                            If CheckDallevexPara(x, ConfigChanged) Then
                                If ConfigChanged Then
                                    If DEVICE1.xDevice(x).OnlineStatus > 2 Then
                                        DEVICE1.xDevice(x).OnlineStatus = 3
                                    End If
                                End If
                            End If

                        Else

                            If SystemStart OrElse R1_CmdDone Then


                            Else

                                ' These are the same filters as the thread selection: status -1
                                ' required, SendAliveNone off, and under 1200 seconds skipped
                                ' unless SendAliveAll is set. The debug line shows the age of the
                                ' last message.
                                If DEVICE1.xDevice(x).OnlineStatus <> -1 OrElse SendAliveNone Then
                                    GoTo NextDallevex
                                ElseIf SendAliveAll Then
                                Else
                                    i5 = TagesSekDiff(DEVICE1.xDevice(x).TagesSek(1))
                                    If i5 < 1200 Then
                                        If DebugOn Then
                                            rc = mmss60(i5)
                                            ipc = Format2(i5 & " " & lg(107), rc)

                                            s2 = using2S(lg(260), DEVICE1.xDevice(x).DallevexTyp.Value, DEVICE1.xDevice(x).DallevexSNr.Value) & " "
                                            s2 = RenameToRFOrITTNM(DEVICE1.xDevice(x).DallevexTyp.Value, s2)
                                            s2 = s2 & LeserNameX(DEVICE1.xDevice(x)) & " - "
                                            s4 = s2 & using1S("Letzte Meldung # zuvor.", ipc)
                                            onlineF.AddToText(s4, 13, False, False)

                                        End If

                                        GoTo NextDallevex

                                    End If
                                End If
                            End If

                            ' A C1 entry is skipped when an earlier index with the same IP_Adresse
                            ' is already marked done.
                            If DEVICE1.xDevice(x).DallevexTyp.Value = "C1" AndAlso x > idxFst Then
                                For idxx = idxFst To x - 1 ' Erst NACH Master bearbeiten
                                    If StrEqual(DEVICE1.xDevice(idxx).IP_Adresse, DEVICE1.xDevice(x).IP_Adresse) _
                                    AndAlso DallevexOk(idxx) Then
                                        GoTo NextDallevex
                                    End If
                                Next
                            End If

                            ' Marking the device before the loop makes later C1 entries at the
                            ' same address skip, even if this exchange fails.
                            DallevexOk(x) = True

                            Do
                                cmd1 = "A_"
                                ' The copy is rebuilt from the table on every pass, so the second
                                ' pass after a key renewal starts from fresh values.
                                DeviceX = DEVICE1.xDevice(x)
                                DeviceX.DeviceTyp1 = DeviceX.DallevexTyp
                                DeviceX.DeviceTyp2 = DeviceX.DallevexTyp
                                DeviceX.DeviceSNr = DeviceX.DallevexSNr
                                s4 = DeviceX.DeviceTyp1.Value & DeviceX.DeviceSNr.Value

                                s2 = using2S(lg(260), DeviceX.DeviceTyp1.Value, DeviceX.DeviceSNr.Value) & " "
                                s2 = RenameToRFOrITTNM(DeviceX.DallevexTyp.Value, s2)
                                s2 = s2 & LeserNameX(DEVICE1.xDevice(x))
                                DeviceX.DeviceDesc = s2
                                DeviceX.IsUdp2Device = False
                                DeviceX.IsUdp3Device = False
                                DeviceX.Port = "19000"

                                rc = ""
                                ' For C1, A_ carries the table device's type and serial, 5 bytes.
                                ' Other types send no payload.
                                If DeviceX.DallevexTyp.Value = "C1" Then
                                    ipc = DEVICE1.xDevice(x).DeviceTyp2.Value & DEVICE1.xDevice(x).DeviceSNr.Value

                                    domcom.Set_EpromAddr(5, -1)
                                    domcom.Set_EpromHexBuf(ipc)

                                Else
                                    ipc = ""

                                End If

                                If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2
                                    s2 = Left(rc, 10)
                                    ' A valid A_ reply is the 10-character prefix plus one status
                                    ' byte, so 12 characters.
                                    If s2 <> s4 _
                                        Or Not Len(rc) = 12 Then
                                        s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                        onlineF.AddToText(s7, 13, False, False)

                                        Exit Do
                                    End If

                                    s2 = Mid$(rc, 11, 2)
                                    i1 = valHexStrB(s2)
                                    B3 = True
                                    If DeviceX.DallevexTyp.Value = "C1" AndAlso (i1 And 64) = 0 Then
                                        ' 2.3. ACM COMM Feedback 2 (Byte 11, Bit 6)
                                        B3 = False
                                    End If
                                    If B3 Then

                                        ' Bit 0, bit 6 for C1, and the bit of value 4 are handled
                                        ' as in the thread pass above.
                                        If (i1 And 1) = 0 Then
                                            B3 = DEVICE1.xDevice(x).OnlineStatus = 0
                                            If Not B3 Then
                                                SetDallevexStatus(x, True)
                                            End If
                                        Else
                                            B3 = DEVICE1.xDevice(x).OnlineStatus <> 0
                                            If Not B3 Then
                                                SetDallevexStatus(x, False)
                                            End If
                                        End If


                                        If (i1 And 4) = 0 AndAlso Not SystemStart Then
                                            '* Leser mit Schlüssel abgleich
                                            CheckDallevexPara(x, ConfigChanged)
                                        End If

                                        If (i1 And 8) Then

                                        Else
                                            ' Wait for CMD_CMD_FBCK
                                        End If
                                    End If

                                    Exit Do

                                End If

                                ' A failed A_ goes on to key renewal only when the copy's
                                ' OnlineStatus is -4 and the reply is the AES error. Any other
                                ' failure, outside start and R1_CmdDone, clears the version for a
                                ' new read.
                                If DeviceX.OnlineStatus <> -4 Then
                                    If SystemStart OrElse R1_CmdDone Then Exit Do
                                    DEVICE1.xDevice(x).DeviceVersion = ""
                                    ReadVersionRequired = True

                                    Exit Do
                                End If

                                If rc <> "Error message: <AES> received.!" Then
                                    If SystemStart OrElse R1_CmdDone Then Exit Do
                                    DEVICE1.xDevice(x).DeviceVersion = ""
                                    ReadVersionRequired = True

                                    Exit Do
                                End If

                                ' The second pass after a renewal never renews again, whatever the
                                ' outcome.
                                If backAfterFirstRec Then Exit Do

                                ' A C1 Dallevex that shares its IP_Adresse with another C1 entry
                                ' is not given a new key here.
                                If DEVICE1.xDevice(x).DallevexTyp.Value = "C1" Then
                                    For idxx = 1 To ActiveDevices
                                        If idxx <> x _
                                            AndAlso DEVICE1.xDevice(idxx).DallevexTyp.Value = "C1" _
                                            AndAlso StrEqual(DEVICE1.xDevice(idxx).IP_Adresse, DEVICE1.xDevice(x).IP_Adresse) Then
                                            Exit Do
                                        End If
                                    Next
                                End If

                                ' AES Key ermitteln
                                i1 = 1
' i1 is reused as the busy retry counter, with up to four I_ attempts one second apart.
uTryAgain:

                                cmd1 = "I_"
                                ' OnlineStatus is reset to -1 on the copy before every attempt, as
                                ' in SetDallevexStatus.
                                DeviceX.OnlineStatus = -1

                                If AESObj Is Nothing Then AESObj = New AES128
                                ' Before each I_ attempt the domcom key buffer is loaded from
                                ' AESObj(True).
                                domcom.THK_SetAESKeyBuf32(AESObj(True), False)

                                If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2
                                    '* Rückgabe: s4

                                ElseIf rc = "Error message: <BSY> received.!" AndAlso i1 < 4 Then
                                    incrI(i1, 1)
                                    pause(1000)
                                    GoTo uTryAgain

                                Else
                                    Exit Do

                                End If

                                If rc <> s4 Then
                                    s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                    onlineF.AddToText(s7, 13, False, False)

                                    Exit Do
                                End If
                                cmd1 = "T_"

                                s1 = ""
                                ' Missing IP data ends the loop before O_ is sent.
                                If Not Get_IPSubnetMaskGateway(DeviceX.DeviceNr, s1) Then

                                    Exit Do

                                End If

                                domcom.Set_EpromAddr(Len(s1) \ 2, -1)
                                domcom.Set_EpromHexBuf(s1)
                                If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2

                                    s2 = s4 & s1

                                    If rc <> s2 Then
                                        s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                        onlineF.AddToText(s7, 13, False, False)
                                    Else
                                        ' Step flags 1 to 4 record T_, K_, the W_ or S_ step and
                                        ' Q_. Each one is set only when its echo matched exactly.
                                        ErrCode(1) = True

                                        cmd1 = "K_"
                                        ' The new key is stored before K_ is sent.
                                        ' WriteDallevex_AESKey writes it to the database and the
                                        ' protocol server file first. A K_ that fails or is not
                                        ' echoed therefore leaves the stored key ahead of the
                                        ' bridge. The loop then still sends O_ at uSendO.
                                        sedl = AESObj.DallevexKey(True, False, "..........")
                                        ' A failed database write skips K_ and the later steps. O_
                                        ' then reports 01 because T_ already succeeded.
                                        If WriteDallevex_AESKey(x, sedl) Then
                                            domcom.Set_EpromAddr(16, -1)
                                            domcom.Set_EpromHexBuf(sedl)
                                            If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2

                                                s2 = s4 & sedl
                                                If rc <> s2 Then
                                                    s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                                    onlineF.AddToText(s7, 13, False, False)
                                                Else
                                                    ErrCode(2) = True

                                                    If DeviceX.DallevexTyp.Value = "C1" Then
                                                        ' The C1 branch reads the Protector key with W_
                                                        ' exactly as CheckDallevexPara does, with the same
                                                        ' 44-character and single-bit checks. Every failure
                                                        ' jumps to uSendO.
                                                        cmd1 = "W_"
                                                        ipc = DEVICE1.xDevice(x).DeviceTyp2.Value & DEVICE1.xDevice(x).DeviceSNr.Value

                                                        domcom.Set_EpromAddr(5, -1)
                                                        domcom.Set_EpromHexBuf(ipc)
                                                        If Not Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2
                                                            GoTo uSendO
                                                        End If

                                                        s2 = s4 & "FF"
                                                        If Left(rc, 12) = s2 And Len(rc) = 44 Then
                                                            s7 = DeviceX.DeviceDesc & " - " & using2S(lg(304), DEVICE1.xDevice(x).DeviceTyp2.Value, DEVICE1.xDevice(x).DeviceSNr.Value)
                                                            onlineF.AddToText(s7, 13, False, False)
                                                            GoTo uSendO
                                                        End If

                                                        Dim btx3 As Boolean = False
                                                        Select Case valHexStrI(Mid(rc, 11, 2))
                                                            Case 1, 2, 4, 8, 16, 32, 64, 128
                                                                ' ok 

                                                            Case Else
                                                                btx3 = True
                                                                ' Not ok

                                                        End Select

                                                        s2 = s4
                                                        If Left(rc, 10) <> s2 Or btx3 _
                                                            Or Not Len(rc) = 44 Then
                                                            s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                                            onlineF.AddToText(s7, 13, False, False)

                                                            GoTo uSendO
                                                        End If

                                                        s5 = Mid(rc, 13)
                                                        If s5 <> DEVICE1.xDevice(x).PRO_AESKey32.Value Then
                                                            s7 = DeviceX.DeviceDesc & " - Protector AES key: " & StringS(".", 16) & " -> " & StringS(".", 16)
                                                            onlineF.AddToText(s7, 9, False, False)

                                                            s2 = EncryptELS2(s5)
                                                            If Not Write_ProAESKey(x, s2) Then
                                                                GoTo uSendO
                                                            End If

                                                            DEVICE1.xDevice(x).PRO_AESKey32.Value = s5
                                                        End If
                                                        ErrCode(3) = True

                                                    Else
                                                        ' Other types get the device assignment written with
                                                        ' S_: type, serial, DlgTyp2 and RS232Para2.
                                                        cmd1 = "S_"
                                                        s5 = ""
                                                        mfn = ""
                                                        Get_DlgTypAndRS232Para(DEVICE1.xDevice(x).DeviceTyp2.Value, s5, mfn)
                                                        btx1 = DEVICE1.xDevice(x).DeviceTyp2.Value & DEVICE1.xDevice(x).DeviceSNr.Value _
                                                            & s5 & mfn

                                                        domcom.Set_EpromAddr(Len(btx1) \ 2, -1)
                                                        domcom.Set_EpromHexBuf(btx1)
                                                        If Not Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2
                                                            GoTo uSendO

                                                        End If

                                                        s2 = s4 & btx1
                                                        If rc <> s2 Then
                                                            s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                                            onlineF.AddToText(s7, 13, False, False)

                                                            GoTo uSendO

                                                        End If
                                                        ErrCode(3) = True

                                                    End If
                                                    ' Q_ is sent here without checking PServIP. The
                                                    ' payload is port then IP, 2 + 8 \ 2 = 6 bytes.
                                                    cmd1 = "Q_"
                                                    s3 = ""
                                                    s6 = ""

                                                    Get_PSrvPortAndIP(s3, s6)

                                                    domcom.Set_EpromAddr(2 + Len(s6) \ 2, -1)
                                                    domcom.Set_EpromHexBuf(s3 & s6)

                                                    If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2

                                                        s2 = s4 & s3 & s6
                                                        If rc <> s2 Then
                                                            s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                                            onlineF.AddToText(s7, 13, False, False)
                                                        Else
                                                            ErrCode(4) = True

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

uSendO:
                                cmd1 = "O_"
                                ' O_ carries 01 when any of the first four steps succeeded, and 00
                                ' otherwise.
                                If ErrCode(1) Or ErrCode(2) Or ErrCode(3) Or ErrCode(4) Then
                                    ipc = hex0(1, 2)
                                Else
                                    ipc = hex0(0, 2)
                                End If

                                domcom.Set_EpromAddr(1, -1)
                                domcom.Set_EpromHexBuf(ipc)
                                If Send_DomCom(DeviceX, cmd1, -1, 2, rc, False) Then ' ELS2
                                    s2 = s4 & ipc
                                    If rc <> s2 Then
                                        s7 = DeviceX.DeviceDesc & " - " & Format2(lg(48), rc)
                                        onlineF.AddToText(s7, 13, False, False)

                                    Else
                                        ErrCode(5) = True
                                    End If

                                End If

                                ' Once K_ was echoed, the new key is used by domcom and by the DC
                                ' threads for this device, even when later steps failed.
                                If ErrCode(2) Then
                                    domcom.THK_SetAESKeyBuf32(sedl, False)
                                    THREADS1_SetAESKeyBuf32(x, sedl, False)
                                End If

                                ' Only a renewal in which all five steps succeeded goes on to a
                                ' second A_ with the new key. Otherwise the device is finished.
                                If Not (ErrCode(1) And ErrCode(2) _
                                    And ErrCode(3) And ErrCode(4) And ErrCode(5)) Then
                                    Exit Do
                                End If

                                ' The socket is closed and a 500 ms pause passes before the loop
                                ' repeats A_. backAfterFirstRec keeps that repeat from starting
                                ' another renewal.
                                onlineF.AddToText(using1S(lg(263), DeviceX.DeviceDesc), 9, False, False)

                                CloseLastSocket()

                                pause(500)

                                backAfterFirstRec = True

                            Loop

                            ' The flag and socket are reset before the next device.
                            backAfterFirstRec = False
                            CloseLastSocket()

                        End If
                    End If

NextDallevex:
                    ' CancelProgram ends the device loop after the current device.
                    If CancelProgram Then Exit For

                Next x
                If Not (AESObj Is Nothing) Then
                    AESObj = Nothing
                End If

                ' The end message, with the same C1 and C0 wording rules as the start message, is
                ' skipped when the run was cancelled.
                If CancelProgram Then
                Else
                    If ProcmdoneBefore Then
                        s4 = lg(269)
                        If Udp2DeviceCnt = Udp4DeviceCnt Then
                            s4 = RenameToRFOrITTNM("C1", s4)
                        End If
                        s4 = RenameToRFOrITTNM("C0", s4)
                        onlineF.AddToText(s4, 2, False, False)

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps the first 14 characters of DX_C3, and the first 10 of them must equal DallevexTyp &amp;
    ''' DallevexSNr. It appends the encrypted key, writes the result back and hands the encrypted key
    ''' to the protocol server file. Returns True only when the database update succeeded.
    ''' </summary>
    Private Function WriteDallevex_AESKey(ByVal dIdx As Integer, _
        ByVal AESKey32 As String) As Boolean

        Dim tb, feld, klausel As String
        Dim AESKeyOld As String
        Dim b10(15) As Byte
        Dim lu1, lu4 As Integer
        Dim s1, s2, s5, s6, rc As String
        Dim b1 As Boolean
        Dim b2 As Boolean

        With DEVICE1.xDevice(dIdx)
            tb = "quadalin.Devices"
            feld = "DX_C3"
            klausel = "where DeviceNr=" & .DeviceNr
            ' When Get_Field reports the read through b1, nothing is written and the result stays
            ' False.
            AESKeyOld = Get_Field(tb, feld, klausel, b1)
            If b1 Then

            Else
                s1 = Mid(AESKeyOld, 1, 14)
                ' A stored value shorter than 14 characters, or one whose first 10 characters
                ' don't equal the type and serial, is logged and not overwritten.
                If Len(s1) <> 14 Then
                    s6 = .DeviceDesc & " - Error reading DallevexData from Database.!"
                    onlineF.AddToText(s6, 13, False, False)

                Else
                    rc = .DallevexTyp.Value & .DallevexSNr.Value

                    If Mid(s1, 1, 10) <> rc Then
                        s6 = .DeviceDesc & " - Error reading DallevexData from Database.!"
                        onlineF.AddToText(s6, 13, False, False)

                    Else
                        ' Key verschlüsseln
                        lu4 = 0
                        ' Two hex characters per byte: lu1 runs 1, 3, …, 31, filling b10(0) to
                        ' b10(15). For example, a key starting "0A" gives b10(0) = &H0A.
                        lu1 = 1
                        Do
                            b10(lu4) = valHexStrB(Mid(AESKey32, lu1, 2))
                            incrI(lu4, 1)
                            lu1 = lu1 + 2
                        Loop Until lu1 > 32

                        Dim tmpAES128 As New AES128
                        ' b10 is read back after Encrypt4, so the hex string built next holds the
                        ' encrypted 16 bytes as 32 characters.
                        tmpAES128.Encrypt4(b10, tmpAES128.ELS2Key, 10)
                        tmpAES128 = Nothing

                        s5 = ""
                        lu1 = 0
                        Do
                            s5 = s5 & hex0(b10(lu1), 2)
                            lu1 = lu1 + 1
                        Loop Until lu1 > 15

                        ' The new DX_C3 value is the kept 14 characters plus the 32-character
                        ' encrypted key, 46 characters in all.
                        s1 = s1 & s5
                        s2 = using1S("update # ", tb)
                        s2 = s2 & using2S("set DX_C3='#' where DeviceNr=#", s1, .DeviceNr)

                        s6 = LeserName50(.DeviceNr, .DeviceTyp1.Value, .LeserNr, .DeviceDesc) & " : "
                        s6 = s6 & "AES-Key=..."

                        ' Only after the update succeeds are the encrypted key and CLS written to
                        ' the PSrv file, and AddPSrvFileAtom and Wait2PSrvFileAtom are called in
                        ' that order.
                        If SQL_ExecUpdateStatement(TBL_LESER, s6, s2, 0, b2, bediener, .DeviceMndt, True) Then
                            '* ELS2 ini datagram
                            WriteEls5PSrvFile(dIdx, s5, "", "")
                            WriteEls5PSrvFile(dIdx, "CLS", "", "")
                            Call AddPSrvFileAtom()
                            Wait2PSrvFileAtom()
                            WriteDallevex_AESKey = True
                        End If

                    End If
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' Maps a device type to the dialogue type and RS232 parameter used in the G_ check and the S_
    ''' payload. Example: type "18" gives "20" and "A2". Any unlisted type gives "02" and "1A".
    ''' </summary>
    Private Sub Get_DlgTypAndRS232Para(ByVal DeviceTyp2 As String, _
        ByRef dlgTyp2 As String, ByRef RS232Para2 As String)

        Select Case DeviceTyp2

            Case "11"
                dlgTyp2 = "03"
                RS232Para2 = "1A"


            Case "15", "32", "34", "36", "3C", "3E", "3F"
                dlgTyp2 = "01"
                RS232Para2 = "42"


            Case "22", "47", "4B", "4F"
                dlgTyp2 = "FF"
                RS232Para2 = "42"


            Case "16"
                dlgTyp2 = "10"
                RS232Para2 = "42"

            Case "18"
                dlgTyp2 = "20"
                RS232Para2 = "A2"

            Case Else
                dlgTyp2 = "02"
                RS232Para2 = "1A"
        End Select

    End Sub

    ''' <summary>
    ''' Produces the PServIP address as eight hex characters and PSrvPort as four, the layout
    ''' compared after R_ and sent with Q_. For example, port 19000 is 4A38 in hex.
    ''' </summary>
    Private Sub Get_PSrvPortAndIP(ByRef portHex4 As String, ByRef ipHex8 As String)
        Dim IpX As New IP_FCT

        ipHex8 = IpX.IpToString4Hex(PServIP)
        IpX = Nothing

        portHex4 = hex0(PSrvPort, 4)

    End Sub

    ''' <summary>
    ''' Builds 24 hex characters of IP, subnet mask and gateway for a device from its database row.
    ''' Returns False when the row can't be read or a conversion raises an error.
    ''' </summary>
    Private Function Get_IPSubnetMaskGateway(ByVal DeviceNr As Integer, _
        ByRef hexIPData24 As String) As Boolean

        Dim tb As String = "quadalin.Devices"
        Dim feld As String = "TCP_HostAdresse,DX_I1,DX_I2"
        Dim klausel As String = "where DeviceNr=" & DeviceNr

        Dim x As Integer
        Dim y As Integer
        Dim rowCnt As Integer
        Dim bx1, bx2 As Boolean
        Dim BinTable(,) As String
        Dim IpFct As IP_FCT
        y = 1
        x = 3
        ' BinTable is sized for one row of three fields, read from index 1.
        ReDim BinTable(y, x)

        If Not ReadXRowsXFields(tb, feld, klausel, "", x, y, BinTable, _
                0, bx1, rowCnt, bx2, 0) Then

            BinTable = Nothing

        Else
            ' Any runtime error in the conversion logs lg(145) with the stored host address and
            ' leaves the result False.
            On Error GoTo uErr1
            Dim IPmask, IPgate, IPx, IPd As String

            IpFct = New IP_FCT
            ' IP1
            IPx = IpFct.Get_RemoteIP(BinTable(1, 1), 0)
            IPmask = IpFct.LongToIP(valI(BinTable(1, 2)))

            IPgate = IpFct.LongToIP(valI(BinTable(1, 3)))


            ' Each address contributes eight hex characters in the order IP, mask, gateway, which
            ' is the layout expected after H_ and written with T_.
            hexIPData24 = IpFct.IpToString4Hex(IPx) & IpFct.IpToString4Hex(IPmask) _
                & IpFct.IpToString4Hex(IPgate)

            Get_IPSubnetMaskGateway = True
uExit:
            IpFct = Nothing
            BinTable = Nothing

            Exit Function

uErr1:
            IPd = lg(145) & ": " & lg(252) & " -> " & BinTable(1, 1)

            onlineF.AddToText(IPd, 12, False, False)

            Resume uExit

        End If

    End Function

    ''' <summary>
    ''' Starts an external program with Shell. When this form was in the foreground, foreground is
    ''' given back to the form afterwards. A nonzero ScreenMousePointer acts as a busy flag: a call
    ''' made while it is set only beeps.
    ''' </summary>
    Public Sub StartProgramm(ByVal f As Form, ByVal xFile As String, _
        ByVal xPara As String, Optional ByVal WithFocus As Boolean = False)
        Dim OnlineWndHndl As Boolean

        If ScreenMousePointer Then
            Beep()
            Exit Sub
        End If


        ScreenMousePointer = 11
        If f.WindowState = FormWindowState.Minimized Then
        Else
            ' The form's handle is compared with the foreground window unless the form is
            ' minimised. In that case no foreground restore happens.
            OnlineWndHndl = (f.Handle.ToInt32 = GetForegroundWindow())
        End If
        On Error GoTo uErr1

        ' The runtime takes the program's folder from this path, so it gets this system's separator.
        xFile = xFile.Replace("\"c, System.IO.Path.DirectorySeparatorChar)

        If WithFocus Then
            Dim prog As Integer
            ' With focus, Shell waits for the program for up to 2000 ms.
            prog = Shell(AddChr34(xFile) & xPara, AppWinStyle.NormalFocus, True, 2000)
        Else
            ' Hier wird im Hintergrund gestartet
            Dim prog As Integer
            ' In the background, Shell returns at once. The pauses give the program time to start,
            ' 400 ms plus 2000 ms when the form was in the foreground, before focus is taken back.
            prog = Shell(AddChr34(xFile) & xPara, AppWinStyle.NormalNoFocus, False, -1)
            pause(400)
            If OnlineWndHndl Then pause(2000)

        End If
uExit:
        ' Both the normal path and the error path come through here, so the busy flag is always
        ' cleared.
        If OnlineWndHndl Then SetForegroundWindow(f.Handle.ToInt32)

        ScreenMousePointer = 0
        Exit Sub
uErr1:
        Dim s1 As String
        ' Error 53 (file not found) gets its own message with the path. Every other error reports
        ' its number and description.
        Select Case Err.Number
            Case 53
                s1 = using1S(lg(250), xFile)
                onlineF.AddToText(s1, 12, False, False)

            Case Else
                s1 = Format2(Err.Number, Err.Description)
                onlineF.AddToText(using2S(lg(251), s1, xFile), 12, False, False)

        End Select
        Resume uExit

    End Sub

    Public Sub Start_ELS5PSRV()
        ' Starte Eigenes Programm

        If Udp2DeviceCnt = 0 AndAlso Udp56DeviceCnt = 0 AndAlso Udp78DeviceCnt = 0 Then
            ' With no Udp2, Udp56 or Udp78 devices, the server isn't started and PServStartSek is
            ' cleared.
            PServStartSek = Nothing
            Exit Sub

        End If


        Dim cmd1 As String
        ' The expected window title includes xLineNr. An existing window with that title means the
        ' server is already running, and no second copy is started.
        cmd1 = "ELS5 PSRV" & xLineNr
        Dim handle1 As Integer

        If FindWindowByEnum(cmd1, handle1, False) Then
            onlineF.AddToText(using1S("<#> is already running", cmd1) & "...", 9, True, False)

        ElseIf IDE_ACTIVE Then
            onlineF.AddToText(using1S("<#> will not be started, because IDE_ACTIVE.!", cmd1) & "...", 12, True, False)
        Else
            onlineF.AddToText(using1S(lg(249), cmd1) & "...", 9, False, False)

            ' The server is started minimised, with /debugmode added in debug mode, in the
            ' background.
            cmd1 = " /min"
            If DebugOn Then cmd1 = cmd1 & " /debugmode"
            StartProgramm(onlineF, AppDir & "els5psrv.exe", cmd1, False)

            ' The extra second is waited only when Udp56 or Udp78 devices exist. PServStartSek
            ' then records the start time.
            If Udp56DeviceCnt > 0 OrElse Udp78DeviceCnt > 0 Then pause(1000)

            PServStartSek = TagesSekNow()
        End If

    End Sub

End Module
