' Fills two list views with the records chosen by a list of StammNr values, and fills a combo box
' with name ranges for one type. Get_Selected_Stamms_lv12 first finds which types occur in the
' selection. That decides the title, the menu check marks and whether the three type-specific
' field columns appear. It then builds headers in the scratch list view els5F.lvCol, copies them
' into each target, reads all rows in one query and adds one item per row to both lists.
' Fill_VonBis_cb reads the names of one type and groups them into blocks of MaxListTrspndr rows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Partial Module STAMM1

    ''' <summary>
    ''' Returns True only after both lists are filled. Every early exit on a failed count, type
    ''' lookup, card length lookup or row read leaves the result False. xStammNr is a comma list or
    ''' subquery that goes inside "StammNr in (...)".
    ''' </summary>
    Function Get_Selected_Stamms_lv12(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv,
                                      ByVal StammAnz As Integer, ByVal xStammNr As String) As Boolean
        Dim Stamm_Typ As String
        Dim xStammTyp As String
        Dim S1, S2, Ds2 As String
        Dim lvi, lvi2 As Windows.Forms.ListViewItem
        Dim xID As String
        Dim xTrsp As String
        Dim xTrspID As String
        Dim xGueltigBis, xTmp As String
        Dim xGueltigAb As String
        Dim Dd, Dl, i, Z, Zz, xStammTypX, xStammTypD, ii As Integer
        Dim b0 As Boolean
        Dim ArrayX(,) As String
        Dim IcoIndexStamm As Integer
        Dim omsk As Boolean
        Dim abx As Boolean

        els5.els5F.lv2_ClearTitle(True)
        lv2.Tag = "Key_SelStamms"
        ' With StammAnz = -1 the whole table is selected. The count sizes the array, and xStammNr
        ' becomes the subquery "select StammNr from quadalin.Stamms".
        If StammAnz = -1 Then
            StammAnz = Get_Count("quadalin.Stamms", "", 1, b0)
            If b0 Then
                Exit Function
            End If
            xStammNr = using1S("select StammNr from #", "quadalin.Stamms")
        End If

        Dim vonparam As String = "quadalin.Stamms"
        Dim whereparam As String = "where StammNr in (" & xStammNr & ")"

        Dim distinctstammtyp As String

        ' Both branches return the distinct type codes as a single string. The non-MSSQL/FBSQL
        ' path aggregates them with list() in SQL.
        If USE_MSSQL Or USE_FBSQL Then
            distinctstammtyp = "distinct StammTyp"
            Stamm_Typ = Database.GET_FieldList(vonparam, distinctstammtyp, whereparam, b0, False)
        Else
            distinctstammtyp = "list(distinct StammTyp)"
            Stamm_Typ = Get_Field(vonparam, distinctstammtyp, whereparam, b0, False)
        End If

        If b0 Then
            Exit Function
        End If
        ' A length of 2 means exactly one two-character type code. That case gets a type-specific
        ' title, key and field columns. Otherwise xUsedStammTypNr becomes -1 and the generic key
        ' "tvlv-seltrspndr" drops those columns.
        If Len(Stamm_Typ) = 2 Then
            xUsedStammTypNr = StringToInt(Stamm_Typ, 0, 0, 4)
            xUsedStammTyp = xFeld(xUsedStammTypNr, 4)
            els5F.lblTitle.Text = using1S(LG(548), xUsedStammTyp)
            lv1.lKey = "tvlv-trspndr_" & Stamm_Typ
            Stamm_Typ = xUsedStammTyp
            If StammtypenSelectX > 1 Then
                els5F.mStamm_Typen(xUsedStammTypNr).Checked = True
            End If
        Else
            ' Codes are taken every third character, so two-character codes with one separator are
            ' assumed. For example, "01,03" yields "01" at position 1 and "03" at position 4.
            For i = 1 To Len(Stamm_Typ) Step 3
                Dl = StringToInt(Mid(Stamm_Typ, i, 2), 0, 0, 4)
                els5F.mStamm_Typen(Dl).Checked = True
            Next
            xUsedStammTypNr = -1
            Stamm_Typ = LG(1008)    '"Stamm-Typen: #"
            els5F.lblTitle.Text = using1S(LG(548), Stamm_Typ)
            lv1.lKey = "tvlv-seltrspndr"
        End If
        ' The title and the upper-cased type text are kept in Last_EditTitle/Last_Edit and shown
        ' in the first status bar panel.
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = UCase(Stamm_Typ)
        els5F.sb2.Items(0).Text = Last_Edit
        els5F.HelpContextID = 5110
        KartenNrLen = Get_KartenLen(b0)
        If b0 Then
            Exit Function
        End If

        ' lvCol is cleared and reused as a template, and CopyColumnHeaders then copies it to lv1.
        ' The header order must match the order of the SubItems.Add calls in the row loop, or
        ' values land under the wrong headings.
        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885))  'Name,Vorname
            .SetColumnTag("desc")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center)  'Mandant
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center)  'IDE-Nr
            .SetColumnTag("kart")
            ' The same lKey test is repeated in the lv2 headers and in both row blocks. All four
            ' places must stay consistent.
            If lv1.lKey <> "tvlv-seltrspndr" Then
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld1")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld2")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld3")
            End If
            .FitColumnWidth1(1, 1885)
        End With
        TVLV_FCT.CopyColumnHeaders(els5F.lvCol, lv1)

        ' The lv2 headers follow the same conditions (UserIsDBA, the PRO_TRSMODE flags,
        ' ShowMandant, lKey) that later decide which subitems each lv2 row gets.
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885))     'Name, Vorname
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(359), CPixelsX(840), HorizontalAlignment.Center)  'ID-Nr
            .SetColumnTag("s_id")

            If UserIsDBA Then
                .ColumnHeaders.Add(LG(523), CPixelsX(1285), HorizontalAlignment.Center)   'trsptypnr
                .SetColumnTag("trsp")
            End If

            .ColumnHeaders.Add(LG(206), 70)  'Status
            .SetColumnTag("stat")

            .ColumnHeaders.Add(LG(1170), 103) ' Gültigkeit bis ### bei Intelligent=bis#
            .SetColumnTag("gbis")

            If PRO_TRSMODE_INDIZIERT Then
                .ColumnHeaders.Add(LG(1525), CPixelsX(840), HorizontalAlignment.Right)  'Stamm-Index 
                .SetColumnTag("i_nr")
            End If

            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                If PRO_TRSMODE_INTELLIGENT Then
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1373)), CPixelsX(1545))  'Gültigkeit von ### bis ##
                Else
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1372)), CPixelsX(1545))  'Gültigkeit von ### bis ##
                End If
                .SetColumnTag("gu_b")
            End If

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center)  'Mandant
                .SetColumnTag("mndt")
            End If

            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center)  'IDE-Nr
            .SetColumnTag("kart")

            If lv1.lKey <> "tvlv-seltrspndr" Then
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld1")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld2")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld3")
            End If

            .ColumnHeaders.Add(LG(150), CPixelsX(1545))  'letzteaenderungam
            .SetColumnTag("g_am")

            .ColumnHeaders.Add(LG(151), CPixelsX(1695))  'letzteaenderungvon
            .SetColumnTag("gvon")

            .FitColumnWidth1(1, 1885)
        End With

        TVLV_FCT.CopyColumnHeaders(els5F.lvCol, lv2)
        ' This records which single type, or -1 for mixed types, the current headers were built
        ' for.
        LastStammTypNr = xUsedStammTypNr

        vonparam = "quadalin.VStamms"
        Dim feldparam As String = "StammNr,StammTyp,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt,Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,Gueltig_von,Gueltig_bis,MandantNr,ST_S2,ST_T2" 'S2 kein xUsedStammTyp!! sondern unser Uebergabetyp
        Dim orderparam As String = "order by Name,Vorname,KartenNr,StammNr"    ' Darin muesste nur Name, Vorname dann funktioniert auch Sort von LVW
        ' Z is 18, the number of names in feldparam. Columns are read by their 1-based position in
        ' that list, so 1 is StammNr, 5 is TransponderTyp, 8 is gesperrt and 14/15 are
        ' Gueltig_von/Gueltig_bis.
        Z = 20 - 2
        ' The row count is at least 1, so the ReDim stays valid even when StammAnz is 0.
        Zz = MaxI(StammAnz, 1)
        ReDim ArrayX(Zz, Z)
        If Not ReadXRowsXFields(vonparam, feldparam, whereparam, orderparam, Z, Zz, ArrayX, 100, Dd, b0, 0, 0) Then
            ArrayX = Nothing
            Exit Function
        End If
        ' Builds the current moment as a number: the date digits followed by the time zero-filled
        ' to four digits. It is compared with the DateTimeDbToDouble values below, so both must
        ' use the same digit layout.
        Dim jetztdbl As Double = VB.Val("" & DATE_CHK.DateToInteger & str0(DATE_CHK.TimeToInteger, 4))
        For i = 1 To Dd
            ' The transponder type and serial are brought to widths 2 and 8 with str0S. They form
            ' the lv2 key and the "type.serial" text for DBA users.
            If Len(ArrayX(i, 5)) <> 2 Then
                xTrsp = str0S(ArrayX(i, 5), 2)
            Else
                xTrsp = ArrayX(i, 5)
            End If

            If Len(ArrayX(i, 6)) <> 8 Then
                xID = str0S(ArrayX(i, 6), 8)
            Else
                xID = ArrayX(i, 6)
            End If

            ' The lv1 key combines StammTyp and StammNr. The lv2 key below combines the
            ' transponder type and StammNr.
            S1 = "tvlv-trspndr_" & ArrayX(i, 2) & "_" & ArrayX(i, 1)

            Stamm_Typ = using2S("S-#-#", xTrsp, ArrayX(i, 1))
            xTrspID = using2S("#.#", xTrsp, xID)

            omsk = False
            abx = True

            ' A blocked row (gesperrt = "1") gets the N_TTYP_BUTLER icon and sets omsk. Any other
            ' value is checked against its validity window.
            Select Case ArrayX(i, 8)    'gesperrt 0=active - 1=Blocked
                Case "1"
                    IcoIndexStamm = N_TTYP_BUTLER
                    omsk = True
                Case Else
                    Dim ab As Double = DATE_CHK.DateTimeDbToDouble(ArrayX(i, 14))
                    Dim bis As Double = DATE_CHK.DateTimeDbToDouble(ArrayX(i, 15))
                    ' Valid only when Gueltig_von <= now <= Gueltig_bis. Outside that window the
                    ' row gets the alternate icon from Select_Trsp_Icon and abx is cleared.
                    If ab <= jetztdbl And bis >= jetztdbl Then
                        IcoIndexStamm = Select_Trsp_Icon(xTrsp, False)
                    Else
                        IcoIndexStamm = Select_Trsp_Icon(xTrsp, True)
                        abx = False
                    End If
            End Select

            xStammTyp = NameVorname(ArrayX(i, 3), ArrayX(i, 4))

            lvi = lv1.ListItems.Add(S1, xStammTyp, IcoIndexStamm)

            If ArrayX(i, 16) = "0" Then
                lvi.ForeColor = ColorTranslator.FromOle(QBColor(1)) 'Bemerkungen automat. anzeigen
            End If
            If ShowMandant Then
                lvi.SubItems.Add(ArrayX(i, 16))
            End If
            lvi.SubItems.Add(strSpaceS(ArrayX(i, 7), KartenNrLen))
            If lv1.lKey <> "tvlv-seltrspndr" Then
                lvi.SubItems.Add(ArrayX(i, 9))
                lvi.SubItems.Add(ArrayX(i, N_TTYP_BUTLER))
                lvi.SubItems.Add(ArrayX(i, 11))
            End If

            'lv2
            lvi2 = lv2.ListItems.Add(Stamm_Typ, xStammTyp, IcoIndexStamm)
            ' Only the first lv2 row is selected, so after loading the list starts on the first
            ' record in Name, Vorname order.
            If i = 1 Then
                lvi2.Selected = True
            End If

            If ArrayX(i, 16) = "0" Then
                lvi2.ForeColor = ColorTranslator.FromOle(QBColor(1)) 'Bemerkungen automat. anzeigen
            End If

            lvi2.SubItems.Add(strSpaceS(ArrayX(i, 1), 6))
            If UserIsDBA Then
                If xTrsp = TTYP_UNDEFINIERT Then
                    lvi2.SubItems.Add("..........")
                Else
                    lvi2.SubItems.Add(xTrspID)
                End If
            End If

            ' The status text is "gesperrt" when the row is blocked, the LG(677) text when it is
            ' outside its validity window, and dots when it is active. Blocked is tested first, so
            ' a blocked row never shows the validity text.
            If omsk Then
                lvi2.SubItems.Add(LG(538))  'gesperrt
            ElseIf Not abx Then
                lvi2.SubItems.Add(LG(677))  'Noch nicht gültig
            Else
                lvi2.SubItems.Add(".....")  'aktiv
            End If

            xGueltigBis = DateTimeDbToSort(ArrayX(i, 15))
            lvi2.SubItems.Add(xGueltigBis)

            ' An empty or negative ST_S2 value shows dots. Any other value is shown plus one, so
            ' "0" displays as 1 and "4" as 5.
            If PRO_TRSMODE_INDIZIERT Then
                'Stamm_Index_Nr Stamm-Index
                xTmp = ArrayX(i, 17)
                If xTmp = "" Then
                    xStammTypX = 0
                Else
                    xStammTypX = valI(xTmp, False)
                    If xStammTypX < 0 Then
                        xStammTypX = 0
                    Else
                        xStammTypX += 1
                    End If
                End If
                If xStammTypX = 0 Then
                    lvi2.SubItems.Add("..........")
                Else
                    lvi2.SubItems.Add(xStammTypX)
                End If
            End If

            ' An empty column 18 shows dots. Otherwise the value is converted with
            ' DateTimeDbToSort like the other date columns.
            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                ' gueltig_von */
                xTmp = ArrayX(i, 18)
                If xTmp = "" Then
                    lvi2.SubItems.Add("..........")
                Else
                    lvi2.SubItems.Add(DateTimeDbToSort(xTmp))
                End If
            End If

            If ShowMandant Then
                lvi2.SubItems.Add(ArrayX(i, 16))
            End If

            lvi2.SubItems.Add(strSpaceS(ArrayX(i, 7), KartenNrLen))

            If lv1.lKey <> "tvlv-seltrspndr" Then
                lvi2.SubItems.Add(ArrayX(i, 9))
                lvi2.SubItems.Add(ArrayX(i, N_TTYP_BUTLER))
                lvi2.SubItems.Add(ArrayX(i, 11))
            End If

            lvi2.SubItems.Add(DateTimeDbToSort(ArrayX(i, N_TTYP_HITAG_S)))
            lvi2.SubItems.Add(ArrayX(i, 13))

        Next
        ' The array is released on success, just as on the read-failure path.
        ArrayX = Nothing
        Get_Selected_Stamms_lv12 = True
    End Function




    ''' <summary>
    ''' The combo box Tag is set to sTyp, so the selected range can be tied to its type. StammTypCnt
    ''' is expected to be the row count for that type, because it sizes the array and picks the last
    ''' name.
    ''' </summary>
    Private Sub Fill_VonBis_cb(ByVal cb1 As System.Windows.Forms.ComboBox, ByVal sTyp As String, ByVal StammTypCnt As Integer)
        Dim S0, S1, S2, Ds2 As String
        Dim xCont, c, Dd, Di, I1, i, I2, Dz, Z, Zz, xRest As Integer
        Dim b0 As Boolean
        Dim S3(,) As String

        cb1.Items.Clear()
        cb1.Tag = sTyp
        b0 = False
        Dz = 1
        Di = StammTypCnt
        ' The array has StammTypCnt rows and one field (Name).
        ReDim S3(Di, Dz)
        S2 = "quadalin.Stamms"
        S0 = "Name"
        ' Rows whose TransponderTyp equals TTYP_MASTERCARD_X are left out. The ordering matches
        ' Get_Selected_Stamms_lv12.
        S1 = "where StammTyp=" & AddHk(sTyp)
        S1 = S1 & using1S(" and not (TransponderTyp='#')", TTYP_MASTERCARD_X)
        Ds2 = "order by Name,Vorname,KartenNr,StammNr"     'New_Version_1.71
        CheckMandant = True
        If Not ReadXRowsXFields(S2, S0, S1, Ds2, Dz, Di, S3, 100, Dd, b0, 0, 0) Then
            S3 = Nothing
            Exit Sub
        End If

        ' For example, with MaxListTrspndr = 100 and StammTypCnt = 250, Xcont = 201 and xRest =
        ' 50. xRest <= 99 lowers Xcont to 200, so the loop runs for I1 = 1 and I1 = 101.
        Xcont = (StammTypCnt \ MaxListTrspndr) * MaxListTrspndr + 1   'Sort See Print ListView
        xRest = StammTypCnt Mod MaxListTrspndr

        If xRest <= 99 Then
            decrI(Xcont, 1)
        End If

        Z = 8
        For I1 = 1 To Xcont Step MaxListTrspndr
            S0 = Left(S3(I1, 1) & Space(Z), Z) & "..."
            ' A block whose end would pass Xcont ends at the last row instead. In the example,
            ' block 1 ends at row 100 and block 101 ends at row 250 rather than 200.
            If I1 = Xcont Or I1 + MaxListTrspndr > Xcont Then
                S1 = Left(S3(StammTypCnt, 1) & Space(Z), Z) & "..."
            Else
                S1 = Left(S3(I1 + (MaxListTrspndr - 1), 1) & Space(Z), Z) & "..."   'Achtung MaxListTrspndr has to be an even number
            End If
            c = cb1.Items.Add(S0 & " - " & S1)  'This combobox needs less width
            ' The item data is the block's starting row number I1. It is read back when the chosen
            ' range is searched, while the text shows only the first eight characters of the first
            ' and last names.
            VB6.SetItemData(cb1, c, I1)    'This is the real output for search stammbereich
        Next

        S3 = Nothing
    End Sub
End Module
