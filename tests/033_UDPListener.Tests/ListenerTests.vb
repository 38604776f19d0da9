Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit

Public Class ListenerTests

    ' Form1 as the program starts it: the port it took (its caption) and the address it bound (its
    ' log) get a datagram, which it logs with sender and hex dump.
    <Fact>
    Public Sub Form1ShowsADatagramItReceived()
        Using f As New Global.UDPListener.Form1
            f.Show()
            Dim rtb As Control = f.Controls.Find("rtb1", True)(0)
            Dim port As Integer = CInt(Regex.Match(f.Text, "Port: (\d+)").Groups(1).Value)
            Dim ip As String = Regex.Match(rtb.Text, "My local IP-Address: (\S+)").Groups(1).Value
            Assert.Contains("UDP Listener started", rtb.Text)
            Using dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                dev.Send({&HAB, &HCD, 1}, 3, New IPEndPoint(IPAddress.Parse(ip), port))
                Dim t As Date = Now.AddSeconds(5)
                While Not rtb.Text.Contains("Data: ") AndAlso Now < t
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                Assert.Contains("RemotePort: " & CType(dev.Client.LocalEndPoint, IPEndPoint).Port, rtb.Text)
            End Using
            Assert.Contains("DataArrival - Bytes: 3", rtb.Text)
            Assert.Matches("Data: AB ?CD ?01", rtb.Text)
        End Using
    End Sub

End Class
