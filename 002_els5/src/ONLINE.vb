' Handles online command queueing and on/off status changes for reader devices.
' Device_IsOnline2Device and Device_IsOnline2IpDevice decide from the device type code whether a
' device is reached online or by batch. Send_OnlineCmd writes handheld commands and program flags,
' then inserts one quadalin.OnlineCmd row per target line and adds a per-line global atom.
' Device_Status_Aendern takes the devices dragged from a list view, asks the user to confirm, runs
' SetDeviceStatus for each without committing, then commits once and sends follow-up commands.
' Most calls here pass DoCommit False so that one Commit or Rollback by the outermost caller
' covers every statement; Get_OnOrOfflineDevicesShort_lv1 fills the list view whose item keys that
' drag flow parses.
Imports cyvilor
Imports System.Collections.Specialized

Module ONLINE

    Public Function Delete_IO_Device_Zuordnung(ByVal DeviceNr As Integer, _
                                               ByRef DoCommit As Boolean _
                                               ) As Boolean
        Dim TblName As String = "quadalin.IO_Device_Zuordnung"
        Dim SqlStmt As String = "delete from " & TblName
        ' Both placeholders receive the same number, so DeviceNr 7 gives " where I_DeviceNr=7 or
        ' O_DeviceNr=7".
        SqlStmt = SqlStmt & using2I(" where I_DeviceNr=# or O_DeviceNr=#", DeviceNr, DeviceNr)
        Dim IoErr As Boolean
        If Not SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then Exit Function
        Return True
    End Function

    Public Function Delete_OnlineStat_Device(ByVal DeviceNr As Integer, _
                                             ByRef DoCommit As Boolean _
                                             ) As Boolean
        'Refresh oder Statusverminderung online am Device

        Dim WhereCondition, SqlStmt As String
        Dim IoErr As Boolean

        ' Without ELSLINE_ONLINE2 the online tables are not maintained here, so success is
        ' reported without touching the database.
        If Not ELSLINE_ONLINE2 Then Return True

        ' WhereCondition holds the SET clause as well as the filter; DeviceNr 12 gives "update
        ' quadalin.OnlineStat set Status=null where DeviceNr=12". The row is kept and only its
        ' Status is cleared.
        WhereCondition = using1I("Status=null where DeviceNr=#", DeviceNr)
        SqlStmt = using2S("update # set #", "quadalin.OnlineStat", WhereCondition)
        ' A failed update falls through to the function's default return value of False.
        If SQL_ExecUpdateStatement(TBL_LESER, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then Return True

    End Function

    ''' <summary>
    ''' Removes a device's queued commands, but only once the device has no line number. A device
    ''' that still has a line keeps its commands and the function returns True without deleting
    ''' anything.
    ''' </summary>
    Public Function Delete_OnlineCmd_Device(ByVal DeviceNr As Integer, _
                                            ByVal DoCommit As Boolean) As Boolean
        Dim TblName, WhereCondition, SqlStmt As String
        Dim DbError As Boolean
        Dim LineNr As Integer
        Dim IoErr As Boolean

        If Not ELSLINE_ONLINE2 Then Return True

        ' A line number above 0 means the device is still assigned to a line.
        LineNr = LINE1.Get_LineNr(DeviceNr, DbError)
        ' A lookup error leaves the function with the default False.
        If DbError Then Exit Function
        If LineNr > 0 Then
            Return True
        End If

        TblName = "quadalin.OnlineCmd_Failed"
        WhereCondition = "where DeviceNr=" & DeviceNr
        SqlStmt = using2S("delete from # #", TblName, WhereCondition)
        ' Failed commands are deleted first, and the pending table only if that delete succeeded.
        ' Both deletes share DoCommit, so with False the caller commits or rolls back both
        ' together.
        If SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then
            TblName = "quadalin.OnlineCmd"
            SqlStmt = using2S("delete from # #", TblName, WhereCondition)
            If SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns True for online handling and False for batch. Modem codes follow
    ''' IncludeModemDevices. Listed codes and "2E"/"2F" reach Return True through their empty case
    ''' bodies. For "42" the stored sub-type decides, and any other code is False.
    ''' </summary>
    Public Function Device_IsOnline2Device(ByVal DeviceTyp As String, _
                                           ByVal DeviceNr As Integer, _
                                           Optional ByVal IncludeModemDevices As Boolean = False _
                                          ) As Boolean
        'Antwort: true = Befehl wird ONLINE abgewickelt
        '         false= Befehl wird im Batch gelaufen

        Select Case DeviceTyp
            Case "0A", "0B"    'Modem
                Return IncludeModemDevices
            Case "11", "12", "13", "15", "16", "18", "22", _
                 "32", "34", "36", "3C", "3E", "3F", "47", "4B", "4F", _
                 "26", "48", "50", "53", "58", "5C", "62", "71", "28", "29"
            Case "42"
                'Systemkartenleser:
                Dim uTyp As String = ""
                ' The device's stored sub-type is read into uTyp. A failed read leaves through
                ' Exit Function, so the answer is False and the device is handled by batch.
                If Not DATABASE.Get_DeviceOtherData(DeviceNr, 300, _
                                              "DeviceTyp", uTyp, "") Then Exit Function
                Select Case uTyp
                    ' An empty case body means these sub-types continue to the Return True at the
                    ' end.
                    Case "22", "26", "36", "47", "48", "28", "29", "4B", "4F"
                    Case Else
                        Return False 'per Stapel CMDs senden!
                End Select
            Case "2E", "2F"
            Case Else
                Return False 'per Stapel CMDs senden!
        End Select
        Return True
    End Function

    ''' <summary>
    ''' This is a narrower test than Device_IsOnline2Device: only four direct codes qualify. For
    ''' "42", the same sub-types qualify except "36". A failed sub-type read also gives False.
    ''' </summary>
    Public Function Device_IsOnline2IpDevice(ByVal DeviceTyp As String, _
                                             ByVal DeviceNr As Integer _
                                            ) As Boolean
        'Antwort: true = Device kann auch online angesprochen werden

        Select Case DeviceTyp
            Case "22", "47", "4B", "4F"
                Return True
            Case "42"
                'Systemkartenleser:
                Dim uTyp As String = ""
                If Not DATABASE.Get_DeviceOtherData(DeviceNr, 300, _
                                              "DeviceTyp", uTyp, "") Then Exit Function
                Select Case uTyp
                    Case "22", "26", "47", "48", "28", "29", "4B", "4F"
                        Return True
                End Select
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Queues one "SI" command for each active device of type '3F', and only when both
    ''' ELSLINE_ONLINE2 and PRO_TRSMODE_INTELLIGENT are set. DbError reports only the count query; a
    ''' failed read or send ends the sub silently.
    ''' </summary>
    Public Sub Send_ITTSync(ByRef DbError As Boolean)

        If Not (ELSLINE_ONLINE2 AndAlso _
                PRO_TRSMODE_INTELLIGENT) Then Exit Sub
        Dim aTableName As String = "quadalin.Devices"
        Dim aWhere As String = "where DeviceTyp = '3F' and Status=1"
        ' The count sizes the array. A count of zero means there is nothing to send.
        Dim iRecord As Integer = Get_Count(aTableName, aWhere, 0, DbError)
        If DbError Then Exit Sub
        If iRecord = 0 Then Exit Sub
        Dim aFields As String = "DeviceNr"
        Dim NrFields As Integer = 1
        ' The array is used 1-based: rows 1..iRecord and field 1. Index 0 is unused.
        Dim aArray(iRecord, NrFields) As String
        Dim rRows As Integer, rError As Boolean
        If Not ReadXRowsXFields(aTableName, aFields, aWhere, "", NrFields, iRecord, aArray, 0, rRows, rError, 0, 0) Then Exit Sub

        Dim iRow, iDeviceNr As Integer
        For iRow = 1 To rRows
            iDeviceNr = valI(aArray(iRow, 1), False)
            ' Each send commits on its own (DoCommit True). The first failure stops the loop, and
            ' the commands queued before it stay committed.
            If Not Send_OnlineCmd("SI", iDeviceNr, 0, "null", True) Then Exit Sub
        Next iRow
        aArray = Nothing

    End Sub


    Public Sub Send_ITTSync_2F(ByRef DbError As Boolean)
        '2014.09.10: Technik erklärt, daß bei ITT Sync nur die 2F-Leser angesprochen werden.

        If Not (ELSLINE_ONLINE2 AndAlso _
                PRO_TRSMODE_INTELLIGENT) Then Exit Sub
        Dim aTableName As String = "quadalin.Devices"
        Dim aWhere As String = "where DeviceTyp = '2F' and Status=1"
        Dim iRecord As Integer = Get_Count(aTableName, aWhere, 0, DbError)
        If DbError Then Exit Sub
        If iRecord = 0 Then Exit Sub
        Dim aFields As String = "DeviceNr"
        Dim NrFields As Integer = 1
        Dim aArray(iRecord, NrFields) As String
        Dim rRows As Integer, rError As Boolean
        If Not ReadXRowsXFields(aTableName, aFields, aWhere, "", NrFields, iRecord, aArray, 0, rRows, rError, 0, 0) Then Exit Sub

        Dim iRow, iLine As Integer
        Dim LineArr(LineArray(xLineCount)) As Boolean

        For iRow = 1 To rRows
            iLine = Get_LineNr(valI(aArray(iRow, 1), False), DbError)
            If DbError Then Exit Sub
            LineArr(iLine) = True
        Next iRow

        Dim iAtom As String
        For iRow = 1 To LineArray(xLineCount)
            If LineArr(iRow) Then
                'hDevice kann die Verbindung registriert haben, aber deselektiert sein. Online CMD senden:
                iAtom = using1I("ISRV5_#_CHECKCMD", iRow) & Chr(0)
                If GlobalFindAtom(iAtom) = 0 Then GlobalAddAtom(iAtom)
                ' The negated line number is passed as DeviceNr. Send_OnlineCmd reads a negative
                ' number as "this line only" and stores DeviceNr 0.
                If Not Send_OnlineCmd("SI", -iRow, 0, "null", True) Then Exit Sub
            End If
        Next iRow
        aArray = Nothing

    End Sub

    ''' <summary>
    ''' Purges earlier "BL" commands for the same transponder, from the failed table first and then
    ''' the pending one. Send_OnlineCmd calls it with the first 10 characters of the parameter and
    ''' DoCommit False, so the purge and the new insert form one transaction.
    ''' </summary>
    Private Function Delete_BLOnlineCmd_Transponder(ByVal tTypSNr10 As String, _
                                                    ByVal DoCommit As Boolean) As Boolean
        Dim ParameterFN, TblName, WhereCondition, SqlStmt As String
        Dim IoErr As Boolean

        If Not ELSLINE_ONLINE2 Then Return True

        ' The column name is passed through AddChr34 when USE_FBSQL is set and is used bare
        ' otherwise.
        If USE_FBSQL Then
            ParameterFN = AddChr34("Parameter")
        Else
            ParameterFN = "Parameter"
        End If

        TblName = "quadalin.OnlineCmd_Failed"
        ' Single quotes in the key are doubled so that it stays a literal, and the trailing %
        ' makes it a prefix match: key ABC gives "where Kommando='BL' and Parameter like 'ABC%'".
        WhereCondition = using2S("where Kommando='BL' and # like '#%'", ParameterFN, Replace(tTypSNr10, "'", "''"))
        SqlStmt = using2S("delete from # #", TblName, WhereCondition)
        If SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then
            TblName = "quadalin.OnlineCmd"
            SqlStmt = using2S("delete from # #", TblName, WhereCondition)
            If SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 100, IoErr, "", -1, DoCommit) Then
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Switches every dropped device on (stat "1") or off. The steps run in order: confirm with the
    ''' user, optionally change the assignment, determine line numbers, update each device without
    ''' committing, then commit once and send follow-up commands. It returns False on cancel, an
    ''' empty drop or any error, and a database error rolls back everything written here.
    ''' </summary>
    Public Function Device_Status_Aendern(ByVal lv2 As ctrl_lv, _
                                          ByVal cbData As DataObject, _
                                          ByVal stat As String, _
                                          ByVal SourceTyp As String, _
                                          ByVal SourceDeviceNr As String, _
                                          ByVal DoUpdDevAen As Boolean, _
                                          Optional ByVal ZuordnungAendern As Boolean = False) As Boolean

        ' True unless both SourceTyp and SourceDeviceNr are "0". Only then is a source header
        ' built and the user asked to confirm.
        Dim QuelleEqual0 As Boolean = Not (SourceTyp = "0" And SourceDeviceNr = "0")
        Dim msg As String = ""
        Dim s21, s22, akttit, f2 As String
        Dim NodeKey As String
        Dim AnzRec As Integer = 0
        Dim SelectedDevices As StringCollection
        Dim sAttrib As String()
        Dim LineNrArrO(), LineNrArrN() As Integer
        Dim DevTyp, uid, LeserName As String
        Dim UrsDeviceNr As String = ""
        Dim sAnzAendern As String
        Dim BoxStyle As MsgBoxStyle
        Dim SelLen, iRow As Integer
        Dim Amb As Integer
        Dim DbError, IoErr As Boolean
        Dim LoeschOnline As Boolean
        Dim CmdStatus As Boolean
        Dim CheckDTypes As Boolean

        If QuelleEqual0 AndAlso SourceDeviceNr <> "" Then
            f2 = Get_DeviceTypDesc(SourceTyp, DbError)
            If DbError Then GoTo ErrExit
            akttit = Get_DeviceDesc(SourceDeviceNr, DbError)
            If DbError Then GoTo ErrExit
            NodeKey = Format2(f2, akttit)
            msg = using1S(LG(1003), NodeKey) & vbCrLf
            ' The warning about the listed reader types is enabled only in intelligent mode with
            ' source type "FF".
            CheckDTypes = PRO_TRSMODE_INTELLIGENT AndAlso _
                          SourceTyp = "FF"
        End If

        ' Without a file-drop list there is nothing to change, so the function beeps and returns
        ' False.
        If Not cbData.ContainsFileDropList Then BeepZ() : Exit Function
        SelectedDevices = cbData.GetFileDropList
        SelLen = SelectedDevices.Count
        If SelLen = 0 Then BeepZ() : Exit Function
        If QuelleEqual0 Then
            If SelLen = 1 Then
                ' Entries have the form ..._Type_Nr, as built by Get_OnOrOfflineDevicesShort_lv1.
                ' For example, "N_3F_17" gives UBound 2, DevTyp "3F" and UrsDeviceNr "17".
                sAttrib = Split(cbData.GetFileDropList().Item(0), "_", , vbTextCompare)
                AnzRec = UBound(sAttrib)
                DevTyp = sAttrib(AnzRec - 1)
                UrsDeviceNr = sAttrib(AnzRec)
                f2 = Get_DeviceTypDesc(DevTyp, DbError)
                If DbError Then GoTo ErrExit
                akttit = Get_DeviceDesc(UrsDeviceNr, DbError)
                If DbError Then GoTo ErrExit
                LeserName = Format2(f2, akttit)
                If stat = "1" Then
                    sAnzAendern = using1S(LG(995), LeserName)
                Else
                    sAnzAendern = using1S(LG(996), LeserName)
                End If
                msg = msg & sAnzAendern
                If CheckDTypes AndAlso _
                 InStr("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", AddHk(DevTyp), vbTextCompare) > 0 Then
                    msg = msg & vbCrLf & vbCrLf & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                    msg = msg & vbCrLf & using1S(LG(1522), els5F.lblTitle.Text)
                    BoxStyle = vbDefaultButton2
                End If
                ' Any answer other than Yes aborts before anything is written.
                If MsgBox1(msg, BoxStyle Or vbQuestion Or vbYesNo, "") <> vbYes Then Exit Function
            Else
                If stat = "1" Then
                    sAnzAendern = using1S(LG(263), els5F.lblTitle.Text)
                Else
                    sAnzAendern = using1S(LG(264), els5F.lblTitle.Text)
                End If
                msg = msg & sAnzAendern
                If CheckDTypes Then
                    s21 = ""
                    ' Collects the names of the selected listed-type devices, comma-separated, in
                    ' s21. Amb counts them and selects the singular text (1522) or the plural text
                    ' (1523).
                    For iRow = 1 To SelLen
                        sAttrib = Split(SelectedDevices(iRow - 1), "_", , vbTextCompare)
                        AnzRec = UBound(sAttrib)
                        DevTyp = sAttrib(AnzRec - 1)
                        If InStr("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", AddHk(DevTyp), vbTextCompare) > 0 Then
                            LeserName = Get_DeviceDesc(sAttrib(AnzRec), DbError)
                            If DbError Then GoTo ErrExit

                            Amb += 1
                            If s21 = "" Then
                                s21 = LeserName
                            Else
                                s21 = s21 & ", " & LeserName
                            End If
                        End If
                    Next iRow
                    If Amb > 0 Then
                        msg = msg & vbCrLf & vbCrLf & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                        If Amb = 1 Then
                            msg = msg & vbCrLf & using1S(LG(1522), s21)
                        Else
                            msg = msg & vbCrLf & using1S(LG(1523), s21)
                        End If
                        BoxStyle = vbDefaultButton2
                    End If
                End If
                If MsgBox1(msg, BoxStyle Or vbQuestion Or vbYesNo, "") <> vbYes Then Exit Function
            End If
        End If

        ' The assignment is changed before any status and commits nothing itself. If it fails, the
        ' function aborts.
        If ZuordnungAendern Then
            If stat = "1" Then
                s22 = "X1"
            Else
                s22 = "X0"
            End If
            If Not Device_Zuordnung_Aendern(cbData, s22, "", False) Then Exit Function
        End If

        'LineNr bestimmen:
        ReDim LineNrArrO(SelLen), LineNrArrN(SelLen)

        ' Both arrays are indexed 1..SelLen. Switching on fills LineNrArrO with the line each
        ' device should get and leaves LineNrArrN at 0. Switching off stores the current line in
        ' LineNrArrN and passes -1 as the new line.
        If (stat = "1") Then
            For iRow = 1 To SelLen
                If xLineCount > 1 Then
                    sAttrib = Split(SelectedDevices(iRow - 1), "_", , vbTextCompare)
                    AnzRec = UBound(sAttrib)
                    UrsDeviceNr = sAttrib(AnzRec)
                    LineNrArrO(iRow) = Get_LineNr(valI(UrsDeviceNr, False), DbError)
                    If DbError Then GoTo ErrExit
                    ' A device that has no line yet gets one from Select_LineNr.
                    If LineNrArrO(iRow) = 0 Then
                        LineNrArrO(iRow) = Select_LineNr(valI(UrsDeviceNr, False), "", "", DbError, IoErr)
                        If DbError Or IoErr Then GoTo ErrExit
                    End If
                Else
                    ' With a single line (xLineCount <= 1), every device takes LineArray(1)
                    ' without any database lookup.
                    LineNrArrO(iRow) = LineArray(1)
                End If
            Next iRow
        Else
            For iRow = 1 To SelLen
                sAttrib = Split(SelectedDevices(iRow - 1), "_", , vbTextCompare)
                AnzRec = UBound(sAttrib)
                UrsDeviceNr = sAttrib(AnzRec)
                LineNrArrN(iRow) = Get_LineNr(valI(UrsDeviceNr, False), DbError)
                If DbError Then GoTo ErrExit
                LineNrArrO(iRow) = -1
            Next iRow
        End If

        For iRow = 1 To SelLen
            sAttrib = Split(SelectedDevices(iRow - 1), "_", , vbTextCompare)
            AnzRec = UBound(sAttrib) 'Letztes Element ist DeviceNr
            DevTyp = sAttrib(AnzRec - 1)
            UrsDeviceNr = sAttrib(AnzRec)
            ' The uid must match the list view key "D-type-nr". Devices that are not in lv2 are
            ' skipped entirely.
            uid = using2S("D-#-#", DevTyp, UrsDeviceNr)
            If lv2.ItemExists(uid) Then
                ' DoCommit is False, so all updates stay in one transaction that is committed or
                ' rolled back below. A failure sets DbError and stops the loop.
                If Not SetDeviceStatus(lv2.ListItems(uid), _
                                       valI(UrsDeviceNr, False), _
                                       valI(stat, False), _
                                       LineNrArrO(iRow), _
                                       bediener, _
                                       mandant.MandantNr, _
                                       DoUpdDevAen, False, _
                                       CmdStatus) Then DbError = True : Exit For
                ' CmdStatus reports an actual status change. With several devices, an "R1" is
                ' queued for each one, carrying the line it was on (LineNrArrN, which stays 0 when
                ' switching on).
                If CmdStatus Or (stat = "1") Then
                    If SelLen > 1 Then 'Mehrere Leser selektiert:
                        If Not Send_OnlineCmd("R1", valI(UrsDeviceNr, False), 0, stat, False, LineNrArrN(iRow)) Then DbError = True : Exit For
                    End If
                    LoeschOnline = True
                End If
            End If
        Next iRow

        ' A rollback discards the status updates, assignment changes and queued "R1" commands
        ' together.
        If DbError Then
            Rollback()
        Else
            If LoeschOnline Then
                ' Commands are sent only after a successful commit, and each commits itself. A
                ' single device gets "RD", plus "SZ" when switching on. Several devices get one
                ' "R1" with DeviceNr 0, which Send_OnlineCmd spreads over all lines. UrsDeviceNr
                ' still holds the only device here.
                If Commit() Then
                    If SelLen = 1 Then
                        Send_OnlineCmd("RD", valI(UrsDeviceNr, False), 0, "null", True, LineNrArrN(1))
                        If stat = "1" Then
                            Send_OnlineCmd("SZ", valI(UrsDeviceNr, False), 0, "null", True, LineNrArrN(1))
                        End If
                    Else
                        Send_OnlineCmd("R1", 0, 0, "null", True)
                    End If
                Else
                    Rollback() : GoTo ErrExit
                End If
            End If
            LineNrArrN = Nothing : LineNrArrO = Nothing
            Return True
        End If

ErrExit:
    End Function

    ''' <summary>
    ''' Writes the requested status only when it differs from the stored one. An unchanged status at
    ''' most logs a change record through Update_DeviceAenderung. A real change updates Status,
    ''' LineNr and the change stamp, then clears the online state and refreshes the list item.
    ''' StatusChanged is set only on that path.
    ''' </summary>
    Public Function SetDeviceStatus(ByVal ItmLv2 As ListViewItem, _
                                    ByVal DeviceNr As Integer, _
                                    ByVal stat As Integer, _
                                    ByVal LineNr As Integer, _
                                    ByVal uid As String, _
                                    ByVal MandantNr As Integer, _
                                    ByVal DoUpdDevAen As Boolean, _
                                    ByVal DoCommit As Boolean, _
                                    ByRef StatusChanged As Boolean _
                                    ) As Boolean
        Dim lField, lValue, msg As String
        Dim DbError, ConditionError As Boolean
        StatusChanged = False
        ' If reading the current status fails, the function returns False with StatusChanged still
        ' False.
        Dim nls As Integer = Get_Device_Status(DeviceNr, DbError)
        Dim LeserName As String
        Dim DeviceType As String
        Dim DoLinehochnulieren As Boolean

        If Not DbError Then
            If nls = stat Then
                If DoUpdDevAen Then
                    DeviceType = Get_DeviceTyp(DeviceNr, DbError)
                    If Not DbError Then
                        LeserName = Get_LeserName50(DeviceNr)
                        SetDeviceStatus = Update_DeviceAenderung(DeviceType, DeviceNr, LeserName, uid, MandantNr, DoCommit)
                    End If
                Else 'kein Update gestartet:
                    SetDeviceStatus = True
                End If
            Else
                lField = "quadalin.Devices"
                lValue = "update " & lField & " "
                lValue = lValue & "set Status=" & stat & ","
                DeviceType = Get_DeviceTyp(DeviceNr, DbError)
                If Not DbError Then
                    Select Case DeviceType
                        ' For these device types LineNr is always reset to 0, whatever stat is.
                        Case "04", "05", "06", "07", "08", "09" 'Modem
                            lValue = lValue & "LineNr=0,"
                            DoLinehochnulieren = (LineNr > 0)
                        Case "0E", "31", "33", "35", "3D", "FF", "24", "63"
                            lValue = lValue & "LineNr=0,"
                            DoLinehochnulieren = (LineNr > 0)
                        Case Else
                            ' Switching on stores the given LineNr. Switching off resets the line
                            ' to 0 unless MultiLine or SingleLine is set, in which case the LineNr
                            ' column is left unchanged.
                            If stat = 1 Then
                                If LineNr < 1 Then DoLinehochnulieren = True
                                lValue = lValue & "LineNr=" & LineNr & ","
                            Else
                                If Not (MultiLine Or SingleLine) Then
                                    If LineNr > 0 Then DoLinehochnulieren = True
                                    lValue = lValue & "LineNr=0,"
                                End If
                            End If
                    End Select
                    ' DoLinehochnulieren only triggers a debug message under DO_DEBUGMODE; it
                    ' never changes the statement.
                    If DoLinehochnulieren Then
                        If DO_DEBUGMODE Then
                            MsgBox1(using1I("LineNr=(#)-Error in function SetDeviceStatus()", LineNr), vbExclamation, "")
                        End If
                    End If
                    ' For example, stat 1 with LineNr 3 gives "set Status=1,LineNr=3," followed by
                    ' the change time and the operator.
                    lValue = lValue & "LetzteAenderung_am=now(*), "
                    lValue = lValue & "LetzteAenderung_von=" & AddHk(bediener)
                    lValue = lValue & "where DeviceNr=" & DeviceNr

                    msg = Get_LeserName50(DeviceNr) & " : "
                    msg = AddByComma(msg, using1I(LG(187), stat))
                    If SQL_ExecUpdateStatement(TBL_LESER, DeviceType, msg, lValue, 0, ConditionError, uid, MandantNr, DoCommit) Then
                        ' OrElse skips deleting queued commands when switching on. When switching
                        ' off, Delete_OnlineCmd_Device must succeed (it deletes nothing if a line
                        ' is still set). Otherwise False is returned after the update, and the
                        ' caller's rollback undoes it when DoCommit is False.
                        If stat <> 0 OrElse Delete_OnlineCmd_Device(DeviceNr, DoCommit) Then
                            ' The result of clearing OnlineStat is ignored.
                            Delete_OnlineStat_Device(DeviceNr, DoCommit)
                            If ItmLv2 IsNot Nothing Then
                                Refresh_Device_lv12(Nothing, ItmLv2, False)
                            End If
                            StatusChanged = True
                            Return True
                        End If
                    End If
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the raw Status of the device's OnlineStat row. A missing row gives the bracketed
    ''' LG(1367) text and "FFFF" gives LG(351); Get_Field sets Get_FieldError.
    ''' </summary>
    Public Function Get_OnlineStat(ByVal DeviceNr As Integer, _
                                   ByRef Get_FieldError As Boolean) As String
        Dim TblName As String = "quadalin.OnlineStat"
        Dim Field As String = "Status"
        Dim WhereCondition As String = "where DeviceNr=" & DeviceNr
        Field = Get_Field(TblName, Field, WhereCondition, Get_FieldError, False)
        If Field = "" Then 'DeviceNr nicht in OnlineStat vorhanden:
            Return AddHdLR(LG(1367))
        ElseIf Field = "FFFF" Then
            Return LG(351) 'Unbekannt.
        End If
        Return Field
    End Function

    ''' <summary>
    ''' Returns the stored Version, or LG(351) when the device has no OnlineStat row.
    ''' </summary>
    Public Function Get_OnlineVersion(ByVal DeviceNr As Integer, _
                                      ByRef Get_FieldError As Boolean) As String
        Dim TblName As String = "quadalin.OnlineStat"
        Dim Field As String = "Version"
        Dim WhereCondition As String = "where DeviceNr=" & DeviceNr
        Field = Get_Field(TblName, Field, WhereCondition, Get_FieldError, False)
        If Field = "" Then 'DeviceNr nicht in OnlineStat vorhanden:
            Return LG(351) 'Unbekannt.
        End If
        Return Field
    End Function


    ''' <summary>
    ''' LineNr 3 gives the atom "LINE5_3_CHECKCMD" plus Chr(0). Send_OnlineCmd calls this after each
    ''' row it inserts for a line.
    ''' </summary>
    Private Sub AddLineCmdAtom(ByVal LineNr As Integer)
        Dim iAtom As String = using1I("LINE5_#_CHECKCMD", LineNr) & Chr(0)
        If GlobalFindAtom(iAtom) = 0 Then GlobalAddAtom(iAtom)
    End Sub


    ''' <summary>
    ''' The command's target comes from DeviceNr: 0 means every line, a negative value means that
    ''' line only, and a positive value means that device's line. It returns True when no error
    ''' occurred, including when the command went only to handhelds or batch. With DoCommit False it
    ''' neither commits nor rolls back.
    ''' </summary>
    Public Function Send_OnlineCmd(ByVal kommando As String, _
                                   ByVal DeviceNr As Integer, _
                                   ByVal StammNr As Integer, _
                                   Optional ByVal parameter As String = "", _
                                   Optional ByVal DoCommit As Boolean = True, _
                                   Optional ByVal LineNrBefore As Integer = 0, _
                                   Optional ByVal BlacklistDone As Boolean = False) As Boolean
        'Rückgabe true, wenn Befehl abgesetzt werden konnte
        'BlacklistDone: Blacklist bereits abgehandelt -> Whitelist abhandeln

        Dim HhdNr As Integer
        ' aend writes handheld commands, sT writes program flags, DeviceIsLeser routes the command
        ' to batch, and AtXX marks a device assigned to a programmer.
        Dim aend, DeviceIsLeser, InsError, IoErr, AtXX, sT As Boolean
        Dim ZuoDeviceTyp As CONSTS.ZuoDeviceType = Nothing
        ZuoDeviceTyp.Initialize()
        Dim tn, qTblnName, InsCommand, DeviceType As String
        Dim iNr As Integer
        Dim Prio As Integer = 3

        ' Only positive numbers are devices with an assignment; 0 and line targets skip this
        ' lookup.
        If DeviceNr > 0 Then
            Get_Device_Zuordnung(DeviceNr, ZuoDeviceTyp, IoErr)
            If IoErr Then GoTo CmdExit
            If ZuoDeviceTyp.IsProgramer Then
                HhdNr = ZuoDeviceTyp.DeviceNr
                AtXX = True
                DeviceIsLeser = True
            ElseIf ZuoDeviceTyp.IsModem Then
                DeviceIsLeser = True
            End If
        End If

        Dim LN2, LoN2, HiN2 As Integer
        Select Case kommando
            Case "BL"  'Blacklist
            Case "CS"
            Case "CT"
            Case "DD"
                ' "DD" is sent device-less. DeviceIsLeser sends it to batch, so no OnlineCmd row
                ' is ever written for it.
                aend = AtXX
                DeviceNr = 0
                DeviceIsLeser = True
            Case "DI"
                aend = True
                DeviceIsLeser = True
            Case "DN"
                aend = AtXX
                DeviceIsLeser = True
            Case "DS"
                aend = True
            Case "ED"
                Prio = 1
            Case "FE"
                aend = True
            Case "FN"
            Case "GU"
                sT = True
                ' "GU" always writes program flags, and handheld commands only when the parameter
                ' is not "GU" itself.
                aend = (parameter <> "GU")
            Case "PR"
                ' Any real parameter is replaced by "null" and keeps priority 3. Only a parameter
                ' that was already "null" gets priority 1.
                If parameter <> "null" Then
                    parameter = "null"
                Else
                    Prio = 1
                End If
            Case "R1", "R2", "R3"
                Prio = 2
            Case "RD"
                ' "RD" needs the handheld list loaded first, and a failure counts as an I/O error.
                ' A line-wide target (DeviceNr <= 0) gets priority 1 instead of 2.
                If Not Get_Handhelds_hDevice_04() Then IoErr = True : GoTo CmdExit
                Prio = 2
                If DeviceNr <= 0 Then
                    Prio = 1
                End If
            Case "RL"
                Prio = 1
            Case "SI"
                Prio = 1
            Case "SF"
                Prio = 1
            Case "SN"
                aend = True
                DeviceIsLeser = True
            Case "SZ"
                ' With DeviceNr 0 it goes to the handhelds. A device that Device_IsOnline2Device
                ' rejects, with modems excluded, is routed to batch.
                aend = (DeviceNr = 0)
                If Not aend Then
                    DeviceType = Get_DeviceTyp(DeviceNr, IoErr)
                    If IoErr Then GoTo CmdExit
                    If Not Device_IsOnline2Device(DeviceType, DeviceNr, False) Then
                        DeviceIsLeser = True
                    End If
                End If
                Prio = 2
            Case "TU"
                Prio = 1
            Case "UM"
                Prio = 1
            Case "XX"
                Prio = 2
            Case "YY"
                HhdNr = valI(parameter, False)
                aend = True
                DeviceIsLeser = True
            Case "ZE"
                aend = True
            Case "ZZ"
                Prio = 2
            Case "ZU"
                ' "ZU" with DeviceNr 0 writes program flags. Handheld commands follow either from
                ' that or from a programmer assignment.
                sT = (DeviceNr = 0)
                aend = AtXX Or sT
            Case Else
                ' An unknown command shows a debug message and jumps to CmdExit without setting
                ' IoErr.
                MsgBoxDbg("Unknown command """ & kommando & """ in function Send_OnlineCmd", vbExclamation, "ELS5 <Internal error>")
                GoTo CmdExit
        End Select

        ' Program flags are written for the device numbers returned by a select over the person's
        ' rights (StammNr). "G+"/"G-" restrict it to types 11–13. Intelligent mode leaves out
        ' listed-type devices whose ST_S2 is set, and otherwise types 11–13 are excluded.
        If sT Then
            If kommando = "GU" Then
                tn = "quadalin.VDevice_Rechte"
                If parameter = "G+" OrElse parameter = "G-" Then
                    qTblnName = using2S("select DeviceNr from # where StammNr=#", tn, StammNr)
                    qTblnName = qTblnName & using1S(" and DeviceTyp in (#)", "'11','12','13'")
                Else
                    If PRO_TRSMODE_INTELLIGENT Then
                        qTblnName = using2S("select DeviceNr from # where StammNr=#", tn, StammNr)
                        qTblnName = qTblnName & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'11','12','13','21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
                    Else
                        qTblnName = using2S("select DeviceNr from # where StammNr=#", tn, StammNr)
                        qTblnName = qTblnName & using1S(" and not DeviceTyp in (#)", "'11','12','13'")
                    End If
                End If
                If Not Write_ProgFlag(0, qTblnName, False) Then IoErr = True : GoTo CmdExit
            Else
                ' Once the blacklist has been handled (BlacklistDone), or outside intelligent
                ' mode, every device from Device_Rechte is flagged.
                If PRO_TRSMODE_INTELLIGENT And Not BlacklistDone Then
                    qTblnName = using2S("select DeviceNr from # where StammNr=#", "quadalin.VDevice_Rechte", StammNr)
                    qTblnName = qTblnName & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
                Else
                    qTblnName = using2S("select DeviceNr from # where StammNr=#", "quadalin.Device_Rechte", StammNr)
                End If
                If Not Write_ProgFlag(0, qTblnName, False) Then IoErr = True : GoTo CmdExit
            End If
        End If

        If aend Then
            ' HhdNr 0 writes the command for every handheld, 1..HandheldCount_04; otherwise only
            ' the assigned one gets it. None of these writes commits.
            If HhdNr = 0 Then
                'Alle hhd abhandeln:
                For iNr = 1 To HandheldCount_04
                    If Not Write_HandheldCmd(kommando, hDevice_04(iNr), DeviceNr, StammNr, parameter, False) Then IoErr = True : GoTo CmdExit
                Next iNr
            Else
                If Not Write_HandheldCmd(kommando, HhdNr, DeviceNr, StammNr, parameter, False) Then IoErr = True : GoTo CmdExit
            End If
        End If

        ' In offline mode or on the batch route no OnlineCmd row is written. CmdExit then commits
        ' the handheld and flag writes.
        If Not ELSLINE_ONLINE2 Or DeviceIsLeser Then
            'im Stapel abwickeln
            GoTo CmdExit
        End If

        If kommando = "BL" AndAlso Not Delete_BLOnlineCmd_Transponder(Mid(parameter, 1, 10), False) Then
            IoErr = True
            GoTo CmdExit
        End If

        ' An "R2" addressed to a line is queued as "RD".
        If kommando = "R2" AndAlso DeviceNr < 0 Then
            kommando = "RD"
        End If

        If DeviceNr = 0 Then
            LN2 = -1
        ElseIf DeviceNr < 0 Then
            LN2 = Math.Abs(DeviceNr)
            DeviceNr = 0
        Else
            LN2 = Get_LineNr(DeviceNr, IoErr)
            If IoErr Then GoTo CmdExit
            ' A device with no line uses LineNrBefore. Without it, nothing is queued and the
            ' function still succeeds. For "ZU", if a '2F' type exists, the line-0 atom
            ' "ISRV5_0_CHECKCMD" is set.
            If LN2 = 0 Then
                If LineNrBefore > 0 Then
                    LN2 = LineNrBefore
                Else
                    If kommando = "ZU" Then
                        If DeviceTypExists("'2F'", IoErr) Then
                            Dim iAtom As String = using1I("ISRV5_#_CHECKCMD", 0) & Chr(0)
                            If GlobalFindAtom(iAtom) = 0 Then GlobalAddAtom(iAtom)
                        End If
                    End If
                    GoTo CmdExit
                End If
            End If
        End If

        ' Line-wide commands loop over LineArray(1..xLineCount) and take their line numbers from
        ' its contents.
        If LN2 = -1 Then
            LoN2 = 1
            HiN2 = xLineCount
        Else
            LoN2 = 0
            HiN2 = 0
            ' A single target is written into the shared LineArray(0), so the loop below reads
            ' LineArray(SLN2) the same way in both cases.
            LineArray(0) = LN2
        End If

        Dim Insfields, Insqlval As String
        Dim SLN2 As Integer
        For SLN2 = LoN2 To HiN2
            ' Under MSSQL the leading null value is left out, so the insert lists one value fewer.
            If DATABASE.USE_MSSQL Then
                Insfields = ""
            Else
                Insfields = "null,"
            End If
            Insfields = Insfields & Prio & "," & LineArray(SLN2) & ",now(*),"
            Insqlval = Insfields & "'" & kommando & "',"
            Insqlval = Insqlval & DeviceNr & ","
            Insqlval = Insqlval & StammNr & ","
            ' The literal string "null" becomes an SQL null. Any other parameter is cut to 30
            ' characters.
            If parameter = "null" Then
                Insqlval = Insqlval & "null"
            Else
                Insqlval = Insqlval & AddHk(Mid(parameter, 1, 30))
            End If

            tn = "quadalin.OnlineCmd"
            InsCommand = using2S("insert into # values(#)", tn, Insqlval)
            ' A failed insert stops the remaining lines. The rollback at CmdExit happens only when
            ' DoCommit is set.
            If Not SQL_ExecInsertStatement(TBL_ONLINE_CMD, "", "", InsCommand, 0, InsError, "", -1, False) Then
                IoErr = True
                Exit For
            End If
            AddLineCmdAtom(LineArray(SLN2))
        Next SLN2

CmdExit:
        ' Each branch ends in exactly one of these: rollback (on error with DoCommit), commit, or
        ' no transaction action at all (DoCommit False).
        If IoErr Then
            If DoCommit Then
                Rollback()
            End If
        ElseIf DoCommit AndAlso Not Commit() Then
            Rollback()
        Else
            Send_OnlineCmd = True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the columns on els5F.lvCol and copies them to lv1, then lists the devices of the
    ''' listed types with status 0 (GetOffline) or 1. Item keys are NodeKey_Type_Nr. It returns True
    ''' only when reading and filling complete.
    ''' </summary>
    Public Function Get_OnOrOfflineDevicesShort_lv1(ByVal NodeKey As String, _
                                                    ByVal GetOffline As Boolean, _
                                                    ByVal lv1 As ctrl_lv _
                                                   ) As Boolean
        'Listview1 auffüllen

        Const sqlCDevices As String = "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'"
        Dim aTableName As String
        Dim iRow, iDeviceNr, iDT As Integer
        Dim ItmX As ListViewItem
        Dim aFields, aWhere, aOrderby, iKey, asdesc, aNotIn As String
        Dim NrFields, Recs, aAnzahl As Integer
        Dim IoErr, DbError, rError, IV_EXISTS As Boolean
        Dim aArray(,) As String

        ' The column order here must match the order in which SubItems are added below:
        ' description, type (unless V10_VERSION), reader number, client (if ShowMandant), and area
        ' (if IV_EXISTS).
        With els5F.lvCol
            .Clear(True)
            .Width = lv1.Width

            .ColumnHeaders.Add(LG(120), CPixelsX(2100))
            .SetColumnTag("desc")
            If Not V10_VERSION Then
                .ColumnHeaders.Add(LG(256), CPixelsX(1800))
                .SetColumnTag("dtyp")
            End If
            ' The reader number column is at least 1200 wide, or LeserNrLen × 105 when that is
            ' larger.
            .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .SetColumnTag("lesr")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            aTableName = "quadalin.VDevices"
            ' By default, devices that appear in Device_Zuordnung with a HandheldNr above 0 are
            ' excluded.
            aNotIn = using1S("select DeviceNr from # where HandheldNr >0", "quadalin.Device_Zuordnung")
            If GetOffline Then
                If DEFAULT_ELS_VERSION Then
                    aWhere = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", sqlCDevices, aNotIn)
                ElseIf ELSLINE_ONLINE2 Then
                    If AUSSENSTELLEN Then
                        ' With AUSSENSTELLEN, the exclusion switches to devices assigned to the
                        ' modem types '0A'/'0B'.
                        aNotIn = using2S("select DeviceNr from # where ZuoDeviceTyp in (#)", "quadalin.VDevice_Zuordnung2", "'0A','0B'")
                        aWhere = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", sqlCDevices, aNotIn)
                    Else
                        aWhere = using1S("where status=0 and DeviceTyp in (#)", sqlCDevices)
                    End If
                    IV_EXISTS = True
                    .ColumnHeaders.Add(LG(1040), CPixelsX(1800))
                    .SetColumnTag("area")
                Else
                    aWhere = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", sqlCDevices, aNotIn)
                End If
            ElseIf ELSLINE_ONLINE2 Then
                aWhere = using2S("where status=1 and DeviceTyp in (#) and not DeviceNr in (#)", sqlCDevices, aNotIn)
            Else
                aWhere = using1S("where status=1 and DeviceTyp in (#)", sqlCDevices)
                If Not DEFAULT_ELS_VERSION Then
                    IV_EXISTS = True
                    .ColumnHeaders.Add(LG(1040), CPixelsX(2100))
                    .SetColumnTag("area")
                End If
            End If
            ' CInt(True) is -1, so when the area column exists the first column gets 2100 − 300 =
            ' 1800, and 2100 otherwise.
            .FitColumnWidth1(1, 2100 - Math.Abs(CInt(IV_EXISTS)) * 300)
        End With

        CopyColumnHeaders(els5F.lvCol, lv1)

        Recs = Get_Count(aTableName, aWhere, 1, DbError)
        If Not DbError Then
            NrFields = 8
            ' The array is sized from the count; fields 1..8 follow the order of aFields.
            ReDim aArray(Recs, NrFields)
            aFields = "Beschreibung,DeviceNr,LeserNr,DeviceTyp,MandantNr,DT_Beschreibung,DX_C2,Max_Transponder"

            '2008.5.5 sortierung nach dtnr und leserbeschreibung
            aOrderby = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"

            CheckMandant = True
            If Not ReadXRowsXFields(aTableName, aFields, aWhere, aOrderby, _
                                    NrFields, Recs, aArray, 100, _
                                    aAnzahl, rError, 0, 0) Then
                aArray = Nothing
            Else
                For iRow = 1 To aAnzahl
                    iDeviceNr = valI(aArray(iRow, 2), False)
                    iDT = IconIdx_Device(aArray(iRow, 4), iDeviceNr)
                    ' For example, NodeKey "N", type "3F" and number "17" give "N_3F_17", which
                    ' Device_Status_Aendern splits on "_".
                    iKey = NodeKey & "_" & aArray(iRow, 4) & "_" & aArray(iRow, 2)
                    ItmX = lv1.ListItems.Add(iKey, aArray(iRow, 1), iDT)
                    If iRow = 1 Then ItmX.Selected = False
                    ' Items whose MandantNr is "0" are drawn in QBColor(1).
                    If aArray(iRow, 5) = "0" Then ItmX.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
                    If Not V10_VERSION Then
                        ' Check_XL adjusts the type description using the type and
                        ' Max_Transponder. The result is then combined with the split DX_C2 value.
                        aArray(iRow, 6) = Check_XL(aArray(iRow, 4), aArray(iRow, 6), aArray(iRow, 8))
                        ItmX.SubItems.Add(Format2(aArray(iRow, 6), SplitField(aArray(iRow, 7), aArray(iRow, 4))))
                    End If
                    ItmX.SubItems.Add(strSpaceS(aArray(iRow, 3), LeserNrLen))
                    If ShowMandant Then ItmX.SubItems.Add(aArray(iRow, 5)) 'Mandant;

                    If IV_EXISTS Then
                        ' A failed area lookup jumps to ErrExit, skipping the success flag, so the
                        ' function returns False with the rows added so far left in the list.
                        asdesc = Get_ZuoDevice_Desc(iDeviceNr, IoErr)
                        If IoErr Then GoTo ErrExit
                        ItmX.SubItems.Add(asdesc)
                    End If
                Next iRow

                If lv1.View = View.List Then
                    ' In List view the first column is clamped: width 400 gives 200 − 40 = 160,
                    ' and width 1000 gives 460, capped at 240.
                    lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
                End If

                Get_OnOrOfflineDevicesShort_lv1 = True
ErrExit:
                aArray = Nothing
                ItmX = Nothing
            End If
        End If
    End Function

End Module
