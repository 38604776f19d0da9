' Edits one holiday calendar in a dialog. The dialog shows the calendar's named holidays for the
' current year and the next two, and its vacation periods when OEM_BUT_ACM_PRO_DeviceExists
' enables the switch. The calendar row keeps up to forty holiday descriptions packed into
' fixed-width strings, plus parallel per-holiday flag strings. LoadFeiertage unpacks these, or
' builds a default list for a new calendar, into lvFTag. UpdateFTagKalender repacks the list,
' writes only changed columns, then lets WriteFeiertage turn the dated cells into rows of
' quadalin.Feiertage. The insert and delete handlers save, reload and save again in that order,
' and the MousePointer value doubles as a busy flag checked by the New, Delete, Ok and Write
' handlers.
Option Strict Off
Option Explicit On
Friend Class ftagkalenderF
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Number of columns of a quadalin.FTagKalender row; ar() and the read buffer in LoadFeiertage
    ''' use indices 1 to this value.
    ''' </summary>
    Const MAX_TABLE_FIELDS As Integer = 13

	''' <summary>
	''' Highest txtEdit index that is escaped and checked for emptiness on save; index 0 only shows
	''' the calendar number.
	''' </summary>
	Const MAX_EDIT As Short = 1
	''' <summary>
	''' Width of one packed holiday description. Each of the four description columns holds ten such
	''' slots (FTAGLEN10 = 400 characters), so a calendar stores at most 40 holidays.
	''' </summary>
	Const FTAGLEN As Integer = 40
	Const FTAGLEN10 As Integer = FTAGLEN * 10

	''' <summary>
	''' Key prefix for holidays that are not movable; day and month follow, as in kbF0_None &amp;
	''' "2412". In every key the eighth character is the movable-holiday digit, 0 here and 1 to 6 in
	''' the constants below, and lvFTagItemClick, LoadFeiertage and UpdateFTagKalender read it with
	''' Mid(Name, 8, 1).
	''' </summary>
	Const kbF0_None As String = "kbFTag_0_"
    Const kbF1_KarFre As String = "kbFTag_1" 'Karfreitag
    Const kbF2_OstMon As String = "kbFTag_2" 'Ostermontag
    Const kbF3_ChrHim As String = "kbFTag_3" 'Christi Himmelfahrt
    Const kbF4_PfiMon As String = "kbFTag_4" 'Pfingstmontag
	Const kbF5_FroLei As String = "kbFTag_5" 'Fronleichnam
    Const kbF6_BetTag As String = "kbFTag_6" 'Buss- und Bettag

	''' <summary>
	''' Current calendar row, 1-based: 1 number, 2 description, 3 to 6 packed descriptions, 7
	''' checked flags with one character per holiday, 8 day-and-month pairs with four characters per
	''' holiday, 9 movable-holiday digits, 10 repeat-next-year flags, 11 and 12 last change time and
	''' user. UpdateFTagKalender compares the list against it and then overwrites it with what it
	''' wrote.
	''' </summary>
	Dim ar() As String
	''' <summary>
	''' Table name, set once in Load and used by the row read and by the insert and update
	''' statements.
	''' </summary>
	Dim ftklTable As String

	''' <summary>
	''' Closing state; FormClosing only refuses a busy close while it is zero, and Unload sets
	''' ulUnload before calling Close.
	''' </summary>
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormHelpContextID As Integer
	Private FormMousePtr As Integer

    ''' <summary>
    ''' The caller sets it through UsedFTagKalenderNr for an existing calendar; a new calendar holds
    ''' -1 until UpdateFTagKalender takes the first free number.
    ''' </summary>
    Private FTagKalenderNr As Integer
	''' <summary>
	''' Access bits read in Load; cmdNew and cmdDelete follow them separately, while cmdWrite, and
	''' with it the WriteFeiertage step after a save, needs both.
	''' </summary>
	Dim InsertOk As Boolean
	Dim DeleteOk As Boolean
	''' <summary>
	''' True while the vacation list is shown; New and Delete then act on lvFerien instead of
	''' lvFTag.
	''' </summary>
	Dim UseFerien As Boolean
	''' <summary>
	''' Set when a holiday name edit starts so cmdEsc ends the edit instead of closing the form; any
	''' key release in lvFTag clears it.
	''' </summary>
	Dim LabelEditActive As Boolean
	''' <summary>
	''' Lets Load set the form up once and Unload clear only a loaded form; Disposed resets it.
	''' </summary>
	Dim FormLoaded As Boolean

	''' <summary>
	''' Clears both lists and the vacation mode. cbSelect.Tag becomes Key_nothing first so resetting
	''' the selection does not run cbSelect_ClickX, and UnloadMode is set before Close so
	''' FormClosing does not treat it as a user close.
	''' </summary>
	Public Sub Unload()
		If FormLoaded Then
			ar = Nothing
			lvFTag.Items.Clear()
            lvFTag.Columns.Clear()

			lvFerien.Items.Clear()
            lvFerien.Columns.Clear()

			cbSelect.Tag = "Key_nothing"
			cbSelect.SelectedIndex = -1
			UseFerien = False

			UnloadMode = CONSTS.UnloadModeEnum.ulUnload
			Me.Close()
		End If
	End Sub

	Public Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property

	''' <summary>
	''' Keeps the old cursor codes: 0 default, 11 wait and 13 app-starting, each mapped to a cursor;
	''' any other value raises error 5. Handlers treat a nonzero value as busy and skip their work.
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
	''' Write-only entry through which the caller picks the calendar before the form is shown;
	''' LoadFeiertage reads the row for it in update mode.
	''' </summary>
	Public WriteOnly Property UsedFTagKalenderNr() As Integer
		Set(ByVal Value As Integer)
			FTagKalenderNr = Value
		End Set
	End Property

	''' <summary>
	''' Rebuilds lvFerien from quadalin.Ferientage, ordered by start date. If vonbisX equals a row's
	''' "von - bis" text, that row is selected; otherwise the first row is. Returns False on a read
	''' error.
	''' </summary>
	Private Function LoadFerien(Optional ByVal vonbisX As String = "") As Boolean
		Dim ActiveList As System.Windows.Forms.ListViewItem
		Dim Where As String
		Dim FieldNamen As String
		Dim OrderName As String
		Dim dbError As Boolean
		Dim UBx As Integer
		Dim Rows As Integer
		Dim Fields As Integer
		Dim Data(,) As String
		Dim i As Integer
		Dim von, bis, beschreibung As String
		Dim vonbis As String
        Dim dtext1, dtext2 As String
        Dim FerienNr As String

		On Error GoTo labelErr
		' Clears old rows so a reload after an insert or delete starts empty.
		If lvFerien.Count > 0 Then
			lvFerien.Items.Clear()
		End If

		Where = "where FTagKalenderNr=" & CStr(FTagKalenderNr)
		' The count of this calendar's periods sizes the read buffer; a failed count leaves the
		' function with its default False.
		UBx = Get_Count("quadalin.Ferientage", Where, 1, dbError)
		If dbError Then
			Exit Function
		End If
		FieldNamen = "FerienNr,Beschreibung,DatumVon,DatumBis"
		OrderName = "order by DatumVon"
		Fields = 4
		' Rows and fields are used from index 1, matching the loop below.
		ReDim Data(UBx, Fields)
		If Not ReadXRowsXFields("quadalin.Ferientage", FieldNamen, Where, OrderName, Fields, UBx, Data, 100, Rows, dbError, 0, 0) Then
			Data = Nothing
			Exit Function
		End If
		For i = 1 To Rows
			von = DateDbToGr(Data(i, 3))
            bis = DateDbToGr(Data(i, 4))
            ' Weekday with 2 as first day counts Monday as 1, so subtracting one gives 0 for
            ' Monday up to 6 for Sunday as the index into wTag for both ends of the period.
            dtext1 = wTag(Weekday(CDate(Data(i, 3)), 2) - 1)
            dtext2 = wTag(Weekday(CDate(Data(i, 4)), 2) - 1)
			' InsertFerien passes Start & " - " & Ende, which is compared with this text to
			' reselect a newly added period.
			vonbis = von & " - " & bis
            beschreibung = vonbis & "  (" & dtext1 & " - " & dtext2 & ")"
			' The key carries the vacation number after "FNNR-"; DeleteFerien reads it back from
			' the sixth character on.
			FerienNr = "FNNR-" & Str0S(Data(i, 1), 3)
			ActiveList = lvFerien.Items.Add(FerienNr, beschreibung, -1)
            ActiveList.SubItems.Add(Data(i, 2))
			If vonbis = vonbisX Then
                xSetFocused(ActiveList, True)
			End If
		Next i
        Data = Nothing

		' With no matching row the first one is selected, and the button state is refreshed either
		' way.
		If lvFerien.Count > 0 Then
			If lvFerien.SelectCount = 0 Then
                xSetFocused(lvFerien.Items(0), True)
			End If
			lvFerienItemClick()
		End If

		LoadFerien = True
		Exit Function

labelExit:
		Exit Function

labelErr:
		MsgBoxDbg("LoadFerien()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume labelExit
	End Function

	''' <summary>
	''' Any of the four edition flags enables the holiday/vacation switch without a query; otherwise
	''' it counts devices whose type is in the listed set. DbError is passed back so Shown can abort
	''' on a failed count.
	''' </summary>
	Private Function OEM_BUT_ACM_PRO_DeviceExists(ByRef DbError As Boolean) As Boolean
        Dim SelectX, Where As String

		If (OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION) Then
			OEM_BUT_ACM_PRO_DeviceExists = True
		Else
			SelectX = "'15','16','32','34','36','3C','3E','3F'"
			SelectX = AddByComma1(SelectX, "'21','22'")
			SelectX = AddByComma1(SelectX, "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'")

            Where = Using1S("where DeviceTyp in (#)", SelectX)
            OEM_BUT_ACM_PRO_DeviceExists = (Get_Count("quadalin.Devices", Where, 0, DbError) > 0)
		End If
	End Function

	''' <summary>
	''' Fills lvFTag with this year and the next two in columns 1 to 3. Data comes from the stored
	''' strings in update mode, or from the default list for a new calendar, plus single holidays
	''' from quadalin.Feiertage. A blank cell is exactly ten spaces. ItemToSelect is matched by text
	''' because its list may have been cleared.
	''' </summary>
	Private Function LoadFeiertage(ByVal ItemToSelect As System.Windows.Forms.ListViewItem) As Boolean
        Dim SelectX, FieldNamen, OrderName, Where As String
        Dim ActiveList As System.Windows.Forms.ListViewItem
        Dim ActiveItem As System.Windows.Forms.ListViewItem = Nothing
        Dim dbError As Boolean
        Dim Data(,) As String
        Dim UBx As Integer
        Dim Rows, Fields, Verschiebung, BasisDatum As Integer

        Dim kar, ost, him, pfi, fro, bet, desc As String
        Dim motag As String
        Dim Jahr As String

        On Error GoTo labelErr
        kar = "" : ost = "" : him = "" : pfi = "" : fro = "" : bet = "" : desc = ""
        ' Four columns means the name and three year columns from Load; a fifth, SortDate, is
        ' added for this load and removed after sorting, and the list is hidden and cleared while
        ' it is rebuilt.
        If lvFTag.Columns.Count = 4 Then
            lvFTag.Columns.Add("SortDate")
            lvFTag.Visible = False
            lvFTag.Items.Clear()
        End If
        ' The form's Tag picks the mode: "update" reads the stored row, anything else starts a new
        ' calendar.
        If CStr(Me.Tag) = "update" Then
            txtEdit(0).Text = CStr(FTagKalenderNr)
            UBx = 1
            Fields = MAX_TABLE_FIELDS
            ReDim Data(UBx, Fields)
            SelectX = "*"
            Where = Using1S("where FTagKalenderNr=#", txtEdit(0).Text)
            OrderName = ""
            ' Reads the whole row into a one-row buffer; a failed read, or a missing row after a
            ' message, ends the load with False.
            If Not ReadXRowsXFields(ftklTable, SelectX, Where, OrderName, Fields, UBx, Data, 100, Rows, dbError, 0, 0) Then
                Data = Nothing
                Exit Function
            End If
            If Rows = 0 Then
                MsgBox1(ftklTable & "." & Using1S(LG(1195), txtEdit(0).Text), MsgBoxStyle.Exclamation, "")
                Data = Nothing
                Exit Function
            End If
            ' ar keeps the row from index 1 so its indices match the table columns.
            ReDim ar(MAX_TABLE_FIELDS)
            For Fields = 1 To MAX_TABLE_FIELDS
                ar(Fields) = Data(1, Fields)
            Next Fields
            Data = Nothing
            'with time
            lblLastChanged.Text = DateTimeDbToGr(ar(11)) & vbNewLine & ar(12)
            ' A user with exactly select access sees the calendar read-only: description, list, Ok
            ' and Write are disabled and tinted.
            If USER1.ZUGRIFFSRECHT(ZGR_FEIERTAGE) = ACCESS_SELECT Then
                txtEdit(1).Enabled = False
                txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                lvFTag.Enabled = False
                lvFTag.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                cmdWrite.Enabled = False
                cmdOk.Enabled = False
                lblAction.Text = Using2S(LG(1196), ar(1), ar(2))
            Else
                lblAction.Text = Using2S(LG(1197), ar(1), ar(2))
            End If
        Else
            ' New calendar: ar gets placeholders, "--" as the shown number and "0" for the last
            ' column.
            FTagKalenderNr = -1
            ReDim ar(MAX_TABLE_FIELDS)
            With feiertag
                ar(1) = "--"
                ar(2) = ""
                ar(3) = ""
                ar(4) = ""
                ar(5) = ""
                ar(6) = ""
                ar(7) = ""
                ar(8) = ""
                ar(9) = ""
                ar(10) = ""
                ar(11) = ""
                ar(12) = ""
                ar(13) = "0"
            End With
            lblAction.Text = LG(1194)
            lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
            txtEdit(0).Text = ar(1)
        End If
        txtEdit(0).Text = ar(1)
        txtEdit(1).Text = ar(2)
        ' Tag keeps the loaded description; txtEdit_KeyUp compares against it to enable Ok.
        txtEdit(1).Tag = txtEdit(1).Text

        ' desc holds the current year taken from DateString (MM-dd-yyyy), the year of the first
        ' date column.
        desc = Mid(DateString, 7, 4)
        ' A new calendar, or a stored row without descriptions, gets the default list. ar(7) and
        ' ar(10) become 40 dots, which no "0" or "1" flag can match, so UpdateFTagKalender sees
        ' every flag as changed. New and Delete stay off until the calendar is saved.
        If CStr(Me.Tag) = "insert" Or ar(3) = "" Then
            ar(7) = StringS(".", FTAGLEN)
            ar(10) = StringS(".", FTAGLEN)
            Init_Ftag_lv()
            cmdNew.Enabled = False
            cmdDelete.Enabled = False
            cmdWrite.Enabled = False
            cmdOk.Enabled = True
        Else
            ' Unpacks up to 40 holidays. The count is the length of the checked-flag string, and
            ' ten 40-character slots are read from each of ar(3) to ar(6). Setting Verschiebung to
            ' 4 ends both loops once BasisDatum passes the count. Example: 17 flags give rows 1 to
            ' 10 from ar(3) and 11 to 17 from ar(4).
            Fields = Len(ar(7))
            BasisDatum = 0
            For Verschiebung = 1 To 4
                motag = ar(Verschiebung + 2)
                For Rows = 0 To 9
                    BasisDatum = BasisDatum + 1
                    If BasisDatum > Fields Then
                        Verschiebung = 4
                        Exit For
                    End If
                    SelectX = RTrim(Mid(motag, Rows * FTAGLEN + 1, FTAGLEN))
                    ActiveList = lvFTag.Items.Add(SelectX)
                    ' Here ost and kar hold the stored day and month: holiday n takes characters
                    ' 4n-3 and 4n-2 of ar(8) as day and 4n-1 and 4n as month, so holiday 2 uses
                    ' characters 5-6 and 7-8.
                    ost = Mid(ar(8), (BasisDatum - 1) * 4 + 1, 2)
                    kar = Mid(ar(8), (BasisDatum - 1) * 4 + 3, 2)
                    ' Column 1 gets DD.MM. of the current year, and the hidden column 4 gets
                    ' YYYYMMDD as the sort key.
                    lvFTag.xSubItems(ActiveList.Index, 1) = ost & "." & kar & "." & desc
                    lvFTag.xSubItems(ActiveList.Index, 4) = desc & kar & ost

                    ' Checked state, movable digit and key all come from position n of ar(7) and
                    ' ar(9); an unknown digit gives a kbF0_None key with day and month.
                    If Mid(ar(7), BasisDatum, 1) = "1" Then
                        ActiveList.Checked = True
                    End If

                    Select Case Mid(ar(9), BasisDatum, 1)
                        Case "1" : ActiveList.Name = kbF1_KarFre
                        Case "2" : ActiveList.Name = kbF2_OstMon
                        Case "3" : ActiveList.Name = kbF3_ChrHim
                        Case "4" : ActiveList.Name = kbF4_PfiMon
                        Case "5" : ActiveList.Name = kbF5_FroLei
                        Case "6" : ActiveList.Name = kbF6_BetTag
                        Case Else
                            ActiveList.Name = kbF0_None & ost & kar
                    End Select
                    If Not ItemToSelect Is Nothing Then
                        ' Matched by text, since ItemToSelect may belong to rows that were cleared
                        ' above.
                        If ActiveList.Text = ItemToSelect.Text Then
                            ActiveItem = ActiveList
                        End If
                    End If
                Next Rows
            Next Verschiebung
            ' Fills the three year columns, one year per pass. BeweglicheFeiertage supplies that
            ' year's movable dates in kar, ost, him, pfi, fro and bet, which go to the rows with
            ' digits 1 to 6. Every row is marked Tag "1" on the first pass.
            Fields = ValI(desc, False)
            For Verschiebung = 1 To 3
                BeweglicheFeiertage(CStr(Fields), kar, ost, him, pfi, fro, bet)
                For Rows = 0 To lvFTag.Count - 1
                    If Verschiebung = 1 Then
                        lvFTag.ListItems.Item(Rows).Tag = "1"
                    End If
                    Select Case Mid(lvFTag.Items.Item(Rows).Name, 8, 1)
                        Case "1" : lvFTag.xSubItems(Rows, Verschiebung) = kar
                        Case "2" : lvFTag.xSubItems(Rows, Verschiebung) = ost
                        Case "3" : lvFTag.xSubItems(Rows, Verschiebung) = him
                        Case "4" : lvFTag.xSubItems(Rows, Verschiebung) = pfi
                        Case "5" : lvFTag.xSubItems(Rows, Verschiebung) = fro
                        Case "6" : lvFTag.xSubItems(Rows, Verschiebung) = bet
                        Case Else
                            ' Other rows keep their first-year date. Later years repeat DD.MM.
                            ' from column 1 when their flag in ar(10) is "1"; otherwise the cell
                            ' becomes ten spaces, the blank marker tested on save, and Tag becomes
                            ' "0".
                            If Verschiebung > 1 Then
                                If Mid(ar(10), Rows + 1, 1) = "1" Then
                                    lvFTag.xSubItems(Rows, Verschiebung) = Mid(lvFTag.Items(Rows).SubItems(1).Text, 1, 6) & CStr(Fields)
                                Else
                                    lvFTag.xSubItems(Rows, Verschiebung) = Space(10)
                                    lvFTag.ListItems.Item(Rows).Tag = "0"
                                End If
                            End If
                    End Select
                Next Rows
                Fields = Fields + 1
            Next Verschiebung
            ' Write is offered only when the user may both insert and delete.
            cmdWrite.Enabled = InsertOk And DeleteOk
        End If
        ' In update mode single dated holidays from quadalin.Feiertage are merged in. Every cell
        ' DateCheck accepts is first gathered into a quoted database date list, so the query
        ' returns only rows whose date is not already shown.
        If CStr(Me.Tag) = "update" Then
            kar = ""
            For Rows = 0 To lvFTag.Count - 1
                For Verschiebung = 1 To 3
                    If DateCheck(lvFTag.Items(Rows).SubItems(Verschiebung).Text, SelectX) Then
                        If kar = "" Then
                            kar = "'" & Date10ToDb(SelectX) & "'"
                        Else
                            kar = kar & ",'" & Date10ToDb(SelectX) & "'"
                        End If
                    End If
                Next Verschiebung
            Next Rows
            Verschiebung = 3
            FieldNamen = "Beschreibung,Datum,FTagNextYearOk"
            Where = "where FTagKalenderNr=" & CStr(FTagKalenderNr) & " and not Datum in (" & kar & ")"
            ' Rows are counted first to size the buffer; the three fields are description, date
            ' and repeat flag.
            BasisDatum = Get_Count("quadalin.Feiertage", Where, 1, dbError)
            If dbError Then
                Exit Function
            End If
            ReDim Data(BasisDatum, Verschiebung)
            OrderName = "order by Datum"
            If Not ReadXRowsXFields("quadalin.Feiertage", FieldNamen, Where, OrderName, Verschiebung, BasisDatum, Data, 100, Rows, dbError, 0, 0) Then
                Data = Nothing
                Exit Function
            End If
            Fields = ValI(desc, False)
            For BasisDatum = 1 To Rows
                ' Characters 1-4 of the stored date are taken as the year, 6-7 as the month and
                ' 9-10 as the day; only the three shown years are used.
                Jahr = Mid(Data(BasisDatum, 2), 1, 4)
                If (Jahr = CStr(Fields)) Or (Jahr = CStr(Fields + 1)) Or (Jahr = CStr(Fields + 2)) Then
                    ost = Mid(Data(BasisDatum, 2), 9, 2)
                    kar = Mid(Data(BasisDatum, 2), 6, 2)
                    SelectX = kbF0_None & ost & kar
                    ' A holiday on a day and month already listed joins that row, so one row can
                    ' carry the same day in several years.
                    If lvFTag.ItemExists(SelectX) Then
                        ActiveList = lvFTag.Items.Item(SelectX)
                    Else
                        ActiveList = lvFTag.Items.Add(SelectX, Data(BasisDatum, 1), -1)
                        lvFTag.xSubItems(ActiveList.Index, 3) = "" ' a new row gets its three year columns, read below
                    End If
                    Rows = ActiveList.Index
                    ' Rows arrive ordered by date, so a current-year entry comes first and may set
                    ' columns 2 and 3 to ten spaces; later years fill only their own column and
                    ' pad earlier blank ones. A row for the next year only ends up blank, date,
                    ' blank.
                    If Jahr = CStr(Fields) Then
                        lvFTag.xSubItems(Rows, 1) = DateDbToGr(Data(BasisDatum, 2))
                        lvFTag.xSubItems(Rows, 2) = Space(10)
                        lvFTag.xSubItems(Rows, 3) = Space(10)
                    ElseIf Jahr = CStr(Fields + 1) Then
                        If Trim(lvFTag.Items(Rows).SubItems(1).Text) = "" Then
                            lvFTag.xSubItems(Rows, 1) = Space(10)
                        End If
                        lvFTag.xSubItems(Rows, 2) = DateDbToGr(Data(BasisDatum, 2))
                        lvFTag.xSubItems(Rows, 3) = Space(10)
                    ElseIf Jahr = CStr(Fields + 2) Then
                        If Trim(lvFTag.Items(Rows).SubItems(1).Text) = "" Then
                            lvFTag.xSubItems(Rows, 1) = Space(10)
                        End If
                        If Trim(lvFTag.Items(Rows).SubItems(2).Text) = "" Then
                            lvFTag.xSubItems(Rows, 2) = Space(10)
                        End If
                        lvFTag.xSubItems(Rows, 3) = DateDbToGr(Data(BasisDatum, 2))
                    End If
                    lvFTag.xSubItems(Rows, 4) = desc & kar & ost
                    ' A repeat flag of "1" puts the day and month into all three years and sets
                    ' Tag "1"; every merged row is checked because it exists in the table.
                    If Data(BasisDatum, 3) = "1" Then
                        lvFTag.xSubItems(Rows, 1) = ost & "." & kar & "." & CStr(Fields)
                        lvFTag.xSubItems(Rows, 2) = ost & "." & kar & "." & CStr(Fields + 1)
                        lvFTag.xSubItems(Rows, 3) = ost & "." & kar & "." & CStr(Fields + 2)
                        ActiveList.Tag = "1"
                    Else
                        ActiveList.Tag = "0"
                    End If
                    ActiveList.Checked = True
                End If
            Next BasisDatum
        End If
        ActiveList = Nothing
        ' Sorts once by the hidden YYYYMMDD column, then turns sorting off and drops the column,
        ' so lvFTag has four columns again for the next load.
        lvFTag.SortKey = 4
        lvFTag.Sort()
        lvFTag.SortKey = -1
        lvFTag.Columns.RemoveAt(4)
        lvFTag.Visible = True
        If Not ActiveItem Is Nothing Then
            xSetFocused(ActiveItem, True)
            ActiveItem = Nothing
        End If
        ' Without a match the first row is selected, and lvFTagItemClick then sets New and Delete
        ' for the selection.
        If lvFTag.SelectCount = 0 Then
            xSetFocused(lvFTag.Items(0), True)
        End If
        lvFTagItemClick()
        LoadFeiertage = True
        Exit Function
Cancel_Renamed:
		Exit Function
labelErr:
		MsgBoxDbg("LoadFeiertage()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume Cancel_Renamed
	End Function

	''' <summary>
	''' Adds one user holiday through feiertagF. The dialog's txtEdit(1).Tag is read as DD.MM.YYYY,
	''' with characters 1-2 as day, 4-5 as month and from 7 the year; txtEdit(2).Tag names a new
	''' row.
	''' </summary>
	Private Function InsertFeiertag() As Boolean
		Dim ActiveList As System.Windows.Forms.ListViewItem = Nothing
		Dim dlgResult As System.Windows.Forms.DialogResult
		Dim InsertNextYear As Boolean
		Dim ost, kar, Find, desc As String
		Dim him As String
		Dim Val1 As Integer
		Dim Val2 As Integer
		Dim minJahr As Integer

		On Error GoTo labelErr
		' Preset for the dialog: -2 as number, empty description and date, and this calendar's
		' number.
		With feiertag
			.FeiertagNr = -2
			.FeiertagDesc = ""
			.FeiertagDatum = ""

			.FTagKalenderNr = FTagKalenderNr
		End With
		feiertagF.Tag = "insert"
		dlgResult = feiertagF.ShowDialog()
		DoEvents(False)
		If dlgResult <> System.Windows.Forms.DialogResult.OK Then
			Exit Function
		End If

		InsertNextYear = (CStr(feiertagF.chkNextYear.Tag) = "1")
		ost = Mid(CStr(feiertagF.txtEdit(1).Tag), 1, 2)
		kar = Mid(CStr(feiertagF.txtEdit(1).Tag), 4, 2)
		' The key is kbF0_None & DD & MM, so an entry on a day and month already listed reuses
		' that row.
		Find = kbF0_None & ost & kar
		desc = ost & "." & kar & "."

		' minJahr is the current year, the year of the first date column.
		minJahr = ValI(Mid(DateString, 7, 4), False)

		' A repeat-every-year entry fills all three year columns with its day and month and gets
		' Tag "1".
		If InsertNextYear = True Then
			If lvFTag.ItemExists(Find) Then
				ActiveList = lvFTag.Items.Item(Find)
			Else
				ActiveList = lvFTag.Items.Add(Find, CStr(feiertagF.txtEdit(2).Tag), -1)
			End If
			Val1 = ActiveList.Index
			him = desc & CStr(minJahr) : lvFTag.xSubItems(Val1, 1) = him
			him = desc & CStr(minJahr + 1) : lvFTag.xSubItems(Val1, 2) = him
			him = desc & CStr(minJahr + 2) : lvFTag.xSubItems(Val1, 3) = him
			ActiveList.Tag = "1"
		Else
			' A one-time entry is placed only if its year is one of the three shown. Any other
			' year adds nothing, ActiveList stays Nothing and the function returns True without
			' saving.
			Val2 = ValI(Mid(CStr(feiertagF.txtEdit(1).Tag), 7), False)
			If (Val2 = minJahr) Or (Val2 = minJahr + 1) Or (Val2 = minJahr + 2) Then
				If lvFTag.ItemExists(Find) Then
					ActiveList = lvFTag.Items.Item(Find)
				Else
					ActiveList = lvFTag.Items.Add(Find, CStr(feiertagF.txtEdit(2).Tag), -1)
					lvFTag.xSubItems(ActiveList.Index, 3) = "" ' a new row gets its three year columns, read below
				End If
				Val1 = ActiveList.Index
				' Its year column gets the date and blank columns get ten spaces, the same layout
				' LoadFeiertage produces.
				If Val2 = minJahr Then
					him = desc & CStr(Val2) : lvFTag.xSubItems(Val1, 1) = him
					If Trim(lvFTag.Items(Val1).SubItems(2).Text) = "" Then
						lvFTag.xSubItems(Val1, 2) = Space(10)
					End If
					If Trim(lvFTag.Items(Val1).SubItems(3).Text) = "" Then
						lvFTag.xSubItems(Val1, 3) = Space(10)
					End If
				ElseIf Val2 = minJahr + 1 Then
					If Trim(lvFTag.Items(Val1).SubItems(1).Text) = "" Then
						lvFTag.xSubItems(Val1, 1) = Space(10)
					End If
					him = desc & CStr(Val2) : lvFTag.xSubItems(Val1, 2) = him
					If Trim(lvFTag.Items(Val1).SubItems(3).Text) = "" Then
						lvFTag.xSubItems(Val1, 3) = Space(10)
					End If
				ElseIf Val2 = minJahr + 2 Then
					If Trim(lvFTag.Items(Val1).SubItems(1).Text) = "" Then
						lvFTag.xSubItems(Val1, 1) = Space(10)
					End If
					If Trim(lvFTag.Items(Val1).SubItems(2).Text) = "" Then
						lvFTag.xSubItems(Val1, 2) = Space(10)
					End If
					him = desc & CStr(Val2) : lvFTag.xSubItems(Val1, 3) = him
				End If
				ActiveList.Tag = "0"
			End If
		End If
		' Saves, reloads with the new row reselected by text, then saves again from the rebuilt,
		' sorted list without checking that result. A failed first save keeps the row selected and
		' returns False.
		If Not ActiveList Is Nothing Then
			ActiveList.Checked = True
			If Not UpdateFTagKalender() Then
				xSetFocused(ActiveList, True)
				InsertFeiertag = False
				Exit Function
			End If
			If Not LoadFeiertage(ActiveList) Then
				InsertFeiertag = False
				Exit Function
			End If
			UpdateFTagKalender()
		End If
		InsertFeiertag = True
		Exit Function

labelExit:
		Exit Function

labelErr:
		MsgBoxDbg("InsertFeiertag()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
		Resume labelExit
	End Function

	''' <summary>
	''' ferienF receives the calendar number in its Tag and stores the period itself. This form only
	''' reloads lvFerien and reselects the row whose text matches the dialog's start and end Tags.
	''' </summary>
	Private Function InsertFerien() As Boolean
		Dim Start As String
		Dim Ende As String
		Dim vonbis As String
		Dim dlgResult As System.Windows.Forms.DialogResult

		ferienF.Tag = CStr(FTagKalenderNr)
		dlgResult = ferienF.ShowDialog()
		DoEvents(False)
		If dlgResult = System.Windows.Forms.DialogResult.OK Then
			Start = CStr(ferienF.txtEdit(1).Tag)
			Ende = CStr(ferienF.txtEdit(2).Tag)
			vonbis = Start & " - " & Ende
			If LoadFerien(vonbis) Then
				InsertFerien = True
			End If
		End If
	End Function

	''' <summary>
	''' Deletes the selected user holiday. After confirmation its stored rows for the dated cells
	''' are removed, then the row leaves the list and the calendar is saved and reloaded. Finally
	''' the main window's lists and online clients are refreshed.
	''' </summary>
	Private Function DeleteFeiertage() As Boolean
        Dim ActiveList As System.Windows.Forms.ListViewItem
        Dim Where As String
        Dim Datums As String = ""
        Dim SelectedDates As String = ""
        Dim SQLcmd As String
        Dim SqlCount As Integer
        Dim FieldDesc As String
        Dim dbError As Boolean
        Dim JMAX As Integer
        Dim errorReturn As Boolean
        Dim GeloeschterFeiertag As Integer = 0

        On Error GoTo labelErr
        ActiveList = lvFTag.SelectedItem
        If ActiveList Is Nothing Then
            BeepZ()
            Exit Function
        End If
        ' A SelectedItem alone is not enough; the item must also be selected.
        If Not ActiveList.Selected Then
            BeepZ()
            Exit Function
        End If

        ' Every non-blank year cell adds its date twice: quoted in database form for the query,
        ' and as shown for the prompt and log.
        For JMAX = 1 To 3
            If Trim(ActiveList.SubItems(JMAX).Text) <> "" Then
                Datums = AddByComma(Datums, AddHk(Date10ToDb(ActiveList.SubItems(JMAX).Text)))
                SelectedDates = AddByComma(SelectedDates, ActiveList.SubItems(JMAX).Text)
            End If
        Next JMAX
        Where = Using2S(" where FTagKalenderNr=# and Datum in (#)", CStr(FTagKalenderNr), Datums)
        SqlCount = Get_Count("quadalin.Feiertage", Where, 0, dbError)
        If dbError Then
            Exit Function
        End If
        ' With no stored rows nothing is asked or deleted, but the row is still removed from the
        ' list and the packed strings saved.
        If SqlCount > 0 Then
            FieldDesc = Using1S(LG(466), SelectedDates)
            If Not MsgBox1(FieldDesc, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                Exit Function
            End If
            SQLcmd = "DELETE FROM quadalin.Feiertage" & Where
            If Not SQL_ExecDeleteStatement(TBL_FEIERTAG, "", SelectedDates, SQLcmd, 100, errorReturn, bediener, GeloeschterFeiertag, False) Then
                Exit Function
            End If
        End If

        ' Removal comes before UpdateFTagKalender so the repacked strings no longer hold the row.
        lvFTag.Items.RemoveAt(ActiveList.Index)
        If Not UpdateFTagKalender() Then Exit Function
        If Not LoadFeiertage(Nothing) Then Exit Function
        ' Refreshes only when rows were deleted. The main lists reload when the selected tree
        ' node's second part is set, and "FE" is sent.
        If SqlCount > 0 Then
            FieldDesc = els5F.tv1.SelectedNode.Name
            If TVLV_SplitX(FieldDesc, 1) <> "" Then
                Get_FtageShort_lv1(els5F.lv1, FieldDesc)
                Get_Ftage_lv2(FTagKalenderNr, els5F.lv2, -1, True)
            End If
            Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)
        End If
        DeleteFeiertage = True
        Exit Function
labelExit:
        Exit Function
labelErr:
        MsgBoxDbg("DeleteFeiertage()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume labelExit
    End Function

	Private Function DeleteFerien() As Boolean
		Dim ActiveList As System.Windows.Forms.ListViewItem
		Dim Where As String
        Dim ausgabeTxt As String
        Dim SQLcmd As String
        Dim SqlCount As Integer
		Dim FieldDesc As String
		Dim dbError As Boolean
		Dim errorReturn As Boolean
        Dim GeloeschterFeiertag As Integer = 0
        Dim FerienNr As Integer

        On Error GoTo labelErr
        ActiveList = lvFerien.SelectedItem
        If ActiveList Is Nothing Then
            BeepZ()
            Exit Function
        End If
        If Not ActiveList.Selected Then
            BeepZ()
            Exit Function
        End If
        ' FerienNr comes back from the key, from the sixth character after "FNNR-". The prompt
        ' uses the first 23 characters, which is DD.MM.YYYY - DD.MM.YYYY (10 + 3 + 10) without the
        ' weekdays.
        FerienNr = ValI(Mid(ActiveList.Name, 6), False)
        ausgabeTxt = Mid(ActiveList.Text, 1, 23)
        Where = " where FTagKalenderNr=# and FerienNr=#"
        Where = Using2S(Where, CStr(FTagKalenderNr), CStr(FerienNr))
        SqlCount = Get_Count("quadalin.Ferientage", Where, 0, dbError)
        If dbError Then
            Exit Function
        End If
        If SqlCount > 0 Then
            FieldDesc = Using1S(LG(1231), ausgabeTxt)
            If Not MsgBox1(FieldDesc, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                Exit Function
            End If
            SQLcmd = "DELETE FROM quadalin.Ferientage" & Where
            If Not SQL_ExecDeleteStatement(TBL_FERIEN, "", ausgabeTxt, SQLcmd, 100, errorReturn, bediener, GeloeschterFeiertag, False) Then
                Exit Function
            End If
        End If
        ' The row is removed and the list reloaded, and LoadFerien selects the first remaining
        ' period; "FN" is sent only when a row was deleted.
        lvFerien.Items.RemoveAt(ActiveList.Index)
        If Not LoadFerien("") Then Exit Function
        If SqlCount > 0 Then
            Send_OnlineCmd("FN", 0, 0, "null", True, 0, False)
        End If
        DeleteFerien = True
        Exit Function
labelExit:
        Exit Function
labelErr:
        MsgBoxDbg("DeleteFerien()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume labelExit
    End Function

	''' <summary>
	''' Aligns quadalin.Feiertage with lvFTag for today and later. It deletes past rows, inserts
	''' checked dates that have no row, updates the description or FTagNextYearOk of existing rows,
	''' and deletes rows for unchecked dates. Returns False when nothing changed or on any failure.
	''' </summary>
	Private Function WriteFeiertage() As Boolean
		Dim Datum As String
		Dim Where As String

		Dim dbError As Boolean
		Dim errorReturn As Boolean
		Dim prevYear As Integer
		Dim tsDB As String
		Dim Fields, rows, sRows As Integer
		Dim [cdate] As Integer
		Dim HelpPtrValue As Integer
		Dim FTagNextYearOk As String
		Dim FeiertagDesc As String
		Dim ausgabeFeiertagTxt, TableFieldValue, InsertFields, SQLcmd As String
		Dim GeloeschterFeiertag As Integer = 0

		On Error GoTo labelErr
		' First removes this calendar's rows dated before today; they are counted with the later
		' deletions in sRows.
		Where = " where FTagKalenderNr=" & CStr(FTagKalenderNr) & " and Datum < " & "date(now(*))"
		sRows = Get_Count("quadalin.Feiertage", Where, 0, dbError)
		If dbError Then
			Exit Function
		End If
		If sRows > 0 Then
			SQLcmd = "delete from quadalin.Feiertage" & Where
			ausgabeFeiertagTxt = LG(335) & " < " & DateIntegerToGr(DateToInteger())
			If Not SQL_ExecDeleteStatement(TBL_FEIERTAG, "", ausgabeFeiertagTxt, SQLcmd, 100, errorReturn, bediener, GeloeschterFeiertag, False) Then
				Exit Function
			End If
		End If

		' [cdate] is today as an integer; cells before it are skipped, so past dates are neither
		' inserted nor deleted.
		[cdate] = DateToInteger()
		' Walks year columns 1 to 3 and, in each, every row; cells holding ten spaces are blank
		' and skipped.
		For HelpPtrValue = 1 To 3
			For Fields = 0 To lvFTag.Items.Count - 1
				' The row's name is escaped with CheckSql, and its Tag is written as
				' FTagNextYearOk.
				FeiertagDesc = CheckSql(lvFTag.Items.Item(Fields).Text, True)
				FTagNextYearOk = CStr(lvFTag.Items.Item(Fields).Tag)
				Datum = lvFTag.Items.Item(Fields).SubItems.Item(HelpPtrValue).Text
				If Datum <> StringS(" ", 10) Then
					If (Date10ToInteger(Datum) >= [cdate]) Then
						'neue Feiertage
                        tsDB = AddHk(Date10ToDb(Datum))
                        TableFieldValue = "FeiertagsNr"
                        Where = "where FTagKalenderNr=" & CStr(FTagKalenderNr)
                        Where = Where & " and Datum=" & tsDB
                        ' FeiertagsNr of an existing row for this calendar and date; an empty
                        ' result means no row exists.
                        SQLcmd = Get_Field("quadalin.Feiertage", TableFieldValue, Where, dbError, False)
                        If dbError Then
                            Exit Function
                        End If
                        If SQLcmd = "" Then
                            ' No row: checked cells are inserted and unchecked ones left alone,
                            ' with prevYear counting inserts. Under MS SQL the key value is left
                            ' out of the list; otherwise it is passed as null.
                            If lvFTag.Items.Item(Fields).Checked Then
                                If USE_MSSQL Then
                                    InsertFields = ""
                                Else
                                    InsertFields = "null,"
                                End If
                                InsertFields = InsertFields & AddHk(FeiertagDesc) & ","
                                InsertFields = InsertFields & tsDB & ","
                                InsertFields = InsertFields & CStr(FTagKalenderNr) & ","
                                InsertFields = InsertFields & FTagNextYearOk & ","
                                InsertFields = InsertFields & "now(*),'" & bediener & "',"
                                InsertFields = InsertFields & CStr(GeloeschterFeiertag)
                                Where = Using2S("insert into # values(#)", "quadalin.Feiertage", InsertFields)
                                ausgabeFeiertagTxt = Format2(Datum, FeiertagDesc)
                                If Not SQL_ExecInsertStatement(TBL_FEIERTAG, "", ausgabeFeiertagTxt, Where, -196, errorReturn, bediener, GeloeschterFeiertag, False) Then
                                    Exit Function
                                End If
                                prevYear = prevYear + 1
                            End If
                        Else 'update
                            ' Existing row and checked: Beschreibung and FTagNextYearOk are read
                            ' back, and only differing fields are updated, each listed in the log
                            ' text; rows counts updates.
                            If lvFTag.Items.Item(Fields).Checked Then
                                TableFieldValue = "Beschreibung"
                                InsertFields = Get_Field("quadalin.Feiertage", TableFieldValue, Where, dbError, False)
                                If dbError Then
                                    Exit Function
                                End If
                                TableFieldValue = "FTagNextYearOk"
                                tsDB = Get_Field("quadalin.Feiertage", TableFieldValue, Where, dbError, False)
                                If dbError Then
                                    Exit Function
                                End If
                                If (InsertFields <> FeiertagDesc) Or (tsDB <> FTagNextYearOk) Then
                                    ausgabeFeiertagTxt = Datum & " : "
                                    TableFieldValue = ""
                                    If InsertFields <> FeiertagDesc Then
                                        TableFieldValue = "Beschreibung='" & FeiertagDesc & "',"
                                        ausgabeFeiertagTxt = AddByComma(ausgabeFeiertagTxt, Using2S("# -> #", InsertFields, FeiertagDesc))
                                    End If
                                    If tsDB <> FTagNextYearOk Then
                                        TableFieldValue = TableFieldValue & "FTagNextYearOk=" & FTagNextYearOk & ","
                                        ausgabeFeiertagTxt = AddByComma(ausgabeFeiertagTxt, Using2S("#=#", feiertagF.chkNextYear.Text, FTagNextYearOk))
                                    End If
                                    TableFieldValue = TableFieldValue & "letzteaenderung_am=now(*), "
                                    TableFieldValue = TableFieldValue & Using1S("letzteaenderung_von='#'", bediener)
                                    SQLcmd = Using2S("update # set # ", "quadalin.Feiertage", TableFieldValue) & Where
                                    If Not SQL_ExecUpdateStatement(TBL_FEIERTAG, "", ausgabeFeiertagTxt, SQLcmd, 0, errorReturn, bediener, GeloeschterFeiertag, False) Then
                                        Exit Function
                                    End If
                                    rows = rows + 1
                                End If
                            Else
                                'Datum des Feiertags löschen
                                Where = "where FeiertagsNr=" & SQLcmd
                                SQLcmd = Using2S("DELETE FROM # #", "quadalin.Feiertage", Where)
                                ausgabeFeiertagTxt = Format2(Datum, FeiertagDesc)
                                If Not SQL_ExecDeleteStatement(TBL_FEIERTAG, "", ausgabeFeiertagTxt, SQLcmd, 100, errorReturn, bediener, GeloeschterFeiertag, False) Then
                                    Exit Function
                                End If
                                sRows = sRows + 1
                            End If
                        End If
                    End If
                End If
            Next Fields
        Next HelpPtrValue
        ' Write is turned off in every case from here. With no insert, update or delete the
        ' function returns False without a Commit.
        cmdWrite.Enabled = False
        If (prevYear = 0) And (sRows = 0) And (rows = 0) Then
            Exit Function
        End If
        ' A failed Commit triggers Rollback and returns False.
        If Not Commit() Then
            Rollback()
            Exit Function
        End If
        ' The main lists reload only when the selected tree node's second part is set.
        Datum = els5F.tv1.SelectedNode.Name
        If TVLV_SplitX(Datum, 1) <> "" Then
            Datum = "tvlv-ftagkl_" & CStr(FTagKalenderNr)
            Get_FtageShort_lv1(els5F.lv1, Datum)
            Get_Ftage_lv2(FTagKalenderNr, els5F.lv2, -1, True)
        End If
        Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)
        ' The summary shows the counts of inserts, updates and deletions gathered above.
        ausgabeFeiertagTxt = LG(335) & vbNewLine & StringS("_", 15) & Space(10) & vbNewLine & vbNewLine
        ausgabeFeiertagTxt = ausgabeFeiertagTxt & LG(427) & ": " & CStr(prevYear) & vbNewLine
        ausgabeFeiertagTxt = ausgabeFeiertagTxt & LG(428) & ": " & CStr(rows) & vbNewLine
        ausgabeFeiertagTxt = ausgabeFeiertagTxt & LG(429) & ": " & CStr(sRows)
        MsgBox1(ausgabeFeiertagTxt, MsgBoxStyle.Information, "")
        WriteFeiertage = True
        Exit Function

labelExit:
        Exit Function

labelErr:
        MsgBoxDbg("WriteFeiertage()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume labelExit
    End Function

    ''' <summary>
    ''' Builds the 17 default rows for a new calendar. Each row gets its name and its dates for the
    ''' current year and the next two: fixed dates as strings, movable ones from
    ''' BeweglicheFeiertage. Then come the default checks, the keys and a sort key. Every row gets
    ''' Tag "1", so its date repeats in all three years.
    ''' </summary>
    Private Sub Init_Ftag_lv()
        Dim CheckYear, [cdate] As Integer

        Dim kar, ost, him, pfi, fro, bet As String

        On Error GoTo labelErr
        kar = "" : ost = "" : him = "" : pfi = "" : fro = "" : bet = ""
        'feste Feiertage
        With lvFTag.Items
            .Add(LG(1206))
            .Add(LG(1207))
            .Add(LG(1208))
            .Add(LG(1209))
            .Add(LG(1210))
            .Add(LG(1211))
            .Add(LG(1212))
            .Add(LG(1213))
            .Add(LG(1214))
            .Add(LG(1215))
            .Add(LG(1216))
            .Add(LG(1217))
            .Add(LG(1218))
            .Add(LG(1219))
            .Add(LG(1220))
            .Add(LG(1221))
            .Add(LG(1222))
        End With

        With lvFTag
            CheckYear = ValI(Mid(DateString, 7, 4), False)

            ' One pass per year column; CheckYear goes up by one at the end of each pass.
            For [cdate] = 1 To 3
                BeweglicheFeiertage(CStr(CheckYear), kar, ost, him, pfi, fro, bet)
                'freie Tage
                .xSubItems(0, [cdate]) = "01.01." & CStr(CheckYear) 'Neujahr
                .xSubItems(1, [cdate]) = "06.01." & CStr(CheckYear) 'Heilige Drei Könige
                'veraenderliche Feiertage
                .xSubItems(2, [cdate]) = kar
                .xSubItems(3, [cdate]) = ost
                .xSubItems(4, [cdate]) = "01.05." & CStr(CheckYear)
                .xSubItems(5, [cdate]) = him 'Christi Himmelfahrt
                .xSubItems(6, [cdate]) = pfi 'Pfingstmontag
                .xSubItems(7, [cdate]) = fro 'Fronleichnam
                'feste Tage
                .xSubItems(8, [cdate]) = "15.08." & CStr(CheckYear) 'Maria Himmelfahrt
                .xSubItems(9, [cdate]) = "03.10." & CStr(CheckYear) 'Tag der Deutschen Einheit
                .xSubItems(10, [cdate]) = "31.10." & CStr(CheckYear) 'Reformationstag
                .xSubItems(11, [cdate]) = "01.11." & CStr(CheckYear) 'Allerheiligen

                .xSubItems(12, [cdate]) = bet 'Buss- und Bettag
                .xSubItems(13, [cdate]) = "24.12." & CStr(CheckYear) 'Heilig Abend
                .xSubItems(14, [cdate]) = "25.12." & CStr(CheckYear) '1. Feiertag Weihnachten
                .xSubItems(15, [cdate]) = "26.12." & CStr(CheckYear) '2. Feiertag Weihnachten
                .xSubItems(16, [cdate]) = "31.12." & CStr(CheckYear) 'Silvester
                CheckYear = CheckYear + 1
            Next [cdate]
            ' Rows 0, 2, 3, 4, 5, 6, 9, 14 and 15 start checked; the others are listed but not
            ' written by WriteFeiertage until checked.
            .Items.Item(0).Checked = True
            .Items.Item(2).Checked = True
            .Items.Item(3).Checked = True
            .Items.Item(4).Checked = True
            .Items.Item(5).Checked = True
            .Items.Item(6).Checked = True
            .Items.Item(9).Checked = True
            .Items.Item(14).Checked = True
            .Items.Item(15).Checked = True

            ' Keys follow the row order: fixed dates use DDMM after kbF0_None, and movable rows
            ' use their numbered constant.
            .Items.Item(0).Name = kbF0_None & "0101"
            .Items.Item(1).Name = kbF0_None & "0601"
            .Items.Item(2).Name = kbF1_KarFre
            .Items.Item(3).Name = kbF2_OstMon
            .Items.Item(4).Name = kbF0_None & "0105"
            .Items.Item(5).Name = kbF3_ChrHim
            .Items.Item(6).Name = kbF4_PfiMon
            .Items.Item(7).Name = kbF5_FroLei
            .Items.Item(8).Name = kbF0_None & "1508"
            .Items.Item(9).Name = kbF0_None & "0310"
            .Items.Item(10).Name = kbF0_None & "3110"
            .Items.Item(11).Name = kbF0_None & "0111"
            .Items.Item(12).Name = kbF6_BetTag
            .Items.Item(13).Name = kbF0_None & "2412"
            .Items.Item(14).Name = kbF0_None & "2512"
            .Items.Item(15).Name = kbF0_None & "2612"
            .Items.Item(16).Name = kbF0_None & "3112"

            ' Column 4 gets the first-year date as an integer, which LoadFeiertage sorts by before
            ' dropping the column.
            For [cdate] = 0 To 16
                .xSubItems([cdate], 4) = CStr(Date10ToInteger(.Items([cdate]).SubItems(1).Text))
                .Items.Item([cdate]).Tag = "1"
            Next [cdate]
        End With
labelExit:
        Exit Sub

labelErr:
        MsgBoxDbg("Init_FTag_lv()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume labelExit
    End Sub

	''' <summary>
	''' Switches between the holiday and vacation lists. Key_nothing in the Tag keeps the handler
	''' idle while the selection is set in code. The statics remember Write and Ok on leaving the
	''' holiday list, since both are off for vacations and restored on return.
	''' </summary>
	Private Sub cbSelect_ClickX() Handles cbSelect.ClickX
		Static UseWrite As Boolean
		Static UseOk As Boolean
		If CStr(cbSelect.Tag) <> "Key_nothing" Then
			If cbSelect.ListIndex = 0 Then
				lvFTag.Visible = True
				lvFerien.Visible = False

				cmdWrite.Enabled = UseWrite
				cmdOk.Enabled = UseOk

				lvFTagItemClick()
                UseFerien = False
                ' HelpContextID follows the shown list, so F1 opens the matching help page.
                HelpContextID = 4410
            Else
                lvFerien.Visible = True
                lvFTag.Visible = False

                'store cmdWrite and cmdOK
                UseWrite = cmdWrite.Enabled
                UseOk = cmdOk.Enabled

                cmdWrite.Enabled = False
				cmdOk.Enabled = False
				lvFerienItemClick()
                UseFerien = True
                HelpContextID = 4420
            End If
        End If
	End Sub

	''' <summary>
	''' Runs only when not busy; the wait cursor is the busy flag and is reset afterwards.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		If MousePointer = 0 Then
			MousePointer = 11
			If UseFerien Then
				DeleteFerien()
			Else
				DeleteFeiertage()
			End If
			MousePointer = 0
		End If
	End Sub

	''' <summary>
	''' Escape first ends a running label edit by moving focus, keeping the form open with
	''' DialogResult None. While busy it only beeps. With unsaved changes, shown by an enabled Ok,
	''' the user may save first; then the form closes with Cancel.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		If LabelEditActive Then
			LabelEditActive = False

			System.Windows.Forms.SendKeys.SendWait("{Tab}")

            xSetFocus(lvFTag, False)

			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		If MousePointer <> 0 Then
			BeepZ()
			' Abbruch - warum auch immer
			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		If cmdOk.Enabled Then
			If MsgBox1(LG(1198), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
				cmdOk_Click(cmdOk, New System.EventArgs())
			End If
		End If

		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

	''' <summary>
	''' Same busy guard; UseFerien chooses between the vacation and holiday insert.
	''' </summary>
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		If MousePointer = 0 Then
			MousePointer = 11
			If UseFerien Then
				InsertFerien()
			Else
				InsertFeiertag()
			End If
			MousePointer = 0
		End If
	End Sub

	''' <summary>
	''' UpdateFTagKalender saves the calendar and, when the user may insert and delete, also runs
	''' WriteFeiertage.
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If MousePointer = 0 Then
			MousePointer = 11
            UpdateFTagKalender()
            MousePointer = 0
		End If
	End Sub

    ''' <summary>
    ''' Saves the calendar row. It rebuilds the packed strings from lvFTag, compares them with ar()
    ''' and updates only changed columns, or inserts a new row with the first free number. Returns
    ''' False on an empty description or on failure. WriteFeiertage then runs when the user may
    ''' insert and delete, even if nothing changed here.
    ''' </summary>
    Private Function UpdateFTagKalender() As Boolean
        Dim node As System.Windows.Forms.TreeNode
        Dim CheckSql1, CheckSql2, CheckSql3 As String
        Dim JMAX As Integer
        Dim kar As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
        Dim UpdateAusgabeTxt, UpdateAusgabeStatement, Where, ausgabe1 As String
        Dim Beschreibung, weiter, FeiertageChanged, TagMonatChanged, BewegNrChanged, NextYearChanged As Boolean
        Dim Feiertage, TagMonat, BewegNr, FTagNextYearOk As String
        Dim Feierzaehler, dCount, fCount As Integer
        Dim SearchNodeKey As String
        Dim TestNodeKey As String
        Dim dbError As Boolean
        Dim tsFTag(4) As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
        Dim FTagMoTag, FTagRow, HelpPtrValue As Integer

        On Error GoTo labelErr
        ' Four 400-character buffers start from the stored packed columns; FixedLengthString pads
        ' or cuts each value to that width, and kar holds one 40-character slot.
        For JMAX = 1 To 4
            tsFTag(JMAX) = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(FTAGLEN10, " ")
        Next JMAX
        kar = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(FTAGLEN, " ")
        'ist nur ein soll-ist vergleich ar() (ist aus tabelle bzw. bei neuen felder aus laenderdaten
        '   txtEdit() wenn user aendert
        For JMAX = 1 To MAX_EDIT
            ' The description is escaped in place, so the text box then holds the escaped text; an
            ' empty one aborts with False.
            CheckSql2 = DATABASE.CheckSql(txtEdit(JMAX).Text, True)
            txtEdit(JMAX).Text = CheckSql2
        Next JMAX
        For JMAX = 1 To MAX_EDIT
            CheckSql2 = txtEdit(JMAX).Text
            If CheckSql2 = "" Then
                BeepZ()
                xSetFocus(txtEdit(JMAX), False)
                UpdateFTagKalender = False
                Exit Function
            End If
        Next JMAX
        For JMAX = 1 To 4
            tsFTag(JMAX).Value = ar(JMAX + 2)
        Next JMAX
        Feiertage = "" : TagMonat = "" : BewegNr = "" : FTagNextYearOk = ""
        dCount = 0 : fCount = 0

        ' Packs the list in order. dCount walks the rows and fCount counts the rows packed so far.
        ' Rows with ten spaces in the first year column are not packed, so fCount can trail
        ' dCount.
        For JMAX = 1 To 4
            For HelpPtrValue = 0 To 9
                dCount = dCount + 1
                ' Past the last row, the slot at fCount is blanked if it still held text. This
                ' drops a leftover description when the list got shorter, and both loops end.
                If (dCount > lvFTag.Items.Count) Or (dCount > FTAGLEN) Then
                    If dCount < FTAGLEN Then
                        FTagMoTag = (fCount \ 10) + 1
                        FTagRow = (fCount Mod 10)
                        CheckSql1 = Mid(tsFTag(FTagMoTag).Value, FTagRow * FTAGLEN + 1, FTAGLEN)
                        If CheckSql1 <> Space(FTAGLEN) Then
                            Mid(tsFTag(FTagMoTag).Value, FTagRow * FTAGLEN + 1, FTAGLEN) = Space(FTAGLEN)
                            Beschreibung = True
                        End If
                    End If
                    JMAX = 4
                    Exit For
                End If
                If lvFTag.Items.Item(dCount - 1).SubItems(1).Text <> Space(10) Then
                    ' Slot position: fCount 13 gives buffer 13 \ 10 + 1 = 2 and row 3, characters
                    ' 121 to 160.
                    FTagMoTag = (fCount \ 10) + 1
                    FTagRow = (fCount Mod 10)
                    fCount = fCount + 1
                    CheckSql1 = Mid(tsFTag(FTagMoTag).Value, FTagRow * FTAGLEN + 1, FTAGLEN)
                    ' The escaped name is padded to 40 characters before it is compared with the
                    ' stored slot.
                    kar.Value = CheckSql(lvFTag.Items.Item(dCount - 1).Text, False)
                    If kar.Value <> CheckSql1 Then
                        Mid(tsFTag(FTagMoTag).Value, FTagRow * FTAGLEN + 1, FTAGLEN) = kar.Value
                        Beschreibung = True
                    End If
                    ' Day and month from column 1 (DD.MM.YYYY) become four characters, compared
                    ' with the same place in ar(8).
                    SearchNodeKey = Mid(ar(8), (fCount - 1) * 4 + 1, 4)
                    TestNodeKey = Mid(lvFTag.Items.Item(dCount - 1).SubItems(1).Text, 1, 2) & Mid(lvFTag.Items.Item(dCount - 1).SubItems(1).Text, 4, 2)
                    TagMonat = TagMonat & TestNodeKey
                    ' Each Changed flag latches at the first differing character; the strings are
                    ' rebuilt in full either way.
                    If Not TagMonatChanged Then
                        TagMonatChanged = (TestNodeKey <> SearchNodeKey)
                    End If

                    CheckSql1 = Mid(ar(7), fCount, 1)
                    If lvFTag.Items.Item(dCount - 1).Checked Then
                        CheckSql2 = "1"
                    Else
                        CheckSql2 = "0"
                    End If
                    Feiertage = Feiertage & CheckSql2
                    If Not FeiertageChanged Then
                        FeiertageChanged = CheckSql2 <> CheckSql1
                    End If

                    SearchNodeKey = Mid(ar(9), fCount, 1)
                    TestNodeKey = Mid(lvFTag.Items.Item(dCount - 1).Name, 8, 1)
                    BewegNr = BewegNr & TestNodeKey
                    If Not BewegNrChanged Then
                        BewegNrChanged = TestNodeKey <> SearchNodeKey
                    End If

                    ' The repeat flag is "1" only when both later year columns hold something.
                    CheckSql2 = Mid(ar(10), fCount, 1)
                    If (Trim(lvFTag.Items.Item(dCount - 1).SubItems(2).Text) = "") Or (Trim(lvFTag.Items.Item(dCount - 1).SubItems(3).Text) = "") Then
                        CheckSql3 = "0"
                    Else
                        CheckSql3 = "1"
                    End If
                    FTagNextYearOk = FTagNextYearOk & CheckSql3
                    If Not NextYearChanged Then
                        NextYearChanged = CheckSql3 <> CheckSql2
                    End If
                End If
            Next HelpPtrValue
        Next JMAX
        ' Equal prefixes can hide added or removed holidays, so a length difference also counts as
        ' a change.
        If Not FeiertageChanged Then
            FeiertageChanged = Len(Feiertage) <> Len(ar(7))
        End If
        If Not TagMonatChanged Then
            TagMonatChanged = Len(TagMonat) <> Len(ar(8))
        End If
        If Not BewegNrChanged Then
            BewegNrChanged = Len(BewegNr) <> Len(ar(9))
        End If
        If Not NextYearChanged Then
            NextYearChanged = Len(FTagNextYearOk) <> Len(ar(10))
        End If

        Feierzaehler = 0
        Select Case CStr(Me.Tag)
            Case "update"
                ' weiter is true when the description differs from the stored one.
                FTagKalenderNr = ValI(txtEdit(0).Text, False)
                weiter = (txtEdit(1).Text <> ar(1 + 1))
                ' Nothing changed: skips the SQL, but still reaches the WriteFeiertage step; no
                ' failure, so the callers go on (DeleteFeiertage commits its dated rows' delete).
                If (Not weiter) And (Not Beschreibung) And (Not FeiertageChanged) And (Not TagMonatChanged) And (Not BewegNrChanged) And (Not NextYearChanged) Then
                    UpdateFTagKalender = True
                    GoTo Cancel_Renamed
                End If
                ' Only changed columns go into SET; last change time and user are always written.
                CheckSql1 = Using1S("update # ", ftklTable)
                ausgabe1 = ""
                UpdateAusgabeTxt = ar(1 + 1)
                If weiter Then
                    ausgabe1 = ausgabe1 & "Beschreibung='" & txtEdit(1).Text & "', "
                End If
                If Beschreibung Then
                    ausgabe1 = ausgabe1 & "FeiertageDesc1='" & Microsoft.VisualBasic.RTrim(tsFTag(1).Value) & "',"
                    ausgabe1 = ausgabe1 & "FeiertageDesc2='" & Microsoft.VisualBasic.RTrim(tsFTag(2).Value) & "',"
                    ausgabe1 = ausgabe1 & "FeiertageDesc3='" & Microsoft.VisualBasic.RTrim(tsFTag(3).Value) & "',"
                    ausgabe1 = ausgabe1 & "FeiertageDesc4='" & Microsoft.VisualBasic.RTrim(tsFTag(4).Value) & "',"
                End If
                If FeiertageChanged Then
                    ausgabe1 = ausgabe1 & "FeiertageOk='" & Feiertage & "',"
                End If
                If TagMonatChanged Then
                    ausgabe1 = ausgabe1 & "TagMonat='" & TagMonat & "',"
                End If
                If BewegNrChanged Then
                    ausgabe1 = ausgabe1 & "FTagBewegNr='" & BewegNr & "',"
                End If
                If NextYearChanged Then
                    ausgabe1 = ausgabe1 & "FTagNextYearOk='" & FTagNextYearOk & "',"
                End If
                ausgabe1 = ausgabe1 & "letzteaenderung_am=now(*),"
                ausgabe1 = ausgabe1 & Using1S("letzteaenderung_von='#'", bediener)
                Where = Using2S("set # where FTagKalenderNr=#", ausgabe1, txtEdit(0).Text)
                UpdateAusgabeStatement = CheckSql1 & Where
                If Not SQL_ExecUpdateStatement(TBL_FTAGKALENDER, "", UpdateAusgabeTxt, UpdateAusgabeStatement, 0, dbError, bediener, Feierzaehler, True) Then
                    UpdateFTagKalender = False
                    Exit Function
                End If
            Case Else
                ' A new calendar takes the first free number and inserts all 13 columns in the
                ' order of ar, with Feierzaehler 0 last.
                FTagKalenderNr = Get_FirstFree_FTagKalenderNr(dbError)
                If dbError Then
                    UpdateFTagKalender = False
                    Exit Function
                End If
                CheckSql1 = FTagKalenderNr & ",'"
                CheckSql1 = CheckSql1 & txtEdit(1).Text & "','"
                CheckSql1 = CheckSql1 & Microsoft.VisualBasic.RTrim(tsFTag(1).Value) & "','"
                CheckSql1 = CheckSql1 & Microsoft.VisualBasic.RTrim(tsFTag(2).Value) & "','"
                CheckSql1 = CheckSql1 & Microsoft.VisualBasic.RTrim(tsFTag(3).Value) & "','"
                CheckSql1 = CheckSql1 & Microsoft.VisualBasic.RTrim(tsFTag(4).Value) & "','"
                CheckSql1 = CheckSql1 & Feiertage & "','"
                CheckSql1 = CheckSql1 & TagMonat & "','"
                CheckSql1 = CheckSql1 & BewegNr & "','"
                CheckSql1 = CheckSql1 & FTagNextYearOk & "',"
                CheckSql1 = CheckSql1 & "now(*),'" & bediener & "',"
                CheckSql1 = CheckSql1 & Feierzaehler

                UpdateAusgabeStatement = Using2S("insert into # values(#)", ftklTable, CheckSql1)
                UpdateAusgabeTxt = txtEdit(1).Text
                If Not SQL_ExecInsertStatement(TBL_FTAGKALENDER, "", UpdateAusgabeTxt, UpdateAusgabeStatement, -196, dbError, bediener, Feierzaehler, True) Then
                    UpdateFTagKalender = False
                    Exit Function
                End If
                ar(1) = CStr(FTagKalenderNr)
                txtEdit(0).Text = ar(1)
        End Select
        ' ar takes the written values so the next save compares against them.
        ar(1 + 1) = txtEdit(1).Text
        ar(2 + 1) = tsFTag(1).Value
        ar(3 + 1) = tsFTag(2).Value
        ar(4 + 1) = tsFTag(3).Value
        ar(5 + 1) = tsFTag(4).Value
        ar(6 + 1) = Feiertage
        ar(7 + 1) = TagMonat
        ar(8 + 1) = BewegNr
        ar(9 + 1) = FTagNextYearOk

        ' A renamed calendar is renamed in the main window's tree and lists. A new one reloads
        ' them, and the form switches to update so New and Delete become available and further
        ' saves update the row.
        If CStr(Me.Tag) = "update" Then
            If weiter Then
                ausgabe1 = "FTKL-" & Str0(FTagKalenderNr, 3)
                Where = TvlvFTagKlKey(ausgabe1)
                If els5F.tv1.NodeExists(Where) Then
                    node = els5F.tv1.FindNode(Where)
                    If Not node Is Nothing Then
                        node.Text = txtEdit(1).Text
                        node = Nothing
                    End If
                End If
                If els5F.lv1.ItemExists(Where) Then
                    els5F.lv1.ListItems(Where).Text = txtEdit(1).Text
                End If
                If els5F.lv2.ItemExists(ausgabe1) Then
                    els5F.lv2.ListItems(ausgabe1).Text = txtEdit(1).Text
                End If
            End If
        Else
            Get_FTagKalenderShort_lv1(els5F.lv1)
            Get_FTagKalender_lv2(FTagKalenderNr, els5F.lv2, True)
            NodeUnExpand(els5F.tv1.SelectedNode)
            els5F.Refresh_tv1(True, False, True)
            Me.Tag = "update"
        End If

        UpdateFTagKalender = True

Cancel_Renamed:
        ' Reached on success and on no change: Ok turns off, and without Write permission the
        ' function ends here; the WriteFeiertage result is not used.
        cmdWrite.Enabled = InsertOk And DeleteOk
        cmdOk.Enabled = False
        If Not cmdWrite.Enabled Then
            Exit Function
        End If
        WriteFeiertage()
labelExit:
        Exit Function
labelErr:
        MsgBoxDbg("UpdateFTagKalender()" & vbNewLine & Using1I(LG(772), Err.Number) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume labelExit
    End Function

	''' <summary>
	''' Same busy guard as the other buttons; WriteFeiertage shows its own summary.
	''' </summary>
	Private Sub cmdWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWrite.Click
		If MousePointer = 0 Then
			MousePointer = 11
			WriteFeiertage()
			MousePointer = 0
		End If
	End Sub

	''' <summary>
	''' F1 without modifiers shows help for the list currently shown.
	''' </summary>
	Private Sub ftagkalenderF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            ' Help
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1 'HELP
                    els5F.ShowHelpContextID(HelpContextID)
            End Select
        End If
    End Sub

	Private Sub ftagkalenderF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Enter acts as Tab, moving to the next control, and the key is marked handled.
        If KeyAscii = System.Windows.Forms.Keys.Return Then
            ' Enter = Tab
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
            eventArgs.Handled = True
        End If
    End Sub

	''' <summary>
	''' Loads after the form is visible: busy cursor, then the device check for the switch, then
	''' holidays and vacations. Any failure closes the form with Abort.
	''' </summary>
	Private Sub ftagkalenderF_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
		Dim bError As Boolean

		If MousePointer = 0 Then
			MousePointer = 11 ' MouseHour
			Me.Refresh()
            cbSelect.Enabled = OEM_BUT_ACM_PRO_DeviceExists(bError)
			If Not bError Then
                If LoadFeiertage(Nothing) Then
                    If LoadFerien("") Then
                        MousePointer = 0 ' MouseDefault
                        ' A caller-set cmdNew.Tag of "insert" opens the insert dialog through a 10
                        ' ms timer, after Shown has returned.
                        If CStr(cmdNew.Tag) = "insert" Then
                            cmdNew.Tag = ""
                            TimerNew.Interval = 10
                            TimerNew.Enabled = True
                        End If
                        xSetFocus(txtEdit(1), False)

                        UnloadMode = CONSTS.UnloadModeEnum.ulUser
                        Exit Sub
                    End If
                End If
            End If
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        End If
    End Sub

	''' <summary>
	''' Runs once per load: captions, year columns, access bits and list layout.
	''' </summary>
	Private Sub ftagkalenderF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		Dim i As Short
        Dim tsLen As Short

		If Not FormLoaded Then
			FormLoaded = True

			UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            Me.CenterToParent()

			Me.Text = ELS5_INFO & LG(1191)

			Me.Frame1.Text = ""
			Me.Frame2.Text = " " & LG(335) & " "
			Me.lblAction.Text = ""
			Me.lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
			Me.lblLastChanged.Text = ""

			Me.lblEdit(0).Text = LG(1192) & " :"
			Me.lblEdit(1).Text = LG(120) & " :"

            For i = 0 To MAX_EDIT
                Me.txtEdit(i).Text = ""
            Next i
            ftklTable = "quadalin.FTagKalender"

            ' Three year columns titled with the current year and the next two; this four-column
            ' layout is what LoadFeiertage checks for.
            tsLen = valI16(Mid(DateString, 7, 4))
            Me.lvFTag.Columns.Add(LG(133), 188)
            For i = tsLen To tsLen + 2
                Me.lvFTag.Columns.Add(LG(452) & " (" & CStr(i) & ")", 80)
            Next i
            ' lvFerien lies over lvFTag, and cbSelect_ClickX shows one at a time.
            Me.lvFerien.Left = Me.lvFTag.Left
            Me.lvFerien.Top = Me.lvFTag.Top
            Me.lvFerien.Width = Me.lvFTag.Width
            Me.lvFerien.Height = Me.lvFTag.Height

            Me.lvFerien.Columns.Add(LG(1224), 200)
            Me.lvFerien.Columns.Add(LG(120), 228)

            InsertOk = ((USER1.ZUGRIFFSRECHT(ZGR_FEIERTAGE) And ACCESS_INSERT) <> 0)
            DeleteOk = ((USER1.ZUGRIFFSRECHT(ZGR_FEIERTAGE) And ACCESS_DELETE) <> 0)

            Me.cmdWrite.Enabled = False
			Me.cmdOk.Enabled = False

			Me.cmdNew.Text = LG(22)
			Me.cmdDelete.Text = LG(27)

			Me.cbSelect.Items.Add(LG(335))
            Me.cbSelect.Items.Add(LG(1224))
            ' Selecting index 0 with Key_nothing in the Tag keeps cbSelect_ClickX from reacting;
            ' "ok" enables it afterwards.
            Me.cbSelect.Tag = "Key_nothing"
			Me.cbSelect.SelectedIndex = 0
            Me.cbSelect.Tag = "ok"

            Me.cmdWrite.Text = LG(92)
            Me.cmdOk.Text = LG(1167)
            Me.cmdEsc.Text = LG(379)
			Me.cmdOk.Text = LG(92)
			' Write stays hidden; saving reaches WriteFeiertage through UpdateFTagKalender.
			Me.cmdWrite.Visible = False

            Me.HelpContextID = 4410
        End If
	End Sub

	''' <summary>
	''' While UnloadMode is zero, a close during work is refused with a beep.
	''' </summary>
	Private Sub ftagkalenderF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		If UnloadMode = 0 Then
			If MousePointer <> 0 Then
				BeepZ()
				eventArgs.Cancel = True
			End If
		End If
	End Sub

	Private Sub ftagkalenderF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub

	''' <summary>
	''' An edited name marks unsaved work: Ok on, Write off until saved.
	''' </summary>
	Private Sub lvFTag_AfterLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs) Handles lvFTag.AfterLabelEdit
		cmdWrite.Enabled = False
		cmdOk.Enabled = True
	End Sub

	Private Sub lvFTag_BeforeLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs) Handles lvFTag.BeforeLabelEdit
		LabelEditActive = True
	End Sub

	''' <summary>
	''' Column sorting is refused; the row order comes from the date sort in LoadFeiertage.
	''' </summary>
	Private Sub lvFTag_ColumnClickX(ByRef SortOk As Boolean) Handles lvFTag.ColumnClickX
		BeepZ()
		SortOk = False
	End Sub

	''' <summary>
	''' A check change marks unsaved work the same way.
	''' </summary>
	Private Sub lvFTag_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lvFTag.ItemCheck
		cmdWrite.Enabled = False
		cmdOk.Enabled = True
	End Sub

	''' <summary>
	''' Acts only in update mode. New follows InsertOk, and Delete is allowed only for a selected
	''' row whose key digit is 0, so rows with a movable digit 1 to 6 cannot be deleted.
	''' </summary>
	Private Sub lvFTagItemClick()
		If Not lvFTag.SelectedItem Is Nothing Then
			If CStr(Me.Tag) = "update" Then
				cmdNew.Enabled = InsertOk

				cmdDelete.Enabled = DeleteOk And (Mid(lvFTag.SelectedItem.Name, 8, 1) = "0") 'user defined
				If cmdDelete.Enabled Then
					cmdDelete.Enabled = lvFTag.SelectedItem.Selected
				End If
			End If
		End If
    End Sub

	Private Sub lvFTag_ItemSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFTag.ItemSelectionChanged
		lvFTagItemClick()
	End Sub

	Private Sub lvFTag_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lvFTag.KeyUp
		LabelEditActive = False
    End Sub

	''' <summary>
	''' Delete needs DeleteOk and a selected period.
	''' </summary>
	Private Sub lvFerienItemClick()
		If Not lvFerien.SelectedItem Is Nothing Then
			If CStr(Me.Tag) = "update" Then
				cmdNew.Enabled = InsertOk

				cmdDelete.Enabled = DeleteOk And lvFerien.SelectedItem.Selected
			End If
		End If
    End Sub

	Private Sub lvFerien_ItemSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFerien.ItemSelectionChanged
		lvFerienItemClick()
	End Sub

	''' <summary>
	''' One-shot: the timer stops first, then clicks New only if it is enabled.
	''' </summary>
	Private Sub TimerNew_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimerNew.Tick
		TimerNew.Enabled = False
		If cmdNew.Enabled Then
			cmdNew_Click(cmdNew, New System.EventArgs())
		End If
	End Sub

	''' <summary>
	''' txtEdit(0) only shows the number; entering it moves focus to the description.
	''' </summary>
	Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
		Dim Index As Short = txtEdit.GetIndex(eventSender)
		If Index = 0 Then
            xSetFocus(_txtEdit_1, False)
        End If
    End Sub

	''' <summary>
	''' While Ok is off, typing turns it on when the description differs from the loaded text in
	''' Tag, and Write takes the opposite state.
	''' </summary>
	Private Sub txtEdit_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
		If Not cmdOk.Enabled Then
			cmdOk.Enabled = (txtEdit(1).Text <> CStr(txtEdit(1).Tag))
			cmdWrite.Enabled = Not cmdOk.Enabled
		End If
	End Sub
End Class
