' Shows the entries recorded as present in one area by joining quadalin.Stamm_OtherData with
' quadalin.Stamms. It lists only rows whose reader belongs to line xLineNr and shows each entry's
' elapsed time, corrected by an hour on daylight-saving switch days. The user can remove selected
' entries; each removal is journalized, and the batch is committed or rolled back as a whole.
' Menu, toolbar, context-menu and Delete-key handlers only store an action code in Timer1Action
' and start Timer1, whose tick runs the work after the handler returns. Load restores size and
' window state from settings, Shown reads the area number from Tag and fills the list, and Unload
' saves the size and state again.
Imports galrarel.ctrl_lv
Imports System.Globalization
Friend Class aufenthaltF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Find window for the list, opened through Find_lv and released in Unload through
    ''' UnloadFindForm.
    ''' </summary>
    Private f1 As findlvF
    ''' <summary>
    ''' Set to ulLoading in Load, ulUser at the end of Shown and ulUnload just before Close in
    ''' Unload.
    ''' </summary>
    Private UnloadMode As CONFIG.UnloadModeEnum = CONFIG.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing value of MousePointer; anything other than 0 means an operation is running, and
    ''' DeleteFromOtherData uses that to refuse reentry.
    ''' </summary>
    Private FormMousePtr As Integer

    ''' <summary>
    ''' Action code read once by Timer1_Tick: 2 hides the form, 3 removes the selection, 4 opens
    ''' search and 5 reloads the list.
    ''' </summary>
    Private Timer1Action As Integer
    ''' <summary>
    ''' Area number taken from Tag in Shown; it feeds every query filter and every AreaCtrl_ lookup,
    ''' and only 1 to 4 triggers a load.
    ''' </summary>
    Private xarea As Integer
    ''' <summary>
    ''' Escape hides the form only if its KeyDown was also seen here without Shift, so an Escape
    ''' pressed elsewhere whose KeyUp arrives here does nothing.
    ''' </summary>
    Private EscKeyDown As Boolean
    Private DelKeyDown As Boolean
    ''' <summary>
    ''' Makes the setup in Load run once and lets Unload skip cleanup and settings once the form has
    ''' been disposed.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Clears the list, releases the find form and saves the geometry, then closes with UnloadMode
    ''' set to ulUnload; nothing is saved while the window is minimized.
    ''' </summary>
    Public Sub Unload()

        If FormLoaded Then

            lvStamms.Clear(True)
            Call UnloadFindForm(f1)

            'ORIGA
            If (Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized) Then
                ' When maximized only the state is written, so the last stored normal width and
                ' height survive for the next restore.
                If (Me.WindowState = System.Windows.Forms.FormWindowState.Maximized) Then
                    Call SaveSetting(AppTitle, "Settings", "aufenthaltF_WindowState", CStr(System.Windows.Forms.FormWindowState.Maximized))
                Else
                    ' Size is stored in twips and converted back with CPixelsX/CPixelsY in Load,
                    ' where 9900 by 6300 are the defaults.
                    Call SaveSetting(AppTitle, "Settings", "aufenthaltF_Width", CTwipsX(Me.Width))
                    Call SaveSetting(AppTitle, "Settings", "aufenthaltF_Height", CTwipsY(Me.Height))
                    Call SaveSetting(AppTitle, "Settings", "aufenthaltF_WindowState", CStr(System.Windows.Forms.FormWindowState.Normal))
                End If
            End If

        End If

        UnloadMode = CONFIG.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the legacy pointer codes onto WinForms cursors: 0 default, 11 wait, 13 app-starting;
    ''' any other value raises VB runtime error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            'ORIGA
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
            'ORIGA
            Select Case FormMousePtr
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
    ''' Sets HandleSummerTime when this year's daylight-saving start falls in March at hour 2 and
    ''' its end in October at hour 3. Then, if today is the last Sunday of March or of October, it
    ''' records whether the clock has already passed hour 2; Get_Aufenthalt uses these flags to
    ''' correct elapsed times.
    ''' </summary>
    Private Sub Check_Summertime()

        Dim dlch As System.Globalization.DaylightTime

        dlch = TimeZone.CurrentTimeZone.GetDaylightChanges(Now.Year)

        Dim d As Date
        With dlch
            d = .Start
            Dim d2 As Date = .End

            If (d.Month = 3 AndAlso d.Hour = 2) AndAlso (d2.Month = 10 AndAlso d2.Hour = 3) Then
                HandleSummerTime = True
            End If

        End With

        ' The four day flags are reset on every call, so they describe only the current day and
        ' hour.
        LastSundayInMarch = False
        SummertimeSwitchedOn = False
        LastSundayInOctober = False
        SummertimeSwitchedOff = False

        If HandleSummerTime Then
            ' TimeString is hh:mm:ss; only the hour is compared, e.g. "03:10:00" gives h = 3,
            ' which counts as switched, while "02:59:00" does not.
            Dim hhmmss As String = Mid(TimeString, 1, 5)
            Dim h As Integer = valI(Mid(hhmmss, 1, 2))
            Dim m As Integer = valI(Mid(hhmmss, 4, 2))
            If IsLastSundayInMarch() Then

                LastSundayInMarch = True

                If (h > 2) Then SummertimeSwitchedOn = True

            Else

                If IsLastSundayInOctober() Then

                    LastSundayInOctober = True

                    If (h > 2) Then SummertimeSwitchedOff = True

                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads MandantNr of the Stamms row; callers must check DbError before trusting the returned
    ''' number.
    ''' </summary>
    Private Function Get_StammMndt(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
        Dim MandantNr As Integer
        Dim s_verb As String = "MandantNr"
        Dim s_cond As String = "where StammNr=" & StammNr
        MandantNr = Get_Result("quadalin.Stamms", s_verb, s_cond, DbError)
        Get_StammMndt = MandantNr
    End Function
    ''' <summary>
    ''' Writes a "U" journal line for TBL_AUFENTHALT under the entry's MandantNr; if the MandantNr
    ''' lookup fails the function returns its default False, and the delete loop stops.
    ''' </summary>
    Private Function Journalize_Remove(ByVal StammNr As Integer) As Boolean
        Dim JournalText As String = Get_KartenName50(StammNr) & " : (--) " & AreaCtrl_AreaDesc(xarea)
        Dim MandantNr As Integer
        Dim DbError As Boolean
        MandantNr = Get_StammMndt(StammNr, DbError)
        If (Not DbError) Then
            Journalize_Remove = Write_Journal("U", TBL_AUFENTHALT, JournalText, bediener, MandantNr, False)
        End If
    End Function

    ''' <summary>
    ''' Asks once for confirmation, then walks the selected items in order. With an area minute
    ''' limit set, it re-reads each start time, refreshes the time column and deletes only entries
    ''' past the limit. Each delete is journalized. A full pass commits and reloads the list at the
    ''' last position; any early stop rolls back all deletions of the batch.
    ''' </summary>
    Private Sub DeleteFromOtherData()

        Dim Updated, xerror, DelError As Boolean

        Dim LI As System.Windows.Forms.ListViewItem = Nothing

        ' A nonzero pointer means another action is still running, so the call does nothing.
        If (MousePointer <= 0) Then

            MousePointer = 11

            If (lvStamms.SelectCount = 0) Then

                Beep()
            Else
                Dim caption As String = AreaCtrl_AreaDesc(xarea)
                caption = using2S(lg(243), caption, lvStamms.SelectedItemsString(3, ","))
                If (MsgBox1(caption, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes) Then
                    Dim stmsT As String = "quadalin.Stamm_OtherData"
                    Dim s1 As String
                    Dim s2 As String
                    Dim s3 As String
                    ' The index starts at -1 and is incremented first, so the first pass reads
                    ' item 0; reaching SelectCount is the only normal exit and sets zDone.
                    Dim yindex As Integer = -1
                    Dim zDone As Boolean = False
                    Do
                        Call incrI(yindex, 1)
                        If (yindex >= lvStamms.SelectCount) Then
                            zDone = True
                            Exit Do
                        End If
                        LI = lvStamms.SelectedItems.Item(yindex)
                        Dim zOk As Boolean = True
                        Dim zSkip As Boolean = False
                        Dim yMinutes As Integer
                        Dim StammNr, READER_NR As Integer
                        ' Column 1 holds StammNr and column 6 the reader ID, as filled in by
                        ' Get_Aufenthalt.
                        StammNr = valI(LI.SubItems.Item(1).Text)
                        READER_NR = valI(LI.SubItems.Item(6).Text)
                        ' A limit of 0 means no limit: zOk stays True and the entry is deleted
                        ' without reading its time.
                        If (AreaCtrl_Minutes(xarea) <> 0) Then
                            s1 = "STOD_T1"
                            s3 = "where StammNr=" & StammNr
                            s3 = s3 & " and (STOD_I1=" & xarea & ")"
                            ' Same filter as the listing query, so only rows the list could show
                            ' are considered.
                            s3 = s3 & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
                            s3 = s3 & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
                            s2 = Get_Field(stmsT, s1, s3, xerror)
                            If (xerror) Then Exit Do
                            ' An empty result means no matching row is left; the item is skipped
                            ' without deleting and without stopping the batch.
                            If (s2 <> "") Then
                                yMinutes = SelectMinutesToNow(s2)
                                If LI.SubItems.Count > 3 Then
                                    LI.SubItems.Item(3).Text = hm60(yMinutes)
                                Else
                                    LI.SubItems.Insert(3, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, hm60(yMinutes)))
                                End If
                                ' Example: limit 120 and 150 minutes elapsed gives zOk True and
                                ' the row is deleted; 90 minutes elapsed blocks it.
                                zOk = (yMinutes > AreaCtrl_Minutes(xarea))
                            Else
                                zSkip = True
                            End If
                        End If
                        If zOk Then
                            s3 = "delete from quadalin.Stamm_OtherData"
                            s3 = s3 & " where (STOD_I1=" & xarea & ")"
                            s3 = s3 & " and (StammNr=" & StammNr & ")"
                            s3 = s3 & " and " & using1I("(STOD_C1 = #)", READER_NR)
                            ' A failed delete stops the loop with zDone False, so rows deleted
                            ' earlier in this batch are rolled back below.
                            If Not SQL_ExecDeleteStatement("quadalin.Stamm_OtherData", "", s3, 0, DelError, "", -1, False) Then Exit Do
                            Updated = True
                            If Not Journalize_Remove(StammNr) Then Exit Do
                        ElseIf Not zSkip Then
                            LI.ForeColor = System.Drawing.Color.Red
                            LI.EnsureVisible()
                            LI.Selected = False
                            pause(200)
                            LI.Selected = True
                            pause(200)
                            LI.Selected = False
                            pause(200)
                            LI.Selected = True
                            pause(200)
                            LI.Selected = False
                            Exit Do
                        End If
                    Loop
                    If zDone Then
                        If Updated Then
                            If Commit() Then Updated = False
                        End If
                        Dim k As Integer
                        ' LI is the last item processed, and its index lets the reloaded list
                        ' return to the same place; Get_Aufenthalt clamps it if the list got
                        ' shorter.
                        If (LI Is Nothing) Then
                            k = -1
                        Else
                            k = LI.Index
                        End If
                        Call Get_Aufenthalt(k)
                    End If
                End If
            End If
            ' Reached with Updated still True after any early exit or a failed Commit, so partial
            ' work is never left uncommitted.
            If Updated Then Rollback()
            MousePointer = 0
        End If

    End Sub
    ''' <summary>
    ''' Reads Beschreibung and LeserNr of one device into the ByRef outputs. If the device is
    ''' missing, they become lg(42) and an empty string; if the read fails, they stay unchanged and
    ''' the result is False.
    ''' </summary>
    Private Function Get_DeviceDescLeserNr(ByVal DeviceNr As Integer, ByRef DeviceDesc As String, ByRef LeserNr As String) As Boolean

        Dim xRows As Integer
        Dim xField As Integer
        Dim xData(,) As String
        Dim tablesT, fieldsT, condT, orderT As String
        xField = 2
        xRows = 1
        ' The data array is used 1-based, so the single row and both fields sit at index 1.
        ReDim xData(xRows, xField)

        tablesT = "quadalin.Devices"
        fieldsT = "Beschreibung,LeserNr"
        condT = "where DeviceNr=" & DeviceNr
        orderT = ""

        Dim RowCount As Integer
        Dim ErrorOccured As Boolean
        Dim StoreIsEmpty As Boolean

        If ReadXRowsXFields(tablesT, fieldsT, condT, orderT, _
                          xField, xRows, xData, _
                          100, ErrorOccured, RowCount, StoreIsEmpty, 0) Then
            If RowCount = 0 Then
                DeviceDesc = lg(42)
                LeserNr = ""
            Else
                DeviceDesc = xData(1, 1)
                LeserNr = xData(1, 2)
            End If
            Get_DeviceDescLeserNr = True
        End If

        xData = Nothing

    End Function
    ''' <summary>
    ''' Rebuilds the list for the current area. It recomputes the daylight-saving flags, writes a
    ''' title with timestamp, area and limit, then sizes the data array by a count query and reads
    ''' the rows. When there are no rows it returns True before the status-bar count is updated.
    ''' xIndex, if given, is the item to scroll to and focus afterwards.
    ''' </summary>
    Private Function Get_Aufenthalt(Optional ByVal xIndex As Integer = -1) As Boolean

        Dim xField As Integer
        Dim xData(,) As String
        Dim z, Entry, LineNr As Integer
        Dim tablesT, fieldsT, orderT, condT, ltxt, KEY, header As String
        Get_Aufenthalt = False

        Dim LI As System.Windows.Forms.ListViewItem
        Dim D1 As String
        Dim DeviceDesc As String = ""
        Dim LeserNr As String = ""

        'ORIGA2
        On Error GoTo bye_on_error

        If (lvStamms.Count > 0) Then
            lvStamms.Clear(False)
            pause(200)
        End If
        Call Check_Summertime()
        ' Title example: "<date time> - <area label>: <area description> (<limit as h:mm>)", with
        ' the bracket part only when a limit exists.
        header = DateTimeDbToGrSS(DateTimeToDB()) & " - "
        header = header & lg(198) & ": " & AreaCtrl_AreaDesc(xarea)
        If (AreaCtrl_Minutes(xarea) <> 0) Then
            header = header & " (" & hm60(AreaCtrl_Minutes(xarea)) & ")"
        End If
        lblTitle.Text = header

        tablesT = "quadalin.Stamm_OtherData od,quadalin.Stamms st"
        fieldsT = "od.StammNr,od.STOD_I2,od.STOD_T1,od.STOD_C1,od.STOD_C2,"
        fieldsT = fieldsT & "st.TransponderTyp,st.KartenNr,st.Name,st.Vorname"
        condT = "where od.STOD_I1=" & xarea
        condT = condT & " and ((od.STOD_I2 >0) or (od.STOD_I2 = -2))"
        condT = condT & " and (st.StammNr=od.StammNr)"

        Dim xErrorOccured As Boolean
        ' Counting first sizes xData exactly, and Entry also caps how many rows ReadXRowsXFields
        ' may return.
        Entry = Get_Count(tablesT, condT, 0, xErrorOccured)
        If (xErrorOccured) Then Exit Function
        If Entry = 0 Then
            Get_Aufenthalt = True
            Exit Function
        End If
        ' Nine fields in fieldsT order: StammNr, STOD_I2 (the row's own minute limit), STOD_T1
        ' (start time), STOD_C1 (reader ID), STOD_C2, TransponderTyp, KartenNr, Name and Vorname.
        xField = 9
        ReDim xData(Entry, xField)

        orderT = "order by od.STOD_T1,od.STOD_C2"

        Dim RowCount As Integer
        Dim ErrorOccured As Boolean
        Dim StoreIsEmpty As Boolean

        If ReadXRowsXFields(tablesT, fieldsT, condT, orderT, xField, Entry, xData, _
                                100, ErrorOccured, RowCount, StoreIsEmpty, 0) Then

            For i As Integer = 1 To RowCount

                Dim xxStammNr, xxMaxMinutes, xxMinutes, xxLeserID As Integer
                Dim xxTransponderTyp, xxDevice, xxKey As String
                Dim xxIN10, xxOpenDoor As Boolean
                xxStammNr = valI(xData(i, 1))
                xxMaxMinutes = valI(xData(i, 2))
                ' The start time is cut to its first 19 characters before any minute calculation
                ' or display.
                D1 = Mid(xData(i, 3), 1, 19)
                xxLeserID = valI(CStr(xData(i, 4)))
                LineNr = Get_LineNr(xxLeserID, xErrorOccured)
                If (xErrorOccured) Then Exit Function

                ' Rows whose reader belongs to another line are skipped, so the list can hold
                ' fewer items than Entry.
                If (LineNr = xLineNr) Then

                    ' STOD_C2 codes "2A" and "2B" matter only for the October correction below.
                    xxOpenDoor = (xData(i, 5) = "2A")
                    xxIN10 = (xData(i, 5) = "2B")
                    xxTransponderTyp = xData(i, 6)
                    xxDevice = xData(i, 7)
                    xxKey = xData(i, 8)
                    If Not (xData(i, 9) = "") Then
                        xxKey = xxKey & ", " & xData(i, 9)
                    End If
                    Call Get_DeviceDescLeserNr(xxLeserID, DeviceDesc, LeserNr)
                    ' Picks the small-icon index from the transponder type; any unlisted type gets
                    ' icon 2.
                    Select Case xxTransponderTyp
                        Case "00", "01" 'NORMAL
                            z = 4
                        Case "02"
                            z = 5
                        Case "03" '"Tagschluessel"
                            z = 6
                        Case "0A" 'bluebag
                            z = 7
                        Case "0C" 'E-PUR
                            z = 8
                        Case "2A"
                            z = 9
                        Case "2B"
                            z = 10
                        Case Else
                            z = 2
                    End Select
                    ' Key is "SID-" plus StammNr; column 0 shows KartenNr, with Vorname appended
                    ' after a comma when present.
                    KEY = "SID-" & xxStammNr
                    LI = lvStamms.ListItems.Add(KEY, xxKey, z)
                    If (i = 1) Then LI.Selected = False
                    ' Each column 1 to 7 is overwritten if the subitem exists and inserted
                    ' otherwise, which keeps the indices that DeleteFromOtherData reads.
                    If LI.SubItems.Count > 1 Then
                        LI.SubItems.Item(1).Text = xxStammNr
                    Else
                        LI.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xxStammNr))
                    End If
                    If LI.SubItems.Count > 2 Then
                        LI.SubItems.Item(2).Text = xxDevice
                    Else
                        LI.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xxDevice))
                    End If
                    ' On the last Sunday of March, after the switch, rows with hFrom above 0 lose
                    ' 60 minutes; e.g. 150 becomes 90 and the row turns blue. On the last Sunday
                    ' of October, after the switch, rows with hFrom above 0 gain 60. Between -60
                    ' and 0, only open-door rows gain 60; IN10 rows are only recolored.
                    xxMinutes = SelectMinutesToNow(D1)
                    If (HandleSummerTime) Then
                        If (LastSundayInMarch) Then
                            If Not SummertimeSwitchedOn Then
                                'Sommerzeit wird eingestellt (ca. 02:00)
                                SummertimeSwitchedOn = (valI(Mid(TimeString, 1, 2)) > 2)
                            End If
                            Dim hFrom As Integer = SelectMinutesToHour2(D1)
                            If (hFrom > 0) AndAlso SummertimeSwitchedOn Then
                                'Sommerzeit wurde umgestellt
                                xxMinutes = xxMinutes - 60
                                LI.ForeColor = System.Drawing.Color.Blue
                            End If
                        ElseIf (LastSundayInOctober) Then
                            If Not SummertimeSwitchedOff Then
                                'Sommerzeit wird ausgestellt (ca. 02:00)
                                SummertimeSwitchedOff = (valI(Mid(TimeString, 1, 2)) > 2)
                            End If
                            Dim hFrom As Integer = SelectMinutesToHour2(D1)
                            If (hFrom > 0) Then
                                If (SummertimeSwitchedOff) Then
                                    'Sommerzeit wurde umgestellt
                                    xxMinutes = xxMinutes + 60
                                    LI.ForeColor = System.Drawing.Color.Blue
                                End If
                            ElseIf (hFrom > -60) Then
                                If SummertimeSwitchedOff Then
                                    If (xxOpenDoor) Then
                                        xxMinutes = xxMinutes + 60
                                        LI.ForeColor = System.Drawing.Color.Blue
                                    ElseIf (xxIN10) Then
                                        LI.ForeColor = System.Drawing.ColorTranslator.FromOle(&HC000C0)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If LI.SubItems.Count > 3 Then
                        LI.SubItems.Item(3).Text = hm60(xxMinutes)
                    Else
                        LI.SubItems.Insert(3, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, hm60(xxMinutes)))
                    End If
                    If LI.SubItems.Count > 4 Then
                        LI.SubItems.Item(4).Text = DateTimeDbToGr(D1, False)
                    Else
                        LI.SubItems.Insert(4, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, DateTimeDbToGr(D1, False)))
                    End If
                    If LI.SubItems.Count > 5 Then
                        LI.SubItems.Item(5).Text = DeviceDesc
                    Else
                        LI.SubItems.Insert(5, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, DeviceDesc))
                    End If
                    If LI.SubItems.Count > 6 Then
                        LI.SubItems.Item(6).Text = xxLeserID
                    Else
                        LI.SubItems.Insert(6, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, xxLeserID))
                    End If
                    If LI.SubItems.Count > 7 Then
                        LI.SubItems.Item(7).Text = LeserNr
                    Else
                        LI.SubItems.Insert(7, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, LeserNr))
                    End If
                    ' Compared with the row's own STOD_I2 limit, not the area limit; only the time
                    ' column turns pink, which needs UseItemStyleForSubItems off.
                    If (xxMinutes > xxMaxMinutes) Then
                        LI.UseItemStyleForSubItems = False
                        LI.SubItems.Item(3).ForeColor = System.Drawing.Color.DeepPink
                    End If


                End If

            Next i


        End If

        ' Clamps the requested index, e.g. 5 with three items left becomes 2.
        If (xIndex >= 0) AndAlso (lvStamms.Count > 0) Then
            If xIndex >= lvStamms.Count Then xIndex = lvStamms.Count - 1
            lvStamms.ListItems.Item(xIndex).EnsureVisible()
            lvStamms.ListItems.Item(xIndex).Focused = True
        End If

        ' Status-bar text counts the items actually listed, not Entry.
        sb1.Items.Item(0).Text = using1I(lg(242), lvStamms.ListItems.Count)

        Get_Aufenthalt = True

bye:
        xData = Nothing
        LI = Nothing
        Exit Function
' Shows the function name, error number and description, then resumes at bye to release the
' arrays; the result stays False.
bye_on_error:
        ltxt = "Function: " & Me.Name & ".Get_Aufenthalt()" & vbNewLine
        ltxt = ltxt & lg(145) & ": " & Err.Number & vbNewLine & Err.Description
        MsgBox(ltxt, MsgBoxStyle.Exclamation)
        Resume bye
    End Function


    ''' <summary>
    ''' Remembers Escape and Delete only when Shift is up; Delete queues action 3 through the timer,
    ''' like the Remove menu.
    ''' </summary>
    Private Sub aufenthaltF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If Not eventArgs.Shift Then
            EscKeyDown = (eventArgs.KeyCode = System.Windows.Forms.Keys.Escape)
            DelKeyDown = (eventArgs.KeyCode = System.Windows.Forms.Keys.Delete)
        Else
            EscKeyDown = False
            DelKeyDown = False
        End If


        If (DelKeyDown) Then
            Timer1Action = 3
            Timer1.Enabled = True
        End If
    End Sub
    Private Sub aufenthaltF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        ' Escape hides the form rather than closing it, and only without modifiers.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.Escape
                    If (EscKeyDown) Then Me.Hide()
                Case Else

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Outside areas 1 to 4 the list stays empty; DoEvents lets the form paint before the query
    ''' runs under the wait cursor.
    ''' </summary>
    Private Sub aufenthaltF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        MousePointer = 11
        EscKeyDown = False
        xarea = valI(Me.Tag)
        If Not ((xarea < 1) Or (xarea > 4)) Then
            Call System.Windows.Forms.Application.DoEvents()
            Call Get_Aufenthalt()
        End If
        MousePointer = 0
        UnloadMode = CONFIG.UnloadModeEnum.ulUser

    End Sub
    ''' <summary>
    ''' One-time setup: restores size from settings, keeps it no smaller than areaconfigF and no
    ''' larger than the screen, and centers it. Then it restores the window state, builds eight
    ''' columns, localizes the menus, fills the context menu and toolbar, and starts the clock
    ''' timer.
    ''' </summary>
    Private Sub aufenthaltF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'ORIGA
        If (FormLoaded = False) Then
            FormLoaded = True
            UnloadMode = CONFIG.UnloadModeEnum.ulLoading

            Me.Text = AppTitle & " - " & lg(18)
            lblTitle.Text = ".........."

            'ORIGA2
            Me.Width = CPixelsX(valI(GetSetting(AppTitle, "Settings", "aufenthaltF_Width", "9900")))
            Me.Height = CPixelsY(valI(GetSetting(AppTitle, "Settings", "aufenthaltF_Height", "6300")))
            If Me.Width < areaconfigF.Width Then
                Me.Width = areaconfigF.Width
            End If
            If Me.Height < areaconfigF.Height Then
                Me.Height = areaconfigF.Height
            End If
            If (Me.Width > ScreenWidth()) Then Me.Width = ScreenWidth()
            If (Me.Height > ScreenHeight()) Then Me.Height = ScreenHeight()

            Call CenterForm(Me)

            ' A missing setting gives "0", which is passed to CFormWindowState.
            Dim dummy As String = GetSetting(AppTitle, "Settings", "aufenthaltF_WindowState", "0")
            'ORIGA2
            Me.WindowState = CFormWindowState(valI(dummy))
            lvStamms.SmallIcons = imgSmallIcons

            ' Column order must match the subitem indices used elsewhere: 1 StammNr, 3 elapsed
            ' time, 6 reader ID.
            With lvStamms.ColumnHeaders
                .Add(lg(239), CPixelsX(2400))
                .Add(lg(87), CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
                .Add(lg(240), CPixelsX(1080))
                .Add(Format2(lg(177), lg(18)), CPixelsX(1350), System.Windows.Forms.HorizontalAlignment.Right)
                .Add(lg(241) & " ", CPixelsX(1710), System.Windows.Forms.HorizontalAlignment.Center)
                .Add(lg(201), CPixelsX(2070))
                .Add(lg(91), CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
                .Add(lg(240), CPixelsX(1080))
            End With
            lvStamms.MultiSelect = True

            'ORIGA
            mFile.Text = "&" & lg(232)
            ' Print is hidden, but toolbar item 1 still takes its tooltip from the Print text.
            mFile_Print.Visible = False
            mFile_x1.Visible = False
            mFile_Exit.Text = "&" & lg(223)
            mEdit.Text = lg(233)
            mEdit_Remove.Text = "&" & lg(206)
            mEdit_Search.Text = "&" & lg(234)
            mEdit_Refresh.Text = "&" & lg(238)

            mEdit2_Remove.Text = lg(206)
            mEdit2_Search.Text = lg(234)
            mEdit2_Refresh.Text = lg(238)

            With cmStrip.Items
                .Add(mEdit2_Remove)
                .Add(mEdit2_Search)
                .Add(mEdit2_x1)
                .Add(mEdit2_Refresh)
            End With
            lvStamms.ContextMenuStrip = cmStrip

            lvStamms.DisableBackColorAutoSet = True

            'ORIGA
            tbToolBar.Items(1).ToolTipText = RemoveShortCut(mFile_Print.Text)
            tbToolBar.Items(2).ToolTipText = RemoveShortCut(mFile_Exit.Text)
            tbToolBar.Items(4).ToolTipText = RemoveShortCut(mEdit_Remove.Text)
            tbToolBar.Items(5).ToolTipText = RemoveShortCut(mEdit_Search.Text)
            tbToolBar.Items(7).ToolTipText = RemoveShortCut(mEdit_Refresh.Text)


            tbToolBar.Items(1).ImageIndex = 0
            tbToolBar.Items(2).ImageIndex = 2
            tbToolBar.Items(4).ImageIndex = 1
            tbToolBar.Items(5).ImageIndex = 3
            tbToolBar.Items(7).ImageIndex = 8

            sb1.Items(1).Text = DateGR()
            sb1.Items(2).Text = TimeString

            ' Timer1 is a 10 ms one-shot started by the action handlers; Timer2 refreshes the
            ' status-bar clock every second.
            Timer1.Interval = 10
            Timer1.Enabled = False

            Timer2.Interval = 1000
            Timer2.Enabled = True

            EscKeyDown = False
            lvStamms.FitColumnWidth1(1, 2400)

        End If

    End Sub

    ''' <summary>
    ''' Clearing the flag makes a later Unload skip list cleanup and settings, and lets Load run its
    ''' setup again.
    ''' </summary>
    Private Sub aufenthaltF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        FormLoaded = False

    End Sub


    ''' <summary>
    ''' Search requests from the list go through Find_lv with the shared f1, and the list is told
    ''' the find window is loaded.
    ''' </summary>
    Private Sub lvStamms_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvStamms.xStartFind

        Call Find_lv(Me, f1, lvStamms, FindNext)
        findlvF_loaded = True

    End Sub

    ''' <summary>
    ''' Hiding is deferred to Timer1 so it happens after the click handler returns.
    ''' </summary>
    Public Sub mFile_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Exit.Click

        Timer1Action = 2
        Timer1.Enabled = True

    End Sub


    Public Sub mEdit_Remove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Remove.Click

        Timer1Action = 3
        Timer1.Enabled = True

    End Sub

    Public Sub mEdit_Search_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Search.Click

        Timer1Action = 4
        Timer1.Enabled = True

    End Sub

    Public Sub mEdit_Refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mEdit_Refresh.Click

        Timer1Action = 5
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Buttons are told apart by their Tag string; tags other than the four names do nothing.
    ''' </summary>
    Private Sub tbToolBar_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _tbToolBar_Button5.Click, _tbToolBar_Button4.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button1.Click
        Dim Button As String = CType(eventSender, System.Windows.Forms.ToolStripItem).Tag
        Select Case Button
            Case "Exit" : mFile_Exit_Click(mFile_Exit, New System.EventArgs())
            Case "Remove" : mEdit_Remove_Click(mEdit_Remove, New System.EventArgs())
            Case "Search" : mEdit_Search_Click(mEdit_Search, New System.EventArgs())
            Case "Refresh" : mEdit_Refresh_Click(mEdit_Refresh, New System.EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' Disabled first so each queued action runs exactly once per enable.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        Select Case Timer1Action

            Case 2 : Me.Hide()
            Case 3 : DeleteFromOtherData()
            ' Searching an empty list only beeps.
            Case 4 : If lvStamms.ListItems.Count = 0 Then Beep() Else lvStamms.ShowFindWindow(False)
            ' Reloads under the wait cursor; the DoEvents loop keeps messages flowing until
            ' xTimer3(0, 2) returns True after the xTimer3(200, 1) call.
            Case 5
                MousePointer = 11
                Call xTimer3(200, 1)
                Call Get_Aufenthalt()
                Do While Not xTimer3(0, 2)
                    System.Windows.Forms.Application.DoEvents()
                Loop
                MousePointer = 0
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Rewrites the date only when it changes, but the time on every tick.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim txtDate As String = DateGR()
        Dim txtTime As String = TimeString
        If sb1.Items(1).Text <> txtDate Then sb1.Items(1).Text = txtDate
        sb1.Items(2).Text = txtTime
    End Sub

    Private Sub cmStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmStrip.Opening
        ' This sets the context menu Remove item.
        mEdit2_Remove.Enabled = (lvStamms.SelectCount > 0)
    End Sub

    ''' <summary>
    ''' Context-menu items reuse the main menu's action codes, so both paths run the same timer
    ''' actions.
    ''' </summary>
    Private Sub mEdit2_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Refresh.Click
        Timer1Action = 5
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit2_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Remove.Click
        Timer1Action = 3
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit2_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit2_Search.Click
        Timer1Action = 4
        Timer1.Enabled = True
    End Sub
End Class
