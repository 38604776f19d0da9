' Mirrors configuration and person records from the ELS database (OdbcConELS) into the ITT
' database (OdbcConITT), and turns each programmable person's access rights into AES-encrypted
' transponder programming blocks. Check_ElsIttConfig and Check_NextStammNr drive the work: they
' open whichever connection is not yet open, run Get_ELS_Config or one step of a person pass, and
' close the connections when the work ends or fails. Get_ELS_Config must have run first, because
' it fills the shared globals (PRO_TRSCONFIG, ANLAGEN_NR, ITT_DEVICE_NR and others) that
' Build_TrsProgData and the group-ID helpers read. Build_TrsProgData has PRO_CheckGroupIDs and
' PRO_GetDeviceRechte place each right in a group-ID or single-ID slot. It then packs those slots
' into 13 encrypted 16-byte blocks, which Check_NextStammNr stores in TrsProgData.
Imports VB = Microsoft.VisualBasic

Friend Class clsEls4DB
#Region " Definitions "
    ''' <summary>
    ''' Connection to the ELS database. Configuration, devices, rights and person records are read
    ''' through it, and Update_TrsProgDates and ELS_UpdateX_DeviceFeldX write back through it.
    ''' </summary>
    Private OdbcConELS As New clsOdbc4()
    ''' <summary>
    ''' Connection to the ITT database, which receives the copied configuration, time zones,
    ''' holidays, vacation periods, person rows and built programming data.
    ''' </summary>
    Private OdbcConITT As New clsOdbc4()
    ''' <summary>
    ''' Encrypts each 16-byte transponder block in Build_TrsProgData in place with AES.ProKey(False)
    ''' before the block is hex-encoded.
    ''' </summary>
    Private AES As New AES128
    ''' <summary>
    ''' Set only after els4_ConnectAsQuadalin opens the connection, and cleared by
    ''' els4_DisconnectQuadalin. The connect routine returns at once while it is True, so repeated
    ''' calls reuse the open connection.
    ''' </summary>
    Private els4Connected As Boolean
    ''' <summary>
    ''' Same role for the ITT connection, set by itt4_ConnectAsDOMITTDBA and cleared by
    ''' itt4_DisconnectDOMITTDBA.
    ''' </summary>
    Private itt4Connected As Boolean
#End Region

#Region " Helper_Functions "
    ''' <summary>
    ''' Reads the Beschreibung column of quadalin.Gruppen for one group number. The number is
    ''' appended to the where clause without quotes, so callers pass the digits of an integer, as
    ''' PRO_GetDeviceRechte does with CStr of a parsed value. Failures come back through DbError and
    ''' DebugMsg from ODBC_Get_Field.
    ''' </summary>
    Private Function Get_ELS_GruppenDesc(ByVal xGruppenNr As String, _
                                         ByRef DbError As Boolean, _
                                         ByRef DebugMsg As String) As String
        Dim xtable As String = "quadalin.Gruppen"
        Dim xfield As String = "Beschreibung"
        Dim xwhere As String = "where GruppenNr=" & xGruppenNr
        Dim xDescription As String = OdbcConELS.ODBC_Get_Field(xtable, xfield, xwhere, DbError, DebugMsg, False)

        Return xDescription
    End Function

    ''' <summary>
    ''' Reads the Beschreibung of one quadalin.Devices row by unquoted DeviceNr. It supplies the
    ''' names in debug listings and in the message shown when no area ID is free.
    ''' </summary>
    Private Function Get_ELS_DeviceDesc(ByVal xDeviceNr As String, _
                                        ByRef DbError As Boolean, _
                                        ByRef DebugMsg As String) As String
        Dim xtable As String = "quadalin.Devices"
        Dim xfield As String = "Beschreibung"
        Dim xwhere As String = "where DeviceNr=" & xDeviceNr
        Dim xDescription As String = OdbcConELS.ODBC_Get_Field(xtable, xfield, xwhere, DbError, DebugMsg, False)

        Return xDescription
    End Function

    ''' <summary>
    ''' Reads one named column of quadalin.ELS_VarConfig with an empty where clause. Get_ELS_Config
    ''' reads this table as a single row too, so the value comes from that row.
    ''' </summary>
    Private Function Read_ELS_VarConfig(ByVal xfield As String, _
                                        ByRef DbError As Boolean, _
                                        ByRef DebugMsg As String) As String
        Dim xtable As String = "quadalin.ELS_VarConfig"
        Dim xwhere As String = ""

        Dim xRet As String = OdbcConELS.ODBC_Get_Field(xtable, xfield, xwhere, DbError, DebugMsg, False)

        Return xRet
    End Function
#End Region

#Region " Get_ELS_Config "
    ''' <summary>
    ''' Copies the licence and runtime configuration from ELS into ITT and into shared globals. It
    ''' then derives this installation's device and area data, and replaces ITT's time zones,
    ''' holidays and vacation periods with the current ELS ones. Each step returns False on its
    ''' first failure, and later steps are not run. RestartErrorMsg is set for the licence checks.
    ''' True is returned only after every step has finished.
    ''' </summary>
    Private Function Get_ELS_Config(ByRef DebugMsg As String) As Boolean
        Dim RetVal As Boolean

        Dim iLetzteAKunde As Integer
        Dim i As Integer

        Dim xUpdate As String
        Dim xtable As String
        Dim xfields As String
        Dim xwhere As String
        Dim xorderby As String
        Dim UbndW As Integer
        Dim UbndF As Integer
        Dim xValues(,) As String
        Dim NoRecords As Integer
        Dim WriteLog As Boolean
        Dim xerror As Boolean

        Dim ZeitPos As Integer

        ' One row is expected: UbndW=1 and UbndF=7 size the buffer for a single row of seven
        ' fields. The fields are read back from row 1, columns 1 to 7.
        xtable = "quadalin.VELS_Config"
        xfields = "kunden_seriennr,kunden_name,max_personen,max_user,max_mandanten,max_geraete,optionen"
        xwhere = ""
        xorderby = ""

        UbndW = 1
        UbndF = 7
        ReDim xValues(UbndW, UbndF)
        ' A failed read returns Nothing, which a Boolean function yields as False.
        If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfields, xwhere, xorderby, UbndF, UbndW, xValues, 0, NoRecords, WriteLog, DebugMsg, 0, 0) Then
            Erase xValues
            Return Nothing
        End If
        ' The message names the table ELS_Config, although the read above used VELS_Config.
        If NoRecords = 0 Then
            xtable = "quadalin.ELS_Config"
            MsgBox1(using1S(lg(69), xtable), MsgBoxStyle.Critical, "")
            Erase xValues
            Return Nothing
        End If

        ' These globals hold the licence values; MAX_LESER takes max_geraete.
        KUNDEN_SERIENNR = xValues(1, 1)
        KUNDEN_NAME = xValues(1, 2)
        MAX_PERSON = valI(xValues(1, 3))
        MAX_USER = valI(xValues(1, 4))
        MAX_MANDANT = valI(xValues(1, 5))
        MAX_LESER = valI(xValues(1, 6))
        OPTIONEN = valI(xValues(1, 7))

        Erase xValues

        ' Upsert: the update is tried first, and when it reports xerror the same values are
        ' inserted as a new row instead. Text values pass through AddHk, and numbers are written
        ' as plain digits.
        xtable = "quadalin.ITT_Config"
        xUpdate = using1S("update # set ", xtable)
        xUpdate = xUpdate & "Kunden_SerienNr=" & AddHk(KUNDEN_SERIENNR)
        xUpdate = xUpdate & ",Kunden_Name=" & AddHk(KUNDEN_NAME)
        xUpdate = xUpdate & ",Max_Personen=" & CStr(MAX_PERSON)
        xUpdate = xUpdate & ",Max_User=" & CStr(MAX_USER)
        xUpdate = xUpdate & ",Max_Mandanten=" & CStr(MAX_MANDANT)
        xUpdate = xUpdate & ",Max_Geraete=" & CStr(MAX_LESER)
        xUpdate = xUpdate & ",Optionen=" & CStr(OPTIONEN)
        If Not OdbcConITT.ODBC_ExecUpdateStatement(xtable, xUpdate, 100100, xerror, True, DebugMsg) Then
            Return False
        End If
        If xerror Then
            xUpdate = "insert into " & xtable & " values ("
            xUpdate = xUpdate & AddHk(KUNDEN_SERIENNR) & ","
            xUpdate = xUpdate & AddHk(KUNDEN_NAME) & ","
            xUpdate = xUpdate & CStr(MAX_PERSON) & ","
            xUpdate = xUpdate & CStr(MAX_USER) & ","
            xUpdate = xUpdate & CStr(MAX_MANDANT) & ","
            xUpdate = xUpdate & CStr(MAX_LESER) & ","
            xUpdate = xUpdate & CStr(OPTIONEN) & ")"
            If Not OdbcConITT.ODBC_ExecInsertStatement(xtable, xUpdate, 0, xerror, True, DebugMsg) Then
                Return False
            End If
        End If

        ' A serial of exactly 0-0-0 marks the demo version. The licence values have already been
        ' copied to ITT_Config at this point, but nothing after this check runs.
        If KUNDEN_SERIENNR = "0-0-0" Then
            RestartErrorMsg = Format2(lg(70), "DEMO-VERSION")
            DebugMsg = AddByCrLfTS(DebugMsg, RestartErrorMsg)
            Return False
        End If
        ' ANLAGEN_NR is the hex value of the characters before the first dash, minus the last four
        ' of them. Example: in 12345678-1-2 the dash is at position 9, Left takes 9-5=4
        ' characters, and 1234 read as hex gives 4660.
        ZeitPos = InStr(1, KUNDEN_SERIENNR, "-", CompareMethod.Text)
        If ZeitPos = 0 Then
            RestartErrorMsg = using1S("Error in customer serial number.! (#)", KUNDEN_SERIENNR)
            DebugMsg = AddByCrLfTS(DebugMsg, RestartErrorMsg)
            Return False
        End If
        ANLAGEN_NR = valHexStrI(Left(KUNDEN_SERIENNR, ZeitPos - 5))

        ' Bit &H2000 of OPTIONEN must be set, or the licence is rejected. Bits &H800 and &H1000
        ' then become bits 0 and 1 of PRO_TRSCONFIG. Example: &H3800 has all three bits and yields
        ' 3, &H2800 yields 1, and &H2000 alone yields 0.
        PRO_TRSCONFIG = 0
        If (OPTIONEN And &H2000) = &H2000 Then
            If (OPTIONEN And &H800) = &H800 Then
                PRO_TRSCONFIG = 1
            End If
            If (OPTIONEN And &H1000) = &H1000 Then
                PRO_TRSCONFIG = PRO_TRSCONFIG Or &H2
            End If
        Else
            RestartErrorMsg = lg(70)
            DebugMsg = AddByCrLfTS(DebugMsg, RestartErrorMsg)
            Return False
        End If

        ' Second ELS config row: language, object password, three label texts and the customer
        ' description, again read as one row.
        xtable = "quadalin.ELS_VarConfig"
        xfields = "S4,I4,C1,C2,C3,C8"
        xwhere = ""
        xorderby = ""
        UbndW = 1
        UbndF = 6
        ReDim xValues(UbndW, UbndF)
        If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, xfields, xwhere, xorderby, UbndF, UbndW, xValues, 0, NoRecords, WriteLog, DebugMsg, 0, 0) Then
            Erase xValues
            Return False
        End If
        If NoRecords = 0 Then
            MsgBox1(using1S(lg(69), xtable), MsgBoxStyle.Critical, "")
            Erase xValues
            Return False
        End If

        ELS_LANGUAGE = valI(xValues(1, 1))
        OBJECT_PWD = valI(xValues(1, 2))
        ' Empty label texts leave karte, leser and gruppe at their previous values instead of
        ' clearing them.
        If xValues(1, 3) <> "" Then karte = xValues(1, 3)
        If xValues(1, 4) <> "" Then leser = xValues(1, 4)
        If xValues(1, 5) <> "" Then gruppe = xValues(1, 5)
        KUNDE_BEZ = xValues(1, 6)
        Erase xValues
        ' Pending ITT work is committed before ITT_VarConfig is touched; a failed commit ends the
        ' function with False.
        If Not OdbcConITT.ODBC_Commit(DebugMsg) Then
            RetVal = True
            Return False
        End If

        ' Upsert of ITT_VarConfig. The fallback insert fills columns by position, so its list of
        ' values and nulls depends on the table's column order; a column added or moved would
        ' shift every later value.
        xtable = "quadalin.ITT_VarConfig"
        xUpdate = using1S("update # set ", xtable)
        xUpdate = xUpdate & "S3=" & CStr(PRO_TRSCONFIG)
        xUpdate = xUpdate & ",S4=" & CStr(ELS_LANGUAGE)
        xUpdate = xUpdate & ",I4=" & CStr(OBJECT_PWD)
        xUpdate = xUpdate & ",C1=" & AddHk(karte)
        xUpdate = xUpdate & ",C2=" & AddHk(leser)
        xUpdate = xUpdate & ",C3=" & AddHk(gruppe)
        xUpdate = xUpdate & ",C8=" & AddHk(KUNDE_BEZ)
        If Not OdbcConITT.ODBC_ExecUpdateStatement(xtable, xUpdate, 100100, xerror, True, DebugMsg) Then
            Return False
        End If
        If xerror Then
            xUpdate = "insert into " & xtable & " values ("
            xUpdate = xUpdate & "-1,0,"
            xUpdate = xUpdate & CStr(PRO_TRSCONFIG) & ","
            xUpdate = xUpdate & CStr(ELS_LANGUAGE) & ","
            xUpdate = xUpdate & "null,null,null,null,"
            xUpdate = xUpdate & "null,null,null," & CStr(OBJECT_PWD) & ","
            xUpdate = xUpdate & "null,null,null,null,"
            xUpdate = xUpdate & "null,null,null,null,"
            xUpdate = xUpdate & "null,null,null,null,"
            xUpdate = xUpdate & AddHk(karte) & ","
            xUpdate = xUpdate & AddHk(leser) & ","
            xUpdate = xUpdate & AddHk(gruppe) & ",null,"
            xUpdate = xUpdate & "null,null,null," & EncloseOrNull(KUNDE_BEZ)
            xUpdate = xUpdate & ")"
            If Not OdbcConITT.ODBC_ExecInsertStatement(xtable, xUpdate, 0, xerror, True, DebugMsg) Then
                Return False
            End If
        End If

        ' Reads back the ITT row. This picks up S1, S2 and C4, which only the device check below
        ' maintains, and reloads PRO_TRSCONFIG from S3 reduced to its low byte.
        xtable = "quadalin.ITT_VarConfig"
        xfields = "S1,S2,S3,C4"
        xwhere = ""
        xorderby = ""
        UbndW = 1
        UbndF = 4
        ReDim xValues(UbndW, UbndF)
        If Not OdbcConITT.ODBC_ReadXRowsXFields(xtable, xfields, xwhere, xorderby, UbndF, UbndW, xValues, 0, NoRecords, WriteLog, DebugMsg, 0, 0) Then
            Erase xValues
            Return False
        End If
        If NoRecords = 0 Then
            MsgBox1(using1S(lg(69), xtable), MsgBoxStyle.Critical, "")
            Erase xValues
            Return False
        End If

        ITT_DEVICE_NR = valI(xValues(1, 1))
        ITT_GROUP_ID = valI(xValues(1, 2))
        PRO_TRSCONFIG = CType(valI(xValues(1, 3)) And &HFF, Byte)
        ITT_DEVICE_DESC = xValues(1, 4)
        Erase xValues

        ' Resolves this installation's own device from DeviceTyp2 and DeviceSNr8, with single
        ' quotes doubled for the SQL literals. It then reads that device's description and holiday
        ' calendar, the handheld it is assigned to, and that handheld's DX_S4 group ID. Each
        ' lookup reports failure through RetVal, which ends the function.
        xtable = "quadalin.Devices"
        xfields = "DeviceNr"
        xwhere = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(DeviceTyp2, "'", "''"), Replace(DeviceSNr8, "'", "''"))
        Dim xDeviceNr As Integer = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, RetVal, DebugMsg)
        If RetVal Then Return False

        xfields = "Beschreibung"
        xwhere = WhereDeviceNr(xDeviceNr)
        Dim xDevDesc As String = OdbcConELS.ODBC_Get_Field(xtable, xfields, xwhere, RetVal, DebugMsg, False)
        If RetVal Then Return False

        xfields = "FTagKalenderNr"
        Dim xFTagKalenderNr As Integer
        xFTagKalenderNr = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, RetVal, DebugMsg)
        If RetVal Then Return False

        ' xwhere still selects the device found above, so this reads the HandheldNr that device is
        ' assigned to.
        xtable = "quadalin.Device_Zuordnung"
        xfields = "HandheldNr"
        Dim xHandheldNr As Integer
        xHandheldNr = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, RetVal, DebugMsg)
        If RetVal Then Return False

        xtable = "quadalin.Devices"
        xfields = "DX_S4"
        xwhere = WhereDeviceNr(xHandheldNr)
        Dim xGroupID As Integer
        xGroupID = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, RetVal, DebugMsg)
        If RetVal Then Return False

        ' ITT_VarConfig is rewritten only when one of these four values differs from what ITT
        ' holds, so an unchanged setup causes no update and no debug lines.
        If ITT_DEVICE_NR <> xDeviceNr OrElse _
           ITT_GROUP_ID <> xGroupID OrElse _
           FTagKalenderNr <> xFTagKalenderNr OrElse _
           ITT_DEVICE_DESC <> xDevDesc Then

            ITT_DEVICE_NR = xDeviceNr
            ITT_GROUP_ID = xGroupID
            FTagKalenderNr = xFTagKalenderNr
            ITT_DEVICE_DESC = xDevDesc

            xtable = "quadalin.ITT_VarConfig"
            xUpdate = using1S("update # set ", xtable)
            xUpdate = xUpdate & "S1=" & CStr(ITT_DEVICE_NR)
            xUpdate = xUpdate & ",S2=" & CStr(ITT_GROUP_ID)
            xUpdate = xUpdate & ",S5=" & CStr(FTagKalenderNr)
            xUpdate = xUpdate & ",C4=" & AddHk(ITT_DEVICE_DESC)
            If Not OdbcConITT.ODBC_ExecUpdateStatement(xtable, xUpdate, 0, xerror, True, DebugMsg) Then
                Return False
            End If

            DebugMsg = AddByCrLfTS(DebugMsg, "ITT_DEVICE_NR = " & CStr(ITT_DEVICE_NR))
            DebugMsg = AddByCrLfTS(DebugMsg, "ITT_AREA(GROUP)_ID = " & CStr(ITT_GROUP_ID))
            DebugMsg = AddByCrLfTS(DebugMsg, "FTagKalenderNr = " & CStr(FTagKalenderNr))
            DebugMsg = AddByCrLfTS(DebugMsg, "ITT_DEVICE_DESC = " & ITT_DEVICE_DESC)
        End If

        ' Time zones are replaced, not merged: ITT's table is emptied first, then filled from ELS.
        ' ZzoneDa is cleared so its marks reflect only this copy.
        xtable = "quadalin.Zeitzonen"
        xUpdate = "delete from " & xtable
        If Not OdbcConITT.ODBC_ExecDeleteStatement(xtable, xUpdate, 100100, xerror, True, DebugMsg) Then
            RetVal = True
            Return False
        End If

        Array.Clear(ZzoneDa, 0, ZzoneDa.Length)

        ' At most 31 rows (UbndW=31) with ZeitzonenNr below 32 are copied. The zone number itself
        ' indexes ZzoneDa and Fill_ZZoneMinuten.
        xfields = "ZeitzonenNr,ZeitenString,ZeitenString2"
        xwhere = "where ZeitzonenNr < 32"
        xorderby = "order by ZeitzonenNr"
        UbndW = 31
        UbndF = 3
        ReDim xValues(UbndW, UbndF)
        If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                xfields, _
                xwhere, _
                xorderby, _
                UbndF, _
                UbndW, _
                xValues, _
                100, _
                NoRecords, _
                WriteLog, _
                DebugMsg, _
                0, _
                0) Then
            RetVal = True
            Return False
        End If

        ' The inserts pass False where the upserts above pass True, and the set is committed once
        ' below. A failed insert rolls back the uncommitted work and ends the function.
        For i = 1 To NoRecords
            xUpdate = "insert into " & xtable & " values ("
            xUpdate = xUpdate & xValues(i, 1) & ","
            xUpdate = xUpdate & AddHk(xValues(i, 2)) & ","
            xUpdate = xUpdate & AddHk(xValues(i, 3)) & ")"
            If Not OdbcConITT.ODBC_ExecInsertStatement(xtable, xUpdate, 0, xerror, False, DebugMsg) Then
                OdbcConITT.ODBC_Rollback(DebugMsg)
                RetVal = True
                Return False
            End If
            iLetzteAKunde = valI(xValues(i, 1))
            ZzoneDa(iLetzteAKunde) = True
            Fill_ZZoneMinuten(iLetzteAKunde, xValues(i, 2), xValues(i, 3))
        Next
        ' Zones 1 to 31 that ELS lacks still get minute data: an all-zero pattern of 168
        ' characters (24*7) and one of 96 (24*4). Example: if ELS has only zones 1 and 5, zones
        ' 2-4 and 6-31 are filled with zeros.
        Dim xZ1 As String = StringS("0", (24 * 7))
        Dim xZ2 As String = StringS("0", (24 * 4))
        For i = 1 To 31
            If ZzoneDa(i) = False Then
                Fill_ZZoneMinuten(i, xZ1, xZ2)    'empty ZE (TFmuster)
            End If
        Next

        If Not OdbcConITT.ODBC_Commit(DebugMsg) Then
            OdbcConITT.ODBC_Rollback(DebugMsg)
            RetVal = True
            Return False
        End If

        ' Holidays are replaced the same way. Only those of this device's calendar
        ' (FTagKalenderNr) dated after now are copied, and each row gets a trailing constant 1. If
        ' none qualify, the ITT table is left empty.
        xtable = "quadalin.Feiertage"
        xUpdate = "delete from " & xtable
        If Not OdbcConITT.ODBC_ExecDeleteStatement(xtable, xUpdate, 100100, xerror, True, DebugMsg) Then
            RetVal = True
            Return False
        End If
        xfields = "FeiertagsNr,Datum"
        xwhere = "where FTagKalenderNr=" & CStr(FTagKalenderNr)
        xwhere = xwhere & " and Datum > " & OdbcConELS.Convert_DateTime(DateToDateTimeDB(Now()))
        xorderby = "order by FeiertagsNr"
        ' The count sizes the buffer exactly. The number of rows actually read comes back in
        ' iLetzteAKunde, which bounds the insert loop.
        NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, RetVal, DebugMsg)
        If RetVal Then Return False
        If NoRecords > 0 Then
            UbndF = 2
            ReDim xValues(NoRecords, UbndF)
            If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                    xfields, _
                    xwhere, _
                    xorderby, _
                    UbndF, _
                    NoRecords, _
                    xValues, _
                    100, _
                    iLetzteAKunde, _
                    WriteLog, _
                    DebugMsg, _
                    0, _
                    0) Then
                RetVal = True
                Return False
            End If
            For i = 1 To iLetzteAKunde
                xUpdate = "insert into " & xtable & " values ("
                xUpdate = xUpdate & xValues(i, 1) & ","
                xUpdate = xUpdate & AddHk(xValues(i, 2)) & ","
                xUpdate = xUpdate & "1)"
                If Not OdbcConITT.ODBC_ExecInsertStatement(xtable, xUpdate, 0, xerror, False, DebugMsg) Then
                    OdbcConITT.ODBC_Rollback(DebugMsg)
                    RetVal = True
                    Return False
                End If
            Next
            If Not OdbcConITT.ODBC_Commit(DebugMsg) Then
                OdbcConITT.ODBC_Rollback(DebugMsg)
                RetVal = True
                Return False
            End If
        End If

        ' Vacation periods follow the same pattern but are filtered on their end date DatumBis, so
        ' a period that is already running is still copied.
        xtable = "quadalin.Ferientage"
        xUpdate = "delete from " & xtable
        If Not OdbcConITT.ODBC_ExecDeleteStatement(xtable, xUpdate, 100100, xerror, True, DebugMsg) Then
            RetVal = True
            Return False
        End If
        xfields = "FerienNr,DatumVon,DatumBis"
        xwhere = "where FTagKalenderNr=" & CStr(FTagKalenderNr)
        xwhere = xwhere & " and DatumBis > " & OdbcConELS.Convert_DateTime(DateToDateTimeDB(Now()))
        xorderby = "order by FerienNr"
        NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, RetVal, DebugMsg)
        If RetVal Then Return False
        If NoRecords > 0 Then
            UbndF = 3
            ReDim xValues(NoRecords, UbndF)
            If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                    xfields, _
                    xwhere, _
                    xorderby, _
                    UbndF, _
                    NoRecords, _
                    xValues, _
                    100, _
                    iLetzteAKunde, _
                    WriteLog, _
                    DebugMsg, _
                    0, _
                    0) Then
                RetVal = True
                Return False
            End If
            For i = 1 To iLetzteAKunde
                xUpdate = "insert into " & xtable & " values ("
                xUpdate = xUpdate & xValues(i, 1) & ","
                xUpdate = xUpdate & AddHk(xValues(i, 2)) & ","
                xUpdate = xUpdate & AddHk(xValues(i, 3)) & ")"
                If Not OdbcConITT.ODBC_ExecInsertStatement(xtable, xUpdate, 0, xerror, False, DebugMsg) Then
                    OdbcConITT.ODBC_Rollback(DebugMsg)
                    RetVal = True
                    Return False
                End If
            Next
            If Not OdbcConITT.ODBC_Commit(DebugMsg) Then
                OdbcConITT.ODBC_Rollback(DebugMsg)
                RetVal = True
                Return False
            End If
        End If

        Return True
    End Function
#End Region

#Region " Group-/Single-ID assignments "
    ''' <summary>
    ''' Sets one column of a quadalin.Devices row in ELS. The literal string NULL stands for SQL
    ''' null; any other value is quoted with AddHk. DoCommit is passed on to the update call.
    ''' Returns True only when ODBC_ExecUpdateStatement succeeds.
    ''' </summary>
    Private Function ELS_UpdateX_DeviceFeldX(ByVal DeviceNr As Integer, _
                                             ByVal xfield As String, _
                                             ByVal xset As String, _
                                             ByVal DoCommit As Boolean, _
                                             ByRef DebugMsg As String) As Boolean

        Dim RetVal As Boolean = False
        Dim xerror As Boolean
        Dim xtable As String
        Dim xwhere As String
        Dim xUpdate As String
        Dim xSetField As String

        xtable = "quadalin.Devices"
        xwhere = WhereDeviceNr(DeviceNr)

        If xset = "NULL" Then
            xSetField = using1S("#=null", xfield)
        Else
            xSetField = using2S("#=#", xfield, AddHk(xset))
        End If

        xUpdate = using2S("update # set # ", xtable, xSetField)
        xUpdate = xUpdate & xwhere
        ' The empty Then branch leaves RetVal False on failure; success is handled by the Else.
        If Not OdbcConELS.ODBC_ExecUpdateStatement(xtable, xUpdate, 0, xerror, DoCommit, DebugMsg) Then
        Else
            RetVal = True
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Maps PRO_TRSCONFIG to the number of group-ID (area) slots: 0 gives 260, 1 gives 160, 2 gives
    ''' 80, and anything else 0. For each value 0 to 3, these slots and Get_MaxSingleIDs make 13
    ''' blocks in Build_TrsProgData: 260/20=13, 160/20+25/5=8+5, 80/20+45/5=4+9, and 0+65/5=13.
    ''' </summary>
    Private Function Get_MaxGroupIDs() As Integer
        Dim RetVal As Integer
        Select Case PRO_TRSCONFIG
            Case 0
                RetVal = 260
            Case 1
                RetVal = 160
            Case 2
                RetVal = 80
            Case Else
                RetVal = 0
        End Select
        Return RetVal
    End Function

    ''' <summary>
    ''' Maps PRO_TRSCONFIG to the number of single-ID slots: 1 gives 25, 2 gives 45, 3 gives 65,
    ''' otherwise 0. Every five slots make one block in Build_TrsProgData.
    ''' </summary>
    Private Function Get_MaxSingleIDs() As Integer
        Dim RetVal As Integer
        Select Case PRO_TRSCONFIG
            Case 1
                RetVal = 25
            Case 2
                RetVal = 45
            Case 3
                RetVal = 65
            Case Else
                RetVal = 0
        End Select
        Return RetVal
    End Function

    ''' <summary>
    ''' Works through the person's rights in read order and prefers one group entry per area
    ''' (handheld) over one single entry per device. A group entry needs an area group ID within 1
    ''' to GroupIDMax and a usable area time zone for the person. Every other right becomes a single
    ''' entry, or a failed one once SingleIDMax single slots are used. Rights covered by a group
    ''' entry are zeroed in xNoAuth so the loop skips them when it reaches them.
    ''' </summary>
    Private Function PRO_GetDeviceRechte(ByVal StammNr As Integer, _
                                         ByVal GroupIDMax As Integer, _
                                         ByVal SingleIDMax As Integer, _
                                         ByRef GroupIDArray(,) As Integer, _
                                         ByRef SingleIDArray(,) As Integer, _
                                         ByRef SingleIDFailedArray(,) As Integer, _
                                         ByRef gIDs As Integer, _
                                         ByRef sIDs As Integer, _
                                         ByRef DbError As Boolean, _
                                         ByRef DebugMsg As String) As Integer

        Dim xGrpCnt As Integer
        Dim WriteLog As Boolean
        Dim xAuthCnt As Integer
        Dim FailGr As Integer
        Dim xZuoTz As Integer
        Dim xFailCnt As Integer
        Dim xTz As Integer
        Dim zDeviceNr As Integer
        Dim FailTz2 As Integer
        Dim xFailed(,) As Integer
        Dim xGruppe As Integer
        Dim a As Integer
        Dim ax As Integer
        Dim idx As Integer
        Dim FailIdx As Integer
        Dim xNoAuth(,) As String
        Dim xGrDa(,) As String
        Dim xValues(,) As String
        Dim AllowedTrsTypes_View As String
        Dim xfields As String
        Dim xorder As String
        Dim UbndF As Integer
        Dim NoRecords As Integer
        Dim NoAuth As Integer
        Dim Hhld As Integer
        Dim zTz As Integer
        Dim DoNewG As Boolean
        Dim FailTz As Integer
        Dim xDevNrStr As String
        Dim xDevDesc As String
        Dim xGrDesc As String
        Dim GruppenNr As String
        Dim x As Integer
        Dim xtable As String
        Dim xwhere As String

        '//////////////////////////////////////////////////////////////////////////////////
        'Return = no. of authorisations that can NOT be assigned (= FAILURE)

        'Outputs:
        ' GroupIDArray(,)
        ' -> must be initialized by caller !
        ' -> can contain up to "gIDs" entries (group-id, area device, timezone).
        ' SingleIDArray(,)
        ' -> must be initialized by caller !
        ' -> can contain up to "sIDs" pairs of numbers (device, timezone).
        ' SingleIDFailedArray(,)
        ' -> is dimensioned here, one row per authorisation found.
        ' -> contains up to returncode of function pairs of numbers.

        'Inputs:
        ' StammNr
        ' -> Stammdata-Number
        ' -> used to get all authorisations (devices + timezones) of the transponder.
        ' GroupIDMax
        ' -> maximum number of group-ids that can be handled with the actual configuration
        ' SingleIDMax
        ' -> maximum number of single-ids that can be handled with the actual configuration
        ' DbError
        ' -> sub sets it when an error occurs
        ' DebugMsg
        ' -> sub adds info summaries in debug mode only.

        '//////////////////////////////////////////////////////////////////////////////////

        '//////////////////////////////////////////////////////////////////////////
        'Find all authorisations (devices + timezones) for that StammNr (person)
        'and assign them to a group-id or a single-id.
        '//////////////////////////////////////////////////////////////////////////

        xtable = "quadalin.VDevice_Rechte"
        ' Only rights on devices of these types are considered. The same list limits the
        ' area-member count below and the checks in PRO_AssignGroupID and PRO_CheckGroupIDs.
        AllowedTrsTypes_View = "'21','22','36','3F','41','47','49','4B','4D','4F'"
        xwhere = using2S("where StammNr=# and DeviceTyp in (#)", CStr(StammNr), AllowedTrsTypes_View)
        NoAuth = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
        ' No rights, or a failed count, jumps to the end of the function. It then returns 0 and
        ' leaves gIDs, sIDs and the failed array as the caller set them.
        If DbError Or NoAuth = 0 Then GoTo PRO_GetDeviceRechte_error

        xfields = "DeviceNr,ZeitzonenNr"
        xorder = ""
        UbndF = 2
        ReDim xNoAuth(NoAuth, UbndF)
        If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                     xfields, _
                     xwhere, _
                     xorder, _
                     UbndF, _
                     NoAuth, _
                     xNoAuth, _
                     0, _
                     xAuthCnt, _
                     WriteLog, _
                     DebugMsg, _
                     0, _
                     0) Then
            DbError = True
            GoTo PRO_GetDeviceRechte_error
        End If

        '//////////////////////////////////////////////////////////////////////////
        ReDim SingleIDFailedArray(xAuthCnt, 1)
        ' SingleIDFailedArray has one row per right read, so there is room even if every right
        ' fails. Build_TrsProgData later takes its upper bound as the number of rights.
        For a = 1 To xAuthCnt
            zDeviceNr = valI(xNoAuth(a, 1))
            zTz = valI(xNoAuth(a, 2))
            ' A zero device number marks a right already covered by an earlier group entry, or a
            ' row without a device.
            If zDeviceNr = 0 Then Continue For
            ' Once all group slots are used, no lookup is done: the right goes straight to a
            ' single slot, or to the failed list if those are full too. With GroupIDMax 0, every
            ' right takes this path.
            If xGrpCnt >= GroupIDMax Then
                If xZuoTz >= SingleIDMax Then
                    'fehlgeschlagene einzel-id'listen aufbauen
                    xFailCnt += 1
                    SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                    SingleIDFailedArray(xFailCnt, 1) = zTz
                    Continue For
                Else
                    xZuoTz += 1
                    'neue zuordnungen eintragen in einzel-id'listen
                    SingleIDArray(xZuoTz, 0) = zDeviceNr
                    SingleIDArray(xZuoTz, 1) = zTz
                    Continue For
                End If
            End If

            ' Device_Zuordnung gives the handheld (area) the device belongs to. A result of 0
            ' means no area, so the right can only be a single entry.
            xtable = "quadalin.Device_Zuordnung"
            xwhere = WhereDeviceNr(zDeviceNr)
            Hhld = OdbcConELS.ODBC_Get_Result(xtable, "HandheldNr", xwhere, DbError, DebugMsg)
            If DbError Then GoTo PRO_GetDeviceRechte_error
            If Hhld = 0 Then
                If xZuoTz >= SingleIDMax Then
                    'fehlgeschlagene einzel-id'listen aufbauen
                    xFailCnt += 1
                    SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                    SingleIDFailedArray(xFailCnt, 1) = zTz
                    Continue For
                Else
                    xZuoTz += 1
                    'neue zuordnungen eintragen in einzel-id'listen
                    SingleIDArray(xZuoTz, 0) = zDeviceNr
                    SingleIDArray(xZuoTz, 1) = zTz
                    Continue For
                End If
            End If

            xtable = "quadalin.Devices"
            xfields = "DX_S4"
            xwhere = WhereDeviceNr(Hhld)
            xGruppe = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, DbError, DebugMsg)
            If DbError Then GoTo PRO_GetDeviceRechte_error
            ' The area's group ID is its DX_S4 value. A value below 1 or above GroupIDMax means no
            ' usable group slot.
            If xGruppe < 1 Or xGruppe > GroupIDMax Then
                If xZuoTz >= SingleIDMax Then
                    'fehlgeschlagene einzel-id'listen aufbauen
                    xFailCnt += 1
                    SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                    SingleIDFailedArray(xFailCnt, 1) = zTz
                    Continue For
                Else
                    xZuoTz += 1
                    'neue zuordnungen eintragen in einzel-id'listen
                    SingleIDArray(xZuoTz, 0) = zDeviceNr
                    SingleIDArray(xZuoTz, 1) = zTz
                    Continue For
                End If
            End If

            ' The person's group assignments on this area decide the area time zone xTz. An xTz of
            ' 0 means the right cannot be expressed through the group.
            xtable = "quadalin.VStamms_GpZuordnung"
            xwhere = using2I("where StammNr=# and DeviceNr=#", StammNr, Hhld)
            NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
            If DbError Then GoTo PRO_GetDeviceRechte_error
            If NoRecords = 0 Then
                xTz = 0
            Else
                xfields = "GruppenNr,ZeitzonenNr"
                xorder = "order by GruppenNr"
                UbndF = 2
                ReDim xGrDa(NoRecords, UbndF)
                If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                             xfields, _
                             xwhere, _
                             xorder, _
                             UbndF, _
                             NoRecords, _
                             xGrDa, _
                             0, _
                             FailGr, _
                             WriteLog, _
                             DebugMsg, _
                             0, _
                             0) Then
                    DbError = True
                    GoTo PRO_GetDeviceRechte_error
                End If
                ' With several assignment rows, xTz keeps this right's zone only if every row
                ' carries that same zone; one differing row makes it 0. With a single row, that
                ' row's zone is used directly.
                Select Case FailGr
                    Case Is > 1
                        xTz = zTz
                        For ax = 1 To FailGr
                            If xGrDa(ax, 2) <> CStr(zTz) Then
                                xTz = 0
                                Exit For
                            End If
                        Next
                        ' In debug mode the conflicting assignments are listed with group, device
                        ' and area descriptions. A lookup error here aborts the whole function.
                        If DO_DEBUGMODE Then
                            GruppenNr = ""
                            For ax = 1 To FailGr
                                x = valI(xGrDa(ax, 1))
                                xGrDesc = Get_ELS_GruppenDesc(CStr(x), DbError, DebugMsg)
                                If DbError Then GoTo PRO_GetDeviceRechte_error
                                GruppenNr = AddByCrLf(GruppenNr, Format2("Group-ID: " & CStr(x), xGrDesc))
                            Next
                            xDevDesc = Get_ELS_DeviceDesc(CStr(zDeviceNr), DbError, DebugMsg)
                            If DbError Then GoTo PRO_GetDeviceRechte_error
                            xGrDesc = Format2("Device-ID: " & CStr(zDeviceNr), xDevDesc)
                            xDevDesc = Get_ELS_DeviceDesc(CStr(Hhld), DbError, DebugMsg)
                            If DbError Then GoTo PRO_GetDeviceRechte_error
                            xGrDesc = AddByCrLf(xGrDesc, using1S("More than 1 group assignment to area: # found.!", AddHk(xDevDesc)))
                            xGrDesc = AddByCrLf(xGrDesc, GruppenNr)
                            DebugMsg = AddByCrLf(DebugMsg, xGrDesc)
                        End If
                    Case Else
                        xTz = valI(xGrDa(1, 2))
                End Select
            End If

            If xTz = 0 Then
                If xZuoTz >= SingleIDMax Then
                    'fehlgeschlagene einzel-id'listen aufbauen
                    xFailCnt += 1
                    SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                    SingleIDFailedArray(xFailCnt, 1) = zTz
                    Continue For
                Else
                    xZuoTz += 1
                    'neue zuordnungen eintragen in einzel-id'listen
                    SingleIDArray(xZuoTz, 0) = zDeviceNr
                    SingleIDArray(xZuoTz, 1) = zTz
                    Continue For
                End If
            End If

            ' Counts the other allowed devices on the same area, excluding this one, to see
            ' whether a group entry could cover more than this right.
            xtable = "quadalin.VDevice_Zuordnung"
            xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(Hhld), AllowedTrsTypes_View)
            xwhere = xwhere & using1I(" and not (DeviceNr=#)", zDeviceNr)
            NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
            If DbError Then GoTo PRO_GetDeviceRechte_error
            ' This device is alone on its area. If its zone equals the area zone, it becomes a
            ' group entry. Otherwise it needs a single entry for its own zone, and the area still
            ' gets a group entry with xTz; both are added only when a single slot is free.
            If NoRecords = 0 Then
                If xGrpCnt >= GroupIDMax Then
                    If xZuoTz >= SingleIDMax Then
                        'fehlgeschlagene einzel-id'listen aufbauen
                        xFailCnt += 1
                        SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                        SingleIDFailedArray(xFailCnt, 1) = zTz
                        Continue For
                    Else
                        xZuoTz += 1
                        'neue zuordnungen eintragen in einzel-id'listen
                        SingleIDArray(xZuoTz, 0) = zDeviceNr
                        SingleIDArray(xZuoTz, 1) = zTz
                        Continue For
                    End If
                Else
                    If zTz = xTz Then
                        xGrpCnt += 1
                        GroupIDArray(xGrpCnt, 0) = xGruppe
                        GroupIDArray(xGrpCnt, 1) = Hhld
                        GroupIDArray(xGrpCnt, 2) = xTz
                        Continue For
                    Else
                        If xZuoTz >= SingleIDMax Then
                            'fehlgeschlagene einzel-id'listen aufbauen
                            xFailCnt += 1
                            SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                            SingleIDFailedArray(xFailCnt, 1) = zTz
                            Continue For
                        Else
                            xZuoTz += 1
                            'neue zuordnungen eintragen in einzel-id'listen
                            SingleIDArray(xZuoTz, 0) = zDeviceNr
                            SingleIDArray(xZuoTz, 1) = zTz
                            xGrpCnt += 1
                            GroupIDArray(xGrpCnt, 0) = xGruppe
                            GroupIDArray(xGrpCnt, 1) = Hhld
                            GroupIDArray(xGrpCnt, 2) = xTz
                            Continue For
                        End If
                    End If
                End If
            End If

            ' The area has further devices. They are collected with this right in xFailed: row 0
            ' holds the current right, and rows 1 to FailGr hold the others, each with device,
            ' zone and its row in xNoAuth.
            xtable = "quadalin.VDevice_Zuordnung"
            xfields = "DeviceNr"
            xorder = ""
            UbndF = 1
            ReDim xValues(NoRecords, UbndF)
            If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                                                    xfields, _
                                                    xwhere, _
                                                    xorder, _
                                                    UbndF, _
                                                    NoRecords, _
                                                    xValues, _
                                                    0, _
                                                    FailGr, _
                                                    WriteLog, _
                                                    DebugMsg, _
                                                    0, _
                                                    0) Then
                DbError = True
                GoTo PRO_GetDeviceRechte_error
            End If

            ReDim xFailed(FailGr, 2)
            xFailed(0, 0) = zDeviceNr
            xFailed(0, 1) = zTz
            xFailed(0, 2) = a
            FailTz2 = 0
            DoNewG = True
            ' FailTz2 counts the area devices the person also holds rights for; a device without a
            ' matching right keeps zeros in its row. DoNewG stays True only if every matched zone
            ' equals this right's zone.
            For FailIdx = 1 To FailGr
                xDevNrStr = xValues(FailIdx, 1)
                For idx = 1 To xAuthCnt
                    If xNoAuth(idx, 1) = xDevNrStr Then
                        xFailed(FailIdx, 0) = valI(xDevNrStr)
                        xFailed(FailIdx, 2) = idx
                        FailTz = valI(xNoAuth(idx, 2))
                        xFailed(FailIdx, 1) = FailTz
                        If FailTz <> zTz Then DoNewG = False
                        FailTz2 += 1
                        Exit For
                    End If
                Next
            Next

            ' A group entry is tried only when the person holds rights on every device of the area
            ' and a group slot is free. Example: area group 5 with devices D1, D2 and D3, all held
            ' with zone 3, and xTz 3 gives one entry (5, area, 3) and zeroes the rights for D2 and
            ' D3.
            If FailTz2 = FailGr AndAlso xGrpCnt < GroupIDMax Then
                If DoNewG AndAlso zTz = xTz Then
                    xGrpCnt += 1
                    GroupIDArray(xGrpCnt, 0) = xGruppe
                    GroupIDArray(xGrpCnt, 1) = Hhld
                    GroupIDArray(xGrpCnt, 2) = zTz
                    For FailIdx = 1 To FailGr
                        idx = xFailed(FailIdx, 2)
                        xNoAuth(idx, 1) = "0"
                    Next
                    Continue For
                End If
                ' Otherwise the area still gets a group entry with xTz if every right whose zone
                ' differs from xTz (row 0 included) fits into the free single slots. Example: D3
                ' held with zone 4 while xTz is 3 needs one free slot, and then (5, area, 3) plus
                ' the single entry (D3, 4) are stored.
                FailTz2 = 0
                For FailIdx = 0 To FailGr
                    FailTz = xFailed(FailIdx, 1)
                    If FailTz <> xTz Then FailTz2 += 1
                Next
                If (SingleIDMax - xZuoTz) >= FailTz2 Then
                    xGrpCnt += 1
                    GroupIDArray(xGrpCnt, 0) = xGruppe
                    GroupIDArray(xGrpCnt, 1) = Hhld
                    GroupIDArray(xGrpCnt, 2) = xTz
                    For FailIdx = 0 To FailGr
                        FailTz = xFailed(FailIdx, 1)
                        If FailTz <> xTz Then
                            zDeviceNr = xFailed(FailIdx, 0)
                            zTz = xFailed(FailIdx, 1)
                            If xZuoTz >= SingleIDMax Then
                                'fehlgeschlagene einzel-id'listen aufbauen
                                xFailCnt += 1
                                SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                                SingleIDFailedArray(xFailCnt, 1) = zTz
                            Else
                                xZuoTz += 1
                                'neue zuordnungen eintragen in einzel-id'listen
                                SingleIDArray(xZuoTz, 0) = zDeviceNr
                                SingleIDArray(xZuoTz, 1) = zTz
                            End If
                        End If
                        ' Row 0 is the current right and is not zeroed; later rows are, so the
                        ' outer loop skips them.
                        If FailIdx > 0 Then
                            idx = xFailed(FailIdx, 2)
                            xNoAuth(idx, 1) = "0"
                        End If
                    Next
                    Continue For
                End If
            End If

            ' No group entry is possible. Every matched device of the area, this right included,
            ' becomes a single or failed entry; unmatched rows hold device 0 and are skipped.
            For FailIdx = 0 To FailGr
                zDeviceNr = xFailed(FailIdx, 0)
                If zDeviceNr > 0 Then
                    zTz = xFailed(FailIdx, 1)
                    If xZuoTz >= SingleIDMax Then
                        'fehlgeschlagene einzel-id'listen aufbauen
                        xFailCnt += 1
                        SingleIDFailedArray(xFailCnt, 0) = zDeviceNr
                        SingleIDFailedArray(xFailCnt, 1) = zTz
                    Else
                        xZuoTz += 1
                        'neue zuordnungen eintragen in einzel-id'listen
                        SingleIDArray(xZuoTz, 0) = zDeviceNr
                        SingleIDArray(xZuoTz, 1) = zTz
                    End If
                    If FailIdx > 0 Then
                        idx = xFailed(FailIdx, 2)
                        xNoAuth(idx, 1) = "0"
                    End If
                End If
            Next
        Next

        ' Only this path writes the counts back. The return value is the number of rights in the
        ' failed list.
        gIDs = xGrpCnt
        sIDs = xZuoTz
        Return xFailCnt

' Exit for errors and for no rights. The function ends without a Return and yields the Integer
' default 0, so callers tell a failure from a complete assignment only by DbError.
PRO_GetDeviceRechte_error:
    End Function

    ''' <summary>
    ''' Gives the area device ZuoDeviceNr a DX_S4 group ID and returns it. It returns 0 when the
    ''' configuration has no group slots, when no ID is free, or on error (with DbError set). It
    ''' first tries one above the highest ID held by any FF device. When that exceeds
    ''' Get_MaxGroupIDs, it frees the IDs of FF devices with no attached allowed devices and takes
    ''' the lowest unused ID. Example with 80 slots: a highest ID of 57 gives 58, while a highest ID
    ''' of 80 starts the reclaim scan.
    ''' </summary>
    Private Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, _
                                       ByRef DbError As Boolean, _
                                       ByRef DebugMsg As String) As Integer

        Dim WriteLog As Boolean
        Dim ValueCnt As Integer

        Select Case PRO_TRSCONFIG
            Case 0, 1, 2    'PRO Trs vorhanden
            Case Else       'tz karte
                Return 0
        End Select

        '////////////////////////////////////////////////////////////////////////////////
        'find & assign a new or better existing group-id to the given device-number
        '////////////////////////////////////////////////////////////////////////////////

        Dim xDevDesc As String
        Dim vDevNr As Integer
        Dim LastG As Boolean()
        Dim xGroupID As Integer
        Dim xMaxG As Integer
        Dim xMinG As Integer
        Dim i As Integer
        Dim UbndF As Integer
        Dim NoRecords As Integer
        Dim xInfo As String
        Dim ZuoCnt As Integer
        Dim xValues(,) As String
        Dim xFF As String
        Dim xfields As String
        Dim xorder As String

        ' The highest DX_S4 among FF devices with a value set; the candidate ID is one above it.
        Dim xtable As String = "quadalin.Devices"
        xfields = "max(DX_S4)"
        xFF = AddHk("FF")
        Dim xwhere As String = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xFF)
        xGroupID = OdbcConELS.ODBC_Get_Result(xtable, xfields, xwhere, DbError, DebugMsg)
        If DbError Then GoTo PRO_AssignGroupID_Error

        xMaxG = Get_MaxGroupIDs()
        If xMaxG = 0 Then Return 0

        xGroupID += 1
        If xGroupID > xMaxG Then
            'sind alle zuordnungen gueltig? sonst freiraeumen fuer neu auszuteilende gruppen-nr's
            ReDim LastG(xMaxG)
            ' LastG(n) marks group ID n as in use. It has xMaxG+1 entries, so IDs 1 to xMaxG index
            ' it directly.
            xtable = "quadalin.Devices"
            xFF = AddHk("FF")
            xwhere = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xFF)
            NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
            If DbError Then GoTo PRO_AssignGroupID_Error
            If NoRecords > 0 Then
                xfields = "DeviceNr,DX_S4"
                xorder = ""
                UbndF = 2
                ReDim xValues(NoRecords, UbndF)
                If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                             xfields, _
                             xwhere, _
                             xorder, _
                             UbndF, _
                             NoRecords, _
                             xValues, _
                             0, _
                             ValueCnt, _
                             WriteLog, _
                             DebugMsg, _
                             0, _
                             0) Then
                    DbError = True
                    GoTo PRO_AssignGroupID_Error
                End If
                For i = 1 To ValueCnt
                    vDevNr = valI(xValues(i, 1))
                    xGroupID = valI(xValues(i, 2))
                    xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(vDevNr), "'21','22','36','3F','41','47','49','4B','4D','4F'")
                    ZuoCnt = OdbcConELS.ODBC_Get_Count("quadalin.VDevice_Zuordnung", xwhere, 0, DbError, DebugMsg)
                    If DbError Then GoTo PRO_AssignGroupID_Error
                    ' An FF device with no attached allowed devices gives up its ID at once, and
                    ' the change is committed. Setting xGroupID and xMinG to 0 makes it mark slot
                    ' 0, which the search from 1 never reads.
                    If ZuoCnt = 0 Then
                        If Not ELS_UpdateX_DeviceFeldX(vDevNr, "DX_S4", "NULL", True, DebugMsg) Then
                            DbError = True
                            GoTo PRO_AssignGroupID_Error
                        End If
                        xGroupID = 0
                        xMinG = 0
                    Else
                        xMinG = 1
                    End If
                    If xGroupID < xMinG Or xGroupID > xMaxG Then Continue For
                    LastG(xGroupID) = True
                Next

            End If

            ' The lowest unmarked ID is taken. Example: with IDs 1-3 and 5-80 marked, the area
            ' gets 4.
            For i = 1 To xMaxG
                If LastG(i) = False Then
                    xGroupID = i
                    GoTo get_groupid
                End If
            Next

            'get device description
            xDevDesc = Get_ELS_DeviceDesc(CStr(ZuoDeviceNr), DbError, DebugMsg)
            If DbError Then GoTo PRO_AssignGroupID_Error
            ' No free ID: the area stays without DX_S4, so PRO_GetDeviceRechte turns its rights
            ' into single entries. Only DebugMsg records this.
            xInfo = using1I("The maximum number (#) of available AREA-IDs has been reached.", xMaxG) & vbCrLf
            xInfo = xInfo & using1S("Unable to assign an AREA-ID to area: '#'", xDevDesc)
            DebugMsg = AddByCrLf(DebugMsg, xInfo)

            Return 0
        End If

get_groupid:

        ' Writes and commits the chosen ID on the area device. A failed update sets DbError, and
        ' the function returns 0.
        If Not ELS_UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", CStr(xGroupID), True, DebugMsg) Then
            DbError = True
            GoTo PRO_AssignGroupID_Error
        End If

        Return xGroupID

' Error exit; the function yields the Integer default 0, with DbError set.
PRO_AssignGroupID_Error:
    End Function

    ''' <summary>
    ''' Gives every FF device that has no DX_S4 yet, but has at least one attached device of an
    ''' allowed type, a group ID through PRO_AssignGroupID. PRO_GetDeviceRechte can then build group
    ''' entries for it. The Static timing variables persist across calls on the same instance.
    ''' </summary>
    Private Sub PRO_CheckGroupIDs(ByRef DbError As Boolean, _
                                  ByRef DebugMsg As String)
        Static LetzterTest As Date
        Static TestDone As Boolean
        Dim x As Integer
        Dim TestNow As Date
        Dim xGruppenNr As Integer
        Dim i As Integer
        Dim UbndF As Integer
        Dim NoRecords As Integer
        Dim WriteLog As Boolean
        Dim ZuoCnt As Integer
        Dim ValueCnt As Integer
        Dim xValues(,) As String
        Dim xFF As String
        Dim xfields As String
        Dim xorder As String
        Dim xtable As String
        Dim xwhere As String

        '//////////////////////////////////////////////////////////////////////////////
        'find & assign a new or better existing group-id to any device that has not already a group assigned

        Select Case PRO_TRSCONFIG
            Case 0, 1, 2    'PRO Trs vorhanden
            Case Else       'tz karte
                Exit Sub
        End Select

        ' The first call always runs. After that a call runs only when at least 3 minutes have
        ' passed since the last run of the check.
        TestNow = DateTime.Now
        If TestDone Then
            If DateDiff(DateInterval.Minute, LetzterTest, TestNow) < 3 Then
                Exit Sub
            End If
        Else
            TestDone = True
        End If
        ' The time is recorded before the database work, so a failing run also waits three minutes
        ' before the next attempt.
        LetzterTest = TestNow

        xtable = "quadalin.Devices"
        xFF = AddHk("FF")
        xwhere = using1S("where DeviceTyp in (#) and (DX_S4 is null)", xFF)
        NoRecords = OdbcConELS.ODBC_Get_Count(xtable, xwhere, 0, DbError, DebugMsg)
        ' A failed count ends the check here, with DbError left set for the caller.
        If DbError Or NoRecords = 0 Then Exit Sub

        xfields = "DeviceNr"
        xorder = ""
        UbndF = 1
        ReDim xValues(NoRecords, UbndF)
        If Not OdbcConELS.ODBC_ReadXRowsXFields(xtable, _
                xfields, _
                xwhere, _
                xorder, _
                UbndF, _
                NoRecords, _
                xValues, _
                0, _
                ValueCnt, _
                WriteLog, _
                DebugMsg, _
                0, _
                0) Then
            DbError = True
            Exit Sub
        End If

        ' Devices without attached allowed devices stay without an ID, which matches the reclaim
        ' rule in PRO_AssignGroupID.
        For i = 1 To ValueCnt
            x = valI(xValues(i, 1))
            xwhere = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(x), "'21','22','36','3F','41','47','49','4B','4D','4F'")
            ZuoCnt = OdbcConELS.ODBC_Get_Count("quadalin.VDevice_Zuordnung", xwhere, 0, DbError, DebugMsg)
            If ZuoCnt > 0 Then
                'assign a new or better existing group-id to the device
                xGruppenNr = PRO_AssignGroupID(x, DbError, DebugMsg)
                If DbError Then Exit Sub
                If xGruppenNr = 0 Then
                    'error message will be given inside the function PRO_AssignGroupID.
                End If
            End If
        Next

    End Sub
#End Region

#Region " Build_TrsProgData () "
    ''' <summary>
    ''' Builds the programming string for one person record. xrecord(0) is ST_T2; xrecord(1) to (12)
    ''' are StammNr, StammTyp, TransponderSNr, KartenNr, Name, Vorname, Feld1-3, gesperrt,
    ''' Gueltig_von and Gueltig_bis as Check_NextStammNr reads them. With BuildFullDataString False
    ''' it returns the 32-hex-digit encrypted header. With True it returns 13 encrypted group/single
    ''' blocks (416 hex digits). Locked or expired records give zeros of those lengths, and builder
    ''' failures give an empty string.
    ''' </summary>
    Public Function Build_TrsProgData(ByVal xrecord() As String, _
                                      ByVal BuildFullDataString As Boolean, _
                                      ByRef DebugMsg As String, _
                                      ByRef DbError As Boolean, _
                                      ByRef NichtGueltig As Boolean, _
                                      ByRef GueltigBisDB As String, _
                                      ByRef ProgIncomplete As Integer) As String

        Dim SetValTy As Byte
        Dim IsOk As Byte
        Dim NoPackets As Integer
        Dim xGrp() As String = New String(15) {}
        Dim Bytes() As Byte = New Byte(19) {}
        Dim MoreDat() As Byte = New Byte(15) {}
        Dim xSID As String
        Dim Trs As GenTrsData.DOMTransponder
        Dim ER As String
        Dim DatumVon As Date
        Dim DatumBis As Date
        Dim jetzt_ As Date
        Dim ErDatum As Date
        Dim Lock As Boolean
        Dim xdbVon As String
        Dim xDbBis As String
        Dim xGueltigDbVon As Double
        Dim xGueltigDbBis As Double
        Dim MaxGroupIDs As Integer
        Dim MaxSingleIDs As Integer
        Dim GrpIDs As Integer
        Dim SngIDs As Integer
        Dim GrpArray(,) As Integer
        Dim SngArray(,) As Integer
        Dim SngFailedArray(,) As Integer
        Dim HsepArray(,) As Byte
        Dim SngBlock(,,) As Byte
        Dim HsepXY() As Integer
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim idx As Integer
        Dim MaxPack As Integer
        Dim xDevNr As Integer
        Dim xTZo As Integer
        Dim Info As String
        Dim ErrNo As Integer
        Dim StammNr As Integer
        Dim StammFlag As Byte
        Dim ST_T2 As String
        Dim xTrsSNr As String
        Dim xTrsName As String
        Dim SF As Byte
        Dim Transponder As Boolean
        Dim xDays As Integer
        Dim xHours As Integer
        Dim tHour As Integer
        Dim tMinu As Integer
        Dim tMins As Integer
        Dim xTmpAnlNr As String
        Dim xTmpStammID As String
        Dim xMorD() As Byte
        Dim IndexSID As Integer
        Dim xObjID() As Byte
        Dim xIdxID() As Byte
        Dim BeepSFun As String
        Dim xSNGPacket() As GenTrsData.SINGLE_ID
        Dim xDevName As String
        Dim xTimez As Integer
        Dim xAuthCnt As Integer
        Dim xTrsID() As Byte = New Byte(3) {}

        ' The value 255 is taken to mean that Get_ELS_Config has not run, as the message says; the
        ' function then returns an empty string.
        If PRO_TRSCONFIG = 255 Then
            Dim xerrmsg As String = "Get_ELS_Config() not done.!"
            DebugMsg = AddByCrLfTS(DebugMsg, xerrmsg)
            Return ""
        End If

        ST_T2 = xrecord(0)
        StammNr = valI(xrecord(1))
        ' StammTyp is read as a hex byte and serves as the flag from which SetValidTo picks the
        ' validity rule.
        StammFlag = valHexStrB(xrecord(2))
        xTrsSNr = xrecord(3)
        xTrsName = xrecord(4)
        Dim NachName As String = xrecord(5)
        Dim Vorname As String = xrecord(6)
        ' Any gesperrt value other than the text 0 counts as locked.
        Lock = If(xrecord(10) <> "0", True, False)
        NichtGueltig = False
        ' Only the first 19 characters of the validity dates, the full date and time, are used.
        xdbVon = Left$(xrecord(11), 19)
        xDbBis = Left$(xrecord(12), 19)
        ProgIncomplete = 0
        If Lock Then
            ' In header mode a locked record yields the one-block zero string; in full mode it
            ' yields the 13-block zero string.
            If Not BuildFullDataString Then GoTo Build_TrsProgData_16
            GoTo Build_TrsProgData_Error
        End If

        jetzt_ = DateTime.Now
        DatumVon = CDate(xdbVon)
        ' A start date in the future only sets NichtGueltig, and the transponder is still
        ' programmed. An end date in the past leads to the zero result.
        If DatumVon > jetzt_ Then
            NichtGueltig = True
        End If

        DatumBis = CDate(xDbBis)
        If DatumBis < jetzt_ Then
            NichtGueltig = True
            If Not BuildFullDataString Then GoTo Build_TrsProgData_16
            GoTo Build_TrsProgData_Error
        End If

        ' End dates in 2064 or later are clamped to 2063-12-31 23:50:59 before encoding.
        If DatumBis.Year >= 2064 Then
            xDbBis = "2063-12-31 23:50:59"
            DatumBis = CDate(xDbBis)
        End If

        ' SetValidTo(StammFlag) returns a hex string. Characters 1-2 choose the rule; 3-6 hold the
        ' days, 3-4 the hours, or 3-4 and 5-6 an hour and minute; 7-8 hold a flag byte read below.
        ' Caps are 365 days, 240 hours, hour 23 and minute 50. Example for the time rule: 0A1E
        ' gives 10:30, 630 minutes after midnight, or tomorrow's 10:30 if today's has passed.
        SetValTy = valHexStrB(Mid$(SetValidTo(StammFlag), 1, 2))
        Select Case SetValTy
            Case 3  'ValidTo
                ErDatum = DatumBis
            Case 2  'ValidDays
                xDays = MinI(365, valHexStrI(Mid$(SetValidTo(StammFlag), 3, 4)))
                ErDatum = DateAdd(DateInterval.Day, xDays, jetzt_)
            Case 1  'ValidHours
                xHours = MinI(240, valHexStrI(Mid$(SetValidTo(StammFlag), 3, 2)))
                ErDatum = DateAdd(DateInterval.Minute, xHours * 60, jetzt_)
            Case Else  'ValidTime
                tHour = MinI(23, valHexStrI(Mid$(SetValidTo(StammFlag), 3, 2)))
                tMinu = MinI(50, valHexStrI(Mid$(SetValidTo(StammFlag), 5, 2)))
                tMins = tHour * 60 + tMinu
                ErDatum = DateAdd(DateInterval.Minute, tMins, Today)
                If ErDatum < jetzt_ Then ErDatum = DateAdd(DateInterval.Day, 1, ErDatum)
        End Select
        ' The computed end never goes past Gueltig_bis. When it falls short, StammFlag values
        ' above 4 are first reset to 0 before the flag byte is read. If the lowest bit of that
        ' byte is clear and ST_T2 holds a full date, the end is raised to ST_T2 when that is
        ' later.
        If ErDatum > DatumBis Then
            ErDatum = DatumBis
        Else
            If StammFlag > 4 Then
                StammFlag = 0
            End If
            SF = valHexStrB(Mid$(SetValidTo(StammFlag), 7, 2))
            Transponder = ((SF And 1) = 1)
            If Not Transponder AndAlso Len(ST_T2) >= 19 Then
                DatumBis = CDate(ST_T2)
                If ErDatum < DatumBis Then ErDatum = DatumBis
            End If
        End If
        xDbBis = DateToDateTimeDB(ErDatum)

        'INPUT = DATABASE time string "YYYY-MM-DD hh:mm:ss" Return = DOUBLE value (minutes)      e.g. 311637270.0#
        xGueltigDbVon = ShortDateTimeDbToDouble(xdbVon)
        xGueltigDbBis = ShortDateTimeDbToDouble(xDbBis)

        '//////////////////////////////////////////////////////////////////////////
        Trs = New GenTrsData.DOMTransponder
        ER = ""

        ' Header block: each setter returns 1 on success. Any other value records the failing call
        ' in ER and jumps to err_10.
        With Trs
            'Ersten Block bauen...
            IsOk = .SetHeaderVersion(0)
            If IsOk <> 1 Then
                ER = "SetHeaderVersion(0)"
                GoTo err_10
            End If

            IsOk = .SetIntelliConfig(PRO_TRSCONFIG)
            If IsOk <> 1 Then
                ER = using1I("SetIntelliConfig(#)", PRO_TRSCONFIG)
                GoTo err_10
            End If

            IsOk = .SetTZLimiter(0)
            If IsOk <> 1 Then
                ER = "SetTZLimiter(0)"
                GoTo err_10
            End If

            ' TransponderSNr is read as eight hex digits, low byte first. xTrsID is also passed to
            ' every block builder below.
            xTrsID(0) = valHexStrB(Mid$(xTrsSNr, 1, 2))    'ID low
            xTrsID(1) = valHexStrB(Mid$(xTrsSNr, 3, 2))
            xTrsID(2) = valHexStrB(Mid$(xTrsSNr, 5, 2))
            xTrsID(3) = valHexStrB(Mid$(xTrsSNr, 7, 2))    'ID high

            .SetTransponder(xTrsID)
            IsOk = .SetAuthMode(1)
            If IsOk <> 1 Then
                ER = "SetAuthMode(1)"
                GoTo err_10
            End If

            BeepSFun = "00"
            SF = valHexStrB(BeepSFun)
            IsOk = .SetSFunction(SF)
            If IsOk <> 1 Then
                ER = using1S("SetSFunction(0x#)", BeepSFun)
                GoTo err_10
            End If

            xMorD = New Byte(4) {}
            ' PRO_Insert_Gueltig turns the minute value into five bytes in xMorD, which are passed
            ' to the setter in order.
            domcom.PRO_Insert_Gueltig(xGueltigDbVon, True, 0, xMorD)
            IsOk = .SetValidFrom(xMorD(0), xMorD(1), xMorD(2), xMorD(3), xMorD(4))
            If IsOk <> 1 Then
                ER = using1S("SetValidFrom(#)", CStr(xGueltigDbVon))
                GoTo err_10
            End If
            domcom.PRO_Insert_Gueltig(xGueltigDbBis, False, 0, xMorD)
            IsOk = .SetValidTo(xMorD(0), xMorD(1), xMorD(2), xMorD(3), xMorD(4))
            If IsOk <> 1 Then
                ER = using1S("SetValidTo(#)", CStr(xGueltigDbBis))
                GoTo err_10
            End If

            ' Copies the hour and minute of the encoded end, xMorD(3) and xMorD(4), into positions
            ' 12-13 and 15-16 of the date string. GueltigBisDB then shows the end time as it was
            ' encoded.
            Mid(xDbBis, 12, 2) = str0(xMorD(3), 2)
            Mid(xDbBis, 15, 2) = str0(xMorD(4), 2)
            GueltigBisDB = xDbBis

            ' ANLAGEN_NR as a six-character string is split into three two-character pairs, each
            ' read as a hex byte, to form the object ID.
            xTmpAnlNr = str0(ANLAGEN_NR, 6)
            xObjID = New Byte(2) {}
            xObjID(0) = valHexStrB(Mid$(xTmpAnlNr, 1, 2))
            xObjID(1) = valHexStrB(Mid$(xTmpAnlNr, 3, 2))
            xObjID(2) = valHexStrB(Mid$(xTmpAnlNr, 5, 2))
            IsOk = .SetObjectID(xObjID)
            If IsOk <> 1 Then
                ER = using1S("SetObjectID(0x#)", xTmpAnlNr)
                GoTo err_10
            End If
            ' IndexSID -1 is raised to 0 by MaxI, so the indexed ID is two zero bytes.
            IndexSID = -1
            xIdxID = New Byte(1) {}
            xTmpStammID = hex0(MaxI(0, IndexSID), 4)
            xIdxID(0) = valHexStrB(Mid$(xTmpStammID, 1, 2))
            xIdxID(1) = valHexStrB(Mid$(xTmpStammID, 3, 2))
            IsOk = .SetIndexedID(xIdxID)
            If IsOk <> 1 Then
                ER = using1S("SetIndexedID(0x#)", xTmpStammID)
                GoTo err_10
            End If

            'Header encrypten...
            IsOk = .CreateDomHeaderFromTransponder(MoreDat)
            If IsOk <> 1 Then
                ER = "CreateDomHeaderFromTransponder()"
                GoTo err_10
            End If

            ' The 16-byte block is encrypted in place and written as 32 hex digits, two per byte.
            AES.Encrypt4(MoreDat, AES.ProKey(False), 10)
            xTmpStammID = ""
            For i = 0 To 15
                xTmpStammID = xTmpStammID & hex0(MoreDat(i), 2)
            Next

            ' Header mode stops here. In full mode the header is kept in xGrp(1), but it is not
            ' part of the returned string, which starts at xGrp(3).
            If Not BuildFullDataString Then Return xTmpStammID
            xGrp(0) = ""
            xGrp(1) = xTmpStammID
            xGrp(2) = ""
        End With

        'Jetzt die Area(Gruppen)- und/oder Einzelberechtigungen einarbeiten, sofern sie
        'gültig sind und bis zum Gültigkeitsdatum berücksichtigt werden können.
        'Es wird überprüft, ob es berechtigungen gibt, die als gruppe bzw. als einzel-id dargestellt werden müssen.
        'Result ist die aktuelle zuordnungen-gruppe für das Transponder-Speicherformat, abhängig von der Konfiguration (PRO, ULTRA, ...)
        'Allfällig nicht abbildbare berechtigungen kommen ins protokoll
        PRO_CheckGroupIDs(DbError, DebugMsg)
        ' Area IDs are refreshed before the rights are split, so newly attached areas can yield
        ' group entries. An error in either step returns an empty string.
        If DbError Then Return ""

        '/////////////////////////////////////////////////////////////////////////////////////////////
        MaxGroupIDs = Get_MaxGroupIDs()
        MaxSingleIDs = Get_MaxSingleIDs()
        ' The output arrays are indexed by slot number from 1 to the maximum, and row 0 stays
        ' unused. SngFailedArray is sized again inside PRO_GetDeviceRechte.
        ReDim GrpArray(MaxGroupIDs, 2)
        ReDim SngArray(MaxSingleIDs, 1)
        ReDim SngFailedArray(0, 0)

        ' ErrNo is the number of rights that fit in neither a group slot nor a single slot.
        ErrNo = PRO_GetDeviceRechte(StammNr, _
                                    MaxGroupIDs, _
                                    MaxSingleIDs, _
                                    GrpArray, _
                                    SngArray, _
                                    SngFailedArray, _
                                    GrpIDs, _
                                    SngIDs, _
                                    DbError, _
                                    DebugMsg)
        If DbError Then Return ""

        '/////////////////////////////////////////////////////////////////////////////////////////////
        NoPackets = 3
        ' Blocks are numbered from 3 and stored in xGrp under that number: group blocks first,
        ' then single blocks.
        If MaxGroupIDs <> 0 Then
            ' Each group block holds 20 one-byte time zones, one per area ID. HsepArray(idx, j) is
            ' the zone for area ID 20*(idx-1)+j+1, and unused IDs stay 0. Example: ID 45 gives
            ' xDevNr 44, so block 3, position 4.
            MaxPack = MaxGroupIDs \ 20
            ReDim HsepArray(MaxPack, 19)
            If GrpIDs > 0 Then
                ReDim HsepXY(GrpIDs)
                ' HsepXY receives GrpArray row indexes in the order SortIntegerArray produces. A
                ' zone's position depends only on its ID, so this order affects only the debug
                ' list.
                SortIntegerArray(0, GrpIDs, GrpArray, HsepXY, False)
                If DO_DEBUGMODE Then
                    Info = StringS("-", 20) & vbCrLf & "AREA-ID - TZ" & vbCrLf _
                           & StringS("-", 20) & vbCrLf
                Else
                    Info = ""
                End If
                For i = 1 To GrpIDs
                    x = HsepXY(i)
                    xDevNr = GrpArray(x, 0) - 1
                    xTZo = GrpArray(x, 2)
                    If DO_DEBUGMODE Then
                        xDevName = Get_ELS_DeviceDesc(CStr(GrpArray(x, 1)), DbError, DebugMsg)
                        If DbError Then Return ""
                        Info = Info & xDevNr + 1 & " - " & Format2(CStr(xTZo), xDevName) & vbCrLf
                    End If
                    idx = xDevNr \ 20 + 1
                    j = xDevNr Mod 20
                    HsepArray(idx, j) = CType(xTZo, Byte)
                Next
                If DO_DEBUGMODE Then
                    Info = Info & StringS("-", 20)
                    DebugMsg = AddByCrLf(DebugMsg, Info)
                End If
            End If
            For idx = 1 To MaxPack
                For j = 0 To 19
                    Bytes(j) = HsepArray(idx, j)
                Next
                ' MoreDat is cleared before each builder call, so each block starts from zeros.
                Array.Clear(MoreDat, 0, 16)
                IsOk = Trs.CreateGroupIDsBlock(Bytes, MoreDat, CByte(NoPackets), xTrsID)
                If IsOk <> 1 Then
                    ER = using1I("CreateGroupIDsBlock(#)", NoPackets)
                    GoTo err_10
                End If
                AES.Encrypt4(MoreDat, AES.ProKey(False), 10)
                xTmpStammID = ""
                For j = 0 To 15
                    xTmpStammID = xTmpStammID & hex0(MoreDat(j), 2)
                Next
                xGrp(NoPackets) = xTmpStammID
                NoPackets += 1
            Next
        End If

        '/////////////////////////////////////////////////////////////////////////////////////////////
        If MaxSingleIDs <> 0 Then
            ' Each single block holds five entries of four bytes: a zone, then three ID bytes. All
            ' slots first get filler entries: zone 30 with zero ID in the first half, and zone 31
            ' with bytes 7, 255, 255 in the rest.
            MaxPack = MaxSingleIDs \ 5
            ReDim SngBlock(MaxPack, 4, 3)
            For x = 1 To MaxSingleIDs
                idx = x - 1
                i = idx \ 5 + 1
                j = idx Mod 5
                If (x <= (MaxSingleIDs \ 2)) Then
                    'spezial-eintrag lichttaster-simulation, immer am anfang.
                    SngBlock(i, j, 0) = 30
                    SngBlock(i, j, 1) = 0
                    SngBlock(i, j, 2) = 0
                    SngBlock(i, j, 3) = 0
                Else
                    SngBlock(i, j, 0) = 31
                    SngBlock(i, j, 1) = 7
                    SngBlock(i, j, 2) = 255
                    SngBlock(i, j, 3) = 255
                End If
            Next

            If SngIDs > 0 Then
                ReDim HsepXY(SngIDs)
                SortIntegerArray(0, SngIDs, SngArray, HsepXY, False)
                ' Real entries are written in sorted order starting at slot MaxSingleIDs \ 2 -
                ' SngIDs \ 2, so they sit around the middle and replace fillers from both halves.
                ' Example: 25 slots with 6 entries start at slot 9 (block 2, position 4) and fill
                ' slots 9 to 14. With all 25 used, the start is 0, and the last slot is never
                ' passed.
                x = MaxSingleIDs \ 2
                i = SngIDs \ 2
                idx = MaxI(0, x - i)
                i = idx \ 5 + 1
                j = idx Mod 5
                If DO_DEBUGMODE Then
                    Info = StringS("-", 20) & vbCrLf & "SINGLE-ID - TZ" & vbCrLf _
                           & StringS("-", 20) & vbCrLf
                Else
                    Info = ""
                End If
                For x = 1 To SngIDs
                    idx = HsepXY(x)
                    ' The device number as a six-character string is split into three
                    ' two-character pairs, read as hex bytes, giving the entry's three ID bytes.
                    xSID = str0(SngArray(idx, 0), 6)
                    xTZo = SngArray(idx, 1)

                    If DO_DEBUGMODE Then
                        xDevName = Get_ELS_DeviceDesc(CStr(SngArray(idx, 0)), DbError, DebugMsg)
                        If DbError Then Return ""
                        Info = Info & "0x" & xSID & " - " & Format2(CStr(xTZo), xDevName) & vbCrLf
                    End If

                    SngBlock(i, j, 0) = CType(xTZo, Byte)

                    SngBlock(i, j, 1) = valHexStrB(Mid$(xSID, 1, 2))
                    SngBlock(i, j, 2) = valHexStrB(Mid$(xSID, 3, 2))
                    SngBlock(i, j, 3) = valHexStrB(Mid$(xSID, 5, 2))

                    ' Moves to the next of five positions, and to the next block after position 4.
                    j += 1
                    If j > 4 Then
                        i += 1
                        j = 0
                    End If

                Next
                If DO_DEBUGMODE Then
                    Info = Info & vbCrLf & StringS("-", 20)
                    DebugMsg = AddByCrLf(DebugMsg, Info)
                End If
            End If

            For idx = 1 To MaxPack
                ' Copies one block's five entries into the SINGLE_ID structures
                ' CreateSingleIDsBlock takes, each with a zone and a three-byte ID.
                xSNGPacket = New GenTrsData.SINGLE_ID(4) {}
                For i = 0 To 4
                    xSNGPacket(i).ID = New Byte(2) {}
                    xSNGPacket(i).TZ = SngBlock(idx, i, 0)
                    xSNGPacket(i).ID(0) = SngBlock(idx, i, 1)
                    xSNGPacket(i).ID(1) = SngBlock(idx, i, 2)
                    xSNGPacket(i).ID(2) = SngBlock(idx, i, 3)
                Next
                Array.Clear(MoreDat, 0, 16)
                IsOk = Trs.CreateSingleIDsBlock(xSNGPacket, MoreDat, CByte(NoPackets), xTrsID)
                If IsOk <> 1 Then
                    ER = using1I("CreateSingleIDsBlock(#)", NoPackets)
                    GoTo err_10
                End If
                AES.Encrypt4(MoreDat, AES.ProKey(False), 10)
                xTmpStammID = ""
                For j = 0 To 15
                    xTmpStammID = xTmpStammID & hex0(MoreDat(j), 2)
                Next
                xGrp(NoPackets) = xTmpStammID
                NoPackets += 1
            Next
        End If

        ' The count of rights found is the number of rights read minus the failed ones.
        ' ProgIncomplete hands the failed count to the caller, which stores it with the data.
        If ErrNo > 0 Then
            x = UBound(SngFailedArray, 1)
            xAuthCnt = x - ErrNo
            If DO_DEBUGMODE Then
                If xAuthCnt = 1 Then
                    Info = "1 authorisation found."
                Else
                    Info = using1I("# authorisations found.", xAuthCnt)
                End If
                Info = Info & vbCrLf & StringS("_", 40) & vbCrLf & vbCrLf
            Else
                Info = ""
            End If
            If ErrNo = 1 Then
                xDevName = Get_ELS_DeviceDesc(CStr(SngFailedArray(1, 0)), DbError, DebugMsg)
                If DbError Then Return ""
                xTimez = SngFailedArray(1, 1)
                If DO_DEBUGMODE Then
                    Info = Info & "1 authorisation failed to assign." & vbCrLf
                    Info = Format2(Info, using1S("Device: #", AddHk(xDevName) & " - " & using1I("Timezone: #", xTimez)))
                End If
            Else
                If DO_DEBUGMODE Then
                    Info = Info & using1I("# authorisations failed to assign.", ErrNo) & vbCrLf & "("
                End If
                For i = 1 To ErrNo
                    ' At most ten failed rights are listed; an eleventh ends the list with dots.
                    If i > 10 Then
                        Info = Info & ", .........."
                        Exit For
                    End If
                    If DO_DEBUGMODE Then
                        xDevName = Get_ELS_DeviceDesc(CStr(SngFailedArray(i, 0)), DbError, DebugMsg)
                        If DbError Then Return ""
                        xTimez = SngFailedArray(i, 1)
                        If i > 1 Then Info = Info & "," & vbCrLf
                        Info = Info & using1S("Device: #", AddHk(xDevName) & " - " & using1I("Timezone: #", xTimez))
                    End If
                Next
                If DO_DEBUGMODE Then
                    Info = Info & ")"
                End If
            End If
            If DO_DEBUGMODE Then
                DebugMsg = AddByCrLf(DebugMsg, Info)
            End If
            ProgIncomplete = ErrNo
        Else
            'ohne fehler, infotext mit zuordnungsgruppen im
            If DO_DEBUGMODE Then
                Dim namVor As String = NameVorname(NachName, Vorname)
                Dim KarInf As String = KartenName(StammNr, xTrsName, namVor)
                Info = using1S("Transponder: '#' successfully verified.", KarInf)
                Info = Info & vbCrLf
                x = UBound(SngFailedArray, 1)
                If x = 1 Then
                    Info = Format2(Info, "INFO: 1 (intelligent) authorisation is assigned.")
                Else
                    Info = Format2(Info, using1I("INFO: # (intelligent) authorisations are assigned.", x))
                End If
                Info = Info & vbCrLf & vbCrLf
                Info = Info & using1S("Programming is valid until #", DateTimeDbToGr(xDbBis))
                Info = Info & vbCrLf & StringS("-", 20)
                DebugMsg = AddByCrLf(DebugMsg, Info)
            End If
        End If

        'Return new building block list.
        Dim NewProgDateS As String
        ' Joins blocks 3 to 15. A full result is 13 blocks of 32 hex digits. Any other length
        ' shows an internal error and returns an empty string.
        NewProgDateS = xGrp(3)
        For j = 4 To 15
            NewProgDateS = NewProgDateS & xGrp(j)
        Next
        If Len(NewProgDateS) <> 32 * 13 Then
            MsgBox1("Internal error in Build_TrsProgData().!", MsgBoxStyle.Critical, "")
            Return ""
        End If
        Return NewProgDateS

' Header-mode result for locked or expired records: 32 zeros, the length of one block.
Build_TrsProgData_16:
        'Transponder soll gesperrt oder bereits außer gültigkeit gelangt sein, nur 16 Nullen zurückgeben.
        Return StringS("0", 32)

' Full-mode result for locked or expired records: 13 blocks of zeros, the same length as a normal
' result, so Check_NextStammNr stores it like real data.
Build_TrsProgData_Error:
        'Transponder kann unter keinen Umständen in einen höheren programmierstatus gebracht werden.
        'nur 13*32 Nullen zurückgeben.
        Return StringS("0", 32 * 13)

' Builder failure: the message names the failed call. DbError is not set, and the empty return
' makes Check_NextStammNr store nothing for this person.
err_10:
        Info = "Error: GenTrsData.DOMTransponder." & ER
        MsgBox1(Info, MsgBoxStyle.Exclamation, "")
        Return ""
    End Function
#End Region

#Region " Update_TrsProgDates(), Check_ITT_Stamms() "
    ''' <summary>
    ''' For every ITT_Stamms row flagged UpdateT1T2=1, compares ITT_ST_T1/ITT_ST_T2 with ST_T1/ST_T2
    ''' in ELS Stamms and writes the ITT pair into ELS when ITT is ahead. Afterwards all flags are
    ''' cleared in one statement, rows skipped in the loop included. A failure or CancelProgram
    ''' returns False before that and leaves the flags for the next run.
    ''' </summary>
    Private Function Update_TrsProgDates(ByRef DebugMsg As String) As Boolean
        Dim RetVal As Boolean
        Dim oldAenderung As Double
        Dim neuAenderung As Double
        Dim i As Integer
        Dim xerror As Boolean
        Dim oldGueltigBis As Double
        Dim neuGueltigBis As Double
        Dim xValFrom, xValTo As String
        Dim UbndF, UbndW As Integer
        Dim NoRecordsStamms As Integer
        Dim writeLog As Boolean
        Dim msg As String
        Dim iLetzteAKunde As Integer
        Dim UbndAaa As Integer
        Dim xValues(,) As String
        Dim AaXvalues(,) As String
        Dim iStammNr As Integer
        Dim xGueltigBisChanged As Boolean
        Dim xfields As String
        Dim xorderby, xUpdate As String
        Dim xwhere As String

        xfields = "StammNr,TransponderSNr,Name,Vorname,ITT_ST_T1,ITT_ST_T2"
        xwhere = "where UpdateT1T2=1"
        xorderby = ""
        NoRecordsStamms = OdbcConITT.ODBC_Get_Count("quadalin.ITT_Stamms", xwhere, 0, RetVal, DebugMsg)
        If RetVal Then Return False
        If NoRecordsStamms = 0 Then Return True
        UbndF = 6
        ReDim xValues(NoRecordsStamms, UbndF)
        If Not OdbcConITT.ODBC_ReadXRowsXFields("quadalin.ITT_Stamms", _
                xfields, _
                xwhere, _
                xorderby, _
                UbndF, _
                NoRecordsStamms, _
                xValues, _
                100, _
                iLetzteAKunde, _
                writeLog, _
                DebugMsg, _
                0, _
                0) Then
            Return False
        End If
        If iLetzteAKunde = 0 Then Return True

        xfields = "ST_T1,ST_T2"
        UbndW = 1
        UbndF = 2
        ReDim AaXvalues(UbndW, UbndF)
        For i = 1 To iLetzteAKunde
            iStammNr = valI(xValues(i, 1))
            xValFrom = xValues(i, 5)
            xValTo = xValues(i, 6)
            msg = "Comparing SID: " & CStr(iStammNr) & " - " & xValues(i, 2) & " - " & NameVorname(xValues(i, 3), xValues(i, 4))
            DebugMsg = AddByCrLfTS(DebugMsg, msg)

            xwhere = WhereStammNr(iStammNr)
            If Not OdbcConELS.ODBC_ReadXRowsXFields("quadalin.Stamms", _
                    xfields, _
                    xwhere, _
                    xorderby, _
                    UbndF, _
                    UbndW, _
                    AaXvalues, _
                    100, _
                    UbndAaa, _
                    writeLog, _
                    DebugMsg, _
                    0, _
                    0) Then
                Return False
            End If
            ' The person no longer exists in ELS: StammNrDeleteDone is raised, and nothing is
            ' written for this row.
            If UbndAaa = 0 Then
                StammNrDeleteDone = True
                Continue For
            End If

            ' Despite their names, the old* variables hold T1 values and the neu* variables hold
            ' T2 values. oldGueltigBis and neuGueltigBis come from ITT; oldAenderung and
            ' neuAenderung come from ELS.
            oldGueltigBis = DateTimeDbToDouble(xValFrom)
            neuGueltigBis = DateTimeDbToDouble(xValTo)
            oldAenderung = DateTimeDbToDouble(AaXvalues(1, 1))
            neuAenderung = DateTimeDbToDouble(AaXvalues(1, 2))

            ' An ELS ST_T1 later than ITT's means ELS holds the newer values, so nothing is
            ' written back and StammNrUpdateDone is raised.
            If oldAenderung > oldGueltigBis Then
                StammNrUpdateDone = True
                Continue For
            End If

            ' The ITT pair is written to ELS when ITT's T1 is later, or, with equal T1, when the
            ' T2 values differ. Example: equal T1 and an ITT T2 one day later than the ELS T2
            ' writes both values.
            xGueltigBisChanged = False
            If oldGueltigBis > oldAenderung Then
                xGueltigBisChanged = True
            End If
            If Not xGueltigBisChanged Then
                If neuAenderung <> neuGueltigBis Then
                    xGueltigBisChanged = True
                End If
            End If

            If xGueltigBisChanged Then
                xUpdate = "update quadalin.Stamms set ST_T1=" & OdbcConELS.Convert_DateTime(xValFrom)
                xUpdate = xUpdate & ",ST_T2=" & OdbcConELS.Convert_DateTime(xValTo) & " where StammNr=" & CStr(iStammNr)
                If Not OdbcConELS.ODBC_ExecUpdateStatement("quadalin.Stamms", xUpdate, 100, xerror, True, DebugMsg) Then
                    Return False
                End If
            End If

            ' DoEvents keeps events flowing between rows, and CancelProgram aborts before the
            ' flags are cleared.
            DoEvents()
            If CancelProgram Then Return False
        Next

        xUpdate = "update quadalin.ITT_Stamms set UpdateT1T2=0 where UpdateT1T2=1"
        If Not OdbcConITT.ODBC_ExecUpdateStatement("quadalin.ITT_Stamms", xUpdate, 100, xerror, True, DebugMsg) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes ITT_Stamms rows whose StammNr no longer exists in ELS Stamms. For each removed row
    ''' it records the transponder type, serial, card number, names and deletion time in
    ''' DeletedStamms. Each delete and insert is executed on its own, row by row.
    ''' </summary>
    Private Function Check_ITT_Stamms(ByRef DebugMsg As String) As Boolean
        Dim RetVal As Boolean
        Dim i As Integer
        Dim xerror As Boolean
        Dim UbndW As Integer
        Dim NoRecords As Integer
        Dim writeLog As Boolean
        Dim msg As String
        Dim r As Integer
        Dim xValues(,) As String
        Dim StammNr As Integer
        Dim xtable, xfields As String
        Dim xorderby, xDelStamm As String

        xtable = "quadalin.ITT_Stamms"
        xfields = "StammNr,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname"
        Dim xwhere As String = ""
        xorderby = ""
        NoRecords = OdbcConITT.ODBC_Get_Count(xtable, xwhere, 0, RetVal, DebugMsg)
        If RetVal Then Return False
        If NoRecords = 0 Then Return True

        UbndW = 6
        ReDim xValues(NoRecords, UbndW)
        If Not OdbcConITT.ODBC_ReadXRowsXFields(xtable, _
                xfields, _
                xwhere, _
                xorderby, _
                UbndW, _
                NoRecords, _
                xValues, _
                100, _
                r, _
                writeLog, _
                DebugMsg, _
                0, _
                0) Then
            Return False
        End If

        For i = 1 To r
            StammNr = valI(xValues(i, 1))
            xfields = "StammNr"
            xwhere = WhereStammNr(StammNr)
            Dim tmp As String = OdbcConELS.ODBC_Get_Field("quadalin.Stamms", xfields, xwhere, RetVal, DebugMsg, False)
            If RetVal Then Return False
            ' An empty field value means no ELS row with this StammNr was found.
            If tmp = "" Then
                'transponder ist aus quadalin.stamms gelöscht worden.
                msg = "Deleting SID: " & CStr(StammNr) & " - " & xValues(i, 3) & " - " & NameVorname(xValues(i, 5), xValues(i, 6))
                DebugMsg = AddByCrLfTS(DebugMsg, msg)

                'Aus itt_stamms löschen
                xDelStamm = "delete from quadalin.ITT_Stamms " & xwhere
                If Not OdbcConITT.ODBC_ExecDeleteStatement(xtable, xDelStamm, 0, xerror, True, DebugMsg) Then
                    Return False
                End If

                'Hier eintragen, welche stammnr. aus itt_stamms gelöscht worden sind
                xDelStamm = "insert into quadalin.DeletedStamms values ("
                ' The insert is positional: TransponderTyp, TransponderSNr, KartenNr, Name,
                ' Vorname, then now(*); optional values go through EncloseOrNull.
                xDelStamm = xDelStamm & AddHk(xValues(i, 2)) & "," & AddHk(xValues(i, 3)) & ","
                xDelStamm = xDelStamm & EncloseOrNull(xValues(i, 4)) & "," & AddHk(xValues(i, 5)) & ","
                xDelStamm = xDelStamm & EncloseOrNull(xValues(i, 6)) & ",now(*))"
                If Not OdbcConITT.ODBC_ExecInsertStatement("quadalin.DeletedStamms", xDelStamm, -193, xerror, True, DebugMsg) Then
                    Return False
                End If
            End If
            DoEvents()
            If CancelProgram Then Return False
        Next
        ' r counts the rows checked, not the rows deleted.
        DebugMsg = AddByCrLfTS(DebugMsg, CStr(r) & " transponders have been verified.")

        Return True
    End Function
#End Region

#Region " Top_Level_Access_Functions() "
    ''' <summary>
    ''' Runs Get_ELS_Config with both connections open. ct_new and ce_new record which connections
    ''' this call opened; on success only those are closed again, so a connection the caller already
    ''' had stays open. ElsConOk reports whether ELS was reachable and the config step succeeded.
    ''' </summary>
    Public Function Check_ElsIttConfig(ByRef DebugMsg As String) As Boolean
        'ELS-/ITT-Konfiguration in die Variablen kopieren.
        Dim ce_new As Boolean = False
        Dim ct_new As Boolean = False

        If itt4Connected = False Then
            If itt4_ConnectAsDOMITTDBA(DebugMsg) = False Then
                GoTo Check_ElsIttConfig_Error
            End If
            ct_new = True
        End If
        If els4Connected = False Then
            If els4_ConnectAsQuadalin(DebugMsg) = False Then
                ElsConOk = False
                GoTo Check_ElsIttConfig_Error
            End If
            ce_new = True
        End If
        ElsConOk = True
        DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: ELS-ITT-Config...")
        If Get_ELS_Config(DebugMsg) = False Then
            DebugMsg = AddByCrLfTS(DebugMsg, "Verify done with error.!")
            ElsConOk = False
        Else
            DebugMsg = AddByCrLfTS(DebugMsg, "Verify done.")
            'Ergebnisinfo geben.
            If ct_new Then
                If itt4_DisconnectDOMITTDBA(DebugMsg) Then
                    DebugMsg = AddByCrLfTS(DebugMsg, "ITT database connection closed.")
                End If
            End If
            If ce_new Then
                If els4_DisconnectQuadalin(DebugMsg) Then
                    DebugMsg = AddByCrLfTS(DebugMsg, "ELS database connection closed.")
                End If
            End If
            Return True
        End If

' Unlike the success path, this closes both connections whoever opened them.
Check_ElsIttConfig_Error:
        If itt4Connected Then
            itt4_DisconnectDOMITTDBA(DebugMsg)
        End If
        If els4Connected Then
            els4_DisconnectQuadalin(DebugMsg)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs one step of the person sync and keeps its place between calls in StammNr. On entry, a
    ''' negative value does nothing and 0 starts a full pass with Get_ELS_Config. 1 syncs the
    ''' transponder tTyp2/tSNr8, and 2 starts a pass over changed records. 3 runs
    ''' Update_TrsProgDates and sets StammNr to 2; 4 runs Check_ITT_Stamms and sets StammNr to 3.
    ''' Other values are the last StammNr handled, from which the pass continues. StammNr becomes -1
    ''' when a pass ends or fails.
    ''' </summary>
    Public Function Check_NextStammNr(ByRef StammNr As Integer, _
                                      ByRef DebugMsg As String, _
                                      Optional ByVal tTyp2 As String = "", _
                                      Optional ByVal tSNr8 As String = "") As Boolean
        ' Kept across calls on this instance. LetzteAenderung is the change time from which
        ' changed records are picked, NeueAenderung is the start time of the current pass, and
        ' LastStammNr is the last StammNr seen, used for gap deletion.
        Static LetzteAenderung As String = ""
        Static NeueAenderung As String = ""
        Static LastStammNr As Integer

        Dim BuildFull As Boolean
        Dim ExitedEarly As Boolean
        Dim k As Integer
        Dim CheckAll As Boolean
        Dim CheckOne As Boolean
        Dim CheckChanged As Boolean
        Dim CheckDates As Boolean
        Dim CheckDeleted As Boolean
        Dim xError As Boolean
        Dim ExecError As Boolean
        Dim LetzteAenderung_am As String
        Dim GueltigBisDB As String
        Dim i As Integer
        Dim xNew As Boolean
        Dim xUpd As Boolean
        Dim IsProTrs As Boolean
        Dim ITT_LastChanged As String
        Dim xST_T1 As String
        Dim xST_T2 As String
        Dim xZZone As String
        Dim UbndF As Integer
        Dim UbndF2 As Integer
        Dim UbndW As Integer
        Dim UbndW2 As Integer
        Dim msg As String
        Dim NichtGueltig As Boolean
        Dim NoRecords As Integer
        Dim NoRecords2 As Integer
        Dim writeLog As Boolean
        Dim writeLog2 As Boolean
        Dim xValues(,) As String
        Dim xIttValues(,) As String
        Dim ST_S1 As Integer
        Dim ST_S2 As Integer
        Dim TrsTyp As String
        Dim ProgData As String
        Dim xfields As String
        Dim xorderby As String
        Dim xwhere As String
        Dim xSql As String
        Dim ProgIncomplete As Integer
        Dim xrecord() As String = New String(12) {}

        If StammNr < 0 Then Return True

        CheckAll = (StammNr = 0)
        CheckOne = (StammNr = 1)
        CheckChanged = (StammNr = 2)
        CheckDates = (StammNr = 3)
        CheckDeleted = (StammNr = 4)
        ' On the first full pass LetzteAenderung starts at now. LastStammNr 100000 means no gap is
        ' deleted before the first record unless its StammNr exceeds 100001.
        If CheckAll Then
            If LetzteAenderung = "" Then
                LetzteAenderung = DateToDateTimeDB(Now)
                NeueAenderung = LetzteAenderung
            End If
            LastStammNr = 100000
        End If

        If Not itt4Connected Then
            If Not itt4_ConnectAsDOMITTDBA(DebugMsg) Then GoTo Check_NextStammNr_Error
        End If
        ElsConDone = True
        If Not els4Connected Then
            If Not els4_ConnectAsQuadalin(DebugMsg) Then
                ElsConOk = False
                GoTo Check_NextStammNr_Error
            End If
        End If
        ElsConOk = True

        If CheckAll Then
            DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: ELS-ITT-Config...")
            If Not Get_ELS_Config(DebugMsg) Then
                DebugMsg = AddByCrLfTS(DebugMsg, "Verify done with error.!")
                ElsConOk = False
                GoTo Check_NextStammNr_Error
            End If
            DebugMsg = AddByCrLfTS(DebugMsg, "Verify done.")
            DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: All transponders...")
            ' NeueAenderung is taken when a pass starts and becomes LetzteAenderung only when the
            ' pass completes. Because of the greater-than filter, records changed during the pass
            ' are picked up by the next one.
            NeueAenderung = DateToDateTimeDB(Now)
        ElseIf CheckChanged Then
            DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: Changed transponders...")
            NeueAenderung = DateToDateTimeDB(Now)
        Else
            If CheckDates Then
                DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: TrsProgDates...")
                If Not Update_TrsProgDates(DebugMsg) Then
                    DebugMsg = AddByCrLfTS(DebugMsg, "Verify done with error.!")
                    GoTo Check_NextStammNr_Error
                End If
                ' Modes 3 and 4 return right after their work, with the connections still open and
                ' StammNr pointing to the next mode. A caller that passes the value back therefore
                ' runs the deletion check, then the date sync, then the changed-record pass.
                Check_NextStammNr = True
                DebugMsg = AddByCrLfTS(DebugMsg, "Verify done.")
                ForceStammNrUpdateCnt = 0
                StammNrUpdateDone = False
                StammNr = 2
                Exit Function
            End If
            If CheckDeleted Then
                DebugMsg = AddByCrLfTS(DebugMsg, "Started verify: Deleted transponders...")
                If Not Check_ITT_Stamms(DebugMsg) Then
                    DebugMsg = AddByCrLfTS(DebugMsg, "Verify done with error.!")
                    GoTo Check_NextStammNr_Error
                End If
                Check_NextStammNr = True
                DebugMsg = AddByCrLfTS(DebugMsg, "Verify done.")
                StammNr = 3
                Exit Function
            End If
        End If

        xfields = "StammNr,StammTyp,TransponderSNr,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,gesperrt,Gueltig_von,Gueltig_bis,LetzteAenderung_am,TransponderTyp,ST_S1,ST_S2,ST_T1,ST_T2"
        ' Single mode matches type and serial, with single quotes doubled. Otherwise ElsCheckAll
        ' selects a scan by StammNr alone; without it, only records changed after LetzteAenderung
        ' are read.
        If CheckOne Then
            xwhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", Replace(tTyp2, "'", "''"), Replace(tSNr8, "'", "''"))
            xorderby = ""
        Else
            If ElsCheckAll Then
                xwhere = using1I("where StammNr > #", StammNr)
            Else
                xwhere = using2S("where StammNr > # and LetzteAenderung_am > #", CStr(StammNr), OdbcConELS.Convert_DateTime(LetzteAenderung))
            End If
            xorderby = "order by StammNr"
        End If
        ' Batches of four: UbndW=4 and the last argument 4 limit the rows read. Fewer than four
        ' rows means the pass has reached the end.
        UbndW = 4
        UbndF = 18
        ReDim xValues(UbndW, UbndF)
        If Not OdbcConELS.ODBC_ReadXRowsXFields("quadalin.Stamms", _
                xfields, _
                xwhere, _
                xorderby, _
                UbndF, _
                UbndW, _
                xValues, _
                100, _
                NoRecords, _
                writeLog, _
                DebugMsg, _
                0, _
                4) Then
            ElsConOk = False
            GoTo Check_NextStammNr_Error
        End If

        For i = 1 To NoRecords
            StammNr = valI(xValues(i, 1))
            LetzteAenderung_am = xValues(i, 13)
            TrsTyp = xValues(i, 14)
            ST_S1 = valI(xValues(i, 15))
            ST_S2 = valI(xValues(i, 16))
            ' Only type 0C with ST_S1=1 and ST_S2=-1 counts as programmable. Other transponders
            ' are still copied to ITT_Stamms but get no programming data, and existing data for
            ' them is deleted.
            IsProTrs = (TrsTyp = "0C" AndAlso ST_S1 = 1 AndAlso ST_S2 = -1)
            xNew = False
            xUpd = False
            If DO_DEBUGMODE Then
                msg = "Verifying SID: " & CStr(StammNr) & " - " & xValues(i, 3) & " - " & NameVorname(xValues(i, 5), xValues(i, 6))
                DebugMsg = AddByCrLfTS(DebugMsg, msg)
            End If

            xfields = "ITT_ST_T1,ITT_ST_T2,LastChanged"
            xwhere = WhereStammNr(StammNr)
            xorderby = ""
            UbndW2 = 1
            UbndF2 = 3
            ReDim xIttValues(UbndW2, UbndF2)
            If Not OdbcConITT.ODBC_ReadXRowsXFields("quadalin.ITT_Stamms", _
                    xfields, _
                    xwhere, _
                    xorderby, _
                    UbndF2, _
                    UbndW2, _
                    xIttValues, _
                    100, _
                    NoRecords2, _
                    writeLog2, _
                    DebugMsg, _
                    0, _
                    0) Then
                GoTo Check_NextStammNr_Error
            End If
            ' With no ITT row these come back empty, which the next test uses to detect a new
            ' person.
            xST_T1 = xIttValues(1, 1)
            xST_T2 = xIttValues(1, 2)
            ITT_LastChanged = xIttValues(1, 3)

            ' No ITT row yet: the person is added. For programmable transponders ITT_ZZone takes
            ' the person's zone on this installation's device (ITT_DEVICE_NR); others get 0.
            If ITT_LastChanged = "" Then
                If IsProTrs Then
                    xfields = "ZeitzonenNr"
                    xwhere = WhereStammNr(StammNr) & " and DeviceNr=" & CStr(ITT_DEVICE_NR)
                    xZZone = OdbcConELS.ODBC_Get_Field("quadalin.Device_Rechte", xfields, xwhere, xError, DebugMsg, False)
                    If xError Then GoTo Check_NextStammNr_Error
                Else
                    xZZone = "0"
                End If

                ' Rows with the same type and serial are removed first from ITT_Stamms and then
                ' from DeletedStamms. The transponder then appears once and is no longer listed as
                ' deleted.
                xfields = "StammNr"
                xwhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", TrsTyp, xValues(i, 3))
                ' xfields is reused to hold the found value; non-empty means a row exists.
                xfields = OdbcConITT.ODBC_Get_Field("quadalin.ITT_Stamms", xfields, xwhere, xError, DebugMsg, False)
                If xError Then GoTo Check_NextStammNr_Error
                If xfields <> "" Then
                    xSql = "delete from quadalin.ITT_Stamms"
                    xSql = xSql & " " & xwhere
                    If Not OdbcConITT.ODBC_ExecDeleteStatement("quadalin.ITT_Stamms", xSql, 0, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End If

                xfields = "LastChanged"
                xwhere = using2S("where TransponderTyp='#' and TransponderSNr='#'", TrsTyp, xValues(i, 3))
                xfields = OdbcConITT.ODBC_Get_Field("quadalin.DeletedStamms", xfields, xwhere, xError, DebugMsg, False)
                If xError Then GoTo Check_NextStammNr_Error
                If xfields <> "" Then
                    xSql = "delete from quadalin.DeletedStamms"
                    xSql = xSql & " " & xwhere
                    If Not OdbcConITT.ODBC_ExecDeleteStatement("quadalin.ITT_Stamms", xSql, 0, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End If

                ' The new row is positional and takes ST_T1/ST_T2 from ELS; xST_T2 then feeds the
                ' programming build.
                xST_T1 = xValues(i, 17)
                xST_T2 = xValues(i, 18)
                With OdbcConITT
                    xSql = "insert into quadalin.ITT_Stamms values ("
                    xSql = xSql & CStr(StammNr) & ","
                    xSql = xSql & AddHk(xValues(i, 2)) & ","
                    xSql = xSql & AddHk(TrsTyp) & ","
                    xSql = xSql & AddHk(xValues(i, 3)) & ","
                    xSql = xSql & EncloseOrNull(xValues(i, 4)) & ","
                    xSql = xSql & AddHk(xValues(i, 5)) & ","
                    xSql = xSql & EncloseOrNull(xValues(i, 6)) & ","
                    xSql = xSql & EncloseOrNull(xValues(i, 7)) & ","
                    xSql = xSql & EncloseOrNull(xValues(i, 8)) & ","
                    xSql = xSql & EncloseOrNull(xValues(i, 9)) & ","
                    xSql = xSql & xValues(i, 10) & ","
                    xSql = xSql & .Convert_DateTime(xValues(i, 11)) & ","
                    xSql = xSql & .Convert_DateTime(xValues(i, 12)) & ","
                    xSql = xSql & CStr(valI(xZZone)) & ","
                    xSql = xSql & "0,"
                    xSql = xSql & "null,null,null,null,"
                    xSql = xSql & .Convert_DateTime(xST_T1) & ","
                    xSql = xSql & .Convert_DateTime(xST_T2) & ","
                    xSql = xSql & "null,null,"
                    xSql = xSql & "null,null,"
                    xSql = xSql & .Convert_DateTime(LetzteAenderung_am)
                    xSql = xSql & ")"
                    If Not .ODBC_ExecInsertStatement("quadalin.ITT_Stamms", xSql, 0, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End With
                xNew = True
            ElseIf Left(LetzteAenderung_am, 19) <> Left(ITT_LastChanged, 19) Then
                If IsProTrs Then
                    xfields = "ZeitzonenNr"
                    xwhere = WhereStammNr(StammNr) & " and DeviceNr=" & CStr(ITT_DEVICE_NR)
                    xZZone = OdbcConELS.ODBC_Get_Field("quadalin.Device_Rechte", xfields, xwhere, xError, DebugMsg, False)
                    If xError Then GoTo Check_NextStammNr_Error
                Else
                    xZZone = "0"
                End If

                With OdbcConITT
                    xSql = "update quadalin.ITT_Stamms set "
                    xSql = xSql & "StammTyp=" & AddHk(xValues(i, 2))
                    xSql = xSql & ",Transpondertyp=" & AddHk(TrsTyp)
                    xSql = xSql & ",TransponderSNr=" & AddHk(xValues(i, 3))
                    xSql = xSql & ",KartenNr=" & AddHk(xValues(i, 4))
                    xSql = xSql & ",Name=" & AddHk(xValues(i, 5))
                    xSql = xSql & ",Vorname=" & EncloseOrNull(xValues(i, 6))
                    xSql = xSql & ",Feld1=" & EncloseOrNull(xValues(i, 7))
                    xSql = xSql & ",Feld2=" & EncloseOrNull(xValues(i, 8))
                    xSql = xSql & ",Feld3=" & EncloseOrNull(xValues(i, 9))
                    xSql = xSql & ",gesperrt=" & xValues(i, 10)
                    xSql = xSql & ",Gueltig_von=" & .Convert_DateTime(xValues(i, 11))
                    xSql = xSql & ",Gueltig_bis=" & .Convert_DateTime(xValues(i, 12))
                    xSql = xSql & ",ITT_ZZone=" & CStr(valI(xZZone))
                    xSql = xSql & ",ITT_ST_T1=" & .Convert_DateTime(xValues(i, 17))
                    xST_T1 = xValues(i, 17)
                    xSql = xSql & ",ITT_ST_T2=" & .Convert_DateTime(xValues(i, 18))
                    xST_T2 = xValues(i, 18)
                    xSql = xSql & ",LastChanged=" & .Convert_DateTime(LetzteAenderung_am)
                    xSql = xSql & " " & WhereStammNr(StammNr)
                    If Not .ODBC_ExecUpdateStatement("quadalin.ITT_Stamms", xSql, 0, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End With
                xUpd = True
            Else
                ' Unchanged record: only TrsProgData is reconciled. A programmable transponder
                ' without data is rebuilt, and a non-programmable one loses its data.
                xfields = "StammNr"
                xwhere = WhereStammNr(StammNr)
                xfields = OdbcConITT.ODBC_Get_Field("quadalin.TrsProgData", xfields, xwhere, xError, DebugMsg, False)
                If xError Then GoTo Check_NextStammNr_Error
                If xfields = "" Then
                    If IsProTrs Then
                        xNew = True
                    End If
                ElseIf Not IsProTrs Then
                    xSql = "delete from quadalin.TrsProgData"
                    xSql = xSql & " " & xwhere
                    If Not OdbcConITT.ODBC_ExecDeleteStatement("quadalin.TrsProgData", xSql, 0, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End If
            End If

            ' xrecord(0) carries ST_T2, taken from ELS for new or changed rows and from ITT
            ' otherwise. xrecord(1) to (12) carry the first twelve ELS fields, in the order
            ' Build_TrsProgData reads them.
            If IsProTrs AndAlso (xNew Or xUpd) Then
                BuildFull = True
                NichtGueltig = False
                GueltigBisDB = ""
                xrecord(0) = xST_T2
                For k = 1 To 12
                    xrecord(k) = xValues(i, k)
                Next
                ProgData = Build_TrsProgData(xrecord, BuildFull, DebugMsg, xError, NichtGueltig, GueltigBisDB, ProgIncomplete)
                If xError Then
                    ElsConOk = False
                    GoTo Check_NextStammNr_Error
                End If
                DoEvents()
                DoEvents()
                DoEvents()
                DoEvents()
                ' An empty result (builder error or missing configuration) writes nothing.
                ' Otherwise the data is upserted with ProgRequired=1 and the failed-right count in
                ' ProgIncomplete.
                If ProgData <> "" Then
                    xSql = "update quadalin.TrsProgData set "
                    xSql = xSql & "ProgRequired=1"
                    xSql = xSql & ",ProgIncomplete=" & CStr(ProgIncomplete)
                    xSql = xSql & ",IntData=" & AddHk(ProgData)
                    xSql = xSql & ",LastChanged=now(*)"
                    xSql = xSql & " " & WhereStammNr(StammNr)
                    If Not OdbcConITT.ODBC_ExecUpdateStatement("quadalin.TrsProgData", xSql, 100100, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                    If ExecError Then
                        xSql = "insert into quadalin.TrsProgData values ("
                        xSql = xSql & CStr(StammNr) & ","
                        xSql = xSql & CStr(1) & ","
                        xSql = xSql & CStr(ProgIncomplete) & ","
                        xSql = xSql & AddHk(ProgData) & ","
                        xSql = xSql & "now(*))"
                        If Not OdbcConITT.ODBC_ExecInsertStatement("quadalin.TrsProgData", xSql, 0, ExecError, True, DebugMsg) Then
                            GoTo Check_NextStammNr_Error
                        End If
                    End If
                End If
            End If

            ' In a full scan, ITT rows with a StammNr strictly between the previous and the
            ' current ELS StammNr have no ELS counterpart and are deleted. Example: previous 17
            ' and current 21 deletes 18, 19 and 20.
            If ElsCheckAll Then
                If LastStammNr + 1 < StammNr Then
                    xSql = "delete from quadalin.ITT_Stamms"
                    xSql = xSql & " where StammNr > " & CStr(LastStammNr)
                    xSql = xSql & " and StammNr < " & CStr(StammNr)
                    If Not OdbcConITT.ODBC_ExecDeleteStatement("quadalin.ITT_Stamms", xSql, 100100, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End If
                LastStammNr = StammNr
            End If
            DoEvents()
            DoEvents()
            DoEvents()
            DoEvents()
            If CancelProgram Then GoTo Check_NextStammNr_Error
            ' When both flags are set, the batch stops after this record. ExitedEarly records that
            ' rows were left over, so the end-of-pass block is skipped and StammNr marks where to
            ' resume.
            If HandleTrsDataActive AndAlso CheckStammNrActive Then
                ExitedEarly = (i < NoRecords)
                Exit For
            End If
        Next

        ' End of pass: fewer than four rows were read and all were handled. In a full scan, ITT
        ' rows above the last StammNr are then deleted. Outside single mode the change time
        ' advances and ElsCheckAll is cleared, and both connections are closed.
        If NoRecords < 4 AndAlso Not ExitedEarly Then
            If Not CheckOne Then
                If ElsCheckAll Then
                    xSql = "delete from quadalin.ITT_Stamms"
                    xSql = xSql & " where StammNr > " & CStr(StammNr)
                    If Not OdbcConITT.ODBC_ExecDeleteStatement("quadalin.ITT_Stamms", xSql, 100100, ExecError, True, DebugMsg) Then
                        GoTo Check_NextStammNr_Error
                    End If
                End If
                DebugMsg = AddByCrLfTS(DebugMsg, "Verify transponders done.")
                LetzteAenderung = NeueAenderung
                ElsCheckAll = False
            End If
            If itt4Connected Then
                If itt4_DisconnectDOMITTDBA(DebugMsg) Then
                    DebugMsg = AddByCrLfTS(DebugMsg, "ITT database connection closed.")
                End If
            End If
            If els4Connected Then
                If Not els4_DisconnectQuadalin(DebugMsg) Then
                    ElsConOk = False
                    GoTo Check_NextStammNr_Error
                End If
                DebugMsg = AddByCrLfTS(DebugMsg, "ELS database connection closed.")
            End If
            ' In single mode StammNr becomes -1 only if no record matched and it is still 1;
            ' otherwise it keeps the matched StammNr.
            If CheckOne Then
                If StammNr = 1 Then
                    StammNr = -1
                End If
            Else
                StammNr = -1
            End If
        End If
        Return True

' Any failure closes both connections and sets StammNr to -1. LetzteAenderung is not advanced, so
' the next pass checks the same changes again.
Check_NextStammNr_Error:
        If itt4Connected Then
            If itt4_DisconnectDOMITTDBA(DebugMsg) Then
                DebugMsg = AddByCrLfTS(DebugMsg, "ITT database connection closed. (FctFailed)")
            End If
        End If
        If els4Connected Then
            If els4_DisconnectQuadalin(DebugMsg) Then
                DebugMsg = AddByCrLfTS(DebugMsg, "ELS database connection closed. (FctFailed)")
            End If
        End If
        StammNr = -1
        Return False
    End Function
#End Region

#Region " Connections "
    ''' <summary>
    ''' Passes the RunAsThread setting straight through to the ELS connection object.
    ''' </summary>
    Public Property els4_RunAsThread() As Boolean
        Get
            Return OdbcConELS.ODBC_RunAsThread
        End Get
        Set(ByVal value As Boolean)
            OdbcConELS.ODBC_RunAsThread = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the ELS connection with the login from Get_Quadalin_Login on ELS_DB_DSN, after
    ''' ODBC_Init receives ELS_USE_MSSQL and ELS_USE_FBSQL. It returns True at once if the
    ''' connection is already open, and sets els4Connected only after a successful open.
    ''' </summary>
    Private Function els4_ConnectAsQuadalin(ByRef DebugMsg As String) As Boolean
        If els4Connected Then Return True

        Dim RetVal As Boolean
        Dim msg As String
        Dim xUser As String = ""
        Dim xPwd As String = ""

        Get_Quadalin_Login(xUser, xPwd)
        OdbcConELS.ODBC_Init(ELS_USE_MSSQL, ELS_USE_FBSQL)
        If Not OdbcConELS.ODBC_OpenDatabase(xUser, xPwd, ELS_DB_DSN, DebugMsg) Then
            Return False
        End If
        msg = using1S("Connection to database: '#' opened...", ELS_DB_START)
        DebugMsg = AddByCrLfTS(DebugMsg, msg)
        els4Connected = True
        RetVal = True
        Return RetVal
    End Function

    ''' <summary>
    ''' Closes the ELS connection, then blocks for xWait=100 while still processing events.
    ''' els4Connected is cleared even when the close fails, and the close result is returned.
    ''' </summary>
    Public Function els4_DisconnectQuadalin(ByRef DebugMsg As String) As Boolean
        If Not els4Connected Then Return True

        Dim RetVal As Boolean = OdbcConELS.ODBC_CloseDatabase(ELS_DB_DSN, DebugMsg)
        xWait = 100
        els4Connected = False
        Return RetVal
    End Function

    ''' <summary>
    ''' Passes the RunAsThread setting straight through to the ITT connection object.
    ''' </summary>
    Public Property itt4_RunAsThread() As Boolean
        Get
            Return OdbcConITT.ODBC_RunAsThread
        End Get
        Set(ByVal value As Boolean)
            OdbcConITT.ODBC_RunAsThread = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the ITT connection with the login from Get_DOMITTDBA_Login on ITT_DB_DSN, using the
    ''' ITT driver flags. It returns True at once if the connection is already open, and sets
    ''' itt4Connected only after a successful open.
    ''' </summary>
    Private Function itt4_ConnectAsDOMITTDBA(ByRef DebugMsg As String) As Boolean
        If itt4Connected Then Return True

        Dim msg As String
        Dim xUser As String = ""
        Dim xPwd As String = ""

        Get_DOMITTDBA_Login(xUser, xPwd)
        OdbcConITT.ODBC_Init(ITT_USE_MSSQL, ITT_USE_FBSQL)
        If Not OdbcConITT.ODBC_OpenDatabase(xUser, xPwd, ITT_DB_DSN, DebugMsg) Then
            Return False
        End If
        msg = using1S("Connection to database: '#' opened...", ITT_DB_START)
        DebugMsg = AddByCrLfTS(DebugMsg, msg)
        itt4Connected = True
        Return True
    End Function

    ''' <summary>
    ''' Closes the ITT connection, waits through xWait=100, and clears itt4Connected whether or not
    ''' the close succeeded.
    ''' </summary>
    Public Function itt4_DisconnectDOMITTDBA(ByRef DebugMsg As String) As Boolean
        If Not itt4Connected Then Return True

        Dim RetVal As Boolean = OdbcConITT.ODBC_CloseDatabase(ITT_DB_DSN, DebugMsg)
        xWait = 100
        itt4Connected = False
        Return RetVal
    End Function

    ''' <summary>
    ''' Setting a value starts xWaitTimer, then loops on DoEvents until the timer reports the time
    ''' has passed. The caller is blocked, but events keep being processed.
    ''' </summary>
    Private WriteOnly Property xWait() As Integer
        Set(ByVal value As Integer)
            xWaitTimer(value, 1)
            Do While Not xWaitTimer(0, 2)
                DoEvents()
            Loop
        End Set
    End Property

    ''' <summary>
    ''' Mode 1 stores the start tick and the wait. Mode 2 returns True once the ticks since the
    ''' start reach the wait, or when the current tick is below the start tick; any other case
    ''' returns False. Example: start 5000 and wait 100 give False at 5050 and True at 5100. The
    ''' statics form a single timer per instance, so each mode 1 call restarts it.
    ''' </summary>
    Private Function xWaitTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static WaitMsec As Integer
        Static StartTick As Integer
        Dim xTick As Integer

        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                xTick = Get_TickCount()
                If StartTick > xTick OrElse (xTick - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
        Return False
    End Function
#End Region

End Class
