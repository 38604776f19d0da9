' Handle_Devices carries out the device action chosen by IdxMode: inserting a device under the
' selected tree node, opening the option or edit dialog, deleting, connecting a modem, showing
' cards, reprogramming, reading events and direct connect. For an insert, the selected tree node's
' name is split with Tvlv_SplitX to get a parent id, and a list of quoted device-type codes is
' built from licence and mode flags before Insert_Device is called. Data moves through shared
' module-level values such as device, SelectedKey, the XXX_ flags and the dialog forms rather than
' through return values. Insert, options and delete first check user access through Check_Access;
' the other actions do not. Display_DeviceInactive guards reprogramming and reading and returns
' True whenever the action must stop.
Imports cyvilor
Partial Module DEVICE1

    ''' <summary>
    ''' IdxMode picks the action: 0 insert, 1 options or edit, 5 delete, 7 connect, 9 show cards, 10
    ''' reprogram, 11 read, 13 direct connect. Any other value falls through the Select and does
    ''' nothing.
    ''' </summary>
    Public Sub Handle_Devices(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim DeviceTreeidP As String
        Dim DeviceTyp As String = ""
        Dim DeviceTyp2 As String = ""
        Dim DeviceNrx As String
        Dim DeviceCaption As String
        Dim NoTreeSelection As Boolean
        ' Flag_INSERT is set only by the Insert_Device calls in the area-tree branch and in the
        ' USE_AREA_ZUO branches. Inserts from the normal-design branch leave it False, so the
        ' Mifare authentication prompt after the insert never runs for them.
        Dim Flag_INSERT As Boolean
        Dim Flag_TypemodeIndiziert As Boolean

        ' This is computed once before the Select, so every branch that adds code '42' sees the
        ' same value. With Boolean flags it is True when either mode is set.
        Flag_TypemodeIndiziert = PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT
        Select Case IdxMode
            Case 0  'INSERT
                If Not Check_Access(ZGR_GERAETE, ACCESS_INSERT) Then Exit Sub 'USER
                ' On an area tree, the second part of the node name is the parent. When that part
                ' is empty the device is inserted with no parent and the single code "FF".
                If IsAreaTv = True Then
                    DeviceTreeidP = Tvlv_SplitX(tv1.SelectedNode.Name, 2)
                    If DeviceTreeidP = "" Then
                        Insert_Device("", "FF")
                    Else   'AREA
                        DeviceTyp = ""
                        ' The list is built only from flags that are set. The first assignment
                        ' replaces DeviceTyp, so codes '11','12','13' always come first when
                        ' XXX_ELS_DEVICES is set. The same kind of list is written out again in
                        ' the USE_AREA_ZUO and X1/X0 branches, so a change here does not reach the
                        ' others.
                        If XXX_ELS_DEVICES = True Then DeviceTyp = "'11','12','13'"
                        If XXX_V10_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                        If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                        If XXX_BUT_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                        If XXX_PTG_DEVICES = True Then
                            DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                            DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                        End If
                        If XXX_ACM_DEVICES = True Then
                            ' Code '26' is offered only when entry 38 of xDeviceTypen is filled
                            ' in. The PRO block below applies the same test to entries 71, 72, 40,
                            ' 66 and 88.
                            If xDeviceTypen(38) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'26'")
                            DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                            If PRO_TRSMODE_INTELLIGENT = True Then
                                DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                ' Code '3F' is added for UserIsQuadalin without further checks.
                                ' Any other user needs all three of these: ELSLINE_ONLINE2 on, not
                                ' the runtime engine, and not SQLANY1201_OEM.
                                If UserIsQuadalin Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                Else
                                    If (ELSLINE_ONLINE2 = True) And IsRuntimeEngine = False And SQLANY1201_OEM = False Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                    End If
                                End If
                            End If
                        End If
                        If XXX_PRO_DEVICES = True Then
                            DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                            DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                            If xDeviceTypen(71) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'47'")
                            If xDeviceTypen(72) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'48'")
                            If xDeviceTypen(40) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'28'")
                            If xDeviceTypen(41) <> "" Then
                            End If
                            ' The nested single-line If adds '42' only when both hold: entry 66 of
                            ' xDeviceTypen is filled in and Flag_TypemodeIndiziert is True.
                            If xDeviceTypen(66) <> "" Then If Flag_TypemodeIndiziert = True Then DeviceTyp = AddByComma1(DeviceTyp, "'42'")
                            If xDeviceTypen(88) <> "" Then
                                DeviceTyp = AddByComma1(DeviceTyp, "'53'")
                                DeviceTyp = AddByComma1(DeviceTyp, "'58'")
                                DeviceTyp = AddByComma1(DeviceTyp, "'62'")
                                DeviceTyp = AddByComma1(DeviceTyp, "'71'")
                            End If
                        End If  'XXX_PRO_DEVICES

                        ' An empty list means that no licensed type fits this parent. The user
                        ' gets message LG(401), nothing is inserted, and Flag_INSERT stays False.
                        If DeviceTyp = "" Then
                            MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                        Else
                            Flag_INSERT = Insert_Device(DeviceTreeidP, DeviceTyp)
                        End If
                    End If
                Else
                    ' Outside the area tree, the first part of the node name chooses the branch,
                    ' for example "MX" for modems. The third part, read later, holds the modem or
                    ' handheld number.
                    DeviceTreeidP = Tvlv_SplitX(tv1.SelectedNode.Name, 1)
                    If USE_AREA_ZUO Then  'ZUG - DESIGN 
                        Select Case DeviceTreeidP
                            Case "MX"
                                DeviceTreeidP = Tvlv_SplitX(tv1.SelectedNode.Name, 3)
                                ' With no modem chosen, Get_ModemTypes returns the list and
                                ' reports through NoTreeSelection. A failed lookup leaves the sub
                                ' with nothing inserted.
                                If DeviceTreeidP = "" Then
                                    DeviceTyp = Get_ModemTypes(NoTreeSelection)
                                    If NoTreeSelection Then Exit Sub
                                    Insert_Device("", DeviceTyp)
                                Else
                                    ' Under a selected modem, only the five basic families are
                                    ' offered: ELS, V10, OEM, PTG ('18' only) and ACM ('32' only).
                                    DeviceTyp = ""
                                    If XXX_ELS_DEVICES = True Then DeviceTyp = "'11','12','13'"
                                    If XXX_V10_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                    If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                    If XXX_PTG_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    If XXX_ACM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                    Else
                                        Flag_INSERT = Insert_Device(DeviceTreeidP, DeviceTyp)
                                    End If
                                End If
                            ' Every non-"MX" first part lands here, and DeviceTreeidP keeps that
                            ' first part as the parent id passed to Insert_Device.
                            Case Else 'Area -mx
                                DeviceTyp = ""
                                If XXX_ELS_DEVICES = True Then DeviceTyp = "'11','12','13'"
                                If XXX_V10_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                If XXX_BUT_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                If XXX_PTG_DEVICES = True Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                                End If
                                If XXX_ACM_DEVICES = True Then
                                    If xDeviceTypen(38) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'26'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If PRO_TRSMODE_INTELLIGENT = True Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                        If UserIsQuadalin Then
                                            DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                        Else
                                            If (ELSLINE_ONLINE2 = True) And IsRuntimeEngine = False And SQLANY1201_OEM = False Then
                                                DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                            End If
                                        End If
                                    End If
                                End If
                                ' The PRO codes are left out only when the line is online and the
                                ' parent is "X1". For example, with ELSLINE_ONLINE2 True, a parent
                                ' "X1" gets no '49' or '21', while a parent "X0" still gets them.
                                If XXX_PRO_DEVICES = True And (Not (ELSLINE_ONLINE2 = True And DeviceTreeidP = "X1")) Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                                    If xDeviceTypen(71) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'47'")
                                    If xDeviceTypen(72) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'48'")
                                    If xDeviceTypen(40) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'28'")
                                    If xDeviceTypen(41) <> "" Then
                                    End If
                                    If xDeviceTypen(66) <> "" Then If Flag_TypemodeIndiziert = True Then DeviceTyp = AddByComma1(DeviceTyp, "'42'")
                                    If xDeviceTypen(88) <> "" Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'53'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'58'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'62'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'71'")
                                    End If
                                End If
                                If DeviceTyp = "" Then
                                    MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                Else
                                    Flag_INSERT = Insert_Device(DeviceTreeidP, DeviceTyp)
                                End If
                        End Select
                    Else 'TNORMAL-DESIGN          treeview: "ge" + xxx 
                        ' Normal design, where the tree names start with "ge". "HX" nodes are
                        ' handhelds, "MX" nodes are modems, and "X1"/"X0" nodes are line parents.
                        Select Case DeviceTreeidP
                            Case "HX"
                                DeviceNrx = Tvlv_SplitX(tv1.SelectedNode.Name, 3)
                                ' No handheld is selected, so handheld types themselves are
                                ' offered. Each family adds its base code through AddHk, and the
                                ' second code of each family is added only for UserIsQuadalin.
                                If DeviceNrx = "" Then
                                    DeviceTyp = ""
                                    If XXX_PG1_DEVICES = True Then
                                        DeviceTyp = AddHk("04")
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("05"))
                                    End If
                                    If XXX_V10_DEVICES = True Then
                                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("06"))
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("07"))
                                    End If
                                    If XXX_PDA_DEVICES = True Then
                                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("08"))
                                        If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("09"))
                                    End If
                                    If XXX_BUT_LESER = True Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("0E")) ' ELS 4 CRG 
                                    If XXX_ACM_LESER = True Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("31"))
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                    Else
                                        Insert_Device("", DeviceTyp)
                                    End If
                                Else
                                    ' With a handheld selected, its own type decides which devices
                                    ' may hang under it. Pairs "04"/"05" and "06"/"07" map to
                                    ' fixed lists, "08"/"09" get a list that depends on PDA
                                    ' version, and any other type only shows LG(401).
                                    DeviceTyp2 = Get_DeviceTyp(DeviceNrx, NoTreeSelection)    'Handgeraet
                                    If NoTreeSelection Then Exit Sub
                                    If (DeviceTyp2 = "04") Or (DeviceTyp2 = "05") Then
                                        Insert_Device(DeviceNrx, "'11','12','13'")
                                    Else
                                        If (DeviceTyp2 = "06") Or (DeviceTyp2 = "07") Then
                                            Insert_Device(DeviceNrx, "'14'")
                                        Else
                                            If (DeviceTyp2 = "08") Or (DeviceTyp2 = "09") Then
                                                DeviceTyp = ""
                                                ' Codes '11','12','13' need a PDA that passes
                                                ' IsPdaV21 and fails IsPdaV40. AndAlso skips the V40
                                                ' check when the V21 check is already False.
                                                If (IsPdaV21(DeviceNrx) = True) AndAlso (IsPdaV40(DeviceNrx) = False) Then
                                                    DeviceTyp = AddByComma1(DeviceTyp, "'11','12','13'")
                                                End If
                                                If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                                If XXX_BUT_DEVICES = True Then
                                                    ' For these PDAs '16' is blocked on V40 devices,
                                                    ' '32' needs V21, '49' needs V30, and '47' (plus
                                                    ' '42' under the indexed mode flag) needs V53.
                                                    If IsPdaV40(DeviceNrx) = False Then
                                                        DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                                    End If
                                                End If
                                                If XXX_ACM_DEVICES = True Then If IsPdaV21(DeviceNrx) = True Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                                If XXX_PRO_DEVICES = True Then
                                                    If IsPdaV30(DeviceNrx) = True Then
                                                        DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                                    End If
                                                    If IsPdaV53(DeviceNrx) = True Then  'PITS53
                                                        DeviceTyp = AddByComma1(DeviceTyp, "'47'")
                                                        If Flag_TypemodeIndiziert = True Then DeviceTyp = AddByComma1(DeviceTyp, "'42'")
                                                    End If
                                                End If
                                                If DeviceTyp = "" Then
                                                    MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                                Else

                                                    Insert_Device(DeviceNrx, DeviceTyp)
                                                End If
                                            Else
                                                MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                            End If
                                        End If
                                    End If
                                End If
                            ' This modem case matches the USE_AREA_ZUO "MX" case, but it does not
                            ' set Flag_INSERT, so no Mifare prompt follows.
                            Case "MX"
                                DeviceTreeidP = Tvlv_SplitX(tv1.SelectedNode.Name, 3)
                                If DeviceTreeidP = "" Then
                                    DeviceTyp = Get_ModemTypes(NoTreeSelection)
                                    If NoTreeSelection Then Exit Sub
                                    Insert_Device("", DeviceTyp)
                                Else
                                    DeviceTyp = ""
                                    If XXX_ELS_DEVICES = True Then DeviceTyp = "'11','12','13'"
                                    If XXX_V10_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                    If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                    If XXX_PTG_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    If XXX_ACM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If DeviceTyp = "" Then
                                        MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                    Else
                                        Insert_Device(DeviceTreeidP, DeviceTyp)
                                    End If
                                End If
                            ' Unlike the area lists, this list adds '26' without checking entry 38
                            ' of xDeviceTypen, and it skips the checks on entries 72, 40 and 41 in
                            ' the PRO block.
                            Case "X1", "X0"
                                DeviceTyp = ""
                                If XXX_ELS_DEVICES = True Then DeviceTyp = "'11','12','13'"
                                If XXX_V10_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'14'")
                                If XXX_OEM_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'15'")
                                If XXX_BUT_DEVICES = True Then DeviceTyp = AddByComma1(DeviceTyp, "'16'")
                                If XXX_PTG_DEVICES = True Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'18'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'3C'")
                                End If
                                If XXX_ACM_DEVICES = True Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'32'")
                                    If PRO_TRSMODE_INTELLIGENT = True Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'3E'")
                                        If UserIsQuadalin Then
                                            DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                        Else
                                            If (ELSLINE_ONLINE2 = True) And IsRuntimeEngine = False And SQLANY1201_OEM = False Then
                                                DeviceTyp = AddByComma1(DeviceTyp, "'3F'")
                                            End If
                                        End If
                                    End If
                                End If
                                ' Here DeviceTreeidP is exactly "X1" or "X0", so the online
                                ' exclusion removes the PRO codes only under "X1".
                                If XXX_PRO_DEVICES = True And (Not (ELSLINE_ONLINE2 = True And DeviceTreeidP = "X1")) Then
                                    DeviceTyp = AddByComma1(DeviceTyp, "'49'")
                                    DeviceTyp = AddByComma1(DeviceTyp, "'21'")
                                    If xDeviceTypen(71) <> "" Then DeviceTyp = AddByComma1(DeviceTyp, "'47'")
                                    If xDeviceTypen(66) <> "" Then If Flag_TypemodeIndiziert = True Then DeviceTyp = AddByComma1(DeviceTyp, "'42'")
                                    If xDeviceTypen(88) <> "" Then
                                        DeviceTyp = AddByComma1(DeviceTyp, "'53'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'58'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'62'")
                                        DeviceTyp = AddByComma1(DeviceTyp, "'71'")
                                    End If
                                End If
                                If DeviceTyp = "" Then
                                    MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                                Else
                                    Insert_Device(DeviceTreeidP, DeviceTyp)
                                End If
                            Case Else
                                ' Any other node inserts with an empty parent and an empty type
                                ' list, so the choice is left to Insert_Device.
                                Insert_Device("", "")
                        End Select
                    End If

                End If
                ' The follow-up reads the shared device record rather than a return value, so it
                ' depends on that record describing the device just inserted.
                If Flag_INSERT = True Then
                    If IsMifareDevice(device.DeviceTyp2.Value, False) Then
                        ' The Yes answer runs authentication and then always calls
                        ' PRO_SetSharedKey, even when authentication failed and LG(1189) was
                        ' shown.
                        If MsgBox1(using1S(LG(1185), Get_LeserName50(device.DeviceNr)) + ".?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                            Dim NoSharedKey As Boolean
                            If Handle_RF_DeviceAuthentication(device.DeviceTyp.Value, device.DeviceTyp2.Value, device.DeviceSNr.Value, device.DeviceDesc, False) = False Then
                                MsgBox1(LG(1189), MsgBoxStyle.Exclamation, "")
                            End If
                            PRO_SetSharedKey("", "", "", NoSharedKey, False, False)
                        End If
                    End If
                End If

            Case 1   'options
                If Not Check_Access(ZGR_GERAETE, ACCESS_SELECT) Then Exit Sub 'USER
                ' SelectedKey is module-level state. An empty key only beeps, "multiselect" opens
                ' the option dialog, and any other key is treated as a single device key.
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                    Case "multiselect"
                        ' The option dialog needs the database online and is refused in handheld
                        ' and area lists. The buzzer state is loaded into device first so the
                        ' dialog can show it, and a failed lookup stops before the dialog opens.
                        If ELSDB_ONLINE1 Then
                            If (IsHheldList = True) Or (IsAreaList = True) Then
                                MsgBox1(LG(153), MsgBoxStyle.Information, "")  'dev sel aendern '<DialogP> Multiselect-Geraete
                            Else
                                device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, NoTreeSelection)
                                If NoTreeSelection Then Exit Sub
                                optiondeviceF.ShowDialog()
                                DoEvents(False)
                                optiondeviceF.Unload()
                            End If
                        Else
                            MsgBox1(LG(297), MsgBoxStyle.Information, "")  'dev sel aendern '<DialogP> Multiselect-Geraete
                        End If

                    Case Else
                        ' In handheld or area lists, or with the database offline, Shift has no
                        ' effect and the code falls through to the normal edit dialog. Otherwise
                        ' Shift opens the option dialog and exits.
                        If ShiftPressed() Then
                            If (IsHheldList = True) Or (IsAreaList = True) Then
                            Else
                                If ELSDB_ONLINE1 Then
                                    device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, NoTreeSelection)
                                    If NoTreeSelection Then Exit Sub
                                    optiondeviceF.ShowDialog()
                                    DoEvents(False)
                                    optiondeviceF.Unload()
                                    Exit Sub
                                End If

                            End If
                        End If
                        ' Tag is set before the lookups, so it stays "update" even if one of them
                        ' exits early.
                        deviceF.Tag = "update"
                        ' Mid from position 6 drops the first five characters of the key. For
                        ' example, "abcde42" gives 42 through valI.
                        device.DeviceNr = valI(Mid(SelectedKey, 6), False)
                        ' The four lookups run in this order and fill the shared device record.
                        ' The dialog opens only if all four succeed, and fields filled before a
                        ' failed lookup keep their new values.
                        device.DeviceTyp.Value = Get_DeviceTyp(device.DeviceNr, NoTreeSelection)    'Handgeraet
                        If NoTreeSelection Then Exit Sub
                        device.DeviceTyp2.Value = Get_DeviceTyp2(device.DeviceNr, device.DeviceTyp.Value, NoTreeSelection) 'Leser
                        If NoTreeSelection Then Exit Sub
                        device.LineNr = Get_LineNr(device.DeviceNr, NoTreeSelection)
                        If NoTreeSelection Then Exit Sub
                        device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, NoTreeSelection)
                        If NoTreeSelection Then Exit Sub
                        deviceF.ShowDialog()
                        pause(100)

                End Select  'deviceNr
            Case 5  'DELETE
                If Not Check_Access(ZGR_GERAETE, ACCESS_DELETE) Then Exit Sub 'USER
                Delete_Devices_lv2(tv1, lv1, lv2)

            Case 7  'CONNECT
                ' In the modem list node, the modem number comes from the third part of the
                ' selected list item. Elsewhere it comes from the selected tree node, and valI
                ' converts it for Connect_Modem.
                If tv1.SelectedNode.Name = "tvlv-geraet_MX" Then
                    DeviceTreeidP = Tvlv_SplitX(lv1.SelectedItem.Name, 3)
                Else
                    DeviceTreeidP = Tvlv_SplitX(tv1.SelectedNode.Name, 3)
                End If
                Connect_Modem(valI(DeviceTreeidP, False))
            Case 9  'SHOW CARDS
                Dim DeviceNrList As String
                Dim NoDeviceSelected As Boolean
                Dim DeviceCount As Integer

                ' Build_DeviceNrX gathers the selected devices of lv2 and reports whether any were
                ' chosen. Execute_ShowCardsX receives the inverse of that flag.
                DeviceNrList = Build_DeviceNrX(lv2, NoDeviceSelected, DeviceCount)
                Execute_ShowCardsX(DeviceNrList, mandant.MandantSelected, mandant.MandantNr, Not NoDeviceSelected)

            Case 10  'GERAET NEU PROGRAMMIEREN
                If lv2.SelectedItem Is Nothing Then
                    BeepZ()
                Else
                    Dim DeviceKeyX As String
                    ' The key holds the type at characters 3–4 and the number from character 6 on.
                    ' For example, "ab12_34" gives type "12" and number "34".
                    DeviceKeyX = lv2.SelectedItem.Name
                    DeviceTyp2 = Mid(DeviceKeyX, 3, 2)
                    DeviceNrx = Mid(DeviceKeyX, 6)
                    DeviceCaption = "<" + lv2.SelectedItem.Text + ">"
                    ' Reprogramming is abandoned whenever Display_DeviceInactive returns True.
                    ' That covers both a device marked inactive and a failed status lookup.
                    If Display_DeviceInactive(DeviceNrx, DeviceTyp2) Then Exit Sub
                    Execute_Progdev(DeviceNrx, DeviceTyp2, DeviceCaption)
                End If
            Case 11  'GERAET LESEN
                If lv2.SelectedItem Is Nothing Then
                    BeepZ()
                Else
                    Dim DeviceKeyX As String
                    DeviceKeyX = lv2.SelectedItem.Name
                    DeviceTyp2 = Mid(DeviceKeyX, 3, 2)
                    DeviceNrx = Mid(DeviceKeyX, 6)
                    ' Events are read only after the same inactive check used for reprogramming.
                    If Display_DeviceInactive(DeviceNrx, DeviceTyp2) Then Exit Sub
                    Read_Events(DeviceNrx)
                End If
            Case 13  'DIREKTANSCHLUSS GERAET
                ' Direct connect needs a selected device and ELSLINE_ONLINE2. Either one missing
                ' only beeps.
                If ((lv2.SelectedItem Is Nothing) Or (ELSLINE_ONLINE2 = False)) Then
                    BeepZ()
                Else
                    DeviceNrx = Mid(lv2.SelectedItem.Name, 6)
                    ' The device number reaches directconnectF through its Tag. The main form is
                    ' hidden and the direct-connect form is shown without blocking, so this sub
                    ' returns at once.
                    directconnectF.Tag = DeviceNrx
                    els5F.Visible = False
                    directconnectF.Show()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns True, meaning stop, unless the status lookup succeeds with a nonzero status. A
    ''' status of 0 shows a message and returns True, and a failed lookup returns True without any
    ''' message.
    ''' </summary>
    Public Function Display_DeviceInactive(ByVal DeviceNrX As String, ByVal DeviceTypX As String) As Boolean
        Dim Status1 As Integer
        Dim DeviceTyp1, Msg1, DeviceDesc As String
        Dim NoTreeSelection As Boolean
        Display_DeviceInactive = True
        Status1 = Get_Device_Status(valI(DeviceNrX, False), NoTreeSelection)
        If NoTreeSelection = False Then
            If Status1 = 0 Then
                Msg1 = LG(269) + vbCrLf + vbCrLf    'geraet in reparatur
                ' The message is shown only if both description lookups succeed. If either fails,
                ' the result is still True but the user sees nothing.
                DeviceTyp1 = Get_DeviceTypDesc(DeviceTypX, NoTreeSelection)
                If NoTreeSelection = False Then
                    DeviceDesc = Get_DeviceDesc(DeviceNrX, NoTreeSelection)
                    If NoTreeSelection = False Then
                        ' The message is LG(269), a blank line, the type and description joined by
                        ' Format2, a new line, " -> " and then LG(248).
                        Msg1 = Msg1 + Format2(DeviceTyp1, DeviceDesc) + vbCrLf + " -> "
                        Msg1 = Msg1 + LG(248)                       'geraetetyp sequenzliste anzeigenX!
                        MsgBox1(Msg1, MsgBoxStyle.Exclamation, "")
                    End If
                End If
            Else
                Display_DeviceInactive = False
            End If
        End If
    End Function

End Module
