Option Strict Off
Option Explicit On

''' <summary>
''' SQL layer of the main program over hli2odbc4 (DATABASE.x or unqualified): what the main program
''' adds to the shared DATABASE module of 034_tmprecht5 (linked in els5.vbproj).
''' </summary>
Partial Module DATABASE

    ''' <summary>
    ''' The shared part names its texts by the temprechte language file's numbers; inside DATABASE
    ''' they are read under els5.lg's numbers for the same texts.
    ''' </summary>
    Private Function lg(ByVal i As Integer) As String
        Select Case i
            Case 95 : i = 1 ' login not possible
            Case 96, 98 : Return ""
            Case 97 : i = 418 ' no access right
            Case 101 : i = 429 ' deleted
            Case 102 : i = 427 ' inserted
            Case 103 : i = 527 ' online
            Case 104 : i = 428 ' changed
        End Select
        Return ELS_5.LG(i)
    End Function

    Public Function AddChr34(ByVal s As String) As String
        If s = "" Then
            AddChr34 = """"""
            Exit Function
        End If
        s = Replace(s, """", "")
        AddChr34 = """" & s & """"
    End Function
Public Function EncloseOrNull(ByVal s1 As String) As String
Dim s2 As String
s2 = CheckSql(s1)
' An empty value becomes the SQL null literal.
If s2 = "" Then EncloseOrNull = "null" Else EncloseOrNull = AddHk(s2)
End Function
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
  Public Function DateDbToGr(ByVal d As String) As String
    If Len(d) <> 10 Then
      Return d
    End If
    DateDbToGr = Mid$(d, 9, 2) & "." & Mid$(d, 6, 2) & "." & Mid$(d, 1, 4)
  End Function
    Public SybaseWin32Dir As String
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
    ''' <summary>An item of the ODBC driver's SQLGetInfo for the open connection (16: the database name or file), "" on an error.</summary>
    Public Function Get_ODBC_SqlInfo(ByVal fInfoType As Short) As String
        Dim InfoData As String = ""
        If HLI.odbc32_SQLGetInfo(fInfoType, InfoData) <> 0 Then Return ""
        Return InfoData
    End Function
  Public Function XDateGR(ByVal db As String) As String   '20.11.06
    ' --- formatiert DB-Datum in deutsches Datumsformat: TT.MM.JJJJ
    XDateGR = db
    While Len(XDateGR) < 10   ' 2003-5-5 werden 2003-05-05
      XDateGR = "0" & XDateGR
    End While
    XDateGR = Mid$(XDateGR, 9, 2) & "." & Mid$(XDateGR, 6, 2) & "." & Mid$(XDateGR, 1, 4)
  End Function




    '--- the main program's own connection handling ---
    Public RemoteUserConnected As Boolean
    Public RemoteConnectionName As String = ""
    Public CommitPending As Boolean
    Public EvtConnected As Boolean
    ' The event database runs on Firebird.
    Public XUSE_FBSQL As Boolean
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
