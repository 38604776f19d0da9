' Dialog that edits or creates one record of a from/until date pair in the table
' quadalin.Sommerzeit, with the from date stored at 02:00:00 and the until date at 03:00:00. The
' caller sets Tag to "update" to load and edit the table's record; any other Tag value inserts a
' new one. Load sets captions and the table name once per instance, Shown reads the record into ar
' and fills the two text boxes, and OK validates the dates, writes SQL, refreshes lists on els5F
' and sends an online notice. FormClosing resets the controls so the same instance can be shown
' again.
Option Strict Off
Option Explicit On

Friend Class sommerzeitF
	Inherits System.Windows.Forms.Form

    '** local constants
    Const MAX_TABLE_FIELDS As Short = 5
    Const MAX_EDIT As Short = 2


    '----- local variables
    Dim ar() As String
    Dim xtable As String

    ''' <summary>
    ''' Records how the form is being closed; Unload, cancel, OK, Load and Shown each set it to a
    ''' different value.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser 'unload mode
    'in cmdOK and in Form_Unload


    Public Overloads Sub Unload()
        ' Marks the close as coming from code before Close raises the closing events.
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub


    '---------------------------------------------------------
    '
    '  setzen des MousePointer
    '
    '------------------------------------------------------------
    Dim FormMousePtr As Integer
    Dim FormLoaded As Boolean
    ''' <summary>
    ''' Maps the numeric pointer codes used here (0 default, 11 hourglass, 13 hourglass with arrow)
    ''' to WinForms cursors and stores the code.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            'Return the current value
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            'Set the current value
            FormMousePtr = Value

            Select Case FormMousePtr
                Case 0 ' Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default

                Case 11 ' Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                Case 13 ' Sanduhr mit Pfeil
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting

                Case Else
                    ' Any other code raises run-time error 5.
                    Err.Raise(5)
            End Select

        End Set
    End Property
    '---------------------------------------------------------
    '
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' Setting DialogResult closes the modal dialog; Tag and UnloadMode record that it was
        ' cancelled.
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Re-entrancy flag: a second OK click while cmdOkX_Click is still running is ignored.
    ''' </summary>
    Private cj As Boolean
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If cj = True Then Exit Sub
        'cancel double click (prog will wait until VB is calmed down)
        cj = True
        cmdOkX_Click()
        cj = False
    End Sub

    Private Sub cmdOkX_Click()
        'save sommerzeit record (insert or update)

        Dim h As System.Windows.Forms.ListViewItem
        Dim stmt, szset, sql As String
        Dim fields, s, s2 As String
        Dim changed_from, changed_until As Boolean
        Dim errtxt As String
        Dim Data_Changed As Boolean
        Dim k As Integer
        Dim i As Short


        'all fields filled
        errtxt = ""
        ' Trims both date boxes and writes the trimmed text back, so a box holding only blanks
        ' counts as empty below.
        For i = 1 To 2
            errtxt = Trim(txtEdit.Item(CInt(i)).Text)
            txtEdit.Item(CInt(i)).Text = errtxt
        Next i
        'check if empty field
        For i = 1 To MAX_EDIT
            ' The first empty box gets focus and saving stops.
            errtxt = txtEdit.Item(CInt(i)).Text
            If errtxt = "" Then
                BeepZ()
                txtEdit.Item(CInt(i)).Focus()
                Exit Sub
            End If
        Next i
        ' After DateCheck succeeds, errtxt holds the checked date text, which is used for the
        ' comparison and written back to the box.
        If DateCheck(txtEdit.Item(1).Text, errtxt) = False Then
            BeepZ()
            txtEdit.Item(1).Focus()
            Exit Sub
        End If
        ' A from date whose integer is below DateToInteger() is rejected with a message.
        If Date10ToInteger(errtxt) < DateToInteger() Then
            MsgBox1(using1S(LG(443), errtxt), MsgBoxStyle.Exclamation, "")
            txtEdit.Item(1).Focus()
            Exit Sub
        End If
        txtEdit.Item(1).Text = errtxt


        If DateCheck(txtEdit.Item(2).Text, errtxt) = False Then
            BeepZ()
            txtEdit.Item(2).Focus()
            Exit Sub
        End If
        Dim w As Integer
        w = Date10ToInteger(errtxt)
        ' The until date gets the same checks; its integer w is kept for the order check.
        If Date10ToInteger(errtxt) < DateToInteger() Then
            MsgBox1(using1S(LG(443), errtxt), MsgBoxStyle.Exclamation, "")
            txtEdit.Item(2).Focus()
            Exit Sub
        End If
        ' The until date may equal the from date but not be earlier.
        If w < Date10ToInteger(txtEdit.Item(1).Text) Then
            BeepZ()
            txtEdit.Item(2).Focus()
            Exit Sub
        End If
        txtEdit.Item(2).Text = errtxt


        ' k goes to the SQL helpers and is the last value of the insert row.
        k = 0


        MousePointer = 11 'sanduhr


        Select Case CStr(Me.Tag)
            Case "update"


                '
                'compare actual DB values to the new screen values
                '
                changed_from = (txtEdit.Item(1).Text & " 02:00") <> DateTimeDbToGr(ar(1))
                ' The screen dates get the stored times appended so they compare against the full
                ' values in ar(1) and ar(2), formatted by DateTimeDbToGr.
                changed_until = (txtEdit.Item(2).Text & " 03:00") <> DateTimeDbToGr(ar(2))

                If (changed_from = False And changed_until = False) Then
                    'nix geändert: ende
                    MousePointer = 0
                    ' With neither date changed, the dialog closes as if cancelled and nothing is
                    ' written.
                    Call cmdEsc_Click(cmdEsc, New System.EventArgs())
                    Exit Sub
                End If

                'update record
                '------------
                stmt = using1S("update # ", xtable)

                '**** update record   (dem wert; wenn wert ungleich)
                '----------------------------------------------------
                szset = ""
                ' szset collects SET assignments, each ending in a comma; s collects the text of
                ' the changed values passed to the update helper.
                s = ""
                If changed_from Then
                    s2 = Date10ToDb(txtEdit.Item(1).Text) & " 02:00:00"
                    szset = szset & "EinDatum=" & Convert_DateTime(s2) & ","
                    s = using1S(LG(453), txtEdit.Item(1).Text)
                End If
                If changed_until Then
                    s2 = Date10ToDb(txtEdit.Item(2).Text) & " 03:00:00"
                    szset = szset & "AusDatum=" & Convert_DateTime(s2) & ","
                    s = AddByComma(s, using1S(LG(454), txtEdit.Item(2).Text))
                End If


                'auditupdate
                szset = szset & "letzteaenderung_am=now(*)," & _
                         using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))

                ' The audit assignments come last, so no trailing comma remains; with only the
                ' from date changed the clause reads set
                ' EinDatum=...,letzteaenderung_am=now(*),letzteaenderung_von='name'.
                fields = using1S("set #", szset)
                sql = stmt & fields

                'update results from sql
                '----------------
                Data_Changed = False
                ' If the update fails, the dialog stays open with the default cursor.
                If SQL_ExecUpdateStatement(TBL_SOMMERZEIT, "", s, sql, 0, Data_Changed, bediener, k, True) = False Then
                    MousePointer = 0
                    Exit Sub
                End If


                If changed_from Or changed_until Then
                    ' The selected lv1 item on els5F is updated in place only when its Name is
                    ' tvlv-szeit_1.
                    h = els5F.lv1.SelectedItem
                    s = "tvlv-szeit_1"
                    If h.Name = s Then
                        h.Text = txtEdit.Item(1).Text
                        h.SubItems.Item(1).Text = (txtEdit.Item(2).Text)
                    End If
                    h = Nothing
                End If
                ' lv2 on els5F is reloaded after every update that reaches this point.
                Get_SZeit_lv2(els5F.lv2, False) 'daten immer aufrischten

            Case Else
                'insert record
                '-------------

                s2 = Date10ToDb(txtEdit.Item(1).Text) & " 02:00:00"
                ' Insert values follow the table's column order: from, until, change time, user,
                ' then k, for example 'from','until',now(*),'name',0.
                szset = Convert_DateTime(s2)
                s2 = Date10ToDb(txtEdit.Item(2).Text) & " 03:00:00"
                s = Convert_DateTime(s2)

                fields = szset & "," & s & ","


                ' Single quotes in the user name are doubled so the SQL string literal stays
                ' intact.
                fields = fields & "now(*),'" & Replace(bediener, "'", "''") & "',"
                fields = fields & CStr(k)

                sql = using2S("insert into # values(#)", xtable, fields)

                ' stmt is reused here as the readable date range handed to the insert helper.
                stmt = txtEdit.Item(1).Text & " - " & txtEdit.Item(2).Text

                'Insert results from sql
                'szeit duplicate exit !
                '-----------------------
                Data_Changed = False
                ' If the insert fails, the dialog stays open.
                If SQL_ExecInsertStatement(TBL_SOMMERZEIT, "", stmt, sql, 0, Data_Changed, bediener, k, True) = False Then
                    MousePointer = 0
                    Exit Sub
                End If

                Get_SZeit_lv2(els5F.lv2, False)

                'refresh op if modul drinn steht
                Call els5F.Refresh_tv1(True, False, False)
        End Select

        ' Both branches end by selecting all lv1 items and calling DoClick on that list.
        els5F.lv1.SelectAll()
        els5F.lv1.DoClick(True)

        'Szeit notify online
        '--------------------
        Send_OnlineCmd("SZ", 0, 0, "null", True, 0, False)

        MousePointer = 0 'default
        ' Reached only after a successful write; an OK DialogResult closes the dialog.
        UnloadMode = UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub sommerzeitF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 opens help context 4510, but only without Shift, Ctrl or Alt.
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.F1 ' Help
                    els5F.ShowHelpContextID(4510)

                Case Else

            End Select
        End If
    End Sub
    Private Sub sommerzeitF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' Enter is turned into Tab so focus moves to the next control, and the key is marked
        ' handled.
        If KeyAscii = System.Windows.Forms.Keys.Return Then
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
            e.Handled = True
        End If
    End Sub

    '
    Private Sub sommerzeitF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'fill the form with the tablevalues

        MousePointer = 11
        ' Repaints so the hourglass is visible during the database read.
        Refresh()

        If CStr(Me.Tag) = "update" Then
            'read record -- then fill boxes
            '------------
            Dim i, cno As Integer
            Dim lastread As Integer
            Dim readflag As Boolean
            Dim xfields(,) As String
            ' The five columns read here become ar(1) to ar(5).
            cno = 5 'count of actual fields to be read = MAX_TABLE_FIELDS
            Dim rows As Integer
            rows = 1
            ReDim xfields(rows, cno)
            Dim sql As String
            Dim where As String
            Dim order As String

            'reading
            sql = "*"
            ' Empty where and order read the table without a filter, with rows set to one.
            where = ""
            order = ""
            If ReadXRowsXFields(xtable, sql, where, order, cno, rows, _
                                                           xfields, 100, lastread, readflag, 0, 0) = False Then
                ' A failed read aborts the dialog.
                Erase xfields
                MousePointer = 0
                DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            End If


            ' lastread of 0 means no row came back, so a not-found message is shown and the dialog
            ' aborts.
            If lastread = 0 Then
                MousePointer = 0
                MsgBox1(xtable & "." & LG(455), MsgBoxStyle.Exclamation, "") 'datensa nicht gefunden
                DialogResult = Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            'Schritt 2: moving values to var
            ReDim ar(MAX_TABLE_FIELDS)
            ' Copies row 1, columns 1 to 5; ar(1) and ar(2) are the dates, and ar(3) and ar(4) are
            ' the change time and user shown in lblLastChanged.
            For i = 1 To MAX_TABLE_FIELDS
                ar(i) = xfields(1, i)
            Next i
            Erase xfields

            'last changed
            lblLastChanged.Text = DateTimeDbToGr(ar(3)) & vbNewLine & ar(4)

            ' With only select access the boxes and OK are disabled; the colour &HC0FFFF marks
            ' this state for FormClosing to undo.
            If USER1.ZUGRIFFSRECHT(ZGR_SOMMERZEIT) = ACCESS_SELECT Then 'no change allowed
                txtEdit.Item(1).Enabled = False
                txtEdit.Item(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit.Item(2).Enabled = False
                txtEdit.Item(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                cmdOk.Enabled = False
                cmdOk.Tag = "cancel"
                lblAction.Text = LG(456)
            Else
                lblAction.Text = LG(457)
            End If
        Else 'insert record
            '------------
            ReDim ar(MAX_TABLE_FIELDS)
            ' Insert mode starts with empty values, so the dates compare as changed and the change
            ' label shows dots.
            ar(1) = ""
            ar(2) = ""
            ar(3) = ""
            ar(4) = ""
            ar(5) = ""

            lblAction.Text = LG(458)
            lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
        End If


        ' Keeps the first ten characters of the formatted value, the date part without the time.
        txtEdit.Item(1).Text = Microsoft.VisualBasic.Left(DateTimeDbToGr(ar(1)), 10)
        txtEdit.Item(2).Text = Microsoft.VisualBasic.Left(DateTimeDbToGr(ar(2)), 10)


        MousePointer = 0 'default
        xSetFocus(txtEdit.Item(1), False)
        ' After setup the close mode goes back to ulUser.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub
    Private Sub sommerzeitF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup runs once per form instance; Disposed clears the flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        Call CenterToParent()


        Me.Text = ELS5_INFO & LG(459)    'sommerzeit"
        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
        lblLastChanged.Text = ""

        lblEdit.Item(0).Text = ""
        lblEdit.Item(1).Text = LG(460) + " :" '"von"
        lblEdit.Item(2).Text = LG(461) + " :" '"bis"
        lblEdit.Item(3).Text = LG(462) '"(2:00 Uhr)"
        lblEdit.Item(4).Text = LG(463) '"(3:00 Uhr)"

        Dim nono As Short
        For nono = 0 To MAX_EDIT
            txtEdit.Item(nono).Text = ""
        Next nono

        ' Table used by the read in Shown and by the SQL in OK.
        xtable = "quadalin.Sommerzeit"


        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)

        ' Marks OK as active; FormClosing restores this after read-only mode.
        cmdOk.Tag = "ok" 'memo setting of "ok"

    End Sub

    Private Sub sommerzeitF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        lblAction.Text = ""
        lblLastChanged.Text = ""

        ' Only a form left in read-only mode, detected by its marker colour, gets its boxes and OK
        ' re-enabled for the next showing.
        If System.Drawing.ColorTranslator.ToOle(txtEdit.Item(1).BackColor) = &HC0FFFF Then
            txtEdit.Item(1).Enabled = True
            txtEdit.Item(2).Enabled = True
            txtEdit.Item(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit.Item(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            cmdOk.Enabled = True
            cmdOk.Tag = "ok"
        End If

        Dim nono As Short
        For nono = 0 To MAX_EDIT
            txtEdit.Item(nono).Text = "" 'initialize text
        Next nono

        ' Drops the record values so a later showing reads or blanks them again.
        Erase ar
    End Sub

    Private Sub sommerzeitF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Lets Load run its setup again if the form is created anew.
        FormLoaded = False
    End Sub
End Class
