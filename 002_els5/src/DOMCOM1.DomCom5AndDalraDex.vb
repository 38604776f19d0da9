' Sends commands to remote devices, either over the RF stick (Send_DalraDex) or through domcom5e
' (Send_DomCom5), and turns the outcome into integer codes or raised errors. It also encodes
' command bytes, normalises description text, decrypts with a built-in key, keeps three stopwatch
' timers and echoes domcom5e traffic to the debug display. Send_DalraDex picks a sync word and may
' first send a wake-up broadcast. It then builds, sends and decodes the packet. LastRFTickCount4
' is the shared state: it is stamped on each RF send and on success, and zeroed when a reply
' carries a nonzero status byte.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.ErrObject
Imports System.Drawing

Partial Module DOMCOM1
    ''' <summary>
    ''' Passed to DoWait before Send_DomCom5 retries a command once.
    ''' </summary>
    Private Const IP_CLOSECOUNT As Integer = 10

    ''' <summary>
    ''' Stamping the tick count here makes the next Send_DalraDex within 2500 ticks skip the wake-up
    ''' broadcast.
    ''' </summary>
    Public Sub Set_LastRFTickCount4()
        LastRFTickCount4 = Get_TickCount()
    End Sub

    ''' <summary>
    ''' Returns 0 with xdata filled, -4 for a reply without payload, 2 for a nonzero reply status or
    ''' error 30001005, -5 for the listed device errors and -999 when the wake-up broadcast fails;
    ''' any other send error is raised as error 200.
    ''' </summary>
    Private Function Send_DalraDex(ByVal dTypB As Byte, ByVal dSNrI As Integer, ByVal bCmd As Byte, ByVal cmd2 As String, ByVal BlockNr As Integer, ByVal timeout2 As Integer, ByRef xdata As String) As Integer
        Dim stkerr As UInt32
        Dim xSendData(255) As Byte
        Dim xRecvData(255) As Byte

        Dim SendDataSize As Integer
        Dim SendReadCount As Byte
        Dim TimeoutX As Integer

        Dim tmp_s As String

        Dim msgS As String
        Dim szData As Integer
        Dim aSyncWord As UInt16

        ' Cleared first so every early return leaves the caller an empty result.
        xdata = ""

        Dim dTypH = hex0(dTypB, 2)
        Dim dSnrH = hex0(dSNrI, 8)


        Dim SkwsockCmd3 As String = cmd2
        Dim xIsUpToDat As Boolean
        ' The flag set here decides whether a wake-up broadcast precedes the command; "U6" never
        ' gets one.
        Select Case SkwsockCmd3
            Case "U6"
                xIsUpToDat = False
            Case Else
                xIsUpToDat = True
        End Select

        Dim xTickCount As Integer = Get_TickCount()
        ' Recent RF activity suppresses the wake-up, e.g. last send at 10000, now 11200: 1200 <
        ' 2500, so the flag is cleared.
        If xTickCount - LastRFTickCount4 < 2500 Then
            xIsUpToDat = False
        End If

        Dim DestSyncWord1 As Integer
        ' With a wake-up card and the flag set, the radio is tuned to 0xFFFF for the broadcast;
        ' otherwise to the stored destination word.
        If (ELS_5.USE_WAKEUPCARD AndAlso xIsUpToDat) Then
            DestSyncWord1 = &HFFFF
        Else
            DestSyncWord1 = STKCOM_4.DestSyncWord
        End If

        ' Masking to 16 bits keeps CUShort in range even if the stored word is negative or wider.
        aSyncWord = CUShort(DestSyncWord1 And &HFFFF)
        ' The radio is only rewritten when its current sync word differs, so repeated sends to one
        ' device skip the write.
        If STKCOM_4.dalradex.ReadSyncWordX() <> aSyncWord Then
            STKCOM_4.dalradex.WriteSyncWord(aSyncWord, stkerr)
            If stkerr <> 0 Then
                Err.Raise(200, Nothing, "dalradex.WriteSyncWord(0x" & hex0(DestSyncWord1, 4) & ") returned error: 0x" & Hex(stkerr))
            End If
        End If

        With xBroadcastData
            If ELS_5.USE_WAKEUPCARD Then
                If xIsUpToDat Then
                    ' The broadcast carries 24 "0" characters as data.
                    Dim data0 As String = StringS("0", 24)
                    ' A failed broadcast ends the call with -999 before any command packet is
                    ' built.
                    If Not Handle_DeviceBroadcast4(dTypH, dSnrH, data0, True) Then
                        Send_DalraDex = -999
                        Exit Function
                    End If
                    ' After waking the device, the sync word from the broadcast data becomes the
                    ' destination, and it is stored in STKCOM_4 so later calls keep using it.
                    DestSyncWord1 = ._12_SYNCWORD
                    STKCOM_4.DestSyncWord = DestSyncWord1

                    aSyncWord = CUShort(DestSyncWord1 And &HFFFF)
                    STKCOM_4.dalradex.WriteSyncWord(aSyncWord, stkerr)
                    If stkerr <> 0 Then
                        Err.Raise(200, Nothing, "dalradex.WriteSyncWord(0x" & hex0(DestSyncWord1, 4) & ") returned error: 0x" & Hex(stkerr))
                    End If
                    ' Only the "R°" command waits an extra MAX_TIMEOUT1 after the switch.
                    If cmd2 = "R°" Then pause(MAX_TIMEOUT1)
                    ' Cleared so SendCmdPacket is told no wake-up is pending for this packet.
                    xIsUpToDat = False
                End If
            End If
        End With


        LastRFTickCount4 = Get_TickCount()


        Call dalvobex.Build_PRO_RFCommand(dTypB, _
                                        dSNrI, _
                                        bCmd, _
                                        BlockNr, _
                                        DestSyncWord1, _
                                        xSendData, _
                                        SendReadCount, _
                                        TimeoutX, _
                                        SendDataSize)

        ' The size reported by Build_PRO_RFCommand acts as a floor for the timeout, e.g. timeout2
        ' 500 and size 800 give 800.
        If SendDataSize > timeout2 Then
            timeout2 = SendDataSize
        End If

        ' In debug mode, Scroll Lock raises the timeout to at least 5000.
        If DO_DEBUGMODE Then
            If My.Computer.Keyboard.ScrollLock Then
                timeout2 = MaxI(timeout2, 5000)
            End If
        End If


        ' The byte count actually sent is the packet's first byte plus one, so a first byte of 12
        ' sends 13 bytes.
        SendDataSize = xSendData(0) + 1

        If Not STKCOM_4.dalradex.SendCmdPacket(255, xSendData, SendDataSize, stkerr, xRecvData, timeout2, xIsUpToDat, SendReadCount, TimeoutX) Then
            ' Hex() gives no leading zeros, so the cases below compare against that form, e.g.
            ' 0x80 becomes "80".
            msgS = Hex(stkerr)
            Select Case msgS
                ' These device errors are logged, followed by a pause, and reported as -5 instead
                ' of being raised.
                Case "80", "20000005", "20000006", "20000009", "2000000A", "2000000B", "2000004A"

                    DisplayDebug2(using2S("ErrorCode: # # received.!", msgS, STKCom_Error(msgS, True)), Color.Red, True)
                    pause(MAX_TIMEOUT1)
                    Return -5
                Case "2000E01D"
                    DisplayDebug2(using2S("ErrorCode: # # received.!", msgS, STKCom_Error(msgS, True)), Color.Red, True)
                    pause(MAX_TIMEOUT1)
                    Return -5
                Case "3000101E"
                    DisplayDebug2(using2S("ErrorCode: # # received.!", msgS, STKCom_Error(msgS, True)), Color.Red, True)
                    pause(MAX_TIMEOUT1)
                    Return -5
                Case "2000A006"
                    DisplayDebug2(using2S("ErrorCode: # # received.!", msgS, STKCom_Error(msgS, True)), Color.Red, True)
                    pause(MAX_TIMEOUT1)
                    Return -5
                Case "30001005"
                    ' This code returns 2 immediately, without the pause.
                    DisplayDebug2(using1S("ErrorCode: # received.!", msgS), Color.Red, True)
                    Return 2
                Case Else
                    ' Eight-digit codes are matched on their first six digits; the last two become
                    ' "XX" for the text lookup while the log shows the real code, e.g. 2000D012 is
                    ' looked up as 2000D0XX.
                    If msgS.Length = 8 Then
                        Select Case Mid(msgS, 1, 6)
                            Case "2000D0", "2000E0", "3000FF"
                                tmp_s = msgS
                                Mid(msgS, 7, 2) = "XX"
                                DisplayDebug2(using2S("ErrorCode: # # received.!", tmp_s, STKCom_Error(msgS, True)), Color.Red, True)
                                pause(MAX_TIMEOUT1)
                                Return -5

                            Case "300010"
                                tmp_s = msgS
                                Mid(msgS, 7, 2) = "XX"
                                DisplayDebug2(using2S("ErrorCode: # # received.!", tmp_s, STKCom_Error(msgS, True)), Color.Red, True)
                                pause(MAX_TIMEOUT1)
                                Return -5

                        End Select
                    End If
                    ' Before raising, the command and send buffer are dumped to help trace the
                    ' failure.
                    DisplayDebug("Command: " & cmd2 & " ..........", True)
                    DisplayDebug("SendBuf: " & dalvobex.Get_SendBufDebug(), True)

                    Err.Raise(200, Nothing, "dalradex.SendCmdPacket() returned error: " & msgS & " " & STKCom_Error(msgS, True))
            End Select

        Else
            LastRFTickCount4 = Get_TickCount()
        End If
        ' Only a successful send reaches here; a nonzero status byte zeroes the tick so the
        ' 2500-tick window does not suppress the next wake-up.
        If xRecvData(1) <> 0 Then
            LastRFTickCount4 = 0
            Return 2
        Else
            ' Byte 2 of the reply is the payload length handed to the decoder.
            szData = xRecvData(2)
            If szData > 0 Then
                xdata = dalvobex.Build_PRO_RFReturnData(bCmd, xRecvData, szData)
                Return 0 'all ok
            Else
                ' In debug mode an empty reply is still decoded for its side effects, and the
                ' result is discarded.
                If DO_DEBUGMODE Then
                    dalvobex.Build_PRO_RFReturnData(bCmd, xRecvData, szData)
                End If
                Return -4
            End If
        End If
    End Function


    ''' <summary>
    ''' Maps command text to one command byte: "0x" plus two hex digits gives that value, a second
    ''' character "8" sets the high bit of the first, and "2", "4", "6", "A" shift the first letter
    ''' to lowercase, 0x81, 0xA1 or 0xE1 upward. Any other text uses its first character. cmdDesc is
    ''' filled from the DlgMF row for that byte.
    ''' </summary>
    Public Function GenCmdFromCmd2(ByVal cmd2 As String, Optional ByRef cmdDesc As String = "") As Byte
        Dim dataAddr As Integer
        Dim datalen As Byte

        Dim bCmdM As String
        Dim bCmd As Byte

        bCmdM = Mid(cmd2, 1, 1)
        ' E.g. "0x41" yields 0x41.
        If cmd2.Length = 4 AndAlso Mid(cmd2, 1, 2) = "0x" Then
            bCmdM = Chr(valHexStrI(Mid(cmd2, 3)))
        ElseIf cmd2.Length >= 2 Then
            ' E.g. "A8" yields 0xC1.
            If Mid(cmd2, 2, 1) = "8" Then
                bCmdM = Chr(Asc(bCmdM) Or &H80)
            Else
                Select Case Mid(cmd2, 2, 1)
                    Case "2"    '[abey]
                        ' These offsets assume an uppercase first letter, e.g. "B4" gives 0x82 and
                        ' "E2" gives "e".
                        bCmdM = Chr(Asc(Mid(cmd2, 1, 1)) - Asc("A") + Asc("a"))
                    Case "4"
                        bCmdM = Chr(Asc(Mid(cmd2, 1, 1)) - Asc("A") + &H81)
                    Case "6"
                        bCmdM = Chr(Asc(Mid(cmd2, 1, 1)) - Asc("A") + &HA1)
                    Case "A"
                        bCmdM = Chr(Asc(Mid(cmd2, 1, 1)) - Asc("A") + &HE1)
                End Select

            End If
        End If

        bCmd = Asc(bCmdM) And &HFF

        ' The row index into DlgMF uses the unmasked Asc value.
        Dim Index2 As Integer = Asc(bCmdM)

        ' A description exists only when column 2 of the row is filled; it then includes
        ' domcom5e's current data buffer as hex.
        If DlgMF(Index2, 2) <> "" Then
            Dim b() As Byte = Nothing
            domcom5e.Get_DataAddr(datalen, dataAddr)
            Dim ss1 As String
            If (datalen > 0) Then
                ReDim b(datalen - 1)
                domcom5e.Get_DataHexBuf(CInt(datalen), b)
                ss1 = "Data: " & MIFARE1.ByteArrayToHexAscii(b, True)
            Else
                ss1 = "<No data>"
            End If
            cmdDesc = "Command: " & cmd2 & " ( " & DlgMF(Index2, 1) & " / " & DlgMF(Index2, 2) & " / " & ss1 & " )"
        Else
            cmdDesc = "<No command description available>"
        End If

        Return bCmd

    End Function

    ''' <summary>
    ''' Without IP or USB, the RF register set is configured first and FreeSyncWord stays True. Only
    ''' in that case are results mapped below; for IP or USB the raw result is returned.
    ''' </summary>
    Private Function Send_DomCom5(ByVal dTypB As Byte, ByVal dSNrI As Integer, ByVal cmd2 As String, ByVal BlockNr As Integer, ByVal timeout2 As Integer, ByVal SendViaIP As Boolean, ByVal SendViaUSB As Boolean, ByRef xdata As String) As Integer
        Dim msgS As String

        Dim res As Integer
        Dim FreeSyncWord As Boolean = True
        Dim xisIP As Boolean = False
        xdata = ""
        Dim bCmd As Byte

        If SendViaIP Or SendViaUSB Then
            FreeSyncWord = False
        Else
            ' Characters 5 to 8 of the eight-digit hex serial are its low 16 bits, e.g. 12345678
            ' gives 0x5678.
            Dim sn As Integer = valHexStrI(Mid(hex0(dSNrI, 8), 5, 4))
            With xBroadcastData
                RFSTICK1.Set_RF_RegSet2(._11_RF_CHANNEL, sn, hex0(dTypB, 2))
            End With
        End If


        Dim ss As String = ""
        bCmd = GenCmdFromCmd2(cmd2, ss)
        ' Matched literally, including "*"; these commands get longer minimum timeouts.
        Select Case cmd2
            Case "K2*", "U*", "G6*"
                timeout2 = MaxI(timeout2, 1200)
            Case "IA*"
                timeout2 = MaxI(timeout2, 2600)
        End Select
        If DO_DEBUGMODE Then
            DisplayDebug2(StringS("-", 150), Color.Black, True)
            DisplayDebug(ss, True)
        End If


        res = domcom5e.Send_Command(dTypB, dSNrI, bCmd, cmd2, timeout2, xisIP, SendViaIP, SendViaUSB, FreeSyncWord, xdata)
        ' A -11 result whose data starts with "200000" is retried once after DoWait, with xdata
        ' preset to "<NODATA>".
        If res = -11 And xdata.StartsWith("200000") Then
            xdata = "<NODATA>"
            DoWait(IP_CLOSECOUNT)
            res = domcom5e.Send_Command(dTypB, dSNrI, bCmd, cmd2, timeout2, xisIP, SendViaIP, SendViaUSB, FreeSyncWord, xdata)
        End If
        If Not FreeSyncWord Then
            Return res
        End If

        Select Case res
            ' -4 (no payload) and 0 pass through unchanged.
            Case -4, 0        'success
            Case 1
                Err.Raise(200, Nothing, "stkcom.SendCmdPacket() returned error code: 1")
            Case 2
                ' For "IA*", status 2 counts as success without data.
                If cmd2 = "IA*" Then
                    xdata = "<NODATA>"
                    res = 0
                Else
                    Err.Raise(200, Nothing, "stkcom.SendCmdPacket() returned error code: " & res)
                End If
            Case Else
                ' For other results xdata holds the error code text, which selects between
                ' returning -5 and raising.
                Select Case xdata
                    Case "20000005", "20000006", "20000009", "2000000A", "2000000B"
                        msgS = using2S("ErrorCode: # # received.!", xdata, STKCom_Error(xdata, True))
                        DisplayDebug2(msgS, Color.Red, True)
                        Return -5
                    Case Else
                        msgS = "stkcom.SendCmdPacket() returned error: " & xdata & " " & STKCom_Error(xdata, True)
                        DisplayDebug2(msgS, Color.Red, True)
                        Err.Raise(200, Nothing, msgS)
                End Select
        End Select

        Return res
    End Function

    ''' <summary>
    ''' The ELS2Key is read from the first AES128 instance and kept in a Static, so later calls
    ''' reuse it.
    ''' </summary>
    Public Function DecryptELS2(ByVal AESKey32 As String) As String
        Static DefaultAKey As String = ""
        Dim s2 As String
        Dim abXD2 As AES128

        abXD2 = New AES128


        If DefaultAKey = "" Then
            DefaultAKey = abXD2.ELS2Key
        End If
        s2 = abXD2.Decrypt4_32(AESKey32, DefaultAKey)
        abXD2 = Nothing
        Return s2
    End Function


    Public Function Rebuild_Desc(ByVal s1 As String, ByVal maxlen As Integer) As String
        'Purpose:
        '  Rebuilds the given String
        'Result:
        '  - The resulting maximum length = maxlen
        '  - Unknown characters becomes ","
        '  - Umlaut characters becomes 2*Latin equivalent
        '  - Digits, letters, "<", ">" and SPACE characters remains
        Dim s2 As String
        Dim s3 As String
        Dim i As Integer, k As Integer

        ' Twice the input length is enough, since each character writes at most two output
        ' characters.
        s2 = Space(Len(s1) * 2)
        k = 0
        For i = 1 To Len(s1)
            s3 = UCase(Mid(s1, i, 1))
            ' k is the output position and runs ahead of i whenever a character expands, e.g.
            ' "MÜLLER" becomes "MUELLER".
            k = k + 1
            Select Case s3
                Case " "
                    Mid(s2, k, 1) = s3
                Case "0" To "9"
                    Mid(s2, k, 1) = s3
                Case "<", ">"
                    Mid(s2, k, 1) = s3
                Case "A" To "Z"
                    Mid(s2, k, 1) = s3
                Case "Ä"
                    Mid(s2, k, 1) = "A"
                    k = k + 1
                    Mid(s2, k, 1) = "E"
                Case "Ö"
                    Mid(s2, k, 1) = "O"
                    k = k + 1
                    Mid(s2, k, 1) = "E"
                Case "Ü"
                    Mid(s2, k, 1) = "U"
                    k = k + 1
                    Mid(s2, k, 1) = "E"
                Case "ß"
                    Mid(s2, k, 1) = "S"
                    k = k + 1
                    Mid(s2, k, 1) = "S"
                Case Else
                    Mid(s2, k, 1) = ","
            End Select
        Next i
        ' Unused buffer positions stay spaces, so "Ab" with maxlen 10 returns "AB  ".
        Rebuild_Desc = Mid(s2, 1, maxlen)
    End Function

    ''' <summary>
    ''' Action 1 stores the current tick and returns 0; any other action returns the ticks since
    ''' then. A negative difference falls back to the current tick count. Each of the three timers
    ''' keeps its own Static, so they run independently.
    ''' </summary>
    Private Function StopTimerHT(ByVal action As Integer) As Integer
        Static LastTickCount As Integer

        If action = 1 Then
            LastTickCount = Get_TickCount()
        Else
            Dim a2 As Integer = Get_TickCount()
            Dim res2 As Integer = a2 - LastTickCount
            If res2 < 0 Then
                res2 = a2
            End If
            Return res2
        End If
    End Function

    ''' <summary>
    ''' Same scheme as StopTimerHT with its own start tick.
    ''' </summary>
    Private Function StopTimerMF(ByVal action As Integer) As Integer
        Static LastTickCount As Integer

        If action = 1 Then
            LastTickCount = Get_TickCount()
        Else
            Dim a2 As Integer = Get_TickCount()
            Dim res2 As Integer = a2 - LastTickCount
            If res2 < 0 Then
                res2 = a2
            End If
            Return res2
        End If
    End Function

    ''' <summary>
    ''' Same scheme again, with a separate start tick.
    ''' </summary>
    Private Function SendTimer1(ByVal action As Integer) As Integer
        Static LastTickCount As Integer

        If action = 1 Then
            LastTickCount = Get_TickCount()
        Else
            Dim a2 As Integer = Get_TickCount()
            Dim res2 As Integer = a2 - LastTickCount
            If res2 < 0 Then
                res2 = a2
            End If
            Return res2
        End If
    End Function

    ''' <summary>
    ''' Echoes outgoing data as hex and ASCII; DoEvents lets the display update during the exchange.
    ''' </summary>
    Private Sub domcom_BeforeSendData(ByVal SendData As String) Handles domcom5e.BeforeSendData
        Dim res1 As String
        res1 = "SendData: "
        DisplayDebug2(res1 & StringToHex2x(SendData, True) & "  <" & AsciiStr(SendData) & ">", Color.Blue, True)
        DoEvents(False)
    End Sub

    Private Sub domcom_BeforeSendData2(ByVal RecvData As String) Handles domcom5e.BeforeSendData2
        Dim res1 As String
        res1 = "XxxxData: "
        ' The first character is dropped before display.
        DisplayDebug2(res1 & StringToHex2x(Mid(RecvData, 2), True) & "  <" & AsciiStr(Mid(RecvData, 2)) & ">", Color.Red, True)
        DoEvents(False)
    End Sub

    Private Sub domcom_ReceivedData(ByVal RecvData As String) Handles domcom5e.ReceivedData
        Dim res1 As String
        res1 = "RecvData: "
        ' Empty data is shown as a placeholder rather than an empty line.
        If RecvData = "" Then
            DisplayDebug2(res1 & "<NO DATA>", Color.DarkGoldenrod, True)
        Else
            ' Hex covers the whole string, while the ASCII part starts at the second character.
            DisplayDebug2(res1 & StringToHex2x(Mid(RecvData, 1), True) & "  <" & AsciiStr(Mid(RecvData, 2)) & ">", Color.DarkGoldenrod, True)
        End If
        DoEvents(False)
    End Sub

    Private Sub domcom_ReceivedDataInfo(ByVal RecvDataInfo As String) Handles domcom5e.ReceivedDataInfo
        DisplayDebug2(RecvDataInfo, Color.DarkGoldenrod, True)
        DoEvents(False)
    End Sub

End Module
