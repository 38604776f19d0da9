Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' The database layer of evt5-export, written from its callers (no part holds it in this form):
''' the ELS database as connection "Els4ExportCon" and, for the Firebird/ODBC routes, the archive,
''' both through one HLIFCT4 (011_hli2odbc4), which sqlany4 uses as well.
''' </summary>
Module DATABASE

    Public HLI As hli2odbc4.HLIFCT4
    Public USE_ODBC As Boolean
    Public USE_MSSQL As Boolean
    Public USE_FBSQL As Boolean
    Public SQLSERVER As Boolean
    Public FB_DBNAME As String

    Private Const ELS_CON As String = "Els4ExportCon"
    Private Const IGNORE_INVALID_LOGIN As Integer = -103
    Private QuadalinConnected As Boolean

    Public Function CheckSql(ByVal s1 As String) As String
        CheckSql = Replace(Trim(s1), "'", "´")
    End Function

    Public Function Remove_QuadaLin(ByVal s As String) As String
        Remove_QuadaLin = Replace(s, "quadalin.", "", 1, -1, CompareMethod.Text)
    End Function

    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        If Not (USE_MSSQL Or USE_FBSQL) Then Return xsql
        If USE_FBSQL Then
            xsql = Replace(xsql, "date(now(*))", "current_date", 1, -1, CompareMethod.Text)
            xsql = Remove_QuadaLin(xsql)
        Else
            xsql = Replace(xsql, "date(now(*))", "convert(varchar(10),current_timestamp,120)", 1, -1, CompareMethod.Text)
        End If
        Check_SQLSyntax = Replace(xsql, "now(*)", "current_timestamp", 1, -1, CompareMethod.Text)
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

    ''' <summary>
    ''' The server part of a Firebird database name "server:file"; "" for a local file ("C:\...").
    ''' </summary>
    Public Function SelectFbServerName(ByVal xDbName As String) As String
        Dim p As Integer = InStr(1, xDbName, ":")
        If p > 2 Then SelectFbServerName = Left(xDbName, p - 1) Else SelectFbServerName = ""
    End Function

    ''' <summary>
    ''' An error code equal to IgnoreRet sets IgnoreRetDone and counts as success. Other errors are
    ''' shown (logged in auto mode) with the command.
    ''' </summary>
    Public Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal xsql As String = "") As Boolean
        Dim msg As New VB6.FixedLengthString(1026)
        IgnoreRetDone = False
        ret = HLI.wsqlexec(cmd)
        If ret = 0 Then Return True
        msg.Value = " "
        If ret = IgnoreRet Then
            HLI.wsqllasterror(msg.Value, Len(msg.Value) - 2)
            IgnoreRetDone = True
            Return True
        End If
        ret = HLI.wsqllasterror(msg.Value, Len(msg.Value) - 2)
        MsgBoxDbg(Format2(cmd, xsql) & vbNewLine & vbNewLine & using2S("SQL Error # : #", CStr(ret), Remove0(msg.Value)), MsgBoxStyle.Exclamation, AppTitle & " (SQL-EXEC)")
    End Function

    ''' <summary>
    ''' Fetches one row of cursor C&lt;c&gt; into record(1..anz). False when no row came (ret 100,
    ''' IgnoreRetDone set when 100 was the ignorable code) or on error.
    ''' </summary>
    Public Function FetchSqlDb(ByVal maxdatalen As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim j As Integer, ind As Short, b As String
        Dim msg As New VB6.FixedLengthString(1026)
        If Not SendWsqlExec("FETCH C" & CStr(c), ret, IgnoreRet, IgnoreRetDone) Then Exit Function
        If IgnoreRetDone Then Exit Function
        For j = 1 To anz
            b = StringC(Chr(0), maxdatalen + 4)
            ret = HLI.wsqlgetfield("C" & CStr(c), j - 1, ind, b, maxdatalen + 2)
            If ret <> 0 And ret <> 101 Then
                msg.Value = " "
                ret = HLI.wsqllasterror(msg.Value, Len(msg.Value) - 2)
                MsgBoxDbg("FETCH C" & CStr(c) & vbNewLine & using2S("SQL Error # : #", CStr(ret), Remove0(msg.Value)), MsgBoxStyle.Exclamation, AppTitle & " (SQL-FETCH)")
                Exit Function
            End If
            record(j) = Remove0(b)
        Next
        ret = 0
        FetchSqlDb = True
    End Function

    Public Function Remove0(ByVal s As String) As String
        Dim p As Integer = InStr(1, s, Chr(0))
        If p > 0 Then Remove0 = Left(s, p - 1) Else Remove0 = RTrim(s)
    End Function

    Public Sub Get_QuadalinLogin(ByRef uid As String, ByRef pwd As String, ByVal IsFB As Boolean)
        ' The login of ConnectAsQuadalin in 034's DATABASE, whose credential bytes the files leave
        ' empty: that gives the empty password.
        If IsFB Then uid = "APPDBA" Else uid = "appadmin"
        pwd = ""
    End Sub

    Private Function StartDb(ByVal xDbStart As String, ByVal xCon As String) As Boolean
        Dim uid As String = "", pwd As String = "", cmd As String
        Dim ret As Integer, f As Boolean
        If HLI Is Nothing Then
            HLI = New hli2odbc4.HLIFCT4
            HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)
        End If
        Get_QuadalinLogin(uid, pwd, USE_FBSQL)
        If USE_FBSQL And FB_DBNAME <> "" And xCon = ELS_CON Then xDbStart = xDbStart & ";DBNAME=" & FB_DBNAME
        If USE_MSSQL Or USE_FBSQL Then
            cmd = "START USING DATABASE " & xDbStart & " as " & xCon & " user " & uid & " identified by " & pwd
        Else
            cmd = "START USING DATABASE " & xDbStart & " as " & xCon & " user " & Chr(34) & uid & Chr(34) & " identified by " & Chr(34) & pwd & Chr(34)
        End If
        If Not SendWsqlExec(cmd, ret, IGNORE_INVALID_LOGIN, f) Then Exit Function
        If f Then
            MsgBox1(using1S("Login failed (#)", xDbStart), MsgBoxStyle.Exclamation)
            Exit Function
        End If
        StartDb = SetConnection(xCon)
    End Function

    Public Function ConnectAsQuadalin() As Boolean
        QuadalinConnected = StartDb(DB_START, ELS_CON)
        ConnectAsQuadalin = QuadalinConnected
    End Function

    Public Sub DisconnectQuadalin()
        Dim ret As Integer, f As Boolean
        If QuadalinConnected AndAlso SetConnection(ELS_CON) Then
            SendWsqlExec("STOP USING DATABASE " & ELS_CON, ret, 0, f)
        End If
        QuadalinConnected = False
    End Sub

    ''' <summary>
    ''' The archive: MSSQL names its DSN in xDB; otherwise it is the server's database evt5, for
    ''' Firebird with the file xDB.
    ''' </summary>
    Public Function EvtConnectAsQuadalin(ByVal xDB As String, ByVal xDbName As String, ByVal xCon As String) As Boolean
        Dim xDbStart As String
        If USE_MSSQL Then
            xDbStart = xDB
        Else
            xDbStart = DB_SERV & ":evt5"
            If USE_FBSQL Then xDbStart = xDbStart & ";DBNAME=" & xDB
        End If
        EvtConnectAsQuadalin = StartDb(xDbStart, xCon)
        If EvtConnectAsQuadalin And Not (USE_MSSQL Or USE_FBSQL) Then FollowArchiveFile(xDB)
    End Function

    ''' <summary>
    ''' Leaves the ELS connection active, as the callers expect.
    ''' </summary>
    Public Function EvtDisconnectQuadalin(ByVal xCon As String) As Boolean
        Dim ret As Integer, f As Boolean
        If SetConnection(xCon) AndAlso SendWsqlExec("STOP USING DATABASE " & xCon, ret, 0, f) Then
            EvtDisconnectQuadalin = SetConnection(ELS_CON)
        End If
    End Function

    Public Function SetConnection(ByVal xCon As String) As Boolean
        Dim ret As Integer, f As Boolean
        SetConnection = SendWsqlExec("SET CONNECTION " & xCon, ret, 0, f)
    End Function

    ''' <summary>
    ''' An archive file made by the version 5 engine (rtdsk50/dbeng50) stays on sqlany4: its
    ''' template evt5.db0 ships beside the program.
    ''' </summary>
    Public Function IsVersion5DB(ByVal xDB As String) As Boolean
        IsVersion5DB = FileExists(AppDir & EVT5_DB0, False) AndAlso FileLen(xDB) = FileLen(AppDir & EVT5_DB0)
    End Function

    ''' <summary>
    ''' SQL Anywhere keeps an archive in its file, which evtexportF renames when the archive is full
    ''' and replaces by a copy of the template. On MariaDB the database evt5 holds the archive of
    ''' the file connected last, which the connect marks with its write time (archive_file). When
    ''' that file now has another name, its tables move to the database evt5_&lt;that name&gt;, and
    ''' the connected file's tables move in from evt5_&lt;its name&gt;, else come from the template.
    ''' </summary>
    Public Sub FollowArchiveFile(ByVal xDB As String)
        Dim f As Boolean, stamp As String, n As String, own As String
        xDB = Replace(xDB, "\", "/")
        own = ArchiveDb(xDB)
        stamp = Get_Field("archive_file", "Stamp", "", f)
        If f Then Exit Sub
        If stamp <> "" AndAlso stamp <> CStr(IO.File.GetLastWriteTimeUtc(xDB).Ticks) Then
            For Each n In IO.Directory.GetFiles(IO.Path.GetDirectoryName(xDB))
                If CStr(IO.File.GetLastWriteTimeUtc(n).Ticks) <> stamp Then Continue For
                If Not MoveArchive("evt5", ArchiveDb(n)) Then Exit Sub
                If Get_Field("information_schema.schemata", "count(*)", "where schema_name = " & AddHk(CheckSql(Mid(own, 2, Len(own) - 2))), f) = "1" Then
                    If Not (MoveArchive(own, "evt5") AndAlso SQL_ExecSqlStatement("drop database " & own, 0, f, False)) Then Exit Sub
                Else
                    For Each stamp In Split(Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(AppDir & EVT5_DB0), "--.*", ""), ";")
                        If Trim(stamp) <> "" AndAlso Not SQL_ExecSqlStatement(stamp, 0, f, False) Then Exit Sub
                    Next
                End If
                Exit For
            Next
        End If
        IO.File.SetLastWriteTimeUtc(xDB, New Date((Now.ToUniversalTime().Ticks \ 10) * 10, DateTimeKind.Utc))
        If SQL_ExecSqlStatement("delete from archive_file", 0, f, False) Then
            SQL_ExecSqlStatement("insert into archive_file values (" & CStr(IO.File.GetLastWriteTimeUtc(xDB).Ticks) & ")", 0, f, True)
        End If
    End Sub

    ' The database that keeps the archive of a file while another file's archive is in evt5.
    Private Function ArchiveDb(ByVal xDB As String) As String
        ArchiveDb = "`evt5_" & Replace(IO.Path.GetFileNameWithoutExtension(xDB), "`", "") & "`"
    End Function

    Private Function MoveArchive(ByVal src As String, ByVal dst As String) As Boolean
        Dim f As Boolean, t As String = "", n As String
        For Each n In {"evt_config", "mandanten", "devices", "ereignis_infos", "ereignis_info_devices", "ereignisse", "ereignis_nummern", "archive_file"}
            t = t & ", " & src & "." & n & " to " & dst & "." & n
        Next
        MoveArchive = SQL_ExecSqlStatement("create database if not exists " & dst, 0, f, False) AndAlso SQL_ExecSqlStatement("rename table" & Mid(t, 2), 0, f, False)
    End Function

    ''' <summary>
    ''' Holds the event tables for the rest of the transaction. ODBC back ends lock the rows that
    ''' the transaction deletes.
    ''' </summary>
    Public Function Lock_EventTables() As Boolean
        Dim f As Boolean
        If USE_ODBC Then Return True
        Lock_EventTables = SQL_ExecSqlStatement("lock table quadalin.Ereignisse in exclusive mode", 0, f, False) AndAlso
            SQL_ExecSqlStatement("lock table quadalin.Ereignis_Infos in exclusive mode", 0, f, False)
    End Function

    Public Function Commit() As Boolean
        Dim ret As Integer, f As Boolean
        Commit = SendWsqlExec("COMMIT", ret, 0, f)
    End Function

    Public Function Rollback() As Boolean
        Dim ret As Integer, f As Boolean
        Rollback = SendWsqlExec("ROLLBACK", ret, 0, f)
    End Function

    Public Function SQL_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim ret As Integer
        If Not SendWsqlExec("EXECUTE IMMEDIATE " & Check_SQLSyntax(xsql), ret, IgnoreRet, IgnoreRetDone) Then Exit Function
        If DoCommit And Not IgnoreRetDone Then
            If Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        SQL_ExecSqlStatement = True
    End Function

    ''' <summary>
    ''' jTableX, jTypeCheck, journal, uid and MandantNr name the journal row of the change; a
    ''' MandantNr below 0 writes none.
    ''' </summary>
    Private Function ExecJournaled(ByVal what As String, ByVal jTableX As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        If Not SQL_ExecSqlStatement(xsql, IgnoreRet, IgnoreRetDone, False) Then Exit Function
        If Not IgnoreRetDone Then
            If Not Write_Journal(what, Remove_QuadaLin(jTableX), journal, uid, MandantNr, False) Then Exit Function
            If DoCommit AndAlso Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        ExecJournaled = True
    End Function

    Public Function SQL_ExecInsertStatement(ByVal jTableX As String, ByVal jTypeCheck As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        SQL_ExecInsertStatement = ExecJournaled("I", jTableX, jTypeCheck, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function SQL_ExecUpdateStatement(ByVal jTableX As String, ByVal jTypeCheck As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        SQL_ExecUpdateStatement = ExecJournaled("U", jTableX, journal, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function SQL_ExecDeleteStatement(ByVal jTableX As String, ByVal jTypeCheck As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        SQL_ExecDeleteStatement = ExecJournaled("D", jTableX, journal, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function Write_Journal(ByVal SqlWhat1 As String, ByVal jTable As String, ByVal journal As String, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim s As String, f As Boolean
        If MandantNr < 0 Then Return True
        s = Left(CheckSql(jTable) & " : " & CheckSql(journal), 255)
        If USE_MSSQL Then
            s = "current_timestamp,'" & SqlWhat1 & "','" & s
        Else
            s = "null, now(*),'" & SqlWhat1 & "','" & s
        End If
        s = s & "','" & Replace(uid, "'", "''") & "'," & MandantNr
        Write_Journal = SQL_ExecSqlStatement(using1S("insert into quadalin.Journal values(#)", s), 0, f, DoCommit)
    End Function

    Public Function Get_User_DBAauth(ByVal Username As String, ByRef DbError As Boolean) As Boolean
        Dim xUser As String = Replace(Username, "'", "''")
        If USE_MSSQL Then
            Get_User_DBAauth = Get_Field("", using1S("IS_ROLEMEMBER('db_owner', '#')", xUser), "", DbError) = "1"
        ElseIf USE_FBSQL Then
            Get_User_DBAauth = Get_Field("quadalin.Users", "Zugriffsrechte", "where user_name='" & xUser & "'", DbError) = StringS("O", 60)
        Else
            Get_User_DBAauth = Get_Field("sys.sysuserperms", "dbaauth", "where user_name='" & xUser & "'", DbError) = "Y"
        End If
    End Function

End Module
