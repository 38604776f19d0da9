Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class DeviceTests

    <Fact>
    Public Sub AES128_EncryptsAndDecryptsABlock()
        Dim aes As New AES128
        Dim plain() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}
        Dim b() As Byte = CType(plain.Clone(), Byte())
        aes.Encrypt4(b, aes.ELS2Key, 10)
        Assert.NotEqual(plain, b)
        ' A key given as 32 hex digits is the same key as its 16 characters.
        Dim hexKey As String = ""
        For Each c As Char In aes.ELS2Key
            hexKey &= Asc(c).ToString("X2")
        Next
        Assert.Equal(BitConverter.ToString(b).Replace("-", ""), aes.Encrypt4_32("0102030405060708090A0B0C0D0E0F10", hexKey))
        aes.Decrypt4(b, aes.ELS2Key, 10)
        Assert.Equal(plain, b)
    End Sub

    Private Shared Function NewDomcom(ByVal port As Integer, ByRef sock As sylevio.xsock) As dalvobex.domcom
        sock = New sylevio.xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = port
        Dim d As New dalvobex.domcom
        d.SockObject = sock
        d.THK_AESCount = 0
        d.THK_SetAESKeyBuf32(New AES128().Key(True), False)
        Return d
    End Function

    ' NetManager job as 016 and 022 run it: login, write the IP parameters, read them back, logout.
    <Fact>
    Public Sub NetManager_IpParametersWrittenAreReadBack()
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = NewDomcom(devices.NetManager.Start({"0", "C0:00001234"}), sock)
        Dim ret As String = ""
        Assert.Equal(0, d.Send_Command(&HC0, &H1234, "I", 0, 0, 4000, 0, False, False, False, True, False, ret))
        Assert.Equal("C000001234", ret)
        d.Set_EpromAddr(12, -1)
        d.Set_EpromHexBuf("C0A80A14FFFFFF00C0A80A01")
        Assert.Equal(0, d.Send_Command(&HC0, &H1234, "T", 0, 0, 2000, 0, False, False, False, True, False, ret))
        Assert.Equal("C000001234C0A80A14FFFFFF00C0A80A01", ret)
        Assert.Equal(0, d.Send_Command(&HC0, &H1234, "H", 0, 0, 2000, 0, False, False, False, True, False, ret))
        Assert.Equal("C000001234C0A80A14FFFFFF00C0A80A01", ret)
        ' Another type or serial number gets no answer.
        Assert.Equal(-5, d.Send_Command(&HC0, &H1235, "H", 0, 0, 500, 0, False, False, False, True, False, ret))
        sock.PortOpen = False
    End Sub

    ' 002's DeviceNetManagerConfig job: NETCONF sets a device's NetManager and reads it back.
    <Fact>
    Public Sub Netconf_ConfiguresNetManagerAndReadsItBack()
        ' NETCONF talks to the NetManager port 19000 (022's TH_CONFIG_PORT).
        devices.NetManager.Start({"19000", "C0:00001234"})
        Dim nc As New calderio.NETCONF
        Dim err As Integer
        Assert.True(nc.Set_DeviceData("41", "00000101", "127.0.0.1", "255.0.0.0", "127.0.0.2", "C0000012340106", "", 0, 1, 0, err))
        Assert.True(nc.Set_PSrvData("127.0.0.1", 9601, err))
        Assert.True(nc.NetManagerConfig(err), "error " & err)
        Dim ip As String = "", mask As String = "", gate As String = "", nmKey As String = "", prtKey As String = "", i3 As String = ""
        Dim i3Val, alive As Integer
        Assert.True(nc.Get_DeviceData("41", "00000101", ip, mask, gate, nmKey, prtKey, i3, i3Val, alive, err), "error " & err)
        Assert.Equal("127.0.0.1|255.0.0.0|127.0.0.2|C0000012340106", ip & "|" & mask & "|" & gate & "|" & nmKey)
        Assert.False(nc.Set_DeviceData("41", "00000101", "127.0.0", "255.0.0.0", "127.0.0.2", "", "", 0, 1, 0, err))
        Assert.Equal(1, err)
    End Sub

    ' A reply whose CRC does not match is refused with -3.
    <Fact>
    Public Sub NetManager_ReplyWithWrongCrcIsRefused()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(Sub()
                                Using c As TcpClient = l.AcceptTcpClient()
                                    Dim s As NetworkStream = c.GetStream()
                                    Dim b(255) As Byte
                                    Dim n As Integer = s.Read(b, 0, b.Length)
                                    b(3) = CByte(b(3) Xor 1)
                                    s.Write(b, 0, n)
                                    Thread.Sleep(1000)
                                End Using
                            End Sub)
        t.Start()
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = NewDomcom(port, sock)
        Dim ret As String = ""
        Assert.Equal(-3, d.Send_Command(&HC0, &H1234, "I", 0, 0, 2000, 0, False, False, False, True, False, ret))
        sock.PortOpen = False
        t.Join()
        l.Stop()
    End Sub

    ' A lock or reader of the stand-in, reached over TCP as 004 does it.
    Private Shared Function Connect(ByVal dev As String, ByRef sock As sylevio.xsock) As dalvobex.domcom
        sock = New sylevio.xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = devices.NetManager.Start({"0", dev})
        Dim d As New dalvobex.domcom
        d.SockObject = sock
        Return d
    End Function

    ' 004's status poll: "R" is answered at once; the second byte flags waiting events.
    <Fact>
    Public Sub Lock_StatusRead()
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = Connect("11:00001201", sock)
        Dim ret As String = ""
        Assert.Equal(0, d.Send_Command(&H11, &H1201, "R", -1, 1000, 1000, 0, False, False, False, True, False, ret))
        Assert.Equal("0000", ret)
        devices.NetManager.Find(&H11, &H1201).Present(1, &H55)
        Assert.Equal(0, d.Send_Command(&H11, &H1201, "R", -1, 1000, 1000, 0, False, False, False, True, False, ret))
        Assert.Equal("00A0", ret)
        sock.PortOpen = False
    End Sub

    ' 004's event read: "W" is acknowledged, the data request brings the 8-byte records, then none are left.
    <Fact>
    Public Sub Lock_EventsAreReadOut()
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = Connect("11:00001202", sock)
        Dim ret As String = ""
        d.DeviceCount = 1 : d.KeyCount = 1 : d.KeyDevice = 0
        d.Set_DevKeyCntBuf(0, 1)
        d.Set_KeyBuf(0, 1, 1, &H1020304, 5)
        Assert.Equal(-4, d.Send_Command(&H11, &H1202, "F", 1, 1000, 1000, 0, True, True, False, True, False, ret))
        devices.NetManager.Find(&H11, &H1202).Present(1, &H1020304)
        devices.NetManager.Find(&H11, &H1202).Present(2, &H99)
        Assert.Equal(0, d.Send_Command(&H11, &H1202, "W", -1, 1000, 1000, 0, True, True, False, True, False, ret))
        Assert.Equal(16, ret.Length)
        Assert.Equal({128, 1, 2, 3, 4, 147, 0, 0, 0, &H99}, {Asc(ret(0)), Asc(ret(4)), Asc(ret(5)), Asc(ret(6)), Asc(ret(7)), Asc(ret(8)), Asc(ret(12)), Asc(ret(13)), Asc(ret(14)), Asc(ret(15))})
        Assert.Equal(Now.Minute, Asc(ret(2)) And 63)
        Assert.Equal(-4, d.Send_Command(&H11, &H1202, "W", -1, 1000, 1000, 0, True, True, False, True, False, ret))
        sock.PortOpen = False
    End Sub

    ' Memory of a PRO device (AES and CRC-16 frame): written with "B", read back with "C".
    <Fact>
    Public Sub Pro_MemoryWrittenIsReadBack()
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = Connect("47:00000007:00112233445566778899AABBCCDDEEFF", sock)
        d.PRO_SetAESKeyBuf32("00112233445566778899AABBCCDDEEFF")
        Dim ret As String = ""
        d.Set_EpromAddr(20, &H123)
        d.Set_EpromHexBuf("000102030405060708090A0B0C0D0E0F10111213")
        Assert.Equal(-4, d.Send_Command(&H47, 7, "B", 0, 1000, 1000, 0, False, False, False, True, False, ret))
        d.Set_EpromAddr(4, &H131)
        Assert.Equal(0, d.Send_Command(&H47, 7, "C", 0, 1000, 1000, 0, False, False, False, True, False, ret))
        Assert.Equal("0E0F1011", ret)
        ' With another key the device does not answer.
        d.PRO_SetAESKeyBuf32("FF112233445566778899AABBCCDDEEFF")
        Assert.Equal(-5, d.Send_Command(&H47, 7, "C", 0, 500, 500, 0, False, False, False, True, False, ret))
        sock.PortOpen = False
    End Sub

    ' A reply whose checksum is wrong (one byte changed on the way) is refused with -3.
    <Fact>
    Public Sub Lock_ReplyWithWrongChecksumIsRefused()
        Dim devPort As Integer = devices.NetManager.Start({"0", "11:00001203"})
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim t As New Thread(Sub()
                                Using c As TcpClient = l.AcceptTcpClient(), dc As New TcpClient("127.0.0.1", devPort)
                                    Dim b(255) As Byte
                                    Dim n As Integer = c.GetStream().Read(b, 0, b.Length)
                                    dc.GetStream().Write(b, 0, n)
                                    Thread.Sleep(300)
                                    n = dc.GetStream().Read(b, 0, b.Length)
                                    b(10) = CByte(b(10) Xor 1)
                                    c.GetStream().Write(b, 0, n)
                                    Thread.Sleep(1000)
                                End Using
                            End Sub)
        t.Start()
        Dim sock As New sylevio.xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = CType(l.LocalEndpoint, IPEndPoint).Port
        Dim d As New dalvobex.domcom
        d.SockObject = sock
        Dim ret As String = ""
        Assert.Equal(-3, d.Send_Command(&H11, &H1203, "R", -1, 1000, 1000, 0, False, False, False, True, False, ret))
        sock.PortOpen = False
        t.Join()
        l.Stop()
    End Sub

End Class
