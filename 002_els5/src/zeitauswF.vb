' Builds a time-attendance evaluation window. For one or many persons and a day range that spans
' up to twelve consecutive months, it reads booking events from the database day by day and pairs
' start and end bookings into worked intervals. It shows them in lvZA either as detail rows per
' interval (cmdOk) or as one total row per person and month (cmdAll). The month and day combo
' boxes refill each other through their ClickX handlers, and the chosen start day is kept between
' sessions. Month totals can also be written row by row into a spreadsheet through an
' exccom4.zaexport object, which InitExcelExport prepares once and cmdExcel opens. Closing goes
' through a short timer so that Unload does its cleanup before the form closes.
Option Strict Off
Option Explicit On

Friend Class zeitauswF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Registry value name under which Unload saves StartDay and from which Load reads it back.
    ''' </summary>
    Private Const START_DAY_KEY As String = "zeitauswF_StartDay"
    ''' <summary>
    ''' Right-alignment value passed to the export object for the numeric columns.
    ''' </summary>
    Private Const xlHAlignRight As Integer = -4152

    ''' <summary>
    ''' Fires 40 ms after StartUnloadTimer, so Unload runs outside the event that asked for the
    ''' close.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    '*** Excel-Datei-Export ***
    Private excexp As exccom4.zaexport
    '---------------------------------------------------------------------------
    Private Structure LocalColumnType
        Dim RowInteriorColor As Integer
        Dim ColInteriorColor As Integer
        Dim ColumnWidth As Integer
        Dim HorizontalAlignment As Integer
        Dim VerticalAlignment As Integer
        Dim FormulaR1C1 As String
        Dim NumberFormat As String
    End Structure
    ''' <summary>
    ''' Indexed from 1 to excColumnCount. Element 0 is left unused, so each index equals the
    ''' spreadsheet column number.
    ''' </summary>
    Private excCol() As LocalColumnType
    ''' <summary>
    ''' The spreadsheet row being built, also 1-based. Columns 1–5 identify the person and 6–36 hold
    ''' days 1–31 (column = day + 5). Columns 37–39 hold the sum, the month and the year, and 40–44
    ''' the optional balance block.
    ''' </summary>
    Private excDat() As String
    '==========================

    Dim f1 As findlvF
    ''' <summary>
    ''' Sheet name: the start month text, followed by "-" and the end month text when the range
    ''' covers more than one month.
    ''' </summary>
    Private excDatum As String

    ''' <summary>
    ''' Tells FormClosing whether a close is only being requested (ulUser) or may go ahead (any
    ''' other value).
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Last value set through MousePointer. Any value other than vbDefault means a run is in
    ''' progress, and most handlers return at once in that case.
    ''' </summary>
    Private FormMousePtr As Integer  'Merker
    ''' <summary>
    ''' Grand total in minutes over all month rows since the last ClearList call. Show_KomGeh writes
    ''' it as the final row.
    ''' </summary>
    Private summeall As Integer
    ''' <summary>
    ''' Number of the last spreadsheet row written. 0 means nothing has been exported, which keeps
    ''' cmdExcel disabled.
    ''' </summary>
    Private excRowIdx As Integer
    ''' <summary>
    ''' ListIndex of the end month in cbMonatJahr2, whose first entry is the start month. It
    ''' therefore equals the number of months after the start month (0 for a single month).
    ''' </summary>
    Private mj2 As Integer
    ''' <summary>
    ''' Grid size as passed to ReDimRowColArray.
    ''' </summary>
    Private excRowCount, excColumnCount As Integer

    ''' <summary>
    ''' First day of the evaluation period (1..31). The end day is preselected as the day before it.
    ''' </summary>
    Private StartDay As Integer

    ''' <summary>
    ''' True from Load until the first Shown, so the setup in Shown runs only once.
    ''' </summary>
    Private LoadingForm As Boolean
    ''' <summary>
    ''' Set by cmdEsc or by a failed step in Show_KomGeh. The month loops check it and stop.
    ''' </summary>
    Private CancelRequest As Boolean
    ''' <summary>
    ''' Taken from the ini key DisplayZASaldo. Ctrl in cmdAll adds the balance columns only when
    ''' this is True.
    ''' </summary>
    Private SaldoOk As Boolean
    ''' <summary>
    ''' Per-run flags read from Shift and Ctrl in cmdOk and cmdAll. They are reset at the end of
    ''' each run.
    ''' </summary>
    Private excInsertRow, excAppendSaldo, ShowAllDays As Boolean

    ''' <summary>
    ''' Sets the mode to ulUnload before the tick. Otherwise FormClosing would turn the Me.Close in
    ''' Unload back into another timer start.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub
    ''' <summary>
    ''' Cleanup runs only if Load marked the form as loaded, but the close itself always happens.
    ''' Because UnloadMode is then ulUnload, FormClosing saves the form and list view settings
    ''' instead of cancelling.
    ''' </summary>
    Public Sub Unload()
        If ELS_5.zeitauswF_loaded Then
            Call UnloadNewFindLvF(f1)
            CancelRequest = False
            Me.cbName.Items.Clear()
            Me.cbTag1.Items.Clear()
            Me.cbMonatJahr1.Items.Clear()
            Me.cbTag2.Items.Clear()
            Me.cbMonatJahr2.Items.Clear()
            lvZA.Clear(False)

            ' Persists the last chosen start day. Load clamps it back into 1..31.
            SaveSetting(AppTitle, "Settings", START_DAY_KEY, CStr(StartDay))
            If Not (excexp Is Nothing) Then
                Erase excDat
                Erase excCol
                excexp = Nothing
            End If
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the VB6-style pointer constants onto WinForms cursors. The stored value also serves as
    ''' the busy flag.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case vbAppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Any other value raises run-time error 5, so only the three listed constants
                    ' may be assigned.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Also switches the main window els5F, so it cannot be used during a run. cmdExcel and cmdEsc
    ''' are not touched here, which leaves cmdEsc available for cancelling.
    ''' </summary>
    Private Sub EnableControls(ByVal xbool As Boolean)
        With Me
            els5F.Enabled = xbool
            .cbName.Enabled = xbool
            .cbTag1.Enabled = xbool
            .cbMonatJahr1.Enabled = xbool
            .cbTag2.Enabled = xbool
            .cbMonatJahr2.Enabled = xbool
            .cmdSearch.Enabled = xbool
            .cmdOk.Enabled = xbool
            .cmdAll.Enabled = xbool
            .cmdPrint.Enabled = xbool
        End With
    End Sub

    ''' <summary>
    ''' Returns False and shows the error text when the export component cannot be created. Shown
    ''' then abandons its setup and closes the form.
    ''' </summary>
    Private Function Create_ExcExp() As Boolean
        '---------------------------------------------------------------------------
        On Error GoTo L1
        excexp = New exccom4.zaexport
        '---------------------------------------------------------------------------
        Create_ExcExp = True
L0:
        Exit Function
L1:
        Dim ErrText As String = Err.Description
        Dim X1 As String = "zaexport"
        Dim X2 As String = "exccom4.dll"
        MsgBoxDbg(using2S(LG(851), X1, X2) & vbCrLf & "(" & ErrText & ")", MsgBoxStyle.Exclamation, "")
        ' Resume L0 clears the error state and leaves the function with its default result, False.
        Resume L0
    End Function
    ''' <summary>
    ''' Reports the last error stored on the export object after SetColValues or SetRowValues has
    ''' returned False.
    ''' </summary>
    Private Sub ExcelErrMsg()
        Dim Dscp As String
        Dim ErrNo As Integer = excexp.ErrNumber
        Dscp = excexp.ErrDescription
        MsgBox1(LG(1323) & ": " & ErrNo & " - " & Dscp, MsgBoxStyle.Exclamation, "")
    End Sub
    ''' <summary>
    ''' Sizes the export grid, describes every column and writes the header row. WriteExcelExport
    ''' calls it only for the first person and month of a run (ClearList). Returns True only when
    ''' every column setting and the header row were accepted.
    ''' </summary>
    Private Function InitExcelExport(ByVal jahr As Integer, ByVal monat As Integer) As Boolean
        '---------------------------------------------------------------------------
        Dim k, NColumn As Integer
        Dim xM, xRows As Integer
        Dim mWT(31) As Integer
        Dim NDatum As String
        '---------------------------------------------------------------------------
        If excAppendSaldo Then
            NColumn = 44
        Else
            NColumn = 39
        End If
        ReDim excCol(NColumn)
        excexp.ExcelSheetName = excDatum
        excexp.Protect = kennwort

        ' Rows = one header plus one row per person and month. With excInsertRow there is also one
        ' separator row between consecutive persons. Example: 10 persons and 3 months (mj2 = 2)
        ' give 10 × 3 + 1 = 31 rows, plus 9 separators = 40.
        xM = mj2 + 1
        xRows = cbName.Items.Count
        xRows = xRows * xM + 1
        If excInsertRow Then incrI(xRows, cbName.Items.Count - 1)

        excexp.ReDimRowColArray(xRows, NColumn)
        excRowCount = xRows
        excColumnCount = NColumn

        ' Columns 1–3 are right-aligned identification fields of width 11.
        NColumn = 1
        Do
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 11
            NColumn += 1
        Loop Until NColumn > 3

        ' Column 4 is plain. Column 5 (the name) is wider and carries its own row colour.
        NColumn = 4
        excCol(NColumn).ColumnWidth = 11
        NColumn = 5
        excCol(NColumn).ColumnWidth = 23
        excCol(NColumn).RowInteriorColor = RGB(255, 255, 192)

        Dim ksum As Integer
        ' Columns 6–36 stand for days 1–31 (k = column − 5). Across several months the weekday of
        ' a given day differs from month to month, so all these columns get one colour. For a
        ' single month each column is coloured by the weekday of that date.
        NColumn = 6
        Do
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 4
            k = NColumn - 5
            If mj2 Then
                mWT(k) = 0
                excCol(NColumn).ColInteriorColor = RGB(255, 255, 192)
            Else
                ' A date such as day 31 in a 30-day month makes CDate throw. The error is
                ' swallowed and mWT(k) stays 0, which marks the column as lying outside the month.
                On Error Resume Next
                NDatum = CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(k, 2)
                mWT(k) = Weekday(CDate(NDatum), FirstDayOfWeek.Monday)
                On Error GoTo 0
                If mWT(k) = 0 Then 'monatsspezifisch
                    excCol(NColumn).ColInteriorColor = 0
                Else
                    ' Weekday with Monday as the first day returns 1–5 for Monday to Friday and
                    ' 6–7 for the weekend. The two colours therefore separate working days from
                    ' weekends.
                    If mWT(k) < 6 Then
                        excCol(NColumn).ColInteriorColor = RGB(255, 255, 192)
                        ksum += 1
                    Else
                        excCol(NColumn).ColInteriorColor = RGB(224, 255, 224)
                    End If
                End If
            End If
            ' Country code 31 gets its own number format string. All other codes use [h]:mm, whose
            ' square brackets let totals run past 24 hours.
            If ELS_5.ExcelCountryCode = 31 Then
                excCol(NColumn).NumberFormat = "[u]:mm"
            Else
                excCol(NColumn).NumberFormat = "[h]:mm"
            End If

            NColumn += 1
        Loop Until NColumn > 36

        ' Column 37 sums the 31 day columns to its left. The R1C1 formula text is chosen per
        ' ExcelCountryCode, with the RC form as the default.
        NColumn = 37
        excCol(NColumn).HorizontalAlignment = xlHAlignRight
        excCol(NColumn).ColumnWidth = 8
        excCol(NColumn).ColInteriorColor = RGB(255, 192, 128)
        If ELS_5.ExcelCountryCode = 31 Then
            excCol(NColumn).NumberFormat = "[u]:mm"
        Else
            excCol(NColumn).NumberFormat = "[h]:mm"
        End If
        Select Case ELS_5.ExcelCountryCode
            Case 31
                excCol(NColumn).FormulaR1C1 = "=SOM(RK[-31]:RK[-1])"
            Case 33
                excCol(NColumn).FormulaR1C1 = "=SOMME(LC(-31):LC(-1))"
            Case 49
                excCol(NColumn).FormulaR1C1 = "=SUMME(ZS(-31):ZS(-1))"
            Case Else
                excCol(NColumn).FormulaR1C1 = "=SUM(RC[-31]:RC[-1])"
        End Select

        NColumn = 38
        excCol(NColumn).HorizontalAlignment = xlHAlignRight
        excCol(NColumn).ColumnWidth = 6

        NColumn = 39
        excCol(NColumn).HorizontalAlignment = xlHAlignRight
        excCol(NColumn).ColumnWidth = 5

        ' Balance block: column 40 holds the working days and 41 the target per day, and 42 = 40 ×
        ' 41. Column 43 copies the balance from column 44 of the row above. Column 44 = month sum
        ' (column 37) + previous balance (43) − month target (42).
        If excAppendSaldo Then
            NColumn = 40 'ARBEITSTAGE MONAT
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 8

            NColumn = 41 'SOLLZEIT TAG
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 8
            excCol(NColumn).NumberFormat = "[h]:mm"

            NColumn = 42 'SOLLZEIT MONAT
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 8
            excCol(NColumn).ColInteriorColor = RGB(255, 192, 128)
            excCol(NColumn).NumberFormat = "[h]:mm"
            Select Case ELS_5.ExcelCountryCode
                Case 31
                    excCol(NColumn).FormulaR1C1 = "=RK[-2] * RK[-1]"
                Case 33
                    excCol(NColumn).FormulaR1C1 = "=LC(-2) * LC(-1)"
                Case 49
                    excCol(NColumn).FormulaR1C1 = "=ZS(-2) * ZS(-1)"
                Case Else
                    excCol(NColumn).FormulaR1C1 = "=RC[-2] * RC[-1]"
            End Select

            NColumn = 43 'SALDO Vormonat
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 10
            excCol(NColumn).NumberFormat = "[h]:mm"
            Select Case ELS_5.ExcelCountryCode
                Case 31
                    excCol(NColumn).FormulaR1C1 = "=R[-1]K[1]"
                Case 33
                    excCol(NColumn).FormulaR1C1 = "=L(-1)C(1)"
                Case 49
                    excCol(NColumn).FormulaR1C1 = "=Z(-1)S(1)"
                Case Else
                    excCol(NColumn).FormulaR1C1 = "=R[-1]C[1]"
            End Select

            NColumn = 44 'SALDO
            excCol(NColumn).HorizontalAlignment = xlHAlignRight
            excCol(NColumn).ColumnWidth = 10
            excCol(NColumn).ColInteriorColor = RGB(255, 255, 192)
            excCol(NColumn).NumberFormat = "[h]:mm"
            Select Case ELS_5.ExcelCountryCode
                Case 31
                    excCol(NColumn).FormulaR1C1 = "=RK[-7]+RK[-1]-RK[-2]"
                Case 33
                    excCol(NColumn).FormulaR1C1 = "=LC(-7)+LC(-1)-LC(-2)"
                Case 49
                    excCol(NColumn).FormulaR1C1 = "=ZS(-7)+ZS(-1)-ZS(-2)"
                Case Else
                    excCol(NColumn).FormulaR1C1 = "=RC[-7]+RC[-1]-RC[-2]"
            End Select
        End If

        '---------------------------------------------------------------------------
        For NColumn = 1 To excColumnCount
            With excCol(NColumn)
                If Not excexp.SetColValues(NColumn, .RowInteriorColor, .ColInteriorColor, .ColumnWidth,
                                           .HorizontalAlignment, .VerticalAlignment,
                                           .FormulaR1C1, .NumberFormat) Then
                    ExcelErrMsg()
                    '------------------------------------------------------------------------------
                    Exit Function
                End If
            End With
        Next NColumn

        ' Header row: captions for the identification columns, then the day labels, then the sum,
        ' month and year captions.
        ReDim excDat(excColumnCount)
        k = 0
        '-----------------------------
        excDat(1) = LG(522)
        excDat(2) = LG(226)
        excDat(3) = xFeld(k, 1)
        excDat(4) = xFeld(k, 3)
        excDat(5) = LG(337)
        '-----------------------------
        NColumn = 6
        ' Headers for several months show only the day number. Headers for a single month show the
        ' weekday name and the day, and days outside the month stay empty.
        Do
            k = NColumn - 5
            If mj2 Then
                excDat(NColumn) = CStr(k)
            Else
                ' wTag is indexed from 0, hence mWT(k) − 1.
                If mWT(k) > 0 Then excDat(NColumn) = wTag(mWT(k) - 1) & " " & CStr(k)
            End If
            NColumn += 1
        Loop Until NColumn > 36
        excDat(37) = LG(1347)
        excDat(38) = LG(706)
        excDat(39) = LG(1346)
        ' The balance captions are literal text and are not taken from LG.
        If excAppendSaldo Then
            excDat(40) = "Arb.tage (Monat)"
            excDat(41) = "Sollzeit (Tag)"
            excDat(42) = "Sollzeit (Monat)"
            excDat(43) = "Saldo (Vormonat)"
            excDat(44) = "Saldo"
        End If

        ' The header becomes row 1. Every later write increments excRowIdx first.
        incrI(excRowIdx, 1)
        If Not excexp.SetRowValues(excRowIdx, excDat) Then
            ExcelErrMsg()
        Else
            InitExcelExport = True
        End If
    End Function
    ''' <summary>
    ''' Writes one row for a person and month: identification from quadalin.Stamms, the daily
    ''' minutes from mTagSum formatted by str60, then month and year. Returns False when the header
    ''' setup, the person lookup or a row write fails, which makes Show_KomGeh flag a cancel.
    ''' </summary>
    Private Function WriteExcelExport(ByVal StammNr As Integer,
                                      ByRef mTagSum() As Integer,
                                      ByVal ClearList As Boolean,
                                      ByVal jahr As Integer,
                                      ByVal monat As Integer,
                                      ByVal mFirstDay As Integer,
                                      ByVal mLastDay As Integer) As Boolean
        '---------------------------------------------------------------------------
        Dim xDat(), xStamm(,) As String
        Dim xwhere, xtab As String
        Dim xOpt As String = ""
        Dim xFeld, d As String
        '---------------------------------------------------------------------------
        If ClearList Then
            If Not InitExcelExport(jahr, monat) Then
                'Excel NOK !
                Exit Function
            End If
        End If
        '---------------------------------------------------------------------------
        xtab = "quadalin.Stamms"
        xFeld = "StammTyp,KartenNr,Name,Vorname,Feld1,Feld3"
        xwhere = "where StammNr=" & CStr(StammNr)
        Dim key As String
        Dim nRow, nCol As Integer
        nCol = 6
        nRow = 1
        ReDim xStamm(nRow, nCol)
        Dim nFound, mWT, ii, xc, wt As Integer
        Dim xErr As Boolean
        ' If the person record cannot be read, the function returns False and writes no row.
        If Not ReadXRowsXFields(xtab, xFeld, xwhere, xOpt, nCol, nRow, xStamm, 0, nFound, xErr, 0, 0) Then
            xStamm = Nothing
        Else
            excDat(1) = CStr(StammNr)
            excDat(2) = xStamm(1, 2)
            excDat(3) = xStamm(1, 5)
            excDat(4) = xStamm(1, 6)
            excDat(5) = NameVorname(xStamm(1, 3), xStamm(1, 4))
            xStamm = Nothing
            '-----------------------------------
            For ii = 1 To mLastDay
                d = CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(ii, 2)
                On Error Resume Next
                mWT = Weekday(CDate(d), FirstDayOfWeek.Monday)
                On Error GoTo 0
                If mWT > 0 And mWT < 6 Then
                    incrI(wt, 1)
                End If
                key = ""
                ' Across several months the day columns share one colour, so weekend cells get
                ' their colour from a key prefix on the cell text instead.
                If mj2 Then
                    If mWT > 5 Then key = "$(&H00E0FFE0)"
                End If
                xc = ii + 5
                ' Days with zero minutes stay empty instead of showing 00:00.
                If mTagSum(ii) Then
                    excDat(xc) = key & str60(mTagSum(ii))
                Else
                    excDat(xc) = key 'leer lassen
                End If
            Next ii
            '----------------------
            If mFirstDay > 1 Then
                For ii = 1 To mFirstDay - 1
                    key = "$(&H0040FFFF)" 'FIXED GE
                    xc = ii + 5
                    excDat(xc) = key
                Next ii
            End If
            '----------------------
            incrI(mLastDay, 1)
            For ii = mLastDay To 31
                key = "$(&H0040FFFF)" 'FIXED GE
                xc = ii + 5
                excDat(xc) = key
            Next ii
            '-----------------------------------
            excDat(37) = "" 'Monat : GELEERT
            excDat(38) = CStr(monat) 'Monat : Zahl
            excDat(39) = CStr(jahr) 'Jahr
            ' Target and balance cells are left empty for the sheet formulas. The previous-balance
            ' cell gets a space only on a person's first month (cbMonatJahr2 index 0) and stays
            ' empty afterwards.
            If excAppendSaldo Then
                For ii = 40 To 44
                    excDat(40) = CStr(wt) 'Arbeitstage (Monat)
                    excDat(41) = "" 'Sollzeit (Tag)
                    excDat(42) = "" 'Sollzeit (Monat)
                    If cbMonatJahr2.ListIndex = 0 Then
                        'Saldo Vormonat
                        excDat(43) = " "
                    Else
                        excDat(43) = ""
                    End If
                    excDat(44) = "" 'Saldo
                Next ii
            End If
            '-----------------------------------

            If excInsertRow Then
                ii = cbName.ListIndex
                If ii Then
                    ii = cbMonatJahr2.ListIndex
                    If ii = 0 Then
                        ReDim xDat(excColumnCount)
                        xDat(1) = "$(CR)"
                        incrI(excRowIdx, 1)
                        If Not excexp.SetRowValues(excRowIdx, xDat) Then
                            ExcelErrMsg()
                            '------------------------------------------------------------------------------
                            Exit Function
                        End If
                        ' Array.Clear acts only on the local separator buffer; excDat keeps its
                        ' contents.
                        Array.Clear(xDat, 0, xDat.Length)
                    End If
                End If
            End If

            incrI(excRowIdx, 1)
            If Not excexp.SetRowValues(excRowIdx, excDat) Then
                ExcelErrMsg()
            Else
                WriteExcelExport = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the latest booking on the day before xTag, rolling back over month and year ends. Only
    ''' if that booking's ZE_Buchung is 1 does it return its time in zeit6 as "HHMM00". Returns
    ''' False only when a lookup reports failure through Opened; True with an empty zeit6 means no
    ''' matching booking.
    ''' </summary>
    Private Function Get_ZEBuc_Before(ByVal xTag As Integer, ByVal monat As Integer, ByVal jahr As Integer,
                                      ByVal ErInfoNr As String,
                                      ByRef zeit6 As String) As Boolean
        '---------------------------------------------------------------------------
        Dim xwhere, xtab, xFeld, xOpt, xie, xrec, xDate As String
        Dim Opened As Boolean
        '---------------------------------------------------------------------------
        zeit6 = ""
        ' Example: xTag 1 with monat 1 becomes day xLastDay(12, jahr − 1) = 31 of December of the
        ' previous year.
        decrI(xTag, 1)
        If xTag < 1 Then
            decrI(monat, 1)
            If monat < 1 Then
                monat = 12
                decrI(jahr, 1)
            End If
            xTag = xLastDay(monat, jahr)
        End If
        '--------------------------
        xDate = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(xTag, 2) & "'"
        ' The date-only comparison is written in each database's syntax: dbo.date for MSSQL, cast
        ' for Firebird, date() otherwise.
        If DATABASE.USE_MSSQL Then
            xwhere = "where dbo.date(EreignisDatum) = " & xDate
        ElseIf DATABASE.USE_FBSQL Then
            xwhere = "where cast(EreignisDatum as date) = " & xDate
        Else
            xwhere = "where date(EreignisDatum) = " & xDate
        End If
        xwhere = xwhere & " and EreignisInfoNr in (" & ErInfoNr & ")"
        xwhere = xwhere & " and ZE_Buchung >0"
        ' Descending order makes the first row returned the last booking of that day.
        xOpt = "order by EreignisDatum desc,LfdNr desc"
        xtab = "quadalin.Ereignisse"
        xFeld = "ZE_Buchung"
        xrec = Get_FieldWithOrder(xtab, xFeld, xwhere, xOpt, False, Opened)
        If Not Opened Then
            If xrec = "1" Then
                xFeld = "EreignisDatum"
                xie = Get_FieldWithOrder(xtab, xFeld, xwhere, xOpt, False, Opened)
                If Opened Then Exit Function
                ' Characters 12–13 and 15–16 of the timestamp text are read as hour and minute.
                ' This gives the six-digit form that val60 reads.
                zeit6 = Mid(xie, 12, 2) & Mid(xie, 15, 2) & "00"
            End If
            Get_ZEBuc_Before = True
        End If
    End Function
    ''' <summary>
    ''' Mirror of Get_ZEBuc_Before for the next day. It looks at the earliest booking of that day
    ''' and returns a time only when its ZE_Buchung is 2.
    ''' </summary>
    Private Function Get_ZEBuc_After(ByVal xTag As Integer, ByVal monat As Integer, ByVal jahr As Integer,
                                     ByVal mLastDay As Integer,
                                     ByVal ErInfoNr As String,
                                     ByRef zeit6 As String) As Boolean
        '---------------------------------------------------------------------------
        Dim xwhere, xtab, xFeld, xOpt, xie, xrec, xDate As String
        Dim Opened As Boolean
        '---------------------------------------------------------------------------
        zeit6 = ""
        incrI(xTag, 1)
        ' Past the month end the date rolls to day 1 of the next month, and from December to
        ' January of the next year.
        If xTag > xLastDay(monat, jahr) Then
            incrI(monat, 1)
            If monat > 12 Then
                monat = 1
                incrI(jahr, 1)
            End If
            xTag = 1
        End If
        '--------------------------
        xDate = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(xTag, 2) & "'"
        If DATABASE.USE_MSSQL Then
            xwhere = "where dbo.date(EreignisDatum) = " & xDate
        ElseIf DATABASE.USE_FBSQL Then
            xwhere = "where cast(EreignisDatum as date) = " & xDate
        Else
            xwhere = "where date(EreignisDatum) = " & xDate
        End If
        xwhere = xwhere & " and EreignisInfoNr in (" & ErInfoNr & ")"
        xwhere = xwhere & " and ZE_Buchung >0"
        ' Ascending order makes the first row the earliest booking of the day.
        xOpt = "order by EreignisDatum,LfdNr"
        xtab = "quadalin.Ereignisse"
        xFeld = "ZE_Buchung"
        xrec = Get_FieldWithOrder(xtab, xFeld, xwhere, xOpt, False, Opened)
        If Not Opened Then
            If xrec = "2" Then
                xFeld = "EreignisDatum"
                xie = Get_FieldWithOrder(xtab, xFeld, xwhere, xOpt, False, Opened)
                If Opened Then Exit Function
                zeit6 = Mid(xie, 12, 2) & Mid(xie, 15, 2) & "00"
            End If
            Get_ZEBuc_After = True
        End If
    End Function

    ''' <summary>
    ''' Formats minutes as hours:minutes, with a leading "-" for negative values; hours get at least
    ''' two digits. Examples: 510 → "08:30", −75 → "-01:15", 6000 → "100:00".
    ''' </summary>
    Private Function str60(ByVal summe As Integer) As String
        Dim s As String
        Dim d As String = ""
        If summe < 0 Then
            d = "-"
            summe = Math.Abs(summe)
        End If
        Dim hh As Integer : Dim mm As Integer
        hh = summe \ 60
        mm = summe Mod 60
        Dim xh As String
        If hh > 99 Then
            xh = CStr(hh)
        Else
            xh = str0(hh, 2)
        End If
        s = d & xh & ":" & str0(mm, 2)
        str60 = s
    End Function
    ''' <summary>
    ''' Parses a six-digit "HHMMSS" time into minutes since midnight, dropping the seconds and
    ''' keeping the sign. Example: "083000" → 83000 → hh = 8, mm = 30 → 510.
    ''' </summary>
    Private Function val60(ByVal z As String) As Integer
        Dim w As Integer
        Dim hh, mm As Integer
        Dim neg As Boolean
        w = valI(z, False)
        neg = (w < 0)
        If w < 0 Then w = Math.Abs(w)
        hh = w \ 10000
        mm = (w \ 100) Mod 100
        w = hh * 60 + mm
        If neg = True Then
            val60 = 0 - w
        Else
            val60 = w
        End If
    End Function
    ''' <summary>
    ''' Returns the number of days in a month. February has 29 days when the year is divisible by 4,
    ''' and a month outside 1..12 yields 0.
    ''' </summary>
    Private Function xLastDay(ByVal monat As Integer, ByVal jahr As Integer) As Integer
        Dim xlD As Integer
        Select Case monat
            Case 2
                If jahr Mod 4 <> 0 Then xlD = 28 Else xlD = 29
            Case 4, 6, 9, 11
                xlD = 30
            Case 1, 3, 5, 7, 8, 10, 12
                xlD = 31
        End Select
        xLastDay = xlD
    End Function

    ''' <summary>
    ''' Fills cbName with every person whose type is in StammtypenSelect and whose ZE_Buchung_Ok is
    ''' 1, sorted by name, with the StammNr stored as ItemData. On a count or read failure, or when
    ''' nothing is found, the list stays empty and Shown reports it.
    ''' </summary>
    Private Sub Get_StammZA()
        '---------------------------------------------------------------------------
        Dim undef, xErr As Boolean
        Dim xStamm(,) As String
        Dim xwhere, xtab, xopt, xFeld As String
        Dim j, StammNr, jj, n As Integer
        '---------------------------------------------------------------------------
        xtab = "quadalin.Stamms"
        xFeld = "StammNr,KartenNr,Name,Vorname"
        xwhere = "where stammtyp in (" & StammtypenSelect & ")"
        xwhere = xwhere & " and ZE_Buchung_Ok=1"
        xopt = "order by Name,Vorname"
        ' The count sizes the receiving array before the read.
        n = Get_Count(xtab, xwhere, 1, undef)
        If Not undef Then
            j = 4
            ReDim xStamm(n, j)
            CheckMandant = True
            If Not ReadXRowsXFields(xtab, xFeld, xwhere, xopt, j, n, xStamm, 100, jj, xErr, 0, 0) Then
                xStamm = Nothing
                '------------------------------------------------------------------------------
                Exit Sub
            Else
                If jj = 0 Then
                    xStamm = Nothing
                    '------------------------------------------------------------------------------
                    Exit Sub
                Else
                    For j = 1 To jj
                        StammNr = valI(xStamm(j, 1), False)
                        Me.cbName.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(KartenName50(StammNr,
                                        xStamm(j, 2), NameVorname(xStamm(j, 3), xStamm(j, 4))), StammNr))
                        ' Pumps messages every 20 items so the window stays responsive on long
                        ' lists.
                        If j Mod 20 = 0 Then Application.DoEvents()
                    Next j
                End If
            End If
            xStamm = Nothing
        End If
    End Sub
    '---------------------------------------------------------------------------
    Private Sub Fill_MonatJahr()
        Dim di1, mo1, ja1 As Integer
        Dim mb1 As Integer
        Dim mo2, ja2 As Integer
        Dim xy As String : Dim yj As Integer
        Dim Opened As Boolean
        '---------------------------------------------------------------------------
        Me.cbMonatJahr1.Items.Clear()
        Me.cbMonatJahr2.Items.Clear()
        '---------------------------------------------------------------------------
        Dim d As String
        d = Get_Field("quadalin.Ereignisse", "min(EreignisDatum)", "where ZE_Buchung >0", Opened, False)
        ' Nothing is added when the query fails, when there are no bookings, or when the earliest
        ' booking lies after today. This ensures the loop below always reaches the current month.
        If Not (Opened Or (d = "")) Then
            yj = Date10ToInteger(DateDbToGr(Mid(d, 1, 10)))
            di1 = DateToInteger()
            If yj <= di1 Then
                ja1 = valI(Mid(d, 1, 4), False)
                mo1 = valI(Mid(d, 6, 2), False)
                ' DateString has the MM-dd-yyyy form, so the year starts at position 7 and the
                ' month at position 1.
                xy = DateString
                ja2 = valI(Mid(xy, 7, 4), False)
                mo2 = valI(Mid(xy, 1, 2), False)
                Do
                    mb1 = Me.cbMonatJahr1.Items.Add("  " & str0(mo1, 2) & "." & CStr(ja1))
                    If mo1 = mo2 And ja1 = ja2 Then
                        ' A start day above 1 makes the period reach into the following month, so
                        ' the month before the current one is preselected. MaxI keeps the index at
                        ' 0 when only one month exists.
                        If StartDay > 1 Then
                            Me.cbMonatJahr1.ListIndex = MaxI(0, mb1 - 1)
                        Else
                            Me.cbMonatJahr1.ListIndex = mb1
                        End If
                        Exit Do
                    End If
                    mo1 += 1
                    If mo1 > 12 Then
                        mo1 = 1
                        ja1 += 1
                    End If
                Loop
            End If
        End If
    End Sub
    '---------------------------------------------------------------------------
    Private Sub Show_KomGeh(ByVal jahr As Integer,
                            ByVal monat As Integer,
                            ByVal mFirstDay As Integer,
                            ByVal mLastDay As Integer,
                            ByVal ClearList As Boolean,
                            ByVal OnlyMonthResult As Boolean,
                            ByRef DisplayResult As Boolean)
        '---------------------------------------------------------------------------
        Dim xZE() As String
        ' monatsz is reset for each day and holds that day's minutes. tageszt keeps running over
        ' the whole range of this call.
        Dim StammNr, es1, es2, mt, monatsz, tageszt, eins, aktUpd, kom As Integer
        Dim mt1, mt2, mt3, mt4, xzt, xvon, xmax, i, xRes As Integer
        Dim d, d2, alist, StammName, xSql As String
        Dim fg1, fg2, Manz, xFetch, Opened, S3Prepared As Boolean
        Dim xwhere, xtab, xopt, xFeld As String
        Dim xz6 As String = ""
        Dim xName As String = ""
        '---------------------------------------------------------------------------
        Dim nxView As ListViewItem
        ' Day totals indexed by day of month, passed to WriteExcelExport.
        Dim TagesZ(31) As Integer
        Dim NDatum As Date
        Dim mWt1 As Integer
        '---------------------------------------------------------------------------
        If Me.cbName.ListIndex = -1 Or Me.cbMonatJahr1.ListIndex = -1 Then
            StartUnloadTimer()
            '------------------------------------------------------------------------------
            Exit Sub
        End If

        nxView = Nothing
        ' The first call of a run clears the list and the grand total.
        If ClearList Then
            Me.lvZA.Clear(False)
            summeall = 0
            Application.DoEvents()
        End If

        ' Blank separator rows are added in two cases. In month mode they precede the first month
        ' of every person except the first. In detail mode with ShowAllDays they precede every
        ' month after the first.
        If excInsertRow Then
            Dim w As Integer
            If OnlyMonthResult Then
                w = Me.cbName.ListIndex
                If w Then
                    w = Me.cbMonatJahr2.ListIndex
                    If w = 0 Then
                        nxView = Me.lvZA.ListItems.Add("")
                        aktUpd = nxView.Index
                        Me.lvZA.xSubItems(aktUpd, 7) = ""
                    End If
                End If
            Else
                If mj2 Then
                    '---------------------------------------------------------------
                    If ShowAllDays Then
                        w = Me.cbMonatJahr2.ListIndex
                        If w > 0 Then
                            nxView = Me.lvZA.ListItems.Add("")
                            aktUpd = nxView.Index
                            Me.lvZA.xSubItems(aktUpd, 7) = ""
                        End If
                    End If
                End If
            End If
        End If

        eins = Me.cbName.ListIndex
        StammNr = Me.cbName.ItemData(eins)
        StammName = Me.cbName.List(eins)
        xtab = "quadalin.Ereignis_Infos"
        xwhere = "where StammNr=" & CStr(StammNr)
        ' Comma-separated list of the person's EreignisInfoNr values, used in the IN clauses
        ' below. MSSQL and Firebird build it through Get_FieldList, the other databases through
        ' the list() aggregate.
        Dim ErInfoNr As String = ""
        If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
            xFeld = "EreignisInfoNr"
            ErInfoNr = DATABASE.Get_FieldList(xtab, xFeld, xwhere, Opened, False)
        Else
            xFeld = "list(EreignisInfoNr)"
            ErInfoNr = Get_Field(xtab, xFeld, xwhere, Opened, False)
        End If
        If Opened Then GoTo ShowCancel

        ' A person without any EreignisInfoNr still gets a zero total row in month mode. In detail
        ' mode with ShowAllDays, −1 is used so the IN clause is not empty and every day is still
        ' walked. Otherwise nothing is shown.
        If ErInfoNr = "" Then
            If OnlyMonthResult Then
                GoTo DrawSum
            Else
                If ShowAllDays Then
                    ErInfoNr = "-1"
                Else
                    Exit Sub
                End If
            End If
        End If
        xtab = "quadalin.VEreignisse"
        xFeld = "EreignisInfo,Ereignisdatum,ZE_Buchung"

        ' Each day gets its own prepared statement and cursor, which are closed and dropped again
        ' before the next day.
        For mt = mFirstDay To mLastDay
            d = "'" & CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(mt, 2) & "'"
            d2 = str0(mt, 2) & "." & str0(monat, 2) & "." & CStr(jahr)
            NDatum = CDate(CStr(jahr) & "-" & str0(monat, 2) & "-" & str0(mt, 2))
            ' Weekday with Monday as the first day, so wTag(mWt1 − 1) gives the weekday label for
            ' column 1.
            mWt1 = Weekday(NDatum, FirstDayOfWeek.Monday)
            '---------------------------
            alist = wTag(mWt1 - 1)

            If DATABASE.USE_MSSQL Then
                xwhere = "where dbo.date(EreignisDatum) = " & d
            ElseIf DATABASE.USE_FBSQL Then
                xwhere = "where cast(EreignisDatum as date) = " & d
            Else
                xwhere = "where date(EreignisDatum) = " & d
            End If

            xwhere = xwhere & " and EreignisInfoNr in (" & ErInfoNr & ")"
            ' Firebird accepts only the four booking codes handled below; the other databases
            ' accept any positive code.
            If DATABASE.USE_FBSQL Then
                xwhere = xwhere & " and ZE_Buchung in (1,2,3,4)"
            Else
                xwhere = xwhere & " and ZE_Buchung >0"
            End If
            xopt = "order by EreignisDatum, LfdNr"
            monatsz = 0
            '-------------------------------------------------------------------------
            es1 = -1
            es2 = -1
            xvon = 32760 : xmax = 3
            '---------------------------------------
            'Die FetchSqlDB werden immer tageweise durchgeführt !!
            '------------------------------------------------------
            i = 0
            xSql = "prepare S3 from select " & xFeld
            xSql = xSql & " from " & xtab
            xSql = xSql & " " & xwhere
            xSql = xSql & " " & xopt
            If DATABASE.USE_FBSQL Then
                ' Firebird gets the table name without the schema prefix. Only the first
                ' occurrence is replaced, which is the one in the from clause.
                xSql = Replace(xSql, "quadalin.", "", 1, 1, CompareMethod.Text)
            End If
            If Not DATABASE.SendWsqlExec(xSql, xRes, 3, xFetch, "") Then GoTo ShowCancel
            S3Prepared = True
            If Not DATABASE.SendWsqlExec("DECLARE C3 CURSOR FOR S3", xRes, 0, xFetch, "") Then GoTo ShowCancel
            If Not DATABASE.SendWsqlExec("OPEN C3", xRes, 0, xFetch, xSql) Then GoTo ShowCancel
            '-------------------------------------------------------------------------
            ReDim xZE(xmax)
            Do
                If OnlyMonthResult Then Application.DoEvents()
                i = i + 1
                ' More than 32760 rows on one day stop the reading and raise a warning after the
                ' loop.
                If i > xvon Then
                    Manz = True
                    Exit Do
                End If
                ' A fetch that returns no row ends the day. i is decremented so it counts the rows
                ' actually read, and 0 means the day had no bookings.
                If Not DATABASE.FetchSqlDb(256, xmax, xZE, 3, 100, xFetch) Then
                    i -= 1 'Fetch war erfolglos
                    Exit Do
                End If
                '-------------------------------------------------------------------------
                If Not OnlyMonthResult Then
                    If Not ShowAllDays Then
                        If i = 1 Then
                            If Me.lvZA.Count > 0 Then
                                nxView = Me.lvZA.ListItems.Add("")
                                aktUpd = nxView.Index
                                Me.lvZA.xSubItems(aktUpd, 7) = ""
                            End If
                        End If
                    End If
                End If
                ' The booking time as "HHMM00", taken from the timestamp text and fed to val60.
                d = Mid(xZE(2), 12, 2) & Mid(xZE(2), 15, 2) & "00"
                xName = xZE(1)
                kom = valI(xZE(3), False)
                ' The flags are reset for every row, so after the loop they describe the day's
                ' last booking. fg1 means it was a 3 or 4 that opened a new row; fg2 means an
                ' interval was left open.
                fg1 = False : fg2 = False
                '-------------------------------------------------------------------------
                If es1 = -1 Then
                    '---------------------------------------------------------------------
                    If Not OnlyMonthResult Then
                        nxView = Me.lvZA.ListItems.Add(xName)
                        aktUpd = nxView.Index
                        Me.lvZA.xSubItems(aktUpd, 1) = alist
                        Me.lvZA.xSubItems(aktUpd, 2) = d2
                        Me.lvZA.xSubItems(aktUpd, 7) = ""
                    End If
                    '-----------------------------------------------------
                    Select Case kom
                        '----------------------------------------------
                        Case 1, 3, 4
                            '----------------------------------------------
                            es1 = val60(d)
                            If Not OnlyMonthResult Then
                                Me.lvZA.xSubItems(aktUpd, 3) = Mid(xZE(2), 12, 5)
                            End If
                            fg2 = True
                            '-------------------------------------------------------------
                        Case Else
                            '----------------------------------------------
                            If Not OnlyMonthResult Then
                                Me.lvZA.xSubItems(aktUpd, 3) = "--:--"
                                Me.lvZA.xSubItems(aktUpd, 4) = Mid(xZE(2), 12, 5)
                                Me.lvZA.xSubItems(aktUpd, 5) = nxView.SubItems(3).Text
                                Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                                Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                            End If
                            '----------------------------------------------
                            If i = 1 Then
                                mt1 = val60(d)
                                mt2 = val60("090000")
                                If mt1 <= mt2 Then
                                    '#####################################
                                    If Not Get_ZEBuc_Before(mt, monat, jahr, ErInfoNr, xz6) Then
                                        '---------------------------------------------------------------
                                        GoTo ShowCancel
                                    Else
                                        If Len(xz6) = 6 Then
                                            mt3 = val60(xz6)
                                            mt4 = val60("150000")
                                            If mt3 >= mt4 Then
                                                xzt = mt1
                                                monatsz = monatsz + xzt
                                                tageszt = tageszt + xzt
                                                If Not OnlyMonthResult Then
                                                    Me.lvZA.xSubItems(aktUpd, 3) = "(00:00)"
                                                    Me.lvZA.xSubItems(aktUpd, 4) = Mid(xZE(2), 12, 5)
                                                    Me.lvZA.xSubItems(aktUpd, 5) = str60(xzt)
                                                    Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                                                    Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                                                End If
                                            End If
                                        End If
                                    End If
                                    '#####################################
                                End If
                            End If
                    End Select
                    '---------------------------------------------------------
                Else
                    ' With an interval open, codes 2, 3 and 4 close it at this time and add es2 −
                    ' es1 minutes. Example: open at 08:00 (480), close at 12:30 (750) → 270
                    ' minutes, shown as "04:30".
                    Select Case kom
                        '---------------------------------------------------------
                        Case 2, 3, 4
                            '---------------------------------------------------------
                            es2 = val60(d)
                            xzt = es2 - es1
                            monatsz = monatsz + xzt
                            tageszt = tageszt + xzt
                            If Not OnlyMonthResult Then
                                Me.lvZA.xSubItems(aktUpd, 4) = Mid(xZE(2), 12, 5)
                                Me.lvZA.xSubItems(aktUpd, 5) = str60(xzt)
                                Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                                Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                            End If
                            ' Code 2 leaves nothing open. Codes 3 and 4 start the next interval on
                            ' a new row at the same moment.
                            If kom = 2 Then
                                es1 = -1 : es2 = -1
                            Else
                                If Not OnlyMonthResult Then
                                    nxView = Me.lvZA.ListItems.Add(xName)
                                    aktUpd = nxView.Index
                                    Me.lvZA.xSubItems(aktUpd, 1) = alist
                                    Me.lvZA.xSubItems(aktUpd, 2) = d2
                                    Me.lvZA.xSubItems(aktUpd, 3) = Mid(xZE(2), 12, 5)
                                    Me.lvZA.xSubItems(aktUpd, 7) = ""
                                End If
                                fg1 = True : es1 = es2
                            End If
                            '---------------------------------------------------------
                        Case Else
                            '---------------------------------------------------------
                            es1 = val60(d)
                            If Not OnlyMonthResult Then
                                Me.lvZA.xSubItems(aktUpd, 4) = "--:--"
                                Me.lvZA.xSubItems(aktUpd, 5) = nxView.SubItems(4).Text
                                Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                                Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)

                                nxView = Me.lvZA.ListItems.Add(xName)
                                aktUpd = nxView.Index
                                Me.lvZA.xSubItems(aktUpd, 1) = alist
                                Me.lvZA.xSubItems(aktUpd, 2) = d2
                                Me.lvZA.xSubItems(aktUpd, 3) = Mid(xZE(2), 12, 5)
                                Me.lvZA.xSubItems(aktUpd, 7) = ""
                            End If
                            fg2 = True
                            '---------------------------------------------------------------
                    End Select
                End If
            Loop
            '---------------------------------------------------------------
            If Manz Then
                Manz = False
                d = CStr(using1S(LG(692), d2)) & vbCrLf
                d = d & LG(693)
                BeepZ()
                MsgBox1(d, MsgBoxStyle.Exclamation, "")
            End If
            ' The cursor and statement are released every day so that S3 and C3 can be prepared
            ' again for the next day.
            DATABASE.SendWsqlExec("CLOSE C3", xRes, 0, xFetch, "")
            DATABASE.SendWsqlExec("DROP STATEMENT S3", xRes, 0, xFetch, "")
            S3Prepared = False
            '-------------------------------------------------------------------------
            If Not OnlyMonthResult Then
                If fg1 Then
                    Me.lvZA.ListItems.RemoveAt(aktUpd)
                Else
                    If fg2 Then
                        Me.lvZA.xSubItems(aktUpd, 4) = "--:--"
                        Me.lvZA.xSubItems(aktUpd, 5) = nxView.SubItems(4).Text
                        Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                        Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                    End If
                End If
            End If
            '-------------------------------------------------------------------------
            If fg2 Then
                '-----------------------------------------------------
                If kom = 1 Then
                    '-----------------------------------------------------
                    mt3 = es1
                    mt4 = val60("150000")
                    If mt3 >= mt4 Then
                        '#####################################
                        If Not Get_ZEBuc_After(mt, monat, jahr, mLastDay, ErInfoNr, xz6) Then
                            '-------------------------------------------------------------------------
                            GoTo ShowCancel
                        Else
                            If Len(xz6) = 6 Then
                                mt1 = val60(xz6)
                                mt2 = val60("090000")
                                If mt1 <= mt2 Then
                                    xzt = 1440 - mt3
                                    monatsz = monatsz + xzt
                                    tageszt = tageszt + xzt
                                    If Not OnlyMonthResult Then
                                        Me.lvZA.xSubItems(aktUpd, 4) = "(24:00)"
                                        Me.lvZA.xSubItems(aktUpd, 5) = str60(xzt)
                                        Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                                        Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                                    End If
                                End If
                            End If
                        End If
                        '#####################################
                    End If
                End If
            End If
            '-------------------------------------------------------------------------
            fg1 = False : fg2 = False
            If Not OnlyMonthResult Then
                '---------------------------------------------------------
                If ShowAllDays Then
                    If i = 0 Then
                        If xName = "" Then
                            xName = Get_StammDesc(StammNr, Opened)
                            '---------------------------------------------------------------
                            If Opened Then GoTo ShowCancel
                        End If
                        nxView = Me.lvZA.ListItems.Add(xName)
                        aktUpd = nxView.Index
                        Me.lvZA.xSubItems(aktUpd, 1) = alist
                        Me.lvZA.xSubItems(aktUpd, 2) = d2
                        Me.lvZA.xSubItems(aktUpd, 3) = "--:--"
                        Me.lvZA.xSubItems(aktUpd, 4) = nxView.SubItems(3).Text
                        Me.lvZA.xSubItems(aktUpd, 5) = nxView.SubItems(4).Text
                        Me.lvZA.xSubItems(aktUpd, 6) = str60(monatsz)
                        Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)
                    End If
                End If
            End If
            ' Stores the day total (monatsz holds one day) for the export.
            TagesZ(mt) = monatsz
        Next
' In month mode this adds one row per person and month, with the range total in column 7. The last
' call of a run (DisplayResult) also adds a rule line and the grand total row.
DrawSum:
        If OnlyMonthResult Then
            nxView = Me.lvZA.ListItems.Add(StammName)
            aktUpd = nxView.Index
            Me.lvZA.xSubItems(aktUpd, 2) = str0(monat, 2) & "." & CStr(jahr)

            For eins = 3 To 6
                Me.lvZA.xSubItems(aktUpd, eins) = "--:--"
            Next eins
            Me.lvZA.xSubItems(aktUpd, 7) = str60(tageszt)

            summeall = summeall + tageszt
            If DisplayResult Then
                nxView = Me.lvZA.ListItems.Add("")
                aktUpd = nxView.Index
                Me.lvZA.xSubItems(aktUpd, 7) = StringS("-", 10)
                nxView = Me.lvZA.ListItems.Add(LG(694))
                aktUpd = nxView.Index
                Me.lvZA.xSubItems(aktUpd, 7) = str60(summeall)
            End If
            ' Selecting and then deselecting the row after EnsureVisible brings it into view
            ' without leaving a selection behind.
            nxView.EnsureVisible()
            nxView.Selected = True
            nxView.Selected = False
            Application.DoEvents()
        Else
            ' Detail mode scrolls to the last row. Errors in this view-only step are ignored.
            If Me.lvZA.Count > 0 Then
                On Error Resume Next
                Me.lvZA.ListItems(0).Selected = False
                nxView = Me.lvZA.ListItems(Me.lvZA.ListItems.Count - 1)
                aktUpd = nxView.Index
                nxView.EnsureVisible()
                nxView.Selected = True
                nxView.Selected = False
                xSetFocus(Me.lvZA, False)
                On Error GoTo 0
            End If
        End If

        ' Only month mode exports. A successful write ends here; a failed one falls through to
        ' ShowCancel, so the caller stops the run.
        If OnlyMonthResult And ExcelAvailable Then
            TagesZ(0) = tageszt
            If WriteExcelExport(StammNr, TagesZ, ClearList, jahr, monat, mFirstDay, mLastDay) Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

' Releases a cursor left open by a jump out of the day loop before flagging the cancel.
ShowCancel:
        If S3Prepared Then
            DATABASE.SendWsqlExec("CLOSE C3", xRes, 0, xFetch, "")
            DATABASE.SendWsqlExec("DROP STATEMENT S3", xRes, 0, xFetch, "")
        End If
        CancelRequest = True
    End Sub
    '---------------------------------------------------------------------------

    Private Sub cbMonatJahr1_ClickX() Handles cbMonatJahr1.ClickX
        Dim a, b, xx As Integer
        Dim mo, ja, le As Integer
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        If Me.lvZA.Count > 0 Then Me.lvZA.Clear(False)
        If Me.cbMonatJahr1.Items.Count = 0 Then Exit Sub
        '---------------------------------------------------------------------------
        Me.cbMonatJahr2.Items.Clear()
        a = Me.cbMonatJahr1.ListIndex
        Me.cbMonatJahr2.AddItem(Me.cbMonatJahr1.List(a), -1)
        For b = 2 To 12
            incrI(a, 1)
            ' Stops early when fewer than 11 months follow in cbMonatJahr1.
            If a = Me.cbMonatJahr1.Items.Count Then Exit For
            Me.cbMonatJahr2.AddItem(Me.cbMonatJahr1.List(a), -1)
        Next

        Me.cbTag1.Items.Clear()
        a = Me.cbMonatJahr1.ListIndex
        mo = valI(Mid(Me.cbMonatJahr1.List(a), 3, 2), False)
        ja = valI(Mid(Me.cbMonatJahr1.List(a), 6, 4), False)
        le = xLastDay(mo, ja)
        For b = 1 To le
            xx = Me.cbTag1.AddItem(str0(b, 2), -1)
            If b = StartDay Then Me.cbTag1.ListIndex = xx
        Next
        If (Me.cbTag1.ListIndex = -1) AndAlso (Me.cbTag1.ListCount > 0) Then
            Me.cbTag1.ListIndex = Me.cbTag1.ListCount - 1
        End If

        ' A start day above 1 makes the period end in the following month, so the second entry is
        ' chosen when it exists.
        If StartDay > 1 Then
            Me.cbMonatJahr2.ListIndex = MinI(1, Me.cbMonatJahr2.ListCount - 1)
        Else
            Me.cbMonatJahr2.ListIndex = 0
        End If
        Me.cmdExcel.Enabled = False
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cbMonatJahr2_ClickX() Handles cbMonatJahr2.ClickX
        Dim a, b, MonMax As Integer
        Dim mo, ja, le1 As Integer
        Dim t As Integer

        If MousePointer <> vbDefault Then Exit Sub

        If Me.lvZA.Count > 0 Then Me.lvZA.Clear(False)

        Me.cbTag2.Items.Clear()

        a = Me.cbMonatJahr2.ListIndex
        mo = valI(Mid(Me.cbMonatJahr2.List(a), 3, 2), True)
        ja = valI(Mid(Me.cbMonatJahr2.List(a), 6, 4), True)

        If Me.cbMonatJahr1.List(Me.cbMonatJahr1.ListIndex) = Me.cbMonatJahr2.List(a) Then
            le1 = MaxI(1, valI(Me.cbTag1.List(Me.cbTag1.ListIndex), False))
        Else
            le1 = 1
        End If

        MonMax = xLastDay(mo, ja)
        For b = le1 To MonMax
            t = Me.cbTag2.AddItem(str0(b, 2), -1)
            If b = StartDay - 1 Then Me.cbTag2.ListIndex = t
        Next

        If (Me.cbTag2.ListIndex = -1) AndAlso (Me.cbTag2.ListCount > 0) Then
            Me.cbTag2.ListIndex = Me.cbTag2.ListCount - 1
        End If
        Me.cmdExcel.Enabled = False
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cbName_ClickX() Handles cbName.ClickX
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        If Me.lvZA.Count > 0 Then Me.lvZA.Clear(False)
        Me.cmdExcel.Enabled = False
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cbTag1_ClickX() Handles cbTag1.ClickX
        Dim xin As Integer
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        xin = Me.cbTag1.ListIndex
        If xin < 0 Then Exit Sub
        Me.StartDay = MaxI(1, valI(Compatibility.VB6.GetItemString(Me.cbTag1, xin), False))
        cbMonatJahr2_ClickX()
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Dim Spm1, Spm2, i, xb, mo, mo1, mo2, ja As Integer
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        MousePointer = vbHourglass
        EnableControls(False)
        'zeitauswF aktiv
        CancelRequest = False
        ' The modifier keys held during the click choose the variants. They are read once here and
        ' reset at L1.
        excInsertRow = SpecialKeyPressed(16) 'Shift
        excAppendSaldo = SpecialKeyPressed(17) 'Control
        excAppendSaldo = excAppendSaldo And SaldoOk
        excRowIdx = 0
        Me.cmdExcel.Enabled = False
        xSetFocus(Me.lvZA, False)
        mj2 = Me.cbMonatJahr2.ListIndex

        excDatum = Trim(Me.cbMonatJahr1.List(Me.cbMonatJahr1.ListIndex))
        If mj2 Then 'nicht mo1=mo2 and ja1=ja2 then
            excDatum = excDatum & "-" & Trim(Me.cbMonatJahr2.List(Me.cbMonatJahr2.ListIndex))
        End If
        ' The export holds persons × months rows, and more than 2400 is refused before anything
        ' runs.
        If ExcelAvailable Then
            xb = Me.cbName.ListCount * (mj2 + 1)
            If xb > 2400 Then
                MsgBox1(LG(315) & vbCrLf &
                LG(1262), MsgBoxStyle.Exclamation, "")
                GoTo L1
            End If
        End If

        xb = Me.cbName.ListCount - 1
        For Spm1 = 0 To xb
            ' Show_KomGeh reads the person from cbName, and cbMonatJahr2's index decides where its
            ' separator rows go. The selections are therefore moved along with the loops.
            Me.cbName.ListIndex = Spm1
            '-------------------------------------------------------------------------
            For Spm2 = 0 To mj2
                Me.cbMonatJahr2.ListIndex = Spm2
                i = Me.cbMonatJahr2.ListIndex
                mo = valI(Mid(Me.cbMonatJahr2.List(i), 3, 2), False)
                ja = valI(Mid(Me.cbMonatJahr2.List(i), 6, 4), False)
                ' Each month defaults to the full month. The first month starts at the cbTag1 day
                ' and the last ends at the cbTag2 day.
                mo1 = 1 : mo2 = xLastDay(mo, ja)
                If Spm2 = 0 Then
                    mo1 = MaxI(1, valI(Me.cbTag1.List(Me.cbTag1.ListIndex), False))
                End If
                If Spm2 = mj2 Then
                    mo2 = MaxI(1, valI(Me.cbTag2.List(Me.cbTag2.ListIndex), False))
                End If
                ' The first person's first month clears the list and builds the export header. The
                ' last person's last month writes the grand total.
                Show_KomGeh(ja, mo, mo1, mo2, Spm1 = 0 And Spm2 = 0, True, Spm1 = xb And Spm2 = mj2)
                If CancelRequest Then
                    MsgBox1(LG(695) & " ...", MsgBoxStyle.Information, "")
                    Me.cbMonatJahr2.ListIndex = mj2
                    GoTo L1
                End If
            Next Spm2
            '-------------------------------------------------------------------------
        Next Spm1

        ' Export becomes available only when at least one row was written.
        Me.cmdExcel.Enabled = excRowIdx > 0
L1:
        EnableControls(True)
        'zeitauswF frei
        excAppendSaldo = False
        excInsertRow = False
        MousePointer = vbDefault
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        CancelRequest = True
        If Not MousePointer = vbDefault Then
            BeepZ()
            Exit Sub
        End If
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Opens the filled sheet through the export object. Any exception is reported, and the buttons
    ''' are restored at cmdExcel_End.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        MousePointer = vbHourglass
        EnableControls(False)
        Me.cmdExcel.Enabled = False

        ' When ExcelBusyCheck reports True, only a message is shown and nothing is opened.
        If ExcelBusyCheck() Then
            MsgBox1(LG(269), MsgBoxStyle.Information, "")
        Else
            On Error GoTo cmdExcel_Err
            '-----------------------------------------------------------------------
            With excexp
                If Not .ShowExcelSheet(False, 2, 6, 37, True) Then
                    Dim msg As String = using1I(LG(772), .ErrNumber) & vbCrLf &
                    .ErrDescription
                    SetForegroundWindow(Me.Handle.ToInt32)
                    MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                End If
            End With
        End If

cmdExcel_End:
        Me.cmdExcel.Enabled = True
        EnableControls(True)
        MousePointer = vbDefault
        Exit Sub
cmdExcel_Err:
        Display_ErrMsg(Err, Me.Name, "cmdExcel_Click", "excexp..ShowExcelSheet", False)
        Resume cmdExcel_End
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim Spm, i, mo, mo1, mo2, ja As Integer
        Dim lm1, kmj As String
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        MousePointer = vbHourglass
        EnableControls(False)
        'zeitauswF aktiv

        CancelRequest = False
        excInsertRow = SpecialKeyPressed(16) 'Shift
        ShowAllDays = SpecialKeyPressed(17) 'Control
        excRowIdx = 0
        Me.cmdExcel.Enabled = False
        xSetFocus(Me.lvZA, False)
        mj2 = Me.cbMonatJahr2.ListIndex

        For Spm = 0 To mj2
            Me.cbMonatJahr2.ListIndex = Spm
            i = Me.cbMonatJahr2.ListIndex
            mo = valI(Mid(Me.cbMonatJahr2.List(i), 3, 2), False)
            ja = valI(Mid(Me.cbMonatJahr2.List(i), 6, 4), False)
            mo1 = 1 : mo2 = xLastDay(mo, ja)
            If Spm = 0 Then
                mo1 = MaxI(1, valI(Me.cbTag1.List(Me.cbTag1.ListIndex), False))
            End If
            If Spm = mj2 Then
                mo2 = MaxI(1, valI(Me.cbTag2.List(Me.cbTag2.ListIndex), False))
            End If
            ' Only the first month clears the list, so the following months are appended below it.
            Show_KomGeh(ja, mo, mo1, mo2, Spm = 0, False, False)
            '-------------------------------------------------------------------------
            If Spm < mj2 Then
                Application.DoEvents()
                If CancelRequest Then
                    MsgBox1(LG(695) & " ...", MsgBoxStyle.Information, "")
                    Me.cbMonatJahr2.ListIndex = mj2
                    GoTo L1
                End If
            End If
        Next Spm

        ' An empty result is reported together with the person and the month range.
        If Me.lvZA.Count = 0 Then
            lm1 = Me.cbName.List(Me.cbName.ListIndex)
            lm1 = lm1 & vbCrLf
            kmj = Trim(Me.cbMonatJahr1.List(Me.cbMonatJahr1.ListIndex))
            If mj2 Then 'nicht mo1=mo2 and ja1=ja2 then
                kmj = kmj & "-" & Trim(Me.cbMonatJahr2.List(Me.cbMonatJahr2.ListIndex))
            End If
            MsgBox1(lm1 & using1S(LG(696), kmj), MsgBoxStyle.Information, "")
        End If
L1:
        EnableControls(True)
        'zeitauswF frei
        ShowAllDays = False
        excInsertRow = False
        MousePointer = vbDefault

    End Sub
    '---------------------------------------------------------------------------
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Dim xin As Integer
        Dim mjaktu, optioncr As String
        '---------------------------------------------------------------------------
        If MousePointer <> vbDefault Then Exit Sub
        MousePointer = vbHourglass
        xin = Me.cbMonatJahr1.ListIndex
        If xin = -1 Then
            BeepZ()
            Exit Sub
        End If
        '---------------------------------------------------------------------------
        mjaktu = Trim(Me.cbMonatJahr1.List(xin))
        If CStr(Me.lblInfo.Tag) = "ok" Then mjaktu = mjaktu & " (" & Me.lblInfo.Text & ")"
        optioncr = TS_SESSION_ID & "za.$$$"
        PRINT_LV.Print_ListView_lv(Me, Me.lvZA, LG(697), mjaktu, optioncr, False)

        MousePointer = vbDefault
    End Sub
    '---------------------------------------------------------------------------
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim Spm, Spm2, halo1, xl As Integer
        Dim d As String
        Dim xResult As System.Windows.Forms.DialogResult
        '---------------------------------------------------------------------------
        If Not MousePointer = vbDefault Then Exit Sub
        MousePointer = vbHourglass

        searchstammF.Tag = "Key_Zeitausw"

        xResult = searchstammF.ShowDialog()
        DoEvents(False)

        If xResult = System.Windows.Forms.DialogResult.OK Then
            '-------------------------------------------------------------------------
            With searchstammF
                '-------------------------------------------------------------------------
                Me.cbName.Items.Clear()
                Me.lblInfo.Text = "" : Me.lblInfo.Tag = "Key_nothing"
                ' With more than one entry selected, all selected entries are taken; otherwise
                ' only the single current entry.
                If .lstFound.SelCount > 1 Then
                    xl = .lstFound.ListCount - 1
                    For Spm = 0 To xl
                        'MULTIGREEN !
                        If .lstFound.Selected(Spm) = True Then
                            d = CStr(.lstFound.ItemData(Spm))
                            ' The ItemData of the search list holds the StammNr followed by two
                            ' more characters, which are cut off. Example: "1234501" → 12345.
                            halo1 = valI(Microsoft.VisualBasic.Strings.Left(d, Len(d) - 2), False)
                            Spm2 = Me.cbName.AddItem(Get_KartenName50(halo1), -1)
                            Me.cbName.ItemData(Spm2) = halo1
                            If (Spm Mod 20) = 0 Then Application.DoEvents()
                        End If
                    Next Spm
                Else
                    xl = .lstFound.ListIndex
                    d = CStr(.lstFound.ItemData(xl))
                    halo1 = valI(Microsoft.VisualBasic.Strings.Left(d, Len(d) - 2), False)
                    Spm2 = Me.cbName.AddItem(Get_KartenName50(halo1), -1)
                    Me.cbName.ItemData(Spm2) = halo1
                End If
            End With
            '-------------------------------------------------------------------------
            Me.cbName.ListIndex = 0
            With searchstammF
                Me.lblInfo.Text = Format2(.cb1.List(.cb1.ListIndex) & " : " & .txt1(0).Text,
                                          CStr(Me.cbName.ListCount))
                Me.lblInfo.Tag = "ok"
            End With
        End If

        MousePointer = vbDefault
    End Sub


    ''' <summary>
    ''' F1 opens help and F6 starts the search while it is allowed. Combinations with Shift, Ctrl or
    ''' Alt are ignored.
    ''' </summary>
    Private Sub zeitauswF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                els5F.ShowHelpContextID(7310)
            Case System.Windows.Forms.Keys.F6
                If Me.cmdSearch.Enabled = True Then Call cmdSearch_Click(Me.cmdSearch, New System.EventArgs())
        End Select
    End Sub
    '---------------------------------------------------------------------------
    Private Sub zeitauswF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim jj1 As Integer
        Dim xb, i, halo As Integer
        Dim Opened, xOk As Boolean
        '---------------------------------------------------------------------------
        If LoadingForm = False Then Exit Sub
        LoadingForm = False
        '------------------------
        Me.lblInfo.Text = "" : Me.lblInfo.Tag = "Key_nothing"
        MousePointer = vbHourglass
        EnableControls(False)
        Me.Refresh()
        If ExcelAvailable Then
            If Not Create_ExcExp() Then
                '------------------------------------------------------------------------------
                GoTo INIT_END
            End If
        End If
        '------------
        Select Case CStr(Me.Tag)
            ' "Key_nothing" lists all persons allowed to book.
            Case "Key_nothing"
                Get_StammZA()
                If Me.cbName.ListCount > 0 Then
                    Me.cbName.ListIndex = 0
                Else
                    MsgBox1(LG(698), MsgBoxStyle.Information, "")
                    '------------------------------------------------------------------------------
                    GoTo INIT_END
                End If
                Me.lblInfo.Text = Format2(LG(699), CStr(Me.cbName.Items.Count))
            ' "Key_SelItems" takes the selected rows of the main list, whose item names carry the
            ' StammNr from the sixth character on. Persons without ZE_Buchung_Ok = 1 are skipped.
            ' jj1 counts the selected rows to choose the message when none qualify.
            Case "Key_SelItems"
                With els5F.lv2
                    For i = 1 To .ListItems.Count
                        If .ListItems(i - 1).Selected = True Then
                            jj1 += 1
                            xb = valI(Mid(.ListItems(i - 1).Name, 6), False)
                            xOk = Get_Field("quadalin.Stamms", "ZE_Buchung_Ok",
                                            "where StammNr=" & CStr(xb), Opened, False) = "1"
                            If Opened Then Exit For
                            If xOk Then
                                halo = Me.cbName.AddItem(Get_KartenName50(xb), -1)
                                Me.cbName.ItemData(halo) = xb
                            End If
                        End If
                        If (i Mod 20) = 0 Then Application.DoEvents()
                    Next
                End With
                '---------------------------------------------------------------
                If Me.cbName.ListCount > 0 Then
                    Me.cbName.ListIndex = 0
                    If Me.cbName.ListCount > 1 Then
                        Me.lblInfo.Text = Format2(using1S(LG(701), Last_EditTitle), CStr(Me.cbName.ListCount))
                    Else
                        Me.lblInfo.Text = using1S(LG(700), Last_EditTitle)
                    End If
                Else
                    Select Case jj1
                        Case 0
                            MsgBox1(using1S(LG(702), Last_EditTitle), MsgBoxStyle.Information, "")
                            '------------------------------------------------------------------------------
                            GoTo INIT_END
                        Case 1
                            MsgBox1(LG(703), MsgBoxStyle.Information, "")
                            '------------------------------------------------------------------------------
                            GoTo INIT_END
                        Case Else
                            MsgBox1(LG(704), MsgBoxStyle.Information, "")
                            '------------------------------------------------------------------------------
                            GoTo INIT_END
                    End Select
                End If
            ' Any other Tag value is taken as a single StammNr.
            Case Else
                xb = valI(CStr(Me.Tag), False)
                Me.cbName.AddItem(Get_KartenName50(xb), -1)
                Me.cbName.ItemData(0) = xb
                Me.cbName.ListIndex = 0
        End Select

        Call Fill_MonatJahr()
        If Me.cbMonatJahr1.ListCount = 0 Then
            '------------------------------------------------------------------------------
            MsgBox1(LG(705), MsgBoxStyle.Information, "")
        Else
            EnableControls(True)
            MousePointer = vbDefault
            ' Calling the month handler fills the start-day, end-month and end-day lists for the
            ' preselected month.
            Call cbMonatJahr1_ClickX()
            ' From here on, a close by the user goes through the timer path in FormClosing.
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If

INIT_END:
        els5F.Enabled = True
        '   - - - - -
        StartUnloadTimer()
    End Sub

    ''' <summary>
    ''' The list view's automatic back colour is on only while this form is active.
    ''' </summary>
    Private Sub zeitauswF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.lvZA.DisableBackColorAutoSet = False
    End Sub

    Private Sub zeitauswF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.lvZA.DisableBackColorAutoSet = True
    End Sub

    ''' <summary>
    ''' The shared loaded flag stops a second Load from adding the column headers again.
    ''' </summary>
    Private Sub zeitauswF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If ELS_5.zeitauswF_loaded Then Exit Sub
        ELS_5.zeitauswF_loaded = True
        '---------------------------------------------------------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        LoadingForm = True
        CenterToScreen()
        Me.Text = ELS5_INFO & LG(697)

        Me.lblMonatJahr1.Text = LG(125) & " / " & LG(706)
        Me.lblMonatJahr2.Text = Me.lblMonatJahr1.Text
        Me.lblName.Text = LG(3) & " :"
        Me.lblInfo.Text = "" : Me.lblInfo.Tag = "Key_nothing"
        '---------------------------------------------------------------------------
        With Me.lvZA
            ' Eight columns: the item text plus xSubItems 1–7. Show_KomGeh fills them with
            ' weekday, date, from, to, duration, day total and running total.
            .ColumnHeaders.Add(LG(3), 166)
            .ColumnHeaders.Add(LG(125), 39)
            .ColumnHeaders.Add(LG(452), 71, HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(707), 59, HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(708), 59, HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(709), 59, HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(710), 59, HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(711), 73, HorizontalAlignment.Center)
        End With
        Dim x As String = "F6"
        ToolTip1.SetToolTip(Me.cmdSearch, " " & LG(583) & "   " & x & " ")

        Me.cmdOk.Text = LG(712)
        Me.cmdAll.Text = LG(713)

        ToolTip1.SetToolTip(Me.cmdExcel, " " & RemoveShortCut(LG(1092)) & " ")

        Me.cmdPrint.Text = LG(20)
        Me.cmdEsc.Text = LG(10)

        Me.cmdExcel.Visible = ExcelAvailable
        Me.cmdExcel.Enabled = False

        ' "@" is the default when the key is missing, so only an explicit 1 enables the balance
        ' columns.
        SaldoOk = SearchIniString(ELS5_Inifile, "Settings", "DisplayZASaldo", "@") = "1"
        StartDay = valI(GetSetting(AppTitle, "Settings", START_DAY_KEY, "1"), False)
        If StartDay < 1 Then StartDay = 1
        If StartDay > 31 Then StartDay = 31
        Call LoadFormSettings(Me)
        Call LoadListViewSettings(Me, Me.lvZA)
    End Sub

    ''' <summary>
    ''' A user close is cancelled and replaced by the unload timer, or simply refused while a run is
    ''' busy. A close coming from Unload saves the form and list view settings.
    ''' </summary>
    Private Sub zeitauswF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                      Handles Me.FormClosing
        Select Case UnloadMode
            Case CONSTS.UnloadModeEnum.ulUser
                If MousePointer <> vbDefault Then
                    e.Cancel = True
                    Exit Sub
                End If
                StartUnloadTimer()
                e.Cancel = True
                Exit Sub
            Case Else
                Call SaveFormSettings(Me)
                Call SaveListViewSettings(Me, Me.lvZA)
        End Select
    End Sub

    ''' <summary>
    ''' Clears the loaded flag so the form can be loaded again.
    ''' </summary>
    Private Sub zeitauswF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ELS_5.zeitauswF_loaded = False
    End Sub


    ''' <summary>
    ''' Sorting is refused because the running totals in column 7 depend on the chronological row
    ''' order.
    ''' </summary>
    Private Sub lvZA_ColumnClickX1(ByRef SortOk As Boolean) Handles lvZA.ColumnClickX
        BeepZ()
        SortOk = False
    End Sub

    ''' <summary>
    ''' Opens or continues the text search in lvZA and tells the list view that the search window
    ''' exists.
    ''' </summary>
    Private Sub lvZA_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) _
        Handles lvZA.xStartFind
        Call Find_lv(Me, f1, lvZA, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' Disabled before Unload so each request fires only once.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
