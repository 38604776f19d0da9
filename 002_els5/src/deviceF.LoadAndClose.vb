' Sets up and tears down a device settings form whose controls are reused each time it is shown.
' Load runs once per form lifetime, guarded by deviceF_loaded, which the Disposed handler resets.
' Load fills captions, tooltips, combo lists and layout offsets, and removes six tab pages.
' FormClosing puts the controls back into a neutral state for the next use: it re-enables the
' group marked by the &HC0FFFF back color, clears inputs, hides optional controls and trims the
' tabs. It can also refuse the close, and it starts the unload timer only when UnloadMode is
' ulUser.
Option Strict Off
Option Explicit On

Imports cyvilor
Imports calderio

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

    Private Sub deviceF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The flag is set before any setup, so a second Load event on the same instance returns at
        ' once and does not add duplicate combo items. It stays set until the Disposed handler
        ' clears it.
        If deviceF_loaded Then Exit Sub
        deviceF_loaded = True

        ' FormClosing starts the unload timer only for ulUser, so closes that happen while
        ' UnloadMode still holds ulLoading only reset the controls.
        UnloadMode = UnloadModeEnum.ulLoading

        CenterToParent()

        Me.Text = ELS5_INFO & LG(203)

        IPF = New IP_FCT 'IP-Funktionen

        ZuoDev = New ZuoDeviceType
        ZuoDev.Initialize()
        deviceX = New DeviceXType

        If directconnectF_active Then
            ' When directconnectF_active is set, the title built on the previous line is passed
            ' through Format2 together with LG(1281) instead of being shown as is.
            Me.Text = Format2(Me.Text, LG(1281))
        End If

        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"

        lblLastChanged.Text = ""
        'Log:
        lblEdit(0).Text = LG(204) & " :"
        lblEdit(1).Text = LG(120) & " :"
        'IP:
        lblEdit(2).Text = LG(205) & " :"
        ' The Tag keeps the bare caption so it can be put back later; FormClosing restores
        ' lblEdit(2).Text from this Tag when EditSerialNrEnabled is set.
        lblEdit(2).Tag = lblEdit(2).Text
        lblEdit(3).Text = LG(206) & " :"
        lblEdit(3).Tag = lblEdit(3).Text
        lblEdit(4).Text = ""
        lblEdit(5).Text = ""
        lblEdit(6).Text = "" 'Ersatz Seriennummer
        lblEdit(7).Text = ""

        'Frame 2:
        lblEdit(8).Text = LG(209) & " :" 'Devicetype Außenzone
        lblEdit(9).Text = LG(210) & " :" 'Devicetype Innenzone
        lblEdit(MTRA_IDX).Text = LG(211) & " :" 'Maximum transaction
        lblEdit(FTKL_IDX).Text = LG(212) & " :" 'Transaction class
        lblEdit(DXS0_IDX).Text = LG(213) & " :" 'Rechteinformation mit Anzeige für
        lblEdit(DXS1_IDX).Text = LG(214) & " :" 'Datenguardianzeit
        lblEdit(14).Text = LG(215) & " :" 'Relaisöffnungszeit / Beeperzeit
        lblEdit(DXS3_IDX).Text = LG(216) & " :" 'Batterielebensdauer
        ' As with lblEdit(2), the Tag holds the starting caption so code that changes the visible
        ' text can return to it.
        lblEdit(DXS3_IDX).Tag = lblEdit(DXS3_IDX).Text
        lblEdit(16).Text = LG(217) & " :" 'Mahnzeit nach Transponderzeit

        lblEdit(DXI1_IDX).Text = LG(218) & " :" 'Aussentaste für GO Taste des Lesers
        lblEdit(DXI2_IDX).Text = LG(219) & " :" 'Fenstertaste für NO Taste des Lesers
        lblEdit(DXI3_IDX).Text = LG(220) & " :" 'Mandantennummer ändern
        lblEdit(DXI3_IDX).Tag = lblEdit(DXI3_IDX).Text
        lblEdit(DXI4_IDX).Text = LG(221) & " :" 'Buzzer Monitoring
        lblEdit(DXD1_IDX).Text = LG(222) & " :" 'Abrufperiode der aktuellen Transpondersperrliste
        lblEdit(DXD2_IDX).Text = LG(223) & " :" 'Abrufperiode der Zylinder- und Systemdaten
        lblEdit(DXT1_IDX).Text = LG(224) & " :" 'Periodischer Zuordnungscheck
        lblEdit(DXT2_IDX).Text = LG(119) & " :" 'Reaction Time

        lblEdit(DXC1_IDX).Text = SekPkt
        lblEdit(DXC2_IDX).Text = SekPkt
        lblEdit(DXC3_IDX).Text = SekPkt
        lblEdit(DXC4_IDX).Text = SekPkt

        CB_BuzzerOn.Text = Translation.Translate("Buzzer activate") & " :"

        ToolTip1.SetToolTip(lblEdit(DXT2_IDX), TTText(LG(1174) & " - " & LG(119)))
        'Frame 1: 
        lblEdit(STAT_IDX).Text = Format2(leser, LG(226)) & " :" 'Status Türsignal:
        lblEdit(STAT_IDX).Tag = lblEdit(STAT_IDX).Text

        lblEdit(ZE_B_IDX).Text = LG(227) & " :" 'Ziffernblock

        ' txtEdit(8) to txtEdit(12) start disabled and get the &HC0FFFF back color that
        ' FormClosing also checks on txtEdit(1).
        For i As Short = 0S To 4S
            txtEdit(8 + i).Enabled = False
            txtEdit(8 + i).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        Next i

        lblEdit(Z_BD_IDX).Text = LG(981) & " :"

        ToolTip1.SetToolTip(txtEdit(DXS1_IDX), " " & LG(982) & " ")
        'Seriennummer Lesesicherung
        lblEdit(SP_L_IDX).Text = LG(983)
        ToolTip1.SetToolTip(cbALen, " " & LG(984) & " ")
        'Länge Seriennummer Lesesicherung
        ToolTip1.SetToolTip(cbILen, " " & LG(985) & " ")

        ' Both length combos get the numeric values of these index constants as entries, followed
        ' by the stepped range below, so their items are numbers stored as strings.
        cbALen.Items.Add(CStr(DXC3_IDX))
        cbILen.Items.Add(CStr(MTRA_IDX))
        cbILen.Items.Add(CStr(DXS0_IDX))
        cbILen.Items.Add(CStr(DXS3_IDX))
        cbILen.Items.Add(CStr(DXI1_IDX))
        cbILen.Items.Add(CStr(DXI4_IDX))
        cbILen.Items.Add(CStr(DXD2_IDX))
        cbILen.Items.Add(CStr(DXC1_IDX))
        cbILen.Items.Add(CStr(DXC3_IDX))

        ' Adds every fifth value from ZE_B_IDX up to 170 to both length combos, after the fixed
        ' entries above.
        For ix As Short = ZE_B_IDX To 170S Step 5S
            cbALen.Items.Add(CStr(ix))
            cbILen.Items.Add(CStr(ix))
        Next ix

        lblEdit(SP_E_IDX).Tag = LG(1190) 'needed in enter also
        lblEdit(SP_E_IDX).Text = CStr(lblEdit(SP_E_IDX).Tag) & " :"

        Call FEIERTAG1.Get_FTagKalender_cb(cbFTagKalender)

        ' The form grows by DXT2_IDX and TabX moves down by the same amount, so the added height
        ' opens a band above the tabs instead of cutting off their bottom edge.
        Me.Height = Me.Height + DXT2_IDX
        TabX.Top = TabX.Top + DXT2_IDX
        lblEdit(SP_E_IDX).Left = lblEdit(Z_BD_IDX).Left
        lblEdit(SP_E_IDX).Top = lblEdit(Z_BD_IDX).Top + DXT2_IDX
        lblEdit(SP_E_IDX).Width = lblEdit(Z_BD_IDX).Width
        lblEdit(SP_E_IDX).Height = ZE_B_IDX

        'TTyp2:
        cbFTagKalender.Left = txtEdit(DXS1_IDX).Left
        cbFTagKalender.Top = txtEdit(DXS1_IDX).Top + DXT2_IDX
        cbFTagKalender.Width = txtEdit(2).Width
        txtEdit(14).Left = cbFTagKalender.Left
        txtEdit(14).Top = cbFTagKalender.Top
        txtEdit(14).Width = txtEdit(2).Width
        txtEdit(14).Visible = False

        lblEdit(AEAM_IDX).Text = LG(1246) & " :" 'Anzahl Elemente in der Access List
        lblEdit(AEVO_IDX).Text = LG(1247) & " :" & vbCrLf & "(" & using1I(LG(1248), 1S) & ")" & Space(MTRA_IDX)

        ' Items start at 1, so SelectedIndex is one less than the number shown: index 0 is "1 "
        ' plus SekPkt.
        For ix As Short = 1S To DXC1_IDX
            cbGoTime.Items.Add(CStr(ix) & " " & SekPkt)
            cbOutOfField.Items.Add(CStr(ix) & " " & SekPkt)
        Next ix

        lblEdit(36).Tag = LG(1300) 'IP-Modus
        lblEdit(37).Tag = LG(1301) 'IP-Server
        lblEdit(38).Tag = LG(1302) 'IP-Port
        lblEdit(39).Tag = ""
        ' Each caption is built from its Tag plus " :", so code that changes the Tag can rebuild
        ' the same caption format.
        lblEdit(36).Text = CStr(lblEdit(36).Tag) & " :"
        lblEdit(37).Text = CStr(lblEdit(37).Tag) & " :"
        lblEdit(38).Text = CStr(lblEdit(38).Tag) & " :"
        lblEdit(39).Text = CStr(lblEdit(39).Tag)

        lblRFOnlineCards.Text = LG(1593)

        cmdConfigIPDevice.Text = LG(494) & " - " & LG(1299)
        chkRS232IPConfig.Tag = LG(494)
        ' The Tag keeps the text without the " >>> RS232" suffix, so the suffix can be dropped or
        ' added again from the Tag.
        chkRS232IPConfig.Text = CStr(chkRS232IPConfig.Tag) & " >>> RS232"

        Me._TabX_Prop.Text = RemoveShortCut(LG(228))
        Me._TabX_Hheld.Text = ""
        Me._TabX_Other.Text = ""
        Me._TabX_Switch.Text = RemoveShortCut(LG(229))
        Me._TabX_EreigSP.Text = RemoveShortCut(LG(230))
        Me._TabX_IP.Text = ""
        Me._TabX_Mndt.Text = RemoveShortCut(LG(232))

        ' Six pages are removed right after their captions are set. FormClosing later removes
        ' every page after the first, so each later use starts from one page and adds pages as
        ' needed.
        TabX.TabPages.Remove(_TabX_Mndt)
        TabX.TabPages.Remove(_TabX_IP)
        TabX.TabPages.Remove(_TabX_EreigSP)
        TabX.TabPages.Remove(_TabX_Switch)
        TabX.TabPages.Remove(_TabX_Other)
        TabX.TabPages.Remove(_TabX_Hheld)

        lblMasterCard.Text = MASTER_CARD
        lblMasterCard.Top = 4
        txtMasterCard.Top = 16
        cmdMasterCard.Top = 14

        lblOnlineCardread.Text = LG(792)   '"Online Cardread"
        lblOnlineCardread.Tag = lblOnlineCardread.Text
        For i As Short = 1S To 4S
            ' chkOnlineCardread is zero-based while xTransponderDesc is read with indexes 1 to 4,
            ' hence i - 1S on the control side.
            chkOnlineCardread(i - 1S).Text = STAMM1.xTransponderDesc(i)
            chkOnlineCardread(i - 1S).Tag = chkOnlineCardread(i - 1S).Text
        Next i

        lblOfficeZE.Text = Format2(LG(1556), LG(119)) & " :"
        lblOfficeZE.Top = txtOfficeZE.Top - 7
        lblOfficeZE.Height = ZE_B_IDX
        lblWaitTrsp2.Text = LG(1836) & " :"
        lblWaitTrsp2.Top = txtOfficeZE.Top
        lblWaitTrsp2.Left = txtOfficeZE.Left + txtOfficeZE.Width + DXI4_IDX
        ' s holds the range text shared by the label and the text box tooltip, so both show the
        ' same hint; it is then reused for the APDuration and APReset hints.
        Dim s As String = "10 " & LG(526) & " 240 "
        ToolTip1.SetToolTip(lblWaitTrsp2, TTText(LG(9) & " = " & s & LG(225)))

        txtWaitTrsp2.Top = txtOfficeZE.Top
        txtWaitTrsp2.Left = lblWaitTrsp2.Left + lblWaitTrsp2.Width + 2
        txtWaitTrsp2.Text = ""
        ToolTip1.SetToolTip(txtWaitTrsp2, TTText(LG(9) & " = " & s & LG(225)))

        lblAPDuration.Text = LG(1837) & " :"
        lblAPDuration.Top = txtOfficeZE.Top
        lblAPDuration.Left = txtOfficeZE.Left + txtOfficeZE.Width + DXI4_IDX
        s = "00:00 " & LG(526) & " 23:45 " & LG(1838) & vbCrLf & "(" & "00:00" & "=" & LG(1884) & ")" ' 00:00=deaktiviert, 24h am Tag aktiv
        ToolTip1.SetToolTip(lblAPDuration, TTText(LG(9) & " = " & s))

        txtAPDuration.Top = txtOfficeZE.Top
        txtAPDuration.Left = lblAPDuration.Left + lblAPDuration.Width + 2
        txtAPDuration.Text = ""
        ToolTip1.SetToolTip(txtAPDuration, TTText(LG(9) & " = " & s))

        lblAPReset.Text = LG(1839) & " :"
        ' The reset label and text box are stacked under the duration pair, and the label is
        ' aligned to the duration label's left edge.
        lblAPReset.Top = lblAPDuration.Top + lblAPDuration.Height + 4
        lblAPReset.Left = lblAPDuration.Left
        s = "00:00 " & LG(526) & " 23:45 " & LG(1840) & vbCrLf & "(" & "00:00" & "=" & LG(1885) & ")"
        ToolTip1.SetToolTip(lblAPReset, TTText(LG(9) & " = " & s))

        txtAPReset.Top = txtAPDuration.Top + txtAPDuration.Height
        txtAPReset.Left = txtAPDuration.Left
        txtAPReset.Text = ""
        ToolTip1.SetToolTip(txtAPReset, TTText(LG(9) & " = " & s))

        lblBattDepassiv.Text = ""
        lblBattDepassiv.Left = lblEdit(DXT1_IDX).Left
        lblBattDepassiv.Top = lblEdit(DXT1_IDX).Top
        ToolTip1.SetToolTip(lblBattDepassiv, TTText(LG(1551)))
        cbBattDepassiv.Left = txtEdit(FTKL_IDX).Left
        cbBattDepassiv.Top = txtEdit(FTKL_IDX).Top + 2S
        ' Entry 0 is "---" and entries 1 to 4 are "#1" to "#4", so a SelectedIndex of 1 to 4
        ' matches the number shown and 0 is the dash entry.
        cbBattDepassiv.Items.Add("---")
        cbBattDepassiv.Items.Add("#1")
        cbBattDepassiv.Items.Add("#2")
        cbBattDepassiv.Items.Add("#3")
        cbBattDepassiv.Items.Add("#4")

        chkEventGroup(0S).Text = LG(233)
        chkEventGroup(1S).Text = LG(234)
        chkEventGroup(2S).Text = LG(235)
        chkEventGroup(3S).Text = LG(236)
        chkEventGroup(4S).Text = LG(237)

        ' cbMandant is filled only when ShowMandant is set; otherwise it keeps whatever items it
        ' already has.
        If ShowMandant Then
            Call MANDANT1.Get_Mandanten_cb(-1, 0, cbMandant)
        End If
        ' txtEdit(0) to txtEdit(14) start empty; FormClosing clears the same range.
        For ix As Short = 0S To 14S
            txtEdit(ix).Text = ""
        Next ix
        lstDevice.Width = cbHandheld.Width
        tsmZuo_Insert.Text = RemoveShortCut(LG(DXD2_IDX))
        tsmZuo_Delete.Text = RemoveShortCut(LG(DXC3_IDX))

        ' These names are stored for the rest of the form to use; Load itself does not query them.
        xtable = "quadalin.Devices"
        xview = "quadalin.VDevices"
        ' cmdTrsProg stays hidden here, but its size and caption depend on
        ' PRO_TRSMODE_INTELLIGENT. In that mode it is 14 taller than cmdGetCard, sits 42 above it
        ' and has a two-line caption; otherwise it matches cmdGetCard's height and sits DXC4_IDX
        ' above it.
        With cmdTrsProg
            .Left = cmdGetCard.Left
            .Width = cmdGetCard.Width
            .Visible = False 'geht dann unten
            If PRO_TRSMODE_INTELLIGENT Then
                .Top = cmdGetCard.Top - 42S
                .Height = cmdGetCard.Height + 14
                Dim strx As String = LG(1383) & " ..." & vbCrLf    'Ablauf prüfen /Optimieren
                strx = strx & LG(1381) & " ..."
                .Text = strx
                strx = TTText(LG(1384))
                ToolTip1.SetToolTip(cmdTrsProg, strx)
            Else
                .Top = cmdGetCard.Top - DXC4_IDX
                .Height = cmdGetCard.Height   'Komp. Transp. programm.
                .Text = LG(1382) & " ..."
                ToolTip1.SetToolTip(cmdTrsProg, TTText(LG(1385)))
            End If
        End With

        cmdGetCard.Text = LG(242) & " ..." ' "Finden"
        cmdGetCard.Tag = cmdGetCard.Text
        cmdOpenDoor.Text = LG(238) '"Tür öffnen"
        cmdOpenDoor.Tag = cmdOpenDoor.Text

        cmdGetVersion.Text = ""
        cmdGetDateTime.Text = LG(240) '"Abfrage von Datum und Zeit"
        cmdSetDateTime.Text = LG(241) '"Setzen von Datum und Zeit"
        cmdConfZMLE.Text = ".........."
        cmdSetHhNull.Text = LG(243) & " ..." ' "Handheldliste initialisieren"
        cmdGetDevices.Text = LG(244) & " ..." '"Zylinder auslesen / Zuordnungen l"
        cmdLoadSPS.Text = LG(245) '"Off-line Zu- bzw. Umordnung"
        cmdConfigSPS.Text = LG(246) ' "Off-line Konfiguration"
        cmdConfigTTyp2.Text = LG(793) ' "Transpondertyp 2 konfigurieren"
        cmdConfigTTyp2.Tag = cmdConfigTTyp2.Text
        cmdOk.Text = LG(97) '"OK"
        cmdEsc.Text = LG(MTRA_IDX) '"Abbruch"
        cbAK.Items.Add(LG(248)) ' "Karten lesen für Unterstation"
        cbAK.Items.Add(LG(249)) ' "Karten lesen für Handheld"

        cbHandheld.Visible = False
        lstDevice.Visible = False
        'gSettings.INI:
        DisplayIPSettings = (SearchIniString(ELS5_Inifile, "Settings", Display_IPSettings, "@") = "1")
        If DisplayIPSettings = False Then DisplayIPSettings = ELSLINE_ONLINE2
        DeviceKomGeh = (SearchIniString(ELS5_Inifile, "Settings", "Device_KomGeh", "@") = "1")
        ' The KomGeh combo is filled when either the global KOMGEH switch or the INI setting is
        ' on, and the INI flag is passed along.
        If KOMGEH Or DeviceKomGeh Then
            Call DEVICE1.Get_KomGeh_cb(cbKomGeh, DeviceKomGeh)
        End If

        ' Read the same way as above: only "1" sets ButShortDistanceOk.
        ButShortDistanceOk = (SearchIniString(ELS5_Inifile, "Settings", Butler_ShortDistance, "@") = "1")
        '@ = 0 Default not visible

        RFIOImage = cmdRFIO.Image
        cmdRFIO.Text = ".........."

        ' cmdOk starts with the "ok" Tag; FormClosing sets the same Tag again when it unlocks the
        ' locked group.
        cmdOk.Tag = "ok"
        Me.HelpContextID = 4210
    End Sub

    Private Sub deviceF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Outside debug mode, a failing statement during the reset is skipped and the rest still
        ' runs. In debug mode errors are raised normally.
        If DO_DEBUGMODE = False Then On Error Resume Next

        ' While MousePointer is not 0, the close is cancelled with a beep and none of the reset
        ' below runs.
        If MousePointer <> 0 Then
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If

        ' Deactivating stays True for the whole reset and is set back to False just before the
        ' unload timer decision.
        Deactivating = True

        pic.Image = Nothing

        lblAction.Text = ""
        lblLastChanged.Text = ""

        ' txtEdit(1) is the marker for the whole locked group. When its back color is &HC0FFFF,
        ' the listed controls are re-enabled and given the &HF0FFFF or system window colors. If
        ' the color differs, this block is skipped.
        If System.Drawing.ColorTranslator.ToOle(txtEdit(1).BackColor) = &HC0FFFF Then
            txtEdit(1).Enabled = True
            txtEdit(7).Enabled = True
            txtEdit(5).Enabled = True
            txtEdit(6).Enabled = True
            txtEdit(DXS3_IDX).Enabled = True
            txtEdit(16).Enabled = True

            txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(7).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(5).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(6).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(DXS3_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(16).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)

            txtEdit(DXS1_IDX).Enabled = True
            cbALen.Enabled = False
            cbILen.Enabled = False

            txtEdit(DXS1_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            cbALen.BackColor = System.Drawing.SystemColors.Window
            cbILen.BackColor = System.Drawing.SystemColors.Window
            cbFTagKalender.BackColor = System.Drawing.SystemColors.Window
            lstDevice.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)

            chkLPMode.Enabled = True

            cbSPSConfig.Enabled = True
            cbSPSConfig.BackColor = System.Drawing.SystemColors.Window

            ' Zero-based checkbox array again, walked with i - 1S.
            For i As Short = 1S To 4S
                chkOnlineCardread(i - 1S).Enabled = True
                chkOnlineCardread(i - 1S).BackColor = System.Drawing.SystemColors.Control
            Next i

            cbGoTime.Enabled = True
            cbOutOfField.Enabled = True
            chkShortDistance.Enabled = True
            chkShortDistance.BackColor = System.Drawing.SystemColors.Control
            For i As Short = 0S To 4S
                chkEventGroup(i).Enabled = True
                chkEventGroup(i).BackColor = System.Drawing.SystemColors.Window
            Next i
            lstSpEreig.Enabled = True
            lstSpEreig.BackColor = System.Drawing.SystemColors.Window
            cmdConfigIPDevice.Enabled = True
            chkRS232IPConfig.Enabled = True
            cbIPDevice.BackColor = System.Drawing.SystemColors.Window
            cbIPDevice.Enabled = True


            cmdOk.Enabled = True
            cmdOk.Tag = "ok"
        End If
        ' Only the text of txtEdit(0) to txtEdit(14) is cleared; their enabled state is left to
        ' the block above.
        For i As Short = 0S To 14S
            txtEdit(i).Text = ""
        Next i
        cbALen.SelectedIndex = -1
        cbILen.SelectedIndex = -1
        lblEdit(SP_E_IDX).Visible = False
        cbFTagKalender.Enabled = True
        cbFTagKalender.SelectedIndex = -1
        cbFTagKalender.Visible = False
        txtEdit(14).Visible = False
        lstDevice.ToolTipText = ""
        ToolTip1.SetToolTip(lstDevice, "")
        lstDevice.ContextMenuStrip = Nothing
        cbAK.SelectedIndex = -1
        lblEdit(6).Text = ""
        lblEdit(7).Text = ""
        cbHandheld.Visible = False
        lstDevice.Visible = False
        cbMandant.SelectedIndex = -1
        cbHandheld.SelectedIndex = -1
        lstDevice.Clear()
        cmdOpenDoor.Visible = False
        cmdSetHhNull.Visible = False
        cmdTrsProg.Visible = False
        cmdGetCard.Visible = False
        ' GetCardVisible is set together with hiding cmdGetCard so the flag and the button agree.
        GetCardVisible = False
        cmdGetDevices.Visible = False
        cmdConfZMLE.Visible = False
        cmdLoadSPS.Visible = False

        For i As Short = 1S To 4S
            chkOnlineCardread(i - 1S).CheckState = System.Windows.Forms.CheckState.Unchecked
        Next i
        lblEdit(AEAM_IDX).Visible = False
        lblEdit(AEVO_IDX).Visible = False
        cbGoTime.Visible = False
        cbOutOfField.Visible = False
        cbGoTime.SelectedIndex = -1
        cbOutOfField.SelectedIndex = -1
        cbBattDepassiv.SelectedIndex = -1
        For i As Short = 1S To 5S
            chkEventGroup(i - 1S).CheckState = System.Windows.Forms.CheckState.Unchecked
        Next i
        lstSpEreig.Items.Clear()
        cbMandant.Enabled = True
        ' Always removing index 1 works because the later pages move down after each removal; for
        ' example, with four pages the loop runs three times and leaves only the first page.
        Do While TabX.TabPages.Count > 1S
            TabX.TabPages.RemoveAt(1S)
        Loop
        ' When serial number editing is enabled, txtEdit(2) goes back to its read-only hex form.
        ' Its label text comes from the Tag saved in Load.
        If EditSerialNrEnabled Then
            lblEdit(2).Text = CStr(lblEdit(2).Tag)
            txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtEdit(2).ReadOnly = True
            txtEdit(2).TabStop = False
            txtEdit(2).MaxLength = 0
            _txtEdit_2.HexLength = 0
            _txtEdit_2.KeyCheck = ctrl_txt.KeyCheckEnum.kcHex
        End If
        ar = Nothing
        OemReadTrsMsgDone = False
        cmdConfZMLE.Text = ".........."

        chkLPMode.Visible = False

        cmdRFIO.Visible = False
        picSF.Visible = False
        lblOfficeZE.Visible = False
        txtOfficeZE.Visible = False
        txtOfficeZE.Text = ""
        lblBattDepassiv.Visible = False
        cbBattDepassiv.Visible = False
        cbBattDepassiv.SelectedIndex = -1

        Deactivating = False

        ' The unload timer starts only for a user-initiated unload. Other closes leave the form
        ' reset but do not start the timer.
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If

    End Sub

    Private Sub deviceF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the Load handler of the next instance run its setup instead of
        ' exiting at the guard.
        deviceF_loaded = False
    End Sub

End Class
