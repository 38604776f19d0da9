' Applies one chosen change to every record selected in the main window's second list: lock,
' unlock, rename, edit the two type-specific fields, set validity, move to client 0 or toggle
' extension participation, or hand off to the access or group device actions. cmdOk finds the
' checked option and passes it to Option_Stamms_lv2. That method checks the inputs, asks for
' confirmation and then calls ExecuteOption once per selected item. ExecuteOption reads the item's
' current row and dispatches to one of the Set/Change functions, each of which builds an update on
' quadalin.Stamms, refreshes the list item and usually sends an online command. The item updates
' are committed together at the end, or rolled back with a full tree reload if the commit fails,
' while MousePointer doubles as a busy flag that blocks closing and re-entry.
Option Strict Off
Option Explicit On
Friend Class optionstammF
    Inherits System.Windows.Forms.Form
    '
    ' zuletzt geändert am 23.02.2009
    '
    Private Const GU_BIS_ZEIT As String = "optionstammF_guBisZeit"
    ''' <summary>
    ''' Records why the form is closing; it is set to loading, user, cancel or unload at the
    ''' matching points of the form's life.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing store of the MousePointer property; a non-zero value means an action is running, and
    ''' cmdEsc, cmdOk and FormClosing check it.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Record type taken from the form's Tag when shown; -1 is handled specially, with the two
    ''' type-specific field options blanked and disabled.
    ''' </summary>
    Private SelStammTypNr As Integer
    ''' <summary>
    ''' Guards one-time setup in Load and the work in Unload; Disposed resets it so that the next
    ''' instance initialises again.
    ''' </summary>
    Private FormLoaded As Boolean
    '
    Public Sub Unload()
        '
        If FormLoaded Then
            ' Cleared so that the client-0 state is not carried into the next opening; Load sets
            ' it again only when ShowMandant is on.
            Mandant0_AllOk = False
            ' Persists the current end time so that the next opening shows the same default
            ' instead of 23:50.
            SaveSetting(AppTitle, "Settings", GU_BIS_ZEIT, txtTimeBis.Text)
            UnloadMode = UnloadModeEnum.ulUnload
            Me.Close()
        End If
        '
    End Sub
    '
    Private Property MousePointer() As Integer
        Get
            ' Returns the stored code, not the real cursor, so callers compare it against 0 to
            ' tell whether the form is busy.
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only the three old pointer codes 0, 11 and 13 are accepted; any other value raises
            ' error 5, so callers must stick to these numbers.
            Select Case FormMousePtr
                Case 0 'vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbUpArrow
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    '
    Private Function ChangeStammData(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal Index As Integer, ByVal xxx As String, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim sRefresh As String
        Dim SqlTable As String
        Dim Settings_OK As Boolean
        '
        SqlTable = "quadalin.Stamms"
        ' The statement is built in pieces: the column chosen by Index is set first, then the
        ' change-stamp columns, then the key filter. An Index outside 4 to 7 leaves the function
        ' returning False with nothing executed.
        sSql = "update " & SqlTable & " "
        ' sRefresh is a readable change description, the card name followed by " : " and
        ' "label=value" pairs, and it is handed to the update routine with the statement.
        sRefresh = Get_KartenName50(StammNr) & " : "
        '
        Select Case Index
            Case 4
                ' Each branch ends its assignment with a comma because the change-stamp columns
                ' are appended after it.
                sSql = sSql & "set Name='" & xxx & "',"
                sRefresh = AddByComma(sRefresh, Using1S(LG(587), xxx))
            Case 5
                sSql = sSql & "set Vorname='" & xxx & "',"
                sRefresh = AddByComma(sRefresh, Using1S(LG(588), xxx))
            Case 6
                sSql = sSql & "set Feld2='" & xxx & "',"
                ' For the two type-specific fields the description uses the field caption for the
                ' selected record type, giving for example "caption=newvalue".
                sRefresh = AddByComma(sRefresh, Using2S("#=#", xFeld(SelStammTypNr, 2), xxx))
            Case 7
                sSql = sSql & "set Feld3='" & xxx & "',"
                sRefresh = AddByComma(sRefresh, Using2S("#=#", xFeld(SelStammTypNr, 3), xxx))
            Case Else
                GoTo ExitFunction
        End Select
        '
        sSql = sSql & "LetzteAenderung_am=now(*),"
        sSql = sSql & "LetzteAenderung_von=" & AddHk(bediener)
        sSql = sSql & " where StammNr=" & StammNr
        '
        If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 0, Settings_OK, bediener, MandantNr, False) Then
            If (Index = 4) Or (Index = 5) Then
                sSql = Using1S("delete from #", "quadalin.Aufenthalt")
                sSql = sSql & " where StammNr=" & CStr(StammNr)
                If Not SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", sSql, 100, Settings_OK, "", -1, False) Then GoTo ExitFunction
                If Not Write_StammHistory_X(StammNr, bediener, False) Then GoTo ExitFunction
            End If
            ' The list item is redrawn from the database so that the list shows the new value.
            Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
            Select Case Index
                Case 4, 5
                    ' Only name and first-name changes send the "SN" online command; the two free
                    ' fields are changed in the database and the list only.
                    Send_OnlineCmd("SN", 0, StammNr, "null", False, 0, False)
            End Select
            '
            ChangeStammData = True
        End If
        '
ExitFunction:
        '
    End Function
    '
    Private Function SetStammGesperrt(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal stat As Integer, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim SqlTable As String
        Dim sRefresh As String
        Dim Settings_OK As Boolean
        '
        If (stat <> 0) OrElse (Mid(ItmLv2.Name, 3, 2) <> "FF") Then
            SqlTable = "quadalin.Stamms"
            sSql = "update " & SqlTable
            sSql = sSql & " set gesperrt=" & stat
            sSql = sSql & ",LetzteAenderung_am=now(*)"
            sSql = sSql & ",LetzteAenderung_von=" & AddHk(bediener)
            sSql = sSql & " where StammNr=" & StammNr
            ' Unlocking is limited to records whose validity end still lies in the future, so an
            ' expired record is not unlocked by this option.
            If stat = 0 Then sSql = sSql & " and gueltig_bis > now(*)"
            sRefresh = Get_KartenName50(StammNr) & " : "
            sRefresh = AddByComma(sRefresh, Using1I(LG(589), stat))
            ' The code treats a True Settings_OK after the call as a failure signal, so success
            ' requires the call to return True and the flag to stay False.
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 100100, Settings_OK, bediener, MandantNr, False) Then
                If Not Settings_OK Then
                    Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
                    ' "ZU" is sent with the new lock state as its text argument, "1" for lock and
                    ' "0" for unlock.
                    Send_OnlineCmd("ZU", 0, StammNr, CStr(stat), False, 0, False)
                    SetStammGesperrt = True
                End If
            End If
        End If
        '
    End Function
    '
    Private Function SetStammGueltigBis(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal gesperrt As Boolean, ByVal guVon_aktivieren As Boolean, ByVal guBis As String, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim SqlTable As String
        Dim sRefresh As String
        Dim Settings_OK As Boolean
        Dim FldType As String
        Dim where_StammNr As String
        '
        FldType = Mid(ItmLv2.Name, 3, 2)
        If FldType <> "FF" Then
            SqlTable = "quadalin.Stamms"
            sSql = "update " & SqlTable
            ' Setting a new end date also clears the lock, so extending a locked record unlocks it
            ' in the same statement.
            sSql = sSql & " set gesperrt=0"
            sSql = sSql & ",Gueltig_bis=" & Convert_DateTime(guBis)
            sSql = sSql & ",gu_von_aktivieren=" & CBoolToAbsI(guVon_aktivieren)
            sSql = sSql & ",letzteaenderung_am=now(*)"
            sSql = sSql & ",letzteaenderung_von=" & AddHk(bediener)
            sSql = sSql & " where stammnr=" & StammNr
            ' The extra condition keeps the update from setting an end earlier than the stored
            ' start; if the new end is not after gueltig_von, no row matches.
            sSql = sSql & " and gueltig_von < " & Convert_DateTime(guBis)
            ' In the intelligent or indexed transmission mode, records of type "0C" are checked
            ' against their ST_T2 value. If ST_T2 is later than the requested end, the function
            ' gives up and returns False, and a failed read does the same.
            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                If FldType = "0C" Then
                    Dim ST_T2 As String
                    where_StammNr = WhereStammNr(StammNr)
                    ST_T2 = Get_Field(SqlTable, "ST_T2", where_StammNr, Settings_OK, False)
                    If Settings_OK Then GoTo ExitFunction
                    If ST_T2 <> "" Then
                        Dim dblST_T2 As Double
                        Dim dblguBis As Double
                        ' Both values are turned into numbers so that they can be compared with a
                        ' plain greater-than.
                        dblST_T2 = DateTimeDbToDouble(ST_T2)
                        dblguBis = DateTimeDbToDouble(guBis)
                        If dblST_T2 > dblguBis Then GoTo ExitFunction
                    End If
                End If
            End If
            sRefresh = Get_KartenName50(StammNr) & " : "
            sRefresh = AddByComma(sRefresh, Using1S(LG(512), guBis))
            ' When the record was locked, the description also notes the lock being reset to 0,
            ' matching the gesperrt=0 in the statement.
            If gesperrt Then sRefresh = AddByComma(sRefresh, Using1I(LG(589), 0))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 100100, Settings_OK, bediener, MandantNr, False) Then
                If Not Settings_OK Then
                    Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
                    ' Validity changes send "ZU" with an empty text argument, unlike the lock
                    ' change, which passes the state.
                    Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
                    SetStammGueltigBis = True
                End If
            End If
        End If
        '
ExitFunction:
        '
    End Function
    '
    Private Function SetStammGueltigVonBis(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal gesperrt As Boolean, ByVal guVon_aktivieren As Boolean, ByVal guVon As String, ByVal guBis As String, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim SqlTable As String
        Dim sRefresh As String
        Dim Settings_OK As Boolean
        Dim FldType As String
        Dim where_StammNr As String
        '
        FldType = Mid(ItmLv2.Name, 3, 2)
        ' Works like SetStammGueltigBis but writes the start as well, so there is no filter
        ' against the stored start; the caller has already checked that the end is not before the
        ' new start.
        If FldType <> "FF" Then
            SqlTable = "quadalin.Stamms"
            sSql = "update " & SqlTable
            sSql = sSql & " set gesperrt=0"
            sSql = sSql & ",Gueltig_von=" & Convert_DateTime(guVon)
            sSql = sSql & ",Gueltig_bis=" & Convert_DateTime(guBis)
            sSql = sSql & ",gu_von_aktivieren=" & CBoolToAbsI(guVon_aktivieren)
            sSql = sSql & ",letzteaenderung_am=now(*)"
            sSql = sSql & ",letzteaenderung_von=" & AddHk(bediener)
            sSql = sSql & " where stammnr=" & StammNr
            ' Same ST_T2 rule as for the end-only change: for "0C" records in these modes, an
            ' ST_T2 later than the new end aborts without an update.
            If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
                If (FldType = "0C") Then
                    Dim ST_T2 As String
                    where_StammNr = WhereStammNr(StammNr)
                    ST_T2 = Get_Field(SqlTable, "ST_T2", where_StammNr, Settings_OK, False)
                    If Settings_OK Then GoTo ExitFunction
                    If (ST_T2 <> "") Then
                        Dim dblST_T2 As Double
                        Dim dblguBis As Double
                        dblST_T2 = DateTimeDbToDouble(ST_T2)
                        dblguBis = DateTimeDbToDouble(guBis)
                        If dblST_T2 > dblguBis Then GoTo ExitFunction
                    End If
                End If
            End If
            sRefresh = Get_KartenName50(StammNr) & " : "
            ' The description lists both the new start and the new end, in that order.
            sRefresh = AddByComma(sRefresh, Using1S(LG(511), guVon))
            sRefresh = AddByComma(sRefresh, Using1S(LG(512), guBis))
            If gesperrt Then sRefresh = AddByComma(sRefresh, Using1I(LG(589), 0))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 100100, Settings_OK, bediener, MandantNr, False) Then
                If Not Settings_OK Then
                    Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
                    Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
                    SetStammGueltigVonBis = True
                End If
            End If
        End If
        '
ExitFunction:
        '
    End Function
    '
    Private Function SetStammMandant0(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim SqlTable As String
        Dim sRefresh As String
        Dim Settings_OK As Boolean
        Dim duplicate_keyVal As Boolean
        Dim FldType As String
        '
        FldType = Mid(ItmLv2.Name, 3, 2)
        ' Moves the record to client 0. MandantNr here is the record's previous client, read by
        ' ExecuteOption, and it is passed both to the update routine and to Insert_MandantenStamm.
        If FldType <> "FF" Then
            SqlTable = "quadalin.Stamms"
            sSql = "update " & SqlTable
            sSql = sSql & " set MandantNr=0"
            sSql = sSql & ",LetzteAenderung_am=now(*)"
            sSql = sSql & ",LetzteAenderung_von=" & AddHk(bediener)
            sSql = sSql & " where StammNr=" & StammNr
            sRefresh = Get_KartenName50(StammNr) & " : "
            sRefresh = AddByComma(sRefresh, Using1I(LG(191), 0))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 100100, Settings_OK, bediener, MandantNr, False) Then
                If Not Settings_OK Then
                    ' After the record itself is set to client 0, a client-record link for the old
                    ' client is inserted and a history entry is written; each step must succeed
                    ' before the list item is refreshed and True is returned.
                    If Insert_MandantenStamm(StammNr, MandantNr, False, duplicate_keyVal, False) Then
                        If Write_StammHistory_X(StammNr, bediener, False) Then
                            Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
                            SetStammMandant0 = True
                        End If
                    End If
                End If
            End If
        End If
        '
    End Function
    ''' <summary>
    ''' Writes the extension participation flag as 1 or 0 from the check box, with a matching
    ''' "label=1" or "label=0" description.
    ''' </summary>
    Private Function SetStammExtensionParticipation(ByVal lv2 As cyvilor.ctrl_lv, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal StammNr As Integer, ByVal ExtensionParticipation As Boolean, ByVal MandantNr As Integer) As Boolean
        '
        Dim sSql As String
        Dim SqlTable As String
        Dim sRefresh As String
        Dim Settings_OK As Boolean
        Dim FldType As String
        '
        FldType = Mid(ItmLv2.Name, 3, 2)
        If FldType <> "FF" Then
            SqlTable = "quadalin.Stamms"
            sSql = "update " & SqlTable
            sRefresh = Get_KartenName50(StammNr) & " : "
            If ExtensionParticipation Then
                sSql = sSql & " set ExtensionParticipation=1"
                sRefresh = AddByComma(sRefresh, $"{Translate("Extension Participation")}=1")
            Else
                sSql = sSql & " set ExtensionParticipation=0"
                sRefresh = AddByComma(sRefresh, $"{Translate("Extension Participation")}=0")
            End If
            sSql = sSql & ",LetzteAenderung_am=now(*)"
            sSql = sSql & ",LetzteAenderung_von=" & AddHk(bediener)
            sSql = sSql & " where StammNr=" & StammNr
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sRefresh, sSql, 100100, Settings_OK, bediener, MandantNr, False) Then
                If Not Settings_OK Then
                    Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)
                    ' In either flag state, "0C" records in the intelligent or indexed mode get a
                    ' "ZU" online command; other records are only updated and refreshed.
                    If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                        If FldType = "0C" Then
                            If ExtensionParticipation Then
                                Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
                            Else
                                Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
                            End If
                        End If
                    End If
                    SetStammExtensionParticipation = True
                End If
            End If
        End If
        '
    End Function
    '
    Private Function ExecuteOption(ByVal lv2 As cyvilor.ctrl_lv, ByVal xItem As System.Windows.Forms.ListViewItem, ByVal Index As Short, ByRef CancelDone As Boolean) As Boolean
        '
        Dim StammNr As Integer
        Dim SEL_SqlTable As String
        Dim SEL_Fields As String
        Dim SEL_Where As String
        Dim SEL_Order As String
        Dim Amp_xFields(,) As String
        Dim xxAm As Integer
        Dim xxAnzRec As Integer
        Dim xxLastRec As Boolean
        Dim xxx As String
        Dim MandantNr As Integer
        Dim Gesperrt As Boolean
        '
        StammNr = valI(Mid(xItem.Name, 6), False)
        '
        SEL_SqlTable = "quadalin.Stamms"
        SEL_Fields = "Name,Vorname,Feld2,Feld3,gesperrt,Gueltig_von,Gueltig_bis,MandantNr"
        SEL_Where = "where StammNr=" & CStr(StammNr)
        SEL_Order = ""
        xxAm = 1
        ' One row with columns 0 to 8 is requested; the eight selected fields land in columns 1 to
        ' 8 of row 1 in SEL_Fields order, so (1,1) is Name, (1,5) gesperrt, (1,6) and (1,7) the
        ' validity range and (1,8) MandantNr.
        ReDim Amp_xFields(0 To xxAm, 0 To 8)
        ' A read error returns False without a message and without setting CancelDone, so the
        ' caller moves on to the next item.
        If Not ReadXRowsXFields(SEL_SqlTable, SEL_Fields, SEL_Where, SEL_Order, 8, xxAm, Amp_xFields, 100, xxAnzRec, xxLastRec, 0, 0) Then
            Erase Amp_xFields
            Exit Function
        Else
            ' A missing row shows the filter in a message and sets CancelDone, which ends
            ' processing of all remaining items.
            If xxAnzRec = 0 Then
                MsgBoxDbg(Using1S(LG(136), SEL_Where), MsgBoxStyle.Exclamation, "")
                Erase Amp_xFields
                CancelDone = True
                Exit Function
            End If
        End If
        '
        SEL_Where = vbCrLf & Using2S(LG(590), CStr(StammNr), NameVorname(Amp_xFields(1, 1), Amp_xFields(1, 2)))
        MandantNr = valI(Amp_xFields(1, 8), False)
        Gesperrt = Amp_xFields(1, 5) = "1"
        ' The edited text is trimmed and passed through CheckSql once; the result is both compared
        ' with the stored value and passed on for the update.
        xxx = CheckSql(Trim(txtEdit.Text), True)
        '
        Select Case Index
            Case 2
                ' Only an unlocked record is locked, and only a locked one is unlocked; a record
                ' already in the target state returns False without a message.
                If Not Gesperrt Then
                    If SetStammGesperrt(lv2, xItem, StammNr, 1, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(591) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 3
                If Gesperrt Then
                    If SetStammGesperrt(lv2, xItem, StammNr, 0, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(592) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 4
                ' Cases 4 to 7 compare the new text with columns 1 to 4 and call ChangeStammData
                ' only on a difference, so an unchanged value is not written.
                If Amp_xFields(1, 1) <> xxx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xxx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(593) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 5
                If Amp_xFields(1, 2) <> xxx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xxx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(594) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 6
                If Amp_xFields(1, 3) <> xxx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xxx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(Using1S(LG(595), AddHdLR(xFeld(SelStammTypNr, 2))) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 7
                If Amp_xFields(1, 4) <> xxx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xxx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(Using1S(LG(595), AddHdLR(xFeld(SelStammTypNr, 3))) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 8
                Dim guVon_aktivieren As Boolean
                Dim guVon As String
                Dim guBis As String
                Dim guVon_db As String
                Dim guBis_db As String
                Dim nowG16 As Double
                '
                nowG16 = Val(DateToInteger() & str0(TimeToInteger(), 4))
                ' Empty start date and start time mean only the end is changed. The end gets
                ' seconds ":59", and the stored values are cut to their first 19 characters so
                ' that both sides have the same form for the equality test.
                If (txtDateVon.Text = "") And (txtTimeVon.Text = "") Then
                    guBis = Date10ToDb(txtDateBis.Text) & " " & txtTimeBis.Text & ":59"
                    guVon_db = Mid(Amp_xFields(1, 6), 1, 19)
                    guBis_db = Mid(Amp_xFields(1, 7), 1, 19)
                    ' An unlocked record whose end already equals the requested one is left alone;
                    ' ExecuteOption then returns False, which the caller counts as not changed.
                    If (Not Gesperrt) And (guBis = guBis_db) Then
                        'keine Aenderung
                    Else
                        ' In end-only mode the stored start decides the activation flag: it is set
                        ' when that start lies after the current moment.
                        guVon_aktivieren = DateTimeDbToDouble(guVon_db) > nowG16
                        If SetStammGueltigBis(lv2, xItem, StammNr, Gesperrt, guVon_aktivieren, guBis, MandantNr) Then
                            ExecuteOption = True
                        Else
                            CancelDone = MsgBox1(Using1S(LG(595), AddHdLR(LG(1170))) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                        End If
                    End If
                Else
                    ' The start gets ":00" and the end ":59", so the range covers the whole first
                    ' and last minute given.
                    guVon = Date10ToDb(txtDateVon.Text) & " " & txtTimeVon.Text & ":00"
                    guBis = Date10ToDb(txtDateBis.Text) & " " & txtTimeBis.Text & ":59"
                    guVon_db = Mid(Amp_xFields(1, 6), 1, 19)
                    guBis_db = Mid(Amp_xFields(1, 7), 1, 19)
                    If (Not Gesperrt) And (guVon = guVon_db) And (guBis = guBis_db) Then
                        'keine Aenderung
                    Else
                        ' Here the new start decides the activation flag, again by comparison with
                        ' the current moment.
                        guVon_aktivieren = DateTimeDbToDouble(guVon) > nowG16
                        If SetStammGueltigVonBis(lv2, xItem, StammNr, Gesperrt, guVon_aktivieren, guVon, guBis, MandantNr) Then
                            ExecuteOption = True
                        Else
                            CancelDone = MsgBox1(Using1S(LG(595), AddHdLR(LG(525) & "/" & LG(526))) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                        End If
                    End If
                End If
            Case 9
                ' A record already at client 0 counts as success without any database call.
                If MandantNr = 0 Then
                    ExecuteOption = True
                Else
                    If SetStammMandant0(lv2, xItem, StammNr, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(Using1S("Fehler bei '# ändern'.!", AddHdLR("Mandant")) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                    End If
                End If
            Case 10
                ' The check box state is written even when it matches the stored value; there is
                ' no prior comparison for this option.
                If SetStammExtensionParticipation(lv2, xItem, StammNr, chkExtensionParticipation.Checked, MandantNr) Then
                    ExecuteOption = True
                Else
                    CancelDone = MsgBox1(Using1S("Fehler bei '# ändern'.!", AddHdLR(Translate("Extension Participation"))) & SEL_Where, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel
                End If
        End Select
        '
        Erase Amp_xFields
        '
    End Function
    '
    Private Sub Option_Stamms_lv2(ByVal lv2 As cyvilor.ctrl_lv, ByVal Index As Short)
        '
        Dim sMsg As String
        Dim Tag123 As String = ""
        Dim TagTime As String = ""
        Dim ChangeOK As Boolean
        Dim CancelDone As Boolean
        Dim ErrorDone As Boolean
        '
        Dim WsuV As Double
        Dim WsuB As Double
        Dim WsuN As Double
        '
        Select Case lv2.SelectCount
            Case 0, 1
                BeepZ()
                Exit Sub
        End Select
        '
        Select Case Index
            Case 4
                ' Only the name option refuses empty text; the other text options accept an empty
                ' value.
                If Trim(txtEdit.Text) = "" Then
                    BeepZ()
                    xSetFocus(txtEdit, False)
                    Exit Sub
                End If
            Case 8
                ' The start of the validity range is optional. When either start field is filled,
                ' the date must pass DateCheck and an empty time is filled with 00:00 before
                ' TimeCheck.
                If Not ((txtDateVon.Text = "") And (txtTimeVon.Text = "")) Then
                    If Not DateCheck(txtDateVon.Text, Tag123) Then
                        BeepZ()
                        xSetFocus(txtDateVon, False)
                        Exit Sub
                    End If
                    If txtTimeVon.Text = "" Then
                        txtTimeVon.Text = "00:00"
                        txtTimeVon.ForeColor = SystemColors.WindowText
                    End If
                    If Not TimeCheck(txtTimeVon.Text, TagTime) Then
                        BeepZ()
                        xSetFocus(txtTimeVon, False)
                        Exit Sub
                    End If
                End If
                '
                If Not DateCheck(txtDateBis.Text, Tag123) Then
                    BeepZ()
                    xSetFocus(txtDateBis, False)
                    Exit Sub
                End If
                If txtTimeBis.Text = "" Then
                    ' An empty end time is filled with 23:50, the same default used when nothing
                    ' is stored in the registry.
                    txtTimeBis.Text = "23:50"
                    txtTimeBis.ForeColor = SystemColors.WindowText
                End If
                If Not TimeCheck(txtTimeBis.Text, TagTime) Then
                    BeepZ()
                    xSetFocus(txtTimeBis, False)
                    Exit Sub
                End If
                '
                WsuV = Val(DateToInteger() & str0(TimeToInteger(), 4))
                WsuB = Date16ToDouble(txtDateBis.Text & " " & txtTimeBis.Text)
                If WsuB < WsuV Then
                    xSetFocus(txtDateBis, False)
                    MsgBox1(Using1S(LG(443), txtDateBis.Text & " " & txtTimeBis.Text), MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
                '
                If (txtDateVon.Text = "") And (txtTimeVon.Text = "") Then
                    '
                Else
                    ' With a start given, an end before the start is rejected as well.
                    WsuN = Date16ToDouble(txtDateVon.Text & " " & txtTimeVon.Text)
                    If WsuB < WsuN Then
                        BeepZ()
                        xSetFocus(txtDateBis, False)
                        MsgBox1(Using2S(LG(1356), txtDateBis.Text, txtDateVon.Text), MsgBoxStyle.Exclamation, "") 'guBis kleiner als guVon
                        Exit Sub
                    End If
                End If
        End Select
        '
        Select Case Index
            Case 0
                Execute_Accessdev("")
            Case 1
                Execute_Groupdev("")
            Case Else
                '
                Select Case Index
                    Case 2 'gesperrt
                        sMsg = Using1S(LG(596), els5F.lblTitle.Text)
                    Case 3  'entsperren
                        sMsg = Using1S(LG(597), els5F.lblTitle.Text)
                    Case 4 'name ändern
                        sMsg = Using1S(LG(598), els5F.lblTitle.Text)
                    Case 5 'Vorname ändern
                        sMsg = Using1S(LG(599), els5F.lblTitle.Text)
                    Case 6 'Feld2 ändern
                        sMsg = Using2S(LG(600), AddHdLR(xFeld(SelStammTypNr, 2)), els5F.lblTitle.Text)
                    Case 7 'Feld3 ändern
                        sMsg = Using2S(LG(600), AddHdLR(xFeld(SelStammTypNr, 3)), els5F.lblTitle.Text)
                    Case 8 '      gültig
                        If (txtDateVon.Text = "") And (txtTimeVon.Text = "") Then
                            sMsg = Using2S(LG(600), AddHdLR(LG(1170)), els5F.lblTitle.Text)
                        Else
                            sMsg = Using2S(LG(600), AddHdLR(LG(525) & "/" & LG(526)), els5F.lblTitle.Text)
                        End If
                        ' The validity confirmation also mentions the unlock label, because the
                        ' validity update clears the lock.
                        sMsg = sMsg & vbCrLf & "(" & LG(604) & ")"
                    Case 9 ' Mandant 0
                        sMsg = Format2(optStamm(9).Text, els5F.lblTitle.Text)
                    Case 10
                        sMsg = Format2(optStamm(10).Text, els5F.lblTitle.Text)
                    Case Else
                        If DO_DEBUGMODE Then Err.Raise(5)
                        Exit Sub
                End Select
                '
                If MsgBox1(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Sub
                '
                Dim Selidx As Integer
                ' Every selected item is processed in list order. ChangeOK records whether any
                ' item changed and ErrorDone whether any item did not, and a Cancel in an error
                ' message stops the loop with the earlier changes kept for the commit.
                For Selidx = 0 To (lv2.SelectCount() - 1)
                    If ExecuteOption(lv2, lv2.SelectedItems(Selidx), Index, CancelDone) Then
                        ChangeOK = True
                    Else
                        ErrorDone = True
                    End If
                    If CancelDone Then Exit For
                Next Selidx
                '
                If Index > 1 Then
                    If ChangeOK Then
                        ' After a successful commit, some options refresh dependent windows: the
                        ' main list title after name changes, and any open lookup window for field
                        ' 2 or 3 is closed after a short pause.
                        If Commit() Then
                            Select Case Index
                                Case 4, 5
                                    els5F.lv2_RefreshTitle()
                                Case 6
                                    pause(100)
                                    If funktionF_loaded Then
                                        funktionF.Unload()
                                    End If
                                Case 7
                                    pause(100)
                                    If abteilungF_loaded Then
                                        abteilungF.Unload()
                                    End If
                                Case 9
                                    ' Client 0 is counted as done only when no selected item
                                    ' failed; the access and group options are then enabled at
                                    ' once.
                                    If ShowMandant AndAlso Not ErrorDone Then
                                        Mandant0_AllOk = True
                                        optStamm(0).Enabled = True
                                        optStamm(1).Enabled = XXX_GRUPPEN
                                    End If
                            End Select
                        Else
                            ' A failed commit is rolled back and the tree is fully reloaded so
                            ' that the lists no longer show changes that were never stored.
                            Rollback()
                            els5F.Refresh_tv1(False, True, False)   'FULL-reload
                        End If
                    End If
                End If
        End Select
    End Sub
    '
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' While an action is running, the Cancel button keeps the dialog open by resetting
        ' DialogResult to None.
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        '
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        '
    End Sub
    '
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        '
        Dim Index As Short
        Dim Idx As Short
        '
        If MousePointer <> 0 Then Exit Sub
        '
        MousePointer = 11
        '
        For Idx = 0 To 10
            If optStamm(Idx).Checked Then
                Index = Idx
                Exit For
            End If
        Next
        '
        Option_Stamms_lv2(els5F.lv2, Index)
        '
        MousePointer = 0
        '
    End Sub
    '
    Private Sub cmdXX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdXX.Click
        '
        MousePointer = 11
        '
        With optStamm
            ' Opens the lookup window for field 2 or field 3 of the selected record type, passing
            ' the current text via Tag; on OK the chosen list entry replaces the text.
            If .Item(6).Checked Then
                ' The shared stamm object is reset to no record with the two-digit type code
                ' before the lookup window is shown.
                stamm.StammNr = 0
                stamm.StammTyp.Value = str0(SelStammTypNr, 2)
                funktionF.Tag = txtEdit.Text
                '
                Select Case funktionF.ShowDialog()
                    Case Windows.Forms.DialogResult.OK
                        With funktionF
                            txtEdit.Text = .lstFound.List(.lstFound.ListIndex)
                        End With
                End Select
                ' Pending messages are processed before the focus returns to the text box.
                DoEvents(False)
                xSetFocus(txtEdit, False)
            ElseIf .Item(7).Checked Then
                stamm.StammNr = 0
                stamm.StammTyp.Value = str0(SelStammTypNr, 2)
                abteilungF.Tag = txtEdit.Text
                '
                Select Case abteilungF.ShowDialog()
                    Case Windows.Forms.DialogResult.OK
                        With abteilungF
                            txtEdit.Text = .lstFound.List(.lstFound.ListIndex)
                        End With
                End Select
                DoEvents(False)
                xSetFocus(txtEdit, False)
            End If
        End With
        '
        MousePointer = 0
        '
    End Sub
    '
    Private Function CheckStammMandant0() As Boolean
        '
        Dim Settings_OK As Boolean
        Dim iSel As Integer
        Dim StammNr As Integer
        Dim SqlTable As String
        Dim SqlField As String
        Dim SqlWhere As String
        Dim MandantNr As String
        '
        SqlTable = "quadalin.Stamms"
        SqlField = "MandantNr"
        '
        With els5F.lv2
            For iSel = 0 To .SelectCount - 1
                StammNr = valI(Mid(.SelectedItems(iSel).Name, 6), False)
                SqlWhere = "where StammNr=" & CStr(StammNr)
                MandantNr = Get_Field(SqlTable, SqlField, SqlWhere, Settings_OK, False)
                If Settings_OK Or MandantNr <> "0" Then GoTo ExitFunction
            Next iSel
        End With
        '
        CheckStammMandant0 = True
        '
ExitFunction:
        '
    End Function
    '
    Private Sub optionstammF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        '
        Dim KeyCode As Short = eventArgs.KeyCode
        ' The modifier bits of KeyData sit above the low 16 bits, so any held Shift, Ctrl or Alt
        ' gives a non-zero value and the key is ignored.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        '
        If Shift Then Exit Sub
        '
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(0)
        End Select
        '
    End Sub
    '
    Private Sub optionstammF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '
        SelStammTypNr = valI(Me.Tag, False)
        '
        optStamm(0).Enabled = Mandant0_AllOk Or (Not ShowMandant)
        optStamm(1).Enabled = Mandant0_AllOk Or ((Not ShowMandant) And XXX_GRUPPEN)
        ' Locking is unavailable in the intelligent transmission mode.
        optStamm(2).Enabled = Not PRO_TRSMODE_INTELLIGENT
        ' The default choice is the first enabled option among access, lock and name, which also
        ' sets up the edit fields through CheckedChanged.
        If optStamm(0).Enabled Then
            optStamm(0).Checked = True
        ElseIf optStamm(2).Enabled Then
            optStamm(2).Checked = True
        Else
            optStamm(4).Checked = True
        End If
        '
        Dim Idx As Short
        Dim DisableAll As Boolean
        ' With the type -1, updates are disabled unless the select and update type sets match and
        ' the update set is not 0; otherwise the record type's own update right decides.
        If SelStammTypNr = -1 Then
            DisableAll = StammtypenSelectX <> StammtypenUpdateX
            If Not DisableAll Then DisableAll = StammtypenUpdateX = 0
            optStamm(6).Text = ".........."
            optStamm(7).Text = ".........."
            optStamm(6).Enabled = False
            optStamm(7).Enabled = False
        Else
            DisableAll = Not StammTypUpdOk(SelStammTypNr)
            optStamm(6).Text = Using1S(LG(601), AddHdLR(xFeld(SelStammTypNr, 2)))
            optStamm(7).Text = Using1S(LG(601), AddHdLR(xFeld(SelStammTypNr, 3)))
            optStamm(6).Enabled = True
            optStamm(7).Enabled = True
        End If
        '
        If DisableAll Then
            For Idx = 0 To 9
                optStamm(Idx).Enabled = False
                optStamm(Idx).Checked = False
            Next Idx
            cmdOk.Enabled = False
        End If
        '
        UnloadMode = UnloadModeEnum.ulUser
        '
    End Sub
    '
    Private Sub optionstammF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = UnloadModeEnum.ulLoading
            Me.CenterToParent()
            Me.Text = ELS5_INFO & LG(517)  'Einstellung
            frmOption.Text = LG(602) 'Stammdaten ändern - option
            optStamm(0).Text = LG(1080) 'ohne
            optStamm(1).Text = LG(926) 'Gruppe
            optStamm(2).Text = LG(603) 'gesperrt
            optStamm(3).Text = LG(604) 'ent gesperrt
            optStamm(4).Text = LG(605) 'Name ändern
            optStamm(5).Text = LG(606) 'Vorname ändern
            optStamm(6).Text = "" 'Feld2 ändern
            optStamm(7).Text = "" 'Feld3 ändern
            optStamm(8).Text = Using1S(LG(601), AddHdLR(LG(525) & "/" & LG(526)))
            optStamm(10).Text = Translate("Change validity extension...")
            txtEdit.Text = ""
            lblEdit.Text = ""
            '
            txtDateVon.Top = txtEdit.Top
            txtDateVon.MaxLength = 10
            txtDateVon.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
            txtDateVon.Text = ""
            '
            txtTimeVon.Top = txtEdit.Top
            txtTimeVon.MaxLength = 5
            txtTimeVon.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcTime
            txtTimeVon.Text = ""
            '
            lblTR3.Top = txtEdit.Top
            txtDateBis.Top = txtEdit.Top
            txtDateBis.MaxLength = 10
            txtDateBis.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcDate
            ' The end date starts as today's date in display form, and the end time as the last
            ' stored value.
            txtDateBis.Text = DateDbToGr(DateToDB())
            txtTimeBis.Top = txtEdit.Top
            txtTimeBis.MaxLength = 5
            txtTimeBis.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcTime
            txtTimeBis.Text = GetSetting(AppTitle, "Settings", GU_BIS_ZEIT, "23:50")
            '
            llMaxGU.Text = LG(1801)
            ' The link that fills in the widest validity range is shown only when the validity
            ' option is selected.
            llMaxGU.Visible = False
            '
            optStamm(9).Visible = False
            ' The client-0 option is revealed only for a database administrator in the client
            ' edition, and only when Shift and Ctrl are held while the form loads. The form then
            ' grows by 36 and moves up by 18 so that it stays centred.
            If MANDANTEN_VERSION And (UserIsDBA) Then
                If (SpecialKeyPressed(16)) And (SpecialKeyPressed(17)) Then 'shift + control gedrückt
                    Me.Height = Me.Height + 36
                    Me.Top = Me.Top - 18
                    frmOption.Height = frmOption.Height + 36
                    cmdOk.Top = cmdOk.Top + 36
                    cmdEsc.Top = cmdEsc.Top + 36
                    optStamm(9).Top = frmOption.Height - 36
                    optStamm(9).Left = optStamm(8).Left
                    optStamm(9).Visible = True
                    optStamm(9).Text = Using2S("# --> #", RemoveShortCut(LG(870)), Using1S(LG(874), "0"))
                End If
            End If
            ' Decides from the current selection whether the access and group options may be
            ' enabled.
            If ShowMandant Then Mandant0_AllOk = CheckStammMandant0()
            '
            cmdOk.Text = LG(276)
            cmdEsc.Text = LG(277)
            ' The extension participation option exists only in the intelligent or indexed
            ' transmission mode.
            If Not (PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT) Then optStamm(10).Visible = False
        End If
    End Sub
    '
    Private Sub optionstammF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while the busy code is non-zero, so a running batch cannot be
        ' interrupted by closing the window.
        If MousePointer <> 0 Then e.Cancel = True
    End Sub
    Private Sub optionstammF_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
    Private Sub optStamm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optStamm.CheckedChanged
        Dim Index As Short = Me.optStamm.GetIndex(sender)
        ' Only the option that became checked reconfigures the inputs; the event for the option
        ' losing its check is ignored.
        If optStamm(Index).Checked Then
            chkExtensionParticipation.Visible = False
            ' The text box is editable only for options 4 to 7 and is hidden for the validity and
            ' extension options, which use their own controls.
            txtEdit.Enabled = ((Index > 3) And (Index < 8))
            txtEdit.Visible = (Index <> 8) And (Index <> 10)
            txtDateVon.Visible = (Index = 8)
            txtTimeVon.Visible = (Index = 8)
            lblTR3.Visible = (Index = 8)
            txtDateBis.Visible = (Index = 8)
            txtTimeBis.Visible = (Index = 8)
            llMaxGU.Visible = Index = 8
            '
            If txtEdit.Enabled Then
                ' The edit box gets a different background colour when editable and is left out of
                ' the tab order when not.
                txtEdit.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                txtEdit.TabStop = True
            Else
                txtEdit.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit.TabStop = False
            End If
            cmdXX.Visible = False
            lblEdit.TextAlign = ContentAlignment.TopLeft
            Select Case Index
                Case 4
                    lblEdit.Text = LG(508) & " :"
                Case 5
                    lblEdit.Text = LG(509) & " :"
                Case 6
                    lblEdit.Text = xFeld(SelStammTypNr, 2) & " :"
                    ' The lookup button caption is "&", the first character of the label and "?",
                    ' so the field's first letter becomes its access key; a label "Xyz :" gives
                    ' "&X?".
                    cmdXX.Text = "&" & Mid(lblEdit.Text, 1, 1) & "?"
                    cmdXX.Visible = True
                Case 7
                    lblEdit.Text = xFeld(SelStammTypNr, 3) & " :"
                    cmdXX.Text = "&" & Mid(lblEdit.Text, 1, 1) & "?"
                    cmdXX.Visible = True
                Case 8
                    lblEdit.Text = "(" & LG(525) & ") --- " & LG(1170) & " :"
                    lblEdit.TextAlign = ContentAlignment.TopCenter
                Case 10
                    lblEdit.Text = ""
                    chkExtensionParticipation.Visible = True
                    chkExtensionParticipation.Text = Translate("Active")
                Case Else
                    lblEdit.Text = ""
                    ' Options without text input clear the edit box, so text from an earlier
                    ' option is not kept.
                    txtEdit.Text = ""
            End Select
            '
        End If
    End Sub
    Private Sub llMaxGU_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llMaxGU.LinkClicked
        Dim sValues(7) As String
        Dim bSame(3) As Boolean
        sValues(0) = txtDateVon.Text
        sValues(1) = txtTimeVon.Text
        sValues(2) = txtDateBis.Text
        sValues(3) = txtTimeBis.Text
        sValues(4) = "01.01.2000"
        sValues(5) = "00:00"
        sValues(6) = "31.12.2099"
        sValues(7) = "23:50"
        ' If all four boxes already hold the widest range, an information message is shown instead
        ' of rewriting them; otherwise the range from the start of 2000 to the end of 2099 is
        ' filled in.
        bSame(0) = sValues(0) = sValues(4)
        bSame(1) = sValues(1) = sValues(5)
        bSame(2) = sValues(2) = sValues(6)
        bSame(3) = sValues(3) = sValues(7)
        If bSame(0) AndAlso bSame(1) AndAlso bSame(2) AndAlso bSame(3) Then
            MsgBox1(LG(1802), MsgBoxStyle.Information, "")
            Exit Sub
        End If
        txtDateVon.Text = sValues(4)
        txtTimeVon.Text = sValues(5)
        txtDateBis.Text = sValues(6)
        txtTimeBis.Text = sValues(7)
    End Sub
End Class
