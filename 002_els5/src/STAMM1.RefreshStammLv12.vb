Option Strict Off
Option Explicit On

Partial Module STAMM1


    '---------------------------------------------------------
    ' Stammsatz in TVLV anzeigen/aktualisieren    05.06.07 NEU 7.3.061 mit Farben
    '---------------------------------------------------------
    Function Refresh_Stamm_lv12(ByVal itmLv1X As System.Windows.Forms.ListViewItem,
                                ByVal ItmLv2 As System.Windows.Forms.ListViewItem,
                                ByVal StammNr As Int32,
                                ByVal RefreshTitle As Boolean) As Boolean
        Dim itmLv1 As System.Windows.Forms.ListViewItem = Nothing
        Dim ancestr As String
        Dim FldNamen As String
        Dim SelectNr As String
        Dim OrderStr As String
        Dim Wert(,) As String
        Dim TrpTypNr As String
        Dim TrpSnr As String
        Dim StaTrspText As String
        Dim TrpText As String
        Dim SortDate As String
        Dim SortBis As Double
        Dim SortVon As Double
        Dim dbDate As Double
        Dim lvItmKey As String
        Dim mIdx As Int32
        Dim rowFound As Integer
        Dim ok As Boolean
        Dim TUState As Boolean
        Dim CH_reserv As Boolean = False
        Dim aktiv As Boolean = True
        Dim SelectFlds As Integer
        Dim ParentExists As Boolean

        If ItmLv2 Is Nothing Then
            Refresh_Stamm_lv12 = True
            Exit Function
        End If

        If Not itmLv1X Is Nothing Then
            itmLv1 = itmLv1X
        Else
            lvItmKey = tvlvStammKey(ItmLv2.Name, ParentExists)
            If (els5F.lv1.ItemExists(lvItmKey)) Then
                itmLv1 = els5F.lv1.ListItems(lvItmKey)
            End If
        End If

        ancestr = "quadalin.VStamms"
        FldNamen = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt," _
        & "Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,MandantNr," _
        & "Gueltig_von,Gueltig_bis,ST_S2,ST_T2"

        SelectNr = "where StammNr=" & StammNr
        OrderStr = ""
        SelectFlds = 1
        mIdx = 17
        ReDim Wert(SelectFlds, mIdx)
        ok = ReadXRowsXFields(ancestr,
                              FldNamen,
                              SelectNr,
                              OrderStr,
                              mIdx,
                              SelectFlds,
                              Wert,
                              100,
                              rowFound,
                              TUState,
                              0,
                              0)
        If Not ok Or rowFound <> 1 Then
            Wert = Nothing
            Exit Function
        Else
            If Len(Wert(1, 4)) <> 2 Then
                TrpTypNr = str0S(Wert(1, 4), 2)
            Else
                TrpTypNr = Wert(1, 4)
            End If
            If Len(Wert(1, 5)) <> 8 Then
                TrpSnr = str0S(Wert(1, 5), 8)
            Else
                TrpSnr = Wert(1, 5)
            End If
            lvItmKey = using2S("S-#-#", TrpTypNr, Wert(1, 1))
            StaTrspText = using2S("#.#", TrpTypNr, TrpSnr)

            'Name am Tree:
            If ItmLv2.Name <> lvItmKey Then
                On Error Resume Next
                ItmLv2.Name = lvItmKey
                On Error GoTo 0
            End If

            Select Case Wert(1, 7)
                Case "1"
                    mIdx = 10    'Stamm gesperrt
                    CH_reserv = True
                Case Else
                    dbDate = Val(DateToInteger() & str0(TimeToInteger(), 4))
                    SortDate = Wert(1, 14)
                    SortVon = DateTimeDbToDouble(SortDate)
                    SortDate = Wert(1, 15)
                    SortBis = DateTimeDbToDouble(SortDate)

                    If SortVon <= dbDate And SortBis >= dbDate Then
                        mIdx = Select_Trsp_Icon(Wert(1, 4), False)
                    Else
                        mIdx = Select_Trsp_Icon(Wert(1, 4), True)
                        aktiv = False
                    End If
            End Select

            TrpText = NameVorname(Wert(1, 2), Wert(1, 3))

            'Titel am Stammform:
            If RefreshTitle = True Then
                els5F.lblTitle.Text = TrpText
            End If

            'Text in lv1
            If (itmLv1 IsNot Nothing) Then
                itmLv1.Text = TrpText
                itmLv1.ImageIndex = mIdx
            End If

            'Text in lv2
            'Text in Tree 
            ItmLv2.Text = TrpText
            ItmLv2.ImageIndex = mIdx

            '---------------------------------------------------
            ' lv1/lv2 Einträge farblich unterscheiden    NEU 7.3.061
            '---------------------------------------------------
            If Wert(1, 13) = "0" Then
                lv12_SetItemForeColor(QBColor(1), itmLv1, ItmLv2)
            Else
                lv12_SetItemForeColor(QBColor(0), itmLv1, ItmLv2)
            End If

            '--------------------------------
            ' sonstige Listenfelder auffüllen
            '--------------------------------
            lv12_SetColumnText("s_id", strSpaceS(Wert(1, 1), 6), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)

            If UserIsDBA Then
                If TrpTypNr = TTYP_UNDEFINIERT Then
                    lv12_SetColumnText("trsp", "..........", els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                Else
                    lv12_SetColumnText("trsp", StaTrspText, els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                End If
            End If

            If CH_reserv Then
                lv12_SetColumnText("stat", LG(538), Nothing, els5F.lv2, Nothing, ItmLv2)
            Else
                If Not aktiv Then
                    lv12_SetColumnText("stat", LG(677), Nothing, els5F.lv2, Nothing, ItmLv2) 'nicht aktiv
                Else
                    lv12_SetColumnText("stat", ".....", Nothing, els5F.lv2, Nothing, ItmLv2)
                End If
            End If

            lv12_SetColumnText("gbis", DateTimeDbToSort(Wert(1, 15)), Nothing, els5F.lv2, Nothing, ItmLv2)

            If PRO_TRSMODE_INDIZIERT Then
                Dim indikat_nr As Int32
                If Wert(1, 16) = "" Then
                    indikat_nr = ZERO
                Else
                    indikat_nr = valI(Wert(1, 16), False)
                    If indikat_nr < 0 Then
                        indikat_nr = ZERO
                    Else
                        indikat_nr += 1
                    End If
                End If
                If indikat_nr = ZERO Then
                    lv12_SetColumnText("i_nr", "..........", els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                Else
                    lv12_SetColumnText("i_nr", CStr(indikat_nr), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                End If
            End If

            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                If Wert(1, 17) = "" Then
                    lv12_SetColumnText("gu_b", "..........", els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                Else
                    lv12_SetColumnText("gu_b", DateTimeDbToSort(Wert(1, 17)), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
                End If
            End If

            If ShowMandant Then
                lv12_SetColumnText("mndt", Wert(1, 13), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            End If

            lv12_SetColumnText("kart", strSpaceS(Wert(1, 6), KartenNrLen), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            lv12_SetColumnText("fld1", Wert(1, 8), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            lv12_SetColumnText("fld2", Wert(1, 9), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            lv12_SetColumnText("fld3", Wert(1, 10), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            lv12_SetColumnText("g_am", DateTimeDbToSort(Wert(1, 11)), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)
            lv12_SetColumnText("gvon", Wert(1, 12), els5F.lv1, els5F.lv2, itmLv1, ItmLv2)

            Wert = Nothing
            Refresh_Stamm_lv12 = True
        End If

    End Function

    '----------------------------------------------------------------
    ' temporäre Tabelle für Where-Bedingung:  StammNr in (select....)
    '----------------------------------------------------------------
    '             NEU 6.1.073    17.1.07   6.3
    '----------------------------------------------------------------
    Private Function Temp_StammNrTable(ByVal xfield As String,
                                       ByVal xwhere As String,
                                       ByRef recfound As Int32) As Boolean
        Dim anc As String
        Dim FldNamen As String
        Dim SelectStmt As String
        Dim ok As Boolean
        Dim Wert(,) As String
        Dim Max As Int32
        Dim SelectFlds As Integer
        Dim ii As Integer
        Dim iif As Boolean
        Dim anfRow As Boolean
        Dim tb_state As Boolean
        Dim ancestr As String

        recfound = ZERO
        If USE_MSSQL Or USE_FBSQL Then
            Commit()
            anc = "quadalin.TEMP_StammNr"
            SelectStmt = "delete from " & anc
            ok = SQL_ExecDeleteStatement(anc, "", "", SelectStmt, 100, iif, "", -1, False)
            If Not ok Then Exit Function
            'keine RollBack durchführen!
        Else
            anc = "TEMP_StammNr"
            SelectStmt = using1S("declare local temporary table # (", anc)
            SelectStmt &= "StammNr INT,"
            SelectStmt &= "PRIMARY KEY( StammNr ))"
            ok = SQL_ExecSqlStatement(SelectStmt, -110, iif, False)
            If Not ok Then Exit Function
            If iif Then
                If Not Commit() Then Exit Function
            End If
        End If

        Max = Get_Count("quadalin.Stamms", "", 1, anfRow)
        If anfRow Then Exit Function

        SelectFlds = ONE
        ReDim Wert(Max, SelectFlds)
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            ancestr = "quadalin.VDevice_Rechte"
        Else
            ancestr = "quadalin.Device_Rechte"
        End If
        ok = ReadXRowsXFields(ancestr,
                              xfield,
                              xwhere,
                              "",
                              SelectFlds,
                              Max,
                              Wert,
                              100,
                              recfound,
                              tb_state,
                              0,
                              0)
        If ok Then
            FldNamen = using1S("insert into # values (", anc)
            For ii = ONE To recfound
                xfield = FldNamen & Wert(ii, 1) & ")"
                ok = SQL_ExecSqlStatement(xfield, 0, iif, False)
                If (Not ok) Then Exit Function
            Next
            Temp_StammNrTable = True
        End If

        Wert = Nothing
    End Function


    '------------------------------------------------------------------------
    ' HH-Adaptierung: Transponderliste vorbereiten     13.02.06, skeys: 5.9
    ' 28.7.11 V7.7.074 - PS 49 can also have DxVersion 2.2
    '------------------------------------------------------------------------
    ' 21.06.10 - undefinierter Status nicht gleich Standard-Transponderliste
    '------------------------------------------------------------------------ 
    Function Prepare_TrspndrDesc(ByVal HandheldNr As Int32,
                                 HhDesc As String,
                                 DeviceList As String,
                                 StammNr As Int32,
                                 EmptyTrsDscProg As Boolean,
                                 ByRef found As Int32) As Boolean

        Dim Wert(,) As String
        Dim FldNamen As String
        Dim WhereBed As String
        Dim OrderStr As String = ""
        Dim Wert1 As String
        Dim Wert2 As String
        Dim StringNull As String
        Dim StringLeer As String
        Dim Result As String
        Dim Wert5 As String
        Dim text20 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(20)
        Dim device_typ As String = ""
        Dim UDev_typ As String
        Dim unused_flds As Byte
        Dim butler_ts As Boolean
        Dim temp_date As String
        Dim beim_prog As Boolean
        Dim dx_vers As Int32
        Dim Vh As Int32
        Dim i_nr As Int32
        Dim ii As Int32
        Dim ok As Boolean
        Dim anfRows As Int32
        Dim rowCount As Int32
        Dim Max As Int32
        Dim ancestr As String
        Dim SortVon As Double
        Dim SortBis As Double
        Dim Vis1 As Int32
        Dim Vis2 As Int32
        Dim record_count As Int32
        Dim mb_state As Boolean
        Dim DeviceTypList As Boolean

        Prepare_TrspndrDesc = False

        found = ZERO
        If StammNr = ZERO Then
            '-------------------------------------------------------------
            ' Aufruf normale Programmierung
            ' alle Stammsätze ermitteln, die als Rechte vorhanden sind
            '-------------------------------------------------------------
            Vh = HANDHELD1.Get_MaxTransponder_Device(HandheldNr, anfRows, beim_prog)
            If beim_prog Then Exit Function
            If DeviceList <> "" Then
                WhereBed = DeviceList
            Else
                WhereBed = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
            End If
            WhereBed = "where DeviceNr in (" & WhereBed & ")"
            FldNamen = WhereBed
            If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                WhereBed &= using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'") '30.7.11 DeviceTyp 49 with DxVersion 2.2    
            End If
            Wert1 = "distinct StammNr"
            If Not Temp_StammNrTable(Wert1, WhereBed, i_nr) Then
                If USE_MSSQL Or USE_FBSQL Then
                    'keine Commit-Frage
                    Rollback()
                Else
                    Commit()
                End If
                Exit Function
            End If
            If i_nr > Vh Then
                If USE_MSSQL Or USE_FBSQL Then
                    'keine Commit-Frage
                    Rollback()
                Else
                    Commit()
                End If
                Wert1 = Format2(HandheldNr, HhDesc)
                Result = using1S(LG(577), Wert1) & vbCrLf & vbCrLf 'Handheld %1 enthält mehr aktuell als berechtigte Transponder!
                Result &= using1I(LG(392), Vh) & vbCrLf 'aktuelle: %1
                Result &= using1I(LG(1013), i_nr) & vbCrLf 'berechtigte: %1
                DeviceTypList = True
                WhereBed = FldNamen
                If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                    WhereBed &= using1S(" and not DeviceTyp in (#)", "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
                End If
                If USE_MSSQL Or USE_FBSQL Then
                    Wert1 = Get_FieldList("quadalin.Devices", "Beschreibung", WhereBed, beim_prog, DeviceTypList)
                Else
                    Wert1 = Get_Field("quadalin.Devices", "LIST(STRING(DeviceNr,' (',Beschreibung,')  '))", WhereBed, beim_prog, DeviceTypList)
                End If
                If beim_prog Then Exit Function
                Result = Result & using1S(LG(1014), Wert1) & vbCrLf & vbCrLf '%1 Handhelds berechtigt
                Result &= LG(390) 'Durchführung nicht möglich
                If USE_AREA_ZUO Then
                    Result &= vbCrLf & "(" & LG(1015) & ")"
                End If
                MsgBoxDbg(Result, MsgBoxStyle.Exclamation, "")
                Exit Function
            End If
        End If   'std. Programmierung?

        device_typ = Get_DeviceTyp(HandheldNr, beim_prog)
        If device_typ = "08" Or device_typ = TTYP_MIFARE_C Then
            butler_ts = True
        End If

        ancestr = "quadalin.VStamms"
        record_count = 10
        Max = MaxI(Vh, ONE)
        ReDim Wert(Max, record_count)
        FldNamen = "TransponderTyp,TransponderSNr,Name,Vorname,ST_Beschreibung,StammNr,Gueltig_von,Gueltig_bis,ST_S1,ST_I1"
        If StammNr = ZERO Then
            If USE_MSSQL Or USE_FBSQL Then
                WhereBed = "select StammNr from quadalin.TEMP_StammNr"
            Else
                WhereBed = "select StammNr from TEMP_StammNr"
            End If
            WhereBed = "where StammNr in (" & WhereBed & ")"
            OrderStr = "order by TransponderTyp, TransponderSNr"
        Else
            WhereBed = "where StammNr=" & StammNr
            OrderStr = ""
        End If

        If butler_ts = True Then
            dx_vers = Device2.GetDxVersion(HandheldNr, beim_prog)
            UDev_typ = AddHk("00")
            UDev_typ = AddByComma1(UDev_typ, AddHk("01"))
            UDev_typ = AddByComma1(UDev_typ, AddHk(TTYP_BUTLER))
            If dx_vers >= 21 Then
                UDev_typ = AddByComma1(UDev_typ, AddHk("02"))
                UDev_typ = AddByComma1(UDev_typ, AddHk("03"))
                UDev_typ = AddByComma1(UDev_typ, AddHk(TTYP_HITAG_S))
                If dx_vers >= 22 Then
                    UDev_typ = AddByComma1(UDev_typ, AddHk(TTYP_EM_1))
                    UDev_typ = AddByComma1(UDev_typ, AddHk(TTYP_EM_2))
                End If
            End If
            WhereBed = WhereBed & " and TransponderTyp in (" & UDev_typ & ")"
        End If

        CheckMandant = (StammNr <> ZERO)
        ok = ReadXRowsXFields(ancestr,
                              FldNamen,
                              WhereBed,
                              OrderStr,
                              record_count,
                              Max,
                              Wert,
                              100,
                              rowCount,
                              mb_state,
                              0,
                              0)
        If Not ok Then Exit Function

        If (StammNr = ZERO) Then
            If USE_MSSQL Or USE_FBSQL Then
                Rollback()
            Else
                Commit()
            End If
        End If

        HANDHELD1.SelectedHhXxx = ""
        If rowCount > ZERO Then
            DOMCOM1.dalvobex.DescCount = rowCount
            StringNull = Space(20)
            StringLeer = New String(Chr(0), 20)
            UDev_typ = New String(Chr(N_TTYP_UNDEFINIERT), 10)
            For ii = 1 To rowCount
                If butler_ts Then
                    Wert2 = Wert(ii, 3)
                    StringNull = Wert(ii, 4)
                    SortVon = ShortDateTimeDbToDouble(Wert(ii, 7))
                    SortBis = ShortDateTimeDbToDouble(Wert(ii, 8))

                    text20.Value = New String(Chr(0), 20)
                    Vis2 = 1

                    '-------------- dates  ------------------
                    temp_date = Right(StringS("0", 9) & SortVon, 10)
                    SortVon = valD(temp_date)
                    If dx_vers >= 30 Then
                        'neue Daten
                        Dim gu1(4) As Byte
                        Call DOMCOM1.dalvobex.PRO_Insert_Gueltig(SortVon, True, 0, gu1)
                        temp_date = str0(gu1(0), 2)
                        For Vis1 = 1 To 4
                            temp_date = temp_date & str0(gu1(Vis1), 2)
                        Next
                    End If
                    Vis1 = 1
                    Do Until Vis1 > 9
                        Mid(text20.Value, Vis2, 1) = Chr(valB(Mid(temp_date, Vis1, 2)))
                        incrI(Vis2, 1)
                        Vis1 += 2
                    Loop

                    temp_date = Right(StringS("0", 9) & SortBis, 10)
                    SortBis = valD(temp_date)
                    If dx_vers >= 30 Then
                        'neue Daten
                        Dim gu2(4) As Byte
                        Call DOMCOM1.dalvobex.PRO_Insert_Gueltig(SortBis, False, 0, gu2)
                        temp_date = str0(gu2(0), 2)
                        For Vis1 = 1 To 4
                            temp_date = temp_date & str0(gu2(Vis1), 2)
                        Next
                    End If
                    Vis1 = 1
                    Do Until Vis1 > 9
                        Mid(text20.Value, Vis2, 1) = Chr(valB(Mid(temp_date, Vis1, 2)))
                        incrI(Vis2, 1)
                        Vis1 += 2
                    Loop

                    '26.3.12: für Fabrikat Mifare: Transpondersnr. 4-Byte, 24 Bit..
                    temp_date = hex0(valI(Wert(ii, 10), False), 8)
                    If USE_FBSQL Then
                        If Left(temp_date, 2) = "81" Then
                            Mid(temp_date, 2, 1) = "0"
                        End If
                    End If

                    Mid(text20.Value, 11, 1) = Chr(valHexStrB(Mid(temp_date, ONE, 2)))

                    Wert5 = Wert(ii, 9)
                    Select Case Wert5
                        Case "0"
                            unused_flds = 0

                        Case "1"
                            unused_flds = 1

                        Case Else
                            unused_flds = N_TTYP_UNDEFINIERT
                    End Select

                    Mid(text20.Value, 12, 1) = Chr(unused_flds)

                    StringLeer = text20.Value  'nicht benötigte Daten
                Else
                    Wert2 = Rebuild_Desc(Wert(ii, 3) & " " & Wert(ii, 4), 16)
                    text20.Value = Wert2
                    Wert2 = text20.Value
                End If

                '----------------------- Transponderliste ? -------------------
                ' Transponder-Description als Transponderliste setzen
                If EmptyTrsDscProg Then
                    If butler_ts Then
                        text20.Value = CheckSql(LG(719), True) 'Transponderliste
                        StringNull = Space(20)
                    Else
                        text20.Value = Rebuild_Desc(LG(719), 16) 'Transponderliste
                    End If
                    Wert2 = text20.Value
                End If

                '   -----------------  SET  -----------------
                Call DOMCOM1.dalvobex.Set_DescBuf(ii,
                                                 valHexStrB(Wert(ii, ONE)),
                                                 valHexStrI(Wert(ii, 2)),
                                                 Wert2,
                                                 StringNull,
                                                 StringLeer,
                                                 UDev_typ)
                HANDHELD1.SelectedHhXxx = AddByComma1(HANDHELD1.SelectedHhXxx, Wert(ii, 6))
            Next
        End If

        Wert = Nothing
        found = rowCount
        Prepare_TrspndrDesc = True

    End Function

End Module
