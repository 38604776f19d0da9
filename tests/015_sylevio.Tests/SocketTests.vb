Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class SocketTests

    ' An xsock connected to the listener on this machine's port
    Private Shared Function OpenXsock(ByVal port As Integer) As sylevio.xsock
        Dim xs As New sylevio.xsock
        xs.Settings = "127.0.0.1"
        xs.CommPort = port
        xs.ConnectTimeout = 5
        xs.ReceiveTimeout = 5
        xs.PortOpen = True
        Return xs
    End Function

    <Fact>
    Public Sub Xsock_ExchangesBytesWithTcpListener()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim server As New Thread(Sub()
                                     Using c As TcpClient = listener.AcceptTcpClient()
                                         Dim s As NetworkStream = c.GetStream()
                                         Dim buf(15) As Byte
                                         Dim n As Integer = s.Read(buf, 0, buf.Length)
                                         For i As Integer = 0 To n - 1
                                             buf(i) = CByte(buf(i) Xor &HFF)
                                         Next
                                         s.Write(buf, 0, n)
                                         Thread.Sleep(500)
                                     End Using
                                 End Sub)
        server.Start()

        Dim xs As sylevio.xsock = OpenXsock(port)
        xs.Output = Chr(1) & Chr(&H80) & Chr(&HFE)
        Dim reply As String = xs.xInput
        xs.PortOpen = False
        server.Join()
        listener.Stop()

        Assert.Equal(Chr(&HFE) & Chr(&H7F) & Chr(1), reply)
    End Sub

    <Fact>
    Public Sub Xsock_KeepsAGreetingWaitingWhilePortOpenIsRead()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim sent As New ManualResetEvent(False)
        Dim server As New Thread(Sub()
                                     Using c As TcpClient = listener.AcceptTcpClient()
                                         c.GetStream().Write({&H48, &H49}, 0, 2)
                                         sent.Set()
                                         Thread.Sleep(1000)
                                     End Using
                                 End Sub)
        server.Start()

        Dim xs As sylevio.xsock = OpenXsock(port)
        Assert.True(sent.WaitOne(5000))
        Thread.Sleep(200)
        Assert.True(xs.PortOpen)
        Dim greeting As String = xs.xInput
        xs.PortOpen = False
        server.Join()
        listener.Stop()

        Assert.Equal("HI", greeting)
    End Sub

    Private WithEvents udp As sylevio.winsock
    Private received As String
    Private ReadOnly arrived As New ManualResetEvent(False)

    Private Sub udp_DataArrival(bytesTotal As Integer) Handles udp.DataArrival
        Dim s As String = ""
        udp.GetData(s)
        received = s
        arrived.Set()
    End Sub

    <Fact>
    Public Sub Winsock_RaisesDataArrivalForUdpDatagram()
        Dim port As Integer
        Using probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            port = CType(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
        udp = New sylevio.winsock
        udp.Protocol = ProtocolType.Udp
        udp.LocalIP = "127.0.0.1"
        udp.LocalPort = port
        udp.Listen()
        Using sender As New UdpClient()
            Dim data() As Byte = {&H56, &H0, &HC8}
            sender.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, port))
        End Using
        Assert.True(arrived.WaitOne(5000))
        udp.xClose()
        Assert.Equal("V" & Chr(0) & Chr(&HC8), received)
    End Sub

End Class
