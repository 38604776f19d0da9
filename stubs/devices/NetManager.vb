' Stand-in for an ELS NetManager (IP bridge, device types C0-CF) on 127.0.0.1, TCP port 19000:
' it decodes each frame (02 | LEN | AES "1_15" blocks | CRC lo | CRC hi | 03, CRC-16 over the
' blocks) with the project's AES128 and answers from its own state: what T_, Q_, K_, L_, S_ and
' 1_ write is read back by H_, R_, J_ and G_; K_ sets the key it uses after the next logout.
' A frame with a wrong CRC or for another type/serial number is not answered.
' Start: mono devices.exe [port] [type hex2] [serial hex8]   (19000 C0 00000001)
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

    Public Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 19000)
        If args.Length > 1 Then Typ = Convert.ToByte(args(1), 16)
        If args.Length > 2 Then SNr = Convert.ToUInt32(args(2), 16)
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        If port = 19000 Then Discovery.Start(Typ, SNr, Lock, AddressOf Decode, AddressOf Frame, AddressOf Crc, Sub(p) IpPara = p)
        Console.WriteLine("NetManager {0:X2}{1:X8} on 127.0.0.1:{2}", Typ, SNr, port)
        Do
            Dim c As TcpClient = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(c))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Dim s As NetworkStream = c.GetStream()
        Dim buf As New List(Of Byte)
        Dim b(511) As Byte
        Try
            Do
                Dim n As Integer = s.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                buf.AddRange(b.Take(n))
                Do While buf.Count >= 2 AndAlso buf.Count >= buf(1) + 3
                    Dim frame() As Byte = buf.Take(buf(1) + 3).ToArray()
                    buf.RemoveRange(0, frame.Length)
                    Dim reply() As Byte = Nothing
                    SyncLock Lock
                        reply = Answer(frame, c)
                    End SyncLock
                    If reply IsNot Nothing Then s.Write(reply, 0, reply.Length)
                Loop
                If buf.Count > 0 AndAlso buf(0) <> 2 Then buf.Clear()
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
        If cmd <> "I"c And cmd <> "A"c And cmd <> "V"c And cmd <> "0"c And LoggedIn IsNot c Then Return Frame(Err("LOG"), Key)
        Dim r() As Byte = data
        Select Case cmd
            Case "I"c
                If LoggedIn IsNot Nothing AndAlso LoggedIn IsNot c AndAlso LoggedIn.Connected Then Return Frame(Err("BSY"), Key)
                LoggedIn = c : r = {}
            Case "A"c : r = {0}
            Case "V"c : r = New Byte() {1, 6}.Concat(Text.Encoding.ASCII.GetBytes("NETMANAGER ")).ToArray()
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
    Private Function Crc(ByVal b() As Byte, ByVal start As Integer, ByVal count As Integer) As Integer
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
