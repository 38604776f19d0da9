' Wraps a .NET socket in a control-style object with string properties. Setting PortOpen to True
' initializes on first use, resolves the remote host, opens a non-blocking TCP or UDP socket and
' waits for it to become writable; setting it to False closes the socket. Output sends a string as
' one byte per character, and xInput waits for and returns up to InBufferSize received bytes as a
' string. Every wait polls in rounds of about one second and calls Application.DoEvents between
' rounds, so TerminateLastCall can cancel it and busy flags reject nested calls. Failures are
' stored in WS_ErrNumber and WS_ErrDesc and reach the caller through Err.Raise.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Net
Imports System.Net.Sockets

<System.Runtime.InteropServices.ProgId("xsock_NET.xsock")> _
Public Class xsock


#Region "declares"

    ''' <summary>
    ''' Used as the generic error number when a failure has no socket error code of its own, and as
    ''' the fallback when ErrNumber reads zero.
    ''' </summary>
    Private Const WSABASEERR As Integer = 10000
    ''' <summary>
    ''' Expected from Connect on a non-blocking socket while the connection is still pending, so
    ''' ConnectIP treats it as success and goes on to poll.
    ''' </summary>
    Private Const WSAEWOULDBLOCK As Integer = 10035
    ''' <summary>
    ''' While sendIP polls after a send, socket exceptions with this code are ignored and polling
    ''' continues.
    ''' </summary>
    Private Const WSAEINPROGRESS As Integer = 10036
    Private Const WSAEADDRNOTAVAIL As Integer = 10049
    Private Const WSAETIMEDOUT As Integer = 10060
    Private Const WSAECONNREFUSED As Integer = 10061

    Private Const WSANOTINITIALISED As Integer = 10093

    ''' <summary>
    ''' InBufferSize and OutBufferSize setters accept only 64..1024. The receive buffer is allocated
    ''' at InBufferSize, and Output rejects strings longer than OutBufferSize.
    ''' </summary>
    Private Const MIN_INBUFFERSIZE As Integer = 64
    Private Const MIN_OUTBUFFERSIZE As Integer = 64
    Private Const MAX_INBUFFERSIZE As Integer = 1024
    Private Const MAX_OUTBUFFERSIZE As Integer = 1024

    Private Const def_InBufferSize As Integer = 1024
    Private Const def_OutBufferSize As Integer = 1024
    ''' <summary>
    ''' Initial remote port and host, copied into sRemotePort and sRemoteHostname by
    ''' Initialize_Class.
    ''' </summary>
    Private Const def_CommPort As Integer = 8000
    Private Const def_Settings As String = "LocalHost"
    ''' <summary>
    ''' Counted in wait rounds, not milliseconds. Each round is ten 90 ms plus 10 ms polls, so 20
    ''' gives about 20 seconds.
    ''' </summary>
    Private Const def_ConnectTimeout As Integer = 20
    Private Const def_ReceiveTimeout As Integer = 20


    ''' <summary>
    ''' Several aliases share a value: every name is 0 (TCP) or 1 (UDP). ConnectIP only tests for 1,
    ''' so any other value gives a TCP stream socket.
    ''' </summary>
    Public Enum ProtocolEnum
        sckTCPProtocol = 0
        sckUDPProtocol = 1
        TCP_NONBLOCK = 0
        TCPClient = 0
        pTCP = 0
        Protocol_TCP = 0
        skConnected = 0
        UDP = 1
        Protocol_UDP = 1
        ' Link of the online devices (UDP), whose frames the caller encrypts with their keys.
        ELS = 1
    End Enum

    ''' <summary>Local port the socket is bound to (0: the system picks one).</summary>
    Public Property LocalBindPort As Integer
    ''' <summary>With SendUdpViaPSrv, UDP goes to the protocol server PSrvIPAddr:PSrvIPPort.</summary>
    Public Property PSrvIPAddr As String = ""
    Public Property PSrvIPPort As Integer
    ''' <summary>
    ''' Checked only when PortOpen is set to True, and only with the UDP protocol; then
    ''' PSrvIPAddr:PSrvIPPort replaces Settings:CommPort as the connect target.
    ''' </summary>
    Public Property SendUdpViaPSrv As Boolean

    ''' <summary>
    ''' Read when ConnectIP creates the socket, so changing it affects only the next connection.
    ''' </summary>
    Private sckProtocol As ProtocolEnum

    ''' <summary>
    ''' Set to Nothing by CloseSocket and recreated by each ConnectIP, so members that use it
    ''' directly need an open connection.
    ''' </summary>
    Private IPsock As Socket
    ''' <summary>
    ''' Read-and-clear error slot. The private ErrDesc property returns it and empties it, so each
    ''' failure is reported once.
    ''' </summary>
    Private WS_ErrDesc As String = ""
    'Local variable(s) to hold property value(s)

    Private LocalHost As String = ""
    Private LocalIP2 As String = ""
    ''' <summary>
    ''' Dotted IPv4 text that ConnectIP actually connects to, either given directly or resolved
    ''' through DNS.
    ''' </summary>
    Private RemoteIP As String = ""
    'Local variable(s) to hold property value(s)

    Private sRemoteHostname As String = ""

    'Local variable(s) to hold property value(s)
    Private WS_ErrNumber As Integer
    'ConnectIP() sets the socket handle here
    Private conIPsock As Integer 'connected flag var.

    'Local variable(s) to hold property value(s)
    Private xInBufferSize As Integer
    'Local variable(s) to hold property value(s)
    Private xOutBufferSize As Integer

    'Local variable(s) to hold property value(s)
    Private sRemotePort As Integer
    'Local variable(s) to hold property value(s)
    Private xConnectTimeout As Integer
    'Local variable(s) to hold property value(s)
    Private xReceiveTimeout As Integer

    ''' <summary>
    ''' False until skWSock_Initialize has created a socket once, and False again after CleanUp;
    ''' PortOpen's setter initializes when it is False.
    ''' </summary>
    Private WS_Loaded As Boolean
    ''' <summary>
    ''' Set while the matching routine is inside its DoEvents wait loop. Check_Free refuses any
    ''' socket routine while one of these is set, so a UI event handled during a wait cannot start a
    ''' second operation on the same socket.
    ''' </summary>
    Private connectIP_Busy As Boolean
    Private recvIP_Busy As Boolean
    Private sendIP_Busy As Boolean

    Private ConnectInProgress As Boolean
    Private RecvInProgress As Boolean
    Private SendInProgress As Boolean
    ''' <summary>
    ''' True only while a poll loop runs; TerminateLastCall uses it to decide whether a cancel
    ''' request can take effect.
    ''' </summary>
    Private WaitInProgress As Boolean

    Private BlockingCallCancelled As Boolean
    ''' <summary>
    ''' Set by TerminateLastCall and reset by whichever wait loop sees it after its next DoEvents.
    ''' </summary>
    Private CancelWaitingSelect As Boolean

    ''' <summary>
    ''' Updated only by the PortOpen setter, by DisconnectIP, and indirectly when the PortOpen
    ''' getter detects a closed or failed connection.
    ''' </summary>
    Private sConnected As Boolean

    Public Sub New()
        MyBase.New()
        Initialize_Class()
    End Sub

    Private Sub Initialize_Class()
        ' The defaults give 1024-byte buffers, port 8000 and about 20-second connect and receive
        ' waits. "LocalHost" is not in dotted form, so the first connect resolves it through DNS.
        xInBufferSize = def_InBufferSize
        xOutBufferSize = def_OutBufferSize

        sRemotePort = def_CommPort
        sRemoteHostname = def_Settings

        xConnectTimeout = def_ConnectTimeout
        xReceiveTimeout = def_ReceiveTimeout
    End Sub

#End Region

    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
        ' Raises a COM-style error numbered vbObjectError plus eNumber, with the plain number as
        ' Source text; for example, 380 is raised as vbObjectError + 380 with Source "380".
        Err.Raise(vbObjectError + eNumber, CStr(eNumber), eDesc)
    End Sub

    ''' <summary>
    ''' Creates a TCP socket only to prove sockets can be created, then closes it at once. On
    ''' failure the error fields are filled and WS_Loaded stays False, which the PortOpen setter
    ''' turns into a raised error.
    ''' </summary>
    Private Sub skWSock_Initialize()
        Try
            IPsock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Catch ex As SocketException
            WS_ErrNumber = ex.ErrorCode
            WS_ErrDesc = ex.Message
            Exit Sub
        End Try

        CloseSocket()
        WS_Loaded = True
    End Sub

    Private Sub CleanUp()
        ' Does nothing unless initialization happened. Resetting WS_Loaded makes the next PortOpen
        ' = True initialize again.
        If WS_Loaded Then
            If Not IPsock Is Nothing Then
                CloseSocket()
            End If
            WS_Loaded = False
        End If
    End Sub

    Public Property xProtocol() As ProtocolEnum
        Get
            xProtocol = sckProtocol
        End Get
        Set(ByVal Value As ProtocolEnum)
            sckProtocol = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading clears the stored text, and "&lt;undefined error&gt;" stands in when nothing was
    ''' recorded, so a raised error always has a description.
    ''' </summary>
    Private ReadOnly Property ErrDesc() As String
        Get
            ErrDesc = WS_ErrDesc
            WS_ErrDesc = ""
            If ErrDesc = "" Then
                ErrDesc = "<undefined error>"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same read-and-clear pattern, with WSABASEERR (10000) returned when no number was stored.
    ''' RaiseError(ErrNumber, ErrDesc) therefore consumes both fields.
    ''' </summary>
    Private ReadOnly Property ErrNumber() As Integer
        Get
            ErrNumber = WS_ErrNumber
            WS_ErrNumber = 0
            If ErrNumber = 0 Then
                ErrNumber = WSABASEERR
            End If
        End Get
    End Property

    Public Property Settings() As String
        Get
            Settings = sRemoteHostname
        End Get
        Set(ByVal Value As String)
            sRemoteHostname = Value
        End Set
    End Property


    Public Property CommPort() As Integer
        Get
            CommPort = sRemotePort
        End Get
        Set(ByVal Value As Integer)
            ' Port 0 passes this range check but is rejected later, when PortOpen is set to True.
            If Value < 0 Or Value > 65535 Then
                RaiseError(380, "Invalid property value")
            Else
                sRemotePort = Value
            End If
        End Set
    End Property



    Public ReadOnly Property Connected() As Boolean
        Get
            Connected = sConnected
        End Get
    End Property


    ''' <summary>
    ''' The getter does more than read a flag: while connected it polls the socket and may close it,
    ''' so reading PortOpen can change Connected.
    ''' </summary>
    Public Property PortOpen() As Boolean
        Get
            Dim xRead As Boolean, xWrite As Boolean, xExcept As Boolean

            If Connected = False Then
                PortOpen = False
            Else
                ' If GetSelectState fails because a wait is in progress or no socket exists,
                ' nothing is checked and the current sConnected is returned.
                If GetSelectState(xRead, xWrite, xExcept) = True Then
                    ' An error state on the socket means the connection is lost, so it is closed
                    ' and sConnected becomes False.
                    If xExcept = True Then
                        DisconnectIP()
                    ElseIf xRead = True Then
                        ' Readable with nothing available means the peer closed the connection.
                        ' Otherwise the waiting data stays queued for the caller.
                        If InBufferCount = 0 Then
                            DisconnectIP()
                        End If
                    End If

                End If
                PortOpen = sConnected
            End If
        End Get

        Set(ByVal Value As Boolean)

            ' The first open, or the first open after QueryUnload, initializes here; a failed
            ' initialization is raised before any connect attempt.
            If Not WS_Loaded Then
                skWSock_Initialize()
                If Not WS_Loaded Then
                    RaiseError(ErrNumber, ErrDesc)
                    Exit Property
                End If

            End If

            If Value = True Then
                ' A stale True flag whose connection the getter finds closed falls through and
                ' reconnects. ConnectIP closes the old socket first.
                If sConnected = True Then
                    If PortOpen = True Then
                        RaiseError(8005, "Port already open")
                        Exit Property
                    End If
                End If
                If sRemoteHostname = "" Then
                    RaiseError(8002, "Invalid remote IP")
                    Exit Property
                End If

                If sRemotePort = 0 Then
                    RaiseError(8002, "Invalid port number")
                    Exit Property
                End If

                ' With the protocol server option and UDP, the target comes from PSrvIPAddr and
                ' PSrvIPPort; the host and port checks above still apply to Settings and CommPort.
                If SendUdpViaPSrv And sckProtocol = ProtocolEnum.sckUDPProtocol Then
                    sConnected = ConnectIP(PSrvIPAddr, PSrvIPPort)
                Else
                    sConnected = ConnectIP(sRemoteHostname, sRemotePort)
                End If
                If Not sConnected Then
                    'connection could not be established
                    RaiseError(ErrNumber, ErrDesc)
                    Exit Property
                Else
                    ' Lets pending messages run before the connection is checked again. A server
                    ' that accepts and then closes at once is reported here as a refused
                    ' connection, through the PortOpen getter.
                    Application.DoEvents()
                    'no errors but you have to check connection again with portopen
                    'if server closes directly with a descriptor identification
                    If PortOpen = False Then
                        WS_ErrNumber = WSAECONNREFUSED
                        WS_ErrDesc = "<connect() refused>"
                        RaiseError(ErrNumber, ErrDesc)
                        Exit Property
                    End If


                End If
            Else

                ' Closing a port that is not open is an error (8012), not a no-op.
                If Not sConnected Then
                    RaiseError(8012, "The device is not open")
                    Exit Property
                ElseIf Not DisconnectIP() Then
                    'if other error than winsock error
                    RaiseError(ErrNumber, ErrDesc)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property InBufferCount() As Integer
        Get
            Dim xcbR As Integer

            ' recvIPCount fails while another socket call is waiting or when no socket exists, and
            ' that failure is raised to the caller.
            If Not recvIPCount(xcbR) Then
                RaiseError(ErrNumber, ErrDesc)
            Else
                InBufferCount = xcbR
            End If

        End Get
    End Property

    ''' <summary>
    ''' Each character becomes one byte from its Asc code; for example, "AB" sends bytes 65 and 66.
    ''' An empty string returns without sending.
    ''' </summary>
    Public WriteOnly Property Output() As String
        Set(ByVal Value As String)
            Dim xOutput() As Byte

            Dim intLen As Integer

            intLen = Len(Value)

            If intLen = 0 Then Exit Property

            ReDim xOutput(intLen - 1)
            Dim j As Integer
            For j = 0 To intLen - 1
                xOutput(j) = CByte(Asc(Mid(Value, j + 1, 1)))
            Next j


            ' sendIP rejects strings longer than OutBufferSize with "<MessageSize too large>", so
            ' the caller must split longer data.
            If Not sendIP(intLen, xOutput) Then
                RaiseError(ErrNumber, ErrDesc)
            End If

        End Set
    End Property


    ''' <summary>
    ''' Blocks, while still pumping messages, until data arrives, an error occurs, the wait is
    ''' cancelled or about ReceiveTimeout rounds pass; a timeout or cancel is raised as an error.
    ''' </summary>
    Public ReadOnly Property xInput() As String
        Get
            Dim xcbR As Integer
            Dim sInput As String = ""
            Dim xString() As Byte

            ' The buffer always holds InBufferSize bytes, and recvIP reads at most that many, so a
            ' larger pending message is returned over several reads.
            xcbR = xInBufferSize
            ReDim xString(xInBufferSize - 1)
            If Not recvIP(xcbR, xString) Then
                RaiseError(ErrNumber, ErrDesc)
                xInput = sInput
                Exit Property
            End If
            ' A zero count, which Receive returns after an orderly close by the peer, yields an
            ' empty string without raising an error.
            If xcbR > 0 Then
                sInput = New String(Chr(0), xcbR)
                Dim j As Integer
                For j = 0 To xcbR - 1
                    ' Each byte becomes the character with that code, mirroring the Asc conversion
                    ' used by Output.
                    Mid(sInput, j + 1, 1) = Chr(xString(j))
                Next j

            End If
            xInput = sInput

        End Get

    End Property


    Public Property InBufferSize() As Integer
        Get
            InBufferSize = xInBufferSize
        End Get
        Set(ByVal Value As Integer)
            If Value < MIN_INBUFFERSIZE Or Value > MAX_INBUFFERSIZE Then
                RaiseError(380, "Invalid property value")
            Else
                xInBufferSize = Value
            End If
        End Set
    End Property

    Public Property OutBufferSize() As Integer
        Get
            OutBufferSize = xOutBufferSize
        End Get
        Set(ByVal Value As Integer)
            If Value < MIN_OUTBUFFERSIZE Or Value > MAX_OUTBUFFERSIZE Then
                RaiseError(380, "Invalid property value")
            Else
                xOutBufferSize = Value
            End If
        End Set
    End Property

    Public Property ConnectTimeout() As Integer
        Get
            ConnectTimeout = xConnectTimeout
        End Get
        Set(ByVal Value As Integer)
            ' Accepted range is 5..120 wait rounds, about 5 to 120 seconds.
            If Value < 5 Or Value > 120 Then
                RaiseError(380, "Invalid property value")
            Else
                xConnectTimeout = Value
            End If
        End Set
    End Property

    Public Property ReceiveTimeout() As Integer
        Get
            ReceiveTimeout = xReceiveTimeout
        End Get
        Set(ByVal Value As Integer)
            If Value < 5 Or Value > 120 Then
                RaiseError(380, "Invalid property value")
            Else
                xReceiveTimeout = Value
            End If
        End Set
    End Property

    Public Property LocalHostIP2() As String
        Get
            LocalHostIP2 = LocalIP2
        End Get
        Set(ByVal Value As String)
            ' An empty value switches off local address binding; anything else must pass IsIpAddr.
            If Value = "" Then
                LocalIP2 = Value
            ElseIf IsIpAddr(Value) Then
                LocalIP2 = Value
            Else
                RaiseError(380, "Invalid property value")
            End If
        End Set
    End Property
    'IsIpAddr()
    '**************************************************************
    '*     this function checks if ip has the format of an valid
    '*     ipv4-adress
    '*     parameter
    '*     str    ip-adress to be checked
    '*    return value
    '*     bool   true = valid ip format, false = invalid ip format
    '**************************************************************
#Region "helper-functions"
    Private Function IsIpAddr(ByRef ip As String) As Boolean
        Dim i As Integer
        Dim dotcount As Integer

        For i = 1 To Len(ip)
            Select Case Mid(ip, i, 1)
                Case "."
                    dotcount += 1
                Case "0" To "9"

                Case Else
                    'strange character;return false
                    Return False
            End Select
        Next i

        If (dotcount = 3) Then
            Return True
        End If

    End Function
#End Region

    ''' <summary>
    ''' Returns False (the default) and records an error when any routine is already waiting. With
    ''' CheckSocket, it also fails when conIPsock is 0, meaning no socket exists since the last
    ''' CloseSocket.
    ''' </summary>
    Private Function Check_Free(ByVal CheckSocket As Boolean) As Boolean
        If connectIP_Busy = True Then
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = "<connectIP() in progress>"
            Exit Function
        End If

        If recvIP_Busy = True Then
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = "<recvIP() in progress>"
            Exit Function
        End If

        If sendIP_Busy = True Then
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = "<sendIP() in progress>"
            Exit Function
        End If
        ' conIPsock holds the handle ConnectIP recorded; it serves as the "socket exists" marker
        ' and is cleared by CloseSocket.
        If CheckSocket = True And conIPsock = 0 Then
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = "<connectIP() not done>"
            Exit Function
        End If

        Check_Free = True
    End Function


    Private Sub CloseSocket()
        Try
            ' Any exception other than SocketException, such as IPsock already being Nothing, is
            ' not caught here.
            IPsock.Close()
        Catch ex As SocketException
            WS_ErrNumber = ex.ErrorCode
            WS_ErrDesc = ex.Message
        End Try

        ' Clearing both fields makes every Check_Free(True) fail until ConnectIP creates a new
        ' socket.
        IPsock = Nothing
        conIPsock = 0
    End Sub

    Private Function ConnectIP(ByRef xRemoteIP As String, ByVal RemotePort As Integer) As Boolean
        Dim localEndPoint As IPEndPoint
        Dim ipAdr As IPAddress
        Dim BusyFlag As Integer

        ' Only the busy flags are checked here, since no socket is needed yet.
        If Check_Free(False) = False Then
            Exit Function
        Else
            connectIP_Busy = True
        End If

        ' A socket from an earlier connection is closed before a new one is created; the new
        ' socket never reuses it.
        If conIPsock <> 0 Then
            CloseSocket()
        End If


        Try
            If sckProtocol <> ProtocolEnum.sckUDPProtocol Then
                IPsock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Else
                IPsock = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            End If
            IPsock.DontFragment = True

        Catch WinSockEx As SocketException
            WS_ErrNumber = WinSockEx.ErrorCode
            WS_ErrDesc = WinSockEx.Message
            GoTo ConnectIP_Exit
        End Try

        ' The handle is stored as an integer, and its nonzero value tells Check_Free that a socket
        ' exists.
        conIPsock = IPsock.Handle.ToInt32

        Try
            If True = IPsock.Blocking Then
                ' Non-blocking mode makes Connect return at once, usually with WSAEWOULDBLOCK, so
                ' the wait below can pump messages and observe cancellation.
                IPsock.Blocking = False
            End If

        Catch WinSockEx As SocketException
            WS_ErrNumber = WinSockEx.ErrorCode
            WS_ErrDesc = WinSockEx.Message
            CloseSocket()
            GoTo ConnectIP_Exit
        End Try

        ' LocalBindPort 0 lets the system pick the local port.
        If LocalIP2 <> "" Or LocalBindPort > 0 Then
            Try
                ipAdr = If(LocalIP2 = "", IPAddress.Any, IPAddress.Parse(LocalIP2))
                localEndPoint = New IPEndPoint(ipAdr, LocalBindPort)
                IPsock.Bind(localEndPoint)
                localEndPoint = Nothing
            Catch winsockex As SocketException
                WS_ErrNumber = winsockex.ErrorCode
                WS_ErrDesc = winsockex.Message
                CloseSocket()
                GoTo ConnectIP_Exit
            Catch ex As FormatException
                WS_ErrNumber = WSABASEERR
                WS_ErrDesc = ex.Message & " (" & LocalIP2 & ")"
                CloseSocket()
                GoTo ConnectIP_Exit
            End Try
        End If

        'try to get ip if no ip was submitted

        If IsIpAddr(xRemoteIP) = False Then
            Dim retval As IPHostEntry
            Dim count As Integer

            Try
                ' Only SocketException is caught around the lookup; other exceptions from the
                ' resolver pass to the caller.
                retval = Dns.GetHostEntry(xRemoteIP)
            Catch WinSockEx As SocketException
                WS_ErrNumber = WinSockEx.ErrorCode
                WS_ErrDesc = WinSockEx.Message & " (" & xRemoteIP & ")"
                CloseSocket()
                GoTo ConnectIP_Exit

            End Try
            count = 0

            RemoteIP = ""
            'try to get a valid ip address
            While count <= UBound(retval.AddressList)
                If retval.AddressList(count).AddressFamily = AddressFamily.InterNetwork Then
                    'valid ip address found
                    RemoteIP = retval.AddressList(count).ToString
                    Exit While
                End If
                count = count + 1
            End While

            'check if ip address could be retrieved;exit otherwise
            If RemoteIP = "" Then
                WS_ErrNumber = WSAEADDRNOTAVAIL
                WS_ErrDesc = "Resolve IPv4-Address failed (" & xRemoteIP & ")"
                CloseSocket()
                GoTo ConnectIP_Exit
            End If

        Else
            RemoteIP = xRemoteIP
        End If

        ConnectInProgress = True

        Try
            ipAdr = IPAddress.Parse(RemoteIP)
            localEndPoint = New System.Net.IPEndPoint(ipAdr, RemotePort)
            ' For TCP this starts the handshake; a pending connect raises WSAEWOULDBLOCK, which is
            ' accepted and left to the poll loop.
            IPsock.Connect(localEndPoint)
        Catch ex As SocketException
            If ex.ErrorCode <> WSAEWOULDBLOCK Then
                WS_ErrNumber = ex.ErrorCode
                WS_ErrDesc = ex.Message
                ConnectInProgress = False
                CloseSocket()
                GoTo ConnectIP_Exit
            End If
        Catch ex As FormatException
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = ex.Message & " (" & RemoteIP & ")"
            ConnectInProgress = False
            CloseSocket()
            GoTo ConnectIP_Exit
        End Try
        ConnectInProgress = False
        WaitInProgress = True
#Region "connectip-select"

        ' Each outer pass polls ten times for writability (90 ms) and for an error state (10 ms),
        ' about one second per pass. With ConnectTimeout 20, the loop gives up after roughly 20
        ' seconds.
        While BusyFlag < xConnectTimeout
            Dim i As Integer
            For i = 1 To 10
                Try
                    ' Writability signals that the connection completed, and only this path
                    ' returns True.
                    If IPsock.Poll(90000, SelectMode.SelectWrite) = True Then
                        ConnectIP = True
                        GoTo ConnectIP_Exit
                    End If
                Catch winsock As SocketException
                    'forward winsock error
                    WS_ErrNumber = winsock.ErrorCode
                    WS_ErrDesc = winsock.Message
                    CloseSocket()
                    GoTo ConnectIP_Exit
                End Try

                Try
                    ' An error state during the wait is reported as a refused connection,
                    ' regardless of the actual socket error.
                    If IPsock.Poll(10000, SelectMode.SelectError) = True Then
                        WS_ErrNumber = WSAECONNREFUSED
                        WS_ErrDesc = "<connect() refused>"
                        CloseSocket()
                        GoTo ConnectIP_Exit
                    End If
                Catch winsock As SocketException
                    'forward winsock error
                    WS_ErrNumber = winsock.ErrorCode
                    WS_ErrDesc = winsock.Message
                    CloseSocket()
                    GoTo ConnectIP_Exit
                End Try

            Next i
            ' Between rounds the UI stays responsive, and a TerminateLastCall made by a handler
            ' during this call is seen just below.
            Application.DoEvents()
            'TerminateLastCall can set this flag
            If CancelWaitingSelect = True Then
                CancelWaitingSelect = False
                WS_ErrNumber = WSABASEERR
                WS_ErrDesc = "<connect() cancelled>"
                CloseSocket()
                GoTo ConnectIP_Exit
            End If
            BusyFlag = BusyFlag + 1
        End While

        WS_ErrNumber = WSAETIMEDOUT
        WS_ErrDesc = "<connect() timed out>"
        CloseSocket()
#End Region
' Every exit path, success or failure, passes here, so the busy and wait flags are always cleared
' when ConnectIP returns.
ConnectIP_Exit:
        WaitInProgress = False
        connectIP_Busy = False

    End Function

    Private Function recvIPCount(ByRef cbRecv As Integer) As Boolean
        If Check_Free(True) = False Then
            Exit Function
        End If

        Try

            ' Gives the number of bytes that can be read without waiting; the PortOpen getter uses
            ' zero together with readability to detect a closed peer.
            cbRecv = IPsock.Available

        Catch ex As SocketException
            WS_ErrNumber = ex.ErrorCode
            WS_ErrDesc = ex.Message
            Exit Function
        End Try

        recvIPCount = True
    End Function

    Private Function GetSelectState(ByRef xRead As Boolean, ByRef xWrite As Boolean, ByRef xExcept As Boolean) As Boolean

        If Check_Free(True) = False Then
            Exit Function
        End If

        xRead = False
        xWrite = False
        xExcept = False

        Try

            ' Each poll waits up to 1 ms, so one call takes at most about 3 ms.
            xRead = IPsock.Poll(1000, SelectMode.SelectRead)
            xWrite = IPsock.Poll(1000, SelectMode.SelectWrite)
            xExcept = IPsock.Poll(1000, SelectMode.SelectError)

        Catch ex As SocketException
            WS_ErrNumber = ex.ErrorCode
            WS_ErrDesc = ex.Message
            Exit Function
        End Try

        GetSelectState = True
    End Function

    ''' <summary>
    ''' cbRecv is an output only: the actual count comes from Receive. On failure cbRecv is left
    ''' unchanged, and the socket stays open.
    ''' </summary>
    Private Function recvIP(ByRef cbRecv As Integer, ByRef bIn() As Byte) As Boolean
        Dim BusyFlag As Integer

        If Check_Free(True) = False Then
            Exit Function
        Else
            recvIP_Busy = True
        End If

#Region "recvip-select"
        WaitInProgress = True
        While BusyFlag < xReceiveTimeout

            Dim i As Integer
            For i = 1 To 10
                Try
                    If IPsock.Poll(90000, SelectMode.SelectRead) = True Then
                        ' Reads at most InBufferSize bytes, so bIn must hold at least that many;
                        ' xInput allocates exactly that size.
                        cbRecv = IPsock.Receive(bIn, xInBufferSize, SocketFlags.None)

                        recvIP = True
                        GoTo recvIP_Exit
                    End If
                Catch winsock As SocketException
                    WS_ErrNumber = winsock.ErrorCode
                    WS_ErrDesc = winsock.Message
                    GoTo recvIP_Exit
                End Try

                Try
                    If IPsock.Poll(10000, SelectMode.SelectError) = True Then
                        WS_ErrNumber = WSABASEERR
                        WS_ErrDesc = "<recv() failed>"
                        GoTo recvIP_Exit
                    End If
                Catch winsock As SocketException
                    WS_ErrNumber = winsock.ErrorCode
                    WS_ErrDesc = winsock.Message
                    GoTo recvIP_Exit
                End Try

            Next i

            Application.DoEvents()

            If CancelWaitingSelect = True Then
                CancelWaitingSelect = False
                WS_ErrNumber = WSABASEERR
                WS_ErrDesc = "<recv() cancelled>"
                GoTo recvIP_Exit
            End If
            BusyFlag = BusyFlag + 1
        End While

        ' Reached only when all rounds pass with no data, about ReceiveTimeout seconds.
        WS_ErrNumber = WSAETIMEDOUT
        WS_ErrDesc = "<recv() timed out>"
#End Region
recvIP_Exit:
        WaitInProgress = False
        recvIP_Busy = False

    End Function

    Public Property LingerState() As LingerOption
        Get
            ' Reads and writes the option on the current socket, so it requires an open
            ' connection; a later ConnectIP creates a new socket without this setting.
            LingerState = IPsock.LingerState
        End Get
        Set(ByVal value As LingerOption)
            IPsock.LingerState = value
        End Set
    End Property

#Region "data-send"
    Private Function sendIP(ByVal cbSend As Integer, ByVal bOut() As Byte) As Boolean
        Dim WaitCond As Integer

        If Check_Free(True) = False Then
            Exit Function
        End If

        ' Compared with OutBufferSize, not with the array length; for example, with OutBufferSize
        ' 64 a 65-byte message fails before any send.
        If cbSend > xOutBufferSize Then
            WS_ErrNumber = WSABASEERR
            WS_ErrDesc = "<MessageSize too large>"
            Exit Function
        End If

        sendIP_Busy = True

        SendInProgress = True
        Try
            ' A single Send call; its return value, the number of bytes the system accepted, is
            ' not examined.
            IPsock.Send(bOut, cbSend, SocketFlags.None)
        Catch winsock As SocketException
            WS_ErrNumber = winsock.ErrorCode
            WS_ErrDesc = winsock.Message
            SendInProgress = False
            GoTo sendIP_Exit
        End Try

        SendInProgress = False

        WaitInProgress = True
#Region "sendip-select"
        ' This wait has no timeout: it ends only when the socket is writable, an error is seen, or
        ' TerminateLastCall sets the cancel flag.
        While True
            For WaitCond = 1 To 10
                Try
                    If IPsock.Poll(90000, SelectMode.SelectWrite) = True Then
                        sendIP = True
                        GoTo sendIP_Exit
                    End If
                Catch winsock As SocketException
                    If winsock.ErrorCode <> WSAEINPROGRESS Then
                        'forward winsock error
                        WS_ErrNumber = winsock.ErrorCode
                        WS_ErrDesc = winsock.Message
                        GoTo sendIP_Exit
                    End If
                End Try
                Try
                    If IPsock.Poll(10000, SelectMode.SelectError) = True Then
                        WS_ErrNumber = WSABASEERR
                        WS_ErrDesc = "<send() failed>"
                        GoTo sendIP_Exit
                    End If
                Catch winsock As SocketException
                    If winsock.ErrorCode <> WSAEINPROGRESS Then
                        'forward winsock error
                        WS_ErrNumber = winsock.ErrorCode
                        WS_ErrDesc = winsock.Message
                        GoTo sendIP_Exit
                    End If
                End Try
            Next

            Application.DoEvents()

            If CancelWaitingSelect = True Then
                Exit While
            End If
        End While

        ' Only a cancel reaches this point, so the send reports failure even though Send already
        ' returned.
        CancelWaitingSelect = False
        WS_ErrNumber = WSABASEERR
        WS_ErrDesc = "<send() cancelled>"

#End Region
sendIP_Exit:
        WaitInProgress = False
        sendIP_Busy = False

    End Function
#End Region

#Region "CANCELFUNCTION"
    ''' <summary>
    ''' Returns True only when a wait loop is running; the request takes effect after that loop's
    ''' current round of polls.
    ''' </summary>
    Public Function TerminateLastCall() As Boolean
        If WaitInProgress = True Then
            CancelWaitingSelect = True
            TerminateLastCall = True
        End If
    End Function
#End Region

    ''' <summary>
    ''' Unless Check_Free(True) fails, closes the socket, marks the port closed and returns True.
    ''' </summary>
    Private Function DisconnectIP() As Boolean

        ' Fails, leaving the socket open, while another routine is waiting or when no socket
        ' exists; the PortOpen setter then raises the stored error.
        DisconnectIP = Check_Free(True)
        If Not DisconnectIP Then Exit Function

        CloseSocket()

        sConnected = False
        DisconnectIP = True


    End Function

    ''' <summary>
    ''' Releases the socket and resets initialization, so the next PortOpen = True starts over.
    ''' </summary>
    Public Sub QueryUnload()
        CleanUp()
    End Sub

End Class
