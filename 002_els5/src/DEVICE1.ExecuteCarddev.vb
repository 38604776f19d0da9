Option Strict Off
Option Explicit On
Imports cyvilor
Imports calderio
Imports skwcomm4
Imports exccom4
Imports hli2odbc4

Partial Module DEVICE1

    Public Sub Execute_Carddev()
        Dim devices_r(,) As String
        Dim n As Integer
        Dim DeviceTyp As String
        Dim FieldStr As String
        Dim WhereStr As String
        Dim OrderByStr As String
        Dim rowanz As Integer
        Dim eof As Boolean, getRecOk As Boolean
        Dim countErr As Boolean
        Dim lvitem As ListViewItem
        Dim ImageKey As Integer
        Dim MsgTxt As String
        Dim DeviceTypShort As String
        Dim i1 As Integer, i2 As Integer, cnt2 As Integer
        Dim DeviceNrX As String
        Dim DeviceNr As Integer
        Dim cd As Boolean
        Dim DeviceTyp1 As String
        Dim ns As Integer
        Dim AuthTab As String
        Dim dlgResult As DialogResult
        Dim lv1 As ListViewItem
        Dim cntSim As Integer
        Dim cntFgx As Integer
        Dim cntZkt As Integer
        Dim cntCrm As Integer
        Dim cntDrm As Integer
        Dim cntWda As Integer
        Dim CardX As Integer
        Dim dmList As String, dmListX As String

        ns = Get_Count("quadalin.Devices", "", 1, countErr)
        If countErr Then Exit Sub

        n = 7 'domcom
        ReDim devices_r(0 To ns, 0 To n)

        AuthTab = "quadalin.VDevices"
        FieldStr = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,Max_Transponder"
        If ELSLINE_ONLINE2 Then
            WhereStr = using1S("where Status=1 and DeviceTyp in (#)", "'04','05','08','09'")
        Else
            WhereStr = "where Status=1"
        End If
        OrderByStr = "order by DeviceTyp,Beschreibung,LeserNr"
        CheckMandant = True
        getRecOk = ReadXRowsXFields(AuthTab, FieldStr, WhereStr, OrderByStr, n, ns, devices_r, 100, rowanz, eof, 0, 0)
        If Not getRecOk Then
            Erase devices_r
            Exit Sub
        End If
        With selectF
            If ELSLINE_ONLINE2 Then
                .Text = LG(316)
            Else
                .Text = LG(317)
            End If
            .lblSelect.Text = LG(310)
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(255), 126) 'Beschreibung
            .lvSelect.ColumnHeaders.Add(LG(256), 126) 'Type
            .lvSelect.ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center) 'MandantNr
            .lvSelect.ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center) 'Leser
            .lvSelect.MultiSelect = True
            .lvSelect.FitColumnWidth0(0, 126)
        End With

        If rowanz = 0 Then
            'ACHTUNG: Daten sind verwaist!!!
            If ELSLINE_ONLINE2 Then
                MsgTxt = LG(311)
            Else
                MsgTxt = LG(312)
            End If
            MsgBox1(MsgTxt, MsgBoxStyle.Information, "")
            Erase devices_r
            Exit Sub
        End If
        i2 = rowanz
        For i1 = 1 To i2
            DeviceTyp = devices_r(i1, 2)
            DeviceNrX = using2S("D-#-#", DeviceTyp, devices_r(i1, 1))
            cd = True
            'Lesen aller Device-Gruppen, die einen Transponder benötigen
            Select Case DeviceTyp
                Case "04", "05" 'LI1, LI1IP3
                    ImageKey = SEL_ICON_HANDHELD
                Case "08", "09" 'FGX, ZMX
                    ImageKey = SEL_ICON_PDA_OEM
                Case "0A", "0B" 'SimCard, CardFps
                    ImageKey = SEL_ICON_MODEM
                    cd = Check_DeviceZuo_ButPtg(devices_r(i1, 1))
                Case "11"
                    ImageKey = SEL_ICON_KNAUFZYL
                Case "12"
                    ImageKey = SEL_ICON_STG_MFS
                Case "13"
                    ImageKey = SEL_ICON_LESEREINHEIT
                Case "15"
                    ImageKey = SEL_ICON_STG_OEM
                Case "16"
                    ImageKey = SEL_ICON_STG_BUT
                Case "21", "22"
                    ImageKey = SEL_ICON_BSL_PRO
                Case "26", "2D", "2E", "2F"
                    ImageKey = SEL_ICON_STG_ACM
                Case "32", "34", "36", "3E"
                    ImageKey = SEL_ICON_STG_ACM
                Case "3F"
                    ImageKey = SEL_ICON_PELSAZO
                Case "40", "41", "49", "4B", "4D", "4F"
                    ImageKey = SEL_ICON_ZYL_PRO
                Case "42"
                    DeviceNr = valI(devices_r(i1, 1), False)
                    DeviceTyp1 = ""
                    If Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DeviceTyp1, "") Then Exit Sub
                    Select Case DeviceTyp1
                        Case "21", "22"
                            ImageKey = SEL_ICON_BSL_PRO
                        Case "26"
                            ImageKey = SEL_ICON_STG_ACM
                        Case "36"
                            ImageKey = SEL_ICON_STG_ACM
                        Case "47"
                            ImageKey = SEL_ICON_ZYL_ELS_47
                        Case "48"
                            ImageKey = SEL_ICON_ZYL_ELS_47
                        Case "28", "29"
                            ImageKey = SEL_ICON_GUARD_28
                        Case Else
                            ImageKey = SEL_ICON_ZYL_PRO
                    End Select
                Case "47"
                    ImageKey = SEL_ICON_ZYL_ELS_47
                Case "48"
                    ImageKey = SEL_ICON_ZYL_ELS_47
                Case "28", "29"
                    ImageKey = SEL_ICON_GUARD_28
                Case Else
                    cd = False
            End Select
            If cd Then
                lvitem = selectF.lvSelect.ListItems.Add(DeviceNrX, devices_r(i1, 5), ImageKey)
                Call incrI(cnt2, 1)
                devices_r(i1, 3) = Check_XL(DeviceTyp, devices_r(i1, 3), devices_r(i1, 7))
                lvitem.SubItems.Add(devices_r(i1, 3))
                lvitem.SubItems.Add(devices_r(i1, 1))
                lvitem.SubItems.Add(devices_r(i1, 4))
            End If
        Next i1

        Erase devices_r
        If cnt2 = 1 Then
            lv1 = selectF.lvSelect.ListItems(0)
            lv1.Selected = True
            If lv1.ImageIndex = 4 AndAlso Not ShowMandant Then GoTo cont1 'Single device, without MANDANT: Start directly programming process
        End If
check:
        If selectF.lvX.ListItems.Count > 0 Then selectF.lvX.Clear(False)
        selectF.Width = CPixelsX(8400)
        CenterForm(selectF, Nothing)
        selectF.HelpContextID = 6410
        dlgResult = selectF.ShowDialog()
        DoEvents(False)
        If dlgResult <> DialogResult.OK Then
            Exit Sub
        End If
cont1:
        cntFgx = 0
        cntSim = 0
        cntZkt = 0
        dmList = ""
        cntCrm = 0
        cntDrm = 0
        cntWda = 0
        CardX = 0
        With selectF.lvSelect
            For i1 = 0 To .ListItems.Count - 1
                If .ListItems(i1).Selected Then
                    DeviceTyp = Mid$(.ListItems(i1).Name, 3, 2)
                    Select Case DeviceTyp
                        Case "04", "05", "08", "09" 'LI1, LIP3, FGX
                            dmList = Mid$(.ListItems(i1).Name, 6)
                            cntFgx += 1
                        Case "0A", "0B" 'Sim
                            DeviceNrX = str0(valI(Mid$(.ListItems(i1).Name, 6), False), 8)
                            selectF.lvX.ListItems.Add(DeviceNrX)
                            Call incrI(cntSim, 1)
                        Case Else
                            If dmList <> "" Then dmList &= ","
                            dmList &= Mid$(.ListItems(i1).Name, 6)
                            Call incrI(cntZkt, 1)
                            DeviceTyp1 = ""
                            If DeviceTyp = "42" Then
                                If Not Get_DeviceOtherData(valI(Mid$(.ListItems(i1).Name, 6), False), 300, "DeviceTyp", DeviceTyp1, "") Then Exit Sub
                            Else
                                DeviceTyp1 = DeviceTyp
                            End If
                            Select Case DeviceTyp1
                                Case "15"
                                    Call incrI(cntCrm, 1)
                                Case "16"
                                    Call incrI(cntDrm, 1)
                                Case "21", "22" 'CRE, HRE:
                                    Call incrI(CardX, 1)
                                Case "32", "34", "36", "3E", "3F" 'WDA,GWDA,GAC,WDG,WG:
                                    Call incrI(cntWda, 1)
                                Case "40", "41", "49", "4B", "4D", "4F" 'CAM, WCA, BAC, LI4HBS, LI4KRT, LI4KP06:
                                    Call incrI(CardX, 1)
                                Case "47"
                                    Call incrI(CardX, 1)
                                Case Else
                                    Call Beep()
                            End Select
                    End Select
                End If
            Next i1
        End With
        If cntFgx > 0 Then
            MsgTxt = ""
            If cntZkt > 0 Then
                'Object initiation only for cards/smartcards possible
                MsgTxt = LG(313)
            ElseIf cntFgx > 1 Then
                MsgTxt = LG(314)
            End If
            If MsgTxt <> "" Then
                MsgTxt = MsgTxt & vbCrLf & LG(315)
                MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
                GoTo check
            End If
        End If
        If cntSim > 0 Then
            MsgTxt = ""
            If cntZkt > 0 Then
                MsgTxt = LG(828)
            ElseIf cntSim > 1 Then
                MsgTxt = LG(829)
            End If
            If MsgTxt <> "" Then
                MsgTxt = MsgTxt & vbCrLf & LG(315)
                MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
                GoTo check
            End If
        End If
        If cntCrm > 0 AndAlso cntZkt > cntCrm Then
            DeviceTypShort = "ELS-P"
            MsgTxt = using1S(LG(1062), DeviceTypShort)
            MsgTxt = MsgTxt & vbCrLf & LG(315)
            MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
            GoTo check
        End If
        If cntDrm > 0 Then
            If cntZkt > cntDrm Then
                DeviceTypShort = "Door butler"
                MsgTxt = using1S(LG(1062), DeviceTypShort)
                MsgTxt = MsgTxt & vbCrLf & LG(315)
                MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
                GoTo check
            End If
            If cntDrm > 1 Then
                DeviceTypShort = "Door butler"
                MsgTxt = using1S(LG(1061), DeviceTypShort)
                MsgTxt = MsgTxt & vbCrLf & LG(315)
                MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
                GoTo check
            End If
        End If
        If cntWda > 0 AndAlso cntZkt > cntWda Then
            DeviceTypShort = "Door AccessManager"
            MsgTxt = using1S(LG(1062), DeviceTypShort)
            MsgTxt = MsgTxt & vbCrLf & LG(315)
            MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
            GoTo check
        End If
        If CardX > 0 AndAlso cntZkt > 1 Then
            dmListX = selectF.lvSelect.SelectedItemsString(3, ",")
            MsgTxt = Format2(LG(317), dmListX)
            MsgTxt = MsgTxt & vbCrLf & LG(315)
            MsgBox1(MsgTxt, MsgBoxStyle.Exclamation, "")
            GoTo check
        End If
        Call Execute_CarddevX(dmList)
    End Sub

    Public Sub Execute_Accessdev(DeviceSelect As String)
        Dim sqlstr As String
        Dim AuthTab As String
        Dim Cnt As Integer
        Dim DevicesX As Boolean
        Dim Cards As Boolean
        Dim CamsX As Boolean
        Dim s As String
        Dim si As Integer, se As Integer
        Dim dlgResult As DialogResult

        If ShowMandant AndAlso Not Mandant0_AllOk Then
            MsgBoxDbg("Invalid call to Execute_Accessdev(): (ShowMandant=True)", MsgBoxStyle.Exclamation, "ELS5 <Internal error>")
            Exit Sub
        End If

        AuthTab = "quadalin.Devices"
        sqlstr = "select DeviceNr from " & AuthTab
        sqlstr &= using1S(" where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
        If DeviceSelect <> "" Then
            sqlstr &= " and " & DeviceSelect
        End If
        MANDANT1.MandantSelectX1(mandant.MandantNr, AuthTab, sqlstr)

        If Get_TaggedDevices(sqlstr, Cnt, DevicesX, Cards, CamsX, False) Then
            If Cnt = 0 Then
                'ACHTUNG: Daten sind verwaist!!!
                MsgBox1(LG(318), MsgBoxStyle.Information, "")
                Exit Sub
            End If
            If DATABASE.ConnectAsQuadalin() Then
                granteditF.Tag = CStr(Cnt)
                granteditF.cmdOk.Tag = "Key_Stamms"
                granteditF.cmdEsc.Tag = "0"
                If DeviceSelect = "" Then
                    granteditF.lvDevices.Tag = ""
                Else
                    granteditF.lvDevices.Tag = "1"
                End If
                dlgResult = granteditF.ShowDialog()
                DoEvents(False)
                If dlgResult = DialogResult.OK Then
                    si = valI(CStr(granteditF.cmdOk.Tag), False)
                    Select Case si
                        Case 0
                            s = LG(1083) 'nothing changed
                        Case 1
                            s = LG(1081) 'one device
                        Case Else
                            s = using1I(LG(1082), si) 'devices changed
                    End Select
                    se = valI(CStr(granteditF.cmdEsc.Tag), False)
                    If se > 0 Then
                        s &= vbCrLf & vbCrLf
                        If se = 1 Then
                            s &= LG(319) 'a device was no longer valid
                        Else
                            s &= using1I(LG(320), se) 'devices no longer valid
                        End If
                        s = s & vbCrLf & LG(321) 'Access authorization was withdrawn
                    End If
                    MsgBox1(s, MsgBoxStyle.Information, "")
                End If
                granteditF.Unload()
            End If
            DATABASE.DisconnectQuadalin()
        End If
    End Sub

    Public Sub Execute_ProgdevX(ByVal DeviceNrX As String)
        Dim MousePointerX As Integer
        Dim dlgResult As DialogResult
        MousePointerX = ScreenMousePointer
        If MousePointerX = 0 Then ScreenMousePointer = 11 'Hourglass
        Call Check_StammGueltigVon()
        Call Check_StammGueltigBis()
        Call Check_StammGueltigX()
        ScreenMousePointer = MousePointerX

        progselF.HelpContextID = 6110

        dlgResult = progselF.ShowDialog()
        DoEvents(False)
        If dlgResult <> DialogResult.OK Then
            progselF.Unload()
            Exit Sub
        End If

        Dim device As Form
        device = deviceF 'needed for correct process
        progdevF.Tag = DeviceNrX
        progdevF.ShowDialog()
        DoEvents(False)
        progdevF.Unload()
        SelectedHhXxx = ""
        progselF.Unload()
    End Sub

End Module
