' Shows the validity periods stored in quadalin.Stamm_GueltigX for the current stamm record and
' lets the user add and delete them. Load builds the six list columns and reads the update right;
' Shown then fills the list through Get_GueltigX. cmdNew proposes a start time, collects a range
' from the gueltigx2F dialog, inserts it through Insert_GueltigX and reloads the list. cmdDel
' deletes the selected rows one at a time, keyed on the raw start timestamp kept in each item's
' Tag. MousePointer value 11 doubles as a busy flag that blocks a second click and blocks closing
' the form.
Imports cyvilor
Friend Class gueltigxF

    ''' <summary>
    ''' Holds the last cursor code set through MousePointer; the click handlers and FormClosing read
    ''' it as a busy flag.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set once in Load from the access rights; it gates both cmdNew and cmdDel.
    ''' </summary>
    Private UpdateOk As Boolean

    Public Sub Unload()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only codes 0, 11 and 13 map to cursors; any other value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal vNewValue As Integer)
            FormMousePtr = vNewValue
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the insert statement succeeds. The end time gets seconds :59 so its
    ''' whole final minute is covered, e.g. 14:30 to 15:10 becomes 14:30:00 to 15:10:59.
    ''' </summary>
    Private Function Insert_GueltigX(ByVal dtVon As Date, ByVal dtBis As Date) As Boolean
        Insert_GueltigX = False
        Dim InsIdent As String
        Dim strCmdI As String, tblInsIdent As String
        Dim IdentString As String
        Dim dVon As String, dBis As String
        Dim Klammer1 As String, Klammer2 As String
        Dim jahr As Integer, monat As Integer, tag As Integer
        Dim stunde As Integer, minute As Integer
        jahr = dtVon.Year : monat = dtVon.Month : tag = dtVon.Day
        stunde = dtVon.Hour : minute = dtVon.Minute
        ' Klammer1 is reused: first for the two database timestamp strings, then for the readable
        ' range text.
        Klammer1 = CStr(jahr) & "-" & _
                    str0(monat, 2) & "-" & str0(tag, 2) & " " & _
                    str0(stunde, 2) & ":" & str0(minute, 2) & ":00"
        dVon = DATABASE.Convert_DateTime(Klammer1)
        jahr = dtBis.Year : monat = dtBis.Month : tag = dtBis.Day
        stunde = dtBis.Hour : minute = dtBis.Minute
        Klammer1 = CStr(jahr) & "-" & _
                    str0(monat, 2) & "-" & str0(tag, 2) & " " & _
                    str0(stunde, 2) & ":" & str0(minute, 2) & ":59"
        dBis = Convert_DateTime(Klammer1)

        ' This readable "dd.MM.yyyy HH:mm - dd.MM.yyyy HH:mm" text only goes into InsIdent, the
        ' description passed with the insert.
        Klammer1 = Format$(dtVon, "dd.MM.yyyy HH:mm") & _
                    " - " & Format$(dtBis, "dd.MM.yyyy HH:mm")
        InsIdent = Get_KartenName50(stamm.StammNr) & " : "
        InsIdent = AddByComma(InsIdent, Klammer1)
        Dim diBediener As Integer
        diBediener = valI(CStr(Me.Tag), False)
        tblInsIdent = "quadalin.Stamm_GueltigX"
        ' The values are positional: StammNr, start, end, so they must match the table's column
        ' order.
        IdentString = CStr(stamm.StammNr) & "," & dVon & "," & dBis
        strCmdI = using2S("insert into # values (#)", tblInsIdent, IdentString)
        ' Leaving here keeps the result False.
        If Not SQL_ExecInsertStatement(LG(1354), "", InsIdent, strCmdI, 100100, False, bediener, diBediener, True) Then Exit Function
        Insert_GueltigX = True
    End Function

    ''' <summary>
    ''' Rebuilds the list from the table, ordered by start time. Row 0 of resGX is unused, so result
    ''' row i becomes list item i-1.
    ''' </summary>
    Private Sub Get_GueltigX()
        If lvGUX.Count > 0 Then
            lvGUX.Clear(False)
        End If
        Dim Err1 As Boolean
        Dim tableGX As String, fieldsGX As String
        Dim whereGX As String, orderGX As String
        Dim anzGX As Integer, resGX(,) As String, anzFelderGX As Integer
        Dim i As Integer, uboundGX As Integer
        Dim GX_Bis As Date, GX_Von As Date
        Dim ddate As String, d2date As String, dtime As String
        Dim ltext As String, wtag As Integer
        Dim WtagStr As String
        tableGX = "quadalin.Stamm_GueltigX" : orderGX = "order by StammNr,Gueltig_von"
        fieldsGX = "Gueltig_von,Gueltig_bis" : whereGX = WhereStammNr(stamm.StammNr)
        ' This first ReDim leaves resGX valid even when the code jumps straight to Exit1.
        anzFelderGX = 2 : ReDim resGX(0, anzFelderGX)
        anzGX = Get_Count(tableGX, whereGX, 0, Err1)
        ' On a read error or no rows the list stays empty, but Exit1 still refreshes the delete
        ' button.
        If Err1 Or anzGX = 0 Then GoTo Exit1
        ReDim resGX(anzGX, anzFelderGX)
        If ReadXRowsXFields(tableGX, fieldsGX, whereGX, orderGX, anzFelderGX, _
                            anzGX, resGX, 0, uboundGX, False, 0, 0) Then
            For i = 1 To uboundGX
                ltext = DateTimeDbToGr(resGX(i, 1))
                ' The first 10 characters of the database value give the date used for the
                ' weekday.
                GX_Von = Mid$(resGX(i, 1), 1, 10)
                ddate = Mid$(ltext, 1, 10)
                ' Characters 1-10 of the converted text are the date and 12-16 are the time.
                dtime = Mid$(ltext, 12, 5)
                ' Weekday with Monday first yields 1 to 7; subtracting 1 indexes wtagFull from 0,
                ' so Monday uses wtagFull(0).
                wtag = Weekday(GX_Von, FirstDayOfWeek.Monday)
                WtagStr = wtagFull(wtag - 1)
                lvGUX.ListItems.Add(ddate, 2)
                ' The first 19 characters of the raw start timestamp are kept so cmdDel can
                ' rebuild the exact key for the delete.
                lvGUX.ListItems(i - 1).Tag = Mid$(resGX(i, 1), 1, 19)
                lvGUX.xSubItems(i - 1, 1) = dtime
                lvGUX.xSubItems(i - 1, 2) = WtagStr

                ltext = DateTimeDbToGr(resGX(i, 2))
                GX_Bis = Mid$(resGX(i, 2), 1, 10)
                d2date = Mid$(ltext, 1, 10)
                dtime = Mid$(ltext, 12, 5)
                wtag = Weekday(GX_Bis, FirstDayOfWeek.Monday)
                WtagStr = wtagFull(wtag - 1)
                lvGUX.xSubItems(i - 1, 3) = d2date
                lvGUX.xSubItems(i - 1, 4) = dtime
                lvGUX.xSubItems(i - 1, 5) = WtagStr
            Next i
        End If
Exit1:
        resGX = Nothing
        lvGUX_ClickX()
    End Sub

    ''' <summary>
    ''' Deletes every selected period after one confirmation. Nothing happens without a selection or
    ''' while the form is busy.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Dim newLi As ListViewItem
        If MousePointer = 11 Then
            Exit Sub
        End If
        MousePointer = 11
        If lvGUX.SelectCount = 0 Then
            BeepZ()
            lvGUX_ClickX()
            MousePointer = 0
            Exit Sub
        End If
        Dim dtStr As String
        dtStr = lvGUX.SelectedItemsString(3, ",")
        If MsgBox1(using2S(LG(999), LG(1354), dtStr), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
            lvGUX_ClickX()
            MousePointer = 0
            Exit Sub
        End If
        Dim Err1 As Boolean, SaveOk As Boolean
        Dim ix As Integer, sicherung As String
        Dim GueltigVon As String
        Dim iDbPos As Integer, itemkey As String
        Dim strIdent As String, tblInsIdent As String
        Dim Identstring As String
        Dim diBediener As Integer, strCmdI As String

        ' Each pass looks for the next selected item from position 0. Because each deleted row is
        ' removed from the list, the search moves on. The loop ends when no selection is left or a
        ' delete statement fails.
        Do
            iDbPos = 0
            newLi = lvGUX.Get_NextSelected(iDbPos)
            If Not newLi Is Nothing Then
                strIdent = newLi.SubItems(0).Text & " " & _
                           newLi.SubItems(1).Text & " - " & _
                           newLi.SubItems(3).Text & " " & _
                           newLi.SubItems(4).Text
                sicherung = Get_KartenName50(stamm.StammNr) & " : "
                sicherung = AddByComma(sicherung, strIdent)
                diBediener = valI(CStr(Me.Tag), False)
                tblInsIdent = "quadalin.Stamm_GueltigX"
                GueltigVon = Convert_DateTime(CStr(newLi.Tag))
                Identstring = using2S("where StammNr=# and Gueltig_von=#", CStr(stamm.StammNr), GueltigVon)
                strCmdI = using2S("delete from # #", tblInsIdent, Identstring)
                If Not SQL_ExecDeleteStatement(LG(1354), "", sicherung, strCmdI, 100100, Err1, bediener, diBediener, False) Then Exit Do
                ' SaveOk becomes True after the first delete without Err1 and then stays True.
                If Not SaveOk Then SaveOk = Not Err1
                ix = newLi.Index
                newLi = Nothing
                ' The index is read before the reference is dropped, then the row is removed by
                ' that index.
                lvGUX.ListItems.RemoveAt(ix)
            Else
                Exit Do
            End If
        Loop
        ' Commits when at least one delete succeeded, even if the loop stopped later on a failure.
        If SaveOk Then
            Commit()
        End If
        lvGUX_ClickX()
        MousePointer = 0
        Exit Sub
    End Sub

    ''' <summary>
    ''' Proposes a start time after the record's Gueltig_bis, or after now if that is missing or
    ''' already past.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        If MousePointer = 11 Then Exit Sub
        MousePointer = 11
        Dim Err1 As Boolean
        Dim tbl1 As String, fields1 As String, where1 As String, order1 As String
        Dim res1 As Date
        Dim minuten As Date, insDate As Date
        tbl1 = "Gueltig_bis" : where1 = WhereStammNr(stamm.StammNr)
        order1 = ""
        Dim res1Str As String = Mid$(Get_FieldWithOrder("quadalin.Stamms", tbl1, where1, order1, False, Err1), 1, 19)
        ' If the lookup fails or returns nothing, the proposal is based on the current time.
        If Err1 Or res1Str = "" Then res1 = Now Else res1 = res1Str
        If res1 < Now Then
            res1 = Now
        End If
        ' Seconds are dropped first. Then the time moves at least one minute forward to the next
        ' multiple of ten. For example, 14:37:25 becomes 14:37, then 14:38, then 14:40, and
        ' 14:40:00 becomes 14:50.
        If res1.Second > 0 Then res1 = DateAdd(DateInterval.Second, -res1.Second, res1)
        minuten = DateAdd(DateInterval.Minute, +1, res1)
        Do Until (minuten.Minute Mod 10 = 0)
            minuten = DateAdd(DateInterval.Minute, +1, minuten)
        Loop
        Dim xxF As New gueltigx2F
        xxF.dtVon.Value = minuten
        ' The start may not be earlier than the base time, and the end must be at least one minute
        ' after it.
        xxF.dtVon.MinDate = res1
        xxF.dtBis.MinDate = DateAdd(DateInterval.Minute, +1, res1)
        Dim ret1 As System.Windows.Forms.DialogResult = xxF.ShowDialog
        DoEvents(False)
        If ret1 = Windows.Forms.DialogResult.OK Then
            ' The list is reloaded only after a successful insert.
            If Insert_GueltigX(xxF.dtVon.Value, xxF.dtBis.Value) Then
                Get_GueltigX()
            End If
        End If
        ' The dialog is closed here whichever button ended it.
        xxF.Unload()
        xxF = Nothing
        MousePointer = 0
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Refresh paints the form before the database read fills the list.
    ''' </summary>
    Private Sub gueltigxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Refresh()
        Get_GueltigX()
    End Sub

    Private Sub gueltigxF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToParent()
        frm1.Text = ""
        Me.Text = ELS5_INFO & LG(1355)
        lblInfo.Text = stammF.lblAction.Text
        lvGUX.SmallIcons = imgSmall
        lvGUX.Columns.Add(LG(452) & RTrim(" -> "), 90)
        lvGUX.Columns.Add(LG(1271), 45)
        lvGUX.Columns.Add(LG(1204), 80)
        lvGUX.Columns.Add(LTrim(" -> ") & LG(452), 80)
        lvGUX.Columns.Add(LG(1271), 45)
        lvGUX.Columns.Add(LG(1204), 80)
        cmdDel.Text = LG(27)
        cmdNew.Text = LG(22)
        cmdEsc.Text = LG(6)
        Dim stammtyp As Integer, indx As Integer
        stammtyp = valI(stamm.StammTyp.Value, False)
        indx = ZGR_STAMMTYP_0 + stammtyp
        ' The rights entry is chosen by offsetting ZGR_STAMMTYP_0 by the record's type, and its
        ' ACCESS_UPDATE bit decides UpdateOk.
        UpdateOk = (ZUGRIFFSRECHT(indx) And ACCESS_UPDATE) > 0
        cmdNew.Enabled = UpdateOk
        ' Without update rights the list gets a different background colour, used for both display
        ' and editing.
        If Not UpdateOk Then
            lvGUX.BackColor = System.Drawing.ColorTranslator.FromOle(12648447)
            lvGUX.EditBackColor = lvGUX.BackColor
        End If
    End Sub

    Private Sub gueltigxF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' While the busy code is set, closing is cancelled and the dialog result is reset.
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            e.Cancel = True
        End If
    End Sub

    Private Sub lvGUX_ClickX() Handles lvGUX.ClickX
        Dim selItems As Integer
        selItems = lvGUX.SelectCount
        ' Delete is enabled only with update rights and at least one selected row.
        cmdDel.Enabled = UpdateOk And selItems > 0
    End Sub

    ''' <summary>
    ''' Column sorting is refused with a beep, so rows keep their load order.
    ''' </summary>
    Private Sub lvGUX_ColumnClickX(ByRef SortOk As Boolean) Handles lvGUX.ColumnClickX
        BeepZ()
        SortOk = False
    End Sub
End Class
