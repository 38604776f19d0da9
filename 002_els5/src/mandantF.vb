''' <summary>
''' Shows a dialog that either updates the description of the current Mandant row or inserts a new
''' one into the table held in xtable, choosing the mode from Tag ("update" or anything else). Load
''' runs once to set captions and the table name. Shown then fills the form: it reads the existing
''' row into the buffer ar, or proposes a new number from the row count. OK validates the
''' description, builds an update or insert statement from the fields and ar, runs it, and sets
''' DialogResult. ar is shared state between Shown and OK, and FormClosing empties it.
''' </summary>
Friend Class mandantF
	Inherits System.Windows.Forms.Form
	Private Const MAX_TABLE_FIELDS As Short = 4
	''' <summary>
	''' txtEdit runs from index 0 to MAX_EDIT; index 0 holds the number and is excluded from the
	''' validation loops, which start at 1.
	''' </summary>
	Private Const MAX_EDIT As Short = 1
	''' <summary>
	''' Row buffer indexed 1 to 4, filled in Shown: 1 number, 2 description, 3 last-change time, 4
	''' last changer; index 0 is not used. OK compares against ar(2) to detect a change.
	''' </summary>
	Private ar() As String
	Private xtable As String
	''' <summary>
	''' Records why the form closes: ulLoading during Load, ulUser once Shown finishes, then ulOk,
	''' ulCancel or ulUnload set by the matching action.
	''' </summary>
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Dim FormMousePtr As Integer
	Dim FormLoaded As Boolean 'True, wenn Form bereits geladen wurde

	Public Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Close()
	End Sub

	''' <summary>
	''' Maps the numeric pointer codes 0, 11 and 13 onto cursors and raises error 5 for any other
	''' value.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 'Default
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'Hourglass
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property

	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub cmdOkX_Click()

		Dim cmd, what, sql, self, whay, wherex As String
		Dim ino As Integer
		Dim isError As Boolean
		Dim i As Short

		'auf erlaubte Zeichen prüfen
		For i = 1 To MAX_EDIT
			what = DATABASE.CheckSql(Me.txtEdit(i).Text, True) 'wegen '' Hochkommas verdoppeln
			Me.txtEdit(i).Text = what
		Next

		'eingegebene Werte prüfen
		For i = 1 To MAX_EDIT
			what = Me.txtEdit(i).Text
			If what = "" Then
				ELS5_FCT.BeepZ()
				Me.txtEdit(i).Focus()
				Exit Sub
			End If
		Next

		' From here every exit path sets the pointer back to 0, so the form never stays on the
		' wait cursor.
		Me.MousePointer = 11

		If CStr(Me.Tag) = "update" Then

			'Datensatz mit Formwerten updaten
			If Me.txtEdit.Item(1).Text = ar(2) Then 'keine Änderung: nichts zu speichern
				Me.MousePointer = 0
				cmdEsc_Click(cmdEsc, New System.EventArgs())
				Exit Sub
			End If

			cmd = USINGX.using1S("update # ", xtable)

			self = ""
			whay = ""
			' This is always true at this point because of the early exit above; whay keeps "old
			' -> new" for the log call.
			If Me.txtEdit.Item(1).Text <> ar(2) Then
				self = self & "Beschreibung='" & Me.txtEdit.Item(1).Text & "', "
				whay = USINGX.using2S("# -> #", ar(2), Me.txtEdit.Item(1).Text)
			End If
			self = self & "letzteaenderung_am=now(*), "
			self = self & USINGX.using1S("letzteaenderung_von='#'", ELS_5.bediener)

			what = USINGX.using1S("set #", self)
			' The key comes from the current Mandant, not from txtEdit(0), which is only displayed
			' in update mode.
			wherex = " where MandantNr=" & CStr(ELS_5.mandant.MandantNr)

			sql = cmd & what & wherex

			self = USINGX.using1I(ELS_5.LG(874), ELS_5.mandant.MandantNr)

			' On failure the form stays open with the normal cursor, so the user can edit and
			' press OK again.
			If DATABASE.SQL_ExecUpdateStatement(self, "", whay, sql, 0, isError, ELS_5.bediener, ELS_5.mandant.MandantNr, True) = False Then
				Me.MousePointer = 0
				Exit Sub
			End If

		Else

			'Datensatz in Tabelle mit Formwerten einfügen

			ino = ELS5_FCT.valI(Me.txtEdit.Item(0).Text, False) 'we need a number here
			cmd = CStr(ino)

			' Values follow the column order of ar: for number 4 and description X the list reads
			' 4, 'X', now(*), '<bediener>'.
			cmd = cmd & ", '" & Me.txtEdit.Item(1).Text & "', "
			cmd = cmd & "now(*), '" & ELS_5.bediener & "'"

			sql = USINGX.using2S("insert into # values(#)", xtable, cmd)

			whay = Me.txtEdit.Item(1).Text 'use description as what
			self = USINGX.using1I(ELS_5.LG(874), ino)

			If DATABASE.SQL_ExecInsertStatement(self, "", whay, sql, 0, isError, ELS_5.bediener, ino, True) = False Then
				Me.MousePointer = 0
				Exit Sub
			End If
		End If

		Me.MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK

	End Sub

	''' <summary>
	''' Re-entrancy flag: a second OK click while cmdOkX_Click is still running is ignored.
	''' </summary>
	Private bz As Boolean
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If Not bz Then
			bz = True
			cmdOkX_Click()
			bz = False
		End If
	End Sub

	Private Sub mandantF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Select Case eventArgs.KeyCode
				Case System.Windows.Forms.Keys.F1
					els5F.ShowHelpContextID(4510)
			End Select
		End If
	End Sub

	Private Sub mandantF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Enter
				' Enter is turned into Tab so that it moves to the next field instead of
				' triggering a button.
				System.Windows.Forms.SendKeys.SendWait("{Tab}")
				eventArgs.Handled = True
		End Select
	End Sub

	Private Sub mandantF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		'einlesen der MandantNr-Defaults (bei Insert)
		'einlesen des aktuellen Mandantensatzes (bei Update)

		Me.MousePointer = 11

		Me.Refresh()

		Dim fields(,) As String
		Dim selectx, wherex, groupx As String
		Dim records, fieldcount, maxcount, j As Integer
		Dim IsMissing As Boolean
		Dim isError As Boolean

		If CStr(Me.Tag) = "update" Then 'Daten einlesen

			Me.txtEdit.Item(0).Text = CStr(ELS_5.mandant.MandantNr)

			maxcount = 1
			fieldcount = 4
			' fields(1, 1..4) receives the single row; index 0 in both dimensions is left unused.
			ReDim fields(maxcount, fieldcount)

			selectx = "*"
			wherex = "where MandantNr=" & CStr(ELS_5.mandant.MandantNr)
			groupx = ""

			If ELS_5.ReadXRowsXFields(xtable, selectx, wherex, groupx, fieldcount, maxcount, fields, 100, records, IsMissing, 0, 0) = False Then
				fields = Nothing
				Me.MousePointer = 0
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If

			' The read succeeded but no row matched, so the dialog ends with Abort after a
			' message.
			If records = 0 Then
				fields = Nothing
				Me.MousePointer = 0

				ELS5_FCT.MsgBoxDbg(xtable & "." & USINGX.using1S(ELS_5.LG(876), Me.txtEdit.Item(0).Text), MsgBoxStyle.Exclamation, "")
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If

			'alten Satzteil puffern
			ReDim ar(4)
			For j = 1 To 4
				ar(j) = fields(1, j)
			Next j

			Erase fields

			Me.lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(3)) & vbCrLf & ar(4)
			Me.lblAction.Text = USINGX.using1I(ELS_5.LG(875), ELS_5.mandant.MandantNr)
		Else

			'MandantNr als neuen Primärschlüssel ermitteln
			wherex = " where MandantNr >0"

			' Counts rows with MandantNr greater than 0; on a read error the dialog ends with
			' Abort.
			records = ELS_5.Get_Count(xtable, wherex, 0, isError)

			If isError Then
				Me.MousePointer = 0
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If

			' Once the row count reaches MAX_MANDANT, no further insert is offered.
			If records >= ELS_5.MAX_MANDANT Then
				ELS5_FCT.MsgBox1(USINGX.using1I(ELS_5.LG(878), records) & vbCrLf & ELS_5.LG(879), MsgBoxStyle.Information, "")
				Me.MousePointer = 0
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If

			'neuer Primärschlüssel ist der Zeilenzähler
			Me.txtEdit.Item(0).Text = CStr(records + 1)

			ReDim ar(4)
			ar(1) = "" 'mandantNr
			ar(2) = "" 'beschreibung (bezeichnung)
			ar(3) = "" 'letzteaenderung_am
			ar(4) = "" 'letzteaenderung_von

			Me.lblAction.Text = ELS_5.LG(877) '"Neuen Datensatz anlegen"
			' Two rows of 25 dots stand in for the change time and the changer, which a new row
			' does not yet have.
			Me.lblLastChanged.Text = ELS5_FCT.StringS(".", 25) & vbCrLf & ELS5_FCT.StringS(".", 25)
		End If

		' Filled from the buffer in both modes, which leaves it empty when inserting.
		Me.txtEdit.Item(1).Text = ar(2)

		Me.MousePointer = 0

		ELS5_FCT.xSetFocus(Me.txtEdit.Item(1), False)
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub

	Private Sub mandantF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Guards against repeated Load events; Disposed resets the flag.
		If Not FormLoaded Then
			FormLoaded = True
			UnloadMode = CONSTS.UnloadModeEnum.ulLoading

			Me.CenterToParent()

			Me.Text = ELS_5.ELS5_INFO & ELS_5.LG(872)

			Me.Frame1.Text = ""
			Me.Frame2.Text = ""
			Me.lblAction.Text = ""

			Me.lblChanged.Text = ELS_5.LG(117) & " :" & vbCrLf & ELS_5.LG(118) & " :"
			Me.lblLastChanged.Text = ""

			Me.lblEdit.Item(0).Text = ELS_5.LG(873) '"MandantNr :"
			Me.lblEdit.Item(1).Text = ELS_5.LG(120) & " :" 'Bezeichnung

			Dim i As Short
			For i = 0 To MAX_EDIT
				Me.txtEdit.Item(i).Text = ""
			Next

			Me.txtEdit.Item(0).BackColor = System.Drawing.Color.FromArgb(255, 255, 192)

			' Shown and OK both read xtable, so they rely on Load having set it first.
			xtable = "quadalin.Mandanten"

			cmdOk.Text = ELS_5.LG(97) 'OK
			cmdEsc.Text = ELS_5.LG(10) 'ESC
			cmdOk.Tag = "ok"

		End If
	End Sub

	''' <summary>
	''' Clears the fields and erases ar, so a reused instance is filled again only through Shown.
	''' </summary>
	Private Sub mandantF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Me.lblAction.Text = ""
		Me.lblLastChanged.Text = ""

		Dim i As Short
		For i = 0 To MAX_EDIT
			Me.txtEdit.Item(i).Text = ""
		Next

		Erase ar

	End Sub

	Private Sub mandantF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
End Class
