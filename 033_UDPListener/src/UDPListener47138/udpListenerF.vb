' Runs a background UDP listener on a chosen local IPv4 address and port. It classifies each
' datagram by its length and by fixed positions in its hex text, then reports the result in a log
' box and a per-device list view. Form load parses the command line, picks the local address,
' builds the list columns and starts the receive thread. That thread calls AddToRtb and AddToLv,
' which move onto the UI thread through Invoke, and for recognised alive packets it writes device
' data into an INI file through PsrvTcpMain. The UnloadInProgress flag is shared by all parts:
' closing sets it and closes the socket so the blocking Receive fails, and the logging helpers and
' the thread then stop.
Imports System.Net.Sockets
Imports System.Net

Namespace UDPListener47138
Public Class udpListenerF

    ''' <summary>
    ''' Status tokens passed to AddToLv and stored in the Status column's Tag; a "CLS" status is
    ''' handled separately and clears the list.
    ''' </summary>
    Const ALIVE_PACKET As String = "ALIVE_PACKET"
    Const EVENT_PACKET As String = "EVENT_PACKET"
    Const OTHER_PACKET As String = "OTHER_PACKET"

    ''' <summary>
    ''' Created and bound by the listener thread; Unload closes it to break out of the blocking
    ''' Receive.
    ''' </summary>
    Private listSocket As UdpClient
    Private listThread As System.Threading.Thread

    ''' <summary>
    ''' Scratch row reference for AddToLv; only touched on the UI thread, after the Invoke check.
    ''' </summary>
    Private itemX As ListViewItem

    ''' <summary>
    ''' Signatures matching AddToLv and AddToRtb so each can re-invoke itself on the UI thread.
    ''' </summary>
    Delegate Sub AddToLvCallback(ByVal Hostname As String, ByVal ipaddr As String, ByVal xport As String, ByVal status As String, ByVal DeviceTypSNr As String)
    Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As System.Drawing.Color)

    Private LocalHostName As String = ""
    Private LocalIP As String = ""

    ''' <summary>
    ''' Local port to bind; stays 0 unless a command-line number in 1025..65535 is given, and
    ''' Form1_Load then falls back to 47138.
    ''' </summary>
    Private UDP_PortAddr As Integer
    ''' <summary>
    ''' Preferred local address from the command line, replaced by the address GetLocalIP actually
    ''' chose.
    ''' </summary>
    Private UDP_IPAddr As String = ""

    ''' <summary>
    ''' Set once closing starts; it silences AddToLv and AddToRtb and tells the thread that a socket
    ''' error means shutdown rather than a receive problem.
    ''' </summary>
    Private UnloadInProgress As Boolean
    ''' <summary>
    ''' Checked only at the top of each receive cycle and cleared when honoured, so it takes effect
    ''' after the next datagram or socket error.
    ''' </summary>
    Private UDP_StopListenerRequest As Boolean

    ''' <summary>
    ''' Stops the listener by closing its socket, then closes the form. The log line is written
    ''' before the flag is set because AddToRtb drops everything once UnloadInProgress is True.
    ''' Pause then keeps the UI handling messages for about 100 ms while the thread leaves Receive,
    ''' including any Invoke it is waiting on.
    ''' </summary>
    Public Sub Unload()
        If listThread IsNot Nothing Then
            AddToRtb("UDP ListenerThread stopped", Color.DarkViolet)
            Me.UnloadInProgress = True
            If listThread.IsAlive Then
                listSocket.Close()
                Pause(100)
            End If
        End If
        ' Set again here so that a call with no thread still lets FormClosing take the saving
        ' branch instead of cancelling.
        Me.UnloadInProgress = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes two log lines, a header with address, port and device, then the tabbed message, when
    ''' debug mode is on or DisplayAlways is True. The header passes a pattern with two # marks plus
    ''' the address and port to USINGX.using2S.
    ''' </summary>
    Private Sub DisplayIPErrMsg(ByVal IPAddr As String, ByVal IPPort As String, ByVal srcTypSNr As String, ByVal ErrMsg As String, ByVal DisplayAlways As Boolean)
        If PsrvTcpMain.DO_DEBUGMODE Or DisplayAlways Then
            Dim xt As String
            xt = "<<UDP>> " & USINGX.using2S("IP-Address: # - Port: #", IPAddr, IPPort)
            xt = xt & " - Device type/serialno: " & srcTypSNr
            AddToRtb(xt, Color.DarkViolet)
            xt = vbTab & ErrMsg
            AddToRtb(xt, Color.DarkViolet)
        End If
    End Sub

    ''' <summary>
    ''' Returns the address text unchanged; no name lookup is made, so the Hostname column shows the
    ''' IP.
    ''' </summary>
    Private Function GetHostName(ByVal ipAddr As String) As String
        GetHostName = ipAddr
    End Function

    ''' <summary>
    ''' Walks the local host's addresses (Dns.GetHostEntry with an empty name resolves the local
    ''' host), logging each IPv4 one seen. Returns SearchedIPAddr when it is among them, otherwise
    ''' the first IPv4 address, or an empty string when there is none, which later makes
    ''' IPAddress.Parse fail in the listener thread.
    ''' </summary>
    Private Function GetLocalIP(ByVal SearchedIPAddr As String) As String
        Dim Dummy As String = ""
        Dim xAddr As IPAddress
        Dim xStr As String
        Dim IPHstEntry As IPHostEntry = Dns.GetHostEntry("")
        For i = 0 To UBound(IPHstEntry.AddressList)
            xAddr = IPHstEntry.AddressList(i)
            If xAddr.AddressFamily = AddressFamily.InterNetwork Then 'IPv4
                xStr = xAddr.ToString
                AddToRtb("Local available IP-Address: " & xStr, Color.Black)
                If xStr = SearchedIPAddr Then
                    Dummy = xStr
                    Exit For
                End If
                ' Remembers the first IPv4 address as fallback; later non-matching ones do not
                ' replace it.
                If Dummy = "" Then Dummy = xStr
            End If
        Next
        Return Dummy
    End Function

    ''' <summary>
    ''' Waits roughly msec milliseconds in 10 ms sleeps while pumping window messages; integer
    ''' division means values under 10 give no wait, and 105 gives 100 ms.
    ''' </summary>
    Private Sub Pause(ByVal msec As Integer)
        Dim i As Integer
        For i = 1 To msec \ 10
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Masks the tick count to its low 30 bits, so the result is never negative and wraps about
    ''' every 12.4 days.
    ''' </summary>
    Private Function Get_TickCount() As Integer
        Return My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    ''' <summary>
    ''' Millisecond part for log stamps: Timer is seconds since midnight, so 45296.123 becomes
    ''' 45296123 and its last three digits "123". Just after midnight the text can be shorter than
    ''' three characters.
    ''' </summary>
    Private Function TimerXXX() As String
        TimerXXX = Microsoft.VisualBasic.Right(CStr(CInt(Timer * 1000)), 3)
    End Function

    ''' <summary>
    ''' Updates or adds the list row for a device, only in debug mode and not while unloading. Rows
    ''' are keyed by IP address plus DeviceTypSNr, so the same device from a new address gets a
    ''' second row. Sub-item indexes are fixed: 1 IP, 2 port, 3 device, 4 status, 5 time, 6/7 alive
    ''' count and gap, 8/9 event count and gap; the Tags of 6 and 8 hold the time of the last alive
    ''' or event packet.
    ''' </summary>
    Private Sub AddToLv(ByVal Hostname As String, ByVal ipaddr As String, ByVal xport As String, ByVal status As String, ByVal DeviceTypSNr As String)
        Dim AliveCnt As Integer
        Dim AliveStart As Date
        Dim AliveDiff As Long
        Dim EventCnt As Integer
        Dim EventStart As Date

        If UnloadInProgress Then Exit Sub
        If Not PsrvTcpMain.DO_DEBUGMODE Then Exit Sub

        If lvIPData.InvokeRequired Then
            Dim d As New AddToLvCallback(AddressOf AddToLv)
            ' Invoke is synchronous, so the listener thread waits until the UI thread has updated
            ' the row.
            Me.Invoke(d, New Object() {Hostname, ipaddr, xport, status, DeviceTypSNr})
        Else
            ' A "CLS" status, sent by the "c" key, empties the list instead of touching a row.
            If status = "CLS" Then
                'CLR IPDATA
                lvIPData.Items.Clear()
                Exit Sub
            End If
            For i = 0 To lvIPData.Items.Count - 1
                itemX = lvIPData.Items.Item(i)
                If itemX.SubItems(1).Text = ipaddr AndAlso itemX.SubItems(3).Text = DeviceTypSNr Then
                    itemX.SubItems(2).Text = xport
                    itemX.SubItems(5).Text = Now.ToString
                    If status = ALIVE_PACKET Then
                        itemX.SubItems(4).Text = "Alive..."
                        itemX.SubItems(4).Tag = ALIVE_PACKET
                        ' Implicit text-to-Integer conversion relies on the cell holding a number;
                        ' new rows start it at "0" or "1".
                        AliveCnt = itemX.SubItems(6).Text()
                        AliveCnt = AliveCnt + 1
                        itemX.SubItems(6).Text = AliveCnt
                        If itemX.SubItems(6).Tag Is Nothing Then
                            AliveDiff = 0
                        Else
                            AliveStart = CType(itemX.SubItems(6).Tag, System.DateTime)
                            ' Gap in seconds since the previous alive, plus one; the first alive
                            ' on a row created by another packet type finds no Tag and yields 0.
                            AliveDiff = DateDiff(DateInterval.Second, AliveStart, Now) + 1
                        End If
                        itemX.SubItems(6).Tag = Now()
                        itemX.SubItems(7).Text = PsrvUtilities.TimeStr60(AliveDiff)
                        '(ALIVE)ERRORMSG WHEN ALIVETICK > ...
                        Dim DevTyp As String = Mid(DeviceTypSNr, 1, 2)
                        Dim GraceTime As Integer
                        Select Case DevTyp
                            Case "48", "28", "50", "53", "58", "5C", "71"
                                GraceTime = 900 + 5
                            Case Else
                                GraceTime = 480 + 5
                        End Select
                        If AliveDiff > GraceTime Then
                            ' Nothing in this form sets the colour back, so a row stays red after
                            ' one late alive.
                            itemX.ForeColor = Color.Red
                            If PsrvTcpMain.DO_DEBUGMODE Then
                                AddToRtb("AliveDiff (" & PsrvUtilities.TimeStr60(AliveDiff) & ") > " & PsrvUtilities.TimeStr60(GraceTime) & ".!", Color.Red)
                            Else
                                AddToRtb(DeviceTypSNr & " / AliveDiff (" & PsrvUtilities.TimeStr60(AliveDiff) & ") > " & PsrvUtilities.TimeStr60(GraceTime) & ".!", Color.Red)
                            End If
                        End If
                    ElseIf status = EVENT_PACKET Then
                        itemX.SubItems(4).Text = "Event..."
                        itemX.SubItems(4).Tag = EVENT_PACKET
                        ' Same counting and gap logic as the alive branch, using columns 8 and 9
                        ' and the Tag of 8; no grace check is applied to events.
                        EventCnt = itemX.SubItems(8).Text()
                        EventCnt = EventCnt + 1
                        itemX.SubItems(8).Text = EventCnt
                        If itemX.SubItems(8).Tag Is Nothing Then
                            AliveDiff = 0
                        Else
                            EventStart = CType(itemX.SubItems(8).Tag, System.DateTime)
                            AliveDiff = DateDiff(DateInterval.Second, EventStart, Now) + 1
                        End If
                        itemX.SubItems(8).Tag = Now()
                        itemX.SubItems(9).Text = PsrvUtilities.TimeStr60(AliveDiff)
                    ElseIf status = OTHER_PACKET Then
                        itemX.SubItems(4).Text = "Other..."
                        itemX.SubItems(4).Tag = OTHER_PACKET
                    End If
                    ' A row matched, so no new row is added.
                    Exit Sub
                End If
            Next
            ' New row: sub-items must be added in column order, since later updates address them
            ' by index.
            itemX = lvIPData.Items.Add(Hostname)
            itemX.SubItems.Add(ipaddr)
            itemX.SubItems.Add(xport)
            itemX.SubItems.Add(DeviceTypSNr)
            itemX.SubItems.Add("")
            itemX.SubItems.Add(Now.ToString)
            If status = ALIVE_PACKET Then
                itemX.SubItems(4).Text = "Alive..."
                itemX.SubItems.Add("1") 'AliveCnt
                itemX.SubItems(4).Tag = ALIVE_PACKET
                ' Only a row created by an alive packet gets an alive start time; otherwise the
                ' Tag stays empty and the next alive reports a gap of 0.
                itemX.SubItems(6).Tag = Now() 'AliveStart
            Else
                itemX.SubItems.Add("0") 'AliveCnt
                itemX.SubItems(6).Tag = Nothing
            End If
            itemX.SubItems.Add("00:00") 'AliveDiff
            If status = EVENT_PACKET Then
                itemX.SubItems(4).Text = "Event..."
                itemX.SubItems.Add("1") 'EventCnt
                itemX.SubItems(4).Tag = EVENT_PACKET
                itemX.SubItems(8).Tag = Now() 'EventStart
            Else
                itemX.SubItems.Add("0") 'EventCnt
                itemX.SubItems(8).Tag = Nothing
            End If
            itemX.SubItems.Add("00:00") 'EventDiff
            If status = OTHER_PACKET Then
                itemX.SubItems(4).Text = "Other..."
                itemX.SubItems(4).Tag = OTHER_PACKET
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line to the log box from any thread, in debug mode only and never
    ''' during unload. The stamp is drawn in brown and the text in SelCol, each by moving the caret
    ''' to the end and replacing the empty selection with new text.
    ''' </summary>
    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As System.Drawing.Color)
        Dim RtbLen As Integer
        Dim xTime As String
        Dim xTxt As String
        Dim i As Integer
        Dim sTxt As String

        If UnloadInProgress Then Exit Sub
        If Not PsrvTcpMain.DO_DEBUGMODE Then Exit Sub

        If rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            Me.Invoke(d, New Object() {txt, SelCol})
        Else
            RtbLen = Len(rtb1.Text)
            ' When the text exceeds MAX_TEXTLEN, everything up to the first line feed at or after
            ' position CLR_TEXTLEN is deleted, so the box keeps whole lines; with no such line
            ' feed it is emptied. The box is hidden and made writable during the cut, then
            ' restored.
            If RtbLen > MAX_TEXTLEN Then
                rtb1.Visible = False
                rtb1.ReadOnly = False
                sTxt = rtb1.Text
                i = InStr(CLR_TEXTLEN, sTxt, Chr(10), vbTextCompare)
                If i > 0 Then
                    rtb1.SelectionStart = 0
                    rtb1.SelectionLength = i
                    rtb1.SelectedText = ""
                Else
                    rtb1.Text = ""
                End If
                RtbLen = Len(rtb1.Text)
                rtb1.SelectionStart = RtbLen
                rtb1.ReadOnly = True
                rtb1.Visible = True
            End If
            xTime = Now.ToString & "::" & TimerXXX() & ": "
            xTxt = txt & vbCrLf
            ' RtbLen holds the current length here whether or not trimming ran, so the stamp goes
            ' at the end.
            rtb1.SelectionStart = RtbLen
            rtb1.SelectionColor = Color.Brown
            rtb1.SelectedText = xTime
            RtbLen = Len(rtb1.Text)
            rtb1.SelectionStart = RtbLen
            rtb1.SelectionColor = SelCol
            rtb1.SelectedText = xTxt
            ' Lets the box repaint at once, also when called during a long task on the UI thread.
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Background receive loop: binds the UDP socket to LocalIP and UDP_PortAddr, then receives one
    ''' datagram per cycle and classifies it. A bind or parse failure logs the error and ends the
    ''' thread, leaving the form open with no listener.
    ''' </summary>
    Private Sub Listener_Thread()
        AddToRtb("UDP ListenerThread started...", Color.Blue)
        Dim localAddress As System.Net.IPAddress
        Dim localEndpoint As System.Net.IPEndPoint
        Try
            listSocket = New UdpClient()
            localAddress = System.Net.IPAddress.Parse(LocalIP)
            localEndpoint = New System.Net.IPEndPoint(localAddress, UDP_PortAddr)
            listSocket.Client.Bind(localEndpoint)
        Catch ex As Net.Sockets.SocketException
            AddToRtb("UDP Listener_Thread - Error: " & ex.ErrorCode & " - " & ex.Message, Color.DarkViolet)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red)
            If listSocket IsNot Nothing Then listSocket.Close()
            Exit Sub
        Catch ex As Exception
            AddToRtb("UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message, Color.DarkViolet)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red)
            If listSocket IsNot Nothing Then listSocket.Close()
            Exit Sub
        End Try
        ' Reused for each Receive, which fills in the sender's address and port.
        Dim listenEndpoint As New System.Net.IPEndPoint(Net.IPAddress.Any, 0)
        Dim received As Byte()
        Dim rcvIpAddr As String
        Dim rcvPort As String
        Dim rcvHostName As String
        Dim rcvLength As Integer
        Dim lstHexData As String
        Dim srcTypSNr As String
        Dim rcvDestType As String
        Dim dataDisplay As String

        '--------------------------------------------------------------------------------------
        Dim ALIVE_AUG2009 As Boolean = False
        Dim AliveDLCntr As Long
        Dim AliveULCntr As Long
        Dim EnCrypted As String

        '--------------------------------------------------------------------------------------

        While True
            If UDP_StopListenerRequest Then
                UDP_StopListenerRequest = False
                Exit Sub
            End If
            If UnloadInProgress Then Exit While
            received = Nothing

            listenEndpoint.Address = Net.IPAddress.Any
            listenEndpoint.Port = 0
            ' Retries until a datagram arrives. A socket error during unload ends the thread
            ' quietly; any other error is logged and retried after 600 ms.
            Do
                Try
                    received = listSocket.Receive(listenEndpoint)
                    Exit Do
                Catch ex As Net.Sockets.SocketException
                    If UnloadInProgress Then
                        Exit Sub
                    Else
                        AddToRtb("UDP Listener_Thread - Error: " & ex.ErrorCode & " - " & ex.Message, Color.DarkViolet)
                        System.Threading.Thread.Sleep(600)
                    End If
                Catch ex As Exception
                    If UnloadInProgress Then
                        Exit Sub
                    Else
                        AddToRtb("UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message, Color.DarkViolet)
                        System.Threading.Thread.Sleep(600)
                    End If
                End Try
            Loop

            AddToRtb(PsrvUtilities.StringS("-", 120), Color.DarkGreen)
            rcvIpAddr = listenEndpoint.Address.ToString
            rcvPort = listenEndpoint.Port
            rcvLength = received.Length
            lstHexData = PsrvUtilities.ByteArrayToHexAscii(received, False)
            AddToRtb("Received data from " & rcvIpAddr & " / Port: " & rcvPort & " / Length: " & rcvLength, Color.Blue)
            rcvHostName = GetHostName(rcvIpAddr)
            ' Classification works on the hex text with 1-based Mid positions: 1-10 are shown as
            ' the destination, 11-20 as the source type/serial, and 21-22 are parsed as hex and
            ' tested for bit &H40.
            rcvDestType = Mid(lstHexData, 1, 10)
            srcTypSNr = Mid(lstHexData, 11, 10)
            ' Datagrams with that bit, and 81-length ones with "62" at positions 27-28, are not
            ' classified further but listed as other packets.
            ALIVE_AUG2009 = (PsrvUtilities.valHexStrI(Mid(lstHexData, 21, 2)) And &H40) = &H40
            If rcvLength = 81 Then
                If Mid(lstHexData, 27, 2) = "62" Then
                    ALIVE_AUG2009 = True
                End If
            End If
            If Not ALIVE_AUG2009 Then
                'ALIVE_PACKET-----------------------
                Select Case rcvLength
                    Case 47 'PLAIN EVENTPACKET
                        If Mid(lstHexData, 27, 2) = "60" Then
                            dataDisplay = "Plain EVENT received from: " & srcTypSNr & " /  to Dest: " & rcvDestType
                            AddToRtb(dataDisplay, Color.Black)
                            AddToLv(rcvHostName, rcvIpAddr, rcvPort, EVENT_PACKET, srcTypSNr)
                        Else
                            GoTo UnknownData
                        End If
                    Case 83 'ENCRYPTED EVENTPACKET
                        dataDisplay = "Encrypted EVENT received from: " & srcTypSNr & " /  to Dest: " & rcvDestType
                        AddToRtb(dataDisplay, Color.Black)
                        AddToLv(rcvHostName, rcvIpAddr, rcvPort, EVENT_PACKET, srcTypSNr)
                    Case 191 'PLAIN ALIVEPACKET
                        If Mid(lstHexData, 27, 2) = "61" Then
                            dataDisplay = "Plain ALIVE received from: " & srcTypSNr & " /  to Dest: " & rcvDestType
                            AddToRtb(dataDisplay, Color.Black)
                            AddToLv(rcvHostName, rcvIpAddr, rcvPort, ALIVE_PACKET, srcTypSNr)
                            EnCrypted = Mid(lstHexData, 65, 64) 'ENCRYPTED (HEX-Verschlüsselt mit Passwort)
                            ' Each accepted alive writes the INI section named after the source
                            ' field: time, sender address, the local listen port, destination, an
                            ' Encrypted flag of 0 or 1, and the full hex text.
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "DateTime", PsrvUtilities.DateTimeToDB)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "IPAddress", rcvIpAddr)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "IPPort", UDP_PortAddr)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "DestAddress", rcvDestType)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "Encrypted", "0")
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "AliveData", lstHexData)
                            Select Case Mid(srcTypSNr, 1, 2)
                                ' For these device type prefixes a reverse entry is also written:
                                ' a section named after the sender address holding the source
                                ' field.
                                Case "26", "62"    '------------------------------TERMINAL---------------
                                    PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, rcvIpAddr, "SourceAddress", srcTypSNr)
                            End Select
                        Else
                            GoTo UnknownData
                        End If
                    Case 227 'ENCRYPTED ALIVEPACKET
                        EnCrypted = Mid(lstHexData, 195, 8)
                        If EnCrypted = "01010100" OrElse EnCrypted = "01010101" OrElse EnCrypted = "01010102" Then
                            ' The two 8-character fields at 179 and 187 are converted by
                            ' valHexStrLoHiL and only shown in the log line.
                            AliveDLCntr = PsrvUtilities.valHexStrLoHiL(Mid(lstHexData, 179, 8))
                            AliveULCntr = PsrvUtilities.valHexStrLoHiL(Mid(lstHexData, 187, 8))
                            dataDisplay = "Encrypted ALIVE received from: " & srcTypSNr & " /  to Dest: " & rcvDestType & " / DL-Counter: " & AliveDLCntr & " / UL-Counter: " & AliveULCntr
                            AddToRtb(dataDisplay, Color.Black)
                            AddToLv(rcvHostName, rcvIpAddr, rcvPort, ALIVE_PACKET, srcTypSNr)
                            EnCrypted = Mid(lstHexData, 113, 64) 'ENCRYPTED (HEX-Verschlüsselt mit Passwort)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "DateTime", PsrvUtilities.DateTimeToDB)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "IPAddress", rcvIpAddr)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "IPPort", UDP_PortAddr)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "DestAddress", rcvDestType)
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "Encrypted", "1")
                            PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, srcTypSNr, "AliveData", lstHexData)
                            Select Case Mid(srcTypSNr, 1, 2)
                                Case "26", "62"    '------------------------------TERMINAL---------------
                                    PsrvTcpMain.WriteIniString(PsrvTcpMain.UdpListenerLogFile, rcvIpAddr, "SourceAddress", srcTypSNr)
                            End Select
                        Else
                            GoTo UnknownData
                        End If
                    Case Else
                        ' Lengths stepping by 14 from 61 (plain, needing "60") or from 97
                        ' (encrypted) are event lists; the count is (length - base + 28) \ 14, so
                        ' 61 gives 2, 75 gives 3 and 201 gives 12.
                        Select Case rcvLength
                            Case 61, 75, 89, 103, 117, 131, 145, 159, 173, 187, 201
                                If Mid(lstHexData, 27, 2) = "60" Then
                                    'Plain MultiEvents
                                    Dim EventCount As Integer = ((rcvLength - 61) + 28) \ 14
                                    dataDisplay = EventCount & " Plain EVENTS received from: " & srcTypSNr & " /  to Dest: " & rcvDestType
                                    AddToRtb(dataDisplay, Color.Black)
                                    AddToLv(rcvHostName, rcvIpAddr, rcvPort, EVENT_PACKET, srcTypSNr)

                                Else
                                    GoTo UnknownData
                                End If
                            Case 97, 111, 125, 139, 153, 167, 181, 195, 209, 223, 237
                                Dim EventCount As Integer = ((rcvLength - 97) + 28) \ 14
                                dataDisplay = EventCount & " Encrypted EVENTS received from: " & srcTypSNr & " /  to Dest: " & rcvDestType
                                AddToRtb(dataDisplay, Color.Black)
                                AddToLv(rcvHostName, rcvIpAddr, rcvPort, EVENT_PACKET, srcTypSNr)
                            Case Else
' Target of the GoTo jumps above as well as the fallback for unmatched lengths: logs the whole hex
' text in red and marks the row as other.
UnknownData:
                                AddToRtb("Unknown received data: " & lstHexData, Color.Red)
                                AddToLv(rcvHostName, rcvIpAddr, rcvPort, OTHER_PACKET, srcTypSNr)
                        End Select
                End Select
            Else
                AddToLv(rcvHostName, rcvIpAddr, rcvPort, OTHER_PACKET, srcTypSNr)
                AddToRtb("Unknown answer data: " & lstHexData, Color.Red)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Lower-case "c" clears the device list through AddToLv.
    ''' </summary>
    Private Sub udptestF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = "c" Then
            AddToLv("", "", "", "CLS", "")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The form is only visible in debug mode; the listener still runs while it is hidden.
    ''' </summary>
    Private Sub udpListenerF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Visible = PsrvTcpMain.DO_DEBUGMODE
    End Sub

    ''' <summary>
    ''' The shared udpListenerF_loaded flag blocks a second load until Disposed clears it.
    ''' Command-line arguments are scanned in order, so the last in-range port and the last IP
    ''' address win, and the chosen local IP then replaces the requested one.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xLst As String
        Dim cNr As Integer

        If PsrvTcpMain.udpListenerF_loaded Then Exit Sub
        PsrvTcpMain.udpListenerF_loaded = True

        PsrvTcpMain.LoadFormSettings(Me)
        If PsrvTcpMain.StartMinimized Then Me.WindowState = FormWindowState.Minimized

        For Each xLst In My.Application.CommandLineArgs
            If PsrvUtilities.Is_Numeric(xLst) Then
                cNr = CInt(xLst)
                If cNr > 1024 And cNr < 65536 Then
                    UDP_PortAddr = cNr
                End If
            ElseIf PsrvUtilities.IsIpAddr(xLst) Then
                UDP_IPAddr = xLst
            End If
        Next
        LocalHostName = Dns.GetHostName()
        LocalIP = GetLocalIP(UDP_IPAddr)
        UDP_IPAddr = LocalIP
        If UDP_PortAddr = 0 Then UDP_PortAddr = 47138
        Me.Text = "UDP-Listener on """ & LocalIP & """ port " & UDP_PortAddr

        Me.ShowInTaskbar = PsrvTcpMain.DO_DEBUGMODE
        ' Column order must match the sub-item indexes used in AddToLv.
        lvIPData.Columns.Add("Hostname", 110, HorizontalAlignment.Left)
        lvIPData.Columns.Add("IP-Address", 100, HorizontalAlignment.Left)
        lvIPData.Columns.Add("Port", 50, HorizontalAlignment.Left)
        lvIPData.Columns.Add("DeviceTypSNr", 90, HorizontalAlignment.Left)
        lvIPData.Columns.Add("Status", 70, HorizontalAlignment.Left)
        lvIPData.Columns.Add("Date/Time", 120, HorizontalAlignment.Left)
        lvIPData.Columns.Add("AliveCnt", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("AliveDiff", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("EventCnt", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("EventDiff", 60, HorizontalAlignment.Right)
        lvIPData.MultiSelect = True
        tssl1.Text = FormatDateTime(System.DateTime.Now, DateFormat.LongDate) & " - " & TimeString
        ' The listener starts only after LocalIP and UDP_PortAddr are set, since the thread reads
        ' them when binding.
        listThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Listener_Thread))
        listThread.Start()
        Timer2.Interval = 1000
        Timer2.Start()
    End Sub

    ''' <summary>
    ''' Two-pass close: the first request is cancelled and handed to Unload, which stops the thread
    ''' and calls Close again. When FormClosing runs with UnloadInProgress set, the form settings
    ''' are saved and the close goes ahead.
    ''' </summary>
    Private Sub udptestF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not Me.UnloadInProgress Then
            Unload()
            e.Cancel = True
        Else
            PsrvTcpMain.SaveFormSettings(Me)
        End If
    End Sub

    Private Sub udpListenerF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        PsrvTcpMain.udpListenerF_loaded = False
    End Sub

    ''' <summary>
    ''' Refreshes the status-bar date and time every second, the interval set in Form1_Load.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        tssl1.Text = FormatDateTime(System.DateTime.Now, DateFormat.LongDate) & " - " & TimeString
    End Sub

End Class
End Namespace
