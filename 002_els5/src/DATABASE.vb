Option Strict Off
Option Explicit On

''' <summary>
''' SQL layer of the main program over hli2odbc4 (DATABASE.x or unqualified).
''' </summary>
Module DATABASE

    Public Function Rollback() As Boolean
        Dim Code As Integer
        Dim Ignore As Boolean
        If SendWsqlExec("ROLLBACK", Code, IGNORE_NOTHING, Ignore) Then
            Rollback = True
        End If
    End Function
    Public Function CheckSql(ByVal s1 As String, Optional ByVal DoTrim As Boolean = True) As String
        ' kontrolliert auf sql-übergabeparameter
        Dim c As String
        Dim s As String, i As Integer
        If DoTrim Then s = Trim(s1) Else s = s1
        For i = 1 To Len(s) ' Paramerter-Text auswerten
            c = Mid(s, i, 1)
            If c = "'" Then
                Mid(s, i, 1) = "´"
            End If
        Next
        CheckSql = s
    End Function
    Public Function SQL_ExecUpdateStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim jTable As String, E As Integer, C As Integer, p As Integer
        Dim s1 As String, s2 As String, s3 As String
        Dim ret As Integer, er As Boolean
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            s1 = ""
            s3 = ""
            For C = 8 To Len(xsql)
                s2 = Mid$(xsql, C, 1)
                If s2 = " " Then
                    s2 = LCase(xsql)
                    p = InStr(C, s2, " where ", CompareMethod.Text)
                    If p <= C Then Exit For
                    s3 = Mid$(xsql, p + 1)
                    Exit For
                Else
                    s1 = s1 & s2
                End If
            Next
            E = Get_Count(s1, s3, 0, er) ' -> auch auf geloeschte pr gehen ... unterschiede suchen
            If er = True Then
                SQL_ExecUpdateStatement = False : Exit Function
            End If
            If E = 0 Then
                IgnoreRetDone = True : SQL_ExecUpdateStatement = True
                Exit Function
            Else
                IgnoreRet = IGNORE_ROWNOTFOUND
            End If
        End If
        jTable = Remove_QuadaLin(jTableX)
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(106), jTable), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                SQL_ExecUpdateStatement = Write_Journal("U", jTable, jTypeCheck, journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If SQL_ExecUpdateStatement = False Then
                        Rollback() : Exit Function
                    End If
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
            End If
            SQL_ExecUpdateStatement = True
        End If
    End Function
    Public Function AddChr34(ByVal s As String) As String
        If s = "" Then
            AddChr34 = """"""
            Exit Function
        End If
        s = Replace(s, """", "")
        AddChr34 = """" & s & """"
    End Function
    Public USE_FBSQL As Boolean
    Public Function Commit() As Boolean
        Dim Code As Integer
        Dim Ignore As Boolean
        If SendWsqlExec("COMMIT", Code, IGNORE_NOTHING, Ignore) Then
            Commit = True
        End If
    End Function
    Public USE_MSSQL As Boolean
    Public Function SQL_ExecDeleteStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim ret As Integer, er As Boolean
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            Dim s1 As String, s2 As String, s3 As String
            Dim C, H As Integer
            s1 = ""
            s3 = ""
            For C = 13 To Len(xsql)
                s2 = Mid$(xsql, C, 1)
                If s2 = " " Then
                    s3 = Mid$(xsql, C + 1)
                    Exit For
                Else
                    s1 = s1 & s2
                End If
            Next
            H = Get_Count(s1, s3, 0, er) ' -> auch auf geloeschte pr gehen ... unterschiede suchen
            If er = True Then
                SQL_ExecDeleteStatement = False : Exit Function
            End If
            If H = 0 Then
                IgnoreRetDone = True : SQL_ExecDeleteStatement = True
                Exit Function
            Else
                IgnoreRet = IGNORE_ROWNOTFOUND
            End If
        End If
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(107), jTableX), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                Write_Journal("D", jTableX, jTypeCheck, journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
            End If
            SQL_ExecDeleteStatement = True
        End If
    End Function
    Public Function Convert_DateTime(ByVal xdt As String) As String
        Dim s As String
        If USE_MSSQL Then
            s = USINGX.using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            s = USINGX.using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            s = AddHk(xdt)
        End If
        Convert_DateTime = s
    End Function
    Public Function SQL_ExecInsertStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim jTable As String
        Dim ret As Integer
        Dim Ok As Boolean
        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)
        jTable = Remove_QuadaLin(jTableX)
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then ' kein zugriffsrecht
                MsgBoxDbg(USINGX.using1S(lg(105), jTable), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                '26.01.07
                SQL_ExecInsertStatement = Write_Journal("I", jTable, jTypeCheck, _
                    journal, uid, MandantNr, DoCommit)
                If DoCommit = True Then
                    If SQL_ExecInsertStatement = False Then
                        Rollback() : Exit Function
                    End If
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
            End If
            SQL_ExecInsertStatement = True
        End If
    End Function
Public Function EncloseOrNull(ByVal s1 As String) As String
Dim s2 As String
s2 = CheckSql(s1)
' An empty value becomes the SQL null literal.
If s2 = "" Then EncloseOrNull = "null" Else EncloseOrNull = AddHk(s2)
End Function
    Public Sub DisconnectQuadalin()
        Dim Code As Integer
        Dim Ignore As Boolean
        If QuadalinConnected Then
            SendWsqlExec("STOP USING DATABASE TempRechtCon", Code, IGNORE_NOTHING, Ignore)
        End If
        HLI = Nothing 'destroy
        QuadalinConnected = False
    End Sub
Public Function DateTimeDbToGr(ByVal d As String) As String
' "2007-12-31 23:59:58" gives "31.12.2007 23:59". Shorter input is returned unchanged.
If Len(d) < 19 Then DateTimeDbToGr = d : Exit Function
'                   2007-12-31 23:59
' 31.12.2007 23:59  0123456789012345
DateTimeDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
End Function
  Public Function DateTimeDbToSort(ByVal d As String) As String
    If Len(d) < 19 Then
      Return d
    End If
    Return Mid$(d, 1, 16)
  End Function
    Public Function SQL_ExecSqlStatement(ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim ret As Integer
        Dim Ok As Boolean
        IsActionCommand = True
        Ok = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Ok = False Then
            If NoPermission Then
                MsgBox1(USINGX.using1S(lg(108), xsql), 48, "") ' Exclamation
            End If
        Else
            If IgnoreRetDone = False Then
                If DoCommit = True Then
                    If Commit() = False Then
                        Rollback() : Exit Function
                    End If
                End If
            End If
            SQL_ExecSqlStatement = True
        End If
    End Function
    Public Function ConnectAsQuadalin() As Boolean
        ' quadalin-login (als system-administrator)
        Dim pn As String, pw As String
        Dim cmd As String, f As Boolean
        Dim ret As Integer, xDbStart As String
        pn = "" : pw = ""
        Get_QuadalinLogin(pn, pw)
        If Not HLI Is Nothing OrElse InitSQL() Then
            StartDatabase = True
            xDbStart = DB_START
            If USE_FBSQL Then
                If FB_DBNAME <> "" Then
                    xDbStart = DB_START & ";DBNAME=" & FB_DBNAME
                End If
            End If
            If USE_MSSQL Or USE_FBSQL Then
                cmd = "START USING DATABASE " & xDbStart & " as TempRechtCon user " & pn & " identified by " & pw
            Else
                cmd = "START USING DATABASE " & xDbStart & " as TempRechtCon user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
            End If
            If SendWsqlExec(cmd, ret, IGNORE_INVALID_LOGIN, f) Then
                If f Then
                    cmd = lg(99) & vbCrLf
                    cmd = cmd & lg(100)
                    MsgBox1(cmd, 48, "") ' Exclamation

                Else
                    cmd = "SET CONNECTION TempRechtCon"
                    If SendWsqlExec(cmd, ret, IGNORE_NOTHING, f) Then
                        QuadalinConnected = True
                        ConnectAsQuadalin = True
                    End If
                End If
            End If
        End If
    End Function
    Public MSSQL_2005 As Boolean
  Public Function DateDbToGr(ByVal d As String) As String
    If Len(d) <> 10 Then
      Return d
    End If
    DateDbToGr = Mid$(d, 9, 2) & "." & Mid$(d, 6, 2) & "." & Mid$(d, 1, 4)
  End Function
    Public USE_ODBC As Boolean
    Public Function Remove_QuadaLin(ByVal s As String) As String
        Dim p As Integer
        p = InStr(1, UCase(s), "QUADALIN.", CompareMethod.Text)
        If p = 0 Then
            Remove_QuadaLin = s
        ElseIf p = 1 Then
            Remove_QuadaLin = Mid(s, 11)
        Else
            Remove_QuadaLin = Mid(s, 1, p - 1) & Mid(s, p + 10)
        End If
    End Function
    Public Function Remove0(ByVal cstring As String) As String
        Dim p As Integer
        p = InStr(1, cstring, Chr(0), CompareMethod.Text)
        If p > 0 Then
            If p > 1 Then
                Remove0 = Mid(cstring, 1, p - 1)
            Else
                Remove0 = ""
            End If
        Else
            Remove0 = RTrim(cstring)
        End If
    End Function
    Public Function Write_Journal(ByVal SqlWhat1 As String, ByVal jTable As String, ByVal jTypeCheck As String, ByVal journal As String, Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim s As String, t As String
        Dim xtable As String
        Dim cmd As String
        Dim jTablestr As String
        Dim Ignore As Boolean
        If MandantNr < 0 Then
            ' library-import alle adressen
            Write_Journal = True : Exit Function
        End If
        Select Case SqlWhat1
            Case "D" : s = CheckSql(LG(429))
            Case "I" : s = CheckSql(LG(427))
            Case "O" : s = CheckSql(LG(527))
            Case "U" : s = CheckSql(LG(428))
            Case Else : Exit Function
        End Select
        If jTable = TBL_LESER Then
            Select Case jTypeCheck
                Case "11", "12", "13", "15", "16", "18", "22", "26", "2E", "2F", _
                    "32", "34", "36", "3C", "3E", "3F", "42", "47", "48", "28", _
                    "4B", "4F", "50", "53", "58", "5C", "62", "71"
                    '
                    t = xDeviceTypen(valHexStrB(jTypeCheck))
                    If t = "" Then t = jTable
                Case Else : t = jTable
            End Select
        ElseIf jTable = TBL_ZUTRITTSRECHT Then
            t = lg(85) ' zutrittsrecht_virtual
        Else
            t = jTable
        End If
        jTablestr = StringMaxChars(s & " (" & CheckSql(t) & ") : " & CheckSql(journal), 256)
        If USE_MSSQL Then
            s = "current_timestamp,'"
        Else
            s = "null, now(*),'"
        End If
        s = s & SqlWhat1 & "','" & jTablestr & "','" & Replace(uid, "'", "''") & "'," & MandantNr
        xtable = "quadalin.Journal"
        cmd = USINGX.using2S("insert into # values(#)", xtable, s)
        If USE_FBSQL Then cmd = Check_SQLSyntax(cmd)
        Write_Journal = SQL_ExecSqlStatement(cmd, IGNORE_NOTHING, Ignore, DoCommit)
    End Function
    Public Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    Optional ByVal xsql As String = "") As Boolean
        Dim SqlErrMsg As New VB6.FixedLengthString(1026)
        Dim p As Integer, s As String
        Dim StartDb As Boolean
        If StartDatabase Then
            StartDb = True
            StartDatabase = False
        End If
        IgnoreRetDone = False ' ergebnis false
        NoPermission = False ' allgemein ergebnis false
        Select Case IgnoreRet ' <= 1
            Case 1 ' IGNORE_PREPARE_ERROR
                LastPrepare(IgnoreRet) = cmd
                IgnoreRet = IGNORE_NOTHING
        End Select
        ret = HLI.wsqlexec(cmd)
        LastSqlError = ret
        If ret <> 0 Then
            ''         (((((((((((((((( ignore-return-code abarbeiten ))))))))))))))))))))
            If ret = IgnoreRet Then
                SqlErrMsg.Value = " "
                HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                IgnoreRetDone = True   ' ignoreret bekommen, bestenfalls erfüllen der bedingung
                SendWsqlExec = True : Exit Function
            Else ' zusätzliche einstellung für primary-key und unique fehler
                If IgnoreRet = IGNORE_PRIMARYKEY_ERROR Then
                    Select Case ret
                        Case IGNORE_REFERENZ_ERROR, IGNORE_UNIQUE_ERROR, IGNORE_FOREIGNKEY_ERROR
                            SqlErrMsg.Value = " "
                            HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                            IgnoreRetDone = True   ' ignoreret bekommen, bestenfalls erfüllen der bedingung
                            SendWsqlExec = True : Exit Function
                    End Select
                End If

                ''         (((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((((()))))))))))))))))))))
                ''         eindeutige UND kritische auswertung aller auftretender errors aus dem hli-aufruf
                If ret = IGNORE_ROWNOTFOUND AndAlso IsFetchCommand Then
                    SendWsqlExec = True '-> 90% solution IGNORE_ROWNOTFOUND ist als kein error zu sehen
                Else ''   ((((((((((((((((((((((((((((((((((((()))))))))))))))))))))))))))))))))
                    SqlErrMsg.Value = " "
                    ret = HLI.wsqllasterror(SqlErrMsg.Value, Len(SqlErrMsg.Value) - 2, 0)
                    ' Code : Info : (gibt es daten in der clipboard.dll?)
                    s = USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(SqlErrMsg.Value))
                    Select Case ret
                        Case NO_PERMISSION
                            If IsActionCommand = True Then
                                NoPermission = True
                            Else
                                p = InStr(1, s, "SELECT FROM", CompareMethod.Text)
                                If p > 0 Then
                                    Dim rechte_l As String
                                    rechte_l = Mid(s, p + 12)
                                    MsgBox1(LG(418) & " (" & rechte_l & ")", 48, "") ' Exclamation
                                Else
                                    MsgBox1(cmd & vbCrLf & vbCrLf & s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                                End If
                            End If
                        Case INVALID_LOGIN
                            s = LG(1)
                            MsgBox1(s, 64, AppTitle & " (SQL-EXEC)") ' Information
                        Case DBENGINE_NOT_RUNNING
                            If QuadalinConnected Then
                                ' disconnet dom
                                QuadalinConnected = False
                                s = lg(93) & vbCrLf
                                s = s & lg(94)
                                CancelRequest = True
                                MsgBoxDbg(s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                            End If
                        Case Else
                            If StartDb Then
                                If USE_MSSQL And LastSqlError = 1 Then
                                    ' wird database gestartet, d.h. nur switchz zum hauptdatenbestand erfolgt, gibt ms-sql
                                    ' code 0 susscess
                                    ' code 1 info !!! dabei ist aber kein fehler aufgetreten sondern gibt information zum start (DB_NAME...)
                                    SendWsqlExec = True : Exit Function
                                End If
                                MsgBox1(s, 48, "") ' Exclamation
                            Else
                                If USE_MSSQL AndAlso LastSqlError = 1 Then
                                    If IgnoreRet = CHECK_INFOSUCCESS Then
                                        SendWsqlExec = True : Exit Function
                                    End If
                                End If
                                MsgBox1(Format2(cmd, xsql) & vbCrLf & vbCrLf & s, 48, AppTitle & " (SQL-EXEC)") ' Exclamation
                            End If
                    End Select
                End If
            End If ' ##################################################################################################
        Else
            SendWsqlExec = True
        End If
    End Function
    Public Function Get_FieldList(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByRef DbError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String

        Dim MaxE, MaxF, E, Anz As Integer, B(,) As String
        Dim Da As Boolean
        Dim ORDERBY As String = ""
        Dim FieldList As String

        MaxE = Get_Result(xtable, USINGX.using1S("count(#)", xfield), xwhere, DbError)
        If DbError Then
            Get_FieldList = "" : Exit Function
        End If
        If MaxE = 0 Then
            Get_FieldList = "" : Exit Function
        End If
        Dim LaenKennung As Integer
        LaenKennung = InStr(1, LTrim(xfield), "distinct", CompareMethod.Text)
        If LaenKennung <> 1 Then
            ORDERBY = "order by " & xfield
        End If
        MaxF = 1
        ReDim B(MaxE, MaxF)
        If ReadXRowsXFields(xtable, xfield, xwhere, ORDERBY, MaxF, MaxE, B, 0, Anz, Da) = False Then
            DbError = True
            Get_FieldList = ""
            Exit Function
        End If
        FieldList = ""
        For E = 1 To Anz
            If E = 1 Then
                FieldList = B(E, 1)
            Else
                FieldList = FieldList & "," & B(E, 1)
                If Len(FieldList) > 500 Then
                    If IgnoreValueTruncated Then Exit For
                End If
            End If
        Next E
        Erase B
        Get_FieldList = FieldList
    End Function
    Public LastSqlError As Integer
    Public SybaseWin32Dir As String
    Public SQLSERVER As Boolean
    Public FB_DBNAME As String
    Public UserConnected As Boolean
  Public Function Get_Fields(ByVal xtable As String, ByVal xfield1 As String, ByVal xfield2 As String, ByVal xfield3 As String, ByVal xwhere As String, ByRef DbError As Boolean) As String
    Dim rec(,) As String
    Dim xflist As String, xorder As String, flist As String
    Dim j1, j2, i As Integer
    Dim more, eof As Boolean

    xflist = xfield1 & "," & xfield2
    If xfield3 = "" Then
      j2 = 2
    Else
      xflist = xflist & "," & xfield3
      j2 = 3
    End If
    j1 = 1
    ReDim rec(j1, j2)
    xorder = ""
    If Not ReadXRowsXFields(xtable, xflist, xwhere, xorder, j2, j1, rec, IGNORE_ROWNOTFOUND, eof, j1, more, 0) Then
      DbError = True
      Return ""
    End If
    flist = ""
    For i = 1 To j1
      flist = flist & rec(i, 1) & rec(i, 2)
      If j2 = 3 Then
        flist = flist & rec(i, 3)
      End If
    Next
    rec = Nothing
    Return flist
  End Function
    Public Sub SortIntegerArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As Integer, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        Dim i As Integer
        Dim j As Integer
        Dim s() As Integer

        ReDim s(xrows)
        If IncludeIndex0 Then
            j = 0
        Else
            j = 1
        End If
        For i = j To xrows
            s(i) = xarray(i, xcol)
            IndexArray(i) = i
        Next i
        Array.Sort(s, IndexArray, j, xrows + 1 - j)
        s = Nothing
    End Sub
    Public Function ConnectAsUser(ByVal pn As String, ByVal pw As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim cmd As String, f As Boolean
        Dim ret As Integer, xDbStart As String
        '# wurde UserConnected als true codiert, dann eine neue verbindung erstellen,
        '#   in TempRecht wurden nur umstellungen der connection durchgeführt
        If Not HLI Is Nothing OrElse InitSQL() Then
            StartDatabase = True
            xDbStart = DB_START
            If USE_FBSQL Then
                If FB_DBNAME <> "" Then
                    xDbStart = DB_START & ";DBNAME=" & FB_DBNAME
                End If
            End If
            If USE_MSSQL Or USE_FBSQL Then
                cmd = "START USING DATABASE " & xDbStart & " as " & UserConnName & " user " & pn & " identified by " & pw
            Else
                cmd = "START USING DATABASE " & xDbStart & " as " & UserConnName & " user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
            End If
            If SendWsqlExec(cmd, ret, IgnoreRet, IgnoreRetDone) Then
                If IgnoreRetDone = False Then
                    cmd = "SET CONNECTION " & UserConnName
                    If SendWsqlExec(cmd, ret, IGNORE_NOTHING, f) Then
                        UserConnected = True
                        ConnectAsUser = True
                    End If
                End If
            End If
        End If
    End Function
    Public Function SelectMinutesToNow(ByVal d As String, ByRef DbError As Boolean) As Integer
        Dim xtable As String = ""
        Dim s As String
        If USE_MSSQL = True Then
            s = USINGX.using1S("datediff(minute, convert(datetime,'#',120), current_timestamp)", d)
        ElseIf USE_FBSQL Then
            xtable = "rdb$database"
            s = USINGX.using1S("-cast(((cast('#' as timestamp) - current_timestamp) * 1440) as integer)", d)
        Else
            s = USINGX.using1S("minutes('#',now(*))", d)
        End If
        SelectMinutesToNow = Get_Result(xtable, s, "", DbError)
    End Function
    Public Function SelectSecondsToNow(ByVal d As String, Optional ByRef DbError As Boolean = False) As Integer
        Dim xtable As String = ""
        Dim s As String
        If USE_MSSQL = True Then
            s = USINGX.using1S("datediff(second, convert(datetime,'#',120), current_timestamp)", d)
        ElseIf USE_FBSQL Then
            xtable = "rdb$database"
            s = USINGX.using1S("-cast(((cast('#' as timestamp) - current_timestamp) * 1440 * 60) as integer)", d)
        Else
            s = USINGX.using1S("seconds('#',now(*))", d)
        End If
        SelectSecondsToNow = Get_Result(xtable, s, "", DbError)
    End Function
    Public Function SelectDaysToDay(ByVal d1 As String, ByVal d2 As String, ByRef DbError As Boolean) As Integer
        Dim xtable As String = ""
        Dim s As String
        If USE_MSSQL = True Then
            s = USINGX.using2S("datediff(day, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
        ElseIf USE_FBSQL Then
            xtable = "rdb$database"
            s = USINGX.using2S("-cast((cast('#' as timestamp) - cast('#' as timestamp)) as integer)", d1, d2)
        Else
            s = USINGX.using2S("days('#','#')", d1, d2)
        End If
        SelectDaysToDay = Get_Result(xtable, s, "", DbError)
    End Function
    Public UserConnName As String
    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        Dim sv As Integer
        Dim ststus As Integer

        ASANYServiceFound = False
        DbServiceStatus = 0
        If Not IsWinNT() Then Return
        If SearchIniString(ELS5_Inifile, XSETTINGS, "DisableService", "0") = "1" Then Return

        ASANYServiceName = SearchIniString(ELS5_Inifile, XSETTINGS, "ServiceName", "ASANYs_els5dbsvc")
        sv = SP_FindInstalledService(ASANYServiceName, ststus)
        If sv = 0 Then
            If ASANYServiceName = "ASANYs_els5dbsvc" Then
                ASANYServiceName = "SQLANYs_els5dbsvc"
                sv = SP_FindInstalledService(ASANYServiceName, ststus)
            End If
        End If
        If sv <> 0 Then
            ASANYServiceFound = True
            If sv = 4 Then
                DbServiceStatus = 4
            End If
        End If
    End Sub
  Public Function BinFetchSqlDb(ByRef dest As String, ByVal c As Integer, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
    Static record As New VB6.FixedLengthString(8194)
    Static x As New VB6.FixedLengthString(1026)
    Dim wsqlcmd As String, ret As Integer, ObjectSize As Short
    Dim dbok As Boolean
    RowNotFound = False
    wsqlcmd = using1S("FETCH ABSOLUTE 1 #", cx(c))
    IsFetchCommand = True
    dbok = SendWsqlExec(wsqlcmd, ret, IgnoreRet, IgnoreRetDone)
    IsFetchCommand = False
    If Not dbok Then Exit Function
    '
    If ret <> IGNORE_NOTHING Then
      If ret = IGNORE_ROWNOTFOUND Then   '08.10.06
        RowNotFound = True
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        If IgnoreRet <> IGNORE_ROWNOTFOUND Then
          MsgBox1(LastPrepare(c) & vbCrLf & wsqlcmd & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
        End If
      Else
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        MsgBox1(wsqlcmd & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
      End If
    Else
      ret = HLI.wsqlgetfield(cx(c), 0, ObjectSize, record.Value, datalen + 2)
      If ret <> 0 Then
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        MsgBox1("WSqlGetField()" & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-GETFIELD")
      Else
        dest = Mid$(record.Value, 1, datalen)
        Return True
      End If
    End If
  End Function
    Public StartDatabase As Boolean
Public Sub Stop_els5db()
Dim hWnd As Int32
' Only an engine this program started is stopped.
If Do_DbStop = False Then Exit Sub
On Error GoTo ex
'warten auf Fenster
pause(100)
If FindWindowByEnum(DB_SERV, hWnd, True) = False Then Exit Sub
' SybaseWin32Dir ends with a backslash, so the program name is appended directly.
Call Shell(SybaseWin32Dir + "dbstop.exe -x " + DB_SERV, AppWinStyle.MinimizedNoFocus, False)
' Waits up to about 1 s for the server window to close. Errors are ignored.
xTimer1(1000, 1)
Do
    pause(100)
    If FindWindowByEnum(DB_SERV, hWnd, True) = False Then Exit Sub
Loop Until xTimer1(0, 2)
done:
Exit Sub
ex:
Resume done
End Sub
    Public Function InitSQL() As Boolean
        Dim i As Integer
        For i = 1 To 1
            cx(i) = USINGX.using1I("C#", i)
        Next
        If Create_HLI2ODBC() Then
            HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)
            InitSQL = True
        End If
    End Function
    Public Function Get_DatabaseName(ByRef DbError As Boolean) As String
        Dim Result As String
        MSSQL_2005 = True
        If USE_MSSQL Then
            Dim xResult As String
            xResult = Get_Field("", "@@VERSION", "", DbError)
            If DbError = True Then
                Get_DatabaseName = "" : Exit Function
            End If
            Dim p As Integer
            p = InStr(1, xResult, " 2000 ", CompareMethod.Text)
            If p > 0 AndAlso p < 30 Then
                MSSQL_2005 = False
            End If
        End If
        Result = Get_Field("", "DB_NAME()", "", DbError)
        Get_DatabaseName = Result
    End Function
  Public Sub GDNP(ByRef pn As String, ByRef pw As String)
    Dim v() As Byte 
    If USE_FBSQL Then
      pn = "CONTOSOELSDBA"
      v = New Byte(24) {}
      pw = BA2S(v)
      Exit Sub
    End If
    pn = "elsline"
    v = New Byte(24) {}
    pw = BA2S(v)
  End Sub
    Public HLI As hli2odbc4.HLIFCT4
    ''' <summary>An item of the ODBC driver's SQLGetInfo for the open connection (16: the database name or file), "" on an error.</summary>
    Public Function Get_ODBC_SqlInfo(ByVal fInfoType As Short) As String
        Dim InfoData As String = ""
        If HLI.odbc32_SQLGetInfo(fInfoType, InfoData) <> 0 Then Return ""
        Return InfoData
    End Function
    Public Function FetchSqlDb(ByVal maxdatalen As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim j As Integer, dType As Short, cmd As String, ret As Integer
        Static sqlmsg As New VB6.FixedLengthString(1026)
        Dim s As String
        Dim Ok As Boolean
        If maxdatalen > &H2000 Then maxdatalen = &H2000 ' max. 8Kbyte
        If maxdatalen < &H20 Then maxdatalen = &H20 ' min. 32byte
        cmd = "FETCH " & cx(c)
        IsFetchCommand = True
        Ok = SendWsqlExec(cmd, ret, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        If Ok Then
            LastFetchError = ret
            If ret <> 0 Then
                If ret = IGNORE_ROWNOTFOUND Then
                    RowNotFound = True
                    sqlmsg.Value = " "
                    ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                    If IgnoreRet <> IGNORE_ROWNOTFOUND Then
                        s = LastPrepare(c) & vbCrLf & cmd & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                        MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                    End If
                Else
                    sqlmsg.Value = " "
                    ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                    s = cmd & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                    MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                End If
            Else
                Dim B As String
                For j = 1 To anz
                    B = StringC(Chr(0), maxdatalen + 4)
                    ret = HLI.wsqlgetfield(cx(c), j - 1, dType, B, maxdatalen + 2)
                    If ret <> 0 Then
                        sqlmsg.Value = " "
                        ret = HLI.wsqllasterror(sqlmsg.Value, Len(sqlmsg.Value) - 2, 0)
                        s = "WSqlGetField()" & vbCrLf & USINGX.using2S("SQL Error # : #", CStr(ret), Remove0(sqlmsg.Value))
                        MsgBox1(s, 48, AppTitle & " (SQL-FETCH)") ' Exclamation
                        Exit Function
                    End If
                    record(j) = Remove0(B)
                Next
                FetchSqlDb = True
            End If
        End If
    End Function
    Public Sub DisconnectUser()
        Dim Code As Integer
        Dim Ignore As Boolean
        If UserConnected Then
            SendWsqlExec("STOP USING DATABASE " & UserConnName, Code, IGNORE_NOTHING, Ignore)
        End If
        If QuadalinConnected Then
            SendWsqlExec("SET CONNECTION TempRechtCon", Code, IGNORE_NOTHING, Ignore)
        Else
            HLI = Nothing 'destroy
        End If
        UserConnected = False
    End Sub
  Public Function XDateGR(ByVal db As String) As String   '20.11.06
    ' --- formatiert DB-Datum in deutsches Datumsformat: TT.MM.JJJJ
    XDateGR = db
    While Len(XDateGR) < 10   ' 2003-5-5 werden 2003-05-05
      XDateGR = "0" & XDateGR
    End While
    XDateGR = Mid$(XDateGR, 9, 2) & "." & Mid$(XDateGR, 6, 2) & "." & Mid$(XDateGR, 1, 4)
  End Function

    Public Function BA2S(ByVal b() As Byte) As String
        Dim by(15) As Byte
        On Error Resume Next ' ##### max key-len UND eingabe überprüfen (255 MAX),neu 15 (pwlen)
        Dim i, keylen, p As Integer
        Dim bs As String, s As String, vb As Integer
        p = -1
        For i = 17 To 24
            p = p + 1 ' ##### max key-len pr überprüfen (15)
            by(p) = b(i) \ 16
            p = p + 1 ' ##### max key-len pr überprüfen (15)
            by(p) = b(i) Mod 16
        Next i
        keylen = b(16) - &H64 ' 100
        '###################################
        ' schlüsselverlegung
        bs = ""
        For i = 0 To 15
            vb = b(by(i))
            bs = bs & hex0(vb, 2)
        Next i
        s = ""
        For i = 1 To keylen * 2 Step 2
            vb = valHexStrB(Mid$(bs, i, 2))
            p = i Mod 8
            Select Case p
                Case 0 : vb = vb - 21
                Case 1 : vb = vb - 32
                Case 2 : vb = vb - 16
                Case 3 : vb = vb - 43
                Case 4 : vb = vb - 27
                Case 5 : vb = vb - 17
                Case 6 : vb = vb - 33
                Case 7 : vb = vb - 23
            End Select
            s = s & Chr(vb)
        Next i
        BA2S = s
    End Function
    Public Const CHECK_INFOSUCCESS As Integer = 100101
    Public Const CHECK_ROWNOTFOUND As Integer = 100100
    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        If USE_MSSQL = False And USE_FBSQL = False Then
            Check_SQLSyntax = xsql : Exit Function
        End If
        Dim s As String = xsql, S2 As String
        Dim p As Integer
        p = InStr(1, s, DB_DATENOW, CompareMethod.Text) ' date(now(*))
        If p > 0 Then
            If USE_FBSQL Then
                s = Replace(s, DB_DATENOW, "current_date", , , CompareMethod.Text)
            Else
                s = Replace(s, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", , , CompareMethod.Text)
            End If
        End If
        p = InStr(1, s, DB_NOW, CompareMethod.Text)
        If p > 0 Then
            s = Replace(s, DB_NOW, "current_timestamp", , , CompareMethod.Text)
        End If
        If USE_FBSQL Then
            S2 = "quadalin."
            p = InStr(1, s, S2, CompareMethod.Text)
            If p > 0 Then
                s = Replace(s, S2, "", , , CompareMethod.Text)
            End If
        End If
        Check_SQLSyntax = s
    End Function
    Public Function Create_HLI2ODBC() As Boolean
        On Error GoTo ex_HLI2ODBC
        HLI = New hli2odbc4.HLIFCT4
        Create_HLI2ODBC = True
        Exit Function
ex_Exit:
        Exit Function
ex_HLI2ODBC:
        If USE_FBSQL Then
            MsgBox1(USINGX.using2S(lg(92), "HLIFCT4", "HLI2FireBird[4]" & ".dll") & vbCrLf & "(" & Err.Description & ")", 48, "") ' Exclamation
        Else
            MsgBox1(USINGX.using2S(lg(92), "HLIFCT4", "hli2odbc4.dll") & vbCrLf & "(" & Err.Description & ")", 48, "") ' Exclamation
        End If
        Resume ex_Exit
    End Function
    Public Const DBENGINE_NOT_RUNNING As Integer = -100
    Public Sub Get_QuadalinLogin(ByRef pn As String, ByRef pw As String)
        Dim b() As Byte
        If USE_FBSQL Then
            pn = "APPDBA"
            b = New Byte(24) {} ' Zugangsdaten eintragen
            pw = BA2S(b)
            Exit Sub
        End If
        pn = "appadmin"
        b = New Byte(24) {} ' Zugangsdaten eintragen
        pw = BA2S(b)
    End Sub
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_NOTHING As Integer = 0
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198
    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const INVALID_LOGIN As Integer = -103
    Public IsActionCommand As Boolean
    Public IsFetchCommand As Boolean
    Public LastPrepare(1) As String
    Public Const NO_PERMISSION As Integer = -121
    Public NoPermission As Boolean
    Public QuadalinConnected As Boolean
    Public RowNotFound As Boolean
    Public cx(1) As String

    Public Const DB_DATENOW As String = "date(now(*))"
    Public Const DB_NOW As String = "now(*)"


    '--- the main program's own connection handling ---
    Public RemoteUserConnected As Boolean
    Public RemoteConnectionName As String = ""
    Public CommitPending As Boolean
    Public EvtConnected As Boolean
    ' The event database runs on Firebird.
    Public XUSE_FBSQL As Boolean
    Public LastFetchError As Integer
    ''' <summary>
    ''' A return code that OPEN of the next read may give without an error message (e.g. -143,
    ''' column not found); IgnoreOpenCursorDone tells whether it came.
    ''' </summary>
    Public IgnoreRetOpenCursor As Integer
    Public IgnoreOpenCursorDone As Boolean
    Private Const EVT_CONNECTION As String = "EvtCon"

    ''' <summary>
    ''' The name under which this program's user connection is opened.
    ''' </summary>
    Public Function ConnectionName() As String
        ConnectionName = "els5Con"
    End Function

    Public Function SetConnection(ByVal ConName As String) As Boolean
        Dim ret As Integer, f As Boolean
        SetConnection = SendWsqlExec("SET CONNECTION " & ConName, ret, IGNORE_NOTHING, f)
    End Function

    ''' <summary>
    ''' The name of the database the user connection works on.
    ''' </summary>
    Public ReadOnly Property DB_NAME() As String
        Get
            Dim DbError As Boolean
            DB_NAME = Get_DatabaseName(DbError)
        End Get
    End Property

    ''' <summary>
    ''' Opens a second database (the event database) as quadalin and makes it the current
    ''' connection; EvtDisconnectQuadalin returns to the user connection.
    ''' </summary>
    Public Function EvtConnectAsQuadalin(ByVal EvtDb As String) As Boolean
        Dim pn As String = "", pw As String = ""
        Dim cmd As String, ret As Integer, f As Boolean
        Get_QuadalinLogin(pn, pw)
        If USE_MSSQL Or USE_FBSQL Then
            cmd = "START USING DATABASE " & EvtDb & " as " & EVT_CONNECTION & " user " & pn & " identified by " & pw
        Else
            cmd = "START USING DATABASE " & EvtDb & " as " & EVT_CONNECTION & " user " & Chr(34) & pn & Chr(34) & " identified by " & Chr(34) & pw & Chr(34)
        End If
        If SendWsqlExec(cmd, ret, IGNORE_INVALID_LOGIN, f) Then
            If Not f Then
                EvtConnected = True
                EvtConnectAsQuadalin = SetConnection(EVT_CONNECTION)
            End If
        End If
    End Function

    Public Sub EvtDisconnectQuadalin()
        Dim ret As Integer, f As Boolean
        If EvtConnected Then SendWsqlExec("STOP USING DATABASE " & EVT_CONNECTION, ret, IGNORE_NOTHING, f)
        EvtConnected = False
        If UserConnected Then SetConnection(UserConnName)
    End Sub

    ''' <summary>
    ''' Statements that must not run inside a transaction (MS SQL login procedures) run with
    ''' autocommit on.
    ''' </summary>
    Public Function SwitchAutoCommit(ByVal AutoCommitOn As Boolean) As Boolean
        Dim err As Boolean
        If AutoCommitOn Then Commit()
        SwitchAutoCommit = SQL_ExecSqlStatement("SET IMPLICIT_TRANSACTIONS " & IIf(AutoCommitOn, "OFF", "ON"), 0, err, False)
    End Function

    ''' <summary>
    ''' Appends the next condition of a WHERE clause.
    ''' </summary>
    Public Sub WhereOrAnd(ByRef xwhere As String)
        If Trim(xwhere) = "" Then xwhere = "where " Else xwhere = xwhere & " and "
    End Sub

    Public Function SQLWildCardInString(ByVal s As String) As Boolean
        SQLWildCardInString = InStr(s, "*") > 0 Or InStr(s, "%") > 0 Or InStr(s, "?") > 0
    End Function

    ''' <summary>
    ''' A search text as a LIKE pattern in quotes: * and ? as SQL wildcards, % appended.
    ''' </summary>
    Public Function SQLAppendWildCard(ByVal s As String) As String
        s = Replace(Replace(s, "*", "%"), "?", "_")
        If Right(s, 1) <> "%" Then s = s & "%"
        SQLAppendWildCard = AddHk(s)
    End Function

    Public Function Get_FieldWithOrder(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
            ByVal xorder As String, ByVal DisplayError As Boolean, ByRef DbError As Boolean) As String
        Dim d(1, 1) As String, recfound As Integer
        DbError = False
        If ReadXRowsXFields(xtable, xfield, xwhere, xorder, 1, 1, d, 100, recfound) Then
            Get_FieldWithOrder = d(1, 1)
        Else
            DbError = True
            Get_FieldWithOrder = ""
        End If
    End Function

    ''' <summary>
    ''' The first field of a sorted read, with the client check (CheckMandant) of the caller, the
    ''' count of rows found and whether more rows exist.
    ''' </summary>
    Public Function Get_FieldWithOrderX(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
            ByVal xorder As String, ByVal MandantCheck As Boolean, ByVal MaxRows As Integer, _
            ByRef Count As Integer, ByRef MoreData As Boolean) As String
        Dim d(,) As String
        ' Fields are named separated by tabs (ClientFunctions50's Get_Next* calls); the rows come
        ' back separated by ChrW(16), the fields of a row by tabs.
        Dim nf As Integer = UBound(Split(xfield, vbTab)) + 1
        If MaxRows < 1 Then MaxRows = 1
        ReDim d(MaxRows, nf)
        CheckMandant = MandantCheck
        Get_FieldWithOrderX = ""
        If ReadXRowsXFields(xtable, Replace(xfield, vbTab, ","), xwhere, xorder, nf, MaxRows, d, 100, Count, MoreData) Then
            For r As Integer = 1 To Count
                If r > 1 Then Get_FieldWithOrderX &= ChrW(16)
                For c As Integer = 1 To nf
                    If c > 1 Then Get_FieldWithOrderX &= vbTab
                    Get_FieldWithOrderX &= d(r, c)
                Next
            Next
        End If
    End Function

    Public Function Get_CountDistinctResult(ByVal xtable As String, ByVal xfields As String, ByVal xwhere As String, _
            ByRef DbError As Boolean) As Integer
        Get_CountDistinctResult = Get_Result(xtable, "count(distinct " & xfields & ")", xwhere, DbError)
    End Function

    Public Function Get_MinMaxDatum(ByVal xtable As String, ByVal xfield As String, ByRef MinDatum As String, ByRef MaxDatum As String) As Boolean
        Dim d(1, 2) As String, recfound As Integer
        If ReadXRowsXFields(xtable, "min(" & xfield & "), max(" & xfield & ")", "", "", 2, 1, d, 100, recfound) Then
            MinDatum = d(1, 1)
            MaxDatum = d(1, 2)
            Get_MinMaxDatum = recfound > 0
        End If
    End Function

    ''' <summary>
    ''' Counts the rows of a table, at most MaxCount.
    ''' </summary>
    Public Function Read_RowCount(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
            ByVal MaxCount As Integer, ByRef RowCount As Integer) As Boolean
        Dim DbError As Boolean
        RowCount = Get_Result(xtable, "count(" & xfield & ")", xwhere, DbError)
        If RowCount > MaxCount Then RowCount = MaxCount
        Read_RowCount = Not DbError
    End Function

End Module
