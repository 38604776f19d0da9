' Drives a dialog for talking to one device directly, the device being chosen by the form's Tag,
' either over a serial COM port with an optional IR dongle or over the device's IP address. Load
' fills the static captions, the 16 COM entries, the IR choices and a 2x2 grid of action buttons.
' Shown then reads the device, sorts its type code into the Is... family flags, chooses between IP
' and serial, and fills the device labels. The action buttons run ProgMode, which opens the
' settings dialog, programs the device, reads events or starts card reading. The global DOMCOM1
' COM and dongle values are saved in Shown, changed by the two combo handlers and put back in
' Unload, and a close from outside is routed through UnloadTimer so that Unload's cleanup runs
' first.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class directconnectF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires 40 ms after StartUnloadTimer, so Unload runs from the message loop after the handler
    ''' that asked for closing has returned.
    ''' </summary>
    Private WithEvents UnloadTimer As New Timer

    ''' <summary>
    ''' Record of the device being worked on; Get_XDevData fills it, and Load and Unload replace it
    ''' with a freshly initialized record.
    ''' </summary>
    Dim xdev As DeviceType = Nothing
    ''' <summary>
    ''' FormClosing intercepts a close only while the numeric value of this mode is 0; Load, Shown,
    ''' the cancel paths and Unload each set a mode before the form closes.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Copies of DOMCOM1.IRDongle2 and DOMCOM1.xxCOM(2), taken in Shown before the combos can
    ''' change them and written back by Unload.
    ''' </summary>
    Dim IRDongle2X As Integer
    Dim xxCOM2X As Integer

    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Device-family flags set from the type code in Shown; they pick the IR dongle choice, whether
    ''' the dongle setting is saved, and whether the card button is shown.
    ''' </summary>
    Private IsOemDevice As Boolean
    Private IsButDevice As Boolean
    Private IsPtgDevice As Boolean
    Private IsAcmDevice As Boolean
    Private IsProDevice As Boolean
    ''' <summary>
    ''' Keeps Load from running twice; Disposed clears it, and Unload does nothing while it is
    ''' False.
    ''' </summary>
    Private FormLoaded As Boolean
    Private IsPro47Device As Boolean
    Private IsProMFDevice As Boolean
    Private IsELS_TWDevice As Boolean
    ''' <summary>
    ''' Set when Shown unloaded the UDP listener form to free the device's port; Disposed reopens
    ''' the listener and clears the flag.
    ''' </summary>
    Private RestartUDPListener As Boolean

    ''' <summary>
    ''' Lets a non-modal form close itself later: the mode becomes ulUnload now, and Unload itself
    ''' runs on the timer tick.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Tears the form down: stores the connection choice in the settings store, releases the IP
    ''' socket, removes the runtime buttons, restores the DOMCOM1 values saved in Shown and closes
    ''' the form. It does nothing if Load has not run.
    ''' </summary>
    Public Sub Unload()
        Dim xxdev As DeviceType = Nothing
        xxdev.Initialize()

        ' Outside debug mode a failing step is skipped, so the cleanup still reaches the Close
        ' call.
        If DO_DEBUGMODE = False Then
            On Error Resume Next
        End If

        'UPGRADE_NOTE: Objekt xxdev wird möglicherweise von der Garbage Collection erfasst, bevor die Finalize-Methode ausgeführt wird. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        If FormLoaded = False Then Exit Sub

        ' lblIP(0) is disabled only when Shown chose the serial path, so this branch covers serial
        ' use. The COM index is stored 1-based: index 2 saves port 3.
        If xdev.IP_Adresse = "" OrElse Not lblIP(0).Enabled Then
            If cbCOM.SelectedIndex >= 0 Then SaveSetting(AppTitle, "Settings", "directconnectF_ComPort", cbCOM.SelectedIndex + 1)
            ' Only the families whose dongle choice Shown leaves editable have it remembered.
            If IsOemDevice Or IsButDevice Or IsAcmDevice Then SaveSetting(AppTitle, "Settings", "directconnectF_IRDongle", cbIR.SelectedIndex)
        ElseIf DEVICE1.IsRS232IPConfig Then
            ' With no selection (index -1) this saves 0, which Shown's 1 to 16 range ignores when
            ' reading it back.
            SaveSetting(AppTitle, "Settings", "directconnectF_ComPort", cbCOM.SelectedIndex + 1)
        Else
            ' On the IP path Shown bound socket 5 to the device port for MF devices; closing it
            ' and zeroing the port undoes that, and a zero port means nothing was bound.
            If DOMCOM1.xsock5.LocalBindPort <> 0 Then
                DOMCOM1.CloseSock5(DOMCOM1.xsock5, True)
                DOMCOM1.xsock5.LocalBindPort = 0
            End If
        End If

        pic(1).Image = Nothing
        pic(0).Image = Nothing

        cbFtagKalender.Items.Clear()
        ' Load created buttons 1 to 4 at run time; they are removed highest first, leaving the
        ' design-time button 0.
        For i As Short = 4 To 1 Step -1
            cmdAction.Unload(i)
        Next
        ' xdev gets an empty initialized record, so no device data is left behind after the form
        ' closes.
        xdev = xxdev
        xxdev = Nothing
        ' Puts back the COM and dongle values that the combo handlers may have changed.
        DOMCOM1.xxCOM(2) = xxCOM2X
        DOMCOM1.IRDongle2 = IRDongle2X
        ' Clearing the flag lets the next Shown run its setup again.
        directconnectF_active = False
        ' Only in the normal configuration are the other forms unloaded and the main window shown
        ' again, unless ELS_NoVisible keeps it hidden.
        If Not DEVICE1.IsRS232IPConfig Then
            If stammF_loaded Then stammF.Unload()
            If deviceF_loaded Then deviceF.Unload()
            els5F.Visible = Not ELS_NoVisible
        End If
        ' Set before Close so FormClosing can tell this close apart from one started by the user.
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also serves as the busy flag: 0 means idle, and 11 is set while an action or Shown runs. Any
    ''' value other than 0, 11 or 13 raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal NewPtr As Integer)
            FormMousePtr = NewPtr
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property


    ''' <summary>
    ''' Finds the combo entry whose item data equals the device's holiday calendar number and shows
    ''' its text. With no match, or an empty list, the dotted placeholder is shown instead. The
    ''' combo serves only as the lookup table filled in Load.
    ''' </summary>
    Private Sub SelectFTagKalender()
        Dim x As Integer
        For x = 0 To cbFtagKalender.Items.Count - 1
            If VB6.GetItemData(cbFtagKalender, x) = xdev.FTagKalenderNr Then
                lblFTagKalender(1).Text = Trim(VB6.GetItemString(cbFtagKalender, x))
                Exit Sub
            End If
        Next x
        lblFTagKalender(1).Text = ".........."
    End Sub

    ''' <summary>
    ''' Loads the device selected by the form's Tag, as the first tagged device, into xdev. Returns
    ''' True only when no error was reported; otherwise it returns False and leaves xdev as it was.
    ''' </summary>
    Private Function Get_XDevData() As Boolean
        Dim xErr As Boolean
        Call DEVICE1.Get_TaggedDevices(Me.Tag, 1, False, False, xErr, False)
        If xErr = False Then
            xdev = DEVICE1.xdevice(1)
            Get_XDevData = True
        End If
    End Function

    ''' <summary>
    ''' Runs the action of button xMode: 1 opens the settings dialog, 2 programs, 3 reads events and
    ''' 4 reads cards. Any other index, including the template button 0, only beeps.
    ''' </summary>
    Private Sub ProgMode(ByVal xMode As Short)
        Dim a As Integer
        Dim x As Integer
        Dim b As Integer
        Dim updown As Integer
        Dim w As Integer
        Dim y As Integer

        If xMode = 1 Then
            ' The settings dialog is shown modally with the line taken offline; the device fields
            ' it needs are first copied into the global device record.
            If stammF_loaded Then stammF.Unload()
            If deviceF_loaded Then deviceF.Unload()
            ELSLINE_ONLINE2 = False
            deviceF.Tag = "update"
            device.DeviceNr = xdev.DeviceNr
            device.DeviceTyp.Value = xdev.DeviceTyp.Value
            device.DeviceTyp2.Value = xdev.DeviceTyp2.Value
            device.LineNr = xdev.LineNr
            device.BuzzerOn = xdev.BuzzerOn
            deviceF.ShowDialog()
            DoEvents(False)
            ELSLINE_ONLINE2 = True
            ' The device is read again afterwards because the dialog may have changed its
            ' description, reader or calendar.
            If Get_XDevData() Then
                lblDesc(1).Text = xdev.DeviceDesc
                lblLeser(1).Text = xdev.LeserNr
                SelectFTagKalender()
            End If
        ElseIf xMode = 2 Then
            'ProgDev Parameters
            With progselF
                .Text = LG(322)
                .frmSelect.Text = LG(325)
                .frmSelect.Text = .frmSelect.Text & " <" & xdev.DeviceDesc & ">"
            End With

            ' The secondary type code picks which program option group is offered. For example,
            ' code "15" sets updown, which is passed together with w in the third argument, so
            ' "15" and "32" offer the same group. Code "12" and unknown codes turn selection mode
            ' off and preselect one option.
            Dim SelectMode As Boolean = True
            Select Case xdev.DeviceTyp2.Value
                Case "12"        'ET-330
                    SelectMode = False
                    x = 1
                Case "15"        'ELS-23,ACT-732IR
                    updown = 1
                Case "16"        'ELS-24,ACT-630IR
                    b = 1
                Case "21", "22" 'ELS-28,ELS-32,ELS-38,ELS-38/A,ELS-38/W,ELS-28/1,ELS-30/1,ELS-ALL/1
                    y = 1
                Case "32", "34", "36", "3C", "3E", "3F" 'Lon16V2,Lon32V2
                    w = 1
                Case "40", "41", "47", "49", "4B", "4D", "4F"
                    y = 1
                Case "26", "2D", "2E", "2F", "48", "28", "29" 'ET-3000,ET-3000/1,ET-4000,ET-NT,ET-TW(14),ET-TW(27),ET-GS
                    y = 1
                Case Else
                    SelectMode = False
                    a = 1
            End Select
            progselF.SelectProgOptions(a, x, updown + w, b, y, SelectMode)
            Call DEVICE1.Execute_ProgdevX(xdev.DeviceNr)
        ElseIf xMode = 3 Then
            ' LoopActive is True only while the event read runs.
            LoopActive = True
            Call DEVICE1.Read_Events(xdev.DeviceNr)
            LoopActive = False
        ElseIf xMode = 4 Then
            LoopActive = True
            Call DEVICE1.Execute_CarddevX(xdev.DeviceNr)
            LoopActive = False
            ' After a short pause the card reader window is shown, but only if it is loaded and
            ' its Tag is "ok".
            pause(100)
            If cardreadF_loaded Then
                If CStr(cardreadF.Tag) = "ok" Then cardreadF.Show()
            End If
        Else
            BeepZ()
        End If
    End Sub

    ''' <summary>
    ''' Applies the choice at once as a 1-based port, so index 0 gives COM 1; clearing the selection
    ''' (-1) writes 0.
    ''' </summary>
    Private Sub cbCOM_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cbCOM.SelectedIndexChanged
        DOMCOM1.xxCOM(2) = cbCOM.SelectedIndex + 1
    End Sub

    ''' <summary>
    ''' Index 1 is the ACT-IR 220L+ entry added in Load. Every other index sets the dongle to 0,
    ''' including -1 and the third entry added for some types.
    ''' </summary>
    Private Sub cbIR_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cbIR.SelectedIndexChanged
        Dim tmpInt As Integer = cbIR.SelectedIndex
        Select Case tmpInt
            Case 1
                DOMCOM1.IRDongle2 = 1
            Case Else
                DOMCOM1.IRDongle2 = 0
        End Select
    End Sub

    ''' <summary>
    ''' While the form is busy a second click only beeps; otherwise the wait cursor marks it busy
    ''' for the whole action.
    ''' </summary>
    Private Sub cmdAction_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdAction.Click
        Dim Index As Short = cmdAction.GetIndex(eventSender)
        If MousePointer <> 0 Then
            BeepZ()
        Else
            MousePointer = 11
            ProgMode(Index)
            MousePointer = 0
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdEsc.Click
        ' While the form is busy the result is reset so the form stays open.
        If MousePointer <> 0 Then
            'UPGRADE_ISSUE: Konstante vbRetry konnte nicht aktualisiert werden. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="55B59875-9163-4ABB-A0B4-0005218F1D38"'
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        Else
            ' A non-modal form unloads through the timer; a modal one returns Cancel to its
            ' caller.
            If Me.Modal = False Then
                'UPGRADE_ISSUE: Konstante vbRetry konnte nicht aktualisiert werden. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="55B59875-9163-4ABB-A0B4-0005218F1D38"'
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                StartUnloadTimer()
            Else
                UnloadMode = UnloadModeEnum.ulCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        On Error GoTo ErrHandler
        ' Used only in the serial-to-IP configuration, where Load makes OK visible. It hides this
        ' form, opens the IP configuration dialog next to deviceF and then unloads that dialog;
        ' errors are reported and the handler exits.
        conf_ipF.Tag = ""
        conf_ipF.Left = deviceF.Left + 20
        conf_ipF.Top = deviceF.Top + 36
        conf_ipF.Height = 385
        Me.Hide()
        conf_ipF.ShowDialog()
        DoEvents(False)
        conf_ipF.Unload()
ExitSub:
        Exit Sub

ErrHandler:
        Call Display_ErrMsg(Err, Me.Name, "cmdOk_Click", "", False)
        Resume ExitSub
    End Sub

    ''' <summary>
    ''' F1 with no modifier key opens help for this form's context id, which Load sets to 10016.
    ''' </summary>
    Private Sub directconnectF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles Me.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(HelpContextID)
            End Select
        End If
    End Sub

    Private Sub directconnectF_Shown(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Shown
        Dim PCLine As Boolean
        Dim xErr As Boolean

        SetForegroundWindow(Me.Handle.ToInt32)
        ' While directconnectF_active is set, the setup is not run again, for example when the
        ' form is shown a second time before Unload.
        If directconnectF_active Then Exit Sub
        directconnectF_active = True
        Me.Refresh()

        ' The wait cursor marks the form busy. The current COM and dongle values are saved next so
        ' Unload can restore them.
        MousePointer = 11

        'Save ProgSettingsX
        xxCOM2X = DOMCOM1.xxCOM(2)
        IRDongle2X = DOMCOM1.IRDongle2

        ' Without device data the form closes through ErrExit.
        If Not Get_XDevData() Then GoTo ErrExit

        Dim uMNR As String = ""
        Dim ProMS As Boolean

        ' Type "42" keeps its real type code among the device's other data (field 300). That code,
        ' or else the plain type code, drives the icon and the family flags below, and ProMS later
        ' changes the type caption.
        If xdev.DeviceTyp.Value = "42" Then
            If Not DATABASE.Get_DeviceOtherData(xdev.DeviceNr, 300, "DeviceTyp", uMNR, "") Then GoTo ErrExit
            ProMS = True
        Else
            uMNR = xdev.DeviceTyp.Value
        End If

        Dim uIcon As Integer = IconIdx_Device(uMNR, xdev.DeviceNr)
        pic(1).Image = els5F.imgLargeIcons.Images(uIcon)

        ' Most flags are reset so each Shown sorts the device again. For example, "3C" sets both
        ' the PTG and ACM flags, and "47" and the MF codes add a third IR entry unless the list
        ' already holds three items.
        IsOemDevice = False
        IsButDevice = False
        IsPtgDevice = False
        IsAcmDevice = False
        IsProDevice = False
        IsPro47Device = False
        IsProMFDevice = False
        Dim iPort As Integer
        Dim iStatus As Integer
        Select Case uMNR
            Case "15" 'ELS-23,ACT-732IR
                IsOemDevice = True
            Case "16" 'ELS-24,ACT-630IR
                IsButDevice = True
            Case "18" 'PTG-16,ACT-456/456S
                IsPtgDevice = True
            Case "21", "22" 'ELS-28,ELS-32,ELS-38,ELS-38/A,ELS-38/W,ELS-28/1,ELS-30/1,ELS-ALL/1
                IsProDevice = True
            Case "32", "34", "36", "3E", "3F" 'Lon16V2,Lon32V2
                IsAcmDevice = True
            Case "3C" 'VDS-8V2
                IsPtgDevice = True
                IsAcmDevice = True
            Case "40", "41", "49", "4B", "4D", "4F" 'XBUS
                IsProDevice = True
            Case "47" 'ELS-47
                IsPro47Device = True
                If cbIR.ListCount < 3 Then cbIR.Items.Add(LG(1747))
            Case "26", "2D", "2E", "2F", "48", "28", "29" 'ET-3000,ET-3000/1,ET-4000,ET-NT,ET-TW(27),ET-TW(14),ET-GS
                IsProMFDevice = True
                IsELS_TWDevice = True
                If cbIR.ListCount < 3 Then cbIR.Items.Add(LG(1747))
            Case "50", "53", "58", "5C", "62", "6D", "71" 'ET-GS,ET-Cx,ET-Gx
                IsProMFDevice = True
                If cbIR.ListCount < 3 Then cbIR.Items.Add(LG(1747))
        End Select
        ' Type "2D" cannot use card reading.
        If uMNR = "2D" Then cmdAction(4).Enabled = False

        ' Serial-to-IP configuration: the IR choice is hidden, the IP data is shown and the saved
        ' COM port is restored if it is in 1 to 16. The device labels stay empty because Load hid
        ' their frame.
        If DEVICE1.IsRS232IPConfig Then
            cbIR.Visible = False
            lblIP(1).Text = xdev.IP_Adresse
            lblPort(1).Text = xdev.IP_Port
            iPort = valI(GetSetting(AppTitle, "Settings", "directconnectF_ComPort", DOMCOM1.xxCOM(1)), False)
            Select Case iPort
                Case 1 To 16
                    cbCOM.SelectedIndex = iPort - 1
            End Select
            xSetFocus(Me.cbCOM, False)
        Else
            ' PCLine decides between IP and serial. It starts True and falls back to serial when
            ' DX_C3 is empty or Shift is held. For DX_S0 values 5 and 6 the device must also have
            ' status 0 and no line number; if another device shares its IP address, the iPort
            ' value from that check is used for the status and line lookups instead.
            PCLine = True
            If Not xdev.IP_Adresse = "" Then
                Dim tmpS As String = DEVICE1.Get_DeviceFieldX(xdev.DeviceNr, "DX_C3", xErr)
                If tmpS = "" Then PCLine = False
                If PCLine Then
                    PCLine = Not MIFARE1.ShiftPressed()
                    If PCLine Then
                        Dim tmpS0 As String = DEVICE1.Get_DeviceFieldX(xdev.DeviceNr, "DX_S0", xErr)
                        If tmpS0 = "5" OrElse tmpS0 = "6" Then
                            Dim ErrDevItem As String = ""
                            ' Worked case: a duplicate found with both strings 74 characters long
                            ' requires Get_Device_Status(iPort) = 0 and no line number above 0 for
                            ' iPort, or for this device when iPort has none. A duplicate with
                            ' other lengths leaves PCLine True.
                            If LINE1.CheckForDoubleIPxAddress(valI(tmpS0, False), xdev.IP_Adresse, xdev.IP_Adresse, xdev.DeviceNr, iPort, ErrDevItem, xErr) Then
                                If ErrDevItem.Length = 74 AndAlso tmpS.Length = 74 Then
                                    PCLine = (DEVICE1.Get_Device_Status(iPort, xErr) = 0)
                                    If PCLine Then
                                        iStatus = LINE1.Get_LineNr(iPort, xErr)
                                        If iStatus > 0 Then PCLine = False 'pcline active
                                        If iStatus = 0 Then
                                            If LINE1.Get_LineNr(xdev.DeviceNr, xErr) > 0 Then PCLine = False
                                        End If
                                    End If
                                End If
                            Else
                                PCLine = (DEVICE1.Get_Device_Status(xdev.DeviceNr, xErr) = 0)
                                If PCLine Then
                                    If LINE1.Get_LineNr(xdev.DeviceNr, xErr) > 0 Then PCLine = False 'pcline active
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' An empty IP address always falls through to serial here, whatever PCLine holds. When
            ' the selection changes, setting -1 below makes the combo handlers write 0 for COM and
            ' dongle.
            If Not xdev.IP_Adresse = "" And PCLine <> False Then
                cbCOM.SelectedIndex = -1
                cbCOM.Enabled = False

                cbIR.SelectedIndex = -1
                cbIR.Enabled = False

                lblIP(1).Text = xdev.IP_Adresse
                lblPort(1).Text = xdev.IP_Port

                ' For MF devices socket 5 is closed and rebound to the device's port, which Unload
                ' later releases. A running UDP listener form is unloaded first and flagged so
                ' Disposed restarts it.
                If IsProMFDevice Then
                    If udpListenerF_loaded Then
                        udpListenerF.Unload()
                        RestartUDPListener = True
                    End If
                    DOMCOM1.CloseSock5(DOMCOM1.xsock5, True)
                    DOMCOM1.xsock5.LocalBindPort = valI(xdev.IP_Port, False)
                End If
            Else
                ' Serial path: the saved COM port (1 to 16) is restored and the IR choice is set
                ' by family. Pro uses index 1, ELS-47 and MF use the third entry with COM
                ' disabled, and other fixed families use index 0.
                iPort = valI(GetSetting(AppTitle, "Settings", "directconnectF_ComPort", DOMCOM1.xxCOM(1)), False)
                Select Case iPort
                    Case 1 To 16
                        cbCOM.SelectedIndex = iPort - 1
                End Select
                ' Only these families may choose the dongle, which is restored from the saved
                ' index 0 or 1.
                If IsOemDevice Or IsButDevice Or IsAcmDevice Then
                    iPort = valI(GetSetting(AppTitle, "Settings", "directconnectF_IRDongle", 0), False)
                    Select Case iPort
                        Case 0 To 1
                            cbIR.SelectedIndex = iPort
                    End Select
                ElseIf IsProDevice Then
                    cbIR.SelectedIndex = 1
                    cbIR.Enabled = False
                ElseIf IsPro47Device Then
                    cbIR.SelectedIndex = 2
                    cbCOM.SelectedIndex = -1
                    cbCOM.Enabled = False
                    cbIR.Enabled = False
                ElseIf IsProMFDevice Then
                    cbIR.SelectedIndex = 2
                    cbCOM.SelectedIndex = -1
                    cbCOM.Enabled = False
                    cbIR.Enabled = False
                Else
                    cbIR.SelectedIndex = 0
                    cbIR.Enabled = False
                End If
                ' The disabled IP labels are what Unload checks to know the serial path was taken.
                Dim ix As Short
                For ix = 0 To 1
                    lblIP(ix).Enabled = False
                    lblPort(ix).Enabled = False
                Next
            End If

            lblDesc(1).Text = xdev.DeviceDesc
            'ProMS
            If ProMS Then
                lblTyp(1).Text = Format2(DEVICE1.Get_DeviceTypDesc(xdev.DeviceTyp.Value, xErr), uMNR)
            Else
                lblTyp(1).Text = DEVICE1.Get_DeviceTypDesc(xdev.DeviceTyp.Value, xErr)
            End If
            ' A failed type lookup closes the form through ErrExit.
            If xErr Then GoTo ErrExit
            lblLeser(1).Text = xdev.LeserNr
            SelectFTagKalender()
            ' PTG devices get no card reading button.
            cmdAction(4).Visible = Not IsPtgDevice
        End If
        ' Setup is done: the cursor is idle and the mode is user, so a user close is now handled
        ' by FormClosing.
        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulUser
        Exit Sub

' On failure a modal form returns Abort, and a non-modal one unloads through the timer.
ErrExit:
        If Me.Modal Then
            UnloadMode = UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Else
            StartUnloadTimer()
        End If
    End Sub

    ''' <summary>
    ''' Builds the static parts once: the captions, 16 COM entries whose item data is the port
    ''' number 1 to 16, two IR entries, and four action buttons cloned from button 0.
    ''' </summary>
    Private Sub directconnectF_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load

        If FormLoaded Then Exit Sub
        FormLoaded = True

        Dim XPos As Integer
        Dim YPos As Integer
        Dim wx As Short

        UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToScreen()
        xdev = Nothing
        xdev.Initialize()

        ' The bitmap is disposed only after IconOfBitmap has made the icon from it.
        Dim UserIcon As Bitmap = els5F.imgSmallIcons.Images(ICON_LINE)
        Me.Icon = IconOfBitmap(UserIcon)
        UserIcon.Dispose()

        Me.Text = ELS5_INFO & LG(1281)
        Me.HelpContextID = 10016

        pic(0).Image = els5F.imgLargeIcons.Images(33)
        frmSettings.Text = LG(681)
        'UPGRADE_WARNING: Color-Eigenschaft wurde aktualisiert. "directconnectF.frmSettings.System.Drawing.Color" wird möglicherweise bei Überladungsmethoden eine andere ByVal- oder ByRef-Ausprägung erfordern: "Function FromOle(oleValue As Integer) As System.Drawing.Color". Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="310D005A-1F40-44C4-9D50-E20903D1B336"'
        frmSettings.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)


        For wx = 0 To 15
            cbCOM.Items.Add(LG(1121) & wx + 1)
            'UPGRADE_ISSUE: Methode Control.SetItemData wurde nicht aktualisiert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="CAE3D5D5-DF4B-4B16-9755-B3B90B6CBCEB"'
            VB6.SetItemData(cbCOM, wx, wx + 1)
        Next wx
        cbIR.Items.Add(LG(1178))
        cbIR.Items.Add("ACT-IR 220L+")

        lblIP(0).Text = LG(209) & " :"
        lblIP(1).Text = ".........."
        lblPort(0).Text = LG(210) & " :"
        lblPort(1).Text = ".........."

        frmXDev.Text = LG(720)
        'UPGRADE_WARNING: Color-Eigenschaft wurde aktualisiert. "directconnectF.frmXDev.System.Drawing.Color" wird möglicherweise bei Überladungsmethoden eine andere ByVal- oder ByRef-Ausprägung erfordern: "Function FromOle(oleValue As Integer) As System.Drawing.Color". Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="310D005A-1F40-44C4-9D50-E20903D1B336"'
        frmXDev.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)


        lblDesc(0).Text = LG(120) & " :"
        lblDesc(1).Text = ""

        lblTyp(0).Text = LG(256) & " :"
        lblTyp(1).Text = ""

        lblLeser(0).Text = Format2(leser, LG(226)) & " :"
        lblLeser(1).Text = ""

        lblFTagKalender(0).Text = LG(1190) & " :"
        lblFTagKalender(1).Text = ""
        FEIERTAG1.Get_FTagKalender_cb(cbFtagKalender)

        frmAction.Text = LG(325)
        'UPGRADE_WARNING: Color-Eigenschaft wurde aktualisiert. "directconnectF.frmAction.System.Drawing.Color" wird möglicherweise bei Überladungsmethoden eine andere ByVal- oder ByRef-Ausprägung erfordern: "Function FromOle(oleValue As Integer) As System.Drawing.Color". Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="310D005A-1F40-44C4-9D50-E20903D1B336"'
        frmAction.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)


        ' XPos carries the row's Top and YPos the column's Left. Starting one row above button 0,
        ' odd buttons begin a new row and even ones sit to the right with an 8 pixel gap: buttons
        ' 1 and 2 share button 0's Top, and 3 and 4 sit 24 lower.
        XPos = cmdAction(0).Top - 24
        YPos = cmdAction(0).Left

        For wx = 1 To 4 ' MAX_ACTION
            cmdAction.Load(wx)
            If wx Mod 2 = 1 Then
                XPos = XPos + 24
                YPos = cmdAction(0).Left
            Else
                YPos = cmdAction(0).Left + cmdAction(0).Width + 8
            End If
            cmdAction(wx).Top = XPos
            cmdAction(wx).Left = YPos
            cmdAction(wx).Visible = True
        Next wx
        cmdAction(1).Text = LG(416)
        cmdAction(2).Text = RemoveShortCut(LG(44))
        cmdAction(3).Text = LG(309)
        cmdAction(4).Text = RemoveShortCut(LG(1169))
        ' Programming, event reading and card reading each need full access to their own right.
        cmdAction(2).Enabled = USER1.ZUGRIFFSRECHT(ZGR_PROGDEV) = ACCESS_ALL
        cmdAction(3).Enabled = USER1.ZUGRIFFSRECHT(ZGR_EVENTDEV) = ACCESS_ALL
        cmdAction(4).Enabled = USER1.ZUGRIFFSRECHT(ZGR_CARDDEV) = ACCESS_ALL

        cmdEsc.Text = RemoveShortCut(LG(6))

        ' Serial-to-IP configuration: both lower frames are hidden, the form shrinks and Esc moves
        ' up by their combined height plus 7, and OK takes Esc's row to open the IP dialog.
        If DEVICE1.IsRS232IPConfig Then
            frmXDev.Visible = False
            frmAction.Visible = False
            Me.Height = Me.Height - (frmXDev.Height + frmAction.Height + 7)
            cmdEsc.Top = cmdEsc.Top - (frmXDev.Height + frmAction.Height + 7)
            cmdOK.Text = LG(9)
            cmdOK.Top = cmdEsc.Top
            cmdOK.Visible = True
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            CenterToScreen()
            'UPGRADE_WARNING: Method directconnectF.Move kann ein Größenänderungsereignis auslösen. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        Else
            cmdOK.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' A close while the numeric mode is 0 is cancelled when the form is busy. For a non-modal form
    ''' it is instead turned into a timer unload so Unload's cleanup runs; a modal form closes
    ''' directly.
    ''' </summary>
    Private Sub directconnectF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = 0 Then
            If Not MousePointer = 0 Then
                eventArgs.Cancel = True
            ElseIf Not Me.Modal Then
                StartUnloadTimer()
                eventArgs.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restarts the UDP listener stopped in Shown and clears FormLoaded so a new Load runs its
    ''' setup.
    ''' </summary>
    Private Sub directconnectF_Disposed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Disposed
        If RestartUDPListener Then
            RestartUDPListener = False
            udpListenerF.Show()
        End If
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' The timer is disabled first so Unload runs once for each StartUnloadTimer.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub

End Class
