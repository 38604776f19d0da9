' Accepts embedded-SQL-style command strings and routes them either to the hli_ functions or, in
' ODBC mode, to one of several ODBCFCT4 connection objects held in a slot array. With Option
' Compare Text, keyword tests such as "COMMIT" and the InStr searches are case-insensitive.
' wsqlexec collapses repeated spaces, splits the command into words and dispatches on the word
' count and the first word to a private helper. The helpers work on the slot indexed by xCon, the
' current connection: START USING DATABASE fills a slot and makes it current, SET CONNECTION
' switches slots, and STOP USING DATABASE disconnects. Errors are stored through wsqllasterror and
' returned as codes; a later wsqllasterror call supplies the message text. Set_ODBC_Mode must be
' called before the ODBC path is used.
Option Compare Text
Imports System
Imports System.Runtime.InteropServices
<ProgId("HLIFCT4_NET.HLIFCT4")> _
Public Class HLIFCT4
    ''' <summary>
    ''' Slots are used as 1 to MAX_XCON, so at most 8 connections can be open at once.
    ''' </summary>
    Const MAX_XCON = 8

    ''' <summary>
    ''' Declared with upper bound MAX_XCON, so there are 9 elements (0 to 8). Every loop starts at
    ''' 1, which leaves slot 0 empty and lets xCon = 0 mean there is no current connection.
    ''' </summary>
    Dim OdbcFctObj(MAX_XCON) As ODBCFCT4
    ''' <summary>
    ''' Pending error code. It is set when wsqllasterror receives a nonzero third argument. The next
    ''' plain wsqllasterror call reports it once and then resets it to 0.
    ''' </summary>
    Dim InternalErr As Integer = 0
    ''' <summary>
    ''' Index of the current slot in OdbcFctObj. It is 0 until a START or SET CONNECTION sets it,
    ''' and every helper refuses with SQLE_DATABASE_NOT_ACTIVE while it is 0.
    ''' </summary>
    Dim xCon As Integer = 0
    Dim USE_ODBC As Boolean = False
    ''' <summary>
    ''' The MSSQL and FBSQL flags are copied into each ODBCFCT4 only when START creates it, so
    ''' changing them later affects only connections started afterwards.
    ''' </summary>
    Dim USE_MSSQL As Boolean = False
    Dim USE_FBSQL As Boolean = False

    Public Sub New()
        Call Initialize_Class()
    End Sub
    <ComVisible(False)> _
    Private Sub Initialize_Class()
    End Sub
    ''' <summary>
    ''' Switches the routing for every public entry point. When UseODBC is False, commands, field
    ''' reads and error text go to the hli_ functions and the connection slots are not touched.
    ''' </summary>
    Public Sub Set_ODBC_Mode(ByVal UseODBC As Boolean, ByVal UseMSSQL As Boolean, ByVal UseFBSQL As Boolean)
        USE_ODBC = UseODBC
        USE_MSSQL = UseMSSQL
        USE_FBSQL = UseFBSQL
    End Sub
    ''' <summary>
    ''' Returns 0 or the code produced by the helper. Errors found here or in a helper are recorded
    ''' through wsqllasterror, so the caller can ask for the matching message right after a nonzero
    ''' result.
    ''' </summary>
    Public Function wsqlexec(ByVal HliCmd As String) As Integer
        If Not USE_ODBC Then
            wsqlexec = hli_wsqlexec(HliCmd)
            Exit Function
        End If

        ' Runs of spaces are collapsed so that Split gives one token per word, for example "OPEN
        ' C1" becomes "OPEN C1" with two tokens. A leading or trailing space still produces an
        ' empty token, which raises the count.
        Dim SqlCmd As String = HliCmd
        Do
            If InStr(1, SqlCmd, "  ") = 0 Then Exit Do
            SqlCmd = Replace(SqlCmd, "  ", " ")
        Loop
        ' Split always returns at least one element, so an empty command becomes one empty token
        ' and ends in the bad-syntax branch of the one-word case.
        Dim CmdArray As String() = Split(SqlCmd, " ")
        Dim CmdCount As Integer = UBound(CmdArray) + 1
        Dim rCode As Integer

        ' The word count selects the command form, for example "FETCH C1" has 2 words, "FETCH
        ' ABSOLUTE 5 C1" has 4 and "DECLARE C1 CURSOR FOR S1" has 5, so the same first word can
        ' lead to different helpers.
        Select Case CmdCount
            Case 0
                rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                wsqlexec = rCode
                Exit Function

            ' Transaction commands are single words and act only on the current connection.
            Case 1
                '*** Command manual-commit, rollback, autocommit
                Select Case CmdArray(0)
                    Case "COMMIT"
                        If xCon = 0 Then
                            rCode = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
                        Else
                            rCode = OdbcFctObj(xCon).CommitCommand("", "")
                        End If

                    Case "ROLLBACK"
                        If xCon = 0 Then
                            rCode = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
                        Else
                            rCode = OdbcFctObj(xCon).RollbackCommand("")
                        End If

                    Case "AUTOCOMMIT_ON"
                        If xCon = 0 Then
                            rCode = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
                        Else
                            rCode = OdbcFctObj(xCon).SwitchAutoCommit(True)
                        End If

                    Case "AUTOCOMMIT_OFF"
                        If xCon = 0 Then
                            rCode = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
                        Else
                            rCode = OdbcFctObj(xCon).SwitchAutoCommit(False)
                        End If

                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select


            Case 2
                '*** Command CLOSE <cursor>
                Select Case CmdArray(0)
                    Case "CLOSE"
                        rCode = Close_Cursor(CmdArray(1))
                        '*** Command FETCH <cursor> 
                    Case "FETCH"
                        rCode = Fetch_Cursor(CmdArray(1))
                        '*** Command OPEN <cursor>
                    Case "OPEN"
                        rCode = Open_Cursor(CmdArray(1))
                        '*** Command DESCRIBE <cursor>
                    Case "DESCRIBE"
                        rCode = Describe_Cursor(CmdArray(1))
                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select

            ' A three-word EXECUTE is "EXECUTE IMMEDIATE <sql>" with a one-word SQL text. SET with
            ' three words means SET CONNECTION.
            Case 3
                '   Command Types
                '   1. DROP <entryname>
                '   2. EXECUTE <stmtname>
                '   3. SET CONNECTION <conname>

                Select Case CmdArray(0)
                    Case "DROP"
                        rCode = Drop_Statement(CmdArray)
                    Case "EXECUTE"
                        ' The original HliCmd is passed, not the space-collapsed copy, so the SQL
                        ' after IMMEDIATE keeps its own spacing.
                        rCode = Execute_Statement(HliCmd)
                    Case "SET"
                        rCode = Set_Connection(CmdArray)
                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select

            ' FETCH here is "FETCH ABSOLUTE <n> <cursor>", PREPARE is "PREPARE <stmt> FROM <sql>"
            ' and STOP is "STOP USING DATABASE <con>". A four- or five-word SET is not SET
            ' CONNECTION and goes to Set_Identity.
            Case 4
                Select Case CmdArray(0)
                    Case "EXECUTE"
                        rCode = Execute_Statement(HliCmd)
                    Case "FETCH"
                        rCode = Fetch_CursorAbsolute(CmdArray)
                    Case "PREPARE"
                        rCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "STOP"
                        rCode = Stop_Database(CmdArray)
                    Case "SET"
                        rCode = Set_Identity(HliCmd)
                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select

            Case 5
                Select Case CmdArray(0)
                    Case "DECLARE"
                        rCode = Declare_Cursor(CmdArray)
                    Case "EXECUTE"
                        rCode = Execute_Statement(HliCmd)
                    Case "PREPARE"
                        rCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "SET"
                        rCode = Set_Identity(HliCmd)
                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select

            ' Six or more words: START needs at least 11, which Start_Database checks itself.
            ' EXECUTE and PREPARE land here whenever their SQL text is long.
            Case Else
                Select Case CmdArray(0)
                    Case "EXECUTE"
                        rCode = Execute_Statement(HliCmd)
                    Case "PREPARE"
                        rCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "START"
                        rCode = Start_Database(CmdArray, CmdCount, HliCmd)
                    Case Else
                        rCode = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
                End Select

        End Select

        wsqlexec = rCode
    End Function

    ''' <summary>
    ''' Reads one column of the current row from the current connection into buf. Four known codes
    ''' are recorded as InternalErr so that wsqllasterror returns its fixed text. Any other nonzero
    ''' code is returned unchanged, and wsqllasterror then asks the connection for its message.
    ''' </summary>
    Public Function wsqlgetfield(ByVal Curs As String, ByVal Index As Integer, _
                                 ByRef ind As Short, ByRef buf As String, ByVal BufLen As Integer) As Integer
        If Not USE_ODBC Then
            wsqlgetfield = hli_wsqlgetfield(Curs, Index, ind, buf, BufLen)
            Exit Function
        End If

        Dim FctError As Integer
        If xCon = 0 Then
            wsqlgetfield = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        FctError = OdbcFctObj(xCon).GetField(Curs, Index, ind, buf, BufLen)
        If FctError = 0 Then
            wsqlgetfield = 0
        ElseIf FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            wsqlgetfield = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            wsqlgetfield = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        ElseIf FctError = SQLE_NOT_ENOUGH_HOST_VARS Then
            '(cursor missing values)
            wsqlgetfield = wsqllasterror("", 0, SQLE_NOT_ENOUGH_HOST_VARS)
        ElseIf FctError = SQLE_TRUNCATED Then
            wsqlgetfield = wsqllasterror("", 0, SQLE_TRUNCATED)
        Else
            wsqlgetfield = FctError
        End If

    End Function


    ''' <summary>
    ''' Has no hli_ counterpart: outside ODBC mode it returns SQLE_NOT_IMPLEMENTED without recording
    ''' it. In ODBC mode it fills BufArray from the current row, with the same error mapping as
    ''' wsqlgetfield.
    ''' </summary>
    Public Function wsqlgetfields(ByVal Curs As String, ByVal FieldCount As Integer, _
                                  ByRef BufArray As String(), ByVal BufLen As Integer) As Integer

        If Not USE_ODBC Then
            wsqlgetfields = SQLE_NOT_IMPLEMENTED
            Exit Function
        End If
        If xCon = 0 Then
            wsqlgetfields = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        Dim FctError As Integer = OdbcFctObj(xCon).GetFields(Curs, FieldCount, BufArray, BufLen)
        If FctError = 0 Then
            wsqlgetfields = 0
        ElseIf FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            wsqlgetfields = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            wsqlgetfields = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        ElseIf FctError = SQLE_NOT_ENOUGH_HOST_VARS Then
            '(cursor missing values)
            wsqlgetfields = wsqllasterror("", 0, SQLE_NOT_ENOUGH_HOST_VARS)
        ElseIf FctError = SQLE_TRUNCATED Then
            wsqlgetfields = wsqllasterror("", 0, SQLE_TRUNCATED)
        Else
            wsqlgetfields = FctError
        End If

    End Function
    ''' <summary>
    ''' Three roles in ODBC mode. A nonzero SetInternalErr stores that code and returns it without
    ''' touching buf; this is how every helper reports an error. A call without it hands out any
    ''' pending internal error's text, or otherwise asks the current connection. The ODBC-mode
    ''' message texts end with Chr(0).
    ''' </summary>
    Public Function wsqllasterror(ByRef buf As String, ByVal BufLen As Integer, _
                                  Optional ByRef SetInternalErr As Integer = 0) As Integer
        If Not USE_ODBC Then
            Return hli_wsqllasterror(buf, BufLen)
        ElseIf SetInternalErr <> 0 Then
            ' Callers pass "" as buf here; it is only a placeholder, because this branch writes
            ' nothing to it.
            InternalErr = SetInternalErr
            Return InternalErr
        ElseIf InternalErr <> 0 Then
            Select Case InternalErr
                Case SQLE_HLI_CONNECTION_IN_USE
                    buf = "Connection in use" & Chr(0)
                Case SQLE_HLI_BAD_STATEMENT
                    buf = "Statement not found" & Chr(0)
                Case SQLE_HLI_BAD_SYNTAX
                    buf = "Invalid command syntax" & Chr(0)
                Case SQLE_NOT_ENOUGH_HOST_VARS
                    buf = "Not enough values for host variables" & Chr(0)
                Case SQLE_CURSOR_NOT_OPEN
                    buf = "Cursor not open" & Chr(0)
                Case SQLE_CURSOR_ALREADY_OPEN
                    buf = "Cursor already open" & Chr(0)
                Case SQLE_CURSOR_NOT_DECLARED
                    buf = "Cursor not declared" & Chr(0)
                Case SQLE_NOT_IMPLEMENTED
                    buf = "Function not implemented" & Chr(0)
                Case SQLE_STILL_ACTIVE_CONNECTIONS
                    buf = "Still active connections" & Chr(0)
                Case SQLE_CONNECTION_NOT_FOUND
                    buf = "Connection not found" & Chr(0)
                Case SQLE_TOO_MANY_CONNECTIONS
                    buf = "Too many connections" & Chr(0)
                Case SQLE_NOT_CONNECTED
                    buf = "Not connected" & Chr(0)
                Case SQLE_NO_MEMORY
                    buf = "No memory" & Chr(0)
                Case SQLE_DATABASE_NOT_ACTIVE
                    buf = "Database not active" & Chr(0)
                Case SQLE_TRUNCATED
                    buf = "Value truncated" & Chr(0)

                Case Else
                    buf = "Unknown internal error " & InternalErr & Chr(0)
            End Select
            wsqllasterror = InternalErr
            InternalErr = 0
            Exit Function

        ElseIf xCon = 0 Then
            buf = "No error" & Chr(0)
            wsqllasterror = 0
            Exit Function
        Else
            ' The code and the text come from the current connection's own last error.
            wsqllasterror = OdbcFctObj(xCon).GetErrMsg(buf)
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Passes an info request straight to the current connection. Outside ODBC mode it returns
    ''' SQLE_HLI_BAD_SYNTAX without recording it, so wsqllasterror will not describe it.
    ''' </summary>
    Public Function odbc32_SQLGetInfo(ByVal fInfoType As Short, ByRef InfoData As String) As Integer
        If Not USE_ODBC Then
            odbc32_SQLGetInfo = SQLE_HLI_BAD_SYNTAX
            Exit Function
        ElseIf xCon = 0 Then
            odbc32_SQLGetInfo = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        odbc32_SQLGetInfo = OdbcFctObj(xCon).GetSqlInfo(fInfoType, InfoData)
    End Function

    <ComVisible(False)> _
    Private Function Fetch_CursorAbsolute(ByVal CmdArray As String()) As Integer
        ' Expects "FETCH ABSOLUTE <n> <cursor>". For example, "FETCH ABSOLUTE 25 C1" gives
        ' FetchValue "25" and xCurs "C1", and Val turns the position into 25.
        If CmdArray(1) <> "ABSOLUTE" Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        If xCon = 0 Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        Dim xCurs As String = CmdArray(3)
        Dim FetchValue As String = CmdArray(2)
        If Not IsNumeric(FetchValue) Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If

        Dim FctError As Integer = OdbcFctObj(xCon).FetchCursorAbsolute(xCurs, Val(FetchValue))
        ' Only the not-declared and not-open codes are turned into internal errors. Every other
        ' result, success included, goes back as the connection returned it.
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Fetch_CursorAbsolute = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            Fetch_CursorAbsolute = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        Else
            Fetch_CursorAbsolute = FctError
        End If
    End Function

    <ComVisible(False)> _
    Private Function Fetch_Cursor(ByVal Curs As String) As Integer
        Dim FctError As Integer
        If xCon = 0 Then
            Fetch_Cursor = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        ' Advances the named cursor by one row. Other results, such as an end-of-data code from
        ' the connection, pass through unchanged.
        FctError = OdbcFctObj(xCon).FetchCursor(Curs)
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Fetch_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            Fetch_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        Else
            Fetch_Cursor = FctError
        End If
    End Function

    <ComVisible(False)> _
    Private Function Describe_Cursor(ByVal Curs As String) As Integer
        Dim FctError As Integer
        If xCon = 0 Then
            Describe_Cursor = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        ' Describes the columns of the named cursor, with the same two error mappings as the fetch
        ' helpers.
        FctError = OdbcFctObj(xCon).DescribeCursor(Curs)
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Describe_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            Describe_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        Else
            Describe_Cursor = FctError
        End If
    End Function

    <ComVisible(False)> _
    Private Function Drop_Statement(ByVal CmdArray As String()) As Integer
        ' Expects "DROP STATEMENT <name>", where token 2 is the prepared statement to drop. Cursor
        ' errors from the connection are mapped the same way as for cursor commands.
        If CmdArray(1) <> "STATEMENT" Then
            Drop_Statement = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        If xCon = 0 Then
            Drop_Statement = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        Dim FctError As Integer = OdbcFctObj(xCon).DropStatement(CmdArray(2))
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Drop_Statement = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            Drop_Statement = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        Else
            Drop_Statement = FctError
        End If
    End Function

    <ComVisible(False)> _
    Private Function Close_Cursor(ByVal Curs As String) As Integer
        Dim FctError As Integer
        If xCon = 0 Then
            Close_Cursor = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        ' Closes the named cursor; afterwards it can be reopened with OPEN.
        FctError = OdbcFctObj(xCon).CloseCursor(Curs)
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Close_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_NOT_OPEN Then
            '(cursor not open)
            Close_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_OPEN)
        Else
            Close_Cursor = FctError
        End If
    End Function

    <ComVisible(False)> _
    Private Function Open_Cursor(ByVal Curs As String) As Integer
        Dim FctError As Integer
        If xCon = 0 Then
            Open_Cursor = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        ' Here the connection can report "already open" instead of "not open", so that code is
        ' mapped to its own message.
        FctError = OdbcFctObj(xCon).OpenCursor(Curs)
        If FctError = SQLE_CURSOR_NOT_DECLARED Then
            '(cursor not declared)
            Open_Cursor = wsqllasterror("", 0, SQLE_CURSOR_NOT_DECLARED)
        ElseIf FctError = SQLE_CURSOR_ALREADY_OPEN Then
            '(cursor already open)
            Open_Cursor = wsqllasterror("", 0, SQLE_CURSOR_ALREADY_OPEN)
        Else
            Open_Cursor = FctError
        End If

    End Function

    <ComVisible(False)> _
    Private Function Declare_Cursor(ByVal CmdArray As String()) As Integer
        Dim Curs, SelStmt As String
        Dim FctError As Integer

        ' Expects "DECLARE <cursor> CURSOR FOR <stmt>". Token 4 is the name of a statement set up
        ' earlier by PREPARE, not SQL text.
        If CmdArray(2) <> "CURSOR" Then
            Declare_Cursor = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        If CmdArray(3) <> "FOR" Then
            Declare_Cursor = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        If xCon = 0 Then
            Declare_Cursor = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        Curs = CmdArray(1)
        SelStmt = CmdArray(4)

        FctError = OdbcFctObj(xCon).DeclareCursor(SelStmt, Curs)
        ' DeclareCursor uses 0 for failure and nonzero for success, the reverse of the codes
        ' returned here. A 0 is therefore reported as SQLE_HLI_BAD_STATEMENT (statement not
        ' found).
        If FctError = 0 Then
            Declare_Cursor = wsqllasterror("", 0, SQLE_HLI_BAD_STATEMENT)
        Else
            Declare_Cursor = 0
        End If


    End Function

    <ComVisible(False)> _
    Private Function Prepare_Statement(ByVal Stmt As String, ByVal HliCmd As String) As Integer
        Dim SqlCmd As String
        ' The search runs on the original command from position 10, past "PREPARE ". For "PREPARE
        ' S1 FROM SELECT a FROM t", " FROM " is found at 11, and 11 + 6 = 17 is where "SELECT a
        ' FROM t" starts. Only the first " FROM " counts, so a FROM inside the SQL is kept.
        Dim xPos As Integer = InStr(10, HliCmd, " FROM ")
        If xPos = 0 Then
            Prepare_Statement = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If

        xPos = xPos + 6
        If xCon = 0 Then
            Prepare_Statement = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        SqlCmd = Mid(HliCmd, xPos)
        ' PrepareStatement also uses 0 for failure, which is reported as SQLE_NO_MEMORY.
        If OdbcFctObj(xCon).PrepareStatement(Stmt, SqlCmd) = 0 Then
            Prepare_Statement = wsqllasterror("", 0, SQLE_NO_MEMORY)
        Else
            Prepare_Statement = 0
        End If
    End Function

    ''' <summary>
    ''' Opens a new connection in a free slot and makes it current. With exactly 11 words every
    ''' value is one token: 3 is the DSN, 5 the connection name, 7 the user and 10 the password.
    ''' With more words, the user and password are cut out of the original text, so they may contain
    ''' spaces.
    ''' </summary>
    <ComVisible(False)> _
    Private Function Start_Database(ByVal CmdArray As String(), ByVal CmdCount As Integer, _
                                    ByVal HliCmd As String) As Integer

        'Expected Syntax:
        'START USING DATABASE <dsn> AS <con name> USER <user> IDENTIFIED BY <passw>

        Dim UserName As String
        Dim Password As String
        Dim rCode As Integer
        Dim xPos, xEnd, xBy, xDb, xAs As Integer

        'Default Mode uses the ODBC DSN as connect string
        Dim PtrMode As Boolean = False

        'Pick up the DSN (aka DBNAME), ConName and connect options
        If CmdCount < 11 Then GoTo NoMatch
        If CmdArray(1) <> "USING" Then GoTo NoMatch
        If CmdArray(2) <> "DATABASE" Then GoTo NoMatch

        ' If token 4 is not AS or token 6 is not USER, the DSN itself must contain spaces. PtrMode
        ' then recovers the DSN and connection name from the text, which needs more than 11 words.
        If CmdArray(4) <> "AS" Or CmdArray(6) <> "USER" Then
            If CmdCount = 11 Then GoTo NoMatch
            PtrMode = True
        End If

        ' The user is the text between " USER " and " IDENTIFIED ". The password is everything
        ' after " BY " to the end of the command, so a password such as "p w" is kept whole.
        If CmdCount > 11 Then
            'Find USER <username>
            xPos = InStr(30, HliCmd, " USER ")
            If xPos = 0 Then GoTo NoMatch
            xPos = xPos + 6
            xEnd = InStr(xPos + 2, HliCmd, " IDENTIFIED ")
            If xEnd = 0 Then GoTo NoMatch
            '
            'Find IDENTIFIED BY <passw>
            xBy = InStr(xEnd + 11, HliCmd, " BY ")
            If xBy = 0 Then GoTo NoMatch
            xBy = xBy + 4
            UserName = Mid(HliCmd, xPos, xEnd - xPos)
            Password = Mid(HliCmd, xBy)

            If PtrMode Then
                'CmdArray(3) is not yet set here
                'Find DATABASE <dbname>
                xDb = InStr(12, HliCmd, " DATABASE ")
                If xDb = 0 Then GoTo NoMatch
                xDb = xDb + 10
                xAs = InStr(30, HliCmd, " AS ")
                If xAs = 0 Then GoTo NoMatch
                ' CmdArray(3) is overwritten with the full DSN between " DATABASE " and " AS ", so
                ' the later slot code can read it at the same index in both forms.
                CmdArray(3) = Mid(HliCmd, xDb, xAs - xDb)
                '
                'Find the ODBC ConnName
                xAs = xAs + 4
                ' Steps back from the user name to the start of " USER ", so the connection name
                ' ends just before that keyword.
                xPos = xPos - 6
                CmdArray(5) = Mid(HliCmd, xAs, xPos - xAs)
            End If
        Else
            If CmdArray(8) <> "IDENTIFIED" Then GoTo NoMatch
            If CmdArray(9) <> "BY" Then GoTo NoMatch
            UserName = CmdArray(7)
            Password = CmdArray(10)
        End If


        'Connection Name must not already exist
        Dim xIndex As Integer
        ' A connection name may be open only once. Stopped or failed slots have ConName cleared,
        ' so they do not block reuse of the name.
        For xIndex = 1 To MAX_XCON
            If Not OdbcFctObj(xIndex) Is Nothing Then
                If OdbcFctObj(xIndex).ConName = CmdArray(5) Then
                    Start_Database = wsqllasterror("", 0, SQLE_HLI_CONNECTION_IN_USE)
                    Exit Function
                End If
            End If
        Next xIndex

        'Use first available slot in ODBCFCT4 Array
        For xIndex = 1 To MAX_XCON
            If Not OdbcFctObj(xIndex) Is Nothing Then
                If OdbcFctObj(xIndex).DsnName = "" Then
                    OdbcFctObj(xIndex) = Nothing
                End If
            End If
            If OdbcFctObj(xIndex) Is Nothing Then
                ' xCon points at the new slot before the connect attempt, so that slot becomes
                ' current whether or not the connection succeeds.
                xCon = xIndex
                OdbcFctObj(xIndex) = New ODBCFCT4
                OdbcFctObj(xIndex).DsnName = CmdArray(3)
                OdbcFctObj(xIndex).ConName = CmdArray(5)
                OdbcFctObj(xIndex).UseMSSQL = USE_MSSQL
                OdbcFctObj(xIndex).UseFBSQL = USE_FBSQL

                rCode = OdbcFctObj(xIndex).ConnectDatabase(UserName, Password)
                ' Only results 0 and 1 keep the slot as connected. Any other result blanks the
                ' names so that the next START can reclaim the slot; the code itself is returned
                ' unchanged.
                If rCode <> 0 AndAlso rCode <> 1 Then
                    OdbcFctObj(xIndex).DsnName = ""
                    OdbcFctObj(xIndex).ConName = ""
                End If
                Start_Database = rCode
                Exit Function

            End If
        Next xIndex

        ' Reached only when all MAX_XCON slots hold live, named connections.
        Start_Database = wsqllasterror("", 0, SQLE_TOO_MANY_CONNECTIONS)
        Exit Function

NoMatch:
        Start_Database = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)

    End Function

    <ComVisible(False)> _
    Private Function Stop_Database(ByVal CmdArray As String()) As Integer
        Dim ConName As String

        ' Expects "STOP USING DATABASE <con>". Only the current connection may be stopped; naming
        ' another open one gives SQLE_STILL_ACTIVE_CONNECTIONS.
        If CmdArray(1) = "USING" AndAlso CmdArray(2) = "DATABASE" Then

            If xCon = 0 Then
                Stop_Database = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
                Exit Function
            End If
            ConName = CmdArray(3)
            Dim xIndex As Integer
            For xIndex = 1 To MAX_XCON
                If Not OdbcFctObj(xIndex) Is Nothing Then
                    If OdbcFctObj(xIndex).ConName = ConName Then
                        If xIndex <> xCon Then
                            Stop_Database = wsqllasterror("", 0, SQLE_STILL_ACTIVE_CONNECTIONS)
                            Exit Function
                        End If
                        ' The slot object is kept with blank names and xCon is not changed. The
                        ' next START reclaims the slot through its blank DsnName.
                        Stop_Database = OdbcFctObj(xIndex).DisconnectDatabase
                        OdbcFctObj(xIndex).DsnName = ""
                        OdbcFctObj(xIndex).ConName = ""
                        Exit Function
                    End If
                End If
            Next xIndex
            Stop_Database = wsqllasterror("", 0, SQLE_CONNECTION_NOT_FOUND)
        Else
            Stop_Database = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
        End If
    End Function

    <ComVisible(False)> _
    Private Function Set_Connection(ByVal CmdArray As String()) As Integer
        Dim ConName As String
        ' Expects "SET CONNECTION <con>". On a match, the function exits without assigning a
        ' result, so it returns 0.
        If CmdArray(1) <> "CONNECTION" Then
            Set_Connection = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        ConName = CmdArray(2)
        Dim xIndex As Integer
        For xIndex = 1 To MAX_XCON
            If Not OdbcFctObj(xIndex) Is Nothing Then
                If OdbcFctObj(xIndex).ConName = ConName Then
                    xCon = xIndex
                    Exit Function
                End If
            End If
        Next xIndex

        Set_Connection = wsqllasterror("", 0, SQLE_CONNECTION_NOT_FOUND)

    End Function

    <ComVisible(False)> _
    Private Function Set_Identity(ByVal HliCmd As String) As Integer
        If xCon = 0 Then
            Set_Identity = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If
        ' The whole original command, including the leading SET, is sent to the connection as an
        ' SQL statement.
        Set_Identity = OdbcFctObj(xCon).ExecuteStatement(HliCmd)
    End Function

    <ComVisible(False)> _
    Private Function Execute_Statement(ByVal HliCmd As String) As Integer
        Dim SqlCmd As String
        ' For "EXECUTE IMMEDIATE DELETE FROM t", " IMMEDIATE " is found at 8, and 8 + 11 = 19 is
        ' where "DELETE FROM t" begins. An EXECUTE without IMMEDIATE is a syntax error.
        Dim xPos As Integer = InStr(8, HliCmd, " IMMEDIATE ")
        If xPos = 0 Then
            Execute_Statement = wsqllasterror("", 0, SQLE_HLI_BAD_SYNTAX)
            Exit Function
        End If
        xPos = xPos + 11
        If xCon = 0 Then
            Execute_Statement = wsqllasterror("", 0, SQLE_DATABASE_NOT_ACTIVE)
            Exit Function
        End If

        SqlCmd = Mid(HliCmd, xPos)
        Execute_Statement = OdbcFctObj(xCon).ExecuteStatement(SqlCmd)
    End Function

    ''' <summary>
    ''' Lets each existing connection object run its own QueryUnload, then drops the reference so
    ''' that every slot is empty.
    ''' </summary>
    Public Sub QueryUnload()
        Dim xIndex As Integer
        For xIndex = 1 To MAX_XCON
            If Not OdbcFctObj(xIndex) Is Nothing Then
                OdbcFctObj(xIndex).QueryUnload()
                OdbcFctObj(xIndex) = Nothing
            End If
        Next xIndex
    End Sub

End Class
