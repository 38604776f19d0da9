' Loads the master records of one selected type into two list views and writes single fields of
' one master record back to the quadalin.Stamms table. Get_Stamms_lv12 builds the column sets for
' both lists through the shared els5F.lvCol template, picks a row window (paged through
' els5F.cbVonBis when the type has many records), reads that window and then adds one item per
' record to each list. It keeps the chosen type in the module-wide xUsedStammTypNr and marks lv2
' with the tag "Key_Stamms"; Get_STyp_Select reads both of these to build a WHERE clause. The
' Update functions each build an "update quadalin.Stamms set ... where" command and return True
' only when SQL_ExecUpdateStatement reports success.
Imports cyvilor
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module STAMM1


    ''' <summary>
    ''' Fills lv1 with a short view (name, optional Mandant, card number, three free fields) and lv2
    ''' with a wider view of the same rows, for the type numbered SelStammTypNr. Returns True when
    ''' the lists were built, even when they are empty, and False on a database error, when the type
    ''' is -1, or when the read or the range fill fails.
    ''' </summary>
    Public Function Get_Stamms_lv12(ByVal lv1 As ctrl_lv,
                                    ByVal lv2 As ctrl_lv,
                                    ByVal SelStammTypNr As Integer,
                                    ByVal IsRefresh As Boolean) As Boolean 'Stammdaten muster

        Dim TabArray(,) As String
        Dim maxListOf1 As Integer = 0
        Dim ListIt1 As ListViewItem = Nothing
        Dim ListIt2 As ListViewItem = Nothing
        Dim SQLWhere As String
        Dim SortKey As String
        Dim SQLFields As String
        Dim TBLName As String
        Dim StammTyp As String
        Dim SQLFieldCount As Integer
        Dim RowNr As Integer
        Dim RowsRead As Integer
        Dim IconNr As Integer
        Dim Val1 As Double
        Dim Val2 As Double
        Dim ValAktuell As Double
        Dim ValS As String
        Dim VorNachName As String
        Dim HotKey As String
        Dim StammNr As String
        Dim TTypS As String
        Dim DoGreyTrsp As Boolean
        Dim DoGreyText As Boolean
        Dim vonBisStartIX As Integer
        Dim vonBisEndIX As Integer
        Dim GV1 As Integer = 0
        Dim DbError As Boolean
        Dim ReadError As Boolean

        ' Handle_Refresh_lv2 runs in three steps: 1 here before anything else, 2 once for each
        ' item added to lv2, and 3 after the rows. On the success paths, the empty-list path
        ' included, all three run, so a new path that returns early with True should also call
        ' step 3.
        Handle_Refresh_lv2(1, lv2, ListIt2, IsRefresh)
        els5F.lv2_ClearTitle(False)


        ' The tag is set before the type is checked, so lv2 carries "Key_Stamms" even when the
        ' function then returns False; Get_STyp_Select tests this tag.
        lv2.Tag = "Key_Stamms" 'Zielkey
        Get_Stamms_lv12 = False

        ' -1 means no type is selected: beep and return False, leaving both lists without new
        ' columns.
        If SelStammTypNr = -1 Then
            Call BeepZ()
            Exit Function
        End If

        ' From here on the selected type is the module-wide current type, which the title, column
        ' captions and Get_STyp_Select all read.
        If xUsedStammTypNr <> SelStammTypNr Then
            xUsedStammTypNr = SelStammTypNr
        End If

        StammTyp = xFeld(xUsedStammTypNr, 4)
        els5F.lblTitle.Text = using1S(LG(1009), StammTyp)
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = UCase(StammTyp)
        els5F.sb2.Items(0).Text = Last_Edit
        els5F.HelpContextID = 5110 'HelpTopic

        ' The longest stored card number sets the width of the card column (at least 1200 before
        ' CPixelsX) and the padding of card values in the rows below.
        KartenNrLen = Get_KartenLen(DbError)
        If DbError Then Exit Function

        ' lvCol works as a template: it is cleared, sized to the target list, given captioned and
        ' tagged columns, then copied into lv1 and rebuilt for lv2. The column order must match
        ' the order in which SubItems are added in the row loop, or values land under wrong
        ' captions.
        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width

            .ColumnHeaders.Add(LG(337), CPixelsX(1885)) '337		"Bezeichung"	*
            .SetColumnTag("desc")
            If (ShowMandant) Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center) '291		"Mandant Nummer"	*
                .SetColumnTag("mndt")
            End If

            ' Width example: KartenNrLen 8 gives 8*105 = 840, so MaxI keeps 1200; KartenNrLen 16
            ' gives 1680.
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, (KartenNrLen * 105))), HorizontalAlignment.Center)
            .SetColumnTag("kart")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld1")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld2")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld3")
            .FitColumnWidth1(1, 1885)
        End With
        CopyColumnHeaders(els5F.lvCol, lv1)

        With els5F.lvCol


            .Clear(True)
            .Width = lv2.Width

            .ColumnHeaders.Add(LG(337), CPixelsX(1885)) '337		"Bezeichung"	*
            .SetColumnTag("desc")

            .ColumnHeaders.Add(LG(359), CPixelsX(840), HorizontalAlignment.Center) '359		"Seriennummer"	*
            .SetColumnTag("s_id")
            ' The extra column for type and serial number shows only for DBA users; the row loop
            ' adds its value under the same condition.
            If UserIsDBA Then
                .ColumnHeaders.Add(LG(523), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("trsp")
            End If
            ' These two widths are passed as raw numbers, not through CPixelsX as the other
            ' columns are.
            .ColumnHeaders.Add(LG(206), 70)  '206		"Status"	*
            .SetColumnTag("stat")
            .ColumnHeaders.Add(LG(1170), 103) 'Gültig bis
            .SetColumnTag("gbis")

            ' The index column and the second date column depend on the same PRO_TRSMODE flags
            ' that the row loop tests, so each flag adds exactly one value per row to match its
            ' column.
            If PRO_TRSMODE_INDIZIERT Then
                .ColumnHeaders.Add(LG(1525), CPixelsX(840), HorizontalAlignment.Right) '"IX-Nr"
                .SetColumnTag("i_nr")
            End If
            If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
                If PRO_TRSMODE_INTELLIGENT Then
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1373)), CPixelsX(1545)) ' Intelligent T1
                Else
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1372)), CPixelsX(1545)) ' Indiziert T1
                End If
                .SetColumnTag("gu_b")
            End If
            If (ShowMandant) Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center) '		"Mandant Nummer"	*
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, (KartenNrLen * 105))), HorizontalAlignment.Center)
            .SetColumnTag("kart")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld1")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld2")
            .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
            .SetColumnTag("fld3")


            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1695))
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 1885)
        End With
        CopyColumnHeaders(els5F.lvCol, lv2)

        LastStammTypNr = xUsedStammTypNr
        ' From here StammTyp holds the type number as text via str0, not the type name used for
        ' the title above.
        StammTyp = str0(xUsedStammTypNr, 2)
        maxListOf1 = clsTrspndr.Get_StammTypCount(StammTyp, DbError)
        If DbError Then Exit Function

        ' No records of this type: the range box is hidden and the function returns True with only
        ' the column headers.
        If maxListOf1 = 0 Then
            els5F.cbVonBis.Visible = False
            ' The empty list is drawn too, so that the persons added to it show.
            Handle_Refresh_lv2(3, lv2, ListIt2, IsRefresh)
            Get_Stamms_lv12 = True
            GoTo LabEnd
        End If

        ' Paging starts only above MaxListTrspndr + 99 records. The range box is refilled when it
        ' is empty, belongs to another type (by its Tag) or a refresh was asked; if it stays
        ' empty, the function returns False.
        If maxListOf1 > MaxListTrspndr + 99 Then
            With els5F.cbVonBis
                If (.Items.Count = 0) Or CStr(.Tag) <> StammTyp Or IsRefresh Then
                    Fill_VonBis_cb(els5F.cbVonBis, StammTyp, maxListOf1)
                    If (.Items.Count = 0) Then GoTo LabEnd
                    .SelectedIndex = 0
                End If

                .Visible = True
                els5F.tbToolBar.Refresh()

                ' The item data of the selected range is the starting row. Example with
                ' MaxListTrspndr 500 and 1200 records: a range starting at 1 that is not last
                ' gives end 1 + 500 - 1 = 500 and reads 500 rows. The last range uses 1200 as its
                ' end and may read up to 599 rows.
                vonBisStartIX = GetItemData(els5F.cbVonBis, .SelectedIndex)
                If (.SelectedIndex = .Items.Count - 1) Then
                    vonBisEndIX = maxListOf1
                    RowNr = MaxListTrspndr + 99 '(loads more)
                Else
                    vonBisEndIX = (vonBisStartIX + MaxListTrspndr - 1)
                    RowNr = MaxListTrspndr
                End If
            End With

            ' Example text for the case above: "1-500 / 1200".
            cbVonBisInfo = CStr(vonBisStartIX) & "-" & CStr(vonBisEndIX) & " / " & CStr(maxListOf1)
        Else
            els5F.cbVonBis.Visible = False
            els5F.tbToolBar.Refresh()
            ' Without paging, all records are read from row 0 on, and the info text is cleared.
            vonBisStartIX = 0
            RowNr = maxListOf1
            cbVonBisInfo = ""
        End If


        TBLName = "quadalin.Stamms"
        ' The TabArray columns follow this list, counting from 1: 1 StammNr, 2 Name, 3 Vorname, 4
        ' TransponderTyp, 5 TransponderSNr, 6 KartenNr, 7 gesperrt, 8-10 Feld1-3, 11-12 last
        ' change, 13 MandantNr, 14-15 Gueltig_von/bis, 16 ST_S2, 17 ST_T2. SQLFieldCount must stay
        ' equal to this count.
        SQLFields = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt,Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Gueltig_von,Gueltig_bis,ST_S2,ST_T2"
        SQLWhere = "where StammTyp=" & AddHk(StammTyp)
        ' Records of the master-card transponder type never appear in these lists.
        SQLWhere = SQLWhere & using1S(" and not (TransponderTyp='#')", TTYP_MASTERCARD_X)

        SortKey = "order by Name,Vorname,KartenNr,StammNr"

        SQLFieldCount = 17
        ' The array has room for the row limit chosen above. The loop uses rows 1 to RowsRead
        ' only.
        ReDim TabArray(RowNr, SQLFieldCount)

        CheckMandant = True
        ' If the read fails, the function returns False with the columns already built but no
        ' rows.
        If Not ReadXRowsXFields(TBLName, SQLFields, SQLWhere, SortKey, SQLFieldCount, RowNr, TabArray, 100, RowsRead, ReadError, vonBisStartIX, 0) Then
            TabArray = Nothing
            GoTo LabEnd
        End If

        ' The current date and a four-digit time are joined into one number. The validity test
        ' below assumes DateTimeDbToDouble returns database dates in the same layout, so that
        ' plain numeric comparison orders them.
        ValAktuell = Val(DateToInteger() & str0(TimeToInteger(), 4))

        For RowNr = 1 To RowsRead

            ' lv1 items are keyed by type number and StammNr, lv2 items by TransponderTyp and
            ' StammNr. The refresh step below maps an lv2 key back to the lv1 key through
            ' tvlvStammKey.
            HotKey = "tvlv-trspndr_" & str0(xUsedStammTypNr, 2) & "_" & TabArray(RowNr, 1)
            StammNr = "S-" & TabArray(RowNr, 4) & "-" & TabArray(RowNr, 1)

            DoGreyTrsp = False
            DoGreyText = True

            ' When field 7 (gesperrt) is "1", the row gets the Butler icon and Butler status, and
            ' the validity dates are not checked.
            TTypS = TabArray(RowNr, 7)
            If (TTypS = "1") Then  ' Butler
                IconNr = N_TTYP_BUTLER
                DoGreyTrsp = True
            Else
                Val1 = DateTimeDbToDouble(TabArray(RowNr, 14)) 'Gueltig_von
                Val2 = DateTimeDbToDouble(TabArray(RowNr, 15)) 'Gueltig_bis

                ' Valid means Gueltig_von <= now <= Gueltig_bis, both ends included. Outside that
                ' window, Select_Trsp_Icon gets True and the status column shows text 677 instead
                ' of dots.
                If (Val1 <= ValAktuell) And (Val2 >= ValAktuell) Then
                    IconNr = Select_Trsp_Icon(TabArray(RowNr, 4), False) '(1 Name,2 Vorname,3 TTyp,4 TSnr, ...
                Else
                    IconNr = Select_Trsp_Icon(TabArray(RowNr, 4), True)
                    DoGreyText = False
                End If
            End If

            VorNachName = NameVorname(TabArray(RowNr, 2), TabArray(RowNr, 3))

            ListIt1 = lv1.ListItems.Add(HotKey, VorNachName, IconNr)
            ListIt2 = lv2.ListItems.Add(StammNr, VorNachName, IconNr)

            Handle_Refresh_lv2(2, lv2, ListIt2, IsRefresh)


            ' Rows whose MandantNr is "0" are drawn in blue in both lists.
            If TabArray(RowNr, 13) = "0" Then
                ListIt1.ForeColor = ColorTranslator.FromOle(QBColor(1)) 'blue
                ListIt2.ForeColor = ColorTranslator.FromOle(QBColor(1)) 'blue
            End If

            ListIt2.SubItems.Add(strSpaceS(TabArray(RowNr, 1), 6))  ' .SetColumnTag("s_id")
            If UserIsDBA Then
                ' Undefined transponder types show dots; others show type and serial joined by a
                ' dot.
                If TabArray(RowNr, 4) = TTYP_UNDEFINIERT Then
                    ListIt2.SubItems.Add("..........")
                Else
                    ListIt2.SubItems.Add(TabArray(RowNr, 4) & "." & TabArray(RowNr, 5))
                End If
            End If

            If DoGreyTrsp Then 'butler
                ListIt2.SubItems.Add(LG(538)) '538        ' "Butler"
            ElseIf DoGreyText = False Then
                ListIt2.SubItems.Add(LG(677)) ' "Nicht verfügbar"
            Else
                ValS = "....."
                ListIt2.SubItems.Add(ValS)
            End If


            ' Gueltig_bis is always added, matching the "gbis" column that is always present.
            ValS = DateTimeDbToSort(TabArray(RowNr, 15)) 'Gueltig_bis
            ListIt2.SubItems.Add(ValS)

            If PRO_TRSMODE_INDIZIERT Then
                Dim NrIX As Integer
                ' The stored ST_S2 is shown one higher: "" or a negative value shows dots, "0"
                ' shows 1, "4" shows 5.
                If TabArray(RowNr, 16) = "" Then
                    NrIX = 0
                Else
                    NrIX = valI(TabArray(RowNr, 16), False)
                    If NrIX < 0 Then
                        NrIX = 0
                    Else
                        NrIX = NrIX + 1
                    End If
                End If
                If NrIX = 0 Then
                    ListIt2.SubItems.Add("..........")
                Else
                    ListIt2.SubItems.Add(CStr(NrIX))
                End If
            End If

            If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
                If TabArray(RowNr, 17) = "" Then
                    ListIt2.SubItems.Add("..........")
                Else
                    ValS = DateTimeDbToSort(TabArray(RowNr, 17))
                    ListIt2.SubItems.Add(ValS)
                End If
            End If

            If (ShowMandant) Then
                ListIt1.SubItems.Add(TabArray(RowNr, 13))
                ListIt2.SubItems.Add(TabArray(RowNr, 13))
            End If

            ' Card numbers are padded to KartenNrLen so that all values in the column have the
            ' same length.
            ListIt1.SubItems.Add(strSpaceS(TabArray(RowNr, 6), KartenNrLen))
            ListIt2.SubItems.Add(strSpaceS(TabArray(RowNr, 6), KartenNrLen))

            ListIt1.SubItems.Add(TabArray(RowNr, 8))  ' .SetColumnTag("fld1")
            ListIt2.SubItems.Add(TabArray(RowNr, 8))

            ListIt1.SubItems.Add(TabArray(RowNr, 9))  ' .SetColumnTag("fld2")
            ListIt2.SubItems.Add(TabArray(RowNr, 9))

            ListIt1.SubItems.Add(TabArray(RowNr, 10))  ' .SetColumnTag("fld3")
            ListIt2.SubItems.Add(TabArray(RowNr, 10))


            ' The last two lv2 values go under "g_am" (last change, as sort text) and "gvon"
            ' (changed by).
            ListIt2.SubItems.Add(DateTimeDbToSort(TabArray(RowNr, 11)))
            ListIt2.SubItems.Add(TabArray(RowNr, 12))


        Next

        TabArray = Nothing

        Handle_Refresh_lv2(3, lv2, ListIt2, IsRefresh)

        ' On a refresh, the item still selected in lv2 is looked up and selected again in lv1 by
        ' its mapped key; a database error here returns False even though both lists are already
        ' filled.
        If IsRefresh Then
            ListIt2 = lv2.SelectedItem()
            If (ListIt2 IsNot Nothing) Then
                HotKey = tvlvStammKey(ListIt2.Name, DbError)
                If (DbError) Then Exit Function

                lv1.SelectKeyItem(HotKey, False, False, True)
                lv1.SelectKeyItem(HotKey, True, False, True)
            End If
        End If

        ' In list view the first column is set to half the list width, held between 100 and 200.
        ' Example: width 600 gives 300 - 40 = 260, capped to 200; width 200 gives MaxI(140, 100) -
        ' 40 = 100.
        If (lv1.View = View.List) Then
            GV1 = MinI(MaxI(140, lv1.Width \ 2) - 40, 200)
            lv1.Columns(0).Width = GV1
        End If

        Get_Stamms_lv12 = True

LabEnd:
    End Function


    ''' <summary>
    ''' Sets a new transponder type and serial on one record, sets gesperrt to 0 and stamps the
    ''' change with the current operator. tTyp2Hk and tSNrXHk go into the SQL unchanged, so the
    ''' caller passes them in SQL-ready form.
    ''' </summary>
    Public Function Update_FFTyp_TransponderSNr(ByVal StammNr As Integer,
                                                ByVal tTyp2Hk As String,
                                                ByVal tSNrXHk As String,
                                                ByVal StammMndt As Integer) As Boolean
        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim JournalEvent As String
        Dim DbSaveErr As Boolean

        TBLName = "quadalin.Stamms"

        SQLSet = "TransponderTyp=" & tTyp2Hk & ","
        SQLSet = SQLSet & "TransponderSNr=" & tSNrXHk & ","
        SQLSet = SQLSet & "gesperrt=0,"
        SQLSet = SQLSet & "LetzteAenderung_am=now(*),"
        SQLSet = SQLSet & "LetzteAenderung_von=" & AddHk(bediener)

        SQLCmd = using2S("update # set # ", TBLName, SQLSet)
        SQLCmd = SQLCmd & "where StammNr=" & CStr(StammNr)

        ' The journal line takes characters 2-3 of the type and the serial with apostrophes
        ' removed. Example: "'05'" and "'1234'" give "05.1234".
        JournalEvent = Get_KartenName50(StammNr) & " : "
        JournalEvent = JournalEvent & LG(550)
        JournalEvent = JournalEvent & ": # -> " & Mid(tTyp2Hk, 2, 2) & "." & Replace(tSNrXHk, "'", "")
        If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", JournalEvent, SQLCmd, 0, DbSaveErr, bediener, StammMndt, True) Then
            Update_FFTyp_TransponderSNr = True
        End If

    End Function


    ''' <summary>
    ''' Writes one field of one record, with a journal line for the given user under the current
    ''' mandant. Passing the text "null" writes SQL NULL; any other value goes through AddHk.
    ''' </summary>
    Public Function Update_StammFeldX(ByVal StammNr As Integer,
                                      ByVal xfield As String,
                                      ByVal xset As String,
                                      ByVal journal As String,
                                      ByVal uid As String,
                                      ByVal DoCommit As Boolean) As Boolean

        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim JournalEvent As String
        Dim DbSaveErr As Boolean

        TBLName = "quadalin.Stamms"

        If xset = "null" Then
            SQLSet = using1S("#=null", xfield)
        Else
            SQLSet = using2S("#=#", xfield, AddHk(xset))
        End If

        SQLCmd = using2S("update # set # ", TBLName, SQLSet)
        SQLCmd = SQLCmd & "where StammNr=" & CStr(StammNr)


        JournalEvent = Get_KartenName50(StammNr) & " : "
        If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", JournalEvent & journal, SQLCmd, 0, DbSaveErr, uid, mandant.MandantNr, DoCommit) Then
            ' After a successful change to gesperrt, the new value is also sent as a "ZU" online
            ' command for this record; other fields send nothing.
            If StrEqual(xfield, "gesperrt") Then
                Send_OnlineCmd("ZU", 0, StammNr, xset, False, 0, False)
            End If
            Update_StammFeldX = True
        End If

    End Function


    ''' <summary>
    ''' Writes one field only if its stored value differs from xset, with no journal text. When
    ''' nothing needs writing it returns True and leaves UpdateDone as it was, so the caller must
    ''' set UpdateDone beforehand.
    ''' </summary>
    Public Function UpdateX_StammFeldX(ByVal StammNr As Integer,
                                       ByVal xfield As String,
                                       ByVal xset As String,
                                       ByRef UpdateDone As Boolean,
                                       ByVal DoCommit As Boolean) As Boolean
        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim SQLWhere As String
        Dim DbError As Boolean
        Dim eqVal As String
        Dim DbSaveErr As Boolean
        Dim IsDT As Boolean

        TBLName = "quadalin.Stamms"

        SQLWhere = WhereStammNr(StammNr)

        eqVal = Get_Field(TBLName, xfield, SQLWhere, DbError, False)
        If DbError Then Exit Function

        If eqVal = xset Then
            UpdateX_StammFeldX = True
            Exit Function
        End If

        Select Case xfield
            Case "Gueltig_von", "Gueltig_bis"
                ' For the two validity dates only the first 16 characters are compared, so values
                ' that differ only after that count as equal and are not written.
                If Mid$(eqVal, 1, 16) = Mid$(xset, 1, 16) Then
                    UpdateX_StammFeldX = True
                    Exit Function
                End If
                ' A value that is not a date is replaced by the default from GU_VON or GU_BIS, and
                ' is written rather than rejected.
                If Not IsDate(xset) Then
                    If DO_DEBUGMODE Then
                        MsgBoxDbg("Date/Time Error: " & xset, MsgBoxStyle.Exclamation, "")
                    End If
                    If (xfield = "Gueltig_von") Then
                        xset = GU_VON()
                    Else
                        xset = GU_BIS()
                    End If
                End If
                IsDT = True
        End Select

        If xset = "null" Then
            SQLSet = using1S("#=null", xfield)
        ElseIf xset = "now(*)" Then
            SQLSet = using2S("#=#", xfield, xset)
        ElseIf IsDT Then
            SQLSet = using2S("#=#", xfield, Convert_DateTime(xset))
        Else
            SQLSet = using2S("#=#", xfield, AddHk(xset))
        End If

        SQLCmd = using2S("update # set # ", TBLName, SQLSet)
        SQLCmd = SQLCmd & SQLWhere

        If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", SQLCmd, 0, DbSaveErr, "", -1, DoCommit) Then
            UpdateDone = True
            UpdateX_StammFeldX = True
        End If

    End Function


    ''' <summary>
    ''' Writes ST_T1 and ST_T2 and the change time, but not the changing user. When neither
    ''' transponder mode is active it returns True without touching the database.
    ''' </summary>
    Public Function Update_Stamm_T1T2(ByVal StammNr As Integer,
                                      ByVal STT1 As String,
                                      ByVal STT2 As String,
                                      ByVal DoCommit As Boolean) As Boolean
        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim SQLWhere As String
        Dim DbSaveErr As Boolean
        Dim val As String

        If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) = False Then
            Update_Stamm_T1T2 = True
        Else

            TBLName = "quadalin.Stamms"
            SQLWhere = WhereStammNr(StammNr)
            ' Both values always go through Convert_DateTime; this function has no "null" case.
            val = Convert_DateTime(STT1)
            SQLSet = "ST_T1=" & val & ","
            val = Convert_DateTime(STT2)
            SQLSet = SQLSet & "ST_T2=" & val
            SQLSet = SQLSet & ",LetzteAenderung_am=now(*)"

            SQLCmd = using2S("update # set # ", TBLName, SQLSet)
            SQLCmd = SQLCmd & SQLWhere

            Update_Stamm_T1T2 = SQL_ExecUpdateStatement(TBLName, "", "", SQLCmd, 0, DbSaveErr, "", -1, DoCommit)
        End If

    End Function


    ''' <summary>
    ''' Same pattern as Update_Stamm_T1T2 for ST_C7 and ST_C8, but without updating
    ''' LetzteAenderung_am.
    ''' </summary>
    Public Function Update_Stamm_C7C8(ByVal StammNr As Integer,
                                      ByVal STC7 As String,
                                      ByVal STC8 As String,
                                      ByVal DoCommit As Boolean) As Boolean
        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim SQLWhere As String
        Dim DbSaveErr As Boolean
        Dim val As String

        If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) = False Then
            Update_Stamm_C7C8 = True
        Else

            TBLName = "quadalin.Stamms"
            SQLWhere = WhereStammNr(StammNr)
            val = Convert_DateTime(STC7)
            SQLSet = "ST_C7=" & val & ","
            val = Convert_DateTime(STC8)
            SQLSet = SQLSet & "ST_C8=" & val

            SQLCmd = using2S("update # set # ", TBLName, SQLSet)
            SQLCmd = SQLCmd & SQLWhere

            Update_Stamm_C7C8 = SQL_ExecUpdateStatement(TBLName, "", "", SQLCmd, 0, DbSaveErr, "", -1, DoCommit)
        End If

    End Function

    ''' <summary>
    ''' Stamps one record as changed now by uid, cut to its first 20 characters; no journal text is
    ''' passed.
    ''' </summary>
    Public Function Update_StammAenderung(ByVal StammNr As Integer,
                                          ByVal uid As String,
                                          Optional ByVal DoCommit As Boolean = True) As Boolean

        Dim SQLSet As String
        Dim SQLCmd As String
        Dim TBLName As String
        Dim DbSaveErr As Boolean

        TBLName = "quadalin.Stamms"

        SQLSet = "LetzteAenderung_am=now(*),"
        SQLSet = SQLSet & "LetzteAenderung_von=" & AddHk(Mid$(uid, 1, 20))

        SQLCmd = using2S("update # set # ", TBLName, SQLSet)
        SQLCmd = SQLCmd & "where StammNr=" & CStr(StammNr)

        If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", SQLCmd, 0, DbSaveErr, "", -1, DoCommit) Then
            Update_StammAenderung = True
        End If


    End Function

    ''' <summary>
    ''' Returns the longest non-null KartenNr, using the string-length function of whichever SQL
    ''' flag is set; the last branch is the default when neither flag is set.
    ''' </summary>
    Public Function Get_KartenLen(ByRef DbError As Boolean) As Integer
        If USE_MSSQL Then
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(len(KartenNr))", "where KartenNr is not null", DbError)
        ElseIf USE_FBSQL Then
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(strlen(KartenNr))", "where KartenNr is not null", DbError)
        Else
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(length(KartenNr))", "where KartenNr is not null", DbError)
        End If
    End Function

    ''' <summary>
    ''' Builds a WHERE clause on StammTyp. It returns "" when nothing is excluded, a "not in" list
    ''' for types 0 to 4 whose menu entry is disabled or whose access right is 0, or, after the user
    ''' confirms, a filter on the current type alone.
    ''' </summary>
    Public Function Get_STyp_Select() As String
        Dim tmp As String = ""

        For N As Int16 = 0 To 4
            If els5F.mStamm_Typen(N) IsNot Nothing Then
                ' Types without a menu entry (Nothing) are never excluded. Access rights are
                ' indexed from N_TTYP_BUTLER, one per type number.
                If els5F.mStamm_Typen(N).Enabled = False Or
                    USER1.ZUGRIFFSRECHT(N_TTYP_BUTLER + N) = 0 Then
                    If StrEqual(tmp, "") Then
                        tmp = using1S("where StammTyp not in ('#'", str0(N, 2))
                    Else
                        tmp = tmp & using1S(",'#'", str0(N, 2))
                    End If
                End If
            End If
        Next

        ' The closing bracket is added only when at least one type was listed.
        If (StrEqual(tmp, "") = False) Then tmp = tmp & ")"


        ' The question is asked only while lv2 shows master records and a type is current.
        ' Answering yes replaces the exclusion list entirely.
        If (StammtypenSelectX > 1) Then
            If StrEqual(CStr(els5F.lv2.Tag), "Key_Stamms") Then
                If (xUsedStammTypNr >= 0) Then
                    If (MsgBox1(LG(852), MsgBoxStyle.YesNo Or MsgBoxStyle.Question)) = vbYes Then '852	Zur Auswahl den StammTyp
                        tmp = using1S("where (StammTyp = '#')", str0(xUsedStammTypNr, 2))
                    End If
                End If
            End If
        End If

        Get_STyp_Select = tmp

    End Function
End Module
