' Runs a dialog that creates or edits one group row in quadalin.Gruppen and manages which devices
' are assigned to it, each with a time zone, in quadalin.Device_GpZuordnung. Load builds the list
' columns from stammF and fills the time-zone list. Shown then reads the group into ar when Me.Tag
' is "update", or prepares blank values, and calls Get_Group_Devices to fill list 1 with assigned
' devices and list 0 with unassigned ones. Moving devices and setting zones only changes the
' lists; each item's Tag keeps its original state. OK compares the lists with those tags, issues
' the SQL and rights changes, and then commits or rolls back.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class gruppeF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Number of columns read from quadalin.Gruppen in Shown; matches the six names in strFields
	''' and slots 1 to 6 of ar.
	''' </summary>
	Const MAX_TABLE_FIELDS As Integer = 6
	
	''' <summary>
	''' Highest index of the txtEdit array: 0 shows the group number, 1 the description, 2 the GP_C4
	''' value.
	''' </summary>
	Const MAX_EDIT As Short = 2
	
	''' <summary>
	''' Used by StartUnloadTimer so that Unload runs 40 ms after FormClosing instead of inside it.
	''' </summary>
	Dim WithEvents UnloadTimer As New System.Windows.Forms.Timer
	
	''' <summary>
	''' Scratch item shared by several methods; no method relies on its value from an earlier call.
	''' </summary>
	Dim itmDx As System.Windows.Forms.ListViewItem
	''' <summary>
	''' Time-zone item last touched: the last item added in Load, or the selected zone in the click
	''' handlers; Shown marks it focused.
	''' </summary>
	Dim itmZz As System.Windows.Forms.ListViewItem
	Dim itmGd As System.Windows.Forms.ListViewItem
	
	''' <summary>
	''' Find dialogs for device lists 0 and 1; f2 serves the time-zone list; all three are released
	''' in Unload.
	''' </summary>
	Dim f1(1) As findlvF
	Dim f2 As findlvF
	
	''' <summary>
	''' Group row as loaded, with indices 1 to 6 in strFields order (number, description, GP_C4,
	''' changed-at, changed-by, mandant); cmdOkX compares the text boxes with ar(2) and ar(3) to
	''' detect edits.
	''' </summary>
	Dim ar() As String
	
	Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	
	Dim FormMousePtr As Integer
	
	''' <summary>
	''' Set through UsedGruppenNr before Shown in update mode, 0 for a new group, and replaced by
	''' Get_NextFreeGruppenNr when inserting.
	''' </summary>
	Dim GruppenNr As Integer
	''' <summary>
	''' Mandant number taken from ar(6) in Shown; passed to every SQL execution call and to the
	''' mandant filter of the device query.
	''' </summary>
	Dim GruppenMndt As Integer
	
	'Position der letzten Spalte in lvGpDevices(1), abhängig davon ob Bereichgruppen aktiv sind
	Dim LastCol1 As Integer
	
	''' <summary>
	''' True when the user only has select access to devices; Shown sets it before Get_Group_Devices
	''' so the move buttons stay disabled.
	''' </summary>
	Dim SelectOnly As Boolean
	
	'Focus auf Geräteliste nach dem Laden: 1 = zugeordnete Geräte; 0 = andere Geräte
	Dim FocusToDeviceList1 As Boolean
	Dim FocusToDeviceList0 As Boolean
	
	''' <summary>
	''' Called from FormClosing; the timer tick disables itself and calls Unload, so the close
	''' finishes first.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = UnloadModeEnum.ulUnload
	End Sub
	
	''' <summary>
	''' Releases the zone list, the find dialogs and stammF only while this form is marked loaded;
	''' sets UnloadMode before Close.
	''' </summary>
	Public Sub Unload()
		If gruppeF_loaded = True Then
			Call lvZeitzonen.Clear(False)
			Call UnloadNewFindLvF(f1(0))
			Call UnloadNewFindLvF(f1(1))
			Call UnloadNewFindLvF(f2)
			If stammF_loaded = True Then
				Call stammF.Unload()
			End If
		End If
		UnloadMode = UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Maps the pointer codes 0, 11 and 13 to WinForms cursors; any other value raises error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 'DEFAULT
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'HOURGLASS
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	''' <summary>
	''' Must be set before the form is shown in update mode, because Shown reads the group with this
	''' number.
	''' </summary>
	Public WriteOnly Property UsedGruppenNr() As Integer
		Set(ByVal Value As Integer)
			GruppenNr = Value
		End Set
	End Property
	
	''' <summary>
	''' Stores a one-shot value that Get_Group_Devices reads as a count: -1 focuses the unassigned
	''' list, a positive n pre-focuses the n devices selected in els5F.lv1; it is cleared after
	''' reading.
	''' </summary>
	Public WriteOnly Property UsedGruppenTag() As String
		Set(ByVal Value As String)
			txtEdit(0).Tag = Value
		End Set
	End Property
	
	''' <summary>
	''' Validates the inputs, writes the group row, applies device and zone changes found by
	''' comparing the lists with their item tags, then commits and refreshes the main form. Any
	''' failed step calls Rollback and Get_Group_Devices, which reloads both lists from the database
	''' and drops the pending moves.
	''' </summary>
	Private Sub cmdOkX_Click()
		
		Dim ChangedData As Boolean
		Dim nodx As Integer
		Dim Lvdx As Integer
		Dim ldx As Integer
		Dim devalt As Integer
		Dim Mndt As Integer
		
		Dim GDNewStatus As Integer
		Dim GDDelStatus As Integer
		Dim GDStatus As Integer
		
		Dim ExecFlag As Boolean
		Dim dum As Boolean
		Dim NewDescription As Boolean
		Dim GpsImNodeFlag As Boolean
		
		Dim NodeGd As System.Windows.Forms.TreeNode
		
		Dim SqlStatement As String
		Dim ChangeDescript As String
		Dim GruppeEditDescript As String
		Dim UpdSqlWhere As String
		Dim UpdDescription As String
		Dim FullSqlStatement As String
		Dim GruppenName As String
		Dim GruppenZaehler As String
		Dim ViewMsg As String
		
		Dim unidx As Short
		Dim Beschreibung As String
		
		'All Fields must be filled
		unidx = 1
		' Cleans txtEdit(1) and txtEdit(2) with CheckSql and writes the results back, so later
		' comparisons and SQL use the cleaned text.
		Do 
			Beschreibung = CheckSql(txtEdit(unidx).Text, True)
			txtEdit(unidx).Text = Beschreibung
			unidx = unidx + 1
		Loop While unidx <= MAX_EDIT
		'txtEdit_1: beschreibung must be filled
		unidx = 1
		' Only index 1 is required: an empty description beeps, focuses the box and aborts. GP_C4
		' may stay empty.
		Do 
			Beschreibung = txtEdit(unidx).Text
			If unidx = 1 AndAlso Beschreibung = "" Then
				Call BeepZ()
				Call xSetFocus(txtEdit(unidx), False)
				Exit Sub
			End If
			unidx = unidx + 1
		Loop While unidx <= MAX_EDIT
		Beschreibung = txtEdit(2).Text
		' For a new group ar(3) is "", so any non-empty GP_C4 counts as a change.
		Dim NewGruppe As Boolean = (Beschreibung <> ar(3))
		
		'* GruppenName überprüfen *
		If NewGruppe = True Then
			If Beschreibung <> "" Then
				' Looks for another row with the same GP_C4; dum = True means the read failed and
				' the method aborts without a message.
				GruppenName = Get_Field("quadalin.Gruppen", "GP_C4", "where GP_C4=" & AddHk(Beschreibung), dum, False)
				If dum = True Then Exit Sub
				
				If GruppenName = Beschreibung Then
					'Gruppename ist bereits vergeben
					Beschreibung = gruppe & ": " & Beschreibung
					
					Call MsgBox1(using1S(LG(178), Beschreibung), MsgBoxStyle.Information, "")
					Call xSetFocus(txtEdit(2), False)
					Exit Sub
				End If
			End If
		End If
		
		If CStr(Me.Tag) = "update" Then
			NewDescription = (txtEdit(1).Text <> ar(2))
			GpsImNodeFlag = False
			unidx = 0
			' Scans both lists for pending device changes. An item whose Tag starts with a digit
			' other than its list index was moved. In list 1, an originally assigned item also
			' counts when its zone column differs from the zone stored after the "1". Example: Tag
			' "15" with zone column "7" gives devalt 5 and ldx 7, so there is a change.
			Do 
				With lvGpDevices(unidx)
					For nodx = 1 To .Items.Count
						itmDx = .Items(nodx - 1)
						If Mid(itmDx.Tag, 1, 1) <> CStr(unidx) Then
							GpsImNodeFlag = True
							Exit For
						ElseIf unidx = 1 Then
							If Mid(itmDx.Tag, 1, 1) = "1" Then
								devalt = valI(Mid(itmDx.Tag, 2), False)
								ldx = valI(itmDx.SubItems.Item(LastCol1).Text, False)
								If devalt <> ldx Then
									GpsImNodeFlag = True
									Exit For
								End If
							End If
						End If
					Next
				End With
				unidx = unidx + 1
			Loop While unidx <= 1
			' Nothing changed in text or devices, so the dialog closes as if cancelled.
			If Not (NewDescription Or NewGruppe Or GpsImNodeFlag) Then
				Call cmdEsc_Click(cmdEsc, New System.EventArgs())
				Exit Sub
			End If
			' Builds one update with only the changed columns, each followed by a comma, then the
			' change timestamp and operator. Example: only the description changed gives "update
			' quadalin.Gruppen set
			' Beschreibung=…,Letzteaenderung_am=now(*),Letzteaenderung_von='…' where GruppenNr=n".
			If NewDescription Or NewGruppe Then
				SqlStatement = using1S("update # set ", "quadalin.Gruppen")
				UpdSqlWhere = ""
				UpdDescription = GruppenName50(GruppenNr, ar(3), ar(2)) & " : "
				If NewDescription = True Then
					UpdSqlWhere = UpdSqlWhere & "Beschreibung=" & AddHk(txtEdit(1).Text) & ","
					GruppeEditDescript = using2S(" # -> #", ar(2), txtEdit(1).Text)
					UpdDescription = AddByComma(UpdDescription, LG(120) & GruppeEditDescript)
				End If
				If NewGruppe = True Then
					UpdSqlWhere = UpdSqlWhere & "GP_C4=" & AddHk(txtEdit(2).Text) & ","
					GruppeEditDescript = using2S(" # -> #", ar(3), txtEdit(2).Text)
					UpdDescription = AddByComma(UpdDescription, gruppe & GruppeEditDescript)
				End If
				UpdSqlWhere = UpdSqlWhere & "Letzteaenderung_am=now(*),"
				UpdSqlWhere = UpdSqlWhere & using1S("Letzteaenderung_von='#'", bediener)
				SqlStatement = SqlStatement & UpdSqlWhere & " where GruppenNr=" & GruppenNr
				FullSqlStatement = SqlStatement
				If SQL_ExecUpdateStatement(TBL_GRUPPE, "", UpdDescription, FullSqlStatement, 0, ExecFlag, bediener, GruppenMndt, False) = False Then
					Rollback()
					Call Get_Group_Devices()
					Exit Sub
				End If
				ChangedData = True
			End If
		Else
			' Insert path. The values are positional: number, description, 15 nulls, GP_C4 or
			' null, timestamp, operator and mandant, so they must follow the column order of
			' quadalin.Gruppen.
			GruppenNr = Get_NextFreeGruppenNr(False)
			UpdSqlWhere = GruppenNr & ", " & AddHk(txtEdit(1).Text) & ", "
			For nodx = 1 To 15
				UpdSqlWhere = UpdSqlWhere & "null, "
			Next
			UpdSqlWhere = UpdSqlWhere & EncloseOrNull(txtEdit(2).Text) & ", "
			UpdSqlWhere = UpdSqlWhere & "now(*), '" & bediener & "', " & GruppenMndt
			SqlStatement = using2S("insert into # values (#)", "quadalin.Gruppen", UpdSqlWhere)
			UpdDescription = GruppenName50(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
			If SQL_ExecInsertStatement(TBL_GRUPPE, "", UpdDescription, SqlStatement, 0, ExecFlag, bediener, GruppenMndt, False) = False Then
				Rollback()
				Call Get_Group_Devices()
				Exit Sub
			End If
			ChangedData = True
			' For a new group every device in list 1 has Tag "0", so any item there needs an
			' insert.
			GpsImNodeFlag = (lvGpDevices(1).Items.Count > 0)
		End If
		
		' Deletions are done first: items in list 0 whose Tag starts with "1" were assigned and
		' have been moved out.
		If GpsImNodeFlag = True Then
			With lvGpDevices(0)
				For nodx = 1 To .Items.Count
					itmDx = .Items(nodx - 1)
					
					If Mid(itmDx.Tag, 1, 1) = "1" Then
						' The device number is the part of the item Name after the five-character
						' prefix "DXNR-".
						Lvdx = valI(Mid(itmDx.Name, 6), False)
						' The group rights for the device are removed before its assignment row is
						' deleted.
						If Delete_Gruppen_Rechte(GruppenNr, Lvdx, GruppenMndt, False, GDDelStatus) = False Then
							Rollback()
							Call Get_Group_Devices()
							Exit Sub
						End If
						
						SqlStatement = using1S("delete from # ", "quadalin.Device_GpZuordnung")
						UpdSqlWhere = using2I("where GruppenNr=# and DeviceNr=#", GruppenNr, Lvdx)
						
						SqlStatement = SqlStatement & UpdSqlWhere
						UpdDescription = Get_LeserName50(Lvdx) & " - " & GruppenName50(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
						If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", UpdDescription, SqlStatement, 100, ExecFlag, bediener, GruppenMndt, False) = False Then
							Rollback()
							Call Get_Group_Devices()
							Exit Sub
						End If
						ChangedData = True
					End If
				Next
			End With
			With lvGpDevices(1)
				For nodx = 1 To .Items.Count
					itmDx = .Items(nodx - 1)
					' The zone to store is read from the last column, which is column LastCol1 (2
					' or 3, depending on BEREICHGRUPPEN).
					Lvdx = valI(Mid(itmDx.Name, 6), False)
					ldx = valI(itmDx.SubItems.Item(LastCol1).Text, False)
					' Tag "0" means the device was moved into list 1: an assignment row is
					' inserted, then rights are added for the device's own mandant.
					If CStr(itmDx.Tag) = "0" Then
						UpdSqlWhere = GruppenNr & ", " & Lvdx & ", " & ldx & ", "
						UpdSqlWhere = UpdSqlWhere & "now(*), '" & bediener & "'"
						UpdSqlWhere = UpdSqlWhere & ", " & GruppenMndt
						SqlStatement = using2S("insert into # values (#)", "quadalin.Device_GpZuordnung", UpdSqlWhere)
						UpdDescription = Get_LeserName50(Lvdx) & " - " & GruppenName50(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
						If SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", UpdDescription, SqlStatement, -193, ExecFlag, bediener, GruppenMndt, False) = False Then
							Rollback()
							Call Get_Group_Devices()
							Exit Sub
						End If
						ChangedData = True
						Mndt = Get_Device_Mandant(Lvdx, dum)
						If dum = True Then
							Rollback()
							Call Get_Group_Devices()
							Exit Sub
						End If
						If Insert_Gruppen_Rechte(GruppenNr, Lvdx, CShort(ldx), Mndt, False, GDNewStatus) = False Then
							Rollback()
							Call Get_Group_Devices()
							Exit Sub
						End If
					Else
						' An originally assigned device only needs work when its zone changed: the
						' zone is updated, the rights are updated, and a message is shown if
						' VGruppen_Zuordnung counts rows for this group.
						devalt = valI(Mid(itmDx.Tag, 2), False)
						If devalt <> ldx Then
							SqlStatement = using2S("update # set ZeitzonenNr=# ", "quadalin.Device_GpZuordnung", CStr(ldx))
							UpdSqlWhere = using2I("where GruppenNr=# and DeviceNr=#", GruppenNr, Lvdx)
							
							SqlStatement = SqlStatement & UpdSqlWhere
							ChangeDescript = LG(119) & ": "
							ChangeDescript = ChangeDescript & using2I("# -> #", devalt, ldx)
							UpdDescription = Get_LeserName50(Lvdx) & " - " & ChangeDescript & " - " & GruppenName50(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
							If SQL_ExecUpdateStatement(TBL_GRUPPENZUORDNUNG, "", UpdDescription, SqlStatement, 100, ExecFlag, bediener, GruppenMndt, False) = False Then
								Rollback()
								Call Get_Group_Devices()
								Exit Sub
							End If
							Mndt = Get_Device_Mandant(Lvdx, dum)
							If dum = True Then
								Rollback()
								Call Get_Group_Devices()
								Exit Sub
							End If
							If Update_Gruppen_Rechte(GruppenNr, Lvdx, ldx, Mndt, False, GDNewStatus, GDStatus) = False Then
								Rollback()
								Call Get_Group_Devices()
								Exit Sub
							End If
							Dim GpViewCount As Integer = Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", "where GruppenNr=" & GruppenNr, dum)
							If dum = True Then
								Rollback()
								Call Get_Group_Devices()
								Exit Sub
							End If
							If GpViewCount > 0 Then
								' A count of 1 uses a singular message text, larger counts use a
								' text that includes the number.
								If GpViewCount = 1 Then
									ViewMsg = using1S(LG(1845), AddChr34(ar(2)))
								Else
									ViewMsg = using2S(LG(1846), CStr(GpViewCount), AddChr34(ar(2)))
								End If
								ViewMsg = ViewMsg & vbNewLine & vbNewLine
								If PRO_TRSMODE_INTELLIGENT = True Then
									ViewMsg = ViewMsg & using1S(LG(1847), LG(1008) & "/" & LG(67))
								Else
									ViewMsg = ViewMsg & using1S(LG(1847), LG(67))
								End If
								Call MsgBox1(ViewMsg, MsgBoxStyle.Information, "")
							End If
						End If
					End If
				Next
			End With
		End If
		' All statements above run in one transaction; this Commit makes them permanent, and a
		' failed commit rolls back.
		If Commit() = False Then
			Rollback()
		Else
			' When the main list shows the group's devices, a change made only to the devices also
			' counts as changed data.
			If ChangedData = False Then
				If CStr(els5F.lv2.Tag) = "Key_Group_Devices" Then
					If GpsImNodeFlag = True Then ChangedData = True
				End If
			End If
			If ChangedData = True Then
				' Refreshes either the main form's device view for this group or its group row,
				' depending on what lv2 currently shows.
				If CStr(els5F.lv2.Tag) = "Key_Group_Devices" Then
					If GpsImNodeFlag = True Then
						Call Get_Group_Devices_lv12(GruppenNr, els5F.tv1.SelectedNode.Name, els5F.lv1, els5F.lv2, True)
						Call els5F.EditModeEnableByAccess(2)
					End If
				Else
					Call InsertOrRefresh_Gruppe_lv12(els5F.lv1, els5F.lv2, GruppenNr)
				End If
				' On update, a new description renames the tree node; a new group instead
				' collapses the selected node and reloads the tree.
				If CStr(Me.Tag) = "update" Then
					If NewDescription = True Then
						GruppenZaehler = tvlvGruppeKey("G-" & GruppenNr)
						If els5F.tv1.NodeExists(GruppenZaehler) = True Then
							NodeGd = els5F.tv1.FindNode(GruppenZaehler)
							If Not NodeGd Is Nothing Then
								NodeGd.Text = txtEdit(1).Text
								NodeGd = Nothing
							End If
						End If
					End If
				Else
					Call NodeUnExpand(els5F.tv1.SelectedNode)
					Call els5F.Refresh_tv1(True, False, True)
				End If
			End If
			' Reports the rights changes using the status values collected by the delete, insert
			' and update rights calls.
			Call RechteAenderungenAnzeigen(GDNewStatus, GDDelStatus, GDStatus)
			MousePointer = 0
			Me.Tag = "ok"
			' Setting DialogResult closes the modal dialog; UnloadMode ulOk records how it was
			' closed.
			UnloadMode = UnloadModeEnum.ulOk
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
			
			Exit Sub
		End If
		
		' Reached only after a failed commit; the form stays open.
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Clears both lists and fills them: list 1 from VDevice_GpZuordnung for this group, and list 0
	''' from Devices of the allowed types not yet in the group. Returns True only when both reads
	''' succeed. On an early exit the lists can stay empty or partly filled.
	''' </summary>
	Private Function Get_Group_Devices() As Boolean
		
		'-> hier werden nur die Geräte angezeigt, die der Gruppe NOCH nicht zugeordnet sind
		
		Dim DevRows(,) As String
		Dim ZzSiR() As String
		
		Dim tmpItm As System.Windows.Forms.ListViewItem
		
		Dim kz As Integer
		Dim cjx As Integer
		Dim selitm As Integer
		Dim rowx As Integer
		Dim zx As Integer
		
		Dim FieldsStr As String
		Dim TableStr As String
		Dim StrWhere As String
		Dim strOrder As String
		Dim cnt As Integer
		Dim FirstTimeNoTable As Boolean
		Dim ikws As Integer
		Dim fldCount As Integer
		Dim imgIndex As Integer
		Dim DeviceNr As Integer
		Dim SiNr As Integer
		Dim SelectSelectX As String
		Dim ErrFlag As Boolean
		Dim kzAktiv As Boolean
		
		FocusToDeviceList1 = False
		FocusToDeviceList0 = False
		' The value comes from UsedGruppenTag; -1 sets the list-0 focus flag and is then treated
		' like 0.
		kz = valI(txtEdit(0).Tag, False)
		If kz = -1 Then
			FocusToDeviceList0 = True
			kz = 0 'lvGpDevices 0: enthält bereits Gruppenzuordnungen gemäss GruppenNr
		End If
		txtEdit(0).Tag = "" 'nur einmal gültig!
		
		ReDim ZzSiR(0)
		If kz > 0 Then
			With els5F.lv1
				' Collects only when the main list's selection count equals kz. The third part of
				' each selected item's Name goes into ZzSiR(1..kz), and cjx stops at kz.
				If .SelectCount = kz Then
					ReDim ZzSiR(kz)
					kzAktiv = True
					selitm = 0
					Do 
						' get selected items
						tmpItm = .Get_NextSelected(selitm)
						If tmpItm Is Nothing Then Exit Do
						incrI(cjx, 1)
						If cjx > kz Then Exit Do
						ZzSiR(cjx) = tvlv_SplitX(tmpItm.Name, 3)
					Loop
				End If
			End With
		End If
		
		Call _lvGpDevices_0.Clear(False)
		Call _lvGpDevices_1.Clear(False)
		
		TableStr = "quadalin.Devices"
		' The row count of all devices sizes the buffer, because neither query can return more
		' devices than that table holds.
		cnt = Get_Count(TableStr, "", 1, ErrFlag)
		If ErrFlag = True Then
			If kzAktiv = True Then
				ZzSiR = Nothing
			End If
			Exit Function
		End If
		ikws = 5
		' DevRows columns 1 to 5 follow the FieldsStr order.
		ReDim DevRows(cnt, ikws)
		TableStr = "quadalin.VDevice_GpZuordnung"
		FieldsStr = "DeviceTyp,DeviceNr,LeserNr,ZeitzonenNr,Device_Beschreibung"
		StrWhere = "where GruppenNr=" & GruppenNr
		strOrder = "order by DeviceTyp,Device_Beschreibung,LeserNr"
		CheckMandant = True
		If ReadXRowsXFields(TableStr, FieldsStr, StrWhere, strOrder, ikws, cnt, DevRows, 100, fldCount, FirstTimeNoTable, 0, 0) = False Then
			DevRows = Nothing
			If kzAktiv = True Then
				ZzSiR = Nothing
			End If
			Exit Function
		End If
		'*******LvGpDevices(1)*****
		For rowx = 1 To fldCount
			imgIndex = IconIdx_Device(DevRows(rowx, 1), valI(DevRows(rowx, 2), False))
			' In intelligent mode, device icon 26 becomes 65 when DX_S4 > 0 and the area has a
			' valid group ID. List 0 does the same with 35 becoming 66, matching the pairs in
			' cmdDevZuo_Click.
			If PRO_TRSMODE_INTELLIGENT = True Then
				If imgIndex = 26 Then
					DeviceNr = valI(DevRows(rowx, 2), False)
					Dim DxS4 As Integer = Get_Result("quadalin.Devices", "DX_S4", WhereDeviceNr(DeviceNr), ErrFlag)
					If ErrFlag = True Then Exit Function
					If DxS4 > 0 Then
						Dim AreaValid As Boolean = AreaHasValidGroupID(DeviceNr, ErrFlag)
						If ErrFlag = True Then Exit Function
						If AreaValid = True Then
							imgIndex = 65
						End If
					End If
				End If
			End If
			itmDx = _lvGpDevices_1.ListItems.Add(DevRows(rowx, 5), imgIndex)
			SiNr = itmDx.Index
			' The zone always ends up in column LastCol1; the other columns depend on
			' BEREICHGRUPPEN, as does the header layout built in Load.
			If BEREICHGRUPPEN = True Then
				'BereichsGrpNr
				_lvGpDevices_1.xSubItems(SiNr, 1) = DevRows(rowx, 3)
				'Zeitzone
				_lvGpDevices_1.xSubItems(SiNr, 2) = DevRows(rowx, 4)
			Else
				'Lesernr
				_lvGpDevices_1.xSubItems(SiNr, 1) = DevRows(rowx, 2)
				'Bereichsgrp-Nr
				_lvGpDevices_1.xSubItems(SiNr, 2) = DevRows(rowx, 3)
				'Zeitzone
				_lvGpDevices_1.xSubItems(SiNr, 3) = DevRows(rowx, 4)
			End If
			itmDx.Name = "DXNR-" & DevRows(rowx, 2)
			' Tag "1" plus the zone, e.g. "15" for zone 5, records that the device was assigned
			' and with which zone; cmdOkX compares against it.
			itmDx.Tag = "1" & DevRows(rowx, 4)
			
			' Marks each device that was selected in the main list as focused, and blanks the
			' matched entry so it cannot match twice.
			If kzAktiv = True Then
				For zx = 1 To cjx
					If DevRows(rowx, 2) = ZzSiR(zx) Then
						'focus list wenn mehrere devices selektiert
						Call xSetFocused(itmDx, True)
						ZzSiR(zx) = ""
						FocusToDeviceList1 = True
						Exit For
					End If
				Next
			End If
		Next
		If kzAktiv = True Then
			ZzSiR = Nothing
		End If
		
		'*******LvGpDevices(0)*****
		TableStr = "quadalin.Devices"
		FieldsStr = "DeviceTyp,DeviceNr,LeserNr,Beschreibung,DX_S4"
		
		' The allowed device types depend on BEREICHGRUPPEN and AUSSENSTELLEN.
		If BEREICHGRUPPEN = True Then
			If AUSSENSTELLEN = True Then
				SelectSelectX = "'0A','0B'," & AddHk("FF")
			Else
				SelectSelectX = AddHk("FF")
			End If
		Else
			SelectSelectX = "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'"
		End If
		StrWhere = using1S("where DeviceTyp in (#)", SelectSelectX)
		' Excludes devices already in this group; for a new group (number 0) no exclusion is
		' added.
		If GruppenNr > 0 Then
			StrWhere = StrWhere & using2S(" and not DeviceNr in (select DeviceNr from # where GruppenNr=#)", "quadalin.VDevice_GpZuordnung", CStr(GruppenNr))
		End If
		
		strOrder = "order by DeviceTyp,Beschreibung"
		
		ikws = 5
		' The ReDim discards the first query's rows before the second read.
		ReDim DevRows(cnt, ikws)
		MandantSelectX1(GruppenMndt, TableStr, StrWhere)
		If ReadXRowsXFields(TableStr, FieldsStr, StrWhere, strOrder, ikws, cnt, DevRows, 100, fldCount, FirstTimeNoTable, 0, 0) = False Then
			DevRows = Nothing
			Exit Function
		End If
		
		With lvGpDevices(0)
			For rowx = 1 To fldCount
				imgIndex = IconIdx_Device_ZE0(DevRows(rowx, 1), valI(DevRows(rowx, 2), False))
				If PRO_TRSMODE_INTELLIGENT = True Then
					If imgIndex = 35 Then
						DeviceNr = valI(DevRows(rowx, 2), False)
						If valI(DevRows(rowx, 5), False) > 0 Then 'DX_S4
							Dim AreaValid As Boolean = AreaHasValidGroupID(DeviceNr, ErrFlag)
							If ErrFlag = True Then Exit Function
							If AreaValid = True Then
								imgIndex = 66
							End If
						End If
					End If
				End If
				itmDx = _lvGpDevices_0.ListItems.Add(DevRows(rowx, 4), imgIndex)
				SiNr = itmDx.Index
				If BEREICHGRUPPEN = True Then
					'Beschreibungsfeld
					_lvGpDevices_0.xSubItems(SiNr, 1) = DevRows(rowx, 3)
				Else
					'LeserNr
					_lvGpDevices_0.xSubItems(SiNr, 1) = DevRows(rowx, 2)
					'Bereichgrp.Nr
					_lvGpDevices_0.xSubItems(SiNr, 2) = DevRows(rowx, 3)
				End If
				itmDx.Name = "DXNR-" & DevRows(rowx, 2)
				' Tag "0" marks the device as not assigned when loaded.
				itmDx.Tag = "0"
			Next
			
			'DEV-Zuordnung-Buttons
			cmdDevZuo(0).Enabled = (SelectOnly = False) And _lvGpDevices_0.Count > 0
			cmdDevZuo(1).Enabled = (SelectOnly = False) And _lvGpDevices_1.Count > 0
			cmdZzoneZuo.Enabled = cmdDevZuo(1).Enabled And lvZeitzonen.Count > 0
		End With
		DevRows = Nothing
		Get_Group_Devices = True
	End Function
	
	
	''' <summary>
	''' Moves the selected items from list Index to the other list, then updates the button states.
	''' Moving into list 1 requires a selected zone, which becomes the new item's zone column. The
	''' two icon tables are inverses, so icon 35 moved right becomes 26 and moved back becomes 35.
	''' Unknown icons fall back to 7 or 8.
	''' </summary>
	Private Sub cmdDevZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDevZuo.Click
		Dim Index As Short = cmdDevZuo.GetIndex(eventSender)
		
		'Index steht für die Kopierrichtung: 0 = von 0 auf 1; 1 = von 1 auf 0
		
		Dim nodx As Integer
		Dim ValueX As Integer
		Dim ValueZ As Integer
		Dim SiNr As Integer
		
		With CType(lvGpDevices(Index), cyvilor.ctrl_lv)
			If .SelectCount = 0 Then
				If Index = 0 Then
					Call MsgBox1(LG(918), MsgBoxStyle.Information, "")
				Else
					Call MsgBox1(LG(919), MsgBoxStyle.Information, "")
				End If
				Call xSetFocus(lvGpDevices(Index), False)
				Exit Sub
			End If
		End With
		
		If Index = 0 Then
			With lvZeitzonen
				If .SelectCount = 0 Then
					Call MsgBox1(LG(516), MsgBoxStyle.Information, "")
					Call xSetFocus(lvZeitzonen, False)
					Exit Sub
				End If
			End With
		End If
		itmZz = lvZeitzonen.SelectedItem
		If Not itmZz Is Nothing Then ValueX = valI(itmZz.SubItems(1).Text, False)
		
		' Resets SortKey to -1 on the target list whenever it is 0 or more.
		If Index = 0 Then
			If _lvGpDevices_1.SortKey >= 0 Then _lvGpDevices_1.SortKey = -1
		Else
			If _lvGpDevices_0.SortKey >= 0 Then _lvGpDevices_0.SortKey = -1
		End If
		
		With lvGpDevices(Index)
			Dim newItm As System.Windows.Forms.ListViewItem
			nodx = 1
			' nodx only advances when the item stays, because RemoveAt shifts the following items
			' down one position.
			Do While nodx <= .Items.Count
				itmDx = .Items(nodx - 1)
				If itmDx.Selected = True Then
					If Index = 0 Then
						Select Case itmDx.ImageIndex
							Case 36
								ValueZ = 17
							Case 14
								ValueZ = 3
							Case 15
								ValueZ = 6
							Case 21
								ValueZ = 20
							Case 25
								ValueZ = 24
							Case 39
								ValueZ = 38
							Case 44
								ValueZ = 43
							Case 49
								ValueZ = 48
							Case 58
								ValueZ = 57
							Case 68
								ValueZ = 67
							Case 73
								ValueZ = 72
							Case 64
								ValueZ = 63
							Case 35
								ValueZ = 26
							Case 66
								ValueZ = 65
							Case 70
								ValueZ = 69
							Case Else
								ValueZ = 7
						End Select
						newItm = _lvGpDevices_1.ListItems.Add(itmDx.Text, ValueZ)
						SiNr = newItm.Index
						_lvGpDevices_1.xSubItems(SiNr, LastCol1) = CStr(ValueX)
						_lvGpDevices_1.xSubItems(SiNr, 1) = itmDx.SubItems(1).Text
						If BEREICHGRUPPEN = False Then
							_lvGpDevices_1.xSubItems(SiNr, 2) = itmDx.SubItems(2).Text
						End If
					Else
						Select Case itmDx.ImageIndex
							Case 17 'haus
								ValueZ = 36
							Case 3 'I/O
								ValueZ = 14
							Case 6 'Silena
								ValueZ = 15
							Case 20 'tag2000
								ValueZ = 21
							Case 24 'antrieb
								ValueZ = 25
							Case 38 'el.start
								ValueZ = 39
							Case 43 'OEM
								ValueZ = 44
							Case 48 'COBRA
								ValueZ = 49
							Case 57 'mezzo
								ValueZ = 58
							Case 67 'transhp
								ValueZ = 68
							Case 72 'delta
								ValueZ = 73
							Case 63 'hauspost
								ValueZ = 64
							Case 26 'prinera
								ValueZ = 35
							Case 65
								ValueZ = 66
							Case 69
								ValueZ = 70
							Case Else
								ValueZ = 8
						End Select
						newItm = _lvGpDevices_0.ListItems.Add(itmDx.Text, ValueZ)
						SiNr = newItm.Index
						_lvGpDevices_0.xSubItems(SiNr, 1) = itmDx.SubItems(1).Text
						If BEREICHGRUPPEN = False Then
							_lvGpDevices_0.xSubItems(SiNr, 2) = itmDx.SubItems(2).Text
						End If
					End If
					' Name and Tag are kept unchanged. A device moved back to its original list
					' has a Tag that matches its list index again, so it produces no SQL on OK.
					newItm.Name = itmDx.Name
					newItm.Tag = itmDx.Tag
					Call xSetFocused(newItm, True)
					.Items.RemoveAt(itmDx.Index)
				Else
					nodx = nodx + 1
				End If
			Loop 
		End With
		
		If Index = 0 Then
			Call xSetFocus(lvGpDevices(1), False)
		Else
			Call xSetFocus(lvGpDevices(0), False)
		End If
		cmdDevZuo(0).Enabled = lvGpDevices(0).Items.Count > 0
		cmdDevZuo(1).Enabled = lvGpDevices(1).Items.Count > 0
		cmdZzoneZuo.Enabled = cmdDevZuo(1).Enabled And lvZeitzonen.Count > 0
		
	End Sub
	
	
	''' <summary>
	''' Writes nothing; DialogResult Cancel closes the modal dialog.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
		UnloadMode = UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		' The static flag ignores a second OK while the first one is still running.
		Static busy As Boolean
		If busy Then Exit Sub
		busy = True
		MousePointer = 11 'HOURGLASS
		Call cmdOkX_Click()
		MousePointer = 0
		busy = False
	End Sub
	
	''' <summary>
	''' Writes the selected zone number into the zone column of each selected assigned device. Only
	''' the list changes here; OK stores the zone when it differs from the one in the item's Tag.
	''' </summary>
	Private Sub cmdZzoneZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZzoneZuo.Click
		'von 1 auf 0
		
		Dim slcnt As Integer
		Dim ndx As Integer
		
		slcnt = _lvGpDevices_1.SelectCount
		If slcnt = 0 Then
			If BEREICHGRUPPEN = True Then
				Call MsgBox1(LG(1330), MsgBoxStyle.Information, "")
			Else
				Call MsgBox1(LG(515), MsgBoxStyle.Information, "")
			End If
			Call xSetFocus(lvGpDevices(1), False)
			Exit Sub
		End If
		
		With lvZeitzonen
			If .SelectCount = 0 Then
				Call MsgBox1(LG(516), MsgBoxStyle.Information, "")
				Call xSetFocus(lvZeitzonen, False)
				Exit Sub
			End If
		End With
		itmZz = lvZeitzonen.SelectedItem
		Dim ZonenNr As Integer = valI(itmZz.SubItems(1).Text, False)
		
		' Both branches give the same result; the single-selection case reads the item through
		' SelectedItem.
		If slcnt = 1 Then
			itmDx = _lvGpDevices_1.SelectedItem
			Dim DeviceNr As Integer = valI(Mid(itmDx.Name, 6), False)
			If itmDx.SubItems.Item(LastCol1).Text <> itmZz.SubItems(1).Text Then
				itmDx.SubItems.Item(LastCol1).Text = itmZz.SubItems(1).Text
			End If
		Else
			For ndx = 0 To _lvGpDevices_1.SelectCount - 1
				itmDx = _lvGpDevices_1.SelectedItems.Item(ndx)
				Dim DeviceNr As Integer = valI(Mid(itmDx.Name, 6), False)
				If itmDx.SubItems.Item(LastCol1).Text <> itmZz.SubItems(1).Text Then
					itmDx.SubItems.Item(LastCol1).Text = itmZz.SubItems(1).Text
				End If
			Next 
		End If
		
	End Sub
	
	Private Sub gruppeF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' F1 without Shift, Ctrl or Alt opens help context 4270.
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
			Select Case KeyCode
				Case System.Windows.Forms.Keys.F1
					els5F.ShowHelpContextID(4270)
			End Select
		End If
	End Sub
	
	
	Private Sub gruppeF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		' Enter moves to the next control as Tab would; marking it handled stops the default Enter
		' processing.
		If KeyAscii = 13 Then
			SendKeys.SendWait("{Tab}")
			eventArgs.Handled = True
		End If
	End Sub
	
	
	''' <summary>
	''' Reads the group in update mode, or sets up empty values for a new group, then configures
	''' editing rights, loads the devices and chooses the first focus. A failed read or a missing
	''' row ends the dialog with DialogResult Abort.
	''' </summary>
	Private Sub gruppeF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		
		MousePointer = 11 'HOURGLASS
		
		Me.Refresh()
		
		SelectOnly = False
		
		Dim ar1(,) As String
		Dim strwhere As String
		Dim strFields As String
		Dim TableStr As String
		Dim strOrder As String
		Dim FieldsCnt As Integer
		Dim MaxEleCNT As Integer
		Dim fldCount As Integer
		Dim ikws As Integer
		
		Dim FirstTimeNotTable As Boolean
		
		If CStr(Me.Tag) = "update" Then
			
			txtEdit(0).Text = CStr(GruppenNr)
			MaxEleCNT = 1
			FieldsCnt = MAX_TABLE_FIELDS
			ReDim ar1(MaxEleCNT, FieldsCnt)
			
			TableStr = "quadalin.Gruppen"
			strFields = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
			strwhere = "where GruppenNr=" & GruppenNr
			strOrder = ""
			
			If ReadXRowsXFields(TableStr, strFields, strwhere, strOrder, FieldsCnt, MaxEleCNT, ar1, 100, fldCount, FirstTimeNotTable, 0, 0) = False Then
				ar1 = Nothing
				Me.MousePointer = 0 'Default
				UnloadMode = UnloadModeEnum.ulCancel
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If
			If fldCount = 0 Then
				'Gruppe nicht vorhanden
				Me.MousePointer = 0 'Default
				MsgBoxDbg(TableStr & "." & using1I(LG(905), GruppenNr), MsgBoxStyle.Exclamation, "")
				UnloadMode = UnloadModeEnum.ulCancel
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			End If
			
			' Copies row 1 of the result into ar(1..6); ar(0) stays unused.
			ReDim ar(6)
			For ikws = 1 To 6
				ar(ikws) = ar1(1, ikws)
			Next 
			ar1 = Nothing
			
			lblLastChanged.Text = DateTimeDbToGr(ar(4)) & vbCrLf & ar(5)
			' Select-only access disables every edit control and the OK button, and uses the
			' read-only caption.
			If ZUGRIFFSRECHT(ZGR_GERAETE) = ACCESS_SELECT Then
				SelectOnly = True
				txtEdit(1).Enabled = False
				txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				txtEdit(2).Enabled = False
				txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				lvGpDevices(0).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				lvGpDevices(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				lvZeitzonen.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				cmdDevZuo(0).Enabled = False
				cmdDevZuo(1).Enabled = False
				cmdZzoneZuo.Enabled = False
				cmdOk.Enabled = False
				cmdOk.Tag = "cancel"
				lblAction.Text = using1S(LG(914), ar(2))
			Else
				lblAction.Text = using1S(LG(915), ar(2))
			End If
		Else
			GruppenNr = 0
			ReDim ar(6)
			ar(1) = ""
			ar(2) = ""
			ar(3) = ""
			ar(4) = ""
			ar(5) = ""
			' A new group takes the current mandant, which Get_Group_Devices and cmdOkX then use
			' through GruppenMndt.
			ar(6) = CStr(mandant.MandantNr)
			lblAction.Text = LG(912)
			lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
			txtEdit(0).Text = ar(1)
		End If
		txtEdit(1).Text = ar(2)
		txtEdit(2).Text = ar(3)
		
		If SelectOnly = False Then
			' GP_C4 can be edited only while it is empty or when the user is a DBA.
			If ar(3) = "" Or UserIsDBA = True Then
				txtEdit(2).Enabled = True
				txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			Else
				txtEdit(2).Enabled = False
				txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
			End If
		End If
		
		GruppenMndt = valI(ar(6), False)
		Call Get_Group_Devices()
		MousePointer = 0 'Default
		
		' The focus flags set by Get_Group_Devices take priority over the default focus on the
		' text boxes.
		If FocusToDeviceList1 = True Then
			FocusToDeviceList1 = False
			xSetFocus(lvGpDevices(1), False)
		ElseIf FocusToDeviceList0 = True Then
			FocusToDeviceList0 = False
			xSetFocus(lvGpDevices(0), False)
		Else
			If txtEdit(0).Enabled = True Then
				xSetFocus(txtEdit(0), False)
			Else
				xSetFocus(cmdEsc, False)
			End If
		End If
		
		xSetFocused(itmZz, True)
		
		UnloadMode = UnloadModeEnum.ulUser
		
	End Sub
	
	
	''' <summary>
	''' The global flag makes the setup run once per form instance; Disposed resets it.
	''' </summary>
	Private Sub gruppeF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		If gruppeF_loaded = False Then gruppeF_loaded = True Else Exit Sub
		UnloadMode = UnloadModeEnum.ulLoading
		
		Me.CenterToParent()
		Call stammF.LoadForm()
		
		Me.Text = ELS5_INFO & LG(911)
		
		Dim w2 As Integer
		Dim fidx As Integer
		Dim Index As Short
		
		Dim ImgX As System.Drawing.Bitmap
		ImgX = els5F.imgSmallIcons.Images(ICON_GRUPPE)
		Me.Icon = IconOfBitmap(ImgX)
		
		pic1.Image = els5F.imgLargeIcons.Images(18)
		
		cmdDevZuo(0).Image = stammF.cmdGrpZuo(0).Image
		cmdDevZuo(1).Image = stammF.cmdGrpZuo(1).Image
		cmdZzoneZuo.Image = cmdDevZuo(0).Image
		lblAction.Text = ""
		lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
		lblLastChanged.Text = ""
		lblEdit(0).Text = LG(904) & " :"
		lblEdit(1).Text = LG(120) & " :"
		lblEdit(2).Text = LG(916)
		lblEdit(3).Text = LG(917) 'Zeitzonen
		lblEdit(4).Text = Format2(gruppe, LG(226)) & " :"
		
		For Index = 0 To MAX_EDIT
			txtEdit(Index).Text = ""
		Next
		
		cmdDevZuo(0).Text = LG(534)
		cmdDevZuo(1).Text = LG(535)
		
		cmdZzoneZuo.Text = LG(534) 'Hinzufuegen
		
		cmdOk.Text = LG(97)
		cmdEsc.Text = LG(10)
		
		_lvGpDevices_0.SmallIcons = els5F.imgSmallIcons
		' List 0 copies every stammF.lvRechte column except the last one, and list 1 copies all of
		' them. With BEREICHGRUPPEN the second column's width is added to column 0 instead of
		' adding that column, which is why LastCol1 is 2 rather than 3.
		With stammF.lvRechte
			For fidx = 1 To .ColumnHeaders.Count - 1
				If BEREICHGRUPPEN And fidx = 2 Then
					w2 = lvGpDevices(0).Columns.Item(0).Width
					lvGpDevices(0).Columns.Item(0).Width = w2 + .Columns.Item(fidx - 1).Width
				Else
					lvGpDevices(0).Columns.Add(.Columns.Item(fidx - 1).Text, .Columns.Item(fidx - 1).Width, .Columns.Item(fidx - 1).TextAlign)
				End If
			Next
		End With
		_lvGpDevices_0.FitColumnWidth0(0, 120)
		
		_lvGpDevices_1.SmallIcons = els5F.imgSmallIcons
		With stammF.lvRechte
			For fidx = 1 To .ColumnHeaders.Count
				If BEREICHGRUPPEN And fidx = 2 Then
					w2 = lvGpDevices(1).Columns.Item(0).Width
					lvGpDevices(1).Columns.Item(0).Width = w2 + .Columns.Item(fidx - 1).Width
				Else
					lvGpDevices(1).Columns.Add(.Columns.Item(fidx - 1).Text, .Columns.Item(fidx - 1).Width, .Columns.Item(fidx - 1).TextAlign)
				End If
			Next
		End With
		_lvGpDevices_1.FitColumnWidth0(0, 120)
		
		If BEREICHGRUPPEN = True Then
			lblEdit(2).Text = LG(1051)
			lblEdit(3).Text = LG(1052)
			For Index = 0 To 1
				lvGpDevices(Index).Columns.Item(0).Text = LG(1049)
				lvGpDevices(Index).Columns.Item(1).Text = LG(226)
			Next
			LastCol1 = 2
		Else
			LastCol1 = 3
		End If
		
		lvZeitzonen.SmallIcons = els5F.imgSmallIcons
		With stammF.lvZzone
			For fidx = 0 To .Columns.Count - 1
				lvZeitzonen.Columns.Add(.Columns.Item(fidx).Text, .Columns.Item(fidx).Width, .Columns.Item(fidx).TextAlign)
			Next
		End With
		lvZeitzonen.Columns.Item(0).Width = 181
		
		' Each zone item shows the combo text from position 6 on. Subitem 1 and the Tag hold the
		' zone number from ItemData; that number is what gets assigned to devices.
		Call Get_Zeitzonen_cb(-2, cbZzone)
		With lvZeitzonen.ListItems
			If cbZzone.ListCount > 0 Then
				For fidx = 1 To cbZzone.ListCount
					itmZz = .Add(Mid(cbZzone.List(fidx - 1), 6), 2)
					itmZz.SubItems.Add(CStr(cbZzone.ItemData(fidx - 1)))
					itmZz.Tag = itmZz.SubItems(1).Text
				Next
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' Resets the captions and the select-only lockout, clears the texts, lists and ar, and starts
	''' the unload timer only when UnloadMode equals 0.
	''' </summary>
	Private Sub gruppeF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
		
		Dim Index As Short
		
		lblAction.Text = ""
		lblLastChanged.Text = ""
		If SelectOnly = True Then
			txtEdit(1).Enabled = True
			txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			txtEdit(2).Enabled = True
			txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			lvGpDevices(0).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			lvGpDevices(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			lvZeitzonen.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			cmdDevZuo(0).Enabled = True
			cmdDevZuo(1).Enabled = True
			cmdZzoneZuo.Enabled = True
			cmdOk.Enabled = True
			cmdOk.Tag = "ok"
		End If
		For Index = 0 To MAX_EDIT
			txtEdit(Index).Text = ""
		Next 
		Call _lvGpDevices_0.Clear(False)
		Call _lvGpDevices_1.Clear(False)
		If Not lvZeitzonen.SelectedItem Is Nothing Then lvZeitzonen.SelectedItem.Selected = False
		ar = Nothing
		If UnloadMode = 0 Then StartUnloadTimer()
	End Sub
	
	Private Sub gruppeF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		' Clearing the flag lets the next Load run its setup again.
		gruppeF_loaded = False
	End Sub
	
	Private Sub lvGpDevices_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvGpDevices.DoubleClick
		Dim Index As Short = lvGpDevices.GetIndex(eventSender)
		
		' A double-click in list 0 moves items to list 1, and a double-click in list 1 moves them
		' back; both only work when the matching button is enabled.
		If cmdDevZuo(Index).Enabled = True Then Call cmdDevZuo_Click(cmdDevZuo(Index), New System.EventArgs())
		
	End Sub
	
	Private Sub _lvGpDevices_0_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGpDevices_0.KeyDownX
		
		' Insert (45) moves the selection into the assigned list and Delete (46) moves it out,
		' whichever device list has the key focus.
		Select Case KeyCode
			Case 45 'Insert-> nach 1: rechts
				If cmdDevZuo(0).Enabled = True Then Call cmdDevZuo_Click(cmdDevZuo(0), New System.EventArgs())
			Case 46 'Del -> nach 0 links
				If cmdDevZuo(1).Enabled = True Then Call cmdDevZuo_Click(cmdDevZuo(1), New System.EventArgs())
		End Select
	End Sub
	Private Sub _lvGpDevices_1_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGpDevices_1.KeyDownX
		
		Select Case KeyCode
			Case 45 'Insert-> nach 1: rechts
				If cmdDevZuo(0).Enabled = True Then Call cmdDevZuo_Click(cmdDevZuo(0), New System.EventArgs())
			Case 46 'Del -> nach 0 links
				If cmdDevZuo(1).Enabled = True Then Call cmdDevZuo_Click(cmdDevZuo(1), New System.EventArgs())
		End Select
	End Sub
	
	Private Sub _lvGpDevices_0_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGpDevices_0.xStartFind
		' Each list uses its own find dialog slot, so a search in one list does not reuse the
		' other's dialog.
		Call Find_lv(Me, f1(0), _lvGpDevices_0, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub _lvGpDevices_1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGpDevices_1.xStartFind
		Call Find_lv(Me, f1(1), _lvGpDevices_1, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub lvZeitzonen_DblClick() Handles lvZeitzonen.DblClick
		If cmdZzoneZuo.Enabled = True Then Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
	End Sub
	Private Sub lvZeitzonen_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvZeitzonen.KeyDownX
		
		' Insert (45) in the zone list applies the selected zone, just like the button.
		Select Case KeyCode
			Case 45 'Insert
				If cmdZzoneZuo.Enabled = True Then Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
		End Select
	End Sub
	Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
		Call Find_lv(Me, f2, lvZeitzonen, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
		' Disabled first so Unload runs once.
		UnloadTimer.Enabled = False
		Call Unload()
	End Sub
	
	Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
		Dim Index As Short = txtEdit.GetIndex(eventSender)
		
		' txtEdit(0) only shows the group number; entering it moves the focus on to the
		' description box.
		If Index = 0 Then
			Call xSetFocus(_txtEdit_1, False)
		End If
	End Sub
	
End Class
