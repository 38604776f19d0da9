' Handles startup and shutdown of the main form. Load runs first: it may show the language dialog
' and then calls InitProgram, which connects the three database objects, reads the configuration,
' opens the serial ports and the UDP/TCP listeners, and starts the timers. Shown then starts the
' COM receive thread and asks the device for its serial number ("N") and a connection ("Q"). It
' also checks the IP configuration and starts Timer1/Timer2. FormClosing refuses to close until
' Shown has set FormShownDone, then calls CloseDatabaseTimerAndListener and saves any pending
' event data. The flags InitProgramOk, Show_udp19021F and FormShownDone carry results from one
' stage to the next.
Imports sylevio
Imports skwcomm4
Imports dalvobex
Partial Public Class pelsazoF
    Inherits System.Windows.Forms.Form

#Region " Timer / Listener / Clients"


    ''' <summary>
    ''' Sets xcom2 to port DEVICE_COM_B at 38400 baud, no parity, 8 data bits, 1 stop bit, with no
    ''' handshaking, and opens it. Any error jumps to ErrHandler, which logs the error in red and
    ''' shows it on the touchscreen info label.
    ''' </summary>
    Private Function Open_COM_B() As Boolean
        Dim ErrMsg As String

        On Error GoTo ErrHandler

        With xcom2
            xcom2.CommPort = DEVICE_COM_B
            .Handshaking = xcomm.HandshakeEnum.NONE
            .Settings = "38400,n,8,1"
            .PortOpen = True
        End With
        AddToRtb2(using1I("COM# opened...", DEVICE_COM_B), System.Drawing.Color.Blue, False)

        ' Reached only when opening succeeded; on the error path this line is skipped, so the
        ' function returns its default False.
        Open_COM_B = True

ExitHere:
        Exit Function

ErrHandler:
        ErrMsg = BuildErrMsg(Err, "Open COM " & CStr(DEVICE_COM_B) & " - 38400,n,8,1")
        AddToRtb2(ErrMsg, System.Drawing.Color.Red, True)
        touchscreenF.SetInfoLabel(ErrMsg, -1, 8)
        ' Resume clears the pending error and leaves through ExitHere, still returning False.
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Runs the startup steps in a fixed order and returns False at the first failure.
    ''' InitProgramOk then stays False and no later listener or timer is started. Anything opened
    ''' before the failure stays open until CloseDatabaseTimerAndListener releases it.
    ''' </summary>
    Private Function InitProgram() As Boolean
        Dim ErrMsg, valX As String
        Dim valI As String

        ErrMsg = ""

        AddToRtb0(TagDatumZeit(False), System.Drawing.Color.Green, True)
        AddToRtb0(using1S("# started...", XXX_ITT), System.Drawing.Color.Blue, True)

        ' The three database objects connect the same way. On failure the ErrMsg left by the call
        ' is shown on the info label and in the debug output; on success it is only passed to
        ' DisplayDebugMsg with False.
        If Not itt4db1.itt4_ConnectAsDOMITTDBA(ErrMsg) Then
            valX = using1S(lg(1), ITT_DB_START)
            AddToInfoLabel(valX, 3000, 24)
            AddToInfoLabel(ErrMsg, -1, 8)
            DisplayDebugMsg(ErrMsg, True)
            Return False
        End If
        DisplayDebugMsg(ErrMsg, False)
        If Not itt4db2.itt4_ConnectAsDOMITTDBA(ErrMsg) Then
            valX = using1S(lg(1), ITT_DB_START)
            AddToInfoLabel(valX, 3000, 24)
            AddToInfoLabel(ErrMsg, -1, 8)
            DisplayDebugMsg(ErrMsg, True)
            Return False
        End If
        DisplayDebugMsg(ErrMsg, False)
        If Not itt4db3.itt4_ConnectAsDOMITTDBA(ErrMsg) Then
            valX = using1S(lg(1), ITT_DB_START)
            AddToInfoLabel(valX, 3000, 24)
            AddToInfoLabel(ErrMsg, -1, 8)
            DisplayDebugMsg(ErrMsg, True)
            Return False
        End If
        DisplayDebugMsg(ErrMsg, False)

        valX = using1S(lg(2), ITT_DB_START)
        touchscreenF.SetInfoLabel(valX, 500, 24)

        ' The configuration is read only through itt4db1, after all three connections are up.
        If Not itt4db1.Get_ITT_Config(ErrMsg) Then
            valX = using1S(lg(3), ITT_DB_START)
            AddToInfoLabel(valX, 3000, 24)
            AddToInfoLabel(ErrMsg, -1, 8)
            DisplayDebugMsg(ErrMsg, True)
            Return False
        End If
        DisplayDebugMsg(ErrMsg, False)

        ' The first UDP listener is created only when no device serial number is known (-1) or no
        ' AES key is set. The same flag later tells Load whether to collapse sc1.Panel1 and tells
        ' the close routine whether to stop udpTimer1 and udpSock1.
        Show_udp19021F = (DeviceSNr = -1) Or (AESKey32 = "")
        If Show_udp19021F Then
            udpSock1 = New winsock
            valI = LCase(udpSock1.LocalHostName)
            AddToRtb1("UDP-Listener" & USING2S(" (#/#)", valI, CStr(udpConnectPort1)), System.Drawing.Color.Blue, False)

            If Not Udp1StartListener() Then
                Return False
            End If
            valX = lg(4)
            touchscreenF.SetInfoLabel(valX, 500, 24)
        End If

        ' Both serial ports must open. A failure in either one stops initialization before the
        ' second UDP listener and the TCP listener are created.
        If Not Open_COM_A() Then
            Return False
        End If
        If Not Open_COM_B() Then
            Return False
        End If

        udpSock2 = New winsock
        valI = LCase(udpSock2.LocalHostName)
        AddToRtb2("UDP-Listener" & USING2S(" (#/#)", valI, CStr(udpConnectPort2)), System.Drawing.Color.Blue, False)
        If Not Udp2StartListener() Then
            Return False
        End If
        valX = lg(5)
        touchscreenF.SetInfoLabel(valX, 500, 24)

        ' Binds domcom to the serial object xcom1 with no socket, so the device commands sent in
        ' Shown go over that port.
        With domcom
            .CommObject = xcom1
            .SockObject = Nothing
        End With

        tcpListenerSocket = New winsock
        valI = LCase(tcpListenerSocket.LocalHostName)
        AddToRtb3("TCP-Listener" & USING2S(" (#/#)", valI, CStr(tcpConnectPort)), System.Drawing.Color.Blue, False)
        If Not TcpStartListener() Then
            Return False
        End If
        valX = lg(6)
        touchscreenF.SetInfoLabel(valX, 500, 24)

        ' Timers are started only after every listener started successfully.
        LastLogoutTickCount = Get_TickCount()
        DoEventCmdAnyway = True
        StatusTimer(3000, 1)

        TempEventDataExists = True

        PSrvAliveInterval = ALIVE_INTERVAL_30
        PSrvAliveTimer(PSrvAliveInterval, 1)

        ' PSrvConOk is True only when both an AES key and server IP data are present.
        PSrvConOk = ((AESKey32 <> "") And (PSrvIPData <> ""))

        ' Poll intervals are 1000 ms for udpTimer1, ALIVE_INTERVAL_5 for udpTimer2 and 400 ms for
        ' the TCP listener.
        udpTimer1.Interval = 1000
        udpTimer1.Enabled = True

        udpTimer2.Interval = ALIVE_INTERVAL_5
        udpTimer2.Enabled = True

        tcpListenerTimer.Interval = 400
        tcpListenerTimer.Enabled = True

        ' Set only at the end of a fully successful run. Load checks it before enabling the COM
        ' timer, and Shown checks it before starting RecvThread2.
        InitProgramOk = True

        Return True

    End Function

    ''' <summary>
    ''' Releases resources in a set order: database connections, TCP timer and socket, UDP2 and the
    ''' COM timer, the send thread, UDP1, the AES and IPF objects, both serial ports with the
    ''' receive thread between them, and finally domcom. Each object is tested for Nothing and then
    ''' set to Nothing, so a second call skips everything already released. Disconnect errors are
    ''' written to ErrMsg but never read.
    ''' </summary>
    Private Sub CloseDatabaseTimerAndListener()
        Dim ErrMsg As String
        ErrMsg = ""

        ' els4db1 holds two connections and both are closed before the object is dropped.
        If els4db1 IsNot Nothing Then
            els4db1.els4_DisconnectQuadalin(ErrMsg)
            els4db1.itt4_DisconnectDOMITTDBA(ErrMsg)
            els4db1 = Nothing
        End If

        If itt4db1 IsNot Nothing Then
            itt4db1.itt4_DisconnectDOMITTDBA(ErrMsg)
            itt4db1 = Nothing
        End If
        If itt4db2 IsNot Nothing Then
            itt4db2.itt4_DisconnectDOMITTDBA(ErrMsg)
            itt4db2 = Nothing
        End If
        If itt4db3 IsNot Nothing Then
            itt4db3.itt4_DisconnectDOMITTDBA(ErrMsg)
            itt4db3 = Nothing
        End If

        ' The timer is disabled and DoEvents runs before the socket is closed, so already queued
        ' messages are handled while the socket still exists.
        tcpListenerTimer.Enabled = False
        DoEvents()
        If tcpListenerSocket IsNot Nothing Then
            tcpListenerSocket.xClose()
            tcpListenerSocket = Nothing
        End If

        udpTimer2.Enabled = False
        comTimer.Enabled = False
        DoEvents()

        ' The send thread is handled only while comTimerActive is set. After the xWait0 assignment
        ' it is tested again and aborted only if still alive.
        If comTimerActive Then
            If SendThread IsNot Nothing Then
                If SendThread.IsAlive Then
                    xWait0 = 400
                    If SendThread.IsAlive Then SendThread.Abort()
                End If
                SendThread = Nothing
            End If
        End If

        If udpSock2 IsNot Nothing Then
            udpSock2.xClose()
            udpSock2 = Nothing
        End If

        ' udpSock1 and udpTimer1 are shut down only when InitProgram decided to create the first
        ' UDP listener.
        If (Show_udp19021F) Then
            udpTimer1.Enabled = False
            DoEvents()

            If udpSock1 IsNot Nothing Then
                udpSock1.xClose()
                udpSock1 = Nothing
            End If
        End If

        AES = Nothing
        IPF = Nothing

        If xcom1 IsNot Nothing Then

            If xcom1.PortOpen Then
                xcom1.PortOpen = False
            End If
            xcom1 = Nothing

        End If

        ' The receive thread is aborted after xcom1 is closed and before xcom2 is closed.
        If RecvThread2 IsNot Nothing Then
            If RecvThread2.IsAlive Then RecvThread2.Abort()
            RecvThread2 = Nothing
        End If

        If xcom2 IsNot Nothing Then

            If xcom2.PortOpen Then
                xcom2.PortOpen = False
            End If
            xcom2 = Nothing

        End If

        If domcom IsNot Nothing Then
            domcom.CommObject = Nothing
            domcom = Nothing
        End If

    End Sub

    ''' <summary>
    ''' XMAC is cleared first, so the caller sees an empty string when there is no network or the
    ''' lookup fails. A failed lookup only shows a message box and leaves the stored IP values
    ''' unchanged.
    ''' </summary>
    Private Sub HandleIPConfig(ByVal ip As String, ByRef XMAC As String)

        Dim ipsubnetmask As String = ""
        Dim ipgateway As String = ""
        XMAC = ""
        Dim ErrMsg As String = ""

        If Not NetworkAvailable Then Exit Sub

        If Not GetIPData(ip, ipsubnetmask, ipgateway, XMAC, ErrMsg) Then
            MsgBox1(ErrMsg, MsgBoxStyle.Exclamation, "")

        Else
            ' A 17-character MAC has separators at positions 3, 6, 9, 12 and 15. The last four
            ' bytes become the serial number: for "00-11-22-33-44-55", snr8 is "22334455". It is
            ' stored only if "&H" plus snr8 parses as a hex number.
            If Len(XMAC) = 17 Then
                Dim snr8 As String = Mid(XMAC, 7, 2) & Mid(XMAC, 10, 2) & Mid(XMAC, 13, 2) & Mid(XMAC, 16, 2)
                If IsNumeric("&H" & snr8) Then
                    PELSAZO_SNr8 = snr8
                    PELSAZO_SNr = valHexStrI(PELSAZO_SNr8)
                    PELSAZO_TypSNr5 = Hex2StringToString(PELSAZO_Typ2 & PELSAZO_SNr8)
                    WriteIniString(ITT_Inifile, "Settings", "PELSAZO_SNr", PELSAZO_SNr8)
                End If
            End If

            IP_Address = ip
            ' Each address is kept both as text and as a four-character string built from its hex
            ' form, and the text form is saved to the ini file.
            IP_Address4 = Hex2StringToString(IPF.IpToString4Hex(IP_Address))
            WriteIniString(ITT_Inifile, "Settings", "IP_Address", ip)

            IP_SubnetMask = ipsubnetmask
            IP_SubnetMask4 = Hex2StringToString(IPF.IpToString4Hex(IP_SubnetMask))
            WriteIniString(ITT_Inifile, "Settings", "IP_SubnetMask", IP_SubnetMask)

            If ipgateway = "" Then ipgateway = "0.0.0.0"
            IP_Gateway = ipgateway
            IP_Gateway4 = Hex2StringToString(IPF.IpToString4Hex(IP_Gateway))
            WriteIniString(ITT_Inifile, "Settings", "IP_Gateway", IP_Gateway)

        End If

    End Sub

    Private Sub pelsazoF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim IPData As String
        Dim valX, valY, pcname, XMAC As String
        Dim irc As Integer
        Dim sc As Integer, ErrNumber As Integer
        Dim DeviceLocked As Boolean

        DoEvents()

        ' udpSock2 is created here if InitProgram stopped before creating it, because only its
        ' host name is needed for the status bar.
        IPData = IPF.Get_RemoteIP("", 0)
        If udpSock2 Is Nothing Then
            udpSock2 = New winsock
        End If
        pcname = LCase(udpSock2.LocalHostName)
        stb2.Items(0).Text = FORMAT2(XXX_ITT & ": " & pcname, IPData)

        ' The receive thread starts only after full initialization. As a background thread it does
        ' not keep the process alive when the form exits.
        If InitProgramOk Then
            RecvThread2 = New System.Threading.Thread(AddressOf ComReceiveThread2)
            RecvThread2.IsBackground = True
            RecvThread2.Start()
            System.Threading.Thread.Sleep(0)
        End If

        DeviceLocked = False
        valY = ""

        ' Before the serial number is requested, domcom gets EPROM address 5, a buffer of ten "F"
        ' characters and handheld device 255.
        domcom.Set_EpromAddr(&H5, -1)
        domcom.Set_EpromHexBuf(StringS("F", 10))
        domcom.Set_HandheldDevice(255, -1)
        ' Errors are collected in Err instead of thrown, and a nonzero Err.Number ends the loop.
        ' There are at most three attempts: 0 or any code other than -5 stops the loop at once.
        ' With -5, -5, -5, sc reaches 4 and the loop ends with irc = -5.
        On Error Resume Next
        sc = 1
        Do

            ' Serial-number checking is switched off because the "N" command is sent with serial
            ' -1 before the serial is known.
            domcom.PRO_DisableSNrCheck = True
            irc = domcom.Send_Command(DeviceTyp, -1, "N", -1, 0, 600, 0, False, False, False, False, False, valY)
            ErrNumber = Err.Number
            If ErrNumber <> 0 Then Exit Do
            If DO_DEBUGMODE Then
                valX = "Command: N - rc: " & irc & " - data: " & AsciiStr(valY)
                AddToRtb2(valX, Color.DarkViolet, False)
            End If
            Select Case irc
                Case 0
                    Exit Do

                Case -5 ' PRODUKT_NICHT_VERFUEGBAR

                    If sc < 3 Then
                        xWait0 = 200
                    End If

                Case Else
                    Exit Do
            End Select
            sc += 1
        Loop While sc <= 3
        On Error GoTo 0

        ' A valid answer is exactly ten characters: "3F" followed by eight hex digits. For
        ' "3F0000ABCD", DeviceSNr8 is "0000ABCD". DeviceTypSNr5 is then the DeviceTyp character
        ' plus four characters from the pairs "00", "00", "AB" and "CD", five characters in all.
        If (irc = 0) And (Len(valY) = 10) Then
            ' "3F"+SNr8
            If Mid(valY, 1, 2) = "3F" Then
                DeviceSNr8 = Mid(valY, 3)
                DeviceSNr = valHexStrI(DeviceSNr8)
                WriteIniString(ITT_Inifile, "Settings", "DeviceSNr", DeviceSNr8)

                DeviceTypSNr5 = CStr(Chr(DeviceTyp))
                For sc = 1 To 8 Step 2
                    DeviceTypSNr5 &= CStr(Chr(valHexStrB(Mid(DeviceSNr8, sc, 2))))
                Next
            End If
        Else

            ' This branch also handles irc = 0 with a wrong length. The device is locked only when
            ' no serial number is stored yet ("FFFFFFFF").
            valX = lg(8)
            AddToMiddleLabel(valX, 6000, False, System.Drawing.Color.DarkRed)
            xWait0 = ALIVE_INTERVAL_5
            If DeviceSNr8 = "FFFFFFFF" Then
                RestartErrorMsg = valX
                DeviceLocked = True
            End If
        End If

        ' Sends "Q" with the known serial number, up to three times. -5 marks DeviceConDone
        ' without DeviceConOk and retries. A raised error puts its number into irc, so it is
        ' treated as a failure below.
        If DeviceSNr8 <> "FFFFFFFF" Then
            ' try to connect to physical device
            valX = ""
            On Error Resume Next
            sc = 1
            Do
                irc = domcom.Send_Command(DeviceTyp, DeviceSNr, "Q", -1, 0, 400, 0, False, False, False, False, False, valY)
                ErrNumber = Err.Number
                If ErrNumber <> 0 Then
                    irc = ErrNumber
                    valX = "Device communication error: " & CStr(ErrNumber)
                    Exit Do
                End If
                If DO_DEBUGMODE Then
                    valX = "Command: Q - rc: " & irc & " - data: " & AsciiStr(valY)
                    AddToRtb2(valX, Color.DarkViolet, False)
                End If
                Select Case irc
                    Case 0
                        valX = lg(9)
                        DeviceConOk = True
                        DeviceConDone = True
                        Exit Do

                    Case -5 ' PRODUKT_NICHT_VERFUEGBAR

                        valX = lg(8)
                        DeviceConDone = True
                        If sc < 3 Then
                            xWait0 = 200
                        End If

                    Case Else
                        valX = "Device communication error: " & CStr(irc)
                        Exit Do
                End Select
                sc += 1
            Loop While sc <= 3
            On Error GoTo 0

            ' Any nonzero result, including -5 after three tries, locks the device and keeps the
            ' message as RestartErrorMsg.
            If irc = 0 Then
                If AESKey32 = "" Then
                    AddToMiddleLabel(valX, 6000, False, System.Drawing.Color.Blue)
                    xWait0 = ALIVE_INTERVAL_5
                End If
            Else
                AddToMiddleLabel(valX, 6000, False, System.Drawing.Color.DarkRed)
                xWait0 = ALIVE_INTERVAL_5
                RestartErrorMsg = valX
                DeviceLocked = True
            End If
        End If

        XMAC = ""
        ' Without an AES key the IP data is refreshed and a summary of the addresses, MAC and both
        ' serial numbers is shown with no time limit (Integer.MaxValue). Without a network the
        ' device is locked.
        If AESKey32 = "" Then
            HandleIPConfig(IPData, XMAC)

            valX = XXX_ITT & " - V" &
                   My.Application.Info.Version.Major & "." &
                   My.Application.Info.Version.Minor & vbCrLf

            valX &= lg(82) & ": " & pcname & vbCrLf & vbCrLf
            valX &= lg(83) & ": " & IP_Address & vbCrLf
            valX &= lg(10) & ": " & IP_SubnetMask & vbCrLf
            valX &= lg(11) & ": " & IP_Gateway & vbCrLf
            valX &= lg(12) & ": " & XMAC & vbCrLf & vbCrLf

            valX &= FORMAT2(lg(13), "NET") & ": " & PELSAZO_Typ2 & "." & PELSAZO_SNr8 & vbCrLf
            valX &= FORMAT2(lg(13), "ITT") & ": " & DeviceTyp2 & "." & DeviceSNr8
            AddToMiddleLabel(valX, Integer.MaxValue, False, System.Drawing.Color.DarkViolet)

            If NetworkAvailable Then
                touchscreenF.SetErrorLabel(lg(14), False, False)
            Else
                touchscreenF.SetErrorLabel(lg(77), False, True)
                DeviceLocked = True
            End If

        Else
            ' With a key, a changed IP address is logged, shown, and written back to the ini file
            ' through HandleIPConfig.
            If IPData <> IP_Address Then
                valX = FORMAT2(lg(26), USING2S("# --> #", IP_Address, IPData))
                AddToRtb2(valX, System.Drawing.Color.Red, True)

                valX = lg(26) & vbCrLf
                valX &= USING2S("# --> #", IP_Address, IPData)
                AddToMiddleLabel(valX, 8000, False, System.Drawing.Color.Red)

                ' change ipdata
                HandleIPConfig(IPData, XMAC)
            End If
        End If
        ' UpdateTrsProgDates is set only when nothing locked the device.
        If DeviceLocked Then
            touchscreenF.SetInfoLabel(lg(17), 3000, 24)
        Else
            touchscreenF.SetInfoLabel(lg(7), 3000, 24)
            UpdateTrsProgDates = True
        End If

        ' Calls the tick handler once right away, so its first run does not wait for the 1000 ms
        ' interval.
        Timer1_Tick(Me, New System.EventArgs)
        Timer1.Interval = 1000
        Timer1.Enabled = True
        Timer2.Interval = 1000
        Timer2.Enabled = True

        ' From here on FormClosing lets the form close.
        FormShownDone = True

    End Sub

    ''' <summary>
    ''' The language dialog appears only when no AES key is set, and Cancel ends the process with
    ''' exit code 1. A failed InitProgram does not stop Load; it only sets RestartErrorMsg.
    ''' </summary>
    Private Sub pelsazoF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If AESKey32 = "" Then
            Dim dlgRes As System.Windows.Forms.DialogResult
            Dim langFORM As languageF
            langFORM = New languageF
            dlgRes = langFORM.ShowDialog()

            xWait0 = 100
            langFORM.Dispose()
            If dlgRes = System.Windows.Forms.DialogResult.Cancel Then
                Environment.Exit(1)
            End If
        End If

        touchscreenF.Show()
        xWait0 = 100

        Me.Text = FORMAT2(XXX_ITT, lg(15))

        touchscreenF.SetInfoLabel(lg(16) & " ...", 600, 24)

        GetDeviceEventsFirstTime = True

        If Not InitProgram() Then
            RestartErrorMsg = lg(17)
        End If

        Dim valX As String
        If ITT_DEVICE_NR <> -1 Then
            valX = lg(18) & ": " & CStr(ITT_DEVICE_NR) & " / " & using1I(lg(19), ITT_GROUP_ID)
            Me.Text = FORMAT2(XXX_ITT, valX)
        End If

        stb1.Items(0).Text = "els4psrv: " & PSrvIPData & ":" & PSrvPort
        stb1.Items(0).ToolTipText = "Peripherie-Server"

        stb1.Items(1).ForeColor = Color.DarkGreen
        stb1.Items(1).Text = "---"
        stb1.Items(1).AutoSize = True
        stb1.Items(1).ToolTipText = lg(20)

        stb1.Items(2).ForeColor = Color.Red
        stb1.Items(2).Text = "---"
        stb1.Items(2).AutoSize = True
        stb1.Items(2).ToolTipText = lg(21)

        stb1.Items(4).Text = "acm: " & DeviceTyp2 & "." & DeviceSNr8
        stb1.Items(4).ToolTipText = lg(22)

        ' The COM timer is enabled only after a full successful initialization.
        If InitProgramOk Then
            ComTimerEnabled = True
        End If

        If Not Show_udp19021F Then
            sc1.Panel1Collapsed = True
        End If

        ' In debug mode the form is pinned to the top of the screen. Example: a work area 1920
        ' wide and a form 300 wide give Width = max(300, 1120) = 1120 and Left = Right - 1120.
        ' Otherwise the form is moved 100 px past the right edge of the work area and hidden from
        ' the taskbar.
        If DO_DEBUGMODE Then
            Dim wr As System.Drawing.Rectangle = My.Computer.Screen.WorkingArea ' ohne Taskleiste

            Dim itemp As Integer
            Me.Top = 0
            Me.Height = MinI(600, wr.Height)
            itemp = wr.Width
            If itemp > 800 Then
                Me.Height = MinI(600, wr.Height)
                Me.Width = MaxI(Me.Width, wr.Width - 800)
                Me.Left = wr.Right - Me.Width
            ElseIf itemp > 640 Then
                Me.Height = MinI(600, wr.Height)
                Me.Width = 240
                Me.Left = 0
            Else
                Me.Height = MinI(480, wr.Height)
                Me.Width = 240
                Me.Left = 0
            End If
        Else
            Me.Left = My.Computer.Screen.WorkingArea.Right + 100
            Me.ShowInTaskbar = False
        End If

    End Sub

    ''' <summary>
    ''' Closing is cancelled with a beep until Shown has finished. Teardown is skipped when
    ''' RestartErrorMsgDone is set. Pending event data replaces any existing temp-event.dat, and
    ''' errors during the write are ignored.
    ''' </summary>
    Private Sub pelsazoF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim valX As String = ""

        If Not FormShownDone Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If
        AddToRtb0(TagDatumZeit(False), System.Drawing.Color.Green, True)
        AddToRtb0("Closing DOM ITT.", System.Drawing.Color.Blue, True)

        CancelProgram = True
        Timer1.Enabled = False
        Timer2.Enabled = False

        xWait0 = 200

        If Not RestartErrorMsgDone Then
            CloseDatabaseTimerAndListener()
        End If

        If TempEventDataHex <> "" Then
            On Error Resume Next
            Dim FName As String = AppDir & "temp-event.dat"
            DeleteFileData(FName)
            WriteDatFile(FName, TempEventDataHex)
            TempEventDataHex = ""
            On Error GoTo 0
        End If

        If touchscreenF_loaded Then
            touchscreenF.Close()
        End If
    End Sub

    Private Sub pelsazoF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    ''' <summary>
    ''' Each log pane opens its own log file in Notepad on double-click and writes any failure text
    ''' back into the same pane.
    ''' </summary>
    Private Sub rtb0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtb0.DoubleClick
        Dim valX As String = AppDir & "pelsazo.log"
        Dim irc As String = ""

        If Not StartProgram("notepad.exe " & valX, irc, True) Then
            AddToRtb0(irc, Color.Red, False)
        End If

    End Sub

    Private Sub rtb1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtb1.DoubleClick
        Dim valX As String = AppDir & "19021.log"
        Dim irc As String = ""

        If Not StartProgram("notepad.exe " & valX, irc, True) Then
            AddToRtb1(irc, Color.Red, False)
        End If
    End Sub

    Private Sub rtb2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtb2.DoubleClick
        Dim valX As String = AppDir & "10002.log"
        Dim irc As String = ""

        If Not StartProgram("notepad.exe " & valX, irc, True) Then
            AddToRtb2(irc, Color.Red, False)
        End If
    End Sub

    Private Sub rtb3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtb3.DoubleClick
        Dim valX As String = AppDir & "19000.log"
        Dim irc As String = ""

        If Not StartProgram("notepad.exe " & valX, irc, True) Then
            AddToRtb3(irc, Color.Red, False)
        End If
    End Sub

#End Region

    Private Sub _stb2_Panel0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stb2_Panel0.DoubleClick
        ' ..pelsazo.ini
        Dim valX As String
        ' Works only while Scroll Lock is on.
        If Not My.Computer.Keyboard.ScrollLock Then Exit Sub

        valX = ""
        StartProgram("Notepad.exe " & AppDir & "pelsazo.ini", valX, True)
        If valX <> "" Then
            MsgBox1(valX, MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    ''' <summary>
    ''' Wired to Panel1 and, like the ini shortcut, works only with Scroll Lock on. After a first
    ''' OK/Cancel confirmation, the second box adds OkCancel (1) and AbortRetryIgnore (2), giving
    ''' style 3, YesNoCancel. Yes clears the stored key and sets EventMode to "0", No keeps the
    ''' settings, and Cancel leaves. Yes and No both request cancellation and a restart.
    ''' </summary>
    Private Sub _stb2_Panel2_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _stb2_Panel1.DoubleClick
        ' reset key
        If Not My.Computer.Keyboard.ScrollLock Then Exit Sub
        Dim msg0$

        msg0 = lg(23)
        If MsgBox(msg0, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub

        msg0 = lg(24) & vbCrLf & "(" & lg(25) & ")"
        Select Case MsgBox(msg0, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore)
            Case MsgBoxResult.Yes
                WriteIniString(ITT_Inifile, "Settings", "PELSAZO_Key", "")
                WriteIniString(ITT_Inifile, "Settings", "EventMode", "0")
            Case MsgBoxResult.No
            Case Else
                Exit Sub

        End Select
        CancelProgramRequest = True
        RestartRequired = True
    End Sub

End Class
