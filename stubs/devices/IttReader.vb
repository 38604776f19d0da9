' Stand-in for an intelligent reader (device type 2E/2F, S-Line) that reports to belbeza, the ISRV
' of its line (part of the device stand-in program, see NetManager.vb for its start). A key
' presented at it (input line "key 2F SSSSSSSS KT KKKKKKKK", Device.Present) is sent as its event:
' DF | 20 | key type | key number | 3 bytes 0 | block 1 | object password | download counter (low
' byte first), packed by the win32 stand-in's DIALOGS_packPacket4 from type 26 and its serial
' number to the plant (01 + plant number), with the prefix SDATA | its IPv4 address | its port, as
' els5psrv forwards it, to belbeza's UDP port. The answer (DF00, DF02) comes back to that port and
' is printed; belbeza then programs the reader over TCP on the same port number. Each packet
' (command | length | data) is answered command | 01 | 00 in a packet with the same time and
' counter; EC writes a block of the key last presented (block number in data byte 0, word offset
' and word count in bytes 4 and 5, the words from byte 38), A7 and F4 are kept per key, other
' commands get result 01. The key's blocks 1 and 2 (object password in bytes 12-15) and the
' highest counter received go out with its next event.
' Start: an argument ITT:TT:SSSSSSSS:address:port:plant of devices.exe, e.g.
'   ITT:2F:00001234:<belbeza's address>:47141:00000007   (port 47140 + line number; plant: the 8
'   digits after 01 of belbeza's plant address). It listens on 127.0.0.1 on a free port (printed).
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class IttReader
    Inherits Device

    Private Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    Private Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer

    Private ReadOnly Isrv As IPEndPoint
    Private ReadOnly Plant() As Byte
    Private ReadOnly Self() As Byte
    Private ReadOnly Udp As UdpClient
    Private ReadOnly Stored As New Dictionary(Of String, Byte())   ' "key/EC01", "key/A7", "key/F4"
    Private Current As String = ""
    Private DLCounter As UInteger = 0
    Private EventCount As Integer = 0

    ' Starts a reader for each ITT: argument and adds it to devs; returns the other arguments.
    Public Shared Function Start(ByVal args() As String, ByVal devs As List(Of Device)) As String()
        Dim mine As Func(Of String, Boolean) = Function(x) x.StartsWith("ITT:", StringComparison.OrdinalIgnoreCase)
        For Each a As String In args.Where(mine)
            Dim p() As String = Split(a, ":")
            devs.Add(New IttReader(Convert.ToByte(p(1), 16), Convert.ToUInt32(p(2), 16), New IPEndPoint(IPAddress.Parse(p(3)), CInt(p(4))), Convert.ToUInt32(p(5), 16)))
        Next
        Return args.Where(Function(x) Not mine(x)).ToArray()
    End Function

    Private Sub New(ByVal t As Byte, ByVal s As UInteger, ByVal isrv As IPEndPoint, ByVal plant As UInteger)
        MyBase.New(t, s, "")
        Me.Isrv = isrv
        Me.Plant = New Byte() {1}.Concat(Be(plant)).ToArray()
        Self = New Byte() {&H26}.Concat(Be(s)).ToArray()
        Udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(Udp.Client.LocalEndPoint, IPEndPoint).Port
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("ITT reader {0:X2}{1:X8} on 127.0.0.1:{2}, ISRV {3}", t, s, port, isrv)
        Dim th As New Thread(Sub()
                                 Do
                                     Dim from As New IPEndPoint(IPAddress.Any, 0)
                                     Dim d() As Byte = Unpack(Udp.Receive(from), Nothing)
                                     Console.WriteLine("{0:X2}{1:X8}: answer {2}", Typ, SNr, BitConverter.ToString(d).Replace("-", ""))
                                 Loop
                             End Sub)
        th.IsBackground = True
        th.Start()
        Dim tt As New Thread(Sub()
                                 Do
                                     Dim c As TcpClient = l.AcceptTcpClient()
                                     Dim t2 As New Thread(Sub() Serve(c))
                                     t2.IsBackground = True
                                     t2.Start()
                                 Loop
                             End Sub)
        tt.IsBackground = True
        tt.Start()
    End Sub

    Private Shared Function Be(ByVal v As UInteger) As Byte()
        Return New Byte() {CByte(v >> 24), CByte((v >> 16) And 255UI), CByte((v >> 8) And 255UI), CByte(v And 255UI)}
    End Function

    Private Function Block(ByVal name As String, ByVal size As Integer) As Byte()
        Dim b() As Byte = Nothing
        If Not Stored.TryGetValue(name, b) Then b = New Byte(size - 1) {}
        If b.Length < size Then Array.Resize(b, size)
        Return b
    End Function

    ' The key's event to belbeza, as els5psrv forwards it.
    Public Overrides Sub Present(ByVal keyTyp As Byte, ByVal keyNr As UInteger)
        Dim ev As New List(Of Byte) From {&HDF, 32, keyTyp}
        Dim cnt As Integer
        SyncLock Me
            Current = keyTyp.ToString("X2") & keyNr.ToString("X8")
            ev.AddRange(Be(keyNr)) : ev.AddRange({0, 0, 0})
            ev.AddRange(Block(Current & "/EC01", 16).Take(16))
            ev.AddRange(Block(Current & "/EC02", 16).Skip(12).Take(4))
            ev.AddRange(Be(DLCounter).Reverse())
            EventCount += 1 : cnt = EventCount
        End SyncLock
        Dim pkt(255) As Byte, data() As Byte = ev.ToArray()
        Dim n As Integer = DIALOGS_packPacket4(pkt(0), pkt.Length, Plant(0), DateTimeOffset.UtcNow.ToUnixTimeSeconds(), cnt, 0, 20, 5, data(0), data.Length, Self(0))
        Dim ep As IPEndPoint = CType(Udp.Client.LocalEndPoint, IPEndPoint)
        Dim dgram As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("SDATA"))
        dgram.AddRange(ep.Address.GetAddressBytes()) : dgram.AddRange({CByte(ep.Port >> 8), CByte(ep.Port And 255)})
        dgram.AddRange(pkt.Take(n))
        Udp.Send(dgram.ToArray(), dgram.Count, Isrv)
        Console.WriteLine("{0:X2}{1:X8}: key {2:X2}/{3:X8} sent to {4}", Typ, SNr, keyTyp, keyNr, Isrv)
    End Sub

    Private Function Unpack(ByVal p() As Byte, ByVal nonce() As Byte) As Byte()
        Dim d(255) As Byte, tmo As Integer
        If nonce Is Nothing Then nonce = New Byte(23) {}
        Dim n As Integer = DIALOGS_unpackPacket4(d(0), d.Length, p(0), p.Length, Plant(0), 0, tmo, Self(0), nonce(0))
        Return d.Take(Math.Max(n, 0)).ToArray()
    End Function

    ' belbeza's programming commands: one packet (13 bytes header, data in 16-byte blocks, nonce
    ' 24, CRC 2) at a time.
    Private Sub Serve(ByVal c As TcpClient)
        Dim s As NetworkStream = c.GetStream()
        Dim buf As New List(Of Byte)
        Dim b(1023) As Byte
        Try
            Do
                Dim n As Integer = s.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                buf.AddRange(b.Take(n))
                While buf.Count >= 13 AndAlso buf.Count >= 39 + ((buf(12) + 15) \ 16) * 16
                    Dim p() As Byte = buf.Take(39 + ((buf(12) + 15) \ 16) * 16).ToArray()
                    buf.RemoveRange(0, p.Length)
                    Dim nonce(23) As Byte
                    Dim d() As Byte = Unpack(p, nonce)
                    If d.Length < 2 Then Continue While
                    Dim r() As Byte = {d(0), 1, Command(d, BitConverter.ToUInt32(nonce, 8))}
                    Dim pkt(255) As Byte
                    Dim k As Integer = DIALOGS_packPacket4(pkt(0), pkt.Length, Plant(0), BitConverter.ToInt64(nonce, 0), BitConverter.ToInt32(nonce, 8), BitConverter.ToInt32(nonce, 12), 0, 5, r(0), r.Length, Self(0))
                    s.Write(pkt, 0, k)
                End While
            Loop
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

    ' Keeps what a command writes for the key last presented; returns the result code.
    Private Function Command(ByVal d() As Byte, ByVal counter As UInteger) As Byte
        Dim x() As Byte = d.Skip(2).ToArray()
        SyncLock Me
            DLCounter = Math.Max(DLCounter, counter)
            Console.WriteLine("{0:X2}{1:X8}: {2:X2} {3}", Typ, SNr, d(0), BitConverter.ToString(x).Replace("-", ""))
            Select Case d(0)
                Case &HEC
                    If x.Length < 38 + 4 * x(5) Then Return 1
                    Dim name As String = Current & "/EC" & x(0).ToString("X2")
                    Dim blk() As Byte = Block(name, 4 * (x(4) + x(5)))
                    Array.Copy(x, 38, blk, 4 * x(4), 4 * x(5))
                    Stored(name) = blk
                Case &HA7, &HF4
                    Stored(Current & "/" & d(0).ToString("X2")) = x
                Case Else
                    Return 1
            End Select
        End SyncLock
        Return 0
    End Function

End Class
