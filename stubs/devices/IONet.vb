' MKC-IONet side of the device stand-in: the I/O module whose digital outputs els5-alarm switches
' (003_els5alarm mod_SendRemote). On 127.0.0.1 over TCP (the host answers its ping). On connect it
' sends its layout frame (30 00 | .. | length | .. | name size, offset | count, table offset of
' D-IN, D-OUT, D-IO, A-IN, A-OUT; the tables point to elements: id 3002/3003 | rev | size | .. |
' name size, offset | value offset | name) and then, a moment later, its value frame (30 01 | .. |
' length | .. | value, changed flag per I/O). A value frame sent to it sets each output whose
' changed flag is 1 and is answered with the module's values. Other data gets no answer.
' Start: an argument IONET:port (0: a free one, printed) among those of devices.exe.
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module IONet

    Private Const IN_CNT As Integer = 6, OUT_CNT As Integer = 6
    Private ReadOnly Values(8 + 2 * (IN_CNT + OUT_CNT) - 1) As Byte
    Private ReadOnly Lock As New Object

    ' Starts the module for an IONET:port argument; returns the other arguments.
    Public Function Start(ByVal args() As String) As String()
        Dim a As String = args.FirstOrDefault(Function(x) x.StartsWith("IONET:", StringComparison.OrdinalIgnoreCase))
        If a Is Nothing Then Return args
        Dim l As New TcpListener(IPAddress.Loopback, CInt(a.Substring(6)))
        l.Start()
        Console.WriteLine("MKC-IONet on 127.0.0.1:{0}", CType(l.LocalEndpoint, IPEndPoint).Port)
        Dim th As New Thread(Sub()
                                 Do
                                     Dim c As TcpClient = l.AcceptTcpClient()
                                     Dim t As New Thread(Sub() Serve(c))
                                     t.IsBackground = True
                                     t.Start()
                                 Loop
                             End Sub)
        th.IsBackground = True
        th.Start()
        Return args.Where(Function(x) x IsNot a).ToArray()
    End Function

    Private Sub PutWord(ByVal b As List(Of Byte), ByVal ofs As Integer, ByVal v As Integer)
        b(ofs) = CByte(v >> 8) : b(ofs + 1) = CByte(v And 255)
    End Sub

    Private Function Layout() As Byte()
        Dim b As New List(Of Byte)(New Byte(&H1F) {})
        b(0) = &H30
        Dim name() As Byte = Text.Encoding.ASCII.GetBytes("MKC-IONet" & Chr(0))
        PutWord(b, 8, name.Length) : PutWord(b, &HA, b.Count) : b.AddRange(name)
        Dim n As Integer = 0
        For Each g In {New With {.cnt = IN_CNT, .hdr = &HC, .id = &H3002, .nm = "IN"}, New With {.cnt = OUT_CNT, .hdr = &H10, .id = &H3003, .nm = "OUT"}}
            Dim tbl As Integer = b.Count
            PutWord(b, g.hdr, g.cnt) : PutWord(b, g.hdr + 2, tbl)
            b.AddRange(New Byte(2 * g.cnt - 1) {})
            For i As Integer = 0 To g.cnt - 1
                Dim e As Integer = b.Count
                Dim en() As Byte = Text.Encoding.ASCII.GetBytes(g.nm & (i + 1) & Chr(0))
                PutWord(b, tbl + 2 * i, e)
                b.AddRange(New Byte(&HF) {})
                PutWord(b, e, g.id) : PutWord(b, e + 4, &H10 + en.Length)
                PutWord(b, e + 8, en.Length) : PutWord(b, e + &HA, &H10) : PutWord(b, e + &HC, 8 + 2 * n)
                b.AddRange(en)
                n += 1
            Next
        Next
        PutWord(b, 4, b.Count)
        Return b.ToArray()
    End Function

    Private Function ValueFrame() As Byte()
        Values(0) = &H30 : Values(1) = 1 : Values(4) = 0 : Values(5) = CByte(Values.Length)
        Return CType(Values.Clone(), Byte())
    End Function

    Private Sub Serve(ByVal c As TcpClient)
        Dim s As NetworkStream = c.GetStream()
        Dim b(511) As Byte
        Try
            Dim f() As Byte = Layout()
            s.Write(f, 0, f.Length)
            Thread.Sleep(300)           ' the program reads each frame by itself
            SyncLock Lock
                f = ValueFrame()
            End SyncLock
            s.Write(f, 0, f.Length)
            Do
                Dim n As Integer = s.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                If n <> Values.Length OrElse b(0) <> &H30 OrElse b(1) <> 1 OrElse b(4) * 256 + b(5) <> n Then Continue Do
                SyncLock Lock
                    For i As Integer = 8 + 2 * IN_CNT To Values.Length - 2 Step 2
                        If b(i + 1) = 1 Then Values(i) = b(i)
                    Next
                    f = ValueFrame()
                End SyncLock
                s.Write(f, 0, f.Length)
            Loop
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

End Module
