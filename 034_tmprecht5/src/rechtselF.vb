' Lets the user grant temporary access rights: one or more master-data records (lvStamms), one or
' more devices (lvDevices) and a single time zone (lvZeitzonen), valid for a date/time span. The
' caller must call Set_StammTyp before the form loads, because Load builds the column headers from
' Feld1..Feld3 and treats an empty StammTypDesc as "no type" (StammTypNr = -1). On first
' activation the three lists are filled from the database in a fixed order. cmdOk_Click then
' checks each record × device pair against a type table and against existing rows, and inserts one
' quadalin.Device_TempRechte row per pair inside a single transaction. Window geometry and column
' widths persist through GetSetting/SaveSetting between Load and Unload.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class rechtselF
	Inherits System.Windows.Forms.Form
	
    
    ''' <summary>
    ''' One find-dialog slot per list (f1 for lvStamms, f2 for lvDevices, f3 for lvZeitzonen);
    ''' Find_lv receives the slot and Unload releases all three.
    ''' </summary>
    Private f1 As findlvF
	Private f2 As findlvF
	Private f3 As findlvF
	
    ''' <summary>
    ''' Set by Set_StammTyp; Load uses Feld1..Feld3 as header texts for the last three lvStamms
    ''' columns and Get_Stamms_All fills those columns from the Stamms fields of the same names.
    ''' </summary>
    Private StammTypDesc As String
    Private Feld1 As String
    Private Feld2 As String
    Private Feld3 As String
	Private StammTypNr As Integer
	
	
    ''' <summary>
    ''' Backing value for MousePointer; nonzero means a database operation is running, and
    ''' cmdOk_Click, cmdEsc_Click and FormClosing all refuse to act while it is set.
    ''' </summary>
    Private FrmMousePtr As Integer
	''' <summary>
	''' Makes the list loading in Activated run only once per form lifetime; Unload clears it again.
	''' </summary>
	Private ActivateDone As Boolean
	
	''' <summary>
	''' Maps the numeric pointer codes 0, 11 and 13 onto WinForms cursors while remembering the
	''' number, so callers can test it as a busy flag (If MousePointer Then).
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			
			MousePointer = FrmMousePtr
			
		End Get
		Set(ByVal Value As Integer)
			
			FrmMousePtr = Value
			
			Select Case FrmMousePtr
				Case 0 'default
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'hourglass
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'up arrow
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					' Any other code raises VB runtime error 5 (invalid procedure call) and leaves
					' FrmMousePtr already holding the rejected value.
					VB.Err.Raise(5)
			End Select
			
		End Set
	End Property
	
	''' <summary>
	''' Stores the record type and reads the three type-specific field captions from
	''' quadalin.Stamm_Typen; must run before the form loads, since Load turns the captions into
	''' column headers. On a database error it stops at that field, so the remaining captions keep
	''' their earlier values.
	''' </summary>
	Public Sub Set_StammTyp(ByVal StammTypNrX As Integer, ByVal StammTypDescX As String)
		
        Dim StTypStr As String
        Dim where_clausel As String
        Dim DbError As Boolean
		
        
        StammTypNr = StammTypNrX
		StammTypDesc = StammTypDescX
        StTypStr = str0(StammTypNr, 2)
		
        ' The type number is formatted to two characters by str0 and placed in quotes, e.g. type 3
        ' gives a clause comparing StammTyp with the two-character string str0 produces.
        where_clausel = using1S("where StammTyp='#'", StTypStr)

        Feld1 = Get_Field("quadalin.Stamm_Typen", "Feld1", where_clausel, DbError)
        If DbError Then Exit Sub
        Feld2 = Get_Field("quadalin.Stamm_Typen", "Feld2", where_clausel, DbError)
        If DbError Then Exit Sub
        Feld3 = Get_Field("quadalin.Stamm_Typen", "Feld3", where_clausel, DbError)
        If DbError Then Exit Sub
	End Sub
	
	''' <summary>
	''' Called from the ClickX handlers of all three lists; it joins the selection strings of the
	''' records, devices and zone with arrows into the first status-bar panel, so the user sees the
	''' combination that OK would store.
	''' </summary>
	Private Sub Display_Info()
		
		Dim SelectedStamm As String
		Dim SelectedDevices As String
		Dim SelectedZeitzone As String
        
		SelectedStamm = lvStamms.SelectedItemsString(3, ",")
		SelectedDevices = lvDevices.SelectedItemsString(3, ",")
		SelectedZeitzone = lvZeitzonen.SelectedItemsString(1, "")
		
        stb2.Items(0).Text = SelectedStamm & " --> " & SelectedDevices & " --> " & SelectedZeitzone

    End Sub
	
    ''' <summary>
    ''' Returns True only when no existing temporary right for this record and device overlaps
    ''' GuVon..GuBis. Otherwise it returns False and puts the conflicting ranges, formatted and
    ''' comma-separated, into GuVonBis for the message in cmdOk_Click. A read failure sets DbError
    ''' and also returns False.
    ''' </summary>
    Private Function Check_TempRechtOk(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal GuVon As String, ByVal GuBis As String, ByRef GuVonBis As String, ByRef DbError As Boolean) As Boolean
		' --- Prüft, ob dieses GültigVon/Bis TempRecht erlaubt ist ...
		
		Dim TableName, where_clausel As String
        Dim Select_Fields As String
		Dim AnzRows, RowsAvail, AnzRowsRead As Integer
		Dim DatenArr(,) As String
		Dim MoreRows As Boolean
		Dim I As Integer
		
		TableName = "quadalin.Device_TempRechte"
		Select_Fields = "Gueltig_von,Gueltig_bis"
		
        ' First query: an existing row conflicts when its start or its end falls inside the new
        ' range. Example: existing 10:00–12:00, new 11:00–13:00; 12:00 lies between 11:00 and
        ' 13:00, so the count is 1.
        where_clausel = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
        where_clausel = where_clausel & using2S(") and ((Gueltig_von between # and #)", Convert_DateTime(GuVon), Convert_DateTime(GuBis))
        where_clausel = where_clausel & using2S(" or (Gueltig_bis between # and #))", Convert_DateTime(GuVon), Convert_DateTime(GuBis))

        Dim Order_clausel As String = ""
		
        Dim anz As Integer = Get_Count(TableName, where_clausel, 0, DbError)
		
        ' --- Gibt es keinen ZWISCHEN Eintrag, prüfe auf den ANDEREN ...
        If anz = 0 Then
            ' Second query covers an existing row that encloses the new range, which the first
            ' query misses. Example: existing 09:00–18:00, new 11:00–13:00; neither end lies
            ' inside, but 09:00 <= 11:00 and 18:00 >= 13:00, so the count is 1. Only when both
            ' counts are zero is the right allowed.
            where_clausel = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
            where_clausel = where_clausel & using1S(") and ((Gueltig_von <= #)", Convert_DateTime(GuVon))
            where_clausel = where_clausel & using1S(" and (Gueltig_bis >= #))", Convert_DateTime(GuBis))
            anz = Get_Count(TableName, where_clausel, 0, DbError)
            If anz = 0 Then Return True
        End If


        ' The array is sized from the count of whichever query matched, so where_clausel (first or
        ' second query) and the row count stay consistent for the read below. Rows and fields are
        ' 1-based: field 1 is Gueltig_von, field 2 is Gueltig_bis.
        AnzRows = anz
		RowsAvail = 2
		ReDim DatenArr(AnzRows, RowsAvail)
        ' A failed read is reported through DbError, which makes cmdOk_Click jump to its cleanup
        ' without showing the overlap message.
        If ReadXRowsXFields(TableName, Select_Fields, where_clausel, Order_clausel, RowsAvail, AnzRows, DatenArr, 0, AnzRowsRead, MoreRows) = False Then
            DatenArr = Nothing
            DbError = True : Return False
        End If

        Dim str As String = ""
		' Builds "von ... bis" for every conflicting row, with ", " between entries, using the
		' display format of DateTimeDbToGr.
		For I = 1 To AnzRowsRead
			If I = 1 Then
                str = DateTimeDbToGr(DatenArr(I, 1)) & " ... " & DateTimeDbToGr(DatenArr(I, 2))
            Else
                str = str & ", " & DateTimeDbToGr(DatenArr(I, 1)) & " ... " & DateTimeDbToGr(DatenArr(I, 2))
            End If
        Next I
		DatenArr = Nothing
		
        GuVonBis = str
		
		Return False
		
    End Function
	
    ''' <summary>
    ''' Looks for a temporary right of this record on this device whose validity window contains the
    ''' database's current time. It returns True only when such a row has a non-empty
    ''' ZeitzonenNrZuvor, which it hands back in ZeitzonenNrXX. A database error or no match leaves
    ''' the result False.
    ''' </summary>
    Private Function Check_TempRechtNowDone(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef ZeitzonenNrXX As Integer, ByRef DbError As Boolean) As Boolean
        ' --- ist jetzt derzeit temporäres recht aktiv ... ?
        ' --- YES, temporäres recht ist derzeit aktiv ...

        Dim TableName As String = "quadalin.Device_TempRechte"
        Dim where_clausel, value As String

        where_clausel = "where (StammNr=" & StammNr & ") and (DeviceNr=" & DeviceNr
        where_clausel = where_clausel & ") and ((Gueltig_von <= now(*))"
        where_clausel = where_clausel & " and (Gueltig_bis >= now(*)))"

        Dim Field_Name As String = "ZeitzonenNrZuvor"

        value = Get_Field(TableName, Field_Name, where_clausel, DbError)
        If DbError = True Then Exit Function
        ' An empty value means no active row, so ZeitzonenNrXX is left unchanged.
        If value = "" Then Exit Function
        ZeitzonenNrXX = valI(value)
        Return True

    End Function
	
    ''' <summary>
    ''' Reloads lvStamms with the unlocked records of the selected type. It first clears all three
    ''' lists and disables OK, so Activated must call the device and zone loaders after it. It
    ''' returns True for an empty type and False when the read fails.
    ''' </summary>
    Private Function Get_Stamms_All() As Boolean

        Dim DbError As Boolean

        lvStamms.Clear(False)
        lvDevices.Clear(False)
        lvZeitzonen.Clear(False)
        cmdOk.Enabled = False

        ' StammTypNr is -1 when Load found no StammTypDesc, i.e. Set_StammTyp was not called with
        ' a description; the lists stay empty and OK stays disabled.
        If StammTypNr = -1 Then Beep() : Exit Function
        stb2.Items(0).Text = Format2(lg(41), StammTypDesc) & " ..."

        Dim StammTypStr As String = str0(StammTypNr, 2)


        ' The count is used only to decide whether to read and to size the array; the read below
        ' applies its own filter.
        Dim AnzStammTyp As Integer = STDX.Get_StammTypCount(StammTypStr, DbError)
        If DbError Then Exit Function
        If AnzStammTyp = 0 Then Return True


        Dim AnzRows As Integer = AnzStammTyp
        Dim TableName As String = "quadalin.Stamms"
        Dim select_fields As String = "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,MandantNr,Gueltig_von,Gueltig_bis,Feld1,Feld2,Feld3"
        ' Only records with gesperrt=0 and a transponder type other than F2 or FF are offered.
        Dim where_clausel As String = using1S("where (StammTyp='#') and (gesperrt=0)", StammTypStr)
        where_clausel = where_clausel & using2S(" and not TransponderTyp in ('#','#')", "F2", "FF")
        Dim order_clausel As String = "order by MandantNr,Name,Vorname,KartenNr,StammNr"
        ' Twelve selected fields. Indices used below: 1 StammNr, 2 Name, 3 Vorname, 4
        ' TransponderTyp, 5 TransponderSNr, 6 KartenNr, 7 MandantNr, 8/9 Gueltig_von/bis, 10–12
        ' Feld1–Feld3.
        Dim RowsAvail As Integer = 9 + 3
        Dim DatenArr(,) As String
        ReDim DatenArr(AnzRows, RowsAvail)

        CheckMandant = True
        Dim MoreRows As Boolean
        Dim AnzRowsRead As Integer
        If ReadXRowsXFields(TableName, select_fields, where_clausel, order_clausel, RowsAvail, AnzRows, DatenArr, 100, AnzRowsRead, MoreRows) = False Then
            DatenArr = Nothing
            Return False
        End If


        Dim NowInt64, ValidInt64, ExpireInt64 As Long
        ' Current date and four-character time concatenated into one number, compared below with
        ' DateTimeDbToInt64 of each record's validity dates.
        NowInt64 = valInt64(DateToInt32() & str0(TimeToInt32(), 4))

        Dim I As Integer
        Dim ImageIndex As Integer
        Dim KeyStr As String
        Dim TextStr As String

        For I = 1 To AnzRowsRead

            ' Despite its name, this variable holds field 7 (MandantNr); it becomes the middle
            ' part of the key that cmdOk_Click reads back.
            Dim KartenNr As Integer = valI(DatenArr(I, 7))

            ' Key layout that cmdOk_Click parses by fixed offsets: "STNR-" + 2-char transponder
            ' type + "-" + 4-char number + "-" + StammNr. Example: type "0C", MandantNr 5, StammNr
            ' 123 gives "STNR-0C-0005-123", and Mid(...,6,2)="0C", Mid(...,9,4)="0005",
            ' Mid(...,14)="123". The offsets hold only while str0 yields exactly four characters.
            KeyStr = "STNR-" & DatenArr(I, 4) & "-" & str0(KartenNr, 4) & "-" & DatenArr(I, 1)

            ' A record inside its own validity window gets the icon Select_Trsp_Icon returns for
            ' False; any other record gets the one for True.
            ValidInt64 = DateTimeDbToInt64(DatenArr(I, 8))
            ExpireInt64 = DateTimeDbToInt64(DatenArr(I, 9))

            ' --- synchronized ?
            If ValidInt64 <= NowInt64 And ExpireInt64 >= NowInt64 Then
                ImageIndex = temprechteF.Select_Trsp_Icon(DatenArr(I, 4), False)
                ' --- synchronization PENDING ...
            Else
                ImageIndex = temprechteF.Select_Trsp_Icon(DatenArr(I, 4), True)
            End If

            TextStr = STDX.NameVorname(DatenArr(I, 2), DatenArr(I, 3))
            Dim lvItem As System.Windows.Forms.ListViewItem
            lvItem = lvStamms.ListItems.Add(KeyStr, TextStr, ImageIndex)

            ' MandantNr "0" entries are drawn in QBColor(1), which is blue.
            If DatenArr(I, 7) = "0" Then lvItem.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))

            Dim SubItemNr As Integer = 0

            ' Subitems must follow the header order built in Load: Mandant only with ShowMandant,
            ' then StammNr, type.serial only for UserIsDBA, then KartenNr and Feld1–Feld3.
            If ShowMandant Then SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 7))

            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 1))

            If UserIsDBA Then SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 4) & "." & DatenArr(I, 5))
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 6))
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 10))
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 11))
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 12))
        Next I

        DatenArr = Nothing
        ' The label text built in Load acts as a format template, and the item count is inserted
        ' into it.
        lblStamms.Text = Format2(lblStamms.Text, lvStamms.ListItems.Count)

        Return True

    End Function
	
	''' <summary>
	''' Fills lvDevices with devices of status 1 and the listed types. As a side effect,
	''' PELSAZO_ACTIVE ends up True when any loaded device is of type 3F, and cmdOk_Click relies on
	''' that flag.
	''' </summary>
	Private Function Get_Devices_All() As Boolean


		Dim AnzRows As Integer
		Dim TableName As String
		Dim select_fields As String
        Dim where_clausel As String
		Dim order_clausel As String
		Dim RowsAvail As Integer
		Dim DatenArr(,) As String
		Dim I, KartenNr As Integer
		Dim ImageIndex As Integer
		Dim KeyStr, TextStr, DeviceTypStr As String
		Dim MoreRows As Boolean
		Dim AnzRowsRead As Integer
		Dim lvItem As System.Windows.Forms.ListViewItem
		Dim DbError As Boolean
		Dim DeviceNr As Integer
		Dim Value As String
		
		
        stb2.Items(0).Text = lg(42) & " ..."
		
		TableName = "quadalin.Devices"
		
        ' Only devices with status 1 and one of these type codes are loaded; the same codes drive
        ' the icon choice below and the compatibility table in cmdOk_Click.
        where_clausel = "where (status=1) and (DeviceTyp in ('11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','71'))"
		AnzRows = Get_Count(TableName, where_clausel, 0, DbError)
		If DbError = True Then Exit Function
		
		' With no devices the function returns early, before PELSAZO_ACTIVE is reset, so the flag
		' keeps its previous value.
		If AnzRows = 0 Then Get_Devices_All = True : Exit Function
		
		' --- '_15.01.2005_
		Select_fields = "DeviceNr,Beschreibung,DeviceTyp,DeviceSerienNr,LeserNr,MandantNr"
		order_clausel = "order by MandantNr,Devicetyp,Beschreibung,LeserNr,DeviceNr"
		' ---
		RowsAvail = 5 + 1
		' Six fields, 1-based: 1 DeviceNr, 2 Beschreibung, 3 DeviceTyp, 4 DeviceSerienNr, 5
		' LeserNr, 6 MandantNr.
		ReDim DatenArr(AnzRows, RowsAvail)
		
        CheckMandant = True
        If ReadXRowsXFields(TableName, Select_fields, where_clausel, order_clausel, RowsAvail, AnzRows, DatenArr, 100, AnzRowsRead, MoreRows) = False Then
            DatenArr = Nothing
            Exit Function
        End If

        ' Reset before the loop so that the flag reflects only the devices loaded now.
        PELSAZO_ACTIVE = False
        For I = 1 To AnzRowsRead
			
			DeviceNr = valI(DatenArr(I, 1))
			DeviceTypStr = DatenArr(I, 3)
			KartenNr = valI(DatenArr(I, 6))
			
			' Same fixed-offset layout as the record key: "DXNR-" + 2-char DeviceTyp + "-" +
			' 4-char MandantNr + "-" + DeviceNr. cmdOk_Click takes the type at position 6, the
			' MandantNr at 9 and the number from 14.
			KeyStr = "DXNR-" & DeviceTypStr & "-" & str0(KartenNr, 4) & "-" & DeviceNr
			TextStr = DatenArr(I, 2)
			
			' Icon index into temprechteF.imgSmallIcons, chosen per device type; types not listed
			' fall to index 23.
			Select Case DeviceTypStr
				Case "11"
					ImageIndex = 17
				Case "12"
					ImageIndex = 18
				Case "13"
					ImageIndex = 19
				Case "15"
					ImageIndex = 20
				Case "16"
					ImageIndex = 21
				Case "18"
					ImageIndex = 22
				Case "22"
					ImageIndex = 31
				Case "26", "2E", "2F"
					ImageIndex = 25
				Case "32"
					ImageIndex = 25
				Case "34"
					ImageIndex = 25
				Case "36", "3C", "3E"
					ImageIndex = 25
				Case "3F"
					PELSAZO_ACTIVE = True
					ImageIndex = 33
				Case "42"
					Value = ""
					' Type 42 gets its icon from the type stored under key 300 of the device's
					' other data. If that lookup fails, the whole load stops and returns without
					' updating the label.
					If Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", Value) = False Then Exit Function
					Select Case Value
						Case "22"
							ImageIndex = 31
						Case "26"
							ImageIndex = 25
						Case "36"
							ImageIndex = 25
						Case "47"
							ImageIndex = 32
						Case "48", "28"
							ImageIndex = 32
						Case Else
							ImageIndex = 30
					End Select
				Case "47"
					ImageIndex = 32 'Relais
				Case "48", "28"
					ImageIndex = 32 'Analogeingang
				Case "4B"
					ImageIndex = 30
				Case "4F"
					ImageIndex = 30
				Case "50", "53", "58", "5C"
					ImageIndex = 30
				Case "62", "6E"
					ImageIndex = 25
				Case "71"
					ImageIndex = 31
				Case Else ' --- ...
					ImageIndex = 23 ' everything else ... '_15.01.2005_
			End Select
			
            lvItem = lvDevices.ListItems.Add(KeyStr, TextStr, ImageIndex)

            ' As in the record list, MandantNr "0" devices are drawn in blue.
            If DatenArr(I, 6) = "0" Then lvItem.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))

            Dim SubItemNr As Integer = 0

            If ShowMandant Then SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 6))

            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 1))

            If UserIsDBA Then SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 3) & "." & DatenArr(I, 4))
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(DatenArr(I, 5))
            ' The last column (Area header in Load) is looked up per device. On a database error
            ' the loop stops, but the rows already added stay and the label is still updated.
            SubItemNr = SubItemNr + 1 : lvItem.SubItems.Add(Get_ZuoDevice_Desc(DeviceNr, DbError))
            If DbError = True Then Exit For

        Next I
		
		DatenArr = Nothing
		lblDevices.Text = Format2(lblDevices.Text, lvDevices.ListItems.Count)
		
        Return True
		
    End Function
	
	''' <summary>
	''' Loads every time zone into lvZeitzonen, each with icon 24 and a two-character number as
	''' text; cmdOk_Click reads the number back from the key.
	''' </summary>
	Private Function Get_Zeitzonen_All() As Boolean
		
		Dim AnzRows As Integer
		Dim TableName As String
		Dim Select_Fields As String
		Dim where_clausel As String
		Dim Order_clausel As String
		Dim RowsAvail As Integer
		Dim AnzRowsRead As Integer
		Dim DatenArr(,) As String
		Dim I As Integer
		Dim DbError As Boolean
		Dim MoreRows As Boolean
		
        
        stb2.Items(0).Text = lg(43) & " ..."
		
		TableName = "quadalin.Zeitzonen"
		where_clausel = ""
		' With PTG_AVAILABLE only zones below 32 are offered; otherwise the empty clause loads all
		' zones.
		If PTG_AVAILABLE = True Then where_clausel = "where (ZeitzonenNr < 32)"
		AnzRows = Get_Count(TableName, where_clausel, 0, DbError)
		If DbError = True Then Exit Function
		
		If AnzRows = 0 Then Get_Zeitzonen_All = True : Exit Function
		
		Select_Fields = "ZeitzonenNr,Beschreibung"
		Order_clausel = "order by ZeitzonenNr"
		RowsAvail = 1 + 1
		ReDim DatenArr(AnzRows, RowsAvail)
		
        If ReadXRowsXFields(TableName, Select_Fields, where_clausel, Order_clausel, RowsAvail, AnzRows, DatenArr, 100, AnzRowsRead, MoreRows) = False Then
            DatenArr = Nothing
            Exit Function
        End If

        Dim KeyStr, TextStr As String

        For I = 1 To AnzRowsRead
			' Example: zone 7 is shown as str0's two-character form of 7, and its key is "ZZNR-"
			' followed by that text, so Mid(key, 6) returns the number.
			TextStr = str0(valI(DatenArr(I, 1)), 2)
			KeyStr = "ZZNR-" & TextStr
			Dim lvItem As System.Windows.Forms.ListViewItem
			lvItem = lvZeitzonen.ListItems.Add(KeyStr, TextStr, 24)
			lvItem.SubItems.Add(DatenArr(I, 2))
		Next I
		
		DatenArr = Nothing
        lblZeitzonen.Text = Format2(lblZeitzonen.Text, lvZeitzonen.ListItems.Count)

        Return True
	End Function
	
    ''' <summary>
    ''' While a database operation runs, Esc beeps and keeps the dialog open by forcing DialogResult
    ''' None.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If MousePointer Then Beep() : Me.DialogResult = System.Windows.Forms.DialogResult.None : Exit Sub
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
	
    ''' <summary>
    ''' Validates the span and the selections, then writes one temporary right per selected record ×
    ''' device pair. All inserts share one transaction: the first rejected pair rolls everything
    ''' back, and Commit runs only after every pair succeeded. Only a successful commit sets Tag
    ''' "ok", which closes the dialog with DialogResult OK.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        
		Dim GueVon, GueBis, DateStr, TimeStr, GueVonBis As String
        Dim MinutesX As Integer
		Dim DbError As Boolean
		Dim StammLvItem, DeviceLvItem, ZeitzoneLvItem As System.Windows.Forms.ListViewItem
		Dim select_fields, insert_clausel, insert_statement, ValuesStr As String
		Dim ZeitzonenNr As Integer
        Dim StammNrI, KartenNr As Integer
        Dim DeviceNr, DeviceMandantNr As Integer
		Dim TransponderTypStr, DeviceTypStr As String
        Dim KartenName, StammNameStr As String
		Dim TypIndex As Integer
		Dim TrspTypText, DevTypText As String
		Dim FoundNow, RechtOk, EinschraenkungDone, IntelligentDone As Boolean
		Dim ZwangsText As String
		Dim ZuoStatus As Integer
		Dim ZeitzonenNrXX As Integer
		Dim DbChanged As Boolean
		Dim j, k As Integer
		
		
		' ---
		If MousePointer Then Beep() : Exit Sub
		' ---
		
		' --------------------------------------------
		' --- kleine User Eingabe Überprüfung(en) ...
		' --------------------------------------------
		
		' --- Gültigkeit checken ...
        DateStr = Date10ToDb(txtDatumVon.Text)
		' Date10ToDb converts the typed date into database form; an invalid date puts the focus
		' back on the field and beeps.
		If IsDate(DateStr) = False Then
			txtDatumVon.Focus()
			Beep()
			Exit Sub
		End If
		
        TimeStr = txtZeitVon.Text
		GueVon = DateStr & " " & TimeStr
        If TimeStr = "" Or IsDate(GueVon) = False Then
            txtZeitVon.Focus()
            Beep()
            Exit Sub
        End If
		' Start seconds are fixed to :00 and end seconds to :59, so both the first and the last
		' typed minute are fully included.
		GueVon = GueVon & ":00"
		
		' A positive result from SelectMinutesToNow rejects the start time with message lg(44),
		' which shows the date as typed rather than in database form.
		MinutesX = SelectMinutesToNow(GueVon, DbError)
        If DbError Then Exit Sub
        If MinutesX > 0 Then
            txtDatumVon.Focus()
            GueVon = txtDatumVon.Text & " " & TimeStr
            MsgBox1(using1S(lg(44), GueVon), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        DateStr = Date10ToDb(txtDatumBis.Text)
        If IsDate(DateStr) = False Then
            txtDatumBis.Focus()
            Beep()
            Exit Sub
        End If
		
        TimeStr = txtZeitBis.Text
        GueBis = DateStr & " " & TimeStr
        If TimeStr = "" Or IsDate(GueBis) = False Then
            txtZeitBis.Focus()
            Beep()
            Exit Sub
        End If
        ' Same rule as for the start, applied to the end time.
        GueBis = GueBis & ":59"
		
        MinutesX = SelectMinutesToNow(GueBis, DbError)
        If DbError Then Exit Sub
        If MinutesX > 0 Then
            txtDatumBis.Focus()
            GueBis = txtDatumBis.Text & " " & TimeStr
            MsgBox1(using1S(lg(44), GueBis), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        ' A positive difference between end and start rejects the span; lg(45) shows both typed
        ' values.
        MinutesX = SelectMinutesToMinutes(GueBis, GueVon, DbError)
        If DbError Then Exit Sub
        If MinutesX > 0 Then
            txtDatumBis.Focus()
            GueBis = txtDatumBis.Text & " " & TimeStr
            GueVon = txtDatumVon.Text & " " & txtZeitVon.Text
            MsgBox1(using2S(lg(45), GueBis, GueVon), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        ' --------------------------------------------------
        ' --- Ist überall was angewählt ??? überprüfungen ...
        ' --------------------------------------------------

        ' --- einen STAMM angewählt ???
        If lvStamms.SelectCount = 0 Then
            lvStamms.Focus()
            MsgBox1(lg(46), MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' --- ein DEVICE angewählt ???
        If lvDevices.SelectCount = 0 Then
            lvDevices.Focus()
            MsgBox1(lg(47), MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' --- eine ZEITZONE angewählt ???
        If lvZeitzonen.SelectCount = 0 Then
            lvZeitzonen.Focus()
            MsgBox1(lg(48), MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' ---------------------------------
        ' --- Erstellung der Datenbank Eintragung
        ' ---------------------------------

        ' --- DB Pointer = Sanduhr ...
        MousePointer = 11
        ' The wait cursor marks the form as busy, which blocks Esc, OK and closing until label 2
        ' resets it.
        pause(20)

        ' Column list and value order must match ValuesStr below: StammNr, DeviceNr,
        ' ZeitzonenNrZuvor, ZeitzonenNr, von, bis, two flags, creation time, creator.
        select_fields = "(StammNr,DeviceNr,ZeitzonenNrZuvor,ZeitzonenNr,Gueltig_von,Gueltig_bis,gu_von_aktivieren,gu_bis_deaktivieren,Erstellt_am,Erstellt_von)"
        insert_clausel = "insert into quadalin.Device_TempRechte " & select_fields & " values(#)"

        ZeitzoneLvItem = lvZeitzonen.SelectedItem
        ' lvZeitzonen is single-select, so one zone number, taken from its key after "ZZNR-",
        ' applies to every pair.
        ZeitzonenNr = valI(Mid(ZeitzoneLvItem.Name, 6))

        ' Outer loop over records, inner loop over devices; every combination becomes its own row,
        ' e.g. 2 records × 3 devices give 6 inserts.
        For k = 0 To lvStamms.SelectCount - 1

            StammLvItem = lvStamms.SelectedItems(k)
            ' Parses the key built in Get_Stamms_All: transponder type at 6–7, the four-character
            ' number at 9–12, StammNr from 14 onward.
            TransponderTypStr = Mid(StammLvItem.Name, 6, 2)
            KartenNr = valI(Mid(StammLvItem.Name, 9, 4))
            StammNrI = valI(Mid(StammLvItem.Name, 14))
            ' --- Tagesausgabe Information ...
            StammNameStr = Get_KartenName20(StammNrI)

            For j = 0 To lvDevices.SelectCount - 1

                DeviceLvItem = lvDevices.SelectedItems(j)
                ' Parses the key built in Get_Devices_All: device type, MandantNr (passed to the
                ' insert call) and DeviceNr.
                DeviceTypStr = Mid(DeviceLvItem.Name, 6, 2)
                DeviceMandantNr = valI(Mid(DeviceLvItem.Name, 9, 4))
                DeviceNr = valI(Mid(DeviceLvItem.Name, 14))
                ' --- Tagesausgabe Information ...
                KartenName = StammNameStr & " - " & Get_LeserName20(DeviceNr)

                ' --- Einschränkungen beachten/abprüfen ...
                EinschraenkungDone = False
                ' Set when a pair is rejected only by the intelligent-mode rule, so the message
                ' can use lg(114) instead of lg(113).
                IntelligentDone = False

                ' Compatibility table: each device type accepts only the transponder types listed
                ' under it. For 22, 4B and 4F, types 02 and 03 pass only when XXX_PRO_SELTAVAN is
                ' set. A device or transponder type missing from the table leaves
                ' EinschraenkungDone False, which rejects the pair.
                Select Case DeviceTypStr
                    Case "11", "12", "13"
                        Select Case TransponderTypStr
                            Case "00", "01", "02", "03" : EinschraenkungDone = True
                        End Select

                    Case "15"
                        Select Case TransponderTypStr
                            Case "00", "01" : EinschraenkungDone = True
                        End Select

                    Case "16"
                        If TransponderTypStr = "0A" Then EinschraenkungDone = True

                    Case "18"
                        Select Case TransponderTypStr
                            Case "02", "03" : EinschraenkungDone = True
                        End Select

                    Case "22"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                            Case "02", "03" : EinschraenkungDone = XXX_PRO_SELTAVAN
                        End Select

                    Case "26", "2E", "2F"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                        End Select

                    Case "32"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C" : EinschraenkungDone = True
                        End Select

                    Case "34"
                        Select Case TransponderTypStr
                            Case "00", "01", "02", "03", "0C", "2A", "2B" : EinschraenkungDone = True
                        End Select

                    Case "36", "3E", "3F"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                        End Select

                    Case "3C"
                        Select Case TransponderTypStr
                            Case "02", "03" : EinschraenkungDone = True
                        End Select

                    Case "42"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                        End Select

                    Case "47", "48", "28"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                        End Select

                    Case "4B", "4F"
                        Select Case TransponderTypStr
                            Case "00", "01", "0C", "2A", "2B" : EinschraenkungDone = True
                            Case "02", "03" : EinschraenkungDone = XXX_PRO_SELTAVAN
                        End Select

                    Case "50", "53", "58", "5C", "62", "6E", "71"
                        Select Case TransponderTypStr
                            Case "09", "47" : EinschraenkungDone = True
                        End Select

                End Select
                ' --- Einschränkungen beachten/abprüfen, ENDE ...

                If EinschraenkungDone AndAlso PRO_TRSMODE_INTELLIGENT AndAlso TransponderTypStr = "0C" AndAlso Not PELSAZO_ACTIVE Then
                    ' In intelligent transponder mode, a type 0C transponder is refused on these
                    ' device types unless PELSAZO_ACTIVE was set while loading the devices (some
                    ' loaded device has type 3F). Example: device 26 with transponder 0C passes
                    ' the table, and is then rejected here.
                    Select Case DeviceTypStr
                        Case "22", "26", "36", "47", "48", "28", "4B", "4F"
                            IntelligentDone = True
                            EinschraenkungDone = False
                    End Select
                End If

                ' --- Diese Kombination ist nicht möglich ...
                If Not EinschraenkungDone Then
                    ' Rollback undoes the inserts of earlier pairs before the message, so a
                    ' rejected pair leaves no rows.
                    Rollback()
                    ' Type codes are parsed as hex to index the name tables, e.g. "3F" gives &H3F;
                    ' for the listed codes the hex code is shown in front of the name.
                    TypIndex = valHexStrB(TransponderTypStr)
                    TrspTypText = xTrspTypen(TypIndex)
                    TypIndex = valHexStrB(DeviceTypStr)
                    Select Case TypIndex
                        Case &H32, &H34, &H36, &H3C, &H3E, &H3F
                            DevTypText = DeviceTypStr & "." & xDeviceTypen(TypIndex)
                        Case &H50, &H53, &H58, &H5C, &H62, &H6E, &H71
                            DevTypText = DeviceTypStr & "." & xDeviceTypen(TypIndex)
                        Case Else
                            DevTypText = xDeviceTypen(TypIndex)
                    End Select
                    If IntelligentDone Then
                        ZwangsText = using2S(lg(114), TrspTypText, DevTypText)
                    Else
                        ZwangsText = using2S(lg(113), TrspTypText, DevTypText)
                    End If
                    KartenName = KartenName & vbCrLf & vbCrLf
                    KartenName = KartenName & ZwangsText
                    KartenName = KartenName & vbCrLf & vbCrLf & "(" & lg(50) & ")"
                    StammLvItem.EnsureVisible()
                    StammLvItem.Focused = True
                    DeviceLvItem.EnsureVisible()
                    DeviceLvItem.Focused = True
                    xSetFocus(lvStamms)
                    MsgBox1(KartenName, MsgBoxStyle.Exclamation, "")
                    GoTo 2
                End If

                ' --- Überschneidungen prüfen ...
                GueVonBis = ""
                ' A conflicting existing range aborts the whole run with message lg(49), which
                ' shows the requested span and the conflicting ones from Check_TempRechtOk.
                RechtOk = Check_TempRechtOk(StammNrI, DeviceNr, GueVon, GueBis, GueVonBis, DbError)
                If DbError Then GoTo 2
                If Not RechtOk Then
                    Rollback()
                    ZwangsText = DateTimeDbToGr(GueVon) & " ... " & DateTimeDbToGr(GueBis)
                    KartenName = KartenName & vbCrLf & vbCrLf
                    KartenName = KartenName & using2S(lg(49), ZwangsText, GueVonBis)
                    KartenName = KartenName & vbCrLf & vbCrLf & "(" & lg(50) & ")"
                    StammLvItem.EnsureVisible()
                    StammLvItem.Focused = True
                    DeviceLvItem.EnsureVisible()
                    DeviceLvItem.Focused = True
                    xSetFocus(lvStamms)
                    MsgBox1(KartenName, MsgBoxStyle.Exclamation, "")
                    GoTo 2
                End If

                ' ZuoStatus becomes ZeitzonenNrZuvor. When it is nonzero and a temporary right is
                ' active right now, the ZeitzonenNrZuvor stored in that active row is used instead
                ' of the current value.
                ZuoStatus = Get_Device_Rechte(StammNrI, DeviceNr, DbError)
                If DbError Then GoTo 2
                If ZuoStatus <> 0 Then
                    FoundNow = Check_TempRechtNowDone(StammNrI, DeviceNr, ZeitzonenNrXX, DbError)
                    If DbError Then GoTo 2
                    If FoundNow Then
                        ' --- es gibt bereits ein aktuelles TempRecht für diese StammDevice Kombination
                        ZuoStatus = ZeitzonenNrXX
                    End If
                End If

                ' --- im Einzelnen DBEintragung vorbereiten ...
                ValuesStr = StammNrI & "," & DeviceNr & "," & ZuoStatus & "," & ZeitzonenNr & ","
                ' Dates go through Convert_DateTime, the flags gu_von_aktivieren and
                ' gu_bis_deaktivieren are both 1, the creation time is the database's now(*), and
                ' the operator name is passed through AddHk.
                ValuesStr = ValuesStr & Convert_DateTime(GueVon) & "," & Convert_DateTime(GueBis) & ","
                ValuesStr = ValuesStr & "1,1,now(*)," & AddHk(bediener)
                insert_statement = using1S(insert_clausel, ValuesStr)

                ' ---
                ' --- !diesen! Visu Text wollen wir haben ...
                ' ---
                KartenName = KartenName & " - " & DateTimeDbToGr(GueVon) & " ... " & DateTimeDbToGr(GueBis)
                ' KartenName becomes the descriptive text handed to SQL_ExecInsertStatement:
                ' record and reader names, the span, and the old → new zone. Any failure of that
                ' call jumps to cleanup without Commit.
                KartenName = KartenName & " - " & lg(27) & ": " & ZuoStatus & " --> " & ZeitzonenNr
                ' --- db changes ...

                If SQL_ExecInsertStatement(STDX.TBL_TEMPRECHT, "", KartenName, insert_statement, 0, DbChanged, bediener, DeviceMandantNr, False) = False Then GoTo 2
            Next j
        Next k

        ' --- Temporäre Berechtigungen, Schreiben & Ende ...
        If Commit() Then Me.Tag = "ok" Else Me.Tag = "cancel" : Rollback()

        ' --- DB Pointer = normal ...
2:      MousePointer = 0


        If ZeitzoneLvItem IsNot Nothing Then ZeitzoneLvItem = Nothing
        If DeviceLvItem IsNot Nothing Then DeviceLvItem = Nothing
        If StammLvItem IsNot Nothing Then StammLvItem = Nothing

        ' Only a committed run closes the dialog. Validation exits and rejected pairs leave it
        ' open for corrections.
        If CStr(Me.Tag) = "ok" Then Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub
	
    ''' <summary>
    ''' Fills the lists on the first activation only, under the wait cursor. Records load first
    ''' because Get_Stamms_All clears all three lists, and devices load before OK can be used
    ''' because they set PELSAZO_ACTIVE. OK is enabled only when all three lists have entries.
    ''' </summary>
    Private Sub rechtselF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If ActivateDone = False Then
            ActivateDone = True

            MousePointer = 11

            ' ---
            lvStamms.FitColumnWidth1(1, 1800)
            lvDevices.FitColumnWidth1(1, 1800)
            lvZeitzonen.FitColumnWidth1(2, 2100)
            ' ---


            pause(30)

            ' --- 1. STÄMME anmelden ...
            Call Get_Stamms_All()

            ' --- 2. DEVICES anmelden ...
            Call Get_Devices_All()

            ' --- 3. ZEITZONEN anmelden ...
            Call Get_Zeitzonen_All()

            ' ---
            cmdOk.Enabled = lvStamms.ListItems.Count > 0 And lvDevices.ListItems.Count > 0 And lvZeitzonen.ListItems.Count > 0
            ' ---

            ' --- cleanup ...
            stb2.Items(0).Text = ".........."

            MousePointer = 0
        End If
    End Sub
	
	''' <summary>
	''' Builds captions, input masks and list columns, and restores size and column widths. The
	''' global rechtselF_loaded makes repeated Load events do nothing until Disposed clears it.
	''' </summary>
	Private Sub rechtselF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' A Static local survives across form instances: the first load centres the form on
        ' temprechteF, and later loads restore the saved Left/Top.
        Static initSizeLocationLoaded As Boolean

        If rechtselF_loaded Then Exit Sub
        Text = lg(51) & " ..."

        Me.Icon = selectF.Icon

        If initSizeLocationLoaded = True Then
            Left = CPixelsX(GetSetting(AppTitle, "Settings", "Left1", CStr(CTwipsX(Width))))
            Top = CPixelsY(GetSetting(AppTitle, "Settings", "Top1", CStr(CTwipsY(Height))))
        Else
            CenterForm(Me, temprechteF)
            initSizeLocationLoaded = True
        End If
        Width = CPixelsX(GetSetting(AppTitle, "Settings", "Width1", CStr(CTwipsX(Width))))
        ' Saved sizes are in twips and converted to pixels; 8265 twips is the default height when
        ' nothing is stored yet.
        Height = CPixelsY(GetSetting(AppTitle, "Settings", "Height1", CStr(8265)))


        ' ---

        frmRechte.Text = ""
        frmRechte.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lblVonBis.Text = lg(52) & " :"

        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""
        ' The ctrl_txt KeyCheck mode restricts typing to date or time input, which cmdOk_Click
        ' then validates with IsDate.
        txtDatumVon.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcDate
        txtZeitVon.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcTime
        txtDatumBis.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcDate
        txtZeitBis.KeyCheck = galrarel.ctrl_txt.KeyCheckEnum.kcTime

        ' ---
        ' --- ctrl_lv Konfigurierungen ...
        ' ---
        With lvStamms
            .SmallIcons = temprechteF.imgSmallIcons
            .Clear(True)
            .MultiSelect = True
            ' Each header gets a Name because the saved column widths are keyed by that name; the
            ' Mandant and type.serial columns exist only under ShowMandant or UserIsDBA, and the
            ' subitem order in Get_Stamms_All must match.
            With .ColumnHeaders
                .Add(lg(21), CPixelsX(1800)) : .Item(.Count - 1).Name = "Name"
                If ShowMandant Then
                    .Add(lg(22), CPixelsX(685), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Mandant"
                End If
                .Add(lg(23), CPixelsX(840), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "S_ID"
                If UserIsDBA Then
                    .Add(lg(53), CPixelsX(1285), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "TTypeSerial" '_16.02.2005_
                End If
                .Add(karte, CPixelsX(900), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Card"
                .Add(Feld1, CPixelsX(900)) : .Item(.Count - 1).Name = "Field1"
                .Add(Feld2, CPixelsX(900)) : .Item(.Count - 1).Name = "Field2"
                .Add(Feld3, CPixelsX(900)) : .Item(.Count - 1).Name = "Field3"
            End With
        End With

        With lvDevices
            .SmallIcons = temprechteF.imgSmallIcons
            .Clear(True)
            .MultiSelect = True
            With .ColumnHeaders
                .Add(lg(24), CPixelsX(1800)) : .Item(.Count - 1).Name = "Description"
                If ShowMandant Then
                    .Add(lg(22), CPixelsX(685), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Mandant"
                End If
                .Add(lg(26), CPixelsX(840), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "D_ID"
                If UserIsDBA Then
                    .Add(lg(53), CPixelsX(1285), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "DTypeSerial" '_16.02.2005_
                End If
                .Add(leser, CPixelsX(900), HorizontalAlignment.Center) : .Item(.Count - 1).Name = "Reader"
                .Add(lg(54), CPixelsX(2100)) : .Item(.Count - 1).Name = "Area"
            End With
        End With

        With lvZeitzonen
            .SmallIcons = temprechteF.imgSmallIcons
            .Clear(True)
            .MultiSelect = False
            With .ColumnHeaders
                .Add(lg(27), CPixelsX(900))
                .Add(lg(55), CPixelsX(2100))
            End With
        End With

        ' --- KOLUMN WIDTHS einstellen & zwar JETZT!
        Dim getValue, I As Integer
        ' Widths come from settings keyed "ColWidth1a_"/"ColWidth1b_" plus column name, with the
        ' current width as default; values under 600 twips are raised to 600 so no column becomes
        ' invisible. lvZeitzonen columns have no names and are not restored.
        With lvStamms
            For I = 1 To .ColumnHeaders.Count
                getValue = GetSetting(AppTitle, "Settings", "ColWidth1a_" & .ColumnHeaders(I - 1).Name, CStr(CTwipsX(.ColumnHeaders(I - 1).Width)))
                If getValue < 600 Then getValue = 600
                .ColumnHeaders(I - 1).Width = CPixelsX(getValue)
            Next
        End With

        With lvDevices
            For I = 1 To .ColumnHeaders.Count
                getValue = GetSetting(AppTitle, "Settings", "ColWidth1b_" & .ColumnHeaders(I - 1).Name, CStr(CTwipsX(.ColumnHeaders(I - 1).Width)))
                If getValue < 600 Then getValue = 600
                .ColumnHeaders(I - 1).Width = CPixelsX(getValue)
            Next
        End With

        lblStamms.Text = "&" & lg(41)
        lblDevices.Text = "&" & lg(42)
        lblZeitzonen.Text = "&" & lg(43)
        cmdOk.Text = "&" & lg(56)
        cmdEsc.Text = "&" & lg(57)

        ' Without a description the type counts as unset, and Get_Stamms_All then beeps and loads
        ' nothing.
        If StammTypDesc = "" Then StammTypNr = -1

		rechtselF_loaded = True
		' Only the maximized state is restored; any other stored state leaves the window normal.
		If GetSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal)) = CStr(FormWindowState.Maximized) Then WindowState = System.Windows.Forms.FormWindowState.Maximized
		End Sub
	
    ''' <summary>
    ''' Closing is cancelled while a database operation runs; any close with a real reason goes
    ''' through Unload so that settings are saved.
    ''' </summary>
    Private Sub rechtselF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If MousePointer <> 0 Then eventArgs.Cancel = True : Exit Sub
        If UnloadMode <> System.Windows.Forms.CloseReason.None Then Unload()
    End Sub

    ''' <summary>
    ''' Saves geometry and column widths, clears the lists and releases the find forms. It then
    ''' resets ActivateDone and disposes the form, which triggers Disposed and clears
    ''' rechtselF_loaded. Without rechtselF_loaded set, it does nothing.
    ''' </summary>
    Public Sub Unload()
		
		Dim I As Integer

        If rechtselF_loaded Then
            ' ---
            If WindowState = System.Windows.Forms.FormWindowState.Normal Then
                SaveSetting(AppTitle, "Settings", "Left1", CStr(CTwipsX(Left)))
                SaveSetting(AppTitle, "Settings", "Top1", CStr(CTwipsY(Top)))
                SaveSetting(AppTitle, "Settings", "Width1", CStr(CTwipsX(Width)))
                SaveSetting(AppTitle, "Settings", "Height1", CStr(CTwipsY(Height)))
                SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal))
            ElseIf WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Normal))
            ElseIf WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                SaveSetting(AppTitle, "Settings", "WindowState1", CStr(FormWindowState.Maximized))
            End If

            ' --- KOLUMN WIDTHs ABSPEICHERN ...
            With lvStamms
                For I = 1 To .ColumnHeaders.Count
                    SaveSetting(AppTitle, "Settings", "ColWidth1a_" & .ColumnHeaders(I - 1).Name, CStr(CTwipsX(.ColumnHeaders(I - 1).Width)))
                Next
            End With

            With lvDevices
                For I = 1 To .ColumnHeaders.Count
                    SaveSetting(AppTitle, "Settings", "ColWidth1b_" & .ColumnHeaders(I - 1).Name, CStr(CTwipsX(.ColumnHeaders(I - 1).Width)))
                Next
            End With

            ' ---
            lvZeitzonen.Clear(True) : lvDevices.Clear(True) : lvStamms.Clear(True)

            ' ---
            Call UnloadFindLVForm(f3)
            ' Releases the find forms in reverse order of their slots.
            Call UnloadFindLVForm(f2)
            Call UnloadFindLVForm(f1)
            ' ---

            ActivateDone = False
            ' Disposing raises Disposed, which clears rechtselF_loaded.
            MyBase.Dispose()

        End If
    End Sub
	
	''' <summary>
	''' Clearing the global here lets the next Load of a new instance run its setup again.
	''' </summary>
	Private Sub rechtselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		rechtselF_loaded = False
    End Sub
	
	''' <summary>
	''' Lays out the controls in twips. The form is kept at least 8300 × 6600 twips, the frame fills
	''' the client area above the status bar, the three lists are stacked vertically, and the
	''' buttons sit at the bottom right.
	''' </summary>
	Private Sub rechtselF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Dim myheight As Integer

        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
        ' Errors from intermediate sizes during layout are skipped so a resize never stops the
        ' form.
        On Error Resume Next
        If CTwipsX(Me.Width) < 8300 Then Me.Width = CPixelsX(8300)
        If CTwipsY(Me.Height) < 6600 Then Me.Height = CPixelsY(6600) 'da passt alles gerade darauf ...
        With frmRechte
            .Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - (CTwipsX(.Left) * 2))
            .Height = CPixelsY(CTwipsY(Me.ClientRectangle.Height) - ((CTwipsY(.Top) * 2) + CTwipsY(stb2.Height)))
        End With

        With lvStamms
            .Width = CPixelsX(CTwipsX(frmRechte.Width) - ((CTwipsX(.Left) * 2) + 30))
            ' myheight is one third of the space below the first label. The lists get
            ' myheight+510, myheight+255 and myheight−765, which adds up to exactly three times
            ' myheight, so the three lists fill the frame together.
            myheight = ((CTwipsY(frmRechte.Height) - (CTwipsY(lblStamms.Top) + (CTwipsY(lblStamms.Height) * 3) + 270)) \ 3)
            .Height = CPixelsY(myheight + 510)
        End With
        lblDevices.Top = CPixelsY(CTwipsY(lvStamms.Top) + CTwipsY(lvStamms.Height) + 90)
        With lvDevices
            .Width = lvStamms.Width
            .Top = CPixelsY(CTwipsY(lblDevices.Top) + CTwipsY(lblDevices.Height))
            .Height = CPixelsY(myheight + 255)
        End With
        lblZeitzonen.Top = CPixelsY(CTwipsY(lvDevices.Top) + CTwipsY(lvDevices.Height) + 90)
        With lvZeitzonen
            ' The zone list is narrowed by the button width plus 300 twips so the OK/Esc buttons
            ' fit beside it. The three labels take the same width.
            .Width = CPixelsX(CTwipsX(lvStamms.Width) - (CTwipsX(cmdOk.Width) + 300))
            .Top = CPixelsY(CTwipsY(lblZeitzonen.Top) + CTwipsY(lblZeitzonen.Height))
            .Height = CPixelsY(myheight - 765)
            lblZeitzonen.Width = .Width
            lblDevices.Width = .Width
            lblStamms.Width = .Width
        End With

        ' cmdEsc sits 210 twips above the frame bottom and cmdOk 30 twips above cmdEsc, both
        ' left-aligned to the same x.
        cmdEsc.Top = CPixelsY(CTwipsY(frmRechte.Height) - (CTwipsY(cmdEsc.Height) + 210))
        cmdOk.Top = CPixelsY(CTwipsY(cmdEsc.Top) - (CTwipsY(cmdOk.Height) + 30))
        cmdEsc.Left = CPixelsX(CTwipsX(frmRechte.ClientRectangle.Width) - (CTwipsX(cmdEsc.Width) + 330))
        cmdOk.Left = cmdEsc.Left

    End Sub

    ''' <summary>
    ''' Every click in any of the three lists refreshes the status-bar summary of the current
    ''' selection.
    ''' </summary>
    Private Sub lvDevices_ClickX() Handles lvDevices.ClickX
        Display_Info()
    End Sub

    ''' <summary>
    ''' Starts or continues a search in the device list through its own find-form slot f2, then
    ''' tells the control that the find form is loaded.
    ''' </summary>
    Private Sub lvDevices_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
		Call Find_lv(Me, f2, lvDevices, FindNext)
		findlvF_loaded = True
    End Sub

    Private Sub lvStamms_ClickX() Handles lvStamms.ClickX
        Display_Info()
    End Sub

    Private Sub lvStamms_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvStamms.xStartFind
        Call Find_lv(Me, f1, lvStamms, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub lvZeitzonen_ClickX() Handles lvZeitzonen.ClickX
        Display_Info()
    End Sub

    Private Sub lvZeitzonen_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
        Call Find_lv(Me, f3, lvZeitzonen, FindNext)
        findlvF_loaded = True
    End Sub

End Class
