' Stand-in for an ELS lock or reader on a line (part of the device stand-in program, see
' NetManager.vb for its start). It answers the frames that 001_dalvobex (domcom.Send_Command)
' sends to its device type and serial number, and keeps its own state:
' - standard frame (41 | type | SNr | cmd | LEN | data | sum | 0D, XOR scrambled with the key made
'   from type and serial number): a lock (any other type) acknowledges each command with "z" and
'   hands its answer on the data request "Z" (a control unit V10, 14h, to which els5 sends the
'   data request alone first, answers no "Z" while no answer waits, till els5 sends the command);
'   a reader (ACM 31-3F, OEM 08, 09, 15h) and "R" answer at once;
' - PRO frame (types 20-22, 40-4F; SEQ, data, pad 2D, CRC-16, AES-128 with the device key or,
'   for N, O, R, CA, DA, R6, U6, with AES128.ProKey): answered at once.
' Memory written with B is read back with C, keys written with F/G are read back with T (H deletes
' them all; X, the closing command of a write, is taken), the clock set with D is read with E,
' holidays (K) and time zones (L) are kept, R gives door state and whether events wait, W/V read out
' the events (up to 8 a reply; the control units 14, 15 and the ACM readers 32, 34, 36, 3C, 3E, 3F
' as a PRO record's first 10 bytes), Q (U on the UDP devices) gives the version; an MFS (12) keeps
' its IO config (F8°/G8°), an ACM reader and a 15 their holiday periods (P8), a PTG ACM reader (3C)
' its keys as index numbers (O8³, E8³, G8³). A key presented to the device
' (Present) makes an event: code 128 (access) for a key the device keeps, 147 (access denied)
' for another, the event numbers that els5 and the line read from a lock's record (a PRO record
' gives 147 as 129, which they read as 147; a type 14's 128 they read as 132; 8-byte record: code,
' day*8+hour\4, (hour mod 4)*64+minute, month*16+key type, key number).
' A frame whose checksum or CRC does not match is not answered. The PRO key is given at the start
' (32 hex digits, default all zero). Butler (0E, 16h), KDS (17h) and PTG (18h) frames are not served.
' A handheld (04-09) answers at once; what is relayed through it for a device (F, G, H, S: the
' device's type and serial number, then the data) it keeps for that device (Carried); it takes the
' events of those devices and hands them to els5's event readout (B8 and O8° list them, J, I,
' C8°). Q gives a handheld's firmware version (Version, 3.0 unless a test sets another).
Option Strict On

Public Class Device

    Public ReadOnly Typ As Byte
    Public ReadOnly SNr As UInteger
    Public ReadOnly IsPro As Boolean
    Public ReadOnly IsReader As Boolean
    Private ReadOnly ProKey As String
    Private ReadOnly AES As New AES128
    Private ReadOnly Eprom(65535) As Byte
    Private ClockOffset As TimeSpan
    Private Dates() As Byte = {0, 0, 0, 0, 0, 0, 0, 0}
    Public ReadOnly Keys As New List(Of Byte())
    Private Holidays() As Byte = {}
    Public ReadOnly Zones As New Dictionary(Of Byte, Byte())
    Private ReadOnly Events As New List(Of Byte())
    Private Door As Byte = 0
    Private Pending As Tuple(Of Byte, Byte, Byte()) = Nothing
    Private Shown() As Byte = {}                         ' the key last presented (type, number)
    Public ReadOnly Conf As New Dictionary(Of Byte, Byte())
    Public Modules As String = ""                        ' an OEM reader's add-on modules (fitted by hand)
    Public ReadOnly Carried As New Dictionary(Of String, Byte())   ' "cmd type-SNr" -> data
    Public ReadOnly Logged As New Dictionary(Of String, List(Of Byte()))   ' a handheld's: "type-SNr" -> events taken there
    Private ReadOnly Handed As New Dictionary(Of String, Integer)           ' and how many of them J gave
    Public Version As Byte = &H30                                          ' Q: two digits as nibbles

    Public Sub New(ByVal t As Byte, ByVal s As UInteger, ByVal key32 As String)
        Typ = t : SNr = s
        IsPro = (t >= &H20 And t <= &H22) Or (t >= &H40 And t <= &H4F)
        IsReader = t = 8 Or t = 9 Or t = 21 Or (t >= &H31 And t <= &H3F)
        ProKey = ""
        For i As Integer = 0 To 15
            ProKey &= Chr(Convert.ToByte(Mid(key32 & New String("0"c, 32), 2 * i + 1, 2), 16))
        Next
        For i As Integer = 0 To Eprom.Length - 1
            Eprom(i) = &HFF
        Next
        ' An RF NetManager (2D) gives its role in the device config that P6* reads (byte 4: 12).
        If t = &H2D Then Conf(&HAF) = {0, 0, 0, 0, &H12, 0, 0, 0, 0, 0, 0, 0}
    End Sub

    ' Frame length from its first 8 bytes (LEN in byte 7), Nothing while the address is not this
    ' device's PRO address (standard frames are scrambled from byte 1 on).
    Public Function ProLength(ByVal b As IList(Of Byte)) As Integer
        If Not IsPro OrElse b(1) <> Typ OrElse ReadSNr(b, 2) <> SNr Then Return 0
        Return 9 + ((b(7) + 4 + 15) \ 16) * 16
    End Function

    ' A key presented at the device: logged as an event with the device's clock.
    Public Overridable Sub Present(ByVal keyTyp As Byte, ByVal keyNr As UInteger)
        SyncLock Me
            Dim known As Boolean = Keys.Any(Function(k) If(Typ = &H3C, k(0) + k(1) * 256 = ((keyNr - 1UI) And &HFFFFUI), ReadSNr(k, 1) = keyNr))
            Dim n As Date = Now + ClockOffset
            Shown = {keyTyp, CByte(keyNr >> 24), CByte((keyNr >> 16) And 255UI), CByte((keyNr >> 8) And 255UI), CByte(keyNr And 255UI)}
            Events.Add(New Byte() {CByte(If(known, 128, 147)), CByte(n.Day * 8 + n.Hour \ 4), CByte((n.Hour Mod 4) * 64 + n.Minute), CByte(n.Month * 16 + (keyTyp And 15)),
                                   CByte(keyNr >> 24), CByte((keyNr >> 16) And 255UI), CByte((keyNr >> 8) And 255UI), CByte(keyNr And 255UI)})
        End SyncLock
    End Sub

    ' f: the frame as received (index 0 = first byte). Returns the reply, or Nothing.
    Public Function Answer(ByVal f() As Byte) As Byte()
        SyncLock Me
            If IsPro Then Return If(ProLength(f) = f.Length, AnswerPro(f), Nothing)
            ' 1-based copy as the sender builds it: b(0) = length.
            Dim b(f.Length) As Byte
            b(0) = CByte(f.Length)
            Array.Copy(f, 0, b, 1, f.Length)
            Scramble(b)
            If b(2) <> Typ OrElse ReadSNr(b, 3) <> SNr Then Return Nothing
            Dim L As Integer = b(0)
            If b(L) <> 13 OrElse b(L - 1) <> Sum(b, 2, L - 2) Then
                Console.WriteLine("{0:X2}{1:X8}: checksum wrong, frame refused", Typ, SNr)
                Return Nothing
            End If
            Dim cmd As Byte = b(7)
            Dim data() As Byte = b.Skip(9).Take(b(8)).ToArray()
            If cmd = Asc("Z"c) And Not IsReader Then
                If Pending Is Nothing Then Return If(Typ = &H14, Nothing, Reply(cmd, 2, {}, b(L - 1)))
                Dim p As Tuple(Of Byte, Byte, Byte()) = Pending
                Pending = Nothing
                Return Reply(p.Item1, p.Item2, p.Item3, b(L - 1))
            End If
            Dim status As Byte = 0
            Dim r() As Byte = Execute(cmd, data, status)
            If IsReader Or Typ < 8 Or cmd = Asc("R"c) Or cmd = &HCA Or cmd = &HCB Then Return Reply(cmd, status, r, b(L - 1))
            Pending = Tuple.Create(cmd, status, r)
            Dim a() As Byte = {12, &H61, Typ, 0, 0, 0, 0, Asc("z"c), 2, b(L - 1), 0, 0, 13}
            WriteSNr(a, 3, SNr)
            a(11) = Sum(a, 2, 10)
            Scramble(a)
            Return a.Skip(1).ToArray()
        End SyncLock
    End Function

    ' Data reply: 61 | type | SNr | cmd+20h | LEN | echo of the request's checksum | status | data | sum | 0D.
    Private Function Reply(ByVal cmd As Byte, ByVal status As Byte, ByVal data() As Byte, ByVal echo As Byte) As Byte()
        Dim L As Integer = 12 + data.Length
        Dim a(L) As Byte
        a(0) = CByte(L) : a(1) = &H61 : a(2) = Typ
        WriteSNr(a, 3, SNr)
        a(7) = CByte((cmd + 32) And 255) : a(8) = CByte(L - 10) : a(9) = echo : a(10) = status
        Array.Copy(data, 0, a, 11, data.Length)
        a(L - 1) = Sum(a, 2, L - 2) : a(L) = 13
        Scramble(a)
        Return a.Skip(1).ToArray()
    End Function

    Private Function AnswerPro(ByVal f() As Byte) As Byte()
        Dim L As Integer = f.Length
        Dim cmd As Byte = f(6)
        Dim k As String = If(cmd = Asc("N"c) Or cmd = Asc("O"c) Or cmd = Asc("R"c) Or cmd = &HCA Or cmd = &HDA Or cmd = &HB2 Or cmd = &HB5, AES.ProKey(False), ProKey)
        Dim body() As Byte = f.Skip(8).Take(L - 9).ToArray()
        AES.Decrypt4(body, k, 10)
        If f(L - 1) <> 13 OrElse NetManager.Crc(body, 0, body.Length) <> 0 Then
            Console.WriteLine("{0:X2}{1:X8}: CRC wrong, frame refused", Typ, SNr)
            Return Nothing
        End If
        Dim status As Byte = 0
        Dim r() As Byte = Execute(cmd, body.Skip(2).Take(f(7)).ToArray(), status)
        ' 61 | type | SNr | status | LEN | AES(SEQ swapped | data | pad 2D | CRC) | 0D
        Dim n As Integer = ((r.Length + 4 + 15) \ 16) * 16
        Dim e(n - 1) As Byte
        e(0) = body(1) : e(1) = body(0)
        For i As Integer = 2 To n - 3
            e(i) = If(i - 2 < r.Length, r(i - 2), CByte(&H2D))
        Next
        Dim c As Integer = NetManager.Crc(e, 0, n - 2)
        e(n - 2) = CByte(c And 255) : e(n - 1) = CByte(c >> 8)
        AES.Encrypt4(e, k, 10)
        Dim h() As Byte = {&H61, Typ, 0, 0, 0, 0, status, CByte(r.Length)}
        WriteSNr(h, 2, SNr)
        Return h.Concat(e).Concat({CByte(13)}).ToArray()
    End Function

    ' The device's own work for one command; returns the data of its answer.
    Friend Function Execute(ByVal cmd As Byte, ByVal d() As Byte, ByRef status As Byte) As Byte()
        Dim wide As Boolean = IsReader Or IsPro          ' 3-byte EPROM address, 2-byte block
        Dim n As Date = Now + ClockOffset
        ' PRO: C8 (H8°) transponder mode, D5 (U8°) ID data, D1 (Q8°) header, B6 (V6) time zone
        ' info and D0 (P8) holiday periods are kept; D2 (R8°) reads the header back, C5 (E8°) gives
        ' the event count (low byte first).
        If IsPro And (cmd = &HC8 Or cmd = &HD5 Or cmd = &HD1 Or cmd = &HB6 Or cmd = &HD0) Then Conf(cmd) = d : Return {}
        ' MFS (12): F8° (C6) the IO config's zone block and G8° (C7) its logic tables (first
        ' byte: table 0 or 1; the last one sent is kept) are kept.
        If Typ = &H12 And (cmd = &HC6 Or cmd = &HC7) Then Conf(cmd) = d : Return {}
        ' ACM reader (31-3F): U8° (D5) programs extra reader n (n | type | serial; type FF: none),
        ' S8° (D3) gives their count (byte 2) and those fitted (byte 8, bit n-1), V8° (D6) reader n's
        ' type and serial (X, which takes them on, every device takes); P8 (D0) keeps the holiday periods.
        If Typ >= &H31 And Typ <= &H3F Then
            Dim fitted As Byte() = Enumerable.Range(1, 3).Where(Function(i) Conf.ContainsKey(CByte(i)) AndAlso Conf(CByte(i))(1) <> 255).Select(Function(i) CByte(i)).ToArray()
            If cmd = &HD5 Then Conf(d(0)) = d : Return {}
            If cmd = &HD0 Then Conf(cmd) = d : Return {}
            ' Q8 (D1) keeps the service data (SPS1 writes the reader's name) and gives it back when
            ' sent without data, as deviceF's version read asks first; W8 (D7): the Hitag-S key that
            ' the version read writes is kept, and never shown.
            If cmd = &HD1 And d.Length > 0 Then Conf(cmd) = d : Return {}
            If cmd = &HD1 Then Return If(Conf.ContainsKey(cmd), Conf(cmd), {})
            If cmd = &HD7 Then Conf(cmd) = d : Return {}
            If cmd = &HD3 Then Return {0, CByte(fitted.Length), 0, 0, 0, 0, 0, CByte(fitted.Sum(Function(i) 1 << (i - 1))), 0, 0}
            If cmd = &HD6 Then Return If(Conf.ContainsKey(d(0)), Conf(d(0)).Skip(1).ToArray(), {})
        End If
        ' OEM reader (15): S8° (D3) gives the add-on modules fitted (Modules, one digit a slot: 3 a
        ' module with 2 outputs, 1 one with 4) in bytes 3-4, one hex digit a slot.
        If Typ = &H15 And cmd = &HD3 Then Return {0, 0, Convert.ToByte(Mid(Modules & "0000", 1, 2), 16), Convert.ToByte(Mid(Modules & "0000", 3, 2), 16), 0, 0, 0, 0, 0, 0}
        ' Control unit OEM (15): P8 (D0) keeps the holiday periods, as an ACM reader.
        If Typ = &H15 And cmd = &HD0 Then Conf(cmd) = d : Return {}
        ' PTG ACM reader (3C): J8³ (CA) transponder mode and M8³ (CD) ID data are kept. It keeps its
        ' keys as the index numbers els5 writes (key number And FFFFh, less 1, low byte first): O8³
        ' (CF) writes them (index, sByte1, sByte4, time zone), E8³ (C5) deletes those it lists, G8³
        ' (C7) all.
        If Typ = &H3C And (cmd = &HCA Or cmd = &HCD) Then Conf(cmd) = d : Return {}
        If Typ = &H3C And (cmd = &HCF Or cmd = &HC5 Or cmd = &HC7) Then
            Dim size As Integer = If(cmd = &HCF, 5, 2)
            For i As Integer = 0 To d.Length - size Step size
                Dim x As Integer = i
                Keys.RemoveAll(Function(k) k(0) = d(x) And k(1) = d(x + 1))
                If cmd = &HCF Then Keys.Add(d.Skip(i).Take(5).ToArray())
            Next
            If cmd = &HC7 Then Keys.Clear()
            Return {}
        End If
        ' USB reader (24, 63): IA* (E9) gives the key last presented at it (type, number); asked
        ' for a block (data), its 62 bytes: type, number, config (in authentication mode, A0).
        ' LA (EC) writes are kept, PA (F0) reads the last one back.
        If (Typ = &H24 Or Typ = &H63) And cmd = &HE9 Then Return If(d.Length = 0, Shown, Shown.Concat({0, 0, 0, &HA0}).Concat(New Byte(52) {}).ToArray())
        If (Typ = &H24 Or Typ = &H63) And cmd = &HEC Then Conf(cmd) = d : Return {}
        If (Typ = &H24 Or Typ = &H63) And cmd = &HF0 Then Return If(Conf.ContainsKey(&HEC), Conf(&HEC), {0})
        ' 3: the validity config (3E, 3F, 2F) is kept when sent and given back when asked for.
        If cmd = Asc("3"c) Then
            If d.Length > 0 Then Conf(cmd) = d : Return {}
            Return If(Conf.ContainsKey(cmd), Conf(cmd), {})
        End If
        ' O: a P900 (08, 09) keeps its system data (plant number, object password, mode, ...); P8
        ' (D0) its holidays, as K.
        If (Typ = 8 Or Typ = 9) And cmd = Asc("O"c) Then Conf(cmd) = d : Return {}
        If (Typ = 8 Or Typ = 9) And cmd = &HD0 Then cmd = Asc("K"c)
        If Typ < 10 And cmd = &HC4 Then cmd = Asc("F"c)          ' D8: the keys for a device, as F
        If Typ < 10 And "FGHS".Contains(Chr(cmd)) Then Carried(Chr(cmd) & " " & BitConverter.ToString(d, 0, 5)) = d.Skip(5).ToArray() : Return {}
        ' A handheld's event side: O8° (CF) takes the events of the devices it was carried to and
        ' lists those that gave some (type, serial); B8 (C2), P8X (D0), A8 (C1) and 7 list all of
        ' them, in records of 5, 6, 65 and 75 bytes: type and serial, then (6) the key memory size
        ' or (65, 75) the description relayed with S (40 bytes) and the key memory size, which this
        ' stand-in does not know (0), zeros after. J gives one's events as the handheld keeps them,
        ' I those not yet given with J, in 64-byte blocks (16-byte header with the write pointer,
        ' record count * 8, low byte first at bytes 2-3, then 173 8-byte records, FF where
        ' unwritten). A P700/P800 (06, 07) gives I of a type 14 device as a 10-byte header (record
        ' count * 10 at bytes 2-3) and 500 10-byte records (code, date and time as PRO records give
        ' them, key type, number), 80 bytes a block; a P900 (08, 09) gives no header and 8 10-byte
        ' records a block (a lock's 8-byte record and two zero bytes, or as the P700), to the last
        ' one. C8° (C3: 04, then type and serial per device) starts their logs afresh once els5 has
        ' stored them.
        If Typ < 10 And (cmd = &HCF Or cmd = &HC2 Or cmd = &HD0 Or cmd = &HC1 Or cmd = &H37) Then
            For Each a As String In Carried.Keys.Select(Function(k) k.Substring(2)).Distinct()
                Dim b() As Byte = a.Split("-"c).Select(Function(x) Convert.ToByte(x, 16)).ToArray()
                Dim dev As Device = NetManager.Find(b(0), ReadSNr(b, 1))
                If dev Is Nothing Then Continue For
                If Not Logged.ContainsKey(a) Then Logged(a) = New List(Of Byte())
                SyncLock dev
                    Logged(a).AddRange(dev.Events) : dev.Events.Clear()
                End SyncLock
            Next
            Dim size As Integer = If(cmd = &HD0, 6, If(cmd = &HC1, 65, If(cmd = &H37, 75, 5)))
            Return Logged.Where(Function(l) l.Value.Count > 0 Or cmd <> &HCF).Select(Function(l) l.Key.Split("-"c).Select(Function(x) Convert.ToByte(x, 16)).
                Concat(If(size < 65, {}, If(Carried.ContainsKey("S " & l.Key), Carried("S " & l.Key), {}).Concat(Enumerable.Repeat(CByte(32), 40)).Take(40))).
                Concat(New Byte(size - 1) {}).Take(size)).Skip(d(0) * (240 \ size)).Take(240 \ size).SelectMany(Function(x) x).ToArray()
        End If
        If Typ < 10 And (cmd = Asc("J"c) Or cmd = Asc("I"c)) Then
            Dim a As String = BitConverter.ToString(d, 0, 5)
            If Not Logged.ContainsKey(a) Then status = 2 : Return {}
            If cmd = Asc("J"c) Then Handed(a) = Logged(a).Count
            Dim ev As List(Of Byte()) = Logged(a).Skip(If(cmd = Asc("I"c) And Handed.ContainsKey(a), Handed(a), 0)).ToList()
            If Typ >= 6 Then
                Dim r As List(Of Byte()) = ev.Select(Function(e) If(d(0) < &H14, e.Concat({CByte(0), CByte(0)}).ToArray(), ProRecord(e, n, d(0)).Take(10).ToArray())).ToList()
                If Typ >= 8 Then Return r.Skip((d(5) + d(6) * 256) * 8).Take(8).SelectMany(Function(x) x).ToArray()
                r = r.Skip(Math.Max(0, r.Count - 500)).ToList()
                Return New Byte() {0, 0, CByte((r.Count * 10) And 255), CByte((r.Count * 10) >> 8)}.Concat(Enumerable.Repeat(CByte(0), 6)).Concat(r.SelectMany(Function(x) x)).
                    Concat(Enumerable.Repeat(CByte(255), (500 - r.Count) * 10)).Skip(d(5) * 80).Take(80).ToArray()
            End If
            ev = ev.Skip(Math.Max(0, ev.Count - 173)).ToList()
            Return New Byte() {0, 0, CByte((ev.Count * 8) And 255), CByte((ev.Count * 8) >> 8)}.Concat(Enumerable.Repeat(CByte(0), 12)).Concat(ev.SelectMany(Function(x) x)).
                Concat(Enumerable.Repeat(CByte(255), (173 - ev.Count) * 8)).Skip(d(5) * 64).Take(64).ToArray()
        End If
        If Typ < 10 And cmd = &HC3 Then
            For i As Integer = 1 To d.Length - 5 Step 5
                Logged.Remove(BitConverter.ToString(d, i, 5)) : Handed.Remove(BitConverter.ToString(d, i, 5))
            Next
            Return {}
        End If
        If IsPro And cmd = &HD2 Then Return If(Conf.ContainsKey(&HD1), Conf(&HD1), Enumerable.Repeat(CByte(255), 12).ToArray())
        ' PRO: R6 (B2) and U6 (B5) give the production data (hardware, date, serial, variant, lengths).
        If IsPro And cmd = &HB2 Then Return Text.Encoding.ASCII.GetBytes("010226123" & Typ.ToString("X2") & "04500001050030000")
        If IsPro And cmd = &HB5 Then Return Text.Encoding.ASCII.GetBytes("010226123" & Typ.ToString("X2") & "04500010500301234567800")
        If IsPro And cmd = &HC5 Then Return {CByte(Events.Count And 255), CByte(Events.Count >> 8)}
        If IsPro And cmd = Asc("I"c) Then
            ' Up to 10 events as 14-byte PRO records: code, day*8+month\2, (month and 1)*128+
            ' (year-2000)*2+hour\16, (hour and 15)*16+minute\4, (minute and 3)*64, key type, number, 0 0 0 0.
            Dim ev As Byte()() = Events.Take(10).ToArray()
            Events.RemoveRange(0, ev.Length)
            Return ev.SelectMany(Function(e) ProRecord(e, n, Typ)).ToArray()
        End If
        Select Case Chr(cmd)
            Case "Q"c, "U"c
                Return {1, 1, 20, Version}                   ' firmware day, month, year, version
            Case "S"c
                ' ACM reader (31-3F): the card on the field as block | length | type | number.
                If Typ < &H31 Or Not IsReader Then status = 2
                Return If(status = 0, {d(0), CByte(Shown.Length)}.Concat(Shown).ToArray(), {})
            Case "R"c
                Dim s() As Byte = {Door, CByte(If(Events.Count > 0, &HA0, 0))}
                If IsReader Then s = s.Concat({CByte(Keys.Count And 255), CByte(Keys.Count >> 8), CByte(Events.Count And 255), CByte(Events.Count >> 8)}).ToArray()
                Return s
            Case "B"c
                ' len | address (2 bytes, 3 on readers) | data; PRO: address (3 bytes) | data.
                Dim o As Integer = If(IsPro, 0, 1)
                Dim a As Integer = (d(o) + d(o + 1) * 256 + If(wide, d(o + 2) * 65536, 0)) And &HFFFF
                o += If(wide, 3, 2)
                Array.Copy(d, o, Eprom, a, Math.Min(If(IsPro, d.Length, d(0)), Math.Min(d.Length - o, Eprom.Length - a)))
                Return {}
            Case "C"c
                Dim a As Integer = (d(1) + d(2) * 256 + If(wide, d(3) * 65536, 0)) And &HFFFF
                Return Eprom.Skip(a).Take(d(0)).ToArray()
            Case "D"c
                Try
                    Dim t As New Date(d(2) * 100 + d(3), d(1), d(0), d(5), d(6), d(7))
                    ClockOffset = t - Now
                    If d.Length >= 16 Then Dates = d.Skip(8).Take(8).ToArray()
                Catch ex As ArgumentException
                    status = 2
                End Try
                Return {}
            Case "E"c
                Dim t() As Byte = {CByte(n.Day), CByte(n.Month), CByte(n.Year \ 100), CByte(n.Year Mod 100), CByte((CInt(n.DayOfWeek) + 6) Mod 7), CByte(n.Hour), CByte(n.Minute), CByte(n.Second)}
                Return If(wide, t, t.Concat(Dates).ToArray())
            Case "F"c, "G"c
                ' Records of type, number (4 bytes) and what the family adds; G on readers and PRO
                ' sends type and number only.
                Dim full As Integer = If(IsPro, 19, If(IsReader, 21, 6))
                Dim size As Integer = If(cmd = Asc("G"c) And full > 6, 5, full)
                For i As Integer = 0 To d.Length - size Step size
                    Dim k() As Byte = d.Skip(i).Take(size).Concat(Enumerable.Repeat(CByte(0), full - size)).ToArray()
                    Keys.RemoveAll(Function(x) ReadSNr(x, 1) = ReadSNr(k, 1))
                    Keys.Add(k)
                Next
                Return {}
            Case "H"c
                Keys.Clear()
                Return {}
            Case "X"c
                Return {}
            Case "T"c
                Dim blk As Integer = d(0) + If(wide, d(1) * 256, 0)
                Return Keys.Skip(blk * 10).Take(10).SelectMany(Function(x) x).ToArray()
            Case "K"c
                Holidays = d
                Return {}
            Case "L"c
                If d.Length > 0 Then Zones(d(0)) = d.Skip(1).ToArray()
                Return {}
            Case "W"c, "V"c
                ' Control units 14, 15 and ACM readers 32, 34, 36, 3C, 3E, 3F give a PRO record's first 10 bytes.
                Dim ev As Byte()() = Events.Take(8).ToArray()
                Events.RemoveRange(0, ev.Length)
                If Array.IndexOf(New Byte() {&H14, &H15, &H32, &H34, &H36, &H3C, &H3E, &H3F}, Typ) >= 0 Then Return ev.SelectMany(Function(x) ProRecord(x, n, Typ).Take(10)).ToArray()
                Return ev.SelectMany(Function(x) x).ToArray()
            Case Else
                status = 2
                Return {}
        End Select
    End Function

    ' An event (8-byte record) as a PRO record of the year of n for a device of type t: 147 (access
    ' denied) is 129 there, except on a type 14, which reads 129 as an access.
    Private Shared Function ProRecord(ByVal e() As Byte, ByVal n As Date, ByVal t As Byte) As Byte()
        Dim h As Integer = (e(1) And 7) * 4 + e(2) \ 64, m As Integer = e(2) And 63, mo As Integer = e(3) \ 16
        Return New Byte() {If(e(0) = 147 And t <> &H14, CByte(129), e(0)), CByte((e(1) \ 8) * 8 + mo \ 2), CByte((mo And 1) * 128 + (n.Year - 2000) * 2 + h \ 16), CByte((h And 15) * 16 + m \ 4), CByte((m And 3) * 64),
                           CByte(e(3) And 15), e(4), e(5), e(6), e(7), 0, 0, 0, 0}
    End Function

    ' XOR scrambling of the standard frame (b(0) = length, frame from b(1)); its own inverse.
    Private Sub Scramble(ByVal b() As Byte)
        Dim k() As Byte = {CByte(Typ Xor &H48), CByte((SNr >> 24) Xor &H61UI), CByte(((SNr >> 16) And 255UI) Xor &H72UI), CByte(((SNr >> 8) And 255UI) Xor &H72UI), CByte((SNr And 255UI) Xor &H79UI), 0}
        Dim idx As Integer = 2, st As Integer = 4
        For i As Integer = 1 To b(0) - 3
            b(idx) = b(idx) Xor k(st)
            idx += If(idx = 6, 3, 1)
            If st = 0 Then
                k(5) = k(0)
                For j As Integer = 0 To 4
                    k(j) = CByte((k(j) And &H1F) * 8 + (k(j + 1) And &HE0) \ 32)
                Next
                st = 4
            Else
                st -= 1
            End If
        Next
    End Sub

    Private Shared Function Sum(ByVal b() As Byte, ByVal i1 As Integer, ByVal i2 As Integer) As Byte
        Dim s As Integer = 0
        For i As Integer = i1 To i2
            s += b(i)
        Next
        Return CByte(s And 255)
    End Function

    Private Shared Function ReadSNr(ByVal b As IList(Of Byte), ByVal i As Integer) As UInteger
        Return CUInt(b(i)) << 24 Or CUInt(b(i + 1)) << 16 Or CUInt(b(i + 2)) << 8 Or b(i + 3)
    End Function

    Private Shared Sub WriteSNr(ByVal b() As Byte, ByVal i As Integer, ByVal s As UInteger)
        b(i) = CByte(s >> 24) : b(i + 1) = CByte((s >> 16) And 255UI) : b(i + 2) = CByte((s >> 8) And 255UI) : b(i + 3) = CByte(s And 255UI)
    End Sub

End Class
