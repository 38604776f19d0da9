' Talks to the card-reader devices through the DOMCOM1 command layer. It pulls event records from
' a device into the history tables, turns internal command codes into device commands with hex
' payloads, and programs special cards, key lists, blacklists, day plans, holidays and timezone
' data. Key lists come from a module-level table, xKeyBuf, with per-device counts in
' xDevKeyCntBuf; callers size it through DeviceCount and then KeyCount, fill it through Set_KeyBuf
' and Set_KeyBuf_EXT, and pick the device through KeyDevice before sending. Day plans come from
' ZZoneMinuten15 and ZZoneArray, which Fill_ZZoneMinuten15 loads from the database and which the
' 'L' command and Mifare_ProgDayPlans read back. Payloads are staged as hex text in
' DOMCOM1.domcom5e, the length through Set_DataAddr and the data through Set_DataHexBuf, with
' multi-byte numbers mostly written low byte first, while Get_AliveRequest runs the device
' handshake and switches the service settings between plain and encrypted modes.
Option Strict Off
Option Explicit On
Imports System.Text

Module MIFARE1

    ''' <summary>
    ''' Single-bit masks for bit 0 through bit 7 of a byte, lowest bit first.
    ''' </summary>
    Private Const BIT_0 As Byte = 1
    Private Const BIT_1 As Byte = 2
    Private Const BIT_2 As Byte = 4
    Private Const BIT_3 As Byte = 8
    Private Const BIT_4 As Byte = 16
    Private Const BIT_5 As Byte = 32
    Private Const BIT_6 As Byte = 64
    Private Const BIT_7 As Byte = 128

    Public SM_PrivateKey As String


    ''' <summary>
    ''' One transponder entry of the per-device key table. tTyp and tNumL are sent as the 1-byte
    ''' type and the 7-byte number in key lists. tMode, guVon, guBis, zzone, sByte1 and sByte2 feed
    ''' the per-key fields of the 'F' list, extensionParticipation can drop a key from that list,
    ''' and Set_KeyBuf_EXT splits four flag bytes into sByte1 to sByte4.
    ''' </summary>
    Public Structure xMifareType
        Dim tTyp As Byte
        Dim x1 As Byte
        Dim tNumL As Long
        Dim x2 As Byte
        Dim tMode As Byte
        ''' <summary>
        ''' Validity start and end as numbers whose decimal digits read day, month, two-digit year,
        ''' hour and minute, as Build_GUxx produces them. The pair 101000000 and 3112992350 stands
        ''' for unlimited validity in the 'F' list.
        ''' </summary>
        Dim guVon As Double
        Dim guBis As Double
        ''' <summary>
        ''' Zone number of the key. The 'F' list sends 0 as 0, sends 32 as 1 (or as &amp;HFF), and
        ''' sends any other value plus one.
        ''' </summary>
        Dim zzone As Byte
        Dim x3 As Byte
        Dim sByte1 As Byte
        Dim sByte2 As Byte
        Dim sByte3 As Byte
        Dim sByte4 As Byte
        Dim extensionParticipation As Boolean
    End Structure


    ''' <summary>
    ''' Key table indexed by device and by key, both counted from 1. DeviceCount and then KeyCount
    ''' size it, and resizing discards its contents.
    ''' </summary>
    Private xKeyBuf(,) As xMifareType
    ''' <summary>
    ''' Number of keys stored per device index; the list commands stop their block loops at this
    ''' count.
    ''' </summary>
    Private xDevKeyCntBuf() As Integer
    ''' <summary>
    ''' Device row that the list and blacklist functions work on; it is set through KeyDevice.
    ''' Read_Events_MF declares a local of the same name.
    ''' </summary>
    Private xdevIdx As Integer
    ''' <summary>
    ''' Device count handed to DeviceCount; the KeyCount setter uses it to size xKeyBuf.
    ''' </summary>
    Private xDevCnt As Integer

    'Array zur Speicherung des Zuganges

    Private ZZoneMinuten15(31, 8, 12) As Byte
    ''' <summary>
    ''' ZZoneArray(0) holds the number of zones Fill_ZZoneMinuten15 loaded, and entries 1 onward
    ''' hold their zone numbers. ZZoneMinuten15(zone, day 1-8, byte 1-12) holds 96 quarter-hour bits
    ''' per day, eight quarters per byte with the highest bit first.
    ''' </summary>
    Private ZZoneArray(31) As Int32


    ''' <summary>
    ''' Fetches the event records between two counters from one device and stores them in history.
    ''' It repeatedly sends 'UA*' with the current start counter and the end counter. A reply
    ''' carries a counter, a 2-byte frame value and the number of 14-byte records that follow, and
    ''' those records are written one by one with consecutive counters. The loop stops on a reply
    ''' without records, or once the counter passes the end; the device's EventCounterMF_DB is then
    ''' advanced and the transaction committed. HISTORY.Lock_EventTables must succeed first.
    ''' </summary>
    Public Sub Read_Events_MF(ByVal DeviceNr As Integer,
                              ByVal CmdPara As String,
                              ByRef DbError As Boolean)

        'po devicenr se najde devIdx
        '-------------------------------
        Dim xdevIdx As Integer
        Dim xdev As CONFIG.DeviceType = Nothing
        Dim retinfo As String = ""

        Dim sTest As String
        Dim sNewHex As String

        Dim i As Integer = 0
        Dim DevName As String
        Dim NewVersionExists As Boolean

        Dim la As Long
        Dim le As Long

        Dim dDat, mMon, yJahrLang As Integer

        Dim ptr As Integer
        Dim Anz As Integer
        Dim indx As Integer


        ' Looks up the device's position among the active devices by DeviceNr. When nothing
        ' matches, xdevIdx stays 0 and the range check below ends the call.
        Dim ActiveDeviceCount As Integer = DEVICE1.ActiveDevices
        For indx = 1 To ActiveDeviceCount
            xdev = DEVICE1.xDevice(indx)
            If xdev.DeviceNr = DeviceNr Then
                xdevIdx = indx
                Exit For
            End If
        Next indx

        If xdevIdx < 1 OrElse xdevIdx > DEVICE1.ActiveDevices Then Exit Sub


        '======================================================
        Dim zeit1 As Long
        Dim zeit2 As Long

        ' Announces the read in the online window, with the device's display name filled into text
        ' lg(484).
        DevName = DEVICE1.LeserNameX(xdev)
        With onlineF
            .AddToText(USINGX.using1S(lg(484) & " ...", DevName), MsgTyp.Ausgang, False, False)
        End With

        ' Cuts DateString at the fixed character positions 1, 4 and 7 into dDat, mMon and
        ' yJahrLang. The three values go unchanged to Write_History with every record.
        sTest = DateString
        mMon = valI(Mid$(sTest, 4, 2))
        dDat = valI(Mid$(sTest, 1, 2))
        yJahrLang = valI(Mid$(sTest, 7, 4))

        ' CmdPara holds two 8-digit hex numbers read high byte first: the first and the last
        ' counter wanted. For example "0000000A00000014" asks for counters 10 to 20.
        la = valHexStrL(Mid$(CmdPara, 1, 8))
        le = valHexStrL(Mid$(CmdPara, 9, 8))

        ' An empty range, with the end below the start, returns before the event tables are
        ' locked.
        If le < la Then Exit Sub

        'Semaphore setzen?
        If HISTORY.Lock_EventTables() = False Then
            Exit Sub
        End If

        ' zeit1 is the running counter. It is first the next counter to request, then the counter
        ' of the record being written, and finally the last counter stored.
        zeit1 = la
        Do

            ' Request payload of 8 bytes: the start and the end counter as 4 bytes each, low byte
            ' first, so counter 10 becomes "0A000000". The Set_DataAddr length below must match
            ' these 16 hex digits.
            sTest = hex0LLoHi(zeit1, 8) & hex0LLoHi(le, 8)

            DOMCOM1.domcom5e.Set_DataAddr(8, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(sTest)


            ' On a failed send, the remaining range from zeit1 to le is handed on as a failed 'ME'
            ' command, and the device's OnlineStatus is set to 1 before leaving.
            If Not DOMCOM1.Send_DomCom(xdev, "UA*", TriState.UseDefault, 2, retinfo, True) Then

                ' The range is re-encoded high byte first with hex0L, the same layout as the
                ' CmdPara this Sub parses, so the queued command carries the part still to be
                ' read.
                CmdPara = hex0L(zeit1, 8) & hex0L(le, 8)
                DOMCOM1.Insert_OnlineCmdFailed(xdevIdx, "ME", DeviceNr, 0, CmdPara)

                xDevice(xdevIdx).OnlineStatus = 1
                Exit Sub 'timeout
            End If

            ' Reply layout in hex digits: 1-8 a counter, 9-16 the counter of the first record,
            ' 17-20 a 2-byte frame value, 21-28 the record count, all low byte first. From
            ' position 29 come 28 digits per record. zeit1 ends up as the second counter.
            zeit1 = valH8LLoHi(Mid(retinfo, 1, 8))    '4 byte L..H
            zeit2 = valH8LLoHi(Mid(retinfo, 9, 8))    '4 byte L..H
            Dim frames = valH4LoHi(Mid(retinfo, 17, 4))  '2 byte L..H
            Anz = valH8ILoHi(Mid(retinfo, 21, 8))     '4 byte L..H    Anzahl der Frames
            zeit1 = zeit2

            ' No records: the counter steps back by one, so zeit1 names the last counter delivered
            ' rather than the next one to ask for. This is the value stored below.
            If Anz = 0 Then
                zeit1 = zeit1 - 1
                Exit Do
            End If

            ' ptr walks the records in 28-digit (14-byte) steps, starting right after the 28-digit
            ' header.
            ptr = 29
            For indx = 1 To Anz


                ' The record's 28 digits plus its counter as 8 digits, high byte first, are turned
                ' into an 18-character string of one character per byte before Write_History
                ' stores it.
                sNewHex = Hex2StringToString(Mid$(retinfo, ptr, 28) & hex0L(zeit1, 8))

                ' A failed history write ends the read without storing the counter.
                If Not HISTORY.Write_History(xdev, sNewHex, mMon, dDat, yJahrLang, NewVersionExists, False) Then
                    Exit Sub
                End If

                ' i counts the records that Write_History reports as new. When it stays 0, the
                ' message lg(485) is shown at the end.
                If NewVersionExists Then
                    i = i + 1
                End If

                ptr = ptr + 28

                ' Counters run consecutively across the records of a reply. Example: la = 10, le =
                ' 11, and the reply starts at counter 10 with 3 records. Records 1 and 2 are
                ' stored as 10 and 11; zeit1 then becomes 12, exceeds 11 and is set back to 11,
                ' and the third record is not stored.
                zeit1 = zeit1 + 1

                ' Passing le ends both loops at once; the label below handles the counter.
                If zeit1 > le Then
                    zeit1 = zeit1 - 1
                    GoTo L52
                End If

            Next

        Loop

L52:
        '==== Counter fixieren


        If xdev.EventCounterMF_DB < zeit1 Then
            ' The stored counter is only raised, so reading an older range leaves
            ' EventCounterMF_DB unchanged.
            xDevice(xdevIdx).EventCounterMF_DB = zeit1
        End If

        ' A failed commit is rolled back.
        If Not WSQLLINE.Commit Then WSQLLINE.Rollback()


        If i = 0 Then
            onlineF.AddToText(lg(485), MsgTyp.Hinweis, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Returns the highest known event counter of a device. A non-empty Devices.DX_BI1 value wins
    ''' and is parsed with ONLINE1.valL. Otherwise the ten newest events that have a UniqueCheck are
    ''' scanned for a counter. When a query fails, DbError is set and 0 is returned; 0 is also
    ''' returned when no event holds a counter.
    ''' </summary>
    Public Function Get_LastEventCounterMF_DB(ByVal DeviceNr As Integer,
                                              ByRef DbError As Boolean) As Long

        DbError = False

        Dim sField As String = "DX_BI1"
        Dim sFrom As String = "quadalin.Devices"
        Dim sWhere As String = PROTECTOR.WhereDeviceNr(DeviceNr)
        Dim sHex As String
        Dim sEI As String

        Dim sjl1 As Int64

        sHex = ONLINE1.Get_Field(sFrom, sField, sWhere, DbError)


        If DbError Then
            Get_LastEventCounterMF_DB = 0
            Exit Function
        End If

        ' A stored value, even one that parses to 0, is returned without looking at the events.
        If sHex <> "" Then
            sjl1 = ONLINE1.valL(sHex)
            Get_LastEventCounterMF_DB = sjl1
            Exit Function
        End If

        '-------------------------------------------- now we must
        'read the largest LogNr, that is stored in Ereignisse!
        '-------------------------------------------------------------

        sFrom = "quadalin.Ereignisse"
        ' Fallback source: the UniqueCheck texts of the device's events.
        sField = "UniqueCheck"

        ' Only events of this device that have a UniqueCheck are read, newest EreignisDatum first.
        sWhere = USINGX.using1I("where (DeviceNr=#) and (UniqueCheck is not NULL)", DeviceNr)
        Dim sOrder As String = "order by EreignisDatum desc"

        ' At most ten rows are read, so a counter held only by older events is not seen.
        Dim BufRows As Integer = 10
        Dim fields As Integer = 1
        Dim rows As Integer = 10

        Dim buf(rows, fields) As String
        Dim RowCount As Int32
        Dim FromStart As Boolean
        Dim MoreDataExists As Boolean

        If Not ReadXRowsXFields(sFrom, sField, sWhere, sOrder, fields, rows, buf, IGNORE_ROWNOTFOUND, FromStart, RowCount, MoreDataExists, BufRows) Then
            buf = Nothing
            DbError = True
            Return 0
        End If


        If RowCount = 0 Then
            Return 0
        End If

        '--------------------------- jetzt durchlaufen bis wir das größte haben
        Dim la As Long
        Dim i As Int32

        ' buf rows are counted from 1, and column 1 is UniqueCheck.
        For i = 1 To RowCount
            sEI = buf(i, 1)
            ' A counter is present only in a 38-character UniqueCheck with "XX" at position 29.
            ' Characters 31-38 are the counter in hex, high byte first; a value ending in
            ' "XX0000001F" yields 31. The maximum over the matching rows is returned, starting
            ' from 0.
            If sEI.Length = 38 AndAlso Mid$(sEI, 29, 2) = "XX" Then
                sHex = Mid$(sEI, 31, 8)
                la = valHexStrL(sHex)

                If la > sjl1 Then sjl1 = la
            End If

        Next

        Get_LastEventCounterMF_DB = sjl1

    End Function


    ''' <summary>
    ''' Keeps special-card slot 01 of a device in line with the configured transponder. It reads the
    ''' slot with ']6*' and writes it with '\6*' only when the slot differs from the wanted serial.
    ''' Devices accepted by IsElsTWDevice use transponder type "01", suffix "80" and config VC_C1;
    ''' others use "47", "A0" and VC_C2. Returns True when the slot already matches, when no serial
    ''' is configured, or after a successful write; the default False comes from a database or send
    ''' error.
    ''' </summary>
    Public Function SetDevice_SpecialCard_01(ByVal dIdx As Integer) As Boolean

        Dim sType As String
        Dim sNewHex As String
        Dim xHex As String

        Dim TransponderSNr As String
        Dim TransponderTyp As String
        Dim StammNr As String
        Dim sField As String
        Dim sField2 As String
        Dim sWhere As String

        Dim xRetInfo As String = ""
        Dim cmd1 As String
        Dim cmd2 As String

        Dim DbError As Boolean

        Dim xdev As CONFIG.DeviceType = DEVICE1.xDevice(dIdx)

        ' Cmd_A6 picks between the two device families, and DeviceTyp2 alone decides here.
        Dim Cmd_A6 As Boolean = IsElsTWDevice(xdev.DeviceTyp2.Value)

        If Cmd_A6 Then
            TransponderTyp = "01"
            sType = "80"
        Else
            TransponderTyp = "47"
            sType = "A0"
        End If

        ' Eight-digit pad, six zeros plus the suffix (for example "00000080"). It is appended to
        ' an 8-digit serial to reach the 14 digits compared with the device reply.
        xHex = StringS("0", 6) & sType

        If Cmd_A6 Then

            sNewHex = Read_VarConfig("VC_C1", DbError)

            If DbError Then Exit Function

            ' VC_C1 must be non-empty and a whole number of 20-digit entries; otherwise no serial
            ' is set and the slot is left alone. Digits 3-10 of the first entry give the default
            ' serial.
            If sNewHex = "" OrElse sNewHex.Length Mod 20 <> 0 Then
                TransponderSNr = ""
            Else

                TransponderSNr = Mid$(sNewHex, 3, 8) & xHex

                sField = "DX_I5"
                sWhere = "where DeviceNr=" & xdev.DeviceNr

                ' Devices.DX_I5 may name a master record (StammNr) whose transponder overrides the
                ' config entry.
                StammNr = ONLINE1.Get_Field("quadalin.Devices", sField, sWhere, DbError)

                If DbError Then Exit Function

                If StammNr <> "" Then
                    sField2 = "TransponderSNr"
                    sField = "TransponderTyp"
                    sWhere = "where StammNr=" & ONLINE1.valL(StammNr)

                    ' Get_Fields returns TransponderTyp and TransponderSNr together. Only a
                    ' 10-character result starting with "F2" is used, and its last 8 digits become
                    ' the serial.
                    sNewHex = WSQLLINE.Get_Fields("quadalin.Stamms", sField, sField2, "", sWhere, DbError)

                    If DbError Then Exit Function

                    If sNewHex <> "" AndAlso sNewHex.Length = 10 AndAlso Mid$(sNewHex, 1, 2) = "F2" Then
                        TransponderSNr = Mid$(sNewHex, 3, 8) & xHex
                    End If
                End If
            End If

        Else

            sNewHex = Read_VarConfig("VC_C2", DbError)

            If DbError Then Exit Function

            ' VC_C2 must be a whole number of 30-digit entries; digits 3-16 of the first entry are
            ' the 14-digit serial.
            If sNewHex = "" OrElse sNewHex.Length Mod 30 <> 0 Then
                TransponderSNr = ""
            Else
                TransponderSNr = Mid$(sNewHex, 3, 14)
            End If
        End If

        ' Read request for slot 01: one data byte "01" sent with ']6*'.
        cmd1 = "]6*"
        cmd2 = "01"

        DOMCOM1.domcom5e.Set_DataHexBuf(cmd2)
        DOMCOM1.domcom5e.Set_DataAddr(1, -1)

        If Not DOMCOM1.Send_DomCom(xdev, cmd1, TriState.UseDefault, 2, xRetInfo, False) Then Exit Function

        ' A 22-digit reply carries the slot's serial at digits 7-20, which are compared with the
        ' first 14 digits of the wanted serial.
        If xRetInfo.Length = 22 AndAlso TransponderSNr <> "" AndAlso Mid$(xRetInfo, 7, 14) = Mid$(TransponderSNr, 1, 14) Then
            Return True
        ElseIf TransponderSNr = "" Then
            Return True
        End If

        cmd1 = "\6*"
        ' Write payload: "01", the slot "01", the transponder type, the serial and the suffix,
        ' sent with '\6*' at the length set below.
        cmd2 = "01" & "01" & TransponderTyp & TransponderSNr & sType

        DOMCOM1.domcom5e.Set_DataHexBuf(cmd2)
        DOMCOM1.domcom5e.Set_DataAddr(11, -1)

        If Not DOMCOM1.Send_DomCom(xdev, cmd1, TriState.UseDefault, 2, xRetInfo, False) Then Exit Function

        Return True

    End Function

    ''' <summary>
    ''' Same check-and-write as SetDevice_SpecialCard_01, for special-card slot 08, but the serial
    ''' is picked from a list. The device's Devices.DX_S5 value (1 when empty) selects which
    ''' 20-digit VC_C5 entry or 30-digit VC_C6 entry applies. A number outside the list leaves the
    ''' serial empty, so nothing is written and True is returned.
    ''' </summary>
    Public Function SetDevice_SpecialCard_08(ByVal dIdx As Integer) As Boolean

        Dim sType As String
        Dim sNewHex As String
        Dim xHex As String

        Dim strDeviceNrS As String
        Dim TransponderSNr As String
        Dim TransponderTyp As String
        Dim sField As String
        Dim sWhere As String
        Dim ElsNr As Int32
        Dim zAnzahl As Int32

        Dim xRetInfo As String = ""
        Dim cmd1 As String
        Dim cmd2 As String

        Dim DbError As Boolean

        Dim xdev As CONFIG.DeviceType = DEVICE1.xDevice(dIdx)
        Dim Cmd_A6 As Boolean = IsElsTWDevice(xdev.DeviceTyp2.Value)

        If Cmd_A6 Then
            TransponderTyp = "01"
            sType = "80"
        Else
            TransponderTyp = "47"
            sType = "A0"
        End If

        xHex = StringS("0", 6) & sType

        If Cmd_A6 Then

            sNewHex = Read_VarConfig("VC_C5", DbError)

            If DbError Then Exit Function

            If sNewHex = "" OrElse sNewHex.Length Mod 20 <> 0 Then
                TransponderSNr = ""
            Else

                ' zAnzahl is the number of 20-digit entries; 60 digits give 3.
                zAnzahl = (sNewHex.Length \ 20)

                sField = "DX_S5"
                sWhere = PROTECTOR.WhereDeviceNr(xdev.DeviceNr)

                strDeviceNrS = ONLINE1.Get_Field("quadalin.Devices", sField, sWhere, DbError)

                If DbError Then Exit Function

                If strDeviceNrS = "" Then strDeviceNrS = "1"
                ElsNr = ONLINE1.valI(strDeviceNrS)

                Select Case ElsNr
                    ' Entry n starts at digit (n-1)*20+1, so ElsNr 2 starts at digit 21. The
                    ' serial is digits 3-10 of that entry followed by six zeros, 14 digits in all.
                    Case 1 To zAnzahl

                        TransponderSNr = Mid$(Mid$(sNewHex, (ElsNr - 1) * 20 + 1, 20), 3, 8) & StringS("0", 6)

                    Case Else   'protected list
                        TransponderSNr = ""
                End Select
            End If

        Else

            sNewHex = Read_VarConfig("VC_C6", DbError)

            If DbError Then Exit Function

            If sNewHex = "" OrElse sNewHex.Length Mod 30 <> 0 Then
                TransponderSNr = ""
            Else
                zAnzahl = (sNewHex.Length \ 30)

                sField = "DX_S5"
                sWhere = PROTECTOR.WhereDeviceNr(xdev.DeviceNr)

                strDeviceNrS = ONLINE1.Get_Field("quadalin.Devices", sField, sWhere, DbError)

                If DbError Then Exit Function

                If strDeviceNrS = "" Then strDeviceNrS = "1"
                ElsNr = ONLINE1.valI(strDeviceNrS)

                Select Case ElsNr
                    Case 1 To zAnzahl
                        ' Entry n starts at digit (n-1)*30+1, and its digits 3-16 are the 14-digit
                        ' serial.
                        TransponderSNr = Mid$(Mid$(sNewHex, (ElsNr - 1) * 30 + 1, 30), 3, 14)
                    Case Else   'protected list
                        TransponderSNr = ""
                End Select
            End If
        End If

        cmd1 = "]6*"
        cmd2 = "08"

        DOMCOM1.domcom5e.Set_DataHexBuf(cmd2)
        DOMCOM1.domcom5e.Set_DataAddr(1, -1)

        If Not DOMCOM1.Send_DomCom(xdev, cmd1, TriState.UseDefault, 2, xRetInfo, False) Then Exit Function

        ' The full 14-digit serial is compared with digits 7-20 of the 22-digit reply.
        If xRetInfo.Length = 22 AndAlso TransponderSNr <> "" AndAlso Mid$(xRetInfo, 7, 14) = TransponderSNr Then
            Return True
        ElseIf TransponderSNr = "" Then
            Return True
        End If

        cmd1 = "\6*"
        ' Write payload: "01", the slot "08", the type, the serial and the suffix.
        cmd2 = "0108" & TransponderTyp & TransponderSNr & sType

        DOMCOM1.domcom5e.Set_DataHexBuf(cmd2)
        DOMCOM1.domcom5e.Set_DataAddr(11, -1)

        If Not DOMCOM1.Send_DomCom(xdev, cmd1, TriState.UseDefault, 2, xRetInfo, False) Then Exit Function

        Return True

    End Function


    ''' <summary>
    ''' Maps an internal command code cmd2 to a device command string and stages its payload in
    ''' DOMCOM1.domcom5e. An unknown code, or EPROM data of an unexpected length, yields "" without
    ''' IgnoreCmd; 'K', 'P8' and 'H8°' can yield "" with IgnoreCmd set when there is nothing to
    ''' send. BlockNr selects a block of keys or a timezone slot, and timeout2 is raised for 'H' and
    ''' 'X4*'. The key cases read the xKeyBuf row chosen through KeyDevice, and DeviceTyp2 changes
    ''' the per-key mode bytes of the 'F' list.
    ''' </summary>
    Function TranslateToMifareCmd(ByVal DeviceTyp2 As String, ByVal cmd2 As String, ByVal BlockNr As Integer,
                                  ByRef IgnoreCmd As Boolean, ByRef timeout2 As Integer) As String

        ' Kept between calls. 'K' stores its capped holiday count here, so a following 'P8'
        ' numbers its vacation entries after the holidays; 'H' resets it to 0.
        Static j As Integer

        Dim cmdAddr As Byte
        Dim cmdHex As String
        Dim zw As Integer
        Dim i As Integer
        Dim k As Integer
        Dim cmd10 As String
        Dim hexBuf() As Byte

        Dim yr1 As Byte
        Dim mo1 As Byte
        Dim da1 As Byte
        Dim ho1 As Byte

        Dim st As String
        Dim et As String
        Dim d1 As Date
        Dim d2 As Date
        Dim tmin1 As Long
        Dim tmin2 As Long
        Dim tminX As Long
        Dim xx As String
        Dim cmd3 As String
        Dim cmd4 As String
        Dim zz As String
        Dim sTest As String

        Dim typ As Integer
        Dim mode As Integer
        Dim sByte1 As Integer
        Dim sByte2 As Integer
        Dim extensionParticipation As Integer
        Dim th As Integer
        Dim val1, val2, val4, val5, val6, val7, val9 As Integer

        ' The default is no payload; cases that send data set the length again.
        DOMCOM1.domcom5e.Set_DataAddr(0, -1)

        Select Case cmd2

            Case "Q" '1 byte Parameter 

                TranslateToMifareCmd = "U*"

            Case "D" ' 4 byte Parameter - Acknowlede NEW Events

                '------------------------------------ aktuelle DomConTimeInSeconds
                cmd3 = hex0LoHi(Set_DateTimeS_1970(Date.UtcNow) + 1, 8)
                ' 'D': the current UTC time as seconds since 1970, plus one, in 4 bytes low byte
                ' first.
                DOMCOM1.domcom5e.Set_DataAddr(4, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd3)
                TranslateToMifareCmd = "C4*"

            Case "L" ''1 byte Parameter - eine Zeit zone (legt Zonenbits fest!)

                ' 'L': BZO is the zone number at position BlockNr of ZZoneArray. The payload is
                ' "01", then BZO+1, then eight day-plan numbers starting at BZO*8-6, then two zero
                ' bytes: 12 bytes in all. For BZO = 1 the plan numbers are 02 to 09, the same
                ' numbers Mifare_ProgDayPlans assigns to zone 1.
                Dim BZO As Integer = ZZoneArray(BlockNr)
                Dim zc2 As Integer = BZO * 8 - 8 + 2

                cmd10 = "01"
                cmd10 = cmd10 & hex0(BZO + 1, 2)

                ' zc2 also steps during the two padding rounds, but only rounds 1 to 8 write it.
                For i = 1 To 10
                    If i > 8 Then
                        cmd10 = cmd10 & hex0(0, 2)
                    Else
                        cmd10 = cmd10 & hex0(zc2, 2)
                    End If
                    zc2 = zc2 + 1
                Next i

                ' The byte length is half the number of hex digits; this 12-byte buffer gives
                ' cmdAddr 12.
                cmdAddr = (cmd10.Length \ 2) And &HFF
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd10)


                TranslateToMifareCmd = "K4*"

            Case "K" '22 byte Parameter - 22 Zuginstransponder

                Dim anz As Integer = 22

                ' 'K': holidays come from the DOMCOM1.domcom FTag buffer, at most 22 of them.
                Dim Fanz As Int32 = DOMCOM1.domcom.FTagCount

                If Fanz > anz Then
                    Fanz = anz
                End If

                If Fanz < 1 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                ' j keeps the capped count, not the number of entries actually sent below.
                j = Fanz

                Dim cc As Int32 = 0
                cmd3 = ""
                For i = 1 To anz
                    If i > Fanz Then Exit For

                    DOMCOM1.domcom.Get_FTagBuf(i, yr1, mo1, da1, ho1)

                    ' Get_FTagBuf's four bytes are combined as year da1*100+ho1, month mo1 and day
                    ' yr1. For example yr1 = 25, mo1 = 12, da1 = 20 and ho1 = 24 give 2024-12-25.
                    d1 = DateSerial(da1 * 100 + ho1, mo1, yr1)

                    ' A holiday spans from its midnight to 23:55 the same day, the last
                    ' five-minute step before the next day.
                    d2 = DateAdd(DateInterval.Day, 1, d1)
                    d2 = DateAdd(DateInterval.Minute, -5, d2)

                    ' Start and end as five-minute steps since 1970, each in 3 bytes low byte
                    ' first.
                    st = hex0LoHi(Set_DateTimeM5_1970(d1), 6)
                    et = hex0LoHi(Set_DateTimeM5_1970(d2), 6)

                    tmin1 = DateDiff(DateInterval.Minute, Date.Now, d1)
                    tmin2 = DateDiff(DateInterval.Minute, Date.Now, d2)
                    tminX = DateDiff(DateInterval.Minute, d1, d2)

                    ' An entry is sent only when it started less than a day ago, has not yet ended
                    ' and lasts a positive time. Holidays fully in the past are dropped, and cc
                    ' keeps the numbering free of gaps.
                    If tmin1 > -24 * 60 AndAlso tmin2 > 0 AndAlso tminX > 0 Then
                        cmd3 = cmd3 & hex0(cc, 2)
                        cmd3 = cmd3 & st
                        cmd3 = cmd3 & et
                        cmd3 = cmd3 & "01"
                        cc = cc + 1
                    End If
                Next i

                If cc = 0 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                ' Payload: a count byte, then 8 bytes per entry (index, start, end, "01"). Two
                ' entries give length 1+8*2 = 17.
                zz = hex0(cc, 2)  'cmd_AnzahlZugänge
                cmdAddr = ((1 + 8 * cc) And &HFF)
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd3)
                TranslateToMifareCmd = "U4*"

            Case "P8" ' 30 byte Parameter - 15 Urlaubszeiten

                ' 'P8': up to 15 vacation periods, read as pairs of FTag entries giving the first
                ' and the last day.
                Dim anz As Integer = 15 * 2

                Dim Fanz As Int32 = DOMCOM1.domcom.FTagCount

                If Fanz > anz Then
                    Fanz = anz
                End If

                If Fanz < 1 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                Dim cc As Int32 = 0
                cmd10 = ""
                ' Index i is the first day and i+1 the last day of a period, which ends at 23:55
                ' of its last day.
                For i = 1 To anz Step 2

                    If i > Fanz Then Exit For

                    DOMCOM1.domcom.Get_FTagBuf(i, yr1, mo1, da1, ho1)

                    d1 = DateSerial(da1 * 100 + ho1, mo1, yr1)

                    DOMCOM1.domcom.Get_FTagBuf(i + 1, yr1, mo1, da1, ho1)

                    d2 = DateSerial(da1 * 100 + ho1, mo1, yr1)
                    d2 = DateAdd(DateInterval.Day, 1, d2)


                    d2 = DateAdd(DateInterval.Minute, -5, d2)

                    st = hex0LoHi(Set_DateTimeM5_1970(d1), 6)
                    et = hex0LoHi(Set_DateTimeM5_1970(d2), 6)

                    tmin1 = DateDiff(DateInterval.Minute, Date.Now, d1)
                    tmin2 = DateDiff(DateInterval.Minute, Date.Now, d2)
                    tminX = DateDiff(DateInterval.Minute, d1, d2)

                    If tmin1 > -24 * 60 AndAlso tmin2 > 0 AndAlso tminX > 0 Then
                        ' Entry numbers continue after the holiday entries: with j = 3 the first
                        ' vacation entry gets number 3.
                        cmd10 = cmd10 & hex0(j + cc, 2)
                        cmd10 = cmd10 & st
                        cmd10 = cmd10 & et
                        cmd10 = cmd10 & "01"
                        cc = cc + 1
                    End If

                Next

                If cc = 0 Then
                    IgnoreCmd = True
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                cmd4 = hex0(cc, 2)  'cmd_AnzahlZugänge
                cmdAddr = ((1 + 8 * cc) And &HFF)
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd4 & cmd10)
                TranslateToMifareCmd = "U4*"

            Case "H"  ' no parameter

                ' 'H': restarts the numbering for 'K' and 'P8' and allows the device 2200 for its
                ' answer.
                j = 0
                timeout2 = 2200
                TranslateToMifareCmd = "H4*"

            Case "G", "U°"  ' 4 byte Parameter - 20 Keys - 22 byte

                ' 'G' and 'U°': block BlockNr of up to 20 keys; BlockNr 2 covers keys 21 to 40.
                ' The loop stops at the device's key count.
                Dim anz As Int32 = 20
                anz = xDevKeyCntBuf(xdevIdx) - ((BlockNr - 1) * anz)
                If anz > 20 Then anz = 20
                Dim cc As Int32 = 0
                cmd3 = ""
                ' 8 bytes per key: the type byte, then the number as 14 hex digits, high byte
                ' first.
                For i = ((BlockNr - 1) * 20 + 1) To (((BlockNr - 1) * 20) + 20)
                    If i > xDevKeyCntBuf(xdevIdx) Then Exit For
                    typ = xKeyBuf(xdevIdx, i).tTyp
                    'CHIP-Serialnummer: 4-byte
                    cmd3 = cmd3 & hex0(typ, 2)
                    cmd3 = cmd3 & hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2)
                    cc = cc + 1
                Next

                ' Header "00" plus the key count, with length 2+8*cc; 20 keys give 162.
                zz = "00" & hex0(cc, 2)  'cmd_AnzahlZugänge
                cmdAddr = ((2 + 8 * cc) And &HFF)
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd3)
                TranslateToMifareCmd = "G4*"

            Case "F"   ' 13 byte Parameter - Einzel-Zug Cmd. 10 Keys

                ' 'F': full key-list entries for block BlockNr, 10 keys per block, 18 bytes each.
                ' An entry holds the type, the 7-byte number, the mode, a 3-byte start, a 3-byte
                ' end, the zone byte, b1 and sByte2.
                Dim anz As Int32 = 10
                anz = xDevKeyCntBuf(xdevIdx) - ((BlockNr - 1) * anz)
                If anz > 10 Then anz = 10
                Dim cc As Int32 = 0
                cmd3 = ""
                For i = ((BlockNr - 1) * 10 + 1) To (((BlockNr - 1) * 10) + 10)
                    If i > xDevKeyCntBuf(xdevIdx) Then Exit For
                    typ = xKeyBuf(xdevIdx, i).tTyp
                    ' In intelligent transmission mode, device types "2E" and "2F" receive only
                    ' keys flagged with extensionParticipation. Other keys are skipped without
                    ' being counted.
                    If PRO_TRSMODE_INTELLIGENT Then
                        Select Case DeviceTyp2
                            Case "2E", "2F"
                                If Not xKeyBuf(xdevIdx, i).extensionParticipation Then Continue For
                        End Select
                    End If

                    'CHIP-Serialnummer: 4-byte
                    cmd3 = cmd3 & hex0(typ, 2)
                    cmd3 = cmd3 & hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2)
                    mode = xKeyBuf(xdevIdx, i).tMode
                    ' extensionParticipation becomes 1 here and keeps that value for later keys of
                    ' this call. It is ORed into the &HA0 and &HE0 modes below.
                    If PRO_TRSMODE_INTELLIGENT Then
                        Select Case DeviceTyp2
                            Case "2E", "2F"
                                extensionParticipation = 1
                        End Select
                    End If

                    ' Mode byte from the key's tMode, on device types 26, 2E, 2F, 48 and 28. For
                    ' type "0C" keys, 0 maps to &H80 and 1 to &HA0 (or to &HE0 on 2E/2F in
                    ' intelligent mode), plus the extension bit. For type "00" keys, 0 maps to
                    ' &H84 and 1 to &HA0. All other values become &H80.
                    Select Case DeviceTyp2
                        Case "26", "2E", "2F", "48", "28"
                            Select Case hex0(typ, 2)
                                Case "0C"
                                    Select Case mode
                                        Case 0
                                            mode = &H80
                                        Case 1
                                            If PRO_TRSMODE_INTELLIGENT Then
                                                Select Case DeviceTyp2
                                                    Case "2E", "2F"
                                                        mode = &HE0 Or extensionParticipation
                                                    Case Else
                                                        mode = &HA0 Or extensionParticipation
                                                End Select
                                            Else
                                                mode = &HA0 Or extensionParticipation
                                            End If
                                        Case Else
                                            mode = &H80
                                    End Select
                                Case "00"
                                    Select Case mode
                                        Case 0
                                            mode = &H84
                                        Case 1
                                            mode = &HA0
                                        Case Else
                                            mode = &H80
                                    End Select
                                Case Else
                                    mode = &H80
                            End Select
                        ' Other device types keep modes &HA0 and &HC0 as stored and turn every
                        ' other value into &H80.
                        Case Else
                            Select Case mode
                                Case &HA0
                                Case &HC0
                                Case Else
                                    mode = &H80
                            End Select
                    End Select

                    cmd3 = cmd3 & hex0(mode, 2)

                    Dim s1 As Boolean = False
                    Dim zzo As Integer = xKeyBuf(xdevIdx, i).zzone

                    ' The two markers for unlimited validity map to "010000" and "FFFFFF", which
                    ' are 000001 and FFFFFF low byte first. These are the inputs for which
                    ' Build_GUxx returns exactly these numbers. s1 records the unlimited case for
                    ' the zone byte.
                    If xKeyBuf(xdevIdx, i).guVon = 101000000 AndAlso xKeyBuf(xdevIdx, i).guBis = 3112992350 Then
                        st = "010000"
                        et = "FFFFFF"
                        s1 = True
                    Else
                        ' Otherwise start and end go through DateTimeToHex6_UTC, as five-minute
                        ' steps since 1970 in UTC.
                        st = DateTimeToHex6_UTC(xKeyBuf(xdevIdx, i).guVon)
                        et = DateTimeToHex6_UTC(xKeyBuf(xdevIdx, i).guBis)
                    End If

                    cmd3 = cmd3 & st & et


                    ' b1 maps sByte1 &H40 to &HCF and &H80 to &H8F. Any other value becomes &H5F
                    ' for zone 32 and &H1F otherwise.
                    Dim b1 As Integer = xKeyBuf(xdevIdx, i).sByte1

                    Select b1
                        Case &H40
                            b1 = &HCF
                        Case &H80
                            b1 = &H8F
                        Case Else
                            If zzo = 32 Then b1 = &H5F Else b1 = &H1F
                    End Select

                    ' Zone byte th: zone 0 stays 0, and zone 32 becomes 1, or &HFF when validity
                    ' is unlimited and b1 is &H8F or &HCF. Any other zone n becomes n+1, so zone 5
                    ' is sent as 6.
                    If zzo = 0 Then

                        th = 0

                    ElseIf zzo = 32 Then

                        If s1 Then
                            If b1 = &H8F OrElse b1 = &HCF Then
                                th = &HFF
                                GoTo abc6
                            End If
                        End If

                        th = 1

                    Else
                        th = zzo + 1

                    End If
abc6:

                    ' th, b1 and sByte2 close the 18-byte entry.
                    cmd3 = cmd3 & hex0(th, 2) & hex0(b1, 2)

                    cmd3 = cmd3 & hex0(xKeyBuf(xdevIdx, i).sByte2, 2)
                    cc = cc + 1

                Next

                ' When no key is left in the block, a bare 'U*' without payload is returned
                ' instead of an empty list.
                If cc = 0 Then
                    DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                    TranslateToMifareCmd = "U*"
                    Exit Function
                End If

                ' Header: the count, then "00" and "80", with length 3+18*cc; 10 keys give 183.
                zz = hex0(cc, 2) & "0080"

                cmdAddr = ((3 + 18 * cc) And &HFF)
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd3)
                TranslateToMifareCmd = "E4*"

            ' 'V°': the same 18-byte list layout. Every key of the block is set to mode &HA2,
            ' unlimited validity "010000" to "FFFFFF", zone byte &HFF and two zero bytes.
            Case "V°"

                'prazna lista (reset listy)

                Dim anz As Int32 = 10
                Dim cc As Int32 = 0
                cmd3 = ""
                For i = ((BlockNr - 1) * 10 + 1) To (((BlockNr - 1) * 10) + 10)
                    If i > xDevKeyCntBuf(xdevIdx) Then Exit For
                    typ = xKeyBuf(xdevIdx, i).tTyp
                    'CHIP-Serialnummer: 4-byte
                    cmd3 = cmd3 & hex0(typ, 2)
                    cmd3 = cmd3 & hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2)


                    sByte1 = &HA2
                    cmd3 = cmd3 & hex0(sByte1, 2)


                    cmd3 = cmd3 & "010000FFFFFF"

                    sByte1 = &HFF
                    cmd3 = cmd3 & hex0(sByte1, 2)

                    sByte2 = &H0
                    cmd3 = cmd3 & hex0(sByte2, 2)

                    cmd3 = cmd3 & hex0(sByte2, 2)

                    cc = cc + 1

                Next

                zz = hex0(cc, 2) & "0080"

                cmdAddr = ((3 + 18 * cc) And &HFF)
                DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd3)
                TranslateToMifareCmd = "E4*"

            Case "X4*"

                ' 'X4*': passed through, with 2000 allowed for the answer.
                timeout2 = 2000
                TranslateToMifareCmd = "X4*"

            Case "T"  ' No param
                ' 'T': a 3-byte payload whose middle byte is 00 for BlockNr 0 and 01 for any other
                ' BlockNr.
                If BlockNr = 0 Then
                    cmd10 = "0A0080"
                Else
                    cmd10 = "0A0180"
                End If

                DOMCOM1.domcom5e.Set_DataAddr(3, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd10)

                TranslateToMifareCmd = "F4*"

            Case "H8°"

                ' 'H8°' has no device command and is skipped by the caller through IgnoreCmd.
                IgnoreCmd = True
                TranslateToMifareCmd = ""

            Case "U8°"  'NEW

                ' 'U8°': reads the EPROM data stored in DOMCOM1.domcom. It must be 12 bytes;
                ' otherwise "" is returned without IgnoreCmd.
                DOMCOM1.domcom.Get_EpromAddr(cmdAddr, zw)

                ReDim hexBuf(cmdAddr)

                DOMCOM1.domcom.Get_EpromHexBuf(cmdAddr, hexBuf)

                If cmdAddr <> 12 Then
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                cmdHex = ByteArrayToHexAscii(hexBuf, False)
                ' The first byte's two hex digits are dropped before the fields are cut out.
                cmd10 = Mid$(cmdHex, 3) 'Ziel- und Quell-TransportAdresse  abschneiden

                xx = Mid$(cmd10, 1, 6)
                xx = Mid$(cmd10, 7, 6)
                ' Digits 7-12 equal to "FFFFFF" give a 2-byte zero. Otherwise the value from valI
                ' goes out as 2 bytes, low byte first.
                If xx = "FFFFFF" Then
                    zz = "0000"
                Else
                    zz = hex0LoHi(valI(xx), 4)
                End If

                ' The bytes at digits 13-14 and 15-16 are swapped into sTest.
                sTest = Mid$(cmd10, 15, 2) & Mid$(cmd10, 13, 2)

                xx = Mid$(cmd10, 17, 8)

                ' 25-byte payload: six fixed bytes, sTest four times, zz four times and three
                ' fixed bytes.
                cmd4 = "00"
                cmd4 = cmd4 & "00"
                cmd4 = cmd4 & "56"
                cmd4 = cmd4 & "000000"

                cmd4 = cmd4 & sTest
                cmd4 = cmd4 & sTest
                cmd4 = cmd4 & sTest
                cmd4 = cmd4 & sTest

                cmd4 = cmd4 & zz
                cmd4 = cmd4 & zz
                cmd4 = cmd4 & zz
                cmd4 = cmd4 & zz

                cmd4 = cmd4 & "000002"

                DOMCOM1.domcom5e.Set_DataAddr(25, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd4)
                TranslateToMifareCmd = "D6*"

            Case "Q8°" ' no parameter

                DOMCOM1.domcom.Get_EpromAddr(cmdAddr, zw)
                ReDim hexBuf(cmdAddr)

                DOMCOM1.domcom.Get_EpromHexBuf(cmdAddr, hexBuf)

                ' 'Q8°': the same 12-byte EPROM requirement. A1 to A7 are the bytes after the
                ' dropped first byte.
                If cmdAddr <> 12 Then
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                cmdHex = ByteArrayToHexAscii(hexBuf, False)
                cmd10 = Mid$(cmdHex, 3) 'Ziel- und Quell-TransportAdresse  abschneiden

                Dim A1, A2, A3, A4, A5, A6, A7 As String

                A1 = Mid$(cmd10, 1, 2)
                A2 = Mid$(cmd10, 3, 2)
                A3 = Mid$(cmd10, 5, 2)
                A4 = Mid$(cmd10, 7, 2)
                A5 = Mid$(cmd10, 9, 2)
                A6 = Mid$(cmd10, 11, 2)
                A7 = Mid$(cmd10, 13, 2)

                ' Zone bytes are converted as in the 'F' list: 00 stays 0, 32 becomes 1 and n
                ' becomes n+1. A2 = "05" gives val1 = 6.
                Select Case A2
                    Case "00"
                        val1 = 0
                    Case Else
                        k = valHexStrI(A2)
                        If k = 32 Then
                            val1 = 1
                        Else
                            val1 = k + 1
                        End If
                End Select


                Select Case A4
                    Case "00"
                        val9 = 0
                    Case Else
                        k = valHexStrI(A4)
                        If k = 32 Then
                            val9 = 1
                        Else
                            val9 = k + 1
                        End If
                End Select

                ' A3 selects which of val2, val4, val5, val6 or val7 receives the converted A7.
                ' Codes 03 and 04 both go to val7, and codes 02 and 07 both go to val5; values
                ' that are not set stay 0.
                k = valHexStrI(A7)

                Select Case A3
                    Case "01"
                        If k = 32 Then
                            val4 = 1
                        Else
                            val4 = k + 1
                        End If
                    Case "02"
                        If k = 32 Then
                            val5 = 1
                        Else
                            val5 = k + 1
                        End If
                    Case "03"
                        If k = 32 Then
                            val7 = 1
                        Else
                            val7 = k + 1
                        End If
                    Case "04"
                        If k = 32 Then
                            val7 = 1
                        Else
                            val7 = k + 1
                        End If
                    Case "05"
                        If k = 32 Then
                            val6 = 1
                        Else
                            val6 = k + 1
                        End If
                    Case "06"
                        If k = 32 Then
                            val2 = 1
                        Else
                            val2 = k + 1
                        End If
                    Case "07"
                        If k = 32 Then
                            val5 = 1
                        Else
                            val5 = k + 1
                        End If
                End Select

                ' 12-byte payload: val1, val2, 00, val4, val5, val6, val7, 01, then val9 four
                ' times.
                zz = hex0(val1, 2)
                zz = zz & hex0(val2, 2)
                zz = zz & "00"
                zz = zz & hex0(val4, 2)
                zz = zz & hex0(val5, 2)
                zz = zz & hex0(val6, 2)
                zz = zz & hex0(val7, 2)
                zz = zz & "01"
                zz = zz & hex0(val9, 2)
                zz = zz & hex0(val9, 2)
                zz = zz & hex0(val9, 2)
                zz = zz & hex0(val9, 2)

                DOMCOM1.domcom5e.Set_DataAddr(12, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz)
                TranslateToMifareCmd = "A6*"

            Case "R8°"  ' no parameter

                ' 'R8°', 'M', '4³', 'V8' and 'X' translate to fixed commands with no payload or
                ' with a single zero byte.
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                TranslateToMifareCmd = "P6*"

            Case "M"  ' 1 byte Parameter - Special Card

                zz = hex0(0, 2)
                DOMCOM1.domcom5e.Set_DataAddr(1, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(zz)
                TranslateToMifareCmd = "G6*"

            Case "4³" ' no parameter

                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                TranslateToMifareCmd = "_4*"

            Case "V8" ' no parameter

                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
                TranslateToMifareCmd = "YA*"

            Case "U8"  ' no parameter

                ' 'U8': 16 bytes of EPROM data, with the first byte dropped, pass unchanged into
                ' the 'XA*' payload.
                DOMCOM1.domcom.Get_EpromAddr(cmdAddr, zw)
                ReDim hexBuf(cmdAddr)

                DOMCOM1.domcom.Get_EpromHexBuf(cmdAddr, hexBuf)

                If cmdAddr <> 16 Then
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                cmdHex = ByteArrayToHexAscii(hexBuf, False)
                cmd10 = Mid$(cmdHex, 3) 'Ziel- und Quell-TransportAdresse  abschneiden

                DOMCOM1.domcom5e.Set_DataAddr(16, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd10)
                TranslateToMifareCmd = "XA*"

            Case "X" ' no parameter

                DOMCOM1.domcom5e.Set_DataAddr(1, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf("00")
                TranslateToMifareCmd = "T6*"

            Case "3³" '

                DOMCOM1.domcom.Get_EpromAddr(cmdAddr, zw)

                ' '3³' with no EPROM data sends 'DA' with one zero byte.
                If cmdAddr = 0 Then
                    DOMCOM1.domcom5e.Set_DataAddr(1, -1)
                    DOMCOM1.domcom5e.Set_DataHexBuf("00")
                    TranslateToMifareCmd = "DA" ' no parameter
                    Exit Function
                End If

                ' Otherwise exactly 3 EPROM bytes are expected: hexBuf(1) selects the mode, and
                ' hexBuf(2) and hexBuf(3) give hours and minutes.
                If cmdAddr <> 3 Then '4 byte von EPROM müssen eingelesen werden!
                    TranslateToMifareCmd = ""
                    Exit Function
                End If

                ReDim hexBuf(cmdAddr)
                DOMCOM1.domcom.Get_EpromHexBuf(cmdAddr, hexBuf)

                ' Mode 1: record type "02" with the hours as five-minute steps. hexBuf(2) = 2
                ' gives 120\5 = 24, sent as "180000".
                If hexBuf(1) = 1 Then 'zeitzonen-filter

                    zz = hex0LoHi((hexBuf(2) * 60) \ 5, 6)
                    cmd4 = "02" & zz

                    ' 100-byte payload: one zero byte, eight copies of the 4-byte record and 67
                    ' zero bytes (134 digits).
                    cmd10 = "00"

                    For i = 1 To 8
                        cmd10 = cmd10 & cmd4
                    Next

                    cmd10 = cmd10 & StringS("0", 134)

                Else

                    ' Other modes: record type "03" with hours and minutes; 1 h 30 min gives 90\5
                    ' = 18.
                    zz = hex0LoHi(((hexBuf(2) * 60) + hexBuf(3)) \ 5, 6)
                    cmd4 = "03" & zz

                    cmd10 = "00"

                    For i = 1 To 8
                        cmd10 = cmd10 & cmd4
                    Next

                    cmd10 = cmd10 & StringS("0", 134)

                End If

                DOMCOM1.domcom5e.Set_DataAddr(100, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cmd10)
                TranslateToMifareCmd = "CA" ' 100 byte Parameter - open custom time-interval

            Case Else

                ' Unknown codes give "", and IgnoreCmd keeps its incoming value.
                TranslateToMifareCmd = ""

        End Select

    End Function

    ''' <summary>
    ''' Builds the event text through MF_EVENTS1.EreignisTextMF, which receives the function's own
    ''' return variable and LogNrELS as arguments. EreignisInfoELS gets the text.
    ''' </summary>
    Public Function TranslateFromMifareEvent(ByVal buffer() As Byte, ByRef LogNrELS As Int32, ByVal DeviceTyp2 As String, ByRef EreignisInfoELS As String, ByVal erDatum As String) As Integer

        EreignisInfoELS = MF_EVENTS1.EreignisTextMF(buffer, DeviceTyp2, TranslateFromMifareEvent, LogNrELS, erDatum)
        Exit Function

    End Function

    ''' <summary>
    ''' True when Ctrl and Shift are held and Alt is not.
    ''' </summary>
    Public Function CtrlShiftPressed() As Boolean
        Dim ki As Microsoft.VisualBasic.Devices.Keyboard = My.Computer.Keyboard
        If ki.CtrlKeyDown AndAlso ki.ShiftKeyDown AndAlso Not ki.AltKeyDown Then Return True
        ki = Nothing
        Return False
    End Function


    ''' <summary>
    ''' Converts a key validity value to the 3-byte device time. The value is formatted by
    ''' ShortDateTimeDblToDb, read as a local time, moved to UTC, counted in minutes since 1970 and
    ''' divided by 5. Example: 01:00 UTC on 1970-01-01 gives 12, sent low byte first as "0C0000".
    ''' </summary>
    Private Function DateTimeToHex6_UTC(ByVal GUxxx As Double) As String

        '---------------------------------------- ELS-Zeit! die "Minuten" von 1970

        Dim sDT As String
        Dim dt1 As Date
        Dim dZero As Date
        Dim m As Int64

        sDT = ShortDateTimeDblToDb(GUxxx)

        dZero = CDate("1970-01-01 00:00:00")

        dt1 = CDate(sDT)


        ' ToUniversalTime treats dt1 as local time, so the device receives UTC while the key table
        ' holds local values.
        dt1 = dt1.ToUniversalTime()

        ' Integer division drops a partial five-minute step, so 14 minutes give 2.
        m = DateDiff(DateInterval.Minute, dZero, dt1, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) \ 5L

        Return hex0LLoHi(m, 6)

    End Function


    ''' <summary>
    ''' Counts the first TaggedDevices entries of xDevice whose type passes IsMifareDevice, using
    ''' DeviceTyp1 when DeviceTyp2 is blank.
    ''' </summary>
    Public Function MifareDevicesInTaggedDevices(ByVal TaggedDevices As Integer) As Integer

        Dim i As Integer = 0
        Dim MifareDevices As Integer = 0
        Dim DeviceTyp As String

        For i = 1 To TaggedDevices

            DeviceTyp = xDevice(i).DeviceTyp2.Value
            If Trim(DeviceTyp) = "" Then
                DeviceTyp = xDevice(i).DeviceTyp1.Value
            End If

            If IsMifareDevice(DeviceTyp) Then
                MifareDevices = MifareDevices + 1
            End If

        Next

        Return MifareDevices

    End Function

    ''' <summary>
    ''' Device types that SetDevice_SpecialCard_01 and SetDevice_SpecialCard_08 serve with
    ''' transponder type "01" and suffix "80". IsMifareDevice accepts them too.
    ''' </summary>
    Public Function IsElsTWDevice(ByVal DeviceTyp As String) As Boolean

        Select Case DeviceTyp
            Case "26", "2D", "2E", "2F", "48", "28"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Second device family counted by IsMifareDevice. Several of these codes are mapped to relay
    ''' type "62" in Get_AliveRequest.
    ''' </summary>
    Public Function IsENiQDevice(ByVal DeviceTyp As String) As Boolean

        Select Case DeviceTyp
            Case "50", "53", "58", "5C", "62", "6D", "71"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' A type passes when either of the two family checks accepts it.
    ''' </summary>
    Public Function IsMifareDevice(ByVal DeviceTyp As String) As Boolean

        If IsElsTWDevice(DeviceTyp) Then Return True

        If IsENiQDevice(DeviceTyp) Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Transponder type codes "09" and "47" count as this transponder kind. "47" is the type the
    ''' special-card functions use for devices that IsElsTWDevice rejects.
    ''' </summary>
    Public Function IsMifareTransponder(ByVal TransponderTyp As String) As Boolean

        Select Case TransponderTyp
            Case "09", "47"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Removes block BlockNr of up to 20 keys from the device selected by KeyDevice with 'G4*',
    ''' using the same 8-byte layout as the 'G' case. With setOnBlacklist it then sends 'E4*',
    ''' listing the type "0C" keys of that block as 18-byte blocked entries; with no such key, that
    ''' list carries only its header. Returns True after the sends succeed, and the default False
    ''' when a send fails.
    ''' </summary>
    Public Function Mifare_DeleteTransponder(ByRef xdev As CONFIG.DeviceType,
                                             ByVal BlockNr As Integer,
                                             ByVal DisableTcpEvents As Boolean,
                                             ByVal setOnBlacklist As Boolean) As Boolean

        Dim i As Integer

        Dim anz As Integer = 20
        anz = xDevKeyCntBuf(xdevIdx) - ((BlockNr - 1) * anz)
        If anz > 20 Then anz = 20

        Dim typ As Integer

        Dim cc As Integer = 0
        Dim cmd3 As String = ""
        Dim sByte1 As Integer
        Dim sByte2 As Integer

        Dim cc2 As Integer = 0
        Dim cmd4 As String = ""
        Dim mode As Int32


        ' Keys come from xKeyBuf at the module-level xdevIdx set through KeyDevice, not from xdev.
        For i = (((BlockNr - 1) * 20) + 1) To (((BlockNr - 1) * 20) + 20)
            If i > xDevKeyCntBuf(xdevIdx) Then Exit For

            typ = xKeyBuf(xdevIdx, i).tTyp
            cmd3 = cmd3 & hex0(typ, 2)
            cmd3 = cmd3 & hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2)


            cc = cc + 1

            mode = xKeyBuf(xdevIdx, i).tMode

            'Key auf die Blackliste?

            Select Case hex0(typ, 2)
                Case "0C"

                    ' tMode 1 gives blocked mode &HA2, and any other value gives &H82.
                    If mode = 1 Then
                        mode = &HA2
                    Else
                        mode = &H82
                    End If

                    cmd4 = cmd4 & hex0(typ, 2)
                    cmd4 = cmd4 & hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2)

                    cmd4 = cmd4 & hex0(mode, 2)

                    ' Validity "010000" to "020000", the first two five-minute steps after 1970,
                    ' followed by zone byte 00, b1 00 and sByte2 00.
                    cmd4 = cmd4 & "010000"
                    cmd4 = cmd4 & "020000"

                    sByte1 = &H0
                    cmd4 = cmd4 & hex0(sByte1, 2)

                    sByte2 = &H0
                    cmd4 = cmd4 & hex0(sByte2, 2)

                    sByte2 = &H0
                    cmd4 = cmd4 & hex0(sByte2, 2)

                    cc2 = cc2 + 1

            End Select

        Next

        Dim retinfo As String = ""

        ' Same header and length rule as the 'G' case: "00", the count, and length 2+8*cc.
        Dim zz As String = "00" & hex0(cc, 2)
        Dim cmdAddr As Byte = ((2 + 8 * cc) And &HFF)

        DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd3)

        ' When the delete fails, the blacklist step is not attempted.
        If Not DOMCOM1.Send_DomCom(xdev, "G4*", TriState.UseDefault, 2, retinfo, DisableTcpEvents) Then Exit Function

        If setOnBlacklist Then

            retinfo = ""


            ' Header of the count, "00" and "80", with length 3+18*cc2, as in the 'F' list.
            zz = hex0(cc2, 2) & "0080"

            cmdAddr = ((3 + 18 * cc2) And &HFF)
            DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(zz & cmd4)

            If Not DOMCOM1.Send_DomCom(xdev, "E4*", TriState.UseDefault, 2, retinfo, DisableTcpEvents) Then Exit Function

        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True as soon as one key of block BlockNr, on the device chosen by KeyDevice, has a
    ''' blacklist entry. Only the type and the first 8 of the 14 number digits are looked up.
    ''' </summary>
    Public Function Mifare_IsOnBlackList(ByRef xdev As CONFIG.DeviceType,
                                             ByVal BlockNr As Integer,
                                             ByVal DisableTcpEvents As Boolean,
                                             ByVal setOnBlacklist As Boolean) As Boolean

        Dim i As Integer

        Dim anz As Integer = 20
        anz = xDevKeyCntBuf(xdevIdx) - ((BlockNr - 1) * anz)
        If anz > 20 Then anz = 20

        For i = (((BlockNr - 1) * 20) + 1) To (((BlockNr - 1) * 20) + 20)
            If i > xDevKeyCntBuf(xdevIdx) Then Exit For

            Dim TransponderTyp As String = hex0(xKeyBuf(xdevIdx, i).tTyp, 2)
            ' The number is formatted as 14 digits, high byte first, and Substring(0, 8) keeps its
            ' leading 8 digits.
            Dim TransponderSNr As String = hex0L(xKeyBuf(xdevIdx, i).tNumL, 16 - 2).Substring(0, 8)

            ' Get_BlacklistEntry signals a hit with a result of 0 or more.
            If WSQLLINE.Get_BlacklistEntry(TransponderTyp, TransponderSNr) >= 0 Then Return True

        Next

        Return False

    End Function

    ''' <summary>
    ''' Sends one 'P4*' per zone listed in ZZoneArray, so Fill_ZZoneMinuten15 must have run first.
    ''' Device types that fail IsMifareDevice return True without sending. A failed send returns
    ''' False and leaves the later zones unsent.
    ''' </summary>
    Public Function Mifare_ProgDayPlans(ByRef xdev As CONFIG.DeviceType,
                                         ByVal DisableTcpEvents As Boolean) As Boolean

        Dim cmd10 As String

        Dim DeviceTyp As String = xdev.DeviceTyp2.Value
        If Trim(DeviceTyp) = "" Then DeviceTyp = xdev.DeviceTyp1.Value
        If Not IsMifareDevice(DeviceTyp) Then Return True


        'Zeitzonen durchlaufen!!! . . .
        Dim retinfo As String = ""

        Dim cmdAddr As Int32
        Dim z As Int32
        Dim zz As Integer
        Dim zc1 As Integer
        Dim zc2 As Integer
        Dim zc3 As Integer
        Dim zc4 As Integer
        Dim tag As Integer

        ' ZZoneArray(0) is the zone count, and entries 1 onward are the zone numbers.
        For zz = 1 To ZZoneArray(0)
            tag = ZZoneArray(zz)
            ' Plan numbers for zone tag start at tag*8-6, because zc2 is raised before use; zone 1
            ' gets plans 2 to 9.
            zc2 = tag * 8 - 7
            cmd10 = "08"
            retinfo = ""

            For zc4 = 1 To 8
                zc2 = zc2 + 1
                ' 13 bytes per day: the plan number, then 12 bytes holding 96 quarter-hour bits.
                retinfo = retinfo & hex0(zc2, 2)
                For zc3 = 1 To 12
                    zc1 = ZZoneMinuten15(tag, zc4, zc3)

                    retinfo = retinfo & hex0(zc1, 2)
                Next zc3
            Next zc4

            ' Length: 1 + 8*13 = 105 bytes.
            z = Len(cmd10 & retinfo) \ 2
            cmdAddr = (z And &HFF)

            Dim xretinfo As String = ""

            DOMCOM1.domcom5e.Set_DataAddr(cmdAddr, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(cmd10 & retinfo)

            If Not DOMCOM1.Send_DomCom(xdev, "P4*", TriState.UseDefault, 2, xretinfo, DisableTcpEvents) Then Exit Function

        Next

        Return True

    End Function

    ''' <summary>
    ''' Sends 'X4*' with no payload and TriState.True; returns True when the send succeeds.
    ''' </summary>
    Public Function Mifare_DeleteFeiertage(ByRef xdev As CONFIG.DeviceType,
                                           ByVal DisableTcpEvents As Boolean) As Boolean

        Dim retinfo As String = ""
        DOMCOM1.domcom5e.Set_DataAddr(0, -1)

        If Not DOMCOM1.Send_DomCom(xdev, "X4*", TriState.True, 2, retinfo, DisableTcpEvents) Then Exit Function

        Return True

    End Function

    ''' <summary>
    ''' Prepares the holiday data for the device's calendar and sends the internal code 'K', the
    ''' code handled by the 'K' case of TranslateToMifareCmd. A failed preparation sets DbError;
    ''' either failure returns the default False.
    ''' </summary>
    Public Function Mifare_ProgFeiertage(ByRef xdev As CONFIG.DeviceType,
                                         ByVal DisableTcpEvents As Boolean,
                                         ByRef DbError As Boolean) As Boolean


        ' Select Case True runs the first case whose expression is true, so Prepare_Feiertage is
        ' called before anything is sent.
        Select Case True

            Case Not Prepare_Feiertage(xdev.FTagKalenderNr)

                DbError = True

            Case Else

                Dim retinfo As String = ""
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)

                ' Exit Select on a send failure skips Return True and leaves the default False.
                If Not DOMCOM1.Send_DomCom(xdev, "K", TriState.True, 2, retinfo, DisableTcpEvents) Then Exit Select

                Return True

        End Select

    End Function

    ''' <summary>
    ''' Same flow as Mifare_ProgFeiertage, for vacation periods, with Prepare_Ferien and the
    ''' internal code 'P8'.
    ''' </summary>
    Public Function Mifare_ProgFerien(ByRef xdev As CONFIG.DeviceType,
                                      ByVal DisableTcpEvents As Boolean,
                                      ByRef DbError As Boolean) As Boolean

        Select Case True

            Case Not Prepare_Ferien(xdev.FTagKalenderNr)

                DbError = True

            Case Else

                Dim retinfo As String = ""
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)

                If Not DOMCOM1.Send_DomCom(xdev, "P8", TriState.True, 2, retinfo, DisableTcpEvents) Then Exit Select

                Return True

        End Select

    End Function

    ''' <summary>
    ''' Sends the 32-byte timezone table from Get_UTC_TimezoneInfo with 'GA*'. On success it stamps
    ''' Devices.DX_T2 with the current time if that field is still empty. When the table cannot be
    ''' built, the function returns True without sending; a send or database failure returns False,
    ''' with DbError set for database failures.
    ''' </summary>
    Public Function Mifare_ProgTimezoneInfo(ByRef xdev As CONFIG.DeviceType,
                                            ByVal DisableTcpEvents As Boolean,
                                            ByRef DbError As Boolean) As Boolean

        Dim retinfo As String = ""
        Dim dErr As Boolean
        Dim sd As String = Get_UTC_TimezoneInfo(dErr)

        Select Case True

            Case dErr

                Return True

            Case Else

                ' 32 bytes, matching the 64 hex digits that Get_UTC_TimezoneInfo returns.
                DOMCOM1.domcom5e.Set_DataAddr(32, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(sd)

                If Not DOMCOM1.Send_DomCom(xdev, "GA*", TriState.UseDefault, 2, retinfo, DisableTcpEvents) Then Exit Select

                Dim sField As String = "DX_T2"

                Dim sfeld As String = DEVICE1.Get_DeviceFieldX(xdev.DeviceNr, sField, DbError)

                If DbError Then Exit Select

                ' The timestamp is written once; a filled DX_T2 is kept.
                If sfeld = "" Then

                    Dim fe As String = DateToDateTimeDB(System.DateTime.Now)

                    If Not PROTECTOR.UpdateX_DeviceFeldX(xdev.DeviceNr, sField, fe, True) Then
                        DbError = True
                        Exit Select
                    End If

                End If

                Return True


        End Select

    End Function


    ''' <summary>
    ''' Turns a 3-byte device time (six hex digits, high byte first) into the key-table number whose
    ''' decimal digits read day, month, two-digit year, hour and minute. "000001" and "FFFFFF" are
    ''' fixed markers, and 0 has its own value. Example: "5040C0" is 5259456 steps, or 26297280
    ''' minutes, which is 2020-01-01 00:00 and gives 101200000.
    ''' </summary>
    Function Build_GUxx(ByVal GUxxxHiLo As String) As Double

        Dim secs As Int32
        Dim da As Int32
        Dim mo As Int32
        Dim yr As Int32
        Dim ho As Int32
        Dim mi As Int32
        Dim ds As String

        '&HFFFFFF  9 Jahre 9 Tage
        '16.777.215 minuten
        '&H000001  1 Minute

        If GUxxxHiLo = "000001" Then
            ' Fixed results for the markers; DateTimeToHex6_UTC maps these two numbers back to the
            ' markers.
            Build_GUxx = CDbl("0101000000")
            Exit Function
        End If

        If GUxxxHiLo = "FFFFFF" Then
            Build_GUxx = CDbl("3112992350")
            Exit Function
        End If

        ' secs holds minutes: the five-minute steps times 5.
        secs = ONLINE1.valHexStrI(GUxxxHiLo)
        secs = secs * 5

        If secs = 0 Then

            Build_GUxx = CDbl("0101030000")
            Exit Function
        Else

            ' The minutes are added to 1970-01-01 with no time-zone conversion, so the digits show
            ' UTC.
            Dim dt1 As Date = CDate("1970-01-01 00:00:00")

            Dim dt2 As Date = dt1.AddMinutes(secs)

            da = dt2.Day
            mo = dt2.Month
            ' Two-digit year; dates before 2000 give a negative value.
            yr = dt2.Year - 2000 '2020 - 2000 = 20
            ho = dt2.Hour
            mi = dt2.Minute

            ' The day's leading zero is lost when the string becomes a Double, so "0101200000"
            ' becomes 101200000.
            ds = ONLINE1.str0(da, 2) & ONLINE1.str0(mo, 2) & ONLINE1.str0(yr, 2) & ONLINE1.str0(ho, 2) & ONLINE1.str0(mi, 2)

            Build_GUxx = CDbl(ds)
            Exit Function

        End If

    End Function


    ''' <summary>
    ''' Turns hex text into a string with one character per byte, so "4142" gives "AB". Empty input
    ''' gives "", and text of odd length is returned unchanged.
    ''' </summary>
    Public Function Hex2StringToString(ByVal h2 As String) As String

        Dim s1 As String = ""
        Dim x1 As String
        Dim xs As Integer
        Dim b1 As Byte
        Dim i As Integer

        xs = Len(h2)

        If xs = 0 Then
            Hex2StringToString = ""
            Exit Function
        End If

        If xs Mod 2 = 1 Then
            Hex2StringToString = h2
            Exit Function
        End If

        For i = 1 To xs Step 2

            x1 = Mid$(h2, i, 2)

            ' Chr maps a byte above 127 through the current code page.
            b1 = CByte("&H" & x1)

            s1 = s1 & Chr(b1)

        Next

        Hex2StringToString = s1

    End Function

    ''' <summary>
    ''' Same conversion as Hex2StringToString, but empty or odd-length input gives "", and the
    ''' result passes through AsciiStr.
    ''' </summary>
    Public Function Hex2AsciiStr(ByVal s1 As String) As String

        Dim l = Len(s1)
        Dim i As Integer
        Dim j As Integer
        Dim s2 As String
        Dim b1 As Byte

        If l = 0 Or l Mod 2 = 1 Then
            Hex2AsciiStr = ""
            Exit Function
        End If

        ' s2 is pre-filled with "?" so that Mid$ can overwrite it in place, one character per
        ' byte.
        s2 = StringS("?", l \ 2)

        For i = 1 To l Step 2
            b1 = valHexStrB(Mid$(s1, i, 2))
            j = j + 1
            Mid$(s2, j, 1) = Chr(b1)
        Next

        Hex2AsciiStr = AsciiStr(s2)

    End Function

    ''' <summary>
    ''' Writes each byte as two hex digits: {1, 255} gives "01FF", or "01.FF" with InsertDots. No
    ''' dot follows the last byte.
    ''' </summary>
    Public Function ByteArrayToHexAscii(ByVal bData() As Byte, ByVal InsertDots As Boolean) As String

        With New StringBuilder
            Dim c As Int32
            Dim i As Int32
            For i = 0 To bData.Length - 1
                c = bData(i)    'Byte auslesen
                .Append(hex0(c, 2))    'Nummer in Hex-Format!!
                If InsertDots AndAlso (i < bData.Length - 1) Then .Append(".")
            Next
            Return .ToString
        End With

    End Function


    ''' <summary>
    ''' Right-aligns the decimal text of v in a field of anz characters, at least 1; strS(7, 3)
    ''' gives "  7". Longer text is returned in full.
    ''' </summary>
    Function strS(ByVal v As Integer, ByVal anz As Integer) As String

        Dim s1 As String

        If anz < 1 Then anz = 1

        s1 = v

        If Len(s1) >= anz Then
            strS = s1
        Else
            strS = Right((StringS(" ", anz) & s1), anz)
        End If

    End Function

    ''' <summary>
    ''' Reinterprets a negative Integer as unsigned by adding 2^32, so -1 gives 4294967295.
    ''' </summary>
    Function CIntUInt32(ByVal i As Integer) As UInt32

        If i >= 0 Then
            CIntUInt32 = i
        Else
            CIntUInt32 = &H100000000& + i
        End If

    End Function



    '************************************************************************
    Function valHexStrLoHiL(ByVal hxLoHi As String) As Long
        ' Parses hex text given low byte first: "0A000000" gives 10.
        valHexStrLoHiL = valHexStrL(HexStringHiLo(hxLoHi))
    End Function

    ''' <summary>
    ''' Parses hex text as a Long through the "&amp;H" prefix. On a conversion error the result is
    ''' 0, and a debug message appears unless v was empty.
    ''' </summary>
    Function valHexStrL(ByVal v As String) As Long
        Dim x As String
        Dim l1 As Long
        On Error GoTo abc

        x = "&H" & v
        l1 = CLng(x)
abc9:
        valHexStrL = l1
        Exit Function

abc:
        If v = "" Then Resume abc9
        If DebugOn Then MsgBox1(using1S("Overflow in function valHexStrL(#)", v), MsgBoxStyle.Exclamation, "")
        Resume abc9

    End Function

    ''' <summary>
    ''' Writes x as stellen hex digits with the byte order reversed. hex0LoHi(300, 6) pads "12C" to
    ''' "00012C" and returns "2C0100"; digits beyond stellen are cut off.
    ''' </summary>
    Public Function hex0LoHi(ByVal x As Integer, ByVal stellen As Integer) As String

        Dim s2 As String
        Dim s3 As String
        Dim i As Integer

        s3 = StringS("0", stellen) & Hex$(x)
        s2 = Right$(s3, stellen)
        s3 = ""

        ' Byte pairs are taken from the end, so stellen is expected to be even.
        For i = Len(s2) - 1 To 1 Step -2
            s3 = s3 & Mid$(s2, i, 2)
        Next

        hex0LoHi = s3

    End Function

    ''' <summary>
    ''' Long version of hex0LoHi, with the same padding, truncation and reversal.
    ''' </summary>
    Public Function hex0LLoHi(ByVal x As Long, ByVal stellen As Integer) As String

        Dim s2 As String
        Dim s3 As String
        Dim i As Integer

        s3 = StringS("0", stellen) & Hex$(x)
        s2 = Right$(s3, stellen)
        s3 = ""

        For i = Len(s2) - 1 To 1 Step -2
            s3 = s3 & Mid$(s2, i, 2)
        Next

        hex0LLoHi = s3

    End Function

    ''' <summary>
    ''' Wraps valH8ILoHi in a Double, keeping its signed result.
    ''' </summary>
    Function valH8DLoHi_Int(ByVal v As String) As Double

        valH8DLoHi_Int = valH8ILoHi(v)

    End Function

    ''' <summary>
    ''' Unsigned variant: the Long from valH8LLoHi is masked to its low 32 bits.
    ''' </summary>
    Function valH8DLoHi_UInt(ByVal v As String) As Double

        valH8DLoHi_UInt = valH8LLoHi(v) And &HFFFFFFFF

    End Function

    ''' <summary>
    ''' Reads two bytes low byte first: "3412" gives &amp;H1234 = 4660.
    ''' </summary>
    Public Function valH4LoHi(ByVal retinfo As String) As Int32

        Dim xInfo(1) As Byte
        Dim ptr As Int32
        Dim j As Int32


        ptr = 1
        For j = 0 To 1
            xInfo(j) = valHexStrB(Mid$(retinfo, ptr, 2))
            ptr = ptr + 2
        Next

        valH4LoHi = xInfo(1) * &H100 + xInfo(0)

    End Function

    ''' <summary>
    ''' Reverses the four byte pairs of an 8-digit text and parses it with valHexStrI, so "0A000000"
    ''' gives 10.
    ''' </summary>
    Public Function valH8LoHi(ByVal retinfo As String) As Int32

        Dim sHex As String = ""
        Dim i As Integer


        For i = 7 To 1 Step -2
            sHex = sHex & Mid$(retinfo, i, 2)
        Next

        valH8LoHi = valHexStrI(sHex)

    End Function

    ''' <summary>
    ''' Reverses the order of the byte pairs, so "0A0B0C" gives "0C0B0A". Empty or odd-length text
    ''' is returned as is.
    ''' </summary>
    Public Function HexStringHiLo(ByVal hx2 As String) As String

        Dim s2 As String = ""
        Dim i As Integer
        Dim l As Integer

        l = hx2.Length
        If (l Mod 2 = 1) OrElse l = 0 Then
            Return hx2
        End If

        l = l - 1

        For i = l To 1 Step -2
            s2 = s2 & Mid$(hx2, i, 2)
        Next

        Return s2

    End Function

    ''' <summary>
    ''' Reads 4 bytes low byte first as an Int32. The text is parsed as written, re-encoded with
    ''' reversed bytes by hex0LoHi, and parsed again. Example: "0A000000" is &amp;H0A000000,
    ''' re-encoded as "0000000A", giving 10.
    ''' </summary>
    Public Function valH8ILoHi(ByVal v As String) As Int32
        Dim i As Int32
        Dim s1 As String
        Dim l1 As Long

        i = valHexStrI(v)
        v = hex0LoHi(i, 8)

        On Error GoTo abc
        s1 = "&H" & v
        l1 = CLng(s1)
        ' Values above &H7FFFFFFF are reparsed through Val, and the final mask keeps the low 32
        ' bits.
        If l1 > &H7FFFFFFF Then l1 = Val(s1)
abc9:
        On Error GoTo 0
        valH8ILoHi = l1 And &HFFFFFFFF
        Exit Function

abc:
        If v = "" Then Resume abc9
        If DebugOn Then MsgBox1(using1S("Overflow in function valH8ILoHi(#)", v), MsgBoxStyle.Exclamation, "")
        Resume abc9

    End Function

    ''' <summary>
    ''' Long variant of valH8ILoHi, re-encoding through hex0LLoHi, without the final 32-bit mask.
    ''' </summary>
    Function valH8LLoHi(ByVal v As String) As Long

        Dim s1 As String
        Dim l1 As Long

        l1 = valHexStrL(v)
        v = hex0LLoHi(l1, 8)

        On Error GoTo abc
        s1 = "&H" & v
        l1 = CLng(s1)
abc9:
        On Error GoTo 0
        valH8LLoHi = l1
        Exit Function

abc:
        If v = "" Then Resume abc9
        If DebugOn Then MsgBox1(using1S("Overflow in function valH8LLoHi(#)", v), MsgBoxStyle.Exclamation, "")
        Resume abc9

    End Function

    ''' <summary>
    ''' Reinterprets an unsigned 32-bit value as signed two's complement: &amp;HFFFFFFFF gives -1,
    ''' and &amp;H80000000 gives -2147483648.
    ''' </summary>
    Public Function CUInt32Int(ByVal dw As UInt32) As Int32

        Dim i As Int32
        Dim j As Int32


        If dw < &H80000000L Then
            CUInt32Int = dw
        Else
            ' The minimum is built as -2147483647 - 1 because 2147483648 does not fit an Int32.
            If dw = &H80000000L Then
                j = -2147483647
                j = j - 1
                CUInt32Int = j
            Else
                i = &H100000000& - dw
                CUInt32Int = 0 - i
            End If
        End If

    End Function

    ''' <summary>
    ''' One byte per character, the character code masked to 8 bits. An empty string gives a
    ''' zero-length array.
    ''' </summary>
    Public Function StringToByteArray(ByVal s As String) As Byte()

        Dim b1(-1) As Byte
        Dim l1 As Integer
        Dim i As Integer

        l1 = s.Length

        If l1 = 0 Then
            Return b1
        End If

        ReDim b1(l1 - 1)

        For i = 1 To l1
            b1(i - 1) = (Asc(Mid$(s, i, 1)) And &HFF)
        Next

        Return b1

    End Function

    ''' <summary>
    ''' Formats seconds since 1970 as "yyyy-MM-dd HH:mm:ss", so 86400 gives "1970-01-02 00:00:00".
    ''' Negative input counts as 0.
    ''' </summary>
    Public Function Get_DbDateTimeS_1970(ByVal SecondsSince1970 As Double) As String
        'ab 29.09.2015 i := 0 falls negativ

        If SecondsSince1970 < 0 Then SecondsSince1970 = 0
        Dim i As Double
        Dim dt1 As Date = New DateTime(1970, 1, 1, 0, 0, 0)
        Dim dt2 As Date
        Dim dY, dM, dD As String
        Dim dH, dI, dS As String

        ' Large values are added in at most two steps of up to 2147483647 seconds each, and
        ' anything beyond twice that is capped.
        If SecondsSince1970 >= 2147483648.0# Then
            i = 2147483647.0#
            dt2 = DateAdd(DateInterval.Second, i, dt1)

            i = SecondsSince1970 - i
            If i >= 2147483648.0# Then i = 2147483647.0#
            dt2 = DateAdd(DateInterval.Second, i, dt2)
        Else
            dt2 = DateAdd(DateInterval.Second, SecondsSince1970, dt1)
        End If

        dY = str0(dt2.Year, 4)
        dM = str0(dt2.Month, 2)
        dD = str0(dt2.Day, 2)
        dH = str0(dt2.Hour, 2)
        dI = str0(dt2.Minute, 2)
        dS = str0(dt2.Second, 2)

        Return dY & "-" & dM & "-" & dD & " " & dH & ":" & dI & ":" & dS

    End Function

    ''' <summary>
    ''' Same conversion as Get_DbDateTimeS_1970, formatted as the weekday followed by "dd.MM.yyyy
    ''' HH:mm:ss".
    ''' </summary>
    Public Function Get_DateTimeS_1970(ByVal SecondsSince1970 As Double) As String

        'ab 29.09.2015 i := 0 falls negativ

        If SecondsSince1970 < 0 Then SecondsSince1970 = 0

        Dim i As Double
        Dim dt1 As Date = New DateTime(1970, 1, 1, 0, 0, 0)
        Dim dt2 As Date
        Dim dw As Integer
        Dim dWt As String
        Dim dD, dM, dY As String
        Dim dH, dI, dS As String

        If SecondsSince1970 >= 2147483648.0# Then
            i = 2147483647.0#
            dt2 = DateAdd(DateInterval.Second, i, dt1)

            i = SecondsSince1970 - i
            If i >= 2147483648.0# Then i = 2147483647.0#
            dt2 = DateAdd(DateInterval.Second, i, dt2)
        Else
            dt2 = DateAdd(DateInterval.Second, SecondsSince1970, dt1)
        End If

        ' Weekday with Monday as day 1, so wtag(0) names Monday.
        dw = Weekday(dt2, FirstDayOfWeek.Monday)

        dWt = wtag(dw - 1)

        dD = str0(dt2.Day, 2)
        dM = str0(dt2.Month, 2)
        dY = str0(dt2.Year, 4)
        dH = str0(dt2.Hour, 2)
        dI = str0(dt2.Minute, 2)
        dS = str0(dt2.Second, 2)


        Return dWt & " " & dD & "." & dM & "." & dY & " " & dH & ":" & dI & ":" & dS

    End Function

    ''' <summary>
    ''' Five-minute steps since 1970, the unit of the 3-byte device times; times before 1970 give 0.
    ''' Example: 00:12 on 1970-01-01 gives 12\5 = 2.
    ''' </summary>
    Public Function Set_DateTimeM5_1970(ByVal dt As Date) As Integer '2147483647

        'ab 29.09.2015 i := 0 falls negativ
        Dim dt1 As Date = CDate("1970-01-01 00:00:00")
        Dim i As Long = DateDiff(DateInterval.Minute, dt1, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        If i < 0 Then Return 0

        i = i \ 5

        Return CInt(i And &HFFFFFFFF)

    End Function

    ''' <summary>
    ''' Seconds since 1970 as an Int32; times before 1970 give 0.
    ''' </summary>
    Public Function Set_DateTimeS_1970(ByVal dt As Date) As Integer '2147483647

        'ab 29.09.2015 i := 0 falls negativ
        Dim dt1 As Date = CDate("1970-01-01 00:00:00")

        Dim i As Long = DateDiff(DateInterval.Second, dt1, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        If i < 0 Then Return 0

        ' Values of 2^31 and above wrap to a negative Int32 with the same 32 bits, so hex0LoHi
        ' still writes the same 8 digits. For example 2147483648 becomes -2147483648.
        Return CInt(((i And &HFFFFFFFFL) Xor &H80000000L) - &H80000000L)

    End Function


    ''' <summary>
    ''' Turns a version reply into display text. 8 digits are the version itself; 16 digits add a
    ''' CRC in digits 9-16, low byte first; 66 digits go to Build_Version66; other lengths are
    ''' returned unchanged. iRev and iCRC are reset to 0 first.
    ''' </summary>
    Function Build_Version(ByVal retinfo As String, ByRef iRev As Integer, ByRef iCRC As Integer) As String

        Dim v1 As String
        Dim v2 As String
        Dim v3 As String
        Dim v4 As String

        iRev = 0
        iCRC = 0

        Select Case Len(retinfo)

            Case 8

                v4 = retinfo
            Case 16

                v4 = Mid$(retinfo, 1, 8)
                iCRC = valH8ILoHi(Mid$(retinfo, 9))

            Case 66

                Build_Version = Build_Version66(retinfo, iRev, iCRC)
                Exit Function

            Case Else

                Build_Version = retinfo
                Exit Function

        End Select

        ' Digit 7 is the major and digit 8 the minor version, followed by digits 1-2, 3-4 and 5-6
        ' in that order. "31122454" gives "V5.4 - 31.12.24".
        v3 = Mid$(v4, 1, 2)
        v2 = Mid$(v4, 3, 2)
        v1 = Mid$(v4, 5, 2)
        Dim vmaj As String = Mid$(v4, 7, 1)
        Dim vmin As String = Mid$(v4, 8, 1)

        Build_Version = "V" & vmaj & "." & vmin & " - " & v3 & "." & v2 & "." & v1

    End Function


    ''' <summary>
    ''' Reads the 33-byte version block. It holds version bytes, a build date and time, a revision
    ''' (4 bytes, returned in iRev), a second date and time, several single-byte fields, and a CRC
    ''' in the last 8 digits (returned in iCRC). The returned text is the short form
    ''' "V&lt;major&gt;.&lt;minor&gt; - MM.DD.YY".
    ''' </summary>
    Private Function Build_Version66(ByVal retinfo As String, ByRef iRev As Integer, ByRef iCRC As Integer) As String

        Dim v1 As String
        Dim v2 As String
        Dim v3 As String
        Dim v4 As String

        Dim CPU_DTYP As Integer
        Dim yj As String

        Dim DD As String
        Dim MM As String
        Dim hh As String
        Dim mi As String
        Dim SS As String
        Dim FSER_KAT As String
        Dim BOARD_PARAM As String

        Dim yj2 As String
        Dim DD2 As String
        Dim MM2 As String
        Dim hh2 As String
        Dim mi2 As String
        Dim SS2 As String
        Dim FSER_TYP As String
        Dim CUSTOM_ID As String
        Dim TM As Integer
        Dim VV As Integer

        If Len(retinfo) <> 66 Then
            Build_Version66 = retinfo
            Exit Function
        End If

        v1 = valHexStrI(Mid$(retinfo, 1, 2))
        v2 = valHexStrI(Mid$(retinfo, 3, 2))
        CPU_DTYP = valHexStrI(Mid$(retinfo, 5, 2))

        ' Years are 2-byte values, low byte first: "E807" gives 2024.
        yj = valH4LoHi(Mid$(retinfo, 7, 4))

        DD = str0(valHexStrI(Mid$(retinfo, 11, 2)), 2)
        MM = str0(valHexStrI(Mid$(retinfo, 13, 2)), 2)
        hh = str0(valHexStrI(Mid$(retinfo, 15, 2)), 2)
        mi = str0(valHexStrI(Mid$(retinfo, 17, 2)), 2)
        SS = str0(valHexStrI(Mid$(retinfo, 19, 2)), 2)

        FSER_KAT = valHexStrI(Mid$(retinfo, 21, 2))
        BOARD_PARAM = valH4LoHi(Mid$(retinfo, 23, 4))

        iRev = valH8ILoHi(Mid$(retinfo, 27, 8))

        yj2 = valH4LoHi(Mid$(retinfo, 35, 4))

        DD2 = str0(valHexStrI(Mid$(retinfo, 39, 2)), 2)
        MM2 = str0(valHexStrI(Mid$(retinfo, 41, 2)), 2)
        hh2 = str0(valHexStrI(Mid$(retinfo, 43, 2)), 2)
        mi2 = str0(valHexStrI(Mid$(retinfo, 45, 2)), 2)
        SS2 = str0(valHexStrI(Mid$(retinfo, 47, 2)), 2)

        FSER_TYP = valHexStrI(Mid$(retinfo, 49, 2))
        CUSTOM_ID = valH4LoHi(Mid$(retinfo, 51, 4))
        TM = valHexStrI(Mid$(retinfo, 55, 2))
        VV = valHexStrI(Mid$(retinfo, 57, 2))

        iCRC = valH8ILoHi(Mid$(retinfo, 59))


        v4 = "V" & v1 & "." & v2 & " - " & MM & "." & DD & "." & yj & " " & hh & ":" & mi & " / "
        v4 = v4 & "r" & iRev & " - " & MM2 & "." & DD2 & "." & yj2 & " " & hh2 & ":" & mi2
        v4 = v4 & " / CRC-32=" & hex0(iCRC, 8)

        v3 = Mid$(yj, 3, 2)

        ' v3 takes characters 3-4 of the four-digit year, so 2024 shows as "24". Version 1.2 built
        ' on 15 March 2024 yields "V1.2 - 03.15.24".
        Build_Version66 = "V" & v1 & "." & v2 & " - " & MM & "." & DD & "." & v3

    End Function

    ''' <summary>
    ''' Builds the quarter-hour bitmaps of timezones from table Zeitzonen. ZeitzonenNr -1 reloads
    ''' zones 1 to 31, a number from 1 to 31 reloads that zone, and anything else returns 0 and
    ''' changes nothing. ZZoneArray is cleared and then lists the zones read, with the count in
    ''' ZZoneArray(0), which is also the return value. Day rows 1-7 come from ZeitenString and row 8
    ''' from ZeitenString2, three intervals each.
    ''' </summary>
    Public Function Fill_ZZoneMinuten15(ByVal ZeitzonenNr As Integer) As Integer

        'jetzt wird gerechnet und verglichen
        Dim xstrQry As String
        Dim xBuf(,) As String
        Dim xFrstStrt As Boolean
        Dim xMoreDataFlag As Boolean

        Dim z1Start As String
        Dim z2Start As String
        Dim xStart As String
        Dim xEnd As String
        Dim i As Int32, j As Int32
        Dim z1 As Integer, z2 As Integer, z3 As Integer, z5 As Integer, z6 As Integer
        Dim ib As Integer
        Dim ab As Integer
        Dim v1 As Integer
        Dim v2 As Integer
        Dim z2Cnt As Integer
        Dim yuj As Int32
        Dim zz As Integer
        Dim ye As Int32
        Dim zr As Int32

        Dim ps As Int32 = 1
        Dim pz As String
        Dim po As String
        Dim dRows As Int32
        Dim dFields As Int32

        If ZeitzonenNr = -1 Then
            Array.Clear(ZZoneMinuten15, 0, ZZoneMinuten15.Length)
            pz = "where ZeitzonenNr between 1 and 31"
            dRows = 31
        ElseIf ZeitzonenNr < 1 Or ZeitzonenNr > 31 Then
            ' Out-of-range numbers leave both arrays untouched.
            Exit Function
        Else
            For i = 1 To 8
                For j = 1 To 12
                    ZZoneMinuten15(ZeitzonenNr, i, j) = 0
                Next
            Next

            pz = "where ZeitzonenNr=" & ZeitzonenNr

            dRows = 1
        End If

        ' Cleared in both the full and the single-zone case, so after a single-zone call
        ' Mifare_ProgDayPlans sends only that zone.
        Array.Clear(ZZoneArray, 0, ZZoneArray.Length)

        '12-JAN-2015
        xstrQry = "ZeitzonenNr,ZeitenString,ZeitenString2"
        po = "order by ZeitzonenNr"
        dFields = 3

        ' One buffer row per possible zone, with three fields per row.
        ReDim xBuf(dRows, dFields)

        If Not ReadXRowsXFields("quadalin.Zeitzonen", xstrQry, pz, po, dFields, dRows, xBuf, IGNORE_ROWNOTFOUND, xFrstStrt, ye, xMoreDataFlag, 0) Then
            xBuf = Nothing
            Exit Function
        End If

        ' No rows: the requested number is still listed as one zone with an empty bitmap, and 1 is
        ' returned.
        If ye = 0 Then

            ye = 1
            ZZoneArray(0) = ye
            ZZoneArray(1) = ZeitzonenNr

            xBuf = Nothing

            Return ye

        End If

        For zr = 1 To ye

            z1 = valI(xBuf(zr, 1))
            z1Start = xBuf(zr, 2)
            z2Start = xBuf(zr, 3)

            ' Zones are listed in ZeitzonenNr order, as the query sorts them.
            ZZoneArray(ps) = z1
            ps = ps + 1

            z3 = 1
            z2 = 1

            ' z3 steps through 8-digit interval fields, three per day, so each day takes 24 digits
            ' of ZeitenString.
            For z5 = z2 To 7
                For z6 = 1 To 3
                    ' Fields of "00000000" are unused intervals; the others read hhmm start and
                    ' hhmm end.
                    xStart = Mid$(z1Start, z3, 8)
                    If xStart <> StringS("0", 8) Then
                        ib = valI(Mid$(xStart, 1, 2))
                        ab = valI(Mid$(xStart, 3, 2))
                        v1 = valI(Mid$(xStart, 5, 2))
                        v2 = valI(Mid$(xStart, 7, 2))
                        ' Start minutes are rounded down to the quarter hour, so 08:10 starts at
                        ' 08:00.
                        Select Case ab
                            Case Is < 15
                                ab = 0
                            Case Is < 30
                                ab = 15
                            Case Is < 45
                                ab = 30
                            Case Is < 59
                                ab = 45
                        End Select
                        ' End minutes become the last minute of the quarter before them: 12:30
                        ' ends at 12:29 and 12:00 at 11:59. A whole hour borrows from the hour,
                        ' and 00:00 stays 0.
                        Select Case v2
                            Case Is > 45
                                v2 = 59
                            Case Is > 30
                                v2 = 44
                            Case Is > 15
                                v2 = 29
                            Case Is > 0
                                v2 = 14
                            Case Else
                                If v1 > 0 Then
                                    v2 = 59
                                    v1 = v1 - 1
                                End If
                        End Select
                        ' Both ends as minutes of the day; 08:00-12:00 gives 480 to 719.
                        yuj = ib * 60 + ab
                        zz = v1 * 60 + v2

                        For i = yuj To zz Step 15

                            ' Twelve bytes of eight quarters each: minute i lies in byte (i\120)+1
                            ' at bit 7-((i\15) Mod 8). For 480 to 719, quarters 32 to 47 fill
                            ' bytes 5 and 6 with &HFF.
                            z2Cnt = (i \ 120) + 1
                            Select Case (i \ 15) Mod 8
                                Case 0
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H80
                                Case 1
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H40
                                Case 2
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H20
                                Case 3
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H10
                                Case 4
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H8
                                Case 5
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H4
                                Case 6
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H2
                                Case 7
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H1
                            End Select

                        Next

                    End If

                    z3 = z3 + 8
                Next

            Next

            ' Same decoding for day row 8 from ZeitenString2, whose first three fields apply.
            z3 = 1
            z2 = 8
            For z5 = z2 To 8
                For z6 = 1 To 3

                    xEnd = Mid$(z2Start, z3, 8)

                    If xEnd <> StringS("0", 8) Then

                        ib = valI(Mid$(xEnd, 1, 2))
                        ab = valI(Mid$(xEnd, 3, 2))
                        v1 = valI(Mid$(xEnd, 5, 2))
                        v2 = valI(Mid$(xEnd, 7, 2))

                        Select Case ab
                            Case Is < 15
                                ab = 0
                            Case Is < 30
                                ab = 15
                            Case Is < 45
                                ab = 30
                            Case Is < 59
                                ab = 45
                        End Select
                        Select Case v2
                            Case Is > 45
                                v2 = 59
                            Case Is > 30
                                v2 = 44
                            Case Is > 15
                                v2 = 29
                            Case Is > 0
                                v2 = 14
                            Case Else
                                If v1 > 0 Then
                                    v2 = 59
                                    v1 = v1 - 1
                                End If
                        End Select
                        yuj = ib * 60 + ab
                        zz = v1 * 60 + v2

                        For i = yuj To zz Step 15

                            z2Cnt = (i \ 120) + 1
                            Select Case (i \ 15) Mod 8
                                Case 0
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H80
                                Case 1
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H40
                                Case 2
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H20
                                Case 3
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H10
                                Case 4
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H8
                                Case 5
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H4
                                Case 6
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H2
                                Case 7
                                    ZZoneMinuten15(z1, z5, z2Cnt) = ZZoneMinuten15(z1, z5, z2Cnt) Or &H1
                            End Select

                        Next

                    End If

                    z3 = z3 + 8
                Next

            Next

        Next

        ' The count is stored here, after all rows are parsed.
        ZZoneArray(0) = ye

        xBuf = Nothing
        Fill_ZZoneMinuten15 = ye


    End Function

    ''' <summary>
    ''' Sets the key count of device index i, which bounds the loops of the key-list commands.
    ''' </summary>
    Public Sub Set_DevKeyCntBuf(ByVal i As Integer, ByVal vdata As Integer)
        xDevKeyCntBuf(i) = vdata
    End Sub

    ''' <summary>
    ''' Sets the type, number and zone of key i of device x. Mode, validity and flag bytes come from
    ''' Set_KeyBuf_EXT.
    ''' </summary>
    Public Sub Set_KeyBuf(ByVal x As Integer, ByVal i As Integer, ByVal tTyp As Byte, ByVal tNumL As Long, ByVal zzone As Byte)
        xKeyBuf(x, i).tNumL = tNumL
        xKeyBuf(x, i).tTyp = tTyp
        xKeyBuf(x, i).zzone = zzone
    End Sub

    ''' <summary>
    ''' Stores the per-key fields used by the 'F' list. The four flag bytes take their low three
    ''' bytes from sBytesDevice and their top byte from sBytesStamm.
    ''' </summary>
    Public Sub Set_KeyBuf_EXT(ByVal x As Integer,
                              ByVal i As Integer,
                              ByVal tMode As Byte,
                              ByVal guVon As Double,
                              ByVal guBis As Double,
                              ByVal sBytesDevice As Int32,
                              ByVal sBytesStamm As Int32,
                              ByVal extensionParticipation As Boolean)

        xKeyBuf(x, i).tMode = tMode
        xKeyBuf(x, i).guVon = guVon
        xKeyBuf(x, i).guBis = guBis
        xKeyBuf(x, i).extensionParticipation = extensionParticipation

        ' And binds tighter than Or. Device &H00123456 with master &H40000000 gives "40123456":
        ' sByte1 &H40, sByte2 &H12, sByte3 &H34, sByte4 &H56.
        Dim sBytes As String = hex0(sBytesDevice And &HFFFFFF Or sBytesStamm And &HFF000000, 8)

        xKeyBuf(x, i).sByte1 = Val("&H" & Mid$(sBytes, 1, 2))
        xKeyBuf(x, i).sByte2 = Val("&H" & Mid$(sBytes, 3, 2))
        xKeyBuf(x, i).sByte3 = Val("&H" & Mid$(sBytes, 5, 2))
        xKeyBuf(x, i).sByte4 = Val("&H" & Mid$(sBytes, 7, 2))

    End Sub

    ''' <summary>
    ''' Selects the device row of xKeyBuf and xDevKeyCntBuf used by DeviceKeyCount, the key-list
    ''' commands and the blacklist functions.
    ''' </summary>
    Public WriteOnly Property KeyDevice() As Integer
        Set(ByVal value As Integer)
            xdevIdx = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before KeyCount, whose setter sizes the key table with xDevCnt. Zero
    ''' re-dimensions both tables to upper bound 1. Otherwise only the count buffer is
    ''' re-dimensioned, which clears the stored key counts.
    ''' </summary>
    Public WriteOnly Property DeviceCount() As Integer
        Set(ByVal value As Integer)
            xDevCnt = value
            If xDevCnt = 0 Then
                ReDim xDevKeyCntBuf(1)
                ReDim xKeyBuf(1, 1)
            Else
                ReDim xDevKeyCntBuf(xDevCnt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Key count of the device selected by KeyDevice.
    ''' </summary>
    Public ReadOnly Property DeviceKeyCount() As Integer
        Get
            DeviceKeyCount = xDevKeyCntBuf(xdevIdx)
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the device count xDevCnt. The setter re-dimensions xKeyBuf to (xDevCnt,
    ''' value), discarding the stored keys.
    ''' </summary>
    Public Property KeyCount() As Integer
        Get
            KeyCount = xDevCnt
        End Get

        Set(ByVal value As Integer)
            ReDim xKeyBuf(xDevCnt, value)
        End Set
    End Property

    '------------------------------------------------------------------------------------------
    Public Function Encrypt64(ByVal s64 As String) As String

        ' Encrypts the text in two parts: the first 32 characters and everything from character
        ' 33. Each part goes through Encrypt4_32 with au1.ELS2Key, and the results are joined.
        Dim au1 As AES128 = New AES128()

        Dim s32A = Mid$(s64, 1, 32)
        Dim s32B = Mid$(s64, 33)

        Dim s32A1 = au1.Encrypt4_32(s32A, au1.ELS2Key)
        Dim s32B1 = au1.Encrypt4_32(s32B, au1.ELS2Key)

        au1 = Nothing

        Encrypt64 = s32A1 & s32B1

    End Function

    ''' <summary>
    ''' Reverse of Encrypt64, applying Decrypt4_32 to the same two parts.
    ''' </summary>
    Public Function Decrypt64(ByVal s64 As String) As String

        Dim au1 As AES128 = New AES128()

        Dim s32A = Mid$(s64, 1, 32)
        Dim s32B = Mid$(s64, 33)

        Dim s32A1 = au1.Decrypt4_32(s32A, au1.ELS2Key)
        Dim s32B1 = au1.Decrypt4_32(s32B, au1.ELS2Key)

        au1 = Nothing
        Decrypt64 = s32A1 & s32B1

    End Function


    ''' <summary>
    ''' 64 uppercase hex digits from two new GUIDs with the dashes removed.
    ''' </summary>
    Public Function Create_Random64() As String

        Dim s64 As String
        Dim s32A As String = Replace(Create_GUID(), "-", "")
        Dim s32B As String = Replace(Create_GUID(), "-", "")

        s64 = s32A & s32B

        Return s64

    End Function

    ''' <summary>
    ''' A new GUID as uppercase text with dashes.
    ''' </summary>
    Public Function Create_GUID() As String

        Dim g1 As Guid
        g1 = Guid.NewGuid
        Return g1.ToString.ToUpper

    End Function


    ''' <summary>
    ''' Returns this line's UDP port from LINE_Inifile. A missing, non-numeric or refused value is
    ''' replaced by 47120 + xLineNr, which is also written back. Accepted values are 1025 to 65499,
    ''' excluding 9601 to 9616; 9605 is refused.
    ''' </summary>
    Public Function Get_UDP_LinePort() As Integer

        Dim s1 As String

        s1 = SearchIniString(LINE_Inifile, "UDP_Settings", "UDP_LinePort", "")

        Dim pn As Integer

        If s1.Length = 0 OrElse Not IsNumeric(s1) Then

            pn = 47120 + xLineNr
            WriteIniString(LINE_Inifile, "UDP_Settings", "UDP_LinePort", pn)
            Get_UDP_LinePort = pn
            Exit Function

        End If

        pn = CInt(s1)

        If pn > 1024 AndAlso pn < 65500 AndAlso (pn < 9601 Or pn > 9616) Then
            Get_UDP_LinePort = pn
            Exit Function
        End If

        pn = 47120 + xLineNr
        WriteIniString(LINE_Inifile, "UDP_Settings", "UDP_LinePort", pn)
        Get_UDP_LinePort = pn

    End Function

    ''' <summary>
    ''' Same rules as Get_UDP_LinePort, for the device port in ELS5_Inifile, with the fixed default
    ''' 47138.
    ''' </summary>
    Public Function Get_UDP_DevicePort() As Integer

        Dim s1 As String

        s1 = SearchIniString(ELS5_Inifile, "UDP_Settings", "UDP_DevicePort", "")

        Dim pn As Integer

        If s1.Length = 0 OrElse Not IsNumeric(s1) Then

            pn = 47138 'UDP-ELS
            WriteIniString(ELS5_Inifile, "UDP_Settings", "UDP_DevicePort", pn)
            Get_UDP_DevicePort = pn
            Exit Function

        End If

        pn = CInt(s1)

        If pn > 1024 AndAlso pn < 65500 AndAlso (pn < 9601 Or pn > 9616) Then
            Get_UDP_DevicePort = pn
            Exit Function
        End If

        pn = 47138  'UDP-ELS
        WriteIniString(ELS5_Inifile, "UDP_Settings", "UDP_DevicePort", pn)
        Get_UDP_DevicePort = pn

    End Function


    ''' <summary>
    ''' Sets interface type 3 and interface data "FFFFFFFF" followed by the device port as 4 hex
    ''' digits; port 47138 gives "FFFFFFFFB822".
    ''' </summary>
    Private Sub Set_Interface(ByVal DeviceTyp As String, ByVal DeviceSNr As String)

        Dim uprt As Integer = Get_UDP_DevicePort()

        Dim CpuHardware As Byte
        Dim vStr As String

        CpuHardware = 3
        vStr = "FFFFFFFF" & hex0(uprt, 4)

        DOMCOM1.domcom5e.RTI_Interface = CpuHardware
        DOMCOM1.domcom5e.RTI_InterfaceData6 = vStr

    End Sub

    ''' <summary>
    ''' Switches the command layer to plain service: source device (1, -1), a zeroed public key, no
    ''' encryption, signature or nonce, and no packet counting, then the interface settings.
    ''' Get_AliveRequest calls it before and after the encrypted exchange.
    ''' </summary>
    Public Sub Set_DefaultService(ByVal DeviceTyp As String, ByVal DeviceSNr As String)

        Dim test As String = TimeString & " - Set_DefaultService - " & DeviceTyp & "." & DeviceSNr

        DOMCOM1.domcom5e.Get_SourceDevice()

        DOMCOM1.domcom5e.Set_SourceDevice(1, -1)

        DOMCOM1.domcom5e.RTI_PublicKey32 = StringS("0", 64)

        DOMCOM1.domcom5e.RTI_Crypto = &H0
        DOMCOM1.domcom5e.RTI_Signature = &H0
        DOMCOM1.domcom5e.RTI_NonceEnabled = False
        DOMCOM1.domcom5e.RTI_AliveTime = 0

        DOMCOM1.domcom5e.RTI_AutoIncrPacketCounter = False
        Set_Interface(DeviceTyp, DeviceSNr)

    End Sub

    ''' <summary>
    ''' Switches to the encrypted service with SharedKey. The source is this installation's
    ''' ANLAGEN_NR, unless nonces are off and the last broadcast destination was "01FFFFFFFF", in
    ''' which case it is (1, -1). With nonces on, encryption, signature and automatic packet
    ''' counting start from PacketCounter; with nonces off, they are all switched off.
    ''' </summary>
    Public Sub Set_CryptedService(ByVal DeviceTyp As String,
                                  ByVal DeviceSNr As String,
                                  ByVal SharedKey As String,
                                  ByVal NonceEnabled As Boolean,
                                  ByVal PacketCounter As Int32)

        Dim test As String = TimeString & " - (1) Set_CryptedService - " & DeviceTyp & "." & DeviceSNr & " - "
        test = test & "NonceEnabled = " & NonceEnabled.ToString & " - PacketCounter = " & PacketCounter

        DOMCOM1.domcom5e.Set_SourceDevice(1, ONLINE1.valHexStrI(ANLAGEN_NR))
        If (Not NonceEnabled) AndAlso (DOMCOM1.xBroadcastData._00_DEST_TYP_SNR = "01FFFFFFFF") Then
            DOMCOM1.domcom5e.Set_SourceDevice(1, -1)
        End If

        DOMCOM1.domcom5e.RTI_PublicKey32 = StringS("0", 64)
        DOMCOM1.domcom5e.RTI_SharedKey32 = SharedKey

        test = TimeString & " - (2) Set_CryptedService - Shared-Key = " & SharedKey

        If NonceEnabled Then
            DOMCOM1.domcom5e.RTI_Crypto = 1
            DOMCOM1.domcom5e.RTI_Signature = 1
            DOMCOM1.domcom5e.RTI_NonceEnabled = True
            DOMCOM1.domcom5e.RTI_PacketCounter = PacketCounter
            DOMCOM1.domcom5e.RTI_AliveTime = 0
            DOMCOM1.domcom5e.RTI_AutoIncrPacketCounter = True
        Else
            DOMCOM1.domcom5e.RTI_Crypto = 0
            DOMCOM1.domcom5e.RTI_Signature = 0
            DOMCOM1.domcom5e.RTI_NonceEnabled = False
            DOMCOM1.domcom5e.RTI_PacketCounter = 0
            DOMCOM1.domcom5e.RTI_AliveTime = 0
            DOMCOM1.domcom5e.RTI_AutoIncrPacketCounter = False
        End If

        Set_Interface(DeviceTyp, DeviceSNr)

    End Sub

    ''' <summary>
    ''' Puts back the payload that Get_AliveRequest saved, so a queued command still finds its data.
    ''' A length of 0 clears the payload.
    ''' </summary>
    Private Sub RestoreSendData(ByVal dLen As Byte, ByVal bData() As Byte)

        If dLen = 0 Then
            DOMCOM1.domcom5e.Set_DataAddr(0, -1)
        Else
            DOMCOM1.domcom5e.Set_DataAddr(dLen, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(ByteArrayToHexAscii(bData, False))
        End If

    End Sub

    'xdev kommt als geschlossen an
    Public Function Get_AliveRequest(ByVal cmd2 As String,
                                     ByVal SourceSNr As String,
                                     ByRef xdev As CONFIG.DeviceType,
                                     ByVal DC_ExecDirect As Boolean,
                                     ByRef CPU_ID As String,
                                     ByRef NonceActive As Boolean) As Boolean

        ' Performs the alive handshake (B2*) with a device and fills DOMCOM1.xBroadcastData,
        ' CPU_ID and NonceActive from the 122-digit reply. Without DC_ExecDirect it goes through
        ' Send_DomCom. With DC_ExecDirect the pending payload is saved and restored; for UDP56
        ' devices in wake-on-radio mode, or on 'C4*', a relay is first reached over an encrypted
        ' session to send timezone, time and wake-on-radio commands. Returns True on a parsed
        ' reply, on rcChkError and on the relay 'C4*' shortcuts.
        Dim retinfo As String
        Dim test As String
        Dim rc2 As Int32
        Dim il As Int32
        Dim RF_SendWOR As Boolean

        Dim Repetition As Int32

        Dim callingFunc As String

        Dim cpuid As String
        Dim cmdAddr As Byte
        Dim gbe As Boolean

        Const SaveOnBreak As Boolean = False

        Dim bData() As Byte 'In ExecDirect restored werden muss falls eine echte Anweisung dahinter steckt!

        RF_SendWOR = DOMCOM1.domcom5e.RF_SendWithoutWOR
        retinfo = ""
        callingFunc = ""

        ' CPU_ID is reset to 24 zeros before use, so the request carries a zero CPU id.
        CPU_ID = StringS("0", 24)

        Dim devtyp = xdev.DeviceTyp2.Value
        Dim devsnr = xdev.DeviceSNr.Value

        Set_DefaultService(devtyp, devsnr)

        If SourceSNr <> "FFFFFFFF" Then
            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(SourceSNr))
        End If

        il = 7
        ' Since CPU_ID was just reset, this test holds and il becomes 3.
        If CPU_ID = StringS("0", 24) Then il = il And Not &H4


        'Byte-Array anlegen und ggf. eigehängte Kommandos sichern........
        Dim bDLen As Byte
        Dim bDAddr As Int32

        ' Handshake commands overwrite the send buffer. An already staged payload is therefore
        ' copied out here and restored through RestoreSendData on the exit paths.
        If DC_ExecDirect Then

            'alles was an Daten dahinter hängt muss jetzt gerettet werden!
            'der Fall tritt ein wenn ein 6E oder 2E [Schalte Tor aus, 2] und test nacher nochmals kommuniziert wird
            'wird nur bei ExecDirect gemacht!

            DOMCOM1.domcom5e.Get_DataAddr(bDLen, bDAddr)

            If bDLen > 0 Then
                ReDim bData(bDLen)
                DOMCOM1.domcom5e.Get_DataHexBuf(bDLen, bData)
            End If
        End If

        'Daten (id+ziel+cpu)
        Select Case devtyp
            ' Types "2E" and "2F" are addressed as "26"; the reply's type is set back further
            ' down.
            Case "2E", "2F"     'TWL-300/TWP-300
                devtyp = "26"
        End Select

        If DC_ExecDirect Then

            ' Relay path, taken for UDP56 devices in wake-on-radio mode or for 'C4*'.
            If xdev.IsUdp56Device AndAlso (RF_SendWOR OrElse cmd2 = "C4*") Then

                'LIVE10

                Dim rchSnr = DOMCOM1.domcom5e.ACM_RFNM_SNrBuf8
                ' Setting the key index selects the relay data: rchSnr is read before it, and
                ' mySnr and mySharedKey after it.
                DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = xdev.Index

                Dim myDevTyp = "26"
                Dim mySnr = DOMCOM1.domcom5e.ACM_RFNM_SNrBuf8
                Dim mySharedKey = DOMCOM1.domcom5e.ACM_RFNM_SharedKeyBuf64

                ' Relay type is "26" by default and "62" for device types 50, 53, 58, 5C and 71.
                Select Case devtyp
                    Case "50", "53", "58", "5C", "71" 'new ENiQ-ZK's
                        myDevTyp = "62"
                End Select

                'Sende Befehl an Türöffner

                Dim RCH_DevTyp = valHexStrB(myDevTyp)
                Dim RCH_SNr = valHexStrI(mySnr)


                ' When date/time sending is off and the relay serial did not change with the key
                ' index, 'C4*' needs no traffic and counts as success.
                If Not Enable_MF_DateTime AndAlso cmd2 = "C4*" AndAlso mySnr = rchSnr Then
                    Return True
                End If

                ' Alive request to the relay: 18 bytes of il, type, serial and CPU_ID.
                cmdAddr = &H62   'Public-Key - Full Command
                cpuid = hex0(il, 2) & myDevTyp & mySnr & CPU_ID

                DOMCOM1.domcom5e.Set_DataAddr(18, -1)
                DOMCOM1.domcom5e.Set_DataHexBuf(cpuid)

                Dim stm As String
                If DebugOn Then
                    stm = ""
                    DOMCOM1.GenCmdFromCmd2("B2*", stm)
                    test = "Send_Command( " & myDevTyp & ", " & mySnr & ", " & stm & " )"
                    DOMCOM1.Stoppuhr(1)
                End If

                Dim timeout As Int32
                timeout = 1000

                Dim bcData As CONFIG.BroadcastDataType
                Dim sEnableND As Boolean
                Dim sPackCnt As Int32

                rc2 = DOMCOM1.domcom5e.Send_Command(RCH_DevTyp, RCH_SNr, cmdAddr, "B2*", timeout, SaveOnBreak, True, False, False, retinfo)

                If DebugOn Then

                    test = test & vbTab & " - " & "rc: " & rc2

                    If retinfo <> "" Then
                        test = test & vbTab & "data: " & retinfo
                    End If

                    test = test & vbTab & " - " & DOMCOM1.Stoppuhr(2) & " mSek."

                    onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)

                End If

                ' A failed relay handshake restores the payload, resets the key index and returns
                ' False.
                If rc2 <> rcOK Then

                    If retinfo = "" Then
                        If rc2 = rcTimeout Then
                            test = "Timeout on AliveRequest-Command.!"
                        Else
                            test = using1I("AliveRequest-Command returned error code: #", rc2)
                        End If
                    Else
                        test = using1I("AliveRequest-Command returned error code: #", rc2) & vbTab & retinfo
                    End If

                    onlineF.AddToText(test, MsgTyp.Warnung, True, False)

                    RestoreSendData(bDLen, bData)

                    DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0

                    Exit Function

                End If

                ' The relay reply must parse into broadcast data; an empty device field is treated
                ' as failure.
                bcData = Build_BroadcastData(retinfo)

                If bcData._02_DEVICE_TYP_SNR = "" Then

                    RestoreSendData(bDLen, bData)

                    DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0

                    Exit Function
                End If

                ' The session uses the relay's nonce flag and the downlink packet counter from its
                ' reply.
                sEnableND = bcData._10_NONCE = 1
                sPackCnt = bcData._06_CNT_SM_DL
                Set_CryptedService(myDevTyp, mySnr, mySharedKey, sEnableND, sPackCnt)

                SetMFDeviceSync(xdev.Index)

                'LIVE20

                If cmd2 = "C4*" Then

                    ' Up to two rounds. A failure in round 1 waits 800 and retries; a failure in
                    ' round 2 restores the payload and returns False.
                    For Repetition = 1 To 2

                        ' With date/time sending off, the timezone table goes first, with command
                        ' code 231. This step is skipped when the table cannot be built.
                        If Not Enable_MF_DateTime Then
                            Dim tomX As String
                            Dim dErr As Boolean
                            tomX = Get_UTC_TimezoneInfo(dErr)
                            If Not dErr Then
                                cmdAddr = 231 'new firmware only!  231 = &HE7

                                DOMCOM1.domcom5e.Set_DataAddr(32, -1)
                                DOMCOM1.domcom5e.Set_DataHexBuf(tomX)

                                If DebugOn Then
                                    stm = ""
                                    DOMCOM1.GenCmdFromCmd2("GA*", stm)
                                    test = "Send_Command( " & myDevTyp & ", " & mySnr & ", " & stm & " )"
                                    DOMCOM1.Stoppuhr(1)
                                End If

                                rc2 = DOMCOM1.domcom5e.Send_Command(RCH_DevTyp, RCH_SNr, cmdAddr, "GA*", 1000, SaveOnBreak, True, False, False, retinfo)

                                If DebugOn Then

                                    test = test & vbTab & " - " & "rc: " & rc2

                                    If retinfo <> "" Then
                                        test = test & vbTab & "data: " & retinfo
                                    End If

                                    test = test & vbTab & " - " & DOMCOM1.Stoppuhr(2) & " mSek."

                                    onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)

                                End If


                                ' rcChkError means no answer is expected in this socket mode, and
                                ' it is not treated as a failure.
                                If rc2 <> rcChkError Then 'An error occured, RX_TX_SOCKET-mode is without answer in error-case

                                    If rc2 <> rcOK Then

                                        If retinfo = "" Then
                                            If rc2 = rcTimeout Then
                                                test = "Timeout on SendUTCConfig-Command.!"
                                            Else
                                                test = using1I("SendUTCConfig-Command returned error code: #", rc2)
                                            End If
                                        Else
                                            test = using1I("SendUTCConfig-Command returned error code: #", rc2) & vbTab & retinfo
                                        End If

                                        onlineF.AddToText(test, MsgTyp.Warnung, True, False)

                                        If Repetition = 1 Then
                                            pause(800)
                                            Continue For
                                        End If

                                        'reservierte Daten müssen gesendet werden
                                        RestoreSendData(bDLen, bData)

                                        DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0

                                        Exit Function

                                    End If

                                End If

                            End If

                        End If

                        ' The current UTC time as seconds since 1970, in 4 bytes low byte first,
                        ' sent with command code 131.
                        Dim secs1970 As Int32 = Set_DateTimeS_1970(Date.UtcNow)

                        cmdAddr = 131    'new firmware only!  &H83
                        cpuid = hex0LoHi(secs1970, 8)

                        DOMCOM1.domcom5e.Set_DataAddr(4, -1)
                        DOMCOM1.domcom5e.Set_DataHexBuf(cpuid)


                        If DebugOn Then
                            stm = ""
                            DOMCOM1.GenCmdFromCmd2("C4*", stm)
                            test = "Send_Command( " & myDevTyp & ", " & mySnr & ", " & stm & " )"
                            DOMCOM1.Stoppuhr(1)
                        End If

                        rc2 = DOMCOM1.domcom5e.Send_Command(RCH_DevTyp, RCH_SNr, cmdAddr, "C4*", 1000, SaveOnBreak, True, False, False, retinfo)

                        If DebugOn Then

                            test = test & vbTab & " - " & "rc: " & rc2

                            If retinfo <> "" Then
                                test = test & vbTab & "data: " & retinfo
                            End If

                            test = test & vbTab & " - " & DOMCOM1.Stoppuhr(2) & " mSek."

                            onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)

                        End If


                        If rc2 <> rcChkError Then 'An error occured, RX_TX_SOCKET-mode is without answer in error-case

                            If rc2 <> rcOK Then

                                If retinfo = "" Then
                                    If rc2 = rcTimeout Then
                                        test = "Timeout on SendDateTime-Command.!"
                                    Else
                                        test = using1I("SendDateTime-Command returned error code: #", rc2)
                                    End If
                                Else
                                    test = using1I("SendDatetime-Command returned error code: #", rc2) & vbTab & retinfo
                                End If

                                onlineF.AddToText(test, MsgTyp.Warnung, True, False)

                                If Repetition = 1 Then
                                    pause(800)
                                    Continue For
                                End If

                                'reservierte Daten müssen gesendet werden
                                RestoreSendData(bDLen, bData)

                                DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0

                                Exit Function

                            End If

                        End If

                        ' Reached on success or on rcChkError, and leaves the retry loop.
                        Exit For

                    Next

                    ' With date/time sending off, a 'C4*' request ends here as a success, skipping
                    ' wake-on-radio and the device handshake.
                    If Not Enable_MF_DateTime Then

                        Return True

                    End If

                End If

                'LIVE30

                If RF_SendWOR Then

                    'Send RF_ON
                    Dim ch = str0(DOMCOM1.RF_OnlineChannel, 2)
                    ' Wake-on-radio payload of 13 bytes: the channel as two decimal digits,
                    ' "11CA", 63 as one byte, the device type and serial, and four zero bytes.
                    Dim FF2 = "11CA"
                    Dim FF3 = hex0(63, 2)
                    Dim FF4 = hex0(0, 8)

                    cmdAddr = 179     'Send WakeOnRadio - Command &HB3
                    cpuid = ch & FF2 & FF3 & devtyp & devsnr & FF4

                    DOMCOM1.domcom5e.Set_DataAddr(13, -1)
                    DOMCOM1.domcom5e.Set_DataHexBuf(cpuid)

                    If DebugOn Then
                        stm = ""
                        DOMCOM1.GenCmdFromCmd2("S6*", stm)
                        test = "Send_Command( " & myDevTyp & ", " & mySnr & ", " & stm & " )"
                        DOMCOM1.Stoppuhr(1)
                    End If


                    rc2 = DOMCOM1.domcom5e.Send_Command(RCH_DevTyp, RCH_SNr, cmdAddr, "S6*", 2000, SaveOnBreak, True, False, False, retinfo)

                    If DebugOn Then

                        test = test & vbTab & " - " & "rc: " & rc2

                        If retinfo <> "" Then
                            test = test & vbTab & "data: " & retinfo
                        End If

                        test = test & vbTab & " - " & DOMCOM1.Stoppuhr(2) & " mSek."

                        onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)

                    End If

                    If rc2 <> rcChkError Then 'An error occured, RX_TX_SOCKET-mode is without answer in error-case

                        If rc2 <> rcOK Then

                            If rc2 = rcTimeout Then
                                test = "Timeout on SendWOR-Command.!"
                            Else
                                test = using1I("SendWOR-Command returned error code: #", rc2)
                            End If

                            onlineF.AddToText(test, MsgTyp.Warnung, True, False)

                            'sende gespeicherten Befehl!

                            RestoreSendData(bDLen, bData)

                            Exit Function

                        End If

                    End If

                End If

                ' Back to plain service for the direct exchange with the device, keeping the
                ' requested source serial.
                Set_DefaultService(devtyp, devsnr)

                If SourceSNr <> "FFFFFFFF" Then
                    DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(SourceSNr))
                End If

                ' Gives the radio path time before the device is addressed.
                pause(300)

            Else

                ' Without the relay path, the key index is cleared.
                DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0

            End If

        End If

        'SEND/RECEIVE =====================================================================

        If Not DC_ExecDirect Then

            ' Queued mode: the alive request goes through Send_DomCom and, when it succeeds, jumps
            ' to the reply parsing.
            cpuid = hex0(il, 2) & devtyp & devsnr & CPU_ID

            DOMCOM1.domcom5e.Set_DataAddr(18, -1)
            DOMCOM1.domcom5e.Set_DataHexBuf(cpuid)

            If Not DOMCOM1.Send_DomCom(xdev, "B2*", TriState.UseDefault, 2, retinfo, False) Then GoTo Exit_AliveRequest

            GoTo AliveRequestOK

        End If

        ' Direct mode sends B2* itself, with Send_Command to the device's type and serial.
        Dim rcvDevTyp = valHexStrB(devtyp)
        Dim rcvSnr = valHexStrI(devsnr)
        Dim rcvCmd2 = "B2*"

        cmdAddr = &H62   'Public-Key - Full Command
        cpuid = hex0(il, 2) & devtyp & devsnr & CPU_ID

        DOMCOM1.domcom5e.Set_DataAddr(18, -1)
        DOMCOM1.domcom5e.Set_DataHexBuf(cpuid)


        '====================================================================================

AliveRequestGetNextBroadcast:


        If DebugOn Then
            Dim stm As String = ""
            DOMCOM1.GenCmdFromCmd2("B2*", stm)
            test = "Send_Command( " & xdev.DeviceTyp2.Value & ", " & xdev.DeviceSNr.Value & ", " & stm & " )"
            DOMCOM1.Stoppuhr(1)
        End If

        Dim wto As Int32
        ' Reply wait: 800 in wake-on-radio mode, otherwise 2400.
        If RF_SendWOR Then
            wto = 800 'Wartezeit bis T (t=Zeit der letzten Antwort nach Empfang vom LIVE)
        Else
            wto = 2400 'Wartezeit bis T und Automat gibt kommunikationsaufforderung an Terminal (t=Zeit MSG3 vom Terminalerkannt)
        End If

        rc2 = DOMCOM1.domcom5e.Send_Command(rcvDevTyp, rcvSnr, cmdAddr, rcvCmd2, wto, SaveOnBreak, True, False, False, retinfo)

        If DebugOn Then

            test = test & vbTab & " - " & "rc: " & rc2

            If retinfo <> "" Then
                test = test & vbTab & "data: " & retinfo
            End If

            test = test & vbTab & " - " & DOMCOM1.Stoppuhr(2) & " mSek."

            onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)

        End If

        ' rcNewerVersionExists triggers one repeat after 200. gbe limits this to a single repeat,
        ' and a second occurrence is accepted below.
        If rc2 = rcNewerVersionExists AndAlso Not gbe Then
            pause(200)
            gbe = True
            GoTo AliveRequestGetNextBroadcast
        End If

        ' After a definite outcome, a pause of 400 separates the handshake from the next command.
        If rc2 = rcChkError OrElse rc2 = rcTimeout OrElse rc2 = rcOK Then
            pause(400)
        End If

        ' rcChkError skips the error reporting and is accepted below without parsing a reply.
        If rc2 = rcChkError Then GoTo AliveRequestOK

        If rc2 <> rcOK Then

            If rc2 = rcNewerVersionExists Then GoTo AliveRequestOK

            If retinfo = "" Then
                If rc2 = rcTimeout Then
                    test = "Timeout on AliveRequest-Command.!"
                Else
                    test = using1I("AliveRequest-Command returned error code: #", rc2)
                End If
            Else
                test = using1I("AliveRequest-Command returned error code: #", rc2) & vbTab & retinfo
            End If

            onlineF.AddToText(test, MsgTyp.Warnung, True, False)

            'DATEN zurückschreiben
            RestoreSendData(bDLen, bData)

            ' Other errors are shown as a warning, the payload is restored, and False is returned.
            GoTo Exit_AliveRequest  'DeviceNotAllowed
        End If

AliveRequestOK:

        ' In direct mode, the saved payload is put back before parsing.
        If DC_ExecDirect Then
            RestoreSendData(bDLen, bData)
        End If

        ' An OK reply must be 122 hex digits; other lengths return False.
        If rc2 = rcOK AndAlso retinfo.Length <> 122 Then

            If DebugOn Then
                test = "Falsche Antwort bei Kommando: B2 (AliveRequest).!"
                onlineF.AddToText(test, MsgTyp.ShortStatus, True, False)
            End If

            GoTo Exit_AliveRequest

        End If


        If rc2 = rcChkError Then
            Get_AliveRequest = True
            GoTo Exit_AliveRequest
        End If

        ' For "2E" and "2F", the type digits of the reply are replaced by the device's own type,
        ' undoing the "26" used for sending.
        Select Case xdev.DeviceTyp2.Value
            Case "2E", "2F"     'TWL-300/TWP-300
                Mid$(retinfo, 1, 2) = xdev.DeviceTyp2.Value
        End Select

        With DOMCOM1.xBroadcastData

            .Initialize()

            ' Reply layout in hex digits: 1-10 type and serial, 11-34 CPU id, 35-98 public key,
            ' 99-100 routing number, then 101-108 and 109-116 the downlink and uplink counters,
            ' low byte first. After them come 117-118 crypto, 119-120 signature and 121-122 nonce.
            ._02_DEVICE_TYP_SNR = Mid$(retinfo, 1, 10)
            ._03_CPU_ID = Mid$(retinfo, 11, 24)

            ._04_KEY_DEV_PUB = Mid$(retinfo, 35, 64)


            ._05_ROUTING_NO = valHexStrI(Mid$(retinfo, 99, 2))


            ._06_CNT_SM_DL = valH8ILoHi(Mid$(retinfo, 101, 8))
            ._07_CNT_SM_UL = valH8ILoHi(Mid$(retinfo, 109, 8))

            ._08_CRYPTO = valHexStrI(Mid$(retinfo, 117, 2))
            ._09_SIGNATURE = valHexStrI(Mid$(retinfo, 119, 2))
            ._10_NONCE = valHexStrI(Mid$(retinfo, 121, 2))

        End With

        CPU_ID = DOMCOM1.xBroadcastData._03_CPU_ID

        ' Any nonzero nonce field counts as active.
        NonceActive = DOMCOM1.xBroadcastData._10_NONCE <> 0

        Get_AliveRequest = True

Exit_AliveRequest:


    End Function

    ''' <summary>
    ''' Restores the command layer's service settings from a snapshot taken with Build_RTIData, so
    ''' code can switch services and return to the previous state.
    ''' </summary>
    Public Sub Set_RTIData(ByVal rtiData As CONFIG.RTIDataType)

        DOMCOM1.domcom5e.Set_SourceDevice(rtiData.SourceTyp, rtiData.SourceSNr)

        DOMCOM1.domcom5e.RTI_AliveTime = rtiData.AliveTime

        DOMCOM1.domcom5e.RTI_Crypto = rtiData.Crypto
        DOMCOM1.domcom5e.RTI_Signature = rtiData.Signature
        DOMCOM1.domcom5e.RTI_NonceEnabled = rtiData.NonceEnabled
        DOMCOM1.domcom5e.RTI_PacketCounter = rtiData.PacketCounter
        DOMCOM1.domcom5e.RTI_AutoIncrPacketCounter = rtiData.AutoIncrPacketCounter

        DOMCOM1.domcom5e.RTI_Interface = rtiData.IntFace
        DOMCOM1.domcom5e.RTI_InterfaceData6 = rtiData.IntFaceData

        DOMCOM1.domcom5e.RTI_PublicKey32 = rtiData.PublicKey
        DOMCOM1.domcom5e.RTI_SharedKey32 = rtiData.SharedKey

    End Sub

    ''' <summary>
    ''' Takes a snapshot of the current service settings, including the source device, the counters,
    ''' the interface and the keys.
    ''' </summary>
    Public Function Build_RTIData() As CONFIG.RTIDataType

        Build_RTIData = Nothing

        Dim sourceTyp As String = ""
        Dim sourceSnr As String = ""

        DOMCOM1.domcom5e.Get_SourceDevice(sourceTyp, sourceSnr)

        With Build_RTIData

            .Initialize()

            .SourceTyp = sourceTyp
            .SourceSNr = sourceSnr

            .AliveTime = DOMCOM1.domcom5e.RTI_AliveTime

            .Crypto = DOMCOM1.domcom5e.RTI_Crypto
            .Signature = DOMCOM1.domcom5e.RTI_Signature

            .NonceEnabled = DOMCOM1.domcom5e.RTI_NonceEnabled

            .PacketCounter = DOMCOM1.domcom5e.RTI_PacketCounter
            .AutoIncrPacketCounter = DOMCOM1.domcom5e.RTI_AutoIncrPacketCounter

            .IntFace = DOMCOM1.domcom5e.RTI_Interface
            .IntFaceData = DOMCOM1.domcom5e.RTI_InterfaceData6

            .PublicKey = DOMCOM1.domcom5e.RTI_PublicKey32
            .SharedKey = DOMCOM1.domcom5e.RTI_SharedKey32
        End With

    End Function

    ''' <summary>
    ''' Returns a new BroadcastDataType with the fields _00_DEST_TYP_SNR through _10_NONCE copied
    ''' from bcData1.
    ''' </summary>
    Public Function Copy_BroadcastData(ByVal bcData1 As CONFIG.BroadcastDataType) As CONFIG.BroadcastDataType

        Return New CONFIG.BroadcastDataType() With {._00_DEST_TYP_SNR = bcData1._00_DEST_TYP_SNR,
                                                    ._01_SOURCE_TYP_SNR = bcData1._01_SOURCE_TYP_SNR,
                                                    ._02_DEVICE_TYP_SNR = bcData1._02_DEVICE_TYP_SNR,
                                                    ._03_CPU_ID = bcData1._03_CPU_ID,
                                                    ._04_KEY_DEV_PUB = bcData1._04_KEY_DEV_PUB,
                                                    ._05_ROUTING_NO = bcData1._05_ROUTING_NO,
                                                    ._06_CNT_SM_DL = bcData1._06_CNT_SM_DL,
                                                    ._07_CNT_SM_UL = bcData1._07_CNT_SM_UL,
                                                    ._08_CRYPTO = bcData1._08_CRYPTO,
                                                    ._09_SIGNATURE = bcData1._09_SIGNATURE,
                                                    ._10_NONCE = bcData1._10_NONCE
                                                   }

    End Function


    ''' <summary>
    ''' Parses a 122-digit B2* reply with the layout Get_AliveRequest uses, leaving the destination
    ''' and source fields as initialized.
    ''' </summary>
    Public Function Build_BroadcastData(ByVal retinfo As String) As CONFIG.BroadcastDataType

        Dim bcData As CONFIG.BroadcastDataType = Nothing

        With bcData
            .Initialize()

            ' Wrong length: a warning is shown and the freshly initialized value is returned;
            ' Get_AliveRequest checks _02_DEVICE_TYP_SNR for "".
            If retinfo.Length <> 122 Then
                onlineF.AddToText("Falsche Antwort bei Kommando: B2 (AliveRequest).!", MsgTyp.Warnung, False, False)
                Return bcData
            End If

            ._02_DEVICE_TYP_SNR = Mid$(retinfo, 1, 10)
            ._03_CPU_ID = Mid$(retinfo, 11, 24)
            ._04_KEY_DEV_PUB = Mid$(retinfo, 35, 64)
            ._05_ROUTING_NO = valHexStrI(Mid$(retinfo, 99, 2))
            ._06_CNT_SM_DL = valH8ILoHi(Mid$(retinfo, 101, 8))
            ._07_CNT_SM_UL = valH8ILoHi(Mid$(retinfo, 109, 8))
            ._08_CRYPTO = valHexStrI(Mid$(retinfo, 117, 2))
            ._09_SIGNATURE = valHexStrI(Mid$(retinfo, 119, 2))
            ._10_NONCE = valHexStrI(Mid$(retinfo, 121, 2))

        End With

        Return bcData

    End Function

    '-----------------------------------------------------------------------------END

    Public Sub GetBatterieMFData(ByVal xdev As CONFIG.DeviceType,
                                 ByVal retinfo As String,
                                 ByRef WarnLevel As Integer,
                                 ByRef Prozent As Integer)

        ' Decodes a battery status reply of 40 hex digits, or 42 with a trailing read warning
        ' level, into WarnLevel and Prozent, and shows it. Other lengths leave both outputs
        ' untouched and show nothing. In debug mode every field is listed; otherwise the display
        ' is an all-clear for level 0 or an alarm with the level.
        Dim v1 As String
        Dim v2 As Integer
        Dim v3 As Integer
        Dim v4 As Double


        Dim UAcu2 As Double
        Dim Hitze2 As Integer
        Dim Temperature2 As Integer
        Dim mCycles As Integer

        Dim WarnLevelRd As Integer = -1

        ' The extra byte at digits 41-42 is split off so that the 40-digit layout applies.
        If retinfo.Length = 42 Then
            WarnLevelRd = valHexStrI(Mid$(retinfo, 41, 2))
            retinfo = Mid$(retinfo, 1, 40)
        End If

        If retinfo.Length = 40 Then

            WarnLevel = valHexStrI(Mid$(retinfo, 1, 2))
            Prozent = valHexStrI(Mid$(retinfo, 3, 2))
            ' Voltage bytes are scaled by 4 * 0.004, so 200 gives 3.2.
            UAcu2 = valHexStrI(Mid$(retinfo, 5, 2)) * 4 * 0.004
            Hitze2 = valHexStrI(Mid$(retinfo, 7, 2))
            Temperature2 = valHexStrI(Mid$(retinfo, 9, 2))
            v4 = valHexStrI(Mid$(retinfo, 11, 2)) * 4 * 0.004

            ' The temperature is a signed byte, so &HFB gives -5.
            If Temperature2 > 127 Then Temperature2 = Temperature2 - 256

            Dim msg As String = LeserNameX(xdev) & " - "

            If DebugOn Then

                msg = msg & "WS=" & WarnLevel & " | Cap.=" & Prozent & "%"
                msg = msg & " | UL=" & UAcu2 & " | G=" & Hitze2
                msg = msg & " | T=" & Temperature2 & "°C"
                msg = msg & " | UL~=" & v4

                ' Debug fields: a time in seconds since 1970 at digits 13-20, two 4-byte counters
                ' and a 2-byte cycle count, all low byte first.
                v1 = Mid$(Get_DateTimeS_1970(valH8DLoHi_UInt(Mid$(retinfo, 13, 8))), 6, 16)
                v2 = valH8ILoHi(Mid$(retinfo, 21, 8))
                v3 = valH8ILoHi(Mid$(retinfo, 29, 8))
                mCycles = valH4LoHi(Mid$(retinfo, 37, 4))

                msg = msg & " | CDt.=" & v1 & " | CCyc.=" & v2 & " | CEn.=" & v3 & " | MCyc.=" & mCycles

                If WarnLevelRd >= 0 Then msg = msg & " | WS(Rd)=" & WarnLevelRd

                onlineF.AddToText(msg, MsgTyp.Hinweis, False, False)

            Else

                ' Level 0 is reported as information, and any other level as an alarm.
                Select Case WarnLevel
                    Case 0
                        msg = msg & lg(431) & ": " & lg(194)
                        onlineF.AddToText(msg, MsgTyp.Hinweis, False, False)
                    Case Else
                        msg = msg & using1I(lg(486), WarnLevel)
                        onlineF.AddToText(msg, MsgTyp.Alarm, False, False)
                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the 32-byte timezone table for the devices, every value in 4 bytes, low byte first.
    ''' It holds the UTC offset on 1 January in seconds and the daylight-saving delta. Then come the
    ''' start and end of daylight saving for this year and the next two, as UTC seconds since 1970.
    ''' A year whose start falls outside that year gets 16 zeros, and an exception or a wrong length
    ''' gives 64 zeros with DateError set.
    ''' </summary>
    Public Function Get_UTC_TimezoneInfo(ByRef DateError As Boolean) As String

        Dim Hexstr As String
        Dim w1 As Double
        Dim w2 As Double
        Dim w3 As Double
        Dim dSecs As Int32

        Dim DaTi(2) As System.Globalization.DaylightTime

        Dim myZone As TimeZone
        Dim dTime As DateTime
        Dim dfDates As Date
        Dim dYea As Int32

        Try

            'B9 timezone = Daylight Saving Time "8*"
            myZone = TimeZone.CurrentTimeZone

            dTime = DateTime.Now
            dYea = dTime.Year


            DaTi(0) = myZone.GetDaylightChanges(dYea + 0)
            DaTi(1) = myZone.GetDaylightChanges(dYea + 1)
            DaTi(2) = myZone.GetDaylightChanges(dYea + 2)


            ' The offset on 1 January is taken as standard time; an offset of 3600 is written as
            ' "100E0000".
            dfDates = New DateTime(dYea, 1, 1)

            w1 = myZone.GetUtcOffset(dfDates).TotalSeconds
            w2 = DaTi(0).Delta.TotalSeconds
            w3 = w1 + w2
            Hexstr = hex0LoHi(CInt(w1), 8)
            Hexstr = Hexstr & hex0LoHi(CInt(w2), 8)

            If DaTi(0).Start.Year = dYea Then

                ' The start is converted with the standard offset and the end with the standard
                ' offset plus the delta, since the end is given in daylight time.
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w1, DaTi(0).Start))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w3, DaTi(0).End))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
            Else
                Hexstr = Hexstr & StringS("0", 16)
            End If
            If DaTi(1).Start.Year = dYea + 1 Then
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w1, DaTi(1).Start))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w3, DaTi(1).End))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
            Else
                Hexstr = Hexstr & StringS("0", 16)
            End If
            If DaTi(2).Start.Year = dYea + 2 Then
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w1, DaTi(2).Start))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
                dSecs = Set_DateTimeS_1970(DateAdd(DateInterval.Second, -w3, DaTi(2).End))
                Hexstr = Hexstr & hex0LoHi(dSecs, 8)
            Else
                Hexstr = Hexstr & StringS("0", 16)
            End If

            ' 8 values of 8 digits must make 64 digits.
            If Hexstr.Length <> 4 * 8 * 2 Then
                DateError = True
                Return StringS("0", 4 * 8 * 2)
            End If

            Return Hexstr

        Catch ex As Exception

            ' The exception message goes to the debug file.
            WriteDebugFile(ex.Message)
            DateError = True
            Return StringS("0", 4 * 8 * 2)

        End Try

    End Function

End Module
