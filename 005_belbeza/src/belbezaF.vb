' Runs a UDP service in a Windows form: a background thread receives device packets, matches the
' sender against the device table, unpacks and answers the encrypted dialog, looks the reported
' transponder up in the ELS database, sends the resulting command list over xsock and writes the
' new valid-to back. Timers on the UI thread show status, watch global atoms, refresh master data
' and reconnect the database. Shared flags tie them together: CancelProgram stops every loop and
' tick, CheckStammNrActive makes the listener wait for a master-data query, and
' HandleUdpDataActive and HandleTrsDataActive hold Timer2's query off while a packet is in work.
Option Explicit On 

Public Class belbezaF

    ''' <summary>
    ''' Ticks every 5 seconds once InitProgram has started the listener; its handler counts
    ''' connected and disconnected ticks to retry the database and to raise the daily full-check and
    ''' log-file flags.
    ''' </summary>
    Private WithEvents udpTimer As New System.Windows.Forms.Timer
    Private DisplayDebugMsgLock As New Object
    ''' <summary>
    ''' Created and bound to LocalIP and UDP_PortAddr by Listener_Thread. Send_CommandData sends
    ''' replies through the same socket, so they leave from the listening port;
    ''' CloseDatabaseTimerAndListener closes it to make the blocked Receive throw and end the
    ''' thread.
    ''' </summary>
    Private listSocket As System.Net.Sockets.UdpClient
    Private listThread As Threading.Thread

    ''' <summary>
    ''' Result record handed from Handle_TrsData to Handle_TrsData2 for the same packet; only the
    ''' listener thread fills and reads it, so the two must run in that order for each packet or
    ''' Handle_TrsData2 sees the previous packet's values.
    ''' </summary>
    Private TrsProgData255 As CONSTS1.TrsProgData255Type

    ''' <summary>
    ''' LocalHostName and LocalIP are filled in belbezaF_Load before InitProgram starts the
    ''' listener, which binds to LocalIP; UDP_IPAddr must be set first because GetLocalIP uses it as
    ''' a prefix filter.
    ''' </summary>
    Private LocalHostName As String = ""
    Private LocalIP As String = ""
    Private UDP_PortAddr As Integer
    Private UDP_IPAddr As String = ""

    ''' <summary>
    ''' Both counters are raised on the listener thread and copied into the status bar by Timer2
    ''' only when they differ from the value it showed last.
    ''' </summary>
    Private PSRV_ConnectionCounter As Integer   'nur als Statistik
    Private ITT_TrsProgFailedCounter As Integer

    ''' <summary>
    ''' Re-entry guards for the two tick handlers: while a tick is still running, a later tick of
    ''' the same timer returns at once.
    ''' </summary>
    Private Timer1Busy As Boolean
    Private Timer2Busy As Boolean
    Private InitProgramOk As Boolean
    ''' <summary>
    ''' FormShownDone blocks closing until belbezaF_Shown has run; ListenerStartOk becomes True only
    ''' after the socket is bound and gates Timer2's master-data query.
    ''' </summary>
    Private FormShownDone As Boolean
    Private ListenerStartOk As Boolean

    ''' <summary>
    ''' Set in belbezaF_Shown when neither debug mode nor the IDE is active; Timer2 consumes it once
    ''' to show the tray icon and hide the window.
    ''' </summary>
    Private SetNotifyIcon As Boolean
    Public SQLConnectionELSTA As System.Data.SqlClient.SqlConnection
    Public SQLCommandELSTA As System.Data.SqlClient.SqlCommand

#Region "Form-EventProcedures"

    ''' <summary>
    ''' Shows the tray icon with the window title, padded by one space on each side, as its tooltip.
    ''' </summary>
    Private Sub NotifyIcon()
        With NotifyIcon1
            .Text = " " & Me.Text & " "
            .Visible = True
        End With
    End Sub

    Private Delegate Sub DisplayDebugMsgCallback(ByRef DebugMsg As String, ByVal WriteRtbAnyway As Boolean)

    ''' <summary>
    ''' Splits a possibly multi-line message on CRLF and writes each non-blank line in DarkViolet
    ''' through AddToRtb2, then empties the caller's variable. For example "A", CRLF, CRLF, "B"
    ''' gives two lines, A and B; a blank or all-space message is left unchanged and nothing is
    ''' written.
    ''' </summary>
    Private Sub DisplayDebugMsg(ByRef DebugMsg As String, ByVal WriteRtbAnyway As Boolean)

        ' Calls from other threads run on the UI thread, so the lock is never held while waiting
        ' for it.
        If Me.InvokeRequired Then
            ' The arguments go in an array because Invoke writes ByRef results back into it;
            ' reading args(0) afterwards copies the cleared message back to the caller's variable.
            Dim args As Object() = New Object() {DebugMsg, WriteRtbAnyway}
            Me.Invoke(New DisplayDebugMsgCallback(AddressOf DisplayDebugMsg), args)
            DebugMsg = CStr(args(0))
            Exit Sub
        End If

        SyncLock DisplayDebugMsgLock
            If Trim(DebugMsg) <> "" Then
                Dim DebugMsgV() As String = Split(DebugMsg, vbCrLf)
                Dim k As Integer
                For k = 0 To UBound(DebugMsgV)
                    If Trim(DebugMsgV(k)) <> "" Then
                        AddToRtb2(DebugMsgV(k), Color.DarkViolet, WriteRtbAnyway)
                    End If
                Next k
                ' Clearing the ByRef text means a caller that reuses the same variable does not
                ' write the message a second time.
                DebugMsg = ""
            End If
        End SyncLock

    End Sub

    Public Delegate Sub AddRtbCallback2(ByVal txt As String, ByVal SelCol As Color, ByVal WriteRtbAnyway As Boolean)
    ''' <summary>
    ''' Shorthand for AddToRtb2 without forcing: such lines reach the window only in debug mode, but
    ''' are still passed to Write_LogFile when the log file is enabled.
    ''' </summary>
    Public Sub AddToRtb(ByVal txt As String, ByVal SelCol As Color)
        AddToRtb2(txt, SelCol, False)
    End Sub
    ''' <summary>
    ''' Writes one line to the window and passes it to Write_LogFile. The outer test decides whether
    ''' anything happens at all; the inner test decides window output, always in debug mode and in
    ''' the IDE only for forced lines. When the window part is skipped TagZeit stays empty, so
    ''' Write_LogFile receives the bare text without the timestamp prefix.
    ''' </summary>
    Public Sub AddToRtb2(ByVal txt As String, ByVal SelCol As Color, ByVal WriteRtbAnyway As Boolean)
        Dim lenRtb2 As Integer

        Dim TagZeit As String = ""

        ' Once CancelProgram is set nothing more is written, neither to the window nor to the log;
        ' belbezaF_FormClosing therefore writes its closing lines before setting the flag.
        If CancelProgram Then
            Exit Sub
        End If

        If DO_DEBUGMODE OrElse WriteRtbAnyway OrElse IDE_ACTIVE OrElse Not DisableLogFile Then

            ' From the listener thread the call is re-issued on the UI thread and Invoke blocks
            ' until it has run there, which is why shutdown must keep pumping messages while it
            ' waits for that thread.
            If rtb2.InvokeRequired Then
                Dim d As New AddRtbCallback2(AddressOf AddToRtb2) 'Selbstreferenz!
                rtb2.Invoke(d, New Object() {txt, SelCol, WriteRtbAnyway})
                Exit Sub
            End If

            If DO_DEBUGMODE OrElse (IDE_ACTIVE AndAlso WriteRtbAnyway) Then

                lenRtb2 = Len(rtb2.Text)

                ' Trimming: when the text exceeds MAX_RTBTEXTLEN, everything up to and including
                ' the first line feed found at or after character CLR_RTBTEXTLEN is deleted, so
                ' the kept text starts on a line boundary. If that line feed is at position 1012,
                ' a selection of length 1012 from start 0 removes characters 1 to 1012; with no
                ' such line feed the whole box is cleared.
                If lenRtb2 > MAX_RTBTEXTLEN Then

                    ' The box is hidden during the cut so it is not redrawn part-way, and it is
                    ' made writable only for the deletion.
                    rtb2.Visible = False
                    rtb2.ReadOnly = False
                    Dim xtext As String = rtb2.Text
                    Dim posX As Integer = InStr(CLR_RTBTEXTLEN, xtext, vbLf, CompareMethod.Text)
                    If posX > 0 Then
                        rtb2.SelectionStart = 0
                        rtb2.SelectionLength = posX
                        rtb2.SelectedText = ""
                    Else
                        rtb2.Text = ""
                    End If
                    lenRtb2 = Len(rtb2.Text)
                    rtb2.SelectionStart = lenRtb2
                    rtb2.ReadOnly = True
                    rtb2.Visible = True

                End If

                ' The timestamp (current date and time plus TimerXXX) goes in first in brown, then
                ' the caret is moved to the end again so the message itself gets SelCol.
                rtb2.SelectionStart = rtb2.Text.Length
                rtb2.SelectionColor = Color.Brown
                TagZeit = Now.ToString & "::" & TimerXXX() & ": "
                rtb2.SelectedText = TagZeit
                rtb2.SelectionStart = rtb2.Text.Length
                rtb2.SelectionColor = SelCol
                ' Appended: Mono's RichTextBox loses its caret when a selection behind a wrapped line is replaced.
                rtb2.AppendText(txt & vbLf)

            End If

            ' Reached whenever the outer test passed, even when the window part was skipped.
            Write_LogFile(TagZeit & txt)

        End If

    End Sub

    ''' <summary>
    ''' Writes the start lines and, only when CheckPSrvFileDat succeeds, starts the listener thread
    ''' and the 5-second udpTimer. Returns False otherwise, which makes belbezaF_Load end the
    ''' process with exit code 1; the listener binds to LocalIP, so Load must have set it before
    ''' this call.
    ''' </summary>
    Private Function InitProgram() As Boolean

        AddToRtb2(TagDatumZeit(False), Color.Green, True)
        AddToRtb2(using1S(lg(45) & " ...", AppTitle), Color.Blue, True)

        If CheckPSrvFileDat() Then

            listThread = New Threading.Thread(AddressOf Listener_Thread)
            listThread.Start()

            udpTimer.Interval = 5000 '5 sec
            udpTimer.Enabled = True

            InitProgramOk = True

            InitProgram = True

        End If


    End Function

    ''' <summary>
    ''' Shutdown sequence: close the UDP socket and wait for the listener thread, then disconnect
    ''' the database, close xsock, stop udpTimer and drop AES and IPF. It expects CancelProgram to
    ''' be True already, so the listener leaves its loop on the socket error instead of reporting
    ''' it.
    ''' </summary>
    Private Sub CloseDatabaseTimerAndListener()

        Dim DebugMsg As String = ""

        If listThread IsNot Nothing Then
            If listThread.IsAlive Then
                ' Closing the socket makes the blocking Receive in Listener_Thread throw; with
                ' CancelProgram set the thread then ends.
                listSocket.Close()
                ' A packet still in work uses the database and xsock, so they are released only
                ' after the thread has ended. Its window output is served meanwhile.
                While listThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    listThread.Join(100)
                End While
            End If
        End If

        '######### Database
        If els5db1 IsNot Nothing Then
            ' Runs only after the thread has ended, so no packet can still be using els5db1; the
            ' reference is dropped afterwards.
            Call els5db1.els5_DisconnectQuadalin(DebugMsg)
            els5db1 = Nothing
        End If

        If xsock IsNot Nothing Then
            If xsock.PortOpen Then
                Call SR_CloseSocket(DebugMsg)
            End If
            xsock = Nothing
        End If

        ' udpTimer is stopped only after the database is gone; its handler returns at once while
        ' CancelProgram is set, so it cannot reconnect in between.
        udpTimer.Enabled = False
        Call DoEvents(False)

        AES = Nothing
        IPF = Nothing

    End Sub


    ''' <summary>
    ''' Scrolls the log to its end when the window returns from minimized to normal. The static
    ''' LastWindowState remembers the previous state across calls; going from maximized to normal
    ''' does not trigger the scroll.
    ''' </summary>
    Private Sub belbezaF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Static LastWindowState As FormWindowState

        Select Case Me.WindowState

            Case System.Windows.Forms.FormWindowState.Minimized

                LastWindowState = FormWindowState.Minimized
                Exit Sub

            Case System.Windows.Forms.FormWindowState.Maximized

                LastWindowState = FormWindowState.Maximized
                Exit Sub

            Case Else

                If LastWindowState = FormWindowState.Minimized Then
                    ' Setting SelectionStart to 0 and then to the text length moves the caret away
                    ' and back, which brings the last line into view; hiding the box meanwhile
                    ' avoids visible flicker.
                    rtb2.Visible = False
                    rtb2.SelectionStart = 0
                    rtb2.SelectionStart = Len(rtb2.Text)
                    rtb2.Visible = True
                End If
                LastWindowState = FormWindowState.Normal

        End Select

    End Sub

    ''' <summary>
    ''' Runs once the form is visible. The first Timer1 tick is called directly so the clock and
    ''' status appear at once rather than after a second.
    ''' </summary>
    Private Sub belbezaF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        stb2.Items(0).Text = Format2(AppTitle & ": " & LocalHostName, LocalIP)

        Timer1_Tick(Me, New System.EventArgs())
        Timer1.Interval = 1000
        Timer1.Enabled = True

        Timer2.Interval = 1000
        Timer2.Enabled = True

        ' Tray mode is chosen only outside debug mode and the IDE and is carried out by Timer2;
        ' from here on FormShownDone lets the form be closed.
        Me.SetNotifyIcon = (Not DO_DEBUGMODE AndAlso Not IDE_ACTIVE)
        Me.FormShownDone = True

    End Sub

    ''' <summary>
    ''' Sets up captions and status panels, fixes the UDP port and address, finds the local host
    ''' name and IP, and calls InitProgram. The order matters: UDP_IPAddr is set before GetLocalIP,
    ''' which filters by it, and both before InitProgram, whose listener binds to LocalIP.
    ''' </summary>
    Private Sub belbezaF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If DO_DEBUGMODE Then
            LoadFormSettings(Me)
        End If
        Me.Text = Format2(AppTitle, lg(1))

        stb1.Items(0).Text = ""
        stb1.Items(0).ToolTipText = "ELS5-ACM-ITT-Server"

        stb1.Items(1).ForeColor = Color.DarkGreen
        stb1.Items(1).Text = "---"
        stb1.Items(1).AutoSize = True
        stb1.Items(1).ToolTipText = lg(2)

        stb1.Items(2).ForeColor = Color.Red
        stb1.Items(2).Text = "---"
        stb1.Items(2).AutoSize = True
        stb1.Items(2).ToolTipText = lg(3)

        stb1.Items(3).Visible = False
        stb1.Items(4).Visible = False
        stb1.Items(5).Visible = False

        UDP_PortAddr = udpConnectPort
        UDP_IPAddr = PServIP

        LocalHostName = System.Net.Dns.GetHostName()
        LocalIP = GetLocalIP()

        ' Without a usable configuration the process ends here with exit code 1, before the form
        ' is shown.
        If Not InitProgram() Then
            AddToRtb2(lg(4), Color.Red, True)
            System.Environment.Exit(1)
        End If

        ' Outside debug mode and the IDE the form shows only the info picture and label, without
        ' control box, log box, status bars or taskbar button, and the exit menu item gets its
        ' text from lg(5).
        If Not DO_DEBUGMODE AndAlso Not IDE_ACTIVE Then

            Me.ControlBox = False
            rtb2.Visible = False
            stb1.Visible = False
            stb2.Visible = False
            Me.ShowInTaskbar = False

            pic1.Visible = True

            lblInfo.Text = Me.Text
            lblInfo.Visible = True

            cmStrip1_exit.Text = lg(5)

        End If

        If StartMinimized Then
            Me.WindowState = FormWindowState.Minimized
        End If

    End Sub

    ''' <summary>
    ''' Refuses to close, with a beep, until belbezaF_Shown has finished. Otherwise it logs the
    ''' closing lines, sets CancelProgram so every loop and tick stops, disables Timer1 and Timer2,
    ''' waits 200 ms and then shuts down listener, database and sockets in that order.
    ''' </summary>
    Private Sub belbezaF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not FormShownDone Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If

        If DO_DEBUGMODE Then
            SaveFormSettings(Me)
        End If

        ' Written before CancelProgram is set, because AddToRtb2 drops every line afterwards.
        AddToRtb2(TagDatumZeit(False), Color.Green, True)
        AddToRtb2("Closing ELS5 ISRV", Color.Blue, True)

        CancelProgram = True

        Timer1.Enabled = False
        Timer2.Enabled = False

        If DO_DEBUGMODE Then
            NotifyIcon1.Dispose()
        End If

        pause(200)

        ' CloseDatabaseTimerAndListener waits for the listener thread, so Stop_els5db runs only
        ' when no packet is in work.
        Call CloseDatabaseTimerAndListener()
        Call Stop_els5db()

    End Sub

    ''' <summary>
    ''' Closing is deferred to ExitTimer 100 ms later, so Me.Close runs from a timer tick rather
    ''' than inside the menu click handler.
    ''' </summary>
    Private Sub cmStrip1_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmStrip1_exit.Click
        ExitTimer.Interval = 100
        ExitTimer.Start()
    End Sub

    ''' <summary>
    ''' With Shift held, saves the window contents as RTF to belbeza.rtf in AppDir and opens it in
    ''' write.exe; otherwise opens belbeza.log in Notepad. Errors from StartProgram or from the save
    ''' are written in red.
    ''' </summary>
    Private Sub rtb2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtb2.DoubleClick

        Dim ErrMsg As String = ""
        Dim LogFile As String = ""

        Try

            If My.Computer.Keyboard.ShiftKeyDown Then

                LogFile = AppDir & "belbeza.rtf"
                rtb2.SaveFile(LogFile)
                If Not StartProgram("write.exe " & LogFile, ErrMsg, True) Then
                    AddToRtb(ErrMsg, Color.Red)
                End If

            Else

                LogFile = AppDir & "belbeza.log"
                If Not StartProgram("notepad.exe " & LogFile, ErrMsg, True) Then
                    AddToRtb(ErrMsg, Color.Red)
                End If

            End If

        Catch ex As Exception
            AddToRtb(LogFile & ": " & ex.Message, Color.Red)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the ITT ini file in Notepad when the first status panel is double-clicked.
    ''' </summary>
    Private Sub _stb2_Panel0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stb2_Panel0.DoubleClick

        Dim ErrMsg As String = ""

        If Not StartProgram("Notepad.exe " & ITT_Inifile, ErrMsg, True) Then
            AddToRtb(ErrMsg, Color.Red)
        End If

    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Looks the transponder up in the ELS database and turns its data into the command list
    ''' TrsProgDataArray that SR_SendData sends to the device, storing what Handle_TrsData2 needs in
    ''' TrsProgData255. Returns True only when transponder, device, settings and zone were read and
    ''' Build_TrsProgData produced data without a database error; on False DebugMsg holds the reason
    ''' and TrsProgDataArray is untouched. Every list built here ends with an A700 entry carrying
    ''' zone byte 00 followed by an F45F40 entry, which SR_SendData holds back as its failure tail.
    ''' </summary>
    Private Function Handle_TrsData(ByVal dTyp2 As String, _
                                    ByVal dSNr8 As String, _
                                    ByVal tTyp2 As String, _
                                    ByVal tSNr8 As String, _
                                    ByVal objPwdOk As Boolean, _
                                    ByVal block1 As String, _
                                    ByRef DebugMsg As String, _
                                    ByRef TrsProgDataArray() As String) As Boolean


        'TrsProgDataArray (alle  Methoden)
        'EC01#121CF 0160 100D 010118FF 000AFF26 13000155 00050000
        'EC02#01D6DECE 0000FF63  F45F000 C12613000000  A7000C12613000000A0010000FFFFFF001F00  EC00130000000000A001
        'EF -- FF00  F45F 40   0C126130000000

        Dim StammData_Sts(13) As String ' antwort $E4

        Dim dx As String
        Dim ST_C7 As String
        Dim ST_C8 As String

        Dim xname As String
        Dim xzeit As String
        Dim gsB As String

        Dim guVonW As String
        Dim guVon18 As String
        Dim guBis18 As String

        Dim StammNr As Integer = 1
        Dim SDeviceNr As Integer
        Dim ProgIncomplete As Integer
        Dim ZZone As Integer = -1
        Dim ust As Integer
        Dim aLen As Integer

        Dim DbErr As Boolean
        Dim TNotValid As Boolean
        Dim TCheckAccess As Boolean
        Dim CheckAccessOk As Boolean
        Dim CompareValidGE As Boolean
        Dim ValidToEqual As Boolean
        Dim DoValidNotNeccessary As Boolean
        Dim WriteAll As Boolean
        Dim ObjectPWDDone As Boolean


        Dim ms() As String = {"", "", "", "", ""}
        Dim pbits As Integer
        Dim zzzh As String

        Dim ErrMsg As String

        Handle_TrsData = False
        DebugMsg = ""  'notwendig, wird als ByRef retourniert

        ' Checked first so a lost database connection gives a clear message rather than a failing
        ' query.
        If Not ElsConOk Then
            DebugMsg = AddByCrLf(DebugMsg, "No connection to ELS-Database.!")
            Exit Function
        End If

        ' Three outcomes: the query fails, the transponder is unknown (StammNr comes back as -1),
        ' or it is found and StammNr holds its number. The first two return False with the
        ' messages in DebugMsg.
        If Not els5db1.Check_NextStammNr(StammNr, DebugMsg, tTyp2, tSNr8) Then
            DebugMsg = AddByCrLf(DebugMsg, "Error: Query transponder in ELS database.!")
            DebugMsg = AddByCrLf(DebugMsg, using2S(lg(6), tTyp2, tSNr8))
            DebugMsg = AddByCrLf(DebugMsg, lg(7))
        ElseIf StammNr = -1 Then
            ErrMsg = "Transponder not found in ELS database.!"
            DebugMsg = AddByCrLf(DebugMsg, ErrMsg)
            ErrMsg = using2S(lg(6), tTyp2, tSNr8)
            DebugMsg = AddByCrLf(DebugMsg, ErrMsg)
        Else   'TRANSPONDER_FOUND

            ' Messages from a successful lookup are written out now, so from here on DebugMsg
            ' carries only failures.
            If DebugMsg <> "" Then
                AddToRtb2(DebugMsg, Color.Black, False)
                DebugMsg = ""
            End If
            ' Device number first, then the five valid-to setting strings into ms (entries 0 to
            ' 4); either call failing returns False.
            If Not els5db1.Get_ELS_DeviceNr(dTyp2, dSNr8, SDeviceNr, DebugMsg) OrElse _
               Not els5db1.Get_ELS_SetValidTo(SDeviceNr, ms, DebugMsg) Then
                Exit Function
            End If

            ' The master type picks one ms entry; types above 4 use entry 0.
            ust = StammData._02_StammTyp
            If ust > 4 Then
                ust = 0
            End If

            ' Characters 7 and 8 of that entry are a hex byte of flags: bit value 2 sets
            ' TCheckAccess, and bit value 1 clear selects the greater-or-equal valid-to
            ' comparison. For example "03" gives pbits 3, so TCheckAccess is True and
            ' CompareValidGE is False.
            pbits = valHexStrI(Mid(ms(ust), 7, 2))

            TCheckAccess = (pbits And 2) = 2

            Dim checkCode1 As Integer
            ' The zone for this transponder and device becomes a one-byte code: 0 stays 0, 32
            ' becomes 1 and any other zone n becomes n + 1, so zone 5 gives code 6 and zzzh "06".
            ' If the call fails the function returns False with nothing built.
            If els5db1.Get_ELS_DeviceRechte(StammNr, SDeviceNr, ZZone, DebugMsg) Then

                If ZZone = 0 Then
                    checkCode1 = 0
                ElseIf ZZone = 32 Then
                    checkCode1 = 1
                Else
                    checkCode1 = ZZone + 1
                End If
                zzzh = Hex0(checkCode1, 2)

                CompareValidGE = (pbits And 1) = 0

                xname = NameVorname(StammData._05_Name, StammData._06_Vorname)
                If StammData._04_KartenNr <> "" Then
                    xzeit = karte & ": " & StammData._04_KartenNr
                    xname = xname & " / " & xzeit
                End If

                If StammData._10_gesperrt Then
                    gsB = "1"
                Else
                    gsB = "0"
                End If
                ' Mid(..., 1, 19) keeps the date and the time to the second, the same 19-character
                ' form the code writes as a literal below. guVon18 holds the _12_Gueltig_bis value
                ' and becomes the valid-to in TrsProgData255 unless a branch below replaces it.
                guBis18 = Mid(StammData._17_ST_T1, 1, 19)
                guVonW = Mid(StammData._11_Gueltig_von, 1, 19)
                guVon18 = Mid(StammData._12_Gueltig_bis, 1, 19)

                ' The 14 slots are filled in a fixed order for Build_TrsProgData; slot 1 holds
                ' StammNr as text and slot 2 the master type as two hex digits.
                StammData_Sts(0) = guBis18
                StammData_Sts(1) = StammNr
                StammData_Sts(2) = Hex0(StammData._02_StammTyp, 2)
                StammData_Sts(3) = tSNr8
                StammData_Sts(4) = StammData._04_KartenNr
                StammData_Sts(5) = StammData._05_Name
                StammData_Sts(6) = StammData._06_Vorname
                StammData_Sts(7) = StammData._07_Feld1
                StammData_Sts(8) = StammData._08_Feld2
                StammData_Sts(9) = StammData._09_Feld3
                StammData_Sts(10) = gsB              ' 0=nicht gesperrt / 1=gesperrt
                StammData_Sts(11) = guVonW
                StammData_Sts(12) = guVon18
                StammData_Sts(13) = StammData._22_ST_ExtensionParticipation


                ' Builds the data block dx from those slots and the chosen ms entry and reports
                ' DbErr, TNotValid and ProgIncomplete; guVon18 is passed along and read again when
                ' TrsProgData255 is filled.
                dx = els5db1.Build_TrsProgData(StammData_Sts, False, DebugMsg, DbErr, TNotValid, guVon18, ProgIncomplete, ms(ust))

                ' Nothing is built when the database reported an error or returned no data; the
                ' function then returns False.
                If Not DbErr AndAlso dx <> "" Then

                    ' These messages only inform; lock state, zone and validity decide the command
                    ' list further down.
                    If gsB <> "0" Then
                        ErrMsg = "Transponder is locked and will be destroyed.!"
                        AddToRtb(ErrMsg, Color.DarkRed)
                    End If

                    If ZZone = -1 AndAlso Not TCheckAccess Then
                        ErrMsg = "Extension of validation will be done if neccessary, although there is no authorisation for the ITT.!"
                        AddToRtb(ErrMsg, Color.DarkRed)
                    ElseIf ZZone = 0 Then
                        ErrMsg = "Transponder has timezone: 0 (No authorisation for the ITT).!"
                        AddToRtb(ErrMsg, Color.DarkRed)
                    End If

                    If TNotValid Then
                        ErrMsg = "Transponder is not valid.!"
                        AddToRtb(ErrMsg, Color.DarkRed)
                    End If

                    ' Base result: not locked, zone not 0 and valid. Zone -1 counts as allowed
                    ' here.
                    CheckAccessOk = (gsB = "0" AndAlso ZZone <> 0 AndAlso Not TNotValid)

                    ' With TCheckAccess, zone 32 is accepted directly and any other zone is
                    ' checked by CheckAccessOkX; a database error there leaves through label1 with
                    ' False and lg(8) in DebugMsg.
                    If TCheckAccess Then
                        If CheckAccessOk Then

                            If ZZone = 32 Then
                                CheckAccessOk = True
                            Else
                                CheckAccessOk = CheckAccessOkX(ZZone, els5db1.OdbcConELS, DbErr, DebugMsg)
                                If DbErr Then
                                    DebugMsg = AddByCrLf(DebugMsg, lg(8))
                                    GoTo label1
                                End If
                            End If


                            If CheckAccessOk Then
                                ErrMsg = using1I(lg(9), ZZone)
                                AddToRtb2(ErrMsg, Color.DarkRed, True)
                            Else
                                ErrMsg = using1I(lg(10), ZZone)
                                AddToRtb2(ErrMsg, Color.DarkRed, True)
                            End If
                        End If
                    End If

                    Dim ValidToRef As String
                    ' Block 1 from the transponder counts only if its characters 7 to 12 equal
                    ' str0(ANLAGEN_NR, 6); then the valid-to is decoded from characters 19 to 24
                    ' and ":00" adds the seconds so DateTimeDBToDate can parse it.
                    If Mid(block1, 7, 6) = str0(ANLAGEN_NR, 6) Then
                        ValidToRef = Build_ValidFrom3Bytes(Mid(block1, 19, 6)) & ":00"
                    Else
                        AddToRtb(using1S("Block1 (#) ist nicht ok.!", block1), Color.DarkRed)
                        AddToRtb("Valid to on Transponder wird auf NOW gesetzt.", Color.DarkGreen)
                        ValidToRef = DateToDateTimeDB(Now) 'Sonst werden US-Trseics nicht wieder bereinigt, da kein Valid-To gesetzt wird
                    End If
                    Dim ValidToDateRef As Date = DateTimeDBToDate(ValidToRef)

                    Dim ValidToDateTrs As Date = DateTimeDBToDate(guVon18)
                    ' With CompareValidGE a transponder carrying the database valid-to or a later
                    ' one counts as equal; otherwise only an exact match does. A transponder one
                    ' day ahead of the database is therefore equal in the first mode and not in
                    ' the second.
                    If CompareValidGE Then
                        ValidToEqual = (ValidToDateRef >= ValidToDateTrs)
                    Else
                        ValidToEqual = (ValidToDateTrs = ValidToDateRef)
                    End If

                    'Prüfen ob Transponder in SperrListe
                    If gsB = "0" AndAlso _
                       els5db1.Get_ELS_DeviceIsOnBlacklist(StammData._14_TransponderTyp, tSNr8) Then
                        gsB = "1"
                    End If
                    ' A blacklist hit, asked only for records not already locked, sets gsB just
                    ' like a lock. A locked transponder forces CheckAccessOk, CompareValidGE and
                    ' ValidToEqual to False, so the branches below build a clearing sequence and
                    ' the log shows CLEAR instead of a new valid-to.
                    If gsB <> "0" Then
                        AddToRtb("Valid to on Transponder = " & Format(ValidToDateRef, "dd.MM.yyyy  HH:mm") & " / Valid to to program = CLEAR (Transponder is locked)", Color.DarkRed)
                        CheckAccessOk = False
                        CompareValidGE = False
                        ValidToEqual = False
                    Else
                        AddToRtb("Valid to on Transponder = " & Format(ValidToDateRef, "dd.MM.yyyy  HH:mm") & " / Valid to to program = " & Format(ValidToDateTrs, "dd.MM.yyyy  HH:mm"), Color.DarkRed)
                    End If

                    ' CE_on is _19_ST_S3 equal to "1"; tvf is True when _17_ST_T1 has any value.
                    ' Either CE_on or an empty _17_ST_T1 makes WriteAll True.
                    Dim CE_on As Boolean = (StammData._19_ST_S3 = "1")
                    Dim tvf As Boolean = (StammData._17_ST_T1 <> "")

                    ' ST_C7 drops its first 32 characters; ST_C8 is used whole.
                    ST_C7 = Mid(StammData._20_ST_C7, 33)
                    ST_C8 = StammData._21_ST_C8

                    'Transponder ist eventuell nicht vollständig programiert und entspricht nicht mehr den DB-Daten.!
                    WriteAll = (CE_on OrElse Not tvf)

                    ' Command list choice. Without access: WriteAll gives 7 entries, an equal
                    ' valid-to or an active access check gives 3 without EC01, anything else 5;
                    ' locked records use F45F20 instead of F45F00 and overwrite guVon18 with the
                    ' fixed literal timestamp. With access: the same split, zzzh in the first A700
                    ' entry, plus EC02 whenever the object password did not match.
                    ' DoValidNotNeccessary is set only for the 3-entry lists of two A700 entries
                    ' and F45F40.
                    If Not CheckAccessOk Then

                        If WriteAll Then
                            If gsB = "0" Then
                                ReDim TrsProgDataArray(6)
                                TrsProgDataArray(0) = "EC01" & dx
                                TrsProgDataArray(1) = "EC03" & ST_C7
                                TrsProgDataArray(2) = "EC09" & ST_C8
                                TrsProgDataArray(3) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(4) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(5) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(6) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            Else
                                ReDim TrsProgDataArray(6)
                                TrsProgDataArray(0) = "EC01" & dx
                                TrsProgDataArray(1) = "EC03" & ST_C7
                                TrsProgDataArray(2) = "EC09" & ST_C8
                                TrsProgDataArray(3) = "F45F20" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(4) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(5) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(6) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                guVon18 = "1970-01-01 00:00:00"
                            End If


                        ElseIf ValidToEqual OrElse TCheckAccess Then
                            ReDim TrsProgDataArray(2)
                            TrsProgDataArray(0) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(2) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            DoValidNotNeccessary = True

                            ' With the access check active and no access, guVon18 is replaced by
                            ' the valid-to read from the transponder, so Handle_TrsData2 reports
                            ' the unchanged value.
                            If TCheckAccess Then
                                AddToRtb("Extension of validation will not be done, because there is no authorisation for the ITT.!", Color.DarkRed)
                                guVon18 = DateToDateTimeDB(ValidToDateRef)
                            End If

                        ElseIf gsB = "0" Then
                            ReDim TrsProgDataArray(4)
                            TrsProgDataArray(0) = "EC01" & dx
                            TrsProgDataArray(1) = "F45F00" & tTyp2 & tSNr8 & "000000"
                            TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(4) = "F45F40" & tTyp2 & tSNr8 & "000000"
                        Else
                            ReDim TrsProgDataArray(4)
                            TrsProgDataArray(0) = "EC01" & dx
                            TrsProgDataArray(1) = "F45F20" & tTyp2 & tSNr8 & "000000"
                            TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                            TrsProgDataArray(4) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            guVon18 = "1970-01-01 00:00:00"
                        End If


                    Else

                        If WriteAll Then

                            ' The data block entries come first; EC01 with dx is left out only
                            ' when the greater-or-equal comparison found the transponder's
                            ' valid-to already equal.
                            If CompareValidGE Then
                                If ValidToEqual Then
                                    ReDim TrsProgDataArray(1)
                                    TrsProgDataArray(0) = "EC03" & ST_C7
                                    TrsProgDataArray(1) = "EC09" & ST_C8

                                Else
                                    ReDim TrsProgDataArray(2)
                                    TrsProgDataArray(0) = "EC01" & dx
                                    TrsProgDataArray(1) = "EC03" & ST_C7
                                    TrsProgDataArray(2) = "EC09" & ST_C8
                                End If
                            Else
                                ReDim TrsProgDataArray(2)
                                TrsProgDataArray(0) = "EC01" & dx
                                TrsProgDataArray(1) = "EC03" & ST_C7
                                TrsProgDataArray(2) = "EC09" & ST_C8
                            End If

                            ' Appends the closing sequence to the list. ReDim Preserve to aLen + 3
                            ' gives four new slots: a 3-entry list (aLen 3) grows to upper bound 6
                            ' and slots 3 to 6 are filled. The else branch uses aLen + 4 for the
                            ' extra EC02 entry.
                            If objPwdOk Then
                                aLen = TrsProgDataArray.Length
                                ReDim Preserve TrsProgDataArray(aLen + 3)
                                TrsProgDataArray(aLen) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(aLen + 1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(aLen + 2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(aLen + 3) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            Else
                                aLen = TrsProgDataArray.Length
                                ReDim Preserve TrsProgDataArray(aLen + 4)
                                ' EC02 writes the configured object password: KartenNr8, eight
                                ' zeros, eight F digits and OBJECT_PWD as eight hex digits;
                                ' ObjectPWDDone lets Handle_TrsData2 report it.
                                TrsProgDataArray(aLen) = "EC02" & StammData._04_KartenNr8 & StringS("0", 8) & StringS("F", 8) & Hex0(OBJECT_PWD, 8)
                                ObjectPWDDone = True

                                TrsProgDataArray(aLen + 1) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(aLen + 2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(aLen + 3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(aLen + 4) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            End If


                        ElseIf CompareValidGE Then
                            ' No full rewrite and greater-or-equal mode: an equal valid-to needs
                            ' no EC01, a differing one sends EC01 with dx before the closing
                            ' sequence, and each variant gains EC02 when the object password did
                            ' not match.
                            If ValidToEqual Then
                                If objPwdOk Then
                                    ReDim TrsProgDataArray(2)
                                    TrsProgDataArray(0) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                    TrsProgDataArray(1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                    TrsProgDataArray(2) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                    DoValidNotNeccessary = True
                                Else
                                    ReDim TrsProgDataArray(3)
                                    TrsProgDataArray(0) = "EC02" & StammData._04_KartenNr8 & StringS("0", 8) & StringS("F", 8) & Hex0(OBJECT_PWD, 8)
                                    ObjectPWDDone = True
                                    TrsProgDataArray(1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                    TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                    TrsProgDataArray(3) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                End If
                            Else
                                If objPwdOk Then
                                    ReDim TrsProgDataArray(4)
                                    TrsProgDataArray(0) = "EC01" & dx
                                    TrsProgDataArray(1) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                    TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                    TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                    TrsProgDataArray(4) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                Else
                                    ReDim TrsProgDataArray(5)
                                    TrsProgDataArray(0) = "EC01" & dx
                                    TrsProgDataArray(1) = "EC02" & StammData._04_KartenNr8 & StringS("0", 8) & StringS("F", 8) & Hex0(OBJECT_PWD, 8)
                                    ObjectPWDDone = True
                                    TrsProgDataArray(2) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                    TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                    TrsProgDataArray(4) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                    TrsProgDataArray(5) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                End If
                            End If

                        ElseIf ValidToEqual Then
                            ' Exact-match mode with a matching valid-to builds the same lists as
                            ' the greater-or-equal equal case.
                            If objPwdOk Then
                                ReDim TrsProgDataArray(2)
                                TrsProgDataArray(0) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(2) = "F45F40" & tTyp2 & tSNr8 & "000000"
                                DoValidNotNeccessary = True
                            Else
                                ReDim TrsProgDataArray(3)
                                TrsProgDataArray(0) = "EC02" & StammData._04_KartenNr8 & StringS("0", 8) & StringS("F", 8) & Hex0(OBJECT_PWD, 8)
                                ObjectPWDDone = True
                                TrsProgDataArray(1) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(3) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            End If

                        Else
                            ' Exact-match mode with a differing valid-to: EC01 plus the closing
                            ' sequence, with EC02 when the object password did not match.
                            If objPwdOk Then
                                ReDim TrsProgDataArray(4)
                                TrsProgDataArray(0) = "EC01" & dx
                                TrsProgDataArray(1) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(2) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(4) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            Else
                                ReDim TrsProgDataArray(5)
                                TrsProgDataArray(0) = "EC01" & dx
                                TrsProgDataArray(1) = "EC02" & StammData._04_KartenNr8 & StringS("0", 8) & StringS("F", 8) & Hex0(OBJECT_PWD, 8)
                                ObjectPWDDone = True
                                TrsProgDataArray(2) = "F45F00" & tTyp2 & tSNr8 & "000000"
                                TrsProgDataArray(3) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF" & zzzh & "1F00"
                                TrsProgDataArray(4) = "A700" & tTyp2 & tSNr8 & "000000A0010000FFFFFF001F00"
                                TrsProgDataArray(5) = "F45F40" & tTyp2 & tSNr8 & "000000"
                            End If

                        End If

                    End If

                    ' Everything Handle_TrsData2 needs after sending is kept here; ._04_guBis19
                    ' gets guVon18, which may have been replaced by the fixed literal for locked
                    ' records or by the transponder's own valid-to.
                    With TrsProgData255
                        ._01_StammNr = StammNr
                        ._02_ProgIncomplete = ProgIncomplete
                        ._03_xname = xname
                        ._04_guBis19 = guVon18
                        ._05_gesperrt = gsB
                        ._06_ZZone = ZZone
                        ._07_NichtGueltig = TNotValid
                        ._08_CheckAccess = TCheckAccess
                        ._09_CheckAccessOk = CheckAccessOk
                        ._10_WriteAll = WriteAll
                        ._11_DoValidNotNeccessary = DoValidNotNeccessary
                        ._12_ObjectPWDDone = ObjectPWDDone
                    End With

                    Handle_TrsData = True

                End If

            End If

        End If

' Reached normally and through the GoTo after a CheckAccessOkX database error, where the result is
' still False.
label1:

    End Function

    ''' <summary>
    ''' Logs the programming result and, when a new valid-to was programmed, writes it to
    ''' quadalin.Stamms. Returns False when ProgOk is False or the update fails.
    ''' </summary>
    Private Function Handle_TrsData2(ByVal ProgOk As Boolean, _
                                     ByRef DebugMsg As String) As Boolean

        'TrsProgDataArray (nur ANLAGEN_NR > 1)
        'EC03#22653D008005E9003C1927212C242A23182A2326271028263136363533352937363034323626211927191925302C2C21232C2C
        'F45F00 12345678 00000000
        'A7001234567800000000A0010000FFFFFF351F00
        'A7001234567800000000A0010000FFFFFF001F00
        'F45F40 $12345678 00000000


        Dim xzeit As String
        Dim wCmd As String
        Dim sst As String
        Dim gs As Boolean
        Dim uGueltig As Boolean

        Handle_TrsData2 = False

        With TrsProgData255

            ' A failed send is reported with the holder's name and ends here without touching the
            ' database.
            If Not ProgOk Then
                xzeit = using1S(lg(11), ._03_xname)
                AddToRtb2(xzeit, Color.DarkViolet, True)
                Handle_TrsData2 = False
                Exit Function
            End If

            ' Recomputes validity the same way Handle_TrsData did, and lets the stored
            ' CheckAccessOk decide when the access check was on.
            uGueltig = ._05_gesperrt = "0" AndAlso ._06_ZZone <> 0 AndAlso Not ._07_NichtGueltig
            If uGueltig AndAlso ._08_CheckAccess Then
                uGueltig = ._09_CheckAccessOk
            End If

            If Not ProgOk OrElse Not uGueltig Then
                ' An invalid transponder whose list was not a full rewrite only gets its valid-to
                ' logged, plus lg(13) when the list had no EC01, and True is returned without a
                ' database update.
                If Not ._10_WriteAll Then
                    If ProgOk Then
                        sst = Build_WTagAndDateDB(._04_guBis19)
                        xzeit = using2S(lg(24) & ": " & lg(25), sst, Mid(._04_guBis19, 12, 5))
                        AddToRtb2(xzeit, Color.Black, True)
                        If ._11_DoValidNotNeccessary Then
                            xzeit = using1S(lg(13), ._03_xname)
                            AddToRtb2(xzeit, Color.Black, True)
                        End If
                    End If
                    Handle_TrsData2 = True
                    Exit Function
                End If
            End If

            If ._12_ObjectPWDDone Then
                xzeit = lg(12)
                AddToRtb2(xzeit, Color.Blue, True)
            End If

            ' ProgIncomplete 0 gives lg(14) as the success line; any other value gives lg(15)
            ' instead and always adds lg(16). Lists that did not rewrite the valid-to give lg(13)
            ' in both cases.
            If ._02_ProgIncomplete = 0 Then

                If ._11_DoValidNotNeccessary Then
                    xzeit = using1S(lg(13), ._03_xname)
                    AddToRtb2(xzeit, Color.Black, True)
                Else
                    xzeit = using1S(lg(14), ._03_xname)
                    AddToRtb2(xzeit, Color.Black, True)
                End If

            Else

                If ._11_DoValidNotNeccessary Then
                    xzeit = using1S(lg(13), ._03_xname)
                    AddToRtb2(xzeit, Color.Black, True)
                Else
                    xzeit = using1S(lg(15), ._03_xname)
                    AddToRtb2(xzeit, Color.DarkViolet, True)
                End If

                xzeit = lg(16)
                AddToRtb2(xzeit, Color.DarkViolet, True)

            End If

            ' Mid(..., 12, 5) takes hours and minutes from the 19-character timestamp, so the
            ' fixed literal used for locked records shows 00:00.
            sst = Build_WTagAndDateDB(._04_guBis19)
            xzeit = using2S(lg(24) & ": " & lg(25), sst, Mid(._04_guBis19, 12, 5))
            AddToRtb2(xzeit, Color.Black, True)
            ' Only lists that rewrote the valid-to update the master record: ST_S3 becomes 0,
            ' ST_T1 is set by now(*) and ST_T2 gets the programmed valid-to, which clears both
            ' conditions that make WriteAll True in Handle_TrsData. A failed update returns False
            ' with the error in DebugMsg.
            If Not ._11_DoValidNotNeccessary Then
                sst = "ST_S3=0,ST_T1=now(*),ST_T2=" & els5db1.OdbcConELS.Convert_DateTime(._04_guBis19)
                wCmd = "update quadalin.Stamms set " & sst & " where StammNr=" & ._01_StammNr
                If Not els5db1.OdbcConELS.ODBC_ExecUpdateStatement("quadalin.Stamms", wCmd, 0, gs, True, DebugMsg) Then
                    Exit Function
                End If
            End If

        End With
        
        Handle_TrsData2 = True

    End Function


    ''' <summary>
    ''' Writes two lines, the sender with device type and serial and then the indented message, only
    ''' in debug mode or when DisplayAlways is True.
    ''' </summary>
    Private Sub DisplayIPErrMsg(ByVal IPAddr As String, _
                                ByVal IPPort As String, _
                                ByVal srcTypSNr As String, _
                                ByVal ErrMsg As String, _
                                ByVal DisplayAlways As Boolean)

        Dim ip_portStr1 As String

        If DO_DEBUGMODE OrElse DisplayAlways Then

            ip_portStr1 = "<<UDP>> " & using2S(lg(26), IPAddr, IPPort)
            ip_portStr1 = ip_portStr1 & " - Device type/serialno: " & srcTypSNr
            AddToRtb2(ip_portStr1, Color.DarkViolet, True)

            ip_portStr1 = vbTab & ErrMsg
            AddToRtb2(ip_portStr1, Color.DarkViolet, True)


        End If

    End Sub

    ''' <summary>
    ''' Builds the 84-byte routing block for the DIALOGS calls: byte 0 device type (2E and 2F sent
    ''' as 26), the device serial from byte 1, 32 zero bytes from 5, a zero timeout at 37, three
    ''' flag bytes at 41 to 43, subtype 0 at 44, destination type 2 at 45, six bytes of pkt_rxt from
    ''' 46, and the 32-byte shared key from its 64 hex digits at 52, ending exactly at index 83.
    ''' </summary>
    Private Function Build_RoutingInfo(ByVal dIdx As Integer, _
                                       ByVal IsEncrypted As Boolean, _
                                       ByVal IsAlive As Boolean, _
                                       ByVal IsAcmRFNM As Boolean, _
                                       Optional ByVal pkt_type As Byte = 0) As Byte()

        Dim curDevice As CONSTS1.DeviceType = xDevice(dIdx)

        Dim Data As String = StringS("0", 64)
        Dim ADDITIONAL_DATA As String = curDevice.DEV_SharedKey64

        Dim TIMEOUT As Integer = 0
        Dim pkt_subtype As Byte = 0
        Dim pkt_dest_type As Byte = 2 'CARD_SRVI

        Dim pkt_rxt As String = "0000FFFF0000"          'Destination Name Stream Type / liegt im Bereich 0001 ... FFFF, siehe NP_NAME_STREAM_TYPE_TEMP_ANON

        Dim pkt_flags As Byte = 0
        Dim rfnmFlags As Byte = 0
        Dim rfnmFlag2 As Boolean = False

        If IsEncrypted Then
            pkt_flags = 1 'A_PKT_FLAG_ENCRYPTED
            rfnmFlags = 1 'A_RFNM_FLAG_ENCRYPT
            rfnmFlag2 = True
        End If

        Dim RoutingInfo As Byte() = New Byte(83) {}

        Dim dtype As Byte = valHexStrB(curDevice.DeviceTyp)
        Dim dsnr As Integer = valHexStrI(curDevice.DeviceSNr)
        Select Case curDevice.DeviceTyp
            Case "2E", "2F" 'S-Line
                dtype = &H26
            Case Else
                dtype = valHexStrB(curDevice.DeviceTyp)
        End Select

        Dim myCardSNr As Integer = valHexStrI(curDevice.DeviceSNr)

        RoutingInfo(0) = dtype
        Insert_DeviceSNr(myCardSNr, 1, RoutingInfo)
        Insert_HexAscii(5, 32, Data, RoutingInfo)
        Insert_Int32LoHi(TIMEOUT, 37, RoutingInfo)

        ' A pkt_type of 32 clears all three flag bytes; any other value uses the encryption flags,
        ' which encryption sets to 1 each.
        If pkt_type = 32 Then
            RoutingInfo(41) = 0
            RoutingInfo(42) = 0
            RoutingInfo(43) = 0
        Else
            RoutingInfo(41) = pkt_flags
            RoutingInfo(42) = rfnmFlags 'A_RFNM_FLAG_ENCRYPT
            If rfnmFlag2 Then
                RoutingInfo(43) = 1 'A_RFNM_FLAG_SUBPACKETS
            Else
                RoutingInfo(43) = 0
            End If
        End If

        RoutingInfo(44) = pkt_subtype

        RoutingInfo(45) = pkt_dest_type        '(pkt_dest_type)
        Insert_HexAscii(46, 6, pkt_rxt, RoutingInfo)

        Insert_HexAscii(52, 32, ADDITIONAL_DATA, RoutingInfo)

        Return RoutingInfo

    End Function

    ''' <summary>
    ''' Wraps one command for sending: the payload is bCmd, a length byte and the data bytes, so
    ''' "0102" gives 2 data bytes and a 4-byte payload. DIALOGS_packPacket4 frames it with the
    ''' routing block, the current UTC time, the caller's pkt_counter, timeout value 20 and
    ''' destination 01 plus ANLAGEN_NR. Returns the packed length; sendDataHexX receives two hex
    ''' digits per byte only when that length is positive.
    ''' </summary>
    Private Function PackPacket(ByVal dIdx As Integer, _
                                ByVal bCmd As Byte, _
                                ByVal sendDataHex As String, _
                                ByVal IsEncrypted As Boolean, _
                                ByRef sendDataHexX As String, _
                                ByVal IsAcmRFNM As Boolean, _
                                ByVal pkt_counter As Integer) As Integer

        Dim pkt_buf() As Byte = New Byte(255) {}
        Dim pkt_data() As Byte
        Dim result() As Byte
        Dim pkt_dest_serial() As Byte = New Byte(4) {}

        Dim rfnm_info() As Byte

        Dim TIMEOUT As Byte = 20
        Dim pLen As Integer
        Dim pktcnt As Long
        Dim pkt_flags As Byte

        result = HexAsciiToByteArray(sendDataHex)

        If IsEncrypted Then
            pkt_flags = 5
        Else
            pkt_flags = 0
        End If

        pLen = sendDataHex.Length \ 2
        pkt_data = New Byte(pLen + 1) {}

        pkt_data(0) = bCmd
        ' Only the low 8 bits of the length are kept, so the byte equals the data length only up
        ' to 255 bytes.
        pkt_data(1) = CByte(pLen And &HFFI)
        Insert_BufArray(2, pLen, result, pkt_data)

        rfnm_info = Me.Build_RoutingInfo(dIdx, IsEncrypted, False, IsAcmRFNM, pkt_flags)
        pkt_dest_serial(0) = &H1
        Insert_DeviceSNr(valHexStrI(ANLAGEN_NR), 1, pkt_dest_serial)
        pktcnt = Set_DateTimeS_1970(Date.UtcNow)

        'Einen connectionless-Befehl erstellen
        pLen = DIALOGS_packPacket4(pkt_buf(0), pkt_buf.Length, rfnm_info(0), pktcnt, pkt_counter, 0, TIMEOUT, pkt_flags, pkt_data(0), pkt_data.Length, pkt_dest_serial(0))

        If pLen > 0 Then
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 0 To pLen - 1
                sb.Append(hex0(pkt_buf(i), 2))
            Next
            sendDataHexX = sb.ToString()
        End If

        PackPacket = pLen

    End Function

    ''' <summary>
    ''' Builds a reply to a received packet. Unlike PackPacket it always uses flags 69 and timeout
    ''' 0, and takes time, counter and subcounter from the noncebuf filled when the request was
    ''' unpacked, so the reply echoes the request's values; they are also returned for the log line.
    ''' </summary>
    Private Function PackResponsePacket(ByVal dIdx As Integer, _
                                        ByVal bCmd As Byte, _
                                        ByVal sendDataHex As String, _
                                        ByRef sendDataHexX As String, _
                                        ByVal noncebuf() As Byte, _
                                        ByRef pkt_cur_dt As String, _
                                        ByRef pkt_Counter As Integer, _
                                        ByRef pkt_subcounter As Integer) As Integer

        Dim pkt_buf() As Byte = New Byte(255) {}
        Dim pkt_data() As Byte
        Dim result() As Byte
        Dim pkt_dest_serial() As Byte = New Byte(4) {}

        Dim rfnm_info() As Byte

        Dim TIMEOUT As Byte = 0
        Dim pLen As Integer
        Dim pktcnt As Long
        Dim pkt_flags As Byte

        Dim i As Integer

        result = HexAsciiToByteArray(sendDataHex)

        pkt_flags = 69

        pLen = sendDataHex.Length \ 2
        pkt_data = New Byte(pLen + 1) {}

        pkt_data(0) = bCmd
        pkt_data(1) = CByte(pLen And &HFFI)
        Insert_BufArray(2, pLen, result, pkt_data)

        rfnm_info = Build_RoutingInfo(dIdx, True, False, False, pkt_flags)
        pkt_dest_serial(0) = &H1
        Insert_DeviceSNr(valHexStrI(ANLAGEN_NR), 1, pkt_dest_serial)

        Dim sa As String = ""

        ' Bytes 7 down to 0 are joined as hex, most significant first, so the buffer holds the
        ' value low byte first; bytes 8 to 11 give the counter and 12 to 15 the subcounter the
        ' same way. Bytes 8 to 11 of 01 00 00 00 give "00000001", counter 1.
        For i = 7 To 0 Step -1
            sa = sa & hex0(noncebuf(i), 2)
        Next
        pktcnt = valHexStrL(sa)
        pkt_cur_dt = Get_CurrentDateTimeS_1970(pktcnt)

        sa = ""
        For i = 11 To 8 Step -1
            sa = sa & hex0(noncebuf(i), 2)
        Next
        pkt_Counter = valHexStrI(sa)

        sa = ""
        For i = 15 To 12 Step -1
            sa = sa & hex0(noncebuf(i), 2)
        Next
        pkt_subcounter = valHexStrI(sa)


        'Einen connectionless-Befehl erstellen
        pLen = DIALOGS_packPacket4(pkt_buf(0), pkt_buf.Length, rfnm_info(0), pktcnt, pkt_Counter, pkt_subcounter, TIMEOUT, pkt_flags, pkt_data(0), pkt_data.Length, pkt_dest_serial(0))

        If pLen > 0 Then
            Dim sb As New System.Text.StringBuilder
            For i = 0 To pLen - 1
                sb.Append(hex0(pkt_buf(i), 2))
            Next
            sendDataHexX = sb.ToString()
        End If

        PackResponsePacket = pLen

    End Function

    ''' <summary>
    ''' Reverses the framing of a received packet: the hex text is copied into a 256-byte buffer and
    ''' DIALOGS_unpackPacket4 checks it against the device's routing block, the current UTC time and
    ''' destination 01 plus ANLAGEN_NR, writing the payload into pkt_data and passing noncebuf,
    ''' which PackResponsePacket later reads. Returns the payload length; recvDataHex is set only
    ''' when that is positive.
    ''' </summary>
    Private Function UnpackPacket(ByVal dIdx As Integer, _
                                  ByVal recvDataHexX As String, _
                                  ByVal IsEncrypted As Boolean, _
                                  ByRef recvDataHex As String, _
                                  ByRef noncebuf() As Byte) As Integer

        Dim pkt_data() As Byte = New Byte(255) {}
        Dim pkt_buf() As Byte = New Byte(255) {}
        Dim pkt_dest_serial() As Byte = New Byte(4) {}
        Dim rfnm_info() As Byte
        Dim TIMEOUT As Integer

        Dim pSize As Integer
        Dim PktLen As Integer
        Dim curLen As Integer

        ' The payload limit handed to the unpack call is 250, six bytes less than the buffer.
        pSize = pkt_data.Length - (6)
        PktLen = recvDataHexX.Length \ 2
        Insert_HexAscii(0, PktLen, recvDataHexX, pkt_buf)

        rfnm_info = Build_RoutingInfo(dIdx, IsEncrypted, False, False, 0)
        pkt_dest_serial(0) = &H1

        Insert_DeviceSNr(ANLAGEN_NR, 1, pkt_dest_serial)
        Dim curDT As Long = Set_DateTimeS_1970(Date.UtcNow)


        'Einen connectionless-Befehl erstellen
        curLen = DIALOGS_unpackPacket4(pkt_data(0), pSize, pkt_buf(0), PktLen, rfnm_info(0), curDT, TIMEOUT, pkt_dest_serial(0), noncebuf(0))

        If curLen > 0 Then
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 0 To curLen - 1
                sb.Append(hex0(pkt_data(i), 2))
            Next
            recvDataHex = sb.ToString()
        End If

        UnpackPacket = curLen

    End Function

    ''' <summary>
    ''' Finds the device a packet came from. A device is a candidate when its IP address matches or
    ''' its serial matches with type prefix 26, and is accepted only when type and serial together
    ''' equal srcTypSNr; for a 2F device the local copy's 26 prefix is replaced first, so 26 plus
    ''' its serial matches. A candidate without a 64-digit shared key stops the search. With no
    ''' match dIdx stays 0, the reason is written and False returned.
    ''' </summary>
    Private Function Check_IPConnection(ByVal IPAddr As String, _
                                        ByVal IPPort As String, _
                                        ByVal srcTypSNr As String, _
                                        ByRef dIdx As Integer) As Boolean

        Dim curDevice As CONSTS1.DeviceType
        Dim ip_portStr1 As String
        Dim i As Integer
        Dim aes_okz As Boolean
        Dim devSerOk2 As Boolean

        'prüfen, ob Inside-shared-key gesetzt ist
        dIdx = 0
        For i = 1 To ITTDeviceCount

            curDevice = xDevice(i)

            If curDevice.IPAddr = IPAddr OrElse _
               srcTypSNr = "26" & curDevice.DeviceSNr Then

                devSerOk2 = True

                ' 64 hex digits are required because Build_RoutingInfo copies exactly 32 bytes
                ' from this key.
                If curDevice.ACM_RFNM_SharedKey64.Length <> 64 Then
                    aes_okz = True
                    Exit For
                End If

                Select Case curDevice.DeviceTyp
                    Case "2F" 'S-Line

                        If srcTypSNr = "26" & curDevice.DeviceSNr Then
                            Mid(srcTypSNr, 1, 2) = curDevice.DeviceTyp
                        End If

                End Select

                If curDevice.DeviceTyp & curDevice.DeviceSNr = srcTypSNr Then
                    dIdx = i
                    Exit For
                End If

            End If

        Next

        If dIdx = 0 Then
            If aes_okz Then
                ip_portStr1 = (vbTab & "Verbindung wird ignoriert.! (Shared-Key nicht gesetzt)")
            ElseIf devSerOk2 Then
                ip_portStr1 = ("Device serial number error in received event packet")
            Else
                ip_portStr1 = (vbTab & "Verbindung wird ignoriert.! (Unbekannte IP-Adresse)")
            End If
            DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, ip_portStr1, False)
            Check_IPConnection = False
        Else
            Check_IPConnection = True
        End If

    End Function

    ''' <summary>
    ''' Chooses the IPv4 address the listener binds to. With UDP_IPAddr set, the first address
    ''' beginning with that text wins and the first IPv4 address seen is the fallback; without it
    ''' the first IPv4 address is returned. No IPv4 address gives an empty string. The match is a
    ''' plain text prefix, so a prefix ending mid-number also matches longer numbers there.
    ''' </summary>
    Private Function GetLocalIP() As String

        Dim ipHostInfo As System.Net.IPHostEntry
        Dim ipAddress As System.Net.IPAddress
        Dim sIP As String
        Dim ipx As String = ""

        ipHostInfo = System.Net.Dns.GetHostEntry("")
        For cnt As Integer = 0 To UBound(ipHostInfo.AddressList)
            ipAddress = ipHostInfo.AddressList(cnt)
            If ipAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                sIP = ipAddress.ToString()
                If UDP_IPAddr <> "" Then
                    If InStr(1, sIP, UDP_IPAddr) = 1 Then
                        Return sIP
                    ElseIf ipx = "" Then
                        ipx = sIP
                    End If
                Else
                    Return sIP
                End If
            End If
        Next
        Return ipx

    End Function

    ''' <summary>
    ''' Receives and handles UDP packets until CancelProgram is set; binding failures end the whole
    ''' process. A 98-byte event is unpacked by Handle_IPData, answered with DF00 or DF02, turned
    ''' into a command list by Handle_TrsData, sent by SR_Send_TrsProgData and finished by
    ''' Handle_TrsData2. TrsProgDataArray and StammData are reset after every event that reached
    ''' Handle_TrsData.
    ''' </summary>
    Private Sub Listener_Thread()

        Dim SrcIPPort As Integer
        Dim TrsProgDataArray(-1) As String

        Dim rDataBuffer() As Byte
        Dim ipAddress As System.Net.IPAddress
        Dim localEndPoint As System.Net.IPEndPoint
        Dim remoteEndPoint As System.Net.IPEndPoint = Nothing

        Dim rdataStr1 As String
        Dim IPAddr As String
        Dim IPPort As String
        Dim SrcIPAddr As String = ""

        AddToRtb2(lg(46) & " ...", Color.Blue, True)

        Dim Header3 As String
        Dim Header2 As String
        Dim ErrString As String
        Dim PacketTypeHex As String

        Dim pdLen As Integer
        Dim new_cmd As Integer
        Dim _unknown As Boolean
        Dim FromPSrvData As Boolean

        Dim xBlock As String
        Dim xDataHex As String

        Dim dTyp As String
        Dim dSNr As String
        Dim tTyp As String
        Dim tSNr As String
        Dim ObjPwd As String
        Dim OPwdOk As Boolean
        Dim OPwdValue As Integer

        Dim dIdx As Integer
        Dim DLCounter As Long

        'Listener
        Try

            listSocket = New System.Net.Sockets.UdpClient

            ipAddress = System.Net.IPAddress.Parse(LocalIP)
            localEndPoint = New System.Net.IPEndPoint(ipAddress, UDP_PortAddr)
            listSocket.Client.Bind(localEndPoint)

            'Diese Zeile fehlt in der RCSRV
            remoteEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)

        Catch ex As Net.Sockets.SocketException
            ' Binding errors are final: one error code gets a message naming the port, the thread
            ' waits four seconds and the process ends with exit code 1.
            If ex.ErrorCode = 10048 Then
                ErrString = "UDP Listener_Thread - Error: Port " & UDP_PortAddr & " could not be openend - " & ex.Message
            Else
                ErrString = "UDP Listener_Thread - Error: " & ex.ErrorCode & " - " & ex.Message
            End If
            AddToRtb2(ErrString, Color.DarkRed, True)
            AddToRtb2("UDP Listener_Thread aborted.!", Color.Red, True)
            pause(4000)
            System.Environment.Exit(1)
        Catch ex As Exception
            ErrString = "UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message
            AddToRtb2(ErrString, Color.DarkRed, True)
            AddToRtb2("UDP Listener_Thread aborted.!", Color.Red, True)
            pause(4000)
            System.Environment.Exit(1)
        End Try

        ' Timer2 starts its master-data query only after this point.
        ListenerStartOk = True

        While True

            If CancelProgram Then
                Exit While
            End If

            rDataBuffer = Nothing

            ' Reset before each Receive, which fills in the sender's address and port.
            remoteEndPoint.Address = System.Net.IPAddress.Any
            remoteEndPoint.Port = 0

            _unknown = False

            ' False while waiting, so Timer2 may use the database; True as soon as a packet has
            ' arrived.
            HandleUdpDataActive = False
            Do

                Try

                    rDataBuffer = listSocket.Receive(remoteEndPoint)
                    If CancelProgram Then
                        Exit While
                    End If

                Catch ex As Net.Sockets.SocketException
                    ' Socket errors are retried after one second unless the program is closing;
                    ' any other error ends the loop and the thread.
                    If CancelProgram Then
                        Exit While
                    End If
                    AddToRtb2("UDP Listener_Thread - Error: " & ex.ErrorCode & " - " & ex.Message, Color.Red, True)
                    pause(1000)
                    Continue Do
                Catch ex As Exception
                    If CancelProgram Then
                        Exit While
                    End If
                    AddToRtb2("UDP Listener_Thread - Error: " & Err.Number & " - " & ex.Message, Color.Red, True)
                    Exit While
                End Try

                Exit Do

            Loop

            HandleUdpDataActive = True

            AddToRtb(StringS("-", 120), Color.DarkGreen)

            IPAddr = remoteEndPoint.Address.ToString()
            IPPort = CStr(remoteEndPoint.Port)

            'empfangene Daten anzeigen
            pdLen = rDataBuffer.Length
            ' From here the packet is handled as hex text, two characters per byte, so the
            ' positions below are 1-based character offsets: characters 1 to 10 are bytes 0 to 4.
            rdataStr1 = ByteArrayToHexAscii(rDataBuffer, False)

            AddToRtb("Received data from " & IPAddr & " / Port: " & IPPort & " / Length: " & pdLen, Color.Blue)

            Header2 = Mid(rdataStr1, 1, 10)
            Header3 = Mid(rdataStr1, 11, 10)

            ' A packet starting with SDATA is a wrapper: the inner packet starts at character 23
            ' (byte 11), and bytes 5 to 8 and 9 to 10 give the address and port the reply goes to.
            ' Other packets carry their type in byte 10, and type bit value 64 sets FromPSrvData.
            If Hex2StringToString(Header2) = "SDATA" Then

                PacketTypeHex = "FF"
                new_cmd = -1
                FromPSrvData = False

            Else

                PacketTypeHex = Mid(rdataStr1, 21, 2)
                new_cmd = valHexStrI(PacketTypeHex) 'new_cmd, muss positiver Wert sein
                AddToRtb("Packet type = " & PacketTypeHex, Color.DarkGreen)
                FromPSrvData = (new_cmd And 64) = 64

            End If

            ' Only wrapped packets set SrcIPAddr and SrcIPPort; for others they keep the values of
            ' the last wrapped packet, and the replies below are sent there.
            If new_cmd = -1 Then

                AddToRtb("Data: SDATA " & Mid(rdataStr1, 23), Color.DarkRed)

                Header2 = Mid(rdataStr1, 23, 10)
                Header3 = Mid(rdataStr1, 33, 10)
                SrcIPAddr = ByteArrayToIP(rDataBuffer, 5)  'Absender-IP-Addresse
                SrcIPPort = ByteArrayToInt16(rDataBuffer, 9)   'Absender-Port
                rdataStr1 = Mid(rdataStr1, 23)

            End If

            ' Accepted only when the sender header starts with type 26 and the first five bytes
            ' equal SM_ANLAGEN_NR; packets with FromPSrvData set only beep.
            If Mid(Header3, 1, 2) <> "26" Then

                AddToRtb("Unknown received data: " & rdataStr1, Color.Red)

            ElseIf Mid(rdataStr1, 1, 10) <> SM_ANLAGEN_NR Then

                AddToRtb("Unknown received data: " & rdataStr1, Color.Red)

            ElseIf Not FromPSrvData Then

                ' pdLen is the size of the whole datagram including any SDATA wrapper, so only
                ' 98-byte datagrams are treated as events.
                If pdLen = 98 Then

                    'Event -----------------------------------------------------------------------------------------------------------------------------

                    ErrString = "Encrypted DIALOG received from: " & Header3 & " /  to Dest: " & Header2
                    AddToRtb(ErrString, Color.Black)

                    Dim TrsDataHex As String = ""
                    Dim noncebuf(23) As Byte
                    ' Handle_IPData validates and unpacks the event with command DF and returns
                    ' the device index, 0 on any failure, filling TrsDataHex and noncebuf for the
                    ' reply.
                    dIdx = Handle_IPData(IPAddr, IPPort, Header3, rdataStr1, True, &HDF, TrsDataHex, noncebuf)

                    If dIdx < 1 Then GoTo label2

                    ' The event body must be 32 bytes: transponder type at characters 1-2, serial
                    ' 3-10, block 1 at 17-48, object password 49-56 and the DL counter 57-64 in
                    ' low-to-high byte order.
                    If TrsDataHex.Length <> 64 Then
                        ErrString = using1I("Length error (#) in REPORT-TAG-DIALOG", TrsDataHex.Length)
                        AddToRtb(ErrString, Color.Red)
                        GoTo label2
                    End If

                    ErrString = "Data: " & "[" & "DF" & hex0(TrsDataHex.Length \ 2, 2) & "] " & TrsDataHex
                    AddToRtb(ErrString, Color.Black)

                    dTyp = "2F"
                    ' The device serial comes from the outer header, characters 13 to 20, and the
                    ' device type is fixed to 2F.
                    dSNr = Mid(rdataStr1, 13, 8)

                    tTyp = Mid(TrsDataHex, 1, 2)
                    tSNr = Mid(TrsDataHex, 3, 8)
                    xBlock = Mid(TrsDataHex, 17, 32) 'Block 1

                    ObjPwd = Mid(TrsDataHex, 49, 8)
                    OPwdValue = valHexStrI(ObjPwd)

                    xDataHex = Mid(TrsDataHex, 57, 8) 'DLCounter
                    DLCounter = valHexStrLoHiL(xDataHex) 'als Long

                    If DO_DEBUGMODE Then
                        ErrString = "Device: " & dTyp & "." & dSNr
                        AddToRtb(ErrString, Color.Blue)
                        ErrString = "Transponder: " & tTyp & "." & tSNr & " / Block-1: " & xBlock & " / ObjectPWD: " & ObjPwd & " / DLCounter: " & DLCounter
                        AddToRtb(ErrString, Color.Blue)

                        ErrString = "Valid from " & AddChr34(Build_ValidFrom3Bytes(Mid(xBlock, 13, 6))) & " to " & AddChr34(Build_ValidFrom3Bytes(Mid(xBlock, 19, 6)))
                        AddToRtb(ErrString, Color.DarkGreen)

                    Else
                        ErrString = lg(27) & ": " & tTyp & "." & tSNr
                        AddToRtb2(ErrString, Color.Blue, True)
                    End If

                    ' Waits while Timer2 has a master-data query in progress, so this event does
                    ' not use the database at the same time.
                    While CheckStammNrActive
                        DoEvents(True)
                    End While

                    OPwdOk = (OPwdValue = OBJECT_PWD)
                    If Not OPwdOk Then
                        ErrString = using2S("ObjectPWD: # is not identical with #.!", Hex0(OPwdValue, 8), hex0(OBJECT_PWD, 8))
                        AddToRtb(ErrString, Color.DarkRed)
                    End If

                    Dim DebugMsg2 As String = ""
                    Dim TrsOk As Boolean
                    ' Transponder type, device serial and six zeros, 16 hex digits;
                    ' SR_Build_BlockData places it in every data block.
                    Dim TrsTypSNr14 As String = tTyp & dSNr & StringS("0", 6)
                    ' Keeps the low 32 bits of the counter as a signed Integer, so 4294967295
                    ' becomes -1.
                    Dim DLCounter2 As Integer = BitConverter.ToInt32(BitConverter.GetBytes(DLCounter), 0) 'DLCounter als Integer

                    ' The reply goes out before the database work: DF00 when the database is
                    ' connected, DF02 otherwise, in which case the event ends here.
                    If ElsConOk Then
                        Call Send_ResponseData(dIdx, SrcIPAddr, SrcIPPort, "DF00", noncebuf)
                    Else
                        'Datenbank wurde unterbrochen-> sende Reponsecode DF02
                        Call Send_ResponseData(dIdx, SrcIPAddr, SrcIPPort, "DF02", noncebuf)
                        ErrString = lg(29)
                        AddToRtb2(ErrString, Color.Red, True)
                        GoTo label2
                    End If

                    ' HandleTrsDataActive keeps Timer2 from starting a master-data query while
                    ' Handle_TrsData uses the database.
                    HandleTrsDataActive = True
                    TrsOk = Handle_TrsData(dTyp, dSNr, tTyp, tSNr, OPwdOk, xBlock, DebugMsg2, TrsProgDataArray)
                    HandleTrsDataActive = False
                    If Not TrsOk Then
                        If DebugMsg2 <> "" Then
                            DisplayDebugMsg(DebugMsg2, True)
                        End If
                        ' The list and StammData are cleared so the next event cannot reuse them.
                        ReDim TrsProgDataArray(-1)
                        StammData.Initialize()
                        GoTo label2
                    End If

                    If TrsProgDataArray.Length = 0 Then

                        'Updatevalidto
                        TrsOk = Handle_TrsData2(False, DebugMsg2)
                        If Not TrsOk Then
                            If DebugMsg2 <> "" Then
                                DisplayDebugMsg(DebugMsg2, True)
                            End If
                            ReDim TrsProgDataArray(-1)
                            StammData.Initialize()
                            GoTo label2
                        End If

                    Else

                        'Das ganze Programm übergeben => ITTData
                        Dim ErrorMsg3 As String = ""

                        ' A failed send counts in ITT_TrsProgFailedCounter; Handle_TrsData2 still
                        ' runs and, given False, only logs the failure.
                        TrsOk = SR_Send_TrsProgData(dIdx, DLCounter2, SrcIPAddr, SrcIPPort, TrsTypSNr14, TrsProgDataArray, ErrorMsg3)
                        If Not TrsOk Then
                            AddToRtb2(ErrorMsg3, Color.Red, True)
                            ITT_TrsProgFailedCounter += 1
                        End If

                        'Updatevalidto
                        TrsOk = Handle_TrsData2(TrsOk, DebugMsg2)
                        If Not TrsOk AndAlso DebugMsg2 <> "" Then
                            DisplayDebugMsg(DebugMsg2, True)
                        End If

                        ReDim TrsProgDataArray(-1)
                        StammData.Initialize()
                        PSRV_ConnectionCounter += 1 'nur als Statistik

                    End If

                Else

                    'Command

                    Select Case new_cmd

                        ' Only Case Else exists, so every packet that is not a 98-byte event is
                        ' logged as unknown.
                        Case Else
                            _unknown = True

                    End Select

                    If _unknown Then
                        AddToRtb("Unknown received data: " & rdataStr1, Color.Red)
                    End If

                End If

            Else

                Beep()

            End If


label2:

        End While

    End Sub


    ''' <summary>
    ''' Checks that an event comes from a known, active device and unpacks it. Returns the device
    ''' index and puts the payload after command and length bytes in xdata, or returns 0. Example: a
    ''' decoded "DF20" plus 64 hex digits has pdLen 34, the length byte 0x20 = 32 equals 34 - 2, and
    ''' xdata gets the 64 digits.
    ''' </summary>
    Private Function Handle_IPData(ByVal IPAddr As String,
                                   ByVal IPPort As String,
                                   ByVal srcTypSNr As String,
                                   ByVal recvHexDataX As String, _
                                   ByVal IsEncrypted As Boolean, _
                                   ByVal bCmd As Byte, _
                                   ByRef xdata As String, _
                                   ByRef noncebuf() As Byte) As Integer

        Dim dIdx As Integer
        Dim curDevice As CONSTS1.DeviceType
        Dim recvDataHex As String
        Dim pdLen As Integer
        Dim ip_portStr1 As String

        Handle_IPData = 0 'Error

        If Check_IPConnection(IPAddr, IPPort, srcTypSNr, dIdx) Then

            'Aktueller Kanal
            curDevice = xDevice(dIdx)
            ' An inactive device (AkStatus False) is dropped without a message.
            If Not curDevice.AkStatus Then
                Exit Function
            End If

            Select Case curDevice.DeviceTyp
                Case "2F" 'S-Line
                    If srcTypSNr = "26" & curDevice.DeviceSNr Then
                        Mid(srcTypSNr, 1, 2) = curDevice.DeviceTyp
                    End If
            End Select

            If curDevice.DeviceTyp & curDevice.DeviceSNr = srcTypSNr Then

                recvDataHex = ""
                ' Only a negative result counts as an unpack error here; a zero length leaves
                ' recvDataHex empty and fails the length check below.
                If UnpackPacket(dIdx, recvHexDataX, IsEncrypted, recvDataHex, noncebuf) < 0 Then
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, "UnpackPacket error in received other packet", True)
                    Exit Function
                End If

                'Datenblock prüfen
                pdLen = recvDataHex.Length \ 2

                If pdLen < 3 Then
                    ip_portStr1 = using1I("Length error (#) in received other packet", pdLen)
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, ip_portStr1, False)
                    Exit Function
                End If

                If valHexStrI(Mid(recvDataHex, 1, 2)) <> bCmd Then
                    ip_portStr1 = using1S("Command error (#) in received other packet", Mid(recvDataHex, 1, 2))
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, ip_portStr1, False)
                    Exit Function
                End If
                Dim pdLen2 As Integer = valHexStrI(Mid(recvDataHex, 3, 2))
                If pdLen2 <> pdLen - 2 Then
                    ip_portStr1 = using2I("Length error (#/#) in received other packet", pdLen2, pdLen - 2)
                    DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, ip_portStr1, False)
                    Exit Function
                End If

                xdata = Mid(recvDataHex, 5)

                Handle_IPData = dIdx
            Else
                DisplayIPErrMsg(IPAddr, IPPort, srcTypSNr, "Device serial number error in received other packet", False)
                Exit Function
            End If

        End If

    End Function

    ''' <summary>
    ''' Sends an already packed hex packet to the given address through the listening socket, after
    ''' logging a description and the readable data. Errors during shutdown count as success; other
    ''' errors are logged, followed by a 600 ms wait, and return False.
    ''' </summary>
    Private Function Send_CommandData(ByVal CmdDesc As String, _
                                      ByVal IPAddr As String, _
                                      ByVal IPPort As String, _
                                      ByVal sendDataHex As String, _
                                      ByVal sendDataHexX As String) As Boolean

        Dim sendTo As System.Net.IPEndPoint

        AddToRtb("Sending " & CmdDesc & " to " & IPAddr & " / Port: " & IPPort, Color.DarkViolet)
        AddToRtb("Data: " & sendDataHex, Color.DarkGreen)

        Try
            sendTo = New System.Net.IPEndPoint(System.Net.IPAddress.Parse(IPAddr), CInt(IPPort))
            Dim sendBytes() As Byte = HexAsciiToByteArray(sendDataHexX)
            listSocket.Send(sendBytes, sendBytes.Length, sendTo)
        Catch ex As Net.Sockets.SocketException
            If CancelProgram Then
                Send_CommandData = True
                Exit Function
            End If
            AddToRtb("Send_CommandData - Error: " & ex.ErrorCode & " - " & ex.Message, Color.DarkViolet)
            Threading.Thread.Sleep(600)
            Send_CommandData = False
            Exit Function
        Catch ex As Exception
            If CancelProgram Then
                Send_CommandData = True
                Exit Function
            End If
            AddToRtb("Send_CommandData - Error: " & Err.Number & " - " & ex.Message, Color.DarkViolet)
            Threading.Thread.Sleep(600)
            Send_CommandData = False
            Exit Function
        Finally
            sendTo = Nothing
        End Try

        Send_CommandData = True

    End Function

    ''' <summary>
    ''' Like Send_ResponseData, but the packed reply is prefixed with a fixed five-byte header, then
    ''' IpAddr2 and IpPort2 as hex, and sent to IpAddr. sendDataHex holds the command byte followed
    ''' by data, so "DF00" sends command DF with one data byte 00. Input shorter than two
    ''' characters, a packing error or a send failure returns False.
    ''' </summary>
    Private Function Send_ResponseDataToPSRV(ByVal dIdx As Integer, _
                                             ByVal IpAddr As String, _
                                             ByVal IpPort As Integer, _
                                             ByVal IpAddr2 As String, _
                                             ByVal IpPort2 As Integer, _
                                             ByVal sendDataHex As String, _
                                             ByVal noncebuf() As Byte) As Boolean

        Dim bCmd As Byte
        Dim DataX As String
        Dim dataHexX As String

        Dim pkt_dtStr As String = "" ' current date & time (ms1970)
        Dim pkt_Counter As Integer
        Dim pkt_subCounter As Integer
        Dim DataSize As Integer


        If sendDataHex.Length < 2 Then

            Send_ResponseDataToPSRV = False

        Else

            bCmd = valHexStrB(Mid(sendDataHex, 1, 2))
            DataX = Mid(sendDataHex, 3)
            dataHexX = "" 'encodiert
            DataSize = DataX.Length \ 2

            If PackResponsePacket(dIdx, bCmd, DataX, dataHexX, noncebuf, pkt_dtStr, pkt_Counter, pkt_subCounter) < 0 Then
                AddToRtb2("PackPacket error in Send_ResponseData packet", Color.Red, False) 'kommt niemals
            Else

                Dim HeaderData As String = Hex0(82, 2) & Hex0(68, 2) & Hex0(65, 2) & Hex0(84, 2) & Hex0(65, 2)
                Dim HostIP As String = IPF.IpToString4Hex(IpAddr2)
                Dim HostPort As String = Hex0(IpPort2, 4)
                dataHexX = HeaderData & HostIP & HostPort & dataHexX

                If Not Send_CommandData("ITT-AnswerDialog", IpAddr, CStr(IpPort), "[" & Hex0(bCmd, 2) & Hex0(DataSize, 2) & "] " & DataX, dataHexX) Then
                    Send_ResponseDataToPSRV = False
                    Exit Function
                End If

                Send_ResponseDataToPSRV = True

            End If

        End If

    End Function

    ''' <summary>
    ''' Answers a received event: the first byte of sendDataHex is the command and the rest the
    ''' data, packed with the request's echoed values by PackResponsePacket and sent by
    ''' Send_CommandData; the log line shows those values. Input shorter than two characters, a
    ''' packing error or a send failure returns False.
    ''' </summary>
    Private Function Send_ResponseData(ByVal dIdx As Integer, _
                                       ByVal IpAddr As String, _
                                       ByVal IpPort As Integer, _
                                       ByVal sendDataHex As String, _
                                       ByVal noncebuf() As Byte) As Boolean

        Dim bCmd As Byte
        Dim DataX As String
        Dim dataHexX As String

        Dim pkt_dtStr As String = "" ' current date & time (ms1970)
        Dim pkt_Counter As Integer
        Dim pkt_subCounter As Integer
        Dim DataSize As Integer
        Dim sz2 As String


        If sendDataHex.Length < 2 Then

            Send_ResponseData = False

        Else

            bCmd = valHexStrB(Mid(sendDataHex, 1, 2))
            DataX = Mid(sendDataHex, 3)
            dataHexX = "" 'encodiert
            DataSize = DataX.Length \ 2

            If PackResponsePacket(dIdx, bCmd, DataX, dataHexX, noncebuf, pkt_dtStr, pkt_Counter, pkt_subCounter) < 0 Then
                AddToRtb2("PackPacket error in Send_ResponseData packet", Color.Red, False) 'kommt niemals
            Else

                sz2 = (vbTab & "(" & "pkt_cur_dt = " & pkt_dtStr & " / pkt_counter = " & pkt_Counter & " / pkt_subcounter = " & pkt_subCounter & ")")
                If Not Send_CommandData("ITT-AnswerDialog", IpAddr, CStr(IpPort), "[" & Hex0(bCmd, 2) & Hex0(DataSize, 2) & "] " & DataX & sz2, dataHexX) Then
                    Send_ResponseData = False
                    Exit Function
                End If

                Send_ResponseData = True

            End If

        End If


    End Function

    ''' <summary>
    ''' Opens xsock to the device, sends the command list with SR_SendData and always closes xsock
    ''' again, gathering connect, send and close errors in DebugMsg. Returns the send result; a
    ''' failed connect returns False without sending.
    ''' </summary>
    Private Function SR_Send_TrsProgData(ByVal dIdx As Integer, _
                                         ByVal DLCounter As Integer, _
                                         ByVal IpAddr As String, _
                                         ByVal IpPort As Integer, _
                                         ByVal tTyp2SNr14 As String, _
                                         ByVal TrsProgDataArray() As String, _
                                         ByRef DebugMsg As String) As Boolean

        Dim ErrorMsg2 As String = ""

        If Not SR_ConnectRemoteIP(LocalIP, IpAddr, IpPort, ErrorMsg2) Then
            DebugMsg = AddByCrLf(DebugMsg, ErrorMsg2)
            Exit Function
        End If

        Dim OK As Boolean = SR_SendData(dIdx, IpAddr, IpPort, DLCounter, tTyp2SNr14, TrsProgDataArray, ErrorMsg2)
        If Not OK Then
            DebugMsg = AddByCrLf(DebugMsg, ErrorMsg2)
            ErrorMsg2 = ""
        End If

        If Not SR_CloseSocket(ErrorMsg2) Then
            DebugMsg = AddByCrLf(DebugMsg, ErrorMsg2)
        End If

        SR_Send_TrsProgData = OK

    End Function

    ''' <summary>
    ''' Configures xsock with the local address, the remote address in Settings and the port, then
    ''' opens it; a failure becomes an error text and False.
    ''' </summary>
    Private Function SR_ConnectRemoteIP(ByVal HostIP As String, _
                                        ByVal IpAddr As String, _
                                        ByVal Port As Integer, _
                                        ByRef ErrorMsg As String) As Boolean

        xsock.LocalHostIP2 = HostIP

        xsock.Settings = IpAddr
        xsock.CommPort = Port

        Try
            xsock.PortOpen = True
        Catch ex As Exception
            ErrorMsg = "Error connecting to " & IpAddr & " / Port: " & Port & " (" & ex.Message & ")"
            Exit Function
        End Try

        SR_ConnectRemoteIP = True

    End Function

    ''' <summary>
    ''' Sends each list entry with SendNow, 20 ms apart. An entry's first two hex digits are the
    ''' command; for EC entries the next two are the block number for SR_Build_BlockData, so
    ''' "EC03..." sends command EC as block 3. All entries but the last two go first; if all succeed
    ''' True is returned without sending those two. After any failure only the last two are sent and
    ''' the result is False. DLCounter goes to SendNow by reference, so every attempt raises it for
    ''' the next.
    ''' </summary>
    Private Function SR_SendData(ByVal dIdx As Integer, _
                                 ByVal IpAddr As String, _
                                 ByVal IpPort As Integer, _
                                 ByVal DLCounter As Integer, _
                                 ByVal tTyp2SNr14 As String, _
                                 ByVal xxdata() As String, _
                                 ByRef ErrorMsg As String) As Boolean

        Dim sendDataHexX As String
        Dim DataX As String
        Dim i As Integer
        Dim bCmd As Byte
        Dim icmd As Integer
        Dim Cancelrequest As Boolean
        Dim CmdCount As Integer

        Cancelrequest = True

        CmdCount = xxdata.Length

        ' With a 7-entry list, entries 0 to 4 go here and 5 and 6 form the tail; a list with fewer
        ' than three entries skips the loop and returns True.
        For i = 0 To CmdCount - 3

            pause(20)

            sendDataHexX = xxdata(i)

            bCmd = valHexStrB(Mid(sendDataHexX, 1, 2))

            If bCmd = &HEC Then

                icmd = valHexStrI(Mid(sendDataHexX, 3, 2))
                DataX = Mid(sendDataHexX, 5)

                'Sende Datenabsatz
                sendDataHexX = SR_Build_BlockData(icmd, tTyp2SNr14, DataX)
                DataX = sendDataHexX
            Else
                DataX = Mid(sendDataHexX, 3)
            End If

            If Not SendNow(DLCounter, ErrorMsg, dIdx, bCmd, DataX, IpAddr, IpPort) Then
                Cancelrequest = False
                Exit For
            End If

        Next i

        If Cancelrequest Then

            SR_SendData = True

        Else

            For i = CmdCount - 2 To CmdCount - 1
                pause(20)
                sendDataHexX = xxdata(i)
                bCmd = valHexStrB(Mid(sendDataHexX, 1, 2))
                If bCmd = &HEC Then
                    icmd = valHexStrI(Mid(sendDataHexX, 3, 2))
                    DataX = Mid(sendDataHexX, 5)

                    'Sende Datenabsatz
                    sendDataHexX = SR_Build_BlockData(icmd, tTyp2SNr14, DataX)
                    DataX = sendDataHexX
                Else
                    DataX = Mid(sendDataHexX, 3)
                End If
                If Not SendNow(DLCounter, ErrorMsg, dIdx, bCmd, DataX, IpAddr, IpPort) Then
                    ' Only a failing tail entry replaces the earlier error text.
                    ErrorMsg = "ITT switch to ACM-T mode, reason communication error"
                End If
            Next

            SR_SendData = False

        End If


    End Function

    ''' <summary>
    ''' Sends one command and waits for its reply, up to three attempts. Each attempt raises
    ''' DLCounter first, packs the data encrypted, writes it to xsock and polls for 2500 ms. A reply
    ''' whose decoded code (hex characters 5-6) is 00 gives True; another code retries after 20 ms
    ''' and fails on the third attempt. A timeout or unpack error fails at once without retry; an
    ''' exception returns False with the address in the message.
    ''' </summary>
    Private Function SendNow(ByRef DLCounter As Integer, _
                             ByRef ErrorMsg As String, _
                             ByRef dIdx As Integer, _
                             ByRef bCmd As Byte, _
                             ByRef sendDataHex As String, _
                             ByRef IpAddr As String, _
                             ByRef IpPort As Integer) As Boolean

        Dim bCnt As Integer
        Dim DataBuffer(23) As Byte
        Dim pLen As Integer
        Dim rDataHexX As String
        Dim ascii2string As String
        Dim rPacketTypeChar As String
        Dim rPacketDecodedHex As String = ""

        Dim Cancelrequest As Boolean = True

        Try

            For bCnt = 1 To 3

                DLCounter += 1

                rDataHexX = "" 'encodiert
                pLen = PackPacket(dIdx, bCmd, sendDataHex, True, rDataHexX, False, DLCounter)
                If pLen < 0 Then
                    ErrorMsg = "PackPacket error encrypting data packet.!" 'kommt niemals
                    Cancelrequest = False
                    Exit For
                End If

                rPacketTypeChar = "ITT-DataDialog"

                Dim PrefixHex As String = "[" & hex0(bCmd, 2) & hex0(sendDataHex.Length \ 2, 2) & "] "

                AddToRtb("Sending " & rPacketTypeChar & " to " & IpAddr & " / Port: " & IpPort & " / DL-Counter: " & DLCounter, Color.DarkViolet)
                AddToRtb("Data: " & PrefixHex & sendDataHex, Color.DarkGreen)

                ascii2string = Hex2StringToString(rDataHexX)
                ' xsock.Output takes a string, so the packed hex is converted to one; the reply is
                ' read back through xInput and converted to hex again.
                xsock.Output = ascii2string 'String vorbereiten
                SR_Timer(2500, 1)

                Do
                    DoEvents(False)
                    'Response überprüfen
                    If xsock.InBufferCount > 0 Then
                        ' Any input present is taken as the whole reply and unpacked.
                        DoEvents(False)
                        rDataHexX = ByteArrayToHexAscii(StringToByteArray(xsock.xInput), False)
                        rPacketDecodedHex = ""
                        If UnpackPacket(dIdx, rDataHexX, True, rPacketDecodedHex, DataBuffer) < 0 Then
                            ErrorMsg = "UnpackPacket error decrypting data packet.!" 'kommt niemals
                            Cancelrequest = False
                            GoTo label1
                        Else
                            GoTo label2
                        End If
                    End If
                Loop While Not SR_Timer(0, 2)

                ErrorMsg = "Timeout error sending data packet.!"
                Cancelrequest = False
                Exit For

label2:
                AddToRtb("Received data from " & IpAddr & " / Port: " & IpPort, Color.Blue)
                AddToRtb("Data: [" & Mid(rPacketDecodedHex, 1, 4) & "] " & Mid(rPacketDecodedHex, 5), Color.DarkRed)

                If Mid(rPacketDecodedHex, 5, 2) = "00" Then
                    'response code OK
                    Cancelrequest = True
                    Exit For
                ElseIf bCnt > 2 Then
                    ErrorMsg = "Error in received data.!" 'kommt niemals
                    Cancelrequest = False
                    Exit For
                End If

                pause(20)

            Next bCnt

label1:

        Catch ex As Exception
            ErrorMsg = "Error sending data to " & IpAddr & " / Port: " & IpPort & " (" & ex.Message & ")"
            SendNow = False
            Exit Function
        End Try

        SendNow = Cancelrequest

    End Function

    ''' <summary>
    ''' Closes xsock when it is open. A missing xsock only beeps and still returns True; an
    ''' exception returns False with the message.
    ''' </summary>
    Private Function SR_CloseSocket(ByRef ErrorMsg As String) As Boolean

        Try

            If xsock Is Nothing Then
                Beep()
            Else
                If xsock.PortOpen Then
                    xsock.PortOpen = False
                End If
            End If

        Catch ex As Net.Sockets.SocketException
            ErrorMsg = Format2("Error closing connection.!", ex.Message)
            Exit Function
        Catch ex As Exception
            ErrorMsg = Format2("Error closing connection.!", ex.Message)
            Exit Function
        End Try

        SR_CloseSocket = True

    End Function

    ''' <summary>
    ''' Builds an EC data block: block number, 000000, offset, count of 4-byte units, the 16-digit
    ''' id, then 4 + 12 + 32 zero digits and the data itself. The count is the data length in bytes
    ''' divided by 4, rounding down: 40 hex digits are 20 bytes and give count 05. Block 11 is sent
    ''' as block 2 with offset 3 and count 1.
    ''' </summary>
    Private Function SR_Build_BlockData(ByVal block As Integer, _
                                        ByVal tTyp2SNr14 As String, _
                                        ByVal sendDataHex As String) As String

        Dim DLBytesCount As Integer
        Dim DLBytesOffset As Integer
        Dim sDataTyp3 As String

        If block = 11 Then
            DLBytesCount = 1
            DLBytesOffset = 3
            block = 2

        Else
            DLBytesCount = sendDataHex.Length \ 2
            DLBytesCount = DLBytesCount \ 4

        End If

        SR_Build_BlockData = Hex0(block, 2) & "000000" & Hex0(DLBytesOffset, 2) & Hex0(DLBytesCount, 2)
        SR_Build_BlockData = SR_Build_BlockData & tTyp2SNr14 & "0000" & StringS("0", 12) & StringS("0", 32)
        sDataTyp3 = sendDataHex
        SR_Build_BlockData = SR_Build_BlockData & sDataTyp3

    End Function

    ''' <summary>
    ''' Single shared stopwatch for SendNow. Mode 1 stores the start tick and duration; mode 2
    ''' returns True once the duration has passed, or when the tick count is below the start, and
    ''' then restarts from now; other modes return False. Started at tick 1000 with 2500, a query at
    ''' 3499 gives False and at 3500 True.
    ''' </summary>
    Private Function SR_Timer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        'ABFRAGEN: msec =0 mode=2

        Static SR_Time_old As Integer
        Static SR_Time_msec As Integer

        Dim ltc As Integer

        Select Case mode

            Case 1
                'Timer starten
                SR_Time_old = Get_TickCount()
                SR_Time_msec = msec
            Case 2
                'Abfrage
                ltc = Get_TickCount()
                If SR_Time_old > ltc OrElse ltc - SR_Time_old >= SR_Time_msec Then
                    SR_Time_old = ltc
                    SR_Timer = True
                End If

        End Select

    End Function

#End Region

#Region "Timer1"

    ''' <summary>
    ''' Once a second: shows the time, rereads the PSrv data when the global atom atomIPF exists,
    ''' reports database connection changes, network changes and the start of each hour, and closes
    ''' the form on CancelProgramRequest.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Static tm(0 To 23) As Boolean
        Static ElsConOkOld As Boolean = False

        Dim Std As Integer
        Dim tmx As String
        Dim zeitStr As String
        Dim atomNr As Short

        If CancelProgram Then
            Timer1.Enabled = False
            Exit Sub
        End If

        If Timer1Busy Then
            Exit Sub
        End If

        Timer1Busy = True

        tmx = TagDatumZeit(True)
        stb2.Items(1).Text = " " & tmx & " "

        ' The atom is deleted only after CheckPSrvFileDat succeeded; on failure the rest of the
        ' tick is skipped and the atom stays, so the next tick tries again.
        atomNr = GlobalFindAtom(atomIPF)
        If atomNr <> 0 Then
            If CheckPSrvFileDat() Then
                atomNr = GlobalDeleteAtom(atomNr)
            Else
                GoTo label1
            End If
        End If

        zeitStr = TimeString

        If ElsConDone Then

            ' Connection changes are reported only outside a master-data query and once per
            ' change, tracked by the static ElsConOkOld.
            If CheckStammNrActive = False Then
                If ElsConOk <> ElsConOkOld Then
                    If ElsConOk Then
                        tmx = lg(28)
                        AddToRtb2(tmx, Color.Blue, True)
                        ElsConOkOld = ElsConOk
                    Else
                        tmx = lg(29)
                        AddToRtb2(tmx, Color.Red, True)
                        ElsConOkOld = ElsConOk
                    End If
                End If
            End If

        End If

        '##### NetworkStateChanged
        If NetworkStateChanged Then
            NetworkStateChanged = False
            If NetworkAvailable Then
                tmx = lg(30) & " ..."
            Else
                tmx = lg(31)
            End If
            DisplayDebugMsg(tmx, True)
        End If

        ' TimeString is 24-hour, so its first two characters are the hour 0 to 23. The array holds
        ' one set flag, for the current hour: at 13:00 tm(13) is set and the block does not run
        ' again until 14:00.
        Std = CInt(Microsoft.VisualBasic.Left(zeitStr, 2))
        If Not tm(Std) Then

            Array.Clear(tm, 0, tm.Length)

            tm(Std) = True

            If DO_DEBUGMODE OrElse IDE_ACTIVE Then

                tmx = TagDatumZeit(False)
                AddToRtb2(tmx, Color.Green, True)

            End If

            Wochentag = 0
        End If

label1:

        ' Timer1Busy stays True here, which no longer matters because the timer is off and the
        ' form closes.
        If CancelProgramRequest Then
            Timer1.Enabled = False
            Me.Close()
            Exit Sub
        End If

        Timer1Busy = False

    End Sub

#End Region

#Region "Timer2"

    ''' <summary>
    ''' Runs every second, at times every 30 seconds: switches to tray mode once, updates the
    ''' counters in the status bar, runs the stepwise master-data query through Check_NextStammNr,
    ''' watches the CHECKCMD atoms and, while the database is down, probes it once per 60 ticks.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick


        Static StammNrCount As Integer
        Static SetNewcounter As Integer = 1
        Static maxZeitMinutes As Integer = 300
        ' Start at -1 so the first tick always writes both counters.
        Static _Connections As Integer = -1, _TrsProgFailedCounter As Integer = -1
        Static IPFactory_UdpConMonitor As Boolean = True


        If CancelProgram Then
            Timer2.Enabled = False
            Exit Sub
        End If

        If Timer2Busy Then
            Exit Sub
        End If

        Timer2Busy = True

        If SetNotifyIcon Then
            pause(200)
            NotifyIcon()
            pause(1800)
            Me.Visible = False
            SetNotifyIcon = False
        End If

        If _Connections <> PSRV_ConnectionCounter Then
            stb1.Items(1).Text = CStr(PSRV_ConnectionCounter)
            _Connections = PSRV_ConnectionCounter
        End If

        If _TrsProgFailedCounter <> ITT_TrsProgFailedCounter Then
            stb1.Items(2).Text = CStr(ITT_TrsProgFailedCounter)
            _TrsProgFailedCounter = ITT_TrsProgFailedCounter
        End If

        ' SetNewcounter climbs to 60 and stays there until the probe branch resets it;
        ' maxZeitMinutes climbs to 300 and stays there.
        If SetNewcounter < 60 Then
            SetNewcounter = SetNewcounter + 1
        End If

        If maxZeitMinutes < 300 Then
            maxZeitMinutes = maxZeitMinutes + 1
        End If

        Dim DebugMsg As String
        Dim DebugMsg2 As String
        Dim ex2e As String
        Dim eNr As Integer

        'Lese Device-Stammdaten

        If NetworkAvailable Then
            ' The master-data query runs only when the listener is started and idle, and
            ' CheckStammNrActive brackets it so Listener_Thread waits. A negative StammNrCount
            ' stops this path until the ElseIf below starts a new pass.
            If StammNrCount >= 0 Then

                If ListenerStartOk = True Then
                    If HandleTrsDataActive = False Then
                        If HandleUdpDataActive = False Then

                            DebugMsg = ""
                            CheckStammNrActive = True
                            ' Errors are caught with On Error so a failing query cannot escape the
                            ' tick and leave Timer2Busy set; in debug mode they are shown in a
                            ' message box.
                            On Error Resume Next
                            Timer2.Interval = 1000
                            Dim cxx As Boolean = els5db1.Check_NextStammNr(StammNrCount, DebugMsg, "", "")
                            eNr = Err.Number
                            ex2e = Err.Description
                            On Error GoTo 0

                            If DO_DEBUGMODE AndAlso eNr <> 0 Then
                                DebugMsg2 = using1I("Timer2_Tick() - Check_NextStammNr(#)", StammNrCount) & vbCrLf
                                DebugMsg2 = DebugMsg2 & using2S("Error: # - #", CStr(eNr), ex2e)
                                MsgBox1(DebugMsg2, MsgBoxStyle.Exclamation, "")
                            End If
                            CheckStammNrActive = False

                            If cxx Then
                                DisplayDebugMsg(DebugMsg, False)
                            Else
                                DisplayDebugMsg(DebugMsg, True)
                            End If

                            ' Each query made while maxZeitMinutes is not 300 resets it to 1, so
                            ' the ElseIf below, which starts a new pass when it reaches 300, runs
                            ' about 300 ticks after the last query: from 0 when ElsCheckAll is
                            ' set, otherwise from 2 with the update counters reset.
                            If maxZeitMinutes = 300 Then
                                If Not ElsCheckAll Then
                                    maxZeitMinutes = 290 'Wird ja im Folgetimer ziemlich schnell als StammNrCount inkrementiert
                                End If
                            Else
                                maxZeitMinutes = 1
                            End If

                        End If
                    End If
                End If

            ElseIf maxZeitMinutes = 300 Then

                maxZeitMinutes = 1

                If ElsCheckAll Then
                    StammNrCount = 0
                Else
                    ForceStammNrUpdateCnt = 0
                    StammNrUpdateDone = False
                    StammNrCount = 2
                End If

            End If
        End If

        If ElsConDone AndAlso NetworkAvailable Then
            If ElsConOk Then

                ' Counts 5, 10 ... 55 make this run every fifth tick, and once SetNewcounter has
                ' reached 60 it runs on every tick.
                If SetNewcounter Mod 5 = 0 Then

                    Dim atomCheckSR As Short
                    Dim atomName As String
                    ' An atom named for this line number forces a new pass from 2 and is deleted
                    ' once seen.
                    atomName = using1I("ISRV5_#_CHECKCMD", xLineNr) & Chr(0)
                    atomCheckSR = GlobalFindAtom(atomName)
                    If atomCheckSR <> 0 Then
                        ForceStammNrUpdateCnt = 0
                        StammNrUpdateDone = False
                        StammNrCount = 2
                        atomCheckSR = GlobalDeleteAtom(atomCheckSR)
                    End If

                    ' With the flag set, a found line-0 atom is only deleted and the flag cleared;
                    ' with it cleared, a found atom is left in place, starts a pass from 2, slows
                    ' Timer2 to 30 seconds and sets the flag, so the next check deletes it.
                    ' Absence clears the flag. The next master-data query sets the interval back
                    ' to 1 second.
                    atomName = using1I("ISRV5_#_CHECKCMD", 0) & Chr(0)
                    atomCheckSR = GlobalFindAtom(atomName)
                    If atomCheckSR <> 0 Then
                        If IPFactory_UdpConMonitor Then
                            'Beim Versuch den IPFactoryUdpListener zu starten durch das WebInterface ist er noch running
                            'und wird deswegen gelöscht.
                            atomCheckSR = GlobalDeleteAtom(atomCheckSR)
                            IPFactory_UdpConMonitor = False
                        Else
                            ForceStammNrUpdateCnt = 0
                            StammNrUpdateDone = False
                            Timer2.Interval = 30000 'alle 30 sec.   
                            StammNrCount = 2
                            IPFactory_UdpConMonitor = True
                        End If
                    Else
                        IPFactory_UdpConMonitor = False
                    End If

                End If
            ElseIf SetNewcounter = 60 Then

                ' Database down: once per 60 ticks a probe query for a fixed transponder runs. On
                ' failure its messages are written forced; the second DisplayDebugMsg then gets
                ' the already cleared text, so nothing is written twice.
                SetNewcounter = 1

                DebugMsg = ""

                CheckStammNrActive = True
                On Error Resume Next
                Dim OK As Boolean = els5db1.Check_NextStammNr(1, DebugMsg, "0C", "00000001")
                eNr = Err.Number
                ex2e = Err.Description
                On Error GoTo 0
                If DO_DEBUGMODE AndAlso eNr <> 0 Then
                    DebugMsg2 = "Timer2_Tick() - Check_NextStammNr(1, '0C', '00000001')" & vbCrLf
                    DebugMsg2 = DebugMsg2 & using2S("Error: # - #", CStr(eNr), ex2e)
                    MsgBox1(DebugMsg2, MsgBoxStyle.Exclamation, "")
                End If

                If Not OK Then
                    DisplayDebugMsg(DebugMsg, True)
                End If
                DisplayDebugMsg(DebugMsg, False)
                CheckStammNrActive = False

            End If
        End If

        Timer2Busy = False

    End Sub


#End Region

#Region "UdpTimer"


    ''' <summary>
    ''' Every 5 seconds: while connected, every 12th tick (about a minute) sets ElsCheckAll during
    ''' hour 5 when the minute equals xLineNr - 1; while disconnected, every 12th tick tries
    ''' Start_els5db and sets ElsConOk on success. It also raises CheckLogFile in the first seconds
    ''' after midnight.
    ''' </summary>
    Private Sub udpTimer_Tick(sender As Object, e As EventArgs) Handles udpTimer.Tick

        Static inprocess As Boolean
        Static DbConnectedCounter As Integer
        Static DbNotConnectedCounter As Integer

        Dim h As Integer
        Dim m As Integer
        Dim Sek As Integer

        If CancelProgram Then
            udpTimer.Enabled = False
            Exit Sub
        End If

        If inprocess Then
            Exit Sub
        End If

        inprocess = True

        If els5db1.ELS5_Connected Then

            'Connected
            DbNotConnectedCounter = 0
            DbConnectedCounter = DbConnectedCounter + 1

            '--- CheckIt
            If DbConnectedCounter = 12 Then

                If Now.Hour = 5 Then
                    ' With xLineNr 3 the full check is requested in minute 2 of hour 5; since this
                    ' test runs about once a minute it normally hits that minute once.
                    If Now.Minute = xLineNr - 1 Then
                        ElsCheckAll = True
                    End If
                End If

                DbConnectedCounter = 0
            End If

        Else
            'Not connected
            DbConnectedCounter = 0
            DbNotConnectedCounter = DbNotConnectedCounter + 1

            If DbNotConnectedCounter = 12 Then
                Try
                    If Start_els5db() Then  '- Versuche auf die ELS5-Datenbank zuzugreifen
                        AddToRtb2(lg(32), Color.Blue, True)
                        ElsConOk = True
                    Else
                        AddToRtb2(lg(33), Color.Red, True)
                    End If
                Catch ex As Exception
                    AddToRtb2(ex.Message, Color.Red, True)
                End Try
                DbNotConnectedCounter = 0
            End If
        End If

        '### Check CheckLogFile (5 sek)
        h = Now.Hour
        m = Now.Minute
        Sek = Now.Second

        ' The window of seconds 0 to 10 is wider than the 5-second tick, so a tick falls into it
        ' each night unless the handler is still busy.
        If h = 0 AndAlso m = 0 AndAlso Sek <= 10 Then
            'New day
            CheckLogFile = True
        End If

        inprocess = False

    End Sub

#End Region

#Region "ExitTimer"

    ''' <summary>
    ''' One-shot: stopped before closing so the form is closed only once.
    ''' </summary>
    Private Sub ExitTimer_Tick(sender As Object, e As EventArgs) Handles ExitTimer.Tick
        ExitTimer.Stop()
        Me.Close()
    End Sub

#End Region

End Class
