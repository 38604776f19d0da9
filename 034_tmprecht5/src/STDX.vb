' Reads device, card-holder and access-right data from quadalin tables through shared query
' helpers and writes access-right changes back. Lookups return one field or count and report
' failures through a ByRef DbError flag, while the two Read_ functions refill the shared
' xDeviceTypen and xTrspTypen arrays. The name builders produce short card and reader labels that
' serve as log texts for the SQL_Exec calls. Insert_Device_Rechte and Delete_Device_Rechte change
' Device_Rechte rows and may queue a "ZU" row in OnlineCmd through Send_OnlineCmd with DoCommit
' False. They commit or roll back only when their own DoCommit is True, so a caller passing False
' must commit itself.
Option Strict Off
Option Explicit On
Module STDX

    ''' <summary>
    ''' These table strings are passed as the first argument of the SQL_Exec calls below, alongside
    ''' each logged change.
    ''' </summary>
    Public TBL_LESER As String
    Public TBL_ZUTRITTSRECHT As String
    Public TBL_TEMPRECHT As String
    Public TBL_ONLINE_CMD As String
    Public TBL_GRUPPENZUORDNUNG As String

    ''' <summary>
    ''' Returns 0 when DbError is set, because the function result is then never assigned.
    ''' </summary>
    Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim LineNr As String

        LineNr = Get_Field("quadalin.Devices", "LineNr", "where DeviceNr=" & DeviceNr, DbError)
        If Not DbError Then Get_LineNr = valI(LineNr)

    End Function

    Function Get_ZuoDevice_Desc(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Get_ZuoDevice_Desc = Get_Field("quadalin.VDevice_Zuordnung2", "ZuoDeviceDesc", "where DeviceNr=" & DeviceNr, DbError)
    End Function


    ''' <summary>
    ''' Existence is judged by a non-empty Beschreibung, so a matching row with an empty description
    ''' counts as absent; on DbError the result stays False.
    ''' </summary>
    Function StammTyp_Exists(ByVal sTyp As String, ByRef DbError As Boolean) As Boolean
        Dim sBeschreibung As String
        sBeschreibung = Get_Field("quadalin.Stamm_Typen", "Beschreibung", using1S("where StammTyp=#", AddHk(sTyp)), DbError)
        If Not DbError Then
            StammTyp_Exists = (sBeschreibung <> "")
        End If
    End Function

    ''' <summary>
    ''' A two-character sTyp limits the count to that StammTyp, while any other length counts all
    ''' rows; both branches exclude TransponderTyp F2.
    ''' </summary>
    Function Get_StammTypCount(ByVal sTyp As String, ByRef DbError As Boolean) As Integer
        Dim SqlWhere As String
        If Len(sTyp) = 2 Then
            SqlWhere = using1S("where StammTyp=#", AddHk(sTyp))
            SqlWhere = SqlWhere & using1S(" and not (TransponderTyp='#')", "F2")
        Else
            SqlWhere = using1S("where not (TransponderTyp='#')", "F2")
        End If
        ' Sets the shared CheckMandant flag right before the count query; it is not reset here.
        CheckMandant = True
        Get_StammTypCount = Get_Result("quadalin.Stamms", "count(*)", SqlWhere, DbError)
    End Function

    ''' <summary>
    ''' Unlike Get_LineNr, the field is converted even when DbError is set.
    ''' </summary>
    Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Get_Device_Mandant = valI(Get_Field("quadalin.Devices", "MandantNr", "where DeviceNr=" & DeviceNr, DbError))
    End Function

    ''' <summary>
    ''' Returns True for an empty VDevices view without touching xDeviceTypen, and False (the
    ''' default) when counting or reading fails.
    ''' </summary>
    Function Read_DeviceTypes() As Boolean

        Dim DevTypCount As Integer, DevTypRows As Integer
        Dim HexVal As Integer
        Dim DevTypArray(,) As String
        Dim DbError As Boolean

        ' The count of all view rows only sizes the buffer; the distinct read below can return
        ' fewer rows, reported in DevTypRows.
        DevTypCount = Get_Count("quadalin.VDevices", "", 0, DbError)
        If DbError Then Exit Function

        If DevTypCount = 0 Then
            Read_DeviceTypes = True
            Exit Function
        End If

        ' The buffer is filled from index 1 in both dimensions, so row 0 and column 0 stay unused.
        ReDim DevTypArray(DevTypCount, 2)

        If Not ReadXRowsXFields("quadalin.VDevices", "distinct DeviceTyp,DT_Beschreibung", "", "", 2, DevTypCount, DevTypArray, 100, DevTypRows, DbError) Then
            DevTypArray = Nothing
            Exit Function
        End If

        ' Clearing happens only after a successful read, so a failed read leaves the previous
        ' contents in place; type codes no longer in the view disappear.
        Array.Clear(xDeviceTypen, 0, xDeviceTypen.Length)
        For I As Integer = 1 To DevTypRows
            HexVal = valHexStrI(DevTypArray(I, 1))
            ' Only the listed codes are stored, at the index valHexStrI gives for the code; any
            ' other code is ignored.
            Select Case DevTypArray(I, 1)
                Case "11", "12", "13", "15", "16", "18", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "42", "47", "48", "28", "4B", "4F", "50", "53", "58", "5C", "62", "71"
                    xDeviceTypen(HexVal) = DevTypArray(I, 2)
                Case Else
            End Select
        Next
        DevTypArray = Nothing
        Read_DeviceTypes = True
    End Function


    ''' <summary>
    ''' Same pattern as Read_DeviceTypes, except that an empty Transponder_Typen table shows a
    ''' critical message and returns False.
    ''' </summary>
    Function Read_TrspTypes() As Boolean

        Dim TrspTypCount As Integer, TrspTypRows As Integer
        Dim HexVal As Integer
        Dim DevTypArray(,) As String
        Dim DbError As Boolean

        TrspTypCount = Get_Count("quadalin.Transponder_Typen", "", 0, DbError)
        If DbError Then Exit Function

        If TrspTypCount = 0 Then
            MsgBox("Error reading table: 'Transponder_Typen' (Count=0).!", MsgBoxStyle.Critical)
            Exit Function
        End If

        ReDim DevTypArray(TrspTypCount, 2)

        If Not ReadXRowsXFields("quadalin.Transponder_Typen", "TransponderTyp,Beschreibung", "", "order by TransponderTyp", 2, TrspTypCount, DevTypArray, 100, TrspTypRows, DbError) Then
            DevTypArray = Nothing
            Exit Function
        End If

        Array.Clear(xTrspTypen, 0, xTrspTypen.Length)
        For I As Integer = 1 To TrspTypRows
            HexVal = valHexStrI(DevTypArray(I, 1))
            Select Case DevTypArray(I, 1)
                Case "00", "01", "02", "03", "0A", "0C", "2A", "2B"
                    xTrspTypen(HexVal) = DevTypArray(I, 2)
                Case Else
            End Select
        Next
        DevTypArray = Nothing
        Read_TrspTypes = True
    End Function

    ''' <summary>
    ''' Whitespace-only v counts as empty: ("A", " ") gives "A", while ("A", "B") gives "A, B".
    ''' </summary>
    Function NameVorname(ByVal n As String, ByVal v As String) As String
        If Trim(v) <> "" Then
            NameVorname = n & ", " & v
        Else
            NameVorname = n
        End If
    End Function

    ''' <summary>
    ''' The bracketed tag holds LeserNr when it is set, otherwise DeviceNr with the lg(26) caption;
    ''' a non-empty DeviceDesc is put in front, separated by a space.
    ''' </summary>
    Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim ls As String, RetVal As String

        If LeserNr = "" Then
            ls = "[" & lg(26) & ": " & DeviceNr & "]"
        Else
            ls = "[" & leser & ": " & LeserNr & "]"
        End If

        If DeviceDesc = "" Then
            RetVal = ls

        ElseIf ls = "" Then
            RetVal = DeviceDesc

        Else
            RetVal = DeviceDesc & " " & ls
        End If
        LeserName = RetVal
    End Function
    Function lesername20(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim Desc As String
        ' MinI keeps the length passed to fmStrL within the text, so a 25-character description is
        ' cut to 20 characters while a 12-character one keeps its 12.
        Desc = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
        lesername20 = LeserName(DeviceNr, LeserNr, Desc, DeviceTyp)
    End Function
    ''' <summary>
    ''' Builds the card label like LeserName: KartenNr when set, otherwise StammNr with the lg(23)
    ''' caption, after a non-empty StammDesc.
    ''' </summary>
    Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim ks As String, RetVal As String

        If KartenNr = "" Then
            ks = "[" & lg(23) & ": " & StammNr & "]"
        Else
            ks = "[" & karte & ": " & KartenNr & "]"
        End If

        If StammDesc = "" Then
            RetVal = ks
        Else
            RetVal = StammDesc & " " & ks
        End If
        KartenName = RetVal
    End Function

    Function KartenName20(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim Desc As String
        Desc = fmStrL(StammDesc, MinI(Len(StammDesc), 20))
        KartenName20 = KartenName(StammNr, KartenNr, Desc)
    End Function

    ''' <summary>
    ''' Reads KartenNr, Name and Vorname of one Stamm; on a read failure or a missing row the label
    ''' is just StammNr as text.
    ''' </summary>
    Function Get_KartenName20(ByVal StammNr As Integer) As String
        Dim StammArr(,) As String, DbError As Boolean, StammRows As Integer
        ReDim StammArr(1, 3)
        If Not ReadXRowsXFields("quadalin.Stamms", "KartenNr,Name,Vorname", "where StammNr=" & StammNr, "", 3, 1, StammArr, 100, StammRows, DbError) Or StammRows = 0 Then
            Get_KartenName20 = StammNr
        Else
            Get_KartenName20 = KartenName20(StammNr, StammArr(1, 1), NameVorname(StammArr(1, 2), StammArr(1, 3)))
        End If
        StammArr = Nothing
    End Function

    ''' <summary>
    ''' Reads LeserNr, Beschreibung and DeviceTyp of one device; on a read failure or a missing row
    ''' the label is just DeviceNr as text.
    ''' </summary>
    Function Get_LeserName20(ByVal DeviceNr As Integer) As String
        Dim LeserArr(,) As String, DbError As Boolean, LeserRows As Integer
        ReDim LeserArr(1, 3)
        If Not ReadXRowsXFields("quadalin.Devices", "LeserNr,Beschreibung,DeviceTyp", "where DeviceNr=" & DeviceNr, "", 3, 1, LeserArr, 100, LeserRows, DbError) Or LeserRows = 0 Then
            Get_LeserName20 = DeviceNr
        Else
            Get_LeserName20 = lesername20(DeviceNr, LeserArr(1, 1), LeserArr(1, 2), LeserArr(1, 3))
        End If
        LeserArr = Nothing
    End Function


    Public Function Get_DeviceTyp(ByVal xDeviceNr As String, ByRef DbError As Boolean) As String
        ' Fix(Val()) turns the text into a whole number for the filter: "12.7" gives 12, and
        ' non-numeric text gives 0.
        Get_DeviceTyp = Get_Field("quadalin.Devices", "DeviceTyp", "where DeviceNr=" & Fix(Val(xDeviceNr)), DbError)
    End Function

    ' Fügt eine Zuordnung zwischen Stammsatz und Device (Leser) ein
    Function Insert_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal ZeitzonenNr As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean) As Boolean
        ' Inserts the right with primary-key errors ignored; when Success comes back True, the row
        ' for this StammNr and DeviceNr is then updated to the new ZeitzonenNr and change stamp.
        Dim DataTable As String, SqlStr As String, SqlValues As String, Success As Boolean, LogText As String
        DataTable = "quadalin.Device_Rechte"  ' no quotes!!
        SqlValues = StammNr & ","
        SqlValues = SqlValues & DeviceNr & ","
        SqlValues = SqlValues & ZeitzonenNr & ","
        ' now(*) lets the database set the change time.
        SqlValues = SqlValues & "now(*)," & AddHk(uid)
        SqlStr = using2S("insert into # (StammNr,DeviceNr,ZeitzonenNr,LetzteAenderung_am,LetzteAenderung_von) values(#)", DataTable, SqlValues)
        ' The log text is built before writing and costs two extra reads, one from Stamms and one
        ' from Devices.
        LogText = Get_KartenName20(StammNr) & " - " & Get_LeserName20(DeviceNr) & " - " & lg(27) & ": " & ZeitzonenNr
        If SQL_ExecInsertStatement(TBL_ZUTRITTSRECHT, "", LogText, SqlStr, IGNORE_PRIMARYKEY_ERROR, Success, uid, DeviceMndt, False) Then

            If Success Then
                SqlValues = "ZeitzonenNr=" & ZeitzonenNr & ","
                SqlValues = SqlValues & "LetzteAenderung_am=now(*),"
                SqlValues = SqlValues & "LetzteAenderung_von=" & AddHk(uid)
                SqlStr = using2S("update # set # ", DataTable, SqlValues)
                SqlStr = SqlStr & using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
                If Not SQL_ExecUpdateStatement(TBL_ZUTRITTSRECHT, "", LogText, SqlStr, 0, Success, uid, DeviceMndt, False) Then Exit Function
            End If
            ' The command is queued with DoCommit False so it joins the same transaction as the
            ' right and is committed or rolled back with it; if queuing fails, nothing is committed.
            If Not Send_OnlineCmd("ZU", DeviceNr, StammNr, CStr(ZeitzonenNr), False) Then Exit Function
            ' With DoCommit False the right and the queued command stay uncommitted, so the caller
            ' must commit or roll back.
            If DoCommit Then
                If Not Commit() Then
                    Rollback()
                Else
                    Insert_Device_Rechte = True
                End If
            Else
                Insert_Device_Rechte = True
            End If
        End If

    End Function

    ''' <summary>
    ''' StammNr = -1 removes the rights of every Stamm on the device; otherwise only the one pair is
    ''' removed.
    ''' </summary>
    Function Delete_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SqlStr As String, SqlWhere As String, LogText As String, SqlGp As String, SqlFields As String
        Dim xGpZuo As String, Success As Boolean, DataTable As String, DbError As Boolean
        SqlStr = "quadalin.Device_Rechte"  ' no quotes!!
        If StammNr = -1 Then
            SqlWhere = using1I("where DeviceNr=#", DeviceNr)
            LogText = Get_LeserName20(DeviceNr) & " " & lg(110)
        Else
            SqlWhere = using2I("where StammNr=# and DeviceNr=#", StammNr, DeviceNr)
            LogText = Get_KartenName20(StammNr) & " - " & Get_LeserName20(DeviceNr)
        End If
        SqlStr = using2S("DELETE FROM # #", SqlStr, SqlWhere)
        ' Any failure of the delete returns False and leaves the transaction uncommitted.
        If Not SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", LogText, SqlStr, CHECK_ROWNOTFOUND, Success, uid, MandantNr, False) Then
            Exit Function
        End If
        ' The "ZU" command with parameter "0" is queued only when the delete reports Success
        ' False.
        If Not Success Then
            If Not Send_OnlineCmd("ZU", DeviceNr, StammNr, "0", False) Then Exit Function
        End If

        ' USE_AREA_ZUO selects which group-assignment view supplies the affected group numbers.
        If USE_AREA_ZUO Then
            DataTable = "quadalin.VStamms_BE_GpZuordnung"
        Else
            DataTable = "quadalin.VStamms_GpZuordnung"
        End If

        ' The subquery reuses the StammNr/DeviceNr filter from above, so it selects only groups
        ' linked to the removed rights.
        SqlGp = "select GruppenNr from " & DataTable & " " & SqlWhere
        SqlWhere = "where GruppenNr in (" & SqlGp & ")"
        DataTable = "quadalin.Gruppen_Zuordnung"

        ' Both branches must yield text that can be placed inside an IN (...) list;
        ' non-MSSQL/Firebird databases aggregate the numbers with list() in one field.
        If USE_MSSQL Or USE_FBSQL Then
            SqlFields = "distinct GruppenNr"
            xGpZuo = Get_FieldList(DataTable, SqlFields, SqlWhere, DbError, False)
        Else
            SqlFields = "list(distinct GruppenNr)"
            xGpZuo = Get_Field(DataTable, SqlFields, SqlWhere, DbError)
        End If
        If DbError Then Exit Function
        If xGpZuo <> "" Then
            SqlWhere = "where GruppenNr in (" & xGpZuo & ")"
            ' With StammNr = -1 no Stamm filter is added, so all assignments of those groups are
            ' deleted.
            If StammNr <> -1 Then SqlWhere = SqlWhere & " and StammNr=" & StammNr
            LogText = Get_KartenName20(StammNr) & " - " & lg(112) & ": " & xGpZuo
            SqlStr = using2S("DELETE FROM # #", DataTable, SqlWhere)
            If Not SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", LogText, SqlStr, 100, Success, uid, MandantNr, False) Then
                Exit Function
            End If
        End If
        If DoCommit Then
            If Not Commit() Then
                Rollback()
            Else
                Delete_Device_Rechte = True
            End If
        Else
            Delete_Device_Rechte = True
        End If

    End Function


    ''' <summary>
    ''' Returns the ZeitzonenNr of the pair, or 0 when no row exists; DbError is only ever set to
    ''' True here, never cleared.
    ''' </summary>
    Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim ZeitzonenNr As Integer, ZeitzoneRows As Integer, ReadError As Boolean
        Dim ZeitzoneArray(,) As String

        ReDim ZeitzoneArray(1, 1)
        If Not ReadXRowsXFields("quadalin.Device_Rechte", "ZeitzonenNr", "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr, "", 1, 1, ZeitzoneArray, 100, ZeitzoneRows, ReadError) Then
            ZeitzoneArray = Nothing
            DbError = True
            Exit Function
        ElseIf ZeitzoneRows = 0 Then
            ZeitzoneArray = Nothing
            Exit Function
        End If
        ZeitzonenNr = valI(ZeitzoneArray(1, 1))
        ZeitzoneArray = Nothing
        Get_Device_Rechte = ZeitzonenNr
    End Function


    ''' <summary>
    ''' Only "ZU" writes a row; it needs a non-zero LineNr for the device, otherwise no command is
    ''' queued and DbError stays False.
    ''' </summary>
    Function Send_OnlineCmd(ByVal kommando As String, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal parameter As String, ByVal DoCommit As Boolean) As Boolean

        Dim DataTable As String, SqlValues As String, SqlStr As String
        Dim Success As Boolean, DbError As Boolean

        Dim EmpfaengerTyp As Integer = 3
        Dim LineNr As Integer

        ' ID,Empfaengertyp,Empfaengeradresse,Zeit,Kommando,DeviceNr,StammNr,Parameter

        Select Case kommando
            Case "ZU" 'Zuordnung Stamm <==> Device
                LineNr = Get_LineNr(DeviceNr, DbError)
                If Not DbError AndAlso LineNr <> 0 Then

                    ' For MSSQL the first value of the commented column list is left out, while
                    ' other databases get an explicit null in that position.
                    If USE_MSSQL Then
                        SqlValues = ""
                    Else
                        SqlValues = "null,"
                    End If
                    SqlValues = SqlValues & EmpfaengerTyp & "," & LineNr & ",now(*),'" & kommando & "',"
                    SqlValues = SqlValues & CStr(DeviceNr) & ","
                    SqlValues = SqlValues & CStr(StammNr) & ","
                    ' The literal text "null" becomes an SQL NULL instead of a quoted string.
                    If parameter = "null" Then
                        SqlValues = SqlValues & "null"
                    Else
                        SqlValues = SqlValues & AddHk(parameter)
                    End If

                    DataTable = "quadalin.OnlineCmd"
                    SqlStr = using2S("insert into # values(#)", DataTable, SqlValues)

                    ' The command insert is logged with empty texts and Mandant -1 and is not
                    ' committed here.
                    If Not SQL_ExecInsertStatement(TBL_ONLINE_CMD, "", "", SqlStr, 0, Success, "", -1, False) Then DbError = True
                End If
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Send_OnlineCmd", MsgBoxStyle.Exclamation, "ELS5 <Internal error>")
        End Select

        ' On error a rollback happens only if this call owns the commit; with DoCommit False the
        ' caller's transaction is left as it is and False is returned.
        If DbError Then
            If DoCommit Then Rollback()
        ElseIf DoCommit Then
            If Not Commit() Then
                Rollback()
            Else
                Send_OnlineCmd = True
            End If
        Else
            Send_OnlineCmd = True
        End If

    End Function

End Module
