' Rebuilds the in-memory device table xDevice for this line from the quadalin.VDevices view, or
' checks a single device against it, and writes the result to the screen log. A positive DeviceNr
' first looks the device up in the current table and, when its reported online state already
' matches its stored status, only refreshes it and returns early. Otherwise all rows for the line
' are read and either the single changed slot is rewritten in place or xDevice is rebuilt from
' scratch, with per-device key material written through WriteEls5PSrvFile and runtime state
' carried over from a snapshot of the previous table. A full rebuild then re-initialises pass
' control when those device kinds are flagged, recounts derived flags and reports devices that are
' no longer on the line.
Partial Module DEVICE1
    ''' <summary>
    ''' Returns True on success or on a no-op; returns False by default on any early exit or when
    ''' err1 was set. DeviceNr -1 empties the table, 0 reloads and lists every device, and a
    ''' positive number checks or reloads around that one device; a non-empty CmdPara only writes a
    ''' message and returns False.
    ''' </summary>
    Public Function Read_Devices(ByVal DeviceNr As Integer, _
                                  Optional ByVal CmdPara As String = "") As Boolean
        Dim Stat1 As String
        Dim err1 As Boolean
        Dim da2(,) As String = Nothing
        Dim LNam As String = ""
        Dim Tty1 As String
        ' DevCntX1 is the existing slot of the single device being updated, and 0 means a full
        ' rebuild; DevCnt3 is the slot of the requested device after the reload, used only for
        ' reporting.
        Dim APCnt, ReadCnt, AddOnInfo, DevCnt, DevCntX, DevCntX1, ndx2, RowMax, FldMax, DevCnt3, DevLineNr As Integer
        Dim DevStat, OK0, StatOK, OnlineVorher, DevBufOK As Boolean
        Dim DevBuf() As DeviceType = Nothing
        Dim TuerStat1, DevVersion1 As String
        ' The UdpNDeviceX flags hold a slot's device kinds from before a single-slot update, so
        ' the kind counters are raised only when a device newly becomes that kind.
        Dim OK1, OK2, OK4, Udp2DeviceX, Udp3DeviceX, Udp56DeviceX, Udp78DeviceX As Boolean
        Dim AESKey0, DallevexSerialNr0, SharedKey64B, PsrvKey64 As String
        Dim udpIndex1 As Integer
        ' True selects the shared-key branch for device rows of the types handled at the inner
        ' Select, and False selects the plain AES-key branch.
        Dim DatenGeschrieben As Boolean
        ' desDev1 and desDevser0 are the first and last rows of da2 processed by the main loop;
        ' both still 0 after the search means the requested device was not found.
        Dim desDev1 As Integer
        Dim desDevser0 As Integer
        Dim dW1 As Integer
        Dim OK3 As Boolean = False
        ' online2 is filled by Get_DeviceStatusOnline and is read again in the final report when
        ' the device ended up outside this line's table.
        Dim online0, online2 As Boolean
        Dim sFrom1, sFields1, sW1, sOrder1 As String

        If DeviceNr > 0 Then
            ' ****** einen Leser auf Online-Status testen ************************************
            ndx2 = Get_DeviceIndex(DeviceNr)
            If ndx2 > 0 Then
                ' Leser auf vorhandener Device-Liste gefunden ------------
                If CmdPara = "" Then
                    ' Also fills DevLineNr with the line the device is attached to; the
                    ' early-return test and the single-slot path below both depend on that value.
                    online0 = Get_DeviceStatusOnline(DeviceNr, DevLineNr, online2)
                    ' Shortcuts apply only to devices on this line; a device found on another line
                    ' falls through with DevCntX1 still 0 and so causes a full rebuild.
                    If DevLineNr = ONLINE1.xLineNr Then
                        ' Leser liegt an "unserer" Linie ------------
                        If online0 Then
                            ' Device ist online -----------
                            If xDevice(ndx2).AkStatus Then Refresh_Device(xDevice(ndx2), True) : Read_Devices = True : Exit Function
                        Else ' offline
                            ' Nothing changed in either direction, so the stored entry is
                            ' refreshed and no database read happens.
                            If xDevice(ndx2).AkStatus = False Then Refresh_Device(xDevice(ndx2), False) : Read_Devices = True : Exit Function
                        End If
                    End If
                End If
                ' Default-Status-Text fuer Ausgabe:
                LNam = LeserNameX(xDevice(ndx2))
                ' default:
                OnlineVorher = xDevice(ndx2).AkStatus
                ' Reached when the stored status differs from the reported one; on this line only
                ' that single slot is rewritten, otherwise a full rebuild follows.
                If CmdPara = "" Then
                    If DevLineNr = ONLINE1.xLineNr Then DevCntX1 = ndx2
                Else
                    ' Any non-empty CmdPara other than "0" selects the second message text; no
                    ' reload happens and False is returned.
                    If CmdPara = "0" Then
                        Stat1 = using1S(ONLINE1.lg(94), LNam)
                    Else
                        Stat1 = using1S(ONLINE1.lg(93), LNam)
                    End If
                    onlineF.AddToText(Stat1, 9, False, False)
                    Read_Devices = False : Exit Function
                End If
            Else
                ' Leser nicht auf vorhandener Device-Liste gefunden ------------
                Tty1 = Get_DeviceTyp(DeviceNr, err1)
                ' A failed type lookup returns False with nothing changed.
                If err1 Then Exit Function
                ' Only these raw types are loaded by the query below (the query list also contains
                ' "6E"); any other type is ignored and reported as success.
                Select Case Tty1
                    Case "0A", "0B", "11", "12", "13", "14", "15", "16", _
                            "17", "18", "22", "26", "2E", "2F", "32", "34", _
                            "36", "3C", "3E", "3F", "42", "47", "48", "28", _
                            "4B", "4F", "50", "53", "58", "5C", "62", "71"
                        ' With no parameter the unknown device triggers a full rebuild, because
                        ' DevCntX1 is still 0 at A1.
                        If CmdPara = "" Then GoTo A1
                        If CmdPara = "1" Then
                            LNam = Get_LeserName(DeviceNr)
                            Stat1 = using1S(ONLINE1.lg(93), LNam)
                            onlineF.AddToText(Stat1, 9, False, False)
                        End If
                        ' Any non-empty CmdPara ends here with False, and only "1" writes the
                        ' message first.
                        Read_Devices = False : Exit Function
                    Case Else
                        Read_Devices = True : Exit Function
                End Select
            End If
        End If
A1:
        ' Sockets are closed before the table is touched, on every path that reaches A1.
        SOCKET1.CloseSockets()
        ' For -1 the door state for device 0 is set with "null" and ReadCnt stays 0 below, so the
        ' table is emptied by the no-rows branch.
        If DeviceNr = -1 Then
            StatOK = Set_TuerStat(0, "null", True)
            If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                PTG_ACM_RDR.Stop_PassControl(False)
            End If
        ElseIf DevCntX1 > 0 Then
            StatOK = True
            If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                If xDevice(DevCntX1).UmStatus > 0 Then
                    PTG_ACM_RDR.Stop_PassControl(False)
                End If
            End If
        Else
            ' Full rebuild for 0 or a positive number: door state is reset for device 0 and pass
            ' control is stopped unconditionally when flagged.
            StatOK = Set_TuerStat(0, "''", True)
            If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                PTG_ACM_RDR.Stop_PassControl(False)
            End If
        End If
        ' If the door-state write failed, nothing is read and the function returns False without
        ' changing xDevice.
        If StatOK Then
            onlineF.stb2.Items(0).Text = ""
            If DeviceNr >= 0 Then
                If DevCntX1 > 0 Then
                    Stat1 = using1S(ONLINE1.lg(154), LNam)
                    onlineF.AddToText(Stat1, 9, False, False)
                    Stat1 = vbTab & ONLINE1.lg(155)
                    onlineF.AddToText(Stat1, 2, False, False)
                Else
                    onlineF.AddToText(ONLINE1.lg(92), 9, False, False)
                    ' OK3 marks a full rebuild, which enables the pass-control restart, recounts
                    ' and vanished-device report at the end.
                    OK3 = True
                End If
                ' ****** Leser lesen **************************************
                sFrom1 = "quadalin.VDevices"
                ' Columns arrive in da2 in this order starting at 1, so column 1 is DeviceNr, 15
                ' is Status, 18 is DX_C1, 19 is DX_S0 and 20 is DX_C3; every da2(DevCnt, n) below
                ' relies on this order.
                sFields1 = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse," & _
                   "TCP_HostPort,Beschreibung,ZE_Buchung,SP_EreigLogs,SP_Ereignis,Max_Transponder," & _
                   "MandantNr,DX_S1,Status,FTagKalenderNr,DX_I4,DX_C1,DX_S0,DX_C3"
                ' Each # is filled in turn, so the filter restricts the view to this line and to
                ' the listed raw device types.
                sW1 = using2S("where LineNr=# and DeviceTyp in (#)", CStr(ONLINE1.xLineNr), _
                    "'0A','0B','11','12','13','14','15','16','17','18','22','26','2E','2F','32','34','36'," & _
                    "'3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','6E','71'")
                ' The sort order fixes row positions, and a single-slot update relies on an
                ' unchanged device keeping the same position as its old xDevice slot.
                sOrder1 = "order by TCP_HostAdresse,TCP_HostPort,ZE_Buchung,DeviceTyp,DeviceSerienNr"
                RowMax = ONLINE1.MAX_LESER
                FldMax = 20
                ' Both dimensions run from 0, while rows and fields are used from 1, so up to
                ' MAX_LESER rows of 20 fields fit.
                ReDim da2(RowMax, FldMax)
                StatOK = ReadXRowsXFields(sFrom1, sFields1, sW1, sOrder1, FldMax, RowMax, da2, IGNORE_ROWNOTFOUND, OK4, ReadCnt, OK2, 0)
                ' A read failure leaves the previous xDevice table in place and returns False.
                If Not StatOK Then da2 = Nothing : Exit Function
            End If
            ' ReadCnt is the number of rows actually read; 0 leads to the empty-table branch
            ' further down.
            If ReadCnt > 0 Then
                If DevCntX1 > 0 Then
                    ' es wurde ein Leser geaendert ----------------------------
                    For DevCnt = 1 To ReadCnt
                        ' DeviceNr in da2 zu suchen
                        If da2(DevCnt, 1) = CStr(DeviceNr) Then
                            ' geaenderten oder neuen Leser gefunden --------------
                            If DevCnt = DevCntX1 Then
                                ' geaenderter Leser --------------------
                                desDev1 = DevCnt
                                ' The loop below then covers only this one row, writing into the
                                ' same xDevice slot.
                                desDevser0 = DevCnt
                            Else
                                ' neuer Leser ---------------------
                                Set_TuerStat(0, "''", True)
                                ' The device now sits at a different position than its old slot,
                                ' so the single-slot update cannot be used and the code switches
                                ' to a full rebuild.
                                If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                                    PTG_ACM_RDR.Stop_PassControl(False)
                                End If
                                onlineF.AddToText(ONLINE1.lg(92), 9, False, False)
                                OK3 = True
                                APCnt = 0
                                DevCntX1 = 0
                                ' -1 keeps the not-found test below from firing; the full-rebuild
                                ' block then resets both bounds.
                                desDev1 = -1
                                desDevser0 = -1
                                Exit For
                            End If
                        Else
                            ' vorhandenen Leser gefunden ----
                            If xDevice(DevCnt).OnlineStatus <> 0 Then APCnt = APCnt + 1
                        End If
                    Next
                    ' The device is no longer in the view for this line, so nothing is changed and
                    ' False is returned.
                    If desDev1 = 0 And desDevser0 = 0 Then da2 = Nothing : Exit Function
                End If
                ' ****** alle Leser lesen *********************************
                If DevCntX1 = 0 Then
                    ' Full rebuild: all rows 1 to ReadCnt are processed.
                    desDev1 = 1
                    desDevser0 = ReadCnt
                    ' Devices vorher merken:
                    If ActiveDevices > 0 Then
                        ' The previous table is snapshotted, including slot 0, because the ReDim
                        ' below without Preserve discards it; the snapshot is later used to carry
                        ' over runtime state and to find vanished devices.
                        ReDim DevBuf(ActiveDevices)
                        For DevCnt = 0 To ActiveDevices
                            DevBuf(DevCnt).Initialize()
                            DevBuf(DevCnt) = xDevice(DevCnt)
                        Next
                        dW1 = ActiveDevices
                        DevBufOK = True
                    End If
                    ' Slots 0 to ReadCnt; slot 0 stays initialised but unused, and row n of da2
                    ' fills slot n.
                    ReDim xDevice(desDevser0)
                    THREADS1_Initialize()
                    For DevCnt = 0 To desDevser0
                        xDevice(DevCnt).Initialize()
                    Next
                    ' Key counts for the other modules are set to the row count before per-device
                    ' keys are pushed.
                    DOMCOM1.domcom.THK_AESCount = ReadCnt
                    Udp2DeviceCnt = 0
                    Udp3DeviceCnt = 0
                    Udp4DeviceCnt = 0
                    DOMCOM1.domcom5e.ACM_RFNM_SharedKeyCount = ReadCnt
                    Udp56DeviceCnt = 0
                    Udp78DeviceCnt = 0
                    XXX_KDS_DEVICES = False
                    XXX_PTG_DEVICES = False
                    ' Default type codes; a type "18" device found in the loop replaces them.
                    TYP_UM_RDR1 = "32"
                    TYP_UM_RDR2 = "34"
                    TYP_UM_RDR3 = "36"
                    TYP_UM_RDR4 = "3C"
                End If
                For DevCnt = desDev1 To desDevser0
                    ' die geaenderten Daten in den Buffer uebertragen ------------------------------------------
                    Udp2DeviceX = False : Udp3DeviceX = False : Udp56DeviceX = False : Udp78DeviceX = False
                    DallevexSerialNr0 = ""
                    SharedKey64B = ""
                    PsrvKey64 = ""
                    DatenGeschrieben = False
                    ' Column 19 value "4" marks this kind, and a 32-character column 18 is
                    ' decrypted into its AES key.
                    xDevice(DevCnt).IsUdp4Device = (da2(DevCnt, 19) = "4")
                    If xDevice(DevCnt).IsUdp4Device Then
                        If Len(da2(DevCnt, 18)) = 32 Then
                            xDevice(DevCnt).PRO_AESKey32.Value = DecryptELS2(da2(DevCnt, 18))
                        End If
                    End If
                    If DevCntX1 > 0 Then
                        ' Flags from before a single-slot update; after a full rebuild the slots
                        ' are freshly initialised, so these remain False.
                        Udp2DeviceX = xDevice(DevCnt).IsUdp2Device
                        Udp3DeviceX = xDevice(DevCnt).IsUdp3Device
                    End If
                    ' A device of kind 4 is also treated as kind 2 by every later kind-2 test.
                    xDevice(DevCnt).IsUdp2Device = (da2(DevCnt, 19) = "2") Or xDevice(DevCnt).IsUdp4Device
                    xDevice(DevCnt).IsUdp3Device = (da2(DevCnt, 19) = "3")
                    xDevice(DevCnt).AddOnInfo = valI(da2(DevCnt, 17))
                    xDevice(DevCnt).FTagKalenderNr = valI(da2(DevCnt, 16))
                    xDevice(DevCnt).DeviceNr = valI(da2(DevCnt, 1))
                    xDevice(DevCnt).DeviceTyp1.Value = str0S(da2(DevCnt, 2), 2)
                    xDevice(DevCnt).DeviceTypDesc = da2(DevCnt, 3)
                    xDevice(DevCnt).DeviceSNr.Value = str0S(da2(DevCnt, 4), 8)
                    xDevice(DevCnt).LeserNr = da2(DevCnt, 5)
                    xDevice(DevCnt).IP_Adresse = da2(DevCnt, 6)
                    xDevice(DevCnt).Port = da2(DevCnt, 7)
                    xDevice(DevCnt).DeviceDesc = da2(DevCnt, 8)
                    xDevice(DevCnt).ZE_Buchung = valI(da2(DevCnt, 9))
                    ' The event lists are expanded into the slot's arrays with the given sizes.
                    String1ToArray(da2(DevCnt, 10), xDevice(DevCnt).SP_EreigLogs, 15)
                    String1ToArray(da2(DevCnt, 11), xDevice(DevCnt).SP_Ereignis, 255)
                    xDevice(DevCnt).Max_Transponder = valI(da2(DevCnt, 12))
                    xDevice(DevCnt).DeviceMndt = valI(da2(DevCnt, 13))
                    xDevice(DevCnt).TransponderCfg = valI(da2(DevCnt, 14))
                    ' Active only when column 15 is exactly "1"; later branches may still clear
                    ' it.
                    xDevice(DevCnt).AkStatus = (da2(DevCnt, 15) = "1")
                    xDevice(DevCnt).EpromType = ""
                    ' Index records the slot number, which equals the row position in da2.
                    xDevice(DevCnt).Index = DevCnt
                    ' roh Device-Typ und Zuordnung dringend erforderlich!!
                    If xDevice(DevCnt).DeviceTyp1.Value = "42" Then
                        ' Wenn Device-Typ 0x42, dann wirklichen Leser ermitteln:
                        TuerStat1 = ""
                        ' For raw type "42" the effective type comes from separate device data; a
                        ' failed lookup sets err1 and stops the loop.
                        If Not Get_DeviceOtherData(xDevice(DevCnt).DeviceNr, 300, "DeviceTyp", TuerStat1) Then err1 = True : Exit For
                    Else
                        TuerStat1 = xDevice(DevCnt).DeviceTyp1.Value
                    End If
                    ' DeviceTyp2 is the effective type used by the later type tests, while
                    ' DeviceTyp1 keeps the raw type.
                    xDevice(DevCnt).DeviceTyp2.Value = TuerStat1
                    Select Case TuerStat1
                        Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                            ' A failed SPS lookup sets err1 and stops processing the remaining
                            ' rows.
                            xDevice(DevCnt).SPS_ConfigNr = Get_SPS_ConfigNr(xDevice(DevCnt).DeviceTyp2.Value, xDevice(DevCnt).DeviceNr, err1)
                            If err1 Then Exit For
                        Case "17"
                            XXX_KDS_DEVICES = True
                            If Not KDS_MIO.Get_KDS_IO_ZE_Zuordnung(xDevice(DevCnt)) Then err1 = True : Exit For
                        Case "18"
                            ' Only when PTG_AVAILABLE is set does a type "18" device enable the
                            ' PTG flag; column 18 is kept as its EpromType.
                            XXX_PTG_DEVICES = PTG_AVAILABLE
                            TYP_UM_RDR1 = "18"
                            TYP_UM_RDR2 = "  "
                            TYP_UM_RDR3 = "  "
                            TYP_UM_RDR4 = "  "
                            xDevice(DevCnt).EpromType = da2(DevCnt, 18)
                        Case "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71"
                            ' Previous kinds are saved before being cleared, so the counters below
                            ' can tell a newly added kind from one that already existed.
                            If DevCntX1 > 0 Then
                                Udp56DeviceX = xDevice(DevCnt).IsUdp56Device
                                Udp78DeviceX = xDevice(DevCnt).IsUdp78Device
                            End If
                            xDevice(DevCnt).IsUdp56Device = False
                            xDevice(DevCnt).IsUdp78Device = False
                            ' For these types column 19 is the index: 5 or 6 gives kind 56, 7 or 8
                            ' gives kind 78, and any other value deactivates the device.
                            udpIndex1 = valI(da2(DevCnt, 19))
                            xDevice(DevCnt).UdpMFIndex = udpIndex1
                            Select Case udpIndex1
                                Case 5, 6
                                    xDevice(DevCnt).IsUdp56Device = True
                                Case 7, 8
                                    xDevice(DevCnt).IsUdp78Device = True
                                Case Else
                                    xDevice(DevCnt).AkStatus = False
                            End Select
                            ' These types always take the shared-key branch, even when the index
                            ' deactivated them.
                            DatenGeschrieben = True
                            ' A failed event-counter lookup sets err1 and ends the loop.
                            xDevice(DevCnt).EventCounterMF_DB = Get_LastEventCounterMF_DB(xDevice(DevCnt).DeviceNr, err1)
                            If err1 Then Exit For
                        Case Else
                            ' -1 marks that no index applies for other types.
                            xDevice(DevCnt).UdpMFIndex = -1
                            xDevice(DevCnt).IsUdp56Device = False
                            xDevice(DevCnt).IsUdp78Device = False
                            DatenGeschrieben = False
                    End Select
                    ' kein Leser: , Key-Exchange nicht moeglich, im Online-Status auf 0 gesetzt:
                    Select Case xDevice(DevCnt).DeviceTyp1.Value
                        Case "0A", "0B"
                            xDevice(DevCnt).OnlineStatus = 0
                        Case Else
                            If xDevice(DevCnt).AkStatus Then
                                ' -1 marks an active device; APCnt counts it, and the key branches
                                ' below subtract it again when no usable key exists.
                                xDevice(DevCnt).OnlineStatus = -1
                                APCnt = APCnt + 1
                            Else
                                xDevice(DevCnt).OnlineStatus = 0
                            End If
                    End Select
                    ' Runtime fields are reset here; after a full rebuild the snapshot loop below
                    ' copies back the stored values for a device that was already loaded.
                    xDevice(DevCnt).OfflineStatus = 4
                    xDevice(DevCnt).CheckForMsg = 0
                    xDevice(DevCnt).RepeatCmdCnt = -1
                    xDevice(DevCnt).TuerStatus = ""
                    xDevice(DevCnt).DeviceVersion = ""
                    ' Every processed device has its door state written as FFFF; OK0 records that
                    ' a commit is needed, and a failure stops the loop.
                    StatOK = Set_TuerStat(xDevice(DevCnt).DeviceNr, "'FFFF'", False)
                    If StatOK Then
                        OK0 = True
                    Else
                        err1 = True : Exit For
                    End If
                    ' Remembers where the requested device landed so that a single device can be
                    ' reported at the end.
                    If xDevice(DevCnt).DeviceNr = DeviceNr Then DevCnt3 = DevCnt
                    ' The send, random and visitor flags apply only to active devices; inactive
                    ' ones have all three cleared.
                    If xDevice(DevCnt).OnlineStatus = -1 Then
                        ' With a non-empty send list, either every device is a send device or only
                        ' those whose number matches an entry of sDevice from 1 to SendDeviceAnz.
                        If SendDeviceAnz > 0 Then
                            If SendDeviceAll Then
                                xDevice(DevCnt).IsSendDevice = True
                            Else
                                xDevice(DevCnt).IsSendDevice = False
                                For DevCntX = 1 To SendDeviceAnz
                                    ' The integer DeviceNr is converted to text for the
                                    ' case-insensitive comparison.
                                    If UCase(xDevice(DevCnt).DeviceNr) = UCase(sDevice(DevCntX)) Then
                                        xDevice(DevCnt).IsSendDevice = True : Exit For
                                    End If
                                Next
                            End If
                        End If
                        xDevice(DevCnt).IsRandomDevice = CheckIsRandomDevice(xDevice(DevCnt).DeviceNr)
                        xDevice(DevCnt).IsVisitor1DayDevice = CheckIsVisitor1DayDevice(xDevice(DevCnt).DeviceNr)
                    Else
                        xDevice(DevCnt).IsSendDevice = False
                        xDevice(DevCnt).IsRandomDevice = False
                        xDevice(DevCnt).IsVisitor1DayDevice = False
                    End If
                    If DatenGeschrieben Then
                        ' ****** DX_C1 und SharedKey *************************
                        SharedKey64B = ""
                        ' The shared-key index is pointed at this slot before the key buffers
                        ' below are filled.
                        DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = DevCnt
                        If xDevice(DevCnt).IsUdp56Device Then
                            If DevCntX1 = 0 Then
                                ' On a full rebuild every kind-56 device counts; on a single-slot
                                ' update only one that was not kind 56 before counts.
                                incrI(Udp56DeviceCnt, 1)
                            Else
                                If Not Udp56DeviceX Then incrI(Udp56DeviceCnt, 1)
                            End If
                        End If
                        If xDevice(DevCnt).IsUdp78Device Then
                            If DevCntX1 = 0 Then
                                incrI(Udp78DeviceCnt, 1)
                            Else
                                If Not Udp78DeviceX Then incrI(Udp78DeviceCnt, 1)
                            End If
                        End If
                        ' Dallevex wird geprueft und initialisiert (SharedKey) ------------------------------
                        If xDevice(DevCnt).IsUdp56Device AndAlso da2(DevCnt, 20).Length = 74 Then
                            xDevice(DevCnt).DallevexTyp.Value = Mid(da2(DevCnt, 20), 1, 2)
                            xDevice(DevCnt).DallevexSNr.Value = Mid(da2(DevCnt, 20), 3, 8)
                            DallevexSerialNr0 = Mid(da2(DevCnt, 20), 3, 8)
                            DOMCOM1.domcom5e.ACM_RFNM_SNrBuf8 = DallevexSerialNr0
                            SharedKey64B = Mid(da2(DevCnt, 20), 11, 64)
                            DOMCOM1.domcom5e.ACM_RFNM_SharedKeyBuf64 = SharedKey64B
                            xDevice(DevCnt).AESKeyOk = True
                            ' Characters 25 to 88 of column 18 are passed along as the second key.
                            PsrvKey64 = Mid(da2(DevCnt, 18), 25, 64)
                            WriteEls5PSrvFile(DevCnt, SharedKey64B, PsrvKey64, DallevexSerialNr0)
                        ElseIf xDevice(DevCnt).IsUdp78Device AndAlso da2(DevCnt, 20).Length = 10 Then
                            xDevice(DevCnt).DallevexTyp.Value = Mid(da2(DevCnt, 20), 1, 2)
                            xDevice(DevCnt).DallevexSNr.Value = Mid(da2(DevCnt, 20), 3, 8)
                            xDevice(DevCnt).AESKeyOk = True
                            SharedKey64B = StringS("7", 64)
                            PsrvKey64 = Mid(da2(DevCnt, 18), 25, 64)
                            WriteEls5PSrvFile(DevCnt, SharedKey64B, PsrvKey64, "")
                        Else
                            ' Dallevex nicht initialisiert ------------------------
                            If xDevice(DevCnt).IsUdp56Device AndAlso da2(DevCnt, 20).Length = 10 Then
                                xDevice(DevCnt).DallevexTyp.Value = Mid(da2(DevCnt, 20), 1, 2)
                                xDevice(DevCnt).DallevexSNr.Value = Mid(da2(DevCnt, 20), 3, 8)
                                DallevexSerialNr0 = Mid(da2(DevCnt, 20), 3, 8)
                            Else
                                xDevice(DevCnt).DallevexTyp.Value = StringS("F", 2)
                                xDevice(DevCnt).DallevexSNr.Value = StringS("F", 8)
                                DallevexSerialNr0 = ""
                            End If
                            xDevice(DevCnt).AESKeyOk = False
                            ' Without a shared key the device is deactivated, and APCnt is lowered
                            ' to undo the count taken when OnlineStatus was set to -1.
                            If xDevice(DevCnt).AkStatus Then
                                xDevice(DevCnt).AkStatus = False
                                xDevice(DevCnt).OnlineStatus = 0
                                APCnt = APCnt - 1
                            End If
                            SharedKey64B = StringS("7", 64)
                            PsrvKey64 = Mid(da2(DevCnt, 18), 25, 64)
                            WriteEls5PSrvFile(DevCnt, SharedKey64B, PsrvKey64, DallevexSerialNr0)
                        End If
                    Else
                        ' ****** AES-Key ************************************
                        ' Ohne Dallevex ----------------------------
                        AESKey0 = ""
                        ' Only kinds 2 and 3 touch the AES buffers and counters; other devices
                        ' still get a PSrv entry with an empty key.
                        If xDevice(DevCnt).IsUdp2Device Or xDevice(DevCnt).IsUdp3Device Then
                            DOMCOM1.domcom.THK_AESIndex = DevCnt
                            If xDevice(DevCnt).IsUdp2Device Then
                                ' Counted on a full rebuild, or on a single-slot update only if
                                ' the slot was not this kind before.
                                If DevCntX1 = 0 Then
                                    incrI(Udp2DeviceCnt, 1)
                                Else
                                    If Not Udp2DeviceX Then incrI(Udp2DeviceCnt, 1)
                                End If
                            End If
                            If xDevice(DevCnt).IsUdp3Device Then
                                If DevCntX1 = 0 Then
                                    incrI(Udp3DeviceCnt, 1)
                                Else
                                    If Not Udp3DeviceX Then incrI(Udp3DeviceCnt, 1)
                                End If
                            End If
                            ' Wenn vorher Dallevex am Reader war und nun nicht mehr, dann Dallevex-Key loeschen:
                            If Len(da2(DevCnt, 20)) = 46 Then
                                xDevice(DevCnt).DallevexTyp.Value = Mid(da2(DevCnt, 20), 1, 2)
                                xDevice(DevCnt).DallevexSNr.Value = Mid(da2(DevCnt, 20), 3, 8)
                                AESKey0 = Mid(da2(DevCnt, 20), 15, 32)
                                ' The key goes both to the shared communication buffer and to this
                                ' slot's thread buffer, and the True flag accompanies a valid key.
                                DOMCOM1.domcom.THK_SetAESKeyBuf32(AESKey0, True)
                                THREADS1_SetAESKeyBuf32(DevCnt, AESKey0, True)
                                xDevice(DevCnt).AESKeyOk = True
                            Else
                                ' 14 characters give type and serial without a key (2+8+4); any
                                ' other length fills both fields with F characters.
                                If Len(da2(DevCnt, 20)) = 14 Then
                                    xDevice(DevCnt).DallevexTyp.Value = Mid(da2(DevCnt, 20), 1, 2)
                                    xDevice(DevCnt).DallevexSNr.Value = Mid(da2(DevCnt, 20), 3, 8)
                                Else
                                    xDevice(DevCnt).DallevexTyp.Value = StringS("F", 2)
                                    xDevice(DevCnt).DallevexSNr.Value = StringS("F", 8)
                                End If
                                ' A kind 2 or 3 device without a key is deactivated, and APCnt is
                                ' lowered to undo the earlier count.
                                If xDevice(DevCnt).AkStatus Then
                                    xDevice(DevCnt).AkStatus = False
                                    xDevice(DevCnt).OnlineStatus = 0
                                    APCnt = APCnt - 1
                                End If
                                ' A zero key with the False flag replaces any key previously held
                                ' for this slot.
                                DOMCOM1.domcom.THK_SetAESKeyBuf32(StringS("0", 32), False)
                                THREADS1_SetAESKeyBuf32(DevCnt, StringS("0", 32), False)
                                xDevice(DevCnt).AESKeyOk = False
                            End If
                        End If
                        WriteEls5PSrvFile(DevCnt, AESKey0, "", "")
                    End If
                    ' A single-slot update finalises the file after its one entry and sets that
                    ' slot's status; a full rebuild finalises only after the last row.
                    If DevCntX1 > 0 Then
                        AddPSrvFileAtom()
                        SetDallevexStatus(DevCnt, xDevice(DevCnt).AkStatus)
                    ElseIf DevCnt = ReadCnt Then
                        ' An EOF entry is written at the slot after the last device, for example
                        ' slot 5 when ReadCnt is 4.
                        WriteEls5PSrvFile(DevCnt + 1, "EOF", "", "")
                        AddPSrvFileAtom()
                    End If
                    ' Carry-over runs only after a full rebuild, because the snapshot is taken
                    ' only there.
                    If DevBufOK Then
                        ' Devices weitergeben:
                        For DevCntX = 1 To dW1
                            If DevBuf(DevCntX).DeviceNr = xDevice(DevCnt).DeviceNr Then
                                ' Tuerstatus weitergeben, wenn so aktuell:
                                TuerStat1 = DevBuf(DevCntX).TuerStatus
                                ' Only a 4-character door state is carried over, and it is written
                                ' back to the database for the new slot; a failed write sets err1.
                                If Len(TuerStat1) = 4 Then
                                    If Set_TuerStat(xDevice(DevCnt).DeviceNr, AddHk(TuerStat1), False) Then
                                        xDevice(DevCnt).TuerStatus = TuerStat1
                                        OK0 = True
                                    Else
                                        err1 = True : Exit For
                                    End If
                                End If
                                ' Device-Version weitergeben:
                                DevVersion1 = DevBuf(DevCntX).DeviceVersion
                                If DevVersion1 <> "" Then
                                    If Set_DeviceVersion(xDevice(DevCnt).DeviceNr, DevVersion1, False) Then
                                        xDevice(DevCnt).DeviceVersion = DevVersion1
                                        OK0 = True
                                    Else
                                        err1 = True : Exit For
                                    End If
                                End If
                                ' EpromType weitergeben:
                                xDevice(DevCnt).EpromType = DevBuf(DevCntX).EpromType
                                xDevice(DevCnt).LowHighLevelDone = DevBuf(DevCntX).LowHighLevelDone
                                xDevice(DevCnt).TuerStatDbg.Value = DevBuf(DevCntX).TuerStatDbg.Value
                                'weitere Werte weitergeben:
                                xDevice(DevCnt).CheckForMsg = DevBuf(DevCntX).CheckForMsg
                                xDevice(DevCnt).LastStatusTime = DevBuf(DevCntX).LastStatusTime
                                Exit For
                            End If
                        Next
                    End If
                Next DevCnt
                If DevCntX1 = 0 Then
                    ' This runs only after a full rebuild, and the flag is True only when every
                    ' device was requested.
                    CheckForAreaInOutDevices(ReadCnt, DeviceNr = 0)
                End If
                If OK0 Then
                    ' Writes made through Set_TuerStat and Set_DeviceVersion are committed here; a
                    ' failed commit is rolled back and sets err1.
                    If Not Commit() Then err1 = True : Rollback()
                End If
            Else
                ' Wenn keine Satz gefunden wurde ----------------------
                If ActiveDevices > 0 Then
                    ReDim DevBuf(ActiveDevices)
                    For DevCnt = 0 To ActiveDevices
                        DevBuf(DevCnt).Initialize()
                        DevBuf(DevCnt) = xDevice(DevCnt)
                    Next
                    dW1 = ActiveDevices
                    DevBufOK = True
                End If
                ReDim xDevice(1)
                THREADS1_Initialize()
                DOMCOM1.domcom.THK_AESCount = 0
                Udp2DeviceCnt = 0
                Udp3DeviceCnt = 0
                Udp4DeviceCnt = 0
                DOMCOM1.domcom5e.ACM_RFNM_SharedKeyCount = 0
                Udp56DeviceCnt = 0
                Udp78DeviceCnt = 0
                ' The PSrv file receives only an EOF entry at slot 1.
                WriteEls5PSrvFile(1, "EOF", "", "")
                AddPSrvFileAtom()
            End If
            ' Arbeitsspeicher  freigeben
            da2 = Nothing
            ' ReadCnt is the full row count on both paths, so a single-slot update also leaves the
            ' count of all devices on the line.
            ActiveDevices = ReadCnt
            ' The status line shows the device count and the active count APCnt.
            Stat1 = using2I(ONLINE1.lg(12), ActiveDevices, APCnt)
            onlineF.stb2.Items(0).Text = Stat1
            onlineF.AddToText(vbTab & Stat1, 2, False, False)
            ' The last argument to AddToText for each device is 0 when active, 1 for an inactive
            ' 0A/0B reported online, and 12 otherwise.
            If DeviceNr = 0 Then
                ' alle Leser:
                For DevCnt = 1 To ActiveDevices
                    LNam = LeserNameX(xDevice(DevCnt))
                    If xDevice(DevCnt).AkStatus = False Then
                        Select Case xDevice(DevCnt).DeviceTyp1.Value
                            Case "0A", "0B"
                                If Get_DeviceStatusOnline(xDevice(DevCnt).DeviceNr, DevLineNr, online2) Then
                                    AddOnInfo = 1
                                Else
                                    ' Offline -------------------------
                                    AddOnInfo = 12
                                End If
                            Case Else
                                ' Offline -------------------------
                                AddOnInfo = 12
                        End Select
                    Else
                        ' online --------------------------------
                        AddOnInfo = 0
                    End If
                    ' zusaetzlich im Text "random-device" anzeigen
                    If xDevice(DevCnt).IsRandomDevice Then
                        ' Marker characters are appended for random, one-day-visitor and send
                        ' devices.
                        LNam = LNam & " " & Chr(174)
                    End If
                    If xDevice(DevCnt).IsVisitor1DayDevice Then
                        LNam = LNam & " " & Chr(177)
                    End If
                    If xDevice(DevCnt).IsSendDevice Then
                        LNam = LNam & " ~"
                    End If
                    If AddOnInfo = 12 Then
                        LNam = LNam & " - <!>"
                        ' An offline device of kind 2 or 3 without a key gets an extra warning
                        ' text.
                        If xDevice(DevCnt).IsUdp2Device Or xDevice(DevCnt).IsUdp3Device Then
                            If Not xDevice(DevCnt).AESKeyOk Then
                                LNam = LNam & " - " & ONLINE1.lg(180) & " - <!>"
                            End If
                        End If
                    End If
                    onlineF.AddToText(vbTab & LNam, AddOnInfo, False, False)
                Next DevCnt
            ElseIf DevCnt3 > 0 Then
                ' nur einen Leser -----------------------------
                DevCnt = DevCnt3
                LNam = LeserNameX(xDevice(DevCnt))
                ' Only a change relative to the status held before the reload is reported for a
                ' single device.
                DevStat = xDevice(DevCnt).AkStatus
                If DevStat Then
                    ' online: vorher offline
                    If Not OnlineVorher Then
                        Stat1 = using1S(ONLINE1.lg(93), LNam)
                        onlineF.AddToText(vbTab & Stat1, 9, False, False)
                    End If
                    ' checking area information devices:
                    Select Case xDevice(DevCnt).DeviceTyp2.Value
                        Case "11", "12", "13"
                            xDevice(DevCnt).CheckForMsg = 3
                        Case "14", "15", "16", "18", "22", "32", "34"
                            xDevice(DevCnt).CheckForMsg = 2
                        Case "36", "3C", "3E", "3F", "47", "4B", "4F"
                            xDevice(DevCnt).CheckForMsg = 2
                        Case "26", "2E", "48", "28"
                            xDevice(DevCnt).CheckForMsg = 0
                        Case "2F"
                            ACM_2F_Exists = True
                            xDevice(DevCnt).CheckForMsg = 0
                        Case "50", "53", "58", "5C", "62", "71"
                            xDevice(DevCnt).CheckForMsg = 0
                        Case Else
                            xDevice(DevCnt).CheckForMsg = 0
                    End Select
                Else
                    ' offline: vorher online
                    If OnlineVorher Then
                        Stat1 = using1S(ONLINE1.lg(94), LNam)
                        onlineF.AddToText(vbTab & Stat1, 9, False, False)
                        If xDevice(DevCnt).IsUdp2Device Or xDevice(DevCnt).IsUdp3Device Then
                            If Not xDevice(DevCnt).AESKeyOk Then
                                LNam = LNam & " - <!>"
                                LNam = LNam & " - " & ONLINE1.lg(180) & " - <!>"
                                onlineF.AddToText(vbTab & LNam, 12, False, False)
                            End If
                        End If
                    End If
                End If
            Else
                ' The requested device is not in the reloaded table; if it had a name, the message
                ' tells whether Get_DeviceStatusOnline reported it online.
                If LNam <> "" Then
                    If online2 Then
                        Stat1 = using1S(ONLINE1.lg(325), LNam)
                    Else
                        Stat1 = using1S(ONLINE1.lg(94), LNam)
                    End If
                    onlineF.AddToText(vbTab & Stat1, 9, False, False)
                End If
            End If
            ' The remaining steps follow only a full rebuild.
            If OK3 Then
                If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                    If Not err1 Then
                        ' Pass control is restarted only when no earlier error occurred, and a
                        ' failed start makes the function return False.
                        If Not PTG_ACM_RDR.Init_PassControl() Then
                            err1 = True
                        End If
                    End If
                End If
                ' Both values are rebuilt from the new table, because the loop above never raises
                ' Udp4DeviceCnt.
                Udp4DeviceCnt = 0
                ACM_2F_Exists = False
                For DevCnt = 1 To ActiveDevices
                    If xDevice(DevCnt).IsUdp4Device Then
                        Udp4DeviceCnt = Udp4DeviceCnt + 1
                    End If
                    If xDevice(DevCnt).DeviceTyp2.Value = "2F" Then
                        ACM_2F_Exists = True
                    End If
                Next
                ' ---------- SPS -------------
                If ProgDeviceWaiting <> 0 Then
                    ' A pending programming job is dropped because the slots it referred to may
                    ' have moved.
                    ProgDeviceWaiting = 0
                    ProgGeraetDX = Nothing
                    ProgModemDX = Nothing
                End If
                If DevBufOK Then
                    Dim deviceNr42 As Integer
                    ' Each snapshot device missing from the new table is reported as online
                    ' elsewhere, offline, or on another line; the online-elsewhere message is
                    ' skipped for the requested device itself.
                    For DevCnt = 1 To dW1
                        deviceNr42 = DevBuf(DevCnt).DeviceNr
                        OK1 = False
                        For DevCntX = 1 To ActiveDevices
                            If xDevice(DevCntX).DeviceNr = deviceNr42 Then
                                OK1 = True : Exit For
                            End If
                        Next
                        If Not OK1 Then
                            LNam = LeserNameX(DevBuf(DevCnt))
                            DevStat = Get_DeviceStatusOnline(deviceNr42, DevLineNr, online2)
                            If online2 Then
                                If DeviceNr <= 0 OrElse deviceNr42 <> DeviceNr Then
                                    Stat1 = using1S(ONLINE1.lg(325), LNam)
                                    onlineF.AddToText(vbTab & Stat1, 9, False, False)
                                End If
                            Else
                                If DevLineNr = 0 Then
                                    Stat1 = using1S(ONLINE1.lg(94), LNam)
                                Else
                                    Stat1 = using2S(ONLINE1.lg(326), LNam, CStr(DevLineNr))
                                End If
                                onlineF.AddToText(vbTab & Stat1, 9, False, False)
                            End If
                        End If
                    Next
                    ' The snapshot is released after the report.
                    DevBuf = Nothing
                End If
            End If
            ' Errors from the loop, commit or pass-control start leave the default False result.
            If Not err1 Then
                Read_Devices = True
            End If
        End If
    End Function
End Module
