' Wraps a statement-and-cursor SQL call interface in a class that builds SQL text, sends it
' through wsqlexec and turns failing return codes into raised errors. Every command passes through
' SendWsqlExec, which can log it with the password masked, can accept one chosen nonzero code as
' success, and otherwise leaves the error text in the sqlerror field for the public method to
' raise. Reads run a fixed sequence on the single statement STM1 and cursor CUR1: prepare,
' declare, open, fetch one row at a time with one wsqlgetfield call per column, then close and
' drop. Because those names are fixed, one read has to finish before another starts on the same
' connection.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Public Class sqlany4

    ''' <summary>
    ''' Return codes from the SQL calls: 0 is success, 100 means no further row and 101 a truncated
    ''' field. The negative values are codes a caller can pass as IgnoreRet so that they count as
    ''' success.
    ''' </summary>
    Const IGNORE_NOTHING As Integer = 0
    Const ROW_NOTFOUND As Integer = 100
    Const IGNORE_ROWNOTFOUND As Integer = 100
    Const VALUE_TRUNCATED As Integer = 101
    Const IGNORE_HASGRANT_PERMISSION As Integer = -120
    Const IGNORE_NO_PERMISSION As Integer = -121
    Const IGNORE_NOTENOUGH_VALUES As Integer = -188
    Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Const IGNORE_UNIQUE_ERROR As Integer = -196

    ''' <summary>
    ''' Passed as IgnoreRet for PREPARE, so a return code of 1 from preparing still lets the read
    ''' continue.
    ''' </summary>
    Const WSQL_1 As Integer = 1

    ''' <summary>
    ''' Every read uses this one cursor on STM1, and every read drops STM1 when it finishes.
    ''' </summary>
    Const WSQL_C1 As String = "CUR1"
    Const WSQL_C1_DECL As String = "DECLARE " & WSQL_C1 & " CURSOR FOR STM1"
    Const WSQL_C1_OPEN As String = "OPEN " & WSQL_C1
    Const WSQL_C1_CLOSE As String = "CLOSE " & WSQL_C1
    Const WSQL_C1_DROP As String = "DROP STATEMENT STM1"

    ''' <summary>
    ''' Bounds for FetchBufferSize. FetchSqlDb allocates FetchBufferSize + 4 characters for each
    ''' field and passes FetchBufferSize + 2 as the length.
    ''' </summary>
    Const MAX_FETCHSIZE As Integer = 8192
    Const DEF_FETCHSIZE As Integer = 512

    ''' <summary>
    ''' A relative path, so it resolves against the process's current directory.
    ''' </summary>
    Const LOGFILE As String = "sqlany4.log"

    ''' <summary>
    ''' Serialises appends from threads that share this instance; separate instances each have their
    ''' own lock.
    ''' </summary>
    Private LogFileLock As Object = New Object

    ' wsqlcalt.dll's calls go to DATABASE's HLIFCT4 (ODBC mode). The archive "evt5db:<file>" is
    ' there the database evt5 of the server (DSN <server>-evt5), which follows the file, and its
    ' owner quadalin that database itself.
    Public Function wsqlexec(ByVal cmd As String) As Integer
        ' Receives the archive file name, but only for START USING DATABASE commands.
        Dim xDB As String = ""
        If InStr(1, cmd, "START USING DATABASE ", CompareMethod.Text) = 1 Then
            ' Takes the text after the first colon, up to the first double quote. The command must
            ' contain a colon, or the index (1) fails.
            xDB = Split(Split(cmd, ":", 2)(1), Chr(34))(0)
            ' Keeps everything from the first " as " onward and replaces the database part before
            ' it. Without " as ", InStr returns 0 and Mid raises an error.
            cmd = "START USING DATABASE " & DB_SERV & ":evt5" & Mid(cmd, InStr(1, cmd, " as ", CompareMethod.Text))
        End If
        wsqlexec = DATABASE.HLI.wsqlexec(DATABASE.Remove_QuadaLin(cmd))
        ' The archive file is followed only after the start succeeded, so a failed connect leaves
        ' the earlier archive in place.
        If wsqlexec = 0 AndAlso xDB <> "" Then DATABASE.FollowArchiveFile(xDB)
    End Function
    Public Function wsqlgetfield(ByVal cur As String, ByVal Index As Integer, ByRef ind As Short, ByRef buf As String, ByVal BufLen As Integer) As Integer
        Return DATABASE.HLI.wsqlgetfield(cur, Index, ind, buf, BufLen)
    End Function
    Public Function wsqllasterror(ByRef buf As String, ByVal BufLen As Integer) As Integer
        Return DATABASE.HLI.wsqllasterror(buf, BufLen)
    End Function

    ''' <summary>
    ''' Last error text, set by SendWsqlExec and FetchSqlDb and passed to RaiseError by the public
    ''' methods.
    ''' </summary>
    Private sqlerror As String
    Private MaxAnlagenNr As Integer

    Private xFetchBufferSize As Integer
    Private xWriteDebug As Boolean

    Public Sub New()
        Initialize_Class()
    End Sub

    Property WriteDebug() As Boolean
        Get
            WriteDebug = xWriteDebug
        End Get
        Set(ByVal Value As Boolean)
            ' Turning debug on deletes the existing log, so each debug session starts an empty
            ' file. File.Delete does not fail when the file is absent.
            xWriteDebug = Value
            If xWriteDebug Then
                System.IO.File.Delete(LOGFILE)
            End If
        End Set
    End Property

    Private Sub WriteLogFile(ByVal s As String)
        SyncLock (LogFileLock)
            WriteLogFileX(LOGFILE, s)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Appends one line stamped with the current time. Any error jumps to err1, which resumes at
    ''' exit1 and closes the handle if it is still open. Setting i to 0 after a normal close stops a
    ''' second close, and logging errors never reach the caller.
    ''' </summary>
    Private Sub WriteLogFileX(ByVal f As String, ByVal s As String)
        Dim i As Integer
        On Error GoTo err1
        i = FreeFile()
        FileOpen(i, f, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        Print(i, Now.ToString & ": ")
        PrintLine(i, s)
        FileClose(i)
        i = 0
exit1:
        If i > 0 Then
            On Error Resume Next
            FileClose(i)
            On Error GoTo 0
        End If
        Exit Sub
err1:
        Resume exit1
    End Sub

    Private Sub Initialize_Class()
        xFetchBufferSize = DEF_FETCHSIZE
        xWriteDebug = False
    End Sub


    ''' <summary>
    ''' The error number is always vbObjectError + 10000. The SQL return code travels as text in
    ''' Err.Source, so handlers must read the code from Source.
    ''' </summary>
    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
        Err.Raise(vbObjectError + 10000, CStr(eNumber), eDesc)
    End Sub


    Property FetchBufferSize() As Integer
        Get
            FetchBufferSize = xFetchBufferSize
        End Get
        Set(ByVal value As Integer)
            ' Accepts 64 through 8192; Err.Raise throws, so the old size stays.
            If value < 64 Or value > MAX_FETCHSIZE Then
                Err.Raise(vbObjectError + 380, CStr(380), "Invalid property value")
                Exit Property
            End If
            xFetchBufferSize = value
        End Set
    End Property


    ''' <summary>
    ''' Cuts a C-style buffer at its first NUL. For example "abc" followed by NULs gives "abc", a
    ''' leading NUL gives "", and a string with no NUL comes back whole.
    ''' </summary>
    Private Function r0(ByVal r00 As String) As String
        Dim i As Integer
        i = InStr(1, r00, Chr(0), CompareMethod.Text)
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
    ''' Returns True when the code is 0 or equals IgnoreRet; in the second case IgnoreRetDone is
    ''' True. IGNORE_NOTHING is 0 and never matches, because that branch runs only for nonzero
    ''' codes. On failure it returns False and overwrites ret with wsqllasterror's result.
    ''' </summary>
    Private Function SendWsqlExec(ByVal wsql As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        ' A local buffer that shadows the field, hence Me.sqlerror below. It has 514 characters,
        ' and 512 are offered to wsqllasterror.
        Dim sqlerror As New VB6.FixedLengthString(514)
        IgnoreRetDone = False
        If xWriteDebug Then
            ' Left keeps the text up to the space before "identified by". So ... user "u"
            ' identified by "p" is logged as ... user "u" identified by ***.
            Dim pwpos As Integer = InStr(1, wsql, " identified by ", CompareMethod.Text)
            If pwpos > 0 Then
                WriteLogFile(Left(wsql, pwpos) & "identified by ***")
            Else
                WriteLogFile(wsql)
            End If
        End If
        ret = wsqlexec(wsql)
        If ret <> 0 Then
            If ret = IgnoreRet Then
                IgnoreRetDone = True
                SendWsqlExec = True
            Else
                With sqlerror
                    ret = wsqllasterror(.Value, 512)
                End With
                Me.sqlerror = "SQL Error " & ret & " : " & r0(sqlerror.Value)
                If xWriteDebug Then WriteLogFile(Me.sqlerror)
            End If
        Else
            SendWsqlExec = True
        End If
    End Function


    ''' <summary>
    ''' The START command goes through wsqlexec's rewrite, so xDb must have the form prefix:file.
    ''' SET CONNECTION then makes xCon current. If the start fails, the error is raised and the
    ''' second step is skipped.
    ''' </summary>
    Public Sub Connect(ByVal xDb As String, ByVal xCon As String, ByVal xName As String, ByVal xCode As String)
        Dim wsql As String
        Dim ret As Integer, runok As Boolean
        wsql = "START USING DATABASE " & xDb & " as " & xCon & " user " & Chr(34) & xName & Chr(34) & " identified by " & Chr(34) & xCode & Chr(34)
        If Not SendWsqlExec(wsql, ret, IGNORE_NOTHING, runok) Then
            RaiseError(ret, sqlerror)
            Exit Sub
        End If
        wsql = "SET CONNECTION " & xCon
        If Not SendWsqlExec(wsql, ret, IGNORE_NOTHING, runok) Then
            RaiseError(ret, sqlerror)
        End If
    End Sub


    Public Sub Disconnect(ByVal xCon As String)
        Dim wsql As String
        Dim ret As Integer, runok As Boolean
        wsql = "STOP USING DATABASE " & xCon
        If Not SendWsqlExec(wsql, ret, IGNORE_NOTHING, runok) Then
            RaiseError(ret, sqlerror)
        End If
    End Sub

    Public Sub Commit()
        Dim wsql As String
        Dim ret As Integer, runok As Boolean
        wsql = "COMMIT"
        If Not SendWsqlExec(wsql, ret, IGNORE_NOTHING, runok) Then
            RaiseError(ret, sqlerror)
        End If
    End Sub


    Public Sub Rollback()
        Dim wsql As String
        Dim ret As Integer, runok As Boolean
        wsql = "ROLLBACK"
        If Not SendWsqlExec(wsql, ret, IGNORE_NOTHING, runok) Then
            RaiseError(ret, sqlerror)
        End If
    End Sub


    ''' <summary>
    ''' The error text ends with the statement in lower case between angle brackets. A code equal to
    ''' IgnoreRet raises nothing and sets IgnoreRetDone.
    ''' </summary>
    Public Sub ExecuteSQLCmd(ByVal SQLcmd As String, ByVal ExecuteImmediate As Boolean, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim wsql As String
        Dim ret As Integer

        If ExecuteImmediate Then
            wsql = "EXECUTE IMMEDIATE " & SQLcmd
        Else
            wsql = SQLcmd
        End If
        If Not SendWsqlExec(wsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase(wsql) & ">")
            Exit Sub
        End If
    End Sub

    Public Sub Insert(ByVal xtable As String, ByVal xvalues As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim wsql As String
        Dim ret As Integer
        ' xvalues is inserted verbatim, so the caller supplies quoting and commas.
        wsql = "EXECUTE IMMEDIATE INSERT INTO " & xtable & " VALUES (" & xvalues & ")"
        If Not SendWsqlExec(wsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase(wsql) & ">")
            Exit Sub
        End If
    End Sub


    Public Sub xUpdate(ByVal xtable As String, ByVal xvalues As String, ByVal xwhere As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim wsql As String
        Dim ret As Integer
        Dim wwhere As String
        ' An empty xwhere adds no WHERE clause, so the update touches every row; Delete below
        ' treats it the same way.
        If xwhere = "" Then
            wwhere = ""
        Else
            wwhere = " WHERE " & xwhere
        End If
        wsql = "EXECUTE IMMEDIATE UPDATE " & xtable & " SET " & xvalues & wwhere
        If Not SendWsqlExec(wsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase(wsql) & ">")
            Exit Sub
        End If
    End Sub


    Public Sub Delete(ByVal xtable As String, ByVal xwhere As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        Dim wsql As String
        Dim ret As Integer
        Dim wwhere As String
        If xwhere = "" Then
            wwhere = ""
        Else
            wwhere = " WHERE " & xwhere
        End If
        wsql = "EXECUTE IMMEDIATE DELETE FROM " & xtable & wwhere
        If Not SendWsqlExec(wsql, ret, IgnoreRet, IgnoreRetDone) Then
            RaiseError(ret, sqlerror & vbCrLf & vbCrLf & "<" & LCase(wsql) & ">")
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' record is filled from index 1 to anz, and field i is read with zero-based index i - 1.
    ''' Returns False when a field read fails with a code that is neither ignored nor 101, or when
    ''' FETCH fails with a code other than 100. The check for 100 sees the code SendWsqlExec left in
    ''' ret.
    ''' </summary>
    Private Function FetchSqlDb(ByRef anz As Integer, ByRef record() As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByRef DataTrunc As Boolean, ByRef RowNotFound As Boolean) As Boolean
        ' Static, so this 1026-character buffer is shared by all calls on the instance.
        Static msg As New VB6.FixedLengthString(1026)
        Dim wsql, wsq2 As String
        Dim i As Integer
        RowNotFound = False
        wsq2 = "FETCH CUR1"
        If Not SendWsqlExec(wsq2, ret, IgnoreRet, IgnoreRetDone) Then
            If ret = 100 Then
                RowNotFound = True
                FetchSqlDb = True
                Exit Function
            End If
        Else
            If IgnoreRetDone Then
                FetchSqlDb = True
                Exit Function
            End If
            Dim fieldind As Short
            For i = 1 To anz
                ' A fresh NUL-filled buffer for each field lets r0 find where the value ends.
                wsql = New String(vbNullChar, xFetchBufferSize + 4)
                fieldind = -1
                ret = wsqlgetfield(WSQL_C1, i - 1, fieldind, wsql, xFetchBufferSize + 2)
                If ret <> 0 Then
                    If ret = IgnoreRet Then
                        '-188: not enough values
                        If ret = IGNORE_NOTENOUGH_VALUES Then anz = i - 1
                        IgnoreRetDone = True
                        FetchSqlDb = True
                        Exit Function
                    End If
                    '101: value truncated
                    If ret = VALUE_TRUNCATED Then
                        ' Keeps the first FetchBufferSize characters without cutting at NUL.
                        ' DataTrunc is never reset here; ReadXRowsXColumns resets it once per
                        ' read.
                        record(i) = Mid(wsql, 1, xFetchBufferSize)
                        DataTrunc = True
                    Else
                        ' Assigning to a FixedLengthString pads it to its full length, so 1024
                        ' characters are offered.
                        msg.Value = " "
                        ret = wsqllasterror(msg.Value, Len(msg.Value) - 2)
                        sqlerror = "SQL Error " & ret & " : " & r0(msg.Value)
                        If xWriteDebug Then WriteLogFile(sqlerror)
                        Exit Function
                    End If
                Else
                    record(i) = r0(wsql)
                End If
                If xWriteDebug Then
                    wsql = Chr(34) & record(i) & Chr(34)
                    WriteLogFile(wsql)
                End If
            Next i
            FetchSqlDb = True
        End If
    End Function

    ''' <summary>
    ''' Fills dest with rows starting at 1 and columns starting at 1, so dest needs bounds of at
    ''' least (MaxRec, maxcol). recfound is raised before each fetch and lowered again when no row
    ''' is stored. A failing prepare, declare or open returns False and skips the close.
    ''' </summary>
    Private Function ReadXRowsXColumns(ByVal xtable As String, ByVal xcolumn As String, ByVal xwhere As String, ByVal xorder As String, ByRef maxcol As Integer, ByVal MaxRec As Integer, ByVal BreakIfMaxRec As Boolean, ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef MoreData As Boolean, ByRef DataTrunc As Boolean, ByRef FetchError As Boolean) As Boolean
        Dim ret, i As Integer
        Dim wsql As String
        Dim runok, RowNotFound As Boolean
        Dim ret1, ret2 As Integer
        Dim runok1, runok2 As Boolean
        recfound = 0
        MoreData = False
        DataTrunc = False
        FetchError = False
        ' xwhere and xorder are appended as given, so callers include the WHERE, GROUP BY or ORDER
        ' BY keywords themselves.
        wsql = "PREPARE STM1 FROM SELECT " & xcolumn & " FROM " & xtable
        If xwhere <> "" Then wsql = wsql & " " & xwhere
        If xorder <> "" Then wsql = wsql & " " & xorder
        If Not SendWsqlExec(wsql, ret, WSQL_1, runok) Then
            'fehler bei prepare
            Exit Function
        End If
        If Not SendWsqlExec(WSQL_C1_DECL, ret, IGNORE_NOTHING, runok) Then
            'fehler bei declare cursor
            SendWsqlExec(WSQL_C1_DROP, ret2, IGNORE_NOTHING, runok2)
            Exit Function
        End If
        If Not SendWsqlExec(WSQL_C1_OPEN, ret, IGNORE_NOTHING, runok) Then
            'fehler bei open cursor
            SendWsqlExec(WSQL_C1_DROP, ret2, IGNORE_NOTHING, runok2)
            Exit Function
        End If
        Dim record() As String
        ReDim record(maxcol)
readnextrec1:
        recfound = recfound + 1
        ' runok receives IgnoreRetDone here.
        If Not FetchSqlDb(maxcol, record, ret, IgnoreRet, runok, DataTrunc, RowNotFound) Then
            FetchError = True
            recfound = recfound - 1
            GoTo exit1
        End If
        If RowNotFound Then
            recfound = recfound - 1
            GoTo exit1
        End If
        ' An ignored code ends the read without copying the row, but recfound keeps counting it;
        ' ColumnCount depends on that to see recfound = 1.
        If runok Then
            GoTo exit1
        End If
        ' One extra fetch detects more data. With MaxRec = 10, an 11th row makes recfound 11,
        ' which is lowered back to 10 and sets MoreData.
        If recfound > MaxRec Then
            recfound = recfound - 1
            MoreData = True
            GoTo exit1
        End If
        For i = 1 To maxcol
            dest(recfound, i) = record(i)
        Next i
        ' With BreakIfMaxRec, reading stops at MaxRec rows without the extra fetch, so MoreData
        ' stays False.
        If Not (recfound = MaxRec And BreakIfMaxRec) Then GoTo readnextrec1
exit1:
        ' Close and drop run on every path past open. The result is True only when both return 0,
        ' and fetch failures are reported through FetchError instead.
        SendWsqlExec(WSQL_C1_CLOSE, ret1, IGNORE_NOTHING, runok1)
        SendWsqlExec(WSQL_C1_DROP, ret2, IGNORE_NOTHING, runok2)
        ReadXRowsXColumns = (ret1 = 0 And ret2 = 0)
    End Function


    Public Function SelectCount(ByVal xtable As String, ByVal xwhere As String) As Integer
        Dim wwhere As String
        Dim record(1, 1) As String
        If xwhere = "" Then
            wwhere = ""
        Else
            wwhere = " WHERE " & xwhere
        End If
        'only one value
        Dim maxcol As Integer = 1
        Dim recfound, ret As Integer
        Dim runok1, runok2, runok3 As Boolean
        ' Reads one row with one column; runok3 is FetchError. When no row comes back, the result
        ' stays 0.
        If Not ReadXRowsXColumns(xtable, "count(*)", wwhere, "", maxcol, 1, True, record, IGNORE_NOTHING, recfound, runok1, runok2, runok3) Then
            'error
            RaiseError(ret, sqlerror)
        ElseIf runok3 Then
            'ret error
            RaiseError(ret, sqlerror)
        Else
            If recfound = 1 Then SelectCount = CInt(record(1, 1))
        End If
    End Function


    ''' <summary>
    ''' With a row, the ignored -188 shrinks maxcol to the number of fields read. Without a row, the
    ''' function counts the described fields until wsqlgetfield returns a code other than 0 or 101.
    ''' Both paths stop at 256.
    ''' </summary>
    Public Function ColumnCount(ByVal xtable As String) As Integer
        Dim maxcol As Integer = 256
        Dim record(1, maxcol) As String
        Dim recfound, ret As Integer
        Dim runok1, runok2, runok3 As Boolean
        Dim fieldind As Short
        ' 258 characters, with 256 offered per described field.
        Dim wsql As String = New String(vbNullChar, 258)
        'read info only
        If Not ReadXRowsXColumns(xtable, "*", "", "", maxcol, 1, True, record, IGNORE_NOTENOUGH_VALUES, recfound, runok1, runok2, runok3) Then
            'error
            RaiseError(ret, sqlerror)
        ElseIf runok3 Then
            'ret error
            RaiseError(ret, sqlerror)
        Else
            If recfound = 1 Then ColumnCount = maxcol 'number of columns found
            'no row to read the fields of: the described cursor has one field per column
            If recfound = 0 AndAlso SendWsqlExec("PREPARE STM1 FROM SELECT * FROM " & xtable, ret, WSQL_1, runok1) Then
                If SendWsqlExec(WSQL_C1_DECL, ret, IGNORE_NOTHING, runok1) AndAlso SendWsqlExec(WSQL_C1_OPEN, ret, IGNORE_NOTHING, runok1) Then
                    If SendWsqlExec("DESCRIBE " & WSQL_C1, ret, IGNORE_NOTHING, runok1) Then
                        Do While ColumnCount < maxcol
                            ret = wsqlgetfield(WSQL_C1, ColumnCount, fieldind, wsql, 256)
                            If ret <> 0 And ret <> VALUE_TRUNCATED Then Exit Do
                            ColumnCount = ColumnCount + 1
                        Loop
                    End If
                    SendWsqlExec(WSQL_C1_CLOSE, ret, IGNORE_NOTHING, runok1)
                End If
                SendWsqlExec(WSQL_C1_DROP, ret, IGNORE_NOTHING, runok1)
            End If
        End If
    End Function


    Public Function SelectRecords(ByVal xtable As String, ByVal xcolumn As String, ByVal xwhere As String, ByVal xgroup As String, ByVal xorder As String, ByVal MaxRecords As Integer, ByRef MaxColumn As Integer, ByRef xrecord(,) As String, ByRef MoreDataAvailable As Boolean, ByRef DataTruncated As Boolean) As Integer
        Dim runok1, runok2, runok3, breakifmax As Boolean
        Dim recfound, ret As Integer
        Dim wwhere As String = ""
        Dim wgroup As String = ""
        ' The clauses combine in SQL order. For example, xgroup "a" with xorder "b" gives "GROUP
        ' BY a ORDER BY b", which is passed as the order text.
        If xwhere <> "" Then wwhere = "WHERE " & xwhere
        If xgroup <> "" Then wgroup = "GROUP BY " & xgroup
        If xorder <> "" Then
            If wgroup = "" Then
                wgroup = "ORDER BY " & xorder
            Else
                wgroup = wgroup & " ORDER BY " & xorder
            End If
        End If
        'set BreakIfMaxRec if only one record to read
        If MaxRecords = 1 Then breakifmax = True Else breakifmax = False
        'main read
        If Not ReadXRowsXColumns(xtable, xcolumn, wwhere, wgroup, MaxColumn, MaxRecords, breakifmax, xrecord, IGNORE_NOTHING, recfound, MoreDataAvailable, DataTruncated, runok1) Then
            'error
            RaiseError(ret, sqlerror)
        ElseIf runok1 Then
            're error
            RaiseError(ret, sqlerror)
        Else
            ' MaxColumn is passed by reference, so it comes back as the column count the fetch
            ' ended with.
            SelectRecords = recfound 'number of records found
        End If
    End Function


End Class
