' Lists temporary access-right entries read from the VDevice_TempRechte view, and lets the user
' delete them, create new ones through a type-selection dialog and rechtselF, refresh the list and
' print it. Get_TempRechte fills lvTempRechte. While it does, it records which sub-item column
' holds each key value and stores a colon-separated Tag on every row; cmdDelete_Click and
' cmdRefresh_Click later read that Tag back by fixed character offsets. A MousePointer value other
' than 0 works as a busy flag: every handler beeps and returns while it is set, so a handler that
' calls another one must clear it first. Context-menu items do not act directly: they store a
' MenuAction and let Timer1 run the matching button handler.
Option Strict Off
Option Explicit On
Friend Class temprechteF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' These MenuAction codes are read by Timer1_Tick; Edit_Props has no case there and so reaches
	''' the Beep branch.
	''' </summary>
	Const Edit_New As Integer = 1
	Const Edit_Props As Integer = 2
	Const Edit_Delete As Integer = 3
	Const Edit_Refresh As Integer = 4
	Dim f1 As findlvF
	''' <summary>
	''' Each of these holds a sub-item index into the rows of lvTempRechte. They are set while rows
	''' are added and stay 0 until the first row exists; the status bar handler tests StatusCol for
	''' 0. Index 0 is the row's own Name text, so the first extra column is 1. When ShowMandant is
	''' on, every index shifts up by one.
	''' </summary>
	Dim StammNrCol As Integer
	Dim DeviceNrCol As Integer
	Dim ZzoneNrCol As Integer
	Dim GuVonCol As Integer
	Dim GuBisCol As Integer
	Dim StatusCol As Integer
	Dim MenuAction As Integer
	
	''' <summary>
	''' Backing value for MousePointer and the form's busy flag: 11 marks long work and 0 means
	''' idle.
	''' </summary>
	Dim FrmMousePtr As Integer
	''' <summary>
	''' Accepts only the codes 0, 11 and 13 and maps each to a cursor; any other value raises
	''' run-time error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal Value As Integer)
			FrmMousePtr = Value
			Select Case FrmMousePtr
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
	''' Maps a two-character type code to an image index, as a pair of normal and UseZE0Icon values.
	''' For "00" to "0C" the second index is 7 above the first (for example "01" gives 3 or 10);
	''' "2A" and "2B" use neighbouring indexes. Unknown codes give 8 or 15. An empty code gives 7 or
	''' 14 when BUT_VERSION is set and 8 or 15 otherwise.
	''' </summary>
	Public Function Select_Trsp_Icon(Optional ByVal TrspTyp As String = "", Optional ByVal UseZE0Icon As Boolean = False) As Integer
		If TrspTyp = "" Then
			If BUT_VERSION Then
				If UseZE0Icon Then
					Select_Trsp_Icon = 14
				Else
					Select_Trsp_Icon = 7
				End If
			Else
				If UseZE0Icon Then
					Select_Trsp_Icon = 15
				Else
					Select_Trsp_Icon = 8
				End If
			End If
		Else
			Select Case TrspTyp
				Case "00"
					If UseZE0Icon Then
						Select_Trsp_Icon = 9
					Else
						Select_Trsp_Icon = 2
					End If
				Case "01"
					If UseZE0Icon Then
						Select_Trsp_Icon = 10
					Else
						Select_Trsp_Icon = 3
					End If
				Case "02"
					If UseZE0Icon Then
						Select_Trsp_Icon = 12
					Else
						Select_Trsp_Icon = 5
					End If
				Case "03"
					If UseZE0Icon Then
						Select_Trsp_Icon = 13
					Else
						Select_Trsp_Icon = 6
					End If
				Case "0A"
					If UseZE0Icon Then
						Select_Trsp_Icon = 14
					Else
						Select_Trsp_Icon = 7
					End If
				Case "0C"
					If UseZE0Icon Then
						Select_Trsp_Icon = 11
					Else
						Select_Trsp_Icon = 4
					End If
				Case "2A"
					If UseZE0Icon Then
						Select_Trsp_Icon = 27
					Else
						Select_Trsp_Icon = 26
					End If
				Case "2B"
					If UseZE0Icon Then
						Select_Trsp_Icon = 29
					Else
						Select_Trsp_Icon = 28
					End If
				Case Else
					If UseZE0Icon Then
						Select_Trsp_Icon = 15
					Else
						Select_Trsp_Icon = 8
					End If
			End Select
		End If
	End Function
	
	''' <summary>
	''' The Static flag lives for the whole run. Only the first call shows the version; every later
	''' call, which happens on each list load, puts dots in the status bar.
	''' </summary>
	Private Sub Display_VersionInfo()
		Static L_VersionChecked_chk As Boolean
		
		Dim VersionInfo As String
		
		If L_VersionChecked_chk Then
			stb2.Items(0).Text = ".........."
		Else
			VersionInfo = using2I("Version #.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
			' The revision number becomes a trailing letter: revision 1 appends "a" and 2 appends
			' "b", while revision 0 appends nothing.
			If My.Application.Info.Version.Revision > 0 Then VersionInfo = VersionInfo & Chr(My.Application.Info.Version.Revision + 96)
			
			stb2.Items(0).Text = VersionInfo
			
			L_VersionChecked_chk = True
		End If
	End Sub
	
	''' <summary>
	''' Restores the device right that a temporary entry replaced. A previous zone number of 0 means
	''' no right existed before, so the right is deleted; otherwise it is re-inserted with that
	''' zone. The result is True only when the called routine succeeds.
	''' </summary>
	Private Function ReDoTempEntry(ByVal LfdNr As Integer, ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZeitzonenNrZuvor As Integer, ByVal DeviceMndt As Integer) As Boolean
		If ZeitzonenNrZuvor = 0 Then
			If Not Delete_Device_Rechte(StammNr, DeviceNr, bediener, DeviceMndt, True) Then GoTo PROC_EXIT
		Else
			If Not Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNrZuvor, bediener, DeviceMndt, True) Then GoTo PROC_EXIT
		End If
		
		ReDoTempEntry = True
		
' Reached by the GoTo with the Boolean result still at its default False, which makes
' cmdDelete_Click stop its loop.
PROC_EXIT: 
	End Function
	
	''' <summary>
	''' Deletes one row by its LfdNr and passes SQL_ExecDeleteStatement a readable description built
	''' as card name - reader name - from ... to. It returns that call's success flag unchanged.
	''' </summary>
	Private Function DeleteTempEntry(ByVal LfdNr As Integer, ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal GuVon As String, ByVal GuBis As String, ByVal DeviceMndt As Integer) As Boolean
		Dim WhereClause As String
		Dim tStr As String
		Dim DeleteOK As Boolean
		
		WhereClause = using2S("delete from # where LfdNr=#", "domtronic.Device_TempRechte", LfdNr)
		
		tStr = Get_KartenName20(StammNr) & " - "
		tStr = tStr & Get_LeserName20(DeviceNr) & " - "
		' GuVon and GuBis arrive as the displayed column texts; only their first 16 characters go
		' into the description.
		tStr = tStr & Mid(GuVon, 1, 16) & " ... " & Mid(GuBis, 1, 16)
		
		DeleteOK = SQL_ExecDeleteStatement(TBL_TEMPRECHT, "", tStr, WhereClause, 0, False, bediener, DeviceMndt, True)
		
		DeleteTempEntry = DeleteOK
	End Function
	
	''' <summary>
	''' Clears lvTempRechte and rebuilds it from the view. The count is read first and sizes the
	''' receiving array. Each record becomes one row: an icon, colours, a status marker and a Tag
	''' string. On a refresh, rows that were not known as unselected before are selected. Every path
	''' ends at PROC_EXIT, which also updates button states, so the function always returns True.
	''' </summary>
	Private Function Get_TempRechte(ByVal IsRefresh As Boolean) As Boolean
		Dim TblName As String
		Dim where1 As String
		Dim EOD As Boolean
		
		lvTempRechte.Clear(False)
		' Refreshes wait 200 ms before reading and the first load waits 20 ms.
		If IsRefresh Then
			pause(200)
		Else 
			pause(20)
		End If
		Dim li As System.Windows.Forms.ListViewItem
		
		TblName = "domtronic.VDevice_TempRechte"
		where1 = ""
		
		Dim AnzRecs_Loc As Integer
		Dim EODX_Loc As Boolean
		AnzRecs_Loc = Get_Count(TblName, where1, 0, EODX_Loc)
		
		' A count error or an empty view skips straight to PROC_EXIT, so the list stays empty and
		' Print is disabled there.
		If EODX_Loc OrElse AnzRecs_Loc = 0 Then GoTo PROC_EXIT
		
		Dim tmporder_Loc As String
		Dim tmpLongJD1_Loc As Long
		Dim tmpValue1_Loc As Integer
		Dim tmpValue2_Loc As Integer
		Dim tmpStr As String
		Dim k_Loc As Integer
		Dim Found_Loc As Boolean
		Dim F1_Loc As Integer
		Dim F2_Loc As Integer
		Dim Icon_Loc As Integer
		Dim ValidNow As Boolean
		Dim TimeNotValid As Boolean
		Dim TempStatusValue As Boolean
		Dim OutOfDateX As Boolean
		Dim TempTimeNotValid As Boolean
		
		Dim rows1_Loc As String
		
		' The second index of lst_Loc follows this list from 1: 1 is LfdNr, 3 TransponderTyp, 8
		' gesperrt, 18 and 19 the two activation flags, 20 ZeitzonenNrZuvor, and 27 and 28 the two
		' Mandant numbers. Reordering this list means renumbering every lst_Loc index below.
		rows1_Loc = "LfdNr,StammNr,TransponderTyp,TransponderSNr,Name,Vorname,KartenNr,gesperrt,StammGueltigVon,StammGueltigBis,LineNr,DeviceNr,DeviceTyp,DeviceDesc,LeserNr,TempGueltigVon,TempGueltigBis,TempGuVonAktivieren,TempGuBisDeaktivieren,ZeitzonenNrZuvor,ZeitzonenNr,TimezoneDesc,ErstelltAm,ErstelltVon,LetzteAenderungAm,LetzteAenderungVon,StammMandantNr,DeviceMandantNr"
		
		tmporder_Loc = "order by TempGueltigVon,TempGueltigBis,Name,Vorname,KartenNr,StammNr,DeviceTyp,DeviceDesc,LeserNr,DeviceNr,LfdNr"
		
		Dim FelderProSatz_Loc As Integer
		FelderProSatz_Loc = 28
		' The array is sized to the counted records by 28 fields; ReadXRowsXFields reports in
		' AnzSaetze_Loc how many records it actually filled.
		Dim lst_Loc(AnzRecs_Loc, FelderProSatz_Loc) As String
		Dim idx_Loc As Integer
		Dim AnzSaetze_Loc As Integer
		
		CheckMandant = True
		If ReadXRowsXFields(TblName, rows1_Loc, where1, tmporder_Loc, FelderProSatz_Loc, AnzRecs_Loc, lst_Loc, 100, AnzSaetze_Loc, EOD) Then
			' Builds the current moment as a single number: the date value followed by the time
			' padded to four digits, so a time value of 930 is appended as "0930". Each record's
			' Stamm validity range is compared against this number.
			tmpLongJD1_Loc = valInt64(CStr(DateToInt32()) & str0(TimeToInt32(), 4))
			
			Dim DeviceTyp As String
			Dim ze As Integer
			Dim StammGueltigVon As Long
			Dim StammGueltigBis As Long
			
			For idx_Loc = 1 To AnzSaetze_Loc
				' DeviceTyp takes field 3, the TransponderTyp column, which picks the icon.
				DeviceTyp = lst_Loc(idx_Loc, 3)
				
				Icon_Loc = Select_Trsp_Icon(DeviceTyp, False)
				TimeNotValid = False
				' A gesperrt value of 1 overrides the range check: the row gets icon 16 and red
				' text.
				ValidNow = (valI(lst_Loc(idx_Loc, 8)) = "1")
				If ValidNow Then
					Icon_Loc = 16
				Else
					StammGueltigVon = DateTimeDbToInt64(lst_Loc(idx_Loc, 9))
					StammGueltigBis = DateTimeDbToInt64(lst_Loc(idx_Loc, 10))
					' The empty Then branch means a record whose range contains now keeps its
					' normal icon; only records outside the range are flagged.
					If (StammGueltigVon <= tmpLongJD1_Loc And StammGueltigBis >= tmpLongJD1_Loc) Then
					Else
						TimeNotValid = True
						' Uses the UseZE0Icon variant of the icon pair in Select_Trsp_Icon.
						Icon_Loc = Select_Trsp_Icon(DeviceTyp, True)
					End If
				End If
				
				li = lvTempRechte.ListItems.Add((NameVorname(lst_Loc(idx_Loc, 5), lst_Loc(idx_Loc, 6))), Icon_Loc)
				If idx_Loc = 1 Then
					li.Selected = False
				End If
				If ValidNow Then
					li.ForeColor = System.Drawing.Color.Red
				End If
				' k_Loc counts sub-item positions in step with SubItems.Add, so each ...Col field
				' records the index its value just received.
				k_Loc = 0
				
				tmpValue1_Loc = valI(lst_Loc(idx_Loc, 27))
				tmpValue2_Loc = valI(lst_Loc(idx_Loc, 28))
				
				' The Mandant column exists only when ShowMandant is on; starting k_Loc at 1 keeps
				' the later indexes aligned with that extra sub-item.
				If ShowMandant Then
					li.SubItems.Add(CStr(tmpValue2_Loc))
					k_Loc = 1
				End If
				
				k_Loc = k_Loc + 1 'S_ID
				li.SubItems.Add(lst_Loc(idx_Loc, 2))
				StammNrCol = k_Loc
				
				k_Loc = k_Loc + 1 'Card
				li.SubItems.Add(lst_Loc(idx_Loc, 7))
				
				k_Loc = k_Loc + 1 'Description
				li.SubItems.Add(lst_Loc(idx_Loc, 14))
				
				k_Loc = k_Loc + 1 'DeviceType
				li.SubItems.Add(lst_Loc(idx_Loc, 13))
				
				k_Loc = k_Loc + 1 'D_ID
				li.SubItems.Add(lst_Loc(idx_Loc, 12))
				DeviceNrCol = k_Loc
				
				k_Loc = k_Loc + 1 'Reader
				li.SubItems.Add(lst_Loc(idx_Loc, 15))
				
				k_Loc = k_Loc + 1 'Timezone
				ze = valI(lst_Loc(idx_Loc, 20))
				' Field 20 is shown around the zone description, so zone 3 with description X
				' reads "3 ->X ->3".
				li.SubItems.Add(CStr(ze) & " ->" & lst_Loc(idx_Loc, 21) & " ->" & CStr(ze))
				ZzoneNrCol = k_Loc
				
				k_Loc = k_Loc + 1 'ValidFrom
				li.SubItems.Add(DateTimeDbToGrSS(lst_Loc(idx_Loc, 16)))
				GuVonCol = k_Loc
				
				k_Loc = k_Loc + 1 'ValidTo
				li.SubItems.Add(DateTimeDbToGrSS(lst_Loc(idx_Loc, 17)))
				GuBisCol = k_Loc
				
				k_Loc = k_Loc + 1 'Status
				' Field 18 equal to "0" sets TempStatusValue. Field 19 equal to "0" sets
				' OutOfDateX and equal to "2" sets TempTimeNotValid. These flags choose the Status
				' marker below.
				TempStatusValue = (lst_Loc(idx_Loc, 18) = "0")
				OutOfDateX = (lst_Loc(idx_Loc, 19) = "0")
				TempTimeNotValid = (lst_Loc(idx_Loc, 19) = "2")
				' Rows that are gesperrt, and rows outside the Stamm range, show "---" or "<!>"
				' from field 19 alone, and otherwise show lg(1) or lg(2). The GhostWhite
				' background set with "---" and "<!>" is what cmdDelete_Click later tests to
				' choose its confirmation text.
				If ValidNow Then
					If OutOfDateX Then
						li.SubItems.Add("---")
						li.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC000C0)
						li.BackColor = System.Drawing.Color.GhostWhite
					ElseIf TempTimeNotValid Then 
						li.SubItems.Add("<!>")
						li.ForeColor = System.Drawing.Color.Magenta
						li.BackColor = System.Drawing.Color.GhostWhite
					Else
						li.SubItems.Add(lg(1))
					End If
				ElseIf TimeNotValid Then 
					If OutOfDateX Then
						li.SubItems.Add("---")
						li.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC000C0)
						li.BackColor = System.Drawing.Color.GhostWhite
					ElseIf TempTimeNotValid Then 
						li.SubItems.Add("<!>")
						li.ForeColor = System.Drawing.Color.Magenta
						li.BackColor = System.Drawing.Color.GhostWhite
					Else
						li.SubItems.Add(lg(2))
					End If
				Else
					' Rows that are valid now: "---" needs both fields at 0, a field 18 other than
					' "0" gives ".....", and field 19 then decides between lg(3) and "<!>".
					If TempStatusValue And OutOfDateX Then
						li.SubItems.Add("---")
						li.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC000C0)
						li.BackColor = System.Drawing.Color.GhostWhite
					ElseIf Not TempStatusValue Then 
						li.SubItems.Add(".....")
					ElseIf TempStatusValue And Not (OutOfDateX Or TempTimeNotValid) Then 
						li.SubItems.Add(lg(3))
					ElseIf TempStatusValue And TempTimeNotValid Then 
						li.SubItems.Add("<!>")
						li.ForeColor = System.Drawing.Color.Magenta
						li.BackColor = System.Drawing.Color.GhostWhite
					Else
						li.SubItems.Add("<?>")
						li.ForeColor = System.Drawing.Color.Red
					End If
				End If
				StatusCol = k_Loc
				
				' The Tag layout is StammMandant:DeviceMandant:Zone:Field18:Field19:LfdNr. For
				' example 1, 2, zone 3, "0", "1" and LfdNr 57 give "0001:0002:03:0:1:57". The
				' readers take positions 1, 6, 11, 14 and 16 and everything from 18, so the widths
				' 4, 4 and 2 and the one-character flags must hold.
				tmpStr = str0(tmpValue1_Loc, 4) & ":" & str0(tmpValue2_Loc, 4) & ":" & str0(ze, 2)
				tmpStr = tmpStr & ":" & lst_Loc(idx_Loc, 18) & ":" & lst_Loc(idx_Loc, 19) & ":" & lst_Loc(idx_Loc, 1)
				li.Tag = tmpStr
				
				k_Loc = k_Loc + 1 'Created Date
				li.SubItems.Add(DateTimeDbToGr(lst_Loc(idx_Loc, 23)))
				
				k_Loc = k_Loc + 1 'Created By
				li.SubItems.Add(lst_Loc(idx_Loc, 24))
				
				k_Loc = k_Loc + 1 'Changed Date
				' An empty change date or user is shown as dots, matching the status bar's idle
				' text.
				If lst_Loc(idx_Loc, 25) = "" Then
					li.SubItems.Add("..........")
				Else
					li.SubItems.Add(DateTimeDbToGr(lst_Loc(idx_Loc, 25)))
				End If
				
				k_Loc = k_Loc + 1 'Changed By
				If lst_Loc(idx_Loc, 26) = "" Then
					li.SubItems.Add("..........")
				Else
					li.SubItems.Add(lst_Loc(idx_Loc, 26))
				End If
				
				' lstTemp holds the LfdNr of every row that was unselected before the refresh. Any
				' row not in it is selected, so rows that were selected stay selected and rows new
				' since the last load are selected as well.
				If IsRefresh Then
					F1_Loc = valI(lst_Loc(idx_Loc, 1)) 'LfdNr
					Found_Loc = False
					For F2_Loc = 0 To lstTemp.Items.Count - 1
						If Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(lstTemp, F2_Loc) = F1_Loc Then
							Found_Loc = True
							Exit For
						End If
					Next 
					If Not Found_Loc Then
						li.Selected = True
						li.EnsureVisible()
						li.Focused = True
					End If
				End If
			Next idx_Loc
			
		End If 'ReadXRowsXFields
		
PROC_EXIT: 
		' Also reached from the empty-result jump, so the closing button and focus updates run on
		' every load.
		Erase lst_Loc
		
		cmdPrint.Enabled = lvTempRechte.Count > 0
		
		' With rows but no selection, focus goes to the last row so keyboard navigation has a
		' starting point.
		If lvTempRechte.SelectCount = 0 AndAlso lvTempRechte.Count > 0 Then
			If lvTempRechte.SelectedItem IsNot Nothing Then
				lvTempRechte.SelectedItem.Focused = True
			Else
				lvTempRechte.ListItems.Item(lvTempRechte.Count - 1).Focused = True
			End If
		End If
		
		' New is enabled only when StammTypUpdateAllOk is set and ShowMandant is off.
		cmdNew.Enabled = StammTypUpdateAllOk And Not ShowMandant
		mEdit_New.Enabled = StammTypUpdateAllOk And Not ShowMandant
		
		Call Display_VersionInfo()
		
		Get_TempRechte = True
	End Function
	
	''' <summary>
	''' Deletes every selected row after one confirmation. The rows are handled one at a time, and
	''' some first get their previous device right restored. The loop stops at the first failure or
	''' unknown status and leaves the remaining rows selected.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim g1 As String
		Dim it_Loc As System.Windows.Forms.ListViewItem
		Dim ii1 As Integer
		Dim ii2 As Integer
		Dim Status1 As String
		Dim Status2 As String
		Dim WhereClause As String
		Dim StammNr As Integer
		Dim DeviceNr As Integer
		Dim ZeZuvor As Integer
		Dim LfdNr As Integer
		Dim StammMndt As Integer
		Dim DeviceMndt As Integer
		Dim GuVon As String
		Dim GuBis As String
		Dim OkToDeleteX As Boolean
		Dim i As Integer
		Dim DefButton As MsgBoxStyle
		
		If MousePointer <> 0 Then
			Beep()
			Exit Sub
		End If
		
		' Called while MousePointer is still 0, because cmdRefresh_Click returns at once when
		' busy. The reload gives the rows, Tags and column indexes current values, and it selects
		' newly appeared rows.
		Call cmdRefresh_Click(cmdRefresh, New System.EventArgs())
		If lvTempRechte.SelectCount = 0 Then
			Beep()
			Exit Sub
		End If
		
		g1 = lvTempRechte.SelectedItemsString(3, ",")
		' DefButton starts at 0, so Yes is the default; it becomes No whenever a selected row
		' lacks the GhostWhite marker. A mix of marked and unmarked rows uses lg(6), marked rows
		' only use lg(7), and unmarked rows only use lg(8).
		If lvTempRechte.SelectCount = 1 Then
			it_Loc = lvTempRechte.SelectedItem
			If it_Loc.BackColor = System.Drawing.Color.GhostWhite Then
				g1 = using1S(lg(4), g1)
			Else
				g1 = using1S(lg(5), g1)
				DefButton = MsgBoxStyle.DefaultButton2
			End If
		Else
			For i = 0 To lvTempRechte.SelectedItems.Count - 1
				it_Loc = lvTempRechte.SelectedItems(i)
				If it_Loc.BackColor = System.Drawing.Color.GhostWhite Then
					ii1 = ii1 + 1
				Else
					ii2 = ii2 + 1
				End If
			Next 
			If ii1 > 0 And ii2 > 0 Then
				g1 = using1S(lg(6), g1)
				DefButton = MsgBoxStyle.DefaultButton2
			ElseIf ii1 > 0 And ii2 = 0 Then 
				g1 = using1S(lg(7), g1)
			Else
				g1 = using1S(lg(8), g1)
				DefButton = MsgBoxStyle.DefaultButton2
			End If
		End If
		
		' Delete-Confirmation
		If MsgBox1(g1, DefButton Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
			MousePointer = 11 'Hourglass
			' The loop always takes SelectedItems(0) and removes it after a successful delete, so
			' it ends when the selection is empty.
			While True
				If lvTempRechte.SelectCount = 0 Then Exit While
				it_Loc = lvTempRechte.SelectedItems(0)
				OkToDeleteX = False
				WhereClause = CStr(it_Loc.Tag)
				
				GuVon = ""
				GuBis = ""
				' Decodes the Tag written by Get_TempRechte at its fixed offsets; for
				' "0001:0002:03:0:1:57" this gives DeviceMndt 2, ZeZuvor 3, Status1 "0", Status2
				' "1" and LfdNr 57.
				StammMndt = valI(Mid(WhereClause, 1, 4))
				DeviceMndt = valI(Mid(WhereClause, 6, 4))
				ZeZuvor = valI(Mid(WhereClause, 11, 2))
				Status1 = Mid(WhereClause, 14, 1)
				Status2 = Mid(WhereClause, 16, 1)
				LfdNr = valI(Mid(WhereClause, 18))
				
				' StammNr and DeviceNr come from the visible columns whose indexes were recorded
				' during the last load, not from the Tag.
				StammNr = valI(it_Loc.SubItems.Item(StammNrCol).Text)
				DeviceNr = valI(it_Loc.SubItems.Item(DeviceNrCol).Text)
				GuVon = it_Loc.SubItems.Item(GuVonCol).Text
				GuBis = it_Loc.SubItems.Item(GuBisCol).Text
				
				' Status2 "0" or "2" deletes the row only. Status2 "1" with Status1 "0" first
				' restores the previous right through ReDoTempEntry. Any other value selects the
				' offending row, shows it and stops.
				Select Case Status2
					Case "0" 'domtronic-ok
					Case "1" 'exists-O-InDomtroncButNotInEls5
						Select Case Status1
							Case "0"
								OkToDeleteX = True
							Case "1" 'also in lvTrsp...
							Case Else
								lvTempRechte.UnSelectAll()
								it_Loc.EnsureVisible()
								it_Loc.Selected = True
								System.Windows.Forms.Application.DoEvents()
								g1 = lg(9) & ": '" & Status1 & "'"
								Call MsgBox1(g1, MsgBoxStyle.Exclamation, "")
								Exit While
						End Select
					Case "2"
					Case Else
						lvTempRechte.UnSelectAll()
						it_Loc.EnsureVisible()
						it_Loc.Selected = True
						System.Windows.Forms.Application.DoEvents()
						g1 = lg(9) & ": '" & Status2 & "'"
						Call MsgBox1(g1, MsgBoxStyle.Exclamation, "")
						Exit While
				End Select
				
				If OkToDeleteX Then
					If Not ReDoTempEntry(LfdNr, StammNr, DeviceNr, ZeZuvor, DeviceMndt) Then Exit While
				End If
				
				If Not DeleteTempEntry(LfdNr, StammNr, DeviceNr, GuVon, GuBis, DeviceMndt) Then Exit While
				
				' The row is removed from the list only after its database delete succeeds.
				lvTempRechte.ListItems.RemoveAt((it_Loc.Index))
			End While
			
			cmdDelete.Enabled = (StammTypUpdateAllOk And (lvTempRechte.SelectCount > 0))
			cmdPrint.Enabled = lvTempRechte.ListItems.Count > 0
			
			stb2.Items(0).Text = ".........."
			
			MousePointer = 0
		End If
	End Sub
	
	''' <summary>
	''' Application.Exit raises FormClosing with ApplicationExitCall, which the closing handler lets
	''' through even while busy.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		If MousePointer <> 0 Then
			Beep()
			Exit Sub
		End If
		System.Windows.Forms.Application.Exit()
	End Sub
	
	''' <summary>
	''' When rechtselF is not loaded, offers the Stamm types "00" to "04" in selectF. Each type is
	''' offered when StammTyp_Exists confirms it, and "00" is always offered. With a single entry it
	''' is taken without showing the dialog. The chosen type is then passed to rechtselF, and the
	''' list is reloaded if that form closes with OK.
	''' </summary>
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		Dim tStr As String
		Dim StammArt As String
		Dim WhereClause As String
		Dim StammLongText As String
		Dim SelectItem As String
		Dim StammTyp_DoesntExistInDomtronic As Boolean
		Dim i As Integer
		
		If MousePointer <> 0 Then
			Beep()
			Exit Sub
		End If
		
		MousePointer = 11 'Hourglass
		lvTempRechte.UnSelectAll()
		stb2.Items(0).Text = ".........."
		
		SelectItem = ""
		StammLongText = ""
		If Not rechtselF_loaded Then
			With selectF
				.Text = lg(10) & " ..."
				.lblSelect.Text = lg(11)
				.lvSelect.Clear(True)
				.lvSelect.ColumnHeaders.Add(lg(12))
				.lvSelect.ColumnHeaders.Add(lg(13), CPixelsX(1725))
				.lvSelect.FullRowSelect = True
				.lvSelect.MultiSelect = False
				.lvSelect.FitColumnWidth1(1, 1200)
				
				Dim AnzOfVisibleStammArt As Integer
				If BUT_VERSION Then
					AnzOfVisibleStammArt = 20
				Else
					AnzOfVisibleStammArt = 5
				End If
				
				Dim p1_Loc As String
				Dim p3_Loc As Boolean
				' Any lookup error leaves through PROC_EXIT without opening rechtselF.
				For i = 0 To 4
					StammArt = str0(i, 2)
					p3_Loc = StammTyp_Exists(StammArt, StammTyp_DoesntExistInDomtronic)
					If StammTyp_DoesntExistInDomtronic Then GoTo PROC_EXIT
					
					If p3_Loc Or i = 0 Then
						WhereClause = using1S("where StammTyp='#'", StammArt)
						tStr = Get_Field("domtronic.Stamm_Typen", "Beschreibung", WhereClause, StammTyp_DoesntExistInDomtronic)
						If StammTyp_DoesntExistInDomtronic Then GoTo PROC_EXIT
						' Removes only the first "&" from the description, so that character does
						' not act as an access-key marker in the list.
						tStr = Replace(tStr, "&", "", 1, 1, CompareMethod.Text)
						
						p1_Loc = using1I("styp-#", i)
						selectF.lvSelect.ListItems.Add(p1_Loc, tStr, AnzOfVisibleStammArt).SubItems.Add(StammArt)
					End If
				Next 
				With selectF.lvSelect
					If .ListItems.Count = 1 Then
						StammLongText = .ListItems.Item(0).Text
						SelectItem = .ListItems.Item(0).SubItems.Item(1).Text
					Else
						selectF.ShowDialog()
						pause(100)
						' Cancelling the dialog ends the action; on OK the first selected row
						' supplies the long text and the type code from its sub-item.
						If selectF.DialogResult = System.Windows.Forms.DialogResult.OK Then
							With selectF.lvSelect
								For i = 1 To .ListItems.Count
									If .ListItems.Item(i - 1).Selected Then
										StammLongText = .ListItems.Item(i - 1).Text
										SelectItem = .ListItems.Item(i - 1).SubItems.Item(1).Text
										Exit For
									End If
								Next 
							End With
						Else
							GoTo PROC_EXIT
						End If
					End If
				End With
			End With
		End If
		
		rechtselF.Set_StammTyp((valI(SelectItem)), StammLongText)
		' Tag is set to "cancel" before rechtselF is shown.
		rechtselF.Tag = "cancel"
		rechtselF.ShowDialog()
		
		If rechtselF.DialogResult = System.Windows.Forms.DialogResult.OK Then
			' MousePointer must be 0 before the call, or cmdRefresh_Click would beep and skip the
			' reload.
			MousePointer = 0
			cmdRefresh_Click(cmdRefresh, New System.EventArgs())
			Exit Sub
		End If
		
PROC_EXIT: 
		MousePointer = 0
	End Sub
	
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		Dim tmpTempFileName As String
		Dim SkipSelectPrinter As Boolean
		Dim PrintReady As Boolean
		
		If MousePointer <> 0 Then
			Beep()
			Exit Sub
		End If
		
		' When SpecialKeyPressed(17) reports true, printer selection is skipped and the flag is
		' passed on to Print_ListView_lv.
		SkipSelectPrinter = SpecialKeyPressed(17)
		
		If Not SkipSelectPrinter Then
			MousePointer = 11
			PrintReady = Select_Printer()
			MousePointer = 0
			If Not PrintReady Then GoTo PROC_EXIT
		End If
		tmpTempFileName = "tmprecht.$$$"
		Call Print_ListView_lv(Me, lvTempRechte, UCase(lg(14)), Me.Tag, tmpTempFileName, SkipSelectPrinter)
		
PROC_EXIT: 
	End Sub
	
	''' <summary>
	''' Saves the LfdNr of every unselected row into lstTemp before reloading, so Get_TempRechte can
	''' select the rows that were selected or are new.
	''' </summary>
	Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
		Dim tempVal As Integer
		
		If MousePointer <> 0 Then
			Beep()
			Exit Sub
		End If
		
		MousePointer = 11 'Hourglass
		
		lstTemp.Items.Clear()
		
		Dim tmpVar As Integer
		
		For tmpVar = 1 To lvTempRechte.ListItems.Count
			If Not lvTempRechte.ListItems.Item(tmpVar - 1).Selected Then
				tempVal = valI(Mid(CStr(lvTempRechte.ListItems.Item(tmpVar - 1).Tag), 18))
				' Each LfdNr is read from the Tag at offset 18, inserted at position 0 and also
				' stored as that item's ItemData, which the reload compares against.
				lstTemp.Items.Insert(0, CStr(tempVal))
				Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(lstTemp, 0, tempVal)
			End If
		Next 
		
		Call Get_TempRechte(True)
		
		cmdDelete.Enabled = (StammTypUpdateAllOk And (lvTempRechte.SelectCount > 0))
		
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Runs the start-up sequence in order: it reads the customer name, configuration values,
	''' device and transponder types and the user's rights. Any read error or failed check jumps to
	''' PROC_EXIT and ends the application. It then builds the columns, restores saved sizes and
	''' loads the list.
	''' </summary>
	Private Sub temprechteF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim tmpID As String
		Dim ReadErr As Boolean
		Dim tStr As String
		Dim i As Integer
		Dim tmpLong As Integer
		
		' The customer name becomes both the window title and Me.Tag, which cmdPrint_Click passes
		' to the print routine.
		tmpID = Get_Field("domtronic.ELS_Config", "Kunden_Name", "", ReadErr)
		If ReadErr Then GoTo PROC_EXIT
		
		Me.Tag = tmpID
		
		tStr = ""
		If USE_MSSQL Then tStr = "MSSQL - "
		If USE_FBSQL Then tStr = "FBSQL - "
		Me.Text = AppTitle & " - " & tStr & tmpID & using1S(" [#]", bediener)
		
		' C1 and C2 supply the Card and Reader column titles, with lg(15) and lg(16) used when
		' they are empty.
		karte = Read_VarConfig("C1", ReadErr)
		If ReadErr Then GoTo PROC_EXIT
		If karte = "" Then karte = lg(15)
		
		leser = Read_VarConfig("C2", ReadErr)
		If ReadErr Then GoTo PROC_EXIT
		If leser = "" Then leser = lg(16)
		
		tmpLong = valI(Read_VarConfig("I6", ReadErr))
		' This read error ends the load and calls Application.Exit.
		If ReadErr Then GoTo PROC_EXIT
		' An I6 value above 0 sets both PTG_AVAILABLE and XXX_PRO_DEISTER.
		PTG_AVAILABLE = tmpLong > 0
		XXX_PRO_DEISTER = PTG_AVAILABLE
		
		If Not Read_DeviceTypes Then GoTo PROC_EXIT
		If Not Read_TrspTypes Then GoTo PROC_EXIT
		
		DB_I8Version = valI(Read_VarConfig("I8", ReadErr))
		If ReadErr Then GoTo PROC_EXIT
		
		UserIsDBA = Get_User_DBAauth(bediener, ReadErr)
		If ReadErr Then GoTo PROC_EXIT
		If Not Check_User(bediener) Then GoTo PROC_EXIT
		
		If MANDANTEN_VERSION Then
			tStr = using2S("[#] #", mandant.MandantDesc, Text)
			Text = tStr
			Me.Tag = using2S("# [#]", tmpID, mandant.MandantDesc)
		End If
		
		mEdit_Delete.Text = lg(17)
		mEdit_Props.Text = lg(18)
		mEdit_New.Text = lg(19)
		mEdit_Refresh.Text = lg(20)
		
		lvTempRechte.SmallIcons = imgSmallIcons
		' The header order must match the SubItems.Add order in Get_TempRechte, including the
		' optional Mandant column. Each Name is also the settings key for saving that column's
		' width.
		With lvTempRechte.ColumnHeaders
			
			Call .Add(lg(21), CPixelsX(1800)) ' =>"Name" / "LINE"
			.Item(.Count - 1).Name = "Name"
			
			If ShowMandant Then 'Mandant
				.Add((lg(22)), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center)
				.Item(.Count - 1).Name = "Mandant"
			End If
			
			.Add((lg(23)), CPixelsX(840), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "S_ID"
			
			.Add(karte, CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "Card"
			
			.Add((lg(24)), CPixelsX(1800))
			.Item(.Count - 1).Name = "Description"
			
			.Add((lg(25)), CPixelsX(660), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "DeviceType"
			
			.Add((lg(26)), CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "D_ID"
			
			.Add(leser, CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "Reader"
			
			.Add((lg(27)), CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Center) 'ZE-Nr.
			.Item(.Count - 1).Name = "Timezone"
			
			.Add((lg(28)), CPixelsX(1800))
			.Item(.Count - 1).Name = "ValidFrom"
			
			.Add((lg(29)), CPixelsX(1800))
			.Item(.Count - 1).Name = "ValidTo"
			
			.Add((lg(30)), CPixelsX(675), System.Windows.Forms.HorizontalAlignment.Center)
			.Item(.Count - 1).Name = "Status"
			
			.Add((lg(31)), CPixelsX(1545))
			.Item(.Count - 1).Name = "CreatedDate"
			
			.Add((lg(32)), CPixelsX(1500))
			.Item(.Count - 1).Name = "CreatedBy"
			
			.Add((lg(33)), CPixelsX(1545))
			.Item(.Count - 1).Name = "ChangedDate"
			
			.Add((lg(34)), CPixelsX(1500))
			.Item(.Count - 1).Name = "ChangedBy"
		End With
		cmStrip.Items.Add(mEdit_Delete)
		cmStrip.Items.Add(mEdit_Props)
		cmStrip.Items.Add(mEdit_New)
		cmStrip.Items.Add(mEdit_x1)
		cmStrip.Items.Add(mEdit_Refresh)
		lvTempRechte.ContextMenuStrip = cmStrip
		
		' Sizes are stored in twips and converted to pixels; when nothing is saved, the current
		' size is the default.
		Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(Width)))))
		Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(Height)))))
		
		Call CenterForm(Me, Nothing)
		
		With lvTempRechte
			.Left = 2
			.Top = 4
			.FullRowSelect = True
			.MultiSelect = True
			
			For i = 1 To .ColumnHeaders.Count
				tmpLong = CInt(GetSetting(AppTitle, "Settings", "ColWidth1_" & .ColumnHeaders.Item(i - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(i - 1).Width))))
				' Saved column widths below 600 twips are raised to 600.
				If tmpLong < 600 Then tmpLong = 600
				.ColumnHeaders.Item(i - 1).Width = CPixelsX(tmpLong)
			Next 
		End With
		
		cmdDelete.Text = "&" & lg(17)
		cmdNew.Text = "&" & lg(19)
		cmdRefresh.Text = "&" & lg(20)
		cmdPrint.Text = "&" & lg(35)
		cmdEsc.Text = lg(36)
		cmdDelete.Enabled = False
		cmdPrint.Enabled = False
		
		If GetSetting(AppTitle, "Settings", "WindowState", CStr(0)) = CStr(2) Then
			WindowState = System.Windows.Forms.FormWindowState.Maximized
		End If
		
		' The form is shown before the data is read, so the wait cursor is visible during the
		' first load.
		MyBase.Show()
		MousePointer = 11
		Call pause(100)
		
		Call Get_TempRechte(False)
		
		MousePointer = 0
		
		Exit Sub
		
PROC_EXIT: 
		System.Windows.Forms.Application.Exit()
	End Sub
	
	Private Sub temprechteF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' Only closes other than Application.Exit are cancelled while busy.
		If UnloadMode <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
			If MousePointer <> 0 Then
				eventArgs.Cancel = True
				Exit Sub
			End If
		End If
		
		DisconnectDomtronic()
		Stop_els5db()
		
		If selectF_loaded Then
			selectF.Unload()
		End If
		
		If rechtselF_loaded Then
			rechtselF.Unload()
		End If
		
		' Size is saved only in the Normal state, and a minimized window is recorded as state 0,
		' so the next start opens normal or maximized but never minimized.
		If WindowState = System.Windows.Forms.FormWindowState.Normal Then
			SaveSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(Width)))
			SaveSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(Height)))
			SaveSetting(AppTitle, "Settings", "WindowState", CStr(0)) 'Normal
		ElseIf WindowState = System.Windows.Forms.FormWindowState.Minimized Then 
			SaveSetting(AppTitle, "Settings", "WindowState", CStr(0)) 'Normal
		ElseIf WindowState = System.Windows.Forms.FormWindowState.Maximized Then 
			SaveSetting(AppTitle, "Settings", "WindowState", CStr(2)) 'Maximized
		End If
		
		Dim i As Integer
		With lvTempRechte
			' Widths are saved under each header's Name before Clear(True) empties the list.
			For i = 1 To .ColumnHeaders.Count
				SaveSetting(AppTitle, "Settings", "ColWidth1_" & .ColumnHeaders.Item(i - 1).Name, CStr(CTwipsX(.ColumnHeaders.Item(i - 1).Width)))
			Next 
			
			.Clear(True)
		End With
		
		UnloadFindLVForm(f1)
		
		lstTemp.Items.Clear()
		
	End Sub
	
	''' <summary>
	''' Enforces a minimum of 8300 by 4500 twips. The list fills the client area, leaving 30 twips
	''' at the right and room for the status bar plus 600 twips for the button row. After On Error
	''' Resume Next, errors in the rest of this handler are ignored.
	''' </summary>
	Private Sub temprechteF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		Dim ramount As Integer
		If WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
		On Error Resume Next
		If CTwipsX(Width) < 8300 Then Width = CPixelsX(8300)
		If CTwipsY(Height) < 4500 Then Height = CPixelsY(4500)
		
		With lvTempRechte
			.Width = CPixelsX(CTwipsX(ClientRectangle.Width) - (CTwipsX(.Left) + 30))
			ramount = CTwipsY(ClientRectangle.Height) - (CTwipsY(stb2.Height) + 90 + 510)
			
			.Height = CPixelsY(ramount)
		End With
		
		cmdDelete.Top = CPixelsY(ramount + 120)
		cmdNew.Top = CPixelsY(ramount + 120)
		cmdRefresh.Top = CPixelsY(ramount + 120)
		cmdPrint.Top = CPixelsY(ramount + 120)
		cmdEsc.Top = CPixelsY(ramount + 120)
		
		' Refresh is centred; New and Delete are placed leftwards from it and Print and Esc
		' rightwards, each 150 twips apart, so the order of these assignments matters.
		cmdRefresh.Left = CPixelsX((CTwipsX(ClientRectangle.Width) \ 2) - (CTwipsX(cmdRefresh.Width) \ 2))
		cmdNew.Left = CPixelsX(CTwipsX(cmdRefresh.Left) - (CTwipsX(cmdNew.Width) + 150))
		cmdDelete.Left = CPixelsX(CTwipsX(cmdNew.Left) - (CTwipsX(cmdDelete.Width) + 150))
		
		cmdPrint.Left = CPixelsX(CTwipsX(cmdRefresh.Left) + (CTwipsX(cmdRefresh.Width) + 150))
		cmdEsc.Left = CPixelsX(CTwipsX(cmdPrint.Left) + (CTwipsX(cmdPrint.Width) + 150))
	End Sub
	
	Private Sub temprechteF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
	End Sub
	
	''' <summary>
	''' Keeps the Delete button in step with the selection. For exactly one selected row, the status
	''' bar shows card, reader, a text chosen by the Status marker and the zone column; otherwise it
	''' shows dots.
	''' </summary>
	Private Sub lvTempRechte_ClickX() Handles lvTempRechte.ClickX
		Dim Status1 As String
		Dim tStr As String
		Dim riLV As System.Windows.Forms.ListViewItem
		Dim tStamNr As String
		Dim tLeser As String
		
		cmdDelete.Enabled = (StammTypUpdateAllOk And (lvTempRechte.SelectCount > 0))
		
		If StatusCol = 0 Or lvTempRechte.SelectCount = 0 Then
			stb2.Items(0).Text = ".........."
			Exit Sub
		End If
		
		If lvTempRechte.SelectCount > 1 Then
			stb2.Items(0).Text = ".........."
			Exit Sub
		End If
		
		riLV = lvTempRechte.SelectedItem
		If riLV Is Nothing Then
			stb2.Items(0).Text = ".........."
			Exit Sub
		End If
		
		tStamNr = Get_KartenName20(valI(riLV.SubItems(StammNrCol).Text))
		tLeser = Get_LeserName20(valI(riLV.SubItems(DeviceNrCol).Text))
		
		Status1 = riLV.SubItems(StatusCol).Text
		' The markers are the ones Get_TempRechte writes; lg(1), lg(2) and any other text fall to
		' Case Else and are shown as they are.
		Select Case Status1
			Case "....."
				tStr = lg(37)
			Case "---"
				tStr = lg(38)
			Case lg(3)
				tStr = lg(39)
			Case "<!>"
				tStr = lg(40)
			Case "<?>"
				tStr = lg(9)
			Case Else
				tStr = riLV.SubItems(StatusCol).Text
		End Select
		
		stb2.Items(0).Text = tStamNr & " - " & tLeser & " - " & tStr & ". (" & lg(27) & ": " & riLV.SubItems(ZzoneNrCol).Text & ")"
	End Sub
	
	''' <summary>
	''' Sets the ByRef flag to True after Find_lv returns.
	''' </summary>
	Private Sub lvTempRechte_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvTempRechte.xStartFind
		Call Find_lv(Me, f1, lvTempRechte, FindNext)
		findlvF_loaded = True
	End Sub
	
	''' <summary>
	''' Menu handlers only store the action and start a 10 ms timer, so the button handler runs on a
	''' later tick, after this click handler has returned.
	''' </summary>
	Sub mEdit_Delete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Delete.Click
		MenuAction = Edit_Delete
		Timer1.Interval = 10
		Timer1.Enabled = True
	End Sub
	
	Sub mEdit_Props_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Props.Click
		MenuAction = Edit_Props
		Timer1.Interval = 10
		Timer1.Enabled = True
	End Sub
	
	Sub mEdit_New_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_New.Click
		MenuAction = Edit_New
		Timer1.Interval = 10
		Timer1.Enabled = True
	End Sub
	
	Sub mEdit_refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Refresh.Click
		MenuAction = Edit_Refresh
		Timer1.Interval = 10
		Timer1.Enabled = True
	End Sub
	
	''' <summary>
	''' The timer disables itself first, so each menu click runs its action once.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		Timer1.Enabled = False
		Select Case MenuAction
			Case Edit_Delete
				Call cmdDelete_Click(cmdDelete, New System.EventArgs())
			Case Edit_New
				Call cmdNew_Click(cmdNew, New System.EventArgs())
			Case Edit_Refresh
				Call cmdRefresh_Click(cmdRefresh, New System.EventArgs())
			Case Else
				Beep()
		End Select
	End Sub
	
	''' <summary>
	''' Refreshes the Delete item each time the menu opens, using the same rule as the Delete
	''' button.
	''' </summary>
	Private Sub cmStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmStrip.Opening
		mEdit_Delete.Enabled = StammTypUpdateAllOk And lvTempRechte.SelectCount > 0
	End Sub
End Class
