' Part of a device form: it fills the list of RF online cards from the device's stored
' configuration, turns a battery status string into a coloured bar and a text, and handles tab,
' context-menu, key and IP/IO configuration events. Closing goes through Unload, either directly
' or by way of the 40 ms UnloadTimer; Unload records the front tab in LastTabIndex and clears the
' shared object references before Close. menuSEL is set by lstDevice_Enter and read by Timer1 and
' the menu items, so the shared cmsZuo menu acts on the device list or the IO configuration. While
' Activating is set, changes do not enable OK, so filling the form is not taken for an edit. For
' long status strings from MF devices, DisplayBatteryStatus hands the parsing to
' GetBatterieMFData.
Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

    Public WithEvents lblGroupID As System.Windows.Forms.Label

    Public WithEvents _TabX_RFNM As System.Windows.Forms.TabPage
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label

    Public WithEvents _TabX_SPS As System.Windows.Forms.TabPage
    Public WithEvents cmdMasterCard As System.Windows.Forms.Button
    ''' <summary>
    ''' One-shot timer that StartUnloadTimer arms and whose Tick handler turns it off and calls
    ''' Unload.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Closes the form a moment later instead of at once, so that the event handler that called
    ''' this can return before the form goes away.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Keeps the front tab for the next showing, then drops the references to IPF, ZuoDev and
    ''' deviceX so that nothing held by this form outlives it.
    ''' </summary>
    Public Sub Unload()
        LastTabIndex = TabX.SelectedIndex
        IPF = Nothing
        ZuoDev = Nothing
        deviceX = Nothing
        Me.Tag = ""

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload    ' Flag: Formular wird entladen
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps VB-style pointer codes onto cursors: 0 is the default, 11 is the wait cursor, 13 is
    ''' AppStarting. Any other code raises run-time error 5. Handlers in this form treat a value
    ''' other than 0 as busy and refuse input.
    ''' </summary>
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0 : Cursor = System.Windows.Forms.Cursors.Default
                Case 11 : Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 : Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Only stores the number and gives it back; nothing shown here reads it.
    ''' </summary>
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills cbRFOnlineCards from a configuration string of fixed-length records and selects the
    ''' card whose 1-based number is stored in the DX_S5 column of the device row. An empty DX_S5
    ''' value counts as card 1. If the field or configuration read sets info, or the string is not a
    ''' whole number of records, the list stays empty and visible.
    ''' </summary>
    Private Sub Fill_cbRFOnlineCards()
        Dim cardsstr As String
        Dim Nr As String
        Dim Num As String
        Dim Ku As String
        Dim CardNr As String
        Dim CardNr0 As String
        Dim i As Integer
        Dim dz As Integer
        Dim n As Integer
        Dim IsTW As Boolean
        Dim ccnt As Integer
        Dim s As String
        Dim info As Boolean

        lblRFOnlineCards.Visible = True
        cbRFOnlineCards.Visible = True
        cbRFOnlineCards.Clear()

        ' TW devices keep their cards in VC_C5 with DXI4_IDX-long records, others in VC_C6 with
        ' ZE_B_IDX-long records; the two branches differ only in record length and field
        ' positions.
        IsTW = MIFARE1.IsElsTWDevice(ELS_5.device.DeviceTyp2.Value, True)

        Nr = "DX_S5"
        s = DATABASE.WhereDeviceNr(ELS_5.device.DeviceNr)
        Num = ELS_5.Get_Field("quadalin.Devices", Nr, s, info, False)

        If info Then Exit Sub

        If Num = "" Then
            n = 1
        Else
            n = valI(Num, False)
        End If
        If IsTW Then
            cardsstr = ELS_5.Read_VarConfig("VC_C5", info)  ' Lesen der Online-Karten
            If info Then Exit Sub
            If cardsstr.Length Mod DXI4_IDX <> 0 Then Exit Sub

            ' After the Mod check this equals the full length; the loop steps through the string
            ' one record at a time starting at position 1.
            ccnt = cardsstr.Length \ DXI4_IDX * DXI4_IDX
            dz = 1
            While dz <= ccnt
                'für MH ( 14 -Card-nr)

                Dim cc As String
                cc = Mid(cardsstr, dz, DXI4_IDX)
                Ku = Mid(cc, 1, 2)
                CardNr = Mid(cc, 3, 8)
                CardNr0 = Mid(cc, FTKL_IDX, 9)
                i = i + 1
                ' A record has a two-character prefix Ku followed by a card number, and a second
                ' card field; when the second field is all zeros the entry shows Ku.CardNr
                ' instead, for example "[03] " followed by Ku, a dot and the number.
                If CardNr0 <> StringS("0", 9) Then
                    cbRFOnlineCards.AddItem("[" & str0(i, 2) & "] " & CardNr0, -1)
                Else
                    cbRFOnlineCards.AddItem("[" & str0(i, 2) & "] " & Ku & "." & CardNr, -1)
                End If

                ' i counts entries from 1 while ListIndex is 0-based, so a stored value n of 3
                ' selects the third entry, index 2. If n is larger than the number of records, the
                ' loop selects nothing.
                If i = n Then
                    cbRFOnlineCards.ListIndex = i - 1
                End If
                dz = dz + DXI4_IDX
            End While
            ' Keeps the index that was first selected in Tag, next to whatever the user chooses
            ' later.
            cbRFOnlineCards.Tag = cbRFOnlineCards.ListIndex

        Else
            cardsstr = ELS_5.Read_VarConfig("VC_C6", info)  ' Lesen der Online-Karten
            If info Then Exit Sub
            If cardsstr.Length Mod ZE_B_IDX <> 0 Then Exit Sub

            ccnt = cardsstr.Length \ ZE_B_IDX * ZE_B_IDX
            dz = 1
            While dz <= ccnt
                'für MH ( 14 -Card-nr)

                Dim cc As String
                cc = Mid(cardsstr, dz, ZE_B_IDX)
                Ku = Mid(cc, 1, 2)
                CardNr = Mid(cc, 3, 14)
                CardNr0 = Mid(cc, DXI1_IDX)
                i = i + 1
                If CardNr0 <> StringS("0", 14) Then
                    cbRFOnlineCards.AddItem("[" & str0(i, 2) & "] " & CardNr0, -1)
                Else
                    cbRFOnlineCards.AddItem("[" & str0(i, 2) & "] " & Ku & "." & CardNr, -1)
                End If

                If i = n Then
                    cbRFOnlineCards.ListIndex = i - 1
                End If
                dz = dz + ZE_B_IDX
            End While
            cbRFOnlineCards.Tag = cbRFOnlineCards.ListIndex
        End If
    End Sub

    ''' <summary>
    ''' Parses a 40-character hex battery record from an MF device. A 42-character string carries
    ''' one more byte, which is read as WS and cut off first. For any other length, WarnLevel and
    ''' Prozent keep the caller's values. All other fields go only into a debug message.
    ''' </summary>
    Private Sub GetBatterieMFData(ByVal retinfo As String, ByRef WarnLevel As Integer, ByRef Prozent As Integer)
        Dim WS As Integer
        WS = -1
        If retinfo.Length = 42 Then
            WS = valHexStrI(Mid(retinfo, 41, 2))
            retinfo = Mid(retinfo, 1, 40)
        End If

        Dim szLenv10 As Integer
        szLenv10 = 40

        If retinfo.Length = szLenv10 Then
            WarnLevel = valHexStrI(Mid(retinfo, 1, 2))
            Prozent = valHexStrI(Mid(retinfo, 3, 2))
            Dim ULRecMstr As Double
            ' Raw byte times 4 times 0.004 gives volts, for example 0xC8 = 200 gives 3.2.
            ULRecMstr = valHexStrI(Mid(retinfo, 5, 2)) * 4 * 0.004      '20.03.2020
            Dim Temp As Integer
            Temp = valHexStrI(Mid(retinfo, 7, 2))
            Dim TempMstr As Integer
            TempMstr = valHexStrI(Mid(retinfo, 9, 2))
            Dim ULTempMstr As Double
            ULTempMstr = valHexStrI(Mid(retinfo, FTKL_IDX, 2)) * 4 * 0.004     '20.03.2020

            ' The master temperature is a signed byte; 0xF6 = 246 becomes -10 °C.
            If TempMstr > 127 Then
                TempMstr = TempMstr - 256
            End If

            Dim s As String
            Dim CDt As String
            Dim CCyc As Integer
            Dim CEn As Integer
            Dim MCyc As Integer
            s = ""
            s = s & "WS=" & WarnLevel & " | " & "Cap.=" & Prozent & "%" & " | " & "UL=" & ULRecMstr & " | "
            s = s & "G=" & Temp & " | " & "T=" & TempMstr & "°C" & " | " & "UL~=" & ULTempMstr & " | "

            ' The charge date is a little-endian 32-bit count of seconds since 1970, converted to
            ' a date string, and only a 16-character part from position 6 is kept.
            CDt = Mid(MIFARE1.Get_DateTimeS_1970(MIFARE1.valH8DLoHi_UInt(Mid(retinfo, DXS1_IDX, 8))), 6, 16)   '21.01.2020
            CCyc = MIFARE1.valH8ILoHi(Mid(retinfo, DXD1_IDX, 8))    '21.01.2020
            CEn = MIFARE1.valH8ILoHi(Mid(retinfo, STAT_IDX, 8))     '21.01.2020
            MCyc = MIFARE1.valH4LoHi(Mid(retinfo, 37, 4))

            s = s & "CDt.=" & CDt & " | " & "CCyc.=" & CCyc & " | " & "CEn.=" & CEn & " | " & "MCyc.=" & MCyc
            If WS >= 0 Then s = s & " | " & "WS(Rd)=" & WS

            ' Nothing outside debug mode uses the values built into s.
            If DO_DEBUGMODE Then MsgBox1(s, vbInformation, "")
        End If
    End Sub

    ''' <summary>
    ''' Shows the battery state as a text in _lblEdit_6 and a bar of "|" characters in _txtEdit_4.
    ''' An empty bStatus makes it fetch the online status of the device and re-encode it as the
    ''' four-hex-digit form used below. The first byte is the warn state (0 to 3 known) and the
    ''' second is the charge in percent.
    ''' </summary>
    Private Sub DisplayBatteryStatus(ByVal bStatus As String)
        Dim bWarnStat As Integer
        Dim bProzent As Integer

        Dim sVal2 As String
        Dim nonMH_MF As Boolean

        '?? in disp_Batterie() 19.09.2010
        _lblEdit_5.Text = LG(1468) & " :"
        _txtEdit_4.Text = "" : _txtEdit_4.ForeColor = SystemColors.WindowText
        _lblEdit_6.Text = ""

        ' Lets the cleared fields show before the possibly slow status query below.
        pause(100)

        Dim resB As Boolean     '22.03.2016

        If bStatus = "" Then
            _lblEdit_5.Visible = True
            _txtEdit_4.Visible = True
            '
            _lblEdit_6.Visible = True
            'OnlineStat:: is Flash=0x8vxx Device is not logged into the system 22.03.2016

            bStatus = Get_OnlineStat(ELS_5.device.DeviceNr, resB)    '22.03.2016

            ' Anything other than exactly four hex digits, for example an error text, is shown as
            ' it is and nothing else is drawn.
            If Len(bStatus) <> 4 OrElse Not IsNumeric("&H" & bStatus) Then
                _txtEdit_4.Text = " " & bStatus     '22.03.2016
                Exit Sub
            End If
            Dim btmp As Integer
            btmp = valHexStrI(Mid(bStatus, 1, 2))
            ' A first byte of 0xFF is shown with the fixed message LG(351) instead of a battery
            ' state.
            If btmp = &HFF Then
                _txtEdit_4.Text = " " & LG(351)    '22.03.2016
                Exit Sub
            End If

            Dim state As Integer
            Dim prozent As Integer
            ' The top two bits of the first byte are the warn state and the low six bits the
            ' charge on a 0 to 63 scale. For 0x5F: state = 0x40 \ 0x40 = 1, charge = 31 * 100 \ 63
            ' = 49.
            state = (btmp And &HC0) \ &H40      '22.03.2016
            prozent = ((btmp And &H3F) * 100) \ &H3F
            bStatus = hex0(state, 2) & hex0(prozent, 2)
        End If

        ' MF status records are at least 40 characters long; a short string from an MF device
        ' takes the plain two-byte path.
        nonMH_MF = IsXxxMFDevice AndAlso bStatus.Length >= 40   '2017-10-21
        If nonMH_MF Then
            GetBatterieMFData(bStatus, bWarnStat, bProzent)
        Else
            bWarnStat = valHexStrI(Mid(bStatus, 1, 2))
            bProzent = valHexStrI(Mid(bStatus, 3, 2))
        End If

        ' 0: Batterie OK
        ' 1: Unterspannung (Batterie schwach)
        ' 2: Batterie mech. und elektr. trennen
        ' 3: Batterie leer
        ' ?4: Batterie voll
        If bWarnStat = 0 Then
            If bProzent > 50 Then       '19.09.2010
                sVal2 = LG(1468) & ": " & LG(9)
            Else
                sVal2 = Format2(LG(1468) & ": ", LG(9))
            End If
        Else
            sVal2 = using1I(LG(1469), bWarnStat)
        End If

        ' A value under 2 would give an empty bar, so the field would show nothing and only the
        ' label text would remain.
        If bProzent < 2 Then bProzent = 2   ' 13.03.2012  sonst kein txxtEdit(4).Text--> Kreis wird nur noch mit lblEdit(6).Text gefüllt

        ' Type 28 devices always show a full bar, whatever was reported.
        If ELS_5.device.DeviceTyp.Value = "28" Then bProzent = 100  '15.09.2011    Dies für DX_C28

        'add feiner Skalierung 14.03.2012
        Select Case bWarnStat
            ' A healthy battery is rounded to four bar steps: above 75 gives 100, above 50 gives
            ' 75, above DXC1_IDX gives 50, the rest DXC1_IDX. Values at or below 50 are drawn in
            ' olive, the rest in green.
            Case 0
                If bProzent > 75 Then       '19.09.2010
                    bProzent = 100
                ElseIf bProzent > 50 Then       '19.09.2010
                    bProzent = 75
                ElseIf bProzent > DXC1_IDX Then       '19.09.2010
                    bProzent = 50
                Else
                    bProzent = DXC1_IDX
                End If
                If bProzent <= 50 Then       '19.09.2010
                    _lblEdit_6.ForeColor = Color.FromArgb(192, 192, 0)
                Else
                    _lblEdit_6.ForeColor = Color.Green
                End If
            Case 1
                bProzent = DXS3_IDX
                _lblEdit_6.ForeColor = Color.DarkRed
            Case 2
                bProzent = MTRA_IDX
                _lblEdit_6.ForeColor = Color.DarkViolet
            Case 3
                bProzent = 5
                _lblEdit_6.ForeColor = Color.Red
            ' An unknown warn state shows "?" with the raw status data in hex, and no bar is drawn
            ' because the check below fails for values of 4 and up.
            Case Else
                sVal2 = using1S(LG(1469), "?")
                sVal2 = sVal2 & vbNewLine & using1S("(Data: 0x#)", bStatus)
                _lblEdit_6.ForeColor = Color.Blue
        End Select

        If bWarnStat < 4 Then
            If _lblEdit_6.ForeColor = Color.Yellow Then _txtEdit_4.ForeColor = SystemColors.WindowText Else _txtEdit_4.ForeColor = _lblEdit_6.ForeColor
            Dim hpic As Integer
            ' The bar is scaled to at most 64 characters; 75 percent gives 75 * 64 \ 100 = 48.
            hpic = bProzent * 64 \ 100      '16.09.2010

            _txtEdit_4.Text = StringS("|", hpic)

        End If
        _lblEdit_6.Height = 64

        _lblEdit_6.Text = sVal2

    End Sub

    ''' <summary>
    ''' Returns True when TabX still holds a page with the name of xTabPage. Looking up a missing
    ''' name makes the On Error handler resume at L0, leaving the default return value False.
    ''' </summary>
    Private Function TabPageExists(ByVal xTabPage As System.Windows.Forms.TabPage) As Boolean

        On Error GoTo L1

        Dim s As String = TabX.TabPages(xTabPage.Name).Text

        Return True

L0:
        Exit Function
L1:
        Resume L0
    End Function

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Turned off first, so Unload runs once only.
        UnloadTimer.Enabled = False
        Unload()
    End Sub

    ' The tab in front is kept, as cmdOk and Unload keep it.
    Private Sub TabX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabX.SelectedIndexChanged
        ' Tab changes that happen while the form is activated or deactivated are not stored, so
        ' they cannot overwrite the tab the user left in front.
        If Not (Activating Or Deactivating) Then LastTabIndex = TabX.SelectedIndex
    End Sub

    ' The context menu chosen by a key (menuSEL: 1 assigned devices, 2 IO configuration) opens
    ' after the key event has returned.
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' One-shot: turned off before the menu opens so it does not open again.
        Timer1.Enabled = False
        If menuSEL.Value = "2" Then
            cmsZuo.Show(cbSPSConfig, 0, cbSPSConfig.Height)
        Else
            cmsZuo.Show(lstDevice, 0, lstDevice.Height)
        End If
    End Sub

    ' Ctrl+Shift+F8 / F9 (deviceF_KeyDown): the key is kept in Form_Keycode; no function of the
    ' form is bound to it.
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        ' Clears the stored key after the timer's interval, so the key counts only for a short
        ' time after it is pressed.
        Form_Keycode = 0
    End Sub

    ' The LP mode bit is read from the check box when the IO configuration is saved (SPS1).
    Private Sub chkLPMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLPMode.CheckedChanged
        ' Changes made while the form is filling its fields do not count as edits.
        If Not Activating Then cmdOk.Enabled = True
    End Sub

    ' The IP configuration of the NetManager (conf_ipF) or of an MF device (conf_ipmfF); both read
    ' this button's caption and the address field, and the kind of IP device chosen (cbIPDevice's
    ' item data) as ProgFlag.
    Private Sub cmdConfigIPDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConfigIPDevice.Click
        ' A MousePointer other than 0 means an operation is running, so the click is refused with
        ' a beep.
        If MousePointer <> 0 Then BeepZ() : Exit Sub
        ELS_5.device.ProgFlag = cbIPDeviceItemData()
        If IsXxxMFDevice Then
            conf_ipmfF.Tag = ""
            conf_ipmfF.ShowDialog()
            DoEvents(False)
            conf_ipmfF.Unload()
        Else
            conf_ipF.Tag = ""
            ' The dialog is placed just below and to the right of this form's top-left corner.
            conf_ipF.Left = Me.Left + 20
            conf_ipF.Top = Me.Top + 36
            conf_ipF.ShowDialog()
            DoEvents(False)
            conf_ipF.Unload()
        End If
    End Sub

    ' The IO configuration is saved with the form left open and written to the device by the
    ' programming dialog (progdevF, step L: Config_SPS_* / Config_PTG_IO / Config_PRO_IO).
    Private Sub cmdConfigSPS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConfigSPS.Click
        If MousePointer <> 0 Then BeepZ() : Exit Sub
        Dim SPS_changed As Boolean
        ' An invalid IO configuration stops here, before anything is saved.
        If Not Check_SPS_Config(SPS_changed) Then Exit Sub
        cmdOkX_Click(False)
        ' Programming is only started for a device that has a number above 0.
        If device.DeviceNr > 0 Then Execute_Progdev(CStr(device.DeviceNr), _DeviceTyp, "<" & ar(DESC_IDX) & ">")
    End Sub

    Private Sub lblEdit_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEdit.DoubleClick
        ' The label of a text box puts the cursor there.
        Dim Index As Short = lblEdit.GetIndex(CType(sender, System.Windows.Forms.Label))
        ' Only indexes up to MAX_EDIT are used, and only fields that can take focus.
        If Index <= MAX_EDIT AndAlso txtEdit(Index).Visible AndAlso txtEdit(Index).Enabled Then xSetFocus(txtEdit(Index), False)
    End Sub

    Private Sub lstDevice_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDevice.Enter
        ' Marks the device list as the owner of the context menu for Timer1 and the menu items;
        ' Delete is offered only when a device is selected and the list is enabled.
        menuSEL.Value = "1"
        tsmZuo_Insert.Visible = cmdGetDevices.Visible
        tsmZuo_Insert.Enabled = cmdGetDevices.Enabled
        tsmZuo_Delete.Enabled = lstDevice.ListIndex >= 0 And lstDevice.Enabled
    End Sub

    ' Delete opens the context menu of the list, as in cbSPSConfig_KeyDown.
    Private Sub lstDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDevice.KeyDown
        ' Only plain Delete counts, with no modifier keys, and only with a device selected.
        If e.KeyCode = Keys.Delete AndAlso Not (e.Shift Or e.Control Or e.Alt) AndAlso lstDevice.ListIndex >= 0 Then
            lstDevice_Enter(sender, e)
            ' The 10 ms delay lets the key event finish before Timer1 opens the menu.
            Timer1.Interval = 10
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub lstDevice_MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Handles lstDevice.MouseDownX
        ' A right-button press sets up the menu items before the context menu shows.
        If Button = 2 Then lstDevice_Enter(lstDevice, EventArgs.Empty)
    End Sub

    ' Insert reads the devices of the handheld into the list (cmdGetDevices).
    Private Sub tsmZuo_Insert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmZuo_Insert.Click
        If menuSEL.Value = "1" AndAlso cmdGetDevices.Visible AndAlso cmdGetDevices.Enabled Then cmdGetDevices_Click(cmdGetDevices, e)
    End Sub

    ' menuSEL 2 deletes the selected IO configuration; otherwise the selected device leaves the
    ' list, and OK deletes its assignment (cmdOkX_Click compares the list with hhDev).
    Private Sub tsmZuo_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmZuo_Delete.Click
        If menuSEL.Value = "2" Then
            Dim DisplayInfo As Boolean
            ' The IO configuration list is loaded again only when the delete reports success.
            If SPS1.Delete_SPS_Config(_DeviceTyp2, SPS_ConfigNr, cbSPSConfig.Items.Count, cbSPSConfig.Text, DisplayInfo) Then Get_SPS_Config()
        ElseIf lstDevice.ListIndex >= 0 Then
            lstDevice.Items.RemoveAt(lstDevice.ListIndex)
            cmdOk.Enabled = True
        End If
        ' Shows Insert again in case the last Enter of the device list hid it.
        tsmZuo_Insert.Visible = True
    End Sub

    ' The time is shown in the 15-minute steps that SPS1 stores.
    Private Sub txtAPDuration_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAPDuration.LostFocus
        ' An empty field is left empty instead of being turned into a time.
        If txtAPDuration.Text <> "" Then txtAPDuration.Text = TimeStrToValidMinutes15(txtAPDuration.Text)
    End Sub

    Private Sub txtAPReset_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAPReset.LostFocus
        If txtAPReset.Text <> "" Then txtAPReset.Text = TimeStrToValidMinutes15(txtAPReset.Text)
    End Sub

    ' A field is entered with its text selected; the hint " -> COM port ..." (txtEdit(14)) opens
    ' the port selection.
    Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter
        Dim Index As Short = txtEdit.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        ' The port hint field opens the port selection and skips the text selection.
        If Index = 14 Then DisplayComPorts() : Exit Sub
        txtEdit(Index).SelectAll()
    End Sub

    ' Enter goes to the next field (deviceF_KeyPress), an IP field takes digits and dots only.
    Private Sub txtEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEdit.KeyPress
        Dim Index As Short = txtEdit.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        Select Case Index
            Case DXS3_IDX, IP_G_TXT
                ' Backspace stays allowed so that typed text can still be corrected; any other key
                ' is beeped at and dropped by setting Handled.
                If Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = "."c Or e.KeyChar = vbBack) Then
                    BeepZ()
                    e.Handled = True
                End If
            Case IP_P_TXT
                If Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = vbBack) Then
                    BeepZ()
                    e.Handled = True
                End If
        End Select
    End Sub

    ' OK turns on with the first change of a field.
    Private Sub txtEdit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
        ' Key releases while the form is filling its fields, or while SelectOnly is set, do not
        ' enable OK.
        If Not Activating AndAlso Not SelectOnly Then cmdOk.Enabled = True
    End Sub

End Class
