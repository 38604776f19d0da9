' Loads a device's I/O configuration and its handheld assignments into this form's controls, and
' keeps the form's command buttons in step with the current state. Get_PRO_IO_Config reads the
' shared ar array, extra device data and database fields. It fills cbSPSConfig and related fields,
' rewrites ar entries as fixed-width hex, stores each control's loaded value in its Tag, and
' finally hands ar(16) and ar(DXI4_IDX) to SPS1. Get_ZuoDevices and Get_Zugeordnete_Geraete fill
' cbHandheld and lstDevice through HANDHELD1, the latter also filling hhDev and HhDevCnt.
' Buttons_Enable works out button states from a link flag, Me.Tag, cbAK and user rights, and the
' cbAK and cbHandheld handlers each reset the other's selection.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

    'Raute
    '################################################################################

    'Mandanten in Gerätezugriffsrecht und Zuordnungen:
    '################################################################################

    Public WithEvents lblBattDepassiv As System.Windows.Forms.Label
    ''' <summary>
    ''' Hidden by default in Get_PRO_IO_Config and shown only when the DXOD_S1 value is loaded; its
    ''' ListIndex at load time is kept in Tag, so a hidden box stores "-1".
    ''' </summary>
    Public WithEvents cbBattDepassiv As cyvilor.ctrl_cb

    ''' <summary>
    ''' Runs top to bottom with one shared flag, remember: it is set when a DXOD_S2 value is loaded,
    ''' cleared for some device types, and then decides which cbSPSConfig items exist and whether
    ''' the OfficeZE fields appear. Database errors (rc) end the method early, which skips the later
    ''' Tag assignments and the SPS1 call.
    ''' </summary>
    Private Sub Get_PRO_IO_Config()
        '-----------------------------------------------------------------------
        'ProBS - OfficeServer - Config bestimmen
        '-----------------------------------------------------------------------
        Dim b, remember, rc As Boolean
        ' AA is reused: first as the DXOD_S2/DXOD_S1 value, later as a SQL where clause.
        Dim AA, B_Tmp, DX_S3 As String
        Dim WertI1, WertI2, WertHex As Integer
        Dim S2_Val As Integer
        Dim n As Integer

        lblOfficeZE.Visible = False
        txtOfficeZE.Visible = False
        txtOfficeZE.Text = ""

        DX_S3 = ar(DXS3_IDX)

        ' WertI1 is compared with index constants below (SP_E_IDX, MTRA_IDX, DXC1_IDX) to switch
        ' features on or off.
        WertI1 = valI(DX_S3, True)
        'wenn BSL und S3 ab ES-Parameter -> S2 im DXOD - Tabelle
        If IsBslDevice AndAlso WertI1 >= SP_E_IDX Then
            AA = ""
            ' "32" is passed as the default. On success the value must lie strictly between 0 and
            ' SP_L_IDX; for example "0" fails S2_Val > 0 and the field shows "32".
            If Get_DeviceOtherData(device.DeviceNr, 200, "DXOD_S2", AA, "32") Then
                S2_Val = valI(AA, False)
                If S2_Val > 0 And S2_Val < SP_L_IDX Then
                    txtOfficeZE.Text = S2_Val
                Else
                    txtOfficeZE.Text = "32"
                End If

                ' In select-only mode the field is shown read-only with a different back colour.
                If SelectOnly Then
                    txtOfficeZE.Enabled = False
                    txtOfficeZE.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                Else
                    txtOfficeZE.Enabled = True
                    txtOfficeZE.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                End If
                ' Marks that an OfficeZE value was loaded; later this unlocks the extra list
                ' entries and the visibility of the OfficeZE fields.
                remember = True
            End If
        End If

        'Marki AcmMF - S2 = SphS3 - Zeitwert
        If IsXxxMFDevice OrElse _DeviceTyp2 = "47" Then
            B_Tmp = ""
            ' Same load and range check as the block above; a device that matches both conditions
            ' gets the value from this second read.
            If Get_DeviceOtherData(device.DeviceNr, 200, "DXOD_S2", B_Tmp, "32") Then
                S2_Val = valI(B_Tmp, False)
                If S2_Val > 0 And S2_Val < SP_L_IDX Then
                    txtOfficeZE.Text = S2_Val
                Else
                    txtOfficeZE.Text = "32"
                End If

                If SelectOnly Then
                    txtOfficeZE.Enabled = False
                    txtOfficeZE.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                Else
                    txtOfficeZE.Enabled = True
                    txtOfficeZE.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                End If
                remember = True
            End If
        End If

        ' The Tag keeps the value as it was at load time, next to the editable Text.
        txtOfficeZE.Tag = txtOfficeZE.Text

        '#######################################################################
        'Generell für beide : "FTKL"-Meldung
        lblEdit.Item(FTKL_IDX).Text = LG(1172) & " :"
        lblEdit.Item(FTKL_IDX).Visible = True

        ' The list is rebuilt on every call, and its item order matters because the ListIndex
        ' values chosen further down index into it.
        cbSPSConfig.Items.Clear()
        cbSPSConfig.Items.Add((LG(1175)))


        ' For these device types remember is cleared, so none of the remember-dependent items are
        ' added and cases 3–6 below fall back to index 0.
        If (_DeviceTyp2 = "47" AndAlso WertI1 < MTRA_IDX) OrElse _DeviceTyp2 = "2F" Then
            remember = False
        Else
            'Nur wenn S3 >= 0 (=OfficeServer nicht inaktiv)
            cbSPSConfig.Items.Add((LG(1447)))
        End If

        'Nur bei BSL und Charly ohne Marki
        If IsProBSDevice AndAlso Not IsXxxMFDevice Then
            cbSPSConfig.Items.Add((LG(1448)))
        End If

        If remember Then
            If IsBslDevice OrElse _DeviceTyp2 = "47" Then
                ' BSL and type 47 get two separate entries (-1 and -2), while the other branch
                ' adds one combined "-1/2" entry plus an EA entry.
                cbSPSConfig.Items.Add(AddHdLR(Format2(LG(1556), LG(1557) & "-1")))
                cbSPSConfig.Items.Add(AddHdLR(Format2(LG(1556), LG(1557) & "-2")))
            Else
                If _DeviceTyp2 <> "2F" Then
                    'Netzgerät = OS Ausgang 11
                    cbSPSConfig.Items.Add((AddHdLR(LG(1556)) & " - " & LG(1557) & "-1/2"))
                End If
                'OS SPS - EA CCs
                cbSPSConfig.Items.Add((LG(1173) & " - " & LG(1583)))

                'ProMF - OS SPS7
                If IsAcmMFDevice Then
                    Select Case _DeviceTyp
                        Case "26" : b = Not PRO_TRSMODE_INTELLIGENT
                        Case "42" : b = _DeviceTyp2 = "26"
                        Case Else : b = False
                    End Select
                    If b Then

                        ' Counts type-"25" rows for this device with LeserIdx 1, 2 or 3; the extra
                        ' entry is added only when exactly one such row exists.
                        AA = WhereDeviceNr(device.DeviceNr) & " and DeviceTyp=" & AddHk("25")
                        AA = AA & " and LeserIdx in (1,2,3)"
                        n = Get_Count("quadalin.Device_OtherData", AA, 0, rc)
                        ' On a query error the method leaves here, before cbSPSConfig is made
                        ' visible and before any Tags are set.
                        If rc Then
                            Exit Sub
                        End If
                        If n = 1 Then
                            cbSPSConfig.Items.Add((LG(1448)))
                        End If

                    End If
                End If
            End If

        End If

        cbSPSConfig.Visible = True

        ' An empty DXI4 becomes "00000000"; otherwise it is rewritten through hex0 with width 8,
        ' so the two-character fields read with Mid below (positions 1 and 7) sit at fixed
        ' offsets.
        If ar(DXI4_IDX).Length = 0 Then
            ar(DXI4_IDX) = "00000000"
        Else
            WertI2 = valI(ar(DXI4_IDX), True)
            ar(DXI4_IDX) = hex0(WertI2, 8)
        End If

        'Standard/ProBS : WertHex = 2 od. 5/6
        'OfficeServer: 1-6
        WertHex = valHexStrI(Mid(ar(DXI4_IDX), 1, 2))
        ' Maps the first byte to a list position. 3 and 5 both select index 2, and 4 and 6 both
        ' select index 3 (e.g. 6 − 3 = 3), but only when remember is set. 7 selects index 4 only
        ' if the list holds exactly 5 items. Everything else selects 0.
        Select Case WertHex
            Case 1
                cbSPSConfig.ListIndex = 1
            Case 2
                If IsProBSDevice Then
                    cbSPSConfig.ListIndex = 2
                Else
                    cbSPSConfig.ListIndex = 0
                End If
            Case 3, 4
                If remember Then
                    lblOfficeZE.Visible = True
                    txtOfficeZE.Visible = True
                    cbSPSConfig.ListIndex = WertHex - 1
                Else
                    cbSPSConfig.ListIndex = 0
                End If
            Case 5, 6
                If remember Then
                    lblOfficeZE.Visible = True
                    txtOfficeZE.Visible = True
                    cbSPSConfig.ListIndex = WertHex - 3
                Else
                    cbSPSConfig.ListIndex = 0
                End If
            Case 7
                If cbSPSConfig.ListCount = 5 Then
                    cbSPSConfig.ListIndex = WertHex - 3
                Else
                    cbSPSConfig.ListIndex = 0
                End If

            Case Else
                cbSPSConfig.ListIndex = 0
        End Select

        ' The Tag records the chosen index, except that a value of 7 that fell back to index 0 is
        ' stored as "4", so Tag and the visible index differ in that case.
        cbSPSConfig.Tag = CStr(cbSPSConfig.ListIndex)
        If WertHex = 7 AndAlso cbSPSConfig.ListIndex = 0 Then
            cbSPSConfig.Tag = "4"
        End If


        '#######################################################################
        '#### APB -RESET + DURATION (Marki)
        '#######################################################################
        Dim wt2, arT As String
        ' Defaults used when the device is not XxxMF or no stored value is found.
        wt2 = "1414"
        arT = "0408"
        If IsXxxMFDevice Then
            lblWaitTrsp2.Visible = False
            txtWaitTrsp2.Visible = False
            txtWaitTrsp2.Text = ""
            lblAPDuration.Visible = False
            txtAPDuration.Visible = False
            txtAPDuration.Text = ""
            lblAPReset.Visible = False
            txtAPReset.Visible = False
            txtAPReset.Text = ""

            ' DX_S6 im Anlagedatensatz der Leser = WT2
            ' DX_S7 im Anlagedatensatz der Leser = AP-Parameter - DUR/RST-Times

            Select Case WertHex
                ' Modes 1 and 5 read DX_S6 from Devices; a non-zero value replaces wt2 as four hex
                ' digits.
                Case 1, 5
                    Dim ResultI As Integer
                    ResultI = Get_Result("quadalin.Devices", "DX_S6", WhereDeviceNr(device.DeviceNr), rc)
                    If rc Then
                        Exit Sub
                    End If
                    If ResultI <> 0 Then
                        wt2 = hex0(ResultI, 4)
                    End If
                ' Mode 7 reads DX_S7; an empty field keeps the default arT.
                Case 7
                    B_Tmp = Get_Field("quadalin.Devices", "DX_S7", WhereDeviceNr(device.DeviceNr), rc, False)
                    If rc Then
                        Exit Sub
                    End If
                    If B_Tmp <> "" Then
                        arT = hex0(valI(B_Tmp, False), 4)
                    End If
            End Select
        End If
        '##########################################################################

        txtWaitTrsp2.Tag = wt2
        ' arT holds two two-character parts: the first goes to the duration Tag, the second to the
        ' reset Tag.
        txtAPDuration.Tag = Mid(arT, 1, 2)
        txtAPReset.Tag = Mid(arT, 3, 2)


        'LP-Mode ab VO_V5 und WT2 ab I12:
        If IsXxxMFDevice Then
            ' For XxxMF devices the LP-mode box is shown only while list index 2 is selected at
            ' load time.
            chkLPMode.Visible = cbSPSConfig.ListIndex = 2
        Else

            'WE(7/I3) - Mode :
            chkLPMode.Visible = _DeviceTyp2 <> "47"

        End If

        ' LP mode counts as on when characters 7–8 of the normalised DXI4 string are "02".
        chkLPMode.Checked = Mid(ar(DXI4_IDX), 7, 2) = "02"
        chkLPMode.Tag = CStr(CBoolToAbsI(chkLPMode.Checked) * 2)

        'PulseDuration
        If Len(ar(16)) = 0 Then
            ar(16) = "0500"
        Else
            WertI2 = valI(ar(16), True)
            ar(16) = hex0(WertI2, 4)
        End If
        '#####################

        lblBattDepassiv.Visible = False
        cbBattDepassiv.Visible = False
        cbBattDepassiv.SelectedIndex = -1
        ' Battery depassivation is offered only in edit mode, only for device types other than
        ' BSL, XxxMF and 47, and only when WertI1 reaches DXC1_IDX.
        If Not (SelectOnly OrElse (IsBslDevice Or IsXxxMFDevice OrElse _DeviceTyp2 = "47")) AndAlso WertI1 >= DXC1_IDX Then
            AA = ""
            If Get_DeviceOtherData(device.DeviceNr, 200, "DXOD_S1", AA, "0") Then
                S2_Val = valI(AA, False)
                ' Stored values 0..3 map to list positions 1..4 (e.g. "2" → 3); any other value,
                ' such as "7", selects position 0.
                If S2_Val >= 0 AndAlso S2_Val <= 3 Then
                    cbBattDepassiv.SelectedIndex = S2_Val + 1
                Else
                    cbBattDepassiv.SelectedIndex = 0
                End If
                lblBattDepassiv.Visible = True
                cbBattDepassiv.Visible = True

            End If
        End If
        cbBattDepassiv.Tag = CStr(cbBattDepassiv.ListIndex)

        ' Called last, so SPS1 receives element 16 and DXI4 already normalised above.
        SPS1.Get_PRO_IO_Config_deviceF(IsProBSDevice, ar(16), ar(DXI4_IDX))

    End Sub

    ''' <summary>
    ''' Loads the device's assignment record into ZuoDev, chooses the quoted type-code list for the
    ''' device kind, and fills cbHandheld with matching devices of the selected mandant; a failed
    ''' load leaves cbHandheld untouched.
    ''' </summary>
    Private Sub Get_ZuoDevices()

        '####################################################################

        Dim TypList As String
        Dim rc As Boolean

        Call HANDHELD1.Get_Device_Zuordnung(device.DeviceNr, ZuoDev, rc)
        If rc Then Exit Sub

        '# Zuord gibt es nur für Hh-Geräte, zum Parametrieren
        If deviceX.IsModemDevice Then
            ' TypList is a list of quoted type codes. The modem check wins over USE_AREA_ZUO, and
            ' among device types the first match wins.
            TypList = "'0A','0B'"
        Else

            ' ELS_5.USE_AREA_ZUO = True
            ' -> Hhs parametieren TreibParameters auch HInter- Pförner- etc
            ' Also dazu gegeben und
            ' nur lesen über Hh-Display später in Geräteparameters A2, 82 etc
            ' ist auch nicht schlimm. Geht halt immer nur über Hayndler Datenbank
            ' Ich find es viel wichtiger das man gleich in Treiberparameters erkennt
            ' ob Hand einem Hhtypen zugeordent ist oder einen Hiontertür Devicetypen
            ' ohne Zuordnung ist vielleicht/keine Ahnung doofer

            If ELS_5.USE_AREA_ZUO Then
                ' With area assignment the single code "FF" is used, wrapped by AddHk.
                TypList = AddHk("FF")
            Else
                If IsV10Device Then
                    TypList = "'06','07'"
                ElseIf IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice Then
                    TypList = "'08','09'"
                ElseIf IsPtgDevice Then
                    TypList = "''"
                Else
                    TypList = "'04','05'"
                End If
            End If
        End If

        '############################################################################

        Call HANDHELD1.Get_ZuoDevs_cb(MANDANT1.Get_MandantNr_cb(cbMandant), DeviceMandant, ZuoDev.DeviceNr, TypList, cbHandheld)


    End Sub

    ''' <summary>
    ''' Fills lstDevice with the devices assigned to this device and writes a count message under
    ''' label 7. During activation the mandant is 0 and the label's current text is saved in its Tag
    ''' as the fixed prefix, so later calls replace the message instead of appending to it again.
    ''' </summary>
    Private Sub Get_Zugeordnete_Geraete(ByVal BuildHhDev As Boolean)
        '#####################################################################
        ' Parameter  : BuildHhDev - sind die Geräte-Ids für das Back-Refresh
        '              notwendig bzw gewünscht

        'zugeortnete Geräte ermitteln
        'Sind nach Create device id von den angehängten Geräten für
        'RefreshDevices in Cancelclick notwendig

        Dim Msg As String
        Dim MandantNr As Integer


        If Activating Then
            MandantNr = 0
            lblEdit.Item(7).Tag = lblEdit.Item(7).Text
        Else
            MandantNr = MANDANT1.Get_MandantNr_cb(cbMandant)
        End If


        'Alle zugeordneten Geräte ihrem Handleser zuordnen
        Call HANDHELD1.Get_Zuo_Devices_lstM(MandantNr, device.DeviceNr, lstDevice)

        ' When BuildHhDev is False, HhDevCnt and hhDev keep the values from an earlier call, and
        ' the message below uses that older count.
        If BuildHhDev Then
            'Bei edit OP  od. zumindest Editierer
            HhDevCnt = lstDevice.ListCount
            'Wir brauchen später die Ids der Geräten die bereits über Zuordungstabelle angehängt sind
            'UpdateDevice dió  wird als Array gebildet
            If HhDevCnt > 0 Then
                ' ReDim to ListCount gives indices 0..ListCount; slot 0 stays unused. With 3 list
                ' items, hhDev(1..3) receive ItemData(0..2).
                ReDim hhDev(lstDevice.ListCount)
                Dim i As Integer
                For i = 1 To HhDevCnt
                    'Array zu durchlaufen ist 0 basiert
                    hhDev(i) = lstDevice.ItemData(i - 1)
                Next i
            End If
        End If

        ' Exactly one device gets the singular text; any other count, including 0, gets the
        ' formatted plural. For programmers, more than 125 devices adds a further line.
        If HhDevCnt = 1 Then
            Msg = LG(953)
        Else
            Msg = using1I(LG(954), HhDevCnt)
            If HhDevCnt > 125 AndAlso deviceX.IsProgramer Then
                'NUR_DK_PER_PRODRUCKEN
                Msg = Msg & vbCrLf & LG(955)
            End If
        End If
        lblEdit.Item(7).Text = lblEdit.Item(7).Tag & vbCrLf & Msg

    End Sub

    ''' <summary>
    ''' xbool is narrowed step by step (loaded values match ar, update mode, not demo or
    ''' select-only, cbAK index 1), while LinkOk keeps the caller's original flag for the buttons
    ''' that need only the link.
    ''' </summary>
    Private Sub Buttons_Enable(ByVal xbool As Boolean, ByVal IncludeCmdOk As Boolean, ByVal IncludeCmdGetCard As Boolean)
        '###################################################################
        'Parameter IncludeCmdGetCard : Get_Card ist im edit/update-Mode nach
        '                              GSCBs anzuzeigen, im in GetCard geht sie in
        '                              Paras nicht mehr!

        Dim i As Short
        Dim IsEnabled, LinkOk As Boolean

        LinkOk = xbool
        If xbool Then
            'Nur getV möglich, wenn min. FWV und vorherige Form fertig geladen ist
            xbool = txtEdit.Item(5).Text = ar(6) And txtEdit.Item(6).Text = ar(7)
            If xbool Then
                xbool = CStr(Me.Tag) = "update" And Not (DEMO_VERSION Or SelectOnly)
            End If
            If xbool Then
                'getversion ist beim update-Deviceparameters nur in Online-Modi od. ohne Handleser-Kommunikation möglich
                'und nur wenn kein Deviceweite Online/Remote Kommunikation aktiviert
                xbool = (cbAK.SelectedIndex = 1)
                ' IsEnabled is set only when cbAK is not at index 1; it later serves as the
                ' fallback for cmdGetVersion.
                If Not xbool Then IsEnabled = ELSLINE_ONLINE2 And deviceX.IsModemDevice
            End If
        End If
        cmdOpenDoor.Enabled = xbool And EnableDoorButton

        cmdGetVersion.Enabled = xbool
        If Not cmdGetVersion.Enabled Then
            'Userbuttons, losgelöst von update aber mit FW-VerleichIP
            If LinkOk Then cmdGetVersion.Enabled = IsEnabled
        End If

        cmdGetDateTime.Enabled = xbool
        cmdSetDateTime.Enabled = xbool
        cmdConfZMLE.Enabled = LinkOk
        cmdLoadSPS.Enabled = LinkOk

        If GetCardVisible Then
            cmdGetCard.Enabled = False

            ' And binds tighter than Or, so this reads as (not select-only and LinkOk) or not
            ' IncludeCmdGetCard.
            If Not (SelectOnly) AndAlso LinkOk Or Not IncludeCmdGetCard Then

                'Getcard ist nicht bei edit-Mode
                For i = 0 To 4
                    If My.Forms.els5F(My.Forms.els5F.mStamm_Typen.Item(i)) Then
                        If My.Forms.els5F.mStamm_Typen.Item(i).Enabled Then
                            ' Checks only the first five master types; the first one with insert
                            ' rights decides the button state and ends the loop.
                            If (USER1.ZUGRIFFSRECHT(MTRA_IDX + i) And ACCESS_INSERT) > 0 Then
                                '########################################################################
                                'wenn LinkOk, versteckt -> IncludeCmdGetCard = False
                                If deviceX.IsProgramer Or IsButlerReader Or IsOemDevice Or IsButDevice Then
                                    cmdGetCard.Enabled = False
                                Else
                                    If IsAcmReader OrElse IsAcmMFReader OrElse IsAcmDevice OrElse IsProDevice Then
                                        ' For these devices the button follows cbAK (off at index
                                        ' 0); for the rest it is switched on only when xbool
                                        ' holds, otherwise it stays off.
                                        cmdGetCard.Enabled = Not (cbAK.SelectedIndex = 0)
                                    ElseIf xbool Then
                                        cmdGetCard.Enabled = True
                                    End If
                                End If
                                Exit For
                            End If
                        End If
                    End If
                Next i
            End If

        End If
        cmdTrsProg.Enabled = LinkOk

        'GetDevices:
        cmdGetDevices.Enabled = LinkOk And (USER1.ZUGRIFFSRECHT(ZGR_GERAETE) And ACCESS_INSERT) > 0
        cmdSetHhNull.Enabled = LinkOk

        ' In online mode both config buttons also need ActiveOnLoad; otherwise modem devices are
        ' excluded.
        If ELSLINE_ONLINE2 Then
            cmdConfigTTyp2.Enabled = LinkOk And ActiveOnLoad
        Else
            cmdConfigTTyp2.Enabled = LinkOk And Not deviceX.IsModemDevice
        End If
        If ELSLINE_ONLINE2 Then
            cmdConfigSPS.Enabled = LinkOk And ActiveOnLoad
        Else
            cmdConfigSPS.Enabled = LinkOk And Not deviceX.IsModemDevice
        End If

        If IncludeCmdOk Then
            ' cmdOk changes only when asked to, and additionally requires its Tag to be "ok".
            cmdOk.Enabled = xbool And CStr(cmdOk.Tag) = "ok"
        End If


    End Sub

#Region "Eventroutinen"


    ''' <summary>
    ''' Selecting index 1 resets the handheld choice to 0 unless area assignment is used, then
    ''' refreshes the buttons without touching cmdOk or cmdGetCard.
    ''' </summary>
    Private Sub cbAK_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbAK.SelectedIndexChanged
        If cbHandheld.Visible Then
            If (cbAK.SelectedIndex = 1) AndAlso Not USE_AREA_ZUO AndAlso cbHandheld.SelectedIndex <> 0 Then
                cbHandheld.SelectedIndex = 0
            End If
        End If

        Buttons_Enable(True, False, False)
        'gleich setzen
        If Not (Activating Or Deactivating) Then
            ' The IP configuration controls are not changed while the form is activating or
            ' deactivating.
            cmdConfigIPDevice.Enabled = ActiveOnLoad And cbAK.SelectedIndex = 1
            chkRS232IPConfig.Enabled = cmdConfigIPDevice.Enabled AndAlso Not IsAcm3FDevice
        End If
    End Sub

    ''' <summary>
    ''' Delete without Shift, Ctrl or Alt clears the selection, leaving no length chosen.
    ''' </summary>
    Private Sub cbALen_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cbALen.KeyDown
        If cbALen.Enabled Then
            If Not (e.Shift Or e.Control Or e.Alt) Then
                If e.KeyCode = System.Windows.Forms.Keys.Delete Then
                    cbALen.SelectedIndex = -1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picking a handheld outside activation resets cbAK to 0 when DEFAULT_ELS_VERSION is set;
    ''' together with the cbAK handler, the two selections exclude each other.
    ''' </summary>
    Private Sub cbHandheld_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbHandheld.SelectedIndexChanged
        'RFSS
        If Not (Activating Or Deactivating) AndAlso cbHandheld.SelectedIndex > 0 AndAlso cbAK.SelectedIndex <> 0 AndAlso DEFAULT_ELS_VERSION Then
            cbAK.SelectedIndex = 0
        End If
    End Sub

    Private Sub cbILen_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cbILen.KeyDown
        If cbILen.Enabled Then
            If Not (e.Shift Or e.Control Or e.Alt) Then
                If e.KeyCode = System.Windows.Forms.Keys.Delete Then
                    cbILen.SelectedIndex = -1
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Validates element lengths by the DXS0 mode: mode 4 needs DXC3 of length 46 and DXC1 of
    ''' length SP_L_IDX; modes 5/6 need 74; modes 7/8 need MTRA_IDX. Any other mode leaves the
    ''' Select without a Return, so the function returns False.
    ''' </summary>
    Private Function RFNetManagerParaOk() As Boolean
        If ar(DXS0_IDX) = "4" Then

            If ar(DXC3_IDX).Length = 46 AndAlso ar(DXC1_IDX).Length = SP_L_IDX Then
                Return True
            Else
                Return False
            End If

        Else

            Select Case ar(DXS0_IDX)
                Case "5", "6"
                    If ar(DXC3_IDX).Length = 74 Then
                        Return True
                    Else
                        Return False
                    End If 'Len

                Case "7", "8"
                    If ar(DXC3_IDX).Length = MTRA_IDX Then
                        Return True
                    Else
                        Return False
                    End If 'Len

            End Select


        End If
    End Function


    ''' <summary>
    ''' Returns the item data of the selection only when an entry past index 0 is chosen; otherwise
    ''' the function returns the Integer default 0.
    ''' </summary>
    Private Function cbIPDeviceItemData() As Integer
        If cbIPDevice.SelectedIndex > 0 Then
            Return valI(CStr(VB6.GetItemData(cbIPDevice, cbIPDevice.SelectedIndex)), False)
        End If
    End Function
#End Region

End Class
