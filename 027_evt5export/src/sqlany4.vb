' Wraps a native SQL call-table DLL so callers can connect, run statements, commit or roll back,
' and read result rows as string arrays. Every statement goes through SendWsqlExec. It logs the
' statement, runs it and, on failure, stores the DLL's last-error text in sqlerror, which the
' public methods then raise through RaiseError. Reads always use the statement name STM1 and the
' cursor name CUR1. ReadXRowsXColumns prepares, declares and opens them, pulls each row through
' FetchSqlDb, then closes and drops them. FetchBufferSize and WriteDebug are per-instance settings
' that shape every fetch and every log write.
Imports Microsoft.VisualBasic.Compatibility

Public Class sqlany4


    ' IMPORT- Programmbereich ***************************************************
    '
    'library "wsqlcalt.dll"
    'function wsqlexec(cmd as string) as long
    'function wsqlgetfield(cur as string, index as long, ind as integer, _
    '    buf as string, buflen as long) as long
    'function wsqllasterror(buf as string, buflen as long) as long

    '  wsqlcalt.dll ist die Calling-Table-DLL, welche den Aufruf von WSQL3250.DLL
    '  ermoeglicht. Das DLL deshalb hier im Pfad unter $path die gewuenschte Version
    '  der WSQL3250.DLL ablegen.
    '
    '*** Namespace nach Microsoft(R) Visual C++ *********************************
    '*
    '* wsqlexec:
    '*
    '*   Parameter:
    '*     char *cmd //
    '*   Result: WSQL_RET_CODE
    '*           WSQL_NO_ERROR, WSQL_ERROR, WSQL_WARNING, WSQL_EOF, WSQL_HELP_REQ
    '*           WSQL_USER_FORCES, WSQL_DB_PROCESS, WSQL_DB_SERVER, WSQL_NOT_INITED
    '*
    '* wsqlgetfield:
    '*
    '*   Parameter:
    '*     char *cur       //
    '*     int index       //
    '*     short *ind      //
    '*     char *buf       //
    '*     long buflen     //
    '*   Result: WSQL_RET_CODE
    '*           WSQL_NO_ERROR, WSQL_ERROR, WSQL_WARNING, WSQL_EOF, WSQL_HELP_REQ
    '*           WSQL_USER_FORCES, WSQL_DB_PROCESS, WSQL_DB_SERVER, WSQL_NOT_INITED
    '*
    '* wsqllasterror:
    '*
    '*   Parameter:
    '*     char *buf  //
    '*     long buflen //
    '*   Result: WSQL_RET_CODE
    '*           WSQL_NO_ERROR, WSQL_ERROR, WSQL_WARNING, WSQL_EOF, WSQL_HELP_REQ
    '*           WSQL_USER_FORCES, WSQL_DB_PROCESS, WSQL_DB_SERVER, WSQL_NOT_INITED
    '*
    '****************************************************************************

    Public Declare Function wsqlexec Lib "wsqlcalt.dll" (ByVal cmd As String) As Integer
    ''' <summary>
    ''' Callers pass buf already filled with Chr(0) characters, longer than BufLen, and then read it
    ''' up to its first Chr(0) through r0.
    ''' </summary>
    Public Declare Function wsqlgetfield Lib "wsqlcalt.dll" _
            (ByVal cur As String, ByVal Index As Integer, ByRef ind As Short, ByVal buf As String, ByVal BufLen As Integer) As Integer
    Public Declare Function wsqllasterror Lib "wsqlcalt.dll" (ByVal buf As String, ByVal BufLen As Integer) As Integer


    ' Wsql-Kommandos
    Const WSQL_1 As Integer = 1 'WSQL_PREVIOUS_ERROR/WSQL_RESTART
    ''' <summary>
    ''' PREPARE, DECLARE, OPEN, CLOSE and DROP in ReadXRowsXColumns and ColumnCount all use these
    ''' fixed names, so every read reuses the same statement and cursor.
    ''' </summary>
    Const WSQL_C1 = "CUR1"
    Const WSQL_C1_DECL = "DECLARE CUR1 CURSOR FOR STM1"
    Const WSQL_C1_OPEN = "OPEN CUR1"
    Const WSQL_C1_CLOSE = "CLOSE CUR1"
    Const WSQL_C1_DROP = "DROP STATEMENT STM1"

    ''' <summary>
    ''' MAX_FETCHSIZE is the upper bound accepted by the FetchBufferSize setter. DEF_FETCHSIZE is
    ''' the initial fetch size and also the buffer length offered to wsqllasterror in SendWsqlExec.
    ''' </summary>
    Const MAX_FETCHSIZE As Integer = 8192
    Const DEF_FETCHSIZE As Integer = 512
    Const LOGFILE = "sqlany4.log"

    ''' <summary>
    ''' These are compared against the DLL's return codes. 100 ends a fetch loop as "no more rows",
    ''' 101 marks a truncated field, and the others can be passed as IgnoreRet so that a matching
    ''' code counts as success.
    ''' </summary>
    Const IGNORE_NOTHING As Integer = 0
    Const ROW_NOTFOUND As Integer = 100
    Const IGNORE_ROWNOTFOUND As Integer = 100
    Const VALUE_TRUNCATED As Integer = 101
    Const IGNORE_HASGRANT_PERMISSION = -120
    Const IGNORE_NO_PERMISSION = -121
    Const IGNORE_NOTENOUGH_VALUES As Integer = -188
    Const IGNORE_PRIMARYKEY_ERROR = -193
    Const IGNORE_UNIQUE_ERROR = -196

    ''' <summary>
    ''' Serialises WriteLogFile calls made on this instance.
    ''' </summary>
    Private LogFileLock As New Object
    ''' <summary>
    ''' Holds the text of the last failure. SendWsqlExec and FetchSqlDb set it, and the public
    ''' methods read it when they raise.
    ''' </summary>
    Private sqlerror As String
    Private MaxAnlagenNr As Integer

    Private xFetchBufferSize As Integer
    Private xWriteDebug As Boolean

    ''' <summary>
    ''' Switching logging on deletes any existing log file, so each debug session starts with an
    ''' empty log. Switching it off leaves the file in place.
    ''' </summary>
    Public Property WriteDebug() As Boolean
        Get
            WriteDebug = xWriteDebug
        End Get
        Set(ByVal Value As Boolean)
            xWriteDebug = Value
            If xWriteDebug Then System.IO.File.Delete(LOGFILE)
        End Set
    End Property
    Private Sub WriteLogFile(ByVal s As String)
        SyncLock LogFileLock
            WriteLogFileX(LOGFILE, s)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Appends one timestamped line. Any error jumps to XErr, which resumes at XEnd and closes the
    ''' handle if it is still open, so a logging failure never reaches the caller.
    ''' </summary>
    Private Sub WriteLogFileX(ByVal f As String, ByVal s As String)
        On Error GoTo XErr

        Dim i As Integer = FreeFile()
        FileOpen(i, f, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        Print(i, Now.ToString & ": ")
        PrintLine(i, s)
        FileClose(i)

        ' Clearing i marks the handle as already closed, so the cleanup block below skips it.
        i = 0
XEnd:
        If i > 0 Then
            On Error Resume Next
            FileClose(i)
            On Error GoTo 0
        End If
        Exit Sub
XErr:
        Resume XEnd
    End Sub

    Private Sub Initialize_Class()
        xFetchBufferSize = DEF_FETCHSIZE
        xWriteDebug = False
    End Sub
    ''' <summary>
    ''' Every wrapper error uses the same number, vbObjectError + 10000. The SQL code travels as
    ''' text in Source and the message in Description.
    ''' </summary>
    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
        Err.Raise(vbObjectError + 10000, CStr(eNumber), eDesc)
    End Sub

    Public Sub New()
        Initialize_Class()
    End Sub
    ''' <summary>
    ''' Accepts 64 to 8192. An out-of-range value raises vbObjectError + 380 and keeps the old size.
    ''' </summary>
    Public Property FetchBufferSize() As Integer
        Get
            FetchBufferSize = xFetchBufferSize
        End Get
        Set(ByVal Value As Integer)
            If Value < 64 Or Value > MAX_FETCHSIZE Then
                Err.Raise(vbObjectError + 380, CStr(380), "Invalid property value")
            Else
                xFetchBufferSize = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Cuts a native buffer at its first Chr(0). For example, "ab" &amp; Chr(0) &amp; "cd" gives
    ''' "ab", a leading Chr(0) gives "", and a string without Chr(0) is returned whole.
    ''' </summary>
    Private Function r0(ByVal r00 As String) As String
        Dim i As Integer = InStr(1, r00, Chr(0), CompareMethod.Text)

        Select Case i
            Case 0
                r0 = r00
            Case 1
                r0 = ""
            Case Else
                r0 = Left(r00, i - 1)
        End Select
    End Function
    ''' <summary>
    ''' Returns True when wsqlexec returns 0, or when it returns exactly IgnoreRet, in which case
    ''' IgnoreRetDone is also set. Otherwise ret is overwritten with the result of wsqllasterror,
    ''' sqlerror becomes "SQL Error &lt;code&gt; : &lt;text&gt;", and the function keeps its default
    ''' of False.
    ''' </summary>
    Private Function SendWsqlExec(ByVal wsql As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        ' The fixed buffer holds 514 characters, but only DEF_FETCHSIZE (512) of them are offered
        ' to the DLL for the error text.
        Dim b As New VB6.FixedLengthString(514)

        IgnoreRetDone = False
        If xWriteDebug Then
            ' Everything after " identified by " is masked, so the password that Connect embeds
            ' never reaches the log.
            Dim p As Integer = InStr(1, wsql, " identified by ", CompareMethod.Text)
            If p > 0 Then WriteLogFile(Left(wsql, p - 1) & " identified by ***") Else WriteLogFile(wsql)
        End If
        ret = wsqlexec(wsql)
        ' Any nonzero code is a failure unless it equals IgnoreRet. With IGNORE_NOTHING (0), no
        ' failure can be ignored.
        If ret Then
            If ret = IgnoreRet Then
                IgnoreRetDone = True
                SendWsqlExec = True
            Else
                ret = wsqllasterror(b.Value, DEF_FETCHSIZE)
                sqlerror = "SQL Error " & ret & " : " & r0(b.Value)
                If xWriteDebug Then WriteLogFile(sqlerror)
            End If
        Else
            SendWsqlExec = True
        End If
    End Function

    ''' <summary>
    ''' Opens the database under the connection name xCon and then makes that connection current.
    ''' Double quotes in the user name and password are doubled so they stay inside the quoted
    ''' strings; for example, ab"c becomes "ab""c". A failure raises at once and SET CONNECTION is
    ''' skipped.
    ''' </summary>
    Public Sub Connect(ByVal xDb As String, ByVal xCon As String, ByVal xName As String, ByVal xCode As String)
        Dim ret As Integer
        Dim xwsql As String
        Dim IgnoreRetDone As Boolean

        xwsql = "START USING DATABASE " & xDb & " as " & xCon & " user """ & Replace(xName, """", """""") & """ identified by """ & Replace(xCode, """", """""") & """"
        If Not SendWsqlExec(xwsql, ret, IGNORE_NOTHING, IgnoreRetDone) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If

        xwsql = "SET CONNECTION " & xCon
        If Not SendWsqlExec(xwsql, ret, IGNORE_NOTHING, IgnoreRetDone) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If
    End Sub

    Public Sub Disconnect(ByVal xCon As String)
        Dim ret As Integer
        Dim xwsql As String
        Dim IgnoreRetDone As Boolean

        xwsql = "STOP USING DATABASE " & xCon
        If Not SendWsqlExec(xwsql, ret, IGNORE_NOTHING, IgnoreRetDone) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If
    End Sub

    Public Sub Commit()
        Dim ret As Integer
        Dim xwsql As String
        Dim IgnoreRetDone As Boolean

        xwsql = "COMMIT"
        If Not SendWsqlExec(xwsql, ret, IGNORE_NOTHING, IgnoreRetDone) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If
    End Sub

    Public Sub Rollback()
        Dim ret As Integer
        Dim xwsql As String
        Dim IgnoreRetDone As Boolean

        xwsql = "ROLLBACK"
        If Not SendWsqlExec(xwsql, ret, IGNORE_NOTHING, IgnoreRetDone) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' With ExecuteImmediate the text is prefixed with EXECUTE IMMEDIATE; otherwise it is sent as
    ''' given. On failure, the raised message appends the statement in lower case between angle
    ''' brackets.
    ''' </summary>
    Public Sub ExecuteSQLCmd(ByVal SQLcmd As String, ByVal ExecuteImmediate As Boolean, _
                ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim ret As Integer
        Dim xwsql As String

        If ExecuteImmediate Then
            xwsql = "EXECUTE IMMEDIATE " & SQLcmd
        Else
            xwsql = SQLcmd
        End If

        If Not SendWsqlExec(xwsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase$(xwsql) & ">")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' xvalues is placed verbatim inside VALUES (...), so the caller supplies the literal list
    ''' already quoted.
    ''' </summary>
    Public Sub Insert(ByVal xtable As String, ByVal xvalues As String, _
            ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim ret As Integer
        Dim xwsql As String

        xwsql = "EXECUTE IMMEDIATE INSERT INTO " & xtable & " VALUES (" & xvalues & ")"
        If Not SendWsqlExec(xwsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase$(xwsql) & ">")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' An empty xwhere produces an UPDATE without a WHERE clause, which changes every row of
    ''' xtable.
    ''' </summary>
    Public Sub xUpdate(ByVal xtable As String, ByVal xvalues As String, ByVal xwhere As String, _
            ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim ret As Integer
        Dim xwsql As String
        Dim xxWhere As String

        If xwhere = "" Then xxWhere = "" Else xxWhere = " WHERE " & xwhere

        xwsql = "EXECUTE IMMEDIATE UPDATE " & xtable & " SET " & xvalues & xxWhere
        If Not SendWsqlExec(xwsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase$(xwsql) & ">")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' An empty xwhere produces a DELETE without a WHERE clause, which removes every row of xtable.
    ''' </summary>
    Public Sub Delete(ByVal xtable As String, ByVal xwhere As String, _
            ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim ret As Integer
        Dim xwsql As String
        Dim xxWhere As String

        If xwhere = "" Then xxWhere = "" Else xxWhere = " WHERE " & xwhere

        xwsql = "EXECUTE IMMEDIATE DELETE FROM " & xtable & xxWhere
        If Not SendWsqlExec(xwsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase$(xwsql) & ">")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Fetches the next CUR1 row into record(1..anz), with one wsqlgetfield call per column at
    ''' index i - 1. It returns True with RowNotFound set at the end of data, True when an IgnoreRet
    ''' code was met, and False with sqlerror set on any other error. On IGNORE_NOTENOUGH_VALUES,
    ''' anz is cut to the columns already read; for example, a failure at index 5 with anz 256
    ''' leaves anz at 5.
    ''' </summary>
    Private Function FetchSqlDb(ByRef anz As Integer, ByRef record() As String, ByRef ret As Integer, _
            ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByRef DataTrunc As Boolean, ByRef RowNotFound As Boolean) As Boolean
        ' This static buffer is reused across calls. Assigning a single space pads the
        ' fixed-length string back to 1026 spaces, so 1024 characters are offered to
        ' wsqllasterror.
        Static r As New VB6.FixedLengthString(1026)
        Dim x As String
        Dim xRec As String
        Dim xsqlind As Short
        Dim xwsql As String
        Dim i As Integer

        RowNotFound = False
        xwsql = "FETCH " & WSQL_C1
        If Not SendWsqlExec(xwsql, ret, IgnoreRet, IgnoreRetDone) Then
            ' Here ret holds the code returned by wsqllasterror. A code of 100 is treated as a
            ' normal end of rows, not as an error.
            If ret = ROW_NOTFOUND Then
                RowNotFound = True
                Return True
            Else
                Exit Function
            End If
        End If

        If IgnoreRetDone Then
            Return True
        End If

        For i = 1 To anz
            ' Insert Tabels with one-byte-Index-Colum may not end in 0000, not even the
            ' column is not used in the following ddlCols. this will erase the fill 0000
            ' thus add increase the r-Buffer with some 0000 - WORKAROUND
            x = New String(Chr(0), xFetchBufferSize + 4)
            xsqlind = -1
            ' The buffer is xFetchBufferSize + 4 characters, but only xFetchBufferSize + 2 are
            ' offered to the DLL. At least two Chr(0) characters therefore stay at the end for r0
            ' to cut at.
            ret = wsqlgetfield(WSQL_C1, (i - 1), xsqlind, x, xFetchBufferSize + 2)
            If ret Then
                If ret = IgnoreRet Then
                    If ret = IGNORE_NOTENOUGH_VALUES Then anz = i - 1
                    IgnoreRetDone = True
                    Return True
                ElseIf ret = VALUE_TRUNCATED Then
                    ' A truncated value keeps its first xFetchBufferSize characters (512 by
                    ' default) and sets DataTrunc, and the loop continues with the next column.
                    ' DataTrunc is only reset by ReadXRowsXColumns.
                    record(i) = Mid(x, 1, xFetchBufferSize)
                    DataTrunc = True
                    GoTo ifend
                Else
                    r.Value = " "
                    ret = wsqllasterror(r.Value, Len(r.Value) - 2)
                    sqlerror = "SQL Error " & ret & " : " & r0(r.Value)
                    If xWriteDebug Then WriteLogFile(sqlerror)
                    Exit Function
                End If
            Else
                record(i) = r0(x)
            End If
ifend:
            If xWriteDebug Then
                xRec = """" & record(i) & """"
                WriteLogFile(xRec)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds SELECT xcolumn FROM xtable, followed by the already-prefixed xwhere and xorder
    ''' clauses. It runs the query through STM1 and CUR1 and copies rows into dest(row, 1..maxcol),
    ''' starting at row 1. FetchErrorRow counts rows. The error, not-found and over-limit exits take
    ''' it back by one, while the IgnoreRet exit keeps the current row counted even though it is not
    ''' copied.
    ''' </summary>
    Private Function ReadXRowsXColumns(ByVal xtable As String, ByVal xcolumn As String, _
            ByVal xwhere As String, ByVal xorder As String, ByRef maxcol As Integer, ByVal MaxRec As Integer, _
            ByVal BreakIfMaxRec As Boolean, ByRef dest(,) As String, ByVal IgnoreRet As Integer, _
            ByRef recfound As Integer, ByRef MoreData As Boolean, ByRef DataTrunc As Boolean, ByRef FetchError As Boolean) _
            As Boolean
        Dim IgnoreFETCH As Boolean
        Dim IgnoreCANCEL As Boolean
        Dim FetchErrorRow As Integer
        Dim RowNotFound As Boolean
        Dim ret As Integer
        Dim ret_close As Integer
        Dim ret_drop As Integer
        Dim xwsql As String
        Dim anz As Integer
        Dim cntRecord() As String

        recfound = 0
        MoreData = False
        DataTrunc = False
        FetchError = False

        xwsql = "PREPARE STM1 FROM " & "SELECT " & xcolumn & " FROM " & xtable
        If xwhere <> "" Then xwsql = xwsql & " " & xwhere
        If xorder <> "" Then xwsql = xwsql & " " & xorder
        ' PREPARE also counts as successful when wsqlexec returns WSQL_1.
        If Not SendWsqlExec(xwsql, ret, WSQL_1, IgnoreFETCH) Then Exit Function
        ' If DECLARE or OPEN fails, STM1 is dropped before returning False, and the result of that
        ' drop is ignored.
        If Not SendWsqlExec(WSQL_C1_DECL, ret, IGNORE_NOTHING, IgnoreFETCH) Then SendWsqlExec(WSQL_C1_DROP, ret_drop, IGNORE_NOTHING, IgnoreCANCEL) : Exit Function
        If Not SendWsqlExec(WSQL_C1_OPEN, ret, IGNORE_NOTHING, IgnoreFETCH) Then SendWsqlExec(WSQL_C1_DROP, ret_drop, IGNORE_NOTHING, IgnoreCANCEL) : Exit Function

        ' cntRecord is indexed 1..maxcol to match the dest columns; element 0 is unused.
        ReDim cntRecord(maxcol)
        Do
            FetchErrorRow += 1
            If Not FetchSqlDb(maxcol, cntRecord, ret, IgnoreRet, IgnoreFETCH, DataTrunc, RowNotFound) Then
                FetchError = True
                FetchErrorRow -= 1
                Exit Do
            ElseIf RowNotFound Then
                FetchErrorRow -= 1
                Exit Do
            ElseIf IgnoreFETCH Then
                Exit Do
            ElseIf FetchErrorRow > MaxRec Then
                FetchErrorRow -= 1
                MoreData = True
                Exit Do
            Else
                For anz = 1 To maxcol
                    dest(FetchErrorRow, anz) = cntRecord(anz)
                Next
                ' With BreakIfMaxRec, the loop stops as soon as row MaxRec is stored, without
                ' probing for another row, so MoreData stays False.
                If BreakIfMaxRec And FetchErrorRow = MaxRec Then Exit Do
            End If
        Loop
        ' The cursor and statement are closed and dropped after every loop exit, including after a
        ' fetch error.
        SendWsqlExec(WSQL_C1_CLOSE, ret_close, IGNORE_NOTHING, IgnoreCANCEL)
        SendWsqlExec(WSQL_C1_DROP, ret_drop, IGNORE_NOTHING, IgnoreCANCEL)

        recfound = FetchErrorRow
        ' The result is True only when both CLOSE and DROP returned 0. A fetch error is reported
        ' through FetchError instead, so the caller must check both.
        ReadXRowsXColumns = (ret_close = 0 And ret_drop = 0)
    End Function

    ''' <summary>
    ''' Reads count(*) as one row of one column with BreakIfMaxRec, so only one fetch is made. The
    ''' returned string is converted to Integer on assignment. If no row comes back, the function
    ''' returns 0.
    ''' </summary>
    Public Function SelectCount(ByVal xtable As String, ByVal xwhere As String) As Integer
        Dim DataTrunc As Boolean
        Dim FetchError As Boolean
        Dim maxcol As Integer
        Dim MoreData As Boolean
        Dim recfound As Integer
        Dim record(1, 1) As String

        Dim ret As Integer
        Dim xxWhere As String

        If xwhere = "" Then xxWhere = "" Else xxWhere = " WHERE " & xwhere

        maxcol = 1
        If Not ReadXRowsXColumns(xtable, "count(*)", xxWhere, _
                        "", maxcol, 1, True, record, IGNORE_NOTHING, recfound, MoreData, DataTrunc, FetchError) Then
            RaiseError(ret, sqlerror)
        ElseIf FetchError Then
            RaiseError(ret, sqlerror)
        ElseIf recfound = 1 Then
            SelectCount = record(1, 1)
        End If
    End Function

    ''' <summary>
    ''' Counts the columns from the first row of SELECT *, up to 256. An empty table has its
    ''' columns counted from the described cursor.
    ''' </summary>
    Public Function ColumnCount(ByVal xtable As String) As Integer
        Dim DataTrunc As Boolean
        Dim FetchError As Boolean
        Dim maxcol As Integer
        Dim MoreData As Boolean
        Dim recfound As Integer
        Dim record(1, 256) As String
        Dim IgnoreCANCEL As Boolean
        Dim xsqlind As Short
        Dim x As String = New String(Chr(0), 258)

        Dim ret As Integer

        ' maxcol starts at 256 and is passed ByRef, so FetchSqlDb cuts it to the real column count
        ' when the first row runs out of columns and returns IGNORE_NOTENOUGH_VALUES.
        maxcol = 256
        If Not ReadXRowsXColumns(xtable, "*", "", "", maxcol, 1, True, _
            record, IGNORE_NOTENOUGH_VALUES, recfound, MoreData, DataTrunc, FetchError) Then
            RaiseError(ret, sqlerror)
        ElseIf FetchError Then
            RaiseError(ret, sqlerror)
        ElseIf recfound = 1 Then
            ColumnCount = maxcol
        ElseIf SendWsqlExec("PREPARE STM1 FROM SELECT * FROM " & xtable, ret, WSQL_1, IgnoreCANCEL) Then
            If SendWsqlExec(WSQL_C1_DECL, ret, IGNORE_NOTHING, IgnoreCANCEL) AndAlso SendWsqlExec(WSQL_C1_OPEN, ret, IGNORE_NOTHING, IgnoreCANCEL) Then
                If SendWsqlExec("DESCRIBE " & WSQL_C1, ret, IGNORE_NOTHING, IgnoreCANCEL) Then
                    ' Column indexes start at 0 here, so the counter equals the number of columns
                    ' described so far, and it stops at 256.
                    Do While ColumnCount < maxcol
                        ret = wsqlgetfield(WSQL_C1, ColumnCount, xsqlind, x, 256)
                        If ret <> 0 And ret <> VALUE_TRUNCATED Then Exit Do
                        ColumnCount = ColumnCount + 1
                    Loop
                End If
                ' CLOSE runs only after a successful DECLARE and OPEN, while DROP runs whenever
                ' PREPARE succeeded.
                SendWsqlExec(WSQL_C1_CLOSE, ret, IGNORE_NOTHING, IgnoreCANCEL)
            End If
            SendWsqlExec(WSQL_C1_DROP, ret, IGNORE_NOTHING, IgnoreCANCEL)
        End If
    End Function

    ''' <summary>
    ''' Prefixes xwhere with WHERE and joins GROUP BY and ORDER BY into one clause; for example,
    ''' xgroup "a" and xorder "b" give "GROUP BY a ORDER BY b". Rows land in xrecord(1..n,
    ''' 1..MaxColumn), which the caller must already have dimensioned. The function returns the
    ''' number of rows copied.
    ''' </summary>
    Public Function SelectRecords(ByVal xtable As String, _
                                  ByVal xcolumn As String, _
                                  ByVal xwhere As String, _
                                  ByVal xgroup As String, _
                                  ByVal xorder As String, _
                                  ByVal MaxRecords As Integer, _
                                  ByRef MaxColumn As Integer, _
                                  ByRef xrecord(,) As String, _
                                  ByRef MoreDataAvailable As Boolean, _
                                  ByRef DataTruncated As Boolean) As Integer
        Dim breakIfMaxRec As Boolean
        Dim FetchError As Boolean
        Dim recordfound As Integer
        Dim ret As Integer

        Dim xGroup2 As String
        Dim xwhere2 As String

        xwhere2 = ""
        xGroup2 = ""
        If xwhere <> "" Then xwhere2 = "WHERE " & xwhere
        If xgroup <> "" Then xGroup2 = "GROUP BY " & xgroup
        If xorder <> "" Then
            If xGroup2 = "" Then
                xGroup2 = "ORDER BY " & xorder
            Else
                xGroup2 = xGroup2 & " ORDER BY " & xorder
            End If
        End If

        ' Only a single-record request stops without probing for a further row. For larger limits,
        ' MoreDataAvailable reports whether more than MaxRecords rows exist.
        If MaxRecords = 1 Then breakIfMaxRec = True

        If Not ReadXRowsXColumns(xtable, xcolumn, xwhere2, xGroup2, MaxColumn, MaxRecords, _
            breakIfMaxRec, xrecord, IGNORE_NOTHING, recordfound, MoreDataAvailable, DataTruncated, FetchError) Then
            RaiseError(ret, sqlerror)
        ElseIf FetchError Then
            RaiseError(ret, sqlerror)
        Else
            SelectRecords = recordfound
        End If
    End Function

End Class
