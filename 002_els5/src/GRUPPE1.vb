' Manages groups of devices and the per-person device rights that come from them: it lists groups
' and their devices in the main window's list views, links devices and persons to groups, and
' pushes group links down into rights through Insert_Device_Rechte and Delete_Device_Rechte. The
' BEREICHGRUPPEN flag is shared state that picks which set of group lookup tables every query
' reads, with the *_BE_* tables keyed by area device and the plain ones keyed by device. Most
' writers take DoCommit and run their steps with DoCommit False, so one caller can bundle several
' of them in a single transaction and then Commit or Rollback once. Handle_Gruppen is the entry
' point for edit commands and routes them to the dialogs, to Delete_Gruppen_lv and Delete_Gruppe,
' or to the person view. A separate check reports how far the device programming of a person's
' type "0C" transponder has progressed.
Option Strict On
Option Explicit On
Module GRUPPE1
    ''' <summary>
    ''' Raised by CheckAndInsertGroupRights only for the span of each Insert_Device_Rechte call and
    ''' lowered right after it. It is a public module field, so any code that runs during that call
    ''' can see it.
    ''' </summary>
    Public DisableButlerHitagErrMsg As Boolean
    '
    '********************************************************************************
    ' HitagSTrsProgCheck()
    '
    ' Description: Check Hitag-S Transponder Programming Status
    '********************************************************************************
    '
    Public Function HitagSTrsProgCheck(ByVal StammNr As Int32, _
                                       ByVal CheckGroupIDs As Boolean, _
                                       ByRef ProgCheckInfo As String, _
                                       ByRef ProgIncomplete As Int32 _
                                       ) As Boolean

        ' Builds a multi-line report in pErrList for one person and returns it through
        ' ProgCheckInfo. It returns False when PRO_TRSMODE_INTELLIGENT is off, a read fails, the
        ' group ID check fails or a device description cannot be read. Every other path returns
        ' True with a report. ProgIncomplete stays -1 unless the device rights step completes, in
        ' which case it holds the count that PRO_GetDeviceRechte returned.
        Dim IsErr As Boolean
        Dim LogMsg As String

        ' This test runs before the outputs are reset, so on this path ProgCheckInfo and
        ' ProgIncomplete keep whatever the caller passed in.
        If PRO_TRSMODE_INTELLIGENT = False Then Return False

        ProgCheckInfo = ""
        ' -1 is only overwritten at the very end of the full path, so each early True return (no
        ' person, wrong type, not authenticated, locked) reports ProgIncomplete = -1.
        ProgIncomplete = -1

        Dim MaxRow As Int32
        Dim MoreAvailable As Boolean
        Dim ColDat(,) As String
        Dim Fields As String
        Dim OrderBy As String
        Dim UidTyp As String, UidNr As String
        Dim TrsTyp As String = "", TrsNr As String, TrsWhere As String
        Dim TrsBez As String, NVName As String
        Dim gesperrt As Int32, st_s1 As Int32
        Dim pErrList As New System.Text.StringBuilder

        ' The report always starts with this header naming StammNr, and every later step appends
        ' one or more lines to the same builder.
        LogMsg = LG(522) & ": " & StammNr
        pErrList.AppendLine(LogMsg)

        ' One person row is read, with the seven fields below in the listed order. ColDat is sized
        ' (1, 7) and the code only uses row 1 and columns 1 to 7.
        TrsWhere = WhereStammNr(StammNr)
        Fields = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname," & _
                                "gesperrt,ST_S1"
        OrderBy = ""
        Dim MaxRows As Int32 = 1
        Dim Cols As Int32 = 7
        ReDim ColDat(MaxRows, Cols)
        ' If the read itself fails, none of the branches below runs and control reaches ExitFalse,
        ' so the caller gets False and no report.
        If ReadXRowsXFields("quadalin.Stamms", Fields, TrsWhere, OrderBy, Cols, MaxRows, _
                                 ColDat, 100, MaxRow, MoreAvailable, 0, 0) = True Then
            ' No matching person: the report names the number, ProgCheckInfo is filled and the
            ' result is still True. The True return therefore means "report available", not
            ' "programming complete".
            If MaxRow = 0 Then
                TrsBez = "[" & LG(359) & ": " & StammNr & "]"
                LogMsg = using1S(LG(518), TrsBez)
                pErrList.AppendLine(LogMsg)
                ProgCheckInfo = pErrList.ToString
                Return True
            End If

            ' Column order follows Fields: 1 type code, 2 serial, 3 card number, 4 and 5 name
            ' parts, 6 gesperrt, 7 ST_S1. Changing Fields requires changing these indexes too.
            UidTyp = ColDat(1, 1)
            UidNr = ColDat(1, 2)
            TrsBez = ColDat(1, 3)
            NVName = NameVorname(ColDat(1, 4), ColDat(1, 5))
            gesperrt = valI(ColDat(1, 6), False)
            st_s1 = valI(ColDat(1, 7), False)

            ' TrsNr is the display name of the card and is reused below in the locked message.
            TrsNr = KartenName(StammNr, TrsBez, NVName)
            pErrList.AppendLine(TrsNr)

            ' Only type "0C" falls through to the checks that follow. The six other listed codes
            ' set TrsTyp from xTransponderDesc and share the TrsNotHitagS exit. For example "2A"
            ' uses xTransponderDesc(7). Any unlisted code ends the check with the raw type and
            ' serial in the report.
            Select Case UidTyp
                Case "0C"   ' Hitag-S Transponder
                Case "00"   ' Daisy-Chain
                    TrsTyp = xTransponderDesc(1)
                    GoTo TrsNotHitagS
                Case "01"   ' Hitag-1
                    TrsTyp = xTransponderDesc(2)
                    GoTo TrsNotHitagS
                Case "02"   ' ISO-15693 Proxy
                    TrsTyp = xTransponderDesc(3)
                    GoTo TrsNotHitagS
                Case "03"   ' Bewo-Stick
                    TrsTyp = xTransponderDesc(4)
                    GoTo TrsNotHitagS
                Case "2A"   ' mifare-chip-id
                    TrsTyp = xTransponderDesc(7)
                    GoTo TrsNotHitagS
                Case "2B"   ' mifare-chip-sn
                    TrsTyp = xTransponderDesc(8)
                    GoTo TrsNotHitagS
                Case Else
                    LogMsg = using2S("<Unknown transponder: '#.#'>", UidTyp, UidNr)
                    pErrList.AppendLine(LogMsg)
                    ProgCheckInfo = pErrList.ToString
                    Return True
            End Select

            ' ST_S1 must be exactly 1; any other value ends the check with a fixed English reason
            ' formatted through LG(1262).
            If st_s1 <> 1 Then
                TrsTyp = "Transponder not in authentication mode"
                LogMsg = Format2(LG(1262), TrsTyp)
                pErrList.AppendLine(LogMsg)
                ProgCheckInfo = pErrList.ToString
                Return True
            End If

            ' Any nonzero gesperrt value ends the check. The message embeds the card name from
            ' KartenName.
            If gesperrt <> 0 Then
                TrsTyp = using1S(LG(1388), TrsNr)
                LogMsg = Format2(LG(1262), TrsTyp)
                pErrList.AppendLine(LogMsg)
                ProgCheckInfo = pErrList.ToString
                Return True
            End If

            ' The group ID check only runs when the caller asks for it. An error from it returns
            ' False at once and drops the report built so far.
            If CheckGroupIDs = True Then
                PRO_CheckGroupIDs(IsErr)
                If IsErr = True Then Return False
            End If

lTrsPrgCont:
            Dim MaxCntGroupIDs As Int32
            Dim MaxCntSingleIDs As Int32
            ' The array sizes come from DEVICE2. GroupIDs gets MaxCntGroupIDs + 1 rows by 3
            ' columns, and SingleIDs gets MaxCntSingleIDs + 1 rows by 2 columns.
            MaxCntGroupIDs = DEVICE2.Get_MaxGroupIDs()
            MaxCntSingleIDs = DEVICE2.Get_MaxSingleIDs()

            Dim GroupIDs(,) As Int32
            Dim SingleIDs(,) As Int32
            Dim ZrDeviceNrs(,) As Int32
            Dim ZrCount As Int32
            Dim ProgOkOrIncomplete As Int32
            Dim ZrCountOld As Int32

            ReDim GroupIDs(MaxCntGroupIDs, 2)
            ReDim SingleIDs(MaxCntSingleIDs, 1)
            ' ZrDeviceNrs starts empty. The code after the call reads UBound(ZrDeviceNrs, 1) and
            ' rows 1 to ProgOkOrIncomplete with columns 0 and 1, so it depends on
            ' PRO_GetDeviceRechte resizing and filling this array.
            ReDim ZrDeviceNrs(0, 0)

            ' PRO_GetDeviceRechte also appends its own lines to pErrList and returns the old and
            ' new counts in ZrCountOld and ZrCount.
            ProgOkOrIncomplete = PRO_GetDeviceRechte(StammNr, _
                    MaxCntGroupIDs, MaxCntSingleIDs, _
                    GroupIDs, SingleIDs, ZrDeviceNrs, _
                    ZrCountOld, ZrCount, IsErr, pErrList)

            ' IsErr takes priority over the return value: the caller gets False and no report.
            If IsErr = True Then GoTo ExitFalse

            ' A negative count means PRO_GetDeviceRechte has already written the full outcome into
            ' pErrList, so the summary below is skipped and ProgIncomplete stays -1.
            If ProgOkOrIncomplete < 0 Then
                ProgCheckInfo = pErrList.ToString
                Return True
            End If

            Dim CntZR As Int32
            Dim CntUnreadable As Int32
            Dim ZrCountInfo As String
            ' CntZR is the upper row bound of ZrDeviceNrs and chooses between the singular text
            ' LG(1536) and the counted text LG(1537).
            CntZR = UBound(ZrDeviceNrs, 1)
            If CntZR = 1 Then
                LogMsg = LG(1536)
            Else
                LogMsg = using1I(LG(1537), CntZR)
            End If
            pErrList.AppendLine(LogMsg)

            ' The old and new counts are added as a bracketed pair after the unreadable count
            ' line. For example, ZrCountOld 3 and ZrCount 5 are placed into the " [#/#]" pattern.
            ZrCountInfo = using2I(" [#/#]", ZrCountOld, ZrCount)
            ' Devices not counted by PRO_GetDeviceRechte are reported as the rest. For example,
            ' CntZR 5 and a result of 2 give CntUnreadable 3, and rows 1 and 2 are then listed
            ' below.
            CntUnreadable = CntZR - ProgOkOrIncomplete
            LogMsg = using1I(LG(1538), CntUnreadable) & ZrCountInfo
            pErrList.AppendLine(LogMsg)
            ' The per-device list, preceded by a 40-dash separator, only appears when at least one
            ' device was counted.
            If ProgOkOrIncomplete > 0 Then
                LogMsg = StringS("-", 40)
                pErrList.AppendLine(LogMsg)
                LogMsg = using1I(LG(1539), ProgOkOrIncomplete)
                pErrList.AppendLine(LogMsg)
                Dim cnt As Int32
                Dim ProgDeviceNr As Int32
                Dim ProgDeviceBez As String
                Dim ZEStr As String
                Dim ZECount As Int32

                ' Each listed row gives the device number in column 0 and a count in column 1,
                ' shown with LG(142). The rows are read in array order, 1 to ProgOkOrIncomplete.
                For cnt = 1 To ProgOkOrIncomplete
                    ProgDeviceNr = ZrDeviceNrs(cnt, 0)
                    ZEStr = LG(169) & ": " & ProgDeviceNr & " - "
                    ' A failed description lookup returns False and discards the whole report,
                    ' even though most of it is already built.
                    ProgDeviceBez = Get_DeviceDesc(CStr(ProgDeviceNr), IsErr)
                    If IsErr = True Then Return False
                    ZECount = ZrDeviceNrs(cnt, 1)
                    LogMsg = ZEStr & AddHk(ProgDeviceBez) & " - " & using1I(LG(142), ZECount)
                    pErrList.AppendLine(LogMsg)
                Next
            End If
            ' This is the only place where ProgIncomplete receives the count. Here it can be zero
            ' or positive.
            ProgCheckInfo = pErrList.ToString
            ProgIncomplete = ProgOkOrIncomplete
            Return True
        End If

' This label is reached by falling out of the If block when the person read failed, or by GoTo
' from the device rights step.
ExitFalse:
        Return False

' This is the shared exit for the known type codes other than "0C". TrsTyp was set by the Select
' Case before the jump, and the result is True with a report.
TrsNotHitagS:
        LogMsg = Format2(LG(1262), using1S(LG(188), AddHk(TrsTyp)))
        pErrList.AppendLine(LogMsg)
        ProgCheckInfo = pErrList.ToString
        Return True

    End Function

    ' RechteAenderungenAnzeigen
    '
    Public Sub RechteAenderungenAnzeigen(ByVal zrInsertCnt As Int32, _
                                         ByVal zrDeleteCnt As Int32, _
                                         ByVal zrUpdateCnt As Int32 _
                                         )
        ' Shows one information box summarising rights changes. Only counts above zero add a line,
        ' joined by AddByVbCrLf in the order insert, delete, update. For example, 3, 0, 2 gives
        ' two lines. When all three are zero or negative, no box is shown.
        Dim Msg As String = ""

        If zrInsertCnt > 0 Then
            Msg = using1I(LG(920), zrInsertCnt)
        End If
        If zrDeleteCnt > 0 Then
            Msg = AddByVbCrLf(Msg, using1I(LG(921), zrDeleteCnt))
        End If
        If zrUpdateCnt > 0 Then
            Msg = AddByVbCrLf(Msg, using1I(LG(922), zrUpdateCnt))
        End If

        ' The Space(16) suffix pads the message text before MsgBox1 shows it.
        If Msg <> "" Then
            MsgBox1(Msg & Space(16), MsgBoxStyle.Information, _
                    AppTitle & " - " & LG(911))
        End If

    End Sub

    ' CheckAndInsertGroupRights
    '
    Public Function CheckAndInsertGroupRights(ByVal ZuoDeviceTyp As String, _
                                              ByVal ZuoDeviceNr As Int32, _
                                              ByVal DeviceNr As Int32, _
                                              ByRef zrInsertCnt As Int32, _
                                              ByRef zrUpdateCnt As Int32, _
                                              ByVal DoCommit As Boolean _
                                             ) As Boolean

        ' Adds rights for every person who reaches DeviceNr through a group on the area device
        ' ZuoDeviceNr. It uses the device's MandantNr, adds to the caller's insert and update
        ' counters without resetting them, and ends with the shared commit block.
        Dim StammNr As Int32
        Dim lastStamm As Int32

        ' With BEREICHGRUPPEN off the function returns True at once. The counters and the
        ' transaction are left untouched, and even with DoCommit True no commit is made.
        If BEREICHGRUPPEN = False Then
            Return True
        End If
        '
        Dim MaxRow As Int32
        Dim ColDat(,) As String = Nothing
        Dim Fields As String
        Dim Where As String
        Dim OrderBy As String
        Dim CountStr As String
        Dim MoreAvailable As Boolean

        Dim DbError As Boolean

        Dim DeviceMndtStr As String
        Fields = "MandantNr"
        Where = "where DeviceNr=" & DeviceNr
        ' The device's MandantNr is read once and passed to every Insert_Device_Rechte call below.
        ' A read error returns False before anything is written.
        DeviceMndtStr = Get_Field("quadalin.Devices", Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        Dim DeviceMndt As Int32
        DeviceMndt = StringToInt(DeviceMndtStr, 0, 0, 0)

        Dim lookTable As String
        Dim VStammsMaxRow As Int32
        Dim Cols As Int32
        Dim rpR As Int32
        Dim VStamm As Boolean
        Dim ValidDeviceNr As Boolean
        Dim AktivDeviceOk As Boolean
        Dim ZeitzonenNr As Int32
        Dim RightOk As Boolean
        Dim ismalF As Boolean
        Dim zrupdateF As Boolean

        ' Only area device types "0A", "0B" and "FF" are handled. Other types jump to lCommit with
        ' DbError False, so with DoCommit True the work already pending on the connection is
        ' committed and True is returned.
        Select Case ZuoDeviceTyp
            Case "0A", "0B", "FF"
            Case Else
                GoTo lCommit
        End Select

        ' The count of link rows for this area device and device sizes the read buffer. A result
        ' of "0" skips to the commit block.
        lookTable = "quadalin.VStamms_BE_GpZuordnung"
        Fields = "count(StammNr)"
        Where = using2I("where AreaDeviceNr=# and DeviceNr=#", _
                                    ZuoDeviceNr, DeviceNr)
        CountStr = Get_Field(lookTable, Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        If CountStr = "0" Then GoTo lCommit
        '
        Fields = "distinct StammNr,ZeitzonenNr"
        OrderBy = "order by StammNr,ZeitzonenNr"
        ' The array is sized from count(StammNr) over all link rows, so it has at least as many
        ' rows as the distinct pairs read next. MaxI keeps it at one row or more.
        VStammsMaxRow = MaxI(valI(CountStr, False), 1)
        Cols = 2
        ReDim ColDat(VStammsMaxRow, Cols)
        ' If this read fails, control goes to lCommit with DbError still False, so the function
        ' ends as a normal no-change run.
        If ReadXRowsXFields(lookTable, Fields, Where, OrderBy, Cols, VStammsMaxRow, _
                            ColDat, 100, MaxRow, MoreAvailable, 0, 0) = False Then GoTo lCommit
        ' lastStamm is only updated inside the debug branch, so outside debug mode it stays 0 and
        ' is not used.
        lastStamm = 0
        VStamm = True
        '
        For rpR = 1 To MaxRow
            StammNr = valI(ColDat(rpR, 1), False)
            '
            If DO_DEBUGMODE = True Then
                If StammNr = lastStamm Then
                    MsgBox1("StammNr: " & StammNr _
                            & " - ZE: " & ColDat(rpR, 2) & " ist doppelt.!", _
                            vbInformation, "DEBUGMODE")
                End If
                lastStamm = StammNr
            End If
            '
            ValidDeviceNr = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError Then Exit For
            ZeitzonenNr = StringToInt(ColDat(rpR, 2), 32, 0, 0)
            AktivDeviceOk = False
            '
            DisableButlerHitagErrMsg = True
            RightOk = Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr, _
                                bediener, DeviceMndt, VStamm, AktivDeviceOk, ValidDeviceNr, False, _
                                ismalF, zrupdateF)
            DisableButlerHitagErrMsg = False
            ' A failed insert is turned into DbError so that the shared block below rolls back
            ' when DoCommit is True.
            If RightOk = False Then
                DbError = True
                Exit For
            End If
            ' ismalF and zrupdateF come back from Insert_Device_Rechte for this row and add one
            ' each to the caller's ByRef counters.
            If ismalF = True Then incrI(zrInsertCnt, 1)
            If zrupdateF = True Then incrI(zrUpdateCnt, 1)
        Next

' Shared tail. On an error it rolls back only when this call owns the transaction (DoCommit True)
' and then returns False. Without an error, DoCommit False returns True and leaves the commit to
' the caller. DoCommit True returns True after a successful Commit, or rolls back and returns
' False when Commit fails.
lCommit:
        ColDat = Nothing

        If DbError = True Then
            If DoCommit = True Then Rollback()
        Else
            If DoCommit AndAlso Not Commit() Then
                Rollback()
            Else
                Return True
            End If
        End If

ExitError:
        Return False

    End Function

    ' CheckAndDeleteGroupRights
    '
    Public Function CheckAndDeleteGroupRights(ByVal DeviceNr As Int32, _
                                       ByRef zrDeleteCnt As Int32, _
                                       ByVal DoCommit As Boolean _
                                      ) As Boolean

        ' Removes rights for every person who reaches DeviceNr through a group on the device's
        ' area device, found in Device_Zuordnung. It uses the device's MandantNr, adds to
        ' zrDeleteCnt, and ends with the same commit block as CheckAndInsertGroupRights.
        If BEREICHGRUPPEN = False Then
            Return True
        End If
        '
        Dim MaxRow As Int32
        Dim ColDat(,) As String = Nothing
        Dim Fields As String
        Dim Where As String
        Dim MoreAvailable As Boolean

        Dim DbError As Boolean

        Dim DeviceMndtStr As String
        Fields = "MandantNr"
        Where = "where DeviceNr=" & DeviceNr
        ' The MandantNr lookup comes first, so a read error returns False before any delete.
        DeviceMndtStr = Get_Field("quadalin.Devices", Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        Dim DeviceMndt As Int32
        DeviceMndt = StringToInt(DeviceMndtStr, 0, 0, 0)

        Dim lookTable As String
        Dim HandheldNrStr As String
        Dim HandheldTyp As String
        Dim CountStr As String
        Dim VStammsMaxRow As Int32
        Dim Cols As Int32
        Dim rpR As Int32

        lookTable = "quadalin.Device_Zuordnung"
        Fields = "HandheldNr"
        Where = "where DeviceNr=" & DeviceNr
        ' HandheldNr from Device_Zuordnung names the area device that this device belongs to.
        HandheldNrStr = Get_Field(lookTable, Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        ' With no area device the function returns True at once, bypassing the commit block even
        ' when DoCommit is True.
        If HandheldNrStr = "" Then Return True
        '
        lookTable = "quadalin.Devices"
        Fields = "DeviceTyp"
        Where = "where DeviceNr=" & HandheldNrStr
        ' The area device's type decides whether group rights apply. As in
        ' CheckAndInsertGroupRights, only "0A", "0B" and "FF" continue, and other types fall into
        ' the commit block.
        HandheldTyp = Get_Field(lookTable, Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        Select Case HandheldTyp
            Case "0A", "0B", "FF"
            Case Else
                GoTo lCommit
        End Select

        lookTable = "quadalin.VStamms_BE_GpZuordnung"
        ' Here the count is of distinct persons, which matches the distinct read below exactly.
        ' MaxI keeps the buffer at one row or more.
        Fields = "count(distinct StammNr)"
        Where = using2S("where AreaDeviceNr=# and DeviceNr=#", _
                                    HandheldNrStr, CStr(DeviceNr))
        CountStr = Get_Field(lookTable, Fields, Where, DbError, False)
        If DbError = True Then GoTo ExitError
        If CountStr = "0" Then GoTo lCommit
        '
        Fields = "distinct StammNr"
        VStammsMaxRow = MaxI(valI(CountStr, False), 1)
        Cols = 1
        ReDim ColDat(VStammsMaxRow, Cols)
        If ReadXRowsXFields(lookTable, Fields, Where, "", Cols, _
                            VStammsMaxRow, _
                            ColDat, 0, MaxRow, MoreAvailable, 0, 0) = False Then
            GoTo lCommit
        End If
        '
        Dim StammNr As Int32
        Dim ValidDeviceNr As Boolean
        ' Every Delete_Device_Rechte call below gets AlleUid True, isgp False and DoCommit False.
        ' The commit decision stays in this function's tail.
        Dim AlleUid As Boolean = True
        Dim isgp As Boolean = False
        Dim iszrdelF As Boolean

        ' DbError from the validity check or a failed delete stops the loop, and the tail then
        ' rolls back if DoCommit is True.
        For rpR = 1 To MaxRow
            StammNr = valI(ColDat(rpR, 1), False)
            ValidDeviceNr = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError = True Then Exit For
            If Delete_Device_Rechte(StammNr, DeviceNr, bediener, _
                                    DeviceMndt, AlleUid, ValidDeviceNr, _
                                    isgp, False, _
                                    iszrdelF) = False Then
                DbError = True
                Exit For
            End If
            ' Only deletes that Delete_Device_Rechte reports through iszrdelF are added to the
            ' caller's counter.
            If iszrdelF = True Then incrI(zrDeleteCnt, 1)
        Next

' Same tail rules as CheckAndInsertGroupRights: the rollback happens only when DoCommit is True,
' and DoCommit False returns True without committing.
lCommit:
        ColDat = Nothing
        '
        If DbError = True Then
            If DoCommit = True Then Rollback()
        Else
            If DoCommit AndAlso Not Commit() Then
                Rollback()
            Else
                Return True
            End If
        End If

ExitError:
        Return False

    End Function

    ' Gruppe_Zuordnung_Aendern
    '
    Public Function Gruppe_Zuordnung_Aendern(ByVal cbData As DataObject, ByVal GruppenNr As Int32) As Boolean

        ' Handles devices dropped on group GruppenNr. Each dropped string is split at "_", and its
        ' last two parts are taken as device type and device number. After the user confirms in
        ' gruppezuoF, each device gets a Device_GpZuordnung row and the group's rights through
        ' Insert_Gruppen_Rechte. Everything runs in one transaction that is committed at the end.
        Dim zrInsertCnt As Int32

        '---------------------------------------------
        ' make sure we have file names to drop...
        '
        If Not cbData.ContainsFileDropList() Then
            ' hm, nothing we can use in the clipboard...
            BeepZ()
            Return False
        End If

        ' get drop list
        Dim files As System.Collections.Specialized.StringCollection
        ' The items are taken from the drop list. Only their text is used, never file contents.
        files = cbData.GetFileDropList()

        Dim filesCnt As Int32
        filesCnt = files.Count
        ' An empty list beeps and returns False, the same as a drop without a file list.
        If filesCnt = 0 Then
            BeepZ()
            Return False
        End If

        Dim ouid As String
        Dim uidArr() As String
        Dim Msg As String
        Dim Desc1 As String
        Dim Desc2 As String
        Dim DeviceDesc As String
        Dim DeviceTypDesc As String
        Dim realDeviceNr As Int32
        Dim MaxIDX As Int32
        Dim xdtyp As String
        Dim DeviceTyp As String

        Dim gDesc As String
        Dim DeviceMndt As Int32

        Dim gnd_rights As Boolean

        Dim IsErr As Boolean
        Dim Dbln As Boolean
        '---------------------------------------------

        gDesc = Format2(LG(899), Get_GroupDesc(CStr(GruppenNr), IsErr))
        ' If the group description cannot be read, the function stops before any dialog is shown.
        If IsErr Then GoTo xExit

        ' One item gets a detailed prompt with its device type and description. Several items get
        ' a generic prompt built from the main window title.
        If filesCnt = 1 Then

            ' Each item must contain at least one "_", because both the last part and the one
            ' before it are indexed. For example, "a_b_21_105" gives the type "21" and the device
            ' number "105".
            uidArr = Split(cbData.GetFileDropList()(0), "_", -1, CompareMethod.Text)
            MaxIDX = UBound(uidArr)

            xdtyp = uidArr(MaxIDX - 1)
            DeviceTypDesc = Get_DeviceTypDesc(xdtyp, IsErr)
            If IsErr Then GoTo xExit

            DeviceDesc = Get_DeviceDesc(uidArr(MaxIDX), IsErr)
            If IsErr Then GoTo xExit
            Desc2 = Format2(DeviceTypDesc, DeviceDesc)

            Msg = using2S(LG(1000), Desc2, gDesc)
        Else
            ' Two spaces match no case in the icon table below, so a multi-item drop leaves the
            ' dialog picture unchanged.
            xdtyp = "  "
            Msg = using2S(LG(1002), els5F.lblTitle.Text, gDesc)
        End If
        '
        gruppezuoF.lblInfo(0).Text = Msg
        ' The three info labels are filled before ShowDialog, so the dialog shows them when it
        ' opens.
        gruppezuoF.lblInfo(1).Text = _
                LG(1089) & "..."
        Msg = LG(1090)
        gruppezuoF.lblInfo(2).Text = Msg
        '
        '-------------------------------------------------

        Dim res As DialogResult
        Dim rp As Int32
        Dim DeviceRights As Int32
        Dim NewZeitzonenNr As Int32
        Dim GruppenBez As String

        Dim lResult As Int32

        ' Maps the device type code to an image index in els5F.imgLargeIcons. For example, "13"
        ' gives 20 and "22" gives 69. Codes not listed give 0, and the picture is then left
        ' unchanged.
        Select Case xdtyp
            Case "11" : lResult = 3
            Case "12" : lResult = 6
            Case "13" : lResult = 20
            Case "14" : lResult = 24
            Case "15" : lResult = 38
            Case "16" : lResult = 43
            Case "18" : lResult = 48
            Case "21", "22" : lResult = 69
            Case "26", "2E", "2F", "32", "34", "36", "3C", "3E" : lResult = 57
            Case "3F" : lResult = 67
            Case "40", "41", "49", "4B", "4D", "4F" : lResult = 63
            Case "42" : lResult = 71
            Case "47", "48" : lResult = 72
            Case "28", "29" : lResult = 75
            Case "50", "53", "58", "5C" : lResult = 63
            Case "62" : lResult = 57
            Case "71" : lResult = 69
            Case Else : lResult = 0
        End Select
        If lResult > 0 Then gruppezuoF.pic(0).Image = els5F.imgLargeIcons.Images(lResult)

        ' DoEvents runs right after the modal dialog closes. Any result other than OK unloads the
        ' form and returns False before any database write.
        res = gruppezuoF.ShowDialog()
        DoEvents(False)

        If res <> Windows.Forms.DialogResult.OK Then
            gruppezuoF.Unload()
            GoTo xExit
        End If

        ' Every dropped device is linked with the fixed ZeitzonenNr 32. No time zone choice from
        ' the dialog is read.
        NewZeitzonenNr = 32
        gruppezuoF.Unload()

        ' Get_GruppenName50 sets DeviceMndt by reference to the group's MandantNr. That value goes
        ' into every inserted link row, and it stays 0 when the group row is missing.
        GruppenBez = Get_GruppenName50(GruppenNr, DeviceMndt, IsErr)
        If IsErr = True Then GoTo xExit

        ' The drop list collection is zero-based, hence files(rp - 1) for rp running from 1 to
        ' filesCnt.
        For rp = 1 To filesCnt
            uidArr = Split(files(rp - 1), "_", -1, CompareMethod.Text)
            MaxIDX = UBound(uidArr)

            DeviceTyp = uidArr(MaxIDX - 1)

            ' The device number is the last "_" part. DeviceTyp from the part before it is read
            ' here but not used later in the loop.
            realDeviceNr = valI(uidArr(MaxIDX), False)
            DeviceDesc = Get_LeserName50(realDeviceNr)
            ' Builds the values list in table column order: group, device, time zone, now(*),
            ' operator name with single quotes doubled, and then MandantNr. The column order of
            ' Device_GpZuordnung must match this sequence.
            Msg = CStr(GruppenNr) & ", " & CStr(realDeviceNr) & ", " & CStr(NewZeitzonenNr) & ", "
            Msg = Msg & "now(*), '" & Replace(bediener, "'", "''") & "'"
            Msg = Msg & ", " & CStr(DeviceMndt)
            ouid = using2S("insert into # values (#)", _
                            "quadalin.Device_GpZuordnung", _
                            Msg)
            Desc1 = Get_LeserName50(realDeviceNr) & " - " & GruppenBez
            ' The insert runs with DoCommit False so that all items share the one transaction. A
            ' failure sets IsErr and leaves the loop.
            If SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", Desc1, ouid, _
                                       -193, Dbln, bediener, DeviceMndt, False) = False Then
                IsErr = True
                Exit For
            End If
            ' When SQL_ExecInsertStatement returns Dbln True for this item, the rights step is
            ' skipped and the loop moves on to the next dropped device.
            If Dbln = True Then GoTo Next_DeviceNr

            Dim DeviceMandant As Int32
            ' The rights are inserted with the device's own Mandant, which can differ from the
            ' group's Mandant used in the link row above.
            DeviceMandant = Get_Device_Mandant(realDeviceNr, IsErr)
            If IsErr = True Then Exit For
            gnd_rights = Insert_Gruppen_Rechte(GruppenNr, realDeviceNr, _
                                               NewZeitzonenNr, DeviceMandant, _
                                               False, _
                                               DeviceRights)
            If gnd_rights = False Then
                IsErr = True
                Exit For
            End If
            ' DeviceRights receives the number of rights inserted for this device, and the total
            ' drives the message after commit.
            incrI(zrInsertCnt, DeviceRights)

Next_DeviceNr:
        Next
        '
        If IsErr = True Then
            ' One failure undoes the links and rights of every item, including those already
            ' processed in this run.
            Rollback()
            GoTo xExit
        Else
            If Not Commit() Then
                Rollback()
                GoTo xExit
            End If

            ' The message depends on the total: 0 shows LG(1083), 1 shows LG(1081), and any other
            ' count is placed into LG(1082).
            Select Case zrInsertCnt
                Case 0
                    Msg = LG(1083)
                Case 1
                    Msg = LG(1081)
                Case Else
                    Msg = using1I(LG(1082), zrInsertCnt)
            End Select

            MsgBox1(Msg, vbInformation, "")

        End If
        '
        Return True

xExit:
        Return False

    End Function

    ' Execute_Groupdev
    '
    Public Sub Execute_Groupdev(ByVal GroupSelect As String)

        ' In Mandant view this command is only allowed when Mandant0_AllOk is set. Otherwise a
        ' debug message is shown and nothing happens.
        If ShowMandant Then
            If Mandant0_AllOk = False Then
                MsgBoxDbg("Invalid call to Execute_Groupdev(): (ShowMandant=True)", MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        End If

        Dim iResult As Int32
        Dim dResult As Int32
        Dim tWhere As String
        Dim Msg As String = ""
        tWhere = ""
        ' An empty GroupSelect means all groups. Otherwise GroupSelect is placed as it is into the
        ' where clause and must be a number in text form.
        If GroupSelect <> "" Then
            tWhere = "where GruppenNr=" & GroupSelect
        End If
        Dim IsErr As Boolean
        ' With no matching group, an info box is shown and the sub returns before connecting.
        dResult = Get_Count("quadalin.Gruppen", tWhere, 0, IsErr)
        If IsErr = True Then Exit Sub
        If dResult = 0 Then
            MsgBox1(LG(928), MsgBoxStyle.Information, "")
            Exit Sub
        End If
        ' The early exits above return before connecting. From here on every path reaches
        ' DisconnectQuadalin.
        If ConnectAsQuadalin() = False Then GoTo xExit
        ' The form's Tag values carry data both ways. The form Tag and lstGroups.Tag pass in the
        ' group count and the selection. After OK, cmdOk.Tag and cmdEsc.Tag are read back as
        ' numbers, so the form is expected to replace the seeded "Key_Stamms" and "0".
        grantgroupF.Tag = CStr(dResult)
        grantgroupF.lstGroups.Tag = GroupSelect
        grantgroupF.cmdOk.Tag = "Key_Stamms"
        grantgroupF.cmdEsc.Tag = "0"
        Dim res As DialogResult
        res = grantgroupF.ShowDialog()
        DoEvents(False)
        ' The first count picks the LG(1083), LG(1081) or LG(1082) message, as in
        ' Gruppe_Zuordnung_Aendern. A second count above zero adds a separate paragraph, with
        ' LG(319) for exactly one and LG(320) with the number otherwise.
        If res = Windows.Forms.DialogResult.OK Then
            iResult = valI(CStr(grantgroupF.cmdOk.Tag), False)
            Select Case iResult
                Case 0
                    Msg = LG(1083)
                Case 1
                    Msg = LG(1081)
                Case Else
                    Msg = using1I(LG(1082), iResult)
            End Select
            iResult = valI(CStr(grantgroupF.cmdEsc.Tag), False)
            If iResult > 0 Then
                Msg = Msg & vbCrLf & vbCrLf
                If iResult = 1 Then
                    Msg = Msg & LG(319)
                Else
                    Msg = Msg & using1I(LG(320), iResult)
                End If
                Msg = Msg & vbCrLf & LG(321)
            End If
            MsgBox1(Msg, MsgBoxStyle.Information, "")
        End If
        grantgroupF.Unload()
        '
xExit:
        ' This point is reached after the form has been unloaded, or directly when
        ' ConnectAsQuadalin fails.
        DisconnectQuadalin()

    End Sub

    ' Get_NextFreeGruppenNr
    '
    Public Function Get_NextFreeGruppenNr(ByVal DoCommit As Boolean) As Int32

        ' Returns the next group number as one more than the larger of the maximum in Gruppen and
        ' the stored value in GruppenNrX, and writes that number back to GruppenNrX. For example,
        ' maxima of 12 and 15 give 16, and GruppenNrX becomes 16. Two calls before a group is
        ' saved therefore return different numbers. It returns 0 on any read or update failure.
        Dim Maxgruppe_Nrx As Int32
        Dim MaxgruppeNr As Int32
        Dim NextFreeGruppenNr As Int32
        Dim DbError As Boolean
        Dim xWhere As String

        MaxgruppeNr = Get_Result("quadalin.Gruppen", _
                                 "max(GruppenNr)", "", DbError)
        If DbError = True Then GoTo ErrorExit

        Maxgruppe_Nrx = Get_Result("quadalin.GruppenNrX", _
                                   "max(GruppenNr)", "", DbError)
        If DbError = True Then GoTo ErrorExit

        Dim IsMemberOf As Boolean
        NextFreeGruppenNr = MaxI(MaxgruppeNr, Maxgruppe_Nrx) + 1

        ' The update has no where clause, so every row of GruppenNrX is set to the new number.
        ' DoCommit is passed through and decides whether the update is committed here.
        xWhere = "update quadalin.GruppenNrX set GruppenNr=" _
                 & NextFreeGruppenNr
        If SQL_ExecUpdateStatement("GruppenNrX", "", "", xWhere, 0, _
                                   IsMemberOf, "", -1, DoCommit) = True Then
            Return NextFreeGruppenNr
        End If

ErrorExit:
        Return 0

    End Function

    ' Get_GroupDesc
    '
    Public Function Get_GroupDesc(ByVal GruppenNr As String, ByRef DbError As Boolean) As String
        ' Reads Beschreibung for one group. GruppenNr is a string placed directly into the where
        ' clause, so it must hold a plain number.
        Dim ReturnData As String
        ReturnData = Get_Field("quadalin.Gruppen", "Beschreibung", _
                               "where GruppenNr=" & GruppenNr, DbError, False)
        Return ReturnData
    End Function

    ' GruppeName
    '
    Public Function GruppeName(ByVal GruppenNr As Int32, ByVal GruppeBez As String, _
                       ByVal GroupDesc As String) As String

        ' Builds a display name from a description and a bracketed identifier. The bracket shows
        ' GruppeBez when present and otherwise the group number. For example, "Hall", "" and 7
        ' give "Hall [" & LG(903) & ": 7]". An empty description leaves only the bracket.
        Dim Retval As String
        Dim GruppenId As String

        If GruppeBez = "" Then
            GruppenId = "[" & LG(903) & ": " & GruppenNr & "]"
        Else
            GruppenId = "[" & gruppe & ": " & GruppeBez & "]"
        End If
        If GroupDesc = "" Then
            Retval = GruppenId
        Else
            Retval = GroupDesc & " " & GruppenId
        End If
        Return Retval

    End Function

    '
    ' GruppeName50(Beschreibung)
    '
    Public Function GruppenName50(ByVal GruppenNr As Int32, _
                                  ByVal GruppeBez As String, _
                                  ByVal GroupDesc As String) As String

        ' The length passed to fmStrL is the shorter of the text length and 50, so a longer
        ' description is cut to 50 characters before GruppeName builds the display name.
        Dim t_Desc As String
        t_Desc = fmStrL(GroupDesc, MinI(Len(GroupDesc), 50))

        Return GruppeName(GruppenNr, GruppeBez, t_Desc)

    End Function

    ' Get_GruppenName50
    '
    Public Function Get_GruppenName50(ByVal GruppenNr As Int32, ByRef MandantNr As Int32, ByRef DbError As Boolean) As String
        ' Reads description, GP_C4 and MandantNr for one group. A failed read returns "" with
        ' DbError True. A missing row returns LG(904) and the number with DbError False and leaves
        ' MandantNr as the caller had it. A found row sets MandantNr and returns the 50-character
        ' display name.
        DbError = False
        Dim UseTable As String
        Dim ReadColumns As String
        Dim Bezeichnung As String
        Dim GpBez As String
        Dim WhereStr As String
        ' data values
        Dim ColDat(,) As String
        Dim RowsDone As Int32
        Const Cols As Int32 = 3
        Const MaxRows As Int32 = 1
        ReDim ColDat(MaxRows, Cols)
        UseTable = "quadalin.Gruppen"
        ReadColumns = "Beschreibung,GP_C4,MandantNr"
        WhereStr = "where GruppenNr=" & GruppenNr
        Dim MoreAvailable As Boolean

        If ReadXRowsXFields(UseTable, ReadColumns, WhereStr, "", Cols, MaxRows, _
                         ColDat, 100, RowsDone, MoreAvailable, 0, 0) = False Then
            DbError = True
            Return ""
        End If

        If RowsDone = 0 Then
            ColDat = Nothing
            Return LG(904) & ": " & GruppenNr
        End If

        Bezeichnung = ColDat(1, 1)
        GpBez = ColDat(1, 2)
        MandantNr = valI(ColDat(1, 3), False)
        ColDat = Nothing

        ' GP_C4 becomes the bracketed identifier and Beschreibung the leading text, matching the
        ' argument order of GruppenName50.
        Return GruppenName50(GruppenNr, GpBez, Bezeichnung)

    End Function

    '
    ' Get_Gruppe_RechteCount
    '
    Private Function Get_Gruppe_RechteCount(ByVal GruppenNr As Int32, _
                                            ByRef DbError As Boolean _
                                           ) As Int32
        ' Counts person-device rows for the group, less the rows of other groups that involve both
        ' a device and a person of this group. Delete_Gruppe shows the result in its confirmation
        ' prompt. For example, 10 rows in this group and 3 matching rows in other groups give 7. A
        ' read error returns 0 with DbError set.
        Dim lhookup As String
        Dim StammLook As String
        Dim VirtualDeviceLook As String
        '
        If BEREICHGRUPPEN Then
            ' With BEREICHGRUPPEN on, both lookups use the *_BE_* tables. Otherwise they use the
            ' plain group tables.
            StammLook = "quadalin.VStamms_BE_GpZuordnung"
            VirtualDeviceLook = "quadalin.VDevice_BE_GpZuordnung"
        Else
            StammLook = "quadalin.VStamms_GpZuordnung"
            VirtualDeviceLook = "quadalin.VDevice_GpZuordnung"
        End If
        '
        Dim allCnt As Int32
        Dim gpCnt As Int32
        Dim allSelect As String
        Dim gpSelect As String
        Dim Where As String

        lhookup = "count(StammNr)"
        Where = "where GruppenNr=" & GruppenNr
        allCnt = Get_Result(StammLook, lhookup, Where, DbError)
        If DbError Then Return 0

        ' Two subselects restrict the second count to devices and persons of this group.
        gpSelect = using2S("select DeviceNr from # #", VirtualDeviceLook, Where)
        allSelect = using2S("select StammNr from # #", StammLook, Where)

        ' The second count looks only at rows whose GruppenNr differs from this group.
        Where = "where GruppenNr <> " & GruppenNr
        Where = Where & " and DeviceNr in (" & gpSelect & ") and StammNr in (" & allSelect & ")"
        gpCnt = Get_Result(StammLook, lhookup, Where, DbError)
        If DbError Then Return 0

        Return allCnt - gpCnt

    End Function

    ' Update_Gruppen_Rechte
    '
    Public Function Update_Gruppen_Rechte(ByVal GruppenNr As Int32, _
                                          ByVal xxDeviceNr As Int32, _
                                          ByVal ZeitzonenNr As Int32, _
                                          ByVal DeviceMndt As Int32, _
                                          ByVal DoCommit As Boolean, _
                                          ByRef zrInsertCnt As Int32, _
                                          ByRef zrUpdateCnt As Int32 _
                                         ) As Boolean
        ' Adds or updates rights with ZeitzonenNr for the group's persons on one device (or, with
        ' BEREICHGRUPPEN, one area device), leaving out persons who are also reached there through
        ' another group. It adds to the caller's counters and ends with the shared DoCommit tail.
        Dim MaxRows As Int32
        Dim ColDat(,) As String
        Dim Fields As String
        Dim uWhere As String
        Dim SubSelect As String
        Dim OrderBy As String
        Dim lookTable As String
        Dim MoreAvailable As Boolean

        Dim StammCount As Int32
        Dim DeviceNr As Int32
        Dim StammNr As Int32
        Dim DbError As Boolean

        ' The read buffer starts at the total number of persons. In BEREICHGRUPPEN mode it is
        ' replaced by the number of link rows for this area device and group.
        StammCount = Get_Count("quadalin.Stamms", "", 1, DbError)
        If DbError = True Then GoTo ErrorExit
        '
        If BEREICHGRUPPEN = True Then
            ' The subselect collects persons linked to the same area device through other groups.
            ' The final filter keeps this group's rows and removes those persons.
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
            uWhere = using2I("where AreaDeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            SubSelect = using2S("select StammNr from # #", lookTable, uWhere)
            uWhere = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
            StammCount = Get_Count(lookTable, uWhere, 1, DbError)
            If DbError = True Then GoTo ErrorExit
        Else
            ' In the plain mode the same logic works on DeviceNr instead of AreaDeviceNr, and the
            ' buffer keeps the total person count.
            lookTable = "quadalin.VStamms_GpZuordnung"
            uWhere = using2I("where DeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            SubSelect = using2S("select StammNr from # #", lookTable, uWhere)
            uWhere = using2I("where DeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        End If
        '
        Fields = "distinct StammNr,DeviceNr"
        ' For example, area device 7 and group 3 give "where AreaDeviceNr=7 and GruppenNr=3 and
        ' not StammNr in (select StammNr from ... where AreaDeviceNr=7 and GruppenNr <> 3)".
        uWhere = using2S("# and not StammNr in (#)", uWhere, SubSelect)
        OrderBy = "order by DeviceNr,StammNr"
        ReDim ColDat(StammCount, 2)
        If ReadXRowsXFields(lookTable, Fields, _
                            uWhere, OrderBy, 2, StammCount, ColDat, 100, _
                            MaxRows, MoreAvailable, 0, 0) = True Then
            Dim rpR As Int32
            Dim TrsValid As Boolean
            Dim rpInsertOk As Boolean
            Dim rpUpdateOk As Boolean
            ' VStamm and AktivDeviceOk are True for every row. CheckAndInsertGroupRights and
            ' Insert_Gruppen_Rechte instead pass AktivDeviceOk as False for each row.
            Dim VStamm As Boolean = True
            Dim AktivDeviceOk As Boolean = True

            For rpR = 1 To MaxRows
                StammNr = valI(ColDat(rpR, 1), False)
                DeviceNr = valI(ColDat(rpR, 2), False)
                TrsValid = Check_Stamm_Gueltig(StammNr, DbError)
                If DbError Then Exit For
                If Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr, _
                                     bediener, DeviceMndt, VStamm, _
                                     AktivDeviceOk, TrsValid, False, _
                                     rpInsertOk, rpUpdateOk) = False Then
                    DbError = True
                    Exit For
                End If
                ' Inserts and updates are counted separately. Both counters are added to, never
                ' reset.
                If rpInsertOk = True Then incrI(zrInsertCnt, 1)
                If rpUpdateOk = True Then incrI(zrUpdateCnt, 1)
            Next
        End If
        ' A failed read skips the loop with DbError False, so the tail treats the call as
        ' successful.
        ColDat = Nothing
        If DbError = True Then
            If DoCommit = True Then Rollback()
        Else
            If DoCommit AndAlso Not Commit() Then
                Rollback()
            Else
                Return True
            End If
        End If
ErrorExit:
        Return False

    End Function

    ' Insert_Gruppen_Zuordnung
    '
    Public Function Insert_Gruppen_Zuordnung(ByVal StammNr As Int32, _
                                             ByVal GruppenNr As Int32, _
                                             ByVal uid As String, _
                                             ByVal DoCommit As Boolean _
                                            ) As Boolean

        ' Adds one person to a group. The group's MandantNr, set by reference in
        ' Get_GruppenName50, goes into the new row, and the log text pairs the card name with the
        ' group name.
        Dim llstr As String
        Dim Desc1 As String
        Dim MandantNr As Int32
        Dim Dbln As Boolean
        Dim IsErr As Boolean
        Dim req As String

        Desc1 = Get_KartenName50(StammNr) & " - " & _
                Get_GruppenName50(GruppenNr, MandantNr, IsErr)
        If IsErr = True Then GoTo _Exit
        '
        llstr = CStr(StammNr) & ", " & CStr(GruppenNr) & ", "
        ' The uid is written with its single quotes doubled, and the same uid is passed as
        ' operator to the logged insert.
        llstr = llstr & "now(*), '" & Replace(uid, "'", "''") & "'"
        llstr = llstr & ", " & CStr(MandantNr)
        req = using2S("insert into # values (#)", _
                        "quadalin.Gruppen_Zuordnung", llstr)
        ' DoCommit is passed through, so with False the row stays in the caller's open
        ' transaction.
        If SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", Desc1, req, _
                               -193, Dbln, uid, MandantNr, DoCommit) = False Then
            GoTo _Exit
        End If

        Return True

_Exit:
        Return False

    End Function

    ' GroupDeviceDeleteOk
    '
    Public Function GroupDeviceDeleteOk(ByVal DeviceNr As Int32, _
                                        ByVal StammNr As Int32, _
                                        ByRef DbError As Boolean _
                                       ) As Boolean

        ' Returns True only when no group links this person to this device. A read error returns
        ' False with DbError set, so callers must check DbError before reading False as "still
        ' linked".
        Dim request As String
        Dim lookTable As String
        Dim GpZuordnung As String

        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VStamms_GpZuordnung"
        End If
        request = "where StammNr=" & StammNr & _
                    " and DeviceNr=" & DeviceNr
        ' Under USE_MSSQL or USE_FBSQL the distinct group numbers come from Get_FieldList. Other
        ' back ends use the list() aggregate in one Get_Field call. Both paths only test whether
        ' the result is empty.
        If USE_MSSQL Or USE_FBSQL Then
            GpZuordnung = Get_FieldList(lookTable, "distinct GruppenNr", request, DbError, False)
        Else
            GpZuordnung = Get_Field(lookTable, "list(distinct GruppenNr)", request, DbError, False)
        End If
        If DbError = True Then Return False
        If GpZuordnung = "" Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Delete_Device_GpZuordnung
    '
    Public Function Delete_Device_GpZuordnung( _
                            ByVal DeviceNr As Int32, _
                            ByVal uid As String, _
                            ByVal MandantNr As Int32, _
                            ByVal DoCommit As Boolean _
                                ) As Boolean

        ' Deletes all group links of one device. MandantNr 0 means no Mandant filter. For example,
        ' device 12 with MandantNr 3 gives "DELETE FROM ... where DeviceNr=12 and MandantNr=3".
        ' The log entry uses the reader name.
        Dim LookTable As String
        Dim DeviceKey As String
        Dim xWhere As String
        Dim xError As Boolean
        Dim xScript As String

        LookTable = "quadalin.Device_GpZuordnung"

        xWhere = "where DeviceNr=" & DeviceNr
        If MandantNr <> 0 Then
            xWhere = xWhere & " and MandantNr=" & MandantNr
        End If

        xScript = using2S("DELETE FROM # #", LookTable, xWhere)
        DeviceKey = Get_LeserName50(DeviceNr)
        If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", DeviceKey, xScript, 100, _
                                   xError, uid, MandantNr, DoCommit) = False Then
            Return False
        End If

        Return True

    End Function

    ' Delete_Gruppen_Zuordnung
    '
    Public Function Delete_Gruppen_Zuordnung(ByVal StammNr As Int32, _
                                             ByVal GruppenNr As Int32, _
                                             ByVal DoCommit As Boolean _
                                                ) As Boolean

        ' Removes one person from one group. The group lookup comes first because it provides both
        ' the log text and the MandantNr passed to the logged delete. A failed lookup returns
        ' False before deleting.
        Dim Request As String
        Dim lWhere As String
        Dim Desc1 As String
        Dim MandantNr As Int32
        Dim IsErr As Boolean
        Dim DelErr As Boolean

        Desc1 = Get_KartenName50(StammNr) & " - " & _
                Get_GruppenName50(GruppenNr, MandantNr, IsErr)
        If IsErr = True Then GoTo _Exit

        lWhere = "where StammNr=" & StammNr & _
                        " and GruppenNr=" & GruppenNr
        Request = using2S("delete from # #", "quadalin.Gruppen_Zuordnung", lWhere)

        If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", Desc1, Request, 100, _
                                    DelErr, bediener, MandantNr, DoCommit) = False Then
            Return False
        End If
        Return True

_Exit:
        Return False

    End Function

    ' Insert_Gruppen_Rechte
    '
    Public Function Insert_Gruppen_Rechte(ByVal GruppenNr As Int32, _
                                          ByVal xxDeviceNr As Int32, _
                                          ByVal ZeitzonenNr As Int32, _
                                          ByVal DeviceMndt As Int32, _
                                          ByVal DoCommit As Boolean, _
                                          ByRef zrInsertCnt As Int32 _
                                         ) As Boolean

        ' Adds rights for every distinct person-device pair of the group (in BEREICHGRUPPEN mode,
        ' only on area device xxDeviceNr) with ZeitzonenNr. Only inserts are added to zrInsertCnt.
        ' It ends with the shared DoCommit tail.
        Dim MaxRows As Int32
        Dim ColDat(,) As String = Nothing
        Dim Fields As String
        Dim xWhere As String
        Dim lookTable As String
        Dim MoreAvailable As Boolean

        Dim StammCount As Int32
        Dim DeviceNr As Int32
        Dim StammNr As Int32
        Dim DbError As Boolean

        ' The read buffer starts at the total number of persons, because the pairs can outnumber
        ' the rows.
        StammCount = Get_Count("quadalin.Stamms", "", 1, DbError)
        If DbError = True Then GoTo ErrorExit

        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
            xWhere = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        Else
            ' In the plain mode xxDeviceNr is not used, and the rows cover every device of the
            ' group.
            lookTable = "quadalin.VStamms_GpZuordnung"
            xWhere = "where GruppenNr=" & GruppenNr
        End If

        Fields = "distinct StammNr,DeviceNr"
        ' The whole read is repeated with 100 more rows while MoreAvailable is True. For example,
        ' 250 persons and 320 pairs lead to a second read with room for 350 rows, which returns
        ' all 320.
        Do
            ReDim ColDat(StammCount, 2)
            If ReadXRowsXFields(lookTable, Fields, _
                                xWhere, "", 2, StammCount, ColDat, 100, _
                                MaxRows, MoreAvailable, 0, 0) = False Then
                GoTo lCommit
            End If
            ' MaxRows after the last pass is the row count used by the loop.
            If MoreAvailable = False Then Exit Do
            incrI(StammCount, 100)
        Loop

        Dim rpR As Int32
        Dim TrsValid As Boolean
        Dim rpInsert As Boolean
        Dim updRecordOk As Boolean
        Dim AktivDeviceOk As Boolean
        Dim MaxTrsMsg As Boolean

        For rpR = 1 To MaxRows
            StammNr = valI(ColDat(rpR, 1), False)
            DeviceNr = valI(ColDat(rpR, 2), False)
            ' When Check_MaxTransponder returns False, the loop ends without setting DbError.
            ' Rights inserted up to that row are kept, and with DoCommit True they are committed.
            If Not HANDHELD1.Check_MaxTransponder(DeviceNr, StammNr, MaxTrsMsg) Then
                Exit For
            End If
            TrsValid = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError Then Exit For
            ' AktivDeviceOk is reset to False before every call, so each row starts from the same
            ' input value.
            AktivDeviceOk = False
            If Insert_Device_Rechte(StammNr, DeviceNr, ZeitzonenNr, _
                                bediener, DeviceMndt, True, AktivDeviceOk, _
                                TrsValid, False, rpInsert, updRecordOk) = False Then
                DbError = True
                Exit For
            End If
            ' Updates reported through updRecordOk are not counted here.
            If rpInsert = True Then incrI(zrInsertCnt, 1)
        Next

lCommit:
        ColDat = Nothing

        If DbError = True Then
            If DoCommit = True Then Rollback()
        Else
            If DoCommit AndAlso Not Commit() Then
                Rollback()
            Else
                Return True
            End If
        End If

ErrorExit:
        Return False

    End Function

    ' Delete_Gruppen_Rechte
    '
    Public Function Delete_Gruppen_Rechte(ByVal GruppenNr As Int32, _
                                          ByVal xxDeviceNr As Int32, _
                                          ByVal MandantNr As Int32, _
                                          ByVal DoCommit As Boolean, _
                                          ByRef zrDeleteCnt As Int32 _
                                           ) As Boolean

        ' Deletes rights for the group's persons on one device (or area device) unless they reach
        ' it through another group too. It grows the buffer the same way as Insert_Gruppen_Rechte
        ' and ends with the shared DoCommit tail. Delete_Gruppe calls it once for each linked
        ' device before removing the links.
        Dim MaxRows As Int32
        Dim ColDat(,) As String = Nothing
        Dim Fields As String
        Dim uWhere As String
        Dim lookTable As String
        Dim MoreAvailable As Boolean

        Dim StammCount As Int32
        Dim DeviceNr As Int32
        Dim StammNr As Int32
        Dim DbError As Boolean

        StammCount = Get_Count("quadalin.Stamms", "", 1, DbError)
        If DbError = True Then GoTo ErrorExit

        If BEREICHGRUPPEN = True Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
            uWhere = using2I("where AreaDeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            ' Fields holds the subselect text here, not a column list. It is overwritten with the
            ' real columns after it has been built into uWhere.
            Fields = using2S("select StammNr from # #", lookTable, uWhere)
            uWhere = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        Else
            lookTable = "quadalin.VStamms_GpZuordnung"
            uWhere = using2I("where DeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            Fields = using2S("select StammNr from # #", lookTable, uWhere)
            uWhere = using2I("where DeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        End If

        ' For example, device 9 and group 4 in plain mode give "where DeviceNr=9 and GruppenNr=4
        ' and not StammNr in (select StammNr from ... where DeviceNr=9 and GruppenNr <> 4)".
        uWhere = using2S("# and not StammNr in (#)", uWhere, Fields)

        Fields = "distinct StammNr,DeviceNr"
        ' The buffer grows by 100 rows per pass until MoreAvailable is False, as in
        ' Insert_Gruppen_Rechte.
        Do
            ReDim ColDat(StammCount, 2)
            If ReadXRowsXFields(lookTable, Fields, _
                                uWhere, "", 2, StammCount, ColDat, 100, _
                                MaxRows, MoreAvailable, 0, 0) = False Then
                GoTo lCommit
            End If
            If MoreAvailable = False Then Exit Do
            incrI(StammCount, 100)
        Loop

        Dim rpR As Int32
        Dim TrsValid As Boolean
        Dim OkDel As Boolean
        ' AlleUid True and isgp False are the same for every delete call in this function.
        Dim AlleUid As Boolean = True
        Dim isgp As Boolean = False

        For rpR = 1 To MaxRows
            StammNr = valI(ColDat(rpR, 1), False)
            DeviceNr = valI(ColDat(rpR, 2), False)
            TrsValid = Check_Stamm_Gueltig(StammNr, DbError)
            If DbError Then Exit For
            If Delete_Device_Rechte(StammNr, DeviceNr, bediener, MandantNr, _
                                    AlleUid, TrsValid, _
                                    isgp, False, _
                                    OkDel) = False Then
                DbError = True
                Exit For
            End If
            ' Only deletes reported through OkDel count toward the caller's zrDeleteCnt.
            If OkDel = True Then incrI(zrDeleteCnt, 1)
        Next

lCommit:
        ColDat = Nothing

        If DbError Then
            If DoCommit Then Rollback()
        Else
            If DoCommit AndAlso Not Commit() Then
                Rollback()
            Else
                Return True
            End If
        End If

ErrorExit:
        Return False

    End Function

    ' Get_GruppenShort_lv1
    '
    Public Function Get_GruppenShort_lv1(ByVal lv1 As cyvilor.ctrl_lv) As Boolean

        ' Fills lv1 with one item per group. It builds the column headers on the scratch list
        ' els5F.lvCol, copies them to lv1, counts the groups, and then reads and adds them. A
        ' count of zero leaves lv1 with headers only and returns True.
        Dim ColDat(,) As String
        Dim Fields As String
        Dim nNode As System.Windows.Forms.ListViewItem
        Dim whereExpr As String
        Dim lookTable As String
        Dim setTag As String
        Dim retxx As Boolean
        Dim MaxGpBezLen As Int32
        Dim OrderBy As String
        Dim DbError As Boolean

        MaxGpBezLen = Get_GruppeBezLen(DbError)
        If DbError = True Then GoTo ErrorExit
        '
        With els5F.lvCol
            ' The headers are set up on els5F.lvCol first and then copied to lv1 by
            ' CopyColumnHeaders.
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(907), CPixelsX(2100))
            .SetColumnTag("desc")
            ' The GP_C4 column width is 105 units per character of the longest value, with at
            ' least 1200. For example, 20 characters give 2100 before CPixelsX converts the value.
            .ColumnHeaders.Add(gruppe, CPixelsX(MaxI(1200, MaxGpBezLen * 105)))
            .SetColumnTag("grup")

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If

            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv1)
        '
        lookTable = "quadalin.Gruppen"
        Fields = "count(*)"
        whereExpr = ""
        OrderBy = ""
        '
        Dim cRows As Int32
        Dim GroupCount As Int32
        Dim Found As Boolean

        Const Cols As Int32 = 1
        Const MaxRow1 As Int32 = 1
        ReDim ColDat(MaxRow1, Cols)

        ' CheckMandant is set to True before each of the two reads in this function.
        CheckMandant = True
        retxx = ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, _
                                     Cols, MaxRow1, _
                                     ColDat, 100, _
                                     cRows, Found, 0, 0)
        If retxx = False Then GoTo ErrorExit

        ' count(*) arrives as text in row 1, column 1, and the same number then sizes the buffer
        ' for the full read.
        GroupCount = valI(ColDat(1, 1), False)
        Select Case GroupCount
            Case 0
                ColDat = Nothing
                Return True
            Case Else
        End Select
        '
        Fields = "Beschreibung,GruppenNr,GP_C4,MandantNr"
        whereExpr = ""
        OrderBy = "order by MandantNr,Beschreibung,GP_C4,GruppenNr"

        Const Cols0 As Int32 = 4
        Dim rowCount As Int32
        Dim rp As Int32

        ReDim ColDat(GroupCount, Cols0)

        CheckMandant = True
        retxx = ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, _
                                     Cols0, GroupCount, _
                                     ColDat, 100, _
                                     rowCount, Found, 0, 0)
        If retxx = False Then GoTo ErrorExit
        '
        For rp = 1 To rowCount
            ' The item key is "tvlv-gruppe_" followed by the group number. The subitems must be
            ' added in header order: GP_C4 first, then MandantNr only when ShowMandant added that
            ' column.
            setTag = "tvlv-gruppe_" & ColDat(rp, 2)
            nNode = lv1.ListItems.Add(setTag, ColDat(rp, 1), ICON_GRUPPE)
            nNode.SubItems.Add(ColDat(rp, 3))
            If ShowMandant Then
                nNode.SubItems.Add(ColDat(rp, 4))
            End If
        Next
        ColDat = Nothing
        nNode = Nothing
        '
        If lv1.View = System.Windows.Forms.View.List Then
            ' In List view the first column width is min(max(140, width \ 2) - 40, 240). For
            ' example, width 600 gives 240 and width 200 gives 100.
            lv1.Columns(0).Width = _
                   MinI(MaxI(140, (lv1.Width \ 2)) - 40, 240)
        End If
        '
        Get_GruppenShort_lv1 = True
        Exit Function
        '
ErrorExit:
        Get_GruppenShort_lv1 = False

    End Function

    ' Get_GruppeBezLen
    '
    Public Function Get_GruppeBezLen(ByRef DbError As Boolean) As Int32
        ' Returns the longest GP_C4 length among rows where it is set. The length function depends
        ' on the back end flag (len, strlen or length), and only the expression differs between
        ' the branches.
        Dim ReadColumns As String
        Dim retval As Int32

        If USE_MSSQL Then
            ReadColumns = "max(len(GP_C4))"
            retval = Get_Result("quadalin.Gruppen", ReadColumns, "where GP_C4 is not null", DbError)
        ElseIf USE_FBSQL Then
            ReadColumns = "max(strlen(GP_C4))"
            retval = Get_Result("quadalin.Gruppen", ReadColumns, "where GP_C4 is not null", DbError)
        Else
            ReadColumns = "max(length(GP_C4))"
            retval = Get_Result("quadalin.Gruppen", ReadColumns, "where GP_C4 is not null", DbError)
        End If
        Return retval
    End Function

    ' InsertOrRefresh_Gruppe_lv12
    '
    Public Function InsertOrRefresh_Gruppe_lv12(ByVal lv1 As cyvilor.ctrl_lv, _
                                                ByVal lv2 As cyvilor.ctrl_lv, _
                                                ByVal GruppenNr As Int32 _
                                               ) As Boolean

        ' Adds or refreshes one group in both lists. It needs exactly one VGruppen row. lv2 uses
        ' the key "G-" with str0S of the number, lv1 uses tvlvGruppeKey of that key, and both
        ' match the keys built in Get_Gruppen_lv2. All columns are then written through
        ' lv12_SetColumnText by tag, and the item is focused.
        Dim MaxRows As Int32
        Dim ColDat(,) As String
        Dim aNode As System.Windows.Forms.ListViewItem = Nothing
        Dim eNode As System.Windows.Forms.ListViewItem = Nothing
        Dim ix_key As String
        Dim Fields As String
        Dim gKey As String
        Dim xRel As String
        Dim DeviceCount As Int32
        Dim DbError As Boolean
        Dim MoreAvailable As Boolean

        Fields = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Mandant_Beschreibung"
        xRel = "where GruppenNr=" & GruppenNr

        Const Cols As Int32 = 7
        Const MaxRows0 As Int32 = 1
        ReDim ColDat(MaxRows0, Cols)

        ' A failed read and a row count other than 1 both return False before either list is
        ' touched.
        If ReadXRowsXFields("quadalin.VGruppen", Fields, xRel, "", Cols, MaxRows0, ColDat, _
                            100, MaxRows, MoreAvailable, 0, 0) = False Or MaxRows <> 1 Then
            GoTo ExitError
        End If

        gKey = "G-" & str0S(ColDat(1, 1), 4)
        ix_key = tvlvGruppeKey(gKey)
        ' An existing lv1 item gets its text updated. A new item takes the description as its text
        ' when it is created.
        If lv1.ItemExists(ix_key) = True Then
            aNode = lv1.ListItems(ix_key)
            lv12_SetColumnText("desc", ColDat(1, 2), lv1, lv2, aNode, eNode)
        Else
            aNode = lv1.ListItems.Add(ix_key, ColDat(1, 2), ICON_GRUPPE)
        End If

        If lv2.ItemExists(gKey) = True Then
            eNode = lv2.ListItems.Item(gKey)
            lv12_SetColumnText("desc", ColDat(1, 2), lv1, lv2, aNode, eNode)
        Else
            eNode = lv2.ListItems.Add(gKey, ColDat(1, 2), ICON_GRUPPE)
        End If
        ' lv12_SetColumnText gets both items and finds each column by tag, so the column order of
        ' lv1 and lv2 does not matter here.
        lv12_SetColumnText("g_id", ColDat(1, 1), lv1, lv2, aNode, eNode)
        lv12_SetColumnText("grup", ColDat(1, 3), lv1, lv2, aNode, eNode)

        Dim xLok As String
        Dim xWhere As String

        ' The device count source follows BEREICHGRUPPEN, while the person count below always
        ' comes from VGruppen_Zuordnung. The same DeviceCount variable holds both counts in turn.
        If BEREICHGRUPPEN Then
            xLok = "quadalin.VDevice_BE_GpZuordnung"
        Else
            xLok = "quadalin.Device_GpZuordnung"
        End If
        xWhere = "where GruppenNr=" & ColDat(1, 1)
        DeviceCount = Get_Result(xLok, "count(DeviceNr)", xWhere, DbError)
        If DbError Then GoTo ExitError
        lv12_SetColumnText("grte", CStr(DeviceCount), lv1, lv2, aNode, eNode)
        '
        xWhere = "where GruppenNr=" & ColDat(1, 1)
        DeviceCount = Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", xWhere, DbError)
        If DbError Then GoTo ExitError
        lv12_SetColumnText("prsn", CStr(DeviceCount), lv1, lv2, aNode, eNode)
        If ShowMandant Then
            lv12_SetColumnText("mndt", Format2(ColDat(1, 6), ColDat(1, 7)), lv1, lv2, aNode, eNode)
        End If
        lv12_SetColumnText("g_am", DateTimeDbToSort(ColDat(1, 4)), lv1, lv2, aNode, eNode)
        lv12_SetColumnText("gvon", ColDat(1, 5), lv1, lv2, aNode, eNode)
        ' Both lists are cleared of selection first, so only the inserted or refreshed item ends
        ' up focused.
        lv1.UnSelectAll()
        xSetFocused(aNode, True)
        lv2.UnSelectAll()
        xSetFocused(eNode, True)
        els5F.lv2_RefreshTitle()

        ColDat = Nothing

        Return True

ExitError:
        Return False

    End Function

    ' Get_Gruppen_lv2
    '
    Public Function Get_Gruppen_lv2(ByVal xGruppenNr As Int32, _
                                    ByVal lv2 As cyvilor.ctrl_lv, _
                                    ByVal IsRefresh As Boolean) As Boolean

        ' Rebuilds lv2 with all groups. It sets the window title, status text and help ID, builds
        ' the headers, reads the groups, and runs two count queries per group for devices and
        ' persons. The group xGruppenNr is selected and scrolled into view. Handle_Refresh_lv2 is
        ' called with step 1 before, step 2 for each item, and step 3 at the end when xGruppenNr
        ' is not found.
        Const x_UseColCntMax As Int32 = 10
        ' UseColTag(n) stores the column index found for each tag on the first row. Every later
        ' row reuses it to decide whether to add that subitem.
        Dim UseColTag(x_UseColCntMax) As Int32
        Dim nNode As System.Windows.Forms.ListViewItem = Nothing
        Dim ensNode As System.Windows.Forms.ListViewItem = Nothing
        Dim ix_key As String
        ' table data values
        Dim ColDat(,) As String
        Dim Fields As String
        Dim whereExpr As String
        Dim lookTable As String
        ' looping
        Dim cRows As Int32
        Dim rp As Int32
        Dim nCol As Int32
        Dim ensFound As Boolean
        Dim GroupCount As Int32
        Dim DeviceCount As Int32
        Dim ConnectStr As String
        Dim MaxGpBezLen As Int32
        Dim OrderBy As String
        Dim StammCount As Int32
        Dim IgnA16 As Boolean
        Dim DbError As Boolean

        Handle_Refresh_lv2(1, lv2, nNode, IsRefresh)
        els5F.lv2_ClearTitle(True)
        ' The tag "Key_Gruppen" marks what lv2 shows. Handle_Gruppen tests lv2.Tag the same way
        ' for "Key_Group_Devices".
        lv2.Tag = "Key_Gruppen"
        els5F.lblTitle.Text = LG(906)
        Last_EditTitle = els5F.lblTitle.Text
        '
        Last_Edit = LG(902)
        els5F.sb2.Items(0).Text = Last_Edit
        '
        els5F.HelpContextID = 4270
        MaxGpBezLen = Get_GruppeBezLen(DbError)
        If DbError = True Then GoTo ErrorExit
        '
        With els5F.lvCol
            ' The header order here fixes the order in which subitems must be added in the loop
            ' below: g_id, grup, grte, prsn, optional mndt, g_am, gvon.
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(907), CPixelsX(2100))
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(903), CPixelsX(800), HorizontalAlignment.Center)
            .SetColumnTag("g_id")
            .ColumnHeaders.Add(gruppe, CPixelsX(MaxI(1200, MaxGpBezLen * 105)), HorizontalAlignment.Left)
            .SetColumnTag("grup")
            .ColumnHeaders.Add(LG(67), CPixelsX(885), HorizontalAlignment.Center)
            .SetColumnTag("grte")

            .ColumnHeaders.Add(LG(64), CPixelsX(990), HorizontalAlignment.Center)
            .SetColumnTag("prsn")

            If ShowMandant Then
                .ColumnHeaders.Add(LG(211), CPixelsX(1890))
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 2100)
        End With

        CopyColumnHeaders(els5F.lvCol, lv2)
        '
        lookTable = "quadalin.VGruppen"
        Fields = "count(*)"
        whereExpr = ""
        OrderBy = ""

        Const Cols As Int32 = 1
        Const MaxRow1 As Int32 = 1
        ReDim ColDat(MaxRow1, Cols)

        ' VGruppen is counted first, and the count sizes the buffer. Zero groups return True with
        ' an empty list under the new headers.
        CheckMandant = True
        If ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, _
                                     Cols, MaxRow1, _
                                     ColDat, 100, _
                                     cRows, IgnA16, 0, 0) = False Then GoTo ErrorExit

        GroupCount = valI(ColDat(1, 1), False)
        Select Case GroupCount
            Case 0
                ColDat = Nothing
                Return True
            Case Else
        End Select
        '
        Fields = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Mandant_Beschreibung"
        whereExpr = ""
        OrderBy = "order by MandantNr,Beschreibung,GP_C4,GruppenNr"

        Const Cols0 As Int32 = 7
        ReDim ColDat(GroupCount, Cols0)

        CheckMandant = True
        If ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, _
                            Cols0, GroupCount, _
                            ColDat, 100, _
                            cRows, IgnA16, 0, 0) = False Then GoTo ErrorExit
        '
        For rp = 1 To cRows
            ' The key is "G-" with str0S of the number, the same form InsertOrRefresh_Gruppe_lv12
            ' builds, so a later refresh finds this item.
            ix_key = "G-" & str0S(ColDat(rp, 1), 4)
            nNode = lv2.ListItems.Add(ix_key, ColDat(rp, 2), ICON_GRUPPE)
            Handle_Refresh_lv2(2, lv2, nNode, IsRefresh)
            '
            If rp = 1 AndAlso lv2.GetColumnTagIndex("g_id", nCol) Then
                UseColTag(1) = nCol
            End If
            If UseColTag(1) > 0 Then
                nNode.SubItems.Add(ColDat(rp, 1))
            End If

            If rp = 1 AndAlso lv2.GetColumnTagIndex("grup", nCol) Then
                UseColTag(2) = nCol
            End If
            If UseColTag(2) > 0 Then
                nNode.SubItems.Add(ColDat(rp, 3))
            End If

            ' The device count source follows BEREICHGRUPPEN, as in InsertOrRefresh_Gruppe_lv12.
            If BEREICHGRUPPEN Then
                ConnectStr = "quadalin.VDevice_BE_GpZuordnung"
            Else
                ConnectStr = "quadalin.Device_GpZuordnung"
            End If
            ' These are one device count and one person count query per group, so the load time
            ' grows with the number of groups.
            DeviceCount = Get_Result(ConnectStr, "count(DeviceNr)", _
                                 "where GruppenNr=" & ColDat(rp, 1), DbError)
            If DbError = True Then
                ColDat = Nothing
                GoTo ErrorExit
            End If
            If rp = 1 AndAlso lv2.GetColumnTagIndex("grte", nCol) Then
                UseColTag(3) = nCol
            End If
            If UseColTag(3) > 0 Then
                nNode.SubItems.Add(CStr(DeviceCount))
            End If

            '
            StammCount = Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", _
                                 "where GruppenNr=" & ColDat(rp, 1), DbError)
            If DbError = True Then
                ColDat = Nothing
                GoTo ErrorExit
            End If

            If rp = 1 AndAlso lv2.GetColumnTagIndex("prsn", nCol) Then
                UseColTag(4) = nCol
            End If
            If UseColTag(4) > 0 Then
                nNode.SubItems.Add(CStr(StammCount))
            End If

            ' The Mandant subitem is only considered when ShowMandant added its header, keeping
            ' the positions in step with the columns.
            If ShowMandant Then
                If rp = 1 AndAlso lv2.GetColumnTagIndex("mndt", nCol) Then
                    UseColTag(5) = nCol
                End If
                If UseColTag(5) > 0 Then
                    nNode.SubItems.Add(Format2(ColDat(rp, 6), ColDat(rp, 7)))
                End If
            End If

            If rp = 1 AndAlso lv2.GetColumnTagIndex("g_am", nCol) Then
                UseColTag(6) = nCol
            End If
            If UseColTag(6) > 0 Then
                nNode.SubItems.Add(DateTimeDbToSort(ColDat(rp, 4)))
            End If

            If rp = 1 AndAlso lv2.GetColumnTagIndex("gvon", nCol) Then
                UseColTag(7) = nCol
            End If
            If UseColTag(7) > 0 Then
                nNode.SubItems.Add(ColDat(rp, 5))
            End If
            ' Only the first row whose number text equals xGruppenNr is kept. A value like -1
            ' never matches, so no item is preselected.
            If ensFound = False Then
                If CStr(xGruppenNr) = ColDat(rp, 1) Then
                    ensNode = nNode
                    ensFound = True
                End If
            End If
        Next
        '
        If ensFound = True Then
            ' The matched group is scrolled into view and selected, and the title is refreshed to
            ' match.
            ensNode.EnsureVisible()
            ensNode.Selected = True
            els5F.lv2_RefreshTitle()
        Else
            Handle_Refresh_lv2(3, lv2, nNode, IsRefresh)
        End If
        ColDat = Nothing
        '
        Get_Gruppen_lv2 = True
        Exit Function
        '
ErrorExit:
        Get_Gruppen_lv2 = False

    End Function

    ' Get_Gruppen_lst
    '
    Public Function Get_Gruppen_lst(ByVal lst As System.Windows.Forms.ListBox, _
                                    ByVal GroupSelect As String, _
                                    ByVal maxrec As Int32 _
                                   ) As Boolean

        '-------------------------------
        Dim ColDat(,) As String
        ' Fills a ListBox with up to maxrec groups sorted by description. Each entry shows the
        ' description cut to 40 characters together with GP_C4, or the group number when GP_C4 is
        ' empty, and carries the group number as item data.
        Dim Fields As String
        Dim whereExpr As String
        Dim lookTable As String
        '-------------------------------
        lookTable = "quadalin.Gruppen"
        Fields = "GruppenNr,Beschreibung,GP_C4"
        whereExpr = ""
        ' A non-empty GroupSelect narrows the list to one group number and also selects every
        ' added item.
        If GroupSelect <> "" Then
            whereExpr = "where GruppenNr=" & GroupSelect
        End If
        Dim OrderBy As String
        OrderBy = "order by Beschreibung,GruppenNr"
        '
        Const Cols0 As Int32 = 3
        ' maxrec sets both the buffer size and the row limit of the read, so at most maxrec groups
        ' appear.
        ReDim ColDat(maxrec, Cols0)
        Dim GroupCount As Int32
        Dim rp As Int32
        Dim zStr As String
        Dim DispDesc As String
        Dim lrtn As Int32
        Dim DataError As Boolean

        CheckMandant = True
        If ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, Cols0, maxrec, _
                             ColDat, 100, _
                             GroupCount, DataError, 0, 0) = False Then
            GoTo ErrorExit
        End If
        '
        With lst
            For rp = 1 To GroupCount
                DispDesc = fmStrL(ColDat(rp, 2), _
                                  MinI(Len(ColDat(rp, 2)), 40))
                ' An empty GP_C4 shows LG(903) with the group number. Otherwise GP_C4 follows the
                ' description in parentheses after the value of gruppe.
                If ColDat(rp, 3) = "" Then
                    zStr = Format2(DispDesc, LG(903) & ": " & ColDat(rp, 1))
                Else
                    zStr = DispDesc & " (" & gruppe & ": " & ColDat(rp, 3) & ")"
                End If
                ' ListBoxItem pairs the display text with the numeric GruppenNr, and Add returns
                ' the index used for SetSelected.
                lrtn = .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(zStr, _
                                  valI(ColDat(rp, 1), False)))
                .SetSelected(lrtn, GroupSelect <> "")
            Next
        End With
        ColDat = Nothing
        '
        Return True
        '
ErrorExit:
        Return False
        '
    End Function

    ' Get_Group_Devices_lv12(GruppenNr, NodeKey, lv1, lv2, IsRefresh)
    '
    Public Function Get_Group_Devices_lv12(ByVal GruppenNr As Int32, _
                                      ByVal NodeKey As String, _
                                      ByVal lv1 As cyvilor.ctrl_lv, _
                                      ByVal lv2 As cyvilor.ctrl_lv, _
                                      ByVal IsRefresh As Boolean _
                                     ) As Boolean

        ' Shows the devices of one group in both lists with different column sets. lv1 gets
        ' description, LeserNr and an optional Mandant. lv2 gets description, the device number
        ' (plain mode only), LeserNr, time zone and an optional Mandant. Both lists are filled
        ' from the same VDevice_GpZuordnung rows.
        Dim nNode As System.Windows.Forms.ListViewItem
        Dim eNode As System.Windows.Forms.ListViewItem
        Dim ix_key As String
        ' table data values
        Dim ColDat(,) As String
        Dim Fields As String
        Dim whereExpr As String
        Dim lookTable As String
        ' looping
        Dim cRows As Int32
        Dim rp As Int32
        Dim IconIdx As Int32
        Dim MoreAvailable As Boolean
        Dim DbError As Boolean

        ' LeserNrLen is the module-wide LeserNr width used for the column sizes and for strSpaceS
        ' padding below.
        LeserNrLen = Get_LeserLen(DbError)
        If DbError Then Return False

        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width
            ' BEREICHGRUPPEN changes only the header captions and, for lv2, whether a device
            ' number column appears. The query below is the same in both modes.
            If BEREICHGRUPPEN Then
                .ColumnHeaders.Add(LG(1049), CPixelsX(2400))
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(LG(255), CPixelsX(2400))
                .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            End If
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(1, 2400)
        End With
        CopyColumnHeaders(els5F.lvCol, lv1)
        els5F.lv2_ClearTitle(True)
        ' The tag "Key_Group_Devices" is what Handle_Gruppen checks to redirect edit commands to
        ' the group in the tree.
        lv2.Tag = "Key_Group_Devices"
        els5F.lblTitle.Text = LG(288)
        Last_EditTitle = els5F.lblTitle.Text
        '
        Last_Edit = LG(289)
        els5F.sb2.Items(0).Text = Last_Edit
        els5F.HelpContextID = 4270
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            If BEREICHGRUPPEN Then
                .ColumnHeaders.Add(LG(1049), CPixelsX(2400))
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(LG(255), CPixelsX(2400))
                .ColumnHeaders.Add(LG(169), CPixelsX(1000), HorizontalAlignment.Center)
                .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            End If
            .ColumnHeaders.Add(LG(149), CPixelsX(2400))
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(1, 2400)
        End With
        CopyColumnHeaders(els5F.lvCol, lv2)

        Dim GroupCount As Int32
        ' The buffer is sized by the total number of devices, which bounds how many devices one
        ' group can link.
        GroupCount = Get_Count("quadalin.Devices", "", 1, DbError)
        If DbError Then Return False

        Const Cols As Int32 = 7
        ReDim ColDat(GroupCount, Cols)

        lookTable = "quadalin.VDevice_GpZuordnung"
        Fields = "DeviceTyp,DeviceNr,LeserNr,Device_Beschreibung," & _
                 "ZeitzonenNr,Zeitzone_Beschreibung,Device_MandantNr"
        ' Rows are sorted by type, description and LeserNr. Columns 1 to 7 follow the Fields
        ' order.
        whereExpr = "where GruppenNr=" & GruppenNr
        Dim OrderBy As String
        OrderBy = "order by DeviceTyp,Device_Beschreibung,LeserNr"
        '
        CheckMandant = True
        If ReadXRowsXFields(lookTable, Fields, whereExpr, OrderBy, _
                                     Cols, GroupCount, _
                                     ColDat, 100, _
                                     cRows, MoreAvailable, 0, 0) = False Then
            GoTo ErrorExit
        End If

        For rp = 1 To cRows

            ' Area devices can get a different icon only in intelligent mode. DX_S4 must be above
            ' 0 and DEVICE2.AreaHasValidGroupID must confirm the area, and then ICON_AREA_ITLG
            ' replaces ICON_AREA. Each such device costs up to two more queries.
            IconIdx = IconIdx_Device(ColDat(rp, 1), valI(ColDat(rp, 2), False))
            If PRO_TRSMODE_INTELLIGENT = True AndAlso _
                        IconIdx = ICON_AREA Then  ' zeige id_btn
                Dim DeviceNr As Int32
                Dim dxS4 As Int32
                DeviceNr = valI(ColDat(rp, 2), False)
                dxS4 = Get_Result("quadalin.Devices", "DX_S4", _
                                  DATABASE.WhereDeviceNr(DeviceNr), DbError)
                If DbError Then GoTo ErrorExit
                If dxS4 > 0 Then
                    Dim GroupIdOk As Boolean
                    GroupIdOk = DEVICE2.AreaHasValidGroupID(DeviceNr, _
                            DbError)
                    If DbError Then GoTo ErrorExit
                    If GroupIdOk = True Then
                        IconIdx = ICON_AREA_ITLG        ' zeige id_grp
                    End If
                End If
            End If

            ' The lv1 key is NodeKey, type and number joined by "_". The lv2 key has the form
            ' "D-type-number". For example, type 21 and device 105 give "D-21-105".
            ix_key = NodeKey & "_" & ColDat(rp, 1) & "_" & ColDat(rp, 2)
            nNode = lv1.ListItems.Add(ix_key, ColDat(rp, 4), IconIdx)
            nNode.SubItems.Add(strSpaceS(ColDat(rp, 3), LeserNrLen))
            If ShowMandant Then
                nNode.SubItems.Add(ColDat(rp, 7))
            End If

            ix_key = using2S("D-#-#", _
                              ColDat(rp, 1), ColDat(rp, 2))
            eNode = lv2.ListItems.Add(ix_key, ColDat(rp, 4), IconIdx)
            If rp = 0 Then
                eNode.Selected = False
            End If

            ' The order of the lv2 subitems must follow the headers built above for the same
            ' BEREICHGRUPPEN value.
            If BEREICHGRUPPEN Then
                eNode.SubItems.Add(strSpaceS(ColDat(rp, 3), LeserNrLen))
                eNode.SubItems.Add(Format2(ColDat(rp, 5), ColDat(rp, 6)))
            Else
                eNode.SubItems.Add(ColDat(rp, 2))
                eNode.SubItems.Add(strSpaceS(ColDat(rp, 3), LeserNrLen))
                eNode.SubItems.Add(Format2(ColDat(rp, 5), ColDat(rp, 6)))
            End If

            If ShowMandant Then
                eNode.SubItems.Add(ColDat(rp, 7))
            End If

        Next
        '
        ColDat = Nothing
        '
        eNode = Nothing
        '
        nNode = Nothing
        '
        If lv1.View = System.Windows.Forms.View.List Then
            ' The same List view width rule as in Get_GruppenShort_lv1.
            lv1.Columns(0).Width = _
                   MinI(MaxI(140, (lv1.Width \ 2)) - 40, 240)
        End If
        '
        Return True
        '
ErrorExit:
        Return False

    End Function

    ' Delete_Gruppe
    '
    Private Function Delete_Gruppe(ByVal xKey As String, ByVal abfragen As Boolean, _
                                   ByVal DoCommit As Boolean, _
                                   ByRef zrDeleteCnt As Int32 _
                                 ) As Boolean

        ' Deletes one group given as key "G-" plus number. Mid from position 3 gives the number,
        ' so "G-0012" gives 12. The optional prompt shows the rights count. Rights are removed
        ' device by device, then the device links, person links and the group row are deleted. All
        ' of it runs uncommitted until the final Commit when DoCommit is True.
        Dim GruppenNr As Int32
        Dim MaxRows As Int32
        Dim ColDat(,) As String
        Dim Fields As String
        Dim uWhere As String
        Dim OrderBy As String
        Dim lookTable As String
        Dim GroupBez As String

        Dim Msg As String
        Dim reqstr As String
        Dim DescBase As String
        Dim Desc1 As String
        Dim DeviceNr As Int32
        Dim MandantNr As Int32

        Dim IsOk As Boolean
        Dim IsErr As Boolean

        GruppenNr = valI(Mid(xKey, 3), False)
        Dim MaxRow1 As Int32 = 1
        Dim Cols As Int32 = 4

        ReDim ColDat(MaxRow1, Cols)
        lookTable = "quadalin.Gruppen"
        Fields = "GruppenNr,Beschreibung,GP_C4,MandantNr"
        uWhere = "where GruppenNr=" & GruppenNr
        OrderBy = ""
        '
        Dim aMoreAvailable As Boolean
        ' A missing group only shows a debug message and returns False. Delete_Gruppen_lv then
        ' rolls back.
        If ReadXRowsXFields(lookTable, Fields, uWhere, OrderBy, Cols, MaxRow1, _
                             ColDat, 100, MaxRows, aMoreAvailable, 0, 0) = False Then
            GoTo ExitFalse
        End If
        If MaxRows = 0 Then
            MsgBoxDbg(using1S(LG(136), uWhere), MsgBoxStyle.Exclamation, "")
            GoTo ExitFalse
        End If
        ' GruppenName50 takes GP_C4 as the identifier and Beschreibung as the text. Note the
        ' argument order (3, then 2).
        GroupBez = GruppenName50(GruppenNr, ColDat(1, 3), ColDat(1, 2))
        MandantNr = valI(ColDat(1, 4), False)
        ColDat = Nothing
        '
        If abfragen = True Then
            ' The prompt names the group and, when Get_Gruppe_RechteCount is above zero, adds the
            ' number of rights that will go. The default button is No, so only an explicit Yes
            ' continues.
            Msg = using1S(LG(923), GroupBez)
            Dim AnzahlRights As Int32
            AnzahlRights = Get_Gruppe_RechteCount(GruppenNr, IsErr)
            If IsErr = True Then GoTo ExitFalse
            If AnzahlRights > 0 Then
                Msg = Msg & vbCrLf & using1I(LG(1084), AnzahlRights)
            End If
            If MsgBox1(Msg, _
                    MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or _
                    MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                GoTo ExitFalse
            End If
        End If
        '
        Dim xmaxrows As Int32
        ' The device link buffer is sized by the total number of devices.
        xmaxrows = Get_Count("quadalin.Devices", "", 1, IsErr)
        If IsErr Then GoTo ExitFalse
        '
        Cols = 1
        ReDim ColDat(xmaxrows, Cols)
        ' lookTable and uWhere set here are reused unchanged by the first DELETE below, which
        ' removes exactly the links read now.
        lookTable = "quadalin.Device_GpZuordnung"
        Fields = "DeviceNr"
        If ReadXRowsXFields(lookTable, Fields, uWhere, OrderBy, Cols, xmaxrows, ColDat, 100, _
                             MaxRows, aMoreAvailable, 0, 0) = False Then
            GoTo ExitFalse
        End If

        Dim rp As Int32

        ' The rights are removed while the device links still exist, because Delete_Gruppen_Rechte
        ' finds the affected persons through the group lookup tables that those links feed.
        For rp = 1 To MaxRows
            DeviceNr = valI(ColDat(rp, 1), False)
            If Delete_Gruppen_Rechte(GruppenNr, DeviceNr, MandantNr, False, _
                                         zrDeleteCnt) = False Then
                ColDat = Nothing
                GoTo ExitFalse
            End If
        Next
        ColDat = Nothing

        '/
lTable:
        ' delete file in table:
        ' => .quadalin.Device_GpZuordnung
        '
        reqstr = using2S("DELETE FROM # #", lookTable, _
                              uWhere)
        ' DescBase names the group. The two link deletes append LG(931) and LG(932), and the group
        ' row delete logs DescBase alone.
        DescBase = using1S(LG(913), GroupBez)
        Desc1 = DescBase & " - " & LG(931)
        If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", Desc1, reqstr, 100, _
                                   IsOk, bediener, MandantNr, False) = False Then
            GoTo ExitFalse
        End If

        '/
        ' delete files in table:
        ' => .quadalin.Gruppen_Zuordnung
        '
        lookTable = "quadalin.Gruppen_Zuordnung"
        ' The person links are removed before the group row itself.
        reqstr = using2S("DELETE FROM # #", lookTable, uWhere)
        Desc1 = DescBase & " - " & LG(932)
        If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", Desc1, reqstr, 100, _
                                   IsOk, bediener, MandantNr, False) = False Then
            GoTo ExitFalse
        End If
        '/
        ' delete files in table:
        ' => .quadalin.Gruppen
        '
        lookTable = "quadalin.Gruppen"
        reqstr = using2S("DELETE FROM # #", lookTable, uWhere)

        ' The group row delete is logged under TBL_GRUPPE, while the link deletes are logged under
        ' TBL_GRUPPENZUORDNUNG.
        If SQL_ExecDeleteStatement(TBL_GRUPPE, "", DescBase, reqstr, 100, _
                                   IsOk, bediener, MandantNr, False) = False Then
            GoTo ExitFalse
        End If
        '
        If DoCommit = False OrElse Commit() = True Then
            ' With DoCommit False, True leaves all deletes pending for the caller. A failed Commit
            ' returns False, and the callers then roll back.
            Return True
        End If

ExitFalse:
        Return False

    End Function

    ' Delete_Gruppen_lv
    '
    Private Sub Delete_Gruppen_lv(ByVal tv1 As cyvilor.ctrl_tv, ByVal lv1 As cyvilor.ctrl_lv, _
                                  ByVal lv2 As cyvilor.ctrl_lv)

        ' Deletes the selected groups from lv2. It handles the single key in SelectedKey or, for
        ' "multiselect", every selected lv2 item. The matching lv1 or tree entries are removed,
        ' the tree is refreshed, and the number of removed rights is reported.
        Dim DataSet As System.Windows.Forms.TreeNode
        Dim Msg As String
        Dim ix_key As String
        Dim xKey As String
        Dim rp As Int32
        Dim zrDeleteCnt As Int32
        Dim cRows As Int32
        Dim lvDelete As Boolean
        Dim retVal As Int32

        xKey = ""
        If SelectedKey = "" Then BeepZ() : Exit Sub

        ' In multiselect mode this pass only counts the selected items. The count picks the single
        ' or multi branch below.
        If SelectedKey = "multiselect" Then
            With lv2
                For rp = 0 To .ListItems.Count - 1
                    If .ListItems.Item(rp).Selected = True Then
                        cRows = cRows + 1
                    End If
                Next
            End With
        Else
            xKey = SelectedKey
            cRows = 1
        End If

        ' The window title is captured before any deletion and then used in the confirmation and
        ' result messages.
        Msg = els5F.lblTitle.Text

        Select Case cRows
            Case 0
                BeepZ()
                Exit Sub

                ' -------------------
            Case 1
                '/
                ix_key = tvlvGruppeKey(xKey)
                ' A single group is asked about inside Delete_Gruppe and committed there. A
                ' failure or a No answer rolls back.
                If Delete_Gruppe(xKey, True, True, zrDeleteCnt) = True Then
                    ' The group is removed from lv1 when it is listed there. Otherwise its node is
                    ' removed from the tree under its parent.
                    If lv1.ItemExists(ix_key) = True Then
                        els5F.Remove_lv1tv1(ix_key)
                    Else
                        DataSet = tv1.FindNode(ix_key)
                        If Not DataSet Is Nothing Then
                            If Not DataSet.Parent Is Nothing Then
                                ' The mouse pointer is saved, set to 13 while the node is removed,
                                ' and restored afterwards.
                                retVal = els5F.MousePointer
                                els5F.MousePointer = 13
                                DataSet.Parent.Nodes.RemoveAt(DataSet.Index)
                                els5F.MousePointer = retVal
                            End If
                            DataSet = Nothing
                        End If
                    End If
                    ' The removal uses the index of lv2's selected item, so that item is expected
                    ' to be the group just deleted.
                    If lv2.ItemExists(xKey) = True Then
                        lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    End If
                    lvDelete = True
                Else
                    Rollback()
                End If

                ' -------------------
            Case Else
                ' Multiselect asks once for all groups, with OK and Cancel and Cancel as default.
                ' Cancel leaves without deleting anything.
                If MsgBox1(using1S(LG(924), Msg) & vbCrLf & _
                           LG(925), _
                           MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, _
                           "") <> MsgBoxResult.Ok Then GoTo ExitOk
                With lv2
                    ' The index is handled by hand because removing an item shifts the later items
                    ' down. Stepping back by one after each removal makes the next pass test the
                    ' item that moved into the freed slot.
                    rp = -1
                    Do
                        rp = rp + 1
                        If rp >= .ListItems.Count Then Exit Do
                        If .ListItems.Item(rp).Selected = True Then
                            xKey = .ListItems.Item(rp).Name
                            ix_key = tvlvGruppeKey(xKey)
                            ' In multiselect mode no question is asked per group. Each group is
                            ' committed on its own, and a failed group is rolled back.
                            If Delete_Gruppe(.ListItems.Item(rp).Name, _
                                         False, True, zrDeleteCnt) = True Then
                                els5F.Remove_lv1tv1(ix_key)
                                .ListItems.RemoveAt(.ListItems.Item(rp).Index)
                                rp = rp - 1
                                lvDelete = True
                            Else
                                Rollback()
                            End If
                        End If
                    Loop
                    ' Commit Delete here.....
                    If lvDelete = True Then
                        ' Each group was committed on its own above. If this commit fails, the list
                        ' is reloaded, because its items were already removed. The value -1 matches
                        ' no group, so nothing is preselected.
                        If Commit() = False Then
                            Rollback()
                            Get_Gruppen_lv2(-1, lv2, False)
                        End If
                    End If

                End With
        End Select

        '
        If lvDelete = True Then
            ' After any deletion the tree is refreshed and SelectedKey is cleared. The rights
            ' message appears only when at least one right was removed.
            els5F.Refresh_tv1(False, False, True)
            SelectedKey = ""
            If zrDeleteCnt > 0 Then
                MsgBox1(using2S(LG(1085), Msg, _
                                CStr(zrDeleteCnt)), MsgBoxStyle.Information, "")
            End If
        End If
ExitOk:
        Exit Sub

    End Sub

    ' Edit commands of the main window as Handle_Gruppen receives them.
    Private Enum IMODE
        ''' <summary>
        ''' The values are the command numbers that callers pass as IdxMode. Handle_Gruppen also
        ''' compares against the literals 0 and 1, which equal INSERT and UPD.
        ''' </summary>
        INSERT = 0
        UPD = 1
        DEL = 5
        LVZ = 12
        HH = 13
    End Enum
    ' Handle_Gruppen
    '
    Public Sub Handle_Gruppen(ByVal tv1 As cyvilor.ctrl_tv, _
                              ByVal lv1 As cyvilor.ctrl_lv, _
                              ByVal lv2 As cyvilor.ctrl_lv, _
                              ByVal IdxMode As Int32)

        ' Dispatches one edit command for groups. When lv2 lists a group's devices and the
        ' selection is not a group key, the command is redirected to the group selected in tv1:
        ' insert, update and delete become an update of that group. The original command is kept
        ' in OldIdxMode so that the dialog can tell how it was opened.
        Dim DataKey As String = ""
        Dim MemberOf As String
        Dim Msg As String
        Dim GruppenNr As Int32
        Dim OldIdxMode As Int32
        Dim zrCount As Integer

        ' This redirect applies only while lv2 shows "Key_Group_Devices" and the selection does
        ' not start with "G-".
        If CStr(lv2.Tag) = "Key_Group_Devices" And _
            Mid$(SelectedKey, 1, 2) <> "G-" Then

            ' INSERT, UPD, DEL and LVZ continue, HH leaves, and any other value jumps straight to
            ' the main Select with DataKey still empty.
            Select Case IdxMode
                Case IMODE.INSERT  ' insert
                Case IMODE.UPD     ' update
                Case IMODE.DEL     ' delete
                Case IMODE.LVZ     ' lv1 => lv2
                    ' OK
                Case IMODE.HH      ' drop
                    GoTo ExitOk
                Case Else
                    GoTo tget_Key
            End Select

            ' The group number comes from field 1 of the selected tree node's name. A result of 0
            ' beeps and stops.
            GruppenNr = valI(TVLV_FCT.tvlv_SplitX(tv1.SelectedNode.Name, 1), False)
            If GruppenNr = 0 Then BeepZ() : Exit Sub

            DataKey = "G-" & GruppenNr
            ' LVZ keeps its mode and uses the tree group's key. The other commands are turned into
            ' UPD.
            If IdxMode <> IMODE.LVZ Then
                ' INSERT is stored as -1 because 0 is also the default of OldIdxMode and could not
                ' be told apart from "not redirected".
                If IdxMode = 0 Then
                    OldIdxMode = -1
                Else
                    OldIdxMode = IdxMode
                End If
                IdxMode = 1
            End If

        Else
            DataKey = SelectedKey
        End If
tget_Key:

        Select Case IdxMode

            Case IMODE.INSERT  ' insert
                ' Creating a group needs a current Mandant (nonzero MandantNr) and insert access.
                If mandant.MandantNr = 0 Then
                    MsgBox1(LG(910), vbExclamation, "")
                    Exit Sub
                End If
                '/
                If Check_Access(ZGR_GERAETE, ACCESS_INSERT) = False Then
                    GoTo ExitOk
                End If
                '/
                gruppeF.Tag = "insert"
                ' The Tag "insert" and an empty first edit field put gruppeF into create mode
                ' before it is shown.
                gruppeF.txtEdit(0).Text = ""
                ' -----------------------------
                gruppeF.ShowDialog()
                DoEvents(False)

            Case IMODE.UPD     ' update
                ' Opening a group needs select access, and "multiselect" also needs update access.
                ' A multiselect only shows an information message.
                If Check_Access(ZGR_GERAETE, ACCESS_SELECT) = False Then
                    GoTo ExitOk
                End If
                If DataKey <> "" Then
                    If DataKey = "multiselect" Then
                        'ok
                        If Check_Access(ZGR_GERAETE, ACCESS_UPDATE) = False Then
                            GoTo ExitOk
                        End If
                        MsgBox1(LG(153), MsgBoxStyle.Information, "")
                    Else
                        'ok
                        GruppenNr = valI(Mid(DataKey, 3), False)
                        ' The number comes from the key after "G-". UsedGruppenTag is -1 when the
                        ' call came from a redirected insert, the lv2 selection count for a
                        ' redirected update or delete, and is not set for a direct update.
                        gruppeF.Tag = "update"
                        gruppeF.UsedGruppenNr = GruppenNr
                        If OldIdxMode = -1 Then
                            gruppeF.UsedGruppenTag = CStr(-1)
                        ElseIf OldIdxMode = 1 Then
                            gruppeF.UsedGruppenTag = CStr(lv2.SelectCount)
                        ElseIf OldIdxMode = IMODE.DEL Then
                            gruppeF.UsedGruppenTag = CStr(lv2.SelectCount)
                        End If
                        gruppeF.ShowDialog()
                        DoEvents(False)
                    End If
                    Exit Sub
                Else
                    BeepZ()
                End If

            Case IMODE.DEL     ' delete
                If Check_Access(ZGR_GERAETE, ACCESS_DELETE) = False Then
                    GoTo ExitOk
                End If
                Delete_Gruppen_lv(tv1, lv1, lv2)

            Case IMODE.LVZ     ' lv1 => lv2
                '/
                Dim notDeleteOk As Boolean

                ' LVZ shows the persons of the group. zrCount receives their number from
                ' VGruppen_Zuordnung, and notDeleteOk receives the read error flag.
                GruppenNr = valI(Mid(DataKey, 3), False)
                zrCount = _
                    valI(CStr(Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", _
                                    "where GruppenNr=" & GruppenNr, notDeleteOk)), False)
                If notDeleteOk Then GoTo ExitOk
                ' With no persons an information box is shown. The group name comes from the lv1
                ' selection when the tree node is "tvlv-gruppe" and from the tree node text
                ' otherwise.
                If zrCount = 0 Then
                    '/ info
                    If tv1.SelectedNode.Name = "tvlv-gruppe" Then
                        Msg = using1S(LG(913), lv1.SelectedItem.Text)
                    Else
                        Msg = using1S(LG(913), tv1.SelectedNode.Text)
                    End If
                    Msg = Msg & vbCrLf & LG(64) & ": 0" & vbCrLf
                    Msg = Msg & LG(643)
                    MsgBox1(Msg, MsgBoxStyle.Information, "")
                Else
                    ' The subselect of the group's persons is passed to Get_Selected_Stamms_lv12
                    ' with the count.
                    MemberOf = using2S("select StammNr from # where GruppenNr=#", _
                           "quadalin.VGruppen_Zuordnung", CStr(GruppenNr))
                    Get_Selected_Stamms_lv12(lv1, lv2, zrCount, MemberOf)    ' los geht's.......
                    '
                    If lv2.Count > 0 Then
                        ' When persons were loaded, the first item is selected and clicked, and
                        ' the lv1 and lv2 selection is then cleared through els5F.
                        lv2.Items.Item(0).Selected = True
                        lv2.DoClick(True)
                        els5F.lv12_Unselect(True)
                    End If
                End If

            Case IMODE.HH      ' drop
                ' kein mode....

        End Select
        '
ExitOk:
        Exit Sub

    End Sub

    '
    ' Get_TransponderOkDevices
    '
    Private Function Get_TransponderOkDevices(ByVal TrspndrTyp As String) As String
        '
        Dim Tlg As String
        '
        Select Case TrspndrTyp
            ' Returns the comma-separated, quoted list of device type codes that accept a
            ' transponder type, for use inside "DeviceTyp in (...)". Several transponder types
            ' share one list by jumping to the same label, for example "00" and "01" both use
            ' DefTrans.
            Case "00"               ' Daisy-Chain
                GoTo DefTrans
            Case "01"               ' Hitag-1
                GoTo DefTrans
            Case "02"               ' ISO-15693 Proxy
                GoTo MifareCard
            Case "03"               ' Bewo-Stick
                GoTo MifareCard
            Case "2A"               ' mifare-chip-id
                GoTo STraMifareF11
            Case "2B"               ' mifare-chip-sn
                GoTo STraMifareF11
            Case "09"
                GoTo ISO15693
            Case "47"
                GoTo ISO15693
            Case "F2"
                GoTo ApexOnly
            Case "0A"
                GoTo ExtBewo
            Case "0C"               ' Hitag-S Transponder
                GoTo STraGruppeF11
            ' An unknown type returns AddHk("--") and shows a message only in debug mode.
            Case Else
                If DO_DEBUGMODE = True Then
                    Tlg = using1S("Invalid TransponderType in Get_TransponderOkDevices('#').!", TrspndrTyp)
                    MsgBox1(Tlg, MsgBoxStyle.Exclamation, "DEBUGMODE")
                End If
                Return AddHk("--")
        End Select
' Each list block builds its text with AddHk and then jumps to Exit_Code_ok. The blocks share no
' lines, so adding a type code to one list does not change the others.
DefTrans:
        Tlg = AddHk("11")
        Tlg = Tlg & "," & AddHk("12")
        Tlg = Tlg & "," & AddHk("13")
        Tlg = Tlg & "," & AddHk("14")
        Tlg = Tlg & "," & AddHk("15")
        Tlg = Tlg & "," & AddHk("21")
        Tlg = Tlg & "," & AddHk("22")
        Tlg = Tlg & "," & AddHk("26")
        Tlg = Tlg & "," & AddHk("2E")
        Tlg = Tlg & "," & AddHk("2F")
        Tlg = Tlg & "," & AddHk("32")
        Tlg = Tlg & "," & AddHk("34")
        Tlg = Tlg & "," & AddHk("36")
        Tlg = Tlg & "," & AddHk("3E")
        Tlg = Tlg & "," & AddHk("3F")
        Tlg = Tlg & "," & AddHk("40")
        Tlg = Tlg & "," & AddHk("41")
        Tlg = Tlg & "," & AddHk("42")
        Tlg = Tlg & "," & AddHk("47")
        Tlg = Tlg & "," & AddHk("48")
        Tlg = Tlg & "," & AddHk("49")
        Tlg = Tlg & "," & AddHk("4B")
        Tlg = Tlg & "," & AddHk("4D")
        Tlg = Tlg & "," & AddHk("4F")
        Tlg = Tlg & "," & AddHk("28")
        Tlg = Tlg & "," & AddHk("29")
        GoTo Exit_Code_ok
        '
MifareCard:
        ' MifareCard is the list for types "02" and "03". Its extra codes under XXX_PRO_SELTAVAN
        ' are appended after the six fixed ones.
        Tlg = AddHk("11")
        Tlg = Tlg & "," & AddHk("12")
        Tlg = Tlg & "," & AddHk("13")
        Tlg = Tlg & "," & AddHk("18")
        Tlg = Tlg & "," & AddHk("34")
        Tlg = Tlg & "," & AddHk("3C")
        ' Under XXX_PRO_SELTAVAN this list gains further device types.
        If XXX_PRO_SELTAVAN = True Then
            Tlg = Tlg & "," & AddHk("40")
            Tlg = Tlg & "," & AddHk("41")
            Tlg = Tlg & "," & AddHk("42")
            Tlg = Tlg & "," & AddHk("47")
            Tlg = Tlg & "," & AddHk("49")
            Tlg = Tlg & "," & AddHk("4B")
            Tlg = Tlg & "," & AddHk("4D")
            Tlg = Tlg & "," & AddHk("4F")
        End If
        GoTo Exit_Code_ok
        '
ExtBewo:
        ' ExtBewo, for type "0A", allows only device type "16".
        Tlg = AddHk("16")

        GoTo Exit_Code_ok        ' zurueck....   -----------------------
        '
STraGruppeF11:
        ' STraGruppeF11, for type "0C", and STraMifareF11 hold the same codes except "32", which
        ' only STraGruppeF11 contains.
        Tlg = AddHk("21")
        Tlg = Tlg & "," & AddHk("22")
        Tlg = Tlg & "," & AddHk("26")
        Tlg = Tlg & "," & AddHk("2E")
        Tlg = Tlg & "," & AddHk("2F")
        Tlg = Tlg & "," & AddHk("32")
        Tlg = Tlg & "," & AddHk("34")  ' RTSOP
        Tlg = Tlg & "," & AddHk("36")
        Tlg = Tlg & "," & AddHk("3E")
        Tlg = Tlg & "," & AddHk("3F")
        Tlg = Tlg & "," & AddHk("40")
        Tlg = Tlg & "," & AddHk("41")
        Tlg = Tlg & "," & AddHk("42")
        Tlg = Tlg & "," & AddHk("47")
        Tlg = Tlg & "," & AddHk("48")
        Tlg = Tlg & "," & AddHk("49")
        Tlg = Tlg & "," & AddHk("4B")
        Tlg = Tlg & "," & AddHk("4D")
        Tlg = Tlg & "," & AddHk("4F")
        Tlg = Tlg & "," & AddHk("28")
        Tlg = Tlg & "," & AddHk("29")
        '
        GoTo Exit_Code_ok
        '
ISO15693:
        ' This list is written as one literal in the quoted, comma-separated form that the other
        ' blocks build with AddHk.
        Tlg = "'50','53','58','5C','62','71'"
        GoTo Exit_Code_ok
        '
ApexOnly:
        ' ApexOnly serves type "F2". Check_Gruppen_Rechte returns before calling this function for
        ' "F2", so that caller never uses this list.
        Tlg = "''"
        GoTo Exit_Code_ok
        '
STraMifareF11:
        '/ normal ---------------------------
        Tlg = AddHk("21")
        ' STraMifareF11 serves types "2A" and "2B".
        Tlg = Tlg & "," & AddHk("22")
        Tlg = Tlg & "," & AddHk("26")
        Tlg = Tlg & "," & AddHk("2E")
        Tlg = Tlg & "," & AddHk("2F")
        Tlg = Tlg & "," & AddHk("34")
        Tlg = Tlg & "," & AddHk("36")
        Tlg = Tlg & "," & AddHk("3E")
        Tlg = Tlg & "," & AddHk("3F")
        Tlg = Tlg & "," & AddHk("40")
        Tlg = Tlg & "," & AddHk("41")
        Tlg = Tlg & "," & AddHk("42")
        Tlg = Tlg & "," & AddHk("47")
        Tlg = Tlg & "," & AddHk("48")
        Tlg = Tlg & "," & AddHk("49")
        Tlg = Tlg & "," & AddHk("4B")
        Tlg = Tlg & "," & AddHk("4D")
        Tlg = Tlg & "," & AddHk("4F")
        Tlg = Tlg & "," & AddHk("28")
        Tlg = Tlg & "," & AddHk("29")
        '
        GoTo Exit_Code_ok
        '

Exit_Code_ok:
        Return Tlg

    End Function

    '
    ' Check_Gruppen_Rechte
    '
    ' Description: Check Group Rights
    '
    Public Function Check_Gruppen_Rechte(ByVal TrspndrTyp As String, _
            ByVal StammNr As Int32, ByVal GruppenNr As Int32, _
            ByRef GroupIsOk As Boolean, _
            Optional ByVal IgnoreExistCheck As Boolean = False _
            ) As Boolean

        ' Sets GroupIsOk when the person holds rights on the group's devices. The return value
        ' only signals whether the lookups worked: it is False on a database error and True
        ' otherwise, with GroupIsOk carrying the answer.
        Dim req As String
        Dim lookTable As String
        Dim St_Rights As Int32
        Dim Gr_Rights As Int32
        Dim DbError As Boolean
        Dim lWhere As String
        Dim ColName As String
        '
        GroupIsOk = False
        ' Types "F2" and "FF" return True with GroupIsOk False and skip every lookup.
        If TrspndrTyp = "F2" OrElse TrspndrTyp = "FF" Then
            Return True
        End If

        Dim TrsOk As String
        ' TrsOk limits the first count to devices whose type accepts this transponder.
        TrsOk = Get_TransponderOkDevices(TrspndrTyp)
        '

        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VDevice_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VDevice_GpZuordnung"
        End If

        ColName = "count(DeviceNr)"
        ' For example, group 4 and type "09" give "where GruppenNr=4 and DeviceTyp in
        ' ('50','53','58','5C','62','71')".
        lWhere = using2S("where GruppenNr=# and DeviceTyp in (#)", CStr(GruppenNr), TrsOk)
        Gr_Rights = Get_Result(lookTable, ColName, lWhere, DbError)
        If DbError Then Return False
        '
        If Gr_Rights = 0 Then
            ' keine geeignete Devices in Gruppe
            GoTo ExitOk
        End If

        ' When no suitable device exists, the code jumps to ExitOk with St_Rights still 0, so
        ' GroupIsOk stays False. IgnoreExistCheck only takes effect when at least one suitable
        ' device exists and then skips the person's rights check.
        If IgnoreExistCheck = True Then
            GroupIsOk = True
            Return True
        End If
        '
        lookTable = "quadalin.Device_Rechte"
        ColName = "count(DeviceNr)"
        ' The person's rights are counted in Device_Rechte over every device of the group, without
        ' the type filter used for Gr_Rights.
        lWhere = using1I("where GruppenNr=#", GruppenNr)
        If BEREICHGRUPPEN Then
            req = using2S("select DeviceNr from # #", "quadalin.VDevice_BE_GpZuordnung", lWhere)
        Else
            req = using2S("select DeviceNr from # #", "quadalin.VDevice_GpZuordnung", lWhere)
        End If
        lWhere = "where StammNr=" & StammNr & " and DeviceNr in (" & req & ")"
        ' For example, person 5 and group 4 give "where StammNr=5 and DeviceNr in (select DeviceNr
        ' from ... where GruppenNr=4)".
        St_Rights = Get_Result(lookTable, ColName, lWhere, DbError)
        If DbError Then Return False

        '
ExitOk:
        ' The group counts as fully granted only when the person's rights count equals the
        ' suitable device count. For example, 4 and 4 is OK, while 3 of 4 is not.
        GroupIsOk = (St_Rights > 0 AndAlso Gr_Rights = St_Rights)
        ' HAENDLER_VERSION relaxes the rule: any right on the group's devices is enough.
        If HAENDLER_VERSION AndAlso GroupIsOk = False Then
            GroupIsOk = (St_Rights > 0)
        End If

        Return True

    End Function

    '
    '  Insert_Gruppen_Rechte_f
    '
    Public Function Insert_Gruppen_Rechte_f(ByVal GruppenNr As Int32) As Boolean

        ' Marks in stammF.lvRechte the devices that group GruppenNr grants, without writing to the
        ' database. A row matches when its subitem 1 equals the device number. A row whose subitem
        ' 3 is "---" gets the group's ZeitzonenNr and its normal icon, and rows that already show
        ' a value are left as they are.
        Dim ColDat(,) As String
        Dim Fields As String
        Dim xWhere As String
        Dim lookTable As String
        Dim DbError As Boolean
        Dim lv2 As System.Windows.Forms.ListViewItem
        Dim lDevice As CONSTS.DeviceType

        lDevice.Initialize()

        '/
        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VDevice_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VDevice_GpZuordnung"
        End If
        '/
        Fields = "DeviceNr,ZeitzonenNr"
        xWhere = "where GruppenNr=" & GruppenNr

        Dim maxDevices As Int32
        Dim maxDeviceNr As Int32
        Dim rpR As Int32
        Dim rp As Int32
        Dim MoreAvailable As Boolean

        ' The buffer is sized by the total device count, and columns 1 and 2 hold DeviceNr and
        ' ZeitzonenNr.
        maxDevices = Get_Count("quadalin.Devices", "", 1, DbError)
        If DbError Then GoTo ExitError
        Const xUbound_c As Int32 = 2
        ReDim ColDat(maxDevices, xUbound_c)

        If ReadXRowsXFields(lookTable, Fields, xWhere, "", xUbound_c, _
                            maxDevices, _
                            ColDat, 100, _
                            maxDeviceNr, MoreAvailable, 0, 0) = False Then
            GoTo ExitError
        End If
        '
        With stammF.lvRechte
            ' For each group device the rows are scanned from the top, and only the first row with
            ' a matching device number is considered.
            For rpR = 1 To maxDeviceNr
                '
                Dim M_Device As String

                M_Device = ColDat(rpR, 1)
                '
                For rp = 0 To .ListItems.Count - 1
                    lv2 = .ListItems.Item(rp)
                    If lv2.SubItems.Item(1).Text = M_Device Then
                        '
                        If lv2.SubItems.Item(3).Text <> "---" Then
                            ' Reaching Exit For here means the device already shows a time zone,
                            ' so neither its icon nor its value is changed.
                            Exit For
                        End If

                        ' Each "_ZE0" icon is swapped for its plain counterpart. Index 70 maps to
                        ' 69 as a literal pair, and any unlisted icon becomes ICON_NEW.
                        ' Delete_Gruppen_Rechte_f does the reverse mapping.
                        Select Case lv2.ImageIndex
                            Case ICON_KNAUFZYL_ZE0
                                lv2.ImageIndex = ICON_KNAUFZYL
                            Case ICON_STG_MFS_ZE0
                                lv2.ImageIndex = ICON_STG_MFS
                            Case ICON_LESEREINHEIT_ZE0
                                lv2.ImageIndex = ICON_LESEREINHEIT
                            Case ICON_STG_V10_ZE0
                                lv2.ImageIndex = ICON_STG_V10
                            Case ICON_STG_OEM_ZE0
                                lv2.ImageIndex = ICON_STG_OEM
                            Case ICON_STG_BUT_ZE0
                                lv2.ImageIndex = ICON_STG_BUT
                            Case ICON_PTG_RDR_ZE0
                                lv2.ImageIndex = ICON_PTG_RDR
                            Case ICON_STG_ACM_ZE0
                                lv2.ImageIndex = ICON_STG_ACM
                            Case ICON_PELSAZO_ZE0
                                lv2.ImageIndex = ICON_PELSAZO
                            Case ICON_ZYL_ELS_47_ZE0
                                lv2.ImageIndex = ICON_ZYL_ELS_47
                            Case ICON_ZYL_PRO_ZE0
                                lv2.ImageIndex = ICON_ZYL_PRO
                            Case 70
                                lv2.ImageIndex = 69
                            Case ICON_GUARD_28_ZE0
                                lv2.ImageIndex = ICON_GUARD_28
                            Case Else
                                lv2.ImageIndex = ICON_NEW
                        End Select

                        ' The row shows the group's time zone number in place of "---".
                        lv2.SubItems.Item(3).Text = ColDat(rpR, 2)
                        Exit For
                    End If
                Next
            Next

        End With
        ColDat = Nothing

        Return True

ExitError:
        Return False

    End Function

    '
    '  Delete_Gruppen_Rechte_f
    '
    Public Function Delete_Gruppen_Rechte_f(ByVal StammNr As Int32, _
                                            ByVal GruppenNr As Int32 _
                                           ) As Boolean

        ' Reverts in stammF.lvRechte the devices of group GruppenNr that person StammNr does not
        ' also get through another group listed in stammF._lvGroup_1. Reverted rows show "---" and
        ' their "_ZE0" icon. Only the list view changes.
        Dim ColDat(,) As String
        Dim Fields As String
        Dim xWhere As String
        Dim lookTable As String
        Dim DbError As Boolean
        Dim lv2 As System.Windows.Forms.ListViewItem
        Dim fldWhere As String = ""
        Dim fldLook As String

        '/
        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VDevice_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VDevice_GpZuordnung"
        End If
        '/
        Fields = "DeviceNr"
        xWhere = "where GruppenNr=" & GruppenNr

        Dim maxDevices As Int32
        Dim maxDeviceNr As Int32
        Dim rp As Int32
        Dim MoreAvailable As Boolean
        Dim rpOk As Boolean

        ' The buffer is sized by the total device count, and column 1 holds DeviceNr.
        maxDevices = Get_Count("quadalin.Devices", "", 1, DbError)
        If DbError Then GoTo ExitError
        Const xUbound_c As Int32 = 1
        ReDim ColDat(maxDevices, xUbound_c)

        If ReadXRowsXFields(lookTable, Fields, xWhere, "", xUbound_c, _
                            maxDevices, _
                            ColDat, 100, _
                            maxDeviceNr, MoreAvailable, 0, 0) = False Then
            GoTo ExitError
        End If
        '
        '/ group ids of the other groups
        With stammF._lvGroup_1
            ' Collects the group numbers of all other rows in _lvGroup_1 from subitem xUbound_c,
            ' which is subitem 1, and skips the row of GruppenNr itself.
            For rp = 0 To .ListItems.Count - 1
                If CStr(GruppenNr) = .ListItems.Item(rp).SubItems.Item(xUbound_c).Text Then Continue For
                If fldWhere = "" Then
                    fldWhere = .ListItems.Item(rp).SubItems.Item(xUbound_c).Text
                Else
                    fldWhere = fldWhere & "," & .ListItems.Item(rp).SubItems.Item(xUbound_c).Text
                End If
            Next
        End With
        '/
        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VStamms_GpZuordnung"
        End If

        ' The "#" is filled with each device number below. For example, other groups "3,8" and
        ' person 5 give " where StammNr=5 and DeviceNr=12 and GruppenNr in (3,8)" for device 12.
        fldLook = _
            " where StammNr=" & StammNr & " and DeviceNr=# and GruppenNr in (" & fldWhere & ")"
        '/
        Dim rpR As Int32
        Dim ColCnt As Int32

        With stammF.lvRechte
            For rpR = 1 To maxDeviceNr
                ' A device stays set when any other listed group links this person to it, that is
                ' when ColCnt is above 0.
                If fldWhere <> "" Then
                    xWhere = using1S(fldLook, ColDat(rpR, 1))
                    ColCnt = _
                        Get_Count(lookTable, xWhere, 0, DbError)
                    If DbError = True Then
                        ColDat = Nothing : GoTo ExitError
                    End If
                    rpOk = (ColCnt = 0)
                Else
                    ' With no other groups in the list, every device of this group is reverted.
                    rpOk = True
                End If
                '
                If rpOk Then
                    Dim M_Device As String
                    M_Device = ColDat(rpR, 1)
                    '
                    For rp = 0 To .ListItems.Count - 1
                        lv2 = .ListItems.Item(rp)
                        If lv2.SubItems.Item(1).Text = M_Device Then
                            '
                            If lv2.SubItems.Item(3).Text = "---" Then
                                ' A row that already shows "---" is left unchanged.
                                Exit For
                            End If

                            ' This is the reverse of the icon mapping in Insert_Gruppen_Rechte_f.
                            ' Unlisted icons become ICON_NEW_ZE0.
                            Select Case lv2.ImageIndex
                                Case ICON_KNAUFZYL
                                    lv2.ImageIndex = ICON_KNAUFZYL_ZE0
                                Case ICON_STG_MFS
                                    lv2.ImageIndex = ICON_STG_MFS_ZE0
                                Case ICON_LESEREINHEIT
                                    lv2.ImageIndex = ICON_LESEREINHEIT_ZE0
                                Case ICON_STG_V10
                                    lv2.ImageIndex = ICON_STG_V10_ZE0
                                Case ICON_STG_OEM
                                    lv2.ImageIndex = ICON_STG_OEM_ZE0
                                Case ICON_STG_BUT
                                    lv2.ImageIndex = ICON_STG_BUT_ZE0
                                Case ICON_PTG_RDR
                                    lv2.ImageIndex = ICON_PTG_RDR_ZE0
                                Case ICON_STG_ACM
                                    lv2.ImageIndex = ICON_STG_ACM_ZE0
                                Case ICON_PELSAZO
                                    lv2.ImageIndex = ICON_PELSAZO_ZE0
                                Case ICON_ZYL_ELS_47
                                    lv2.ImageIndex = ICON_ZYL_ELS_47_ZE0
                                Case ICON_ZYL_PRO
                                    lv2.ImageIndex = ICON_ZYL_PRO_ZE0
                                Case 69
                                    lv2.ImageIndex = 70
                                Case ICON_GUARD_28
                                    lv2.ImageIndex = ICON_GUARD_28_ZE0
                                Case Else
                                    lv2.ImageIndex = ICON_NEW_ZE0
                            End Select
                            lv2.SubItems.Item(3).Text = "---"
                            Exit For
                        End If
                    Next
                End If
            Next
        End With
        ColDat = Nothing


        Return True

ExitError:
        Return False

    End Function

    '
    ' Zeitzone0 handling....
    '
    Public Function Check_Zeitzone0_Ok( _
                            ByVal DeviceNr As Int32, _
                            ByVal StammNr As Int32, _
                            ByRef IgnoreErrMsg As Boolean _
                            ) As Boolean

        ' Tells the user through which groups person StammNr is linked to DeviceNr. The static ei
        ' keeps the user's "stop asking" choice across calls. A call with IgnoreErrMsg False
        ' resets it, shows a plain message and sets IgnoreErrMsg True, so later calls with that
        ' variable ask Yes/No instead. It returns False only when the first lookup fails.
        Static ei As Boolean
        Dim GroupIds As String
        Dim ActGroupId As String
        Dim cKey As String = ""
        Dim dKey As String
        Dim idxx As Int32
        Dim idxxx As Int32
        Dim DbError As Boolean
        Dim xMsg As String
        Dim uCol As String
        Dim lookTable As String

        ' reset ErrMsg flag
        If IgnoreErrMsg = False Then
            ' ei is cleared only by a call with IgnoreErrMsg False. Until then, a No answer in an
            ' earlier call suppresses every later message.
            ei = False
        End If

        '/
        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VStamms_GpZuordnung"
        End If

        ' The groups are looked up for this person-device pair through the lookup table chosen by
        ' BEREICHGRUPPEN.
        uCol = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr

        ' The back end flags pick Get_FieldList or the list() aggregate, as in
        ' GroupDeviceDeleteOk. Both give the group numbers as comma-separated text.
        If USE_MSSQL Or USE_FBSQL Then
            GroupIds = Get_FieldList(lookTable, "distinct GruppenNr", uCol, DbError, False)
        Else
            GroupIds = Get_Field(lookTable, "list(distinct GruppenNr)", uCol, DbError, False)
        End If

        If DbError Then Return False

        ' The result is set to True before the message work, so every exit after this line returns
        ' True.
        Check_Zeitzone0_Ok = True
        ' No message is shown when the user chose to stop or when no group links the pair.
        If ei = True Or GroupIds = "" Then Exit Function
        ' The trailing comma lets the loop below treat the last number like all the others. For
        ' example, "3,8" becomes "3,8," and yields "3" and "8".
        GroupIds = GroupIds & ","

        Dim ix_strt As Int32 = 1

lnext_rp:
        ' Each pass takes the text from ix_strt up to the next comma, starting at position 1 of
        ' the list.
        idxx = InStr(ix_strt, GroupIds, ",", CompareMethod.Text)
        ' An empty segment, when no comma is found or two commas are adjacent, ends the parsing
        ' and moves on to the message.
        If idxx - ix_strt < 1 Then GoTo xdevExit
        ActGroupId = Mid(GroupIds, ix_strt, idxx - ix_strt)

        ' Each group number is turned into its display name, and the names are joined with
        ' AddByComma into cKey.
        cKey = AddByComma(cKey, Get_GruppenName50(valI(ActGroupId, False), idxxx, DbError))
        If DbError Then Exit Function
        ix_strt = idxx + 1
        GoTo lnext_rp
xdevExit:
        ' The message names the person, then the device and the groups in LG(1086), followed by
        ' the fixed texts LG(896), LG(897) and LG(1087).
        dKey = Get_LeserName50(DeviceNr)

        xMsg = Get_KartenName50(StammNr) & vbCrLf & vbCrLf
        xMsg = xMsg & using2S(LG(1086), dKey, cKey) & " "
        xMsg = xMsg & LG(896) & vbCrLf & vbCrLf
        xMsg = xMsg & LG(897) & " "
        xMsg = xMsg & LG(1087)

        If IgnoreErrMsg = True Then
            xMsg = xMsg & vbCrLf & vbCrLf & LG(898)
            ' In asking mode LG(898) is appended, and a No answer sets ei so that the following
            ' calls stay silent.
            ei = (MsgBox1(xMsg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "") = MsgBoxResult.No)
        Else
            MsgBox1(xMsg, MsgBoxStyle.Information, "")
            ' After the first plain message, IgnoreErrMsg is set by reference so that the caller's
            ' next call asks instead of only informing.
            IgnoreErrMsg = True
        End If

    End Function

    '
    ' Check_Zeitzone0_GruppenNr
    '
    Public Function Check_Zeitzone0_GruppenNr( _
            ByVal DeviceNr As Int32, _
            ByVal StammNr As Int32, _
            ByRef DbError As Boolean) As Int32

        ' Returns one group number that links the person to the device, using Get_Result on the
        ' lookup table chosen by BEREICHGRUPPEN. DbError reports a failed read.
        Dim lookTable As String
        Dim ColName As String

        '/
        If BEREICHGRUPPEN Then
            lookTable = "quadalin.VStamms_BE_GpZuordnung"
        Else
            lookTable = "quadalin.VStamms_GpZuordnung"
        End If

        ColName = "GruppenNr"
        Dim lWhere As String
        lWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
        ' The query has no ordering, so when several groups link the pair, the SQL does not fix
        ' which number Get_Result returns.
        Return Get_Result(lookTable, ColName, lWhere, DbError)

    End Function

End Module
