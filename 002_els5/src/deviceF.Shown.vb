' Holds the Shown handler of the device dialog, which builds the whole dialog state before the
' user can act. The stored type code, or the real type of a virtual device, decides a set of
' form-level flags, the icon index, captions and button visibility. The database row, or defaults
' for a new device, then goes into the ar array and the shared ELS_5.device record. Later steps
' read both the flags and ar to fill combos, lists and labels, and they set a "1"/"0" Tag on each
' tab page. The tab pages are rebuilt from those Tags only at the end. Any failed lookup jumps to
' the update_unload_exit label instead of finishing setup.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Form_Shown"
    ''' <summary>
    ''' Prepares the device dialog each time it is shown. It resets every type flag, classifies the
    ''' device, loads its row into ar (when Tag is "update") or builds defaults (otherwise),
    ''' and then sets visibility, edit rights, lists and tabs. Any failed database read jumps to
    ''' update_unload_exit, which closes with DialogResult Abort.
    ''' </summary>
    Private Sub deviceF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' xRownbr serves many purposes in this method: first the image-list index of the device
        ' icon, then device numbers, bit flags, version values and the stored IP device code. A
        ' read of it only means what the step that last wrote it stored.
        Dim xRownbr, xRowCount, xKalNr, xCount As Integer
        Dim xIdx As Short
        ' ixPrimaryKeysFound is a scratch Boolean for one visibility decision after another, and
        ' each block overwrites it before use. i holds whether the reader number box matches the
        ' number built from the serial for PTG devices.
        Dim xEOF, xError, i, ixPrimaryKeysFound As Boolean
        Dim xMasterFound, xMasterFound2 As Boolean
        Dim fxValue(,) As String
        Dim xParts() As String
        Dim xText, xAnd, xDevData, xTW As String

        ' Activating stays True for the whole setup. The normal end and update_unload_exit both
        ' set it back to False, so every exit from this method clears it.
        els5F.MousePointer = 0
        Me.Activating = True
        Me.MousePointer = FTKL_IDX
        ' SelectOnly starts False on every show. Only the update branch may turn it on, from the
        ' user's write right, so new devices are always editable here.
        SelectOnly = False
        ActiveOnLoad = False
        ' The deviceX classification flags are cleared before the type switch. Only the branch for
        ' the current type, or the later Is_Xxx_Device call, can set them, and many visibility
        ' rules further down read them.
        deviceX.IsZuoDevice = False
        deviceX.IsProgramer = False
        deviceX.IsModem = False
        deviceX.IsArea = False
        deviceX.IsProgramerDevice = False
        deviceX.IsModemDevice = False
        deviceX.IsAreaDevice = False
        EnableDoorButton = False
        CancelRequest = False

        ' These captions are reset to their defaults because the "0A"/"0B" branch overwrites them.
        ' Any other type therefore shows the standard texts.
        lblEdit(4).Text = ELS_5.LG(207) & " :"
        lblEdit(5).Text = ELS_5.LG(208) & " :"
        _lblEdit_6.ForeColor = System.Drawing.Color.Green
        _lblEdit_6.Height = 16

        cmdGetVersion.Text = ELS_5.LG(239)
        ' The button Tags hold the base captions. Starting from the Tag on every show stops the
        ' suffix that the Case Else branch appends to cmdGetCard from being added twice.
        cmdOpenDoor.Text = cmdOpenDoor.Tag
        cmdGetCard.Text = cmdGetCard.Tag

        ' chkLPMode is placed relative to the DXT2_IDX label by default. Several MF branches later
        ' move it to fixed coordinates 54/66 and change its caption.
        chkLPMode.Text = ELS_5.LG(1449) & " :"
        chkLPMode.Left = lblEdit(DXT2_IDX).Left
        chkLPMode.Top = lblEdit(DXT2_IDX).Top + DXI4_IDX

        ' These length, repetition and calendar controls start hidden. The type branches for "11",
        ' the ELS pro types and the BSP/ACM types show them again, and the calendar block later in
        ' this method decides the calendar combo.
        lblEdit(Z_BD_IDX).Visible = False
        txtEdit(DXS1_IDX).Visible = False
        lblEdit(SP_L_IDX).Visible = False
        cbALen.Visible = False
        cbILen.Visible = False
        lblEdit(SP_E_IDX).Visible = False
        cbFTagKalender.Visible = False

        OutOfFieldWarnDone = False

        ' The default tooltip and context menu of lstDevice are set here. The handheld branch
        ' clears both when DEFAULT_ELS_VERSION is off.
        lstDevice.ToolTipText = ELS5_FCT.TTText(ELS_5.LG(250))
        ToolTip1.SetToolTip(lstDevice, lstDevice.ToolTipText)
        lstDevice.ContextMenuStrip = cmsZuo
        lblEdit(7).Visible = True
        lstDevice.Enabled = True
        ' Device history defaults to DBA users. The modem and area branches replace this with
        ' UserIsQuadalin, and the result only colours the serial label near the end.
        DeviceHistoryOk = ELS_5.UserIsDBA
        MandantChangedCB = False

        ' The RF online card controls are hidden here, and nothing later in this method shows
        ' them.
        lblRFOnlineCards.Visible = False
        cbRFOnlineCards.Visible = False

        ' Every type flag of the form is cleared here, so that only the branch matching the
        ' current type can set any of them. The later tab, IO configuration and IP device steps
        ' combine them.
        IsMfsDevice = False
        IsV10Device = False
        IsOemDevice = False
        IsButDevice = False
        IsButlerReader = False
        IsTyp04Hheld = False
        IsTyp06Hheld = False
        IsTyp08Hheld = False
        IsPtgDevice = False
        IsAcmReader = False

        IsAcmDevice = False
        ButShortDistance = False
        IsAcm1Device = False
        IsAcm2Device = False
        IsAcm3Device = False
        IsAcm3CDevice = False
        IsAcm3EDevice = False
        IsAcm3FDevice = False

        IsProDevice = False
        IsProOnline = False
        IsProMFOnline = False
        IsAcmMFOnline = False

        IsProBSDevice = False
        IsBslDevice = False
        IsBslOnline = False

        IsVirtualDevice = False

        IsAcmMFReader = False
        IsAcmMFDevice = False
        IsXxxMFDevice = False
        IsELSPro47 = False

        IsAcmRFNM = False

        ' The write right is a bit test: the access value for ZGR_GERAETE is ANDed with
        ' ACCESS_UPDATE, and any non-zero result allows writing. This value later decides
        ' SelectOnly, the SPS configuration button and the cmdConfZMLE button.
        Dim xWriteAllowed As Boolean = (USER1.ZUGRIFFSRECHT(ZGR_GERAETE) And ACCESS_UPDATE) > 0

        ' The IP configuration controls start enabled. The "3F" branch and read-only mode turn
        ' parts of them off again.
        cmdConfigIPDevice.Enabled = True
        chkRS232IPConfig.Enabled = True
        chkRS232IPConfig.CheckState = CheckState.Unchecked
        cbIPDevice.Enabled = True
        ' The ten-dot caption acts as a marker. cmdRFIO becomes visible only when a type branch
        ' replaced this caption.
        cmdRFIO.Text = ".........."
        cmdRFIO.Visible = False
        lblWaitTrsp2.Visible = False
        txtWaitTrsp2.Visible = False
        lblAPDuration.Visible = False
        txtAPDuration.Visible = False
        lblAPReset.Visible = False
        txtAPReset.Visible = False
        cmdRFIO2.Text = ".........."

        ' A Tag of "1" means the tab page is added when the pages are rebuilt at the end, and "0"
        ' means it is left out. Each page starts hidden except _TabX_Prop, which is not part of
        ' the re-add list.
        _TabX_Prop.Tag = "1"
        _TabX_Hheld.Tag = "0"
        _TabX_Other.Tag = "0"
        _TabX_Switch.Tag = "0"
        _TabX_RFNM.Tag = "0"
        _TabX_SPS.Tag = "0"
        _TabX_EreigSP.Tag = "0"
        _TabX_IP.Tag = "0"
        ' The Mandant tab shows only when mandants are displayed and direct connect is not active.
        ' CBoolToAbsS turns that Boolean into the "1"/"0" Tag text.
        _TabX_Mndt.Tag = ELS5_FCT.CBoolToAbsS(ELS_5.ShowMandant And Not ELS_5.directconnectF_active)

        ' _DeviceTyp is the stored type code. _DeviceTyp2 is the effective type, and it differs
        ' only for the virtual type "42".
        _DeviceTyp = ELS_5.device.DeviceTyp.Value
        _DeviceTyp2 = _DeviceTyp

        ' For a virtual device the real type is read from the other data (key 300, "DeviceTyp"). A
        ' failed read aborts the dialog, and an empty value falls back to "42" itself.
        If _DeviceTyp = "42" Then ' Virtual Device
            _DeviceTyp2 = ""
            If Not DATABASE.Get_DeviceOtherData(ELS_5.device.DeviceNr, 300, "DeviceTyp", _DeviceTyp2, "") Then
                GoTo update_unload_exit
            End If
            If _DeviceTyp2 = "" Then _DeviceTyp2 = _DeviceTyp
            ' The resolved real type is written back into ELS_5.device.DeviceTyp2 as well. Later
            ' steps read the record field instead of _DeviceTyp2.
            ELS_5.device.DeviceTyp2.Value = _DeviceTyp2
            IsVirtualDevice = True
        End If

        ' The buzzer box is hidden and unchecked by default. Its Tag keeps the loaded value next
        ' to the editable Checked value.
        CB_BuzzerOn.Visible = False
        CB_BuzzerOn.Checked = False
        CB_BuzzerOn.Tag = False

        ' The buzzer state is read from the line for type "28", whether stored directly or as the
        ' real type of a virtual device. Both branches store it in ELS_5.device.BuzzerOn and in
        ' the checkbox.
        If _DeviceTyp = "28" Then
            CB_BuzzerOn.Visible = True
            ELS_5.device.BuzzerOn = LINE1.Get_BuzzerActive(ELS_5.device.DeviceNr, xError)
            CB_BuzzerOn.Checked = ELS_5.device.BuzzerOn
            CB_BuzzerOn.Tag = ELS_5.device.BuzzerOn
        ElseIf _DeviceTyp = "42" And _DeviceTyp2 = "28" Then
            CB_BuzzerOn.Visible = True
            ELS_5.device.BuzzerOn = LINE1.Get_BuzzerActive(ELS_5.device.DeviceNr, xError)
            CB_BuzzerOn.Checked = ELS_5.device.BuzzerOn
            CB_BuzzerOn.Tag = ELS_5.device.BuzzerOn
        End If

        ' The main switch uses the stored type. The handheld, modem, reader and area groups set
        ' deviceX flags directly. All other types, including the virtual "42", go to Case Else,
        ' where a chain of tests sets the online and IO flags.
        Select Case _DeviceTyp
            Case "04", "05", "06", "07", "08", "09" 'P400/ P500 / P600 / P700 / P900
                ' The paired codes share an icon: "04"/"05" and "06"/"07" use index 4, and
                ' "08"/"09" use 40. Only "08"/"09" set IsTyp08Hheld, which later limits the card
                ' button and adds the IP tab.
                If _DeviceTyp = "04" Or _DeviceTyp = "05" Then
                    IsTyp04Hheld = True
                    xRownbr = 4
                ElseIf _DeviceTyp = "06" Or _DeviceTyp = "07" Then
                    IsTyp06Hheld = True
                    xRownbr = 4
                ElseIf _DeviceTyp = "08" Or _DeviceTyp = "09" Then
                    IsTyp08Hheld = True
                    xRownbr = 40
                Else
                    xRownbr = -1
                End If
                ' Handheld types count as both assignment (Zuo) devices and programmers.
                ' IsZuoDevice makes the rest of the method load the assigned devices instead of
                ' the ZuoDev partner and hide the event group tab.
                deviceX.IsZuoDevice = True
                deviceX.IsProgramer = True
                If ELS_5.DEFAULT_ELS_VERSION Then
                    _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(36)) & "..."
                    lblEdit(7).Text = ELS_5.LG(195) & " :"
                Else
                    _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(530)) & "..."
                    lblEdit(7).Text = ELS_5.LG(67) & " :" 'Zuordnung AK :
                    lstDevice.ToolTipText = ""
                    ToolTip1.SetToolTip(lstDevice, "")
                    lstDevice.ContextMenuStrip = Nothing
                End If
                lstDevice.Visible = True
                ' Card reading and device fetching are offered only when an existing device is
                ' edited (Tag "update"), never for a new one.
                GetCardVisible = CStr(Me.Tag) = "update"
                cmdGetDevices.Visible = CStr(Me.Tag) = "update"
                cmdGetDateTime.Visible = True
                cmdSetDateTime.Visible = True
                lblEdit(5).Visible = True
                txtEdit(4).Visible = True
                ' The set-to-zero button is limited to DBA users outside demo mode when no mandant
                ' is selected.
                cmdSetHhNull.Visible = ELS_5.UserIsDBA And Not (ELS_5.DEMO_VERSION Or ELS_5.mandant.MandantSelected)

            ' The "0A"/"0B" types are modem assignment devices. They use the DXI1_IDX icon, narrow
            ' history to UserIsQuadalin and relabel the version and date fields.
            Case "0A", "0B"
                xRownbr = DXI1_IDX
                deviceX.IsZuoDevice = True
                deviceX.IsModem = True
                DeviceHistoryOk = ELS_5.UserIsQuadalin
                lblEdit(7).Text = ELS_5.LG(195) & " :"
                lstDevice.Visible = True
                _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(36)) & "..."
                lblEdit(4).Text = ELS_5.LG(817) & " :"
                lblEdit(5).Text = ELS_5.LG(818) & " :"
                cmdGetVersion.Text = ELS_5.LG(819)
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = True
                txtEdit(4).Visible = True

            ' The "0E" reader calls Set_HandheldDevice(0, 0), uses icon 43 and hides the date/time
            ' controls. IsButlerReader later hides the reader number and the event tab.
            Case "0E"
                DOMCOM1.dalvobex.Set_HandheldDevice(0, 0)
                xRownbr = 43 ' ELS-MFS
                IsButlerReader = True
                GetCardVisible = CStr(Me.Tag) = "update"
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False
                txtEdit(4).Visible = False

            ' The reader types "31", "33" and "35" share icon 57. In update mode with either PRO
            ' transponder mode, cmdTrsProg is shown for "33"/"35" and hidden for "31". Otherwise
            ' this method leaves its visibility as it was.
            Case "31", "33", "35"
                DOMCOM1.dalvobex.Set_HandheldDevice(0, 0)
                xRownbr = 57
                IsAcmReader = True
                GetCardVisible = CStr(Me.Tag) = "update"
                If GetCardVisible Then
                    If ELS_5.PRO_TRSMODE_INDIZIERT Or ELS_5.PRO_TRSMODE_INTELLIGENT Then
                        Select Case _DeviceTyp
                            Case "33", "35"
                                cmdTrsProg.Visible = True
                            Case Else
                                cmdTrsProg.Visible = False
                        End Select
                    End If
                End If
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False
                txtEdit(4).Visible = False

            ' The same rule applies to the MF readers, where only "24" gets the programming
            ' button. IsAcmMFReader excludes them from the Zuo logic in the same way as
            ' IsAcmReader.
            Case "24", "63"
                xRownbr = 57
                IsAcmMFReader = True
                GetCardVisible = CStr(Me.Tag) = "update"
                If GetCardVisible Then
                    If ELS_5.PRO_TRSMODE_INDIZIERT Or ELS_5.PRO_TRSMODE_INTELLIGENT Then
                        Select Case _DeviceTyp
                            Case "24"
                                cmdTrsProg.Visible = True
                            Case Else
                                cmdTrsProg.Visible = False
                        End Select
                    End If
                End If
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False
                txtEdit(4).Visible = False

            ' Type "FF" is an area assignment device. It hides the date fields, and deviceX.IsArea
            ' later hides the number, serial and line fields.
            Case "FF"
                xRownbr = DXC2_IDX
                deviceX.IsZuoDevice = True
                deviceX.IsArea = True
                DeviceHistoryOk = ELS_5.UserIsQuadalin
                lblEdit(7).Text = ELS_5.LG(195) & " :"
                lstDevice.Visible = True
                _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(36)) & "..." 'Handheld...
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False
                txtEdit(4).Visible = False

            ' Every other type is a device that can be assigned to a handheld. cbHandheld is
            ' shown, and card reading needs USE_AREA_ZUO and update mode.
            Case Else
                lblEdit(7).Text = ELS_5.LG(196) & " :"
                cbHandheld.Visible = True
                _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(197))
                GetCardVisible = ELS_5.USE_AREA_ZUO And CStr(Me.Tag) = "update"

                ' The listed types and Mifare devices keep the plain caption. Any other type gets
                ' the LG(FTKL_IDX) suffix and loses card reading while direct connect is active.
                Select Case _DeviceTyp2
                    Case "15", "16", "32", "34", "36", "3C", "3E", "3F"
                        cmdGetCard.Text = cmdGetCard.Tag
                    Case Else
                        If MIFARE1.IsMifareDevice(_DeviceTyp2, True) Then
                            cmdGetCard.Text = cmdGetCard.Tag
                        Else
                            cmdGetCard.Text = CStr(cmdGetCard.Tag) & " " & ELS_5.LG(FTKL_IDX)
                            GetCardVisible = GetCardVisible And Not ELS_5.directconnectF_active
                        End If
                End Select

                ' The door button starts visible. Most branches below then make it depend on
                ' IRDongle2 being 0 or on ELSLINE_ONLINE2.
                cmdOpenDoor.Visible = True
                If _DeviceTyp = "11" Then '= Transponder-Elektronik / BEDBox 8 /16
                    xRownbr = 3
                    lblEdit(Z_BD_IDX).Visible = True
                    txtEdit(DXS1_IDX).Visible = True
                    lblEdit(SP_L_IDX).Visible = True
                    cbALen.Visible = True
                    cbILen.Visible = True
                ElseIf _DeviceTyp = "12" Then '= ELS-MFS
                    xRownbr = 6
                    IsMfsDevice = True
                ElseIf _DeviceTyp = "13" Then '= Transponder-Elektronik / BEDBox 8 /16
                    xRownbr = DXI4_IDX
                ElseIf _DeviceTyp = "14" Then
                    xRownbr = DXT2_IDX
                    cmdOpenDoor.Visible = False
                    IsV10Device = True
                ElseIf _DeviceTyp = "15" Then '= OEM
                    xRownbr = 38
                    ' For "15", as for the ACM reader types below, the door button needs IRDongle2
                    ' = 0, and card reading is dropped when ELSLINE_ONLINE2 is on.
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsOemDevice = True
                ElseIf _DeviceTyp = "16" Then '= BUT (IRW)
                    xRownbr = 43
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsButDevice = True
                ElseIf _DeviceTyp = "18" Then '= Handterminal - Password-Trsp (PTG)
                    ' The PTG type never offers card reading. Its IsPtgDevice flag hides the
                    ' date/time controls and the version field, and makes the reader number
                    ' read-only when it matches the serial.
                    xRownbr = 48
                    cmdOpenDoor.Visible = True
                    GetCardVisible = False
                    IsPtgDevice = True
                ElseIf _DeviceTyp = "32" Then ' ACM-Leser
                    xRownbr = 57
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsAcmDevice = True
                    IsAcm1Device = True
                ElseIf _DeviceTyp = "34" Then ' ACM-Leser
                    xRownbr = 57
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsAcmDevice = True
                    IsAcm2Device = True
                ElseIf _DeviceTyp2 = "36" Then ' ACM-Leser
                    xRownbr = 57
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsAcmDevice = True
                    IsAcm3Device = True
                ElseIf _DeviceTyp = "3C" Then ' ACM-Leser
                    xRownbr = 57
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    IsAcmDevice = True
                    IsAcm3Device = True
                    IsAcm3CDevice = True
                ElseIf _DeviceTyp = "3E" Then ' ACM-Leser
                    xRownbr = 57
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    ' A caption for cmdRFIO also makes that button visible, because visibility is
                    ' derived later from the caption no longer being the ten-dot marker.
                    cmdRFIO.Text = "ELS ACM Terminal" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                    IsAcmDevice = True
                    IsAcm3Device = True
                    IsAcm3EDevice = True
                ElseIf _DeviceTyp = "3F" Then ' DOM ITT
                    xRownbr = 67
                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                    cmdRFIO.Text = "DOM ITT" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                    ' The "3F" type disables the RS232 IP configuration box. Later it is also
                    ' excluded from cmdConfZMLE and gets its own IP device entry.
                    chkRS232IPConfig.Enabled = False
                    IsAcmDevice = True
                    IsAcm3Device = True
                    IsAcm3FDevice = True
                Else
                    ' The pro, BSL, virtual and MF types are handled in this nested switch. Any
                    ' code not listed ends with icon -1, which means no picture and no form icon.
                    Select Case _DeviceTyp
                        Case "21", "22"
                            xRownbr = 69
                            lblEdit(Z_BD_IDX).Visible = True
                            txtEdit(DXS1_IDX).Visible = True
                            cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                            GetCardVisible = GetCardVisible And Not (ELS_5.ELSLINE_ONLINE2 Or ELS_5.directconnectF_active)
                            IsBslDevice = True
                            IsProDevice = True
                            ' The BSL types get the combined version caption. Type "22" also
                            ' counts as online (IsBslOnline, IsProOnline) and gets the RF
                            ' NetManager caption.
                            cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                            Select Case _DeviceTyp
                                Case "22"
                                    cmdRFIO.Text = "ELS RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                                    IsBslOnline = True
                                    IsProOnline = True
                            End Select

                        ' For the ELS pro types, "47" uses icon 72 and the others use 63. The
                        ' online flag and RFIO caption go to "47", "4B" and "4F", and the
                        ' IsProBSDevice flag goes to "4D" and "4F".
                        Case "40", "41", "47", "49", "4B", "4D", "4F" ' ELS pro
                            If _DeviceTyp = "47" Then
                                xRownbr = 72
                            Else
                                xRownbr = 63
                            End If
                            lblEdit(Z_BD_IDX).Visible = True
                            txtEdit(DXS1_IDX).Visible = True
                            lblEdit(SP_L_IDX).Visible = True
                            cbALen.Visible = True
                            cbILen.Visible = True
                            cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                            GetCardVisible = GetCardVisible And Not (ELS_5.ELSLINE_ONLINE2 Or ELS_5.directconnectF_active)
                            IsProDevice = True
                            IsELSPro47 = _DeviceTyp = "47"
                            cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                            Select Case _DeviceTyp
                                Case "47", "4B", "4F"
                                    cmdRFIO.Text = "ELS RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                                    IsProOnline = True
                            End Select
                            Select Case ELS_5.device.DeviceTyp.Value
                                Case "4D", "4F"
                                    IsProBSDevice = True
                            End Select

                        ' A virtual device repeats the settings of its real type, read through
                        ' _DeviceTyp2. The "26" and "36" cases copy the direct cases, and the Case
                        ' Else handles the pro and ACM real types together.
                        Case "42" ' Virtual Device
                            Select Case _DeviceTyp2
                                Case "21", "22"
                                    xRownbr = 69
                                    lblEdit(Z_BD_IDX).Visible = True
                                    txtEdit(DXS1_IDX).Visible = True
                                    cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                                    GetCardVisible = GetCardVisible And Not (ELS_5.ELSLINE_ONLINE2 Or ELS_5.directconnectF_active)
                                    IsBslDevice = True
                                    IsProDevice = True
                                    cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                                    Select Case _DeviceTyp2
                                        Case "22"
                                            cmdRFIO.Text = "ELS RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                                            IsBslOnline = True
                                            IsProOnline = True
                                    End Select
                                Case "26"
                                    xRownbr = 57
                                    cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                                    GetCardVisible = False
                                    IsProDevice = True
                                    IsAcmMFDevice = True
                                    IsXxxMFDevice = True
                                    cmdGetVersion.Text = ELS_5.LG(239)
                                    chkLPMode.Text = ELS_5.LG(1595) & " :"
                                    chkLPMode.Left = 54
                                    chkLPMode.Top = 66
                                    IsProOnline = True
                                    IsAcmMFOnline = True
                                Case "36"
                                    xRownbr = 57
                                    cmdOpenDoor.Visible = DOMCOM1.IRDongle2 = 0
                                    GetCardVisible = GetCardVisible And Not ELS_5.ELSLINE_ONLINE2
                                    IsAcmDevice = True
                                    IsAcm3Device = True
                                Case Else
                                    lblEdit(Z_BD_IDX).Visible = True
                                    txtEdit(DXS1_IDX).Visible = True
                                    lblEdit(SP_L_IDX).Visible = True
                                    cbALen.Visible = True
                                    cbILen.Visible = True
                                    ' Icon choice by real type: "47"/"48" use 72, and "28"/"29"
                                    ' use 75 and hide the length combos and their label. All
                                    ' others use 63.
                                    If _DeviceTyp2 = "47" OrElse _DeviceTyp2 = "48" Then
                                        xRownbr = 72
                                    ElseIf _DeviceTyp2 = "28" OrElse _DeviceTyp2 = "29" Then
                                        xRownbr = 75
                                        cbALen.Visible = False
                                        cbILen.Visible = False
                                        lblEdit(SP_L_IDX).Visible = False
                                    Else
                                        xRownbr = 63
                                    End If
                                    cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                                    GetCardVisible = GetCardVisible And Not (ELS_5.ELSLINE_ONLINE2 Or ELS_5.directconnectF_active)
                                    IsProDevice = True
                                    IsELSPro47 = _DeviceTyp2 = "47"
                                    cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                                    Select Case _DeviceTyp2
                                        Case "47", "4B", "4F"
                                            cmdRFIO.Text = "ELS RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                                            IsProOnline = True
                                        ' The real types "48", "28" and "29" are also MF online
                                        ' devices (IsProMFOnline, IsXxxMFDevice). This moves the
                                        ' LP mode checkbox and gives cmdRFIO the V7/V8 caption.
                                        Case "48", "28", "29" ' ELS ACM / ENiQ ACM
                                            cmdRFIO.Text = ELS_5.LG(1870) & "-" & ELS_5.LG(494) & vbNewLine & "-> ELS ACM RF NetManager V7/V8"
                                            IsProOnline = True
                                            IsProMFOnline = True
                                            IsXxxMFDevice = True
                                            chkLPMode.Text = ELS_5.LG(1595) & " :"
                                            chkLPMode.Left = 54
                                            chkLPMode.Top = 66
                                    End Select
                                    Select Case _DeviceTyp2
                                        Case "4D", "4F"
                                            IsProBSDevice = True
                                    End Select
                            End Select

                        ' In this case _DeviceTyp2 equals _DeviceTyp, because the virtual type was
                        ' handled above. The "48"/"28"/"29" codes get the V7/V8 RFIO caption and
                        ' the other codes the ENiQ caption. Card reading is always off.
                        Case "48", "50", "53", "58", "5C", "28", "29" ' BSP / ACM / ENiQ ACM
                            lblEdit(Z_BD_IDX).Visible = True
                            txtEdit(DXS1_IDX).Visible = True
                            lblEdit(SP_L_IDX).Visible = True
                            cbALen.Visible = True
                            cbILen.Visible = True
                            If _DeviceTyp2 = "48" Then
                                xRownbr = 72
                            ElseIf _DeviceTyp2 = "28" Or _DeviceTyp2 = "29" Then
                                xRownbr = 75
                                cbALen.Visible = False
                                cbILen.Visible = False
                                lblEdit(SP_L_IDX).Visible = False
                            Else
                                xRownbr = 63
                            End If
                            cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                            GetCardVisible = False
                            IsProDevice = True
                            IsXxxMFDevice = True

                            cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                            chkLPMode.Text = ELS_5.LG(1595) & " :"
                            chkLPMode.Left = 54
                            chkLPMode.Top = 66
                            If _DeviceTyp2 = "48" Or _DeviceTyp2 = "28" Or _DeviceTyp2 = "29" Then ' ELS ACM
                                cmdRFIO.Text = ELS_5.LG(1870) & "-" & ELS_5.LG(494) & vbNewLine & "-> ELS ACM RF NetManager V7/V8"
                            Else
                                cmdRFIO.Text = ELS_5.LG(1870) & "-" & ELS_5.LG(494) & vbNewLine & "-> ENiQ ACM RF NetManager"
                            End If
                            IsProOnline = True
                            IsProMFOnline = True

                            Select Case _DeviceTyp2
                                Case "5C"
                                    IsProBSDevice = True
                            End Select

                        ' The MF reader types "2D" and "6D" set IsAcmRFNM. Later this hides the
                        ' action combo, the Hheld and event tabs and the serial editing, and adds
                        ' the RFNM tab instead of the switch tab.
                        Case "2D", "6D" ' MF Reader
                            xRownbr = 74
                            cmdOpenDoor.Visible = False
                            GetCardVisible = False
                            cmdGetVersion.Text = ELS_5.LG(239)
                            IsProDevice = True
                            IsAcmMFDevice = True
                            IsXxxMFDevice = True
                            IsAcmMFOnline = True
                            IsAcmRFNM = True

                        ' The four terminal types share icon 57 and the MF online flags. Only "2E"
                        ' and "2F" get an RFIO caption and so a visible RFIO button.
                        Case "26", "2E", "2F", "62" ' ELS ACM Terminal / ELS ACM ITT
                            xRownbr = 57
                            cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                            GetCardVisible = False
                            If _DeviceTyp = "2E" Then
                                cmdRFIO.Text = "ELS ACM Terminal" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                            End If
                            If _DeviceTyp = "2F" Then
                                cmdRFIO.Text = "ELS ACM ITT" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                            End If
                            IsProDevice = True
                            IsAcmMFDevice = True
                            IsXxxMFDevice = True
                            cmdGetVersion.Text = ELS_5.LG(239)
                            chkLPMode.Text = ELS_5.LG(1595) & " :"
                            chkLPMode.Left = 54
                            chkLPMode.Top = 66
                            IsProOnline = True
                            IsAcmMFOnline = True

                        ' Type "71" uses icon 69 and is set as BSL online and MF. Its RFIO caption
                        ' names the ENiQ ACM RF NetManager.
                        Case "71" ' ENiQ-Zutrittsmangement
                            xRownbr = 69
                            cmdOpenDoor.Visible = ELS_5.ELSLINE_ONLINE2
                            GetCardVisible = False
                            IsBslOnline = True
                            IsProDevice = True
                            IsXxxMFDevice = True

                            cmdGetVersion.Text = ELS_5.LG(239) & " / " & ELS_5.LG(1468) & " ?"
                            chkLPMode.Text = ELS_5.LG(1595) & " :"
                            chkLPMode.Left = 54
                            chkLPMode.Top = 66

                            cmdRFIO.Text = "ENiQ ACM RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                            IsProOnline = True
                            IsProMFOnline = True

                        Case Else
                            xRownbr = -1
                    End Select
                End If

                ' In this Case Else group, the date/time buttons and fields are hidden whenever
                ' ELSLINE_ONLINE2 is on or the device is PTG.
                cmdGetDateTime.Visible = Not (ELS_5.ELSLINE_ONLINE2 Or IsPtgDevice)
                cmdSetDateTime.Visible = Not (ELS_5.ELSLINE_ONLINE2 Or IsPtgDevice)
                lblEdit(5).Visible = Not (ELS_5.ELSLINE_ONLINE2 Or IsPtgDevice)
                txtEdit(4).Visible = Not (ELS_5.ELSLINE_ONLINE2 Or IsPtgDevice)
        End Select
        ' The RFIO button shows for the types that gave it a caption above.
        cmdRFIO.Visible = cmdRFIO.Text <> ".........."

        ' In update mode ar comes from the database. Otherwise a new row is built from the values
        ' already in ELS_5.device.
        If CStr(Me.Tag) = "update" Then
            '//// UPDATE
            txtEdit(0).Text = ELS_5.device.DeviceNr
            ' fxValue is sized for one row of 36 fields. A failed read aborts through
            ' update_unload_exit, where fxValue is released.
            ReDim fxValue(1, 36)
            If ELS_5.ReadXRowsXFields(xview, "*", "where DeviceNr=" & txtEdit(0).Text, "", 36, 1, fxValue, 100, xRowCount, xEOF, 0, 0) = False Then
                GoTo update_unload_exit
            End If
            ' When no row matches, a message names the view and the device number, and the dialog
            ' is aborted as for a read failure.
            If xRowCount = 0 Then
                ELS5_FCT.MsgBoxDbg(xview & "." & USINGX.using1S(ELS_5.LG(198), txtEdit(0).Text), MsgBoxStyle.Exclamation, "")
                GoTo update_unload_exit
            End If
            ' ar holds the loaded column values, 1-based. From the insert branch: 2 type, 3
            ' type text, 4 serial, 5 reader number, 6 IP address, 7 port, 8 description, 9 line
            ' number, 36 mandant.
            ReDim ar(36)
            ' Row 1 of the result is copied into ar(1) to ar(36). Index 0 of ar is never filled
            ' here, and the result array is released right after.
            For xIdx = 1 To 36
                ar(xIdx) = fxValue(1, xIdx)
            Next xIdx
            fxValue = Nothing

            lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(AEAM_IDX)) & vbNewLine & ar(AEVO_IDX)
            ' Column 36 holds the device's mandant number. It is used to select the mandant combo
            ' and to limit which combos can be changed.
            DeviceMandant = ELS5_FCT.valI(ar(36), False)

            '/// FREI ZU SCHREIBEN ?
            If Not SelectOnly Then SelectOnly = Not xWriteAllowed

            ' SelectOnly was cleared at the start, so here it is True exactly when the user lacks
            ' the update right. Every edit control is then disabled and given the &HC0FFFF
            ' background used for read-only fields throughout the dialog.
            If SelectOnly Then
                txtEdit(1).Enabled = False
                txtEdit(7).Enabled = False
                txtEdit(5).Enabled = False
                txtEdit(6).Enabled = False
                txtEdit(DXS3_IDX).Enabled = False
                txtEdit(16).Enabled = False
                txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit(7).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit(5).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit(6).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit(DXS3_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit(16).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

                txtEdit(DXS1_IDX).Enabled = False
                cbALen.Enabled = False
                cbILen.Enabled = False
                txtEdit(DXS1_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                cbALen.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                cbILen.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

                cbFTagKalender.Enabled = False
                cbFTagKalender.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                lstDevice.Enabled = False
                lstDevice.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                chkLPMode.Enabled = False

                cbSPSConfig.Enabled = False
                cbSPSConfig.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                ' The four online card checkboxes use index xIdx - 1, so the loop covers indices 0
                ' to 3. The event group loop below covers 0 to 4.
                For xIdx = 1 To 4
                    chkOnlineCardread(xIdx - 1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                    chkOnlineCardread(xIdx - 1).Enabled = False
                Next xIdx
                cmdConfigTTyp2.Enabled = False
                cbGoTime.Enabled = False
                cbOutOfField.Enabled = False
                chkShortDistance.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                chkShortDistance.Enabled = False
                For xIdx = 0 To 4
                    chkEventGroup(xIdx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                    chkEventGroup(xIdx).Enabled = False
                Next xIdx
                lstSpEreig.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                lstSpEreig.Enabled = False

                cmdConfigIPDevice.Enabled = False
                chkRS232IPConfig.Enabled = False
                cbIPDevice.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                cbIPDevice.Enabled = False

                ' In read-only mode OK is disabled, and its Tag is set to "cancel".
                cmdOk.Enabled = False
                cmdOk.Tag = "cancel"
                ' The header combines a read-only or edit text with the device description ar(8).
                ' Area and modem devices use the two-argument form with their own kind text.
                If deviceX.IsArea Then
                    lblAction.Text = USINGX.using2S(ELS_5.LG(997), ELS_5.LG(1040), ar(8))
                ElseIf deviceX.IsModem Then
                    lblAction.Text = USINGX.using2S(ELS_5.LG(997), ELS_5.LG(1072), ar(8))
                Else
                    lblAction.Text = USINGX.using1S(ELS_5.LG(199), ar(8))
                End If
            Else
                If deviceX.IsArea Then
                    lblAction.Text = USINGX.using2S(ELS_5.LG(998), ELS_5.LG(1040), ar(8))
                ElseIf deviceX.IsModem Then
                    lblAction.Text = USINGX.using2S(ELS_5.LG(998), ELS_5.LG(1072), ar(8))
                Else
                    lblAction.Text = USINGX.using1S(ELS_5.LG(200), ar(8))
                End If
            End If

            ' For a virtual device the real type is appended through Format2 with the
            ' xDeviceTypen(66) text.
            If IsVirtualDevice Then
                lblAction.Text = lblAction.Text & " / " & ELS5_FCT.Format2(DEVICE1.xDeviceTypen(66), _DeviceTyp2)
            End If

            ELS_5.device.DeviceSNr.Value = ar(4)

            _DeviceSNr = ar(4)

            ' In intelligent transponder mode, an area device with a positive ar(16) value is
            ' checked for a valid group ID. A failed check aborts, and a found ID switches the
            ' icon to 65.
            If ELS_5.PRO_TRSMODE_INTELLIGENT Then
                If deviceX.IsArea Then
                    If ELS5_FCT.valI(ar(16), False) > 0 Then
                        ixPrimaryKeysFound = DEVICE2.AreaHasValidGroupID(ELS_5.device.DeviceNr, xError)
                        If xError Then
                            GoTo update_unload_exit
                        End If
                        If ixPrimaryKeysFound Then xRownbr = 65
                    End If
                End If
            End If

        Else
            ' A new device belongs to the currently selected mandant. Its ar row takes type,
            ' serial, reader and line from ELS_5.device and fixed defaults for everything else.
            ' The "null" entries are literal text that later steps compare against.
            DeviceMandant = ELS_5.mandant.MandantNr
            ReDim ar(36)

            With ELS_5.device
                ar(1) = ""
                ar(2) = .DeviceTyp.Value
                ar(3) = .DeviceTypDesc
                ar(4) = .DeviceSNr.Value
                ar(5) = .LeserNr
                ar(6) = "" 'IP_Adresse
                ar(7) = "0" 'IP_Port
                ar(8) = ELS_5.LG(201)
                ar(9) = .LineNr

                ar(MTRA_IDX) = .Max_Transponder
                ar(FTKL_IDX) = .FTagKalenderNr
                ar(DXS0_IDX) = "0"
                ' Only the type "16" device (IsButDevice) starts with DXS1 set to "81". Later that
                ' value is read as the bit flags of the online card checkboxes and the
                ' short-distance box.
                If IsButDevice Then
                    ar(DXS1_IDX) = "81"
                Else
                    ar(DXS1_IDX) = "0"
                End If
                ar(14) = "null"
                ar(DXS3_IDX) = "null"
                ar(16) = "null"
                ar(DXI1_IDX) = "-256"
                ar(DXI2_IDX) = "0"
                ar(DXI3_IDX) = "0"
                ar(DXI4_IDX) = "null"
                ar(DXD1_IDX) = "null"
                ar(DXD2_IDX) = "null"
                ar(DXT1_IDX) = "null"
                ar(DXT2_IDX) = "null"
                ar(DXC1_IDX) = "null"
                ar(DXC2_IDX) = "null"
                ar(DXC3_IDX) = "null"
                ar(DXC4_IDX) = "null"
                ar(STAT_IDX) = "0"
                ar(ZE_B_IDX) = "0"
                ar(Z_BD_IDX) = ""
                ' The flag strings are 16 and 256 characters long. Zuo devices start with all "0".
                ' Others start with all "1", which later checks all five event groups and keeps
                ' picSF hidden, because position 16 is neither "0" nor "F".
                If deviceX.IsZuoDevice Then
                    ar(SP_L_IDX) = ELS5_FCT.StringS("0", 16)
                    ar(SP_E_IDX) = ELS5_FCT.StringS("0", 256)
                Else
                    ar(SP_L_IDX) = ELS5_FCT.StringS("1", 16)
                    ar(SP_E_IDX) = ELS5_FCT.StringS("1", 256)
                End If
                ar(AEAM_IDX) = ""
                ar(AEVO_IDX) = ""
                ar(36) = CStr(DeviceMandant)
            End With
            If deviceX.IsArea Then
                lblAction.Text = ELS_5.LG(1046)
            Else
                lblAction.Text = ELS_5.LG(202)
            End If
            lblLastChanged.Text = ELS5_FCT.StringS(".", DXC1_IDX) & vbNewLine & ELS5_FCT.StringS(".", DXC1_IDX)

            ' ar(1) is empty here, so the number field stays blank until the device is saved.
            txtEdit(0).Text = ar(1)

        End If

        ' Icon index -1 clears both the picture and the form icon. Any other index takes the large
        ' image and a small image converted by IconOfBitmap from els5F's image lists.
        If xRownbr = -1 Then
            pic.Image = Nothing
            Me.Icon = Nothing
        Else
            pic.Image = els5F.imgLargeIcons.Images.Item(xRownbr)
            Dim icoIcon As System.Drawing.Bitmap
            icoIcon = els5F.imgSmallIcons.Images.Item(xRownbr)
            Me.Icon = IconOfBitmap(icoIcon)
        End If

        ' These copies make the shared ELS_5.device record match ar for the IP address, port,
        ' reader number, description and mandant.
        ELS_5.device.IP_Adresse = ar(6)
        ELS_5.device.IP_Port = ar(7)
        ELS_5.device.LeserNr = ar(5)
        ELS_5.device.DeviceDesc = ar(8)
        ELS_5.device.DeviceMndt = DeviceMandant

        ' The mandant combo is matched by ItemData. When no item carries DeviceMandant, the
        ' selection stays unchanged.
        If ELS_5.ShowMandant Then
            With cbMandant
                '/// SELECT MANDANT
                For xIdx = 0 To .Items.Count - 1
                    If VB6.GetItemData(cbMandant, xIdx) = DeviceMandant Then
                        .SelectedIndex = xIdx
                        Exit For
                    End If
                Next xIdx
            End With
        End If

        ' In update mode a DXC2 value with exactly three ";" parts fills both length combos and
        ' the text box. For example, "4;8;12" selects "4" and "8" and shows "12". A value that
        ' does not split into three parts is shown whole only for BSL devices.
        If txtEdit(DXS1_IDX).Visible Then
            If CStr(Me.Tag) = "update" Then
                If ar(DXC2_IDX) <> "" Then
                    xParts = Split(ar(DXC2_IDX), ";", -1, CompareMethod.Text) ' Len A / I ; WDH CYC_I.  CYC_A = 20+ 10*Zylen_A + 2*ZYLON_I MS
                    If UBound(xParts) = 2 Then
                        ELS_5.Select_cb(cbALen, xParts(0), -1)
                        ELS_5.Select_cb(cbILen, xParts(1), -1)
                        txtEdit(DXS1_IDX).Text = xParts(2)
                    Else
                        If IsBslDevice Then txtEdit(DXS1_IDX).Text = ar(DXC2_IDX)
                    End If
                End If
            End If
        End If

        ' Direct connect always treats the device as active. Only ar in memory is changed
        ' here.
        If ELS_5.directconnectF_active Then ar(STAT_IDX) = "1"

        ' CInt(True) is -1 in VB, so Math.Abs gives 1 for an active device and 0 otherwise.
        ActiveOnLoad = ar(STAT_IDX) = "1"
        ELS_5.device.OnlineStatus = Math.Abs(CInt(ActiveOnLoad))
        ' With EXTERN_KOMGEH, devices that are neither Zuo devices nor readers accept only
        ' integers of up to 3 characters as reader number. A non-numeric stored value is then
        ' shown blank rather than rejected.
        If ELS_5.EXTERN_KOMGEH And Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader Or IsAcmMFReader) Then
            CType(txtEdit(7), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
            txtEdit(7).MaxLength = 3
            If IsNumeric(ar(5)) Then txtEdit(7).Text = ar(5) Else txtEdit(7).Text = ""
        Else
            CType(txtEdit(7), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcNone
            txtEdit(7).MaxLength = DXI4_IDX
            txtEdit(7).Text = ar(5)
        End If

        ' The KomGeh combo appears when either the global or the device KomGeh option is on and
        ' the device is not a Zuo, reader or RFNM type. Its item is found by comparing ItemData as
        ' text with ar(ZE_B_IDX).
        ixPrimaryKeysFound = ELS_5.KOMGEH Or DeviceKomGeh
        If ixPrimaryKeysFound Then
            ixPrimaryKeysFound = Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader Or IsAcmMFReader Or IsAcmRFNM)
        End If
        lblEdit(ZE_B_IDX).Visible = ixPrimaryKeysFound
        cbKomGeh.Visible = ixPrimaryKeysFound

        cbKomGeh.SelectedIndex = -1
        If ixPrimaryKeysFound Then
            With cbKomGeh
                '/// SELECT KOMMISSIONIERGERÄT
                For xIdx = 0 To .Items.Count - 1
                    If CStr(VB6.GetItemData(cbKomGeh, xIdx)) = ar(ZE_B_IDX) Then
                        .SelectedIndex = xIdx
                        Exit For
                    End If
                Next xIdx
                ' The combo can be edited outside demo and read-only mode. Its background switches
                ' between the editable &HF0FFFF and the read-only &HC0FFFF colour.
                .Enabled = Not (ELS_5.DEMO_VERSION Or SelectOnly)
                If .Enabled Then .BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF) Else .BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            End With
        End If

        ' For devices that are not Zuo devices or readers, Is_Xxx_Device receives deviceX.
        ' IsModemDevice, IsProgramerDevice and IsAreaDevice were cleared at the start, so any True
        ' value read afterwards comes from this call. An error aborts.
        If Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader Or IsAcmMFReader) Then
            DEVICE1.Is_Xxx_Device(ELS_5.device.DeviceNr, deviceX, xError)
            If xError Then
                GoTo update_unload_exit
            End If
            If deviceX.IsModemDevice Then
                _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(812))
            Else
                If ELS_5.USE_AREA_ZUO Then
                    _TabX_Hheld.Text = ELS_5.RemoveShortCut(ELS_5.LG(1041))
                End If
            End If
            ' With ELSLINE_ONLINE2 the version button gets the LG(839) caption. The firmware
            ' question is added for online pro devices that are not ACM MF devices.
            If ELS_5.ELSLINE_ONLINE2 Then
                If IsProOnline Then
                    If IsAcmMFDevice Then
                        cmdGetVersion.Text = ELS_5.LG(839)
                    Else
                        cmdGetVersion.Text = ELS_5.LG(839) & " / " & ELS_5.LG(1468) & " ?"
                    End If
                Else
                    cmdGetVersion.Text = ELS_5.LG(839) '"Name/Version
                End If
            End If
            ' When the device has a mandant, the mandant combo is locked while the device is a
            ' programmer, area or modem device.
            If ELS_5.ShowMandant Then
                If DeviceMandant > 0 Then
                    With cbMandant
                        .Enabled = Not (deviceX.IsProgramerDevice Or deviceX.IsAreaDevice Or deviceX.IsModemDevice)
                    End With
                End If
            End If
        End If

        ' With ELSLINE_ONLINE2, the types listed here get the line caption. When the device is
        ' active, a modem device, or bound to a line, cbAK item 0 reads LG(248), otherwise
        ' LG(385). For example, LineNr 2 with three lines gives "ELS5 LINE2 - " plus LG(68).
        If ELS_5.ELSLINE_ONLINE2 Then
            Select Case _DeviceTyp
                Case "0A", "0B", "11", "12", "13", "14", "15", "16", "18", "21", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "47", "48", "49", "4B", "4D", "4F", "50", "53", "58", "5C", "62", "71", "28", "29"
                    xText = "ELS5 LINE - " & ELS_5.LG(68) & " :"
                    lblEdit(3).Text = xText
                    If ActiveOnLoad Or deviceX.IsModemDevice Or ELS_5.device.LineNr > 0 Then
                        If ELS_5.device.LineNr > 0 And LINE1.xLineCount > 1 Then
                            xText = "ELS5 LINE" & CStr(ELS_5.device.LineNr) & " - " & ELS_5.LG(68) & " :"
                            lblEdit(3).Text = xText
                        End If
                        VB6.SetItemString(cbAK, 0, ELS_5.LG(248)) 'lesen
                    Else
                        VB6.SetItemString(cbAK, 0, ELS_5.LG(385))
                    End If
                Case Else
                    lblEdit(3).Text = lblEdit(3).Tag
                    VB6.SetItemString(cbAK, 0, ELS_5.LG(248)) 'lesen
            End Select
        End If

        ' The combo item whose ItemData equals the stored calendar number is selected. An unknown
        ' number leaves the selection unchanged.
        xKalNr = ELS5_FCT.valI(ar(FTKL_IDX), False)
        With cbFTagKalender
            For xIdx = 0 To .Items.Count - 1
                If VB6.GetItemData(cbFTagKalender, xIdx) = xKalNr Then
                    .SelectedIndex = xIdx
                    Exit For
                End If
            Next xIdx
        End With

        ' Calendar visibility follows the effective type. Handheld, PTG and MF reader types always
        ' show the combo, while the device group shows it only when the device is a modem device,
        ' active (excluding programmer devices in the default version) or line-bound (ar(9) not
        ' "0"). Otherwise txtEdit(14) shows a hint in its place.
        Select Case _DeviceTyp2
            Case "04", "05", "06", "07", "08", "09", "18" '/ P400/ P500/ P600/ P700/ P800/ P900/ Pocketleser
                lblEdit(SP_E_IDX).Visible = True
                cbFTagKalender.Visible = True
                cbFTagKalender.Enabled = Not SelectOnly

            Case "11", "12", "13", "14", "15", "16", "21", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "40", "41", "47", "48", "49", "4B", "4D", "4F", "50", "53", "58", "5C", "62", "71", "28", "29"
                ixPrimaryKeysFound = deviceX.IsModemDevice
                If Not ixPrimaryKeysFound Then
                    If ELS_5.DEFAULT_ELS_VERSION Then
                        ixPrimaryKeysFound = Not deviceX.IsProgramerDevice And ActiveOnLoad
                    Else
                        ixPrimaryKeysFound = ActiveOnLoad
                    End If
                End If
                If Not ixPrimaryKeysFound Then ixPrimaryKeysFound = ar(9) <> "0"
                lblEdit(SP_E_IDX).Visible = True
                cbFTagKalender.Visible = ixPrimaryKeysFound
                cbFTagKalender.Enabled = Not SelectOnly

                txtEdit(14).Text = " -> " & ELS_5.LG(561) & " ..."
                txtEdit(14).Visible = Not ixPrimaryKeysFound

            Case "2D", "6D"
                lblEdit(SP_E_IDX).Visible = True
                cbFTagKalender.Visible = True
                cbFTagKalender.Enabled = Not SelectOnly
        End Select

        ' The reader number stays editable when it is empty. Otherwise 1 And Not (IsPtgDevice And
        ' i) is 0 only when the device is PTG and the box already holds the number that
        ' Build_PtgLeserNr derives from the serial, and that case locks it.
        If Not SelectOnly Then
            i = txtEdit(7).Text = LINE1.Build_PtgLeserNr(ar(4))
            If ar(5) = "" OrElse (1 And Not (IsPtgDevice And i)) Then
                'Leser Nr Enabled
                txtEdit(7).Enabled = True
                txtEdit(7).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            Else
                txtEdit(7).Enabled = False
                txtEdit(7).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            End If
        End If

        ' Reader types hide the status label and the reader number box. Zuo devices relabel the
        ' status with LG(226), and the others restore the label's Tag caption.
        ixPrimaryKeysFound = Not (IsButlerReader Or IsAcmReader Or IsAcmMFReader)
        lblEdit(STAT_IDX).Visible = ixPrimaryKeysFound
        txtEdit(7).Visible = ixPrimaryKeysFound

        If deviceX.IsZuoDevice Then
            lblEdit(STAT_IDX).Text = ELS_5.LG(226) & " :"
        Else
            lblEdit(STAT_IDX).Text = lblEdit(STAT_IDX).Tag
        End If

        ' Area devices, and PTG devices without ELSLINE_ONLINE2, hide the version field and
        ' button. RFNM devices show the button only when ELSLINE_ONLINE2 is off.
        If deviceX.IsArea Or (IsPtgDevice And Not ELS_5.ELSLINE_ONLINE2) Then
            lblEdit(4).Visible = False
            txtEdit(3).Visible = False

            cmdGetVersion.Visible = False
        Else
            lblEdit(4).Visible = True
            txtEdit(3).Visible = True
            cmdGetVersion.Visible = True
            If IsAcmRFNM Then cmdGetVersion.Visible = Not ELS_5.ELSLINE_ONLINE2
        End If

        ' Only an area device ("FF") opened for update in intelligent mode shows the group label.
        ' It holds the ar(16) group number, or ten dots when that number is not positive.
        lblGroupID.Visible = False
        lblGroupID.Text = ""
        If CStr(Me.Tag) = "update" Then
            If ELS_5.PRO_TRSMODE_INTELLIGENT Then
                Select Case _DeviceTyp
                    Case "FF"
                        Dim GrpID As Integer
                        GrpID = ELS5_FCT.valI(ar(16), False)
                        lblGroupID.Visible = True
                        If GrpID > 0 Then
                            lblGroupID.Text = "(" & USINGX.using1I(ELS_5.LG(1375), ELS5_FCT.valI(ar(16), False)) & ")"
                        Else
                            lblGroupID.Text = ".........."
                        End If
                End Select
            End If
        End If

        ' The master card controls start hidden and empty. txtMasterCard.Tag is always set to the
        ' text shown after loading.
        lblMasterCard.Visible = False
        txtMasterCard.Visible = False
        cmdMasterCard.Visible = False
        Me.txtMasterCard.Text = ""
        Me.txtMasterCard.Tag = ""
        Select Case _DeviceTyp
            ' For these types the master card data is fetched only when at least one master card
            ' exists. The controls become visible only when more than one exists, so with exactly
            ' one the data is loaded but stays hidden.
            Case "26", "2D", "2E", "2F", "48", "28", "29"
                xCount = MASTERCARD1.Get_MasterCardCount()
                If xCount > 0 Then
                    Dim xKey, xDesc, xSQL, xMasterCarFrIdx As String
                    Dim xCardNr As Integer
                    xKey = "" : xDesc = ""
                    xMasterCarFrIdx = ELS_5.MASTER_CARD
                    xCardNr = -1
                    If MASTERCARD1.Get_Device_MasterCard_Data(ELS_5.device.DeviceNr, xKey, xDesc, xMasterCarFrIdx, xCardNr, xMasterFound) Then
                        If xCount > 1 Then
                            lblMasterCard.Visible = True
                            txtMasterCard.Visible = True
                            cmdMasterCard.Visible = True
                        End If
                        ' When a master card is assigned and ar(DXC1_IDX) is exactly 88 characters
                        ' long, the choice is locked: the button is disabled and the field gets
                        ' the pale yellow background. Any other length leaves it changeable when
                        ' several cards exist.
                        If xMasterFound Then
                            xSQL = ar(DXC1_IDX)
                            ixPrimaryKeysFound = xSQL.Length = 88
                            If Not ixPrimaryKeysFound Then
                                ToolTip1.SetToolTip(Me.cmdMasterCard, ELS5_FCT.TTText(ELS_5.LG(1892)))
                                txtMasterCard.BackColor = System.Drawing.Color.Ivory
                                txtMasterCard.Text = xDesc
                                If xCount > 1 Then cmdMasterCard.Enabled = True
                            Else
                                txtMasterCard.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
                                txtMasterCard.Text = xDesc
                                cmdMasterCard.Enabled = False
                            End If
                            ToolTip1.SetToolTip(Me.txtMasterCard, ELS5_FCT.TTText(xMasterCarFrIdx))
                            ' The label combines the translated "Masterkarte:" with the
                            ' xMasterCarFrIdx text returned by the lookup, which starts as
                            ' MASTER_CARD.
                            lblMasterCard.Text = Translation.Translate("Masterkarte:") & xMasterCarFrIdx
                            Me.txtMasterCard.Tag = Me.txtMasterCard.Text
                        Else
                            ToolTip1.SetToolTip(Me.cmdMasterCard, ELS5_FCT.TTText(ELS_5.LG(1894)))
                            txtMasterCard.BackColor = System.Drawing.Color.Ivory
                            txtMasterCard.Text = ""
                            If xCount > 1 Then cmdMasterCard.Enabled = True
                            ToolTip1.SetToolTip(Me.txtMasterCard, "")
                            lblMasterCard.Text = Translation.Translate("Masterkarte:") & " " & Translation.Translate("Keine Zuordnung")
                            Me.txtMasterCard.Tag = Me.txtMasterCard.Text

                            ' For type "2D" with a single master card and no assignment, the field
                            ' shows that card's description and lblMasterCard.Tag gets its number.
                            ' txtMasterCard.Tag was set to "" just before, so text and Tag differ
                            ' here.
                            If _DeviceTyp = "2D" And xCount = 1 Then
                                Me.txtMasterCard.Text = xDesc
                                lblMasterCard.Tag = xCardNr
                            End If
                        End If
                    End If
                End If
            ' A virtual device with one of these real types follows the same master card logic.
            ' The label caption is left as it was, and the tooltip text becomes LG(1893) plus
            ' MASTER_CARD, except for a locked assignment, which keeps the text from the lookup.
            Case "42"
                Select Case _DeviceTyp2
                    Case "26", "48", "28", "29"
                        xCount = MASTERCARD1.Get_MasterCardCount()
                        If xCount > 0 Then
                            Dim xKey, xDesc, xSQL, xMasterCarFrIdx As String
                            Dim xCardNr As Integer
                            xKey = "" : xDesc = "" : xMasterCarFrIdx = ""
                            xCardNr = -1
                            If MASTERCARD1.Get_Device_MasterCard_Data(ELS_5.device.DeviceNr, xKey, xDesc, xMasterCarFrIdx, xCardNr, xMasterFound2) Then
                                If xCount > 1 Then
                                    lblMasterCard.Visible = True
                                    txtMasterCard.Visible = True
                                    cmdMasterCard.Visible = True
                                End If
                                If xMasterFound2 Then
                                    xSQL = ar(DXC1_IDX)
                                    ixPrimaryKeysFound = xSQL.Length = 88
                                    If Not ixPrimaryKeysFound Then
                                        ToolTip1.SetToolTip(Me.cmdMasterCard, ELS5_FCT.TTText(ELS_5.LG(1892)))
                                        xMasterCarFrIdx = ELS_5.LG(1893) & " " & ELS_5.MASTER_CARD
                                        txtMasterCard.BackColor = System.Drawing.Color.Ivory
                                        txtMasterCard.Text = xDesc
                                        If xCount > 1 Then cmdMasterCard.Enabled = True
                                    Else
                                        txtMasterCard.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
                                        txtMasterCard.Text = xDesc
                                        cmdMasterCard.Enabled = False
                                    End If
                                Else
                                    ToolTip1.SetToolTip(Me.cmdMasterCard, ELS5_FCT.TTText(ELS_5.LG(1894)))
                                    xMasterCarFrIdx = ELS_5.LG(1893) & " " & ELS_5.MASTER_CARD
                                    txtMasterCard.BackColor = System.Drawing.Color.Ivory
                                    txtMasterCard.Text = ""
                                    If xCount > 1 Then cmdMasterCard.Enabled = True
                                End If
                                ToolTip1.SetToolTip(Me.txtMasterCard, ELS5_FCT.TTText(xMasterCarFrIdx))
                                Me.txtMasterCard.Tag = Me.txtMasterCard.Text
                            End If
                        End If
                End Select
        End Select

        ' Area devices hide the action, number and serial rows.
        lblEdit(3).Visible = Not deviceX.IsArea
        cbAK.Visible = Not deviceX.IsArea
        lblEdit(0).Visible = Not deviceX.IsArea
        txtEdit(0).Visible = Not deviceX.IsArea

        lblEdit(2).Visible = Not deviceX.IsArea
        txtEdit(2).Visible = Not deviceX.IsArea

        ' Direct connect and RFNM devices get no Hheld tab, and RFNM devices also hide the action
        ' combo and lock the type field. For other types the tab depends on the handheld type, the
        ' DBA or default-version setting, or, for the rest, on USE_AREA_ZUO or the device being
        ' inactive.
        If ELS_5.directconnectF_active Then
            _TabX_Hheld.Tag = "0"
        ElseIf IsAcmRFNM Then
            lblEdit(3).Visible = False
            cbAK.Visible = False
            txtEdit(2).Enabled = False
            _TabX_Hheld.Tag = "0"
        Else
            Select Case _DeviceTyp
                Case "04", "05", "08", "09" 'P400/ P500/P600/ P900
                    _TabX_Hheld.Tag = "1"
                Case "06", "07" 'P700/ P800
                    _TabX_Hheld.Tag = ELS5_FCT.CBoolToAbsS(ELS_5.UserIsDBA Or ELS_5.DEFAULT_ELS_VERSION)
                    If ELS_5.DEFAULT_ELS_VERSION Then
                        lblEdit(7).Visible = True
                        lstDevice.Visible = True
                    Else
                        lblEdit(7).Visible = False
                        lstDevice.Visible = False
                    End If
                    cmdGetDevices.Visible = False
                Case "0A", "0B" 'ELS6/ELS-X
                    _TabX_Hheld.Tag = "1"
                Case Else
                    _TabX_Hheld.Tag = ELS5_FCT.CBoolToAbsS(Not (IsButlerReader Or IsAcmReader Or IsAcmMFReader) And (ELS_5.USE_AREA_ZUO Or Not ActiveOnLoad))
            End Select
        End If

        ' Online Cardreader
        ixPrimaryKeysFound = ELS_5.ELSDB_ONLINE1 And (ActiveOnLoad Or deviceX.IsModemDevice Or IsButDevice)
        ' The "Other" tab is needed only with ELSDB_ONLINE1 and an active, modem or BUT device.
        ' Each type case fills its captions or clears ixPrimaryKeysFound, and that flag becomes
        ' the tab's Tag below.
        If ixPrimaryKeysFound Then
            chkOnlineCardread(0).Visible = True
            chkOnlineCardread(1).Visible = True
            chkOnlineCardread(2).Visible = False
            chkOnlineCardread(3).Visible = False
            chkShortDistance.Visible = False
            Select Case _DeviceTyp2
                ' "08"/"09" handhelds hide both card checkboxes. The IR dongle note is added when
                ' IRDongle1 is set and no IP address is stored.
                Case "08", "09" 'P900
                    _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(1181))
                    lblOnlineCardread.Text = ELS_5.LG(1184)
                    If DOMCOM1.IRDongle1 > 0 And ar(6) = "" Then
                        _TabX_Other.Text = _TabX_Other.Text & " (" & ELS_5.LG(1177) & ")"
                        lblOnlineCardread.Text = lblOnlineCardread.Text & " (" & ELS_5.LG(1177) & ")"
                    End If
                    chkOnlineCardread(0).Visible = False
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = ELS_5.LG(1183)

                Case "11"
                    _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(791)) 'einstellungen
                    lblOnlineCardread.Text = lblOnlineCardread.Tag
                    chkOnlineCardread(0).Text = chkOnlineCardread(0).Tag
                    chkOnlineCardread(1).Text = chkOnlineCardread(1).Tag
                    cmdConfigTTyp2.Text = cmdConfigTTyp2.Tag

                Case "13" 'BEDBOX16 (DOMINO)
                    _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(976))
                    lblOnlineCardread.Text = ELS_5.LG(977)
                    chkOnlineCardread(0).Text = ELS_5.LG(978)
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = ELS_5.LG(979)

                Case "15" 'OEM
                    ' For "15", the IR dongle page needs IRDongle2 > 0 without ELSLINE_ONLINE2.
                    ' Exit Select then leaves the tab flag True, and otherwise the flag is
                    ' cleared.
                    If DOMCOM1.IRDongle2 > 0 And Not ELS_5.ELSLINE_ONLINE2 Then
                        _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(1182)) 'Einstellungen über IR-Dongle
                        lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1186), _
                         DATABASE.AddChr34(DEVICE1.xDeviceTypen(DXD1_IDX))) 'Zugtrittsterminal o.ä. konfigurieren...
                        chkOnlineCardread(0).Visible = False
                        chkOnlineCardread(1).Visible = False
                        cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), _
                         DEVICE1.xDeviceTypen(DXD1_IDX)) 'Zugangsterminal o.ä. konfigurieren ...
                        Exit Select
                    Else
                        ixPrimaryKeysFound = False
                    End If

                ' Type "16" shows all four card checkboxes, the timing combos and the
                ' short-distance box. The short-distance box needs ButShortDistanceOk or a V21
                ' device, and it is read-only under ELSLINE_ONLINE2.
                Case "16" 'BUT (IRW)
                    _TabX_Other.Text = ELS_5.LG(1237) & " / " & ELS_5.LG(84) 'Lesen / Schreiben
                    lblOnlineCardread.Text = ELS_5.LG(1238) 'Die Bedienung des Lesers erfolgt durch einen Taster, der an einen Digital-Eingang angeschlossen ist.
                    chkOnlineCardread(0).Text = ELS_5.LG(1239) 'Es wird nur Lese-Signal benötigt.
                    chkOnlineCardread(1).Text = ELS_5.LG(1240) 'Pinstelle 9 (LWL1) vom Leser ist an eine freie Zutrittsterminal-Schnittstelle angeschlossen.
                    chkOnlineCardread(2).Text = ELS_5.LG(1241) 'Pinstelle 6 (LWL2) vom Leser ist an eine freie Zutrittsterminal-Schnittstelle angeschlossen.
                    chkOnlineCardread(2).Visible = True
                    chkOnlineCardread(3).Text = ELS_5.LG(1242) 'Der Digital-Eingang 4 ist mit der Transponderverwaltung verknüpft.
                    chkOnlineCardread(3).Visible = True
                    If ELS_5.xLG_DB = 1 Then
                        chkShortDistance.Text = "Reduzierte Lese-Reichweite"
                    Else
                        chkShortDistance.Text = "Reduced reading range"
                    End If
                    ButShortDistance = ButShortDistanceOk Or DEVICE2.IsButV21(CStr(ELS_5.device.DeviceNr))
                    chkShortDistance.Visible = ButShortDistance
                    chkShortDistance.Enabled = Not ELS_5.ELSLINE_ONLINE2
                    lblEdit(AEAM_IDX).Visible = True
                    lblEdit(AEVO_IDX).Visible = True
                    cbGoTime.Visible = True
                    cbOutOfField.Visible = True
                    cbGoTime.Enabled = True
                    cbOutOfField.Enabled = ELS_5.UserIsDBA
                    cmdConfigTTyp2.Text = ELS_5.LG(494) & " -> " & DEVICE1.xDeviceTypen(DXD2_IDX)

                Case "32", "34", "36", "3C", "3E", "3F" 'Zutr_Leser
                    If DOMCOM1.IRDongle2 > 0 And Not ELS_5.ELSLINE_ONLINE2 Then
                        _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(1182)) 'Einstellungen über IR-Dongle
                        lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1186), _
                        DATABASE.AddChr34(DEVICE1.xDeviceTypen(52))) 'Zugtrittsleser o.ä. konfigurieren...
                        chkOnlineCardread(0).Visible = False
                        chkOnlineCardread(1).Visible = False
                        cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), DEVICE1.xDeviceTypen(52)) 'Zugangsleser o.ä. konfigurieren ...
                    Else
                        ixPrimaryKeysFound = False
                    End If

                ' Without ELSLINE_ONLINE2 and without an IP address, IRDongle2 is raised from 0 to
                ' 1 and saved to the ini file, so the change persists beyond this dialog. The
                ' check after it therefore sees IRDongle2 > 0 in that case.
                Case "21", "22", "40", "41", "42", "49", "4B", "4D", "4F"
                    If Not ELS_5.ELSLINE_ONLINE2 Then
                        If ar(6) = "" Then ' No IPPort
                            If DOMCOM1.IRDongle2 = 0 Then
                                DOMCOM1.IRDongle2 = 1
                                ELS_5.WriteIniString(ELS_5.ELS5_Inifile, "Settings", "DeviceXX_IRDongle", CStr(DOMCOM1.IRDongle2))
                            End If
                        End If
                    End If
                    If DOMCOM1.IRDongle2 > 0 And Not ELS_5.ELSLINE_ONLINE2 Then
                        If ar(6) = "" Then ' No IPPort
                            _TabX_Other.Text = ELS_5.RemoveShortCut(ELS_5.LG(1182)) 'Einstellungen über IR-Dongle
                            ' Icon 69 (BSL and ENiQ types) names xDeviceTypen(SP_E_IDX), virtual
                            ' devices name entry 66, and all others entry 73.
                            If xRownbr = 69 Then
                                lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1186), DATABASE.AddChr34(DEVICE1.xDeviceTypen(SP_E_IDX))) 'Zugtrittsleser / IO_BOX o.ä. konfigurieren...
                            ElseIf IsVirtualDevice Then
                                lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1186), DATABASE.AddChr34(DEVICE1.xDeviceTypen(66)))
                            Else
                                lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1186), DATABASE.AddChr34(DEVICE1.xDeviceTypen(73))) 'Zugtrittsleser o.ä. konfigurieren...
                            End If
                            chkOnlineCardread(0).Visible = False
                            chkOnlineCardread(1).Visible = False
                            If xRownbr = 69 Then
                                cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), DEVICE1.xDeviceTypen(SP_E_IDX)) 'IO_BOX / Leser o.ä. konfigurieren ...
                            ElseIf IsVirtualDevice Then
                                cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), DEVICE1.xDeviceTypen(66)) 'IO_BOX / Leser o.ä. konfigurieren ...
                            Else
                                cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), DEVICE1.xDeviceTypen(73))
                            End If
                        Else
                            ixPrimaryKeysFound = False
                        End If
                    Else
                        ixPrimaryKeysFound = False
                    End If

                Case "47" 'ENiQ-Zutrittsmanagement
                    If Not ELS_5.ELSLINE_ONLINE2 Then
                        If ar(6) = "" Then ' No IPPort
                            _TabX_Other.Text = ELS_5.LG(1743) 'Unterstützte Leser
                            lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1744), DATABASE.AddChr34(DEVICE1.xDeviceTypen(71))) 'Mit einem der folgenden Lesertypen kann er verwendet werden:
                            chkOnlineCardread(0).Visible = False
                            chkOnlineCardread(1).Visible = False
                            cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), DEVICE1.xDeviceTypen(71))
                        Else
                            ixPrimaryKeysFound = False
                        End If
                    Else
                        ixPrimaryKeysFound = False
                    End If

                ' Here xRownbr is overwritten with the effective type code converted by
                ' valHexStrI. That number indexes xDeviceTypen for the supported reader text.
                Case "26", "2D", "2E", "2F", "48", "50", "53", "58", "5C", "62", "6D", "71", "28", "29" ' BSP / ACM / ENiQ ACM
                    If Not ELS_5.ELSLINE_ONLINE2 Then
                        _TabX_Other.Text = ELS_5.LG(1743) 'Unterstützte Leser
                        xRownbr = ELS5_FCT.valHexStrI(_DeviceTyp2)
                        xText = DEVICE1.xDeviceTypen(xRownbr)
                        lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1760), DATABASE.AddChr34(xText))
                        chkOnlineCardread(0).Visible = False
                        chkOnlineCardread(1).Visible = False
                        cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), xText)
                    Else
                        ixPrimaryKeysFound = False
                    End If

                Case "24"
                    _TabX_Other.Text = ELS_5.LG(1745) 'Unterstützte Terminals:
                    xText = DEVICE1.xDeviceTypen(36)
                    lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1746), DATABASE.AddChr34(xText))
                    chkOnlineCardread(0).Visible = False
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), xText)

                Case "63"
                    _TabX_Other.Text = ELS_5.LG(1745) 'Unterstützte Terminals:
                    xText = DEVICE1.xDeviceTypen(99)
                    lblOnlineCardread.Text = USINGX.using1S(ELS_5.LG(1746), DATABASE.AddChr34(xText))
                    chkOnlineCardread(0).Visible = False
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = USINGX.using1S(ELS_5.LG(1185), xText)

                Case Else
                    ixPrimaryKeysFound = False
            End Select
        End If

        ' The outcome of the case above decides whether the "Other" tab is added.
        _TabX_Other.Tag = ELS5_FCT.CBoolToAbsS(ixPrimaryKeysFound)

        ' The configuration button on that tab also needs an active device, edit rights and a
        ' non-modem device.
        cmdConfigTTyp2.Enabled = ixPrimaryKeysFound And ActiveOnLoad And Not (SelectOnly Or deviceX.IsModemDevice)

        ' The switch tab and IO configuration apply to MFS, OEM, PTG, ACM and pro devices.
        ' cmdConfigSPS needs edit rights, write access and an active device, and without
        ' ELSLINE_ONLINE2 it also needs a non-modem device.
        If IsMfsDevice Or IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice Then
            cmdLoadSPS.Visible = ELS_5.UserIsDBA And (IsMfsDevice Or IsOemDevice Or IsAcmDevice) And CStr(Me.Tag) = "update"
            cmdConfigSPS.Enabled = Not (SelectOnly Or ELS_5.DEMO_VERSION)
            If cmdConfigSPS.Enabled Then cmdConfigSPS.Enabled = xWriteAllowed
            If cmdConfigSPS.Enabled Then
                If ELS_5.ELSLINE_ONLINE2 Then
                    cmdConfigSPS.Enabled = ActiveOnLoad
                Else
                    cmdConfigSPS.Enabled = ActiveOnLoad And Not deviceX.IsModemDevice
                End If
            End If
            ' PTG and pro devices show IO box captions and hide the SPS combo. The others keep the
            ' SPS combo, and the "3E"/"3F" types append the IO box text.
            If IsPtgDevice Then
                _TabX_Switch.Text = ELS_5.LG(494) 'IO_BOX
                lblEdit(FTKL_IDX).Visible = False
                cbSPSConfig.Visible = False
                cmdConfigSPS.Text = ELS_5.LG(494) & " -> " & DEVICE1.xDeviceTypen(DXT2_IDX)
            ElseIf IsProDevice Then
                _TabX_Switch.Text = ELS_5.LG(494) 'IO_BOX
                lblEdit(FTKL_IDX).Visible = False
                cbSPSConfig.Visible = False
                cmdConfigSPS.Text = ELS_5.LG(494) & " -> " & DEVICE1.xDeviceTypen(ELS5_FCT.valHexStrI(_DeviceTyp2))
            Else
                _TabX_Switch.Text = ELS_5.RemoveShortCut(ELS_5.LG(229))
                lblEdit(FTKL_IDX).Text = ELS_5.LG(212) & " :"
                lblEdit(FTKL_IDX).Visible = True
                cbSPSConfig.Visible = True
                cmdConfigSPS.Text = ELS_5.LG(246)
                If IsAcm3EDevice OrElse IsAcm3FDevice Then
                    _TabX_Switch.Text = _TabX_Switch.Text & " / " & ELS_5.LG(494) 'IO_BOX
                    cmdConfigSPS.Text = ELS_5.LG(212) & " -> " & DEVICE1.xDeviceTypen(ELS5_FCT.valHexStrI(ELS_5.device.DeviceTyp.Value))
                End If
            End If
            ' RFNM devices swap the switch tab for the RFNM tab. Its button caption depends on
            ' whether the real type is "2D".
            If IsAcmRFNM Then
                _TabX_Switch.Tag = "0"
                If ELS_5.device.DeviceTyp2.Value = "2D" Then
                    cmdRFIO2.Text = "ELS ACM RF NetManager V7/V8" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                Else
                    cmdRFIO2.Text = "ENiQ ACM RF NetManager" & vbNewLine & ELS_5.LG(494) & ": " & ELS_5.LG(1172)
                End If
                _TabX_RFNM.Text = ELS_5.LG(494) 'IO_BOX
                _TabX_RFNM.Tag = "1"
            Else
                _TabX_Switch.Tag = "1"
            End If
        Else
            _TabX_Switch.Tag = "0"
        End If

        ' The event group tab is left out for Zuo, reader and RFNM devices and under direct
        ' connect.
        ixPrimaryKeysFound = Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader Or IsAcmMFReader Or IsAcmRFNM)
        _TabX_EreigSP.Tag = ELS5_FCT.CBoolToAbsS(ixPrimaryKeysFound And Not ELS_5.directconnectF_active)

        ' Inactive OEM, BUT and ACM devices lose card reading. A type "08"/"09" handheld loses it
        ' when ar(DXS3_IDX) is 40 or more, for example 40 hides it and 39 keeps it.
        If (IsOemDevice Or IsButDevice Or IsAcmDevice) And Not ActiveOnLoad Then GetCardVisible = False
        If GetCardVisible Then
            If IsTyp08Hheld Then
                If ELS5_FCT.valI(ar(DXS3_IDX), False) >= 40 Then GetCardVisible = False
            End If
        End If
        cmdGetCard.Visible = GetCardVisible And Not ELS_5.DEMO_VERSION

        ' And binds tighter than Or, so the condition reads IsOemDevice Or (IsAcmDevice And Not
        ' IsAcm3FDevice). It also needs write access and update mode.
        ixPrimaryKeysFound = xWriteAllowed And
          (IsOemDevice Or IsAcmDevice And Not IsAcm3FDevice) And
        CStr(Me.Tag) = "update"

        cmdConfZMLE.Visible = ixPrimaryKeysFound
        If ixPrimaryKeysFound Then
            If IsAcmDevice Then
                cmdConfZMLE.Text = ELS_5.LG(1334) & " ..."
            Else
                cmdConfZMLE.Text = ELS_5.LG(1276) & " ..."
            End If
        ElseIf IsProBSDevice Then
            ixPrimaryKeysFound = xWriteAllowed And
              CStr(Me.Tag) = "update"

            cmdConfZMLE.Visible = ixPrimaryKeysFound
            If ixPrimaryKeysFound Then
                cmdConfZMLE.Text = ELS_5.LG(1368) & " ..."
            End If
        ElseIf IsAcmMFDevice Then
            ixPrimaryKeysFound = xWriteAllowed And
              CStr(Me.Tag) = "update"
            If ixPrimaryKeysFound Then
                ixPrimaryKeysFound = ELS_5.device.DeviceTyp2.Value <> "2F"
            End If
            cmdConfZMLE.Visible = ixPrimaryKeysFound
            If ixPrimaryKeysFound Then
                If IsAcmRFNM Then
                    cmdConfZMLE.Text = ELS_5.LG(195) & " ..."
                Else
                    cmdConfZMLE.Text = ELS_5.LG(1334) & " ..." 'Parameter Firmware ..."
                End If
            End If
        End If

        _TabX_IP.Text = ELS_5.LG(1296) 'Schnittstelle:
        Me.Refresh()

        ' DBA users see the type text followed by using2S of the " (#.#)" pattern with type code
        ' and serial. Other users see only the type text, under a different label.
        txtEdit(1).Text = ar(8)
        If ELS_5.UserIsDBA Then
            txtEdit(2).Text = ar(3) & USINGX.using2S(" (#.#)", ar(2), ar(4))
        Else
            lblEdit(2).Text = ELS_5.LG(256) & " :"
            txtEdit(2).Text = ar(3)
        End If
        ' ar(DXS1_IDX) holds bit flags. Checkbox n is checked when the value ANDed with xBit(n-1)
        ' times xBit(n-1) is non-zero.
        xRownbr = ELS5_FCT.valI(ar(DXS1_IDX), False)
        For xIdx = 1 To 4
            chkOnlineCardread(xIdx - 1).CheckState = ELS5_FCT.CCheckBoxState(ELS5_FCT.CBoolToAbsI((xRownbr And (ELS_5.xBit(xIdx - 1) * ELS_5.xBit(xIdx - 1))) > 0))
        Next xIdx
        '///--------///
        '///   P16   ///
        '///--------///
        If (_DeviceTyp = "16") Then
            ' For type "16", an empty DXC2 selects the default timings. Otherwise it must split
            ' into exactly two ";" parts, and any other split leaves both combos unchanged. Bit
            ' 128 of the flags drives the short-distance box, for example 129 And 128 = 128 checks
            ' it.
            If ar(DXC2_IDX) = "" Then
                ELS_5.Select_cb(cbGoTime, "6 " & ELS_5.SekPkt, 5)
                ELS_5.Select_cb(cbOutOfField, "1 " & ELS_5.SekPkt, 0)
            Else
                xParts = Split(ar(DXC2_IDX), ";", -1, CompareMethod.Text) ' in sek
                If UBound(xParts) = 1 Then
                    ELS_5.Select_cb(cbGoTime, xParts(0), 5)
                    ELS_5.Select_cb(cbOutOfField, xParts(1), 0)
                End If
            End If
            chkShortDistance.CheckState = ELS5_FCT.CCheckBoxState(ELS5_FCT.CBoolToAbsI((xRownbr And 128) = 128))
        End If

        ' The MTRA_IDX value is kept in the version field's Tag, not shown.
        txtEdit(3).Tag = ar(MTRA_IDX)
        txtEdit(5).Text = ar(6)
        txtEdit(6).Text = ar(7)

        ' IP values are stored as integers and shown in dotted form. ar is overwritten with
        ' the same dotted text, so ar and the boxes hold matching values.
        txtEdit(DXS3_IDX).Text = IPF.LongToIP(ELS5_FCT.valI(ar(DXI1_IDX), False))
        ar(DXI1_IDX) = txtEdit(DXS3_IDX).Text

        txtEdit(16).Text = IPF.LongToIP(ELS5_FCT.valI(ar(DXI2_IDX), False))
        ar(DXI2_IDX) = txtEdit(16).Text

        ' The subnet mask and gateway go to the shared device record in dotted form.
        ELS_5.device.IP_SubnetMask = txtEdit(DXS3_IDX).Text
        ELS_5.device.IP_Gateway = txtEdit(16).Text
        ' The module data and Protector key that the IP configuration (conf_ipF) works on.
        ELS_5.device.DallevexPara = ar(DXC3_IDX) : ELS_5.device.ProAESKey32 = ar(DXC1_IDX)

        ' Device data shorter than 14 characters clears the NetManager label. Longer data is
        ' described with the serial taken from characters 3 to 10.
        xDevData = ar(DXC3_IDX)

        If xDevData.Length < 14 Then
            lblEdit(39).Text = ""
        Else

            ' For MF devices the RF NetManager is found by kind ("2D" or "6D") and IP address, and
            ' its description and device count are looked up. Any lookup error aborts the dialog.
            If IsXxxMFDevice Then
                If MIFARE1.IsElsTWDevice(_DeviceTyp2, True) Then
                    xText = "ELS ACM RF NetManager V7/V8"
                    xAnd = "2D"
                Else
                    xText = "ENiQ ACM RF NetManager" 'MF Gerät
                    xAnd = "6D"
                End If
                xRownbr = AcmRFNM.Get_AcmRFNM_DeviceNr(xAnd, ar(6), xError)
                If xError Then GoTo update_unload_exit
                xAnd = AcmRFNM.Get_AcmRFNM_Description(xRownbr, xError)
                If xError Then GoTo update_unload_exit
                xCount = AcmRFNM.Get_AcmRFNM_DeviceCount(xRownbr, xError)
                If xError Then GoTo update_unload_exit
                xText = xText & vbNewLine & DATABASE.AddChr34(ELS5_FCT.StringMaxChars(xAnd, 40))
                xText = xText & vbNewLine & ELS_5.LG(290) & ": " & Mid(xDevData, 3, 8)
                xRownbr = ELS5_FCT.valI(ar(DXI3_IDX), False)
                ' A non-zero version value is turned into 8 characters by hex0. If those are
                ' "ABCDEFGH", the text becomes "A.B - CD.EF.GH".
                If xRownbr <> 0 Then
                    xAnd = ELS5_FCT.hex0(xRownbr, 8)
                    xText = xText & vbNewLine & ELS_5.LG(207) & ": " & Mid(xAnd, 1, 1) & "." & Mid(xAnd, 2, 1) & " - "
                    xText = xText & Mid(xAnd, 3, 2) & "." & Mid(xAnd, 5, 2) & "." & Mid(xAnd, 7, 2)
                End If
                xText = xText & vbNewLine & "(" & CStr(xCount) & " "
                ' A count of exactly 1 is worded with LG(720), and any other count with LG(67).
                If xCount = 1 Then
                    xText = xText & ELS_5.LG(720) 'Transponder
                Else
                    xText = xText & ELS_5.LG(67) 'AK
                End If
                xText = xText & ")"
            Else
                ' This single-line If chain picks "ELS RF NetManager" for online pro devices, the
                ' DOM ITT name for "3F", and "ELS NetManager" otherwise.
                If IsProOnline Then xText = "ELS RF NetManager" Else If IsAcm3FDevice Then xText = "DOM ITT (NetManager)" Else xText = "ELS NetManager"
                xText = xText & vbNewLine & ELS_5.LG(290) & ": " & Mid(ar(DXC3_IDX), 3, 8)
                xText = xText & vbNewLine & ELS_5.LG(207) & ": " & CStr(ELS5_FCT.valHexStrI(Mid(xDevData, FTKL_IDX, 2))) & "." & CStr(ELS5_FCT.valHexStrI(Mid(xDevData, DXS1_IDX, 2)))
                xRownbr = ELS5_FCT.valI(ar(DXI3_IDX), False)
                If xRownbr <> 0 Then
                    If Not IsAcm3FDevice Then
                        xAnd = ELS5_FCT.hex0(xRownbr, 8)
                        ' Mid assigned as a statement replaces characters 3-4 in place, so a "00"
                        ' there shows as "??".
                        If Mid(xAnd, 3, 2) = "00" Then Mid(xAnd, 3, 2) = "??"
                        xText = xText & vbNewLine & ELS_5.LG(1333) & ": "
                        ' A device data prefix of "C1" inserts "05", and any other prefix "01".
                        ' For "ABCDEFGH" the result is "ABCD", that code, and the value of "EFGH"
                        ' from valHexStrI padded by str0 to 5 places.
                        Select Case Mid(ar(DXC3_IDX), 1, 2)
                            Case "C1" ' TW4
                                xTW = "05" 'TW4
                            Case Else ' TW2
                                xTW = "01"
                        End Select
                        xText = xText & Mid(xAnd, 1, 4) & xTW & ELS5_FCT.str0(ELS5_FCT.valHexStrI(Mid(xAnd, 5, 4)), 5)
                    End If
                End If
            End If
            lblEdit(39).Text = xText
        End If
        ' RFNM devices put the same style of version text ("VA.B - CD.EF.GH") into the version
        ' field. This happens only when the device data length equals MTRA_IDX and the value is
        ' non-zero.
        If IsAcmRFNM Then
            If xDevData.Length = MTRA_IDX Then
                xRownbr = ELS5_FCT.valI(ar(DXI3_IDX), False)
                If xRownbr <> 0 Then
                    xAnd = ELS5_FCT.hex0(xRownbr, 8)
                    xText = "V" & Mid(xAnd, 1, 1) & "." & Mid(xAnd, 2, 1) & " - "
                    xText = xText & Mid(xAnd, 3, 2) & "." & Mid(xAnd, 5, 2) & "." & Mid(xAnd, 7, 2)
                    txtEdit(3).Text = xText
                End If
            End If
        End If

        ' MFS, OEM and ACM devices load their SPS configuration. All others reset SPS_ConfigNr to
        ' 0, and PTG and pro devices load their IO configuration instead.
        If IsMfsDevice Or IsOemDevice Or IsAcmDevice Then
            Get_SPS_Config()
        Else
            SPS_ConfigNr = 0
            If IsPtgDevice Then
                Get_PTG_IO_Config()
            ElseIf IsProDevice Then
                Get_PRO_IO_Config()
            End If
        End If

        ' Characters 1-5 of ar(SP_L_IDX) set the five event group boxes, and the fourth box is
        ' hidden for V10 devices. For ACM3 and pro devices, character 16 "0" or "F" shows picSF
        ' with one of two tooltips, and any other value hides it.
        picSF.Visible = False
        If Not deviceX.IsZuoDevice Then
            For xIdx = 1 To 5
                If xIdx = 4 Then
                    chkEventGroup(xIdx - 1).Visible = Not IsV10Device
                End If
                chkEventGroup(xIdx - 1).CheckState = ELS5_FCT.CCheckBoxState(ELS5_FCT.CBoolToAbsI(Mid(ar(SP_L_IDX), xIdx, 1) = "1"))
            Next xIdx
            If IsAcm3Device OrElse IsProDevice Then
                Select Case Mid(ar(SP_L_IDX), 16, 1)
                    Case "0"
                        picSF.Visible = True
                        ToolTip1.SetToolTip(Me.picSF, ELS5_FCT.TTText(ELS5_FCT.Format2(ELS_5.LG(1540), ELS_5.LG(1542))))
                    Case "F"
                        picSF.Visible = True
                        ToolTip1.SetToolTip(Me.picSF, ELS5_FCT.TTText(ELS5_FCT.Format2(ELS_5.LG(1540), ELS_5.LG(1541))))
                End Select
            End If
        End If
        ' ZuoDev.DeviceNr is cleared before the lookup, so the checks for a positive value below
        ' only see a partner set by Get_ZuoDevices.
        ZuoDev.DeviceNr = 0
        ' Zuo devices show the IP tab when an IP address is stored. Failing that, And binds
        ' tighter than Or, so the test reads IsTyp08Hheld Or (DisplayIPSettings And
        ' deviceX.IsModem).
        If deviceX.IsZuoDevice Then
            _TabX_IP.Tag = ELS5_FCT.CBoolToAbsS(ar(6) <> "")
            If CStr(_TabX_IP.Tag) <> "1" Then
                _TabX_IP.Tag = ELS5_FCT.CBoolToAbsS(IsTyp08Hheld Or _
                 DisplayIPSettings And deviceX.IsModem)
            End If

            '// Zuordnungen einlesen und anzeigen
            Get_Zugeordnete_Geraete(True)
            cbAK.Enabled = Not (ELS_5.DEMO_VERSION Or SelectOnly)
            cbHandheld.Enabled = False
            ' With assigned devices in the list, the mandant cannot change. The serial can be
            ' edited only while the device is inactive and has no assignments.
            cbMandant.Enabled = lstDevice.ListCount = 0
            EditSerialNrEnabled = Not ActiveOnLoad And lstDevice.ListCount = 0
        Else
            Get_ZuoDevices()
            ' Other devices allow the action combo when online or active, the partner is neither
            ' programmer nor modem, and the device is not a reader. Under direct connect the IP
            ' tab is dropped. Otherwise it shows when such a device has DisplayIPSettings or an IP
            ' address is stored.
            ixPrimaryKeysFound = ELS_5.ELSDB_ONLINE1 Or ActiveOnLoad
            If ixPrimaryKeysFound Then ixPrimaryKeysFound = Not (ZuoDev.IsProgramer Or ZuoDev.IsModem)
            If ixPrimaryKeysFound Then ixPrimaryKeysFound = Not (IsButlerReader Or IsAcmReader Or IsAcmMFReader)
            If ELS_5.directconnectF_active Then
                _TabX_IP.Tag = "0"
            Else
                _TabX_IP.Tag = ELS5_FCT.CBoolToAbsS((ixPrimaryKeysFound And DisplayIPSettings) Or ar(6) <> "")
            End If
            cbAK.Enabled = ixPrimaryKeysFound And Not SelectOnly
            ' The door button follows cbAK, and with ELSLINE_ONLINE2 it also needs an active
            ' device.
            EnableDoorButton = cbAK.Enabled
            If EnableDoorButton And ELS_5.ELSLINE_ONLINE2 Then EnableDoorButton = ActiveOnLoad

            ' The handheld combo is locked while the action combo is enabled for an active device,
            ' and in read-only mode. With the default version, serial editing also needs the first
            ' handheld item selected.
            cbHandheld.Enabled = Not ((cbAK.Enabled And ActiveOnLoad) Or SelectOnly)
            If ELS_5.DEFAULT_ELS_VERSION Then
                EditSerialNrEnabled = Not ActiveOnLoad And cbHandheld.SelectedIndex = 0
            Else
                EditSerialNrEnabled = Not ActiveOnLoad
            End If

            ' When the device has a mandant and the combo is still locked, a partner without a
            ' mandant unlocks it. Without a device mandant, an area or modem partner with a
            ' mandant unlocks it.
            If ELS_5.ShowMandant Then
                If DeviceMandant > 0 Then
                    If Not cbMandant.Enabled Then
                        If ZuoDev.DeviceNr > 0 Then
                            cbMandant.Enabled = ZuoDev.MandantNr = 0
                        End If
                    End If
                ElseIf ZuoDev.DeviceNr > 0 Then
                    If ZuoDev.IsArea Or ZuoDev.IsModem Then
                        cbMandant.Enabled = ZuoDev.MandantNr > 0
                    End If
                End If
            End If

        End If

        ' Direct connect always locks the action combo, and online pro devices show the door
        ' button only when the RF NetManager parameters are valid. Otherwise a locked combo is
        ' reopened for non-modem devices when USE_AREA_ZUO is on or the device is a reader.
        If Not SelectOnly Then
            If ELS_5.directconnectF_active Then
                cbAK.Enabled = False
                If IsProOnline Then cmdOpenDoor.Visible = RFNetManagerParaOk()
            Else
                If Not cbAK.Enabled Then
                    If Not deviceX.IsModemDevice Then
                        cbAK.Enabled = ELS_5.USE_AREA_ZUO Or IsButlerReader Or IsAcmReader Or IsAcmMFReader
                    End If
                End If
                ' An inactive pro device under ELSLINE_ONLINE2 keeps the action combo only when it
                ' is online with valid RF NetManager parameters. The same condition sets the door
                ' button for every pro device.
                If cbAK.Enabled And IsProDevice Then
                    If Not ActiveOnLoad Then
                        If ELS_5.ELSLINE_ONLINE2 Then
                            cbAK.Enabled = IsProOnline And RFNetManagerParaOk()
                        End If
                    End If
                    cmdOpenDoor.Visible = IsProOnline And RFNetManagerParaOk()
                End If
            End If
            If Not cbHandheld.Enabled Then cbHandheld.Enabled = ELS_5.USE_AREA_ZUO
        End If

        ' With USE_AREA_ZUO and a selected mandant, the handheld combo stays usable only for
        ' devices that have a mandant.
        If cbHandheld.Enabled Then
            If ELS_5.USE_AREA_ZUO Then
                If ELS_5.mandant.MandantSelected Then
                    cbHandheld.Enabled = DeviceMandant > 0
                End If
            End If
        End If

        ' Serial editing further needs a DBA user outside demo mode, an existing device and a
        ' non-PTG, non-RFNM device. The box then accepts exactly the 8-character hex input set up
        ' below, starting from the stored serial.
        If EditSerialNrEnabled Then
            EditSerialNrEnabled = ELS_5.UserIsDBA And Not (ELS_5.DEMO_VERSION Or _
              CStr(Me.Tag) = "insert" Or IsPtgDevice)

            If EditSerialNrEnabled Then
                If IsAcmRFNM Then
                    EditSerialNrEnabled = False
                Else
                    lblEdit(2).Text = ELS_5.LG(290) & " :"
                    txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                    txtEdit(2).ReadOnly = False
                    txtEdit(2).TabStop = True
                    txtEdit(2).MaxLength = 8
                    CType(txtEdit(2), cyvilor.ctrl_txt).HexLength = 8
                    txtEdit(2).Text = ar(4)
                    CType(txtEdit(2), cyvilor.ctrl_txt).KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcHex
                End If
            End If
        End If

        ' Enabled combos get the system colour &H80000005, and disabled ones the read-only colour.
        If cbAK.Enabled Then
            cbAK.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
        Else
            cbAK.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        End If

        If cbHandheld.Enabled Then
            cbHandheld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
        Else
            cbHandheld.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        End If

        ' Index 1 is chosen for an active device and 0 otherwise. Item 0's text was set by the
        ' ELSLINE_ONLINE2 step above.
        cbAK.SelectedIndex = Math.Abs(CInt(ActiveOnLoad))

        ' Modem devices show DXC2 as version text and DXT2 as date, except where the value is the
        ' literal "null" stored for new devices.
        If deviceX.IsModem Then
            If ar(DXC2_IDX) <> "null" Then txtEdit(3).Text = ar(DXC2_IDX)
            If ar(DXT2_IDX) <> "null" Then txtEdit(4).Text = DATABASE.DateTimeDbToGr(ar(DXT2_IDX))
        End If

        If DeviceHistoryOk Then
            lblEdit(2).ForeColor = System.Drawing.ColorTranslator.FromOle(&H800000)
        Else
            lblEdit(2).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012) 'vbMenuText
        End If

        ' The IP device list always starts with the "none" entry (ItemData 0). The next entries
        ' depend on type and use ItemData codes 1 to 7, and modem devices without an IP address
        ' get only the first entry.
        cbIPDevice.Items.Clear()
        cbIPDevice.Items.Add(New VB6.ListBoxItem("<" & ELS_5.LG(1297) & ">", 0)) '"kein Lesegerät"
        If Not deviceX.IsModemDevice Or ar(6) <> "" Then
            If IsTyp08Hheld Then
                cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS_5.LG(1298), 1)) '"GSM Netz"
            Else
                If Not deviceX.IsModem Then
                    If IsAcm3FDevice Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("DOM ITT (NetManager)", 2))
                    ElseIf IsAcm3Device Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("ELS NetManager", 2))  ' ELSLINE_CONE_NETMANAGER
                    ElseIf IsProMFOnline Then
                        Select Case _DeviceTyp2
                            Case "48", "28", "29" ' ELS ACM / ENiQ ACM
                                cbIPDevice.Items.Add(New VB6.ListBoxItem("ELS ACM RF NetManager V7/V8", 5))
                            Case Else
                                cbIPDevice.Items.Add(New VB6.ListBoxItem("ENiQ ACM RF NetManager", 5))
                        End Select
                    ElseIf IsAcmMFOnline Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS_5.LG(1596), 7))
                    ElseIf IsProOnline Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("ELS RF NetManager", 4))
                    Else
                        If Not IsPtgDevice And Not IsProDevice Then
                            cbIPDevice.Items.Add(New VB6.ListBoxItem("ELS NetManager", 2))  ' ELSLINE_CONE_NETMANAGER
                        End If
                        If Not IsProDevice Then cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS5_FCT.Format2(ELS_5.LG(231), "ELS NetManager"), 3))
                    End If
                End If
                If Not IsXxxMFDevice Then
                    If Not IsAcm3Device And Not IsProDevice Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS_5.LG(231), 1))
                    End If
                End If
            End If
        End If

        ' The stored code comes from DXS0. A code of 0 with an IP address present counts as 1.
        xRownbr = ELS5_FCT.valI(ar(DXS0_IDX), False)
        If xRownbr = 0 Then If ar(6) <> "" Then xRownbr = 1
        ' When the stored code matches a later entry, the list is cut down to "none" plus that
        ' entry, which is then selected. For example, with "none"(0), NetManager(2), item 3 and
        ' item 1, a stored 3 leaves "none" and item 3. A two-entry list just selects index 1.
        For xIdx = 0 To cbIPDevice.Items.Count - 1
            If VB6.GetItemData(cbIPDevice, xIdx) = xRownbr Then
                If xIdx = 0 Then
                    cbIPDevice.SelectedIndex = xIdx
                Else
                    If cbIPDevice.ListCount = 2 Then cbIPDevice.SelectedIndex = 1 : Exit For
                    xText = cbIPDevice.List(xIdx)
                    Do While cbIPDevice.ListCount > 1
                        cbIPDevice.Items.RemoveAt(1)
                    Loop
                    cbIPDevice.AddItem(xText, 1)
                    cbIPDevice.ItemData(1) = xRownbr
                    cbIPDevice.SelectedIndex = 1
                End If
                Exit For
            End If
        Next xIdx
        ' When no entry matched, "none" is selected. The combo's Tag keeps the selected index as
        ' text.
        If cbIPDevice.SelectedIndex = -1 Then cbIPDevice.SelectedIndex = 0
        cbIPDevice.Tag = CStr(cbIPDevice.SelectedIndex)

        '///--------///
        '///   Tabs   ///
        '///--------///
        On Error Resume Next 'prevent a bug
        ' All tab pages after the first are removed, and errors during removal are ignored. The
        ' pages are then added back in a fixed order, each only when its Tag is "1".
        Do While TabX.TabPages.Count > 1
            TabX.TabPages.RemoveAt(1)
        Loop
        On Error GoTo 0
        If CStr(_TabX_Hheld.Tag) = "1" Then TabX.TabPages.Add(_TabX_Hheld)
        If CStr(_TabX_Other.Tag) = "1" Then TabX.TabPages.Add(_TabX_Other)
        If CStr(_TabX_Switch.Tag) = "1" Then TabX.TabPages.Add(_TabX_Switch)
        If CStr(_TabX_RFNM.Tag) = "1" Then TabX.TabPages.Add(_TabX_RFNM)
        If CStr(_TabX_SPS.Tag) = "1" Then TabX.TabPages.Add(_TabX_SPS)
        If CStr(_TabX_EreigSP.Tag) = "1" Then TabX.TabPages.Add(_TabX_EreigSP)
        If CStr(_TabX_IP.Tag) = "1" Then TabX.TabPages.Add(_TabX_IP)
        If CStr(_TabX_Mndt.Tag) = "1" Then TabX.TabPages.Add(_TabX_Mndt)

        ' A new device opens on the Mandant tab when mandants are shown.
        If ELS_5.ShowMandant Then If CStr(Me.Tag) = "insert" Then TabX.SelectedTab = _TabX_Mndt
        ' Activating is cleared before the second assignment load and the direct call of the SPS
        ' combo handler below.
        Me.Activating = False
        If deviceX.IsZuoDevice And ELS_5.ShowMandant Then
            Get_Zugeordnete_Geraete(False)
        End If

        ' For MF devices and real type "47", the SPS combo handler runs once without a user
        ' change.
        If IsXxxMFDevice Or _DeviceTyp2 = "47" Then
            cbSPSConfig_SelectedIndexChanged(cbSPSConfig, New System.EventArgs)
        End If

        Me.MousePointer = 0

        ' A new programmer or reader device starts with action index 1.
        If CStr(Me.Tag) = "insert" Then
            If deviceX.IsProgramer Or IsButlerReader Or IsAcmReader Or IsAcmMFReader Then cbAK.SelectedIndex = 1 'Lesen
        End If

        ' Focus goes to txtEdit(1) when the number box is hidden, as for area devices, and to
        ' txtEdit(0) otherwise.
        xIdx = ELS5_FCT.CBoolToAbsI(Not txtEdit(0).Visible)
        ZuoDeviceCBEnabled = cbHandheld.Enabled
        ' HHELD_ACTION requests a one-time automatic card read or transponder program run. The
        ' matching click handler runs only when its button is visible and enabled, and the request
        ' is then always cleared.
        If DEVICE1.HHELD_ACTION = "ReadTrsp" Then
            If cmdGetCard.Visible Then
                If cmdGetCard.Enabled Then cmdGetCard_Click(cmdGetCard, New System.EventArgs)
            End If
        ElseIf DEVICE1.HHELD_ACTION = "WriteTrsp" Then
            If cmdTrsProg.Visible Then
                If cmdTrsProg.Enabled Then cmdTrsProg_Click(cmdGetCard, New System.EventArgs)
            End If
        End If
        DEVICE1.HHELD_ACTION = ""

        ELS5_FCT.xSetFocus(txtEdit(xIdx), False)
        ' A completed setup marks the unload mode as user-driven, while the abort path below marks
        ' it as cancelled.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser

        '//----------------------------------

        Exit Sub

' Every failed lookup jumps here. It releases fxValue, restores the cursor and clears Activating,
' so the abort leaves no setup state behind.
update_unload_exit:
        fxValue = Nothing
        Me.MousePointer = 0
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.Activating = False

    End Sub
#End Region

End Class
