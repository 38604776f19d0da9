' Radio side of the device stand-in: the PRO locks of the line as the RF stick stand-in
' (stubs/stkcom) reaches them, by UDP on 127.0.0.1 with the same port number as the TCP port of
' NetManager.vb. A radio command (count | 10 | PhyCtrl | seq | 20 | 19 | L | 01 | 11 | wake |
' sync word hi lo | cmd | LEN | AES blocks) goes to the PRO lock whose serial number ends in the
' sync word (as 002's STKCOM_4 derives it); the lock's answer (61 | type | SNr | status | LEN |
' AES blocks | 0D) comes back after a Phy-ACK (02 | 10 | 01) as count | 20 | 00 | seq | 10 | 06 |
' L | 01 | 11 | 00 | sync word | status | LEN | AES blocks. Other packets are not answered.
' Broadcast sends a V2/5e device's broadcast (its DIALOGS packet) or a PRO lock's (ProBroadcast)
' to the stick last heard. A DIALOGS packet that domcom5e sends through the stick (count | 10 |
' PhyCtrl | seq | 20 | packet) is answered by Dialogs.vb after a Phy-ACK, as count | 20 | 00 | seq | 10 | answer.
' DIALOGS packets that domcom5e sends over UDP to a device here are answered by Dialogs.vb, a
' device's own frame (an online device, as els5 reaches it over UDP) by the device.
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module RadioLink

    Private Air As UdpClient, Stick As IPEndPoint

    Public Sub Start(ByVal addr As IPAddress, ByVal port As Integer, ByVal devs As List(Of Device))
        Dim u As New UdpClient(New IPEndPoint(addr, port))
        Air = u
        Dim th As New Thread(Sub()
                                 Do
                                     Dim from As New IPEndPoint(IPAddress.Any, 0)
                                     Dim q() As Byte = u.Receive(from)
                                     Dim a() As Byte = Dialogs.Answer(q, devs)
                                     If a IsNot Nothing Then u.Send(a, a.Length, from) : Continue Do
                                     If q.Length > 36 AndAlso q(0) = q.Length - 1 AndAlso q(1) = &H10 AndAlso q(4) = &H20 Then a = Dialogs.Answer(q.Skip(5).ToArray(), devs)
                                     If a IsNot Nothing Then
                                         Stick = from
                                         u.Send({2, &H10, 1}, 3, from)
                                         a = New Byte() {CByte(a.Length + 4), &H20, 0, q(3), &H10}.Concat(a).ToArray()
                                         u.Send(a, a.Length, from) : Continue Do
                                     End If
                                     If q.Length > 8 And q.Length < 256 Then a = devs.Select(Function(d) d.Answer(q)).FirstOrDefault(Function(x) x IsNot Nothing)
                                     If a IsNot Nothing Then u.Send(a, a.Length, from) : Continue Do
                                     a = Answer(q, devs)
                                     Stick = from
                                     If a IsNot Nothing Then
                                         u.Send({2, &H10, 1}, 3, from)
                                         u.Send(a, a.Length, from)
                                     End If
                                 Loop
                             End Sub)
        th.IsBackground = True
        th.Start()
        ' A UDP device's alive (Dialogs.Alive) goes out every 2 s to the broadcast on this port,
        ' which reaches this machine's addresses.
        Dim al As New Thread(Sub()
                                 Do
                                     For Each d As Device In devs
                                         Dim a() As Byte = Dialogs.Alive(d)
                                         If a Is Nothing Then Continue For
                                         For Each ip As IPAddress In Dns.GetHostAddresses(Dns.GetHostName()).Where(Function(x) x.AddressFamily = AddressFamily.InterNetwork)
                                             u.Send(a, a.Length, New IPEndPoint(ip, port))
                                         Next
                                     Next
                                     Thread.Sleep(2000)
                                 Loop
                             End Sub)
        al.IsBackground = True
        al.Start()
    End Sub

    ' Frame: count | 80 | 00 | 00 | 00 | sync word (low byte first) | 00 | packet.
    Public Sub Broadcast(ByVal pkt() As Byte, ByVal sync As Integer)
        Dim f() As Byte = New Byte() {CByte(pkt.Length + 7), &H80, 0, 0, 0, CByte(sync And 255), CByte(sync >> 8), 0}.Concat(pkt).ToArray()
        Air.Send(f, f.Length, Stick)
    End Sub

    ' A PRO lock's broadcast (DIALOGS packet 3 in its plain form: to 01FFFFFFFF from the lock, type 0,
    ' timeout 0, LEN 63, cmd 61, 0, its type and SNr, CPU id and public key (zeros), routing 0,
    ' counters 0, crypto, signature and nonce 0, then 2 zero bytes and the CRC-16, low byte first).
    Public Function ProBroadcast(ByVal typ As Byte, ByVal snr As UInteger) As Byte()
        Dim p(79) As Byte
        Dim a() As Byte = {typ, CByte(snr >> 24), CByte((snr >> 16) And 255UI), CByte((snr >> 8) And 255UI), CByte(snr And 255UI)}
        p(0) = 1 : p(1) = 255 : p(2) = 255 : p(3) = 255 : p(4) = 255
        a.CopyTo(p, 5) : a.CopyTo(p, 15)
        p(12) = 63 : p(13) = &H61
        Dim c As Integer = NetManager.Crc(p, 0, 78)
        p(78) = CByte(c And 255) : p(79) = CByte(c >> 8)
        Return p
    End Function

    Private Function SyncWord(ByVal snr As UInteger) As Integer
        Select Case snr And &HFFFFUI
            Case 0UI : Return &H7FFF
            Case &H5555UI : Return &HD554
            Case &HAAAAUI : Return &H2AA9
        End Select
        Return CInt(snr And &HFFFFUI)
    End Function

    Private Function Answer(ByVal p() As Byte, ByVal devs As List(Of Device)) As Byte()
        If p.Length < 16 OrElse p(0) <> p.Length - 1 OrElse p(1) <> &H10 OrElse (p(2) And 3) <> 0 OrElse p(4) <> &H20 OrElse p(5) <> &H19 Then Return Nothing
        Dim sync As Integer = p(10) * 256 + p(11)
        Dim d As Device = devs.FirstOrDefault(Function(x) x.IsPro AndAlso SyncWord(x.SNr) = sync)
        If d Is Nothing Then Return Nothing
        Dim f() As Byte = {&H41, d.Typ, CByte(d.SNr >> 24), CByte((d.SNr >> 16) And 255UI), CByte((d.SNr >> 8) And 255UI), CByte(d.SNr And 255UI)}
        Dim r() As Byte = d.Answer(f.Concat(p.Skip(12)).Concat({CByte(13)}).ToArray())
        If r Is Nothing Then Return Nothing
        Dim n As Integer = r.Length - 9
        Dim h() As Byte = {CByte(13 + n), &H20, 0, p(3), &H10, 6, CByte(2 + n), 1, &H11, 0, p(10), p(11), r(6), r(7)}
        Return h.Concat(r.Skip(8).Take(n)).ToArray()
    End Function

End Module
