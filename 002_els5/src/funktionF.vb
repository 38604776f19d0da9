' Shows a dialog that lists each distinct, non-empty Feld2 value stored for the current StammTyp
' and lets the user pick one. Load positions the form next to the calling form, sets the captions
' and fills the list through Search_Feld2. Shown queries again only when StammTyp has changed,
' then tries to reselect the entry whose text equals Tag. OK and Cancel report the choice through
' Tag and DialogResult. UnloadMode records why the form is closing, so that only a user close
' starts the timer that later calls Unload. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text

Friend Class funktionF
	Inherits System.Windows.Forms.Form

    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    Private mView As String
    Private LastStammTyp As String
    ''' <summary>
    ''' Closing checks this value, so only a close while it is ulUser starts UnloadTimer.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private SelStammTypNr As Integer

	''' <summary>
	''' Setting ulUnload here means the Close that Unload later issues does not restart the timer.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub

	Public Sub Unload()
		' Clearing LastStammTyp makes the next Shown always run the query again.
		LastStammTyp = ""
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub

    ''' <summary>
    ''' Returns True when at least one value was listed. It returns False when NoAktiv is set or
    ''' ReadXRowsXFields fails, leaving the list empty.
    ''' </summary>
    Private Function Search_Feld2(ByVal lst As cyvilor.ctrl_lst) As Boolean
        If lst.ListCount > 0 Then
            lst.Clear()
        End If
		Call Me.Refresh()

		Dim FldName As String
		Dim WhereClause, OrderClause As String
		Dim result(,) As String
        Dim Count As Integer
		Dim MaxFields, CntRows, i As Integer
		Dim Done, NoAktiv As Boolean
        Dim view As String = mView
        Dim rc As Boolean = False

        Count = ELS_5.Get_Count(view, "", ELS_5.MAX_PERSON, NoAktiv)
		If NoAktiv = True Then
			Exit Function
		End If

		MaxFields = 1

		' Rows are read from index 1, so Count 3 gives a 4 x 2 array whose values sit in
		' result(1..3, 1).
		ReDim result(Count, MaxFields)

		FldName = "Feld2"
		WhereClause = USINGX.using1S("where StammTyp='#' and not (Feld2 is null or Feld2 = '')", ELS_5.stamm.StammTyp.Value)
		' Grouping by Feld2 collapses duplicates, so each value appears once, in sorted order.
		OrderClause = "group by Feld2 order by Feld2"

		'ReadXRowsXFields will alle relevanten Fehler selbst prüfen
		'und behandeln und liefert nur den Wert true, wenn alles gut gelaufen ist.
		'Es ist somit nur zu prüfen, ob alles gut gelaufen ist oder nicht
        ELS_5.CheckMandant = True
        If Not ELS_5.ReadXRowsXFields(view, FldName, WhereClause, OrderClause, MaxFields, Count, result, 100, CntRows, Done, 0, 0) Then
            result = Nothing
            Exit Function
        End If

		For i = 1 To CntRows
			'in die ctrl_list einfügen
			lst.AddItem(result(i, 1))
		Next

		' A single result is selected automatically, so OK works without a click.
		If lst.ListCount > 0 Then
			rc = True
			If lst.ListCount = 1 Then
				lst.ListIndex = 0
			End If
		End If
		result = Nothing
		Search_Feld2 = rc
	End Function

	Private Sub cmdEsc_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
		' With ulCancel set, the close that DialogResult causes does not start the unload timer.
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub


    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        ' Pressing OK with nothing selected gives the same result as Cancel.
        If lstFound.SelectedItems.Count = 0 Then
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Return
        End If
        Me.Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub funktionF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles Me.KeyDown
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                If (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) = False Then
                    els5F.ShowHelpContextID(0)
                End If
        End Select
    End Sub

    Private Sub funktionF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ' This comparison ignores case because of Option Compare Text.
        If ELS_5.stamm.StammTyp.Value <> LastStammTyp Then
            SelStammTypNr = CInt(ELS5_FCT.valI(ELS_5.stamm.StammTyp.Value, False))
            Me.Text = USINGX.using1S(ELS_5.LG(585), ELS_5.xFeld(SelStammTypNr, 2))
            Search_Feld2(lstFound)
            LastStammTyp = ELS_5.stamm.StammTyp.Value
        End If
        Dim i As Integer
        Dim Found As Boolean
        If lstFound.ListCount > 0 Then
            Dim idx As Integer = lstFound.ListIndex
            ' The current selection is kept when its text equals Tag; otherwise the whole list is
            ' searched.
            If idx >= 0 AndAlso lstFound.List(idx) = CStr(Me.Tag) Then Found = True 'gibt es die akt. Belegung noch ?
            If Found = False Then
                For i = 0 To lstFound.ListCount - 1
                    If lstFound.List(i) = CStr(Me.Tag) Then
                        lstFound.ListIndex = i
                        Found = True 'nein, dann suchen und, wenn gefunden, in die Liste übernehmen
                        Exit For
                    End If
                Next i
            End If
            ' With no match and a prior selection, a one-item list keeps index 0 and any longer
            ' list is deselected. With no prior selection, nothing changes.
            If Found = False Then
                If idx >= 0 Then
                    If lstFound.ListCount = 1 Then
                        lstFound.ListIndex = 0
                    Else
                        lstFound.ListIndex = -1
                    End If
                End If
            End If
        End If
        Call ELS5_FCT.xSetFocus(lstFound, False)
        ' The form is now idle, so a title-bar close counts as a user close again.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub funktionF_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        ' The shared flag lets setup run only once until Disposed clears it.
        If ELS_5.funktionF_loaded Then
            Exit Sub
        Else
            ELS_5.funktionF_loaded = True
        End If
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        If ActiveForm IsNot Nothing Then
            Select Case ActiveForm.Name
                Case "stammF"
                    ' Under stammF the dialog goes below cmdFkt, aligned with txtEdit(0); under
                    ' optionstammF it goes at cmdXX.
                    Dim sF As stammF = stammF
                    Me.SetBounds(sF.Left + CInt(sF.txtEdit(0).Left), sF.Top + CInt(sF.cmdFkt.Top + sF.cmdFkt.Height * 2), 0, 0, System.Windows.Forms.BoundsSpecified.Location)
                    sF = Nothing
                Case "optionstammF"
                    Dim sF As optionstammF = optionstammF
                    Me.SetBounds(sF.Left + CInt(sF.cmdXX.Left), sF.Top + CInt(sF.cmdXX.Top), 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)
                    sF = Nothing
            End Select
        End If

        SelStammTypNr = CInt(ELS5_FCT.valI(ELS_5.stamm.StammTyp.Value, False))
        Me.Text = USINGX.using1S(ELS_5.LG(585), ELS_5.xFeld(SelStammTypNr, 2))
        ' Recording the type here stops the Shown that follows Load from querying a second time.
        LastStammTyp = ELS_5.stamm.StammTyp.Value

        frmFound.Text = ELS_5.LG(586)
        cmdOk.Text = ELS_5.LG(9)
        cmdEsc.Text = ELS_5.LG(10)

        ' Search_Feld2 reads mView, so this must be set before the call.
        mView = "quadalin.VStamms"
        Search_Feld2(lstFound)

    End Sub


    Private Sub funktionF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Close continues and the timer calls Unload about 40 ms later.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Call StartUnloadTimer()
        End If
    End Sub

    Private Sub funktionF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Clearing the flag lets the next instance run its Load setup.
		ELS_5.funktionF_loaded = False
    End Sub


    Private Sub lstFound_DblClick() Handles lstFound.DblClick
		cmdOk_Click(cmdOk, New System.EventArgs())
	End Sub

    Private Sub UnloadTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles UnloadTimer.Tick
        ' Disabling first makes the timer fire only once per close.
        UnloadTimer.Enabled = False
        Me.Unload()
    End Sub

End Class
