' Edits one time-zone record, which holds a description and 42 HHMM boxes laid out as 7 rows of
' three from/to pairs. The record is read from quadalin.Zeitzonen when Tag is "update", and a new
' row is inserted otherwise. Load creates the label and box control arrays and their tab order,
' and Shown fills them from the table. OK runs CheckIntervals, which validates the boxes and packs
' them into ZeitenString and ZeitenString2; cmdOkX_Click then writes the SQL, refreshes the lists
' on els5F and sends an online command. The caller sets ZZoneNr and Tag before showing the form,
' and UnloadMode decides how FormClosing resets the form and whether it schedules Unload.
Option Strict Off
Option Explicit On

Friend Class zeitzoneF
	Inherits System.Windows.Forms.Form

	'****************************************
	'*** FESTE KONSTANTEN                 ***
	'****************************************

	Const N4 As String = "0000"
	'MAX_TABLE_FIELDS - ZeitzonenNr,Beschreibung,ZeitenString,ZeitenString2,letzteaenderung_am,letzteaenderung_von,fingerprint
	Const MAX_TABLE_FIELDS As Integer = 7
	''' <summary>
	''' MAX_EDIT is the highest txtEdit index; index 0 holds the zone number and index 1 the
	''' description, and the OK checks cover only 1 to MAX_EDIT.
	''' </summary>
	Const MAX_EDIT As Short = 1

	''' <summary>
	''' Ticks once, 40 ms after StartUnloadTimer, so that Unload runs outside the FormClosing
	''' handler.
	''' </summary>
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

	''' <summary>
	''' Never filled for an insert; on update cmdOkX_Click compares ar(2) and ar(3) with the edited
	''' values to find what changed.
	''' </summary>
	Private ar() As String ' zum Setzen der Textboxen
	''' <summary>
	''' Indexes 1 to 42 hold each box as four characters after CheckIntervals, with an empty box
	''' stored as "0000"; index 0 is not used.
	''' </summary>
	Private xIntv(42) As String ' veraenderte Werte im Formular
	Private xtable As String
	''' <summary>
	''' Box n occupies characters 4n-3 to 4n, so box 1 is at 1-4 and box 42 at 165-168.
	''' </summary>
	Private ZeitenString As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(168) ' bzw 7*24
	''' <summary>
	''' Built by CheckIntervals as four copies of ZeitenString characters 145-168, which are the 24
	''' characters of the last row (boxes 37-42).
	''' </summary>
	Private ZeitenString2 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(96)
	''' <summary>
	''' Shown sets ulUser, the buttons set ulOk or ulCancel, and StartUnloadTimer and Unload set
	''' ulUnload. FormClosing schedules Unload only for ulUser and skips everything for ulUnload.
	''' </summary>
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	Private ZeitzonenNr As Integer
	''' <summary>
	''' Holds the index plus one of the box last clicked, so 0 means no click is pending; intv_Enter
	''' uses it to skip the copy-from-above when a box is entered by mouse.
	''' </summary>
	Private txtIntvMouseDown As Integer
	Private FormMousePtr As Integer

	''' <summary>
	''' Maps 0, 11 and 13 to the default, wait and app-starting cursors; any other value raises
	''' error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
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
	''' Set by the caller before the form is shown. Shown uses it to read the row, and the OK path
	''' uses it as the key and list id.
	''' </summary>
	Property ZZoneNr() As Integer
		Get
			ZZoneNr = ZeitzonenNr
		End Get
		Set(ByVal NewZZoneNr As Integer)
			ZeitzonenNr = NewZZoneNr
		End Set
	End Property

	''' <summary>
	''' Returns 0 when all 42 boxes pass; otherwise it returns the index of the box to focus and
	''' puts the message text in info. Each box is normalised into xIntv and written to ZeitenString
	''' as the loop passes it. A row's cross checks run when its sixth box is reached.
	''' </summary>
	Private Function CheckIntervals(ByRef info As String) As Short

		CheckIntervals = 0 ' => ok

		Dim ZoIntv As Short

		For ZoIntv = 1 To 42

			Select Case Len(Trim(intv(ZoIntv).Text))

				Case 0

					xIntv(ZoIntv) = N4

				' Partial entries such as "8" or "080" are rejected rather than padded.
				Case 1, 2, 3

					info = LG(104)
					CheckIntervals = ZoIntv
					Exit Function

				Case Else

					xIntv(ZoIntv) = str0S(intv(ZoIntv).Text, 4)

			End Select

			' When a to box has a value and its from box is empty, the from box text becomes
			' "0000", so "" - "1200" is taken as 0000-1200.
			If (ZoIntv Mod 2) = 0 Then

				If xIntv(ZoIntv) <> N4 Then

					If xIntv(ZoIntv - 1) = N4 Then intv(ZoIntv - 1).Text = N4

				End If

			End If

			Const hhMax As Short = 23

			Dim Std As Double
			Dim Min As Double

			Std = Val(Microsoft.VisualBasic.Strings.Left(xIntv(ZoIntv), 2))

			If Std < 0 Or Std > hhMax Then

				info = LG(105)

				CheckIntervals = ZoIntv

				Exit Function

			End If

			' Only quarter hours are accepted, plus minute 59 in a to box whose hour is 23, so
			' "2359" can end a window at midnight. A to box of "1259", or a from box of "2359",
			' returns LG(1820).
			Min = Val(Microsoft.VisualBasic.Strings.Right(xIntv(ZoIntv), 2))

			If (Min = 0 Or Min = 15 Or Min = 30 Or Min = 45) Then
				'OK
			Else

				If Min = 59 Then

					If ZoIntv Mod 2 = 0 Then

						If Val(Microsoft.VisualBasic.Strings.Left(xIntv(ZoIntv), 2)) <> 23 Then

							info = LG(1820)

							CheckIntervals = ZoIntv

							Exit Function

						End If

					Else

						info = LG(1820)

						CheckIntervals = ZoIntv

						Exit Function

					End If

				Else

					info = LG(1820)

					CheckIntervals = ZoIntv

					Exit Function

				End If

			End If

			' jetzt gueltige Uhrzeit

			Const mmIntervall As Short = 6

			' Runs once per row, at boxes 6, 12 … 42. Pair 1 is ZoIntv-5/-4, pair 2 is -3/-2 and
			' pair 3 is -1/0, and all values are compared as HHMM numbers whatever the variable
			' names say.
			If (ZoIntv Mod mmIntervall) = 0 Then

				Dim xResult As Short

				xResult = 0

				Dim xVonHH, xVonMM, xBisHH, xBisMM As Integer

				xVonHH = valI(xIntv(ZoIntv - 5), False)

				xVonMM = valI(xIntv(ZoIntv - 4), False)

				xBisHH = valI(xIntv(ZoIntv - 3), False)

				xBisMM = valI(xIntv(ZoIntv - 2), False)

				Dim minutesOfDay1, minutesOfDay2 As Integer

				minutesOfDay1 = valI(xIntv(ZoIntv - 1), False)
				minutesOfDay2 = valI(xIntv(ZoIntv), False)

				Dim vonIsNull, bisIsNull, isNull As Boolean

				vonIsNull = ((xVonHH = 0) And (xVonMM = 0))

				bisIsNull = ((xBisHH = 0) And (xBisMM = 0))

				isNull = ((minutesOfDay1 = 0) And (minutesOfDay2 = 0))

				' An empty first pair combined with any later box set is an error; xResult is the
				' box offset within the row, from 3 to 6.
				If (vonIsNull = True) Then

					If (xBisHH <> 0) Then

						xResult = 3

					End If

					If xResult = 0 Then

						If (xBisMM <> 0) Then xResult = 4

					End If

					If xResult = 0 Then

						If (minutesOfDay1 <> 0) Then xResult = 5

					End If

					If xResult = 0 Then

						If (minutesOfDay2 <> 0) Then xResult = 6

					End If

					info = LG(107)

				End If

				' When pair 2 is empty, pair 3 must be empty as well.
				If (xResult = 0) Then

					If (bisIsNull = True) Then

						If (minutesOfDay1 <> 0) Then xResult = 5

						If xResult = 0 Then

							If (minutesOfDay2 <> 0) Then xResult = 6

						End If

						info = LG(108)

					End If

				End If

				' Each filled pair must end after it starts; if several fail, the last one's
				' offset wins. For example, row 1 with 0800-0700 gives offset 2.
				If (xResult = 0) Then

					If vonIsNull = False Then

						If xVonMM <= xVonHH Then xResult = 2

					End If

					If bisIsNull = False Then

						If xBisMM <= xBisHH Then xResult = 4

					End If

					If isNull = False Then

						If minutesOfDay2 <= minutesOfDay1 Then xResult = 6

					End If

					info = LG(109)

				End If

				' Pairs must follow one another: pair 2 must start after pair 1 ends, and pair 3
				' after pair 2 ends.
				If (xResult = 0) Then

					If xBisHH <= xVonMM Then

						If bisIsNull = False Then

							xResult = 3

						End If

					End If

					If minutesOfDay1 <= xBisMM Then

						If isNull = False Then

							xResult = 5

						End If

					End If

					info = LG(110)

				End If

				If xResult <> 0 Then

					' Turns the row offset into a box index; in row 2 (ZoIntv 12), offset 4
					' returns box 10.
					CheckIntervals = xResult + (ZoIntv - mmIntervall)

					Exit Function

				End If

			End If

			' Written after the row check, so the sixth box of a failing row is not stored.
			Mid(ZeitenString.Value, (ZoIntv * 4) - 3, 4) = xIntv(ZoIntv)

		Next ZoIntv


		Mid(ZeitenString2.Value, 1, 24) = Mid(ZeitenString.Value, 145, 24)

		Mid(ZeitenString2.Value, 25, 24) = Mid(ZeitenString.Value, 145, 24)

		Mid(ZeitenString2.Value, 49, 24) = Mid(ZeitenString.Value, 145, 24)

		Mid(ZeitenString2.Value, 73, 24) = Mid(ZeitenString.Value, 145, 24)

	End Function

	''' <summary>
	''' Empties all 42 boxes; row*6 + col runs from 1 to 42.
	''' </summary>
	Private Sub cmdDelIntv_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelIntv.Click
		Dim col, row As Integer

		For row = 0 To 6

			For col = 1 To 6

				Dim index As Short

				index = CType(row * 6 + col, Short)

				intv(index).Text = ""

			Next col

		Next row

		xSetFocus(intv(1), False)

	End Sub

	Private Sub cmdEsc_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		' Setting ulCancel keeps FormClosing from starting the unload timer.
		Tag = "cancel"

		UnloadMode = UnloadModeEnum.ulCancel

	End Sub

	Private Sub cmdIOZuo_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdIOZuo.Click

	End Sub

	Private Sub cmdOk_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		' Static, so the flag persists between clicks and a second click during cmdOkX_Click
		' returns at once.
		Static CmdBusy As Boolean 'SPERREN WG. DOPPELKLICK
		If CmdBusy = True Then Exit Sub
		CmdBusy = True
		cmdOkX_Click()
		CmdBusy = False
	End Sub

	Private Sub cmdOkX_Click()
		Dim li As System.Windows.Forms.ListViewItem
		Dim x, s As String
		Dim commit As Integer
		Dim save As String
		Dim DREWPROG As String

		Dim sqlStmt1, sqlStmt, info As String

		Dim cnt As Short

		Dim xNewTimebits As Boolean
		Dim Changed As Boolean
		Dim valid As Boolean

		x = ""

		' With MAX_EDIT = 1, only the description is trimmed and required; if it is empty, the
		' form beeps and focuses it.
		For cnt = 1 To MAX_EDIT

			x = Trim(txtEdit(cnt).Text)

			txtEdit(cnt).Text = x

		Next cnt

		For cnt = 1 To MAX_EDIT

			x = txtEdit(cnt).Text

			If x = "" Then

				BeepZ()

				txtEdit(cnt).Focus()

				Exit Sub

			End If

		Next cnt

		' x is reused here to receive the error text.
		cnt = CheckIntervals(x)

		If cnt Then

			MsgBox1(x, MsgBoxStyle.Information, "")

			txtIntvMouseDown = 0

			' Clearing the click flag lets intv_Enter run its copy-from-above if the focused box
			' is empty.
			xSetFocus(intv(cnt), False)

			Exit Sub

		End If

		commit = 0

		MousePointer = 11

		' Tag "update" edits the row read in Shown; any other value inserts a new row keyed by
		' ZeitzonenNr.
		If CStr(Tag) = "update" Then

			Dim updName As Boolean

			' Only the name and ZeitenString are compared with the loaded values. ZeitenString2 is
			' derived from ZeitenString, so it is written whenever ZeitenString changes.
			updName = (txtEdit(1).Text <> ar(2))

			xNewTimebits = (ZeitenString.Value <> ar(3))

			Changed = updName Or xNewTimebits

			' If nothing was edited, the dialog ends as a cancel without touching the database.
			If Changed = False Then

				MousePointer = 0

				Tag = "cancel"

				DialogResult = System.Windows.Forms.DialogResult.Cancel

				Exit Sub

			End If

			sqlStmt1 = using1S("update # ", xtable)

			sqlStmt = ""

			' save collects a readable change text, starting with the zone number and adding old
			' -> new name or the times note; it is passed along with the statement.
			save = ar(1) & " : "

			If updName Then

				sqlStmt = sqlStmt & "Beschreibung='" & CheckSql(txtEdit(1).Text, True) & "', "

				save = AddByComma(save, using2S("# -> #", ar(2), txtEdit(1).Text))

			End If

			If xNewTimebits Then

				sqlStmt = sqlStmt & "ZeitenString='" & ZeitenString.Value & "', "

				sqlStmt = sqlStmt & "ZeitenString2='" & ZeitenString2.Value & "', "

				save = AddByComma(save, LG(111))

			End If

			sqlStmt = sqlStmt & "letzteaenderung_am=now(*), "

			sqlStmt = sqlStmt & using1S("letzteaenderung_von='#'", CheckSql(bediener, True))

			' The key comes from txtEdit(0), which Shown filled with ZeitzonenNr.
			info = using2S("set # where ZeitzonenNr=#", sqlStmt, txtEdit(0).Text)

			sqlStmt = sqlStmt1 & info

			If SQL_ExecUpdateStatement(TBL_ZEITZONE, "", save, sqlStmt, 0, valid, bediener, commit, True) = False Then

				MousePointer = 0

				Exit Sub

			End If

			If updName Then

				' The selected item in els5F.lv1 is renamed only if its Name is this zone's
				' "tvlv-zzone_<nr>" key.
				li = els5F.lv1.SelectedItem

				s = "tvlv-zzone_" & CStr(ZeitzonenNr)

				If li.Name = s Then

					li.Text = txtEdit(1).Text

				End If

				li = Nothing

			End If

			Get_Zeitzonen_lv12(els5F.lv1, els5F.lv2, ZeitzonenNr, True)

			If xNewTimebits Then

				Dim drews As Integer

				Dim drewsErr As Boolean

				' Counts the distinct StammNr in quadalin.Device_Rechte that use this zone; if
				' there are any, a message names the zone and the count. A read error leaves the
				' form open.
				drews = Get_Result("quadalin.Device_Rechte", "count(distinct StammNr)", "where ZeitzonenNr=" & ZeitzonenNr, drewsErr)

				If drewsErr Then

					MousePointer = 0

					Exit Sub

				End If

				If drews > 0 Then

					If drews = 1 Then

						DREWPROG = using1I(LG(1848), ZeitzonenNr)

					Else

						DREWPROG = using2I(LG(1849), ZeitzonenNr, drews)

					End If

					DREWPROG = DREWPROG & vbNewLine & vbNewLine

					If PRO_TRSMODE_INTELLIGENT = True Then

						DREWPROG = DREWPROG & using1S(LG(1847), LG(1008) & "/" & LG(67))

					Else

						DREWPROG = DREWPROG & using1S(LG(1847), LG(67))

					End If

					MsgBox1(DREWPROG, MsgBoxStyle.Information, "")

				End If

			End If

		Else ' insert

			' A new zone always counts as having changed times, so the online command below is
			' sent.
			xNewTimebits = True

			' Values follow the column order number, description, both time strings, change time
			' and operator; the last value is commit, which is still 0 at this point.
			sqlStmt = ZeitzonenNr & ","

			sqlStmt = sqlStmt & AddHk(CheckSql(txtEdit(1).Text, True)) & ","

			sqlStmt = sqlStmt & AddHk(ZeitenString.Value) & ","

			sqlStmt = sqlStmt & AddHk(ZeitenString2.Value) & ","

			sqlStmt = sqlStmt & "now(*),"

			sqlStmt = sqlStmt & AddHk(CheckSql(bediener, True)) & ","

			sqlStmt = sqlStmt & commit

			info = using2S("insert into # values(#)", xtable, sqlStmt)

			save = Format2(txtEdit(0).Text, txtEdit(1).Text)

			If SQL_ExecInsertStatement(TBL_ZEITZONE, "", save, info, 0, valid, bediener, commit, True) = False Then

				MousePointer = 0

				Exit Sub

			End If

			Get_Zeitzonen_lv12(els5F.lv1, els5F.lv2, ZeitzonenNr, True)

		End If

		' Sent after an insert, or after an update that changed the times, with the zone number as
		' text.
		If xNewTimebits Then Send_OnlineCmd("ZE", 0, 0, CStr(ZeitzonenNr), True, 0, False)

		MousePointer = 0

		' Setting ulOk keeps FormClosing from starting the unload timer.
		UnloadMode = UnloadModeEnum.ulOk

		DialogResult = System.Windows.Forms.DialogResult.OK

	End Sub

	Private Sub zeitzoneF_KeyPress(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Integer = Asc(e.KeyChar)
		Select Case KeyAscii

			Case 13

				' Makes Enter move on like Tab; e.Handled keeps the Enter character itself from
				' being processed further.
				SendKeys.SendWait("{Tab}")

				e.Handled = True

		End Select
	End Sub

	''' <summary>
	''' Draws a short dark green dash just right of each from box, using the same 40/56 pixel steps
	''' as Load.
	''' </summary>
	Private Sub DrawLines()
		Dim row As Integer
		Dim Y As Integer
		Dim XStart As Integer
		Dim col As Integer

		For row = 0 To 6

			Y = intv(0).Top + (20 * row)

			XStart = intv(0).Left

			For col = 1 To 6

				Select Case col

					Case 1, 3, 5

						XStart = XStart + 40

						Dim g As System.Drawing.Graphics = Me.CreateGraphics()
						g.DrawLine(System.Drawing.Pens.DarkGreen, XStart - 6, Y + 9, XStart - 2, Y + 9)
						g.Dispose()

					Case Else

						XStart = XStart + 56

				End Select

			Next col

		Next row

	End Sub

	Private Sub zeitzoneF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		If e.Shift = 0 And e.Control = 0 And e.Alt = 0 Then

			Select Case e.KeyCode

				Case System.Windows.Forms.Keys.F1

					' F1 with no modifier keys opens help context 4110.
					els5F.ShowHelpContextID(4110)

			End Select

		End If
	End Sub

	Private Sub zeitzoneF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim xH, xL As Integer
		Dim s As String
		Dim row As Short
		Dim col As Short
		Dim index As Short

		' Guards against running Load twice; Disposed clears the flag.
		If zeitzoneF_loaded Then Exit Sub

		zeitzoneF_loaded = True

		UnloadMode = UnloadModeEnum.ulLoading

		CenterToParent()

		' Text und Labels setzen
		Text = ELS5_INFO & LG(116)

		Frame1.Text = ""
		Frame2.Text = ""

		lblAction.Text = ""

		lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"

		lblLastChanged.Text = ""

		lblEdit(0).Text = LG(119) & " :"

		lblEdit(1).Text = LG(120) & " :"

		lblInterval.Text = LG(121)

		s = LG(122) & vbNewLine

		s = s & LG(123) & vbNewLine

		s = s & LG(124) & vbNewLine

		s = s & LG(1820)

		lblInfo.Text = s

		' *** EDITFELDER ***

		For col = 0 To MAX_EDIT

			txtEdit(col).Text = ""

		Next col

		' Creates lblTag(2) to lblTag(7) stacked 20 pixels apart under lblTag(1); the last label
		' is made twice as tall because it receives a joined text.
		For col = 2 To MAX_TABLE_FIELDS

			lblTag.Load(col)

			xH = lblTag(col - 1).Top + 20

			lblTag(col).Top = xH

			If col = MAX_TABLE_FIELDS Then lblTag(col).Height = lblTag(col - 1).Height * 2

			lblTag(col).Visible = True

		Next col

		lblTag(0).Text = LG(125)

		lblTag(1).Text = LG(126)

		lblTag(2).Text = LG(127)

		lblTag(3).Text = LG(128)

		lblTag(4).Text = LG(129)

		lblTag(5).Text = LG(130)

		lblTag(6).Text = LG(131)

		s = LG(132) & ", " & LG(133)

		If PentagonOnly = False Then s = s & ", " & LG(1224) & Space(3)

		lblTag(7).Text = s

		' Creates intv(1) to intv(42) as 7 rows spaced 20 pixels apart. After a from box (col 1,
		' 3, 5) the next box starts 40 pixels to the right, and after a to box 56 pixels.
		For row = 0 To 6

			xH = intv(0).Top + (20 * row)

			xL = intv(0).Left

			For col = 1 To 6

				index = (row * 6) + CType(col, Short)

				intv.Load(index)

				intv(index).Top = xH

				intv(index).Left = xL

				intv(index).Visible = True

				Select Case col

					Case 1, 3, 5

						xL = xL + 40

					Case Else

						xL = xL + 56

				End Select

			Next col

		Next row

		' Tab order runs down the columns one pair at a time: boxes 1, 2, 7, 8 … 37, 38, then 3,
		' 4, 9, 10 …, then the third pairs. Tab therefore walks one pair through all seven rows
		' before moving to the next pair.
		xH = intv(0).TabIndex + 1

		For row = 0 To 6

			For col = 1 To 2

				index = (row * 6) + CType(col, Short)

				intv(index).TabIndex = xH

				xH = xH + 1

			Next col

		Next row

		For row = 0 To 6

			For col = 3 To 4

				index = (row * 6) + CType(col, Short)

				intv(index).TabIndex = xH

				xH = xH + 1

			Next col

		Next row

		For row = 0 To 6

			For col = 5 To 6

				index = (row * 6) + CType(col, Short)

				intv(index).TabIndex = xH

				xH = xH + 1

			Next col

		Next row

		' *** KONSTANTEN ***

		xtable = "quadalin.Zeitzonen"

		cmdDelIntv.Text = LG(341)

		cmdOk.Text = LG(97)

		cmdEsc.Text = LG(10)

		' *** ZUSTAND ***

		cmdIOZuo.Visible = False

		cmdOk.Tag = "ok"

	End Sub

	Private Sub zeitzoneF_Shown(ByVal Sender As System.Object, ByVal e As System.EventArgs)
		' Reads the zone into ar (1 number, 2 name, 3 ZeitenString, 4 ZeitenString2, 5 changed at,
		' 6 changed by) and spreads ZeitenString over the 42 intv boxes, the reverse of CheckIntervals.
		Dim fields(,) As String
		Dim records, j As Integer
		ReDim ar(MAX_TABLE_FIELDS)
		txtEdit(0).Text = CStr(ZeitzonenNr)
		If CStr(Tag) = "update" Then
			ReDim fields(1, 6)
			' Field j of the single row lands in fields(1, j); a failed read or a missing row ends
			' the dialog with Abort.
			If Not ReadXRowsXFields(xtable, "ZeitzonenNr,Beschreibung,ZeitenString,ZeitenString2,letzteaenderung_am,letzteaenderung_von", "where ZeitzonenNr=" & ZeitzonenNr, "", 6, 1, fields, 100, records) OrElse records = 0 Then
				DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If
			For j = 1 To 6
				ar(j) = fields(1, j)
			Next j
			lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(5)) & vbNewLine & ar(6)
			For j = 1 To 42
				intv(j).Text = Mid(ar(3), (j * 4) - 3, 4)
			Next j
			' A window stored as 0000-0000 was left empty.
			For j = 1 To 41 Step 2
				If intv(j).Text = N4 And intv(j + 1).Text = N4 Then intv(j).Text = "" : intv(j + 1).Text = ""
			Next j
		End If
		' For an insert ar(2) was never set, so the name box starts empty.
		txtEdit(1).Text = ar(2)
		xSetFocus(txtEdit(1), False)
		UnloadMode = UnloadModeEnum.ulUser
	End Sub

	Private Sub zeitzoneF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

		' Unload has already removed the loaded intv elements; nothing is left to reset.
		If UnloadMode = UnloadModeEnum.ulUnload Then Exit Sub

		' *** LABELS ***

		lblAction.Text = ""

		lblLastChanged.Text = ""

		Dim ro As Integer

		' If the name box carries this back colour, the name box, the 42 boxes and the buttons are
		' enabled again and recoloured to &HF0FFFF.
		If ColorTranslator.ToOle(txtEdit(1).BackColor) = 12648447 Then

			txtEdit(1).Enabled = True

			txtEdit(1).BackColor = ColorTranslator.FromOle(&HF0FFFF)

			For ro = 1 To 42

				intv(ro).Enabled = True

				intv(ro).BackColor = ColorTranslator.FromOle(&HF0FFFF)

			Next ro

			cmdDelIntv.Enabled = True

			cmdOk.Enabled = True

			cmdOk.Tag = "ok"

		End If

		' *** TEXTBOXEN ***

		For ro = 0 To MAX_EDIT

			txtEdit(ro).Text = ""

		Next ro

		For ro = 1 To 42

			intv(ro).Text = ""

		Next ro

		' *** VARIABLEN ***

		txtIntvMouseDown = 0

		ar = Nothing

		' After a user close, the timer runs Unload once this handler has returned, so the loaded
		' control elements are removed.
		If UnloadMode = UnloadModeEnum.ulUser Then StartUnloadTimer()

	End Sub

	Private Sub zeitzoneF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		zeitzoneF_loaded = False
	End Sub


	''' <summary>
	''' Entering an empty box from the keyboard copies the box above it (index-6), so tabbing down a
	''' column repeats the previous row's time; entering by mouse click skips the copy.
	''' </summary>
	Private Sub intv_Enter(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles intv.Enter
		Dim Index As Short = intv.GetIndex(Sender)

		If txtIntvMouseDown Then

			txtIntvMouseDown = 0

			Exit Sub

		End If

		If intv(Index).Text = "" Then

			' Row 1 has no box above it.
			If Index > 6 Then

				intv(Index).Text = intv(Index - 6).Text

			End If

		End If

	End Sub

	Private Sub intv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles intv.KeyPress
		Dim KeyAscii As Integer = Asc(e.KeyChar)

		Select Case KeyAscii

			' Only backspace and digits get through; any other key beeps.
			Case 8, 48 To 57
			Case Else

				e.Handled = True

				BeepZ()

		End Select
	End Sub


	Private Sub intv_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles intv.KeyUp
		Dim Index As Short = intv.GetIndex(sender)

		If e.Shift = 0 And e.Control = 0 And e.Alt = 0 Then

			Select Case e.KeyCode

				Case System.Windows.Forms.Keys.D0 To System.Windows.Forms.Keys.D9

					' Four digits above 2359, such as 2400, are reset to 2359 with a message and
					' then selected.
					If Len(intv(Index).Text) = 4 Then

						If Val(intv(Index).Text) > 2359 Then

							MsgBox1(LG(134), MsgBoxStyle.Information, "")

							intv(Index).Text = "2359"

							SetSelTxt(intv(Index))

						End If

					End If

			End Select

		End If
	End Sub



	Private Sub intv_Leave(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles intv.Leave
		Dim Index As Short = intv.GetIndex(Sender)

		If txtIntvMouseDown > 0 Then

			' The click flag is cleared only when leaving the box that was clicked.
			If txtIntvMouseDown = Index + 1 Then

				txtIntvMouseDown = 0

			End If

		End If

	End Sub

	Private Sub intv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles intv.MouseDown
		Dim Index As Short = intv.GetIndex(sender)
		' Stored plus one so that box 0 can be told apart from "no click".
		txtIntvMouseDown = Index + 1
	End Sub

	Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter

		' The number box is not edited: focus moves on to the name box, or to Cancel when the name
		' box is disabled.
		Select Case txtEdit.GetIndex(sender)

			Case 0

				If _txtEdit_1.Enabled Then

					xSetFocus(_txtEdit_1, False)

				Else

					xSetFocus(cmdEsc, False)

				End If

		End Select

	End Sub


	Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
		' Disabled first so that Unload runs only once.
		UnloadTimer.Enabled = False
		Unload()
	End Sub

	'**************************************************
	' Timer für Unload starten
	'**************************************************
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		' Set before the tick, so the FormClosing raised by Unload's Close skips its reset.
		UnloadMode = UnloadModeEnum.ulUnload
	End Sub

	Public Sub Unload()
		Dim i As Short

		' Elements are removed only while the form is marked loaded, in reverse order of their
		' creation.
		If zeitzoneF_loaded Then

			' Falls Arrays entladen werden muessen
			For i = MAX_TABLE_FIELDS To 2 Step -1

				lblTag.Unload(i)

			Next i

			For i = 42 To 1 Step -1

				intv.Unload(i)

			Next i

		End If

		Me.Tag = "" ' => Modul fuer Speicherung geschlossen

		UnloadMode = UnloadModeEnum.ulUnload

		Close()

	End Sub
End Class
