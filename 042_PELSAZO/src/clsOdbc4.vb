' Wraps one ODBC connection and one pending transaction behind string-based calls that count rows,
' read a single value, read a grid of rows into a 2-D string array, and run delete, insert, update
' or free SQL. The public ODBC_ methods first rewrite dialect-specific SQL with Check_SQLSyntax
' when USE_MSSQL or USE_FBSQL is set. They then call a private wrapper that either runs the
' matching X worker directly or, with ODBC_RunAsThread on, packs the request into OdbcThreadData,
' starts a thread on OdbcExecThread and waits for ThreadInProgress to clear. Every query and
' statement worker gets its command through AssignConnection, so all commands share one
' transaction until ODBC_Commit, ODBC_Rollback, or a statement call with DoCommit or an error ends
' it. ODBC errors are caught and appended to the ByRef DebugMsg, with the SQLSTATE taken out by
' GetOdbcSQLState. The expected order is ODBC_Init, ODBC_OpenDatabase, queries and statements,
' commit or rollback, then ODBC_CloseDatabase.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports System.Threading

''' <summary>
''' Each instance owns its own connection, transaction, request slot and busy flag, so separate
''' instances do not share database state.
''' </summary>
Friend Class clsOdbc4

    ''' <summary>
    ''' Worker threads are created as background threads, so a request still running does not keep
    ''' the process alive when it exits.
    ''' </summary>
    Private Const IsBackground As Boolean = True

    ''' <summary>
    ''' The single connection used by every command. ODBC_Init creates it only when it is absent,
    ''' and CloseDatabaseX sets it back to Nothing, so ODBC_Init must run again before the next
    ''' open.
    ''' </summary>
    Private OdbcCon As OdbcConnection
    ''' <summary>
    ''' Begun lazily by AssignConnection on the first command after an open, commit or rollback. It
    ''' is attached to every later command until ODBC_Commit, ODBC_Rollback or CloseDatabaseX clears
    ''' it.
    ''' </summary>
    Private Transaction As OdbcTransaction = Nothing
    ''' <summary>
    ''' Held by OdbcExecThread for its whole body, so two worker threads of one instance cannot run
    ''' database calls at the same time.
    ''' </summary>
    Private OdbcExecLock As New Object

    ''' <summary>
    ''' The one request/result slot shared by the calling thread and the worker. A wrapper fills it;
    ''' the worker reads the inputs and writes ok, recfound, moredata, dest, DbError and DebugMsg
    ''' back. The wrapper copies those out before restoring the slot's previous contents.
    ''' </summary>
    Private OdbcThreadData As OdbcThreadDataStruc = Nothing
    ''' <summary>
    ''' Inputs and outputs for one worker request, and each wrapper sets exactly one Is*Request
    ''' flag. Because this is a Structure, assigning Nothing to the field resets every member to its
    ''' default in one step.
    ''' </summary>
    Private Structure OdbcThreadDataStruc
        Public xtable As String
        Public xfield As String
        Public xwhere As String
        Public xorder As String
        Public DefaultValue As Integer
        Public DbError As Boolean
        Public DebugMsg As String
        Public maxcol As Integer
        Public maxrec As Integer
        Public dest(,) As String
        Public IgnoreRet As Integer
        Public recfound As Integer
        Public moredata As Boolean
        Public IsOpenRequest As Boolean
        Public IsCloseRequest As Boolean
        Public IsCountRequest As Boolean
        Public IsFieldRequest As Boolean
        Public IsSelectRequest As Boolean
        Public xsql As String
        Public IgnoreRetDone As Boolean
        Public DoCommit As Boolean
        Public IsDeleteRequest As Boolean
        Public IsInsertRequest As Boolean
        Public IsUpdateRequest As Boolean
        Public IsSqlRequest As Boolean
        Public ok As Boolean
        ''' <summary>
        ''' Clears every member. The nested loop indexes dest(0..maxrec, 0..maxcol), so it relies on
        ''' dest having been ReDimmed to at least those bounds, which each wrapper does before it
        ''' starts the worker.
        ''' </summary>
        Public Sub Dispose()
            xtable = ""
            xfield = ""
            xwhere = ""
            xorder = ""
            DefaultValue = 0
            DbError = False
            DebugMsg = ""
            Dim x As Integer
            Dim y As Integer
            For y = 0 To maxrec
                For x = 0 To maxcol
                    dest(y, x) = ""
                Next x
            Next y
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
    ''' Dialect switches set by ODBC_Init. When both are False, no SQL rewriting happens and
    ''' Convert_DateTime falls back to AddHk.
    ''' </summary>
    Private USE_MSSQL As Boolean
    Private USE_FBSQL As Boolean
    Private DO_DEBUGMODE As Boolean
    Private RunAsThread As Boolean = False
    ''' <summary>
    ''' True from just before a worker thread starts until OdbcExecThread finishes. Every threaded
    ''' wrapper waits on it both before it claims OdbcThreadData and after it starts its thread.
    ''' </summary>
    Private ThreadInProgress As Boolean
    ''' <summary>
    ''' Set through CancelODBC. Once True, the open, query, statement, commit and rollback entry
    ''' points and AssignConnection return their failure value (False, 0 or an empty string) without
    ''' touching the database. ODBC_CloseDatabase does not check it.
    ''' </summary>
    Private CancelProgram As Boolean

    ''' <summary>
    ''' When True, each open, close, query and statement call runs on a new worker thread while the
    ''' calling thread loops on DoEvents until the worker clears ThreadInProgress.
    ''' </summary>
    Public Property ODBC_RunAsThread() As Boolean
        Get
            ODBC_RunAsThread = RunAsThread
        End Get
        Set(ByVal value As Boolean)
            RunAsThread = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, and nothing else in the class assigns CancelProgram, so a cancel stays in force
    ''' until this property is set False again.
    ''' </summary>
    Public WriteOnly Property CancelODBC() As Boolean
        Set(ByVal value As Boolean)
            CancelProgram = value
        End Set
    End Property

    ''' <summary>
    ''' valI is the only reader of this flag; it uses it to decide whether a failed conversion is
    ''' reported in a message box.
    ''' </summary>
    Public WriteOnly Property ODBC_SetDebugMode() As Boolean
        Set(ByVal value As Boolean)
            DO_DEBUGMODE = value
        End Set
    End Property

    ''' <summary>
    ''' Compares case-insensitively after trimming both sides. GetOdbcSQLState uses it to detect a
    ''' message that is repeated twice.
    ''' </summary>
    Private Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    Private Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a > b) Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    ''' <summary>
    ''' Converts through the implicit String-to-Integer conversion that Option Strict Off allows.
    ''' For example, "42" gives 42, while "abc" or a value beyond Integer range lands in the handler
    ''' and the function returns its default of 0.
    ''' </summary>
    Private Function valI(ByVal v As String) As Integer
        On Error GoTo L1
        valI = v
L0:
        Exit Function
L1:
        ' An empty string also fails conversion; it is treated as an ordinary 0 result and shows
        ' no debug message box.
        If v = "" Then
            Resume L0
        End If
        ' Only in debug mode is the failed value reported, in a message box whose text comes from
        ' using1S with a template and the value; otherwise the failure is silent.
        If DO_DEBUGMODE Then
            DoEvents()
            MsgBox(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume L0
    End Function

    ''' <summary>
    ''' CChar keeps only the first character of c, so StringS("-", 80) gives the line of 80 dashes
    ''' used in the worker's error log.
    ''' </summary>
    Private Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Produces the SQL text for a date/time value in the active dialect. Empty input and "NULL"
    ''' both become the literal NULL, and "now(*)" is passed through so Check_SQLSyntax can later
    ''' turn it into current_timestamp. The USE_MSSQL form uses convert with style 120, the
    ''' USE_FBSQL form a cast to timestamp, and with neither dialect the value goes to AddHk.
    ''' </summary>
    Public Function Convert_DateTime(ByVal xdt As String) As String
        If xdt = "" Or xdt = "NULL" Then
            Convert_DateTime = "NULL"
        ElseIf xdt = "now(*)" Then
            Convert_DateTime = "now(*)"
        ElseIf USE_MSSQL Then
            Convert_DateTime = using1S("convert(datetime,'#',120)", xdt)
        ElseIf USE_FBSQL Then
            ' Only the first 24 characters are used for the timestamp cast, so longer input is cut
            ' before it goes into the literal.
            Convert_DateTime = using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            Convert_DateTime = AddHk(xdt)
        End If
    End Function

    ''' <summary>
    ''' Rewrites portable placeholders into the active dialect and returns the text unchanged when
    ''' neither dialect flag is set. All matching is case-insensitive, and every occurrence is
    ''' replaced.
    ''' </summary>
    Private Function Check_SQLSyntax(ByVal xsql As String) As String
        If Not (USE_MSSQL Or USE_FBSQL) Then
            Check_SQLSyntax = xsql
            Exit Function
        End If
        Dim y As String = xsql
        Dim i As Integer
        Dim x As String

        ' date(now(*)) must be handled before the plain now(*) step; otherwise the inner now(*)
        ' would already be current_timestamp and this pattern would no longer match. For example,
        ' "where d = date(now(*))" becomes "where d = current_date" under USE_FBSQL and "where d =
        ' convert(varchar(10),current_timestamp,120)" otherwise.
        i = InStr(1, y, "date(now(*))", vbTextCompare)
        If i > 0 Then
            If USE_FBSQL Then
                y = Replace(y, "date(now(*))", "current_date", , , vbTextCompare)
            Else
                y = Replace(y, "date(now(*))", "convert(varchar(10),current_timestamp,120)", , , vbTextCompare)
            End If
        End If

        i = InStr(1, y, "now(*)", vbTextCompare)
        If i > 0 Then
            y = Replace(y, "now(*)", "current_timestamp", , , vbTextCompare)
        End If

        ' Under USE_FBSQL the qualifier text "quadalin." is removed wherever it occurs, so
        ' "quadalin.orders" becomes "orders". The public wrappers pass xtable through this
        ' function only when USE_FBSQL is set, which is the case where this step applies.
        If USE_FBSQL Then
            x = "quadalin."
            i = InStr(1, y, x, vbTextCompare)
            If i > 0 Then
                y = Replace(y, x, "", , , vbTextCompare)
            End If
        End If

        Check_SQLSyntax = y
    End Function

    ''' <summary>
    ''' Worker body started by every threaded wrapper. It holds OdbcExecLock, runs the X worker
    ''' picked by the request flags with OdbcThreadData's fields as arguments, and writes the result
    ''' back into OdbcThreadData. Finally it clears ThreadInProgress so the waiting caller can read
    ''' the results.
    ''' </summary>
    Private Sub OdbcExecThread()
        SyncLock OdbcExecLock
            Try
                ' Flags are tested in a fixed order and only the first one set is acted on. A slot
                ' with no flag set does nothing and just releases the caller.
                If OdbcThreadData.IsOpenRequest Then
                    OdbcThreadData.ok = OpenDatabaseX(OdbcThreadData.xfield, OdbcThreadData.xwhere, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsCloseRequest Then
                    OdbcThreadData.ok = CloseDatabaseX(OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsCountRequest Then
                    OdbcThreadData.recfound = Get_CountX(OdbcThreadData.xtable, OdbcThreadData.xwhere, OdbcThreadData.DefaultValue, OdbcThreadData.DbError, OdbcThreadData.DebugMsg, OdbcThreadData.xfield)
                ElseIf OdbcThreadData.IsFieldRequest Then
                    ' The single-field result goes to dest(1,1), which is why Get_Field sizes dest
                    ' to (1,1) before it starts the thread.
                    OdbcThreadData.dest(1, 1) = Get_FieldX(OdbcThreadData.xtable, OdbcThreadData.xfield, OdbcThreadData.xwhere, OdbcThreadData.xorder, OdbcThreadData.DbError, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsSelectRequest Then
                    OdbcThreadData.ok = ReadXRowsXFieldsX(OdbcThreadData.xtable, OdbcThreadData.xfield, OdbcThreadData.xwhere, OdbcThreadData.xorder, OdbcThreadData.maxcol, OdbcThreadData.maxrec, OdbcThreadData.dest, OdbcThreadData.IgnoreRet, OdbcThreadData.recfound, OdbcThreadData.moredata, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsDeleteRequest Then
                    OdbcThreadData.ok = ExecDeleteStatementX(OdbcThreadData.xtable, OdbcThreadData.xsql, OdbcThreadData.IgnoreRet, OdbcThreadData.IgnoreRetDone, OdbcThreadData.DoCommit, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsInsertRequest Then
                    OdbcThreadData.ok = ExecInsertStatementX(OdbcThreadData.xtable, OdbcThreadData.xsql, OdbcThreadData.IgnoreRet, OdbcThreadData.IgnoreRetDone, OdbcThreadData.DoCommit, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsUpdateRequest Then
                    OdbcThreadData.ok = ExecUpdateStatementX(OdbcThreadData.xtable, OdbcThreadData.xsql, OdbcThreadData.IgnoreRet, OdbcThreadData.IgnoreRetDone, OdbcThreadData.DoCommit, OdbcThreadData.DebugMsg)
                ElseIf OdbcThreadData.IsSqlRequest Then
                    OdbcThreadData.ok = ExecSqlStatementX(OdbcThreadData.xsql, OdbcThreadData.IgnoreRet, OdbcThreadData.IgnoreRetDone, OdbcThreadData.DoCommit, OdbcThreadData.DebugMsg)
                End If
            Catch ex As Exception
                ' Exceptions the X workers do not catch themselves end up here. The failing
                ' request's xsql and the message are framed between two 80-dash lines in DebugMsg
                ' and DbError is set, while ok keeps its default of False.
                Dim str As String = StringS("-", 80)
                OdbcThreadData.DebugMsg = AddByCrLfTS(OdbcThreadData.DebugMsg, str)
                str = "<" & OdbcThreadData.xsql & ">"
                OdbcThreadData.DebugMsg = AddByCrLfTS(OdbcThreadData.DebugMsg, str)
                str = "Error: " & ex.Message
                OdbcThreadData.DebugMsg = AddByCrLfTS(OdbcThreadData.DebugMsg, str)
                str = StringS("-", 80)
                OdbcThreadData.DebugMsg = AddByCrLfTS(OdbcThreadData.DebugMsg, str)
                OdbcThreadData.DbError = True
            End Try
            ' Cleared inside the lock and after the Try, so the caller's wait loop ends whether
            ' the request succeeded or threw.
            ThreadInProgress = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates the connection object only if none exists, so repeated calls keep the current
    ''' connection. It also sets the dialect flags that decide SQL rewriting and date formatting.
    ''' </summary>
    Public Sub ODBC_Init(ByVal xUSE_MSSQL As Boolean, ByVal xUSE_FBSQL As Boolean)
        If (OdbcCon Is Nothing) Then
            OdbcCon = New OdbcConnection
        End If
        USE_MSSQL = xUSE_MSSQL
        USE_FBSQL = xUSE_FBSQL
    End Sub

    ''' <summary>
    ''' Prepares a command on the shared connection and transaction, and returns False when
    ''' cancellation is set. BeginTransaction needs an open connection, so a command issued before a
    ''' successful ODBC_OpenDatabase throws here instead of at execution.
    ''' </summary>
    Private Function AssignConnection(ByVal OdbcCmd As OdbcCommand) As Boolean
        If (CancelProgram) Then
            AssignConnection = False
            Exit Function
        End If
        OdbcCmd.Connection = OdbcCon
        ' The first command after an open, commit or rollback starts the transaction and later
        ' commands join it, so reads and writes between two commits see each other's uncommitted
        ' changes.
        If (Transaction Is Nothing) Then
            Transaction = OdbcCon.BeginTransaction
        End If
        OdbcCmd.Transaction = Transaction
        OdbcCmd.CommandType = CommandType.Text
        AssignConnection = True
    End Function

    ''' <summary>
    ''' Turns one column value into text, using the uppercase type name from GetDataTypeName. DBNull
    ''' gives an empty string, DATE gives yyyy-MM-dd, and DATETIME and TIMESTAMP give yyyy-MM-dd
    ''' HH:mm:ss; the other listed types use the implicit conversion of Option Strict Off.
    ''' </summary>
    Private Function ConvertType(ByVal fType As String, ByVal xfield As Object) As String
        If IsDBNull(xfield) Then
            ConvertType = ""
            Exit Function
        End If
        Dim xdate As Date
        Select Case UCase(fType)
            Case "CHAR"
                ConvertType = xfield
            Case "DATE"
                xdate = xfield
                ConvertType = Format(xdate, "yyyy-MM-dd")
            Case "DATETIME"
                xdate = xfield
                ConvertType = Format(xdate, "yyyy-MM-dd HH:mm:ss")
            Case "INT"
                ConvertType = xfield
            Case "SMALLINT"
                ConvertType = xfield
            Case "TIMESTAMP"
                xdate = xfield
                ConvertType = Format(xdate, "yyyy-MM-dd HH:mm:ss")
            Case "VARCHAR"
                ConvertType = xfield
            Case Else
                ' Unlisted types are converted the same way, but a conversion error is skipped,
                ' which leaves the return value at its default instead of aborting the read.
                On Error Resume Next
                ConvertType = xfield
                On Error GoTo 0
        End Select
    End Function

    ''' <summary>
    ''' Returns the five-character SQLSTATE found in brackets and, through the ByRef argument,
    ''' rewrites the message into a shorter one-line form. For example, "ERROR [42S02]
    ''' [Microsoft][ODBC Driver Manager] text" has "[" at 7 and "]" at 13, so the state is "42S02".
    ''' The leading ERROR, the bracketed state and the driver-manager prefix are then stripped,
    ''' which leaves "text".
    ''' </summary>
    Private Function GetOdbcSQLState(ByRef OdbcErrMsg As String) As String
        If (Trim(OdbcErrMsg) = "") Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        Dim x As String
        Dim i As Integer
        ' CR+LF pairs become spaces and one space is appended. The message is written back at
        ' once, so even the early empty-state returns below hand back this flattened text.
        x = Replace(OdbcErrMsg, vbCrLf, " ") & " "
        OdbcErrMsg = x
        Dim l As Integer
        Dim l2 As Integer
        Dim A As String
        Dim b As String
        Dim SqlState As String
        l = Len(OdbcErrMsg)
        ' A message made of the same text twice is cut to one copy. For example, "abc abc" plus
        ' the appended space is 8 characters, whose halves "abc " and "abc " compare equal, so the
        ' message becomes "abc ".
        If (l > 0) AndAlso (l Mod 2 = 0) Then
            l2 = l \ 2
            A = Mid(OdbcErrMsg, 1, l2)
            b = Mid(OdbcErrMsg, l2 + 1, l2)
            If StrEqual(A, b) Then
                OdbcErrMsg = A
            End If
        End If
        l = InStr(OdbcErrMsg, "[")
        If (l = 0) Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        l2 = InStr(OdbcErrMsg, "]")
        If (l2 = 0) Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        ' Only the first "[" and the first "]" are checked, and they must enclose exactly five
        ' characters. "[42S02]" passes; a message that starts with a longer bracketed driver name
        ' returns an empty state.
        If (l2 - l <> 6) Then
            GetOdbcSQLState = ""
            Exit Function
        End If
        SqlState = Mid(OdbcErrMsg, l + 1, 5)
        ' The leading ERROR word and the bracketed state are removed only when they start the
        ' message. The three driver prefixes are removed wherever they first appear.
        A = "ERROR"
        If InStr(OdbcErrMsg, A, CompareMethod.Text) = 1 Then
            b = Replace(OdbcErrMsg, A, "", 1, 1, CompareMethod.Text)
            OdbcErrMsg = Trim(b)
        End If
        A = "[" & SqlState & "]"
        If InStr(OdbcErrMsg, A, CompareMethod.Text) = 1 Then
            b = Replace(OdbcErrMsg, A, "", 1, 1, CompareMethod.Text)
            OdbcErrMsg = Trim(b)
        End If
        A = "[ODBC Firebird Driver]"
        If InStr(OdbcErrMsg, A, CompareMethod.Text) > 0 Then
            b = Replace(OdbcErrMsg, A, "", 1, 1, CompareMethod.Text)
            OdbcErrMsg = Trim(b)
        End If
        A = "[Microsoft][ODBC Driver Manager]"
        If InStr(OdbcErrMsg, A, CompareMethod.Text) > 0 Then
            b = Replace(OdbcErrMsg, A, "", 1, 1, CompareMethod.Text)
            OdbcErrMsg = Trim(b)
        End If
        A = "[Sybase][ODBC Driver]"
        If InStr(OdbcErrMsg, A, CompareMethod.Text) > 0 Then
            b = Replace(OdbcErrMsg, A, "", 1, 1, CompareMethod.Text)
            OdbcErrMsg = Trim(b)
        End If
        ' Turns each remaining bare LF, and each CR that does not sit directly before an LF, into
        ' " - ". Each Replace call changes the first remaining occurrence in the whole message,
        ' while i and l track how far the scan has got.
        i = 1
        l = 1

        Do While True
            A = vbLf
            i = InStr(i, OdbcErrMsg, A, CompareMethod.Text)
            If (i = 0) Then Exit Do
            A = vbCr
            l = InStr(l, OdbcErrMsg, A, CompareMethod.Text)
            If l = 0 OrElse l > i Then
                A = vbLf
                b = Replace(OdbcErrMsg, A, " - ", 1, 1, CompareMethod.Text)
                OdbcErrMsg = Trim(b)
                i = i + 3
            Else
                If (l > 0) AndAlso (l + 1 <> i) Then
                    A = vbCr
                    b = Replace(OdbcErrMsg, A, " - ", 1, 1, CompareMethod.Text)
                    OdbcErrMsg = Trim(b)
                End If
                i = i + 1
            End If
            l = i
        Loop

        GetOdbcSQLState = SqlState
    End Function

    ''' <summary>
    ''' Builds a UID/PWD/DSN connection string and opens the shared connection, either directly or
    ''' on a worker thread. The connection object must already exist from ODBC_Init.
    ''' </summary>
    Public Function ODBC_OpenDatabase(ByVal uid As String, ByVal pwd As String, ByVal dsn As String,
                                      ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ODBC_OpenDatabase = False : Exit Function
        Dim ConnectionString As String = "UID=" & uid & ";PWD=" & pwd & ";DSN=" & dsn
        ' The threaded path, repeated in every wrapper below: wait for any earlier worker, save
        ' the current slot, fill a fresh slot with one request flag and its arguments, and start
        ' OdbcExecThread. It then waits again, copies the outputs into the ByRef arguments, clears
        ' the slot and puts the saved one back.
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            ' Restoring the saved slot matters when an outer wrapper is still in its wait loop and
            ' code run during DoEvents calls in again. The outer call then reads its own finished
            ' results from OdbcThreadData afterwards, not this call's.
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsOpenRequest = True
            OdbcThreadData.xtable = ""
            ' The connection string travels in xfield and the DSN in xwhere, matching the argument
            ' order OdbcExecThread passes to OpenDatabaseX. xsql holds only a DSN label, so the
            ' worker's exception log does not show the password.
            OdbcThreadData.xfield = ConnectionString
            OdbcThreadData.xwhere = dsn
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = "OpenDatabase: " + dsn
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            DebugMsg = OdbcThreadData.DebugMsg
            ODBC_OpenDatabase = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            Exit Function
        End If
        ODBC_OpenDatabase = OpenDatabaseX(ConnectionString, dsn, DebugMsg)
    End Function

    ''' <summary>
    ''' Applies the connection string and a 10-second connection timeout, then opens. Only
    ''' OdbcException is caught here; other exceptions go to the caller or, on the threaded path, to
    ''' OdbcExecThread's handler.
    ''' </summary>
    Private Function OpenDatabaseX(ByVal ConnectionString As String, ByVal dsn As String,
                                   ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String
        Dim SqlState As String
        Dim x As String

        OdbcCon.ConnectionString = ConnectionString
        OdbcCon.ConnectionTimeout = 10
        Try
            OdbcCon.Open()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            ' SQLSTATE 28000 is the standard class for an invalid authorization specification, so
            ' a login failure gets the error followed by lg(73) and lg(74) on separate lines. Any
            ' other failure gets the result of using1S with lg(75) and the DSN, then the error
            ' line.
            If SqlState = "28000" Then
                x = "ODBC-Error: " & SqlState & " - " & ErrMsg & vbCrLf & vbCrLf
                x = x & lg(73) & vbCrLf
                x = x & lg(74)
                DebugMsg = AddByCrLfTS(DebugMsg, x)
            Else
                x = using1S(lg(75), dsn)
                DebugMsg = AddByCrLfTS(DebugMsg, x)
                x = "ODBC-Error: " & SqlState & " - " & ErrMsg
                DebugMsg = AddByCrLfTS(DebugMsg, x)
            End If
            OpenDatabaseX = False
            Exit Function
        End Try
        OpenDatabaseX = True
        Exit Function
    End Function

    ''' <summary>
    ''' Reads one field through ODBC_Get_Field and converts it with valI. A missing row, a NULL,
    ''' non-numeric text or an ODBC error all give 0, and DbError is what tells a real error apart.
    ''' </summary>
    Public Function ODBC_Get_Result(ByVal xtable As String, ByVal xfield As String,
                                    ByVal xwhere As String, ByRef DbError As Boolean,
                                    ByRef DebugMsg As String) As Integer
        Dim x As String
        x = ODBC_Get_Field(xtable, xfield, xwhere, DbError, DebugMsg)
        ODBC_Get_Result = valI(x)
    End Function

    ''' <summary>
    ''' Counts rows after rewriting the dialect of the where text, and under USE_FBSQL of the table
    ''' name too. xwhere must carry its own WHERE keyword, because it is appended after a single
    ''' space.
    ''' </summary>
    Public Function ODBC_Get_Count(ByVal xtable As String, ByVal xwhere As String,
                                   ByVal DefaultValue As Integer,
                                   ByRef DbError As Boolean, ByRef DebugMsg As String) As Integer
        If USE_MSSQL Or USE_FBSQL Then
            xwhere = Check_SQLSyntax(xwhere)
            If (USE_FBSQL) Then
                xtable = Check_SQLSyntax(xtable)
            End If
        End If
        ODBC_Get_Count = Get_Count(xtable, xwhere, DefaultValue, DbError, DebugMsg)
    End Function

    ''' <summary>
    ''' Chooses between a direct Get_CountX call and the threaded path. The optional xfield is the
    ''' count argument, "*" by default, and the threaded result comes back through recfound; xsql
    ''' here is only the text logged if the worker throws.
    ''' </summary>
    Private Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer,
                               ByRef DbError As Boolean, ByRef DebugMsg As String, Optional ByVal xfield As String = "*") As Integer
        If (CancelProgram) Then Get_Count = 0 : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsCountRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = xfield
            OdbcThreadData.xwhere = xwhere
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = "select count(" & xfield & ") from " & xtable
            If xwhere <> "" Then OdbcThreadData.xsql = OdbcThreadData.xsql & " " & xwhere
            OdbcThreadData.DefaultValue = DefaultValue
            OdbcThreadData.DbError = DbError
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim i As Integer
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ' Count, field and grid reads raise their worker to AboveNormal priority; the open,
            ' close and statement wrappers leave it at the default.
            t.Priority = ThreadPriority.AboveNormal
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            DbError = OdbcThreadData.DbError
            DebugMsg = OdbcThreadData.DebugMsg
            i = OdbcThreadData.recfound
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            Get_Count = i
            Exit Function
        End If
        Get_Count = Get_CountX(xtable, xwhere, DefaultValue, DbError, DebugMsg, xfield)
    End Function

    ''' <summary>
    ''' Runs "select count(xfield) from xtable [xwhere]" as a scalar; for example, xtable "orders"
    ''' and xwhere "where state=1" give "select count(*) from orders where state=1". On an ODBC
    ''' error i stays 0, the statement and error go to DebugMsg, and DbError is set.
    ''' </summary>
    Private Function Get_CountX(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer,
                                ByRef DbError As Boolean, ByRef DebugMsg As String, Optional ByVal xfield As String = "*") As Integer
        Dim Cmd As New OdbcCommand
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        If Not AssignConnection(Cmd) Then
            Get_CountX = 0
            Exit Function
        End If

        Dim sql As String

        sql = "select count(" & xfield & ") from " & xtable
        If xwhere <> "" Then sql = sql & " " & xwhere

        Cmd.CommandText = sql

        Dim x As Object
        Dim i As Integer
        Dim text As String

        Try
            Cmd.Prepare()
            x = Cmd.ExecuteScalar
            i = x
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, sql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            DbError = True
        End Try

        x = Nothing
        Cmd.Dispose()
        Cmd = Nothing

        ' Once the query has run, the result is never below DefaultValue. With DefaultValue 1, a
        ' count of 0 returns 1; with DefaultValue -1, both an empty table and a failed query
        ' return 0, because i starts at 0.
        Get_CountX = MaxI(i, DefaultValue)
    End Function

    ''' <summary>
    ''' Returns one value as text after rewriting the dialect of the field list and where text, and
    ''' of the table under USE_FBSQL. No order clause is passed, so when several rows match, the
    ''' database decides which row comes first.
    ''' </summary>
    Public Function ODBC_Get_Field(ByVal xtable As String, ByVal xfield As String,
                                   ByVal xwhere As String, ByRef DbError As Boolean,
                                   ByRef DebugMsg As String, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If (USE_FBSQL) Then
                xtable = Check_SQLSyntax(xtable)
            End If
        End If
        ODBC_Get_Field = Get_Field(xtable, xfield, xwhere, "", DbError, DebugMsg)
    End Function

    ''' <summary>
    ''' Direct or threaded dispatch to Get_FieldX. The slot's dest is sized (1,1) and pre-filled
    ''' with empty strings because OdbcExecThread writes the field value into dest(1,1), which is
    ''' read back as the result.
    ''' </summary>
    Private Function Get_Field(ByVal xtable As String, ByVal xfield As String,
                               ByVal xwhere As String, ByVal xorder As String, ByRef DbError As Boolean,
                               ByRef DebugMsg As String) As String
        If (CancelProgram) Then Get_Field = "" : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsFieldRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = xfield
            OdbcThreadData.xwhere = xwhere
            OdbcThreadData.xorder = xorder
            OdbcThreadData.xsql = "select " & xfield & " from " & xtable
            If xwhere <> "" Then OdbcThreadData.xsql = OdbcThreadData.xsql & " " & xwhere
            OdbcThreadData.DbError = DbError
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 1
            OdbcThreadData.maxcol = 1
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            OdbcThreadData.dest(0, 1) = ""
            OdbcThreadData.dest(1, 0) = ""
            OdbcThreadData.dest(1, 1) = ""
            Dim s As String
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            t.Priority = ThreadPriority.AboveNormal
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            DbError = OdbcThreadData.DbError
            DebugMsg = OdbcThreadData.DebugMsg
            s = OdbcThreadData.dest(1, 1)
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            Get_Field = s
            Exit Function
        End If
        Get_Field = Get_FieldX(xtable, xfield, xwhere, xorder, DbError, DebugMsg)
    End Function

    ''' <summary>
    ''' Builds "select xfield from xtable [xwhere] [xorder]" and returns the first column of the
    ''' first row, converted by ConvertType. It returns an empty string when no row matches, the
    ''' query fails or cancellation is set, and the other columns of that row are converted but
    ''' dropped.
    ''' </summary>
    Private Function Get_FieldX(ByVal xtable As String, ByVal xfield As String,
                                ByVal xwhere As String, ByVal xorder As String, ByRef DbError As Boolean,
                                ByRef DebugMsg As String) As String
        Dim rec As OdbcDataReader
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim dest() As String
        Dim x As Integer
        ReDim dest(0)
        dest(0) = ""

        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            Get_FieldX = ""
            Exit Function
        End If

        Dim sql As String

        sql = "select " & xfield & " from " & xtable
        If xwhere <> "" Then sql = sql & " " & xwhere
        If xorder <> "" Then sql = sql & " " & xorder

        Cmd.CommandText = sql

        Dim fields() As Object
        Dim fieldtypes() As String
        Dim fieldnames() As String
        Dim xi As Integer

        Try
            Cmd.Prepare()
            rec = Cmd.ExecuteReader()
            ' A result with no rows leaves dest as the one-element array holding an empty string,
            ' and that empty string is what gets returned.
            If Not rec.HasRows Then
                rec.Close()
                Exit Try
            End If
            ReDim fields(rec.FieldCount - 1)
            If rec.Read Then
                Dim xmax As Integer = rec.FieldCount - 1
                ReDim fieldtypes(xmax)
                ReDim fieldnames(xmax)
                ReDim dest(xmax)
                For x = 0 To xmax
                    fieldtypes(x) = UCase(rec.GetDataTypeName(x))
                    fieldnames(x) = rec.GetName(x)
                Next
                Erase fieldnames
                xi = rec.GetValues(fields)
                For x = 0 To xmax
                    text = ConvertType(fieldtypes(x), fields(x))
                    dest(x) = text
                Next
            End If
            rec.Close()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, sql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            DbError = True
        End Try

        If rec IsNot Nothing AndAlso Not rec.IsClosed Then rec.Close()
        rec = Nothing
        Cmd.Dispose()
        Cmd = Nothing

        Get_FieldX = dest(0)
    End Function

    ''' <summary>
    ''' Reads up to maxrec rows of up to maxcol columns into dest after dialect rewriting. It
    ''' refuses to start while an earlier call of this method on the same instance is still running,
    ''' and SqlMaxRows adds a row limit to the select list.
    ''' </summary>
    Public Function ODBC_ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String,
                                          ByVal xwhere As String, ByVal xorder As String,
                                          ByVal maxcol As Integer, ByVal maxrec As Integer,
                                          ByRef dest(,) As String, ByVal IgnoreRet As Integer,
                                          ByRef recfound As Integer, ByRef moredata As Boolean,
                                          ByRef DebugMsg As String,
                                          Optional ByVal lfdNr As Integer = 0,
                                          Optional ByVal SqlMaxRows As Integer = 0) As Boolean
        ' A Static local in an instance method, so the flag persists between calls on this
        ' instance. A second call made while the first is still waiting logs a message and returns
        ' False, and the Finally below clears the flag even if the read throws.
        Static Busy As Boolean
        If (Busy) Then
            Dim x As String
            x = "<Can't execute read(X)>" & vbCrLf & "<last reading from database still in progress>"
            DebugMsg = AddByCrLfTS(DebugMsg, x)
            ODBC_ReadXRowsXFields = False
            Exit Function
        End If
        Busy = True
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If (USE_FBSQL) Then
                xtable = Check_SQLSyntax(xtable)
            End If
        End If
        Dim SQLMS As String = "prepare S1 from select "
        ' With SqlMaxRows N, the limit goes into the field list. For example, with xfield
        ' "id,name" and N 50, USE_FBSQL gives "first 50 id,name"; otherwise, when xorder is empty,
        ' it becomes "order by id,name" (built before the prefix is added) and xfield becomes "top
        ' 50 id,name".
        If SqlMaxRows > 0 Then
            If USE_FBSQL Then
                SQLMS = SQLMS & "first " & SqlMaxRows & " " & xfield
                xfield = "first " & SqlMaxRows & " " & xfield
            Else
                SQLMS = SQLMS & "top " & SqlMaxRows & " " & xfield
                If xorder = "" Then
                    xorder = "order by " & xfield
                End If
                xfield = "top " & SqlMaxRows & " " & xfield
            End If
        Else
            SQLMS = SQLMS & xfield
        End If
        If xtable <> "" Then
            SQLMS = SQLMS & " from " & xtable
        End If
        If xwhere <> "" Then
            SQLMS = SQLMS & " " & xwhere
        End If
        If xorder <> "" Then
            SQLMS = SQLMS & " " & xorder
        End If
        Dim retval As Boolean
        Try
            If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec,
                                    dest, IgnoreRet, recfound, moredata, DebugMsg) Then
            Else
                retval = True
            End If
        Finally
            Busy = False
        End Try
        ODBC_ReadXRowsXFields = retval
    End Function

    ''' <summary>
    ''' Threaded path for grid reads. The caller's dest must already be dimensioned (maxrec,
    ''' maxcol): it is cleared over those bounds here and later filled by Array.Copy from the slot's
    ''' array of the same shape.
    ''' </summary>
    Private Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String,
                                      ByVal xwhere As String, ByVal xorder As String,
                                      ByVal maxcol As Integer, ByVal maxrec As Integer,
                                      ByRef dest(,) As String, ByVal IgnoreRet As Integer,
                                      ByRef recfound As Integer, ByRef moredata As Boolean,
                                      ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ReadXRowsXFields = False : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsSelectRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = xfield
            OdbcThreadData.xwhere = xwhere
            OdbcThreadData.xorder = xorder
            OdbcThreadData.xsql = "select " & xfield & " from " & xtable
            If xwhere <> "" Then OdbcThreadData.xsql = OdbcThreadData.xsql & " " & xwhere
            OdbcThreadData.maxcol = maxcol
            OdbcThreadData.maxrec = maxrec
            OdbcThreadData.IgnoreRet = IgnoreRet
            OdbcThreadData.DebugMsg = DebugMsg
            ReDim OdbcThreadData.dest(maxrec, maxcol)
            Dim x, y As Integer
            For y = 0 To maxrec
                For x = 0 To maxcol
                    dest(y, x) = ""
                Next
            Next
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            t.Priority = ThreadPriority.AboveNormal
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            ' Array.Copy treats both arrays as flat and copies as many elements as the slot array
            ' holds. A caller array with a different second dimension would receive the rows at
            ' shifted positions.
            Array.Copy(OdbcThreadData.dest, dest, OdbcThreadData.dest.Length)
            recfound = OdbcThreadData.recfound
            moredata = OdbcThreadData.moredata
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ReadXRowsXFields = retval
            Exit Function
        End If
        ReadXRowsXFields = ReadXRowsXFieldsX(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet,
                                             recfound, moredata, DebugMsg)
    End Function

    ''' <summary>
    ''' Fills dest one-based: result row r goes to dest(r, ·) and result column c to dest(·, c),
    ''' with row 0 and column 0 left as empty strings. Returns True when the query ran, even with no
    ''' rows, and False on an ODBC error or when AssignConnection refuses; the local ok marks an
    ''' error, not success.
    ''' </summary>
    Private Function ReadXRowsXFieldsX(ByVal xtable As String, ByVal xfield As String,
                                       ByVal xwhere As String, ByVal xorder As String,
                                       ByVal maxcol As Integer, ByVal maxrec As Integer,
                                       ByRef dest(,) As String, ByVal IgnoreRet As Integer,
                                       ByRef recfound As Integer, ByRef moredata As Boolean,
                                       ByRef DebugMsg As String) As Boolean
        ' Both limits must be at least 1; otherwise run-time error 5 is raised and the lines after
        ' it are not reached.
        If (maxrec < 1) OrElse (maxcol < 1) Then
            Err.Raise(5)
            ReadXRowsXFieldsX = False
            Exit Function
        End If

        Dim rec As OdbcDataReader
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim ok As Boolean
        Dim x, y As Integer
        For y = 0 To maxrec
            For x = 0 To maxcol
                dest(y, x) = ""
            Next
        Next
        recfound = 0
        moredata = False
        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            ReadXRowsXFieldsX = False
            Exit Function
        End If

        Dim sql As String

        sql = "select " & xfield & " from " & xtable
        If xwhere <> "" Then sql = sql & " " & xwhere
        If xorder <> "" Then sql = sql & " " & xorder

        Cmd.CommandText = sql

        Dim fields() As Object
        Dim fields2() As String
        Dim fieldtypes() As String
        Dim fieldnames() As String
        Dim xi As Integer

        Dim iFieldCount As Integer
        Dim i As Integer
        Dim t As String

        Try
            Cmd.Prepare()
            rec = Cmd.ExecuteReader()
            If Not rec.HasRows Then
                rec.Close()
                Exit Try
            End If
            ReDim fields(rec.FieldCount - 1)
            ReDim fields2(0)
            fields2(0) = ""
            ReDim fieldtypes(0)
            fieldtypes(0) = ""
            ReDim fieldnames(0)
            fieldnames(0) = ""
            x = -1
            ' x is the zero-based index of the row just read. With maxrec 3 and five result rows,
            ' rows one to three go to dest(1..3,·); the fourth Read makes x equal 3, x steps back
            ' to 2, moredata is set and recfound becomes 3. With two rows the loop ends by itself,
            ' x is 1, recfound is 2 and moredata stays False.
            Do While rec.Read()
                x = x + 1

                If x = maxrec Then
                    x = x - 1
                    moredata = True
                    Exit Do
                ElseIf (x = 0) Then
                    iFieldCount = rec.FieldCount - 1
                    ReDim fieldtypes(iFieldCount)
                    ReDim fieldnames(iFieldCount)
                    For i = 0 To iFieldCount
                        fieldtypes(i) = UCase(rec.GetDataTypeName(i))
                        fieldnames(i) = rec.GetName(i)
                    Next
                    Erase fieldnames
                End If
                xi = rec.GetValues(fields)
                For y = 0 To iFieldCount
                    t = ConvertType(fieldtypes(y), fields(y))
                    ' Only the first maxcol result columns are stored: with maxcol 2 and four
                    ' columns, columns one and two go to dest(·,1) and dest(·,2). The conversion
                    ' runs before the check, so the value at index maxcol is converted but not
                    ' stored.
                    If y >= maxcol Then Exit For
                    dest(x + 1, y + 1) = t
                Next
            Loop
            rec.Close()
            ' Skipped when the result has no rows (the Exit Try above), which leaves recfound at
            ' the 0 set before the query.
            recfound = x + 1
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, sql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            ok = True
        End Try

        If rec IsNot Nothing AndAlso Not rec.IsClosed Then rec.Close()
        rec = Nothing
        Cmd.Dispose()
        Cmd = Nothing

        If (Not ok) Then
            ReadXRowsXFieldsX = True
            Exit Function
        End If

        ReadXRowsXFieldsX = False
    End Function

    ''' <summary>
    ''' Deletes after dialect rewriting of the statement text. xtable is passed on, but the
    ''' IgnoreRet 100100 path takes the table from xsql itself.
    ''' </summary>
    Public Function ODBC_ExecDeleteStatement(ByVal xtable As String, ByVal xsql As String,
                                              ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                              ByVal DoCommit As Boolean,
                                              ByRef DebugMsg As String) As Boolean
        If (USE_MSSQL Or USE_FBSQL) Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecDeleteStatement = ExecDeleteStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' The same threaded dispatch as the other wrappers. The results copied back are IgnoreRetDone,
    ''' DebugMsg and the success flag, but not DbError.
    ''' </summary>
    Private Function ExecDeleteStatement(ByVal xtable As String, ByVal xsql As String,
                                         ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                         ByVal DoCommit As Boolean,
                                         ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ExecDeleteStatement = False : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsDeleteRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = ""
            OdbcThreadData.xwhere = ""
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = xsql
            OdbcThreadData.IgnoreRet = IgnoreRet
            OdbcThreadData.DoCommit = DoCommit
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            IgnoreRetDone = OdbcThreadData.IgnoreRetDone
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ExecDeleteStatement = retval
            Exit Function
        End If
        ExecDeleteStatement =
                ExecDeleteStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Runs one delete inside the shared transaction. When IgnoreRet is 100100, it first counts the
    ''' rows the delete would touch and skips the delete when there are none. Returns True on
    ''' success or skip, and False on an error, a failed pre-count or cancellation.
    ''' </summary>
    Private Function ExecDeleteStatementX(ByVal xtable As String, ByVal xsql As String,
                                          ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                          ByVal DoCommit As Boolean,
                                          ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim i As Integer
        Dim ok As Boolean
        ' The table name is read from character 13 up to the next space, and everything after that
        ' space becomes the where text. For example, "delete from orders where id=5" gives xtable
        ' "orders" and s2 "where id=5", so the pre-count runs "select count(*) from orders where
        ' id=5"; the statement must start with "delete from " and a single space.
        If (IgnoreRet = 100100) Then
            Dim recfound As Integer
            Dim c As String
            xtable = ""
            Dim s2 As String = ""
            For i = 13 To Len(xsql)
                c = Mid(xsql, i, 1)
                If c = " " Then s2 = Mid(xsql, i + 1) : Exit For
                xtable = xtable + c
            Next
            recfound = Get_CountX(xtable, s2, 0, ok, DebugMsg)
            ' Get_CountX sets ok on a count error, and the function then exits with its default
            ' False before running the delete. A count of 0 instead reports success with
            ' IgnoreRetDone set.
            If (ok) Then Exit Function
            If (recfound = 0) Then
                IgnoreRetDone = True
                ExecDeleteStatementX = True
                Exit Function
            End If
            IgnoreRet = 100
        End If

        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            ExecDeleteStatementX = False
            Exit Function
        End If
        Cmd.CommandText = xsql

        Dim a As Integer

        Try
            Cmd.Prepare()
            a = Cmd.ExecuteNonQuery()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, xsql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            ok = True
        End Try

        ' An error rolls back the whole shared transaction, including earlier uncommitted
        ' statements. Success commits only when DoCommit is set; otherwise the transaction stays
        ' open for the next command.
        If (ok) Then
            Call ODBC_Rollback(DebugMsg)
        ElseIf (DoCommit) Then
            Call ODBC_Commit(DebugMsg)
        End If

        Cmd.Dispose()
        Cmd = Nothing

        If (Not ok) Then
            ExecDeleteStatementX = True
            Exit Function
        End If

        ExecDeleteStatementX = False
    End Function

    ''' <summary>
    ''' Inserts after dialect rewriting. Unlike delete and update, the insert worker has no
    ''' IgnoreRet pre-count.
    ''' </summary>
    Public Function ODBC_ExecInsertStatement(ByVal xtable As String, ByVal xsql As String,
                                              ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                              ByVal DoCommit As Boolean,
                                              ByRef DebugMsg As String) As Boolean
        If (USE_MSSQL Or USE_FBSQL) Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecInsertStatement = ExecInsertStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Threaded or direct dispatch to ExecInsertStatementX, copying back IgnoreRetDone, DebugMsg
    ''' and the success flag.
    ''' </summary>
    Private Function ExecInsertStatement(ByVal xtable As String, ByVal xsql As String,
                                         ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                         ByVal DoCommit As Boolean,
                                         ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ExecInsertStatement = False : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsInsertRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = ""
            OdbcThreadData.xwhere = ""
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = xsql
            OdbcThreadData.IgnoreRet = IgnoreRet
            OdbcThreadData.DoCommit = DoCommit
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            IgnoreRetDone = OdbcThreadData.IgnoreRetDone
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ExecInsertStatement = retval
            Exit Function
        End If
        ExecInsertStatement =
                ExecInsertStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Executes the insert text as given and returns True on success. On an ODBC error the
    ''' statement and message are logged and the shared transaction is rolled back, and the function
    ''' returns False.
    ''' </summary>
    Private Function ExecInsertStatementX(ByVal xtable As String, ByVal xsql As String,
                                          ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                          ByVal DoCommit As Boolean,
                                          ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim ok As Boolean

        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            ExecInsertStatementX = False
            Exit Function
        End If
        Cmd.CommandText = xsql

        Dim a As Integer

        Try
            Cmd.Prepare()
            a = Cmd.ExecuteNonQuery()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, xsql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            ok = True
        End Try

        If (ok) Then
            Call ODBC_Rollback(DebugMsg)
        ElseIf (DoCommit) Then
            Call ODBC_Commit(DebugMsg)
        End If

        Cmd.Dispose()
        Cmd = Nothing

        If (Not ok) Then
            ExecInsertStatementX = True
            Exit Function
        End If

        ExecInsertStatementX = False
    End Function

    ''' <summary>
    ''' Updates after dialect rewriting. With IgnoreRet 100100, the update worker counts the
    ''' matching rows first.
    ''' </summary>
    Public Function ODBC_ExecUpdateStatement(ByVal xtable As String, ByVal xsql As String,
                                              ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                              ByVal DoCommit As Boolean,
                                              ByRef DebugMsg As String) As Boolean
        If (USE_MSSQL Or USE_FBSQL) Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecUpdateStatement = ExecUpdateStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Threaded or direct dispatch to ExecUpdateStatementX, copying back IgnoreRetDone, DebugMsg
    ''' and the success flag.
    ''' </summary>
    Private Function ExecUpdateStatement(ByVal xtable As String, ByVal xsql As String,
                                         ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                         ByVal DoCommit As Boolean,
                                         ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ExecUpdateStatement = False : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsUpdateRequest = True
            OdbcThreadData.xtable = xtable
            OdbcThreadData.xfield = ""
            OdbcThreadData.xwhere = ""
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = xsql
            OdbcThreadData.IgnoreRet = IgnoreRet
            OdbcThreadData.DoCommit = DoCommit
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            IgnoreRetDone = OdbcThreadData.IgnoreRetDone
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ExecUpdateStatement = retval
            Exit Function
        End If
        ExecUpdateStatement =
                ExecUpdateStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Runs one update. With IgnoreRet 100100, it first counts the rows matching the update's where
    ''' text and, when none match, skips the update and returns True with IgnoreRetDone set.
    ''' </summary>
    Private Function ExecUpdateStatementX(ByVal xtable As String, ByVal xsql As String,
                                          ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean,
                                          ByVal DoCommit As Boolean,
                                          ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim i As Integer
        Dim ok As Boolean
        If (IgnoreRet = 100100) Then
            Dim recfound As Integer
            Dim c As String
            xtable = ""
            Dim s2 As String = ""
            ' The table name starts at character 8, after "update ", and ends at the next space;
            ' the where text is found by searching a lowercase copy for " where " from that point.
            ' For example, "update orders set a=1 where id=5" gives xtable "orders" and s2 "where
            ' id=5".
            For i = 8 To Len(xsql)
                c = Mid(xsql, i, 1)
                If c = " " Then
                    c = LCase(xsql)
                    Dim idx As Integer = InStr(i, c, " where ", vbTextCompare)
                    ' If no " where " follows the table name, s2 stays empty and the pre-count
                    ' covers the whole table.
                    If idx <= i Then
                        Exit For
                    End If
                    s2 = Mid(xsql, idx + 1)
                    Exit For
                End If
                xtable = xtable + c
            Next
            recfound = Get_CountX(xtable, s2, 0, ok, DebugMsg)
            If (ok) Then Exit Function
            If (recfound = 0) Then
                IgnoreRetDone = True
                ExecUpdateStatementX = True
                Exit Function
            End If
            IgnoreRet = 100
        End If

        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            ExecUpdateStatementX = False
            Exit Function
        End If
        Cmd.CommandText = xsql

        Dim a As Integer

        Try
            Cmd.Prepare()
            a = Cmd.ExecuteNonQuery()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, xsql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            ok = True
        End Try

        If (ok) Then
            Call ODBC_Rollback(DebugMsg)
        ElseIf (DoCommit) Then
            Call ODBC_Commit(DebugMsg)
        End If

        Cmd.Dispose()
        Cmd = Nothing

        If (Not ok) Then
            ExecUpdateStatementX = True
            Exit Function
        End If

        ExecUpdateStatementX = False
    End Function

    ''' <summary>
    ''' Runs any statement text after dialect rewriting, with the same commit and rollback handling
    ''' as the other statement calls. It takes no table argument and has no pre-count.
    ''' </summary>
    Public Function ODBC_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer,
                                          ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean,
                                          ByRef DebugMsg As String) As Boolean
        If (USE_MSSQL Or USE_FBSQL) Then
            xsql = Check_SQLSyntax(xsql)
        End If
        ODBC_ExecSqlStatement = ExecSqlStatement(xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Direct or threaded dispatch to ExecSqlStatementX, copying back IgnoreRetDone, DebugMsg and
    ''' the success flag.
    ''' </summary>
    Private Function ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer,
                                      ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean,
                                      ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ExecSqlStatement = False : Exit Function
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsSqlRequest = True
            OdbcThreadData.xtable = ""
            OdbcThreadData.xfield = ""
            OdbcThreadData.xwhere = ""
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = xsql
            OdbcThreadData.IgnoreRet = IgnoreRet
            OdbcThreadData.DoCommit = DoCommit
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            IgnoreRetDone = OdbcThreadData.IgnoreRetDone
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ExecSqlStatement = retval
            Exit Function
        End If
        ExecSqlStatement =
                ExecSqlStatementX(xsql, IgnoreRet, IgnoreRetDone, DoCommit, DebugMsg)
    End Function

    ''' <summary>
    ''' Executes xsql as a non-query in the shared transaction and returns True on success. It
    ''' returns False when AssignConnection refuses under cancellation, or after logging and rolling
    ''' back on an ODBC error.
    ''' </summary>
    Private Function ExecSqlStatementX(ByVal xsql As String, ByVal IgnoreRet As Integer,
                                       ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean,
                                       ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim text As String
        Dim ok As Boolean

        Dim Cmd As New OdbcCommand
        If Not AssignConnection(Cmd) Then
            ExecSqlStatementX = False
            Exit Function
        End If
        Cmd.CommandText = xsql

        Dim a As Integer

        Try
            Cmd.Prepare()
            a = Cmd.ExecuteNonQuery()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            DebugMsg = AddByCrLfTS(DebugMsg, xsql)
            text = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, text)
            ok = True
        End Try

        If (ok) Then
            Call ODBC_Rollback(DebugMsg)
        ElseIf (DoCommit) Then
            Call ODBC_Commit(DebugMsg)
        End If

        Cmd.Dispose()
        Cmd = Nothing

        If (Not ok) Then
            ExecSqlStatementX = True
            Exit Function
        End If

        ExecSqlStatementX = False
    End Function

    ''' <summary>
    ''' Closes the connection, either directly or on a worker thread. Unlike the other entry points
    ''' it ignores CancelProgram, so the connection can still be closed after a cancel.
    ''' </summary>
    Public Function ODBC_CloseDatabase(ByVal dsn As String, ByRef DebugMsg As String) As Boolean
        If RunAsThread Then
            Do While ThreadInProgress
                DoEvents()
            Loop
            Dim PrevData As OdbcThreadDataStruc = OdbcThreadData
            OdbcThreadData = Nothing
            OdbcThreadData.IsCloseRequest = True
            OdbcThreadData.xtable = ""
            OdbcThreadData.xfield = ""
            OdbcThreadData.xwhere = ""
            OdbcThreadData.xorder = ""
            OdbcThreadData.xsql = "CloseDatabase: " + dsn
            OdbcThreadData.DebugMsg = DebugMsg
            OdbcThreadData.maxrec = 0
            OdbcThreadData.maxcol = 0
            ReDim OdbcThreadData.dest(OdbcThreadData.maxrec, OdbcThreadData.maxcol)
            OdbcThreadData.dest(0, 0) = ""
            Dim retval As Boolean
            Dim t As New Thread(AddressOf OdbcExecThread)
            t.IsBackground = IsBackground
            ThreadInProgress = True
            t.Start()
            Do While ThreadInProgress
                DoEvents()
            Loop
            DebugMsg = OdbcThreadData.DebugMsg
            retval = OdbcThreadData.ok
            t = Nothing
            OdbcThreadData.Dispose()
            OdbcThreadData = PrevData
            ODBC_CloseDatabase = retval
            Exit Function
        End If
        ODBC_CloseDatabase = CloseDatabaseX(DebugMsg)
    End Function

    ''' <summary>
    ''' Closes and drops the connection; with no connection object it just reports success. The
    ''' pending transaction is dropped without a commit call, so uncommitted work is not committed
    ''' here.
    ''' </summary>
    Private Function CloseDatabaseX(ByRef DebugMsg As String) As Boolean
        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim x As String
        Dim result As Boolean

        result = True
        If OdbcCon Is Nothing Then
            CloseDatabaseX = True
            Exit Function
        End If
        Try
            OdbcCon.Close()
        Catch ex As OdbcException
            With ex
                ErrNr = .ErrorCode
                ErrMsg = .Message
            End With
            SqlState = GetOdbcSQLState(ErrMsg)
            x = "ODBC-Error: " & SqlState & " - " & ErrMsg
            DebugMsg = AddByCrLfTS(DebugMsg, x)
            OdbcCon = Nothing
            result = False
        End Try
        ' The connection and the transaction are both cleared whether or not Close succeeded, so
        ' the next open needs ODBC_Init first.
        OdbcCon = Nothing
        Transaction = Nothing

        CloseDatabaseX = result
    End Function

    ''' <summary>
    ''' Commits the shared transaction. With no transaction there is nothing to do and the result is
    ''' True, and a commit error is logged and gives False. After an attempt, the transaction is
    ''' disposed and cleared, so the next command starts a new one.
    ''' </summary>
    Public Function ODBC_Commit(ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ODBC_Commit = False : Exit Function

        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim x As String
        Dim result As Boolean

        result = True
        If (Transaction Is Nothing) Then
            ODBC_Commit = True
            Exit Function
        End If
        ' A completed transaction no longer has a connection, so the commit is tried only on one
        ' still bound to it; either way it is disposed and cleared below.
        If Not (Transaction.Connection Is Nothing) Then
            Try
                Transaction.Commit()
            Catch ex As OdbcException
                With ex
                    ErrNr = .ErrorCode
                    ErrMsg = .Message
                End With
                SqlState = GetOdbcSQLState(ErrMsg)
                DebugMsg = AddByCrLfTS(DebugMsg, "Commit")
                x = "ODBC-Error: " & SqlState & " - " & ErrMsg
                DebugMsg = AddByCrLfTS(DebugMsg, x)
                result = False
            End Try
        End If
        Transaction.Dispose()
        Transaction = Nothing

        ODBC_Commit = result
    End Function

    ''' <summary>
    ''' Rolls back the shared transaction, undoing every uncommitted statement since the last commit
    ''' or rollback. It handles a missing transaction, cancellation and errors the same way as
    ''' ODBC_Commit.
    ''' </summary>
    Public Function ODBC_Rollback(ByRef DebugMsg As String) As Boolean
        If (CancelProgram) Then ODBC_Rollback = False : Exit Function

        Dim ErrNr As Integer
        Dim ErrMsg As String, SqlState As String
        Dim x As String
        Dim result As Boolean

        result = True
        If (Transaction Is Nothing) Then
            ODBC_Rollback = True
            Exit Function
        End If
        If Not (Transaction.Connection Is Nothing) Then
            Try
                Transaction.Rollback()
            Catch ex As OdbcException
                With ex
                    ErrNr = .ErrorCode
                    ErrMsg = .Message
                End With
                SqlState = GetOdbcSQLState(ErrMsg)
                DebugMsg = AddByCrLfTS(DebugMsg, "Rollback")
                x = "ODBC-Error: " & SqlState & " - " & ErrMsg
                DebugMsg = AddByCrLfTS(DebugMsg, x)
                result = False
            End Try
        End If
        Transaction.Dispose()
        Transaction = Nothing

        ODBC_Rollback = result
    End Function

End Class
