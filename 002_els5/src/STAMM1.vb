Partial Module STAMM1

#Region "global constants"

    Public Const STAMMTYP_00 As String = "00"
    Public Const STAMMTYP_01 As String = "01"
    Public Const STAMMTYP_02 As String = "02"
    Public Const STAMMTYP_03 As String = "03"
    Public Const STAMMTYP_04 As String = "04"
    Public Const TTYP_HITAG_2 As String = "00"
    Public Const TTYP_HITAG_1 As String = "01"
    Public Const TTYP_DEISTER_ALT As String = "02"
    Public Const TTYP_DEISTER_NEU As String = "03"
    Public Const TTYP_DEISTER_0X As String = "0X"
    Public Const TTYP_BUTLER As String = "0A"
    Public Const TTYP_HITAG_S As String = "0C"
    Public Const TTYP_EM_1 As String = "2A"
    Public Const TTYP_EM_2 As String = "2B"
    Public Const TTYP_UNDEFINIERT As String = "FF"
    Public Const TTYP_MASTERCARD_X As String = "F2"
    Public Const TTYP_MIFARE_C As String = "09"
    Public Const TTYP_MIFARE_D As String = "47"
    Public Const N_TTYP_HITAG_2 As Integer = 0
    Public Const N_TTYP_HITAG_1 As Integer = 1
    Public Const N_TTYP_DEISTER_ALT As Integer = 2
    Public Const N_TTYP_DEISTER_NEU As Integer = 3
    Public Const N_TTYP_BUTLER As Integer = 10
    Public Const N_TTYP_HITAG_S As Integer = 12
    Public Const N_TTYP_EM_1 As Integer = 42
    Public Const N_TTYP_EM_2 As Integer = 43
    Public Const N_TTYP_UNDEFINIERT As Integer = 255
    Public Const N_TTYP_MIFARE_C As Integer = 9
    Public Const N_TTYP_MIFARE_D As Integer = 69
    Public Const MAX_TRANSPONDERTYP_ELS1 As Short = 4
    Public Const MAX_TRANSPONDERTYP_ALL As Short = 11
    Private Const MAX_CARDREAD_ITEMS As Integer = 3000

#End Region

#Region "global declarations"

    Public xTransponderDesc(11) As String
    Public StammTypUpdOk(4) As Boolean
    Public arX() As String
    Public grX() As Integer
    Public zuX(,) As Integer
    Public StammtypenSelect As String
    Public xUsedStammTyp As String
    Public cbVonBisInfo As String
    Public KartenNrLen As Integer
    Public lstItemCount As Integer
    Public lstItemIndex As Integer
    Public StammtypenSelectX As Integer
    Public StammtypenUpdateX As Integer
    Public xUsedStammTypNr As Integer
    Public StammtypenUpdateAllOk As Boolean
    Public TrspDeviceZuoErr As Boolean
    Private lstItemStammNr() As Integer
    Private LastStammTypNr As Integer

#End Region

    Public Function WhereStammNr(ByVal StammNr As Integer) As String

        Dim retval As String
        retval = "where StammNr=" & StammNr
        Return retval

    End Function

#Region "tMode"

    ''' <summary>
    ''' Accepts only tMode 128, 160 or 192. Any other value is logged and returns True, so a caller
    ''' treats it as nothing to do rather than as an error.
    ''' </summary>
    Public Function CheckAndUpdate_MF_TrspMode(ByVal StammNr As Integer, ByVal tMode As Integer) As Boolean

        Dim RetVal As Boolean
        Dim TBL As String
        Dim Column As String
        Dim WQ As String
        Dim dbValue As String
        Dim DbError As Boolean

        Select Case tMode
            Case 128, 160, 192
            Case Else
                DebugInfo(using1I("Ungültiger tMode=# in CheckAndUpdate_MF_TrspMode()", tMode))
                RetVal = True
                GoTo CheckAndUpdateTrspMode_Ende
        End Select

        TBL = "quadalin.Stamms"
        Column = "ST_S1"
        WQ = "where StammNr=" & CStr(StammNr)

        ' ST_S1 holds the mode as text, so tMode is compared in its CStr form. A write happens
        ' only when the stored value differs. A read error leaves RetVal False.
        dbValue = Get_Field(TBL, Column, WQ, DbError)
        If Not DbError Then
            If CStr(tMode) <> dbValue Then

                Dim SqlStmt As String
                SqlStmt = using2S("update # set ST_S1=# ", TBL, CStr(tMode)) & WQ
                If Not SQL_ExecUpdateStatement("", "", "", SqlStmt, 0, DbError, "", -1, True) Then
                    GoTo CheckAndUpdateTrspMode_Ende
                End If
            End If
            RetVal = True
        End If

CheckAndUpdateTrspMode_Ende:
        Return RetVal
    End Function

    ''' <summary>
    ''' Accepts only tMode 0, 1 or N_TTYP_UNDEFINIERT (255). Like the MF variant, any other value is
    ''' logged and reported as success.
    ''' </summary>
    Public Function CheckAndUpdateTrspMode(ByVal StammNr As Integer,
                                           ByVal tTyp2 As String,
                                           ByVal tMode As Integer) As Boolean

        Dim RetVal As Boolean

        Dim TBL As String
        Dim Column As String
        Dim WQ As String
        Dim dbValue As String
        Dim DbError As Boolean

        Select Case tMode
            Case 0, 1, N_TTYP_UNDEFINIERT
            Case Else
                DebugInfo(using1I("Ungültiger tMode=# in CheckAndUpdateTrspMode()", tMode))
                RetVal = True
                GoTo CheckAndUpdateTrspMode_Ende
        End Select

        TBL = "quadalin.Stamms"
        Column = "ST_S1"
        WQ = "where StammNr=" & CStr(StammNr)

        dbValue = Get_Field(TBL, Column, WQ, DbError)
        If Not DbError Then
            If CStr(tMode) <> dbValue Then

                ' A Hitag S record switching to mode 0 under intelligent or indexed transponder
                ' mode also gets ST_S2 cleared. Every other change writes ST_S1 alone.
                If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) _
                AndAlso (tTyp2 = TTYP_HITAG_S AndAlso tMode = 0) Then
                    Dim MandantName As String = ""
                    Dim MandantNr As Integer = -1
                    ' Only a change from a stored "1" gets a named, client-bound journal text.
                    ' Otherwise MandantName stays empty and MandantNr stays -1.
                    If dbValue = "1" Then
                        MandantName = Get_KartenName50(StammNr) & " : Auth.-Mode -> Public-Mode"
                        If PRO_TRSMODE_INDIZIERT Then
                            MandantName = Format2(MandantName, using1I(LG(1374), 0))
                        End If
                        MandantNr = mandant.MandantNr
                    End If
                    Dim SqlStmt As String
                    SqlStmt = using2S("update # set ST_S1=#,ST_S2=null ", TBL, CStr(tMode)) & WQ
                    If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", MandantName, SqlStmt, 0, DbError, bediener, MandantNr, True) Then
                        GoTo CheckAndUpdateTrspMode_Ende
                    End If
                Else

                    Dim SqlStmt As String
                    SqlStmt = using2S("update # set ST_S1=# ", TBL, CStr(tMode)) & WQ
                    If Not SQL_ExecUpdateStatement("", "", "", SqlStmt, 0, DbError, "", -1, True) Then
                        GoTo CheckAndUpdateTrspMode_Ende
                    End If
                End If
            End If
            RetVal = True
        End If

CheckAndUpdateTrspMode_Ende:
        Return RetVal

    End Function

#End Region

#Region "Select_Stammtyp"

    ''' <summary>
    ''' Returns an icon index. An empty type picks a default that depends on BUT_VERSION. A type not
    ''' listed below gets 11, or 22 for the ZU0 icon.
    ''' </summary>
    Public Function Select_Trsp_Icon(Optional ByVal TrspTyp As String = "",
                                     Optional ByVal UseZE0Icon As Boolean = False) As Integer
        Dim retval As Integer
        If TrspTyp = "" Then
            If BUT_VERSION Then
                If UseZE0Icon Then
                    retval = ICON_TRSP_BUTLER_ZE0
                Else
                    retval = ICON_TRSP_BUTLER
                End If
            Else
                If UseZE0Icon Then
                    retval = ICON_TRSP_HITAG_ZE0
                Else
                    retval = ICON_TRSP_HITAG
                End If
            End If
        ElseIf TrspTyp = TTYP_HITAG_2 Then
            If UseZE0Icon Then
                retval = ICON_TRSP_HITAG_ZE0
            Else
                retval = ICON_TRSP_HITAG_2
            End If
        ElseIf TrspTyp = TTYP_HITAG_1 Then
            If UseZE0Icon Then
                retval = ICON_TRSP_HITAG_ZE0
            Else
                retval = ICON_TRSP_HITAG_1
            End If
        ElseIf TrspTyp = TTYP_DEISTER_ALT Then
            If UseZE0Icon Then
                retval = ICON_TRSP_DEISTER_ZE0 : ' Deister ZU0
            Else
                retval = ICON_TRSP_DEISTER
            End If
        ElseIf TrspTyp = TTYP_DEISTER_NEU Then
            If UseZE0Icon Then
                retval = ICON_TRSP_DEISTER2_ZE0 : ' SecuProx ZU0
            Else
                retval = ICON_TRSP_DEISTER2
            End If
        ElseIf TrspTyp = TTYP_BUTLER Then
            If UseZE0Icon Then
                retval = ICON_TRSP_BUTLER_ZE0 : ' Universal ZU0
            Else
                retval = ICON_TRSP_BUTLER
            End If
        ElseIf TrspTyp = TTYP_HITAG_S Then
            If UseZE0Icon Then
                retval = ICON_TRSP_HITAG_ZE0
            Else
                retval = ICON_TRSP_HITAG_S
            End If
        ElseIf TrspTyp = TTYP_EM_1 Then
            If UseZE0Icon Then
                retval = ICON_TRSP_EM_1_ZE0 : ' EM-Icon, ZU0
            Else
                retval = ICON_TRSP_EM_1
            End If
        ElseIf TrspTyp = TTYP_EM_2 Then
            If UseZE0Icon Then
                retval = ICON_TRSP_EM_2_ZE0 : ' EM2B-Icon, ZU0
            Else
                retval = ICON_TRSP_EM_2
            End If
        ElseIf TrspTyp = TTYP_MIFARE_C Then
            ' Mifare C reuses the Deister alt icons, and Mifare D below reuses the Deister neu
            ' icons.
            If UseZE0Icon Then
                retval = ICON_TRSP_DEISTER_ZE0 : ' Deister ZU0
            Else
                retval = ICON_TRSP_DEISTER
            End If

        ElseIf TrspTyp = TTYP_MIFARE_D Then
            If UseZE0Icon Then
                retval = ICON_TRSP_DEISTER2_ZE0 : ' SecuProx ZU0
            Else
                retval = ICON_TRSP_DEISTER2
            End If

        Else
            If UseZE0Icon Then
                retval = ICON_TRSP_HITAG_ZE0
            Else
                retval = ICON_TRSP_HITAG
            End If

        End If

        Return retval

    End Function

    ''' <summary>
    ''' Shows the dialog only when more than one record type is selectable. If the dialog is
    ''' cancelled or nothing is selected, both ByRef arguments keep the values passed in.
    ''' </summary>
    Private Sub Select_StammTyp(ByRef StammTypNrX As Integer,
                                ByRef StammTypX As String)

        Dim nStammTypCount As Short

        If StammtypenSelectX = 1 Then
            ' nur ein Stammdatentyp verfuegbar
            StammTypNrX = 0
            StammTypX = xFeld(0, 4)

            GoTo Select_Stamm_Type_End

        Else

            With selectF
                .Text = using1S(LG(554), StammTypX)

                .lblSelect.Text = LG(1005)

                .lvSelect.Clear(True)
                .lvSelect.ColumnHeaders.Add(LG(1006))
                .lvSelect.ColumnHeaders.Add(LG(1007), CPixelsX(1725))
                .lvSelect.MultiSelect = False
                .lvSelect.FitColumnWidth1(1, 1200)
                Dim key As String
                Dim Text As String
                Dim i As Integer
                Dim FmItem2 As Integer
                If BUT_VERSION Then
                    FmItem2 = 20
                Else
                    FmItem2 = 5
                End If
                ' Lists only the menu entries of els5F.mStamm_Typen that exist and are enabled.
                ' Subitem 1 carries the type number as two digits, and it is parsed back below.
                For nStammTypCount = 0 To 4
                    With els5F
                        If .mStamm_TypenX_Visible(.mStamm_Typen(nStammTypCount)) Then
                            If .mStamm_Typen(nStammTypCount).Enabled Then
                                key = using1I("styp-#", nStammTypCount)
                                Text = RemoveShortCut(My.Forms.els5F.mStamm_Typen(nStammTypCount).Text)
                                My.Forms.selectF.lvSelect.ListItems.Add(key, Text, FmItem2).SubItems.Add(str0(nStammTypCount, 2))
                            End If
                        End If
                    End With
                Next nStammTypCount
                My.Forms.selectF.HelpContextID = 5000

                Dim dlgres As DialogResult = .ShowDialog()
                DoEvents()

                If dlgres = DialogResult.OK Then

                    ' This is reset only on OK, so a cancelled dialog leaves transpondernrF.Tag as
                    ' it was.
                    My.Forms.transpondernrF.Tag = ""

                    With .lvSelect

                        For i = 0 To .ListItems.Count - 1
                            If .ListItems(i).Selected Then
                                StammTypX = .ListItems(i).Text
                                StammTypNrX = valI(.ListItems(i).SubItems(1).Text)
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End With
        End If

Select_Stamm_Type_End:

    End Sub

#End Region

#Region "für Stammsätze, die immer gültig bleiben sollen"

    ''' <summary>
    ''' These two bounds give a record a validity window that covers any realistic current date.
    ''' With them, Check_Stamm_Gueltig and the expiry check never act on the record by date.
    ''' </summary>
    Public Function GU_VON() As String
        Return "2000-01-01 00:00:00"
    End Function
    Public Function GU_BIS() As String
        Return CStr(2099) & "-12-31 23:50:59"
    End Function

#End Region

#Region "Check_Stamm_Gueltig"

    ''' <summary>
    ''' True only if the record exists, is not blocked, and now lies strictly between gueltig_von
    ''' and gueltig_bis. A record whose window starts or ends exactly now counts as invalid.
    ''' </summary>
    Public Function Check_Stamm_Gueltig(ByVal StammNr As Integer,
                                        ByRef DbError As Boolean) As Boolean

        Dim TBL As String
        Dim Col As String
        Dim WQ As String
        Dim rX As String
        Dim RetVal As Boolean

        TBL = "quadalin.Stamms"
        Col = "StammNr"
        WQ = "where StammNr=" & StammNr & " and gesperrt=0"
        WQ &= " and gueltig_von < now(*)"
        WQ &= " and gueltig_bis > now(*)"
        rX = Get_Field(TBL, Col, WQ, DbError)
        ' When the row is absent or the read fails, rX does not equal the number, so the result is
        ' False.
        RetVal = (rX = CStr(StammNr))
        Return RetVal

    End Function

#End Region

    ''' <summary>
    ''' Activates records flagged gu_von_aktivieren whose start time has passed. Only records still
    ''' inside their window get a "G+" online command. The whole run is one transaction, and any
    ''' failed update or send rolls back all earlier rows.
    ''' </summary>
    Public Sub Check_StammGueltigVon()

        Dim StammNr As Integer
        Dim MandantNr As Integer
        Dim UpdInfo As String
        Dim TBL As String
        Dim Col As String
        Dim Cnt As String
        Dim WQ As String
        Dim WQ2 As String
        Dim WQX As String
        Dim AO As String
        Dim SqlStmt As String
        Dim DbError As Boolean
        Dim DoCommit As Boolean
        Dim RowCount As Integer
        Dim ColumnCount As Integer
        Dim i As Integer
        Dim DBrowX(,) As String
        Dim RowCountRead As Integer
        Dim more_data_available As Boolean

        TBL = "quadalin.Stamms"
        Cnt = "count(*)"
        WQ = "where gesperrt=0"
        WQ &= " and gu_von_aktivieren=1"
        WQ &= " and gueltig_von < now(*)"
        WQ2 = " and gueltig_bis > now(*)"
        RowCount = Get_Result(TBL, Cnt, WQ & WQ2, DbError)
        If DbError Then
            GoTo Check_StammGueltigVon_Ende
        End If
        ' If no record is both started and unexpired, the code checks whether started records are
        ' flagged at all. If some are, it goes straight to Alle to drop the flag without notifying
        ' any reader.
        If RowCount = 0 Then
            RowCount = Get_Result(TBL, Cnt, WQ, DbError)
            If DbError Or RowCount = 0 Then
                GoTo Check_StammGueltigVon_Ende
            End If
            GoTo Alle
        End If

        ColumnCount = 2
        ' The array is sized to the count. Rows are read into indices 1..RowCountRead, so row 0
        ' stays unused.
        ReDim DBrowX(RowCount, ColumnCount)
        Col = "StammNr,MandantNr"
        AO = "order by StammNr"
        If Not ReadXRowsXFields(TBL, Col, WQ & WQ2, AO, ColumnCount, RowCount, DBrowX, 100, RowCountRead, more_data_available) Then
            Erase DBrowX
            GoTo Check_StammGueltigVon_Ende
        End If
        If RowCountRead = 0 Then
            Erase DBrowX
            GoTo Check_StammGueltigVon_Ende
        End If

        ' The audit columns are set only for the notified records. The bulk reset at Alle touches
        ' gu_von_aktivieren alone.
        Col = "gu_von_aktivieren=0, LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "
        For i = 1 To RowCountRead
            StammNr = valI(DBrowX(i, 1))
            MandantNr = valI(DBrowX(i, 2))
            WQX = "where StammNr=" & DBrowX(i, 1)
            SqlStmt = "update " & TBL & " set " & Col & WQX
            UpdInfo = Get_KartenName50(StammNr) & " :  " & LG(541)
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", UpdInfo, SqlStmt, 0, DbError, VALID_CHECK, MandantNr) Then
                If Not ONLINE.Send_OnlineCmd("GU", 0, StammNr, "G+", , 0) Then
                    Erase DBrowX
                    Rollback()
                    GoTo Check_StammGueltigVon_Ende
                End If
            Else
                Erase DBrowX
                Rollback()
                GoTo Check_StammGueltigVon_Ende
            End If
        Next i
        Erase DBrowX
        DoCommit = True
' Clears the flag on every started record, including those whose gueltig_bis has already passed.
' Those expired records never receive "G+".
Alle:
        Col = "gu_von_aktivieren=0 "
        SqlStmt = "update " & TBL & " set " & Col & WQ
        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", SqlStmt, 100100, DbError) Then
            Rollback()
            GoTo Check_StammGueltigVon_Ende
        End If
        ' After the per-record loop the commit is unconditional. On the direct jump here, it
        ' depends on the bulk update raising no DbError.
        If Not DoCommit Then
            DoCommit = Not DbError
        End If
        If DoCommit Then
            If Not Commit() Then
                Rollback()
            End If
        End If
Check_StammGueltigVon_Ende:

    End Sub

    ''' <summary>
    ''' Blocks every unblocked record whose gueltig_bis has passed and sends "G-" for each one. A
    ''' failure on any record rolls back all of them, so a later run retries the full set.
    ''' </summary>
    Public Sub Check_StammGueltigBis()

        Dim StammNr As Integer
        Dim MandantNr As Integer
        Dim UpdInfo As String
        Dim TBL As String
        Dim Col As String
        Dim Cnt As String
        Dim WQ As String
        Dim AO As String
        Dim SqlStmt As String
        Dim DbError As Boolean
        Dim RowCount As Integer
        Dim ColumnCount As Integer
        Dim i As Integer
        Dim DBrowX(,) As String
        Dim RowCountRead As Integer
        Dim more_data_available As Boolean

        TBL = "quadalin.Stamms"
        Cnt = "count(*)"
        WQ = "where gesperrt=0 and gueltig_bis < now(*)"
        RowCount = Get_Result(TBL, Cnt, WQ, DbError)
        If DbError Or RowCount = 0 Then
            GoTo Check_StammSatz_GueltigBis_Ende
        End If

        ColumnCount = 2
        ReDim DBrowX(RowCount, ColumnCount)
        Col = "StammNr,MandantNr"
        AO = "order by StammNr"
        If Not ReadXRowsXFields(TBL, Col, WQ, AO, ColumnCount, RowCount, DBrowX, 100, RowCountRead, more_data_available) Then
            Erase DBrowX
            GoTo Check_StammSatz_GueltigBis_Ende
        End If
        If RowCountRead = 0 Then
            Erase DBrowX
            GoTo Check_StammSatz_GueltigBis_Ende
        End If

        Col = "gesperrt=1, LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "
        For i = 1 To RowCountRead
            StammNr = valI(DBrowX(i, 1))
            MandantNr = valI(DBrowX(i, 2))
            WQ = "where StammNr=" & DBrowX(i, 1)
            SqlStmt = "update " & TBL & " set " & Col & WQ
            UpdInfo = Get_KartenName50(StammNr) & " :  " & LG(542)
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", UpdInfo, SqlStmt, 0, DbError, VALID_CHECK, MandantNr) Then
                If Not ONLINE.Send_OnlineCmd("GU", 0, StammNr, "G-", , 0) Then
                    Erase DBrowX
                    Rollback()
                    GoTo Check_StammSatz_GueltigBis_Ende
                End If
            Else
                Erase DBrowX
                Rollback()
                GoTo Check_StammSatz_GueltigBis_Ende
            End If
        Next i
        Erase DBrowX

Alle:
        If Not Commit() Then
            Rollback()
        End If
Check_StammSatz_GueltigBis_Ende:

    End Sub

    Public Sub Check_StammGueltigX()
    End Sub

    Public Function PictureOnClipboard() As Boolean

        ' Any exception while querying the clipboard yields False instead of propagating.
        On Error Resume Next
        PictureOnClipboard = Clipboard.ContainsImage()
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' StammNr = -1 removes every right on the device, not one record's right. Returns True only if
    ''' no step failed and, when DoCommit is set, the commit succeeded.
    ''' </summary>
    Public Function Delete_Device_Rechte(ByVal StammNr As Integer,
                                         ByVal DeviceNr As Integer,
                                         ByVal uid As String,
                                         ByVal DeviceMndt As Integer,
                                         ByVal UpdateStamm As Boolean,
                                         ByVal SendZUCmd As Boolean,
                                         ByVal CheckGruppenZuo As Boolean,
                                         ByVal DoCommit As Boolean,
                                         ByRef DeleteDone As Boolean) As Boolean

        Dim TBL As String
        Dim WQ As String
        Dim SqlStmt As String
        Dim UpdInfo As String
        Dim DbError As Boolean
        Dim DelError As Boolean
        Dim X As String
        Dim r_Col As String
        Dim r_Val As String
        Dim OffLinePrg As Boolean

        ' When the caller requests the ZU command, a programming flag is also written for offline
        ' devices. Otherwise sending follows ELSLINE_ONLINE2 and no flag is written.
        If SendZUCmd Then
            OffLinePrg = True
        Else
            OffLinePrg = False
            SendZUCmd = ELSLINE_ONLINE2
        End If

        TBL = "quadalin.Device_Rechte"
        If StammNr = -1 Then
            WQ = "where DeviceNr=" & DeviceNr
            UpdInfo = DEVICE1.Get_LeserName50(DeviceNr) & " " & LG(286)
        Else
            WQ = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
            UpdInfo = Get_KartenName50(StammNr) & " - " & DEVICE1.Get_LeserName50(DeviceNr)
        End If
        SqlStmt = using2S("DELETE FROM # #", TBL, WQ)
        If Not SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", UpdInfo, SqlStmt, 100100, DbError, uid, DeviceMndt) Then
            DelError = True
            GoTo Delete_Device_Rechte_Ende
        End If
        DeleteDone = Not DbError

        ' For the whole-device case this runs even when the delete reported a DbError. The
        ' record's change stamp is updated only for a real StammNr.
        If DeleteDone Or StammNr = -1 Then
            If StammNr > 0 Then
                If UpdateStamm Then
                    Update_StammAenderung(StammNr, uid)
                End If
            End If
            If SendZUCmd Then
                ' The result of the online command is ignored. Only a failed Write_ProgFlag
                ' aborts.
                ONLINE.Send_OnlineCmd("ZU", DeviceNr, StammNr, "0")
                If OffLinePrg Then
                    If Not DEVICE1.Write_ProgFlag(StammNr, CStr(DeviceNr)) Then
                        DelError = True
                        GoTo Delete_Device_Rechte_Ende
                    End If
                End If
            End If
        End If

        If CheckGruppenZuo Then
            If StammNr = -1 Then
                If BEREICHGRUPPEN Then
                    TBL = "quadalin.VDevice_BE_GpZuordnung"
                Else
                    TBL = "quadalin.VDevice_GpZuordnung"
                End If
            Else
                If BEREICHGRUPPEN Then
                    TBL = "quadalin.VStamms_BE_GpZuordnung"
                Else
                    TBL = "quadalin.VStamms_GpZuordnung"
                End If
            End If
            ' Reuses the filter from the rights delete as a subquery. Group assignments are
            ' therefore derived from the same record and device selection through the matching
            ' view.
            X = "select GruppenNr from " & TBL & " " & WQ
            WQ = "where GruppenNr in (" & X & ")"
            TBL = "quadalin.Gruppen_Zuordnung"

            ' MSSQL and Firebird read the distinct numbers through Get_FieldList. The other
            ' backend aggregates them with list() into one field. In both cases r_Val must be a
            ' comma-separated list usable inside "in (...)".
            If USE_MSSQL Or USE_FBSQL Then
                r_Col = "distinct GruppenNr"
                r_Val = Get_FieldList(TBL, r_Col, WQ, DelError)
            Else
                r_Col = "list(distinct GruppenNr)"
                r_Val = Get_Field(TBL, r_Col, WQ, DelError)
            End If
            If Not DelError AndAlso r_Val <> "" Then
                ' In the whole-device case this removes the assignments of those groups for all
                ' records, with no client binding. UpdInfo keeps the device text.
                If StammNr = -1 Then
                    WQ = "where GruppenNr in (" & r_Val & ")"
                    DeviceMndt = -1
                Else
                    WQ = "where StammNr=" & StammNr & " and GruppenNr in (" & r_Val & ")"
                    UpdInfo = Get_KartenName50(StammNr) & " - " & LG(904) & ": " & r_Val
                End If
                SqlStmt = using2S("DELETE FROM # #", TBL, WQ)
                If Not SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", UpdInfo, SqlStmt, 100, DbError, uid, DeviceMndt) Then
                    DelError = True
                End If
            End If
        End If

Delete_Device_Rechte_Ende:
        ' On error the transaction is rolled back only if this call owns the commit, and the
        ' result is False. A failed commit also rolls back and returns False.
        If DelError Then
            If DoCommit Then
                Rollback()
            End If
        ElseIf DoCommit AndAlso Not Commit() Then
            Rollback()
        Else
            Return True
        End If

    End Function

End Module
