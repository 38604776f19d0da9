' Decides whether a person record's transponder type suits a given device's type, and grants that
' person access rights on the device in the Device_Rechte table. CheckTransponderDeviceZuo sorts
' the device type into one of eleven groups, each with its own accepted transponder types. On a
' mismatch it can tell the user once per group which transponder types in use that group rejects.
' Insert_Device_Rechte runs the client-group and transponder checks first, then inserts or
' overwrites the right. It then sends follow-up commands and ends with commit or rollback when the
' caller asks for it.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic

Partial Module STAMM1

    ''' <summary>
    ''' Returns True only when the transponder type stored for StammNr is accepted by DeviceNr's
    ''' device type; any exit after a database error returns the Boolean default False with DbError
    ''' set by Get_Field.
    ''' </summary>
    Private Function CheckTransponderDeviceZuo(StammNr As Integer, DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        ' Kept across calls and indexed by group number 1 to 11; a group's hint message is shown
        ' at most once while these flags last.
        Static ErrMsgDone(11) As Boolean
        Dim TrspTyp1, TrspTyp2, DeviceTyp2 As String
        Dim OpKStr As String
        Dim TrspCheck As Boolean
        ' Stays 0 for an unknown non-Mifare device type, so such a device is rejected without any
        ' message.
        Dim TrspTypZuo As Integer
        Dim Trsp00Exists, Trsp01Exists, Trsp02Exists, ButlerExists, HitagSExists, EmMarExists, EmDoeExists As Boolean
        Dim MifareCExists, MifareDExists As Boolean
        Dim Trsp00Txt, Trsp01Txt, Trsp02Txt As String
        Dim ButlerTxt, HitagSTxt, EmMarTxt, EmDoeTxt, TrspTypTxt As String
        Dim MifareCTxt, MifareDTxt As String
        Dim rText As String

        rText = ""
        TrspTypTxt = ""
        ' The first lookup reads the person's transponder type, the second reads the device's type
        ' code; both are compared as two-character strings.
        OpKStr = "where StammNr=" & CStr(StammNr)
        TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
        If DbError Then Exit Function

        OpKStr = "where DeviceNr=" & CStr(DeviceNr)
        TrspTyp2 = Get_Field("quadalin.Devices", "DeviceTyp", OpKStr, DbError, False)
        If DbError Then Exit Function
        '------------- 30.05.05 ------------------
        DeviceTyp2 = ""

        If TrspTyp2 = "42" Then
            ' Devices of type "42" keep their real type in other device data under slot 300; if
            ' that lookup fails the function returns False while DbError stays False, which the
            ' caller treats as a mismatch.
            If Not DATABASE.Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DeviceTyp2, "") Then Exit Function
        Else
            DeviceTyp2 = TrspTyp2
        End If
        ' Each branch sets TrspCheck from the person's type and records the group in TrspTypZuo,
        ' which later chooses the message text and the ErrMsgDone slot.
        Select Case DeviceTyp2
            Case "11", "12", "13"
                TrspCheck = (TrspTyp1 = "00") Or (TrspTyp1 = "01") Or (TrspTyp1 = "02") Or (TrspTyp1 = "03")
                TrspTypZuo = 1
            Case "14"
                TrspCheck = (TrspTyp1 = "00") Or (TrspTyp1 = "01")
                TrspTypZuo = 2
            Case "15"
                TrspCheck = (TrspTyp1 = "00") Or (TrspTyp1 = "01")
                TrspTypZuo = 3
            Case "16"
                TrspCheck = (TrspTyp1 = TTYP_BUTLER)
                TrspTypZuo = 4
            Case "18", "3C"
                TrspCheck = (TrspTyp1 = "02") Or (TrspTyp1 = "03")
                TrspTypZuo = 5
            Case "32" ' ButlerCard
                TrspCheck = (TrspTyp1 = "00") Or (TrspTyp1 = "01") Or (TrspTyp1 = TTYP_HITAG_S)
                TrspTypZuo = 6
            Case "34"
                Select Case TrspTyp1
                    Case "00", "01", "02", "03", TTYP_HITAG_S, TTYP_EM_1, TTYP_EM_2
                        TrspCheck = True
                    Case Else
                        TrspCheck = False
                End Select
                TrspTypZuo = 7
            Case "26", "2E", "2F", "36", "3E", "3F", "48", "28", "29" ' LineSpecial & OM-Lines
                Select Case TrspTyp1
                    Case "00", "01", TTYP_HITAG_S, TTYP_EM_1, TTYP_EM_2
                        TrspCheck = True
                    Case Else
                        TrspCheck = False
                End Select
                TrspTypZuo = 8
            ' This group accepts "02" and "03" only when XXX_PRO_SELTAVAN is True; otherwise they
            ' fall out like any other unlisted type.
            Case "40", "41", TTYP_MIFARE_D, "49", "4B", "4D", "4F"
                Select Case TrspTyp1
                    Case "00", "01", TTYP_HITAG_S, TTYP_EM_1, TTYP_EM_2
                        TrspCheck = True
                    Case "02", "03"
                        ' These types are accepted only when XXX_PRO_SELTAVAN is set.
                        TrspCheck = XXX_PRO_SELTAVAN
                    Case Else
                        TrspCheck = False
                End Select
                TrspTypZuo = 9
            Case "21", "22" ' Event-Line
                Select Case TrspTyp1
                    Case "00", "01", TTYP_HITAG_S, TTYP_EM_1, TTYP_EM_2
                        TrspCheck = True
                    Case Else
                        TrspCheck = False
                End Select
                TrspTypZuo = 10
            Case Else
                ' Device types not listed above are still accepted when IsMifareDevice recognises
                ' them, but then only Mifare transponder types pass.
                If IsMifareDevice(DeviceTyp2, True) Then
                    Select Case TrspTyp1
                        Case TTYP_MIFARE_C, TTYP_MIFARE_D
                            TrspCheck = True
                        Case Else
                            TrspCheck = False
                    End Select
                    TrspTypZuo = 11
                Else
                    ' An unknown type leaves TrspCheck False; the hint appears only in debug mode.
                    If DO_DEBUGMODE Then MsgBox1("Invalid DeviceType.!", MsgBoxStyle.Exclamation, "")
                End If
        End Select
        ' No message is built for a match or for group 0; the existence queries below run only
        ' when the group's message has not yet been marked as done.
        If (Not TrspCheck) AndAlso (TrspTypZuo > 0) Then
            If Not ErrMsgDone(TrspTypZuo) Then
                ' Slot 4 of xTransponderDesc is not used; "02" and "03" share the text in slot 3.
                Trsp00Txt = xTransponderDesc(1)
                Trsp01Txt = xTransponderDesc(2)
                Trsp02Txt = xTransponderDesc(3)
                ButlerTxt = xTransponderDesc(5)
                HitagSTxt = xTransponderDesc(6)
                EmMarTxt = xTransponderDesc(7)
                EmDoeTxt = xTransponderDesc(8)
                MifareCTxt = xTransponderDesc(N_TTYP_BUTLER)
                MifareDTxt = xTransponderDesc(11)

                ' Each query uses a non-empty result from Get_Field to mean at least one person
                ' record carries that type; TrspTyp1 can be reused here because TrspCheck has
                ' already been computed.
                OpKStr = "where TransponderTyp=" & AddHk("01")
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                Trsp01Exists = TrspTyp1 <> ""

                OpKStr = "where TransponderTyp=" & AddHk("00")
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                Trsp00Exists = TrspTyp1 <> ""

                ' Types "02" and "03" are checked as one, matching how every group above accepts
                ' or rejects them together.
                OpKStr = "where TransponderTyp in ('02','03')"
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                Trsp02Exists = TrspTyp1 <> ""

                OpKStr = "where TransponderTyp=" & AddHk(TTYP_BUTLER)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                ButlerExists = TrspTyp1 <> ""
                OpKStr = "where TransponderTyp=" & AddHk(TTYP_HITAG_S)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                HitagSExists = TrspTyp1 <> ""
                OpKStr = "where TransponderTyp=" & AddHk(TTYP_EM_1)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                EmMarExists = TrspTyp1 <> ""
                OpKStr = "where TransponderTyp=" & AddHk(TTYP_EM_2)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                EmDoeExists = TrspTyp1 <> ""
                OpKStr = "where TransponderTyp=" & AddHk(TTYP_MIFARE_C)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                MifareCExists = TrspTyp1 <> ""
                OpKStr = "where TransponderTyp=" & AddHk(TTYP_MIFARE_D)
                TrspTyp1 = Get_Field("quadalin.Stamms", "TransponderTyp", OpKStr, DbError, False)
                If DbError Then Exit Function
                MifareDExists = TrspTyp1 <> ""
                '------------------------
                rText = ""
                ' For each group, rText collects the types that exist in the data but are rejected
                ' by that group, so the message names only types in use. TrspTypTxt names the
                ' device types: the indexes equal the hex value of the type codes, e.g. "14" is 20
                ' and "3C" is 60.
                Select Case TrspTypZuo
                    Case 1
                        TrspTypTxt = xDeviceTypen(17) & ", " & xDeviceTypen(18) & ", " & xDeviceTypen(19)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 2
                        TrspTypTxt = xDeviceTypen(20)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 3
                        TrspTypTxt = xDeviceTypen(21)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 4
                        TrspTypTxt = xDeviceTypen(22)
                        If Trsp01Exists Then rText = AddByComma(rText, Trsp01Txt)
                        If Trsp00Exists Then rText = AddByComma(rText, Trsp00Txt)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 5
                        TrspTypTxt = xDeviceTypen(24) & ", " & xDeviceTypen(60) ' 10.12.09
                        If Trsp01Exists Then rText = AddByComma(rText, Trsp01Txt)
                        If Trsp00Exists Then rText = AddByComma(rText, Trsp00Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 6
                        TrspTypTxt = xDeviceTypen(50)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 7
                        TrspTypTxt = xDeviceTypen(52)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 8
                        TrspTypTxt = xDeviceTypen(54)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 9
                        TrspTypTxt = xDeviceTypen(73)
                        ' Group 9 accepts types 02 and 03 when XXX_PRO_SELTAVAN is set, so they are
                        ' named only when it is not.
                        If Trsp02Exists AndAlso Not XXX_PRO_SELTAVAN Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 10
                        TrspTypTxt = xDeviceTypen(33)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If MifareCExists Then rText = AddByComma(rText, MifareCTxt)
                        If MifareDExists Then rText = AddByComma(rText, MifareDTxt)
                    Case 11
                        ' Mifare devices have no fixed text, so the index comes from the device
                        ' type code itself through valHexStrI, the same hex-to-index pattern the
                        ' other groups use with fixed numbers.
                        TrspTypTxt = xDeviceTypen(valHexStrI(DeviceTyp2))

                        If Trsp01Exists Then rText = AddByComma(rText, Trsp01Txt)
                        If Trsp00Exists Then rText = AddByComma(rText, Trsp00Txt)
                        If ButlerExists Then rText = AddByComma(rText, ButlerTxt)
                        If HitagSExists Then rText = AddByComma(rText, HitagSTxt)
                        If Trsp02Exists Then rText = AddByComma(rText, Trsp02Txt)
                        If EmMarExists Then rText = AddByComma(rText, EmMarTxt)
                        If EmDoeExists Then rText = AddByComma(rText, EmDoeTxt)
                End Select
                ' When DisableButlerHitagErrMsg is set, nothing is shown and the group is not
                ' marked. Otherwise the group is marked done even when rText is empty and no
                ' message appeared.
                If Not DisableButlerHitagErrMsg Then
                    ' LG(1260) is a template whose two placeholders receive the rejected type list
                    ' and the device type names.
                    If rText <> "" Then MsgBox1(using2S(LG(1260), rText, TrspTypTxt), MsgBoxStyle.Information, "")
                    ErrMsgDone(TrspTypZuo) = True
                End If
            End If
        End If
        ' Only the result of the check is returned; the message is a side effect and does not
        ' change it.
        CheckTransponderDeviceZuo = TrspCheck
    End Function

    ''' <summary>
    ''' Grants StammNr the time zone ZeitzonenNr on DeviceNr. When a right already exists and
    ''' OverWriteExisting is set, it updates that right instead. Returns False only when a database
    ''' step, commit or client-group insert fails. A client-group mismatch or transponder mismatch
    ''' still returns True with InsertDone and UpdateDone False, so callers must check those flags
    ''' and TrspDeviceZuoErr.
    ''' </summary>
    Public Function Insert_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZeitzonenNr As Integer, ByVal uid As String _
                                         , ByVal DeviceMndt As Integer, ByVal UpdateStamm As Boolean, ByVal OverWriteExisting As Boolean, ByVal SendZUCmd As Boolean, ByVal DoCommit As Boolean, ByRef InsertDone As Boolean, ByRef UpdateDone As Boolean) As Boolean
        Dim CmdTxt, TblName, ZusatzTxt As String
        Dim Insert_Done, DbError, IsChip As Boolean
        Dim CheckMndt As Boolean
        Dim wmndt As Integer

        UpdateDone = False
        InsertDone = False
        ' In client-group mode the right is granted only when the person's group equals the
        ' device's or either of them is 0; otherwise the function leaves through ExitHandler
        ' without an error.
        If MANDANTEN_VERSION Then
            wmndt = MANDANT1.Get_Stamm_Mandant(StammNr, DbError)
            If DbError Then GoTo ExitHandler
            IsChip = (wmndt = 0) Or (DeviceMndt = 0)
            If Not IsChip Then IsChip = wmndt = DeviceMndt
            If Not IsChip Then GoTo ExitHandler
        End If

        ' Reset before each check so the flag always reflects this call; it is set only for a
        ' transponder mismatch, not for a database error.
        TrspDeviceZuoErr = False
        IsChip = CheckTransponderDeviceZuo(StammNr, DeviceNr, DbError)
        If DbError Then GoTo ExitHandler
        If Not IsChip Then
            TrspDeviceZuoErr = True
            GoTo ExitHandler
        End If

        ' Builds the value list StammNr, DeviceNr, ZeitzonenNr, the current time and the quoted
        ' user id, in the column order of the insert statement below.
        CmdTxt = CStr(StammNr) & ","
        CmdTxt = CmdTxt & CStr(DeviceNr) & ","
        CmdTxt = CmdTxt & CStr(ZeitzonenNr) & ","
        CmdTxt = CmdTxt & "now(*)," & AddHk(uid)
        TblName = "quadalin.Device_Rechte" ' TBL_ZUTRITTSRECHT
        CmdTxt = using2S("insert into # (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) values(#)", TblName, CmdTxt)
        ' Readable description of the right (card name, reader name, labelled time zone) passed to
        ' the insert and update helpers.
        ZusatzTxt = Get_KartenName50(StammNr) & " - " & DEVICE1.Get_LeserName50(DeviceNr) & " - " & LG(539) & ": " & CStr(ZeitzonenNr)
        If Not SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, "", ZusatzTxt, CmdTxt, -193, Insert_Done, uid, DeviceMndt, False) Then
            DbError = True
            GoTo ExitHandler
        End If
        ' The helper's flag is True when the insert did not add a row. The public flag is its
        ' inverse, and a True value together with OverWriteExisting triggers the update of the
        ' existing row.
        InsertDone = Not Insert_Done
        ' The update changes only the time zone and the change stamp, keyed on person and device.
        If Insert_Done And OverWriteExisting Then
            CmdTxt = "ZeitzonenNr=" & CStr(ZeitzonenNr) & ","
            CmdTxt = CmdTxt & "LetzteAenderung_am=now(*),"
            CmdTxt = CmdTxt & "LetzteAenderung_von=" & AddHk(uid)
            CmdTxt = using2S("update # set # ", TblName, CmdTxt)
            CmdTxt = CmdTxt & "where StammNr=" & CStr(StammNr) & " and DeviceNr=" & CStr(DeviceNr)
            If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", ZusatzTxt, CmdTxt, 0, Insert_Done, uid, DeviceMndt, False) Then
                DbError = True
                GoTo ExitHandler
            End If
            UpdateDone = True
        End If
        ' Follow-up steps run only when a row was actually written, so a skipped duplicate sends
        ' nothing.
        If InsertDone OrElse UpdateDone Then
            If UpdateStamm Then Update_StammAenderung(StammNr, uid, False)
            If SendZUCmd Then
                ' The online "ZU" command carries the time zone number. The programming flag for
                ' this person and device is written next, and its failure counts as a database
                ' error.
                Send_OnlineCmd("ZU", DeviceNr, StammNr, CStr(ZeitzonenNr), False, 0, False)
                If Not DEVICE1.Write_ProgFlag(StammNr, CStr(DeviceNr), False) Then
                    DbError = True
                    GoTo ExitHandler
                End If
            End If
        End If

        ' wmndt is still 0 here when client-group mode is off, so a device with a group above 0
        ' links the person to that group.
        If HAENDLER_VERSION Then
            If (wmndt = 0) AndAlso (DeviceMndt > 0) Then
                If Not MANDANT1.Insert_MandantenStamm(StammNr, DeviceMndt, False, CheckMndt, True) Then DbError = True
            End If
        End If
' On error the work is rolled back only when DoCommit is set; with DoCommit False the caller owns
' the transaction and must roll back itself.
ExitHandler:
        If DbError Then
            If DoCommit Then Rollback()
        Else
            If DoCommit Then
                ' A failed commit is rolled back and the function returns False.
                If Not Commit() Then
                    Rollback()
                    Exit Function
                End If
            End If
            ' Reached for every path without DbError, including the early exits for group or
            ' transponder mismatch.
            Insert_Device_Rechte = True
        End If
    End Function

End Module
