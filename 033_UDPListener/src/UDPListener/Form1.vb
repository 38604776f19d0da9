' Runs a UDP listener form that logs incoming datagrams to the rich text box rtb1. On load,
' command-line arguments can override the port and the local address to bind. The form then lists
' the machine's IPv4 addresses and starts listening on the udpSock object. A timer rebinds the
' socket whenever it is no longer in the listening state. Socket events report the sender, the
' byte count and the payload through AddToRtb, which moves the work onto the UI thread.
Imports System.Text
Imports System.Net
Imports System.Net.Sockets


Namespace UDPListener
Public Class Form1

#Region " Fields "

    ''' <summary>
    ''' Default port. Form1_Load replaces it with any numeric argument from 1025 to 65535; if
    ''' several qualify, the last one wins.
    ''' </summary>
    Private udpConnectPort As Integer = 47119
    ''' <summary>
    ''' Local address passed to Bind. It stays empty unless a command-line argument passes IsIpAddr.
    ''' </summary>
    Private MyLocalIP As String = ""
    Private WithEvents udpSock As New sylevio.winsock
    ''' <summary>
    ''' Enabled only after startup succeeds and disabled first on closing, so it re-arms the
    ''' listener only while the form is running.
    ''' </summary>
    Private WithEvents udpTimer As New Timer

#End Region '-- Fields --

#Region " Delegate / Callback"

    Public Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As System.Drawing.Color)

    ''' <summary>
    ''' Each call appends one line: a black timestamp, then txt in SelCol. From a thread that does
    ''' not own rtb1, it re-calls itself through Me.Invoke, which waits until the append is done.
    ''' </summary>
    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As System.Drawing.Color)
        If rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            Me.Invoke(d, New Object() {txt, SelCol})
        Else
            ' Putting the caret at the end and setting SelectionColor before SelectedText colours
            ' only the newly inserted text.
            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = Color.Black
            rtb1.SelectedText = TimeString + ": "
            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = SelCol
            rtb1.SelectedText = txt & ControlChars.Lf
        End If
    End Sub

#End Region '-- Delegate / Callback --

#Region " Functions "

    ''' <summary>
    ''' Returns True only if the listing completes. On an error, DisplayErrMsg reports it and Resume
    ''' L0 exits with False, which makes Form1_Load exit the application.
    ''' </summary>
    Private Function Show_IP_Addresses() As Boolean
        'Get the local IP-Address
        Dim iP As IPHostEntry = Nothing
        Dim myAddress As System.Net.IPAddress = Nothing
        Dim i As Integer

        On Error GoTo L1
        AddToRtb(StringS("-", 100), Color.Black)
        ' An empty host name resolves the local machine.
        iP = Dns.GetHostEntry("")
        For i = 0 To UBound(iP.AddressList)
            myAddress = iP.AddressList(i)
            ' Only IPv4 entries are shown; IPv6 addresses are skipped.
            If myAddress.AddressFamily = AddressFamily.InterNetwork Then
                AddToRtb("Local available IP-Address: " & myAddress.ToString, Color.Black)
            End If
        Next i
        AddToRtb(StringS("-", 100), Color.Black)

        Show_IP_Addresses = True
L0:
        Exit Function
L1:
        DisplayErrMsg(Err, "Show_IP_Addresses()")
        Resume L0
    End Function

    ''' <summary>
    ''' Returns False only when an error is raised. A socket that simply fails to reach the
    ''' listening state gets a red message but still returns True, so the timer keeps retrying.
    ''' </summary>
    Private Function Start_UDP_Listener() As Boolean

        On Error GoTo L1

        With udpSock
            .Protocol = ProtocolType.Udp
            .Bind(udpConnectPort, MyLocalIP)
            .Listen(False)
        End With
        AddToRtb("My local IP-Address: " & udpSock.LocalIP, Color.Black)
        'Wait until switch of state
        pause(400)

        If udpSock.SocketState = sylevio.winsock.SocketStateEnum.sckListening Then
            AddToRtb("UDP Listener started...", Color.Blue)
        Else
            AddToRtb("UDP Listener couldn't be started.!", Color.Red)
        End If

        Start_UDP_Listener = True
L0:
        Exit Function
L1:
        ' The two # placeholders receive the local IP and the port.
        DisplayErrMsg(Err, "Start_UDP_Listener - # - #".using2S(udpSock.LocalIP, CStr(udpConnectPort)))
        Resume L0
    End Function

#End Region '-- Functions --

#Region " Actions "

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim mySocket As New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Dim myEndPoint As New IPEndPoint(IPAddress.Parse("10.200.210.69"), udpConnectPort)
        mySocket.Connect(myEndPoint)
        Dim sendbytes As Byte() = System.Text.Encoding.ASCII.GetBytes("ABCDEF")
        mySocket.SendTo(sendbytes, myEndPoint)
        Application.DoEvents()
        pause(500)
        mySocket.Close()
        mySocket = Nothing
    End Sub

#End Region '-- Actions --

#Region " Form :"

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        DoEvents()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.Description

        DoEvents()

        'Get the IP-Address
        For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
            'Get the next command argument
            Dim myStr As String
            Dim myInt As Integer
            myStr = My.Application.CommandLineArgs.Item(i)
            ' A numeric argument is a port candidate. For example, "80" is ignored and "50000" is
            ' accepted.
            If Is_Numeric(myStr) Then
                myInt = CInt(myStr)
                If myInt > 1024 And myInt < 65536 Then
                    udpConnectPort = CInt(myStr)
                End If
            End If
            'Ckeck is IP-Address
            If IsIpAddr(myStr) Then
                MyLocalIP = myStr
            End If
        Next i

        Me.Text = My.Application.Info.Description & " (Port: #)".using1I(udpConnectPort)

        ' The timer is enabled only after both steps succeed.
        If Not Show_IP_Addresses() Then Application.Exit() : Exit Sub
        If Not Start_UDP_Listener() Then Application.Exit() : Exit Sub
        udpTimer.Enabled = True

        'Start Button
        Button1.Text = "Show UDP Client"
        Button1.Visible = False
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The timer is stopped before closing so that a tick cannot rebind the socket while it
        ' closes.
        udpTimer.Enabled = False
        pause(200)
        udpSock.xClose()
    End Sub

#End Region '-- Form --

#Region " UDP - Socket "

    ''' <summary>
    ''' Reads the pending datagram into a string and logs the sender, the length and the payload
    ''' converted by Hex2Str.
    ''' </summary>
    Private Sub udpSock_DataArrival(ByVal bytesTotal As Integer) Handles udpSock.DataArrival
        Dim inData As String = ""
        udpSock.GetData(inData)
        AddToRtb(StringS("-", 100), Color.Black)
        AddToRtb("RemoteHostIP: " & udpSock.RemoteHostIP, Color.Black)
        AddToRtb("RemotePort: " & udpSock.RemotePort, Color.Black)
        AddToRtb("DataArrival - Bytes: #".using1I(bytesTotal), Color.Black)
        AddToRtb("Data: " & Hex2Str(inData), Color.Blue)
    End Sub

    Private Sub udpSock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles udpSock.xError
        AddToRtb("udpSock_Error - Number: # - Description: #".using2S(CStr(Number), Description) & " - Source: " & Source, Color.DarkViolet)
    End Sub

    Private Sub udpSock_Close() Handles udpSock.Close
        AddToRtb("udpSock_Close", Color.Blue)
        pause(400)
    End Sub

#End Region '-- UDP-Socket --

#Region " udpTimer "


    ''' <summary>
    ''' Guard that keeps a new tick from starting another listener attempt while one is still in
    ''' progress.
    ''' </summary>
    Private busy As Boolean
    Private Sub udpTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles udpTimer.Tick
        If busy Then Exit Sub 'a tick is being processed
        busy = True
        ' Any state other than listening, such as after a close or an error, causes a rebind with
        ' the current port and address.
        If udpSock.SocketState <> sylevio.winsock.SocketStateEnum.sckListening Then
            Start_UDP_Listener()
        End If
        busy = False
    End Sub


#End Region 'udpTimer

End Class
End Namespace
