' Manages the time-zone table (Zeitzonen): fills combo boxes, list views and the ZzoneDa flags
' from it, checks that its times lie on quarter hours, inserts, edits and deletes zones, and packs
' the time strings into byte buffers handed to DOMCOM1.dalvobex. Handle_Zeitzonen sends list-view
' commands to Insert_Zeitzone, the zeitzoneF dialog, Delete_Zeitzonen_lv12 or Get_Zeitzonen_lv12.
' These read or reset the shared SelectedKey, Last_Edit and els5F title state. Zone number 32 can
' never be edited or deleted, and Prepare_Zeitzonen uses it to end its loop. Time strings are
' fixed-width digit strings of HHMM pairs, three ranges per row, with seven rows in ZeitenString
' and four in ZeitenString2.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports cyvilor

Module ZEITZONE1
    ''' <summary>
    ''' Flag per zone number, filled by Get_Zeitzonen_XX: index n is True when zone n (1 to 32)
    ''' exists in the table; the code here never sets index 0.
    ''' </summary>
    Public ZzoneDa(32) As Boolean
    '===========================================================================================
    Public ZE32_xwhere As String = "where ZeitzonenNr <= " & MAX_ZEITZONE

    '===========================================================================================
    'prüft, ob die Zeiten der Zeitzonen auf Viertelstunden liegen
    '-------------------------------------------------------------------------------------------
    Public Function Check_Zeitzonen() As Boolean
        Dim da(,) As String
        Dim tbl As String, razo As String, fld As String, raso2 As String
        Dim beschrieb As String, zeiten As String, vonMin As String, bisStd As String, bisMin As String, liste As String
        Dim max As Integer, x As Integer, y As Integer, cnt As Integer, zz As Integer, z As Integer, errCnt As Integer
        Dim dblExist As Boolean
        '-------------------------------------
        If (ZUGRIFFSRECHT(ZGR_ZEITZONEN) And ACCESS_UPDATE) = 0 Then
            Check_Zeitzonen = True
            Exit Function
        End If
        '-----------------
        liste = ""
        ' Reads up to 31 rows of three fields for zone numbers below 32; ReadXRowsXFields takes
        ' the field count before the row capacity and fills da from index 1. A failed read returns
        ' False.
        max = 3
        y = 31
        ReDim da(y, max)
        tbl = "quadalin.Zeitzonen"
        fld = "ZeitzonenNr,Beschreibung,ZeitenString"
        razo = "where ZeitzonenNr < 32"
        raso2 = "order by ZeitzonenNr asc"
        If Not ReadXRowsXFields(tbl, fld, razo, raso2, max, y, da, 100, cnt, dblExist, 0, 0) Then
            da = Nothing
            Exit Function
        End If
        '-----------------
        For x = 1 To cnt
            zz = valI(da(x, 1), False)
            beschrieb = da(x, 2)
            zeiten = da(x, 3)
            ' Steps through the string in 8-character slots of start HHMM and end HHMM. A
            ' 168-character string gives 21 slots, and a string shorter than 8 characters gives no
            ' pass. Only the minute parts are checked, never the hours.
            For z = 1 To zeiten.Length - 7 Step 8
                vonMin = Mid(zeiten, z + 2, 2)
                bisStd = Mid(zeiten, z + 4, 2)
                bisMin = Mid(zeiten, z + 6, 2)
                ' Example: slot 08101700 has start minutes 10 and is reported, while 08151700
                ' passes. Exit For stops at the first bad slot, so a zone appears in the list at
                ' most once and errCnt counts zones, not slots.
                If vonMin <> "00" AndAlso vonMin <> "15" AndAlso vonMin <> "30" AndAlso vonMin <> "45" Then
                    liste = AddByVbCrLf(liste, Format2(CStr(zz), beschrieb))
                    errCnt += 1
                    Exit For
                End If
                If bisMin <> "00" AndAlso bisMin <> "15" AndAlso bisMin <> "30" AndAlso bisMin <> "45" Then
                    ' An end of 23:59 is the one end allowed off the quarter hour, as in slot
                    ' 00002359, which covers the whole day.
                    If Not (bisMin = "59" AndAlso bisStd = "23") Then
                        liste = AddByVbCrLf(liste, Format2(CStr(zz), beschrieb))
                        errCnt += 1
                        Exit For
                    End If
                End If
            Next z
        Next x
        '-----------------
        If liste <> "" Then
            Dim mess As String
            ' errCnt chooses between the singular and the plural message texts.
            If errCnt = 1 Then
                mess = LG(1821) & ":" & vbCrLf
                mess = mess & liste & vbCrLf & vbCrLf
                mess = mess & LG(1822) & " ..."
            Else
                mess = LG(1823) & ":" & vbCrLf
                mess = mess & liste & vbCrLf & vbCrLf
                mess = mess & LG(1824) & " ..."
            End If
            MsgBox1(mess, MsgBoxStyle.Exclamation, "")
        End If
        da = Nothing
        '----------
        Check_Zeitzonen = True
    End Function

    'loesch eine einzelne Zeitzone
    Public Function Delete_Zeitzone(xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim da(,) As String
        Dim tbl As String, razo As String, fld As String, sqlstr As String
        Dim cnt As Integer, y As Integer, max As Integer, xJournal As String
        Dim NrInt As Integer
        Dim ok As Boolean, Exist As Boolean
        Dim xMndtNr As Integer
        '-------------------------------------
        NrInt = valI(Mid(xKey, 3), False)
        If NrInt = 32 Then
            MsgBox1(LG(135), MsgBoxStyle.Information, "")          '"Diese Zeitzone kann nicht gelöscht werden"
            Exit Function
        End If
        '-----------------
        y = 1
        max = 3
        ReDim da(y, max)
        tbl = "quadalin.Zeitzonen"
        fld = "ZeitzonenNr,Beschreibung,MandantNr"
        ' The same where clause reads the row here and later drives the DELETE, so both act on
        ' exactly the rows with this number.
        razo = using1I("where ZeitzonenNr=#", NrInt)
        ok = ReadXRowsXFields(tbl, fld, razo, "", max, y, da, 100, cnt, False, 0, 0)
        If Not ok Then Exit Function
        If cnt = 0 Then
            MsgBoxDbg(using1S(LG(136), razo), MsgBoxStyle.Exclamation, "")           '"Zeitzone mit den Kriterien: # nicht vorhanden !"
            Exit Function
        End If
        ' The number and description become the journal text, and the row's MandantNr is passed on
        ' to the delete statement.
        xJournal = Format2(da(1, 1), da(1, 2))
        xMndtNr = valI(da(1, 3), False)
        da = Nothing
        If abfragen Then
            ' With abfragen set, the user must answer Yes. The dialog defaults to No, and any
            ' other answer returns False without deleting.
            If MsgBox1(using1S(LG(137), xJournal), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Function
        End If
        '-----------------
        tbl = "quadalin.Zeitzonen"
        sqlstr = using2S("DELETE FROM # #", tbl, razo)
        ' DoCommit decides whether the delete commits itself. Delete_Zeitzonen_lv12 passes False
        ' when deleting several zones and commits once afterwards.
        ok = SQL_ExecDeleteStatement(TBL_ZEITZONE, "", xJournal, sqlstr, -198, Exist, bediener, xMndtNr, DoCommit)
        If Not ok Then Exit Function
        ' When the delete call reports Exist, the zone is kept. With DoCommit the transaction is
        ' rolled back here; otherwise the caller's later Commit or Rollback decides. False is
        ' returned, so the caller leaves its list rows in place.
        If Exist Then
            If DoCommit Then Rollback()
            MsgBox1(using1S(LG(138), xJournal), MsgBoxStyle.Information, "")       '"Zeitzone ' # ' kann nicht gelöscht werden"
            Exit Function
        End If
        If stammF_loaded Then stammF.Unload()
        If gruppeF_loaded Then gruppeF.Unload()

        ' Reaching this line means the row was deleted. With DoCommit False, the change is still
        ' uncommitted.
        Delete_Zeitzone = True
    End Function

    '===========================================================================================
    'löscht die markierten Zeitzonen aus lv1, lv2, tv1 
    'selChanged= True, wenn wirklich gelöscht wurde
    'anschließend muß unbedingt findF.clear() usw. ausgeführt werden!!
    '===========================================================================================
    Private Sub Delete_Zeitzonen_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv)
        Dim selCnt As Integer, x As Integer
        Dim zzKey As String, tvKey As String
        Dim selChanged As Boolean
        '---------
        With lv2
            ' Counts only the selected rows of lv2; lv1 plays no part in deciding what is deleted.
            For x = 1 To .ListItems.Count
                If .ListItems(x - 1).Selected Then selCnt += 1
            Next x
        End With
        '-----
        Select Case selCnt
            Case 0
                BeepZ()
                Exit Sub

            ' A single zone is confirmed and committed inside Delete_Zeitzone. Only on success are
            ' its lv1/tv1 entry and its lv2 row removed and the online command sent.
            Case 1
                zzKey = lv2.SelectedItem.Name
                tvKey = tvlvZzoneKey(zzKey)
                If Delete_Zeitzone(zzKey, True, True) Then
                    '----- tv-Eintrag löschen
                    els5F.Remove_lv1tv1(tvKey)
                    '----- lv2-Eintrag löschen
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    selChanged = True
                    '-----
                    Send_OnlineCmd("ZE", 0, 0, zzKey, True, 0, False)
                End If

            Case Else
                ' Several zones share one confirmation that names the current title. They are
                ' deleted without their own commits, so the one Commit below covers them all.
                If MsgBox1(using1S(LG(139), els5F.lblTitle.Text), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Sub
                '-----
                With lv2
                    x = 0
                    Do
                        x += 1
                        ' Count is read again on every pass because rows are removed inside the
                        ' loop.
                        If x > .ListItems.Count Then Exit Do
                        If .ListItems(x - 1).Selected Then
                            zzKey = .ListItems(x - 1).Name
                            tvKey = tvlvZzoneKey(zzKey)
                            '-----
                            If Delete_Zeitzone(zzKey, False, False) Then
                                '----- tv-Eintrag löschen
                                els5F.Remove_lv1tv1(tvKey)
                                '----- lv2-Eintrag löschen
                                .ListItems.RemoveAt(.ListItems(x - 1).Index)
                                ' Removing a row shifts the next row into the same position, so x
                                ' steps back to look at it. Example: rows 2 and 3 are selected;
                                ' row 2 is deleted and x returns to 1, so the next pass looks at x
                                ' = 2, which is the former row 3.
                                x -= 1
                                selChanged = True
                                '-----
                                Send_OnlineCmd("ZE", 0, 0, zzKey, False, 0, False)
                            End If
                        End If
                    Loop
                    '-----
                    If selChanged Then
                        ' If the shared commit fails, everything is rolled back and both lists are
                        ' rebuilt from the table, because rows were already removed from the
                        ' views; -1 is passed as the zone to reselect.
                        If Not (Commit()) Then
                            Rollback()
                            Get_Zeitzonen_lv12(lv1, lv2, -1, False)
                        End If
                    Else
                        ' Nothing was deleted, so the transaction left open by the loop is rolled
                        ' back.
                        Rollback()
                    End If
                End With
        End Select
        '---------
        If selChanged Then
            els5F.lblTitle.Text = LG(140)    '"keine Eintrag ausgewählt"
            Last_Edit = LG(141)   '"ein Zeitzone"
            Last_EditTitle = els5F.lblTitle.Text
            SelectedKey = ""
        End If
    End Sub

    '===========================================================================================
    'fügt eine Dummy-Zeitzone in die Datenbank ein
    'die Zeitzone wird normalerweise nur zum Testen verwendet !!
    '-------------------------------------------------------------------------------------------
    Public Function Insert_Zeitzone_Dummy(ByVal zzone As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim beschrieb As String
        Dim i As Integer
        Dim zeiten1 As String, zeiten2 As String, Values As String, sqlstr As String, journal As String, tbl As String
        Dim ok As Boolean, exist As Boolean
        '-----------------------------------------------
        beschrieb = using1I(LG(142), zzone)   ' "Zeitzone-#-Beschreibung"
        zeiten1 = ""
        For i = 1 To 7
            zeiten1 &= "00002359" & StringS("0", 16)
        Next
        zeiten2 = ""
        For i = 1 To 4
            zeiten2 &= "00002359" & StringS("0", 16)
        Next
        '-----
        Values = zzone & ","
        Values &= AddHk(beschrieb) & ","
        Values &= AddHk(zeiten1) & ","
        Values &= AddHk(zeiten2) & ","
        Values &= "now(*),"
        Values &= AddHk(uid) & ","
        Values &= 0
        '------------------ Update Database
        tbl = "quadalin.Zeitzonen"
        sqlstr = using2S("insert into # values(#)", tbl, Values)
        journal = Format2(CStr(zzone), beschrieb)
        ok = SQL_ExecInsertStatement(TBL_ZEITZONE, "", journal, sqlstr, 0, exist, uid, 0, DoCommit)
        If Not ok Then Exit Function

        Insert_Zeitzone_Dummy = True
    End Function

    '===========================================================================================
    'fügt eine neue Zeitzone in die Datenbank ein
    '-------------------------------------------------------------------------------------------
    Public Function Insert_Zeitzone() As Boolean
        Dim da(,) As String
        Dim tbl As String, fld As String, razo As String, raso2 As String
        Dim max As Integer, u As Integer, cnt As Integer, x As Integer
        Dim dev As String
        Dim ok As Boolean, found As Boolean
        Dim result As DialogResult
        '-------------------------------------
        els5F.lv12_Unselect(False)
        '-------------------------------------
        max = 32
        u = 1
        ReDim da(max, u)
        tbl = "quadalin.Zeitzonen"
        fld = "ZeitzonenNr"
        razo = ""
        raso2 = "order by ZeitzonenNr asc"
        ok = ReadXRowsXFields(tbl, fld, razo, raso2, u, max, da, 100, cnt, False, 0, 0)
        If Not ok Then Exit Function
        If cnt = max Then
            MsgBox1(LG(143) & vbCrLf & using1I(LG(144), max - 1), MsgBoxStyle.Information, "")     '"die maximale Anzahl wird überschritten."; "Insert_Zeitzone: maximale Anzahl von # Zeitzonen überschritten !"
            Exit Function
        End If
        '--------------------------------------
        With selectF
            .Text = LG(145)     '"auswählen"
            .lblSelect.Text = LG(146)    '"eine Zeitzone zum Einfügen auswählen (nur unbenutzte Nummern)"
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(147), .lvSelect.Width - 23, HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With
        '---------------------------------------
        For x = 1 To max
            found = False
            For u = 1 To cnt
                If da(u, 1) = CStr(x) Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                dev = using1S("Z-#", str0(x, 2))
                selectF.lvSelect.ListItems.Add(dev, LG(119) & ": " & x, SEL_ICON_ZEITZONE)       '"ZeitzonenNr"
            End If
        Next
        da = Nothing
        '------------------------------------
        selectF.HelpContextID = 4110
        ' The chosen item's key comes back in selectF.Tag. The characters from position 3 on give
        ' the zone number for zeitzoneF in insert mode.
        result = selectF.ShowDialog()
        DoEvents(False)
        ' Returns True only when both the selection dialog and zeitzoneF end with OK; cancelling
        ' either one returns False.
        If result = Windows.Forms.DialogResult.OK Then
            zeitzoneF.Tag = "insert"
            zeitzoneF.ZZoneNr = valI(Mid(CStr(selectF.Tag), 3), False)
            result = zeitzoneF.ShowDialog()
            DoEvents(False)
            If result <> Windows.Forms.DialogResult.OK Then Exit Function
            '---------
            Insert_Zeitzone = True
        End If
    End Function

    '===========================================================================================
    ' updated ein zZone-Feld. 
    '-------------------------------------------------------------------------------------------
    Public Function Update_ZZoneFeldX(ByVal zzone As Integer, ByVal xxset As String, ByVal journal As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim xwhere As String, sqlstr As String
        Dim tbl As String
        Dim nr1 As Integer
        Dim ok As Boolean, Exist As Boolean
        '------------------------------------------
        tbl = "quadalin.Zeitzonen"
        ' xxset is inserted unchanged as the SET clause. Example: zzone 5 and xxset
        ' Beschreibung='A' give update <table> set Beschreibung='A' where ZeitzonenNr=5.
        xwhere = "where ZeitzonenNr=" & zzone
        sqlstr = using2S("update # set # ", tbl, xxset)
        sqlstr = sqlstr & xwhere
        ' An empty journal text or an empty user changes the value passed to
        ' SQL_ExecUpdateStatement from 0 to -1.
        If journal = "" OrElse uid = "" Then
            nr1 = -1
        Else
            nr1 = 0
        End If
        '-----
        ok = SQL_ExecUpdateStatement(TBL_ZEITZONE, "", journal, sqlstr, 0, Exist, uid, nr1, DoCommit)
        If Not ok Then Exit Function

        Update_ZZoneFeldX = True
    End Function

    '===========================================================================================
    ' liest Zeitzonen aus Database
    '-------------------------------------------------------------------------------------------
    Public Function Get_Zeitzonen_cb(ByVal DEV_WIDTH As Integer, ByVal cb As ComboBox) As Boolean
        ' Existing items are cleared first, so the box holds only the zones just read, in number
        ' order, limited by ZE32_xwhere and to 32 rows.
        If cb.Items.Count > 0 Then cb.Items.Clear()
        '-------
        Dim da(,) As String
        Dim tbl As String, fld As String, razo As String, raso2 As String, journal As String
        Dim cnt As Integer, max As Integer, x As Integer
        Dim index As Integer, dev As Integer
        Dim ok As Boolean
        '-------
        max = 2
        Dim y As Integer = 32
        ReDim da(y, max)
        tbl = "quadalin.Zeitzonen"
        fld = "ZeitzonenNr,Beschreibung"
        razo = ZE32_xwhere
        raso2 = "order by ZeitzonenNr asc"
        ok = ReadXRowsXFields(tbl, fld, razo, raso2, max, y, da, 100, cnt, False, 0, 0)
        If Not ok Then Exit Function
        '-------
        For x = 1 To cnt
            dev = valI(da(x, 1), False)
            '-------------------
            If DEV_WIDTH > 0 Then
                journal = fmStrL("(" & da(x, 2) & ")", DEV_WIDTH)
                index = cb.Items.Add(using1I("## ", valI(da(x, 1), False)) & journal)
            ElseIf DEV_WIDTH = 0 Then
                journal = "(" & da(x, 2) & ")"
                index = cb.Items.Add(da(x, 1) & " " & journal)
            Else
                index = cb.Items.Add(using1I(StringS("#", Math.Abs(DEV_WIDTH)), valI(da(x, 1), False)) & " - " & da(x, 2))
            End If
            ' Each item also stores its zone number through SetItemData, so callers can read the
            ' number whatever text is shown.
            SetItemData(cb, index, dev)
        Next x
        da = Nothing
        '-------------------
        Get_Zeitzonen_cb = True
    End Function

    '===========================================================================================
    'read Zeitzonen from database
    '------------------------------------------------------------------------------------------- 
    Public Function Get_Zeitzonen_XX() As Boolean
        ' All flags are reset first, so zones removed since the last call read False.
        Array.Clear(ZzoneDa, 0, ZzoneDa.Length)
        Dim da(,) As String, tbl As String, razo As String, fld As String, raso2 As String
        Dim cnt As Integer, y As Integer, x As Integer, max As Integer
        Dim zz As Integer
        Dim ok As Boolean
        '--------------------------------------------
        y = 1
        max = 32
        ReDim da(max, y)
        tbl = "quadalin.Zeitzonen"
        fld = "ZeitzonenNr"
        razo = ""
        raso2 = "order by ZeitzonenNr asc"
        ' There is no where clause, so every zone row is read, up to 32. Numbers outside 1 to 32
        ' are reported instead of stored, which keeps the array index in range.
        ok = ReadXRowsXFields(tbl, fld, razo, raso2, y, max, da, 100, cnt, False, 0, 0)
        If Not ok Then Exit Function
        '--------------------------------------------
        For x = 1 To cnt
            zz = valI(da(x, 1), False)
            Select Case zz
                Case 1 To 32
                    ZzoneDa(zz) = True
                Case Else
                    MsgBoxDbg(using1I(LG(148), zz), MsgBoxStyle.Exclamation, "")      '"die Zeitzone # ist nicht im zulässigen Bereich!"
            End Select
        Next
        da = Nothing
        '----------
        Get_Zeitzonen_XX = True
    End Function

    '===========================================================================================
    'liefert die Anzahl der Mandanten die der Zeitzone zugewiesen sind
    '-------------------------------------------------------------------------------------------
    Public Function Get_ZeitzoneMndtCount(ByVal zzone As Integer, ByRef ZzMndtCnt As Integer) As Boolean
        ZzMndtCnt = 0
        Dim sqlstr As String
        Dim dblExist As Boolean
        '------------------------------ 
        sqlstr = using2S("select DISTINCT DeviceNr from # where ZeitzonenNr=#", "quadalin.Device_Rechte", CStr(zzone))
        ZzMndtCnt = Get_CountDistinctResult("quadalin.Devices", "MandantNr", "where (MandantNr >0) and DeviceNr in (" & sqlstr & ")", dblExist)
        If dblExist Then Exit Function

        Get_ZeitzoneMndtCount = True
    End Function

    '===========================================================================================
    'liefert True, wenn für alle Mandanten Zugriffsrechte auf die Zeitzone bestehen
    '-------------------------------------------------------------------------------------------
    Public Function HaveAccessForAllZeitzoneMndt(ByVal zzone As Integer) As Boolean
        Dim ok As Boolean
        '---------------------------- # mandanten die keine Zugriffsrechte auf die ZZone haben 
        Dim sqlstr As String = using2S("select DISTINCT DeviceNr from # where ZeitzonenNr=#", "quadalin.Device_Rechte", CStr(zzone))
        Dim tbl As String, fld1 As String, razo As String, raso2 As String
        Dim da(,) As String
        Dim max As Integer = MAX_MANDANT
        Dim y As Integer = 1
        ReDim da(max, y)
        tbl = "quadalin.Devices"
        fld1 = "DISTINCT MandantNr"
        razo = using1S("where (MandantNr >0) and DeviceNr in (#)", sqlstr)
        raso2 = "order by MandantNr asc"
        Dim cnt As Integer
        ok = ReadXRowsXFields(tbl, fld1, razo, raso2, y, max, da, 100, cnt, False, 0, 0)
        If Not ok Then Exit Function
        '--------------------------- liefert true, wenn der angemeldete nur die Mandanten sieht die er in "da(,)" erwartet
        Dim x As Integer, usrmndtnr As Integer, dblExist As Boolean
        '-----
        fld1 = "UserNr"
        razo = "where user_name=" & AddHk(bediener)
        ' The logged-in user's MandantNr is looked up by user name. A value of 0 or -1 means the
        ' user is not limited to one Mandant, so the answer is True.
        usrmndtnr = valI(Get_Field("quadalin.Users", "MandantNr", razo, dblExist, False), False)
        If dblExist Then Exit Function
        If usrmndtnr = 0 OrElse usrmndtnr = -1 Then
            HaveAccessForAllZeitzoneMndt = True              'true, wenn dieser user alle mandanten sieht..   
        Else
            'prüfen ob alle da() Mandanten enthalten sind, wenn nicht, return=false
            For x = 1 To cnt
                If valI(da(x, 1), False) <> usrmndtnr Then Exit Function
            Next x
            HaveAccessForAllZeitzoneMndt = True
        End If
    End Function  '------------- end of HaveAccessForAllZeitzoneMndt() -----


    '===========================================================================================
    ' liest Zeitzonen aus Database
    '-------------------------------------------------------------------------------------------
    Public Function Get_Zeitzonen_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal xZeitzonenNr As Integer, ByVal IsRefresh As Boolean) As Boolean
        Dim li As System.Windows.Forms.ListViewItem
        Dim after As System.Windows.Forms.ListViewItem = Nothing
        Dim da(,) As String
        Dim zz_w(7, 3, 2) As String
        Dim fs1 As String, key1 As String, key2 As String
        Dim m As Integer, cnt As Integer, x As Integer, y As Integer, z As Integer, z1 As Integer, w As Integer
        Dim tbl As String, fld1 As String, razo As String, raso2 As String
        Dim wasSelected As Boolean
        '-----------------------------------------------------------------
        els5F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Zeitzonen"
        els5F.lblTitle.Text = LG(140)   '"keine Eintrag ausgewählt"
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = LG(141)   'ein Zeitzone"
        els5F.sb2.Items(0).Text = Last_Edit
        els5F.HelpContextID = 4110

        '---- lvCol / lv1 
        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(149), CPixelsX(2100))
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els5F.lvCol, lv1)
        '---- lvCol / lv2
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(149), CPixelsX(2100))
            '-----
            .ColumnHeaders.Add(LG(126), CPixelsX(1165))                     '126"Montag"
            .ColumnHeaders.Add(LG(127), CPixelsX(1165))                     '127"Dienstag"
            .ColumnHeaders.Add(LG(128), CPixelsX(1165))                     '128"Mittwoch"
            .ColumnHeaders.Add(LG(129), CPixelsX(1165))                     '129"Donnerstag"
            .ColumnHeaders.Add(LG(130), CPixelsX(1165))                     '130"Freitag"
            .ColumnHeaders.Add(LG(131), CPixelsX(1165))                     '131"Samstag"
            .ColumnHeaders.Add(LG(132) & "/" & LG(133), CPixelsX(1165))    '132"Sonntag / 133"Feiertag"
            '-----
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))                     '150"letzte Änderung am"
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))                     '151"letzte Änderung von"
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els5F.lvCol, lv2)

        '----------------- cnt Anzahl Zeitzone 
        tbl = "quadalin.Zeitzonen"
        ' A count(*) query sizes the array. If the table has no rows, the function returns True
        ' after setting up the headers only.
        fld1 = "count(*)"
        razo = ""
        raso2 = ""
        m = 1
        x = 1
        ReDim da(x, m)
        If Not ReadXRowsXFields(tbl, fld1, razo, raso2, m, x, da, 100, cnt, False, 0, 0) Then Exit Function
        x = valI(da(1, 1), False)
        If x = 0 Then          'keine Zeitzonen in DB 
            Get_Zeitzonen_lv12 = True
            Exit Function
        End If
        '----------------  DomLib Type ZEITZONE
        tbl = "quadalin.Zeitzonen"
        fld1 = "ZeitzonenNr,Beschreibung,ZeitenString,LetzteAenderung_am,LetzteAenderung_von"
        razo = ZE32_xwhere
        raso2 = "order by ZeitzonenNr"
        m = 5
        ' The count sizes da exactly. ZE32_xwhere can only lower the number of rows returned, so
        ' cnt may be smaller than x.
        ReDim da(x, m)
        If Not ReadXRowsXFields(tbl, fld1, razo, raso2, m, x, da, 100, cnt, False, 0, 0) Then Exit Function
        '----------------- 
        For w = 1 To cnt
            '--- lv1
            key2 = "tvlv-zzone_" & da(w, 1)
            fs1 = Format2(strSpaceS(da(w, 1), 3), da(w, 2))
            lv1.ListItems.Add(key2, fs1, ICON_ZEITZONE)
            '--- lv2
            key1 = "Z-" & str0S(da(w, 1), 3)
            fs1 = Format2(strSpaceS(da(w, 1), 3), da(w, 2))
            ' z walks ZeitenString in 4-character HHMM steps, 7 × 3 × 2 = 42 steps over 168
            ' characters. Each step becomes HH:MM, so 0600 gives 06:00.
            z = 1
            For z1 = 1 To 7
                For x = 1 To 3
                    For y = 1 To 2
                        zz_w(z1, x, y) = Mid(da(w, 3), z, 2) & ":" & Mid(da(w, 3), z + 2, 2)
                        z += 4
                    Next y
                Next x
            Next z1
            li = lv2.ListItems.Add(key1, fs1, ICON_ZEITZONE)
            'die Zeitenstrings ergeben eine Spalte
            For z1 = 1 To 7
                'Zeitstring besteht aus drei Zeiten "06:00-13:00, 13:00-20:00, 00:00-24:00"
                li.SubItems.Add(zz_w(z1, 1, 1) & "-" & zz_w(z1, 1, 2) & ", " & zz_w(z1, 2, 1) & "-" & zz_w(z1, 2, 2) & ", " & zz_w(z1, 3, 1) & "-" & zz_w(z1, 3, 2))
            Next z1
            '----- letzte Änderung
            li.SubItems.Add(DateTimeDbToSort(da(w, 4)))
            li.SubItems.Add(da(w, 5))

            ' When the requested zone number is listed, its row is focused and clicked after the
            ' loop; if no row matches, nothing is selected.
            If CStr(xZeitzonenNr) = da(w, 1) Then
                after = li
                wasSelected = True
            End If
        Next w

        If wasSelected = True Then
            xSetFocused(after, True)
            lv2.DoClick(True)
            after = Nothing
        End If

        da = Nothing
        li = Nothing
        If lv1.View = View.List Then
            ' In list view, the lv1 column is half the control width but at least 140, minus 40:
            ' width 400 gives 160, and width 200 gives 100.
            lv1.Columns(0).Width = MaxI(140, lv1.Width \ 2) - 40
        End If
        '---------
        Get_Zeitzonen_lv12 = True
    End Function

    '===========================================================================================
    '-------------------------------------------------------------------------------------------
    Public Sub Edit_Zeitzone(ByVal zzone As Integer)
        ' Zone 32 is refused before zeitzoneF opens; any other number opens the dialog in update
        ' mode.
        If zzone = 32 Then     'zugriffszeitzone
            MsgBox1(LG(154), MsgBoxStyle.Information, "")      '"Diese Zeitzone wird in der Datenbank nicht veändert"
            Exit Sub
        End If
        '------
        zeitzoneF.Tag = "update"
        zeitzoneF.ZZoneNr = zzone
        zeitzoneF.ShowDialog()
        DoEvents(False)
    End Sub

    Public Sub Handle_Zeitzonen(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim zzone As Integer
        '-------------
        Select Case IdxMode
            Case 0  'neue Zeitzone
                If Not Check_Access(ZGR_ZEITZONEN, ACCESS_INSERT) Then Exit Sub
                Insert_Zeitzone()


            Case 1  'Zeitzone ändern
                If Not Check_Access(ZGR_ZEITZONEN, ACCESS_SELECT) Then Exit Sub
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                        Exit Sub
                    ' With several rows selected, editing is refused, but only after the update
                    ' right has been checked.
                    Case "multiselect"
                        If Not Check_Access(ZGR_ZEITZONEN, ACCESS_UPDATE) Then Exit Sub
                        MsgBox1(LG(153), MsgBoxStyle.Information, "")          '"bei Mehrfachauswahl nicht verfügbar"
                        Exit Sub
                End Select
                '---------
                zzone = valI(Mid(SelectedKey, 3), False)
                If zzone = 32 Then     'die Zugriffszeitzone
                    MsgBox1(LG(154), MsgBoxStyle.Information, "")      '"Diese Zeitzone wird in der Datenbank nicht veändert"
                    Exit Sub
                End If
                '------
                zeitzoneF.Tag = "update"
                zeitzoneF.ZZoneNr = zzone
                zeitzoneF.ShowDialog()
                DoEvents(False)


            Case 4  'Zeitzone kopieren


            Case 5 'Zeitzone löschen
                If Not Check_Access(ZGR_ZEITZONEN, ACCESS_DELETE) Then Exit Sub
                ' Zone 32 is checked here only for a single selection. In multiselect, each zone
                ' goes through Delete_Zeitzone, which refuses 32 by itself and leaves that row in
                ' place.
                If SelectedKey <> "multiselect" Then
                    zzone = valI(Mid(SelectedKey, 3), False)
                    If zzone = 32 Then
                        MsgBox1(LG(135), MsgBoxStyle.Information, "")             '"Diese Zeitzone kann nicht gelöscht werden"
                        Exit Sub
                    End If
                End If
                '------
                If PRO_TRSMODE_INTELLIGENT Then
                    MsgBox1(LG(1830) & vbCrLf & vbCrLf & LG(1360) & " :" & vbCrLf & LG(1831) & " ...", MsgBoxStyle.Information, "")
                    Exit Sub
                End If
                Delete_Zeitzonen_lv12(lv1, lv2)

            Case 6  'refresh
                ' Reloads both lists and reselects the zone whose number follows the two-character
                ' prefix of SelectedKey.
                Get_Zeitzonen_lv12(lv1, lv2, valI(Mid(SelectedKey, 3), False), True)
        End Select
    End Sub

    '============================================================================================
    ' gehört lokal zu "schreibe_online()"
    'Input:
    '  wenn MifareDeviceIncluded ist true u. OnlyMifareDevices ist false, führt "Fill_ZZoneMinuten15()" aus
    '  wenn MifareDeviceIncluded u. OnlyMifareDevices ist true, führt "Fill_ZZoneMinuten15()" aus
    'Output:
    'found = anzahl der gefundenen Zeitzonen in DB
    '-----------------------------------------------------
    '"preparing for zzone-minuten"
    '"Auslesen der Zeitstring in Zeitzonen, ZZoneMinuten(,) = False, wenn kein Präfix gesetzt werden soll"
    '-----------------------------------------------------------
    Public Function Prepare_Zeitzonen(ByVal IsHandheld As Boolean, ByVal MifareDeviceIncluded As Boolean, ByVal OnlyMifareDevices As Boolean, ByRef found As Integer) As Boolean
        ' found is reset first, so a failed read returns False with found = 0.
        found = 0
        '----------------- direkt exit wenn MifareDeviceIncluded + OnlyMifareDevices
        If MifareDeviceIncluded AndAlso OnlyMifareDevices Then
            found = Fill_ZZoneMinuten15(-1)
            Prepare_Zeitzonen = True
            Exit Function
        End If
        '------------------------------------------------ Anzahl Zeitzonen in DB 
        Dim tbl As String, fld1 As String, razo As String, raso2 As String
        Dim da1(,) As String
        Dim max As Integer
        Dim u As Integer
        Dim cnt As Integer
        Dim ok As Boolean, dblExist As Boolean
        '-----------------
        u = 3
        max = 32
        ReDim da1(max, u)
        tbl = "quadalin.Zeitzonen"
        fld1 = "ZeitzonenNr,ZeitenString,ZeitenString2"
        ' Reads zones numbered below 32 with both time strings, up to 32 rows, in number order.
        ' Zone 32 never comes from the table; the loop below uses it as its end marker.
        razo = "where ZeitzonenNr < 32"
        raso2 = "order by ZeitzonenNr asc"
        ok = ReadXRowsXFields(tbl, fld1, razo, raso2, u, max, da1, 100, cnt, dblExist, 0, 0)
        If Not ok Then Exit Function
        '----------------- 
        Dim yy As Integer, xx As Integer
        Dim zzc As Integer, dbzz As Integer, z As Integer, zz1 As Integer, zz As Integer
        Dim w(,,) As Byte, w2(,,) As Byte
        '-------------------------------------- 
        yy = -1
        ' w holds 7 rows × 3 ranges × 4 bytes (start hour, start minute, end hour, end minute),
        ' and w2 holds the same for 4 rows. Index 0 of each dimension stays unused.
        ReDim w(7, 3, 4)
        ReDim w2(4, 3, 4)
        If cnt > 0 Then
            ' ZZoneCount is the highest slot index. Handhelds always get 32 slots (0 to 31); other
            ' devices get one slot per zone read.
            If IsHandheld Then
                DOMCOM1.dalvobex.ZZoneCount = 31
            Else
                DOMCOM1.dalvobex.ZZoneCount = cnt - 1
            End If
            'die zonen ermitteln , die buf-inhalte erzeugen
            For zzc = 1 To cnt + 1
                yy += 1
                If zzc = cnt + 1 Then
                    dbzz = 32
                Else
                    dbzz = valI(da1(zzc, 1), False)
                End If
                '---------- 
                If IsHandheld Then
                    '--- bei handheld alles mit initwerten 255 auffüllen, bis zur Zzone
                    If yy < dbzz Then
                        For zz1 = yy To dbzz - 1
                            'die unbelegen Zeitzonen sperren
                            For u = 1 To 7
                                '4 zeiten! Zeitenstring besteht aus drei Zeiten "06:00-13:00, 13:00-20:00, 00:00-24:00"
                                For z = 1 To 3
                                    w(u, z, 1) = 255
                                    w(u, z, 2) = 255
                                    w(u, z, 3) = 255
                                    w(u, z, 4) = 255
                                Next z
                            Next u
                            DOMCOM1.dalvobex.Set_ZZoneBuf7(CByte(zz1), zz1, w)
                            '------
                            For u = 1 To 4
                                '4 zeiten! Zeitenstring2 besteht aus vier Zeiten "06:00-13:00, 13:00-20:00, 00:00-24:00, 00:00-24:00"
                                For z = 1 To 3
                                    w2(u, z, 1) = 255
                                    w2(u, z, 2) = 255
                                    w2(u, z, 3) = 255
                                    w2(u, z, 4) = 255
                                Next z
                            Next u
                            DOMCOM1.dalvobex.Set_ZZoneBuf4(zz1, w2)
                        Next zz1
                        yy = dbzz
                    End If
                Else
                    ' Other devices get consecutive slots 0, 1, 2 … in read order, whatever the
                    ' zone numbers. The zone number travels separately as the first argument of
                    ' Set_ZZoneBuf7.
                    yy = zzc - 1
                End If '---------------
                If dbzz = 32 Then Exit For
                '---------- 4 zeiten! Zeitenstring besteht aus drei Zeiten "06:00-13:00, 13:00-20:00, 00:00-24:00"
                xx = 1
                For u = 1 To 7
                    For z = 1 To 3
                        w(u, z, 1) = valB(Mid(da1(zzc, 2), xx, 2))
                        xx += 2
                        w(u, z, 2) = valB(Mid(da1(zzc, 2), xx, 2))
                        xx += 2
                        w(u, z, 3) = valB(Mid(da1(zzc, 2), xx, 2))
                        xx += 2
                        w(u, z, 4) = valB(Mid(da1(zzc, 2), xx, 2))
                        xx += 2
                    Next z
                Next u
                DOMCOM1.dalvobex.Set_ZZoneBuf7(CByte(dbzz), yy, w)
                '---------- 4 zeiten! Zeitenstring2 besteht aus vier Zeiten "06:00-13:00, 13:00-20:00, 00:00-24:00, 00:00-24:00"
                xx = 1
                For zz1 = 1 To 4
                    For z = 1 To 3
                        ' ZeitenString2 is used only when it has exactly 96 characters (4 × 3 × 4
                        ' × 2). Otherwise each of its four rows copies the three ranges of row 7
                        ' of the first string.
                        If Len(da1(zzc, 3)) = 96 Then
                            w2(zz1, z, 1) = valB(Mid(da1(zzc, 3), xx, 2))
                            xx += 2
                            w2(zz1, z, 2) = valB(Mid(da1(zzc, 3), xx, 2))
                            xx += 2
                            w2(zz1, z, 3) = valB(Mid(da1(zzc, 3), xx, 2))
                            xx += 2
                            w2(zz1, z, 4) = valB(Mid(da1(zzc, 3), xx, 2))
                            xx += 2
                        Else
                            'bei rohdaten Überlauf funktioniert es auch bei älteren Firmwareständen
                            '07.10.2015 älterer fw --> übernehm die letzten 4 Zeiten nochmals
                            w2(zz1, z, 1) = w(7, z, 1)
                            w2(zz1, z, 2) = w(7, z, 2)
                            w2(zz1, z, 3) = w(7, z, 3)
                            w2(zz1, z, 4) = w(7, z, 4)
                        End If
                    Next z
                Next zz1
                DOMCOM1.dalvobex.Set_ZZoneBuf4(yy, w2)
            Next zzc
        End If
        '------- handheld: wenn keine Zeitzonen in DB, dann alle Zeitzonen mit den Initwerten = 255
        If IsHandheld Then
            ' Handhelds with no zone rows still receive all 32 slots, each filled with 255.
            If cnt = 0 Then   'bei Handheld immer 32 Zeitzonen senden
                DOMCOM1.dalvobex.ZZoneCount = 31
                For u = 1 To 7
                    For z = 1 To 3
                        w(u, z, 1) = 255
                        w(u, z, 2) = 255
                        w(u, z, 3) = 255
                        w(u, z, 4) = 255
                    Next z
                Next u
                For zz1 = 1 To 4
                    For z = 1 To 3
                        w2(zz1, z, 1) = 255
                        w2(zz1, z, 2) = 255
                        w2(zz1, z, 3) = 255
                        w2(zz1, z, 4) = 255
                    Next z
                Next zz1
                For zz = 0 To 31
                    DOMCOM1.dalvobex.Set_ZZoneBuf7(CByte(zz), zz, w)
                    DOMCOM1.dalvobex.Set_ZZoneBuf4(zz, w2)
                Next zz
            End If
            ' found reports 32 for handhelds and the number of rows read for other devices.
            found = 32
        Else
            found = cnt
        End If
        '----------------
        da1 = Nothing
        w2 = Nothing
        w = Nothing
        '------------- Minutenfeld pro Mifare Zeitzone setzen 
        If MifareDeviceIncluded Then Fill_ZZoneMinuten15(-1)
        '------------
        Prepare_Zeitzonen = True
    End Function

End Module
