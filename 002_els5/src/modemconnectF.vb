' Connects to a modem-attached installation, lists its devices, and runs programming, event
' reading and online commands on the devices the user selects. Load sets the captions, the list
' columns, six action buttons and a fresh ModemType, then shows the compact pre-connect layout.
' Shown takes the modem number from Tag and calls ConnectModem; on success it switches to the
' connected layout and fills the list, and on failure it closes through UnloadTimer. Button clicks
' go to ProgMode (1, 2), OnlineMode (3–5) or a timed close (6). Closing disconnects first if
' connected, and the busy cursor value doubles as a guard against overlapping clicks.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports cyvilor

Friend Class modemconnectF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copied into DummyConnect at load; when True, connect and disconnect only pause 500 ms
    ''' instead of sending modem commands, and Shown still treats the form as connected.
    ''' </summary>
    Private Const DO_DUMMYCONNECT As Boolean = False

    ''' <summary>
    ''' Lets a close be started from Shown or a click handler but carried out on a later tick, after
    ''' that handler has returned.
    ''' </summary>
    Private WithEvents UnloadTimer As New Timer

    'Form operation
    Private f As findlvF
    ''' <summary>
    ''' Filled by Prepare_Modem in ConnectModem; an empty xIP selects the COM-port caption,
    ''' otherwise IP and port are shown.
    ''' </summary>
    Private xModem As ModemType
    ''' <summary>
    ''' Set to ulUnload by Unload and StartUnloadTimer, so FormClosing can tell a close started in
    ''' code from one started by the user.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Parsed from Tag in Shown and reset to 0 in FormClosed.
    ''' </summary>
    Private ModemNr As Integer
    ''' <summary>
    ''' Set by Esc; ConnectModem reads it after the connect command and again after the settle wait.
    ''' </summary>
    Private CancelRequest As Boolean
    ''' <summary>
    ''' Decides in FormClosing whether a disconnect is sent; it is cleared there before
    ''' disconnecting, so a repeated close does not disconnect twice.
    ''' </summary>
    Private connected As Boolean
    ''' <summary>
    ''' Makes Load run only once per instance, and makes Unload do nothing on a form that was never
    ''' loaded; Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean
    Private DummyConnect As Boolean

    ''' <summary>
    ''' Fires UnloadTimer after 40 ms, and marks the close as code-initiated so FormClosing does not
    ''' cancel it.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Does nothing unless Load has run; otherwise marks the close as code-initiated before
    ''' closing.
    ''' </summary>
    Public Sub Unload()
        If FormLoaded Then
            UnloadMode = UnloadModeEnum.ulUnload
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Maps the cursor codes 0, 11 and 13 onto form cursors; any other value raises error 5. Click
    ''' handlers treat any non-zero value as busy.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal NewVal As Integer)
            FormMousePtr = NewVal

            Select Case FormMousePtr
                Case 0 'vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbArrowHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Passed to the help window on F1; Load sets it.
    ''' </summary>
    Public Property HelpContextID() As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal NewVal As Integer)
            FormHelpContextID = NewVal
        End Set
    End Property

    ''' <summary>
    ''' Returns the current modem's IP and port through the ByRef arguments; both come straight from
    ''' xModem.
    ''' </summary>
    Public Sub Get_Modem_IP_Data(ByRef IP_Adresse As String, ByRef TCP_Port As String)
        IP_Adresse = xModem.xIP
        TCP_Port = xModem.xPort
    End Sub

    ''' <summary>
    ''' Counts the selected devices by the type code in characters 3–4 of each item Name and
    ''' collects the text from character 6 on into a comma-separated list. Mode 1 hands the counts
    ''' to progselF and then programs the list; mode 2 checks that the selection is not mixed and
    ''' then reads events. Any other mode only beeps.
    ''' </summary>
    Private Sub ProgMode(ByVal xMode As Short)

        Dim xselNo As Integer
        Dim xselPrg As Integer
        Dim xselGSA As Integer
        Dim xselDOM, xselADL As Integer
        Dim xItem As System.Windows.Forms.ListViewItem
        Dim DevType, DevList As String
        Dim xGSA_Req As Boolean
        Dim xSelected As Integer
        Dim xSelAMS As Integer
        Dim xselDomOPS As Integer
        Dim xSNr As String

        MousePointer = 11 'vbHourglass

        DevList = ""
        ' xSelected counts every selected item, while the other counters count only their own type
        ' codes; types 15, 16, 32 and 34 also set xGSA_Req.
        For xselNo = 0 To (lvDevices.SelectCount - 1)
            xItem = lvDevices.SelectedItems(xselNo)
            DevType = Mid(xItem.Name, 3, 2)
            incrI(xSelected, 1)
            Select Case DevType
                Case "12"
                    incrI(xselDOM, 1)
                Case "14"
                    incrI(xselADL, 1)
                Case "15"
                    xGSA_Req = True 'bei P immer Python starten
                    incrI(xSelAMS, 1)
                Case "16"
                    xGSA_Req = True 'bei V immer Python starten
                    incrI(xselGSA, 1)
                Case "32", "34"
                    xGSA_Req = True 'bei Domoptima immer Python starten
                    incrI(xselDomOPS, 1)
            End Select
            ' For example, two items whose names end in "123" and "456" from character 6 onward
            ' give DevList "123,456".
            If DevList = "" Then
                DevList = Mid(xItem.Name, 6)
            Else
                DevList = DevList & "," & Mid(xItem.Name, 6)
            End If
        Next


        If xMode = 1 Then
            With progselF
                .Text = LG(322)
                .frmSelect.Text = LG(325) 'selection for programming
                .frmSelect.Text = .frmSelect.Text & " <" & lvDevices.SelectedItemsString(2, ",") & ">"
                xselPrg = 0
                ' After subtracting the typed counts, xSelected holds only items of other types,
                ' type 14 included: 5 selected with one "12" and two "16" leaves 2. The "15" and
                ' "32"/"34" counts reach SelectProgOptions as one sum.
                decrI(xSelected, xselDOM + xSelAMS + xselDomOPS + xselGSA)
                .SelectProgOptions(xSelected, xselDOM, xSelAMS + xselDomOPS, xselGSA, xselPrg, xGSA_Req)
            End With
            Execute_ProgdevX(DevList)
        ElseIf xMode = 2 Then
            ' Each group check works the same way: if any device of that type is selected, every
            ' selected device must be of that type. Two "14" items plus one "12" give xSelected 3
            ' > 2, so the selection is rejected.
            If xselADL > 0 Then 'mindestens 1 ELS-V ausgewählt
                If xSelected > xselADL Then
                    xSNr = "ELS-V"
                    MsgBox1(using1S(LG(1062), xSNr) & vbNewLine & LG(315), MsgBoxStyle.Exclamation, "")
                    ' The jump keeps the cursor reset at the end, which also lets the action
                    ' buttons respond again.
                    GoTo ProgDev_Exit
                End If
            End If
            If xSelAMS > 0 Then 'mindestens 1 ELS-P ausgewählt
                If xSelected > xSelAMS Then
                    xSNr = "ELS-P"
                    MsgBox1(using1S(LG(1062), xSNr) & vbNewLine & LG(315), MsgBoxStyle.Exclamation, "")
                    GoTo ProgDev_Exit
                End If
            End If
            ' DOM butler devices must also be the only ones selected, and at most one of them may
            ' be chosen.
            If xselGSA > 0 Then
                If xSelected > xselGSA Then
                    xSNr = "DOM butler"
                    MsgBox1(using1S(LG(1062), xSNr) & vbNewLine & LG(315), MsgBoxStyle.Exclamation, "") 'Achtung: Keine RICHTIGE Auswahl!
                    GoTo ProgDev_Exit
                ElseIf xselGSA > 1 Then
                    xSNr = "DOM butler"
                    MsgBox1(using1S(LG(1061), xSNr) & vbNewLine & LG(315), MsgBoxStyle.Exclamation, "") 'nur 1 DOM butler bei progdevices wählbar
                    GoTo ProgDev_Exit
                End If
            End If
            If xselDomOPS > 0 Then 'mind 1 DOM-OPS ausgewählt
                If xSelected > xselDomOPS Then  'andere DevNr gewählt
                    xSNr = "DOM AccessManager"
                    MsgBox1(using1S(LG(1062), xSNr) & vbNewLine & LG(315), MsgBoxStyle.Exclamation, "") 'selection not permitted
                    GoTo ProgDev_Exit
                End If
            End If

            Read_Events(DevList)
        Else
            BeepZ()
        End If

ProgDev_Exit:
        MousePointer = 0 'vbDefault

    End Sub

    ''' <summary>
    ''' Maps modes 3, 4 and 5 to the command letters M, Q and R; any other mode beeps and returns
    ''' before the cursor changes. Each selected item is resolved through Get_TaggedDevices into
    ''' xdevice(1) and then sent its command. The results go into the list's trailing columns.
    ''' </summary>
    Private Sub OnlineMode(ByVal xMode As Integer)

        Dim hookup As Boolean
        Dim xItem As System.Windows.Forms.ListViewItem
        Dim xDevStr, xDevTyp, xCmdString, xSnrStr As String
        Dim xNr, i, xZ, aLen As Integer
        Dim xShowMsg, xAllDevices, xerror As Boolean

        xSnrStr = ""

        If xMode = 3 Then
            xCmdString = "M"
        ElseIf xMode = 4 Then
            xCmdString = "Q"
        ElseIf xMode = 5 Then
            xCmdString = "R"
        Else
            BeepZ()
            Exit Sub
        End If

        MousePointer = 11 'vbHourglass

        ' Tracks the column count, so the optional status column does not move the targets: with 8
        ' columns aLen is 6, Q writes slot 5, and R writes slots 6 and 7.
        aLen = lvDevices.ColumnHeaders.Count() - 2

        For xZ = 0 To lvDevices.SelectCount - 1
            xItem = lvDevices.SelectedItems(xZ)
            i = xItem.Index
            xDevTyp = Mid(xItem.Name, 3, 2)
            xDevStr = Mid(xItem.Name, 6)
            ' xNr is set to 1 before each lookup, and xdevice(1) is used only if it is still
            ' positive afterwards; an xerror stops the whole loop.
            xNr = 1
            Get_TaggedDevices(xDevStr, xNr, xShowMsg, xAllDevices, xerror, False)
            If xerror Then Exit For
            If xNr > 0 Then
                With xdevice(1)
                    If xCmdString = "Q" Then
                        ' Placeholder dots mark the cells that are waiting for an answer.
                        lvDevices.xSubItems(i, aLen - 1) = ".........." 'DevState
                    ElseIf xCmdString = "R" Then
                        lvDevices.xSubItems(i, aLen) = ".........." 'Doorstate
                        lvDevices.xSubItems(i, aLen + 1) = ".........."
                    End If

                    ' For type "14", M only shows a message and sends nothing to the device.
                    If xCmdString = "M" And xDevTyp = "14" Then
                        xSnrStr = Format2((xItem.SubItems(1).Text), xItem.Text) & vbNewLine
                        xSnrStr = xSnrStr & LG(269) & vbNewLine & LG(351)
                        MsgBox1(xSnrStr, MsgBoxStyle.Information, "")
                    ElseIf xCmdString = "M" Then 'Door opener
                        hookup = OpenDoorOnline1(xModem.xIP, xModem.xPort, .DeviceTyp.Value, .DeviceNr, .DeviceSNr.Value, .DeviceDesc)
                    Else
                        hookup = Send_DomCom(xModem.xIP, xModem.xPort, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, xCmdString, -1, 0, xShowMsg, xSnrStr)
                        If xCmdString = "R" Then
                            Set_DevStat(.DeviceTyp.Value, .DeviceNr, xSnrStr, xItem, aLen)
                        ElseIf xCmdString = "Q" Then
                            ' Q writes the answer only when the send succeeded; after a failure
                            ' the placeholder dots stay.
                            If hookup Then lvDevices.xSubItems(i, aLen - 1) = xSnrStr
                        End If
                    End If
                End With
            End If
        Next
        MousePointer = 0 'vbDefault
    End Sub

    ''' <summary>
    ''' Returns True only when the "&amp;" command succeeds, the settle wait runs, and Esc was never
    ''' pressed; the wait is 1000 ms for device type "0B" and 2000 ms otherwise. The progress bar
    ''' counts 60 one-second ticks during the attempt. A link that succeeded but was cancelled is
    ''' disconnected again, and every path that does not succeed restores the comm settings.
    ''' </summary>
    Private Function ConnectModem() As Boolean

        Dim Msg As String
        Dim Hookup As Boolean
        Dim ModemText As String
        Const MIN_DELAY_RDWT = 2000
        Const MIN_DELAY_DCD = 1000

        CancelRequest = False
        Msg = ""
        If Prepare_Modem(xModem, ModemNr, True) Then
            If xModem.xIP = "" Then
                ModemText = LG(1121) & " " & CStr(xxCOM(3))
            Else
                ModemText = LG(209) & ": " & xModem.xIP & " / " & LG(210) & ": " & xModem.xPort
            End If
            Me.Text = Format2(Me.Text, ModemText)
            lblConnectInfo.Text = vbNewLine & using1S(LG(832), xModem.DeviceDesc) & "..." & vbNewLine & xModem.DialNumber
            lblConnectInfo.Refresh()

            'form Wait
            pbConnect.Value = 0
            pbConnect.Maximum = 60
            Timer1.Interval = 1000
            Timer1.Enabled = True
            ' Lets the label, the progress bar and the Esc button repaint and react before the
            ' blocking send starts.
            System.Windows.Forms.Application.DoEvents()

            If DummyConnect Then
                pause(500)
                Hookup = False
            Else
                Hookup = Send_DomCom(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "&", 0, 0, False, Msg)
            End If
            If Not Hookup Then
                Timer1.Enabled = False
            Else
                If CancelRequest Then
                    Timer1.Enabled = False
                Else
                    lblConnectInfo.Text = Msg
                    lblConnectInfo.Refresh()
                    If xModem.DeviceTyp = "0B" Then dalvobex.WaitCancel(MIN_DELAY_DCD) Else dalvobex.WaitCancel(MIN_DELAY_RDWT)
                    Timer1.Enabled = False
                    If Not CancelRequest Then
                        ConnectModem = True
                        ' Skips RedoCommSettings, so the prepared settings stay in place for the
                        ' open link; FormClosing restores them after disconnecting.
                        GoTo ExitProc
                    End If
                End If
                Me.Text = ELS5_INFO & LG(1147) 'disconnect / trennen
                DisconnectModem()
            End If
        End If
        RedoCommSettings()
ExitProc:
    End Function

    ''' <summary>
    ''' Sends the "%" command while the form is disabled and Esc is hidden, so the user can neither
    ''' cancel nor click during the disconnect. After a successful send it shows the reply, clears
    ''' the modem cancel flag and waits one second before enabling the form again.
    ''' </summary>
    Private Sub DisconnectModem()
        Dim Msg As String
        Dim Hookup As Boolean

        Msg = ""

        lblConnectInfo.Text = vbNewLine & using1S(LG(834), xModem.DeviceDesc) & "..."
        lblConnectInfo.Refresh()

        pbConnect.Value = 0
        pbConnect.Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        System.Windows.Forms.Application.DoEvents()

        Me.Enabled = False
        cmdEsc.Visible = False
        System.Windows.Forms.Application.DoEvents()

        If DummyConnect Then
            pause(500)
            Hookup = False
        Else
            Hookup = Send_DomCom(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "%", 0, 0, False, Msg)
        End If
        If Hookup Then
            lblConnectInfo.Text = vbNewLine & RemoveDblCrLf(Msg)
            lblConnectInfo.Refresh()
            dalvobex.Cancel_Request = False
            dalvobex.WaitCancel(1000)
        End If
        Timer1.Enabled = False

        cmdEsc.Visible = True
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Redo_Comm runs only when xModem.RedoComm is set; the label and progress bar are reset either
    ''' way.
    ''' </summary>
    Private Sub RedoCommSettings()
        lblConnectInfo.Text = vbNewLine & ".........."
        lblConnectInfo.Refresh()
        If xModem.RedoComm Then Redo_Comm(xModem)
        pbConnect.Value = 0
    End Sub

    ''' <summary>
    ''' Modes 1 and 3 show the compact 433×189 connecting layout. Any other mode shows the connected
    ''' layout, at most 800 wide and 40 narrower than the screen, with the group box and list sized
    ''' to fit. Six equal buttons line up below the list: a list 780 wide gives buttons 130 wide
    ''' through integer division.
    ''' </summary>
    Private Sub FormMode(ByVal xMode As Short)
        Dim i As Short
        Dim f As System.Windows.Forms.GroupBox
        If xMode = 1 Or xMode = 3 Then
            'Before connect
            frmConnected.Visible = False

            Me.Width = 433
            Me.Height = 189
            frmConnect.Visible = True
            CenterToScreen()
            Me.Refresh()

        Else
            'Connected
            frmConnect.Visible = False

            Me.Width = MinI(ScreenWidth() - 40, 800)
            Me.Height = 290
            CenterToScreen()

            f = frmConnected
            f.Top = frmConnect.Top
            f.Width = Me.ClientRectangle.Width - 12
            f.Height = Me.ClientRectangle.Height - 12

            lvDevices.Width = f.Width - 12
            lvDevices.Height = f.Height - 58

            cmdAction(1).Left = lvDevices.Left
            cmdAction(1).Top = f.Height - 40
            cmdAction(1).Width = (lvDevices.Width \ 6)
            For i = 2 To 6
                cmdAction(i).Left = cmdAction(i - 1).Left + cmdAction(i - 1).Width
                cmdAction(i).Top = cmdAction(i - 1).Top
                cmdAction(i).Width = cmdAction(i - 1).Width
            Next

            ' Buttons 1 and 2 need full access rights, and button 3 needs any level above 1;
            ' buttons 4–6 stay enabled.
            cmdAction(1).Enabled = (ZUGRIFFSRECHT(ZGR_PROGDEV) = ACCESS_ALL) 'Smartcard programmieren
            cmdAction(2).Enabled = (ZUGRIFFSRECHT(ZGR_EVENTDEV) = ACCESS_ALL) 'Bdg-Medium/ dom-Etuis
            cmdAction(3).Enabled = (ZUGRIFFSRECHT(ZGR_GERAETE) > 1) 'in Betrieb nehmen

            f.Visible = True
            f = Nothing
            Me.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Clicks are refused while the cursor is busy. Button 6 closes without needing a selection;
    ''' the others need at least one selected device. Button 3 asks for confirmation first, and
    ''' buttons 4 and 5 pass their index straight to OnlineMode, which maps them to Q and R.
    ''' </summary>
    Private Sub cmdAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAction.Click
        Dim index As Short = cmdAction.GetIndex(sender)

        If MousePointer <> 0 Then BeepZ() : Exit Sub

        If index = 6 Then
            StartUnloadTimer()
        ElseIf lvDevices.SelectCount = 0 Then
            MsgBox1(LG(893), MsgBoxStyle.Information, "") 'selekt Devices
        ElseIf index = 1 Then 'Programmieren
            ProgMode(1)
        ElseIf index = 2 Then 'defekte Etui / Datentraeger / Smartcard
            ProgMode(2)
        ElseIf index = 3 Then 'in Betrieb nehmen
            'Richtigkeit pruefen
            If MsgBox1(using1S(LG(265), lvDevices.SelectedItemsString(3, ",")), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                OnlineMode(3)
            End If
        Else
            OnlineMode(index)
        End If

    End Sub

    ''' <summary>
    ''' Raises the global and local cancel flags, and sets the modem flag only if it is not already
    ''' set.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        'Applikation und DomCom instruieren Abbruch zu vollziehen

        DC_CancelRequest = True
        CancelRequest = True
        MousePointer = 11 'vbHourglass

        If Not dalvobex.Cancel_Request Then
            'prevent double Sending of ESC
            dalvobex.Cancel_Request = True 'Hilfsvariable der Modem DLL. Sendet ESC Zeichen
        End If
    End Sub

    ''' <summary>
    ''' Opens help only for F1 pressed without Shift, Ctrl or Alt.
    ''' </summary>
    Private Sub modemconnectF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F1 Then
            els5F.ShowHelpContextID(HelpContextID)
        End If
    End Sub

    ''' <summary>
    ''' modemconnectF_active makes the connect run once per form instance; Disposed clears it. The
    ''' order matters: connect, switch the layout, fill the list, then mark modem programming as
    ''' active.
    ''' </summary>
    Private Sub modemconnectF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SetForegroundWindow(Me.Handle.ToInt32)
        'set protection against sending answers/data to USB/COM-port
        If modemconnectF_active Then Exit Sub
        modemconnectF_active = True
        lblConnectInfo.Text = vbNewLine & ".........."
        lblConnectInfo.Refresh()
        Me.Refresh()

        ' Changes only a cursor that is already busy; at first show the value is 0, so nothing
        ' changes.
        If MousePointer <> 0 Then MousePointer = 13
        ModemNr = valI(CStr(Me.Tag), False)
        connected = ConnectModem()
        ' In dummy mode the form continues as connected even though ConnectModem returned False.
        If DummyConnect Then connected = True
        If connected Then
            MousePointer = 11 'vbHourglass

            'Form in Connected Modus setzen
            Me.Text = LG(1072) & ": " & els5F.lblTitle.Text
            FormMode(2)
            Get_ModemDevices_lvX(ModemNr, lvDevices)
            ModemProgIsActive = True
            MousePointer = 0 'vbDefault
        Else
            ' Closes through the timer, so Shown returns before the form goes away.
            StartUnloadTimer()
        End If
    End Sub

    ''' <summary>
    ''' The column order matters to OnlineMode: c-setup, door status and in/out must stay the last
    ''' three columns, because their positions are computed from the column count.
    ''' </summary>
    Private Sub modemconnectF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Short

        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        '## Getting the captions from the resource file ##

        frmConnect.Text = ""
        frmConnect.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        frmConnected.Text = ""
        frmConnected.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lblConnectInfo.Text = ""
        cmdEsc.Text = LG(10)
        lvDevices.SmallIcons = els5F.imgSmallIcons
        '## Übersetzungen ##
        With lvDevices.ColumnHeaders
            .Add(LG(255), 140) 'leser / reader name
            .Add(LG(256), 120) 'optional
            .Add(LG(169), 50, HorizontalAlignment.Center)  'Cylinder
            ' The status column is added only for DBA users; the aLen arithmetic absorbs it.
            If UserIsDBA Then .Add(LG(290), 81) 'Status
            .Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center) 'programming station
            .Add(LG(207), 86, HorizontalAlignment.Center) 'c-setup
            .Add(LG(293), 73, HorizontalAlignment.Center) 'doorstatus
            .Add(LG(294), 73, HorizontalAlignment.Center) 'in/out
        End With

        ' Creates control-array entries 1–6; FormClosed unloads them in reverse.
        For i = 1 To 6
            cmdAction.Load(i)
            cmdAction(i).Visible = True
        Next

        cmdAction(1).Text = RemoveShortCut(LG(44)) 'progr cylinder
        cmdAction(2).Text = LG(309) 'etui
        cmdAction(3).Text = RemoveShortCut(LG(238)) 'in Betrieb nehmen
        cmdAction(4).Text = RemoveShortCut(LG(239))
        cmdAction(5).Text = LG(293) & " / " & LG(294)
        cmdAction(6).Text = LG(1147) 'disconnect
        Me.Text = ELS5_INFO & LG(1146) 'connect

        DummyConnect = DO_DUMMYCONNECT
        HelpContextID = 4241
        xModem = New ModemType
        xModem.Initialize()
        ' From here on, any close not routed through Unload or UnloadTimer counts as a user close.
        UnloadMode = UnloadModeEnum.ulUser
        FormMode(1)

    End Sub

    ''' <summary>
    ''' When connected, the close always goes ahead after disconnecting and restoring the comm
    ''' settings. When not connected, a close whose UnloadMode equals 0 is cancelled, so the form
    ''' stays open.
    ''' </summary>
    Private Sub modemconnectF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If connected Then
            connected = False
            If MousePointer <> 0 Then MousePointer = 13
            Me.Text = ELS5_INFO & LG(1147)

            FormMode(3)
            DisconnectModem()
            RedoCommSettings()
        Else
            If UnloadMode = 0 Then
                'The unload was user-initiated via the Close button, close
                'menu, or Alt+F4. Cancel the unload.
                e.Cancel = True
                Exit Sub
            End If
        End If
        MousePointer = 0 'vbDefault
    End Sub

    ''' <summary>
    ''' Errors are ignored unless debug mode is on. Releases the buttons, the list and the find
    ''' form, clears the state, and shows the main form again.
    ''' </summary>
    Private Sub modemconnectF_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Not DO_DEBUGMODE Then On Error Resume Next

        Dim i As Short
        For i = 6 To 1 Step -1
            cmdAction.Unload(i)
        Next

        lvDevices.Clear(True)
        UnloadNewFindLvF(f)
        xModem = Nothing
        ModemNr = 0
        CancelRequest = False
        connected = False
        ModemProgIsActive = False
        els5F.Visible = True
    End Sub


    ''' <summary>
    ''' Clears both guards, so a new instance can load and connect again.
    ''' </summary>
    Private Sub modemconnectF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        modemconnectF_active = False
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' f is handed to Find_lv here and released in FormClosed through UnloadNewFindLvF.
    ''' </summary>
    Private Sub lvDevices_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
        Find_lv(Me, f, lvDevices, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' Advances the bar one step per tick and switches itself off once it reaches the maximum;
    ''' connect and disconnect also stop it themselves.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Timer1.Enabled Then
            If pbConnect.Value < pbConnect.Maximum Then pbConnect.Value = pbConnect.Value + 1 Else Timer1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Disabling the timer first makes it fire only once per start.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        'close after errors
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
