' A UDP listener form binds a background thread's UdpClient to one chosen local IPv4 address and a
' fixed port, then blocks receiving datagrams in a loop. Each datagram becomes a hex string and is
' sorted into alive, event or other packets by its byte length and a few hex fields. Results go to
' a rich text log and a per-sender list view, both shown only in debug mode and marshalled onto
' the UI thread with Invoke. Alive packets also write INI entries to a log file. Shutdown relies
' on UnloadInProgress: Unload sets it and closes the socket so the blocked Receive throws and the
' thread exits, and FormClosing cancels every close made without it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class udpListenerF

    ''' <summary>
    ''' These status strings are passed to AddToLv as its status argument and are also stored as the
    ''' Tag of the status subitem.
    ''' </summary>
    Private Const ALIVE_PACKET As String = "ALIVE_PACKET"
    Private Const EVENT_PACKET As String = "EVENT_PACKET"
    Private Const OTHER_PACKET As String = "OTHER_PACKET"

    ' server sockets and threads
    Private listSocket As UdpClient

    Private listThread As Thread
    ''' <summary>
    ''' Row cursor reused across calls of AddToLv; only that method touches it, and it always runs
    ''' on the UI thread.
    ''' </summary>
    Private itemX As ListViewItem
    ''' <summary>
    ''' Set in Load to AppDir plus "UDPListener.log"; WriteIniString fills it in INI layout, with
    ''' one section per source address.
    ''' </summary>
    Private UdpListenerLogFile As String = ""

    ' Computer Info
    Private LocalHostName As String = ""
    ''' <summary>
    ''' The address the listener socket binds to; it stays empty when no IPv4 address is found, and
    ''' IPAddress.Parse then fails in the thread.
    ''' </summary>
    Private LocalIP As String = ""

    ' Configuration Info
    Private UDP_PortAddr As Integer
    ''' <summary>
    ''' Starts as the configured address when Load accepts it, and is then overwritten with the
    ''' address GetLocalIP actually picked.
    ''' </summary>
    Private UDP_IPAddr As String = ""

    ''' <summary>
    ''' Shared between the UI thread and the listener thread: only Unload sets it, the thread and
    ''' both display methods stop working once it is set, and FormClosing lets the close through
    ''' only when it is set.
    ''' </summary>
    Private UnloadInProgress As Boolean
    ''' <summary>
    ''' The listener loop checks this at the top of each pass, clears it, and exits, so one request
    ''' ends one run of the thread.
    ''' </summary>
    Private UDP_StopListenerRequest As Boolean
    Private StartMinimized As Boolean

    Public Sub New()
        InitializeComponent()
        ' Mono builds the window anew when ShowInTaskbar changes on a shown form, and for a
        ' minimized one waits in Load for a map that never comes; set before the window exists,
        ' Load's own assignment changes nothing.
        Me.ShowInTaskbar = DO_DEBUGMODE
    End Sub

    ''' <summary>
    ''' The order matters: log first, because AddToRtb ignores calls once the flag is set, then set
    ''' the flag so the Receive exception from Close ends the thread quietly, then Pause so the
    ''' thread can exit while the UI keeps pumping, and finally Close, which FormClosing now allows.
    ''' </summary>
    Public Sub Unload()
        If Not listThread Is Nothing Then
            AddToRtb("UDP ListenerThread stopped", Color.DarkViolet)
            UnloadInProgress = True
            If listThread.IsAlive Then
                ' Close to Socket
                listSocket.Close()
                Pause(100)
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only meaningful after Load has created the thread; before that listThread is Nothing and the
    ''' access throws.
    ''' </summary>
    Public ReadOnly Property ListThreadIsAlive() As Boolean
        Get
            Return listThread.IsAlive
        End Get
    End Property

    Private Function IsIpAddr(ByVal ip As String) As Boolean
        ' Determines if an ip address is of the format X.X.X.X with up to
        ' three digits in each position, none above 255, and has no trailing data

        If Len(ip) > 15 Then Exit Function
        Dim b() As String
        b = Split(ip, ".", -1, CompareMethod.Text)
        If UBound(b) <> 3 Then Exit Function
        Dim s As String
        For Each s In b
            If Len(s) = 0 Or Len(s) > 3 Then Exit Function
            If s Like "*[!0-9]*" OrElse Val(s) > 255 Then Exit Function
        Next
        IsIpAddr = True
    End Function

    'Takes Zeit and displays as mm:ss or  hh:mm:ss or dd:hh:mm:ss as appropriate.
    Private Function TimeStr60(ByVal l As Long) As String
        Dim z, m, s As Integer
        z = CInt(l And &HFFFFFFFF)
        s = z Mod 60
        m = z \ 60
        If m < 60 Then Return str0(m, 2) & ":" & str0(s, 2)
        Dim h As Integer
        If m < 1440 Then
            h = m \ 60
            m = m Mod 60
            Return str0(h, 2) & ":" & str0(m, 2) & ":" & str0(s, 2)
        End If
        h = m \ 60
        ' In the day branch, hours are recomputed from the total minutes and then split into days
        ' and remaining hours.
        Dim d As Integer = h \ 24
        h = h Mod 24
        m = m Mod 60
        Return d & "T " & str0(h, 2) & ":" & str0(m, 2) & ":" & str0(s, 2)
    End Function

    ''' <summary>
    ''' No name lookup is done, so the Hostname column shows the sender's IP address.
    ''' </summary>
    Private Function GetHostName(ByVal ipAddr As String) As String
        GetHostName = ipAddr
    End Function

    Private Function GetLocalIP(ByVal SearchedIPAddr As String) As String

        ' Create a new IPHostEntry object.
        Dim GetIPHost As IPHostEntry
        Dim tmpAddress As IPAddress
        Dim tmpIP As String
        Dim i As Integer
        GetLocalIP = ""
        ' An empty host name makes GetHostEntry resolve the local computer.
        GetIPHost = Dns.GetHostEntry("")
        For i = 0 To UBound(GetIPHost.AddressList)

            tmpAddress = GetIPHost.AddressList(i)
            If tmpAddress.AddressFamily = AddressFamily.InterNetwork Then

                tmpIP = tmpAddress.ToString()
                AddToRtb("Local available IP-Address: " & tmpIP, Color.Black)

                If tmpIP = SearchedIPAddr Then
                    ' Wählt die für das lokale Netz verwendete IP-Adresse
                    ' Die IP-Adressen des Telekom-Routers sind "192.168.1.1" bis "192.168.1.4"
                    ' Die Adressen eines anderen LAN-Routers oder Proxy-Servers können abwweichen (z.B. "192.168.2.1")
                    GetLocalIP = tmpIP
                ElseIf GetLocalIP = "" Then
                    ' The first IPv4 address is kept as the fallback; later non-matching addresses
                    ' do not replace it, but an exact match still overrides it.
                    GetLocalIP = tmpIP
                End If
            End If
        Next

    End Function


    ''' <summary>
    ''' Waits in 10 ms steps, calling DoEvents each time. Integer division means 105 waits 10 steps
    ''' (about 100 ms), and anything under 10 does not wait at all.
    ''' </summary>
    Private Sub Pause(ByVal msec As Integer)
        ' Delayes the code yet allows resposiveness
        Dim i As Integer
        For i = 1 To msec \ 10
            Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    Private Function Get_TickCount() As Integer
        ' Masking with &H3FFFFFFF clears the top two bits, so the result always lies in 0 to
        ' 1073741823, even after the tick count wraps negative.
        Get_TickCount = My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    Private Function TimerXXX() As String
        ' Timer is the number of seconds since midnight. Times 1000 gives milliseconds, and the
        ' last three digits give the log header's millisecond part: 3600.4567 becomes 3600457,
        ' giving "457". Very near midnight the text can be shorter than three digits.
        TimerXXX = Microsoft.VisualBasic.Strings.Right(CStr(CInt(DateAndTime.Timer * 1000)), 3)
    End Function

    ''' <summary>
    ''' Keeps one row per pair of sender IP and DeviceTypSNr. SubItem indexes are 0 hostname, 1 IP,
    ''' 2 port, 3 device, 4 status, 5 last time, 6 alive count (its Tag holds the last alive time),
    ''' 7 alive interval, 8 event count (its Tag holds the last event time), and 9 event interval.
    ''' The status "CLS" clears every row instead.
    ''' </summary>
    Private Sub AddToLv(ByVal Hostname As String, ByVal ipaddr As String, ByVal xport As String, ByVal status As String, ByVal DeviceTypSNr As String)
        If UnloadInProgress Then Exit Sub
        If Not DO_DEBUGMODE Then Exit Sub

        ' The listener thread lands here. Invoke runs the call synchronously on the UI thread, so
        ' the thread waits until the row is updated.
        If Me.lvIPData.InvokeRequired() Then
            Dim d As New AddToLvCallback(AddressOf AddToLv)
            Invoke(d, New Object() {Hostname, ipaddr, xport, status, DeviceTypSNr})
            Exit Sub
        End If
        If status = "CLS" Then
            Me.lvIPData.Items.Clear()
            Exit Sub
        End If

        Dim idx As Integer
        Dim AliveCnt As Integer
        Dim EventCnt As Integer
        Dim dt_XX As Date
        Dim diff As Long

        For idx = 0 To Me.lvIPData.Items.Count - 1
            itemX = Me.lvIPData.Items.Item(idx)
            ' Rows match on IP plus device string, so a device seen from a new IP gets a new row,
            ' while a changed sender port updates the existing row.
            If itemX.SubItems(1).Text = ipaddr AndAlso itemX.SubItems(3).Text = DeviceTypSNr Then
                ' item found...
                itemX.SubItems(2).Text = xport
                itemX.SubItems(5).Text = Now.ToString()
                If status = ALIVE_PACKET Then
                    itemX.SubItems(4).Text = "Alive..."
                    itemX.SubItems(4).Tag = ALIVE_PACKET
                    ' The count is read back from its own text, which was written by CStr or
                    ' started as "0" when the row was created from another packet type.
                    AliveCnt = CInt(itemX.SubItems(6).Text)
                    AliveCnt = AliveCnt + 1
                    itemX.SubItems(6).Text = CStr(AliveCnt)
                    If itemX.SubItems(6).Tag Is Nothing Then
                        diff = 0
                    Else
                        dt_XX = CDate(itemX.SubItems(6).Tag)
                        ' The interval is the seconds since the previous alive plus 1, and it is 0
                        ' when no earlier alive time exists. For example, a previous alive at
                        ' 10:00:00 and one now at 10:08:10 give 490 + 1 = 491.
                        diff = DateDiff(DateInterval.Second, dt_XX, Now) + 1
                    End If
                    itemX.SubItems(6).Tag = Now
                    itemX.SubItems(7).Text = TimeStr60(diff)
                    ' The first two characters of the device string choose the limit: the listed
                    ' types allow 905 s (15 × 60 + 5), and all others allow 485 s. The 491 s
                    ' example therefore turns red only for the other types.
                    Dim DevTypStr As String = Mid$(DeviceTypSNr, 1, 2)
                    Dim maxDiff As Integer
                    Select Case DevTypStr
                        Case "48", "28", "50", "53", "58", "5C", "71"       ' LINE-SW (LIGHT)
                            maxDiff = 15 * 60 + 5
                        Case Else
                            maxDiff = 8 * 60 + 5
                    End Select
                    ' Once red, the row stays red, because no path here restores its colour.
                    If diff > maxDiff Then
                        itemX.ForeColor = Color.Red
                        If DO_DEBUGMODE Then
                            AddToRtb("AliveDiff (" + TimeStr60(diff) + ") > " + TimeStr60(maxDiff) + ".!", Color.Red)
                        Else
                            AddToRtb(DeviceTypSNr + " / AliveDiff (" + TimeStr60(diff) + ") > " + TimeStr60(maxDiff) + ".!", Color.Red)
                        End If
                    End If
                    Exit Sub
                End If
                ' Events are counted and timed in the same way as alives, using columns 8 and 9,
                ' but they have no limit check.
                If status = EVENT_PACKET Then
                    itemX.SubItems(4).Text = "Event..."
                    itemX.SubItems(4).Tag = EVENT_PACKET
                    EventCnt = CInt(itemX.SubItems(8).Text)
                    EventCnt = EventCnt + 1
                    itemX.SubItems(8).Text = CStr(EventCnt)
                    If itemX.SubItems(8).Tag Is Nothing Then
                        diff = 0
                    Else
                        dt_XX = CDate(itemX.SubItems(8).Tag)
                        diff = DateDiff(DateInterval.Second, dt_XX, Now) + 1
                    End If
                    itemX.SubItems(8).Tag = Now
                    itemX.SubItems(9).Text = TimeStr60(diff)
                    Exit Sub
                End If
                If status = OTHER_PACKET Then
                    itemX.SubItems(4).Text = "Other..."
                    itemX.SubItems(4).Tag = OTHER_PACKET
                    Exit Sub
                End If
                ' A status that is none of the three constants only refreshes the port and the
                ' time of an existing row.
                Exit Sub
            End If
        Next

        ' Subitems must be added in column order, because the code afterwards writes to them by
        ' index. SubItems(0) is the item text, so index 4 is the blank status cell added below.
        ' The matching counter starts at "1" with the current time as its Tag, the others start at
        ' "0" with no Tag, and both intervals start at "00:00".
        itemX = Me.lvIPData.Items.Add(Hostname)            'Add Item
        itemX.SubItems.Add(ipaddr)                  'column2
        itemX.SubItems.Add(xport)                   'column3
        itemX.SubItems.Add(DeviceTypSNr)            'column4
        itemX.SubItems.Add("")                      'column5   'spare
        itemX.SubItems.Add(Now.ToString())           'column6
        If status = ALIVE_PACKET Then
            itemX.SubItems(4).Text = "Alive..."
            itemX.SubItems.Add("1")                 'column7
            itemX.SubItems(4).Tag = ALIVE_PACKET
            itemX.SubItems(6).Tag = Now
        Else
            itemX.SubItems.Add("0")                 'column7
            itemX.SubItems(6).Tag = Nothing
        End If
        itemX.SubItems.Add("00:00")                 'column8
        If status = EVENT_PACKET Then
            itemX.SubItems(4).Text = "Event..."
            itemX.SubItems.Add("1")                 'column9
            itemX.SubItems(4).Tag = EVENT_PACKET
            itemX.SubItems(8).Tag = Now
        Else
            itemX.SubItems.Add("0")                 'column9
            itemX.SubItems(8).Tag = Nothing
        End If
        itemX.SubItems.Add("00:00")                 'column10
        If status = OTHER_PACKET Then
            itemX.SubItems(4).Text = "Other..."
            itemX.SubItems(4).Tag = OTHER_PACKET
        End If
    End Sub

    ''' <summary>
    ''' Appends a brown timestamp header and then the message in SelCol. Each insert sets the caret
    ''' to the end of the text first and uses SelectedText.
    ''' </summary>
    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As Color)
        If UnloadInProgress Then Exit Sub
        If Not DO_DEBUGMODE Then Exit Sub

        If Me.rtb1.InvokeRequired() Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            Invoke(d, New Object() {txt, SelCol})
        Else
            Dim rtbLen As Integer = Len(Me.rtb1.Text)
            ' Above 60000 characters, it removes everything up to and including the first line
            ' feed at or after character 6000; if there is no such line feed, it clears all the
            ' text. The box is hidden during the edit and made writable for it, and both settings
            ' are restored afterwards.
            If rtbLen > 60000 Then
                Me.rtb1.Visible = False
                Me.rtb1.ReadOnly = False
                Dim rtbTxt As String = Me.rtb1.Text
                Dim Idx1 As Integer = InStr(6000, rtbTxt, vbLf, CompareMethod.Text)
                If Idx1 > 0 Then
                    Me.rtb1.SelectionStart = 0
                    Me.rtb1.SelectionLength = Idx1
                    Me.rtb1.SelectedText = ""
                Else
                    Me.rtb1.Text = ""
                End If
                rtbLen = Len(Me.rtb1.Text)
                Me.rtb1.SelectionStart = rtbLen
                Me.rtb1.ReadOnly = True
                Me.rtb1.Visible = True
            End If

            Dim hdr As String = Now.ToString + "::" + TimerXXX() + ": "
            Dim msg As String = txt + vbNewLine

            ' Wir stellen uns Amn das Ende des Textes
            Me.rtb1.SelectionStart = rtbLen
            ' Geben die Checkresults dort aus und färben sie ein
            Me.rtb1.SelectionColor = Color.Brown
            Me.rtb1.SelectedText = hdr
            rtbLen = Len(Me.rtb1.Text)
            Me.rtb1.SelectionStart = rtbLen
            Me.rtb1.SelectionColor = SelCol
            Me.rtb1.SelectedText = msg
            ' Lets the box repaint at once; this branch always runs on the UI thread.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' The socket is bound once. Any failure while binding logs the error and ends the thread with
    ''' no retry, so no further packets are received until a new thread is started.
    ''' </summary>
    Private Sub Listener_Thread()

        AddToRtb("UDP ListenerThread started...", Color.Blue)

        Dim client_IP As IPAddress

        Dim iep As IPEndPoint
        Dim ep As IPEndPoint

        ' create listener socket
        Try
            listSocket = New UdpClient

            ' establish the endpoint (IP adress and Port that is used
            ' for listening
            client_IP = IPAddress.Parse(LocalIP)
            ' Binds to the selected local address only, not to every interface, on the port set in
            ' Load (47138).
            iep = New IPEndPoint(client_IP, UDP_PortAddr)
            ' add listener socket to initalized port
            listSocket.Client.Bind(iep)

            ' the ep stores sender's address later on
            ep = New IPEndPoint(IPAddress.Any, 0)

        Catch se As SocketException
            If listSocket IsNot Nothing Then listSocket.Close()
            AddToRtb("UDP Listener_Thread - Error: " & se.ErrorCode & " - " & se.Message, Color.DarkViolet)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red)
            Exit Sub

        Catch ex As Exception
            If listSocket IsNot Nothing Then listSocket.Close()
            AddToRtb("UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message, Color.DarkViolet)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red)
            Exit Sub
        End Try

        Dim data() As Byte
        Dim hexdata As String, IPaddr As String, xport As String
        Dim IPhost As String
        Dim MsgTyp As String
        Dim DestAddress As String
        Dim SourceAddress As String
        Dim AliveData As String
        Dim AliveChecksum As String
        Dim DL_Counter As Long
        Dim UL_Counter As Long
        Dim data_len As Integer
        Dim UnknownData As Boolean
        Dim EncryptedAlivePacket As Boolean

        Do
            If Me.UDP_StopListenerRequest = True Then
                Me.UDP_StopListenerRequest = False
                Exit Sub
            End If

            If UnloadInProgress Then Exit Do
            data = Nothing

            ' The endpoint is reset before each Receive, which fills it with the sender's address
            ' and port.
            ep.Address = IPAddress.Any
            ep.Port = 0
            UnknownData = False

            ' receive requests
            Do
                ' Receive errors during normal running are logged and retried after 600 ms. After
                ' Unload closes the socket, the exception finds the flag set and ends the thread
                ' without logging.
                Try
                    data = listSocket.Receive(ep)
                    Exit Do
                Catch se As SocketException
                    If UnloadInProgress Then Exit Sub

                    AddToRtb("UDP Listener_Thread - Error: " & se.ErrorCode & " - " & se.Message, Color.DarkViolet)
                    System.Threading.Thread.Sleep(600)
                Catch ex As Exception
                    If UnloadInProgress Then Exit Sub

                    AddToRtb("UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message, Color.DarkViolet)
                    System.Threading.Thread.Sleep(600)
                End Try

            Loop
            AddToRtb(StringS("-", 120), Color.DarkGreen)
            ' get client's IP-Address
            IPaddr = ep.Address.ToString()
            xport = ep.Port

            ' show receiption information
            data_len = data.Length
            ' The Mid positions below index this hex text, not the byte array, and each byte takes
            ' two characters in the comparisons that follow.
            hexdata = MIFARE1.ByteArrayToHexAscii(data, False)
            AddToRtb("Received data from " + IPaddr + " / Port: " + xport + " / Length: " + CStr(data_len), Color.Blue)
            IPhost = GetHostName(IPaddr)              'Get ItemName

            ' Identify the length of Message Packet
            DestAddress = Mid$(hexdata, 1, 10)
            ' The first ten hex characters are the destination and the next ten are the source.
            ' SourceAddress is the key for list rows and for INI sections.
            SourceAddress = Mid$(hexdata, 11, 10)

            ' Begleit-Bytes 4 = Encrypted
            EncryptedAlivePacket = (valHexStrI(Mid$(hexdata, 21, 2)) And &H40) = &H40
            ' A packet counts as encrypted when bit &H40 of the byte at hex position 21 is set, or
            ' when it is 81 bytes long (&H51) with "62" at hex position 27. Such packets skip the
            ' length table and are listed as OTHER.
            If Not EncryptedAlivePacket Then
                ' Begleit-Bytes 1 hinzunehmen
                If data_len = &H51 Then
                    If Mid$(hexdata, 27, 2) = "62" Then
                        EncryptedAlivePacket = True
                    End If
                End If
            End If

            If Not EncryptedAlivePacket Then
                ' Lengths in bytes: 47 is a plain event (needs "60"), 83 an encrypted event, 191 a
                ' plain alive (needs "61"), and 227 an encrypted alive (needs an accepted
                ' checksum). The last two lists are plain and encrypted multi-event packets, each
                ' step adding 14 bytes.
                Select Case data_len
                    Case &H2F                                 'Not Encrypted *** EVENT
                        ' Begleit-Bytes 1
                        If Mid$(hexdata, 27, 2) = "60" Then
                            MsgTyp = "Plain EVENT received from: " + SourceAddress + " /  to Dest: " + DestAddress
                            AddToRtb(MsgTyp, Color.Black)
                            AddToLv(IPhost, IPaddr, xport, EVENT_PACKET, SourceAddress)
                        Else
                            UnknownData = True
                        End If

                    Case &H53                         'Encrypted *** EVENT
                        ' Begleit-Bytes 1
                        MsgTyp = "Encrypted EVENT received from: " + SourceAddress + " /  to Dest: " + DestAddress
                        AddToRtb(MsgTyp, Color.Black)
                        AddToLv(IPhost, IPaddr, xport, EVENT_PACKET, SourceAddress)

                    Case &HBF                                 'Not Encrypted  *** ALIVE
                        ' Begleit-Bytes 1
                        If Mid$(hexdata, 27, 2) = "61" Then
                            MsgTyp = "Plain ALIVE received from: " + SourceAddress + " /  to Dest: " + DestAddress
                            AddToRtb(MsgTyp, Color.Black)
                            AddToLv(IPhost, IPaddr, xport, ALIVE_PACKET, SourceAddress)
                            AliveData = Mid$(hexdata, &H41, &H80 - &H40)
                            ' Each alive overwrites its source address's section. IPPort records
                            ' the listener's own port, not the sender's port, and AliveData holds
                            ' the whole hex text.
                            WriteIniString(UdpListenerLogFile, SourceAddress, "DateTime", DATE_CHK.DateTimeToDB)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "IPAddress", IPaddr)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "IPPort", CStr(UDP_PortAddr))
                            WriteIniString(UdpListenerLogFile, SourceAddress, "DestAddress", DestAddress)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "Encrypted", "0")
                            WriteIniString(UdpListenerLogFile, SourceAddress, "AliveData", hexdata)
                            ' For the two listed device prefixes, a second section keyed by the
                            ' sender IP also records the source address, so that address can be
                            ' looked up by IP.
                            Dim DevTypStr As String = Mid$(SourceAddress, 1, 2)
                            Select Case DevTypStr
                                Case "26", "62"     ' LINE-PC, LINE-I
                                    WriteIniString(UdpListenerLogFile, IPaddr, "SourceAddress", SourceAddress)
                            End Select

                        Else
                            UnknownData = True
                        End If

                    Case &HE3                         'Encrypted Alive
                        ' Byte 01 01 01 00 just before "Encrypted-Data" MIFARE1-Daten
                        AliveChecksum = Mid$(hexdata, 195, 8)
                        ' The four bytes at hex characters 195 to 202 must be one of the three
                        ' listed values; anything else is reported as unknown data.
                        If AliveChecksum = "01010100" OrElse AliveChecksum = "01010101" OrElse AliveChecksum = "01010102" Then
                            ' Begleit-Bytes 4
                            DL_Counter = MIFARE1.valHexStrLoHiL(Mid$(hexdata, 179, 8))
                            ' The DL and UL counters are read by valHexStrLoHiL from the eight hex
                            ' characters at positions 179 and 187.
                            UL_Counter = MIFARE1.valHexStrLoHiL(Mid$(hexdata, 187, 8))
                            MsgTyp = "Encrypted ALIVE received from: " + SourceAddress + " /  to Dest: " + DestAddress + " / DL-Counter: " + CStr(DL_Counter) + " / UL-Counter: " + CStr(UL_Counter)
                            AddToRtb(MsgTyp, Color.Black)
                            AddToLv(IPhost, IPaddr, xport, ALIVE_PACKET, SourceAddress)
                            AliveData = Mid$(hexdata, &H71, &H80 - &H40)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "DateTime", DATE_CHK.DateTimeToDB)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "IPAddress", IPaddr)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "IPPort", CStr(UDP_PortAddr))
                            WriteIniString(UdpListenerLogFile, SourceAddress, "DestAddress", DestAddress)
                            WriteIniString(UdpListenerLogFile, SourceAddress, "Encrypted", "1")
                            WriteIniString(UdpListenerLogFile, SourceAddress, "AliveData", hexdata)
                            Dim DevTypStr As String = Mid$(SourceAddress, 1, 2)
                            Select Case DevTypStr
                                Case "26", "62"     ' LINE-PC, LINE-I
                                    WriteIniString(UdpListenerLogFile, IPaddr, "SourceAddress", SourceAddress)
                            End Select
                        Else
                            UnknownData = True
                        End If

                    Case 61, 75, 89, 103, 117, 131, 145, 159, 173, 187, 201
                        If Mid$(hexdata, 27, 2) = "60" Then
                            ' Event count = (length − 61 + 28) \ 14, so 61 bytes give 2, 75 give
                            ' 3, and 201 give 12.
                            Dim EventCount As Integer = (data_len - &H3D + &H1C) \ &HE
                            MsgTyp = CStr(EventCount) + " Plain EVENTS received from: " + SourceAddress + " /  to Dest: " + DestAddress
                            AddToRtb(MsgTyp, Color.Black)
                            AddToLv(IPhost, IPaddr, xport, EVENT_PACKET, SourceAddress)
                        Else
                            UnknownData = True
                        End If

                    Case &H61, 111, &H7D, &H8B, &H99, &HA7, &HB5, &HC3, &HD1, &HDF, &HED
                        ' Event count = (length − 97 + 28) \ 14, so 97 bytes give 2, 111 give 3,
                        ' and 237 (&HED) give 12.
                        Dim EventCount As Integer = (data_len - &H61 + &H1C) \ &HE
                        MsgTyp = CStr(EventCount) + " Encrypted EVENTS received from: " + SourceAddress + " /  to Dest: " + DestAddress
                        AddToRtb(MsgTyp, Color.Black)
                        AddToLv(IPhost, IPaddr, xport, EVENT_PACKET, SourceAddress)
                    Case Else
                        UnknownData = True

                End Select
                ' Unclassified packets are logged with their full hex text and still get, or
                ' update, a list row marked Other.
                If UnknownData Then
                    AddToRtb("Unknown received data: " + hexdata, Color.Red)
                    AddToLv(IPhost, IPaddr, xport, OTHER_PACKET, SourceAddress)
                End If
            Else
                AddToLv(IPhost, IPaddr, xport, OTHER_PACKET, SourceAddress)
                AddToRtb("Unknown answer data: " + hexdata, Color.Red)
            End If
        Loop

    End Sub

    ''' <summary>
    ''' "c" clears the list through the "CLS" status. "q" logs the close and starts UnloadTimer,
    ''' which calls Unload one second later.
    ''' </summary>
    Private Sub udptestF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        Select Case e.KeyChar
            Case "c"
                AddToLv("", "", "", "CLS", "")
                e.Handled = True

            Case "q"
                AddToRtb("UDPListener closed", Color.DarkRed)
                ' The delay lets the closing message show before Unload sets the flag that
                ' silences the log.
                UnloadTimer.Interval = 1000
                UnloadTimer.Start()
                e.Handled = True

        End Select

    End Sub

    Private Sub udpListenerF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Outside debug mode the form is hidden right after it is first shown, while the listener
        ' thread keeps running.
        Me.Visible = DO_DEBUGMODE
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The shared flag stops a second load until Disposed clears it.
        If udpListenerF_loaded Then Exit Sub
        udpListenerF_loaded = True
        LoadFormSettings(Me)
        StartMinimized = True

        Dim tstr As String
        Dim found As Boolean

        UdpListenerLogFile = AppDir + "UDPListener.log"
        ' Get computer network info.
        tstr = SearchIniString(ELS5_Inifile, "Settings", "LocalHostIP2", "")   'LINE1a.ini
        ' The configured LocalHostIP2 address is used only when more than one network card is
        ' reported and found is True after the call; otherwise GetLocalIP receives an empty search
        ' and picks the first IPv4 address.
        If LINE1.NetworkCardCount(PC_NAME, tstr, found) > 1 Then
            ' 2 Netzwerkkarten, Mainframe ist vorhanden
            If found Then UDP_IPAddr = tstr
        End If
        LocalHostName = Dns.GetHostName
        LocalIP = GetLocalIP(UDP_IPAddr)
        UDP_IPAddr = LocalIP
        UDP_PortAddr = 47138

        If StartMinimized Then
            Me.WindowState = FormWindowState.Minimized
        End If

        Me.Text = "UDP-Listener on " & Chr(34) & LocalIP & Chr(34) & " port " & UDP_PortAddr
        Me.ShowInTaskbar = DO_DEBUGMODE

        ' The column order must match the SubItem indexes used by AddToLv.
        Me.lvIPData.Columns.Add("Hostname", 110)            'column1
        Me.lvIPData.Columns.Add("IP-Address", 100)          'column2
        Me.lvIPData.Columns.Add("Port", 50)                 'column3
        Me.lvIPData.Columns.Add("DeviceTypSNr", 90)            'column4
        Me.lvIPData.Columns.Add("Status", 70)               'column5
        Me.lvIPData.Columns.Add("Date/Time", 120)
        Me.lvIPData.Columns.Add("AliveCnt", 60, HorizontalAlignment.Right)
        Me.lvIPData.Columns.Add("AliveDiff", 60, HorizontalAlignment.Right)
        Me.lvIPData.Columns.Add("EventCnt", 60, HorizontalAlignment.Right)
        Me.lvIPData.Columns.Add("EventDiff", 60, HorizontalAlignment.Right)
        Me.lvIPData.MultiSelect = True

        ' Initialize the statusbar.
        Me.tssl1.Text = FormatDateTime(Date.Now, DateFormat.LongDate) & " - " & TimeString

        Me.tssl2.Text = AppDir + "UDPListener.log"

        ' create thread
        listThread = New Thread(New ThreadStart(AddressOf Me.Listener_Thread))

        ' Started after the columns exist, because the thread's first packets write to the list
        ' view. Being a foreground thread by default, it runs until Unload closes the socket.
        listThread.Start()
        Me.Timer2.Interval = 1000
        Me.Timer2.Start()

    End Sub

    Private Sub udptestF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close not started by Unload is cancelled with a beep and a message saying the
        ' listener ends when the ELS software ends; form settings are saved only on the real
        ' close.
        If UnloadInProgress = False Then
            Beep()
            Dim pw As String = "UDP-Listener"
            AddToRtb(using1S("Anwendung: # wird beendet wenn die ELS-Software beendet wird.", DATABASE.AddChr34(pw)), Color.DarkRed)
            e.Cancel = True           ' kein close
            Exit Sub
        End If
        SaveFormSettings(Me)
    End Sub

    Private Sub udpListenerF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clears the load guard so a new instance of the form can run Load again.
        ELS_5.udpListenerF_loaded = False
    End Sub


    Private Sub tssl2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tssl2.Click
        ' Clicking the status label opens the log file path it shows in Notepad.
        StartProgramm(Me, "Notepad.exe", " " & Me.tssl2.Text, True)
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Update the statusbar.
        tssl1.Text = FormatDateTime(Date.Now, DateFormat.LongDate) & " - " & TimeString
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Stopped first so that Unload runs only once per "q" press.
        UnloadTimer.Stop()
        Unload()
    End Sub

    ''' <summary>
    ''' These delegate signatures must match AddToRtb and AddToLv, because Invoke passes the
    ''' arguments by position.
    ''' </summary>
    Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As Color)
    Delegate Sub AddToLvCallback(ByVal Hostname As String, ByVal ipaddr As String, ByVal xport As String, ByVal status As String, ByVal DeviceTypSNr As String)


End Class
