' Fills the list view lv2 with devices for the node selected in els5F.tv1, in a mode chosen by
' global flags: general, area, modem or online device list. Get_Devices_lv2 first sets the title,
' help topic and status bar text. It then builds tagged columns on els5F.lvCol and copies them to
' lv2. Next it counts the devices and reads up to that many rows of 15 fields from a view picked
' by mode, turning each row into a ListViewItem whose icon and flags depend on its two-character
' device type. Where door and motor control applies, devices with Status "1" may be polled and
' their state written into the door column. Handle_Refresh_lv2 runs in phases 1, 2 and 3 around
' the fill, and the row matching xDeviceNr is selected at the end.
Option Strict Off
Option Explicit On

Imports cyvilor
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Color
Imports System.Windows.Forms.ListViewItem


Partial Module DEVICE1
	'******************************************************************************************
	'Zweck:  Geräteliste
    '******************************************************************************************
    Function Get_Devices_lv2(ByVal xDeviceNr As Integer, ByVal lv2 As ctrl_lv,
                             ByVal IsRefresh As Boolean) As Boolean
        ' Caches the lv2 column index for each column tag, looked up on the first row. Slots 1 to
        ' 10 are used, and 0 means the column is absent, so every row then skips that sub-item.
        Dim colTAG_indx(10) As Integer
        Dim cx As Integer
        Dim lvi As ListViewItem = Nothing, New_lvi As ListViewItem = Nothing
        Dim DeviceNr, DeviceTyp, DeviceTypDesc, Leser_str, DeviceSerienNr_str As String
        Dim Status_Str As String, LeserNr, Netz, Bereich, StatusNr As String
        Dim DeviceNrInt, LeserNrInt As Int32, Mandant_Str As String, DtzPoll As Boolean
        Dim L As String, SerNrLen As String, DeviceTypInt As Integer, DeviceNrStr As String
        Dim SortField As String, TelegrammTyp As String, nn As String, hd As String
        Dim SQL_TABLE As String, SQL_FELDER As String, SQL_FILTER As String, SQL_SORT As String
        Dim AnzFelder As Int32, AnzSaetze As Int32, rowActive As Boolean
        Dim s As String, ds_tab(,) As String, PollTime As Boolean, DoorOpenHandling As Boolean
        Dim NoSchliessAnlage As Boolean, DeviceDesc As String, ColIdx As Integer
        Dim IsDoorCtrl As Boolean, SkipDoorStat As Boolean, c_cpls As Integer, TabIndx As Integer
        Dim TYPNr As String, Zusatz As String, HostAdr As String, HostPort As String
        Dim TimeStr1 As String, TimeStr2 As String, IsDK04 As Boolean, IsDX4P As Boolean
        Dim NoLienCtrl As Boolean, c_support_match As Boolean, model1 As Boolean, LineDoorCtrl As Boolean
        Dim pk As Boolean, LineNr As String, LineNrInt As Integer, C2 As String
        Dim LineHostAdr As String, LineHostPort As String, SrvIndx As Integer
        Dim c_model003 As Boolean, c_model0102 As Boolean, c_deviceonline As Boolean
        Dim c_power As Boolean, c_motor As Boolean, c_oeffnsensor As Boolean
        Dim IsDiskStation As Boolean, canSend As Boolean, TranspCount As String
        Dim AusstellNr As String, m As String, p As String, q As String
        Dim ExitNow As Boolean

        ' And and AndAlso bind tighter than OrElse, so this reads as XXX_ELS_DEVICES OrElse
        ' ((USE_AREA_ZUO And Not XXX_V10_DEVICES) AndAlso the list is an area, modem or online
        ' list). The result decides whether the door and sabo columns exist and whether any device
        ' is polled.
        Dim UseDoorAndMotorCtrl As Boolean = XXX_ELS_DEVICES OrElse USE_AREA_ZUO And Not XXX_V10_DEVICES _
              AndAlso (IsAreaDeviceList Or IsModemDeviceList Or IsOnlineDeviceList)
        ' A demo version never gets door or motor columns or polling, whatever the flags above
        ' give.
        If UseDoorAndMotorCtrl Then UseDoorAndMotorCtrl = Not DEMO_VERSION
        ' For a modem device list, the device number to highlight comes from part 3 of the
        ' selected node's name and replaces the argument.
        If IsModemDeviceList Then xDeviceNr =
            valI(tvlv_SplitX(els5F.tv1.SelectedNode.Name, 3), False)

        ' Phase 1 of the refresh handling; phase 2 runs for each added item and phase 3 after the
        ' loop, always with the same IsRefresh flag.
        Handle_Refresh_lv2(1, lv2, lvi, IsRefresh)

        els5F.lv2_ClearTitle(True)

        ' The tag tells area device lists apart from the other device lists.
        If IsAreaDeviceList Then
            lv2.Tag = "Key_Area_Devices"
        Else
            lv2.Tag = "Key_Devices"
        End If

        Last_Edit = LG(289)
        els5F.HelpContextID = 4210

        nn = els5F.tv1.SelectedNode.Text
        If IsAreaDeviceList Then
            hd = LG(1040) & ": " & nn
            els5F.lblTitle.Text = using1S(LG(1031), hd)
            els5F.HelpContextID = 4236
        Else
            If Not IsModemTv Then
                If USE_AREA_ZUO Then
                    hd = tvlv_SplitX(els5F.tv1.SelectedNode.Name, 1)
                    ' Part 1 of the node name picks the titled variant: "X0" and "X1" share a
                    ' title but have different help topics, and any other value falls back to the
                    ' generic title.
                    Select Case hd
                        Case "X0"
                            els5F.lblTitle.Text = using1S(LG(545), nn)
                            els5F.HelpContextID = 4251
                        Case "X1"
                            els5F.lblTitle.Text = using1S(LG(545), nn)
                            els5F.HelpContextID = 4246
                        Case Else
                            els5F.lblTitle.Text = LG(288)
                    End Select
                Else
                    els5F.lblTitle.Text = LG(288)
                End If
            Else
                If IsModemDeviceList Then
                    hd = LG(1072) & ": " & nn
                    els5F.lblTitle.Text = using1S(LG(1031), hd)
                Else
                    els5F.lblTitle.Text = using1S(LG(545), nn)
                    ' A modem tree node that is not a modem device list also changes the status
                    ' bar text to the upper-cased LG(811).
                    Last_Edit = UCase(LG(811))
                End If
                els5F.HelpContextID = 4241

            End If
        End If

        ' Keeps whichever title the branches above set.
        Last_EditTitle = els5F.lblTitle.Text

        els5F.sb2.Items(0).Text = Last_Edit

        ' The reader number width sizes the reader column and pads each reader cell. For example,
        ' a width of 14 gives a column of MaxI(80, 98) = 98. If ExitNow is set, the function
        ' leaves with its default False before lv2 gets columns.
        LeserNrLen = Get_LeserLen(ExitNow)
        If ExitNow Then Exit Function

        ' Each column gets a tag so the row loop can find its index whatever optional columns were
        ' added. The order here must match the order of SubItems.Add below, because sub-items are
        ' appended by position.
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width

            ' This first column shows the item text, the description, so no sub-item is added for
            ' it.
            .ColumnHeaders.Add(LG(255), 140)                 ' Bezeichnung
            .SetColumnTag("desc")

            If Not V10_VERSION Then
                .ColumnHeaders.Add(LG(256), 140)             '     Typ 
                .SetColumnTag("dtyp")
            End If

            If Not IsModemList Then
                .ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)  ' Nr
                .SetColumnTag("d_id")

            End If

            If UserIsDBA AndAlso Not IsModemList Then
                .ColumnHeaders.Add(LG(290), 81)               '     SerienNummer
                .SetColumnTag("dsnr")
            End If

            ' Modem lists head the reader column with LG(226) and have no Nr or serial column.
            If IsModemList Then
                .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            End If
            .SetColumnTag("lesr")

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center) '     Mandant
                .SetColumnTag("mndt")
            End If

            .ColumnHeaders.Add(LG(292), 87) '     Status
            .SetColumnTag("stat")

            If UseDoorAndMotorCtrl Then
                .ColumnHeaders.Add(LG(293), 75, HorizontalAlignment.Center)               '     Tuer
                .SetColumnTag("door")

                .ColumnHeaders.Add(LG(294), 75, HorizontalAlignment.Center)                '     Sabo 
                .SetColumnTag("sabo")
            End If

            .ColumnHeaders.Add(LG(150), 103)             ' letzte aenderung am
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), 113)             ' letzte aenderung von
            .SetColumnTag("gvon")

            .FitColumnWidth1(1, 2100)
        End With

        ' Only lv2 receives the finished header set; els5F.lvCol is rebuilt from scratch on every
        ' call.
        CopyColumnHeaders(els5F.lvCol, lv2)

        '*** Geraete
        Dim table_name As String = "quadalin.Devices"
        ' The first pass only counts the rows of quadalin.Devices, into ds_tab(1, 1), to size the
        ' array for the real read.
        Dim fields As String = "count(*)"
        Dim filter As String = ""
        Dim sort As String = ""
        AnzFelder = 1
        AnzSaetze = 1
        ReDim ds_tab(AnzSaetze, AnzFelder)
        Dim ds_anz As Int32
        Dim last_row As Boolean
        CheckMandant = True
        Dim ok_read As Boolean = ReadXRowsXFields(table_name, fields, filter, sort, AnzFelder,
                                                  AnzSaetze, ds_tab, 100, ds_anz, last_row, 0, 0)
        If ok_read Then

            AnzSaetze = valI(ds_tab(1, 1), False)
            ' With no devices, the function returns True with columns but no rows, and refresh
            ' phase 3 is not called.
            If AnzSaetze = 0 Then Return True

            ' ds_tab columns follow this order: 1 DeviceNr, 2 DeviceTyp, 3 type description, 4
            ' serial, 5 LeserNr, 6 host address, 7 host port, 8 Beschreibung, 9 Status, 10 and 11
            ' last change date and user, 12 MandantNr, 13 DX_C2, 14 Max_Transponder, 15 LineNr.
            fields = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr," &
                    "TCP_HostAdresse,TCP_HostPort,Beschreibung,Status," &
                    "LetzteAenderung_am,LetzteAenderung_von,MandantNr,DX_C2,Max_Transponder,LineNr"

            ' Area and modem lists show only the devices assigned to the handheld xDeviceNr.
            If IsAreaDeviceList Or IsModemDeviceList Then

                table_name = "quadalin.VDevice_Zuordnung"
                filter = "where HandheldNr=" & xDeviceNr

            Else

                table_name = "quadalin.VDevices"

                If USE_AREA_ZUO Then

                    ' Modem lists take types 0A and 0B; all other lists take the fixed type set
                    ' below.
                    If IsModemList Then
                        filter = using1S("where DeviceTyp in (#)", "'0A','0B'")
                    Else
                        filter = using1S("where DeviceTyp in (#)",
                                                    "'11','12','13','14','15','16','18','20','21','22','26'," &
                                                    "'2E','2F','32','34','36','3C','3E','3F','40','41','42','47'," &
                                                    "'48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")

                        ' Subquery of every device assigned to some handheld, used below to
                        ' exclude assigned devices.
                        hd = using1S("select DeviceNr from # where HandheldNr >0",
                                                        "quadalin.VDevice_Zuordnung")

                        ' "X1" nodes list Status 1 devices, and exclude assigned ones only when
                        ' ELSLINE_ONLINE2 is set.
                        If tvlv_SplitX(els5F.tv1.SelectedNode.Name, 1) = "X1" Then
                            If ELSLINE_ONLINE2 Then
                                filter &= using1S(" and Status=1 and Not DeviceNr in (#)", hd)
                            Else
                                filter &= " and Status=1"
                            End If
                        Else
                            ' The "tvlv-geraet" node lists every device of the chosen types that
                            ' is not assigned to a handheld, with any status.
                            If els5F.tv1.SelectedNode.Name = "tvlv-geraet" Then
                                filter &= using1S(" and Not DeviceNr in (#)", hd)
                            Else
                                ' Other nodes list Status 0 devices. With ELSLINE_ONLINE2 the
                                ' handheld exclusion is dropped, and with AUSSENSTELLEN devices
                                ' assigned to 0A or 0B types are excluded instead.
                                If ELSLINE_ONLINE2 Then

                                    filter &= " and Status=0"

                                    If AUSSENSTELLEN Then
                                        hd = using2S("select DeviceNr from # where ZuoDeviceTyp in (#)",
                                            "quadalin.VDevice_Zuordnung2", "'0A','0B'")
                                        filter &= using1S(" and not DeviceNr in (#)", hd)
                                    End If

                                Else
                                    filter &= using1S(" and Status=0 and Not DeviceNr in (#)", hd)
                                End If
                            End If
                        End If

                    End If

                Else
                    ' Without area assignment, every device except type FF is listed.
                    table_name = "quadalin.VDevices"
                    filter = using1S("where DeviceTyp <> '#'", "FF")
                End If

            End If

            ' AnzSaetze still holds the count from the first pass and serves as the row limit of
            ' this read.
            sort = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
            AnzFelder = 15
            ReDim ds_tab(AnzSaetze, AnzFelder)
            CheckMandant = True
            ok_read = ReadXRowsXFields(table_name, fields, filter, sort, AnzFelder,
                                                  AnzSaetze, ds_tab, 100, ds_anz, last_row, 0, 0)
            If ok_read Then

                ' ds_tab is addressed from 1; ds_anz is the number of rows actually read.
                For r As Int32 = 1 To ds_anz

                    DeviceNrInt = valI(ds_tab(r, 1), False)
                    HostAdr = ds_tab(r, 6)
                    HostPort = ds_tab(r, 7)

                    ' Type codes are matched as two-character strings, so a value of any other
                    ' length goes through str0S with width 2. The serial goes through str0S with
                    ' width 8 in the same way.
                    If Len(ds_tab(r, 2)) <> 2 Then
                        DeviceTyp = str0S(ds_tab(r, 2), 2)
                    Else
                        DeviceTyp = ds_tab(r, 2)
                    End If

                    If Len(ds_tab(r, 4)) <> 8 Then DeviceSerienNr_str = str0S(ds_tab(r, 4), 8) _
                                            Else DeviceSerienNr_str = ds_tab(r, 4)

                    ' Type "0A" with number 17 gives the item key "D-0A-17". Serial "00001234"
                    ' gives SortField "0A.00001234", which is shown in the serial column for DBA
                    ' users.
                    DeviceNr = using2S("D-#-#", DeviceTyp, DeviceNrInt)
                    SortField = using2S("#.#", DeviceTyp, DeviceSerienNr_str)

                    ' These flags are set only by some cases below, so they must be cleared for
                    ' every row.
                    IsDoorCtrl = False
                    DtzPoll = False
                    NoSchliessAnlage = False
                    NoLienCtrl = False
                    LineDoorCtrl = False
                    TranspCount = ""
                    ' The device type chooses the icon ColIdx and the flags. IsDoorCtrl, DtzPoll,
                    ' or NoLienCtrl without NoSchliessAnlage keep a device from being polled.
                    ' NoLienCtrl together with NoSchliessAnlage renames the sabo column.
                    ' NoSchliessAnlage or LineDoorCtrl enables the line-based status. The first
                    ' matching Case wins.
                    Select Case DeviceTyp

                        Case "04", "05", "06", "07"    'DK_04, DL04A,B,C
                            ColIdx = 4
                            IsDoorCtrl = True

                        Case "08", "09"    'LS-24MP/LS-36P
                            ColIdx = 40
                            IsDoorCtrl = True
                        Case "0A", "0B"    'DK08LAUT, DK08LAUTSE
                            ColIdx = 17
                            IsDoorCtrl = True
                            NoSchliessAnlage = True
                        Case "0E"    'Portier
                            ColIdx = 43
                            DtzPoll = True

                        Case "11"    'net 100
                            ColIdx = 3
                            NoSchliessAnlage = True
                        Case "12"    'IMP
                            ColIdx = 6
                            NoSchliessAnlage = True
                        Case "13"    'UVT
                            ColIdx = 20
                            NoSchliessAnlage = True
                        Case "14"    'VC22
                            ColIdx = 24
                            NoSchliessAnlage = True
                        Case "15"    'HTL850, HTL825, HTL415, HTL855, HTL850-2A, HTL855-2A
                            ColIdx = 38
                            NoSchliessAnlage = True
                        Case "16"    'DCF77
                            ColIdx = 43
                            NoSchliessAnlage = True
                        Case "18"    'PZ02
                            ColIdx = 48
                            NoSchliessAnlage = True

                        Case "21"    'MS500
                            ColIdx = 69
                            NoLienCtrl = True
                            LineDoorCtrl = True

                        Case "22"    'SAT-33R / SAT35R / SAT35R2A
                            ColIdx = 69
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "31", "33", "35"   'ID01, ID02,ID03
                            ColIdx = 57
                            DtzPoll = True

                        Case "24", "63"   'VE-09, VZ-09
                            ColIdx = 57
                            DtzPoll = True

                        Case "32", "34", "36", "3C", "3E"   'VC22, VC26, VC54, VC52, VC53
                            ColIdx = 57
                            NoSchliessAnlage = True

                        Case "3F"   'VC65 / TintenFass
                            ColIdx = 67
                            NoSchliessAnlage = True

                        Case "40", "41", "49", "4D" 'VC22P2 / VC26P2
                            ColIdx = 63
                            NoLienCtrl = True
                            LineDoorCtrl = True

                        Case "4B", "4F" 'VC32P2 / VC36P2
                            ColIdx = 63
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "42"    'VC22Sabo
                            ' Type 42 covers several variants, so its real type code is read into
                            ' TranspCount. A failed read leaves the function with False and lv2
                            ' partly filled. The inner Select mirrors the outer cases for that
                            ' code.
                            If Not Get_DeviceOtherData(DeviceNrInt, 300, "DeviceTyp", TranspCount, "") Then Exit Function

                            Select Case TranspCount 'Device Info Code

                                Case "21" 'MS500
                                    ColIdx = 69
                                    NoLienCtrl = True
                                    LineDoorCtrl = True
                                Case "22" 'SAT-33R / SAT35R2A
                                    ColIdx = 69
                                    NoLienCtrl = True
                                    NoSchliessAnlage = True
                                Case "26"
                                    ColIdx = 57
                                    NoSchliessAnlage = True
                                Case "36"
                                    ColIdx = 57
                                    NoSchliessAnlage = True
                                Case "47" 'STW
                                    ColIdx = 72
                                    NoLienCtrl = True
                                    NoSchliessAnlage = True
                                Case "48" 'STW
                                    ColIdx = 72
                                    NoLienCtrl = True
                                    NoSchliessAnlage = True
                                Case "28", "29" 'STG
                                    ColIdx = 75
                                    NoLienCtrl = True
                                    NoSchliessAnlage = True
                                Case "4B", "4F" 'VC32Sabo, VC36Sabo
                                    ColIdx = 63
                                    NoLienCtrl = True
                                    NoSchliessAnlage = True
                                Case Else
                                    ColIdx = 63
                                    NoLienCtrl = True
                                    LineDoorCtrl = True
                            End Select

                        Case "47", "48" 'STW
                            ColIdx = 72
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "28", "29" 'STG
                            ColIdx = 75
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "50", "53", "58", "5C" 'HTL1.5 Sabo, HTL2 Sabo
                            ColIdx = 63
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "26", "2E", "2F", "62" 'Stw Sabo
                            ColIdx = 57
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        Case "71" 'DK04 S0
                            ColIdx = 69
                            NoLienCtrl = True
                            NoSchliessAnlage = True

                        ' Unlisted types keep every flag False, so with Status "1" they are
                        ' polled, subject to the send checks below.
                        Case Else               'Andere
                            ColIdx = 7

                    End Select

                    ' Status "1" shows LG(249), and anything else shows LG(248). On line setups
                    ' (MultiLine or SingleLine), a NoSchliessAnlage or LineDoorCtrl device with
                    ' LineNr "0" shows dots instead.
                    Select Case ds_tab(r, 9)

                        Case "1"
                            Status_Str = LG(249)   'defekt

                        Case Else

                            If (NoSchliessAnlage Or LineDoorCtrl) And (MultiLine Or SingleLine) Then
                                If (ds_tab(r, 15)) = "0" Then        '0 = unbekannte Line
                                    Status_Str = ".........."
                                Else
                                    Status_Str = LG(248)  'unbekannt
                                End If
                            Else
                                Status_Str = LG(248)  'unbekannt
                            End If

                    End Select

                    ' The item is keyed by DeviceNr, shows Beschreibung and uses ColIdx as its
                    ' image index.
                    lvi = lv2.ListItems.Add(DeviceNr, ds_tab(r, 8), ColIdx)
                    Handle_Refresh_lv2(2, lv2, lvi, IsRefresh)

                    ' Rows with MandantNr "0" are drawn in QBColor(1).
                    If ds_tab(r, 12) = "0" Then lvi.ForeColor = ColorTranslator.FromOle(QBColor(1))

                    ' TranspCount has two characters only after a type 42 lookup. Then the
                    ' description comes from xDeviceTypen at the value valHexStrI gives for the
                    ' real type code. Every other row goes through Check_XL with Max_Transponder.
                    If TranspCount.Length = 2 Then
                        DeviceTypInt = valHexStrI(TranspCount)
                        DeviceTypDesc = xDeviceTypen(DeviceTypInt)
                        ds_tab(r, 3) = Format2(DeviceTypDesc, ds_tab(r, 3))
                    Else
                        'check if xl Device
                        ds_tab(r, 3) = Check_XL(DeviceTyp, ds_tab(r, 3), ds_tab(r, 14))
                    End If

                    ' The index lookup runs only when r = 1, so this relies on every row adding
                    ' the same sub-items in the same order.
                    If r = 1 Then If lv2.GetColumnTagIndex("dtyp", cx) Then colTAG_indx(1) = cx
                    If colTAG_indx(1) > 0 Then lvi.SubItems.Add(Format2(ds_tab(r, 3), SplitField(ds_tab(r, 13), DeviceTyp)))


                    If Not IsModemList Then
                        If r = 1 Then If lv2.GetColumnTagIndex("d_id", cx) Then colTAG_indx(2) = cx
                        If colTAG_indx(2) > 0 Then lvi.SubItems.Add(ds_tab(r, 1))

                        If UserIsDBA Then
                            If r = 1 Then If lv2.GetColumnTagIndex("dsnr", cx) Then colTAG_indx(3) = cx
                            If colTAG_indx(3) > 0 Then lvi.SubItems.Add(SortField)
                        End If

                    End If

                    If r = 1 Then If lv2.GetColumnTagIndex("lesr", cx) Then colTAG_indx(4) = cx
                    ' The reader number is padded to LeserNrLen so the cells line up.
                    If colTAG_indx(4) > 0 Then lvi.SubItems.Add(strSpaceS(ds_tab(r, 5), LeserNrLen))

                    If ShowMandant Then
                        If r = 1 Then If lv2.GetColumnTagIndex("mndt", cx) Then colTAG_indx(5) = cx
                        If colTAG_indx(5) > 0 Then lvi.SubItems.Add(ds_tab(r, 12))
                    End If

                    If r = 1 Then If lv2.GetColumnTagIndex("stat", cx) Then colTAG_indx(6) = cx
                    If colTAG_indx(6) > 0 Then lvi.SubItems.Add(Status_Str)

                    ' Door and sabo cells start as dots. TabIndx keeps the door column for
                    ' Set_DevStat after polling; it is never reset, so once found it stays set for
                    ' all later rows.
                    If UseDoorAndMotorCtrl Then
                        If r = 1 Then If lv2.GetColumnTagIndex("door", cx) Then colTAG_indx(7) = cx
                        If colTAG_indx(7) > 0 Then
                            lvi.SubItems.Add("..........")
                            TabIndx = colTAG_indx(7)
                        End If

                        If r = 1 Then If lv2.GetColumnTagIndex("sabo", cx) Then colTAG_indx(8) = cx
                        If colTAG_indx(8) > 0 Then
                            lvi.SubItems.Add("..........")

                            ' As soon as any row has both flags, the header becomes "LG(1468) /
                            ' LG(294)" with width 95. Comparing against LG(294) keeps later rows
                            ' from prefixing it again.
                            If NoLienCtrl And NoSchliessAnlage Then

                                If lv2.ColumnHeaders(colTAG_indx(8)).Text = LG(294) Then
                                    lv2.ColumnHeaders(colTAG_indx(8)).Text = LG(1468) & " / " & LG(294)    'Teilemotor
                                    lv2.ColumnHeaders(colTAG_indx(8)).Width = 95
                                End If
                            End If
                        End If
                    End If

                    If r = 1 Then If lv2.GetColumnTagIndex("g_am", cx) Then colTAG_indx(9) = cx
                    If colTAG_indx(9) > 0 Then lvi.SubItems.Add(DateTimeDbToSort(ds_tab(r, 10)))

                    If r = 1 Then If lv2.GetColumnTagIndex("gvon", cx) Then colTAG_indx(10) = cx
                    If colTAG_indx(10) > 0 Then lvi.SubItems.Add(ds_tab(r, 11))

                    ' Not binds tighter than And, and And binds tighter than Or. Type "21"
                    ' (NoLienCtrl only) is therefore never polled, while type "22" (NoLienCtrl and
                    ' NoSchliessAnlage) is polled when its Status is "1". Door controllers and
                    ' DtzPoll types are never polled.
                    PollTime = (UseDoorAndMotorCtrl AndAlso ds_tab(r, 9) = "1" AndAlso Not _
                                (IsDoorCtrl Or DtzPoll Or NoLienCtrl _
                                         And Not NoSchliessAnlage))


                    If PollTime Then

                        ' With ELSLINE_ONLINE2, the status comes from Get_OnlineStat instead of a
                        ' message sent to the device.
                        If ELSLINE_ONLINE2 Then
                            Status_Str = Get_OnlineStat(DeviceNrInt, ExitNow)
                            If ExitNow Then Exit Function
                        Else

                            'only poll "connected" devices, check device data
                            canSend = True
                            ' For a device with a host address whose DX_S0 is "2" or "4", sending
                            ' requires a DX_C3 value of exactly 46 characters. Devices without a
                            ' host address skip this check.
                            If HostAdr <> "" Then

                                SQL_FILTER = "where DeviceNr=" & DeviceNrInt

                                hd = Get_Field("quadalin.Devices", "DX_S0", SQL_FILTER, ExitNow, False)
                                If ExitNow Then Exit Function

                                '*** Wenn Schnittstelle LAN, T-Box .. dann Adresse auslesen
                                If hd = "2" Or hd = "4" Then

                                    '*** c_support FehlerBit = Adresse fehlt
                                    hd = Get_Field("quadalin.Devices", "DX_C3", SQL_FILTER, ExitNow, False)
                                    If ExitNow Then Exit Function
                                    canSend = Len(hd) = 46

                                End If

                            End If

                            If canSend Then
                                ' Types 42 and 47 are never sent to. Types 4B and 4F follow the
                                ' current ELSLINE_ONLINE2 value. Mifare devices are also excluded.
                                Select Case DeviceTyp

                                    Case "42", "47"
                                        canSend = False  'STW, SatZu
                                    Case "4B", "4F"
                                        canSend = ELSLINE_ONLINE2 'VC32Sabo, VC36Sabo
                                    Case Else

                                        If IsMifareDevice(DeviceTyp, True) Then canSend = False
                                End Select

                            End If

                            If canSend Then
                                ' Sends the "R" request to the device's host and port, using the
                                ' serial and the item key.
                                DOMCOM1.Send_DomCom(HostAdr, HostPort, DeviceTyp, DeviceSerienNr_str, lvi.Text, "R", -1, 0, IsDoorCtrl, Status_Str)
                            Else
                                ' Devices that cannot be asked show LG(351) instead of a polled
                                ' state.
                                Status_Str = LG(351)  'wird nicht ausgewertet
                            End If

                        End If

                        ' The polled status is written into the row only when a door column
                        ' exists.
                        If TabIndx > 0 Then

                            Set_DevStat(DeviceTyp, DeviceNrInt, Status_Str, lvi, TabIndx)

                        End If

                    End If

                    ' Only the first row whose number equals xDeviceNr is remembered for
                    ' selection.
                    If (Not rowActive) AndAlso xDeviceNr = DeviceNrInt Then
                        New_lvi = lvi
                        rowActive = True
                    End If

                Next

                ' Only a full load moves the selection here; a refresh leaves it alone.
                If Not IsRefresh Then
                    If rowActive Then
                        New_lvi.EnsureVisible()
                        New_lvi.Selected = True

                    End If
                End If

                Handle_Refresh_lv2(3, lv2, lvi, IsRefresh)

                ' True only when both reads succeed; a failed read leaves the default False.
                Get_Devices_lv2 = True

            End If

        End If

        ' Releases the row array once all rows have been copied into lv2.
        ds_tab = Nothing

    End Function

End Module
