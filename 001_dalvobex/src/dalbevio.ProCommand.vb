' Builds one outgoing device frame from a one-character command code, a block number and the
' target device's type and serial number, then adds a CRC and encrypts it. Each command branch
' fills the shared buffer sendbuf with a header and a payload. The header holds the frame's
' last-byte index at 0, device type and serial at 2-6, the command code at 7, the payload length
' at 8 and a sequence number at 9-10, and the payload starts at 11. Payload data comes from shared
' class state that callers fill beforehand: Eprom_dBuf and Eprom_dLen, the key tables xKeyBuf and
' xDevKeyCntBuf, the holiday table xFTagBuf and the time-zone table xZzoneBuf. A common tail pads
' the frame, appends the CRC and a terminator, and encrypts bytes 9 onward with one of two AES
' keys. The sent frame ends up in sendbufX, while sendbuf keeps the plain version; outside test
' mode an unknown command code goes to RaiseError.
Option Compare Text
Option Strict Off
Option Explicit On

Imports skwcomm4
Imports System.IO.Ports
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices

Partial Public Class domcom

#Region "dalbevio intern functions (part12)"

#Region "Build commands to the devices"
    ''' <summary>
    ''' block picks what part of a larger table this frame carries (1-based for the key and
    ''' time-zone tables), or it is sent as an address or a single raw byte, depending on the
    ''' command. Every branch has to set sendbuf(0) to the index of the frame's final byte and
    ''' sendbuf(8) to the payload length, because the shared tail derives the padding, the CRC range
    ''' and the encryption span from those two bytes.
    ''' </summary>
    Private Sub Build_PRO_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer)
        ' Zeroing first means that payload positions a branch does not write start at 0 instead of
        ' holding bytes left over from the previous frame.
        Array.Clear(sendbuf, 0, sendbuf.Length)
        Dim myDate As String, myTime As String, utcNow As Date   ' Date and Time have to be set at same time for sending valid data
        Dim i As Integer, j As Integer, k As Integer, u As Integer, cnt As Integer, len As Integer
        Dim blk As Integer
        Dim crc_l As Short
        Dim vonZeitHH As Byte, vonZeitMM As Byte, bisZeitHH As Byte, bisZeitMM As Byte
        Dim ResultHex As String
        Dim crc_low As Byte, crc_high As Byte
        Dim tempByteArray() As Byte
        Dim tempPos As Integer

        ' In random test mode the cmd character is sent as it is, with the Eprom_dBuf bytes as
        ' payload, and the Select Case below is skipped entirely, so characters that the Select
        ' Case would reject are accepted here.
        If _TestModeRandomCmd Then  ' random Testmode commands
            len = Eprom_dLen
            ' The last-byte index is 9 plus MOD16 of the payload length plus 4; the 4 covers the
            ' two sequence bytes and the two CRC bytes which, together with the payload, form the
            ' span encrypted after byte 8.
            sendbuf(0) = 9 + MOD16(len + 4)
            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
            sendbuf(2) = DeviceTyp
            ' Insert_DeviceSNr fills four bytes from the given position, here 3 to 6, which is why
            ' the command code follows at 7; the key loops below advance k by 4 after each call
            ' for the same reason.
            Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
            sendbuf(7) = Asc(cmd)
            sendbuf(8) = len
            ' The sequence number occupies bytes 9 and 10, so every payload starts at 11; byte 9
            ' is also where the CRC and the encryption begin.
            Call Insert_SequenceNr2(9, sendbuf)
            Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
        Else
            ' Under Option Compare Text these string matches use text comparison, so the letter
            ' codes match without regard to case.
            Select Case cmd
                ' Command "5" sends &HB0 as its code byte instead of Asc(cmd), with a one-byte
                ' payload whose value is 1.
                Case "5"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = &HB0
                    sendbuf(8) = 1
                    Call Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = 1
                ' Generic data command: the payload is the first Eprom_dLen bytes of Eprom_dBuf,
                ' and the frame length grows with it.
                Case "4"
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "B" ' Write Block x of EEPROM     BL_WRITE_EPROM
                    ' The payload is a 3-byte EEPROM address at 11-13 followed by the data from
                    ' 14, which is why 3 is added to Eprom_dLen.
                    len = 3 + Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp              ' 85 --> 2x CP6/2/CB5 
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_EpromAdr3(11, sendbuf)
                    Call Insert_BufArray(14, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "C" ' Write IG Parameter     BI_CMD_WRITE_IG_PARAMETER
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    ' Four payload bytes: the count Eprom_dLen at 11 and the 3-byte address from
                    ' Insert_EpromAdr3 at 12-14, the same address layout that command "B" uses; no
                    ' data bytes follow.
                    sendbuf(8) = 4
                    Call Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = Eprom_dLen
                    Call Insert_EpromAdr3(12, sendbuf)
                Case "D" ' Write IG Datum:Zeit     BI_CMD_WRITE_DATETIME
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    ' Eight payload bytes at 11-18: day, month, the first two year digits, the
                    ' last two year digits, weekday, hour, minute and second.
                    sendbuf(8) = 8
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' Device type 71 gets UTC, formatted into the same mm-dd-yyyy and hh:mm:ss
                    ' shapes that DateString and TimeString return, so the fixed Mid offsets below
                    ' work for both clocks.
                    If DeviceTyp = 71 Then ' Wago
                        utcNow = Date.UtcNow
                        myDate = str0(utcNow.Month, 2) & "-" & str0(utcNow.Day, 2) & "-" & str0(utcNow.Year, 4)
                        myTime = str0(utcNow.Hour, 2) & ":" & str0(utcNow.Minute, 2) & ":" & str0(utcNow.Second, 2)
                    Else
                        myDate = DateString
                        myTime = TimeString
                    End If
                    ' Mid is 1-based: characters 4-5 of mm-dd-yyyy are the day and 1-2 the month,
                    ' so the day is sent before the month.
                    sendbuf(11) = Val(Mid(myDate, 4, 2))
                    sendbuf(12) = Val(Mid(myDate, 1, 2))
                    ' The four-digit year is split in two: characters 7-8 go to byte 13 and
                    ' characters 9-10 go to byte 14, each converted to a decimal number by Val.
                    sendbuf(13) = Val(Mid(myDate, 7, 2))
                    sendbuf(14) = Val(Mid(myDate, 9, 2))
                    ' Counting from Monday gives 0 for Monday and 6 for Sunday. This reads the
                    ' same clock as the date, UTC for device type 71.
                    sendbuf(15) = Weekday(If(DeviceTyp = 71, utcNow, Now), FirstDayOfWeek.Monday) - 1
                    ' From hh:mm:ss the hour is characters 1-2, the minutes 4-5 and the seconds
                    ' 7-8.
                    sendbuf(16) = Val(Mid(myTime, 1, 2))
                    sendbuf(17) = Val(Mid(myTime, 4, 2))
                    sendbuf(18) = Val(Mid(myTime, 7, 2))
                Case "E" ' Write IG ID      BI_CMD_WRITE_IG_ID
                    ' Header-only command: the payload length is 0 and the frame size is fixed by
                    ' BI_CMD_SET_DOORSTATE used as last-byte index, so the tail fills everything
                    ' from 11 up to the CRC with padding.
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "F" ' Write Key                BI_CMD_WRITE_KEY
                    ' Keys go out five per frame: block 1 carries keys 1-5 of device xdev, block 2
                    ' carries keys 6-10, and so on.
                    len = 5
                    ' cnt is the number of keys left for this block, capped at five; for example,
                    ' 12 stored keys and block 3 give 12 - 10 = 2.
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    ' The payload length is cnt times TYP_READER_UNIT; each key in the loop below
                    ' writes 19 bytes: type, 4-byte number, mode, two 5-byte validity fields and
                    ' three single bytes.
                    i = cnt * TYP_READER_UNIT
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    ' u walks the key indices of this block, and the Exit For stops at the last
                    ' stored key, so with 12 keys and block 3 only keys 11 and 12 are written.
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(k) = xKeyBuf(xdev, u).tTyp
                        k = k + 1
                        ' The key's 4-byte number uses the same Insert_DeviceSNr layout as the
                        ' serial number in the header.
                        Call Insert_DeviceSNr(xKeyBuf(xdev, u).tNum, k, sendbuf)
                        k = k + 4
                        sendbuf(k) = xKeyBuf(xdev, u).tMode
                        k = k + 1
                        ' PRO_Insert_Gueltig writes five bytes for the start of validity (True)
                        ' and then five for its end (False), hence the two steps of 5.
                        Call PRO_Insert_Gueltig(xKeyBuf(xdev, u).guVon, True, k, sendbuf)
                        k = k + 5
                        Call PRO_Insert_Gueltig(xKeyBuf(xdev, u).guBis, False, k, sendbuf)
                        k = k + 5
                        ' The three trailing bytes sByte1, sByte4 and zzone are the same three
                        ' that command "M" sends after its 2-byte index.
                        sendbuf(k) = xKeyBuf(xdev, u).sByte1
                        k = k + 1
                        sendbuf(k) = xKeyBuf(xdev, u).sByte4
                        k = k + 1
                        sendbuf(k) = xKeyBuf(xdev, u).zzone
                        k = k + 1
                    Next u
                Case "G" ' Write Index     BI_CMD_WRITE_INDEX
                    ' Index commands send 20 entries per block at five bytes each (type byte plus
                    ' 4-byte number); for example, 45 keys and block 3 give cnt 5 and a payload of
                    ' 25 bytes.
                    len = 20
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    i = cnt * 5
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    ' Same walk as the key loop: the entries of this block, stopping at the last
                    ' stored key.
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(k) = xKeyBuf(xdev, u).tTyp
                        k = k + 1
                        Call Insert_DeviceSNr(xKeyBuf(xdev, u).tNum, k, sendbuf)
                        k = k + 4
                    Next u
                Case "H" ' Delete all Keys in Device       BI_CMD_DEL_ALL_KEYS
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "I" ' Delete specific Key in Device       BI_CMD_DEL_KEY
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "J" ' Set PCR          BI_CMD_SET_PCR
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "K" ' Feiertage in ZK schreiben       BI_CMD_SET_FTAG
                    ' The holiday count is capped at TYP_BSL_PRO_20, and the cap is written back
                    ' into the shared xFTagCnt, so callers see the reduced count afterwards.
                    cnt = TYP_BSL_PRO_20
                    If xFTagCnt > cnt Then xFTagCnt = cnt
                    ' Four bytes per holiday: day, month, year and the constant 1 set in the loop.
                    len = xFTagCnt * 4
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    ' The loop bound is the cap, but the Exit For stops at xFTagCnt, so fewer
                    ' holidays give a shorter payload that matches len.
                    For u = 1 To cnt
                        If u > xFTagCnt Then Exit For
                        sendbuf(k) = xFTagBuf(u).xtag
                        k = k + 1
                        sendbuf(k) = xFTagBuf(u).monat
                        k = k + 1
                        sendbuf(k) = xFTagBuf(u).jahr
                        k = k + 1
                        sendbuf(k) = 1
                        k = k + 1
                    Next u
                Case "L" ' Zeitzone in ZK schreiben       BI_CMD_SET_ZZONE
                    ' Time-zone payload of 100 bytes: the zone number, then 7 weekday entries and
                    ' 4 holiday entries with three intervals each and three bytes per interval, so
                    ' 1 + 63 + 36 = 100.
                    len = 100
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' block is 1-based while xZzoneBuf is indexed from 0, so block 1 sends entry
                    ' 0.
                    sendbuf(11) = xZzoneBuf(block - 1).zznr ' 1, 2
                    blk = block - 1
                    j = 12
                    ' The outer loop runs over the seven weekday entries and the inner loop over
                    ' three intervals each; j advances three bytes per interval, from 12 up to 75.
                    For k = 1 To 7
                        For i = 1 To 3
                            vonZeitHH = xZzoneBuf(blk).xtag(k).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(blk).xtag(k).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(blk).xtag(k).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(blk).xtag(k).intv(i).bisZeitMM
                            ' An interval whose four fields are all 0 counts as unused and is sent
                            ' with 255 in every field, which packs to FF FF FF.
                            If vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0 Then
                                vonZeitHH = 255 : vonZeitMM = 255 : bisZeitHH = 255 : bisZeitMM = 255
                            End If
                            ' First byte: the start minute shifted into the upper six bits, with
                            ' bits 4-5 of the start hour in the low two bits.
                            sendbuf(j) = (vonZeitMM And &H3F) * 4 + (vonZeitHH And &H30) \ 16
                            j = j + 1
                            ' Second byte: the low nibble of the start hour on top and bits 1-4 of
                            ' the end hour below it.
                            sendbuf(j) = ((bisZeitHH And &H1E) \ 2) + (vonZeitHH And &HF) * 16
                            j = j + 1
                            ' Third byte: the end minute in seven bits with bit 0 of the end hour
                            ' on top; 08:30 to 17:45 packs to 120, 136 and 173.
                            sendbuf(j) = (bisZeitMM And &H7F) + (bisZeitHH And &H1) * 128
                            j = j + 1
                        Next i
                    Next k
                    ' The four holiday entries (ftag) follow the weekdays with the same packing,
                    ' continuing from byte 75 and ending at 110, the last of the 100 payload
                    ' bytes.
                    For k = 1 To 4
                        For i = 1 To 3
                            vonZeitHH = xZzoneBuf(blk).ftag(k).intv(i).vonZeitHH
                            vonZeitMM = xZzoneBuf(blk).ftag(k).intv(i).vonZeitMM
                            bisZeitHH = xZzoneBuf(blk).ftag(k).intv(i).bisZeitHH
                            bisZeitMM = xZzoneBuf(blk).ftag(k).intv(i).bisZeitMM
                            If vonZeitHH = 0 And vonZeitMM = 0 And bisZeitHH = 0 And bisZeitMM = 0 Then
                                vonZeitHH = 255 : vonZeitMM = 255 : bisZeitHH = 255 : bisZeitMM = 255
                            End If
                            sendbuf(j) = (vonZeitMM And &H3F) * 4 + (vonZeitHH And &H30) \ 16
                            j = j + 1
                            sendbuf(j) = ((bisZeitHH And &H1E) \ 2) + (vonZeitHH And &HF) * 16
                            j = j + 1
                            sendbuf(j) = (bisZeitMM And &H7F) + (bisZeitHH And &H1) * 128
                            j = j + 1
                        Next i
                    Next k
                ' Like "G", but each entry is a 2-byte index from Insert_IndexNr2 plus sByte1,
                ' sByte4 and zzone; that is still five bytes per key and 20 keys per block.
                Case "M" ' Write Index     BI_CMD_WRITE_INDEX with PIN
                    len = 20
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    i = cnt * 5
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        Call Insert_IndexNr2(xKeyBuf(xdev, u).tNum, k, sendbuf, False)
                        k = k + 2
                        sendbuf(k) = xKeyBuf(xdev, u).sByte1
                        k = k + 1
                        sendbuf(k) = xKeyBuf(xdev, u).sByte4
                        k = k + 1
                        sendbuf(k) = xKeyBuf(xdev, u).zzone
                        k = k + 1
                    Next u
                ' Bytes 2-6 come from the first five bytes of Eprom_dBuf instead of the device
                ' type and serial number; the payload is a constant 8 at 11 and AnlagenSNr in four
                ' bytes from 12, five bytes in all.
                Case "N" ' abgesetzte Impulslöschung oder IML löschen   BI_CMD_DEL_ABGS_IML
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    Call Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)      ' Set PIN-Nr into Buffer at Pos. 3,4    
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Call Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = 8
                    Call Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)
                Case "O" ' auslösen einer abgesetzten Impulsöffnung       BI_CMD_SET_ABGS_IMP
                    ' The payload length byte is fixed at 4, and the payload bytes are copied from
                    ' Eprom_dBuf; this command is also among those encrypted with AES.ProKey.
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 4
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "P" ' Write BMA Condition     BI_CMD_SET_MODE_VALUES
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)  ' Set PIN-Nr into Buffer at Pos.
                Case "Q" ' Write IG ID and SND    BI_CMD_WRITE_IG_ID_SND
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "R"
                    ' Builds the same frame as "N": header bytes 2-6 from Eprom_dBuf, and 8 plus
                    ' AnlagenSNr as the payload.
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    Call Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)      ' Set PIN-Nr into Buffer at Pos. 3,4    
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Call Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = 8
                    Call Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)
                Case "S"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' Read request for 28 bytes at address block * 28, sent low byte first; block
                    ' 10 gives 280, so byte 12 is 24 and byte 13 is 1.
                    j = block * 28
                    sendbuf(11) = 28 ' # of Bytes
                    sendbuf(12) = j Mod &H100   ' address at byte 12,13
                    sendbuf(13) = j \ &H100
                Case "T"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' Same layout as "S" with 5-byte records: block 2 gives address 10, so the low
                    ' byte is 10 and the high byte 0.
                    j = block * 5
                    sendbuf(11) = 5   ' Number of Bytes
                    sendbuf(12) = j Mod &H100   ' address at byte 12,13
                    sendbuf(13) = j \ &H100
                Case "U"
                    ' "U" and "V" build the same payload as "G": 20 entries per block, each a type
                    ' byte plus a 4-byte number.
                    len = 20
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    i = cnt * 5
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(k) = xKeyBuf(xdev, u).tTyp
                        k = k + 1
                        Call Insert_DeviceSNr(xKeyBuf(xdev, u).tNum, k, sendbuf)
                        k = k + 4
                    Next u
                Case "V" ' Write Index with no key generation offset
                    len = 20
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    i = cnt * 5
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(k) = xKeyBuf(xdev, u).tTyp
                        k = k + 1
                        Call Insert_DeviceSNr(xKeyBuf(xdev, u).tNum, k, sendbuf)
                        k = k + 4
                    Next u
                Case "W"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "X"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case "Y"
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' 20-byte records at address block * 20, with the low byte at 12 and the high
                    ' byte at 13.
                    j = block * 20
                    sendbuf(11) = 20   ' Number of Bytes
                    sendbuf(12) = j Mod &H100   ' address at byte 12,13
                    sendbuf(13) = j \ &H100
                Case "Z"
                    ' TYP_STG_ACM1 indices per block, two bytes each from Insert_IndexNr2, so the
                    ' payload is twice cnt.
                    len = TYP_STG_ACM1
                    cnt = xDevKeyCntBuf(xdev) - (block - 1) * len
                    If cnt > len Then cnt = len
                    i = cnt * 2
                    sendbuf(0) = 9 + MOD16(i + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = i
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    For u = (block - 1) * len + 1 To (block - 1) * len + len
                        If u > xDevKeyCntBuf(xdev) Then Exit For
                        Call Insert_IndexNr2(xKeyBuf(xdev, u).tNum, k, sendbuf, False)
                        k = k + 2
                    Next u
                ' Codes from here on are single characters built with Chr, so callers have to pass
                ' Chr of the code number as cmd.
                Case Chr(&HB2) ' 178  RET_BL_EPROM read Eprom
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HB5) ' 181  RET_SET_PRODKEY  set product key
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HB6) ' 182  RET_BL_EPROM write Eprom
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HB7) ' 183  RET_KEY_GEN generate key
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HB8) ' 184  RET_SET_EELOCK
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HC1) ' 193  gibt EEPROM Block Prok zurück     vorher: 181
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HC2) ' 194  IDG_READBLOCK
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HC3) ' 195  IDG_WRITEBLOCK
                    ' The payload is the low byte of block at 11 followed by the Eprom_dLen data
                    ' bytes from 12, hence 1 + Eprom_dLen.
                    len = 1 + Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = block And &HFFS
                    Call Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HC4) ' 196  IDG_READEEPROM
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' Two-byte request: the low byte of block, then the byte count Eprom_dLen.
                    sendbuf(11) = block And &HFFS
                    sendbuf(12) = Eprom_dLen
                Case Chr(&HC5) ' 197  IDG_INITEEPROM
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HC6) ' 198  IDG_CONFIGURE
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HC7) ' 199  IDG_TESTBOOTLOADER
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HC8) ' 200  IDG_GET_PRODDATA
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, 1, Eprom_dBuf, sendbuf)
                Case Chr(&HC9) ' 201 IDG_ERASEBLOCKS
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HCA) ' 202 IDG_INITIALIZE  initialize IDGBL  02.05.2018
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    ' Bytes 2-6 are all &HFF here instead of a device type and serial number.
                    sendbuf(2) = &HFFS  ' Initialize "PC100Nr" with "IDGBL"  02.05.18
                    sendbuf(3) = &HFFS
                    sendbuf(4) = &HFFS
                    sendbuf(5) = &HFFS
                    sendbuf(6) = &HFFS
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' The five payload bytes at 11-15 are all fixed constants, so this frame does
                    ' not depend on block or Eprom_dBuf.
                    sendbuf(11) = BI_CMD_WRITE_IDG_PRODDATA
                    sendbuf(12) = BI_CMD_INITIALIZE_IDG          ' command to initialize
                    sendbuf(13) = &H6E                           ' black
                    sendbuf(14) = &H67                           ' blue
                    sendbuf(15) = TYP_ACM3_PELSAZO
                Case Chr(&HCB) ' 203   Initialize ACM3
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' Mod &H100 keeps only the low byte of block, like the And &HFF used in the
                    ' other branches.
                    sendbuf(11) = block Mod &H100S
                Case Chr(&HCC) ' 204
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HCD) ' 205 IDG erase eeprom
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HCE) ' 206 IDG set product data
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HCF) '207
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HD0) '208 Feiertage lesen  bei KTM mit Passwort (ACR10)
                    ' Holidays for this command are capped at 30, and the cap is written back to
                    ' xFTagCnt; each holiday goes out as three bytes (day, month, year), without
                    ' the trailing 1 that command "K" adds.
                    cnt = 30
                    If xFTagCnt > cnt Then xFTagCnt = cnt
                    len = xFTagCnt * 3
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    k = 11
                    For u = 1 To cnt
                        If u > xFTagCnt Then Exit For
                        sendbuf(k) = xFTagBuf(u).xtag
                        k = k + 1
                        sendbuf(k) = xFTagBuf(u).monat
                        k = k + 1
                        sendbuf(k) = xFTagBuf(u).jahr
                        k = k + 1
                    Next u
                Case Chr(&HD1) '209 Feiertage löschen   bei KTM mit Passwort (ACR10)
                    ' Fixed 12-byte payload copied from the start of Eprom_dBuf.
                    len = 12
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, len, Eprom_dBuf, sendbuf)
                Case Chr(&HD2) '210
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0 ' Test
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HD3) '211  set Display text in ACCO10      bei KTM mit Passwort (ACCO10)
                    len = 1
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    ' The single payload byte is the low byte of block.
                    sendbuf(11) = block And &HFFS
                Case Chr(&HD4) ' 212  TEST_BAR_AUSWERTUNG_ACR10 
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HD5) ' 213  UHRZEIT_LESEN_ACR10
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HD6) ' 214  PIN_CODE_LESEN_ACCO10
                    sendbuf(0) = BI_CMD_SET_DOORSTATE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Call Insert_SequenceNr2(9, sendbuf)
                Case Chr(&HD7) ' 215 
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)     ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(&HDA) '218  ACCO10 set Pincode Sleep Mode
                    len = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(len + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Call Insert_DeviceSNr(DeviceSNr, 3, sendbuf)        ' PC100-Nr: 2-4
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = len
                    Call Insert_SequenceNr2(9, sendbuf)
                    Call Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Else
                    ' Any other code is reported through RaiseError with the code in the message.
                    RaiseError(100, "DALBEVIO.Build_PRO_Command() - Command: '" & cmd & "' not found")
            End Select
        End If
        ' Padding: every byte after the payload up to the one before the CRC is set to &H2D; with
        ' a payload of 4 and sendbuf(0) of 25, bytes 15 to 22 are padded.
        len = 11 + sendbuf(8)
        cnt = sendbuf(0) - 3
        For i = len To cnt
            sendbuf(i) = &H2D
        Next i
        ' ReDim takes an upper bound, so tempByteArray gets sendbuf(0) - 9 elements: exactly bytes
        ' 9 through sendbuf(0) - 1, that is data, padding and the two CRC bytes.
        len = sendbuf(0) - 10      ' 5 + 5 bytes + 1 byte Test (zero byte)+ CRC16 high + low byte
        ReDim tempByteArray(len)
        j = 0
        crc_l = 0                  ' set default crc value
        ' The CRC starts from 0 and runs over bytes 9 to sendbuf(0) - 3 (sequence number, payload
        ' and padding). The same pass copies each byte into tempByteArray, so j ends at the slot
        ' where the CRC goes.
        For i = 9 To (sendbuf(0) - 3)
            crc_l = M16C_crc16(sendbuf(i), crc_l)
            tempByteArray(j) = sendbuf(i)
            j = j + 1
        Next i
        ' The four hex digits of the CRC are split by position: the first two go to crc_low and
        ' the last two to crc_high, so if hex0 returns "1A2B", crc_high is &H2B and crc_low is
        ' &H1A.
        ResultHex = hex0(crc_l, 4)
        crc_low = valHexStrB(Mid(ResultHex, 1, 2))
        crc_high = valHexStrB(Mid(ResultHex, 3, 2))
        ' crc_high is written first, so both tempByteArray and sendbuf carry the lower-order CRC
        ' byte before the higher-order one; in the example, 2B and then 1A.
        tempByteArray(j) = crc_high
        j = j + 1
        tempByteArray(j) = crc_low
        sendbuf(sendbuf(0) - 2) = crc_high
        sendbuf(sendbuf(0) - 1) = crc_low
        ' The terminator &HD goes to the index held in byte 0, which is why every branch must make
        ' sendbuf(0) point at the frame end.
        sendbuf(sendbuf(0)) = &HD
        ' Encrypt the buffer
        Select Case cmd
            ' Only these five codes are encrypted with AES.ProKey(False); every other code takes
            ' the ProtectorAESKey path below.
            Case "N", "O", "R", Chr(&HCA), Chr(&HDA) 'BI_CMD_DEL_ABGS_IMP, BI_CMD_SET_ABGS_IMP, BI_CMD_DEL_ABGS_IML, IDG_INITIALIZE, ACCO10 set PIN sleep mode
                Call AES.Encrypt4(tempByteArray, AES.ProKey(False), 10)   ' AES256 encryption
            Case Else
                Dim xPort As Integer
                ' The last argument to Encrypt4 is 10 when IsTCP is set and 2 otherwise.
                xPort = 2
                If IsTCP Then xPort = 10
                ' j holds the index of the last CRC byte here, so j < 16 means the span has at
                ' most 16 bytes and goes to Encrypt4 in a single call.
                If (j < 16) Then   ' complete message shorter than 16 bytes
                    Call AES.Encrypt4(tempByteArray, ProtectorAESKey, xPort) ' AES128 Protector encryption 
                Else               ' complete message longer than 16 bytes
                    ' Longer spans go through in 16-byte pieces that are copied into tempArray and
                    ' back, which relies on Encrypt4 changing the array it receives. Because each
                    ' piece reads up to i + 15, the span length j + 1 has to be a multiple of 16;
                    ' for a 32-byte span j is 31 and i takes 0 and 16.
                    For i = 0 To j Step 16
                        Dim tempArray(15) As Byte
                        For k = 0 To 15
                            tempArray(k) = tempByteArray(i + k)
                        Next
                        Call AES.Encrypt4(tempArray, ProtectorAESKey, xPort)
                        For k = 0 To 15
                            tempByteArray(i + k) = tempArray(k)
                        Next
                    Next
                End If
        End Select
        ' Copy encrypted bytes back to sendbufX
        Array.Clear(sendbufX, 0, sendbufX.Length)
        ' Bytes 0-8 (last-byte index, device address, code and payload length) go out unencrypted,
        ' so the receiver can read the frame size before decrypting.
        For i = 0 To 8
            sendbufX(i) = sendbuf(i)
        Next i
        tempPos = 0
        ' The encrypted bytes fill positions 9 through sendbuf(0) - 1 of sendbufX, the same
        ' positions they were taken from in sendbuf.
        For i = 9 To (sendbuf(0) - 1)
            sendbufX(i) = tempByteArray(tempPos)
            tempPos = tempPos + 1
        Next i
        ' sendbufX(0) was just copied from sendbuf(0), so both index the same last byte, and the
        ' terminator is carried over unencrypted.
        sendbufX(sendbufX(0)) = sendbuf(sendbuf(0))
    End Sub
#End Region
#End Region

End Class
