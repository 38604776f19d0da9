' Device stand-in: the UDP, RF and Mifare devices (domcom5e's types 26, 28, 2D-2F, 48, 50, ...) as
' domcom5e reaches them over UDP, on RadioLink.vb's port. Each device unpacks the DIALOGS packet and
' packs its answer with domcom5e's own device side. K2* (k) keeps the routing entry that the PC
' writes (index, then the 92-byte entry: type, serial, public key, ...), L2* (l) reads it back and M2* deletes it
' (where none was written, from index 2 the radio partners served here, see Heard; else zeros); the PC's own entry (index FE) agrees the shared key from its
' public key and the device's own private key (X25519); B2* (b, the alive request) answers with
' the broadcast data: type and serial, CPU id, the device's public key, routing number, packet
' counters, crypto, signature and nonce (1 once a PC key is kept). EA* keeps the alive config
' that FA* reads (87 bytes, zeros at first), XA* the extra readers that YA* reads (count and three
' type+serial slots, zeros at first; T6* takes them on), CA* the validity profile that DA* reads (100 bytes), C4* the date and time,
' \6* the special card that ]6* reads, O6* the device config that P6* reads (12 bytes, byte 4 the
' role: 12 an RF NetManager, see Device.New), Q* gives the production data (hardware, date, serial,
' variant, lengths), and J6* gives
' the online config (103 bytes: DHCP flag, MAC, IP, mask, gateway, ...; zeros at first) and
' keeps the one sent with an update flag (its first byte) other than 0. An encrypted packet is
' decrypted with that key and answered encrypted; other commands go to the device's own work (Device.Execute). A packet for no
' device here, or one that does not decrypt, is not answered. Types 2D, 2E and 2F are addressed as 26.
Option Strict On

Public Module Dialogs

    Private Class Side
        Public ReadOnly Lib5 As New domcom5e.domcom
        Public ReadOnly PrivateKey As String = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
        Public Coupled As Boolean
        Public ReadOnly Routing As New Dictionary(Of Integer, String)
    End Class

    Private ReadOnly Sides As New Dictionary(Of Device, Side)

    ' p: a datagram; the answer, or Nothing.
    Public Function Answer(ByVal p() As Byte, ByVal devs As List(Of Device)) As Byte()
        If p.Length < 31 Then Return Nothing
        Dim snr As UInteger = CUInt(p(1)) << 24 Or CUInt(p(2)) << 16 Or CUInt(p(3)) << 8 Or p(4)
        Dim d As Device = devs.FirstOrDefault(Function(x) x.SNr = snr AndAlso (x.Typ = p(0) OrElse (p(0) = &H26 AndAlso (x.Typ = &H2D OrElse x.Typ = &H2E OrElse x.Typ = &H2F))))
        If d Is Nothing Then Return Nothing
        Dim s As Side = SideOf(d, p(0))
        SyncLock s
            s.Lib5.Set_SourceDevice(p(0), CInt(snr))
            Dim peerSNr As Integer = CInt(p(6)) << 24 Or CInt(p(7)) << 16 Or CInt(p(8)) << 8 Or p(9)
            Dim cmd As Byte, status As Byte = &H80, data As String = ""
            If s.Lib5.Unpack_PacketData(p(5), peerSNr, BitConverter.ToString(p).Replace("-", ""), cmd, status, data) <> 0 Then Return Nothing
            s.Lib5.RTI_Crypto = CByte(p(10) And 1)
            status = 0
            Dim ix As Integer = If(data.Length >= 2, Convert.ToInt32(data.Substring(0, 2), 16), 0)
            Select Case cmd
                Case &H6B
                    s.Routing(ix) = data.Substring(2)
                    If ix = &HFE Then
                        s.Lib5.RTI_SharedKey32 = s.Lib5.Create_SharedFromPublicAndPrivateKey(Mid(data, 13, 64), s.PrivateKey)
                        s.Coupled = True
                    End If
                    data = ""
                Case &H6C
                    data = If(s.Routing.ContainsKey(ix), s.Routing(ix), Heard(d, devs, ix))
                Case &H6D
                    ' M2* (03, type, serial): that partner's routing entry is deleted.
                    For i As Integer = 2 To 10
                        If If(s.Routing.ContainsKey(i), s.Routing(i), Heard(d, devs, i)).StartsWith(data.Substring(2, 10)) Then s.Routing(i) = New String("0"c, 184)
                    Next
                    data = ""
                Case &HE5, &HBC, &HF8, &HE3, &HAF, &H83
                    d.Conf(cmd) = Bytes(data)
                    data = ""
                Case &HE6, &HBD, &HF9, &HE4, &HB0
                    data = Kept(d, CByte(cmd - 1), If(cmd = &HE6, 174, If(cmd = &HF9, 32, If(cmd = &HE4, 200, If(cmd = &HB0, 24, 0)))))
                Case &HB4
                    data = ""
                Case &HAA
                    If ix <> 0 Then d.Conf(cmd) = Bytes(data.Substring(2))
                    data = Kept(d, cmd, 206)
                Case &H62
                    data = BroadcastData(s, p(0), snr)
                Case &H51
                    data = BitConverter.ToString(Text.Encoding.ASCII.GetBytes("010226123" & d.Typ.ToString("X2") & "04600001050030000")).Replace("-", "")
                Case Else
                    Dim b(data.Length \ 2 - 1) As Byte
                    For i As Integer = 0 To b.Length - 1
                        b(i) = Convert.ToByte(data.Substring(2 * i, 2), 16)
                    Next
                    SyncLock d
                        data = BitConverter.ToString(d.Execute(cmd, b, status)).Replace("-", "")
                    End SyncLock
            End Select
            Return Bytes(s.Lib5.Pack_PacketData(p(5), peerSNr, cmd, status, data))
        End SyncLock
    End Function

    Private Function SideOf(ByVal d As Device, ByVal typ As Byte) As Side
        Dim s As Side = Nothing
        SyncLock Sides
            If Not Sides.TryGetValue(d, s) Then
                s = New Side
                s.Lib5.Set_SourceDevice(typ, CInt(d.SNr))
                s.Lib5.DLL_Mode = 1
                Sides(d) = s
            End If
        End SyncLock
        Return s
    End Function

    ' Type and serial, CPU id, public key, routing number, counters, and the nonce flags (01 once
    ' a PC key is kept).
    Private Function BroadcastData(ByVal s As Side, ByVal typ As Byte, ByVal snr As UInteger) As String
        Dim flag As String = If(s.Coupled, "01", "00")
        Return typ.ToString("X2") & snr.ToString("X8") & snr.ToString("X24") & s.Lib5.Create_PublicFromPrivateKey(s.PrivateKey) &
               "FE" & New String("0"c, 16) & flag & flag & flag
    End Function

    ' The alive (61) that a UDP access manager (26, 62) sends to 01.FFFFFFFF while it keeps no PC
    ' key (2E and 2F as 26): plain, its broadcast data, the rest of its 150 data bytes zero; else Nothing.
    ' On the air (RadioLink.Broadcast) the broadcast data alone, the RF NetManager (2D) as 26 there too.
    Public Function Alive(ByVal d As Device, Optional ByVal air As Boolean = False) As Byte()
        Dim t As Byte = If(d.Typ = &H2E OrElse d.Typ = &H2F OrElse d.Typ = &H2D, CByte(&H26), d.Typ)
        If t <> &H26 AndAlso t <> &H62 Then Return Nothing
        Dim s As Side = SideOf(d, t)
        SyncLock s
            If s.Coupled Then Return Nothing
            Dim l As New domcom5e.domcom
            l.Set_SourceDevice(t, CInt(d.SNr))
            Return Bytes(l.Pack_PacketData(1, -1, &H61, &H80, BroadcastData(s, t, d.SNr).PadRight(If(air, 0, 300), "0"c)))
        End SyncLock
    End Function

    ' An unwritten routing entry from index 2 on: the radio partners served here, as they hear each
    ' other: an RF NetManager (2D) has the ELS ACM V7 readers (48, 28, 29), a reader the NetManagers
    ' (as 26); type and serial, the rest zeros. Else zeros.
    Private Function Heard(ByVal d As Device, ByVal devs As List(Of Device), ByVal ix As Integer) As String
        Dim rd As Func(Of Device, Boolean) = Function(x) x.Typ = &H48 OrElse x.Typ = &H28 OrElse x.Typ = &H29
        Dim r As List(Of Device) = devs.Where(Function(x) (d.Typ = &H2D AndAlso rd(x)) OrElse (rd(d) AndAlso x.Typ = &H2D)).ToList()
        If ix < 2 OrElse ix - 2 >= r.Count Then Return New String("0"c, 184)
        Return (If(rd(d), "26", r(ix - 2).Typ.ToString("X2")) & r(ix - 2).SNr.ToString("X8")).PadRight(184, "0"c)
    End Function

    ' What the device keeps under cmd (hex), else n zeros.
    Private Function Kept(ByVal d As Device, ByVal cmd As Byte, ByVal n As Integer) As String
        Return If(d.Conf.ContainsKey(cmd), BitConverter.ToString(d.Conf(cmd)).Replace("-", ""), New String("0"c, n))
    End Function

    Private Function Bytes(ByVal hex As String) As Byte()
        Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(2 * i, 2), 16)).ToArray()
    End Function

End Module
