' Holds the shared database helpers used when card access rights are maintained. Small lookups
' read a device's line, client number, type and description. Two readers fill the module-wide
' xDeviceTypen and xTrspTypen tables, and formatters build reader and card labels.
' Insert_Device_Rechte and Delete_Device_Rechte change rows in quadalin.Device_Rechte, then queue
' a "ZU" command through Send_OnlineCmd, which writes to quadalin.OnlineCmd only when the device
' has a line number. Each step inside these writers is called with DoCommit False, so a single
' Commit or Rollback at the caller's level covers the right change, its group assignments and the
' queued command.
Option Strict Off
Option Explicit On

Module STDX

    Public TBL_LESER As String
    ''' <summary>
    ''' Passed as the first argument of the SQL_Exec calls for Device_Rechte rows, as TBL_ONLINE_CMD
    ''' and TBL_GRUPPENZUORDNUNG are for their tables. None of them is assigned in this module.
    ''' </summary>
    Public TBL_ZUTRITTSRECHT As String
    Public TBL_TEMPRECHT As String
    Public TBL_ONLINE_CMD As String
    Public TBL_GRUPPENZUORDNUNG As String

    ''' <summary>
    ''' Reads Devices.LineNr for one device and converts it with valI. Send_OnlineCmd relies on a 0
    ''' result to skip queuing a command.
    ''' </summary>
    Public Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xResult As String
        '
        xResult = Get_Field("quadalin.Devices", "LineNr", "where DeviceNr=" & DeviceNr, DbError)
        ' On a database error the result stays 0, the same value a device without a line returns.
        If DbError Then Exit Function
        '
        Get_LineNr = valI(xResult)
        '
    End Function

    ''' <summary>
    ''' Returns Get_Field's text unchanged and passes DbError through to the caller.
    ''' </summary>
    Public Function Get_ZuoDevice_Desc(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Get_ZuoDevice_Desc = Get_Field("quadalin.VDevice_Zuordnung2", "ZuoDeviceDesc", "where DeviceNr=" & DeviceNr, DbError)
        Exit Function
    End Function

    ''' <summary>
    ''' A type counts as existing only when its Beschreibung is non-empty, so a row with an empty
    ''' description is treated as missing. using1S puts the AddHk result in place of the #
    ''' placeholder.
    ''' </summary>
    Public Function StammTyp_Exists(ByVal sTyp As String, ByRef DbError As Boolean) As Boolean
        Dim xTmp As String
        '
        xTmp = Get_Field("quadalin.Stamm_Typen", "Beschreibung", using1S("where StammTyp=#", AddHk(sTyp)), DbError)
        ' On a database error the function returns False, the same as for a missing type.
        If DbError Then Exit Function
        '
        StammTyp_Exists = (xTmp <> "")
    End Function

    ''' <summary>
    ''' Counts rows in quadalin.Stamms, either for one type or for all types, and sets CheckMandant
    ''' to True just before the count.
    ''' </summary>
    Public Function Get_StammTypCount(ByVal sTyp As String, ByRef DbError As Boolean) As Integer
        Dim xWhere As String
        Dim xResult As Integer
        '
        xWhere = ""
        ' Only a two-character type filters the count. Any other length counts every row.
        If Len(sTyp) = 2 Then xWhere = using1S("where StammTyp=#", AddHk(sTyp))
        '
        CheckMandant = True
        '
        xResult = Get_Result("quadalin.Stamms", "count(*)", xWhere, DbError)
        Get_StammTypCount = xResult
        '
    End Function

    ''' <summary>
    ''' Unlike Get_LineNr, this function does not stop on DbError. The caller must check DbError to
    ''' tell a failed read from client 0.
    ''' </summary>
    Public Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xResult As String
        '
        xResult = Get_Field("quadalin.Devices", "MandantNr", "where DeviceNr=" & DeviceNr, DbError)
        '
        Get_Device_Mandant = valI(xResult)
        '
    End Function

    ''' <summary>
    ''' Refills xDeviceTypen, indexed by the converted type code, with the DT_Beschreibung of each
    ''' distinct type in VDevices. It returns False on a count or read error. The table is cleared
    ''' only after a successful read, so on a failure it keeps its old entries.
    ''' </summary>
    Public Function Read_DeviceTypes() As Boolean
        Dim nn As Integer
        Dim i As Integer
        Dim NrCntr As Integer
        Dim xCount As Integer
        Dim DbError As Boolean
        Dim Fields As String
        Dim condi As String
        Dim order As String
        Dim xResult(,) As String
        Dim xDeviceTyp As Integer
        Dim sTyp As String
        '
        xCount = Get_Count("quadalin.VDevices", "", 0, DbError)
        If DbError Then Exit Function
        '
        If xCount = 0 Then
            ' An empty view counts as success and leaves xDeviceTypen as it was.
            Read_DeviceTypes = True
            Exit Function
        End If
        '
        Fields = "distinct " & "DeviceTyp,DT_Beschreibung"
        condi = ""
        order = ""
        NrCntr = 2
        ' ReDim bounds are upper limits, so this gives xCount+1 rows by 3 columns. Rows are used
        ' from index 1 and column 0 is unused. The distinct result can never have more rows than
        ' the full count.
        ReDim xResult(xCount, NrCntr)
        '
        If Not ReadXRowsXFields("quadalin.VDevices", Fields, condi, order, NrCntr, xCount, xResult, 100, nn, DbError) Then
            xResult = Nothing ' freeMem
            Exit Function
        End If
        '
        Array.Clear(xDeviceTypen, 0, xDeviceTypen.Length)
        '
        For i = 1 To nn
            '
            xDeviceTyp = valHexStrI(xResult(i, 1))
            ' sTyp keeps the raw text, so the Select compares it against the exact code strings.
            ' xDeviceTyp is its integer form and serves as the array index.
            sTyp = xResult(i, 1)
            '
            Select Case sTyp
                ' Only the listed codes are stored. Any other code is skipped and its slot stays
                ' cleared. Adding a code here also needs xDeviceTypen to be large enough for its
                ' index.
                Case "11", "12", "13", "15", "16", "18", "22", "32", "34", "36", "3C", "3E", "3F", _
                     "42", "47", "4B", "4F", "50", "53", "58", "5C", "62", "71"
                    xDeviceTypen(xDeviceTyp) = xResult(i, 2)
                Case Else

            End Select
            '
        Next i
        '
        xResult = Nothing ' freeMem
        '
        Read_DeviceTypes = True

    End Function

    ''' <summary>
    ''' Follows the same pattern as Read_DeviceTypes for quadalin.Transponder_Typen into xTrspTypen.
    ''' Here, though, an empty table is an error shown in a message box and returns False, and rows
    ''' are read in TransponderTyp order.
    ''' </summary>
    Public Function Read_TrspTypes() As Boolean
        Dim nn As Integer
        Dim i As Integer
        Dim NrCntr As Integer
        Dim xCount As Integer
        Dim DbError As Boolean
        Dim Fields As String
        Dim condi As String
        Dim order As String
        Dim xResult(,) As String
        Dim xTrspTyp As Integer
        Dim sTyp As String
        '
        xCount = Get_Count("quadalin.Transponder_Typen", "", 0, DbError)
        If DbError Then Exit Function
        '
        If xCount = 0 Then
            MsgBox("Error reading table: 'Transponder_Typen' (Count=0).!", MsgBoxStyle.Critical)
            Exit Function
        End If
        '
        Fields = "TransponderTyp,Beschreibung"
        condi = ""
        order = "order by TransponderTyp"
        NrCntr = 2
        ReDim xResult(xCount, NrCntr)
        '
        If Not ReadXRowsXFields("quadalin.Transponder_Typen", Fields, condi, order, NrCntr, xCount, xResult, 100, nn, DbError) Then
            xResult = Nothing ' freeMem
            Exit Function
        End If
        '
        Array.Clear(xTrspTypen, 0, xTrspTypen.Length)
        '
        For i = 1 To nn
            '
            xTrspTyp = valHexStrI(xResult(i, 1))
            sTyp = xResult(i, 1)
            '
            Select Case sTyp
                ' Eight codes in two Case groups are stored, and both groups make the same
                ' assignment. Any other code is dropped.
                Case "00", "01", "02", "03"
                    xTrspTypen(xTrspTyp) = xResult(i, 2)
                Case "0A", "0C", "2A", "2B"
                    xTrspTypen(xTrspTyp) = xResult(i, 2)
                Case Else

            End Select

        Next i
        '
        xResult = Nothing ' freeMem
        '
        Read_TrspTypes = True

    End Function

    ''' <summary>
    ''' Joins surname and first name as "n, v". A blank or whitespace-only first name gives n alone,
    ''' e.g. ("Muster", " ") returns "Muster".
    ''' </summary>
    Public Function NameVorname(ByVal n As String, ByVal v As String) As String
        '
        If Trim(v) <> "" Then
            NameVorname = n & ", " & v
        Else
            NameVorname = n
        End If
        '
    End Function

    ''' <summary>
    ''' Builds a bracketed tag from LeserNr, or from DeviceNr under the lg(26) caption when LeserNr
    ''' is empty, and appends it to DeviceDesc after a space. For example, DeviceDesc "Gate" with
    ''' LeserNr "7" gives "Gate [" &amp; leser &amp; ": 7]". An empty DeviceDesc returns the tag
    ''' alone.
    ''' </summary>
    Public Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim xTmp As String
        '
        If LeserNr = "" Then
            xTmp = "[" & lg(26) & ": " & DeviceNr & "]"
        Else
            xTmp = "[" & leser & ": " & LeserNr & "]"
        End If
        '
        If DeviceDesc = "" Then
            LeserName = xTmp
        ElseIf xTmp = "" Then
            LeserName = DeviceDesc
        Else
            LeserName = DeviceDesc & " " & xTmp
        End If
        '
    End Function

    ''' <summary>
    ''' Asks fmStrL for MinI(Len(DeviceDesc), 20) characters, so a 25-character description is
    ''' requested at 20 and a 12-character one at 12. The tag is added after this cut, so the full
    ''' label can be longer than 20.
    ''' </summary>
    Public Function lesername20(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim xTmp As String
        '
        xTmp = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
        lesername20 = LeserName(DeviceNr, LeserNr, xTmp, DeviceTyp)
        '
    End Function

    ''' <summary>
    ''' Uses the same layout as LeserName, but for cards. The tag holds KartenNr under the karte
    ''' caption, or StammNr under lg(23) when KartenNr is empty, and follows StammDesc after a
    ''' space.
    ''' </summary>
    Public Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim xTmp As String
        '
        If KartenNr = "" Then
            xTmp = "[" & lg(23) & ": " & StammNr & "]"
        Else
            xTmp = "[" & karte & ": " & KartenNr & "]"
        End If
        '
        If StammDesc = "" Then
            KartenName = xTmp
        Else
            KartenName = StammDesc & " " & xTmp
        End If
        '
    End Function

    ''' <summary>
    ''' The description is limited in the same way as in lesername20 before the card tag is added.
    ''' </summary>
    Public Function KartenName20(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        '
        KartenName20 = KartenName(StammNr, KartenNr, fmStrL(StammDesc, MinI(Len(StammDesc), 20)))
        '
    End Function

    ''' <summary>
    ''' Reads the card number and name for one StammNr and formats them as "Surname, First [tag]".
    ''' The name part is limited to 20 characters before the tag is appended.
    ''' </summary>
    Public Function Get_KartenName20(ByVal StammNr As Integer) As String
        Dim sFields As String
        Dim sOrder As String
        Dim sCondi As String
        Dim iRecords As Integer
        Dim DbError As Boolean
        Dim RecordsFound As Integer
        '
        Dim FieldCount As Integer = 3
        Dim RecordCount As Integer = 1
        ' Bounds (1, 3) give a 2 by 4 array. Row 1, columns 1 to 3, is read back as KartenNr, Name
        ' and Vorname.
        Dim xResult(RecordCount, FieldCount) As String
        Dim KartenNr As String
        Dim VName As String
        Dim NName As String
        '
        sFields = "KartenNr,Name,Vorname"
        sCondi = "where StammNr=" & StammNr
        sOrder = ""
        ' Only the first matching row is read, and only row 1 is used.
        iRecords = RecordCount
        '
        If Not ReadXRowsXFields("quadalin.Stamms", sFields, sCondi, sOrder, FieldCount, iRecords, xResult, 100, RecordsFound, DbError) Then
            xResult = Nothing
            ' On a read failure or a missing card, the number itself is returned as text, e.g.
            ' "42".
            Get_KartenName20 = StammNr
            Exit Function
        ElseIf (RecordsFound = 0) Then
            xResult = Nothing
            Get_KartenName20 = StammNr
            Exit Function
        End If
        '
        KartenNr = xResult(1, 1)
        NName = xResult(1, 2)
        VName = xResult(1, 3)
        xResult = Nothing
        '
        Get_KartenName20 = KartenName20(StammNr, KartenNr, NameVorname(NName, VName))
        '
    End Function

    ''' <summary>
    ''' Follows the same pattern for a device: LeserNr, Beschreibung and DeviceTyp come from
    ''' quadalin.Devices and go to lesername20.
    ''' </summary>
    Public Function Get_LeserName20(ByVal DeviceNr As Integer) As String
        Dim sFields As String
        Dim sOrder As String
        Dim sCondi As String
        Dim iRecords As Integer
        Dim DbError As Boolean
        Dim RecordsFound As Integer
        '
        Dim FieldCount As Integer = 3
        Dim RecordCount As Integer = 1
        Dim xResult(RecordCount, FieldCount) As String
        Dim LeserNr As String
        Dim DeviceDesc As String
        Dim DeviceTyp As String
        '
        sFields = "LeserNr,Beschreibung,DeviceTyp"
        sCondi = "where DeviceNr=" & DeviceNr
        sOrder = ""
        iRecords = RecordCount
        '
        If Not ReadXRowsXFields("quadalin.Devices", sFields, sCondi, sOrder, FieldCount, iRecords, xResult, 100, RecordsFound, DbError) Then
            xResult = Nothing
            ' On a read failure or a missing device, the device number itself is returned as text.
            Get_LeserName20 = DeviceNr
            Exit Function
        ElseIf (RecordsFound = 0) Then
            xResult = Nothing
            Get_LeserName20 = DeviceNr
            Exit Function
        End If
        '
        LeserNr = xResult(1, 1)
        DeviceDesc = xResult(1, 2)
        DeviceTyp = xResult(1, 3)
        xResult = Nothing
        '
        Get_LeserName20 = lesername20(DeviceNr, LeserNr, DeviceDesc, DeviceTyp)
        '
    End Function

    ''' <summary>
    ''' Takes the device number as text and converts it with valI before building the where clause.
    ''' </summary>
    Public Function Get_DeviceTyp(ByVal xDeviceNr As String, ByRef DbError As Boolean) As String
        '
        Get_DeviceTyp = Get_Field("quadalin.Devices", "DeviceTyp", "where DeviceNr=" & valI(xDeviceNr), DbError)
        '
    End Function

    ''' <summary>
    ''' Grants a card access to a device under a time zone. It inserts the Device_Rechte row and,
    ''' when SQL_ExecInsertStatement sets JustInserted, updates that row with the zone and change
    ''' stamp. It then queues a "ZU" command carrying the zone and commits only when DoCommit is
    ''' set.
    ''' </summary>
    Public Function Insert_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZeitzonenNr As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim JustInserted As Boolean
        Dim Inserted As Boolean
        Dim CmdDesc As String
        Dim SqlStatement As String
        Dim Fields As String
        Const TBL_NAME As String = "quadalin.Device_Rechte"
        '
        Fields = StammNr & ","
        Fields = Fields & DeviceNr & ","
        Fields = Fields & ZeitzonenNr & ","
        ' now(*) is sent as SQL text, and uid is the only value passed through AddHk.
        Fields = Fields & "now(*)," & AddHk(uid)
        '
        SqlStatement = using2S("insert into # (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) values(#)", TBL_NAME, Fields)
        ' Both names are looked up before the statement runs, so each call costs two extra reads.
        CmdDesc = Get_KartenName20(StammNr) & " - " & Get_LeserName20(DeviceNr) & " - " & lg(27) & ": " & ZeitzonenNr
        '
        If Not SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, "", CmdDesc, SqlStatement, -193, JustInserted, uid, DeviceMndt, False) Then Exit Function
        '
        If JustInserted Then
            '
            Fields = "ZeitzonenNr=" & ZeitzonenNr & ","
            Fields = Fields & "LetzteAenderung_am=now(*),"
            Fields = Fields & "LetzteAenderung_von=" & AddHk(uid)
            SqlStatement = using2S("update # set # ", TBL_NAME, Fields)
            ' The update matches on StammNr and DeviceNr, the same key the insert used, so only
            ' rows for this card and device change.
            SqlStatement = SqlStatement & using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
            If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", CmdDesc, SqlStatement, 0, Inserted, uid, DeviceMndt, False) Then Exit Function
        End If
        '
        If Not Send_OnlineCmd("ZU", DeviceNr, StammNr, CStr(ZeitzonenNr), False) Then Exit Function
        '
        If DoCommit Then
            ' Any step that fails before this point returns False without a rollback, which leaves
            ' ending the transaction to the caller.
            If Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        '
        Insert_Device_Rechte = True
        '
    End Function

    ''' <summary>
    ''' Removes rights for one card on a device, or for every card on it when StammNr is -1. When
    ''' SQL_ExecDeleteStatement leaves OK False, a "ZU" command with parameter "0" is queued,
    ''' carrying -1 as the card number in the all-cards case. Matching group assignments are then
    ''' removed from quadalin.Gruppen_Zuordnung.
    ''' </summary>
    Public Function Delete_Device_Rechte(ByVal StammNr As Integer, _
                                         ByVal DeviceNr As Integer, _
                                         ByVal uid As String, _
                                         ByVal MandantNr As Integer, _
                                         ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean
        Dim xGpNr As String
        Dim DeleteWhere As String
        Dim SqlStatement As String
        Dim OK As Boolean
        Dim CmdDesc As String
        Dim GruppenFields As String

        Dim TBL_NAME As String = "quadalin.Device_Rechte"
        '
        If StammNr = -1 Then
            '
            DeleteWhere = using1I("where DeviceNr=#", DeviceNr)
            CmdDesc = Get_LeserName20(DeviceNr) & " " & lg(110)
            '
        Else
            DeleteWhere = using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
            CmdDesc = Get_KartenName20(StammNr) & " - " & Get_LeserName20(DeviceNr)
            '
        End If
        '
        SqlStatement = using2S("DELETE FROM # #", TBL_NAME, DeleteWhere)
        '
        If Not SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", CmdDesc, SqlStatement, 100100, OK, uid, MandantNr, False) Then Exit Function
        '
        If Not OK Then
            '
            If Not Send_OnlineCmd("ZU", DeviceNr, StammNr, "0", False) Then Exit Function
            '
        End If
        '
        If USE_AREA_ZUO Then
            ' The group lookup reuses DeleteWhere, so it selects the groups of the same card and
            ' device from the view chosen by USE_AREA_ZUO.
            TBL_NAME = "quadalin.VStamms_BE_GpZuordnung"
        Else
            TBL_NAME = "quadalin.VStamms_GpZuordnung"
        End If
        '
        SqlStatement = "select GruppenNr from " & TBL_NAME & " " & DeleteWhere
        ' This builds a nested select. For example, DeviceNr 5 with StammNr 42 gives: where
        ' GruppenNr in (select GruppenNr from <view> where StammNr=42 and DeviceNr=5).
        DeleteWhere = "where GruppenNr in (" & SqlStatement & ")"
        TBL_NAME = "quadalin.Gruppen_Zuordnung"
        '
        If USE_MSSQL Or USE_FBSQL Then
            ' On MSSQL or Firebird, Get_FieldList collects the distinct numbers; otherwise the SQL
            ' list() aggregate returns them in one field. In either case, xGpNr is then placed
            ' directly inside in (...).
            GruppenFields = "distinct GruppenNr"
            xGpNr = Get_FieldList(TBL_NAME, GruppenFields, DeleteWhere, DbError, False)
        Else
            GruppenFields = "list(distinct GruppenNr)"
            xGpNr = Get_Field(TBL_NAME, GruppenFields, DeleteWhere, DbError)
        End If
        If DbError Then Exit Function
        '
        If xGpNr <> "" Then
            '
            DeleteWhere = "where GruppenNr in (" & xGpNr & ")"
            ' For a single card, only its own assignments in those groups are deleted. With
            ' StammNr -1, every assignment in those groups is deleted.
            If StammNr <> -1 Then DeleteWhere = DeleteWhere & " and StammNr=" & StammNr
            CmdDesc = Get_KartenName20(StammNr) & " - " & lg(112) & ": " & xGpNr
            SqlStatement = using2S("DELETE FROM # #", TBL_NAME, DeleteWhere)
            If Not SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", CmdDesc, SqlStatement, 100, OK, uid, MandantNr, False) Then Exit Function
            '
        End If
        '
        If DoCommit Then
            If Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        '
        Delete_Device_Rechte = True
        '
    End Function

    ''' <summary>
    ''' Reads the ZeitzonenNr stored for one card and device and returns it as an integer via valI.
    ''' Only element (1, 1) of the result array is used.
    ''' </summary>
    Public Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xResult As Integer
        '
        Dim FieldCount As Integer = 1
        Dim RecordCount As Integer = 1
        Dim sResult(RecordCount, FieldCount) As String
        Dim sFields As String
        Dim sOrder As String
        Dim sCondi As String
        Dim iRecords As Integer
        Dim RecordsFound As Integer
        Dim ReadError As Boolean
        Dim xTmp As String
        '
        sFields = "ZeitzonenNr"
        sCondi = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
        sOrder = ""
        iRecords = RecordCount
        '
        If Not ReadXRowsXFields("quadalin.Device_Rechte", sFields, sCondi, sOrder, FieldCount, iRecords, sResult, 100, RecordsFound, ReadError) Then
            sResult = Nothing
            DbError = True
            ' Read failure sets DbError. A missing row leaves DbError untouched and returns 0, so
            ' a stored zone 0 and no right look the same.
            Exit Function
        ElseIf (RecordsFound = 0) Then
            sResult = Nothing
            Exit Function
        End If
        '
        xTmp = sResult(1, 1)
        sResult = Nothing
        xResult = valI(xTmp)
        '
        Get_Device_Rechte = xResult
        '
    End Function

    Public Function Send_OnlineCmd(ByVal kommando As String, _
                                   ByVal DeviceNr As Integer, _
                                   ByVal StammNr As Integer, _
                                   ByVal parameter As String, _
                                   ByVal DoCommit As Boolean) As Boolean
        '
        Dim DbError As Boolean
        ' The constant 3 is written into the state position of every queued row.
        Dim xState As Integer = 3
        Dim xLineNr As Integer
        Dim SqlStatement As String
        Dim xFields As String
        Dim inserted As Boolean
        Dim TableName As String
        '
        Select Case kommando
            Case "ZU"
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Send_OnlineCmd", MsgBoxStyle.Exclamation, "ELS5 <Internal error>")
                GoTo ENDE
        End Select
        '
        xLineNr = Get_LineNr(DeviceNr, DbError)
        If DbError Then GoTo ENDE
        If xLineNr = 0 Then GoTo ENDE
        '
        If USE_MSSQL Then
            xFields = ""
        Else
            ' The insert has no column list, so the values must follow the table's column order.
            ' On MSSQL the first column is left out entirely; on other databases it is sent as
            ' null.
            xFields = "null,"
        End If
        xFields = xFields & xState & "," & xLineNr & ",now(*),'" & kommando & "',"
        xFields = xFields & DeviceNr & ","
        xFields = xFields & StammNr & ","
        '
        If parameter = "null" Then
            ' The literal text "null" sends SQL NULL instead of a quoted string.
            xFields = xFields & "null"
        Else
            xFields = xFields & AddHk(parameter)
        End If
        '
        TableName = "quadalin.OnlineCmd"
        SqlStatement = using2S("insert into # values(#)", TableName, xFields)
        ' A failed insert is folded into DbError, so the shared ENDE path handles it. The insert
        ' passes an empty description and uid and the client -1.
        If Not SQL_ExecInsertStatement(TBL_ONLINE_CMD, "", "", SqlStatement, 0, inserted, "", -1, False) Then DbError = True
        '
ENDE:
        '
        If DbError Then
            ' A rollback here happens only when this call owns the transaction.
            If DoCommit Then Rollback()
            Exit Function
        End If
        '
        If DoCommit Then
            ' When DoCommit is False, nothing is committed here, and the row waits for the
            ' caller's transaction.
            If Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        '
        Send_OnlineCmd = True
        '
    End Function

End Module
