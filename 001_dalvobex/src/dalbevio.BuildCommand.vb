' Builds one outgoing frame for the serial interface in the shared sendbuf array and passes it to
' Crypto along with sendbufX. Build_Command picks a layout by the command character. It fills a
' common header (length, fixed byte, device type, 4-byte serial number, command code, payload
' length), then a command-specific payload taken mostly from class-level buffers such as
' Eprom_dBuf, xKeyBuf, xFTagBuf, xZzoneBuf and xDescBuf, which must be filled before the call. For
' OEM or ACM devices reached through the IR dongle outside TCP mode, a 5-byte routing header is
' then spliced in. A checksum and a carriage return close the frame, and the Crypto_Handheld flag
' decides whose identity Crypto receives. Option Compare Text makes the string matches on cmd
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class domcom

    '        --------------------------------------------------------
    '        |                                                      |
    '        |   BUILDS THE COMMAND FOR THE SERIAL INTERFACE        |
    '        |   AND EXECUTES IT                                    |
    '        |                                                      |
    '        --------------------------------------------------------
    Private Sub Build_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, _
                               ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, _
                               ByVal UseIRDongle As Boolean)
        'for DOORSTATE()

        Dim i, p, x As Integer
        ' KeyCounter first holds how many keys fall on the current page, then is reused as the
        ' loop index into xKeyBuf; MinIndex and MaxIndex bound that page.
        Dim KeyCounter, MaxKeys, MinIndex, MaxIndex, KeyLen As Integer
        Dim XtagCounter, MaxXTag As Integer
        ' DatString and zeit receive the PC's DateString and TimeString for the "D" command; zeit
        ' and Zeit below are the same variable, since VB identifiers ignore case.
        Dim DatString, zeit As String
        Dim vonZeitHH, vonZeitMM, bisZeitHH, bisZeitMM As Byte

        ' Every branch except ">" sets sendbuf(0) to the index of the final carriage return, which
        ' is 10 plus the payload length. Bytes 0–8 are the header, the payload starts at 9, and
        ' the checksum and CR take the last two positions. For example, a 2-byte payload gives
        ' sendbuf(0) = 12, payload at 9–10, checksum at 11 and CR at 12.
        Select Case cmd
            ' Raw pass-through: Eprom_dBuf is copied with only its length in byte 0, and the
            ' method returns before the routing header, checksum and Crypto steps, so sendbufX
            ' receives the bytes exactly as built here.
            Case ">" 'write byte array to SendBuffer
                sendbuf(0) = Eprom_dLen
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' sendbufX is cleared first so that bytes from a longer earlier frame do not
                ' linger after the copied ones.
                Array.Clear(sendbufX, 0, sendbufX.Length)
                ' The loop runs from 0 to Eprom_dLen inclusive, so it copies the length byte plus
                ' Eprom_dLen data bytes.
                For i = 0 To sendbuf(0)
                    sendbufX(i) = sendbuf(i)
                Next i
                Exit Sub
            ' Generic data commands: the payload is Eprom_dBuf verbatim, so Eprom_dLen must stay
            ' at or below 245 for CByte(10 + Eprom_dLen) to fit a byte.
            Case "0", "1", "2", "3", "4", "5", "6", "8"
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                ' Insert_DeviceSNr fills four bytes (3–6), as the x = x + 4 steps that follow its
                ' other calls show.
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                ' The command byte is the character code of cmd itself, for example "1" gives 49.
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            ' Sends block as a 16-bit value, low byte first: block = 300 gives 44 at index 9 and 1
            ' at index 10.
            Case "7"
                sendbuf(0) = 12
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 2
                sendbuf(9) = block Mod 256
                sendbuf(10) = block \ 256
            ' OEM and ACM devices take a 3-byte EEPROM address from Insert_EpromAdr3, others a
            ' 2-byte one from Insert_EpromAdr2. Because the count byte and the address precede the
            ' data, the data start moves from 12 to 13 and the payload grows by one byte.
            Case "B"
                'Read EEProm - only for Acm3 and OEM
                If IsOemDevice Or IsAcmDevice Then
                    ' TYP_BUTLER_READER is used here only as a numeric base for the frame length,
                    ' so changing that constant changes this frame too.
                    sendbuf(0) = CByte(TYP_BUTLER_READER + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 4 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr3(10, sendbuf)
                    Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = CByte(13 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If
            ' Only the count and the address are sent, with no data bytes: payload 4 with the
            ' 3-byte address on OEM/ACM devices, 3 with the 2-byte address otherwise.
            Case "C"
                'Write EEProm - only for Acm3
                If IsOemDevice Or IsAcmDevice Then
                    sendbuf(0) = TYP_BUTLER_READER
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 4
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr3(10, sendbuf)
                Else
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                End If
            ' When routed through a handheld, the header names the handheld (HandheldTyp,
            ' HandheldSNr), and the real target's type and serial become the 5-byte payload at
            ' 9–13.
            Case "H"   ' Handheld bring under the control of DalbeVio
                If IsHandheld Then
                    ' Setting Crypto_Handheld makes the final Crypto call use the handheld's type
                    ' and serial instead of the target's.
                    Crypto_Handheld = True
                    sendbuf(0) = 15
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                Else
                    ' Without a handheld, the command carries no payload.
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If
            ' Parameterless commands have payload length 0, so the frame length is 10, with the
            ' checksum at 9 and the CR at 10.
            Case "E", "Q", "R", "U", "V", "W"
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
            ' block goes out as 16 bits on OEM/ACM devices and as one byte otherwise. With a
            ' handheld it follows the forwarded target at 14 (and 15). On the single-byte paths
            ' block must be 0–255, because with Option Strict Off the implicit Integer-to-Byte
            ' conversion throws OverflowException above that.
            Case "I", "J"
                If IsOemDevice Or IsAcmDevice Then
                    If IsHandheld Then
                        Crypto_Handheld = True

                        ' TYP_ZYLINDER is reused here as a length number. The payload is 7 bytes:
                        ' target type, 4-byte serial, then block low and high.
                        sendbuf(0) = TYP_ZYLINDER
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 7
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block Mod 256
                        sendbuf(15) = block \ 256
                    Else
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 2
                        sendbuf(9) = block Mod 256
                        sendbuf(10) = block \ 256
                    End If
                Else
                    If IsHandheld Then
                        Crypto_Handheld = True

                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 6
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block
                    Else
                        ' TYP_ISDN_TA serves only as a length value for a 1-byte payload here.
                        sendbuf(0) = TYP_ISDN_TA
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 1
                        sendbuf(9) = block
                    End If
                End If
            ' Sets the device clock from the PC. DateString is MM-dd-yyyy, so Mid at 4 gives the
            ' day, at 1 the month, and at 7 and 9 the two halves of the year. TimeString is
            ' HH:mm:ss, giving hour, minute and second at 14–16.
            Case "D"
                If IsOemDevice Or IsAcmDevice Then
                    sendbuf(0) = TYP_SWITCHBOX
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 8

                    DatString = DateString
                    Zeit = TimeString
                    sendbuf(9) = CByte(Val(Mid(DatString, 4, 2)))
                    sendbuf(10) = CByte(Val(Mid(DatString, 1, 2)))
                    sendbuf(11) = CByte(Val(Mid(DatString, 7, 2)))
                    sendbuf(12) = CByte(Val(Mid(DatString, 9, 2)))
                    ' Weekday with Monday as first day returns 1 to 7, so this byte is 0 for
                    ' Monday through 6 for Sunday.
                    sendbuf(13) = Weekday(Now(), FirstDayOfWeek.Monday) - 1
                    sendbuf(14) = CByte(Val(Mid(zeit, 1, 2)))
                    sendbuf(15) = CByte(Val(Mid(zeit, 4, 2)))
                    sendbuf(16) = CByte(Val(Mid(zeit, 7, 2)))
                Else
                    ' Here BI_CMD_SET_DOORSTATE_AC supplies the frame length. The 16-byte payload
                    ' is 8 date/time bytes plus two 4-byte holiday entries.
                    sendbuf(0) = BI_CMD_SET_DOORSTATE_AC
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 16
                    DatString = DateString
                    Zeit = TimeString
                    sendbuf(9) = CByte(Val(Mid(DatString, 4, 2)))
                    sendbuf(10) = CByte(Val(Mid(DatString, 1, 2)))
                    sendbuf(11) = CByte(Val(Mid(DatString, 7, 2)))
                    sendbuf(12) = CByte(Val(Mid(DatString, 9, 2)))
                    sendbuf(13) = Weekday(Now(), FirstDayOfWeek.Monday) - 1
                    sendbuf(14) = CByte(Val(Mid(zeit, 1, 2)))
                    sendbuf(15) = CByte(Val(Mid(zeit, 4, 2)))
                    sendbuf(16) = CByte(Val(Mid(zeit, 7, 2)))
                    ' The holiday entries start at the offset held in TYP_ZYLINDER. Only
                    ' xFTagBuf(1) and xFTagBuf(2) are sent, each in field order xtag, monat,
                    ' jhdrt, jahr.
                    x = TYP_ZYLINDER

                    For i = 1 To 2
                        sendbuf(x) = xFTagBuf(i).xtag
                        x = x + 1
                        sendbuf(x) = xFTagBuf(i).monat
                        x = x + 1
                        sendbuf(x) = xFTagBuf(i).jhdrt
                        x = x + 1
                        sendbuf(x) = xFTagBuf(i).jahr
                        x = x + 1

                    Next i

                End If
            ' Key lists are sent in pages: block is 1-based, and page n covers xKeyBuf(xdev,
            ' (n-1)*MaxKeys+1) to n*MaxKeys. xdev is class state that selects whose keys are sent,
            ' so it must be set before the call.
            Case "F", "G" 'Wrtie ED Key, #WPA
                If IsOemDevice Or IsAcmDevice Then
                    'only write ED keys
                    If cmd = "F" Then 'WPA
                        ' With "F", each key record is 21 bytes: type 1, serial 4, mode 1,
                        ' valid-from 5, valid-to 5, zone 1 and four extra bytes.
                        MaxKeys = 5
                        ' KeyCounter counts the keys left from this page on, capped to MaxKeys.
                        ' With 12 keys and block 3 it is 12 - 10 = 2, giving KeyLen 42. block must
                        ' not exceed the page count, or the count turns zero or negative.
                        KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                        If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                        KeyLen = KeyCounter * 21
                        If IsHandheld Then
                            Crypto_Handheld = True

                            ' The extra 5 bytes are the forwarded target's type and serial at
                            ' 9–13. The key records then start at the offset held in
                            ' TYP_BUTLER_READER.
                            KeyLen = KeyLen + 5
                            sendbuf(0) = CByte(10 + KeyLen)
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = HandheldTyp
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = KeyLen
                            sendbuf(9) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                            x = TYP_BUTLER_READER
                        Else
                            sendbuf(0) = CByte(10 + KeyLen)
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = KeyLen
                            x = 9
                        End If
                        ' For block 3 and MaxKeys 5 the bounds are 11 and 15. The loop leaves once
                        ' the index passes xDevKeyCntBuf(xdev), so with 12 keys only records 11
                        ' and 12 are written, matching KeyLen.
                        MinIndex = (block - 1) * MaxKeys + 1
                        MaxIndex = MinIndex + MaxKeys - 1

                        For KeyCounter = MinIndex To MaxIndex
                            If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                            'create key
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                            x = x + 1
                            Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                            x = x + 4
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).tMode
                            x = x + 1

                            ' ACM3 devices encode validity with PRO_Insert_Gueltig, whose Boolean
                            ' marks the start (True) or end (False) value. Either encoder's field
                            ' advances x by 5.
                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, KeyCounter).guVon, True, x, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, KeyCounter).guVon, x, sendbuf)
                            End If
                            x = x + 5

                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, KeyCounter).guBis, False, x, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, KeyCounter).guBis, x, sendbuf)
                            End If
                            x = x + 5

                            ' The zone and the four sByte fields close the record, bringing it to
                            ' 21 bytes.
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).zzone
                            x = x + 1
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte1
                            x = x + 1
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte2
                            x = x + 1
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte3
                            x = x + 1
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte4
                            x = x + 1
                        Next
                    Else    ' CNG ?
                        ' On OEM/ACM devices the "G" command sends 5-byte records (type and
                        ' serial) in pages of 20.
                        MaxKeys = 20
                        KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                        If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                        KeyLen = KeyCounter * 5
                        If IsHandheld Then
                            Crypto_Handheld = True

                            KeyLen = KeyLen + 5
                            sendbuf(0) = CByte(10 + KeyLen)
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = HandheldTyp
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = KeyLen
                            sendbuf(9) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                            x = TYP_BUTLER_READER
                        Else
                            sendbuf(0) = CByte(10 + KeyLen)
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = KeyLen
                            x = 9
                        End If
                        MinIndex = (block - 1) * MaxKeys + 1
                        MaxIndex = MinIndex + MaxKeys - 1

                        ' Same paging as above: MinIndex = (block - 1) * 20 + 1, so block 2 starts
                        ' at key 21.
                        For KeyCounter = MinIndex To MaxIndex
                            If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                            'create key
                            sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                            x = x + 1
                            Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                            x = x + 4

                        Next
                    End If
                Else
                    ' Other device families take 10 keys per page with 6-byte records: type,
                    ' serial and zone.
                    MaxKeys = 10
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 6
                    If IsHandheld Then
                        Crypto_Handheld = True

                        KeyLen = KeyLen + 5
                        sendbuf(0) = CByte(10 + KeyLen)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = KeyLen
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        x = TYP_BUTLER_READER
                    Else
                        sendbuf(0) = CByte(10 + KeyLen)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = KeyLen
                        x = 9
                    End If
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    ' Each record is type, 4-byte serial and zone, matching the KeyCounter * 6
                    ' length above.
                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                        x = x + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                        x = x + 4
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).zzone
                        x = x + 1

                    Next
                End If
            ' Sends the holiday list from xFTagBuf at 4 bytes per entry. On OEM/ACM devices the
            ' limit comes from TYP_BSL_PRO_20 used as a number.
            Case "K"
                If IsOemDevice Or IsAcmDevice Then
                    MaxXTag = TYP_BSL_PRO_20
                Else
                    MaxXTag = 16
                End If
                ' The cap writes back into the shared xFTagCnt, so entries above the limit are
                ' dropped from the count for later calls as well.
                If xFTagCnt > MaxXTag Then xFTagCnt = MaxXTag
                x = xFTagCnt * 4
                sendbuf(0) = CByte(10 + x)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = x
                x = 9

                For XtagCounter = 1 To MaxXTag
                    If XtagCounter > xFTagCnt Then Exit For
                    sendbuf(x) = xFTagBuf(XtagCounter).xtag
                    x = x + 1
                    sendbuf(x) = xFTagBuf(XtagCounter).monat
                    x = x + 1
                    ' ACM3 skips jhdrt but appends a constant 1 after jahr, so each entry stays 4
                    ' bytes and xFTagCnt * 4 still matches the payload length.
                    If IsAcm3Device = False Then
                        sendbuf(x) = xFTagBuf(XtagCounter).jhdrt
                        x = x + 1
                    End If
                    sendbuf(x) = xFTagBuf(XtagCounter).jahr
                    x = x + 1
                    If IsAcm3Device Then
                        sendbuf(x) = 1  'year hasn' any meaning
                        x = x + 1
                    End If
                Next
            ' Sends one time-zone set chosen by block. xZzoneBuf is indexed from 0, hence block -
            ' 1, so block 1 sends xZzoneBuf(0). Its zznr goes at 9 and the interval data start at
            ' 10.
            Case "L"
                If IsAcm3Device Then
                    'always write 8 ED- and 3 GV time zones
                    KeyLen = 100
                    ' 100 = 1 zone-number byte + 7 xtag days × 3 intervals × 3 bytes (63) + 4 ftag
                    ' entries × 3 intervals × 3 bytes (36), matching the two loops below.
                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    'create ED time zones
                    x = 10

                    For XtagCounter = 1 To 7
                        For i = 1 To 3

                            vonZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitMM

                            ' An interval whose four fields are all 0 is replaced by &HFF in every
                            ' field, so 00:00–00:00 is never sent as zeros and the packed bytes
                            ' carry the all-ones pattern instead.
                            If (vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0) Then
                                'Default - setzen
                                vonZeitHH = &HFF
                                vonZeitMM = &HFF
                                bisZeitHH = &HFF
                                bisZeitMM = &HFF
                            End If
                            ' Each interval packs into 3 bytes. Byte one holds vonZeitMM masked by
                            ' TYP_ACM3_PELSAZO and shifted up two bits, plus vonZeitHH bits 4–5 in
                            ' its low two bits. Byte two holds vonZeitHH bits 0–3 in its high
                            ' nibble and bisZeitHH bits 1–4 in its low nibble. Byte three holds
                            ' bisZeitMM bits 0–6 with bisZeitHH bit 0 on top.
                            sendbuf(x) = CByte(((vonZeitMM And TYP_ACM3_PELSAZO) * 4) + ((vonZeitHH And &H30) \ 16)) : x = x + 1
                            ' Example for 08:00 to 17:30: byte two = (8 And &HF) * 16 + (17 And
                            ' &H1E) \ 2 = 128 + 8 = 136.
                            sendbuf(x) = CByte(((bisZeitHH And &H1E) \ 2) + ((vonZeitHH And &HF) * 16)) : x = x + 1
                            ' For the same interval, byte three = 30 + (17 And 1) * &H80 = 158;
                            ' for the &HFF default it becomes &H7F + &H80 = &HFF.
                            sendbuf(x) = CByte((bisZeitMM And &H7F) + ((bisZeitHH And &H1) * &H80)) : x = x + 1
                        Next
                    Next
                    'create GV time zones
                    For XtagCounter = 1 To 4
                        For i = 1 To 3

                            ' The GV zones come from ftag(1) to ftag(4) and use the same zero
                            ' default and 3-byte packing as the ED zones above.
                            vonZeitHH = xZzoneBuf(block - 1).ftag(XtagCounter).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(block - 1).ftag(XtagCounter).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(block - 1).ftag(XtagCounter).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(block - 1).ftag(XtagCounter).intv(i).bisZeitMM

                            If (vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0) Then
                                'Default - setzen
                                vonZeitHH = &HFF
                                vonZeitMM = &HFF
                                bisZeitHH = &HFF
                                bisZeitMM = &HFF
                            End If
                            sendbuf(x) = CByte(((vonZeitMM And TYP_ACM3_PELSAZO) * 4) + ((vonZeitHH And &H30) \ 16)) : x = x + 1
                            sendbuf(x) = CByte(((bisZeitHH And &H1E) \ 2) + ((vonZeitHH And &HF) * 16)) : x = x + 1
                            sendbuf(x) = CByte((bisZeitMM And &H7F) + ((bisZeitHH And &H1) * &H80)) : x = x + 1
                        Next
                    Next
                ElseIf IsOemDevice Or IsAcmDevice Then
                    'always write 7 ED time zones + 1 GV
                    KeyLen = BI_CMD_WRITE_IDG_TYP
                    ' The length comes from BI_CMD_WRITE_IDG_TYP. The loop below writes zznr plus
                    ' 7 × 3 intervals × 4 unpacked bytes (85 payload bytes) and no ftag intervals.
                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    'create ED time zones
                    x = 10

                    For XtagCounter = 1 To 7
                        For i = 1 To 3

                            vonZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitMM

                            If (vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0) Then
                                'Default - setzen
                                vonZeitHH = &HFF
                                vonZeitMM = &HFF
                                bisZeitHH = &HFF
                                bisZeitMM = &HFF
                            End If
                            ' OEM/ACM devices receive each interval as four plain bytes in the
                            ' order from-hour, from-minute, to-hour, to-minute.
                            sendbuf(x) = vonZeitHH : x = x + 1
                            sendbuf(x) = vonZeitMM : x = x + 1
                            sendbuf(x) = bisZeitHH : x = x + 1
                            sendbuf(x) = bisZeitMM : x = x + 1
                        Next
                    Next

                Else
                    'always write 1 ED and 1 GV time zone
                    KeyLen = 64
                    ' 64 = 1 zone-number byte + 7 × 3 × 3 packed bytes. Only the xtag intervals
                    ' are sent in this branch.
                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    'create ED time zones
                    x = 10

                    For XtagCounter = 1 To 7
                        For i = 1 To 3

                            vonZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(block - 1).xtag(XtagCounter).intv(i).bisZeitMM

                            If (vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0) Then
                                'Default - setzen
                                vonZeitHH = &HFF
                                vonZeitMM = &HFF
                                bisZeitHH = &HFF
                                bisZeitMM = &HFF
                            End If
                            ' Same 3-byte packing as the ACM3 branch, so the 08:00–17:30 example
                            ' gives the same bytes here.
                            sendbuf(x) = CByte(((vonZeitMM And TYP_ACM3_PELSAZO) * 4) + ((vonZeitHH And &H30) \ 16)) : x = x + 1
                            sendbuf(x) = CByte(((bisZeitHH And &H1E) \ 2) + ((vonZeitHH And &HF) * 16)) : x = x + 1
                            sendbuf(x) = CByte((bisZeitMM And &H7F) + ((bisZeitHH And &H1) * &H80)) : x = x + 1
                        Next
                    Next
                End If
            ' Only device type codes 52, 54, 60, 62 and 63 get Eprom_dBuf as payload. Every other
            ' type receives the command without data.
            Case "M"
                Select Case DeviceTyp
                    Case 52, 54, 60, 62, 63
                        sendbuf(0) = CByte(10 + Eprom_dLen)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = Eprom_dLen
                        Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                    Case Else
                        sendbuf(0) = 10
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 0
                End Select
            ' The reset frame is addressed to device type 255 with serial -1 rather than to the
            ' given device, and Crypto_Handheld makes Crypto use the handheld identity.
            Case "N" 'reset from the DalbeVio interface
                Crypto_Handheld = True
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = 255
                Insert_DeviceSNr(-1, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
            ' This is the only branch that clears Crypto_Handheld. Elsewhere the flag is either
            ' set or left at its earlier value, and the final Crypto call reads it either way.
            Case "O" 'write AusSWPT
                If IsHandheld Then
                    Crypto_Handheld = True
                Else
                    Crypto_Handheld = False
                End If
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "P" 'write BaudRate for IDG
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case "S" 'write descriptions
                ' ACM devices get a 1-byte selector: block 0 becomes 255, and any other block n
                ' becomes n - 1, so block 3 sends 2.
                If IsAcmDevice Then    'ACm3 - different od
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    If block = 0 Then
                        block = 255
                    Else
                        block -= 1
                    End If
                    sendbuf(9) = CByte(block)

                Else
                    ' Other devices get a description record from xDescBuf(block): type at 9,
                    ' serial at 10–13, then Text1 and Text2 at the offsets held in
                    ' TYP_BUTLER_READER and TYP_BSL_PRO_22.
                    sendbuf(0) = 55   '50 BL + 5
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 45  '40 BL + 5
                    sendbuf(9) = xDescBuf(block).xTyp
                    Insert_DeviceSNr(xDescBuf(block).xSNr, 10, sendbuf)
                    Insert_DeviceString(xDescBuf(block).Text1, TYP_BUTLER_READER, sendbuf)
                    Insert_DeviceString(xDescBuf(block).Text2, TYP_BSL_PRO_22, sendbuf)
                    ' An OEM device behind a handheld gets a longer frame with xdata1 appended. A
                    ' handheld with HandheldVer2 of 44 or more also gets xdata2 at offset 74. Each
                    ' step overwrites the length bytes 0 and 8 set just above.
                    If IsOemDevice And IsHandheld Then
                        sendbuf(0) = 75
                        sendbuf(8) = BI_CMD_TESTMODE_STG_OFF
                        Insert_DeviceString(xDescBuf(block).xdata1, TYP_STG_ACM3, sendbuf)

                        If HandheldVer2 >= 44 Then
                            sendbuf(0) = BI_CMD_WRITE_IDG_TYP
                            sendbuf(8) = 75
                            Insert_DeviceString(xDescBuf(block).xdata2, 74, sendbuf)
                        End If
                    End If
                End If
            ' Same layout as "I" and "J": block as 16 bits on OEM/ACM devices and as one byte
            ' otherwise, after the forwarded target when a handheld is used.
            Case "T"
                If IsOemDevice Or IsAcmDevice Then
                    If IsHandheld Then
                        Crypto_Handheld = True

                        sendbuf(0) = TYP_ZYLINDER
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 7
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block Mod 256
                        sendbuf(15) = block \ 256
                    Else
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 2
                        sendbuf(9) = block Mod 256
                        sendbuf(10) = block \ 256
                    End If
                Else
                    If IsHandheld Then
                        Crypto_Handheld = True

                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 6
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block
                    Else
                        sendbuf(0) = TYP_ISDN_TA
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 1
                        sendbuf(9) = block
                    End If
                End If
            Case "X"
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
            ' Single-byte parameter: block must be 0–255 for the implicit Byte conversion.
            Case "Y"
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block
            ' ACM devices get block followed by Eprom_dBuf, so the payload is 1 + Eprom_dLen and
            ' the data start at 10. Other devices get no data.
            Case "Z"
                If IsAcmDevice Then
                    'ACM3 Modul - different
                    sendbuf(0) = CByte(TYP_ISDN_TA + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = CByte(1 + Eprom_dLen)
                    sendbuf(9) = block
                    Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If
            ' On ACM3 this sends the current page of 5-byte key records (type and serial), 20 per
            ' page, with the same paging as "F". Otherwise block goes out as 16 bits.
            Case Chr(193)
                If IsAcm3Device Then
                    'same as P>02 - legacy button commands

                    MaxKeys = 20
                    ' Example: 45 keys with block 3 gives 45 - 40 = 5 keys, so KeyLen 25 and
                    ' sendbuf(0) = 35.
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 5

                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    x = 9
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                        x = x + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                        x = x + 4

                    Next
                Else
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    sendbuf(9) = block Mod 256
                    sendbuf(10) = block \ 256
                End If
            ' Same ACM3 key page as the previous command. Other devices get block as a single
            ' byte.
            Case Chr(194)
                If IsAcm3Device Then
                    'same as P>03 - encode button code
                    MaxKeys = 20
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 5

                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    x = 9
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                        x = x + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                        x = x + 4

                    Next
                Else
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    sendbuf(9) = block
                End If
            ' ACM3 needs no data; other devices receive Eprom_dBuf.
            Case Chr(195)
                'get SWT Code - different parameter
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0

                Else
                    sendbuf(0) = CByte(10 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If
            ' On ACM3 this requests 20 bytes starting at byte offset block * 20, low byte first.
            Case Chr(196)
                'read GV Tags 
                If IsAcm3Device Then
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    ' block 15 gives offset 300, sent as 44 and 1. block must stay at or below
                    ' 3276 to keep the high byte within 0–255.
                    x = block * 20
                    sendbuf(9) = 20
                    sendbuf(10) = x Mod 256
                    sendbuf(11) = x \ 256
                Else
                    ' Otherwise a page of 9-byte key records (type, serial, zone, sByte2 to
                    ' sByte4) is built and always routed through the handheld, whatever IsHandheld
                    ' says.
                    MaxKeys = 20
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 9
                    Crypto_Handheld = True 'Here the button codes


                    KeyLen = KeyLen + 5
                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    ' The key records follow the forwarded target, starting at the offset held in
                    ' TYP_BUTLER_READER.
                    x = TYP_BUTLER_READER
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                        x = x + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                        x = x + 4
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).zzone
                        x = x + 1

                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte2
                        x = x + 1
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte3
                        x = x + 1
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte4
                        x = x + 1
                    Next
                End If
            ' ACM3 gets 2 bytes per key from Insert_IndexNr2, which is told whether DeviceTyp
            ' equals TYP_PTG_ACM3C. The page size comes from TYP_STG_ACM1 used as a number.
            Case Chr(197)
                'like P 08 - b
                If IsAcm3Device Then
                    Dim AcmIst3 As Boolean
                    AcmIst3 = (DeviceTyp = TYP_PTG_ACM3C)

                    MaxKeys = TYP_STG_ACM1
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    ' At 2 bytes per key, KeyLen is twice the number of keys on the page.
                    KeyLen = KeyCounter * 2

                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen

                    x = 9
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        Insert_IndexNr2(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf, AcmIst3)
                        x = x + 2
                    Next
                Else
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    sendbuf(9) = block Mod 256
                    sendbuf(10) = block \ 256
                End If
            ' On an OEM/ACM device behind a handheld, SPS_ConfigNr precedes the count, so the
            ' 2-byte address goes to the offset held in TYP_ISDN_TA and the data start at 13. The
            ' header still names DeviceTyp, not the handheld.
            Case Chr(198)
                'like r
                If IsOemDevice Or IsAcmDevice Then
                    If IsHandheld Then
                        sendbuf(0) = CByte(TYP_BUTLER_READER + Eprom_dLen)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 4 + Eprom_dLen
                        sendbuf(9) = SPS_ConfigNr
                        sendbuf(10) = Eprom_dLen
                        Insert_EpromAdr2(TYP_ISDN_TA, sendbuf)
                        Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)
                    Else
                        ' Without a handheld the layout matches the 2-byte-address form of "B":
                        ' count at 9, address at 10–11, data from 12.
                        sendbuf(0) = CByte(13 + Eprom_dLen)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 3 + Eprom_dLen
                        sendbuf(9) = Eprom_dLen
                        Insert_EpromAdr2(10, sendbuf)
                        Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                    End If
                Else
                    sendbuf(0) = CByte(10 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If
            ' ACM3 sends no data. An OEM device behind a handheld gets the target's type and
            ' serial before Eprom_dBuf, with data at 14. All others get Eprom_dBuf alone.
            Case Chr(199)
                'same as P 0d - get IDG Vers
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0

                ElseIf IsOemDevice And IsHandheld Then

                    Crypto_Handheld = True
                    sendbuf(0) = CByte(15 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5 + Eprom_dLen
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    Insert_BufArray(14, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = CByte(10 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If
            Case Chr(200)
                'write GSM Settings
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Chr(201)
                '#ESP - start download
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
            ' ACM3 sends a single byte copied from Eprom_dBuf, whatever Eprom_dLen holds. Other
            ' devices get count, 2-byte address and data, as in "B".
            Case Chr(202)
                '#KEP - not used anymore
                If IsAcm3Device Then
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Insert_BufArray(9, 1, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = CByte(13 + Eprom_dLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If
            ' ACM3 sends no data. Other devices get the count and a 2-byte address with no data
            ' bytes.
            Case Chr(203)
                'get SECSWT Code - different parameter
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0

                Else
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                End If
            Case Chr(204)
                '#tel - sonderfunction - kept for IDG
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block
            ' On ACM3 the payload is Eprom_dBuf. Other devices instead receive a page of 5-byte
            ' key records (type and serial), 20 per page.
            Case Chr(205)
                '#DNP - Write GSM initialisation string
                If IsAcm3Device Then
                    x = Eprom_dLen
                    sendbuf(0) = CByte(10 + x)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = x
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    MaxKeys = 20
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 5

                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    x = 9
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).tTyp
                        x = x + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf)
                        x = x + 4
                    Next
                End If

            Case Chr(206)
                sendbuf(0) = 10
                'clear test zone
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
            ' The command code is the character for TYP_DALLEVEX_F. ACM3 records are 5 bytes: a
            ' 2-byte index from Insert_IndexNr2, then sByte1, sByte4 and zone.
            Case Chr(TYP_DALLEVEX_F)
                'write codes in Testzone - same as "Val > 197"
                If IsAcm3Device Then
                    ' This AcmIst3 is a separate block-scoped variable from the one in the
                    ' Chr(197) branch; VB allows both because each Dim sits inside its own If
                    ' block.
                    Dim AcmIst3 As Boolean
                    AcmIst3 = (DeviceTyp = TYP_PTG_ACM3C)

                    MaxKeys = 20
                    KeyCounter = xDevKeyCntBuf(xdev) - (block - 1) * MaxKeys
                    If KeyCounter > MaxKeys Then KeyCounter = MaxKeys
                    KeyLen = KeyCounter * 5

                    sendbuf(0) = CByte(10 + KeyLen)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = KeyLen
                    x = 9
                    MinIndex = (block - 1) * MaxKeys + 1
                    MaxIndex = MinIndex + MaxKeys - 1

                    For KeyCounter = MinIndex To MaxIndex
                        If KeyCounter > xDevKeyCntBuf(xdev) Then Exit For
                        'create key
                        Insert_IndexNr2(xKeyBuf(xdev, KeyCounter).tNum, x, sendbuf, AcmIst3)
                        x = x + 2
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte1
                        x = x + 1
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).sByte4
                        x = x + 1
                        sendbuf(x) = xKeyBuf(xdev, KeyCounter).zzone
                        x = x + 1
                    Next
                Else
                    ' Non-ACM3 devices get block as a single byte, so it must fit 0–255.
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    sendbuf(9) = block
                End If

            ' Device types 4 and 5 get block as one byte. All others get up to 30 holiday entries:
            ' 3 bytes each on ACM3 (no jhdrt and no filler) and 4 elsewhere.
            Case Chr(208)
                'read GV #FTZ - same as K
                Select Case DeviceTyp
                    Case 4, 5
                        sendbuf(0) = TYP_ISDN_TA
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 1
                        sendbuf(9) = block
                    Case Else

                        Dim XtagCounter1 As Integer
                        MaxXTag = 30
                        ' As in "K", the cap is written back to the shared xFTagCnt.
                        If xFTagCnt > MaxXTag Then xFTagCnt = MaxXTag
                        If IsAcm3Device Then
                            ' Example: 10 entries give a 30-byte payload on ACM3 and a 40-byte
                            ' payload elsewhere, and the loop below writes exactly that many
                            ' bytes.
                            x = xFTagCnt * 3
                        Else
                            x = xFTagCnt * 4
                        End If
                        sendbuf(0) = CByte(10 + x)
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = x
                        x = 9

                        For XtagCounter1 = 1 To MaxXTag
                            If XtagCounter1 > xFTagCnt Then Exit For
                            sendbuf(x) = xFTagBuf(XtagCounter1).xtag
                            x += 1
                            sendbuf(x) = xFTagBuf(XtagCounter1).monat
                            x += 1
                            If Not IsAcm3Device Then
                                sendbuf(x) = xFTagBuf(XtagCounter1).jhdrt
                                x += 1
                            End If
                            sendbuf(x) = xFTagBuf(XtagCounter1).jahr
                            x = x + 1
                        Next
                End Select


            Case Chr(209)
                '#SCD
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Chr(210)
                '#CE
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block
            ' Through a handheld the payload is 10 bytes: target type and serial at 9–13,
            ' AnlagenTyp at 14 and AnlagenSNr at 15–18. Crypto_Handheld for this command is set
            ' further down, depending on the route.
            Case Chr(211)
                '#AP
                If IsHandheld Then
                    sendbuf(0) = 20
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 10
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    sendbuf(14) = AnlagenTyp
                    Insert_DeviceSNr(AnlagenSNr, 15, sendbuf)
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If
            Case Chr(212)
                '#DBL
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Chr(213)
                '#AZG
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Chr(214)
                '#UAE
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block
            Case Chr(215)
                '#Logon
                sendbuf(0) = CByte(10 + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
            ' block precedes Eprom_dBuf, so the payload is 1 + Eprom_dLen and the data start at
            ' 10.
            Case Chr(216)
                '#ReadEep
                sendbuf(0) = CByte(TYP_ISDN_TA + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(1 + Eprom_dLen)
                sendbuf(9) = block
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)
            ' Requests 28 bytes from offset block * 28, low byte first. block 3 gives 84, sent as
            ' 84 and 0. block up to 2340 keeps the high byte within 0–255.
            Case Chr(217)
                '#r - special read PZ
                sendbuf(0) = 13
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 3
                x = block * 28
                sendbuf(9) = 28
                sendbuf(10) = x Mod 256
                sendbuf(11) = x \ 256
            ' Same layout as the previous command: block at 9, then Eprom_dBuf from 10.
            Case Chr(218)
                '<:
                sendbuf(0) = CByte(TYP_ISDN_TA + Eprom_dLen)
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(1 + Eprom_dLen)
                sendbuf(9) = block
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)
            ' Unknown commands are reported through RaiseError with code &H64. sendbuf is not
            ' rebuilt here, so if RaiseError returns, the checksum and Crypto steps below run on
            ' whatever sendbuf already holds.
            Case Else
                Call RaiseError(&H64, "DALBEVIO.Build_Command() - Command: '" & cmd & "' not found")
        End Select


        ' For OEM or ACM devices reached through the IR dongle outside TCP, a 5-byte routing
        ' header (type plus 4-byte serial) is inserted at 7–11, and everything from the command
        ' byte on moves up by 5. This must happen before the checksum so that the checksum covers
        ' the header.
        If (IsOemDevice Or IsAcmDevice) And UseIRDongle And Not IsTCP Then
            ' Copying runs from the end downward so each byte moves before its old slot is
            ' overwritten. For a 10-byte frame, index 10 goes to 15 first and index 7 goes to 12
            ' last.
            For i = sendbuf(0) To 7 Step -1
                sendbuf(i + 5) = sendbuf(i)
            Next i

            ' #AP through a handheld routes to AnlagenTyp with serial -1 and switches Crypto to
            ' the handheld identity.
            If IsHandheld And cmd = Chr(211) Then '#AP baut die Verbindung zum Pseudo CN91 auf!

                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(-1, 8, sendbuf)
                Crypto_Handheld = True
                'normal control cmds via Konfig => go via PTG
            ElseIf IsHandheld Then
                ' Other handheld commands are addressed to AnlagenTyp and AnlagenSNr.
                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            ElseIf HandheldSNr = -1 AndAlso cmd = "N" Then
                'wenn keine Adr definiert ist immer Pseudo CN91 verwenden
                sendbuf(7) = HandheldTyp
                ' A reset with no handheld address (HandheldSNr = -1) is routed to HandheldTyp
                ' with that -1 serial.
                Insert_DeviceSNr(HandheldSNr, 8, sendbuf)
            Else
                ' Default route: type 8 with AnlagenSNr.
                sendbuf(7) = 8  ' dalbevio
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            End If
            ' The length grows by the 5 inserted bytes, so the checksum and CR below land after
            ' the moved payload.
            sendbuf(0) += 5
            ' x is the offset handed to Crypto: TYP_ISDN_TA with the routing header, and 6 on the
            ' direct path below.
            x = TYP_ISDN_TA

        Else
            ' Direct #AP through a handheld also switches Crypto to the handheld identity.
            If IsHandheld And (cmd = Chr(211)) Then  '#AP direct   via Serial
                Crypto_Handheld = True
            End If

            x = 6

        End If

        ' The sum is kept in an Integer so it can pass 255; only its low byte is stored.
        Dim SendChkSum As Integer
        SendChkSum = 0

        ' The checksum is the low byte of the sum of bytes 2 through sendbuf(0) - 2, from the
        ' device type up to the last payload byte. For a 10-byte frame it sums 2–8, stores the
        ' result at 9 and places the CR (13) at 10.
        For i = 2 To sendbuf(0) - 2
            SendChkSum += sendbuf(i)
        Next
        sendbuf(sendbuf(0) - 1) = SendChkSum And &HFF
        sendbuf(sendbuf(0)) = 13

        ' Crypto gets the finished frame and sendbufX, together with the handheld's type and
        ' serial when Crypto_Handheld is set, otherwise the target device's.
        If Crypto_Handheld Then
            Crypto(HandheldTyp, HandheldSNr, sendbuf, sendbufX, x)
        Else
            Crypto(DeviceTyp, DeviceSNr, sendbuf, sendbufX, x)
        End If

    End Sub

End Class
