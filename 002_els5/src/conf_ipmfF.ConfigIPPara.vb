' Reads and, where needed, rewrites a device's 'ServiceMaster' routing record over RF or UDP. For
' ACM-RFNM setups it also checks the device's own routing entry and that entry's interface data.
' SetDevice_ConfigIPParaAndSetSync sends L2* with index byte 01, parses the hex reply into RTI_1
' and keeps the raw record in RTI_1_retinfo. It then writes a patched record back with K2* when
' the interface byte or address differs from the target. SetDevice_PSrvIPPara depends on that
' earlier read, since it reuses RTI_1, RTI_1_retinfo and AcmRFNM_HostIP4P2, so it must run
' afterwards. Both return False on a failed send or runtime error and set NewInitRequired when a
' new initialisation is asked for.
Partial Friend Class conf_ipmfF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Points the service-master record at the PSRV address. Returns True when the record already
    ''' matches or was written, and also when a failed write on an ACM-RFNM setup is answered Yes;
    ''' returns False on a failed device count, a runtime error, or a failed write the user does not
    ''' accept.
    ''' </summary>
    Private Function SetDevice_PSrvIPPara(ByVal DallevexPara As String, ByRef ConfigMsg As String, ByRef NewInitRequired As Boolean) As Boolean
        Dim Msg1 As String
        Dim SlowCmd As String
        Dim Answer As String
        Dim Msg As String
        Dim ServiceMaste As String
        Dim objectDevice As Integer
        Dim IPAddress As String
        Dim IPPort As String
        Dim ReturnError As Boolean
        Const ProcName As String = "SetDevice_PSrvIPPara"
        Dim Msg2 As String = ""

        On Error GoTo ErrorHandler
        Dim NETWORK_IP As String
        Dim portNr As String
        Dim ReaderCom As String
        Dim IPNr As Integer
        ' In RF mode the address and port stay empty for Send_DomCom, and log lines get no
        ' NETWORK_IP prefix.
        If IsRFIPConfig Then
            ReaderCom = "RF:"
            NETWORK_IP = ""
            IPAddress = ""
            IPPort = ""
        Else
            ReaderCom = "UDP:"
            NETWORK_IP = LocalHostIP & " -> " & device.IP_Adresse & ":" & CStr(UDP_DevicePort) & " - "
            IPAddress = device.IP_Adresse
            IPPort = CStr(UDP_DevicePort)
        End If

        '* Adresse Lesen nur für Anzeige
        Msg = Using2S("(# Get <#> IP data)", ReaderCom, "ELS5 PSRV")
        Msg1 = NETWORK_IP & Msg
        AddList(Msg1, False)

        ' RTI_1(9) holds 12 hex characters, 8 for the IPv4 address and 4 for the port;
        ' "C0A8010A1F90" splits into "C0A8010A" and "1F90". These values come from the earlier L2*
        ' read, not from a new query.
        IPNr = valHexStrI(Mid(RTI_1(9), 1, 8))
        ServiceMaste = IPF.LongToIP(CLng(IPNr))
        portNr = CStr(valHexStrI(Mid(RTI_1(9), 9, 4)))
        Msg1 = ">>>> " & Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
        AddList(Msg1, False)

        If DeviceTyp = "2D" OrElse DeviceTyp = "6D" Then
            ' For types 2D and 6D a failed count returns False before anything is sent, and a
            ' count of 0 clears the saved host so the LineData target is used below.
            objectDevice = AcmRFNM.Get_AcmRFNM_DeviceCountX(device.DeviceNr, ReturnError)
            If ReturnError Then
                Return False
            End If
            If objectDevice = 0 Then AcmRFNM_HostIP4P2 = ""
        End If

        Dim NewMaster2 As String
        If DeviceTyp = "2D" OrElse DeviceTyp = "6D" Then
            ' Only a full 12-character value (8 address digits plus 4 port digits) saved by the
            ' earlier read is restored; an empty or shorter one falls back to LineData.
            If AcmRFNM_HostIP4P2.Length = 12 Then
                NewMaster2 = AcmRFNM_HostIP4P2
            Else
                NewMaster2 = LineData.ipHex8 & LineData.portHex4
            End If
        Else
            NewMaster2 = LineData.ipHex8 & LineData.portHex4
        End If

        '* Wenn IP nicht als Service-Master gesetzt, dann umsetzen
        If RTI_1(8) <> "03" OrElse RTI_1(9) <> NewMaster2 Then

            ' DallevexPara carries 2 characters of device type followed by 8 characters of serial.
            Dim hexDevType As String = Mid(DallevexPara, 1, 2)
            Dim HiLoSnr2 As String = Mid(DallevexPara, 3, 8)

            Msg = Using2S("(# Set <#> IP data)", ReaderCom, "ELS5 PSRV")
            Msg1 = NETWORK_IP & Msg
            AddList(Msg1, False)
            SlowCmd = "K2*"

            ' Patches the raw record kept from the L2* read: positions 91-92 hold the interface
            ' byte, 93-104 the interface data (address and port).
            Mid(RTI_1_retinfo, 91, 2) = "03"
            Mid(RTI_1_retinfo, 93, 12) = NewMaster2
            ' The leading index byte 01 makes K2* write the same record that L2* read.
            Answer = hex0(1, 2) & RTI_1_retinfo
            Dim DatLen As Byte
            ' Two hex characters make one byte, masked into the Byte range; a 184-character record
            ' plus the "01" prefix gives 186 characters and DatLen 93.
            DatLen = Len(Answer) \ 2 And 255
            domcom5e.Set_DataAddr(DatLen, -1)
            domcom5e.Set_DataHexBuf(Answer)
            ' On failure the error is logged and control goes to ResExit, where an ACM-RFNM setup
            ' may still turn the result into True.
            If Send_DomCom(IPAddress, IPPort, hexDevType, HiLoSnr2, DeviceDesc, SlowCmd, -2, 2, False, Msg2) = False Then
                Msg1 = Format2("ERROR " & Msg, Msg2)
                AddList(Msg1, True)
                GoTo ResExit
            End If

            IPNr = valHexStrI(Mid(NewMaster2, 1, 8))
            ServiceMaste = IPF.LongToIP(CLng(IPNr))
            portNr = CStr(valHexStrI(Mid(NewMaster2, 9, 4)))
            Msg1 = ">>>> " & Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
            AddList(Msg1 & " -> " & LG(9), False)
            AddList(StringS("-", 150), False)

            ' With a redirected port the new address is only logged, not added to ConfigMsg.
            If Not PortRedirected Then ConfigMsg = AddByVbCrLf(ConfigMsg, Msg1)
        Else
            Msg1 = Using1S(LG(185), LineData.ip) & " / " & Using1I(LG(186), LineData.PSrvPort)
            AddList(Msg1 & " -> " & LG(9), False)
            AddList(StringS("-", 150), False)
        End If
        SetDevice_PSrvIPPara = True
        Exit Function

' Reached after a failed write or a runtime error. Only with ACM-RFNM assigned does a Yes answer
' set NewInitRequired and return True; every other path leaves the default False.
ResExit:

        If AcmRFNM_Assigned Then
            Msg1 = RenameIfRFOrITTNM(DeviceTyp2, LG(1322))
            If MsgBox1(Msg1, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                NewInitRequired = True
                DallevexPara = Mid(DallevexPara, 1, 10)
                SetDevice_PSrvIPPara = True
                Exit Function
            End If
        End If

        Exit Function
ErrorHandler:
        ' After the message is shown, execution resumes at ResExit, so the new-initialisation
        ' prompt still applies.
        Display_ErrMsg(Err(), Me.Name, ProcName, "", False)
        Resume ResExit
    End Function

    ''' <summary>
    ''' Reads routing record 01, sets it to the target service master unless ConfigViaPSRV defers
    ''' that, and for ACM-RFNM checks the device routing entry and its interface data. Returns True
    ''' on success or when a missing device entry asks for a new initialisation, otherwise False.
    ''' </summary>
    Private Function SetDevice_ConfigIPParaAndSetSync(ByRef DallevexPara As String, ByRef ConfigMsg As String, ByRef NewInitRequired As Boolean) As Boolean
        Dim Msg As String
        Dim Msg1 As String
        Dim Msg2 As String
        Dim SlowCmd As String
        Dim CmdTel As String
        Dim Answer As String
        Dim RoutingIsOK As Boolean
        Dim HexSnr As String
        Dim SnrGrpDev As String
        Dim DeviceId As String
        Dim IPAdr As String
        Dim IPPort As String
        Dim IPNr As Integer
        Dim ServiceMaste As String
        Dim portNr As String
        Dim RoutInfoFoundOnIdx As Integer
        Dim ReaderCom As String
        Dim NETWORK_IP As String

        Const ProcName As String = "SetDevice_ConfigIPParaAndSetSync"
        On Error GoTo ErrorHandler
        If IsRFIPConfig Then
            ReaderCom = "RF:"
            NETWORK_IP = ""
            IPAdr = ""
            IPPort = ""
        Else
            ReaderCom = "UDP:"
            If AcmRFNM_Assigned Then
                NETWORK_IP = LocalHostIP & " -> " & IPDevice.IP_Addr & ":" & CStr(UDP_DevicePort) & " - "
                IPAdr = IPDevice.IP_Addr
            Else
                NETWORK_IP = LocalHostIP & " -> " & IPDevice.IP_Addr & ":" & CStr(UDP_DevicePort) & " - "
                IPAdr = IPDevice.IP_Addr
            End If
            IPPort = CStr(UDP_DevicePort)
        End If

        Msg2 = ""
        ' DeviceId only labels the routing-entry log messages.
        DeviceId = DeviceTyp2 & "." & DeviceSNr

        '* Adresse Lesen nur für Anzeige
        If AcmRFNM_Assigned Then
            Msg = Using1S("(# Get <ACM-RFNM> 'ServiceMaster' routing info)", ReaderCom)
        Else
            Msg = Using2S("(# Get <#> 'ServiceMaster' routing info)", ReaderCom, DeviceDesc)
        End If
        Msg1 = NETWORK_IP & Msg
        AddList(Msg1, False)

        ' A one-byte payload 01 selects the service-master routing record for the L2* read.
        SlowCmd = "L2*"
        CmdTel = hex0(1, 2)
        domcom5e.Set_DataAddr(1, -1)
        domcom5e.Set_DataHexBuf(CmdTel)

        ' DallevexPara starts with 2 characters of device type, followed by 8 characters of serial.
        SnrGrpDev = Mid(DallevexPara, 1, 2)
        HexSnr = Mid(DallevexPara, 3, 8)

        ' A failed read exits with the default False, before RTI_1 is changed.
        If Send_DomCom(IPAdr, IPPort, SnrGrpDev, HexSnr, DeviceDesc, SlowCmd, -2, 2, False, Msg2) = False Then
            Msg1 = "ERROR " & Format2(Msg, Msg2)
            AddList(Msg1, True)
            Exit Function
        End If

        ' The raw reply is kept so SetDevice_PSrvIPPara can patch and resend it later.
        RTI_1_retinfo = Msg2

        ' Fixed 1-based hex positions: 1-2 type, 3-10 serial, 11-74, 75-82, 83-88 flags, 89-90,
        ' 91-92 interface, 93-104 interface data, 105-168, 169-176, 177-184. Fields 3, 11 and 12
        ' are byte-swapped with HexStringHiLo, and field 3 is turned into a decimal string.
        RTI_1(0) = Mid(Msg2, 1, 2)
        RTI_1(1) = Mid(Msg2, 3, 8)
        RTI_1(2) = Mid(Msg2, 11, 64)
        RTI_1(3) = CStr(valHexStrI(HexStringHiLo(Mid(Msg2, 75, 8))))
        RTI_1(4) = Mid(Msg2, 83, 2)                     'Request Crypto
        RTI_1(5) = Mid(Msg2, 85, 2)                     'Request Signature Exchange
        RTI_1(6) = Mid(Msg2, 87, 2)                     'Request Nonce Exchange
        RTI_1(7) = Mid(Msg2, 89, 2)
        RTI_1(8) = Mid(Msg2, 91, 2)
        RTI_1(9) = Mid(Msg2, 93, 12)
        RTI_1(10) = Mid(Msg2, 105, 64)
        RTI_1(11) = HexStringHiLo(Mid(Msg2, 169, 8))
        RTI_1(12) = HexStringHiLo(Mid(Msg2, 177, 8))

        Dim HexText As String
        HexText = Mid(RTI_1(9), 1, 8)
        IPNr = valHexStrI(HexText)
        ServiceMaste = IPF.LongToIP(CLng(IPNr))
        HexText = Mid(RTI_1(9), 9, 4)
        portNr = CStr(valHexStrI(HexText))

        If DO_DEBUGMODE Then
            Msg1 = ">>>> " & Using2S("ServiceMaster=#.#", RTI_1(0), RTI_1(1)) & " / "
            Msg1 = Msg1 & Using1S("Crypto/Signature/Nonce=#", RTI_1(4) & "/" & RTI_1(5) & "//" & RTI_1(6)) & " / "
            Msg1 = Msg1 & "Interface(Data)=" & RTI_1(8) & " (" & RTI_1(9) & ")"
            AddList(Msg1, False)
            Msg1 = ">>>> " & Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
            AddList(Msg1, False)
        End If

        ' The target is LineData's address and port in RF mode or without ACM-RFNM; with ACM-RFNM
        ' it is the local host IP plus UDP_DevicePort as 4 hex digits.
        Dim NewMaster As String
        If IsRFIPConfig Then
            NewMaster = LineData.ipHex8 & LineData.portHex4
        ElseIf Not AcmRFNM_Assigned Then
            NewMaster = LineData.ipHex8 & LineData.portHex4
        Else
            ServiceMaste = LocalHostIP
            portNr = CStr(UDP_DevicePort)
            NewMaster = IPF.IpToString4Hex(ServiceMaste) & hex0(valI(portNr, False), 4)
        End If

        ' For 2D and 6D the address found before any overwrite is remembered for
        ' SetDevice_PSrvIPPara, and a mismatch with the target marks the port as redirected.
        If SnrGrpDev = "2D" OrElse SnrGrpDev = "6D" Then
            AcmRFNM_HostIP4P2 = RTI_1(9)
            If AcmRFNM_HostIP4P2 <> NewMaster Then
                PortRedirected = True
            End If
        End If

        ' With ConfigViaPSRV nothing is written here; the read address is only logged and
        ' SetDevice_PSrvIPPara does the change.
        If ConfigViaPSRV Then
            '*  wird jetzt per PSRV gemacht
            HexText = Mid(RTI_1(9), 9, 4)
            portNr = CStr(valHexStrI(HexText))
            HexText = Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
            AddList(HexText & " -> " & LG(9), False)
            AddList(StringS("-", 150), False)

        ElseIf RTI_1(8) <> "03" OrElse RTI_1(9) <> NewMaster Then
            If AcmRFNM_Assigned Then
                Msg = Using1S("(# Set <ACM-RFNM> 'ServiceMaster' routing info)", ReaderCom)
            Else
                Msg = Using2S("(# Set <#> 'ServiceMaster' routing info)", ReaderCom, DeviceDesc)
            End If
            Msg1 = NETWORK_IP & Msg
            AddList(Msg1, False)

            SlowCmd = "K2*"

            '* Link Setzen auf LOCAL MASTERSRV
            Mid(Msg2, 91, 2) = "03"
            Mid(Msg2, 93, 12) = NewMaster
            RTI_1(8) = "03"
            RTI_1(9) = NewMaster
            RTI_1_retinfo = Msg2
            Answer = hex0(1, 2) & Msg2
            Dim DatLen As Byte
            DatLen = Len(Answer) \ 2 And 255
            domcom5e.Set_DataAddr(DatLen, -1)
            domcom5e.Set_DataHexBuf(Answer)

            ' Send_DomCom replaces Msg2 with its reply or error text, but RTI_1_retinfo already
            ' holds the patched record.
            If Send_DomCom(IPAdr, IPPort, SnrGrpDev, HexSnr, DeviceDesc, SlowCmd, -2, 2, False, Msg2) = False Then
                Msg1 = "ERROR " & Format2(Msg, Msg2)
                AddList(Msg1, True)
                Exit Function
            End If
            HexText = Mid(NewMaster, 1, 8)
            IPNr = valHexStrI(HexText)
            ServiceMaste = IPF.LongToIP(CLng(IPNr))
            HexText = Mid(NewMaster, 9, 4)
            portNr = CStr(valHexStrI(HexText))
            Msg1 = ">>>> " & Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
            ' A device on a line, or sharing an IP with one, counts as redirected and stays out of
            ' ConfigMsg; otherwise ConfigMsg gets the new address except for types 2D and 6D.
            If device.LineNr > 0 OrElse DoubleIpAddrLineNr > 0 Then
                AddList(Msg1, False)
                AddList(StringS("-", 150), False)
                PortRedirected = True
            Else
                AddList(Msg1, False)
                AddList(StringS("-", 150), False)
                If Not (SnrGrpDev = "2D" OrElse SnrGrpDev = "6D") Then
                    ConfigMsg = AddByVbCrLf(ConfigMsg, Msg1)
                End If
            End If

        Else
            HexText = Using1S(LG(185), ServiceMaste) & " / " & Using1S(LG(186), portNr)
            AddList(HexText & " -> " & LG(9), False)
            AddList(StringS("-", 150), False)
        End If

        If AcmRFNM_Assigned Then

            '* Adresse Lesen nur für Anzeige
            Msg = Using1S("(# Get <ACM-RFNM> device routing info)", ReaderCom)
            Msg1 = NETWORK_IP & Msg
            AddList(Msg1, False)

            Dim tmp_other As String = ""
            ' The search returns the entry's index, a found flag and its raw record; a False
            ' result exits with False.
            If Not Search_DeviceRoutingInfo(SnrGrpDev, HexSnr, DeviceDesc, 3, RoutInfoFoundOnIdx, RoutingIsOK, tmp_other) Then Exit Function

            If RoutingIsOK Then
                If DO_DEBUGMODE Then
                    Msg1 = Using2S("Routing entry device: # found on index: #", DeviceId, CStr(RoutInfoFoundOnIdx))
                    AddList(Msg1, False)
                End If
            Else
                ' If the device entry is missing, this asks for a new initialisation and returns
                ' True. DallevexPara is cut to the 10 characters of type and serial.
                Msg2 = Using1S("Routing entry device: # not found.!", DeviceId)
                Msg1 = "ERROR " & Format2(Msg, Msg2)
                AddList(Msg1, False)
                AddList(StringS("-", 150), False)
                DallevexPara = Mid(DallevexPara, 1, 10)
                NewInitRequired = True
                SetDevice_ConfigIPParaAndSetSync = True
                Exit Function
            End If

            ' The device record uses the same layout as the service-master record parsed into
            ' RTI_1.
            RTI_2(0) = Mid(tmp_other, 1, 2)
            RTI_2(1) = Mid(tmp_other, 3, 8)
            RTI_2(2) = Mid(tmp_other, 11, 64)
            RTI_2(3) = CStr(valHexStrI(HexStringHiLo(Mid(tmp_other, 75, 8))))
            RTI_2(4) = Mid(tmp_other, 83, 2)                     'Request Crypto
            RTI_2(5) = Mid(tmp_other, 85, 2)                     'Request Signature Exchange
            RTI_2(6) = Mid(tmp_other, 87, 2)                     'Request Nonce Exchange
            RTI_2(7) = Mid(tmp_other, 89, 2)
            RTI_2(8) = Mid(tmp_other, 91, 2)
            RTI_2(9) = Mid(tmp_other, 93, 12)
            RTI_2(10) = Mid(tmp_other, 105, 64)
            RTI_2(11) = HexStringHiLo(Mid(tmp_other, 169, 8))
            RTI_2(12) = HexStringHiLo(Mid(tmp_other, 177, 8))

            If DO_DEBUGMODE Then
                Msg1 = ">>>> " & Using2S("Device=#.#", RTI_2(0), RTI_2(1)) & " / "
                Msg1 = Msg1 & Using1S("Crypto/Signature/Nonce=#", RTI_2(4) & "/" & RTI_2(5) & "//" & RTI_2(6)) & " / "
                Msg1 = Msg1 & "Interface(Data)=" & RTI_2(8) & " (" & RTI_2(9) & ")"
                AddList(Msg1, False)
            End If
            '*** Schnittstellenwerte checken
            Dim NewInterfaceData As String = str0(DOMCOM1.RF_OnlineChannel, 2) & "00" & Mid(DeviceSNr, 7, 2) & Mid(DeviceSNr, 5, 2) & "0000"
            If RTI_2(8) <> "00" OrElse RTI_2(9) <> NewInterfaceData Then
                Msg = Using2S("(# Set <#> InterfaceData)", ReaderCom, DeviceDesc)
                Msg1 = NETWORK_IP & Msg
                AddList(Msg1, False)
                SlowCmd = "K2*"

                '* Interface Adresse Setzen auf "00" + DeviceSerial
                Mid(tmp_other, 91, 2) = "00"
                Mid(tmp_other, 93, 12) = NewInterfaceData
                ' The write goes to the index where the device entry was found, not to 01.
                Answer = hex0(RoutInfoFoundOnIdx, 2) & tmp_other
                Dim DatLen As Byte
                DatLen = Len(Answer) \ 2 And 255
                domcom5e.Set_DataAddr(DatLen, -1)
                domcom5e.Set_DataHexBuf(Answer)

                If Send_DomCom(IPAdr, IPPort, SnrGrpDev, HexSnr, DeviceDesc, SlowCmd, -2, 2, False, Msg2) = False Then
                    Msg1 = "ERROR " & Format2(Msg, Msg2)
                    AddList(Msg1, True)
                    Exit Function
                End If

                Msg1 = ">>>> " & Using1S("Interface=#", "00") & " / " & Using1S("InterfaceData=#", NewInterfaceData)
                AddList(Msg1, False)
                ConfigMsg = AddByVbCrLf(ConfigMsg, Msg1)

            Else
                Msg1 = Using1S("Interface=#", RTI_2(8)) & " / " & Using1S("InterfaceData=#", RTI_2(9))
                AddList(Msg1 & " -> " & LG(9), False)
            End If
            AddList(StringS("-", 150), False)
        End If

        If AcmRFNM_Assigned Then
            AddList(StringS("-", 150), False)
        End If

        SetDevice_ConfigIPParaAndSetSync = True
        Exit Function

ResExit:
        Exit Function

ErrorHandler:
        ' After the message is shown, ResExit leaves the default False as the result.
        Display_ErrMsg(Err(), Me.Name, ProcName, "", False)
        Resume ResExit
    End Function

End Class
