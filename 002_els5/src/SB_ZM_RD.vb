Option Strict Off
Option Explicit On

''' <summary>
''' Control bytes (sBytes), add-on modules (ZM, type 15) and extra readers (RD) of the devices, as
''' the handheld scan (deviceF), the card lists and the control-bit dialogs use them. The ZM module
''' string is DX_I4 (one digit a slot: "3" a module with 2 outputs, "1" one with 4, as conf_zmF
''' writes it) with the 20-character module reply in DX_C1; the extra readers are the
''' Device_OtherData rows LeserIdx 1..3 (conf_lemfF).
''' </summary>
Module SB_ZM_RD

    ''' <summary>Shows the control bits Basis Or User as hex, or Empty when none is set; a ZM device (15) has 24 of them.</summary>
    Public Function Build_SBytes(ByVal Basis As Integer, ByVal User As Integer, ByVal Empty As String, ByVal IsProBSDevice As Boolean) As String
        Dim v As Integer = Basis Or User
        If v = 0 Then Return Empty
        If IsProBSDevice Then Return hex0(v And &HFFFFFF, 6)
        Return hex0(v, 8)
    End Function

    ''' <summary>The module string of the 10 hex characters a device reports, as a number ("13" gives 13, none 0).</summary>
    Public Function ZMConf10ToLong(ByVal zm_conf_hex As String) As Long
        Dim s As String = ""
        For i As Integer = 1 To 4
            Select Case Mid(zm_conf_hex, i, 1)
                Case "3", "1" : s = s & Mid(zm_conf_hex, i, 1)
                Case Else : Exit For
            End Select
        Next
        Return CLng(Val(s))
    End Function

    ''' <summary>The outputs of a module string (DX_I4): 2 for each "3", 4 for each "1".</summary>
    Public Function ZMConfOutputCnt(ByVal zmconf As String) As Integer
        For i As Integer = 1 To Len(zmconf)
            Select Case Mid(zmconf, i, 1)
                Case "3" : ZMConfOutputCnt += 2
                Case "1" : ZMConfOutputCnt += 4
                Case Else : Exit For
            End Select
        Next
    End Function

    ''' <summary>The outputs of the add-on modules of a device; ZMConf returns its module string.</summary>
    Public Function Get_AddOutputCnt(ByVal DeviceNr As Integer, ByRef ZMConf As String, ByVal DisplayError As Boolean) As Integer
        Dim DbError As Boolean
        ZMConf = Get_Field("quadalin.Devices", "DX_I4", "where DeviceNr=" & DeviceNr, DbError, DisplayError)
        Return ZMConfOutputCnt(ZMConf)
    End Function

    ' Writes Field when it differs, journals and stamps the device; Changed is only ever set True.
    Private Function CheckAndUpdateField(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal Field As String, ByVal NewValue As String, ByVal journal As String, ByVal DoCommit As Boolean, ByRef Changed As Boolean) As Boolean
        Dim DbError As Boolean
        Dim OldValue As String = Get_Field("quadalin.Devices", Field, "where DeviceNr=" & DeviceNr, DbError, False)
        If DbError Then Exit Function
        If OldValue <> NewValue Then
            If Not Update_DeviceFeldX(DeviceTyp, DeviceNr, Field, NewValue, journal, bediener, DoCommit) Then Exit Function
            If Not Update_DeviceAenderung(DeviceTyp, CStr(DeviceNr), "", bediener, -1, DoCommit) Then Exit Function
            Changed = True
        End If
        Return True
    End Function

    Public Function CheckAndUpdateZMConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal zm_conf_nr As Integer, ByVal zm_config_str As String, ByVal pStr As String, ByVal DoCommit As Boolean, ByRef Changed As Boolean) As Boolean
        If Not CheckAndUpdateField(DeviceTyp, DeviceNr, "DX_I4", CStr(zm_conf_nr), Format2(pStr, LG(1276)), DoCommit, Changed) Then Exit Function
        Return UpdateIfChanged(DeviceNr, "DX_C1", zm_config_str, DoCommit)
    End Function

    Private Function UpdateIfChanged(ByVal DeviceNr As Integer, ByVal Field As String, ByVal NewValue As String, ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean
        If Get_Field("quadalin.Devices", Field, "where DeviceNr=" & DeviceNr, DbError, False) = NewValue Then Return Not DbError
        Return UpdateX_DeviceFeldX(DeviceNr, Field, NewValue, DoCommit)
    End Function

    ''' <summary>Serial of each extra reader 1..3 that the device reports (not all F, not all 0) into its Device_OtherData row.</summary>
    Public Function CheckAndUpdateRDConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal DeviceMndt As Integer, ByVal rd_max As Integer, ByVal rd_values() As String, ByVal pStr As String, ByVal DoCommit As Boolean, ByRef Changed As Boolean) As Boolean
        Const tbl As String = "quadalin.Device_OtherData"
        Dim DbError As Boolean
        Dim w, old, cmd As String
        For i As Integer = 1 To 3
            If rd_values(i) = "" OrElse rd_values(i) = StringS("F", 10) OrElse rd_values(i) = StringS("0", 10) Then Continue For
            w = "where DeviceNr=" & DeviceNr & " and LeserIdx=" & i
            old = Get_Field(tbl, "DeviceSerienNr", w, DbError, False)
            If DbError Then Exit Function
            If old = rd_values(i) Then Continue For
            If Get_Count(tbl, w, 0, DbError) > 0 Then
                cmd = using2S("update # set DeviceSerienNr=# ", tbl, AddHk(rd_values(i))) & w
                If Not SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, pStr, cmd, 0, DbError, bediener, DeviceMndt, DoCommit) Then Exit Function
            ElseIf Not DbError Then
                cmd = using2S("insert into # (DeviceNr,LeserIdx,DeviceTyp,DeviceSerienNr,LetzteAenderung_am,LetzteAenderung_von,MandantNr) values (#)", tbl,
                              DeviceNr & "," & i & "," & AddHk(DeviceTyp) & "," & AddHk(rd_values(i)) & ",now(*)," & AddHk(bediener) & "," & DeviceMndt)
                If Not SQL_ExecInsertStatement(TBL_LESER, DeviceTyp, pStr, cmd, 0, DbError, bediener, DeviceMndt, DoCommit) Then Exit Function
            Else
                Exit Function
            End If
            Changed = True
        Next
        Return True
    End Function

    ''' <summary>Pro config (20 bytes) with the ACM part (10 bytes, 75-byte handhelds) kept in DX_C4.</summary>
    Public Function CheckAndUpdateProConf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal DeviceMndt As Integer, ByVal pro_value As String, ByVal acm_value As String, ByVal pStr As String, ByVal DoCommit As Boolean, ByRef Changed As Boolean) As Boolean
        Return CheckAndUpdateField(DeviceTyp, DeviceNr, "DX_C4", pro_value & acm_value, pStr, DoCommit, Changed)
    End Function

    Public Function CheckAndUpdateAcm26Conf(ByVal DeviceTyp As String, ByVal DeviceNr As Integer, ByVal DeviceMndt As Integer, ByVal pro_value As String, ByVal acm_value As String, ByVal pStr As String, ByVal DoCommit As Boolean, ByRef Changed As Boolean) As Boolean
        Return CheckAndUpdateField(DeviceTyp, DeviceNr, "DX_C4", pro_value & acm_value, pStr, DoCommit, Changed)
    End Function

End Module
