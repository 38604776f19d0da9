' Device stand-in: the UDP, RF and Mifare devices (domcom5e's types 26, 28, 2D-2F, 48, 50, ...) as
' domcom5e reaches them over UDP, on RadioLink.vb's port. Each device unpacks the DIALOGS packet and
' packs its answer with domcom5e's own device side. K2* (k) keeps the routing entry that the PC
' writes (index, type, serial, the PC's public key) and agrees the shared key from it and the
' device's own private key (X25519); B2* (b, the alive request) answers with the broadcast data:
' type and serial, CPU id, the device's public key, routing number, packet counters, crypto,
' signature and nonce (1 once a PC key is kept). An encrypted packet is decrypted with that key and
' answered encrypted; other commands go to the device's own work (Device.Execute). A packet for no
' device here, or one that does not decrypt, is not answered. Types 2E and 2F are addressed as 26.
Option Strict On

Public Module Dialogs

    Private Class Side
        Public ReadOnly Lib5 As New domcom5e.domcom
        Public ReadOnly PrivateKey As String = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
        Public Coupled As Boolean
    End Class

    Private ReadOnly Sides As New Dictionary(Of Device, Side)

    ' p: a datagram; the answer, or Nothing.
    Public Function Answer(ByVal p() As Byte, ByVal devs As List(Of Device)) As Byte()
        If p.Length < 31 Then Return Nothing
        Dim snr As UInteger = CUInt(p(1)) << 24 Or CUInt(p(2)) << 16 Or CUInt(p(3)) << 8 Or p(4)
        Dim d As Device = devs.FirstOrDefault(Function(x) x.SNr = snr AndAlso (x.Typ = p(0) OrElse (p(0) = &H26 AndAlso (x.Typ = &H2E OrElse x.Typ = &H2F))))
        If d Is Nothing Then Return Nothing
        Dim s As Side = Nothing
        SyncLock Sides
            If Not Sides.TryGetValue(d, s) Then
                s = New Side
                s.Lib5.Set_SourceDevice(p(0), CInt(snr))
                s.Lib5.DLL_Mode = 1
                Sides(d) = s
            End If
        End SyncLock
        SyncLock s
            Dim peerSNr As Integer = CInt(p(6)) << 24 Or CInt(p(7)) << 16 Or CInt(p(8)) << 8 Or p(9)
            Dim cmd As Byte, status As Byte = &H80, data As String = ""
            If s.Lib5.Unpack_PacketData(p(5), peerSNr, BitConverter.ToString(p).Replace("-", ""), cmd, status, data) <> 0 Then Return Nothing
            s.Lib5.RTI_Crypto = CByte(p(10) And 1)
            status = 0
            Select Case cmd
                Case &H6B
                    s.Lib5.RTI_SharedKey32 = s.Lib5.Create_SharedFromPublicAndPrivateKey(Mid(data, 13, 64), s.PrivateKey)
                    s.Coupled = True
                    data = ""
                Case &H62
                    Dim flag As String = If(s.Coupled, "01", "00")
                    data = p(0).ToString("X2") & snr.ToString("X8") & snr.ToString("X24") & s.Lib5.Create_PublicFromPrivateKey(s.PrivateKey) &
                           "FE" & New String("0"c, 16) & flag & flag & flag
                Case Else
                    Dim b(data.Length \ 2 - 1) As Byte
                    For i As Integer = 0 To b.Length - 1
                        b(i) = Convert.ToByte(data.Substring(2 * i, 2), 16)
                    Next
                    SyncLock d
                        data = BitConverter.ToString(d.Execute(cmd, b, status)).Replace("-", "")
                    End SyncLock
            End Select
            Dim r As String = s.Lib5.Pack_PacketData(p(5), peerSNr, cmd, status, data)
            Return Enumerable.Range(0, r.Length \ 2).Select(Function(i) Convert.ToByte(r.Substring(2 * i, 2), 16)).ToArray()
        End SyncLock
    End Function

End Module
