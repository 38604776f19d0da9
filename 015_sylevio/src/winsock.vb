' An event-driven TCP and UDP socket wrapper. Callers set Protocol, the ports and RemoteHost, then
' either call Listen to accept or receive, or call SendData, which creates, binds, connects and
' sends on demand and then starts a background receive loop. ReceiveThread fills the shared
' recvBuffer and cbRecv and raises DataArrival, and GetData turns those bytes into a string and
' resets cbRecv. For TCP servers, ListenerThread raises ConnectionRequest with a handle; a handler
' passes it to Accept and assigns the returned socket to the AcceptedSocket of an instance whose
' wsock is Nothing. Failures surface through xError, not exceptions, except when Listen is told to
' raise.
Option Strict On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

<System.Runtime.InteropServices.ProgId("winsock_NET.winsock")> _
Public Class winsock

    ''' <summary>
    ''' MAX_RECVLEN is the count passed to each Receive or ReceiveFrom, and MAX_RECVLEN0 is the
    ''' upper bound declaring recvBuffer, so the buffer holds exactly 2048 bytes (indices 0 to 2047)
    ''' and a receive can never overrun it.
    ''' </summary>
    Const MAX_RECVLEN As Integer = 2048
    Const MAX_RECVLEN0 As Integer = 2047
    ''' <summary>
    ''' Winsock error numbers passed as Number in xError; WSABASEERR is reported for any exception
    ''' that is not a SocketException.
    ''' </summary>
    Const WSABASEERR As Integer = 10000
    Const WSAEINVAL As Integer = 10022
    Const WSAEWOULDBLOCK As Integer = 10035
    Const WSAEINPROGRESS As Integer = 10036
    Const WSAEADDRNOTAVAIL As Integer = 10049
    Const WSAEISCONN As Integer = 10056
    Const WSAENOTCONN As Integer = 10057
    Const WSAETIMEDOUT As Integer = 10060
    Const WSAECONNREFUSED As Integer = 10061
    Const WSANOTINITIALISED As Integer = 10093

    ''' <summary>
    ''' Closed and sckClosed equal ssClosed, and sckListening equals ssListening, so either spelling
    ''' compares equal. ssUndefined marks a worker loop ending without a socket, a close that
    ''' failed, or a close on an already closed instance.
    ''' </summary>
    Public Enum SocketStateEnum
        ssClosed
        ssConnected
        ssListening
        ssUndefined
        Closed = ssClosed
        sckClosed = ssClosed
        sckListening = ssListening
    End Enum

    Public Event Connect()
    Public Event ConnectionRequest(ByVal Handle As Integer)
    Public Event DataArrival(ByVal bytesTotal As Integer)
    Public Event Close()
    ''' <summary>
    ''' These events are raised from the caller's thread and from listThread or recvThread, so
    ''' handlers can run on a worker thread.
    ''' </summary>
    Public Event xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String)

    ''' <summary>
    ''' Written by ReceiveThread and read then zeroed by GetData; only the first cbRecv bytes are
    ''' meaningful.
    ''' </summary>
    Private recvBuffer(MAX_RECVLEN0) As Byte
    ''' <summary>
    ''' The ANSI code page, one byte a character as on Windows (Encoding.Default is UTF-8 under Mono).
    ''' </summary>
    Private Shared ReadOnly AnsiEncoding As Encoding = Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)

    ''' <summary>
    ''' listThread runs ListenerThread for a TCP listener and recvThread runs ReceiveThread; xxClose
    ''' aborts both.
    ''' </summary>
    Private listThread, recvThread As Thread
    ''' <summary>
    ''' wsock is this instance's own socket (listening, connected or UDP). listSock holds a
    ''' just-accepted connection only while ConnectionRequest is being raised.
    ''' </summary>
    Private wsock, listSock As Socket
    Private xRemoteEP As IPEndPoint
    Private xSocketType As SocketType
    Private xProtocolType As ProtocolType
    Private xLocalHostName As String
    Private xLocalIP As String
    Private xRemoteHostIP As String
    Private xRemoteHost As String
    Private xSocketState As SocketStateEnum
    Private xLocalPort, xRemotePort As Integer
    ''' <summary>
    ''' Number of valid bytes in recvBuffer from the latest receive; 0 means nothing is pending, and
    ''' GetData then returns an empty string.
    ''' </summary>
    Private cbRecv As Integer
    ''' <summary>
    ''' True only after Bind matched LocalIP to a local IPv4 address; only then does SendData bind
    ''' its client socket before connecting.
    ''' </summary>
    Private BindIP As Boolean
    ''' <summary>
    ''' When True, close failures are swallowed instead of being raised through xError.
    ''' </summary>
    Private Finalizing As Boolean
    ''' <summary>
    ''' Set by Accept during ConnectionRequest so ListenerThread leaves the accepted socket open for
    ''' its new owner.
    ''' </summary>
    Private listSockTaken As Boolean

    Public Sub New()
        Call Initialize_Class()
    End Sub

    ''' <summary>
    ''' Defaults to UDP through the Protocol setter, so the socket type becomes Dgram, and takes the
    ''' host's first IPv4 address as LocalIP, leaving it "" if there is none. On error it raises
    ''' xError and resumes at the next line, so a failed DNS call still lets the remaining fields
    ''' initialise.
    ''' </summary>
    Private Sub Initialize_Class()
        On Error GoTo Initialize_Class_Failed

        xSocketType = New SocketType
        xProtocolType = New ProtocolType
        Me.Protocol = ProtocolType.Udp
        xLocalHostName = Dns.GetHostName()
        xLocalIP = ""
        Dim i As Integer
        Dim haddr() As System.Net.IPAddress
        haddr = Dns.GetHostAddresses(xLocalHostName)
        With haddr
            ' An empty address array has an upper bound of -1, so the search is skipped and
            ' LocalIP stays "".
            Dim imax As Integer = .GetUpperBound(0)
            If imax >= 0 Then
                For i = 0 To imax
                    If haddr(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                        xLocalIP = haddr(i).ToString()
                        Exit For
                    End If
                Next
            End If
        End With
        xLocalPort = 0
        xRemoteHostIP = ""
        xRemoteHost = ""
        xRemotePort = 0
        wsock = Nothing
        listSock = Nothing
        xSocketState = SocketStateEnum.ssClosed

        Exit Sub

Initialize_Class_Failed:
        RaiseEvent xError(Err().Number, Err().Description, Err().Source)
        Resume Next
    End Sub

    ''' <summary>
    ''' Adopts an already connected socket, typically one returned by Accept. It copies the
    ''' endpoints, socket type and protocol, marks the instance connected and starts ReceiveThread.
    ''' An instance that already owns wsock, a Nothing value or an unconnected socket is rejected
    ''' with xError and nothing changes.
    ''' </summary>
    Public WriteOnly Property AcceptedSocket As Socket
        Set(ByVal value As Socket)
            On Error GoTo AcceptedSocket_Setting_Failed
            Dim R As EndPoint

            If Not (wsock Is Nothing) Then
                RaiseEvent xError(WSAEISCONN, "<winsock isnot nothing>", "AcceptedSocket")
            ElseIf value Is Nothing Then
                RaiseEvent xError(WSAENOTCONN, "<socket is nothing>", "AcceptedSocket")
            ElseIf value.Connected = False Then
                RaiseEvent xError(WSAENOTCONN, "<socket not connected>", "AcceptedSocket")
            Else
                wsock = value
                R = wsock.LocalEndPoint
                xLocalPort = (CType(R, IPEndPoint)).Port
                R = wsock.RemoteEndPoint
                xRemoteEP = CType(R, IPEndPoint)
                xRemoteHostIP = xRemoteEP.Address.ToString
                xRemotePort = xRemoteEP.Port
                xSocketType = wsock.SocketType
                xProtocolType = wsock.ProtocolType
                xSocketState = SocketStateEnum.ssConnected
                cbRecv = 0

                recvThread = New Thread(AddressOf ReceiveThread)
                recvThread.IsBackground = True
                recvThread.Start()
            End If

AcceptedSocket_Setting_Exit:
            Exit Property
AcceptedSocket_Setting_Failed:
            RaiseEvent xError(Err().Number, Err().Description, Err().Source)
            Resume AcceptedSocket_Setting_Exit
        End Set
    End Property

    ''' <summary>
    ''' Udp maps to Dgram and every other protocol, Tcp included, maps to Stream. The change applies
    ''' only when Listen or SendData next creates a socket.
    ''' </summary>
    Public Property Protocol() As ProtocolType
        Set(ByVal Value As ProtocolType)
            xProtocolType = Value
            If xProtocolType = ProtocolType.Udp Then
                xSocketType = SocketType.Dgram
            Else
                xSocketType = SocketType.Stream
            End If
        End Set
        Get
            Protocol = xProtocolType
        End Get
    End Property

    Public ReadOnly Property SocketState() As SocketStateEnum
        Get
            SocketState = xSocketState
        End Get
    End Property

    Public ReadOnly Property LocalHostName() As String
        Get
            LocalHostName = xLocalHostName
        End Get
    End Property

    ''' <summary>
    ''' Listen passes this to IPAddress.Parse, so it must hold a literal IPv4 address for the bind
    ''' to succeed.
    ''' </summary>
    Public Property LocalIP() As String
        Set(ByVal Value As String)
            xLocalIP = Value
        End Set
        Get
            LocalIP = xLocalIP
        End Get
    End Property

    ''' <summary>
    ''' Listen refuses port 0 with WSAEADDRNOTAVAIL, so set this (or call Bind) before listening.
    ''' </summary>
    Public Property LocalPort() As Integer
        Set(ByVal Value As Integer)
            xLocalPort = Value
        End Set
        Get
            LocalPort = xLocalPort
        End Get
    End Property

    Public ReadOnly Property RemoteHostIP() As String
        Get
            RemoteHostIP = xRemoteHostIP
        End Get
    End Property

    ''' <summary>
    ''' A host name or dotted IPv4 address. SendData resolves it through DNS unless IsIpAddr accepts
    ''' it as an address. RemoteHostIP is separate and tracks the latest peer or sender.
    ''' </summary>
    Public Property RemoteHost() As String
        Set(ByVal Value As String)
            xRemoteHost = Value
        End Set
        Get
            RemoteHost = xRemoteHost
        End Get
    End Property

    Public Property RemotePort() As Integer
        Set(ByVal Value As Integer)
            xRemotePort = Value
        End Set
        Get
            RemotePort = xRemotePort
        End Get
    End Property

    ''' <summary>
    ''' Creates no socket; it only records settings. The port is always stored. A non-empty LocalIP
    ''' is kept, and BindIP set, only if it equals one of the host's IPv4 addresses. For example,
    ''' Bind(5000) stores port 5000 and clears BindIP, while an unmatched IP leaves LocalIP
    ''' unchanged and BindIP False without raising anything.
    ''' </summary>
    Public Sub Bind(ByVal LocalPort As Integer, Optional ByVal LocalIP As String = "")
        On Error GoTo Bind_Failed
        Dim haddr() As System.Net.IPAddress
        Dim i As Integer
        Dim s As String

        xLocalHostName = Dns.GetHostName()
        xLocalPort = LocalPort
        BindIP = False

        If LocalIP = "" Then Exit Sub

        haddr = Dns.GetHostAddresses(xLocalHostName)
        With haddr
            For i = .GetLowerBound(0) To .GetUpperBound(0)
                If haddr(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    s = haddr(i).ToString()
                    If LocalIP = s Then
                        xLocalIP = LocalIP
                        BindIP = True
                        Exit Sub
                    End If
                End If
            Next
        End With

Bind_Exit:
        Exit Sub
Bind_Failed:
        RaiseEvent xError(Err().Number, Err().Description, Err().Source)
        Resume Bind_Exit
    End Sub

    ''' <summary>
    ''' Works only inside a ConnectionRequest handler, because ListenerThread clears listSock as
    ''' soon as the event returns; Handle must match the value that was raised. On success the
    ''' caller takes ownership of the socket. A wrong or late handle raises xError and returns
    ''' Nothing.
    ''' </summary>
    Public Function Accept(ByVal Handle As Integer) As Socket
        If Not (listSock Is Nothing) AndAlso (Handle = CInt(listSock.Handle)) Then
            Accept = listSock
            listSockTaken = True
        Else
            RaiseEvent xError(WSAENOTCONN, "<connection not available>", "Accept")
            Accept = Nothing
        End If
    End Function

    ''' <summary>
    ''' Blocks in wsock.Accept, raises ConnectionRequest synchronously for each connection, then
    ''' repeats. Any exception, for example from the listening socket being closed, ends the loop
    ''' and sets ssUndefined. A ThreadAbortException from xxClose exits at once without changing
    ''' state.
    ''' </summary>
    Protected Sub ListenerThread()
        Do While True

            Try
                listSock = wsock.Accept()
            Catch se As SocketException
                RaiseEvent xError(se.ErrorCode, se.Message, "ListenerThread_Accept")
                Exit Do
            Catch ta As ThreadAbortException
                Exit Sub
            Catch ex As Exception
                RaiseEvent xError(WSABASEERR, ex.Message, "ListenerThread_Accept")
                Exit Do
            End Try

            listSockTaken = False
            RaiseEvent ConnectionRequest(CInt(listSock.Handle))
            ' A connection that no handler claimed through Accept is closed here, which drops that
            ' peer.
            If Not listSockTaken AndAlso Not listSock Is Nothing Then listSock.Close()
            listSock = Nothing
        Loop

        xSocketState = SocketStateEnum.ssUndefined

    End Sub

    ''' <summary>
    ''' Serves both a connected TCP socket and a UDP socket. Each receive overwrites recvBuffer from
    ''' index 0 and sets cbRecv, and DataArrival is raised on this thread, so the next receive waits
    ''' until the handler returns. A TCP receive of 0 bytes is the peer's orderly close and ends the
    ''' loop. After the loop, wsock is shut down and closed and Close is raised.
    ''' </summary>
    Protected Sub ReceiveThread()
        Dim ep As EndPoint

        Do While True

            Try
                If wsock.ProtocolType = ProtocolType.Tcp Then
                    cbRecv = wsock.Receive(recvBuffer, 0, MAX_RECVLEN, SocketFlags.None)
                    ep = wsock.RemoteEndPoint
                    xRemoteEP = CType(ep, IPEndPoint)
                    xRemoteHostIP = xRemoteEP.Address.ToString
                    xRemotePort = xRemoteEP.Port
                    If cbRecv = 0 Then Exit Do
                Else
                    ' Only the address family of this endpoint matters on entry; ReceiveFrom
                    ' replaces ep with the sender, which becomes xRemoteEP so a later SendData
                    ' replies to that sender.
                    ep = New IPEndPoint(Net.IPAddress.Any, xLocalPort)
                    cbRecv = wsock.ReceiveFrom(recvBuffer, 0, MAX_RECVLEN, SocketFlags.None, ep)
                    xRemoteEP = CType(ep, IPEndPoint)
                    xRemoteHostIP = xRemoteEP.Address.ToString
                    xRemotePort = xRemoteEP.Port
                End If

            Catch se As SocketException
                RaiseEvent xError(se.ErrorCode, se.Message, "ReceiveThread")
                Exit Do
            Catch ta As ThreadAbortException
                Exit Sub
            Catch ex As Exception
                RaiseEvent xError(WSABASEERR, ex.Message, "ReceiveThread")
                Exit Do
            End Try

            RaiseEvent DataArrival(cbRecv)
        Loop

        Try
            If wsock Is Nothing Then
                xSocketState = SocketStateEnum.ssUndefined
            Else
                If wsock.Connected Then
                    wsock.Shutdown(SocketShutdown.Both)
                End If
                wsock.Close()
                xSocketState = SocketStateEnum.ssClosed
                RaiseEvent Close()
                wsock = Nothing
            End If
        Catch se As SocketException
            xSocketState = SocketStateEnum.ssUndefined
            RaiseEvent xError(se.ErrorCode, se.Message, "ReceiveThread")
        Catch ex As Exception
            xSocketState = SocketStateEnum.ssUndefined
            RaiseEvent xError(WSABASEERR, ex.Message, "ReceiveThread")
        End Try

    End Sub

    Private Function IsIpAddr(ByRef ip As String) As Boolean
        Dim i, imax, ic As Integer
        Dim c As String
        imax = Len(ip)
        For i = 1 To imax
            c = Mid(ip, i, 1)
            If c = "." Then
                ic = ic + 1
            ElseIf c < "0" OrElse c > "9" Then
                Exit Function
            End If
        Next
        If ic = 3 Then IsIpAddr = True
    End Function

    ''' <summary>
    ''' Needs a nonzero LocalPort and closes any socket already held. It creates a socket of the
    ''' current type and binds it to LocalIP:LocalPort. TCP then listens with a backlog of 10 and
    ''' starts ListenerThread; UDP enables broadcast and starts ReceiveThread. With RaiseError True,
    ''' every failure becomes Err.Raise to the caller instead of an xError event.
    ''' </summary>
    Public Sub Listen(Optional ByVal RaiseError As Boolean = False)
        Dim wep As IPEndPoint
        Dim ipaddr As IPAddress

        If xLocalPort = 0 Then
            If RaiseError Then
                Err.Raise(WSAEADDRNOTAVAIL, "Listen", "<Listen(Port: 0) not available>")
            Else
                RaiseEvent xError(WSAEADDRNOTAVAIL, "<Listen(Port: 0) not available>", "Listen")
            End If
            Exit Sub
        End If

        If Not wsock Is Nothing Then
            Call xClose()
            ' If closing failed to release the old socket, stop rather than replace it with a new
            ' one.
            If wsock Is Nothing = False Then Exit Sub
        End If

        Try
            If Not wsock Is Nothing Then wsock = Nothing
            wsock = New Socket(AddressFamily.InterNetwork, xSocketType, xProtocolType)
        Catch se As SocketException
            If RaiseError Then
                Err.Raise(se.ErrorCode, "Listen_CreateSocket", se.Message)
            Else
                RaiseEvent xError(se.ErrorCode, se.Message, "Listen_CreateSocket")
            End If
            Exit Sub
        Catch ex As Exception
            If RaiseError Then
                Err.Raise(WSABASEERR, "Listen_CreateSocket", ex.Message)
            Else
                RaiseEvent xError(WSABASEERR, ex.Message, "Listen_CreateSocket")
            End If
            Exit Sub
        End Try

        Try
            ipaddr = IPAddress.Parse(xLocalIP)
            wep = New IPEndPoint(ipaddr, xLocalPort)
            wsock.Bind(wep)
        Catch se As SocketException
            If RaiseError Then
                Err.Raise(se.ErrorCode, "Listen_BindSocket", se.Message)
            Else
                RaiseEvent xError(se.ErrorCode, se.Message, "Listen_BindSocket")
            End If
            Exit Sub
        Catch ex As Exception
            If RaiseError Then
                Err.Raise(WSABASEERR, "Listen_BindSocket", ex.Message)
            Else
                RaiseEvent xError(WSABASEERR, ex.Message, "Listen_BindSocket")
            End If
            Exit Sub
        End Try

        If xProtocolType = ProtocolType.Tcp Then
            Try
                wsock.Listen(10)
            Catch se As SocketException
                If RaiseError Then
                    Err.Raise(se.ErrorCode, "Listen", se.Message)
                Else
                    RaiseEvent xError(se.ErrorCode, se.Message, "Listen")
                End If
                Exit Sub
            Catch ex As Exception
                If RaiseError Then
                    Err.Raise(WSABASEERR, "Listen", ex.Message)
                Else
                    RaiseEvent xError(WSABASEERR, ex.Message, "Listen")
                End If
                Exit Sub
            End Try
        Else
            wsock.EnableBroadcast = True
        End If

        xSocketState = SocketStateEnum.ssListening

        'Rem: Here we start a Thread and return to the MainThread
        If xProtocolType = ProtocolType.Tcp Then
            listThread = New Thread(AddressOf ListenerThread)
            ' The listener is a foreground thread, so the process stays alive while it waits for
            ' connections until xClose aborts it; the receive threads are background threads and
            ' do not keep the process alive.
            listThread.IsBackground = False
            listThread.Start()
        Else    'udp
            cbRecv = 0
            recvThread = New Thread(AddressOf ReceiveThread)
            recvThread.IsBackground = True
            recvThread.Start()
        End If

    End Sub

    Public Function TCP_SendReset() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Has two paths. If a socket exists and its receive thread is alive, it sends straight away,
    ''' over UDP to xRemoteEP once a remote IP is known and over TCP while connected. Otherwise it
    ''' discards any socket and builds a new one: it binds if BindIP is set, resolves RemoteHost to
    ''' its first IPv4 address, connects unless broadcasting, waits for a TCP socket to become
    ''' writable, sends, and starts ReceiveThread. So the first call opens the link and later calls
    ''' reuse it.
    ''' </summary>
    Public Sub SendData(ByVal xdata As String)
        Dim Connected As Boolean, BroadCast As Boolean
        Dim wep As IPEndPoint
        Dim ipaddr As IPAddress
        Dim he As IPHostEntry
        Dim c, i, imax As Integer
        Dim buf() As Byte
        Dim ipaddrstr As String
        Dim sock As Socket

        If xdata = "" Then
            RaiseEvent xError(WSAEINVAL, "<send data required>", "SendData")
            Exit Sub
        End If

        ' The loop then forces each byte to the Asc value of the character at the same position.
        ' It indexes buf by character position, relying on the one-byte-per-character encoding
        ' described on AnsiEncoding.
        buf = AnsiEncoding.GetBytes(xdata)
        imax = CInt(xdata.Length)
        For i = 1 To imax
            c = Asc(Mid(xdata, i, 1))
            If c <> buf(i - 1) Then
                buf(i - 1) = CByte(c)
            End If
        Next

        wep = Nothing

        sock = wsock
        If Not (sock Is Nothing) Then
            If Not recvThread Is Nothing Then
                If recvThread.IsAlive Then
                    If xProtocolType = ProtocolType.Udp Then
                        If xRemoteHostIP <> "" Then
                            If Right(xRemoteHostIP, 4) = ".255" Then
                                BroadCast = True
                            End If
                            Connected = True
                        End If
                    Else    'ProtocolType.Tcp
                        Connected = sock.Connected
                    End If
                    If Connected = True Then
                        Try
                            If sock.ProtocolType = ProtocolType.Udp Then
                                sock.SendTo(buf, SocketFlags.None, xRemoteEP)
                            Else
                                sock.Send(buf, SocketFlags.None)
                            End If
                        Catch se As SocketException
                            RaiseEvent xError(se.ErrorCode, se.Message, "SendData")
                        Catch ex As Exception
                            RaiseEvent xError(WSABASEERR, ex.Message, "SendData")
                        End Try
                        Exit Sub
                    End If
                End If
            End If
            ' Reached when a socket exists but has no live receive loop or is not usable, so it is
            ' closed and rebuilt below.
            Call xClose()
            If wsock Is Nothing = False Then Exit Sub
        End If

        Try
            If Not wsock Is Nothing Then wsock = Nothing
            wsock = New Socket(AddressFamily.InterNetwork, xSocketType, xProtocolType)
        Catch se As SocketException
            RaiseEvent xError(se.ErrorCode, se.Message, "SendData_CreateSocket")
            Exit Sub
        Catch ex As Exception
            RaiseEvent xError(WSABASEERR, ex.Message, "SendData_CreateSocket")
            Exit Sub
        End Try

        If BindIP = True Then
            Try
                ipaddr = IPAddress.Parse(xLocalIP)
                wep = New IPEndPoint(ipaddr, xLocalPort)
                wsock.Bind(wep)
            Catch se As SocketException
                RaiseEvent xError(se.ErrorCode, se.Message, "SendData_BindSocket")
                Exit Sub
            Catch ex As Exception
                RaiseEvent xError(WSABASEERR, ex.Message, "SendData_BindSocket")
                Exit Sub
            End Try
        End If

        ' Only the first IPv4 entry of the DNS result is used; a host with no IPv4 address reports
        ' WSAEADDRNOTAVAIL and closes the socket.
        If IsIpAddr(xRemoteHost) = False Then
            Try
                he = Dns.GetHostEntry(xRemoteHost)
            Catch se As SocketException
                RaiseEvent xError(se.ErrorCode, se.Message & " (" & xRemoteHost & ")", "SendData_GetHostEntry")
                Call xClose()
                Exit Sub
            Catch ex As Exception
                RaiseEvent xError(WSABASEERR, ex.Message & " (" & xRemoteHost & ")", "SendData_GetHostEntry")
                Call xClose()
                Exit Sub
            End Try

            ipaddrstr = ""
            With he
                For i = 0 To UBound(.AddressList)
                    If .AddressList(i).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        ipaddrstr = .AddressList(i).ToString()
                        Exit For
                    End If
                Next
            End With

            If ipaddrstr = "" Then
                RaiseEvent xError(WSAEADDRNOTAVAIL, "Resolve IPv4-Address failed (" & xRemoteHost & ")", "SendData_GetHostEntry")
                Call xClose()
                Exit Sub
            End If
        Else
            ipaddrstr = xRemoteHost
        End If

        If xProtocolType = Sockets.ProtocolType.Udp AndAlso Right(ipaddrstr, 4) = ".255" Then
            BroadCast = True
        End If
        Try
            ipaddr = IPAddress.Parse(ipaddrstr)
            wep = New IPEndPoint(ipaddr, xRemotePort)
            If BroadCast = False Then
                wsock.Connect(wep)
                RaiseEvent Connect()
            End If
        Catch se As SocketException
            ' WSAEWOULDBLOCK does not end the attempt, so control goes on to the polling loop
            ' below.
            If se.ErrorCode <> WSAEWOULDBLOCK Then
                RaiseEvent xError(se.ErrorCode, se.Message, "SendData_Connect")
                Call xClose()
                Exit Sub
            End If
        Catch ex As Exception
            RaiseEvent xError(WSABASEERR, ex.Message, "SendData_Connect")
            Call xClose()
            Exit Sub
        End Try

        If xProtocolType = ProtocolType.Tcp Then
            ' Each round waits up to 90000 microseconds (90 ms) for the socket to become writable
            ' and leaves the loop once it is. Otherwise it checks for an error condition, which is
            ' reported as WSAECONNREFUSED whatever its cause. Ten rounds cap the wait at about 0.9
            ' s plus the error checks; if the socket never becomes writable, the loop just ends
            ' and the send below is still attempted.
            For i = 1 To 10
                Try
                    If wsock.Poll(90000, SelectMode.SelectWrite) Then
                        Exit For
                    End If
                Catch se As SocketException
                    RaiseEvent xError(se.ErrorCode, se.Message, "SendData_Poll_SelectWrite")
                    Call xClose()
                    Exit Sub
                Catch ex As Exception
                    RaiseEvent xError(WSABASEERR, ex.Message, "SendData_Poll_SelectWrite")
                    Call xClose()
                    Exit Sub
                End Try

                Try
                    If wsock.Poll(WSABASEERR, SelectMode.SelectError) Then
                        RaiseEvent xError(WSAECONNREFUSED, "<connect() refused>", "SendData_Poll_SelectError")
                        Call xClose()
                        Exit Sub
                    End If
                Catch se As SocketException
                    RaiseEvent xError(se.ErrorCode, se.Message, "SendData_Poll_SelectError")
                    Call xClose()
                    Exit Sub
                Catch ex As Exception
                    RaiseEvent xError(WSABASEERR, ex.Message, "SendData_Poll_SelectError")
                    Call xClose()
                    Exit Sub
                End Try
            Next
        End If

        ' Set for UDP as well, including broadcast, even though no connection exists then.
        xSocketState = SocketStateEnum.ssConnected

        Try
            If wsock.ProtocolType = ProtocolType.Udp Then
                ' The Broadcast option is set on every new UDP socket, not only for ".255"
                ' targets.
                wsock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, 1)
                wsock.SendTo(buf, SocketFlags.None, wep)
            Else
                wsock.Send(buf, SocketFlags.None)
            End If
        Catch se As SocketException
            RaiseEvent xError(se.ErrorCode, se.Message, "SendData")
            Exit Sub
        Catch ex As Exception
            RaiseEvent xError(WSABASEERR, ex.Message, "SendData")
            Exit Sub
        End Try

        ' Storing the endpoint and restarting the receive loop lets the next SendData take the
        ' fast path at the top, and cbRecv is reset before the thread starts.
        xRemoteHostIP = ipaddrstr
        xRemoteEP = wep
        cbRecv = 0
        recvThread = New Thread(AddressOf ReceiveThread)
        recvThread.IsBackground = True
        recvThread.Start()
    End Sub

    ''' <summary>
    ''' Converts the first cbRecv bytes with AnsiEncoding, then fixes any character whose Asc value
    ''' differs from its byte by putting Chr of that byte in its place. Afterwards it zeroes the
    ''' buffer and cbRecv, so with cbRecv = 5 it returns five characters and a second call returns
    ''' "". It must run inside the DataArrival handler, before the next receive overwrites the
    ''' buffer.
    ''' </summary>
    Public Sub GetData(ByRef xdata As String)
        Dim i, imax As Integer
        Dim c As Byte

        If cbRecv = 0 Then
            xdata = ""
            Exit Sub
        End If

        xdata = AnsiEncoding.GetString(recvBuffer, 0, cbRecv)
        imax = cbRecv
        For i = 1 To imax
            c = recvBuffer(i - 1)
            If Asc(Mid(xdata, i, 1)) <> c Then
                Mid(xdata, i, 1) = Chr(c)
            End If
        Next
        Array.Clear(recvBuffer, 0, recvBuffer.Length)
        cbRecv = 0
    End Sub

    ''' <summary>
    ''' Public close: it runs xxClose and turns any error that escapes it into xError, or ignores
    ''' the error while Finalizing.
    ''' </summary>
    Public Sub xClose()
        On Error GoTo Close_Failed

        Call xxClose()

Close_Exit:
        Exit Sub
Close_Failed:
        If Finalizing = True Then Resume Close_Exit

        RaiseEvent xError(Err().Number, Err().Description, Err().Source)
        Resume Close_Exit
    End Sub

    ''' <summary>
    ''' Aborts the worker threads first, and an aborted loop exits without closing anything, so this
    ''' method closes listSock and then wsock itself and raises Close only if wsock existed.
    ''' Clearing the remote fields makes the next SendData rebuild its target from RemoteHost and
    ''' RemotePort.
    ''' </summary>
    Protected Sub xxClose()
        If Not listThread Is Nothing Then
            If listThread.IsAlive Then listThread.Abort()
            listThread = Nothing
        End If
        If Not recvThread Is Nothing Then
            If recvThread.IsAlive Then recvThread.Abort()
            recvThread = Nothing
        End If
        Try
            If Not listSock Is Nothing Then
                If listSock.Connected Then
                    listSock.Shutdown(SocketShutdown.Both)
                End If
                listSock.Close()
                listSock = Nothing
            End If
        Catch se As SocketException
            If Finalizing = False Then RaiseEvent xError(se.ErrorCode, se.Message, "Close listSock")
        Catch ex As Exception
            If Finalizing = False Then RaiseEvent xError(WSABASEERR, ex.Message, "Close listSock")
        End Try

        Try
            If wsock Is Nothing Then
                ' No socket held, so a second close sets ssUndefined rather than ssClosed.
                xSocketState = SocketStateEnum.ssUndefined
            Else
                If wsock.Connected Then
                    wsock.Shutdown(SocketShutdown.Both)
                End If
                wsock.Close()
                xSocketState = SocketStateEnum.ssClosed
                RaiseEvent Close()
                wsock = Nothing
            End If
        Catch se As SocketException
            If Finalizing = False Then
                xSocketState = SocketStateEnum.ssUndefined
                RaiseEvent xError(se.ErrorCode, se.Message, "Close wsock")
            End If
        Catch ex As Exception
            If Finalizing = False Then
                xSocketState = SocketStateEnum.ssUndefined
                RaiseEvent xError(WSABASEERR, ex.Message, "Close wsock")
            End If
        End Try

        xRemoteHostIP = ""
        xRemotePort = 0
        xRemoteEP = Nothing
    End Sub

End Class
