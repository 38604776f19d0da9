' Edits program settings and the master-type descriptions in one modal dialog. Load copies the
' module-level values karte, leser, gruppe, MaxListEntries and MaxListMonths and the xFeld type
' rows into the controls, and it runs once per instance. Picking a type copies its row into text
' boxes 0-3, and typing re-enables the type save button whenever a box differs from that row. OK
' first saves any pending type edit through cmdStammtyp_Click, using cmdStammtyp.Tag to learn the
' outcome. It then writes each changed setting with Write_VarConfig and closes the dialog only
' when every step succeeded.
Option Explicit On

Friend Class propertiesF
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Records how the form is being closed: ulLoading during Load, ulUser after the Shown message,
    ''' ulCancel from Esc, ulOk after a successful OK and ulUnload from Unload.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the mode before Close so that ulUnload is already in place while the form closes.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps codes to cursors: 0 gives the default cursor, 11 the wait cursor and 13 the
    ''' app-starting cursor; any other value raises runtime error 5. Get returns the last code
    ''' stored.
    ''' </summary>
    Private Property MousePointer() As Int32
        Get

            Return FormMousePtr

        End Get
        Set(ByVal Value As Int32)

            FormMousePtr = Value

            Select Case FormMousePtr

                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Row index into xFeld (0-4) of the selected master type. It is also passed to str0 with width
    ''' 2 to build the StammTyp key used in SQL.
    ''' </summary>
    Private sTyp As Int32

    Private FormMousePtr As Int32
    ''' <summary>
    ''' Keeps the MANDANTEN_VERSION message from being shown again while this instance lives.
    ''' </summary>
    Private MndtInfoDone As Boolean
    ''' <summary>
    ''' Makes Load fill the controls only once; Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Returns True only if every step succeeds, and any False leaves the dialog open. The Tag is
    ''' set to "cancel" before the type handler runs, and that handler sets it to "ok" only after a
    ''' successful update, so "cancel" remaining means the type save was refused or failed.
    ''' </summary>
    Private Function cmdOkX_Click() As Boolean

        cmdOkX_Click = False

        If cmdStammtyp.Enabled = True Then

            cmdStammtyp.Tag = "cancel"

            cmdStammtyp_Click(cmdStammtyp, New System.EventArgs())

            If CStr(cmdStammtyp.Tag) = "cancel" Then

                Exit Function

            End If

        End If

        Dim hstr1 As String
        With txtFeld.Item(4)

            ' Compares the trimmed, CheckSql-processed text with the stored value. An empty result
            ' is refused. Otherwise the global keeps the raw box text and the config key gets the
            ' processed value in single quotes. Settings written before a later failure stay
            ' written.
            hstr1 = CheckSql(Trim(.Text), True)

            If hstr1 <> karte Then
                If hstr1 = "" Then
                    BeepZ()
                    .Focus()
                    Exit Function
                Else
                    karte = .Text
                    If Not Write_VarConfig("C1", "'" & hstr1 & "'", True) Then
                        Exit Function
                    End If
                End If
            End If

        End With

        With txtFeld.Item(5)
            hstr1 = CheckSql(Trim(.Text), True)
            If hstr1 <> leser Then
                If hstr1 = "" Then
                    BeepZ()
                    .Focus()
                    Exit Function
                Else
                    leser = .Text
                    If Not Write_VarConfig("C2", "'" & hstr1 & "'", True) Then
                        Exit Function
                    End If
                End If
            End If

        End With

        With txtFeld.Item(6)
            hstr1 = CheckSql(Trim(.Text), True)
            If hstr1 <> gruppe Then
                If hstr1 = "" Then
                    BeepZ()
                    .Focus()
                    Exit Function
                Else
                    gruppe = .Text
                    If Not Write_VarConfig("C3", "'" & hstr1 & "'", True) Then
                        Exit Function
                    End If
                End If
            End If

        End With

        With Me.cbEntries

            ' ItemData holds the number shown in the entry, for example 1000, as filled by
            ' Fill_EntriesList.
            If .ItemData(.ListIndex) <> MaxListEntries Then

                MaxListEntries = .ItemData(.ListIndex)

                If Not Write_VarConfig("S1", CStr(MaxListEntries), True) Then

                    Exit Function

                End If

            End If

        End With

        With Me.cbMonths

            If .ItemData(.ListIndex) <> MaxListMonths Then

                MaxListMonths = .ItemData(.ListIndex)

                If Not Write_VarConfig("S2", CStr(MaxListMonths), True) Then

                    Exit Function

                End If


                ' Called only when the month limit changed, and only after the new value was
                ' saved.
                CheckIfEventInDateRange(0, True)

            End If

        End With
        cmdOkX_Click = True

    End Function


    ''' <summary>
    ''' Builds one UPDATE on quadalin.Stamm_Typen for row sTyp. It sets the description and Feld1-3
    ''' from boxes 0-3 (through CheckSql and AddHk), now(*) as the change time and bediener as the
    ''' changing user. Get_Stamm_Typen reloads the types before Commit so xFeld matches the new row.
    ''' A failed commit is rolled back and returns False.
    ''' </summary>
    Private Function Update_Stammtyp() As Boolean

        Update_Stammtyp = False

        Dim tName As String = Nothing

        tName = "quadalin.Stamm_Typen"

        Dim sql1 As String = Nothing
        Dim sqlx As String = Nothing

        sql1 = "Beschreibung=" & AddHk(CheckSql(txtFeld.Item(0).Text, True))
        sql1 = sql1 & ",Feld1=" & AddHk(CheckSql(txtFeld.Item(1).Text, True))
        sql1 = sql1 & ",Feld2=" & AddHk(CheckSql(txtFeld.Item(2).Text, True))
        sql1 = sql1 & ",Feld3=" & AddHk(CheckSql(txtFeld.Item(3).Text, True))
        sql1 = sql1 & ",LetzteAenderung_am=now(*)"
        sql1 = sql1 & ",LetzteAenderung_von=" & AddHk(bediener)

        sqlx = " where StammTyp=" & AddHk(str0(sTyp, 2))

        Dim sql2 As String = Nothing

        sql2 = "update " & tName & " set " & sql1 & sqlx

        Dim dummy1 As Boolean = Nothing, dummy2 As Boolean = Nothing

        If Not SQL_ExecUpdateStatement(tName, "", "", sql2, 0, dummy1, "", -1, False) Then

            Exit Function

        End If

        If Not Get_Stamm_Typen(dummy2) Then

            Exit Function

        End If

        If Not Commit() Then

            Rollback()

            Exit Function

        End If

        Update_Stammtyp = True

    End Function

    ''' <summary>
    ''' Adds one entry per xFeld row 0-4, so the list position equals the row index. An empty row
    ''' shows LG(78) indented by two spaces. Otherwise the entry shows column 0 with XXX_TRANSPONDER
    ''' and column 4 without it. ItemData keeps the position, and lstStammtyp_ClickX reads it back
    ''' as sTyp.
    ''' </summary>
    Private Sub Fill_StammtypList()

        Dim i As Int32 = Nothing, pos As Int32 = Nothing

        With lstStammtyp

            .Clear()

            For i = 0 To 4

                If xFeld(i, 0) = "" Then

                    pos = .AddItem("  " & LG(78))

                Else

                    If XXX_TRANSPONDER Then

                        pos = .AddItem(xFeld(i, 0))

                    Else

                        pos = .AddItem(xFeld(i, 4))

                    End If

                End If

                .ItemData(i) = pos

            Next i

            .ListIndex = sTyp

        End With

    End Sub

    ''' <summary>
    ''' Starts at 250 and doubles until the value passes 4000, giving 250, 500, 1000, 2000 and 4000.
    ''' The entry equal to MaxListEntries is selected; if none matches, index 1 (500) is selected.
    ''' </summary>
    Private Sub Fill_EntriesList()

        Dim i As Int32 = 250 : Dim list As Int32 = Nothing, hdummy As Int32 = Nothing

        With cbEntries

            .Clear()

            Do

                list = i

                hdummy = .AddItem(CStr(list), -1)
                .ItemData(hdummy) = list

                If list = MaxListEntries Then .ListIndex = hdummy

                i = i * 2

            Loop Until i > 4000

            If .ListIndex = -1 Then .ListIndex = 1

        End With

    End Sub

    ''' <summary>
    ''' Offers 1 to 24 months. With no match, index 1 (2 months) is selected.
    ''' </summary>
    Private Sub Fill_MonthsList()

        Dim i As Int32 = Nothing, hdummy As Int32 = Nothing

        With cbMonths

            .Clear()

            For i = 1 To 24

                hdummy = .AddItem((CStr(i)), -1)
                .ItemData(hdummy) = i

                If i = MaxListMonths Then .ListIndex = hdummy

            Next i

            If .ListIndex = -1 Then .ListIndex = 1

        End With

    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult on the modal form closes it.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdMore_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMore.Click

        ' Shows the second settings form modally, pumps pending messages, then unloads it.
        properties1F.ShowDialog()
        DoEvents(False)
        properties1F.Unload()

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Blocks a second OK while the first is still running, for example while one of its
        ' message boxes is open.
        Static InExecution As Boolean

        If InExecution Then Exit Sub
        InExecution = True

        Dim check As Boolean = cmdOkX_Click()

        InExecution = False

        ' On failure the dialog stays open with the offending box focused.
        If Not check Then Exit Sub

        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' A non-empty description in box 0 saves the type, but only if boxes 1-3 are also filled. An
    ''' empty description clears the selected type, which is allowed only for an existing type with
    ''' sTyp &gt; 0. The user must confirm this (default No), and it is refused if any
    ''' quadalin.Stamms rows still use the type. After a clear, ask is True, the box checks are
    ''' skipped and the empty values are written.
    ''' </summary>
    Private Sub cmdStammtyp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStammtyp.Click

        Dim ask As Boolean = Nothing, sqlFailure As Boolean = Nothing

        With txtFeld.Item(0)

            If Not (Trim(.Text) = "") Then GoTo next0

            If xFeld(sTyp, 0) <> "" And sTyp > 0 Then

                Dim item As String = lstStammtyp.List(lstStammtyp.ListIndex)

                If Not (MsgBox1(using1S(LG(79), item), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes) Then

                    Exit Sub

                End If

                ' A failed count query ends the handler silently, and the Tag keeps its value.
                Dim res As Int32 = Get_Count("quadalin.Stamms where StammTyp='" & str0(sTyp, 2) & "'", "", 0, sqlFailure)

                If sqlFailure Then Exit Sub

                If res > 0 Then

                    MsgBox1(using1S(LG(80), item) & vbNewLine & LG(81), MsgBoxStyle.Information, "")
                    Exit Sub

                End If

                ask = True

            Else

                MsgBox1(LG(82), MsgBoxStyle.Exclamation, "")
                .Focus()
                Exit Sub

            End If

        End With

next0:

        If ask = False Then

            Dim i As Int16

            ' Checks boxes 1 to 3; the first empty one gets message LG(83) with its index and the
            ' focus.
            For i = 1 To 3

                With txtFeld.Item(i)

                    If Not (Trim(.Text) = "") Then GoTo next1

                    MsgBox1(using1I(LG(83), i), MsgBoxStyle.Exclamation, "")
                    .Focus()
                    Exit Sub

next1:
                End With

            Next i

        End If

        MousePointer = 11

        If Not Update_Stammtyp() Then GoTo leave

        ' Unloads searchstammF if it is loaded, then refills the list from the reloaded xFeld.
        If searchstammF_loaded Then searchstammF.Unload()
        Fill_StammtypList()

        ' Read by cmdOkX_Click as the sign that the update succeeded.
        cmdStammtyp.Tag = "ok"

leave:

        ' Reached on success and on failure, so the wait cursor is always reset.
        MousePointer = 0

    End Sub

    Private Sub propertiesF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        With eventArgs

            ' F1 opens help context 1210 only when no modifier key is held.
            If .Shift Or .Control Or .Alt Then Exit Sub

            Select Case .KeyCode

                Case System.Windows.Forms.Keys.F1

                    els5F.ShowHelpContextID(1210)

            End Select

        End With
    End Sub

    Private Sub propertiesF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        With eventArgs

            Select Case Asc(.KeyChar)

                Case System.Windows.Forms.Keys.Return

                    ' Return is replaced by a Tab keystroke, which moves focus to the next
                    ' control, and is marked handled.
                    System.Windows.Forms.SendKeys.SendWait("{Tab}")

                    .Handled = True

            End Select

        End With
    End Sub
	
	Private Sub propertiesF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		
		' Runs only in MANDANTEN_VERSION and shows its message once per instance. It then moves
		' UnloadMode off ulLoading.
		If Not (MANDANTEN_VERSION) Then Exit Sub
		
        If Not MndtInfoDone Then

            MsgBox1(LG(840) & vbNewLine & vbNewLine & LG(1107), MsgBoxStyle.Information, ELS5_INFO & LG(84))

            MndtInfoDone = True

            UnloadMode = CONSTS.UnloadModeEnum.ulUser

        End If
		
	End Sub

    Private Sub propertiesF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If Not FormLoaded Then

            FormLoaded = True

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            ' ******* Language ******

            CenterToParent()

            Me.Text = ELS5_INFO & LG(84)

            If Not V10_VERSION Then

                Me.Text = Me.Text & " (1)"

            End If

            frmStammtyp.Text = LG(1008)

            If XXX_TRANSPONDER Then

                lblFeld.Item(0).Text = LG(86) & " :"

            Else

                lblFeld.Item(0).Text = ""

            End If

            lblFeld.Item(1).Text = LG(87) & " :"
            lblFeld.Item(2).Text = LG(88) & " :"
            lblFeld.Item(3).Text = LG(89) & " :"

            lblKarte.Text = LG(90)
            txtFeld.Item(4).Text = karte

            frmDevice.Text = LG(67)
            lblLeser.Text = LG(91)
            txtFeld.Item(5).Text = leser

            frmGruppe.Visible = XXX_GRUPPEN

            Dim hstr1 As String

            ' Group label wording depends on area use: LG(1042) alone, LG(1042) joined with
            ' LG(811) when AUSSENSTELLEN is set, or LG(67) when areas are not used.
            If USE_AREA_ZUO Then

                If AUSSENSTELLEN Then

                    hstr1 = AddByComma(LG(1042), LG(811))

                Else

                    hstr1 = LG(1042)

                End If

            Else

                hstr1 = LG(67)

            End If

            frmGruppe.Text = LG(901)
            lblGruppe.Text = using1S(LG(909), hstr1)
            txtFeld.Item(6).Text = gruppe

            frmGruppe.Enabled = True

            lblGruppe.Enabled = True

            txtFeld.Item(6).Enabled = True

            lstStammtyp.Visible = XXX_TRANSPONDER

            ' Reset before the list is filled so that row 0 is selected.
            sTyp = 0

            Call Fill_StammtypList()

            cmdStammtyp.Text = LG(92)

            frmMaxList.Text = LG(93) & " - " & LG(94)

            lblMaxListEntries.Text = LG(95)
            Call Fill_EntriesList()

            lblMaxListMonths.Text = LG(96)
            Call Fill_MonthsList()

            cmdMore.Visible = Not (V10_VERSION)

            cmdOK.Text = LG(97)
            cmdEsc.Text = LG(10)
            cmdMore.Text = LG(98)

        End If

    End Sub

    Private Sub propertiesF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed

        FormLoaded = False

    End Sub

    Private Sub lstStammtyp_ClickX() Handles lstStammtyp.ClickX

        With lstStammtyp
            ' ItemData equals the list position, which is the xFeld row, as set by
            ' Fill_StammtypList.
            sTyp = .ItemData(.ListIndex)
        End With


        Dim POS As Short = Nothing

        For POS = 0 To 3

            ' Box 0 takes the same column that the list shows for this row: column 0 with
            ' XXX_TRANSPONDER, else column 4.
            If POS = 0 Then

                If XXX_TRANSPONDER Then

                    txtFeld.Item(0).Text = xFeld(sTyp, 0)

                Else

                    txtFeld.Item(0).Text = xFeld(sTyp, 4)

                End If

            Else

                txtFeld.Item(POS).Text = xFeld(sTyp, POS)

            End If

        Next POS

        ' The boxes now match the row, so there is nothing to save.
        cmdStammtyp.Enabled = False

    End Sub

    Private Sub txtFeld_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFeld.Enter

        Dim Index As Short = txtFeld.GetIndex(eventSender)

        ' Only boxes 1-3 are handled. An empty box is prefilled from xFeld row 0.
        If (Index = 0) Or (Index > 3) Then Exit Sub

        With txtFeld.Item(Index)

            If .Text = "" Then .Text = xFeld(0, Index)

        End With
    End Sub

    Private Sub txtFeld_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFeld.KeyUp


        txtFeld.GetIndex(eventSender)

        Dim POS As Short = Nothing

        ' Enables the save button as soon as any of boxes 0-3, trimmed, differs from row sTyp; it
        ' is disabled only when all four match.
        For POS = 0 To 3

            If Trim(txtFeld.Item(POS).Text) <> xFeld(sTyp, POS) Then

                cmdStammtyp.Enabled = True

                Exit Sub

            End If

        Next POS

        cmdStammtyp.Enabled = False

    End Sub
End Class
