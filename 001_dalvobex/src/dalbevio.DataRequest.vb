' Sends one command to a device over the shared comm link and turns the reply into a return code
' and a text result for the caller. Send_Data_Request hands KDS, PTG and Dallevex devices to their
' own senders. It drives IsButDevice devices group by group through Send_BI_Command. Every other
' device gets one frame from Build_Command, Build_PRO_Command or Build_PRO_TestCmd, which is
' written to Comm_Output and read back through Get_CommData under xTimer. The reply is copied into
' the shared recvbuf and recvbufX arrays, decrypted, checked field by field and passed to a
' Build_* formatter chosen by cmd1. The result is True only when formatted data was produced, so
' callers must read retcode as well as the Boolean.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class domcom

#Region "Interface Function"

    ''' <summary>
    ''' cmd1 selects the command, block is used only as its magnitude, and xwait is the reply
    ''' timeout handed to xTimer, which may be shortened locally. The codes this function itself
    ''' sets are: -1 for a command it cannot format, -2 or -5 on timeout, -3 or -8 on a rejected
    ''' reply, -7 for a handheld that answered only "a", and -4 where a command yields no data.
    ''' Status values 1 or 2 are copied from the device, and the BI path can also report 20.
    ''' </summary>
    Private Function Send_Data_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, _
                ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, _
                ByRef retcode As Integer, ByRef retinfo As String) As Boolean

        Dim tx_count As Integer
        Dim result As Boolean
        Dim rx_ok As Boolean

        Dim ch_sel As Integer
        Dim ch As String = ""

        Dim s As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim iSrcIndex As Integer
        Dim crypto_ofs As Integer
        Dim ah As Integer
        Dim ab As Integer

        Dim command As String = ""
        Dim datastring As String = ""
        Dim DallevexRxEncr As String = ""
        Dim calc_crc As Short
        Dim crc_b1 As Byte

        Dim W_1 As Boolean
        Dim A_Retry As Boolean
        Dim A_Read_Finished As Boolean
        Dim bi_ok As Boolean

        Dim A_Read As Boolean
        Dim A_Read_Door As Boolean
        Dim A_Read_Lightbarn As Boolean
        Dim A_Read_Operation As Boolean
        Dim A_Read_Buffer As Boolean
        Dim A_Read_One As Boolean
        Dim A_Write_One As Boolean
        Dim A_Set As Boolean
        Dim A_Powerup As Boolean
        Dim A_Trace As Boolean

        Dim A_SubFunc As Byte

        Dim cpk_last_result As Integer
        Dim cpk_last_retinfo As String = ""

        ' retcode starts at 0 and both receive buffers are cleared before dispatch, so the KDS,
        ' PTG and Dallevex senders also start with empty recvbuf and recvbufX.
        retcode = 0
        Array.Clear(recvbuf, 0, recvbuf.Length)
        Array.Clear(recvbufX, 0, recvbufX.Length)

        ' KDS, PTG and Dallevex devices are handled entirely by their own senders.
        If (IsKdsDevice) Then
            result = SendToKDS(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
            Return result
        End If

        If (IsPtgDevice) Then
            result = SendToPTG(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
            Return result
        End If

        If (IsDallevex) Then
            result = SendToTHK(cmd1, xwait, DeviceTyp, DeviceSNr, retcode, retinfo)
            Return result
        End If

        Clear_Comm()

        Dim SetPowerUp As Boolean

        ' SetPowerUp is true for non-ACM, non-Pro devices whose type is not 21. It later makes a
        ' non-handheld request send "Z" instead of cmd1. "R", &HCA and &HCB clear it again below.
        SetPowerUp = ((DeviceTyp <> 21) And (IsAcmDevice = False) And (IsProDevice = False))

        If (IsProDevice = False) Then

            ' s counts the reply bytes beyond the LEN value: 10 for non-Pro devices here, 6 or 9
            ' for Pro devices below. The receive loops add it to LEN to know when a reply is
            ' complete.
            s = 10

            ' Option Compare Text makes these string cases case-insensitive, so "b" selects the
            ' same branch as "B". Apart from SetPowerUp, the flags are set only for IsButDevice
            ' devices.
            Select Case cmd1

                Case "4"
                    If (IsButDevice) Then
                        A_Write_One = True
                    End If
                Case "B", "D"
                    If (IsButDevice) Then
                        A_Read_One = True
                    End If
                Case "E"
                    If (IsButDevice) Then
                        A_Read_Operation = True
                    End If
                Case "M" ' TestMode
                    If (IsButDevice) Then
                        A_Set = True
                    End If
                Case "N"
                    If (IsButDevice) Then
                        A_Read_Buffer = True
                    End If
                Case "Q"
                    If (IsButDevice) Then
                        A_Read = True
                    End If
                Case "R"
                    SetPowerUp = False
                    If (IsButDevice) Then
                        A_Powerup = True
                    End If
                Case "U"
                    If (IsButDevice) Then
                        A_Read_Lightbarn = True
                    End If
                Case Chr(&HCA)
                    SetPowerUp = False
                Case Chr(&HCB)
                    SetPowerUp = False

            End Select

            ' BI path: after Build_BI_Command, the loop reads sendbufX from index 1 up to
            ' sendbufXLen in 4-byte groups. Each group is sent as its own 6-byte frame.
            If (IsButDevice) Then
                Build_BI_Command(cmd1, DeviceSNr, System.Math.Abs(block), A_SubFunc)

                datastring = ""
                tx_count = sendbufXLen

                ch_sel = 1
                Do While (ch_sel <= tx_count)

                    ' iSrcIndex is the 1-based group number: ch_sel 1, 5 and 9 give groups 1, 2
                    ' and 3. A_SubFunc is not reset per group, so a group whose mode assigns
                    ' nothing reuses the previous group's sub-function.
                    iSrcIndex = (ch_sel + 3) \ 4

                    ' Write-one mode writes the object ID with xwait = WAIT_OK in group 1, then
                    ' pauses 200 ms and writes the IDG ID in group 2.
                    If (A_Write_One) Then

                        Select Case iSrcIndex

                            Case 1
                                xwait = WAIT_OK
                                A_SubFunc = BI_CMD_WRITE_OBJECT_ID
                            Case 2
                                DoWait(200)
                                Application.DoEvents()
                                A_SubFunc = BI_CMD_WRITE_IDG_ID

                        End Select

                    ElseIf (A_Read_Lightbarn) Then

                        ' Lightbarn mode reads the IDG type in group 1. The following groups
                        ' alternate object-ID and IDG-ID reads, each after a 20 ms pause.
                        Select Case iSrcIndex

                            Case 1
                                xwait = WAIT_OK
                                A_SubFunc = BI_CMD_READ_IDG_TYP

                            Case 2, 4, 6, 8, 10, 12, 14, 16, 18, 20
                                DoWait(20)
                                Application.DoEvents()

                                ' The first byte of the group is overwritten with a pair index.
                                ' Groups 2 and 3 both give 1, groups 4 and 5 give 2, up to 10 for
                                ' groups 20 and 21. Option Strict Off lets this Integer narrow to
                                ' Byte implicitly.
                                sendbufX(ch_sel) = iSrcIndex \ 2
                                A_SubFunc = BI_CMD_READ_OBJECT_ID

                            Case 3, 5, 7, 9, 11, 13, 15, 17, 19, 21
                                DoWait(20)
                                Application.DoEvents()

                                sendbufX(ch_sel) = (iSrcIndex - 1) \ 2
                                A_SubFunc = BI_CMD_READ_IDG_ID

                        End Select

                    ElseIf (A_Set) Then

                        ' TestMode sequence: group 1 uses sub-function 20, group 2 turns test mode
                        ' on, group 3 sets the door state after 100 ms, and group 4 turns test
                        ' mode off. A_Read_Door marks group 3, so its failure is recorded instead
                        ' of ending the call.
                        Select Case iSrcIndex

                            Case 1
                                A_SubFunc = 20
                            Case 2
                                ' Start TestMode
                                A_SubFunc = BI_CMD_TESTMODE_RDR_ON
                            Case 3
                                DoWait(100)
                                Application.DoEvents()
                                A_Read_Door = True
                                A_SubFunc = BI_CMD_SET_DOORSTATE
                            Case 4
                                ' Exit TestMode
                                A_SubFunc = BI_CMD_TESTMODE_RDR_OFF

                        End Select

                    ElseIf (A_Read) Then

                        ' Read mode uses sub-function 8 in group 1. Group 2 repeats 8 because
                        ' nothing is assigned there, and group 3 reads the STG version.
                        Select Case iSrcIndex

                            Case 1
                                A_SubFunc = 8
                            Case 3
                                A_SubFunc = BI_CMD_READ_STG_VERSION

                        End Select

                    End If

                    ' These timing and power-up steps apply after the mode-specific choices above
                    ' and can override them. Power-up waits 100 ms before group 1 and forces
                    ' sub-function 21 for group 2. Read-operation waits 200 ms before group 2.
                    ' Read-one waits 200 ms before group 7 and 10 ms before every group.
                    Select Case iSrcIndex
                        Case 1
                            If (A_Powerup) Then
                                DoWait(100)
                                Application.DoEvents()
                            End If
                        Case 2
                            If (A_Powerup) Then
                                A_SubFunc = 21
                            End If

                            ' wait 200 ms
                            If (A_Read_Operation) Then
                                DoWait(200)
                                Application.DoEvents()
                            End If

                        Case 7
                            If (A_Read_One) Then
                                DoWait(200)
                                Application.DoEvents()
                            End If
                    End Select

                    If (A_Read_One) Then
                        DoWait(10)
                        Application.DoEvents()
                    End If

                    ' The frame is built in the shared sendbuf before Send_BI_Command is called:
                    ' length 6, the sub-function, then the four bytes of the current group.
                    sendbuf(0) = 6
                    sendbuf(1) = A_SubFunc
                    sendbuf(2) = sendbufX(ch_sel + 0)
                    sendbuf(3) = sendbufX(ch_sel + 1)
                    sendbuf(4) = sendbufX(ch_sel + 2)
                    sendbuf(5) = sendbufX(ch_sel + 3)

                    ' A failure with retcode -8, -5 or 2 is retried once. Any other failure, or a
                    ' second failure, ends the loop with bi_ok False. Because the sub-function 23
                    ' test comes after A_Retry is cleared, sub-function 23 is never retried.
                    A_Retry = True
                    bi_ok = False
                    Do While (True)

                        If (Send_BI_Command(cmd1, xwait, retcode, ch, retinfo)) Then
                            bi_ok = True
                            Exit Do
                        End If

                        If A_Retry And ((retcode = -8) Or (retcode = -5) Or (retcode = 2)) Then
                            A_Retry = False
                        Else
                            Exit Do
                        End If

                        If (A_SubFunc = 23) Then
                            Exit Do
                        End If

                    Loop

                    If (bi_ok = False) Then
                        ' A failure in the door-state group records retcode and retinfo, drops the
                        ' partial data and sets ch_sel to sendbufXLen - 7. After the +4 step below
                        ' this becomes sendbufXLen - 3, the start of the last group when the
                        ' length is a multiple of 4. Example: sendbufXLen 16 gives 9, then 13,
                        ' which is group 4, so test mode is still switched off.
                        If (A_Read_Door) Then
                            cpk_last_result = retcode
                            cpk_last_retinfo = retinfo
                            A_Read_Door = False
                            ch_sel = sendbufXLen - 7
                            datastring = ""
                            ch = ""
                        Else
                            ' Any other failure ends the call with False and the device's retcode,
                            ' unless that retcode is 20. In that case a two-step sequence follows,
                            ' both steps sent as command "9": first sub-function 21 with four zero
                            ' bytes, then sub-function 20.
                            If (retcode <> 20) Then
                                Return result
                            End If

                            sendbuf(1) = 21
                            sendbuf(2) = &H0
                            sendbuf(3) = &H0
                            sendbuf(4) = &H0
                            sendbuf(5) = &H0
                            Send_BI_Command("9", xwait, retcode, ch, retinfo)
                            DoWait(100)
                            Application.DoEvents()

                            ' The second step carries either the bytes 1 to 4 for a buffer read,
                            ' or the encoded serial number inserted from sendbuf(2).
                            sendbuf(1) = 20

                            If (A_Read_Buffer) Then
                                sendbuf(2) = 1
                                sendbuf(3) = 2
                                sendbuf(4) = 3
                                sendbuf(5) = 4
                            Else
                                Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 2, sendbuf)
                            End If

                            If (Send_BI_Command("9", xwait, retcode, ch, retinfo) = False) Then
                                Return result
                            End If

                            ' Even when the sequence succeeds, the call returns False: retcode is
                            ' -4 for command "0" and 20 for every other command.
                            If (cmd1 = "0") Then
                                retcode = -4
                            Else
                                retcode = 20
                            End If
                            DoWait(100)
                            Application.DoEvents()
                            Return result
                        End If
                    End If

                    ' After a successful group, sub-functions 20, 21 and the two test-mode values
                    ' only wait 100 ms and add no data. An empty answer to an object-ID read
                    ' leaves the group loop, so reading stops at the first empty slot. Every other
                    ' answer is appended to datastring.
                    Select Case A_SubFunc
                        Case 20, 21
                            DoWait(100)
                            Application.DoEvents()
                        Case BI_CMD_TESTMODE_RDR_ON, BI_CMD_TESTMODE_RDR_ON + 1
                            DoWait(100)
                            Application.DoEvents()
                        Case BI_CMD_READ_OBJECT_ID
                            If (ch = "") Then
                                Exit Do
                            End If
                            datastring = datastring & ch

                        Case Else
                            datastring = datastring & ch

                    End Select

                    ' For "I" and "W", the first two bytes of the request group follow each
                    ' answer, so each entry in datastring carries the request bytes it answers.
                    If (cmd1 = "I") Or (cmd1 = "W") Then
                        datastring = datastring & Chr(sendbufX(ch_sel + 0)) & Chr(sendbufX(ch_sel + 1))
                    End If

                    ch_sel = ch_sel + 4

                Loop

                ' BI results are mapped by cmd1. Commands listed with -4 return False without
                ' data. Reading commands pass datastring raw or through a Build_*_BUT formatter
                ' and return True. An unrecognized cmd1 gives retcode -1.
                Select Case cmd1

                    Case "0"
                        retcode = -4
                        Return result
                    Case "1"
                        retcode = -4
                        Return result
                    Case "2"
                        retcode = -4
                        Return result
                    Case "3"
                        retinfo = datastring
                    Case "4"
                        retcode = -4
                        Return result
                    Case "5"
                        retcode = -4
                        Return result
                    Case "6"
                        retcode = -4
                        Return result
                    Case "9"
                        retinfo = datastring
                    Case "B"
                        retcode = -4
                        Return result
                    Case "C"
                        retinfo = Build_EpromData_BUT(datastring)
                    Case "D"
                        retcode = -4
                        Return result
                    Case "E"
                        retinfo = Build_DateTime_BUT(datastring)
                    Case "F"
                        retcode = -4
                        Return result
                    Case "G"
                        retcode = -4
                        Return result
                    Case "H"
                        retcode = -4
                        Return result
                    Case "I"
                        retinfo = datastring
                    Case "K"
                        retcode = -4
                        Return result
                    Case "M"
                        ' "M" always returns False. If the door-state group failed with a nonzero
                        ' retcode, that stored retcode and retinfo are reported instead of -4.
                        If (cpk_last_result <> 0) Then
                            retcode = cpk_last_result
                            retinfo = cpk_last_retinfo
                        Else
                            retcode = -4
                        End If
                        Return result
                    Case "N"
                        retinfo = Build_SerialNo_BUT(datastring)
                    Case "L"
                        retcode = -4
                        Return result
                    Case "Q"
                        retinfo = Build_Version_BUT(datastring)
                    Case "R"
                        retinfo = Build_EpromData_BUT(datastring)
                    Case "T"
                        retinfo = datastring
                    Case "U"
                        retinfo = Build_Key_BUT(datastring)

                        ' An empty key string from Build_Key_BUT is reported as retcode 2 with a
                        ' False result.
                        If (retinfo = "") Then
                            retcode = 2
                            Return result
                        End If

                    Case "V"
                        retinfo = Build_Pointer_BUT(datastring)
                    Case "W"
                        retinfo = datastring
                    Case Chr(208)
                        retcode = -4
                        Return result
                    Case Chr(209)
                        ' Chr(209) returns the raw data only when Eprom_dLen is 0; otherwise it
                        ' reports -4.
                        If (Eprom_dLen = 0) Then
                            retinfo = datastring
                        Else
                            retcode = -4
                            Return result
                        End If
                    Case Else
                        retcode = -1
                        Return result

                End Select

                result = True
                Return result

            End If
        End If ' IsProDevice

        ' Pro devices use s = 6 with Build_PRO_TestCmd in test mode, and s = 9 with
        ' Build_PRO_Command otherwise. Both frames are then read from sendbufX.
        If (IsProDevice) Then
            If (ProTestModeEnabled) Then
                s = 6
                Build_PRO_TestCmd(cmd1, xwait)

            Else
                s = 9
                Build_PRO_Command(cmd1, System.Math.Abs(block), DeviceTyp, DeviceSNr)

            End If

        Else
            ' A non-handheld device with SetPowerUp is sent "Z" with block 0 and UseIRDongle False
            ' in place of cmd1.
            If ((SetPowerUp) And (IsHandheld = False)) Then
                Build_Command("Z", 0, DeviceTyp, DeviceSNr, False, UseIRDongle)

            Else
                Build_Command(cmd1, System.Math.Abs(block), DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle)
            End If
        End If ' IsProDevice

        ' sendbufX(0) holds the frame length. Bytes 1 to that length become one character each
        ' through Chr, forming the string written to Comm_Output.
        tx_count = sendbufX(0)

        ch_sel = 1
        Do While (ch_sel <= tx_count)
            command = command & Chr(sendbufX(ch_sel))
            ch_sel = ch_sel + 1
        Loop

        ' Dallevex AES path. Chunks are collected until their length is a multiple of 16, and only
        ' then decoded. LEN at char 8 of the decoded text, plus s, gives the expected length. The
        ' wait ends only when the decoder reports the last block and the length matches.
        If (DallevexAESIndex > 0) Then
            command = THK_Encode_1_15(command)

            Comm_Output = command
            Application.DoEvents()

            ' Each received chunk re-arms the timer, so xwait limits the silence between chunks
            ' rather than the whole reply.
            xTimer(xwait, 1)
            W_1 = True
            i = -1
            datastring = ""
            command = ""

            Do While (True)
                ab = Get_CommData(datastring)

                If (ab < 0) Then
                    retinfo = datastring
                    retcode = ab
                    Return result

                ElseIf (ab > 0) Then

                    ah = Len(datastring)
                    ' More than 240 undecoded characters stops the wait with the text "LEN" as the
                    ' reply. That text then goes through the same checks as a received frame.
                    If (ah > 240) Then
                        command = "LEN"
                        tx_count = Len(command)
                        W_1 = False
                        Exit Do
                    End If

                    If (ah Mod 16 = 0) Then
                        DallevexRxEncr = THK_Decode_1_15(datastring, A_Read_Finished)
                        ' A chunk that THK_Decode_1_15 cannot decode ends the wait with "AES" as
                        ' the reply text, in the same way.
                        If (DallevexRxEncr = "") Then
                            command = "AES"
                            tx_count = Len(command)
                            W_1 = False
                            Exit Do
                        End If
                        command = command & DallevexRxEncr
                        tx_count = Len(command)

                        datastring = ""

                        ' i is fixed once, from the 8th decoded character. Example: LEN 20 with s
                        ' 10 waits for 30 decoded bytes together with the decoder's last-block
                        ' flag.
                        If ((i = -1) And (tx_count > 7)) Then
                            i = Asc(Mid(command, 8, 1)) + s
                        End If

                        If ((A_Read_Finished) And (tx_count = i)) Then
                            W_1 = False
                            Exit Do
                        End If

                    End If

                    xTimer(xwait, 1)

                Else
                    Application.DoEvents()
                End If

                If xTimer(0, 2) Then Exit Do
            Loop

        Else
            ' For handheld devices, a short acknowledge request goes first when either DeviceTyp
            ' or HandheldTyp is 4 or 5. If it fails, its retcode and retinfo are returned with
            ' False.
            If (IsHandheld) Then
                If ((DeviceTyp = 4) Or (DeviceTyp = 5)) Then
                    If (Send_ShortAck1_Request(retcode, retinfo) = False) Then
                        result = False
                        Return result
                    End If
                ElseIf ((HandheldTyp = 4) Or (HandheldTyp = 5)) Then
                    If (Send_ShortAck1_Request(retcode, retinfo) = False) Then
                        result = False
                        Return result
                    End If
                End If
            End If

            Comm_Output = command
            ' In Pro test mode, "µ" is sent without waiting for any reply and returns retcode -4.
            If (IsProDevice = True And ProTestModeEnabled = True) Then
                If cmd1 = "µ" Then
                    Application.DoEvents()
                    retcode = -4
                    Return result
                End If
            End If
            Application.DoEvents()

            ' Get_CommData returns a negative code on error, which is returned as retcode with the
            ' text in retinfo. It returns a positive value when command should be checked, and 0
            ' when idle, in which case messages are pumped. The timer is re-armed after each
            ' positive return.
            xTimer(xwait, 1)
            W_1 = True
            i = -1

            command = ""
            Do While (True)
                ab = Get_CommData(command)

                If (ab < 0) Then
                    retinfo = command
                    retcode = ab
                    Return result

                ElseIf (ab > 0) Then
                    tx_count = Len(command)

                    ' More than 255 characters ends the wait as if the reply were complete. The
                    ' copy below keeps only the first 250.
                    If (tx_count > 255) Then
                        W_1 = False
                        Exit Do
                    End If

                    If (IsProDevice) Then
                        If (ProTestModeEnabled) Then
                            ' In Pro test frames, LEN is the 3rd byte and the frame is LEN + 6
                            ' bytes long. Example: LEN 2 gives 8 bytes: &H61, status, LEN, two
                            ' data bytes, two CRC bytes and the final CR, matching the checks
                            ' further down.
                            If (tx_count > 2) Then
                                If (i = -1) Then
                                    i = Asc(Mid(command, 3, 1))
                                    i = i + s
                                End If

                                If (tx_count = i) Then
                                    W_1 = False
                                    Exit Do
                                End If
                            End If
                        Else
                            If (tx_count > 7) Then
                                '* STX, TARGET, SOURCE, DTO, DTO, CMD, LEN, Data,....
                                If (i = -1) Then

                                    ' In normal Pro frames, LEN at byte 8 gives 2 + LEN + 2
                                    ' encrypted bytes, rounded up to whole 16-byte blocks, plus 9
                                    ' more bytes. Example: LEN 10 gives 14, rounded to 16, so 25
                                    ' bytes; LEN 14 gives 18, rounded to 32, so 41 bytes. LEN 0
                                    ' assumes one block, so 25 bytes.
                                    i = Asc(Mid(command, 8, 1))

                                    If (i = 0) Then
                                        ' In case not known, use maximum
                                        i = 16
                                    Else
                                        ah = 2 + i + 2
                                        If (ah Mod 16 = 0) Then
                                            i = (ah \ 16) * 16
                                        Else
                                            i = ((ah \ 16) + 1) * 16
                                        End If
                                    End If

                                    i = i + s
                                End If

                                If (tx_count = i) Then
                                    W_1 = False
                                    Exit Do
                                End If
                            End If
                        End If
                    Else
                        '* STX, TARGET, SOURCE, DTO, DTO, CMD, LEN, Data,....
                        If (tx_count > 7) Then

                            ' For other devices, the frame length is LEN at byte 8 plus s (10).
                            ' Example: LEN 5 means a 15-byte frame.
                            If (i = -1) Then
                                i = Asc(Mid(command, 8, 1)) + s
                            End If

                            If (tx_count = i) Then
                                W_1 = False
                                Exit Do
                            End If
                        End If

                        ' A handheld answering the single character "a" (or "A", given Option
                        ' Compare Text) gets at most 400 ms more, because the re-armed timer uses
                        ' the shortened xwait.
                        If (IsHandheld) Then
                            If ((tx_count = 1) And (command = "a") And (xwait > 400)) Then
                                xwait = 400
                            End If
                        End If
                    End If

                    xTimer(xwait, 1)

                Else
                    Application.DoEvents()
                End If

                If xTimer(0, 2) Then Exit Do
            Loop
        End If

        ' W_1 still True means the timer expired. A handheld that sent only "a" gets -7 with "a"
        ' in retinfo. Otherwise retinfo holds the partial reply in hex, with -5 for Pro, ACM and
        ' OEM devices and -2 for the rest.
        If (W_1) Then
            ' Timeout
            If ((IsHandheld) And (command = "a")) Then
                retinfo = command
                retcode = -7

            Else
                retinfo = HexAsciiStr(command)

                If (IsProDevice Or IsAcmDevice Or IsOemDevice) Then
                    retcode = -5
                Else
                    ' Reset command leads to Timeout
                    retcode = -2
                End If
            End If

        Else
            If Not (IsProDevice) Then
                DoWait(20)  '*** 19.02.2014
            End If
            Application.DoEvents()

            ' tx_count is capped at 250 so it fits the length byte at index 0. Both buffers then
            ' hold the frame 1-based; the Pro decryption below reads recvbufX and writes recvbuf.
            If (tx_count > 250) Then
                tx_count = 250
            End If

            recvbuf(0) = CByte(tx_count)
            recvbufX(0) = CByte(tx_count)

            ch_sel = 1
            Do While (ch_sel <= tx_count)

                recvbuf(ch_sel) = CByte(Asc(Mid(command, ch_sel, 1)))
                recvbufX(ch_sel) = recvbuf(ch_sel)

                ch_sel = ch_sel + 1
            Loop

            If (IsProDevice) Then
                If (ProTestModeEnabled) Then
                    ' Test-mode replies skip the type and serial checks. DisableProSNrCheck is
                    ' forced on here and reset after the checks for every Pro reply, so a value
                    ' set elsewhere affects only the next reply. Status is at byte 2 and LEN at
                    ' byte 3.
                    DisableProSNrCheck = True
                    s = 2
                Else
                    ' In normal Pro replies, status is at byte 7 and LEN at byte 8. Bytes 9 to
                    ' tx_count - 1 are decrypted in 16-byte blocks, and the last byte stays as
                    ' received. Example: a 41-byte reply decrypts bytes 9 to 24 and 25 to 40.
                    s = 7

                    ah = tx_count - 1
                    ch_sel = 9
                    Do While (ch_sel <= ah)

                        Dim cipher(15) As Byte

                        k = 0
                        Do
                            cipher(k) = recvbufX(ch_sel + k)
                            k = k + 1
                        Loop While k <= 15

                        Select Case cmd1

                            ' The key depends on cmd1. "N", "O", "R", &HCA and &HDA use
                            ' AES.ProKey(False) with 10. All other commands use ProtectorAESKey
                            ' with 2, or with 10 over TCP.
                            Case "N", "O", "R", Chr(&HCA), Chr(&HDA)
                                AES.Decrypt4(cipher, AES.ProKey(False), 10)

                            Case Else
                                Dim l As Integer = 2
                                If (IsTCP) Then l = 10
                                AES.Decrypt4(cipher, ProtectorAESKey, l)

                        End Select

                        k = 0
                        Do
                            recvbuf(ch_sel + k) = cipher(k)
                            k = k + 1
                        Loop While k <= 15

                        ch_sel = ch_sel + 16
                    Loop
                End If

                ' Every Pro reply must start with &H61. Outside test mode, byte 2 must also be the
                ' device type, and the serial number read from byte 3 onward must match DeviceSNr.
                rx_ok = (recvbuf(1) = &H61)
                If (rx_ok) Then
                    If (Not DisableProSNrCheck) Then
                        rx_ok = (recvbuf(2) = DeviceTyp)
                    End If
                End If
                If (rx_ok) Then
                    If (Not DisableProSNrCheck) Then
                        rx_ok = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
                    End If
                End If

                DisableProSNrCheck = False

                ' Status 0 is accepted. Status 1 or 2 is accepted too, but copied to retcode with
                ' A_Trace set, which skips data formatting so the call returns False. Any other
                ' status rejects the reply.
                If (rx_ok) Then
                    If (ProTestModeEnabled) Then
                        If (recvbuf(s) = 0) Then
                            ' OK

                        ElseIf (recvbuf(s) = 1) Or (recvbuf(s) = 2) Then
                            retcode = recvbuf(s)
                            A_Trace = True

                        Else
                            rx_ok = False
                        End If
                    Else
                        If (recvbuf(s) = 0) Then
                            ' OK
                        ElseIf (recvbuf(s) = 1) Then
                            retcode = recvbuf(s)
                            A_Trace = True
                        ElseIf (recvbuf(s) = 2) Then
                            retcode = recvbuf(s)
                            A_Trace = True
                        Else
                            rx_ok = False
                        End If

                    End If
                End If

                ' s moves on to the LEN byte. i takes its value, the payload count used when
                ' retinfo is built.
                s = s + 1
                i = recvbuf(s)

                If (ProTestModeEnabled = False) Then
                    If (rx_ok) Then
                        ' In normal mode, bytes 9 and 10 must echo sendbuf(10) and sendbuf(9), in
                        ' swapped order.
                        rx_ok = (recvbuf(9) = sendbuf(10))
                    End If

                    If (rx_ok) Then
                        rx_ok = (recvbuf(10) = sendbuf(9))
                    End If
                End If

                s = s + 1
                ' M16C_crc16 runs from the byte after LEN up to tx_count - 3, then through the two
                ' CRC bytes. The reply passes only if the running value ends at 0, and its last
                ' byte must be &HD.
                If (rx_ok) Then
                    calc_crc = 0
                    ch_sel = s
                    Do While (ch_sel <= (tx_count - 3))
                        calc_crc = M16C_crc16(recvbuf(ch_sel), calc_crc)
                        ch_sel = ch_sel + 1
                    Loop

                    crc_b1 = recvbuf(tx_count - 2)
                    Dim crc_b2 As Byte = recvbuf(tx_count - 1)

                    calc_crc = M16C_crc16(crc_b1, calc_crc)
                    calc_crc = M16C_crc16(crc_b2, calc_crc)

                    rx_ok = (calc_crc = 0)
                End If

                If (rx_ok) Then
                    rx_ok = (recvbuf(tx_count) = &HD)
                End If
            Else
                ' For non-Pro replies, Crypto receives recvbufX, recvbuf and offset 6. It uses the
                ' handheld type and serial when Crypto_Handheld is set, otherwise the device's.
                ' The checks that follow expect that same identity in byte 2 and from byte 3
                ' onward.
                crypto_ofs = 6
                If (Crypto_Handheld) Then
                    Crypto(HandheldTyp, HandheldSNr, recvbufX, recvbuf, crypto_ofs)
                Else
                    Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, crypto_ofs)
                End If

                rx_ok = (recvbuf(1) = &H61)

                If (rx_ok) Then
                    If (Crypto_Handheld) Then
                        rx_ok = (recvbuf(2) = HandheldTyp)
                    Else
                        rx_ok = (recvbuf(2) = DeviceTyp)
                    End If
                End If

                If (rx_ok) Then
                    If (Crypto_Handheld) Then
                        rx_ok = (HandheldSNr = Extract_DeviceSNr(3, recvbuf))
                    Else
                        rx_ok = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
                    End If
                End If

                If (rx_ok) Then
                    ' Byte 7 must equal the command character code plus TYP_BSL_PRO_20. Byte 8
                    ' must be tx_count - 10, the LEN that ended the wait. Byte 9 must equal
                    ' sendbuf(sendbuf(0) - 1) of the request.
                    rx_ok = (recvbuf(7) = Asc(cmd1) + TYP_BSL_PRO_20)
                End If

                If (rx_ok) Then
                    rx_ok = (recvbuf(8) = tx_count - s)
                End If

                If (rx_ok) Then
                    rx_ok = (recvbuf(9) = sendbuf(sendbuf(0) - 1))
                End If

                ' Status byte 10 is handled as in the Pro path: 0 is accepted, 1 or 2 is copied to
                ' retcode with A_Trace set, and anything else rejects the reply.
                If (rx_ok) Then
                    If (recvbuf(10) = 0) Then
                        ' OK

                    ElseIf (recvbuf(10) = 1) Then
                        retcode = recvbuf(10)
                        A_Trace = True
                    ElseIf (recvbuf(10) = 2) Then
                        retcode = recvbuf(10)
                        A_Trace = True
                    Else
                        rx_ok = False
                    End If
                End If

                If (rx_ok) Then
                    ' The checksum is bytes 2 to tx_count - 2 summed, keeping the low 8 bits; it
                    ' must equal byte tx_count - 1. Example: a 12-byte reply sums bytes 2 to 10
                    ' and compares the sum with byte 11, with byte 12 being the CR.
                    ch_sel = 0
                    ah = tx_count - 2
                    j = 2

                    Do While (j <= ah)
                        ch_sel = ch_sel + recvbuf(j)
                        j = j + 1
                    Loop
                    ch_sel = ch_sel And &HFF

                    rx_ok = (recvbuf(tx_count - 1) = ch_sel)
                End If

                If (rx_ok) Then
                    rx_ok = (recvbuf(tx_count) = &HD)

                    ' For cmd1 Chr(&HD2), a missing final CR is tolerated.
                    If ((Not (rx_ok)) And (cmd1 = Chr(&HD2))) Then
                        rx_ok = True
                    End If
                End If
            End If

            ' A rejected reply puts every byte of recvbuf, as decrypted, into retinfo in hex.
            ' retcode is -8 for Pro, ACM and OEM devices and -3 for the rest.
            If (rx_ok = False) Then
                command = ""

                ch_sel = 1
                Do While (ch_sel <= tx_count)
                    command = command & Chr(recvbuf(ch_sel))
                    ch_sel = ch_sel + 1
                Loop
                retinfo = HexAsciiStr(command)
                If (IsProDevice Or IsAcmDevice Or IsOemDevice) Then
                    retcode = -8
                Else
                    retcode = -3
                End If

            Else
                If Not (A_Trace) Then

                    If (IsProDevice) Then
                        If (ProTestModeEnabled) Then
                            ' In test mode, LEN 0 gives "(Dialog: OK)" with -4 and False.
                            ' Otherwise retinfo is LEN bytes from byte 4 as two-digit hex; LEN 2,
                            ' for example, covers bytes 4 and 5.
                            If (i = 0) Then
                                retinfo = "(Dialog: OK)"
                                retcode = -4
                                Return result

                            Else
                                retinfo = hex0(recvbuf(4), 2)
                                ch_sel = 2
                                Do While (ch_sel <= i)

                                    retinfo = retinfo & hex0(recvbuf(3 + ch_sel), 2)
                                    ch_sel = ch_sel + 1
                                Loop
                            End If
                        Else
                            ' In normal Pro mode, LEN 0 gives -4 for any command except "R".
                            ' Otherwise Build_PRO_ReturnData formats the LEN payload bytes and the
                            ' call returns True.
                            If ((i = 0) And (cmd1 <> "R")) Then
                                retcode = -4
                                Return result
                            Else
                                retinfo = Build_PRO_ReturnData(cmd1, i)
                            End If
                        End If

                        result = True

                    ElseIf (tx_count = 12) Then
                        If ((IsOemDevice) And (cmd1 = "U")) Then
                            retcode = 2
                        Else
                            retcode = -4
                        End If
                    Else
                        ' The payload in recvbuf is formatted by cmd1. Every listed command ends
                        ' with result True, whatever its formatter returns. An unlisted command
                        ' gives -1 and False.
                        Select Case cmd1

                            Case "3"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "4"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "5"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "6"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "7"
                                retinfo = Build_DeviceInfo75(recvbuf)
                            Case "8"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "C" ' ReadEprom
                                retinfo = Build_EpromData(recvbuf)
                            Case "E" ' ReadDateTime
                                retinfo = Build_DateTime(recvbuf)
                            Case "I", "V"
                                retinfo = Build_X_Level(recvbuf)
                            Case "J", "W"
                                retinfo = Build_X_Level(recvbuf)
                            Case "M"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "N"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "R"
                                ' "R" returns two bytes in hex, the one indexed by TYP_ISDN_TA and
                                ' byte 12. ACM and OEM devices add bytes 13, the one indexed by
                                ' TYP_BUTLER_READER, 15 and 16.
                                retinfo = hex0(recvbuf(TYP_ISDN_TA), 2)
                                retinfo = retinfo & hex0(recvbuf(12), 2)
                                If (IsAcmDevice) Or (IsOemDevice) Then
                                    retinfo = retinfo & hex0(recvbuf(13), 2)
                                    retinfo = retinfo & hex0(recvbuf(TYP_BUTLER_READER), 2)
                                    retinfo = retinfo & hex0(recvbuf(15), 2)
                                    retinfo = retinfo & hex0(recvbuf(16), 2)
                                End If
                            Case "Q"
                                retinfo = Build_Version(recvbuf)
                            Case "S"
                                retinfo = Build_HexBufData(recvbuf)
                            Case "T"
                                If (IsAcmDevice) Or (IsOemDevice) Then
                                    retinfo = Build_Keys_OEM(recvbuf)
                                Else
                                    retinfo = Build_Keys(recvbuf)
                                End If
                            Case "U"
                                retinfo = Build_Key(recvbuf)
                            Case "Y"
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(&HC1) ' Read device info
                                retinfo = Build_DeviceInfo65(recvbuf)
                            Case Chr(&HC2)
                                retinfo = Build_Devices_5X(recvbuf)
                            Case Chr(&HC4) ' Read protocol info (PC)
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(&HC5)
                                retinfo = Build_TransponderInfo(recvbuf)
                            Case Chr(&HC8)
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(&HC9) ' Read Configuration Data
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(&HCB) ' Read device Eprom
                                If (IsAcm3Device) Then
                                    retinfo = Build_HexBufData(recvbuf)
                                Else
                                    retinfo = Build_EpromData(recvbuf)
                                End If
                            Case Chr(&HCC) ' Read Device device info
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(&HCE) ' Get Pointer
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(TYP_DALLEVEX_F)
                                retinfo = Build_Devices_5X(recvbuf)
                            Case Chr(&HD0) ' Read device Look up table
                                retinfo = Build_Devices_6X(recvbuf)
                            Case Chr(209) ' Read device service data
                                retinfo = Build_ServiceData(recvbuf)
                            Case Chr(211) ' Read add on config data
                                retinfo = Build_AddOnConfigData(recvbuf)
                            Case Chr(214)
                                retinfo = Build_HexBufData(recvbuf)
                            Case Chr(217)
                                retinfo = Build_HexBufData(recvbuf)
                            Case Else
                                retcode = -1
                                Return result

                        End Select
                        result = True
                    End If

                End If
            End If
        End If

        ' This return is reached with False after a timeout, a rejected reply or a status of 1 or
        ' 2, and with True after formatting.
        Return result

    End Function

#End Region

End Class
