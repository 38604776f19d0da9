' Deletes one device and the rows that refer to it across many tables. Delete_Device reads the
' device's group list, rights count and master data, then sets flags from its type code that
' decide which tables are cleared. When the device has no mandant and a mandant is selected, the
' WHERE clauses are narrowed so only that mandant's links go, and the device row itself stays.
' Every delete runs through SQL_ExecDeleteStatement and returns on the first failure; the commit
' happens only if DoCommit is set. Device_IsAccessDevice is a standalone lookup of type codes.
Option Strict Off
Option Explicit On

Partial Module DEVICE1

    ''' <summary>
    ''' Returns False on a read or delete error, or when the user declines. It can also return True
    ''' without deleting anything, when the device is blocked and abfragen is False, so callers must
    ''' check DeleteDone to learn whether the delete really happened.
    ''' </summary>
    Public Function Delete_Device(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean, ByRef DeleteDone As Boolean) As Boolean

        Dim IsHH As Boolean = False
        Dim IsStdDevice As Boolean = True
        Dim IsSPS As Boolean = False
        Dim IsRFNM As Boolean = False
        Dim GRxKey_Found As Boolean = False
        Dim ReadErr As Boolean = False
        Dim ReadXErr As Boolean = False
        Dim DevGp_Used As Integer = 0
        Dim GRxKey As String = ""
        Dim Msg As String = ""
        Dim DeviceHBData As String = ""
        Dim ExtraFilter As String = ""
        Dim ExtraWhere As String = ""
        Dim ExtraHandheldWhere As String = ""
        Dim DelWhereStamm As String = ""
        Dim DelWhereStammM As String = ""
        Dim DeleteSQLZone As String = ""
        Dim IOWhere As String = ""
        Dim Where As String = ""
        Dim SuchTable As String = ""
        Dim Suchfeld As String = ""
        Dim OrderBy As String = ""
        DeleteDone = False

        Dim DeviceNr As Integer
        ' The device number starts at the sixth character of xKey, and the third and fourth
        ' characters hold the type code. For example, "AB0AC42" gives DeviceNr 42 and type "0A".
        DeviceNr = valI(Mid(xKey, 6), False)

        ' Only handheld type codes in the key collect their group numbers as one comma-separated
        ' string. MSSQL and Firebird use Get_FieldList; other databases aggregate with LIST().
        ' GRxKey_Found becomes True even if the list comes back empty.
        If BEREICHGRUPPEN = True Then
            Select Case Mid(xKey, 3, 2)
                Case "0A", "0B", "FF"
                    Where = "where DeviceNr=" & CStr(DeviceNr)
                    If USE_MSSQL Or USE_FBSQL Then
                        Suchfeld = "GruppenNr"
                        GRxKey = Get_FieldList("quadalin.Device_GpZuordnung", _
                                Suchfeld, Where, ReadErr, False)
                    Else
                        Suchfeld = "LIST(GruppenNr)"
                        GRxKey = Get_Field("quadalin.Device_GpZuordnung", _
                                Suchfeld, Where, ReadErr, False)
                    End If
                    If ReadErr Then Exit Function
                    GRxKey_Found = True
            End Select
        End If

        Dim WxCnt As Integer
        Dim ZutrCnt As Integer = 0
        Dim ZutrCheck(,) As String
        ' ZutrCheck is a 1-based result buffer, indexed as (row, field), and is resized for each
        ' read.
        ReDim ZutrCheck(1, 1)
        'check add. rights
        SuchTable = "quadalin.Device_Rechte"
        Suchfeld = "count(StammNr)"
        Where = "where DeviceNr=" & CStr(DeviceNr)
        OrderBy = ""
        ' This counts the rights rows for the device across all mandants. The mandant branch later
        ' replaces the count with a filtered one.
        If Not ReadXRowsXFields(SuchTable, Suchfeld, Where, OrderBy, 1, 1, _
                ZutrCheck, 100, WxCnt, ReadXErr, 0, 0) Then
            ZutrCheck = Nothing
            Exit Function
        End If
        If WxCnt > 0 Then
            ZutrCnt = valI(ZutrCheck(1, 1), False)
        End If

        ' Field indexes 1 to 6 follow the order of the columns in Suchfeld.
        ReDim ZutrCheck(1, 6)
        SuchTable = "quadalin.VDevices"
        Suchfeld = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,DT_Beschreibung,MandantNr"
        If Not ReadXRowsXFields(SuchTable, Suchfeld, Where, OrderBy, 6, 1, _
                ZutrCheck, 100, WxCnt, ReadXErr, 0, 0) Then
            ZutrCheck = Nothing
            Exit Function
        End If
        ' When no device row exists, the function shows the WHERE clause in a message and returns
        ' False.
        If WxCnt = 0 Then
            MsgBoxDbg((using1S(LG(136), Where)), MsgBoxStyle.Exclamation, "")
            ZutrCheck = Nothing
            Exit Function
        End If


        ' IsStdDevice starts True, so any type not listed, and SPS type "12", is treated as a
        ' standard device. Handheld and RFNM types skip the standard cleanup block.
        Select Case ZutrCheck(1, 1)
            Case "04", "05", "06", "07", "08", "09"
                IsHH = True
                IsStdDevice = False
            Case "0A", "0B"
                IsHH = True
                IsStdDevice = False
            Case "0E", "31", "33", "35", "3D"
                IsStdDevice = False
            Case "24", "63"
                IsStdDevice = False
            Case "12"
                IsSPS = True
            Case "FF"
                IsHH = True
                IsStdDevice = False
            Case "2D"
                IsRFNM = True
                IsStdDevice = False
            Case "6D"
                IsRFNM = True
                IsStdDevice = False
        End Select

        Dim DeviceTyp As String = ZutrCheck(1, 1)
        Dim DeviceSerienNr As String = ZutrCheck(1, 2)
        ' Type code plus serial number identifies the device to Send_OnlineCmd and
        ' Write_DeviceHistory.
        Dim abfols As String = DeviceTyp & DeviceSerienNr
        Dim LeserNr As String = ZutrCheck(1, 3)
        Dim Beschreibung As String = ZutrCheck(1, 4)
        Dim DT_Beschreibung As String = ZutrCheck(1, 5)
        Dim DevMandantNr As Integer = valI(ZutrCheck(1, 6), False)
        ZutrCheck = Nothing
        Dim LName As String = LeserName(DeviceNr, LeserNr, Beschreibung, DeviceTyp)


        Dim DelWhere, DelWhereImport, DelWhereLeser As String
        Dim RZCheck As Integer = 0
        Dim MandantDone As Boolean = False
        Dim MandantNr As Integer

        ' By default every clause matches only the device number. The mandant branch below
        ' replaces them with narrower versions.
        DelWhere = Where
        DelWhereImport = Where
        DelWhereLeser = Where
        DeleteSQLZone = Where
        MandantNr = DevMandantNr

        ' A device with MandantNr 0, while a mandant is selected, leads either to a refusal (in
        ' the non-dealer version) or to a mandant-scoped removal. A refusal returns False when
        ' asking interactively and True otherwise.
        If DevMandantNr = 0 Then
            If mandant.MandantSelected Then
                If HAENDLER_VERSION = False Then
                    Msg = using1S(LG(850), addHk(LName))
                    Call MandantDeviceErrInfo(DeviceTyp, CStr(DeviceNr), Msg, ReadErr)
                    If abfragen Then Exit Function
                    Delete_Device = True
                    Exit Function
                End If
                Dim HandheldCnt As Integer
                ' A handheld that still has assignments is not removed for the mandant. The same
                ' message and return rule applies.
                If IsHH Then
                    'for Kunde !
                    HandheldCnt = HANDHELD1.Get_DeviceZuoCnt(DeviceNr, ReadErr): If ReadErr Then Exit Function
                    If HandheldCnt > 0 Then
                        Msg = using1S(LG(1054), addHk(LName)) & Chr(13) & Chr(10)
                        Msg = Msg & LG(1055)
                        MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
                        If abfragen Then Exit Function
                        Delete_Device = True
                        Exit Function
                    End If

                End If
                MandantDone = True
                MandantNr = mandant.MandantNr
                ' With mandant 3, ExtraFilter becomes " MandantNr=3". DelWhere then becomes "where
                ' DeviceNr=42 and StammNr in (select StammNr from quadalin.Stamms where
                ' MandantNr=3)".
                ExtraFilter = " MandantNr=" & CStr(MandantNr)
                DelWhereStamm = "StammNr in (select StammNr from quadalin.Stamms where" & ExtraFilter & ")"
                DelWhereStammM = "StammNr in (select StammNr from quadalin.VMandantenStamm where" & ExtraFilter & ")"
                ExtraWhere = "DeviceNr in (select DeviceNr from quadalin.Devices where" & ExtraFilter & ")"
                ExtraHandheldWhere = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where" & ExtraFilter & ")"
                DelWhere = Where & " and " & DelWhereStamm

                DelWhereImport = Where & " and (" & DelWhereStamm & " or " & DelWhereStammM & ")"

                ' DelWhereLeser filters on a MandantNr column directly. It is applied to
                ' Device_GpZuordnung and to the final device or MandantenDevice delete.
                DelWhereLeser = Where & " and " & ExtraFilter

                ' This matches rows only when the device's stored MandantNr equals the selected
                ' mandant.
                DeleteSQLZone = Where & " and (select MandantNr from quadalin.Devices where DeviceNr=" & CStr(DeviceNr) & ") = " & CStr(MandantNr)
                ' RZCheck counts rights held by the mandant's Stamms. ZutrCnt widens the count to
                ' include VMandantenStamm. If RZCheck is smaller, the prompt appends an extra
                ' note.
                RZCheck = Get_Count("quadalin.Device_Rechte", DelWhere, 0, ReadErr)
                If ReadErr = False Then
                    ZutrCnt = Get_Count("quadalin.Device_Rechte", DelWhereImport, 0, ReadErr)
                End If
                If ReadErr Then Exit Function
            End If
        End If

        If abfragen Then
            Dim addStr As String = ""
            If ZutrCnt > 0 Then
                ' Exactly one right uses the singular text. More than one inserts the count into
                ' the plural text.
                If ZutrCnt = 1 Then
                    addStr = vbCrLf & "(" & LG(888)
                Else
                    addStr = vbCrLf & "(" & using1I(LG(285), ZutrCnt)
                End If
            End If
            If MandantDone Then
                Msg = using2S(LG(886), DT_Beschreibung, LName)
                If ZutrCnt > 0 Then
                    Msg &= addStr
                    If RZCheck < ZutrCnt Then Msg &= " " & LG(890)
                    Msg &= ")"
                End If
            Else
                Msg = using2S(LG(284), DT_Beschreibung, LName)
                If ZutrCnt > 0 Then
                    Msg &= addStr & ")"
                End If
            End If
            ' The default button is No. Any answer other than Yes returns False with nothing
            ' deleted.
            If MsgBox1(Msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                Exit Function
            End If
        End If

        Dim updateOK As Boolean = False
        ' RFNM devices skip all the link cleanup below. If AcmRFNM still references the device, it
        ' is kept. Otherwise only the final device row delete runs.
        If IsRFNM Then
            Dim AcmRFNMCount As Integer = AcmRFNM.Get_AcmRFNM_DeviceCount(DeviceNr, ReadErr)
            If ReadErr Then Exit Function
            If AcmRFNMCount > 0 Then
                Msg = using1S(LG(1054), addHk(LName)) & Chr(13) & Chr(10)
                Msg &= LG(1055)
                MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
                If abfragen Then Exit Function
                Delete_Device = True
                Exit Function
            End If
        Else
            If IsStdDevice Then
                'Delete Gruppen & Zutrittsrechte
                SuchTable = "quadalin.Device_TempRechte"
                ' OrderBy is reused to hold the complete DELETE statement, and each "#" is filled
                ' in order by using2S.
                OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhere)
                If SQL_ExecDeleteStatement(SuchTable, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function
                SuchTable = "quadalin.IO_Device_Zuordnung"
                ' IO links are removed whether the device is the input side or the output side.
                IOWhere = using2I("where (I_DeviceNr=#) or (O_DeviceNr=#)", DeviceNr, DeviceNr)
                OrderBy = using2S("DELETE FROM # #", SuchTable, IOWhere)
                If SQL_ExecDeleteStatement(SuchTable, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function

                'Delete Aufenthaltsdatei
                SuchTable = "quadalin.Aufenthalt"
                OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhere)
                If SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function

                ' SPS locks, event info and other master data are not filtered by mandant, so they
                ' are cleared only on a full delete.
                If MandantDone = False Then
                    'Delete SPS-Sperr-Zuordnung
                    If IsSPS Then
                        SuchTable = "quadalin.MFS_SPS_Zuordnung"
                        OrderBy = using2S("DELETE FROM # #", SuchTable, Where)
                        If SQL_ExecDeleteStatement(TBL_SPSZUORDNUNG, "", LName, OrderBy, 100100, updateOK, bediener, MandantNr, False) = False Then Exit Function
                    End If


                    'Delete Ereignis_Info_Devices
                    SuchTable = "quadalin.Ereignis_Info_Devices"
                    OrderBy = using2S("DELETE FROM # #", SuchTable, Where)
                    If SQL_ExecDeleteStatement(SuchTable, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function
                    If LINE1.DeleteDeviceStammOtherData(DeviceNr, False) = False Then Exit Function
                End If
            End If
            'delete DeviceGruppenZuordnung
            If GRxKey_Found And GRxKey <> "" Then
                'Im Device werden noch mehr Gruppen verwendet ?
                Dim OtherGpUsed As String()
                Dim GxInd As Integer
                ' Each group number in the list goes to Delete_Gruppen_Rechte, which updates
                ' DevGp_Used. If any group fails, the function stops.
                OtherGpUsed = Split(GRxKey, ",", -1, CompareMethod.Text)
                For GxInd = LBound(OtherGpUsed) To UBound(OtherGpUsed)
                    If Delete_Gruppen_Rechte(valI(OtherGpUsed(GxInd), False), DeviceNr, MandantNr, False, DevGp_Used) = False Then
                        Exit Function
                    End If
                Next
            End If
            ' Group assignments are removed for standard devices and whenever the group list was
            ' read, including handhelds.
            If IsStdDevice Or GRxKey_Found Then
                SuchTable = "quadalin.Device_GpZuordnung"
                OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhereLeser)
                If SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", LName, OrderBy, 100100, updateOK, bediener, MandantNr, False) = False Then Exit Function
            End If


            'Remove from Online-Liste
            'table OnlineCmd
            SuchTable = "quadalin.OnlineCmd"
            OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhereImport)
            If SQL_ExecDeleteStatement(TBL_ONLINE_CMD, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function

            'Delete HandheldCmd
            SuchTable = "quadalin.HandheldCmd"
            ' Handheld commands are keyed by HandheldNr. In mandant mode they are further limited
            ' to rows tied to the mandant's Stamms or devices. Other devices reuse DelWhereImport.
            If IsHH Then
                ExtraFilter = "where HandheldNr=" & CStr(DeviceNr)
                If MandantDone Then
                    ExtraFilter &= " and (" & DelWhereStamm & " or " & DelWhereStammM & " or " & ExtraWhere & " or " & ExtraHandheldWhere & ")"
                End If
            Else
                ExtraFilter = DelWhereImport
            End If

            OrderBy = using2S("DELETE FROM # #", SuchTable, ExtraFilter)
            If SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function

            If IsHH Then
                'Delete HandheldStamm
                SuchTable = "quadalin.HandheldStamm"
                ExtraFilter = "where HandheldNr=" & CStr(DeviceNr)
                If MandantDone Then
                    ExtraFilter &= " and (" & DelWhereStamm & " or " & DelWhereStammM & ")"
                End If
                OrderBy = using2S("DELETE FROM # #", SuchTable, ExtraFilter)
                If SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", OrderBy, 100, updateOK, "", -1, False) = False Then Exit Function
            End If

            ' The "DD" online command goes out only for a standard device being fully deleted, not
            ' for a mandant-only removal.
            If IsStdDevice And Not MandantDone Then
                Send_OnlineCmd("DD", DeviceNr, 0, abfols, False, 0, False)
            End If


            'Delete Geraetezuordnung
            SuchTable = "quadalin.Device_Zuordnung"
            ' Handheld assignments match on HandheldNr. Other devices use DeleteSQLZone, which in
            ' mandant mode also checks the device's stored mandant.
            If IsHH Then
                ExtraFilter = "where HandheldNr=" & CStr(DeviceNr)
                If MandantDone Then
                    ExtraFilter &= " and (" & ExtraWhere & " or " & ExtraHandheldWhere & ")"
                End If
            Else
                ExtraFilter = DeleteSQLZone
            End If

            OrderBy = using2S("DELETE FROM # #", SuchTable, ExtraFilter)
            '-> history
            If SQL_ExecDeleteStatement(TBL_GERAETEZUORDNUNG, "", LName, OrderBy, 100100, updateOK, bediener, MandantNr, False) = False Then Exit Function

            ' Device_Rechte is touched only when the earlier count found rows.
            If ZutrCnt > 0 Then
                'Delete Device_Rechte
                SuchTable = "quadalin.Device_Rechte"
                OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhereImport)
                If SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", LName & " " & LG(286), OrderBy, 100, updateOK, bediener, MandantNr, False) = False Then Exit Function
            End If
        End If

        ' Mandant mode removes only the MandantenDevice link. A full delete first writes a history
        ' entry, then deletes the Devices row; both use DelWhereLeser.
        If MandantDone Then
            SuchTable = "quadalin.MandantenDevice"
        Else
            'History-Directory/DeviceHistory
            SuchTable = "quadalin.Devices"
            DeviceHBData = DeviceTyp & "." & DeviceSerienNr & " " & _
                    CheckSql(LG(719), True)
            If Write_DeviceHistory(abfols, "", DeviceHBData, 0, 0, bediener, DevMandantNr, False) = False Then Exit Function
        End If
        'Delete Devices
        OrderBy = using2S("DELETE FROM # #", SuchTable, DelWhereLeser)
        If SQL_ExecDeleteStatement(TBL_LESER, DeviceTyp, LName, OrderBy, 100, updateOK, bediener, MandantNr, False) = False Then
            Exit Function
        End If
        ' A failed commit rolls back and returns False. Without DoCommit the caller owns the
        ' transaction.
        If DoCommit Then
            If Commit() = False Then Rollback() : Exit Function
        End If
        ' DevGp_Used comes from the group-rights loop and is passed on so the resulting rights
        ' changes can be shown.
        If GRxKey_Found = True Then
            RechteAenderungenAnzeigen(0, DevGp_Used, 0)
        End If

        ' A loaded device search form is unloaded before success is reported.
        If searchdeviceF_loaded Then searchdeviceF.Unload()
        DeleteDone = True
        Delete_Device = True


    End Function

    ''' <summary>
    ''' Each listed code has an empty Case arm and falls through to Return True. Any other code,
    ''' including an empty string, returns False. Handheld codes such as "04" to "0B" are not in the
    ''' list, but SPS type "12" is.
    ''' </summary>
    Public Function Device_IsAccessDevice(ByVal DeviceTyp As String) As Boolean

        Select Case DeviceTyp
            Case "11", "12", "13", "14", "15", "16", "18"
            Case "21", "22"
            Case "32", "34", "36", "3C", "3E", "3F"
            Case "40", "41", "42", "47", "49", "4B", "4D", "4F"
            Case "26", "2E", "2F", "48", "28", "29"
            Case "50", "53", "58", "5C", "62", "71"
            Case Else
                Return False
        End Select

        Return True

    End Function

End Module
