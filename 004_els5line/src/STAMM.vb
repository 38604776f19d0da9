' Maintains the Stamms master records (transponder type and serial, name, card number, validity
' window, lock flag) and their per-device access rights, and pushes additions, removals and
' blacklist entries to the connected readers. The Check_ routines scan for validity windows or
' temporary rights that have started or ended, update rows with DoCommit False, queue online and
' handheld commands, and commit once at the end. Insert_Stamm, Delete_Stamm and Blacklist_Stamm
' look up a transponder and fill per-device key buffers in DOMCOM1.domcom or MIFARE1 for each
' online device in xDevice (1 to ActiveDevices), then call progdev. After progdev, devices flagged
' in ProgFailed are re-queued through Insert_OnlineCmdFailed. DeviceCount and KeyCount are set
' before Set_DevKeyCntBuf, and Set_DevKeyCntBuf comes before the Set_KeyBuf entries of the same
' device. Smaller helpers read names, card numbers, rights and free record or index numbers,
' building their SQL text by concatenation.
Option Strict Off
Option Explicit On

Module STAMM
    '
    ' Modul STAMM.bas - Stammdaten-Funktionen
    '
    Public Const STAMMTYP_00 As String = "00"

    ''' <summary>
    ''' Decides whether a device with the given DeviceTyp2 code accepts a transponder of type tTyp;
    ''' Delete_Stamm uses it to choose which readers get a delete. A device type not listed in any
    ''' Case returns False, so a new reader type is silently skipped until it is added here. The
    ''' lists largely match the TransponderTyp filters that Prepare_DeviceTransponder builds in SQL,
    ''' so the two should be changed together.
    ''' </summary>
    Private Function Check_DeviceTrspTypOk(ByVal DeviceTyp2 As String, ByVal tTyp As String) As Boolean
        Dim valOk As Boolean = False

        Select Case DeviceTyp2
            Case "11", "12", "13"
                valOk = ((tTyp = STAMMTYP_00) Or (tTyp = "01") Or (tTyp = "02") Or (tTyp = "03"))
            Case "15"
                valOk = ((tTyp = STAMMTYP_00) Or (tTyp = "01"))
            Case "16"
                valOk = (tTyp = "0A")
            Case "18", "3C"
                valOk = ((tTyp = "02") Or (tTyp = "03"))
            Case "22"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        valOk = True
                End Select
            Case "32"
                valOk = ((tTyp = STAMMTYP_00) Or (tTyp = "01") Or (tTyp = "0C"))
            Case "34"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "02", "03", "0C", "2A", "2B"
                        valOk = True
                End Select
            Case "26", "2E", "2F", "36", "3E", "3F"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        valOk = True
                End Select
            Case "47", "48", "28"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        valOk = True
                End Select
            Case "4B", "4F"
                Select Case tTyp
                    Case STAMMTYP_00, "01", "0C", "2A", "2B"
                        valOk = True
                    ' Types 02 and 03 are accepted on these two device types only when
                    ' XXX_PRO_DEISTER is set; otherwise valOk stays False for them.
                    Case "02", "03"
                        valOk = XXX_PRO_DEISTER
                End Select
            Case "50", "53", "58", "5C", "62", "71"
                Select Case tTyp
                    Case "09", "47"
                        valOk = True
                End Select
        End Select

        Check_DeviceTrspTypOk = valOk
    End Function

    ''' <summary>
    ''' Builds the start-of-validity text for a new record from the current system date and time.
    ''' The date and time are packed into one number, passed to one of two PRO_Insert_Gueltig
    ''' encoders, and the five bytes read back from guBytes are formatted into a timestamp string.
    ''' Insert_Stamm_Dummy feeds the result to Convert_DateTime for Gueltig_von.
    ''' </summary>
    Function GU_VON(ByVal IsMFTrsp As Boolean) As String
        Dim guBytes(4) As Byte
        Dim td, tt As String
        Dim xx, xm, xd As String
        Dim tag, mon, jahr, std, min As String
        Dim valDbl As Double

        ' DateString has the layout MM-dd-yyyy and TimeString HH:mm:ss, so the Mid$ offsets below
        ' take fixed character positions from those layouts.
        td = DateString
        tt = TimeString

        ' Going by the offsets, xx receives the first two digits of the year, tag the last two
        ' digits of the year, mon the month and jahr the day of month, whatever the variable names
        ' suggest.
        xx = Mid$(td, 7, 2)
        tag = Mid$(td, 9, 2)
        mon = Mid$(td, 1, 2)
        jahr = Mid$(td, 4, 2)
        std = Mid$(tt, 1, 2)
        min = Mid$(tt, 4, 2)

        ' The digits are concatenated as day, month, two-digit year, hour, minute: for a date
        ' MM-dd-yyyy and time HH:mm the string is ddMMyyHHmm, read as a number by valD.
        valDbl = valD(jahr + mon + tag + std + min)
        ' IsMFTrsp chooses between the domcom5e and the domcom encoder; both write into the same
        ' guBytes array, from which bytes 0 to 4 are read afterwards.
        If (IsMFTrsp) Then
            DOMCOM1.domcom5e.PRO_Insert_Gueltig(valDbl, 0, guBytes)
        Else
            DOMCOM1.domcom.PRO_Insert_Gueltig(valDbl, False, 0, guBytes)
        End If

        ' The text is assembled as xx, then bytes 2, 1 and 0 joined by hyphens, a space, bytes 3
        ' and 4 joined by a colon, and ":00" seconds; each byte is formatted by str0 with width 2.
        xm = str0(guBytes(2), 2)
        xd = str0(guBytes(1), 2)
        GU_VON = xx & xm & "-"
        GU_VON = GU_VON & xd & "-"
        GU_VON = GU_VON & str0(guBytes(0), 2) & " "
        GU_VON = GU_VON & str0(guBytes(3), 2) & ":"
        GU_VON = GU_VON & str0(guBytes(4), 2) & ":00"

    End Function

    ''' <summary>
    ''' End-of-validity text for new records: 31 December, 23:50:59, of the year 25 years after the
    ''' current one, capped at 2099. A current year of 2090 would give 2115, which is cut to 2099.
    ''' </summary>
    Private Function GU_BIS() As String
        Dim GuBisYear As Integer

        ' Mid$(DateString, 7, 4) is the four-digit year of the MM-dd-yyyy system date.
        GuBisYear = valI(Mid$(DateString, 7, 4)) + 25
        If (GuBisYear > 2099) Then
            GuBisYear = 2099
        End If
        GU_BIS = GuBisYear & "-12-31 23:50:59"
    End Function

    ''' <summary>
    ''' True only when the gesperrt column reads exactly "1". A missing record and a failed read
    ''' both give False, so callers test DbError to tell a lookup failure from an unlocked record,
    ''' as Insert_Stamm does.
    ''' </summary>
    Function Check_Stamm_Gesperrt(ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim xName, selStmt, selField, selTable As String

        selTable = "quadalin.Stamms"
        selField = "gesperrt"
        selStmt = "where StammNr=" & StammNr
        xName = Get_Field(selTable, selField, selStmt, DbError)

        Check_Stamm_Gesperrt = (xName = "1")
    End Function


    ''' <summary>
    ''' True when the record exists, is not locked and the current time lies strictly between
    ''' gueltig_von and gueltig_bis. The query selects StammNr itself, so success is tested by
    ''' comparing the returned text with the number asked for; no row or a read error yields False.
    ''' </summary>
    Function Check_Stamm_Gueltig(ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim xName, selStmt, selField, selTable As String

        selTable = "quadalin.Stamms"
        selField = "StammNr"
        selStmt = "where StammNr=" & StammNr & " and gesperrt=0"
        selStmt = selStmt & " and gueltig_von < now(*)"
        selStmt = selStmt & " and gueltig_bis > now(*)"
        xName = Get_Field(selTable, selField, selStmt, DbError)

        Check_Stamm_Gueltig = (xName = CStr(StammNr))
    End Function

    ''' <summary>
    ''' Sets DX_S2=1 on every device with Status=0 that appears in VDevice_Rechte for this record
    ''' with DeviceTyp 11, 12 or 13, in one UPDATE with a nested SELECT. Returns True only when
    ''' SQL_ExecUpdateStatement succeeds; the check routines pass DoCommit False and commit
    ''' themselves.
    ''' </summary>
    Private Function Write_ProgFlag_ELS1(ByVal StammNr As Integer, DoCommit As Boolean) As Boolean
        Dim updStmt, selStmt As String
        Dim DbError As Boolean

        ' using2S fills the # placeholders in order; the finished SELECT is then nested inside the
        ' IN clause of the UPDATE built below.
        selStmt = using2S("select DeviceNr from # where StammNr=#", _
                       "quadalin.VDevice_Rechte", CStr(StammNr))
        selStmt = selStmt & using1S(" and DeviceTyp in (#)", _
                                    "'11','12','13'")

        updStmt = using1S("update # set DX_S2=1 ", _
                          "quadalin.Devices")
        updStmt = updStmt & using1S("where DeviceNr in (#) and Status=0", _
                                    selStmt)

        If (SQL_ExecUpdateStatement(TBL_LESER, "", updStmt, _
                                    100, DbError, "", -1, DoCommit)) Then
            Write_ProgFlag_ELS1 = True
        End If
    End Function

    ''' <summary>
    ''' Activates records whose delayed start (gu_von_aktivieren=1) has arrived. Each flagged record
    ''' still inside its validity window gets its flag cleared with a VALID_CHECK stamp, a GU online
    ''' command, a ZU command for each handheld and the device flag from Write_ProgFlag_ELS1. A
    ''' final bulk update clears the flag on all flagged records whose start has passed, including
    ''' those whose window has already ended and got no command. Everything runs with DoCommit False
    ''' and one Commit at the end, so an early exit leaves this run's updates uncommitted.
    ''' </summary>
    Sub Check_StammGueltigVon()
        Dim MandantNr1, nextIdX, hIdx As Integer
        Dim nextId1 As Integer
        Dim always_gueltig As Boolean
        Dim GueltigSet, ArraySizeOk, EOT As Boolean
        Dim xName, xname1 As String, updFields, selStmt, selStmt1, totStmt As String
        Dim selField, selTable As String, selOrder As String
        Dim cntAll, cntAllX, col As Integer
        Dim selArray(,) As String
        Dim GueltigDurch As String
        Dim DbError As Boolean

        ' The check is skipped only when MultiServerOk and ValidCheckDisabled are both True;
        ' control then reaches the label at the end and nothing is done.
        If (Not (MultiServerOk And ValidCheckDisabled)) Then

            selTable = "quadalin.Stamms"
            selField = "Count(*)"
            ' selStmt matches flagged, unlocked records whose start has passed; xname1 adds the
            ' not-yet-expired condition so the same selection can be counted with and without it.
            selStmt = "where (gu_von_aktivieren=1) and (gesperrt=0) and (gueltig_von < now(*))"
            xname1 = " and (gueltig_bis > now(*))"

            cntAll = Get_Result(selTable, selField, selStmt & xname1, DbError)
            If (DbError) Then GoTo Check_StammGueltigVonErr
            ' No record inside its window: count again without the gueltig_bis condition. If
            ' flagged records exist whose window has already closed, control skips the loop and
            ' goes straight to the bulk update, which only clears their flag.
            If (cntAll = 0) Then
                cntAll = Get_Result(selTable, selField, selStmt, DbError)
                If (DbError) Then GoTo Check_StammGueltigVonErr
                If (cntAll = 0) Then Exit Sub
            Else
                col = 3
                ' Rows and columns are addressed from 1 (row n, column k is selArray(n, k)), so
                ' the array is dimensioned with cntAll rows and col columns and index 0 is not
                ' read.
                ReDim selArray(cntAll, col)

                selField = "StammNr,MandantNr,LetzteAenderung_von"
                selOrder = "order by StammNr"

                ' ReadXRowsXFields fills selArray and reports the rows actually read in cntAllX; a
                ' False return is treated as a failure and the routine leaves without committing.
                EOT = ReadXRowsXFields(selTable, selField, _
                                       selStmt & xname1, selOrder, _
                                       col, cntAll, selArray, _
                                       100, DbError, cntAllX, ArraySizeOk, 0)

                If (Not EOT) Then
                    Erase selArray
                    Exit Sub
                End If

                If (cntAllX = 0) Then
                    Erase selArray
                    Exit Sub
                End If

                ' Clearing gu_von_aktivieren is what keeps a record from being selected again on
                ' the next run; the change stamp names VALID_CHECK as the author.
                updFields = "gu_von_aktivieren=0," & _
                            "LetzteAenderung_am=now(*)," & _
                            "LetzteAenderung_von=" & _
                            AddHk(VALID_CHECK) & " "

                For nextIdX = 1 To cntAllX
                    nextId1 = valI(selArray(nextIdX, 1))
                    MandantNr1 = valI(selArray(nextIdX, 2))

                    selStmt1 = "where StammNr=" & _
                               selArray(nextIdX, 1)
                    totStmt = "update " & selTable & " set " & _
                              updFields & selStmt1
                    ' xName is the journal text passed with the record's MandantNr to
                    ' SQL_ExecUpdateStatement.
                    xName = Get_KartenName50(nextId1) & _
                            " :  " & lg(65)

                    GueltigSet = SQL_ExecUpdateStatement(TBL_STAMMSATZ, xName, _
                                                         totStmt, 0, DbError, _
                                                         VALID_CHECK, _
                                                         MandantNr1, False)
                    If (Not GueltigSet) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' Column 3 is LetzteAenderung_von: a record last changed by VALID_LESER sends
                    ' "GU", any other author "G+". Insert_Stamm has a case for each value, "GU"
                    ' setting AllowEnd and "G+" setting AllowBegin.
                    If (selArray(nextIdX, 3) = VALID_LESER) Then
                        GueltigDurch = "GU"
                    Else
                        GueltigDurch = "G+"
                    End If

                    If (Not Insert_OnlineCmd("GU", -1, 0, _
                             nextId1, GueltigDurch, False)) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' hDevice is read from 1 to HandheldCount; this path passes "0" as the last
                    ' argument, while Check_StammGueltigBis, which locks records, passes "1".
                    For hIdx = 1 To HandheldCount
                        If (Not Write_HandheldCmd("ZU", hDevice(hIdx), 0, _
                                                  nextId1, "0", False)) Then
                            Erase selArray
                            Exit Sub
                        End If
                    Next

                    If (Not Write_ProgFlag_ELS1(nextId1, False)) Then
                        Erase selArray
                        Exit Sub
                    End If

                Next

                Erase selArray

                ' Marks that at least one record was processed, which makes the Commit below
                ' happen even if the bulk update then reports DbError.
                always_gueltig = True
            End If

            ' selStmt carries no gueltig_bis condition, so this clears the flag on every flagged
            ' record whose start has passed, also those already expired; CHECK_ROWNOTFOUND is
            ' passed where the per-record updates pass 0.
            updFields = "gu_von_aktivieren=0 "
            totStmt = "update " & selTable & " set " & _
                      updFields & selStmt
            If (SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", totStmt, _
                                        CHECK_ROWNOTFOUND, DbError, "", _
                                        -1, False)) Then
                ' Without processed records the commit depends on the bulk update finishing
                ' without DbError; with processed records it commits whenever the update call
                ' returned True.
                If (Not always_gueltig) Then
                    always_gueltig = (Not DbError)
                End If
                If (always_gueltig) Then Commit()
            End If

            Exit Sub

        End If

' Reached after a failed count or when the check is disabled; nothing is written or committed on
' this path.
Check_StammGueltigVonErr:
    End Sub


    ''' <summary>
    ''' Locks every unlocked record whose gueltig_bis has passed. Per record it sets gesperrt=1 with
    ''' a VALID_CHECK stamp, queues a GU command with "G-", a ZU command with "1" for each handheld
    ''' and the device flag, and commits once after the loop. A failed or empty count does nothing,
    ''' and a failing step exits before Commit, leaving this run's earlier updates uncommitted.
    ''' </summary>
    Sub Check_StammGueltigBis()
        Dim MandantNr1, nextIdX, hIdx As Integer
        Dim nextId1 As Integer
        Dim GueltigSet, ArraySizeOk, EOT As Boolean
        Dim xName As String, updFields, selStmt, totStmt As String
        Dim selField, selTable As String, selOrder As String
        Dim cntAll, cntAllX, col As Integer
        Dim selArray(,) As String
        Dim DbError As Boolean

        If (Not (MultiServerOk And ValidCheckDisabled)) Then

            selTable = "quadalin.Stamms"
            selField = "Count(*)"
            ' Already locked records never match, so each expired record is handled by exactly one
            ' run.
            selStmt = "where (gesperrt=0) and (gueltig_bis < now(*))"

            cntAll = Get_Result(selTable, selField, selStmt, DbError)

            If (Not (DbError Or (cntAll = 0))) Then

                col = 2
                ReDim selArray(cntAll, col)

                selField = "StammNr,MandantNr"
                selOrder = "order by StammNr"

                EOT = ReadXRowsXFields(selTable, selField, _
                                       selStmt, selOrder, _
                                       col, cntAll, selArray, _
                                       100, DbError, cntAllX, ArraySizeOk, 0)

                If (Not EOT) Then
                    Erase selArray
                    Exit Sub
                End If

                If (cntAllX = 0) Then
                    Erase selArray
                    Exit Sub
                End If

                updFields = "gesperrt=1, " & _
                            "LetzteAenderung_am=now(*), " & _
                            "LetzteAenderung_von=" & _
                            AddHk(VALID_CHECK) & " "

                For nextIdX = 1 To cntAllX
                    nextId1 = valI(selArray(nextIdX, 1))
                    MandantNr1 = valI(selArray(nextIdX, 2))

                    ' The selection text is no longer needed after ReadXRowsXFields, so selStmt is
                    ' reused for each record's WHERE clause.
                    selStmt = "where StammNr=" & selArray(nextIdX, 1)
                    totStmt = "update " & selTable & " set " & _
                              updFields & selStmt
                    ' The journal text passes 1 into lg(66) through using1I; Check_StammGueltigX
                    ' passes 0 to the same text when it unlocks a record.
                    xName = Get_KartenName50(nextId1) & _
                            " :  " & using1I(lg(66), 1)

                    GueltigSet = SQL_ExecUpdateStatement(TBL_STAMMSATZ, xName, _
                                                         totStmt, 0, DbError, _
                                                         VALID_CHECK, _
                                                         MandantNr1, False)
                    If (Not GueltigSet) Then
                        Erase selArray
                        Exit Sub
                    End If

                    If (Not Insert_OnlineCmd("GU", -1, 0, nextId1, "G-", False)) Then
                        Erase selArray
                        Exit Sub
                    End If

                    For hIdx = 1 To HandheldCount
                        If (Not Write_HandheldCmd("ZU", hDevice(hIdx), 0, _
                                                  nextId1, "1", False)) Then
                            Erase selArray
                            Exit Sub
                        End If
                    Next

                    If (Not Write_ProgFlag_ELS1(nextId1, False)) Then
                        Erase selArray
                        Exit Sub
                    End If

                Next

                Erase selArray
                Commit()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies pending extra validity windows from Stamm_GueltigX to locked, expired records, only
    ''' when FENVOLIO_VERSION is set. For each such record the earliest window is copied into
    ''' Gueltig_von/Gueltig_bis if it starts fewer than two calendar months ahead, the record is
    ''' unlocked with gu_von_aktivieren=1 and a GU command is queued. Expired windows are then
    ''' deleted from Stamm_GueltigX. Unlike the other check routines, failures here call Rollback
    ''' explicitly.
    ''' </summary>
    Sub Check_StammGueltigX()
        Dim selArray(,) As String
        Dim StammNr1() As Integer
        Dim nextIdX As Integer
        Dim EOT, GueltigSet, ArraySizeOk As Boolean
        Dim GueltigVon As Date
        Dim updFields, selStmt, totStmt As String
        Dim selField, selTable As String, selOrder As String
        Dim cntAll, cntAllX, col As Integer
        Dim GueltigXVon, GueltigXBis As String
        Dim Mandant1 As Integer
        Dim DbError As Boolean

        If (Not (MultiServerOk And ValidCheckDisabled)) Then

            If (FENVOLIO_VERSION) Then

                selTable = "quadalin.VStamms_GueltigX"
                selField = "count(StammNr)"
                ' Candidates are locked records past their own validity that still have an extra
                ' window not yet ended; transponder type FF is excluded.
                selStmt = "where gesperrt=1 and StammGueltigBis < now(*) and GueltigXBis > now(*) and not (TransponderTyp='FF')"

                cntAll = Get_Result(selTable, selField, selStmt, DbError)
                If (DbError) Then Exit Sub

                ' With no candidates the routine only checks for expired windows; if there are
                ' some it falls through to the delete and commit below, otherwise it returns.
                If (cntAll = 0) Then
                    selTable = "quadalin.Stamm_GueltigX"
                    selStmt = "where Gueltig_bis < now(*)"

                    cntAll = Get_Result(selTable, selField, selStmt, DbError)
                    If (DbError Or (cntAll = 0)) Then Exit Sub
                Else
                    col = 4
                    ReDim selArray(cntAll, col)

                    selField = "StammNr,GueltigXVon,GueltigXBis,MandantNr"
                    ' Sorting by StammNr and then GueltigXVon keeps all windows of one record
                    ' together with the earliest first, which the duplicate check below depends
                    ' on.
                    selOrder = "order by StammNr,GueltigXVon"
                    EOT = ReadXRowsXFields(selTable, selField, _
                                           selStmt, selOrder, _
                                           col, cntAll, selArray, _
                                           100, DbError, cntAllX, ArraySizeOk, 0)

                    If (Not EOT) Then
                        Erase selArray
                        Exit Sub
                    End If

                    If (cntAllX = 0) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' StammNr1 remembers which record numbers were already met, stored at the row
                    ' index where each first appeared; slots after the current row are still 0.
                    ReDim StammNr1(cntAllX)

                    Dim sameStammNr As Boolean
                    Dim nextIdX_1 As Integer
                    Dim xname2 As String
                    Dim xname3 As String
                    Dim StammNr2 As Integer

                    ' nextIdX_1 is the row index of the most recently stored record and the start
                    ' of the duplicate scan.
                    nextIdX_1 = 1

                    selTable = "quadalin.Stamms"
                    updFields = "gesperrt=0, " & _
                        "Gueltig_von='#', " & _
                        "Gueltig_bis='#',gu_von_aktivieren=1,"
                    updFields = updFields & _
                        "LetzteAenderung_am=now(*), " & _
                        "LetzteAenderung_von='" & _
                        VALID_CHECK & "' "

                    For nextIdX = 1 To cntAllX
                        StammNr2 = valI(selArray(nextIdX, 1))

                        sameStammNr = False
                        ' Since rows are sorted by StammNr, a repeat of the current record is
                        ' found at nextIdX_1. Example: record numbers 5, 5, 7 in rows 1 to 3; row
                        ' 1 stores 5 and sets nextIdX_1 to 1, row 2 finds 5 at index 1 and is
                        ' skipped, row 3 finds no 7 and is stored. Only the earliest window of
                        ' each record is considered.
                        If (nextIdX > 1) Then
                            For idx1 As Integer = nextIdX_1 To cntAllX
                                If (StammNr1(idx1) = StammNr2) Then
                                    sameStammNr = True
                                    Exit For
                                End If
                            Next
                        End If

                        ' A record is marked as seen even when its earliest window is too far
                        ' ahead to apply, so its later windows are not used on this run either.
                        If (Not sameStammNr) Then
                            StammNr1(nextIdX) = StammNr2
                            nextIdX_1 = nextIdX

                            ' Only the first 10 characters of GueltigXVon are parsed with CDate,
                            ' so the column text must start with a date CDate accepts; the month
                            ' test below uses that date.
                            GueltigVon = CDate(Left$(selArray(nextIdX, 2), 10))

                            ' DateDiff with DateInterval.Month counts month boundaries crossed,
                            ' not elapsed days: a start in the next calendar month gives 1 and is
                            ' applied, a start two boundaries ahead gives 2 and waits for a later
                            ' run, and a start already past gives 0 or less and is applied.
                            If (DateDiff(DateInterval.Month, _
                                Now(), GueltigVon) < 2) Then

                                ' The first 19 characters of each timestamp fill the two #
                                ' placeholders in updFields through using2S, start first, then
                                ' end.
                                GueltigXVon = Left$(selArray(nextIdX, 2), 19)
                                GueltigXBis = Left$(selArray(nextIdX, 3), 19)
                                Mandant1 = valI(selArray(nextIdX, 4))

                                selStmt = "where StammNr=" & selArray(nextIdX, 1)
                                totStmt = "update " & selTable & " set " & _
                                            using2S(updFields, GueltigXVon, GueltigXBis) & selStmt

                                xname2 = Get_KartenName50(StammNr2) & _
                                            " :  " & using1I(lg(66), 0)
                                xname3 = AddByComma(xname2, using1S(lg(275), _
                                                         DateTimeDbToGr(GueltigXVon, False)))
                                xname3 = AddByComma(xname3, using1S(lg(276), _
                                                         DateTimeDbToGr(GueltigXBis, False)))

                                ' The first failing update or command rolls back every change of
                                ' this run and stops; nothing is committed.
                                If (SQL_ExecUpdateStatement(TBL_STAMMSATZ, xname3, _
                                                            totStmt, 0, DbError, _
                                                            VALID_CHECK, _
                                                            Mandant1, False) = False) Then
                                    Erase StammNr1
                                    Erase selArray
                                    Rollback()
                                    Exit Sub
                                End If

                                If (Insert_OnlineCmd("GU", -1, 0, _
                                    StammNr2, "GU", False) = False) Then
                                    Erase StammNr1
                                    Erase selArray
                                    Rollback()
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                    Erase StammNr1
                    Erase selArray

                    ' GueltigSet forces the final Commit once the loop has finished, regardless of
                    ' the DbError left by the delete.
                    GueltigSet = True
                End If

                selTable = "quadalin.Stamm_GueltigX"
                ' The leading space is needed because selStmt is appended directly after the table
                ' name.
                selStmt = " where Gueltig_bis < now(*)"

                totStmt = "delete from " & selTable & selStmt

                ' The delete of expired windows runs in both branches; a False return rolls back,
                ' including the unlocks made above.
                If (SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", _
                                            totStmt, CHECK_ROWNOTFOUND, DbError, _
                                            "", -1, False) = False) Then
                    Rollback()
                    Exit Sub
                End If

                ' Without processed records the commit happens only when the delete left DbError
                ' False.
                If (Not GueltigSet) Then
                    GueltigSet = (Not DbError)
                End If

                If (GueltigSet) Then
                    Commit()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Activates temporary access rights whose start time has come. Each selected row of
    ''' VDevice_TempRechte is flagged, belongs to an unlocked record inside its validity window and
    ''' lies inside its own temporary window. For it the zone is written into Device_Rechte, the
    ''' flag on the Device_TempRechte row is cleared by LfdNr, the record is stamped, and ZU
    ''' commands are queued for the device line and each handheld. A final bulk update clears the
    ''' flag on rows whose window has already ended, and one Commit closes the run.
    ''' </summary>
    Sub Check_StammTempRechteVon()
        Dim StammNr1, LineNr1, DeviceNr1, ZeitzonenNr1, nextIdX, hIdx As Integer
        Dim LfdNr1 As Integer
        Dim DeviceMndt1 As Integer
        Dim always_gueltig As Boolean
        Dim ArraySizeOk, EOT As Boolean
        Dim xname1 As String, updFields, selStmt, totStmt As String
        Dim selField, selTable As String, selOrder As String
        Dim cntAll, cntAllX, col As Integer
        Dim selArray(,) As String
        Dim DbError As Boolean

        If (Not (MultiServerOk And ValidCheckDisabled)) Then

            selTable = "quadalin.VDevice_TempRechte"
            selField = "Count(*)"
            selStmt = "where (TempGuVonAktivieren=1) and (gesperrt=0)"
            selStmt = selStmt & " and (StammGueltigVon < now(*)) and (StammGueltigBis > now(*))"
            selStmt = selStmt & " and (TempGueltigVon < now(*))"
            xname1 = " and (TempGueltigBis > now(*))"

            cntAll = Get_Result(selTable, selField, _
                                selStmt & xname1, DbError)
            If (DbError) Then GoTo Check_StammTempRechteVonErr

            ' No row inside its window: recount without the TempGueltigBis condition; a non-zero
            ' result falls through to the bulk update that clears flags on expired windows, with
            ' no rights written.
            If (cntAll = 0) Then
                cntAll = Get_Result(selTable, selField, selStmt, DbError)
                If (DbError) Then GoTo Check_StammTempRechteVonErr
                If (cntAll = 0) Then Exit Sub
            Else
                col = 6
                ReDim selArray(cntAll, col)

                selField = "LfdNr,StammNr,LineNr," & _
                           "DeviceNr,ZeitzonenNr,DeviceMandantNr"
                selOrder = "order by StammNr,DeviceNr"

                EOT = ReadXRowsXFields(selTable, selField, _
                                       selStmt & xname1, selOrder, _
                                       col, cntAll, selArray, _
                                       100, DbError, cntAllX, ArraySizeOk, 0)

                If (Not EOT) Then
                    Erase selArray
                    Exit Sub
                End If

                If (cntAllX = 0) Then
                    Erase selArray
                    Exit Sub
                End If

                selTable = "quadalin.Device_TempRechte"

                updFields = "gu_von_aktivieren=0," & _
                          "LetzteAenderung_am=now(*)," & _
                          "LetzteAenderung_von=" & _
                          AddHk(VALID_CHECK) & " "

                For nextIdX = 1 To cntAllX
                    LfdNr1 = valI(selArray(nextIdX, 1))
                    StammNr1 = valI(selArray(nextIdX, 2))
                    LineNr1 = valI(selArray(nextIdX, 3))
                    DeviceNr1 = valI(selArray(nextIdX, 4))
                    ZeitzonenNr1 = valI(selArray(nextIdX, 5))
                    DeviceMndt1 = valI(selArray(nextIdX, 6))

                    ' Insert_Device_Rechte updates the zone when a right for this pair already
                    ' exists, so an existing right on the device is replaced by the temporary
                    ' zone.
                    If (Insert_Device_Rechte(StammNr1, DeviceNr1, _
                                        ZeitzonenNr1, VALID_CHECK, _
                                        DeviceMndt1, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' The per-row update goes to the Device_TempRechte table itself, keyed by the
                    ' LfdNr read from the view.
                    selStmt = "where LfdNr=" & _
                                LfdNr1
                    totStmt = "update " & selTable & " set " & _
                               updFields & selStmt

                    ' Empty table and name arguments: this update is passed no journal table or
                    ' text, unlike the Stamms updates.
                    If (SQL_ExecUpdateStatement("", "", totStmt, _
                                                0, DbError, "", _
                                                -1, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    If (Update_StammAenderung(StammNr1, VALID_CHECK, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' The ZU command carries the same line, device and zone that were just written
                    ' into Device_Rechte.
                    If (Insert_OnlineCmd("ZU", LineNr1, DeviceNr1, StammNr1, _
                                         ZeitzonenNr1, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    For hIdx = 1 To HandheldCount
                        If (Write_HandheldCmd("ZU", hDevice(hIdx), DeviceNr1, _
                                            StammNr1, ZeitzonenNr1, False) = False) Then
                            Erase selArray
                            Exit Sub
                        End If
                    Next

                Next

                Erase selArray

                ' Marks that rows were processed, which forces the Commit below even if the bulk
                ' update reports DbError.
                always_gueltig = True
            End If

            ' Clears the flag on rows whose Gueltig_bis has passed; this runs whether or not any
            ' row was activated, which is how expired windows stop being counted on later runs.
            selTable = "quadalin.Device_TempRechte"
            updFields = "gu_von_aktivieren=0 "
            selStmt = "where (gu_von_aktivieren=1) and (Gueltig_bis < now(*))"
            totStmt = "update " & selTable & " set " & _
                      updFields & selStmt


            If (SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", totStmt, _
                                        CHECK_ROWNOTFOUND, DbError, "", _
                                        -1, False) = False) Then
                ' Erase accepts an array variable that was never dimensioned, so this exit works
                ' from both branches.
                Erase selArray
                Exit Sub
            End If

            If (Not always_gueltig) Then
                always_gueltig = (Not DbError)
            End If
            If (always_gueltig) Then Commit()


            Exit Sub

        End If

Check_StammTempRechteVonErr:

    End Sub


    ''' <summary>
    ''' Ends temporary rights whose window has closed. Each flagged, unlocked row past
    ''' TempGueltigBis is checked against the record's validity. For a valid record with a right on
    ''' the device, the previous zone read as oldZeitzonenNr is restored: 0 deletes the right, any
    ''' other value is written back. Rows for an invalid record or with no right left get
    ''' gu_bis_deaktivieren=2 and no command; restored rows get 0, a change stamp and ZU commands.
    ''' One Commit follows the loop, and any failure exits before it.
    ''' </summary>
    Sub Check_StammTempRechteBis()
        Dim StammNr1, nextIdX, LineNr1, hIdx As Integer
        Dim DeviceNr1 As Integer
        Dim LfdNr1 As Integer
        Dim DeviceMndt1 As Integer
        Dim ArraySizeOk, EOT As Boolean
        Dim updFields, selStmt, updFields1, totStmt As String
        Dim selField, selTable As String, selOrder As String
        Dim cntAll, cntAllX, oldZeitzonenNr, ZeitzonenNr1, col As Integer
        Dim stammGueltig As Boolean
        Dim selArray(,) As String
        Dim DbError As Boolean

        If (Not (MultiServerOk And ValidCheckDisabled)) Then

            selTable = "quadalin.VDevice_TempRechte"
            selField = "Count(*)"
            selStmt = "where (TempGuBisDeaktivieren=1) and (gesperrt=0) and (TempGueltigBis < now(*))"

            cntAll = Get_Result(selTable, selField, selStmt, DbError)
            If (DbError Or (cntAll = 0)) Then Exit Sub

            col = 6
            ReDim selArray(cntAll, col)

            selField = "LfdNr,StammNr,LineNr," & _
                       "DeviceNr,ZeitzonenNrZuvor,DeviceMandantNr"
            selOrder = "order by StammNr,DeviceNr"

            EOT = ReadXRowsXFields(selTable, selField, _
                                   selStmt, selOrder, _
                                   col, cntAll, selArray, _
                                   100, DbError, cntAllX, ArraySizeOk, 0)

            If (Not EOT) Then
                Erase selArray
                Exit Sub
            End If

            If (cntAllX = 0) Then
                Erase selArray
                Exit Sub
            End If

            selTable = "quadalin.Device_TempRechte"

            updFields = "gu_bis_deaktivieren=0, " & _
                        "LetzteAenderung_am=now(*), " & _
                        "LetzteAenderung_von=" & _
                        AddHk(VALID_CHECK) & " "

            updFields1 = "gu_bis_deaktivieren=2 "

            For nextIdX = 1 To cntAllX
                LfdNr1 = valI(selArray(nextIdX, 1))
                StammNr1 = valI(selArray(nextIdX, 2))
                LineNr1 = valI(selArray(nextIdX, 3))
                DeviceNr1 = valI(selArray(nextIdX, 4))
                oldZeitzonenNr = valI(selArray(nextIdX, 5))
                DeviceMndt1 = valI(selArray(nextIdX, 6))

                ' A failed validity lookup ends the run without Commit.
                stammGueltig = Check_Stamm_Gueltig(StammNr1, DbError)
                If (DbError) Then
                    Erase selArray
                    Exit Sub
                End If

                If (stammGueltig) Then
                    If (Get_Device_Rechte(StammNr1, DeviceNr1, _
                        ZeitzonenNr1) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    ' No right on the device any more: nothing is restored, and the row is marked
                    ' with 2 below.
                    If (ZeitzonenNr1 = -1) Then
                        If (DebugOn) Then
                            oldZeitzonenNr = 0
                        End If
                    ElseIf (oldZeitzonenNr = 0) Then

                        If (Delete_Device_Rechte(StammNr1, DeviceNr1, _
                                                 VALID_CHECK, _
                                                 DeviceMndt1, False) = False) Then
                            Erase selArray
                            Exit Sub
                        End If
                    ElseIf (Insert_Device_Rechte(StammNr1, DeviceNr1, _
                                        oldZeitzonenNr, VALID_CHECK, _
                                        DeviceMndt1, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                Else
                    ' An invalid record is handled like a missing right: -1 selects the
                    ' gu_bis_deaktivieren=2 update and suppresses all commands.
                    ZeitzonenNr1 = -1
                End If

                selStmt = "where LfdNr=" & _
                            LfdNr1

                If (ZeitzonenNr1 = -1) Then
                    totStmt = "update " & selTable & " set " & _
                               updFields1 & selStmt
                Else
                    totStmt = "update " & selTable & " set " & _
                               updFields & selStmt
                End If


                If (SQL_ExecUpdateStatement("", "", totStmt, _
                                            0, DbError, "", _
                                            -1, False) = False) Then
                    Erase selArray
                    Exit Sub
                End If

                ' The commands carry oldZeitzonenNr, so a deleted right is announced with zone 0.
                If (ZeitzonenNr1 <> -1) Then

                    If (Update_StammAenderung(StammNr1, VALID_CHECK, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    If (Insert_OnlineCmd("ZU", LineNr1, DeviceNr1, StammNr1, _
                                         oldZeitzonenNr, False) = False) Then
                        Erase selArray
                        Exit Sub
                    End If

                    For hIdx = 1 To HandheldCount
                        If (Write_HandheldCmd("ZU", hDevice(hIdx), DeviceNr1, _
                                             StammNr1, oldZeitzonenNr, False) = False) Then
                            Erase selArray
                            Exit Sub
                        End If
                    Next

                End If

            Next

            Erase selArray

            Commit()
        End If

    End Sub

    ''' <summary>
    ''' Deletes access rights and then the group assignments tied to them. StammNr = -1 deletes
    ''' every right of the device, any other value only that record-device pair. Group numbers are
    ''' then collected from the group assignment view filtered with the same WHERE clause, and the
    ''' matching Gruppen_Zuordnung rows are deleted. Returns True only when every step succeeds; the
    ''' first failing step ends the function with False.
    ''' </summary>
    Function Delete_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                  ByVal uid As String, ByVal MandantNr As Integer, _
                                  ByVal DoCommit As Boolean) As Boolean
        Dim selStmt, updStmt, xName, selTable As String
        Dim DbError As Boolean

        selTable = "quadalin.Device_Rechte"

        If (StammNr = -1) Then
            selStmt = using1I("where DeviceNr=#", DeviceNr)
            xName = DEVICE1.Get_LeserName50(DeviceNr) & " " & lg(67)
        Else
            selStmt = using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
            xName = Get_KartenName50(StammNr) & " - " & DEVICE1.Get_LeserName50(DeviceNr)
        End If
        updStmt = using2S("DELETE FROM # #", selTable, selStmt)

        If (SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, xName, _
                    updStmt, 100, DbError, uid, _
                                    MandantNr, DoCommit)) Then

            ' USE_AREA_ZUO chooses between two views; both are filtered with the Device_Rechte
            ' WHERE clause, so both must have StammNr and DeviceNr columns.
            If (USE_AREA_ZUO) Then
                selTable = "quadalin.VStamms_BE_GpZuordnung"
            Else
                selTable = "quadalin.VStamms_GpZuordnung"
            End If

            ' selStmt becomes "where GruppenNr in (select GruppenNr from <view> where ...)",
            ' applied to Gruppen_Zuordnung to collect the distinct group numbers.
            selStmt = "select GruppenNr from " & selTable & " " & selStmt
            selStmt = "where GruppenNr in (" & selStmt & ")"

            selTable = "quadalin.Gruppen_Zuordnung"

            Dim ListField, GruppenNr As String
            Dim dbErr As Boolean

            ' With USE_MSSQL or USE_FBSQL the numbers are read with Get_FieldList; otherwise the
            ' SQL list() aggregate returns them as one text. The result is placed inside IN (...)
            ' below, so it has to be a comma-separated list.
            If (USE_MSSQL Or USE_FBSQL) Then
                ListField = "distinct GruppenNr"
                GruppenNr = Get_FieldList(selTable, ListField, _
                                               selStmt, dbErr, False)
            Else
                ListField = "list(distinct GruppenNr)"
                GruppenNr = Get_Field(selTable, ListField, _
                                               selStmt, dbErr)
            End If

            ' A failed group lookup returns False although the rights delete has already been
            ' issued; with DoCommit False that delete stays uncommitted for the caller to handle.
            If (dbErr) Then
                Exit Function
            End If

            ' An empty list means there are no groups to clean up, and the function still returns
            ' True.
            If (GruppenNr <> "") Then
                selStmt = "where GruppenNr in (" & GruppenNr & ")"
                ' With StammNr = -1 the assignments of all records in those groups are deleted;
                ' otherwise only this record's assignments.
                If (StammNr <> -1) Then selStmt = selStmt & " and StammNr=" & StammNr
                xName = Get_KartenName50(StammNr) & " - " & lg(265) & ": " & GruppenNr
                updStmt = using2S("DELETE FROM # #", selTable, selStmt)

                If (SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, xName, _
                            updStmt, 100, DbError, uid, _
                                    MandantNr, DoCommit) = False) Then
                    Exit Function
                End If

            End If

            Delete_Device_Rechte = True
        End If

    End Function


    ''' <summary>
    ''' Looks up the combined type and serial text in Stamm_Blacklist. Returns True when the count
    ''' succeeded and then sets IsBlacklisted to whether any row matched; on DbError it returns
    ''' False and IsBlacklisted keeps the caller's value, which is why Insert_Stamm resets it before
    ''' calling.
    ''' </summary>
    Private Function Get_Stamm_Blacklisted(ByVal tTypSNr As String, _
                                           ByRef IsBlacklisted As Boolean) As Boolean
        Dim cnt As Integer, selStmt As String, DbError As Boolean

        selStmt = "where TransponderTypSNr=" & AddHk(tTypSNr)

        cnt = Get_Count("quadalin.Stamm_Blacklist", selStmt, _
                  0, DbError)

        If (Not (DbError)) Then
            IsBlacklisted = (cnt <> 0)
            Get_Stamm_Blacklisted = True
        End If

    End Function


    ''' <summary>
    ''' Pushes a blacklist add or remove for a "0C" transponder to the readers, only in
    ''' PRO_TRSMODE_INTELLIGENT. StammNr1 = 0 means an add (progdev code "V°"), any other value a
    ''' remove ("U°"). cmdpara holds the type in characters 1-2, the 8-character serial in 3-10 and
    ''' an optional message from 11 on. DeviceNr = 0 addresses all active devices, any other value
    ''' one device; after buffering, progdev runs once and devices flagged in ProgFailed get the
    ''' command re-queued.
    ''' </summary>
    Sub Blacklist_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                        ByVal StammNr1 As Integer, ByVal cmdpara As String)

        If (Not (PRO_TRSMODE_INTELLIGENT)) Then Exit Sub

        Dim tTyp1 As String, tSNr1 As String, LogMsg As String
        Dim ReturnCode As Boolean, DeviceTyp As String
        Dim DbError As Boolean, tMsg As String
        Dim MakeAktion As Boolean
        Dim Stamm_Name As String
        Dim selStmt1, selField1, selTable1 As String
        Dim StammNr As Integer
        Dim ZeitzonenNr As Integer
        Dim DeviceIdx As Integer
        Dim isExtParticipation As Boolean

        MakeAktion = (StammNr1 = 0)

        tTyp1 = Mid$(cmdpara, 1, 2)

        ' Only type "0C" is handled; any other type returns without logging or sending.
        If (tTyp1 = "0C") Then
            tSNr1 = Mid$(cmdpara, 3, 8)
            tMsg = Mid$(cmdpara, 11)

            DeviceTyp = tTyp1 & tSNr1

            LogMsg = tTyp1 & "." & tSNr1
            If (tMsg <> "") Then
                LogMsg = LogMsg & " " & AddHdLR(tMsg)
            End If

            selTable1 = "quadalin.Stamms"
            selField1 = "StammNr"
            selStmt1 = "where TransponderTyp=" & AddHk(tTyp1) & _
                        " and TransponderSNr=" & AddHk(tSNr1)

            ' StammNr is the record that currently owns this transponder, 0 when none does; the
            ' log label then falls back to lg(312) with type and serial.
            StammNr = Get_Result(selTable1, selField1, _
                                   selStmt1, DbError)
            If (DbError) Then
                Exit Sub
            ElseIf (StammNr > 0) Then
                Stamm_Name = Get_KartenName50(StammNr)
            Else
                Stamm_Name = lg(312) & ": " & LogMsg
            End If

            ' Counts are set before any Set_DevKeyCntBuf call; MaxI keeps DeviceCount at least 1
            ' even when ActiveDevices is 0, and each device gets one key.
            DOMCOM1.domcom.DeviceCount = MaxI(ActiveDevices, 1)
            DOMCOM1.domcom.KeyCount = 1

            MIFARE1.DeviceCount = MaxI(ActiveDevices, 1)
            MIFARE1.KeyCount = 1

            ' ExtensionParticipation is read with StammNr, which can be 0 when no record owns the
            ' transponder; only a result of 1 counts as True.
            selField1 = "ExtensionParticipation"
            selStmt1 = "where StammNr=" & StammNr
            isExtParticipation = (Get_Result(selTable1, selField1, selStmt1, _
                                        DbError) = 1)

            Dim editp As String
            Dim SetProgDev, progFlagSet As Boolean
            Dim Lesername As String
            Dim DeviceTypX1 As String

            If (DeviceNr = 0) Then

                If (MakeAktion) Then
                    editp = " [+]  "
                Else
                    editp = " [--]  "
                End If
                LogMsg = Stamm_Name & " - " & _
                         lg(313) & editp & _
                         AddHdLR(lg(314))
                onlineF.AddToText(LogMsg, 9, False, False)

                For DeviceIdx = 1 To ActiveDevices
                    DeviceTypX1 = xDevice(DeviceIdx).DeviceTyp1.Value

                    ' DeviceTyp1 decides the buffer: 22, 36, 47, 4B and 4F get the key in
                    ' DOMCOM1.domcom; 26, 48 and 28 get it in MIFARE1, with the serial padded by
                    ' six zeros and extra data from Set_KeyBuf_EXT; other types are not touched.
                    Select Case DeviceTypX1
                        Case "22", "36", "47", "4B", "4F"
                            SetProgDev = SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, _
                                                          xDevice(DeviceIdx).OnlineStatus)
                            If (SetProgDev) Then
                                progFlagSet = True
                                DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceIdx, 1)
                                DOMCOM1.domcom.Set_KeyBuf(DeviceIdx, 1, _
                                                          valHexStrB(tTyp1), valHexStrI(tSNr1), 0)
                            Else
                                Lesername = LeserNameX(xDevice(DeviceIdx))
                                If (Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, Lesername)) Then
                                    Call Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, _
                                                                StammNr1, cmdpara)
                                End If
                            End If
                        Case "26", "48", "28"
                            SetProgDev = SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, _
                                                          xDevice(DeviceIdx).OnlineStatus)
                            If (SetProgDev) Then
                                progFlagSet = True
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdx, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdx, 1, _
                                                    valHexStrB(tTyp1), MIFARE1.valHexStrL(tSNr1 & "000000"), 0)
                                MIFARE1.Set_KeyBuf_EXT(DeviceIdx, 1, 0, 101002345.0#, 101002350.0#, 0, 0, isExtParticipation)
                            Else
                                Lesername = LeserNameX(xDevice(DeviceIdx))
                                If (Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, Lesername)) Then
                                    Call Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, _
                                                                StammNr1, cmdpara)
                                End If
                            End If
                        ' For 2E and 2F an add is always sent, a remove only when no record owns
                        ' the transponder or the owner has no right on this device (ZeitzonenNr <
                        ' 0); these types always pass True as the last Set_KeyBuf_EXT argument.
                        Case "2E", "2F"
                            ReturnCode = MakeAktion
                            If (Not ReturnCode) Then
                                If (StammNr = 0) Then
                                    ReturnCode = True
                                Else
                                    ' A failed rights lookup ends the whole sub, so keys already
                                    ' buffered for earlier devices are not sent by progdev.
                                    If (Not Get_Device_Rechte(StammNr, xDevice(DeviceIdx).DeviceNr, ZeitzonenNr)) Then
                                        Exit Sub
                                    End If
                                    If (ZeitzonenNr < 0) Then
                                        ReturnCode = True
                                    End If
                                End If
                            End If

                            If (ReturnCode) Then
                                SetProgDev = SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, _
                                                              xDevice(DeviceIdx).OnlineStatus)
                                If (SetProgDev) Then
                                    progFlagSet = True
                                    MIFARE1.Set_DevKeyCntBuf(DeviceIdx, 1)
                                    MIFARE1.Set_KeyBuf(DeviceIdx, 1, _
                                                        valHexStrB(tTyp1), MIFARE1.valHexStrL(tSNr1 & "000000"), 0)
                                    MIFARE1.Set_KeyBuf_EXT(DeviceIdx, 1, 0, 101002345.0#, 101002350.0#, 0, 0, True)
                                Else
                                    Lesername = LeserNameX(xDevice(DeviceIdx))
                                    If (Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, Lesername)) Then
                                        Call Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, _
                                                                    StammNr1, cmdpara)
                                    End If
                                End If
                            End If
                    End Select
                Next

            Else
                ' A result of 0 is handled as a device without an entry in xDevice: the message is
                ' logged and, when Display_NotOnline returns True, the command is queued as failed
                ' with index 0.
                DeviceIdx = Get_DeviceIndex(DeviceNr)
                If (DeviceIdx = 0) Then
                    Lesername = DEVICE1.Get_LeserName50(DeviceNr)
                    If (MakeAktion) Then
                        editp = " [+]  "
                    Else
                        editp = " [--]  "
                    End If
                    LogMsg = Stamm_Name & " - " & Lesername & " - " & _
                             lg(313) & editp & _
                             AddHdLR(lg(315))
                    onlineF.AddToText(LogMsg, 9, False, False)
                    Lesername = DEVICE1.Get_LeserName(DeviceNr)
                    If (Display_NotOnline(Get_DeviceTyp(DeviceNr, DbError), Lesername)) Then
                        Call Insert_OnlineCmdFailed(0, cmd, DeviceNr, _
                                                    StammNr1, cmdpara)
                    End If
                Else
                    Lesername = LeserNameX50(xDevice(DeviceIdx))
                    If (MakeAktion) Then
                        editp = " [+]  "
                    Else
                        editp = " [--]  "
                    End If
                    LogMsg = Stamm_Name & " - " & Lesername & " - " & _
                                 lg(313) & editp & _
                                 AddHdLR(lg(315))
                    onlineF.AddToText(LogMsg, 9, False, False)
                    DeviceTypX1 = xDevice(DeviceIdx).DeviceTyp1.Value

                    ' For a single device only the DOMCOM1.domcom and MIFARE1 groups are handled;
                    ' 2E and 2F devices get no buffer on this path.
                    Select Case DeviceTypX1
                        Case "22", "36", "47", "4B", "4F"
                            SetProgDev = SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, _
                                                              xDevice(DeviceIdx).OnlineStatus)
                            If (SetProgDev) Then
                                progFlagSet = True
                                DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceIdx, 1)
                                DOMCOM1.domcom.Set_KeyBuf(DeviceIdx, 1, _
                                                          valHexStrB(tTyp1), valHexStrI(tSNr1), 0)
                            Else
                                Lesername = LeserNameX(xDevice(DeviceIdx))
                                If (Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, Lesername)) Then
                                    Call Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, StammNr1, cmdpara)
                                End If
                            End If
                        Case "26", "48", "28"
                            SetProgDev = SetOnlineProgDev(xDevice(DeviceIdx).DeviceTyp1.Value, _
                                                                  xDevice(DeviceIdx).OnlineStatus)
                            If (SetProgDev) Then
                                progFlagSet = True
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdx, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdx, 1, _
                                                    valHexStrB(tTyp1), MIFARE1.valHexStrL(tSNr1 & "000000"), 0)
                                MIFARE1.Set_KeyBuf_EXT(DeviceIdx, 1, 0, 101002345.0#, 101002350.0#, 0, 0, isExtParticipation)
                            Else
                                Lesername = LeserNameX(xDevice(DeviceIdx))
                                If (Display_NotOnline(xDevice(DeviceIdx).DeviceTyp1.Value, Lesername)) Then
                                    Call Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, StammNr1, cmdpara)
                                End If
                            End If
                    End Select
                End If
            End If

            ' progFlagSet is True only when at least one device was online and received a key.
            If (progFlagSet) Then

                If (MakeAktion) Then
                    progdev(1, "V°", -1)
                Else
                    progdev(1, "U°", -1)
                End If

                ' A False result from Insert_OnlineCmdFailed stops re-queueing for the remaining
                ' devices.
                For DeviceIdx = 1 To ActiveDevices
                    If (ProgFailed(DeviceIdx)) Then
                        If (Not (Insert_OnlineCmdFailed(DeviceIdx, cmd, xDevice(DeviceIdx).DeviceNr, StammNr1, cmdpara))) Then Exit For
                    End If
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Index-mode delete on one device: instead of the transponder's serial the device gets key
    ''' type &amp;HFF with the record's index, sent at once through Send_DomCom with command "Z".
    ''' Returns True only when that send failed and the command was queued; every early exit and a
    ''' successful send return False, and Delete_Stamm then also buffers the regular delete key for
    ''' the device. DbError is set only by the ST_S2 lookup.
    ''' </summary>
    Private Function Delete_Stamm_TrsMode(ByVal cmd As String, ByVal dIdx As Integer, _
                                          ByVal StammAvailable As Boolean, _
                                          ByVal trsTyp2 As String, _
                                          ByVal StammNr As Integer, ByVal cmdpara As String, _
                                          ByRef DbError As Boolean) As Boolean

        If (Not (PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT)) Then Exit Function

        If (trsTyp2 <> "0C") Then Exit Function

        Dim StammIndexNr As Integer

        ' Only these DeviceTyp1 values take part; all other types return False.
        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "22", "36", "3F", "47", "4B", "4F"
            Case Else
                Exit Function
        End Select

        ' In intelligent mode the function returns False after the type checks, so only
        ' PRO_TRSMODE_INDIZIERT reaches the send.
        If (PRO_TRSMODE_INTELLIGENT) Then Exit Function

        'Remote-Handle: Nicht mehr gesetzte Stammsaetze werden durch Zuweisung
        'des Default-Indexes von 0C aufgehoben

        StammIndexNr = StammNr - 1

        ' The index defaults to StammNr - 1: record 1 uses index 0, while record 0 or a negative
        ' number gives a negative index and returns False.
        If (StammIndexNr < 0) Then Exit Function

        ' From 32000 on the index is read from the record's ST_S2 column, the same 32000 limit
        ' Get_NextFreeStammIndexNr enforces; this needs StammAvailable, and an empty, failed or
        ' negative value returns False. Example: record 32001 gives 32000, so ST_S2 is read.
        If (StammIndexNr >= 32000) Then
            If (Not (StammAvailable)) Then
                Exit Function
            Else
                Dim valFrame, selStmt, selField, selTable As String

                selTable = "quadalin.Stamms"
                selField = "ST_S2"
                selStmt = "where StammNr=" & StammNr
                valFrame = Get_Field(selTable, selField, _
                                           selStmt, DbError)
                If (valFrame = "") Or (DbError) Then
                    Exit Function
                Else
                    StammIndexNr = valI(valFrame)
                    If (StammIndexNr < 0) Then
                        Exit Function
                    End If
                End If
            End If
        End If

        ' OnlineStatus is set to -1 before the send and afterwards to 1 on failure or -3 on
        ' success.
        xDevice(dIdx).OnlineStatus = -1
        DOMCOM1.domcom.Set_DevKeyCntBuf(dIdx, 1)
        DOMCOM1.domcom.Set_KeyBuf(dIdx, 1, &HFF, StammIndexNr, 0)
        ' KeyDevice is set to the device index after its buffer is filled and before Send_DomCom
        ' is called.
        DOMCOM1.domcom.KeyDevice = dIdx
        Dim tVal As String = ""
        Dim tFound As Integer = 1
        If (Not (Send_DomCom(xDevice(dIdx), "Z", tFound, 2, tVal, False))) Then
            xDevice(dIdx).OnlineStatus = 1
            Call Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, StammNr, cmdpara)
            Delete_Stamm_TrsMode = True
        Else
            xDevice(dIdx).OnlineStatus = -3
            Delete_Stamm_TrsMode = False
        End If

    End Function


    ''' <summary>
    ''' Removes a transponder from the readers. cmdpara1 either carries the transponder text or is
    ''' empty, in which case type, serial and name are read from the record and the record counts as
    ''' present (ExtendParticipation). The type decides the serial length, and a filter on types
    ''' 02/03 and PTG_CUSTOM_DATA can stop the delete. DeviceNr = 0 targets every active device
    ''' whose DeviceTyp2 accepts the type, any other value one device; online devices get the key
    ''' buffered (or the index-mode send), offline ones are queued, and progdev "G" sends the
    ''' buffers.
    ''' </summary>
    Sub Delete_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                     ByVal StammNr As Integer, ByVal cmdpara1 As String)
        Dim cmdpara2, selStmt, selField, selTable As String
        Dim xName, valTrsp, valSnr8, extTrsp, LogMsg As String
        Dim DbError As Boolean, CompanyCardReader As Boolean
        Dim tTypSnr8 As String, existTrsp As Boolean, ExtendParticipation As Boolean
        Dim Lesername As String

        ' cmdpara2 is what gets queued for failed devices: "0" when the text had to be looked up,
        ' otherwise the text that was passed in.
        If (cmdpara1 = "") Then
            cmdpara2 = "0"
        Else
            cmdpara2 = cmdpara1
        End If

        Select Case cmdpara1
            Case ""
                selTable = "quadalin.Stamms"
                selStmt = "where StammNr=" & StammNr
                ' With USE_MSSQL or USE_FBSQL the three fields come through Get_Fields; otherwise
                ' SQL string() joins them. The code then parses the result as type, serial and
                ' name in one text.
                If (USE_MSSQL Or USE_FBSQL) Then
                    cmdpara1 = Get_Fields(selTable, "TransponderTyp", _
                                       "TransponderSNr", "Name", selStmt, DbError)
                Else
                    selField = "string(TransponderTyp,TransponderSNr,Name)"
                    cmdpara1 = Get_Field(selTable, selField, _
                                           selStmt, DbError)
                End If

                If (DbError) Then GoTo Delete_Stamm_Rollback

                ' The text is cut to at most 56 characters before it is parsed.
                cmdpara1 = StringMaxChars(cmdpara1, 56)

                ' An empty result means the record was not found: both messages are logged and
                ' nothing is sent or queued.
                If (cmdpara1 = "") Then
                    Lesername = DEVICE1.Get_LeserName(DeviceNr)
                    onlineF.AddToText(using2S(lg(68), CStr(StammNr), Lesername), 9, False, False)
                    xName = using1I(lg(69), StammNr)

                    onlineF.AddToText(xName, 4, False, False)

                    Exit Sub
                Else
                    ' ExtendParticipation marks that a record was found; it is later passed as
                    ' StammAvailable to Delete_Stamm_TrsMode and picks the log messages that name
                    ' the record.
                    ExtendParticipation = True
                End If
        End Select

        valTrsp = Mid$(cmdpara1, 1, 2)

        ' Types 09 and 47 carry a 14-character serial and set CompanyCardReader; all other types
        ' use 8 characters. The remainder is extTrsp, shown only in the log. Example:
        ' "0C12345678X" gives valTrsp "0C", valSnr8 "12345678" and extTrsp "X".
        If (valTrsp = "09") OrElse (valTrsp = "47") Then
            CompanyCardReader = True
            valSnr8 = Mid$(cmdpara1, 3, 14)
            extTrsp = Mid$(cmdpara1, 17)
        Else
            valSnr8 = Mid$(cmdpara1, 3, 8)
            extTrsp = Mid$(cmdpara1, 11)
        End If

        Dim isOk As Boolean

        ' With XXX_PTG_DEVICES only types 02/03 whose serial starts with PTG_CUSTOM_DATA pass;
        ' with PTG_AVAILABLE everything passes except 02/03 with a different prefix; otherwise
        ' everything passes. Insert_Stamm applies the same filter.
        If (XXX_PTG_DEVICES) Then
            isOk = False
            If (valTrsp = "02") Or (valTrsp = "03") Then
                If (Mid$(valSnr8, 1, 4) = PTG_CUSTOM_DATA) Then
                    isOk = True
                End If
            End If
        Else
            If (PTG_AVAILABLE) Then
                isOk = True
                If (valTrsp = "02") Or (valTrsp = "03") Then
                    If (Mid$(valSnr8, 1, 4) <> PTG_CUSTOM_DATA) Then
                        isOk = False
                    End If
                End If
            Else
                isOk = True
            End If
        End If

        If (Not (isOk)) Then
            Exit Sub
        End If

        Dim SetProgDev, progFlagSet, ReadProgOk As Boolean
        Dim StammName As String
        Dim DeviceIdY As Integer

        ' Both modules get their counts before any per-device buffer is filled; one key per
        ' device.
        MIFARE1.DeviceCount = MaxI(ActiveDevices, 1)
        MIFARE1.KeyCount = 1

        DOMCOM1.domcom.DeviceCount = MaxI(ActiveDevices, 1)
        DOMCOM1.domcom.KeyCount = 1

        If (DeviceNr = 0) Then

            tTypSnr8 = valTrsp & "." & valSnr8

            If (ExtendParticipation) Then
                StammName = Get_KartenName50(StammNr)

                LogMsg = using1S(lg(70), StammName)
            ElseIf (extTrsp = "") Then
                tTypSnr8 = valTrsp & "." & valSnr8

                LogMsg = using1S(lg(71), tTypSnr8)
            Else
                tTypSnr8 = tTypSnr8 & " " & AddHdLR(extTrsp)

                LogMsg = using1S(lg(71), tTypSnr8)
            End If

            onlineF.AddToText(LogMsg, 9, False, False)

            For DeviceIdY = 1 To ActiveDevices

                ' Devices whose DeviceTyp2 rejects the transponder type are skipped completely: no
                ' buffer, no log, no queueing.
                If (Check_DeviceTrspTypOk(xDevice(DeviceIdY).DeviceTyp2.Value, valTrsp)) Then
                    SetProgDev = SetOnlineProgDev(xDevice(DeviceIdY).DeviceTyp1.Value, _
                                                  xDevice(DeviceIdY).OnlineStatus)
                    If (SetProgDev) Then
                        ' A True result means the index-mode send failed and was queued already,
                        ' so no regular key is buffered; DbError from the ST_S2 lookup leaves the
                        ' sub without calling progdev.
                        ReadProgOk = Delete_Stamm_TrsMode(cmd, DeviceIdY, ExtendParticipation, _
                                 valTrsp, StammNr, cmdpara2, DbError)
                        If (DbError) Then
                            GoTo Delete_Stamm_Rollback
                        End If

                        If (Not (ReadProgOk)) Then

                            progFlagSet = True

                            ' DeviceTyp2 26, 2E, 2F, 48 and 28 use MIFARE1 with the 8-character
                            ' serial padded by six zeros; company cards use MIFARE1 with their 14
                            ' characters; all other devices use DOMCOM1.domcom.
                            Select Case xDevice(DeviceIdY).DeviceTyp2.Value
                                Case "26", "2E", "2F", "48", "28"
                                    existTrsp = True
                                Case Else
                                    existTrsp = False
                            End Select

                            If (existTrsp) Then
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                                    valHexStrB(valTrsp), MIFARE1.valHexStrL(valSnr8 & "000000"), 0)
                            ElseIf (CompanyCardReader) Then
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                                       valHexStrB(valTrsp), MIFARE1.valHexStrL(valSnr8), 0)
                            Else
                                DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceIdY, 1)
                                DOMCOM1.domcom.Set_KeyBuf(DeviceIdY, 1, _
                                                           valHexStrB(valTrsp), valHexStrI(valSnr8), 0)
                            End If
                        End If
                    Else
                        Lesername = LeserNameX(xDevice(DeviceIdY))
                        If (Display_NotOnline(xDevice(DeviceIdY).DeviceTyp1.Value, Lesername)) Then
                            Call Insert_OnlineCmdFailed(DeviceIdY, cmd, xDevice(DeviceIdY).DeviceNr, StammNr, cmdpara2)
                        End If
                    End If
                End If
            Next

        Else
            DeviceIdY = Get_DeviceIndex(DeviceNr)
            If (DeviceIdY = 0) Then
                Lesername = DEVICE1.Get_LeserName50(DeviceNr)

                If (ExtendParticipation) Then
                    StammName = Get_KartenName50(StammNr)
                    xName = using2S(lg(72), StammName, Lesername)
                Else
                    tTypSnr8 = valTrsp & "." & valSnr8

                    If (extTrsp <> "") Then
                        tTypSnr8 = tTypSnr8 & " " & AddHdLR(extTrsp)
                    End If

                    xName = using2S(lg(73), tTypSnr8, Lesername)
                End If

                onlineF.AddToText(xName, 9, False, False)

                Lesername = DEVICE1.Get_LeserName(DeviceNr)
                If (Display_NotOnline(Get_DeviceTyp(DeviceNr, DbError), Lesername)) Then
                    Call Insert_OnlineCmdFailed(0, cmd, DeviceNr, StammNr, cmdpara2)
                End If
            Else
                Lesername = LeserNameX50(xDevice(DeviceIdY))

                If (ExtendParticipation) Then
                    StammName = Get_KartenName50(StammNr)
                    xName = using2S(lg(72), StammName, Lesername)
                Else
                    tTypSnr8 = valTrsp & "." & valSnr8
                    If (extTrsp <> "") Then
                        tTypSnr8 = tTypSnr8 & " " & AddHdLR(extTrsp)
                    End If
                    xName = using2S(lg(73), tTypSnr8, Lesername)
                End If

                onlineF.AddToText(xName, 9, False, False)

                If (Check_DeviceTrspTypOk(xDevice(DeviceIdY).DeviceTyp2.Value, valTrsp)) Then
                    SetProgDev = SetOnlineProgDev(xDevice(DeviceIdY).DeviceTyp1.Value, _
                                                  xDevice(DeviceIdY).OnlineStatus)
                    If (SetProgDev) Then
                        ReadProgOk = Delete_Stamm_TrsMode(cmd, DeviceIdY, _
                                   ExtendParticipation, valTrsp, StammNr, cmdpara2, DbError)
                        If (DbError) Then GoTo Delete_Stamm_Rollback
                        If (Not (ReadProgOk)) Then

                            progFlagSet = True

                            Select Case xDevice(DeviceIdY).DeviceTyp2.Value
                                Case "26", "2E", "2F", "48", "28"
                                    existTrsp = True
                                Case Else
                                    existTrsp = False
                            End Select

                            If (existTrsp) Then
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                                    valHexStrB(valTrsp), MIFARE1.valHexStrL(valSnr8 & "000000"), 0)
                            ElseIf (CompanyCardReader) Then
                                MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                                MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                                       valHexStrB(valTrsp), MIFARE1.valHexStrL(valSnr8), 0)
                            Else
                                DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceIdY, 1)
                                DOMCOM1.domcom.Set_KeyBuf(DeviceIdY, 1, _
                                                           valHexStrB(valTrsp), valHexStrI(valSnr8), 0)
                            End If

                        End If
                    Else
                        Lesername = LeserNameX(xDevice(DeviceIdY))
                        If (Display_NotOnline(xDevice(DeviceIdY).DeviceTyp1.Value, Lesername)) Then
                            Call Insert_OnlineCmdFailed(DeviceIdY, cmd, xDevice(DeviceIdY).DeviceNr, StammNr, cmdpara2)
                        End If
                    End If
                End If
            End If
        End If

        If (progFlagSet) Then

            ' One progdev call sends the single buffered key to every device that was buffered
            ' above.
            progdev(1, "G", -1)

            ' es koennen mehrerer Ausgabebereiche beschrieben werden
            For DeviceIdY = 1 To ActiveDevices
                If (ProgFailed(DeviceIdY)) Then
                    If (Not (Insert_OnlineCmdFailed(DeviceIdY, cmd, xDevice(DeviceIdY).DeviceNr, StammNr, cmdpara2))) Then Exit For
                End If
            Next
        End If

        Exit Sub

Delete_Stamm_Rollback:

    End Sub

    ''' <summary>
    ''' Sends the delete-all command "H" through progdev without filling any key buffer. DeviceNr =
    ''' -1 addresses the devices selected in ProgDeviceX, 0 every active device, any other value one
    ''' device number. progdev runs once if at least one addressed device was online.
    ''' </summary>
    Sub Delete_Stamm_All(ByVal DeviceNr As Integer)
        Dim SetProgDev As Boolean
        Dim Lesername As String
        Dim ValidCount As Boolean, ReceiptCode As Integer
        Dim DeviceNr1 As Integer
        Dim DbError As Boolean

        ' CancelProgram stops the sub before anything is logged.
        If (CancelProgram) Then Exit Sub

        ReceiptCode = DeviceNr

        Select Case ReceiptCode
            Case -1
                For DeviceNr1 = 1 To ActiveDevices
                    If (ProgDeviceX(DeviceNr1)) Then

                        Lesername = LeserNameX50(xDevice(DeviceNr1))
                        onlineF.AddToText(using1S(lg(74), Lesername), 9, _
                                          False, False)

                        SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                        If (SetProgDev) Then
                            ValidCount = True
                        Else
                            Lesername = LeserNameX(xDevice(DeviceNr1))
                            If (Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)) Then
                                ' Only the -1 case sets ProgFailed for offline devices, and only
                                ' while LocalProgIsActive; the other cases just show the offline
                                ' message.
                                If (LocalProgIsActive) Then
                                    ProgFailed(DeviceNr1) = True
                                End If
                            End If
                        End If
                    End If
                Next
            Case 0
                onlineF.AddToText(lg(75), 9, False, False)

                For DeviceNr1 = 1 To ActiveDevices
                    SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                    If (SetProgDev) Then
                        ValidCount = True
                    Else
                        Lesername = LeserNameX(xDevice(DeviceNr1))
                        Call Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)
                    End If

                Next
            Case Else
                DeviceNr1 = Get_DeviceIndex(DeviceNr)

                If (DeviceNr1 > 0) Then
                    Lesername = LeserNameX50(xDevice(DeviceNr1))
                    onlineF.AddToText(using1S(lg(74), Lesername), 9, _
                                      False, False)

                    SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                    If (SetProgDev) Then
                        ValidCount = True
                    Else
                        Lesername = LeserNameX(xDevice(DeviceNr1))
                        Call Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)
                    End If
                Else
                    Lesername = DEVICE1.Get_LeserName50(DeviceNr)
                    onlineF.AddToText(using1S(lg(74), Lesername), 9, _
                                      False, False)
                    Lesername = DEVICE1.Get_LeserName(DeviceNr)
                    Call Display_NotOnline(Get_DeviceTyp(DeviceNr, DbError), _
                                           Lesername)
                End If
        End Select

        If (ValidCount) Then
            progdev(1, "H", -1)
        End If

    End Sub


    ''' <summary>
    ''' Index or intelligent mode handling of an add on one device for a "0C" transponder. True
    ''' tells Insert_Stamm the device needs nothing more; False means the regular key and validity
    ''' buffers should be filled. It returns False when neither mode is set, the type is not 0C,
    ''' DeviceTyp1 is not listed, ST_S2 is empty or unreadable, or the rights lookup fails, the last
    ''' with DbError set.
    ''' </summary>
    Private Function Insert_Stamm_TrsMode(ByVal cmd As String, _
                                          ByVal dIdx As Integer, ByVal InfoMsg As String, _
                                          ByVal trsTyp2 As String, ByVal trsSNr8 As String, _
                                          ByVal StammNr As Integer, ByVal ZeitzonenNr As Integer, _
                                          ByRef DbError As Boolean) As Boolean
        Dim ValidtyBegin, ValidtyEnd As Double
        Dim ValidityCode, rdbytes, StammNr1 As Integer

        If (Not (PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT)) Then Exit Function

        If (trsTyp2 <> "0C") Then Exit Function

        Select Case xDevice(dIdx).DeviceTyp1.Value
            Case "22", "26", "36", "3F", "47", "48", "4B", "4F", "28"
            Case Else
                Exit Function
        End Select

        Dim selTable, selStmt, selField, valString As String
        Dim vx, DeviceNr1 As Integer
        Dim Zeitzone0 As Byte
        Dim Lesername As String
        Dim tVal1 As String
        Dim tFound As Integer

        selTable = "quadalin.Stamms"
        selField = "ST_S2"
        selStmt = "where StammNr=" & StammNr
        valString = Get_Field(selTable, selField, _
                               selStmt, DbError)

        ' An empty ST_S2 returns False before the mode checks, so the caller falls back to the
        ' regular buffers.
        If (valString = "") Or (DbError) Then
            Exit Function
        End If

        vx = valI(valString)

        ' In intelligent mode nothing is buffered except on a 3F device with an IP address, which
        ' gets type, serial and zone as EPROM hex data sent with command "0³"; every path of this
        ' branch returns True.
        If (PRO_TRSMODE_INTELLIGENT) Then

            If (DebugOn) Then
                onlineF.AddToText(InfoMsg, 2, True, False)
                valString = vbTab & "INFO: Keine Aktion erforderlich, da intelligenter Transponder"

                onlineF.AddToText(valString, 2, True, False)
            End If

            If (xDevice(dIdx).DeviceTyp1.Value = "3F") Then
                If (xDevice(dIdx).IP_Adresse <> "") Then
                    If (DebugOn) Then
                        valString = "Berechtigungsänderung intelligenter Transponder -> DOM ITT"
                        onlineF.AddToText(valString, 2, True, False)
                    End If

                    If (Not (SetOnlineProgDev(xDevice(dIdx).DeviceTyp1.Value, _
                                                      xDevice(dIdx).OnlineStatus))) Then
                        Lesername = LeserNameX(xDevice(dIdx))
                        If (Display_NotOnline(xDevice(dIdx).DeviceTyp1.Value, Lesername)) Then
                            Call Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, _
                                                         StammNr, ZeitzonenNr)
                        End If
                        Insert_Stamm_TrsMode = True
                        Exit Function
                    End If

                    xDevice(dIdx).OnlineStatus = -1
                    DOMCOM1.domcom.Set_EpromAddr(6, -1)
                    ' The hex buffer is the 2-character type, the 8-character serial and the zone
                    ' formatted by hex0 with width 2.
                    DOMCOM1.domcom.Set_EpromHexBuf(trsTyp2 & trsSNr8 & hex0(ZeitzonenNr, 2))
                    tVal1 = ""
                    If (Not (Send_DomCom(xDevice(dIdx), "0³", -1, 2, tVal1, False))) Then
                        xDevice(dIdx).OnlineStatus = 1
                        Call Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, StammNr, ZeitzonenNr)
                    End If
                End If
            End If

            Insert_Stamm_TrsMode = True

        ElseIf (vx < 0) Then

            ' Indexed mode with a negative ST_S2: the transponder has no index yet, so the add is
            ' only reported under DebugOn and True is returned.
            If (DebugOn) Then

                onlineF.AddToText(InfoMsg, 2, True, False)

                valString = vbTab & "INFO: Keine Aktion möglich, da Transponder noch nicht beschrieben/programmiert"

                onlineF.AddToText(valString, 2, True, False)
            End If

            Insert_Stamm_TrsMode = True
        Else
            onlineF.AddToText(InfoMsg, 1, False, False)

            If (Not (SetOnlineProgDev(xDevice(dIdx).DeviceTyp1.Value, _
                                              xDevice(dIdx).OnlineStatus))) Then
                Lesername = LeserNameX(xDevice(dIdx))
                If (Display_NotOnline(xDevice(dIdx).DeviceTyp1.Value, Lesername)) Then
                    Call Insert_OnlineCmdFailed(dIdx, cmd, xDevice(dIdx).DeviceNr, StammNr, ZeitzonenNr)
                End If
                Insert_Stamm_TrsMode = True

            Else
                xDevice(dIdx).OnlineStatus = -1

                DeviceNr1 = xDevice(dIdx).DeviceNr

                ' Of the values returned, rdbytes and StammNr1 go into Set_KeyBuf_OEM; zeros are
                ' passed in its two validity positions.
                If (Not (Get_Device_Rechte_OEM(StammNr, DeviceNr1, _
                            ValidityCode, ValidtyBegin, ValidtyEnd, _
                            rdbytes, StammNr1, True))) Then
                    ' A failed lookup sets DbError and returns False; Insert_Stamm stops on
                    ' DbError.
                    DbError = True
                    Exit Function
                End If

                DOMCOM1.domcom.Set_DevKeyCntBuf(dIdx, 1)
                ' Only the low byte of the zone is sent: zone 300 gives 300 And &HFF = 44.
                Zeitzone0 = CByte(ZeitzonenNr And &HFF)

                ' In indexed mode the key carries type &HFF and the record's index vx where other
                ' paths put the serial.
                DOMCOM1.domcom.Set_KeyBuf(dIdx, 1, &HFF, vx, Zeitzone0)
                DOMCOM1.domcom.Set_KeyBuf_OEM(dIdx, 1, &HFF, CDbl(0), CDbl(0), rdbytes, StammNr1)

                DOMCOM1.domcom.KeyDevice = dIdx

                tVal1 = ""
                tFound = 1

                If (Not (Send_DomCom(xDevice(dIdx), "M°", tFound, 2, tVal1, False))) Then
                    xDevice(dIdx).OnlineStatus = 1
                    Call Insert_OnlineCmdFailed(dIdx, cmd, DeviceNr1, StammNr, ZeitzonenNr)
                End If

                Insert_Stamm_TrsMode = True

            End If

        End If

    End Function

    ''' <summary>
    ''' Pushes a record's current access to the readers. zzone is ByRef; with DeviceNr = 0 the
    ''' values "G+", "G-" and "GU" set AllowBegin or AllowEnd, and zzone is then reset from the
    ''' record's state before the device loop. For each device the right's zone (or 0) is buffered,
    ''' with validity data where the type takes it, index or intelligent mode may handle the device
    ''' itself, and offline devices are queued. progdev "F" sends the buffers, and DeviceValBis
    ''' keeps each device's zone for re-queueing.
    ''' </summary>
    Sub Insert_Stamm(ByVal cmd As String, ByVal DeviceNr As Integer, _
                     ByVal StammNr As Integer, ByRef zzone As String)
        Dim begin_valid, end_valid As Double
        Dim rdbytes, StammNr1, ValidityCode As Integer
        Dim ExtendParticipation As Boolean
        Dim OkToProg, ReturnCode, langFlag, noActionFlag As Boolean
        Dim zzone1 As Integer, SetProgDev As Boolean, progFlagSet As Boolean
        Dim DeviceNr1, DeviceIdY As Integer
        Dim tmon, tTyp2, tSNr8, xName, tTypSnr8 As String
        Dim xName0, xName1, Allename0, editp As String
        Dim selTable, selField, selField1, selField2, selStmt As String
        Dim DbError As Boolean
        Dim AllowBegin, AllowEnd As Boolean
        Dim DevSet As Boolean, CompanyCardReader As Boolean
        Dim IsBlacklisted As Boolean
        Dim DeviceValBis() As Integer

        If (DeviceNr = 0) Then
            'prepare log
            Select Case zzone
                Case "G+"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", _
                                             CStr(StammNr), zzone), 2, True, False)
                    ' AllowBegin marks a start-of-validity event; for the extended reader types
                    ' below it means no update is needed, unless index mode switches them to
                    ' AllowEnd.
                    AllowBegin = True

                    zzone = ""
                Case "G-"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", _
                                             CStr(StammNr), zzone), 2, True, False)
                    AllowBegin = True
                    zzone = "0"
                Case "GU"
                    onlineF.AddToText(using2S("StammNr: # - Aktion: #", _
                                             CStr(StammNr), zzone), 2, True, False)
                    AllowEnd = True
                    zzone = "0"
                Case Else
                    xName = using2S("StammNr: # - Aktion: #", _
                                             CStr(StammNr), Format2(cmd, zzone))
                    onlineF.AddToText(xName, 2, True, False)
            End Select
        End If

        selTable = "quadalin.Stamms"
        selField1 = "TransponderTyp"
        selField2 = "TransponderSNr"
        selStmt = "where StammNr=" & StammNr

        ' The empty third field name asks Get_Fields for type and serial only; the code parses the
        ' result as the 2-character type followed by the serial, and an empty result means no
        ' record.
        selField = Get_Fields(selTable, selField1, selField2, "", selStmt, DbError)
        If (DbError) Then Exit Sub
        If (selField = "") Then
            tmon = CStr(DeviceNr) & "/ " & zzone
            onlineF.AddToText(using2S(lg(76), CStr(StammNr), tmon), 9, _
                              False, False)
            xName = using1I(lg(77), StammNr)
            onlineF.AddToText(xName, 4, False, False)
            Exit Sub
        End If

        tTyp2 = Mid$(selField, 1, 2)
        If (tTyp2 = "09") OrElse (tTyp2 = "47") Then
            CompanyCardReader = True
            tSNr8 = Mid$(selField, 3, 14)
        Else
            tSNr8 = Mid$(selField, 3, 8)
        End If

        ' tTypSnr8 holds the record's display label from Get_KartenName50, not the transponder
        ' text; selField is reused below as a log label.
        tTypSnr8 = Get_KartenName50(StammNr)

        selField = Format2(CStr(StammNr), tTyp2 & "." & tSNr8)

        Dim isOk, existTrsp As Boolean

        If (XXX_PTG_DEVICES) Then
            isOk = False
            If (tTyp2 = "02") Or (tTyp2 = "03") Then
                If (Mid$(tSNr8, 1, 4) = PTG_CUSTOM_DATA) Then
                    isOk = True
                End If
            End If
        Else
            If (PTG_AVAILABLE) Then
                isOk = True
                If (tTyp2 = "02") Or (tTyp2 = "03") Then
                    If (Mid$(tSNr8, 1, 4) <> PTG_CUSTOM_DATA) Then
                        isOk = False
                    End If
                End If
            Else
                isOk = True
            End If
        End If

        If (Not (isOk)) Then
            Exit Sub
        End If

        ' DeviceValBis is indexed by device position and keeps the zone buffered for each device,
        ' which the ProgFailed loop passes to Insert_OnlineCmdFailed.
        ReDim DeviceValBis(MaxI(ActiveDevices, 1))

        MIFARE1.DeviceCount = MaxI(ActiveDevices, 1)
        MIFARE1.KeyCount = 1

        DOMCOM1.domcom.DeviceCount = MaxI(ActiveDevices, 1)
        DOMCOM1.domcom.KeyCount = 1

        If (DeviceNr = 0) Then

            'prepare log file - Kartenname oder Transpondername
            ReturnCode = Check_Stamm_Gueltig(StammNr, DbError)
            ' With DeviceNr = 0, zzone is replaced by the record's state: "" when valid (use each
            ' device's right) or "0" when not. DevSet records whether the record is locked, which
            ' forces zone 0 below.
            If (DbError) Then GoTo Insert_Stamm_Exit
            If (ReturnCode) Then
                zzone = ""
                editp = " [+]  "
            Else
                DevSet = Check_Stamm_Gesperrt(StammNr, DbError)
                If (DbError) Then GoTo Insert_Stamm_Exit
                If (DevSet) Then
                    editp = " [--]  "
                Else
                    editp = " [-+]  "
                End If
                zzone = "0"
            End If

            tmon = editp & lg(78)
            xName0 = using2S(lg(79), tTypSnr8, tmon)
            ' langFlag tracks whether the header line xName0 was written: at once under DebugOn,
            ' otherwise just before the first device that gets an update.
            If (DebugOn) Then
                onlineF.AddToText(xName0, 9, False, False)
                langFlag = True
            End If

            For DeviceNr1 = 1 To ActiveDevices

                Select Case xDevice(DeviceNr1).DeviceTyp1.Value
                    ' DeviceTyp1 0A, 0B and 17 are never updated by this loop.
                    Case "0A", "0B", "17"
                    Case Else
                        Allename0 = LeserNameX50(xDevice(DeviceNr1))

                        If (zzone = "") Then
                            If (Not (Get_Device_Rechte(StammNr, _
                                    xDevice(DeviceNr1).DeviceNr, zzone1))) Then
                                GoTo Insert_Stamm_Exit
                            End If
                        ElseIf (zzone = "0") Then
                            If (Not (Get_Device_Rechte(StammNr, _
                                    xDevice(DeviceNr1).DeviceNr, zzone1))) Then
                                GoTo Insert_Stamm_Exit
                            End If

                            ' For a locked record any existing right is sent as zone 0. On 2E/2F
                            ' readers a "0C" transponder found in the blacklist is skipped, as the
                            ' logged message states.
                            If (zzone1 <> -1) Then
                                If (DevSet) Then
                                    zzone1 = 0

                                    Select Case xDevice(DeviceNr1).DeviceTyp2.Value
                                        Case "2E", "2F"
                                            If (tTyp2 = "0C") Then
                                                IsBlacklisted = False
                                                ' IsBlacklisted is reset first because
                                                ' Get_Stamm_Blacklisted leaves it untouched on
                                                ' failure; a failed lookup ends the whole sub
                                                ' through the exit label.
                                                If (Not (Get_Stamm_Blacklisted(tTyp2 & tSNr8, IsBlacklisted))) Then GoTo Insert_Stamm_Exit
                                                If (IsBlacklisted) Then

                                                    editp = Allename0 & " - " & _
                                                            using1I(lg(82), zzone1)

                                                    xName1 = using2S(lg(79), tTypSnr8, editp)

                                                    onlineF.AddToText(xName1, 2, True, False)

                                                    xName = vbTab & "INFO: Keine Aktion erforderlich, da der Transponder in der Blacklist gefunden wurde"
                                                    onlineF.AddToText(xName, 2, True, False)

                                                    Continue For
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        Else
                            zzone1 = valI(zzone)
                        End If

                        ' zzone1 = -1 means no right on this device, so nothing is buffered.
                        If (zzone1 = -1) Then
                            If (DebugOn) Then
                                onlineF.AddToText(using2S(lg(80), tTypSnr8, Allename0), 2, _
                                                  True, False)
                            End If
                        Else
                            ' These DeviceTyp2 values take validity data with the key; all other
                            ' types get only type, serial and zone in DOMCOM1.domcom.
                            Select Case xDevice(DeviceNr1).DeviceTyp2.Value
                                Case "15", "16", "22", "26", "2E", "2F", _
                                     "32", "34", "36", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", _
                                     "58", "5C", "62", _
                                     "71"
                                    ' Start events skip these readers; in index mode DeviceTyp1
                                    ' 22, 36, 47, 4B and 4F skip on end events instead and act on
                                    ' start events.
                                    noActionFlag = AllowBegin
                                    If (PRO_TRSMODE_INDIZIERT) Then
                                        Select Case xDevice(DeviceNr1).DeviceTyp1.Value
                                            Case "22", "36", "47", "4B", "4F"
                                                noActionFlag = AllowEnd
                                        End Select
                                    End If

                                    If (noActionFlag) Then
                                        If (DebugOn) Then
                                            onlineF.AddToText(using2S("# - # - Keine Aktion erforderlich.", _
                                                               tTypSnr8, Allename0), 2, True, False)
                                        End If

                                        Continue For
                                    End If

                                    If (Not (langFlag)) Then
                                        onlineF.AddToText(xName0, 9, False, False)
                                        langFlag = True
                                    End If

                                    editp = Allename0 & " - " & _
                                                using1I(lg(82), zzone1)

                                    xName1 = using2S(lg(79), tTypSnr8, editp)

                                    ' OkToProg True means Insert_Stamm_TrsMode handled the device
                                    ' or found nothing to do; DbError from it ends the sub.
                                    OkToProg = Insert_Stamm_TrsMode(cmd, DeviceNr1, _
                                                xName1, tTyp2, tSNr8, StammNr, zzone1, DbError)
                                    If (DbError) Then GoTo Insert_Stamm_Exit
                                    If (OkToProg) Then Continue For

                                    ' Mode, validity, sBytes, ST_I1 and ExtensionParticipation
                                    ' come from Get_Device_Rechte_OEM; a failure ends the sub,
                                    ' without progdev for devices already buffered.
                                    If (Not (Get_Device_Rechte_OEM _
                                             (StammNr, xDevice(DeviceNr1).DeviceNr, _
                                                ValidityCode, begin_valid, end_valid, rdbytes, StammNr1, _
                                                    ExtendParticipation))) Then GoTo Insert_Stamm_Exit

                                    ' DeviceTyp2 32, 34, 36, 3E and 3F get 0 in place of the
                                    ' sBytes value, as Prepare_DeviceTransponder does for full
                                    ' loads.
                                    Select Case xDevice(DeviceNr1).DeviceTyp2.Value
                                        Case "32", "34", "36", "3E", "3F"
                                            rdbytes = 0
                                    End Select

                                    xName = Format2(xName1, DoubleDateTimeToGr(begin_valid) & " - " & _
                                                  DoubleDateTimeToGr(end_valid))

                                    onlineF.AddToText(xName, 1, False, False)

                                    SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                                  xDevice(DeviceNr1).OnlineStatus)

                                    If (SetProgDev) Then

                                        progFlagSet = True

                                        Select Case xDevice(DeviceNr1).DeviceTyp2.Value
                                            Case "26", "2E", "2F", "48", "28"
                                                existTrsp = True
                                            Case Else
                                                existTrsp = False
                                        End Select

                                        ' Same buffer choice as in Delete_Stamm; each key is
                                        ' followed by its validity entry for the same device and
                                        ' key number 1.
                                        If (existTrsp) Then
                                            MIFARE1.Set_DevKeyCntBuf(DeviceNr1, 1)
                                            MIFARE1.Set_KeyBuf(DeviceNr1, 1, _
                                                    valHexStrB(tTyp2), MIFARE1.valHexStrL(tSNr8 & "000000"), valB(CStr(zzone1)))
                                            MIFARE1.Set_KeyBuf_EXT(DeviceNr1, 1, valB(CStr(ValidityCode)), _
                                               begin_valid, end_valid, rdbytes, StammNr1, ExtendParticipation)
                                        ElseIf (CompanyCardReader) Then
                                            MIFARE1.Set_DevKeyCntBuf(DeviceNr1, 1)
                                            MIFARE1.Set_KeyBuf(DeviceNr1, 1, _
                                                    valHexStrB(tTyp2), MIFARE1.valHexStrL(tSNr8), valB(CStr(zzone1)))
                                            MIFARE1.Set_KeyBuf_EXT(DeviceNr1, 1, valB(CStr(ValidityCode)), _
                                               begin_valid, end_valid, rdbytes, StammNr1, ExtendParticipation)
                                        Else
                                            DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceNr1, 1)
                                            DOMCOM1.domcom.Set_KeyBuf(DeviceNr1, 1, _
                                                    valHexStrB(tTyp2), valHexStrI(tSNr8), valB(CStr(zzone1)))
                                            DOMCOM1.domcom.Set_KeyBuf_OEM(DeviceNr1, 1, valB(CStr(ValidityCode)), _
                                               begin_valid, end_valid, rdbytes, StammNr1)
                                        End If
                                        ' The zone is kept per device so a failed programming run
                                        ' can re-queue the right zone.
                                        DeviceValBis(DeviceNr1) = zzone1
                                        Continue For
                                    Else
                                        Allename0 = LeserNameX(xDevice(DeviceNr1))
                                        If (Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Allename0)) Then
                                            Call Insert_OnlineCmdFailed(DeviceNr1, cmd, xDevice(DeviceNr1).DeviceNr, StammNr, zzone1)
                                        End If
                                    End If
                                Case Else
                                    ' For other reader types an end event needs no update;
                                    ' otherwise a record that is not valid is sent with zone 0
                                    ' instead of the right's zone.
                                    If (AllowEnd) Then
                                        If (DebugOn) Then
                                            onlineF.AddToText(using2S("# - # - Keine Aktion erforderlich.", _
                                                               tTypSnr8, Allename0), 2, True, False)
                                        End If
                                    Else
                                        If (Not (langFlag)) Then
                                            onlineF.AddToText(xName0, 9, False, False)
                                            langFlag = True
                                        End If

                                        If (zzone = "0") Then
                                            zzone1 = 0
                                        End If

                                        editp = Allename0 & " - " & _
                                                    using1I(lg(82), zzone1)

                                        xName1 = using2S(lg(79), tTypSnr8, editp)

                                        onlineF.AddToText(xName1, 1, False, False)

                                        SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                                      xDevice(DeviceNr1).OnlineStatus)

                                        If (SetProgDev) Then
                                            progFlagSet = True
                                            DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceNr1, 1)
                                            DOMCOM1.domcom.Set_KeyBuf(DeviceNr1, 1, _
                                                    valHexStrB(tTyp2), valHexStrI(tSNr8), valB(CStr(zzone1)))
                                            DeviceValBis(DeviceNr1) = zzone1
                                        Else
                                            Allename0 = LeserNameX(xDevice(DeviceNr1))
                                            If (Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Allename0)) Then
                                                Call Insert_OnlineCmdFailed(DeviceNr1, cmd, xDevice(DeviceNr1).DeviceNr, StammNr, zzone1)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                End Select
            Next


        Else
            ' For one device an empty zzone looks up the right and stops when there is none; any
            ' other zzone is used as the zone number. Check_DeviceTrspTypOk is not consulted on
            ' this path.
            If (zzone = "") Then
                If (Not (Get_Device_Rechte(StammNr, DeviceNr, zzone1))) Then
                    GoTo Insert_Stamm_Exit
                ElseIf (zzone1 = -1) Then
                    Allename0 = DEVICE1.Get_LeserName(DeviceNr)
                    onlineF.AddToText(using2S(lg(80), tTypSnr8, Allename0), 2, _
                                              False, False)
                    GoTo Insert_Stamm_Exit
                End If
            Else
                zzone1 = valI(zzone)
            End If

            DeviceIdY = Get_DeviceIndex(DeviceNr)

            ' A device without an entry in xDevice is only logged and queued with index 0.
            If (DeviceIdY = 0) Then
                Allename0 = DEVICE1.Get_LeserName50(DeviceNr)
                editp = Allename0 & " - " & _
                            using1I(lg(82), zzone1)

                xName0 = using2S(lg(79), tTypSnr8, editp)

                onlineF.AddToText(xName0, 9, False, False)


                Allename0 = DEVICE1.Get_LeserName(DeviceNr)
                If (Display_NotOnline(Get_DeviceTyp(DeviceNr, DbError), vbTab & Allename0)) Then
                    Call Insert_OnlineCmdFailed(0, cmd, DeviceNr, StammNr, zzone1)
                End If
            Else
                Allename0 = LeserNameX50(xDevice(DeviceIdY))

                editp = Allename0 & " - " & _
                            using1I(lg(82), zzone1)

                xName0 = using2S(lg(79), tTypSnr8, editp)

                ' The mode routine runs before the type check here; True or DbError ends the sub
                ' without progdev.
                OkToProg = Insert_Stamm_TrsMode(cmd, DeviceIdY, xName0, tTyp2, _
                                                tSNr8, StammNr, zzone1, DbError)
                If (OkToProg Or DbError) Then GoTo Insert_Stamm_Exit

                ' langFlag is reused here to mean that validity data was read and has to be
                ' buffered after the key.
                Select Case xDevice(DeviceIdY).DeviceTyp2.Value
                    Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3E", "3F", "47", "48", "4B", "4F", _
                         "28", "50", "53", "58", "5C", "62", "71"
                        If (Not (Get_Device_Rechte_OEM(StammNr, DeviceNr, _
                                ValidityCode, begin_valid, end_valid, rdbytes, StammNr1, ExtendParticipation))) Then
                            GoTo Insert_Stamm_Exit
                        End If

                        Select Case xDevice(DeviceIdY).DeviceTyp2.Value
                            Case "32", "34", "36", "3E", "3F"
                                rdbytes = 0
                        End Select

                        xName0 = Format2(xName0, DoubleDateTimeToGr(begin_valid) & " - " & _
                                  DoubleDateTimeToGr(end_valid))
                        langFlag = True
                    Case Else
                        langFlag = False
                End Select

                onlineF.AddToText(xName0, 1, False, False)


                SetProgDev = SetOnlineProgDev(xDevice(DeviceIdY).DeviceTyp1.Value, _
                                                      xDevice(DeviceIdY).OnlineStatus)

                If (SetProgDev) Then
                    progFlagSet = True

                    Select Case xDevice(DeviceIdY).DeviceTyp2.Value
                        Case "26", "2E", "2F", "48", "28"
                            existTrsp = True
                        Case Else
                            existTrsp = False
                    End Select

                    If (existTrsp) Then
                        MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                        MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                valHexStrB(tTyp2), MIFARE1.valHexStrL(tSNr8 & "000000"), valB(CStr(zzone1)))
                    ElseIf (CompanyCardReader) Then
                        MIFARE1.Set_DevKeyCntBuf(DeviceIdY, 1)
                        MIFARE1.Set_KeyBuf(DeviceIdY, 1, _
                                valHexStrB(tTyp2), MIFARE1.valHexStrL(tSNr8), valB(CStr(zzone1)))
                    Else
                        DOMCOM1.domcom.Set_DevKeyCntBuf(DeviceIdY, 1)
                        DOMCOM1.domcom.Set_KeyBuf(DeviceIdY, 1, _
                                valHexStrB(tTyp2), valHexStrI(tSNr8), valB(CStr(zzone1)))
                    End If
                    DeviceValBis(DeviceIdY) = zzone1
                    ' The validity entry follows the key entry for the same device and key 1.
                    If (langFlag) Then
                        If (CompanyCardReader OrElse existTrsp) Then
                            MIFARE1.Set_KeyBuf_EXT(DeviceIdY, 1, valB(CStr(ValidityCode)), _
                                begin_valid, end_valid, rdbytes, StammNr1, ExtendParticipation)
                        Else
                            DOMCOM1.domcom.Set_KeyBuf_OEM(DeviceIdY, 1, valB(CStr(ValidityCode)), _
                                begin_valid, end_valid, rdbytes, StammNr1)
                        End If
                    End If
                Else
                    Allename0 = LeserNameX(xDevice(DeviceIdY))
                    If (Display_NotOnline(xDevice(DeviceIdY).DeviceTyp1.Value, Allename0)) Then
                        Call Insert_OnlineCmdFailed(DeviceIdY, cmd, xDevice(DeviceIdY).DeviceNr, StammNr, zzone1)
                    End If
                End If
            End If
        End If

        ' progdev gets 1 as its first argument, as in the other single-record paths, while
        ' Insert_Stamm_All passes the group count from Prepare_DeviceTransponder.
        If (progFlagSet) Then

            progdev(1, "F", -1)

            ' es koennen mehrere Ausgabebereiche beschrieben werden
            For DeviceIdY = 1 To ActiveDevices
                If (ProgFailed(DeviceIdY)) Then
                    If (Not (Insert_OnlineCmdFailed(DeviceIdY, cmd, xDevice(DeviceIdY).DeviceNr, StammNr, DeviceValBis(DeviceIdY)))) Then
                        Exit For
                    End If
                End If
            Next
        Else

        End If

' Reached by every path, including aborts, so DeviceValBis is always released.
Insert_Stamm_Exit:
        Erase DeviceValBis

    End Sub

    ''' <summary>
    ''' Loads every eligible record into the addressed readers at once. The key count is the number
    ''' of Stamms rows (Get_Count with MAX_PERSON) plus 10, shared by both buffer modules.
    ''' Prepare_DeviceTransponder fills each online device's buffers and returns its group count in
    ''' ret, and progdev "F" runs once with the largest count. DeviceNr selects devices as in
    ''' Delete_Stamm_All.
    ''' </summary>
    Sub Insert_Stamm_All(ByVal DeviceNr As Integer)
        Dim SetProgDev As Boolean, progFlagSet As Boolean
        Dim Lesername As String
        Dim ReceiptCode As Integer
        Dim snr_max1, ret, DeviceNr1 As Integer
        Dim DbError As Boolean

        If (CancelProgram) Then Exit Sub

        ' Unlike the single-record paths, DeviceCount is not raised to at least 1 here.
        DOMCOM1.domcom.DeviceCount = ActiveDevices
        DOMCOM1.domcom.KeyCount = Get_Count("quadalin.Stamms", "", _
                                                MAX_PERSON, DbError) + 10

        If (DbError) Then Exit Sub

        MIFARE1.DeviceCount = ActiveDevices
        MIFARE1.KeyCount = DOMCOM1.domcom.KeyCount

        ReceiptCode = DeviceNr

        Select Case ReceiptCode
            Case -1
                For DeviceNr1 = 1 To ActiveDevices
                    If (ProgDeviceX(DeviceNr1)) Then

                        Lesername = LeserNameX50(xDevice(DeviceNr1))
                        onlineF.AddToText(using1S(lg(83), Lesername), 9, _
                                          False, False)

                        SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                        If (SetProgDev) Then
                            progFlagSet = True

                            Call Prepare_DeviceTransponder(DeviceNr1, xDevice(DeviceNr1).DeviceNr, ret)
                            ' snr_max1 keeps the largest group count over all devices, because one
                            ' progdev call serves them all.
                            If (snr_max1 < ret) Then snr_max1 = ret
                        Else
                            Lesername = LeserNameX(xDevice(DeviceNr1))
                            If (Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)) Then
                                If (LocalProgIsActive) Then
                                    ProgFailed(DeviceNr1) = True
                                End If
                            End If
                        End If
                    End If
                Next
            Case 0
                onlineF.AddToText(lg(84), 9, False, False)

                For DeviceNr1 = 1 To ActiveDevices
                    SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                    If (SetProgDev) Then
                        progFlagSet = True

                        Call Prepare_DeviceTransponder(DeviceNr1, xDevice(DeviceNr1).DeviceNr, ret)
                        If (snr_max1 < ret) Then snr_max1 = ret
                    Else
                        Lesername = LeserNameX(xDevice(DeviceNr1))
                        Call Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)
                    End If
                Next
            Case Else
                DeviceNr1 = Get_DeviceIndex(DeviceNr)

                If (DeviceNr1 > 0) Then
                    Lesername = LeserNameX50(xDevice(DeviceNr1))
                    onlineF.AddToText(using1S(lg(83), Lesername), 9, _
                                      False, False)

                    SetProgDev = SetOnlineProgDev(xDevice(DeviceNr1).DeviceTyp1.Value, _
                                                      xDevice(DeviceNr1).OnlineStatus)

                    If (SetProgDev) Then
                        progFlagSet = True

                        ' With a single device its group count goes straight into snr_max1.
                        Call Prepare_DeviceTransponder(DeviceNr1, xDevice(DeviceNr1).DeviceNr, snr_max1)
                    Else
                        Lesername = LeserNameX(xDevice(DeviceNr1))
                        Call Display_NotOnline(xDevice(DeviceNr1).DeviceTyp1.Value, Lesername)
                    End If
                Else
                    Lesername = DEVICE1.Get_LeserName50(DeviceNr)
                    onlineF.AddToText(using1S(lg(83), Lesername), 9, _
                                      False, False)
                    Lesername = DEVICE1.Get_LeserName(DeviceNr)
                    Call Display_NotOnline(Get_DeviceTyp(DeviceNr, DbError), Lesername)
                End If
        End Select

        If (progFlagSet) Then
            progdev(snr_max1, "F", -1)
        End If

    End Sub

    ''' <summary>
    ''' Writes a right as an insert and, when the insert reports DbError under
    ''' IGNORE_PRIMARYKEY_ERROR, as an update of the existing StammNr/DeviceNr row, so the call acts
    ''' as insert-or-replace of the zone. Returns True when either path succeeds; with DoCommit
    ''' False the caller commits.
    ''' </summary>
    Function Insert_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                  ByVal ZeitzonenNr As Integer, ByVal uid As String, _
                                  ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim totStmt, insStmt, updStmt As String
        Dim DbError As Boolean
        Dim xName As String

        totStmt = StammNr & ","
        totStmt = totStmt & DeviceNr & ","
        totStmt = totStmt & ZeitzonenNr & ","
        ' Values follow the column list of the INSERT below; uid is quoted with AddHk.
        totStmt = totStmt & "now(*)," & AddHk(uid)

        insStmt = "quadalin.Device_Rechte"
        totStmt = using2S("insert into # (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) values(#)", _
                          insStmt, totStmt)

        xName = Get_KartenName50(StammNr) & " - " & DEVICE1.Get_LeserName50(DeviceNr) & " - " & lg(81) & ": " & ZeitzonenNr

        If (SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, xName, _
                                    totStmt, IGNORE_PRIMARYKEY_ERROR, DbError, uid, _
                                    DeviceMndt, DoCommit)) Then
            ' A True return with DbError set is taken to mean the row already exists, so its zone
            ' and stamp are updated instead.
            If (DbError) Then
                totStmt = "ZeitzonenNr=" & ZeitzonenNr & ","
                totStmt = totStmt & "LetzteAenderung_am=now(*),"
                totStmt = totStmt & "LetzteAenderung_von=" & AddHk(uid)

                updStmt = using2S("update # set # ", _
                                  insStmt, totStmt)
                updStmt = updStmt & using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)

                If (Not (SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, xName, _
                                          updStmt, 0, DbError, uid, _
                                                 DeviceMndt, DoCommit))) Then
                    Exit Function
                End If
            End If

            Insert_Device_Rechte = True

        End If

    End Function

    ''' <summary>
    ''' Finds whether a serial belonged to type 02 or 03. A current Stamms record with that serial
    ''' decides first; otherwise the most recent Stamm_History entry changed at or before erDatum.
    ''' Returns the 2-character type, "0X" when neither table matches, or "" with DbError = True
    ''' when a read fails.
    ''' </summary>
    Function Get_PtgTrspndrTyp(ByVal erDatum As String, ByVal tSNr8 As String, _
                                      ByRef DbError As Boolean) As String
        Dim selArray(,) As String, selStmt, selField, selTable, selOrder As String
        Dim cntAll As Integer, ArraySizeOk, EOT, dbErr As Boolean, TDatum As String
        Dim cols As Integer = 1
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "TransponderTyp"
        selStmt = "where TransponderSNr='" & tSNr8 & "' and TransponderTyp like '0[2,3]'"
        selOrder = ""

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, selOrder, _
                               cols, rows, selArray, _
                               100, dbErr, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            DbError = True
            Get_PtgTrspndrTyp = ""
        ElseIf (cntAll > 0) Then
            Get_PtgTrspndrTyp = selArray(1, 1)
            Erase selArray
        Else
            cols = 1
            rows = 1
            ReDim selArray(rows, cols)

            selTable = "quadalin.Stamm_History"
            selField = "TransponderTypSNr"
            selStmt = "where TransponderTypSNr like '0[2,3]" & tSNr8 & "'"

            ' Mid$(erDatum, 1, 16) keeps the value to the minute and ":59" extends it to that
            ' minute's end, so entries changed in the same minute still match: "yyyy-mm-dd
            ' hh:mm:ss" becomes "yyyy-mm-dd hh:mm:59".
            TDatum = Convert_DateTime(Mid$(erDatum, 1, 16) & ":59")
            selStmt = selStmt & " and LetzteAenderung_am <= " & TDatum

            selOrder = "order by LetzteAenderung_am desc"

            EOT = ReadXRowsXFields(selTable, selField, _
                                   selStmt, selOrder, _
                                   cols, rows, selArray, _
                                   100, dbErr, cntAll, ArraySizeOk, 0)

            If (Not EOT) Then
                Erase selArray
                DbError = True
                Get_PtgTrspndrTyp = ""
            Else
                If (cntAll > 0) Then
                    ' History keeps type and serial in one column, so the type is its first two
                    ' characters.
                    Get_PtgTrspndrTyp = Mid$(selArray(1, 1), 1, 2)
                Else
                    Get_PtgTrspndrTyp = "0X"
                End If

                Erase selArray
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves a transponder to its record for an event at erDatum. tTyp2Hk and tSNrXHk arrive
    ''' quoted for SQL; the quotes are stripped where plain text is needed. With a date,
    ''' Stamm_History is searched first for the latest entry at or before that minute, falling back
    ''' to the current Stamms table. Returns True when a record was found; False for a null type, an
    ''' all-zero serial, read failures, or a history hit whose record no longer exists.
    ''' </summary>
    Function Get_StammInfo(ByVal erDatum As String, _
                           ByVal tTyp2Hk As String, ByVal tSNrXHk As String, _
                           ByRef StammNr As Integer,
                           ByRef StammTyp As String, ByRef KartenNr As String, _
                           ByRef xName As String,
                           ByRef ZEBuc_Ok As Boolean, ByRef StammMndt As Integer) As Boolean
        Dim selArray(,) As String, selStmt, selField, selTable, selOrder As String
        Dim DbError As Boolean

        ' Outputs are reset first, so a False return leaves these defaults, except xName, which
        ' may hold a message.
        StammNr = 0
        StammTyp = STAMMTYP_00
        KartenNr = ""
        ZEBuc_Ok = False
        StammMndt = 0

        If (tTyp2Hk = "null") Then
            xName = lg(85)
            Exit Function
        End If

        ' Characters 2 to 9 follow the opening quote; eight zeros there return False with the
        ' defaults.
        If (Mid$(tSNrXHk, 2, 8) = "00000000") Then
            Exit Function
        End If

        Dim cntAll As Integer, hist, histRetry As Boolean, tSNr8 As String
        Dim ArraySizeOk, EOT As Boolean

        ' The default xName is "type.serial " plus lg(86); it stays when nothing is found and on
        ' the fallback path.
        xName = Mid$(tTyp2Hk, 2, 2) & "." & Replace(tSNrXHk, "'", "") & " "

        xName = xName & lg(86)

        If (erDatum <> "") Then
            hist = True
        End If

        Dim cols As Integer = 7
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selField = "StammNr,StammTyp,Name,Vorname,KartenNr,ZE_Buchung_Ok,MandantNr"

' The GoTo below comes back here once with hist switched off, to retry on the current table.
NormalAccess:

        If (hist) Then
            selTable = "quadalin.Stamm_History"
            tSNr8 = Mid$(tTyp2Hk, 2, 2) & Replace(tSNrXHk, "'", "")

            selStmt = using2S("where TransponderTypSNr='#' and LetzteAenderung_am <= #", _
                            tSNr8, Convert_DateTime(Mid$(erDatum, 1, 16) & ":59"))
            selOrder = "order by LetzteAenderung_am desc"
        Else
            selTable = "quadalin.Stamms"
            selStmt = using2S("where TransponderTyp=# and TransponderSNr=#", tTyp2Hk, tSNrXHk)
            selOrder = ""
        End If

        ' At most one row is read, into seven columns.
        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, selOrder, _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 1)

        If (Not EOT) Then
            Erase selArray
            Exit Function
        ElseIf (cntAll > 0) Then
            StammNr = valI(selArray(1, 1))
            ' A history hit is only used if the record still exists; if it was deleted, StammNr
            ' stays 0, name and card number come from history, and False is returned.
            If (hist) Then
                tSNr8 = Get_Field("quadalin.Stamms", "StammNr", _
                                  "where StammNr=" & StammNr, DbError)
                If (DbError = True) Then
                    StammNr = 0
                    Erase selArray
                    Exit Function
                ElseIf (tSNr8 = "") Then
                    StammNr = 0
                    xName = NameVorname(selArray(1, 3), selArray(1, 4))

                    KartenNr = selArray(1, 5)
                    Erase selArray
                    Exit Function
                End If
            End If
            StammTyp = selArray(1, 2)
            ' On the retry after an empty history search, KartenNr and ZEBuc_Ok stay cleared and
            ' xName keeps the default, while StammNr, StammTyp and StammMndt come from the current
            ' record.
            If (histRetry) Then
                KartenNr = ""
                ZEBuc_Ok = False
            Else
                xName = NameVorname(selArray(1, 3), selArray(1, 4))
                KartenNr = selArray(1, 5)
                ZEBuc_Ok = (selArray(1, 6) = "1")
            End If
            StammMndt = StringToInt(selArray(1, 7), 0, 0, 0)
            Get_StammInfo = True
        ElseIf (hist) Then
            histRetry = True
            hist = False
            GoTo NormalAccess
        End If

        Erase selArray

    End Function

    ''' <summary>
    ''' Reads the zone for one record-device pair: ZeitzonenNr gets the stored value, or -1 when no
    ''' right exists. Returns False only when the read fails, leaving ZeitzonenNr as the caller had
    ''' it; callers treat False as a reason to stop.
    ''' </summary>
    Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                               ByRef ZeitzonenNr As Integer) As Boolean
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, DbError As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 1
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Device_Rechte"
        selField = "ZeitzonenNr"
        selStmt = using2I("where StammNr=# and DeviceNr=#", StammNr, _
                            DeviceNr)

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            Exit Function
        End If

        If (cntAll > 0) Then
            ZeitzonenNr = valI(selArray(1, 1))
        Else
            ZeitzonenNr = -1
        End If
        Erase selArray

        Get_Device_Rechte = True

    End Function

    ''' <summary>
    ''' Reads the data that accompanies a key: the ST_S1 mode normalised into tMode, the validity
    ''' window through ShortDateTimeDbToDouble, sBytes parsed as hex, ST_I1, and the record's
    ''' ExtensionParticipation. All outputs except extensionParticipation are reset first; False is
    ''' returned with those defaults when the right or the record is missing or a read fails.
    ''' </summary>
    Function Get_Device_Rechte_OEM(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                   ByRef tMode As Integer, _
                                   ByRef guVon As Double, ByRef guBis As Double, _
                                   ByRef sBytesDevice As Integer, ByRef sBytesStamm As Integer, _
                                   ByRef extensionParticipation As Boolean) As Boolean
        Dim cntAll As Integer
        Dim EOT, ArraySizeOk, DbError As Boolean

        tMode = -1
        guVon = 0
        guBis = 0
        sBytesDevice = 0
        sBytesStamm = 0

        Dim selArray(,) As String, selStmt As String
        Dim selField, selTable As String, DeviceTyp1 As String
        Dim cols As Integer = 7
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.VDevice_Rechte"
        selField = "ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1,TransponderTyp,DeviceTyp"
        selStmt = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            Exit Function
        End If

        If (cntAll = 0) Then
            Erase selArray
            Exit Function
        End If

        ' Column 6 is the record's TransponderTyp, whatever the variable name says; column 7 is
        ' the device type.
        DeviceTyp1 = selArray(1, 6)

        ' On device type 15 the mode is limited: transponder type 00 keeps 0 or 255 and anything
        ' else becomes 255, type 01 is always 255. Prepare_DeviceTransponder applies the same
        ' rule.
        If (selArray(1, 7) = "15") Then
            If (DeviceTyp1 = STAMMTYP_00) Then
                Select Case selArray(1, 1)
                    Case "0", "255"
                    Case Else
                        selArray(1, 1) = "255"
                End Select
            ElseIf (DeviceTyp1 = "01") Then
                If (selArray(1, 1) <> "255") Then
                    selArray(1, 1) = "255"
                End If
            End If
        End If

        ' Types 09 and 47 accept modes 128, 160 and 192 with 128 as default; other types accept 0
        ' and 1 with 255 as default. Example: ST_S1 "5" on a type 0C record gives 255.
        If (DeviceTyp1 = "09") OrElse (DeviceTyp1 = "47") Then
            Select Case selArray(1, 1)
                Case "128", "160", "192"
                    tMode = valI(selArray(1, 1))
                Case Else
                    tMode = 128
            End Select
        Else
            Select Case selArray(1, 1)
                Case "0"
                    tMode = 0
                Case "1"
                    tMode = 1
                Case Else
                    tMode = 255
            End Select
        End If

        guVon = ShortDateTimeDbToDouble(selArray(1, 2))
        guBis = ShortDateTimeDbToDouble(selArray(1, 3))
        sBytesDevice = valHexStrI(selArray(1, 4))
        sBytesStamm = valI(selArray(1, 5))

        ' With USE_FBSQL an ST_I1 whose 8-digit hex form starts with "81" has its second digit set
        ' to "0", so hex 81000005 becomes 80000005 before it is parsed back.
        If (USE_FBSQL) Then
            Dim HexBuf As String
            HexBuf = hex0(sBytesStamm, 8)
            If (Left$(HexBuf, 2) = "81") Then
                Mid$(HexBuf, 2, 1) = "0"
                sBytesStamm = valHexStrI(HexBuf)
            End If
        End If

        cols = 1
        rows = 1
        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "ExtensionParticipation"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            Exit Function
        End If

        If (cntAll = 0) Then
            Erase selArray
            Exit Function
        End If

        ' Only "1" counts as participation.
        extensionParticipation = (selArray(1, 1) = "1")
        Erase selArray
        Get_Device_Rechte_OEM = True

    End Function

    ''' <summary>
    ''' Allocates the next index for index-mode transponders: one above the larger of the highest
    ''' ST_S2 in Stamms and max(IndexNr) in StammIndexNrX, which is then updated. Returns -1 when
    ''' the next index would reach 32000, and 0 with DbError = True on a failed read or update, so
    ''' callers must test DbError because 0 is also a valid index. Example: highest ST_S2 41 and
    ''' IndexNr 45 give 46.
    ''' </summary>
    Function Get_NextFreeStammIndexNr(ByVal DoCommit As Boolean, _
                                      ByRef DbError As Boolean) As Integer
        Dim zFrame As String
        Dim StammIdxNr1, IdxNr1, vx As Integer
        Dim updFrame As String
        Dim dbNull As Boolean

        zFrame = Get_Field("quadalin.Stamms", _
                                "max(ST_S2)", "", DbError)

        If (DbError) Then
            Exit Function
        End If

        ' A missing ST_S2 maximum counts as -1, so it never raises the result.
        If (zFrame = "") Then
            StammIdxNr1 = -1
        Else
            StammIdxNr1 = valI(zFrame)
        End If

        IdxNr1 = Get_Result("quadalin.StammIndexNrX", _
                                "max(IndexNr)", "", DbError)

        If (DbError) Then Exit Function

        vx = MaxI(StammIdxNr1, IdxNr1) + 1
        If (vx >= 32000) Then
            Get_NextFreeStammIndexNr = -1
            Exit Function
        End If

        ' The UPDATE has no WHERE clause and sets IndexNr in every row of StammIndexNrX.
        updFrame = "update quadalin.StammIndexNrX set IndexNr=" & vx
        If (SQL_ExecUpdateStatement("StammIndexNrX", _
                                           "", updFrame, 0, _
                                           dbNull, "", -1, DoCommit) = False) Then
            DbError = True
            Exit Function
        End If

        Get_NextFreeStammIndexNr = vx

    End Function

    ''' <summary>
    ''' Same scheme for record numbers: one above the larger of max(StammNr) in Stamms and in
    ''' StammNrX, with StammNrX updated to the result. Returns 0 on any failure, which
    ''' Insert_Stamm_Dummy checks. Example: highest record 120 and StammNrX 125 give 126.
    ''' </summary>
    Private Function Get_NextFreeStammNr(ByVal DoCommit As Boolean) As Integer
        Dim updFrame As String
        Dim StammNr1, StammNrX, StammNrY As Integer
        Dim DbError As Boolean
        Dim dbNull As Boolean

        StammNr1 = Get_Result("quadalin.Stamms", _
                                "max(StammNr)", "", DbError)

        If (DbError) Then Exit Function

        StammNrX = Get_Result("quadalin.StammNrX", _
                                "max(StammNr)", "", DbError)

        If (DbError) Then Exit Function

        StammNrY = MaxI(StammNr1, StammNrX) + 1

        updFrame = "update quadalin.StammNrX set StammNr=" & StammNrY
        If (SQL_ExecUpdateStatement("StammNrX", _
                                           "", updFrame, 0, _
                                           dbNull, "", -1, DoCommit) = False) Then Exit Function

        Get_NextFreeStammNr = StammNrY

    End Function

    ''' <summary>
    ''' Returns Name alone when Vorname is empty, otherwise NameVorname of both. Only a failed read
    ''' sets DbError; a missing record is not reported as an error.
    ''' </summary>
    Function Get_NameVorname(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, dbErr As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 2
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "Name,Vorname"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, dbErr, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            DbError = True
            Get_NameVorname = ""
            Exit Function
        End If

        If (selArray(1, 2) = "") Then
            Get_NameVorname = selArray(1, 1)
        Else
            Get_NameVorname = NameVorname(selArray(1, 1), selArray(1, 2))
        End If

        Erase selArray

    End Function

    ''' <summary>
    ''' Same lookup as Get_NameVorname, also returning KartenNr through the ByRef argument.
    ''' </summary>
    Function Get_NameVornameKarte(ByVal StammNr As Integer, ByRef KartenNr As String, _
                                  ByRef DbError As Boolean) As String
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, dbErr As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 3
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "Name,Vorname,KartenNr"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, dbErr, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            DbError = True
            Get_NameVornameKarte = ""
            Exit Function
        End If

        KartenNr = selArray(1, 3)
        If (selArray(1, 2) = "") Then
            Get_NameVornameKarte = selArray(1, 1)
        Else
            Get_NameVornameKarte = NameVorname(selArray(1, 1), selArray(1, 2))
        End If

        Erase selArray

    End Function

    ''' <summary>
    ''' Reads type, serial and card number of a record and passes each through EncloseOrNull, the
    ''' same wrapper Insert_Aufenthalt uses for values it splices into SQL text. A failed read sets
    ''' DbError and leaves the outputs unchanged.
    ''' </summary>
    Sub Get_tTyp_tSNr_KartenNr(ByVal StammNr As Integer, _
                               ByRef tTyp As String, ByRef tSNr As String, _
                               ByRef KartenNr As String, ByRef DbError As Boolean)
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, dbErr As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 3
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "TransponderTyp,TransponderSNr,KartenNr"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, dbErr, cntAll, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            DbError = True
            Exit Sub
        End If

        tTyp = EncloseOrNull(selArray(1, 1))
        tSNr = EncloseOrNull(selArray(1, 2))
        KartenNr = EncloseOrNull(selArray(1, 3))

        Erase selArray

    End Sub

    ''' <summary>
    ''' Builds "[lg(87): StammNr]" when there is no card number, otherwise "[karte: KartenNr]",
    ''' prefixed by "&lt;StammDesc&gt; " when a description is given. Example: record 7, card "A12",
    ''' description "X" gives "&lt;X&gt; [" &amp; karte &amp; ": A12]".
    ''' </summary>
    Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String,
                        ByVal StammDesc As String) As String
        Dim karte1 As String

        If (KartenNr = "") Then
            karte1 = "[" & lg(87) & ": " & CStr(StammNr) & "]"
        Else
            karte1 = "[" & karte & ": " & KartenNr & "]"
        End If

        If (StammDesc = "") Then
            KartenName = karte1
        Else
            KartenName = "<" & StammDesc & "> " & karte1
        End If

    End Function

    ''' <summary>
    ''' Cuts the description to at most 50 characters with fmStrL; MinI keeps the width at the
    ''' text's own length when it is shorter.
    ''' </summary>
    Function KartenName50(ByVal StammNr As Integer, ByVal KartenNr As String,
                          ByVal StammDesc As String) As String
        Dim xName As String

        xName = fmStrL(StammDesc, MinI(Len(StammDesc), 50))
        KartenName50 = KartenName(StammNr, KartenNr, xName)

    End Function

    ''' <summary>
    ''' Builds the 50-character label from KartenNr, Name and Vorname; on a failed read or a missing
    ''' record the bare record number is returned, so log texts get a value on both paths.
    ''' </summary>
    Function Get_KartenName50(ByVal StammNr As Integer) As String
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, DbError As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 3
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "KartenNr,Name,Vorname"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 0)

        If (Not EOT) Or (cntAll = 0) Then
            Erase selArray
            Get_KartenName50 = CStr(StammNr)
            Exit Function
        End If

        Get_KartenName50 = KartenName50(StammNr, selArray(1, 1), _
                                        NameVorname(selArray(1, 2), selArray(1, 3)))

        Erase selArray

    End Function

    ''' <summary>
    ''' Same lookup as Get_KartenName50 without the 50-character cut of the description.
    ''' </summary>
    Function Get_KartenName(ByVal StammNr As Integer) As String
        Dim selArray(,) As String, cntAll As Integer
        Dim EOT, ArraySizeOk, DbError As Boolean, selStmt As String
        Dim selField, selTable As String
        Dim cols As Integer = 3
        Dim rows As Integer = 1

        ReDim selArray(rows, cols)

        selTable = "quadalin.Stamms"
        selField = "KartenNr,Name,Vorname"
        selStmt = "where StammNr=" & StammNr

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, "", _
                               cols, rows, selArray, _
                               100, DbError, cntAll, ArraySizeOk, 0)

        If (Not EOT) Or (cntAll = 0) Then
            Erase selArray
            Get_KartenName = CStr(StammNr)
            Exit Function
        End If

        Get_KartenName = KartenName(StammNr, selArray(1, 1), _
                                     NameVorname(selArray(1, 2), selArray(1, 3)))

        Erase selArray

    End Function

    ''' <summary>
    ''' Returns True with IndexNr set only when ST_S2 is non-empty, read without error and not
    ''' negative; a negative value is still written to IndexNr before False is returned.
    ''' </summary>
    Function Get_StammIndexNr(ByVal StammNr As Integer, _
                              ByRef IndexNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim selTable, selField, selStmt, valString As String


        selTable = "quadalin.Stamms"
        selField = "ST_S2"
        selStmt = "where StammNr=" & StammNr
        valString = Get_Field(selTable, selField, _
                               selStmt, DbError)

        If (valString = "") Or (DbError) Then
            Exit Function
        End If

        IndexNr = valI(valString)
        If (IndexNr < 0) Then
            Exit Function
        End If

        Get_StammIndexNr = True

    End Function


    ''' <summary>
    ''' Stores the latest location event (device, room zone, name, transponder) for a record in
    ''' Aufenthalt. When the insert reports DbError under IGNORE_PRIMARYKEY_ERROR, the record's
    ''' existing row is updated instead, but only if its stored Datum is not later than erDatum or
    ''' lies in the future, so an older event does not overwrite a newer one. Returns True unless
    ''' the insert or update call fails.
    ''' </summary>
    Function Insert_Aufenthalt(ByVal StammNr As Integer, ByVal erDatum As String, _
                               ByVal DeviceNr As Integer, ByVal DeviceTyp1 As String, _
                               ByVal DeviceSNr As String, ByVal LeserNr As String, _
                               ByVal DeviceDesc As String, ByVal rzone As Integer, _
                               ByVal rzdesc As String, ByVal xName As String, _
                               ByVal tTyp2Hk As String, ByVal tSNrXHk As String, _
                               ByVal KartenNr As String, ByVal DoCommit As Boolean) As Boolean
        Dim totStmt, insStmt, updStmt As String
        Dim DbError As Boolean, RaumzName As String

        ' Quotes are removed from the name but doubled in the other text fields, which are placed
        ' between quotes in the SQL text.
        xName = Replace(xName, "'", "")
        DeviceTyp1 = Replace(DeviceTyp1, "'", "''")
        DeviceSNr = Replace(DeviceSNr, "'", "''")
        DeviceDesc = Replace(DeviceDesc, "'", "''")
        rzdesc = Replace(rzdesc, "'", "''")
        ' Names longer than 60 characters are cut with StringMaxChars before quoting.
        If (xName.Length > 60) Then
            RaumzName = AddHk(StringMaxChars(xName, 60))
        Else
            RaumzName = AddHk(xName)
        End If

        ' The INSERT has no column list, so the value order here must match the Aufenthalt table's
        ' columns exactly.
        totStmt = StammNr & ","
        totStmt = totStmt & Convert_DateTime(erDatum) & ","
        totStmt = totStmt & DeviceNr & ",'"
        totStmt = totStmt & DeviceTyp1 & "','"
        totStmt = totStmt & DeviceSNr & "',"
        totStmt = totStmt & EncloseOrNull(LeserNr) & ",'"
        totStmt = totStmt & DeviceDesc & "',"
        totStmt = totStmt & rzone & ",'"
        totStmt = totStmt & rzdesc & "',"
        totStmt = totStmt & RaumzName & ","
        totStmt = totStmt & tTyp2Hk & ","
        totStmt = totStmt & tSNrXHk & ","
        totStmt = totStmt & EncloseOrNull(KartenNr)


        insStmt = "quadalin.Aufenthalt"

        totStmt = using2S("insert into # values(#)", insStmt, totStmt)

        If (SQL_ExecInsertStatement(TBL_AUFENTHALT, "", _
                  totStmt, IGNORE_PRIMARYKEY_ERROR, DbError, "", _
                                    -1, DoCommit)) Then
            If (DbError = True) Then
                totStmt = "Datum=" & Convert_DateTime(erDatum) & ","
                totStmt = totStmt & "DeviceNr=" & DeviceNr & ","
                totStmt = totStmt & "DeviceTyp='" & DeviceTyp1 & "',"
                totStmt = totStmt & "DeviceSerienNr='" & DeviceSNr & "',"
                totStmt = totStmt & "LeserNr=" & EncloseOrNull(LeserNr) & ","
                totStmt = totStmt & "DV_Beschreibung='" & DeviceDesc & "',"
                ' RaumzonenNr and RZ_Beschreibung are only overwritten for rzone 1 or 2; other
                ' values keep the stored zone.
                Select Case rzone
                    Case 1, 2
                        totStmt = totStmt & "RaumzonenNr=" & rzone & ","
                        totStmt = totStmt & "RZ_Beschreibung='" & rzdesc & "',"
                End Select

                totStmt = totStmt & "Name_Vorname=" & RaumzName & ","
                totStmt = totStmt & "TransponderTyp=" & tTyp2Hk & ","
                totStmt = totStmt & "TransponderSNr=" & tSNrXHk & ","
                totStmt = totStmt & "KartenNr=" & EncloseOrNull(KartenNr)

                updStmt = using2S("update # set # ", _
                                  insStmt, totStmt)
                ' The update applies when the stored Datum is at or before erDatum, or later than
                ' now(*).
                updStmt = updStmt & "where StammNr=" & StammNr
                updStmt = updStmt & " and (Datum <= " & Convert_DateTime(erDatum)
                updStmt = updStmt & " or Datum > now(*))"

                If (Not (SQL_ExecUpdateStatement(TBL_AUFENTHALT, "", _
                        updStmt, 100, DbError, "", _
                                                     -1, DoCommit))) Then
                    Exit Function
                End If
            End If

            Insert_Aufenthalt = True

        End If

    End Function

    ''' <summary>
    ''' Creates a placeholder record for a transponder that has none. It is unlocked, named
    ''' "type.serial" and valid from GU_VON to GU_BIS. For "0C" in intelligent mode ST_S1 is 1 and
    ''' ST_S2 -1; in index mode ST_S1 is 1 and ST_S2 a newly allocated index; otherwise ST_S1 is 128
    ''' for types 09/47 or 255, with ST_S2 null. Returns True when the insert call succeeds, also
    ''' when it reported a unique-key DbError; journal and history are only written without error.
    ''' </summary>
    Function Insert_Stamm_Dummy(ByVal sTyp As String, ByVal tTyp2Hk As String, _
                                ByVal tSNrXHk As String, ByVal uid As String, _
                                ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim StammIndexNr, StammNr, ZeitzonenNr As Integer
        Dim updFields, insStmt, totStmt As String
        Dim DbError As Boolean, setStammZutritt As Boolean
        Dim xName1, TransponderTyp1, TransponderSNr1, xName, val1, valS2 As String
        Dim AutoSetup As Boolean

        TransponderTyp1 = Replace(tTyp2Hk, "'", "")
        TransponderSNr1 = Replace(tSNrXHk, "'", "")

        val1 = using1S(lg(88), uid)
        xName1 = TransponderTyp1 & "." & TransponderSNr1

        StammNr = Get_NextFreeStammNr(DoCommit)

        ' 0 means the record number could not be read or reserved.
        If (StammNr = 0) Then Exit Function

        If (PRO_TRSMODE_INTELLIGENT) AndAlso (TransponderTyp1 = "0C") Then
            ZeitzonenNr = 1
            valS2 = "-1"
            AutoSetup = True
        ElseIf (PRO_TRSMODE_INDIZIERT) AndAlso (TransponderTyp1 = "0C") Then
            ZeitzonenNr = 1
            StammIndexNr = Get_NextFreeStammIndexNr(DoCommit, DbError)
            If (DbError) Then Exit Function
            ' -1 means the 32000 index limit was reached; the user is shown that limit and no
            ' record is created.
            If (StammIndexNr = -1) Then
                updFields = using1I(lg(321), 32000)
                MsgBoxDbg(Format2(lg(322), updFields), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                valS2 = CStr(StammIndexNr)
                AutoSetup = True
            End If
        Else
            If (TransponderTyp1 = "09") OrElse (TransponderTyp1 = "47") Then
                setStammZutritt = True
                ' 128 and 255 are also the defaults Get_Device_Rechte_OEM falls back to for these
                ' transponder types.
                ZeitzonenNr = 128
            Else
                ZeitzonenNr = 255
            End If

            valS2 = "null"
        End If

        ' The column list is explicit, so the value list below must follow this order.
        updFields = "(StammNr, StammTyp, " & _
                    "TransponderTyp, TransponderSNr, KartenNr, " & _
                    "Name, Vorname, Feld1, Feld2, Feld3, " & _
                    "Eintrittsdatum, " & _
                    "gesperrt, Gueltig_von, Gueltig_bis, " & _
                    "gu_von_aktivieren, ZE_Buchung_Ok, " & _
                    "ST_S1, ST_S2, ST_I1, " & _
                    "Bemerkung, " & _
                    "LetzteAenderung_am, LetzteAenderung_von, MandantNr)"
        totStmt = StammNr & ",'"
        totStmt = totStmt & sTyp & "',"
        totStmt = totStmt & tTyp2Hk & ","
        totStmt = totStmt & tSNrXHk & ","
        totStmt = totStmt & "null,'"
        totStmt = totStmt & xName1 & "',"
        totStmt = totStmt & "'',"
        totStmt = totStmt & "'',"
        totStmt = totStmt & "'',"
        totStmt = totStmt & "'',"

        totStmt = totStmt & "date(now(*)),"
        totStmt = totStmt & "0,"                    'gesperrt
        ' setStammZutritt is passed as IsMFTrsp, so types 09/47 use the domcom5e encoder for the
        ' start time.
        totStmt = totStmt & Convert_DateTime(GU_VON(setStammZutritt)) & ","
        totStmt = totStmt & Convert_DateTime(GU_BIS()) & ","
        totStmt = totStmt & "0,"                    'gu_von_aktivieren
        totStmt = totStmt & "0,"                    'ze_buchung_ok
        totStmt = totStmt & ZeitzonenNr & ","       'st_s1
        totStmt = totStmt & valS2 & ","             'st_s2
        totStmt = totStmt & "0,"                    'st_i1
        totStmt = totStmt & EncloseOrNull(val1) & ","
        totStmt = totStmt & "now(*),'" & uid & "',"
        totStmt = totStmt & DeviceMndt

        insStmt = "quadalin.Stamms"
        totStmt = using2S("insert into # values(#)", insStmt & " " & updFields, totStmt)
        xName = Format2(StammNr, xName1)

        If (SQL_ExecInsertStatement(TBL_STAMMSATZ, xName, _
                  totStmt, IGNORE_UNIQUE_ERROR, DbError, uid, _
                                    DeviceMndt, DoCommit)) Then
            If (DbError = False) Then
                If (AutoSetup) Then
                    xName = lg(323)
                    If (PRO_TRSMODE_INDIZIERT) Then
                        ' The journal shows the index plus one.
                        xName = Format2(xName, using1I(lg(324), StammIndexNr + 1))
                    End If
                    Call Write_Journal("U", TBL_STAMMSATZ, xName, uid, DeviceMndt, DoCommit)
                End If
                Call Write_StammHistory_X(StammNr, uid, DoCommit)
            End If
            Insert_Stamm_Dummy = True
        End If

    End Function

    ''' <summary>
    ''' Fills one device's key buffers with every record it should hold, for a full load by
    ''' Insert_Stamm_All. It counts the device's rights to size the array, reads unlocked rights
    ''' filtered by the transponder types the device accepts, and writes each row into MIFARE1 (for
    ''' types IsMifareDevice accepts) or DOMCOM1.domcom, with validity data for the extended types.
    ''' Found returns cntFound divided by a per-type group size, rounded up. Returns False on any
    ''' read failure, possibly after some keys were buffered.
    ''' </summary>
    Function Prepare_DeviceTransponder(ByVal ArrayIndex As Integer, ByVal DeviceNr As Integer, ByRef Found As Integer) As Boolean
        Dim selArray(,) As String, cntAll, cntFound As Integer
        Dim EOT, ArraySizeOk As Boolean, selStmt, selStmt1, selField, selTable As String
        Dim roundVal, TMParam_Buf, DivFac As Integer
        Dim roundFac1, tFrame, ModeDev As Byte
        Dim VFrame1, VFrame2, tSNr As Integer
        Dim tVon, tBis As Double
        Dim DbError, DbErrorX As Boolean
        Dim TrspTyp1 As String

        Prepare_DeviceTransponder = False

        Found = 0

        Dim DevTyp As String = Get_DeviceTyp(DeviceNr, DbError)
        If (DbError) Then Exit Function
        Dim DevTyp1 As String
        ' For type 42 the effective type DevTyp1 is read through Get_DeviceOtherData with the
        ' arguments shown; DevTyp still drives the SQL filters, DevTyp1 the field list and buffer
        ' layout.
        If (DevTyp = "42") Then
            DevTyp1 = ""
            If (Not Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DevTyp1)) Then
                Exit Function
            End If
        Else
            DevTyp1 = DevTyp
        End If

        Dim DeviceTypeOK As Boolean = IsMifareDevice(DevTyp1)

        selTable = "quadalin.VDevice_Rechte"
        selStmt = WhereDeviceNr(DeviceNr)

        ' In index or intelligent mode these reader types load only records with ST_S2 null;
        ' records with an ST_S2 value are left out of the full load.
        If (PRO_TRSMODE_INDIZIERT) Or (PRO_TRSMODE_INTELLIGENT) Then

            Select Case DevTyp
                Case "22", "26", "36", "3F", "47", "48", "4B", "4F", "28"
                    selStmt = selStmt & " and (ST_S2 is null)"
            End Select
        End If

        ' The count runs before the gesperrt and type filters, so it is an upper bound used only
        ' to size selArray.
        cntAll = Get_Count(selTable, selStmt, MAX_PERSON, DbError)
        If (DbError) Then Exit Function

        selStmt = selStmt & " and gesperrt=0"

        ' The type lists match Check_DeviceTrspTypOk per device type; in the default branch
        ' devices not accepted by IsMifareDevice also get the validity window in SQL, while the
        ' extended types buffer their validity with each key.
        Select Case DevTyp
            Case "15"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "22"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "32"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("0C"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "34"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("02"))
                selField = AddByComma1(selField, AddHk("03"))
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "26", "2E", "2F"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "36", "3E", "3F"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "42", "47", "48", "28"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case "4B", "4F"
                selField = AddHk(STAMMTYP_00)
                selField = AddByComma1(selField, AddHk("01"))
                If (XXX_PRO_DEISTER) Then
                    selField = AddByComma1(selField, AddHk("02"))
                    selField = AddByComma1(selField, AddHk("03"))
                End If
                selField = AddByComma1(selField, AddHk("0C"))
                selField = AddByComma1(selField, AddHk("2A"))
                selField = AddByComma1(selField, AddHk("2B"))
                selStmt = selStmt & using1S(" and TransponderTyp in (#)", _
                                    selField)
            Case Else
                If (DeviceTypeOK) Then
                    selStmt = selStmt & using2S(" and TransponderTyp in ('#','#')", _
                                               "09", "47")
                ElseIf (DevTyp = "16") Then
                    selStmt = selStmt & using1S(" and TransponderTyp in ('#')", _
                                               "0A")
                ElseIf (DevTyp = "18") Or (DevTyp = "3C") Then
                    selStmt = selStmt & using2S(" and TransponderTyp in ('#','#')", _
                                                "02", "03")
                    ' For 18 and 3C only serials starting with PTG_CUSTOM_DATA are loaded.
                    selStmt = selStmt & using1S(" and left(TransponderSNr,4) = '#'", PTG_CUSTOM_DATA)
                Else
                    selField = AddHk(STAMMTYP_00)
                    selField = AddByComma1(selField, AddHk("01"))
                    selField = AddByComma1(selField, AddHk("02"))
                    selField = AddByComma1(selField, AddHk("03"))
                    selStmt = selStmt & using1S(" and TransponderTyp in (#)", selField)
                End If
                If Not (DeviceTypeOK) Then
                    selStmt = selStmt & " and Gueltig_von < now(*)"
                    selStmt = selStmt & " and Gueltig_bis > now(*)"
                End If

        End Select

        ' Extended types read nine columns, all others three; TMParam_Buf is both the column count
        ' and the array width.
        Select Case DevTyp1
            Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", _
                 "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", _
                 "58", "5C", "62", "71"
                selField = "Transpondertyp,TransponderSNr,ZeitzonenNr," & _
                           "ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1,StammNr"
                TMParam_Buf = 9
            Case Else
                selField = "Transpondertyp,TransponderSNr,ZeitzonenNr"
                TMParam_Buf = 3
        End Select

        selStmt1 = "order by TransponderTyp, TransponderSNr"

        ReDim selArray(cntAll, TMParam_Buf)

        EOT = ReadXRowsXFields(selTable, selField, _
                               selStmt, selStmt1, _
                               TMParam_Buf, cntAll, selArray, _
                               100, DbErrorX, cntFound, ArraySizeOk, 0)

        If (Not EOT) Then
            Erase selArray
            Exit Function
        End If

        If (cntFound > 0) Then

            If DeviceTypeOK Then
                ' The key count for this device is set before its entries, which are numbered 1 to
                ' cntFound.
                MIFARE1.Set_DevKeyCntBuf(ArrayIndex, cntFound)
            Else
                DOMCOM1.domcom.Set_DevKeyCntBuf(ArrayIndex, cntFound)
            End If

            For cnt2 As Integer = 1 To cntFound

                roundVal = valB(selArray(cnt2, 3))

                Select Case DevTyp1
                    Case "14"
                        ' Type 14 sends zone 32 as 128; other zones pass unchanged.
                        If (roundVal = 32) Then
                            roundVal = 128
                        End If

                    Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3E", "3F", _
                         "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"

                        tVon = ShortDateTimeDbToDouble(selArray(cnt2, 5))
                        tBis = ShortDateTimeDbToDouble(selArray(cnt2, 6))

                        ' Same type-15 mode rule as Get_Device_Rechte_OEM, applied in the array
                        ' before the mode is converted.
                        If (DevTyp = "15") Then
                            Select Case selArray(cnt2, 1)
                                Case STAMMTYP_00
                                    Select Case selArray(cnt2, 4)
                                        Case "0", "255"
                                        Case Else
                                            selArray(cnt2, 4) = "255"
                                    End Select
                                Case "01"
                                    If (selArray(cnt2, 4) <> "255") Then
                                        selArray(cnt2, 4) = "255"
                                    End If
                            End Select
                        End If

                        Select Case DevTyp1
                            Case "32", "34", "36", "3E", "3F"
                                selArray(cnt2, 7) = "0"

                        End Select

                        ' Same USE_FBSQL adjustment of ST_I1 as in Get_Device_Rechte_OEM, written
                        ' back into the array.
                        If (USE_FBSQL) Then
                            Dim HexString As String
                            HexString = hex0(valI(selArray(cnt2, 8)), 8)
                            If (Left$(HexString, 2) = "81") Then
                                Mid$(HexString, 2, 1) = "0"
                                selArray(cnt2, 8) = CStr(valHexStrI(HexString))
                            End If
                        End If

                        ' Devices accepted by IsMifareDevice take the stored mode as a byte;
                        ' others map it to 0, 1 or 255.
                        If (DeviceTypeOK) Then
                            ModeDev = valB(selArray(cnt2, 4))
                        Else
                            Select Case selArray(cnt2, 4)
                                Case "0"
                                    ModeDev = 0
                                Case "1"
                                    ModeDev = 1
                                Case Else
                                    ModeDev = 255
                            End Select
                        End If

                        VFrame1 = valHexStrI(selArray(cnt2, 7))
                        VFrame2 = valI(selArray(cnt2, 8))

                        If DeviceTypeOK Then

                            Dim selTable2, selField2, selStmt2, selOrder2 As String
                            Dim cols2 As Integer = 1
                            Dim rows2 As Integer = 1
                            Dim cntAll1 As Integer = 0
                            Dim EOT1, extParticipation As Boolean
                            Dim selArray2(,) As String

                            ReDim selArray2(rows2, cols2)

                            selTable2 = "quadalin.Stamms"
                            selField2 = "ExtensionParticipation"
                            ' ExtensionParticipation is read with one query per row; a failed or
                            ' empty read returns False with the buffers partly filled.
                            selStmt2 = "where StammNr=" & selArray(cnt2, 9)
                            selOrder2 = ""

                            EOT1 = ReadXRowsXFields(selTable2, selField2, _
                                                   selStmt2, selOrder2, _
                                                   cols2, rows2, selArray2, _
                                                    100, DbErrorX, cntAll1, ArraySizeOk, 0)

                            If (Not EOT1) Then
                                Erase selArray2
                                Exit Function
                            End If

                            If (cntAll1 = 0) Then
                                Erase selArray2
                                Exit Function
                            End If

                            extParticipation = (selArray2(1, 1) = "1")

                            MIFARE1.Set_KeyBuf_EXT(ArrayIndex, cnt2, _
                                ModeDev, tVon, tBis, VFrame1, VFrame2, _
                                extParticipation)

                        Else

                            DOMCOM1.domcom.Set_KeyBuf_OEM(ArrayIndex, cnt2, _
                                ModeDev, tVon, tBis, VFrame1, VFrame2)

                        End If
                End Select

                ' The type is parsed as one hex byte and the zone from column 3 goes in as the
                ' last argument.
                tFrame = valHexStrB(selArray(cnt2, 1))
                roundFac1 = valB(roundVal)

                If DeviceTypeOK Then

                    Dim existTrsp As Boolean
                    Select Case DevTyp1
                        Case "26", "2E", "2F", "48", "28"
                            existTrsp = True
                        Case Else
                            existTrsp = False
                    End Select

                    If (existTrsp) Then
                        ' These types take the serial padded with six zeros, as Insert_Stamm and
                        ' Delete_Stamm do for the same DeviceTyp2 values.
                        TrspTyp1 = selArray(cnt2, 2) & StringS("0", 6)
                    Else
                        TrspTyp1 = selArray(cnt2, 2)
                    End If

                    MIFARE1.Set_KeyBuf(ArrayIndex, cnt2, _
                                        tFrame, MIFARE1.valHexStrL(TrspTyp1), roundFac1)

                Else
                    tSNr = valHexStrI(selArray(cnt2, 2))
                    DOMCOM1.domcom.Set_KeyBuf(ArrayIndex, cnt2, _
                        tFrame, tSNr, roundFac1)
                End If

            Next
        End If

        Erase selArray

        ' DivFac is the group size per type: 5 for the listed types, 20 for 3C and 10 for all
        ' others.
        Select Case DevTyp1
            Case "15", "32", "34"
                DivFac = 5
            Case "36", "3E", "3F"
                DivFac = 5
            Case "3C"
                DivFac = 20
            Case "22", "47", "4B", "4F"
                DivFac = 5
            Case Else
                If (DeviceTypeOK) Then
                    DivFac = 10
                Else
                    DivFac = 10
                End If
        End Select

        ' Rounds up: CInt(True) is -1 in Visual Basic, so Math.Abs adds 1 when there is a
        ' remainder. Example: 23 rows with DivFac 5 give 4 + 1 = 5; 20 rows give 4 + 0 = 4.
        Found = cntFound \ DivFac + Math.Abs(CInt((cntFound Mod DivFac) <> 0))
        Prepare_DeviceTransponder = True
    End Function

    ''' <summary>
    ''' Stamps LetzteAenderung_am and LetzteAenderung_von on the record with no journal text;
    ''' returns True when the update call succeeds.
    ''' </summary>
    Function Update_StammAenderung(ByVal StammNr As Integer, ByVal uid As String, _
                                   ByVal DoCommit As Boolean) As Boolean
        Dim updFields, updStmt, selField As String
        Dim DbError As Boolean

        selField = "quadalin.Stamms"
        updFields = "LetzteAenderung_am=now(*),"
        updFields = updFields & "LetzteAenderung_von=" & AddHk(uid)

        updStmt = using2S("update # set # ", selField, updFields)
        updStmt = updStmt & "where StammNr=" & StammNr

        If (SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", updStmt, _
                                            0, DbError, "", _
                                            -1, DoCommit)) Then
            Update_StammAenderung = True
        End If

    End Function

End Module
