Imports System.Threading
Imports skwcomm4.COMMFUNC
Imports galrarel.CTRLFUNC
Imports USING1
Imports FUNCTIONS1
Imports PELSAZO.PELSAZO1
Imports PELSAZO.PELSAZOF4

Partial Public Class pelsazoF
    Inherits System.Windows.Forms.Form


    Protected Sub ComStatusThread()
        On Error GoTo ErrorFound
        Do
            Dim rcs As String
            Dim errcnt As Int32

            Dim Data As String
            Dim StateDescr As String = ""
            Dim RetInfo As String = ""

            Dim DeviceErrorCheck As Boolean
            Dim DoClearSend As Boolean = False
            Dim domcomStatus As Int32
            Dim Stat1 As Int32
            Dim Stat2 As Int32
            Dim Typ As Int32
            Dim Par As Int32
            Dim Alt As Int32
            Dim SendIfFull As Boolean

            errcnt = 0
            CheckForMsg = 0
            If (LastSendFailedData <> "") Then
                If (LastSendFlag = 0) Then
                    StateDescr = TimeDiff16(LastSendFailedTime)
                End If
                If (LastSendFlag = 1) Then
                    LastSendFlag = 2
                End If
                If (LastSendFlag = 2) Then
                    StateDescr = TimeDiff16(LastSendFailedTime)
                End If
                If (LastSendFlag = 3) Then
                    LastSendFlag = 4
                End If
                If (LastSendFlag = 4) Then
                    StateDescr = TimeDiff16(LastSendFailedTime)
                End If

                If (LastSendFlag = 0) Or (LastSendFlag = 2) Or (LastSendFlag = 4) Then
                    If (Not SendPSrvEventData(6, DeviceTypSNr5 & StateDescr, DoClearSend)) Then
                        StatusTimer(8000, 1)
                        GoTo CycleDone
                    End If
                    If (DoClearSend) Then
                        StatusTimer(ALIVE_INTERVAL_5, 1)
                        GoTo CycleDone
                    End If
                End If

                If (LastSendFlag = 0) Then StateDescr = ""
                If (Not SendPSrvEventData(LastSendFlag, LastSendFailedData & StateDescr, DoClearSend)) Then
                    StatusTimer(8000, 1)
                    GoTo CycleDone
                End If
                If (DoClearSend) Then
                    StatusTimer(ALIVE_INTERVAL_5, 1)
                    GoTo CycleDone
                End If
                LastSendFailedData = ""
                LastSendFailedTime = ""
            End If

            DeviceErrorCheck = False
            SendIfFull = False
            Typ = 0
            Par = 500
            Alt = 0

            Data = "R"
            Stat1 = -1

            Do
                domcomStatus = domcom.Send_Command(DeviceTyp, DeviceSNr, Data, Stat1, Typ, Par, Alt, False, DeviceErrorCheck, False, False, False, RetInfo)
                If (domcomStatus <> 0) Then
                    If (domcomStatus = -8) Then
                        rcs = "Message Error"
                    ElseIf (domcomStatus = -5) Then
                        rcs = "TimeOut"
                    ElseIf (domcomStatus = -4) Then
                        rcs = "Got no Return Data"
                    ElseIf (domcomStatus = -3) Then
                        rcs = "Error in Answer (Dialog-2)"
                    ElseIf (domcomStatus = -2) Then
                        rcs = "TimeOut (Dialog-2)"
                    Else
                        rcs = "Other Error: " & domcomStatus
                    End If

                    AddToRtb2("comTimer - Cmd: StatusRequest failed with rc=" & domcomStatus & " - " & rcs, Drawing.Color.DarkViolet, False)
                    If (RetInfo <> "") Then If (RetInfo <> "[0]") Then AddToRtb2("(RetInfo: " & RetInfo & ")", Drawing.Color.DarkViolet, False)
                    errcnt += 1
                    If (errcnt < 2) Then
                        Thread.Sleep(1000)
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop

            If (domcomStatus = 0) Then
                Stat1 = valHexStrB(Mid(RetInfo, 1, 2))
                Stat2 = valHexStrB(Mid(RetInfo, 9, 2))
                If (Stat2 And 128) Then CheckForMsg = 2
                If (DoEventCmdAnyway) Then
                    If (CheckForMsg = 0) Then CheckForMsg = 2
                End If

                If (Not SendConnectedDone) Then
                    AddToRtb2("comTimer - Device is online (Cmd: StatusRequest ok)", Drawing.Color.DarkViolet, False)
                    DeviceConDone = True
                    DeviceConOk = True
                    Data = DeviceTypSNr5
                    If (Not SendPSrvEventData(3, Data, DoClearSend)) Then
                        LastSendFlag = 3
                        LastSendFailedData = Data
                        LastSendFailedTime = TimeString
                    End If
                    SendConnectedDone = True
                    SendNoConnectionDone = False
                End If

                If (LastSendFailedData <> "") Then
                    DoEventCmdAnyway = True
                    StatusTimer(ALIVE_INTERVAL_5, 1)
                    GoTo CycleDone
                End If

                If (Stat1 <> LastStat1) Or (Stat2 And 15) <> LastStat2 Then
                    Data = DeviceTypSNr5 & Chr(Stat1) & Chr(Stat2 And 15)
                    If (Not SendPSrvEventData(5, Data, DoClearSend)) Then
                        LastSendFlag = 5
                        LastSendFailedData = Data
                        LastSendFailedTime = TimeString
                    End If
                    LastStat1 = Stat1
                    LastStat2 = (Stat2 And 15)
                End If

                If (LastSendFailedData <> "") Or (DoClearSend) Then
                    DoEventCmdAnyway = True
                    StatusTimer(ALIVE_INTERVAL_5, 1)
                    GoTo CycleDone
                End If

                If (CheckForMsg > 0) Then
                    Dim TempEventDataPath As String = AppDir & "temp-event.dat"
                    Dim TempEventDataLen As Int32 = 0
                    If (TempEventDataExists) Then
                        TempEventDataExists = False
                        TempEventDataHex = ReadDatFile(TempEventDataPath)
                        TempEventDataLen = Len(TempEventDataHex)
                        If (TempEventDataLen > 0) Then
                            DeleteFileData(TempEventDataPath)
                            If ((TempEventDataLen Mod 10) <> 0) Then
                                TempEventDataHex = ""
                                TempEventDataLen = 0
                            End If
                        End If
                    Else
                        TempEventDataLen = Len(TempEventDataHex)
                    End If

                    If (TempEventDataLen > 0) Then
                        Dim partTempEventDataHex = Mid(TempEventDataHex, 1, MinI(160, TempEventDataLen))
                        RetInfo = Hex2StringToString(partTempEventDataHex)
                        domcomStatus = 0
                        If (TempEventDataLen <= 160) Then
                            TempEventDataHex = ""
                        Else
                            TempEventDataHex = Mid(TempEventDataHex, 161)
                        End If
                    Else
                        If (GetDeviceEventsFirstTime) Then
                            GetDeviceEventsFirstTime = False
                            FullEventBlockReceivedTick = Get_TickCount()
                        End If

                        Data = "V"
                        domcomStatus = domcom.Send_Command(DeviceTyp, DeviceSNr, Data, -1, Typ, Par, Alt, SendIfFull, DeviceErrorCheck, False, False, False, RetInfo)
                    End If

                    If (domcomStatus = 0) Then
                        If (RetInfo <> "") Then
                            If (TempEventDataLen = 0) Then
                                HandleEventDataActive = True
                                HandleEventData(RetInfo)
                                HandleEventDataActive = False
                            End If
                            Data = DeviceTypSNr5 & RetInfo
                            If (Not SendPSrvEventData(0, Data, DoClearSend)) Then
                                LastSendFlag = 0
                                LastSendFailedData = Data
                                LastSendFailedTime = TimeString
                            End If
                        End If
                    End If
                Else
                    domcomStatus = -4
                End If

                If (LastSendFailedData <> "") Or (DoClearSend) Then
                    DoEventCmdAnyway = True
                    StatusTimer(ALIVE_INTERVAL_5, 1)
                    GoTo CycleDone
                End If

                If (domcomStatus = 0) And (Len(RetInfo) = 80) Then
                    StatusTimer(200, 1)
                    DoEventCmdAnyway = True
                ElseIf (domcomStatus = 0) Or (domcomStatus = -4) Then
                    StatusTimer(500, 1)
                    DoEventCmdAnyway = False
                Else
                    StatusTimer(ALIVE_INTERVAL_5, 1)
                    DoEventCmdAnyway = True
                End If
            Else
                If (Not SendNoConnectionDone) Then
                    AddToRtb2("comTimer - Device is offline (Cmd: StatusRequest failed)", Drawing.Color.DarkViolet, False)
                    DeviceConDone = True
                    DeviceConOk = False
                    Data = DeviceTypSNr5
                    If (Not SendPSrvEventData(1, Data, DoClearSend)) Then
                        LastSendFlag = 1
                        LastSendFailedData = Data
                        LastSendFailedTime = TimeString
                    End If
                    SendNoConnectionDone = True
                    SendConnectedDone = False
                End If

                DoEventCmdAnyway = True
                StatusTimer(ALIVE_INTERVAL_5, 1)
            End If

CycleDone:
            comTimerActive = False
            RestartComStatusThread = False
            If (CancelProgram) Then Exit Sub

            Do
                Thread.Sleep(40)
                If (RestartComStatusThread) Then
                    Exit Do
                End If
                If (CancelProgram) Then
                    Exit Do
                End If
            Loop While (True)
        Loop While (Not CancelProgram)
        Exit Sub

ComThreadEnd:
        comTimerActive = False
        Exit Sub

ErrorFound:
        AddToRtb2(using2S("ComStatusThread - Error: # - #", CStr(Err.Number And 65535), Err.Description), Drawing.Color.Red, True)
        Resume ComThreadEnd
    End Sub

    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Int32, ByVal idx As Int32, ByRef Buffer() As Byte)
        Dim part_str As String
        Dim i As Int32
        Dim snr_str As String = hex0(DeviceSNr, 8)

        i = 1
        Do
            part_str = Mid(snr_str, i, 2)
            Buffer(idx) = CByte(Val("&H" & part_str))
            idx += 1
            i += 2
        Loop Until i >= 9
    End Sub

    Private Sub Crypto(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Int32, ByVal buf() As Byte, ByRef bufX() As Byte)
        Dim EncArray(5) As Byte
        Dim cnt As Int32
        Dim cnt2 As Int32
        Dim cnt3 As Int32
        Dim cnt4 As Int32
        Dim SkipIdx As Int32

        SkipIdx = 6

        System.Array.Clear(bufX, 0, bufX.Length)
        For cnt = 0 To buf(0)
            bufX(cnt) = buf(cnt)
        Next

        EncArray(0) = DeviceTyp
        Insert_DeviceSNr(DeviceSNr, 1, EncArray)

        EncArray(0) = EncArray(0) Xor CByte(72)
        EncArray(1) = EncArray(1) Xor CByte(97)
        EncArray(2) = EncArray(2) Xor CByte(114)
        EncArray(3) = EncArray(3) Xor CByte(114)
        EncArray(4) = EncArray(4) Xor CByte(121)

        cnt2 = 2
        cnt3 = 4
        For cnt4 = 1 To bufX(0) - 3
            bufX(cnt2) = bufX(cnt2) Xor EncArray(cnt3)
            If (cnt2 = SkipIdx) Then
                cnt2 = cnt2 + 3
            Else
                cnt2 = cnt2 + 1
            End If
            If (cnt3 = 0) Then
                EncArray(5) = EncArray(0)
                EncArray(0) = CByte((EncArray(0) And 31) * 8 + (EncArray(1) And 224) \ 32)
                EncArray(1) = CByte((EncArray(1) And 31) * 8 + (EncArray(2) And 224) \ 32)
                EncArray(2) = CByte((EncArray(2) And 31) * 8 + (EncArray(3) And 224) \ 32)
                EncArray(3) = CByte((EncArray(3) And 31) * 8 + (EncArray(4) And 224) \ 32)
                EncArray(4) = CByte((EncArray(4) And 31) * 8 + (EncArray(5) And 224) \ 32)
                cnt3 = 4
            Else
                cnt3 = cnt3 - 1
            End If
        Next

    End Sub

    Private Sub HandleUdp2Data(ByVal udp2Data As String, ByRef IsITTCommand As Boolean, ByRef retstring As String)
        Dim zzc As Boolean
        Dim buf() As Byte
        Dim cntx As Int32
        Dim bufX() As Byte
        Dim StatFlag As Int32
        Dim cmdI As Int32
        Dim hexDeviceSNr As String
        Dim datalen As Int32
        Dim cmdreceived As String
        Dim idx As Int32
        Dim hexdump As String
        Dim holidaycount As Int32
        Dim errdescr As String
        Dim rc As Int32

        cmdI = Asc(Mid(udp2Data, 7, 1))
        If (cmdI < 128) Then
            cmdreceived = Chr(cmdI)
        Else
            cmdI = cmdI Xor 128
            cmdreceived = Chr(cmdI) & "8"
        End If
        AddToRtb2("Command: " & cmdreceived & " received", Drawing.Color.Green, False)

        Select Case (cmdreceived)
            Case "0", "3", "D", "K", "L", "P8"
                datalen = Asc(Mid(udp2Data, 8, 1)) + 10
                If (Len(udp2Data) <> datalen) OrElse (datalen > 255) Then
                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                Else
                    ReDim buf(datalen)
                    ReDim bufX(datalen)
                    buf(0) = CByte(datalen)
                    For cntx = 1 To datalen
                        buf(cntx) = CByte(Asc(Mid(udp2Data, cntx, 1)))
                    Next
                    Crypto(DeviceTyp, DeviceSNr, buf, bufX)

                    hexDeviceSNr = StringS(" ", datalen * 2)
                    idx = 1
                    For cntx = 1 To datalen
                        Mid(hexDeviceSNr, idx, 2) = hex0(bufX(cntx), 2)
                        idx += 2
                    Next

                    StatFlag = bufX(datalen - 1)

                    datalen = datalen - 10

                    AddToRtb2("Datalength = " & datalen, Drawing.Color.Green, False)

                    If (Mid(hexDeviceSNr, 3, 2) <> DeviceTyp2 _
                    OrElse Mid(hexDeviceSNr, 5, 8) <> DeviceSNr8) Then
                        AddToRtb2("Error DeviceTyp or DeviceSNr.!", Drawing.Color.DarkViolet, False)
                    Else
                        Select Case (cmdreceived)
                            Case "0"
                                If (datalen <> 6) Then
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                hexdump = Mid(hexDeviceSNr, 17, 12)
                                AddToRtb2("HexData: " & hexdump & " received", Drawing.Color.Green, False)
                                StammNrUpdateDone = True
                                ForceStammNrUpdateCnt = 5
                                IsITTCommand = True

                            Case "3"
                                If (datalen = 0) Then
                                    zzc = True
                                ElseIf (datalen = 20) Then
                                    hexdump = Mid(hexDeviceSNr, 17, 40)
                                    AddToRtb2("HexData: " & hexdump & " received", Drawing.Color.Green, False)
                                    idx = 1
                                    For cntx = 0 To 4
                                        SetValidTo(cntx) = (Mid(hexdump, idx, 8))
                                        WriteIniStringIfUnequal(ITT_Inifile, "Settings", "SetValidTo_" & cntx, SetValidTo(cntx))
                                        WriteIniStringIfUnequal(ITT_Inifile2, "Settings", "SetValidTo_" & cntx, SetValidTo(cntx))
                                        idx += 8
                                    Next
                                Else
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                IsITTCommand = True

                            Case "D"
                                If (datalen <> 8) Then
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If

                                Dim mi As Int32
                                Dim h As Int32
                                Dim d As Int32
                                Dim mt As Int32
                                Dim j1 As Int32
                                Dim j2 As Int32
                                Dim wd As Int32
                                Dim sec As Int32
                                Dim FullStr As String
                                Dim dt As Date
                                Dim errnr As Int32

                                d = bufX(9)
                                mt = bufX(10)
                                j1 = bufX(11) * 100
                                j2 = bufX(12)
                                wd = bufX(13)
                                h = bufX(14)
                                mi = bufX(15)
                                sec = bufX(16)
                                FullStr = str0(j1 + j2, 4) & "-" _
                                & str0(mt, 2) & "-" _
                                & str0(d, 2) & " " _
                                & str0(h, 2) & ":" _
                                & str0(mi, 2) & ":" _
                                & str0(sec, 2)
                                AddToRtb2("Date/time (DB) = " & FullStr, Drawing.Color.Green, False)
                                On Error Resume Next
                                dt = CDate(FullStr)
                                errnr = Err.Number
                                On Error GoTo 0
                                If (errnr <> 0) Then
                                    AddToRtb2("Error converting date/time.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                On Error Resume Next
                                Today = dt
                                errnr = Err.Number
                                errdescr = Err.Description
                                If (errnr = 0) Then
                                    TimeOfDay = dt
                                    errnr = Err.Number
                                    errdescr = Err.Description
                                End If
                                On Error GoTo 0
                                If (errnr <> 0) Then
                                    AddToRtb2(using2S("Error: # (#) while setting date/time.!", CStr(errnr), errdescr), Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                AddToRtb2("Date/time (GR) = " & Now.ToString, Drawing.Color.Blue, False)
                                Wochentag = 0

                            Case "K"
                                If (datalen Mod 4 <> 0) Then
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                holidaycount = datalen \ 4
                                AddToRtb2(using1I("Setting up # holiday(s)", holidaycount), Drawing.Color.Blue, False)

                                errdescr = ""
                                If (Not InsertFeiertage(bufX, holidaycount, itt4db3.OdbcConITT, errdescr)) Then
                                    DisplayDebugMsg(errdescr, True)
                                End If
                                Wochentag = 0

                            Case "L"
                                If (datalen <> 100) Then
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If

                                Dim ZeitzonenID As Int32
                                ZeitzonenID = bufX(9)
                                AddToRtb2(using1I("Setting up timezone: #", ZeitzonenID), Drawing.Color.Blue, False)

                                errdescr = ""
                                If (Not UpdateOrInsertZeitzone(bufX, ZeitzonenID, itt4db3.OdbcConITT, errdescr)) Then
                                    DisplayDebugMsg(errdescr, True)
                                End If

                            Case "P8"
                                Dim vacationcount As Int32
                                If (datalen Mod 6 <> 0) Then
                                    AddToRtb2("Error datalength.!", Drawing.Color.DarkViolet, False)
                                    GoTo NextBlock1
                                End If
                                vacationcount = datalen \ 6
                                AddToRtb2(using1I("Setting up # vacations(s)", vacationcount), Drawing.Color.Blue, False)

                                errdescr = ""
                                If (Not InsertFerientage(bufX, vacationcount, itt4db3.OdbcConITT, errdescr)) Then
                                    DisplayDebugMsg(errdescr, True)
                                End If
                                Wochentag = 0

                        End Select

                        If (IsITTCommand) AndAlso (zzc = True) Then
                            Dim buf1(32) As Byte
                            Dim buf2(32) As Byte

                            buf1(0) = &H20
                            buf1(1) = CByte(97)
                            buf1(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, buf1)
                            buf1(7) = CByte((cmdI + 32) And 255)
                            buf1(8) = &H16
                            buf1(9) = CByte((StatFlag) And 255)
                            buf1(10) = CByte(0)
                            buf1(11) = valHexStrB(Mid(SetValidTo(0), 1, 2))
                            buf1(12) = valHexStrB(Mid(SetValidTo(0), 3, 2))
                            buf1(13) = valHexStrB(Mid(SetValidTo(0), 5, 2))
                            buf1(14) = valHexStrB(Mid(SetValidTo(0), 7, 2))
                            buf1(15) = valHexStrB(Mid(SetValidTo(1), 1, 2))
                            buf1(16) = valHexStrB(Mid(SetValidTo(1), 3, 2))
                            buf1(17) = valHexStrB(Mid(SetValidTo(1), 5, 2))
                            buf1(18) = valHexStrB(Mid(SetValidTo(1), 7, 2))
                            buf1(19) = valHexStrB(Mid(SetValidTo(2), 1, 2))
                            buf1(20) = valHexStrB(Mid(SetValidTo(2), 3, 2))
                            buf1(21) = valHexStrB(Mid(SetValidTo(2), 5, 2))
                            buf1(22) = valHexStrB(Mid(SetValidTo(2), 7, 2))
                            buf1(23) = valHexStrB(Mid(SetValidTo(3), 1, 2))
                            buf1(24) = valHexStrB(Mid(SetValidTo(3), 3, 2))
                            buf1(25) = valHexStrB(Mid(SetValidTo(3), 5, 2))
                            buf1(26) = valHexStrB(Mid(SetValidTo(3), 7, 2))
                            buf1(27) = valHexStrB(Mid(SetValidTo(4), 1, 2))
                            buf1(28) = valHexStrB(Mid(SetValidTo(4), 3, 2))
                            buf1(29) = valHexStrB(Mid(SetValidTo(4), 5, 2))
                            buf1(30) = valHexStrB(Mid(SetValidTo(4), 7, 2))
                            buf1(32) = &HD
                            rc = 0
                            For cntx = 2 To 30
                                rc = rc + buf1(cntx)
                            Next
                            buf1(31) = CByte(rc And 255)
                            Crypto(DeviceTyp, DeviceSNr, buf1, buf2)

                            retstring = Chr(buf2(1))
                            For cntx = 2 To 32
                                retstring = retstring & Chr(buf2(cntx))
                            Next
                        ElseIf (IsITTCommand) Then
                            Dim buf1(12) As Byte
                            Dim buf2(12) As Byte

                            buf1(0) = 12
                            buf1(1) = CByte(97)
                            buf1(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, buf1)
                            buf1(7) = CByte((cmdI + 32) And 255)
                            buf1(8) = 2
                            buf1(9) = CByte((StatFlag) And 255)
                            buf1(10) = CByte(0)
                            buf1(12) = &HD
                            rc = 0
                            For cntx = 2 To 10
                                rc = rc + buf1(cntx)
                            Next
                            buf1(11) = CByte(rc And 255)
                            Crypto(DeviceTyp, DeviceSNr, buf1, buf2)

                            retstring = Chr(buf2(1))
                            For cntx = 2 To 12
                                retstring = retstring & Chr(buf2(cntx))
                            Next
                        End If
                    End If
                End If
            Case Else
                Select Case (cmdreceived)
                    Case "F"
                        StammNrUpdateDone = True
                    Case "G"
                        StammNrDeleteDone = True
                    Case "H"
                End Select
        End Select

NextBlock1:
        AddToRtb2("------------------------------------------------------------------------------------", Drawing.Color.Black, False)

    End Sub


End Class
