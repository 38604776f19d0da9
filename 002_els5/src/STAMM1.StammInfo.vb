' Reads and updates master ("Stamm") records and their type definitions in the quadalin schema.
' Single values come from Get_Field or Get_Result, and row sets come from ReadXRowsXFields, which
' fills a 1-based string array indexed (row, column). Get_Stamm_Typen loads the module-level
' arrays xFeld, StammTypMandant and StammTypUpdOk and sets menu and toolbar state on els5F.
' Change_StammTyp and Get_StammTypen_lv2 read xFeld afterwards, so Get_Stamm_Typen has to run
' first. Transponder lookups can fall back to Stamm_History as of a timestamp. The "next free"
' functions take the maximum of the live table and a counter table, add one and write the counter
' back.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports Microsoft.VisualBasic.Compatibility
Partial Module STAMM1

    ''' <summary>
    ''' Returns True only when a Device_Rechte row exists for the StammNr/DeviceNr pair. Its
    ''' ZeitzonenNr is returned through the ByRef parameter.
    ''' </summary>
    Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef ZeitzonenNr As Integer) As Boolean
        Dim xFld(,) As String
        Dim tName, tFields, tWhere, tOrder As String
        Dim xFldCount, RecCount As Integer
        Dim maxCount As Integer
        Dim DbError, MorePrevious As Boolean

        ' The preset -1 is what the caller keeps when the read fails or no row matches, because
        ' both early exits leave the function result False.
        ZeitzonenNr = -1

        xFldCount = 1 'only one value
        RecCount = 1 'only one Record 
        ' The array holds one row and one field, addressed as xFld(1, 1) because the reader fills
        ' it 1-based.
        ReDim xFld(RecCount, xFldCount)

        tName = "quadalin.Device_Rechte"
        tFields = "ZeitzonenNr"
        tWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
        tOrder = ""
        If Not ReadXRowsXFields(tName, tFields, tWhere, tOrder, xFldCount, RecCount, xFld, 100, maxCount, MorePrevious, 0, 0) Then
            Erase xFld
            Exit Function
        End If
        ' A successful read with no matching row is treated like a failure: the outputs keep their
        ' defaults and the result stays False.
        If maxCount = 0 Then
            Erase xFld
            Exit Function
        End If

        ZeitzonenNr = valI(xFld(1, 1), False)
        Erase xFld
        Get_Device_Rechte = True
    End Function

    ''' <summary>
    ''' Reads five columns of the VDevice_Rechte view for one StammNr/DeviceNr pair and spreads them
    ''' over the ByRef outputs. Returns True only when a row was found.
    ''' </summary>
    Function Get_Device_Rechte_OEM(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                              ByRef tMode As Integer, ByRef guVon As Double, ByRef guBis As Double, _
                              ByRef sBytesDevice As Integer, ByRef sBytesStamm As Integer) As Boolean
        Dim xFld(,) As String
        Dim tName, tFields, tWhere, tOrder As String
        Dim xFldCount, RecCount As Integer
        Dim maxCount As Integer
        Dim DbError, MorePrevious As Boolean

        'INPUT:
        'StammNr / DeviceNr 

        tMode = -1
        ' All outputs are reset before the query, so on a failed read or a missing row the caller
        ' gets -1, 0.0 and 0 and the result False.
        guVon = 0.0#
        guBis = 0.0#
        sBytesDevice = 0
        sBytesStamm = 0

        xFldCount = 5 'five values
        RecCount = 1 'only one Record 
        ReDim xFld(RecCount, xFldCount)

        tName = "quadalin.VDevice_Rechte"
        ' The column order here fixes the array positions read below: 1 mode, 2 and 3 validity
        ' bounds, 4 sBytes, 5 ST_I1.
        tFields = "ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
        tWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
        tOrder = ""
        If Not ReadXRowsXFields(tName, tFields, tWhere, tOrder, xFldCount, RecCount, xFld, 100, maxCount, MorePrevious, 0, 0) Then
            Erase xFld
            Exit Function
        End If
        If maxCount = 0 Then
            Erase xFld
            Exit Function
        End If

        tMode = valI(xFld(1, 1), False)
        ' The validity bounds are converted from the database date-time text into Doubles, so
        ' callers can compare them as numbers.
        guVon = ShortDateTimeDbToDouble(xFld(1, 2))
        guBis = ShortDateTimeDbToDouble(xFld(1, 3))
        ' sBytes is parsed as a hexadecimal string, while ST_I1 in the next line is parsed as a
        ' decimal integer.
        sBytesDevice = valHexStrI(xFld(1, 4))
        sBytesStamm = valI(xFld(1, 5), False)

        Erase xFld

        Get_Device_Rechte_OEM = True
    End Function

    ''' <summary>
    ''' Sets the StammTyp column of every listed record to the two-digit code of StammTypNrX. No
    ''' Commit runs inside the loop. The batch is committed once after the loop, or Rollback is
    ''' called on the first error.
    ''' </summary>
    Private Function Change_StammTyp(ByVal lv1 As cyvilor.ctrl_lv, ByVal lv2 As cyvilor.ctrl_lv, ByVal StammTypNrX As Integer, ByVal IsDropAction As Boolean) As Boolean
        'UdtStammTyp +++++++++++++++++++++++++++++++++++
        Dim ChgS As String
        Dim tName, tFields, tAktion As String
        Dim xMDT As String
        Dim i, StammNr As Integer
        Dim DbError, RecordsAffected As Boolean
        Dim MandantNr As Integer
        Dim MandantNr_I As Integer

        tName = "quadalin.Stamms"
        ' str0 pads to two digits, so type 3 is written as "03", matching the quoted codes
        ' '00'..'04' read in Get_Stamm_Typen.
        ChgS = str0(StammTypNrX, 2)
        ' The action text ends with the type's display name from xFeld column 4, so xFeld must
        ' already be loaded by Get_Stamm_Typen.
        xMDT = LG(1006) & "=" & xFeld(StammTypNrX, 4)

        For i = 1 To lstItemCount

            StammNr = lstItemStammNr(i)
            ' Each record's own MandantNr is looked up and passed to the update call. A failed
            ' lookup stops the loop and leads to the rollback below.
            MandantNr_I = Get_Stamm_Mandant(StammNr, DbError)
            If DbError Then Exit For

            ' Builds the per-record text passed to SQL_ExecUpdateStatement: a label with the
            ' StammNr, then the new type description.
            tAktion = "[" & LG(359) & ": " & StammNr & "] : " & xMDT

            ' Along with the type, the update stamps the change time and the current operator
            ' (bediener) on the row.
            tFields = "update " & tName & " set StammTyp=" & AddHk(ChgS) & ","
            tFields = tFields & "LetzteAenderung_am=now(*),"
            tFields = tFields & "LetzteAenderung_von=" & AddHk(bediener) & " "
            tFields = tFields & "where StammNr=" & StammNr

            If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", tAktion, tFields, 0, RecordsAffected, bediener, MandantNr_I, False) Then 'with Trans
                DbError = True
                Exit For
            End If

            ' A drop action skips Insert_Stamm_lv12, but the type update and the history entry
            ' still run.
            If Not IsDropAction Then
                If Not Insert_Stamm_lv12(lv1, lv2, StammNr) Then DbError = True : Exit For
            End If

            ' A history entry is written for each changed record, and a failure there also aborts
            ' the whole batch.
            If Not Write_StammHistory_X(StammNr, bediener, False) Then DbError = True : Exit For
        Next i

        If DbError Then
            Rollback()
        Else
            ' A failed Commit is followed by a Rollback, and the function returns False in that
            ' case as well.
            If Not Commit() Then
                Rollback()
            Else
                Change_StammTyp = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the ST_S2 index of a record as an integer, or -2 when the read failed or the field
    ''' was empty. Callers can therefore tell "no value" apart from a real index.
    ''' </summary>
    Public Function Get_StammIndexNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
        Dim tName, tFields, tWhere As String
        Dim tStr As String

        tFields = "ST_S2"
        tWhere = WhereStammNr(StammNr)
        tStr = Get_Field("quadalin.Stamms", tFields, tWhere, DbError, False)
        If DbError Or tStr = "" Then
            Get_StammIndexNr = -2
        Else
            Get_StammIndexNr = valI(tStr, False)
        End If

    End Function

    ''' <summary>
    ''' Returns the raw StammTyp column of one Stamms row, with DbError passed straight through from
    ''' Get_Field. The two getters below follow the same pattern for the transponder type and
    ''' serial.
    ''' </summary>
    Public Function Get_StammTyp(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim tName, tFields, tWhere As String

        tFields = "StammTyp"
        tWhere = WhereStammNr(StammNr)
        Get_StammTyp = Get_Field("quadalin.Stamms", tFields, tWhere, DbError, False)

    End Function
    Public Function Get_TransponderTyp(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim tName, tFields, tWhere As String

        tFields = "TransponderTyp"
        tWhere = WhereStammNr(StammNr)
        Get_TransponderTyp = Get_Field("quadalin.Stamms", tFields, tWhere, DbError, False)

    End Function

    Public Function Get_TransponderSNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim tName, tFields, tWhere As String

        tFields = "TransponderSNr"
        tWhere = WhereStammNr(StammNr)
        Get_TransponderSNr = Get_Field("quadalin.Stamms", tFields, tWhere, DbError, False)

    End Function

    ''' <summary>
    ''' Reloads the type table for codes 00 to 04 into module state and sets the type menu items and
    ''' the search controls. It returns True after the table has been processed, and returns False
    ''' when the read fails or finds no rows.
    ''' </summary>
    Public Function Get_Stamm_Typen(ByRef SearchIsVisible As Boolean) As Boolean
        Dim xFld(,) As String
        Dim tName, tFields, tWhere, tOrder, tStr As String
        Dim xFldCount, RecCount As Integer
        Dim maxCount As Integer
        Dim i, StammTyp, StammTyp_Man As Integer
        Dim DbError As Boolean
        Dim MorePrevious As Boolean
        Dim j As Short

        ' All derived state is cleared first, so a type that no longer has a row keeps no stale
        ' description, client or update right.
        Call Array.Clear(xFeld, 0, xFeld.Length)
        Call Array.Clear(StammTypMandant, 0, StammTypMandant.Length)
        Call Array.Clear(StammTypUpdOk, 0, StammTypUpdOk.Length)
        StammtypenSelect = ""
        StammtypenSelectX = 0
        StammtypenUpdateX = 0

        'clear
        With els5F
            ' The five type menu items start unchecked, and search starts disabled. Only types
            ' actually loaded below are checked again.
            For j = 0 To 4
                .mStamm_Typen(j).Checked = False
            Next j
            .mStamm_Search.Enabled = False
            .tbToolBar.Items(25).Visible = False
        End With

        'Stamm:
        tName = "quadalin.Stamm_Typen"
        tFields = "StammTyp,Beschreibung,Feld1,Feld2,Feld3,MandantNr"
        tWhere = "where Stammtyp in ('00','01','02','03','04')"
        tOrder = "order by StammTyp"

        xFldCount = 5
        RecCount = 6
        ReDim xFld(xFldCount, RecCount)

        If Not ReadXRowsXFields(tName, tFields, tWhere, tOrder, RecCount, xFldCount, xFld, 100, maxCount, MorePrevious, 0, 0) Then
            Erase xFld
            Exit Function
        End If
        If maxCount = 0 Then
            ' An empty type table is reported through MsgBoxDbg, and the function returns False.
            tName = "Stamm_Typen" : MsgBoxDbg(using1S(LG(547), tName), MsgBoxStyle.Critical, "") : Erase xFld
            Exit Function
        End If


        For i = 1 To maxCount
            ' Rows with an empty description are skipped entirely. They are not counted in
            ' StammTyp_Man and get no menu entry.
            If xFld(i, 2) <> "" Then
                StammTyp = valI(xFld(i, 1), False)
                ' xFeld columns per type: 0 description, 1 to 3 Feld1 to Feld3, 4 the description
                ' passed through RemoveShortCut for display.
                xFeld(StammTyp, 0) = xFld(i, 2)
                xFeld(StammTyp, 1) = xFld(i, 3)
                xFeld(StammTyp, 2) = xFld(i, 4)
                xFeld(StammTyp, 3) = xFld(i, 5)
                xFeld(StammTyp, 4) = RemoveShortCut(xFld(i, 2))

                StammTypMandant(StammTyp) = valI(xFld(i, 6), False)

                Dim frm As els5F = els5F

                frm.mStamm_Typen(StammTyp).Text = xFeld(StammTyp, 0)
                frm.mStamm_Typen(StammTyp).Checked = True
                ' The rights for a type are found at offset N_TTYP_BUTLER + type code and tested
                ' bitwise against ACCESS_SELECT and, below, ACCESS_UPDATE.
                If (ZUGRIFFSRECHT(N_TTYP_BUTLER + StammTyp) And ACCESS_SELECT) > 0 Then
                    ' Builds a quoted, comma-separated list for use in SQL. For example, select
                    ' rights on types 0 and 2 give "'00','02'" and StammtypenSelectX = 2.
                    If StammtypenSelect = "" Then
                        StammtypenSelect = "'" & str0(StammTyp, 2) & "'"
                    Else
                        StammtypenSelect = StammtypenSelect & ",'" & str0(StammTyp, 2) & "'"
                    End If
                    StammtypenSelectX = StammtypenSelectX + 1
                End If
                If (ZUGRIFFSRECHT(N_TTYP_BUTLER + StammTyp) And ACCESS_UPDATE) > 0 Then
                    StammTypUpdOk(StammTyp) = True
                    StammtypenUpdateX = StammtypenUpdateX + 1
                End If
                StammTyp_Man = StammTyp_Man + 1
            End If
        Next i

        ' Any nonzero count enables search. SearchIsVisible is only ever set to True here, never
        ' reset, so the caller's initial value stays when no type is selectable.
        If StammtypenSelectX Then
            With els5F
                .mStamm_Search.Enabled = True
                .tbToolBar.Items(25).Visible = True
                SearchIsVisible = True
            End With
        End If
        ' Update rights count as complete only when every loaded type has them. For example, 3
        ' loaded types with update rights on 2 give False.
        StammtypenUpdateAllOk = (StammtypenUpdateX = StammTyp_Man)

        Erase xFld

        Get_Stamm_Typen = True

    End Function
    ''' <summary>
    ''' Returns "Name, Vorname" for one record. The field list joins Name, a quoted ", " literal and
    ''' Vorname with tabs for Get_Field.
    ''' </summary>
    Public Function Get_StammDesc(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim xFStr, xFName, xFields, whrStr As String

        xFields = "Name" & vbTab & AddHk(", ") & vbTab & "Vorname"
        whrStr = "where StammNr=" & StammNr
        xFName = Get_Field("quadalin.Stamms", xFields, whrStr, DbError, False)
        ' With an empty first name the text ends in ", ", so the first ", " is removed. For
        ' example, "X, " becomes "X".
        If Right(xFName, 2) = ", " Then
            Get_StammDesc = Replace(xFName, ", ", "", 1, 1, vbTextCompare)
        Else
            Get_StammDesc = xFName
        End If

    End Function

    ''' <summary>
    ''' Returns the type's description with RemoveShortCut applied, the same form stored in xFeld
    ''' column 4.
    ''' </summary>
    Public Function Get_StammTypDesc(ByVal StammTyp As String, ByRef DbError As Boolean) As String
        Dim tName, tFields, tWhere As String

        tFields = "Beschreibung"
        tWhere = "where StammTyp=" & AddHk(StammTyp)
        Get_StammTypDesc = RemoveShortCut(Get_Field("quadalin.Stamm_Typen", tFields, tWhere, DbError, False))

    End Function

    ''' <summary>
    ''' Finds the type of a transponder with serial tSNr_8 among types 02 and 03. It checks the live
    ''' table first, then the history as of erDatum, and falls back to TTYP_DEISTER_0X.
    ''' </summary>
    Public Function Get_PtgTrspndrTyp(ByVal erDatum As String, _
                                        ByVal tSNr_8 As String, ByRef DbError As Boolean) As String
        Dim x(,) As String
        Dim f, w, ts, tName, tFields, tWhere, tOrder As String
        Dim nFields, nRecs, maxCount As Integer
        Dim MorePrevious As Boolean

        nFields = 1
        nRecs = 1
        ReDim x(nRecs, nFields)

        tName = "quadalin.Stamms"
        tFields = "TransponderTyp"
        ' Single quotes in the serial are doubled so that it stays a single SQL string literal.
        tWhere = "where TransponderSNr='" & Replace(tSNr_8, "'", "''") & "' and " & _
                "TransponderTyp like '0[2,3]'"
        tOrder = ""
        If Not ReadXRowsXFields(tName, tFields, tWhere, tOrder, _
                                nFields, nRecs, x, 100, maxCount, MorePrevious, 0, 0) Then
            Erase x
            DbError = True
            Get_PtgTrspndrTyp = ""
            Exit Function
        End If
        If maxCount > 0 Then
            ' A live record wins over history, and its TransponderTyp column is returned
            ' unchanged.
            Get_PtgTrspndrTyp = x(1, 1)
            Erase x
            Exit Function
        End If

        nFields = 1
        nRecs = 1
        ReDim x(nRecs, nFields)

        tName = "quadalin.Stamm_History"
        tFields = "TransponderTypSNr"
        ' History stores type and serial as one string, so the pattern puts the type character
        ' class in front of the serial itself.
        tWhere = "where TransponderTypSNr like '0[2,3]" & Replace(tSNr_8, "'", "''") & "'"
        ' Keeps the first 16 characters of erDatum and appends ":59". When those characters end at
        ' the minute, changes made later in that same minute still qualify.
        ts = Convert_DateTime(VB.Mid(erDatum, 1, 16) & ":59")
        tWhere = tWhere & " and LetzteAenderung_am <= " & ts
        tOrder = "order by LetzteAenderung_am desc"
        If Not ReadXRowsXFields(tName, tFields, tWhere, tOrder, _
                                nFields, nRecs, x, 100, maxCount, MorePrevious, 0, 0) Then
            Erase x
            DbError = True
            Get_PtgTrspndrTyp = ""
            Exit Function
        End If
        If maxCount > 0 Then
            ' The newest qualifying history row supplies its first two characters, which are the
            ' type part of TransponderTypSNr.
            Get_PtgTrspndrTyp = VB.Mid(x(1, 1), 1, 2)
        Else
            Get_PtgTrspndrTyp = TTYP_DEISTER_0X
        End If
        Erase x
    End Function


    ''' <summary>
    ''' Resolves a quoted transponder type and serial to a record and returns its number, type, card
    ''' number, name, booking flag and client. It returns True only when the record was resolved
    ''' from a row whose StammNr still exists.
    ''' </summary>
    Public Function Get_StammInfo( _
                                    ByVal erDatum As String, _
                                    ByVal tTyp2Hk As String, ByVal tSNrXHk As String, _
                                    ByRef StammNr As Integer, _
                                    ByRef StammTyp As String, _
                                    ByRef KartenNr As String, _
                                    ByRef xName As String, _
                                    ByRef ZEBuc_Ok As Boolean, _
                                    ByRef StammMndt As Integer) As Boolean
        Dim x(,) As String
        Dim trspndrSNumber As String
        Dim ts As String
        Dim i, RecsLoaded, leerX As Integer
        Dim DbError As Boolean
        Dim MoreRecs As Boolean
        Dim strXesO As Double
        Dim useStammHistory As Boolean
        Dim xFName, xFields, whrStr, tabName, odrStr As String
        Dim tStr As String
        Dim FoundXesO, TrspndrInGU, DbError_Y, DbError_N As Boolean

        Const maxCount = 7

        ' The outputs are reset first, so every early exit returns StammNr 0, type "00" and an
        ' empty card number.
        StammNr = 0
        StammTyp = "00"
        KartenNr = ""
        ZEBuc_Ok = False
        StammMndt = 0

        ' The literal text "null" in either key means there is no transponder to look up, so only
        ' the unknown-owner name is returned.
        If tTyp2Hk = "null" Or tSNrXHk = "null" Then
            xName = LG(719) 'LG(719): Kartenbesitzer, unbekannt
            Exit Function
        End If
        ' Mid(…, 2, 2) strips the surrounding quotes. For example, "'02'" and "'0000ABCD'" give
        ' "02.0000ABCD " followed by the not-found text, which stays the name if nothing is found.
        xName = Mid(tTyp2Hk, 2, 2) & "." & Replace(tSNrXHk, "'", "") & " "
        xName = xName & LG(296)

        ' A timestamp makes the first pass search history as of that time. Without one, only the
        ' live table is searched, in a single pass.
        If erDatum <> "" Then useStammHistory = True

        ReDim x(1, maxCount)

        xFields = "StammNr,StammTyp,Name,Vorname,KartenNr,ZE_Buchung_Ok,MandantNr"

        Do While (True) '1 time or 2 times (with StammHistory, if no record in Stamms)

            If useStammHistory Then

                tabName = "quadalin.Stamm_History"
                ' History keys are type and serial concatenated without quotes, for example
                ' "020000ABCD" from the values above.
                trspndrSNumber = Mid(tTyp2Hk, 2, 2) & Replace(tSNrXHk, "'", "")
                ts = Convert_DateTime(VB.Mid(erDatum, 1, 16) & ":59")
                whrStr = using2S("where TransponderTypSNr='#' and LetzteAenderung_am <= #", trspndrSNumber, ts)
                odrStr = "order by LetzteAenderung_am desc"
            Else

                tabName = "quadalin.Stamms"
                whrStr = using2S("where TransponderTyp=# and TransponderSNr=#", tTyp2Hk, tSNrXHk)
                odrStr = ""

            End If 'else
            If Not ReadXRowsXFields(tabName, xFields, whrStr, odrStr, maxCount, 1, x, 100, RecsLoaded, MoreRecs, 0, 1) Then Erase x : Exit Function
            If RecsLoaded > 0 Then

                StammNr = valI(x(1, 1), False)
                If useStammHistory Then
                    ' A history hit is checked against the live table. If the record has since
                    ' been deleted, its historical name and card number are returned with StammNr
                    ' 0 and the result False.
                    tStr = Get_Field("quadalin.Stamms", "StammNr", WhereStammNr(StammNr), DbError, False)
                    If DbError Then
                        StammNr = 0 : Erase x : Exit Function
                    Else
                        If tStr = "" Then
                            StammNr = 0 : xName = NameVorname(x(1, 3), x(1, 4))
                            KartenNr = x(1, 5)
                            Erase x : Exit Function
                        End If
                    End If
                End If

                StammTyp = x(1, 2)

                ' TrspndrInGU is True only on the second pass, after history found nothing. There
                ' the card number and booking flag are blanked and the not-found name is kept.
                If TrspndrInGU Then
                    KartenNr = ""
                    ZEBuc_Ok = False
                Else
                    xName = NameVorname(x(1, 3), x(1, 4))
                    KartenNr = x(1, 5)
                    ' Booking is allowed only when the column holds exactly "1".
                    ZEBuc_Ok = (x(1, 6) = "1")
                End If
                StammMndt = StringToInt(x(1, 7), 0, 0, 0)


                Get_StammInfo = True : Exit Do 'is ok

            End If

            ' After an empty history pass, the loop runs once more against the live table. An
            ' empty live-table pass ends the loop with the result False.
            If useStammHistory Then
                TrspndrInGU = True
                useStammHistory = False
            Else
                Exit Do
            End If
        Loop
        Erase x

    End Function


    ''' <summary>
    ''' Rebuilds list view lv2 with one row per existing type 00 to 04 that has any access right.
    ''' Each row shows the record count, the three extra fields and the last change. It returns
    ''' False on the first database error and leaves the rows added so far in place.
    ''' </summary>
    Public Function Get_StammTypen_lv2(ByVal lv2 As cyvilor.ctrl_lv) As Boolean
        Dim tName, tKey, tText, tSNr, tFields, tWhere, tOrder, tStr As String
        Dim xFld As String
        Dim StammTyp As String
        Dim DbError_N As Boolean, DbError_Y As Boolean
        Dim lvXi As ListViewItem
        Dim nEntries As Integer
        Dim Img As Integer
        Dim i As Integer

        tName = "quadalin.Stamm_Typen"


        els5F.lv2_ClearTitle(True)

        ' The tag and the status texts mark which content lv2 currently shows.
        lv2.Tag = "Key_StammTypen"
        els5F.lblTitle.Text = using1S(LG(545), LG(1008))
        Last_Edit = UCase(LG(1008))
        Last_EditTitle = els5F.lblTitle.Text
        els5F.sb2.Items(0).Text = Last_Edit

        els5F.HelpContextID = 5000

        ' Columns are defined on the shared lvCol control and then copied to lv2, so their order
        ' must match the SubItems added below.
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add( _
             LG(1008), CPixelsX(2100))
            .ColumnHeaders.Add( _
             LG(1108), CPixelsX(1000), _
             HorizontalAlignment.Right)
            .ColumnHeaders.Add( _
             LG(87), CPixelsX(1500))
            .ColumnHeaders.Add( _
             LG(88), CPixelsX(1500))
            .ColumnHeaders.Add( _
             LG(89), CPixelsX(1500))
            .ColumnHeaders.Add( _
             LG(150), CPixelsX(1545))
            .ColumnHeaders.Add( _
             LG(151), CPixelsX(1695))


            .FitColumnWidth1(1, 2100)

        End With

        CopyColumnHeaders(els5F.lvCol, lv2)

        With lv2

            For i = 0 To 4 'less items => better by no scrolling
                ' Any nonzero rights value admits the type here, unlike the bit tests in
                ' Get_Stamm_Typen.
                If ZUGRIFFSRECHT(N_TTYP_BUTLER + i) Then
                    StammTyp = str0(i, 2)
                    ' DbError_Y receives whether the type exists, and DbError_N receives the
                    ' database error flag.
                    DbError_Y = clsTrspndr.StammTyp_Exists(StammTyp, DbError_N)
                    If DbError_N Then Exit Function
                    If DbError_Y Then
                        ' Item keys take the form "STYP-" plus the two-digit code, for example
                        ' "STYP-03".
                        tKey = "STYP-" & StammTyp
                        tText = xFeld(i, 4)
                        Img = Select_Trsp_Icon("", False)
                        lvXi = .ListItems.Add(tKey, tText, Img)
                        If i = 0 Then
                            lvXi.Selected = False
                        End If

                        nEntries = clsTrspndr.Get_StammTypCount(StammTyp, DbError_N)
                        If DbError_N Then Exit Function

                        ' The count is padded to at least five characters so that the
                        ' right-aligned column sorts and displays evenly.
                        lvXi.SubItems.Add(strSpace(nEntries, 5)) 'Mindest. 5 Anzeigen
                        lvXi.SubItems.Add(xFeld(i, 1))
                        lvXi.SubItems.Add(xFeld(i, 2))
                        lvXi.SubItems.Add(xFeld(i, 3))

                        tWhere = "where StammTyp=" & AddHk(StammTyp)

                        tFields = "LetzteAenderung_am"
                        ' The change date and the operator come from the Stamm_Typen row of this
                        ' type, not from the records of that type.
                        lvXi.SubItems.Add(DateTimeDbToSort(Get_Field(tName, tFields, tWhere, DbError_N, False)))
                        If DbError_N Then Exit Function
                        tFields = "LetzteAenderung_von"
                        lvXi.SubItems.Add(Get_Field(tName, tFields, tWhere, DbError_N, False))
                        If DbError_N Then Exit Function
                    End If
                End If
            Next i

        End With

        Get_StammTypen_lv2 = True

    End Function


    ''' <summary>
    ''' Returns the next free index number, one above the larger of max(ST_S2) in Stamms and
    ''' max(IndexNr) in the counter table. For example, 15 and 20 give 21. It returns 0 with DbError
    ''' set on failure, and -1 at 32000 or above.
    ''' </summary>
    Public Function Get_NextFreeStammIndexNr(ByVal DoCommit As Boolean, _
                                             ByRef DbError As Boolean) As Integer
        Dim tStr As String
        Dim tName As String
        Dim StammIndex, StammIndex1, StammIndex2 As Integer
        Dim IndexNotOk As Boolean

        tStr = Get_Field("quadalin.Stamms", "max(ST_S2)", "", DbError, False)
        If DbError Then Exit Function

        ' An empty maximum, meaning no values in ST_S2, counts as -1, so the counter table alone
        ' decides.
        If tStr = "" Then
            StammIndex1 = -1
        Else
            StammIndex1 = valI(tStr, False)
        End If

        StammIndex2 = Get_Result("quadalin.StammIndexNrX", "max(IndexNr)", "", DbError)
        If DbError Then Exit Function

        StammIndex = MaxI(StammIndex1, StammIndex2) + 1

        If StammIndex >= 32000 Then
            Get_NextFreeStammIndexNr = -1
        Else
            ' Writing the new value into the counter table makes the next call start above it,
            ' even before a record using it is saved. DoCommit is passed on to decide whether this
            ' is committed immediately.
            tStr = "update quadalin.StammIndexNrX set IndexNr=" & StammIndex
            If Not SQL_ExecUpdateStatement("StammIndexNrX", "", "", tStr, 0, IndexNotOk, "", -1, DoCommit) Then
                DbError = True
            Else
                Get_NextFreeStammIndexNr = StammIndex
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the next free StammNr by the same max-plus-one rule over Stamms and the StammNrX
    ''' counter, and writes the result back into StammNrX. There is no upper limit, and the result
    ''' is 0 on a database error.
    ''' </summary>
    Public Function Get_NextFreeStammNr(ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Integer
        Dim tStr As String
        Dim tName As String
        Dim StammNr, StammNr1, StammNr2 As Integer
        Dim StammNrNotOk As Boolean

        StammNr1 = Get_Result("quadalin.Stamms", "max(StammNr)", "", DbError)
        If DbError Then Exit Function

        StammNr2 = Get_Result("quadalin.StammNrX", "max(StammNr)", "", DbError)
        If DbError Then Exit Function

        StammNr = MaxI(StammNr1, StammNr2) + 1
        tStr = "update quadalin.StammNrX set StammNr=" & StammNr
        If Not SQL_ExecUpdateStatement("StammNrX", "", "", tStr, 0, StammNrNotOk, "", -1, DoCommit) Then
            DbError = True
        Else
            Get_NextFreeStammNr = StammNr
        End If


    End Function

    ''' <summary>
    ''' Returns the next free Butler serial as eight hex digits, or an empty string on a database
    ''' error or when the fallback search below finds nothing.
    ''' </summary>
    Public Function Get_NextFreeButlerTSNr(ByRef DbError As Boolean) As String
        Dim tStr, tKey, tNumber As String
        Dim NextNumber, tNumber1, tNumber2, tStammNr As Integer

        tKey = using1S("where TransponderTyp='#'", TTYP_BUTLER)

        tStr = Get_Field("quadalin.Stamms", "max(TransponderSNr)", tKey, DbError, False)
        If DbError Then Get_NextFreeButlerTSNr = "" : Exit Function

        ' History stores type and serial together, so rows are matched on their first two
        ' characters and the serial is read from character 3 onward.
        tKey = using1S("where LEFT(TransponderTypSNr,2) ='#'", TTYP_BUTLER)

        tNumber = Get_Field("quadalin.Stamm_History", "max(TransponderTypSNr)", tKey, DbError, False)
        If DbError Then Get_NextFreeButlerTSNr = "" : Exit Function


        ' Serials from the live table are raised to at least 4096 (hex 1000). For example, a
        ' maximum of "00001005" (4101) gives 4102, which is returned as "00001006".
        tNumber1 = MaxI(4096, valHexStrI(tStr))
        tNumber2 = valHexStrI(Mid(tNumber, 3))
        NextNumber = MaxI(tNumber1, tNumber2) + 1
        ' Once the next number would reach 31991, a downward search from 31990 returns the first
        ' number that no record uses.
        If NextNumber >= 31991 Then
            NextNumber = 31991
            Do While (True)
                decrI(NextNumber, 1)
                tNumber = hex0(NextNumber, 8)

                tStammNr = Get_TrspndrStammNr(TTYP_BUTLER, tNumber, DbError)

                If DbError Then Get_NextFreeButlerTSNr = "" : Exit Function

                If tStammNr = 0 Then
                    Exit Do
                End If

                ' The search stops after checking 1. A message is then shown and an empty string
                ' returned.
                If NextNumber < 1 Then
                    MsgBoxDbg("No free transponder serial number found.!", MsgBoxStyle.Exclamation, "")
                    Get_NextFreeButlerTSNr = ""
                    Exit Function
                End If
            Loop
        Else
            tNumber = hex0(NextNumber, 8)
        End If

        Get_NextFreeButlerTSNr = tNumber
    End Function

End Module
