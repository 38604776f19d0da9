Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Xunit
Imports els5psrv
Imports els5psrv.UDPListener47138

' els5psrv's own start (MainInit, pservtcpF, udpListenerF) for line 1 of the els5line.ini beside
' it (port 9601), with a device list as els5line writes it: one active MF5 reader 48/00001234 at
' 127.0.0.1. Its datagrams go to the address the listener binds (the first IPv4 address of this
' host), from 127.0.0.1.
Public Class PsrvTests

    Private Declare Function GlobalFindAtom Lib "kernel32" Alias "GlobalFindAtomA" (ByVal s As String) As Short
    Private Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal a As Short) As Short
    Private Declare Function CRC16_DataOnTransponder Lib "vbntsvc.dll" (ByRef b As Byte, ByVal len As Integer) As Short

    Private Shared ReadOnly Srv As IPEndPoint
    Private Shared ReadOnly Dir As String = IO.Path.GetDirectoryName(GetType(pservtcpF).Assembly.Location) & "/"
    Private Const ATOM As String = "CHECK_TCP_EVENT5_1"

    Shared Sub New()
        WriteDeviceList(Dir & "psrv-dx1.dat")
        IO.File.Delete(Dir & "psrv-ev1.dat")
        Assert.True(PSRVTCP1.MainInit())
        Global.els5psrv.My.MyProject.Forms.pservtcpF.Show()
        For Each a As IPAddress In Dns.GetHostEntry("").AddressList
            If a.AddressFamily = AddressFamily.InterNetwork AndAlso Srv Is Nothing Then Srv = New IPEndPoint(a, 9601)
        Next
        Assert.Equal(1, PSRVTCP1.LineDeviceCount)
        Wait(Function() udpListenerF_loaded, 5)
        Wait(Function() False, 1)
    End Sub

    Private Shared Function Wait(ByVal done As Func(Of Boolean), ByVal sec As Integer) As Boolean
        Dim t As Date = Now.AddSeconds(sec)
        While Not done() AndAlso Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return done()
    End Function

    Private Shared Sub WriteDeviceList(ByVal f As String)
        Dim aes As New AES128
        Dim r As New CONSTS.PSrvFileType
        r.Initialize()
        Dim b1() As Byte = {1, &H48, 0, 0, &H12, &H34, 1, 5, 0, 0, &H56, &H78, 0, 0, 0, 7}
        Array.Copy(b1, r.tf1_TypSNrAk, 16)
        r.tf2_IPAddr(0) = 2
        Text.Encoding.ASCII.GetBytes("127.0.0.1").CopyTo(r.tf2_IPAddr, 1)
        r.tf3_xdesc(0) = 3 : r.tf4_xdesc(0) = 4 : r.tf5_xdesc(0) = 5 : r.tf6_xdesc(0) = 6
        For i As Integer = 0 To 15
            r.tf7_AESKey(i) = CByte(i + 1) : r.tf8_AESKey(i) = CByte(i + 17)
        Next
        For Each blk As Byte() In {r.tf1_TypSNrAk, r.tf2_IPAddr, r.tf3_xdesc, r.tf4_xdesc, r.tf5_xdesc, r.tf6_xdesc, r.tf7_AESKey, r.tf8_AESKey, r.tf9_AESKey, r.tfA_AESKey}
            aes.Encrypt4(blk, aes.ELS2Key, 10)
        Next
        Dim e As New CONSTS.PSrvFileType
        e.Initialize()
        aes.Encrypt4(e.tf1_TypSNrAk, aes.ELS2Key, 10)
        If IO.File.Exists(f) Then IO.File.Delete(f)
        FileOpen(1, f, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(r))
        FilePut(1, r, 1)
        FilePut(1, e, 2)
        FileClose(1)
    End Sub

    ' A device datagram: to the plant 01/00000007 from 48/000012<snr>, the data, then the nonce and
    ' 14 zero bytes (encrypted) or 2 zero bytes (plain), and the CRC.
    Private Shared Function Packet(ByVal enc As Boolean, ByVal data() As Byte, Optional ByVal snr As Byte = &H34) As Byte()
        Dim p As New List(Of Byte) From {1, 0, 0, 0, 7, &H48, 0, 0, &H12, snr, 0, 20, CByte(data.Length)}
        p.AddRange(data)
        p.AddRange(New Byte(If(enc, 38, 2) - 1) {})
        Dim b() As Byte = p.ToArray()
        Dim c As Integer = CRC16_DataOnTransponder(b(0), b.Length) And &HFFFF
        p.Add(CByte(c And 255)) : p.Add(CByte(c >> 8))
        Return p.ToArray()
    End Function

    ' An event dialog (0x60) with one 14-byte event.
    Private Shared Function EventData(ByVal code As Byte) As Byte()
        Dim d(29) As Byte
        d(0) = &H60 : d(1) = 28 : d(2) = 9 : d(6) = 3 : d(10) = 5 : d(12) = 1
        d(16) = code : d(17) = &HA1 : d(29) = &HEE
        Return d
    End Function

    ' Read shared for writing: a read that denies it makes els5psrv's FileOpen fail (error 75).
    Private Shared Function EventFile(Optional ByVal file As String = "") As Byte()
        Using f As New IO.FileStream(If(file = "", Dir & "psrv-ev1.dat", file), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim b(CInt(f.Length) - 1) As Byte
            f.Read(b, 0, b.Length)
            Return b
        End Using
    End Function

    Private Shared Function PtrIn(Optional ByVal file As String = "") As Integer
        Return BitConverter.ToInt32(EventFile(file), 64000 * 32)
    End Function

    Private Shared Function Record(ByVal n As Integer) As Byte()
        Return EventFile().Skip((n - 1) * 32).Take(32).ToArray()
    End Function

    <Fact>
    Public Sub EventLandsInTheEventFileAndSetsTheAtom()
        Dim a As Short = GlobalFindAtom(ATOM)
        If a <> 0 Then GlobalDeleteAtom(a)
        Dim n As Integer = PtrIn()
        Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim p() As Byte = Packet(True, EventData(&H21))
            Assert.Equal(83, p.Length)
            dev.Send(p, p.Length, Srv)
            Assert.True(Wait(Function() PtrIn() = n + 1, 5))
        End Using
        Dim r() As Byte = Record(n + 1)
        Assert.Equal(New Byte() {&H48, 0, 0, &H12, &H34}, r.Take(5).ToArray())
        Assert.Equal(EventData(&H21).Skip(16).ToArray(), r.Skip(5).Take(14).ToArray())
        ' counter (OSA 3), serial 5, the device's IP, 'M'
        Assert.Equal(New Byte() {0, 0, 0, 3, 0, 5, 127, 0, 0, 1}, r.Skip(19).Take(10).ToArray())
        Assert.Equal(AscW("M"), CInt(r(31)))
        Assert.NotEqual(0, CInt(GlobalFindAtom(ATOM)))
    End Sub

    <Fact>
    Public Sub PacketOfAWrongLengthOrFromAnUnknownDeviceIsDropped()
        Dim n As Integer = PtrIn()
        Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim p() As Byte = Packet(True, EventData(&H22)).Concat({0}).ToArray()
            dev.Send(p, p.Length, Srv)
            p = Packet(False, EventData(&H23), &H35)
            dev.Send(p, p.Length, Srv)
            p = Packet(False, EventData(&H24))
            Assert.Equal(47, p.Length)
            dev.Send(p, p.Length, Srv)
            Assert.True(Wait(Function() PtrIn() > n, 5))
        End Using
        Wait(Function() False, 1)
        Assert.Equal(n + 1, PtrIn())
        Assert.Equal(&H24, CInt(Record(n + 1)(5)))
    End Sub

    <Fact>
    Public Sub AliveIsStoredAndAnsweredWithLogout()
        Dim n As Integer = PtrIn()
        Dim d(173) As Byte
        d(0) = &H61 : d(1) = 172
        d(52) = 11                                   ' DL counter
        d(84) = 1 : d(85) = 1 : d(86) = 1            ' bytes 97-100 of the datagram: 01 01 01 00
        d(131) = &H48 : d(132) = &H10                 ' device type code
        Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim p() As Byte = Packet(True, d)
            Assert.Equal(227, p.Length)
            dev.Send(p, p.Length, Srv)
            Assert.True(Wait(Function() dev.Available > 0, 5))
            Dim from As IPEndPoint = Nothing
            Dim answer() As Byte = dev.Receive(from)
            Assert.Equal(&HAC, CInt(answer(13)))
            Assert.Equal(New Byte() {&H48, 0, 0, &H12, &H34}, answer.Take(5).ToArray())
        End Using
        Assert.Equal(n + 1, PtrIn())
        Dim r() As Byte = Record(n + 1)
        Assert.Equal(New Byte() {&H48, 0, 0, &H12, &H34, 0, 0}, r.Take(7).ToArray())
        Assert.Equal(New Byte() {127, 0, 0, 1, 0, 0, 0, 11}, r.Skip(11).Take(8).ToArray())
        Assert.Equal("AM", Text.Encoding.ASCII.GetString(r, 30, 2))
    End Sub

    ' SDATA from a client names an address and port and carries the packet for them: the packet
    ' goes on to the reader, which has sent this server its event, and to no other host.
    <Fact>
    Public Sub SDataGoesOnToADeviceOnly()
        Dim n As Integer = PtrIn()
        Dim payload() As Byte = {&H48, 0, 0, &H12, &H99, 1, 0, 0, 0, 7, 20, 1, &HAA}
        Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), other As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.2"), 0)),
              client As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim ev() As Byte = Packet(False, EventData(&H26))
            dev.Send(ev, ev.Length, Srv)
            Assert.True(Wait(Function() PtrIn() = n + 1, 5))
            For Each target As UdpClient In {other, dev}
                Dim ep As IPEndPoint = CType(target.Client.LocalEndPoint, IPEndPoint)
                Dim p() As Byte = Text.Encoding.ASCII.GetBytes("SDATA").Concat(ep.Address.GetAddressBytes()).Concat({CByte(ep.Port >> 8), CByte(ep.Port And 255)}).Concat(payload).ToArray()
                client.Send(p, p.Length, Srv)
            Next
            Assert.True(Wait(Function() dev.Available > 0, 5))
            Dim from As IPEndPoint = Nothing
            Assert.Equal(payload, dev.Receive(from))
            Assert.Equal(0, other.Available)
        End Using
    End Sub

    ' Without debug mode, an alive from the known reader whose checksum is broken in transit is
    ' reported in the main window; nothing is stored or answered.
    <Fact>
    Public Sub AliveThatCannotBeUnpackedIsReportedWithoutDebugMode()
        Dim n As Integer = PtrIn()
        Dim d(173) As Byte
        d(0) = &H61 : d(1) = 172
        d(84) = 1 : d(85) = 1 : d(86) = 1
        Dim p() As Byte = Packet(True, d)
        p(226) = p(226) Xor CByte(1)
        Dim txt1 As RichTextBox = Global.els5psrv.My.MyProject.Forms.pservtcpF.txt1
        Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            dev.Send(p, p.Length, Srv)
            Assert.True(Wait(Function() txt1.Text.Contains("UnpackPacket error in received alive packet"), 5), txt1.Text)
            Assert.Equal(0, dev.Available)
        End Using
        Assert.Equal(n, PtrIn())
    End Sub

    ' els5psrv as els5line starts it when the line runs in debug mode (/min /debugmode), from a
    ' copy of its folder for line 3 (port 9603) with this device list: it listens on its port and
    ' takes the reader's event into its new event file (whose ptrIN starts at 1).
    <Fact>
    Public Sub MinimizedInDebugMode_ListensAndTakesAnEvent()
        Dim line3 As String = StartTests.LineFolder(3) & "/", ev3 As String = line3 & "psrv-ev3.dat"
        WriteDeviceList(line3 & "psrv-dx3.dat")
        IO.File.Delete(ev3)
        Dim psi As New ProcessStartInfo("mono", """" & line3 & "els5psrv.exe"" /min /debugmode") With {.UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi), dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim listens As Boolean = Wait(Function() IO.File.ReadAllText("/proc/net/udp").Contains(":2583 "), 20)
            If listens Then
                Dim ev() As Byte = Packet(False, EventData(&H25))
                dev.Send(ev, ev.Length, New IPEndPoint(Srv.Address, 9603))
                Wait(Function() PtrIn(ev3) = 2, 5)
            End If
            If Not p.HasExited Then p.Kill()
            Assert.True(listens)
        End Using
        Assert.Equal(2, PtrIn(ev3))
        Assert.Equal(&H25, CInt(EventFile(ev3)(32 + 5)))
    End Sub
End Class
