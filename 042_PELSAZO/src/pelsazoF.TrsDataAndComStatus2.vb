' Handles a transponder presented to the device and runs background status polling of that device.
' HandleTrsData looks the transponder up in the ITT tables, with fallbacks to the ELS database and
' DeletedStamms. It builds the programming data and writes it to the transponder through domcom
' commands. It then sets a handling action, updates TrsProgData and ITT_Stamms, and records an
' event string. ComStatusThread2 repeatedly sends a status request and, when the status byte
' signals event data, fetches that data, passes it to HandleEventData and saves it as hex in
' temp-event.dat. ComStatusPolling2 schedules each cycle through StatusTimer2 and either wakes the
' waiting thread through RestartComStatusThread2 or replaces it.
Imports System.Threading
Imports System.Drawing.Printing
Imports skwcomm4
Imports galrarel
Imports Microsoft.VisualBasic.Compatibility
Imports sylevio
Imports dalvobex
Imports GenTrsData

Partial Public Class pelsazoF

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Interval passed to StatusTimer2 in place of the usual 2000 when temp-event.dat has grown to
    ''' 20000 bytes or more, so polling is deferred while that file stays large.
    ''' </summary>
    Private Const ALIVE_INTERVAL_5 As Integer = 5000

    Private at As Integer

    ''' <summary>
    ''' Returns True only when the write path ends with rc = -4 and the ITT updates succeed; every
    ''' other outcome returns False. Paths that leave through Exit Function skip writing the event
    ''' file, while paths that leave the loop through Exit Do still write whatever event string
    ''' dbgstr1 holds. A False objPwdOk forces the full data write further down.
    ''' </summary>
    Private Function HandleTrsData(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal objPwdOk As Boolean) As Boolean
        '// returns HandleToCondMan
        Dim sSql As String
        Dim pStammNr As Integer
        Dim qryFehler As Boolean
        Dim ElsQueryDone As Boolean
        Dim AuthorisationOk As Boolean
        Dim IsAllInOne As Boolean
        Dim infoStr3 As String
        Dim tmpStr1 As String
        Dim tmpStr2 As String
        Dim tmpStr3 As String
        Dim tmpHexStr2 As String
        Dim KartenNrStr As String
        Dim MsgStr As String
        Dim WeekdayStr As String

        Dim rc As Integer
        Dim ValidFromT1 As String
        Dim ValidToT2 As String
        Dim Zone As Integer
        Dim Gesper As String
        Dim dbgstr1 As String
        Dim HandleEventDataStr As String
        Dim HandleEventDataFile As String

        Dim Anz121 As Byte
        Dim AccessRightsHigh As Byte

        Dim AccessDummyDataFalse As Boolean
        Dim ITT_StammEofOrBOF As Boolean
        Dim tQuery As String
        Dim tWhere As String
        Dim tTmp2 As String
        Dim ITT_StammName As String
        Dim tPrnLine3 As String
        Dim HandleToCondMan As Boolean
        Dim CheckOk As Boolean

        Dim StammsCols(12) As String
        Dim tExportData As clsEls4DB
        Dim EofOrBOF As Boolean
        Dim Anz2 As Integer
        Dim xCount As Integer
        Dim CmdStr As String

        Dim IpStr(,) As String
        Dim IpColumnsCount As Integer
        Dim IpRowsCount As Integer
        Dim DataRowCount As Integer
        Dim AllRowsOk As Boolean
        Dim UpdateDone As Boolean

        Dim sOdb3 As clsOdbc4
        Dim ErrCode As Integer

        DisableScreenSaver()

        ' The ITT ODBC connection is used for every read and update below; CheckAccessOk receives
        ' itt4db2.OdbcConITT directly.
        sOdb3 = itt4db2.OdbcConITT

        tQuery = "domtronic.ITT_Stamms"
        tTmp2 = "StammNr"
        ' Single quotes in the type and serial are doubled so that each value stays one SQL string
        ' literal inside the where clause.
        tWhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", Replace(tTyp2, "'", "''"), Replace(tSNr8, "'", "''"))
        tmpStr1 = ""

        ' The StammNr column is converted with valI, and a result of 0 is treated below as the
        ' transponder not being in ITT_Stamms. A query failure stops the function with the
        ' db-connection message placed in RestartErrorMsg.
        pStammNr = valI(sOdb3.ODBC_Get_Field(tQuery, tTmp2, tWhere, qryFehler, tmpStr1, False))
        If qryFehler Then
            AddToInfoLabel(tmpStr1, -1, 8)
            DisplayDebugMsg(tmpStr1, True)
            RestartErrorMsg = lg(28)                            '-db-connection-error
            Exit Function
        End If
        DisplayDebugMsg(tmpStr1, False)

        ' The Do loop runs once and ends with Exit Do; Continue Do is used only to retry the
        ' lookup through ELS when TrsProgData has no row for the record.
        Do
            If pStammNr = 0 Then                                '-transponder auf 0
                ' pStammNr becomes 1 as the starting value handed to Check_NextStammNr.
                pStammNr = 1                                    ' now set to first-record
                tmpStr1 = ""
                MsgStr = using2S(lg(30), tTyp2, tSNr8)          '#### Transponder: ## dom-transponder ist nicht in ITT-Datenbank vorhanden ####"
                '//
                If ElsConOk Then
                    MsgStr = MsgStr + vbCrLf + vbCrLf + lg(41) + "..."  '....schreibe Transpondergültigkeit
                    AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                Else
                    AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                    dbgstr1 = BuildEventString(129, tTyp2, tSNr8) 'DomEvent(129,xTypSNr8=##)=TrsNotFound
                    Exit Do
                End If
                Dim ElsStamm8 As New clsEls4DB
                ' Set_PicDbSrv_Visible is 1 only for the duration of the ELS query and is reset to
                ' 0 right after it.
                Set_PicDbSrv_Visible = 1
                CheckOk = ElsStamm8.Check_NextStammNr(pStammNr, tmpStr1, tTyp2, tSNr8)
                Set_PicDbSrv_Visible = 0

                ElsStamm8 = Nothing
                ' Marks that ELS was already consulted, so the missing-TrsProgData branch further
                ' down does not run the same fallback a second time.
                ElsQueryDone = True
                If Not CheckOk Then
                    DisplayDebugMsg(tmpStr1, True)
                    MsgStr = "Error: Query transponder in ELS database.!"
                    AddToRtb2(MsgStr, Color.Red, False)
                    MsgStr = using2S(lg(30), tTyp2, tSNr8) + vbCrLf + vbCrLf  '#### Transponder: ##  dom-transponder ist nicht in ITT-Datenbank vorhanden ####"
                    MsgStr += lg(29)    '....kein Zutritt
                    AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                    xWait2 = 2000
                    ' A failed ELS query forces -1, which sends the search into the DeletedStamms
                    ' table below; a -1 from any other source takes the same route.
                    pStammNr = -1
                Else
                    DisplayDebugMsg(tmpStr1, False)
                End If

                If pStammNr = -1 Then                           '-transponder was not found, search again in table "DeletedStamms"
                    tTmp2 = "Name,Vorname,KartenNr"
                    tWhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", Replace(tTyp2, "'", "''"), Replace(tSNr8, "'", "''"))
                    IpRowsCount = 1
                    IpColumnsCount = 3
                    ' The array is dimensioned one row by three columns and used from index 1, so
                    ' IpStr(1, 1) to IpStr(1, 3) receive Name, Vorname and KartenNr.
                    ReDim IpStr(IpRowsCount, IpColumnsCount)
                    If Not sOdb3.ODBC_ReadXRowsXFields("domtronic.DeletedStamms", tTmp2, tWhere, "", IpColumnsCount, IpRowsCount, IpStr, 0, DataRowCount, AllRowsOk, tmpStr1, 0, 0) Then
                        AddToInfoLabel(tmpStr1, -1, 8)
                        DisplayDebugMsg(tmpStr1, True)
                        RestartErrorMsg = lg(28) '-db-connection-error
                        Exit Function
                    End If
                    DisplayDebugMsg(tmpStr1, False)
                    ' With no row in DeletedStamms either, event 129 is built and the loop is left
                    ' without any device command.
                    If DataRowCount = 0 Then
                        MsgStr = "Transponder not found in ITT or in ELS database.!"
                        AddToRtb2(MsgStr, Color.Red, False)
                        MsgStr = using2S(lg(30), tTyp2, tSNr8)          '#### Transponder: ## dom-transponder ist nicht in ITT-Datenbank vorhanden ####"
                        AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                        dbgstr1 = BuildEventString(129, tTyp2, tSNr8) 'DomEvent(129,xTypSNr8=##)=TrsNotFound
                        Exit Do
                    End If

                    ITT_StammName = IpStr(1, 1) ' used later
                    tmpHexStr2 = IpStr(1, 2) 'used later
                    KartenNrStr = IpStr(1, 3) ' used later

                    ' The display text is built from Vorname followed by Name, with a line for the
                    ' card number added when KartenNr is set.
                    tPrnLine3 = ITT_StammName
                    If Not tmpHexStr2 = "" Then
                        tmpStr2 = tmpHexStr2 + " " + tPrnLine3
                        tPrnLine3 = tmpStr2
                    End If

                    If Not KartenNrStr = "" Then
                        tmpStr2 = karte + ": " + KartenNrStr
                        tPrnLine3 = AddByCrLf(tPrnLine3, tmpStr2)
                    End If

                    ' Address 16 is loaded with a buffer of 32 "0" characters, which the Z8 write
                    ' below sends to the transponder.
                    domcom.Set_EpromAddr(16, -1)
                    CmdStr = StringS("0", 32)
                    domcom.Set_EpromHexBuf(CmdStr)
                    Anz2 = 1
                    ' The Z8 write is sent up to four times. Any result of -4 stops the whole loop
                    ' with event 224 and an info text, and xWait2 is set to 50 before each
                    ' attempt.
                    For xCount = 1 To 4
                        xWait2 = 50
                        dbgstr1 = ""
                        rc = domcom.Send_Command(DeviceTyp, DeviceSNr, cmd1("Z8"), Anz2, 0, 800, 0, False, False, False, False, False, dbgstr1)  '-Write(Add)
                        AddToRtb2("Writing transponder data / rc=" + CStr(rc), Color.DarkViolet, False)
                        If rc = -4 Then '# api-timeout
                            '// info
                            MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(39) + vbCrLf + vbCrLf
                            MsgStr = MsgStr + "(" + lg(40) + ")"
                            AddToMiddleLabel(MsgStr, 3000, False, Color.Black)
                            dbgstr1 = BuildEventString(224, tTyp2, tSNr8)
                            Exit Do
                        End If
                    Next

                    ' Whatever the last attempt returned, this branch ends the function: rc 2
                    ' shows the memory-range text and any other value shows the text from lg(38)
                    ' filled with rc.
                    Select Case rc
                        Case 2 ' store-transponder --> userInfo not within memoryrange
                            MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(36) + vbCrLf + lg(37)
                            AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                            '// info
                            Exit Function
                        Case Else
                            MsgStr = tPrnLine3 + vbCrLf + vbCrLf + using1I(lg(38), rc)
                            AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                            '// info
                            Exit Function
                    End Select
                End If
            End If

            tQuery = "domtronic.ITT_Stamms"
            tTmp2 = "StammTyp,Name,Vorname,KartenNr,gesperrt,Gueltig_von,Gueltig_bis,ITT_ZZone,ITT_ST_T1,ITT_ST_T2"
            ' Reads ten columns of the found record; by position they are StammTyp, Name, Vorname,
            ' KartenNr, gesperrt, Gueltig_von, Gueltig_bis, ITT_ZZone, ITT_ST_T1 and ITT_ST_T2.
            tWhere = WhereStammNr(pStammNr)
            IpRowsCount = 1
            IpColumnsCount = 10

            ' A positive ReplaceNameInfoOnAccess appends one extra import field; for example a
            ' value of 2 adds ",Feld2" and raises the column count to 11.
            If ReplaceNameInfoOnAccess > 0 Then
                tTmp2 &= ",Feld" & ReplaceNameInfoOnAccess
                IpColumnsCount += 1
            End If

            '-Ergebnis-Array
            ReDim IpStr(IpRowsCount, IpColumnsCount)

            If Not sOdb3.ODBC_ReadXRowsXFields(tQuery, tTmp2, tWhere, "", IpColumnsCount, IpRowsCount, IpStr, 0, DataRowCount, AllRowsOk, tmpStr1, 0, 0) Then
                AddToInfoLabel(tmpStr1, -1, 8)
                DisplayDebugMsg(tmpStr1, True)
                RestartErrorMsg = lg(28) '-db-connection-error
                Exit Function
            End If
            DisplayDebugMsg(tmpStr1, False)
            ' The record may have gone missing between the two queries; that case is only logged
            ' and no device command is sent.
            If DataRowCount = 0 Then
                MsgStr = using2I("COM# - StammNr: # no more found in ITT database.!", DEVICE_COM_B, pStammNr)
                AddToRtb2(MsgStr, Color.Red, False)
                Exit Function
            End If
            ' StammTyp is parsed as a hex byte; the two validity timestamps keep only their first
            ' 19 characters, the date and time without fractions.
            AccessRightsHigh = valHexStrB(IpStr(1, 1))
            ITT_StammName = IpStr(1, 2)
            tmpHexStr2 = IpStr(1, 3)
            KartenNrStr = IpStr(1, 4)
            Gesper = IpStr(1, 5)
            ValidFromT1 = Microsoft.VisualBasic.Left(IpStr(1, 6), 19)
            ValidToT2 = Microsoft.VisualBasic.Left(IpStr(1, 7), 19)
            Zone = valI(IpStr(1, 8))
            ' A non-empty ITT_ST_T1 sets ITT_StammEofOrBOF True, which later decides between the
            ' full and the short transponder write.
            ITT_StammEofOrBOF = If(IpStr(1, 9) = "", False, True)
            ' tmpStr3 holds the ITT_ST_T2 timestamp and is passed as the first value of
            ' StammsCols.
            tmpStr3 = Mid(IpStr(1, 10), 1, 19)   ' can be extended to 23 to see fractional
            '// optioneller importFeld
            infoStr3 = ""
            If ReplaceNameInfoOnAccess > 0 Then
                infoStr3 = IpStr(1, 11)
                If infoStr3 = "" Then infoStr3 = "--------"
            End If

            ' Only values 0 to 4 are passed on to SetValidTo; any larger StammTyp value is treated
            ' as 0.
            If AccessRightsHigh > 4 Then ' intialise
                AccessRightsHigh = 0
            End If
            ' Characters 7 and 8 of the string from SetValidTo are read as a hex byte. If they are
            ' "03", Anz121 is 3, and 3 And 2 = 2 sets AccessDummyDataFalse, so access is checked
            ' before any data is written.
            Anz121 = valHexStrB(Mid(SetValidTo(AccessRightsHigh), 7, 2))

            AccessDummyDataFalse = If((Anz121 And 2) = 2, True, False)
            ' With 0 the display line is Vorname plus Name. Values 1 to 3 show the extra import
            ' field, already replaced by dashes when empty, and any other positive value shows
            ' only dashes although the field was read.
            Select Case ReplaceNameInfoOnAccess
                Case 0
                    tPrnLine3 = ITT_StammName
                    If Not tmpHexStr2 = "" Then
                        tmpStr2 = tmpHexStr2 + " " + tPrnLine3
                        tPrnLine3 = tmpStr2
                    End If
                Case 1, 2, 3
                    tPrnLine3 = infoStr3
                Case Else
                    tPrnLine3 = "--------"
            End Select
            If Not KartenNrStr = "" Then
                tmpStr2 = karte + ": " + KartenNrStr
                tPrnLine3 = AddByCrLf(tPrnLine3, tmpStr2)
            End If

            ' The first status message is shown before Build_TrsProgData runs, so the user sees
            ' the name while the data is prepared.
            MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(41) + "..."
            AddToMiddleLabel(MsgStr, 4000, False, Color.Black)

            ' StammsCols must keep this order because Build_TrsProgData receives the array as a
            ' whole; positions 7 to 9 are always empty here.
            StammsCols(0) = tmpStr3
            StammsCols(1) = CStr(pStammNr)
            StammsCols(2) = hex0(AccessRightsHigh, 2)
            StammsCols(3) = tSNr8
            StammsCols(4) = KartenNrStr
            StammsCols(5) = ITT_StammName
            StammsCols(6) = tmpHexStr2
            StammsCols(7) = ""
            StammsCols(8) = ""
            StammsCols(9) = ""
            StammsCols(10) = Gesper
            StammsCols(11) = ValidFromT1
            StammsCols(12) = ValidToT2
            tExportData = New clsEls4DB
            ' Build_TrsProgData returns the programming string and reports an error through
            ' qryFehler and tmpStr1; it also fills EofOrBOF, which the access checks read as the
            ' validity result.
            CmdStr = tExportData.Build_TrsProgData(StammsCols, False, tmpStr1, qryFehler, EofOrBOF, ValidToT2, ErrCode)
            tExportData = Nothing
            ' An error flag or an empty programming string ends the function with lg(42) in
            ' RestartErrorMsg, because there would be nothing to write to the transponder.
            If qryFehler OrElse CmdStr = "" Then
                AddToInfoLabel(tmpStr1, -1, 8)
                DisplayDebugMsg(tmpStr1, True)
                RestartErrorMsg = lg(42)
                Exit Function
            End If
            DisplayDebugMsg(tmpStr1, False)

            ' When the check happens first, a lock, zone 0, failed validity or a closed time zone
            ' is found before anything is written. The order of checks decides the code: locked or
            ' zone 0 give "06", invalid gives "09", zone 32 always gives "01", and any other zone
            ' is decided by CheckAccessOk, giving "01" or "08".
            If AccessDummyDataFalse Then
                If Not Gesper = "0" Then
                    AddToRtb2("Transponder is locked.!", Color.Red, False)
                    tmpStr2 = "06"
                ElseIf Zone = 0 Then
                    AddToRtb2("Transponder not authorised.!", Color.Red, False)
                    tmpStr2 = "06"
                ElseIf EofOrBOF Then
                    AddToRtb2("Transponder not valid.!", Color.Red, False)
                    tmpStr2 = "09"
                ElseIf Zone = 32 Then
                    AddToRtb2("Transponder authorised all time", Color.Blue, False)
                    tmpStr2 = "01"
                Else
                    CheckOk = CheckAccessOk(Zone, itt4db2.OdbcConITT, qryFehler, tmpStr1)
                    If qryFehler Then
                        AddToInfoLabel(tmpStr1, -1, 8)
                        DisplayDebugMsg(tmpStr1, True)
                        RestartErrorMsg = lg(28) '-db-connection-error
                        Exit Function
                    End If
                    If CheckOk Then
                        AddToRtb2(using1I("Timezone: # is valid at time", Zone), Color.Blue, False)
                        tmpStr2 = "01"
                    Else
                        AddToRtb2(using1I("Timezone: # is not valid at time", Zone), Color.Red, False)
                        tmpStr2 = "08"
                    End If
                End If
                ' Any result other than "01" shows a denial text chosen by the code and ends the
                ' function after writing the handling action, so no programming data reaches the
                ' transponder.
                If Not tmpStr2 = "01" Then
                    MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(78) + vbCrLf
                    Select Case tmpStr2
                        Case "08" : MsgStr += lg(34)
                        Case "09" : MsgStr += lg(35)
                        Case Else : MsgStr += lg(33)
                    End Select
                    AddToMiddleLabel(MsgStr, 4000, False, Color.BlueViolet)
                    ' handlingaction hinzufügen
                    tmpStr2 += tTyp2 + tSNr8
                    domcom.Set_EpromAddr(6, -1)
                    domcom.Set_EpromHexBuf(tmpStr2)

                    dbgstr1 = ""
                    rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "2", -1, 0, 3000, 0, False, False, False, False, False, dbgstr1)  '-SetHandlingAction
                    AddToRtb2("Writing handling action / rc=" + CStr(rc), Color.DarkViolet, False)
                    xWait2 = 600
                    Exit Function
                End If
            End If

            ' TrsProgData supplies the ProgRequired flag, an error code and the IntData block that
            ' is appended to the programming string for the full write.
            tQuery = "domtronic.TrsProgData"
            tTmp2 = "ProgRequired,ProgIncomplete,IntData"
            tWhere = WhereStammNr(pStammNr)
            IpRowsCount = 1
            IpColumnsCount = 3
            '-Ergebnis-Array
            ReDim IpStr(IpRowsCount, IpColumnsCount)
            If Not sOdb3.ODBC_ReadXRowsXFields(tQuery, tTmp2, tWhere, "", IpColumnsCount, IpRowsCount, IpStr, 0, DataRowCount, AllRowsOk, tmpStr1, 0, 0) Then
                AddToInfoLabel(tmpStr1, -1, 8)
                DisplayDebugMsg(tmpStr1, True)
                RestartErrorMsg = lg(28) '-db-connection-error
                Exit Function
            End If
            DisplayDebugMsg(tmpStr1, False)
            ' A missing TrsProgData row triggers one retry through ELS: pStammNr is reset to 0 and
            ' the loop restarts at the lookup. This happens only if ELS was not queried yet and is
            ' reachable, and otherwise the function ends with lg(42).
            If DataRowCount = 0 Then
                MsgStr = using2I("COM# - StammNr: # - TrsProgData not found in ITT database.!", DEVICE_COM_B, pStammNr)
                AddToRtb2(MsgStr, Color.Red, True)
                If Not ElsQueryDone Then
                    If ElsConOk Then
                        MsgStr = "Trying to query neccessary data from ELS database..."
                        AddToRtb2(MsgStr, Color.Red, False)
                        pStammNr = 0
                        Continue Do
                    End If
                End If
                xWait2 = 1000
                MsgStr = lg(42)
                AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                Exit Function
            End If
            ' ProgRequired is taken as set only when it reads exactly "1"; ErrCode from the table
            ' replaces the value returned by Build_TrsProgData.
            AuthorisationOk = If(IpStr(1, 1) = "1", True, False)
            ErrCode = valI(IpStr(1, 2))

            ' The full write is chosen when ProgRequired is set, when ITT_ST_T1 is empty, or when
            ' objPwdOk is False. Only when none of these holds does DO_WRITEALLBLOCKS decide; for
            ' example ProgRequired 0, ITT_ST_T1 filled and objPwdOk True gives False, then the
            ' setting.
            IsAllInOne = AuthorisationOk OrElse Not (ITT_StammEofOrBOF AndAlso objPwdOk)
            If Not IsAllInOne Then
                IsAllInOne = DO_WRITEALLBLOCKS
            End If

            If IsAllInOne Then
                MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(41) + "..."
                AddToMiddleLabel(MsgStr, 4000, True, Color.Black)         '....schreibe Transpondergültigkeit

                '//
                tmpStr2 = CmdStr + IpStr(1, 3)
                ' The full write loads CmdStr plus IntData at address 224 and sends command "1".
                ' There are at most two attempts, and xWait2 is set to 50 between them.
                domcom.Set_EpromAddr(224, -1)
                domcom.Set_EpromHexBuf(tmpStr2)
                Anz2 = -1
                For xCount = 1 To 2
                    dbgstr1 = ""
                    rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "1", Anz2, 0, 3000, 0, False, False, False, False, False, dbgstr1)  '-Write(Add) to transponder
                    AddToRtb2("Writing complete authorisation data / rc=" + CStr(rc), Color.DarkViolet, False)
                    ' On -4 the loop stops. When ITT_ST_T1 was empty or objPwdOk was False,
                    ' WriteTrsInitData runs first, and its failure ends the function without the
                    ' updates below.
                    If rc = -4 Then '# api-timeout
                        If ITT_StammEofOrBOF AndAlso objPwdOk Then
                            Exit For
                        End If
                        If Not WriteTrsInitData(tPrnLine3, ITT_StammEofOrBOF) Then
                            Exit Function
                        End If
                        Exit For
                    Else
                        If xCount = 1 Then
                            xWait2 = 50
                        End If
                    End If
                Next
                '//

            Else
                ' The short write sends only CmdStr at address 16 with the Z8 command. There are
                ' up to four attempts, stopping early on -4.
                domcom.Set_EpromAddr(16, -1)
                domcom.Set_EpromHexBuf(CmdStr)

                Anz2 = 1
                For xCount = 1 To 4
                    dbgstr1 = ""
                    rc = domcom.Send_Command(DeviceTyp, DeviceSNr, cmd1("Z8"), Anz2, 0, 800, 0, False, False, False, False, False, dbgstr1)  '-Write(Add)
                    AddToRtb2("Writing transponder data / rc=" + CStr(rc), Color.DarkViolet, False)
                    If rc = -4 Then '# api-timeout
                        Exit For
                    Else
                        If xCount < 4 Then
                            xWait2 = 50
                        End If
                    End If
                Next
            End If

            ' rc -4 is the only case that continues to the handling action, the database updates
            ' and the HandleToCondMan result. Codes 2 and others just show a message, and the
            ' function then returns False with event 158.
            Select Case rc
                Case -4 'write error
                    ' A non-zero ErrCode from TrsProgData shows the lg(80)/lg(81) text in place of
                    ' lg(44) and sets xWait2 to 600.
                    If ErrCode = 0 Then
                        MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(44)
                        AddToMiddleLabel(MsgStr, 3000, False, Color.Black)
                    Else
                        MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(80)
                        MsgStr = AddByCrLf(MsgStr, lg(81))
                        AddToMiddleLabel(MsgStr, 3000, False, Color.DarkViolet)
                        xWait2 = 600
                    End If

                    ' Weekday with vbMonday numbers Monday as 1 through Sunday as 7, which selects
                    ' lg(45) to lg(51). The first ten characters of ValidToT2 give the date and
                    ' characters 12 to 16 give hh:mm for the info label.
                    Select Case Weekday(CDate(Mid(ValidToT2, 1, 10)), vbMonday)
                        Case 1 : WeekdayStr = lg(45)
                        Case 2 : WeekdayStr = lg(46)
                        Case 3 : WeekdayStr = lg(47)
                        Case 4 : WeekdayStr = lg(48)
                        Case 5 : WeekdayStr = lg(49)
                        Case 6 : WeekdayStr = lg(50)
                        Case 7 : WeekdayStr = lg(51)
                        Case Else : WeekdayStr = "<?>."
                    End Select
                    WeekdayStr = WeekdayStr + " " + DateDbToGr(Mid(ValidToT2, 1, 10))
                    MsgStr = using2S(lg(52) + ": " + lg(53), WeekdayStr, Mid(ValidToT2, 12, 5))
                    AddToInfoLabel(MsgStr, 3000, 24)

                    ' If access was already checked before writing, reaching this point means it
                    ' passed, so "01" is used directly. Otherwise the same ordered checks as above
                    ' run now, after the data was written.
                    If AccessDummyDataFalse Then
                        tmpStr2 = "01"
                    ElseIf Not Gesper = "0" Then
                        AddToRtb2("Transponder is locked.!", Color.Red, False)
                        tmpStr2 = "06"
                    ElseIf Zone = 0 Then
                        AddToRtb2("Transponder not authorised.!", Color.Red, False)
                        tmpStr2 = "06"
                    ElseIf EofOrBOF Then
                        AddToRtb2("Transponder not valid.!", Color.Red, False)
                        tmpStr2 = "09"
                    ElseIf Zone = 32 Then
                        AddToRtb2("Transponder authorised all time", Color.Blue, False)
                        tmpStr2 = "01"
                    Else
                        CheckOk = CheckAccessOk(Zone, itt4db2.OdbcConITT, qryFehler, tmpStr1)
                        If qryFehler Then
                            AddToInfoLabel(tmpStr1, -1, 8)
                            DisplayDebugMsg(tmpStr1, True)
                            RestartErrorMsg = lg(28) '-db-connection-error
                            Exit Function
                        End If
                        If CheckOk Then
                            AddToRtb2(using1I("Timezone: # is valid at time", Zone), Color.Blue, False)
                            tmpStr2 = "01"
                        Else
                            AddToRtb2(using1I("Timezone: # is not valid at time", Zone), Color.Red, False)
                            tmpStr2 = "08"
                        End If
                    End If
                    ' The handling action is written in every rc -4 case, including a grant, with
                    ' the code followed by type and serial at address 6.
                    tmpStr2 += tTyp2 + tSNr8
                    domcom.Set_EpromAddr(6, -1)
                    domcom.Set_EpromHexBuf(tmpStr2)

                    dbgstr1 = ""
                    rc = domcom.Send_Command(DeviceTyp, DeviceSNr, "2", -1, 0, 3000, 0, False, False, False, False, False, dbgstr1)  '-SetHandlingAction
                    AddToRtb2("Writing handling action / rc=" + CStr(rc), Color.DarkViolet, False)
                    ' ProgRequired is cleared only after a full write, so a short write leaves a
                    ' pending full programming in place.
                    If IsAllInOne Then
                        sSql = "update domtronic.TrsProgData set ProgRequired=0 where StammNr=" + CStr(pStammNr)
                        If Not sOdb3.ODBC_ExecUpdateStatement("domtronic.TrsProgData", sSql, 0, UpdateDone, True, tmpStr1) Then
                            AddToInfoLabel(tmpStr1, -1, 8)
                            DisplayDebugMsg(tmpStr1, True)
                            RestartErrorMsg = lg(43)
                            Exit Function
                        End If

                    End If
                    ' ITT_ST_T1 is set to the current time, which makes ITT_StammEofOrBOF True on
                    ' the next read of this record. ITT_ST_T2 becomes the validity end that was
                    ' written, and UpdateT1T2 is set to 1.
                    tmpStr2 = "UpdateT1T2=1,ITT_ST_T1=now(*),ITT_ST_T2=" + sOdb3.Convert_DateTime(ValidToT2)
                    sSql = "update domtronic.ITT_Stamms set " + tmpStr2 + " where StammNr=" + CStr(pStammNr)
                    If Not sOdb3.ODBC_ExecUpdateStatement("domtronic.ITT_Stamms", sSql, 0, UpdateDone, True, tmpStr1) Then
                        AddToInfoLabel(tmpStr1, -1, 8)
                        DisplayDebugMsg(tmpStr1, True)
                        RestartErrorMsg = lg(43)
                        Exit Function
                    End If
                    UpdateTrsProgDates = True

                Case 2 ' store-transponder --> userInfo not within memoryrange
                    MsgStr = tPrnLine3 + vbCrLf + vbCrLf + lg(36) + vbCrLf + lg(37)
                    AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
                Case Else
                    MsgStr = tPrnLine3 + vbCrLf + vbCrLf + using1I(lg(38), rc)
                    AddToMiddleLabel(MsgStr, 4000, False, Color.DarkViolet)
            End Select
            sOdb3 = Nothing
            ' Event 157 carries "FF" and the validity end from BuildDateTime8String, and it is the
            ' only path that returns True; every other write result records event 158.
            If rc = -4 Then
                tmpStr2 = BuildDateTime8String(ValidToT2)
                dbgstr1 = BuildEventString(157, "FF", tmpStr2) 'EventDataTransferError(FF/200201..)
                HandleToCondMan = True
            Else
                dbgstr1 = BuildEventString(158, tTyp2, tSNr8) 'DomEvent(158,KartenTX)=KartenTransEndOk
            End If
            Exit Do '<- exit-loop
        Loop
        ' In event mode the last event string is stored as hex in the same temp-event.dat file
        ' used by the polling thread, and TempEventDataExists is set.
        If EventMode Then
            HandleEventDataStr = StringToHex2x(dbgstr1, False) ' text-to-hexstr
            HandleEventDataFile = AppDir + "temp-event.dat"
            WriteDatFile(HandleEventDataFile, HandleEventDataStr)
            TempEventDataExists = True
        End If
        Return HandleToCondMan
    End Function

    ''' <summary>
    ''' Runs on the background thread. Each cycle is one pass of the inner Do, left by Exit Do,
    ''' after which the thread idles until a restart is requested or the program is cancelled.
    ''' ComStatusPolling2Active stays True for the duration of a cycle.
    ''' </summary>
    Protected Sub ComStatusThread2()
        Dim result As Integer
        Dim RetInfoStr As String
        Dim HandleEventDataStr As String
        Dim HandleEventDataFile As String

        Dim RetInfoByte As Integer
        Dim resultText As String

        ' Any runtime error is logged with the low 16 bits of Err.Number and then resumes at
        ' LoopEndOk, which ends the thread; ComStatusPolling2 creates a new one on a later call.
        On Error GoTo ErrorExit
        Do
            Do
                ComStatusPolling2Active = True

                RetInfoStr = ""
                resultText = ""
                HandleEventDataStr = ""
                HandleEventDataFile = ""
                result = 0
                RetInfoByte = 0

                ' Status request "R" with a 500 timeout; any non-zero result is an error and is
                ' mapped to text for the log.
                result = domcom.Send_Command(DeviceTyp, DeviceSNr, "R", -1, 0, 500, 0, False, False, False, False, False, RetInfoStr)  '-StatusRequest
                '######################################
                ' error or no stat or cmd missmatch
                '######################################
                If Not result = 0 Then
                    Select Case result
                        Case -8 'Message Error
                            resultText = "Message Error"
                        Case -5 'TimeOut
                            resultText = "TimeOut"
                        Case -4
                            resultText = "Got no Return Data"
                        Case Else
                            resultText = "Other Error: " & CStr(result)
                    End Select
                    AddToRtb2("ComPolling2 - Cmd: StatusRequest failed with rc=" + CStr(result) + " - " + resultText, Color.DarkViolet, False)
                    ' The returned info is logged only when it says more than an empty string or
                    ' "[0]".
                    If Not RetInfoStr = "" Then
                        If Not RetInfoStr = "[0]" Then
                            AddToRtb2("(RetInfo: " + RetInfoStr + ")", Color.DarkViolet, False)
                        End If
                    End If
                    ' A failed status request marks the device offline but DeviceConDone True, and
                    ' the next cycle is scheduled with 2000 in place of 500.
                    DeviceConOk = False
                    DeviceConDone = True
                    StatusTimer2(2000, 1)
                    Exit Do

                End If

                ' The online message is logged only on the transition from offline, so repeated
                ' successful polls stay silent.
                If Not DeviceConOk Then
                    AddToRtb2("ComPolling2 - Device is online (Cmd: StatusRequest ok)", Color.DarkViolet, False)
                    DeviceConOk = True
                End If
                DeviceConDone = True

                ' Characters 9 and 10 of the status reply are parsed as a hex byte. Bit &H80
                ' signals waiting event data, so "80" leads to a fetch and "7F" gives 0 and skips
                ' it.
                RetInfoByte = valHexStrB(Mid(RetInfoStr, 9, 2))

                If (RetInfoByte And &H80) = 0 Then  ' HandleEventData-Bit
                    '######################################
                    StatusTimer2(500, 1)
                    Exit Do
                End If

                ' Event data is fetched with command "V" into the same RetInfoStr buffer,
                ' replacing the status reply.
                result = domcom.Send_Command(DeviceTyp, DeviceSNr, "V", -1, 0, 500, 0, False, False, False, False, False, RetInfoStr)  '-GetEventData
                '######################################
                ' error or api ERR or no data
                '######################################

                If Not result = 0 Then
                    Select Case result
                        Case -8 'Message Error
                            resultText = "Message Error"
                        Case -5 'TimeOut
                            resultText = "TimeOut"
                        Case -4
                            resultText = "Got no Return Data"
                        Case Else
                            resultText = "Other Error: " & CStr(result)
                    End Select
                    AddToRtb2("ComPolling2 - Cmd: GetEvents failed with rc=" + CStr(result) + " - " + resultText, Color.DarkViolet, False)
                    If Not RetInfoStr = "" Then
                        If Not RetInfoStr = "[0]" Then
                            AddToRtb2("(RetInfo: " + RetInfoStr + ")", Color.DarkViolet, False)
                        End If
                    End If
                    ' A failed fetch marks the device offline but leaves DeviceConDone as it was,
                    ' and it schedules the next cycle at 2000.
                    DeviceConOk = False
                    StatusTimer2(2000, 1)
                    Exit Do
                End If

                ' An empty event reply is not an error; the next cycle simply follows at the
                ' normal 500 interval.
                If RetInfoStr = "" Then
                    StatusTimer2(500, 1)
                    Exit Do
                End If

                '######################################
                ' write data to temp_file (when notsent yet)
                '######################################

                HandleEventDataActive = True                    'lock
                ' HandleEventDataActive is True only while HandleEventData processes the reply,
                ' and the reply is then kept as hex in temp-event.dat.
                HandleEventData(RetInfoStr)                     'handle data
                HandleEventDataActive = False                   'unlock
                HandleEventDataStr = StringToHex2x(RetInfoStr, False) ' text-to-hexstr
                HandleEventDataFile = AppDir + "temp-event.dat"
                WriteDatFile(HandleEventDataFile, HandleEventDataStr)
                TempEventDataExists = True
                StatusTimer2(500, 1)
                Exit Do
            Loop
            ' The restart flag is cleared only at the end of a cycle, so a request set while the
            ' cycle was running is dropped here.
            RestartComStatusThread2 = False
            ComStatusPolling2Active = False
            If CancelProgram Then
                Exit Sub
            End If
            ' The thread waits in 40 ms steps until ComStatusPolling2 sets RestartComStatusThread2
            ' or CancelProgram becomes True. Either leads back to the outer condition, which ends
            ' the thread on cancel.
            Do
                Thread.Sleep(40)
                If RestartComStatusThread2 Then             '-status-polling.thread.2
                    Exit Do
                End If
                If CancelProgram Then
                    Exit Do
                End If
            Loop
        Loop While Not CancelProgram
        Exit Sub
LoopEndOk:
        Exit Sub
ErrorExit:
        AddToRtb2(using2S("ComStatusThread2 - Error: # - #", CStr(Err.Number And 65535), Err.Description), Color.Red, True)
        Resume LoopEndOk
    End Sub

    ''' <summary>
    ''' Runs a polling step only when StatusTimer2(0, 2) returns True, and it reschedules the next
    ''' check at 2000 before doing anything else.
    ''' </summary>
    Private Sub ComStatusPolling2()
        '//
        If Not StatusTimer2(0, 2) Then Exit Sub
        '//
        StatusTimer2(2000, 1)                               'start-next-status check-in X seconds
        Dim tempfil As String = AppDir + "temp-event.dat"
        Dim tempfilN As Long
        ' When temp-event.dat has reached 20000 bytes, no cycle is started and the next check is
        ' pushed to ALIVE_INTERVAL_5.
        If FileExists(tempfil, False) Then
            tempfilN = FileLen(tempfil)
            If tempfilN >= 20000 Then
                StatusTimer2(ALIVE_INTERVAL_5, 1)       ' watch-dog
                Exit Sub
            End If
        End If
        '//
        If Not SendThread2 Is Nothing Then                  'thread-exists?
            ' A live thread waiting in its idle loop is woken by setting the restart flag, which
            ' avoids creating a new thread on every call.
            If SendThread2.IsAlive Then
                If Not RestartComStatusThread2 Then         '-status-polling.thread.2
                    RestartComStatusThread2 = True          '-request-restart when in a loop
                    Thread.Sleep(0)
                    Exit Sub
                End If
            End If
            ' If the flag was still True, the earlier request was not consumed by a finished
            ' cycle. The existing thread is then aborted and replaced by a new one.
            If SendThread2.IsAlive Then
                SendThread2.Abort()
            End If
            RestartComStatusThread2 = False
            SendThread2 = Nothing
        End If
        SendThread2 = New Thread(AddressOf ComStatusThread2)
        ' As a background thread it does not keep the process alive when the form's application
        ' exits.
        SendThread2.IsBackground = True
        SendThread2.Start()
        Thread.Sleep(0)
        AddToRtb2("sendThread2 started...", Color.Blue, False)
    End Sub

End Class
