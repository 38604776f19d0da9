' Creates new records in quadalin.Stamms, shows one record from quadalin.VStamms in two list
' views, and builds display names and pictures for records. Insert_Stamm_Dummy gets a free record
' number from Get_NextFreeStammNr and cleans up the transponder type and serial. It makes the card
' number unique through CheckIfEqualCardNr and picks the mode values by transponder type. It then
' runs one INSERT and writes history or journal entries. Insert_Stamm_lv12 reads the stored row
' back, works out a status icon and fills matching items in lv1 and lv2. Database lookups report
' failure through a ByRef DbError flag and leave the function's default result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module STAMM1



    ''' <summary>
    ''' Returns a card number not yet in quadalin.Stamms, or "" when none is found or on a database
    ''' error. DbError tells the two apart.
    ''' </summary>
    Public Function CheckIfEqualCardNr(ByVal KartenNr As String, ByRef DbError As Boolean) As String
        ' klnrTest1 receives the KartenNr read back from the table for the current candidate, and
        ' klNrTest is the candidate being tried.
        Dim klnrTest1 As String
        Dim klNrTest As String

        DbError = False

        ' The candidate is capped at 20 characters because the loop below stops once suffixing
        ' pushes it past 20; a 25-character input is tried as its first 20 characters.
        If VB.Len(KartenNr) > 20 Then
            klNrTest = Left(KartenNr, 20)
        Else
            klNrTest = KartenNr
        End If

        ' In EXTERN_KOMGEH mode a card number must be numeric, at most 6 characters and nonzero.
        ' It is normalised through valI, so "007" is tried as "7". A rejected input returns ""
        ' with DbError still False.
        If EXTERN_KOMGEH Then
            If VB.Len(klNrTest) > 6 Then
                CheckIfEqualCardNr = ""
                Exit Function
            End If
            If Not IsNumeric(klNrTest) Then
                CheckIfEqualCardNr = ""
                Exit Function
            End If
            Dim valklnr As Integer = valI(klNrTest, False)
            If (valklnr = 0) Then
                CheckIfEqualCardNr = ""
                Exit Function
            End If
            klNrTest = CStr(valklnr)
        End If
        ' A candidate is free when the value read back differs from it. A taken number gets an "x"
        ' appended and is tried again, for example "123", then "123x", then "123xx", until the
        ' length passes 20.
        Do
            klnrTest1 = Get_Field("quadalin.Stamms", "KartenNr", "where KartenNr=" & AddHk(klNrTest), DbError, False)
            If DbError Then
                CheckIfEqualCardNr = ""
                Exit Function
            End If
            If klnrTest1 <> klNrTest Then
                GoTo have_it
            End If
            ' With EXTERN_KOMGEH no suffix is tried, so a number already in use returns "".
            If EXTERN_KOMGEH Then
                CheckIfEqualCardNr = ""
                Exit Function
            End If
            ' A taken 20-character candidate grows to 21 characters here, which ends the loop and
            ' returns "".
            klNrTest = klNrTest & "x"
        Loop While Len(klNrTest) <= 20
        CheckIfEqualCardNr = ""
        Exit Function
have_it:
        CheckIfEqualCardNr = klNrTest
    End Function

    Public Function Get_TrspndrStammNr(ByVal tTyp As String, ByVal tSNr As String, ByRef DbError As Boolean) As Integer
        Dim xField As String
        Dim Where As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: ermittelt anhand Transpondertyp und Seriennummer die Transponder-StammNr
        ' Parameter: tTyp, tSNr: Transpondertyp und Seriennummer
        ' Return: StammNr des Transponders
        ' ---------------------------------------------------------------------------------------
        xField = "StammNr"
        ' Both values are quoted with AddHk and put in place of the two # placeholders by using2S.
        Where = using2S("where TransponderTyp=# and TransponderSNr=#", AddHk(tTyp), AddHk(tSNr))
        Get_TrspndrStammNr = Get_Result("quadalin.Stamms", xField, Where, DbError)

    End Function

    ''' <summary>
    ''' Returns True only when SQL_ExecInsertStatement returns True. Every early Exit Function
    ''' leaves the default False. StammNr, tSNrXHk and kbzr are written back to the caller.
    ''' </summary>
    Public Function Insert_Stamm_Dummy(ByVal tMode As Integer, ByVal sTyp As String, ByVal tTyp2Hk As String, ByRef tSNrXHk As String, ByVal xName As String, ByVal Vorname As String, ByVal f1 As String, ByVal f2 As String, ByVal f3 As String, ByRef kbzr As String, ByVal uid As String, ByVal DeviceMndt As Integer, ByRef StammNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim iStamm, nStamm As Integer
        Dim StammIndexNr As Integer
        Dim s1, s2, s3, s4 As String
        Dim zae As String
        Dim Feld3 As String
        Dim staKy As String
        Dim xBediener As String
        Dim OK As Boolean
        Dim DbError As Boolean

        cbVonBisInfo = ""

        ' A result of 0 means no number was handed out, and the function stops before inserting
        ' anything.
        StammNr = Get_NextFreeStammNr(DoCommit, DbError)
        If DbError Then
            Exit Function
        End If
        If StammNr = 0 Then
            Exit Function
        End If

        ' Incoming type and serial may carry single quotes. These are stripped so the comparisons
        ' with the TTYP_ constants and the values built below use the bare text.
        Dim tTyp As String = Replace(tTyp2Hk, "'", "")
        Dim tSNr As String = Replace(tSNrXHk, "'", "")

        ' An undefined type gets the record number as its serial, zero-filled to 8 places by str0,
        ' and writes 1 instead of 0 into the gesperrt column.
        Dim undefTypHandling As Boolean = (tTyp = TTYP_UNDEFINIERT)
        If undefTypHandling Then
            zae = "1,"
            tSNr = str0(StammNr, 8)
        Else
            zae = "0,"
        End If
        ' The possibly replaced serial is quoted again and handed back through the ByRef
        ' parameter.
        tSNrXHk = AddHk(tSNr)

        ' An empty name falls back to "type.serial", so the record always has a Name.
        s1 = CheckSql(xName, True)
        If s1 = "" Then
            s1 = tTyp & "." & tSNr
        End If
        s2 = CheckSql(Vorname, True)
        ' A card number that cannot be made unique comes back as "" and is passed on to
        ' EncloseOrNull like an empty input.
        If kbzr <> "" Then
            'Kartennummer?
            kbzr = CheckIfEqualCardNr(kbzr, DbError)
            If DbError Then
                Exit Function
            End If
        End If

        ' The operator defaults to "<?>". The remark is left empty when the operator equals
        ' ELS_5.bediener, and otherwise holds the LG(576) text filled with the operator.
        xBediener = CheckSql(uid, True)
        If xBediener = "" Then
            xBediener = "<?>"
        End If
        Dim vondurch As String
        If StrEqual(xBediener, ELS_5.bediener) Then
            vondurch = ""
        Else
            vondurch = CheckSql(using1S(LG(576), xBediener), True)
        End If


        ' Each branch decides tMode, which is written to ST_S1, and Feld3, which is written to
        ' ST_S2 and not to the Feld3 column. Only the two HITAG_S mode-1 branches set nStamm to 1.
        ' In every other branch both counters stay 0 and no journal entry is written.
        If (PRO_TRSMODE_INTELLIGENT AndAlso (tTyp = TTYP_HITAG_S) AndAlso (tMode = 1)) Then
            'S Intelligent------------------------------------------------------*****
            Feld3 = CStr(-1)
            iStamm = 0
            nStamm = 1
        ElseIf (PRO_TRSMODE_INDIZIERT AndAlso (tTyp = TTYP_HITAG_S) AndAlso (tMode = 1)) Then
            'S Indiziert--------------------------------------------------------*****
            StammIndexNr = Get_NextFreeStammIndexNr(True, DbError)
            If DbError Then
                Exit Function
            End If
            ' -1 means no index number was available. A message naming the limit 32000 is shown
            ' and nothing is inserted.
            If (StammIndexNr = -1) Then
                Dim rightmax As String = using1I(LG(1390), 32000)
                MsgBoxDbg(Format2(LG(1262), rightmax), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                Exit Function
            End If
            Feld3 = CStr(StammIndexNr)
            iStamm = 0
            nStamm = 1
        ElseIf tTyp = TTYP_BUTLER Then
            'BUTLER
            Dim idxTest As Integer = valHexStrI(tSNr)
            If (idxTest < 1) OrElse (idxTest > 31990) Then
                Dim msgTxt As String
                msgTxt = LG(1323) & "! - " & LG(550) & ": " & tTyp & "." & tSNr
                MsgBoxDbg(Format2(LG(1262), msgTxt), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                Exit Function
            End If
            tMode = N_TTYP_UNDEFINIERT
            Feld3 = "null"
        ElseIf (tTyp = "00") OrElse (tTyp = "01") OrElse (tTyp = TTYP_HITAG_S) Then
            'LI()   ---------------------------------------------------------------------*****
            If tMode = -1 Then
                tMode = N_TTYP_UNDEFINIERT
            End If
            Feld3 = "null"
        ElseIf (tTyp = TTYP_MIFARE_C) OrElse (tTyp = TTYP_MIFARE_D) Then
            ' Mifare modes &H80, &HA0 and &HC0 are kept, and any other value is forced to &H80.
            Select Case tMode
                Case &H80, &HA0, &HC0
                Case Else
                    tMode = &H80
            End Select
            Feld3 = "null"
        Else
            tMode = N_TTYP_UNDEFINIERT
            Feld3 = "null"
        End If

        ' The values in s4 must follow this column order exactly. Eintrittsdatum and
        ' LetzteAenderung_am are filled by the database expressions date(now(*)) and now(*), not
        ' by quoted text.
        staKy = "(StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Feld1, Feld2, Feld3, Eintrittsdatum, gesperrt, Gueltig_von, Gueltig_bis, gu_von_aktivieren, ZE_Buchung_Ok, ST_S1, ST_S2, ST_I1, Bemerkung, LetzteAenderung_am, LetzteAenderung_von, MandantNr)"

        s4 = CStr(StammNr) & ","
        s4 = s4 & AddHk(sTyp) & ","
        s4 = s4 & AddHk(tTyp) & ","
        s4 = s4 & AddHk(tSNr) & ","
        s4 = s4 & EncloseOrNull(kbzr) & ","
        s4 = s4 & AddHk(s1) & ","
        s4 = s4 & AddHk(s2) & ","
        s4 = s4 & EncloseOrNull(f1) & ","
        s4 = s4 & EncloseOrNull(f2) & ","
        s4 = s4 & EncloseOrNull(f3) & ","
        s4 = s4 & "date(now(*)),"
        ' zae already ends with a comma, so no separator is added after it.
        s4 = s4 & zae
        s4 = s4 & Convert_DateTime(GU_VON()) & ","
        s4 = s4 & Convert_DateTime(GU_BIS()) & ","
        s4 = s4 & "0,"
        s4 = s4 & "0,"
        s4 = s4 & CStr(tMode) & ","
        s4 = s4 & Feld3 & ","
        s4 = s4 & "0,"
        s4 = s4 & EncloseOrNull(vondurch) & ","
        s4 = s4 & "now(*),'" & xBediener & "',"
        s4 = s4 & CStr(DeviceMndt)
        zae = "quadalin.Stamms"
        ' Gives "insert into quadalin.Stamms (columns) values(...)". zae is reused here to hold
        ' the statement.
        zae = using2S("insert into # values(#)", zae & " " & staKy, s4)
        ' s3 is the description passed to SQL_ExecInsertStatement, for example "Name [label: 42]"
        ' when no card number is given.
        s3 = KartenName(StammNr, "", s1)

        If SQL_ExecInsertStatement(TBL_STAMMSATZ, "", s3, zae, -196, OK, xBediener, DeviceMndt, DoCommit) Then
            ' When OK is True, StammNr is read again by type and serial, so the caller receives
            ' the number stored under that pair. Otherwise history is written, but only for
            ' defined types.
            If OK Then
                StammNr = Get_TrspndrStammNr(tTyp, tSNr, DbError)
                If DbError Then
                    Exit Function
                End If
            Else
                If Not undefTypHandling Then
                    Write_StammHistory_X(StammNr, xBediener, DoCommit)
                End If
            End If
            ' A journal entry is written only for the HITAG_S mode-1 branches. With
            ' PRO_TRSMODE_INDIZIERT the text is filled with the index shown 1-based, so
            ' StammIndexNr 0 appears as 1.
            If iStamm < nStamm Then
                Dim name As String = NameVorname(s1, s2)
                s3 = KartenName50(StammNr, kbzr, name) & " : " & LG(1376)
                If (PRO_TRSMODE_INDIZIERT) Then
                    s3 = Format2(s3, using1I(LG(1374), StammIndexNr + 1))
                End If

                DATABASE.Write_Journal("U", TBL_STAMMSATZ, "", s3, xBediener, DeviceMndt, DoCommit)
            End If
            ' Both migration routines run after every successful insert, not only the first one.
            DatbaseMigartionAfterFirstMasterCardIsInsertedCorrectHrNumber()
            DatbaseMigartionAfterMasterCardIsInsertedCorrectHrNumber()
            Insert_Stamm_Dummy = True
        End If
    End Function

    ''' <summary>
    ''' Reads exactly one row from quadalin.VStamms. With no row or several, nothing is changed and
    ''' False is returned. Field indexes below are 1-based positions in ftyp.
    ''' </summary>
    Public Function Insert_Stamm_lv12(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv, ByVal StammNr As Integer) As Boolean
        Dim icon2 As Integer
        Dim lvTyp As String
        Dim lvSNr As String
        Dim key As String
        Dim trspKey As String
        Dim StammDesc As String
        Dim Gvon, Gbis As String
        Dim xbis As String
        Dim nField As Integer
        Dim anzField As Integer
        Dim TableName As String
        Dim Where As String
        Dim OrderBy As String
        Dim ftyp As String
        Dim Fields(,) As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: Satz anhand StammNr einlesen und in die ListViews hängen
        '           (ein Eintrag in beiden ListViews)
        ' Parameter: StammNr
        ' Return: True: bei Erfolg
        ' ---------------------------------------------------------------------------------------
        Dim StammeintragOK, dualselect As Boolean
        Dim lvItem As System.Windows.Forms.ListViewItem = Nothing
        Dim lvStmItem As System.Windows.Forms.ListViewItem = Nothing
        Dim xz As Double
        Dim d1 As Double
        Dim d2 As Double
        Dim cReaded As Integer
        Dim DbError As Boolean

        ' Both sort keys are set to -1 before any items are added or changed.
        lv1.SortKey = -1
        lv2.SortKey = -1

        cbVonBisInfo = ""

        TableName = "quadalin.VStamms"

        ftyp = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt,Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Gueltig_von,Gueltig_bis,ST_S2,ST_T2"
        Where = "where StammNr=" & CStr(StammNr)
        OrderBy = ""
        nField = 17
        anzField = 1
        ' Fields is used 1-based: row 1, with columns 1 to 17 in ftyp order. Column 4 is
        ' TransponderTyp, 5 TransponderSNr, 7 gesperrt, 13 MandantNr, 14/15 the validity window
        ' and 16/17 ST_S2/ST_T2.
        ReDim Fields(anzField, nField)
        If Not ReadXRowsXFields(TableName, ftyp, Where, OrderBy, nField, anzField, Fields, 100, cReaded, DbError, 0, 0) Or (cReaded <> 1) Then 'Check: nur ein Satz?
            Fields = Nothing
        Else
            ' The type is brought to 2 characters and the serial to 14 for Mifare or 8 otherwise
            ' with str0S, so keys built below have a fixed width.
            If Len(Fields(1, 4)) <> 2 Then
                lvTyp = str0S(Fields(1, 4), 2)
            Else
                lvTyp = Fields(1, 4)
            End If
            If IsMifareTransponder(lvTyp) Then
                If Len(Fields(1, 5)) <> 14 Then
                    lvSNr = str0S(Fields(1, 5), 14)
                Else
                    lvSNr = Fields(1, 5)
                End If
            Else
                If Len(Fields(1, 5)) <> 8 Then
                    lvSNr = str0S(Fields(1, 5), 8)
                Else
                    lvSNr = Fields(1, 5)
                End If
            End If
            ' key ("S-type-StammNr") identifies the lv2 item, and trspKey ("type.serial") is the
            ' text for the trsp column.
            key = using2S("S-#-#", lvTyp, Fields(1, 1))
            trspKey = using2S("#.#", lvTyp, lvSNr)
            Dim kupBemerk As Boolean = False
            Dim kupAusblenden As Boolean = True
            Dim Esperr As String = Fields(1, 7)
            ' A blocked record gets the N_TTYP_BUTLER icon and the LG(538) status. Otherwise the
            ' current date integer, followed by a four-digit time, is compared with both validity
            ' bounds, inclusive at both ends. Inside the window the record gets the normal icon
            ' and "....."; outside it gets the alternate icon and LG(677).
            If Esperr = "1" Then
                icon2 = N_TTYP_BUTLER
                kupBemerk = True
            Else
                xz = Val(CStr(DATE_CHK.DateToInteger()) & str0(DATE_CHK.TimeToInteger(), 4))
                Gvon = Fields(1, 14)
                d1 = DateTimeDbToDouble(Gvon)
                Gbis = Fields(1, 15)
                xbis = Gbis
                d2 = DateTimeDbToDouble(xbis)

                If (d1 <= xz And d2 >= xz) Then
                    icon2 = Select_Trsp_Icon(Fields(1, 4), False)
                Else
                    icon2 = Select_Trsp_Icon(Fields(1, 4), True)
                    kupAusblenden = False
                End If
            End If

            ' When tvlvStammKey reports StammeintragOK as True, nothing is shown and the function
            ' returns False.
            Dim lvKey As String = tvlvStammKey(key, StammeintragOK)
            If StammeintragOK Then
                Fields = Nothing
            Else
                StammDesc = NameVorname(Fields(1, 2), Fields(1, 3))
                Dim lvMode As String = lv1.lKey
                ' lv1 is left alone in "tvlv-trspndr" mode. An existing item is updated. A new
                ' item is added only in "tvlv-seltrspndr" mode or when the key starts with the
                ' mode text, ignoring case. Otherwise dualselect is set and lvStmItem stays
                ' Nothing.
                If lvMode <> "tvlv-trspndr" Then
                    If (lv1.ItemExists(lvKey)) Then
                        lvStmItem = lv1.ListItems(lvKey)
                        lv12_SetColumnText("desc", StammDesc, lv1, lv2, lvStmItem, lvItem)
                    ElseIf (lvMode = "tvlv-seltrspndr") Or (InStr(1, lvKey, lvMode, CompareMethod.Text) = 1) Then
                        lvStmItem = lv1.ListItems.Add(lvKey, StammDesc, icon2)
                    Else
                        dualselect = True
                    End If
                End If

                ' lv2 always ends up with an item, either updated under key or newly added.
                If (lv2.ItemExists(key)) Then
                    lvItem = lv2.ListItems(key)
                    lv12_SetColumnText("desc", StammDesc, lv1, lv2, lvStmItem, lvItem)
                Else
                    lvItem = lv2.ListItems.Add(key, StammDesc, icon2)
                End If
                ' A MandantNr of "0" colours the items with QBColor(1).
                If (Fields(1, 13) = "0") Then
                    lv12_SetItemForeColor(QBColor(1), lvStmItem, lvItem)
                End If

                lv12_SetColumnText("s_id", strSpaceS(Fields(1, 1), 6), lv1, lv2, lvStmItem, lvItem)
                If UserIsDBA Then
                    If (lvTyp = TTYP_UNDEFINIERT) Then
                        lv12_SetColumnText("trsp", "..........", lv1, lv2, lvStmItem, lvItem)
                    Else
                        lv12_SetColumnText("trsp", trspKey, lv1, lv2, lvStmItem, lvItem)
                    End If
                End If
                ' The status and gbis columns are set on els5F.lv2 only, with Nothing passed for
                ' lv1, rather than on the lv2 parameter.
                If (kupBemerk) Then
                    lv12_SetColumnText("stat", LG(538), Nothing, els5F.lv2, Nothing, lvItem)
                ElseIf (Not kupAusblenden) Then
                    lv12_SetColumnText("stat", LG(677), Nothing, els5F.lv2, Nothing, lvItem)
                Else
                    lv12_SetColumnText("stat", ".....", Nothing, els5F.lv2, Nothing, lvItem)
                End If
                lv12_SetColumnText("gbis", DateTimeDbToSort(Fields(1, 15)), Nothing, els5F.lv2, Nothing, lvItem)
                ' The stored index is shown 1-based. "5" shows as 6 and "0" as 1, while an empty
                ' or negative value shows "..........".
                If (PRO_TRSMODE_INDIZIERT) Then
                    Dim iNr As Integer
                    Dim s17 As String = Fields(1, 16)
                    If s17 = "" Then
                        iNr = 0
                    Else
                        iNr = valI(s17, False)
                        If iNr < 0 Then
                            iNr = 0
                        Else
                            iNr = iNr + 1
                        End If
                    End If
                    If iNr = 0 Then
                        lv12_SetColumnText("i_nr", "..........", els5F.lv1, els5F.lv2, lvStmItem, lvItem)
                    Else
                        lv12_SetColumnText("i_nr", CStr(iNr), els5F.lv1, els5F.lv2, lvStmItem, lvItem)
                    End If
                End If
                If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
                    If Fields(1, 17) = "" Then
                        lv12_SetColumnText("gu_b", "..........", els5F.lv1, els5F.lv2, lvStmItem, lvItem)
                    Else
                        lv12_SetColumnText("gu_b", DateTimeDbToSort(Fields(1, 17)), lv1, lv2, lvStmItem, lvItem)
                    End If
                End If
                If (ShowMandant) Then
                    lv12_SetColumnText("mndt", Fields(1, 13), lv1, lv2, lvStmItem, lvItem)
                End If
                lv12_SetColumnText("kart", strSpaceS(Fields(1, 6), KartenNrLen), lv1, lv2, lvStmItem, lvItem)
                lv12_SetColumnText("fld1", Fields(1, 8), lv1, lv2, lvStmItem, lvItem)
                lv12_SetColumnText("fld2", Fields(1, 9), lv1, lv2, lvStmItem, lvItem)
                lv12_SetColumnText("fld3", Fields(1, N_TTYP_BUTLER), lv1, lv2, lvStmItem, lvItem)
                lv12_SetColumnText("g_am", DateTimeDbToSort(Fields(1, 11)), lv1, lv2, lvStmItem, lvItem)
                lv12_SetColumnText("gvon", Fields(1, N_TTYP_HITAG_S), lv1, lv2, lvStmItem, lvItem)
                ' Selections are cleared so that only the record just shown is focused. The lv2
                ' item gets Not dualselect, which is False when lv1 received no item.
                lv1.UnSelectAll()
                If (lvStmItem IsNot Nothing) Then
                    xSetFocused(lvStmItem, True)
                End If
                lv2.UnSelectAll()
                If lvItem IsNot Nothing Then
                    xSetFocused(lvItem, Not dualselect)
                End If
                els5F.lv2_RefreshTitle()
                Fields = Nothing
                Insert_Stamm_lv12 = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds "desc [label: number]". Without a card number the label is LG(359) with the record
    ''' number, for example "[label: 42]". With one, the label is karte with the card number, and an
    ''' empty desc leaves just the bracket.
    ''' </summary>
    Public Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim klKey As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: Name des Stammsatzes
        ' Parameter: StammNr, lokale Kartennummer, Bezeichnung des Stammsatzes
        ' Return:
        ' ---------------------------------------------------------------------------------------
        If (KartenNr = "") Then
            klKey = "[" & LG(359) & ": " & CStr(StammNr) & "]"
        Else
            klKey = "[" & karte & ": " & KartenNr & "]"
        End If
        If StammDesc = "" Then
            KartenName = klKey
        Else
            KartenName = StammDesc & " " & klKey
        End If
    End Function

    Public Function KartenName50(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim descL50 As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: fmStrL(Name+Vorname, LEN50) + Rest
        '           Name des Stammsatzes
        ' Parameter:
        ' Return:
        ' ---------------------------------------------------------------------------------------
        descL50 = fmStrL(StammDesc, MinI(Len(StammDesc), 50))
        KartenName50 = KartenName(StammNr, KartenNr, descL50)
    End Function

    Public Function Get_KartenName50(ByVal StammNr As Integer) As String
        Dim StammDesc As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: Name des Stammsatzes
        ' Parameter: StammNr
        ' Return: Kartenname des Stammsatzes
        ' ---------------------------------------------------------------------------------------
        Dim retstr As String
        Dim TableName As String
        Dim OrderBy As String
        Dim Where As String
        Dim nField As Integer
        Dim xField As Integer
        Dim Fields(,) As String
        Dim cReaded As Integer
        Dim DbError As Boolean

        nField = 3
        xField = 1
        ReDim Fields(xField, nField)
        TableName = "quadalin.Stamms"
        retstr = "KartenNr,Name,Vorname"
        ' Reads KartenNr, Name and Vorname for one record. On a read failure or an empty result,
        ' the bare record number is returned, for example "42". DbError is local and is not
        ' reported.
        Where = WhereStammNr(StammNr)
        OrderBy = ""
        If Not ReadXRowsXFields(TableName, retstr, Where, OrderBy, nField, xField, Fields, 100, cReaded, DbError, 0, 0) Or (cReaded = 0) Then
            Fields = Nothing
            Get_KartenName50 = CStr(StammNr)
        Else
            StammDesc = KartenName50(StammNr, Fields(1, 1), NameVorname(Fields(1, 2), Fields(1, 3)))
            Fields = Nothing
            Get_KartenName50 = StammDesc
        End If
    End Function

    Public Function Get_KartenName(ByVal StammNr As Integer) As String
        Dim StammDesc As String
        ' ---------------------------------------------------------------------------------------
        ' Funktion: Name des Stammsatzes
        ' Parameter: StammNr
        ' Return: Kartenname des Stammsatzes
        ' ---------------------------------------------------------------------------------------
        Dim retstr As String
        Dim TableName As String
        Dim OrderBy As String
        Dim Where As String
        Dim nField As Integer
        Dim xField As Integer
        Dim Fields(,) As String
        Dim cReaded As Integer
        Dim DbError As Boolean

        nField = 3
        xField = 1
        ReDim Fields(xField, nField)
        TableName = "quadalin.Stamms"
        retstr = "KartenNr,Name,Vorname"
        ' Does the same as Get_KartenName50 but through KartenName, so the name is not cut to 50
        ' characters.
        Where = WhereStammNr(StammNr)
        OrderBy = ""
        If Not ReadXRowsXFields(TableName, retstr, Where, OrderBy, nField, xField, Fields, 100, cReaded, DbError, 0, 0) Or (cReaded = 0) Then
            Fields = Nothing
            Get_KartenName = CStr(StammNr)
        Else
            StammDesc = KartenName(StammNr, Fields(1, 1), NameVorname(Fields(1, 2), Fields(1, 3)))
            Fields = Nothing
            Get_KartenName = StammDesc
        End If
    End Function

    Public Function Load_Picture(ByVal pic1 As System.Windows.Forms.PictureBox, ByVal pic2 As System.Windows.Forms.PictureBox, ByVal filename As String, ByVal UseClipboard As Boolean) As Boolean
        Dim xp As System.Drawing.Bitmap
        Dim Err_Descr As String
        Dim xerr As Integer

        ' Without a file name, or with UseClipboard, pic1's current image is copied to pic2. Any
        ' error shows LG(500) with the error text and returns False.
        If UseClipboard Or (filename = "") Then
            On Error Resume Next
            pic2.Image = pic1.Image
            xerr = Err.Number
            Err_Descr = "<" & Err.Description & ">"
            On Error GoTo 0
            If (xerr <> 0) Then
                MsgBox1(LG(500) & vbCrLf & Err_Descr, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                Exit Function
            End If
            Load_Picture = True
        Else
            On Error Resume Next
            ' The loaded bitmap is copied into a new Bitmap and the original is disposed, which
            ' releases the file that Bitmap.FromFile keeps open. Both boxes then share that single
            ' copy.
            xp = System.Drawing.Bitmap.FromFile(filename)
            xerr = Err.Number
            Err_Descr = "<" & Err.Description & ">"
            On Error GoTo 0
            If (xerr <> 0) Then
                MsgBox1(LG(500) & vbCrLf & Err_Descr, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                Exit Function
            End If
            pic1.Image = New System.Drawing.Bitmap(xp)
            xp.Dispose()
            pic2.Image = pic1.Image
            Load_Picture = True
        End If
    End Function
End Module
