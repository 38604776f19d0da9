' A dialog for granting temporary access rights: the user picks one or more persons, one or more
' devices, one time zone and a from/to period, and each person–device pair gets one row in
' quadalin.Device_TempRechte. Set_StammTyp is meant to be called before the form loads, because
' Load builds the list headers from the stored Feld texts and uses StammTypDesc to decide whether
' persons can be listed at all. The first Activated event fills the three lists from the database.
' cmdOk_Click then checks the inputs and the pair compatibility, checks for overlaps, inserts the
' rows and commits. The MousePointer property is the shared busy flag: any value other than 0
' makes Esc, Ok and closing refuse to act.
Imports galrarel.ctrl_txt
Imports tmprecht5.STDX
Imports tmprecht5.USINGX

Partial Friend Class rechtselF
	''' <summary>
	''' Search forms for lvStamms, lvDevices and lvZeitzonen, one each; they are created by Find_lv
	''' and released in Unload.
	''' </summary>
	Dim f1 As findlvF
	Dim f2 As findlvF
	Dim f3 As findlvF
	
	''' <summary>
	''' Set by Set_StammTyp; when it is empty at Load, StammTypNr is forced to -1 and no persons are
	''' listed.
	''' </summary>
	Private StammTypDesc As String
	''' <summary>
	''' Used as column header texts for the three free fields in lvStamms, so they must be set
	''' before Load runs.
	''' </summary>
	Private Feld1 As String
	Private Feld2 As String
	Private Feld3 As String
	Private StammTypNr As Integer
	
	''' <summary>
	''' Backing store for MousePointer; a nonzero value means an operation is running and other
	''' handlers refuse to act.
	''' </summary>
	Private FrmMousePtr As Integer
	''' <summary>
	''' Makes the Activated handler fill the lists only once per load; Unload clears it again.
	''' </summary>
	Private ActivateDone As Boolean
	''' <summary>
	''' Maps the cursor codes 0, 11 and 13 to the default, wait and app-starting cursors; any other
	''' value raises run-time error 5.
	''' </summary>
	Private Property MousePointer As Integer
		Get 
			MousePointer = FrmMousePtr
		End Get
		Set (ByVal Value As Integer)
			FrmMousePtr = Value
			Select Case FrmMousePtr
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
	''' Stores the person type and its description, then looks up the free-field labels in
	''' quadalin.Stamm_Typen. The type number is zero-padded to two digits, so 7 becomes the filter
	''' where StammTyp='07'.
	''' </summary>
	Public Sub Set_StammTyp(ByVal StammTypNrX As Integer, ByVal StammTypDescX As String)
		Dim found As Boolean
		StammTypNr = StammTypNrX
		StammTypDesc = StammTypDescX
		Dim stammTyp As String = str0(StammTypNr, 2)
		Dim where As String = using1S("where StammTyp='#'", stammTyp)

		Feld1 = Get_Field("quadalin.Stamm_Typen", "Feld1", where, found)
		If found Then
		Else
			Feld2 = Get_Field("quadalin.Stamm_Typen", "Feld2", where, found)
			If found Then
			Else
				Feld3 = Get_Field("quadalin.Stamm_Typen", "Feld3", where, found)
				If found Then
				Else
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Shows the current selection in the status bar as persons --&gt; devices --&gt; time zone,
	''' built from the selected items of each list. Every list's click event calls it.
	''' </summary>
	Private Sub Display_Info()
		Dim stammList As String = lvStamms.SelectedItemsString(3, ",")
		Dim deviceList As String = lvDevices.SelectedItemsString(3, ",")
		Dim zzList As String = lvZeitzonen.SelectedItemsString(1, "")
		stb2.Items(0).Text = stammList & " --> " & deviceList & " --> " & zzList
	End Sub

	''' <summary>
	''' Returns True only when no existing temporary right for this person and device touches the
	''' requested period. The first query counts records whose start or end lies inside the new
	''' period. Only when that finds none does a second query count records that enclose it.
	''' Example: an existing 10:00–12:00 right clashes with a new 09:00–13:00 because 10:00 lies in
	''' the range. It also clashes with 10:30–11:30, because 10:00 &lt;= 10:30 and 12:00 &gt;=
	''' 11:30. On any clash the function returns False and puts the clashing periods into GuVonBis.
	''' </summary>
	Private Function Check_TempRechtOk(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal GuVon As String, ByVal GuBis As String, ByRef GuVonBis As String, ByRef DbError As Boolean) As Boolean

		Dim ii As Integer
		Dim kk As Integer
		Dim cc As Integer
		Dim xColNames As String
		Dim where As String
		Dim DatArr(,) As String
		Dim LastRec As Integer
		Dim limit_is_reached As Boolean
		Dim table As String = "quadalin.Device_TempRechte"
		xColNames = "Gueltig_von,Gueltig_bis"
		where = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
		where = where & using2S(") and ((Gueltig_von between # and #)", Convert_DateTime(GuVon), Convert_DateTime(GuBis))
		where = where & using2S(" or (Gueltig_bis between # and #))", Convert_DateTime(GuVon), Convert_DateTime(GuBis))
		Dim Orderby As String = ""
		cc = Get_Count(table, where, 0, DbError)
		If cc = 0 Then
			where = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
			where = where & using1S(") and ((Gueltig_von <= #)", Convert_DateTime(GuVon))
			where = where & using1S(" and (Gueltig_bis >= #))", Convert_DateTime(GuBis))
			cc = Get_Count(table, where, 0, DbError)
			If cc = 0 Then
				Check_TempRechtOk = True
				Exit Function
			End If
		End If
		' Reads the clashing rows with whichever where clause produced the nonzero count. Rows are
		' 1-based, with column 1 holding Gueltig_von and column 2 holding Gueltig_bis.
		kk = 2
		ReDim DatArr(cc, kk)
		' A failed read sets DbError and returns False, which is the function's default result.
		If Not ReadXRowsXFields(table, xColNames, where, Orderby, kk, cc, DatArr, 0, LastRec, limit_is_reached) Then
			Erase DatArr
			DbError = True
			Exit Function
		End If
		' Builds a comma-separated list such as "from ... to, from ... to" for the error message
		' in cmdOk_Click.
		Dim OverlapList As String = ""
		For ii = 1 To LastRec
			If (ii = 1) Then
				OverlapList = DateTimeDbToGr(DatArr(ii, 1)) & " ... " & DateTimeDbToGr(DatArr(ii, 2))
			Else
				OverlapList = OverlapList & ", " & DateTimeDbToGr(DatArr(ii, 1)) & " ... " & DateTimeDbToGr(DatArr(ii, 2))
			End If
		Next ii
		Erase DatArr
		GuVonBis = OverlapList
	End Function
		
	''' <summary>
	''' Looks for a temporary right for this pair that is valid at the database's current time. It
	''' returns True only when one exists and its ZeitzonenNrZuvor field is not empty; in that case
	''' the stored previous time zone goes out through ZeitzonenNrXX. A database error or a missing
	''' or empty field returns False.
	''' </summary>
	Private Function Check_TempRechtNowDone(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef ZeitzonenNrXX As Integer, ByRef DbError As Boolean) As Boolean
		Dim where As String
		Dim ZeitzonenNrZuvor As String

		Dim ZeitzonenNrStr As String
		Dim table As String = "quadalin.Device_TempRechte"
		ZeitzonenNrZuvor = "ZeitzonenNrZuvor"

		where = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
		where = where & ") and ((Gueltig_von <= now(*))"
		where = where & " and (Gueltig_bis >= now(*)))"
		ZeitzonenNrStr = Get_Field(table, ZeitzonenNrZuvor, where, DbError)
		If DbError Then
			Exit Function
		End If
		If (ZeitzonenNrStr = "") Then
			Exit Function
		End If
		ZeitzonenNrXX = valI(ZeitzonenNrStr)
		Check_TempRechtNowDone = True
	End Function
		
	''' <summary>
	''' Fills lvStamms with the unlocked persons of the current type, skipping transponder type FF.
	''' It first empties all three lists and disables Ok, so it must run before the other two
	''' loaders. It returns False on a database error or when StammTypNr is -1, and True when the
	''' list was filled or there are simply no persons.
	''' </summary>
	Private Function Get_Stamms_All() As Boolean
		
		lvStamms.Clear(False)
		
		lvDevices.Clear(False)
		
		lvZeitzonen.Clear(False)
		
		cmdOk.Enabled = False
		If (StammTypNr = -1) Then
			Beep()
			Exit Function
		End If
		stb2.Items(0).Text = Format2(lg(41), StammTypDesc) & " ..."
		
		Dim ZDsom As Int64 ' ZahlDatumSelectedObject minutengenau
		Dim ZDvon As Int64 ' ZahlDatumVon minutengenau
		Dim ZDbis As Int64
		Dim xItem As ListViewItem
		Dim xIdx As Integer
		Dim StammTyp As String
		StammTyp = str0(StammTypNr, 2)
		Dim DbError As Boolean
		Dim xCount As Integer = Get_StammTypCount(StammTyp, DbError)
		If DbError Then
			Exit Function
		End If
		If xCount = 0 Then
			Get_Stamms_All = True
			Exit Function
		End If
		' The count sizes the array exactly, and rows are addressed from 1 to LastRec.
		Dim MaxRecs As Integer = xCount
		Dim xColNames, where, Orderby, xKey, xText3 As String
		Dim DatArr(,) As String
		Dim ii, kk, LastRec, xStamm As Integer
		Dim limit_is_reached As Boolean
		
		Dim table As String = "quadalin.Stamms"
		xColNames = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,MandantNr,Gueltig_von,Gueltig_bis,Feld1,Feld2,Feld3"
		where = using1S("where (StammTyp='#') and (gesperrt=0)", StammTyp)
		where = where & using1S(" and not (TransponderTyp='#')", "FF")
		Orderby = "order by MandantNr,Name,Vorname,KartenNr,StammNr"
		kk = 12
		ReDim DatArr(MaxRecs, kk)
		CheckMandant = True
		If Not ReadXRowsXFields(table, xColNames, where, Orderby, kk, MaxRecs, DatArr, 100, LastRec, limit_is_reached) Then
			Erase DatArr
			Exit Function
		End If
		' The current moment as one number: the date number followed by the four-digit time. This
		' matches the minute precision of the values DateTimeDbToInt64 gives for the validity
		' columns, so the two can be compared directly.
		ZDsom = valInt64(DateToInt32() & str0(TimeToInt32(), 4))
		For ii = 1 To LastRec
			xStamm = valI(DatArr(ii, 7))
			' The key layout is fixed, because cmdOk_Click parses it by position: "STNR-", the
			' two-character transponder type, "-", MandantNr in four digits, "-", then StammNr.
			' Example: type 0C, Mandant 3, StammNr 1234 gives STNR-0C-0003-1234. Mid(key,6,2)
			' gives 0C, Mid(key,9,4) gives 0003 and Mid(key,14) gives 1234.
			xKey = "STNR-" & DatArr(ii, 4) & "-" & str0(xStamm, 4) & "-" & DatArr(ii, 1)
			ZDvon = DateTimeDbToInt64(DatArr(ii, 8))
			ZDbis = DateTimeDbToInt64(DatArr(ii, 9))
			' The icon's second argument is True when the person's validity period does not cover
			' the current moment.
			If (ZDvon <= ZDsom And ZDbis >= ZDsom) Then
				xIdx = temprechteF.Select_Trsp_Icon(DatArr(ii, 4), False)
			Else
				xIdx = temprechteF.Select_Trsp_Icon(DatArr(ii, 4), True)
			End If
			xText3 = NameVorname(DatArr(ii, 2), DatArr(ii, 3))
			xItem = lvStamms.ListItems.Add(xKey, xText3, xIdx)
			' Rows whose MandantNr is "0" are drawn in a different text colour.
			If (DatArr(ii, 7) = "0") Then
				xItem.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
			End If
			kk = 0
			' The subitems must be added in the same order as the column headers created in Load,
			' where the Mandant and type.serial columns appear only under the same ShowMandant and
			' UserIsDBA conditions.
			If (ShowMandant) Then
				kk = kk + 1
				xItem.SubItems.Add(DatArr(ii, 7))
			End If
			kk = kk + 1
			xItem.SubItems.Add(DatArr(ii, 1))
			If (UserIsDBA) Then
				kk = kk + 1
				xItem.SubItems.Add(DatArr(ii, 4) & "." & DatArr(ii, 5))
			End If
			kk = kk + 1
			xItem.SubItems.Add(DatArr(ii, 6))
			kk = kk + 1 : xItem.SubItems.Add(DatArr(ii, 10))
			kk = kk + 1 : xItem.SubItems.Add(DatArr(ii, 11))
			kk = kk + 1 : xItem.SubItems.Add(DatArr(ii, 12))

		Next ii
		Erase DatArr
		lblStamms.Text = Format2(lblStamms.Text, lvStamms.ListItems.Count)
		Get_Stamms_All = True
	End Function
	''' <summary>
	''' Fills lvDevices with devices that have status 1 and one of the listed type codes. It picks
	''' an icon per type and appends each device's zone description. It returns False on a database
	''' error, including a failed lookup for a type 42 device.
	''' </summary>
	Private Function Get_Devices_All() As Boolean
		Dim DeviceNr As Integer
		Dim DeviceLeserNr As Integer
		Dim DeviceTypStr As String
		stb2.Items(0).Text = lg(42) & " ..."
		
		Dim xItem As ListViewItem
		
		Dim xCount As Integer
		Dim ii, kk, LastRec, xIdx As Integer
		Dim xColNames, where, Orderby, xKey, xText3 As String
		Dim DatArr(,) As String
		
		Dim table As String = "quadalin.Devices"
		' Every type code in this list also appears in the icon Select Case below and in the
		' compatibility table in cmdOk_Click. A new code has to be added in all three places.
		where = "where (status=1) and (DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F','50','53','58','5C','62','6E','71'))"
		Dim DbError As Boolean = False
		xCount = Get_Count(table, where, 0, DbError)
		If DbError Then
			Exit Function
		End If
		If xCount = 0 Then
			Get_Devices_All = True
			Exit Function
		End If
		Dim MaxRecs As Integer = xCount
		Dim limit_is_reached As Boolean
		
		xColNames = "DeviceNr,Beschreibung,DeviceTyp,DeviceSerienNr,LeserNr,MandantNr"
		Orderby = "order by MandantNr,Devicetyp,Beschreibung,LeserNr,DeviceNr"
		kk = 6
		ReDim DatArr(MaxRecs, kk)
		CheckMandant = True
		If Not ReadXRowsXFields(table, xColNames, where, Orderby, kk, MaxRecs, DatArr, 100, LastRec, limit_is_reached) Then
			Erase DatArr
			Exit Function
		End If
		' Reset before the loop and set when any listed device has type 3F. cmdOk_Click reads it
		' for the 0C card rule.
		PELSAZO_ACTIVE = False
		For ii = 1 To LastRec
			DeviceNr = valI(DatArr(ii, 1))
			DeviceTypStr = DatArr(ii, 3)
			DeviceLeserNr = valI(DatArr(ii, 6))
			' The key layout is "DXNR-", the two-character device type, "-", a four-digit number,
			' "-", then DeviceNr. cmdOk_Click parses it by position. The four-digit part is taken
			' from the sixth selected column, MandantNr.
			xKey = "DXNR-" & DeviceTypStr & "-" & str0(DeviceLeserNr, 4) & "-" & DeviceNr
			xText3 = DatArr(ii, 2)
			Select Case DeviceTypStr
				Case "11"
					xIdx = 17
				Case "12"
					xIdx = 18
				Case "13"
					xIdx = 19
				Case "15"
					xIdx = 20
				Case "16"
					xIdx = 21
				Case "18"
					xIdx = 22
				Case "22"
					xIdx = 31
				Case "32"
					xIdx = 25
				Case "34"
					xIdx = 25
				Case "36", "3C", "3E"
					xIdx = 25
				Case "3F"
					PELSAZO_ACTIVE = True
					xIdx = 33
				Case "42"
					' For type 42 the icon depends on a second type code read through
					' Get_DeviceOtherData. If that lookup fails, the whole load stops and returns
					' False.
					Dim ZK_Type As String = ""
					If Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", ZK_Type) Then
						Exit Function
					End If
					Select Case ZK_Type
						Case "22"
							xIdx = 31
						Case "36"
							xIdx = 25
						Case "47"
							xIdx = 32
						Case Else
							xIdx = 30
					End Select
				Case "47"
					xIdx = 32
				Case "4B"
					xIdx = 30
				Case "4F"
					xIdx = 30
				Case "50", "53", "58", "5C"
					xIdx = 30
				Case "62", "6E"
					xIdx = 25
				Case "71"
					xIdx = 31
				Case Else
					xIdx = 23
			End Select
			xItem = lvDevices.ListItems.Add(xKey, xText3, xIdx)
			If (DatArr(ii, 6) = "0") Then
				xItem.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
			End If
			kk = 0
			If (ShowMandant) Then
				kk = kk + 1
				xItem.SubItems.Add(DatArr(ii, 6))
			End If
			kk = kk + 1 : xItem.SubItems.Add(DatArr(ii, 1))
			If (UserIsDBA) Then
				kk = kk + 1
				xItem.SubItems.Add(DatArr(ii, 3) & "." & DatArr(ii, 4))
			End If
			kk = kk + 1 : xItem.SubItems.Add(DatArr(ii, 5))
			' The zone description needs one lookup per device. On a database error the loop
			' stops, and the list keeps the rows already added.
			kk = kk + 1 : xItem.SubItems.Add(Get_ZuoDevice_Desc(DeviceNr, DbError))
			If (DbError) Then
				Exit For
			End If

		Next
		Erase DatArr
		lblDevices.Text = Format2(lblDevices.Text, lvDevices.ListItems.Count)
		Get_Devices_All = True
	End Function
	''' <summary>
	''' Fills lvZeitzonen. When PTG_AVAILABLE is set, only zones numbered below 32 are listed.
	''' </summary>
	Private Function Get_Zeitzonen_All() As Boolean
		stb2.Items(0).Text = lg(43) & " ..."
		Dim xItem As ListViewItem
		
		Dim xCount As Integer
		Dim ii, kk, LastRec As Integer
		Dim xText1, where, Orderby, xKey As String
		Dim DatArr(,) As String
		Dim table As String = "quadalin.Zeitzonen"
		Dim DbError As Boolean = False
		where = ""
		If (PTG_AVAILABLE) Then
			where = "where (ZeitzonenNr < 32)"
		End If
		xCount = Get_Count(table, where, 0, DbError)
		If DbError Then
			Exit Function
		ElseIf xCount = 0 Then
			Get_Zeitzonen_All = True
			Exit Function
		End If
		Dim MaxRecs As Integer = xCount
		Dim limit_is_reached As Boolean
		
		Dim xColNames As String = "ZeitzonenNr,Beschreibung"
		Orderby = "order by ZeitzonenNr"
		kk = 2
		ReDim DatArr(MaxRecs, kk)
		If Not ReadXRowsXFields(table, xColNames, where, Orderby, kk, MaxRecs, DatArr, 100, LastRec, limit_is_reached) Then
			Erase DatArr
			Exit Function
		End If
		For ii = 1 To LastRec
			' The number is zero-padded to two digits both as shown text and in the key. Example:
			' zone 5 gets the key ZZNR-05, and cmdOk_Click reads Mid(key,6) back as 5.
			xText1 = str0(valI(DatArr(ii, 1)), 2)
			xKey = "ZZNR-" & xText1
			xItem = lvZeitzonen.ListItems.Add(xKey, xText1, 24)
			xItem.SubItems.Add(DatArr(ii, 2))
		Next
		Erase DatArr
		lblZeitzonen.Text = Format2(lblZeitzonen.Text, lvZeitzonen.ListItems.Count)
		Get_Zeitzonen_All = True
	End Function

	''' <summary>
	''' While an operation is running, DialogResult None keeps the dialog open; otherwise Cancel
	''' closes it.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		If (MousePointer <> 0) Then
			Beep()
			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Exit Sub
	End Sub
	
	''' <summary>
	''' Checks the period and the selections, then inserts one temporary right for every selected
	''' person and every selected device, all with the single selected time zone. Each failure shows
	''' a message or beeps and leaves without closing. Rollback is called before the compatibility
	''' and overlap messages. Commit is called only after every pair has been inserted. The dialog
	''' closes with OK only when Commit succeeds.
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Dim DbError As Boolean
		Dim written As Boolean
		Dim rval_aktivierung As Integer
		Dim ZahlDatumVon, ZahlDatumBis As String
		Dim lobs As Boolean
		Dim Rval As Integer
		Dim OldZeitzonenNr As Integer
		Dim xListViewItemStamm As ListViewItem = Nothing
		Dim xListViewItemDevice As ListViewItem = Nothing
		Dim xListViewItemZeitzone As ListViewItem = Nothing
		If (MousePointer <> 0) Then
			Beep()
			Exit Sub
		End If
		Dim DatStr As String
		Dim ZeitStr As String
		Dim Minutes As Integer
		Dim kk, ll, ll1, ll2, ll3, ll4 As Integer
		Dim lgText, karten_desc, stamm_desc, Gueltig_von_bis As String
		Dim DeviceTypNr, DeviceTypStr As String
		DatStr = Date10ToDb(txtDatumVon.Text)
		If Not IsDate(DatStr) Then
			txtDatumVon.Focus()
			Beep()
			Exit Sub
		End If
		ZeitStr = txtZeitVon.Text
		ZahlDatumVon = DatStr & " " & ZeitStr
		If (ZeitStr = "" Or Not IsDate(ZahlDatumVon)) Then
			txtZeitVon.Focus()
			Beep()
			Exit Sub
		End If
		' The start is pinned to second 00 and the end to second 59, so both entered minutes fall
		' fully inside the period.
		ZahlDatumVon = ZahlDatumVon & ":00"
		' A positive minute difference from now rejects the start date and shows lg(44) with the
		' entered text.
		Minutes = SelectMinutesToNow(ZahlDatumVon, DbError)
		If DbError Then
			Exit Sub
		End If
		If (Minutes > 0) Then
			txtDatumVon.Focus()
			ZahlDatumVon = txtDatumVon.Text & " " & ZeitStr
			MsgBox1(using1S(lg(44), ZahlDatumVon), MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		DatStr = Date10ToDb(txtDatumBis.Text)
		If Not IsDate(DatStr) Then
			txtDatumBis.Focus()
			Beep()
			Exit Sub
		End If
		ZeitStr = txtZeitBis.Text
		ZahlDatumBis = DatStr & " " & ZeitStr
		If (ZeitStr = "" Or Not IsDate(ZahlDatumBis)) Then
			txtZeitBis.Focus()
			Beep()
			Exit Sub
		End If
		ZahlDatumBis = ZahlDatumBis & ":59"
		Minutes = SelectMinutesToNow(ZahlDatumBis, DbError)
		If DbError Then
			Exit Sub
		End If
		If (Minutes > 0) Then
			txtDatumBis.Focus()
			ZahlDatumBis = txtDatumBis.Text & " " & ZeitStr
			MsgBox1(using1S(lg(44), ZahlDatumBis), MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		' A positive difference between end and start rejects the period.
		Minutes = SelectMinutesToMinutes(ZahlDatumBis, ZahlDatumVon, DbError)
		If DbError Then
			Exit Sub
		End If
		If (Minutes > 0) Then
			txtDatumBis.Focus()
			ZahlDatumBis = txtDatumBis.Text & " " & ZeitStr
			ZahlDatumVon = txtDatumVon.Text & " " & txtZeitVon.Text
			MsgBox1(using2S(lg(45), ZahlDatumBis, ZahlDatumVon), MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		If (lvStamms.SelectCount = 0) Then
			lvStamms.Focus()
			MsgBox1(lg(46), MsgBoxStyle.Information, "")
			Exit Sub
		End If
		If (lvDevices.SelectCount = 0) Then
			lvDevices.Focus()
			MsgBox1(lg(47), MsgBoxStyle.Information, "")
			Exit Sub
		End If
		If (lvZeitzonen.SelectCount = 0) Then
			lvZeitzonen.Focus()
			MsgBox1(lg(48), MsgBoxStyle.Information, "")
			Exit Sub
		End If
		' From here the wait cursor also serves as the busy flag, which blocks Esc and closing
		' until Exit_Insert resets it.
		MousePointer = 11
		pause(20)
		Dim Spalten As String = "(StammNr,DeviceNr,ZeitzonenNrZuvor,ZeitzonenNr,Gueltig_von,Gueltig_bis,gu_von_aktivieren,gu_bis_deaktivieren,Erstellt_am,Erstellt_von)"
		Dim SqlInsertX As String = "insert into quadalin.Device_TempRechte " & Spalten & " values(#)"

		Dim SqlInsert As String
		xListViewItemZeitzone = lvZeitzonen.SelectedItem
		' Decodes the zone number from the ZZNR- key; MultiSelect is off for this list, so exactly
		' one item is selected here.
		Dim ZeitzonenNr As Integer = valI(Mid(xListViewItemZeitzone.Name, 6))
		
		For kk = 0 To lvStamms.SelectCount - 1
			xListViewItemStamm = lvStamms.SelectedItems(kk)
			' DeviceTypStr is the person's transponder type (key position 6), ll4 the Mandant part
			' and ll1 the StammNr, all parsed from the STNR- key layout.
			DeviceTypStr = Mid(xListViewItemStamm.Name, 6, 2)
			ll4 = valI(Mid(xListViewItemStamm.Name, 9, 4))
			ll1 = valI(Mid(xListViewItemStamm.Name, 14))
			karten_desc = Get_KartenName20(ll1)
			
			For ll = 0 To lvDevices.SelectCount - 1
				xListViewItemDevice = lvDevices.SelectedItems(ll)
				
				' DeviceTypNr is the device type, ll3 the four-digit key part and ll2 the
				' DeviceNr, all parsed from the DXNR- key layout.
				DeviceTypNr = Mid(xListViewItemDevice.Name, 6, 2)
				ll3 = valI(Mid(xListViewItemDevice.Name, 9, 4))
				ll2 = valI(Mid(xListViewItemDevice.Name, 14))
				stamm_desc = karten_desc & " - " & Get_LeserName20(ll2)
				
				lobs = False
				
				' Compatibility table: a pair is allowed only when its device type lists the
				' transponder type here. Any device type not listed, or any transponder type not
				' listed for it, leaves lobs False and rejects the pair.
				Dim IsDoorEntry As Boolean = False
				Select Case DeviceTypNr
					Case "11", "12", "13"
						Select Case DeviceTypStr
							Case "00", "01", "02", "03" : lobs = True
						End Select
					Case "15"
						Select Case DeviceTypStr
							Case "00", "01" : lobs = True
						End Select
					Case "16"
						Select Case DeviceTypStr
							Case "0A" : lobs = True
						End Select
					Case "18"
						Select Case DeviceTypStr
							Case "02", "03" : lobs = True
						End Select
					Case "22"
						Select Case DeviceTypStr
							Case "00", "01", "0C", "2A", "2B" : lobs = True
							Case "02", "03" : lobs = XXX_PRO_DEISTER
						End Select
					Case "32"
						Select Case DeviceTypStr
							Case "00", "01", "0C" : lobs = True
						End Select
					Case "34"
						Select Case DeviceTypStr
							Case "00", "01", "02", "03", "0C", "2A", "2B" : lobs = True
						End Select
					Case "36", "3E", "3F"
						Select Case DeviceTypStr
							Case "00", "01", "0C", "2A", "2B" : lobs = True
						End Select
					Case "3C"
						Select Case DeviceTypStr
							Case "02", "03" : lobs = True
						End Select
					Case "42"
						Select Case DeviceTypStr
							Case "00", "01", "0C", "2A", "2B" : lobs = True
						End Select
					Case "47"
						Select Case DeviceTypStr
							Case "00", "01", "0C", "2A", "2B" : lobs = True
						End Select
					Case "4B", "4F"
						Select Case DeviceTypStr
							Case "00", "01", "0C", "2A", "2B" : lobs = True
							Case "02", "03" : lobs = XXX_PRO_DEISTER
						End Select
					Case "50", "53", "58", "5C", "62", "6E", "71"
						Select Case DeviceTypStr
							Case "09", "47" : lobs = True
						End Select
				End Select
				' In intelligent transponder mode, "0C" cards on these device types are refused as
				' door entries unless a type "3F" device was loaded. PELSAZO_ACTIVE is set while
				' filling lvDevices, so it reflects all listed devices, not only the selected
				' ones.
				If (lobs AndAlso PRO_TRSMODE_INTELLIGENT AndAlso DeviceTypStr = "0C" AndAlso Not PELSAZO_ACTIVE) Then
					Select Case DeviceTypNr
						Case "22", "36", "47", "4B", "4F"
							IsDoorEntry = True
							lobs = False
					End Select
				End If
				' An incompatible pair aborts the whole run. Both offending items are scrolled
				' into view and focused before the message, which is lg(114) for the 0C door-entry
				' case and lg(113) otherwise.
				If (Not lobs) Then
					Rollback()
					Dim xTrspTyp As String
					Dim xDevice As String
					Rval = valHexStrB(DeviceTypStr)
					xTrspTyp = xTrspTypen(Rval)
					Rval = valHexStrB(DeviceTypNr)
					
					' For these type values the message shows the two-character code in front of
					' the type text; all others show the text alone.
					Select Case Rval
						Case 50, 52, 54, 60, 62, 63
							xDevice = DeviceTypNr & "." & xDeviceTypen(Rval)
						Case 80, 83, 88, 92, 98, 110, 113
							xDevice = DeviceTypNr & "." & xDeviceTypen(Rval)
						Case Else
							xDevice = xDeviceTypen(Rval)
					End Select
					If (IsDoorEntry) Then
						lgText = using2S(lg(114), xTrspTyp, xDevice)
					Else
						lgText = using2S(lg(113), xTrspTyp, xDevice)
					End If
					stamm_desc = stamm_desc & vbCrLf & vbCrLf
					stamm_desc = stamm_desc & lgText
					stamm_desc = stamm_desc & vbCrLf & vbCrLf & "(" & lg(50) & ")"
					xListViewItemStamm.EnsureVisible()
					xListViewItemStamm.Focused = True
					xListViewItemDevice.EnsureVisible()
					xListViewItemDevice.Focused = True
					xSetFocus(lvStamms)
					MsgBox1(stamm_desc, MsgBoxStyle.Exclamation, "")
					GoTo Exit_Insert
				End If
				Gueltig_von_bis = ""
				' A clash with an existing temporary right aborts the run, and the message lists
				' the requested period together with the clashing periods.
				lobs = Check_TempRechtOk(ll1, ll2, ZahlDatumVon, ZahlDatumBis, Gueltig_von_bis, DbError)
				If DbError Then
					GoTo Exit_Insert
				End If
				If (Not lobs) Then
					Rollback()
					lgText = DateTimeDbToGr(ZahlDatumVon) & " ... " & DateTimeDbToGr(ZahlDatumBis)
					stamm_desc = stamm_desc & vbCrLf & vbCrLf
					stamm_desc = stamm_desc & using2S(lg(49), lgText, Gueltig_von_bis)
					stamm_desc = stamm_desc & vbCrLf & vbCrLf & "(" & lg(50) & ")"
					xListViewItemStamm.EnsureVisible()
					xListViewItemStamm.Focused = True
					xListViewItemDevice.EnsureVisible()
					xListViewItemDevice.Focused = True
					xSetFocus(lvStamms)
					MsgBox1(stamm_desc, MsgBoxStyle.Exclamation, "")
					GoTo Exit_Insert
				End If
				' Get_Device_Rechte gives the pair's current zone, with 0 meaning no standard
				' right. If a temporary right is active right now, its stored ZeitzonenNrZuvor is
				' used instead, so the new row records the zone from before that temporary right
				' rather than the temporary zone.
				OldZeitzonenNr = Get_Device_Rechte(ll1, ll2, DbError)
				If DbError Then GoTo Exit_Insert
				If (OldZeitzonenNr <> 0) Then ' Standardrechte sind vorhanden
					lobs = Not Check_TempRechtNowDone(ll1, ll2, rval_aktivierung, DbError)
					If DbError Then
						GoTo Exit_Insert
					End If
					If (Not lobs) Then
						OldZeitzonenNr = rval_aktivierung
					End If
				End If
				' The value order must match Spalten: StammNr, DeviceNr, previous zone, new zone,
				' from, to, the two flags set to 1, the creation time from now(*), and the
				' operator name quoted by AddHk.
				Spalten = ll1 & "," & ll2 & "," & OldZeitzonenNr & "," & ZeitzonenNr & ","
				Spalten = Spalten & Convert_DateTime(ZahlDatumVon) & "," & Convert_DateTime(ZahlDatumBis) & ","
				Spalten = Spalten & "1,1,now(*)," & AddHk(bediener)

				SqlInsert = using1S(SqlInsertX, Spalten)
				' stamm_desc is passed to SQL_ExecInsertStatement as descriptive text: card,
				' reader, period and the zone change as old --> new.
				stamm_desc = stamm_desc & " - " & DateTimeDbToGr(ZahlDatumVon) & " ... " & DateTimeDbToGr(ZahlDatumBis)
				stamm_desc = stamm_desc & " - " & lg(27) & ": " & OldZeitzonenNr & " --> " & ZeitzonenNr
				If Not SQL_ExecInsertStatement(TBL_TEMPRECHT, "", stamm_desc, SqlInsert, 0, written, bediener, ll3, False) Then
					GoTo Exit_Insert
				End If
			Next ll
		Next kk
		' Reached only when every pair was inserted. Tag "ok" is what lets the dialog close with
		' OK after the cleanup below.
		If (Commit()) Then
			Me.Tag = "ok"
		Else
			Me.Tag = "cancel"
			Rollback()
		End If
' Every exit after the busy cursor was set ends here, so the cursor and busy flag are always
' reset.
Exit_Insert:
		MousePointer = 0
		If xListViewItemZeitzone IsNot Nothing Then
			xListViewItemZeitzone = Nothing
		End If
		If xListViewItemDevice IsNot Nothing Then
			xListViewItemDevice = Nothing
		End If
		If xListViewItemStamm IsNot Nothing Then
			xListViewItemStamm = Nothing
		End If
		If CStr(Me.Tag) <> "ok" Then Exit Sub
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	''' <summary>
	''' Runs the loaders only on the first activation after a load. They must run in this order
	''' because Get_Stamms_All clears all three lists. Ok is enabled only when each list has at
	''' least one entry.
	''' </summary>
	Private Sub rechtselF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		If (ActivateDone) Then Exit Sub
		ActivateDone = True
		MousePointer = 11
		
		lvStamms.FitColumnWidth1(1, 1800)
		lvDevices.FitColumnWidth1(1, 1800)
		lvZeitzonen.FitColumnWidth1(2, 2100)
			
		pause(30)
		Get_Stamms_All()
		Get_Devices_All()
		Get_Zeitzonen_All()
		cmdOk.Enabled = (lvStamms.ListItems.Count > 0 And lvDevices.ListItems.Count > 0 And lvZeitzonen.ListItems.Count > 0)
		stb2.Items(0).Text = ".........."
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Builds the dialog once per load; rechtselF_loaded blocks a second run until Disposed clears
	''' it. The static Setting_Loaded makes the first load of the session centre the form on
	''' temprechteF, while later loads restore the saved Left and Top. Sizes are stored in twips and
	''' converted to pixels.
	''' </summary>
	Private Sub rechtselF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Y As Integer
		Dim X As Integer

		Static Setting_Loaded As Boolean
		If (rechtselF_loaded) Then
			Exit Sub
		End If

		Text = lg(51) & " ..."
		Icon = selectF.Icon

		If (Setting_Loaded) Then
			Left = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Left1", CStr(CTwipsX(Width)))))
			Top = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Top1", CStr(CTwipsY(Height)))))
		Else
			CenterForm(Me, temprechteF)
			Setting_Loaded = True
		End If
		Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Width1", CStr(CTwipsX(Width)))))
		Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Height1", CStr(8265))))
		frmRechte.Text = ""
		frmRechte.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		
		lblVonBis.Text = lg(52) & " :"

		txtDatumVon.Text = "" : txtZeitVon.Text = "" : txtDatumBis.Text = "" : txtZeitBis.Text = ""

		txtDatumVon.KeyCheck = CTRLTXT_INT_POS_SLASH
		txtZeitVon.KeyCheck = CTRLTXT_INT_POS_COLON
		txtDatumBis.KeyCheck = CTRLTXT_INT_POS_SLASH
		txtZeitBis.KeyCheck = CTRLTXT_INT_POS_COLON

		With lvStamms
			.SmallIcons = temprechteF.imgSmallIcons
			.Clear(True) : .MultiSelect = True
		End With
		' The order and conditions of these headers must match the subitems added in
		' Get_Stamms_All. The Name values also serve as registry keys for the saved column widths.
		With lvStamms.ColumnHeaders
			.Add(lg(21), CPixelsX(1800)) : .Item(.Count - 1).Name = "Name"
			If (ShowMandant) Then
				.Add(lg(22), CPixelsX(685), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Mandant"
			End If
			.Add(lg(23), CPixelsX(840), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "S_ID"
			If UserIsDBA Then
				.Add(lg(53), CPixelsX(1285), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "TTypeSerial"
			End If
			.Add(karte, CPixelsX(900), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Card"
			.Add(Feld1, CPixelsX(900)) : .Item(.Count - 1).Name = "Field1"
			.Add(Feld2, CPixelsX(900)) : .Item(.Count - 1).Name = "Field2"
			.Add(Feld3, CPixelsX(900)) : .Item(.Count - 1).Name = "Field3"
		End With
		
		With lvDevices
			.SmallIcons = temprechteF.imgSmallIcons
			.Clear(True) : .MultiSelect = True
		End With
		With lvDevices.ColumnHeaders
			.Add(lg(24), CPixelsX(1800)) : .Item(.Count - 1).Name = "Description"
			If (ShowMandant) Then
				.Add(lg(22), CPixelsX(685), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Mandant"
			End If
			.Add(lg(26), CPixelsX(840), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "D_ID"
			If UserIsDBA Then
				.Add(lg(53), CPixelsX(1285), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "DTypeSerial"
			End If
			.Add(leser, CPixelsX(900), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Reader"
			.Add(lg(54), CPixelsX(2100)) : .Item(.Count - 1).Name = "Area"
		End With
		
		With lvZeitzonen
			.SmallIcons = temprechteF.imgSmallIcons
			.Clear(True) : .MultiSelect = False
		End With
		' These headers get no Name and their widths are neither restored nor saved.
		With lvZeitzonen.ColumnHeaders
			.Add(lg(27), CPixelsX(900))
			.Add(lg(55), CPixelsX(2100))
		End With
		
		' Restores saved column widths, enforcing a minimum of 600 twips so no column comes back
		' collapsed.
		With lvStamms
			For X = 1 To .ColumnHeaders.Count
				Y = CInt(GetSetting(AppTitle, "Settings", "ColWidth1a_" & .ColumnHeaders.Item(X - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(X - 1).Width))))
				If (Y < 600) Then Y = 600
				.ColumnHeaders.Item(X - 1).Width = CPixelsX(Y)
			Next X
		End With
		With lvDevices
			For X = 1 To .ColumnHeaders.Count
				Y = CInt(GetSetting(AppTitle, "Settings", "ColWidth1b_" & .ColumnHeaders.Item(X - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(X - 1).Width))))
				If (Y < 600) Then Y = 600
				.ColumnHeaders.Item(X - 1).Width = CPixelsX(Y)
			Next X
		End With
		lblStamms.Text = "&" & lg(41)
		lblDevices.Text = "&" & lg(42)
		lblZeitzonen.Text = "&" & lg(43)
		cmdOk.Text = "&" & lg(56)
		cmdEsc.Text = "&" & lg(57)
		
		' An empty type description forces -1, which makes Get_Stamms_All beep and list nothing.
		If (StammTypDesc = "") Then
			StammTypNr = -1
		End If
		
		rechtselF_loaded = True
		
		If (GetSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal)) = CStr(FormWindowState.Maximized)) Then
			Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		End If
	End Sub
	
	''' <summary>
	''' Closing is refused while an operation runs. A close with reason None returns without saving;
	''' any other close goes through Unload.
	''' </summary>
	Private Sub rechtselF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		
		If (MousePointer <> 0) Then
			eventArgs.Cancel = True
			Exit Sub
		End If
		If eventArgs.CloseReason = System.Windows.Forms.CloseReason.None Then Exit Sub
		Me.Unload()
	End Sub
	''' <summary>
	''' Saves the window state, position and column widths, empties the lists, releases the three
	''' search forms and disposes the form. It does nothing when the form is not loaded. Position
	''' and size are saved only in the Normal state, and a maximized window saves only its state.
	''' </summary>
	Public Sub Unload()
		Dim X As Integer
		
		If Not rechtselF_loaded Then
			Exit Sub
		End If
		If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
			SaveSetting(AppTitle, "Settings", "Left1", CStr(CTwipsX(Me.Left)))
			SaveSetting(AppTitle, "Settings", "Top1", CStr(CTwipsY(Me.Top)))
			SaveSetting(AppTitle, "Settings", "Width1", CStr(CTwipsX(Me.Width)))
			SaveSetting(AppTitle, "Settings", "Height1", CStr(CTwipsY(Me.Height)))
			SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal))
		ElseIf Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
			'WindowState soll beim Download wieder in der ursprünglichen Grö??e
			'angezeigt werden und nicht nur als Taskbar-Button
			SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal))
		ElseIf (Me.WindowState = System.Windows.Forms.FormWindowState.Maximized) Then
			SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Maximized))
		End If
		' ColWidth-Wert sichern
		With lvStamms
			For X = 1 To .ColumnHeaders.Count
				SaveSetting(AppTitle, "Settings", "ColWidth1a_" & .ColumnHeaders.Item(X - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(X - 1).Width)))
			Next X
		End With
		With lvDevices
			For X = 1 To .ColumnHeaders.Count
				SaveSetting(AppTitle, "Settings", "ColWidth1b_" & .ColumnHeaders.Item(X - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(X - 1).Width)))
			Next X
		End With
		
		lvZeitzonen.Clear(True)
		lvDevices.Clear(True)
		lvStamms.Clear(True)
		
		UnloadFindLVForm(f3)
		UnloadFindLVForm(f2)
		UnloadFindLVForm(f1)
		
		' Cleared so the next load of the form fills its lists again on activation.
		ActivateDone = False
		Me.Dispose()
	End Sub
	
	''' <summary>
	''' Clearing the loaded flag here lets Load run again for a new instance.
	''' </summary>
	Private Sub rechtselF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
		rechtselF_loaded = False
	End Sub

    ''' <summary>
    ''' Enforces a minimum size of 8300×6600 twips and stacks the three lists inside frmRechte.
    ''' Errors during layout are ignored.
    ''' </summary>
    Private Sub rechtselF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            Exit Sub
        End If
        On Error Resume Next
        Dim DevHeight As Integer
        With Me
            If CTwipsX(.Width) < 8300 Then .Width = CPixelsX(8300)
            If CTwipsY(.Height) < 6600 Then .Height = CPixelsY(6600)
            With frmRechte
                .Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - CTwipsX(.Left) * 2)
                .Height = CPixelsY(CTwipsY(Me.ClientRectangle.Height) - (CTwipsY(.Top) * 2 + CTwipsY(stb2.Height)))
            End With
        End With
        With lvStamms
            .Width = CPixelsX(CTwipsX(frmRechte.Width) - (CTwipsX(.Left) * 2 + 30))
            ' DevHeight is one third of the free height. The offsets +510, +255 and -765 add up to
            ' zero, so the three lists together still use three times DevHeight, weighted towards
            ' persons.
            DevHeight = (CTwipsY(frmRechte.Height) - (CTwipsY(lblStamms.Top) + CTwipsY(lblStamms.Height) * 3 + 270)) \ 3
            .Height = CPixelsY(DevHeight + 510)
        End With
        lblDevices.Top = CPixelsY(CTwipsY(lvStamms.Top) + CTwipsY(lvStamms.Height) + 90)
        With lvDevices
            .Width = lvStamms.Width
            .Top = CPixelsY(CTwipsY(lblDevices.Top) + CTwipsY(lblDevices.Height))
            .Height = CPixelsY(DevHeight + 255)
        End With
        lblZeitzonen.Top = CPixelsY(CTwipsY(lvDevices.Top) + CTwipsY(lvDevices.Height) + 90)
        With lvZeitzonen
            ' The zone list is narrowed to leave room on its right for the Ok and Esc buttons,
            ' which are placed at the bottom right.
            .Width = CPixelsX(CTwipsX(lvStamms.Width) - (CTwipsX(cmdOk.Width) + 300))
            .Top = CPixelsY(CTwipsY(lblZeitzonen.Top) + CTwipsY(lblZeitzonen.Height))
            .Height = CPixelsY(DevHeight - 765)
            lblZeitzonen.Width = .Width : lblDevices.Width = .Width : lblStamms.Width = .Width
        End With
        cmdEsc.Top = CPixelsY(CTwipsY(frmRechte.Height) - (CTwipsY(cmdEsc.Height) + 210))
        cmdOk.Top = CPixelsY(CTwipsY(cmdEsc.Top) - (CTwipsY(cmdOk.Height) + 30))
        cmdEsc.Left = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - (CTwipsX(cmdEsc.Width) + 330))
        cmdOk.Left = cmdEsc.Left
    End Sub
	Private Sub lvDevices_ClickX() Handles lvDevices.ClickX
		Call Display_Info()
	End Sub
	''' <summary>
	''' Each list has its own search form field. Find_lv receives that field and the list, and the
	''' event's flag is then reported back as loaded.
	''' </summary>
	Private Sub lvDevices_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
		Call Find_lv(Me, f2, lvDevices, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub lvStamms_ClickX() Handles lvStamms.ClickX
		Call Display_Info()
	End Sub
	Private Sub lvStamms_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvStamms.xStartFind
		Call Find_lv(Me, f1, lvStamms, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub lvZeitzonen_ClickX() Handles lvZeitzonen.ClickX
		Call Display_Info()
	End Sub
	Private Sub lvZeitzonen_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
		Call Find_lv(Me, f3, lvZeitzonen, FindNext)
		findlvF_loaded = True
	End Sub
End Class
