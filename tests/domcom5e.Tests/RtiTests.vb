Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class RtiTests

    Private Const DevTyp As Byte = &H26
    Private Const DevSNr As Integer = &H1234
    Private Const PcSNr As Integer = &H11

    ' The device stand-in (stubs/devices) with a UDP reader 26/00001234; its answers are packed by
    ' domcom5e's device side.
    Private Shared ReadOnly Port As Integer = devices.NetManager.Start({"0", "26:00001234"})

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

    ' The jobs of 002's Write_RoutingInfo (K2*: the PC's public key to the device) and 004's
    ' Get_AliveRequest and Set_CryptedService: the alive reply carries the device's public key, both
    ' sides agree the shared key, and an encrypted write and read of the device's memory is answered
    ' with what was written.
    <Fact>
    Public Sub RtiExchange_AgreesKeysAndUnpacksTheReply()
        Dim d As domcom5e.domcom = PcSide(Port)
        Dim received As New List(Of String)
        AddHandler d.ReceivedData, Sub(s As String) received.Add(s)
        Dim ret As String = ""
        Dim pcPriv As String = New String("7"c, 64)
        d.Set_DataAddr(93, -1)
        d.Set_DataHexBuf("FE0100000011" & d.Create_PublicFromPrivateKey(pcPriv) & New String("0"c, 110))
        Assert.Equal(0, d.Send_Command(DevTyp, DevSNr, &H6B, "K2*", 2000, False, True, False, False, ret))

        d.Set_DataAddr(18, -1)
        d.Set_DataHexBuf("0326" & "00001234" & New String("0"c, 24))
        Assert.Equal(domcom5e.domcom.rcOK, d.Send_Command(DevTyp, DevSNr, &H62, "B2*", 2000, False, True, False, False, ret))
        Assert.Equal(122, ret.Length)
        Assert.Equal("01", Mid(ret, 121, 2))
        Dim sharedKey As String = d.Create_SharedFromPublicAndPrivateKey(Mid(ret, 35, 64), pcPriv)

        d.RTI_SharedKey32 = sharedKey
        d.RTI_Crypto = 1
        d.RTI_NonceEnabled = True
        d.RTI_AutoIncrPacketCounter = True
        d.RTI_PacketCounter = 41
        d.Set_DataAddr(7, -1)
        d.Set_DataHexBuf("0400010A0B0C0D")
        Assert.Equal(0, d.Send_Command(DevTyp, DevSNr, Asc("B"c), "B*", 2000, False, True, False, False, ret))
        d.Set_DataAddr(3, -1)
        d.Set_DataHexBuf("040001")
        received.Clear()
        Assert.Equal(0, d.Send_Command(DevTyp, DevSNr, Asc("C"c), "C*", 2000, False, True, False, False, ret))
        Assert.Equal("0A0B0C0D", ret)
        Assert.Equal(43, d.RTI_PacketCounter)
        Assert.Single(received)
        Dim bCmd As Byte, bStat As Byte, data As String = ""
        d.DLL_Mode = 1
        Dim hexReply As String = ""
        For Each c As Char In received(0)
            hexReply &= Asc(c).ToString("X2")
        Next
        Assert.DoesNotContain("0A0B0C0D", hexReply)
        Assert.Equal(0, d.Unpack_PacketData(DevTyp, DevSNr, hexReply, bCmd, bStat, data))
        Assert.Equal(Asc("C"c), CInt(bCmd))
        Assert.Equal("0A0B0C0D", data)

        ' Another key: the device cannot decrypt the packet and does not answer.
        d.RTI_SharedKey32 = New String("1"c, 64)
        Assert.Equal(domcom5e.domcom.rcTimeout, d.Send_Command(DevTyp, DevSNr, Asc("C"c), "C*", 500, False, True, False, False, ret))
    End Sub

    ' A reply with a broken CRC is a check error, no reply a timeout, no socket no send.
    <Fact>
    Public Sub SendCommand_ErrorPaths()
        Dim peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim d As domcom5e.domcom = PcSide(CType(peer.Client.LocalEndPoint, IPEndPoint).Port)
        Dim ret As String = ""
        d.Set_DataAddr(0, -1)
        Dim t As New Thread(Sub()
                                Dim from As New IPEndPoint(IPAddress.Any, 0)
                                Dim req() As Byte = peer.Receive(from)
                                req(req.Length - 1) = req(req.Length - 1) Xor CByte(&HFF)
                                peer.Send(req, req.Length, from)
                            End Sub)
        t.Start()
        Assert.Equal(domcom5e.domcom.rcChkError, d.Send_Command(DevTyp, DevSNr, &H45, "E*", 1000, False, True, False, False, ret))
        Assert.Equal(domcom5e.domcom.rcTimeout, d.Send_Command(DevTyp, DevSNr, &H45, "E*", 300, False, True, False, False, ret))
        peer.Close()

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
