' Routes log and status text from any thread onto the UI thread, and provides tick-count
' stopwatches and start-up helpers for sockets and a serial port. Four AddToRtb methods each
' marshal through Invoke, show timestamped text in a trimmed rich-text pane and append it to a log
' file; DisplayDebugMsg splits multi-line debug text into them. Two label helpers update a local
' text box and mirror the text to touchscreenF. Each stopwatch is armed with mode 1 and polled
' with mode 2, and the xWait properties poll theirs while pumping messages. CancelProgram
' suppresses all output, and DO_DEBUGMODE decides whether text is shown or only force-logged.
Imports System.Threading
Imports sylevio.winsock
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Net.Sockets
Imports skwcomm4

Partial Public Class pelsazoF

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Setting True also forces a 100 ms interval every time, replacing any interval set elsewhere;
    ''' setting False only stops the timer.
    ''' </summary>
    Private Property ComTimerEnabled() As Boolean
        Get
            Return comTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            If value Then
                comTimer.Interval = 100
                comTimer.Enabled = True
            Else
                comTimer.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Logs each non-blank CRLF-separated line of a debug message to rtb0 in dark violet and
    ''' empties the caller's string once handled, so passing the same buffer again does not log it
    ''' twice.
    ''' </summary>
    Private Sub DisplayDebugMsg(ByRef DebugMsg As String, ByVal WriteLogFileAnyway As Boolean)
        ' Other threads hand the whole message to the UI thread, so the lock below is only ever
        ' taken there.
        If rtb0.InvokeRequired Then
            ' A ByRef parameter cannot be captured by a lambda, so a local copy is used and
            ' written back into DebugMsg below.
            Dim Msg As String = DebugMsg
            ' Invoke blocks until the UI thread has run the nested call, which receives Msg by
            ' reference and clears it; when output is off or the program is cancelling, a
            ' non-blank message is discarded by blanking it.
            If Not CancelProgram AndAlso (DO_DEBUGMODE OrElse WriteLogFileAnyway) Then
                Me.Invoke(New MethodInvoker(Sub() DisplayDebugMsg(Msg, WriteLogFileAnyway)))
            ElseIf Trim(Msg) <> "" Then
                Msg = ""
            End If
            DebugMsg = Msg
            Exit Sub
        End If
        SyncLock DisplayDebugMsgLock
            Dim Token() As String
            Dim k As Integer
            If Trim(DebugMsg) <> "" Then
                ' Example: "a" & vbCrLf & vbCrLf & "b" splits into "a", "" and "b"; the blank
                ' middle token is skipped, giving two timestamped lines. A lone vbLf does not
                ' split here and stays inside one line.
                Token = Split(DebugMsg, vbCrLf)
                For k = 0 To UBound(Token)
                    If Trim(Token(k)) <> "" Then
                        AddToRtb0(Token(k), Color.DarkViolet, WriteLogFileAnyway)
                    End If
                Next k
                DebugMsg = ""
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Channel 0 log: shown on screen only in debug mode, and written to pelsazo.log whenever it
    ''' is shown or WriteLogFileAnyway is set. AddToRtb1, 2 and 3 follow the same rules for
    ''' 19021.log, 10002.log and 19000.log.
    ''' </summary>
    Private Sub AddToRtb0(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
        Dim xfile As String
        Dim RLen As Integer
        Dim i As Integer
        Dim ReducedText As String

        ' Checked before marshalling, so nothing is invoked or logged once CancelProgram is set.
        If CancelProgram Then
            Exit Sub
        End If

        ' With debug mode off and no forced write the call does nothing on any thread.
        If DO_DEBUGMODE = False Then
            If WriteLogFileAnyway = False Then
                Exit Sub
            End If
        End If

        If rtb0.InvokeRequired Then
            Dim d As New AddRtbCallback0(AddressOf AddToRtb0)
            ' Invoke is synchronous: the calling thread waits while the UI thread runs this same
            ' method with the same three arguments and repeats the checks there.
            Me.Invoke(d, New Object() {txt, SelCol, WriteLogFileAnyway})
        Else
            ' Outside debug mode a forced write skips the pane entirely and only reaches the log
            ' file below.
            If DO_DEBUGMODE = False Then
                If WriteLogFileAnyway = False Then
                    Exit Sub
                End If
            Else
                RLen = Len(rtb0.Text)
                ' Past 60000 characters the oldest text is cut at the first line break at or after
                ' character 20000, so only whole lines go. Example: with a vbLf at 1-based
                ' position 20005, selecting 20005 characters from 0 deletes everything up to and
                ' including that break.
                If RLen > 60000 Then
                    ' The pane is hidden and made writable only while it is trimmed, then restored
                    ' to read-only.
                    rtb0.Visible = False
                    rtb0.ReadOnly = False
                    ReducedText = rtb0.Text
                    i = InStr(20000, ReducedText, vbLf, CompareMethod.Text)
                    If i > 0 Then
                        rtb0.SelectionStart = 0
                        rtb0.SelectionLength = i
                        rtb0.SelectedText = ""
                    Else
                        ' With no line break past position 20000 there is no whole line to cut at,
                        ' so the pane is emptied.
                        rtb0.Text = ""
                    End If
                    RLen = Len(rtb0.Text)
                    rtb0.SelectionStart = RLen
                    rtb0.ReadOnly = True
                    rtb0.Visible = True
                End If
                ' Text is appended by moving the caret to the end and replacing the empty
                ' selection: first the time in black, then the message in the caller's colour
                ' ending in vbLf, the separator the trim search looks for.
                rtb0.SelectionStart = rtb0.Text.Length
                rtb0.SelectionColor = Color.Black
                rtb0.SelectedText = TimeString + ": "
                rtb0.SelectionStart = rtb0.Text.Length
                rtb0.SelectionColor = SelCol
                rtb0.SelectedText = txt & vbLf
            End If
            ' Every call that reaches this point writes the raw text, without the on-screen time
            ' prefix, whether it was shown or only forced.
            xfile = AppDir & "pelsazo.log"
            WriteLogFile(xfile, txt)
        End If
    End Sub

    ''' <summary>
    ''' Uses rtb1 and its own AddRtbCallback1 delegate; in this file only Udp1StartListener's
    ''' success message is sent here.
    ''' </summary>
    Private Sub AddToRtb1(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
        Dim xfile As String
        Dim RLen As Integer
        Dim i As Integer
        Dim ReducedText As String

        If CancelProgram Then
            Exit Sub
        End If

        If DO_DEBUGMODE = False Then
            If WriteLogFileAnyway = False Then
                Exit Sub
            End If
        End If

        If rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback1(AddressOf AddToRtb1)
            Me.Invoke(d, New Object() {txt, SelCol, WriteLogFileAnyway})
        Else
            If DO_DEBUGMODE = False Then
                If WriteLogFileAnyway = False Then
                    Exit Sub
                End If
            Else
                RLen = Len(rtb1.Text)
                ' Example: a pane of 60001 characters drops to about 40000 after the cut.
                If RLen > 60000 Then
                    rtb1.Visible = False
                    rtb1.ReadOnly = False
                    ReducedText = rtb1.Text
                    i = InStr(20000, ReducedText, vbLf, CompareMethod.Text)
                    If i > 0 Then
                        rtb1.SelectionStart = 0
                        rtb1.SelectionLength = i
                        rtb1.SelectedText = ""
                    Else
                        rtb1.Text = ""
                    End If
                    RLen = Len(rtb1.Text)
                    rtb1.SelectionStart = RLen
                    rtb1.ReadOnly = True
                    rtb1.Visible = True
                End If
                rtb1.SelectionStart = rtb1.Text.Length
                rtb1.SelectionColor = Color.Black
                rtb1.SelectedText = TimeString + ": "
                rtb1.SelectionStart = rtb1.Text.Length
                rtb1.SelectionColor = SelCol
                rtb1.SelectedText = txt & vbLf
            End If
            xfile = AppDir & "19021.log"
            WriteLogFile(xfile, txt)
        End If
    End Sub

    ''' <summary>
    ''' In this file rtb2 receives the second UDP listener's messages and the serial-port result,
    ''' with errors forced so they are written even outside debug mode.
    ''' </summary>
    Private Sub AddToRtb2(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
        Dim xfile As String
        Dim RLen As Integer
        Dim i As Integer
        Dim ReducedText As String

        If CancelProgram Then
            Exit Sub
        End If

        If DO_DEBUGMODE = False Then
            If WriteLogFileAnyway = False Then
                Exit Sub
            End If
        End If

        If rtb2.InvokeRequired Then
            Dim d As New AddRtbCallback2(AddressOf AddToRtb2)
            Me.Invoke(d, New Object() {txt, SelCol, WriteLogFileAnyway})
        Else
            If DO_DEBUGMODE = False Then
                If WriteLogFileAnyway = False Then
                    Exit Sub
                End If
            Else
                RLen = Len(rtb2.Text)
                If RLen > 60000 Then
                    rtb2.Visible = False
                    rtb2.ReadOnly = False
                    ReducedText = rtb2.Text
                    i = InStr(20000, ReducedText, vbLf, CompareMethod.Text)
                    If i > 0 Then
                        rtb2.SelectionStart = 0
                        rtb2.SelectionLength = i
                        rtb2.SelectedText = ""
                    Else
                        rtb2.Text = ""
                    End If
                    RLen = Len(rtb2.Text)
                    rtb2.SelectionStart = RLen
                    rtb2.ReadOnly = True
                    rtb2.Visible = True
                End If
                rtb2.SelectionStart = rtb2.Text.Length
                rtb2.SelectionColor = Color.Black
                rtb2.SelectedText = TimeString + ": "
                rtb2.SelectionStart = rtb2.Text.Length
                rtb2.SelectionColor = SelCol
                rtb2.SelectedText = txt & vbLf
            End If
            xfile = AppDir & "10002.log"
            WriteLogFile(xfile, txt)
        End If
    End Sub

    ''' <summary>
    ''' rtb3 receives the TCP listener's messages and also the error from Udp1StartListener, forced
    ''' to the file.
    ''' </summary>
    Private Sub AddToRtb3(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
        Dim xfile As String
        Dim RLen As Integer
        Dim i As Integer
        Dim ReducedText As String

        If CancelProgram Then
            Exit Sub
        End If

        If DO_DEBUGMODE = False Then
            If WriteLogFileAnyway = False Then
                Exit Sub
            End If
        End If

        If rtb3.InvokeRequired Then
            Dim d As New AddRtbCallback3(AddressOf AddToRtb3)
            Me.Invoke(d, New Object() {txt, SelCol, WriteLogFileAnyway})
        Else
            If DO_DEBUGMODE = False Then
                If WriteLogFileAnyway = False Then
                    Exit Sub
                End If
            Else
                RLen = Len(rtb3.Text)
                If RLen > 60000 Then
                    rtb3.Visible = False
                    rtb3.ReadOnly = False
                    ReducedText = rtb3.Text
                    i = InStr(20000, ReducedText, vbLf, CompareMethod.Text)
                    If i > 0 Then
                        rtb3.SelectionStart = 0
                        rtb3.SelectionLength = i
                        rtb3.SelectedText = ""
                    Else
                        rtb3.Text = ""
                    End If
                    RLen = Len(rtb3.Text)
                    rtb3.SelectionStart = RLen
                    rtb3.ReadOnly = True
                    rtb3.Visible = True
                End If
                rtb3.SelectionStart = rtb3.Text.Length
                rtb3.SelectionColor = Color.Black
                rtb3.SelectedText = TimeString + ": "
                rtb3.SelectionStart = rtb3.Text.Length
                rtb3.SelectionColor = SelCol
                rtb3.SelectedText = txt & vbLf
            End If
            xfile = AppDir & "19000.log"
            WriteLogFile(xfile, txt)
        End If
    End Sub

    ''' <summary>
    ''' Shows a status line in txt2 and passes the same text, duration and font height to
    ''' touchscreenF.SetInfoLabel. FontHeight defaults to 24; the error reports below pass 8.
    ''' </summary>
    Private Sub AddToInfoLabel(ByVal txt As String, ByVal xduration As Integer, Optional ByVal FontHeight As Integer = 24)
        If CancelProgram = True Then Exit Sub

        If txt2.InvokeRequired Then
            Dim d As New AddTxt2Callback(AddressOf AddToInfoLabel)
            ' All three values are packed so the UI-thread call keeps the caller's font height,
            ' not the default.
            Me.Invoke(d, New Object() {txt, xduration, FontHeight})
        Else
            txt2.Text = txt

            touchscreenF.SetInfoLabel(txt, xduration, FontHeight)
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling pattern for txt3, also passing the progress-bar flag and colour to
    ''' touchscreenF.SetMiddleLabel.
    ''' </summary>
    Private Sub AddToMiddleLabel(ByVal txt As String, ByVal xduration As Integer, ByVal DisplayProgressBar As Boolean, ByVal xColor As Color)
        If CancelProgram Then
            Exit Sub
        End If

        If txt3.InvokeRequired Then
            Dim d As New AddTxt3Callback(AddressOf AddToMiddleLabel)
            Me.Invoke(d, New Object() {txt, xduration, DisplayProgressBar, xColor})
        Else
            txt3.Text = txt

            touchscreenF.SetMiddleLabel(txt, xduration, DisplayProgressBar, xColor)

        End If
    End Sub
    ''' <summary>
    ''' One-shot stopwatch: mode 1 stores the start tick and duration and returns False; mode 2
    ''' returns False until the duration has passed, then True. Any other mode returns False.
    ''' </summary>
    Private Function PassThroughTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                PassThrough_StartTime = Get_TickCount
                PassThrough_Duration = msec
            Case 2
                ct = Get_TickCount
                ' If the current tick is below the stored start, the elapsed test is skipped and
                ' expiry is reported at once.
                If PassThrough_StartTime <= ct Then
                    ' Example: armed at tick 1000 with 500 ms, a check at 1400 gives 400 < 500 and
                    ' returns False; at 1500 it returns True.
                    If (ct - PassThrough_StartTime) < PassThrough_Duration Then
                        Return False
                    End If
                End If
                ' A zero duration makes every later check return True until mode 1 arms the timer
                ' again.
                PassThrough_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Same set/check logic on the StatusTimer_ fields, independent of the other stopwatches.
    ''' </summary>
    Private Function StatusTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                StatusTimer_StartTime = Get_TickCount
                StatusTimer_Duration = msec
            Case 2
                ct = Get_TickCount
                If StatusTimer_StartTime <= ct Then
                    If (ct - StatusTimer_StartTime) < StatusTimer_Duration Then
                        Return False
                    End If
                End If
                StatusTimer_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Same logic on the StatusTimer2_ fields.
    ''' </summary>
    Private Function StatusTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                StatusTimer2_StartTime = Get_TickCount
                StatusTimer2_Duration = msec
            Case 2
                ct = Get_TickCount
                If StatusTimer2_StartTime <= ct Then
                    If (ct - StatusTimer2_StartTime) < StatusTimer2_Duration Then
                        Return False
                    End If
                End If
                StatusTimer2_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Same logic on the SendEvent_ fields.
    ''' </summary>
    Private Function SendEventTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                SendEvent_StartTime = Get_TickCount
                SendEvent_Duration = msec
            Case 2
                ct = Get_TickCount
                If SendEvent_StartTime <= ct Then
                    If (ct - SendEvent_StartTime) < SendEvent_Duration Then
                        Return False
                    End If
                End If
                SendEvent_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Same logic on the PSrvAlive_ fields.
    ''' </summary>
    Private Function PSrvAliveTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                PSrvAlive_StartTime = Get_TickCount
                PSrvAlive_Duration = msec
            Case 2
                ct = Get_TickCount
                If PSrvAlive_StartTime <= ct Then
                    If (ct - PSrvAlive_StartTime) < PSrvAlive_Duration Then
                        Return False
                    End If
                End If
                PSrvAlive_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Same logic on the TrsData_ fields.
    ''' </summary>
    Private Function TrsDataTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                TrsData_StartTime = Get_TickCount
                TrsData_Duration = msec
            Case 2
                ct = Get_TickCount
                If TrsData_StartTime <= ct Then
                    If (ct - TrsData_StartTime) < TrsData_Duration Then
                        Return False
                    End If

                End If
                TrsData_Duration = 0
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Blocks the caller for the given milliseconds while DoEvents keeps the form processing
    ''' messages; for example, xWait0 = 250 returns once at least 250 ms have passed.
    ''' </summary>
    Private WriteOnly Property xWait0() As Integer
        Set(ByVal value As Integer)
            xWait0Timer(value, 1)
            ' DoEvents lets other handlers run during the wait, and one that also sets xWait0
            ' rearms the same Static timer this loop polls.
            While xWait0Timer(0, 2) = False
                DoEvents()
            End While
        End Set
    End Property
    ''' <summary>
    ''' Static locals keep the start and duration between calls, so no class fields are needed; in
    ''' mode 2 the msec argument is ignored.
    ''' </summary>
    Private Function xWait0Timer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static xWait0_StartTime As Integer
        Static xWait0_Duration As Integer
        Dim ct As Integer
        '1 is settimer, 2 is check timer
        Select Case mode
            Case 1
                xWait0_StartTime = Get_TickCount
                xWait0_Duration = msec
            Case 2
                ct = Get_TickCount
                ' Or evaluates both tests. A start tick ahead of the current one, or elapsed time
                ' reaching the duration, ends the wait; otherwise the default False is returned.
                If xWait0_StartTime > ct Or (ct - xWait0_StartTime) >= xWait0_Duration Then
                    xWait0_Duration = 0
                    xWait0Timer = True
                End If
        End Select
    End Function
    ''' <summary>
    ''' Same blocking wait as xWait0, with its own Static timer in xWait1Timer.
    ''' </summary>
    Private WriteOnly Property xWait1() As Integer
        Set(ByVal value As Integer)
            xWait1Timer(value, 1)
            While xWait1Timer(0, 2) = False
                DoEvents()
            End While
        End Set
    End Property
    Private Function xWait1Timer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static xWait1_StartTime As Integer
        Static xWait1_Duration As Integer
        Dim ct As Integer
        '1 is settimer, 2 is check timer
        Select Case mode
            Case 1
                xWait1_StartTime = Get_TickCount
                xWait1_Duration = msec
            Case 2
                ct = Get_TickCount
                If xWait1_StartTime > ct Or (ct - xWait1_StartTime) >= xWait1_Duration Then
                    xWait1_Duration = 0
                    xWait1Timer = True
                End If
        End Select
    End Function
    ''' <summary>
    ''' Same blocking wait, with its own Static timer in xWait2Timer.
    ''' </summary>
    Private WriteOnly Property xWait2() As Integer
        Set(ByVal value As Integer)
            xWait2Timer(value, 1)
            While xWait2Timer(0, 2) = False
                DoEvents()
            End While
        End Set
    End Property
    Private Function xWait2Timer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static xWait2_StartTime As Integer
        Static xWait2_Duration As Integer
        Dim ct As Integer
        '1 is settimer, 2 is check timer
        Select Case mode
            Case 1
                xWait2_StartTime = Get_TickCount
                xWait2_Duration = msec
            Case 2
                ct = Get_TickCount
                If xWait2_StartTime > ct Or (ct - xWait2_StartTime) >= xWait2_Duration Then
                    xWait2_Duration = 0
                    xWait2Timer = True
                End If
        End Select
    End Function

    Private Sub DisableScreenSaver()
    End Sub

    ''' <summary>
    ''' Binds a UDP socket on all local interfaces at udpConnectPort1, creating it on first use and
    ''' reusing it afterwards. Returns True only when binding and listening both succeed.
    ''' </summary>
    Private Function Udp1StartListener() As Boolean
        On Error GoTo ErrorHandler
        Dim errMsg As String
        If udpSock1 Is Nothing Then udpSock1 = New sylevio.winsock
        With udpSock1
            .Protocol = ProtocolType.Udp
            .LocalIP = "0.0.0.0"
            .Bind(udpConnectPort1, "")
            .Listen()
        End With
        AddToRtb1("UDP Listener started...", Color.Blue, False)
        Udp1StartListener = True
ProgramExit:
        Exit Function
' On failure the return value keeps its default False, the error is force-logged to rtb3 and shown
' on the touchscreen with duration -1 and font height 8; Resume clears the error state before
' leaving.
ErrorHandler:
        errMsg = BuildErrMsg(Err, "Udp1StartListener - " & udpSock1.LocalIP & " - " & udpConnectPort1)
        AddToRtb3(errMsg, Color.Red, True)
        touchscreenF.SetInfoLabel(errMsg, -1, 8)
        Resume ProgramExit
    End Function

    ''' <summary>
    ''' Same set/check logic on the TcpCheckTime_ fields.
    ''' </summary>
    Private Function TcpCheckConnectionDurationTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '1 is settimer, 2 is check timer
        Dim ct As Integer
        Select Case mode
            Case 1
                TcpCheckTime_StartTime = Get_TickCount
                TcpCheckTime_Duration = msec
            Case 2
                ct = Get_TickCount
                If TcpCheckTime_StartTime <= ct Then
                    If (ct - TcpCheckTime_StartTime) < TcpCheckTime_Duration Then
                        Return False
                    End If
                End If
                TcpCheckTime_Duration = 0
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Same start-up on udpSock2 and udpConnectPort2, with both the success and the error message
    ''' going to rtb2.
    ''' </summary>
    Private Function Udp2StartListener() As Boolean
        On Error GoTo ErrorHandler
        Dim errMsg As String
        If udpSock2 Is Nothing Then udpSock2 = New sylevio.winsock
        With udpSock2
            .Protocol = ProtocolType.Udp
            .LocalIP = "0.0.0.0"
            .Bind(udpConnectPort2, "")
            .Listen()
        End With
        AddToRtb2("UDP Listener started...", Color.Blue, False)
        Udp2StartListener = True
ProgramExit:
        Exit Function
ErrorHandler:
        errMsg = BuildErrMsg(Err, "Udp2StartListener - " & udpSock2.LocalIP & " - " & udpConnectPort2)
        AddToRtb2(errMsg, Color.Red, True)
        touchscreenF.SetInfoLabel(errMsg, -1, 8)
        Resume ProgramExit
    End Function

    ''' <summary>
    ''' TCP listener on all local interfaces at tcpConnectPort; unlike the UDP helpers it sets
    ''' LocalPort and calls Listen(True) instead of Bind.
    ''' </summary>
    Private Function TcpStartListener() As Boolean
        On Error GoTo ErrorHandler
        Dim errMsg As String
        If tcpListenerSocket Is Nothing Then tcpListenerSocket = New sylevio.winsock
        With tcpListenerSocket
            .Protocol = ProtocolType.Tcp
            .LocalIP = "0.0.0.0"
            .LocalPort = tcpConnectPort
            .Listen(True)
        End With
        AddToRtb3("TCP Listener started...", Color.Blue, False)
        TcpStartListener = True
ProgramExit:
        Exit Function
ErrorHandler:
        errMsg = BuildErrMsg(Err, "TcpStartListener - " & tcpListenerSocket.LocalIP & " - " & tcpConnectPort)
        AddToRtb3(errMsg, Color.Red, True)
        touchscreenF.SetInfoLabel(errMsg, -1, 8)
        Resume ProgramExit
    End Function

    ''' <summary>
    ''' Opens xcom1 on DEVICE_COM_A at 38400 baud, no parity, 8 data bits and 1 stop bit, with no
    ''' handshaking and RTS off. PortOpen is set last, after all the line settings.
    ''' </summary>
    Private Function Open_COM_A() As Boolean
        On Error GoTo ErrorHandler
        Dim errMsg As String
        'try to start com1
        With xcom1
            .CommPort = DEVICE_COM_A
            .Handshaking = skwcomm4.xcomm.HandshakeEnum.comNone
            .Settings = "38400,n,8,1"
            .RTSEnable = False
            .PortOpen = True
        End With
        AddToRtb2(USINGX.using1I("COM# opened...", DEVICE_COM_A), System.Drawing.Color.Blue, False)
        Open_COM_A = True
ProgramExit:
        Exit Function
ErrorHandler:
        ' The error text repeats the port and line settings, so the log shows which open attempt
        ' failed.
        errMsg = BuildErrMsg(Err, "Open COM " & DEVICE_COM_A & " - 38400,n,8,1")
        AddToRtb2(errMsg, Color.Red, True)
        touchscreenF.SetInfoLabel(errMsg, -1, 8)
        Resume ProgramExit
    End Function

End Class
