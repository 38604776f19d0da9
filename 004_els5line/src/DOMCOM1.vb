''' <summary>
''' Runs command dialogs with access-control devices over serial, TCP or UDP links and keeps a
''' database queue of failed online commands so they can be sent again. Send_DomCom wraps each
''' dialog: DC_Busy blocks re-entry, it skips commands that some device families do not handle, maps
''' some commands to family-specific codes, calls Send_DomComX and may afterwards service pending
''' TCP events. Send_DomComX picks timeouts and sockets per device type and sends through domcom, or
''' through Send_DomCom5 for the UDP5 family after PRO_SetSharedKey has set that device's service
''' key. It then turns each return code into a retry or into message text. Insert_OnlineCmdFailed
''' writes failed commands to quadalin.OnlineCmd_Failed, and each call of Repeat_OnlineCmdFailed
''' moves the oldest one back into quadalin.OnlineCmd. DialAndProg dials a modem and programs its
''' devices; the module-wide xDevice array and the serial settings are saved before the run and
''' restored after it.
''' </summary>
Module DOMCOM1

    ''' <summary>
    ''' First timeout handed to domcom.Send_Command; also the pause before several retries, the ACM
    ''' "H" timeout over IP and the wait between alive-request attempts.
    ''' </summary>
    Public Const MAX_TIMEOUT1 As Integer = 400
    Public Const DOMCOM_QUIET As Boolean = True
    ''' <summary>
    ''' Default second timeout (cLen) of a dialog, before the per-device and per-command changes in
    ''' Send_DomComX.
    ''' </summary>
    Public Const MAX_TIMEOUT2 As Integer = 600
    ''' <summary>
    ''' Third timeout of a domcom dialog, the pause per busy retry, the lower bound of the UDP5
    ''' timeout and the fallback wait for device types that Get_WaitData does not list.
    ''' </summary>
    Public Const MAX_WAITDATA As Integer = 1000
    Private Const MAX_TIMEOUT2a_RETRY As Integer = 5
    ''' <summary>
    ''' Retry limit for no-answer timeouts (-2) of "F"/"G" on device types 11-13; the 31-retry value
    ''' below is used instead when Max_Transponder is 3000.
    ''' </summary>
    Private Const MAX_TIMEOUT2b_RETRY As Integer = 11
    Private Const MAX_TIMEOUT2c_RETRY As Integer = 31
    Private Const MAX_TIMEOUT2x_RETRY As Integer = 3
    ''' <summary>
    ''' Number of busy replies (rc 1) that are waited out inside one dialog before the device is
    ''' marked fully busy.
    ''' </summary>
    Private Const MAX_STATUS1_RETRY As Integer = 7
    ''' <summary>
    ''' BusyStatus value at which a busy device is reported and a busy history entry is written;
    ''' reaching it resets BusyStatus to 0.
    ''' </summary>
    Private Const MAX_BUSY_STATUS As Integer = 12
    Private Const MAX_AUSWERT1_RETRY As Integer = 3
    Private Const MAX_AUSWERT2_RETRY As Integer = 3

    ''' <summary>
    ''' Communication object for every non-UDP5 dialog; Send_DomComX rebinds its SockObject whenever
    ''' the target IP or port changes.
    ''' </summary>
    Public domcom As dalvobex.domcom
    ''' <summary>
    ''' Serial port used by non-IP dialogs; Prepare_Modem switches it to the modem settings and
    ''' Redo_Comm switches it back.
    ''' </summary>
    Public xcomm1 As skwcomm4.xcomm
    Public xsock5 As skwsock5.xsock
    ''' <summary>
    ''' UDP5 communication object; it gets xsock5 as its socket, and its ReceivedDataInfo event is
    ''' handled at the end of the module.
    ''' </summary>
    Public WithEvents domcom5e As domcom5e.domcom

    ''' <summary>
    ''' When positive, Send_DomComX passes it to DoWait before every non-UDP5 dialog.
    ''' </summary>
    Public WaitNextDialog As Integer
    ''' <summary>
    ''' Added to the second timeout of non-UDP5 dialogs; it may be negative, but the result is never
    ''' allowed below 100.
    ''' </summary>
    Public AddTimeout2 As Integer
    ''' <summary>
    ''' Limit for timeout retries (-5), access-denied retries (rc 20) and the number of times a "D"
    ''' reply of rc 2 is retried as a timeout.
    ''' </summary>
    Public MaxDialogRetry As Integer
    ''' <summary>
    ''' Busy and timeout counters that are only shown in the status bar while DebugOn is set.
    ''' </summary>
    Public BusyCounter As Integer
    Public TOutCounter As Integer
    ''' <summary>
    ''' When set, the RF shutdown follow-up in Send_DomCom is not sent.
    ''' </summary>
    Public ProgIsActive As Boolean
    ''' <summary>
    ''' True only while Prog_ModemDevices runs; it lengthens waits, changes busy handling, stops TCP
    ''' event handling and makes Insert_OnlineCmdFailed queue nothing.
    ''' </summary>
    Public ModemProgIsActive As Boolean
    ''' <summary>
    ''' While set, Insert_OnlineCmdFailed queues only failed "PR" commands for online devices.
    ''' </summary>
    Public LocalProgIsActive As Boolean
    ''' <summary>
    ''' Adds 300 to the command wait in Get_WaitData; every call of Get_WaitData clears it, so it
    ''' affects only the next call.
    ''' </summary>
    Public IPDeviceIncluded As Boolean
    ''' <summary>
    ''' When set, an AC32 dialog over serial first waits until 50 ms (SendDoneTimer) have passed
    ''' since the previous dialog ended.
    ''' </summary>
    Public ACM_MBUS_Is9600 As Boolean
    Public DC_CancelRequest As Boolean 'Cancel request during DC/Tcp communication (sent by Tcp_DoEvents())
    ''' <summary>
    ''' After each dialog ShutDownRF is replaced by ShutDownRF_Ok; if it is still set after a
    ''' successful dialog, Send_DomCom sends "G8°" to device types 22/47/4B/4F.
    ''' </summary>
    Public ShutDownRF As Boolean
    Public ShutDownRF_Ok As Boolean
    ''' <summary>
    ''' Broadcast values from which PRO_SetSharedKey takes the nonce flag and the packet counter.
    ''' </summary>
    Public xBroadcastData As BroadcastDataType
    ''' <summary>
    ''' Re-entry guard of Send_DomCom; DoEvents calls made during a dialog could otherwise start a
    ''' second dialog on the shared communication objects.
    ''' </summary>
    Private DC_Busy As Boolean
    Public RF_OnlineChannel As Integer = 2
    ''' <summary>
    ''' Command description table indexed by command byte (0-255): column 0 and 1 hold the first two
    ''' file fields, column 2 the description; DC_Initialize loads it and GenCmdFromCmd2 reads it
    ''' for debug output.
    ''' </summary>
    Private DlgMF(255, 2) As String

    '===========================================================================================
    '   1. Checks for OnlineCmd_Failed / Repeat_OnlineCmdFailed()
    '===========================================================================================
    Public Sub DC_Initialize()
        ' Loads DlgMF from DlgMF.dat in AppDir; each line must have exactly three tab-separated
        ' fields, and the row index comes from the last two hex digits of the second field.
        Dim filename As String
        filename = AppDir & "DlgMF.dat"
        Dim fnr As Integer
        If FileExists(filename, False) Then
            Dim idx As Integer
            Dim s2() As String = {"", "", ""}
            Try
                fnr = FreeFile()
                FileOpen(fnr, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
                Do Until EOF(fnr)
                    ' The limit of 3 keeps any further tabs inside the description field instead
                    ' of splitting it again.
                    s2 = Split(LineInput(fnr), vbTab, 3, CompareMethod.Text)
                    If s2.Length = 3 Then
                        Dim i3 As String = s2(0)
                        ' Example: a second field ending in "4B" gives row 75; an index above 255
                        ' raises an error, which ends loading through the Catch below.
                        idx = valHexStrI(Right(s2(1), 2))
                        Dim cmd As String = s2(2)
                        DlgMF(idx, 0) = i3
                        DlgMF(idx, 1) = s2(1)
                        ' An empty description gets placeholder text, so GenCmdFromCmd2 still
                        ' treats the row as present.
                        If cmd = "" Then cmd = "<No command description available>"
                        DlgMF(idx, 2) = cmd
                    Else
                        ' A line without three fields is skipped with a beep; loading goes on with
                        ' the next line.
                        Beep()
                    End If
                Loop
            Catch ex As Exception
            End Try
            ' The file is closed in its own Try, so it is also closed when reading stopped with an
            ' exception.
            Try
                FileClose(fnr)
            Catch ex As Exception
                Beep()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes every queued failed command of one device; a missing row is not an error, and a
    ''' failing statement makes the function return the default False.
    ''' </summary>
    Public Function Delete_OnlineCmdFailed_Device(ByVal DeviceNr As Integer) As Boolean
        Dim table, whereClause, sqlStmt As String
        table = "quadalin.OnlineCmd_Failed"
        whereClause = "where DeviceNr=" & DeviceNr
        sqlStmt = using2S("delete from # #", table, whereClause)
        If SQL_ExecDeleteStatement(table, "", sqlStmt, IGNORE_ROWNOTFOUND, False, "", -1, False) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' With LineNr -1 the command is inserted once for each line in LineArray(1..xLineCount);
    ''' otherwise LineNr is stored in LineArray(0) and, as i and uBnd stay 0, inserted exactly once.
    ''' </summary>
    Public Function Insert_OnlineCmd(ByVal cmd As String, ByVal LineNr As Integer, _
            ByVal DeviceNr As Integer, ByVal StammNr As Integer, _
                ByVal CmdPara As String, ByVal DoCommit As Boolean) As Boolean
        Dim uBnd As Integer
        Dim i As Integer
        If LineNr = -1 Then
            i = 1
            uBnd = xLineCount
        Else
            ' Overwrites slot 0 of the shared LineArray; slot 0 is only read here.
            LineArray(0) = LineNr
        End If
        ' With LineNr -1 and xLineCount 0 the loop does not run and True is returned without any
        ' insert.
        For i = i To uBnd
            If Not Insert_OnlineCmd_X(cmd, LineArray(i), DeviceNr, StammNr, CmdPara, DoCommit) Then
                ' Nothing converts to False, so the first failing line stops the loop; rows
                ' already inserted for earlier lines stay.
                Return Nothing
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Inserts one row into quadalin.OnlineCmd for one line; DoCommit is passed through, so the
    ''' caller decides when the row is committed.
    ''' </summary>
    Public Function Insert_OnlineCmd_X(ByVal cmd As String, ByVal LineNr As Integer, _
            ByVal DeviceNr As Integer, ByVal StammNr As Integer, _
                ByVal CmdPara As String, ByVal DoCommit As Boolean) As Boolean
        Dim fields As String
        Dim sqlSlct As String
        ' On MSSQL the first column is left out of the value list; otherwise it receives null.
        ' Values are positional and follow the column order of quadalin.OnlineCmd.
        If USE_MSSQL Then
            fields = ""
        Else
            fields = "null,"
        End If
        ' Example (not MSSQL): cmd "PR", LineNr 2, DeviceNr 15, StammNr 0, CmdPara "0" give
        ' "null,3,2,now(*)," then AddHk("PR") & ",15,0," & AddHk("0").
        fields = fields & "3," & LineNr & ",now(*),"
        fields = fields & AddHk(cmd) & "," & DeviceNr & ","
        fields = fields & StammNr & "," & AddHk(CmdPara)
        sqlSlct = "insert into quadalin.OnlineCmd values (" & fields & ")"
        If SQL_ExecInsertStatement(TBL_ONLINE_CMD, "", sqlSlct, 0, False, "", -1, DoCommit) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The combined number is split by position: characters 1-2 are the transponder type,
    ''' characters 3-10 the serial number; e.g. "AB12345678" looks up type "AB" with serial
    ''' "12345678".
    ''' </summary>
    Private Function IsValidTransponderNr(ByVal tTypSNr As String, _
            ByRef StammNrX As Integer, ByRef DbError As Boolean) As Boolean
        Dim table, collist, whereClause As String
        table = "quadalin.Stamms"
        collist = "StammNr"
        whereClause = "where TransponderTyp=" & AddHk(Mid$(tTypSNr, 1, 2)) & _
                " and TransponderSNr=" & AddHk(Mid$(tTypSNr, 3, 8))
        ' StammNrX returns the StammNr found; only a value above 0 counts as a valid transponder.
        StammNrX = Get_Result(table, collist, whereClause, DbError)
        Return StammNrX > 0
    End Function

    Private Function IsValidStammNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim table, whereClause As String
        table = "quadalin.Stamms"
        whereClause = "where StammNr=" & StammNr
        ' Valid when at least one Stamms row has this number; DbError tells the caller that the
        ' count failed.
        Return Get_Count(table, whereClause, 0, DbError) > 0
    End Function

    Private Function IsValidZeitzonenNr(ByVal ZeitzonenNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim table, whereClause As String
        table = "quadalin.Zeitzonen"
        whereClause = "where ZeitzonenNr=" & ZeitzonenNr
        ' Valid when at least one Zeitzonen row has this number; DbError tells the caller that the
        ' count failed.
        Return Get_Count(table, whereClause, 0, DbError) > 0
    End Function

    ''' <summary>
    ''' Moves the oldest queued failed command of the device back into quadalin.OnlineCmd; per
    ''' command it decides whether the command is still needed and which queued rows it replaces.
    ''' </summary>
    Public Function Repeat_OnlineCmdFailed(ByRef xdev As DeviceType) As Boolean
        Dim table, whereX, where2, whereDel, orderby, cmd, paraList, sqlStmt, msg As String
        Dim DeviceNr, StammNr, StammNrX As Integer
        Dim TransponderNr As String
        Dim valList(,) As String
        Dim uBnd, rows, rowCount As Integer
        Dim LfdNr As Integer
        Dim rechte As Integer
        Dim DummyFlag, DbError, ColFlag As Boolean
        Dim NotValid, ZoneMissing, StammGueltig, IsZoneCmd As Boolean
        Dim repeatCmd, deleteDevice, deleteStamm, deleteParam As Boolean

        ' Returns False without touching the queue; an empty DeviceVersion means the device data
        ' is not complete yet.
        If xdev.DeviceVersion = "" Then
            'CmdsFailed-Array not initialized
            xdev.RepeatCmdCnt = -1  'Set flag, that Repeat_OnlineCmdFailed() must be called
            Exit Function           'from within the Online-/Psrv_Loop
        End If
        table = "quadalin.OnlineCmd_Failed"
        where2 = "where DeviceNr=" & xdev.DeviceNr
        ' The lowest LfdNr is the oldest row of this device; 0 means no row (or a DB error), and
        ' the function returns False.
        LfdNr = Get_Result(table, "min(LfdNr)", where2, DbError)
        If DbError Or LfdNr = 0 Then Exit Function
        rows = 1
        uBnd = 4
        ' One row and four columns, addressed 1-based as valList(1, 1..4) in the order of
        ' paraList.
        ReDim valList(rows, uBnd)
        paraList = "Kommando,DeviceNr,StammNr,Parameter"
        whereX = "where LfdNr=" & LfdNr
        orderby = ""
        If Not ReadXRowsXFields(table, paraList, whereX, orderby, uBnd, rows, valList, IGNORE_ROWNOTFOUND, DummyFlag, rowCount, ColFlag, 0) Then
            valList = Nothing
            Exit Function
        ElseIf DummyFlag Then   'No row read
            valList = Nothing
            Exit Function
        End If
        cmd = valList(1, 1)
        DeviceNr = valI(valList(1, 2))
        StammNr = valI(valList(1, 3))
        ' The Parameter column is used as transponder number, zone value or rights value,
        ' depending on the command.
        TransponderNr = valList(1, 4)

        ' Each command sets repeatCmd (put back into OnlineCmd) and one delete scope: device scope
        ' removes all queued rows of this command for the device, so repeated failures collapse
        ' into one repeat.
        Select Case cmd
            Case "BL"
                repeatCmd = True
                deleteDevice = True
            Case "CS"
                repeatCmd = True
                deleteDevice = True
            Case "CT"
                repeatCmd = True
                deleteDevice = True
            ' "DS" is repeated when the transponder is unknown or its holder has no rights (rechte
            ' <= 0) on the device; otherwise the row is only deleted.
            Case "DS"
                StammNrX = 0
                NotValid = Not IsValidTransponderNr(TransponderNr, StammNrX, DbError)
                If DbError Then Exit Function 'Sql error
                If NotValid Then
                    repeatCmd = True
                Else
                    ' A failing rights lookup returns False and leaves the row in the queue for a
                    ' later call.
                    If Not Get_Device_Rechte(StammNrX, DeviceNr, rechte) Then Exit Function 'Sql error
                    If rechte <= 0 Then
                        repeatCmd = True
                    End If
                End If
                ' Removes only the queued "DS" rows of this device that carry the same parameter.
                deleteParam = True
            Case "FE"
                repeatCmd = True
                deleteDevice = True
            Case "FN"
                repeatCmd = True
                deleteDevice = True
            Case "ME"
                repeatCmd = True
                deleteParam = True
            Case "PR"
                repeatCmd = True
                deleteDevice = True
            Case "SZ"
                repeatCmd = True
                deleteDevice = True
            ' Example: parameter "Z-5" checks zone 5 and is repeated only when the zone is
            ' missing; a plain "5" is repeated only when zone 5 exists.
            Case "ZE"
                If Mid$(TransponderNr, 1, 2) = "Z-" Then ' Z-mmm
                    rechte = valI(Mid$(TransponderNr, 3))
                    IsZoneCmd = True
                Else
                    rechte = valI(TransponderNr)   ' mmm
                End If
                ZoneMissing = Not IsValidZeitzonenNr(rechte, DbError)
                If DbError Then Exit Function 'Sql error
                If IsZoneCmd Then
                    repeatCmd = ZoneMissing
                Else
                    repeatCmd = Not ZoneMissing
                End If
                deleteParam = True
            ' "ZU" is repeated whenever the StammNr still exists, with its parameter rewritten to
            ' the current rights; for a missing StammNr the rows are only deleted.
            Case "ZU"
                NotValid = Not IsValidStammNr(StammNr, DbError)
                If DbError Then Exit Function 'Sql error
                If Not NotValid Then
                    If Not Get_Device_Rechte(StammNr, DeviceNr, rechte) Then Exit Function 'Sql error
                    If rechte > 0 Then
                        Select Case xdev.DeviceTyp1.Value
                            ' On device types 11-13 a Stamm that fails Check_Stamm_Gueltig gets
                            ' the rights value -2.
                            Case "11", "12", "13"
                                StammGueltig = Check_Stamm_Gueltig(StammNr, DbError)
                                If DbError Then Exit Function 'Sql error
                                If Not StammGueltig Then
                                    rechte = -2
                                End If
                        End Select
                    End If
                    ' The parameter is rewritten as -2 to "00", -1 to "0", any other value to its
                    ' number; e.g. rights 3 with a stored "0" repeat the command with "3".
                    If CStr(rechte) <> TransponderNr Then
                        If rechte = -2 Then
                            TransponderNr = "00"
                        ElseIf rechte = -1 Then
                            TransponderNr = "0"
                        Else
                            TransponderNr = CStr(rechte)
                        End If
                    End If
                    repeatCmd = True
                End If
                deleteStamm = True
            ' An unknown command is not repeated; all its queued rows for the device are deleted
            ' and, with DebugOn, a message is logged.
            Case Else
                If DebugOn Then _
                    onlineF.AddToText("Unknown command """ & cmd & _
                            """ in Function Repeat_OnlineCmdFailed()", 12, True, False)
                deleteDevice = True
        End Select  'end of: Select Case cmd

        ' The delete scope comes from the first flag set in the order device, Stamm, parameter;
        ' the parameter scope uses the parameter as read, before any "ZU" rewrite.
        If deleteDevice Then
            whereDel = where2 & " and Kommando=" & AddHk(cmd)
        ElseIf deleteStamm Then
            whereDel = where2 & " and Kommando=" & AddHk(cmd) & " and StammNr=" & StammNr
        ElseIf deleteParam Then
            whereDel = where2 & " and Kommando=" & AddHk(cmd) & " and Parameter=" & AddHk(TransponderNr)
        Else
            whereDel = whereX
        End If

        'Delete retried cmd:
        sqlStmt = using2S("delete from # #", table, whereDel)
        ' The rows are deleted before the command is inserted again; if the insert then fails, the
        ' function returns False, but the deleted rows stay deleted.
        If SQL_ExecDeleteStatement(table, "", sqlStmt, CHECK_ROWNOTFOUND, DummyFlag, "", -1, False) Then
            If DummyFlag AndAlso DebugOn Then    'No row found while deleting
                msg = "Internal error (Row not found)" & _
                        vbNewLine & vbTab & sqlStmt
                onlineF.AddToText(msg, 12, True, False)
            End If
            'Insert same failed command into ONLINE_CMD table
            If Not repeatCmd OrElse Insert_OnlineCmd(cmd, xLineNr, DeviceNr, StammNr, TransponderNr, False) Then
                Repeat_OnlineCmdFailed = True
            End If
        End If
    End Function

    '===========================================================================================
    '   2. Inserts failed commands into ONLINE_CMD_FAILED
    '===========================================================================================
    Public Function Insert_OnlineCmdFailed(ByVal DevIdx As Integer, ByVal cmd As String, _
            ByVal DeviceNr As Integer, ByVal StammNr As Integer, _
                ByVal CmdPara As String) As Boolean
        ' Queues a failed command; for a device that is online it first counts repeats of the same
        ' command in the device's OnlCmdFailed string, so a command failing again and again in the
        ' same hour is not queued every time.
        Dim timestamp, zeit5, cnt, sqlValue, table, sqlStmt, name, msg As String
        Dim Flag, DummyFlag As Boolean
        Dim LineNr, idx As Integer

        ' During modem programming nothing is queued, and the caller sees success.
        If ModemProgIsActive Then Return True

        LineNr = WSQLLINE.Get_LineNr(DeviceNr, Flag)
        ' Flag True means Get_LineNr failed; Nothing converts to False. LineNr 0 means the device
        ' is on no line, so nothing is queued.
        If Flag = True Then Return Nothing  'Error message has been printed
        If LineNr = 0 Then Return True

        ' "SZ" is never queued.
        If cmd = "SZ" Then
            Return True
        End If

        table = "quadalin.OnlineCmd_Failed"
        ' sqlValue is both the tail of the insert and the key searched for in OnlCmdFailed, so
        ' identical command, device, Stamm and parameter count as the same failure.
        sqlValue = AddHk(cmd) & "," & DeviceNr & "," & StammNr & "," & WSQLLINE.EncloseOrNull(CmdPara)
        If USE_MSSQL Then cnt = "current_timestamp," & sqlValue Else cnt = "null,now(*)," & sqlValue
        sqlStmt = using2S("insert into # values (#)", table, cnt)
        ' The counting only runs for a real device index whose OnlineStatus is 1; any other device
        ' queues at once.
        If DevIdx > 0 Then
            With xDevice(DevIdx)
                If .OnlineStatus = 1 Then
                    If LocalProgIsActive Then
                        If cmd <> "PR" Then
                            Return True
                        End If
                        ' In local programming a "PR" that failed with rc 2 is logged as access
                        ' denied and written to history 256; it is not queued, and the failure
                        ' counts are cleared.
                        If .LastDCReturnCode = 2 Then    'Busy status
                            name = LeserNameX(xDevice(DevIdx))
                            If StammNr > 0 Then name &= " - " & Get_KartenName50(StammNr)
                            msg = lg(145) ' Read/Write access denied
                            msg = Format2(msg, "rc=2") & ": " & name
                            onlineF.AddToText(msg, 12, False, False)
                            msg = AddHk(WSQLLINE.CheckSql(msg))
                            Write_HistoryX(xDevice(DevIdx), 256, msg, StammNr, False, False, "")
                            .OnlCmdFailed = ""
                            Return True
                        End If
                    End If
                    ' OnlCmdFailed holds this 10-character stamp followed by entries of one
                    ' counter digit plus sqlValue; when the stamp changes or the string reaches
                    ' 2048 characters it starts again.
                    timestamp = DateToLong() & Mid$(TimeString, 1, 2)       'yymmddhh
                    If (Left$(.OnlCmdFailed, 10) = timestamp) And (Len(.OnlCmdFailed) < 2048) Then
                        ' The search starts at position 12, behind the stamp and the first counter
                        ' digit, so a found entry has idx > 11 and its counter digit is at idx -
                        ' 1.
                        idx = InStr(12, .OnlCmdFailed, sqlValue, CompareMethod.Text)
                        If idx > 11 Then
                            zeit5 = Mid$(.OnlCmdFailed, idx - 1, 1)
                            ' The counter runs 1, 2, 3, 0, 1: the first three failures in the hour
                            ' are queued, the fourth is only logged and written to history, and
                            ' the fifth is queued again.
                            Select Case zeit5
                                Case "0"
                                    zeit5 = "1"
                                Case "1"
                                    zeit5 = "2"
                                Case "2"
                                    zeit5 = "3"
                                Case Else
                                    zeit5 = "0"
                            End Select
                            Mid$(.OnlCmdFailed, idx - 1, 1) = zeit5
                            If zeit5 = "0" Then
                                name = LeserNameX(xDevice(DevIdx))
                                If StammNr > 0 Then name &= " - " & Get_KartenName50(StammNr)
                                msg = lg(145) '"Read/Write access denied"
                                msg = Format2(msg, using1I("rc=#", .LastDCReturnCode)) & ": " & name
                                onlineF.AddToText(msg, 12, False, False)
                                msg = AddHk(WSQLLINE.CheckSql(msg))
                                Write_HistoryX(xDevice(DevIdx), 256, msg, StammNr, False, False, "")
                                Return True
                            End If
                        Else
                            .OnlCmdFailed &= "1" & sqlValue     '2nd fail: repeat cmd
                        End If
                    Else
                        .OnlCmdFailed = timestamp & "1" & sqlValue      '1st fail: repeat cmd
                    End If
                End If
            End With
        End If
        ' After a successful insert RepeatCmdCnt is set to -1, the marker that
        ' Repeat_OnlineCmdFailed must run for this device; a failed insert returns the default
        ' False.
        If SQL_ExecInsertStatement(table, "", sqlStmt, 0, DummyFlag, "", -1, False) = True Then
            'Successful insert of cmd into ONLINE_CMD_FAILED table
            If DevIdx > 0 Then
                xDevice(DevIdx).RepeatCmdCnt = -1
            End If
            Return True
        End If
    End Function

    '===========================================================================================
    '   3. Send commands
    '===========================================================================================
    Public Function StrHexAscii(ByVal s As String) As String
        ' Turns each character into two hex digits of its character code, so "AB" becomes the hex
        ' of 65 and 66, four characters in all; an empty input returns "".
        Dim ll, i As Integer
        Dim retstr As String = ""
        ll = Len(s)
        If ll = 0 Then
            Return ""
        End If

        For i = 1 To ll
            retstr = retstr & hex0(Asc(Mid(s, i, 1)), 2)
        Next
        Return retstr
    End Function

    ''' <summary>
    ''' Builds a text record from the card identification and the optional fields, hex-encodes it
    ''' into domcom's EPROM buffer and sends it with "&gt;" and DataRequest 3 through Send_DomCom.
    ''' </summary>
    Public Function Send_RemoteHost(ByVal StammNr As Integer, _
            ByVal DeviceNr As Integer, ByVal erDatum As String, ByVal EreignisInfo As String, ByVal KartenNr As String, _
            ByVal LeserNr As String, ByVal DeviceTyp2 As String, ByVal AcmLeserNr As Integer) As Boolean
        Dim sFTime, rFTime, sDeviceID, rDeviceID, sClockFlank, rClockFlank, sFeld1, rFeld1 As String
        Dim sLeser1, rLeser1, sFeldLeser, rDeviceLeser, sKartenNr, sEndMessage, sFeldStart, s2 As String
        Dim ll As Integer
        Dim Flag As Boolean

        sFTime = "" : rFTime = "" : sDeviceID = "" : rDeviceID = ""
        sClockFlank = "" : rClockFlank = "" : sFeld1 = "" : rFeld1 = ""
        sLeser1 = "" : rLeser1 = "" : sFeldLeser = "" : rDeviceLeser = "" : sKartenNr = ""

        ' "NA" removes the first and last character of EreignisInfo (e.g. "[Name]" becomes "Name")
        ' and needs more than 2 characters; "PN" reads Feld1 of the Stamm; "KA" uses KartenNr as
        ' given.
        Select Case SendDevice.SendWhat     'Values:: NA, PN, KA
            Case "NA" 'KartenName50 is transfered
                If StammNr > 0 Then
                    ll = Len(EreignisInfo)
                    If ll > 2 Then
                        sKartenNr = Mid$(EreignisInfo, 2, ll - 2)
                    End If
                End If
            Case "PN" 'Programnummer is transfered
                If StammNr > 0 Then
                    sKartenNr = Get_Field("quadalin.Stamms", "Feld1", _
                            "where StammNr=" & StammNr, Flag)
                    ' A database error returns False without sending.
                    If Flag Then Return False
                End If
            Case "KA" 'KartenNr (UID) is transfered
                sKartenNr = KartenNr
        End Select
        ' Without a card identification nothing is sent and True is returned.
        If sKartenNr = "" Then Return True

        ' SendLength 0 sends the identification at its own length; otherwise it is padded with
        ' zeros or spaces, left or right aligned.
        If SendDevice.SendLength <> 0 Then
            If SendDevice.FormatLeft Then
                'Left-aligned:
                If SendDevice.FormatZero Then
                    sKartenNr = str0SLeft(sKartenNr, SendDevice.SendLength)
                Else
                    sKartenNr = strSpaceSLeft(sKartenNr, SendDevice.SendLength)
                End If
            Else
                'Right-aligned:
                If SendDevice.FormatZero Then
                    sKartenNr = str0S(sKartenNr, SendDevice.SendLength)
                Else
                    sKartenNr = strSpaceS(sKartenNr, SendDevice.SendLength)
                End If
            End If
        End If

        'Set FieldSeparator:
        sFeldStart = SendDevice.FieldSeparator
        ' Every included field is followed by the separator; the record ends with the card
        ' identification and EndMessageWith; sFeld1/rFeld1 stay empty.
        If SendDevice.IncludeDateTime = True Then
            rFTime = sFeldStart
            ' Only the first 16 characters of erDatum are sent.
            sFTime = Mid$(erDatum, 1, 16)
        End If
        If SendDevice.IncludeDeviceID = True Then
            rDeviceID = sFeldStart
            sDeviceID = str0(DeviceNr, 5)
        End If
        If SendDevice.IncludeDeviceTyp2 = True Then
            rClockFlank = sFeldStart
            sClockFlank = DeviceTyp2
        End If
        If SendDevice.IncludeDeviceRdr1 Then
            rLeser1 = sFeldStart
            sLeser1 = CStr(AcmLeserNr)
        End If
        If SendDevice.IncludeReaderNr = True Then
            rDeviceLeser = sFeldStart
            If SendDevice.SendReaderLength <> 0 Then
                'Pad Reader-No with 0's or with Blanks
                If SendDevice.FormatReaderLeft Then
                    If SendDevice.FormatReaderZero Then
                        sFeldLeser = str0SLeft(LeserNr, SendDevice.SendReaderLength)
                    Else
                        sFeldLeser = strSpaceSLeft(LeserNr, SendDevice.SendReaderLength)
                    End If
                Else
                    If SendDevice.FormatReaderZero Then
                        sFeldLeser = str0S(LeserNr, SendDevice.SendReaderLength)
                    Else
                        sFeldLeser = strSpaceS(LeserNr, SendDevice.SendReaderLength)
                    End If
                End If
            Else
                sFeldLeser = LeserNr
            End If
        End If
        sEndMessage = SendDevice.EndMessageWith
        s2 = StrHexAscii(sFTime & rFTime & sDeviceID & rDeviceID & sClockFlank & rClockFlank & _
                sFeld1 & rFeld1 & sLeser1 & rLeser1 & sFeldLeser & rDeviceLeser & sKartenNr & sEndMessage)
        ' The length byte is the byte count, half the hex length; a record above 255 bytes makes
        ' CByte raise an overflow.
        domcom.Set_EpromAddr(CByte(Len(s2) \ 2), -1)    'Set length of hex-Eprom data
        domcom.Set_EpromHexBuf(s2)
        s2 = ""
        ' s2 is cleared because it now receives the dialog's reply text.
        Return Send_DomCom(SendDevice.xdev, ">", -1, 3, s2, True)
    End Function

    '===========================================================================================
    '   Calculate waiting time before data can be read from device
    '===========================================================================================
    Public Sub Do_WaitData(ByVal cmd As String, ByVal Step1Index As Integer)
        ' Among the first Step1Index devices, picks the finished device with the lowest hex
        ' DeviceTyp1, clears all Step1Done flags and waits the time Get_WaitData gives for that
        ' type while pumping events.
        Dim WaitTime, Prio, Typ, DoneIndex As Integer
        Dim i As Integer
        If Step1Index = 0 Then Exit Sub
        Prio = 255
        ' If no device is marked done, the device at Step1Index gives the wait time.
        DoneIndex = Step1Index      'Initial value
        For i = 1 To Step1Index     'Take only devices of step/wave 1 into account
            With xDevice(i)
                If .Step1Done = True Then
                    Typ = valHexStrB(.DeviceTyp1.Value)
                    ' Example: done devices of types "12" and "11" select "11"; for "F" the wait
                    ' is 300 + 700 = 1000.
                    If Typ < Prio Then
                        Prio = Typ
                        DoneIndex = i
                    End If
                    .Step1Done = False
                End If
            End With
        Next
        WaitTime = Get_WaitData(xDevice(DoneIndex).DeviceTyp1.Value, cmd, False)
        If WaitTime > 0 Then
            xTimer1(WaitTime, 1)    'Start timer
            Do Until xTimer1(0, 2)  'Wait until WaitTime has been expired
                DoEvents(True)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Returns a command part plus a type part. Example: type "12" with "G" gives 3000 + 500 =
    ''' 3500, plus 300 during modem programming or with IPDeviceIncluded.
    ''' </summary>
    Public Function Get_WaitData(ByVal DeviceTyp1 As String, ByVal cmd2 As String, _
            ByVal DataRequestIncluded As Boolean) As Integer
        Dim WaitData As Integer
        Dim WaitMifare As Integer
        If DataRequestIncluded Then
            ' With a data request the command part is a fixed 200, without the modem/IP addition.
            WaitData = 200
        Else
            ' Commands not listed here leave the command part at 0.
            Select Case cmd2
                Case "F"    'Update-Cmd
                    Select Case DeviceTyp1
                        Case "11"
                            WaitData = 300
                        Case "12"
                            WaitData = 200
                        Case "13"
                            WaitData = 0
                        Case "14"
                            WaitData = 0
                        Case Else
                            WaitData = 0
                    End Select
                Case "G"
                    WaitData = 3000
                Case "H"
                    WaitData = 1200
                Case "G8"
                    WaitData = 200
            End Select

            If ModemProgIsActive Or IPDeviceIncluded Then
                WaitData += 300
            End If
        End If

        ' Many types set both parts to 0, whatever the command part was; types not listed get
        ' MAX_WAITDATA as type part.
        Select Case DeviceTyp1
            Case "08", "09"
                WaitMifare = 0
                WaitData = 0
            Case "11"
                WaitMifare = 700
            Case "12"
                WaitMifare = 500
            Case "13"
                WaitMifare = 300
            Case "14"
                WaitMifare = 400
            Case "15", "16", "18"
                WaitMifare = 0
                WaitData = 0
            Case "22"
                WaitMifare = 0
                WaitData = 0
            Case "32", "34", "36"
                WaitMifare = 0
                WaitData = 0
            Case "3C", "3E", "3F"
                WaitMifare = 0
                WaitData = 0
            Case "42", "47", "4B", "4F"
                WaitMifare = 0
                WaitData = 0
            Case "48", "28", "50", "53", "58", "5C"
                WaitMifare = 0
                WaitData = 0
            Case "26", "2E", "2F", "62", "71"
                WaitMifare = 0
                WaitData = 0
            Case Else
                WaitMifare = MAX_WAITDATA
        End Select
        ' Clearing it here limits the 300 addition to the call that follows the flag being set.
        IPDeviceIncluded = False

        Return WaitMifare + WaitData
    End Function

    '===========================================================================================
    '   Send DOMCOM Dialog
    '===========================================================================================
    Public Function Send_DomCom(ByRef xdev As DeviceType, ByVal cmdX As String, _
            ByVal blockNr As Integer, ByVal DataRequest As Integer, _
            ByRef retinfo As String, Optional ByVal DisableTcpEvents As Boolean = False) As Boolean
        ' DC_Ok is the result; the skip branches below jump to DC_End with DC_Ok True, so the
        ' caller sees a skipped command as done.
        Dim cmd2 As String
        Dim j, MaxLoops As Integer
        Dim EndDialog, EndDialogWithoutACK, NotSupported, MF_Command, DC_Ok As Boolean

        ' A second call during a running dialog returns False with a message and leaves DC_Busy
        ' and the first dialog untouched.
        If DC_Busy Then
            retinfo = "<Send_DomCom() already in use.!>"
            Exit Function
        End If
        DC_Busy = True
        DC_CancelRequest = False 'Reset if pressed by a previous DomCom-Dialog
        retinfo = ""

        'DataRequest = 0 = False or not specified
        'DataRequest = 1 = Only sends DataRequest
        'DataRequest = 2 = Only sends Cmd (no Data request command is sent afterwards)
        EndDialog = Not (DataRequest = 2)
        ' DataRequest 0 makes both flags True; 1 and 3 make EndDialog True only; 2 makes both
        ' False. Commands are only filtered when DataRequest is not 0.
        EndDialogWithoutACK = EndDialog And (DataRequest = 0)

        If xdev.IsUdp2Device Then
            If Not EndDialogWithoutACK Then
                'Ignore cmds that are not (yet) supported by udp2 devices:
                Select Case xdev.DeviceTyp1.Value
                    ' On UDP2 types 11-14 a data-request dialog (1 or 3) skips commands outside
                    ' B/D/K/L/M/F8/G8; a command-only dialog (2) skips those listed commands and
                    ' sends all others with DataRequest 0.
                    Case "11", "12", "13", "14"
                        NotSupported = False
                        MF_Command = True
                        Select Case cmdX
                            Case "B", "D", "K", "L", "M", "F8", "G8"
                            Case Else
                                NotSupported = True
                                MF_Command = False
                        End Select
                        If EndDialog Then
                            If NotSupported Then
                                DC_Ok = True
                                GoTo DC_End
                            End If
                        ElseIf MF_Command Then
                            DC_Ok = True
                            GoTo DC_End
                        Else
                            DataRequest = 0
                        End If
                    ' These UDP2 types skip every data-request dialog; command-only dialogs are
                    ' still sent.
                    Case "15", "16", "17", "18", "22", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", _
                            "42", "47", "4B", "4F", "50", "53", "58", "5C", "62", "71"
                        If EndDialog Then
                            DC_Ok = True
                            GoTo DC_End
                        End If
                    ' Only "V°" is sent as a data-request dialog to these types.
                    Case "48", "28", "26"
                        If cmdX <> "V°" AndAlso EndDialog Then
                            DC_Ok = True
                            GoTo DC_End
                        End If
                End Select
            End If
        ElseIf Not EndDialogWithoutACK Then
            'Ignore cmds that are not (yet) supported by udp3 devices:
            Select Case xdev.DeviceTyp1.Value
                Case "11", "12", "13", "14"
                    If Not EndDialog Then
                        MF_Command = True
                        Select Case cmdX
                            Case "B", "D", "K", "L", "M", "F8", "G8"
                            Case Else
                                MF_Command = False
                        End Select
                        If MF_Command Then
                            DC_Ok = True
                            GoTo DC_End
                        End If
                    End If
                Case "15", "16", "17", "18", "22", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", _
                        "42", "47", "4B", "4F", "50", "53", "58", "5C", "62", "71"
                    If EndDialog Then
                        DC_Ok = True
                        GoTo DC_End
                    End If
                Case "48", "28", "26"
                    If cmdX <> "V°" Then
                        If EndDialog Then
                            DC_Ok = True
                            GoTo DC_End
                        End If
                    End If
            End Select
        End If

        ' Types 36/3E/3F and 3C get their own command codes; "F8°" and "H" also turn off the TCP
        ' event handling after the dialog.
        cmd2 = cmdX
        Select Case xdev.DeviceTyp1.Value
            Case "36", "3E", "3F"
                Select Case cmdX
                    Case "M°"
                        cmd2 = "O8³"
                    Case "Z"
                        cmd2 = "E8³"
                    Case "F8°"
                        cmd2 = "G8³"
                        DisableTcpEvents = True
                    Case "V°"
                        cmd2 = "B8³"
                    Case "U°"
                        cmd2 = "A8³"
                    Case "W°"
                        cmd2 = "C8³"
                End Select
            Case "3C"
                Select Case cmdX
                    Case "F"
                        cmd2 = "O8³"
                    Case "G"
                        cmd2 = "E8³"
                    Case "H"
                        cmd2 = "G8³"
                        DisableTcpEvents = True
                End Select
        End Select

        ' An exception from here on logs the device and the error and resumes at DC_End, so
        ' DC_Busy is still released.
        On Error GoTo Send_DomCom_Error
        DC_Ok = Send_DomComX(xdev, cmd2, blockNr, DataRequest, retinfo)
        If ShutDownRF Then
            ShutDownRF = ShutDownRF_Ok
        End If
        ' The follow-up "G8°" is sent on a copy, so the caller's device record keeps the return
        ' code of its own dialog; the result of the follow-up is not used.
        If DC_Ok AndAlso ShutDownRF AndAlso Not ProgIsActive Then
            Select Case xdev.DeviceTyp1.Value
                Case "22", "47", "4B", "4F"
                    Select Case xdev.LastDCReturnCode
                        Case -4, 0
                            Dim xdev2 As DeviceType
                            xdev2.Initialize()
                            xdev2 = xdev
                            Dim retinfo2 As String = ""
                            ' Send_DomComX is called directly because DC_Busy is still set at this
                            ' point.
                            Send_DomComX(xdev2, "G8°", -1, 2, retinfo2)
                    End Select
            End Select
        End If
        If SOCKET1.LastIP <> "" Then
            ' While a socket is in use, its close counter is set back to 10.
            SOCKET1.TCP_CloseCounter = 10
        End If

' Reached after every dialog, skipped or not; DC_Busy is released before any TCP event handling.
DC_End:
        DC_Busy = False
        ' Pending TCP events are handled only after a successful dialog, outside another
        ' HandleTcpEvents call, when not turned off, outside system start, R1_CmdDone and modem
        ' programming, and only with UDP2 devices present.
        If Not (PSRVTCP.HandleTcpEventsBusy Or DisableTcpEvents) Then
            If DC_Ok AndAlso Not (SystemStart Or DEVICE1.R1_CmdDone Or ModemProgIsActive) AndAlso Udp2DeviceCnt > 0 Then
                If PSRVTCP.TcpEventAtomI = 0 Then
                    PSRVTCP.FindTcpEventAtom()
                End If
                If PSRVTCP.TcpEventAtomI <> 0 Then
                    ' Up to 3 rounds after DataRequest 0, 1 after 1 or 3 and 2 after 2; the loop
                    ' stops early when handling fails or no event is left.
                    If EndDialogWithoutACK Then
                        MaxLoops = 3
                    ElseIf EndDialog Then
                        MaxLoops = 1
                    Else
                        MaxLoops = 2
                    End If
                    For j = 1 To MaxLoops
                        If Not PSRVTCP.HandleTcpEvents() OrElse PSRVTCP.TcpEventAtomI = 0 Then
                            Exit For    'Leave com-loop
                        End If
                    Next
                End If
            End If
        End If
        Return DC_Ok

Send_DomCom_Error:
        ' Logs device name and error; DC_Ok keeps the value it had when the error occurred.
        onlineF.AddToText(LeserNameX(xdev) & vbNewLine & vbTab & Err.Description, 13, False, False)
        Resume DC_End
    End Function

    ''' <summary>
    ''' Runs one dialog with retries: sets timeouts and socket per device family, sends through
    ''' domcom or Send_DomCom5, and maps the return code to a retry, a message in retinfo or the
    ''' reply data.
    ''' </summary>
    Public Function Send_DomComX(ByRef xdev As DeviceType, ByVal cmd2 As String, _
            ByVal blockNr As Integer, ByVal DataRequest As Integer, _
            ByRef retinfo As String) As Boolean
        Dim cTimeout3, TimeoutRetry, dialogRetry1, PLen_Failed, dialogRetry2, BusyLoops, EchoRetry, xsIdx As Integer
        Dim DataRequestFlag, ResendFlag, RC_TcpComm, UnderscoreCmd, SharedKeyFailed, LastMF_cmdIgnored As Boolean
        Dim IsTCM2, IsACM, IsAC32, IsAC34, IsAC36, IsAC3F, IsMDT, IsUdp5 As Boolean
        Dim xCmd, retinfo2, DD, msg, cmd21 As String
        Dim ReturnCode, num, RetryCnt As Integer
        Dim PLen, IsIP, BusyWait As Boolean
        Dim xDtyp As Byte
        Dim xDSNr As Integer
        Dim cLen As Integer

        retinfo2 = ""
        xCmd = ""
        retinfo = ""
        cLen = MAX_TIMEOUT2

        ' DD is the one character domcom sends; a second character "8" sets its high bit, e.g.
        ' "F8" becomes Chr(70 Or 128) = Chr(198).
        If cmd2.Length >= 2 Then
            DD = Mid$(cmd2, 1, 1)
            If Mid$(cmd2, 2, 1) = "8" Then
                DD = Chr(Asc(DD) Or 128)
            End If
        Else
            DD = cmd2
        End If

        Select Case xdev.DeviceTyp2.Value
            ' These types are never sent anything: "V"/"W" return True with empty text, other
            ' commands return True with a message in retinfo.
            Case "04", "05", "06", "07", "08", "09"   'DOMCOM3
                Select Case cmd2
                    Case "V", "W"
                        retinfo = ""
                    Case Else
                        retinfo = lg(42) 'Cmd not supported by this module.!
                End Select
                Send_DomComX = True
                GoTo EndFunc_Send_DomComX
            Case "16"     'TCM2
                IsTCM2 = True
                cLen = MAX_TIMEOUT2
            Case "18"     'ACM
                IsACM = True
                cLen = MAX_TIMEOUT2
            Case "22"     'MDT
                IsMDT = True
            Case "32"
                IsAC32 = True
            Case "34"
                IsAC34 = True
            Case "36", "3C", "3E", "3F"  'AC
                IsAC36 = True
                IsAC3F = (xdev.DeviceTyp1.Value = "3F")
            Case "47"     'OC AC
                IsMDT = True
            Case "4B", "4F"
                IsMDT = True
            Case "48", "28", "50", "53", "58", "5C"
                IsUdp5 = True
            Case "26", "2E", "2F", "62"
                IsUdp5 = True
            Case "71"
                IsUdp5 = True
        End Select

        ' UDP5 devices only send commands: DataRequest 1 or 3 returns True at once, and 0 is
        ' turned into 2.
        If IsUdp5 Then
            DataRequestFlag = Not (DataRequest = 2)
            If DataRequestFlag Then
                If DataRequest = 0 Then
                    DataRequestFlag = False
                    DataRequest = 2
                Else
                    Send_DomComX = True
                    GoTo EndFunc_Send_DomComX
                End If
            End If
            ' blockNr -2 sends cmd2 untranslated with block -1 and the MAX_WAITDATA timeout;
            ' otherwise the command is translated, which may also set cLen.
            If blockNr = -2 Then
                cLen = MAX_WAITDATA
                blockNr = -1
            Else
                cmd21 = cmd2
                cmd2 = MIFARE1.TranslateToMifareCmd(xdev.DeviceTyp2.Value, cmd2, blockNr, LastMF_cmdIgnored, cLen)
                ' An empty translation either is an ignored command (True, with a note in retinfo)
                ' or an internal error (False).
                If cmd2 = "" Then
                    'Command failed to translate
                    If LastMF_cmdIgnored Then
                        retinfo = using1S("<Command: # ignored.!>", cmd21)
                        Send_DomComX = True
                        GoTo EndFunc_Send_DomComX
                    End If
                    onlineF.AddToText(using1S("<Internal error: cmd2: # not translated to Mifare command.!>", _
                            AddChr34(cmd21)), 12, False, False)
                    Send_DomComX = False
                    GoTo EndFunc_Send_DomComX
                End If
            End If
        End If
        ' A second character "_" marks the commands that get their own AES index, skip the timeout
        ' retries and return the raw reply; "I_" gets 4000.
        If Mid$(cmd2, 2, 1) = "_" Then
            If cmd2 = "I_" Then
                cLen = 4000
            Else
                cLen = MAX_TIMEOUT2
            End If
            UnderscoreCmd = True
        End If

        ' Default retry limit for no-answer timeouts (-2).
        RetryCnt = 5
        Select Case cmd2
            ' "R"/"R²" never request data; on TCM2 they are sent as "9" with block 23 and EPROM
            ' address 0, and the reply is read at the "9" branch near the end.
            Case "R", "R²"      'Mifare stay online
                DataRequestFlag = False
                If IsTCM2 Then
                    domcom.Set_EpromAddr(0, -1)
                    DD = "9"
                    blockNr = 23
                End If
            Case "X"      'Reset Mikro-Computer
                ' The reset command gets a short timeout of 20 on the AC families, as no answer is
                ' expected.
                If IsAC32 Or IsAC34 Or IsAC36 Then
                    cLen = 20
                End If
            Case Else
                DataRequestFlag = Not (DataRequest = 2)
                Select Case xdev.DeviceTyp1.Value
                    Case "11", "12", "13"
                        Select Case cmd2
                            Case "F", "G"
                                If xdev.Max_Transponder = 3000 Then
                                    RetryCnt = MAX_TIMEOUT2c_RETRY
                                Else
                                    RetryCnt = MAX_TIMEOUT2b_RETRY
                                End If
                        End Select
                End Select
        End Select

        ' PLen is only True for a plain dialog (DataRequest 0) that requests data; it is passed to
        ' domcom and chooses the third timeout.
        PLen = DataRequestFlag And (DataRequest = 0)
        IsIP = (xdev.IP_Adresse <> "")
        If IsIP Then
            ' The socket is only rebound when IP or port differ from the last dialog: UDP5 uses
            ' xsock5, UDP2/3 the shared UDP socket, others a TCP socket found open, then closed,
            ' then newly created.
            If (xdev.IP_Adresse <> SOCKET1.LastIP) Or (xdev.Port <> SOCKET1.LastPort) Then
                If IsUdp5 Then
                    SOCKET1.SetUdp5_Socket(xdev.IP_Adresse, valI(xdev.Port))
                    domcom5e.Socket_Object = xsock5
                ElseIf xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                    SOCKET1.SetUdp4_Socket(xdev.IP_Adresse, valI(xdev.Port))
                    domcom.SockObject = SOCKET1.xsock4_UDP
                Else
                    xsIdx = SOCKET1.FindTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    If xsIdx = 0 Then
                        xsIdx = SOCKET1.FindClosedTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    End If
                    If xsIdx = 0 Then
                        xsIdx = SOCKET1.SetTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    End If
                    domcom.SockObject = SOCKET1.xsock4_TCP(xsIdx)
                    SOCKET1.LastXSIndex = xsIdx
                End If
                SOCKET1.LastIP = xdev.IP_Adresse
                SOCKET1.LastPort = xdev.Port
            ElseIf Not IsUdp5 Then
                If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                    If Not SOCKET1.xsock4_UDP.PortOpen Then
                        Threading.Thread.Sleep(5)
                    End If
                ElseIf Not SOCKET1.xsock4_TCP(SOCKET1.LastXSIndex).PortOpen Then
                    Threading.Thread.Sleep(5)
                End If
            End If
            If IsUdp5 Then
                ' A failing shared key is only recorded here; the dialog loop then returns -5
                ' without sending.
                If PRO_SetSharedKey(cmd2, xdev, False, False, False) Then
                    ' "C4*" to these UDP5 devices is ignored, returning True, unless
                    ' Enable_MF_DateTime is set.
                    If cmd2 = "C4*" AndAlso xdev.IsUdp56Device AndAlso Not DEVICE1.Enable_MF_DateTime Then
                        retinfo = using1S("<Command: # ignored.!>", "C4*")
                        Send_DomComX = True
                        GoTo EndFunc_Send_DomComX
                    End If
                Else
                    SharedKeyFailed = True
                End If
            ElseIf xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                ' UDP2/3 devices of type C1 get their key loaded and index 0; the others use their
                ' device index as AES index.
                If xdev.DallevexTyp.Value = "C1" Then
                    domcom.PRO_SetAESKeyBuf32(xdev.PRO_AESKey32.Value, False)
                    domcom.THK_AESIndex = 0
                Else
                    domcom.THK_AESIndex = xdev.Index
                End If
            ElseIf UnderscoreCmd Then
                domcom.THK_AESIndex = xdev.Index
            Else
                domcom.THK_AESIndex = 0
            End If
        Else
            ' A serial dialog forgets the last endpoint, so the next IP dialog rebinds its socket.
            If SOCKET1.LastIP <> "" Then
                SOCKET1.LastIP = ""
                SOCKET1.LastPort = ""
                SOCKET1.LastXSIndex = -1
            End If
            domcom.THK_AESIndex = 0
        End If

        If IsTCM2 Then
            If cmd2 = "H" Then
                If ModemProgIsActive Then
                    cLen = 1333
                ElseIf IsIP Then
                    cLen = 4000
                Else
                    cLen = 8000
                End If
            End If
        ElseIf IsACM Then
            If cmd2 = "H" Then
                If ModemProgIsActive Then
                    cLen = 133
                ElseIf IsIP Then
                    cLen = MAX_TIMEOUT1
                Else
                    cLen = 800
                End If
            End If
        ElseIf IsAC32 Or IsAC34 Or IsAC36 Then
            If IsIP Then
                Select Case cmd2
                    Case "Q", "S8X"
                        If DebugOn Then
                            cLen = 2000
                        End If
                    Case "V"
                        cLen = 2000
                End Select
            End If
            If IsAC36 Then
                Select Case cmd2
                    Case "G8³"
                        cLen = 4900
                    Case "C8³"
                        cLen = 4900
                    Case "J8³"
                        cLen = 4900
                End Select
            End If
            If IsAC3F Then
                Select Case cmd2
                    Case "D"
                        cLen = 3000
                    Case "L"
                        cLen = 2000
                    Case "K"
                        cLen = 3000
                    Case "P8"
                        cLen = 2000
                    Case "F", "G"
                        cLen = 2000
                End Select
            End If
        ElseIf IsMDT Then
            Select Case cmd2
                Case "H"
                    cLen = 500
                Case "F8°"
                    cLen = 5000
                Case "W°"
                    cLen = 5000
                Case "H8°"
                    cLen = 5000
            End Select
            ' Example: "F8°" gives (5000 + 2600) \ 2 = 3800; the default 600 gives 1600.
            cLen += 2600
            cLen \= 2
        ElseIf IsUdp5 Then
            cLen = MaxI(MAX_WAITDATA, cLen)
        End If

        ' Waiting, AddTimeout2 and the serial pacing apply only to non-UDP5 dialogs.
        If Not IsUdp5 Then
            If WaitNextDialog > 0 Then
                DoWait(WaitNextDialog)
                Application.DoEvents()
            End If
            If AddTimeout2 <> 0 Then
                incrI(cLen, AddTimeout2)
                If cLen < 100 Then
                    cLen = 100
                End If
            End If
            ' Waits until the 50 ms started by SendDoneTimer after the previous dialog have
            ' passed.
            If IsAC32 AndAlso ACM_MBUS_Is9600 AndAlso Not xdev.IsUdp2Device Then
                Do Until SendDoneTimer(0, 2)
                    DoEvents(True)
                Loop
            End If
        End If

        ' Each Continue Do sends again; every retry kind has its own counter, and only
        ' TimeoutRetry is ever reset (once PLen_Failed grows), so every path is bounded.
        Do    'Begin of repeat loop of DC dialog
            If DebugOn AndAlso cmd2 <> "R" Then
                If IsUdp5 Then
                    Dim cmdDesc As String = ""
                    GenCmdFromCmd2(cmd2, cmdDesc)
                    xCmd = "Send_Command( " & xdev.DeviceTyp2.Value & ", " & xdev.DeviceSNr.Value & ", " & cmdDesc & " )"
                Else
                    xCmd = "Send_Command( " & xdev.DeviceTyp2.Value & ", " & xdev.DeviceSNr.Value & _
                                ", " & cmd2 & ", " & blockNr & ", " & Math.Abs(CInt(DataRequestFlag)) & _
                                ", " & Math.Abs(CInt(PLen)) & ", " & Math.Abs(CInt(IsIP)) & " )"
                End If
                Stoppuhr(1)
            End If
            xDtyp = valHexStrB(xdev.DeviceTyp2.Value)
            xDSNr = valHexStrI(xdev.DeviceSNr.Value)
            If IsUdp5 Then
                If SharedKeyFailed Then
                    SOCKET1.LastIP = ""
                    SOCKET1.LastPort = ""
                    ReturnCode = -5
                Else
                    ReturnCode = Send_DomCom5(xDtyp, xDSNr, cmd2, blockNr, cLen, retinfo2)
                End If
            Else
                ' The third timeout is MAX_WAITDATA, except for dialogs with PLen, which use the
                ' data-request wait (200 plus the type part) from Get_WaitData.
                cTimeout3 = MAX_WAITDATA
                If DataRequestFlag And PLen Then
                    cTimeout3 = Get_WaitData(xdev.DeviceTyp1.Value, cmd2, True)
                End If
                ReturnCode = domcom.Send_Command(xDtyp, xDSNr, DD, blockNr, _
                    MAX_TIMEOUT1, cLen, cTimeout3, DataRequestFlag, _
                        PLen, False, IsIP, False, retinfo2)
            End If

            ' Stored before any remapping below; Send_DomCom and Insert_OnlineCmdFailed read this
            ' raw code.
            xdev.LastDCReturnCode = ReturnCode
            ' Starts the 50 ms pacing period checked before the next AC32 serial dialog.
            SendDoneTimer(50, 1)

            ' A device marked busy that answers a real command with 0 or -4 is logged as available
            ' again, written to history 258 and unmarked.
            If xdev.BusyPending AndAlso (cmd2 <> "R") AndAlso (DataRequest <> 1) Then
                Select Case ReturnCode
                    Case -4, 0
                        msg = LeserNameX(xdev)
                        onlineF.AddToText(using1S(lg(160), msg), 9, False, False)
                        Write_HistoryX(xdev, 258, "null", 0, True, True, "")
                        xdev.BusyPending = False
                End Select
            End If

            If DebugOn AndAlso cmd2 <> "R" Then
                xCmd = xCmd & vbTab & " - rc: " & ReturnCode
                If Len(retinfo2) > 0 Then
                    If IsTCM2 And (cmd2 = "V") Then
                        xCmd = xCmd & vbTab & "data: " & FormatButEventPtr(retinfo2)
                    ElseIf IsAsciiString(retinfo2) Then
                        If ReturnCode <> 0 Then
                            xCmd = xCmd & vbTab & "data: " & retinfo2
                        Else
                            Select Case cmd2
                                ' Only the first 10 ("K_") or 12 ("W_") characters of these
                                ' replies are logged; the rest is shown as a fixed mask.
                                Case "K_"
                                    xCmd = xCmd & vbTab & "data: " & Mid$(retinfo2, 1, 10) _
                                            & StringS("-", 12) & "[AESKEY]" & StringS("-", 12)
                                Case "W_"
                                    xCmd = xCmd & vbTab & "data: " & Mid$(retinfo2, 1, 12) _
                                            & StringS("-", 12) & "[AESKEY]" & StringS("-", 12)
                                Case Else
                                    xCmd = xCmd & vbTab & "data: " & retinfo2
                            End Select
                        End If
                    ElseIf (cmd2 = "9") OrElse (IsTCM2 AndAlso (cmd2 = "R²")) Then
                        xCmd = xCmd & vbTab & "hexdata: " & StringToHex(retinfo2)
                    Else
                        xCmd = xCmd & vbTab & "datalen: " & Len(retinfo2)
                    End If
                End If
                onlineF.AddToText(xCmd & vbTab & " - " & Stoppuhr(2) & " mSek.", 5, True, False)
            End If

            ' The reset command returns True after a 2 s pause, whatever code came back.
            If cmd2 = "X" Then      'Reset Mikro-Computer
                pause(2000)
                Send_DomComX = True
                GoTo EndFunc_Send_DomComX
            End If

            ' "D" answered with 2 is retried as a timeout while dialogRetry1 is below
            ' MaxDialogRetry; after that the 2 is kept and reported, yet the function still
            ' returns True.
            If (ReturnCode = 2) AndAlso (cmd2 = "D") AndAlso (dialogRetry1 < MaxDialogRetry) Then
                ReturnCode = -5
            End If

            ' Setting retinfo marks the dialog as failed; after the Select the loop ends unless a
            ' case went on with Continue Do.
            Select Case ReturnCode
                Case -19, -18, -17, -16, -15, -14, -13, -12, -11, 3, 4, 6, 7
                    retinfo = " - Unknown ReturnCode: " & ReturnCode & " received from Send_Data_Request()."
                Case -23     'RC_SERVICEID_ERR
                    retinfo = " - " & lg(144)
                    ' RC_TcpComm makes a serial dialog close the serial port at the end.
                    RC_TcpComm = True
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & "(" & SetCrlfToSpace(retinfo2) & ")"
                    End If
                Case -22
                    retinfo = " - " & lg(142)
                    RC_TcpComm = True
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & "(" & SetCrlfToSpace(retinfo2) & ")"
                    End If
                Case -21
                    retinfo = " - " & lg(140)
                    RC_TcpComm = True
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & "(" & SetCrlfToSpace(retinfo2) & ")"
                    End If
                Case -20
                    retinfo = lg(138)
                Case -10
                    ' A 3-character reply gets the access-denied text in front of it.
                    If Len(retinfo2) = 3 Then
                        retinfo = " - " & lg(145) & ": " & retinfo2
                    Else
                        retinfo = " - " & retinfo2
                    End If
                Case -9
                    retinfo = " - <domcom.CommObject/SockObject not initialized.!>"
                Case -8
                    If DebugOn Then
                        TOutCounter += 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    ' Up to 3 resends after a MAX_TIMEOUT1 pause, except for underscore commands
                    ' and "G8°" on MDT; dialogRetry2 is shared with the -7 case.
                    If Not UnderscoreCmd Then
                        If Not IsMDT OrElse cmd2 <> "G8°" Then
                            dialogRetry2 += 1
                            If dialogRetry2 <= 3 AndAlso Not DC_CancelRequest Then
                                pause(MAX_TIMEOUT1)
                                Continue Do
                            End If
                        End If
                    End If
                    retinfo = " - " & lg(43)
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & "(" & retinfo2 & ")"
                    End If
                Case -7
                    ' Up to 3 resends with data request and PLen; ResendFlag later chooses the
                    ' message text.
                    dialogRetry2 += 1
                    If dialogRetry2 <= 3 Then
                        DataRequestFlag = True
                        PLen = True
                        ResendFlag = True
                        Continue Do
                    End If
                    retinfo = " - " & lg(47)
                Case -6     'RC_HOST_UNKNOWN
                    If IsIP Then
                        retinfo = " - " & using2S(lg(44), xdev.IP_Adresse, xdev.Port)
                    Else
                        retinfo = " - " & using1I(lg(45), xcomm1.CommPort)
                    End If
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & retinfo2
                    End If
                Case -5     'RC_TIMEOUT
                    If DebugOn Then
                        TOutCounter += 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                        ' Only with DebugOn does a timed-out "Q" drop its 2000 timeout back to
                        ' MAX_TIMEOUT2.
                        If (cmd2 = "Q") AndAlso (cLen = 2000) Then
                            cLen = MAX_TIMEOUT2
                        End If
                    End If
                    If Not UnderscoreCmd Then
                        If Not IsMDT OrElse cmd2 <> "G8°" Then
                            If Not IsUdp5 OrElse Not SharedKeyFailed Then
                                ' On the first UDP5 timeout the cached key is forgotten and set
                                ' again; if that fails, the next pass returns -5 without sending
                                ' and no further retry is made.
                                If IsUdp5 AndAlso dialogRetry1 = 0 Then
                                    PRO_SetSharedKey_ClearLast()
                                    If Not PRO_SetSharedKey(cmd2, xdev, False, False, False) Then
                                        SharedKeyFailed = True
                                    End If
                                End If
                                dialogRetry1 += 1
                                ' Up to MaxDialogRetry resends after 200 ms, unless a cancel was
                                ' requested.
                                If dialogRetry1 <= MaxDialogRetry AndAlso Not DC_CancelRequest Then
                                    pause(200)
                                    Continue Do
                                End If
                            End If
                        End If
                    End If
                    If ResendFlag Then
                        retinfo = " - " & lg(46)
                    Else
                        retinfo = " - " & lg(47)
                    End If
                Case -4
                    ' -4 counts as an answer: a busy count is cleared as for 0, and no message is
                    ' set.
                    If xdev.BusyStatus > 0 AndAlso (PLen Or (DataRequest = 2)) Then
                        xdev.BusyStatus = 0
                    End If
                Case -3     'RC_ECHO_ERR
                    If DebugOn Then
                        TOutCounter += 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    EchoRetry += 1
                    ' Up to 3 resends without data request after a MAX_TIMEOUT1 pause.
                    If EchoRetry <= 3 AndAlso Not DC_CancelRequest Then
                        DataRequestFlag = False
                        PLen = False
                        ResendFlag = True
                        pause(MAX_TIMEOUT1)
                        Continue Do
                    End If
                    retinfo = " - " & lg(48)
                    If DebugOn Then
                        If retinfo2 <> "" Then
                            retinfo &= vbNewLine & vbTab & "(" & retinfo2 & ")"
                        End If
                    Else
                        xCmd = using1S(lg(49), cmd2)
                        retinfo &= " (" & xCmd & ")"
                    End If
                Case -2     'RC_NO_ANSWER_TIMEOUT
                    If DebugOn Then
                        TOutCounter += 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    TimeoutRetry += 1
                    ' Up to RetryCnt resends, dropping the data request; once they are used up, a
                    ' "[0]" reply allows up to 3 more rounds with data request, each restarting
                    ' TimeoutRetry.
                    If TimeoutRetry <= RetryCnt AndAlso Not DC_CancelRequest Then
                        If Not DC_CancelRequest Then
                            If DataRequestFlag Then
                                DataRequestFlag = False
                                PLen = False
                            End If
                            pause(200)
                            Continue Do
                        End If
                    Else
                        If (cmd2 <> "R") AndAlso (retinfo2 = "[0]") Then
                            PLen_Failed += 1
                            If PLen_Failed <= 3 AndAlso Not DC_CancelRequest Then
                                DataRequestFlag = True
                                PLen = True
                                TimeoutRetry = 0
                                pause(200)
                                Continue Do
                            End If
                        End If
                        If ResendFlag Then
                            retinfo = " - " & lg(50)
                        ElseIf cmd2 = "R" Then
                            retinfo = " - " & lg(51)
                        Else
                            retinfo = " - " & lg(52)
                        End If
                        If DebugOn AndAlso retinfo2 <> "" Then
                            retinfo &= vbNewLine & vbTab & "(" & retinfo2 & ")"
                        End If
                    End If
                Case -1     'RC_NO_COMM_OBJ
                    retinfo = " - " & using1S(lg(53), cmd2)
                    If DebugOn AndAlso retinfo2 <> "" Then
                        retinfo &= vbNewLine & vbTab & "(" & retinfo2 & ")"
                    End If
                Case 0      'RC_OK
                    If xdev.BusyStatus > 0 AndAlso (PLen Or (DataRequest = 2)) Then
                        xdev.BusyStatus = 0
                    End If
                Case 1      'RC_BUSY
                    If DebugOn Then
                        BusyCounter += 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    ' "H" waits 2 s and sends a "T" status query, and only a -4 answer to it ends
                    ' the busy state; "M" does not wait.
                    Select Case cmd2
                        Case "H"    'Tuer öffnen/schliessen
                            pause(2000)
                            If DebugOn Then
                                xCmd = "Send_Command( " & xdev.DeviceTyp2.Value & ", " & xdev.DeviceSNr.Value & _
                                        ", T, 0, 1, 1, " & Math.Abs(CInt(IsIP)) & " )"
                                Stoppuhr(1)
                            End If
                            Dim TestB As Integer = domcom.Send_Command(valHexStrB(xdev.DeviceTyp2.Value), _
                                    valHexStrI(xdev.DeviceSNr.Value), "T", 0, _
                                    MAX_TIMEOUT1, cLen, cTimeout3, True, True, False, IsIP, False, retinfo2)
                            If DebugOn Then
                                xCmd = xCmd & vbTab & " - rc: " & ReturnCode
                                onlineF.AddToText(xCmd & vbTab & " - " & Stoppuhr(2) & " mSek.", 5, True, False)
                            End If
                            If TestB = -4 Then
                                ReturnCode = -4
                                BusyWait = False
                            Else
                                BusyWait = True
                            End If
                        Case "M"
                            BusyWait = False
                        ' Outside modem programming these only raise BusyStatus, so they are
                        ' reported only after MAX_BUSY_STATUS busy answers in a row across dialogs
                        ' (0 or -4 clears the count).
                        Case "Q", "V", "W"
                            If ModemProgIsActive Then
                                BusyWait = True
                            Else
                                BusyWait = False
                                xdev.BusyStatus += 1
                            End If
                        Case Else
                            BusyWait = True
                    End Select

                    ' Other commands wait MAX_WAITDATA and resend, switching to data request, up
                    ' to MAX_STATUS1_RETRY times; then BusyStatus is set to the limit so the
                    ' report below follows.
                    If BusyWait Then
                        pause(MAX_WAITDATA)
                        BusyLoops += 1
                        If BusyLoops <= MAX_STATUS1_RETRY Then
                            If cmd2 = "R" Then
                                Continue Do
                            End If
                            If DataRequestFlag Then
                                Continue Do
                            End If
                            DataRequestFlag = True
                            PLen = True
                            Continue Do
                        End If
                        xdev.BusyStatus = MAX_BUSY_STATUS
                    End If

                    ' Below the limit rc 1 sets no message, and the dialog goes on to the reply
                    ' handling.
                    If xdev.BusyStatus >= MAX_BUSY_STATUS Then
                        xdev.BusyStatus = 0
                        Select Case xdev.DeviceTyp1.Value
                            Case "11"
                                retinfo = " - " & lg(157)
                                xCmd = lg(158)
                                retinfo &= " (" & xCmd & ")"
                            Case Else
                                retinfo = " - " & lg(54)
                                xCmd = using1S(lg(49), cmd2)
                                retinfo &= " (" & xCmd & ")"
                        End Select
                        ' The busy history entry 257 is written once; BusyPending keeps it from
                        ' repeating until the device answers again.
                        If Not xdev.BusyPending Then
                            Write_HistoryX(xdev, 257, "null", 0, True, True, "")
                            xdev.BusyPending = True
                        End If
                    End If
                Case 2
                    Select Case cmd2
                        ' "E" becomes 0 but still sets a message, so the dialog ends as failed;
                        ' "V8" becomes 0 with ten "F" as reply; "X8" and "G" become -4.
                        Case "E"
                            ReturnCode = 0
                            retinfo = " - " & lg(55)
                        Case "V8"
                            ReturnCode = 0
                            retinfo2 = StringS(UCase("f"), 10)
                        Case "X8"
                            ReturnCode = -4
                        Case "G"
                            ReturnCode = -4
                        Case Else
                            retinfo = " - " & lg(56)
                            xCmd = using1S(lg(49), cmd2)
                            retinfo &= " (" & xCmd & ")"
                    End Select
                Case 5
                    ReturnCode = 0
                Case 8
                    pause(MAX_TIMEOUT1)
                    ReturnCode = 0
                Case 20
                    ' Access denied is retried after 100 ms until MaxDialogRetry is exceeded.
                    dialogRetry1 += 1
                    If dialogRetry1 > MaxDialogRetry Then
                        retinfo = " - Read/Write access denied.!"
                    Else
                        pause(100)
                        Continue Do
                    End If
                Case Else   'Unknown
                    retinfo = " - Unknown ReturnCode: " & ReturnCode & " received from Send_Data_Request()."
            End Select  'End of: Select Case ReturnCode

            Exit Do
        Loop

        ' With a message the dialog failed and is logged; only "D" with 2 and "G8°" with -5 still
        ' return True.
        If retinfo <> "" Then
            If RC_TcpComm AndAlso Not IsIP AndAlso xcomm1.PortOpen Then
                xcomm1.PortOpen = False
            End If
            If UnderscoreCmd Then
                xCmd = xdev.DeviceDesc
            Else
                xCmd = LeserNameX50(xdev)
            End If
            onlineF.AddToText(xCmd & retinfo, 13, False, False)
            If (cmd2 = "D") And (ReturnCode = 2) Then
                Send_DomComX = True
            End If
            If (cmd2 = "G8°") And (ReturnCode = -5) Then
                Send_DomComX = True
            End If
        ElseIf DataRequestFlag AndAlso Not PLen Then
            If (cmd2 = ">") AndAlso (IsIP And Not (xdev.IsUdp2Device Or xdev.IsUdp3Device)) Then
                SOCKET1.CloseLastSocket()
            End If
            Send_DomComX = True
        ElseIf UnderscoreCmd Then
            retinfo = retinfo2
            If ReturnCode = 0 Then
                Send_DomComX = True
            Else
                If ReturnCode = -4 Then
                    If InStr(1, retinfo, "Error message: <", CompareMethod.Text) = 1 Then
                        If DebugOn Then
                            onlineF.AddToText(xdev.DeviceDesc & " - " & retinfo, 5, True, False)
                        End If
                    Else
                        onlineF.AddToText(xdev.DeviceDesc & " - " & retinfo, 13, False, False)
                    End If
                End If
                xdev.OnlineStatus = ReturnCode
                Send_DomComX = False
            End If
        ElseIf IsMDT Then
            retinfo = retinfo2
            Send_DomComX = True
        ElseIf IsUdp5 Then
            retinfo = retinfo2
            Send_DomComX = True
        Else
            If DD = "9" Then
                If (cmd2 = "R") OrElse (cmd2 = "R²") Then
                    ' Returns the hex of reply characters 3-4 for the TCP2 form of "R".
                    retinfo = StringToHex(Mid$(retinfo2, 3, 2))
                    Send_DomComX = True
                    GoTo EndFunc_Send_DomComX
                End If
            End If

            ' Commands that stop at EndFunc return False because the result was never set; only
            ' the paths reaching the final assignment return True.
            Select Case cmd2
                Case "9", "&", "%"
                    retinfo = retinfo2
                Case "B", "C", "Q8", "S8X"
                    retinfo = retinfo2
                Case "M"
                    If IsAC34 Or IsAC36 Then
                        retinfo = retinfo2
                    Else
                        retinfo = "STATUS 1"
                    End If
                Case "R", "R²"  'Reading Mifare Card
                    If (xdev.DeviceTyp2.Value = "15") Or IsAC32 Or IsAC34 Or IsAC36 Then
                        ' Type 15 and the AC families return reply characters 1-2 and 9-10; type
                        ' 17 the first 4.
                        retinfo = Mid$(retinfo2, 1, 2) & Mid$(retinfo2, 9, 2)
                    ElseIf xdev.DeviceTyp2.Value = "17" Then
                        retinfo = Mid$(retinfo2, 1, 4)
                    Else
                        retinfo = retinfo2
                    End If
                Case "Q"
                    retinfo = retinfo2
                    If Not ((ReturnCode = 0) Or (ReturnCode = 1)) Then
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "E"      'Read DomCom-Version
                    ' A 43-character reply starting with a digit 0-6 and a space gets that digit
                    ' replaced by the wtag entry of the same number.
                    If Len(retinfo2) = 43 Then
                        Select Case Mid$(retinfo2, 1, 2)
                            Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
                                num = valI(Mid$(retinfo2, 1, 1))
                                retinfo = wtag(num) & " " & Mid$(retinfo2, 3)
                            Case Else
                                retinfo = retinfo2
                        End Select
                    Else
                        retinfo = retinfo2
                    End If
                ' For these commands only -4 returns True; any other code returns the reply with
                ' False.
                Case "D", "K", "P8"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                    If IsTCM2 Then
                        pause(MAX_TIMEOUT1)
                    End If
                Case "F", "G", "H"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "L", "S1", "S2", "F8", "G8"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                ' "V"/"W" and "T" return True for 0 and -4; other codes return the reply with
                ' False.
                Case "V", "W"
                    If ReturnCode <> -4 Then
                        If ReturnCode = 0 Then
                            retinfo = retinfo2
                        Else
                            retinfo = retinfo2
                            GoTo EndFunc_Send_DomComX
                        End If
                    End If
                ' "I"/"J" only succeed with 0.
                Case "I", "J"
                    If ReturnCode = 0 Then
                        retinfo = retinfo2
                    Else
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "T"
                    If ReturnCode <> -4 Then
                        If ReturnCode = 0 Then
                            retinfo = retinfo2
                        Else
                            retinfo = retinfo2
                            GoTo EndFunc_Send_DomComX
                        End If
                    End If
                Case "0"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "V8"
                    retinfo = retinfo2
                    If ReturnCode <> 0 Then
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "U8", "T8", "X8"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "J8³", "M8³", "0³", "3³"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "O8³", "E8³", "G8³"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "B8³", "A8³", "C8³"
                    If ReturnCode <> -4 Then
                        retinfo = retinfo2
                        GoTo EndFunc_Send_DomComX
                    End If
                Case "4³"
                    retinfo = retinfo2
                    If Not ((ReturnCode = 0) OrElse (ReturnCode = -4)) Then
                        GoTo EndFunc_Send_DomComX
                    End If
                Case Else
                    retinfo = retinfo2
                    GoTo EndFunc_Send_DomComX
            End Select
            Send_DomComX = True
        End If
EndFunc_Send_DomComX:
    End Function

    '************************************************************************************
    '   Get param for Domcom_Send_Command from domcom-function
    '************************************************************************************
    Public Function GenCmdFromCmd2(ByVal cmd2 As String, ByRef cmdDesc As String) As Byte
        ' Maps cmd2 to one command byte: "0x41" gives 65, a second character "8" sets the high
        ' bit, "C2" gives "c", "C4*" gives 67-65+129 = 131, "IA*" gives 73-65+225 = 233; other
        ' forms keep the first character.
        Dim DtranMF As String = Mid$(cmd2, 1, 1)
        Dim MF_Cmd As Byte
        Dim idx As Integer

        If (cmd2.Length = 4) AndAlso (Mid$(cmd2, 1, 2) = "0x") Then
            DtranMF = Chr(valHexStrI(Mid$(cmd2, 3)))
        ElseIf cmd2.Length >= 2 Then
            If Mid$(cmd2, 2, 1) = "8" Then
                DtranMF = Chr(Asc(DtranMF) Or 128)
            Else
                Select Case Mid$(cmd2, 2, 1)
                    Case "2"
                        DtranMF = Chr(Asc(Mid$(cmd2, 1, 1)) - Asc("A") + Asc("a"))
                    Case "4"
                        DtranMF = Chr(Asc(Mid$(cmd2, 1, 1)) - Asc("A") + 129)
                    Case "6"
                        DtranMF = Chr(Asc(Mid$(cmd2, 1, 1)) - Asc("A") + 161)
                    Case "A"
                        DtranMF = Chr(Asc(Mid$(cmd2, 1, 1)) - Asc("A") + 225)
                End Select
            End If
        End If
        MF_Cmd = CByte(Asc(DtranMF) And &HFF)

        idx = Asc(DtranMF)
        ' Rows never loaded hold Nothing, which VB string comparison treats as equal to "", so
        ' they get the placeholder.
        If DlgMF(idx, 2) <> "" Then
            Dim dataBuf() As Byte = Nothing
            Dim dataAdr As Byte
            Dim dataStr As String
            ' dataAdr is the byte count of domcom5e's pending data; that many bytes are read and
            ' shown as hex.
            domcom5e.Get_DataAddr(dataAdr, 0)
            If dataAdr > 0 Then
                ReDim dataBuf(dataAdr - 1)
                domcom5e.Get_DataHexBuf(CInt(dataAdr), dataBuf)
                dataStr = "Data: " & ByteArrayToHexAscii(dataBuf, True)
            Else
                dataStr = "<No data>"
            End If
            cmdDesc = "Command: " & cmd2 & _
                    " ( " & DlgMF(idx, 1) & " / " & DlgMF(idx, 2) & " / " & dataStr & " )"
        Else
            cmdDesc = "<No command description available>"
        End If
        Return MF_Cmd
    End Function

    ''' <summary>
    ''' Sends one UDP5 command through domcom5e and returns its code; "C4*", "K2*"/"U*"/"G6*" and
    ''' "IA*" get at least 1600, 1200 and 2600 as timeout.
    ''' </summary>
    Private Function Send_DomCom5(ByVal dTypB As Byte, ByVal dSNrI As Integer, _
            ByVal cmd2 As String, ByVal BlockNr As Integer, _
                ByVal timeout2 As Integer, ByRef xdata As String) As Integer
        Dim MF_Cmd As Byte
        Dim cmd1 As String
        Dim MultipleReadWaitUsed As Boolean
        xdata = ""
        cmd1 = ""

        MF_Cmd = GenCmdFromCmd2(cmd2, cmd1)

        Select Case cmd2
            Case "C4*"
                timeout2 = MaxI(timeout2, 1600)
            Case "K2*", "U*", "G6*"
                timeout2 = MaxI(timeout2, 1200)
            Case "IA*"
                timeout2 = MaxI(timeout2, 2600)
        End Select

        MultipleReadWaitUsed = False
        Return domcom5e.Send_Command(dTypB, dSNrI, MF_Cmd, cmd2, _
                timeout2, MultipleReadWaitUsed, True, False, False, xdata)
    End Function

    ''' <summary>
    ''' A second type of two spaces trims to "", so PRO_SetSharedKey only clears its cached device
    ''' and the next call sets the key again.
    ''' </summary>
    Public Sub PRO_SetSharedKey_ClearLast()
        Dim xdev As DeviceType
        xdev.Initialize()
        xdev.DeviceTyp2.Value = "  "
        PRO_SetSharedKey("", xdev, False, False, False)
        xdev = Nothing
    End Sub

    ''' <summary>
    ''' Sets the encrypted or default service for a UDP5 device; the last device with a key set is
    ''' cached so repeated dialogs skip the lookup and the alive request.
    ''' </summary>
    Public Function PRO_SetSharedKey(ByVal cmd2 As String, ByRef xdev As DeviceType, _
            Optional ByVal CheckForLastDevice As Boolean = False, _
            Optional ByVal SetLastDevice As Boolean = False, _
            Optional ByVal SetDeviceAnyway As Boolean = False) As Boolean
        Static LastDevTyp As String = ""
        Static LastDevSNr As String = ""
        Dim whereClause, collist, keyData As String
        Dim DbError, useAes As Boolean
        Dim devTyp1 As String = xdev.DeviceTyp1.Value
        Dim devTyp2 As String = xdev.DeviceTyp2.Value
        Dim devSNr As String = xdev.DeviceSNr.Value

        ' An empty type clears the cache and counts as success.
        If Trim(devTyp1) = "" OrElse Trim(devTyp2) = "" Then
            LastDevTyp = ""
            LastDevSNr = ""
            Return True
        End If
        If devTyp2 = LastDevTyp AndAlso devSNr = LastDevSNr Then
            If CheckForLastDevice Then
                Return True
            End If
            If Not SetDeviceAnyway Then
                ' For these types a cached key is kept with no time limit; for others it is reused
                ' only within 2500 ticks of the last use, which restarts the timer.
                If devTyp2 = "26" OrElse devTyp2 = "2E" OrElse devTyp2 = "2F" OrElse devTyp2 = "62" Then
                    Return True
                End If
                If StopTimerMF(2) < 2500 Then
                    StopTimerMF(1)
                    Return True
                End If
            End If
        End If
        ' In check mode a device that is not the cached one returns False without changing
        ' anything.
        If CheckForLastDevice Then
            Return False
        End If
        whereClause = using2S("where DeviceTyp=# and DeviceSerienNr=#", _
                AddHk(WSQLLINE.CheckSql(devTyp1)), AddHk(WSQLLINE.CheckSql(devSNr)))
        collist = "DX_C1"
        keyData = Get_Field("quadalin.Devices", collist, whereClause, DbError)
        ' A DB error raises error 10000; called from Send_DomCom, its error handler logs it.
        If DbError Then
            Err.Raise(10000, , "Database error")
        End If
        ' Without an 88-character key the default service is set and the cache cleared, so every
        ' call reads the key again.
        If keyData.Length <> 88 Then
            MIFARE1.Set_DefaultService(devTyp2, devSNr)
            LastDevTyp = ""
            LastDevSNr = ""
        Else
            useAes = True
            ' The first 24 characters are the alive key; the remaining 64 go to
            ' Set_CryptedService.
            Dim aliveKey As String = Mid$(keyData, 1, 24)
            Dim keyRest As String
            Dim useNonce As Boolean
            Dim pktCnt As Integer
            If Not SetLastDevice AndAlso Not SetDeviceAnyway Then
                ' Two alive requests, MAX_TIMEOUT1 apart; if both fail, the cache is cleared and
                ' False returned. Both SetLastDevice and SetDeviceAnyway skip them.
                For retry As Integer = 1 To 2
                    If MIFARE1.Get_AliveRequest(cmd2, CStr(ANLAGEN_NR), xdev, True, aliveKey, useAes) Then
                        Exit For
                    End If
                    If retry = 2 Then
                        LastDevTyp = ""
                        LastDevSNr = ""
                        Return False
                    End If
                    pause(MAX_TIMEOUT1)
                Next
            End If
            StopTimerMF(1)
            keyRest = Mid$(keyData, 25)
            ' Forced setting takes nonce use and packet counter from domcom5e; otherwise they come
            ' from the broadcast data.
            If SetDeviceAnyway Then
                useNonce = True
                pktCnt = domcom5e.RTI_PacketCounter
            Else
                useNonce = (xBroadcastData._10_NONCE = 1)
                pktCnt = xBroadcastData._06_CNT_SM_DL
            End If
            MIFARE1.Set_CryptedService(devTyp2, devSNr, keyRest, useNonce, pktCnt)
            LastDevTyp = devTyp2
            LastDevSNr = devSNr
            Return True
        End If
    End Function

    ''' <summary>
    ''' Action 1 stores the tick count; any other action returns the ticks since then, or the
    ''' current tick count if the count went backwards.
    ''' </summary>
    Private Function StopTimerMF(ByVal action As Integer) As Integer
        Static tTimerD As Integer
        If action = 1 Then
            tTimerD = Get_TickCount()
        Else
            'Stop Timer:
            Dim tt2 As Integer = Get_TickCount()
            Dim tt3 As Integer = tt2 - tTimerD
            If tt3 < 0 Then     'Timer has collapsed
                tt3 = tt2
            End If
            StopTimerMF = tt3
        End If
    End Function

    '===========================================================================================
    '   Prepare and prog modem devices
    '===========================================================================================
    Public Function Prepare_Modem(ByRef xModem As ModemType, _
             ByVal ModemNr As Integer, ByVal InitComm As Boolean) As Boolean
        ' Reads the modem's VDevices row into xModem; with InitComm and no IP the serial port is
        ' switched to the modem. Returns False when the read fails or finds no row.
        Dim table, collist, whereClause, orderby As String
        Dim valList(,) As String
        Dim i, uBnd, rowCount As Integer
        Dim Flag, Flag2 As Boolean
        table = "quadalin.VDevices"
        collist = "DeviceTyp,DT_Beschreibung,DeviceSerienNr,TCP_HostAdresse,TCP_HostPort,Beschreibung," & _
                "DX_C1,DX_C2,Sp_EreigLogs,SP_Ereignis,MandantNr"
        whereClause = "where DeviceNr=" & ModemNr
        orderby = ""
        uBnd = 11
        i = 1
        ReDim valList(i, uBnd)
        If ReadXRowsXFields(table, collist, whereClause, orderby, uBnd, i, valList, 0, Flag, rowCount, Flag2, 0) = False Then
            valList = Nothing
            Exit Function
        End If
        If rowCount = 0 Then
            'No records found
            valList = Nothing
            Exit Function
        End If
        With xModem
            .DeviceNr = ModemNr
            .DeviceTyp = valList(1, 1)
            .DT_Desc = valList(1, 2)
            .DeviceDesc = valList(1, 6)
            .DeviceSNumber = valList(1, 3)
            .xIP = valList(1, 4)
            .xPort = valList(1, 5)
            ' DX_C1 holds the dial prefix (lowercased) and DX_C2 the number; domcom dials prefix,
            ' space, number.
            .DialPrefix = LCase(valList(1, 7))
            .DialNumber = valList(1, 8)
            .DialDays.Value = valList(1, 9)
            .DialTimes.Value = valList(1, 10)
            .MandantNr = CInt(valList(1, 11))
        End With
        domcom.DialNumber = xModem.DialPrefix & " " & xModem.DialNumber
        valList = Nothing
        If InitComm = False Then
            Prepare_Modem = True
        Else
            If xModem.xIP = "" Then
                'Modem is controlled by the serial port
                If xcomm1.PortOpen Then
                    xcomm1.PortOpen = False
                End If
                ' The port and xxCOM(2) are saved so Redo_Comm can restore them; xxCOM(3) becomes
                ' the active port with RTS/CTS at 9600,n,8,1.
                xModem.xCOM1 = xcomm1.CommPort
                xModem.xCOM2 = xxCOM(2)
                xxCOM(2) = xxCOM(3)
                xcomm1.CommPort = xxCOM(2)
                xcomm1.Settings = "9600,n,8,1"
                xcomm1.Handshaking = skwcomm4.xcomm.HandshakeEnum.RtsCts
                xModem.RedoComm = True
            End If
            Prepare_Modem = True
        End If
    End Function

    ''' <summary>
    ''' Restores the port and xxCOM(2) saved by Prepare_Modem, but sets fixed settings 9600,e,8,1
    ''' without handshake instead of saved ones.
    ''' </summary>
    Public Sub Redo_Comm(ByRef xModem As ModemType)
        If xModem.RedoComm Then
            With xcomm1
                If .PortOpen Then
                    .PortOpen = False
                End If
                xxCOM(2) = xModem.xCOM2
                .Handshaking = skwcomm4.xcomm.HandshakeEnum.None 'Standard
                .CommPort = xModem.xCOM1
                .Settings = "9600,e,8,1"
            End With
        End If
    End Sub

    ''' <summary>
    ''' Turns CR and LF into spaces, then cuts at most two trailing spaces; e.g. "OK" &amp; vbCrLf
    ''' becomes "OK".
    ''' </summary>
    Private Function SetCrlfToSpace(ByVal s As String) As String
        Dim s2, s1 As String
        Dim i, ll As Integer
        s2 = ""
        ll = Len(s)
        For i = 1 To ll
            s1 = Mid$(s, i, 1)
            If s1 = ControlChars.Lf OrElse s1 = ControlChars.Cr Then
                s2 &= " "
            Else
                s2 &= s1
            End If
        Next
        ll = Len(s2)
        If ll > 1 AndAlso Right$(s2, 2) = "  " Then
            If ll > 2 Then
                SetCrlfToSpace = Mid$(s2, 1, ll - 2)
            Else
                SetCrlfToSpace = ""
            End If
        ElseIf ll > 0 AndAlso Right$(s2, 1) = " " Then
            If ll > 1 Then
                SetCrlfToSpace = Mid$(s2, 1, ll - 1)
            Else
                SetCrlfToSpace = ""
            End If
        Else
            SetCrlfToSpace = s2
        End If
    End Function

    ''' <summary>
    ''' Indents every line of a modem reply after the first by a tab, then removes a leading
    ''' CRLF+tab and one trailing CRLF or CR; vbCrLf &amp; "OK" &amp; vbCrLf becomes "OK".
    ''' </summary>
    Private Function CheckModemStr(ByVal s As String) As String
        Dim s1, s2 As String
        Dim i, ll As Integer
        s2 = ""
        ll = Len(s)
        For i = 1 To ll
            s1 = Mid$(s, i, 1)
            s2 &= s1
            If s1 = ControlChars.Lf AndAlso i < ll Then
                s2 &= ControlChars.Tab
            End If
        Next
        ll = Len(s2)
        If ll > 2 AndAlso Mid$(s2, 1, 2) = vbNewLine AndAlso Mid$(s2, 3, 1) = ControlChars.Tab Then
            s2 = Mid$(s2, 4)
        End If
        ll = Len(s2)
        If ll > 1 AndAlso Right$(s2, 2) = vbNewLine Then
            If ll > 2 Then
                CheckModemStr = Mid$(s2, 1, ll - 2)
            Else
                CheckModemStr = ""
            End If
        ElseIf ll > 0 AndAlso Right$(s2, 1) = ControlChars.Cr Then
            If ll > 1 Then
                CheckModemStr = Mid$(s2, 1, ll - 1)
            Else
                CheckModemStr = ""
            End If
        Else
            CheckModemStr = s2
        End If
    End Function

    ''' <summary>
    ''' Replaces xDevice with the devices assigned to the modem in Device_Zuordnung, each using the
    ''' modem's IP and port; Prog_ModemDevices saves and restores the previous array.
    ''' </summary>
    Private Function Read_ModemDevices(ByRef xModem As ModemType) As Boolean
        Dim table, collist, whereClause, orderby, msg As String
        Dim RowA(,) As String
        Dim str1 As String
        Dim i, uBnd, tt, rowCount As Integer
        Dim Flag, Flag2, DbError, ChangeErr As Boolean

        ActiveDevices = 0
        onlineF.stb2.Items(0).Text = ""
        onlineF.AddToText(lg(92), 9, False, False) 'Read modems
        table = "quadalin.VDevices"
        collist = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,ZE_Buchung," & _
                "SP_EreigLogs,SP_Ereignis,Max_Transponder,MandantNr,FTagKalenderNr,DX_I4,DX_C1"
        whereClause = "where DeviceNr in " & _
                    "(select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & _
                    xModem.DeviceNr & ")"
        orderby = "order by DeviceNr"
        tt = MAX_LESER
        uBnd = 14
        ReDim RowA(tt, uBnd)
        If ReadXRowsXFields(table, collist, whereClause, orderby, _
                uBnd, tt, RowA, IGNORE_ROWNOTFOUND, Flag, rowCount, Flag2, 0) = False Then
            RowA = Nothing
            Exit Function
        End If
        If rowCount > 0 Then  'records were read
            ReDim xDevice(rowCount)                'Allocate record 1 to #
            For i = 1 To rowCount  'Write result into xDevice-Array
                xDevice(i).Initialize()
                xDevice(i).AddOnInfo = valI(RowA(i, 13))
                xDevice(i).FTagKalenderNr = valI(RowA(i, 12))
                xDevice(i).DeviceNr = valI(RowA(i, 1))
                xDevice(i).DeviceTyp1.Value = str0S(RowA(i, 2), 2)
                xDevice(i).DeviceTypDesc = RowA(i, 3)
                xDevice(i).DeviceSNr.Value = str0S(RowA(i, 4), 8)
                xDevice(i).LeserNr = RowA(i, 5)
                xDevice(i).IP_Adresse = xModem.xIP
                xDevice(i).Port = xModem.xPort
                xDevice(i).DeviceDesc = RowA(i, 6)
                xDevice(i).ZE_Buchung = valI(RowA(i, 7))
                String1ToArray(RowA(i, 8), xDevice(i).SP_EreigLogs, 15)
                String1ToArray(RowA(i, 9), xDevice(i).SP_Ereignis, 255)
                xDevice(i).Max_Transponder = valI(RowA(i, 10))
                xDevice(i).DeviceMndt = valI(RowA(i, 11))
                xDevice(i).EpromType = ""
                Select Case xDevice(i).DeviceTyp1.Value
                    Case "12", "15", "32", "34"
                        xDevice(i).SPS_ConfigNr = _
                            SPS.Get_SPS_ConfigNr(xDevice(i).DeviceTyp1.Value, xDevice(i).DeviceNr, DbError)
                        If DbError Then
                            RowA = Nothing
                            Exit Function
                        End If
                    Case "18"
                        xDevice(i).EpromType = RowA(i, 14)
                End Select
                'Assume offline Status:
                xDevice(i).OfflineStatus = 1
                ' Every device starts with OnlineStatus -1 and an empty DeviceVersion, so queued
                ' failed commands are not repeated until the version has been read.
                xDevice(i).CheckForMsg = 0
                xDevice(i).OnlineStatus = -1
                xDevice(i).RepeatCmdCnt = 0
                xDevice(i).TuerStatus = ""
                xDevice(i).DeviceVersion = ""
                ' The door states are committed once after the loop, with a rollback if the commit
                ' fails; a failing update stops the loop and makes the function return False.
                If Set_TuerStat(xDevice(i).DeviceNr, "''", False) = True Then
                    ChangeErr = True
                Else
                    DbError = True
                    Exit For
                End If
            Next
            If ChangeErr = True Then
                If Commit() = False Then Rollback()
            End If
        Else
            ' Without rows one empty slot is allocated and ActiveDevices becomes 0.
            ReDim xDevice(1)
        End If
        RowA = Nothing

        ActiveDevices = rowCount

        msg = using2I(lg(12), ActiveDevices, ActiveDevices) '"# device(s) will be checked."
        onlineF.stb2.Items(0).Text = msg
        onlineF.AddToText(vbTab & msg, 0, False, False)
        For i = 1 To ActiveDevices
            str1 = LeserNameX(xDevice(i))
            onlineF.AddToText(vbTab & str1, 0, False, False)
        Next

        If DbError = False Then Read_ModemDevices = True
    End Function

    ''' <summary>
    ''' True when some device still has OnlineStatus -1 and CancelProgram is False; with no devices
    ''' the result is False.
    ''' </summary>
    Private Function Check_Ok_Devices() As Boolean
        Dim i As Integer
        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -1 Then
                Check_Ok_Devices = (CancelProgram = False)
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' A 10-character reply holds two little-endian 16-bit hex pointers; e.g. read "1000" is 16 and
    ''' write "3000" is 48, giving 32 new bytes. A read 27990 and write 10 give 28000 + 10 - 27990 =
    ''' 20.
    ''' </summary>
    Private Function FormatButEventPtr(ByVal xdata As String) As String
        Dim Rdptr, Wrptr, lenNewData As Integer
        Dim w1 As String
        ' Other lengths are shown as text when plain ASCII, otherwise as hex.
        If Len(xdata) <> 10 Then
            If IsAsciiString(xdata) Then
                FormatButEventPtr = xdata
            Else
                FormatButEventPtr = StringToHex(xdata)
            End If
        Else
            Rdptr = valHexStrI(Mid$(xdata, 3, 2) & Mid$(xdata, 1, 2))
            Wrptr = valHexStrI(Mid$(xdata, 7, 2) & Mid$(xdata, 5, 2))
            If Rdptr = Wrptr Then
                lenNewData = 0
            ElseIf Rdptr < Wrptr Then
                lenNewData = Wrptr - Rdptr
            Else
                lenNewData = 28000 + Wrptr - Rdptr
            End If
            w1 = "R=" & Rdptr & " W=" & Wrptr
            If lenNewData <> 0 Then
                w1 = w1 & " #=" & lenNewData & "\8"
            End If
            FormatButEventPtr = Format2(xdata, w1)
        End If
    End Function

    ''' <summary>
    ''' Runs the whole modem programming sequence on the modem's devices; the earlier xDevice array
    ''' and ActiveDevices are restored on every exit path.
    ''' </summary>
    Private Function Prog_ModemDevices(ByRef xModem As ModemType) As Boolean
        Dim xDevice_bak() As DeviceType
        Dim t As String
        Dim i, ActiveDevices_bak As Integer
        Dim ProgDeviceX_Created As Boolean
        t = onlineF.stb2.Items(0).Text

        ActiveDevices_bak = ActiveDevices
        ReDim xDevice_bak(ActiveDevices_bak)
        For i = 1 To ActiveDevices_bak
            xDevice_bak(i).Initialize()
            xDevice_bak(i) = xDevice(i)
        Next
        If Read_ModemDevices(xModem) = False Then GoTo Prog_End
        If ActiveDevices = 0 Then
            onlineF.AddToText(lg(139), 12, False, False) 'Read devices failed
            GoTo Prog_End
        End If
        If CancelProgram Then GoTo Prog_End

        ModemProgIsActive = True
        ReDim ProgFailed(ActiveDevices)
        ' A second status command is sent only to a device still at OnlineStatus -1 with no door
        ' status.
        For i = 1 To ActiveDevices
            'Check register-status:
            Send_Status_Command(xDevice(i))
            If xDevice(i).OnlineStatus = -1 AndAlso _
                    xDevice(i).TuerStatus = "" Then
                Send_Status_Command(xDevice(i))
            End If
        Next
        If Check_Ok_Devices() = False Then GoTo Prog_End
        ' Message checking level by type: 3 for 11-13, 2 for 14/15/16/18/32/34, none for others.
        For i = 1 To ActiveDevices
            Select Case xDevice(i).DeviceTyp1.Value
                Case "11", "12", "13"
                    xDevice(i).CheckForMsg = 3
                Case "14", "15", "16", "18", "32", "34"
                    xDevice(i).CheckForMsg = 2
                Case Else
                    xDevice(i).CheckForMsg = 0
            End Select
        Next
        Read_Events_All()
        If CancelProgram Then GoTo Prog_End
        Read_Version_All()
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Read_EpromType_All()
        If Check_Ok_Devices() = False Then GoTo Prog_End
        'Write all devices into program-array
        ReDim ProgDeviceX(ActiveDevices)
        ProgDeviceX_Created = True
        For i = 1 To ActiveDevices
            ProgDeviceX(i) = True
        Next
        Prog_Sommerzeit(-1)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Prog_Feiertage(-1)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Prog_Ferien(-1)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        ' Only zones 1-31 flagged in ZzoneDa are programmed.
        If Get_Zeitzonen_XX() Then
            For i = 1 To 31
                If ZzoneDa(i) Then Prog_Zeitzone(-1, CStr(i))
            Next
        End If
        If Check_Ok_Devices() = False Then GoTo Prog_End
        SPS.Prog_SPS_Config(-1, False)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Prog_tTyp2_Config(-1)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Delete_Stamm_All(-1)
        If Check_Ok_Devices() = False Then GoTo Prog_End
        Check_StammGueltigVon()
        Check_StammGueltigBis()
        Check_StammGueltigX()
        Insert_Stamm_All(-1)
        ' True only when the final Check_Ok_Devices passes; the step results themselves are not
        ' checked.
        If Check_Ok_Devices() Then
            Prog_ModemDevices = True
        End If

Prog_End:
        If ProgDeviceX_Created Then
            ProgDeviceX = Nothing
        End If
        ModemProgIsActive = False
        onlineF.stb2.Items(0).Text = t
        ActiveDevices = ActiveDevices_bak
        ReDim xDevice(ActiveDevices)
        For i = 1 To ActiveDevices
            xDevice(i).Initialize()
            xDevice(i) = xDevice_bak(i)
        Next
        xDevice_bak = Nothing
    End Function

    ''' <summary>
    ''' Dials a modem with "&amp;", programs its devices, stamps DX_T2 when programming succeeds and
    ''' hangs up with "%" whenever the dial worked; the serial port is restored on every path.
    ''' </summary>
    Public Function DialAndProg(ByVal ModemNr As Integer, ByVal wait8 As Boolean) As Boolean
        Dim msg, sqlStmt, table, whereClause As String
        Dim xModem As ModemType
        Dim xdev As DeviceType
        Dim commpresent As Boolean

        xModem.Initialize()
        xdev.Initialize()
        If CancelProgram Then
            Exit Function
        End If
        If Prepare_Modem(xModem, ModemNr, True) = False Then
            GoTo EndFunc
        End If
        onlineF.AddToText(using1S(lg(141), xModem.DeviceDesc) & "...", 9, False, False)
        onlineF.AddToText(vbTab & using2S(lg(137), _
                xModem.DialPrefix, xModem.DialNumber), 9, False, False)
        If wait8 Then
            'Wait 8 seconds
            domcom.WaitCancel(8000)
            If CancelProgram Then
                GoTo EndFunc
            End If
        End If
        ' A device record is built from the modem row, with both type fields set to the modem
        ' type, so the dialog code can address the modem.
        xdev.DeviceNr = ModemNr
        xdev.IP_Adresse = xModem.xIP
        xdev.Port = xModem.xPort
        xdev.DeviceTyp1.Value = xModem.DeviceTyp
        xdev.DeviceTyp2.Value = xModem.DeviceTyp
        xdev.DeviceSNr.Value = xModem.DeviceSNumber
        xdev.DeviceDesc = xModem.DeviceDesc
        msg = ""
        If Send_DomCom(xdev, "&", 0, 0, msg, False) Then
            If Not CancelProgram Then
                onlineF.AddToText(vbTab & CheckModemStr(msg), 3, False, False)
                ' Type "0B" waits 2 s after dialing; every other type waits 8 s.
                If xModem.DeviceTyp = "0B" Then
                    'Wait 2 seconds
                    domcom.WaitCancel(2000)
                Else
                    'Wait 8 seconds
                    domcom.WaitCancel(8000)
                End If

                If Not CancelProgram AndAlso Prog_ModemDevices(xModem) Then
                    table = "quadalin.Devices"
                    whereClause = "where DeviceNr=" & ModemNr
                    sqlStmt = "update " & table & " set DX_T2=now(*) " & whereClause
                    ' The update result is not checked; DialAndProg is True once programming
                    ' succeeded.
                    SQL_ExecUpdateStatement(table, "", sqlStmt, 0, commpresent, "", -1, True)
                    DialAndProg = True
                End If
            End If
            onlineF.AddToText(using1S(lg(143), xModem.DeviceDesc) & "...", 9, False, False)
            If Send_DomCom(xdev, "%", 0, 0, msg, False) Then
                onlineF.AddToText(vbTab & CheckModemStr(msg), 3, False, False)
            End If
        End If
EndFunc:
        If xModem.RedoComm Then
            Redo_Comm(xModem)
        End If
    End Function

    ''' <summary>
    ''' Queues a "PR" command for every active modem (types 0A/0B, Status 1) of this line whose
    ''' weekday flag in Sp_EreigLogs and hour flag in SP_Ereignis are both "1" now.
    ''' </summary>
    Public Sub Check_AutoDial_All()
        Dim RowA(,) As String
        Dim table, collist, whereClause, orderby As String
        Dim wkDay, hr1, i, columnCount, rowsAmount, rowCount As Integer
        Dim DbError, Flag, Flag2 As Boolean

        table = "quadalin.Devices"
        collist = "DeviceNr,Sp_EreigLogs,SP_Ereignis"
        orderby = ""
        whereClause = using2S("where LineNr=# and DeviceTyp in (#) and Status=1", CStr(xLineNr), "'0A','0B'")
        columnCount = 3
        rowsAmount = Get_Count(table, whereClause, 0, DbError)    'Find count of active modem records
        If DbError Or rowsAmount = 0 Then Exit Sub
        ReDim RowA(rowsAmount, columnCount)
        If ReadXRowsXFields(table, collist, whereClause, orderby, _
                columnCount, rowsAmount, RowA, 0, Flag, rowCount, Flag2, 0) = False Then
            RowA = Nothing
            Exit Sub
        End If

        wkDay = Weekday(Now, FirstDayOfWeek.Monday)
        ' Example: Wednesday 14:30 gives wkDay 3 and hr1 15, so character 3 and character 15 are
        ' tested.
        hr1 = CShort(Mid$(TimeString, 1, 2)) + 1   '1=00..01, 2=01..02.. 24=23..24
        For i = 1 To rowCount
            If Mid$(RowA(i, 2), wkDay, 1) = "1" AndAlso Mid$(RowA(i, 3), hr1, 1) = "1" AndAlso _
                    Not Insert_OnlineCmd("PR", xLineNr, CInt(RowA(i, 1)), 0, "0", True) Then
                RowA = Nothing
                Exit Sub
            End If
        Next
        RowA = Nothing
    End Sub

    ''' <summary>
    ''' Stopwatch on a 28-bit tick count: 1 starts, other values return elapsed ticks; e.g. start
    ''' 268435450 and now 5 give 268435456 + 5 - 268435450 = 11.
    ''' </summary>
    Public Function Stoppuhr(ByVal aktion As Integer) As Integer
        Static tt1 As Integer
        Dim tt2, tt3 As Integer
        If aktion = 1 Then
            tt1 = Get_TickCount()
            tt1 = tt1 And 268435455       '28 bit
        Else
            tt2 = Get_TickCount()
            tt2 = tt2 And 268435455       '28 bit
            If tt1 > tt2 Then
                tt3 = 268435456 + tt2 - tt1
            Else
                tt3 = tt2 - tt1
            End If
            Stoppuhr = tt3
        End If
    End Function

    ''' <summary>
    ''' Same stopwatch as Stoppuhr with its own start value, so both can time independently.
    ''' </summary>
    Public Function Stoppuhr2(ByVal aktion As Integer) As Integer
        Static tt1 As Integer
        Dim tt2, tt3 As Integer
        If aktion = 1 Then
            tt1 = Get_TickCount()
            tt1 = tt1 And 268435455       '28 bit
        Else
            tt2 = Get_TickCount()
            tt2 = tt2 And 268435455       '28 bit
            If tt1 > tt2 Then
                tt3 = 268435456 + tt2 - tt1
            Else
                tt3 = tt2 - tt1
            End If
            Stoppuhr2 = tt3
        End If
    End Function

    ''' <summary>
    ''' Mode 1 sets start and duration; mode 2 is True once the duration has passed or the tick
    ''' count went backwards, and then sets the duration to 0, so later checks stay True until it is
    ''' set again.
    ''' </summary>
    Private Function SendDoneTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static SendDoneStart As Integer
        Static SendDoneTimerX As Integer
        Dim i As Integer
        Select Case mode
            Case 1  'Set
                SendDoneStart = Get_TickCount()
                SendDoneTimerX = msec
            Case 2  'Check if timer is expired
                i = Get_TickCount()
                If SendDoneStart > i OrElse (i - SendDoneStart) >= SendDoneTimerX Then
                    SendDoneTimerX = 0
                    SendDoneTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Received-data notices from domcom5e are only logged while DebugOn is set.
    ''' </summary>
    Private Sub domcom5e_ReceivedDataInfo(ByVal RecvDataInfo As String) Handles domcom5e.ReceivedDataInfo
        If DebugOn Then
            onlineF.AddToText(RecvDataInfo, 5, True, False)
        End If
    End Sub
End Module
