''' <summary>
''' Dialog that either adds a dated, described entry to a calendar in the quadalin.Feiertage table
''' or shows an existing one, chosen by whether Tag is "update" when the form is shown. Load sets
''' captions once, guarded by feiertagF_loaded. Shown fills the shared array ar from the database
''' row, or with defaults for a new entry, and copies it into the edit boxes. The OK button runs
''' UpdInsFeiertag, which checks the input, compares it with ar, writes the SQL and refreshes the
''' lists on els5F. FormClosing moves the entered values into the controls' Tag properties, clears
''' the controls and may schedule a delayed Unload through UnloadTimer.
''' </summary>
Friend Class feiertagF
    Inherits System.Windows.Forms.Form
    '----------------------------------------------------
    '------------------ GENERAL (Common) ----------------
    '----------------------------------------------------


    '------------------------------------------------------------
    Const MAX_TABLE_FIELDS As Integer = 8
    ''' <summary>
    ''' txtEdit indices 1 to MAX_EDIT are the fields the user can edit; index 0 holds the row
    ''' number.
    ''' </summary>
    Const MAX_EDIT As Short = 2
    ''' <summary>
    ''' One table row indexed 1 to 8 in column order: number, description, date in database form,
    ''' calendar number, next-year flag "0" or "1", last-change time, last-change user and an eighth
    ''' column. Shown fills it, UpdInsFeiertag reads it to detect changes, and FormClosing clears
    ''' it.
    ''' </summary>
    Dim ar() As String
    Dim xtable As String
    '------------------------------------------------------------


    '------------------------------------------------------------
    ' local timer to avoid Unload Statement
    Private WithEvents UnloadTimer As Timer = New Timer
    ''' <summary>
    ''' Closes the form 40 ms later from the Tick handler instead of inside FormClosing. UnloadMode
    ''' is marked as an unload so the later close is treated that way.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Marks the close as an unload before closing, so FormClosing can tell it apart from a user
    ''' close.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    Private FormHelpContextID As Integer
    Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal value As Integer)
            FormHelpContextID = value
        End Set
    End Property

    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps a numeric cursor code to a WinForms cursor. cmdOk_Click also uses 0 as its idle flag.
    ''' Any code other than 0, 11 or 13 raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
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
    '------------------------------------------------------------


    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' Setting DialogResult closes the form when it is shown modally; Tag gives the caller a
        ' second way to read the outcome.
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim ok As Boolean

        ' Blocks a second click while a save is running, because the cursor is only non-zero
        ' during UpdInsFeiertag.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11

        ok = UpdInsFeiertag()

        MousePointer = 0

        ' On failure the dialog stays open; UpdInsFeiertag has already beeped, shown a message or
        ' moved focus.
        If Not ok Then Exit Sub

        Me.Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns True only when the data is saved or nothing needs saving. In update mode it builds
    ''' an UPDATE from changed fields only. In insert mode it rejects a date that already exists for
    ''' the same calendar, inserts the row, reads back the new number and rebuilds both list views
    ''' on els5F.
    ''' </summary>
    Private Function UpdInsFeiertag() As Boolean
        Dim l_txt As String = ""
        Dim i As Short
        Dim ix As Integer
        Dim id As Integer
        Dim c_set As String
        Dim c_where As String
        Dim c_sql As String
        Dim envCmt As String
        Dim datum As String
        Dim found As Boolean
        Dim noerror As Boolean
        Dim timechg As Boolean
        Dim z_dupl As Boolean
        Dim l_err As Boolean
        Dim piList As System.Windows.Forms.ListViewItem
        Dim z_mode As Integer
        Dim z_val As Integer
        Dim qname As String
        Dim ktype As String
        Dim key As String


        '---> check input data
        For i = 1 To MAX_EDIT
            l_txt = Trim(txtEdit(i).Text)
            txtEdit(i).Text = l_txt
        Next i

        ' An empty field beeps, focuses that box and returns False without a message.
        For i = 1 To MAX_EDIT
            l_txt = txtEdit(i).Text
            If l_txt = "" Then
                '--- message later
                Call BeepZ()
                Call xSetFocus(txtEdit(i), False)
                Exit Function
            End If
        Next i


        ' DateCheck returns the normalized date in l_txt, which is written back into the box
        ' further down.
        noerror = DATE_CHK.DateCheck(txtEdit(1).Text, l_txt)
        If Not noerror Then
            '--- message later
            Call BeepZ()
            Call xSetFocus(txtEdit(1), False)
            Exit Function
        End If


        '---> check date > today
        ix = Date10ToInteger(l_txt)
        ' Only dates earlier than today are rejected; an entry dated today passes, because ix
        ' equals id.
        id = DateToInteger()
        If ix < id Then
            Call MsgBox1(using1S(LG(443), l_txt), MsgBoxStyle.Exclamation, "")

            Call xSetFocus(txtEdit(1), False)
            Exit Function
        End If


        txtEdit(1).Text = l_txt
        z_val = 0


        If CStr(Me.Tag) = "update" Then

            ' Three change flags: date, description (found) and the next-year check box (noerror
            ' reused). If all are False, the function returns True with no SQL, so OK simply
            ' closes.
            timechg = (txtEdit(1).Text <> DateDbToGr(ar(3)))
            found = (txtEdit(2).Text <> ar(2))
            noerror = (CStr(chkNextYear.CheckState) <> ar(5))

            If Not (timechg Or found Or noerror) Then
                UpdInsFeiertag = True
                Exit Function
            End If

            '---> update statement
            l_txt = using1S("update # ", xtable)
            ' Each changed column adds "col=value," and the last-change pair closes the list
            ' without a trailing comma. Example: only the description changes to X for row 5,
            ' giving "update quadalin.Feiertage set Beschreibung='X',letzteaenderung_am=now(*),
            ' letzteaenderung_von='user' where FeiertagsNr=5".
            c_set = ""
            ' The log text starts with the old date, followed by one note per changed field.
            envCmt = DateDbToGr(ar(3)) & " : "

            If found Then
                c_set = c_set & "Beschreibung='" & CheckSql(txtEdit(2).Text, True) & "',"
                envCmt = AddByComma(envCmt, using2S("# -> #", ar(2), txtEdit(2).Text))
            End If

            If timechg Then
                c_set = c_set & "Datum='" & Date10ToDb(txtEdit(1).Text) & "',"
                envCmt = AddByComma(envCmt, using1S(LG(444), txtEdit(1).Text)) '  'Datum := #'
            End If

            If noerror Then
                c_set = c_set & "FTagNextYearOk=" & CStr(chkNextYear.CheckState) & ","
                envCmt = AddByComma(envCmt, using2S("#=#", chkNextYear.Text, CStr(chkNextYear.CheckState)))
            End If

            c_set = c_set & "letzteaenderung_am=now(*), "
            c_set = c_set & using1S("letzteaenderung_von='#'", CheckSql(bediener, True))
            c_where = using2S("set # where FeiertagsNr=#", c_set, txtEdit(0).Text)

            c_sql = l_txt & c_where

            ' A non-zero mode is passed only when the date changed, and z_dupl is examined only in
            ' that case.
            If timechg Then
                z_mode = -196
            Else
                z_mode = 0
            End If
            noerror = SQL_ExecUpdateStatement(TBL_FEIERTAG, "", envCmt, c_sql, z_mode, z_dupl, bediener, z_val, True)
            If Not noerror Then Exit Function

            If timechg Then
                If z_dupl Then
                    Call MsgBox1(using1S(LG(445), txtEdit(1).Text), MsgBoxStyle.Information, "")
                    Call xSetFocus(txtEdit(1), False)
                    Exit Function
                End If
            End If


            '--- update list
            piList = els5F.lv1.SelectedItem
            ktype = els5F.tv1.SelectedNode.Name
            key = ktype & "_" & txtEdit(0).Text

            If piList.Name = key Then
                piList.Text = txtEdit(1).Text
                piList.SubItems(1).Text = txtEdit(2).Text
            End If

            piList = Nothing

            '--- update page2
            id = valI(tvlv_SplitX(ktype, 1), False)

            Get_Ftage_lv2(id, els5F.lv2, feiertag.FeiertagNr, False)
            els5F.lv2.DoClick(True)


        Else
            ' Duplicate check: any existing row with this calendar number and date stops the
            ' insert with a message.
            datum = Date10ToDb(txtEdit(1).Text)
            l_txt = "FeiertagsNr"
            qname = l_txt
            c_where = "where FTagKalenderNr=" & CStr(feiertag.FTagKalenderNr) & " and Datum='" & datum & "'"
            l_txt = Get_Field(xtable, qname, c_where, l_err, False)
            If l_err Then Exit Function

            If l_txt <> "" Then
                Call MsgBox1(using1S(LG(445), txtEdit(1).Text), MsgBoxStyle.Information, "")
                txtEdit(1).Focus()
                Exit Function
            End If

            ' A FeiertagNr of -2 ends successfully after the duplicate check, without inserting
            ' anything.
            If feiertag.FeiertagNr = -2 Then
                UpdInsFeiertag = True
                Exit Function
            End If


            ' Values follow the column order of ar. A null first column lets the database assign
            ' the number, and the last value is z_val, which is 0 here.
            l_txt = "null, '"
            l_txt = l_txt & CheckSql(txtEdit(2).Text, True) & "','"
            l_txt = l_txt & datum & "',"
            l_txt = l_txt & CStr(feiertag.FTagKalenderNr) & ","
            l_txt = l_txt & CStr(chkNextYear.CheckState) & ","
            l_txt = l_txt & "now(*),'" & CheckSql(bediener, True) & "',"
            l_txt = l_txt & CStr(z_val)

            c_sql = using2S("insert into # values(#)", xtable, l_txt)
            l_txt = Format2(txtEdit(1).Text, txtEdit(2).Text)
            noerror = SQL_ExecInsertStatement(TBL_FEIERTAG, "", l_txt, c_sql, 0, z_dupl, bediener, z_val, True)
            If Not noerror Then Exit Function

            '----------------------------

            '--> hole die automatisch erzeugte Feiertag-Nr
            qname = "FeiertagsNr"
            ' The new number is read back by date and calendar, a pair the duplicate check above
            ' keeps unique.
            c_where = using2S("where Datum='#' and FTagKalenderNr=#", datum, CStr(feiertag.FTagKalenderNr))
            feiertag.FeiertagNr = Get_Result(xtable, qname, c_where, l_err)
            If l_err Then Exit Function

            'menu
            key = tvlvFtagKey("FTAG-" & str0(feiertag.FeiertagNr, 3), l_err)
            If l_err Then Exit Function

            id = CShort(tvlv_SplitX(key, 1))
            ktype = "tvlv-ftagkl_" & CStr(id)

            '-- all entries on statustreeview ?
            Call Get_FtageShort_lv1(els5F.lv1, ktype)
            Get_Ftage_lv2(id, els5F.lv2, feiertag.FeiertagNr, True)

            ' Forcing timechg to True means every insert, like an update that changes the date,
            ' sends the "FE" online command after this If block.
            timechg = True
        End If  '<--- comes from insert

        '----------------------------------------------------------

        If timechg Then Call Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)


        ' Reached only after the update or insert succeeded and the lists were refreshed.
        UpdInsFeiertag = True
    End Function


    Private Sub feiertagF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 without Shift, Ctrl or Alt opens help for HelpContextID, which Load sets to 4410.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

            If KeyCode = System.Windows.Forms.Keys.F1 Then
                Call els5F.ShowHelpContextID(HelpContextID)
            End If
        End If
    End Sub


    Private Sub feiertagF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)

        Select Case KeyAscii

            ' Enter is turned into Tab, so it moves to the next control instead of triggering a
            ' button.
            Case 13
                System.Windows.Forms.SendKeys.SendWait("{Tab}")
                eventArgs.Handled = True


        End Select
    End Sub


    Private Sub feiertagF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Dim ix As Integer
        Dim c_where As String
        Dim c_qulist As String
        Dim c_order As String
        Dim l_Found As Boolean
        Dim noerror As Boolean
        Dim act_entries As Integer
        Dim max_rows As Integer
        Dim max_fields As Integer
        Dim ar2(,) As String


        MousePointer = 11
        Me.Refresh()

        If CStr(Me.Tag) = "update" Then
            '--- get data from feiertage
            max_rows = 1
            max_fields = MAX_TABLE_FIELDS

            ' ar2 is sized (0..1, 0..8), but only row 1, columns 1 to 8, are copied into ar.
            ReDim ar2(max_rows, max_fields)

            '--- alle Felder
            c_qulist = "*"
            txtEdit(0).Text = CStr(feiertag.FeiertagNr)
            c_where = using1S("where FeiertagsNr=#", txtEdit(0).Text)

            c_order = ""

            l_Found = ReadXRowsXFields(xtable, c_qulist, c_where, c_order, _
                      max_fields, max_rows, ar2, 100, act_entries, noerror, _
                      0, 0)

            ' If the read fails, the form ends with Abort and no message. If it finds no row, a
            ' message is shown first and then Abort.
            If Not l_Found Then
                ar2 = Nothing
                MousePointer = 0
                UnloadMode = UnloadModeEnum.ulCancel
                Me.DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            If act_entries = 0 Then
                MousePointer = 0
                '--- Record not found
                Call MsgBox1(xtable & "." & using1S(LG(446), txtEdit(0).Text), MsgBoxStyle.Exclamation, "")
                UnloadMode = UnloadModeEnum.ulCancel
                Me.DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            End If


            '--- transfer into old Array   !!!! ab 4.1 REDIM kompatibel
            ReDim ar(max_fields)
            For ix = 1 To max_fields
                ar(ix) = ar2(1, ix)
                '---------------------------------------------
            Next ix

            ar2 = Nothing
            '--- show the last record
            lblLastChanged.Text = DateTimeDbToGr(ar(6)) & vbCrLf & ar(7)

            ' The existing row is shown read-only with OK disabled. The back colour set here is
            ' the marker that FormClosing tests before re-enabling the controls.
            txtEdit(1).Enabled = False
            txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF1FFFF)
            txtEdit(2).Enabled = False
            txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF1FFFF)
            chkNextYear.Enabled = False
            cmdOk.Enabled = False
            cmdOk.Tag = "cancel"


            lblAction.Text = using2S(LG(447), DateDbToGr(ar(3)), ar(2))

        Else

            ' Defaults for a new entry: the "--" placeholder number and the calendar number of the
            ' current feiertag, with a next-year flag of "0".
            ReDim ar(MAX_TABLE_FIELDS)
            With feiertag
                'Feiertage ohne Nummer Ersatzzeichen!!!'
                ar(1) = "--"
                ar(2) = ""
                ar(3) = ""
                ar(4) = CStr(.FTagKalenderNr)
                ar(5) = "0"
                ar(6) = ""
                ar(7) = ""

                ar(8) = ""


                lblAction.Text = LG(449)
                lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)

                txtEdit(0).Text = ar(1)
            End With

        End If


        ' Both branches fill the edit boxes from ar. For a new entry ar(3) is empty, so the date
        ' box starts from DateDbToGr of an empty value.
        txtEdit(1).Text = DateDbToGr(ar(3))
        txtEdit(2).Text = ar(2)
        chkNextYear.CheckState = CCheckBoxState(CBoolToAbsI(ar(5) = "1"))


        MousePointer = 0
        ' Errors are ignored from here on, so a focus call that fails cannot stop Shown before
        ' UnloadMode is reset.
        On Error Resume Next
        If txtEdit(1).Enabled Then
            Call xSetFocus(txtEdit(1), False)
        Else
            Call xSetFocus(cmdEsc, False)
        End If

        UnloadMode = UnloadModeEnum.ulUser
    End Sub


    Private Sub feiertagF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The flag makes the setup run once per form instance; the Disposed handler clears it
        ' again.
        If feiertagF_loaded Then Exit Sub
        feiertagF_loaded = True

        UnloadMode = UnloadModeEnum.ulLoading

        CenterToParent()
        ' The form is centred on its parent and then shifted 54 pixels to the right.
        Left = Left + 54


        Text = ELS5_INFO & LG(450)
        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :" 'date, time
        lblLastChanged.Text = ""

        lblEdit(0).Text = LG(451) & " :" 'laufende nummer
        lblEdit(1).Text = LG(452) & " :" 'feiertag
        lblEdit(2).Text = LG(120) & " :"

        Dim ix As Short
        For ix = 0 To MAX_EDIT
            txtEdit(ix).Text = ""
        Next ix

        xtable = "quadalin.Feiertage"
        chkNextYear.Text = LG(1205)

        cmdOk.Text = LG(97) 'Ok
        cmdEsc.Text = LG(10) 'Esc
        cmdOk.Tag = "ok"

        ' The row number box is only visible in debug mode and is never editable.
        lblEdit(0).Visible = DO_DEBUGMODE
        txtEdit(0).Visible = DO_DEBUGMODE
        txtEdit(0).Enabled = False

        HelpContextID = 4410

    End Sub


    Private Sub feiertagF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ix As Short


        lblAction.Text = ""
        lblLastChanged.Text = ""
        ' If the read-only marker colour is present, the fields and OK are enabled again and the
        ' OK Tag is reset for the next use.
        If System.Drawing.ColorTranslator.ToOle(txtEdit(1).BackColor) = &HF1FFFF Then

            txtEdit(1).Enabled = True
            txtEdit(2).Enabled = True

            txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF1FFFF)
            txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF1FFFF)
            chkNextYear.Enabled = True
            cmdOk.Enabled = True
            cmdOk.Tag = "ok"

        End If

        ' Each value is stored, SQL-escaped, in its control's Tag before the text is cleared, so
        ' it can still be read after closing.
        For ix = 0 To MAX_EDIT
            txtEdit(ix).Tag = CheckSql(txtEdit(ix).Text, True)
            txtEdit(ix).Text = ""
        Next ix

        chkNextYear.Tag = CStr(chkNextYear.CheckState)
        chkNextYear.CheckState = System.Windows.Forms.CheckState.Unchecked
        ar = Nothing

        ' The delayed unload is scheduled only when UnloadMode has a numeric value of zero; every
        ' other mode returns here.
        If CInt(UnloadMode) Then Exit Sub
        StartUnloadTimer()
    End Sub


    Private Sub feiertagF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' Lets the next instance's Load run its one-time setup again.
        feiertagF_loaded = False
    End Sub


    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled first so it fires only once before Unload closes the form.
        UnloadTimer.Enabled = False
        Call Unload()
    End Sub

End Class
