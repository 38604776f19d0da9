' Shows a list of devices and, for the devices the user selects, the stay rows read from the
' quadalin Aufenthalt table, with counts for today and in total. On load, Get_Devices_lst fills
' lst(0) and restores the saved selections. lst0_Click then turns the selection into DeviceList
' and calls optSort_CheckedChanged, which runs Timer1_Tick at once and restarts the timer. Each
' tick calls Refresh_List, which queries the rows and refills lst(1). The flags RefreshActive,
' RefreshAgain, LoadingDevices, DeletingList1 and me_loaded keep the event handlers from
' re-entering each other. On close the selections are saved, and F10 writes both lists to a log
' file and opens it in Notepad.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Friend Class aufenthaltF
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' The bare executable name is passed to Shell together with the log file path.
    ''' </summary>
    Const NOTEPAD_EXE As String = "NOTEPAD.EXE"
    ''' <summary>
    ''' Device numbers taken from the ItemData of the selected lst(0) entries, joined with ", " (for
    ''' example "3, 7, 12"). The value goes verbatim into the SQL IN clause and is saved in the
    ''' settings; an empty string means no device is selected.
    ''' </summary>
    Dim DeviceList As String
    ''' <summary>
    ''' StammNr values of the selected lst(1) rows, in the same ", " format; Refresh_List uses it to
    ''' select the same people again after a reload.
    ''' </summary>
    Dim StammList As String
    ''' <summary>
    ''' Timer interval in milliseconds, set by optRefresh to 10000 or 60000.
    ''' </summary>
    Dim RefreshTime As Integer
    Dim FrmMousePtr As Integer
    ''' <summary>
    ''' True while Refresh_List runs; a call that comes in during that time only sets RefreshAgain,
    ''' so Timer1_Tick runs the refresh again.
    ''' </summary>
    Dim RefreshActive As Boolean
    Dim UnloadOk As Boolean
    Dim UnloadInProgress As Boolean
    Dim SortByName As Boolean
    Dim RefreshAgain As Boolean
    ''' <summary>
    ''' While True, Refresh_List returns at once, so selection changes made by code do not start
    ''' queries.
    ''' </summary>
    Dim LoadingDevices As Boolean
    ''' <summary>
    ''' Set only while lst(1) is cleared, so lst1_Click does not wipe StammList.
    ''' </summary>
    Dim DeletingList1 As Boolean
    ''' <summary>
    ''' Stays False until Load has filled lst(0); the click handlers ignore events before that, and
    ''' FormClosing saves settings only when it is True.
    ''' </summary>
    Dim me_loaded As Boolean
    ''' <summary>
    ''' Pairs KeyDown with KeyUp, so the F10 print only runs for a whole press received by this
    ''' form.
    ''' </summary>
    Private GotF10Down As Boolean
	
	''' <summary>
	''' Maps the codes 0, 11 and 13 to the default, wait and app-starting cursors; any other value
	''' raises error 5.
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
	''' Overwrites AufenthaltLogFile with a header, the selected devices and every row of lst(1).
	''' Returns True on success; on an error it shows a message, closes the file and returns False.
	''' </summary>
	Private Function Print_Lists() As Boolean
		Dim intNr, i As Integer
        On Error GoTo PrintErr
		
		intNr = FreeFile
		FileOpen(intNr, AufenthaltLogFile, OpenMode.Output)
		PrintLine(intNr, "  " & StringS("-", 60))
		PrintLine(intNr, "  " & Me.Text)
		PrintLine(intNr, "  " & TimeString & " - " & Get_LongDate)
		PrintLine(intNr, "  " & StringS("-", 60))
		
		
		PrintLine(intNr, "  " & lbl(0).Text & " :")
		With lst(0)
			If .SelectedItems.Count > 0 Then
				For i = 0 To .Items.Count - 1
					If .GetSelected(i) = True Then
                        PrintLine(intNr, "  " & VB6.GetItemString(lst(0), i))
					End If
				Next 
			End If
		End With
		
		PrintLine(intNr, "  " & StringS("-", 60))
		PrintLine(intNr, "  " & lbl(1).Text & " : " & lbl(3).Text & " | " & lbl(5).Text)
		With lst(1)
			If .Items.Count > 0 Then
				For i = 0 To .Items.Count - 1
					PrintLine(intNr, "  " & VB6.GetItemString(lst(1), i))
				Next 
			End If
		End With
		
		FileClose(intNr)
		Print_Lists = True
PrintSucc: 
        Exit Function
PrintErr: 
        MsgBox(AufenthaltLogFile & vbCrLf & vbCrLf & lg(34) & ": " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        ' Jumps past the normal exit so the file handle is still closed after a failed write.
        Resume PrintClose
PrintClose:
        On Error Resume Next
        FileClose(intNr)
	End Function

    ''' <summary>
    ''' Rebuilds DeviceList and the lbl(2) caption from the lst(0) selection, then starts a refresh.
    ''' Math.Abs(CInt(optSort(1).Checked)) gives 1 when optSort(1) is checked (CInt(True) is -1) and
    ''' 0 otherwise. That passes the checked button, which the Checked test in
    ''' optSort_CheckedChanged needs.
    ''' </summary>
    Private Sub lst0_Click()
        Dim i As Integer

        If me_loaded = False Then Exit Sub

        DeviceList = ""
        With lst(0)
            ' With nothing selected, the labels and lst(1) are cleared and no query runs.
            If .SelectedItems.Count = 0 Then
                lbl(2).Text = ""
                lbl(3).Text = ""
                lbl(5).Text = ""
                lst(1).Items.Clear()
                Exit Sub
            End If

            If .SelectedItems.Count = 1 Then
                If .GetSelected(.SelectedIndex) Then
                    Dim Val1 As Integer
                    Val1 = VB6.GetItemData(lst(0), .SelectedIndex)
                    DeviceList = CStr(Val1)
                    lbl(2).Text = VB6.GetItemString(lst(0), .SelectedIndex)
                    optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort(1).Checked))), New System.EventArgs())
                    Exit Sub
                End If
            End If
            Dim Count As Integer
            For i = 0 To .Items.Count - 1
                If .GetSelected(i) Then
                    Dim Val1 As Integer
                    Val1 = VB6.GetItemData(lst(0), i)
                    If DeviceList = "" Then
                        DeviceList = CStr(Val1)
                        lbl(2).Text = VB6.GetItemString(lst(0), i)
                        Count = 1
                    Else
                        DeviceList = DeviceList & ", " & CStr(Val1)
                        Count = Count + 1
                        ' lbl(2) shows the item text for the first device and the number list for
                        ' two or three. The fourth device appends ", ....." once, and later
                        ' devices leave the caption as it is.
                        Select Case Count
                            Case 2 To 3
                                lbl(2).Text = DeviceList
                            Case 4
                                lbl(2).Text = lbl(2).Text & ", " & "....."
                        End Select
                    End If


                End If
            Next i
        End With
        optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort(1).Checked))), New System.EventArgs())
    End Sub
	
	''' <summary>
	''' Rebuilds StammList from the lst(1) selection. It is ignored while the list is cleared or
	''' refilled, because the selections made there by code would overwrite it. An empty selection
	''' leaves StammList empty.
	''' </summary>
	Private Sub lst1_Click()
        Dim Val2, i As Integer

        If me_loaded = False Then Exit Sub
        If DeletingList1 Or RefreshActive Then Exit Sub

        StammList = ""
        With lst(1)
            If .SelectedItems.Count = 0 Then Exit Sub
            If .SelectedItems.Count = 1 Then
                If .GetSelected(.SelectedIndex) Then
                    Val2 = VB6.GetItemData(lst(1), .SelectedIndex)
                    StammList = CStr(Val2)
                    Exit Sub
                End If
            End If

            For i = 0 To .Items.Count - 1
                If .GetSelected(i) Then
                    Val2 = VB6.GetItemData(lst(1), i)
                    If StammList = "" Then
                        StammList = CStr(Val2)
                    Else
                        StammList = StammList & ", " & CStr(Val2)
                    End If
                End If
            Next i
        End With
	End Sub
	
    ''' <summary>
    ''' Queries the stay rows for DeviceList and refills lst(1) and the count labels. It returns
    ''' False when it is skipped (cancel, device loading, or a refresh already running). Every
    ''' completed pass returns True, including one that jumps to RefreshError.
    ''' </summary>
    Private Function Refresh_List() As Boolean
        If CancelRequest Or LoadingDevices Then
            Exit Function
        End If

        If RefreshActive Then
            RefreshAgain = True
            Exit Function
        End If
        RefreshAgain = False
        RefreshActive = True
        Dim ActiveIndex As Integer = -1

        xTimer1(400, 1)
        ' The four labels switch colour while the query runs and get their exit colours back at
        ' RefreshExit.
        lbl(2).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lbl(2).Refresh()
        lbl(3).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lbl(3).Refresh()
        lbl(4).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lbl(4).Refresh()
        lbl(5).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        lbl(5).Refresh()

        Dim lsp(,) As String
        Dim la, le, lt, ls, lo, ls2, ls3 As String
        Dim AufentNum, RdCount, i, AufentHeute, nF As Integer
        Dim Item As Integer
        Dim IsMult, LibErr As Boolean

        If DeviceList = "" Then
            ReDim lsp(0, 0)
        Else
            ' With more than one device, each row also shows its device description, and the
            ' lg(10) text is appended to the lbl(10) caption.
            IsMult = InStr(1, DeviceList, ",", CompareMethod.Text) > 0
            If IsMult Then
                lbl(10).Text = CStr(lbl(10).Tag) & " (" & lg(10) & ")"
            Else
                lbl(10).Text = lbl(10).Tag
            End If

            la = "quadalin.Aufenthalt"
            lo = "Datum, Name_Vorname,StammNr,DV_Beschreibung"
            ls2 = "where DeviceNr in (" & DeviceList & ")"

            If SortByName Then
                ls3 = "order by Name_Vorname"
            Else
                ls3 = "order by Datum desc"
            End If

            ' The row count sizes lsp first. Rows start at 1, and columns 1 to 4 follow the order
            ' of lo: Datum, Name_Vorname, StammNr, DV_Beschreibung.
            AufentNum = Get_Count(la & " " & ls2, 1, LibErr)
            If LibErr Then
                GoTo RefreshError
            End If

            nF = 4
            ReDim lsp(AufentNum, nF)

            If Not ReadXRowsXFields(la, lo, ls2, ls3, nF, AufentNum, lsp, 100, RdCount, LibErr) Then
                lsp = Nothing
                GoTo RefreshError
            End If
        End If

        With lst(1)
            ' Clearing the list fires SelectedIndexChanged; DeletingList1 makes lst1_Click ignore
            ' it.
            DeletingList1 = True
            .Items.Clear()
            .Refresh()
            DeletingList1 = False
            .SuspendLayout()

            le = DateString
            ' DateString has the form MM-dd-yyyy; the Mid calls rearrange it to yyyy-MM-dd to
            ' match the date part of Datum.
            lt = Mid(le, 7, 4) & "-" & Mid(le, 1, 2) & "-" & Mid(le, 4, 2)
            For i = 1 To RdCount
                ' The first 10 characters of Datum are compared with today to count today's rows,
                ' and characters 12 to 16 are shown as the hh:mm time.
                ls = Mid(lsp(i, 1), 1, 10)
                If ls = lt Then
                    AufentHeute = AufentHeute + 1
                End If

                ls2 = Mid(lsp(i, 1), 12, 5)

                If IsMult Then
                    Item = .Items.Add(ls & " - " & ls2 & " - " & lsp(i, 2) & " (" & lsp(i, 4) & ")")
                Else
                    Item = .Items.Add(ls & " - " & ls2 & " - " & lsp(i, 2))
                End If

                ' Each row's ItemData is its StammNr; Val turns text that is not numeric into 0.
                VB6.SetItemData(lst(1), Item, CInt(Val(lsp(i, 3))))
                ' Both sides are wrapped in ", ", so a whole number must match. For example, ",
                ' 12, 5, " contains ", 5, " but not ", 1, ".
                If InStr(1, ", " & StammList & ", ", ", " & lsp(i, 3) & ", ", CompareMethod.Text) > 0 Then
                    .SetSelected(Item, True)
                    If ActiveIndex = -1 Then
                        ActiveIndex = Item
                    End If
                End If
            Next i

            ' If no saved person matched, the first row is selected.
            If .Items.Count > 0 Then
                If ActiveIndex = -1 Then
                    .SelectedIndex = 0
                Else
                    .SelectedIndex = ActiveIndex
                End If
            End If
            .ResumeLayout()
        End With

        If DeviceList = "" Then
            lbl(2).Text = ""
            lbl(3).Text = ""
            lbl(5).Text = ""
        Else
            lbl(3).Text = CStr(AufentHeute)
            lbl(5).Text = CStr(RdCount)
        End If

        ' When minimized, the title shows "today (total) - devices", the same format as in Resize.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized AndAlso DeviceList <> "" Then
            Me.Text = using2S("# - #", using2S("# (#)", lbl(3).Text, lbl(5).Text), lbl(2).Text)
        End If

        lsp = Nothing

        ' Keeps processing events until xTimer1(0, 2) returns True; a cancel request ends the wait
        ' early.
        Do While Not xTimer1(0, 2)
            If CancelRequest Then
                Exit Do
            End If

            Application.DoEvents()
        Loop

' Every path ends here, restoring the label colours and clearing RefreshActive.
RefreshExit:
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

        Exit Function

RefreshError:
        GoTo RefreshExit
    End Function
	
    ''' <summary>
    ''' Loads the active devices of the listed types into lst(0) and restores DeviceList and
    ''' StammList from the settings. Devices found in DeviceList are selected again. If the query
    ''' fails, lst(0) is left as it was.
    ''' </summary>
    Private Sub Get_Devices_lst()
        Dim la, le, lo, ls As String
        Dim lsp(,) As String
        Dim AufentNum, RdCount, i, nF As Integer
        Dim j, k, Item As Integer
        Dim LibErr As Boolean

        LoadingDevices = True
        DeviceList = GetSetting(AppTitle, "Settings", "DeviceList", "")
        StammList = GetSetting(AppTitle, "Settings", "StammList", "")

        la = "quadalin.Devices"
        lo = "DeviceNr,LeserNr,Beschreibung"
        le = "where status=1 and DeviceTyp in ('11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','6E','71')"
        ls = "order by Beschreibung,DeviceNr"
        AufentNum = Get_Count(la & " " & le, 1, LibErr)
        If LibErr Then
            GoTo Get_DevicesError
        End If

        nF = 3
        ReDim lsp(AufentNum, nF)

        If Not ReadXRowsXFields(la, lo, le, ls, nF, AufentNum, lsp, 100, RdCount, LibErr) Then
            lsp = Nothing
            GoTo Get_DevicesError
        End If

        With lst(0)
            .Items.Clear()
            .Refresh()
            .SuspendLayout()

            With lst(0)
                For i = 1 To RdCount
                    ' The item text is "DeviceNr - Beschreibung" and the ItemData is the numeric
                    ' DeviceNr; lst0_Click reads this value back.
                    Item = .Items.Add(New VB6.ListBoxItem(lsp(i, 1) & " - " & lsp(i, 3), CInt(Val(lsp(i, 1)))))

                    If InStr(1, ", " & DeviceList & ", ", ", " & lsp(i, 1) & ", ", CompareMethod.Text) > 0 Then
                        .SetSelected(Item, True)
                        k = k + 1
                        j = Item
                    End If
                Next i
            End With

            lst(0).ResumeLayout()
            lsp = Nothing
        End With

Get_DevicesExit:
        LoadingDevices = False

        ' Only when exactly one device was restored does the list scroll so that device sits about
        ' ten rows down. An error from setting TopIndex is ignored.
        If k > 0 Then
            If k = 1 Then
                On Error Resume Next
                lst(0).TopIndex = j - 10
                On Error GoTo 0
            End If
        End If

        Exit Sub

Get_DevicesError:
        GoTo Get_DevicesExit
    End Sub

	Private Sub aufenthaltF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not eventArgs.Shift AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.F10 Then
            GotF10Down = True
        End If
    End Sub
	
	''' <summary>
	''' Print_Lists runs first, then Notepad opens the log file; a failure to start Notepad shows
	''' the lg(35) message.
	''' </summary>
	Private Sub aufenthaltF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If Not eventArgs.Shift AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.F10 AndAlso GotF10Down = True Then

            GotF10Down = False
            Print_Lists()

            On Error GoTo EdErr

            Shell(NOTEPAD_EXE & " " & AufenthaltLogFile, AppWinStyle.NormalFocus)

EdExit:
            Exit Sub

EdErr:
            MsgBox(using2S(lg(35), CStr(Err.Number), NOTEPAD_EXE) & vbCrLf & "(" & Err.Description & ")", MsgBoxStyle.Exclamation)
            Resume EdExit
        End If
	End Sub
	
	''' <summary>
	''' The title gets a database suffix, FBSQL taking precedence if both flags are set. Me.Tag and
	''' lbl(10).Tag keep the base texts, which Resize and Refresh_List reuse.
	''' </summary>
	Private Sub aufenthaltF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim x As String = ""
        If USE_MSSQL = True Then x = " - MSSQL"
        If USE_FBSQL = True Then x = " - FBSQL"
        Me.Text = lg(2) & x
        Me.Tag = Me.Text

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
		lbl(10).Tag = lbl(10).Text
        frame(0).Text = lg(11)
		optSort(0).Text = lg(12)
		optSort(1).Text = lg(9)
		frame(1).Text = lg(13)
		optRefresh(0).Text = lg(14)
		optRefresh(1).Text = lg(15)

        RefreshTime = 60000
        ' The form is shown before the device query, so the window appears while loading.
        ' me_loaded is set before lst0_Click so that the first refresh runs.
        Me.Show()
        pause(100)

        Get_Devices_lst()
        me_loaded = True
        Call lst0_Click()
	End Sub
	
	''' <summary>
	''' If a refresh is running, the close is refused and CancelRequest is set. The wait loop in
	''' Refresh_List then ends, and Timer1_Tick sets UnloadOk and closes the form again.
	''' </summary>
	Private Sub aufenthaltF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If UnloadOk = False Then
            If RefreshActive Then
                CancelRequest = True
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If

        If me_loaded Then
            SaveSetting(AppTitle, "Settings", "DeviceList", DeviceList)
            SaveSetting(AppTitle, "Settings", "StammList", StammList)

        End If

        me_loaded = False

		UnloadInProgress = True
		Timer1.Enabled = False

		DisconnectQuadalin()
		Stop_els5db()
	End Sub
	
	''' <summary>
	''' Minimized, the title shows the counts and devices; otherwise it shows the base title kept in
	''' Me.Tag.
	''' </summary>
	Private Sub aufenthaltF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		If Not Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            Me.Text = Me.Tag
        Else
            If DeviceList <> "" Then
                Me.Text = using2S("# - #", using2S("# (#)", lbl(3).Text, lbl(5).Text), lbl(2).Text)
            Else
                Me.Text = Me.Tag
            End If
        End If
    End Sub
	
	Private Sub aufenthaltF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub
	
	''' <summary>
	''' Routes the event by control-array index to the handler for that list.
	''' </summary>
	Private Sub lst_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lst.SelectedIndexChanged
		Dim Index As Short = lst.GetIndex(eventSender)
		Select Case Index
			Case 0
				Call lst0_Click()
			Case 1
				Call lst1_Click()
		End Select
	End Sub
	
	''' <summary>
	''' Ctrl+A on lst(0) selects all devices, or clears them when all are already selected.
	''' LoadingDevices makes the refreshes started by each item change return at once, so only the
	''' final lst0_Click call queries.
	''' </summary>
	Private Sub lst_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lst.KeyDown
		Dim Index As Short = lst.GetIndex(eventSender)
		
        If Index <> 0 Then Exit Sub

        With lst(Index)
            If eventArgs.Control AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.A Then
                Dim j As Integer
                Dim Setto As Boolean = (.SelectedItems.Count <> .Items.Count)

                LoadingDevices = True
                For j = 0 To .Items.Count - 1
                    .SetSelected(j, Setto)
                Next j
                LoadingDevices = False

                Call lst0_Click()
            End If
        End With
	End Sub
	
	''' <summary>
	''' Sets a 10 s or 60 s interval, then calls the sort handler to apply it and refresh at once.
	''' </summary>
	Private Sub optRefresh_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRefresh.CheckedChanged
		Dim Index As Short = optRefresh.GetIndex(eventSender)
        If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
            If Index = 0 Then
                RefreshTime = 10000
            Else
                RefreshTime = 60000
            End If
            Call optSort_CheckedChanged(optSort.Item(Math.Abs(CInt(optSort(1).Checked))), New System.EventArgs())
        End If
    End Sub
	
	''' <summary>
	''' Index 0 sorts by date, newest first; index 1 sorts by name. The timer is stopped, one tick
	''' runs now, and the timer restarts with RefreshTime. The Unchecked event from the other button
	''' is ignored.
	''' </summary>
	Private Sub optSort_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSort.CheckedChanged
		Dim Index As Short = optSort.GetIndex(eventSender)
        If CType(eventSender, System.Windows.Forms.RadioButton).Checked Then
            If Index = 0 Then
                SortByName = False
            Else
                SortByName = True
            End If
            Timer1.Enabled = False
            Call Application.DoEvents()
            Call Timer1_Tick(Timer1, New System.EventArgs())
            Call Application.DoEvents()
            Timer1.Enabled = True
            Timer1.Interval = RefreshTime
        End If
    End Sub
    ''' <summary>
    ''' Stops Timer1_Tick from being re-entered through the DoEvents calls made during a refresh.
    ''' </summary>
    Dim q As Boolean
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If q Then Exit Sub
        q = True
		If UnloadInProgress = False Then
			' The form is disabled during the refresh; the app-starting cursor is set only if this
			' form is the active one.
			Me.Enabled = False
            If Not ActiveForm Is Nothing Then
                If ActiveForm.Name = Me.Name Then MousePointer = 13
            End If

            ' Refresh_List repeats while it completes and another refresh was requested meanwhile.
            Do
            Loop While Refresh_List() = True AndAlso RefreshAgain

            If MousePointer = 13 Then MousePointer = 0
            Me.Enabled = True
        End If

        ' CancelRequest set by FormClosing: the timer stops, and UnloadOk lets the second Close
        ' pass.
        If CancelRequest Then
            Timer1.Enabled = False
            UnloadOk = True
            Me.Close()
        End If
        q = False
    End Sub

End Class
