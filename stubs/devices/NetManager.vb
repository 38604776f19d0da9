' Device stand-in: the locks, readers and NetManagers (IP bridges) of a line, on 127.0.0.1 over TCP.
' One port serves the devices given at the start; each answers only frames for its own type and
' serial number. Locks and readers are in Device.vb. The NetManager (device types C0-CF):
' it decodes each frame (02 | LEN | AES "1_15" blocks | CRC lo | CRC hi | 03, CRC-16 over the
' blocks) with the project's AES128 and answers from its own state: what T_, Q_, K_, L_, S_ and
' 1_ write is read back by H_, R_, J_ and G_; K_ sets the key it uses after the next logout; U_
' (no login needed, as A_ and V_) gives its version and label.
' A frame with a wrong CRC or for another type/serial number is not answered.
' Start: mono devices.exe port TT:SSSSSSSS[:PROKEY32] ...   (port 0: a free one, printed; address:port
' serves on another loopback address, e.g. 127.0.0.2:29730)
'   e.g. mono devices.exe 19000 C0:00000001 11:00001234 35:00000042 47:00000007
' Input lines "key TT SSSSSSSS KT KKKKKKKK" present a key (type KT, number K) at a device;
' "modules 15 SSSSSSSS 31" fits an OEM reader with add-on modules (one digit a slot: 3 or 1).
' An argument that is a path serves a serial line there (SerialLink.vb); PSRV:... adds a UDP device
' that reports its events to els5psrv (PsrvReader.vb).
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module NetManager

    Private Typ As Byte = &HC0
    Private SNr As UInteger = 1
    Private ReadOnly AES As New AES128
    Private ReadOnly Lock As New Object
    Private Key As String = AES.Key(False)
    Private PendingKey As String = ""
    Private LoggedIn As TcpClient = Nothing
    Private IpPara As Byte() = {0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0}
    Private PSrvPara As Byte() = {0, 0, 0, 0, 0, 0}
    Private PushPara As Byte() = {}
    Private DevicePara As Byte() = {0, 0, 0, 0, 0, 0, 0}
    Private DbServerNames As Byte() = {}
    Private ReadOnly ProKey As Byte() = Guid.NewGuid().ToByteArray()

    Private ReadOnly AllDevices As New List(Of Device)

    Public Sub Main(ByVal args() As String)
        Start(args)
        Do
            Dim p() As String = Split(Trim(Console.ReadLine() & ""), " ")
            If p.Length = 5 AndAlso p(0) = "key" Then
                Dim d As Device = Find(Convert.ToByte(p(1), 16), Convert.ToUInt32(p(2), 16))
                If d IsNot Nothing Then d.Present(Convert.ToByte(p(3), 16), Convert.ToUInt32(p(4), 16))
            ElseIf p.Length = 4 AndAlso p(0) = "modules" Then
                Dim d As Device = Find(Convert.ToByte(p(1), 16), Convert.ToUInt32(p(2), 16))
                If d IsNot Nothing Then d.Modules = p(3)
            ElseIf p(0) = "" Then
                Thread.Sleep(200)
            End If
        Loop
    End Sub

    ' Listens on args(0) (0: a free port) for the devices args(1..); returns the port.
    Public Function Start(ByVal args() As String) As Integer
        args = IONet.Start(args)
        Dim devs As New List(Of Device)
        args = IttReader.Start(args, devs)
        args = PsrvReader.Start(args, devs)
        For Each a As String In args.Skip(1)
            If a.StartsWith("/") Then SerialLink.Start(a, devs) : Continue For
            Dim p() As String = Split(a, ":")
            Dim t As Byte = Convert.ToByte(p(0), 16)
            If t >= &HC0 And t <= &HCF Then
                Typ = t : SNr = Convert.ToUInt32(p(1), 16)
            Else
                devs.Add(New Device(t, Convert.ToUInt32(p(1), 16), If(p.Length > 2, p(2), "")))
            End If
        Next
        SyncLock Lock
            AllDevices.AddRange(devs)
        End SyncLock
        Dim at() As String = Split(If(args.Length > 0, args(0), "19000"), ":")
        Dim addr As IPAddress = If(at.Length > 1, IPAddress.Parse(at(0)), IPAddress.Loopback)
        Dim l As New TcpListener(addr, CInt(at(at.Length - 1)))
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        If port = 19000 Then Discovery.Start(Typ, SNr, Lock, AddressOf Decode, AddressOf Frame, AddressOf Crc, Sub(p) IpPara = p)
        Console.WriteLine("NetManager {0:X2}{1:X8}, {2} devices on {4}:{3}", Typ, SNr, devs.Count, port, addr)
        RadioLink.Start(addr, port, devs)
        Dim th As New Thread(Sub()
                                 Do
                                     Dim c As TcpClient = l.AcceptTcpClient()
                                     Dim t As New Thread(Sub() Serve(c, devs))
                                     t.IsBackground = True
                                     t.Start()
                                 Loop
                             End Sub)
        th.IsBackground = True
        th.Start()
        Return port
    End Function

    Public Function Find(ByVal t As Byte, ByVal s As UInteger) As Device
        SyncLock Lock
            Return AllDevices.FirstOrDefault(Function(d) d.Typ = t And d.SNr = s)
        End SyncLock
    End Function

    ' Length of the frame at the start of buf: 0 while incomplete, -1 if buf starts with no frame.
    Private Function FrameLength(ByVal buf As List(Of Byte), ByVal devs As List(Of Device)) As Integer
        If buf.Count = 0 Then Return 0
        Dim n As Integer = -1
        If buf(0) = 2 AndAlso buf.Count >= 2 Then n = buf(1) + 3
        If buf(0) = 2 AndAlso buf.Count < 2 Then Return 0
        If buf(0) = &H41 Then
            If buf.Count < 8 Then Return 0
            n = buf(7) + 10
            For Each d As Device In devs
                If d.ProLength(buf) > 0 Then n = d.ProLength(buf)
            Next
        End If
        ' A DIALOGS packet (a USB device's, which DOMHID carries here): type | SNr | ... | LEN at 12 |
        ' data padded to 16 | nonce (24) | CRC.
        If n < 0 AndAlso devs.Any(Function(d) d.Typ = buf(0)) Then n = If(buf.Count < 13, 0, ((buf(12) + 15) \ 16) * 16 + 39)
        If n > 0 AndAlso buf.Count < n Then Return 0
        Return n
    End Function

    Private Sub Serve(ByVal c As TcpClient, ByVal devs As List(Of Device))
        Dim s As NetworkStream = c.GetStream()
        Dim buf As New List(Of Byte)
        Dim b(511) As Byte
        Try
            Do
                Dim n As Integer = s.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                buf.AddRange(b.Take(n))
                Do
                    Dim fl As Integer = FrameLength(buf, devs)
                    If fl < 0 Then buf.Clear()
                    If fl <= 0 Then Exit Do
                    Dim frame() As Byte = buf.Take(fl).ToArray()
                    buf.RemoveRange(0, fl)
                    Dim reply() As Byte = Nothing
                    If frame(0) = 2 Then
                        SyncLock Lock
                            reply = Answer(frame, c)
                        End SyncLock
                    ElseIf frame(0) <> &H41 Then
                        reply = Dialogs.Answer(frame, devs)
                    Else
                        For Each d As Device In devs
                            If reply Is Nothing Then reply = d.Answer(frame)
                        Next
                    End If
                    If reply IsNot Nothing Then s.Write(reply, 0, reply.Length)
                Loop
            Loop
        Catch ex As Exception
        End Try
        SyncLock Lock
            If LoggedIn Is c Then LoggedIn = Nothing
        End SyncLock
        c.Close()
    End Sub

    Private Function Answer(ByVal f() As Byte, ByVal c As TcpClient) As Byte()
        Dim len As Integer = f(1)
        If f(0) <> 2 OrElse f(len + 2) <> 3 OrElse (len - 2) Mod 16 <> 0 OrElse len < 18 Then Return Nothing
        If Crc(f, 2, len) <> 0 Then Return Nothing
        Dim d() As Byte = Decode(f.Skip(2).Take(len - 2).ToArray(), Key)
        If d Is Nothing OrElse d.Length < 6 Then Return Frame(Err("AES"), AES.Key(False))
        Dim cmd As Char = Chr(d(0))
        Dim data() As Byte = d.Skip(6).ToArray()
        Dim sn As UInteger = CUInt(d(2)) << 24 Or CUInt(d(3)) << 16 Or CUInt(d(4)) << 8 Or d(5)
        If d(1) <> Typ Or (sn <> SNr And sn <> &HFFFFFFFFUI) Then Return Nothing
        If cmd <> "I"c And cmd <> "A"c And cmd <> "V"c And cmd <> "U"c And cmd <> "0"c And LoggedIn IsNot c Then Return Frame(Err("LOG"), Key)
        Dim r() As Byte = data
        Select Case cmd
            Case "I"c
                If LoggedIn IsNot Nothing AndAlso LoggedIn IsNot c AndAlso LoggedIn.Connected Then Return Frame(Err("BSY"), Key)
                LoggedIn = c : r = {}
            Case "A"c : r = {0}
            Case "V"c : r = New Byte() {1, 6}.Concat(Text.Encoding.ASCII.GetBytes("NETMANAGER ")).ToArray()
            Case "U"c : r = New Byte() {1, 6, 0, 0, 0}.Concat(Text.Encoding.ASCII.GetBytes("NETMANAGER ")).Concat({0, 0}).ToArray()
            Case "0"c : r = {}
            Case "T"c : IpPara = data
            Case "H"c : r = IpPara
            Case "Q"c : PSrvPara = data
            Case "R"c : r = PSrvPara
            Case "L"c : PushPara = data
            Case "J"c : r = PushPara
            Case "S"c : DevicePara = data
            Case "G"c : r = DevicePara
            Case "1"c : DbServerNames = data
            Case "K"c : PendingKey = New String(data.Take(16).Select(Function(x) Chr(x)).ToArray())
            Case "W"c : r = New Byte() {1}.Concat(ProKey).ToArray()
            Case "B"c, "O"c
            Case Else : Return Frame(Err("CMD"), Key)
        End Select
        Dim reply() As Byte = New Byte() {CByte(d(0) Xor &H20), Typ, CByte(SNr >> 24), CByte((SNr >> 16) And 255UI), CByte((SNr >> 8) And 255UI), CByte(SNr And 255UI)}.Concat(r).ToArray()
        Dim fr() As Byte = Frame(reply, Key)
        If cmd = "O"c Then
            LoggedIn = Nothing
            If PendingKey <> "" Then Key = PendingKey : PendingKey = ""
        End If
        Return fr
    End Function

    Private Function Err(ByVal code As String) As Byte()
        Return New Byte() {Asc("e"c), Typ, CByte(SNr >> 24), CByte((SNr >> 16) And 255UI), CByte((SNr >> 8) And 255UI), CByte(SNr And 255UI)}.Concat(Text.Encoding.ASCII.GetBytes(code)).ToArray()
    End Function

    ' Blocks of 16: header 15 (more follow) or 16 + count (last), then 15 data bytes.
    Private Function Decode(ByVal blocks() As Byte, ByVal k As String) As Byte()
        Dim r As New List(Of Byte)
        For i As Integer = 0 To blocks.Length - 16 Step 16
            Dim b() As Byte = blocks.Skip(i).Take(16).ToArray()
            AES.Decrypt4(b, k, 10)
            Dim last As Boolean = i + 16 >= blocks.Length
            If last And (b(0) And &HF0) = 16 Then
                r.AddRange(b.Skip(1).Take(b(0) And 15))
            ElseIf b(0) = 15 And Not last Then
                r.AddRange(b.Skip(1))
            Else
                Return Nothing
            End If
        Next
        Return r.ToArray()
    End Function

    Private Function Frame(ByVal data() As Byte, ByVal k As String) As Byte()
        Dim blocks As New List(Of Byte)
        Dim n As Integer = Math.Max(1, (data.Length + 14) \ 15)
        For i As Integer = 0 To n - 1
            Dim b(15) As Byte
            Dim cnt As Integer = Math.Min(15, data.Length - i * 15)
            b(0) = CByte(If(i = n - 1, 16 + cnt, 15))
            Array.Copy(data, i * 15, b, 1, cnt)
            AES.Encrypt4(b, k, 10)
            blocks.AddRange(b)
        Next
        Dim f As New List(Of Byte) From {2, CByte(blocks.Count + 2)}
        f.AddRange(blocks)
        Dim cs As Integer = Crc(f.ToArray(), 2, blocks.Count)
        f.AddRange({CByte(cs And 255), CByte(cs >> 8), 3})
        Return f.ToArray()
    End Function

    ' CRC-16, reflected polynomial 8408h, start 0, as the NetManager frames use it.
    Friend Function Crc(ByVal b() As Byte, ByVal start As Integer, ByVal count As Integer) As Integer
        Dim c As Integer = 0
        For i As Integer = start To start + count - 1
            Dim x As Integer = b(i)
            For j As Integer = 0 To 7
                c = If(((c Xor x) And 1) = 1, (c >> 1) Xor &H8408, c >> 1)
                x >>= 1
            Next
        Next
        Return c
    End Function

End Module
