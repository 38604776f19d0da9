' Shows two self-refreshing lists from the quadalin.VAufenthalt1 view: rows with RaumzonenNr 1 go
' in the first list and rows with RaumzonenNr 2 in the second, each with date, name and a third
' column whose heading is read from Stamm_Typen. Timer1 drives reloading, and each tick calls
' Refresh_List(0) and then Refresh_List(1). The sort and refresh radio buttons set SortKey and
' RefreshTime, then force an immediate tick. Labels 2 to 4 and the minimized title show row
' counts. A close requested during a reload is put off through CancelRequest until the tick
' finishes.
Option Strict Off
Option Explicit On
Partial Friend Class komgehF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Heading text for the third column and the third sort option, loaded once in komgehF_Load.
	''' </summary>
	Dim Feld3 As String
	''' <summary>
	''' Interval in milliseconds that optSort_CheckedChanged copies into Timer1.Interval: 30000,
	''' 60000 or 90000.
	''' </summary>
	Dim RefreshTime As Integer
	Dim FrmMousePtr As Integer
	''' <summary>
	''' Only 0, 11 and 13 are accepted; any other value raises run-time error 5. The number is
	''' stored so Timer1_Tick can read back whether it set 13.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal MouseCursor As Integer)
			FrmMousePtr = MouseCursor
			Select Case FrmMousePtr
				Case 0
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
			
		End Set
	End Property
	''' <summary>
	''' Index of the checked sort option: 1 orders by name then date, 2 by Feld3 then date, and
	''' anything else by date descending.
	''' </summary>
	Dim SortKey As Integer
	''' <summary>
	''' True while Refresh_List runs, so that FormClosing defers the close instead of interrupting
	''' the reload.
	''' </summary>
	Dim RefreshActive As Boolean
	Dim UnloadOk As Boolean
	Dim UnloadInProgress As Boolean
	Dim me_loaded As Boolean
	Dim PrintActive As Boolean
	''' <summary>
	''' Reloads list Index from the view for zone Index+1. Pass 0 greys labels 2 to 4 and pass 1
	''' restores their colours, so the two calls must come in that order.
	''' </summary>
	Private Sub Refresh_List(ByVal Index As Short)
		
		Dim varDS1 As String
		Dim varTab As String
		Dim varDS2 As String
		Dim varSort As String
		Dim varDS As String
		Dim StrFel As String
		Dim StrSoll As String
		Dim StrZeit As String
		Dim CountX As Integer
		Dim ArrCount As Integer
		Dim varDS3 As String
		Dim Field_Count As Integer
		Dim varData(,) As String
		Dim is_online As Boolean
		Dim Heute As String
		Dim inout_today, inout_future As Integer
		Dim Read_OK As Boolean
		Dim Row As Integer
		
		' A pending close skips the reload so Timer1_Tick can reach its close step quickly.
		If CancelRequest Then Exit Sub
		
		RefreshActive = True
		
		If Index = 0 Then
			
			xTimer1(400, 1)
			' Greys the count labels while reloading; their own colours are kept in their Tag
			' strings by komgehF_Load.
			Me.lbl.Item((2)).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			Me.lbl.Item((3)).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			Me.lbl.Item((4)).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
			Me.lbl.Item((2)).Refresh()
			Me.lbl.Item((3)).Refresh()
			Me.lbl.Item((4)).Refresh()
			
		End If
		
		varTab = "quadalin.VAufenthalt1"
		varDS1 = "Datum,Name_Vorname,Feld3"
		If Index = 0 Then 
			varDS2 = "where RaumzonenNr=1"
		Else 
			varDS2 = "where RaumzonenNr=2"
		End If
		Select Case SortKey
			Case 1
				varDS3 = "order by Name_Vorname,Datum"
			Case 2
				varDS3 = "order by Feld3,Datum"
			Case Else
				varDS3 = "order by Datum desc"
		End Select
		
		' The row count sizes varData. The list is rebuilt only when this call leaves is_online
		' False.
		ArrCount = Get_Count(varTab & " " & varDS2, 1, is_online)
		If Not is_online Then
			
			Field_Count = 3 'nur Spalten1-3
			' The bounds run from 0, but the loop below uses only rows 1 to CountX and columns 1
			' to 3.
			ReDim varData(ArrCount, Field_Count)
			
			Read_OK = ReadXRowsXFields(varTab, varDS1, varDS2, varDS3, Field_Count, ArrCount, varData, 100, CountX, is_online)
			If Not Read_OK Then
				varData = Nothing
			Else
				
				CType(lst.Item(Index), galrarel.ctrl_lv).Clear(False)
				' The print buttons stay hidden during the rebuild and are shown again at the end
				' only if their list has items.
				Me.cmdList.Item((0)).Visible = False
				Me.cmdList.Item((1)).Visible = False
				
				pause(100)
				
				Heute = DateString
				' DateString is MM-dd-yyyy, and the Mid calls reorder it into yyyy-MM-dd so it can
				' be compared with the first ten characters of Datum.
				Heute = Mid(Heute, 7, 4) & "-" & Mid(Heute, 1, 2) & "-" & Mid(Heute, 4, 2)
				
				lst.Item(Index).SuspendLayout()
				For Row = 1 To CountX
					With Me.lst.Item(Index)
						StrFel = Mid(varData(Row, 1), 1, 10)
						' Characters 12 to 16 of Datum follow the date and a separator, and are
						' shown after two spaces.
						StrSoll = Mid(varData(Row, 1), 12, 5)
						StrZeit = StrFel & "  " & StrSoll
						' The list was just cleared, so inserting at Row-1 appends rows in query
						' order; column sorting is refused by ColumnClickX.
						.Items.Insert(Row - 1, StrZeit)
						.Items.Item(Row - 1).SubItems.Add(varData(Row, 2))
						.Items.Item(Row - 1).SubItems.Add(varData(Row, 3))
						' Only the first list counts today's rows. Its older rows get label 2's
						' stored colour and blue text.
						If Index = 0 Then
							If StrFel = Heute Then
								inout_today = inout_today + 1
							Else
								.Items.Item(Row - 1).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl.Item(2).Tag))
								.Items.Item(Row - 1).ForeColor = Color.Blue
							End If
						End If
					End With
				Next Row
				lst.Item(Index).ResumeLayout()
				
				' Label 2 gets the first list's total and label 4 its today count; label 3 gets
				' the second list's total.
				If Index = 0 Then
					Me.lbl.Item((2)).Text = CStr(CountX)
					Me.lbl.Item((4)).Text = CStr(inout_today)
				Else
					Me.lbl.Item((3)).Text = CStr(CountX)
				End If
				
				If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
					Me.Text = using2S("# - #", using2S("# (#)", Me.lbl.Item((4)).Text, Me.lbl.Item((2)).Text), Me.lbl.Item((3)).Text)
				End If
				
				varData = Nothing
				
				' After the second list, waits until xTimer1(0, 2), started by the first pass with
				' (400, 1), returns True, while DoEvents keeps the form responsive. A close
				' request ends the wait early.
				If Index = 1 Then
					Do Until xTimer1(0, 2)
						If CancelRequest Then Exit Do
						Application.DoEvents()
					Loop 
				End If
				
			End If
		End If
		
		If Index = 1 Then
			Me.lbl.Item((2)).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl.Item(2).Tag))
			Me.lbl.Item((3)).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl.Item(3).Tag))
			Me.lbl.Item((4)).BackColor = System.Drawing.ColorTranslator.FromOle(CInt(lbl.Item(4).Tag))
			Me.lbl.Item((2)).Refresh()
			Me.lbl.Item((3)).Refresh()
			Me.lbl.Item((4)).Refresh()
		End If
		
		' Each print button is shown only when its list has rows.
		Me.cmdList.Item((0)).Visible = Me.lst.Item((0)).Items.Count > 0
		Me.cmdList.Item((1)).Visible = Me.lst.Item((1)).Items.Count > 0
		
		RefreshActive = False
	End Sub
	
	Private Sub komgehF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		' The static flag runs this setup only on the first Shown event.
		Static s As Boolean
		If s Then Exit Sub
		s = True
		
		Me._frame_0.Focus()
		
		pause(200)
		' The refresh option is set first so RefreshTime holds a nonzero interval before the sort
		' handler copies it into Timer1.Interval. Setting the sort option then runs the first
		' load.
		Me._optRefresh_1.Checked = True
		Me._optSort_0.Checked = True
	End Sub
	
	Private Sub komgehF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim varOut As String
		
		varOut = ""
		If USE_MSSQL Then varOut = " - MSSQL"
		' If both flags are set, FBSQL wins because it is checked last.
		If USE_FBSQL Then varOut = " - FBSQL"
		Me.Text = lg(2) & varOut
		' Tag keeps the normal title so Resize can restore it after the minimized count title.
		Me.Tag = Me.Text
		
		varOut = lg(5) 'Ausgehend
		Me.lbl.Item((0)).Text = lg(3) & " - " & varOut
		Me.lbl.Item((1)).Text = lg(4) 'Anwesend
		Me.lbl.Item((2)).Text = "0"
		Me.lbl.Item((3)).Text = "0"
		Me.lbl.Item((4)).Text = "0"
		
		Dim i As Short
		For i = 2 To 4
			' Saves each count label's own back colour as an OLE integer string; Refresh_List
			' converts it back with CInt to restore the colour and to tint older rows.
			Me.lbl.Item(i).Tag = CStr(System.Drawing.ColorTranslator.ToOle(Me.lbl.Item(i).BackColor))
		Next i
		
		Dim Is_Online As Boolean
		Feld3 = Get_Field("quadalin.Stamm_Typen", "Feld3", "where StammTyp='00'", Is_Online)
		
		_lst_0.Columns.Add(lg(7), 110) 'Datum
		_lst_0.Columns.Add(lg(8), 140) 'Name, Vorname
		_lst_0.Columns.Add(Feld3, 60) 'Deck
		_lst_1.Columns.Add(lg(7), 110) 'Datum
		_lst_1.Columns.Add(lg(8), 140) 'Name, Vorname
		_lst_1.Columns.Add(Feld3, 60) 'Deck
		
		_lst_0.FitColumnWidth0(1, 140)
		_lst_1.FitColumnWidth0(1, 140)
		
		frame.Item((0)).Text = lg(6) 'Sortierung
		optSort.Item((0)).Text = lg(7) 'Datum
		optSort.Item((1)).Text = lg(8) 'Name, Vorname
		optSort.Item((2)).Text = Feld3 'Deck
		
		frame.Item((1)).Text = lg(9) 'Aktualisierung
		optRefresh.Item((0)).Text = lg(10)
		optRefresh.Item((1)).Text = lg(11) 'Automatisch alle 60 Sekunden.
		optRefresh.Item((2)).Text = lg(37)
		
		ToolTip1.SetToolTip(_cmdList_0, " " & lg(38) & " ")
		ToolTip1.SetToolTip(_cmdList_1, " " & lg(39) & " ")
		
		' Timer2 polls often, while xTimer2 decides when the column refit is actually due.
		Timer2.Interval = 100
		
		me_loaded = True
	End Sub
	
	
	Private Sub komgehF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' If a reload is running, the close is cancelled and CancelRequest is set. Timer1_Tick
		' then sets UnloadOk and calls Close again, and this time the close goes through.
		If Not UnloadOk Then
			If RefreshActive Then
				CancelRequest = True
				eventArgs.Cancel = True
				Exit Sub
			End If
		End If
		UnloadInProgress = True
		
		Timer1.Enabled = False
		
		' Timer1 is disabled before the connections are shut down, so no tick starts a query
		' during teardown.
		DisconnectQuadalin()
		
		Stop_els5db()
		
	End Sub
	
	Private Sub komgehF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		
		If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
			' While minimized, the title carries labels 4, 2 and 3 so the counts stay visible in
			' the taskbar.
			Me.Text = using2S("# - #", using2S("# (#)", Me.lbl.Item((4)).Text, Me.lbl.Item((2)).Text), Me.lbl.Item((3)).Text)
		Else
			
			Me.Text = CStr(Me.Tag)
			
			' Restarting xTimer2 on every resize delays the column refit until resizing pauses.
			xTimer2(600, 1)
			Me.Timer2.Enabled = True
			
		End If
		
	End Sub
	
	Private Sub komgehF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		
	End Sub
	
	
	Private Sub sc0_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles sc0.SplitterMoved
		
		xTimer2(600, 1)
		Me.Timer2.Enabled = True
		
	End Sub
	
	Private Sub _lst_0_ColumnClickX(ByRef SortOk As Boolean) Handles _lst_0.ColumnClickX
		Beep()
		' Refuses header-click sorting because row order comes from SortKey in the query.
		SortOk = False
	End Sub
	
	Private Sub _lst_1_ColumnClickX(ByRef SortOk As Boolean) Handles _lst_1.ColumnClickX
		Beep()
		SortOk = False
	End Sub
	
	Private Sub lst_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lst.SelectedIndexChanged
		Dim Index As Short = lst.GetIndex(eventSender)
		
	End Sub
	
	Private Sub optRefresh_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRefresh.CheckedChanged
		Dim Index As Short = optRefresh.GetIndex(eventSender)
		If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
			
			Select Case Index
				Case 1
					' Option 1 is 60 seconds, option 2 is 90 seconds and any other option is 30
					' seconds.
					RefreshTime = 60000
				Case 2
					RefreshTime = 90000
				Case Else
					RefreshTime = 30000
			End Select
			' SortKey holds the index of the checked sort option, so its handler is re-run
			' here. This re-runs the sort handler so the new interval takes effect.
			optSort_CheckedChanged(optSort.Item(SortKey), New System.EventArgs())
			
		End If
	End Sub
	
	Private Sub optSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSort.CheckedChanged
		Dim Index As Short = optSort.GetIndex(eventSender)
		If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
			
			SortKey = Index
			
			' Stops the timer and drains pending events, then reloads at once by calling the tick
			' handler directly, so the new order shows without waiting a full interval.
			Timer1.Enabled = False
			System.Windows.Forms.Application.DoEvents()
			
			Timer1_Tick(Timer1, New System.EventArgs())
			
			System.Windows.Forms.Application.DoEvents()
			Timer1.Enabled = True
			
			Timer1.Interval = RefreshTime
			
		End If
	End Sub
	
	Private Sub cmdList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdList.Click
		Dim Btn As Short = cmdList.GetIndex(sender)
		Dim varTit As String
		Dim varSub As String
		Dim varFile As String
		' PrintActive makes Timer1_Tick skip reloads, so the list is not cleared while it is being
		' printed.
		PrintActive = True
		varTit = Me.Text
		If Btn = 1 Then
			varSub = Me.lbl.Item((1)).Text & ": " & Me.lbl.Item((3)).Text
			varFile = "komgeh_lst1.tmp"
			Print_ListView_lv(Me, Me._lst_1, varTit, varSub, varFile, True)
		Else
			' The subtitle for the first list joins label 0 with the today count and the total.
			varSub = Me.lbl.Item((0)).Text & ": " & Me.lbl.Item((4)).Text & " | " & Me.lbl.Item((2)).Text
			varFile = "komgeh_lst0.tmp"
			Print_ListView_lv(Me, Me._lst_0, varTit, varSub, varFile, True)
		End If
		' The temporary print file is deleted as soon as printing returns.
		KillX(varFile)
		PrintActive = False
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' The static flag keeps this handler from running again while DoEvents in a reload
		' dispatches another tick.
		Static z As Boolean
		
		If z Or PrintActive Then Exit Sub
		z = True
		
		If Not UnloadInProgress Then
			
			' Disabling the form blocks input during both reloads. The busy cursor is set only
			' when this form is the active one.
			Me.Enabled = False
			
			If Form.ActiveForm Is Nothing Then
			Else
				If Form.ActiveForm.Name = Me.Name Then
					MousePointer() = 13
				End If
			End If
			
			Refresh_List(0)
			
			Refresh_List((1))
			
			If MousePointer = 13 Then MousePointer() = 0
			
			Me.Enabled = True
			
		End If
		
		' A close deferred by FormClosing is finished here, after both reloads have ended.
		If CancelRequest Then
			Timer1.Enabled = False
			UnloadOk = True
			Me.Close()
		End If
		
		z = False
		
	End Sub
	
	
	Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
		' Keeps returning until xTimer2 reports that the delay set by Resize or SplitterMoved has
		' passed. Timer2 then stops and both lists refit column 1.
		If Not xTimer2(0, 2) Then Exit Sub
		Timer2.Enabled = False
		_lst_0.FitColumnWidth0(1, 140)
		_lst_1.FitColumnWidth0(1, 140)
	End Sub
End Class
