Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class RtiTests

    Private Const DevTyp As Byte = &H26
    Private Const DevSNr As Integer = &H1234
    Private Const PcSNr As Integer = &H11

    ' The test's device: a UDP reader that unpacks each request with the library's device side,
    ' answers the alive request (B2*) with its public key at byte 17 of the broadcast data, agrees
    ' the shared key from a public key it is sent (cmd &H4B) and echoes any other data.
    Private Class Device
        Public ReadOnly Lib5 As New domcom5e.domcom
        Public ReadOnly Udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Public ReadOnly PrivateKey As String = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
        Public SharedKey As String = ""
        Public Broken As Boolean

        Public Sub New()
            Lib5.Set_SourceDevice(DevTyp, DevSNr)
            Lib5.DLL_Mode = 1
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(Udp.Client.LocalEndPoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Serve()
            Do
                Dim peer As New IPEndPoint(IPAddress.Any, 0)
                Dim req() As Byte = Udp.Receive(peer)
                Dim bCmd As Byte, bStat As Byte = &H80, data As String = ""
                If Lib5.Unpack_PacketData(1, PcSNr, BitConverter.ToString(req).Replace("-", ""), bCmd, bStat, data) <> 0 Then Continue Do
                Select Case bCmd
                    Case &H62
                        data = New String("0"c, 34) & Lib5.Create_PublicFromPrivateKey(PrivateKey)
                    Case &H4B
                        SharedKey = Lib5.Create_SharedFromPublicAndPrivateKey(data, PrivateKey)
                        data = ""
                End Select
                Dim reply As String = Lib5.Pack_PacketData(1, PcSNr, bCmd, 0, data)
                Dim b(reply.Length \ 2 - 1) As Byte
                For i As Integer = 0 To b.Length - 1
                    b(i) = Convert.ToByte(reply.Substring(2 * i, 2), 16)
                Next
                If Broken Then b(b.Length - 1) = b(b.Length - 1) Xor &HFF
                Udp.Send(b, b.Length, peer)
            Loop
        End Sub
    End Class

    Private Shared Function PcSide(ByVal port As Integer) As domcom5e.domcom
        Dim sock As New sylevio.xsock
        sock.xProtocol = sylevio.xsock.ProtocolEnum.sckUDPProtocol
        sock.Settings = "127.0.0.1"
        sock.CommPort = port
        Dim d As New domcom5e.domcom
        d.Socket_Object = sock
        d.Set_SourceDevice(1, PcSNr)
        Return d
    End Function

    ' The job of 004's Get_AliveRequest and Set_CryptedService: alive request, keys agreed on
    ' both sides, then a crypted packet sent and its reply unpacked.
    <Fact>
    Public Sub RtiExchange_AgreesKeysAndUnpacksTheReply()
        Dim dev As New Device
        Dim d As domcom5e.domcom = PcSide(dev.Port)
        Dim received As New List(Of String)
        AddHandler d.ReceivedData, Sub(s As String) received.Add(s)
        Dim ret As String = ""

        d.Set_DataAddr(18, -1)
        d.Set_DataHexBuf("0326" & "00001234" & New String("0"c, 24))
        Assert.Equal(domcom5e.domcom.rcOK, d.Send_Command(DevTyp, DevSNr, &H62, "B2*", 2000, False, True, False, False, ret))
        Dim devPub As String = Mid(ret, 35, 64)
        Assert.Equal(dev.Lib5.Create_PublicFromPrivateKey(dev.PrivateKey), devPub)

        Dim pcPriv As String = New String("7"c, 64)
        Dim pcPub As String = d.Create_PublicFromPrivateKey(pcPriv)
        Dim sharedKey As String = d.Create_SharedFromPublicAndPrivateKey(devPub, pcPriv)
        d.Set_DataAddr(32, -1)
        d.Set_DataHexBuf(pcPub)
        Assert.Equal(0, d.Send_Command(DevTyp, DevSNr, &H4B, "K2*", 2000, False, True, False, False, ret))
        Assert.Equal(64, sharedKey.Length)
        Assert.Equal(sharedKey, dev.SharedKey)
        Assert.NotEqual(d.Create_SharedFromPublicAndPrivateKey(devPub, New String("8"c, 64)), sharedKey)

        d.RTI_SharedKey32 = sharedKey
        d.RTI_Crypto = 1
        d.RTI_NonceEnabled = True
        d.RTI_AutoIncrPacketCounter = True
        d.RTI_PacketCounter = 41
        d.Set_DataAddr(4, -1)
        d.Set_DataHexBuf("0A0B0C0D")
        received.Clear()
        Assert.Equal(0, d.Send_Command(DevTyp, DevSNr, &H47, "G2*", 2000, False, True, False, False, ret))
        Assert.Equal("0A0B0C0D", ret)
        Assert.Equal(42, d.RTI_PacketCounter)
        Assert.Single(received)
        Dim bCmd As Byte, bStat As Byte, data As String = ""
        d.DLL_Mode = 1
        Dim hexReply As String = ""
        For Each c As Char In received(0)
            hexReply &= Asc(c).ToString("X2")
        Next
        Assert.Equal(0, d.Unpack_PacketData(DevTyp, DevSNr, hexReply, bCmd, bStat, data))
        Assert.Equal(&H47, CInt(bCmd))
        Assert.Equal("0A0B0C0D", data)
    End Sub

    ' A reply with a broken CRC is a check error, no reply a timeout, no socket no send.
    <Fact>
    Public Sub SendCommand_ErrorPaths()
        Dim dev As New Device
        dev.Broken = True
        Dim d As domcom5e.domcom = PcSide(dev.Port)
        Dim ret As String = ""
        d.Set_DataAddr(0, -1)
        Assert.Equal(domcom5e.domcom.rcChkError, d.Send_Command(DevTyp, DevSNr, &H45, "E*", 1000, False, True, False, False, ret))

        Dim silent As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        d = PcSide(CType(silent.Client.LocalEndPoint, IPEndPoint).Port)
        Assert.Equal(domcom5e.domcom.rcTimeout, d.Send_Command(DevTyp, DevSNr, &H45, "E*", 300, False, True, False, False, ret))
        silent.Close()

        Assert.Equal(domcom5e.domcom.rcNoCommObject, New domcom5e.domcom().Send_Command(DevTyp, DevSNr, &H45, "E*", 300, False, True, False, False, ret))
    End Sub

    ' The packet counter is not counted on for a retry, and unpacking needs DLL_Mode 1.
    <Fact>
    Public Sub PacketRetry_KeepsTheCounter_UnpackNeedsDllMode1()
        Dim d As New domcom5e.domcom
        d.RTI_AutoIncrPacketCounter = True
        d.RTI_PacketCounter = 7
        Dim p1 As String = d.Pack_PacketData(DevTyp, DevSNr, &H45, &H80, "")
        d.NextIsPacketRetry = True
        Dim p2 As String = d.Pack_PacketData(DevTyp, DevSNr, &H45, &H80, "")
        Assert.Equal(Mid(p1, 75, 8), Mid(p2, 75, 8))
        Assert.Equal("07000000", Mid(p1, 75, 8))
        Assert.Equal(8, d.RTI_PacketCounter)
        Dim bCmd As Byte, bStat As Byte = &H80, data As String = ""
        Assert.Throws(Of ArgumentException)(Sub() d.Unpack_PacketData(DevTyp, DevSNr, p1, bCmd, bStat, data))
    End Sub

End Class
