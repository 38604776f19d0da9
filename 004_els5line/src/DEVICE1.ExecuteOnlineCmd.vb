' Runs one queued online command from the quadalin.OnlineCmd table for the current line (xLineNr)
' and then removes the handled rows from that queue. When a row number is given, its Datum is
' stamped first; if the row has already disappeared, the command is skipped. A two-letter code
' chooses the device, STAMM or UI action, and sets flags that decide how widely the follow-up
' delete reaches. Any callee that raises its qw error flag makes the function return False before
' the delete, so the queued row stays. Transactions end here through Commit or Rollback.
Partial Module DEVICE1


#Region "Execute_OnlineCmd"
    Public Function Execute_OnlineCmd(ByVal LfdNr As String, ByVal datum As String, ByVal kommando As String, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal CmdPara As String) As Boolean
        ' Static, so it survives between calls: set when an R1 read of a single device fails, and
        ' cleared by a later R1 for device 0 or by RD.
        Static ddlg As Boolean
        Dim tp As String = "quadalin.OnlineCmd"
        Dim qx, u As Boolean, val2 As String, msg As String, dmsg As String, stmnt As String, sqlcmd As String
        Dim qw, by_devnr, all_lines, by_cmdpara As Boolean, rm As Boolean, del_zz As Boolean
        Dim para As String, lesername As String, idx As Integer
        ' stmnt starts as the single-row filter; it stays the delete filter unless a case sets one
        ' of the scope flags checked below.
        val2 = "Datum=now(*)" : stmnt = "where LfdNr=" & LfdNr
        If LfdNr <> "" Then 'laut quadalin.OnlineCmd
            sqlcmd = using2S("update # set # ", tp, val2 & " " & stmnt)
            ' rm comes back True when no row matched, meaning another pass already consumed this
            ' entry.
            If SQL_ExecUpdateStatement(TBL_KOMMANDO, "", sqlcmd, IGNORE_ROWNOTFOUND, rm, "", -1, True) = False Then Return False
            ' Under ODBC the row-not-found flag is recomputed by counting rows with the same
            ' filter, so a count of 0 means the entry is gone.
            If USE_ODBC Then rm = Get_Count(tp, stmnt, 0, qw) = 0
            If rm Then Return True
        End If
        Select Case kommando 'alle ZZ werden nachtraeglich eingetragen->rowexists
            Case "BL" : STAMM.Blacklist_Stamm(kommando, DeviceNr, StammNr, CmdPara)
            Case "CS" : SPS.Prog_SPS_Config(DeviceNr, True) : u = True
            Case "CT" : Prog_tTyp2_Config(DeviceNr) : u = True
            Case "DS" : STAMM.Delete_Stamm(kommando, DeviceNr, StammNr, CmdPara)
            ' The single-line If covers both statements, so qw is tested only when a row number
            ' exists; qx is set in every case.
            Case "ED" : If LfdNr <> "" Then HISTORY.Get_LastEventDeleteDateAndMore(qw) : If qw Then Return False
                qx = True
            Case "FE" : Prog_Feiertage(DeviceNr) : qx = DeviceNr = 0
            Case "FN" : Prog_Ferien(DeviceNr) : qx = DeviceNr = 0
            Case "ME"
                MIFARE1.Read_Events_MF(DeviceNr, CmdPara, qw) : If qw Then Return False
                u = True
            Case "GU" : para = CmdPara : STAMM.Insert_Stamm("ZU", DeviceNr, StammNr, para)
            Case "PR" 'ACM_RDR
                ' The pending-programming arrays are only resized when nothing is waiting, so
                ' marks from earlier PR commands survive until ProgDeviceWaiting runs out.
                If ProgDeviceWaiting = 0 Then ReDim ProgGeraetDX(ActiveDevices) : ReDim ProgModemDX(ActiveDevices)
                idx = Get_DeviceIndex(DeviceNr)
                ' Index 0 means the device is not in the active list, so it is reported as not
                ' online rather than marked.
                If idx = 0 Then
                    lesername = Get_LeserName(DeviceNr)
                    dmsg = USINGX.using1S(lg(110), lesername)
                    onlineF.AddToText(dmsg, 9, False, False) : Display_NotOnline("FF", lesername)
                Else
                    lesername = LeserNameX(xDevice(idx))
                    dmsg = USINGX.using1S(lg(111), lesername)
                    onlineF.AddToText(dmsg, 9, False, False) : ProgDeviceWaiting = 3 '3 sec
                    Select Case xDevice(idx).DeviceTyp1.Value
                        ' Device types 0A and 0B are marked in the modem array; every other type
                        ' goes into the device array.
                        Case "0A", "0B" : ProgModemDX(idx) = True
                        Case Else : ProgGeraetDX(idx) = True
                    End Select
                End If
            Case "R1" : If LfdNr = "" Then qx = True : Exit Select
                If DeviceNr = 0 Then
                    ' This deferred full reread runs only when an earlier single-device R1 failed;
                    ' it also sets CheckDallevexAlive and R1_CmdDone.
                    If ddlg Then Read_Devices(0, "") : ddlg = False : CheckDallevexAlive = True : R1_CmdDone = True
                    qx = True : Exit Select
                End If
                ' Success and failure both leave every scope flag unset, so only the row given by
                ' LfdNr is deleted.
                If Read_Devices(DeviceNr, CmdPara) Then Exit Select Else ddlg = True
            Case "R2" : If LfdNr = "" Then qx = True : Exit Select
                Refresh2_Device(DeviceNr, CmdPara) : u = True
            Case "R3" : Refresh3_Device(DeviceNr) : u = True
            Case "RD"
                ' WaitingForRD is set by ZZ; an RD arriving while it is set reports completion
                ' and, through del_zz, also deletes this line's queued ZZ rows.
                If WaitingForRD Then
                    WaitingForRD = False
                    If CmdPara = "" Then
                        onlineF.AddToText(lg(167), 9, False, False)
                    Else
                        msg = lg(167) & " [" & CmdPara & "]" : onlineF.AddToText(msg, 9, False, False)
                    End If
                    del_zz = True
                End If
                ' Device 0 clears every RD row for the line, a positive number only that device's
                ' rows, and a negative number just this row.
                Read_Devices(DeviceNr, "") : ddlg = False : If DeviceNr = 0 Then qx = True : Exit Select
                If DeviceNr > 0 Then u = True
            Case "RL" : If LfdNr = "" Then qx = True : Exit Select
                Read_Lines(True, qw) : If qw Then Return False Else qx = True
            Case "SI" : If LfdNr = "" Then qx = True : Exit Select
                If DeviceNr = 0 Then
                    ' The name carries the line number and ends in a null character for the Win32
                    ' global atom table; it is added only when absent, so repeats do not stack.
                    msg = USINGX.using1I("ISRV5_#_CHECKCMD", xLineNr) & vbNullChar
                    If GlobalFindAtom(msg) = 0 Then GlobalAddAtom(msg)
                    qx = True : Exit Select
                End If
                Send_DeviceCmd(DeviceNr, "0³", "Check changed transponders") : u = True
            Case "SF"
                If LfdNr <> "" Then SOCKET1.SendRtfFile(CmdPara)
                qx = True
            Case "SZ" 'DeviceNr=0 => CmdPara=""
                ' ShutDownRF and Enable_MF_DateTime are only raised for the Prog_Sommerzeit call
                ' and reset right after it.
                ShutDownRF = True
                Enable_MF_DateTime = CmdPara = ""
                If Not Enable_MF_DateTime Then PRO_SetSharedKey_ClearLast() : DOMCOM1.domcom5e.ACM_RFNM_SharedKeyIndex = 0
                Prog_Sommerzeit(DeviceNr)
                Enable_MF_DateTime = False
                ShutDownRF = False
                If DeviceNr = 0 Then qx = True : Exit Select Else u = True
            Case "TU"
                If LfdNr = "" Then qx = True : Exit Select
                Send_DeviceCmd(DeviceNr, "M", lg(112)) : u = True 'set TimeOut
            Case "UM" '\STAMM
                If LfdNr = "" Then qx = True : Exit Select
                If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
                    PTG_ACM_RDR.Handle_UmCmd(qw)
                    If qw Then Return False
                End If
                qx = True : Exit Select
            Case "ZE" : Prog_Zeitzone(DeviceNr, CmdPara)
                ' Device 0 deletes by command and parameter; a specific device deletes by device
                ' and parameter.
                If DeviceNr = 0 Then by_cmdpara = True Else by_devnr = True
            Case "ZU"
                If DeviceNr = 0 Then
                    If CmdPara = "1" Then
                        para = "0" : STAMM.Insert_Stamm(kommando, DeviceNr, StammNr, para)
                    Else
                        para = "" : STAMM.Insert_Stamm(kommando, DeviceNr, StammNr, para)
                    End If
                    ' For para "0" the validity result is inverted before it becomes all_lines,
                    ' the flag that narrows the delete to this device and StammNr.
                    If para = "0" Then all_lines = Not STAMM.Check_Stamm_Gueltig(StammNr, qw) Else all_lines = STAMM.Check_Stamm_Gueltig(StammNr, qw)
                    If qw Then Return False
                Else
                    Select Case CmdPara
                        Case "0" 'Key: Delete x
                            If StammNr = 0 Then
                                STAMM.Delete_Stamm_All(DeviceNr)
                            Else
                                STAMM.Delete_Stamm(kommando, DeviceNr, StammNr, "")
                            End If
                        Case "00" : para = "0" : STAMM.Insert_Stamm(kommando, DeviceNr, StammNr, para)
                        Case Else : para = CmdPara : STAMM.Insert_Stamm(kommando, DeviceNr, StammNr, para)
                    End Select
                End If
                ' The CHECKCMD atom is only raised when ACM_2F_Exists is set.
                If Not ACM_2F_Exists Then Exit Select
                msg = USINGX.using1I("ISRV5_#_CHECKCMD", xLineNr) & vbNullChar
                If GlobalFindAtom(msg) = 0 Then GlobalAddAtom(msg)
            Case "XX" 'wdt_cancel
                If LfdNr = "" Then qx = True : Exit Select
                onlineF.AddToText(lg(6), 9, False, False)
                CancelProgram = True
                DC_CancelRequest = True
                DOMCOM1.domcom.Cancel_Request = True
                ' Commits and returns at once, so no queue row is deleted for XX.
                Commit() : Return True
            Case "ZZ" : If LfdNr = "" Then qx = True : Exit Select
                msg = lg(166) & " [" & CmdPara & "]" : onlineF.AddToText(msg, 9, False, False)
                ' Read_Devices is called with -1 and WaitingForRD is raised so that the next RD
                ' also clears these ZZ rows.
                Read_Devices(-1, "") : WaitingForRD = True : qx = True
            Case Else
                ' Unknown codes are beeped and logged with their fields, then all rows with that
                ' code for the line are deleted.
                Beep() : dmsg = USINGX.using1S(lg(113), kommando)
                msg = "(" & datum & " - " & DeviceNr & " - " & StammNr & " - " & AddHk(CmdPara) & ")"
                onlineF.AddToText(dmsg & vbCrLf & vbTab & msg, 13, False, False) : qx = True
        End Select
        ' Only the first flag set counts: qx is the broadest filter (line and command), and the
        ' later branches add CmdPara, DeviceNr, or DeviceNr with StammNr.
        If qx Then
            stmnt = "where LineNr=" & xLineNr & " and Kommando='" & kommando & "'"
        ElseIf by_cmdpara Then
            stmnt = "where LineNr=" & xLineNr & " and Kommando='" & kommando & "' and Parameter='" & Replace(CmdPara, "'", "''") & "'"
        ElseIf u Then
            stmnt = "where LineNr=" & xLineNr & " and Kommando='" & kommando & "' and DeviceNr=" & DeviceNr
        ElseIf by_devnr Then
            stmnt = "where LineNr=" & xLineNr & " and Kommando='" & kommando & "' and DeviceNr=" & DeviceNr
            stmnt = stmnt & " and Parameter=" & AddHk(CmdPara)
        ElseIf all_lines Then
            stmnt = "where LineNr=" & xLineNr & " and Kommando='" & kommando & "' and DeviceNr=" & DeviceNr
            stmnt = stmnt & " and StammNr=" & StammNr
        End If
        sqlcmd = using2S("delete from # #", tp, stmnt)
        ' A failing delete rolls back only when the call came from a queued row, then falls
        ' through to return False.
        If SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sqlcmd, CHECK_ROWNOTFOUND, rm, "", -1, True) = False Then
            If LfdNr <> "" Then Rollback()
        Else
            ' Deleting nothing here is treated as an internal error: the work is rolled back and
            ' logged, but the function still returns True.
            If rm AndAlso LfdNr <> "" Then
                Rollback()
                onlineF.AddToText("Internal error (Row not found)" & vbCrLf & vbTab & sqlcmd, 12, False, False)
            End If
            If del_zz Then
                stmnt = "where LineNr=" & xLineNr & " and Kommando='ZZ'"
                sqlcmd = using2S("delete from # #", tp, stmnt)
                SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sqlcmd, IGNORE_ROWNOTFOUND, rm, "", -1, True)
            End If
            ' After PR, the device's queued ZU rows are removed as well.
            If kommando = "PR" Then 'delete x.zu, x. pr
                stmnt = "where LineNr=" & xLineNr & " and Kommando='ZU' and DeviceNr=" & DeviceNr
                sqlcmd = using2S("delete from # #", tp, stmnt)
                SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sqlcmd, IGNORE_ROWNOTFOUND, rm, "", -1, True)
            End If
            ' ShutDownRF is cleared again on every successful path.
            ShutDownRF = False : Return True
        End If
        Return False
    End Function
#End Region

End Module
