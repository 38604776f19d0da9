' Keeps a table of TCP client sockets in slots 1 to MAX_SOCKETS, plus an overflow slot 0,
' alongside a parallel IP/port table, and retargets the two UDP sockets. SetTcpSocket fills the
' next slot and raises the shared count xSocketCnt. FindTcpSocket looks a target up by IP and
' port, and FindClosedTcpSocket reuses a slot whose port is shut; each remembers its last hit so
' the next search starts after it. CloseSockets releases every slot and resets the count and the
' Last* fields. SendRtfFile pushes an RTF file to a server over a .NET socket with a length header
' and an ACK handshake, and STRICT_OFF reads structure records from files through a boxed copy.
Imports System.Net.Sockets

Module SOCKET1
#Region "TCP-Sockets"
    '***************TCP-Sockets:
    Public xsock4_TCP(MAX_SOCKETS) As sylevio.xsock

    Public Structure xSocketType
        Public xIP As String '                IP einer offenen Socket-Verbindung
        Public xPort As Integer '             Port einer offenen Socket-Verbindung
    End Structure
    ''' <summary>
    ''' Entry i mirrors the target last given to xsock4_TCP(i); FindTcpSocket compares against this
    ''' table rather than asking the socket objects.
    ''' </summary>
    Private xSocket(MAX_SOCKETS) As xSocketType

    Public LastIP As String
    Public LastPort As String
    ''' <summary>
    ''' Slot closed by CloseLastSocket; -1, as set by CloseSockets, means there is none.
    ''' </summary>
    Public LastXSIndex As Integer

    ''' <summary>
    ''' Slots 1 to xSocketCnt have been created by SetTcpSocket; slot 0 is never counted.
    ''' </summary>
    Private xSocketCnt As Integer '         Anzahl offener Socket-Verbindungen
    Public Const TCP_CLOSECOUNT As Integer = 10 '   Anzahl der Zyklen, 
    Public TCP_CloseCounter As Integer '            bis CloseSockets nach Senden
    Public DoCloseSockets As Boolean '              und/oder Timeout aufgerufen wird
    ''' <summary>
    ''' Arrays declared with this bound have 32 elements, 0 to 31, and index 0 is the overflow slot
    ''' SetTcpSocket falls back on.
    ''' </summary>
    Public Const MAX_SOCKETS As Integer = 31 '           0-MAX_SOCKETS fuer TCP Socket

    'Zuletzt benutzten Socket schliessen:
    Public Sub CloseLastSocket()
        On Error GoTo L1
        Dim msg As String
        Dim idx As Integer = LastXSIndex
        ' A negative index or an already closed port makes this a no-op; any error is logged only
        ' when DebugOn, and the sub still returns normally.
        If idx < 0 OrElse Not xsock4_TCP(idx).PortOpen Then Exit Sub
        xsock4_TCP(idx).PortOpen = False
L0:
        Exit Sub
L1:
        If DebugOn Then
            msg = using2I("Fehler: # in CloseLastSocket(#)", Err.Number, idx)
            onlineF.AddToText(msg, 5, True, False)
            msg = vbTab & Err.Description
            onlineF.AddToText(msg, 5, True, False)
        End If
        Resume L0
    End Sub

    'Alle Sockets schliessen:
    Public Sub CloseSockets()
        On Error GoTo L1
        ' The flag is cleared first, so it stays cleared even if a later step raises; after an
        ' error the handler resumes at L0 and skips the rest, including the reset of the count and
        ' table.
        DoCloseSockets = False
        If domcom IsNot Nothing Then domcom.SockObject = Nothing
        Dim msg As String
        If xSocketCnt <> 0 Then
            ' Counts down from the highest slot, closing and releasing each created socket, so
            ' SetTcpSocket has to create them again; slot 0 below is closed but kept.
            For i As Integer = xSocketCnt To 1 Step -1
                If xsock4_TCP(i).PortOpen Then xsock4_TCP(i).PortOpen = False
                xsock4_TCP(i) = Nothing
            Next
        End If
        If xsock4_TCP(0).PortOpen Then xsock4_TCP(0).PortOpen = False
        If xsock4_UDP.PortOpen Then xsock4_UDP.PortOpen = False
        If xsock5 IsNot Nothing AndAlso xsock5.PortOpen Then xsock5.PortOpen = False
        LastIP = ""
        LastPort = ""
        LastXSIndex = -1
        ' Emptying every IP and port keeps FindTcpSocket from matching a stale entry.
        Array.Clear(xSocket, 0, xSocket.Length)
        xSocketCnt = 0
L0:
        Exit Sub
L1:
        If DebugOn Then
            Dim errNr As Integer = Err.Number
            Dim errDesc As String = Err.Description
            msg = using1I("Fehler: # in CloseSockets()", errNr)
            onlineF.AddToText(msg, 5, True, False)
            msg = vbTab & errDesc
            onlineF.AddToText(msg, 5, True, False)
        End If
        Resume L0
    End Sub

    'Pruefen, ob Socket xIP:xPort auf ist:
    'Returnwert. 0=Socket ist nicht auf. 1-n=Socket-Index
    Private ds As Integer '                 Gefundener freier Index

    ''' <summary>
    ''' Round-robin search over slots 1 to xSocketCnt that starts just after the previous hit ds and
    ''' ends with ds itself; with xSocketCnt = 3 and ds = 2 it checks 3, 1, then 2. It matches only
    ''' the stored IP and port, not whether the port is open. With no slots or no match the function
    ''' returns 0, and the empty case also resets ds to 1.
    ''' </summary>
    Public Function FindTcpSocket(ByVal xIP As String, ByVal xPort As Integer) As Integer
        If xSocketCnt = 0 Then
            ds = 1
        Else
            If ds = 0 Then ds = 1
            Dim i As Integer = ds
            Do
                incrI(i, 1)
                If i > xSocketCnt Then i = 1
                If xSocket(i).xIP = xIP AndAlso xSocket(i).xPort = xPort Then
                    'Suche erfolgreich:
                    ds = i '                Zweite Suche in 5line kann hier beginnen
                    Return i
                End If
            Loop Until i = ds '             Zweite Suche in 5line kann hier beginnen
        End If

    End Function

    'Pruefen, ob schon ein Socket mit gleicher IP/Port zugewiesen wurde, 
    'dieser aber nicht mehr offen ist
    'Returnwert. 0=Nicht gefunden. 1-n=Socket-Index
    Private du As Integer '                 Gefundener freier Index

    ''' <summary>
    ''' Walks the slots in the same round-robin order as FindTcpSocket. It takes the first slot
    ''' whose port is closed, whatever its old target, points both the socket and the table entry at
    ''' xIP:xPort, and returns it. Every slot up to xSocketCnt must hold a socket object. It returns
    ''' 0 when every port is open.
    ''' </summary>
    Public Function FindClosedTcpSocket(ByVal xIP As String, ByVal xPort As Integer) As Integer
        If xSocketCnt = 0 Then
            du = 1
        Else
            If du = 0 Then du = 1
            Dim i As Integer = du
            Do
                incrI(i, 1)
                If i > xSocketCnt Then i = 1
                If Not xsock4_TCP(i).PortOpen Then
                    xsock4_TCP(i).Settings = xIP
                    xsock4_TCP(i).CommPort = xPort
                    xSocket(i).xIP = xIP
                    xSocket(i).xPort = xPort
                    'Suche erfolgreich:
                    du = i '                Zweite Suche in 5line kann hier beginnen
                    Return i
                End If
            Loop Until i = du '             Zweite Suche in 5line kann hier beginnen
        End If
    End Function

    'Neuen Socket anmelden, update von xsock4_TCP(
    'Returnwert. 0=Kein Platz eingeraeunt. 1-n=Socket-Index
    Function SetTcpSocket(ByVal xIP As String, ByVal xPort As Integer) As Integer
        ' The next slot is xSocketCnt + 1; once that passes MAX_SOCKETS (xSocketCnt = 31 gives
        ' 32), slot 0 is used and the count stays at 31. Slot 0 is closed only if its target
        ' differs, so a repeated request for the same IP and port keeps its connection. Slot 0 is
        ' never created here and must already exist.
        Dim i As Integer = xSocketCnt
        incrI(i, 1)
        If i > MAX_SOCKETS Then
            If xsock4_TCP(0).Settings <> xIP Or xsock4_TCP(0).CommPort <> xPort Then
                If xsock4_TCP(0).PortOpen Then xsock4_TCP(0).PortOpen = False
            End If
            i = 0
        Else
            xSocketCnt = i
            ' New slots are TCP clients with 5 as both connect and receive timeout; both branches
            ' then write the target below.
            xsock4_TCP(i) = New sylevio.xsock
            xsock4_TCP(i).xProtocol = sylevio.xsock.ProtocolEnum.TCPClient
            xsock4_TCP(i).ConnectTimeout = 5
            xsock4_TCP(i).ReceiveTimeout = 5
        End If
        xsock4_TCP(i).Settings = xIP
        xsock4_TCP(i).CommPort = xPort
        xSocket(i).xIP = xIP
        xSocket(i).xPort = xPort

        Return i
    End Function

#End Region

#Region "UDP4-Sockets"
    Public xsock4_UDP As sylevio.xsock '       UDP xsock4 Socket fuer Variable 0

    'UDP 4-Socket updaten, Request 400
    Sub SetUdp4_Socket(ByVal xIP As String, ByVal xPort As Integer)
        On Error GoTo L1
        ' The port is closed before the target changes and is left closed, so reopening is up to
        ' the caller; errors are only logged when DebugOn.
        If xsock4_UDP.PortOpen Then xsock4_UDP.PortOpen = False
        xsock4_UDP.Settings = xIP
        xsock4_UDP.CommPort = xPort
L0:
        Exit Sub
L1:
        If DebugOn Then
            Dim errNr As Integer = Err.Number
            Dim errDesc As String = Err.Description
            Dim msg As String = "Error: " & errNr & " - SetUdp4_Socket(" & xIP & ":" & xPort & ") - " & errDesc
            onlineF.AddToText(msg, 5, True, False)
        End If
        Resume L0
    End Sub
#End Region
#Region "UDP5-Sockets"
    'UDP 5-Socket updaten, Request 500
    Sub SetUdp5_Socket(ByVal xIP As String, ByVal xPort As Integer)
        On Error GoTo L1
        ' Same pattern as SetUdp4_Socket, applied to xsock5.
        If xsock5.PortOpen Then xsock5.PortOpen = False
        xsock5.Settings = xIP
        xsock5.CommPort = xPort
L0:
        Exit Sub
L1:
        If DebugOn Then
            Dim errNr As Integer = Err.Number
            Dim errDesc As String = Err.Description
            Dim msg As String = "Error: " & errNr & " - SetUdp5_Socket(" & xIP & ":" & xPort & ") - " & errDesc
            onlineF.AddToText(msg, 5, True, False)
        End If
        Resume L0
    End Sub
#End Region
    'XS-Kommando Prozeduren:
#Region "XS: PC-Proc: SendRtfFile(AB)" 'Datei els5line.rtf oder els5psrv#.rtf an Server senden.

    ''' <summary>
    ''' Runs SendRtfFileX and turns any error it raises, including a re-raised connect failure, into
    ''' a debug log line, so the caller never sees it.
    ''' </summary>
    Public Sub SendRtfFile(ByVal CmdPara As String)
        On Error GoTo L1
        SendRtfFileX(CmdPara)
L0:
        Exit Sub
L1:
        If DebugOn Then
            Dim errNr As Integer = Err.Number
            Dim errDesc As String = Err.Description
            Dim msg As String = "Error: " & errNr & " - SendRtfFile(" & CmdPara & ") - " & errDesc
            onlineF.AddToText(msg, 5, True, False)
        End If
        Resume L0
    End Sub
    ''' <summary>
    ''' CmdPara is a type letter followed by the server IP, a colon and the port. The colon must sit
    ''' at position 9 or later, which leaves at least seven characters of IP, the shortest dotted
    ''' IPv4 form; otherwise error 5 is raised. The port is whatever valI makes of the text after
    ''' the colon.
    ''' </summary>
    Private Sub SendRtfFileX(ByVal CmdPara As String)
        Dim CmdType As String = Mid(CmdPara, 1, 1) 'A=els5line.rtf, B=els5psrv#.rtf
        Dim rtfFile As String
        Select Case CmdType
            Case "A" : rtfFile = AppDir & "els5line.rtf"
            Case "B" : rtfFile = AppDir & using1I("els5psrv#.rtf", xLineNr)
            Case Else : Err.Raise(5)
        End Select
        Dim C As Integer = InStr(2, CmdPara, ":")
        If C < 9 Then Err.Raise(5)
        Dim SrvIP As String = Mid(CmdPara, 2, C - 2)
        Dim SrvPort As Integer = valI(Mid(CmdPara, C + 1))
        If CmdType = "A" Then
            ' Type A first writes the current contents of onlineF.txt1 to the file that is then
            ' sent.
            onlineF.txt1.SaveFile(rtfFile, RichTextBoxStreamType.RichText)
        Else
            'Transfervariable Auswaehlen:
            Dim Lx As String = using1I("SAVE_PSRV5_RTF_#", xLineNr)
            ' Type B uses a global atom named after the line number as a request flag: it is added
            ' here, and sending goes on only once something else has removed it. If it is still
            ' there when the 8000 wait of xTimer3 runs out, this reference is deleted and the sub
            ' exits without sending.
            Dim lAtom As Short = GlobalAddAtom(Lx)
            'Warten bis Transfervariable frei ist:
            xTimer3(8000, 1)
            Do Until xTimer3(0, 2)
                lAtom = GlobalFindAtom(Lx)
                If lAtom = 0 Then Exit Do
            Loop
            If lAtom <> 0 Then lAtom = GlobalDeleteAtom(lAtom) : Exit Sub
        End If
        'RTF-Datei Extrahieren und deren laenge holen:
        Dim rtfLen As Long = My.Computer.FileSystem.GetFileInfo(rtfFile).Length
        'Datei per TcpIP senden:
        Dim Sock As System.Net.Sockets.Socket = Nothing
        Dim ipadr As System.Net.IPAddress = System.Net.IPAddress.Parse(SrvIP)
        Sock = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            Sock.Connect(ipadr, SrvPort)
        Catch ex As SocketException
            Sock.Close()
            Sock = Nothing
            ' A failed connect is re-raised as a VB error carrying the socket error code, so
            ' SendRtfFile's handler logs it.
            Err.Raise(ex.ErrorCode, , ex.Message)
        End Try
        Dim Buf(3) As Byte, FileBuf As Integer
        ' The header is four big-endian bytes taken from an 8-digit hex string: a 1000-byte file
        ' gives "000003E8", sent as 00 00 03 E8. Right keeps only the last eight digits, that is,
        ' the low 32 bits.
        Dim rtfLenString As String = Right("00000000" + Hex(rtfLen), 8)
        Buf(0) = valHexStrB(Mid(rtfLenString, 1, 2))
        Buf(1) = valHexStrB(Mid(rtfLenString, 3, 2))
        Buf(2) = valHexStrB(Mid(rtfLenString, 5, 2))
        Buf(3) = valHexStrB(Mid(rtfLenString, 7, 2))
        Try
        Sock.Send(Buf, 4, SocketFlags.None)
        'Warten auf "ACK!"-Antwort des Servers:
        xTimer3(4000, 1)
        ' Polls until the 4000 xTimer3 wait runs out, with DoEvents keeping the UI responsive; the
        ' loop ends as soon as bytes arrive, and any count other than exactly 4 stops it without
        ' reading them.
        Do Until xTimer3(0, 2)
            DoEvents(True)
            FileBuf = Sock.Available
            If FileBuf > 0 Then
                If FileBuf <> 4 Then Exit Do
                FileBuf = Sock.Receive(Buf, 4, SocketFlags.None)
                Exit Do
            End If
        Loop
        ' The file goes out only after the exact reply ACK!; a timeout or any other reply just
        ' closes the socket without an error.
        If FileBuf = 4 AndAlso Buf(0) = Asc("A") AndAlso Buf(1) = Asc("C") AndAlso Buf(2) = Asc("K") AndAlso Buf(3) = Asc("!") Then
            'ACK erhalten:
            Sock.SendFile(rtfFile)
        End If
        Finally
            ' Runs on every exit from the header send and handshake, exceptions included.
            Sock.Close()
            Sock = Nothing
        End Try
    End Sub

#End Region

End Module

'Funktionen fuer verschiedene Strukturvariable 
'Module lesen und schreiben. Wird als Workaraound 
'fuer Strukturvariable benoetigt, die mit einem String 
'und Long am Anfang beginnen. FileGet schreibt sonst 
'falsche Absolut-Daten.
Module STRICT_OFF

#Region "FileGet XS-TcpEvent1Ptr/2Ptr/TcpEventTyp"
    'TcpEvent1Ptr fuer Buffer: XSCOMM.TcpEvent2.TcpBufferPtr  / XSCOMM.TcpEvent1.TcpBufferPtr
    'TcpEvent2Ptr fuer Buffer: XSCOMM.TcpEvent2.TcpBufferPtr1 / XSCOMM.TcpEvent1.TcpBufferPtr1
    'TcpEventType "Static-Copy" von XSCOMM.TcpEvent2 oder von XSCOMM.TcpEvent1

    Sub FileGet_TE1Ptr(ByVal XF As Integer, ByRef TcpEvent1Ptr As PSRVTCP.TcpEvent1PtrType, ByVal recNr As Long)
        ' The structure is boxed into a ValueType, FileGet fills that boxed copy from record recNr
        ' of file XF, and the result is unboxed back into the ByRef argument; the other three subs
        ' repeat this for their own record types.
        Dim temporary As ValueType = TcpEvent1Ptr
        FileGet(XF, temporary, recNr)
        TcpEvent1Ptr = CType(temporary, PSRVTCP.TcpEvent1PtrType)
    End Sub

    Sub FileGet_TE2Ptr(ByVal XF As Integer, ByRef TcpEvent2Ptr As PSRVTCP.TcpEvent2PtrType, ByVal recNr As Long)
        Dim temporary As ValueType = TcpEvent2Ptr
        FileGet(XF, temporary, recNr)
        TcpEvent2Ptr = CType(temporary, PSRVTCP.TcpEvent2PtrType)
    End Sub

    Sub FileGet_TE(ByVal XF As Integer, ByRef TcpEvent As PSRVTCP.TcpEventType, ByVal recNr As Long)
        Dim temporary As ValueType = TcpEvent
        FileGet(XF, temporary, recNr)
        TcpEvent = CType(temporary, PSRVTCP.TcpEventType)
    End Sub

#End Region

#Region "FileGet XS-Realtime-KomGehRecType"
    Sub FileGet_KG(ByVal XF As Integer, ByRef komgehRec As CONFIG.KomGehRecType, ByVal recNr As Long)
        Dim temporary As ValueType = komgehRec
        FileGet(XF, temporary, recNr)
        komgehRec = CType(temporary, CONFIG.KomGehRecType)
    End Sub
#End Region

End Module
