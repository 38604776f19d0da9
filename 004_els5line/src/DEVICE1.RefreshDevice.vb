' Reloads a reader's configuration row from the database into a CONFIG.DeviceType record, then
' pushes that data out to the comm layers. Refresh_Device decides the reader's family from column
' 15 and, when the reader is online, starts configuration programming and installs or clears its
' AES key material in domcom, domcom5e, THREADS1 and the PSrv file. Refresh2_Device and
' Refresh3_Device look up a reader's slot in xDevice by DeviceNr. They send multi-function readers
' (flagged UDP56 or UDP78 by Refresh_Device) to SetMFDeviceSync and all others to
' SetDallevexStatus or CheckDallevexPara. They only read the shared xDevice array and do not write
' the copy they take back.
Partial Module DEVICE1
    ''' <summary>
    ''' Reloads one reader's row from quadalin.VDevices into xdev and refreshes its keys and
    ''' type-specific setup. It returns False only when the read fails or a type-specific step stops
    ''' it. When no row matches, it returns True and leaves xdev unchanged.
    ''' </summary>
    Private Function Refresh_Device(ByRef xdev As CONFIG.DeviceType, Optional ByVal DeviceIsOnline As Boolean = True) As Boolean
        Dim actLeserName As String
        'now request current device para's
        Dim txt As String
        Dim TABLE_Name As String
        Dim XFields As String
        Dim XValues(,) As String
        Dim wXWhere As String
        Dim wXEnd As String
        Dim wXSize As Integer
        Dim wXFields As Integer
        Dim udxBuf As String
        Dim neuLeserName As String
        Dim RowCnt As Integer
        Dim NoData As Boolean
        Dim wRes As Boolean
        Dim AESKeyStr As String = ""
        Dim AESKeyBin As String = ""
        Dim hBuf32 As String = ""
        Dim pCnt As Boolean

        ' Taken before the row is reloaded so it can be compared with the new name further down
        ' and the change logged.
        actLeserName = LeserNameX(xdev)
        txt = using1S(lg(154), actLeserName)
        onlineF.AddToText(txt, 9, False, False)
        txt = vbTab & lg(155)
        onlineF.AddToText(txt, 2, False, False)
        TABLE_Name = "quadalin." & "VDevices"
        XFields = "DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,ZE_Buchung,SP_EreigLogs,SP_Ereignis,Max_Transponder,MandantNr,DX_S1,FTagKalenderNr,DX_I4,DX_C1,DX_S0,DX_C3"
        ' DeviceNr is appended unquoted, so DeviceNr 7 gives "where DeviceNr=7".
        wXWhere = "where DeviceNr=" & xdev.DeviceNr
        wXEnd = ""
        ' Only one row is asked for; every later read uses row 1 of XValues.
        wXSize = 1
        wXFields = 16
        ReDim XValues(wXSize, wXFields)
        ' Column n of row 1 holds the nth name in XFields, so 14 is DX_C1, 15 is DX_S0 (the family
        ' code) and 16 is DX_C3 (type, serial and key data).
        wRes = ReadXRowsXFields(TABLE_Name, XFields, wXWhere, wXEnd, wXFields, wXSize, XValues, IGNORE_ROWNOTFOUND, False, RowCnt, NoData, 0)
        If Not wRes Then
            ' Each exit releases the result array before returning.
            XValues = Nothing
            Refresh_Device = False
            Exit Function
        End If
        If RowCnt > 0 Then
            ' PRO_AESKey32 is decrypted from DX_C1 only for family "4" with exactly 32 characters;
            ' every other case gets 32 "0" characters.
            xdev.IsUdp4Device = (XValues(1, 15) = "4")
            If xdev.IsUdp4Device Then
                If Len(XValues(1, 14)) = 32 Then
                    xdev.PRO_AESKey32.Value = DecryptELS2(XValues(1, 14))
                Else
                    xdev.PRO_AESKey32.Value = StringS("0", 32)
                End If
            Else
                xdev.PRO_AESKey32.Value = StringS("0", 32)
            End If

            ' The old flags must be saved before they are overwritten: the counters below and the
            ' key-clearing branch depend on the change.
            Dim oldIsUdp2Device As Boolean = xdev.IsUdp2Device
            Dim oldIsUdp3Device As Boolean = xdev.IsUdp3Device

            ' Family "4" also counts as UDP2, so those readers take the UDP2/UDP3 key path and its
            ' 46-character key rule.
            xdev.IsUdp2Device = (XValues(1, 15) = "2") Or xdev.IsUdp4Device
            xdev.IsUdp3Device = (XValues(1, 15) = "3")
            xdev.AddOnInfo = valI(XValues(1, 13))
            xdev.FTagKalenderNr = valI(XValues(1, 12))
            xdev.DeviceSNr.Value = str0S(XValues(1, 1), 8)
            xdev.LeserNr = XValues(1, 2)
            xdev.IP_Adresse = XValues(1, 3)
            xdev.Port = XValues(1, 4)
            xdev.DeviceDesc = XValues(1, 5)
            xdev.ZE_Buchung = valI(XValues(1, 6))
            String1ToArray(XValues(1, 7), xdev.SP_EreigLogs, 15)
            String1ToArray(XValues(1, 8), xdev.SP_Ereignis, 255)
            xdev.Max_Transponder = valI(XValues(1, 9))
            xdev.DeviceMndt = valI(XValues(1, 10))

            neuLeserName = LeserNameX(xdev)
            If actLeserName <> neuLeserName Then
                txt = vbTab & using1S(lg(156), neuLeserName)
                onlineF.AddToText(txt, 2, False, False)
            End If

            ' These two fields are reset on every refresh and are not read from the row.
            xdev.Wochentag = 0
            xdev.IO_Description = ""
            ' The counters rise only when a flag turns on, so refreshing a reader that already had
            ' the flag does not count it twice; this routine never lowers them.
            If (xdev.IsUdp2Device) AndAlso Not (oldIsUdp2Device) Then
                incrI(Udp2DeviceCnt, 1)
            End If
            If (xdev.IsUdp3Device) AndAlso Not (oldIsUdp3Device) Then
                incrI(Udp3DeviceCnt, 1)
            End If
            If (DeviceIsOnline) Then        'io-setup
                Dim ProgOk As Boolean
                Dim ConfigNr As Integer
                Dim tNr As Integer
                Dim ProgChanged As Boolean
                Dim oldIsUdp56Device As Boolean
                Dim oldIsUdp78Device As Boolean
                Select Case xdev.DeviceTyp2.Value
                    Case "11", "13", "16"
                        ' DX_S1 holds the wanted transponder configuration; programming starts
                        ' only when it differs from the stored TransponderCfg.
                        tNr = valI(XValues(1, 11))
                        If xdev.TransponderCfg <> tNr Then
                            Call Prog_tTyp2_Config(xdev.DeviceNr)           'start at once ...
                        End If
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        ' Get_SPS_ConfigNr also sets ProgOk; when it comes back True the refresh
                        ' stops with False before any key handling.
                        ConfigNr = Get_SPS_ConfigNr(xdev.DeviceTyp2.Value, xdev.DeviceNr, ProgOk)
                        If ProgOk Then
                            XValues = Nothing
                            Refresh_Device = False
                            Exit Function
                        Else
                            If xdev.SPS_ConfigNr <> ConfigNr Then
                                Call Prog_SPS_Config(xdev.DeviceNr, True)            'start at once ...
                            End If
                        End If
                    Case "17"
                        ' If the IO assignment cannot be read, the refresh ends with False.
                        If Not Get_KDS_IO_ZE_Zuordnung(xdev) Then
                            XValues = Nothing
                            Refresh_Device = False
                            Exit Function
                        End If
                    Case "18"
                        ' EpromType is compared with the raw DX_C1 text, and programming starts
                        ' only when they differ.
                        If xdev.EpromType <> XValues(1, 14) Then
                            Call Prog_SPS_Config(xdev.DeviceNr, False)            'start at once ...
                        End If
                    Case "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71"
                        ' Saved before the reset so the UDP56/UDP78 counters below fire only when
                        ' a flag turns on.
                        oldIsUdp56Device = xdev.IsUdp56Device
                        oldIsUdp78Device = xdev.IsUdp78Device

                        xdev.IsUdp56Device = False
                        xdev.IsUdp78Device = False

                        Dim udpMFI As Integer
                        ' DX_S0 doubles as the multi-function index: for example "6" gives 6, so
                        ' IsUdp56Device is set; values other than 5 to 8 leave both flags False.
                        udpMFI = valI(XValues(1, 15))
                        xdev.UdpMFIndex = udpMFI
                        Select Case udpMFI
                            Case 5, 6 ' UDP5-, UDP56-Device
                                xdev.IsUdp56Device = True
                            Case 7, 8 ' UDP7-, UDP78-Device
                                xdev.IsUdp78Device = True
                        End Select

                        ' ProgChanged sends multi-function types to the key path below, and all
                        ' other types to the dallevex path.
                        ProgChanged = True

                    Case Else
                        ' -1 marks a reader that has no multi-function index.
                        xdev.UdpMFIndex = -1
                        xdev.IsUdp56Device = False
                        xdev.IsUdp78Device = False

                        ProgChanged = False
                End Select

                ' CheckForMsg is chosen from the type alone; the UDP2/UDP3 and multi-function
                ' paths below reset it to 0, so a non-UDP2/UDP3 reader of type "14" keeps 2.
                Select Case xdev.DeviceTyp2.Value
                    Case "11", "12", "13"
                        xdev.CheckForMsg = 3
                    Case "14", "15", "16", "18", "22", "32", "34", "36"
                        xdev.CheckForMsg = 2
                    Case "3C", "3E", "3F", "47", "4B", "4F"
                        xdev.CheckForMsg = 2
                    Case "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71"
                        xdev.CheckForMsg = 0
                    Case Else
                        xdev.CheckForMsg = 0
                End Select

                If ProgChanged Then
                    ' domcom5e's shared key fields are filled for this reader index in the
                    ' 74-character case below.
                    domcom5e.ACM_RFNM_SharedKeyIndex = xdev.Index
                    If (xdev.IsUdp56Device) AndAlso Not (oldIsUdp56Device) Then
                        incrI(Udp56DeviceCnt, 1)
                    End If
                    If (xdev.IsUdp78Device) AndAlso Not (oldIsUdp78Device) Then
                        incrI(Udp78DeviceCnt, 1)
                    End If
                    ' A 74-character DX_C3 splits as characters 1-2 type, 3-10 serial and 11-74
                    ' the 64-character binary key; the key string comes from DX_C1 starting at
                    ' character 25.
                    If xdev.IsUdp56Device AndAlso XValues(1, 16).Length = 74 Then
                        xdev.DallevexTyp.Value = Mid(XValues(1, 16), 1, 2)
                        xdev.DallevexSNr.Value = Mid(XValues(1, 16), 3, 8)
                        udxBuf = Mid(XValues(1, 16), 3, 8)  'Serial
                        domcom5e.ACM_RFNM_SNrBuf8 = udxBuf
                        AESKeyBin = Mid(XValues(1, 16), 11, 64)  'KeyBin
                        domcom5e.ACM_RFNM_SharedKeyBuf64 = AESKeyBin
                        AESKeyStr = Mid(XValues(1, 14), 25, 64)  'KeyStr
                        ' Every PSrv write in this routine uses the same three steps: the data
                        ' entry, a "CLS" entry, then AddPSrvFileAtom.
                        WriteEls5PSrvFile(xdev.Index, AESKeyBin, AESKeyStr, udxBuf)
                        WriteEls5PSrvFile(xdev.Index, "CLS", "", "")
                        AddPSrvFileAtom()
                    ElseIf xdev.IsUdp78Device AndAlso XValues(1, 16).Length = 10 Then
                        xdev.DallevexTyp.Value = Mid(XValues(1, 16), 1, 2)
                        xdev.DallevexSNr.Value = Mid(XValues(1, 16), 3, 8)
                        AESKeyBin = StringS("7", 64)
                        AESKeyStr = Mid(XValues(1, 14), 25, 64)
                        WriteEls5PSrvFile(xdev.Index, AESKeyBin, AESKeyStr, "")
                        WriteEls5PSrvFile(xdev.Index, "CLS", "", "")
                        AddPSrvFileAtom()
                    Else
                        ' A UDP56 reader with only 10 characters gets its type and serial but no
                        ' key; "F" filler marks an unknown type and serial.
                        If xdev.IsUdp56Device AndAlso XValues(1, 16).Length = 10 Then
                            xdev.DallevexTyp.Value = Mid(XValues(1, 16), 1, 2)
                            xdev.DallevexSNr.Value = Mid(XValues(1, 16), 3, 8)
                        Else
                            xdev.DallevexTyp.Value = StringS("F", 2)
                            xdev.DallevexSNr.Value = StringS("F", 8)
                        End If
                        xdev.AESKeyOk = False
                    End If
                    xdev.CheckForMsg = 0
                    If hBuf32 <> "" Then
                        Call CheckDallevexPara(xdev.Index, pCnt)
                    End If
                Else        'dallevex
                    ' Selects this reader's index in domcom before the THK key calls below.
                    domcom.THK_AESIndex = xdev.Index
                    If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                        ' A 46-character DX_C3 splits as characters 1-2 type, 3-10 serial, 11-14
                        ' unused here and 15-46 the 32-character key.
                        If Len(XValues(1, 16)) = 46 Then
                            xdev.DallevexTyp.Value = Mid(XValues(1, 16), 1, 2)
                            xdev.DallevexSNr.Value = Mid(XValues(1, 16), 3, 8)
                            hBuf32 = Mid(XValues(1, 16), 15, 32)
                            domcom.THK_SetAESKeyBuf32(hBuf32, True)
                            THREADS1_SetAESKeyBuf32(xdev.Index, hBuf32, True)
                        Else
                            If Len(XValues(1, 16)) = 14 Then
                                xdev.DallevexTyp.Value = Mid(XValues(1, 16), 1, 2)
                                xdev.DallevexSNr.Value = Mid(XValues(1, 16), 3, 8)
                            Else
                                xdev.DallevexTyp.Value = StringS("F", 2)
                                xdev.DallevexSNr.Value = StringS("F", 8)
                            End If
                            ' Without a full key, both domcom and THREADS1 get 32 zeros with the
                            ' flag False, and hBuf32 stays empty for the PSrv write.
                            domcom.THK_SetAESKeyBuf32(StringS("0", 32), False)
                            THREADS1_SetAESKeyBuf32(xdev.Index, StringS("0", 32), False)
                        End If
                        WriteEls5PSrvFile(xdev.Index, hBuf32, "", "")
                        WriteEls5PSrvFile(xdev.Index, "CLS", "", "")
                        AddPSrvFileAtom()
                        xdev.CheckForMsg = 0
                        If hBuf32 <> "" Then
                            Call CheckDallevexPara(xdev.Index, pCnt)
                        End If
                    ElseIf (oldIsUdp2Device) Or (oldIsUdp3Device) Then
                        hBuf32 = ""
                        xdev.DallevexTyp.Value = StringS(" ", 2)
                        xdev.DallevexSNr.Value = StringS(" ", 8)
                        domcom.THK_SetAESKeyBuf32(StringS("0", 32), False)
                        THREADS1_SetAESKeyBuf32(xdev.Index, StringS("0", 32), False)
                        WriteEls5PSrvFile(xdev.Index, hBuf32, "", "")
                        WriteEls5PSrvFile(xdev.Index, "CLS", "", "")
                        AddPSrvFileAtom()
                    End If
                End If

                ' Any online status above 3 is brought down to 3.
                If xdev.OnlineStatus > 2 Then xdev.OnlineStatus = 3
            End If
            ' Runs whether or not the reader is online, and overrides any earlier AESKeyOk. The
            ' needed DX_C3 length depends on the family: 46 for UDP2/UDP3, 74 for UDP56 and 10 for
            ' UDP78.
            If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                xdev.AESKeyOk = (Len(XValues(1, 16)) = 46)
                If Not (xdev.AESKeyOk) Then
                    txt = neuLeserName & " - <!>" & lg(180) & " - <!>"
                    onlineF.AddToText(txt, 12, False, False)
                End If
            ElseIf xdev.IsUdp56Device Then
                xdev.AESKeyOk = (Len(XValues(1, 16)) = 74)
                If Not (xdev.AESKeyOk) Then
                    txt = neuLeserName & " - <!>" & lg(180) & " - <!>"
                    onlineF.AddToText(txt, 12, False, False)
                End If
            ElseIf xdev.IsUdp78Device Then
                xdev.AESKeyOk = (Len(XValues(1, 16)) = 10)
                If Not (xdev.AESKeyOk) Then
                    txt = neuLeserName & " - <!>" & lg(180) & " - <!>"
                    onlineF.AddToText(txt, 12, False, False)
                End If
            Else
                xdev.AESKeyOk = False
            End If
        End If
        XValues = Nothing
        Refresh_Device = True
    End Function

    ''' <summary>
    ''' Switches a reader on (CmdPara "1") or off. A DeviceNr with no slot gives index 0, and the
    ''' function then returns its default False without doing anything.
    ''' </summary>
    Private Function Refresh2_Device(ByVal DeviceNr As Integer, ByVal CmdPara As String) As Boolean
        Dim ActLeserName As String
        Dim dIndx As Integer
        Dim txt As String

        dIndx = Get_DeviceIndex(DeviceNr)
        If dIndx Then
            Dim actDevice As CONFIG.DeviceType
            ' Works on a copy of the slot; only the index dIndx is passed on, so the called
            ' routines act on xDevice itself.
            actDevice = xDevice(dIndx)
            Dim MFOn As Boolean

            ActLeserName = LeserNameX(actDevice)
            If CmdPara = "1" Then
                txt = using1S(lg(93), ActLeserName)
            Else
                txt = using1S(lg(94), ActLeserName)
            End If

            MFOn = (CmdPara = "1")
            If actDevice.IsUdp56Device OrElse actDevice.IsUdp78Device Then
                ' Multi-function devices take the inverted flag, so "1" passes False here but True
                ' to SetDallevexStatus.
                Refresh2_Device = SetMFDeviceSync(dIndx, Not (MFOn))
            Else
                Refresh2_Device = SetDallevexStatus(dIndx, MFOn)
            End If
        End If
    End Function
    ''' <summary>
    ''' Resynchronises one reader: multi-function readers get the inverse of their AkStatus, and
    ''' others get a dallevex parameter check. An unknown DeviceNr returns False.
    ''' </summary>
    Private Function Refresh3_Device(ByVal DeviceNr As Integer) As Boolean
        Dim dIndx As Integer

        dIndx = Get_DeviceIndex(DeviceNr)
        Dim pCnt As Boolean
        If dIndx Then
            Dim actDevice As CONFIG.DeviceType
            actDevice = xDevice(dIndx)

            If actDevice.IsUdp56Device OrElse actDevice.IsUdp78Device Then
                Refresh3_Device = SetMFDeviceSync(dIndx, Not (actDevice.AkStatus))
            Else
                ' The pCnt value set by CheckDallevexPara is not used here; only its return value
                ' is passed back.
                Refresh3_Device = CheckDallevexPara(dIndx, pCnt)
            End If
        End If
    End Function

End Module
