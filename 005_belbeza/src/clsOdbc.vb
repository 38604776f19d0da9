' Wraps one ODBC connection with helpers that count rows, read a single value, read a block of
' rows into a 1-based string grid, and run delete, insert, update or arbitrary statements.
' Failures are reported as text added to a caller-supplied DebugMsg instead of being thrown. The
' query and statement methods first rewrite date and schema tokens for the dialect chosen in
' ODBC_Init. They then call a private dispatcher, which either runs the matching ...X worker
' directly or, when ODBC_RunAsThread is set, hands the request to OdbcExecThread on a new thread
' through the shared OdbcThreadData record and waits for it. All commands share one lazily begun
' transaction that ODBC_Commit or ODBC_Rollback ends, and ODBC_Init must run before the first
' ODBC_OpenDatabase.
Imports System.Data.Odbc
Friend Class clsOdbc
    ''' <summary>
    ''' Worker threads are created as background threads, so a request still running does not keep
    ''' the process alive when the application exits.
    ''' </summary>
    Const IsBackground As Boolean = True

    ''' <summary>
    ''' The single connection used by every command; ODBC_Init creates it and CloseDatabaseX sets it
    ''' back to Nothing, so ODBC_Init has to run again before reopening.
    ''' </summary>
    Private OdbcCon As OdbcConnection
    ''' <summary>
    ''' Open transaction shared by all commands; AssignConnection begins it on first use and
    ''' ODBC_Commit, ODBC_Rollback or CloseDatabaseX set it back to Nothing, so the next command
    ''' starts a fresh one.
    ''' </summary>
    Private Transaction As OdbcTransaction = Nothing
    ''' <summary>
    ''' Serialises the bodies of OdbcExecThread so two worker threads never touch the connection or
    ''' OdbcThreadData at the same time.
    ''' </summary>
    Private OdbcExecLock As New Object
    ''' <summary>
    ''' Request and result record passed between a dispatcher and OdbcExecThread: exactly one
    ''' Is...Request flag selects the operation, the x... fields carry its inputs, and ok, recfound,
    ''' moredata, dest, DbError, IgnoreRetDone and DebugMsg carry its outputs back.
    ''' </summary>
    Private Structure OdbcThreadDataStruc
        Dim xtable As String
        Dim xfield As String
        Dim xwhere As String
        Dim xorder As String
        Dim DefaultValue As Integer
        Dim DbError As Boolean
        Dim DebugMsg As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim dest(,) As String
        Dim IgnoreRet As Integer
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim IsOpenRequest As Boolean
        Dim IsCloseRequest As Boolean
        Dim IsCountRequest As Boolean
        Dim IsFieldRequest As Boolean
        Dim IsSelectRequest As Boolean
        Dim xsql As String
        Dim IgnoreRetDone As Boolean
        Dim DoCommit As Boolean
        Dim IsDeleteRequest As Boolean
        Dim IsInsertRequest As Boolean
        Dim IsUpdateRequest As Boolean
        Dim IsSqlRequest As Boolean
        Dim ok As Boolean
        ''' <summary>
        ''' Clears every field and blanks dest over 0..maxrec by 0..maxcol; it relies on dest having
        ''' been dimensioned to exactly those bounds, which every dispatcher does with ReDim before
        ''' starting the worker.
        ''' </summary>
        Sub Dispose()
            xtable = ""
            xfield = ""
            xwhere = ""
            xorder = ""
            DefaultValue = 0
            DbError = False
            DebugMsg = ""
            For i = 0 To maxrec
                For x = 0 To maxcol
                    dest(i, x) = ""
                Next
            Next
            maxcol = 0
            maxrec = 0
            IgnoreRet = 0
            recfound = 0
            moredata = False
            IsOpenRequest = False
            IsCloseRequest = False
            IsCountRequest = False
            IsFieldRequest = False
            IsSelectRequest = False
            xsql = ""
            IgnoreRetDone = False
            DoCommit = False
            IsDeleteRequest = False
            IsInsertRequest = False
            IsUpdateRequest = False
            IsSqlRequest = False
            ok = False
        End Sub
    End Structure
    ''' <summary>
    ''' Holds the request currently being executed on a worker thread; dispatchers save it, replace
    ''' it with a new record and restore the saved copy afterwards, so a request started during
    ''' another one's wait loop does not destroy the outer request's data.
    ''' </summary>
    Private OdbcThreadData As New OdbcThreadDataStruc
    Private USE_MSSQL As Boolean
    Private USE_FBSQL As Boolean
    Private DO_DEBUGMODE As Boolean
    ''' <summary>
    ''' When False (the default) every call runs synchronously on the caller's thread; when True
    ''' each call runs on its own worker thread.
    ''' </summary>
    Private RunAsThread As Boolean = False
    ''' <summary>
    ''' Set by a dispatcher just before starting a worker and cleared by OdbcExecThread at the end
    ''' of its locked block; the dispatchers loop on it both before building a request and while
    ''' waiting for the result.
    ''' </summary>
    Private ThreadInProgress As Boolean
    ''' <summary>
    ''' Once set through CancelODBC, AssignConnection and most public entry points return False, 0
    ''' or an empty string without touching the database; ODBC_CloseDatabase does not check it.
    ''' </summary>
    Private CancelProgram As Boolean

    Property ODBC_RunAsThread() As Boolean
        Get
            Return RunAsThread
        End Get
        Set(ByVal RunThread As Boolean)
            RunAsThread = RunThread
        End Set
    End Property

    WriteOnly Property CancelODBC() As Boolean
        Set(ByVal complete As Boolean)
            CancelProgram = complete
        End Set
    End Property

    WriteOnly Property ODBC_SetDebugMode() As Boolean
        Set(ByVal dodebug As Boolean)
            DO_DEBUGMODE = dodebug
        End Set
    End Property

    ''' <summary>
    ''' Compares after trimming and lower-casing both sides, so " Abc" and "abc " are equal.
    ''' </summary>
    Private Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
    End Function

    Private Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    ''' <summary>
    ''' Converts with CInt; for an empty string, or any value CInt rejects, the result stays at its
    ''' default of 0. A rejected non-empty value also shows a message box when debug mode is on.
    ''' </summary>
    Private Function valI(ByVal v As String) As Integer
        On Error GoTo L1
        valI = CInt(v)
L0:
        Exit Function
L1:
        If v = "" Then Resume L0
        If DO_DEBUGMODE Then
            DoEvents(False)
            MsgBox(using1S("Overflow in function valI(#)", v), vbExclamation, "DEBUG")
        End If
        Resume L0
    End Function

    Private Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New String(c, count)
    End Function

    ''' <summary>
    ''' Produces a date/time literal for the chosen dialect. "" and "null" become the SQL keyword
    ''' null, and "now(*)" is passed through unchanged so Check_SQLSyntax can rewrite it later.
    ''' USE_MSSQL is tested before USE_FBSQL, so if both flags are set the convert(...,120) form
    ''' wins. The USE_FBSQL form keeps only the first 24 characters of the input, and with neither
    ''' flag the value goes to AddHk.
    ''' </summary>
    Public Function Convert_DateTime(ByVal xdt As String) As String
        If xdt = "" Or xdt = "null" Then
            Convert_DateTime = "null"
        ElseIf xdt = "now(*)" Then
            Convert_DateTime = "now(*)"
        ElseIf USE_MSSQL Then
            Convert_DateTime = using1S("convert(datetime,'#',120)", xdt)
        ElseIf USE_FBSQL Then
            Convert_DateTime = using1S("cast('#' as timestamp)", Mid$(xdt, 1, 24))
        Else
            Convert_DateTime = AddHk(xdt)
        End If
    End Function

    ''' <summary>
    ''' Applies dialect rewrites as plain case-insensitive text replacement over the whole
    ''' statement, including inside quoted literals. With neither flag set the text is returned
    ''' untouched.
    ''' </summary>
    Private Function Check_SQLSyntax(ByVal xsql As String) As String
        Dim xcheck As String
        Dim xfind As String

        'only do MS-SQL specific things
        If Not (USE_MSSQL Or USE_FBSQL) Then
            Check_SQLSyntax = xsql
            Exit Function
        End If

        xcheck = xsql

        'replace date(now(*)) with current_date (Firebird) resp. convert(varchar(10),current_timestamp,120 (MS-SQL)
        If InStr(1, xcheck, "date(now(*))", vbTextCompare) > 0 Then
            If USE_FBSQL Then
                xcheck = Replace(xcheck, "date(now(*))", "current_date", , , vbTextCompare)
            Else
                xcheck = Replace(xcheck, "date(now(*))", "convert(varchar(10),current_timestamp,120)", , , vbTextCompare)
            End If
        End If

        'replace now(*) with current_timestamp
        If InStr(1, xcheck, "now(*)", vbTextCompare) > 0 Then
            xcheck = Replace(xcheck, "now(*)", "current_timestamp", , , vbTextCompare)
        End If

        'for Firebird remove "quadalin."
        If USE_FBSQL Then
            ' For Firebird every occurrence of "quadalin." is removed, wherever it appears in the
            ' text.
            xfind = "quadalin."
            If InStr(1, xcheck, xfind, vbTextCompare) > 0 Then
                xcheck = Replace(xcheck, xfind, "", , , vbTextCompare)
            End If
        End If

        Check_SQLSyntax = xcheck
    End Function

    ''' <summary>
    ''' Worker-thread entry point. Under OdbcExecLock it runs the ...X method chosen by the first
    ''' request flag that is set; only one is set per request. Any exception is caught, and DebugMsg
    ''' gets a block of two 80-dash lines around the request's xsql in angle brackets and the
    ''' message, with DbError set to True. Because the record is freshly created per request, ok
    ''' stays False after an exception. Count and field callers are the only ones that copy DbError
    ''' back.
    ''' </summary>
    Private Sub OdbcExecThread()
        SyncLock OdbcExecLock
            With OdbcThreadData
                Try
                    If .IsOpenRequest Then
                        .ok = OpenDatabaseX(.xfield, .xwhere, .DebugMsg)
                    ElseIf .IsCloseRequest Then
                        .ok = CloseDatabaseX(.DebugMsg)
                    ElseIf .IsCountRequest Then
                        .recfound = Get_CountX(.xtable, .xwhere, .DefaultValue, .DbError, .DebugMsg, .xfield)
                    ElseIf .IsFieldRequest Then
                        .dest(1, 1) = Get_FieldX(.xtable, .xfield, .xwhere, .xorder, .DbError, .DebugMsg)
                    ElseIf .IsSelectRequest Then
                        .ok = ReadXRowsXFieldsX(.xtable, .xfield, .xwhere, .xorder, .maxcol, .maxrec, .dest, .IgnoreRet, .recfound, .moredata, .DebugMsg)
                    ElseIf .IsDeleteRequest Then
                        .ok = ExecDeleteStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .DebugMsg)
                    ElseIf .IsInsertRequest Then
                        .ok = ExecInsertStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .DebugMsg)
                    ElseIf .IsUpdateRequest Then
                        .ok = ExecUpdateStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .DebugMsg)
                    ElseIf .IsSqlRequest Then
                        .ok = ExecSqlStatementX(.xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .DebugMsg)
                    End If
                Catch ex As Exception
                    Dim s As String = StringS("-", 80)
                    .DebugMsg = AddByCrLf(.DebugMsg, s)
                    s = "<" & .xsql & ">"
                    .DebugMsg = AddByCrLf(.DebugMsg, s)
                    s = "Error: " & ex.Message
                    .DebugMsg = AddByCrLf(.DebugMsg, s)
                    s = StringS("-", 80)
                    .DebugMsg = AddByCrLf(.DebugMsg, s)
                    .DbError = True
                End Try
            End With
            ' Clearing this inside the lock, after all outputs are written, is what lets the
            ' waiting dispatcher read the results; if it were cleared earlier the caller could
            ' copy half-filled fields.
            ThreadInProgress = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates the connection only if none exists and records the dialect flags that
    ''' Convert_DateTime, Check_SQLSyntax and ODBC_ReadXRowsXFields consult.
    ''' </summary>
    Sub ODBC_Init(ByVal xUSE_MSSQL As Boolean, ByVal xUSE_FBSQL As Boolean)
        If OdbcCon Is Nothing Then OdbcCon = New OdbcConnection
        USE_MSSQL = xUSE_MSSQL
        USE_FBSQL = xUSE_FBSQL
    End Sub

    ''' <summary>
    ''' Prepares a command for the shared connection and transaction. On the first command after a
    ''' commit, rollback or close it begins a new transaction, so even plain reads run inside one.
    ''' It returns False only when cancellation is set.
    ''' </summary>
    Private Function AssignConnection(ByVal OdbcCmd As OdbcCommand) As Boolean
        If CancelProgram Then
            AssignConnection = False
            Exit Function
        End If
        OdbcCmd.Connection = OdbcCon
        If Transaction Is Nothing Then Transaction = OdbcCon.BeginTransaction
        OdbcCmd.Transaction = Transaction
        OdbcCmd.CommandType = Data.CommandType.Text
        AssignConnection = True
    End Function

    ''' <summary>
    ''' Turns one column value into text: DBNull gives "", DATE gives yyyy-MM-dd, and DATETIME and
    ''' TIMESTAMP give yyyy-MM-dd HH:mm:ss. The other listed types are cast straight to String.
    ''' Matching is on the upper-cased driver type name, so a type such as "NUMERIC" falls to the
    ''' Case Else branch.
    ''' </summary>
    Private Function ConvertType(ByVal fType As String, ByVal xfield As Object) As String
        If IsDBNull(xfield) Then
            ConvertType = ""
            Exit Function
        End If

        Select Case UCase(fType)
            Case "CHAR"
                ConvertType = CType(xfield, String)
            Case "DATE"
                Dim d As Date
                d = CType(xfield, Date)
                ConvertType = Format(d, "yyyy-MM-dd")
            Case "DATETIME"
                Dim d As Date
                d = CType(xfield, Date)
                ConvertType = Format(d, "yyyy-MM-dd HH:mm:ss")
            Case "INT"
                ConvertType = CType(xfield, String)
            Case "SMALLINT"
                ConvertType = CType(xfield, String)
            Case "TIMESTAMP"
                Dim d As Date
                d = CType(xfield, Date)
                ConvertType = Format(d, "yyyy-MM-dd HH:mm:ss")
            Case "VARCHAR"
                ConvertType = CType(xfield, String)
            Case Else
                'note: when selecting custom sql for counter values,
                '      type information may be lost... let's try at
                '      least to convert the value to string instead
                '      of causing an application error
                On Error Resume Next
                ' If this cast fails the error is skipped and the function returns its default of
                ' Nothing for that column.
                ConvertType = CType(xfield, String)
                On Error GoTo 0
        End Select
    End Function

    ''' <summary>
    ''' Extracts the five-character SQLSTATE from an ODBC error text and, through the ByRef
    ''' argument, rewrites that text into a shorter single-line message. Example: "ERROR [42S02]
    ''' [drv] Table not found" yields "42S02", and the message becomes "[drv] Table not found". An
    ''' empty message, a missing "[" or "]", or brackets not exactly six positions apart give "".
    ''' </summary>
    Private Function GetOdbcSQLState(ByRef OdbcErrMsg As String) As String
        Dim sqlstate As String
        Dim s1 As String
        Dim s2 As String
        Dim s As String
        Dim p1 As Integer
        Dim p2 As Integer
        Dim l As Integer

        If Trim(OdbcErrMsg) = "" Then
            GetOdbcSQLState = ""
            Exit Function
        End If

        'remove dupplicate CrCr
        OdbcErrMsg = Replace(OdbcErrMsg, vbCrLf, " ") & " "

        'remove dupplicate (prob. Firebird error messages)
        l = Len(OdbcErrMsg)
        ' Example: "abc abc" plus the added space is "abc abc " (length 8); both halves are "abc
        ' ", so only the first is kept.
        If l > 0 AndAlso l Mod 2 = 0 Then
            p1 = l \ 2
            s1 = Mid$(OdbcErrMsg, 1, p1)
            s2 = Mid$(OdbcErrMsg, p1 + 1, p1)
            If StrEqual(s1, s2) Then OdbcErrMsg = s1
        End If

        'get sql error class
        p1 = InStr(OdbcErrMsg, "[")
        If p1 = 0 Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        p2 = InStr(OdbcErrMsg, "]")
        If p2 = 0 Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        ' Only the first "[" and first "]" are examined; they must enclose exactly five
        ' characters, as in "[28000]" where "]" is six positions after "[".
        If p2 - p1 <> 6 Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        sqlstate = Mid$(OdbcErrMsg, p1 + 1, 5)

        'remove general odbc errors
        s = "ERROR"
        ' Strips the leading "ERROR" word and then the bracketed state itself, but only when each
        ' sits at the very start of the message.
        If InStr(OdbcErrMsg, s, vbTextCompare) = 1 Then
            s1 = Replace(OdbcErrMsg, s, "", 1, 1, vbTextCompare)
            OdbcErrMsg = Trim(s1)
        End If
        s = "[" & sqlstate & "]"
        If InStr(OdbcErrMsg, s, vbTextCompare) = 1 Then
            s1 = Replace(OdbcErrMsg, s, "", 1, 1, vbTextCompare)
            OdbcErrMsg = Trim(s1)
        End If

        'remove opendatabase odbc errors
        s = "[ODBC Firebird Driver]"
        ' Each known driver prefix is removed once (first occurrence only), wherever it appears.
        If InStr(OdbcErrMsg, s, vbTextCompare) > 0 Then
            s1 = Replace(OdbcErrMsg, s, "", 1, 1, vbTextCompare)
            OdbcErrMsg = Trim(s1)
        End If
        s = "[Microsoft][ODBC Driver Manager]"
        If InStr(OdbcErrMsg, s, vbTextCompare) > 0 Then
            s1 = Replace(OdbcErrMsg, s, "", 1, 1, vbTextCompare)
            OdbcErrMsg = Trim(s1)
        End If
        s = "[Sybase][ODBC Driver]"
        If InStr(OdbcErrMsg, s, vbTextCompare) > 0 Then
            s1 = Replace(OdbcErrMsg, s, "", 1, 1, vbTextCompare)
            OdbcErrMsg = Trim(s1)
        End If

        'replace cr/lf with " - "
        p1 = 1
        p2 = 1
        ' Turns each remaining bare line break into " - ". A CR immediately followed by LF is left
        ' in place, since Replace with start 1 and count 1 always acts on the first occurrence in
        ' the whole string. p1 is advanced past each handled LF so the next search starts beyond
        ' it.
        While True
            s = vbLf
            p1 = InStr(p1, OdbcErrMsg, s, vbTextCompare)
            If p1 = 0 Then Exit While
            s = vbCr
            p2 = InStr(p2, OdbcErrMsg, s, vbTextCompare)
            If p2 = 0 OrElse p2 > p1 Then
                s = vbLf
                s1 = Replace(OdbcErrMsg, s, " - ", 1, 1, vbTextCompare)
                OdbcErrMsg = Trim(s1)
                p1 = p1 + 3
            Else
                If p2 > 0 AndAlso p2 + 1 <> p1 Then
                    s = vbCr
                    s1 = Replace(OdbcErrMsg, s, " - ", 1, 1, vbTextCompare)
                    OdbcErrMsg = Trim(s1)
                End If
                p1 = p1 + 1
            End If
            p2 = p1
        End While

        GetOdbcSQLState = sqlstate
    End Function

    ''' <summary>
    ''' Builds the connection string by plain concatenation, e.g. uid "u", pwd "p", dsn "d" give
    ''' "UID=u;PWD=p;DSN=d", so none of the three values may contain ";". The threaded path passes
    ''' the connection string in xfield and the dsn in xwhere, and its xsql is only a label for
    ''' error output.
    ''' </summary>
    Function ODBC_OpenDatabase(ByVal uid As String, ByVal pwd As String, ByVal dsn As String, ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ODBC_OpenDatabase = False
            Exit Function
        End If

        Dim ConnectionString As String
        ConnectionString = "UID=" & uid & ";PWD=" & pwd & ";DSN=" & dsn
        If RunAsThread Then
            ' Waits for any request still running on a worker before the shared record is
            ' replaced.
            While ThreadInProgress
                DoEvents(False)
            End While
            ' OdbcThreadDataStruc is a Structure, so this saves a copy of the outer request's
            ' fields, which are restored after this request finishes.
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsOpenRequest = True
                .xtable = ""
                .xfield = ConnectionString
                .xwhere = dsn
                .xorder = ""
                .xsql = "OpenDatabase: " & dsn
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                DebugMsg = .DebugMsg
                ODBC_OpenDatabase = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ODBC_OpenDatabase = OpenDatabaseX(ConnectionString, dsn, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Opens the shared connection with a 10-second timeout. Only OdbcException is caught; on the
    ''' threaded path any other exception is caught by OdbcExecThread instead. SQLSTATE 28000 gets a
    ''' fixed login-rejected text; any other state gets a could-not-connect line naming the dsn,
    ''' followed by the cleaned driver message.
    ''' </summary>
    Private Function OpenDatabaseX(ByVal ConnectionString As String, ByVal dsn As String, ByRef DebugMsg As String) As Boolean
        Dim outmsg As String
        Dim errmsg As String
        Dim sqlstate As String
        Dim errcode As Integer
        OdbcCon.ConnectionString = ConnectionString
        OdbcCon.ConnectionTimeout = 10
        Try
            OdbcCon.Open()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            errcode = x.ErrorCode
            errmsg = x.Message
            sqlstate = GetOdbcSQLState(errmsg)
            If sqlstate = "28000" Then
                outmsg = "ODBC-Error: " & sqlstate & " - " & errmsg & vbCrLf & vbCrLf
                outmsg = outmsg & "Login wurde abgelehnt." & vbCrLf
                outmsg = outmsg & "Bitte Name und Kennwort überprüfen."
                DebugMsg = AddByCrLf(DebugMsg, outmsg)
            Else
                outmsg = using1S("Verbindung mit Datenbank: '#' konnte nicht aufgebaut werden.!", dsn)
                DebugMsg = AddByCrLf(DebugMsg, outmsg)
                outmsg = "ODBC-Error: " & sqlstate & " - " & errmsg
                DebugMsg = AddByCrLf(DebugMsg, outmsg)
            End If
            OpenDatabaseX = False
            Exit Function
        End Try
        OpenDatabaseX = True
    End Function

    ''' <summary>
    ''' Reads a single value through ODBC_Get_Field and converts it with valI, so no rows, NULL or
    ''' non-numeric text all come back as 0.
    ''' </summary>
    Function ODBC_Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean, ByRef DebugMsg As String) As Integer
        Dim v As String
        v = ODBC_Get_Field(xtable, xfield, xwhere, DbError, DebugMsg)
        ODBC_Get_Result = valI(v)
    End Function

    ''' <summary>
    ''' xwhere is appended verbatim after the table name and must therefore include its own "where"
    ''' keyword, e.g. "where a=1" gives "select count(*) from t where a=1". The table is rewritten
    ''' only for USE_FBSQL, where the schema prefix is dropped.
    ''' </summary>
    Function ODBC_Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, _
                            ByRef DbError As Boolean, ByRef DebugMsg As String) As Integer
        If USE_MSSQL Or USE_FBSQL Then
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then xtable = Check_SQLSyntax(xtable)
        End If
        ODBC_Get_Count = Get_Count(xtable, xwhere, DefaultValue, DbError, DebugMsg)
    End Function

    ''' <summary>
    ''' Dispatches a count either synchronously or through OdbcExecThread; the threaded xsql is
    ''' built only so error output can show the statement, while Get_CountX builds its own.
    ''' </summary>
    Private Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, _
                              ByRef DbError As Boolean, ByRef DebugMsg As String, Optional ByVal xfield As String = "*") As Integer
        If CancelProgram Then
            Get_Count = 0
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsCountRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = ""
                .xsql = "select count(" & xfield & ") from " & xtable
                If xwhere <> "" Then
                    .xsql = .xsql & " " & xwhere
                End If
                .DefaultValue = DefaultValue
                .DbError = DbError
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                Thread.Priority = Threading.ThreadPriority.AboveNormal
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                ' DbError and DebugMsg are copied back from the record because the worker received
                ' copies, not the caller's variables.
                DbError = .DbError
                DebugMsg = .DebugMsg
                Get_Count = .recfound
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            Get_Count = Get_CountX(xtable, xwhere, DefaultValue, DbError, DebugMsg, xfield)
        End If
    End Function

    ''' <summary>
    ''' Runs "select count(field) from table [where]" and returns MaxI(count, DefaultValue).
    ''' Example: a count of 0 with default 1 returns 1, and a count of 3 with default 1 returns 3.
    ''' On an ODBC error retval stays 0, so the result is the larger of 0 and the default, while
    ''' DbError is set and DebugMsg gets the SQL and the cleaned error.
    ''' </summary>
    Private Function Get_CountX(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, _
                              ByRef DbError As Boolean, ByRef DebugMsg As String, Optional ByVal xfield As String = "*") As Integer
        Dim outmsg As String
        Dim sqlstate As String
        Dim retval As Integer
        Dim cmd As New OdbcCommand

        If Not AssignConnection(cmd) Then
            Get_CountX = 0
            Exit Function
        End If

        Dim xsql As String
        xsql = "select count(" & xfield & ") from " & xtable
        If xwhere <> "" Then
            xsql = xsql & " " & xwhere
        End If

        cmd.CommandText = xsql
        Try
            cmd.Prepare()
            retval = cmd.ExecuteScalar()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

        cmd.Dispose()
        cmd = Nothing

        Get_CountX = MaxI(retval, DefaultValue)
    End Function

    ''' <summary>
    ''' Rewrites field, where and (for USE_FBSQL) table text for the dialect, then reads the first
    ''' column of the first row; the order argument passed on is always empty here.
    ''' </summary>
    Function ODBC_Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
                           ByRef DbError As Boolean, ByRef DebugMsg As String, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then xtable = Check_SQLSyntax(xtable)
        End If

        Dim xorder As String = ""       'not used here
        ODBC_Get_Field = Get_Field(xtable, xfield, xwhere, xorder, DbError, DebugMsg)
    End Function

    ''' <summary>
    ''' In threaded mode the record's dest is sized 2 by 2 and the worker stores its result in
    ''' dest(1, 1), which is read back as the return value.
    ''' </summary>
    Private Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, _
                              ByRef DbError As Boolean, ByRef DebugMsg As String) As String
        If CancelProgram Then
            Get_Field = ""
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsFieldRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = xorder
                .xsql = "select " & xfield & " from " & xtable
                If xwhere <> "" Then
                    .xsql = .xsql & " " & xwhere
                End If
                .DbError = DbError
                .DebugMsg = DebugMsg
                .maxrec = 1
                .maxcol = 1
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
                .dest(0, 1) = ""
                .dest(1, 0) = ""
                .dest(1, 1) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                Thread.Priority = Threading.ThreadPriority.AboveNormal
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                DbError = .DbError
                DebugMsg = .DebugMsg
                Get_Field = .dest(1, 1)
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            Get_Field = Get_FieldX(xtable, xfield, xwhere, xorder, DbError, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Builds "select field from table [where] [order]", reads only the first row, converts every
    ''' column with ConvertType and returns column 0 alone. An empty result set, a failed cancel
    ''' check or an ODBC error give "", with the error also added to DebugMsg and DbError set.
    ''' </summary>
    Private Function Get_FieldX(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, _
                              ByRef DbError As Boolean, ByRef DebugMsg As String) As String
        Dim outmsg As String
        Dim sqlstate As String
        Dim retval() As String = {""}
        Dim cmd As New OdbcCommand
        Dim reader As OdbcDataReader

        If Not AssignConnection(cmd) Then
            Get_FieldX = ""
            Exit Function
        End If

        Dim xsql As String
        xsql = "select " & xfield & " from " & xtable
        If xwhere <> "" Then xsql = xsql & " " & xwhere
        If xorder <> "" Then xsql = xsql & " " & xorder
        cmd.CommandText = xsql
        Try
            cmd.Prepare()

            'This should return a single row...
            reader = cmd.ExecuteReader
            If Not reader.HasRows Then
                reader.Close()
                GoTo exitpoint
            End If
            ' Sized from FieldCount so that GetValues fills one slot per selected column.
            Dim dt(reader.FieldCount - 1) As Object
            If reader.Read Then
                Dim fCount As Integer = reader.FieldCount - 1
                Dim fType(fCount) As String
                Dim fName(fCount) As String
                ReDim retval(fCount)

                Dim i As Integer
                For i = 0 To fCount
                    fType(i) = UCase(reader.GetDataTypeName(i))
                    fName(i) = reader.GetName(i)
                Next i
                fName = Nothing

                Dim xval As String
                reader.GetValues(dt)
                For i = 0 To fCount
                    xval = ConvertType(fType(i), dt(i))
                    retval(i) = xval
                Next i
            End If
            reader.Close()

        Catch odbcEx As OdbcException
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try
exitpoint:
        reader = Nothing

        cmd.Dispose()
        cmd = Nothing

        Get_FieldX = retval(0)
    End Function

    ''' <summary>
    ''' Static Entered rejects a second call while an earlier one is still inside, which can happen
    ''' through the DoEvents wait loop in threaded mode. The rejected call adds a notice to DebugMsg
    ''' and returns False. Finally resets the flag even when the read throws, so one failure cannot
    ''' block later reads.
    ''' </summary>
    Function ODBC_ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, _
                                  ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest(,) As String, ByVal IgnoreRet As Integer, _
                                  ByRef recfound As Integer, ByRef moredata As Boolean, ByRef DebugMsg As String, _
                                  Optional ByVal lfdNr As Integer = 0, Optional ByVal SqlMaxRows As Integer = 0) As Boolean
        Static Entered As Boolean
        Dim xsql As String

        If Entered Then
            Dim m As String = "<Can't execute read(X)>" & vbCrLf & _
                              "<last reading from database still in progress>"
            DebugMsg = AddByCrLf(DebugMsg, m)
            Exit Function
        End If

        Entered = True
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then xtable = Check_SQLSyntax(xtable)
        End If

        xsql = "prepare S1 from select "
        ' With SqlMaxRows, the row limit is folded into xfield, so ReadXRowsXFieldsX emits it.
        ' Example without USE_FBSQL: SqlMaxRows 50, xfield "a,b" and no order give "select top 50
        ' a,b from t order by a,b". The default order is taken from xfield before the prefix is
        ' added.
        If SqlMaxRows > 0 Then
            If USE_FBSQL Then
                xsql = xsql & "first " & SqlMaxRows & " " & xfield
                xfield = "first " & SqlMaxRows & " " & xfield
            Else
                xsql = xsql & "top " & SqlMaxRows & " " & xfield
                If xorder = "" Then xorder = "order by " & xfield
                xfield = "top " & SqlMaxRows & " " & xfield
            End If
        Else
            xsql = xsql & xfield
        End If
        If xtable <> "" Then xsql = xsql & " from " & xtable
        If xwhere <> "" Then xsql = xsql & " " & xwhere
        If xorder <> "" Then xsql = xsql & " " & xorder

        Try
            If ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet, recfound, moredata, DebugMsg) Then
                ODBC_ReadXRowsXFields = True
            End If
        Finally
            Entered = False
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a grid read; in threaded mode the worker fills the record's own dest array, which
    ''' is copied into the caller's dest afterwards.
    ''' </summary>
    Private Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
                                     ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, _
                                     ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ReadXRowsXFields = False
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsSelectRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = xorder
                .xsql = "select " & xfield & " from " & xtable
                If xwhere <> "" Then
                    .xsql = .xsql & " " & xwhere
                End If
                .maxcol = maxcol
                .maxrec = maxrec
                .IgnoreRet = IgnoreRet
                .DebugMsg = DebugMsg
                ReDim .dest(maxrec, maxcol)
                Dim i As Integer, x As Integer
                For i = 0 To maxrec
                    For x = 0 To maxcol
                        dest(i, x) = ""
                    Next
                Next

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                Thread.Priority = Threading.ThreadPriority.AboveNormal
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                ' Copies the worker's grid element by element into the caller's array; both are
                ' laid out over 0..maxrec by 0..maxcol.
                Array.Copy(.dest, dest, .dest.Length)
                recfound = .recfound
                moredata = .moredata
                DebugMsg = .DebugMsg
                ReadXRowsXFields = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ReadXRowsXFields = ReadXRowsXFieldsX(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet, recfound, moredata, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Reads up to maxrec rows and maxcol columns into dest with 1-based indexes; row 0, column 0
    ''' and unread cells are left as "". Both limits must be at least 1, otherwise error 5 is
    ''' raised. The caller's dest must already have at least those bounds. It returns True for an
    ''' empty result and False on an ODBC error or cancellation.
    ''' </summary>
    Private Function ReadXRowsXFieldsX(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
                                      ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, _
                                      ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, ByRef DebugMsg As String) As Boolean
        Dim outmsg As String
        Dim sqlstate As String
        Dim DbError As Boolean
        Dim ErrCode As Integer
        If maxrec < 1 OrElse maxcol < 1 Then
            Err.Raise(5)  'invalid procedure call or argument
            Exit Function
        End If

        'fill dest with empty values
        Dim i As Integer
        Dim x As Integer
        For i = 0 To maxrec
            For x = 0 To maxcol
                dest(i, x) = ""
            Next
        Next
        recfound = 0
        moredata = False

        Dim cmd As New OdbcCommand
        If Not AssignConnection(cmd) Then
            ReadXRowsXFieldsX = False
            Exit Function
        End If

        Dim xsql As String
        xsql = "select " & xfield & " from " & xtable
        If xwhere <> "" Then xsql = xsql & " " & xwhere
        If xorder <> "" Then xsql = xsql & " " & xorder
        cmd.CommandText = xsql

        Dim reader As OdbcDataReader = Nothing
        Try
            cmd.Prepare()
            reader = cmd.ExecuteReader
            If Not reader.HasRows Then
                reader.Close()
                GoTo exitpoint
            End If
            Dim dt(reader.FieldCount - 1) As Object
            Dim fType() As String = {""}
            Dim fName() As String = {""}
            Dim xval As String
            Dim fCount As Integer
            i = -1
            ' Example with maxrec 2 and three result rows: the first two reads fill rows 1 and 2.
            ' The third read makes i equal maxrec, so i drops back to 1, moredata becomes True and
            ' recfound ends as 2. moredata is set only when a surplus row was actually read.
            While (reader.Read)
                i = i + 1
                If i = maxrec Then
                    i = i - 1
                    moredata = True
                    Exit While
                End If

                ' Column types are fetched once, from the first row, and reused for every later
                ' row.
                If i = 0 Then
                    fCount = reader.FieldCount - 1
                    ReDim fType(fCount)
                    ReDim fName(fCount)
                    For x = 0 To fCount
                        fType(x) = UCase(reader.GetDataTypeName(x))
                        fName(x) = reader.GetName(x)
                    Next
                    fName = Nothing
                End If

                reader.GetValues(dt)
                For x = 0 To fCount
                    xval = ConvertType(fType(x), dt(x))
                    ' Extra result columns beyond maxcol are dropped; column x of the result goes
                    ' to dest column x + 1.
                    If x >= maxcol Then Exit For
                    dest(i + 1, x + 1) = xval
                Next
            End While
            reader.Close()
            recfound = i + 1
        Catch odbcEx As OdbcException
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            Dim oex As OdbcException = odbcEx
            ErrCode = oex.ErrorCode
            outmsg = oex.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

exitpoint:
        cmd.Dispose()
        cmd = Nothing
        If DbError Then Exit Function
        ReadXRowsXFieldsX = True
    End Function

    ''' <summary>
    ''' Rewrites the whole statement for the dialect, then executes it. xtable is only a label,
    ''' because with IgnoreRet equal to CHECK_ROWNOTFOUND the table and filter are re-parsed from
    ''' the statement.
    ''' </summary>
    Function ODBC_ExecDeleteStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecDeleteStatement = ExecDeleteStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' In threaded mode the worker's IgnoreRetDone starts False in the new record, so the caller's
    ''' value is overwritten with False unless the row check skips the statement.
    ''' </summary>
    Private Function ExecDeleteStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ExecDeleteStatement = False
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsDeleteRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                IgnoreRetDone = .IgnoreRetDone
                DebugMsg = .DebugMsg
                ExecDeleteStatement = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ExecDeleteStatement = ExecDeleteStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' With IgnoreRet equal to CHECK_ROWNOTFOUND, the statement is first checked for matching rows.
    ''' If none exist it is skipped, IgnoreRetDone becomes True and the result is True. Otherwise
    ''' the statement runs inside the shared transaction: on error everything since the transaction
    ''' began is rolled back, and on success it is committed only when DoCommit is set.
    ''' </summary>
    Private Function ExecDeleteStatementX(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                      ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                      ByRef DebugMsg As String) As Boolean
        Dim DbError As Boolean
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            Dim c As String
            Dim xwhere As String = ""
            xtable = ""
            Dim ListCount As Integer
            ' Parsing starts at character 13, just past a 12-character prefix such as "delete from
            ' ". Example: "delete from orders where id=1" gives table "orders" and filter "where
            ' id=1". A statement with no space after the table gives an empty filter.
            For ListCount = 13 To Len(xsql)
                c = Mid$(xsql, ListCount, 1)
                If c = " " Then
                    xwhere = Mid$(xsql, ListCount + 1)
                    Exit For
                End If
                xtable = xtable & c
            Next
            ListCount = Get_CountX(xtable, xwhere, 0, DbError, DebugMsg)
            ' A failed count returns False without running the delete and without a rollback.
            If DbError Then Exit Function
            If ListCount = 0 Then
                IgnoreRetDone = True
                ExecDeleteStatementX = True
                Exit Function
            End If
            IgnoreRet = 100
        End If

        Dim outmsg As String
        Dim sqlstate As String
        Dim cmd As New OdbcCommand
        If Not AssignConnection(cmd) Then
            ExecDeleteStatementX = False
            Exit Function
        End If

        cmd.CommandText = xsql
        Try
            cmd.Prepare()
            cmd.ExecuteNonQuery()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

        ' A rollback here discards every uncommitted statement in the shared transaction, not just
        ' this one.
        If DbError Then
            ODBC_Rollback(DebugMsg)
            GoTo exitpoint
        End If
        ' Leaving DoCommit False keeps the transaction open, so several statements can be grouped
        ' and committed later with one ODBC_Commit.
        If DoCommit Then
            ODBC_Commit(DebugMsg)
        End If

exitpoint:
        cmd.Dispose()
        cmd = Nothing
        If DbError Then Exit Function
        ExecDeleteStatementX = True
    End Function

    ''' <summary>
    ''' Rewrites the statement for the dialect, then executes it; inserts have no row check, so
    ''' IgnoreRet is never acted on and IgnoreRetDone is never set by the insert worker.
    ''' </summary>
    Function ODBC_ExecInsertStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecInsertStatement = ExecInsertStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    Private Function ExecInsertStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ExecInsertStatement = False
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsInsertRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                IgnoreRetDone = .IgnoreRetDone
                DebugMsg = .DebugMsg
                ExecInsertStatement = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ExecInsertStatement = ExecInsertStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Executes the insert in the shared transaction: on error the transaction is rolled back and
    ''' False returned, and on success it is committed only when DoCommit is set.
    ''' </summary>
    Private Function ExecInsertStatementX(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                      ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                      ByRef DebugMsg As String) As Boolean
        Dim outmsg As String
        Dim sqlstate As String
        Dim cmd As New OdbcCommand
        If Not AssignConnection(cmd) Then
            ExecInsertStatementX = False
            Exit Function
        End If

        cmd.CommandText = xsql
        Dim DbError As Boolean
        Try
            cmd.Prepare()
            cmd.ExecuteNonQuery()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

        If DbError Then
            ODBC_Rollback(DebugMsg)
            GoTo exitpoint
        End If
        If DoCommit Then
            ODBC_Commit(DebugMsg)
        End If

exitpoint:
        cmd.Dispose()
        cmd = Nothing
        If DbError Then Exit Function
        ExecInsertStatementX = True
    End Function

    ''' <summary>
    ''' Rewrites the statement for the dialect, then executes it with the optional no-matching-rows
    ''' check done by ExecUpdateStatementX.
    ''' </summary>
    Function ODBC_ExecUpdateStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecUpdateStatement = ExecUpdateStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    Private Function ExecUpdateStatement(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                     ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                     ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ExecUpdateStatement = False
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsUpdateRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                IgnoreRetDone = .IgnoreRetDone
                DebugMsg = .DebugMsg
                ExecUpdateStatement = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ExecUpdateStatement = ExecUpdateStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' With IgnoreRet equal to CHECK_ROWNOTFOUND, the table name and the where clause are parsed
    ''' out of the statement and counted first. No matching rows means the update is skipped,
    ''' IgnoreRetDone becomes True and the result is True.
    ''' </summary>
    Private Function ExecUpdateStatementX(ByVal xtable As String, ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                      ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                      ByRef DebugMsg As String) As Boolean
        Dim DbError As Boolean
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            Dim c As String
            Dim xwhere As String = ""
            xtable = ""
            Dim ListCount As Integer
            ' Parsing starts at character 8, just past the 7-character prefix "update ". Example:
            ' "update orders set x=1 where id=2" reads "orders", then finds " where " after it and
            ' takes "where id=2" as the filter. Without a " where " the filter stays empty and
            ' every row is counted.
            For ListCount = 8 To Len(xsql)
                c = Mid$(xsql, ListCount, 1)
                If c = " " Then
                    c = LCase$(xsql)
                    Dim p As Integer
                    p = InStr(ListCount, c, " where ", vbTextCompare)
                    If p <= ListCount Then Exit For
                    xwhere = Mid$(xsql, p + 1)
                    Exit For
                End If
                xtable = xtable & c
            Next
            ListCount = Get_CountX(xtable, xwhere, 0, DbError, DebugMsg)
            If DbError Then Exit Function
            If ListCount = 0 Then
                IgnoreRetDone = True
                ExecUpdateStatementX = True
                Exit Function
            End If
            IgnoreRet = 100
        End If

        Dim outmsg As String
        Dim sqlstate As String
        Dim cmd As New OdbcCommand
        If Not AssignConnection(cmd) Then
            ExecUpdateStatementX = False
            Exit Function
        End If

        cmd.CommandText = xsql
        Try
            cmd.Prepare()
            cmd.ExecuteNonQuery()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

        If DbError Then
            ODBC_Rollback(DebugMsg)
            GoTo exitpoint
        End If
        If DoCommit Then
            ODBC_Commit(DebugMsg)
        End If

exitpoint:
        cmd.Dispose()
        cmd = Nothing
        If DbError Then Exit Function
        ExecUpdateStatementX = True
    End Function

    ''' <summary>
    ''' Rewrites any statement for the dialect and executes it without a row check; IgnoreRet is
    ''' carried along but not used by the worker.
    ''' </summary>
    Function ODBC_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                    ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                    ByRef DebugMsg As String) As Boolean
        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecSqlStatement = ExecSqlStatement(xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    Private Function ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                    ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                    ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ExecSqlStatement = False
            Exit Function
        End If
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsSqlRequest = True
                .xtable = ""
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                IgnoreRetDone = .IgnoreRetDone
                DebugMsg = .DebugMsg
                ExecSqlStatement = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ExecSqlStatement = ExecSqlStatementX(xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Same execute, rollback-on-error and optional-commit sequence as the insert worker, for
    ''' arbitrary statement text.
    ''' </summary>
    Private Function ExecSqlStatementX(ByVal xsql As String, ByVal IgnoreRet As Integer, _
                                    ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean, _
                                    ByRef DebugMsg As String) As Boolean
        Dim outmsg As String
        Dim sqlstate As String
        Dim cmd As New OdbcCommand
        If Not AssignConnection(cmd) Then
            ExecSqlStatementX = False
            Exit Function
        End If

        cmd.CommandText = xsql
        Dim DbError As Boolean
        Try
            cmd.Prepare()
            cmd.ExecuteNonQuery()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            DebugMsg = AddByCrLf(DebugMsg, xsql)
            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            DbError = True
        End Try

        If DbError Then
            ODBC_Rollback(DebugMsg)
            GoTo exitpoint
        End If
        If DoCommit Then
            ODBC_Commit(DebugMsg)
        End If

exitpoint:
        cmd.Dispose()
        cmd = Nothing
        If DbError Then Exit Function
        ExecSqlStatementX = True
    End Function

    ''' <summary>
    ''' Closes the connection either directly or through a worker. It has no cancellation check, so
    ''' it still closes after CancelODBC has been set.
    ''' </summary>
    Function ODBC_CloseDatabase(ByVal dsn As String, ByRef DebugMsg As String) As Boolean
        If RunAsThread Then
            While ThreadInProgress
                DoEvents(False)
            End While
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = New OdbcThreadDataStruc
            With OdbcThreadData
                .IsCloseRequest = True
                .xtable = ""
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = "CloseDatabase: " & dsn
                .DebugMsg = DebugMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""

                'execute safely in a separated thread
                Dim Thread As New Threading.Thread(AddressOf OdbcExecThread)
                Thread.IsBackground = IsBackground
                ThreadInProgress = True
                Thread.Start()
                While ThreadInProgress
                    DoEvents(False)
                End While
                DebugMsg = .DebugMsg
                ODBC_CloseDatabase = .ok
            End With
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
        Else
            ODBC_CloseDatabase = CloseDatabaseX(DebugMsg)
        End If
    End Function

    ''' <summary>
    ''' Closes and then drops the connection and the transaction without committing or rolling back;
    ''' afterwards ODBC_Init is needed before the connection can be reopened. A connection that is
    ''' already Nothing counts as success.
    ''' </summary>
    Private Function CloseDatabaseX(ByRef DebugMsg As String) As Boolean
        Dim outmsg, sqlstate As String
        Dim r As Boolean = True
        If OdbcCon Is Nothing Then
            CloseDatabaseX = True
            Exit Function
        End If
        Try
            OdbcCon.Close()
        Catch odbcEx As OdbcException
            Dim x As OdbcException = odbcEx
            Dim errcode As Integer = x.ErrorCode
            outmsg = x.Message
            sqlstate = GetOdbcSQLState(outmsg)

            outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
            DebugMsg = AddByCrLf(DebugMsg, outmsg)
            OdbcCon = Nothing
            r = False
        End Try
        OdbcCon = Nothing
        Transaction = Nothing

        CloseDatabaseX = r
    End Function

    ''' <summary>
    ''' Commits the shared transaction if one exists; with none it returns True. A transaction whose
    ''' Connection is already Nothing is disposed without a commit. The transaction is disposed and
    ''' cleared even when the commit fails, so the next command begins a new one.
    ''' </summary>
    Function ODBC_Commit(ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ODBC_Commit = False
            Exit Function
        End If
        Dim outmsg, sqlstate As String
        Dim r As Boolean = True
        If Transaction Is Nothing Then
            ODBC_Commit = r
            Exit Function
        End If
        If Not Transaction.Connection Is Nothing Then
            Try
                Transaction.Commit()
            Catch odbcEx As OdbcException
                Dim x As OdbcException = odbcEx
                Dim errcode As Integer = x.ErrorCode
                outmsg = x.Message
                sqlstate = GetOdbcSQLState(outmsg)

                DebugMsg = AddByCrLf(DebugMsg, "Commit")
                outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
                DebugMsg = AddByCrLf(DebugMsg, outmsg)
                r = False
            End Try
        End If
        Transaction.Dispose()
        Transaction = Nothing
        ODBC_Commit = r
    End Function

    ''' <summary>
    ''' Rolls back everything done in the shared transaction since it began; with none it returns
    ''' True. As with commit, the transaction is always disposed and cleared afterwards, even when
    ''' the rollback fails, and the next command starts fresh.
    ''' </summary>
    Function ODBC_Rollback(ByRef DebugMsg As String) As Boolean
        If CancelProgram Then
            ODBC_Rollback = False
            Exit Function
        End If
        Dim outmsg, sqlstate As String
        Dim r As Boolean = True
        If Transaction Is Nothing Then
            ODBC_Rollback = r
            Exit Function
        End If
        If Not Transaction.Connection Is Nothing Then
            Try
                Transaction.Rollback()
            Catch odbcEx As OdbcException
                Dim x As OdbcException = odbcEx
                Dim errcode As Integer = x.ErrorCode
                outmsg = x.Message
                sqlstate = GetOdbcSQLState(outmsg)

                DebugMsg = AddByCrLf(DebugMsg, "Rollback")
                outmsg = "ODBC-Error: " & sqlstate & " - " & outmsg
                DebugMsg = AddByCrLf(DebugMsg, outmsg)
                r = False
            End Try
        End If
        Transaction.Dispose()
        Transaction = Nothing
        ODBC_Rollback = r
    End Function
End Class
