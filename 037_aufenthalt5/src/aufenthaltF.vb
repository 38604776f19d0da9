' Shows a list of active devices and, for the devices selected there, the matching rows of the
' quadalin.Aufenthalt table, refreshed on a timer. A selection in lst(0) builds DeviceList and
' calls optSort_CheckedChanged, which runs Timer1_Tick at once and restarts Timer1 with
' RefreshTime; Timer1_Tick then calls Refresh_List, which queries the rows and fills lst(1). The
' flags RefreshActive, RefreshAgain, LoadingDevices and DeletingList1 stop event handlers from
' starting or corrupting a refresh while one runs or while lists are filled in code. The device
' and person selections are read from the settings at load and saved on close, and F10 writes both
' lists to a log file and opens it in Notepad.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class aufenthaltF
	Inherits System.Windows.Forms.Form
	
	Private Const NOTEPAD_EXE As String = "NOTEPAD.EXE"
	
	''' <summary>
	''' Comma-separated DeviceNr values of the selected lst(0) items, placed directly into the SQL
	''' "in (...)" clause; empty means nothing is queried.
	''' </summary>
	Private DeviceList As String
	''' <summary>
	''' Comma-separated ItemData values of the selected lst(1) rows, used by Refresh_List to
	''' reselect the same rows after each reload.
	''' </summary>
	Private StammList As String
	''' <summary>
	''' Timer interval in milliseconds, 10000 or 60000, applied to Timer1 only when
	''' optSort_CheckedChanged restarts it.
	''' </summary>
	Private RefreshTime As Integer
	Private FrmMousePtr As Integer
	''' <summary>
	''' True while Refresh_List runs; a second call then only sets RefreshAgain, and FormClosing
	''' cancels the close instead of closing.
	''' </summary>
	Private RefreshActive As Boolean
	''' <summary>
	''' Set by Timer1_Tick after a requested cancel, so the next FormClosing goes ahead even if a
	''' refresh is still active.
	''' </summary>
	Private UnloadOk As Boolean
    Private UnloadInProgress As Boolean
    Private SortByName As Boolean
	''' <summary>
	''' Tells the Do loop in Timer1_Tick to run Refresh_List once more because a refresh was asked
	''' for while one was running.
	''' </summary>
	Private RefreshAgain As Boolean
	''' <summary>
	''' While True, Refresh_List exits at once, so setting many lst(0) selections in code does not
	''' start one query per item.
	''' </summary>
	Private LoadingDevices As Boolean
	''' <summary>
	''' Set around lst(1).Items.Clear so the resulting selection events do not wipe StammList.
	''' </summary>
	Private DeletingList1 As Boolean
	''' <summary>
	''' False until the device list is loaded, and again from the start of closing; the list click
	''' handlers do nothing then.
	''' </summary>
	Private me_loaded As Boolean
	''' <summary>
	''' Set on an unshifted F10 press so that only a full press and release on this form prints the
	''' lists.
	''' </summary>
	Private GotF10Down As Boolean
	
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		
		Set(ByVal NewMousePointer As Integer)
			FrmMousePtr = NewMousePointer
			' Only 0, 11 and 13 are mapped to a cursor; any other value raises run-time error 5
			' after FrmMousePtr has already been stored.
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
	''' Returns True only when the whole file was written; any error shows a message with the file
	''' name and error number and returns False.
	''' </summary>
	Private Function Print_Lists() As Boolean
        Dim ifx As Integer
        On Error GoTo errorhandler
		Dim I As Integer
		Dim FF As Integer
		FF = FreeFile
        ' Output mode replaces the previous log, so the file always holds just the latest print.
        FileOpen(FF, AufenthaltLogFile, OpenMode.Output)
		PrintLine(FF,"  " & StringS("-", 60))
		PrintLine(FF,"  " & Text)
		PrintLine(FF,"  " & TimeString & " - " & Get_LongDate)
		PrintLine(FF,"  " & StringS("-", 60))
		
		PrintLine(FF,"  " & lbl(0).Text & " :")
		With lst(0)
			' Only the selected devices are printed, in list order, while every row of lst(1) is
			' printed below.
			If .SelectedItems.Count > 0 Then
				For I = 0 To .Items.Count - 1
					If .GetSelected(I) Then
						PrintLine(FF,"  " & GetItemString((lst(0)), I))
					End If
				Next 
			End If
		End With
		PrintLine(FF,"  " & StringS("-", 60))
		PrintLine(FF,"  " & lbl(1).Text & " : " & lbl(3).Text & " | " & lbl(5).Text)
		With lst(1)
            If .Items.Count > 0 Then
                For ifx = 0 To .Items.Count - 1
                    PrintLine(FF, "  " & GetItemString(lst(1), ifx))
                Next ifx
            End If
		End With
		
		FileClose(FF)
		
		Print_Lists = True
' Reached on success and after an error; the close is repeated under Resume Next so a file number
' still open after an error is closed, and an error from an already closed number is ignored.
L0: 
		On Error Resume Next
		If FF <> 0 Then FileClose(FF)
		Exit Function
errorhandler: 
        MsgBox(AufenthaltLogFile & vbCrLf & vbCrLf & lg(34) & ": " & CStr(Err.Number) & vbCrLf & Err.Description, MsgBoxStyle.Exclamation) 'lg(34) = FileOpen Fehler
		Resume L0
	End Function
	
	Private Sub lst0_Click()
		Dim Count As Integer
        Dim i As Integer
        Dim n As Integer
		
        ' SelectedIndexChanged can fire while the form loads; acting then would start a query
        ' before the device list and saved selection are complete.
        If Not me_loaded Then
            Exit Sub
        End If
        DeviceList = ""
		
		With lst(0)
			' With no device selected the row list and the counters are cleared and no refresh is
			' started.
			If .SelectedItems.Count = 0 Then
				lbl(2).Text = ""
				lbl(3).Text = ""
				lbl(5).Text = ""
				lst(1).Items.Clear()
				
				Exit Sub
            ' The single-selection path takes DeviceList and the caption from that one item,
            ' without scanning the list.
            ElseIf .SelectedItems.Count = 1 AndAlso .GetSelected(.SelectedIndex) Then
                'Only one line is selected
                Count = GetItemData((lst(0)), .SelectedIndex)
                DeviceList = CStr(Count)
                lbl(2).Text = GetItemString(lst(0), .SelectedIndex)
                ' optSort.Item(1).Checked converts to -1 or 0, so Abs gives 1 or 0 and the handler
                ' is called with the sort button that is checked, which makes it refresh at once.
                optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort.Item(1).Checked))), New System.EventArgs())
                Exit Sub
            End If
			' The caption lbl(2) grows with the selection: for items with data 7, 9, 14 and 20 it
			' becomes the text of 7, then "7, 9", then "7, 9, 14", then "7, 9, 14, ....." and
			' stays so for further items.
			n = 0
            For i = 0 To .Items.Count - 1
                If .GetSelected(i) Then
                    Count = GetItemData((lst(0)), i)
                    If DeviceList = "" Then
                        DeviceList = CStr(Count)
                        lbl(2).Text = GetItemString((lst(0)), i)
                        n = 1
                    Else
                        DeviceList = DeviceList & ", " & CStr(Count)

                        n = n + 1
                        Select Case n
                            Case 2, 3
                                lbl(2).Text = DeviceList
                            Case 4
                                lbl(2).Text = lbl(2).Text & ", ....."
                        End Select
                    End If
                End If
            Next i
        End With
        optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort.Item(1).Checked))), New System.EventArgs())
	End Sub
	
	Private Sub lst1_Click()
		Dim i As Integer
		
        Dim Count As Integer
		
        If Not me_loaded Then
            Exit Sub
        End If
		
		' Refresh_List clears and reselects lst(1) in code; skipping these events keeps the user's
		' StammList intact so it can be reselected.
		If DeletingList1 Or RefreshActive Then Exit Sub
		
		StammList = ""
		
		With lst(1)
			If .SelectedItems.Count = 0 Then
				Exit Sub
			' Only the selection is recorded here; lst(1) is not reloaded, so the next timer
			' refresh uses the new StammList.
			ElseIf .SelectedItems.Count = 1 AndAlso .GetSelected(.SelectedIndex) Then
				'Only one line is selected
				Count = GetItemData((lst(1)), .SelectedIndex)
				StammList = CStr(Count)

				Exit Sub
			End If
			For i = 0 To .Items.Count - 1
				If .GetSelected(i) Then
					Count = GetItemData((lst(1)), i)
					If StammList = "" Then
                        StammList = CStr(Count)
					Else
						StammList = StammList & ", " & CStr(Count)
						
					End If
				End If
			Next 
		End With
	End Sub
	
	''' <summary>
	''' Returns False without querying when a cancel is pending, devices are loading, or a refresh
	''' is already running, and True when it ran to the end, including after a query error.
	''' </summary>
	Private Function Refresh_List() As Boolean
		Dim i As Integer
		Dim n As Integer
		Dim Datum As Boolean
		Dim SDatum As String
        Dim Zeit As String
        Dim FirstSelectedIndex As Integer = -1
		Dim B(,) As String
        Dim tfield2 As String
        Dim tfield3 As String
        Dim itemindex As Integer
		Dim RowCount As Integer
		Dim Fields As Integer
		Dim i_Rows As Integer
        Dim MorePagesFollow As Boolean
		Dim Table As String
		Dim Columns As String
		Dim Where As String
        Dim OrderBy As String
		Dim IsError As Boolean
		
		If CancelRequest Or LoadingDevices Then Exit Function
		
		' A nested call, for example from DoEvents during the wait loop, only records that another
		' pass is wanted; Timer1_Tick repeats the refresh while RefreshAgain is set.
		If RefreshActive Then
			RefreshAgain = True
			Exit Function
		End If
		
		RefreshAgain = False
		
		RefreshActive = True
		
		xTimer1(400, 1)
		
		' The counter labels take a system colour during the query and the fixed colours at
		' RefreshDone, so the user can see when a query is running.
		lbl(2).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		lbl(2).Refresh()
		lbl(3).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		lbl(3).Refresh()
		lbl(4).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		lbl(4).Refresh()
		lbl(5).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
		lbl(5).Refresh()
		
		If DeviceList = "" Then
			
			' With no devices, B holds no rows and i_Rows stays 0, so the loop below only clears
			' lst(1).
			ReDim B(0, 0)
			
		Else
            ' A comma means several devices are selected; then each row also shows its
            ' DV_Beschreibung and the column caption gets the lg(10) suffix.
            Datum = (InStr(1, DeviceList, ",", CompareMethod.Text) > 0)
            If Datum Then
                lbl(10).Text = CStr(lbl(10).Tag) & " (" & lg(10) & ")" 'lg(10) = nur Datum (ohne Zeit:)
            Else
                lbl(10).Text = CStr(lbl(10).Tag)
            End If

            ' -------------------------------------------------------------- 
            '   MAIN SELECT QUERY
            ' --------------------------------------------------------------

            Table = "quadalin.Aufenthalt" 'select
            Columns = "Datum, Name_Vorname,StammNr,DV_Beschreibung" 'select
            Where = ("where DeviceNr in (" & DeviceList & ")") 'select
            If SortByName Then
                OrderBy = "order by Name_Vorname" 'sort bei Datum oder Name
            Else
                OrderBy = "order by Datum desc" 'sort bei Datum oder Name
            End If

            ' The count sizes B before reading; on a count error the list keeps its old content
            ' and only the label colours and RefreshActive are reset.
            RowCount = Get_Count(Table & " " & Where, 1, IsError)
            If IsError Then GoTo RefreshDone

            Fields = 4

            ' The loop below reads rows from index 1 up to i_Rows and columns 1 to 4 in the order
            ' of Columns, so B is sized with RowCount and Fields as upper bounds.
            ReDim B(RowCount, Fields)

            ' Up to RowCount rows are read in pages of 100; i_Rows receives how many rows actually
            ' arrived and bounds the fill loop.
            If Not ReadXRowsXFields(Table, Columns, Where, OrderBy, Fields, RowCount, B, 100, i_Rows, MorePagesFollow) Then
                Erase B
                GoTo RefreshDone
            End If


        End If
		
		With lst(1)
			
			DeletingList1 = True
            .Items.Clear()
            .Refresh()
			DeletingList1 = False
			.SuspendLayout()
			
            Dim ActFKey As String
            ActFKey = DateString
            ' DateString is month-day-year with dashes, so the three Mid calls rebuild it as
            ' year-month-day, the form matched against the first 10 characters of each Datum
            ' value.
            SDatum = Mid(ActFKey, 7, 4) & "-" & Mid(ActFKey, 1, 2) & "-" & Mid(ActFKey, 4, 2)

            For i = 1 To i_Rows
                ActFKey = Mid(B(i, 1), 1, 10)
                ' n counts the rows dated today; it is shown in lbl(3), while lbl(5) shows all
                ' rows read.
                If ActFKey = SDatum Then n = n + 1
                Zeit = Mid(B(i, 1), 12, 5)

                If Datum Then
                    tfield3 = ActFKey & " - " & Zeit & " - " & B(i, 2) & " " & "(" & B(i, 4) & ")"
                    itemindex = .Items.Add(tfield3)
                Else
                    tfield2 = ActFKey & " - " & Zeit & " - " & B(i, 2)
                    itemindex = .Items.Add(tfield2)
                End If
                ' ItemData holds the StammNr of the row, which lst1_Click collects into StammList.
                SetItemData((lst(1)), itemindex, CInt(Val(B(i, 3))))

                ' Both sides are wrapped in ", " so only whole numbers match: with StammList "5,
                ' 12" the text ", 5, 12, " contains ", 12, " but not ", 2, ".
                If InStr(1, ", " & StammList & ", ", ", " & CStr(CInt(Val(B(i, 3)))) & ", ", CompareMethod.Text) > 0 Then
                    .SetSelected(itemindex, True)
                    If FirstSelectedIndex = -1 Then
                        FirstSelectedIndex = itemindex
                    End If
                End If
            Next i

            ' If none of the previous rows came back, the first row is selected so the list always
            ' shows a selection when it has items.
            If .Items.Count > 0 Then
                If FirstSelectedIndex = -1 Then
                    .SelectedIndex = 0
                Else
                    .SelectedIndex = FirstSelectedIndex
                End If
            End If
			.ResumeLayout()
		End With
		
		If DeviceList = "" Then
			lbl(2).Text = ""
			lbl(3).Text = ""
			lbl(5).Text = ""
		Else
			lbl(3).Text = CStr(n)
            lbl(5).Text = CStr(i_Rows)
        End If

        ' Keeps the minimized caption current with today's count, total count and device caption,
        ' as Resize does when the window is minimized.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized AndAlso DeviceList <> "" Then
            Me.Text = using2S("# - #", using2S("# (#)", lbl(3).Text, lbl(5).Text), lbl(2).Text)

        End If

        Erase B
		' The refresh is held open until xTimer1(0, 2) reports True, started with xTimer1(400, 1)
		' above, while DoEvents keeps the form responsive; a close request ends the wait early.
		Do Until xTimer1(0, 2)
			If CancelRequest Then Exit Do
			System.Windows.Forms.Application.DoEvents()
		Loop 
		
RefreshDone:
		lbl(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0C000)
		lbl(2).Refresh()
		lbl(3).BackColor = System.Drawing.ColorTranslator.FromOle(&HC000)
		lbl(3).Refresh()
		lbl(4).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0C000)
		lbl(4).Refresh()
		lbl(5).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0C0)
		lbl(5).Refresh()
		
		RefreshActive = False
		
		Refresh_List = True
		
	End Function
	
	Private Sub Get_Devices_lst()
		
		Dim i As Integer
		Dim n As Integer
		Dim GebOid_n As Integer
		Dim Index As Integer
		Dim B(,) As String
		Dim IsError As Boolean
		Dim RowCount As Integer
		Dim Fields As Integer
		Dim i_Rows As Integer
		Dim MorePagesFollow As Boolean
		Dim Table As String
		Dim Columns As String
		Dim Where As String
		Dim OrderBy As String
		
        Dim TmpDeviceList As String
     
        ' LoadingDevices blocks Refresh_List while the saved selection is restored item by item.
        LoadingDevices = True
        TmpDeviceList = GetSetting(AppTitle, "Settings", "DeviceList", "")
        StammList = GetSetting(AppTitle, "Settings", "StammList", "")
		
		Table = "quadalin.Devices" 'select
		Columns = "DeviceNr,LeserNr,Beschreibung" 'select
		' Only devices with status 1 and one of the listed type codes are shown, sorted by
		' description and then number.
		Where = "where status=1 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F','50','53','58','5C','62','6E','71')"
		OrderBy = "order by Beschreibung,DeviceNr"

        RowCount = Get_Count(Table & " " & Where, 1, IsError)
		If Not IsError Then
		
			Fields = 3
			
			ReDim B(RowCount, Fields)
			
			If Not ReadXRowsXFields(Table, Columns, Where, OrderBy, Fields, RowCount, B, 100, i_Rows, MorePagesFollow) Then
				Erase B
	
	        Else
	            With lst(0)

	                .Items.Clear()
	                .Refresh()

	                .SuspendLayout()
	                For i = 1 To i_Rows
	                    ' Each item shows "DeviceNr - Beschreibung" and stores the DeviceNr as
	                    ' ItemData, which lst0_Click puts into DeviceList.
	                    Index = .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem((B(i, 1) & " - " & B(i, 3)), CInt(Val(B(i, 1)))))
	                    ' The same ", " wrapping as in Refresh_List matches only whole device
	                    ' numbers from the saved list.
	                    If InStr(1, ", " & TmpDeviceList & ", ", ", " & CStr(CInt(Val(B(i, 1)))) & ", ", CompareMethod.Text) > 0 Then
	                        .SetSelected(Index, True)
	                        n = n + 1
	                        GebOid_n = Index
	                    End If

	                Next i
	                .ResumeLayout()
	            End With
	            Erase B

	        End If
		End If
		
		LoadingDevices = False
		
		If n > 0 Then
			' With exactly one restored device the list scrolls so it sits about ten rows below
			' the top, e.g. index 25 gives TopIndex 15; any error from setting TopIndex is
			' ignored.
			If n = 1 Then
				With lst(0)
					On Error Resume Next
                    .TopIndex = GebOid_n - 10
					On Error GoTo 0
				End With
			End If
		End If
    End Sub

    Private Sub aufenthaltF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not eventArgs.Shift AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.F10 Then
            GotF10Down = True
        End If

    End Sub

    Private Sub aufenthaltF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim MsgText As String
        If Not eventArgs.Shift Then
            If eventArgs.KeyCode = System.Windows.Forms.Keys.F10 Then
                If GotF10Down Then

                    GotF10Down = False

                    ' Print_Lists reports its own errors; the handler set afterwards covers only
                    ' the Shell call, which opens the log in Notepad without waiting.
                    Call Print_Lists()
                    On Error GoTo errorhandler
                    Shell(NOTEPAD_EXE & " """ & AufenthaltLogFile & """", AppWinStyle.NormalFocus, False)

                End If
            End If
        End If
L0:
        Exit Sub

errorhandler:
        MsgText = using2S(lg(35), CStr(Err.Number), NOTEPAD_EXE) & vbCrLf
        MsgText = MsgText & "(" & Err.Description & ")"
        MsgBox(MsgText, MsgBoxStyle.Exclamation)
        Resume L0
    End Sub

    Private Sub aufenthaltF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim text_n As String

        text_n = ""
        ' If both flags are set, the FBSQL suffix wins because it is assigned last.
        If USE_MSSQL Then
            text_n = " - MSSQL"
        End If
        If USE_FBSQL Then
            text_n = " - FBSQL"
        End If
        Me.Text = lg(2) & text_n 'lg(2) = Aufenthalt
        ' The plain caption is kept in Tag so Resize can restore it after the minimized caption
        ' with counts.
        Me.Tag = Me.Text

        ' ----------------------------------------------------------------------
        ' Labels
        ' ----------------------------------------------------------------------

        lbl(0).Text = lg(3)
        lbl(1).Text = lg(6)
        lbl(2).Text = ""
        lbl(3).Text = ""
        lbl(5).Text = ""
        lbl(6).Text = lg(4)
        lbl(7).Text = lg(5)
        lbl(8).Text = lg(7)
        lbl(9).Text = lg(8)
        lbl(10).Text = lg(9)
        ' Tag keeps the plain column caption so Refresh_List can add or drop the lg(10) suffix on
        ' each refresh.
        lbl(10).Tag = lbl(10).Text

        'frames
        frame(0).Text = lg(11)
        optSort(0).Text = lg(12)
        optSort(1).Text = lg(9)

        frame(1).Text = lg(13)
        optRefresh(0).Text = lg(14)
        optRefresh(1).Text = lg(15)

        RefreshTime = 60000 'One minute - changed by radiobuttons to 10 sec.
        ' The form is shown and given a short pause before the device query runs.
        Me.Show()
        pause(100)

        Call Get_Devices_lst()
        ' Set only after the device list and its saved selection exist, so the click handlers
        ' start acting from here on.
        me_loaded = True
		
        ' Builds DeviceList from the restored selection and starts the first refresh and the
        ' timer.
        Call lst0_Click()
    End Sub

    Private Sub aufenthaltF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' While a refresh runs, closing is postponed: CancelRequest ends the refresh, and
        ' Timer1_Tick then sets UnloadOk and closes the form again.
        If Not UnloadOk Then
            If RefreshActive Then
                CancelRequest = True
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If


        ' Selections are saved only once per close and only if the form finished loading, so an
        ' early close does not overwrite the stored lists with empty values.
        If me_loaded Then
            SaveSetting(AppTitle, "Settings", "DeviceList", DeviceList)
            SaveSetting(AppTitle, "Settings", "StammList", StammList)
        End If
        me_loaded = False

        ' Stops any later Timer1_Tick from refreshing while the connection is being shut down.
        UnloadInProgress = True

        Timer1.Enabled = False
        DisconnectQuadalin()

        Call Stop_els5db()
    End Sub

    Private Sub aufenthaltF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then

            If DeviceList <> "" Then
                Me.Text = using2S("# - #", using2S("# (#)", lbl(3).Text, lbl(5).Text), lbl(2).Text)
            Else
                Me.Text = CStr(Me.Tag)
            End If

        Else
            Me.Text = CStr(Me.Tag)
        End If
    End Sub
	
	Private Sub aufenthaltF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    Private Sub lst_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lst.SelectedIndexChanged
        Dim Index As Short = lst.GetIndex(CType(eventSender, System.Windows.Forms.ListBox))

        If Index = 0 Then
            Call lst0_Click()
        Else
            Call lst1_Click()
        End If
    End Sub

    Private Sub lst_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lst.KeyDown
        Dim Index As Short = lst.GetIndex(CType(eventSender, System.Windows.Forms.ListBox))
        Dim i As Integer
        Dim NewSel As Boolean
        ' Ctrl+A toggles the device list: if every item is already selected all are cleared,
        ' otherwise all are selected.
        If Index = 0 And eventArgs.Control AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.A Then
            With lst(0)
                NewSel = Not (.SelectedItems.Count = .Items.Count)

                ' Each SetSelected fires lst0_Click, but Refresh_List exits at once while
                ' LoadingDevices is set, so only the final lst0_Click below queries.
                LoadingDevices = True
                For i = 0 To .Items.Count - 1
                    .SetSelected(i, NewSel)
                Next i
                LoadingDevices = False
                Call lst0_Click()
            End With
        End If
    End Sub
	
	Private Sub optRefresh_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRefresh.CheckedChanged
		Dim Index As Short = Me.optRefresh.GetIndex(CType(eventSender, System.Windows.Forms.RadioButton))
		' CheckedChanged also fires for the button being cleared; only the newly checked one acts.
		If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
			If Index = 0 Then
				RefreshTime = 10000
			Else
				RefreshTime = 60000
			End If
			' Re-runs the sort handler with the checked sort button so the new interval takes
			' effect and the list refreshes at once.
			Call optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort.Item(1).Checked))), New System.EventArgs())
		End If
    End Sub
	
	Private Sub optSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSort.CheckedChanged
		Dim Index As Short = Me.optSort.GetIndex(CType(eventSender, System.Windows.Forms.RadioButton))
		If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
			If Index = 0 Then
				SortByName = False 'List1 = "Rows in Selected Devices"
			Else
                SortByName = True 'List1 = "Rows in Selected Devices (SortedByName)"
			End If
			
			' Disabling the timer before the direct tick and enabling it afterwards restarts the
			' countdown, so the next automatic refresh comes a full RefreshTime after this one.
			Timer1.Enabled = False
			
			System.Windows.Forms.Application.DoEvents()
			
			Call Timer1_Tick(Timer1, New System.EventArgs())
			
			System.Windows.Forms.Application.DoEvents()
			
			Timer1.Enabled = True
			Timer1.Interval = RefreshTime
		End If
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Static across calls: blocks a tick that arrives through DoEvents, or a direct call from
        ' optSort_CheckedChanged, while a tick is still running.
        Static BlockTimerChange As Boolean
        If BlockTimerChange Then Exit Sub
        BlockTimerChange = True

        If Not UnloadInProgress Then
            ' The form is disabled during the refresh so no clicks change the selection mid-query;
            ' the AppStarting cursor is set only if this form is the active one.
            Me.Enabled = False
            If Not System.Windows.Forms.Form.ActiveForm Is Nothing Then
                If System.Windows.Forms.Form.ActiveForm.Name = Me.Name Then
                    MousePointer = 13
                End If
            End If
            ' Refresh_List is repeated while a call made during the previous pass asked for
            ' another one; a False return ends the loop.
            Do While Refresh_List()
                If Not RefreshAgain Then Exit Do
            Loop

            If MousePointer = 13 Then MousePointer = 0
            Me.Enabled = True
        End If

        ' Completes a close postponed by FormClosing: the timer stops and UnloadOk lets the
        ' repeated Close go through.
        If CancelRequest Then
            Timer1.Enabled = False
            UnloadOk = True
            Me.Close()
        End If
        BlockTimerChange = False
    End Sub
End Class
