' Turns raw event records read from access-control devices into rows in the event tables, console
' lines and follow-up actions, and supplies the lookups and helpers this needs. Read_Events_All
' polls every online device, first in a 'W' pass and then in a 'V' pass. Get_Events fetches a
' block of records, takes the event-table lock through Lock_EventTables and hands each 8- or
' 10-byte record to Write_History, then commits once for the whole block. Write_History decodes
' date, event number and card for each device family, maps the number onto the shared tables that
' Read_EventDesc and Read_ZEBucDesc load into xEventDesc, xLogNr and xZEBucDesc, filters the
' event, stores it, and triggers person lookups, rights changes, pass control and time-booking
' output. Write_HistoryX stores events that the program raises itself, and the remaining routines
' write person history, the daily line log and the time-booking transfer file, and start the
' export tool.
Imports System.threading.Thread

Module HISTORY

    ''' <summary>
    ''' Event description for each event number 0..MAX_EREIGNISNR, filled by Read_EventDesc.
    ''' Write_History reads it with the final mapped event number to build the console and database
    ''' text, and the firmware-update info reads entry 19 from it.
    ''' </summary>
    Public xEventDesc(MAX_EREIGNISNR) As String
    ''' <summary>
    ''' Text for each time-booking kind, filled by Read_ZEBucDesc for numbers 0..MAX_ZE_BUCHUNG.
    ''' Write_History appends the entry in square brackets to the description of a validated
    ''' booking, and uses it as the target-time text for presence rows of kinds 1 and 2.
    ''' </summary>
    Public xZEBucDesc(MAX_EREIGNISNR) As String
    ''' <summary>
    ''' Log group for each event number. Read_EventDesc first sets every entry to -1 and then fills
    ''' the numbers that have a table row. A -1 therefore marks a number without a row:
    ''' Write_HistoryX refuses such a number, and Write_History stores it as UNKNOWN_EVENT.
    ''' </summary>
    Public xLogNr(MAX_EREIGNISNR) As Integer
    ''' <summary>
    ''' 256 lies one past the largest byte value, so it cannot collide with a raw event number taken
    ''' from a one-byte field of a device record. Numbers at or above it also skip the per-device
    ''' logging filter in Write_History.
    ''' </summary>
    Public Const UNKNOWN_EVENT = 256

    ''' <summary>
    ''' Both numbers lie above the byte range. In Write_History they belong to the set of events
    ''' that raise the alarm atom after a successful commit, together with the I/O-box events.
    ''' </summary>
    Public Const EV_NO_CONNECTION = 257, EV_CONNECTION_OK = 258

    Public Const MAX_EREIGNISGRUPPE = 5
    ''' <summary>
    ''' MAX_EREIGNISNR gives the upper bound of the three event arrays above (indexes 0..299) and of
    ''' the event numbers that Read_EventDesc accepts from the table.
    ''' </summary>
    Public Const MAX_EREIGNISNR = 299, MAX_GERAETETYP = 10
    Public Const MAX_TRANSPONDERTYP = 10, MAX_ZE_BUCHUNG = 4
    Public Const MAX_EREIGNISSE_PRO_BLOCK = 8

    Public Const LOG_SYSTEM = 0, LOG_ZUTRITT = 1, LOG_ZVERSUCH = 2
    Public Const LOG_ALARM = 3, LOG_SONSTIG = 4
    ''' <summary>
    ''' Progress markers for WriteLineLogFile. The error handler reads the last marker reached to
    ''' choose what to do: a retry on error 70 applies only to the open step, and a failure after
    ''' the open also cancels the program.
    ''' </summary>
    Private Const FINFO_OPEN = "(open)", FINFO_PRINT = "(print)", FINFO_CLOSE = "(close)"

    ''' <summary>
    ''' Path of the fixed-record time-booking file that Write_KomGeh1 appends to, and of the archive
    ''' file into which AppendLogZutritt moves those records.
    ''' </summary>
    Public ZUTRITT_LOGFILE, ZUTRITT_X_LOGFILE As String
    ''' <summary>
    ''' Automatic run time as 'hh:mm', built by Get_LastEventDeleteDateAndMore from configuration
    ''' value S6. It stays empty when nothing is configured.
    ''' </summary>
    Public EvtAutoTime As String
    ''' <summary>
    ''' Current day as a yyyymmdd integer. CheckIfEventInDateRange compares event dates against it
    ''' in the same form.
    ''' </summary>
    Public xActualDate As Integer
    ''' <summary>
    ''' When set, WriteLineLogFile rebuilds the daily log path from today's date before it writes,
    ''' and then clears the flag.
    ''' </summary>
    Public CheckLogFile As Boolean
    ''' <summary>
    ''' Set once Lock_EventTables has taken the lock. While it is set, further calls return True at
    ''' once and touch the database no more.
    ''' </summary>
    Public EventTablesLocked As Boolean
    ''' <summary>
    ''' Worker thread that runs LockThread. Lock_EventTables clears it after it stops waiting, so a
    ''' worker that finishes late can no longer write LockThreadResult.
    ''' </summary>
    Private EventLockThread As System.Threading.Thread
    ''' <summary>
    ''' Pending valid-to times reported by visitor terminals. Entries are separated by '_', and each
    ''' holds the 8-character device serial followed by a 19-character 'yyyy-mm-dd hh:mm:ss' time.
    ''' HandleValidToData1 appends entries and HandleValidToData2 consumes them.
    ''' </summary>
    Private ValidToData As String
    ''' <summary>
    ''' 0 while the lock worker is still running, 1234 after its update succeeded, -1 after the
    ''' update failed. Lock_EventTables waits for any nonzero value.
    ''' </summary>
    Dim LockThreadResult As Integer

    ''' <summary>
    ''' Reads the person row for StammNr and passes its fields to Write_StammHistory. It returns
    ''' False when the read fails or no row exists, because erg1 then keeps its default value.
    ''' </summary>
    Public Function Write_StammHistory_X(ByVal StammNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim erg1 As Boolean
        Dim logRows(,) As String
        Dim xSql, xWhere As String
        Dim SuccessCount, cntStammCol As Integer
        Dim SelRows As Integer
        Dim XLGNameNotFound, DbError As Boolean

        SuccessCount = 1
        cntStammCol = 8
        xSql = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,StammTyp,ZE_Buchung_Ok,MandantNr"
        xWhere = "where StammNr=" & StammNr
        ' logRows is used 1-based. Row 1, columns 1..8 hold the fields in the order of the field
        ' list above, so the array has one spare row and one spare column at index 0.
        ReDim logRows(SuccessCount, cntStammCol)
        ' IGNORE_ROWNOTFOUND makes a missing person a normal outcome. SelRows = 0 then skips the
        ' history write.
        If ReadXRowsXFields("quadalin.Stamms", xSql, xWhere, "", cntStammCol, SuccessCount, logRows, IGNORE_ROWNOTFOUND, XLGNameNotFound, SelRows, DbError, 0) Then
            If SelRows > 0 Then
                ' Transponder type and serial are joined into one value, as Write_StammHistory
                ' expects. Fields 7 and 8 (time-booking flag and tenant) are converted to integers
                ' with valI.
                erg1 = Write_StammHistory(logRows(1, 1) & logRows(1, 2), logRows(1, 3), logRows(1, 4), logRows(1, 5), StammNr, logRows(1, 6), valI(logRows(1, 7)), uid, valI(logRows(1, 8)), DoCommit)
            End If
        End If

        Write_StammHistory_X = erg1

    End Function

    ''' <summary>
    ''' Appends one history row for a person to Stamm_History, stamped with the database time
    ''' now(*). It returns the result of the insert.
    ''' </summary>
    Public Function Write_StammHistory(ByVal tTypSNr As String, ByVal KartenNr As String, ByVal xName As String, ByVal xVorname As String, ByVal StammNr As Integer, ByVal StammTyp As String, ByVal ZE_Buchung_Ok As Integer, ByVal uid As String, ByVal StammMndt As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim erg1 As Boolean
        Dim xValue, xSql As String

        ' The values must follow the column order of Stamm_History. AddHk quotes the mandatory
        ' texts, while EncloseOrNull quotes card number and first name or writes null for them.
        xValue = "now(*)," & AddHk(tTypSNr) & "," & EncloseOrNull(KartenNr) & ","
        xValue = xValue & AddHk(xName) & "," & EncloseOrNull(xVorname) & ","
        xValue = xValue & StammNr & "," & AddHk(StammTyp) & ","
        xValue = xValue & ZE_Buchung_Ok & "," & AddHk(uid) & "," & StammMndt
        xSql = using2S("insert into # values (#)", "quadalin.Stamm_History", xValue)

        ' DoCommit is passed through, so a caller inside a larger transaction can defer the
        ' commit.
        erg1 = SQL_ExecInsertStatement("quadalin.Stamm_History", "", xSql, 0, False, "", -1, DoCommit)

        Write_StammHistory = erg1

    End Function

    ''' <summary>
    ''' Checks that the export program exists and, for file databases, that its event database
    ''' exists, then launches the program in automatic mode. Each failed check is reported on the
    ''' console in red and ends the sub without a launch.
    ''' </summary>
    Public Sub Start_EVT4EXPORT()

        Dim erg1 As Boolean
        Dim FileName1, Path4SQLDatabase, xline1 As String

        xline1 = using1S(lg(249), "evt5-export.exe") & "..."
        onlineF.AddToText(xline1, 9, False, False)

        ' The database-file checks run only when USE_MSSQL is off. With MSSQL only the program
        ' file itself is checked.
        If Not USE_MSSQL Then
            ' C5 holds the folder of the export database. A True erg1 reports a read error and
            ' ends the sub without a console message.
            Path4SQLDatabase = Read_VarConfig("C5", erg1)
            If erg1 Then Exit Sub
            ' An empty folder is reported with the file name expected for the active database
            ' type, .fdb for Firebird and .db otherwise.
            If Path4SQLDatabase = "" Then
                If USE_FBSQL Then
                    FileName1 = "evt5.fdb"
                Else
                    FileName1 = "evt5.db"
                End If
                xline1 = vbTab & using1S("Error: Path to # not specified.!", AddChr34(FileName1))
                onlineF.AddToText(xline1, 12, False, False)
                Exit Sub
            End If
            AddBS(Path4SQLDatabase)
            ' For Firebird the .fdb file is preferred and the .db file is accepted as a fallback.
            ' If neither exists, the name goes back to .fdb so that the error below names the
            ' preferred file.
            If USE_FBSQL Then
                FileName1 = Path4SQLDatabase & "evt5.fdb"
                If Not FileExists(FileName1, False) Then
                    FileName1 = Path4SQLDatabase & "evt5.db"
                    If Not FileExists(FileName1, False) Then
                        FileName1 = Path4SQLDatabase & "evt5.fdb"
                    End If
                End If
            Else
                FileName1 = Path4SQLDatabase & "evt5.db"
            End If
            If Not FileExists(FileName1, False) Then
                xline1 = vbTab & using1S("Error: # not found.!", AddChr34(FileName1))
                onlineF.AddToText(xline1, 12, False, False)
                Exit Sub
            End If
        End If

        FileName1 = AppDir & "evt5-export.exe"
        If Not FileExists(FileName1, False) Then
            xline1 = vbTab & using1S("Error: # not found.!", AddChr34(FileName1))
            onlineF.AddToText(xline1, 12, False, False)
            Exit Sub
        End If

        ' The fixed-name global atom is registered once before the launch, unless it already
        ' exists. The name carries a trailing Chr(0).
        Dim szAppName As String = "SZTWV93625" & Chr(0)
        If GlobalFindAtom(szAppName) = 0 Then
            GlobalAddAtom(szAppName)
        End If

        Dim startparam As String = " mode=auto"
        StartProgramm(onlineF, FileName1, startparam, False)

    End Sub

    ''' <summary>
    ''' Resets the event-deletion state that CheckIfEventInDateRange reads, and rebuilds EvtAutoTime
    ''' from configuration value S6. DbError reports a failed configuration read.
    ''' </summary>
    Public Sub Get_LastEventDeleteDateAndMore(ByRef DbError As Boolean)

        EventDeleteDone = False
        EventsDeletedDate = 0

        EvtAutoTime = "" 'not used in line-version

        ' On a multi-server setup with the validity check disabled, the deletion state stays reset
        ' and EvtAutoTime stays empty.
        If MultiServerOk And ValidCheckDisabled Then Exit Sub

        Dim hTime As String
        Dim hx1 As Integer
        hTime = Read_VarConfig("S6", DbError)
        If DbError Then Exit Sub
        If hTime = "" Then Exit Sub
        ' S6 holds the time as a plain number. For example 730 is padded to four digits as '0730',
        ' and the first two and last two digits give '07:30'.
        hx1 = valI(hTime)
        hTime = str0(hx1, 4)
        EvtAutoTime = Mid(hTime, 1, 2) & ":" & Mid(hTime, 3, 2)

    End Sub

    ''' <summary>
    ''' Decides whether an event dated EventDate (yyyymmdd) may be stored. Every Exit Function path
    ''' leaves the result False, so only the end of the function can accept the event.
    ''' </summary>
    Public Function CheckIfEventInDateRange(ByVal EventDate As Integer) As Boolean

        Dim erg1 As Boolean
        Dim xxx As String

        If EventDate > xActualDate Then
            ' An event dated after the current day is refused before 23:46. For example,
            ' TimeString '23:50:10' gives 2350, which is above 2345, so the next-day test below
            ' runs.
            If valI(Mid(TimeString, 1, 2) & Mid(TimeString, 4, 2)) <= 2345 Then Exit Function
            xxx = xActualDate
            ' DateSerial rolls day + 1 over month and year ends. For the last day of a month, z1
            ' is therefore the first of the next month and matches an event dated that day; every
            ' other later date is refused.
            Dim z1 As System.DateTime = DateSerial(valI(Mid(xxx, 1, 4)), valI(Mid(xxx, 5, 2)), valI(Mid(xxx, 7, 2)) + 1)
            xxx = EventDate
            Dim z2 As System.DateTime = DateSerial(valI(Mid(xxx, 1, 4)), valI(Mid(xxx, 5, 2)), valI(Mid(xxx, 7, 2)))
            If z2 <> z1 Then Exit Function
        End If

        ' While no deletion has been done, every date that passed the test above is accepted.
        ' After a deletion only events on or after EventsDeletedDate pass.
        If Not EventDeleteDone Then
            erg1 = True
        Else
            erg1 = EventDate >= EventsDeletedDate
        End If

        CheckIfEventInDateRange = erg1

    End Function

    ''' <summary>
    ''' Treats every year divisible by 4 as a leap year. Write_History uses it only to accept or
    ''' reject February 29.
    ''' </summary>
    Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean

        Dim erg1 As Boolean

        erg1 = CBool(jahr Mod 4 = 0)

        IsSchaltjahr = erg1

    End Function

    ''' <summary>
    ''' Loads event descriptions and log groups into xEventDesc and xLogNr. It returns True only
    ''' after a successful read. Until it has run, xLogNr holds only zeros, which Write_History and
    ''' Write_HistoryX would read as group 0 for every event.
    ''' </summary>
    Public Function Read_EventDesc() As Boolean

        Dim logRows(,) As String
        Dim SuccessCount, cntStammCol As Integer
        Dim SelRows, ZaehlNr, savXLGDB, EreignisNr As Integer
        Dim erg1, XLGNameNotFound, ReadError As Boolean
        Dim xSql, xWhere, xOrder, Desc1 As String
        ' When this value is passed as the flag and XLGNameNotFound comes back True, the loop
        ' below retries with the plain description column.
        Const SELECT_OHNE_XLG_NUMMER = -143

        onlineF.AddToText(lg(57), 9, False, False) 'Ereignisse einlesen...

        Array.Clear(xLogNr, 0, xLogNr.Length)

        ' The row count sizes the result array. An empty event table is reported as a critical
        ' message box and leaves the function False. A True erg1 from the count ends the function
        ' without a message.
        SuccessCount = Get_Count("quadalin.Ereignis_Nummern", "", 0, erg1)
        If erg1 Then Exit Function
        If SuccessCount = 0 Then
            MsgBox1(lg(58), MsgBoxStyle.Critical, "") 'Ereignis-Tabelle ohne Inhalt.!!
            Erase logRows
            Exit Function
        End If

        xWhere = "" : xOrder = ""
        ' Selects the description column for the database language xLG_DB; for example xLG_DB = 2
        ' reads Beschreibung_2.
        xSql = using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_DB)
        savXLGDB = SELECT_OHNE_XLG_NUMMER : cntStammCol = 3

        ReDim logRows(SuccessCount, cntStammCol)
        ' Runs at most twice. The second pass uses the plain Beschreibung column with flag 0 and
        ' sets xLG_DB to 1, and after that the exit condition always holds. A failed read ends the
        ' function False.
        Do
            If Not ReadXRowsXFields("quadalin.Ereignis_Nummern", xSql, xWhere, xOrder, cntStammCol, SuccessCount, logRows, savXLGDB, XLGNameNotFound, SelRows, ReadError, 0) Then
                Erase logRows
                Exit Function
            End If
            If savXLGDB <> SELECT_OHNE_XLG_NUMMER Or Not XLGNameNotFound Then Exit Do
            xSql = "EreignisNr,Beschreibung,EreignisLogNr"
            savXLGDB = 0 : xLG_DB = 1
        Loop

        Array.Clear(xEventDesc, 0, xEventDesc.Length)
        ' -1 marks event numbers that have no row. Write_History maps them to UNKNOWN_EVENT and
        ' Write_HistoryX refuses them.
        For ZaehlNr = 0 To MAX_EREIGNISNR
            xLogNr(ZaehlNr) = -1
        Next
        If XXX_BUT_DEVICES Then
            ' For some device mixes MASTER_CARD becomes a localized text in angle brackets,
            ' escaped by CheckSql and cut to 20 characters. It replaces $(MID) in the descriptions
            ' below, and Write_History uses it when it changes rights by master card.
            If Not (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) Then
                MASTER_CARD = StringMaxChars(CheckSql("<" & lg(173) & ">"), 20)
            End If
        End If

        For ZaehlNr = 1 To SelRows
            EreignisNr = valI(logRows(ZaehlNr, 1))
            Select Case EreignisNr
                Case 0 To MAX_EREIGNISNR
                    Dim x1, xx As String
                    x1 = "$(MID)"
                    ' Only the first $(MID) is replaced (start 1, count 1), and the search ignores
                    ' case.
                    If InStr(1, logRows(ZaehlNr, 2), x1, CompareMethod.Text) > 0 Then
                        xx = Replace(logRows(ZaehlNr, 2), x1, MASTER_CARD, 1, 1, CompareMethod.Text)
                    Else
                        xx = logRows(ZaehlNr, 2)
                    End If
                    xEventDesc(EreignisNr) = xx
                    xLogNr(EreignisNr) = valI(logRows(ZaehlNr, 3))
                ' Numbers outside 0..MAX_EREIGNISNR are shown in a warning box and not stored, so
                ' their xLogNr stays -1.
                Case Else
                    Desc1 = using2S(lg(59), EreignisNr, logRows(ZaehlNr, 2))
                    MsgBox1(Desc1, MsgBoxStyle.Exclamation, "")
            End Select 'keine weitere Verarbeitung
        Next ZaehlNr

        Erase logRows
        Read_EventDesc = True

    End Function

    ''' <summary>
    ''' Loads the time-booking texts into xZEBucDesc and returns True only after a successful read.
    ''' An empty table is shown as a critical message, and numbers outside 0..MAX_ZE_BUCHUNG are
    ''' reported and skipped.
    ''' </summary>
    Public Function Read_ZEBucDesc() As Boolean

        Dim logRows(,) As String
        Dim SuccessCount, MaxColumn As Integer
        Dim erg1, XLGNameNotFound, ReadError As Boolean
        Dim xSql, xWhere, xOrder, Desc1 As String
        Dim ZaehlNr, SelRows, Nr As Integer
        Dim tabName As String = "quadalin.ZE_Buchungen"

        SuccessCount = Get_Count(tabName, "", 0, erg1)
        If erg1 Then Exit Function
        If SuccessCount = 0 Then
            MsgBox1(lg(60), MsgBoxStyle.Critical, "") '.Ereignis-Tabelle ohne Inhalt.!!
            Erase logRows
            Exit Function
        End If

        xSql = "ZE_Buchung,Beschreibung"
        xWhere = "" : xOrder = "" : MaxColumn = 2
        ReDim logRows(SuccessCount, MaxColumn)
        If Not ReadXRowsXFields(tabName, xSql, xWhere, xOrder, MaxColumn, SuccessCount, logRows, IGNORE_ROWNOTFOUND, XLGNameNotFound, SelRows, ReadError, 0) Then
            Erase logRows
            Exit Function
        End If

        ' The array is cleared only after a successful read, so a failed read leaves the previous
        ' texts in place.
        Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)

        For ZaehlNr = 1 To SelRows
            Nr = valI(logRows(ZaehlNr, 1))
            Select Case Nr
                Case 0 To MAX_ZE_BUCHUNG
                    xZEBucDesc(Nr) = logRows(ZaehlNr, 2)
                Case Else
                    Desc1 = using2S(lg(61), Nr, logRows(ZaehlNr, 2))
                    MsgBox1(Desc1, MsgBoxStyle.Exclamation, "") 'keine weitere Verarbeitung
            End Select
        Next

        Erase logRows
        Read_ZEBucDesc = True

    End Function

    ''' <summary>
    ''' Writes one time-booking record through Write_KomGeh1 and retries while the target is locked.
    ''' Error 70 is retried up to 8 times with a one-second pause, which gives 9 attempts in all.
    ''' Any other failure is reported once on the console with the error and ZUTRITT_LOGFILE. Such
    ''' failures include a False result with code 0, which comes from an unsupported booking kind or
    ''' a failed database insert.
    ''' </summary>
    Private Sub Write_KomGeh(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByVal DoCommit As Boolean)

        Dim xline1 As String
        Dim errDesc As String
        Dim xerr, xdes1 As Integer

        errDesc = ""
        While Not Write_KomGeh1(erDatum, KartenNr, EreignisInfo, LeserNr, ZEBuchung, xerr, errDesc, DoCommit)
            ' xdes1 counts the retries and starts at 0 as a fresh local variable.
            If xerr = 70 And xdes1 < 8 Then 'open-error
                xdes1 = xdes1 + 1
                pause(1000)
            Else
                xline1 = using2S(lg(41), Format2(CStr(xerr), errDesc), ZUTRITT_LOGFILE)
                onlineF.AddToText(xline1, 12, False, False)
                Exit Sub
            End If
        End While

    End Sub

    ''' <summary>
    ''' Fills the shared fixed-length record komgehRec. With ELS_ZA_KOMGEH it inserts the record as
    ''' one string into ZE_TransferDaten; otherwise it appends the record to ZUTRITT_LOGFILE. It
    ''' returns True on success. On a runtime error, err1 and errDesc carry the error and the result
    ''' is False.
    ''' </summary>
    Private Function Write_KomGeh1(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByRef err1 As Integer, ByRef errDesc As String, ByVal DoCommit As Boolean) As Boolean

        Dim insSql, values1, nameX As String
        Dim x, x1, y As Integer

        err1 = 0 : errDesc = ""
        With komgehRec
            ' erDatum has the form 'yyyy-mm-dd hh:mm:ss'. Characters 1-4, 6-7 and 9-10 give
            ' yyyymmdd, and characters 12-13, 15-16 and 18-19 give hhmmss.
            .datum.Value = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
            .zeit.Value = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)
            ' Card and reader numbers are parsed to integers and padded to 6 and 3 digits; for
            ' example card '42' becomes '000042'.
            .karte.Value = str0S(CStr(StringToInt(KartenNr, 0, 0, 0)), 6)
            .leser.Value = str0S(CStr(StringToInt(LeserNr, 0, 0, 0)), 3)
            ' EreignisInfo arrives quoted by AddHk from Write_History, so its first and last
            ' characters are dropped. A value shorter than 2 characters stores a single blank.
            x = Len(EreignisInfo)
            If x < 2 Then
                .nameA.Value = " "
            Else
                ' Only the file record is converted with WinToOem. The database path keeps the
                ' text as it came in.
                If ELS_ZA_KOMGEH Then
                    .nameA.Value = Trim(Mid(EreignisInfo, 2, x - 2))
                Else
                    .nameA.Value = WinToOem(Trim(Mid(EreignisInfo, 2, x - 2)))
                End If
                ' Chr(174), Chr(178) and Chr(185) are marker prefixes that Write_History puts in
                ' front of the info text for randomize commands and area-control outputs. One
                ' leading marker is removed so that the stored name begins with the text itself.
                nameX = Mid(.nameA.Value, 1, 1)
                If nameX = Chr(174) Or nameX = Chr(178) Or nameX = Chr(185) Then
                    nameX = Mid(.nameA.Value, 2)
                    .nameA.Value = nameX
                End If
            End If
            ' Booking kinds 1 to 4 map to KO, GE, KG and DG. Any other kind leaves the function
            ' before the error handler is armed, so the result is False with err1 = 0.
            Select Case ZEBuchung
                Case 1
                    .aktion.Value = "KO"
                Case 2
                    .aktion.Value = "GE"
                Case 3
                    .aktion.Value = "KG"
                Case 4
                    .aktion.Value = "DG"
                Case Else : Exit Function
            End Select
        End With

        On Error GoTo LOKAL_ERR
        If ELS_ZA_KOMGEH Then
            With komgehRec
                If USE_MSSQL Then
                    ' With MSSQL the values list has no entry for the first column; other
                    ' databases get an explicit null for it. The rest of the record is joined into
                    ' one quoted string, with quotes in the name doubled.
                    values1 = "'"
                Else
                    values1 = "null,'"
                End If
                values1 = values1 & .datum.Value & .zeit.Value & .karte.Value & .leser.Value & .aktion.Value & Replace(RTrim(.nameA.Value), "'", "''") & "'"
                insSql = "insert into quadalin.ZE_TransferDaten values (" & values1 & ")"
                If Not SQL_ExecInsertStatement("ZE_TransferDaten", "", insSql, 0, False, "", -1, DoCommit) Then Exit Function
            End With
        Else
            ' Random-access append: the record number is the count of whole records in the file
            ' plus 1. For example, a 300-byte file with 60-byte records gets record 6.
            x = Len(komgehRec)
            x1 = FreeFile()
            FileOpen(x1, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, x)
            y = CInt(LOF(x1)) \ x + 1
            FilePut(x1, komgehRec, y)
            FileClose(x1)
        End If
        Return True

GET_OUT:
        Exit Function

' Stores the error for Write_KomGeh, which retries on 70. The function result stays False.
LOKAL_ERR:
        err1 = Err.Number : errDesc = Err.Description
        Resume GET_OUT

    End Function

    ''' <summary>
    ''' Moves every record of ZUTRITT_LOGFILE to the end of ZUTRITT_X_LOGFILE and then empties the
    ''' source. Nothing happens in database mode, when either file cannot be opened with an
    ''' exclusive lock, or when the source holds no records.
    ''' </summary>
    Public Sub AppendLogZutritt()

        Dim recLen, logFileNr, recCount, errNr As Integer

        If ELS_ZA_KOMGEH Then Exit Sub

        recLen = Len(komgehRec)

        logFileNr = FreeFile()
        On Error Resume Next
        ' Opening with LockReadWrite makes other opens of the file fail while it is copied,
        ' including Write_KomGeh1's shared open, which Write_KomGeh retries. A failed open here
        ' ends the sub without a message.
        FileOpen(logFileNr, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, recLen)
        errNr = Err.Number
        On Error GoTo 0
        If errNr <> 0 Then Exit Sub

        ' The record count comes from the file length, so a partial record at the end is ignored.
        recCount = LOF(logFileNr) \ recLen
        If recCount = 0 Then
            FileClose(logFileNr)
            Exit Sub
        End If

        Dim xLogFileNr As Integer = FreeFile()
        On Error Resume Next
        FileOpen(xLogFileNr, ZUTRITT_X_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, recLen)
        errNr = Err.Number
        On Error GoTo 0
        If errNr <> 0 Then
            FileClose(logFileNr)
            Exit Sub
        End If

        Dim recNr, xRecCount As Integer
        ' Copied records go after the xRecCount records already in the archive. For example, 5
        ' existing and 3 new records fill records 6 to 8.
        xRecCount = LOF(xLogFileNr) \ recLen
        For recNr = 1 To recCount
            ' FileGet_KG reads into the shared komgehRec, which is then written out unchanged.
            FileGet_KG(logFileNr, komgehRec, recNr)
            FilePut(xLogFileNr, komgehRec, recNr + xRecCount)
        Next
        FileClose(xLogFileNr)
        FileClose(logFileNr)

        ' Reopening in Output mode truncates the source to zero length. This happens only after
        ' both files have been closed.
        logFileNr = FreeFile()
        FileOpen(logFileNr, ZUTRITT_LOGFILE, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        FileClose(logFileNr)

    End Sub

    ''' <summary>
    ''' Links an event-info row to a device. On MSSQL and Firebird an existing link is looked up
    ''' first and counts as success. Otherwise the insert runs directly, with
    ''' IGNORE_FOREIGNKEY_ERROR as its flag. A failed lookup or insert returns False.
    ''' </summary>
    Private Function Insert_EreignisInfoDevice(ByVal EreignisInfoNr As Integer, ByVal DeviceNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim erg1, z As Boolean
        Dim erg2 As String
        Dim tabName, feldname, xValue, xWhere As String

        tabName = "quadalin.Ereignis_Info_Devices"

        If USE_MSSQL Or USE_FBSQL Then
            feldname = "DeviceNr"
            xWhere = "where EreignisInfoNr=" & EreignisInfoNr & " and DeviceNr=" & DeviceNr
            erg2 = Get_Field(tabName, feldname, xWhere, z)
            If z Then Exit Function
            ' A non-empty DeviceNr from the lookup means the link already exists.
            If erg2 <> "" Then Insert_EreignisInfoDevice = True : Exit Function
        End If

        xValue = EreignisInfoNr & "," & DeviceNr
        Dim xSql As String = using2S("insert into # values(#)", tabName, xValue)
        erg1 = SQL_ExecInsertStatement(tabName, "", xSql, IGNORE_FOREIGNKEY_ERROR, False, "", -1, DoCommit)
        If Not erg1 Then Exit Function

        Insert_EreignisInfoDevice = True

    End Function

    ''' <summary>
    ''' Finds or creates the Ereignis_Infos row for an event's info text and returns its number in
    ''' ErInfoNr. It then raises the stored date of that row and links the row to the device. The
    ''' text 'null' means no info and uses number 0. The result is False on any database failure,
    ''' and ErInfoNr is '0' after a failed lookup.
    ''' </summary>
    Private Function Write_EreignisInfo(ByVal EreignisNr As Integer, ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal erDatum As String, ByRef ErInfoNr As String, ByVal MandantNr As Integer) As Boolean

        Dim erg1, err1 As Boolean
        Dim s1, s2, s3, tabName, feldname, xWhere As String

        tabName = "quadalin.Ereignis_Infos"

        If EreignisInfo = "null" Then
            ErInfoNr = "0" : MandantNr = 0
        Else
            Dim xs1 As String
            ' More than 82 characters means more than 80 inside the quotes. The opening quote is
            ' dropped, the rest is cut to 80 and quoted again. For example, a 90-character quoted
            ' text keeps the first 80 of its 88 content characters.
            If Len(EreignisInfo) > 82 Then
                xs1 = AddHk(StringMaxChars(Mid(EreignisInfo, 2), 80))
            Else
                xs1 = EreignisInfo
            End If
            ' No card is stored as an empty string, not as null, so the equality lookup below also
            ' matches rows without a card.
            If KartenNr = "null" Then
                s3 = "''"
            Else
                s3 = AddHk(KartenNr)
            End If

            ' check, if EreignisTyp-InfoText ist already used by any Stamm
            feldname = "EreignisInfoNr"
            ' An info row is reused only when person, card, text and tenant all match.
            xWhere = "where StammNr=" & StammNr
            xWhere = xWhere & " and KartenNr=" & s3
            xWhere = xWhere & " and EreignisInfo=" & xs1
            xWhere = xWhere & " and MandantNr=" & MandantNr
            ErInfoNr = Get_Field(tabName, feldname, xWhere, err1)
            ' A failed lookup returns False with ErInfoNr '0' before anything is written.
            If err1 Then ErInfoNr = "0" : Exit Function
            If ErInfoNr = "" Then
                If USE_MSSQL Then
                    s2 = Convert_DateTime(erDatum) & "," & StammNr & ","
                Else
                    s2 = "null," & Convert_DateTime(erDatum) & "," & StammNr & ","
                End If
                s2 = s2 & s3 & "," & xs1 & "," & MandantNr
                Dim xSql As String = using2S("insert into # values(#)", tabName, s2)
                ' The insert passes IGNORE_UNIQUE_ERROR, and the number is read back with the same
                ' condition, so a matching row that already exists is reused. The insert never
                ' commits on its own.
                erg1 = SQL_ExecInsertStatement(TBL_EREIGNISINFO, "", xSql, IGNORE_UNIQUE_ERROR, False, "", -1, False)
                If Not erg1 Then Exit Function
                ' An empty read-back also counts as failure and returns '0'.
                ErInfoNr = Get_Field(tabName, feldname, xWhere, err1)
                If err1 Or ErInfoNr = "" Then ErInfoNr = "0" : Exit Function
            End If
        End If

        ' update EreignisDatum, if bigger as already stored Date for this EreignisInfoNr
        s2 = "EreignisDatum=" & Convert_DateTime(erDatum) & ",MandantNr=" & MandantNr
        ' Stores the new date only when it is later than the stored one or when the stored one
        ' lies after now(*). For number 0 a null date is replaced too. MandantNr is 0 here when
        ' the info was 'null'.
        s1 = using2S("update # set # ", tabName, s2)
        s1 = s1 & "where EreignisInfoNr=" & ErInfoNr
        s1 = s1 & " and (EreignisDatum < " & Convert_DateTime(erDatum)
        s1 = s1 & " or EreignisDatum > now(*)"
        If ErInfoNr = "0" Then
            s1 = s1 & " or EreignisDatum is null)"
        Else
            s1 = s1 & ")"
        End If
        ' IGNORE_ROWNOTFOUND makes an update that changes no row a success, which happens when the
        ' stored date is already newer.
        erg1 = SQL_ExecUpdateStatement(TBL_EREIGNISINFO, "", s1, IGNORE_ROWNOTFOUND, False, "", -1, False)
        If Not erg1 Then Exit Function

        ' The device link is written last, and its result becomes the function's result.
        Write_EreignisInfo = Insert_EreignisInfoDevice(valI(ErInfoNr), DeviceNr, False)

    End Function

    ''' <summary>
    ''' In intelligent PRO transponder mode, records a valid-to time reported by a type 3E or 3F
    ''' terminal in ValidToData. For example, serial 'AB12CD34' adds the entry 'AB12CD34yyyy-mm-dd
    ''' hh:mm:ss', joined to earlier entries with '_'. Other device types are ignored.
    ''' </summary>
    Private Sub HandleValidToData1(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal vtTag As Integer, ByVal vtMonat As Integer, ByVal vtJahr As Integer, ByVal vtStunde As Integer, ByVal vtMinute As Integer, ByVal vtSekunde As Integer)

        If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub

        Dim xs As String
        Select Case DeviceTyp2
            Case "3E", "3F"
                xs = str0(vtJahr, 4) & "-" & str0(vtMonat, 2) & "-" & str0(vtTag, 2) & " "
                xs = xs & str0(vtStunde, 2) & ":" & str0(vtMinute, 2) & ":" & str0(vtSekunde, 2)
                If ValidToData = "" Then
                    ValidToData = DeviceSNr8 & xs
                Else
                    ValidToData = ValidToData & "_" & DeviceSNr8 & xs
                End If
        End Select

    End Sub

    ''' <summary>
    ''' In intelligent PRO mode, takes the buffered valid-to entries of one device and writes the
    ''' last one to the person in Stamms: ST_T1 gets the event time and ST_T2 the valid-to time.
    ''' Entries of other devices stay buffered. DbError is set when the update fails.
    ''' </summary>
    Private Sub HandleValidToData2(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal StammNr As Integer, ByVal erDatum As String, ByRef DbError As Boolean, ByVal DoCommit As Boolean)

        If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub

        Dim TagesBereich() As String
        Select Case DeviceTyp2
            Case "3E", "3F"
                If ValidToData = "" Then Exit Sub
                TagesBereich = Split(ValidToData, "_")
                Dim vt As String, i As Integer
                Dim erg1 As Boolean
                Dim colT1, colT2, xSql As String
                Dim cmdFlags As Integer

                vt = ""
                ' Each entry of this device is taken and blanked, so when several exist, the later
                ' one wins.
                For i = 0 To UBound(TagesBereich)
                    If Left(TagesBereich(i), 8) = DeviceSNr8 Then
                        vt = Mid(TagesBereich(i), 9)
                        TagesBereich(i) = ""
                    End If
                Next
                ' An event within 20 seconds of now writes its valid-to time unconditionally with
                ' command flags 0. An older event raises ST_T2 only when none is stored or the
                ' stored one is earlier, with command flags 100.
                erg1 = Math.Abs(SelectSecondsToNow(erDatum)) < 20
                If vt <> "" Then
                    ' 19 characters is the length of 'yyyy-mm-dd hh:mm:ss'. An entry of another
                    ' length is dropped without an update.
                    If Len(vt) = 19 Then
                        colT1 = Convert_DateTime(erDatum)
                        colT2 = Convert_DateTime(vt)
                        xSql = using1S("update # set ", "quadalin.Stamms")
                        xSql = xSql & using2S("ST_T1=#, ST_T2=# ", colT1, colT2)
                        If erg1 Then
                            xSql = xSql & using1I("where StammNr=#", StammNr)
                            cmdFlags = 0
                        Else
                            xSql = xSql & using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))", CStr(StammNr), colT2)
                            cmdFlags = 100
                        End If
                        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xSql, cmdFlags, False, "", -1, DoCommit) Then
                            DbError = True
                        End If
                    End If
                End If

                ' The buffer is rebuilt from the entries left non-blank, keeping their order.
                ValidToData = "" 'Rest übernehmen
                For i = 0 To UBound(TagesBereich)
                    If TagesBereich(i) <> "" Then
                        If ValidToData = "" Then
                            ValidToData = TagesBereich(i)
                        Else
                            ValidToData = ValidToData & "_" & TagesBereich(i)
                        End If
                    End If
                Next

        End Select

    End Sub

    ''' <summary>
    ''' Unpacks a date and time packed into the four bytes from buffer(idx), most significant field
    ''' first: day 5 bits, month 4 bits, year offset from 2000 6 bits, hour 5 bits, minute 6 bits,
    ''' second 6 bits. For example, bytes 123, 2, 215, 173 give day 15, month 6, year offset 1, hour
    ''' 13, minute 30, second 45.
    ''' </summary>
    Private Sub Convert_OEM_ACM_PRO_DateTime(ByVal buffer() As Byte, ByVal idx As Integer, ByRef xtag As Integer, ByRef xmonat As Integer, ByRef xjahr As Integer, ByRef xstunde As Integer, ByRef xminute As Integer, ByRef xsekunde As Integer)

        xtag = (buffer(idx) And 248) \ 8 'Datum
        xmonat = (buffer(idx) And 7%) * 2 + (buffer(idx + 1) And 128%) \ 128% 'Datum
        xjahr = (buffer(idx + 1) And 126%) \ 2% + 2000 'Jahr
        xstunde = (buffer(idx + 1) And 1%) * 16 + (buffer(idx + 2) And 240%) \ 16 'Zeit
        xminute = (buffer(idx + 2) And 15%) * 4 + (buffer(idx + 3) And 192%) \ 64 'Zeit
        xsekunde = buffer(idx + 3) And 63% 'Zeit

    End Sub

    ''' <summary>
    ''' Decodes one raw device record er and processes it. The record layout follows the device
    ''' family taken from DeviceTyp2. The code extracts date, event number and card, maps the number
    ''' to the common event table and filters disabled or out-of-range events. Stored events go to
    ''' Ereignisse, with info, presence, rights, blacklist and pass-control side effects. aTag,
    ''' aMonat and aJahr give today's date for layouts without a year. The result is True whenever
    ''' the record was consumed, including skipped records, and False only on a database error or
    ''' failed commit.
    ''' </summary>
    Public Function Write_History(ByRef xdev1 As DeviceType, ByVal er As String, ByVal aTag As Integer, ByVal aMonat As Integer, ByVal aJahr As Integer, ByRef InsertDone As Boolean, ByVal DoCommit As Boolean) As Boolean

        'aMonat darf NIE > 12 sein
        Dim buffer(14) As Byte
        Dim xdev As New DeviceType : xdev.Initialize()
        Dim StammNr, SaveCardNr, Tdevcmd, prevDeviceZeitDiff As Integer
        Dim days, months, years, hours, minutes, sekunde As Integer
        Dim MandantNr1, intermediateLevel, DNr, TrspSNrType As Integer
        Dim vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde As Integer
        Dim OldLogNr, prevLogNr, EreignisLogNr, m, InputOk As Integer
        Dim ZEBuchung, ZE_Buchung4Ereignis, xAreaNr, inptr As Integer
        Dim strIndex, stammIndex, acmSernumMsgMaxLen, stResult As Integer
        Dim errorType, Event_Error, ZEBuchungOk, StammNrOk, ReadSeriennummer As Boolean
        Dim DeleteAllZBDevRights, DeleteOneZBDevRight, NewVisitorCard, ValidateZEBuchungid As Boolean
        Dim DbError, InsertError, SetPtgOk, ausgangsEinschalten, HandleBlacklistError, IsVisitor1Day, IOBoxOnlineFlag As Boolean
        Dim MifaType_OEM, MifaType_OEMOutput, MifaType_OEMwithZK, MifaType_PTG As Boolean
        Dim MifaType_PRO, MifaType_ACM, MifaType_ACM_withZK, MifaType_ACM47, MifaType_mifaMsg As Boolean
        Dim tTag, tMonat, tJahr, tStunde, tMinute, tSekunde, erDatum, PtrTermInfo As String
        Dim xxx1, logDesc, ereignisString, LogInfoTxt, xSql, tabName As String
        Dim kartenSNrType, inputSNr, sSNr, bSNr, xSPS_IO_Info, SollZeitKO_GE As String
        Dim TrspTypSNr, KartenNr, EreignisInfoNr, accessUidString, JJJJMMTTSSMMSSPREF As String
        Dim BlacklistUID, xline1, likePattern As String
        Dim mifaCardNr As String = ""

        ' Pending pass-control registrations start cleared for each record. Only the decoding
        ' below sets a DeviceIndex, and Get_Events acts on it after the record.
        PTG_ACM_RDR.PtgUmCard.DeviceIndex = 0
        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
        TrspTypSNr = ""
        KartenNr = ""
        EreignisInfoNr = ""
        InsertDone = False

        ' EreignisOk starts True. Filter stages below set it False to keep an event out of
        ' Ereignisse while its side effects still run; the randomize and time-booking stages can
        ' set it True again.
        Dim EreignisOk As Boolean = True
        ReadSeriennummer = True
        ' 'null' is the no-info marker used throughout. The decoding replaces it with info text
        ' where an event carries one.
        xSPS_IO_Info = "null"
        ' State that must outlast this record (LowHighLevelDone, DallevexReOnline,
        ' UTC_LocalInitDate, OnlineStatus) is always written through xdev1. xdev carries the
        ' values looked up for this record.
        xdev = xdev1

        ' The device family decides the layout. The base family and OEM with ZK use 8 bytes; PTG,
        ' ACM and the final branch (OEM, OEM output, PRO) use 10; Mifare message devices use 14,
        ' plus an optional 4-byte card number.
        Select Case xdev.DeviceTyp2.Value

            Case "14" 'OEM
                MifaType_OEM = True
            Case "15" 'OEM-Ausgabeterminal
                MifaType_OEMOutput = True
            Case "16" 'OEM mit ZK-Funktion
                MifaType_OEMwithZK = True
            Case "18"
                MifaType_PTG = True
            Case "22" 'ACM mit ZK-Funktion
                MifaType_ACM_withZK = True
                MifaType_ACM = True
            Case "32", "34", "36", "3C", "3E", "3F"
                MifaType_PRO = True
            Case "47", "4B", "4F"
                MifaType_ACM = True
                MifaType_ACM47 = (xdev.DeviceTyp2.Value = "47")
            Case "26", "2D", "2E", "2F", "48", "28"
                MifaType_mifaMsg = True
            Case "50", "53", "58", "5C", "62", "6D", "71"
                MifaType_mifaMsg = True
        End Select

        ' Base family: byte 1 is the event number, and 0xFF there marks a serial-number record,
        ' which is consumed without storing.
        If Not (MifaType_OEM Or MifaType_OEMOutput Or MifaType_OEMwithZK Or MifaType_PTG Or MifaType_PRO Or MifaType_ACM Or MifaType_mifaMsg) Then
            For m = 1 To 8
                buffer(m) = Asc(Mid(er, m, 1))
                If ReadSeriennummer Then
                    ReadSeriennummer = (buffer(m) = &HFF)
                End If
            Next m
            ' Only byte 1 = 0xFF decides here; the flag that the loop built over all bytes is
            ' overwritten.
            OldLogNr = buffer(1) : ReadSeriennummer = (OldLogNr = &HFF)
            If ReadSeriennummer Then Write_History = True : GoTo ende1

            ' The day sits in the top 5 bits of byte 2 and the month in the high nibble of byte 4.
            ' This layout carries no year.
            days = (buffer(2) And 248%) \ 8% 'Datum
            months = buffer(4) \ 16 'Datum
            ' The low nibble of byte 4 is kept because the card section below reads it as the card
            ' type, where 0x0F means no card.
            buffer(4) = buffer(4) And 15
            ' years is still 0 here, so today's year is taken and moved back by one when the
            ' record's month and day lie after today. For example, with aMonat 1 and aTag 5, a
            ' December record belongs to the previous year.
            If years = 0 Then years = aJahr
            If years = aJahr Then
                If months > aMonat Then
                    years = years - 1
                ElseIf (months = aMonat) Then
                    If days > aTag Then years = years - 1
                End If
            End If
            ' The hour is the low 3 bits of byte 2 times 4 plus the top 2 bits of byte 3; the
            ' minute is the low 6 bits of byte 3. For example, byte 2 = 0x7B and byte 3 = 0xDE
            ' give day 15, hour 12 + 3 = 15 and minute 30. This layout has no seconds.
            hours = (buffer(2) And 7%) * 4% + (buffer(3) And 192%) \ 64% 'Zeit
            minutes = buffer(3) And 63%
            sekunde = 0
        ElseIf MifaType_OEMwithZK Then
            For m = 1 To 8
                buffer(m) = Asc(Mid(er, m, 1))
                If ReadSeriennummer Then
                    ReadSeriennummer = (buffer(m) = &HFF)
                End If
            Next m
            ' OEM with ZK: the event number is byte 3, and bytes 1-2 carry the card number that
            ' the card section uses.
            OldLogNr = buffer(3)
            ' An all-0xFF record, or one whose date and time bytes 4-8 are all zero, is consumed
            ' without storing.
            If Not ReadSeriennummer Then
                ReadSeriennummer = ((buffer(4) = 0) And (buffer(5) = 0) And (buffer(6) = 0) And (buffer(7) = 0) And (buffer(8) = 0))
            End If
            If ReadSeriennummer Then Write_History = True : GoTo ende1

            ' The year is the top 7 bits of byte 5 counted from 2000. The month is bit 0 of byte 5
            ' times 8 plus the top 3 bits of byte 4, and the day is the low 5 bits of byte 4. For
            ' example, byte 5 = 0x03 and byte 4 = 0x8F give year offset 1, month 8 + 4 = 12 and
            ' day 15. The time bytes go through bcdB.
            years = buffer(5) \ 2% : years = years + 2000
            months = (buffer(5) And 1%) * 8% + buffer(4) \ 32
            days = buffer(4) And 31%
            hours = bcdB(buffer(6))
            minutes = bcdB(buffer(7))
            sekunde = bcdB(buffer(8))
        ElseIf MifaType_PTG Then
            For m = 1 To 10
                buffer(m) = Asc(Mid(er, m, 1))
            Next m
            OldLogNr = buffer(1)
            ' Event 232 is a version report. Build_PtgVersion stores it on xdev1, and the record
            ' then goes only through the commit handling at out1.
            If OldLogNr = 232 Then
                If Not Build_PtgVersion(xdev1, buffer, DoCommit) Then
                    DbError = True
                End If
                GoTo out1
            End If
            ' PTG sends plain byte fields, with the year split into a century byte and a year byte
            ' (century * 100 + year) and no seconds.
            days = buffer(2) 'Datum
            months = buffer(3) 'Datum
            years = buffer(4) * 100 + buffer(5) 'Jahr
            hours = buffer(6) : minutes = buffer(7) : sekunde = 0
        ElseIf MifaType_ACM Then
            For m = 1 To 10
                buffer(m) = Asc(Mid(er, m, 1))
            Next m
            ' ACM: event number in byte 1, packed date and time in bytes 2-5.
            OldLogNr = buffer(1)
            Convert_OEM_ACM_PRO_DateTime(buffer, 2, days, months, years, hours, minutes, sekunde)
            ' Type 47 reports UTC. The reference time DX_T2 is read once per device and kept in
            ' xdev1, so later records of that device reuse it.
            If xdev.DeviceTyp2.Value = "47" Then
                If xdev1.UTC_LocalInitDate = "" Then
                    xdev1.UTC_LocalInitDate = Get_DeviceFieldX(xdev.DeviceNr, "DX_T2", DbError)
                    If DbError Then GoTo out1
                End If
                ' The time becomes local only when the local time is after the reference time and
                ' at most 600 seconds ahead of now. Otherwise, or when the fields do not form a
                ' valid DateTime, the raw values stay.
                If xdev1.UTC_LocalInitDate <> "" Then 'SommerWinterZeitUmstellung
                    Try
                        Dim tagesSek1 As System.DateTime = DateTimeDBToDate(xdev1.UTC_LocalInitDate)
                        Dim datumUTC As New System.DateTime(years, months, days, hours, minutes, sekunde)
                        Dim datumLocal As System.DateTime = datumUTC.ToLocalTime()
                        If DateDiff(DateInterval.Second, tagesSek1, datumLocal, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) > 0 Then
                            If DateDiff(DateInterval.Second, System.DateTime.Now, datumLocal, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) <= 600 Then
                                years = datumLocal.Year
                                months = datumLocal.Month
                                days = datumLocal.Day
                                hours = datumLocal.Hour
                                minutes = datumLocal.Minute
                                sekunde = datumLocal.Second
                            End If
                        End If
                    Catch ex1 As System.Exception
                    End Try
                End If
            End If
        ElseIf MifaType_mifaMsg Then
            ' Mifare message: 14 bytes, plus a 4-byte card number when the record is 18 characters
            ' long. A card number of all zeros counts as none.
            For m = 1 To 14
                buffer(m) = Asc(Mid(er, m, 1))
            Next
            Dim mifaBuf(3) As Byte
            If er.Length = 18 Then
                For m = 15 To 18
                    mifaBuf(m - 15) = Asc(Mid(er, m, 1))
                Next
                mifaCardNr = ByteArrayToHexAscii(mifaBuf, False)
                If mifaCardNr = StringS("0", 8) Then mifaCardNr = ""
            End If
            OldLogNr = buffer(1)
            ' In byte 2, the low 2 bits give the reader number DNr, which the card section uses
            ' for a reader lookup.
            Dim Z1 As Byte = buffer(2)
            TrspSNrType = (Z1 And &HE0) \ &H20
            DNr = Z1 And &H3
            ' Bytes 3-6, as 8 hex digits, go through valH8DLoHi_UInt and Get_DateTimeS_1970. Day,
            ' month and year are cut from characters 6-15 of the resulting text and the time from
            ' characters 17-24.
            Dim TagesDatum1970 As String = Get_DateTimeS_1970(valH8DLoHi_UInt(hex0(buffer(3), 2) & hex0(buffer(4), 2) & hex0(buffer(5), 2) & hex0(buffer(6), 2)))
            Dim dayDate1970 As String = Mid(TagesDatum1970, 6, 10)
            Dim timeDate1970 As String = Mid(TagesDatum1970, 17, 8)
            days = valI(Mid(dayDate1970, 1, 2))
            months = valI(Mid(dayDate1970, 4, 2))
            years = valI(Mid(dayDate1970, 7, 4))
            hours = valI(Mid(timeDate1970, 1, 2))
            minutes = valI(Mid(timeDate1970, 4, 2))
            sekunde = valI(Mid(timeDate1970, 7, 2))

            ' As for type 47, the UTC time is converted to local only under the same two
            ' conditions.
            If xdev1.UTC_LocalInitDate = "" Then
                xdev1.UTC_LocalInitDate = Get_DeviceFieldX(xdev.DeviceNr, "DX_T2", DbError)
                If DbError Then GoTo out1
            End If
            If xdev1.UTC_LocalInitDate <> "" Then 'SommerWinterZeitUmstellung
                Try
                    Dim tagesSek1 As System.DateTime = DateTimeDBToDate(xdev1.UTC_LocalInitDate)
                    Dim datumUTC As New System.DateTime(years, months, days, hours, minutes, sekunde)
                    Dim datumLocal As System.DateTime = datumUTC.ToLocalTime()
                    If DateDiff(DateInterval.Second, tagesSek1, datumLocal, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) > 0 Then
                        If DateDiff(DateInterval.Second, System.DateTime.Now, datumLocal, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) <= 600 Then
                            years = datumLocal.Year
                            months = datumLocal.Month
                            days = datumLocal.Day
                            hours = datumLocal.Hour
                            minutes = datumLocal.Minute
                            sekunde = datumLocal.Second
                        End If
                    End If
                Catch ex1 As System.Exception
                End Try
            End If
        Else
            ' OEM, OEM output and PRO: 10 bytes, event number in byte 1, packed date and time in
            ' bytes 2-5. 0xFF in byte 1 is consumed without storing.
            For m = 1 To 10
                buffer(m) = Asc(Mid(er, m, 1))
                If ReadSeriennummer Then
                    ReadSeriennummer = (buffer(m) = &HFF)
                End If
            Next m
            OldLogNr = buffer(1) : ReadSeriennummer = (OldLogNr = &HFF)
            If Not ReadSeriennummer Then
                ReadSeriennummer = ((buffer(2) = 0) And (buffer(3) = 0) And (buffer(4) = 0) And (buffer(5) = 0))
                If ReadSeriennummer Then ReadSeriennummer = False
            End If
            If ReadSeriennummer Then Write_History = True : GoTo ende1

            Convert_OEM_ACM_PRO_DateTime(buffer, 2, days, months, years, hours, minutes, sekunde)

        End If

        'Monats/Jahresende-Check...
        If (days < 1 Or days > 31) Then errorType = True
        ' Calendar check: day 1-31 and month 1-12 first. Then day 29 of February is valid only in
        ' a year IsSchaltjahr accepts, day 30 of February is never valid, and day 31 is invalid in
        ' months 2, 4, 6, 9 and 11.
        If Not errorType Then
            If (months < 1 Or months > 12) Then errorType = True
        End If
        If Not errorType Then
            Select Case days
                Case 29
                    If months = 2 Then
                        ' CInt(True) is -1, so Math.Abs gives 1 (True) when IsSchaltjahr rejects
                        ' the year.
                        errorType = Math.Abs(CInt(IsSchaltjahr(years) = False))
                    End If
                Case 30
                    If months = 2 Then errorType = True
                Case 31 'Überprüfen
                    Select Case months
                        Case 2, 4, 6, 9, 11
                            errorType = True
                    End Select
            End Select
        End If
        If Not errorType Then
            ' A time out of range sets Event_Error rather than errorType; both lead to the same
            ' skip below.
            If (hours > 23 Or minutes > 59 Or sekunde > 59) Then Event_Error = True
        End If

        tTag = str0(days, 2) : tMonat = str0(months, 2) : tJahr = CStr(years)
        tStunde = str0(hours, 2) : tMinute = str0(minutes, 2) : tSekunde = str0(sekunde, 2)
        ' erDatum in the form 'yyyy-mm-dd hh:mm:ss' is the form the database helpers and
        ' Write_KomGeh1 slice. PtrTermInfo is the console form 'dd.mm.yyyy hh:mm', with seconds
        ' added in debug mode.
        erDatum = tJahr & "-" & tMonat & "-" & tTag & " " & tStunde & ":" & tMinute & ":" & tSekunde
        PtrTermInfo = tTag & "." & tMonat & "." & tJahr & " " & tStunde & ":" & tMinute
        If DebugOn Then
            PtrTermInfo = PtrTermInfo & ":" & tSekunde
        End If

        ' A record with an impossible date or time is consumed without storing. Debug mode prints
        ' its bytes in hex.
        If Event_Error Or errorType Then
            If DebugOn Then
                xxx1 = "Date/Time-Error: "
                xxx1 = xxx1 & StrHexAscii(er)
                onlineF.AddToText(PtrTermInfo & " - " & LeserNameX50(xdev) & " - " & xxx1, 13, True, False)
            End If
            Write_History = True : GoTo ende1
        End If

        inptr = xdev.DeviceNr
        ' Get_DeviceInfo fills reader number, description, booking kind and tenant for the event
        ' time. The device number is restored afterwards, so the caller's number stays in use.
        Get_DeviceInfo(erDatum, AddHk(xdev.DeviceTyp1.Value), AddHk(xdev.DeviceSNr.Value), xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung, xdev.DeviceMndt)
        If xdev.DeviceNr <> inptr Then xdev.DeviceNr = inptr

        ' First record after the device came back online. When TagesSekDiff of TagesSek(1) is at
        ' most 20, LowHighLevelDone is reset. Under PRO pass control, an event older than 20
        ' seconds then sets PassDeniedCntX to 20, which makes Get_Events stop pass control. A
        ' larger difference resets prevDeviceZeitDiff to 0.
        If xdev1.DallevexReOnline Then
            xdev1.DallevexReOnline = False
            prevDeviceZeitDiff = TagesSekDiff(xdev.TagesSek(1))
            If prevDeviceZeitDiff > 20 Then
                prevDeviceZeitDiff = 0
            Else
                xdev1.LowHighLevelDone = 0
                If PassControlActive Then
                    If TYP_UM_RDR1 = "32" Then 'PRO
                        If xdev.UmStatus > 0 Then
                            prevDeviceZeitDiff = SelectSecondsToNow(erDatum)
                            If prevDeviceZeitDiff > 20 Then PTG_ACM_RDR.PassDeniedCntX = 20
                        End If
                    End If
                End If
            End If
        End If

        ' prevLogNr keeps the device's own number for the rules and info texts below. OldLogNr is
        ' remapped to the common event table, and EreignisLogNr follows it through xLogNr.
        prevLogNr = OldLogNr : EreignisLogNr = xLogNr(OldLogNr)
        Select Case xdev.DeviceTyp2.Value
            Case "12"  'ZK-Inputs
                Select Case OldLogNr
                    ' ZK input events are folded into an input index and a state. For example, raw
                    ' 100 gives 105 - 100 = 5, input m = 2 and InputOk 0 (odd), so the text is for
                    ' input 6 and the event is 101.
                    Case 96 To 103
                        EreignisLogNr = 4 : OldLogNr = Math.Abs(OldLogNr - 105)
                        m = OldLogNr \ 2
                        ' CInt of a True comparison is -1, so Math.Abs gives 1 for an even value
                        ' and 0 for an odd one.
                        InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                        xSPS_IO_Info = Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, m + 4, InputOk, False)
                        OldLogNr = (99 + m)
                    ' 104-111 use the offset 113 instead. For example, raw 108 gives 5, input m =
                    ' 2 and InputOk 0, so the event is 97.
                    Case 104 To 111
                        EreignisLogNr = 4 : OldLogNr = Math.Abs(OldLogNr - 113)
                        m = OldLogNr \ 2
                        InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                        xSPS_IO_Info = Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, m, InputOk, False)
                        OldLogNr = (95 + m)
                End Select
            Case "13" 'ZK_MELDUNGEN
                Select Case OldLogNr
                    ' 110 and 111 become event 96 with a set or unset text. 185-188 are renamed
                    ' and take the log group of their new number.
                    Case 110
                        OldLogNr = 96 : EreignisLogNr = 4
                        xSPS_IO_Info = lg(152) 'SET wird aktiviert
                    Case 111
                        OldLogNr = 96 : EreignisLogNr = 4
                        xSPS_IO_Info = lg(153) 'SET wird deaktiviert
                    Case 185
                        OldLogNr = 176
                        EreignisLogNr = xLogNr(OldLogNr)
                    Case 186
                        OldLogNr = 177
                        EreignisLogNr = xLogNr(OldLogNr)
                    Case 187
                        OldLogNr = 183
                        EreignisLogNr = xLogNr(OldLogNr)
                    Case 188
                        OldLogNr = 184
                        EreignisLogNr = xLogNr(OldLogNr)
                End Select
            Case Else
                If MifaType_OEM Then
                    Select Case OldLogNr
                        ' OEM input changes are decoded like the ZK inputs, but then consumed
                        ' without storing, through ende1.
                        Case 96 To 103
                            EreignisLogNr = 4 : OldLogNr = OldLogNr - 94
                            m = OldLogNr \ 2
                            InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                            xSPS_IO_Info = Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, (m + 4), InputOk, False)
                            OldLogNr = (99 + m) : Write_History = True : GoTo ende1
                        Case 112 To 119
                            EreignisLogNr = 4 : OldLogNr = OldLogNr - 110
                            m = OldLogNr \ 2
                            InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                            xSPS_IO_Info = Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, m, InputOk, False)
                            OldLogNr = (95 + m) : Write_History = True : GoTo ende1
                        Case 128, 129
                            OldLogNr = 132 : EreignisLogNr = xLogNr(OldLogNr)
                        Case 130, 131
                            OldLogNr = 133 : EreignisLogNr = xLogNr(OldLogNr)
                        Case 144
                            OldLogNr = 147 : EreignisLogNr = xLogNr(OldLogNr)
                        Case 178
                            OldLogNr = 198 : EreignisLogNr = xLogNr(OldLogNr)
                        Case 181
                            OldLogNr = 201 : EreignisLogNr = xLogNr(OldLogNr)
                        Case 182
                            OldLogNr = 202 : EreignisLogNr = xLogNr(OldLogNr)
                    End Select
                ElseIf MifaType_OEMOutput OrElse MifaType_PRO Then
                    If OldLogNr < 4 Then
                        EreignisLogNr = 4 : OldLogNr = OldLogNr + 2
                        m = OldLogNr \ 2
                        InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                        xSPS_IO_Info = Get_SPS_IO_Desc(True, xdev.SPS_ConfigNr, m, InputOk, MifaType_PRO)
                        OldLogNr = 104
                    ElseIf OldLogNr < 32 Then
                        EreignisLogNr = 4 : m = OldLogNr - 3
                        xSPS_IO_Info = Get_AddInputDesc(xdev.DeviceNr, m, DbError)
                        If DbError Then GoTo out1
                        OldLogNr = 104
                    ElseIf OldLogNr < 36 Then
                        EreignisLogNr = 4 : OldLogNr = OldLogNr - 30
                        m = OldLogNr \ 2
                        InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                        xSPS_IO_Info = Get_SPS_IO_Desc(True, xdev.SPS_ConfigNr, m + 2, InputOk, MifaType_PRO)
                        OldLogNr = 105
                    ElseIf OldLogNr < 100 Then
                        EreignisLogNr = 4 : OldLogNr = OldLogNr - 34
                        m = OldLogNr \ 2
                        InputOk = Math.Abs(CInt(OldLogNr Mod 2 = 0))
                        xSPS_IO_Info = Get_AddOutputDesc(xdev.DeviceNr, m, InputOk, DbError)
                        If DbError Then GoTo out1
                        OldLogNr = 105
                    Else
                        ' From 100 up, each raw number maps to a table event, some with an info
                        ' text. 128 keeps its number, and any unlisted number becomes unknown (-2,
                        ' which is turned into -1 below).
                        Select Case OldLogNr
                            Case 109
                                OldLogNr = 218
                                xSPS_IO_Info = lg(271) 'normaler Schliesskontakt
                            Case 110
                                OldLogNr = 218
                                xSPS_IO_Info = lg(272) 'normaler Öffnerkontakt
                            Case 111
                                OldLogNr = 219
                                xSPS_IO_Info = lg(273) 'invers Schliesskontakt
                            Case 112
                                OldLogNr = 219
                                xSPS_IO_Info = lg(274) 'invers Öffnerkontakt
                            Case 113
                                OldLogNr = 220
                            Case 114
                                OldLogNr = 221
                            Case 115
                                OldLogNr = 15
                            Case 116
                                OldLogNr = 164
                            Case 117
                                OldLogNr = 176
                                xSPS_IO_Info = "<" & lg(1) & ">"
                            Case 118
                                OldLogNr = 177
                                xSPS_IO_Info = "<" & lg(1) & ">"
                            Case 119
                                OldLogNr = 183
                                xSPS_IO_Info = "<" & lg(1) & ">"
                            Case 120
                                OldLogNr = 184
                                xSPS_IO_Info = "<" & lg(1) & ">"
                            Case 121
                                OldLogNr = 176
                                xSPS_IO_Info = "<" & lg(165) & ">" 'WDA-Error
                            Case 122
                                OldLogNr = 177
                                xSPS_IO_Info = "<" & lg(165) & ">" 'WDA-Error
                            Case 123
                                OldLogNr = 163
                            Case 124
                                OldLogNr = 82
                            Case 125
                                OldLogNr = 80
                            Case 126
                                OldLogNr = 83
                            Case 127
                                OldLogNr = 162
                            Case 129
                                OldLogNr = 147
                            Case 130
                                OldLogNr = 146
                            Case 131
                                OldLogNr = 149
                            Case 132
                                OldLogNr = 150
                            Case 144
                                OldLogNr = 203
                            Case 145
                                OldLogNr = 202
                            Case 146
                                OldLogNr = 202
                            Case 147, 148
                                OldLogNr = 180
                            Case 149
                                OldLogNr = 201
                            Case 150
                                OldLogNr = 201
                            Case 151, 152
                                OldLogNr = 179
                            Case 153, 154
                                OldLogNr = 178
                            Case 157
                                OldLogNr = 27
                                ' 157 carries a valid-to time packed in bytes 7-10. It is shown in
                                ' the info text and buffered for HandleValidToData2.
                                Convert_OEM_ACM_PRO_DateTime(buffer, 7, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                                xSPS_IO_Info = lg(320) & " = " & str0(vtTag, 2) & "." & str0(vtMonat, 2) & "." & str0(vtJahr, 4) & " " & str0(vtStunde, 2) & ":" & str0(vtMinute, 2)
                                HandleValidToData1(xdev.DeviceTyp1.Value, xdev.DeviceSNr.Value, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                            Case 158
                                OldLogNr = 27
                                xSPS_IO_Info = lg(145) & ".!"
                            Case 160, 161
                                OldLogNr = 34
                            Case 168
                                OldLogNr = 194
                            Case 169
                                OldLogNr = 195
                            Case 176
                                OldLogNr = 10 'LIFT 1 (Aufzugssteuerung)
                            Case 177
                                OldLogNr = 11 'LIFT 2 (Aufzugssteuerung)
                            Case 178
                                OldLogNr = 12 'LIFT 3 (Aufzugssteuerung)
                            Case 184
                                OldLogNr = 17 'INFO 1
                            Case 185
                                OldLogNr = 16 'INFO 2
                            Case 186
                                OldLogNr = 23 'INFO 3
                            Case 192, 193
                                OldLogNr = 2
                            Case 194, 195
                                OldLogNr = 1
                            Case 196, 197
                                OldLogNr = 3
                            Case 205
                                OldLogNr = 234
                            Case 206
                                OldLogNr = 145
                            Case 208
                                OldLogNr = 48
                            Case 209
                                OldLogNr = 49
                            Case 210
                                OldLogNr = 64
                            Case 211
                                OldLogNr = 4
                            Case 212
                                OldLogNr = 14
                            Case 213
                                OldLogNr = 52
                            Case 224
                                ' A blacklist report deactivates the card later through
                                ' DeInit_StammBlacklisted.
                                HandleBlacklistError = True
                                OldLogNr = 166
                            Case 231
                                OldLogNr = 26
                                xSPS_IO_Info = lg(296)
                            Case 232
                                OldLogNr = 26
                                xSPS_IO_Info = lg(297)
                            Case 233
                                OldLogNr = 26
                                xSPS_IO_Info = lg(298)
                            Case 234
                                OldLogNr = 26
                                xSPS_IO_Info = lg(296) & "-2"
                            Case 236
                                OldLogNr = 26
                                xSPS_IO_Info = lg(299)
                            Case 237
                                OldLogNr = 24
                                xSPS_IO_Info = lg(300) & ", " & lg(301) & ", " & lg(302)
                            Case 238 'TSE-RxDmaError
                                OldLogNr = 151
                                xSPS_IO_Info = lg(303) 'tse - überlauf empfangsbuffer
                            Case 128 'nur ZeitArea
                            Case Else
                                EreignisLogNr = -2
                        End Select
                        ' -2 marks a number missing from the table. Mapped numbers, and 128
                        ' unchanged, take the log group of their final number.
                        If EreignisLogNr = -2 Then
                            EreignisLogNr = -1
                        Else
                            EreignisLogNr = xLogNr(OldLogNr)
                        End If
                    End If
                ElseIf MifaType_OEMwithZK Then
                    ' OEM with ZK uses its own small numbers; each maps to a table event, and
                    ' unlisted numbers become unknown.
                    Select Case OldLogNr
                        Case 1
                            OldLogNr = 128 'TZ-Ausserhalb
                        Case 2
                            OldLogNr = 147 'SPS-Kontrollfehler
                        Case 3
                            OldLogNr = 146 'SPS-NotAusEnd
                        Case 4
                            OldLogNr = 81 'SPS-NotStart
                        Case 5
                            OldLogNr = 83 'SPS-Notauf
                        Case 6
                            OldLogNr = 176 'Lift-SPS-E/A 1
                        Case 7
                            OldLogNr = 177 'Lift-SPS-E/A 2
                        Case 8
                            OldLogNr = 183 'Lift-SPS-E/A 3
                        Case 9
                            OldLogNr = 184 'Lift-SPS-E/A 4
                        Case 10
                            OldLogNr = 180
                        Case 11
                            OldLogNr = 179
                        Case 12
                            OldLogNr = 178
                        Case 13
                            OldLogNr = 34
                        Case 14
                            OldLogNr = 148
                        Case 15
                            OldLogNr = 203
                        Case 16
                            OldLogNr = 162 'Batteriefehler
                        Case 17
                            OldLogNr = 176
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 18
                            OldLogNr = 177
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 19
                            OldLogNr = 183
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 20
                            OldLogNr = 184
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 21
                            OldLogNr = 2
                        Case 22
                            OldLogNr = 80
                        Case 23
                            OldLogNr = 6
                        Case 24
                            OldLogNr = 5
                        Case 32
                            OldLogNr = 202
                        Case 33
                            OldLogNr = 201
                        Case 34
                            OldLogNr = 10
                        Case 35
                            OldLogNr = 13
                        Case 36
                            OldLogNr = 11
                        Case 37
                            OldLogNr = 12
                        Case 38
                            OldLogNr = 72
                            ' For 38 and 39 the info text shows byte 2 as a decimal number.
                            xSPS_IO_Info = lg(81) & ": " & buffer(2)
                        Case 39
                            OldLogNr = 73
                            xSPS_IO_Info = lg(81) & ": " & buffer(2)
                        Case 64
                            OldLogNr = 50
                        Case 65
                            OldLogNr = 51
                        Case 66
                            OldLogNr = 48
                        Case 67
                            OldLogNr = 64
                        Case 68
                            OldLogNr = 65
                        Case 69
                            OldLogNr = 16
                        Case 70
                            OldLogNr = 66
                        Case 71
                            OldLogNr = 17
                        Case 72
                            OldLogNr = 1
                        Case 73
                            OldLogNr = 67
                        Case 74
                            OldLogNr = 68
                        Case 75
                            OldLogNr = 69
                        Case 76
                            OldLogNr = 70
                        Case 77
                            OldLogNr = 71
                        Case Else
                            EreignisLogNr = -2
                    End Select

                    If EreignisLogNr = -2 Then
                        EreignisLogNr = -1
                    Else
                        EreignisLogNr = xLogNr(OldLogNr)
                    End If

                ElseIf MifaType_ACM Then
                    ' ACM mapping, close to the PRO one. Numbers 134, 198-201 and several in
                    ' 226-236 also depend on the subtype (ACM with ZK, or type 47).
                    Select Case OldLogNr
                        Case 100
                            OldLogNr = 22 'KeyProxyCode
                            ' The key proxy code is shown as bytes 7-10 in 8 hex digits.
                            xSPS_IO_Info = hex0(buffer(7), 2) & hex0(buffer(8), 2) & hex0(buffer(9), 2) & hex0(buffer(10), 2)
                        Case 113
                            OldLogNr = 220 'LowLevel
                        Case 116
                            OldLogNr = 168
                        Case 117
                            OldLogNr = 176
                        Case 118
                            OldLogNr = 177
                        Case 119
                            OldLogNr = 183
                        Case 120
                            OldLogNr = 184
                        Case 121
                            OldLogNr = 72
                            xSPS_IO_Info = lg(290)
                        Case 122
                            OldLogNr = 73
                            xSPS_IO_Info = lg(290)
                        Case 123
                            OldLogNr = 163
                        Case 127
                            OldLogNr = 162
                        Case 129
                            OldLogNr = 147
                        Case 130
                            OldLogNr = 146
                        Case 131
                            OldLogNr = 149
                        Case 133
                            OldLogNr = 165
                        Case 134
                            If MifaType_ACM47 Then 'Terminal-Zeit-Switch
                                OldLogNr = 35
                            End If
                        Case 137
                            OldLogNr = 176
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 138
                            OldLogNr = 177
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 139
                            OldLogNr = 183
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 140
                            OldLogNr = 184
                            xSPS_IO_Info = "<" & lg(174) & ">" 'PowerFail
                        Case 141
                            OldLogNr = 25
                            xSPS_IO_Info = "<" & lg(318) & ">"
                        Case 142
                            OldLogNr = 25
                            xSPS_IO_Info = "<" & lg(319) & ">"
                        Case 144
                            OldLogNr = 203
                        Case 145
                            OldLogNr = 202
                        Case 146
                            OldLogNr = 202
                        Case 147, 148
                            OldLogNr = 180
                        Case 149
                            OldLogNr = 201
                        Case 150
                            OldLogNr = 201
                        Case 151, 152
                            OldLogNr = 179
                        Case 153, 154
                            OldLogNr = 178
                        Case 155 'reserve-input
                            OldLogNr = 205
                        Case 156 'telefon-input
                            OldLogNr = 204
                        Case 160, 161  'tuer-kontakt auf/zu
                            OldLogNr = 34
                        Case 163
                            OldLogNr = 174
                        Case 164
                            OldLogNr = 175
                        Case 170
                            OldLogNr = 210
                        Case 171
                            OldLogNr = 211
                        Case 176 'Lift 1
                            OldLogNr = 10
                        Case 177 'Lift 2
                            OldLogNr = 11
                        Case 178 'Lift 3
                            OldLogNr = 12
                        Case 184 'Info 1
                            OldLogNr = 17
                        Case 185 'Info 2
                            OldLogNr = 16
                        Case 186 'Info 3
                            OldLogNr = 23
                        Case 192, 193
                            OldLogNr = 2
                        Case 194, 195
                            OldLogNr = 1
                        Case 196, 197
                            OldLogNr = 3
                        Case 198
                            OldLogNr = 206
                            If MifaType_ACM_withZK Then
                                OldLogNr = 207
                            ElseIf MifaType_ACM47 Then
                                OldLogNr = 209
                            End If
                            ' The RF quality text is built from byte 10.
                            xSPS_IO_Info = RFQualityString(buffer(10))
                        Case 199
                            OldLogNr = 206
                            If MifaType_ACM_withZK Then
                                OldLogNr = 207
                            ElseIf MifaType_ACM47 Then
                                OldLogNr = 209
                            End If
                            xSPS_IO_Info = lg(308)
                        Case 200
                            OldLogNr = 206
                            If MifaType_ACM_withZK Then
                                OldLogNr = 207
                            ElseIf MifaType_ACM47 Then
                                OldLogNr = 209
                            End If
                            xSPS_IO_Info = lg(309)
                        Case 201
                            OldLogNr = 206
                            If MifaType_ACM_withZK Then
                                OldLogNr = 207
                            ElseIf MifaType_ACM47 Then
                                OldLogNr = 209
                            End If
                            xSPS_IO_Info = lg(310)
                        Case 202
                            OldLogNr = 28
                        Case 203
                            OldLogNr = 29
                        Case 206
                            OldLogNr = 145
                        Case 207 'Firmware-Update-Info
                            OldLogNr = 189
                            Dim UpdateString As String = "FW-Update"
                            Dim InfoString As String = "FW-Update Rev.-Info"
                            Dim UpPlus As String = "(+)"
                            Dim UpMinus As String = "(--)"
                            ' Firmware update: byte 6 is the step, and the revision is byte 8 *
                            ' 256 + byte 7; for example bytes 8 = 2 and 7 = 16 give r528. Step 48
                            ' uses byte 7 * 256 + byte 10 instead.
                            Dim iRev As Integer = buffer(8) * 256 + buffer(7)
                            Select Case buffer(6)
                                Case 1
                                    xSPS_IO_Info = lg(414) 'Update-Start
                                Case 5
                                    xSPS_IO_Info = InfoString & UpPlus & ": r" & iRev
                                Case 6
                                    xSPS_IO_Info = InfoString & UpMinus & ": r" & iRev
                                Case 7, 8
                                    xSPS_IO_Info = lg(145) & ": " & Format2(UpdateString, xEventDesc(19))
                                Case 9
                                    xSPS_IO_Info = UpdateString & UpPlus & ": r" & iRev
                                Case 10
                                    xSPS_IO_Info = UpdateString & UpMinus & ": r" & iRev
                                Case 48
                                    iRev = buffer(7) * 256 + buffer(10)
                                    xSPS_IO_Info = UpdateString & UpPlus & ": r" & iRev
                                Case Else
                                    xSPS_IO_Info = lg(145) & ": " & UpdateString & " - <!>"
                            End Select
                        Case 208
                            OldLogNr = 48
                        Case 209
                            OldLogNr = 49
                        Case 210
                            OldLogNr = 64
                        Case 213
                            OldLogNr = 52
                        Case 214
                            OldLogNr = 83
                        Case 215
                            OldLogNr = 80
                        Case 216
                            OldLogNr = 80
                            xSPS_IO_Info = lg(305)
                        Case 217
                            OldLogNr = 211
                        Case 218
                            OldLogNr = 210
                            xSPS_IO_Info = lg(306)
                        Case 219
                            OldLogNr = 82
                        Case 220
                            OldLogNr = 189
                        Case 221
                            OldLogNr = 19
                            xSPS_IO_Info = using1I(lg(291), 1)
                        Case 222
                            OldLogNr = 19
                            xSPS_IO_Info = using1I(lg(291), 2)
                        Case 223
                            OldLogNr = 19
                            xSPS_IO_Info = using1I(lg(291), 3)
                        Case 224
                            HandleBlacklistError = True
                            OldLogNr = 166
                        Case 225
                            OldLogNr = 167
                        Case 226
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(292)
                        Case 227
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(293)
                        Case 228
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(294)
                        Case 229
                            OldLogNr = 21
                            xSPS_IO_Info = lg(295)
                        Case 230
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(290)
                        Case 231
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(296)
                        Case 232
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(297)
                        Case 233
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(298)
                        Case 234
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(296) & "-2"
                        Case 235
                            OldLogNr = 68
                        Case 236
                            OldLogNr = 20
                            If MifaType_ACM_withZK Then OldLogNr = 30
                            xSPS_IO_Info = lg(299)
                        Case 237 '24 relais
                            OldLogNr = 24
                            xSPS_IO_Info = lg(300) & ", " & lg(301) & ", " & lg(302)
                        Case 238  'tse rx überlauf
                            OldLogNr = 151
                            xSPS_IO_Info = lg(303)
                        Case 128 'nur ZeitArea
                        Case Else
                            EreignisLogNr = -2
                    End Select
                    If EreignisLogNr = -2 Then
                        EreignisLogNr = -1
                    Else
                        EreignisLogNr = xLogNr(OldLogNr)
                    End If
                ElseIf MifaType_mifaMsg Then
                    ' Mifare devices are mapped by TranslateFromMifareEvent, which also sets the
                    ' log group and info text. Outside debug mode, 299 commits at once and
                    ' consumes the record without storing it.
                    OldLogNr = TranslateFromMifareEvent(buffer, EreignisLogNr, xdev.DeviceTyp2.Value, xSPS_IO_Info, erDatum)
                    Select Case OldLogNr
                        Case 166 : HandleBlacklistError = True
                        Case 299
                            If Not DebugOn Then Commit() : Write_History = True : GoTo ende1
                    End Select
                End If
        End Select

        ' Unknown event: stored as UNKNOWN_EVENT with log group 4. The info text is the raw
        ' number, plus the card bytes for OEM with ZK; a Mifare device keeps an info text it
        ' already has.
        If EreignisLogNr = -1 Then 'ev-nicht-bekannt
            OldLogNr = UNKNOWN_EVENT
            If DebugOn Then
                If MifaType_PTG Then
                    xxx1 = using1S("Unknown data (#) received.!", domcom.PTG_UnknownData)
                    onlineF.AddToText(PtrTermInfo & " - " & LeserNameX50(xdev) & " - " & xxx1, 13, True, False)
                End If
            End If
            If MifaType_OEMwithZK Then
                xxx1 = "0x" & hex0(buffer(1), 2)
                xxx1 = xxx1 & hex0(buffer(2), 2)
                xSPS_IO_Info = "(0x" & hex0(prevLogNr, 2) & "-" & xxx1 & ")"
            ElseIf MifaType_mifaMsg Then
                If xSPS_IO_Info = "null" Or xSPS_IO_Info = "" Then
                    xSPS_IO_Info = "(" & prevLogNr & ")"
                End If
            Else
                xSPS_IO_Info = "(" & prevLogNr & ")"
            End If

            EreignisLogNr = 4
        End If

        ' Card extraction per family. In the base family the card type is the low nibble of byte 4
        ' (0x0F means no card) and the serial is bytes 5-8 as 8 hex digits. inputSNr and bSNr are
        ' quoted SQL values or null.
        If Not (MifaType_OEM Or MifaType_OEMOutput Or MifaType_OEMwithZK Or MifaType_PTG Or MifaType_PRO Or MifaType_ACM Or MifaType_mifaMsg) Then
            kartenSNrType = hex0(buffer(4), 2)
            If buffer(4) = &HF Then
                inputSNr = "null"
                sSNr = "FFFFFFFF"
                bSNr = "null"
            Else
                inputSNr = AddHk(kartenSNrType)
                sSNr = ""
                For m = 5 To 8
                    sSNr = sSNr & hex0(buffer(m), 2)
                Next
                bSNr = AddHk(sSNr)
            End If
        ElseIf MifaType_OEMwithZK Then
            ' OEM with ZK: bytes 1-2 give the card number, padded to 8 hex digits. '0000FFFF'
            ' means no card; any other value is type 0A.
            sSNr = StringS("0", 4)
            sSNr = sSNr & hex0(buffer(1), 2)
            sSNr = sSNr & hex0(buffer(2), 2)
            If sSNr = "0000FFFF" Then
                kartenSNrType = "FF"
            Else
                kartenSNrType = "0A"
            End If
            If kartenSNrType = "FF" Then
                inputSNr = "null"
                sSNr = "FFFFFFFF"
                bSNr = "null"
            Else
                inputSNr = AddHk(kartenSNrType)
                bSNr = AddHk(sSNr)
            End If
        ElseIf MifaType_PTG Then
            ' PTG: bytes 8-10 form a 24-bit card number, with all 0xFF meaning none; for example
            ' 0x01, 0x02, 0x03 give 66051. The type is looked up for PTG_CUSTOM_DATA followed by
            ' its hex form.
            If buffer(8) <> &HFF Or buffer(9) <> &HFF Or buffer(10) <> &HFF Then
                kartenSNrType = "0X"
            Else
                kartenSNrType = "FF"
            End If
            If kartenSNrType = "FF" Then
                inputSNr = "null" : sSNr = "FFFFFFFF" : bSNr = "null"
            Else
                SaveCardNr = buffer(8) * 65536 + buffer(9) * 256 + buffer(10)
                sSNr = PTG_ACM_RDR.PTG_CUSTOM_DATA & hex0(SaveCardNr, 4)
                kartenSNrType = Get_PtgTrspndrTyp(erDatum, sSNr, DbError)
                If DbError Then GoTo out1
                inputSNr = AddHk(kartenSNrType)
                bSNr = AddHk(sSNr)
                ' PTG pass control. Event 128 on a device with UmStatus bit 0 set queues the card
                ' for re-registration (device index 1-254 only). Event 250 is a denial: in mode 2
                ' it queues the card to be freed. Otherwise denials are counted per distinct card
                ' in PassDeniedCntX and in total in PassDeniedCntAll, with the time of the first
                ' denial noted.
                If PassControlActive Then
                    If OldLogNr = 128 Then
                        If (xdev.UmStatus And 1) = 1 Then
                            If Not (xdev.Index < 1 Or xdev.Index > 254) Then
                                PTG_ACM_RDR.PtgUmCard.DeviceIndex = xdev.Index
                                PTG_ACM_RDR.PtgUmCard.CardNumber = SaveCardNr
                                PTG_ACM_RDR.PtgUmCard.SetCardFree = False
                                SetPtgOk = True
                            End If
                        End If
                    ElseIf OldLogNr = 250 Then
                        If xdev.UmStatus > 0 Then
                            If PTG_ACM_RDR.PassDeniedCntX < 20 Then
                                If PTG_ACM_RDR.PassControlMode2 Then
                                    If Not (xdev.Index < 1 Or xdev.Index > 254) Then
                                        PTG_ACM_RDR.PtgUmCard.DeviceIndex = xdev.Index
                                        PTG_ACM_RDR.PtgUmCard.CardNumber = SaveCardNr
                                        PTG_ACM_RDR.PtgUmCard.SetCardFree = True
                                    End If
                                Else
                                    If PTG_ACM_RDR.PassDeniedCntX = 0 Then
                                        PTG_ACM_RDR.PassDeniedSekX = TagesSekNow()
                                        PTG_ACM_RDR.LastPtgTrsNr = 0
                                    End If
                                    If SaveCardNr <> PTG_ACM_RDR.LastPtgTrsNr Then
                                        PTG_ACM_RDR.PassDeniedCntX = PTG_ACM_RDR.PassDeniedCntX + 1
                                        PTG_ACM_RDR.LastPtgTrsNr = SaveCardNr
                                    End If
                                    If PTG_ACM_RDR.PassDeniedCntAll = 0 Then
                                        PTG_ACM_RDR.PassDeniedSekAll = TagesSekNow()
                                    End If
                                    PTG_ACM_RDR.PassDeniedCntAll = PTG_ACM_RDR.PassDeniedCntAll + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf MifaType_PRO Or MifaType_ACM Then
            ' PRO and ACM: byte 6 = 0xFF means no card. Otherwise the low 6 bits are the card type
            ' and the top 2 bits an intermediate reader level; for example 0x8C gives type 0C at
            ' level 2, and a nonzero level replaces the reader data. For key-proxy event 22 the
            ' whole byte is the type.
            kartenSNrType = hex0(buffer(6), 2)
            If kartenSNrType = "FF" Then
                inputSNr = "null"
                sSNr = "FFFFFFFF"
                bSNr = "null"
            Else
                If OldLogNr = 22 Then 'Key-Proxy-Code meldung
                    kartenSNrType = hex0(buffer(6), 2)
                    DNr = 0
                Else
                    kartenSNrType = hex0(buffer(6) And 63, 2)
                    intermediateLevel = buffer(6) \ &H40
                End If
                If intermediateLevel > 0 Then
                    Get_DeviceReaderInfo(xdev.DeviceTyp2.Value, erDatum, xdev.DeviceNr, intermediateLevel, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)
                End If

                inputSNr = AddHk(kartenSNrType)
                sSNr = ""
                For m = 7 To 10
                    sSNr = sSNr & hex0(buffer(m), 2)
                Next
                bSNr = AddHk(sSNr)
                ' PRO pass control: an event older than 60 seconds stops counting by setting
                ' PassDeniedCntX to 20. The age is measured here unless the reconnect check above
                ' already set it. Otherwise 128 queues a re-registration and 150 a denial, handled
                ' as for PTG but keyed by type and serial.
                If MifaType_PRO And PassControlActive Then
                    If xdev.UmStatus > 0 Then
                        If PTG_ACM_RDR.PassDeniedCntX < 20 Then
                            If prevDeviceZeitDiff = 0 Then
                                prevDeviceZeitDiff = SelectSecondsToNow(erDatum)
                            End If
                            If prevDeviceZeitDiff > 60 Then
                                PTG_ACM_RDR.PassDeniedCntX = 20
                            End If
                        End If
                        If PTG_ACM_RDR.PassDeniedCntX < 20 Then
                            If OldLogNr = 128 Then
                                If (xdev.UmStatus And 1) = 1 Then
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = xdev.Index
                                    PTG_ACM_RDR.AcmUmCard.TrspTyp2.Value = kartenSNrType
                                    PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value = Mid(bSNr, 2, 8)
                                    PTG_ACM_RDR.AcmUmCard.SetCardFree = False
                                    SetPtgOk = True
                                End If
                            ElseIf OldLogNr = 150 Then
                                If PTG_ACM_RDR.PassControlMode2 Then
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = xdev.Index
                                    PTG_ACM_RDR.AcmUmCard.TrspTyp2.Value = kartenSNrType
                                    PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value = Mid(bSNr, 2, 8)
                                    PTG_ACM_RDR.AcmUmCard.SetCardFree = True
                                Else
                                    If PTG_ACM_RDR.PassDeniedCntX = 0 Then
                                        PTG_ACM_RDR.PassDeniedSekX = TagesSekNow()
                                        PTG_ACM_RDR.LastAcmTrsTypSNr = ""
                                    End If
                                    xxx1 = kartenSNrType & Mid(bSNr, 2, 8)
                                    If xxx1 <> PTG_ACM_RDR.LastAcmTrsTypSNr Then
                                        PTG_ACM_RDR.PassDeniedCntX = PTG_ACM_RDR.PassDeniedCntX + 1
                                        PTG_ACM_RDR.LastAcmTrsTypSNr = xxx1
                                    End If
                                    If PTG_ACM_RDR.PassDeniedCntAll = 0 Then
                                        PTG_ACM_RDR.PassDeniedSekAll = TagesSekNow()
                                    End If
                                    PTG_ACM_RDR.PassDeniedCntAll = PTG_ACM_RDR.PassDeniedCntAll + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        ElseIf MifaType_mifaMsg Then
            ' Mifare: card type in byte 7. The serial is bytes 8-11 (4 bytes) for devices that
            ' IsElsTWDevice accepts and bytes 8-14 (7 bytes) otherwise.
            kartenSNrType = hex0(buffer(7), 2)
            If DNr > 0 Then
                Get_DeviceReaderInfo(xdev.DeviceTyp1.Value, erDatum, xdev.DeviceNr, DNr, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)
            End If

            inputSNr = AddHk(kartenSNrType)
            If (IsElsTWDevice(xdev.DeviceTyp2.Value)) Then
                acmSernumMsgMaxLen = &HB
            Else
                acmSernumMsgMaxLen = &HE
            End If
            sSNr = ""
            For m = &H8 To acmSernumMsgMaxLen
                sSNr = sSNr & hex0(buffer(m), 2)
            Next
            bSNr = AddHk(sSNr)
        Else
            ' Remaining families (OEM, OEM output): type in byte 6, serial in bytes 7-10.
            kartenSNrType = hex0(buffer(6), 2)
            If kartenSNrType = "FF" Then
                inputSNr = "null"
                sSNr = "FFFFFFFF"
                bSNr = "null"
            Else
                inputSNr = AddHk(kartenSNrType)
                sSNr = ""
                For m = 7 To 10
                    sSNr = sSNr & hex0(buffer(m), 2)
                Next
                bSNr = AddHk(sSNr)
            End If
        End If

        ' Per-device logging filter for table events. SP_EreigLogs and SP_Ereignis must both be 1
        ' for the event to be logged. An access event on a time-booking reader continues for
        ' validation. A disabled event returns without storing unless it needs further handling:
        ' send, random, visitor, area-control or intelligent-PRO devices, or a pass-control
        ' registration. Such an event continues with EreignisOk False, so only its side effects
        ' run.
        If OldLogNr < UNKNOWN_EVENT Then
            If EreignisLogNr = 1 And xdev.ZE_Buchung > 0 Then
                ValidateZEBuchungid = True
                If Not (xdev.SP_EreigLogs(EreignisLogNr) = 1 And xdev.SP_Ereignis(OldLogNr) = 1) Then EreignisOk = False
            ElseIf Not (xdev.SP_EreigLogs(EreignisLogNr) = 1 And xdev.SP_Ereignis(OldLogNr) = 1) Then
                If EreignisLogNr = 1 Then
                    If Not ModemProgIsActive Then
                        If xdev.IsSendDevice Or xdev.IsRandomDevice Then EreignisOk = False
                        If AreaCtrl_AreaCount > 0 Then
                            Select Case OldLogNr
                                Case 128 To 133
                                    For xAreaNr = 1 To AreaCtrl_AreaCount
                                        If xdev.ausgZeit(xAreaNr) Then ausgangsEinschalten = True : EreignisOk = False : Exit For
                                    Next
                            End Select
                        End If
                        If PRO_TRSMODE_INTELLIGENT Then
                            Select Case xdev.DeviceTyp1.Value
                                Case "2E", "2F", "3E", "3F" : EreignisOk = False
                            End Select
                        End If
                    End If
                ElseIf EreignisLogNr = 2 Then
                    If Not ModemProgIsActive Then
                        If xdev.IsVisitor1DayDevice Then EreignisOk = False
                        If PRO_TRSMODE_INTELLIGENT Then
                            Select Case xdev.DeviceTyp1.Value
                                Case "2E", "2F", "3E", "3F" : EreignisOk = False
                            End Select
                        End If
                    End If
                ElseIf prevLogNr = 111 Then
                    If Not ModemProgIsActive Then
                        If xdev.IsRandomDevice Then EreignisOk = False
                    End If
                ElseIf prevLogNr = 157 Then
                    If Not ModemProgIsActive Then
                        Select Case xdev.DeviceTyp1.Value
                            Case "2E", "2F", "3E", "3F" : EreignisOk = False
                        End Select
                    End If
                ElseIf OldLogNr = 104 Then
                    If Not ModemProgIsActive Then
                        If prevLogNr = 0 Or prevLogNr = 4 Then
                            If xdev.IsRandomDevice Then EreignisOk = False
                        End If
                    End If
                End If
                If PassControlActive Then
                    If OldLogNr = 128 Then
                        If (xdev.UmStatus And 1) = 1 Then EreignisOk = False
                    End If
                End If
                If EreignisOk Then
                    Write_History = True : GoTo ende1
                End If
            End If
        End If

        ' Only booking kinds 1 and 2 reach the presence table with their text; other kinds pass 0
        ' and an empty text.
        Select Case xdev.ZE_Buchung
            Case 1, 2 : ZEBuchung = xdev.ZE_Buchung : SollZeitKO_GE = xZEBucDesc(ZEBuchung)
            Case Else : ZEBuchung = 0 : SollZeitKO_GE = ""
        End Select

        'according EReignistyp
        PTG_ACM_RDR.AcmUmCard.StammNr = 0
        ' Access (1), visitor (2) and the other groups are handled separately. AcmUmCard.StammNr
        ' was reset just above, so a registration carries only a person found for this record.
        Select Case EreignisLogNr
            Case 1
                If MifaType_mifaMsg Then
                    accessUidString = xSPS_IO_Info
                Else
                    accessUidString = ""
                End If
                ' Get_StammInfo resolves the card to a person. On success, xSPS_IO_Info holds the
                ' person's text, and for Mifare the access info is added to it.
                If Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1) Then
                    StammNrOk = True
                    IsVisitor1Day = xdev.DeviceTyp1.Value = "3E" OrElse xdev.DeviceTyp1.Value = "3F" 'VIS-Terminal
                    If MifaType_mifaMsg Then
                        'Mifare-Info-Data
                        If accessUidString <> "" Then
                            xSPS_IO_Info = Format2(xSPS_IO_Info, accessUidString)
                        End If
                        ' Event 35 is recorded without a person and without a time booking.
                        If OldLogNr = 35 Then ZEBuchungOk = False : StammNrOk = False
                    End If
                    If MifaType_ACM47 Then
                        If OldLogNr = 35 Then
                            xSPS_IO_Info = Format2(xSPS_IO_Info, lg(375) & ": 1. " & lg(312))
                            ZEBuchungOk = False : StammNrOk = False
                        End If
                    End If
                    'prüfung uid für leser als 2-karten-bedienteil
                    If PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 Then
                        ' Two-card registration. Reader 3C takes card types 02 and 03 and derives
                        ' the index from the last four hex digits of the serial minus 1; for
                        ' example '00120005' gives 4, stored as '0004'. Outside 0-31999 the
                        ' registration is dropped. Indexed PRO mode on type 36 needs card type 0C
                        ' and the person's index, and types other than 32 and 34 drop the
                        ' registration.
                        If xdev.DeviceTyp1.Value = "3C" Then
                            If kartenSNrType = "02" Or kartenSNrType = "03" Then
                                strIndex = valHexStrI(Mid(PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value, 5, 4))
                                strIndex = strIndex - 1
                                If strIndex < 0 OrElse strIndex > 31999 Then
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    SetPtgOk = False
                                Else
                                    PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                    PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = hex0(strIndex, 4)
                                End If
                            Else
                                PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                SetPtgOk = False
                            End If
                        ElseIf PRO_TRSMODE_INDIZIERT Then
                            If xdev.DeviceTyp2.Value = "36" Then
                                If kartenSNrType = "0C" Then
                                    If Get_StammIndexNr(StammNr, stammIndex, DbError) Then
                                        PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                        PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = hex0(stammIndex, 4)
                                    Else
                                        If DbError Then GoTo out1
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        SetPtgOk = False
                                    End If
                                Else
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    SetPtgOk = False
                                End If
                            ElseIf xdev.DeviceTyp1.Value <> "32" AndAlso xdev.DeviceTyp1.Value <> "34" Then
                                PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                SetPtgOk = False
                            End If
                        End If
                    End If
                Else
                    ' No person found, so there is nothing to re-register.
                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                    SetPtgOk = False
                End If

                ' Random devices: once both read passes are done (bits 0 and 1 of
                ' LowHighLevelDone), bit 1 is cleared on xdev1 and RandomizeDevice may pick a
                ' command. The event is then stored with Chr(174) in front of its info, a marker
                ' that Write_KomGeh1 strips again.
                If Not ModemProgIsActive Then
                    If xdev.IsRandomDevice Then
                        If (xdev.LowHighLevelDone And 3) = 3 Then
                            xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 2
                            RandomizeDevice(xdev.Index, TrspTypSNr, Tdevcmd, OldLogNr, StammNrOk)
                            If Tdevcmd > 0 Then
                                xxx1 = xSPS_IO_Info
                                xSPS_IO_Info = Chr(174) & xxx1
                                EreignisOk = True
                            End If
                        End If
                    End If

                    ' Area control for access events 128-133 with a known person. Each area with
                    ' an output time adds Chr(178) in front when its value is -1 and Chr(185)
                    ' otherwise. InsertOrUpdateAreaControl records those areas after storing.
                    If AreaCtrl_AreaCount > 0 Then
                        Select Case OldLogNr
                            Case 128 To 133
                                If StammNrOk Then
                                    If Not ausgangsEinschalten Then
                                        For xAreaNr = 1 To AreaCtrl_AreaCount
                                            If xdev.ausgZeit(xAreaNr) Then ausgangsEinschalten = True : Exit For
                                        Next
                                    End If
                                    If ausgangsEinschalten Then
                                        For xAreaNr = 1 To AreaCtrl_AreaCount
                                            If xdev.ausgZeit(xAreaNr) Then
                                                xxx1 = xSPS_IO_Info
                                                If xdev.ausgZeit(xAreaNr) = -1 Then
                                                    xSPS_IO_Info = Chr(178) & xxx1
                                                Else
                                                    xSPS_IO_Info = Chr(185) & xxx1
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                        End Select
                    End If
                End If

            Case 2 'VIS-Terminal
                ' Visitor group: event 220 is skipped. The card is resolved as for access, and a
                ' re-registration is completed only for cards to be freed. A valid one-day visitor
                ' on a VIS terminal gets Chr(177) in front of its info.
                If OldLogNr <> 220 Then
                    If MifaType_mifaMsg Then
                        accessUidString = xSPS_IO_Info
                    Else
                        accessUidString = ""
                    End If
                    If Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1) Then
                        'VIS-Condition
                        IsVisitor1Day = xdev.DeviceTyp1.Value = "3E" OrElse xdev.DeviceTyp1.Value = "3F" 'VIS-Terminal
                        If MifaType_mifaMsg Then
                            'Mifare-Info-Data
                            If accessUidString <> "" Then
                                xSPS_IO_Info = Format2(xSPS_IO_Info, accessUidString)
                            End If
                        End If

                        'prüfung uid für leser als 2-karten-bedienteil
                        If PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 Then
                            If PTG_ACM_RDR.AcmUmCard.SetCardFree Then
                                If xdev.DeviceTyp1.Value = "3C" Then
                                    If kartenSNrType = "02" Or kartenSNrType = "03" Then
                                        strIndex = valHexStrI(Mid(PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value, 5, 4))
                                        strIndex = strIndex - 1
                                        If strIndex < 0 OrElse strIndex > 31999 Then
                                            PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        Else
                                            PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                            PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = hex0(strIndex, 4)
                                        End If
                                    Else
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    End If
                                ElseIf PRO_TRSMODE_INDIZIERT Then
                                    If xdev.DeviceTyp2.Value = "36" Then
                                        If kartenSNrType = "0C" Then
                                            If Get_StammIndexNr(StammNr, stammIndex, DbError) Then
                                                PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                                PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = hex0(stammIndex, 4)
                                            Else
                                                If DbError Then GoTo out1
                                                PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                            End If
                                        Else
                                            PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If Not ModemProgIsActive Then
                            If xdev.IsVisitor1DayDevice Then 'VIS-Zeit-KO-Terminal
                                If Validate1DayStamm(erDatum, xdev.DeviceNr, StammNr, TrspTypSNr, MandantNr1) Then
                                    xxx1 = xSPS_IO_Info
                                    xSPS_IO_Info = Chr(177) & xxx1
                                End If
                            End If
                        End If

                    End If
                End If

            Case Else
                ' The other groups first resolve the person for events that carry a card: 27
                ' display text, 8/31/38 card numbers, and the identification events. For 38 the
                ' person text goes after the info; for 8 and 31 it goes before.
                Select Case OldLogNr
                    Case 27 'DISPLAY-TEXT
                        If inputSNr = "null" Then
                            Exit Select
                        Else
                            Dim tmpStr As String = ""
                            Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, tmpStr, ZEBuchungOk, MandantNr1)
                            xSPS_IO_Info = Format2(xSPS_IO_Info, tmpStr)
                        End If

                    Case 8, 31, 38 'KARTENNR. KARTENSNR
                        If inputSNr = "null" Then
                            Exit Select
                        Else
                            Dim tmpStr As String = ""
                            Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, tmpStr, ZEBuchungOk, MandantNr1)
                            If OldLogNr = 38 Then
                                xSPS_IO_Info = Format2(xSPS_IO_Info, tmpStr)
                            Else
                                xSPS_IO_Info = Format2(tmpStr, xSPS_IO_Info)
                            End If
                        End If

                    Case 29, 35, 174 To 177, 183, 184 'BENUTZER IDEN
                        If inputSNr = "null" Then
                            Exit Select
                        Else
                            Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1)
                        End If

                End Select

                ' Then event-specific info texts and remaps. Card types 04-07 on reader events
                ' move to 280 or 281. Programming cards (types 08 and 09) show as type.serial,
                ' with '<PC>' when the serial starts with 00.
                Select Case OldLogNr
                    Case 1, 2, 3 'ProgrammierEreignis
                        If kartenSNrType <> "08" And kartenSNrType <> "09" Then Exit Select

                        If Mid(sSNr, 1, 2) = "00" Then
                            xSPS_IO_Info = using2S("#.# <PC>", kartenSNrType, sSNr)
                        Else
                            xSPS_IO_Info = using2S(lg(62), kartenSNrType, sSNr)
                        End If

                    Case 14
                        xSPS_IO_Info = AddHdLR(InsertDots(kartenSNrType & Mid(bSNr, 2, 8)))

                    Case 68
                        If Not MifaType_ACM Then Exit Select
                        If kartenSNrType <> "08" And kartenSNrType <> "09" Then Exit Select

                        If Mid(sSNr, 1, 2) = "00" Then
                            xSPS_IO_Info = using2S("#.# <PC>", kartenSNrType, sSNr)
                        Else
                            xSPS_IO_Info = using2S(lg(62), kartenSNrType, sSNr)
                        End If

                    Case 82 'ANMELDUNG ZENTRALE
                        If Not MifaType_PTG Then Exit Select
                        If SaveCardNr <= 0 Then Exit Select

                        Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1)

                    ' High-level event after raw 111 on a random device, with both passes done:
                    ' bit 0 of LowHighLevelDone is cleared, and a randomize command may follow and
                    ' store the event.
                    Case 96 'HIGH LEVEL
                        If ModemProgIsActive Then Exit Select
                        If prevLogNr <> 111 Then Exit Select
                        If Not xdev.IsRandomDevice Then Exit Select
                        If (xdev.LowHighLevelDone And 3) <> 3 Then Exit Select

                        'nur bei random geräten
                        xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 1

                        RandomizeDevice(xdev.Index, "", Tdevcmd, OldLogNr, False)
                        If Tdevcmd <= 0 Then Exit Select

                        xxx1 = xSPS_IO_Info
                        xSPS_IO_Info = Chr(174) & xxx1
                        EreignisOk = True

                    Case 104 'LEVEL
                        If ModemProgIsActive Then Exit Select
                        If prevLogNr <> 0 And prevLogNr <> 4 Then Exit Select
                        If Not xdev.IsRandomDevice Then Exit Select
                        If (xdev.LowHighLevelDone And 3) <> 3 Then Exit Select

                        ' Level event after raw 0 or 4: bits 0 and 1 are both cleared, and
                        ' RandomizeDevice is asked with event 96.
                        xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 3

                        RandomizeDevice(xdev.Index, "", Tdevcmd, 96, False)
                        If Tdevcmd <= 0 Then Exit Select

                        xxx1 = xSPS_IO_Info
                        xSPS_IO_Info = Chr(174) & xxx1
                        EreignisOk = True

                    Case 178
                        ' 178: the master card deletes all rights on this device. The deletion
                        ' runs after storing, and only with MASTERCARD_DELETE_ALL_OK.
                        DeleteAllZBDevRights = True

                    Case 179
                        ' 179: card types 04 and 05 become event 281. Any other card that resolves
                        ' to a person has that person's right on this device deleted after
                        ' storing.
                        If kartenSNrType = "04" Or kartenSNrType = "05" Then
                            OldLogNr = 281
                            xSPS_IO_Info = using2S("#.#", kartenSNrType, Mid(bSNr, 2, 8))
                        ElseIf Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1) Then
                            DeleteOneZBDevRight = True
                        End If

                    ' 180: new visitor card for known card types. An unknown card first gets a
                    ' dummy person under MASTER_CARD; rights are granted after storing.
                    Case 180
                        Select Case kartenSNrType
                            Case "00", "02", "03", "2A", "2B", "09", "0A", "0C", "47"
                                If Get_StammInfo(erDatum, inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1) Then
                                    NewVisitorCard = True
                                ElseIf Insert_Stamm_Dummy("00", inputSNr, bSNr, MASTER_CARD, xdev.DeviceMndt, False) Then
                                    If Get_StammInfo("", inputSNr, bSNr, StammNr, TrspTypSNr, KartenNr, xSPS_IO_Info, ZEBuchungOk, MandantNr1) Then
                                        NewVisitorCard = True
                                    End If
                                End If
                            Case "01"
                                xSPS_IO_Info = using2S("#.# <Hitag-1>", kartenSNrType, Mid(bSNr, 2, 8))
                            Case "04", "05"
                                OldLogNr = 280
                                xSPS_IO_Info = using2S(lg(62), kartenSNrType, Mid(bSNr, 2, 8))
                            Case Else
                                If MifaType_mifaMsg Then
                                    xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)
                                Else
                                    xSPS_IO_Info = using1S(lg(63), kartenSNrType)
                                End If
                        End Select

                    Case 181
                        If kartenSNrType = "04" Or kartenSNrType = "05" Then
                            OldLogNr = 281
                            xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)
                            Exit Select
                        End If

                        xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)

                        If xdev.DeviceTyp1.Value = "13" Then Exit Select 'ELSZK2_ZK_MELDUNGEN
                        OldLogNr = 201 'Leser1

                    Case 182 'Leser2
                        xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)

                        If kartenSNrType = "04" Or kartenSNrType = "05" Then
                            OldLogNr = 280
                            Exit Select
                        End If

                        If xdev.DeviceTyp1.Value = "13" Then Exit Select 'ELSZK2_ZK_MELDUNGEN
                        OldLogNr = 202 'Leser2

                    ' 189 firmware info. After raw 207 the card text is appended. After raw 220, a
                    ' card of type 01 with a real serial keeps 189 with the lg(483) text; other
                    ' cards become event 18.
                    Case 189
                        If MifaType_mifaMsg Then Exit Select
                        If prevLogNr = 207 Then
                            If xSPS_IO_Info <> "" Then
                                If xSPS_IO_Info = "null" Then
                                    xSPS_IO_Info = ""
                                Else
                                    xSPS_IO_Info = xSPS_IO_Info & " - "
                                End If
                            End If
                            xSPS_IO_Info = xSPS_IO_Info & using2S("#.#", kartenSNrType, sSNr)
                        End If

                        If prevLogNr <> 220 Then Exit Select

                        If kartenSNrType = "01" Then
                            If sSNr = "00000000" Or sSNr = "FFFFFFFF" Then
                                OldLogNr = 18
                            Else
                                xSPS_IO_Info = lg(483)
                            End If
                        Else
                            OldLogNr = 18
                        End If

                        If xSPS_IO_Info <> "" Then
                            If xSPS_IO_Info = "null" Then
                                xSPS_IO_Info = ""
                            Else
                                xSPS_IO_Info = xSPS_IO_Info & " - "
                            End If
                        End If
                        xSPS_IO_Info = xSPS_IO_Info & using2S("#.#", kartenSNrType, sSNr)

                    Case 201
                        xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)

                        If kartenSNrType = "06" Or kartenSNrType = "07" Then
                            OldLogNr = 281
                            Exit Select
                        End If

                        If kartenSNrType <> "08" And kartenSNrType <> "09" Then Exit Select

                        OldLogNr = 281
                        If Mid(bSNr, 2, 2) = "00" Then
                            xSPS_IO_Info = using2S("#.# <PC>", kartenSNrType, Mid(bSNr, 2, 8))
                        Else
                            xSPS_IO_Info = using2S(lg(62), kartenSNrType, Mid(bSNr, 2, 8))
                        End If

                    Case 202
                        xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)

                        If kartenSNrType = "06" Or kartenSNrType = "07" Then
                            OldLogNr = 280
                            Exit Select
                        End If

                        If kartenSNrType <> "08" And kartenSNrType <> "09" Then Exit Select

                        OldLogNr = 280
                        If Mid(sSNr, 1, 2) <> "00" Then Exit Select

                        xSPS_IO_Info = using2S("#.# <PC>", kartenSNrType, sSNr)

                    Case 203 'SNr der Programmierer-Card
                        xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)

                    Case 204 'Telefon-EVENT
                        If MifaType_mifaMsg Then
                            xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)
                        Else
                            xSPS_IO_Info = lg(311) & ": " & (buffer(9) * 256 + buffer(10))
                        End If

                    Case 205 'RESERVE-EVENT
                        If MifaType_mifaMsg Then
                            xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)
                        Else
                            xSPS_IO_Info = lg(311) & ": " & (buffer(9) * 256 + buffer(10))
                        End If

                    Case 256 'EV_UNKNOWN
                        If xSPS_IO_Info = "" Or xSPS_IO_Info = "null" Then
                            xSPS_IO_Info = using2S("#.#", kartenSNrType, sSNr)
                        Else
                            xSPS_IO_Info = xSPS_IO_Info & using2S(" - #.#", kartenSNrType, sSNr)
                        End If

                End Select
        End Select

        ' A validated access event with an accepted time booking is set to be stored, even when
        ' the device filter disabled it, and its booking kind is recorded.
        If ValidateZEBuchungid And ZEBuchungOk Then
            ZE_Buchung4Ereignis = xdev.ZE_Buchung
            EreignisOk = True
        Else
            ZE_Buchung4Ereignis = 0
        End If

        logDesc = xEventDesc(OldLogNr)
        If ZE_Buchung4Ereignis > 0 And ZE_Buchung4Ereignis <= MAX_ZE_BUCHUNG Then
            logDesc = logDesc & " [" & xZEBucDesc(ZE_Buchung4Ereignis) & "]"
        End If

        ' PTG events store the numeric card number as KartenNr.
        If MifaType_PTG AndAlso SaveCardNr > 0 Then
            KartenNr = CStr(SaveCardNr)
        End If
        If SetPtgOk Then
            logDesc = logDesc & " " & lg(182) 'UMMELDUNG
        End If

        ' From here xSPS_IO_Info is either 'null' or quoted SQL text. The readable form goes into
        ' the description, with the person's card name when a person is known.
        If xSPS_IO_Info = "" Then xSPS_IO_Info = "null"

        If xSPS_IO_Info <> "null" Then
            If StammNr > 0 Then
                logDesc = logDesc & " - " & KartenName50(StammNr, KartenNr, xSPS_IO_Info)
            Else
                logDesc = logDesc & " - <" & xSPS_IO_Info & ">"
            End If
            xSPS_IO_Info = AddHk(CheckSql(xSPS_IO_Info))
        End If

        ' The date-range check runs only for events still to be stored. Events not stored are
        ' shown with '[x] '.
        If EreignisOk Then EreignisOk = CheckIfEventInDateRange(valI(tJahr & tMonat & tTag))
        If EreignisOk Then LogInfoTxt = "" Else LogInfoTxt = "[x] "
        ' On the last Sunday of October, while RunningHour2A or RunningHour2B is set, events at
        ' 02:xx are tagged [2A] or [2B] when the PC clock also reads hour 02.
        If HandleSummerTime And LastSundayInOctober Then
            If RunningHour2A Or RunningHour2B Then
                If tStunde = "02" Then
                    tStunde = Mid(TimeString, 1, 2)
                    If tStunde = "02" Then
                        If RunningHour2A Then
                            LogInfoTxt = LogInfoTxt & "[2A] "
                        Else
                            LogInfoTxt = LogInfoTxt & "[2B] "
                        End If
                    End If
                End If
            End If
        End If

        ereignisString = logDesc
        If EreignisOk Then
            tabName = "quadalin.Ereignisse"
            ' Mifare duplicate check. The UniqueCheck key is yyyymmddhhmmss, 'A', the 3-digit raw
            ' number (e.g. 7 gives '007'), device type and serial, and then either 'XX' with the
            ' Mifare card number, the card type with 8 serial digits, or 'FF00000000' without a
            ' card. An existing key skips the record. With a Mifare card number, any key that
            ' shares the first 28 characters also counts as a duplicate.
            If MifaType_mifaMsg Then
                JJJJMMTTSSMMSSPREF = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
                JJJJMMTTSSMMSSPREF = JJJJMMTTSSMMSSPREF & Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & tSekunde & "A"
                JJJJMMTTSSMMSSPREF = JJJJMMTTSSMMSSPREF & str0(prevLogNr, 3) & xdev.DeviceTyp1.Value & xdev.DeviceSNr.Value
                If MifaType_mifaMsg And mifaCardNr <> "" Then
                    JJJJMMTTSSMMSSPREF = JJJJMMTTSSMMSSPREF & "XX" & mifaCardNr
                Else
                    If inputSNr = "null" Then
                        JJJJMMTTSSMMSSPREF = JJJJMMTTSSMMSSPREF & "FF00000000"
                    Else
                        JJJJMMTTSSMMSSPREF = JJJJMMTTSSMMSSPREF & kartenSNrType & Mid(sSNr, 1, 8)
                    End If
                End If
                xxx1 = Get_Field(tabName, "UniqueCheck", "where UniqueCheck='" & JJJJMMTTSSMMSSPREF & "'", DbError)
                If DbError Then GoTo out1
                If xxx1 = "" Then
                    If mifaCardNr <> "" Then
                        likePattern = Mid(JJJJMMTTSSMMSSPREF, 1, 28) & "%"
                        xxx1 = Get_Field(tabName, "UniqueCheck", "where UniqueCheck like '" & likePattern & "'", DbError)
                        If DbError Then GoTo out1
                    End If
                End If
                If xxx1 <> "" Then Write_History = True : GoTo ende1
            Else
                JJJJMMTTSSMMSSPREF = ""
            End If
            ' The info row is written before the event, so its number can go into the event row.
            If Not Write_EreignisInfo(OldLogNr, StammNr, xdev.DeviceNr, KartenNr, xSPS_IO_Info, erDatum, EreignisInfoNr, xdev.DeviceMndt) Then DbError = True : GoTo out1
            ' Values follow the Ereignisse column order. With MSSQL the leading column is left
            ' out; elsewhere it is null.
            If USE_MSSQL Then
                xxx1 = "current_timestamp,"
            Else
                xxx1 = "null,now(*),"
            End If
            xxx1 = xxx1 & Convert_DateTime(erDatum) & "," & OldLogNr & "," & EreignisLogNr & "," & xdev.DeviceNr & ",'"
            xxx1 = xxx1 & xdev.DeviceTyp1.Value & "','" & xdev.DeviceSNr.Value & "',"
            xxx1 = xxx1 & EncloseOrNull(xdev.LeserNr) & ",'" & Replace(xdev.DeviceDesc, "'", "''") & "',"
            xxx1 = xxx1 & StammNr & "," & inputSNr & "," & bSNr & "," & EncloseOrNull(KartenNr) & "," & EreignisInfoNr & ","
            xxx1 = xxx1 & ZE_Buchung4Ereignis & "," & xdev.DeviceMndt & "," & EncloseOrNull(JJJJMMTTSSMMSSPREF)
            xSql = using2S("insert into # values(#)", tabName, xxx1)
            If Not SQL_ExecInsertStatement(TBL_EREIGNIS, "", xSql, 0, InsertError, "", -1, False) Then DbError = True : GoTo out1
        End If

        'Meldung am Printer oder an der Konsole in Listbox
        onlineF.AddToText(PtrTermInfo & " - " & LogInfoTxt & LeserNameX50(xdev) & " - " & ereignisString, Math.Abs(CInt(OldLogNr < 128)), False, False)

        'Schreiben von KomGeh.log datei (für Zutritts-kontrolle)
        If ZE_Buchung4Ereignis > 0 Then
            ' The info passed here is the quoted form, which Write_KomGeh1 unwraps again.
            If EXTERN_KOMGEH Then Write_KomGeh(erDatum, KartenNr, xSPS_IO_Info, xdev.LeserNr, ZE_Buchung4Ereignis, False)
        End If

        'Schreiben in der Tabelle Aufenthalt
        If StammNrOk Then
            ' A person resolved by an access event always updates presence, whether or not the
            ' event went into Ereignisse.
            If Not Insert_Aufenthalt(StammNr, erDatum, xdev.DeviceNr, xdev.DeviceTyp1.Value, xdev.DeviceSNr.Value, xdev.LeserNr, xdev.DeviceDesc, ZEBuchung, SollZeitKO_GE, xSPS_IO_Info, inputSNr, bSNr, KartenNr, False) Then DbError = True : GoTo out1
        End If

        If DeleteAllZBDevRights Then
            If MASTERCARD_DELETE_ALL_OK Then
                If Not Delete_Device_Rechte(-1, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False) Then DbError = True : GoTo out1
            End If
        End If

        If DeleteOneZBDevRight Then
            If MASTERCARD_DELETE_1_OK Then
                If Not Delete_Device_Rechte(StammNr, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False) Then DbError = True : GoTo out1
                ' In indexed PRO mode, an index card (0C) whose person has ST_S1 = 1 gets a 'ZU'
                ' online command with '0' for this device.
                If PRO_TRSMODE_INDIZIERT Then
                    If kartenSNrType = "0C" Then
                        xline1 = "where StammNr=" & StammNr
                        stResult = Get_Result("quadalin.Stamms", "ST_S1", xline1, DbError)
                        If DbError Then GoTo out1
                        If stResult = 1 Then 'grundanmeldung-ok
                            Insert_OnlineCmd("ZU", xLineNr, xdev.DeviceNr, StammNr, "0", False)
                        End If
                    End If
                End If
            End If
        End If

        If NewVisitorCard Then
            If MASTERCARD_INSERT_OK Then
                If Not Insert_Device_Rechte(StammNr, xdev.DeviceNr, 32, MASTER_CARD, xdev.DeviceMndt, False) Then DbError = True : GoTo out1
                If Not Update_StammAenderung(StammNr, MASTER_CARD, False) Then DbError = True : GoTo out1
                ' For a new visitor index card with ST_S1 = 1, two 'ZU' commands are queued, first
                ' with '0' and then with '32'.
                If PRO_TRSMODE_INDIZIERT Then
                    If kartenSNrType = "0C" Then
                        xline1 = "where StammNr=" & StammNr
                        stResult = Get_Result("quadalin.Stamms", "ST_S1", xline1, DbError)
                        If DbError Then GoTo out1
                        If stResult = 1 Then 'grundanmeldung-ok, deshalb nochmals anmelden
                            Insert_OnlineCmd("ZU", xLineNr, xdev.DeviceNr, StammNr, "0", False)
                            Insert_OnlineCmd("ZU", xLineNr, xdev.DeviceNr, StammNr, "32", False)
                        End If
                    End If
                End If
            End If
        End If

        If HandleBlacklistError Then
            If inputSNr <> "null" Then
                If MifaType_mifaMsg Then
                    ' The blacklist UID is the 2-character card type followed by 14 serial digits
                    ' (Mifare) or 8, taken from inside the quoted values.
                    BlacklistUID = Mid(inputSNr, 2, 2) & Mid(bSNr, 2, 14)
                Else
                    BlacklistUID = Mid(inputSNr, 2, 2) & Mid(bSNr, 2, 8)
                End If
                If Not DeInit_StammBlacklisted(BlacklistUID, 1, erDatum, bediener, False) Then DbError = True : GoTo out1
            End If
        End If

        ' Visitor terminals with index cards (0C) write the buffered valid-to time to the person.
        If IsVisitor1Day Then
            If kartenSNrType = "0C" Then
                HandleValidToData2(xdev.DeviceTyp1.Value, xdev.DeviceSNr.Value, StammNr, erDatum, DbError, False)
                If DbError Then GoTo out1
            End If
        End If

        If Not ModemProgIsActive Then
            If SendDeviceAnz > 0 Then
                If EreignisLogNr = 1 Then 'Send-Devicecmd bei Zutritsnummer 1
                    If StammNrOk Then
                        If xdev.IsSendDevice Then
                            Send_RemoteHost(StammNr, xdev.DeviceNr, erDatum, xSPS_IO_Info, KartenNr, xdev.LeserNr, xdev.DeviceTyp2.Value, intermediateLevel)
                        End If
                    End If
                End If
            End If
            ' A randomize command chosen above is sent to the device now.
            If Tdevcmd > 0 Then Send_DeviceCmd(Tdevcmd, "M", "")
            If ausgangsEinschalten Then
                If StammNrOk Then
                    For xAreaNr = 1 To AreaCtrl_AreaCount
                        If xdev.ausgZeit(xAreaNr) Then
                            If Not InsertOrUpdateAreaControl(erDatum, xdev.Index, xAreaNr, inptr, StammNr, MandantNr1) Then
                                DbError = True : GoTo out1
                            End If
                        End If
                    Next xAreaNr
                End If
            End If
        End If

        ' While TCP events are being handled, a device with status above 2 whose event lies within
        ' 20 seconds of now is set to status 3 on xdev1.
        If HandleTcpEventsBusy Then
            If xdev.OnlineStatus > 2 Then
                prevDeviceZeitDiff = SelectSecondsToNow(erDatum)
                If Math.Abs(prevDeviceZeitDiff) < 20 Then xdev1.OnlineStatus = 3
            End If
        End If

out1:
        ' Errors roll back only when this call owns the transaction. Get_Events passes DoCommit
        ' False and commits the whole block itself.
        If DbError Then
            If DoCommit Then
                Rollback()
            End If
        ElseIf Not DoCommit OrElse Commit() Then
            IOBoxOnlineFlag = True
            ' For these I/O-box and connection events, a successful store also raises the alarm
            ' atom.
            Select Case OldLogNr
                Case 80, 81, 82, 83, 144, 146, 147, 149, 163, 167, 210
                Case EV_NO_CONNECTION, EV_CONNECTION_OK
                Case Else
                    IOBoxOnlineFlag = False
            End Select

            If IOBoxOnlineFlag Then AddAlarmAtom()
            ' InsertDone means the record reached this point without error, even when EreignisOk
            ' kept it out of Ereignisse.
            InsertDone = True

            Write_History = True
        End If

ende1:
    End Function

    ''' <summary>
    ''' Stores an event that the program raises itself (EreignisNr from the event table) for device
    ''' xdev, optionally for a person, with EreignisInfo as the info text. It takes the event-table
    ''' lock first. It returns False for an unknown number, a failed lock or a database error. After
    ''' the commit, or at once when DoCommit is False, it notifies remote hosts unless in modem mode
    ''' and raises the alarm atom.
    ''' </summary>
    Public Function Write_HistoryX(ByRef xdev As DeviceType, ByVal EreignisNr As Integer, ByVal EreignisInfo As String, ByVal StammNr As Integer, ByVal DoCommit As Boolean, ByVal DoSeconds As Boolean, Optional ByVal erDatumXX As String = "") As Boolean

        Dim erg1 As Boolean
        Dim erg2, erDatum, xSql, tabName, xline1 As String
        Dim vars1 As String
        Dim LogNr As Integer
        Dim tTyp, tSNr, KartenNr As String
        Dim ErInfoNr As String

        tTyp = "" : tSNr = "" : KartenNr = "" : ErInfoNr = ""

        LogNr = xLogNr(EreignisNr)
        If LogNr = -1 Then
            Beep()
            xline1 = using1I(lg(64), EreignisNr) 'Ungültige EreignisNr (&Ereignistabelle) DB-Error.!!
            onlineF.AddToText(xline1, 12, False, False)
            Exit Function
        End If
        If Not Lock_EventTables() Then Exit Function

        ' erDatumXX, if given, supplies the time as its first 19 characters. Otherwise the
        ' database time now(*) is read and the seconds are kept only with DoSeconds; for example
        ' 'yyyy-mm-dd hh:mm:37' becomes 'yyyy-mm-dd hh:mm:00'.
        If erDatumXX <> "" Then
            erDatum = Left(erDatumXX, 19)
        Else
            tabName = ""
            erg2 = "now(*)"
            erDatum = Get_Field(tabName, erg2, "", erg1)
            If erg1 Then GoTo out1
            If DoSeconds Then
                erDatum = Left(erDatum, 19)
            Else
                erDatum = Left(erDatum, 17) & "00"
            End If
        End If

        ' Without a person, type, serial and card number are the SQL literal null and go into the
        ' row unquoted.
        If StammNr > 0 Then
            Get_tTyp_tSNr_KartenNr(StammNr, tTyp, tSNr, KartenNr, erg1)
            If erg1 Then GoTo out1
        Else
            tTyp = "null" : tSNr = "null" : KartenNr = "null"
        End If

        If Write_EreignisInfo(EreignisNr, StammNr, xdev.DeviceNr, KartenNr, EreignisInfo, erDatum, ErInfoNr, xdev.DeviceMndt) Then
            tabName = "quadalin.Ereignisse"
            If USE_MSSQL Then
                vars1 = "current_timestamp,"
            Else
                vars1 = "null,now(*),"
            End If
            vars1 = vars1 & Convert_DateTime(erDatum) & ","
            vars1 = vars1 & EreignisNr & "," & LogNr & "," & xdev.DeviceNr & ",'"
            vars1 = vars1 & xdev.DeviceTyp1.Value & "','" & xdev.DeviceSNr.Value & "',"
            vars1 = vars1 & EncloseOrNull(xdev.LeserNr) & ",'" & Replace(xdev.DeviceDesc, "'", "''") & "',"
            ' The row gets booking kind 0 and a null UniqueCheck, and the insert passes
            ' IGNORE_UNIQUE_ERROR.
            vars1 = vars1 & StammNr & "," & tTyp & "," & tSNr & "," & KartenNr & ","
            vars1 = vars1 & ErInfoNr & "," & "0,"
            vars1 = vars1 & xdev.DeviceMndt & ","
            vars1 = vars1 & "null"
            xSql = using2S("insert into # values(#)", tabName, vars1)
            erg1 = SQL_ExecInsertStatement(TBL_EREIGNIS, "", xSql, IGNORE_UNIQUE_ERROR, False, "", -1, False)
            If Not erg1 Then GoTo out1

            If Not DoCommit OrElse Commit() Then
                If Not ModemProgIsActive Then Check_SendNoConnectionRemoteHostDX(EreignisNr, EreignisInfo, xdev)
                AddAlarmAtom()
                Write_HistoryX = True
            End If
        End If

out1:

    End Function

    ''' <summary>
    ''' Waits msec milliseconds while pumping messages. The start is kept here, so a wait begun
    ''' while this one pumps messages does not end it early.
    ''' </summary>
    Private Sub LockPause(ByVal msec As Integer)

        Dim pStart As Integer = Get_TickCount(), t As Integer = pStart
        ' Also starts LockPauseTimer for the same span.
        Call LockPauseTimer(msec, 1)

        ' Ends after msec ticks or when the tick count drops below the start (wrap-around). For
        ' example, with msec 100 and a start of 5000 it runs until the count reaches 5100.
        While t >= pStart AndAlso t - pStart < msec
            DoEvents(True)
            t = Get_TickCount()
        End While

    End Sub

    ''' <summary>
    ''' Timer held in static variables. Mode 1 stores the start tick and the duration. Mode 2
    ''' returns True and clears the duration once that span has passed or the tick count has wrapped
    ''' below the start.
    ''' </summary>
    Private Function LockPauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Dim aktzeit As Integer
        Static start_unchecked_zeit As Integer
        Static lockTime As Integer

        Select Case mode
            Case 1
                start_unchecked_zeit = Get_TickCount()
                lockTime = msec
            Case 2
                aktzeit = Get_TickCount()
                If start_unchecked_zeit > aktzeit OrElse aktzeit - start_unchecked_zeit >= lockTime Then
                    lockTime = 0 : LockPauseTimer = True
                End If
        End Select

    End Function

    ''' <summary>
    ''' Worker body for Lock_EventTables. It increments the shared lock counter without committing
    ''' and reports 1234 on success or -1 on failure.
    ''' </summary>
    Private Sub LockThread()

        Dim s1 As String

        s1 = "update quadalin.Ereignis_LockNr set LockNr = LockNr + 1"
        Dim r As Integer = -1
        If SQL_ExecUpdateStatement("quadalin.Ereignis_LockNr", "", s1, 0, False, "", -1, False) Then r = 1234
        ' Only the thread that Lock_EventTables is still waiting for may report. After it gave up
        ' (EventLockThread is Nothing or a newer thread), the result is discarded.
        If System.Threading.Thread.CurrentThread Is EventLockThread Then LockThreadResult = r

    End Sub

    ''' <summary>
    ''' Takes the event-table lock by running LockThread on a worker while this thread keeps pumping
    ''' messages, so the window stays responsive while the update waits. It returns True when the
    ''' update succeeded, or at once when the lock is already held, and stops waiting when the line
    ''' connection drops.
    ''' </summary>
    Public Function Lock_EventTables() As Boolean

        Dim erg1 As Boolean

        If EventTablesLocked Then Lock_EventTables = True : Exit Function
        If xLineCount > 2 Then
            LockPause(100)
        End If

        'start with event-insert
        LockThreadResult = 0

        ' LockThreadResult must be 0 before the start, because the wait loop ends on any nonzero
        ' value.
        EventLockThread = New Threading.Thread(AddressOf LockThread)
        EventLockThread.IsBackground = False
        EventLockThread.Start()

        ' If ELSlineConnected turns False, the wait ends with result 0 and the function returns
        ' False. The worker may still finish, but its result is then ignored.
        While LockThreadResult = 0
            DoEvents(True)
            If Not ELSlineConnected Then
                Exit While
            End If
        End While
        EventLockThread = Nothing

        If LockThreadResult = 1234 Then
            EventTablesLocked = True : erg1 = True
        End If

        Lock_EventTables = erg1
    End Function

    ''' <summary>
    ''' Writes the last known read pointer back to the device with command 'B' at the EEPROM address
    ''' set by Set_EpromAddr(2, 76). TagesSek(2) holds pointer + 1, and the pointer is sent as 4 hex
    ''' digits, low byte first. For example, TagesSek(2) = 337 gives 336 = '0150', which is sent as
    ''' '5001'.
    ''' </summary>
    Private Function RestoreButReadPtr(ByRef xdev As DeviceType) As Boolean

        Dim xerg As Boolean
        Dim xcmd, x1, xhex, hex1, xline1 As String
        Dim tSek As Integer

        tSek = xdev.TagesSek(2) - 1
        ' Clamped to 0 when no pointer is known.
        If tSek < 0 Then tSek = 0
        hex1 = hex0(tSek, 4)
        xhex = Mid(hex1, 3, 2) & Mid(hex1, 1, 2)

        x1 = LeserNameX50(xdev) & " >>> " & using2S("RESTORING READ-PTR TO 0x# (#)", hex1, CStr(tSek))
        onlineF.AddToText(x1, 4, False, False)
        xcmd = "B"
        domcom.Set_EpromAddr(2, 76)
        domcom.Set_EpromHexBuf(xhex)
        xline1 = ""
        xerg = Send_DomCom(xdev, xcmd, -1, 2, xline1, False)

        RestoreButReadPtr = xerg

    End Function

    ''' <summary>
    ''' Reads one block of event records from a non-Mifare device and writes them through
    ''' Write_History in one transaction. DataRequest 1 only sends the request for cmd; a later call
    ''' with another DataRequest takes the answer and splits it into records of SubSize characters.
    ''' Found returns the record count and inserted the records with InsertDone. The result is False
    ''' on communication, format, lock or database failures.
    ''' </summary>
    Function Get_Events(ByVal DataRequest As Integer, ByRef xdev As DeviceType, ByVal cmd As String, ByRef Found As Integer, ByRef inserted As Integer) As Boolean

        Dim erg, vorzeitig As Boolean
        Dim ZL, SubSize, Z, Reads, SekR, SAVER, SAVEW, subev, TT, MM, JJJJ As Integer
        Dim R1, R2, W1, W2 As Byte
        Dim v, xline1, Z1, answer As String

        If IsMifareDevice(xdev.DeviceTyp2.Value) Then Get_Events = True : Exit Function
        Found = 0 : inserted = 0

        ' 'V' is the second read pass in Read_Events_All. The pass decides which LowHighLevelDone
        ' bit is cleared below.
        Dim alleEvents As Boolean = (cmd = "V")
        v = ""
        If Not Send_DomCom(xdev, cmd, -1, DataRequest, v, False) Then Exit Function
        Select Case DataRequest
            Case 1 : Get_Events = True : Exit Function
        End Select
        If v = "" Then
            Get_Events = True : Exit Function
        End If

        ' These families send 10-byte records; all others send 8-byte records.
        Select Case xdev.DeviceTyp2.Value
            Case "14", "15", "16", "18", "22", "32", "34", "36", "3C", "3E", "3F", "47", "4B", "4F"
                SubSize = 10
            Case Else
                SubSize = 8
        End Select
        ZL = Len(v)
        ' A length that is not a multiple of the record size means a broken answer, and nothing is
        ' written.
        If ZL Mod SubSize <> 0 Then
            xline1 = LeserNameX50(xdev) & " >>> " & using1I("GET_EVENTS: MOD#-ERROR", SubSize)
            onlineF.AddToText(xline1, 12, False, False) : Exit Function
        End If
        ' Type 16 devices first answer with their read and write pointers as two low-byte-first
        ' hex values. For example '2C010C02' gives R = 0x012C = 300 and W = 0x020C = 524. The
        ' pointers address a ring of 28000 positions. A bad write pointer ends the call; a bad
        ' read pointer alone is reset from TagesSek(2).
        If xdev.DeviceTyp1.Value = "16" Then
            If Len(v) <> SubSize Then
                xline1 = LeserNameX50(xdev) & " >>> " & using1S("GET_EVENTS: R/W-PTR-ERROR (#)", v)
                onlineF.AddToText(xline1, 12, False, False) : Exit Function
            End If
            R1 = valB("&H" & Mid(v, 1, 2)) : R2 = valB("&H" & Mid(v, 3, 2)) 'R1,R2
            SAVER = 256 * R2 + R1
            W1 = valB("&H" & Mid(v, 5, 2)) : W2 = valB("&H" & Mid(v, 7, 2)) 'W1,W2
            SAVEW = 256 * W2 + W1
            If SAVER >= 28000 Or SAVEW >= 28000 Then
                xline1 = LeserNameX50(xdev) & " >>> " & using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(SAVER, 4), hex0(SAVEW, 4))
                onlineF.AddToText(xline1, 12, False, False)
                If SAVER < 28000 Then Exit Function
                Get_Events = RestoreButReadPtr(xdev)
                Exit Function
            End If
            ' A read pointer that differs from the one saved last time is only reported.
            If xdev.TagesSek(2) > 0 Then
                SekR = xdev.TagesSek(2) - 1
                If SAVER <> SekR Then 'tagesSek1 verschoben
                    xline1 = LeserNameX50(xdev) & " >>> " & using2S("GET_EVENTS: R/R-PTR-ERROR - R(old)=0x# / R(now)=0x#", hex0(SekR, 4), hex0(SAVER, 4))
                    onlineF.AddToText(xline1, 12, False, False)
                End If
            End If
            ' Equal pointers mean no data. The pointer is saved as R + 1, and ZL = 0 makes the
            ' block empty.
            If SAVER = SAVEW Then
                xdev.TagesSek(2) = SAVER + 1
                ZL = 0
            Else
                ' Unread span in the ring; for example R = 27992 and W = 16 give 28000 + 16 -
                ' 27992 = 24 positions, which is 3 records of 8. A span not divisible by 8
                ' restores the saved pointer instead.
                If SAVER < SAVEW Then
                    Reads = SAVEW - SAVER
                Else
                    Reads = 28000 + SAVEW - SAVER
                End If
                If Reads Mod 8 <> 0 Then
                    xline1 = LeserNameX50(xdev) & " >>> " & using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(SAVER, 4), hex0(SAVEW, 4))
                    onlineF.AddToText(xline1, 12, False, False)
                    Get_Events = RestoreButReadPtr(xdev)
                    Exit Function
                End If
                ' The pointer answer is sent back with a 'W' request. The last two characters of
                ' that answer are taken as the device's read pointer, low byte first, and bit 7 of
                ' the high byte must be set.
                domcom.Set_EpromAddr(4, -1)
                domcom.Set_EpromHexBuf(v)
                cmd = "W"
                If Not Send_DomCom(xdev, cmd, -1, DataRequest, v, False) Then Exit Function
                ZL = Len(v)
                If ZL Mod SubSize <> 0 Then
                    xline1 = LeserNameX50(xdev) & " >>> " & using1I("GET_EVENTS: MODULUS-#-ERROR", SubSize)
                    onlineF.AddToText(xline1, 12, False, False) : Exit Function
                End If
                If ZL > 0 Then
                    R1 = Asc(Mid(v, ZL - 1, 1)) : R2 = Asc(Mid(v, ZL, 1)) 'Werte holen
                    If R2 < 128 Then
                        MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(R2, 2) & hex0(R1, 2)), MsgBoxStyle.Critical)
                        Exit Function
                    End If
                    ' After the flag is removed, the pointer moves on by 8 through IncrLoHi and
                    ' wraps to 0 at 28000; for example 27992 + 8 = 28000 becomes 0. It is saved in
                    ' TagesSek(2) as pointer + 1 and written to the device with 'B'.
                    R2 = R2 - 128 : SAVER = 256 * R2 + R1
                    If SAVER >= 28000 Then
                        xline1 = LeserNameX50(xdev) & " >>> " & using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(SAVER, 4))
                        onlineF.AddToText(xline1, 12, False, False)
                        Get_Events = RestoreButReadPtr(xdev)
                        Exit Function
                    End If
                    domcom.IncrLoHi(R1, R2, 8)
                    SAVER = 256 * R2 + R1
                    If SAVER >= 28000 Then
                        R1 = 0 : R2 = 0 : SAVER = 0
                    End If
                    Z1 = hex0(R1, 2) & hex0(R2, 2) 'neue ptr-werte
                    xdev.TagesSek(2) = SAVER + 1
                    cmd = "B"
                    domcom.Set_EpromAddr(2, 76)
                    domcom.Set_EpromHexBuf(Z1)
                    answer = ""
                    If Not Send_DomCom(xdev, cmd, -1, DataRequest, answer, False) Then Exit Function
                End If
            End If
        End If
        subev = ZL \ SubSize

        ' More than one record means the pass is not finished. In the 'V' pass bit 1 of
        ' LowHighLevelDone is cleared; in the other pass bit 0 is cleared only from five records
        ' up. Or followed by Xor clears the bit whatever its state.
        If subev > 1 Then
            If alleEvents Then
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Or 2
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Xor 2
            ElseIf subev > 4 Then
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Or 1
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Xor 1
            End If
        End If

        ' DateString is 'MM-dd-yyyy', so day, month and year are cut from positions 4, 1 and 7.
        ' Write_History uses them for records without a year.
        Z1 = DateString
        TT = valI(Mid(Z1, 4, 2)) : MM = valI(Mid(Z1, 1, 2)) : JJJJ = valI(Mid(Z1, 7, 4))

        ' Each record is written with DoCommit False and the block is committed once; a failed
        ' commit rolls back and reports failure. A record that fails stops the loop, but the
        ' commit below still runs. Without the lock nothing is written and the result is False.
        If Lock_EventTables() Then
            For Z = 1 To ZL Step SubSize
                If Not Write_History(xdev, Mid(v, Z, SubSize), TT, MM, JJJJ, erg, False) Then
                    vorzeitig = True
                    Exit For
                End If
                If erg Then inserted = inserted + 1
                ' After each record under PRO pass control, 20 denials stop pass control;
                ' otherwise a pending card is re-registered. Setting PassDeniedCntAll to -1000
                ' means 1001 more denials are needed before Check_DallevexDevices runs again.
                If PassControlActive Then
                    If TYP_UM_RDR1 = "32" Then 'PRO
                        If PassDeniedCntX >= 20 Then
                            Stop_PassControl(False)
                        ElseIf AcmUmCard.DeviceIndex > 0 Then
                            MakeAcmUMMELD() : AcmUmCard.DeviceIndex = 0
                        End If
                        If PassControlActive Then
                            If PassDeniedCntAll >= 1 Then Check_DallevexDevices(-1) : PassDeniedCntAll = -1000
                        End If
                    End If
                End If
            Next Z
            If Not Commit() Then
                Rollback()
                vorzeitig = True
            End If
            ' PTG pass control is evaluated once per block, after the commit.
            If PassControlActive Then
                If TYP_UM_RDR1 = "18" Then
                    If PassDeniedCntX >= 20 Then
                        Stop_PassControl(False)
                    Else
                        If PtgUmCard.DeviceIndex > 0 Then MakePtgUMMELD() : PtgUmCard.DeviceIndex = 0
                    End If
                End If
            End If
            Found = ZL \ SubSize
            Get_Events = Not vorzeitig
        End If
    End Function

    ''' <summary>
    ''' Polls all online devices (OnlineStatus -1) for events. The 'W' pass serves devices with
    ''' CheckForMsg bit 0 and the 'V' pass devices with bit 1. Each round sends all requests
    ''' (Get_Events with 1), waits once with Do_WaitData and then collects the answers (Get_Events
    ''' with 2). Rounds repeat while devices deliver full blocks. A device finished for the pass is
    ''' parked at -2 and restored afterwards; devices that fail go to status 0 in modem mode,
    ''' otherwise 1.
    ''' </summary>
    Sub Read_Events_All()

        Dim i As Integer
        Dim Cmd As String
        Dim x1, x2, gefunden As String
        Dim vvv, lineX, erg3 As Boolean
        Dim FoundByLogName, inserted, total_events, Xfound As Integer

        ' At system start or in modem mode, type 16 devices are checked first. The 6 hex digits
        ' read with command 'C' at EEPROM address (3, 136) are reordered pair by pair, so '563412'
        ' gives '123456', and must equal OBJECT_ID6; otherwise the device is taken offline.
        If SystemStart Or ModemProgIsActive Then
            For i = 1 To ActiveDevices
                If xDevice(i).DeviceTyp1.Value = "16" Then
                    If xDevice(i).OnlineStatus = -1 Then
                        domcom.Set_EpromAddr(3, 136)
                        gefunden = ""
                        'BenutzerKennung compare, falls BenützerdatenBank erstellt
                        If Send_DomCom(xDevice(i), "C", -1, 2, gefunden, False) Then
                            'compare
                            x2 = Mid(gefunden, 5, 2) & Mid(gefunden, 3, 2) & Mid(gefunden, 1, 2)
                            If x2 <> OBJECT_ID6 Then 'ausserhalb gültigkeit
                                x1 = LeserNameX(xDevice(i)) & ": " & using1S(lg(175), x2)
                                onlineF.AddToText(x1, 12, False, False)
                                x1 = vbTab & "-> " & lg(176)
                                onlineF.AddToText(x1, 9, False, False)
                                xDevice(i).OnlineStatus = 0
                            End If
                        Else
                            If ModemProgIsActive Then
                                xDevice(i).OnlineStatus = 0
                            Else
                                xDevice(i).OnlineStatus = 1
                            End If
                        End If
                    End If
                End If
            Next
        End If
        SystemStart = False
        Cmd = "W"
check00:
        FoundByLogName = 0 : vvv = False
        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -1 Then

                ' In the 'W' pass, a device with only bit 1 set has nothing to read and is parked
                ' at -2 at once. FoundByLogName keeps the highest index touched, which bounds the
                ' collect loop.
                If Cmd = "W" Then
                    lineX = (xDevice(i).CheckForMsg And 1) > 0
                    If Not lineX Then
                        If (xDevice(i).CheckForMsg And 2) > 0 Then
                            xDevice(i).OnlineStatus = -2
                            FoundByLogName = i
                            xDevice(i).Step1Done = True
                        End If
                    End If
                Else
                    lineX = (xDevice(i).CheckForMsg And 2) > 0
                End If
                If lineX Then
                    If Get_Events(1, xDevice(i), Cmd, Xfound, inserted) Then
                        FoundByLogName = i
                        xDevice(i).Step1Done = True : vvv = True
                        ' IPDeviceIncluded becomes True once any polled device has an IP address.
                        If Not IPDeviceIncluded Then IPDeviceIncluded = CBool(xDevice(i).IP_Adresse <> "")
                    Else
                        If ModemProgIsActive Then
                            xDevice(i).OnlineStatus = 0
                        Else
                            xDevice(i).OnlineStatus = 1
                        End If
                    End If
                End If
            End If

            If CancelProgram Then
                Exit For
            End If
        Next
        If vvv Then Do_WaitData(Cmd, FoundByLogName)

        vvv = False
        For i = 1 To FoundByLogName
            If xDevice(i).OnlineStatus = -1 Then
                If Cmd = "W" Then
                    lineX = (xDevice(i).CheckForMsg And 1) > 0
                Else
                    lineX = (xDevice(i).CheckForMsg And 2) > 0
                End If
                If lineX Then
                    If Get_Events(2, xDevice(i), Cmd, Xfound, inserted) Then
                        ' Eight or more records mean more may be waiting, so another round
                        ' follows. Fewer records mark the device done (-2), except for type 18
                        ' devices, which start another round while they return any record.
                        If Xfound >= 8 Then
                            vvv = True
                        Else
                            If xDevice(i).DeviceTyp1.Value = "18" Then
                                If Xfound = 0 Then
                                    xDevice(i).OnlineStatus = -2
                                Else
                                    vvv = True : erg3 = True
                                End If
                            Else
                                xDevice(i).OnlineStatus = -2
                            End If
                        End If
                    Else
                        If ModemProgIsActive Then
                            xDevice(i).OnlineStatus = 0
                        Else
                            xDevice(i).OnlineStatus = 1
                        End If
                    End If
                End If
            End If
        Next
        ' Another round runs while any device delivered a full block. In modem mode this always
        ' happens; once a type 18 device has started a round, repeats go on only until
        ' total_events reaches 4, which gives three extra rounds.
        If Not CancelProgram Then
            If vvv Then
                If ModemProgIsActive Then GoTo check00
                If erg3 Then
                    total_events = total_events + 1
                    If total_events <> 4 Then
                        GoTo check00
                    End If
                Else
                    GoTo check00
                End If
            End If
        End If

        ' Devices parked at -2 clear the pass's CheckForMsg bit and set LowHighLevelDone bits 0
        ' and 2 ('W') or 1 and 3 ('V'), then return to -1. When bits 0 and 1 are both set after
        ' 'V', LastStatusTime is stamped.
        vvv = False
        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -2 Then
                If Cmd = "W" Then
                    If (xDevice(i).CheckForMsg And 1) > 0 Then xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Xor 1
                    xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 1
                    xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 4
                Else
                    If (xDevice(i).CheckForMsg And 2) > 0 Then xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Xor 2
                    xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 2
                    xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 8
                End If
                xDevice(i).OnlineStatus = -1
                If Cmd = "V" Then
                    If (xDevice(i).LowHighLevelDone And 3) = 3 Then
                        xDevice(i).LastStatusTime = Get_TickCount()
                    End If
                End If
            End If
            If Not vvv Then
                vvv = (xDevice(i).OnlineStatus = -1)
            End If
        Next

        ' After the 'W' pass, the 'V' pass follows if any device is still online.
        If CancelProgram Then Exit Sub
        If Cmd <> "W" Then Exit Sub
        If Not vvv Then Exit Sub
        Cmd = "V"
        GoTo check00

    End Sub

    ''' <summary>
    ''' Appends line s to the daily log file
    ''' AppDir\ELS-Line-Log-&lt;year&gt;\&lt;month&gt;\&lt;day&gt;.TXT. With DisableLogFile set,
    ''' only WriteAnyWay lines are written, and the others still return True. The result is True
    ''' after writing and False with errDesc after an open error. After a print or close error it
    ''' also shows a message and sets CancelProgram.
    ''' </summary>
    Public Function WriteLineLogFile(ByVal s As String, ByRef errDesc As String, ByVal WriteAnyWay As Boolean) As Boolean

        If DisableLogFile = True Then
            'onlyFullLogSoftware
            If Not WriteAnyWay Then Return True
        End If

        Dim Verzeichnis, onlineDate, xdes1, xDt, infoTx, errText As String
        Dim ioErrors, xerr1, freeNr As Integer

        ' The path is cached in OnlineLogXFile and rebuilt only when CheckLogFile is set or the
        ' cache is empty. DateString is 'MM-dd-yyyy', so the year comes from position 7, the month
        ' from 1 and the day from 4.
        If CheckLogFile Or OnlineLogXFile = "" Then
            onlineDate = DateString
            Verzeichnis = "ELS-Line-Log-" & Mid(onlineDate, 7, 4)
            xDt = "\" & Mid(onlineDate, 1, 2)
            xdes1 = "\" & Mid(onlineDate, 4, 2) & ".TXT"
            OnlineLogXFile = AppDir & Verzeichnis & xDt & xdes1
            CheckLogFile = False
        End If
        On Error GoTo out1

loop1:
        freeNr = FreeFile()
        infoTx = FINFO_OPEN

        FileOpen(freeNr, OnlineLogXFile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared, -1)
        infoTx = FINFO_PRINT

        Print(freeNr, s)
        infoTx = FINFO_CLOSE

        FileClose(freeNr)
        Return True

ende1:
        Exit Function

out1:
        ioErrors = Err.Number
        errText = Format2(CStr(ioErrors), Err.Description)

        ' Error 70 at open is retried three times after a one-second pause. Error 76 creates the
        ' year and month folders and retries. A folder that cannot be created ends with False and
        ' leaves errDesc unchanged.
        Select Case ioErrors
            Case 70 'open-error
                If infoTx = FINFO_OPEN Then
                    xerr1 = xerr1 + 1
                    If xerr1 < 4 Then
                        pause(1000)
                        Resume loop1
                    End If
                End If
            Case 76
                If Not (MkDirX(AppDir & Verzeichnis)) Then
                    Resume ende1
                End If
                If Not (MkDirX(AppDir & Verzeichnis & xDt)) Then
                    Resume ende1
                End If

                Resume loop1
        End Select

        If infoTx = FINFO_OPEN Then
            errDesc = using2S(lg(41), errText, OnlineLogXFile)
        Else
            errDesc = lg(145) & ": " & errText & vbCrLf & infoTx & vbCrLf & OnlineLogXFile
            MsgBox1(errDesc, MsgBoxStyle.Critical, "")
            CancelProgram = True
        End If
        Resume ende1

    End Function

End Module
