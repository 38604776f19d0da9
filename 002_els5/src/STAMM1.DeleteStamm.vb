' Deletes a Stamm record and the rows that depend on it. Delete_Stamm reads the record, checks the
' delete right and any Mandant scope, and asks the user when requested. It then deletes the
' handheld commands, group rows, device rights, Aufenthalt and temporary rights, and finally the
' record or its Mandant link, in that order. Before removing the rights it flags the affected
' devices for upload, and at the end it sends a DS online command. Delete_Stamms_lv runs it for
' one or many list selections: a batch shares one commit, and any failure rolls the batch back.
' The remaining routines send per-device DS commands, read binary data, fill a list with
' Aufenthalt data and open the edit dialog.
Option Strict Off
Option Explicit On

Imports cyvilor

Partial Module STAMM1

    ''' <summary>
    ''' Counts the devices linked to MandantNr in VMandantenDevice whose type from DEVICE1 is one of
    ''' the listed codes. Returns 0 when there are none or on a database error. DbError is set by
    ''' Get_Count, the read or the type lookup, and any failure stops the count there.
    ''' </summary>
    Private Function GetMndtAccessDeviceCnt(ByVal MandantNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xSqlSelect$, xSqlWhere$, xSqlSort$, DeviceTyp$, cnt%
        Dim upperBnd As Integer, lwrBnd As Integer, n As Integer, rowsRead As Integer
        Dim IgnoreRetDone As Boolean
        Dim xarr(,) As String
        Dim tblname As String = "quadalin.VMandantenDevice"

        xSqlSelect = "DeviceNr"
        xSqlWhere = "where MandantNr=" & MandantNr
        xSqlSort = ""
        ' The row count sizes the array, which is 1-based, so xarr(n,1) holds the DeviceNr of row
        ' n and index 0 is unused.
        upperBnd = Get_Count(tblname, xSqlWhere, 0, DbError)
        If DbError Then Exit Function
        If upperBnd = 0 Then Exit Function
        lwrBnd = 1
        ReDim xarr(upperBnd, lwrBnd)
        If Not ReadXRowsXFields(tblname, xSqlSelect, xSqlWhere, _
          xSqlSort, lwrBnd, upperBnd, xarr, 100, rowsRead, IgnoreRetDone, 0, 0) Then
            DbError = True
            Erase xarr
            Exit Function
        End If
        For n = 1 To rowsRead
            DeviceTyp = DEVICE1.Get_DeviceTyp(xarr(n, 1), DbError)
            If DbError Then
                Erase xarr
                Exit Function
            End If
            ' All six Case groups add to the same counter, and types not listed are skipped. For
            ' example, devices of types "11", "50" and an unlisted type give 2.
            Select Case DeviceTyp
                Case "11", "12", "13", "14", "15", "16", "18"
                    incrI(cnt, 1)
                Case "21", "22"
                    incrI(cnt, 1)
                Case "32", "34", "36", "3C", "3E", "3F"
                    incrI(cnt, 1)
                Case "40", "41", "42", TTYP_MIFARE_D, "49", "4B", "4D", "4F"
                    incrI(cnt, 1)
                Case "26", "2E", "2F", "48", "28", "29"
                    incrI(cnt, 1)
                Case "50", "53", "58", "5C", "62", "71"
                    incrI(cnt, 1)
            End Select
        Next n
        GetMndtAccessDeviceCnt = cnt
        Erase xarr
    End Function
    ''' <summary>
    ''' Sends a DS online command to each device that matches the DeviceList condition and has a
    ''' DeviceTyp in the fixed list. A failed count or read ends without sending anything, and
    ''' nothing is reported back.
    ''' </summary>
    Private Sub Split_OnlineCmd_DS(ByVal trspTypSNr As String, ByVal DeviceList As String, ByVal IndexNr As Integer)
        Dim xSqlSelect$, xSqlWhere$, xSqlSort$
        Dim upperBnd As Integer, DevNr As Integer, n As Integer, rowsRead As Integer
        Dim dbError As Boolean, IgnoreRetDone As Boolean
        Dim xarr(,) As String
        Dim tblname As String = "quadalin.Devices"

        xSqlSelect = "DeviceNr"
        xSqlWhere = using2S("where (#) and (DeviceTyp in (#))", DeviceList, "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
        xSqlSort = ""
        upperBnd = Get_Count(tblname, xSqlWhere, 0, dbError)
        If dbError Then Exit Sub
        If upperBnd = 0 Then Exit Sub
        ReDim xarr(upperBnd, 1)
        If Not ReadXRowsXFields(tblname, xSqlSelect, xSqlWhere, _
          xSqlSort, 1, upperBnd, xarr, 100, rowsRead, IgnoreRetDone, 0, 0) Then
            dbError = True
        Else
            For n = 1 To rowsRead
                DevNr = valI(xarr(n, 1), False)
                ' Indexed mode sends IndexNr+1, so IndexNr 3 goes out as 4; otherwise the index is
                ' 0.
                If PRO_TRSMODE_INDIZIERT Then
                    Send_OnlineCmd("DS", DevNr, IndexNr + 1, trspTypSNr, False, 0, False)
                Else
                    Send_OnlineCmd("DS", DevNr, 0, trspTypSNr, False, 0, False)
                End If
            Next
        End If
        Erase xarr
    End Sub
    ''' <summary>
    ''' Deletes the record named by xKey and its dependent rows. Returns True when finished, or when
    ''' a silent call skips the record (no delete right, or a Mandant refusal); interactive refusals
    ''' and cancels return False. DeleteDone is True only when rows were removed. With DoCommit
    ''' False the caller must Commit or Rollback, and no rollback is done here on failure.
    ''' </summary>
    Public Function Delete_Stamm(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean, _
            ByRef DeleteDone As Boolean) As Boolean
        Dim xSqlWhere$, tblname$, xfields$, SqlCmd$, xtyp$, xStammName$, xmsg$, xKartenName$, KeyTrType$, KeyTrSNr$
        Dim xName$, xVorname$, xBeschreibung$, KartenNr$, xHistTxt$, xDestNr$
        Dim ht_xSqlWhere$, xSqlWhere_dv$, xSqlWhere_vm_ad$, xMndtWhere$, xDeviceWhere$, deviceWhere$, deviceWhereNot$
        Dim deviceAffectedWhere As String = ""
        Dim StammNr As Integer, MndtNr As Integer, StammTypNr As Integer, StS2Nr As Integer
        Dim dirt As Boolean, dberror As Boolean, SqlCmdOk As Boolean, IgnoreRetDone As Boolean, hasErrorRestrict As Boolean
        Dim mndtSelected As Boolean, dirtError As Boolean, deleteProofRstrct As Boolean, isBlacklisted As Boolean
        Dim cnt As Integer, fieldCnt As Integer, rowsRead As Integer, MbResult As MsgBoxResult
        Dim xarr(,) As String, Ht_StKey As String, Ht_StKeyName As String, HT_T1 As String, HT_T2 As String
        Dim mandantNrAkt As Integer

        DeleteDone = False
        ' The record number is the numeric part of xKey from character 6 on: a key with five
        ' leading characters followed by "123" gives 123.
        StammNr = valI(Mid(xKey, 6), False)

        tblname = "quadalin.VStamms"
        cnt = 1
        fieldCnt = 11
        ReDim xarr(cnt, fieldCnt)
        xfields = "Name,Vorname,ST_Beschreibung,TransponderTyp,TransponderSNr,KartenNr,MandantNr,StammTyp,ST_S2,ST_T1,ST_T2"
        xSqlWhere = WhereStammNr(StammNr)
        SqlCmd = ""
        ' Reads one row of eleven fields. The fifth and sixth arguments are the field and row
        ' counts, which match xarr(1..1, 1..11).
        dirt = ReadXRowsXFields(tblname, xfields, xSqlWhere, SqlCmd, fieldCnt, cnt, xarr, 100, rowsRead, IgnoreRetDone, 0, 0)
        If Not dirt Then
            Erase xarr
            Exit Function
        End If
        If rowsRead = 0 Then
            MsgBoxDbg(using1S(LG(136), xSqlWhere), MsgBoxStyle.Exclamation, "") : Erase xarr : Exit Function
        End If
        xName = xarr(1, 1)
        xVorname = xarr(1, 2)
        xBeschreibung = xarr(1, 3)
        KeyTrType = xarr(1, 4)
        KeyTrSNr = xarr(1, 5)

        KartenNr = xarr(1, 6)
        mandantNrAkt = valI(xarr(1, 7), False)
        xtyp = xarr(1, 8)
        StS2Nr = valI(xarr(1, 9), True)
        HT_T1 = xarr(1, 10)
        HT_T2 = xarr(1, 11)
        Ht_StKey = KeyTrType + KeyTrSNr
        ' An empty ST_S2 is forced to -2, so it can never pass the -1 test below.
        If xarr(1, 9) = "" Then
            StS2Nr = -2
        End If
        ' This is the protected-delete case: a HITAG_S key with ST_S2 of -1 and a future ST_T2
        ' that is not yet blacklisted. Both flags and a default Yes answer are set here. The
        ' Mandant branch below clears the flags, and the prompt may clear deleteProofRstrct.
        If PRO_TRSMODE_INTELLIGENT AndAlso KeyTrType = TTYP_HITAG_S AndAlso StS2Nr = -1 AndAlso HT_T2 <> "" Then
            isBlacklisted = Get_StammBlacklisted(Ht_StKey, dirtError)
            If dirtError Then GoTo lbl_close
            If DateTimeDBIsFutureDate(HT_T2) AndAlso Not isBlacklisted Then
                MbResult = MsgBoxResult.Yes
                deleteProofRstrct = True
                hasErrorRestrict = True
            End If
        End If
        Erase xarr
        xStammName = NameVorname(xName, xVorname)
        xKartenName = KartenName(StammNr, KartenNr, xStammName)
        Ht_StKeyName = Ht_StKey & StringMaxChars(xStammName, 20)

        'check Zugriffsrecht
        StammTypNr = valI(xtyp, False)
        ' Interactive calls use Check_Access. Silent calls test the ZUGRIFFSRECHT bit directly
        ' and, without it, return True with DeleteDone False, so a batch caller simply skips this
        ' record.
        If abfragen Then
            dirt = Check_Access(N_TTYP_BUTLER + StammTypNr, ACCESS_DELETE)
        Else
            dirt = (ZUGRIFFSRECHT(N_TTYP_BUTLER + StammTypNr) And ACCESS_DELETE) > 0
            If Not dirt Then
                Delete_Stamm = True
                GoTo lbl_close
            End If
        End If
        If Not dirt Then GoTo lbl_close

        ht_xSqlWhere = xSqlWhere
        xSqlWhere_dv = xSqlWhere
        xSqlWhere_vm_ad = xSqlWhere

        MndtNr = mandantNrAkt
        ' A record with MandantNr 0 is only handled under a selected Mandant in HAENDLER_VERSION.
        ' Otherwise the user is told (interactive) or the record is skipped as a success (silent).
        If MndtNr = 0 Then
            If mandant.MandantSelected Then
                If Not HAENDLER_VERSION Then
                    If abfragen Then
                        xmsg = using1S(LG(850), AddHk(xKartenName))
                        Call MandantStammErrInfo(xtyp, CStr(StammNr), xmsg, dirtError)
                        GoTo lbl_close
                    Else
                        Delete_Stamm = True
                        GoTo lbl_close
                    End If
                End If

                mndtSelected = True

                MndtNr = mandant.MandantNr
                xMndtWhere = " MandantNr=" & MndtNr
                ' From here the filters narrow each delete to the selected Mandant. ht_xSqlWhere
                ' covers devices it owns in Devices. xSqlWhere_dv covers those devices or, in
                ' HAENDLER_VERSION, devices linked to this Mandant in VMandantenDevice and to no
                ' other. xSqlWhere_vm_ad covers the Mandant's own rows.
                xDeviceWhere = "DeviceNr in (select DeviceNr from quadalin.Devices where" & xMndtWhere & ")"
                deviceWhere = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where" & xMndtWhere & ")"
                deviceWhereNot = " and not DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where not" & xMndtWhere & ")"
                ht_xSqlWhere = xSqlWhere & " and " & xDeviceWhere
                If HAENDLER_VERSION Then
                    deviceAffectedWhere = xDeviceWhere & " or (" & deviceWhere & deviceWhereNot & ")"
                Else
                    deviceAffectedWhere = xDeviceWhere
                End If
                xSqlWhere_dv = xSqlWhere & " and (" & deviceAffectedWhere & ")"
                xSqlWhere_vm_ad = xSqlWhere & " and " & xMndtWhere
                ' Protected-delete handling does not apply to a Mandant-scoped delete.
                deleteProofRstrct = False
                hasErrorRestrict = False
            End If
        End If

        If abfragen Then
            xStammName = Format2(xKartenName, RemoveShortCut(xBeschreibung))
            If mndtSelected Then
                xmsg = using1S(LG(887), xStammName)
            Else
                xmsg = using1S(LG(543), xStammName)
            End If
            If MsgBox1(xmsg, MsgBoxStyle.Question Or vbYesNo Or MsgBoxStyle.DefaultButton2, "") <> vbYes Then GoTo lbl_close

            ' Yes keeps the protected delete, so the record is blacklisted later. No deletes
            ' without it, and Cancel aborts with nothing changed. MbResult keeps the answer for
            ' the journal text.
            If PRO_TRSMODE_INTELLIGENT And deleteProofRstrct Then
                xmsg = LG(1414) & vbNewLine
                xmsg = Format2(xmsg, LG(1415))
                MbResult = MsgBox1(xmsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, "")
                If MbResult = vbCancel Then GoTo lbl_close
                If MbResult = vbNo Then deleteProofRstrct = False
            End If
        End If

        xKartenName = KartenName50(StammNr, KartenNr, NameVorname(xName, xVorname))

        'Handheld: delete commands
        tblname = "quadalin.HandheldCmd"
        ' The deletes run in a fixed order, and any failure jumps to lbl_close with the result
        ' still False, leaving earlier deletes to the caller's rollback.
        SqlCmd = using2S("DELETE FROM # #", tblname, xSqlWhere_dv)
        SqlCmdOk = SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", _
          SqlCmd, 100, dberror, "", -1, False)
        If Not SqlCmdOk Then GoTo lbl_close

        tblname = "quadalin.Gruppen_Zuordnung"
        SqlCmd = using2S("DELETE FROM # #", tblname, xSqlWhere_vm_ad)
        xmsg = xKartenName
        SqlCmdOk = SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", xmsg, _
            SqlCmd, 100100, dberror, bediener, MndtNr, False)
        If Not SqlCmdOk Then GoTo lbl_close

        Call Create_Hh_DeviceInfo(StammNr, Ht_StKeyName, False)

        'set Device Change flag for automatic upload
        If PRO_TRSMODE_INTELLIGENT And Not deleteProofRstrct Then
            ' The upload flag is written from a select on the rights rows, so it must run before
            ' Device_Rechte is deleted below. In intelligent mode without a protected delete, rows
            ' that have ST_S2 set on the listed device types are left out.
            SqlCmd = using2S("select DeviceNr from # #", "quadalin.VDevice_Rechte", xSqlWhere_dv)
            SqlCmd = SqlCmd & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
        Else
            SqlCmd = using2S("select DeviceNr from # #", "quadalin.Device_Rechte", xSqlWhere_dv)
        End If
        If Not Write_ProgFlag(0, SqlCmd, False) Then
            GoTo lbl_close
        End If

        ' The Mandant's device list is taken with the same filter before the rights rows are
        ' deleted, and is used at the end to address the DS commands.
        xDestNr = Get_MndtDeviceListNr(xSqlWhere_dv, dirtError)
        If dirtError Then GoTo lbl_close

        'delete el-authorization
        tblname = "quadalin.Device_Rechte"
        SqlCmd = using2S("DELETE FROM # #", tblname, xSqlWhere_dv)
        xmsg = xKartenName & " " & LG(286)
        SqlCmdOk = SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", xmsg, _
            SqlCmd, 100100, dberror, bediener, MndtNr, False)
        If Not SqlCmdOk Then GoTo lbl_close

        tblname = "quadalin.Aufenthalt"
        ' Aufenthalt and temporary rights use ht_xSqlWhere, which under a Mandant covers only the
        ' devices it owns in Devices.
        SqlCmd = using2S("DELETE FROM # #", tblname, ht_xSqlWhere)
        SqlCmdOk = SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", SqlCmd, _
            100, dberror, "", -1, False)
        If Not SqlCmdOk Then GoTo lbl_close

        tblname = "quadalin.Device_TempRechte"
        SqlCmd = using2S("DELETE FROM # #", tblname, ht_xSqlWhere)
        SqlCmdOk = SQL_ExecDeleteStatement(tblname, "", "", SqlCmd, _
            100, dberror, "", -1, False)
        If Not SqlCmdOk Then GoTo lbl_close

        ' Only a full delete removes the picture data, writes history and may blacklist. A
        ' Mandant-scoped delete removes only the MandantenStamm row.
        If Not mndtSelected Then
            tblname = "quadalin.Stamm_PicData"
            SqlCmd = using2S("DELETE FROM # #", tblname, xSqlWhere)
            xmsg = xKartenName
            SqlCmdOk = SQL_ExecDeleteStatement(TBL_BILDDATEN, "", xmsg, SqlCmd, _
                100100, dberror, bediener, MndtNr, False)
            If Not SqlCmdOk Then GoTo lbl_close

            'Write History
            If KeyTrType <> TTYP_UNDEFINIERT Then
                xHistTxt = KeyTrType & "." & KeyTrSNr & " " & AddHdLR(CheckSql(LG(1422), True))
                xmsg = "(" & StringMaxChars(NameVorname(xName, xVorname), 38) & ")"
                SqlCmdOk = Write_StammHistory(Ht_StKey, "", xHistTxt, xmsg, 0, xtyp, 0, bediener, mandantNrAkt, False)
                If Not SqlCmdOk Then GoTo lbl_close
                ' Blacklisting happens only when the protected delete was kept, either because the
                ' prompt was answered Yes or because there was no prompt.
                If deleteProofRstrct Then
                    If Not Write_StammBlacklisted(Ht_StKey, StS2Nr, 0, NameVorname(xName, xVorname), HT_T1, HT_T2, _
                         False, isBlacklisted, bediener, mandantNrAkt, False) Then
                        GoTo lbl_close
                    End If
                End If
            End If

            tblname = "quadalin.Stamms"
        Else
            tblname = "quadalin.MandantenStamm"
        End If

        SqlCmd = using2S("DELETE FROM # #", tblname, xSqlWhere_vm_ad)
        xmsg = xKartenName
        SqlCmdOk = SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", xmsg, _
            SqlCmd, 100, dberror, bediener, MndtNr, False)
        If Not SqlCmdOk Then GoTo lbl_close

        ' The first two characters of Ht_StKeyName come from the transponder type, and an
        ' undefined type gets no DS command. With a Mandant selected, DS goes only to its devices
        ' in xDestNr. Otherwise it goes to device 0, with index StS2Nr+1 in indexed mode (an ST_S2
        ' of 2 gives 3).
        If Mid(Ht_StKeyName, 1, 2) <> TTYP_UNDEFINIERT Then
            If mndtSelected Then
                If xDestNr <> "" Then Split_OnlineCmd_DS(Ht_StKeyName, "DeviceNr in (" & xDestNr & ")", StS2Nr)
            Else
                If PRO_TRSMODE_INDIZIERT Then
                    Send_OnlineCmd("DS", 0, StS2Nr + 1, Ht_StKeyName, False, 0, False)
                Else
                    Send_OnlineCmd("DS", 0, 0, Ht_StKeyName, False, 0, False)
                End If
            End If
        End If

        ' A journal entry records the protected-delete decision: the LG(70) text when the answer
        ' stayed Yes, LG(1420) otherwise, plus LG(1421) when the key was already blacklisted.
        If hasErrorRestrict Then
            If MbResult = vbYes Then
                xmsg = using1S(LG(1419), LG(70))
            Else
                xmsg = using1S(LG(1419), LG(1420))
            End If
            If isBlacklisted Then
                xmsg = Format2(xmsg, LG(1421) + "!")
            End If
            xKartenName = KartenName50(StammNr, KartenNr, NameVorname(xName, xVorname)) & " : "
            xKartenName = AddByComma(xKartenName, xmsg)
            SqlCmdOk = Write_Journal("O", TBL_STAMMSATZ, "", xKartenName, bediener, mandantNrAkt, False)
            If Not SqlCmdOk Then GoTo lbl_close
        End If

        ' A failed commit is rolled back and the function returns False.
        If DoCommit Then
            If Not Commit() Then Rollback() : GoTo lbl_close
        End If
        DeleteDone = True
        Delete_Stamm = True
lbl_close:
    End Function
    ''' <summary>
    ''' Deletes the selected list entries. The flag StammNr records that at least one deletion
    ''' succeeded, and it controls the reloads and the title reset. A single selection uses an
    ''' interactive Delete_Stamm that commits itself. Several selections get one confirmation,
    ''' silent deletes and a single commit at the end.
    ''' </summary>
    Private Sub Delete_Stamms_lv(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv)
        Dim StammNr As Boolean, dirtError As Boolean, deleteOk As Boolean
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim xlblText$, xmsg$, xTVkey$, XLVkey$
        Dim selectCnt As Integer, i As Integer, n As Integer

        XLVkey = ""
        If SelectedKey = "" Then BeepZ() : Exit Sub
        If SelectedKey = "multiselect" Then
            With lv2
                selectCnt = .SelectCount
                For i = 0 To selectCnt - 1
                    XLVkey = .SelectedItems.Item(i).Name
                Next
            End With
        Else
            selectCnt = 1
            XLVkey = SelectedKey
        End If
        Select Case selectCnt
            Case 0
                BeepZ()
                Exit Sub
            Case 1
                xTVkey = TVLV_FCT.tvlvStammKey(XLVkey, dirtError)
                If dirtError Then Exit Sub
                ' A False result rolls back whatever Delete_Stamm left uncommitted.
                If Delete_Stamm(XLVkey, True, True, deleteOk) Then
                    If deleteOk Then
                        If lv1.ItemExists(xTVkey) Then els5F.Remove_lv1tv1(xTVkey)
                        If lv2.ItemExists(XLVkey) Then lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                        StammNr = True
                    End If
                Else
                    Rollback()
                End If
            Case Else
                xlblText = els5F.lblTitle.Text
                xmsg = using1S(LG(544), xlblText)
                If PRO_TRSMODE_INTELLIGENT Then
                    xmsg = Format2(xmsg & vbNewLine, LG(1416))
                End If

                If MsgBox1(xmsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> vbOK Then Exit Sub
                With lv2
                    ' n is reset on each pass, so Get_NextSelected starts again from the top. The
                    ' loop still ends because every processed item is either removed from the list
                    ' or deselected.
                    Do
                        n = 0
                        lvItem = .Get_NextSelected(n)
                        If lvItem Is Nothing Then Exit Do
                        XLVkey = lvItem.Name
                        xTVkey = TVLV_FCT.tvlvStammKey(XLVkey, dirtError)
                        If dirtError Then
                            Rollback()
                            If StammNr Then Get_Stamms_lv12(lv1, lv2, xUsedStammTypNr, True)
                            Exit Sub
                        End If
                        If Delete_Stamm(XLVkey, False, False, deleteOk) Then
                            If deleteOk Then
                                If lv1.ItemExists(xTVkey) Then els5F.Remove_lv1tv1(xTVkey)
                                If lv2.ItemExists(XLVkey) Then .ListItems.RemoveAt(lvItem.Index)
                                StammNr = True
                            Else
                                lvItem.Selected = False
                            End If
                        Else
                            ' Any failure rolls back the whole batch. If items were already
                            ' removed from the lists, the lists are reloaded so they match the
                            ' database again.
                            Rollback()
                            If StammNr Then Get_Stamms_lv12(lv1, lv2, xUsedStammTypNr, True)
                            StammNr = False
                            Exit Do
                        End If
                    Loop
                    ' All successful batch deletes are committed together, and a failed commit is
                    ' rolled back and the lists are reloaded.
                    If StammNr Then
                        If Not Commit() Then Rollback() : Get_Stamms_lv12(lv1, lv2, xUsedStammTypNr, True)
                    End If
                End With
        End Select
        If StammNr Then
            els5F.lblTitle.Text = Last_EditTitle
            SelectedKey = ""
            cbVonBisInfo = ""
        End If
    End Sub
    ''' <summary>
    ''' Puts the record number and type into the shared stamm object, marks the other fields "?",
    ''' tags the form for update and shows it modally.
    ''' </summary>
    Public Sub Edit_Stamm(ByVal StammNr As Integer, ByVal StammTyp As String, Optional ByVal CallerIsProgDevice As Boolean = False)
        stamm.StammNr = StammNr
        stamm.StammTyp.Value = StammTyp
        stamm.StammTypDesc = "?"
        stamm.TransponderSNrX = "?"
        stamm.TransponderTyp.Value = "?"
        stamm.TransponderTypDesc = "?"
        stamm.CallerIsProgDevice = CallerIsProgDevice
        Dim msptr As Integer = ScreenMousePointer
        If msptr = 0 Then ScreenMousePointer = 11
        stammF.Tag = "update"
        ScreenMousePointer = msptr
        stammF.ShowDialog()
        DoEvents(False)
    End Sub

    ''' <summary>
    ''' Reads one binary field into dest through prepared statement S3 and cursor C3. Returns True
    ''' when data was fetched, or when a failed fetch set IgnoreRetDone, in which case dest is
    ''' empty. The cursor and statement are closed and dropped after each read so the same names can
    ''' be prepared again.
    ''' </summary>
    Public Function Read_BinData(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
           ByRef dest As String, ByVal DataLen As Integer, Optional ByVal IgnoreRet As Integer = 0, Optional ByRef IgnoreRetDone As Boolean = False) As Boolean
        Dim sqlCmd As String, n As Integer
        Dim cleanupDone As Boolean

        '1: prepare statement and cursor
        If USE_FBSQL Then xtable = Replace(xtable, "quadalin.", "", 1, 1, CompareMethod.Text)
        sqlCmd = using2S("PREPARE S3 FROM SELECT # FROM #", xfield, xtable)
        If xwhere <> "" Then sqlCmd = sqlCmd & " " & xwhere
        ' An early failure returns False; a failed OPEN first drops S3, where -180 (nothing left
        ' to drop) is no error.
        If Not SendWsqlExec(sqlCmd, n, 3, IgnoreRetDone, "") Then Exit Function
        If Not SendWsqlExec("DECLARE C3 CURSOR FOR S3", n, 0, IgnoreRetDone, "") Then Exit Function
        If Not SendWsqlExec("OPEN C3", n, 0, IgnoreRetDone, sqlCmd) Then SendWsqlExec("DROP STATEMENT S3", n, -180, cleanupDone, "") : Exit Function

        '3: read data
        If BinFetchSqlDb(dest, 3, DataLen, IgnoreRet, IgnoreRetDone) Then
            Read_BinData = True
        Else
            dest = ""
            Read_BinData = IgnoreRetDone
        End If

        SendWsqlExec("CLOSE C3", n, 0, IgnoreRetDone, "")
        SendWsqlExec("DROP STATEMENT S3", n, 0, IgnoreRetDone, "")
    End Function

    ''' <summary>
    ''' Fills lv1 with the first quadalin.Aufenthalt row for StammNr. Without full
    ''' ZGR_HISTORY_ZUTRITT access it shows a single LG(546) row and returns True. It returns False
    ''' only when the read fails.
    ''' </summary>
    Public Function Get_Aufenthalt_lv1(ByVal StammNr As Integer, ByVal lv1 As ctrl_lv) As Boolean
        Dim lvItem As System.Windows.Forms.ListViewItem = Nothing
        Dim xarr(,) As String

        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
        End If

        If ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) <> ACCESS_ALL Then
            lvItem = lv1.ListItems.Add(LG(546))
            Get_Aufenthalt_lv1 = True
            Exit Function
        End If

        Dim fieldCnt As Integer = N_TTYP_BUTLER
        Dim rowCnt As Integer = 1
        ReDim xarr(rowCnt, fieldCnt)
        Dim tblname As String = "quadalin.Aufenthalt"
        Dim xfields As String = "Datum,DeviceNr,DeviceTyp,DeviceSerienNr,DV_Beschreibung,Name_Vorname,TransponderTyp,TransponderSNr,LeserNr,KartenNr"
        Dim xwhere As String = "where stammnr=" & StammNr
        Dim xSort As String = ""
        Dim rowsRead As Integer
        Dim IgnoreRetDone As Boolean

        If Not ReadXRowsXFields(tblname, xfields, xwhere, xSort, fieldCnt, rowCnt, xarr, 100, rowsRead, IgnoreRetDone, 0, 0) Then Erase xarr : Exit Function
        If rowsRead > 0 Then
            ' The columns are the converted date, DV_Beschreibung, DeviceNr, LeserNr, and
            ' Name_Vorname with KartenNr in brackets when present; a card number 7 gives "name
            ' [7]".
            lvItem = lv1.ListItems.Add(DATABASE.DateTimeDbToGr(xarr(1, 1)))
            lvItem.SubItems.Add(xarr(1, 5))
            lvItem.SubItems.Add(xarr(1, 2))
            lvItem.SubItems.Add(xarr(1, 9))
            If xarr(1, 10) = "" Then
                lvItem.SubItems.Add(xarr(1, 6))
            Else
                lvItem.SubItems.Add(xarr(1, 6) & " [" & xarr(1, 10) & "]")
            End If
        End If
        If lvItem IsNot Nothing Then
            lvItem = Nothing
        End If
        Erase xarr
        Get_Aufenthalt_lv1 = True
    End Function

End Module
