' Builds and parses the hex payloads exchanged with the connected devices, keeps short card lists
' in config variables, programs master cards, day plans, holiday entries and time zone data, and
' provides hex and date conversion helpers. Callers fill the module-level key buffers first.
' DeviceCount must come before KeyCount, then KeyDevice, Set_DevKeyCntBuf, Set_KeyBuf and
' Set_KeyBuf_EXT. TranslateToMifareCmd then reads these buffers, stages the payload length and hex
' data in domcom5e, and returns the command string that the caller sends. Fill_ZZoneMinuten15
' loads the time zone bitmaps into ZZoneMinuten15 and the zone list into ZZoneArray, which
' Mifare_ProgDayPlans, Check_ZZoneInZZone and the "L" command read. The private counter ct carries
' the holiday entry count from the "K" command to the "P8" command and is reset by "H".
Option Strict Off
Option Explicit On

Imports System.Globalization

Module MIFARE1
    'Mifare I und Hitag2 Transponder

    Public SM_PrivateKey As String
    Public DEVICE_PublicKey As String = ""
    Public DEVICE_CPU_ID As String = ""

    ''' <summary>
    ''' Single-bit masks for bits 0 to 7, lowest bit first.
    ''' </summary>
    Const BIT_0 As Byte = 1
    Const BIT_1 As Byte = 2
    Const BIT_2 As Byte = 4
    Const BIT_3 As Byte = 8
    Const BIT_4 As Byte = 16
    Const BIT_5 As Byte = 32
    Const BIT_6 As Byte = 64
    Const BIT_7 As Byte = 128

    ''' <summary>
    ''' Number of holiday slots the last "K" command considered, capped at 22. "P8" adds it to its
    ''' entry numbers so its entries come after those slots, and "H" sets it back to 0.
    ''' </summary>
    Private ct As Integer

    ''' <summary>
    ''' Adds a card to the VC_C5 list, which is made of fixed 20-character records: a 2-character
    ''' type, an 8-character serial, a 9-character label and "-". For example "F2" + "12345678" +
    ''' "000000001" gives "F212345678000000001-". The ByRef flags are only ever set to True here, so
    ''' the caller must clear them first. CardFound means an identical record already exists, and
    ''' CardWritten means the new list was stored.
    ''' </summary>
    Public Sub Set_ELSRFOnlineCard_Database(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal KartenBez As String, ByRef CardFound As Boolean, ByRef CardWritten As Boolean)

        ' Any label that is not exactly 9 characters becomes nine zeros, so the record width stays
        ' fixed and the scan below stays aligned.
        If KartenBez.Length <> 9 Then
            KartenBez = StringS("0", 9)
        End If

        Dim tCDX As String = tTyp2 + tSNr8 + KartenBez + "-" 'Key-CardInfoDX
        ' If tTyp2 or tSNr8 has the wrong width, nothing is stored, because every later step
        ' slices the list at 20-character boundaries.
        If tCDX.Length <> 20 Then Return

        Dim vcDX As String
        Dim nWert As Boolean
        vcDX = Read_VarConfig("VC_C5", nWert)
        ' nWert True reports a config read failure; the method leaves both flags unchanged and
        ' stores nothing.
        If nWert Then Return

        If vcDX = "" Then
            ' The first record becomes the whole list; it goes through AddHK exactly as the
            ' appended list does below.
            vcDX = AddHK(tCDX)
            If Write_VarConfig("VC_C5", vcDX, True) = True Then CardWritten = True
        Else
            Dim BufLen As Integer
            Dim n As Integer
            Dim zLen As Integer

            ' Counts whole records only, so characters past the last full 20-character block are
            ' never compared. For example, a 45-character value is scanned at positions 1 and 21
            ' only.
            BufLen = vcDX.Length \ 20

            zLen = BufLen * 20
            n = 1
            Do While n <= zLen
                ' Type, serial and label must all match; the same serial with a different label
                ' counts as a new card.
                If Mid(vcDX, n, 20) = tCDX Then
                    CardFound = True
                    Exit Sub
                End If
                n = n + 20
            Loop

            ' The list holds at most 12 records. A thirteenth card shows the limit message with
            ' the number 12 and is not stored.
            If BufLen >= 12 Then
                MsgBox1(using1I(LG(1828), 12) + " " + LG(1829), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If

            ' The new record is appended after the existing ones, and the whole list is written
            ' back in one call.
            vcDX = vcDX + tCDX
            If Write_VarConfig("VC_C5", AddHK(vcDX), True) = True Then
                CardWritten = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same scheme as Set_ELSRFOnlineCard_Database but on VC_C6 with 30-character records: a
    ''' 2-character type, a 14-character serial and a 14-character label, with no separator. The
    ''' limit here is 8 records.
    ''' </summary>
    Public Sub Set_MifareRFOnlineCard_Database(ByVal tTyp2 As String, ByVal tSNr14 As String, ByVal KartenBez As String, ByRef CardFound As Boolean, ByRef CardWritten As Boolean)

        If KartenBez.Length <> 14 Then
            KartenBez = StringS("0", 14)
        End If

        Dim tCDX As String = tTyp2 + tSNr14 + KartenBez
        ' tTyp2 and tSNr14 must together be 16 characters; any other width stores nothing.
        If tCDX.Length <> 30 Then Return

        Dim vcDX As String
        Dim nWert As Boolean
        vcDX = Read_VarConfig("VC_C6", nWert)
        If nWert Then Return

        If vcDX = "" Then
            vcDX = AddHK(tCDX)
            If Write_VarConfig("VC_C6", vcDX, True) = True Then CardWritten = True
        Else
            Dim BufLen As Integer
            Dim n As Integer
            Dim zLen As Integer

            ' Whole 30-character records only. For example, a 95-character value is scanned at
            ' positions 1, 31 and 61.
            BufLen = vcDX.Length \ 30

            zLen = BufLen * 30
            n = 1
            Do While n <= zLen
                If Mid(vcDX, n, 30) = tCDX Then
                    CardFound = True
                    Exit Sub
                End If
                n = n + 30
            Loop

            ' A ninth card is rejected with the limit message showing 8, and nothing is written.
            If BufLen >= 8 Then
                MsgBox1(using1I(LG(1828), 8) + " " + LG(1829), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If

            vcDX = vcDX + tCDX
            If Write_VarConfig("VC_C6", AddHK(vcDX), True) = True Then
                CardWritten = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Makes sure master slot 1 of a device holds the expected master card. It derives the expected
    ''' 14-character card data from a config list (and, for the first device family, from a linked
    ''' Stamm record), reads the slot with "]6*", and writes it with "\6*" only when the answer
    ''' differs. It returns True on a match, when no expected data exists, or when the write is
    ''' accepted. It returns False on a config or database error or a failed send.
    ''' </summary>
    Public Function SetDevice_SpecialCard_01(ByVal IPAddr As String, ByVal IPPort As String, ByVal DeviceTyp As String, ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByVal dDesc As String, ByVal DeviceNr As Integer) As Boolean

        Dim rslt As Boolean
        Dim tCmd As String
        Dim cData As String
        Dim tData As String
        Dim vcDX As String
        Dim bitField As String = ""
        Dim nWert As Boolean
        Dim bTwDevice As Boolean

        Dim cTagType As String
        Dim cCardNr As String
        Dim n As String

        ' The device family decides the tag type byte and the trailing byte of the write payload;
        ' IsElsTWDevice is asked with desktop readers included.
        bTwDevice = IsElsTWDevice(DeviceTyp2, True)

        If bTwDevice Then
            cTagType = "01"
            n = "80"
        Else
            cTagType = "47"
            n = "A0"
        End If

        ' Six zeros pad an 8-character serial to the 14 characters the device answer is compared
        ' against.
        cCardNr = StringS("0", 6)

        If bTwDevice Then
            vcDX = Read_VarConfig("VC_C1", nWert)
            If nWert Then Exit Function
            'Key-CardInfoDX: Serial(8)+Cardnr(9)+Crlf(2)
            If vcDX = "" Then
                tData = ""
            ElseIf vcDX.Length Mod 20 <> 0 Then
                tData = ""
            Else
                ' Takes the 8 serial characters after the 2-character type of the first record.
                ' For example, "F212345678…" gives "12345678" + "000000" = "12345678000000".
                tData = Mid(vcDX, 3, 8) + cCardNr

                Dim xField As String = "DX_I5"
                Dim xWhere As String = "where DeviceNr=" & DeviceNr

                ' If this device's DX_I5 names a Stamm record, that record's transponder replaces
                ' the config value, but only when its type is "F2" and the combined result has at
                ' least 10 characters.
                Dim prgCardNrDX As String = Get_Field("quadalin.Devices", xField, xWhere, nWert, False)
                If nWert Then Exit Function
                If prgCardNrDX <> "" Then
                    xField = "TransponderTyp"
                    Dim xField2 As String = "TransponderSNr"
                    Dim xField3 As String = "KartenNr"
                    xWhere = "where StammNr=" & prgCardNrDX
                    ' The code reads the combined result as a 2-character type followed by the
                    ' serial, so characters 3 to 10 are the 8-character serial.
                    vcDX = Get_Fields("quadalin.Stamms", xField, xField2, xField3, xWhere, nWert)

                    If nWert Then Exit Function
                    If vcDX <> "" Then
                        If (vcDX.Length >= 10) Then
                            If Mid(vcDX, 1, 2) = "F2" Then
                                tData = Mid(vcDX, 3, 8) + cCardNr
                            End If
                        End If
                    End If
                End If

            End If
        Else
            vcDX = Read_VarConfig("VC_C2", nWert)
            If nWert Then Exit Function
            'Key-CardInfoDX: MasterSerial(14)+Cardnr(14)+Crlf(2) 
            If vcDX = "" Then
                tData = ""
            ElseIf vcDX.Length Mod 30 <> 0 Then
                tData = ""
            Else
                ' For other devices the 14 characters after the type of the first VC_C2 record are
                ' used directly, with no padding.
                tData = Mid(vcDX, 3, 14)
            End If
        End If

        ' "]6*" reads a master slot. The one-byte payload "01" selects slot 1, and Set_DataAddr
        ' receives the payload length in bytes, which matches the hex string length divided by 2.
        tCmd = "]6*"

        cData = "01"
        domcom5e.Set_DataHexBuf(cData)
        domcom5e.Set_DataAddr(1, -1)

        'schaut, ob Masterkarte programmiert ist

        If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, dDesc, tCmd, -2, 2, False, bitField) Then

            ' A valid answer is 22 characters, and characters 7 to 20 hold the 14-character card
            ' data now stored in the slot. A different answer length falls through to the write
            ' branch.
            If bitField.Length = 22 AndAlso tData <> "" AndAlso Mid(bitField, 7, 14) = tData Then
                rslt = True
            ElseIf tData = "" Then
                rslt = True
            Else

                tCmd = "\6*"

                ' Write payload: "01", slot "01", tag type, 14 card characters and the family
                ' byte. That is 2+2+2+14+2 = 22 hex characters, which is the 11 bytes passed
                ' below.
                cData = "0101" + cTagType + tData + n
                domcom5e.Set_DataHexBuf(cData)

                domcom5e.Set_DataAddr(1 + 10, -1)
                If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, dDesc, tCmd, -2, 2, False, bitField) Then
                    rslt = True
                End If

            End If

        End If

        Return rslt

    End Function

    ''' <summary>
    ''' Same read, compare and write cycle as SetDevice_SpecialCard_01, but for slot 8. The expected
    ''' card comes from the VC_C5 or VC_C6 list entry picked by the location number stored in DX_S5
    ''' for device.DeviceNr.
    ''' </summary>
    Public Function SetDevice_SpecialCard_08(ByVal IPAddr As String, ByVal IPPort As String, ByVal DeviceTyp As String, ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByVal dDesc As String) As Boolean

        Dim rslt As Boolean
        Dim tCmd As String
        Dim cData As String
        Dim tData As String
        Dim vcDX As String
        Dim bitField As String = ""
        Dim nWert As Boolean
        Dim bTwDevice As Boolean

        Dim cTagType As String
        Dim cCardNr As String
        Dim n As String

        bTwDevice = IsElsTWDevice(DeviceTyp2, True)

        If bTwDevice Then
            cTagType = "01"
            n = "80"
        Else
            cTagType = "47"
            n = "A0"
        End If

        cCardNr = StringS("0", 6)

        If bTwDevice Then

            vcDX = Read_VarConfig("VC_C5", nWert)
            If nWert Then Exit Function
            'Key-CardInfoDX: Serial(8)+Cardnr(9)
            If vcDX = "" Then
                tData = ""
            ElseIf vcDX.Length Mod 20 <> 0 Then
                tData = ""
            Else
                ' cLen is the number of whole 20-character records, and the location number must
                ' fall within 1 to cLen.
                Dim cLen As Integer = vcDX.Length \ 20
                Dim xField As String = "DX_S5"
                Dim xWhere As String = WhereDeviceNr(device.DeviceNr)
                Dim sLocNr As String = Get_Field("quadalin.Devices", xField, xWhere, nWert, False)
                If nWert Then Exit Function
                ' An empty DX_S5 defaults to location 1, which is the first list record.
                If sLocNr = "" Then sLocNr = "1"
                Dim LocNr As Integer = valI(sLocNr, True)

                If LocNr >= 1 AndAlso LocNr <= cLen Then

                    ' Location n starts at character (n-1)*20+1. For example, location 2 takes
                    ' characters 21 to 40.
                    Dim s As String = Mid(vcDX, (LocNr - 1) * 20 + 1, 20)

                    tData = Mid(s, 3, 8) + cCardNr
                Else
                    ' A location outside the list leaves no expected data, so the method later
                    ' returns True without writing.
                    tData = ""
                End If
            End If

        Else
            vcDX = Read_VarConfig("VC_C6", nWert)
            If nWert Then Exit Function
            'Key-CardInfoDX: MasterSerial(14)+Cardnr(14)+Crlf(2) 
            If vcDX = "" Then
                tData = ""
            ElseIf vcDX.Length Mod 30 <> 0 Then
                tData = ""
            Else
                ' cLen is the number of whole 30-character records, and the same location rules
                ' apply as above.
                Dim cLen As Integer = vcDX.Length \ 30
                Dim xField As String = "DX_S5"
                Dim xWhere As String = WhereDeviceNr(device.DeviceNr)
                Dim sLocNr As String = Get_Field("quadalin.Devices", xField, xWhere, nWert, False)
                If nWert Then Exit Function
                If sLocNr = "" Then sLocNr = "1"
                Dim LocNr As Integer = valI(sLocNr, True)

                If LocNr >= 1 AndAlso LocNr <= cLen Then

                    ' Location n starts at character (n-1)*30+1. For example, location 3 takes
                    ' characters 61 to 90.
                    Dim s As String = Mid(vcDX, (LocNr - 1) * 30 + 1, 30) 'CARD_SNr14,e,SNr14x,Crlf

                    ' The 14 characters after the 2-character type are the master serial compared
                    ' with the slot contents.
                    tData = Mid(s, 3, 14)
                Else
                    tData = ""
                End If
            End If
        End If

        tCmd = "]6*"

        ' The one-byte payload "08" selects slot 8 for the read.
        cData = "08"
        domcom5e.Set_DataHexBuf(cData)
        domcom5e.Set_DataAddr(1, -1)

        'schaut, ob Masterkarte von der Location programmiert ist

        If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, dDesc, tCmd, -2, 2, False, bitField) Then

            ' The same 22-character answer check as for slot 1, with characters 7 to 20 holding
            ' the stored card.
            If bitField.Length = 22 AndAlso tData <> "" AndAlso Mid(bitField, 7, 14) = tData Then
                rslt = True
            ElseIf tData = "" Then
                rslt = True
            Else

                tCmd = "\6*"

                ' "0108" selects slot 8. Together with the tag type, 14 card characters and the
                ' family byte, this gives the 11 bytes passed below.
                cData = "0108" + cTagType + tData + n 'Key-MType,TagType(1),(31)
                domcom5e.Set_DataHexBuf(cData)

                domcom5e.Set_DataAddr(1 + 10, -1) 'Key-MasterNr=1
                If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, dDesc, tCmd, -2, 2, False, bitField) Then
                    rslt = True
                End If

            End If

        End If

        Return rslt

    End Function

    ''' <summary>
    ''' Serial used in the page and block payloads of TranslateToMifareCmd. Reading returns 16 zeros
    ''' until a value is set, and setting accepts only exactly 16 characters; anything else raises
    ''' error 5 and keeps the old value.
    ''' </summary>
    Public Property Hitag_Typ2_SerialNo14() As String
        Get
            If HT_Typ2_SNr14 = "" Then
                Hitag_Typ2_SerialNo14 = StringS("0", 16)
            Else
                Hitag_Typ2_SerialNo14 = HT_Typ2_SNr14
            End If
        End Get

        Set(ByVal value As String)
            If value.Length = 16 Then
                HT_Typ2_SNr14 = value
            Else
                Err.Raise(5, , "Hitag Type2 SerialNo14 expected.!")
            End If
        End Set

    End Property

    ''' <summary>
    ''' Turns an internal command code (cmd2) into a device command string and stages its payload in
    ''' domcom5e. Depending on the code, the payload data comes from the dalvobex EEPROM or FTag
    ''' buffers, from xKeyBuf, or from ZZoneArray. The method returns "" for unknown codes and for
    ''' rejected input. IgnoreCmd is set to True where there is nothing to send, and timeout2 is set
    ''' only by "H" and "X4*". BlockNr means a block, zone index, page or on/off flag depending on
    ''' the code.
    ''' </summary>
    Public Function TranslateToMifareCmd(ByVal DeviceTyp2 As String, ByVal cmd2 As String, ByVal BlockNr As Integer, ByRef IgnoreCmd As Boolean, ByRef timeout2 As Integer) As String
        Dim cmd As String
        Dim cu8 As Byte
        Dim cu4 As Integer
        Dim cBuf() As Byte
        Dim sData8 As String
        Dim iStart As Integer

        Dim dLen As Integer
        Dim ptr As Integer
        Dim tNrL As Long
        Dim tMode As Byte
        Dim dw As Double
        Dim dw2 As Double
        Dim i As Integer
        Dim SerialNo14 As String
        Dim mByte1 As Integer
        Dim zzone As Integer
        Dim MaxKeys2 As Integer
        Dim FtagCount As Integer

        ' Resets the payload length to 0, so commands that stage no data send an empty payload.
        domcom5e.Set_DataAddr(0, -1)

        Select Case cmd2

            Case "Q" '     SendAllTagAbteilungen
                cmd = "U*"
                TranslateToMifareCmd = cmd
                Exit Function

            Case "D" '     SetSecTime for Simu3 Device
                ' "D" stages the current UTC time as seconds since 1970 in 4 bytes, least
                ' significant byte first.
                Dim tdata As String = hex0LoHi(Set_DateTimeS_1970(DateTime.UtcNow), 8)
                domcom5e.Set_DataAddr(4, -1)
                domcom5e.Set_DataHexBuf(tdata)
                TranslateToMifareCmd = "C4*" 'C4 = SetSecTime
                Exit Function

            Case "V6" '     UID from transp.
                ' cBuf gets cu8+1 elements. The hex conversion therefore yields cu8+1 bytes, and
                ' dropping the first two hex characters leaves the cu8 bytes that are staged.
                Call dalvobex.Get_EpromAddr(cu8, iStart)
                ReDim cBuf(cu8)
                dalvobex.Get_EpromHexBuf(cu8, cBuf)
                ' The UID payload is accepted only when exactly 32 bytes are staged; any other
                ' size returns "" without changing the output flags.
                If cu8 <> 32 Then
                    TranslateToMifareCmd = ""
                    Exit Function
                End If
                sData8 = ByteArrayToHexAscii(cBuf, False)
                Dim cData As String = Mid(sData8, 3)

                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cData)

                TranslateToMifareCmd = "GA*" '    Get20Bytes
                Exit Function

            Case "L" '     Program Masterkey for FloorZone
                ' BlockNr indexes ZZoneArray, which yields the zone number. The first value is
                ' zone*8-6, the same number Mifare_ProgDayPlans gives that zone's first day plan.
                iStart = ZZoneArray(BlockNr)
                cu4 = iStart * 8 - 6

                cmd = "01"
                cmd = cmd & hex0(iStart + 1, 2)         'ZoneNr & SectNr1
                ' Eight consecutive plan numbers are followed by two zero bytes. For example, zone
                ' 2 gives "01" "03" 0A 0B 0C 0D 0E 0F 10 11 00 00, which is 12 bytes.
                For i = 1 To 10
                    If i > 8 Then
                        cmd = cmd & hex0(0, 2)
                    Else
                        cmd = cmd & hex0(cu4, 2)
                    End If
                    cu4 = cu4 + 1
                Next
                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "K4*"
                Exit Function

            Case "K" '     GetTagsPlans
                Dim ftDay, ftMonth, ftCentury, ftYear As Byte
                Dim ftVon, ftBis As DateTime
                ' "K" sends at most 22 one-day holiday entries. Each entry runs from 00:00 to
                ' 23:55 of its day.
                cu4 = 22 'begin with 23
                MaxKeys2 = DOMCOM1.dalvobex.FtagCount
                If MaxKeys2 > cu4 Then
                    MaxKeys2 = cu4
                End If
                If MaxKeys2 < 1 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If
                ' ct stores how many buffer slots were considered, not how many entries passed the
                ' filter; "P8" numbers its entries from this value.
                ct = MaxKeys2
                ptr = 0
                cmd = ""

                For i = 1 To cu4
                    If i > MaxKeys2 Then Exit For
                    Call DOMCOM1.dalvobex.Get_FTagBuf(i, ftDay, ftMonth, ftCentury, ftYear)
                    ftVon = DateSerial(ftCentury * 100 + ftYear, ftMonth, ftDay)
                    ftBis = DateAdd(DateInterval.Day, 1, ftVon)
                    ftBis = DateAdd(DateInterval.Minute, -5, ftBis)
                    Dim tVon As String = hex0LoHi(Set_DateTimeM5_1970(ftVon), 6)
                    Dim tBis As String = hex0LoHi(Set_DateTimeM5_1970(ftBis), 6)

                    ' df1, df2 and df3 are minute differences: start against now, end against now,
                    ' and end against start.
                    Dim df1 As Long = DateDiff(DateInterval.Minute, DateTime.Now, ftVon)
                    Dim df2 As Long = DateDiff(DateInterval.Minute, DateTime.Now, ftBis)
                    Dim df3 As Long = DateDiff(DateInterval.Minute, ftVon, ftBis)

                    ' An entry is kept if it started less than 24 hours ago, has not yet ended,
                    ' and has a positive length. For example, at 10:00 today's holiday has df1 =
                    ' -600 and df2 > 0, so it is kept, while yesterday's holiday already ended and
                    ' is dropped.
                    If df1 > -60 * 24 AndAlso df2 > 0 AndAlso df3 > 0 Then
                        ' Each entry is 8 bytes: index, start and end as 5-minute counts since
                        ' 1970 in 3 bytes each (least significant byte first), and day plan 01.
                        cmd = cmd & hex0(ptr, 2) 'Ft-Number(2)
                        cmd = cmd & tVon '6
                        cmd = cmd & tBis '6
                        cmd = cmd & "01" 'Tagesplannr
                        ptr = ptr + 1
                    End If
                Next
                ' If no holiday passed the filter, the command is skipped rather than sent with a
                ' count of 0.
                If ptr = 0 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If
                sData8 = hex0(ptr, 2)
                ' The payload is the count byte plus 8 bytes per entry. With at most 22 entries
                ' this is 1+176 = 177, which fits the byte.
                cu8 = CByte(1 + 8 * ptr And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(sData8 + cmd)

                TranslateToMifareCmd = "U4*"
                Exit Function

            ' "P8" reads the FTag buffer in pairs: slot i is the first day and slot i+1 the last
            ' day of a range. Up to 30 slots (15 ranges) are read, and each range ends at 23:55 of
            ' its last day.
            Case "P8" '     Get30 TagesPlanNrs           'Hotel
                Dim ftDay, ftMonth, ftCentury, ftYear As Byte
                Dim ftVon, ftBis As DateTime
                MaxKeys2 = 30
                FtagCount = DOMCOM1.dalvobex.FtagCount
                If FtagCount > MaxKeys2 Then
                    FtagCount = MaxKeys2
                End If
                If FtagCount < 1 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If
                ptr = 0
                cmd = ""

                For i = 1 To MaxKeys2 Step 2 'Ft-Von
                    If i > FtagCount Then Exit For
                    Call DOMCOM1.dalvobex.Get_FTagBuf(i, ftDay, ftMonth, ftCentury, ftYear)
                    ftVon = DateSerial(ftCentury * 100 + ftYear, ftMonth, ftDay)
                    Call DOMCOM1.dalvobex.Get_FTagBuf(i + 1, ftDay, ftMonth, ftCentury, ftYear)
                    ftBis = DateSerial(ftCentury * 100 + ftYear, ftMonth, ftDay)
                    ftBis = DateAdd(DateInterval.Day, 1, ftBis)
                    ftBis = DateAdd(DateInterval.Minute, -5, ftBis)
                    Dim tVon As String = hex0LoHi(Set_DateTimeM5_1970(ftVon), 6)
                    Dim tBis As String = hex0LoHi(Set_DateTimeM5_1970(ftBis), 6)

                    Dim df1 As Long = DateDiff(DateInterval.Minute, DateTime.Now, ftVon)
                    Dim df2 As Long = DateDiff(DateInterval.Minute, DateTime.Now, ftBis)
                    Dim df3 As Long = DateDiff(DateInterval.Minute, ftVon, ftBis)

                    ' Same filter as "K": the range started less than 24 hours ago, has not ended,
                    ' and has positive length.
                    If df1 > -60 * 24 AndAlso df2 > 0 AndAlso df3 > 0 Then
                        ' Entries are numbered from ct onward. For example, after a "K" that
                        ' considered 5 slots, the first range here is numbered 05.
                        cmd = cmd & hex0(ct + ptr, 2) 'Ft-Number(2)
                        cmd = cmd & tVon '6
                        cmd = cmd & tBis '6
                        cmd = cmd & "01" 'Tagesplannr
                        ptr = ptr + 1
                    End If
                Next
                If ptr = 0 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If
                sData8 = hex0(ptr, 2)
                cu8 = CByte(1 + 8 * ptr And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(sData8 + cmd)

                TranslateToMifareCmd = "U4*"
                Exit Function

            Case "H" '     DisableKey
                ' Clears the holiday offset and gives the device 2200 as timeout.
                ct = 0
                timeout2 = 2200
                TranslateToMifareCmd = "H4*"
                Exit Function

            ' "F" stages one block of up to 10 keys for the device selected by KeyDevice. BlockNr
            ' 1 covers keys 1 to 10, BlockNr 2 covers keys 11 to 20, and so on, stopping at that
            ' device's key count.
            Case "F" '     GetKeys, GetDays, GetTagesplans (1-22 Keys)
                'BlockNr = 1, 2, 3 ...

                Dim ZCount As Integer
                Dim mByte2 As Integer
                Dim mByte3 As Integer

                'begin with key.no - 1    
                MaxKeys2 = 10
                ZCount = xDevKeyCntBuf(xdevIdx) - (BlockNr - 1) * MaxKeys2
                If ZCount > MaxKeys2 Then ZCount = MaxKeys2

                ptr = 0
                cmd = ""

                ' If BlockNr asks for a block past the last key, the loop stops at once and an
                ' empty block with count 0 is staged.
                For i = (BlockNr - 1) * MaxKeys2 + 1 To (BlockNr - 1) * MaxKeys2 + MaxKeys2
                    If i > xDevKeyCntBuf(xdevIdx) Then Exit For

                    tNrL = xKeyBuf(xdevIdx, i).tNumL
                    mByte3 = xKeyBuf(xdevIdx, i).tTyp

                    ' Each key record is 18 bytes: type, 7-byte number, mode, start (3), end (3),
                    ' zone, switch byte and reserve byte.
                    cmd = cmd & hex0(mByte3, 2)                                'KeyType
                    cmd = cmd & hex0L(tNrL, 14)                                'KeyNr

                    tMode = xKeyBuf(xdevIdx, i).tMode   'wenn =default, =128
                    ' mByte2 becomes 1 only for device types 2E and 2F when
                    ' PRO_TRSMODE_INTELLIGENT is on. Once set, it stays 1 for the remaining keys
                    ' of this call.
                    If PRO_TRSMODE_INTELLIGENT Then
                        Select Case DeviceTyp2
                            Case "2E", "2F"
                                mByte2 = 1
                        End Select
                    End If

                    Select Case DeviceTyp2
                        ' For these device types the mode depends on the transponder type. For
                        ' type 0C, a stored 0 becomes 128 and a stored 1 becomes 160, or 224 for
                        ' 2E and 2F in intelligent mode, combined with mByte2. For type 00, 0
                        ' becomes 132 and 1 becomes 160. Anything else becomes 128. For example,
                        ' 2E in intelligent mode with stored 1 gives 224 Or 1 = 225, sent as "E1".
                        Case "26", "2E", "2F", "48", "28", "29"

                            Dim trsType As String
                            trsType = hex0(mByte3, 2)
                            Select Case trsType
                                Case "0C" 'Mifare-TrsType
                                    Select Case tMode
                                        Case 0 : tMode = 128
                                        Case 1
                                            If PRO_TRSMODE_INTELLIGENT Then
                                                Select Case DeviceTyp2
                                                    Case "2E", "2F" : tMode = 224 Or mByte2
                                                    Case Else : tMode = 160 Or mByte2
                                                End Select
                                            Else
                                                tMode = 160 Or mByte2
                                            End If
                                        Case Else : tMode = 128
                                    End Select
                                Case "00" 'Hitag2 Transponder.
                                    Select Case tMode
                                        Case 0 : tMode = 132
                                        Case 1 : tMode = 160
                                        Case Else : tMode = 128
                                    End Select
                                Case Else : tMode = 128
                            End Select

                        Case Else
                            ' Other devices keep a stored mode of 160 or 192; every other value
                            ' becomes 128.
                            Select Case tMode
                                Case 160, 192
                                Case Else
                                    tMode = 128
                            End Select
                    End Select

                    cmd = cmd & hex0(tMode, 2)                                 'Key-RfMode

                    Dim vonbisFlag0 As Boolean = False
                    dw = xKeyBuf(xdevIdx, i).guVon
                    dw2 = xKeyBuf(xdevIdx, i).guBis
                    ' guVon and guBis are DDMMYYhhmm numbers. This pair is the open-ended range
                    ' that Build_GUxx_NOW returns for "000001" and "FFFFFF", so it is sent as
                    ' those same markers instead of real 5-minute counts.
                    If dw = 101000000.0 AndAlso dw2 = 3112992350.0 Then
                        'TT.MM.JJ 00:00 - 31.12.2099 23:50, Startzeit 0
                        cmd = cmd + "010000"  '6
                        cmd = cmd + "FFFFFF"  '6
                        vonbisFlag0 = True      'Prog. Switch Contact
                    Else
                        ' Any other range is converted from local time to UTC 5-minute counts by
                        ' DateTimeToHex6_UTC.
                        cmd = cmd + DateTimeToHex6_UTC(dw)  '6
                        cmd = cmd + DateTimeToHex6_UTC(dw2) '6
                    End If

                    mByte1 = xKeyBuf(xdevIdx, i).sByte1
                    ' The top switch byte maps as follows: 64 gives 207 and 128 gives 143, and
                    ' both also set vonbisFlag0. Any other value gives 95 for zone 32 and 31
                    ' otherwise.
                    Select Case mByte1
                        Case 64          ' Prog-Soll
                            mByte1 = 207
                            vonbisFlag0 = True 'Prog. Switch Contact                     
                        Case 128         ' Prog-Toggle
                            mByte1 = 143
                            vonbisFlag0 = True 'Prog. Switch Contact
                        Case Else        ' Prog-Kontakt
                            If xKeyBuf(xdevIdx, i).zzone = 32 Then mByte1 = 95 Else mByte1 = 31
                    End Select

                    zzone = xKeyBuf(xdevIdx, i).zzone
                    ' The stored zone is sent as zone+1, except that 0 stays 0. Zone 32 becomes
                    ' 255 only when a switch value of 143 or 207 was set above, and becomes 1
                    ' otherwise. For example, zone 5 is sent as 06.
                    Select Case zzone
                        Case 0 : zzone = 0
                        Case 32
                            If vonbisFlag0 AndAlso (mByte1 = 143 OrElse mByte1 = 207) Then 'Prog. Switch Contact
                                zzone = 255 'Mifare-Clienten, Hitag2, Soll-Toggle
                            Else
                                zzone = 1
                            End If
                        Case Else : zzone = zzone + 1
                    End Select

                    cmd = cmd + hex0(zzone, 2) '1
                    cmd = cmd + hex0(mByte1, 2)                                'Switchcontant
                    mByte1 = xKeyBuf(xdevIdx, i).sByte2
                    cmd = cmd + hex0(mByte1, 2)                                'Reserve
                    ptr = ptr + 1

                Next i

                ' The header is the key count followed by "0080", which is 3 bytes, plus 18 bytes
                ' per key. A full block of 10 keys gives 183 bytes.
                sData8 = hex0(ptr, 2) + "0080"
                cu8 = CByte(3 + 18 * ptr And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(sData8 + cmd)
                TranslateToMifareCmd = "E4*"
                Exit Function

             '######################### new 5.4 ########

            Case "V°"   'New E4-Command, MaxBlock=0x20, not zonenDynamic
                ' "V°" uses the same 18-byte record layout as "F" but fixed values: mode 162, the
                ' open-ended range markers, zone FF, and zero switch and reserve bytes. Only type
                ' and number come from xKeyBuf.
                Dim mByte2 As Integer, TttttEnable As Byte = 162 'Vonbis_Flag
                Dim mByte3 As Integer, mByte5 As Integer
                MaxKeys2 = 10
                ptr = 0
                cmd = ""
                For i = (BlockNr - 1) * MaxKeys2 + 1 To (BlockNr - 1) * MaxKeys2 + MaxKeys2
                    If i > xDevKeyCntBuf(xdevIdx) Then Exit For
                    mByte3 = xKeyBuf(xdevIdx, i).tTyp
                    cmd = cmd & hex0(mByte3, 2)
                    cmd = cmd & hex0L(xKeyBuf(xdevIdx, i).tNumL, 14)
                    cmd = cmd & hex0(TttttEnable, 2)
                    cmd = cmd & "010000FFFFFF"
                    mByte2 = &HFF
                    cmd = cmd & hex0(mByte2, 2)
                    mByte5 = 0
                    cmd = cmd & hex0(mByte5, 2)
                    cmd = cmd & hex0(mByte5, 2)
                    ptr = ptr + 1
                Next i

                sData8 = hex0(ptr, 2) + "0080"
                cu8 = CByte(3 + 18 * ptr And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(sData8 + cmd)
                TranslateToMifareCmd = "E4*"
                Exit Function

             '######################### new 5.4 ########

            Case "X4*" 'New AutoProg for MF-Stamms
                ' Passed through unchanged with an empty payload and a timeout of 2000.
                timeout2 = 2000
                TranslateToMifareCmd = "X4*"
                Exit Function

            Case "T" 'Ferientage ProgEnable/Disable
                ' BlockNr 0 stages the disable form of the 3-byte payload; any other value stages
                ' the enable form.
                If BlockNr = 0 Then  'Disabled=0, Enabled=1
                    cmd = "0A0080" 'Command=A0
                Else
                    cmd = "0A0180" 'Command=A0
                End If
                domcom5e.Set_DataAddr(3, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "F4*"
                Exit Function

            Case "H8°"  'Telenot
                ' Nothing is sent for this code; the caller is told to skip it.
                IgnoreCmd = True
                TranslateToMifareCmd = ""
                Exit Function

            Case "U8°" 'Telenot Version
                Dim SerialNo12 As String
                ' Needs exactly 12 staged EEPROM bytes, and the first hex byte is dropped as in
                ' "V6".
                Call DOMCOM1.dalvobex.Get_EpromAddr(cu8, iStart)
                ReDim cBuf(cu8)
                DOMCOM1.dalvobex.Get_EpromHexBuf(cu8, cBuf)

                If cu8 <> 12 Then
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                sData8 = ByteArrayToHexAscii(cBuf, False)

                SerialNo14 = Mid(sData8, 3)
                ' Characters 7 to 12 hold the revision. "FFFFFF" is sent as "0000"; any other
                ' value is converted by valI and written as 2 bytes, least significant first.
                Dim cRev As String = Mid(SerialNo14, 7, 6)
                Dim crev2 As String
                If cRev = "FFFFFF" Then
                    crev2 = "0000"
                Else
                    crev2 = hex0LoHi(valI(cRev, False), 4)
                End If
                ' Swaps the two bytes at characters 13 to 16. For example, "ABCD" becomes "CDAB".
                SerialNo12 = Mid(SerialNo14, 15, 2) + Mid(SerialNo14, 13, 2)

                ' The 25-byte payload is three fixed bytes, three zero bytes, four copies of the
                ' swapped serial, four copies of the revision, and a fixed 3-byte tail.
                sData8 = "00"
                sData8 = sData8 + "00"
                sData8 = sData8 + "56"
                sData8 = sData8 + "000000"
                sData8 = sData8 + SerialNo12 + SerialNo12 + SerialNo12 + SerialNo12
                sData8 = sData8 + crev2 + crev2 + crev2 + crev2
                sData8 = sData8 + "000002"

                domcom5e.Set_DataAddr(25, -1)
                domcom5e.Set_DataHexBuf(sData8)
                TranslateToMifareCmd = "D6*"
                Exit Function

            Case "Q8°" 'ELS Version
                Dim AnzKeysV5, AnzKeysK4, AnzKeysH4, AnzKeysE4 As String
                Call dalvobex.Get_EpromAddr(cu8, iStart) 'max 32
                ReDim cBuf(cu8)
                Call dalvobex.Get_EpromHexBuf(cu8, cBuf)

                ' Needs exactly 12 staged EEPROM bytes, which hold the four counts read below.
                If cu8 <> 12 Then  '3x4bytes
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                sData8 = ByteArrayToHexAscii(cBuf, False)
                Dim cnt12 As String = Mid(sData8, 3)

                AnzKeysV5 = Mid(cnt12, 3, 2)
                AnzKeysK4 = Mid(cnt12, 5, 2)
                AnzKeysH4 = Mid(cnt12, 7, 2)
                AnzKeysE4 = Mid(cnt12, 13, 2)

                Dim AnzKeysX As Integer
                Dim AnzKeysV2 As Integer
                ' Each count maps as follows: "00" gives 0, 0x20 gives 1, and any other value n
                ' gives n+1. For example, 05 gives 6.
                Select Case AnzKeysV5
                    Case "00" : AnzKeysV2 = 0
                    Case Else
                        AnzKeysX = valHexStrI(AnzKeysV5)
                        If AnzKeysX = &H20 Then AnzKeysV2 = 1 Else AnzKeysV2 = AnzKeysX + 1
                End Select
                Dim AnzKeysH2 As Integer
                Select Case AnzKeysH4
                    Case "00" : AnzKeysH2 = 0
                    Case Else
                        AnzKeysX = valHexStrI(AnzKeysH4)
                        If AnzKeysX = &H20 Then AnzKeysH2 = 1 Else AnzKeysH2 = AnzKeysX + 1
                End Select
                AnzKeysX = valHexStrI(AnzKeysE4)

                Dim AnzKeysK2, AnzKeysM2, AnzKeysT2, AnzKeysN2, AnzKeysF2 As Integer
                ' The K4 byte decides which category receives the E4 count. Codes 03 and 04 both
                ' fill T2, and 02 and 07 both fill M2. Any other code leaves all five at 0.
                Select Case AnzKeysK4
                    '17.10.2002, Aufgeteilt   K4 = 0 dyn, >=1 stat
                    Case "01"
                        If AnzKeysX = &H20 Then AnzKeysK2 = 1 Else AnzKeysK2 = AnzKeysX + 1
                    Case "02"
                        If AnzKeysX = &H20 Then AnzKeysM2 = 1 Else AnzKeysM2 = AnzKeysX + 1
                    Case "03"
                        If AnzKeysX = &H20 Then AnzKeysT2 = 1 Else AnzKeysT2 = AnzKeysX + 1
                    Case "04"
                        If AnzKeysX = &H20 Then AnzKeysT2 = 1 Else AnzKeysT2 = AnzKeysX + 1
                    Case "05"
                        If AnzKeysX = &H20 Then AnzKeysN2 = 1 Else AnzKeysN2 = AnzKeysX + 1
                    Case "06"
                        If AnzKeysX = &H20 Then AnzKeysF2 = 1 Else AnzKeysF2 = AnzKeysX + 1
                    Case "07"
                        If AnzKeysX = &H20 Then AnzKeysM2 = 1 Else AnzKeysM2 = AnzKeysX + 1
                    Case Else 'Ignore
                End Select

                ' The 12-byte answer is ordered V, F, 00, K, M, N, T, 01, followed by the H count
                ' four times.
                sData8 = hex0(AnzKeysV2, 2)
                sData8 = sData8 + hex0(AnzKeysF2, 2)
                sData8 = sData8 + "00"
                sData8 = sData8 + hex0(AnzKeysK2, 2)
                sData8 = sData8 + hex0(AnzKeysM2, 2)
                sData8 = sData8 + hex0(AnzKeysN2, 2)
                sData8 = sData8 + hex0(AnzKeysT2, 2)
                sData8 = sData8 + "01"
                sData8 = sData8 + hex0(AnzKeysH2, 2)
                sData8 = sData8 + hex0(AnzKeysH2, 2)
                sData8 = sData8 + hex0(AnzKeysH2, 2)
                sData8 = sData8 + hex0(AnzKeysH2, 2)

                domcom5e.Set_DataAddr(12, -1)
                domcom5e.Set_DataHexBuf(sData8)
                TranslateToMifareCmd = "A6*"
                Exit Function

            Case "R8°" 'Delete Key RF-User.User
                domcom5e.Set_DataAddr(0, -1)
                TranslateToMifareCmd = "P6*"
                Exit Function

            Case "M" 'Init Block
                sData8 = hex0(0, 2)
                domcom5e.Set_DataAddr(1, -1)
                domcom5e.Set_DataHexBuf(sData8)
                TranslateToMifareCmd = "G6*"
                Exit Function

            Case "S" 'Write Block
                ' BlockNr 1 and 2 send the same 3-byte "H*" payload, differing only in the last
                ' byte. Every other block sends a 19-byte "IA*" payload of a marker byte and
                ' zeros.
                Select Case BlockNr
                    Case 1
                        sData8 = "100101"
                        domcom5e.Set_DataAddr(3, -1)
                        domcom5e.Set_DataHexBuf(sData8)
                        TranslateToMifareCmd = "H*"
                    Case 2
                        sData8 = "100100"
                        domcom5e.Set_DataAddr(3, -1)
                        domcom5e.Set_DataHexBuf(sData8)
                        TranslateToMifareCmd = "H*"
                    Case Else
                        sData8 = "02" & "0000" & StringS("0", 32)
                        domcom5e.Set_DataAddr(3 + 16, -1)
                        domcom5e.Set_DataHexBuf(sData8)
                        TranslateToMifareCmd = "IA*"
                End Select

                Exit Function

            Case "Y" 'Write Page Hitag 0-63 / Hitag-2
                ' BlockNr is split into a group (BlockNr \ 4) and a page within it (BlockNr Mod
                ' 4). For example, 13 gives group 03 and page 01.
                Dim ArmLock As Integer = BlockNr \ 4
                Dim page As Integer = BlockNr Mod 4
                cmd = hex0(ArmLock, 2) + "000000" + hex0(page, 2) + "01"
                ' Tail shared by the page and block writes: the 16-character serial, "0000", 6
                ' zero bytes and 16 zero bytes. With the 6-byte header this gives 38 bytes.
                cmd = cmd & Hitag_Typ2_SerialNo14() & "0000" & StringS("0", 12) & StringS("0", 32)

                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "PA"
                Exit Function

            Case "L8" 'Write Page Hitag 64-511 / Hitag-2
                ' Here BlockNr is sent whole as the first byte, followed by the fixed header
                ' "0000000004".
                cmd = hex0(BlockNr, 2) + "0000000004"
                cmd = cmd & Hitag_Typ2_SerialNo14() & "0000" & StringS("0", 12) & StringS("0", 32)

                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "PA"

                Exit Function

            Case "Z8"
                Call dalvobex.Get_EpromAddr(cu8, iStart)
                ReDim cBuf(cu8)
                Call dalvobex.Get_EpromHexBuf(cu8, cBuf)
                sData8 = ByteArrayToHexAscii(cBuf, False)
                cmd = hex0(BlockNr, 2) + "0000000004"
                cmd = cmd & Hitag_Typ2_SerialNo14() & "0000" & StringS("0", 12) & StringS("0", 32)
                ' Appends the staged EEPROM bytes, minus the first hex byte as elsewhere. The
                ' length byte keeps only the low 8 bits of the total byte count.
                cmd = cmd + Mid(sData8, 3) 'unlimited!

                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "LA"
                Exit Function

            Case "Z" 'Write Ext-Block Hitag 0-63 / Hitag-2
                Call dalvobex.Get_EpromAddr(cu8, iStart)
                ReDim cBuf(cu8)
                Call dalvobex.Get_EpromHexBuf(cu8, cBuf)
                sData8 = ByteArrayToHexAscii(cBuf, False)
                Dim ArmLock As Integer = BlockNr \ 4
                Dim page As Integer = BlockNr Mod 4
                ' Same group and page split as "Y", followed by the staged EEPROM data.
                cmd = hex0(ArmLock, 2) + "000000" + hex0(page, 2) + "01"
                cmd = cmd & Hitag_Typ2_SerialNo14() & "0000" & StringS("0", 12) & StringS("0", 32)
                cmd = cmd + Mid(sData8, 3) '16Bytes*16=256

                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "LA"
                Exit Function

            Case "1³" ' key for Hitag-2
                Call dalvobex.Get_EpromAddr(cu8, iStart)
                ReDim cBuf(cu8)
                Call dalvobex.Get_EpromHexBuf(cu8, cBuf)
                sData8 = ByteArrayToHexAscii(cBuf, False)
                ' The page count is the number of staged bytes divided by 4. For example, 16 bytes
                ' give page count 04.
                Dim page As Integer = cu8 \ 4
                cmd = hex0(BlockNr, 2) + "00000000" + hex0(page, 2) '16 bit
                cmd = cmd & Hitag_Typ2_SerialNo14() & "0000" & StringS("0", 12) & StringS("0", 32)
                cmd = cmd + Mid(sData8, 3) '16Bytes*4=64

                cu8 = CByte(cmd.Length \ 2 And 255)
                domcom5e.Set_DataAddr(cu8, -1)
                domcom5e.Set_DataHexBuf(cmd)
                TranslateToMifareCmd = "LA"
                Exit Function

            Case "X" 'AntiCollision
                domcom5e.Set_DataAddr(1, -1)
                domcom5e.Set_DataHexBuf("00")
                TranslateToMifareCmd = "T6*"
                Exit Function

            Case "3³"
                'Temperature Value
                Dim tData As String

                Call dalvobex.Get_EpromAddr(cu8, iStart)

                ' A staged size of 0 requests a reading. A size of 3 stages a profile. Any other
                ' size matches nothing and the method returns "".
                If cu8 = 0 Then
                    'GetTemperature
                    domcom5e.Set_DataAddr(1, -1)
                    domcom5e.Set_DataHexBuf("00")
                    TranslateToMifareCmd = "DA*"
                    Exit Function
                ElseIf cu8 = 3 Then
                    ReDim cBuf(cu8)
                    Call dalvobex.Get_EpromHexBuf(cu8, cBuf)
                    'SendTemperatueProf
                    If cBuf(1) = 1 Then '1 Period, 2 Min, 3 Max
                        ' cBuf(1) = 1 selects mode 02 with cBuf(2) hours converted into 5-minute
                        ' steps. For example, 2 hours gives 120\5 = 24, and hex0LoHi(24, 6) =
                        ' "180000", so the entry is "02180000".
                        dLen = cBuf(2) * 60 \ 5
                        cmd = ("02") & hex0LoHi(dLen, 6)
                        tData = "00"
                        For i = 1 To 8
                            tData = tData & cmd
                        Next
                        tData = tData & StringS("0", 134)
                    Else
                        ' Other modes use hours and minutes together. For example, 1 h 30 gives
                        ' 90\5 = 18, so the entry is "03120000".
                        dLen = (cBuf(2) * 60 + cBuf(3)) \ 5
                        cmd = ("03") & hex0LoHi(dLen, 6)
                        tData = "00"
                        For i = 1 To 8
                            tData = tData & cmd
                        Next
                        ' The layout is "00", the 4-byte entry eight times, and 67 zero bytes:
                        ' 1+32+67 = 100 bytes.
                        tData = tData & StringS("0", 134)
                    End If
                    domcom5e.Set_DataAddr(100, -1)
                    domcom5e.Set_DataHexBuf(tData)
                    TranslateToMifareCmd = "CA*"
                    Exit Function
                End If

        End Select

        ' Reached only by codes that match no case and by "3³" with an unexpected staged size.
        TranslateToMifareCmd = ""

    End Function


    ''' <summary>
    ''' Hands the raw event buffer to MF_EVENTS1.EreignisTextMF. The event text comes back through
    ''' EreignisInfoELS and the log number through LogNrELS, and the category becomes the return
    ''' value.
    ''' </summary>
    Public Function TranslateFromMifareEvent(ByVal buffer() As Byte, ByRef LogNrELS As Integer, ByVal DeviceTyp2 As String, ByRef EreignisInfoELS As String, ByVal erDatum As String) As Integer
        Dim Event_Kategorie As Integer

        'LogNr (Hitag) = 0
        EreignisInfoELS = MF_EVENTS1.EreignisTextMF(buffer, DeviceTyp2, Event_Kategorie, LogNrELS, erDatum)
        TranslateFromMifareEvent = Event_Kategorie

    End Function

    ''' <summary>
    ''' True only while Shift is held without Ctrl or Alt; otherwise the function ends without
    ''' Return and yields False.
    ''' </summary>
    Public Function ShiftPressed() As Boolean

        With My.Computer.Keyboard
            If .ShiftKeyDown AndAlso Not .CtrlKeyDown AndAlso Not .AltKeyDown Then Return True
        End With

    End Function

    ''' <summary>
    ''' True only for Ctrl+Shift without Alt; any other combination yields the default False.
    ''' </summary>
    Public Function CtrlShiftPressed() As Boolean

        With My.Computer.Keyboard
            If .CtrlKeyDown AndAlso .ShiftKeyDown AndAlso Not .AltKeyDown Then Return True
        End With

    End Function

    ''' <summary>
    ''' Converts a stored DDMMYYhhmm number into the 3-byte form the device expects. The number goes
    ''' through DATE_CHK.ShortDateTimeDblToDb to a date string and is read as local time. It is then
    ''' shifted to UTC, and the whole minutes since 1970 are divided by 5 and written least
    ''' significant byte first. For example, 10 minutes after the epoch in UTC gives 2, which is
    ''' "020000".
    ''' </summary>
    Private Function DateTimeToHex6_UTC(ByVal GUxxx As Double) As String 'xDateTime GUxxx
        Dim sGUxxx As String = DATE_CHK.ShortDateTimeDblToDb(GUxxx)
        ' Strings are turned into DateTime by implicit conversion, which Option Strict Off
        ' permits.
        Dim dt_1970 As DateTime = "1970-01-01 00:00:00"
        Dim dt As DateTime = sGUxxx
        Dim dt_UTC As DateTime = dt.ToUniversalTime
        Dim df As Long = DateDiff(DateInterval.Minute, dt_1970, dt_UTC, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
        Dim anz5min As Long = df \ 5
        Return hex0LLoHi(anz5min, 6)
    End Function

    ''' <summary>
    ''' Counts how many of xdevice(1 to TaggedDevices) pass IsMifareDevice with desktop readers
    ''' included. DeviceTyp2 is used, falling back to DeviceTyp when DeviceTyp2 is blank.
    ''' </summary>
    Public Function MifareDevicesInTaggedDevices(ByVal TaggedDevices As Integer) As Integer
        'ohne PPass85, Tegimat84

        Dim cRet As Integer
        Dim DevTyp As String

        For mdidx As Integer = 1 To TaggedDevices
            DevTyp = xdevice(mdidx).DeviceTyp2.Value
            If Trim(DevTyp) = "" Then DevTyp = xdevice(mdidx).DeviceTyp.Value
            If IsMifareDevice(DevTyp, True) = True Then cRet += 1
        Next

        MifareDevicesInTaggedDevices = cRet

    End Function

    ''' <summary>
    ''' Type code 24 counts only when IncludeDesktopReader is True; the other listed codes always
    ''' count.
    ''' </summary>
    Public Function IsElsTWDevice(ByVal DeviceTyp As String, Optional IncludeDesktopReader As Boolean = True) As Boolean

        Select Case DeviceTyp
            Case "2D", "2E", "2F", "48", "28", "29", "26"
                Return True
            Case "24" 'DeskReader
                If IncludeDesktopReader Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Same pattern for the second device family, where only code 63 depends on
    ''' IncludeDesktopReader.
    ''' </summary>
    Public Function IsENiQDevice(ByVal DeviceTyp As String, Optional IncludeDesktopReader As Boolean = True) As Boolean

        Select Case DeviceTyp
            Case "50", "53", "58", "5C", "62", "6D", "71"
                Return True
            Case "63"
                If IncludeDesktopReader Then Return True
        End Select
        Return False

    End Function

    ''' <summary>
    ''' True if either family check accepts the type, with the same desktop reader flag passed to
    ''' both.
    ''' </summary>
    Public Function IsMifareDevice(ByVal DeviceTyp As String, Optional IncludeDesktopReader As Boolean = True) As Boolean

        If IsElsTWDevice(DeviceTyp, IncludeDesktopReader) Then
            Return True
        ElseIf IsENiQDevice(DeviceTyp, IncludeDesktopReader) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Accepts transponder type codes 09 and 47 only; 47 is also the tag type byte
    ''' SetDevice_SpecialCard_01 and _08 send for non-TW devices.
    ''' </summary>
    Public Function IsMifareTransponder(ByVal TransponderTyp As String) As Boolean
        'DB-TransponderTyp,ELS5-TrsTyp

        Select Case TransponderTyp
            Case "09", "47"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Sends one "P4*" per zone listed in ZZoneArray, so Fill_ZZoneMinuten15 must have run first.
    ''' Each payload is command 08 followed by eight day plans, and each plan is its number plus 12
    ''' quarter-hour bitmap bytes. The result is True when every send succeeds or the device type is
    ''' not handled here. It is False on a failed description lookup or at the first failed send,
    ''' and later zones are then skipped.
    ''' </summary>
    Public Function Mifare_ProgDayPlans(ByVal dIdx As Integer) As Boolean

        Dim IP_Adresse As String
        Dim IP_Port As String
        Dim DeviceTyp2 As String
        Dim DeviceDesc As String
        Dim DeviceSNr As String
        Dim nWert As Boolean

        Dim dCmd As String
        Dim dData As String
        Dim x As Integer
        Dim y As Integer
        Dim cbt As Integer
        Dim ln As Integer
        Dim cu8 As Integer
        Dim LocNr As Integer

        IP_Adresse = xdevice(dIdx).IP_Adresse
        IP_Port = xdevice(dIdx).IP_Port
        DeviceSNr = xdevice(dIdx).DeviceSNr.Value
        DeviceTyp2 = xdevice(dIdx).DeviceTyp2.Value
        ' A blank DeviceTyp2 falls back to DeviceTyp, as in MifareDevicesInTaggedDevices.
        If Trim(DeviceTyp2) = "" Then DeviceTyp2 = xdevice(dIdx).DeviceTyp.Value
        DeviceDesc = Get_DeviceTypDesc(DeviceTyp2, nWert)
        If nWert Then Return False
        If Not IsMifareDevice(DeviceTyp2, True) Then Return True

        For LocNr = 1 To ZZoneArray(0)
            cbt = ZZoneArray(LocNr)
            ' Plan numbers start at zone*8-6, because cu8 is incremented before use. For example,
            ' zone 3 gets plans 18 to 25, matching the numbers the "L" command assigns.
            cu8 = cbt * 8 - 7 ' 1. Key =1, 2. Key=9, 3. Key=17, ...
            dCmd = "08" 'Command
            dData = ""

            ' Rows 1 to 7 are the weekdays and row 8 is the holiday row that Fill_ZZoneMinuten15
            ' builds from ZeitenString2.
            For y = 1 To 8                                              'acht Tagesplananfragen Mo-So
                cu8 = cu8 + 1
                dData = dData & hex0(cu8, 2)                             'Tagesplan-Nummer
                For x = 1 To 12
                    ln = ZZoneMinuten15(cbt, y, x)
                    dData = dData & hex0(ln, 2)                          '96 Minuten, 15-Minuten-Zyklus
                Next x
            Next y

            Dim rxData As String = ""
            ' 1 command byte + 8 × (1+12) bytes = 105 bytes, which fits the length byte.
            Dim dLen As Integer = Len(dCmd + dData) \ 2
            domcom5e.Set_DataAddr(CByte(dLen And 255), -1)
            domcom5e.Set_DataHexBuf(dCmd + dData)

            If Not Send_DomCom(IP_Adresse, IP_Port, DeviceTyp2, DeviceSNr, DeviceDesc, "P4*", -2, 2, False, rxData) Then
                DisplayDebug("Command: P4 (SetTagPlan) failed.!", True)
                Exit Function
            End If

        Next LocNr

        Return True

    End Function

    ''' <summary>
    ''' Sends "X4*" with an empty payload; the result is simply whether Send_DomCom succeeded, and a
    ''' failure also writes a debug line.
    ''' </summary>
    Public Function Mifare_DeleteFeiertage(ByVal xIP As String, ByVal xPort As String, ByVal DeviceTyp As String, ByVal DevicesNr As String, ByVal DeviceDesc As String) As Boolean
        Dim cmd As String
        Dim bitField As String = ""

        cmd = "X4*"
        domcom5e.Set_DataAddr(0, -1)
        Dim rtn As Boolean
        rtn = Send_DomCom(xIP, xPort, DeviceTyp, DevicesNr, DeviceDesc, cmd, -1, 2, False, bitField)
        If rtn = False Then
            DisplayDebug("Command: X4 (DelFerienAll) failed.!", True)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sends the 32-byte time zone block from Get_UTC_TimezoneInfo with "GA*". If DX_T2 is still
    ''' empty, it then stamps the current time there. Devices of other types and a block that cannot
    ''' be built both return True without sending. A failed send returns False, and a database
    ''' failure sets DbError as well as returning False.
    ''' </summary>
    Public Function Mifare_ProgTimezoneInfo(ByVal xdev As CONSTS.DeviceType, ByRef DbError As Boolean) As Boolean

        If Not IsMifareDevice(xdev.DeviceTyp.Value, True) Then Return True
        Dim bitField As String = ""
        Dim dateError As Boolean
        Dim zoneInfoDaten As String = Get_UTC_TimezoneInfo(dateError)
        If dateError Then Return True

        domcom5e.Set_DataAddr(32, -1)
        domcom5e.Set_DataHexBuf(zoneInfoDaten)
        ' The block is exactly 64 hex characters, which is the 32 bytes declared just above.
        If Not Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "GA*", -2, 2, False, bitField) Then
            DisplayDebug(using1S("Command: GA (SetRtcConfig) failed.! (#)", bitField), True)
            Exit Function
        End If

        'update UserInfo-Settings without error msgs
        'in DX_T2 init TimezoneProfilDaten and first update
        'in T2_ELS settings after power-fail-reset or csv-import

        Dim DX_T2 As String = Get_DeviceFieldX(xdev.DeviceNr, "DX_T2", DbError)
        If DbError Then Return False
        ' DX_T2 is only filled once; an existing value is left unchanged.
        If DX_T2 = "" Then

            Dim xFieldValue As String = DateToDateTimeDB(DateTime.Now)
            If Not UpdateX_DeviceFeldX(xdev.DeviceNr, "DX_T2", xFieldValue, True) Then
                DbError = True
                Exit Function
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Decodes 6 hex digits, most significant first, as 5-minute steps since 1970 UTC into a local
    ''' DDMMYYhhmm number. "000001", "FFFFFF" and a zero count each map to a fixed local date
    ''' instead. For example, "00000C" is 12 × 5 = 60 minutes after the epoch, converted to local
    ''' time. A day below 10 loses its leading zero in the Double, which is why 101000000 elsewhere
    ''' means day 01.
    ''' </summary>
    Public Function Build_GUxx_NOW(ByVal GUxxxHiLo As String) As Double
        Dim dt As DateTime
        Dim dt_1970 As DateTime
        Dim dt_UTC As DateTime
        Dim dt_Local As DateTime
        Dim anzMin As Integer

        If GUxxxHiLo = "000001" Then
            dt = New DateTime(2000, 1, 1, 0, 0, 0)
            dt_UTC = dt.ToUniversalTime
        ElseIf GUxxxHiLo = "FFFFFF" Then
            dt = New DateTime(2099, 12, 31, 23, 50, 0)
            dt_UTC = dt.ToUniversalTime
        Else
            anzMin = valHexStrI(GUxxxHiLo)
            anzMin = anzMin * 5
            If anzMin = 0 Then
                dt = New DateTime(2003, 1, 1, 0, 0, 0)
                dt_UTC = dt.ToUniversalTime
            Else
                dt_1970 = "1970-01-01 00:00:00"
                dt_UTC = dt_1970.AddMinutes(anzMin)
            End If
        End If

        dt_Local = dt_UTC.ToLocalTime
        Dim tag As Integer = dt_Local.Day
        Dim mon As Integer = dt_Local.Month
        ' Only the last two year digits are kept, counted from 2000.
        Dim jahr As Integer = dt_Local.Year - 2000
        Dim stun As Integer = dt_Local.Hour
        Dim min As Integer = dt_Local.Minute

        Return CDbl(str0(tag, 2) + str0(mon, 2) + str0(jahr, 2) + str0(stun, 2) + str0(min, 2))
    End Function

    ''' <summary>
    ''' Concatenates two GUIDs with their hyphens removed, giving 64 uppercase hex characters.
    ''' </summary>
    Public Function Create_Random64() As String
        Dim randomKey As String
        Dim guid1 As String
        Dim guid2 As String

        guid1 = Replace(Create_GUID(), "-", "")
        guid2 = Replace(Create_GUID(), "-", "")
        randomKey = guid1 + guid2

        Return randomKey
    End Function

#Region "Encryption-Functions"

    ''' <summary>
    ''' Encrypts the two 32-character halves separately with AES128.Encrypt4_32 and aes.ELS2Key,
    ''' then joins the results. The second half is everything from character 33 on, whatever its
    ''' length.
    ''' </summary>
    Public Function Encrypt64(ByVal s64 As String) As String

        Dim aes As New AES128

        Dim s32a As String = Mid(s64, 1, 32)
        Dim s32b As String = Mid(s64, 33)

        Dim encrypt_s32a As String = aes.Encrypt4_32(s32a, aes.ELS2Key)
        Dim encrypt_s32b As String = aes.Encrypt4_32(s32b, aes.ELS2Key)
        aes = Nothing
        Return encrypt_s32a + encrypt_s32b

    End Function

    ''' <summary>
    ''' Mirror of Encrypt64: each half is decrypted separately with the same key and the results are
    ''' joined in the same order.
    ''' </summary>
    Public Function Decrypt64(ByVal s64 As String) As String

        Dim aes As New AES128

        Dim s32a As String = Mid(s64, 1, 32)
        Dim s32b As String = Mid(s64, 33)

        Dim decrypt_s32a As String = aes.Decrypt4_32(s32a, aes.ELS2Key)
        Dim decrypt_s32b As String = aes.Decrypt4_32(s32b, aes.ELS2Key)
        aes = Nothing
        Return decrypt_s32a + decrypt_s32b

    End Function

#End Region

#Region "GUID"

    ''' <summary>
    ''' A new GUID in its 36-character hyphenated form, upper-cased.
    ''' </summary>
    Public Function Create_GUID() As String

        Return Guid.NewGuid().ToString().ToUpper()

    End Function

#End Region

#Region "Get_TimezoneInfoData"


    ''' <summary>
    ''' Reads the UDP port for this program from the ini file and repairs it when needed. A missing
    ''' or non-numeric value, a value outside 1025 to 65499, or a value in 9601 to 9616 or 47121 to
    ''' 47136 is replaced by 47120, which is written back and returned. For example, 47125 becomes
    ''' 47120 and 5000 is returned as is.
    ''' </summary>
    Public Function Get_UDP_ELSPort() As Integer
        'Get-Set UDP_ELSPort

        Dim UDP_ELSPort As String
        Dim iPort As Integer

        UDP_ELSPort = SearchIniString(ELS5_Inifile, "UDP_Settings", "UDP_ELSPort", "")
        If UDP_ELSPort.Length = 0 OrElse Not IsNumeric(UDP_ELSPort) Then
            iPort = 47120
            WriteIniString(ELS5_Inifile, "UDP_Settings", "UDP_ELSPort", CStr(iPort))
            Return iPort
        End If

        Dim i As Integer = CInt(UDP_ELSPort)

        Select Case i
            Case 1025 To 65499
                ' AndAlso binds tighter than OrElse, so this tests the two ranges separately.
                If i >= 9601 AndAlso i <= 9616 OrElse
               i >= 47121 AndAlso i <= 47136 Then 'ELS5 UDP-Device
                    iPort = 47120
                    WriteIniString(ELS5_Inifile, "UDP_Settings", "UDP_ELSPort", CStr(iPort))
                    Return iPort
                End If
                Return i
            Case Else
                iPort = 47120
                WriteIniString(ELS5_Inifile, "UDP_Settings", "UDP_ELSPort", CStr(iPort))
                Return iPort
        End Select

    End Function

    ''' <summary>
    ''' Same repair scheme for the device-side port, defaulting to 47138. Its excluded range also
    ''' covers 47120, so the device port cannot equal the default program port. An empty Inifile
    ''' argument means ELS5_Inifile.
    ''' </summary>
    Public Function Get_UDP_DevicePort(Optional ByVal Inifile As String = "") As Integer
        'Get-Set UDP_DevicePort
        If Inifile = "" Then Inifile = ELS5_Inifile
        Dim UDP_DevicePort As String
        Dim iPort As Integer

        UDP_DevicePort = SearchIniString(Inifile, "UDP_Settings", "UDP_DevicePort", "")
        If UDP_DevicePort.Length = 0 OrElse Not IsNumeric(UDP_DevicePort) Then
            iPort = 47138
            WriteIniString(Inifile, "UDP_Settings", "UDP_DevicePort", CStr(iPort))
            Return iPort
        End If

        Dim i As Integer = CInt(UDP_DevicePort)

        Select Case i
            Case 1025 To 65499
                If i >= 9601 AndAlso i <= 9616 OrElse
               i >= 47120 AndAlso i <= 47136 Then 'Device ETH-RTC, UDP_ELSPort
                    iPort = 47138
                    WriteIniString(Inifile, "UDP_Settings", "UDP_DevicePort", CStr(iPort))
                    Return iPort
                End If
                Return i
            Case Else
                iPort = 47138
                WriteIniString(Inifile, "UDP_Settings", "UDP_DevicePort", CStr(iPort))
                Return iPort
        End Select

    End Function

    ''' <summary>
    ''' Builds a 64-hex-character block. It holds the standard UTC offset and the daylight delta in
    ''' seconds, then the daylight start and end for this year and the next two as UTC seconds since
    ''' 1970. All values are 4 bytes, least significant first. A year whose reported change lies in
    ''' another year, as with a zone without daylight time, gets 8 zero bytes. Any exception or a
    ''' wrong length sets DateError and returns 64 zeros.
    ''' </summary>
    Public Function Get_UTC_TimezoneInfo(ByRef DateError As Boolean) As String

        Dim rtn As String
        Dim tz As TimeZone
        Dim dt As DateTime = DateTime.Now
        Dim year As Integer = dt.Year
        Dim dayLightTime As DaylightTime() = New DaylightTime(2) {}
        Dim startDate As DateTime
        Dim offset As Double
        Dim delta As Double
        Dim UTC_DT_offset As Double
        Dim df As Integer

        Try
            tz = System.TimeZone.CurrentTimeZone
            dayLightTime(0) = tz.GetDaylightChanges(year + 0)
            dayLightTime(1) = tz.GetDaylightChanges(year + 1)
            dayLightTime(2) = tz.GetDaylightChanges(year + 2)
            startDate = New DateTime(year, 1, 1)
            ' The offset is taken on 1 January, so it is the standard offset; the delta is taken
            ' from this year's rules only.
            offset = tz.GetUtcOffset(startDate).TotalSeconds
            delta = dayLightTime(0).Delta.TotalSeconds
            UTC_DT_offset = offset + delta
            rtn = hex0LoHi(CInt(offset), 8)
            rtn = rtn + hex0LoHi(CInt(delta), 8)

            'current year
            If dayLightTime(0).Start.Year = year Then
                ' The start instant is still standard time, so only the base offset is removed.
                ' For example, with +3600 and a delta of 3600, a local 02:00 start becomes 01:00
                ' UTC.
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -offset, dayLightTime(0).Start))
                rtn = rtn + hex0LoHi(df, 8)
                ' The end instant is in daylight time, so offset plus delta is removed. With the
                ' same example, a local 03:00 end becomes 01:00 UTC.
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -UTC_DT_offset, dayLightTime(0).End))
                rtn = rtn + hex0LoHi(df, 8)
            Else
                rtn = rtn & StringS("0", 16)
            End If

            'next year
            If dayLightTime(1).Start.Year = year + 1 Then
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -offset, dayLightTime(1).Start))
                rtn = rtn + hex0LoHi(df, 8)
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -UTC_DT_offset, dayLightTime(1).End))
                rtn = rtn + hex0LoHi(df, 8)
            Else
                rtn = rtn & StringS("0", 16)
            End If

            'year after next
            If dayLightTime(2).Start.Year = year + 2 Then
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -offset, dayLightTime(2).Start))
                rtn = rtn + hex0LoHi(df, 8)
                df = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -UTC_DT_offset, dayLightTime(2).End))
                rtn = rtn + hex0LoHi(df, 8)
            Else
                rtn = rtn & StringS("0", 16)
            End If

            If rtn.Length <> 64 Then
                DateError = True
                Return StringS("0", 64)
            End If

            Return rtn

        Catch ex As Exception
            Dim errMsg As String = ex.Message
            If DO_DEBUGMODE Then
                MsgBoxDbg(errMsg, MsgBoxStyle.Exclamation, "")
            Else
                WriteDebugFile(errMsg)
            End If
            DateError = True
            Return StringS("0", 64)
        End Try

    End Function

#End Region

#Region "Master-Functions"

    ''' <summary>
    ''' Aligns this device's master card with the one stored for the "2D" device at the given IP
    ''' address. An address without four dot-separated parts returns False at once. A differing
    ''' master that cannot be adopted, because this device already holds an 88-character DX_C1
    ''' value, also returns False after a message. Otherwise the device's DX_I5 is updated and the
    ''' form field and label are refreshed. Database read errors raise error 10000, and a failed
    ''' update rolls back and returns False.
    ''' </summary>
    Public Function CheckMasterkartForRFNetManagerClientDevice(ByVal ipAsString As String, ByRef midField As cyvilor.ctrl_txt, ByRef midLabel As Label) As Boolean

        Dim nWert As Boolean
        If Split(ipAsString, ".").Length <> 4 Then Return False  'IP-Adressenprüfung nach validIpAddress
        Dim xWhere As String = using1I("where DeviceNr=#", device.DeviceNr)
        Dim xField As String = "DX_C1"
        Dim oldMasterKarte As String = Get_Field("quadalin.Devices", xField, xWhere, nWert, False)
        If nWert Then Err.Raise(10000, , "Database error")

        ' Single quotes in the address are doubled before it goes into the where clause.
        xWhere = using2S("where DeviceTyp='#' and TCP_HostAdresse='#'", "2D", ipAsString.Replace("'", "''"))
        xField = "DX_I5"
        Dim newMasterKarteDX As String = Get_Field("quadalin.Devices", xField, xWhere, nWert, False)
        If nWert Then Err.Raise(10000, , "Database error")

        Dim newMasterHrNr As String = ""
        If newMasterKarteDX <> "" Then
            newMasterHrNr = GetMasterHRNumberForCardID(newMasterKarteDX)
        End If

        ' Nothing changes when the other device has no master or its HR number already matches the
        ' field.
        If midField.Text <> newMasterHrNr AndAlso newMasterHrNr <> "" Then
            If oldMasterKarte.Length = 88 Then
                MsgBox1(Translate("Das Gerät kann nicht zugeordnet werden. Die Masterkarten der Geräte müssen übereinstimmen."), MsgBoxStyle.Critical, "")
                Return False
            End If

            If Not UpdateX_DeviceFeldX(device.DeviceNr, "DX_I5", newMasterKarteDX, True) Then
                Rollback()
                Return False
            End If
            midLabel.Tag = newMasterKarteDX
            midField.Text = newMasterHrNr
            MsgBox1(Translate("Die Masterkarte dieses Gerätes wurde auf die Masterkarte vom zugeordneten ACM RF NetManager V7 umgestellt."), MsgBoxStyle.Information, "")
            Return True
        End If
        Return True
    End Function

#End Region

#Region "Byte-Array Functions"

    ''' <summary>
    ''' Turns pairs of hex digits into characters and passes the result through AsciiStr. An empty
    ''' or odd-length input gives "". For example, "4142" builds "AB" before AsciiStr.
    ''' </summary>
    Public Function Hex2AsciiStr(ByVal s1 As String) As String
        Dim buf As String
        Dim i As Integer
        Dim b As Byte
        Dim cnt As Integer

        'empfangssicher von ser-com aus bisher
        i = Len(s1)

        If i = 0 Or (i Mod 2) = 1 Then
            Hex2AsciiStr = ""
        Else

            buf = StringS("?", i \ 2)
            For x As Integer = 1 To i Step 2
                b = valHexStrB(Mid(s1, x, 2))
                cnt = cnt + 1
                ' The Mid statement overwrites one character of the "?" buffer in place instead of
                ' concatenating.
                Mid(buf, cnt, 1) = Chr(b)
            Next x

            Hex2AsciiStr = AsciiStr(buf)
        End If

    End Function

    ''' <summary>
    ''' Expects an even number of hex digits and returns one byte per pair; an empty string gives an
    ''' empty array.
    ''' </summary>
    Public Function HexAsciiToByteArray(ByVal sHexData As String) As Byte()

        Dim iLen As Integer = sHexData.Length
        Dim bData(iLen \ 2 - 1) As Byte
        Dim sHexByte As String
        Dim iCtr As Integer
        Dim i As Integer = 0

        'Daten HexAsciiStr nach String bData umwandeln
        For iCtr = 1 To iLen Step 2
            sHexByte = Mid$(sHexData, iCtr, 2)
            bData(i) = valHexStrB(sHexByte)
            i = i + 1
        Next

        Return bData

    End Function

    ''' <summary>
    ''' Two hex digits per byte via hex0, with optional dots between bytes but none at the end. For
    ''' example, {1, 16} with dots gives "01.10".
    ''' </summary>
    Public Function ByteArrayToHexAscii(ByVal bData() As Byte, ByVal InsertDots As Boolean) As String

        Dim s As New System.Text.StringBuilder
        Dim iLen As Integer = UBound(bData) + 1
        Dim iCtr As Integer

        For iCtr = 0 To iLen - 1
            s.Append(hex0(bData(iCtr), 2))
            If InsertDots AndAlso iCtr < iLen - 1 Then s.Append(".")
        Next

        'convert StringBuilder.Value to a string
        Return s.ToString

    End Function

#End Region

#Region "Conversion-Functions"

    ''' <summary>
    ''' Reinterprets a negative Integer as its unsigned 32-bit pattern. For example, -1 gives
    ''' 4294967295.
    ''' </summary>
    Public Function CIntUInt32(ByVal i As Integer) As UInt32

        If i >= 0 Then
            Return CUInt(i)
        Else
            Dim z As Long
            z = 4294967296 + i
            Return CUInt(z)
        End If
    End Function

    ''' <summary>
    ''' An odd-length string is passed to valHexStrL unchanged, because HexStringHiLo only reverses
    ''' even-length strings.
    ''' </summary>
    Public Function valHexStrLoHiL(ByVal hxLoHi As String) As Int64
        'nur für Long/variable Stringlänge
        'z.B "B7FFCE6C" -> "6CCEFFB7"         
        valHexStrLoHiL = valHexStrL(HexStringHiLo(hxLoHi))

    End Function

    ''' <summary>
    ''' Any conversion error returns 0, because r was never assigned. A debug message appears only
    ''' in debug mode and only for non-empty input.
    ''' </summary>
    Public Function valHexStrL(ByVal v As String) As Long
        ' nur für Long/variable Stringlänge
        'z.B "6CCEFFB7"          '7DB7645E                 FFFFFFFFFFFFFFFF
        Dim x As String
        Dim r As Long

        On Error GoTo valHexVeryHex

        x = "&H" + v
        r = CLng(x)
Err1ex:
        valHexStrL = r
        Exit Function
valHexVeryHex:
        If v = "" Then Resume Err1ex

        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valHexStrL(#)", v), MsgBoxStyle.Exclamation, "")
        Resume Err1ex

    End Function

    ''' <summary>
    ''' Pads the value to `stellen` hex digits, keeps the rightmost ones, and emits the byte pairs
    ''' in reverse order. For example, (24, 6) gives "000018", which becomes "180000".
    ''' </summary>
    Public Function hex0LoHi(ByVal x As Integer, ByVal stellen As Integer) As String

        Dim s As String = Right(StringS("0", stellen) + Hex(x), stellen)
        Dim r As String = ""

        For i As Integer = Len(s) - 1 To 1 Step -2
            r += Mid(s, i, 2)
        Next
        Return r
        'z.B "FFFFFFB7" -> "B7FFFFFF" 

    End Function

    ''' <summary>
    ''' Long version of hex0LoHi with the same padding and byte reversal.
    ''' </summary>
    Public Function hex0LLoHi(ByVal x As Long, ByVal stellen As Integer) As String
        Dim s As String = Right(StringS("0", stellen) + Hex(x), stellen)
        Dim r As String = ""

        For i As Integer = Len(s) - 1 To 1 Step -2
            r += Mid(s, i, 2)
        Next
        Return r
    End Function

    Public Function valH8DLoHi_Int(ByVal v As String) As Double
        'nur 32Bit, DWORD für MSM8/MSMF, was für Legi-Key-Array, was im PC verarbeitet wird
        'z.B "FFFFFFB7" -> "B7FFFFFF"                     -73
        valH8DLoHi_Int = valH8ILoHi(v)
    End Function

    ''' <summary>
    ''' Masks the value from valH8LLoHi to its low 32 bits, so it comes back as a non-negative
    ''' number.
    ''' </summary>
    Public Function valH8DLoHi_UInt(ByVal v As String) As Double
        'nur 32Bit, DWORD für MSM8/MSMF, was für Legi-Key-Array, was im PC verarbeitet wird
        'z.B "FFFFFFB7" -> "B7FFFFFF"
        valH8DLoHi_UInt = CLng(valH8LLoHi(v)) And &HFFFFFFFF
    End Function

    ''' <summary>
    ''' Reads 4 hex digits with the low byte first. For example, "DE5D" gives 0x5D × 256 + 0xDE =
    ''' 24030.
    ''' </summary>
    Public Function valH4LoHi(ByVal retinfo As String) As Integer
        'retinfo= "DE5D"
        Dim bin_X(1) As Byte
        Dim cnt As Integer

        cnt = 1
        For i As Integer = 1 To (4) Step 2
            bin_X(cnt - 1) = valHexStrB(Mid(retinfo, i, 2))
            cnt = cnt + 1
        Next i

        valH4LoHi = (bin_X(1) * 256 + bin_X(0))

    End Function

    ''' <summary>
    ''' Reverses the four byte pairs and then parses them with valHexStrI. For example, "01000000"
    ''' becomes "00000001", which is 1.
    ''' </summary>
    Public Function valH8LoHi(ByVal retinfo As String) As Int32
        'retinfo= "DE5DDE5D"
        Dim NRR As String = ""

        For i As Integer = 7 To 1 Step -2
            NRR = NRR + Mid(retinfo, i, 2)
        Next i

        valH8LoHi = valHexStrI(NRR)

    End Function

    ''' <summary>
    ''' Reverses the order of byte pairs. For example, "0102" gives "0201". Odd-length or empty
    ''' input is returned unchanged.
    ''' </summary>
    Public Function HexStringHiLo(ByVal hx2 As String) As String
        Dim hiLo As String = ""
        Dim result As String
        Dim hsLen As Integer

        hsLen = hx2.Length
        If ((hsLen Mod 2) = 1) OrElse (hsLen = 0) Then
            result = hx2
        Else
            hsLen = hsLen - 1
            For i As Integer = hsLen To 1 Step -2
                hiLo = hiLo + Mid(hx2, i, 2)
            Next i
            result = hiLo
        End If
        Return result
    End Function

    ''' <summary>
    ''' First parses v with valHexStrI, then re-renders it as 8 digits in reversed byte order and
    ''' converts that. For example, "01000000" gives 16777216, which becomes "00000001", which is 1.
    ''' </summary>
    Public Function valH8ILoHi(ByVal v As String) As Int32
        Dim x As String
        Dim r As Int64

        On Error GoTo valHexVeryHex
        Dim v2 As Integer
        v2 = valHexStrI(v)
        v = hex0LoHi(v2, 8)
        x = "&H" + v
        r = CLng(x)
        ' Val reads an 8-digit &H string as a signed 32-bit value, so a reversed value with the
        ' top bit set comes back negative.
        If r > &H7FFFFFFF Then
            r = Val(x) '10.06.03
        End If

Err1ex:
        On Error Resume Next
        valH8ILoHi = CLng(r) And -1
        Exit Function
valHexVeryHex:
        If v = "" Then Resume Err1ex

        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valH8ILoHi(#)", v), MsgBoxStyle.Exclamation, "")
        Resume Err1ex

    End Function

    ''' <summary>
    ''' Same byte reversal as valH8ILoHi but kept as Int64 without the signed correction; errors
    ''' leave 0.
    ''' </summary>
    Public Function valH8LLoHi(ByVal v As String) As Int64
        Dim x As String
        Dim r As Int64
        Dim v2 As Int64

        On Error GoTo valHexVeryHex

        v2 = valHexStrL(v)
        v = hex0LLoHi(v2, 8)
        x = "&H" + v
        r = CLng(x)

Err1ex:
        On Error Resume Next
        valH8LLoHi = r
        Exit Function
valHexVeryHex:
        If v = "" Then Resume Err1ex

        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valH8LLoHi(#)", v), MsgBoxStyle.Exclamation, "")
        Resume Err1ex

    End Function

    ''' <summary>
    ''' Reverse of CIntUInt32: values from 2^31 upward become negative. For example, 4294967295
    ''' gives -1, and 2147483648 gives Int32.MinValue by its own branch.
    ''' </summary>
    Public Function CUInt32Int(ByVal dw As UInt32) As Int32
        Dim n As Int64

        If dw < 2147483648 Then 'Int32.maxValue+1
            Return CInt(dw)
        ElseIf dw = 2147483648 Then 'Int32.maxValue+1
            n = -2147483647
            n = n - 1  'Int32.minValue
            Return n
        Else
            n = 4294967296 - dw
        End If

        Return CInt(0 - n)
    End Function

    ''' <summary>
    ''' Maps each character through Asc and keeps the low 8 bits; an empty string gives a
    ''' zero-length array.
    ''' </summary>
    Public Function StringToByteArray(ByVal s As String) As Byte()
        Dim i As Integer
        Dim iLen As Integer
        Dim b As Integer
        Dim bData() As Byte

        ReDim bData(-1)
        iLen = s.Length

        If iLen = 0 Then
            Return bData
        End If

        ReDim bData(iLen - 1)

        For i = 1 To iLen
            b = Asc(Mid(s, i, 1))
            bData(i - 1) = b And 255 'cbyte
        Next

        Return bData

    End Function

#End Region


#Region "DateTime-Functions"

    ''' <summary>
    ''' Formats seconds since 1970 as "weekday DD.MM.YYYY hh:mm:ss" in local time. Negative input
    ''' counts as 0, and the value is added in at most two steps of 2147483647 seconds each. The
    ''' weekday name comes from wTag with Monday at index 0.
    ''' </summary>
    Public Function Get_CurrentDateTimeS_1970(ByVal SecondsSince1970 As Double) As String
        Dim kHelper As Double
        Dim dt_1970 As DateTime
        Dim dt As DateTime
        Dim wTg As Integer

        If SecondsSince1970 < 0 Then
            SecondsSince1970 = 0
        End If

        dt_1970 = New DateTime(1970, 1, 1, 0, 0, 0)


        If SecondsSince1970 >= 2147483648 Then
            kHelper = 2147483647
            dt = DateAdd(DateInterval.Second, kHelper, dt_1970)
            kHelper = SecondsSince1970 - kHelper
            If kHelper >= 2147483648 Then kHelper = 2147483647
            dt = DateAdd(DateInterval.Second, kHelper, dt)
        Else
            dt = DateAdd(DateInterval.Second, SecondsSince1970, dt_1970)

        End If
        ' The computed value is treated as UTC when shifted to local time.
        dt = dt.ToLocalTime
        wTg = Weekday(dt, FirstDayOfWeek.Monday)

        Get_CurrentDateTimeS_1970 = wTag(wTg - 1) & " " &
            str0(dt.Day, 2) & "." & str0(dt.Month, 2) & "." & str0(dt.Year, 4) & " " &
            str0(dt.Hour, 2) & ":" & str0(dt.Minute, 2) & ":" & str0(dt.Second, 2)
    End Function

    ''' <summary>
    ''' Same as Get_CurrentDateTimeS_1970 but without the local time shift.
    ''' </summary>
    Public Function Get_DateTimeS_1970(ByVal SecondsSince1970 As Double) As String
        Dim kHelper As Double
        Dim dt_1970 As DateTime
        Dim dt As DateTime
        Dim wTg As Integer

        If SecondsSince1970 < 0 Then
            SecondsSince1970 = 0
        End If

        dt_1970 = New DateTime(1970, 1, 1, 0, 0, 0)

        If SecondsSince1970 >= 2147483648 Then
            kHelper = 2147483647
            dt = DateAdd(DateInterval.Second, kHelper, dt_1970)
            kHelper = SecondsSince1970 - kHelper
            If kHelper >= 2147483648 Then kHelper = 2147483647
            dt = DateAdd(DateInterval.Second, kHelper, dt)
        Else
            dt = DateAdd(DateInterval.Second, SecondsSince1970, dt_1970)

        End If
        wTg = Weekday(dt, FirstDayOfWeek.Monday)

        Get_DateTimeS_1970 = wTag(wTg - 1) & " " &
            str0(dt.Day, 2) & "." & str0(dt.Month, 2) & "." & str0(dt.Year, 4) & " " &
            str0(dt.Hour, 2) & ":" & str0(dt.Minute, 2) & ":" & str0(dt.Second, 2)
    End Function

    ''' <summary>
    ''' Counts whole minutes since 1970 divided by 5, without any time zone shift. Dates before 1970
    ''' give 0. For example, 01:00 on the epoch day gives 12.
    ''' </summary>
    Public Function Set_DateTimeM5_1970(ByVal dt As DateTime) As Integer
        'Converts Datetime to Minutes/5
        Dim dt_1970 As DateTime = "1970-01-01 00:00:00"
        Dim df As Long = DateDiff(DateInterval.Minute, dt_1970, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If df < 0 Then Return 0 'Not Minus years
        df = df \ 5

        Return CInt(df And &HFFFFFFFF)
    End Function
    ''' <summary>
    ''' Counts whole seconds since 1970; dates before 1970 give 0.
    ''' </summary>
    Public Function Set_DateTimeS_1970(ByVal dt As DateTime) As Integer
        'Converts Datetime to Seconds
        Dim dt_1970 As DateTime = "1970-01-01 00:00:00"
        Dim df As Long = DateDiff(DateInterval.Second, dt_1970, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If df < 0 Then Return 0 'Not Minus years

        ' Keeps the low 32 bits and reads them as signed. For example, 2^31 seconds gives
        ' -2147483648, while 1 stays 1.
        Return CInt(((df And &HFFFFFFFFL) Xor &H80000000L) - &H80000000L)
    End Function

#End Region

#Region "Build_Version-Functions"

    ''' <summary>
    ''' Formats a device version string by its length. An 8-character value gives
    ''' "V&lt;7th&gt;.&lt;8th&gt; - &lt;1-2&gt;.&lt;3-4&gt;.&lt;5-6&gt;". A 16-character value gives
    ''' the same plus a CRC from the last 8 characters, and a 66-character value goes to
    ''' Build_Version66. Any other value is returned unchanged. For example, "AABBCC34" gives "V3.4
    ''' - AA.BB.CC". iRev and iCRC are reset to 0 first.
    ''' </summary>
    Public Function Build_Version(ByVal retinfo As String, ByRef iRev As Integer, ByRef iCRC As Integer) As String
        Dim ss1 As String
        Dim sx As String
        Dim sr As String = ""

        iRev = 0
        iCRC = 0

        Select Case Len(retinfo)
            Case 8 : ss1 = retinfo
            Case 16
                ss1 = Mid(retinfo, 1, 8)
                iCRC = valH8ILoHi(Mid(retinfo, 9))
            Case 66 : sr = Build_Version66(retinfo, iRev, iCRC) : GoTo EndInfo
            Case Else : sr = retinfo : GoTo EndInfo
        End Select

        sx = Mid(ss1, 1, 2)
        Dim sm As String = Mid(ss1, 3, 2)
        Dim sy As String = Mid(ss1, 5, 2)
        Dim f1 As String = Mid(ss1, 7, 1)
        Dim f2 As String = Mid(ss1, 8, 1)

        sr = "V" & f1 & "." & f2 & " - " & sx & "." & sm & "." & sy

EndInfo:
        Build_Version = sr
    End Function

    ''' <summary>
    ''' Parses a 33-byte version record: two version bytes, a build time with a 2-byte low-first
    ''' year, a 4-byte revision, a second timestamp and a CRC from character 59. The full
    ''' description goes to DisplayDebug, and the return is the short "V&lt;v1&gt;.&lt;v2&gt; -
    ''' DD.MM.YY" form. The loc fields that are overwritten along the way only document the layout.
    ''' </summary>
    Private Function Build_Version66(ByVal retinfo As String, ByRef iRev As Integer, ByRef iCRC As Integer) As String
        Dim loc As String
        Dim loc1 As String
        Dim loc2 As String

        If Len(retinfo) <> 66 Then
            Build_Version66 = retinfo
            Exit Function
        End If
        loc1 = CStr(valHexStrI(Mid(retinfo, 1, 2)))      'Version    1
        loc2 = CStr(valHexStrI(Mid(retinfo, 3, 2)))      'Version    2
        loc = CStr(valHexStrI(Mid(retinfo, 5, 2)))       'Typ
        Dim jahr As String = CStr(valH4LoHi(Mid(retinfo, 7, 4)))       'Year1
        Dim mon As String = str0(valHexStrI(Mid(retinfo, 11, 2)), 2)    'Mon1
        Dim tag As String = str0(valHexStrI(Mid(retinfo, 13, 2)), 2)    'Tag1
        Dim stun As String = str0(valHexStrI(Mid(retinfo, 15, 2)), 2)   'Std1
        Dim min As String = str0(valHexStrI(Mid(retinfo, 17, 2)), 2)    'Min1
        Dim sec As String = str0(valHexStrI(Mid(retinfo, 19, 2)), 2)    'Sek1

        loc = CStr(valHexStrI(Mid(retinfo, 21, 2)))      '[Type]
        loc = CStr(valH4LoHi(Mid(retinfo, 23, 4)))      '[IDD]
        iRev = valH8ILoHi(Mid(retinfo, 27, 8))        '[IRev]
        Dim jahr2 As String = CStr(valH4LoHi(Mid(retinfo, 35, 4)))      '[Year2]
        Dim mo2 As String = str0(valHexStrI(Mid(retinfo, 39, 2)), 2)   '[Mon2]
        Dim tg2 As String = str0(valHexStrI(Mid(retinfo, 41, 2)), 2)   '[Tag2]
        Dim st2 As String = str0(valHexStrI(Mid(retinfo, 43, 2)), 2)   '[Std2]
        Dim mi2 As String = str0(valHexStrI(Mid(retinfo, 45, 2)), 2)   '[Min2]
        Dim se2 As String = str0(valHexStrI(Mid(retinfo, 47, 2)), 2)   '[Sec2]

        loc = CStr(valHexStrI(Mid(retinfo, 49, 2)))       '[Akku]
        loc = CStr(valH4LoHi(Mid(retinfo, 51, 4)))       '[IGen]
        loc = CStr(valHexStrI(Mid(retinfo, 55, 2)))       '[Alte]      
        loc = CStr(valHexStrI(Mid(retinfo, 57, 2)))       '[Migr]      
        iCRC = valH8ILoHi(Mid(retinfo, 59))          '[CRC-32]

        Dim rpMsg As String
        rpMsg = "V" & loc1 & "." & loc2 & " - " & tag & "." & mon & "." & jahr & " " & stun & ":" & min & " / "
        rpMsg = rpMsg & "r" & CStr(iRev) & " - " & tg2 & "." & mo2 & "." & jahr2 & " " & st2 & ":" & mi2
        rpMsg = rpMsg & " / CRC-32=" & hex0(iCRC, 8)

        DisplayDebug(rpMsg, True)

        Dim sJH As String
        ' The last two digits of the 4-digit build year are used for the short form.
        sJH = Mid(jahr, 3, 2)
        Build_Version66 = "V" & loc1 & "." & loc2 & " - " & tag & "." & mon & "." & sJH

    End Function

#End Region

#Region "ZeitZonen"

    ''' <summary>
    ''' Returns True when two zones share at least one quarter hour on weekday rows 1 to 7; the
    ''' holiday row is not compared. Numbers outside 0 to 32 return True and zone 0 returns False.
    ''' Zone 32 counts as every quarter hour. All zones are reloaded from the database on each call.
    ''' </summary>
    Public Function Check_ZZoneInZZone(ByVal zzoneA As Integer, ByVal zzoneB As Integer) As Boolean
        Dim vals1(7) As Boolean
        Dim vals2(7) As Boolean
        Dim Val1 As Byte
        Dim Val2 As Byte
        Dim tag As Integer

        If zzoneA < 0 OrElse zzoneA > 32 OrElse zzoneB < 0 OrElse zzoneB > 32 Then
            Return True
        End If
        If zzoneA = 0 OrElse zzoneB = 0 Then Return False

        Fill_ZZoneMinuten15(-1)

        For std As Integer = 1 To 7
            For std2 As Integer = 1 To 12
                If zzoneA < 32 Then
                    Val1 = ZZoneMinuten15(zzoneA, std, std2)
                Else
                    Val1 = &HFF
                End If
                If zzoneB < 32 Then
                    Val2 = ZZoneMinuten15(zzoneB, std, std2)
                Else
                    Val2 = &HFF
                End If
                ' The bit-by-bit comparison below amounts to testing whether Val1 And Val2 is
                ' non-zero for this 2-hour byte.
                If Val1 <> 0 AndAlso Val2 <> 0 Then
                    Array.Clear(vals1, 0, vals1.Length)
                    Array.Clear(vals2, 0, vals2.Length)
                    If (Val1 And &H1) <> 0 Then vals1(0) = True
                    If (Val1 And &H2) <> 0 Then vals1(1) = True
                    If (Val1 And &H4) <> 0 Then vals1(2) = True
                    If (Val1 And &H8) <> 0 Then vals1(3) = True
                    If (Val1 And &H10) <> 0 Then vals1(4) = True
                    If (Val1 And &H20) <> 0 Then vals1(5) = True
                    If (Val1 And &H40) <> 0 Then vals1(6) = True
                    If (Val1 And &H80) <> 0 Then vals1(7) = True
                    If (Val2 And &H1) <> 0 Then vals2(0) = True
                    If (Val2 And &H2) <> 0 Then vals2(1) = True
                    If (Val2 And &H4) <> 0 Then vals2(2) = True
                    If (Val2 And &H8) <> 0 Then vals2(3) = True
                    If (Val2 And &H10) <> 0 Then vals2(4) = True
                    If (Val2 And &H20) <> 0 Then vals2(5) = True
                    If (Val2 And &H40) <> 0 Then vals2(6) = True
                    If (Val2 And &H80) <> 0 Then vals2(7) = True
                    For tag = 0 To 7
                        If vals1(tag) AndAlso vals2(tag) Then
                            Return True
                        End If
                    Next tag
                End If
            Next std2
        Next std

        Return False
    End Function

    ''' <summary>
    ''' Loads time zones from quadalin.Zeitzonen into ZZoneMinuten15 as 12-byte quarter-hour bitmaps
    ''' per day row, and returns the number of rows read. The return is also 0 when the read fails.
    ''' ZeitzonenNr -1 clears the whole table and reloads zones 1 to 31. A single zone clears and
    ''' reloads only its own rows. Any other value returns 0 without touching the table.
    ''' </summary>
    Public Function Fill_ZZoneMinuten15(ByVal ZeitzonenNr As Integer) As Integer
        'ZeitzonenNr corresponds to TableRecNr
        Dim szPTR As Integer = 1
        Dim zzNr As Integer
        Dim ZeitzonenString As String
        Dim ZeitzonenString2 As String
        Dim RetData(,) As String
        Dim wWhere As String
        Dim ymMaxRows As Integer
        Dim ymRetRows As Integer
        Dim retError As Boolean

        Dim Zstd1 As Integer
        Dim Zmin1 As Integer
        Dim Zstd2 As Integer
        Dim Zmin2 As Integer

        Dim startMin As Integer
        Dim Xstd2 As Integer
        Dim Xmin As Integer

        'Fill empty ZZoneArrays, clear old ZZone-Data
        If ZeitzonenNr = -1 Then
            ' A full reload clears the bitmaps of every zone before the rows are read.
            Array.Clear(ZZoneMinuten15, 0, ZZoneMinuten15.Length)
            wWhere = "where ZeitzonenNr between 1 and 31"
            ymMaxRows = 31
        Else
            If ZeitzonenNr < 1 Or ZeitzonenNr > 31 Then
                Return 0
            End If
            For Xmin = 1 To 8
                For Xstd2 = 1 To 12
                    ZZoneMinuten15(ZeitzonenNr, Xmin, Xstd2) = 0
                Next Xstd2
            Next Xmin
            wWhere = "where ZeitzonenNr=" & ZeitzonenNr
            ymMaxRows = 1
        End If
        ' ZZoneArray is cleared even for a single-zone reload. Afterwards it lists only that zone,
        ' so Mifare_ProgDayPlans would then program only that zone.
        Array.Clear(ZZoneArray, 0, ZZoneArray.Length)

        Dim wField As String = "ZeitzonenNr,ZeitenString,ZeitenString2"
        Dim wOrderBy As String = "order by ZeitzonenNr"
        Dim ymFields As Integer = 3
        ' Rows and fields are read 1-based, so index 0 of each dimension is left empty.
        ReDim RetData(ymMaxRows, ymFields)

        If Not ReadXRowsXFields("quadalin.Zeitzonen", wField, wWhere, wOrderBy, ymFields, ymMaxRows, RetData, 100, ymRetRows, retError, 0, 0) Then
            Erase RetData
            Return 0
        End If

        For ymRow As Integer = 1 To ymRetRows
            zzNr = valI(RetData(ymRow, 1), False) 'ZeitzonenNr
            ZeitzonenString = RetData(ymRow, 2)  'ZeitenString
            ZeitzonenString2 = RetData(ymRow, 3) 'ZeitenString2

            ' Zone numbers are listed from index 1 in the order read; the count goes to index 0 at
            ' the end.
            ZZoneArray(szPTR) = zzNr               'set ZZ-Nummer
            szPTR = szPTR + 1

            startMin = 1
            ' ZeitenString holds 7 days of 3 intervals, each 8 digits "HHMMHHMM", so 168
            ' characters in all; an all-zero interval is skipped.
            For Xmin = 1 To 7
                For Xstd2 = 1 To 3
                    Dim zeitenstring1 As String = Mid(ZeitzonenString, startMin, 8)
                    If zeitenstring1 <> StringS("0", 8) Then
                        Zstd1 = valI(Mid(zeitenstring1, 1, 2), False)
                        Zmin1 = valI(Mid(zeitenstring1, 3, 2), False)
                        Zstd2 = valI(Mid(zeitenstring1, 5, 2), False)
                        Zmin2 = valI(Mid(zeitenstring1, 7, 2), False)

                        ' The start is rounded down to its quarter hour. For example, 07:20
                        ' becomes 07:15.
                        Select Case Zmin1
                            Case Is < 15 : Zmin1 = 0
                            Case Is < 30 : Zmin1 = 15
                            Case Is < 45 : Zmin1 = 30
                            Case Is < 59 : Zmin1 = 45
                        End Select

                        ' The end is moved to the last minute of the quarter it belongs to. A full
                        ' hour moves back one minute, so 17:00 becomes 16:59 and the next quarter
                        ' stays clear.
                        Select Case Zmin2
                            Case Is > 45 : Zmin2 = 59 'e.g.1:45-1:59 -> 1.45-2.00
                            Case Is > 30 : Zmin2 = 44 'e.g.1:31-1:44 -> 1.30-1.45
                            Case Is > 15 : Zmin2 = 29 'e.g.1:15-1:29 -> 1.15-1.30
                            Case Is > 0 : Zmin2 = 14 'e.g.1:01-1:14 -> 1.00-1.15
                            Case Else
                                If Zstd2 > 0 Then
                                    Zmin2 = 59
                                    Zstd2 = Zstd2 - 1
                                End If
                        End Select

                        Dim begin As Integer
                        Dim ende As Integer
                        begin = Zstd1 * 60 + Zmin1
                        ende = Zstd2 * 60 + Zmin2

                        Dim s1 As Integer = begin
                        Dim s2 As Integer = ende
                        ' Each byte covers 2 hours, with the first quarter in the top bit. For
                        ' example, 07:15 is minute 435, which is byte 435\120+1 = 4, and (435\15)
                        ' Mod 8 = 5 gives bit &H4. The loop ends with the quarter starting at
                        ' 16:45.
                        For X As Integer = s1 To s2 Step 15
                            Dim std2 As Integer = (X \ 120) + 1
                            Select Case (X \ 15) Mod 8
                                Case 0 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H80
                                Case 1 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H40
                                Case 2 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H20
                                Case 3 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H10
                                Case 4 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H8
                                Case 5 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H4
                                Case 6 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H2
                                Case 7 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H1
                            End Select
                        Next X

                    End If
                    startMin = startMin + 8
                Next Xstd2

            Next Xmin

            'TAGEsFeiert
            Dim TAGEsFeiert As Integer = 8

            startMin = 1

            For Xmin = TAGEsFeiert To 8
                For Xstd2 = 1 To 3
                    Dim zeitenstring2 As String = Mid(ZeitzonenString2, startMin, 8)
                    If zeitenstring2 <> StringS("0", 8) Then

                        Zstd1 = valI(Mid(zeitenstring2, 1, 2), False)
                        Zmin1 = valI(Mid(zeitenstring2, 3, 2), False)
                        Zstd2 = valI(Mid(zeitenstring2, 5, 2), False)
                        Zmin2 = valI(Mid(zeitenstring2, 7, 2), False)

                        Select Case Zmin1
                            Case Is < 15 : Zmin1 = 0
                            Case Is < 30 : Zmin1 = 15
                            Case Is < 45 : Zmin1 = 30
                            Case Is < 59 : Zmin1 = 45
                        End Select

                        Select Case Zmin2
                            Case Is > 45 : Zmin2 = 59 'e.g.1:45-1:59 -> 1.45-2.00
                            Case Is > 30 : Zmin2 = 44 'e.g.1:31-1:44 -> 1.30-1.45
                            Case Is > 15 : Zmin2 = 29 'e.g.1:15-1:29 -> 1.15-1.30
                            Case Is > 0 : Zmin2 = 14 'e.g.1:01-1:14 -> 1.00-1.15
                            Case Else
                                If Zstd2 > 0 Then
                                    Zmin2 = 59
                                    Zstd2 = Zstd2 - 1
                                End If
                        End Select

                        Dim begin As Integer
                        Dim ende As Integer
                        begin = Zstd1 * 60 + Zmin1
                        ende = Zstd2 * 60 + Zmin2

                        Dim s1 As Integer = begin
                        Dim s2 As Integer = ende
                        For X As Integer = s1 To s2 Step 15
                            Dim std2 As Integer = (X \ 120) + 1
                            Select Case (X \ 15) Mod 8
                                Case 0 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H80
                                Case 1 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H40
                                Case 2 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H20
                                Case 3 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H10
                                Case 4 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H8
                                Case 5 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H4
                                Case 6 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H2
                                Case 7 : ZZoneMinuten15(zzNr, Xmin, std2) =
                                        ZZoneMinuten15(zzNr, Xmin, std2) Or &H1
                            End Select
                        Next X

                    End If
                    startMin = startMin + 8
                Next Xstd2

            Next Xmin

        Next ymRow

        ZZoneArray(0) = ymRetRows

        Erase RetData

        Return ymRetRows 'Anzahl Sätze
    End Function

    ''' <summary>
    ''' Selects the device slot that "F", "V°" and DeviceKeyCount read.
    ''' </summary>
    Public WriteOnly Property KeyDevice() As Integer 'xdevIdx = device.Idx
        Set(ByVal Value As Integer)
            xdevIdx = Value
        End Set
    End Property

    ''' <summary>
    ''' Resizes the per-device key count buffer without keeping old values; 0 shrinks both buffers
    ''' to minimal size. It must be set before KeyCount, because KeyCount sizes xKeyBuf by the
    ''' device count.
    ''' </summary>
    Public WriteOnly Property DeviceCount() As Integer 'DevCnt
        Set(ByVal Value As Integer)
            xDevCnt = Value
            If xDevCnt = 0 Then ReDim xDevKeyCntBuf(1) : xTrsCnt = 1 : ReDim xKeyBuf(1, 1) : Exit Property
            ReDim xDevKeyCntBuf(xDevCnt)
        End Set
    End Property

    Public ReadOnly Property DeviceKeyCount() As Integer 'DevKeys
        Get
            DeviceKeyCount = xDevKeyCntBuf(xdevIdx)
        End Get
    End Property

    Private xTrsCnt As Integer
    ''' <summary>
    ''' Setting it resizes xKeyBuf to devices × keys, which discards every key stored so far.
    ''' </summary>
    Public Property KeyCount() As Integer 'trsCnt
        Get
            KeyCount = xTrsCnt
        End Get
        Set(ByVal Value As Integer)
            xTrsCnt = Value
            ReDim xKeyBuf(xDevCnt, Value)
        End Set
    End Property

    ''' <summary>
    ''' The "F" and "V°" commands stop at this count for device i.
    ''' </summary>
    Public Sub Set_DevKeyCntBuf(ByVal i As Integer, ByVal vdata As Integer)
        xDevKeyCntBuf(i) = vdata
    End Sub

    ''' <summary>
    ''' Fills the identity part of a key: type, number and zone.
    ''' </summary>
    Public Sub Set_KeyBuf(ByVal x As Integer, ByVal i As Integer, ByVal tTyp As Byte, ByVal tNumL As Long, ByVal zzone As Byte)
        xKeyBuf(x, i).tNumL = tNumL
        xKeyBuf(x, i).tTyp = tTyp
        xKeyBuf(x, i).zzone = zzone
    End Sub

    ''' <summary>
    ''' Fills the time and mode part of a key. The low 3 bytes of sBytesDevice and the top byte of
    ''' sBytesStamm are combined into four switch bytes. For example, device &amp;H00123456 and
    ''' stamm &amp;H40000000 give "40123456". That makes sByte1 = 64, which "F" turns into 207, and
    ''' sByte2 = &amp;H12.
    ''' </summary>
    Public Sub Set_KeyBuf_EXT(ByVal x As Integer, ByVal i As Integer, ByVal tMode As Byte, ByVal guVon As Double, ByVal guBis As Double, ByVal sBytesDevice As Integer, ByVal sBytesStamm As Integer)
        xKeyBuf(x, i).tMode = tMode
        xKeyBuf(x, i).guVon = guVon
        xKeyBuf(x, i).guBis = guBis

        Dim l As String = hex0((sBytesDevice And &HFFFFFF) Or (sBytesStamm And &HFF000000), 8)
        xKeyBuf(x, i).sByte1 = CByte(Val("&H" + Mid(l, 1, 2)))
        xKeyBuf(x, i).sByte2 = CByte(Val("&H" + Mid(l, 3, 2)))
        xKeyBuf(x, i).sByte3 = CByte(Val("&H" + Mid(l, 5, 2)))
        xKeyBuf(x, i).sByte4 = CByte(Val("&H" + Mid(l, 7, 2)))
    End Sub

#End Region


#Region "ZZoneArrays"

    Private xDevCnt As Integer
    Private xdevIdx As Integer
    ''' <summary>
    ''' Index 1 and upward hold each device's key count.
    ''' </summary>
    Private xDevKeyCntBuf() As Integer    'xDevCnt, max 20 DevCount
    ''' <summary>
    ''' Indexed by device slot and key number, both from 1.
    ''' </summary>
    Private xKeyBuf(,) As xMifareType  'xTrsCnt x xDevCnt     

    ''' <summary>
    ''' One key entry. The "F" command reads tTyp, tNumL, tMode, guVon and guBis (DDMMYYhhmm
    ''' numbers), zzone, sByte1 and sByte2.
    ''' </summary>
    Public Structure xMifareType

        Dim tTyp As Byte
        Dim x1 As Byte
        Dim tNumL As Long
        Dim x2 As Byte
        Dim tMode As Byte 'Keycontrol-Field=&H80
        Dim guVon As Double
        Dim guBis As Double
        Dim zzone As Byte
        Dim x3 As Byte
        Dim sByte1 As Byte 'Switchcontact
        Dim sByte2 As Byte
        Dim sByte3 As Byte
        Dim sByte4 As Byte

    End Structure

    ''' <summary>
    ''' Indexed by zone (1 to 31 are loaded), day row (1 to 7 weekdays, 8 holiday) and 2-hour byte
    ''' (1 to 12); each bit is one quarter hour.
    ''' </summary>
    Private ZZoneMinuten15(31, 8, 12) As Byte
    ''' <summary>
    ''' Index 0 holds the number of loaded zones and indexes 1 and upward hold their numbers.
    ''' </summary>
    Private ZZoneArray(31) As Integer

#End Region

    ''' <summary>
    ''' Backing value of Hitag_Typ2_SerialNo14; it stays empty until a 16-character serial is set.
    ''' </summary>
    Private HT_Typ2_SNr14 As String = ""

End Module
