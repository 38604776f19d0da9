' Maintains holiday calendars, their holidays, vacation ranges and the Sommerzeit entry in the
' quadalin tables. It fills the list views and tree of els5F from them and packs dates into the
' FTag buffer of DOMCOM1.dalvobex for devices. Each list loader first reads count(*) to size its
' data array, then reads the rows into a 1-based array. The Handle_ subs dispatch on IdxMode after
' Check_Access and open feiertagF, ftagkalenderF or sommerzeitF, steered by the shared feiertag
' record, SelectedKey and the form's Tag. The Prepare_ functions set FTagCount and the buffer
' entries and must run before progdev, as Config_Ferien does; BeweglicheFeiertage computes movable
' feast days with the Gauss Easter formula.
Imports domcom.dom4
Imports skwcomm4
Imports System.Math
Imports sylevio
Imports cyvilor
Imports Microsoft.VisualBasic.Compatibility.VB6

Module FEIERTAG1
    ''' <summary>
    ''' Sends the Ferientage ranges of the device's FTagKalenderNr to device dIdx through progdev.
    ''' There is no return value: a failure shows only in DeviceTypDesc, which becomes "error" when
    ''' Prepare_Ferien fails or when progdev leaves OnlineStatus at 0.
    ''' </summary>
    Public Sub Config_Ferien(ByVal dIdx As Integer, TaggedDevices As Integer, lblProgdevInfo As Label, pbProgdev As ProgressBar)

        Dim dTyp As String, info1 As String, info2 As String
        Dim ex1 As Boolean
        Dim ftagKalenderNr As Integer

        dTyp = xdevice(dIdx).DeviceTyp.Value
        ex1 = False

        ' Types 08 and 09 pass ex1 = True to progdev, and the listed types pass with ex1 False.
        ' Any other type proceeds only when IsMifareDevice(dTyp, True) accepts it; otherwise the
        ' sub returns before touching the device or the label.
        Select Case dTyp
            Case "08", "09"
                ex1 = True
            Case "15", "16", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "47", "49", "4B", "4D", "4F"
            Case Else
                If IsMifareDevice(dTyp, True) = False Then Exit Sub
        End Select

        ' Called in mode 1 before the transfer. On success the loop at the end spins with DoEvents
        ' until xTimer2(0, 2) returns True, so this call has to come first.
        xTimer2(800, 1)
        ftagKalenderNr = xdevice(dIdx).FTagKalenderNr

        ' The label is optional, but pbProgdev has no Nothing check and is used unconditionally
        ' below.
        If (lblProgdevInfo IsNot Nothing) Then
            info1 = LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbCrLf
            info2 = LG(1230) & " .........."
            lblProgdevInfo.Text = info1 & info2
            pause(200)
        End If

        ' Fills the FTag buffer of DOMCOM1.dalvobex that progdev sends, so it must run before
        ' progdev.
        If Prepare_Ferien(ftagKalenderNr) = False Then xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        pbProgdev.Value = 0 : pbProgdev.Maximum = 1

        pause(50)

        ' -3 is stored before progdev so that its result can be read from OnlineStatus afterwards.
        ' A value of 0 then marks the device as error, and any other value counts as success and
        ' is reset to 0.
        xdevice(dIdx).OnlineStatus = -3

        progdev(1, "P8", TaggedDevices, ex1, pbProgdev, -1)

        If (xdevice(dIdx).OnlineStatus = 0) Then
            xdevice(dIdx).DeviceTypDesc = "error"
        Else
            xdevice(dIdx).OnlineStatus = 0

            Do Until xTimer2(0, 2)
                DoEvents(True)
            Loop

        End If

    End Sub

    ''' <summary>
    ''' Turns day-of-year t (1-based) into "dd.mm.yyyy". monatende(m) holds the cumulative day count
    ''' at the end of month m. CInt(True) is -1, so Math.Abs adds the leap day to February and every
    ''' later month. Example: t = 60 in 2024 stays within monatende(2) = 60, so the result is day 60
    ''' - 31 = 29 of February, "29.02.2024"; in 2023 the same t exceeds monatende(2) = 59 and gives
    ''' "01.03.2023".
    ''' </summary>
    Private Function DayOfYearToDate(ByVal t As Integer, ByVal jahr As Integer) As String
        Dim x As Integer
        Dim monatende(12) As Integer

        monatende(1) = 31
        monatende(2) = monatende(1) + 28 + Math.Abs(CInt(IsSchaltjahr(jahr)))
        monatende(3) = monatende(2) + 31
        monatende(4) = monatende(3) + 30
        monatende(5) = monatende(4) + 31
        monatende(6) = monatende(5) + 30
        monatende(7) = monatende(6) + 31
        monatende(8) = monatende(7) + 31
        monatende(9) = monatende(8) + 30
        monatende(10) = monatende(9) + 31
        monatende(11) = monatende(10) + 30
        monatende(12) = monatende(11) + 31

        ' Days outside 1..365 (1..366 in a leap year) give an empty string.
        If t < 1 Or t > monatende(12) Then Return ""

        ' Searches from December downwards. The highest month end that t exceeds decides the
        ' month, and subtracting it leaves the day within the following month.
        If t > monatende(11) Then
            t = t - monatende(11) : x = 12
        ElseIf t > monatende(10) Then
            t = t - monatende(10) : x = 11
        ElseIf t > monatende(9) Then
            t = t - monatende(9) : x = 10
        ElseIf t > monatende(8) Then
            t = t - monatende(8) : x = 9
        ElseIf t > monatende(7) Then
            t = t - monatende(7) : x = 8
        ElseIf t > monatende(6) Then
            t = t - monatende(6) : x = 7
        ElseIf t > monatende(5) Then
            t = t - monatende(5) : x = 6
        ElseIf t > monatende(4) Then
            t = t - monatende(4) : x = 5
        ElseIf t > monatende(3) Then
            t = t - monatende(3) : x = 4
        ElseIf t > monatende(2) Then
            t = t - monatende(2) : x = 3
        ElseIf t > monatende(1) Then
            t = t - monatende(1) : x = 2
        Else
            x = 1
        End If

        ' Check_Wochentag reads day, month and year at the fixed positions 1, 4 and 7 of this
        ' text.
        Return str0(t, 2) & "." & str0(x, 2) & "." & str0(jahr, 4)

    End Function

    ''' <summary>
    ''' Fills the six ByRef strings with "dd.mm.yyyy" dates for jahr. valI converts jahr for the
    ''' formula and CShort converts it for the leap-year and date calls, so it has to hold a plain
    ''' year number. The Easter-based days are offsets -2, +1, +39, +50 and +60 from f, the
    ''' day-of-year of Easter Sunday.
    ''' </summary>
    Public Sub BeweglicheFeiertage(jahr As String,
                                   ByRef Karfreitag As String,
                                   ByRef Ostermontag As String,
                                   ByRef ChHimmelfahrt As String,
                                   ByRef Pfingstmontag As String,
                                   ByRef Fronleichnam As String,
                                   ByRef Bettag As String)
        ' ... Feiertage auf Basis von Gauss-Ostern errechnen

        Dim jahrNr%, G%, C%, A%, X%, r%, om%, d%, So%, f%
        Dim m1 As Date
        Dim m2 As Date, m2Year%, m2Month%, m2Day%

        ' - Goldene Zahl
        jahrNr = valI(jahr, False)
        ' Worked for 2024: G = 10 + 1 = 11, C = 21, X = 15 - 12 = 3, A = 6 - 5 = 1 and So = 2530 -
        ' 3 - 10 = 2517.
        G = jahrNr Mod 19 + 1
        ' - Jahrhundert
        C = CInt(Fix(jahrNr / 100) + 1)
        ' - Korrektur der Jahrhundert-Schaltjahr-Verschiebung
        X = CInt(Fix(3 * C / 4) - 12)
        ' - Epakte (Mondparameter)
        A = CInt(Fix((8 * C + 5) / 25) - 5)
        ' - Berechnung des Sonntags
        So = CInt(Fix(5 * jahrNr / 4) - X - 10)
        ' - Ostermond
        om = CInt(11 * G + 20 + A - X) Mod 30
        ' VB's And binds tighter than Or, so this reads (om = 25 And G > 11) Or om = 24. In both
        ' cases om moves up by one.
        If (om = 25 And G > 11 Or om = 24) Then
            om = om + 1
        End If
        ' r is a day of March, and values above 31 run into April. For 2024, om = 139 Mod 30 = 19
        ' and r = 25, which is not below 21, so it stays 25.
        r = 44 - om
        If (r < 21) Then
            r = r + 30 ' Vollmondtag
        End If

        r = r + 7 ' Nächster Sonntag

        ' Steps back from r + 7 to the weekday fixed by So, which lands within the week after the
        ' full-moon day. For 2024: r = 32 - (2517 + 32) Mod 7 = 32 - 1 = 31, that is 31 March.
        r = r - (So + r) Mod 7

        ' Day of year: 59 days for January and February of a common year, plus the leap day, plus
        ' the March day r. For 2024 this is 59 + 1 + 31 = 91, which DayOfYearToDate turns into
        ' 31.03.2024.
        f = 59 + Math.Abs(CInt(IsSchaltjahr(CShort(jahr)))) + r  ' Ostersonntag als Tag im Jahr

        ' For 2024 these five calls give 29.03., 01.04., 09.05., 20.05. and 30.05.2024.
        Karfreitag = DayOfYearToDate(f - 2, CShort(jahr))
        Ostermontag = DayOfYearToDate(f + 1, CShort(jahr))
        ChHimmelfahrt = DayOfYearToDate(f + 39, CShort(jahr))
        Pfingstmontag = DayOfYearToDate(f + 50, CShort(jahr))
        Fronleichnam = DayOfYearToDate(f + 60, CShort(jahr))
        ' Weekday numbering here runs from Monday = 1 to Sunday = 7.
        d = Weekday(CDate(jahr & "-12-25"), FirstDayOfWeek.Monday) ' = Weihnachten bestimmen
        ' Day 25 - (32 + d) = -7 - d rolls back from 1 December to 23 November minus d days. 25
        ' December lies 32 days after 23 November, so this always lands on a Wednesday strictly
        ' before 23 November. Example 2024: 25 December is a Wednesday, d = 3, which gives 20
        ' November.
        m1 = DateSerial(jahr, 12, 25 - (32 + d))

        ' Buß- und Bettag: der Mittwoch vor dem 23. November
        m2 = m1
        m2Year = Year(m2)
        m2Month = Month(m2)
        m2Day = Microsoft.VisualBasic.DateAndTime.Day(m2)

        Bettag = str0(m2Day, 2) & "." & str0(m2Month, 2) & "." & str0(m2Year, 4)

        ' TEST für Weekday-Bug
        Check_Wochentag(Karfreitag, 5)
        Check_Wochentag(Ostermontag, 1)
        Check_Wochentag(ChHimmelfahrt, 4)
        Check_Wochentag(Pfingstmontag, 1)
        Check_Wochentag(Fronleichnam, 4)
        Check_Wochentag(Bettag, 3)

    End Sub

    ''' <summary>
    ''' Parses d at fixed positions as dd.mm.yyyy and rebuilds it as yyyy-mm-dd for CDate. It then
    ''' compares the Monday-based weekday with wTagX; the calls above expect Friday, Monday,
    ''' Thursday, Monday, Thursday and Wednesday. A mismatch is only reported through MsgBoxDbg, and
    ''' d is not changed.
    ''' </summary>
    Private Sub Check_Wochentag(d As String, ByVal wTagX As Integer)
        Dim T$, M$, J$
        Dim wtg As Integer
        T = Mid(d, 1, 2)
        M = Mid(d, 4, 2)
        J = Mid(d, 7, 4)
        wtg = Weekday(CDate(J & "-" & M & "-" & T), FirstDayOfWeek.Monday)
        If wtg <> wTagX Then MsgBoxDbg("Error in weekday on date: " & d, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ELS5 <Internal error>")
    End Sub

    ''' <summary>
    ''' Maps a device type code to its default holiday calendar number. The listed codes get 0, and
    ''' every other code, including unknown ones, gets 1.
    ''' </summary>
    Public Function Get_Default_FTagKalenderNr(DeviceTyp As String) As Integer

        Select Case DeviceTyp
            Case "0A", "0B",
                "0E",
                "31",
                "33",
                "35",
                "3D",
                "FF"
                Return 0
            Case "63", "24"
                Return 0
            Case Else
                Return 1
        End Select

    End Function

    ''' <summary>
    ''' Refills cb with every row of quadalin.FTagKalender in number order, shown as "number
    ''' (description)", and stores the number as the item data through SetItemData. Returns True
    ''' only after the loop; a failed count or read returns False with cb already cleared.
    ''' </summary>
    Public Function Get_FTagKalender_cb(ByVal cb As ComboBox) As Boolean
        Dim tbl$, ff$, non$, nOut%, order$, data$(,), lenData%, dRows%, INdex%, II%, XX1%
        Dim y1 As Boolean, y2 As Boolean, rdErr As Boolean

        If (cb.Items.Count > 0) Then cb.Items.Clear()

        tbl = "quadalin.FTagKalender"
        ff = "FTagKalenderNr,Beschreibung"
        non = ""
        order = "order by FTagKalenderNr"

        lenData = 2

        ' The empty where clause counts all rows, which matches the unfiltered read that this
        ' count sizes.
        nOut = Get_Count(tbl, non, 1, y2)
        If y2 Then Return False

        ReDim data(nOut, lenData)
        y1 = ReadXRowsXFields(tbl, ff, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If y1 = False Then Erase data : Return False

        For II = 1 To dRows
            XX1 = valI(data(II, 1), False)
            ' Calendar number 0 has its description replaced by the LG(1193) text in angle
            ' brackets.
            If XX1 = 0 Then
                data(II, 2) = "<" & LG(1193) & ">"
            End If

            INdex = cb.Items.Add(using2S("# (#)", strSpaceS(data(II, 1), 4), data(II, 2)))

            SetItemData(cb, INdex, XX1)
        Next II

        Erase data

        Get_FTagKalender_cb = True

    End Function

    ''' <summary>
    ''' Lists every calendar numbered above 0 in a single column of lv1. Keys are
    ''' "tvlv-ftagkl_&lt;number&gt;", so the number travels with the key. Zero matching rows counts
    ''' as success with an empty list.
    ''' </summary>
    Public Function Get_FTagKalenderShort_lv1(lv1 As ctrl_lv) As Boolean
        Dim tbl$, ff$, non$, nOut%, order$, data$(,), lenData%, dRows%, II%, key$
        Dim y1 As Boolean, y2 As Boolean, rdErr As Boolean

        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(1190) & "/" & LG(120), CPixelsX(2100))
            .SetColumnTag("desc")
            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv1)

        tbl = "quadalin.FTagKalender"
        ff = "count(*)"
        non = "where FTagKalenderNr >0"
        order = ""

        ' The first read puts count(*) into data(1, 1), which sizes the array for the second read.
        lenData = 1 : nOut = 1 : ReDim data(nOut, lenData)
        y1 = ReadXRowsXFields(tbl, ff, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If y1 = False Then Erase data : Return False

        nOut = valI(data(1, 1), False)
        If (nOut = 0) Then
            Erase data
            Return True
        End If

        ff = "Beschreibung,FTagKalenderNr"
        order = "order by FTagKalenderNr"

        lenData = 2 : ReDim data(nOut, lenData)
        y2 = ReadXRowsXFields(tbl, ff, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If y2 = False Then Erase data : Return False

        For II = 1 To dRows
            key = "tvlv-ftagkl_" & data(II, 2)
            lv1.ListItems.Add(key, data(II, 1), ICON_KALENDER)
        Next II

        Erase data

        Return True
    End Function

    ''' <summary>
    ''' Shows all calendars numbered above 0 in lv2, with number, last change date and user as
    ''' sub-columns, and sets the form title, status text and help id. The lv2.Tag value tells
    ''' Delete_FTagKalender_lv that lv2 holds calendars. The row whose number equals
    ''' xFTagKalenderNr, compared as text, is selected and scrolled into view.
    ''' </summary>
    Public Function Get_FTagKalender_lv2(xFTagKalenderNr As Integer, lv2 As ctrl_lv, IsRefresh As Boolean) As Boolean
        Const F_FTAGKALENDERNR = 1, F_AM = 2, F_VON = 3
        Const LSUB_COUNT As Integer = 3
        Dim tbl As String, fields As String, non As String, order As String, data(,) As String, lenData As Integer, rows As Integer, dRows As Integer
        Dim II As Integer, csubX(LSUB_COUNT) As Integer, ctX As Integer, key As String
        Dim w1 As Boolean, w2 As Boolean, rdErr As Boolean
        Dim item1 As ListViewItem, item2 As ListViewItem = Nothing

        ' Unlike Get_Ftage_lv2, the title is cleared regardless of IsRefresh.
        els5F.lv2_ClearTitle(True)

        lv2.Tag = "Key_FTagKalender"

        els5F.lblTitle.Text = using1S(LG(545), LG(1191))
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = UCase(LG(1191)) : els5F.sb2.Items(0).Text = Last_Edit

        els5F.HelpContextID = 4410

        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(1190) & "/" & LG(120), CPixelsX(2100))
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(436), CPixelsX(800), HorizontalAlignment.Center)
            .SetColumnTag("g_id")
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv2)

        tbl = "quadalin.FTagKalender"
        fields = "count(*)"
        non = "where FTagKalenderNr >0"
        order = ""

        lenData = 1 : rows = 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        rows = valI(data(1, 1), False)
        If (rows = 0) Then
            Erase data
            Return True
        End If

        fields = "FTagKalenderNr,Beschreibung,LetzteAenderung_am,LetzteAenderung_von"
        order = "order by FTagKalenderNr"

        lenData = LSUB_COUNT + 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        For II = 1 To dRows
            ' The key is "FTKL-" plus the number passed through str0S with width 3.
            ' Delete_FTagKalender and Handle_FTagKalender read the number back from position 6.
            key = "FTKL-" & str0S(data(II, F_FTAGKALENDERNR), 3)
            item1 = lv2.ListItems.Add(key, data(II, 2), ICON_KALENDER)

            ' Column positions are looked up by tag only on the first row and cached in csubX. A
            ' sub-item is added only when its column was found, so every row gets the same set of
            ' sub-items.
            If (II = 1) Then If lv2.GetColumnTagIndex("g_id", ctX) Then csubX(F_FTAGKALENDERNR) = ctX
            If (csubX(F_FTAGKALENDERNR) > 0) Then
                item1.SubItems.Add(data(II, 1))
            End If

            If (II = 1) Then If lv2.GetColumnTagIndex("g_am", ctX) Then csubX(F_AM) = ctX
            If (csubX(F_AM) > 0) Then
                item1.SubItems.Add(DateTimeDbToSort(data(II, 3)))
            End If

            If (II = 1) Then If lv2.GetColumnTagIndex("gvon", ctX) Then csubX(F_VON) = ctX
            If (csubX(F_VON) > 0) Then
                item1.SubItems.Add(data(II, 4))
            End If

            If (w2 = False) Then
                ' w2 ends the search at the first match.
                If (CStr(xFTagKalenderNr) = data(II, F_FTAGKALENDERNR)) Then
                    item2 = item1 : w2 = True
                End If
            End If
        Next II

        If (w2 = True) Then
            item2.EnsureVisible()
            item2.Selected = True

            els5F.lv2_RefreshTitle()
        End If

        Erase data

        Return True

    End Function

    ''' <summary>
    ''' Deletes every row of quadalin.Sommerzeit after a Yes/No question that defaults to No. journal
    ''' is the text recorded with the deletion. Afterwards sends "SZ" online.
    ''' </summary>
    Private Function Delete_Sommerzeit(journal As String) As Boolean
        Dim tbl$, stmt$
        Dim w As Boolean

        If MsgBox1(LG(464), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> vbYes Then Return False

        tbl = "quadalin.Sommerzeit"

        stmt = "DELETE FROM " & tbl
        ' On failure the function returns False and the "SZ" command is not sent.
        If SQL_ExecDeleteStatement(TBL_SOMMERZEIT, "", journal, stmt, 100, w, bediener, 0, True) = False Then Return False

        Send_OnlineCmd("SZ", 0, 0, "null", True, 0, False)

        Return True

    End Function

    ''' <summary>
    ''' Deletes the calendar whose number follows the five-character key prefix, so "FTKL-003" gives
    ''' 3. Returns False when the row is missing, when the number is 1, when Get_Count on
    ''' quadalin.Devices raises its flag, or when any device row matches. With abfragen it also asks
    ''' a Yes/No question that defaults to No. DoCommit goes to SQL_ExecDeleteStatement, so callers
    ''' can batch several deletions under one Commit.
    ''' </summary>
    Private Function Delete_FTagKalender(xKey As String, abfragen As Boolean, DoCommit As Boolean) As Boolean
        Dim tbl As String, stmt As String, fields As String, non As String, rows As Integer, data(,) As String, lenData As Integer, ret As Boolean
        Dim nr As Integer, bname As String, msg1 As String, bezeichnung As String
        Dim ct As Integer, w As Boolean, rdErr As Boolean

        nr = valI(Mid$(xKey, 6), False)

        lenData = 2
        ReDim data(1, lenData)

        tbl = "quadalin.FTagKalender"
        fields = "Beschreibung,MandantNr"
        non = using1I("where FTagKalenderNr=#", nr)
        ret = ReadXRowsXFields(tbl, fields, non, "", lenData, 1, data, 100, rows, rdErr, 0, 0)

        If ret = False Then Erase data : Return False

        If (rows = 0) Then
            MsgBoxDbg(using1S(LG(136), non), MsgBoxStyle.Exclamation, "")
            Erase data
            Return False
        End If

        bezeichnung = data(1, 1)
        ' MandantNr is kept for the delete call, where the other deletions in this module pass 0
        ' in that place.
        ct = valI(data(1, 2), False)
        Erase data

        bname = Format2(CStr(nr), bezeichnung)

        ' Calendar 1 is never deleted here; it is also what Get_Default_FTagKalenderNr returns for
        ' most device types.
        If (nr = 1) Then
            msg1 = using1S(LG(1201), bname)
            MsgBox1(msg1, MsgBoxStyle.Exclamation, "")
            Return False
        End If

        Dim in_use As Boolean
        ' Reuses the same where clause, so quadalin.Devices is filtered by its own FTagKalenderNr
        ' column.
        rows = Get_Count("quadalin.Devices", non, 0, in_use)
        If in_use Then Return False

        ' rows now holds the number of devices assigned to this calendar. Any such device blocks
        ' the deletion, and the message shows the count.
        If (rows > 0) Then
            msg1 = using2S(LG(1202), bname, CStr(rows))
            MsgBox1(msg1, MsgBoxStyle.Exclamation, "")
            Return False
        End If

        If (abfragen = True) Then
            msg1 = using1S(LG(1199), bezeichnung)
            If MsgBox1(msg1, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> vbYes Then Return False
        End If

        tbl = "quadalin.FTagKalender"
        ' Reuses non, so only the row read above is deleted.
        stmt = using2S("DELETE FROM # #", tbl, non)
        If SQL_ExecDeleteStatement(TBL_FTAGKALENDER, "", bezeichnung, stmt, 0, w, bediener, ct, DoCommit) = False Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Takes the calendar to delete from lv2 when lv2 holds the calendar list (Tag
    ''' "Key_FTagKalender"), otherwise from the tree's selected node. A single selection deletes
    ''' with a question and its own commit. Several selections get one question, are deleted without
    ''' committing, and are then committed together.
    ''' </summary>
    Private Sub Delete_FTagKalender_lv(tv1 As ctrl_tv, lv1 As ctrl_lv, lv2 As ctrl_lv)
        Dim selX As Integer, nr As Integer, II As Integer, nd As TreeNode, cp As Integer
        Dim commit_flag As Boolean, fkl_key As String = "", node_key As String = ""

        If (CStr(lv2.Tag) = "Key_FTagKalender") Then
            selX = lv2.SelectCount
            If (selX = 1) Then
                fkl_key = lv2.SelectedItem.Name
                ' tvlvFTagKlKey turns the list key into the tree/lv1 key, and field 1 of that key
                ' is the calendar number.
                node_key = tvlvFTagKlKey(fkl_key)
                nr = CShort(tvlv_SplitX(node_key, 1))
            End If
        Else
            ' Outside the calendar list, the tree node always counts as a single selection.
            ' fkl_key is rebuilt in the "FTKL-nnn" form that Delete_FTagKalender parses.
            selX = 1 : node_key = tv1.SelectedNode.Name : nr = CShort(tvlv_SplitX(node_key, 1))
            fkl_key = "FTKL-" & str0(nr, 3)
        End If

        Select Case selX
            Case 0 : BeepZ() : Exit Sub
            Case 1
                If Delete_FTagKalender(fkl_key, True, True) = False Then Exit Sub

                ' When lv1 shows the entry, els5F removes it from lv1 and the tree. Otherwise the
                ' tree node is removed directly from its parent, and a node without a parent is
                ' left in place.
                If lv1.ItemExists(node_key) Then
                    els5F.Remove_lv1tv1(node_key)
                Else
                    nd = tv1.FindNode(node_key)
                    If nd IsNot Nothing Then
                        If nd.Parent IsNot Nothing Then
                            cp = els5F.MousePointer
                            els5F.MousePointer = 13

                            nd.Parent.Nodes.RemoveAt(nd.Index)
                            els5F.MousePointer = cp
                        End If
                        nd = Nothing

                    End If
                End If

                If (lv2.ItemExists(fkl_key) = True) Then
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                End If

                commit_flag = True
            Case Else
                If MsgBox1(using1S(LG(1200), els5F.lblTitle.Text), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> vbYes Then Exit Sub

                With lv2
                    ' An index loop is used because items are removed while iterating. After
                    ' RemoveAt, II steps back by one so the item that moved into slot II is
                    ' checked next. Example: with items 0..3 and items 1 and 2 selected, removing
                    ' 1 sets II to 0, and the next pass checks the former item 2, now at index 1.
                    II = -1
                    Do
                        II = II + 1
                        If II >= .ListItems.Count Then Exit Do

                        If (.ListItems(II).Selected) Then
                            fkl_key = .ListItems(II).Name
                            node_key = tvlvFTagKlKey(fkl_key)

                            ' abfragen and DoCommit are False because the question was already
                            ' asked once and all deletions are committed together below. A refused
                            ' calendar is skipped and stays in the list.
                            If Delete_FTagKalender(fkl_key, False, False) Then
                                els5F.Remove_lv1tv1(node_key)
                                .ListItems.RemoveAt(.ListItems(II).Index) : II = II - 1
                                commit_flag = True
                            End If
                        End If
                    Loop
                    If commit_flag Then
                        ' If the commit fails, the deletions are rolled back and both lists are
                        ' reloaded from the database, because items were already removed from the
                        ' views.
                        If (Commit() = False) Then
                            Rollback()
                            Get_FTagKalenderShort_lv1(lv1)
                            Get_FTagKalender_lv2(nr, lv2, False)
                        End If
                    End If
                End With
        End Select

        ' After any deletion, the title and Last_Edit return to the calendar overview, the tree is
        ' refreshed, SelectedKey is cleared and the "FE" online command is sent.
        If commit_flag Then
            els5F.lblTitle.Text = using1S(LG(545), LG(1191))
            Last_Edit = UCase(LG(1191))
            Last_EditTitle = els5F.lblTitle.Text
            els5F.Refresh_tv1(False, False, True)
            SelectedKey = ""

            Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)
        End If

    End Sub

    ''' <summary>
    ''' Returns the lowest unused calendar number above 0. It walks the ascending numbers while XX2
    ''' counts 1, 2, 3 and returns XX2 at the first row whose number is larger. Example: numbers 1,
    ''' 2, 4 return 3; 1, 2, 3 return 4; no rows return 1. A failed count, which sets DbError,
    ''' returns 0, and so does a failed read.
    ''' </summary>
    Public Function Get_FirstFree_FTagKalenderNr(ByRef DbError As Boolean) As Integer
        Dim tbl$, ff$, non$, nOut%, order$, data$(,), lenData%, dRows%, II%, XX1%, XX2%
        Dim w1 As Boolean, rdErr As Boolean

        tbl = "quadalin.FTagKalender"
        non = "where FTagKalenderNr >0"

        nOut = Get_Count(tbl, non, 1, DbError)
        If DbError Then Return 0

        lenData = 1 : ReDim data(nOut, lenData)
        ff = "FTagKalenderNr"
        order = "order by FTagKalenderNr"

        w1 = ReadXRowsXFields(tbl, ff, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return 0

        If dRows = 0 Then
            Erase data : Return 1
        End If

        For II = 1 To dRows
            incrI(XX2, 1)
            XX1 = valI(data(II, 1), False)

            If (XX1 > XX2) Then
                Return XX2
            End If
        Next II

        Get_FirstFree_FTagKalenderNr = valI(data(dRows, 1), False) + 1

        Erase data

    End Function

    ''' <summary>
    ''' Prepares the shared feiertag record for a new holiday: FeiertagNr -1, empty text and empty
    ''' date, in the calendar from field 1 of the selected tree node's key. It then opens feiertagF
    ''' with Tag "insert". A key that yields no number above 0 only beeps.
    ''' </summary>
    Private Sub Insert_Feiertag(tv1 As TreeView)
        Dim msg1$, bname$

        els5F.lv12_Unselect(False)

        msg1 = LG(465)
        bname = LG(469)

        With feiertag
            .FeiertagNr = -1
            .FeiertagDesc = ""
            .FeiertagDatum = ""
            .FTagKalenderNr = valI(tvlv_SplitX(tv1.SelectedNode.Name, 1), False)    ' Select default FTagKalender for new Feiertag
        End With
        If (feiertag.FTagKalenderNr < 1) Then BeepZ() : Exit Sub

        feiertagF.Tag = "insert" : feiertagF.ShowDialog() : DoEvents(False)

    End Sub

    ''' <summary>
    ''' Lists the holidays of the calendar in field 1 of NodeKey in lv1, ordered by date. The date
    ''' is formatted by DATABASE.XDateGR and the description is the sub-item. Item keys are NodeKey
    ''' &amp; "_" &amp; FeiertagsNr. A number of 0 beeps and returns False.
    ''' </summary>
    Public Function Get_FtageShort_lv1(lv1 As ctrl_lv, NodeKey As String) As Boolean
        Const LSUB_COUNT As Integer = 3
        Dim tbl As String, fields As String, non As String, order As String, data(,) As String, lenData As Integer, rows As Integer, dRows As Integer
        Dim II As Integer, key As String, ftNr As Integer
        Dim w1 As Boolean, w2 As Boolean, rdErr As Boolean

        ftNr = CShort(tvlv_SplitX(NodeKey, 1))
        If (ftNr = 0) Then BeepZ() : Return False

        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(452), CPixelsX(1500))
            .ColumnHeaders.Add(LG(120), CPixelsX(2100))
            .FitColumnWidth1(2, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv1)

        tbl = "quadalin.Feiertage"
        fields = "count(*)"
        non = "where FTagKalenderNr=" & CStr(ftNr)
        order = ""

        lenData = 1 : rows = 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        rows = valI(data(1, 1), False)
        If (rows = 0) Then
            Erase data
            Return True
        End If

        fields = "FeiertagsNr,Beschreibung,Datum"
        order = "order by Datum"

        ' lenData 3 matches the three fields read.
        lenData = LSUB_COUNT : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        For II = 1 To dRows
            key = NodeKey & "_" & data(II, 1)

            lv1.ListItems.Add(key, DATABASE.XDateGR(data(II, 3)), ICON_FEIERTAG).SubItems.Add(data(II, 2))
        Next II

        Erase data

        Return True
    End Function

    ''' <summary>
    ''' Shows the holidays of calendar FTagKalenderNr in lv2 with weekday, description and last
    ''' change, and sets lv2.Tag to "Key_Feiertage". The title is cleared only when IsRefresh is
    ''' False. The row with FeiertagsNr equal to xFeiertagNr is selected through SelectKeyItem and
    ''' then passed to DoClick.
    ''' </summary>
    Public Function Get_Ftage_lv2(FTagKalenderNr As Integer, lv2 As ctrl_lv, xFeiertagNr As Integer, IsRefresh As Boolean) As Boolean
        Const F_FEIERTAGNR = 1, F_DESC = 2, F_DATE = 3, F_AM = 4, F_VON = 5
        Const LSUB_COUNT As Integer = 5
        Dim tbl As String, fields As String, non As String, order As String, data(,) As String, lenData As Integer, rows As Integer, dRows As Integer
        Dim II As Integer, key As String, txt As String, wtagX As Integer
        Dim w1 As Boolean, w2 As Boolean, rdErr As Boolean
        Dim item1 As ListViewItem, item2 As ListViewItem = Nothing

        If (IsRefresh = False) Then els5F.lv2_ClearTitle(True)

        lv2.Tag = "Key_Feiertage"

        els5F.lblTitle.Text = LG(467)
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = LG(468) : els5F.sb2.Items(0).Text = Last_Edit

        els5F.HelpContextID = 4410

        With els5F.lvCol
            .Clear(True)

            .Width = lv2.Width

            .ColumnHeaders.Add(LG(452), CPixelsX(1500))
            .ColumnHeaders.Add(LG(1204), CPixelsX(1200))
            .ColumnHeaders.Add(LG(120), CPixelsX(2100))
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .FitColumnWidth1(3, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv2)

        tbl = "quadalin.Feiertage"
        fields = "count(*)"
        non = "where FTagKalenderNr=" & CStr(FTagKalenderNr)
        order = ""

        lenData = 1 : rows = 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        rows = valI(data(1, 1), False)
        If (rows = 0) Then
            Erase data
            Return True
        End If

        fields = "FeiertagsNr,Beschreibung,Datum,LetzteAenderung_am,LetzteAenderung_von"
        order = "order by Datum"

        lenData = LSUB_COUNT : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        For II = 1 To dRows
            ' Keys are "FTAG-nnn"; Handle_Feiertage reads FeiertagNr back from position 6 of
            ' SelectedKey.
            key = "FTAG-" & str0S(data(II, F_FEIERTAGNR), 3)
            txt = DATABASE.XDateGR(data(II, F_DATE))
            item1 = lv2.ListItems.Add(key, txt, ICON_FEIERTAG)

            ' The weekday is Monday-based, so wtagFull is indexed from 0 for Monday; Datum must be
            ' text that CDate can parse.
            wtagX = Weekday(CDate(data(II, F_DATE)), FirstDayOfWeek.Monday)
            txt = wtagFull(wtagX - 1)
            item1.SubItems.Add(txt)

            item1.SubItems.Add(data(II, F_DESC))

            item1.SubItems.Add(DateTimeDbToSort(data(II, F_AM)))

            item1.SubItems.Add(data(II, F_VON))

            If (w2 = False) Then
                If (CStr(xFeiertagNr) = data(II, F_FEIERTAGNR)) Then
                    item2 = item1 : w2 = True
                End If
            End If
        Next II

        Erase data

        If (w2 = True) Then
            els5F.lv2.SelectKeyItem(item2.Name, False, False, True)

            els5F.lv2.DoClick(True)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows the first row of quadalin.Sommerzeit in lv1 as a start date and an end date under the
    ''' fixed key "tvlv-szeit_1". With no rows, a placeholder item with the LG(993)/LG(994) texts
    ''' uses the same key, so a successful call always adds exactly one item.
    ''' </summary>
    Public Function Get_SZeitShort_lv1(lv1 As ctrl_lv) As Boolean
        Dim tbl As String, fields As String, non As String, order As String, data(,) As String, lenData As Integer, rows As Integer, dRows As Integer
        Dim key As String, w1 As Boolean, w2 As Boolean, rdErr As Boolean

        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width

            ' Each column gets half of lv1's width in twips after 360 twips are reserved,
            ' converted back to pixels.
            .ColumnHeaders.Add(LG(460), CPixelsX((CTwipsX(lv1.Width) - 360) \ 2))
            .ColumnHeaders.Add(LG(461), CPixelsX((CTwipsX(lv1.Width) - 360) \ 2))
        End With

        CopyColumnHeaders(els5F.lvCol, lv1)

        tbl = "quadalin.Sommerzeit"
        fields = "count(*)"
        non = ""
        order = ""

        lenData = 1 : rows = 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        rows = valI(data(1, 1), False)

        If (rows = 0) Then
            key = "tvlv-szeit_1"
            lv1.ListItems.Add(key, "( " & LG(993) & " )", ICON_SOMMERZEIT).SubItems.Add("( " & LG(994) & " )")
            Erase data
            Return True
        End If

        tbl = "quadalin.Sommerzeit"
        fields = "EinDatum,AusDatum"
        non = ""
        order = ""

        lenData = 2 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        key = "tvlv-szeit_1"
        ' Only data row 1 is shown, even if the count found more rows.
        lv1.ListItems.Add(key, DATABASE.XDateGR(data(1, 1)), ICON_SOMMERZEIT).SubItems.Add(DATABASE.XDateGR(data(1, 2)))

        Erase data
        Return True
    End Function

    ''' <summary>
    ''' Shows the Sommerzeit row in lv2 with its last change, under the single key "S-001", and sets
    ''' lv2.Tag to "Key_Sommerzeit". With no rows, DisplayInfo decides whether an information
    ''' message appears, and both cases return True.
    ''' </summary>
    Public Function Get_SZeit_lv2(lv2 As ctrl_lv, DisplayInfo As Boolean) As Boolean
        Dim tbl As String, fields As String, non As String, order As String, data(,) As String, lenData As Integer, rows As Integer, dRows As Integer
        Dim key As String, w1 As Boolean, w2 As Boolean, rdErr As Boolean, item1 As ListViewItem

        els5F.lv2_ClearTitle(True)

        lv2.Tag = "Key_Sommerzeit"

        els5F.lblTitle.Text = LG(471)
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = LG(472) : els5F.sb2.Items(0).Text = Last_Edit

        els5F.HelpContextID = 4510

        With els5F.lvCol
            .Clear(True)

            .Width = lv2.Width

            .ColumnHeaders.Add(LG(460), CPixelsX(1885))
            .ColumnHeaders.Add(LG(461), CPixelsX(1885))
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .FitColumnWidth1(2, 1885)
        End With

        CopyColumnHeaders(els5F.lvCol, lv2)

        tbl = "quadalin.Sommerzeit"
        fields = "count(*)"
        non = ""
        order = ""


        lenData = 1 : rows = 1 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        rows = valI(data(1, 1), False)
        If (rows = 0) Then
            If (DisplayInfo = True) Then MsgBox1(LG(473) & vbCrLf & LG(474), MsgBoxStyle.Information, "") ' Info & LF & Info
            Erase data : Return True
        End If

        tbl = "quadalin.Sommerzeit"
        fields = "EinDatum,AusDatum,LetzteAenderung_am,LetzteAenderung_von"
        non = ""
        order = ""

        lenData = 4 : ReDim data(rows, lenData) : w2 = False
        w1 = ReadXRowsXFields(tbl, fields, non, order, lenData, rows, data, 100, dRows, rdErr, 0, 0)
        If w1 = False Then Erase data : Return False

        key = "S-001"  ' = das einzig mögliche Element !
        item1 = lv2.ListItems.Add(key, DATABASE.XDateGR(data(1, 1)), ICON_SOMMERZEIT)
        item1.SubItems.Add(DATABASE.XDateGR(data(1, 2)))
        item1.SubItems.Add(DATABASE.DateTimeDbToSort(data(1, 3)))
        item1.SubItems.Add(data(1, 4))

        Erase data

        Return True

    End Function

    ''' <summary>
    ''' Unloads deviceF if it is loaded, then dispatches calendar actions by IdxMode. Update takes
    ''' the number after the five-character prefix of SelectedKey and hands it to
    ''' ftagkalenderF.UsedFTagKalenderNr. An empty key beeps, and "multiselect" shows LG(153) only
    ''' when update access exists. Delete goes to Delete_FTagKalender_lv.
    ''' </summary>
    Public Sub Handle_FTagKalender(tv1 As ctrl_tv, lv1 As ctrl_lv, lv2 As ctrl_lv, IdxMode As Integer)
        Dim nr As Integer

        If deviceF_loaded Then deviceF.Unload()

        Select Case IdxMode
            Case 0 ' insert
                If Check_Access(ZGR_FEIERTAGE, ACCESS_INSERT) Then
                    ftagkalenderF.Tag = "insert" : ftagkalenderF.ShowDialog() : DoEvents(False)
                    ftagkalenderF.Unload()
                End If

            Case 1 ' update
                If Check_Access(ZGR_FEIERTAGE, ACCESS_SELECT) Then

                    Select Case SelectedKey

                        Case ""
                            BeepZ()
                        Case "multiselect"
                            If Check_Access(ZGR_FEIERTAGE, ACCESS_UPDATE) Then
                                MsgBox1(LG(153), MsgBoxStyle.Information, "")
                            End If
                        Case Else
                            nr = valI(Mid(SelectedKey, 6), False)
                            ftagkalenderF.UsedFTagKalenderNr = nr

                            ftagkalenderF.Tag = "update" : ftagkalenderF.ShowDialog() : DoEvents(False)
                            ftagkalenderF.Unload()
                    End Select
                End If

            Case 5 ' delete
                If Check_Access(ZGR_FEIERTAGE, ACCESS_DELETE) Then Delete_FTagKalender_lv(tv1, lv1, lv2)

        End Select
    End Sub


    ''' <summary>
    ''' With no holiday selected in lv1, the action applies to the tree node's calendar. An insert
    ''' then becomes an update of that calendar: SelectedKey is built as "FTKL-nnn" and
    ''' ftagkalenderF.cmdNew.Tag is set to "insert", and the action is passed to
    ''' Handle_FTagKalender.
    ''' </summary>
    Public Sub Handle_Feiertage(tv1 As ctrl_tv, lv1 As ctrl_lv, lv2 As ctrl_lv, IdxMode As Integer)
        Dim nr As Integer
        Select Case lv1.SelectCount
            Case 0

                If IdxMode = 0 Then
                    IdxMode = 1
                    nr = valI(tvlv_SplitX(tv1.SelectedNode.Name, 1), False)
                    SelectedKey = "FTKL-" & str0(nr, 3)
                    ftagkalenderF.cmdNew.Tag = "insert"

                End If

                Handle_FTagKalender(tv1, lv1, lv2, IdxMode)
                Exit Sub
        End Select

        Select Case IdxMode

            Case 0 ' insert
                If Check_Access(ZGR_FEIERTAGE, ACCESS_INSERT) Then
                    Insert_Feiertag(tv1)
                End If

            Case 1 ' update
                If Check_Access(ZGR_FEIERTAGE, ACCESS_SELECT) Then

                    Select Case SelectedKey

                        Case ""
                            BeepZ()
                        Case "multiselect"
                            If Check_Access(ZGR_FEIERTAGE, ACCESS_UPDATE) Then
                                MsgBox1(LG(153), MsgBoxStyle.Information, "")
                            End If
                        Case Else
                            ' Only FeiertagNr is taken from SelectedKey; date and description are
                            ' cleared before feiertagF opens in update mode.
                            With feiertag
                                .FeiertagNr = valI(Mid(SelectedKey, 6), False)
                                .FeiertagDatum = ""
                                .FeiertagDesc = ""
                            End With

                            feiertagF.Tag = "update" : feiertagF.ShowDialog() : DoEvents(False)
                    End Select
                End If
            ' Holidays are not deleted through this path; delete only shows the LG(1203) message.
            Case 5 ' delete
                If Check_Access(ZGR_FEIERTAGE, ACCESS_DELETE) Then

                    MsgBox1(LG(1203), MsgBoxStyle.Information, "")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Insert is refused with LG(475) as soon as lv2 holds any item, so this path never adds a
    ''' second Sommerzeit row. Delete builds its journal text from the selected item's start and end
    ''' dates. On success it reloads lv2 with the info message and refreshes the tree. Mode 6
    ''' reloads lv2 without the message.
    ''' </summary>
    Public Sub Handle_Sommerzeit(lv2 As ctrl_lv, IdxMode As Integer)

        Select Case IdxMode

            Case 0 ' insert
                If lv2.ListItems.Count > 0 Then
                    MsgBox1(LG(475), MsgBoxStyle.Information, "")
                    Exit Sub
                Else
                    If Check_Access(ZGR_SOMMERZEIT, ACCESS_INSERT) Then
                        sommerzeitF.Tag = "insert" : sommerzeitF.ShowDialog() : DoEvents(False)
                        sommerzeitF.Unload()
                    End If
                End If

            Case 1 ' update
                If Check_Access(ZGR_SOMMERZEIT, ACCESS_SELECT) Then

                    Select Case SelectedKey

                        Case ""
                            BeepZ()
                        Case "multiselect"
                            MsgBox1(LG(153), MsgBoxStyle.Information, "")
                        Case Else
                            sommerzeitF.Tag = "update" : sommerzeitF.ShowDialog() : DoEvents(False)
                            sommerzeitF.Unload()
                    End Select

                End If
            Case 5 ' delete
                If Check_Access(ZGR_SOMMERZEIT, ACCESS_DELETE) Then

                    ' This relies on lv2 having a selected item with at least one sub-item, as
                    ' Get_SZeit_lv2 creates it.
                    If Delete_Sommerzeit(lv2.SelectedItem.Text & " - " & lv2.SelectedItem.SubItems.Item(1).Text) = True Then
                        Get_SZeit_lv2(lv2, True)
                        els5F.Refresh_tv1(True, False, False)
                    End If
                End If

            Case 6
                ' SHOW DETAILS
                Get_SZeit_lv2(lv2, False)
        End Select

    End Sub

    ''' <summary>
    ''' Loads the holidays of calendar FTagKalenderNr dated on or after DATE_CHK.DateToDB(), in
    ''' ascending order, into DOMCOM1.dalvobex. FTagCount becomes the row count, and entry II (from
    ''' 1) gets day, month and both halves of the year. found returns the count. On a failure found
    ''' stays 0 and the buffer is not written.
    ''' </summary>
    Public Function Prepare_Feiertage(FTagKalenderNr As Integer, ByRef found As Integer) As Boolean
        Dim tbl$, ff$, non$, nOut%, order$, data$(,), dRows%, II%
        Dim tag As Byte, monat As Byte, jahr As Byte
        Dim y1 As Boolean, y2 As Boolean, rdErr As Boolean

        found = 0

        tbl = "quadalin.Feiertage"
        ' The count covers the whole table, not just this calendar, so it only gives an upper
        ' bound for sizing the filtered read.
        nOut = Get_Count(tbl, "", 1, y2)
        If y2 Then Return False

        ReDim data(nOut, 1)

        ff = "Datum"
        non = using2S("where FTagKalenderNr=# and Datum >= '#'", CStr(FTagKalenderNr), DATE_CHK.DateToDB())
        order = "order by Datum asc"

        y1 = ReadXRowsXFields(tbl, ff, non, order, 1, nOut, data, 100, dRows, rdErr, 0, 0)
        If y1 = False Then Erase data : Return False

        If dRows < 1 Then
            DOMCOM1.dalvobex.FTagCount = 0
        Else
            DOMCOM1.dalvobex.FTagCount = dRows
        End If

        For II = 1 To dRows

            ' The offsets fit a "yyyy-mm-dd" text. For "2025-12-24": tag = 24, monat = 12, jahr =
            ' 20 (the first two year digits), and the last argument is 25.
            tag = valB(Mid$(data(II, 1), 9, 2))
            monat = valB(Mid$(data(II, 1), 6, 2))
            jahr = valB(Mid$(data(II, 1), 1, 2))

            DOMCOM1.dalvobex.Set_FTagBuf(II, tag, monat, jahr, valB(Mid$(data(II, 1), 3, 2)))
        Next II

        Erase data

        found = dRows
        Return True

    End Function

    ''' <summary>
    ''' Loads into the FTag buffer the vacation ranges of the calendar that start or end on or after
    ''' DATE_CHK.DateToDB(). Each range takes two entries, the start date at an odd position and the
    ''' end date at the next even one, so FTagCount is twice the row count. Example: two ranges fill
    ''' entries 1 to 4 as start1, end1, start2, end2.
    ''' </summary>
    Private Function Prepare_Ferien(ByVal FTagKalenderNr As Integer) As Boolean
        Dim tbl$, fields$, non$, nOut%, order$, data$(,), lenData%, dRows%, II%
        Dim tag As Byte, monat As Byte, jahr As Byte
        Dim y1 As Boolean, y2 As Boolean, rdErr As Boolean, tagPortionSum As Integer

        tbl = "quadalin.Ferientage"
        ' Sized by a count of the whole table, which is an upper bound for the filtered read.
        nOut = Get_Count(tbl, "", 1, y2)
        If y2 Then Return False

        lenData = 2
        ReDim data(nOut, lenData)

        fields = "DatumVon,DatumBis"

        Dim xx = DATE_CHK.DateToDB()

        non = using1I("where FTagKalenderNr=#", FTagKalenderNr)
        ' The DatumBis test includes a range that began before the reference date but ends on or
        ' after it.
        non = non & using2S(" and ((DatumVon >= '#') or (DatumBis >= '#'))", xx, xx)
        order = "order by DatumVon"

        y1 = ReadXRowsXFields(tbl, fields, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If y1 = False Then Erase data : Return False

        If dRows < 1 Then
            DOMCOM1.dalvobex.FTagCount = 0
        Else
            DOMCOM1.dalvobex.FTagCount = dRows * 2
        End If

        tagPortionSum = 0

        For II = 1 To dRows
            tag = valB(Mid$(data(II, 1), 9, 2))
            monat = valB(Mid$(data(II, 1), 6, 2))
            jahr = valB(Mid$(data(II, 1), 1, 2))

            ' tagPortionSum advances once per buffer entry and so runs twice as fast as II.
            incrI(tagPortionSum, 1)
            DOMCOM1.dalvobex.Set_FTagBuf(tagPortionSum, tag, monat, jahr, valB(Mid$(data(II, 1), 3, 2)))

            tag = valB(Mid$(data(II, 2), 9, 2))
            monat = valB(Mid$(data(II, 2), 6, 2))
            jahr = valB(Mid$(data(II, 2), 1, 2))

            incrI(tagPortionSum, 1)
            DOMCOM1.dalvobex.Set_FTagBuf(tagPortionSum, tag, monat, jahr, valB(Mid$(data(II, 2), 3, 2)))

        Next II

        Erase data
        Return True

    End Function

    ''' <summary>
    ''' Puts the start and end dates of the first Sommerzeit row into FTag entries 1 and 2, split in
    ''' the same way as in Prepare_Feiertage.
    ''' </summary>
    Public Function Prepare_Sommerzeit() As Boolean
        Dim tbl$, ff$, non$, nOut%, order$, data$(,), lenData%, dRows%
        Dim tag As Byte, monat As Byte, jahr As Byte
        Dim y1 As Boolean, rdErr As Boolean

        lenData = 2 : nOut = 1 : ReDim data(nOut, lenData)

        tbl = "quadalin.Sommerzeit"

        ff = "EinDatum, AusDatum"
        non = ""
        order = ""

        y1 = ReadXRowsXFields(tbl, ff, non, order, lenData, nOut, data, 100, dRows, rdErr, 0, 0)
        If y1 = False Then Erase data : Return False

        ' FTagCount is 2 even when the table is empty; in that case entries 1 and 2 are not
        ' written here.
        DOMCOM1.dalvobex.FTagCount = 2
        If (dRows > 0) Then
            tag = valB(Mid$(data(1, 1), 9, 2))
            monat = valB(Mid$(data(1, 1), 6, 2))
            jahr = valB(Mid$(data(1, 1), 1, 2))
            DOMCOM1.dalvobex.Set_FTagBuf(1, tag, monat, jahr, valB(Mid$(data(1, 1), 3, 2)))

            tag = valB(Mid$(data(1, 2), 9, 2))
            monat = valB(Mid$(data(1, 2), 6, 2))
            jahr = valB(Mid$(data(1, 2), 1, 2))
            DOMCOM1.dalvobex.Set_FTagBuf(2, tag, monat, jahr, valB(Mid$(data(1, 2), 3, 2)))
        End If
        Erase data

        Return True

    End Function

End Module 'FEIERTAG1
