' Runs a UDP listener for one line on a background thread and turns datagrams from the devices in
' PSRVTCP1.xDevice into event records for the rest of the server. Listener_Thread sorts each
' datagram by its leading text, its command byte and its length. Alive, event and logout-ack
' packets go to the Handle_ functions, which match the device with Check_IPConnection, unpack
' through the native DIALOGS calls and pass records to PSTCP_ER.PutIntoTcpEventDat. SDATA and
' RDATA datagrams are relayed between clients and devices, linked through ObjArray and ipSendto.
' Load starts the thread and timers; Unload must set UnloadInProgress and close the socket to end
' the thread.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.InteropServices
Public Class udpListenerF

    ''' <summary>
    ''' One tracking record per distinct pair of sender IP and device type/serial string. ObjArray
    ''' is reached only through AddToObjArray and IsDeviceAddress, both of which hold ObjArrayLock
    ''' while doing so.
    ''' </summary>
    Private Structure ObjArrayType
        ''' <summary>
        ''' Holds the record's own index while it is linked to an SDATA client, otherwise the last
        ''' negative lvIndex passed in (-1 or -2). The RDATA branch of AddToObjArray compares it
        ''' with the index to confirm that the link is still live.
        ''' </summary>
        Dim _0_HostnameTag As Object
        Dim _1_IP_Address As String
        ''' <summary>
        ''' Index into ObjArray and ipSendto of the SDATA client linked to this device record, or
        ''' Nothing when the record is unlinked.
        ''' </summary>
        Dim _1_IP_AddressTag As Object
        ''' <summary>
        ''' Port from the most recent datagram of this pair; it is overwritten on every match.
        ''' </summary>
        Dim _2_Port As Integer
        ''' <summary>
        ''' Second half of the key together with _1_IP_Address, as cut by the listener: ten hex
        ''' characters from the datagram.
        ''' </summary>
        Dim _3_DeviceTypSNr As String
        ''' <summary>
        ''' Last packet kind, one of the *_PACKET constants. An SDATA value survives alive and event
        ''' packets for about five seconds, so the relay link is kept across them.
        ''' </summary>
        Dim _4_StatusTag As String
        ''' <summary>
        ''' Time of the last alive packet as a boxed Date, Nothing until the first one.
        ''' IsDeviceAddress treats a set alive or event time as proof that the IP belongs to a
        ''' device.
        ''' </summary>
        Dim _6_AliveCntTag As Object
        Dim _8_EventCntTag As Object
        Dim _A_SDataCntTag As Object
        ''' <summary>
        ''' Resets every field except _4_StatusTag. A new record gets that field from its status
        ''' only for ALIVE, EVENT, SDATA and OTHER, so an RDATA record starts with Nothing there.
        ''' </summary>
        Public Sub initialize()
            _0_HostnameTag = Nothing
            _1_IP_Address = ""
            _1_IP_AddressTag = Nothing
            _2_Port = 0
            _3_DeviceTypSNr = ""
            _6_AliveCntTag = Nothing
            _8_EventCntTag = Nothing
            _A_SDataCntTag = Nothing
        End Sub
    End Structure

    ''' <summary>
    ''' Command byte that Send_Logout packs into the logout packet. Handle_IPOtherData expects it as
    ''' the first unpacked byte of the 56-byte acknowledgement.
    ''' </summary>
    Private Const DC_CMD_LOGOUT As Byte = &HAC
    ''' <summary>
    ''' Kind strings stored both in ObjArray._4_StatusTag and in the Tag of list column 4. All
    ''' comparisons are exact string matches, so writers and readers must use the same constant.
    ''' </summary>
    Private Const ALIVE_PACKET = "ALIVE_PACKET"
    Private Const EVENT_PACKET = "EVENT_PACKET"
    Private Const SDATA_PACKET = "SDATA_PACKET"
    Private Const RDATA_PACKET = "RDATA_PACKET"
    Private Const OTHER_PACKET = "OTHER_PACKET"

    ''' <summary>
    ''' Bound in Listener_Thread and used for both receiving and sending, so relayed and logout
    ''' datagrams leave from the listening port. Unload closes it to unblock the pending Receive.
    ''' </summary>
    Private listSocket As UdpClient
    Private listThread As Thread
    ''' <summary>
    ''' Client endpoints for SDATA relays. The array is kept at the same length and indexes as
    ''' ObjArray, so one index stored in _1_IP_AddressTag or ClientLvIndex addresses both arrays.
    ''' </summary>
    Private ipSendto() As CONSTS._IPSendTo
    Private ObjArray() As ObjArrayType
    ''' <summary>
    ''' Scratch copy of the ObjArray element that AddToObjArray touched last. The listener reads its
    ''' _4_StatusTag right after that call to decide whether to send a logout.
    ''' </summary>
    Private ObjItem As ObjArrayType
    Private ObjArrayLock As New Object
    Private itemX As ListViewItem
    Private LocalHostName As String = ""
    Private LocalIP As String = ""
    ''' <summary>
    ''' PServIP, loaded in Load. GetLocalIP uses it as a text prefix to choose the local address to
    ''' bind.
    ''' </summary>
    Private UDP_IPAddr As String = ""
    Private UDP_PortAddr As Integer
    ''' <summary>
    ''' Index into ipSendto of the client that should receive the current datagram, or -1. It is
    ''' reset before each receive and is set only inside AddToObjArray.
    ''' </summary>
    Private ClientLvIndex As Integer = -1
    ''' <summary>
    ''' INI-style listener log path. It stays empty unless ELS_Directory names an existing
    ''' directory, and Write_UDPListenerLogfile does nothing while it is empty.
    ''' </summary>
    Private UdpListenerLogFile As String = ""
    ''' <summary>
    ''' Set only by Unload. It makes the UI helpers return at once, lets FormClosing proceed, and
    ''' tells the thread that socket errors are the expected shutdown.
    ''' </summary>
    Private UnloadInProgress As Boolean
    ''' <summary>
    ''' Set when PutIntoTcpEventDat returns 3. The receive loop checks it at its top, then closes
    ''' the socket and raises PSRVTCP1.StopListenerRequest.
    ''' </summary>
    Private UDP_StopListenerRequest As Boolean
    ''' <summary>
    ''' True when any device on the line has type "2F". Both timers use it to decide whether to
    ''' start belbeza.exe.
    ''' </summary>
    Private AcmITTExists As Boolean
    Public Sub New()
        InitializeComponent()
        ' Mono builds the window anew when ShowInTaskbar changes on a shown form, and for a
        ' minimized one (/min) waits in Load for a map that never comes; set before the window
        ' exists, Load's own assignment changes nothing.
        Me.ShowInTaskbar = PSRVTCP1.DO_DEBUGMODE
    End Sub
    ''' <summary>
    ''' Stops the listener and closes the form. This is the close path FormClosing accepts, because
    ''' it raises UnloadInProgress first.
    ''' </summary>
    Public Sub Unload()
        If listThread IsNot Nothing Then
            ' Logged before UnloadInProgress is set, because AddToRtb returns immediately once
            ' that flag is on.
            AddToRtb("UDP ListenerThread stopped", Color.DarkViolet, False)
            UnloadInProgress = True
            If listThread.IsAlive Then
                ' Closing the socket makes the thread's blocking Receive throw; the thread then
                ' sees UnloadInProgress and leaves without logging.
                listSocket.Close()
                ' Pause pumps messages while it waits, so an Invoke call the thread may be blocked
                ' in can still run on this UI thread.
                Pause(100)
            End If
        End If
        ' Close raises FormClosing, which now lets the form close and saves its settings.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Launches xFile through Shell with xPara appended directly after the quoted path, so xPara
    ''' must begin with its own separating blank. Afterwards it brings form f back to the
    ''' foreground.
    ''' </summary>
    Private Sub StartProgramm(ByVal f As Form, ByVal xFile As String, _
        ByVal xPara As String, Optional ByVal WithFocus As Boolean = False)
        Dim s As String

        On Error GoTo L1
        If WithFocus Then
            ' With focus, Shell waits up to 2000 ms for the started program to exit before
            ' returning.
            Shell(PSRV_FCT.AddChr34(xFile) + xPara, AppWinStyle.NormalFocus, True, 2000)
        Else
            ' Without focus, Shell returns at once; the 2-second Pause waits after the launch
            ' while keeping this form's messages flowing.
            Shell(PSRV_FCT.AddChr34(xFile) + xPara, AppWinStyle.MinimizedNoFocus, False, -1)
            Me.Pause(2000)
        End If
L0:
        ' Reached after success and, through Resume L0, after any error, so form f regains the
        ' foreground in both cases.
        SetForegroundWindow(f.Handle.ToInt32)
        Exit Sub
L1:
        Select Case Err.Number
            ' Error 53 is the runtime's file-not-found code; it gets its own message naming the
            ' program.
            Case 53
                s = USINGX.using1S("Anwendung: # wurde nicht gefunden.!", xFile)
                Me.AddToRtb(s, Color.DarkRed, True)
            Case Else
                s = PSRV_FCT.Format2(CStr(Err.Number), Err.Description)
                Me.AddToRtb(USINGX.using2S("Fehler: # beim Versuch die Anwendung: # zu starten.", _
                s, xFile), Color.DarkRed, True)
        End Select
        Resume L0
    End Sub

    Private Sub Start_BELBEZA()
        Dim ProgName As String
        Dim hWnd As Integer

        If Not PSRVTCP1.IDE_ACTIVE Then
            ProgName = "ELS5 ISRV" + CStr(PSRVTCP1.xLineNr)
            If Not PSRVTCP1.FindWindowByEnum(ProgName, hWnd, False) Then
                AddToRtb(USINGX.using1S("<#> wird gestartet", ProgName) + " ...", _
                Color.Blue, False)
                ' ProgName is reused as the argument string; the leading blank separates it from
                ' the quoted program path.
                ProgName = " /min"
                If PSRVTCP1.DO_DEBUGMODE Then ProgName += " /debugmode"
                StartProgramm(Me, PSRVTCP1.AppDir + "belbeza.exe", ProgName, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a two-line report: a header with address, port and device string, then the
    ''' tab-indented message. It prints only in debug mode or when DisplayAlways is set. Because it
    ''' passes EnqueueMsg True, both lines pass AddToRtb's filter and are also queued on
    ''' UdpMessages.
    ''' </summary>
    Private Sub DisplayIPErrMsg(ByVal IPAddr As String, _
                                ByVal IPPort As String, _
                                ByVal srcTypSNr As String, _
                                ByVal ErrMsg As String, _
                                ByVal DisplayAlways As Boolean)
        Dim MsgX As String

        If PSRVTCP1.DO_DEBUGMODE OrElse DisplayAlways Then
            MsgX = "<<UDP>> " _
            + USINGX.using2S(PSRVTCP1.lg(39), _
            IPAddr, IPPort)
            MsgX += " - Device type/serialno: " + srcTypSNr
            AddToRtb(MsgX, Color.DarkViolet, True)
            MsgX = vbTab + ErrMsg
            AddToRtb(MsgX, Color.DarkViolet, True)
        End If
    End Sub

    ''' <summary>
    ''' Appends txtCrLf unchanged to the day's log file. Print adds no line end, so callers supply
    ''' their own vbCrLf. It returns True on success or when logging is disabled; every failure path
    ''' leaves through L1 and returns False.
    ''' </summary>
    Private Function WriteUdpLogFile(ByVal txtCrLf As String) As Boolean
        Dim LogFileOk As Boolean
        Dim DirName, DirMon, DirDay As String
        Dim xDateX As String
        Dim tmpok As Boolean
        Dim errMsg As String
        Dim counter As Integer
        Dim state As String

        If PSRVTCP1.DisableLogFile Then Return True
        ' The path is rebuilt when CheckUdpLogFile requests it or when no path has been set yet.
        If PSRVTCP1.CheckUdpLogFile Or PSRVTCP1.PServUdpLogFile = "" Then
            ' DateString has the form mm-dd-yyyy, so the slices give folder ELS-PSrv-Udp-Log-yyyy,
            ' subfolder mm and file dd.TXT under AppDir.
            xDateX = DateString
            DirName = "ELS-PSrv-Udp-Log-" + Mid(xDateX, 7, 4)
            DirMon = "\" + Mid(xDateX, 1, 2)
            DirDay = "\" + Mid(xDateX, 4, 2) + ".TXT"
            PSRVTCP1.PServUdpLogFile = PSRVTCP1.AppDir + DirName + DirMon + DirDay
            PSRVTCP1.CheckUdpLogFile = False
        End If

        On Error GoTo L2
L0:
        Dim FF As Integer
        ' A new file number is taken on each attempt, because Resume L0 jumps back here after an
        ' error.
        FF = FreeFile()
        state = "(open)"
        FileOpen(FF, PSRVTCP1.PServUdpLogFile, _
        OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        state = "(print)"
        Print(FF, txtCrLf)
        state = "(close)"
        FileClose(FF)
        Return True
L1:
        Exit Function
L2:
        Select Case Err.Number
            ' Error 70 (permission denied) during the open is retried: counter values 1 to 3 each
            ' wait a second and try again, and the fourth failure falls through to the error text.
            Case 70
                If state = "(open)" Then
                    counter += 1
                    If counter < 4 Then
                        Pause(1000)
                        Resume L0
                    End If
                End If
            ' Error 76 (path not found) creates the year folder, then the month folder, and
            ' retries the open. If either MkDirX fails, the function returns False.
            Case 76
                tmpok = PSRV_FCT.MkDirX(PSRVTCP1.AppDir + DirName, errMsg)
                If Not tmpok Then Resume L1
                tmpok = PSRV_FCT.MkDirX(PSRVTCP1.AppDir + _
                DirName + DirMon, errMsg)
                If Not tmpok Then Resume L1
                Resume L0
        End Select
        ' An open failure only builds errMsg and returns False without showing anything. A print
        ' or close failure shows a message box and sets StartUnloadTimer.
        If state = "(open)" Then
            errMsg = USINGX.using2S(PSRVTCP1.lg(25), _
            PSRV_FCT.Format2(CStr(Err.Number), Err.Description), _
            PSRVTCP1.PServUdpLogFile)
        Else
            errMsg = PSRVTCP1.lg(26) + ": " + PSRV_FCT.Format2(CStr(Err.Number), _
                Err.Description) + vbCrLf + _
                state + vbCrLf + PSRVTCP1.PServUdpLogFile
            PSRV_FCT.MsgBoxDbg(errMsg, MsgBoxStyle.Critical, "")

            PSRVTCP1.StartUnloadTimer = True
        End If
        Resume L1
    End Function

    ''' <summary>
    ''' Returns the address text unchanged; no name lookup is done, so the Hostname column shows the
    ''' IP.
    ''' </summary>
    Private Function GetHostName(ByVal ipAddr As String) As String
        Return ipAddr
    End Function

    ''' <summary>
    ''' Picks the IPv4 address to bind. It returns the first one whose text starts with UDP_IPAddr,
    ''' or simply the first one when UDP_IPAddr is empty. If none matches, it falls back to the
    ''' first IPv4 address seen. With no IPv4 address at all it returns "", which makes the bind in
    ''' Listener_Thread fail.
    ''' </summary>
    Private Function GetLocalIP() As String
        Dim nHostEntry As IPHostEntry
        Dim xIpAddress As IPAddress
        Dim myLocalIP As String
        Dim myFirstLocalIP As String = ""

        ' An empty host name makes GetHostEntry resolve the local machine.
        nHostEntry = Dns.GetHostEntry("")
        For Each xIpAddress In nHostEntry.AddressList
            If xIpAddress.AddressFamily = AddressFamily.InterNetwork Then
                myLocalIP = xIpAddress.ToString
                If UDP_IPAddr <> "" Then
                    If InStr(1, myLocalIP, UDP_IPAddr) = 1 Then
                        Return myLocalIP
                    Else
                        If myFirstLocalIP = "" Then myFirstLocalIP = myLocalIP
                    End If
                Else
                    Return myLocalIP
                End If
            End If
        Next
        Return myFirstLocalIP
    End Function

    ''' <summary>
    ''' Sleeps in 10 ms steps and calls DoEvents between them so the UI keeps handling messages.
    ''' msec is cut down to whole steps: 1000 gives 100 steps, and anything under 10 does not wait
    ''' at all.
    ''' </summary>
    Private Sub Pause(ByVal msec As Integer)
        Dim i As Integer


        For i = 1 To msec \ 10
            Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    Private Function Get_TickCount() As Integer
        ' Masking keeps the lower 30 bits, so the result is never negative and wraps from
        ' &H3FFFFFFF back to 0.
        Return My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    ''' <summary>
    ''' Returns the millisecond part for log timestamps. Timer is seconds since midnight, so
    ''' 3723.456 becomes 3723456 and "456" is returned. Less than 100 ms after midnight, the result
    ''' has fewer than three digits.
    ''' </summary>
    Private Function TimerXXX() As String
        Dim s As String

        s = CStr(CInt(DateAndTime.Timer * 1000))
        Return Microsoft.VisualBasic.Right(s, 3)
    End Function

    Public Delegate Sub ChangeStatusLvCallback(ByVal ipaddr As String, _
                                               ByVal status As String, _
                                               ByVal DeviceTypSNr As String)

    ''' <summary>
    ''' Debug-only update of the Status column in the first row that matches both the IP and the
    ''' device string. Only ALIVE_PACKET and OTHER_PACKET change it; other values leave the row as
    ''' it is.
    ''' </summary>
    Private Sub ChangeStatusLv(ByVal ipaddr As String, _
                              ByVal status As String, _
                              ByVal DeviceTypSNr As String)
        Dim item As ListViewItem
        Dim i As Integer


        If UnloadInProgress OrElse Not PSRVTCP1.DO_DEBUGMODE Then Return
        If Me.lvIPData.InvokeRequired Then
            Dim d As New ChangeStatusLvCallback(AddressOf ChangeStatusLv)
            ' Invoke is synchronous, so the listener thread waits here until the row has been
            ' updated on the UI thread.
            Me.Invoke(d, New Object() {ipaddr, status, DeviceTypSNr})
        Else
            For i = 0 To lvIPData.Items.Count - 1
                item = lvIPData.Items(i)
                If item.SubItems(1).Text = ipaddr AndAlso _
                    item.SubItems(3).Text = DeviceTypSNr Then
                    If status = ALIVE_PACKET Then
                        item.SubItems(4).Text = "Alive..."
                        item.SubItems(4).Tag = status
                    ElseIf status = OTHER_PACKET Then
                        item.SubItems(4).Text = "Other..."
                        item.SubItems(4).Tag = status
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ' True when ipaddr has sent this server an alive or event packet: SDATA and RDATA are
    ' passed on to such a device only.
    Private Function IsDeviceAddress(ByVal ipaddr As String) As Boolean
        Dim i As Integer
        ' The lock is needed because the clear key can set ObjArray to Nothing on the UI thread
        ' while the listener reads it. A Return inside the block still releases the lock.
        SyncLock ObjArrayLock
            If ObjArray Is Nothing Then Return False
            For i = 0 To ObjArray.GetUpperBound(0)
                ' Only the IP is compared, not the device string, so any record for that address
                ' with an alive or event time qualifies.
                If ObjArray(i)._1_IP_Address = ipaddr AndAlso _
                    (ObjArray(i)._6_AliveCntTag IsNot Nothing OrElse ObjArray(i)._8_EventCntTag IsNot Nothing) Then Return True
            Next
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' Finds or creates the record keyed by ipaddr and DeviceTypSNr, updates its port, kind and
    ''' times, and keeps the SDATA relay link. An lvIndex of -2 marks the sender as an SDATA client:
    ''' its endpoint goes into ipSendto at its own index, and ClientLvIndex is set to that index. An
    ''' lvIndex of 0 or more links a device record to that client; -1 unlinks. The status "CLS"
    ''' empties the array instead.
    ''' </summary>
    Private Sub AddToObjArray(ByVal Hostname As String, _
                              ByVal ipaddr As String, _
                              ByVal xport As String, ByVal status As String, _
                             ByVal DeviceTypSNr As String, _
                             ByVal lvIndex As Integer)
        Dim i, n As Integer
        Dim aliveDT As Date
        Dim sDataDT As Date
        Dim eventDT As Date
        Dim sItemObj As Object

        ' Once unloading has started, nothing is recorded.
        If UnloadInProgress Then Return
        SyncLock ObjArrayLock
        ' The clear key sends "CLS"; leaving through Exit Sub inside the SyncLock still releases
        ' the lock.
        If status = "CLS" Then
            ObjArray = Nothing
            Exit Sub
        End If
        If ObjArray Is Nothing Then
            n = -1
        Else
            n = ObjArray.GetUpperBound(0)
        End If
        For i = 0 To n
            ' ObjItem is a copy of the structure element, so every change must be written back
            ' with ObjArray(i) = ObjItem before the method leaves.
            ObjItem = ObjArray(i)
            If ObjItem._1_IP_Address = ipaddr AndAlso _
                ObjItem._3_DeviceTypSNr = DeviceTypSNr Then
                ObjItem._2_Port = PSRV_FCT.valI(xport)
                ' An SDATA for an existing record stores the current time, which restarts its
                ' five-second relay window.
                If status = SDATA_PACKET Then
                    ObjItem._4_StatusTag = SDATA_PACKET
                    If ObjItem._A_SDataCntTag IsNot Nothing Then
                        sDataDT = CType(ObjItem._A_SDataCntTag, _
                        Date)
                        Dim DiffSDataCnt As Long = _
                         1 + DateDiff(DateInterval.Second, _
                         sDataDT, Now)
                    End If
                    ObjItem._A_SDataCntTag = Now
                ElseIf status = RDATA_PACKET Then
                    ' The previous kind is read before it is overwritten, so the code can tell
                    ' whether this device answer follows an SDATA.
                    sItemObj = ObjItem._4_StatusTag
                    ObjItem._4_StatusTag = RDATA_PACKET
                    If sItemObj IsNot Nothing Then
                        If CType(sItemObj, _
                        String) = SDATA_PACKET Then
                            sDataDT = CType(ObjItem._A_SDataCntTag, _
                            Date)
                            ' The value is one plus the whole seconds since the SDATA. An SDATA at
                            ' second 0 and an answer at second 4 give 5, which still relays; at
                            ' second 5 the value is 6, which does not.
                            Dim DiffSDataCnt As Long = _
                             1 + DateDiff(DateInterval.Second, _
                             sDataDT, Now)
                            If DiffSDataCnt <= 5 Then
                                ' The own-index check confirms that the record is still linked,
                                ' which holds only when the last call passed an lvIndex of 0 or
                                ' more. ClientLvIndex then becomes the client's index, and the
                                ' listener relays this datagram there.
                                If ObjItem._0_HostnameTag IsNot Nothing Then
                                    If CType(ObjItem._0_HostnameTag, _
                                    Integer) = i Then
                                        If ObjItem._1_IP_AddressTag IsNot Nothing Then _
                                        ClientLvIndex = CType(ObjItem._1_IP_AddressTag, _
                                        Integer)
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf status = ALIVE_PACKET Then
                    ' An alive packet inside the SDATA window keeps the SDATA kind and reuses the
                    ' client index as lvIndex, so the link written below survives. After the
                    ' window it becomes an ordinary alive record.
                    If ObjItem._4_StatusTag = SDATA_PACKET Then
                        sDataDT = CType(ObjItem._A_SDataCntTag, _
                        Date)
                        Dim DiffSDataCnt As Long = _
                         1 + DateDiff(DateInterval.Second, _
                         sDataDT, Now)
                        If DiffSDataCnt <= 5 Then
                            If ObjItem._1_IP_AddressTag IsNot Nothing Then _
                            lvIndex = CType(ObjItem._1_IP_AddressTag, _
                            Integer)
                        Else
                            ObjItem._4_StatusTag = ALIVE_PACKET
                        End If
                    Else
                        ObjItem._4_StatusTag = ALIVE_PACKET
                    End If
                    If ObjItem._6_AliveCntTag IsNot Nothing Then
                        aliveDT = CType(ObjItem._6_AliveCntTag, _
                        Date)
                        Dim DiffAliveCnt As Long = _
                         1 + DateDiff(DateInterval.Second, _
                         aliveDT, Now)
                    End If
                    ObjItem._6_AliveCntTag = Now
                    Select Case Mid(DeviceTypSNr, 1, 2)
                        Case "48", "28", "50", "53", "58", "5C", "71"
                    End Select
                ElseIf status = EVENT_PACKET Then
                    ' Event packets follow the same rule as alive packets: inside the window the
                    ' link is kept, and afterwards the kind becomes EVENT_PACKET.
                    If ObjItem._4_StatusTag = SDATA_PACKET Then
                        sDataDT = CType(ObjItem._A_SDataCntTag, _
                        Date)
                        Dim DiffSDataCnt As Long = _
                         1 + DateDiff(DateInterval.Second, _
                         sDataDT, Now)
                        If DiffSDataCnt <= 5 Then
                            If ObjItem._1_IP_AddressTag IsNot Nothing Then _
                            lvIndex = CType(ObjItem._1_IP_AddressTag, _
                            Integer)
                        Else
                            ObjItem._4_StatusTag = EVENT_PACKET
                        End If
                    Else
                        ObjItem._4_StatusTag = EVENT_PACKET
                    End If
                    If ObjItem._8_EventCntTag IsNot Nothing Then
                        eventDT = CType(ObjItem._8_EventCntTag, _
                        Date)
                        Dim DiffEventCnt As Long = _
                         1 + DateDiff(DateInterval.Second, _
                         eventDT, Now)
                    End If
                    ObjItem._8_EventCntTag = Now
                ElseIf status = OTHER_PACKET Then
                    ObjItem._4_StatusTag = OTHER_PACKET
                End If
                ' Any non-negative lvIndex writes the link, and a negative one clears it. Because
                ' the RDATA branch is called with -1, each SDATA causes at most one relayed
                ' answer.
                If lvIndex >= 0 Then
                    ObjItem._0_HostnameTag = i
                    ObjItem._1_IP_AddressTag = lvIndex
                Else
                    ObjItem._0_HostnameTag = lvIndex
                    ObjItem._1_IP_AddressTag = Nothing
                End If
                ' An lvIndex of -2 records this sender as a client; its endpoint is stored at the
                ' same index as its ObjArray record.
                If lvIndex = -2 Then
                    ipSendto(i).Initialize(ipaddr, xport)
                    ClientLvIndex = i
                End If
                ObjArray(i) = ObjItem
                Exit Sub
            End If
        Next

        ' With no match, a new record is appended at n, and ipSendto is resized to the same upper
        ' bound so both arrays keep equal length.
        n += 1
        ReDim Preserve ObjArray(n)
        ObjArray(n).initialize()
        ObjItem = ObjArray(n)
        With ObjItem
            ._1_IP_Address = ipaddr
            ._2_Port = PSRV_FCT.valI(xport)
            ._3_DeviceTypSNr = DeviceTypSNr
            ' Only ALIVE, EVENT, SDATA and OTHER set a kind here, so a record first seen through
            ' RDATA keeps _4_StatusTag at Nothing.
            If status = ALIVE_PACKET Then
                ._4_StatusTag = ALIVE_PACKET
                ._6_AliveCntTag = Now
            Else
                ._6_AliveCntTag = Nothing
            End If
            If status = EVENT_PACKET Then
                ._4_StatusTag = EVENT_PACKET
                ._8_EventCntTag = Now
            Else
                ._8_EventCntTag = Nothing
            End If
            If status = SDATA_PACKET Then
                ._4_StatusTag = SDATA_PACKET
                ._A_SDataCntTag = Now
            Else
                ._A_SDataCntTag = Nothing
            End If
            If status = OTHER_PACKET Then
                ._4_StatusTag = OTHER_PACKET
            End If
            If lvIndex >= 0 Then
                ._0_HostnameTag = n
                ._1_IP_AddressTag = lvIndex
            Else
                ._0_HostnameTag = lvIndex
                ._1_IP_AddressTag = Nothing
            End If
        End With
        ReDim Preserve ipSendto(n)
        If lvIndex = -2 Then
            ipSendto(n).Initialize(ipaddr, xport)
            ClientLvIndex = n
        End If
        ObjArray(n) = ObjItem
        End SyncLock
    End Sub
    
    Public Delegate Sub AddToLvCallback(ByVal Hostname As String, _
                                        ByVal ipaddr As String, _
                                        ByVal xport As String, _
                                        ByVal status As String, _
                                        ByVal DeviceTypSNr As String)

    ''' <summary>
    ''' Debug-only mirror of the traffic in the list view, with one row per IP and device string and
    ''' the columns added in Load. Columns 6, 8 and 10 hold the counts as Text and the time of the
    ''' previous packet in Tag. The column after each shows the gap formatted by TimeStr60. The
    ''' method re-invokes itself on the UI thread, and "CLS" clears every row.
    ''' </summary>
    Private Sub AddToLv(ByVal Hostname As String, _
                        ByVal ipaddr As String, _
                        ByVal xport As String, ByVal status As String, _
                       ByVal DeviceTypSNr As String)
        Dim i, aliveCnt, eventCnt, sDataCnt As Integer
        Dim aliveDT As Date
        Dim sDataDT As Date
        Dim eventDT As Date
        Dim DiffAliveCnt As Long
        Dim DiffEventCnt As Long
        Dim DiffSDataCnt As Long
        Dim DiffX As Integer

        If UnloadInProgress OrElse Not PSRVTCP1.DO_DEBUGMODE Then Return
        If Me.lvIPData.InvokeRequired Then
            Dim d As New AddToLvCallback(AddressOf AddToLv)
            Me.Invoke(d, New Object() {Hostname, ipaddr, _
            xport, status, DeviceTypSNr})
        Else
            If status = "CLS" Then
                lvIPData.Items.Clear()
                Exit Sub
            End If
            For i = 0 To lvIPData.Items.Count - 1
                itemX = lvIPData.Items(i)
                If itemX.SubItems(1).Text = ipaddr AndAlso _
                itemX.SubItems(3).Text = DeviceTypSNr Then
                    itemX.SubItems(2).Text = xport
                    itemX.SubItems(5).Text = Now.ToString
                    If status = SDATA_PACKET Then
                        itemX.SubItems(4).Text = "SData..."
                        itemX.SubItems(4).Tag = SDATA_PACKET
                        ' The count is parsed back from the cell text, so the cell must always
                        ' hold a plain integer.
                        sDataCnt = CType(itemX.SubItems(10).Text, _
                        Integer)
                        sDataCnt += 1
                        itemX.SubItems(10).Text = CStr(sDataCnt)
                        ' Without an earlier time the gap is 0; otherwise it is one plus the whole
                        ' seconds since the stored time.
                        If itemX.SubItems(10).Tag Is Nothing Then
                            DiffSDataCnt = 0
                        Else
                            sDataDT = CType(itemX.SubItems(10).Tag, _
                            Date)
                            DiffSDataCnt = 1 + DateDiff(DateInterval.Second, _
                            sDataDT, Now)
                        End If
                        itemX.SubItems(10).Tag = Now
                        itemX.SubItems(11).Text = PSRV_FCT.TimeStr60(DiffSDataCnt)
                    ElseIf status = RDATA_PACKET Then
                        itemX.SubItems(4).Text = "RData..."
                        Dim obj As Object = itemX.SubItems(4).Tag
                        itemX.SubItems(4).Tag = RDATA_PACKET
                    ElseIf status = ALIVE_PACKET Then
                        itemX.SubItems(4).Text = "Alive..."
                        ' Alive and event packets leave an SDATA mark in the Tag in place, while
                        ' the Text still shows the newest kind.
                        If CType(itemX.SubItems(4).Tag, _
                        String) <> SDATA_PACKET Then itemX.SubItems(4).Tag = ALIVE_PACKET
                        aliveCnt = CType(itemX.SubItems(6).Text, _
                        Integer)
                        aliveCnt += 1
                        itemX.SubItems(6).Text = CStr(aliveCnt)
                        If itemX.SubItems(6).Tag Is Nothing Then
                            DiffAliveCnt = 0
                        Else
                            aliveDT = CType(itemX.SubItems(6).Tag, _
                            Date)
                            DiffAliveCnt = 1 + DateDiff(DateInterval.Second, _
                            aliveDT, Now)
                        End If
                        itemX.SubItems(6).Tag = Now
                        itemX.SubItems(7).Text = PSRV_FCT.TimeStr60(DiffAliveCnt)
                        ' Sets the allowed gap between alive packets in seconds: 905 for device
                        ' strings starting with one of the listed pairs, 485 for all others. A
                        ' larger gap turns the row red and logs it. For example, 600 seconds since
                        ' the last alive gives 601, which marks a row of another type red but not
                        ' a listed one.
                        Select Case Mid(DeviceTypSNr, 1, 2)
                            Case "48", "28", "50", "53", "58", "5C", "71"
                                DiffX = 905
                            Case Else
                                DiffX = 485
                        End Select
                        If DiffAliveCnt > DiffX Then
                            itemX.ForeColor = Color.Red
                            If PSRVTCP1.DO_DEBUGMODE Then
                                AddToRtb("AliveDiff (" + PSRV_FCT.TimeStr60(DiffAliveCnt) _
                                + ") > " _
                                + PSRV_FCT.TimeStr60(DiffX) + ".!", Color.Red, False)
                            Else
                                AddToRtb(DeviceTypSNr + " / AliveDiff (" + PSRV_FCT.TimeStr60(DiffAliveCnt) _
                                + ") > " _
                                + PSRV_FCT.TimeStr60(DiffX) + ".!", Color.Red, False)
                            End If
                        End If
                    ElseIf status = EVENT_PACKET Then
                        itemX.SubItems(4).Text = "Event..."
                        If CType(itemX.SubItems(4).Tag, _
                        String) <> SDATA_PACKET Then itemX.SubItems(4).Tag = EVENT_PACKET
                        eventCnt = CType(itemX.SubItems(8).Text, _
                        Integer)
                        eventCnt += 1
                        itemX.SubItems(8).Text = CStr(eventCnt)
                        If itemX.SubItems(8).Tag Is Nothing Then
                            DiffEventCnt = 0
                        Else
                            eventDT = CType(itemX.SubItems(8).Tag, _
                            Date)
                            DiffEventCnt = 1 + DateDiff(DateInterval.Second, _
                            eventDT, Now)
                        End If
                        itemX.SubItems(8).Tag = Now
                        itemX.SubItems(9).Text = PSRV_FCT.TimeStr60(DiffEventCnt)
                    ElseIf status = OTHER_PACKET Then
                        itemX.SubItems(4).Text = "Other..."
                        itemX.SubItems(4).Tag = OTHER_PACKET
                    End If

                    Exit Sub
                End If
            Next
            ' No row exists yet, so the twelve cells are added in column order; the index-based
            ' access above depends on this sequence. The packet's own counter starts at 1, the
            ' others at 0, and all gaps at 00:00.
            itemX = lvIPData.Items.Add(Hostname)
            itemX.SubItems.Add(ipaddr)
            itemX.SubItems.Add(xport)
            itemX.SubItems.Add(DeviceTypSNr)
            itemX.SubItems.Add("")
            itemX.SubItems.Add(Now.ToString)
            If status = ALIVE_PACKET Then
                itemX.SubItems(4).Text = "Alive..."
                itemX.SubItems.Add("1")
                itemX.SubItems(4).Tag = ALIVE_PACKET
                itemX.SubItems(6).Tag = Now
            Else
                itemX.SubItems.Add("0")
                itemX.SubItems(6).Tag = Nothing
            End If
            itemX.SubItems.Add("00:00")
            If status = EVENT_PACKET Then
                itemX.SubItems(4).Text = "Event..."
                itemX.SubItems.Add("1")
                itemX.SubItems(4).Tag = EVENT_PACKET
                itemX.SubItems(8).Tag = Now
            Else
                itemX.SubItems.Add("0")
                itemX.SubItems(8).Tag = Nothing
            End If
            itemX.SubItems.Add("00:00")
            If status = SDATA_PACKET Then
                itemX.SubItems(4).Text = "SData..."
                itemX.SubItems.Add("1")
                itemX.SubItems(4).Tag = SDATA_PACKET
                itemX.SubItems(10).Tag = Now
            Else
                itemX.SubItems.Add("0")
                itemX.SubItems(10).Tag = Nothing
            End If
            itemX.SubItems.Add("00:00")
            If status = OTHER_PACKET Then
                itemX.SubItems(4).Text = "Other..."
                itemX.SubItems(4).Tag = OTHER_PACKET
            End If
        End If ' AddToLv
    End Sub

    Public Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As Color, ByVal EnqueueMsg As Boolean)
    ''' <summary>
    ''' Prefixes a timestamp, writes the line to the daily file and appends it in colour to rtb1.
    ''' With EnqueueMsg it also puts the bare text on PSRVTCP1.UdpMessages. Outside debug mode only
    ''' EnqueueMsg lines get through, and during unload nothing does.
    ''' </summary>
    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As Color, _
    Optional ByVal EnqueueMsg As Boolean = False)
        Dim tlen As Integer
        Dim sLen As Integer
        Dim iPos As Integer
        Dim s As String
        Dim s1 As String
        Dim s2 As String

        If UnloadInProgress OrElse (Not PSRVTCP1.DO_DEBUGMODE AndAlso Not EnqueueMsg) Then Return
        ' Called from the listener thread, the call is marshalled synchronously, so the thread
        ' waits until the UI has written the line.
        If Me.rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            ' Through the box that takes the line, whose handle is there from Load on.
            Me.rtb1.Invoke(d, New Object() {txt, SelCol, EnqueueMsg})
        Else
            sLen = Len(rtb1.Text)
            ' Past MAX_TEXTLEN, the text is cut from the start through the first line feed at or
            ' after position CLR_TEXTLEN, so only whole lines are dropped. Without such a line
            ' feed the box is emptied. The box is hidden and made writable for the edit, then
            ' restored.
            If sLen > MAX_TEXTLEN Then
                rtb1.Visible = False
                rtb1.ReadOnly = False
                s = rtb1.Text
                iPos = InStr(CLR_TEXTLEN, s, vbLf, CompareMethod.Text)
                If iPos > 0 Then
                    rtb1.SelectionStart = 0
                    rtb1.SelectionLength = iPos
                    rtb1.SelectedText = ""
                Else
                    rtb1.Text = ""
                End If
                sLen = Len(rtb1.Text)
                rtb1.SelectionStart = sLen
                rtb1.ReadOnly = True
                rtb1.Visible = True
            End If
            s1 = Date.Now.ToString + "::" + TimerXXX() + ": "
            s2 = txt + vbCrLf
            ' The file receives the same timestamped line as the box.
            WriteUdpLogFile(s1 + s2)
            ' Two selections at the end of the text colour the timestamp brown and the message in
            ' SelCol.
            rtb1.SelectionStart = sLen
            rtb1.SelectionColor = Color.Brown
            rtb1.SelectedText = s1
            sLen = Len(rtb1.Text)
            rtb1.SelectionStart = sLen
            rtb1.SelectionColor = SelCol
            rtb1.SelectedText = s2
            If EnqueueMsg Then
                PSRVTCP1.UdpMessages.Enqueue(txt)
            End If
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Builds the 84-byte routing block that the native pack and unpack calls take for device dIdx.
    ''' Byte 0 is the type and 1-4 the serial. Bytes 5-36 hold passwd, 37-40 the timeout, and 41-43
    ''' the ack type, status and encrypted flag. Byte 44 is dev_type and 45 comm_type. Bytes 46-51
    ''' hold dl_password, and 52-83 the shared key taken from 64 hex characters.
    ''' </summary>
    Private Function Build_RoutingInfo(ByVal dIdx As Integer, ByVal IsEncrypted As Boolean, _
                                       ByVal IsAlive As Boolean, ByVal IsAcmRFNM As Boolean, _
                                       Optional ByVal pkt_type As Byte = 0) As Byte()
        Dim xDevice As CONSTS.DeviceType
        Dim passwd As String
        Dim sharedkey64 As String
        Dim dev_timeout As Integer
        Dim dev_type As Byte
        Dim comm_type As Byte
        Dim dl_password As String
        Dim routing_info(83) As Byte
        Dim DL_Counter As Integer
        Dim ack_type As Byte
        Dim status As Byte
        Dim com2_blocked As Byte
        Dim isencrypted2 As Boolean
        Dim dev_typ As Byte
        Dim dev_SNr As Integer
        Dim srcTypeSNr As String

        xDevice = PSRVTCP1.xDevice(dIdx)
        passwd = StringS("0", 64)
        ' An MF5 device uses the RFNM shared key when the traffic belongs to its RFNM address;
        ' every other case uses the device's own key.
        If xDevice.IsMF5Device Then
            If IsAcmRFNM Then
                sharedkey64 = xDevice.ACM_RFNM_SharedKey64
            Else
                sharedkey64 = xDevice.DEV_SharedKey64
            End If
        Else
            sharedkey64 = xDevice.DEV_SharedKey64
        End If
        dev_timeout = 0
        dev_type = 0
        comm_type = 2
        dl_password = "0000FFFF0000"
        ack_type = 0
        status = 0
        com2_blocked = 0
        isencrypted2 = False

        ' An encrypted packet sets ack type and status to 1 and raises the encrypted flag.
        If IsEncrypted Then
            ack_type = 1
            status = 1
            isencrypted2 = True
        End If
        dev_typ = valHexStrB(xDevice.DeviceTyp)
        dev_SNr = valHexStrI(xDevice.DeviceSNr)
        ' For RFNM traffic the type byte is 38 for device types "48"/"28" and 98 otherwise, paired
        ' with the RFNM serial. Otherwise types "2E"/"2F" map to 38, and every other type is its
        ' own hex value with the device serial. The numbers 38 and 98 are decimal literals.
        If IsAcmRFNM Then
            Select Case xDevice.DeviceTyp
                Case "48", "28"
                    dev_typ = 38
                Case Else
                    dev_typ = 98
            End Select
            dev_SNr = valHexStrI(xDevice.ACM_RFNM_SNr)
        Else
            Select Case xDevice.DeviceTyp
                Case "2E", "2F"
                    dev_typ = 38
                Case Else
                    dev_typ = valHexStrB(xDevice.DeviceTyp)
            End Select
            dev_SNr = valHexStrI(xDevice.DeviceSNr)
        End If
        routing_info(0) = dev_typ
        Insert_DeviceSNr(dev_SNr, 1, routing_info)
        Insert_HexAscii(5, 32, passwd, routing_info)
        Insert_Int32LoHi(dev_timeout, 37, routing_info)
        ' With pkt_type 32, the ack, status and encrypted bytes are all zeroed regardless of
        ' IsEncrypted.
        If pkt_type = 32 Then
            routing_info(41) = 0
            routing_info(42) = 0
            routing_info(43) = 0
        Else
            routing_info(41) = ack_type
            routing_info(42) = status
            If isencrypted2 Then
                routing_info(43) = 1
            Else
                routing_info(43) = 0
            End If
        End If
        routing_info(44) = dev_type
        routing_info(45) = comm_type
        Insert_HexAscii(46, 6, dl_password, routing_info)
        Insert_HexAscii(52, 32, sharedkey64, routing_info)

        Return routing_info

    End Function

    ' At this point the DeviceSNr is coded in HEX / Little Endian !!!
    Private Function PackPacket(ByVal dIdx As Integer, ByVal bCmd As Byte, _
                                      ByVal sendDataHex As String, _
                                      ByVal IsEncrypted As Boolean, _
                                      ByRef sendDataHexX As String, _
                                      ByVal IsAcmRFNM As Boolean, _
                                      ByVal pkt_counter As Integer) As Integer
        ' 256-byte output buffer for the native packer; the packed length it returns must fit in
        ' it.
        Dim buf(255) As Byte
        Dim packet() As Byte
        Dim data() As Byte
        Dim dst() As Byte
        Dim dst_count() As Byte
        Dim routing_info() As Byte
        Dim pkt_cur_dt As Long
        Dim packet_len As Integer
        Dim data_len As Integer
        Dim pkt_subcounter As Integer = 0
        Dim pkt_ratime As Byte = 20
        Dim pkt_type As Byte

        ' Builds the inner packet as command byte, length byte and data. DIALOGS_packPacket4 wraps
        ' it with routing info, time, counter and destination into buf, and a positive length
        ' comes back as hex in sendDataHexX. Example from Send_Logout: "FF" plus eight zeros is 5
        ' data bytes, so the inner packet is AC 05 FF 00 00 00 00.
        data = HexAsciiToByteArray(sendDataHex)
        If IsEncrypted Then
            pkt_type = 5
        Else
            pkt_type = 0
        End If
        data_len = sendDataHex.Length \ 2

        ReDim packet(data_len + 1)
        packet(0) = bCmd
        ' The length byte holds data_len And &HFF; for example, 5 data bytes give 05.
        packet(1) = data_len And &HFF
        Insert_BufArray(2, data_len, data, packet)
        routing_info = Build_RoutingInfo(dIdx, IsEncrypted, False, IsAcmRFNM, pkt_type)

        ' Destination block: byte 0 is 1, and bytes 1-4 hold ANLAGEN_NR read as hex.
        ReDim dst(4)
        dst(0) = 1
        Insert_DeviceSNr(valHexStrI(CType(ANLAGEN_NR, _
        String)), 1, dst)
        ' The current UTC time goes into the packet and is logged back in readable form after a
        ' successful pack.
        pkt_cur_dt = Set_DateTimeS_1970(DateTime.UtcNow)
        packet_len = DECLARES.DIALOGS_packPacket4 _
            (buf(0), buf.Length, routing_info(0), _
             pkt_cur_dt, pkt_counter, pkt_subcounter, pkt_ratime, pkt_type, _
             packet(0), packet.Length, dst(0))
        ' A zero or negative length leaves sendDataHexX unchanged; Send_Logout treats only a
        ' negative result as failure.
        If packet_len > 0 Then
            Dim pkt_dts As String = Get_CurrentDateTimeS_1970(pkt_cur_dt)
            Me.AddToRtb("pkt_cur_dt = " + pkt_dts + " / pkt_counter = " + CStr(pkt_counter) + " / pkt_subcounter = 0", Color.DarkGreen, False)
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 0 To packet_len - 1
                sb.Append(hex0(buf(i), 2))
            Next
            sendDataHexX = sb.ToString
        End If

        Return packet_len
    End Function
    Private Function UnpackPacket(ByVal dIdx As Integer, ByVal recvDataHexX As String, _
                                        ByVal IsEncrypted As Boolean, ByRef recvDataHex As String, _
                                        ByVal IsAlive As Boolean, ByVal IsAcmRFNM As Boolean) As Integer

        ' Reverses PackPacket for a received datagram. The hex is loaded into a 256-byte buffer,
        ' and DIALOGS_unpackPacket4 writes the inner packet into packet and the time and counters
        ' into usr_passwd. The function returns k, the inner length; on k > 0 the inner packet
        ' comes back as hex in recvDataHex. For k = 0, recvDataHex keeps whatever the caller set,
        ' which the handlers then reject by length.
        Dim buf(255) As Byte
        Dim packet(255) As Byte
        Dim usr_passwd(23) As Byte
        Dim dst(4) As Byte
        Dim routing_info() As Byte
        Dim i, k As Integer
        Dim sDT As String
        Dim pkt_cur_dt As Long
        Dim pkt_rtime As Integer
        Dim pkt_counter As Integer
        Dim pkt_subcounter As Integer
        Dim packet_len As Integer
        Dim recv_len As Integer
        Dim sv As String

        routing_info = Build_RoutingInfo(dIdx, IsEncrypted, IsAlive, IsAcmRFNM)
        dst(0) = 1
        Insert_DeviceSNr(PSRVTCP1.ANLAGEN_NR, 1, dst)
        pkt_cur_dt = Set_DateTimeS_1970(DateTime.UtcNow)
        ' The native call is offered the packet buffer minus six bytes as room for the inner
        ' packet.
        packet_len = packet.Length - 6
        recv_len = recvDataHexX.Length \ 2
        Insert_HexAscii(0, recv_len, recvDataHexX, buf)
        k = DECLARES.DIALOGS_unpackPacket4 _
           (packet(0), packet_len, buf(0), recv_len, routing_info(0), _
            pkt_cur_dt, pkt_rtime, dst(0), usr_passwd(0))
        If k > 0 Then
            sv = ""
            ' Bytes 0-7 hold the packet time little-endian, so reading them from 7 down to 0
            ' builds the big-endian hex that valHexStrL parses. Bytes 8-11 give the counter and
            ' 12-15 the subcounter the same way; for example, bytes 01 00 00 00 read as 00000001,
            ' which is 1.
            For i = 7 To 0 Step -1
                sv += hex0(usr_passwd(i), 2)
            Next
            pkt_cur_dt = valHexStrL(sv)
            sDT = Get_CurrentDateTimeS_1970(pkt_cur_dt)
            sv = ""
            For i = 11 To 8 Step -1
                sv += hex0(usr_passwd(i), 2)
            Next
            pkt_counter = valHexStrI(sv)
            sv = ""
            For i = 15 To 12 Step -1
                sv += hex0(usr_passwd(i), 2)
            Next
            pkt_subcounter = valHexStrI(sv)
            Me.AddToRtb("pkt_cur_dt = " + sDT + " / pkt_counter = " _
            + CStr(pkt_counter) + " / pkt_subcounter = " _
            + CStr(pkt_subcounter), Color.DarkGreen, False)

            Dim sb As New System.Text.StringBuilder
            For i = 0 To k - 1
                sb.Append(hex0(packet(i), 2))
            Next
            recvDataHex = sb.ToString

        End If

        Return k
    End Function

    ''' <summary>
    ''' Logs a hex string and sends it as one datagram through the listening socket. It returns True
    ''' on success, and also on an error during unload, so shutdown reports no failures. Other
    ''' errors are logged, followed by a 600 ms sleep, and return False. A malformed IP or port text
    ''' raises a non-socket exception, which the second handler catches.
    ''' </summary>
    Private Function Send_CommandData(ByVal CmdDesc As String, _
                                      ByVal IPAddr As String, ByVal IPPort As String, _
                                      ByVal sendDataHex As String) As Boolean
        Dim sendDataBytes() As Byte
        Dim RemoteEndPoint As IPEndPoint

        Me.AddToRtb("Sending " + CmdDesc + " to " + IPAddr + _
                " / Port: " + IPPort, Color.DarkViolet, False)
        Me.AddToRtb("Data: " + sendDataHex, Color.DarkViolet, False)
        Try
            RemoteEndPoint = New IPEndPoint(IPAddress.Parse(IPAddr), _
                CInt(IPPort))
            sendDataBytes = PSRV_FCT.HexAsciiToByteArray(sendDataHex)
            listSocket.Send(sendDataBytes, sendDataBytes.Length, RemoteEndPoint)
        Catch ex As SocketException
            If UnloadInProgress Then
                Send_CommandData = True
            Else
                AddToRtb("Send_CommandData - Error: " + CStr(ex.ErrorCode) + " - " + ex.Message, Color.DarkViolet, False)
                Thread.Sleep(600)
                Send_CommandData = False
            End If
            Exit Function
        Catch ex As Exception
            If UnloadInProgress Then
                Send_CommandData = True
            Else
                AddToRtb("Send_CommandData - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, False)
                Thread.Sleep(600)
                Send_CommandData = False
            End If
            Exit Function
        Finally
            ' Finally runs on every exit, including the Exit Function inside the handlers.
            RemoteEndPoint = Nothing
        End Try
        Send_CommandData = True
    End Function

    ''' <summary>
    ''' Sends an encrypted logout to a device whose alive packet was accepted. The counter is the DL
    ''' counter stored by Handle_IPAliveData plus one, taken from the RFNM or the device counter
    ''' according to IsAcmRFNM. The stored counter is not advanced here; the next alive packet sets
    ''' it again.
    ''' </summary>
    Private Function Send_Logout(ByVal dIdx As Integer, _
                                    ByVal IPAddr As String, ByVal IPPort As String, _
                                    ByVal srcTypSNr As String, ByVal IsAcmRFNM As Boolean) As Boolean
        Dim xDevice As CONSTS.DeviceType
        Dim sendDataHex As String
        Dim sendDataHexX As String
        Dim pkt_counter As Integer

        xDevice = PSRVTCP1.xDevice(dIdx)
        sendDataHex = "FF" + StringS("0", 8)
        sendDataHexX = ""
        If IsAcmRFNM Then
            pkt_counter = xDevice.RFNM_DL_Counter
        Else
            pkt_counter = xDevice.XDEV_DL_Counter
        End If
        pkt_counter += 1
        If PackPacket(dIdx, DC_CMD_LOGOUT, sendDataHex, True, sendDataHexX, IsAcmRFNM, pkt_counter) < 0 Then
            DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                "PackPacket error in Send_Logout packet", True)
            Return False
        End If
        If Not Send_CommandData("LOGOUT", IPAddr, IPPort, _
            sendDataHexX) Then
            Return False
        End If
        Return True
    End Function

    Private Function Send_BelbeZa(ByVal IPAddr As String, ByVal IPPort As String, _
                                   ByVal dstTypSNr As String, ByVal srcTypSNr As String, _
                                   ByVal xdata As String) As Boolean
        Dim sendDataHexX As String
        Dim sendDataHex As String
        Dim ipFct As New IP_FCT
        Dim to10 As String
        Dim toX44 As String
        Dim lineNr As Integer

        to10 = hex0(83, 2) + hex0(68, 2) + hex0(65, 2) + hex0(84, 2) + hex0(65, 2)
        toX44 = ipFct.IpToString4Hex(IPAddr)
        to10 += toX44
        toX44 = hex0(valI(IPPort), 4)
        to10 += toX44
        sendDataHex = to10 + xdata
        ipFct = Nothing
        lineNr = 47140 + PSRVTCP1.xLineNr
        If Not Send_CommandData("ITT-DataRequest", _
                                PSRVTCP1.PServIP, CStr(lineNr), sendDataHex) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Validates and stores one alive packet. Check_IPConnection supplies dIdx and whether the RFNM
    ''' address sent the packet. The device must be active, the sender string must match, and the
    ''' unpacked packet must be at least 30 bytes, with command 97 and a length byte equal to its
    ''' size minus 2. Selected fields are rebuilt into a 32-byte event ending in "AM" for
    ''' PutIntoTcpEventDat. Returns dIdx when stored, otherwise 0.
    ''' </summary>
    Private Function Handle_IPAliveData(ByVal IPAddr As String, _
                                        ByVal IPPort As String, _
                                        ByVal srcTypSNr As String, _
                                        ByVal recvHexDataX As String, _
                                        ByVal IsEncrypted As Boolean,
                                        ByRef IsAcmRFNM As Boolean,
                                        ByRef WriteToListenerLogfile As Boolean) As Integer


        Dim RetVal As Integer = 0
        Dim RetIndex As Integer
        Dim xD As PSTCP_ER.TcpEventType
        Dim recvHexData As String
        Dim xDevice As CONSTS.DeviceType
        Dim dIdx As Integer
        Dim DeviceTypSNr As String
        Dim bufSize As Integer
        Dim xdata As String
        Dim xCmd As String
        Dim m As String
        Dim pkt_cnt As Integer
        Dim pkt_cnt_OMA As Integer
        Dim pkt_cnt_OSA As Integer
        Dim pkt_cnt_CmdCode As Integer
        Dim pkt_cnt_SerialNr As Long
        Dim bufAnlNrX As String
        Dim ipAddrHex As String
        Dim i, i1 As Integer

        ' A 0 dIdx means no device matched; Check_IPConnection has already printed the reason.
        If Not Check_IPConnection(IPAddr, IPPort, srcTypSNr, dIdx, True, IsAcmRFNM, WriteToListenerLogfile) Then Return RetVal
        ReDim xD.xevent(31)
        xDevice = PSRVTCP1.xDevice(dIdx)
        With xDevice
            ' Inactive devices, with AkStatus False, are ignored without a message.
            If Not .AkStatus Then Return RetVal
            If .IsMF5Device Then
                If IsAcmRFNM Then
                    DeviceTypSNr = srcTypSNr
                Else
                    DeviceTypSNr = .DeviceTyp + .DeviceSNr
                End If
            Else
                ' For types "2E"/"2F", a sender string made of "26" and the device serial gets the
                ' device type as prefix, so it matches below. For example, type "2F" with serial
                ' "00000001" turns "2600000001" into "2F00000001". srcTypSNr is ByVal, so the
                ' caller's copy is unchanged.
                Select Case .DeviceTyp
                    Case "2E", "2F"
                        If srcTypSNr = "26" + .DeviceSNr Then
                            Mid(srcTypSNr, 1, 2) = .DeviceTyp
                        End If
                    Case Else
                End Select
                DeviceTypSNr = .DeviceTyp + .DeviceSNr
            End If
            ' Among these mismatch reports, only the <102> and <103> serial errors raise the
            ' listener log flag.
            If DeviceTypSNr <> srcTypSNr Then
                If Not PSRVTCP1.xDevice(dIdx).IsMF5Device Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "Device error in received alive packet", False)
                ElseIf .ACM_RFNM_SNr = "" Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "<102> Device serial number error in received alive packet", False)
                    WriteToListenerLogfile = True
                Else
                    Select Case .DeviceTyp
                        Case "48", "28"
                            m = "26"
                        Case Else
                            m = "62"
                    End Select
                    If m + .ACM_RFNM_SNr <> srcTypSNr Then
                        DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                            "<103> Device serial number error in received alive packet", False)
                        WriteToListenerLogfile = True
                    Else
                        DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                            "Unknown error in received alive packet", False)
                    End If
                End If
                Return RetVal
            End If
            recvHexData = ""
            RetIndex = UnpackPacket(dIdx, recvHexDataX, IsEncrypted, _
                recvHexData, True, IsAcmRFNM)
            ' Only a negative result counts as an unpack error and is always shown; a zero-length
            ' result fails the size check below.
            If RetIndex < 0 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                    srcTypSNr, _
                    "UnpackPacket error in received alive packet", True)
                Return RetVal
            End If
            ' bufSize counts bytes, at two hex characters per byte.
            bufSize = recvHexData.Length \ 2
            If bufSize < 30 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, _
                     USINGX.using1I("Length error (#) in received alive packet", bufSize), False)
                Return RetVal
            End If
            xCmd = Mid(recvHexData, 1, 2)
            If valHexStrI(xCmd) <> 97 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, _
                     USINGX.using1S("Command error (#) in received alive packet", xCmd), False)
                Return RetVal
            End If
            pkt_cnt_CmdCode = valHexStrI(Mid(recvHexData, 3, 2))
            ' Byte 1 must equal the byte count after the command and length bytes; a 150-byte
            ' packet needs 148 there.
            If pkt_cnt_CmdCode <> bufSize - 2 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using2I("Length error (#/#) in received alive packet", pkt_cnt_CmdCode, bufSize - 2), False)
                Return RetVal
            End If
            ipAddrHex = IpToString4Hex(IPAddr)
            ' xdata starts after the command and length bytes, so a position p in it is byte 2 +
            ' (p-1)/2 of the packet; position 101 is byte 52.
            xdata = Mid(recvHexData, 5)
            pkt_cnt_OMA = valH8ILoHi(Mid(xdata, 101, 8))
            bufAnlNrX = Mid(xdata, 125, 8)
            pkt_cnt_SerialNr = valHexStrLoHiL(Mid(xdata, 211, 8))
            pkt_cnt_OSA = valH8ILoHi(Mid(xdata, 227, 8))
            pkt_cnt = valH8ILoHi(Mid(xdata, 235, 8))
            Dim DeviceSignOn As String = Mid(xdata, 259, 42)
            Dim ack_type As Byte = valHexStrB(Mid(xdata, 301, 2))
            Dim status As Byte = valHexStrB(Mid(xdata, 303, 2))
            ' The OMA counter is stored as the DL counter of the device or of its RFNM address,
            ' and Send_Logout adds one to it. xCmd marks the event record as RFNM ("01") or device
            ' ("00").
            If IsAcmRFNM Then
                PSRVTCP1.xDevice(dIdx).RFNM_DL_Counter = pkt_cnt_OMA
                xCmd = "01"
            Else
                PSRVTCP1.xDevice(dIdx).XDEV_DL_Counter = pkt_cnt_OMA
                xCmd = "00"
            End If
            Dim xDevTypCode As String = Mid(DeviceSignOn, 1, 4)
            ' With the IP hex taken as eight characters, the fields add up to 60 hex characters:
            ' sender 10, xCmd 2, "00" 2, bufAnlNrX 8, IP 8, OMA 8, OSA 4, counter 4, type code 4,
            ' ack type 2 and serial 8. The loop turns them into xevent(0) to xevent(29).
            xdata = srcTypSNr + xCmd + "00" + bufAnlNrX + ipAddrHex + hex0(pkt_cnt_OMA, 8) + hex0(pkt_cnt_OSA, 4) + _
                hex0(pkt_cnt, 4) + xDevTypCode + hex0(ack_type, 2) + hex0L(pkt_cnt_SerialNr, 8)
            For i = 1 To 59 Step 2
                xD.xevent(i1) = valHexStrB(Mid(xdata, i, 2))
                i1 += 1
            Next
            ' Bytes 30 and 31 are set to "A" and "M"; event records also end in "M", with "R"
            ' before it for RFNM.
            xD.xevent(30) = Asc("A")
            xD.xevent(31) = Asc("M")
            ' A result of 0 means stored and makes the function return dIdx, and 3 asks the
            ' listener to stop; every other result returns 0.
            RetIndex = PSTCP_ER.PutIntoTcpEventDat(xD, True)
            If RetIndex = 0 Then
                RetVal = dIdx
            ElseIf RetIndex = 3 Then
                UDP_StopListenerRequest = True
            End If
        End With

        Return RetVal

    End Function

    ''' <summary>
    ''' Validates one event packet and stores each event it carries. The checks mirror
    ''' Handle_IPAliveData but expect command 96. Command 223 from a type "2F" device is returned
    ''' unchanged so the listener can forward the dialog with Send_BelbeZa. Every other path returns
    ''' -1, whether or not events were stored, and the unpacked hex goes back to the caller through
    ''' recvHexData.
    ''' </summary>
    Private Function Handle_IPData(ByVal IPAddr As String, _
                                   ByVal IPPort As String, _
                                   ByVal srcTypSNr As String, _
                                   ByVal recvHexDataX As String, _
                                   ByRef recvHexData As String, _
                                   ByVal IsEncrypted As Boolean) As Integer

        Dim RetVal As Integer = -1
        Dim RetIndex As Integer
        Dim xD As PSTCP_ER.TcpEventType
        Dim xDevice As CONSTS.DeviceType
        Dim dIdx As Integer
        Dim DeviceTypSNr As String
        Dim bufSize As Integer
        Dim xdata As String
        Dim i, i1 As Integer
        Dim m As String
        Dim xCmd As String
        Dim pkt_cnt As Integer
        Dim pkt_cnt_OMA As Integer
        Dim pkt_cnt_SerialNr As Integer
        Dim pkt_cnt_OSA As Integer
        Dim pkt_cnt_CmdCode As Integer
        Dim bufAnlNrX As String
        Dim loopCnt As Integer
        Dim ll, xSno As Integer
        Dim IsAcmRFNM As Boolean
        Dim WriteToListenerLogfile As Boolean

        If Not Check_IPConnection(IPAddr, IPPort, srcTypSNr, dIdx, False, IsAcmRFNM, WriteToListenerLogfile) Then Return RetVal
        ReDim xD.xevent(31)
        xDevice = PSRVTCP1.xDevice(dIdx)
        With xDevice
            If Not .AkStatus Then Return RetVal
            If .IsMF5Device Then
                If IsAcmRFNM Then
                    DeviceTypSNr = srcTypSNr
                Else
                    DeviceTypSNr = .DeviceTyp + .DeviceSNr
                End If
            Else
                Select Case .DeviceTyp
                    Case "2E", "2F"
                        If srcTypSNr = "26" + .DeviceSNr Then
                            Mid(srcTypSNr, 1, 2) = .DeviceTyp
                        End If
                    Case Else
                End Select
                DeviceTypSNr = .DeviceTyp + .DeviceSNr
            End If
            If DeviceTypSNr <> srcTypSNr Then
                If Not PSRVTCP1.xDevice(dIdx).IsMF5Device Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "Device error in received event packet", False)
                ElseIf .ACM_RFNM_SNr = "" Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "<202> Device serial number error in received event packet", False)
                Else
                    Select Case .DeviceTyp
                        Case "48", "28"
                            m = "26"
                        Case Else
                            m = "62"
                    End Select
                    If m + .ACM_RFNM_SNr <> srcTypSNr Then
                        DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                            "<203> Device serial number error in received event packet", False)
                    End If
                End If
                Return RetVal
            End If
            ' recvHexData is ByRef, so the caller sees the unpacked hex even when a later check
            ' rejects the packet.
            RetIndex = UnpackPacket(dIdx, recvHexDataX, IsEncrypted, _
                recvHexData, False, IsAcmRFNM)
            If RetIndex < 0 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                    srcTypSNr, _
                    "UnpackPacket error in received event packet", True)
                Return RetVal
            End If
            bufSize = recvHexData.Length \ 2
            If bufSize < 30 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, _
                     USINGX.using1I("Length error (#) in received event packet", bufSize), False)
                Return RetVal
            End If
            Dim xCmdCode As Integer = valHexStrI(Mid(recvHexData, 1, 2))
            If xCmdCode <> 96 Then
                If xCmdCode = 223 AndAlso .DeviceTyp = "2F" Then
                    AddToRtb("ITT Data request received: " + recvHexData, Color.DarkGreen, False)
                    Return xCmdCode
                End If
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using1S("Command error (#) in received event packet", _
                     Mid(recvHexData, 1, 2)), False)
                Return RetVal
            End If
            pkt_cnt_CmdCode = valHexStrI(Mid(recvHexData, 3, 2))
            If pkt_cnt_CmdCode <> bufSize - 2 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using2I("Length error (#/#) in received event packet", pkt_cnt_CmdCode, bufSize - 2), False)
                Return RetVal
            End If
            ' Here bufAnlNrX carries the sender IP as hex, which is appended to every event
            ' record.
            bufAnlNrX = IpToString4Hex(IPAddr)
            ' Header after command and length: OMA at bytes 2-5, OSA at 6-9, serial at 10-11 and
            ' event count at 12-15. Events start at byte 16, which is hex position 33.
            pkt_cnt_OMA = valH8ILoHi(Mid(recvHexData, 5, 8))

            pkt_cnt_OSA = valH8ILoHi(Mid(recvHexData, 13, 8))
            pkt_cnt_SerialNr = valH4LoHi(Mid(recvHexData, 21, 4))

            Dim pkt_XCount As Integer = valH8ILoHi(Mid(recvHexData, 25, 8))

            i1 = 33
            loopCnt = pkt_cnt_OSA
            ' Each event is 14 bytes, or 28 hex characters, and loopCnt numbers the events upward
            ' from OSA. For example, count 2 with OSA 10 reads events at positions 33 and 61 and
            ' numbers them 10 and 11. Each record is read as 31 byte pairs into xevent(0) to
            ' xevent(30). "M" then goes into byte 31, and for RFNM "R" overwrites byte 30.
            For ll = 1 To pkt_XCount
                xdata = srcTypSNr + Mid(recvHexData, i1, 28) + _
                hex0(loopCnt, 8) + hex0(pkt_cnt_SerialNr, 4) + bufAnlNrX + StringS("0", 4)
                i1 += 28
                i = 0
                For xSno = 1 To 61 Step 2
                    xD.xevent(i) = valHexStrB(Mid(xdata, xSno, 2))
                    i += 1
                Next
                xD.xevent(i) = Asc("M")
                If IsAcmRFNM Then xD.xevent(i - 1) = Asc("R")
                RetIndex = PSTCP_ER.PutIntoTcpEventDat(xD, False)
                ' Any result other than 0 ends the loop, so later events of the packet are not
                ' stored. A result of 3 also requests a listener stop.
                If RetIndex <> 0 AndAlso RetIndex <> 3 Then Exit For
                If RetIndex = 3 Then
                    UDP_StopListenerRequest = True
                    Exit For
                End If
                loopCnt += 1
            Next
        End With

        Return RetVal

    End Function

    ''' <summary>
    ''' Validates a reply to a command sent from here, such as the logout acknowledgement. After the
    ''' same device and unpack checks as the other handlers, the packet must be at least 3 bytes,
    ''' start with bCmd, carry a length byte equal to its size minus 2, and have 0 in status byte 2.
    ''' Returns True only when every check passes.
    ''' </summary>
    Private Function Handle_IPOtherData(ByVal IPAddr As String, _
                                        ByVal IPPort As String, _
                                        ByVal srcTypSNr As String, _
                                        ByVal recvHexDataX As String, _
                                        ByVal IsEncrypted As Boolean, _
                                        ByVal bCmd As Byte) As Boolean

        Dim xDevice As CONSTS.DeviceType
        Dim recvHexData As String
        Dim RetVal As Integer
        Dim DeviceTypSNr As String
        Dim dIdx As Integer
        Dim bufSize As Integer
        Dim pkt_cnt_CmdCode As Integer
        Dim m As String
        Dim WriteToListenerLogfile As Boolean
        Dim IsAcmRFNM As Boolean

        If Not Check_IPConnection(IPAddr, IPPort, srcTypSNr, dIdx, False, IsAcmRFNM, WriteToListenerLogfile) Then Return False
        xDevice = PSRVTCP1.xDevice(dIdx)
        With xDevice
            If Not .AkStatus Then Return False
            If .IsMF5Device Then
                If IsAcmRFNM Then
                    DeviceTypSNr = srcTypSNr
                Else
                    DeviceTypSNr = .DeviceTyp + .DeviceSNr
                End If
            Else
                Select Case .DeviceTyp
                    Case "2E", "2F"
                        If srcTypSNr = "26" + .DeviceSNr Then
                            Mid(srcTypSNr, 1, 2) = .DeviceTyp
                        End If
                    Case Else
                End Select
                DeviceTypSNr = .DeviceTyp + .DeviceSNr
            End If
            If DeviceTypSNr <> srcTypSNr Then
                If Not PSRVTCP1.xDevice(dIdx).IsMF5Device Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "Device error in received other packet", False)
                ElseIf .ACM_RFNM_SNr = "" Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                        "<202> Device serial number error in received other packet", False)
                Else
                    Select Case .DeviceTyp
                        Case "48", "28"
                            m = "26"
                        Case Else
                            m = "62"
                    End Select
                    If m + .ACM_RFNM_SNr <> srcTypSNr Then
                        DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, _
                            "<203> Device serial number error in received other packet", False)
                    End If
                End If
                Return False
            End If
            recvHexData = ""
            RetVal = UnpackPacket(dIdx, recvHexDataX, IsEncrypted, _
                recvHexData, False, IsAcmRFNM)
            If RetVal < 0 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                    srcTypSNr, _
                    "UnpackPacket error in received other packet", True)
                Return False
            End If
            bufSize = recvHexData.Length \ 2
            If bufSize < 3 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, _
                     USINGX.using1I("Length error (#) in received other packet", bufSize), False)
                Return False
            End If
            If valHexStrI(Mid(recvHexData, 1, 2)) <> bCmd Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using1S("Command error (#) in received other packet", _
                     Mid(recvHexData, 1, 2)), False)
                Return False
            End If
            pkt_cnt_CmdCode = valHexStrI(Mid(recvHexData, 3, 2))
            If pkt_cnt_CmdCode <> bufSize - 2 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using2I("Length error (#/#) in received other packet", pkt_cnt_CmdCode, bufSize - 2), False)
                Return False
            End If

            If valHexStrI(Mid(recvHexData, 5, 2)) <> 0 Then
                DisplayIPErrMsg(IPAddr, IPPort, _
                     srcTypSNr, USINGX.using1S("Status error (#) in received other packet", _
                     Mid(recvHexData, 5, 2)), False)
                Return False
            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Looks up the sender among PSRVTCP1.xDevice(1 to LineDeviceCount), considering only MF5 and
    ''' MF7 entries whose IPAddr equals the sender's. An MF5 entry matches by its RFNM string, which
    ''' sets IsAcmRFNM, or by type plus serial. The RFNM string is "26" for types "48"/"28",
    ''' otherwise "62", followed by ACM_RFNM_SNr. Types "2E"/"2F" also accept a "26" prefix. dIdx is
    ''' the 1-based index, or stays 0 and False is returned.
    ''' </summary>
    Private Function Check_IPConnection(ByVal IPAddr As String, ByVal IPPort As String, _
                                        ByVal srcTypSNr As String, ByRef dIdx As Integer, _
                                        ByVal IsAlive As Boolean, _
                                        ByRef IsAcmRFNM As Boolean, _
                                        ByRef WriteToListenerLogfile As Boolean) As Boolean
        Dim n As Integer
        Dim xDevice As CONSTS.DeviceType
        Dim m As String
        Dim DeviceTypSNr As String
        Dim wrongSharedKey As Boolean
        Dim devSNrErr As Boolean

        dIdx = 0
        IsAcmRFNM = False
        For n = 1 To PSRVTCP1.LineDeviceCount
            xDevice = PSRVTCP1.xDevice(n)
            If xDevice.IsMF5Device OrElse xDevice.IsMF7Device Then
                If xDevice.IPAddr = IPAddr Then
                    ' devSNrErr records that the IP was known, so a failed match is reported as a
                    ' serial error rather than as an unknown address.
                    devSNrErr = True
                    ' An RFNM shared key that is not exactly 64 characters stops the search at
                    ' once, even if a later entry would match; Build_RoutingInfo copies this key
                    ' as 32 bytes.
                    If xDevice.ACM_RFNM_SharedKey64.Length <> 64 Then
                        wrongSharedKey = True
                        Exit For
                    End If
                    ' The alive and non-alive branches test the same strings in the same order:
                    ' the RFNM string first for MF5, then type plus serial.
                    If IsAlive Then
                        If xDevice.IsMF5Device Then
                            Select Case xDevice.DeviceTyp
                                Case "48", "28"
                                    m = "26"
                                Case Else
                                    m = "62"
                            End Select

                            DeviceTypSNr = m + xDevice.ACM_RFNM_SNr
                            If DeviceTypSNr = srcTypSNr Then
                                dIdx = n
                                IsAcmRFNM = True
                                Exit For
                            End If
                            DeviceTypSNr = xDevice.DeviceTyp + xDevice.DeviceSNr
                            If DeviceTypSNr = srcTypSNr Then
                                dIdx = n
                                Exit For
                            End If
                        Else
                            Select Case xDevice.DeviceTyp
                                Case "2E", "2F"
                                    If srcTypSNr = "26" + xDevice.DeviceSNr Then
                                        Mid(srcTypSNr, 1, 2) = xDevice.DeviceTyp
                                    End If
                                Case Else
                            End Select
                            DeviceTypSNr = xDevice.DeviceTyp + xDevice.DeviceSNr
                            If DeviceTypSNr = srcTypSNr Then
                                dIdx = n
                                Exit For
                            End If
                        End If
                    Else
                        If xDevice.IsMF5Device Then
                            Select Case xDevice.DeviceTyp
                                Case "48", "28"
                                    m = "26"
                                Case Else
                                    m = "62"
                            End Select

                            DeviceTypSNr = m + xDevice.ACM_RFNM_SNr
                            If DeviceTypSNr = srcTypSNr Then
                                IsAcmRFNM = True
                                dIdx = n
                                Exit For
                            End If
                        End If
                        DeviceTypSNr = xDevice.DeviceTyp + xDevice.DeviceSNr
                        Select Case xDevice.DeviceTyp
                            Case "2E", "2F"
                                If srcTypSNr = "26" + xDevice.DeviceSNr Then
                                    Mid(srcTypSNr, 1, 2) = xDevice.DeviceTyp
                                End If
                            Case Else
                        End Select
                        If DeviceTypSNr = srcTypSNr Then
                            dIdx = n
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        ' The reasons are tested in order: missing key, known IP without a matching serial,
        ' unknown IP. For alive packets the listener log flag is set in every case except the
        ' missing key.
        If dIdx = 0 Then
            If wrongSharedKey Then
                m = vbTab + "Verbindung wird ignoriert.! (Shared-Key nicht gesetzt)"
            ElseIf devSNrErr Then
                If IsAlive Then
                    m = "<101> Device serial number error in received alive packet"
                    WriteToListenerLogfile = True
                Else
                    m = "<201> Device serial number error in received event packet"
                End If
            Else
                m = vbTab + "Verbindung wird ignoriert.! (Unbekannte IP-Adresse)"
                If IsAlive Then
                    WriteToListenerLogfile = True
                End If
            End If

            DisplayIPErrMsg(IPAddr, IPPort, _
                srcTypSNr, m, False)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Records an unmatched alive packet in the INI-style file. A section named by the sender
    ''' string holds time, IP, line, port, destination, encryption flag and the full datagram hex.
    ''' Sender strings starting with "26" or "62" also get a section named by the IP that points
    ''' back to them. IPPort is this listener's own port, not the sender's.
    ''' </summary>
    Private Sub Write_UDPListenerLogfile(ByVal IPAddr As String, _
    ByVal srcTypSNr As String, ByVal dstTypSNr As String, _
    ByVal IsEncrypted As Boolean, ByVal recvHex2 As String)

        If UdpListenerLogFile = "" Then Exit Sub
        Dim encrF As String = "0"
        If IsEncrypted Then encrF = "1"
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
            "DateTime", DateTimeToDB())
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
            "IPAddress", IPAddr)
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
        "LineNr", CStr(PSRVTCP1.xLineNr))
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
        "IPPort", CStr(UDP_PortAddr))
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
            "DestAddress", dstTypSNr)
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
            "Encrypted", encrF)
        PSRVTCP1.WriteIniString(UdpListenerLogFile, srcTypSNr, _
            "AliveData", recvHex2)
        Select Case Mid(srcTypSNr, 1, 2)
            Case "26", "62"
                PSRVTCP1.WriteIniString(UdpListenerLogFile, IPAddr, _
                    "SourceAddress", srcTypSNr)
        End Select

    End Sub

    ''' <summary>
    ''' Binds listSocket to LocalIP and UDP_PortAddr, then receives and dispatches one datagram per
    ''' pass. Each pass ends with Continue Do or reaches the loop end. The thread leaves on
    ''' UDP_StopListenerRequest, on UnloadInProgress, or when a receive or send error occurs during
    ''' unload.
    ''' </summary>
    Private Sub Listener_Thread()
        Dim RemoteEndPoint As IPEndPoint
        Dim receiveByte() As Byte
        Dim sendDataBytes() As Byte
        Dim RemoteIpEndPoint As IPEndPoint
        Dim senderAddress As String
        Dim senderPort As String
        Dim recvHex As String
        Dim recvHex1 As String
        Dim recvHex2 As String
        Dim recvHexData As String
        Dim dataLen As Integer
        Dim sendDataString As String
        Dim sInfo As String
        Dim sIpAddr As String
        Dim sPort As String
        Dim hostinfo As String
        Dim pkt_cmd As String
        Dim pkt_cmdcode As Integer
        Dim hostname As String
        Dim CriticalError As Boolean
        Dim IsEncrypted As Boolean
        Dim IsAcmRFNM As Boolean
        Dim WriteToListenerLogfile As Boolean

        AddToRtb("UDP ListenerThread started...", Color.Blue, False)
        Try
            listSocket = New UdpClient
            ' An empty LocalIP makes IPAddress.Parse throw; the second handler catches that, and
            ' the thread ends with an abort message.
            Dim hostIP As System.Net.IPAddress = System.Net.IPAddress.Parse(LocalIP)
            RemoteEndPoint = New IPEndPoint(hostIP, UDP_PortAddr)
            listSocket.Client.Bind(RemoteEndPoint)
            RemoteIpEndPoint = New IPEndPoint(IPAddress.Any, 0)
        Catch ex As SocketException
            ' Closing here releases a socket that was created before the failure.
            If listSocket IsNot Nothing Then listSocket.Close()
            If ex.ErrorCode = 10048 Then
                hostinfo = "UDP Listener_Thread - Error: Port " + CStr(UDP_PortAddr) + " could not be openend - " + ex.Message
            Else
                hostinfo = "UDP Listener_Thread - Error: " + CStr(ex.ErrorCode) + " - " + ex.Message
            End If
            AddToRtb(hostinfo, Color.DarkViolet, True)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red, True)
            Exit Sub
        Catch ex As Exception
            If listSocket IsNot Nothing Then listSocket.Close()
            AddToRtb("UDP Listener_Thread - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, True)
            AddToRtb("UDP Listener_Thread aborted.!", Color.Red, True)
            Exit Sub
        End Try

        Do
            ' The stop request is seen only here, after the next datagram has been handled,
            ' because Receive blocks in between.
            If UDP_StopListenerRequest Then
                UDP_StopListenerRequest = False
                PSRVTCP1.StopListenerRequest = True
                listSocket.Close()
                Exit Sub
            End If
            If UnloadInProgress Then Exit Do
            receiveByte = Nothing
            ' RemoteIpEndPoint is reused and reset to Any and 0 before each receive, which then
            ' fills in the sender.
            RemoteIpEndPoint.Address = IPAddress.Any
            RemoteIpEndPoint.Port = 0
            CriticalError = False
            ' ClientLvIndex must start at -1 for every datagram; only AddToObjArray sets it, to
            ' relay this datagram.
            ClientLvIndex = -1
            Do
                Try
                    ' Receive errors outside unload are logged and retried after 600 ms without
                    ' leaving this inner loop.
                    receiveByte = listSocket.Receive(RemoteIpEndPoint)
                Catch ex As SocketException
                    If UnloadInProgress Then Exit Sub
                    AddToRtb("UDP Listener_Thread - Error: " + CStr(ex.ErrorCode) _
                    + " - " + ex.Message, _
                    Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                Catch ex As Exception
                    If UnloadInProgress Then Exit Sub
                    AddToRtb("UDP Listener_Thread - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                End Try
                ' Exit Do leaves only the retry loop, once a datagram has arrived.
                Exit Do
            Loop
            AddToRtb(PSRV_FCT.StringS("-", 120), Color.DarkGreen, False)
            senderAddress = RemoteIpEndPoint.Address.ToString()
            senderPort = CStr(RemoteIpEndPoint.Port)
            dataLen = receiveByte.Length
            ' recvHex holds two characters per byte, so hex position p is byte (p-1)/2. Positions
            ' 1-10 are bytes 0-4, the destination string, and 11-20 are bytes 5-9, the sender
            ' string. Position 21 is byte 10, the command, and 27 is byte 13.
            recvHex = ByteArrayToHexAscii(receiveByte, False)
            hostinfo = "Received data from " + senderAddress _
            + " / Port: " + senderPort _
            + " / Length: " + CStr(dataLen)
            AddToRtb(hostinfo, Color.Blue, False)
            hostname = GetHostName(senderAddress)

            recvHex1 = Mid(recvHex, 1, 10)
            recvHex2 = Mid(recvHex, 11, 10)

            ' A datagram whose first five bytes read SDATA or RDATA is a relay request and gets
            ' pseudo-code -1 or -2. Anything else is classed by the command byte, where bit &H40
            ' marks encryption.
            sInfo = Hex2StringToString(recvHex1)
            If sInfo = "SDATA" Then
                ' received SDATA
                pkt_cmd = "FF"
                pkt_cmdcode = -1
                IsEncrypted = False
            ElseIf sInfo = "RDATA" Then
                ' received RDATA
                pkt_cmd = "FF"
                pkt_cmdcode = -2
                IsEncrypted = False
            Else
                pkt_cmd = Mid(recvHex, 21, 2)
                pkt_cmdcode = valHexStrI(pkt_cmd)
                AddToRtb("Packet type = " + pkt_cmd, Color.DarkGreen, False)
                ' Command byte 45 hex is 69, and 69 And &H40 gives &H40, so that packet counts as
                ' encrypted; 05 hex does not.
                IsEncrypted = (pkt_cmdcode And &H40) = &H40
                ' An 81-byte datagram without the bit is still treated as encrypted when byte 13
                ' is "62".
                If Not IsEncrypted AndAlso dataLen = 81 Then
                    If Mid(recvHex, 27, 2) = "62" Then
                        ' switch encrypted bit on
                        IsEncrypted = True
                    End If
                End If
            End If

            ' SDATA layout: bytes 5-8 hold the target IP and 9-10 its port. From byte 11 comes the
            ' payload, forwarded unchanged, whose first ten bytes give the target string
            ' (recvHex1) and the client string (recvHex2). The client is recorded with -2, which
            ' sets ClientLvIndex, and the target is then linked to that index. The target's next
            ' answer within the window is therefore relayed back.
            If pkt_cmdcode = -1 Then
                AddToRtb("Received (SDATA) data", Color.Black, False)
                AddToRtb("Data: SDATA " + Mid(recvHex, 23), Color.Black, False)
                recvHex1 = Mid(recvHex, 23, 10)
                recvHex2 = Mid(recvHex, 33, 10)
                AddToObjArray(hostname, senderAddress, senderPort, SDATA_PACKET, recvHex2, -2)
                AddToLv(hostname, senderAddress, senderPort, SDATA_PACKET, recvHex2)
                sIpAddr = ByteArrayToIP(receiveByte, 5)
                ' Targets that have never sent an alive or event packet are not served, and the
                ' datagram is dropped without a message.
                If Not IsDeviceAddress(sIpAddr) Then Continue Do
                sPort = CStr(ByteArrayToInt16(receiveByte, 9))
                hostname = GetHostName(sIpAddr)
                AddToObjArray(hostname, sIpAddr, sPort, SDATA_PACKET, recvHex1, ClientLvIndex)
                AddToLv(hostname, sIpAddr, sPort, SDATA_PACKET, recvHex1)
                hostinfo = "Sending SDATA to " + sIpAddr + _
                " / Port: " + sPort
                Me.AddToRtb(hostinfo, Color.DarkViolet, False)
                sendDataString = Mid(recvHex, 23)
                Me.AddToRtb("Data: " + sendDataString, Color.DarkViolet, False)
                Try
                    RemoteEndPoint = New IPEndPoint(IPAddress.Parse(sIpAddr), _
                        CInt(sPort))
                    sendDataBytes = PSRV_FCT.HexAsciiToByteArray(sendDataString)
                    listSocket.Send(sendDataBytes, sendDataBytes.Length, RemoteEndPoint)
                Catch ex As SocketException
                    If UnloadInProgress Then Exit Sub
                    Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(ex.ErrorCode) + " - " + ex.Message, Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                Catch ex As Exception
                    If UnloadInProgress Then Exit Sub
                    Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                Finally
                    RemoteEndPoint = Nothing
                End Try
                Continue Do
            End If

            ' RDATA is forwarded the same way but creates no link, so answers to it are not
            ' relayed back.
            If pkt_cmdcode = -2 Then
                AddToRtb("Received (RDATA) data", Color.Black, False)
                AddToRtb("Data: RDATA " + Mid(recvHex, 23), Color.Black, False)
                recvHex1 = Mid(recvHex, 23, 10)
                recvHex2 = Mid(recvHex, 33, 10)
                sIpAddr = ByteArrayToIP(receiveByte, 5)
                If Not IsDeviceAddress(sIpAddr) Then Continue Do
                sPort = CStr(ByteArrayToInt16(receiveByte, 9))
                hostname = GetHostName(sIpAddr)
                hostinfo = "Sending RDATA to " + sIpAddr + _
                " / Port: " + sPort
                Me.AddToRtb(hostinfo, Color.DarkViolet, False)
                sendDataString = Mid(recvHex, 23)
                Me.AddToRtb("Data: " + sendDataString, Color.DarkViolet, False)
                Try
                    RemoteEndPoint = New IPEndPoint(IPAddress.Parse(sIpAddr), _
                        CInt(sPort))
                    sendDataBytes = PSRV_FCT.HexAsciiToByteArray(sendDataString)
                    listSocket.Send(sendDataBytes, sendDataBytes.Length, RemoteEndPoint)
                Catch ex As SocketException
                    If UnloadInProgress Then Exit Sub
                    Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(ex.ErrorCode) + " - " + ex.Message, Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                Catch ex As Exception
                    If UnloadInProgress Then Exit Sub
                    Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, False)
                    Thread.Sleep(600)
                    Continue Do
                Finally
                    RemoteEndPoint = Nothing
                End Try
                Continue Do
            End If

            ' For a plain header the kind follows from the length. 47 and 83 carry one event,
            ' while 61 and 97 upward in steps of 14 carry several. 87 is a dialog, and 191 and 227
            ' are alive packets. Plain events need "60" at byte 13, and plain alive packets need
            ' "61" there.
            If Not IsEncrypted Then
                Select Case dataLen
                    Case 47
                        If Mid(recvHex, 27, 2) = "60" Then
                            '   received PLAIN EVENT
                            sInfo = "Plain EVENT received from: " + recvHex2 + _
                            " /  to Dest: " + recvHex1
                            AddToRtb(sInfo, Color.Black, False)
                            AddToObjArray(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2, -1)
                            AddToLv(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2)
                            recvHexData = ""
                            Handle_IPData(senderAddress, senderPort, recvHex2, recvHex, recvHexData, False)
                        Else
                            CriticalError = True
                        End If

                    Case 83
                        '   received ENCRYPTED EVENT
                        sInfo = "Encrypted EVENT received from: " + recvHex2 + _
                        " /  to Dest: " + recvHex1
                        AddToRtb(sInfo, Color.Black, False)
                        AddToObjArray(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2, -1)
                        AddToLv(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2)
                        recvHexData = ""
                        Handle_IPData(senderAddress, senderPort, recvHex2, recvHex, recvHexData, True)

                    Case 87
                        '   received ENCRYPTED EVENT DIALOG
                        sInfo = "Encrypted DIALOG received from: " + recvHex2 + _
                        " /  to Dest: " + recvHex1
                        AddToRtb(sInfo, Color.Black, False)
                        AddToObjArray(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2, -1)
                        AddToLv(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2)
                        recvHexData = ""
                        ' A dialog from a type "2F" device that unpacks to command 223 is
                        ' forwarded whole to PServIP through Send_BelbeZa.
                        If Handle_IPData(senderAddress, senderPort, recvHex2, _
                        recvHex, recvHexData, True) _
                        = 223 Then Send_BelbeZa(senderAddress, senderPort, _
                        recvHex1, recvHex2, recvHex)
                        sInfo = "Data: " + recvHexData
                        AddToRtb(sInfo, Color.Blue, False)

                    Case 191
                        If Mid(recvHex, 27, 2) = "61" Then
                            '   received PLAIN ALIVE
                            sInfo = "Plain ALIVE received from: " + recvHex2 + _
                            " /  to Dest: " + recvHex1
                            AddToRtb(sInfo, Color.Black, False)
                            AddToObjArray(hostname, senderAddress, senderPort, ALIVE_PACKET, recvHex2, -1)
                            AddToLv(hostname, senderAddress, senderPort, ALIVE_PACKET, recvHex2)
                            IsAcmRFNM = False
                            WriteToListenerLogfile = False
                            ' Handle_IPAliveData returns 0 for every rejection; only then, and
                            ' only when the handler raised the flag, is the datagram written to
                            ' the listener log.
                            If Handle_IPAliveData(senderAddress, senderPort, _
                             recvHex2, recvHex, False, IsAcmRFNM, WriteToListenerLogfile) = 0 Then
                                If WriteToListenerLogfile Then
                                    Write_UDPListenerLogfile(senderAddress, recvHex2, recvHex1, False, recvHex)
                                End If
                            End If
                        Else
                            CriticalError = True
                        End If

                    Case 227
                        '   received ENCRYPTED ALIVE  
                        Dim tmp As String = Mid(recvHex, 195, 8)
                        ' An encrypted alive packet is accepted only with one of three fixed
                        ' values at bytes 97-100; any other value is logged as unknown.
                        If tmp = "01010100" OrElse tmp = "01010101" OrElse tmp = "01010102" Then

                            ' The DL and UL counters are read little-endian from bytes 89-92 and
                            ' 93-96 and are used only for the log line.
                            Dim DL_Counter As Long = valHexStrLoHiL(Mid(recvHex, 179, 8))
                            Dim UL_Counter As Long = valHexStrLoHiL(Mid(recvHex, 187, 8))
                            sInfo = "Encrypted ALIVE received from: " + recvHex2 + _
                            " /  to Dest: " + recvHex1 + _
                            " / DL-Counter: " + CStr(DL_Counter) + " / UL-Counter: " + CStr(UL_Counter)
                            AddToRtb(sInfo, Color.Black, False)
                            AddToObjArray(hostname, senderAddress, senderPort, ALIVE_PACKET, recvHex2, -1)
                            AddToLv(hostname, senderAddress, senderPort, ALIVE_PACKET, recvHex2)

                            IsAcmRFNM = False
                            WriteToListenerLogfile = False
                            Dim RetVal As Integer = Handle_IPAliveData( _
                            senderAddress, senderPort, _
                            recvHex2, recvHex, True, IsAcmRFNM, WriteToListenerLogfile)

                            ' ObjItem still holds the record that AddToObjArray just updated for
                            ' this sender; Handle_IPAliveData does not change it.
                            AddToRtb(recvHex2 + _
                                " - dIdx=" + CStr(RetVal) + " - " + ObjItem._4_StatusTag + _
                                " - RFNM=" + IsAcmRFNM.ToString, Color.DarkGreen, False)
                            If RetVal = 0 Then
                                If WriteToListenerLogfile Then
                                    Write_UDPListenerLogfile(senderAddress, recvHex2, _
                                        recvHex1, True, recvHex)

                                End If
                            End If

                            ' Each stored alive packet is followed by a logout, except while the
                            ' record still carries an SDATA from the last five seconds; an SDATA
                            ' exchange then continues without a logout.
                            If RetVal > 0 AndAlso _
                                 ObjItem._4_StatusTag = ALIVE_PACKET Then
                                Send_Logout(RetVal, senderAddress, senderPort, _
                                        recvHex2, IsAcmRFNM)
                            End If
                        Else
                            CriticalError = True
                        End If

                    Case Else
                        Select Case dataLen
                            Case 61, 75, 89, 103, 117, 131, 145, 159, 173, 187, 201
                                If Mid(recvHex, 27, 2) = "60" Then
                                    '   received PLAIN EVENTS
                                    Dim cnt As Integer = CInt((dataLen - 61 + 28) \ 14)
                                    sInfo = CStr(cnt) + " Plain EVENTS received from: " + _
                                    recvHex2 + " /  to Dest: " + recvHex1
                                    AddToRtb(sInfo, Color.Black, False)
                                    AddToObjArray(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2, -1)
                                    AddToLv(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2)
                                    recvHexData = ""
                                    Handle_IPData(senderAddress, senderPort, recvHex2, recvHex, recvHexData, False)

                                Else
                                    CriticalError = True
                                End If
                            Case 97, 111, 125, 139, 153, 167, 181, 195, 209, 223, 237
                                '   received ENCRYPTED EVENTS
                                Dim cnt As Integer = CInt((dataLen - 97 + 28) \ 14)
                                sInfo = CStr(cnt) + " Encrypted EVENTS received from: " + _
                                recvHex2 + " /  to Dest: " + recvHex1

                                AddToRtb(sInfo, Color.Black, False)
                                AddToObjArray(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2, -1)
                                AddToLv(hostname, senderAddress, senderPort, EVENT_PACKET, recvHex2)
                                recvHexData = ""
                                Handle_IPData(senderAddress, senderPort, recvHex2, recvHex, recvHexData, True)
                            Case Else
                                CriticalError = True
                        End Select
                End Select

                ' Unrecognised plain datagrams are logged and recorded as OTHER_PACKET.
                If CriticalError Then
                    AddToRtb("Unknown received data: " + recvHex, Color.Red, False)
                    AddToObjArray(hostname, senderAddress, senderPort, OTHER_PACKET, recvHex2, -1)
                    AddToLv(hostname, senderAddress, senderPort, OTHER_PACKET, recvHex2)
                End If
            Else
                ' An encrypted header is recorded as RDATA. In AddToObjArray this sets
                ' ClientLvIndex when an SDATA to this device is less than five seconds old, and
                ' the datagram is then relayed unchanged to that client.
                AddToObjArray(hostname, senderAddress, senderPort, RDATA_PACKET, _
                recvHex2, -1)
                AddToLv(hostname, senderAddress, senderPort, RDATA_PACKET, recvHex2)
                If ClientLvIndex >= 0 Then
                    sIpAddr = ipSendto(ClientLvIndex)._ipAddr
                    sPort = ipSendto(ClientLvIndex)._xPort
                    hostinfo = "Sending RDATA to " + sIpAddr + _
                    " / Port: " + sPort
                    Me.AddToRtb(hostinfo, Color.DarkViolet, False)
                    sendDataString = recvHex
                    Me.AddToRtb("Data: " + sendDataString, Color.DarkViolet, False)
                    Try
                        RemoteEndPoint = New IPEndPoint(IPAddress.Parse(sIpAddr), _
                            CInt(sPort))
                        sendDataBytes = PSRV_FCT.HexAsciiToByteArray(sendDataString)
                        listSocket.Send(sendDataBytes, sendDataBytes.Length, RemoteEndPoint)
                    Catch ex As SocketException
                        If UnloadInProgress Then Exit Sub
                        Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(ex.ErrorCode) + " - " + ex.Message, Color.DarkViolet, False)
                        Thread.Sleep(600)
                        Continue Do
                    Catch ex As Exception
                        If UnloadInProgress Then Exit Sub
                        Me.AddToRtb("UDP Listener_Thread - Error: " + CStr(Err.Number) + " - " + ex.Message, Color.DarkViolet, False)
                        Thread.Sleep(600)
                        Continue Do
                    Finally
                        RemoteEndPoint = Nothing
                    End Try
                    Continue Do
                End If

                ' With no client to relay to, a 56-byte datagram is taken as the acknowledgement
                ' of a Send_Logout; a valid one sets the row back to alive.
                If dataLen = 56 Then
                    sInfo = "Encrypted LOGOUT-ACK received from: " + recvHex2 + _
                    " /  to Dest: " + recvHex1
                    AddToRtb(sInfo, Color.Black, False)
                    If Handle_IPOtherData(senderAddress, senderPort, _
                    recvHex2, recvHex, True, DC_CMD_LOGOUT) Then _
                    ChangeStatusLv(senderAddress, ALIVE_PACKET, recvHex2)
                Else
                    AddToRtb("Unknown answer data: " + recvHex, Color.Red, False)
                    ChangeStatusLv(senderAddress, OTHER_PACKET, recvHex2)
                End If
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Sets AcmITTExists when any device on the line has type "2F"; Load calls it before the timers
    ''' start.
    ''' </summary>
    Public Sub CheckIfAcmITTExists()
        Dim n As Integer
        AcmITTExists = False
        For n = 1 To PSRVTCP1.LineDeviceCount
            If PSRVTCP1.xDevice(n).DeviceTyp = "2F" Then
                AcmITTExists = True
                Exit For
            End If
        Next
    End Sub

    Private Sub udptestF_KeyPress(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Pressing c clears both the tracking records and the list rows.
        If e.KeyChar = "c" Then
            AddToObjArray("", "", "", "CLS", "", -1)
            AddToLv("", "", "", "CLS", "")
            e.Handled = True
        End If
    End Sub

    Private Sub udpListenerF_Shown(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles MyBase.Shown

        ' The form is visible only in debug mode; otherwise it runs hidden.
        Me.Visible = PSRVTCP1.DO_DEBUGMODE
        If Me.Visible AndAlso Me.WindowState <> FormWindowState.Minimized Then
            Me.Focus()
        End If

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        ' udpListenerF_loaded makes a second Load do nothing until Disposed resets the flag.
        If PSRVTCP1.udpListenerF_loaded Then Exit Sub
        PSRVTCP1.udpListenerF_loaded = True
        PSRVTCP1.LoadFormSettings(Me)
        If PSRVTCP1.StartMinimized Then
            Me.WindowState = FormWindowState.Minimized
        End If

        Dim s As String

        ' Port and address must be set here, before the thread starts, because Listener_Thread
        ' binds with them.
        UDP_PortAddr = PSRVTCP1.xPortNr
        UDP_IPAddr = PSRVTCP1.PServIP
        LocalHostName = System.Net.Dns.GetHostName()
        LocalIP = GetLocalIP()
        Me.Tag = "UDP-Listener on """ + LocalIP + """ port " + CStr(UDP_PortAddr)

        If PSRVTCP1.IsMultiLine Then
            Me.Text = USINGX.using2S("[#] #", CStr(PSRVTCP1.xLineNr), CStr(Tag))
        Else
            Me.Text = CStr(Tag)
        End If
        Me.ShowInTaskbar = PSRVTCP1.DO_DEBUGMODE

        If PSRVTCP1.DO_DEBUGMODE Then
            s = StringS("-", 120) + vbCrLf
            WriteUdpLogFile(s)
            s = USINGX.using2S("UDP-Listener <#> started on Port: #", _
            LocalIP, CStr(UDP_PortAddr))
            WriteUdpLogFile(s + vbCrLf)
            PSRVTCP1.UdpMessages.Enqueue(s)
        End If
        ' ipSendto starts empty, and AddToObjArray grows it alongside ObjArray.
        ReDim ipSendto(-1)

        ' Twelve columns are added; AddToLv builds rows in this order and addresses cells by these
        ' indexes.
        lvIPData.Columns.Add("Hostname", 110)
        lvIPData.Columns.Add("IP-Address", 100)
        lvIPData.Columns.Add("Port", 50)
        lvIPData.Columns.Add("DeviceTypSNr", 90)
        lvIPData.Columns.Add("Status", 70)
        lvIPData.Columns.Add("Date/Time", 120)
        lvIPData.Columns.Add("AliveCnt", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("AliveDiff", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("EventCnt", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("EventDiff", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("SDataCnt", 60, HorizontalAlignment.Right)
        lvIPData.Columns.Add("SDataDiff", 60, HorizontalAlignment.Right)
        lvIPData.MultiSelect = True
        s = PSRV_FCT.SearchIniString(PSRVTCP1.LINE_IniFile, "Settings", "ELS_Directory", "")
        If s <> "" Then
            If PSRV_FCT.CheckIfDirectoryExists(s) Then UdpListenerLogFile = s + "UDPListener.log"
        End If
        CheckIfAcmITTExists()
        tssl1.Text = FormatDateTime(System.DateTime.Now, DateFormat.LongDate) _
        + " - " + TimeString

        ' The thread starts only after everything it reads is ready. Timer1 then fires once after
        ' 5 seconds, and Timer2 every second.
        listThread = New Thread(AddressOf Listener_Thread)
        listThread.Start()
        Timer2.Interval = 1000
        Timer2.Start()
        Timer1.Interval = 5000
        Timer1.Start()
        
    End Sub

    Private Sub udptestF_FormClosing(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                            Handles MyBase.FormClosing
        Dim s As String

        ' Any close not started by Unload is refused with a beep, because only Unload stops the
        ' thread and closes its socket.
        If Not UnloadInProgress Then
            s = "UDP-Listener"
            AddToRtb(USINGX.using1S("Anwendung: # muss über das Hauptfenster (pservtcpF) beendet werden.",
            s), Color.DarkRed, False)
            Beep()
            e.Cancel = True
        Else
            PSRVTCP1.SaveFormSettings(Me)
        End If
    End Sub

    Private Sub udpListenerF_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        ' Clears the flag so a new instance of the form can load again.
        PSRVTCP1.udpListenerF_loaded = False
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Static, so r keeps its count between ticks.
        Static r As Integer

        If UnloadInProgress Then Exit Sub
        tssl1.Text = FormatDateTime(System.DateTime.Now, DateFormat.LongDate) _
        + " - " + TimeString

        ' r counts the ticks that fall on second 0, so belbeza.exe is checked on every fifth such
        ' tick and started if its window is missing.
        If AcmITTExists AndAlso Now.Second = 0 Then
            r += 1
            If r = 5 Then
                If FileExists(PSRVTCP1.AppDir + "belbeza.exe", False) Then Start_BELBEZA()
                r = 0
            End If
        End If
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer disables itself on its first tick, so this is a single start attempt 5 seconds
        ' after Load.
        Timer1.Enabled = False
        If AcmITTExists Then Start_BELBEZA()
    End Sub
End Class
