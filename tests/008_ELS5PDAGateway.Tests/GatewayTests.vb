Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class GatewayTests

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Function Connect(port As Integer) As TcpClient
        Dim until As Date = Now.AddSeconds(20)
        Do
            Try
                Dim c As New TcpClient("127.0.0.1", port)
                c.ReceiveTimeout = 5000
                Return c
            Catch ex As SocketException When Now < until
                Thread.Sleep(200)
            End Try
        Loop
    End Function

    Private Shared Function Relayed(from As TcpClient, [to] As TcpClient, data() As Byte) As Byte()
        from.GetStream().Write(data, 0, data.Length)
        Dim buf(data.Length - 1) As Byte, got As Integer, n As Integer
        Do While got < buf.Length
            n = [to].GetStream().Read(buf, got, buf.Length - got)
            If n = 0 Then Exit Do
            got += n
        Loop
        ReDim Preserve buf(got - 1)
        Return buf
    End Function

    <Fact>
    Public Sub Gateway_RelaysBytesUnchangedBothWays_AndClosesASecondPdaConnection()
        ELSPDA.elsConnectPort = FreePort()
        ELSPDA.pdaConnectPort = FreePort()
        Dim form As New elspdaF
        form.Show()
        Try
            Using els As TcpClient = Connect(ELSPDA.elsConnectPort), pda As TcpClient = Connect(ELSPDA.pdaConnectPort)
                Thread.Sleep(500)
                Dim all(255) As Byte
                For i As Integer = 0 To 255
                    all(i) = CByte(i)
                Next
                Assert.Equal(all, Relayed(els, pda, all))
                Dim utf8 As Byte() = {&HC3, &HA4, &H0, &HE2, &H82, &HAC, &HFF}
                Assert.Equal(utf8, Relayed(pda, els, utf8))

                Using second As TcpClient = Connect(ELSPDA.pdaConnectPort)
                    Assert.Equal(0, second.GetStream().Read(New Byte(0) {}, 0, 1))
                End Using
                Assert.Equal(utf8, Relayed(els, pda, utf8))
            End Using
        Finally
            form.Close()
        End Try
    End Sub

    ' The program as it is started: ports from els5.ini beside the exe (18018, 4297).
    <Fact>
    Public Sub Gateway_StartsWithTheIniPorts_AndTwoClientsTalkThroughIt()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "els5-pdaGate.exe") & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim gate As Process = Process.Start(psi)
        Try
            Using els As TcpClient = Connect(18018), pda As TcpClient = Connect(4297)
                Thread.Sleep(500)
                Dim data As Byte() = {&H2, &H41, &H80, &H3}
                Assert.Equal(data, Relayed(els, pda, data))
                Assert.Equal(data, Relayed(pda, els, data))
            End Using
        Finally
            If Not gate.HasExited Then gate.Kill()
        End Try
    End Sub

End Class
