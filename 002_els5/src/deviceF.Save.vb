Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "cmd - Button routines"

    Private Sub cmdOkX_Click(Optional ByVal closeForm As Boolean = True)
        ' deviceF:CmdOk_Click legt das X_Device neu an bzw. aktualisiert es
        Dim zuoDeviceNr, zuoMndtNr, intDeletedZuo, intMasterID As Integer
        Dim intDxI1, intDxI2, intDoubleIpDevice, intKomGehNr, intOldLineNr, intDoubleIpType, intGruppe As Integer
        Dim flgDevSNR, flgDcCm2, bolDoSpsUpdate, flgDxC2, flgSPS_EreignL, flgSPS_Ereignis As Boolean
        Dim flgMandant, bolCheckSetRFOnlineCardIdx, bolChgMndtRechte, bolNoMndtRechte As Boolean
        Dim bolNoRecsel, bolMndtInserted, bolTaggedError, bolFullRefresh, bolCanceledbyUser As Boolean
        Dim bolChangeLineNR, bolSetDxS3, bolSetDxI2, bolChangeLineNR_ToOnline, flgMasterKarte As Boolean
        Dim intVirtualDevice As Integer
        Dim bolVarConfigError As Boolean
        Dim nDevice As Integer
        Dim bolChkOnlineLine As Boolean
        Dim lvItem1 As ListViewItem = Nothing
        Dim lvItem2 As ListViewItem = Nothing
        Dim tvNode As TreeNode
        Dim zuoDevType As CONSTS.DeviceType
        zuoDevType.Initialize()
        Dim strSqlSet, strLeserNeu, strStatement, strTMP1, strEreignis, strMsg, strListIndex As String
        Dim strLv2Idx, strSql1, strFound, strTestExistsChanges, strTyp2Old, strTyp2New, strText As String
        Dim strIpAddr As String = ""
        Dim strDxC2 As String = ""
        Dim strEreigLogs As String = ""
        Dim strTaggedDevices As String = ""
        Dim intPort, intHhIdx, anzahl1, anzahl2, nMandOther, intMandant, intTaggedDevs As Integer
        Dim intJournalMandant, intDevTyp2New, intLineNr, intFTidx, intDevTyp2Old, intIPidx As Integer
        Dim bolIstBereitsDazugehoerendesDev, flgLeserName, flgDevDesc As Boolean
        Dim strNewDevTyp As String = ""
        Dim flgMod_typeNew, flgAK, flgAU, flgZuoDev, bolTcpAddrChnged, bolTcpPortChnged As Boolean
        Dim flgBuzzerAct, bolIsMaster, bolIsDeviceList, flgFTagNr, flgDevIntSta As Boolean
        Dim bolIPdevTypeHasDXS3, bolLineChkResult, bolIPdevTypeHasDXI2, bolIPdevTypeHasDXI1, bolChkIPidx As Boolean
        Dim bolPortOk, bolSaved As Boolean

        ' PreSet Checks
        strTMP1 = CheckSql(txtEdit(1).Text, True)
        txtEdit(1).Text = strTMP1
        strTMP1 = CheckSql(txtEdit(5).Text, True)
        txtEdit(5).Text = strTMP1
        strTMP1 = CheckSql(txtEdit(DXS3_IDX).Text, True)
        txtEdit(DXS3_IDX).Text = strTMP1
        strTMP1 = CheckSql(txtEdit(16).Text, True)
        txtEdit(16).Text = strTMP1
        strTMP1 = CheckSql(txtEdit(7).Text, True)
        If EXTERN_KOMGEH And Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader) AndAlso strTMP1 <> "" Then
            strTMP1 = CStr(valI(strTMP1, False))
        End If
        txtEdit(7).Text = strTMP1
        strTMP1 = txtEdit(1).Text
        If strTMP1 = "" Then
            BeepZ()
            xSetFocus(txtEdit(1), False)
            GoTo CloseDialog
        End If
        If EditSerialNrEnabled Then
            '#16852
            strTMP1 = Trim(CheckSql(txtEdit(2).Text, True))
            If strTMP1 = "" Then
                BeepZ()
                xSetFocus(txtEdit(2), False)
                GoTo CloseDialog
            End If
            'full String_with 0
            txtEdit(2).Text = str0S(strTMP1, 8)
        End If
        MousePointer = MousePointerConstants.vbHourglass
        If EditSerialNrEnabled Then
            strTMP1 = txtEdit(2).Text
            flgDevSNR = (strTMP1 <> ar(4))
        End If
        If flgDevSNR Then
            strFound = Get_Field(xtable, "DeviceSerienNr", _
                                "where DeviceTyp='" & ar(2) & _
                                "' and DeviceSerienNr='" & strTMP1 & _
                                "'", bolTaggedError, False)
            If bolTaggedError Then
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            If strFound = strTMP1 Then
                strTMP1 = LG(290) & ": " & strFound
                MsgBox1(USINGX.using1S(LG(178), strTMP1), MsgBoxStyle.Information, "")
                xSetFocus(txtEdit(2), False)
                MousePointer = MousePointerConstants.vbDefault
                Exit Sub
            End If
            If PRO_TRSMODE_INTELLIGENT Then
                ' #27954 neue Seriennr dürfen auch nicht gleich sein
                If device.DeviceTyp.Value = "42" Then
                    strFound = Get_Field(xtable, "DeviceSerienNr", _
                                        "where DeviceTyp='47' and DeviceSerienNr='" & strTMP1 & "'", _
                                        bolTaggedError, False)
                    If bolTaggedError Then
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                    If strFound = strTMP1 Then
                        strTMP1 = LG(290) & ": " & strFound
                        MsgBox1(USINGX.using1S(LG(178), strTMP1), MsgBoxStyle.Information, "")
                        xSetFocus(txtEdit(2), False)
                        MousePointer = MousePointerConstants.vbDefault
                        Exit Sub
                    End If
                ElseIf device.DeviceTyp.Value = "47" AndAlso DEVICE1.VirtualDeviceExists(device.DeviceTyp2.Value, strTMP1, intVirtualDevice, bolTaggedError) Then
                    strFound = strTMP1
                    strTMP1 = LG(290) & ": " & strFound
                    MsgBox1(USINGX.using1S(LG(178), strTMP1), MsgBoxStyle.Information, "")
                    xSetFocus(txtEdit(2), False)
                    MousePointer = MousePointerConstants.vbDefault
                    Exit Sub
                End If
            End If
        End If
        strTMP1 = txtEdit(7).Text
        flgLeserName = (strTMP1 <> ar(5))
        If flgLeserName AndAlso strTMP1 <> "" Then
            strSql1 = Get_Field(xtable, "LeserNr", "where LeserNr='" & strTMP1 & "'", bolTaggedError, False)
            If bolTaggedError Then
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            If strSql1 = strTMP1 Then
                TabX.SelectedTab = _TabX_Prop
                strTMP1 = LG(226) & ": " & strSql1
                MsgBox1(USINGX.using1S(LG(178), strTMP1), MsgBoxStyle.Information, "")
                xSetFocus(txtEdit(7), False)
                MousePointer = MousePointerConstants.vbDefault
                Exit Sub
            End If
        End If
        '+--------------------------------------------------------------------------+
        '| [M A S T E R K A R T E N - ZUORDNUNG]                                    |
        '+--------------------------------------------------------------------------+
        Select Case device.DeviceTyp2.Value
            Case "48", "28", "50", "53", "58", "5C", "71", "26", "2E", "2F", "2D"
                If device.DeviceTyp2.Value = "48" Or device.DeviceTyp2.Value = "28" Then
                    MIFARE1.CheckMasterkartForRFNetManagerClientDevice(txtEdit(5).Text, txtMasterCard, lblMasterCard)
                End If
                If txtMasterCard.Text <> CStr(txtMasterCard.Tag) Then
                    'Änderungen wurden vorgenommen!
                    flgMasterKarte = True
                ElseIf txtMasterCard.Text = "" Then
                    Select Case MASTERCARD1.Get_MasterCardCount() 'Anzahl zugeordneter Masterkarten
                        Case Is > 1
                            'Anzahl der Masterkartenzuordnungen ist >1
                            'aber im Hauptfeld sind keine Daten vorhanden (Datenkonsistenz-Fehler)
                            TabX.SelectedTab = _TabX_Prop
                            MsgBox1(LG(1894) & ".!", MsgBoxStyle.Exclamation, "")
                            xSetFocus(txtMasterCard, False)
                            MousePointer = MousePointerConstants.vbDefault
                            Exit Sub
                        Case 1  'device hat 1 Masterkarten-Zuordnung
                            Select Case device.DeviceTyp2.Value
                                Case "48", "53", "58", "62", "28", "29", "26"
                                    If txtMasterCard.Text.Length = 0 Then
                                        ' Masterkarten-ZuordnungsInfo lesen
                                        Dim strVarConfig As String = Read_VarConfig("VC_C1", bolVarConfigError)
                                        Dim strMasterNr, strMasterDesc As String
                                        If strVarConfig = "" OrElse strVarConfig.Length <> DXI4_IDX Then
                                            'Die Masterkarten-Zuordnung kann nicht gelesen werden
                                            strMasterNr = ""
                                            strMasterDesc = ""
                                        Else
                                            strMasterNr = Mid(strVarConfig, FTKL_IDX, 9)
                                            If strMasterNr = StringS("0", 9) Then
                                                strMasterNr = Mid(strVarConfig, 1, 2) & "." & Mid(strVarConfig, 3, 8)
                                            End If
                                            strMasterDesc = MASTERCARD1.Get_MasterCardDescription(strMasterNr)
                                        End If
                                        txtMasterCard.Text = strMasterNr
                                        txtMasterCard.Tag = strMasterDesc
                                        lblMasterCard.Tag = MASTERCARD1.GetMasterCardIDForHRNumber(strMasterNr)
                                        txtMasterCard.Text = strMasterNr
                                        flgMasterKarte = True
                                    End If
                            End Select
                    End Select
                End If
        End Select

        intDevTyp2Old = valI(ar(DXS1_IDX), False)
        intDevTyp2New = Build_tTyp2()
        intDevTyp2Old = intDevTyp2Old And 127
        intDevTyp2New = intDevTyp2New And 127
        flgMod_typeNew = Not (intDevTyp2Old = intDevTyp2New)
        If (KOMGEH Or DeviceKomGeh) And Not deviceX.IsZuoDevice Then
            With cbKomGeh
                If .SelectedIndex <> -1 Then
                    intKomGehNr = VB6.GetItemData(cbKomGeh, .SelectedIndex)
                    flgDcCm2 = (CStr(intKomGehNr) <> ar(ZE_B_IDX))
                End If
            End With
        End If
        If device.DeviceTyp.Value = "11" Or IsProDevice Then
            If IsBslDevice Then
                strDxC2 = txtEdit(DXS1_IDX).Text
            Else
                strDxC2 = Selected_cb(cbALen) & ";" & _
                          Selected_cb(cbILen) & ";" & _
                          txtEdit(DXS1_IDX).Text
                If strDxC2 = ";;" Then
                    strDxC2 = ""
                End If
            End If
            flgDxC2 = (strDxC2 <> ar(DXC2_IDX))
        ElseIf device.DeviceTyp.Value = "16" Then
            If CStr(Me.Tag) = "update" Then
                strDxC2 = Selected_cb(cbGoTime) & ";" & Selected_cb(cbOutOfField)
                If strDxC2 = ";" Then strDxC2 = ""
                flgDxC2 = (strDxC2 <> ar(DXC2_IDX))
            Else
                strDxC2 = "6 " & SekPkt & ";1 " & SekPkt
            End If
        End If
        If CStr(Me.Tag) = "update" AndAlso (IsMfsDevice Or IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice) _
           AndAlso Not Check_SPS_Config(bolDoSpsUpdate) Then
            'Check_SPS_Config zeigt bei false die Meldung bereits an
            MousePointer = MousePointerConstants.vbDefault
            GoTo CloseDialog
        End If

        intIPidx = cbIPDeviceItemData()
        bolIPdevTypeHasDXS3 = (intIPidx = 2 Or intIPidx = 3 Or intIPidx = 4)
        bolIPdevTypeHasDXI2 = (intIPidx = 5 OrElse intIPidx = 6)
        bolIPdevTypeHasDXI1 = (intIPidx = 7 OrElse intIPidx = 8)
        bolChkIPidx = (intIPidx = 6 OrElse intIPidx = 8)
        If txtEdit(5).Enabled _
                OrElse (bolChkIPidx And txtEdit(5).Text = "0.0.0.0") _
        Then
            If (txtEdit(5).Text <> "") _
               OrElse (cbIPDevice.SelectedIndex > 0) Then
                If Not TabPageExists(_TabX_IP) Then
                    TabX.TabPages.Add(_TabX_IP)
                End If
                If bolChkIPidx Then
                    bolSetDxS3 = (txtEdit(DXS3_IDX).Text <> ar(DXI1_IDX))
                Else
                    If txtEdit(5).Text = "" Then
                        BeepZ()
                        TabX.SelectedTab = _TabX_IP
                        xSetFocus(txtEdit(5), False)
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                    intPort = valI(txtEdit(6).Text, False)
                    If bolIPdevTypeHasDXI2 OrElse bolIPdevTypeHasDXI1 Then
                        bolPortOk = True
                    Else
                        bolPortOk = (intPort < 32768)
                    End If
                    If (txtEdit(6).Text = "") Or (intPort < 1024) Or (Not bolPortOk) Then
                        BeepZ()
                        TabX.SelectedTab = _TabX_IP
                        xSetFocus(txtEdit(6), False)
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                End If
                bolTcpAddrChnged = (txtEdit(5).Text <> ar(6))
                If bolTcpAddrChnged Or intIPidx = 2 Or intIPidx = 3 Or intIPidx = 4 Then
                    strTMP1 = txtEdit(5).Text
                    If IPF.IsIpAddr(strTMP1) Then
                        strIpAddr = IPF.LongToIP(IPF.IpToLong(strTMP1))
                        txtEdit(5).Text = strIpAddr
                    Else
                        If IPF.IsInvalidHostname(strTMP1) _
                            OrElse IPF.IsIncompleteIpAddr(strTMP1) Then
                            BeepZ()
                            TabX.SelectedTab = _TabX_IP
                            xSetFocus(txtEdit(5), False)
                            MousePointer = MousePointerConstants.vbDefault
                            GoTo CloseDialog
                        End If
                        strIpAddr = IPF.Get_RemoteIP(strTMP1, 0)
                        If strIpAddr = "" Then
                            TabX.SelectedTab = _TabX_IP
                            LINE1.Display_HostnameErrorMsg(txtEdit(5).Text, True)
                            txtEdit(5).Enabled = True
                            xSetFocus(txtEdit(5), False)
                            MousePointer = MousePointerConstants.vbDefault
                            GoTo CloseDialog
                        End If
                    End If
                    Do
                        If bolChkIPidx Then Exit Do
                        bolLineChkResult = Not LINE1.CheckForDoubleIPAddress(strIpAddr, txtEdit(0).Text, intDoubleIpDevice, intDoubleIpType, bolTaggedError)
                        If bolTaggedError Then
                            MousePointer = MousePointerConstants.vbDefault
                            GoTo CloseDialog
                        End If
                        If Not bolLineChkResult AndAlso Not (intIPidx = 2 Or intIPidx = 3 And IsButDevice) Then
                            If intIPidx = 1 Then
                                bolLineChkResult = (intDoubleIpType = 1)
                            ElseIf intIPidx = 3 Then
                                bolLineChkResult = (intDoubleIpType = 3)
                            ElseIf intIPidx = 4 Then
                                If RFNM_eXtendedDevices Then bolLineChkResult = (intDoubleIpType = 4)
                            ElseIf intIPidx = 5 Then
                                bolLineChkResult = (intDoubleIpType = 5)
                                If bolLineChkResult Then
                                    If Not LINE1.CheckForDoubleIPAddress_8(strIpAddr, nDevice) Then
                                        MousePointer = MousePointerConstants.vbDefault
                                        GoTo CloseDialog
                                    End If
                                    bolLineChkResult = (nDevice < 8)
                                    If Not bolLineChkResult Then
                                        TabX.SelectedTab = _TabX_IP
                                        xSetFocus(txtEdit(5), False)
                                        strText = LG(209) & ": " & strIpAddr
                                        strText = USINGX.using1S(LG(1771), strText) & vbNewLine
                                        strText = strText & LG(1772) & vbNewLine & vbNewLine
                                        strText = strText & LG(405) 'Speichern nicht möglich
                                        MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                        MousePointer = MousePointerConstants.vbDefault
                                        GoTo CloseDialog
                                    End If
                                End If
                            End If
                        End If
                        If Not bolLineChkResult Then
                            TabX.SelectedTab = _TabX_IP
                            xSetFocus(txtEdit(5), False)
                            If strIpAddr <> txtEdit(5).Text Then
                                strText = LG(209) & ": " & strIpAddr & " (" & txtEdit(5).Text & ")"
                            Else
                                strText = LG(209) & ": " & txtEdit(5).Text
                            End If
                            strText = USINGX.using1S(LG(178), strText) & Space(MTRA_IDX) & vbNewLine
                            strText = strText & "(" & DEVICE1.Get_LeserName50(intDoubleIpDevice) & ")" & vbNewLine & vbNewLine
                            strText = strText & LG(405) 'Speichern nicht möglich
                            MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                            MousePointer = MousePointerConstants.vbDefault
                            Exit Sub
                        End If
                        If strIpAddr = txtEdit(5).Text Then Exit Do
                        strIpAddr = txtEdit(5).Text
                    Loop
                End If
            End If
        End If
        If (intIPidx = 5 Or intIPidx = 6) Then
            If cbRFOnlineCards.Tag IsNot Nothing Then
                If CInt(cbRFOnlineCards.Tag) <> cbRFOnlineCards.ListIndex Then
                    bolCheckSetRFOnlineCardIdx = True
                End If
            End If
        End If
        If deviceX.IsZuoDevice Then
            strEreigLogs = ar(SP_L_IDX)
            strEreignis = ar(SP_E_IDX)
        Else
            For anzahl1 = 1 To 16
                If anzahl1 > 5 Then
                    strEreigLogs = strEreigLogs & Mid(ar(SP_L_IDX), anzahl1, 1)
                ElseIf chkEventGroup(anzahl1 - 1).CheckState = CheckState.Checked Then
                    strEreigLogs = strEreigLogs & "1"
                Else
                    strEreigLogs = strEreigLogs & "0"
                End If
            Next
            flgSPS_EreignL = (strEreigLogs <> ar(SP_L_IDX))
            strEreignis = StringS("1", 256)
            With lstSpEreig
                For anzahl1 = 0 To .Items.Count - 1
                    If Not (.GetItemChecked(anzahl1)) Then
                        anzahl2 = VB6.GetItemData(lstSpEreig, anzahl1) And 255
                        Mid(strEreignis, anzahl2 + 1, 1) = "0"
                    End If
                Next
            End With
            flgSPS_Ereignis = (strEreignis <> ar(SP_E_IDX))
        End If
        flgBuzzerAct = (CB_BuzzerOn.Checked <> CBool(CB_BuzzerOn.Tag))
        If ShowMandant Then
            If cbMandant.SelectedIndex = -1 Then
                BeepZ()
                If Not TabPageExists(_TabX_Mndt) Then
                    TabX.TabPages.Add(_TabX_Mndt)
                End If
                TabX.SelectedTab = _TabX_Mndt
                xSetFocus(cbMandant, False)
                SendKeys.SendWait("%{Down}")  'open cb drop down list
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            intMandant = cbMandant.ItemData(cbMandant.ListIndex)
            flgMandant = Not (intMandant = DeviceMandant)
            If flgMandant AndAlso intMandant <> 0 Then
                For anzahl1 = 1 To cbMandant.Items.Count - 1
                    nMandOther = cbMandant.ItemData(anzahl1)
                    If nMandOther <> intMandant Then
                        If deviceX.IsZuoDevice Then
                            intTaggedDevs = 1
                            DEVICE1.Get_TaggedDevices(CStr(device.DeviceNr), intTaggedDevs, bolChgMndtRechte, bolNoMndtRechte, bolTaggedError, False)
                            If bolTaggedError Then
                                MousePointer = MousePointerConstants.vbDefault
                                GoTo CloseDialog
                            End If
                            If intTaggedDevs > 0 Then
                                zuoDevType = DEVICE1.xdevice(1)
                                HANDHELD1.Get_ZuodevDevicesOrAreas(False, zuoDevType, 0, intTaggedDevs, bolTaggedError)
                                If bolTaggedError Then
                                    MousePointer = MousePointerConstants.vbDefault
                                    GoTo CloseDialog
                                End If
                                If intTaggedDevs > 0 Then
                                    For anzahl2 = 1 To intTaggedDevs
                                        If anzahl2 = 1 Then
                                            strTaggedDevices = CStr(DEVICE1.xdevice(anzahl2).DeviceNr)
                                        Else
                                            strTaggedDevices = strTaggedDevices & "," & CStr(DEVICE1.xdevice(anzahl2).DeviceNr)
                                        End If
                                    Next anzahl2
                                End If
                            End If
                        Else
                            strTaggedDevices = CStr(device.DeviceNr)
                            intTaggedDevs = 1
                        End If
                        If intTaggedDevs > 0 AndAlso MANDANT1.Get_Mandant_DeviceRechte(strTaggedDevices, nMandOther, intGruppe) AndAlso intGruppe > 0 Then
                            If Not TabPageExists(_TabX_Mndt) Then
                                TabX.TabPages.Add(_TabX_Mndt)
                            End If
                            TabX.SelectedTab = _TabX_Mndt
                            strTMP1 = USINGX.using1I(LG(179), intMandant) & vbNewLine
                            If intGruppe = 1 Then
                                strTMP1 = strTMP1 & USINGX.using1I(LG(180), nMandOther)
                            Else
                                strTMP1 = strTMP1 & USINGX.using2I(LG(181), intGruppe, nMandOther)
                            End If
                            MsgBox1(strTMP1, MsgBoxStyle.Information, "")
                            xSetFocus(cbMandant, False)
                            MousePointer = MousePointerConstants.vbDefault
                            Exit Sub
                        End If
                    End If
                Next anzahl1
            End If
        Else
            intMandant = mandant.MandantNr
        End If

        If deviceX.IsZuoDevice Then
            ' Zuordnung des Bediener-Terminals
            If ShowMandant AndAlso Not ((lstDevice.ListCount = 0) And (HhDevCnt = 0)) Then
                If lstDevice.ListCount = 0 Then
                    For anzahl1 = 1 To HhDevCnt
                        If Not DEVICE1.Delete_Device_Zuordnung(hhDev(anzahl1), bediener, DeviceMandant, True, intDeletedZuo) Then
                            Exit For
                        End If
                    Next anzahl1
                Else
                    For anzahl1 = 1 To HhDevCnt
                        bolIstBereitsDazugehoerendesDev = False
                        For anzahl2 = 1 To lstDevice.ListCount
                            If lstDevice.ItemData(anzahl2 - 1) = hhDev(anzahl1) Then
                                bolIstBereitsDazugehoerendesDev = True
                                Exit For
                            End If
                        Next anzahl2
                        If Not bolIstBereitsDazugehoerendesDev _
                            AndAlso Not DEVICE1.Delete_Device_Zuordnung(hhDev(anzahl1), bediener, DeviceMandant, True, intDeletedZuo) Then
                            Exit For
                        End If
                    Next anzahl1
                End If
            End If
            flgZuoDev = False
        Else
            intHhIdx = cbHandheld.SelectedIndex
            If intHhIdx = -1 Then
                zuoDeviceNr = 0
            Else
                zuoDeviceNr = VB6.GetItemData(cbHandheld, intHhIdx)
            End If
            flgZuoDev = Not (zuoDeviceNr = ZuoDev.DeviceNr)
            If Not USE_AREA_ZUO And intHhIdx > 0 AndAlso txtEdit(5).Text <> "" Then
                If Not TabPageExists(_TabX_IP) Then
                    TabX.TabPages.Add(_TabX_IP)
                End If
                TabX.SelectedTab = _TabX_IP
                strTMP1 = LG(182) & vbNewLine
                bolIsMaster = MODEM1.Is_Modem(zuoDeviceNr)
                If flgZuoDev Then
                    If bolIsMaster Then
                        strTMP1 = strTMP1 & USINGX.using1S(LG(815), Trim(VB6.GetItemString(cbHandheld, intHhIdx)))
                    Else
                        strTMP1 = strTMP1 & USINGX.using1S(LG(183), Trim(VB6.GetItemString(cbHandheld, intHhIdx)))
                    End If
                ElseIf bolIsMaster Then
                    strTMP1 = strTMP1 & USINGX.using1S(LG(816), Trim(VB6.GetItemString(cbHandheld, intHhIdx)))
                Else
                    strTMP1 = strTMP1 & USINGX.using1S(LG(184), Trim(VB6.GetItemString(cbHandheld, intHhIdx)))
                End If
                MsgBox1(strTMP1, MsgBoxStyle.Information, "")
                xSetFocus(txtEdit(5), False)
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
        End If
        intLineNr = device.LineNr
        flgAK = (CStr(cbAK.SelectedIndex) <> ar(STAT_IDX))
        If flgAK Then
            If cbAK.SelectedIndex = 1 Then
                If intLineNr = 0 Then
                    Select Case device.DeviceTyp.Value
                        Case "04", "05", "06", "07", "08", "09", "0E", "31", "33", "35", "FF", "24", "63"
                            'Nothing to do
                        Case Else
                            If ELSLINE_ONLINE2 Then
                                strSql1 = ""
                                If bolIPdevTypeHasDXS3 AndAlso Len(ar(DXC3_IDX)) <> 46 Then
                                    strSql1 = LG(1307) & vbNewLine & vbNewLine
                                    If intIPidx = 4 Then
                                        strSql1 = Replace(strSql1, "DOM NetManager", "ELS RF NetManager")
                                    Else
                                        strSql1 = Replace(strSql1, "DOM NetManager", "ELS NetManager")
                                    End If
                                    bolChkOnlineLine = True
                                End If
                                If IsProOnline AndAlso intIPidx = 0 Then
                                    strSql1 = "[" & LG(1296) & "] "
                                    strSql1 = strSql1 & LG(1300) & " = " & LG(1297) & ".!" & vbNewLine & vbNewLine
                                    bolChkOnlineLine = True
                                End If
                                If bolChkOnlineLine Then
                                    TabX.SelectedTab = _TabX_Prop
                                    xSetFocus(cbAK, False)
                                    pause(200)
                                    strText = LG(261) & vbNewLine
                                    strText = strText & strSql1 & LG(405) & vbNewLine
                                    strText = strText & "(" & _lblEdit_3.Text & " " & cbAK.List(1) & ")"
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    Exit Sub
                                End If
                            End If

                            intLineNr = LINE1.Select_LineNr(device.DeviceNr, device.DeviceTyp.Value, _
                                        device.DeviceSNr.Value, bolTaggedError, bolCanceledbyUser)
                            If bolTaggedError Or bolCanceledbyUser Then
                                MousePointer = MousePointerConstants.vbDefault
                                GoTo CloseDialog
                            End If
                            bolChangeLineNR = Not (intLineNr = device.LineNr)
                            If bolChangeLineNR AndAlso intLineNr > 0 AndAlso ELSLINE_ONLINE2 AndAlso device.IP_Adresse <> "" Then
                                strText = LG(1833) 'Soll die gescannte Linie auf 'Online' gesetzt werden?
                                If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                                    bolChangeLineNR_ToOnline = True
                                End If
                            End If
                    End Select
                End If
            ElseIf intLineNr > 0 Then
                Select Case device.DeviceTyp.Value
                    Case "04", "05", "06", "07", "08", "09"
                        intLineNr = 0
                        bolChangeLineNR = True
                    Case "0E", "31", "33", "35", "FF"
                        intLineNr = 0
                        bolChangeLineNR = True
                    Case "24", "63"
                        intLineNr = 0
                        bolChangeLineNR = True
                    Case Else
                        If Not (LINE1.MultiLine Or LINE1.SingleLine) Then
                            intOldLineNr = intLineNr
                            intLineNr = 0
                            bolChangeLineNR = True
                        End If
                End Select
            End If
        End If
        intFTidx = VB6.GetItemData(cbFTagKalender, cbFTagKalender.SelectedIndex)
        flgFTagNr = (CStr(intFTidx) <> ar(FTKL_IDX))
        'TCP_NetCardZuordnung HostAdresse und Port testen
        If bolIPdevTypeHasDXS3 OrElse bolIPdevTypeHasDXI1 OrElse bolIPdevTypeHasDXI2 Then
            If txtEdit(DXS3_IDX).Enabled Then
                bolSetDxS3 = (txtEdit(DXS3_IDX).Text <> ar(DXI1_IDX))
                If bolSetDxS3 AndAlso Not IPF.IsIpAddr(txtEdit(DXS3_IDX).Text) Then
                    BeepZ()
                    If Not TabPageExists(_TabX_IP) Then
                        TabX.TabPages.Add(_TabX_IP)
                    End If
                    TabX.SelectedTab = _TabX_IP
                    xSetFocus(txtEdit(DXS3_IDX), False)
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
                intDxI1 = IPF.IpToLong(txtEdit(DXS3_IDX).Text)
            End If
            If txtEdit(16).Enabled Then
                bolSetDxI2 = (txtEdit(16).Text <> ar(DXI2_IDX))
                If bolSetDxI2 Then
                    If txtEdit(16).Text = "" Then
                        intDxI2 = 0
                    ElseIf Not IPF.IsIpAddr(txtEdit(16).Text) Then
                        BeepZ()
                        If Not TabPageExists(_TabX_IP) Then
                            TabX.TabPages.Add(_TabX_IP)
                        End If
                        TabX.SelectedTab = _TabX_IP
                        xSetFocus(txtEdit(16), False)
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                End If
                intDxI2 = IPF.IpToLong(txtEdit(16).Text)
            End If
        End If
        If CStr(Me.Tag) = "update" Then
            'update existing record
            flgDevDesc = (txtEdit(1).Text <> ar(8))
            flgAU = (CStr(txtEdit(3).Tag) <> ar(MTRA_IDX))
            bolTcpAddrChnged = (txtEdit(5).Text <> ar(6))
            bolTcpPortChnged = (txtEdit(6).Text <> ar(7))
            flgDevIntSta = (CStr(cbIPDevice.SelectedIndex) <> CStr(cbIPDevice.Tag))
            If Not (flgDxC2 Or bolDoSpsUpdate Or flgDevDesc Or flgBuzzerAct Or flgDevSNR Or flgLeserName Or flgMod_typeNew) _
               AndAlso Not (flgDcCm2 Or flgAK Or flgAU Or flgZuoDev Or flgSPS_EreignL Or flgSPS_Ereignis) _
               AndAlso Not (bolTcpAddrChnged Or bolTcpPortChnged Or flgMandant Or flgFTagNr Or flgDevIntSta) _
               AndAlso Not (bolSetDxS3 Or bolSetDxI2 Or bolCheckSetRFOnlineCardIdx Or flgMasterKarte) Then
                'User clicked OK and there are not any changes of Fields
                MousePointer = MousePointerConstants.vbDefault
                cmdEsc_Click(cmdEsc, New System.EventArgs())
                GoTo CloseDialog
            End If
            If flgDevSNR Then
                If MsgBox1(LG(943), MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                    MousePointer = MousePointerConstants.vbDefault
                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                    GoTo CloseDialog
                End If
                Select Case _DeviceTyp
                    Case "40", "41", "47", "49", "4B", "4D", "4F"
                        Dim strSerial As String = txtEdit(2).Text
                        Dim strProduct As String
                        If Mid(strSerial, 2, 1) = "2" Then
                            strProduct = AddChr34("ELS Guardian (offline)")
                            Select Case _DeviceTyp
                                Case "40", "4D", "4F"
                                    strText = USINGX.using1S(LG(1748), strProduct) & " "
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                            End Select
                            strText = USINGX.using1S(LG(1748), strProduct) & " "
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strNewDevTyp = "21"
                        ElseIf Mid(strSerial, 2, 1) = "4" Then
                            strProduct = AddChr34("ELS Guardian (online)")
                            Select Case _DeviceTyp
                                Case "40", "4D", "4F"
                                    strText = USINGX.using1S(LG(1748), strProduct) & " "
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                            End Select
                            If txtEdit(5).Text <> "" Then
                                strText = USINGX.using1S(LG(1748), strProduct) & " "
                                strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine & vbNewLine
                                strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strText = USINGX.using1S(LG(1748), strProduct) & " "
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strNewDevTyp = "22"
                        ElseIf Mid(strSerial, 2, 1) = "3" Then
                            strProduct = AddChr34("ELS AccessManager")
                            Select Case _DeviceTyp
                                Case "40", "4D", "4F"
                                    strText = USINGX.using1S(LG(1748), strProduct) & " "
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                            End Select
                            If txtEdit(5).Text <> "" Then
                                strText = USINGX.using1S(LG(1748), strProduct) & " "
                                strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine & vbNewLine
                                strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strText = USINGX.using1S(LG(1748), strProduct) & " "
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strNewDevTyp = "36"
                        ElseIf Mid(strSerial, 2, 1) = "5" Then
                            If _DeviceTyp <> "4B" Then
                                strProduct = AddChr34("ELS Protector (online)")
                                Select Case _DeviceTyp
                                    Case "40", "4D", "4F"
                                        strText = USINGX.using1S(LG(1748), strProduct) & " "
                                        strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                        MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                        MousePointer = MousePointerConstants.vbDefault
                                        cmdEsc_Click(cmdEsc, New System.EventArgs())
                                        GoTo CloseDialog
                                End Select
                                If txtEdit(5).Text <> "" Then
                                    strText = USINGX.using1S(LG(1748), strProduct) & " "
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine & vbNewLine
                                    strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                                End If
                                strText = USINGX.using1S(LG(1748), strProduct) & " "
                                strText = strText & LG(1750) & vbNewLine & vbNewLine
                                strText = strText & LG(1751)
                                If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                                End If
                                strNewDevTyp = "4B"
                            End If
                        ElseIf Mid(strSerial, 2, 1) = "7" Then
                            strProduct = AddChr34("ELS Pro")
                            Select Case _DeviceTyp
                                Case "40", "4D", "4F"
                                    strText = USINGX.using1S(LG(1748), strProduct) & vbNewLine
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                            End Select
                            Select Case _DeviceTyp
                                Case "4B"
                                    If txtEdit(5).Text <> "" Then
                                        strText = USINGX.using1S(LG(1748), strProduct) & vbNewLine
                                        strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine
                                        strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                        MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                        MousePointer = MousePointerConstants.vbDefault
                                        cmdEsc_Click(cmdEsc, New System.EventArgs())
                                        GoTo CloseDialog
                                    End If
                            End Select
                            strText = USINGX.using1S(LG(1748), strProduct) & vbNewLine
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strNewDevTyp = "47"
                        ElseIf Mid(strSerial, 2, 1) = "8" Then
                            strProduct = AddChr34("ELS Pro (48)")
                            Select Case _DeviceTyp
                                Case "40", "4D", "4F"
                                    strText = USINGX.using1S(LG(1748), strProduct) & " "
                                    strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3)))
                                    MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                                Case "47", "4B"
                                    If txtEdit(5).Text <> "" Then
                                        strText = USINGX.using1S(LG(1748), strProduct) & " "
                                        strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine & vbNewLine
                                        strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                        MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                        MousePointer = MousePointerConstants.vbDefault
                                        cmdEsc_Click(cmdEsc, New System.EventArgs())
                                        GoTo CloseDialog
                                    End If
                            End Select
                            strText = USINGX.using1S(LG(1748), strProduct) & " "
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            If MsgBox1(strText, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No Then
                                MousePointer = MousePointerConstants.vbDefault
                                cmdEsc_Click(cmdEsc, New System.EventArgs())
                                GoTo CloseDialog
                            End If
                            strNewDevTyp = "48"
                            MousePointer = MousePointerConstants.vbDefault
                            cmdMasterCard_Click(Nothing, Nothing)
                        End If
                    Case "26", "2E", "2F", "36", "3E", "3F"
                        Dim strAcmSerial As String = txtEdit(2).Text
                        Dim strAcmName As String = ""
                        Dim strAcmTyp As String = ""
                        Select Case Mid(strAcmSerial, 2, 1)
                            Case "B", "C"
                                strAcmName = AddChr34("ELS AccessManager V7 (26)")
                                strAcmTyp = "26"
                            Case "E"
                                strAcmName = AddChr34("ELS ACM Terminal V7 (2E)")
                                strAcmTyp = "2E"
                            Case "F"
                                strAcmName = AddChr34("ELS ACM ITT V7 (2F)")
                                strAcmTyp = "2F"
                        End Select
                        If strAcmName <> "" AndAlso strAcmTyp <> _DeviceTyp Then
                            strText = USINGX.using1S(LG(1748), strAcmName) & " "
                            strText = strText & LG(1750) & vbNewLine & vbNewLine
                            strText = strText & LG(1751)
                            Select Case MsgBox1(strText, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton3, "")
                                Case MsgBoxResult.Cancel
                                    MousePointer = MousePointerConstants.vbDefault
                                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                                    GoTo CloseDialog
                                Case MsgBoxResult.Yes
                                    If txtEdit(5).Text <> "" Then
                                        strText = USINGX.using1S(LG(1748), strAcmName) & " "
                                        strText = strText & USINGX.using1S(LG(1749), AddChr34(ar(3))) & vbNewLine & vbNewLine
                                        strText = strText & "(" & USINGX.using1S(LG(185), txtEdit(5).Text) & ")"
                                        MsgBox1(strText, MsgBoxStyle.Exclamation, "")
                                        MousePointer = MousePointerConstants.vbDefault
                                        cmdEsc_Click(cmdEsc, New System.EventArgs())
                                        GoTo CloseDialog
                                    End If
                                    strNewDevTyp = strAcmTyp
                            End Select
                        End If
                        If strNewDevTyp <> "" Then
                            strFound = Get_Field(xtable, "DeviceSerienNr", _
                                                "where DeviceTyp='" & strNewDevTyp & _
                                                "' and DeviceSerienNr='" & strAcmSerial & _
                                                "'", bolTaggedError, False)
                            If bolTaggedError Then
                                MousePointer = MousePointerConstants.vbDefault
                                GoTo CloseDialog
                            End If
                            If strFound = strAcmSerial Then
                                strTMP1 = LG(290) & ": " & strFound
                                MsgBox1(USINGX.using1S(LG(178), strTMP1), MsgBoxStyle.Exclamation, "")
                                xSetFocus(txtEdit(2), False)
                                MousePointer = MousePointerConstants.vbDefault
                                Exit Sub
                            End If
                        End If
                End Select
            End If

            strTMP1 = USINGX.using1S("update # ", xtable)
            strLeserNeu = ""
            strMsg = DEVICE1.LeserName50(device.DeviceNr, ar(5), ar(8), ar(2)) & " : "
            strTestExistsChanges = strMsg
            If flgDevDesc Then
                strLeserNeu = strLeserNeu & "Beschreibung='" & txtEdit(1).Text & "',"
                strMsg = AddByComma(strMsg, USINGX.using2S("# -> #", ar(8), txtEdit(1).Text))
                device.DeviceDesc = txtEdit(1).Text
            End If
            If flgDevSNR Then
                If strNewDevTyp <> "" Then
                    strLeserNeu = strLeserNeu & USINGX.using1S("DeviceTyp='#',", strNewDevTyp)
                    strMsg = AddByComma(strMsg, LG(256)) & ": "
                    strMsg = strMsg & USINGX.using2S("# -> #", ar(2), strNewDevTyp)
                End If
                strLeserNeu = strLeserNeu & "DeviceSerienNr='" & txtEdit(2).Text & "',"
                strMsg = AddByComma(strMsg, LG(290)) & ": "
                strMsg = strMsg & USINGX.using2S("# -> #", ar(4), txtEdit(2).Text)
                device.DeviceSNr.Value = txtEdit(2).Text
                strLeserNeu = strLeserNeu & "DX_C1=null,"
                If IsXxxMFDevice Then
                    strLeserNeu = strLeserNeu & "DX_BI1=null,"
                End If
            End If
            If flgDxC2 Then
                strLeserNeu = strLeserNeu & "DX_C2=" & EncloseOrNull(strDxC2) & ","
                If device.DeviceTyp.Value = "11" Then
                    strMsg = AddByComma(strMsg, LG(980)) & ": "
                ElseIf device.DeviceTyp.Value = "16" Then
                    strMsg = AddByComma(strMsg, LG(111)) & ": "
                ElseIf IsProDevice Then
                    strMsg = AddByComma(strMsg, LG(981)) & ": " 'Transpondersumme
                Else
                    strMsg = AddByComma(strMsg, "DX_C2") & ": "
                End If
                strMsg = strMsg & USINGX.using2S("# -> #", ar(DXC2_IDX), strDxC2)
            End If
            If flgMod_typeNew Then
                strLeserNeu = strLeserNeu & "DX_S1=" & CStr(intDevTyp2New) & ","
                Select Case device.DeviceTyp.Value
                    Case "11"
                        strMsg = AddByComma(strMsg, USINGX.using1S(LG(789), hex0(intDevTyp2New, 2)))
                    Case "13"
                        If intDevTyp2New = 1 Then
                            strMsg = AddByComma(strMsg, LSE_Deister_Disabled)
                        Else
                            strMsg = AddByComma(strMsg, LSE_Deister_Enabled)
                        End If
                    Case "16"
                        strTyp2Old = Build_tTyp2Einst(intDevTyp2Old)
                        strTyp2New = Build_tTyp2Einst(intDevTyp2New)
                        strMsg = AddByComma(strMsg, LG(84) & ": " & strTyp2Old & " -> " & strTyp2New)
                End Select
            End If
            If flgDcCm2 Then
                strLeserNeu = strLeserNeu & "ZE_Buchung=" & CStr(intKomGehNr) & ","
                strMsg = AddByComma(strMsg, USINGX.using1S(LG(514), VB6.GetItemString(cbKomGeh, cbKomGeh.SelectedIndex)))
            End If
            If flgLeserName Then
                strLeserNeu = strLeserNeu & "LeserNr=" & EncloseOrNull(txtEdit(7).Text) & ","
                If deviceX.IsZuoDevice Then
                    strSql1 = LG(226)
                Else
                    strSql1 = leser
                End If
                strMsg = AddByComma(strMsg, strSql1 & ": " & USINGX.using2S("# -> #", ar(5), txtEdit(7).Text))
            End If
            If flgMasterKarte Then
                Dim strDeviceMasterDocardId As String = CStr(lblMasterCard.Tag)
                strLeserNeu = strLeserNeu & "DX_I5=" & strDeviceMasterDocardId & ","
                strMsg = AddByComma(strMsg, LG(1587) & ": " & CStr(txtMasterCard.Tag) & " -> " & txtMasterCard.Text)
            End If
            If bolTcpAddrChnged Then
                strLeserNeu = strLeserNeu & "TCP_HostAdresse=" & EncloseOrNull(txtEdit(5).Text) & ","
                strMsg = AddByComma(strMsg, USINGX.using1S(LG(185), txtEdit(5).Text))
            End If
            If bolTcpPortChnged Then
                Dim strPort As String = txtEdit(6).Text
                strLeserNeu = strLeserNeu & "TCP_HostPort=" & PortSqlValue(strPort) & ","
                strMsg = AddByComma(strMsg, USINGX.using1S(LG(186), strPort))
                If IsTyp08Hheld AndAlso StrEqual(txtEdit(5).Text, "LocalHost") Then
                    WriteIniString(ELS5_Inifile, "PDA_Settings", "elsConnectPort", strPort)
                End If
            End If
            If bolCheckSetRFOnlineCardIdx Then
                strLeserNeu = strLeserNeu & USINGX.using1I("DX_S5=#,", cbRFOnlineCards.ListIndex + 1)
                strMsg = AddByComma(strMsg, USINGX.using1S("RF-Online-Card=#", cbRFOnlineCards.Text))
            End If
            If bolChangeLineNR Then
                strLeserNeu = strLeserNeu & USINGX.using1I("LineNr=#,", intLineNr)
            End If
            If flgAK Then
                strLeserNeu = strLeserNeu & USINGX.using1I("Status=#,", cbAK.SelectedIndex)
                strMsg = AddByComma(strMsg, USINGX.using1I(LG(187), cbAK.SelectedIndex))
            End If
            If flgAU Then
                strLeserNeu = strLeserNeu & USINGX.using1S("Max_Transponder=#,", CStr(txtEdit(3).Tag))
                strMsg = AddByComma(strMsg, USINGX.using1S(LG(188), CStr(txtEdit(3).Tag)))
            End If
            If flgSPS_EreignL Then
                strLeserNeu = strLeserNeu & "SP_EreigLogs='" & strEreigLogs & "',"
                strMsg = AddByComma(strMsg, LG(189))
            End If
            If flgSPS_Ereignis Then
                strLeserNeu = strLeserNeu & "SP_Ereignis='" & strEreignis & "',"
                strMsg = AddByComma(strMsg, LG(190))
            End If
            If flgMandant Then
                strLeserNeu = strLeserNeu & USINGX.using1I("MandantNr=#,", intMandant)
                strMsg = AddByComma(strMsg, USINGX.using1I(LG(191), intMandant))
            End If
            If flgBuzzerAct Then
                Dim intBuzzer As Integer = 0 'OFF
                If CB_BuzzerOn.Checked Then intBuzzer = 1 'ON
                strLeserNeu = strLeserNeu & USINGX.using1I("BuzzerActive=#,", intBuzzer)
                strMsg = AddByComma(strMsg, USINGX.using1I(String.Format("{0}=#", Translation.Translate("Buzzer activate")), intBuzzer))
            End If
            If flgFTagNr Then
                strLeserNeu = strLeserNeu & USINGX.using1I("FTagKalenderNr=#,", intFTidx)
                strMsg = AddByComma(strMsg, USINGX.using2S("#=#", CStr(lblEdit(SP_E_IDX).Tag), CStr(intFTidx)))
            End If
            If flgDevIntSta Then
                strLeserNeu = strLeserNeu & USINGX.using1I("DX_S0=#,", intIPidx)
                strMsg = AddByComma(strMsg, USINGX.using2S("#=#", CStr(lblEdit(36).Tag), CStr(intIPidx)))
                DOMCOM1.LastIP = ""
                If ar(DXC3_IDX) <> "" Then
                    ' Gerät wird von einem Master (OEM, RF-Netmanager) entkoppelt
                    strLeserNeu = strLeserNeu & "DX_I3=null,"
                    strLeserNeu = strLeserNeu & "DX_C3=null,"
                    Select Case _DeviceTyp
                        Case "48", "28", "29"
                            If Not AcmRFNM.Delete_LeserIdx8(_DeviceTyp2, _DeviceSNr) Then
                                MousePointer = MousePointerConstants.vbDefault
                                GoTo CloseDialog
                            End If
                    End Select
                End If
            End If
            If bolSetDxS3 Then
                strLeserNeu = strLeserNeu & USINGX.using1I("DX_I1=#,", intDxI1)
                strMsg = AddByComma(strMsg, USINGX.using2S("#=#", CStr(lblEdit(37).Tag), txtEdit(DXS3_IDX).Text))
            End If
            If bolSetDxI2 Then
                strLeserNeu = strLeserNeu & USINGX.using1I("DX_I2=#,", intDxI2)
                strMsg = AddByComma(strMsg, USINGX.using2S("#=#", CStr(lblEdit(38).Tag), txtEdit(16).Text))
            End If
            strLeserNeu = strLeserNeu & "letzteaenderung_am=now(*),"
            strLeserNeu = strLeserNeu & USINGX.using1S("letzteaenderung_von='#'", bediener)

            strSqlSet = USINGX.using2S("set # where devicenr=#", strLeserNeu, txtEdit(0).Text)
            strStatement = strTMP1 & strSqlSet
            If strMsg = strTestExistsChanges Then
                intJournalMandant = -1
            Else
                intJournalMandant = DeviceMandant
            End If
            If Not SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, strMsg, strStatement, _
                                            0, bolNoRecsel, bediener, intJournalMandant, True) Then
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            If strNewDevTyp <> "" Then
                device.DeviceTyp.Value = strNewDevTyp
                device.DeviceTyp2.Value = strNewDevTyp
            End If
            bolFullRefresh = False
            If flgAK Then
                Select Case els5F.tv1.SelectedNode.Name
                    Case "tvlv-geraet_X0", "tvlv-geraet_X1"
                        bolFullRefresh = Not DEFAULT_ELS_VERSION
                    Case Else
                        bolFullRefresh = flgZuoDev
                End Select
            Else
                bolFullRefresh = flgZuoDev
            End If
            If Not bolFullRefresh Then  'Now Refresh Listview2-Item
                With els5F.lv2
                    strLv2Idx = ""
                    Dim intSplitNr As Integer
                    If .SelectedItem IsNot Nothing Then
                        If IsAcmRFNM Then
                            intSplitNr = 1
                        Else
                            intSplitNr = 2
                        End If
                        If lv2_Split(.SelectedItem.Name, intSplitNr) = CStr(device.DeviceNr) Then
                            lvItem2 = .SelectedItem
                            strLv2Idx = .SelectedItem.Name
                        Else
                            els5F.lv2.UnSelectAll()
                            For anzahl1 = 1 To .ListItems.Count
                                If lv2_Split(.ListItems(anzahl1 - 1).Name, intSplitNr) = CStr(device.DeviceNr) Then
                                    lvItem2 = .ListItems(anzahl1 - 1)
                                    lvItem2.EnsureVisible()
                                    lvItem2.Selected = True
                                    strLv2Idx = lvItem2.Name
                                    Exit For
                                End If
                            Next anzahl1
                        End If
                    End If
                End With
                If strLv2Idx = "" Then
                    If IsAcmRFNM Then
                        strLv2Idx = USINGX.using2S("RF#-#", device.DeviceTyp.Value, CStr(device.DeviceNr))
                    Else
                        strLv2Idx = USINGX.using2S("D-#-#", device.DeviceTyp.Value, CStr(device.DeviceNr))
                    End If
                End If
                Select Case TVLV_FCT.tvlv_SplitX(els5F.tv1.SelectedNode.Name, 0)
                    Case "tvlv-hheld"
                        strListIndex = tvlvHheldKey(strLv2Idx)
                    Case "tvlv-area"
                        strListIndex = tvlvAreaKey(strLv2Idx)
                    Case "tvlv-rfnm"
                        strListIndex = tvlvRfnmKey(strLv2Idx)
                    Case "tvlv-rf6D"
                        strListIndex = tvlvRfnm6DKey(strLv2Idx)
                    Case Else
                        strListIndex = TVLV_FCT.tvlvDeviceKey( _
                                strLv2Idx, els5F.lv1.lKey, bolTaggedError)
                        If bolTaggedError Then
                            MousePointer = MousePointerConstants.vbDefault
                            GoTo CloseDialog
                        End If
                End Select
                ' Leser in lv1 suchen
                If flgAK And DEFAULT_ELS_VERSION Then
                    els5F.lv2.DoClick(True)
                ElseIf els5F.lv1.ItemExists(strListIndex) Then
                    lvItem1 = els5F.lv1.ListItems(strListIndex)
                End If
                tvNode = els5F.tv1.FindNode(strListIndex)
                If tvNode IsNot Nothing Then
                    If flgDevDesc Then
                        tvNode.Text = txtEdit(1).Text
                    End If
                    tvNode = Nothing
                End If
                If Not DEVICE1.Refresh_Device_lv12(lvItem1, lvItem2, True) Then
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
                If strNewDevTyp <> "" Then
                    Try
                        Select Case strNewDevTyp
                            Case "21", "22", "36"
                                lvItem1.ImageIndex = IconIdx_Device(strNewDevTyp, device.DeviceNr)
                                lvItem2.ImageIndex = lvItem1.ImageIndex
                            Case "4B"
                                Select Case ar(2)
                                    Case "4D", "4F"
                                        strStatement = USINGX.using2S("delete from # where (DeviceNr=#) and (DeviceTyp='43') and (LeserIdx=1)", _
                                                                        "quadalin.Device_OtherData", CStr(device.DeviceNr))
                                        If Not SQL_ExecDeleteStatement("quadalin.Device_OtherData", "", "", strStatement, 100, _
                                                                       bolNoRecsel, "", -1, True) Then
                                            MousePointer = MousePointerConstants.vbDefault
                                            GoTo CloseDialog
                                        End If
                                End Select
                        End Select
                    Catch ex As Exception
                        If DO_DEBUGMODE Then
                            MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "DEBUGMODE")
                        End If
                    End Try
                End If
                lvItem1 = Nothing
                lvItem2 = Nothing
            End If
        Else
            'Neues Gerät anlegen ('ADD DEVICE')
            flgDevDesc = True
            device.DeviceNr = DEVICE1.Get_NextFreeDeviceNr(False)
            If device.DeviceNr = 0 Then
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If

            Dim strFields As String = "(DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, DX_S0, DX_S1, DX_S2, DX_S3, DX_S4, DX_I1, DX_I2, DX_I3, DX_I4, DX_D1, DX_D2, DX_T1, DX_T2, DX_C1, DX_C2, DX_C3, DX_C4, Status, ZE_Buchung, SP_EreigLogs, SP_Ereignis, LetzteAenderung_am, LetzteAenderung_von, MandantNr, BuzzerActive)"
            strTMP1 = CStr(device.DeviceNr) & ",'"
            strTMP1 = strTMP1 & device.DeviceTyp.Value & "','"
            strTMP1 = strTMP1 & device.DeviceSNr.Value & "',"
            strTMP1 = strTMP1 & EncloseOrNull(txtEdit(7).Text) & ","
            strTMP1 = strTMP1 & EncloseOrNull(txtEdit(5).Text) & ","
            strTMP1 = strTMP1 & PortSqlValue(txtEdit(6).Text) & ","
            strTMP1 = strTMP1 & "'" & txtEdit(1).Text & "',"
            strTMP1 = strTMP1 & CStr(intLineNr) & ","
            strTMP1 = strTMP1 & CStr(txtEdit(3).Tag) & ","
            strTMP1 = strTMP1 & CStr(intFTidx) & ","
            strTMP1 = strTMP1 & CStr(cbIPDeviceItemData()) & ","   'DX_S0
            strTMP1 = strTMP1 & CStr(intDevTyp2New) & ","          'DX_S1
            strTMP1 = strTMP1 & "1," 'DX_S2
            strTMP1 = strTMP1 & "null," 'DX_S3
            strTMP1 = strTMP1 & "null," 'DX_S4
            strTMP1 = strTMP1 & CStr(intDxI1) & "," 'DX_I1
            strTMP1 = strTMP1 & CStr(intDxI2) & "," 'DX_I2
            strTMP1 = strTMP1 & "null," 'DX_I3
            strTMP1 = strTMP1 & "null," 'DX_I4
            strTMP1 = strTMP1 & "null,null," 'DxD1, DxD2
            strTMP1 = strTMP1 & "null,null," 'DxT1, DxT2
            strTMP1 = strTMP1 & "null," 'DxC1
            strTMP1 = strTMP1 & EncloseOrNull(strDxC2) & ","    'DxC2
            strTMP1 = strTMP1 & "null,null," 'DxC3, DxC4
            strTMP1 = strTMP1 & CStr(cbAK.SelectedIndex) & ","
            strTMP1 = strTMP1 & CStr(intKomGehNr) & ","
            strTMP1 = strTMP1 & AddHk(strEreigLogs) & ","
            strTMP1 = strTMP1 & AddHk(strEreignis) & ","
            strTMP1 = strTMP1 & "now(*),'" & bediener & "',"
            strTMP1 = strTMP1 & CStr(intMandant) & ","
            'Buzzer activate
            If device.BuzzerOn Then
                strTMP1 = strTMP1 & CStr(1)
            Else
                strTMP1 = strTMP1 & CStr(0)
            End If

            strStatement = USINGX.using2S("insert into # values(#)", xtable & " " & strFields, strTMP1)
            strMsg = DEVICE1.LeserName50(device.DeviceNr, txtEdit(7).Text, txtEdit(1).Text, device.DeviceTyp.Value)

            If Not SQL_ExecInsertStatement(TBL_LESER, device.DeviceTyp.Value, strMsg, strStatement, 0, _
                                            bolNoRecsel, bediener, intMandant, True) Then
                Rollback()
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            If flgMasterKarte Then
                Dim strMasterCardId As String = CStr(lblMasterCard.Tag)
                If strMasterCardId <> "" AndAlso txtMasterCard.Text <> "" _
                   AndAlso Not DEVICE1.UpdateX_DeviceFeldX(device.DeviceNr, "DX_I5", strMasterCardId, True) Then
                    Rollback()
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
            End If
            If IsTyp08Hheld AndAlso StrEqual(txtEdit(5).Text, "LocalHost") Then
                Dim strConnectPort As String = txtEdit(6).Text
                WriteIniString(ELS5_Inifile, "PDA_Settings", "elsConnectPort", strConnectPort)
            End If
            If PRO_TRSMODE_INTELLIGENT AndAlso device.DeviceTyp.Value = "FF" Then
                DEVICE2.PRO_AssignGroupID(device.DeviceNr, bolTaggedError, True)
            End If
            bolIsDeviceList = False
            strListIndex = els5F.lv1.lKey
            bolIsDeviceList = (strListIndex = "tvlv-geraet")
            DEVICE1.Insert_Device_lv12(els5F.lv1, els5F.lv2, device.DeviceNr, True)
            If (IsMfsDevice Or IsOemDevice Or IsAcmDevice) AndAlso Not Check_SPS_Config(bolDoSpsUpdate) Then
                MousePointer = MousePointerConstants.vbDefault
                GoTo CloseDialog
            End If
            If deviceX.IsZuoDevice Then
                NodeUnExpand(els5F.tv1.SelectedNode)
                els5F.Refresh_tv1(True, False, True)
                Send_OnlineCmd("YY", 0, 0, CStr(device.DeviceNr), True, 0, False)
            ElseIf bolIsDeviceList Then
                els5F.Refresh_tv1(True, False, True)
            End If
        End If
        If flgMandant Then
            If intMandant = 0 Then
                'Alle Geräte sichtbar für Mandanten-Nummer=0
                If Not HAENDLER_VERSION OrElse _
                    MANDANT1.Insert_MandantenDevice(device.DeviceNr, DeviceMandant, True, bolMndtInserted) Then

                Else
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
            Else
                ' alle alten Geräte-Zuordnungen entfernen
                If HAENDLER_VERSION Then
                    If Not MANDANT1.Delete_MandantenDevice(device.DeviceNr, DeviceMandant, True) Then
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                    If zuoDeviceNr <> 0 AndAlso Not MANDANT1.Insert_MandantenDevice(zuoDeviceNr, intMandant, True, bolMndtInserted) Then
                        MousePointer = MousePointerConstants.vbDefault
                        GoTo CloseDialog
                    End If
                End If

                If Not GRUPPE1.Delete_Device_GpZuordnung(device.DeviceNr, bediener, DeviceMandant, True) Then
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
            End If
        End If
        If flgZuoDev Then
            If zuoDeviceNr = 0 Then
                intJournalMandant = DeviceMandant
            Else
                intJournalMandant = -1
            End If
            If DEVICE1.Delete_Device_Zuordnung(device.DeviceNr, bediener, intJournalMandant, False, intDeletedZuo) Then
                If ZuoDev.DeviceNr = 0 Then
                    intJournalMandant = intMandant
                Else
                    intJournalMandant = -1
                End If
                If zuoDeviceNr <> 0 AndAlso Not DEVICE1.Insert_Device_Zuordnung(zuoDeviceNr, device.DeviceNr, bediener, intJournalMandant, False, zuoMndtNr, intMasterID) Then
                    Rollback()
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
                If ZuoDev.DeviceNr > 0 And zuoDeviceNr > 0 Then
                    strMsg = USINGX.using2S("# -> #", DEVICE1.LeserName50(device.DeviceNr, ar(5), ar(8), ar(2)), DEVICE1.Get_LeserName50(zuoDeviceNr))
                    Write_Journal("U", TBL_GERAETEZUORDNUNG, "", strMsg, bediener, intMandant, False)
                End If
                If Not Commit() Then
                    Rollback()
                    MousePointer = MousePointerConstants.vbDefault
                    GoTo CloseDialog
                End If
            End If
        ElseIf flgDevDesc Then
            Send_OnlineCmd("DN", device.DeviceNr, 0, "null", True, 0, False)
        End If
        If flgDevDesc Or flgLeserName Or flgDcCm2 Or flgDevSNR Then
            If flgDevSNR Then
                strTMP1 = ar(2) & "." & ar(4) & " " & CheckSql(LG(719), True) 'wurde ersetzt durch
                HISTORY1.Write_DeviceHistory(ar(2) & ar(4), "", strTMP1, device.DeviceNr, intKomGehNr, bediener, device.DeviceMndt, False) 'alt
                If strNewDevTyp <> "" Then
                    ar(2) = strNewDevTyp
                End If
                HISTORY1.Write_DeviceHistory(ar(2) & txtEdit(2).Text, _
                                             txtEdit(7).Text, txtEdit(1).Text, _
                                             device.DeviceNr, intKomGehNr, bediener, device.DeviceMndt, True)
                If device.DeviceTyp.Value = "42" AndAlso DEVICE1.Write_DeviceOtherData(device.DeviceNr, 300, "DeviceSerienNr", txtEdit(2).Text) Then
                    Commit()
                End If
            Else
                HISTORY1.Write_DeviceHistory(ar(2) & ar(4), txtEdit(7).Text, txtEdit(1).Text, device.DeviceNr, intKomGehNr, bediener, device.DeviceMndt, True)
            End If
        End If
        If flgMandant Then
            HISTORY1.Write_DeviceHistory(ar(2) & ar(4), txtEdit(7).Text, _
                                         txtEdit(1).Text, device.DeviceNr, intKomGehNr, bediener, intMandant, True)
        End If
        If bolFullRefresh Then
            If DEFAULT_ELS_VERSION Then
                els5F.lv2.DoClick(True)
            Else
                els5F.Refresh_tv1(False, True, False)
            End If
        End If
        If CStr(Me.Tag) = "update" Then
            If flgAK Then '#13810 AK on/off
                If cbAK.SelectedIndex = 0 Then
                    Delete_OnlineCmd_Device(device.DeviceNr, True)
                End If
                Delete_OnlineStat_Device(device.DeviceNr, True)
            End If
            Send_OnlineCmd("RD", device.DeviceNr, 0, "null", True, intOldLineNr, False)

            If flgAK Then
                If cbAK.SelectedIndex = 1 AndAlso _
                   device.LineNr = 0 Then
                    Send_OnlineCmd("R2", device.DeviceNr, 0, "1", True, intOldLineNr, False)
                    If LINE1.MultiLine And LINE1.xLineCount > 1 Then
                        Send_OnlineCmd("R3", device.DeviceNr, 0, "null", True, intOldLineNr, False)
                    End If
                    If bolChangeLineNR_ToOnline Then
                        Send_OnlineCmd("PR", device.DeviceNr, 0, "PRIO3", True, 0, False)
                    Else
                        Send_OnlineCmd("SZ", device.DeviceNr, 0, "null", True, intOldLineNr, False)
                    End If
                End If
                If InStr("'24','31','33','35','63'", device.DeviceTyp.Value) > 0 Then
                    ' REFRESH HH-DropDown-Liste
                    els5F.Fill_HHeld_DropDownItems()
                End If
            End If
        Else
            Send_OnlineCmd("RD", device.DeviceNr, 0, "null", True, 0, False)
            If cbAK.SelectedIndex = 1 Then
                Send_OnlineCmd("R2", device.DeviceNr, 0, "1", True, 0, False)
                If LINE1.MultiLine And LINE1.xLineCount > 1 Then
                    Send_OnlineCmd("R3", device.DeviceNr, 0, "null", True, 0, False)
                End If
                Send_OnlineCmd("SZ", device.DeviceNr, 0, "null", True, 0, False)
            End If
        End If
        If flgFTagNr Then
            Send_OnlineCmd("FE", device.DeviceNr, 0, "null", True, 0, False)
        End If
        GRUPPE1.RechteAenderungenAnzeigen(zuoMndtNr, intDeletedZuo, intMasterID)
        If PRO_TRSMODE_INTELLIGENT Then
            If flgZuoDev AndAlso CStr(Me.Tag) = "update" _
               AndAlso InStr("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", _
                             AddHk(device.DeviceTyp.Value), CompareMethod.Text) > 0 Then
                strText = Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                strText = strText & vbNewLine & USINGX.using1S(LG(1522), device.DeviceDesc)
                MsgBox1(strText, MsgBoxStyle.Information, "")
            End If
        End If
        MousePointer = MousePointerConstants.vbDefault
        bolSaved = True
CloseDialog:
        If closeForm AndAlso (bolSaved OrElse CStr(Me.Tag) = "cancel") Then
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Function PortSqlValue(ByVal strPort As String) As String
        If Trim(strPort) = "" Then Return "null"
        Return CStr(valI(strPort, False))
    End Function

#End Region 'cmd - Button Routines

End Class
