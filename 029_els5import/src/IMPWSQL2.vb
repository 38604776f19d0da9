' Wraps an interface object (hli) that runs embedded-SQL text commands and reads result fields,
' using it to connect to two databases, read rows, insert picture data and list ODBC data sources.
' Start_ELS5DB2 first derives the server kind and start string from a DSN name. ConnectAsUser1 and
' ConnectAsUser2 then open the source and destination connections. Reads go through
' ReadXRowsXFields2, which prepares statement S1, opens cursor C1 and pulls rows through
' FetchSqlDb2. The connect, read and fetch commands pass through SendWsqlExec2, which rewrites
' syntax for the chosen server and decides which return codes are tolerated; module fields carry
' the hli handle, connection flags, a one-shot start flag, the last prepare texts and a read guard
' between calls.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module IMPWSQL2
    '=================================================
    '= SQL-Version with HLI-Interface (with WSqlExec und WSqlGetField)
    '=================================================

    ' Constants for HLI-Interface (wsql*) !!!!
    Public Const DO_DEBUGMODE As Boolean = False 'True: ERROR-Msg.'s and SQL-Cmnds-Tests for debug-mode
    ''' <summary>
    ''' SQL_SUCCESS (0) keeps the data-source loop in GetDSNsAndDrivers running, and SQL_FETCH_NEXT
    ''' (1) asks SQLDataSources for the entry after the previous one.
    ''' </summary>
    Private Const SQL_SUCCESS As Short = 0, SQL_FETCH_NEXT As Short = 1
    ''' <summary>
    ''' hk_2 is the quoted empty string that AddHk returns for empty input; dp_1 separates a server
    ''' name from the rest in start strings and database paths.
    ''' </summary>
    Public Const hk_1 As String = "'", hk_2 As String = "''", dp_1 As String = ":"
    ''' <summary>
    ''' pkt_10 fills slot 0 of the describe list in Table_Columns_FB so field numbers line up from
    ''' 1, and is also appended to truncated values; pkt_3 marks a shortened command in error
    ''' messages.
    ''' </summary>
    Private Const pkt_1 As String = ".", pkt_3 As String = "...", pkt_10 As String = ".........."
    Private Const char_1 As String = "1", char_o As String = "o"
    Private Const SETTINGS As String = "Settings"
    Private Const DB_NOW As String = "now(*)"
    Private Const DB_DATENOW As String = "date(now(*))"

    Private Const USE_ODBC As Boolean = True 'allways use ODBC
    ''' <summary>
    ''' Start_ELS5DB2 looks for this name wrapped as "$(SQLservername)" inside OdbcSqlStart.
    ''' </summary>
    Private Const SQL_servername As String = "SQLservername"
    Public Const SQL_start As String = "SQLstart"

    ' Modular globals
    Private hli As hli2odbc4.HLIFCT4
    Private bediener2 As String
    ''' <summary>
    ''' DB_SERV2 and DB_START2 come from the DSN name in Start_ELS5DB2; the two connection names are
    ''' fixed in InitSQL2 and used by connect and disconnect.
    ''' </summary>
    Private DB_SERV2 As String, DB_START2 As String, UserConnName1 As String, UserConnName2 As String
    ''' <summary>
    ''' Holds the raw wsqlexec result of the latest SendWsqlExec2 call, which its USE_MSSQL checks
    ''' for a result of 1 compare against.
    ''' </summary>
    Private LastSqlError2 As Integer
    ''' <summary>
    ''' A connect sets StartDatabase2 just before its start command so SendWsqlExec2 can treat that
    ''' one command specially; it is then cleared. LastPrepare and cx use indexes 1 and 2.
    ''' </summary>
    Private StartDatabase2 As Boolean, UserConnected1 As Boolean, UserConnected2 As Boolean, NoPermission As Boolean, LastPrepare(2) As String, cx(2) As String '1-2
    ''' <summary>
    ''' FetchSqlDb2 sets IsFetchCommand only around its own fetch, so that SendWsqlExec2 passes
    ''' codes 100 and 101 back instead of reporting them; IsActionCommand decides how SendWsqlExec2
    ''' handles code -121.
    ''' </summary>
    Private IsFetchCommand As Boolean, IsActionCommand As Boolean
    ''' <summary>
    ''' NoTruncatedMsg is on only during Get_Field2; RowNotFound is set by FetchSqlDb2 when a fetch
    ''' returns 100.
    ''' </summary>
    Private NoTruncatedMsg As Boolean, RowNotFound As Boolean
    ''' <summary>
    ''' Guards ReadXRowsXFields2 against nested calls, which would reuse the same statement S1 and
    ''' cursor C1; its DoEvents lets the UI run while the guard is set.
    ''' </summary>
    Private Reading As Boolean

    ' DLL-Aufrufe
    Private Const SQL_SUCCESS_WITH_INFO As Short = 1 '1 = (+1) etwas warnung (needs) CHECK_INFOSUCCESS
    ''' <summary>
    ''' These named codes are the values SendWsqlExec2 and FetchSqlDb2 test; CHECK_INFOSUCCESS
    ''' equals the literal 100101 that SendWsqlExec2 accepts together with a result of 1 under
    ''' USE_MSSQL.
    ''' </summary>
    Private Const CHECK_INFOSUCCESS As Integer = 100101, IGNORE_VALUETRUNCATED As Integer = 101, COMMUNICATION_LINK_FAILURE As Integer = -85, DBENGINE_NOT_RUNNING As Integer = -100, NOT_CONNECTED_TO_DATABASE As Integer = -101, INVALID_LOGIN As Integer = -103, NO_PERMISSION As Integer = -121
    ''' <summary>
    ''' Standard ODBC calls, used here only by GetDSNsAndDrivers to list configured data sources.
    ''' </summary>
    Private Declare Function SQLDataSources Lib "odbc32.dll" (ByVal henv As IntPtr, ByVal fDirection As Short, ByVal szDSN As String, ByVal cbDSNMax As Short, ByRef pcbDSN As Short, ByVal szDescription As String, ByVal cbDescriptionMax As Short, ByRef pcbDescription As Short) As Short
    Private Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef env As IntPtr) As Short
    Private Declare Function SQLFreeEnv Lib "odbc32.dll" (ByVal henv As IntPtr) As Short


    Function IsVersion5DB(ByVal f As String) As Boolean
        'liest aus dem DB-File direkt die Versions-Info und ermittelt, ob die DB EINE VERSION 5++ ist
        On Error GoTo ErrHandler
        Dim hDatei As Integer, s1 As String, s2 As String
        hDatei = FreeFile
        FileOpen(hDatei, f, OpenMode.Binary, OpenAccess.Read)
        s2 = IMPORT1.StringS(" ", 512)
        FileGet(hDatei, s2, -1, False)
        FileClose(hDatei)
        ' InStr from 258 returns 0 when the text is absent and its position otherwise, so ">= 258"
        ' simply means "found".
        IsVersion5DB = InStr(258, s2, "WATCOM International Corp., Copyright (c) 1987", CompareMethod.Text) >= 258
BackHere:
        Exit Function
ErrHandler:
        ' On any file error the handle is closed, the path and error text are shown, and the
        ' function returns its default False.
        FileClose(hDatei)
        s1 = f & vbCrLf & Err.Description
        MsgBox(s1, MsgBoxStyle.Exclamation)
        Resume BackHere
    End Function
    ''' <summary>
    ''' Maps ODBC SQL type codes from a describe result to readable names, e.g. 12 gives "varchar";
    ''' any code not listed gives "&lt;unknown&gt;".
    ''' </summary>
    Private Function SQLTypeDesc(ByVal fType As Integer) As String
        Select Case fType
            Case -7 : SQLTypeDesc = "bit"
            Case -6 : SQLTypeDesc = "tinyint"
            Case -5 : SQLTypeDesc = "bigint"
            Case -4 : SQLTypeDesc = "longvarbinary"
            Case -3 : SQLTypeDesc = "varbinary"
            Case -2 : SQLTypeDesc = "binary"
            Case -1 : SQLTypeDesc = "longvarchar"
            Case 0 : SQLTypeDesc = "null"
            Case 1 : SQLTypeDesc = "char"
            Case 2 : SQLTypeDesc = "numeric"
            Case 3 : SQLTypeDesc = "decimal"
            Case 4 : SQLTypeDesc = "integer"
            Case 5 : SQLTypeDesc = "smallint"
            Case 6 : SQLTypeDesc = "float"
            Case 7 : SQLTypeDesc = "real"
            Case 8 : SQLTypeDesc = "double"
            Case 9 : SQLTypeDesc = "date"
            Case 10 : SQLTypeDesc = "time"
            Case 11 : SQLTypeDesc = "timestamp"
            Case 12 : SQLTypeDesc = "varchar"
            Case Else : SQLTypeDesc = "<unknown>"
        End Select
    End Function

    ''' <summary>
    ''' Always fetches the interface's last error text into a 1026-character null buffer, passing
    ''' 1024 as its size so two characters stay spare. With DisplayErrMsg False the text is fetched
    ''' but nothing is shown, which Table_Columns_FB uses after codes it accepts. The code appears
    ''' in hex and decimal, e.g. -1 shows as "0xFFFFFFFF (-1)".
    ''' </summary>
    Private Sub ErrMsg_FB(ByVal TableName As String, ByVal xsql As String, ByVal ret1 As Integer, Optional ByVal DisplayErrMsg As Boolean = True)
        Dim msg As String, ErrTextX As String
        ErrTextX = New String(Chr(0), 1024 + 2)
        Call hli.wsqllasterror(ErrTextX, Len(ErrTextX) - 2, 0)
        If DisplayErrMsg Then
            msg = TableName & vbCrLf & xsql & vbCrLf
            msg = msg & "SQL-Error: 0x" & Hex(ret1) & " (" & ret1 & ")" & vbCrLf & IMPWSQL.Remove0(ErrTextX)
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Reads column metadata by preparing a one-row select, opening cursor C1, describing it and
    ''' walking its fields with wsqlgetfield until code -188. It calls hli directly, so no
    ''' Check_SQLSyntax rewrite applies. On success ColName, NullOk and ColType are re-dimensioned
    ''' to recfound and filled from index 1, and maxdatalen is the largest column length but at
    ''' least 32.
    ''' </summary>
    Function Table_Columns_FB(ByVal TableName As String, ByRef recfound As Integer, ByRef maxdatalen As Integer, ByRef ColName() As String, ByRef NullOk() As Boolean, ByRef ColType() As String) As Boolean
        'get colnames and -datatypes for request tablename of the current (opend) sql-db
        Dim xsql As String, xtext As String, xtext2 As String, xcolname As String, xmaxdatalen As Integer, xcoltype As String, sqltyp As Integer, notnull As Integer
        Dim i As Integer, ret As Integer, ret2 As Short, cc As Integer
        recfound = 0
        maxdatalen = 32
        xsql = "PREPARE S1 FROM SELECT FIRST 1 * from " & TableName
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then
            ErrMsg_FB(TableName, xsql, ret)
            Exit Function
        End If
        xsql = "DECLARE C1 CURSOR FOR S1"
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then
            ErrMsg_FB(TableName, xsql, ret)
            ret = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If
        xsql = "OPEN C1"
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then
            ' Code -141 from OPEN returns True with recfound 0 and the arrays untouched; the
            ' pending error is fetched silently and the prepared statement dropped.
            If ret = -141 Then
                ErrMsg_FB("", "", 0, False)
                Table_Columns_FB = True
            Else
                ErrMsg_FB(TableName, xsql, ret)
            End If
            ret = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If
        xsql = "DESCRIBE C1"
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then
            ErrMsg_FB(TableName, xsql, ret)
            ' Each failure path undoes what was set up, in reverse order: close C1 if it was
            ' opened, then drop S1.
            ret = hli.wsqlexec("CLOSE C1")
            ret = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If

        xtext2 = pkt_10
        ' cc starts at -1 so the first wsqlgetfield call asks for field 0; when -188 arrives at cc
        ' = n, n fields were read and recfound becomes n.
        cc = -1
        Do
            cc = cc + 1
            xtext = New String(Chr(0), 512 + 2)
            ret = hli.wsqlgetfield("C1", cc, ret2, xtext, Len(xtext) - 2)
            If ret <> 0 Then
                If ret = -188 Then ' ==> no more fields
                    ErrMsg_FB("", "", 0, False)
                    recfound = cc
                    Exit Do
                Else
                    ErrMsg_FB(TableName, xsql, ret)
                    xsql = "CLOSE C1"
                    ret = hli.wsqlexec(xsql)
                    xsql = "DROP STATEMENT S1"
                    ret = hli.wsqlexec(xsql)
                    Exit Function
                End If
            End If
            ' Each field description follows a tab, so after the split Cols(0) holds pkt_10 and
            ' Cols(i) holds field i-1.
            xtext2 = xtext2 & vbTab & IMPWSQL.Remove0(xtext)
        Loop

        xsql = "CLOSE C1"
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then ErrMsg_FB(TableName, xsql, ret) : Exit Function

        xsql = "DROP STATEMENT S1"
        ret = hli.wsqlexec(xsql)
        If ret <> 0 Then ErrMsg_FB(TableName, xsql, ret) : Exit Function

        Dim Cols() As String
        ' Each description is cut at fixed positions and read with IMPORT1.valI: characters 1-4
        ' length, 5-8 type code, 9-12 null flag, 13 onward column name; e.g. "  20   1   1NAME"
        ' gives length 20, type "char", NullOk True and name "NAME".
        Cols = Split(xtext2, vbTab)
        ReDim ColName(recfound)
        ReDim NullOk(recfound)
        ReDim ColType(recfound)
        For i = 1 To recfound
            xmaxdatalen = IMPORT1.valI(Mid(Cols(i), 1, 4))
            If xmaxdatalen > maxdatalen Then maxdatalen = xmaxdatalen
            xcoltype = Mid(Cols(i), 5, 4)
            sqltyp = IMPORT1.valI(xcoltype)
            ColType(i) = SQLTypeDesc(sqltyp)
            notnull = IMPORT1.valI(Mid(Cols(i), 9, 4))
            ' Only a flag value of 1 yields True.
            NullOk(i) = (notnull = 1) '2 = notnull
            xcolname = Mid(Cols(i), 13)
            ColName(i) = xcolname
        Next i
        Cols = Nothing
        Table_Columns_FB = True
    End Function

    ''' <summary>
    ''' Stores a hex string in rows of 6000 characters numbered from 1 in BlockNr, e.g. 13000
    ''' characters give three rows of 6000, 6000 and 1000. It stops with False at the first failed
    ''' insert, and also returns False when neither USE_MSSQL nor USE_FBSQL is set. xStammNr goes
    ''' into the statement exactly as given.
    ''' </summary>
    Function Insert_PicDataX(ByVal xStammNr As String, ByVal PicDataHex2 As String) As Boolean
        If USE_MSSQL Or USE_FBSQL Then
            Dim bsiz As Integer, bnr As Integer, bStart As Integer, ret As Integer
            Dim bl As String, xsql As String, error_received As Boolean
            bsiz = 6000
            bnr = 0
            For bStart = 1 To Len(PicDataHex2) Step bsiz
                bnr = bnr + 1
                bl = Mid(PicDataHex2, bStart, bsiz)
                xsql = "EXECUTE IMMEDIATE insert into quadalin.Stamm_PicDataX (StammNr,BlockNr,PicData) values ("
                xsql = xsql & xStammNr & "," & bnr & "," & AddHk(bl) & ")"
                If Not IMPWSQL.SendWsqlExec(xsql, ret, 0, error_received) Then Exit Function
            Next bStart
            Insert_PicDataX = True
        End If
    End Function

    ''' <summary>
    ''' Lists data source names through the ODBC API into lstSort, then copies them in the same
    ''' order to cbDest. On Error Resume Next makes any failing call pass silently.
    ''' </summary>
    Sub GetDSNsAndDrivers(ByVal lstSort As ListBox, ByVal cbDest As ComboBox)
        'DSNs und Treiber in lstSort. existierende sortiert nach cbDest.
        Dim strDSN As String
        Dim strDriverList As New VB6.FixedLengthString(1024)
        Dim strDriverDescription As New VB6.FixedLengthString(1024)
        Dim intDrvLenRet As Short, intDscrLenRet As Short
        Dim nEnvironment As IntPtr
        Dim nStatus As Integer
        Dim nDrvIndex As Integer
        Dim strTemp As String
        Dim nIdx1 As Integer

        On Error Resume Next
        lstSort.Items.Clear()

        ' SQLAllocEnv returning -1 means no environment, and the list stays empty.
        If SQLAllocEnv(nEnvironment) <> -1 Then
            ' Find DSN
            Do While nStatus = SQL_SUCCESS
                strDriverList.Value = Space(1024)
                strDriverDescription.Value = Space(1024)
                nStatus = SQLDataSources(nEnvironment, SQL_FETCH_NEXT, strDriverList.Value, 1024, intDrvLenRet, strDriverDescription.Value, 1024, intDscrLenRet)
                strDSN = Left(strDriverList.Value, CInt(intDrvLenRet))
                strTemp = Left(strDriverDescription.Value, CInt(intDscrLenRet))
                ' An entry is added only when its name is not all blanks.
                If strDSN <> Space(intDrvLenRet) Then lstSort.Items.Add(strDSN)
            Loop
            SQLFreeEnv(nEnvironment)
        End If

        nIdx1 = -1
        ' nStatus is reused here as the list index.
        For nStatus = 0 To lstSort.Items.Count - 1
            strDSN = VB6.GetItemString(lstSort, nStatus)
            If RequestedOdbcDsn <> "" Then
                ' A match is a case-insensitive prefix match on RequestedOdbcDsn; if several
                ' entries match, the last one wins.
                If InStr(1, strDSN, RequestedOdbcDsn, CompareMethod.Text) = 1 Then nIdx1 = nStatus
            End If
            cbDest.Items.Add(strDSN)
        Next nStatus

        ' With a match the combo box is fixed on that entry and disabled; otherwise OdbcSqlStart
        ' is cleared, so Start_ELS5DB2 skips its marker search.
        If nIdx1 >= 0 Then
            cbDest.SelectedIndex = nIdx1 'nur 1 mögliche wahl, tu so als wäre sie schon gewählt worden!
            cbDest.Enabled = False
        Else
            OdbcSqlStart = ""
        End If

    End Sub
    ''' <summary>
    ''' Compares after trimming and lower-casing, so " ABC " equals "abc".
    ''' </summary>
    Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function
    ''' <summary>
    ''' Parses v as hex into a Byte, e.g. "FF" gives 255. Empty input or "&amp;H" returns 0 without
    ''' a message; other failures such as "1FF" (too large) show a message and return 0.
    ''' </summary>
    Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo ErrHandler1
        valHexStrB = CByte("&H" & v)
BackHere:
        Exit Function
ErrHandler1:
        If v = "" Or v = "&H" Then
            Resume BackHere
        Else
            MsgBox(MyError.Use(200, "valHexStr()", v) & " " & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "ELS (valHexStr)")
        End If
        Resume BackHere
    End Function
    ''' <summary>
    ''' Parses v as hex via a Long, e.g. "7FFFFFFF" gives 2147483647. A result above that is parsed
    ''' again with Val, and the final CInt runs under Resume Next, so a value that still does not
    ''' fit leaves the result 0. Errors are silent unless DO_DEBUGMODE is True.
    ''' </summary>
    Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo ErrHandler1
        Dim tmpX As String, tmpL As Long
        tmpX = "&H" & v
        tmpL = CLng(tmpX)
        If tmpL > 2147483647 Then
            tmpL = Val(tmpX)
        End If
BackHere:
        On Error Resume Next
        valHexStrI = CInt(tmpL)
        Exit Function
ErrHandler1:
        If v = "" Or v = "&H" Then Resume BackHere
        If DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        Resume BackHere
    End Function

    ''' <summary>
    ''' Wraps s in single quotes, adding only a quote that is missing at either end: "abc" and
    ''' "'abc" both give "'abc'". Empty input or a lone quote gives the empty literal ''.
    ''' </summary>
    Function AddHk(ByVal s As String) As String
        If s = "" Or s = hk_1 Then
            AddHk = hk_2
        Else
            Dim tx As String
            If Left(s, 1) <> hk_1 Then
                tx = hk_1 & s
            Else
                tx = s
            End If
            If Right(s, 1) <> hk_1 Then
                tx = tx & hk_1
            End If
            AddHk = tx
        End If
    End Function

    ''' <summary>
    ''' Builds a timestamp expression for the chosen server. USE_MSSQL converts the first 23
    ''' characters with style 120, and USE_FBSQL casts the first 24; otherwise the whole text is
    ''' only quoted with AddHk.
    ''' </summary>
    Function Convert_DateTime(ByVal xdt As String) As String
        If USE_MSSQL Then
            Convert_DateTime = USINGX.using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            'see: http://www.firebirdsql.org/rlsnotesh/timestamp.html
            Convert_DateTime = USINGX.using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            Convert_DateTime = AddHk(xdt)
        End If
    End Function

    ''' <summary>
    ''' Rewrites keywords only for USE_MSSQL or USE_FBSQL, matching case-insensitively. date(now(*))
    ''' must be replaced before now(*), or the later step would turn it into
    ''' date(current_timestamp).
    ''' </summary>
    Function Check_SQLSyntax(ByVal xsql As String) As String
        If Not (USE_MSSQL Or USE_FBSQL) Then
            Check_SQLSyntax = xsql
            Exit Function
        End If
        Dim x As String, s As String
        x = xsql
        s = DB_DATENOW '"date(now(*))" ' ==> convert date to Standard-Date
        If InStr(1, x, s, CompareMethod.Text) > 0 Then
            If USE_FBSQL Then
                x = Replace(x, s, "current_date", , , CompareMethod.Text)
            Else
                x = Replace(x, s, "convert(varchar(10),current_timestamp,120)", , , CompareMethod.Text)
            End If
        End If

        s = DB_NOW '"now(*)" ' ==> convert timestamp to Standard
        If InStr(1, x, s, CompareMethod.Text) > 0 Then
            x = Replace(x, s, "current_timestamp", , , CompareMethod.Text)
        End If

        ' Under USE_FBSQL every "quadalin." prefix is stripped, so "quadalin.Stamm" becomes
        ' "Stamm".
        If USE_FBSQL Then ' ==> remove .quadalin.
            s = "quadalin."
            If InStr(1, x, s, CompareMethod.Text) > 0 Then
                x = Replace(x, s, "", , , CompareMethod.Text)
            End If
        End If

        Check_SQLSyntax = x
    End Function

    ''' <summary>
    ''' Fills cx(1) and cx(2) from the template "C#", with index 0 unused; ReadXRowsXFields2
    ''' declares cursor C1 and fetches through cx(1). It then creates hli and hands it the current
    ''' USE_MSSQL and USE_FBSQL flags. Because this runs only while hli is Nothing, Start_ELS5DB2
    ''' has to set those flags before the first connect.
    ''' </summary>
    Private Function InitSQL2() As Boolean
        Dim i As Integer
        For i = 1 To 2
            cx(i) = USINGX.using1I("C#", i)
        Next i
        If Not Create_HLI2ODBC() Then Exit Function
        UserConnName1 = "sourceCon"
        UserConnName2 = "destCon"
        hli.Set_ODBC_Mode(True, USE_MSSQL, USE_FBSQL)
        InitSQL2 = True
    End Function

    ''' <summary>
    ''' Opens the source connection under UserConnName1, building the start string around DbFile.
    ''' USE_FBSQL appends ";DBNAME=" to DB_START2, and USE_MSSQL with DO_ODBC1 uses a fixed data
    ''' source. When neither flag is set, it uses a numbered default data source if IMPORT1.SQLANY1X
    ''' is at least 10, else DB_START2 with DBN=source. Returns True only after both the start
    ''' command and SET CONNECTION succeed.
    ''' </summary>
    Function ConnectAsUser1(ByVal DbFile As String, ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        '= IGNORE_RET = (must be last reading command after prepareing sql-commands)
        Dim cmd1 As String, xtext As String, ret As Integer
        Dim HasDsnReg As Boolean, DoCreate As Boolean, DsnFB As String
        Dim error_received As Boolean 'other as connection/login request (e.g.: data protection or syntax)
        If hli Is Nothing Then
            If Not InitSQL2() Then Exit Function
        End If
        Call InitSQL()
        ' StartDatabase2 marks the next SendWsqlExec2 call as the start command, which changes how
        ' its errors are reported.
        StartDatabase2 = True
        xtext = DB_START2
        If USE_FBSQL Then
            xtext = DB_START2 & ";DBNAME=" & DbFile
        End If
        If USE_MSSQL AndAlso DO_ODBC1 Then
            xtext = "els5import:els5;DBN=els5import;DBF=" & DbFile
            ' CheckOrInsertSQLANY1xDSN is called first with False; only when that fails and sets
            ' DoCreate is it called again with True.
            If Not CheckOrInsertSQLANY1xDSN("els5import-els5", "els5import", "els5", DoCreate, False) Then
                If DoCreate Then CheckOrInsertSQLANY1xDSN("els5import-els5", "els5import", "els5", DoCreate, True)
            End If
        End If
        If Not (USE_MSSQL Or USE_FBSQL) Then
            If IMPORT1.SQLANY1X >= 10 Then 'default name
                Dim defdsn As String
                ' With the number in place of #, SQLANY1X = 12 gives the data source
                ' "els5import12" and a start string "els5import12:els5;DBN=els5import12;DBF="
                ' followed by DbFile.
                defdsn = USINGX.using1I("els5import#", IMPORT1.SQLANY1X)
                xtext = USINGX.using2S("#:els5;DBN=#;DBF=", defdsn, defdsn) & DbFile
                If Not CheckOrInsertSQLANY1xDSN(USINGX.using1S("#-els5", defdsn), defdsn, "els5", DoCreate, False) Then
                    If DoCreate Then CheckOrInsertSQLANY1xDSN(USINGX.using1S("#-els5", defdsn), defdsn, "els5", DoCreate, True)
                End If
            Else 'old name
                xtext = DB_START2 & ";DBN=source;DBF=" & DbFile
            End If
        End If
        If USE_MSSQL Or USE_FBSQL Then
            cmd1 = "START USING DATABASE " & xtext & " as " & UserConnName1 & " user " & pn & " identified by " & pw
        Else
            ' Only this case wraps user and password in double quotes.
            cmd1 = "START USING DATABASE " & xtext & " as " & UserConnName1 & " user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
        End If
        If Not SendWsqlExec2(cmd1, ret, IgnoreRet, IgnoreRetDone) Then Exit Function
        ' When the start command returned IgnoreRet, the call reports False with IgnoreRetDone
        ' True and skips SET CONNECTION, so UserConnected1 stays False.
        If IgnoreRetDone Then Exit Function
        cmd1 = "SET CONNECTION " & UserConnName1
        If Not SendWsqlExec2(cmd1, ret, 0, error_received) Then Exit Function
        UserConnected1 = True
        ConnectAsUser1 = True
    End Function
    ''' <summary>
    ''' Opens the destination connection like ConnectAsUser1, but from the names Start_ELS5DB2
    ''' found. It uses FB_DBNAME under USE_FBSQL, ASA_DBNAME when neither flag is set, and otherwise
    ''' DB_START2 alone. Unlike ConnectAsUser1 it does not call InitSQL.
    ''' </summary>
    Function ConnectAsUser2(ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        '= IGNORE_RET = (must be last reading command after prepareing sql-commands)
        Dim cmd1 As String, xtext As String, ret As Integer, error_received As Boolean
        If hli Is Nothing Then
            If Not InitSQL2() Then Exit Function
        End If
        StartDatabase2 = True
        xtext = DB_START2
        If USE_FBSQL AndAlso FB_DBNAME <> "" Then
            xtext = DB_START2 & ";DBNAME=" & FB_DBNAME
        End If
        If Not (USE_MSSQL Or USE_FBSQL) AndAlso ASA_DBNAME <> "" Then
            xtext = DB_START2 & ";DBF=" & ASA_DBNAME
        End If
        If USE_MSSQL Or USE_FBSQL Then
            cmd1 = "START USING DATABASE " & xtext & " as " & UserConnName2 & " user " & pn & " identified by " & pw
        Else
            cmd1 = "START USING DATABASE " & xtext & " as " & UserConnName2 & " user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
        End If
        If Not SendWsqlExec2(cmd1, ret, IgnoreRet, IgnoreRetDone) Then Exit Function
        If IgnoreRetDone Then Exit Function
        cmd1 = "SET CONNECTION " & UserConnName2
        If Not SendWsqlExec2(cmd1, ret, 0, error_received) Then Exit Function
        UserConnected2 = True
        ConnectAsUser2 = True
    End Function
    ''' <summary>
    ''' Makes connection 1 current and stops it, ignoring results; UserConnected1 is cleared even on
    ''' failure. It leaves hli in place, so it has to run before DisconnectUser2, after which
    ''' SendWsqlExec2 sends nothing.
    ''' </summary>
    Sub DisconnectUser1() 'in Form_Unload
        Dim ret As Integer, error_received As Boolean, cmd1 As String
        If Not UserConnected1 Then Exit Sub
        cmd1 = "SET CONNECTION " & UserConnName1
        Call SendWsqlExec2(cmd1, ret, 0, error_received)
        cmd1 = "STOP USING DATABASE " & UserConnName1
        Call SendWsqlExec2(cmd1, ret, 0, error_received)
        UserConnected1 = False
    End Sub
    ''' <summary>
    ''' Same for connection 2, then releases hli, so the next connect builds a fresh interface
    ''' through InitSQL2.
    ''' </summary>
    Sub DisconnectUser2() 'in Form_Unload
        Dim ret As Integer, error_received As Boolean, cmd1 As String
        If Not UserConnected2 Then Exit Sub
        cmd1 = "SET CONNECTION " & UserConnName2
        Call SendWsqlExec2(cmd1, ret, 0, error_received)
        cmd1 = "STOP USING DATABASE " & UserConnName2
        Call SendWsqlExec2(cmd1, ret, 0, error_received)
        hli = Nothing
        UserConnected2 = False
    End Sub

    ''' <summary>
    ''' When the interface object cannot be created, the message is built from text lg(104) with the
    ''' class and DLL names, and the function returns False.
    ''' </summary>
    Private Function Create_HLI2ODBC() As Boolean
        On Error GoTo CreateObjError
        hli = New hli2odbc4.HLIFCT4
        Create_HLI2ODBC = True
BackHere:
        Exit Function
CreateObjError:
        Dim obj1 As String, obj2 As String, cmd1 As String
        obj1 = "HLIFCT4" : obj2 = "hli2odbc4.dll"
        cmd1 = USINGX.using2S(lg(104), obj1, obj2) &
               vbCrLf & "(" & Err.Description & ")"
        MsgBox(cmd1, MsgBoxStyle.Exclamation)
        Resume BackHere
    End Function
    ''' <summary>
    ''' Runs one command and decides whether its return code counts as success. IgnoreRet names one
    ''' code to tolerate; 1 or 2 instead stores the command in LastPrepare for later fetch errors. A
    ''' tolerated code returns True with IgnoreRetDone set, and fetch codes 100 and 101 return True
    ''' while IsFetchCommand is set. Other codes read the error text and, by case, drop the
    ''' connection, show a message or set NoPermission, returning False unless a case below says
    ''' otherwise.
    ''' </summary>
    Function SendWsqlExec2(ByVal cmd1 As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim c As String, e As String, xtext As String, text50 As VB6.FixedLengthString, Cmds() As String
        Dim Active_OK As Integer, AlreadyActive As Boolean
        text50 = New VB6.FixedLengthString(1024 + 2)  ' (zusätzlich 2 bytes für \0)
        If hli Is Nothing Then Exit Function
        ' AlreadyActive takes the one-shot StartDatabase2 flag and clears it, so only the first
        ' command after a connect counts as a start command.
        If StartDatabase2 Then AlreadyActive = True : StartDatabase2 = False
        ' The command is rewritten before it is stored in LastPrepare or sent.
        cmd1 = Check_SQLSyntax(cmd1)
        IgnoreRetDone = False      'default
        NoPermission = False
        ' Set ignore-return-code value
        Select Case IgnoreRet
            Case 1, 2 'max 2 prepare-cmd
                LastPrepare(IgnoreRet) = cmd1
                IgnoreRet = 0
        End Select
        ret = hli.wsqlexec(cmd1)
        LastSqlError2 = ret
        If ret = 0 Then
            SendWsqlExec2 = True : Exit Function
        End If
        If ret <> IgnoreRet Then
            ' With IgnoreRet equal to IGNORE_PRIMARYKEY_ERROR, referential, unique and foreign-key
            ' codes are also tolerated by mapping them to that code.
            If IgnoreRet = IGNORE_PRIMARYKEY_ERROR Then
                If ret = IGNORE_REFERENZ_ERROR Or ret = IGNORE_UNIQUE_ERROR Or ret = IGNORE_FOREIGNKEY_ERROR Then ret = IGNORE_PRIMARYKEY_ERROR
            End If
        End If
        If ret = IgnoreRet Then
            ' The error text is read and discarded.
            text50.Value = " "
            Call hli.wsqllasterror(text50.Value, Len(text50.Value) - 2, 0)
            IgnoreRetDone = True
            SendWsqlExec2 = True
            Exit Function
        ElseIf (ret = 100 Or ret = IGNORE_VALUETRUNCATED) AndAlso IsFetchCommand Then '100
            SendWsqlExec2 = True
            Exit Function
        End If
        text50.Value = " "
        ' ret is replaced by the result of wsqllasterror; the cases below, and the ret the caller
        ' gets back, use that value, while LastSqlError2 still holds the wsqlexec result.
        ret = hli.wsqllasterror(text50.Value, Len(text50.Value) - 2, 0)
        xtext = USINGX.using2S("SQL Error # : #", CStr(ret), IMPWSQL.Remove0(text50.Value))
        Select Case ret
            ' For link and engine failures, once connection 2 exists both connection flags are
            ' cleared and hli is released, so later calls return False. Before that, a message is
            ' shown only for the start command.
            Case -85, -100, -101
                If UserConnected2 Then
                    UserConnected1 = False : UserConnected2 = False
                    hli = Nothing ' disconnect
                    xtext = lg(15) & vbCrLf
                    xtext = xtext & lg(16)
                    MsgBox(xtext, MsgBoxStyle.Exclamation)
                Else
                    If AlreadyActive Then
                        xtext = xtext & vbCrLf & vbCrLf & lg(20)
                        MsgBox(xtext, MsgBoxStyle.Exclamation)
                    End If
                End If
            Case -103
                ' A login failure is tolerated only when IgnoreRet is -103.
                LastSqlError2 = -103
                If IgnoreRet = -103 Then IgnoreRetDone = True : SendWsqlExec2 = True : Exit Function
                xtext = lg(17) & vbCrLf
                xtext = xtext & lg(18)
                MsgBox(xtext, MsgBoxStyle.Information)
            Case -121 'no permission
                ' For an action command a permission error only sets NoPermission. Otherwise the
                ' text from 12 characters past "SELECT FROM" is shown as the denied object, e.g. a
                ' match at position 20 shows the text from position 32.
                If IsActionCommand Then
                    NoPermission = True
                Else
                    Dim xselect As Integer, xfrom As String
                    xselect = InStr(1, xtext, "SELECT FROM", CompareMethod.Text)
                    If xselect > 0 Then
                        xfrom = Mid(xtext, xselect + 12)
                        MsgBox(USINGX.using1S(lg(19), xfrom), MsgBoxStyle.Exclamation)
                    Else
                        MsgBox(cmd1 & vbCrLf & vbCrLf & xtext, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                    End If
                End If
            Case Else
                If AlreadyActive Then
                    ' On a start command, USE_MSSQL with a wsqlexec result of 1 counts as success
                    ' without a message.
                    If USE_MSSQL And LastSqlError2 = 1 Then
                        SendWsqlExec2 = True
                    Else
                        xtext = xtext & vbCrLf & vbCrLf & lg(20)
                        MsgBox(xtext, MsgBoxStyle.Exclamation)
                    End If
                ElseIf USE_MSSQL AndAlso LastSqlError2 = 1 AndAlso IgnoreRet = 100101 Then
                    SendWsqlExec2 = True 'fetch
                Else
                    ' Null characters in a command are shown as dots. A command longer than 512
                    ' characters shows only its first 500 followed by "...".
                    If InStr(1, cmd1, Chr(0), CompareMethod.Text) > 0 Then 'ODBC2 CURSOR
                        Dim x As String
                        x = Replace(cmd1, Chr(0), ".", , , CompareMethod.Binary)
                        MsgBox(xtext & vbCrLf & vbCrLf & x, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                    Else
                        If Len(cmd1) > 512 Then
                            MsgBox(Mid(cmd1, 1, 500) & pkt_3 & vbCrLf & vbCrLf & xtext, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)") 'PREPARE
                        Else
                            MsgBox(cmd1 & vbCrLf & vbCrLf & xtext, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                        End If
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Returns the text before the first ":" when that colon comes before a later ":\", so
    ''' "srv:C:\db\els5.fdb" gives "srv". "C:\db\els5.fdb" gives "" because both searches find
    ''' position 2. Outside USE_FBSQL the result is always "". The local cx here hides the module
    ''' array.
    ''' </summary>
    Function SelectFbServerName(ByVal FbDbName As String) As String
        If Not USE_FBSQL Then
            SelectFbServerName = ""
            Exit Function
        End If
        Dim ix As Integer, ix2 As Integer, cx As String
        ix = InStr(1, FbDbName, dp_1, CompareMethod.Text) 'TCP/IP server-name
        ix2 = InStr(1, FbDbName, dp_1 & "\", CompareMethod.Text)
        If ix < ix2 Then
            If ix > 1 Then cx = Mid(FbDbName, 1, ix - 1) Else cx = ""
        Else
            cx = ""
        End If
        SelectFbServerName = cx
    End Function

    ''' <summary>
    ''' Resets the server flags and names, then accepts only a DSN of at least 7 characters ending
    ''' in "-els5" in any case; anything else returns False with both flags off. E.g. "FBSQL-els5"
    ''' gives DB_SERV2 "FBSQL", DB_START2 "FBSQL:els5" and USE_FBSQL True, since the flags come from
    ''' the first five characters.
    ''' </summary>
    Function Start_ELS5DB2(ByVal ODBC_DSN_ELS5 As String) As Boolean
        USE_MSSQL = False : USE_FBSQL = False : FB_DBNAME = "" : ASA_DBNAME = ""
        If Len(ODBC_DSN_ELS5) >= 7 Then
            If StrEqual(Mid(ODBC_DSN_ELS5, Len(ODBC_DSN_ELS5) - 4), "-els5") Then
                DB_SERV2 = Mid(ODBC_DSN_ELS5, 1, Len(ODBC_DSN_ELS5) - 5)
                DB_START2 = DB_SERV2 & dp_1 & "els5"
                USE_MSSQL = StrEqual(Mid(DB_START2, 1, 5), "MSSQL")
                USE_FBSQL = StrEqual(Mid(DB_START2, 1, 5), "FBSQL")

                Dim xpos As Integer, xtxt As String
                If USE_FBSQL Then
                    ' The trimmed text after "$(DBNAME)" (9 characters) in OdbcSqlStart becomes
                    ' the database; the bare name "els5.fdb" is placed in AppDir.
                    If Not OdbcSqlStart = "" Then
                        xpos = InStr(1, OdbcSqlStart, "$(DBNAME)", CompareMethod.Text)
                        If xpos > 0 Then
                            xtxt = Trim(Mid(OdbcSqlStart, xpos + 9))
                            If StrEqual(xtxt, "els5.fdb") Then
                                FB_DBNAME = AppDir & xtxt
                            Else
                                FB_DBNAME = xtxt
                            End If
                        End If
                    End If
                End If
                If Not USE_MSSQL And Not USE_FBSQL Then
                    If Not OdbcSqlStart = "" Then
                        ' Same for the 16-character "$(SQLservername)" marker, with "els5.db"
                        ' placed in AppDir; the result feeds ASA_DBNAME for ConnectAsUser2.
                        xpos = InStr(1, OdbcSqlStart, "$(" & SQL_servername & ")", CompareMethod.Text)
                        If xpos > 0 Then
                            xtxt = Trim(Mid(OdbcSqlStart, xpos + 16))
                            If StrEqual(xtxt, "els5.db") Then
                                ASA_DBNAME = AppDir & xtxt
                            Else
                                ASA_DBNAME = xtxt
                            End If
                        End If
                    End If
                End If

                Start_ELS5DB2 = True
            End If
        End If
    End Function


    '********************'
    'Comunication-Dlls  '
    '********************'
    Function Get_Count2(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        ' Reads count(*) as one row and one column, and IgnoreRet 100 keeps a missing row silent.
        ' A failed read and a count of 0 both return DefaultValue, but only the failed read sets
        ' Get_CountError. The row-count and more-data outputs are discarded.
        Get_CountError = False
        Dim xfield As String, xorder As String, Maxrec As Integer, Maxcol As Integer, i As Integer, Source2(,) As String
        xfield = "count(*)"
        xorder = ""
        Maxcol = 1 : Maxrec = 1
        ReDim Source2(Maxrec, Maxcol)
        If Not ReadXRowsXFields2(xtable, xfield, xwhere, xorder, Maxcol, Maxrec, Source2, 100, 0, 0) Then
            Source2 = Nothing
            Get_CountError = True
            Get_Count2 = DefaultValue
            Exit Function
        End If
        i = IMPORT1.valI(Source2(1, 1))
        If i = 0 Then
            Get_Count2 = DefaultValue
        Else
            Get_Count2 = i
        End If
        Source2 = Nothing
    End Function
    ''' <summary>
    ''' Returns the first column of the first row read through IMPORT1.valI, or 0 with
    ''' Get_ResultError set when the read fails.
    ''' </summary>
    Function Get_Result2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Get_ResultError = False
        Dim xorder As String, Maxrec As Integer, Maxcol As Integer, i As Integer, Source2(,) As String
        xorder = ""
        Maxcol = 1 : Maxrec = 1
        ReDim Source2(Maxrec, Maxcol)
        If Not ReadXRowsXFields2(xtable, xfield, xwhere, xorder, Maxcol, Maxrec, Source2, 100, 0, 0) Then
            Source2 = Nothing
            Get_ResultError = True
            Exit Function
        End If
        i = IMPORT1.valI(Source2(1, 1))
        Get_Result2 = i
        Source2 = Nothing
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as text, or "" with Get_FieldError on failure.
    ''' IgnoreValueTruncated suppresses the truncation message for this call only, since
    ''' NoTruncatedMsg is reset afterwards.
    ''' </summary>
    Function Get_Field2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        Get_FieldError = False
        Dim xorder As String, Maxrec As Integer, Maxcol As Integer, Source2(,) As String
        xorder = ""
        Maxcol = 1 : Maxrec = 1
        ReDim Source2(Maxrec, Maxcol)
        NoTruncatedMsg = IgnoreValueTruncated
        If Not ReadXRowsXFields2(xtable, xfield, xwhere, xorder, Maxcol, Maxrec, Source2, 100, 0, 0) Then
            Source2 = Nothing
            Get_FieldError = True
            Get_Field2 = ""
        Else
            Get_Field2 = Source2(1, 1)
            Source2 = Nothing
        End If
        NoTruncatedMsg = False
    End Function

    ''' <summary>
    ''' Reads up to maxrec rows of maxcol columns into dest from index 1, so dest must allow indexes
    ''' up to (maxrec, maxcol). xwhere and xorder are appended as written and must carry their own
    ''' keywords. E.g. field count(*), table "t" and "where a=1" give "prepare S1 from select
    ''' count(*) from t where a=1". recfound is the number of rows stored.
    ''' </summary>
    Function ReadXRowsXFields2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest As String(,), ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, Optional ByVal LfdNr As Integer = 0) As Boolean
        Dim cc, ret, maxdatalen As Integer
        Dim error_received, has_rec, Cursor_Default, DoAbsoluteFetch As Boolean
        Dim Record() As String, tmpCursor As Windows.Forms.Cursor
        Dim cmd1 As String
        recfound = 0
        moredata = False
        ' A nested read is refused with a message and returns False.
        If Reading Then
            MsgBox("<Can't execute read(X)>" & vbCrLf & "<last reading from database still in progress>", MsgBoxStyle.Exclamation)
            Exit Function
        Else
            Reading = True
        End If
        tmpCursor = Nothing
        ' The wait cursor is set only when the active form shows the default cursor, and only then
        ' is the old cursor restored at the end.
        If Not Windows.Forms.Form.ActiveForm Is Nothing Then
            tmpCursor = Windows.Forms.Form.ActiveForm.Cursor
            If tmpCursor.Equals(Windows.Forms.Cursors.Default) Then
                Windows.Forms.Form.ActiveForm.Cursor = Windows.Forms.Cursors.WaitCursor
                System.Windows.Forms.Application.DoEvents()
                Cursor_Default = True
            End If
        End If
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield) 'long var
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then xtable = Check_SQLSyntax(xtable)
        End If
        cmd1 = "prepare S1 from select " & xfield
        If xtable <> "" Then
            cmd1 = cmd1 & " from " & xtable
        End If
        If xwhere <> "" Then
            cmd1 = cmd1 & " " & xwhere
        End If
        If xorder <> "" Then
            cmd1 = cmd1 & " " & xorder
        End If
        ' IgnoreRet 1 stores the prepare text in LastPrepare(1), which FetchSqlDb2 shows when a
        ' fetch on cx(1) fails.
        If Not SendWsqlExec2(cmd1, ret, 1, error_received) Then GoTo BackHere 'EXECUTE
        If Not SendWsqlExec2("DECLARE C1 CURSOR FOR S1", ret, 0, error_received) Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo BackHere 'EXECUTE
        ' With -143, a tolerated OPEN result ends the read with True and no rows.
        If IgnoreRet = -143 Then '  -143 = ALREADY OPEN + NO PERMISSION
            If Not SendWsqlExec2("OPEN C1", ret, IgnoreRet, error_received) Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo BackHere 'IGNORE_RET
            If error_received Then ReadXRowsXFields2 = True : GoTo BackHere
        Else ' the default
            If Not SendWsqlExec2("OPEN C1", ret, 0, error_received) Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo BackHere
        End If
        ' LfdNr is lowered once and raised before each fetch, so LfdNr = 5 fetches absolute rows
        ' 5, 6, 7 and so on; 0 fetches sequentially.
        If LfdNr > 0 Then LfdNr = LfdNr - 1 : DoAbsoluteFetch = True
        ReDim Record(maxcol)
        Do
            cc = cc + 1
            ' One fetch beyond maxrec is tried with IgnoreRet 100, so an exhausted cursor ends
            ' silently there. If that extra row exists it is not stored: cc is lowered back and
            ' moredata becomes True. E.g. maxrec = 1 with two rows available gives recfound 1 and
            ' moredata True.
            If cc > maxrec Then IgnoreRet = 100
            If DoAbsoluteFetch Then LfdNr = LfdNr + 1
            ' A failed fetch, including end of data, means no row was read, so cc is lowered
            ' before leaving.
            If Not FetchSqlDb2(512, maxcol, Record, 1, IgnoreRet, error_received, LfdNr) Then cc = cc - 1 : Exit Do
            If cc > maxrec Then cc = cc - 1 : moredata = True : Exit Do
            For maxdatalen = 1 To maxcol
                dest(cc, maxdatalen) = Record(maxdatalen)
            Next maxdatalen
        Loop
        ' Closing and dropping happen only on the normal path; the failure exits above drop S1 at
        ' most.
        Call SendWsqlExec2("CLOSE C1", ret, 0, error_received)
        Call SendWsqlExec2("DROP STATEMENT S1", ret, 0, error_received)
        recfound = cc
        ReadXRowsXFields2 = True
BackHere:
        ' Every exit after the guard was taken passes here, so Reading is always released.
        If Cursor_Default Then If Not Windows.Forms.Form.ActiveForm Is Nothing Then Windows.Forms.Form.ActiveForm.Cursor = tmpCursor
        Reading = False
    End Function

    ''' <summary>
    ''' Fetches the next row from cursor cx(c), or row LfdNr when it is positive, and copies anz
    ''' fields, taken 0-based from the cursor, into record(1..anz). Returns False on end of data or
    ''' any other error, with a message unless IgnoreRet is 100 at end of data.
    ''' </summary>
    Function FetchSqlDb2(ByVal maxdatalen As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal LfdNr As Integer = 0) As Boolean
        Dim i As Integer, zei6 As String, zei3 As String, ret As Integer
        Dim text50 As VB6.FixedLengthString, xtyp As Short, cmd1 As String
        text50 = New VB6.FixedLengthString(1024 + 2)  ' (zusätzlich 2 bytes für \0)
        RowNotFound = False
        If LfdNr > 0 Then
            cmd1 = "FETCH ABSOLUTE " & LfdNr & " " & cx(c)
        Else
            cmd1 = "FETCH " & cx(c)
        End If
        ' The flag is cleared again on both paths right after the call.
        IsFetchCommand = True 'for select: ret = NO_RECORD_FOUND ==> return without error
        If Not SendWsqlExec2(cmd1, ret, IgnoreRet, IgnoreRetDone) Then
            IsFetchCommand = False : Exit Function
        End If
        IsFetchCommand = False
        If ret <> 0 Then
            ' ret 100 arrives with IgnoreRet 100 through the tolerated-code path of SendWsqlExec2,
            ' and with any other IgnoreRet through its fetch pass-through. Only the second case
            ' shows the message, which includes LastPrepare(c).
            If ret = 100 Then
                RowNotFound = True
                text50.Value = " "
                ret = hli.wsqllasterror(text50.Value, Len(text50.Value) - 2, 0)
                If IgnoreRet = 100 Then Exit Function
                zei3 = LastPrepare(c) & vbCrLf & cmd1 & vbCrLf
                zei3 = zei3 & USINGX.using2S("SQL Error # : #", CStr(ret), IMPWSQL.Remove0(text50.Value))
                MsgBox(zei3, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                Exit Function
            End If
            text50.Value = " "
            ret = hli.wsqllasterror(text50.Value, Len(text50.Value) - 2, 0)
            zei3 = cmd1 & vbCrLf
            zei3 = zei3 & USINGX.using2S("SQL Error # : #", CStr(ret), IMPWSQL.Remove0(text50.Value))
            ' Truncation (101) shows a message unless NoTruncatedMsg is set, and the fields are
            ' still read; any other code ends the fetch.
            If ret = IGNORE_VALUETRUNCATED Then
                If Not NoTruncatedMsg Then
                    MsgBox(zei3, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)") 'real maxdatalen in info text50
                End If
            Else
                MsgBox(zei3, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                Exit Function
            End If
        End If
        For i = 1 To anz
            ' The buffer holds maxdatalen + 4 nulls, but wsqlgetfield is told maxdatalen + 2,
            ' which keeps spare room past the text.
            zei6 = New String(Chr(0), maxdatalen + 4)
            ret = hli.wsqlgetfield(cx(c), i - 1, xtyp, zei6, maxdatalen + 2)
            If ret <> 0 Then
                text50.Value = " "
                ret = hli.wsqllasterror(text50.Value, Len(text50.Value) - 2, 0)
                zei3 = "WSqlGetField()" & vbCrLf
                zei3 = zei3 & USINGX.using2S("SQL Error # : #", CStr(ret), IMPWSQL.Remove0(text50.Value))
                If ret = IGNORE_VALUETRUNCATED Then
                    ' E.g. a truncated value "ABC" is stored as "ABC ..........".
                    record(i) = IMPWSQL.Remove0(zei6) & " " & pkt_10
                Else
                    MsgBox(zei3, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                    Exit Function
                End If
            Else
                record(i) = IMPWSQL.Remove0(zei6)
            End If
        Next i
        FetchSqlDb2 = True
    End Function

    ''' <summary>
    ''' Sends AUTOCOMMIT_ON or AUTOCOMMIT_OFF through IMPWSQL.SendWsqlExec with CHECK_INFOSUCCESS
    ''' and returns whether that call succeeded.
    ''' </summary>
    Function SwitchAutoCommit(ByVal SwitchOn As Boolean) As Boolean
        Dim mode As String
        If SwitchOn Then mode = "AUTOCOMMIT_ON" Else mode = "AUTOCOMMIT_OFF"
        If IMPWSQL.SendWsqlExec(mode, 0, CHECK_INFOSUCCESS, 0) Then
            SwitchAutoCommit = True
        End If
    End Function

End Module
