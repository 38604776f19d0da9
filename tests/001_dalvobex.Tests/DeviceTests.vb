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

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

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
        Dim port As Integer = FreePort()
        Dim t As New Thread(Sub() devices.NetManager.Main({CStr(port), "C0", "00001234"}))
        t.IsBackground = True
        t.Start()
        Thread.Sleep(300)
        Dim sock As sylevio.xsock = Nothing
        Dim d As dalvobex.domcom = NewDomcom(port, sock)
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
        Dim t As New Thread(Sub() devices.NetManager.Main({"19000", "C0", "00001234"}))
        t.IsBackground = True
        t.Start()
        Thread.Sleep(300)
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

End Class
