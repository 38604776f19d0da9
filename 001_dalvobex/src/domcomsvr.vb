' Runs two request/reply exchanges with devices over the comm link and holds helpers and settings
' for the protector key and validity bytes. Send_PTG_HighCmd polls a numbered command with an
' STX/ETX text frame, checks the additive checksum and acknowledges with DLE "1". SendToTHK checks
' a command letter, Build_THK_Command turns it and the shared Eprom_dBuf/Eprom_dLen payload into
' hex text, and Send_THK_Command sends that as AES blocks with a CRC-16 frame. DallevexAESIndex is
' state shared by both paths: it picks the key from DallevexAESKey16Buf, and on the PTG path a
' value above zero also turns on block encryption. Send_THK_Command opens the port itself when
' Comm_PortOpen is false; Send_PTG_HighCmd does not open it.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class domcom






    ''' <summary>
    ''' Returns True only after a complete frame with a valid terminator and checksum has arrived
    ''' and the device has answered the acknowledgement with EOT. Failures come back as negative
    ''' retcodes with a hex dump in retinfo, or as retcode 255 with a queued event text.
    ''' </summary>
    Private Function Send_PTG_HighCmd(ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim ok As Boolean
        Dim dlen As Integer
        Dim recv1 As String, recv2 As String, hiChr As String, loChr As String, sendStr As String
        Dim encData As String = ""
        ' The command number is taken from sendbuf(0) and also indexes eventbuf; a non-empty event
        ' entry is returned as retinfo with retcode 255 and nothing is sent.
        Dim cmdNr As Integer = sendbuf(0)
        If eventbuf(cmdNr) <> "" Then
            retinfo = eventbuf(cmdNr)
            retcode = 255
        Else
            retcode = 0
            ' Each letter pair encodes cmdNr - 1 in base 16 with "A" as zero. For example, cmdNr
            ' 20 gives 19 \ 16 = 1 ("B") and 19 Mod 16 = 3 ("D"), so the poll is EOT "BBDD" ENQ.
            hiChr = Chr((cmdNr - 1) \ 16 + 65)
            loChr = Chr((cmdNr - 1) Mod 16 + 65)
            sendStr = Chr(4) & hiChr & hiChr & loChr & loChr & Chr(5)
            Clear_Comm()
            ' A DallevexAESIndex above zero switches both directions to the 16-byte block framing.
            ' Index 0 sends and receives plain text.
            If DallevexAESIndex > 0 Then
                sendStr = THK_Encode_1_15(sendStr)
            End If
            Comm_Output = sendStr
            Application.DoEvents()
            xTimer(xwait, 1)
            Dim i As Integer, cs As Integer, rlen As Integer, rc As Integer
            Dim timeout As Boolean = True
            recv1 = ""
            rlen = 0
            Dim valid As Boolean, checkRecv As Boolean
            ' With encryption, raw bytes build up in encData, and DecodeAES appends plain text to
            ' recv1 only once whole 16-byte blocks are present. checkRecv stays False until a
            ' final block has been decoded, so the frame checks below wait for a finished message.
            Do
                If DallevexAESIndex > 0 Then
                    rc = Get_CommData(encData)
                Else
                    rc = Get_CommData(recv1)
                End If
                If rc < 0 Then
                    retinfo = recv1
                    retcode = rc
                    Return ok
                End If
                If rc > 0 Then
                    checkRecv = True
                    If DallevexAESIndex > 0 AndAlso Not DecodeAES(encData, checkRecv, retcode, recv1, retinfo) Then
                        Return ok
                    End If
                    If checkRecv Then
                        ' The first character is judged only while nothing has been counted yet.
                        ' STX goes on; a lone EOT, NAK or SYN gives -4; any of these followed by
                        ' more text gives -8.
                        If rlen = 0 Then
                            Select Case Mid(recv1, 1, 1)
                                Case Chr(2)
                                Case Chr(4), Chr(21), Chr(22)
                                    If Len(recv1) = 1 Then
                                        retcode = -4
                                        Return ok
                                    End If
                                    retinfo = HexAsciiStr(recv1)
                                    retcode = -8
                                    Return ok
                            End Select
                        End If
                        rlen = Len(recv1)
                        ' The two characters after STX are read once as a hex data length. A frame
                        ' is complete at dlen + 5 characters: STX, two length digits, the data,
                        ' the checksum character and the terminator. For example, "0A" expects 15
                        ' characters.
                        If dlen = 0 AndAlso rlen >= 3 Then
                            dlen = CByte(Val("&H" & Mid(recv1, 2, 2)))
                        End If
                        If dlen > 0 AndAlso rlen = dlen + 5 AndAlso rlen <= 255 Then
                            timeout = False
                            Exit Do
                        End If
                        ' Past 255 characters the loop stops but timeout is still True, so the
                        ' call ends with -5 and a dump.
                        If rlen > 255 Then
                            rlen = 255
                            Exit Do
                        End If
                    End If
                    ' The wait is re-armed after every chunk that arrives, the same way it was
                    ' armed after sending.
                    xTimer(xwait, 1)
                Else
                    Application.DoEvents()
                End If
            Loop Until xTimer(0, 2)
            If timeout Then
                retinfo = HexAsciiStr(recv1)
                retcode = -5
            Else
                recvbuf(0) = CByte(rlen)
                For i = 1 To rlen
                    recvbuf(i) = CByte(Asc(Mid(recv1, i, 1)))
                Next
                ' Either ETX (3) or ETB (23) is accepted as the last byte.
                valid = recvbuf(rlen) = 3
                If Not valid Then
                    valid = recvbuf(rlen) = 23
                End If
                If valid Then
                    ' The sum covers the length digits and the data, from byte 2 to rlen - 2. The
                    ' low 6 bits of its low byte, plus 32, form the checksum character. For
                    ' example, a sum of 421 gives 165 Mod 256, 165 And 63 = 37, and 37 + 32 = 69
                    ' ("E").
                    cs = 0
                    For i = 2 To rlen - 2
                        cs = cs + recvbuf(i)
                    Next
                    cs = (cs Mod 256 And 63) + 32
                    valid = recvbuf(rlen - 1) = cs
                End If
                If Not valid Then
                    retinfo = HexAsciiStr(recv1)
                    retcode = -8
                Else
                    ' The acknowledgement is DLE followed by "1", encrypted like the poll when a
                    ' key index is set. The reply to it is collected in recv2.
                    recv2 = Chr(16) & "1"
                    If DallevexAESIndex > 0 Then
                        recv2 = THK_Encode_1_15(recv2)
                    End If
                    Comm_Output = recv2
                    Application.DoEvents()
                    xTimer(xwait, 1)
                    timeout = True
                    encData = ""
                    recv2 = ""
                    Do
                        If DallevexAESIndex > 0 Then
                            rc = Get_CommData(encData)
                        Else
                            rc = Get_CommData(recv2)
                        End If
                        If rc < 0 Then
                            retinfo = recv2
                            retcode = rc
                            Return ok
                        End If
                        If rc > 0 Then
                            checkRecv = True
                            If DallevexAESIndex > 0 AndAlso Not DecodeAES(encData, checkRecv, retcode, recv2, retinfo) Then
                                Return ok
                            End If
                            ' The first checked chunk ends the wait. Only a reply of exactly one
                            ' character clears timeout; anything longer ends with -5 and both
                            ' replies dumped.
                            If checkRecv Then
                                rlen = Len(recv2)
                                If rlen = 1 Then
                                    timeout = False
                                End If
                                Exit Do
                            End If
                        Else
                            Application.DoEvents()
                        End If
                    Loop Until xTimer(0, 2)
                    If timeout Then
                        retinfo = HexAsciiStr(recv1 & recv2)
                        retcode = -5
                    Else
                        recvbuf(0) = CByte(rlen)
                        For i = 1 To rlen
                            recvbuf(i) = CByte(Asc(Mid(recv2, i, 1)))
                        Next
                        ' That single character must be EOT. On success, retinfo gets the dlen
                        ' data characters that follow STX and the two length digits.
                        valid = recvbuf(1) = 4
                        If Not valid Then
                            retinfo = HexAsciiStr(recv1 & recv2)
                            retcode = -8
                        Else
                            retinfo = Mid(recv1, 4, dlen)
                            ok = True
                        End If
                    End If
                End If
            End If
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Feeds decrypted text into recv only once encData holds whole 16-byte blocks, and then
    ''' empties encData. Returns False with retcode -10 ("LEN" or "AES") when the buffer grows too
    ''' long or does not decrypt.
    ''' </summary>
    Private Function DecodeAES(ByRef encData As String, ByRef CheckRecvString As Boolean, ByRef retcode As Integer, ByRef recv As String, ByRef retinfo As String) As Boolean
        Dim ok As Boolean
        Dim lastBlockDone As Boolean
        Dim decData As String
        Dim dataLen As Integer = Len(encData)
        ' 240 bytes is 15 blocks; beyond that the exchange is abandoned.
        If dataLen > 240 Then
            retinfo = "LEN"
            retcode = -10
        Else
            ' With a partial block, nothing is decoded and CheckRecvString is set False so the
            ' caller keeps reading.
            If dataLen Mod 16 = 0 Then
                decData = THK_Decode_1_15(encData, lastBlockDone)
                If decData = "" Then
                    retinfo = "AES"
                    retcode = -10
                    Return ok
                End If
                recv = recv & decData
                encData = ""
                ' CheckRecvString is False when the decoded text ended on a continuation block,
                ' meaning more blocks are still due.
                CheckRecvString = lastBlockDone
            Else
                CheckRecvString = False
            End If
            ok = True
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Splits the text into 15-byte chunks and prefixes each with a header byte to make one 16-byte
    ''' block. Each block is then encrypted with the key chosen by DallevexAESIndex. Empty input
    ''' produces no blocks and returns an empty string.
    ''' </summary>
    Private Function THK_Encode_1_15(ByVal sData1 As String) As String
        Dim block(15) As Byte
        Dim key As String = DallevexAESKey16Buf(DallevexAESIndex)
        Dim data As String = sData1
        Dim result As String
        Dim dataLen As Integer = Len(data)
        Dim restLen As Integer = dataLen
        ' Zero bytes pad the text up to a multiple of 15. The real length stays in restLen so that
        ' the header can tell the padding apart.
        Do While dataLen Mod 15 <> 0
            data = data & Chr(0)
            dataLen = Len(data)
        Loop
        result = ""
        Dim blockNr As Integer
        Dim blockCount As Integer = dataLen \ 15
        blockNr = 0
        Dim i As Integer, j As Integer, k As Integer
        For i = 1 To dataLen Step 15
            blockNr = blockNr + 1
            ' Every block but the last has header 15. The last has 16 plus the count of real bytes
            ' in it. For example, 20 characters give two blocks, with headers 15 and 21 (16 + 5).
            If blockNr = blockCount Then
                block(0) = CByte(16 + restLen)
            Else
                block(0) = 15
                restLen = restLen - 15
            End If
            k = 1
            For j = 0 To 14
                block(k) = CByte(Asc(Mid(data, i + j, 1)))
                k = k + 1
            Next
            AES.Encrypt4(block, key, 10)
            For j = 0 To 15
                result = result & Chr(block(j))
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reverses THK_Encode_1_15 and drops the padding using the header bytes. It returns an empty
    ''' string if the input length is zero or not a multiple of 16, or if a header breaks the rules.
    ''' </summary>
    Private Function THK_Decode_1_15(ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String
        Dim decoded As String
        Dim block(15) As Byte
        Dim key As String = DallevexAESKey16Buf(DallevexAESIndex)
        Dim data As String = rData1
        LastAESBlockDone = True
        Dim result As String
        Dim hdr As Integer
        Dim dataLen As Integer = Len(data)
        If dataLen Mod 16 <> 0 Or dataLen = 0 Then
            decoded = ""
        Else
            result = ""
            Dim count As Integer, blockNr As Integer
            Dim blockCount As Integer = dataLen \ 16
            blockNr = 0
            Dim i As Integer, j As Integer
            For i = 1 To dataLen Step 16
                For j = 0 To 15
                    block(j) = CByte(Asc(Mid(data, i + j, 1)))
                Next
                AES.Decrypt4(block, key, 10)
                blockNr = blockNr + 1
                hdr = block(0)
                ' A final block whose high nibble is 1 carries its byte count in the low nibble. A
                ' final block with header 15 is accepted as a full chunk, but LastAESBlockDone is
                ' then False to signal that more is to come. Any other final header fails.
                If blockNr = blockCount Then
                    If (hdr And 240) <> 16 Then
                        If hdr <> 15 Then
                            Return ""
                        End If
                        LastAESBlockDone = False
                    End If
                    count = hdr And 15
                Else
                    ' Blocks before the last must all be full chunks with header 15.
                    If hdr <> 15 Then
                        Return ""
                    End If
                    count = 15
                End If
                For j = 1 To count
                    result = result & Chr(block(j))
                Next
            Next
            decoded = result
        End If
        Return decoded
    End Function

    Private Function Build_THK_Command(ByVal cmd As String, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer) As String
        ' The default prefix is the command character, the device type and the serial number, as
        ' hex fields of widths 2, 2 and 8.
        Dim cmdStr As String = hex0(Asc(cmd), 2)
        cmdStr &= hex0(DeviceTyp, 2)
        cmdStr &= hex0(DeviceSNr, 8)
        Dim keyStr As String, dataStr As String, recStr As String
        Dim pos As Integer, idx As Integer
        Select Case cmd
            Case "0"
                ' Commands "0" and "V" drop the type and serial fields and send only the command
                ' byte.
                cmdStr = hex0(Asc(cmd), 2)
                ' This loop pattern writes Eprom_dBuf(1) to Eprom_dBuf(Eprom_dLen) as two hex
                ' characters each. For example, Eprom_dLen 3 fills positions 1, 3 and 5 of a
                ' 6-character string.
                dataStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= dataStr
            Case "1"
                dataStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= dataStr
            Case "A"
                ' Device type 193 changes the payload for some commands: "A" and "G" add data only
                ' for it, "S" only for other types, and "B" sends the full buffer for 193 but only
                ' Eprom_dBuf(1) for other types.
                If DeviceTyp = 193 Then
                    dataStr = StringC(Chr(0), Eprom_dLen * 2)
                    idx = 1
                    For pos = 1 To Eprom_dLen * 2 Step 2
                        Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                        idx = idx + 1
                    Next
                    cmdStr &= dataStr
                End If
            Case "B"
                If DeviceTyp = 193 Then
                    dataStr = StringC(Chr(0), Eprom_dLen * 2)
                    idx = 1
                    For pos = 1 To Eprom_dLen * 2 Step 2
                        Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                        idx = idx + 1
                    Next
                    cmdStr &= dataStr
                Else
                    cmdStr &= hex0(Eprom_dBuf(1), 2)
                End If
            Case "G"
                If DeviceTyp = 193 Then
                    cmdStr &= hex0(Eprom_dBuf(1), 2)
                End If
            Case "H", "I", "J"
            Case "K"
                ' "K" always takes 16 bytes (32 hex characters) from Eprom_dBuf, whatever
                ' Eprom_dLen is.
                keyStr = StringC(Chr(0), 32)
                idx = 1
                For pos = 1 To 32 Step 2
                    Mid(keyStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= keyStr
            Case "L"
                recStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(recStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= recStr
            Case "O"
                cmdStr &= hex0(Eprom_dBuf(1), 2)
            Case "Q"
                recStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(recStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= recStr
            Case "R"
            Case "S"
                If DeviceTyp <> 193 Then
                    dataStr = StringC(Chr(0), Eprom_dLen * 2)
                    idx = 1
                    For pos = 1 To Eprom_dLen * 2 Step 2
                        Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                        idx = idx + 1
                    Next
                    cmdStr &= dataStr
                End If
            Case "T"
                recStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(recStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= recStr
            Case "U"
                cmdStr = cmdStr & hex0(Eprom_dBuf(1), 2) & hex0(Eprom_dBuf(2), 2)
            Case "V"
                cmdStr = hex0(Asc(cmd), 2)
            Case "W"
                dataStr = StringC(Chr(0), Eprom_dLen * 2)
                idx = 1
                For pos = 1 To Eprom_dLen * 2 Step 2
                    Mid(dataStr, pos, 2) = hex0(Eprom_dBuf(idx), 2)
                    idx = idx + 1
                Next
                cmdStr &= dataStr
            Case Else
                ' An unknown letter is reported through RaiseError with code 100.
                RaiseError(100, "DOMCOM.Build_THK_Command() - Command: '" & cmd & "' not found")
        End Select
        Return cmdStr
    End Function

    ''' <summary>
    ''' Filters the command letter before anything is built or sent. Unknown letters give -1, and
    ''' "X" is handled locally without a send.
    ''' </summary>
    Private Function SendToTHK(ByVal cmd1 As String, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim ok As Boolean
        Dim cmdStr As String
        Select Case cmd1
            Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U"
            Case "V"
                ' "V" is refused with -1 while the link is TCP.
                If IsTCP Then
                    retcode = -1
                    Return ok
                End If
            Case "W"
            Case "X"
                Try
                    ' A linger of zero seconds makes the socket close with a reset instead of a
                    ' graceful shutdown. retcode is 0 either way, so only the Boolean result tells
                    ' success from failure.
                    Dim linger As New LingerOption(True, 0)
                    TcpObject.LingerState = linger
                    TcpObject.PortOpen = False
                    retinfo = "[RST] OK"
                    retcode = 0
                    ok = True
                Catch ex As Exception
                    retinfo = ex.Message
                    retcode = 0
                    ok = False
                End Try
                Return ok
            Case Else
                retcode = -1
                Return ok
        End Select
        cmdStr = Build_THK_Command(cmd1, DeviceTyp, DeviceSNr)
        If Send_THK_Command(cmd1, cmdStr, xwait, retcode, retinfo) Then
            Select Case cmd1
                Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U", "V", "W"
                    ok = True
                Case Else
                    retcode = -4
            End Select
        End If
        Return ok
    End Function

    ''' <summary>
    ''' NetManager exchange: the hex command text goes out as bytes in AES "1_15" blocks, framed
    ''' 02 | LEN | blocks | CRC lo | CRC hi | 03 (LEN = blocks + 2, CRC-16 over the encrypted
    ''' blocks). The reply has the same frame; its first byte is the command with bit 5 flipped,
    ''' or "e" with type, serial number and a three-letter error. retinfo gets the reply bytes
    ''' after the command byte as hex text, or the error text.
    ''' </summary>
    Private Function Send_THK_Command(ByVal cmd As String, ByVal cmdStr As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        ' The hex text is turned back into bytes two characters at a time. A trailing odd
        ' character is skipped, and pairs that are not valid hex become 0 through valHexStrB.
        Dim plain As String = ""
        Dim i As Integer
        For i = 1 To Len(cmdStr) - 1 Step 2
            plain &= Chr(valHexStrB(Mid(cmdStr, i, 2)))
        Next
        Dim blocks As String = THK_Encode_1_15(plain)
        Dim crc As Short = 0
        For i = 1 To Len(blocks)
            crc = M16C_crc16(CByte(Asc(Mid(blocks, i, 1))), crc)
        Next
        ' The CRC goes into the frame low byte first (hex characters 3 to 4), then the high byte.
        Dim crcHex As String = hex0(crc, 4)
        ' A failed open gives retcode -6 with Open_Comm's text in retinfo.
        If Not Comm_PortOpen Then
            If Not Open_Comm(retinfo) Then
                retcode = -6
                Return False
            End If
        End If
        Clear_Comm()
        Comm_Output = Chr(2) & Chr(Len(blocks) + 2) & blocks & Chr(valHexStrB(Mid(crcHex, 3, 2))) & Chr(valHexStrB(Mid(crcHex, 1, 2))) & Chr(3)

        ' Collects until the frame that LEN announces is complete, or xwait ms pass without data.
        Dim recv As String = ""
        Dim n As Integer
        xTimer(xwait, 1)
        Do
            n = Get_CommData(recv)
            If n < 0 Then
                retinfo = recv : retcode = n
                Return False
            ElseIf n > 0 Then
                ' The LEN byte counts the blocks plus the two CRC bytes, so the whole frame is LEN
                ' + 3 bytes. For example, LEN 18 means a 21-byte frame; any extra bytes past it
                ' are ignored.
                If Len(recv) >= 2 AndAlso Len(recv) >= Asc(Mid(recv, 2, 1)) + 3 Then Exit Do
                xTimer(xwait, 1)
            Else
                Application.DoEvents()
            End If
            If xTimer(0, 2) Then
                retinfo = HexAsciiStr(recv) : retcode = -5
                Return False
            End If
        Loop
        Dim rlen As Integer = Asc(Mid(recv, 2, 1))
        ' The frame must start with STX, have ETX right after the announced length, and carry
        ' whole 16-byte blocks; otherwise the result is -3.
        If Asc(Mid(recv, 1, 1)) <> 2 OrElse Asc(Mid(recv, rlen + 3, 1)) <> 3 OrElse (rlen - 2) Mod 16 <> 0 Then
            retinfo = HexAsciiStr(recv) : retcode = -3
            Return False
        End If
        ' The CRC runs over the blocks and the two CRC bytes together, and the frame is accepted
        ' only when the running value comes out zero.
        crc = 0
        For i = 3 To rlen + 2
            crc = M16C_crc16(CByte(Asc(Mid(recv, i, 1))), crc)
        Next
        If crc <> 0 Then
            retinfo = "CRC " & HexAsciiStr(recv) : retcode = -3
            Return False
        End If
        Dim done As Boolean
        Dim reply As String = THK_Decode_1_15(Mid(recv, 3, rlen - 2), done)
        If reply = "" Then
            retinfo = "AES " & HexAsciiStr(recv) : retcode = -10
            Return False
        End If
        ' An error reply starts with "e". Characters 7 to 9 are its three-letter code, and it
        ' returns retcode 2.
        If Mid(reply, 1, 1) = "e" AndAlso Len(reply) >= 9 Then
            retinfo = "Error message: <" & Mid(reply, 7, 3) & "> received.!" : retcode = 2
            Return False
        End If
        ' A normal reply starts with the command byte with bit 5 flipped. For example, "B" (&H42)
        ' must be answered by "b" (&H62); a mismatch gives -8.
        If Asc(Mid(reply, 1, 1)) <> (Asc(cmd) Xor &H20) Then
            retinfo = HexAsciiStr(reply) : retcode = -8
            Return False
        End If
        retinfo = ""
        For i = 2 To Len(reply)
            retinfo &= hex0(Asc(Mid(reply, i, 1)), 2)
        Next
        retcode = 0
        Return True
    End Function

    ''' <summary>
    ''' Reads a hex pair into a byte. Input that CByte rejects, such as an empty string or a non-hex
    ''' character, leaves the default 0.
    ''' </summary>
    Private Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo L1
        valHexStrB = CByte("&H" & v)
L0:
        Exit Function
L1:
        Resume L0
    End Function

    Private Function Get_TickCount() As Integer
        ' Masking to 30 bits keeps the millisecond count non-negative, from 0 to &H3FFFFFFF, so it
        ' wraps rather than turning negative.
        Return My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    ''' <summary>
    ''' Action 1 (re)starts one stopwatch that persists between calls and returns 0. Any other
    ''' action stops it and returns the elapsed milliseconds, or -1 if it was never started.
    ''' </summary>
    Private Function StopTimer1(ByVal action As Integer) As Integer
        Static sw As Stopwatch
        Dim elapsed As Integer
        If action = 1 Then
            If sw Is Nothing Then
                sw = New Stopwatch
            End If
            sw.Reset()
            sw.Start()
        ElseIf sw Is Nothing Then
            elapsed = -1
        Else
            elapsed = CInt(sw.ElapsedMilliseconds And &HFFFFFFFF)
            sw.Stop()
        End If
        Return elapsed
    End Function

    ''' <summary>
    ''' These debug getters return fixed placeholder text and expose no buffer contents.
    ''' </summary>
    Public Function Get_SendBufDebug() As String
        Return "<no debug>"
    End Function

    Public Function Get_RecvBufDebug() As String
        Return "<no debug>"
    End Function

    Public Function Get_RecvBufXDebug() As String
        Return "<no debug>"
    End Function

    ''' <summary>
    ''' Rounds up to the next multiple of 16 and keeps the low byte. For example, 17 gives 32, 32
    ''' stays 32, and 250 gives 256, which becomes 0.
    ''' </summary>
    Private Function MOD16(ByVal value As Integer) As Byte
        Do
            If value Mod 16 = 0 Then
                Exit Do
            End If
            value = value + 1
        Loop
        Return CByte(value And 255)
    End Function


#Region "Init"
#End Region

#Region "Protector"
    Public Property PRO_PruefModus() As Boolean
        Get
            Return ProTestModeEnabled
        End Get
        Set(ByVal value As Boolean)
            ProTestModeEnabled = value
        End Set
    End Property

    Public WriteOnly Property PRO_DisableSNrCheck() As Boolean
        Set(ByVal value As Boolean)
            DisableProSNrCheck = value
        End Set
    End Property

    ''' <summary>
    ''' Reads 32 hex characters as 16 key bytes into ProtectorAESKey. Missing or non-hex pairs
    ''' become 0 through Val.
    ''' </summary>
    Public Sub PRO_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim keyBytes(15) As Byte
        Dim keyBuf As New VB6.FixedLengthString(16)
        Dim srcPos As Integer, destPos As Integer
        Dim b1 As Byte
        If DecryptWithELS2Key Then
            destPos = 0
            For srcPos = 1 To 32 Step 2
                b1 = CByte(Val("&H" & Mid(AESKey32, srcPos, 2)))
                keyBytes(destPos) = b1
                destPos = destPos + 1
            Next
            ' With DecryptWithELS2Key set, the 16 bytes are first decrypted as one AES block with
            ' AES.ELS2Key, and that result is stored as the key.
            AES.Decrypt4(keyBytes, AES.ELS2Key, 10)
            destPos = 1
            For srcPos = 0 To 15
                Mid(keyBuf.Value, destPos, 1) = Chr(keyBytes(srcPos))
                destPos = destPos + 1
            Next
            ProtectorAESKey = keyBuf.Value
        Else
            destPos = 1
            For srcPos = 1 To 32 Step 2
                b1 = CByte(Val("&H" & Mid(AESKey32, srcPos, 2)))
                Mid(keyBuf.Value, destPos, 1) = Chr(b1)
                destPos = destPos + 1
            Next
            ProtectorAESKey = keyBuf.Value
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of days in a month. February gets 29 whenever the year is divisible by 4,
    ''' and month numbers outside the listed cases get 31.
    ''' </summary>
    Private Function xLastDay(ByVal monat As Integer, ByVal jahr As Integer) As Integer
        Dim lastDay As Integer
        Select Case monat
            Case 2
                If jahr Mod 4 = 0 Then
                    lastDay = 29
                Else
                    lastDay = 28
                End If
            Case 4, 6, 9, 11
                lastDay = 30
            Case Else
                lastDay = 31
        End Select
        Return lastDay
    End Function

    ''' <summary>
    ''' Writes five bytes into Buffer, starting at idx, from a 10-digit decimal value. idx is passed
    ''' ByVal, so the caller's index does not move.
    ''' </summary>
    Public Sub PRO_Insert_Gueltig(ByVal gu As Double, ByVal IsGUvon As Boolean, ByVal idx As Integer, ByRef Buffer() As Byte)
        ' The value is left-padded with zeros to 10 digits. For example, 123456789 becomes
        ' "0123456789".
        Dim guStr As String = Right(StringS("0", 9) & CStr(gu), 10)
        Dim part As String
        Dim minute As Integer = CInt(Val(Right(guStr, 2)))
        Dim i As Integer
        ' The last two digits are rounded down to the nearest of 00, 10, 15, 20, 30, 40, 45 or 50.
        ' Values from 51 to 99 fall to 50, so "89" becomes "50".
        Select Case minute
            Case 0, 10, 15, 20, 30, 40, 45, 50
            Case 1 To 9
                Mid(guStr, 9, 2) = "00"
            Case 11 To 14
                Mid(guStr, 9, 2) = "10"
            Case 16 To 19
                Mid(guStr, 9, 2) = "15"
            Case 21 To 29
                Mid(guStr, 9, 2) = "20"
            Case 31 To 39
                Mid(guStr, 9, 2) = "30"
            Case 41 To 44
                Mid(guStr, 9, 2) = "40"
            Case 46 To 49
                Mid(guStr, 9, 2) = "45"
            Case Else
                Mid(guStr, 9, 2) = "50"
        End Select
        ' Each digit pair is read as a decimal number, not hex. For example, "0123456750" gives
        ' the bytes 1, 23, 45, 67 and 50.
        For i = 1 To 10 Step 2
            part = Mid(guStr, i, 2)
            Buffer(idx) = CByte(part)
            idx = idx + 1
        Next
    End Sub
#End Region


End Class
