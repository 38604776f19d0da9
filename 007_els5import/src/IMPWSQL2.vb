Option Explicit On

Module IMPWSQL2


    Public Const DO_DEBUGMODE As Boolean = False

    Private Const SQL_SUCCESS As Short = 0
    Private Const SQL_FETCH_NEXT As Short = 1

    Public Const hk_1 As String = "'" '<== ist ein Hochkomma
    Public Const hk_2 As String = "''" '<== sind zwei Hochkommata hintereinander!
    Public Const dp_1 As String = ":" '<== ist ein Doppelpunkt

    Private Const pkt_1 As String = "." '<== ist ein Punkt (=0x2e)
    Private Const pkt_3 As String = "..." '<== sind drei Punkte hintereinander
    Private Const pkt_10 As String = "........." & pkt_1 '<== sind 10 Punkte hintereinander

    Private Const char_1 As String = "1"
    Private Const char_o As String = "o"

    Private Const SETTINGS As String = "Settings"

    Private Const DB_NOW As String = "now(*)"
    Private Const DB_DATENOW As String = "date(now(*))"

    Private Const USE_ODBC As Boolean = True ' < == !!! bei Zukunft immer auf true positionieren !!!

    Private Const SQL_servername As String = "SQLservername"
    Public Const SQL_start As String = "SQLstart"

    Private hli As hli2odbc4.HLIFCT4

    Private Const SQL_SUCCESS_WITH_INFO As Short = 1
    Private Const CHECK_INFOSUCCESS As Integer = 100101
    Private Const IGNORE_VALUETRUNCATED As Integer = 101

    Private Const COMMUNICATION_LINK_FAILURE As Integer = -85
    Private Const DBENGINE_NOT_RUNNING As Integer = -100
    Private Const NOT_CONNECTED_TO_DATABASE As Integer = -101
    Private Const INVALID_LOGIN As Integer = -103
    Private Const NO_PERMISSION As Integer = -121

    Private bediener2 As String

    Private DB_SERV2 As String
    Private DB_START2 As String

    Private UserConnName1 As String
    Private UserConnName2 As String

    Private LastSqlError2 As Integer

    Private StartDatabase2 As Boolean ' StartUsingDatabaseDone

    Private UserConnected1 As Boolean
    Private UserConnected2 As Boolean
    Private NoPermission As Boolean

    Private IsFetchCommand As Boolean
    Private IsActionCommand As Boolean

    Private NoTruncatedMsg As Boolean

    Private RowNotFound As Boolean

    Private Declare Function SQLDataSources Lib "odbc32.dll" Alias "SQLDataSources" (ByVal henv As Integer, ByVal fDirection As Short, ByVal szDSN As String, ByVal cbDSNMax As Short, ByRef pcbDSN As Short, ByVal szDescription As String, ByVal cbDescriptionMax As Short, ByRef pcbDescription As Short) As Short
    Private Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef env As Integer) As Short
    Private Declare Function SQLFreeEnv Lib "odbc32.dll" (ByVal henv As Integer) As Short

    Private LastPrepare(2) As String
    Private cx(2) As String

    Public Function IsVersion5DB(ByVal f As String) As Boolean
        On Error GoTo L1
        Dim r As Integer
        Dim h As Integer = FreeFile()
        FileOpen(h, f, OpenMode.Binary, OpenAccess.Read)
        Dim s As String = StringS(" ", 512)
        FileGet(h, s)
        FileClose(h)
        r = InStr(258, s, "WATCOM International Corp., Copyright (c) 1987", CompareMethod.Text)
        IsVersion5DB = (r >= 258)
L0:
        Exit Function
L1:
        FileClose(h)
        s = f & vbNewLine & Err.Description
        MsgBox(s, MsgBoxStyle.Exclamation)
        Resume L0
    End Function


    Private Function SQLTypeDesc(ByVal fType As Integer) As String
        Select Case fType
            Case -7
                SQLTypeDesc = "bit"
            Case -6
                SQLTypeDesc = "tinyint"
            Case -5
                SQLTypeDesc = "bigint"
            Case -4
                SQLTypeDesc = "longvarbinary"
            Case -3
                SQLTypeDesc = "varbinary"
            Case -2
                SQLTypeDesc = "binary"
            Case -1
                SQLTypeDesc = "longvarchar"
            Case 0
                SQLTypeDesc = "null"
            Case 1
                SQLTypeDesc = "char"
            Case 2
                SQLTypeDesc = "numeric"
            Case 3
                SQLTypeDesc = "decimal"
            Case 4
                SQLTypeDesc = "integer"
            Case 5
                SQLTypeDesc = "smallint"
            Case 6
                SQLTypeDesc = "float"
            Case 7
                SQLTypeDesc = "real"
            Case 8
                SQLTypeDesc = "double"
            Case 9
                SQLTypeDesc = "date"
            Case 10
                SQLTypeDesc = "time"
            Case 11
                SQLTypeDesc = "timestamp"
            Case 12
                SQLTypeDesc = "varchar"
            Case Else
                SQLTypeDesc = "<unknown>"
        End Select
    End Function

    Private Sub ErrMsg_FB(ByVal TableName As String, ByVal xsql As String, ByVal ret1 As Integer, Optional ByVal DisplayErrMsg As Boolean = True)
        Dim ln As String
        Dim errmsg2 As String = New String(Chr(0), 1024 + 2)

        Dim ret2 As Integer = hli.wsqllasterror(errmsg2, Len(errmsg2) - 2, 0)

        If Not DisplayErrMsg Then
            Exit Sub
        End If

        ln = TableName & vbNewLine & xsql & vbNewLine
        ln = ln & "SQL-Error: 0x" & Hex(ret1) & " (" & CStr(ret1) & ")" & vbNewLine & Remove0(errmsg2)
        MsgBox(ln, MsgBoxStyle.Exclamation)
    End Sub

    Public Function Table_Columns_FB(ByVal TableName As String, ByRef recfound As Integer, ByRef maxdatalen As Integer, ByRef ColName() As String, ByRef NullOk() As Boolean, ByRef ColType() As String) As Boolean
        Dim datalen As Integer
        Dim fNullAllowed As Integer
        Dim fType As Integer
        Dim sqlType As Short

        Dim xrec As String
        Dim spalte() As String
        Dim i As Integer, h As Integer

        Dim xcount As Integer
        Dim xsql As String

        recfound = 0
        maxdatalen = 32

        '   ' Prepared Statement S1 vorbereiten...

        xsql = "PREPARE S1 FROM SELECT FIRST 1 * from " & TableName
        xcount = hli.wsqlexec(xsql)

        If xcount <> 0 Then
            ErrMsg_FB(TableName, xsql, xcount)
            Exit Function
        End If

        xsql = "DECLARE C1 CURSOR FOR S1"
        xcount = hli.wsqlexec(xsql)
        If xcount <> 0 Then
            ErrMsg_FB(TableName, xsql, xcount)
            xcount = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If

        xsql = "OPEN C1"
        xcount = hli.wsqlexec(xsql)
        If xcount <> 0 Then
            If xcount = IGNORE_TABLE_NOT_FOUND Then
                'Table not exists
                ErrMsg_FB("", "", 0, False)
                xcount = hli.wsqlexec("DROP STATEMENT S1")
                Return True
            End If
            ErrMsg_FB(TableName, xsql, xcount)
            xcount = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If

        xsql = "DESCRIBE C1"
        xcount = hli.wsqlexec(xsql)
        If xcount <> 0 Then
            ErrMsg_FB(TableName, xsql, xcount)
            xcount = hli.wsqlexec("CLOSE C1")
            xcount = hli.wsqlexec("DROP STATEMENT S1")
            Exit Function
        End If

        xrec = pkt_10 'add a dummy
        h = -1
        Do
            h = h + 1
            Dim s As String = New String(Chr(0), 514)

            xcount = hli.wsqlgetfield("C1", h, sqlType, s, Len(s) - 2)
            If xcount <> 0 Then
                If xcount = -188 Then
                    'No more active cursor set/column names written
                    ErrMsg_FB("", "", 0, False)
                    recfound = h
                    Exit Do
                Else
                    ErrMsg_FB(TableName, xsql, xcount)
                    xsql = "CLOSE C1"
                    xcount = hli.wsqlexec(xsql)

                    xsql = "DROP STATEMENT S1"
                    xcount = hli.wsqlexec(xsql)
                    Exit Function
                End If
            End If
            xrec = xrec & vbTab & Remove0(s)
        Loop

        xsql = "CLOSE C1"
        xcount = hli.wsqlexec(xsql)
        If xcount <> 0 Then
            ErrMsg_FB(TableName, xsql, xcount)
            Exit Function
        End If

        xsql = "DROP STATEMENT S1"
        xcount = hli.wsqlexec(xsql)
        If xcount <> 0 Then
            ErrMsg_FB(TableName, xsql, xcount)
            Exit Function
        End If

        spalte = Split(xrec, vbTab)

        ReDim ColName(recfound)
        ReDim NullOk(recfound)
        ReDim ColType(recfound)

        For i = 1 To recfound
            datalen = valI(Mid(spalte(i), 1, 4))
            If datalen > maxdatalen Then
                maxdatalen = datalen
            End If

            fType = valI(Mid(spalte(i), 5, 4))

            ColType(i) = SQLTypeDesc(fType)

            fNullAllowed = valI(Mid(spalte(i), 9, 4))
            NullOk(i) = (fNullAllowed = 1)

            ColName(i) = Mid(spalte(i), 13)
        Next

        spalte = Nothing

        Return True

    End Function

    Public Function Insert_PicDataX(ByVal xStammNr As String, ByVal PicDataHex2 As String) As Boolean
        Dim Block As Integer = 6000 ' DefaultMaxPacket = 8 MB
        Dim maxblocknr As Integer
        Dim blockbytes As Integer

        Dim blocklen As Integer
        Dim zeilenrest As Integer


        Dim pdp As Integer
        Dim s As String
        Dim h As String

        Dim xfound As Boolean
        Dim xret As Integer
        Dim xDone As Boolean

        If Not (USE_MSSQL Or USE_FBSQL) Then Exit Function

        blockbytes = Block

        ' PicData nur als Datei in Stamm_PicData speichern....
        maxblocknr = 0
        pdp = 1

        zeilenrest = Len(PicDataHex2)

        For blocklen = pdp To zeilenrest Step blockbytes
            maxblocknr += 1
            h = Mid(PicDataHex2, blocklen, blockbytes) 'End Hex String
            s = "EXECUTE IMMEDIATE insert into quadalin.Stamm_PicDataX (StammNr,BlockNr,PicData) values ("
            s = s & xStammNr & "," & CStr(maxblocknr) & "," & AddHk(h) & ")"

            xfound = SendWsqlExec(s, xret, 0, xDone)
            If Not xfound Then GoTo L0
        Next

        Insert_PicDataX = True

L0:

    End Function

    ' Datenbanken und Treiber in ListBox ablegen
    Public Sub GetDSNsAndDrivers(ByVal lstSort As ListBox, ByVal cbDest As ComboBox)
        Dim r As Integer, dstr1 As Short, dstr2 As Short, n As Integer, sdesc As String, sdsn As String
        Dim desc As New Compatibility.VB6.FixedLengthString(1024)
        Dim dsn As New Compatibility.VB6.FixedLengthString(1024)

        On Error Resume Next

        lstSort.Items.Clear()

        If SQLAllocEnv(n) <> -1 Then
            Do While r = SQL_SUCCESS
                ' Erst DSN, dann Treibernamen einlesen
                desc.Value = Space(1024)
                dsn.Value = Space(1024)
                r = SQLDataSources(n, SQL_FETCH_NEXT, desc.Value, 1024, dstr1, dsn.Value, 1024, dstr2)
                sdesc = Left(desc.Value, dstr1)
                sdsn = Left(dsn.Value, dstr2)
                If sdesc <> Space(dstr1) Then
                    lstSort.Items.Add((sdesc))
                End If
            Loop
            r = SQLFreeEnv(n)
        End If

        Dim n0 As Integer = -1
        For r = 0 To lstSort.Items.Count - 1
            sdesc = Compatibility.VB6.Support.GetItemString(lstSort, r)
            If RequestedOdbcDsn <> "" Then
                If InStr(1, sdesc, RequestedOdbcDsn, CompareMethod.Text) = 1 Then
                    n0 = r
                End If
            End If
            cbDest.Items.Add((sdesc))
        Next
        If n0 >= 0 Then
            cbDest.SelectedIndex = n0
            cbDest.Enabled = False
        Else
            OdbcSqlStart = ""
        End If

    End Sub

    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo L1
        valHexStrB = CType("&H" & v, Byte)
L0:
        Exit Function
L1:
        If v = "" Or v = "&H" Then
            Resume L0
        End If
        MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        Resume L0
    End Function


    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo L1
        Dim h As String = "&H" & v

        Dim l As Long = CLng(h)
        If l > 2147483647 Then l = CType(Val(h), Long)
L0:
        On Error Resume Next
        valHexStrI = CType(l, Integer)
        Exit Function

L1:
        If v = "" Or v = "&H" Then
            Resume L0
        End If
        MsgBox(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        Resume L0
    End Function


    ' hochkommata einfügen....
    Public Function AddHk(ByVal s As String) As String
        ' hk_1 = Hochkomma 
        ' hk_2 = zwei hintereinander Hochkommata

        If s = "" OrElse s = hk_1 Then
            AddHk = hk_2
        Else
            Dim ln As String
            If Left(s, 1) <> hk_1 Then
                ln = hk_1 & s
            Else
                ln = s
            End If
            If Right(s, 1) <> hk_1 Then
                ln = ln & hk_1
            End If
            AddHk = ln
        End If
    End Function

    Public Function Convert_DateTime(ByVal xdt As String) As String
        If USE_MSSQL Then
            Convert_DateTime = using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            Convert_DateTime = using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            Convert_DateTime = AddHk(xdt)
        End If
    End Function

    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        If Not (USE_MSSQL Or USE_FBSQL) Then
            Check_SQLSyntax = xsql
            Exit Function
        End If

        Dim xret As String
        Dim h As String
        Dim foundpos As Integer

        xret = xsql

        foundpos = 0
        foundpos = InStr(1, xret, DB_DATENOW, CompareMethod.Text)
        If foundpos > 0 Then
            If USE_FBSQL Then
                xret = Replace(xret, DB_DATENOW, "current_date", 1, -1, CompareMethod.Text)
            Else
                xret = Replace(xret, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", 1, -1, CompareMethod.Text)
            End If
        End If

        foundpos = 0
        foundpos = InStr(1, xret, DB_NOW, CompareMethod.Text)
        If foundpos > 0 Then
            xret = Replace(xret, DB_NOW, "current_timestamp", 1, -1, CompareMethod.Text)
        End If

        If USE_FBSQL Then
            'remove SQLdbname.owner from statement
            h = "quadalin."
            foundpos = 0
            foundpos = InStr(1, xret, h, CompareMethod.Text)
            If foundpos > 0 Then
                xret = Replace(xret, h, "", 1, -1, CompareMethod.Text)
            End If

        End If

        Check_SQLSyntax = xret

    End Function

    Private Function InitSQL2() As Boolean
        Dim n As Integer

        n = 1
        Do
            cx(n) = using1I("C#", n)
            n = n + 1
        Loop Until n > 2

        If Not Create_HLI2ODBC() Then Exit Function
        UserConnName1 = "sourceCon"
        UserConnName2 = "destCon"

        hli.Set_ODBC_Mode(True, USE_MSSQL, USE_FBSQL)

        InitSQL2 = True

    End Function

    Public Function ConnectAsUser1(ByVal DbFile As String, ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim xret As Integer
        Dim s As String
        Dim xDone As Boolean
        Dim dbstart As String

        If hli Is Nothing Then
            If Not InitSQL2() Then Exit Function
        End If

        Dim bres As Boolean

        InitSQL()

        StartDatabase2 = True

        dbstart = DB_START2

        If USE_FBSQL Then
            dbstart = DB_START2 & ";DBNAME=" & DbFile
        End If

        If USE_MSSQL And DO_ODBC1 Then
            dbstart = "els5import:els5;DBN=els5import;DBF=" & DbFile
            If Not CheckOrInsertSQLANY1xDSN("els5import-els5", "els5import", "els5", bres, False) Then
                If bres Then
                    CheckOrInsertSQLANY1xDSN("els5import-els5", "els5import", "els5", bres, True) ' REPLACE->driver=SQL Anywhere 11,DATABASE=els5import,ODBC DATA SOURCE=els5import-els5
                End If
            End If
        End If

        If Not (USE_MSSQL Or USE_FBSQL) Then
            If SQLANY1X >= 10 Then
                Dim SQLANY1 As String = using1I("els5import#", SQLANY1X)
                dbstart = using2S("#:els5;DBN=#;DBF=", SQLANY1, SQLANY1) & DbFile
                If Not CheckOrInsertSQLANY1xDSN(using1S("#-els5", SQLANY1), SQLANY1, "els5", bres, False) Then
                    If bres Then
                        CheckOrInsertSQLANY1xDSN(using1S("#-els5", SQLANY1), SQLANY1, "els5", bres, True) ' REPLACE->driver=SQL Anywhere 10,DATABASE=els5import,ODBC DATA SOURCE=els5import-els5
                    End If
                End If
            Else
                dbstart = DB_START2 & ";DBN=source;DBF=" & DbFile
            End If
        End If

        If USE_MSSQL Or USE_FBSQL Then
            s = "START USING DATABASE " & dbstart & " as " & UserConnName1 & " user " & pn & " identified by " & pw
        Else
            s = "START USING DATABASE " & dbstart & " as " & UserConnName1 & " user " & """" & pn & """" & " identified by " & """" & pw & """"
        End If

        bres = SendWsqlExec2(s, xret, IgnoreRet, xDone)

        IgnoreRetDone = xDone
        If Not bres Then Exit Function
        If xDone Then Exit Function ' Connect fehlgeschlagen aber akzeptabel

        s = "SET CONNECTION " & UserConnName1
        bres = SendWsqlExec2(s, xret, 0, xDone)
        If Not bres Then Exit Function

        UserConnected1 = True

        ConnectAsUser1 = True

    End Function

    Public Function ConnectAsUser2(ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim xret As Integer
        Dim s As String
        Dim xDone As Boolean

        If hli Is Nothing Then
            If Not InitSQL2() Then Exit Function
        End If

        Dim bres As Boolean

        StartDatabase2 = True
        Dim dbstart As String = DB_START2

        If USE_FBSQL AndAlso FB_DBNAME <> "" Then
            dbstart = DB_START2 & ";DBNAME=" & FB_DBNAME
        End If

        If Not (USE_MSSQL Or USE_FBSQL) AndAlso ASA_DBNAME <> "" Then
            dbstart = DB_START2 & ";DBF=" & ASA_DBNAME
        End If

        If USE_MSSQL Or USE_FBSQL Then
            s = "START USING DATABASE " & dbstart & " as " & UserConnName2 & " user " & pn & " identified by " & pw
        Else
            s = "START USING DATABASE " & dbstart & " as " & UserConnName2 & " user " & """" & pn & """" & " identified by " & """" & pw & """"
        End If

        bres = SendWsqlExec2(s, xret, IgnoreRet, xDone)
        IgnoreRetDone = xDone
        If Not bres Then Exit Function
        If xDone Then Exit Function ' Connect fehlgeschlagen aber akzeptabel

        s = "SET CONNECTION " & UserConnName2
        bres = SendWsqlExec2(s, xret, 0, xDone)
        If Not bres Then Exit Function

        UserConnected2 = True

        ConnectAsUser2 = True

    End Function

    Public Sub DisconnectUser1()
        Dim s As String, xDone As Boolean
        Dim xret As Integer

        ' connection wieder disconnecten/releasen

        If UserConnected1 Then
            Dim dobit As Boolean

            s = "SET CONNECTION " & UserConnName1
            dobit = SendWsqlExec2(s, xret, 0, xDone)
            s = "STOP USING DATABASE " & UserConnName1
            dobit = SendWsqlExec2(s, xret, 0, xDone)

            UserConnected1 = False
        End If

    End Sub

    Public Sub DisconnectUser2()
        Dim s As String, xDone As Boolean
        Dim xret As Integer

        ' connection wieder disconnecten/releasen 

        If UserConnected2 Then
            Dim dobit As Boolean

            s = "SET CONNECTION " & UserConnName2
            dobit = SendWsqlExec2(s, xret, 0, xDone)
            s = "STOP USING DATABASE " & UserConnName2
            dobit = SendWsqlExec2(s, xret, 0, xDone)
            hli = Nothing

            UserConnected2 = False
        End If
    End Sub

    Private Function Create_HLI2ODBC() As Boolean
        On Error GoTo L1

        hli = New hli2odbc4.HLIFCT4
        Create_HLI2ODBC = True

L0:
        Exit Function

L1:
        Dim c1 As String = "HLIFCT4" 'hli2odbc4.HLIFCT4
        Dim c2 As String = "hli2odbc4.dll"
        MsgBox(using2S(lg(104), c1, c2) & vbNewLine & "(" & Err.Description & ")", MsgBoxStyle.Exclamation)
        Resume L0
    End Function

    Public Function SendWsqlExec2(ByVal cmd1 As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim e As String
        Dim s As String
        Dim errmsg As New Compatibility.VB6.FixedLengthString(1024 + 2)

        ' IgnoreRet kann auch eine Fehlernummer bezeichnen
        ' falls dieser Fehler erzeugt wird wird Fehler 
        ' NICHT angezeigt und IgnoreRetDone = true zurueckgegeben

        If hli Is Nothing Then
            Exit Function
        End If

        Dim StartDbDone As Boolean

        If StartDatabase2 Then
            StartDbDone = True
            StartDatabase2 = False
        End If

        e = Check_SQLSyntax(cmd1)

        IgnoreRetDone = False
        NoPermission = False

        Select Case IgnoreRet
            Case 1, 2
                LastPrepare(IgnoreRet) = e
                IgnoreRet = 0
        End Select

        ret = hli.wsqlexec(e)

        LastSqlError2 = ret

        If ret <> 0 Then
            Select Case ret
                Case IGNORE_REFERENZ_ERROR, IGNORE_UNIQUE_ERROR, IGNORE_FOREIGNKEY_ERROR
                    If ret <> IgnoreRet Then
                        If IgnoreRet = IGNORE_PRIMARYKEY_ERROR Then
                            ret = IGNORE_PRIMARYKEY_ERROR
                        End If
                    End If
            End Select
            If ret = IgnoreRet Then
                errmsg.Value = " "
                hli.wsqllasterror(errmsg.Value, Len(errmsg.Value) - 2, 0)
                IgnoreRetDone = True
                SendWsqlExec2 = True
            ElseIf (ret = 100 Or ret = IGNORE_VALUETRUNCATED) AndAlso IsFetchCommand Then
                SendWsqlExec2 = True
            Else
                errmsg.Value = " "
                ret = hli.wsqllasterror(errmsg.Value, Len(errmsg.Value) - 2, 0)
                s = using2S("SQL Error # : #", CStr(ret), Remove0(errmsg.Value))
                Select Case ret
                    Case NOT_CONNECTED_TO_DATABASE, DBENGINE_NOT_RUNNING, COMMUNICATION_LINK_FAILURE
                        If UserConnected2 Then
                            UserConnected1 = False
                            UserConnected2 = False
                            hli = Nothing
                            s = lg(15) & vbNewLine
                            s = s & lg(16)
                            MsgBox(s, MsgBoxStyle.Exclamation)
                        ElseIf StartDbDone Then
                            'END!
                            s = s & vbNewLine & vbNewLine & lg(20)
                            MsgBox(s, MsgBoxStyle.Exclamation)
                        End If
                    Case INVALID_LOGIN
                        LastSqlError2 = INVALID_LOGIN
                        If IgnoreRet = INVALID_LOGIN Then
                            IgnoreRetDone = True
                            SendWsqlExec2 = True
                        Else
                            s = lg(17) & vbNewLine
                            s = s & lg(18)
                            MsgBox(s, MsgBoxStyle.Information)
                        End If
                    Case NO_PERMISSION
                        If IsActionCommand Then
                            NoPermission = True
                        Else
                            Dim k As Integer = InStr(1, s, "SELECT FROM", CompareMethod.Text)
                            If k > 0 Then
                                Dim tn As String = Mid(s, k + 12)
                                MsgBox(using1S(lg(19), tn), MsgBoxStyle.Exclamation)
                            Else
                                MsgBox(e & vbNewLine & vbNewLine & s, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                            End If
                        End If
                    Case Else
                        If StartDbDone Then
                            If USE_MSSQL And LastSqlError2 = 1 Then
                                SendWsqlExec2 = True
                            Else
                                'END!
                                s = s & vbNewLine & vbNewLine & lg(20)
                                MsgBox(s, MsgBoxStyle.Exclamation)
                            End If
                        ElseIf USE_MSSQL AndAlso LastSqlError2 = 1 AndAlso IgnoreRet = CHECK_INFOSUCCESS Then
                            SendWsqlExec2 = True
                        ElseIf InStr(1, e, Chr(0), CompareMethod.Text) > 0 Then
                            e = Replace(e, Chr(0), pkt_1)
                            MsgBox(s & vbNewLine & vbNewLine & e, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                        ElseIf Len(e) > 512 Then
                            MsgBox(Mid(e, 1, 500) & pkt_3 & vbNewLine & vbNewLine & s, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                        Else
                            MsgBox(e & vbNewLine & vbNewLine & s, MsgBoxStyle.Exclamation, "ELS (SQL-EXEC)")
                        End If
                End Select
            End If
        Else
            SendWsqlExec2 = True
        End If

    End Function

    Public Function SelectFbServerName(ByVal FbDbName As String) As String

        If Not USE_FBSQL Then Return ""

        ' Firebird-Datenbank mit Servernamen angegeben?
        Dim k1 As Integer = InStr(1, FbDbName, dp_1, CompareMethod.Text)
        Dim k2 As Integer = InStr(1, FbDbName, dp_1 & "\", CompareMethod.Text) ' kein Servername??? false kommt von c:\....
        If k1 < k2 Then
            If k1 > 1 Then
                SelectFbServerName = Mid(FbDbName, 1, k1 - 1)
                Exit Function
            End If
        End If

        Return ""

    End Function

    Public Function Start_ELS5DB2(ByVal ODBC_DSN_ELS5 As String) As Boolean
        Dim ln As String
        Dim l As Integer
        Dim u As Integer

        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        ASA_DBNAME = ""

        l = Len(ODBC_DSN_ELS5)
        If l < 7 Then Exit Function

        If Not StrEqual(Mid(ODBC_DSN_ELS5, l - 4), "-els5") Then
            Exit Function
        End If

        DB_SERV2 = Mid(ODBC_DSN_ELS5, 1, l - 5)
        DB_START2 = DB_SERV2 & ":els5"

        USE_MSSQL = StrEqual(Mid(DB_START2, 1, 5), "MSSQL")
        USE_FBSQL = StrEqual(Mid(DB_START2, 1, 5), "FBSQL")

        If USE_FBSQL AndAlso OdbcSqlStart <> "" Then
            ' Firebird-Datenbankname in iniDS.txt definiert?
            u = InStr(1, OdbcSqlStart, "$(DBNAME)", CompareMethod.Text)
            If u > 0 Then
                ln = Trim(Mid(OdbcSqlStart, u + 9))
                If StrEqual(ln, "els5.fdb") Then
                    FB_DBNAME = AppDir & ln
                Else
                    FB_DBNAME = ln
                End If
            End If
        End If

        If Not (USE_MSSQL Or USE_FBSQL) AndAlso OdbcSqlStart <> "" Then
            ' SQL-Anywhere-Datenbankname in iniDS.txt definiert?
            u = InStr(1, OdbcSqlStart, "$(SQLservername)", CompareMethod.Text)
            If u > 0 Then
                ln = Trim(Mid(OdbcSqlStart, u + 16))
                If StrEqual(ln, "els5.db") Then
                    ASA_DBNAME = AppDir & ln
                Else
                    ASA_DBNAME = ln
                End If
            End If
        End If

        Start_ELS5DB2 = True

    End Function

    Public Function Get_Count2(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Dim xcount2 As Integer
        Dim maxrec2 As Integer
        Dim maxcol2 As Integer
        Dim bres3 As Boolean
        Dim moredata3 As Boolean
        Dim recfound3 As Integer

        Get_CountError = False

        Dim xfield As String = "count(*)"
        Dim xorder As String = ""

        maxrec2 = 1
        maxcol2 = 1

        Dim xcount2str(maxcol2, maxrec2) As String
        bres3 = ReadXRowsXFields2(xtable, xfield, xwhere, xorder, maxrec2, maxcol2, xcount2str, 100, recfound3, moredata3, 0)

        If Not bres3 Then
            xcount2str = Nothing
            Get_CountError = True
            Get_Count2 = DefaultValue
            Exit Function
        End If

        xcount2 = valI(xcount2str(1, 1))

        If xcount2 = 0 Then
            Get_Count2 = DefaultValue
        Else
            Get_Count2 = xcount2
        End If

        xcount2str = Nothing

    End Function

    Public Function Get_Result2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Dim maxrec2 As Integer
        Dim maxcol2 As Integer
        Dim bres3 As Boolean
        Dim moredata3 As Boolean
        Dim recfound3 As Integer

        Get_ResultError = False

        Dim xorder As String = ""

        maxrec2 = 1
        maxcol2 = 1

        Dim xcount2str(maxcol2, maxrec2) As String
        bres3 = ReadXRowsXFields2(xtable, xfield, xwhere, xorder, maxrec2, maxcol2, xcount2str, 100, recfound3, moredata3, 0)

        If Not bres3 Then
            xcount2str = Nothing
            Get_ResultError = True
            Exit Function
        End If

        Get_Result2 = valI(xcount2str(1, 1))

        xcount2str = Nothing

    End Function

    Public Function Get_Field2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        Dim maxrec3 As Integer = 1
        Dim maxcol3 As Integer = 1
        Dim bres3 As Boolean
        Dim moredata3 As Boolean
        Dim recfound3 As Integer

        Get_FieldError = False

        Dim rec3(maxcol3, maxrec3) As String
        NoTruncatedMsg = IgnoreValueTruncated
        bres3 = ReadXRowsXFields2(xtable, xfield, xwhere, "", maxrec3, maxcol3, rec3, 100, recfound3, moredata3, 0)
        NoTruncatedMsg = False
        If Not bres3 Then
            rec3 = Nothing
            Get_FieldError = True
            Return ""
        End If
        Get_Field2 = rec3(1, 1)
        rec3 = Nothing
    End Function

    Private AppStoppingAt2 As Date

    Public Function ReadXRowsXFields2(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String _
        , ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer _
        , ByRef dest(,) As String, ByVal IgnoreRet As Integer _
        , ByRef recfound As Integer, ByRef moredata As Boolean _
        , Optional ByVal LfdNr As Integer = 0) As Boolean

        '  Read records of Table
        '   maxcol = Number of fields to read
        '   maxrec = Number of records to read
        '   dest(maxcol, maxrec) = resulting database of records
        '   IgnoreRet: No error message on error number

        Dim xsql As String

        Dim i As Integer
        Dim re As String()
        Dim h As Integer
        Static ag As Boolean
        Dim ov As Cursor = Nothing

        recfound = 0
        moredata = False

        If ag Then
            MsgBox("<Can't execute read(X)>" & vbNewLine & "<last reading from database still in progress>", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ag = True

        Dim showwait As Boolean = False

        If Form.ActiveForm IsNot Nothing Then
            ov = Form.ActiveForm.Cursor
            If ov.Equals(Cursors.Default) Then
                'Force DB reading (mouse hovering cursor)
                Form.ActiveForm.Cursor = Cursors.WaitCursor
                Application.DoEvents()
                showwait = True
            End If
        End If

        Dim xret As Integer
        Dim setcur As Boolean

        Dim bres As Boolean

        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then
                xtable = Check_SQLSyntax(xtable)
            End If

        End If

        xsql = "prepare S1 from select " & xfield
        If xtable <> "" Then
            xsql = xsql & " from " & xtable
        End If

        If xwhere <> "" Then
            xsql = xsql & " " & xwhere
        End If

        If xorder <> "" Then
            xsql = xsql & " " & xorder
        End If

        Dim bresFetchNotExp As Boolean

        'store this prepared statement
        bres = SendWsqlExec2(xsql, xret, 1, bresFetchNotExp)
        If Not bres Then GoTo L1

        bres = SendWsqlExec2("DECLARE C1 CURSOR FOR S1", xret, 0, bresFetchNotExp)
        If Not bres Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo L1

        If IgnoreRet = IGNORE_COLUMN_NOT_FOUND Then

            bres = SendWsqlExec2("OPEN C1", xret, IgnoreRet, bresFetchNotExp)
            If Not bres Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo L1

            If Not bresFetchNotExp Then
                GoTo L0
            End If
            ReadXRowsXFields2 = True
            GoTo L1
        Else
            bres = SendWsqlExec2("OPEN C1", xret, 0, bresFetchNotExp)
            If Not bres Then Call hli.wsqlexec("DROP STATEMENT S1") : GoTo L1
        End If

L0:
        If LfdNr > 0 Then
            LfdNr = LfdNr - 1
            setcur = True
        End If

        ReDim re(maxcol)

        Do

            h = h + 1
            If h > maxrec Then IgnoreRet = 100
            If setcur Then
                LfdNr = LfdNr + 1
            End If
            If Not FetchSqlDb2(512, maxcol, re, 1, IgnoreRet, bresFetchNotExp, LfdNr) Then
                h = h - 1
                Exit Do
            End If
            If h > maxrec Then
                h = h - 1
                moredata = True
                Exit Do
            End If
            For i = 1 To maxcol
                dest(h, i) = re(i)
            Next i
        Loop

        bres = SendWsqlExec2("CLOSE C1", xret, 0, bresFetchNotExp)
        bres = SendWsqlExec2("DROP STATEMENT S1", xret, 0, bresFetchNotExp)
        recfound = h

        ReadXRowsXFields2 = True

L1:
        If showwait Then
            If Form.ActiveForm IsNot Nothing Then Form.ActiveForm.Cursor = ov
        End If
        ag = False

    End Function

    Public Function FetchSqlDb2(ByVal maxdatalen As Integer _
        , ByVal anz As Integer, ByRef record() As String, ByVal c As Integer _
        , ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean _
        , Optional ByVal LfdNr As Integer = 0) As Boolean

        Dim s As String
        Dim i As Integer, ln As String
        Dim ret As Integer, fType As Short
        Dim errmsg As New Compatibility.VB6.FixedLengthString(1024 + 2)

        RowNotFound = False
        Dim xsql As String

        If LfdNr > 0 Then
            'FETCH ABSOLUTE number { INTO descriptor} FROM ...
            xsql = "FETCH ABSOLUTE " & CStr(LfdNr) & " " & cx(c)
        Else
            xsql = "FETCH " & cx(c)
        End If

        IsFetchCommand = True

        Dim bres As Boolean

        bres = SendWsqlExec2(xsql, ret, IgnoreRet, IgnoreRetDone)

        IsFetchCommand = False
        If Not bres Then Exit Function

        If ret <> 0 Then
            Select Case ret
                Case 100
                    RowNotFound = True
                    errmsg.Value = " "
                    ret = hli.wsqllasterror(errmsg.Value, Len(errmsg.Value) - 2, 0)
                    If IgnoreRet <> 100 Then
                        s = LastPrepare(c) & vbNewLine & xsql & vbNewLine
                        s = s & using2S("SQL Error # : #", CStr(ret), Remove0(errmsg.Value))
                        MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                    End If
                    Exit Function
                Case Else
                    errmsg.Value = " "
                    ret = hli.wsqllasterror(errmsg.Value, Len(errmsg.Value) - 2, 0)
                    s = xsql & vbNewLine
                    s = s & using2S("SQL Error # : #", CStr(ret), Remove0(errmsg.Value))
                    If ret = IGNORE_VALUETRUNCATED Then
                        If Not NoTruncatedMsg Then
                            MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                        End If
                    Else
                        MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                        Exit Function
                    End If
            End Select
        End If

        For i = 1 To anz
            ln = New String(Chr(0), maxdatalen + 4)
            ret = hli.wsqlgetfield(cx(c), i - 1, fType, ln, maxdatalen + 2)
            If ret <> 0 Then
                errmsg.Value = " "
                ret = hli.wsqllasterror(errmsg.Value, Len(errmsg.Value) - 2, 0)
                s = "WSqlGetField()" & vbNewLine
                s = s & using2S("SQL Error # : #", CStr(ret), Remove0(errmsg.Value))
                If ret = IGNORE_VALUETRUNCATED Then
                    record(i) = Remove0(ln) & " .........." ' 10 Punkte, Wert ist abgeschnitten
                    Continue For
                Else
                    MsgBox(s, MsgBoxStyle.Exclamation, "ELS (SQL-FETCH)")
                    Exit Function
                End If
            End If
            record(i) = Remove0(ln)
        Next i

        FetchSqlDb2 = True

    End Function

    Public Function SwitchAutoCommit(ByVal SwitchOn As Boolean) As Boolean
        Dim bres As Boolean
        Dim ret As Integer
        Dim nodisp As Boolean
        Dim cmd As String

        If SwitchOn Then
            cmd = "AUTOCOMMIT_ON"
        Else
            cmd = "AUTOCOMMIT_OFF"
        End If

        bres = SendWsqlExec(cmd, ret, CHECK_INFOSUCCESS, nodisp)
        If Not bres Then Exit Function
        SwitchAutoCommit = True

    End Function

End Module
