' Polls the database's event table on timers and shows the results in two list views. lvEvents
' holds a bounded history of handled events, and lvAlarms holds new alarms that are not yet
' acknowledged. Refresh_List does the main work: its first pass loads the newest events into
' lvEvents, and each later pass adds only rows above the high-water mark Lfd_Nr to lvAlarms,
' forwarding them to the remote host and MKC-IONet outputs when those are configured and logging
' them through WriteAlarmFile. Acknowledging an alarm moves it from lvAlarms to the bottom of
' lvEvents; this happens by double-click, by Timer3 auto-confirm or automatically for output-state
' alarms. Timer1 polls every ten seconds, Timer4 triggers an immediate poll when a global atom
' appears, and the RefreshActive, CancelRequest, ConnectInProgress and UserConnected flags keep
' these paths from overlapping.
#If VBC_VER >= 8.0 Then
Option Strict Off
#End If
Option Explicit On

Imports galrarel.ctrl_lv

Friend Class alarmviewF
	Inherits System.Windows.Forms.Form
	
	
    ''' <summary>
    ''' Upper bound on lvEvents rows. The first pass stops inserting at 200, and the trim loop after
    ''' each pass removes rows from the top until no more than 200 remain.
    ''' </summary>
    Const MAX_LIST_EVENTS As Integer = 200
	
	Dim FrmMousePtr As Integer
	''' <summary>
	''' Maps cursor codes onto WinForms cursors: 0 is the default arrow, 11 the wait cursor and 13
	''' the app-starting cursor. Any other value raises run-time error 5, after the value has
	''' already been stored in FrmMousePtr.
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
	''' Index of the remote-host result column in lvEvents, set in the Load handler. Subitem 0 is
	''' the item text, so the same number also indexes SubItems, and lvAlarms uses the same column
	''' layout.
	''' </summary>
	Dim SendDeviceColumn As Integer
	Dim SendDeviceColumnMKC As Integer
    ''' <summary>
    ''' Set only after Load has finished. FormClosing saves window size and column widths only when
    ''' it is set, so an aborted load leaves the stored settings untouched.
    ''' </summary>
    Dim alarmviewF_loaded As Boolean
	
    ''' <summary>
    ''' Returns at once when the AlarmData folder already exists. Otherwise it creates the folder
    ''' and moves each alarm-*.dat file from its parent folder into it, leaving a file in place when
    ''' one of the same name is already there. Any I/O error is shown in a message box, and the
    ''' moving stops at that file.
    ''' </summary>
    Private Sub Check_AlarmData()

        Dim afi() As IO.FileInfo
        Dim DirObj As IO.DirectoryInfo

        Try
            If IO.Directory.Exists(AppDir & "AlarmData") Then Exit Sub

            DirObj = IO.Directory.CreateDirectory(AppDir & "AlarmData")
            With DirObj.Parent
                afi = .GetFiles("alarm-*.dat")
            End With

            For i = 0 To afi.Length - 1
                Dim sSource As String = afi(i).FullName
                Dim sCopy As String = AppDir & "AlarmData\" & afi(i).Name
                If Not IO.File.Exists(sCopy) Then
                    IO.File.Move(sSource, sCopy)
                End If
            Next

        Catch ex As Exception
            Call MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' Alarm data is spread over files of 10000 sequence numbers each. The file number is ErLfdNr \
    ''' 10000 and the section is the full number, so 123456 reads section 123456 of alarm-12.dat and
    ''' 9999 reads alarm-0.dat. Returns an empty string when logging is off or the number is below
    ''' 1, so callers treat "" as no stored value.
    ''' </summary>
    Public Function ReadAlarmFile(ByVal ErLfdNr As Integer, ByVal xkey As String) As String

        Dim AlarmFile As String
        Dim AlarmNr As Integer

        If Not LogAlarmData Then Return ""

        If ErLfdNr < 1 Then ReadAlarmFile = "" : Exit Function

        AlarmNr = ErLfdNr \ 10000

        AlarmFile = AppDir & "AlarmData\alarm-" & CStr(AlarmNr) & ".dat"

        ReadAlarmFile = SearchIniString(AlarmFile, CStr(ErLfdNr), xkey, "")

    End Function

    ''' <summary>
    ''' Uses the same file and section layout as ReadAlarmFile. Returns True without writing when
    ''' logging is off and False for numbers below 1. On a failed write it shows a message naming
    ''' the file and returns False; the calls in this form ignore the result.
    ''' </summary>
    Public Function WriteAlarmFile(ByVal ErLfdNr As Integer, ByVal xkey As String, ByVal xText As String) As Boolean

        Dim AlarmFile As String
        Dim AlarmNr As Integer

        If Not LogAlarmData Then Return True

        If ErLfdNr < 1 Then WriteAlarmFile = False : Exit Function

        AlarmNr = ErLfdNr \ 10000

        AlarmFile = AppDir & "AlarmData\alarm-" & CStr(AlarmNr) & ".dat"

        If Not WriteIniString(AlarmFile, CStr(ErLfdNr), xkey, xText) Then
            MsgBox1(USINGX.using1S(lg(1), AlarmFile), MsgBoxStyle.Exclamation, "")
            WriteAlarmFile = False
        Else
            WriteAlarmFile = True
        End If

    End Function

    ''' <summary>
    ''' Guards Refresh_List against re-entry, which can happen because that method pumps messages
    ''' with DoEvents. FormClosing, the double-click handler and Timer3/Timer4 also check it before
    ''' touching the lists.
    ''' </summary>
    Dim RefreshActive As Boolean

    ''' <summary>
    ''' Reads new rows from the event view and distributes them, with the mode chosen by Sort_Desc.
    ''' When Lfd_Nr is 0 (first pass or after a reset), it clears both lists and fills lvEvents with
    ''' history. Otherwise it appends only rows above Lfd_Nr to lvAlarms and handles them as live
    ''' alarms. Lfd_Nr advances to the newest sequence number only when the pass reaches its end.
    ''' </summary>
    Private Sub Refresh_List()


        Dim Anz As Integer
        Dim Fields As String
        Dim Values(,) As String
        Dim ListItem1 As System.Windows.Forms.ListViewItem
        Dim xOutState As OUT_STATE
        Dim LfdNr As Integer
        Dim xEreignisInfo As String
        Dim Sort_Desc As Boolean
        Dim NewMaxLfdNr As Integer
        Dim ANr1 As Integer
        Dim IconNr As Integer
        Dim xEreignisNr As Integer
        Dim ix As Integer
        Dim EreignisDatum As String
        Dim xuText As String
        Dim xDev As Integer
        Dim UserDevNr As Integer
        Dim xSendCallResult As String
        Dim xOutPutText As String
        Dim SuchText, SuchFeld As String
        Dim Anz1 As Integer
        Dim at As Integer
        Dim ze_buchung As Integer
        Dim Flag01 As Boolean
        Dim Flag02 As Boolean
        Dim OutStateFound As Boolean
        Dim xNow As String

        ' Any of these flags turns the whole pass into a no-op, so the refresh is simply skipped
        ' until a later tick.
        If CancelRequest Then Exit Sub
        If RefreshActive Then Exit Sub
        If ConnectInProgress Then Exit Sub
        If UserConnected Then Exit Sub

        RefreshActive = True

        xTimer2(150, 1)

        ' Status panel 3 shows X while the pass runs and is cleared at the exit label.
        stb2.Items(3).Text = "X"

        ReDim Values(1, 1)
        Fields = "max(LfdNr)"
        ' Only the highest sequence number is read first. It fixes the upper bound of this pass,
        ' so rows written during the pass are left for the next one. A failed read sets
        ' CancelRequest, which makes Timer1_Tick close the form.
        If Not ReadXRowsXFields("quadalin.Ereignisse", Fields, "", "", 1, 1, Values, IGNORE_ROWNOTFOUND, Anz, False) Then
            CancelRequest = True : GoTo exxx
        End If

        NewMaxLfdNr = valI(Values(1, 1))
        ' On a first pass, looks back at most 5000 sequence numbers. For example, a maximum of
        ' 12000 gives Lfd_Nr 7000 and the range 7001..12000; a maximum below 5001 clamps the start
        ' to 0, so everything is read.
        If Lfd_Nr = 0 Then
            Lfd_Nr = NewMaxLfdNr - 5000
            If Lfd_Nr < 1 Then Lfd_Nr = 0
            ' Clearing lvAlarms below also needs the alarm indicator reset to its light green idle
            ' colour and the alarm count emptied.
            If lvAlarms.Count > 0 Then
                sh2.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFC0)
                stb2.Items(0).Text = ""
            End If
            lvEvents.ListItems.Clear()
            lvAlarms.ListItems.Clear()
            System.Windows.Forms.Application.DoEvents()
            Sort_Desc = True
        End If

        ' Nothing is new since the last pass, but the exit code still runs so the status bar and
        ' RefreshActive are reset.
        If NewMaxLfdNr <= Lfd_Nr Then GoTo exxx
        ' Ereignisse der Reihe nach bearbeiten...

        Fields = "LfdNr,EreignisDatum,EreignisNr,EreignisLogNr,DeviceNr,LeserNr,DeviceDesc,KartenNr," & "EreignisInfo,ZE_Buchung,StammNr"
        ' Newest-first ordering on the first pass lets the loop stop after the most recent
        ' matching events.
        SuchFeld = "where LfdNr > " & CStr(Lfd_Nr) & " and LfdNr <= " & CStr(NewMaxLfdNr)

        If Sort_Desc Then
            SuchText = "order by LfdNr desc"
        Else
            SuchText = "order by LfdNr"
        End If

        ' Values is sized for the number of sequence numbers in the range, capped at 16000 rows of
        ' 11 fields, and is used 1-based in both dimensions.
        Anz1 = NewMaxLfdNr - Lfd_Nr
        If Anz1 > 16000 Then Anz1 = 16000
        ReDim Values(Anz1, 11)
        ' On a failed read, Lfd_Nr is not advanced, so the next tick asks for the same range
        ' again. A failed first pass sets Lfd_Nr back to 0, so the next tick rebuilds the lists.
        If Not ReadXRowsXFields("quadalin.VEreignisse", Fields, SuchFeld, SuchText, 11, Anz1, Values, IGNORE_ROWNOTFOUND, Anz, False) Then
            If Sort_Desc Then Lfd_Nr = 0
            GoTo exxx
        End If

        ' Values columns follow Fields: 1 LfdNr, 2 EreignisDatum, 3 EreignisNr, 4 EreignisLogNr, 5
        ' DeviceNr, 6 LeserNr, 7 DeviceDesc, 8 KartenNr, 9 EreignisInfo, 10 ZE_Buchung, 11
        ' StammNr.
        For ix = 1 To Anz

            xEreignisNr = valI(Values(ix, 3))

            ANr1 = valI(Values(ix, 5)) ' 20.08.08
            xOutState = OUT_STATE.xNormal

            ' Only devices inside xLoDevNr..xHiDevNr are shown. xDev is the row offset into the
            ' assignment tables, so device xLoDevNr is row 0.
            If Not (ANr1 < xLoDevNr Or ANr1 > xHiDevNr) Then

                ' Event numbers 257 and 258 are folded onto 253 and 254 so they fit the 0..255
                ' range of the assignment tables. Any other number outside that range is dropped.
                If xEreignisNr = 257 Then
                    xEreignisNr = 253
                ElseIf xEreignisNr = 258 Then
                    xEreignisNr = 254
                End If

				If Not (xEreignisNr < 0 Or xEreignisNr > 255) Then
                    xDev = ANr1 - xLoDevNr

                    ' The event is listed only if this device/event pair is enabled in the table
                    ' loaded by Get_xDeviceEventZuo.
                    If xDeviceEventZuo(xDev, xEreignisNr) Then

                        xEreignisInfo = xEventDesc(xEreignisNr)

                        ' The log number picks the icon. For log number 1, a ZE_Buchung value from
                        ' 1 to 4 also appends the matching xZEBucDesc entry in brackets.
                        Select Case Values(ix, 4)
                            Case "0"
                                IconNr = 5 ' weiß
                            Case "1"
                                IconNr = 3 ' gelb
                                ze_buchung = valI(Values(ix, 10))
                                If ze_buchung > 0 And ze_buchung <= 4 Then
                                    xEreignisInfo = xEreignisInfo & " [" & xZEBucDesc(ze_buchung) & "]"
                                End If
                            Case "2"
                                IconNr = 4 ' blau
                            Case "3" ' Out_State
                                IconNr = 2 ' grün
                            Case Else
                                IconNr = 7
                        End Select

                        EreignisDatum = DateTimeDbToGr(Values(ix, 2))

                        ' History rows arrive newest first and each is inserted at index 0, so
                        ' lvEvents ends up with the oldest row at the top and the newest at the
                        ' bottom. Live rows arrive oldest first and are appended, so the oldest
                        ' unacknowledged alarm stays at index 0.
                        If Sort_Desc Then
                            ListItem1 = lvEvents.ListItems.Insert(0, EreignisDatum, IconNr)
                        Else
                            ListItem1 = lvAlarms.ListItems.Add(EreignisDatum, IconNr)

                            Flag01 = True

                            ' The larger of the two auto-confirm settings arms Timer3. That timer
                            ' ticks every 800 ms but acts only once xTimer3(0, 2) returns True.
                            at = MaxI(AutoConfirmAlarm, AutoConfirmAlarmMKC)
                            If at > 0 Then
                                xTimer3(at, 1)
                                Timer3.Interval = 800
                                Timer3.Enabled = True
                            End If

                        End If

                        ' An empty card number becomes a single space, so the subitem still
                        ' carries text.
                        xuText = Values(ix, 8)
                        If xuText = "" Then xuText = " "
                        ' Subitems 1..5 are fixed: reader, card, event description, event info and
                        ' the sequence number. Later code reads the sequence number back from
                        ' SubItems(5).
                        ListItem1.SubItems.Add(Values(ix, 6) & " (" & Values(ix, 7) & ")")
                        ListItem1.SubItems.Add(xuText)
                        ListItem1.SubItems.Add(xEreignisInfo)
                        ListItem1.SubItems.Add(Values(ix, 9))
                        ListItem1.SubItems.Add(Values(ix, 1))

                        LfdNr = valI(Values(ix, 1))

                        If Sort_Desc Then
                            ' History rows that already have a stored XxxText are shown in blue,
                            ' the same mark lvEvents_DblClick sets when its dialog returns OK.
                            If ReadAlarmFile(LfdNr, "XxxText") <> "" Then
                                ListItem1.ForeColor = System.Drawing.Color.Blue ' Visualisierung
                            End If
                        End If

                        ' History rows only show the result stored when the alarm was first sent.
                        ' Live rows are sent now and show Ok, or the failure text returned through
                        ' xSendCallResult.
                        If SendDeviceAnz > 0 Then
                            If Sort_Desc Then
                                xSendCallResult = ReadAlarmFile(LfdNr, "TCP_IP")
                                If xSendCallResult = "" Then xSendCallResult = ("..........")
                                ListItem1.SubItems.Add(xSendCallResult)
                            Else
                                UserDevNr = valI(Values(ix, 11))
                                xSendCallResult = ("..........")
                                If Send_RemoteHost(UserDevNr, ANr1, Values(ix, 2), valI(Values(ix, 3)), xEreignisInfo, Values(ix, 9), Values(ix, 8), Values(ix, 6), xSendCallResult) Then
                                    ListItem1.SubItems.Add("Ok")
                                Else
                                    ListItem1.SubItems.Add(xSendCallResult)
                                End If
                            End If
                        End If

                        ' MKC IONet 10 bzw. Großanzeigentafeln; 01.07.08->

                        If SendDeviceAnzMKC > 0 Then
                            ' History rows show the stored switch-off result if there is one,
                            ' otherwise the switch-on result.
                            If Sort_Desc Then
                                xSendCallResult = ReadAlarmFile(LfdNr, "MKC_IONet0")
                                If xSendCallResult = "" Then
                                    xSendCallResult = ReadAlarmFile(LfdNr, "MKC_IONet1")
                                    If xSendCallResult = "" Then xSendCallResult = ".........."
                                End If
                                ListItem1.SubItems.Add(xSendCallResult)
                            Else
                                ' An assignment value of 255 means no output. Bit 128 switches the
                                ' output off (xOFF) and bit 64 switches it on (xON); the bit is
                                ' stripped to get the output number, so 130 switches output 2 off
                                ' and 66 switches output 2 on. A value with neither bit switches
                                ' that output on but leaves the state xNormal. The bracket text
                                ' shows the output's old and new value.
                                If xDeviceEventDOutZuo(xDev, xEreignisNr) < 255 Then
                                    UserDevNr = xDeviceEventDOutZuo(xDev, xEreignisNr)
                                    xSendCallResult = ("..........")
                                    If (UserDevNr And 128) = 128 Then
                                        xOutState = OUT_STATE.xOFF
                                        UserDevNr = UserDevNr Xor 128
                                        If D_OUT_data(UserDevNr).IO_Value = 0 Then
                                            xOutPutText = "[0 -> 0]"
                                        Else
                                            xOutPutText = "[1 -> 0]"
                                        End If
                                        If Set_D_OUT_MKC_IONet(UserDevNr, False, xSendCallResult) Then
                                            ListItem1.SubItems.Add(USINGX.using2S("D-OUT: # # (--)", str0(UserDevNr, 2), xOutPutText))
                                        Else
                                            ListItem1.SubItems.Add(xSendCallResult)
                                        End If
                                    ElseIf (UserDevNr And 64) = 64 Then
                                        xOutState = OUT_STATE.xON
                                        UserDevNr = UserDevNr Xor 64
                                        If D_OUT_data(UserDevNr).IO_Value = 0 Then
                                            xOutPutText = "[0 -> 1]"
                                        Else
                                            xOutPutText = "[1 -> 1]"
                                        End If
                                        If Set_D_OUT_MKC_IONet(UserDevNr, True, xSendCallResult) Then
                                            ListItem1.SubItems.Add(USINGX.using2S("D-OUT: # # (+)", str0(UserDevNr, 2), xOutPutText))
                                        Else
                                            ListItem1.SubItems.Add(xSendCallResult)
                                        End If
                                    Else
                                        If D_OUT_data(UserDevNr).IO_Value = 0 Then
                                            xOutPutText = "[0 -> 1]"
                                        Else
                                            xOutPutText = "[1 -> 1]"
                                        End If
                                        If Set_D_OUT_MKC_IONet(UserDevNr, True, xSendCallResult) Then
                                            ListItem1.SubItems.Add(USINGX.using2S("D-OUT: # #", str0(UserDevNr, 2), xOutPutText))
                                        Else
                                            ListItem1.SubItems.Add(xSendCallResult)
                                        End If
                                    End If
                                Else
                                    ListItem1.SubItems.Add("..........")
                                End If
                            End If
                        End If

                        ' <-- MKC IONet 10; 01.07.08

                        If Not Sort_Desc Then

                            ' A live alarm is logged at once. AlarmText is the item text plus
                            ' subitems 1..5 joined by " - ", followed by the system time and the
                            ' send results read back from their columns.
                            SuchText = ListItem1.Text
                            For i = 1 To 5
                                SuchText = SuchText & " - " & ListItem1.SubItems(i).Text
                            Next

                            WriteAlarmFile(LfdNr, "AlarmText", SuchText)

                            xNow = SelectNow(Flag02)
                            WriteAlarmFile(LfdNr, "SysDateTime", xNow)

                            If SendDeviceAnz > 0 Then
                                xSendCallResult = ListItem1.SubItems.Item(SendDeviceColumn).Text
                                WriteAlarmFile(LfdNr, "TCP_IP", xSendCallResult)
                            End If

                            ' MKC IONet 10; 01.07.08

                            If SendDeviceAnzMKC > 0 Then
                                xSendCallResult = ListItem1.SubItems.Item(SendDeviceColumnMKC).Text
                                ' Alarms in the OFF state store their output result under
                                ' MKC_IONet0 and all others under MKC_IONet1. lvAlarmsDblClick
                                ' later reads MKC_IONet1 to switch that output back off.
                                If xOutState = OUT_STATE.xOFF Then
                                    WriteAlarmFile(LfdNr, "MKC_IONet0", xSendCallResult)
                                Else
                                    WriteAlarmFile(LfdNr, "MKC_IONet1", xSendCallResult)
                                End If
                            End If

                        End If


                        If Sort_Desc Then

                            ' Stops at 200 history rows; because rows come newest first, these are
                            ' the most recent matching events.
                            If lvEvents.ListItems.Count() >= MAX_LIST_EVENTS Then
                                Exit For
                            End If

                        Else

                            ' A normal alarm requests that the window be raised. An alarm that
                            ' switched an output is shown in red for a second and then
                            ' acknowledged automatically, which moves it straight to lvEvents.
                            If xOutState = OUT_STATE.xNormal Then
                                OutStateFound = True
                            Else
                                sh2.BackColor = System.Drawing.Color.Red
                                pause(1000)
                                lvAlarmsDblClick(True)
                                OutStateItemRemoved = True
                            End If

                        End If

                    End If

                End If

            End If

        Next

        ' Acknowledged alarms are appended at the bottom of lvEvents, so removing index 0 drops
        ' the oldest rows until 200 remain.
        Do While lvEvents.ListItems.Count() > MAX_LIST_EVENTS
            lvEvents.ListItems.RemoveAt(0)
        Loop

        If Sort_Desc Then
            ' Scrolls to and selects the newest history row. The DoEvents calls before and after
            ' let the list repaint.
            If lvEvents.ListItems.Count() > 0 Then
                System.Windows.Forms.Application.DoEvents()
                lvEvents.ListItems(lvEvents.ListItems.Count() - 1).EnsureVisible()
                lvEvents.ListItems(lvEvents.ListItems.Count() - 1).Selected = True
                lvEvents.ListItems(lvEvents.ListItems.Count() - 1).Focused = True
                System.Windows.Forms.Application.DoEvents()

                xNow = SelectNow(Flag02)
                ' If reading the time fails, the pass ends without advancing Lfd_Nr, so the next
                ' tick starts a fresh first pass.
                If Flag02 Then GoTo exxx

                With lvEvents
                    ' Back-fills the alarm file for history rows that have no AlarmText yet, using
                    ' the same text layout as for live alarms. Here any output result is stored
                    ' under MKC_IONet1.
                    For i = 0 To .ListItems.Count() - 1
                        LfdNr = valI(.ListItems(i).SubItems.Item(5).Text)
                        xuText = ReadAlarmFile(LfdNr, "AlarmText")
                        If xuText = "" Then
                            xuText = .ListItems(i).Text
                            For at = 1 To 5
                                xuText = xuText & " - " & .ListItems(i).SubItems(at).Text
                            Next
                            WriteAlarmFile(LfdNr, "AlarmText", xuText)
                            WriteAlarmFile(LfdNr, "SysDateTime", xNow)
                            If SendDeviceAnz > 0 Then
                                xSendCallResult = .ListItems(i).SubItems.Item(SendDeviceColumn).Text
                                WriteAlarmFile(LfdNr, "TCP_IP", xSendCallResult)
                            End If
                            If SendDeviceAnzMKC > 0 Then
                                xSendCallResult = .ListItems(i).SubItems.Item(SendDeviceColumnMKC).Text
                                WriteAlarmFile(LfdNr, "MKC_IONet1", xSendCallResult)
                            End If
                        End If
                    Next
                End With
            End If
        Else
            ' Runs only when the pass added at least one live alarm.
            If Flag01 Then
                Beep()

                If OutStateFound OrElse SetForegroundWindowIfOnOrOff Then
                    If WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                        WindowState = System.Windows.Forms.FormWindowState.Normal
                    End If
                    ' Sets the window topmost (-1) and then back to not-topmost (-2), with flags 3
                    ' keeping size and position. This brings the window in front of others without
                    ' leaving it pinned, and SetForegroundWindow then gives it focus.
                    SetWindowPos(Me.Handle.ToInt32, -1, 0, 0, 0, 0, 3)
                    pause(100)
                    SetWindowPos(Me.Handle.ToInt32, -2, 0, 0, 0, 0, 3)
                    pause(30)
                    SetForegroundWindow(Me.Handle.ToInt32)
                    If lvAlarms.Count > 0 Then
                        sh2.BackColor = System.Drawing.Color.Red
                        stb2.Items(0).Text = USINGX.using1S(lg(2), CStr(lvAlarms.ListItems.Count)) ' Alarme/Stördaten: #
                    End If
                End If

                ' Keeps the oldest alarm selected, since acknowledgement by hand only accepts
                ' index 0.
                If lvAlarms.Count > 0 Then
                    lvAlarms.ListItems(0).Selected = True
                    lvAlarms.ListItems(0).Focused = True
                End If
                xSetFocus(lvAlarms)
            End If

        End If

        ' Sets the high-water mark for the next pass; every GoTo exxx above skips this line.
        Lfd_Nr = NewMaxLfdNr

exxx:

        ' Pumps messages until xTimer2(0, 2) returns True, pairing with the xTimer2(150, 1) call
        ' at the start of the pass.
        Do While Not xTimer2(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop

        ' Panel 2 shows the sequence number up to which events have been checked.
        stb2.Items(2).Text = " " & CStr(Lfd_Nr) & " " ' alle Daten bis dieser Wert geprüft...
        stb2.Items(3).Text = ""

        Erase Values
        ListItem1 = Nothing

        RefreshActive = False

    End Sub

    ''' <summary>
    ''' Shows the state of each MKC-IONet output in status panel 0: red when any output is non-zero,
    ''' dark green otherwise. It also writes the alarm count into sh2 as digits stacked vertically.
    ''' It does nothing when no MKC device is configured, and when the output table is empty it
    ''' shows a not-available message in the language chosen by LGGR.
    ''' </summary>
    Private Sub IONet_StatusInfo()

        Dim i As Integer
        Dim AlarmFound As Boolean
        Dim xStr As String
        Dim Text As String
        Dim LenText As Integer
        Dim ch As String

        If SendDeviceAnzMKC < 1 Then Exit Sub

        If D_OUT_cnt < 1 Then
            stb2.Items(0).ForeColor = System.Drawing.Color.DarkViolet
            If LGGR Then
                stb2.Items(0).Text = USINGX.using1S("<< # ist nicht verfügbar.! >>", "MKC-IONet")
            Else
                stb2.Items(0).Text = USINGX.using1S("<< # is not available.! >>", "MKC-IONet")
            End If
            Exit Sub
        End If

        AlarmFound = False
        xStr = "MKC-IONet: D-OUT: "
        For i = 0 To D_OUT_cnt - 1
            xStr = xStr & USINGX.using2S("# [#]", str0(i, 2), CStr(D_OUT_data(i).IO_Value))
            If i < D_OUT_cnt - 1 Then xStr = xStr & " - "
            If D_OUT_data(i).IO_Value Then
                AlarmFound = True
            End If
        Next

        stb2.Items(0).Text = xStr
        If AlarmFound Then
            stb2.Items(0).ForeColor = System.Drawing.Color.Red
        Else
            stb2.Items(0).ForeColor = System.Drawing.Color.DarkGreen
        End If
        
        If lvAlarms.ListItems.Count() = 0 Then
            sh2.Text = ""
            Exit Sub
        End If

        ' Four line feeds come before the first digit, then each digit gets its own line. For
        ' example, 12 alarms gives vbLf×4, " 1", vbLf, " 2".
        Text = vbLf & vbLf & vbLf
        ch = CStr(lvAlarms.ListItems.Count())
        LenText = Len(ch)
        For i = 1 To LenText
            Text = Text & vbLf & " " & Mid(ch, i, 1)
        Next
        sh2.Text = Text

    End Sub

    Private Sub alarmviewF_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Activated

        lvEvents.Refresh() ' alarmviewF_Activated

    End Sub

    Private Sub alarmviewF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown

        ' F11 fires Timer2 after 10 ms, so the login dialog opens outside this key handler. The
        ' key is ignored while the window is minimized.
        If eventArgs.KeyCode = System.Windows.Forms.Keys.F11 Then
            If WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                Timer2.Interval = 10
                Timer2.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Initialisation order matters. Configuration and description tables are read first, and any
    ''' failure closes the form. Column headers must exist before stored widths are applied, and the
    ''' alarm data folder is prepared before the first Refresh_List. The polling timers start only
    ''' after that pass has run without CancelRequest.
    ''' </summary>
    Private Sub alarmviewF_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load

        Dim Kunde_Name, xuText, xText1 As String
        Dim av, bv As Integer
        Dim Flag01 As Boolean

        Text = AppTitle
        Tag = Text

        Kunde_Name = Get_Field("quadalin.ELS_Config", "Kunden_Name", "", Flag01)
        If Flag01 Then GoTo exitalarmviewF

        ' The title shows the database type; if both flags are set, FBSQL wins because it is
        ' assigned last.
        xuText = "" : If USE_MSSQL Then xuText = "MSSQL - "
        If USE_FBSQL Then xuText = "FBSQL - "
        Text = Tag.ToString & " - " & xuText & Kunde_Name

        karte = Read_VarConfig("C1", Flag01)
        If Flag01 Then GoTo exitalarmviewF
        ' Empty configuration values fall back to the default captions from lg.
        If karte = "" Then karte = lg(3)
        leser = Read_VarConfig("C2", Flag01)
        If Flag01 Then GoTo exitalarmviewF
        If leser = "" Then leser = lg(4)

        If Not Read_EventDesc() Then GoTo exitalarmviewF
        If Not Read_ZEBucDesc() Then GoTo exitalarmviewF
        If Not Read_XDevTypes() Then GoTo exitalarmviewF

        xText1 = Read_VarConfig("I8", Flag01)
        DB_I8Version = valI(xText1)
        If Flag01 Then GoTo exitalarmviewF

        With lvEvents
            .SmallIcons = imgSmallIcons
            .ColumnHeaders.Add(lg(5), 115) ' Ereignisdatum
            .ColumnHeaders.Add(leser, 105) ' Leser
            .ColumnHeaders.Add(karte, 85) ' Karten-Nr.
            .ColumnHeaders.Add(lg(6), 155) ' Meldergruppe
            .ColumnHeaders.Add(lg(7), 130) ' Info
            .ColumnHeaders.Add(lg(8), 65, System.Windows.Forms.HorizontalAlignment.Center) ' Bearb.
            ' Optional columns follow the six fixed ones, so the remote-host column is index 6 and
            ' the MKC column is 6 or 7. Refresh_List adds subitems in the same order, which keeps
            ' the stored indexes valid for both lists.
            If SendDeviceAnz > 0 Then
                .ColumnHeaders.Add(Format2("--> " & lg(9), SendDevice.RemoteHost), 160)
                SendDeviceColumn = .ColumnHeaders.Count() - 1
            End If
            ' MKC IONet 10; 19.06.08 ->
            If SendDeviceAnzMKC > 0 Then
                .ColumnHeaders.Add(Format2("--> MKC-IONet", SendDeviceMKC.RemoteHost), 160)
                SendDeviceColumnMKC = .ColumnHeaders.Count() - 1
            End If
            ' <- MKC IONet 10; 19.06.08
        End With

        With lvAlarms
            .SmallIcons = imgSmallIcons
            .ColumnHeaders.Add(lg(5), 115) ' Ereignisdatum
            .ColumnHeaders.Add(leser, 105) ' Leser
            .ColumnHeaders.Add(karte, 85) ' Karten-Nr.
            .ColumnHeaders.Add(lg(6), 155) ' Meldergruppe
            .ColumnHeaders.Add(lg(7), 130) ' Info
            .ColumnHeaders.Add(lg(8), 65, System.Windows.Forms.HorizontalAlignment.Center) ' Bearb.
            If SendDeviceAnz > 0 Then
                .ColumnHeaders.Add(Format2("--> " & lg(9), SendDevice.RemoteHost), 160)
            End If
            ' MKC IONet 10; 19.06.08 ->
            If SendDeviceAnzMKC > 0 Then
                .ColumnHeaders.Add(Format2("--> MKC-IONet", SendDeviceMKC.RemoteHost), 160)
            End If
            ' <- MKC IONet 10; 19.06.08
        End With

        ' Sizes are stored in twips and converted to pixels, with the current size as the default
        ' when nothing is stored.
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(Me.Width)))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(Me.Height)))))

        ' Both lists share one set of widths, read from ColWidth1..n and never narrower than 600
        ' twips.
        For av = 0 To lvEvents.ColumnHeaders.Count - 1
            bv = CInt(GetSetting(AppTitle, "Settings", "ColWidth" & CStr(av + 1), (CStr(CTwipsX(lvEvents.ColumnHeaders(av).Width)))))
            If bv < 600 Then bv = 600 ' Msg "Ereignisdatum"
            lvEvents.ColumnHeaders(av).Width = CPixelsX(bv)
            lvAlarms.ColumnHeaders(av).Width = CPixelsX(bv)
        Next
        If GetSetting(AppTitle, "Settings", "WindowState", "0") = "2" Then
            WindowState = System.Windows.Forms.FormWindowState.Maximized
        End If

        ' Centres the form on the primary screen.
        Me.Left = ((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - Me.Width) \ 2
        Me.Top = ((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - Me.Height) \ 2

        Me.Show()
        ScreenMousePointer = 11
        pause(100)

        Check_AlarmData()

        xuText = USINGX.using2I("Version #.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        xuText = xuText & "." & My.Application.Info.Version.Build()
        xuText = xuText & "." & My.Application.Info.Version.Revision()

        Try
            xText1 = System.Diagnostics.FileVersionInfo.GetVersionInfo(AppDir & "els5-alarm.exe").FilePrivatePart
        Catch eX As Exception
            Dim xErrr As String = eX.Message
        End Try

        stb2.Items(1).Text = xuText

        ' If MKC-IONet can't be initialised, only its auto-confirm is turned off; the output
        ' column stays.
        If SendDeviceAnzMKC > 0 Then
            If Not Initialize_MKC_IONet() Then
                AutoConfirmAlarmMKC = 0
            End If
            IONet_StatusInfo()
        End If

        ' Without the device/event assignment table no event can pass the filter, so the form
        ' closes.
        If Not Get_xDeviceEventZuo() Then
            ' Großanzeigetableau in ELSKONFIG für ein POS-Gerät *aktivieren*
            GoTo exitalarmviewF
        End If

        Refresh_List()
        If CancelRequest Then GoTo exitalarmviewF

        ' Polls every 10 s, and Timer4 checks once a second for an external refresh request.
        Timer1.Interval = 10000
        Timer1.Enabled = True

        Timer4.Interval = 1000
        Timer4.Enabled = True

        ScreenMousePointer = 0
        alarmviewF_loaded = True

        Exit Sub
exitalarmviewF:
        Me.Close()

    End Sub

    ''' <summary>
    ''' A close during a running refresh is refused and turned into CancelRequest. The next Timer1
    ''' tick then skips the refresh and calls Close again, which goes through once RefreshActive is
    ''' clear.
    ''' </summary>
    Private Sub alarmviewF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        If RefreshActive Then
            CancelRequest = True
            eventArgs.Cancel = True
            Exit Sub
        End If

        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then
            ' Benutzer will das Fenster schliessen...
            Dim xMsg As String = lg(10)
        End If

        ' Timers are stopped before the database connections are dropped, so no tick starts a
        ' query afterwards.
        Timer1.Enabled = False
        Timer4.Enabled = False

        DisconnectQuadalin()
        Stop_els5db()

        If alarmviewF_loaded Then

            ' Size is saved only in normal state. A minimized window is stored as state 0 so it
            ' reopens normal; a maximized one is stored as 2.
            If WindowState = System.Windows.Forms.FormWindowState.Normal Then
                SaveSetting(AppTitle, "Settings", "Width", CStr(CTwipsX(Me.Width)))
                SaveSetting(AppTitle, "Settings", "Height", CStr(CTwipsY(Me.Height)))
                SaveSetting(AppTitle, "Settings", "WindowState", "0")
            Else
                If WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                    SaveSetting(AppTitle, "Settings", "WindowState", "0")
                Else
                    If WindowState = System.Windows.Forms.FormWindowState.Maximized Then
                        SaveSetting(AppTitle, "Settings", "WindowState", "2")
                    End If
                End If
            End If

            Dim af As Integer

            ' Only lvEvents widths are saved; Load applies them to both lists.
            For af = 0 To lvEvents.ColumnHeaders.Count - 1
                SaveSetting(AppTitle, "Settings", "ColWidth" & CStr(af + 1), CStr(CTwipsX(lvEvents.ColumnHeaders(af).Width)))
            Next

        End If

        lvAlarms.ListItems.Clear()
        lvAlarms.ColumnHeaders.Clear()
        lvAlarms.SmallIcons = Nothing

        lvEvents.ListItems.Clear()
        lvEvents.ColumnHeaders.Clear()
        lvEvents.SmallIcons = Nothing

        xDeviceEventZuo = Nothing
        xDeviceEventDOutZuo = Nothing

    End Sub

    ''' <summary>
    ''' Keeps a minimum size of 6000 x 4500 twips and splits the client height above the status bar
    ''' evenly, with lvEvents on top and lvAlarms below. The sh1 and sh2 bars are positioned
    ''' alongside each list. On Error Resume Next lets a failing step be skipped instead of aborting
    ''' the resize.
    ''' </summary>
    Private Sub alarmviewF_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Resize

        Dim Temp As Integer

        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
        On Error Resume Next

        If Me.Width < CPixelsX(6000) Then Me.Width = CPixelsX(6000)
        If Me.Height < CPixelsY(4500) Then Me.Height = CPixelsY(4500)

        lvEvents.Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - CTwipsX(lvEvents.Left))

        sh1.Top = CPixelsY(CTwipsY(lvEvents.Top) + 15)

        ' For example, a client height of 6000 twips with a 300-twip status bar leaves 5640, so
        ' each list gets 2820 twips.
        Temp = CTwipsY(Me.ClientRectangle.Height) - (CTwipsY(stb2.Height) + 60)
        lvEvents.Height = CPixelsY(Temp \ 2)
        sh1.Height = CPixelsY(CTwipsY(lvEvents.Height) - 45)

        lvAlarms.Top = CPixelsY(CTwipsY(lvEvents.Height) + 60)

        sh2.Top = CPixelsY(CTwipsY(lvAlarms.Top) + 15)

        lvAlarms.Width = CPixelsX(CTwipsX(Me.ClientRectangle.Width) - CTwipsX(lvAlarms.Left))
        lvAlarms.Height = lvEvents.Height
        sh2.Height = CPixelsY(CTwipsY(lvAlarms.Height) - 45)

    End Sub

    Private Sub alarmviewF_FormClosed(ByVal eventSender As Object, ByVal eventArgs As FormClosedEventArgs) Handles MyBase.FormClosed

        alarmviewF_loaded = False

    End Sub

    ''' <summary>
    ''' Sorting by column click is refused in both lists, because row order carries the history and
    ''' acknowledgement order.
    ''' </summary>
    Private Sub lvAlarms_ColumnClickX(ByRef SortOk As Boolean) Handles lvAlarms.ColumnClickX
        Beep()
        SortOk = False
    End Sub

    Private Sub lvEvents_ColumnClickX(ByRef SortOk As Boolean) Handles lvEvents.ColumnClickX
        Beep()
        SortOk = False
    End Sub

    ''' <summary>
    ''' With alarm logging on, opens the alarm text dialog for the selected history row and marks
    ''' the row blue when the dialog returns OK.
    ''' </summary>
    Private Sub lvEvents_DblClick() Handles lvEvents.DblClick
        Dim ListItem1 As System.Windows.Forms.ListViewItem
        Dim dlgRet As System.Windows.Forms.DialogResult
        If LogAlarmData Then
            ListItem1 = lvEvents.SelectedItem()
            If Not ListItem1 Is Nothing Then
                Dim alarmtextFInst As New alarmtextF
                dlgRet = alarmtextFInst.ShowDialog()
                pause(100)
                alarmtextFInst.Dispose()
                If dlgRet = System.Windows.Forms.DialogResult.OK Then
                    ListItem1.ForeColor = System.Drawing.Color.Blue
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The static lock and the RefreshActive check stop a second acknowledgement from starting
    ''' while one or a refresh pass is running. Timer3 also comes through this handler.
    ''' </summary>
    Private Sub lvAlarms_DblClick() Handles lvAlarms.DblClick
        Static DblClickLock As Boolean
        If DblClickLock Then Exit Sub
        If RefreshActive Then Exit Sub
        DblClickLock = True
        lvAlarmsDblClick(False)
        DblClickLock = False
    End Sub

    ''' <summary>
    ''' Set when an output-state alarm was acknowledged automatically. While set, each
    ''' acknowledgement re-sorts lvEvents; it is cleared once lvAlarms is empty.
    ''' </summary>
    Dim OutStateItemRemoved As Boolean

    ''' <summary>
    ''' Acknowledges one alarm: stores the acknowledgement time, copies the row to the bottom of
    ''' lvEvents and removes it from lvAlarms. With DeleteOutStateItem it takes the last row, which
    ''' is the alarm Refresh_List just appended. Otherwise only the top row is accepted, and any
    ''' other selection just moves the selection back to row 0.
    ''' </summary>
    Private Sub lvAlarmsDblClick(Optional ByVal DeleteOutStateItem As Boolean = False)
        Dim ListItem1 As System.Windows.Forms.ListViewItem
        Dim ListItem2 As System.Windows.Forms.ListViewItem
        Dim xNow As String
        Dim xOutPutText As String
        Dim xSendCallResult As String
        Dim LfdNr As Integer
        Dim ANr1 As Integer
        Dim Flag01 As Boolean
        If DeleteOutStateItem Then
            ANr1 = lvAlarms.Items.Count() - 1
            If ANr1 < 0 Then Exit Sub
            ListItem1 = lvAlarms.Items(ANr1)
        Else
            ListItem1 = lvAlarms.SelectedItem()
            If ListItem1 Is Nothing Then Exit Sub
            If ListItem1.Index > 0 Then
                MsgBox1(lg(11), MsgBoxStyle.Information, "") ' Wählen Sie immer den obersten Eintrag.
                pause(100)
                lvAlarms.ListItems(0).EnsureVisible()
                lvAlarms.ListItems(0).Selected = True
                lvAlarms.ListItems(0).Focused = True
                Exit Sub
            End If
        End If

        ' SubItems(5) holds the event sequence number written by Refresh_List.
        LfdNr = valI(ListItem1.SubItems(5).Text)

        xNow = SelectNow(Flag01)
        WriteAlarmFile(LfdNr, "AckDateTime", xNow)

        ListItem2 = lvEvents.ListItems.Add(ListItem1.Text, ListItem1.ImageIndex)

        ' Copies every subitem column of the alarm list, so the optional send columns carry over
        ' too.
        For ANr1 = 1 To lvAlarms.ColumnHeaders.Count - 1
            ListItem2.SubItems.Add(ListItem1.SubItems.Item(ANr1))
        Next

        System.Windows.Forms.Application.DoEvents()
        ListItem2.EnsureVisible()
        ListItem2.Selected = True
        ListItem2.Focused = True

        lvAlarms.ListItems.RemoveAt(ListItem1.Index)

        ' Only a manual or Timer3 acknowledgement switches the MKC output back off.
        If Not DeleteOutStateItem Then
            If SendDeviceAnzMKC > 0 Then
                xOutPutText = ReadAlarmFile(LfdNr, "MKC_IONet1") ' D-OUT: 01_10
                ' The stored result must look like "D-OUT: 05 [0 -> 1]": a 7-character prefix, two
                ' digits for the output number and a 9-character bracket part make 18. Results
                ' with a (+) suffix or an error text don't match, so no output is switched for
                ' them.
                If xOutPutText <> "" And Len(xOutPutText) = 18 Then
                    If Mid(xOutPutText, 1, 7) = "D-OUT: " Then
                        ANr1 = valI(Mid(xOutPutText, 8, 2))
                        xSendCallResult = ("..........")
                        If D_OUT_data(ANr1).IO_Value = 0 Then
                            xOutPutText = "[0 -> 0]"
                        Else
                            xOutPutText = "[1 -> 0]"
                        End If
                        If Set_D_OUT_MKC_IONet(ANr1, False, xSendCallResult) Then
                            ListItem2.SubItems.Item(SendDeviceColumnMKC).Text = USINGX.using2S("D-OUT: # #", str0(ANr1, 2), xOutPutText)
                        Else
                            ListItem2.SubItems.Item(SendDeviceColumnMKC).Text = xSendCallResult
                        End If
                        ' The switch-off result is stored under MKC_IONet0, alongside the original
                        ' MKC_IONet1 entry.
                        Dim xText As String = ListItem2.SubItems.Item(SendDeviceColumnMKC).Text
                        WriteAlarmFile(LfdNr, "MKC_IONet0", xText)
                    End If
                End If
            End If
            ' Re-selects whatever lvAlarms still reports as selected after the removal.
            If Not lvAlarms.SelectedItem Is Nothing Then
                ANr1 = lvAlarms.SelectedItem.Index
                lvAlarms.ListItems(ANr1).Selected = True
                lvAlarms.ListItems(ANr1).Focused = True
            End If
        End If

        ListItem2 = Nothing

        ListItem1 = Nothing

        ' An empty alarm list returns the indicator to light green; otherwise the status bar shows
        ' the remaining count.
        If lvAlarms.ListItems.Count() = 0 Then
            sh2.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFC0)
            stb2.Items(0).Text = ""
        Else
            stb2.Items(0).Text = USINGX.using1S(lg(2), CStr(lvAlarms.ListItems.Count)) ' Alarme/Stördaten: #
        End If
        IONet_StatusInfo()

        If OutStateItemRemoved Then
            ' Column 5 is the sequence number, so sorting on it puts auto-acknowledged rows back
            ' into event order; SortKey is then reset to -1.
            lvEvents.SortKey = 5 : lvEvents.Sort()
            lvEvents.SortKey = -1
            If lvAlarms.ListItems.Count() = 0 Then
                OutStateItemRemoved = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Polling entry, also called from Timer4. The static lock prevents overlapping ticks while
    ''' Refresh_List pumps messages. The wait cursor is shown only for a first pass (Lfd_Nr 0), and
    ''' only if the cursor is currently 0.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Timer1.Tick
        Static TickLock As Boolean
        If TickLock Then Exit Sub
        TickLock = True
        Dim Flag01 As Boolean

        If Lfd_Nr = 0 Then
            If ScreenMousePointer = 0 Then
                ScreenMousePointer = 11
                Flag01 = True
            End If
        End If

        Refresh_List()
        IONet_StatusInfo()

        If Flag01 Then ScreenMousePointer = 0

        ' CancelRequest, set by a failed read or a refused close, stops both timers and closes the
        ' form from here.
        If CancelRequest Then
            Timer1.Enabled = False
            Timer4.Enabled = False
            Me.Close()
        End If

        TickLock = False
    End Sub

    ''' <summary>
    ''' One-shot timer: it disables itself first, then shows the login dialog and, if LoginOk is
    ''' set, the event assignment dialog.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Timer2.Tick


        Timer2.Enabled = False

        MousePointer = 11

        ' This line acts on the default loginF instance, not on loginFInst created below.
        loginF.Tag = "" ' Reset Userpasswort

        MousePointer = 0

        Dim loginFInst As New loginF
        loginFInst.ShowDialog()
        pause(100)
        loginFInst.Dispose()

        If LoginOk Then
            System.Windows.Forms.Application.DoEvents()
            eventzuoF.ShowDialog()
            pause(100)
            eventzuoF.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Auto-confirm acts only once xTimer3(0, 2) returns True. It then acknowledges the top alarm
    ''' by the same path as a double-click and stays enabled while alarms remain, so alarms are
    ''' confirmed one per tick, oldest first.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Timer3.Tick

        If Not xTimer3(0, 2) Then Exit Sub

        If CancelRequest Then Exit Sub
        If RefreshActive Then Exit Sub
        If ConnectInProgress Then Exit Sub
        If UserConnected Then Exit Sub

        If lvAlarms.Count = 0 Then Timer3.Enabled = False : Exit Sub

        lvAlarms.ListItems(0).Selected = True
        lvAlarms.ListItems(0).Focused = True
        lvAlarms_DblClick()

        Timer3.Enabled = lvAlarms.Count() > 0

    End Sub
    ''' <summary>
    ''' Lets other programs request an immediate refresh. When the global atom CHECK_ALARM5_EVENT
    ''' exists, a Timer1 tick runs at once and the atom is deleted, consuming the request;
    ''' GlobalFindAtom returns 0 when the atom is absent.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick

        Static InProgress As Boolean
        Dim chLock As String
        Dim GlobalAtom As Short

        If CancelRequest Then Exit Sub
        If RefreshActive Then Exit Sub
        If ConnectInProgress Then Exit Sub
        If UserConnected Then Exit Sub

        If InProgress Then Exit Sub
        InProgress = True

        ' The name is passed with a trailing null character for the API call.
        chLock = "CHECK_ALARM5_EVENT" & vbNullChar
        GlobalAtom = GlobalFindAtom(chLock)

        If GlobalAtom Then
            Timer1_Tick(Me, New EventArgs)
            GlobalAtom = GlobalDeleteAtom(GlobalAtom)
        End If

        InProgress = False

    End Sub

End Class
