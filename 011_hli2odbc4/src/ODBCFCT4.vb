' Wraps the ODBC call-level API for one database connection: ConnectDatabase allocates the
' environment and connection handles and turns autocommit off, and DisconnectDatabase releases
' everything in reverse order. Named SQL statements live in three fixed slots. PrepareStatement
' stores the text, DeclareCursor attaches a cursor name, and OpenCursor executes it and sizes one
' byte buffer per column. FetchCursor or FetchCursorAbsolute binds those buffers pinned and
' fetches a row, and GetField or GetFields copies the bytes out as strings. Every failing ODBC
' call goes through Set_ErrInfo, which reads the driver's diagnostic records, maps native codes
' and collects text through PutErrMsg until GetErrMsg returns and clears it. Results are integer
' codes: 0 for success, 1 for success with info, 100 for no data, and other values for errors.
Option Compare Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Holds one connection and three statement slots; with Option Compare Text in force, every =
''' comparison of statement names, cursor names and SQLSTATEs in this class ignores case, so a
''' cursor named c3 takes the same path as C3.
''' </summary>
Friend Class ODBCFCT4

    ''' <summary>
    ''' Largest bound column buffer in bytes, 8192 data bytes plus 2; OpenCursor caps every column
    ''' at this size and the shared single-column buffer always uses it.
    ''' </summary>
    Private Const MAX_BUFLEN_8k As Integer = 8192 + 2
    ''' <summary>
    ''' Highest slot index; SqlStmt has elements 0 to 3 and every lookup scans 1 to 3, leaving
    ''' element 0 unused.
    ''' </summary>
    Private Const MAX_STMT As Integer = 3
    ''' <summary>
    ''' One entry per prepared statement, holding its name, SQL text, cursor name, ODBC handle,
    ''' column count and column buffers; a handle of 0 means the cursor is not open.
    ''' </summary>
    Private SqlStmt(MAX_STMT) As StmtType
    ''' <summary>
    ''' Used instead of per-column buffers when the cursor is named "C3" and has exactly one column;
    ''' there is one such buffer for all slots.
    ''' </summary>
    Private buf_8k As BufType_8k
    Private HliCon As String = ""
    Private OdbcDsn As String = ""
    ''' <summary>
    ''' Accumulated diagnostics, filled by PutErrMsg and read and reset by GetErrMsg.
    ''' </summary>
    Private xSqlFct As String = ""
    Private xSqlState As String = ""
    Private xSqlErr As String = ""
    ''' <summary>
    ''' SQLSTATE shown in the GetErrMsg header; PutErrMsg decides which state wins.
    ''' </summary>
    Private xSqlStateX As String = ""
    ''' <summary>
    ''' Key of the previous PutErrMsg call, used to drop an immediately repeated message.
    ''' </summary>
    Private LastSqlErrMsg As String = ""
    ''' <summary>
    ''' Environment and connection handles; 0 means not allocated, which DisconnectDatabase checks
    ''' before freeing and restores afterwards.
    ''' </summary>
    Private SqlEnv As IntPtr = IntPtr.Zero
    Private SqlDbc As IntPtr = IntPtr.Zero
    Private LastSqlNErr As Integer = 0
    Private SQL_NULL_DBC As IntPtr = IntPtr.Zero
    Private SQL_NULL_STMT As IntPtr = IntPtr.Zero
    Private ErrMsgCnt As Integer = 0
    ''' <summary>
    ''' Set only after the driver connect succeeds; decides whether DisconnectDatabase commits and
    ''' calls SQLDisconnect.
    ''' </summary>
    Private DbConnected As Boolean = False
    ''' <summary>
    ''' Driver flags set through UseMSSQL and UseFBSQL; with neither set, the remaining driver
    ''' branch is taken in Set_ErrInfo and ConvertToUnicodeSQL.
    ''' </summary>
    Private USE_MSSQL As Boolean = False
    Private USE_FBSQL As Boolean = False
    ''' <summary>
    ''' When True, wide column types (-9, -8) are bound as SQL_C_WCHAR with doubled buffers and
    ''' decoded two bytes per character, and literals containing characters above 255 are rewritten.
    ''' </summary>
    Private USE_UNICODE As Boolean = True



    ''' <summary>
    ''' Adds one diagnostic to the running message. The first message is kept in separate fields,
    ''' the second folds both into xSqlErr as blocks of function, newline and "state - text"
    ''' separated by blank lines, and later ones are appended. LastSqlNErr takes the first code,
    ''' then any later code whose state is non-empty and not a 01xxx warning.
    ''' </summary>
    Private Sub PutErrMsg(ByVal SqlFct As String, ByVal SqlState As String, ByVal SqlErr As String, ByVal NErr As Integer)
        Dim ErrMsg As String
        ErrMsg = SqlFct & SqlState & SqlErr
        ' Skips a message identical to the one just recorded; any different message in between
        ' lets it be recorded again.
        If ErrMsg = LastSqlErrMsg Then Exit Sub
        ErrMsgCnt = ErrMsgCnt + 1
        If ErrMsgCnt = 1 Then
            xSqlFct = SqlFct
            xSqlState = SqlState
            xSqlErr = SqlErr
            LastSqlNErr = NErr
        ElseIf ErrMsgCnt = 2 Then
            xSqlErr = xSqlFct & vbCrLf & xSqlState & " - " & xSqlErr & vbCrLf & vbCrLf
            xSqlErr = xSqlErr & SqlFct & vbCrLf & SqlState & " - " & SqlErr
            If SqlState <> "" Then
                If Mid(SqlState, 1, 2) <> "01" Then LastSqlNErr = NErr
            End If
        Else
            xSqlErr = xSqlErr & vbCrLf & vbCrLf & SqlFct & vbCrLf & SqlState & " - " & SqlErr
            If SqlState <> "" Then
                If Mid(SqlState, 1, 2) <> "01" Then LastSqlNErr = NErr
            End If
        End If
        ' The header state is the first one seen, later replaced by any non-empty state except
        ' 01000; e.g. 01000 then 23000 gives 23000, while 23000 then 01000 keeps 23000.
        If xSqlStateX = "" Then
            xSqlStateX = SqlState
        ElseIf SqlState <> "" Then
            If SqlState <> "01000" Then xSqlStateX = SqlState
        End If
        LastSqlErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Turns a driver-filled buffer into a string by cutting at the first NUL, returning empty when
    ''' the NUL comes first; without any NUL it only trims trailing spaces, the padding of a
    ''' fixed-length buffer.
    ''' </summary>
    Private Function Remove0(ByVal s1 As String) As String
        Dim x As String
        Dim remove0X As Integer
        x = s1
        remove0X = InStr(1, x, vbNullChar)
        If remove0X > 0 Then
            If remove0X = 1 Then
                Remove0 = ""
            Else
                Remove0 = Mid$(x, 1, remove0X - 1)
            End If
        Else
            Remove0 = RTrim(x)
        End If
    End Function


    ''' <summary>
    ''' Converts an ODBC return code into this class's result code and records diagnostics. For
    ''' SQL_ERROR (-1) and SQL_SUCCESS_WITH_INFO (1) it reads the diagnostic records with SQLError,
    ''' and the other codes get a fixed message. Returns -1 unless a record supplies a code, 100 for
    ''' SQL_NO_DATA, and 0 when a record's state equals IgnoreState.
    ''' </summary>
    Private Function Set_ErrInfo(ByVal rcode As Short, ByVal dbc As IntPtr, ByVal Stmt As IntPtr, ByVal SqlFct As String, Optional ByVal IgnoreState As String = "") As Integer
        Dim errState, errMeldung As String
        Dim errRc As Short
        Dim errBuf As New VB6.FixedLengthString(6)
        Dim errMsg As New VB6.FixedLengthString(1024 + 1)
        Dim errNat As Integer
        Dim errMsgLen As Short
        Dim cCnt As Integer
        Set_ErrInfo = -1
        Select Case rcode
            Case -1, 1 'SQL_ERROR, SQL_SUCCESS_WITH_INFO
                Do
                    cCnt = cCnt + 1
                    ' Assigning to the fixed-length string pads it with spaces to 1025 characters;
                    ' 1024 is passed as the buffer size so one character stays spare.
                    errMsg.Value = " "
                    ' Each call returns the next diagnostic record for the handles given;
                    ' SQL_NO_DATA (100) ends the loop.
                    errRc = SQLError(SqlEnv, dbc, Stmt, errBuf.Value, errNat, errMsg.Value, Len(errMsg.Value) - 1, errMsgLen)
                    Select Case errRc
                        Case 0 'SQL_SUCCESS
                            errState = Remove0(errBuf.Value)
                            ' Native codes are remapped per driver flag only for SQL_ERROR, into
                            ' the codes the rest of this class returns; records from
                            ' SQL_SUCCESS_WITH_INFO skip this remapping.
                            If rcode = -1 Then
                                If USE_MSSQL Then
                                    If errState = "23000" Then
                                        errNat = -193
                                    End If
                                ElseIf USE_FBSQL Then
                                    If errNat = -902 And errState = "08004" Then
                                        If InStr(1, errMsg.Value, "Your user name and password are not defined", CompareMethod.Text) > 0 Then
                                            errNat = -103
                                        End If
                                    ElseIf errNat = -803 And errState = "23000" Then
                                        errNat = -193
                                    ElseIf errNat = -530 And errState = "23000" Then
                                        errNat = -198
                                    ElseIf errNat = -204 And errState = "42S02" Then
                                        errNat = -141
                                    End If

                                Else

                                    If errNat = -308 Then errNat = SQLE_NOT_CONNECTED
                                End If
                            End If
                            ' A record without a native code gets one from its state: 01S03 and
                            ' 01004 map to named codes, any other state to -1.
                            If errNat = 0 Then
                                Select Case errState
                                    Case "01S03"
                                        errNat = SQLE_NOTFOUND
                                    Case "01004"
                                        errNat = SQLE_TRUNCATED
                                    Case Else
                                        errNat = -1
                                End Select
                            End If
                            ' The first record sets the result; later records replace it only when
                            ' their state is not a 01xxx warning, so an error after a warning
                            ' wins. E.g. records 01004 then 23000 return the 23000 record's code.
                            If cCnt = 1 Then
                                Set_ErrInfo = errNat
                            ElseIf Mid$(errState, 1, 2) <> "01" Then
                                Set_ErrInfo = errNat
                            End If
                            ' A record whose state equals IgnoreState forces the result to 0 and
                            ' is not recorded; a later non-warning record can still overwrite that
                            ' 0.
                            If errState = IgnoreState Then
                                Set_ErrInfo = 0
                            Else
                                ' Bracketed driver and server prefixes are removed once each,
                                ' matched case-insensitively, and then a leading ": " left behind
                                ' is cut off.
                                errMeldung = Remove0(errMsg.Value)
                                If USE_MSSQL Then
                                    errMeldung = Replace(errMeldung, "[Microsoft][ODBC SQL Server Driver]", "", 1, 1, CompareMethod.Text)
                                    errMeldung = Replace(errMeldung, "[SQL Server]", "", 1, 1, CompareMethod.Text)
                                ElseIf USE_FBSQL Then
                                    errMeldung = Replace(errMeldung, "[ODBC Firebird Driver]", "", 1, 1, CompareMethod.Text)
                                    errMeldung = Replace(errMeldung, "[Firebird]", "", 1, 1, CompareMethod.Text)
                                Else
                                    errMeldung = Replace(errMeldung, "[Sybase][ODBC Driver]", "", 1, 1, CompareMethod.Text)
                                    errMeldung = Replace(errMeldung, "[Adaptive Server Anywhere]", "", 1, 1, CompareMethod.Text)
                                    errMeldung = Replace(errMeldung, "[SQL Anywhere]", "", 1, 1, CompareMethod.Text)
                                End If
                                If Left(errMeldung, 2) = ": " Then errMeldung = Mid(errMeldung, 3)
                                PutErrMsg(SqlFct, errState, errMeldung, errNat)
                            End If
                        ' No more records, so the result built so far is returned without the
                        ' extra message below.
                        Case 100
                            Exit Function
                        Case Else
                            ' Any other SQLError result stops reading and is recorded as a
                            ' separate message that names that return code.
                            Exit Do
                    End Select
                Loop
                '--------- Noch weitere Messages --------------------
                PutErrMsg(SqlFct, "", "SQLError() - Error: " & errRc, -1)
                '----------------------------------------------------
            Case -2
                ' SQL_INVALID_HANDLE; like the next two cases it is recorded with state S1000 and
                ' returns -1.
                Set_ErrInfo = -1
                PutErrMsg(SqlFct, "S1000", "INVALID HANDLE", -1)

            Case 2
                Set_ErrInfo = -1
                PutErrMsg(SqlFct, "S1000", "STILL EXECUTING", -1)

            Case 99
                Set_ErrInfo = -1
                PutErrMsg(SqlFct, "S1000", "NEED DATA", -1)

            ' SQL_NO_DATA is returned as 100 and also recorded, so GetErrMsg afterwards shows a
            ' 02000 message, for example after the last row has been fetched.
            Case 100
                Set_ErrInfo = 100
                PutErrMsg(SqlFct, "02000", "No data found", 100)

            Case Else
                Set_ErrInfo = -1
                PutErrMsg(SqlFct, "S1000", "UNKNOWN ERROR: " & rcode, -1)
        End Select
    End Function

    ''' <summary>
    ''' Copies one fetched column from its bound byte buffer into buf and ends the value with a NUL;
    ''' buf must already be at least BufLen characters long, since Mid$ writes in place and cannot
    ''' grow it. Returns SQLE_TRUNCATED when the bound buffer or BufLen cut the value, and ind then
    ''' receives the character count before the BufLen cut.
    ''' </summary>
    Private Function ByteArrayToBuf(ByVal StmtIndex As Integer, ByVal cCol As Integer, ByRef ind As Short, ByRef buf As String, ByVal BufLen As Integer) As Integer
        Dim xlen1, rlen1 As Integer
        Dim ColType As Short
        Dim k As Integer
        Dim EbcBuf As Integer
        Dim iStmt As Integer = StmtIndex
        Dim IsUnicode As Boolean
        ind = 0
        Dim rc As Integer = 0
        ' The single-column "C3" cursor reads the shared buffer, whose size is taken as
        ' MAX_BUFLEN_8k.
        If SqlStmt(iStmt).Curs = "C3" And SqlStmt(iStmt).Cols = 1 Then
            rlen1 = buf_8k.rLen
            xlen1 = MAX_BUFLEN_8k
        Else
            ColType = SqlStmt(iStmt).buf(cCol).sqlType
            Select Case ColType
                ' SQL_WVARCHAR (-9) and SQL_WCHAR (-8) columns are bound as wide characters when
                ' USE_UNICODE is set, so their byte counts are halved below.
                Case -9, -8
                    IsUnicode = USE_UNICODE
            End Select
            rlen1 = SqlStmt(iStmt).buf(cCol).rLen
            xlen1 = SqlStmt(iStmt).buf(cCol).bLen
        End If
        ' rLen comes from ReadBoundLengths. -4 is SQL_NO_TOTAL, an unknown length, so the buffer
        ' minus its 2 spare bytes is used. -1 is SQL_NULL_DATA and 0 an empty value; both yield a
        ' leading NUL and return 0.
        If rlen1 = -4 Then
            EbcBuf = xlen1 - 2
        ElseIf rlen1 = -1 Then
            Mid$(buf, 1, 1) = vbNullChar
            Return (rc)
        ElseIf rlen1 < 1 Then
            Mid$(buf, 1, 1) = vbNullChar
            Return (rc)
        Else
            ' The driver's length counts the whole value, so an rLen at or above the buffer size
            ' means the bound buffer held only part of it.
            If rlen1 >= xlen1 Then
                rc = SQLE_TRUNCATED
                EbcBuf = xlen1
            Else
                EbcBuf = rlen1
            End If
        End If
        If IsUnicode = True Then
            EbcBuf = EbcBuf \ 2
        End If
        ' ind gets the count limited to 15 bits so it fits a Short; e.g. 300 available characters
        ' with BufLen 100 copies 100 and sets ind to 300.
        If EbcBuf > BufLen Then
            rc = SQLE_TRUNCATED
            ind = CShort(EbcBuf And 32767)
            EbcBuf = BufLen
        End If
        If SqlStmt(iStmt).Curs = "C3" And SqlStmt(iStmt).Cols = 1 Then
            CopyArrayToString(buf, buf_8k.b, EbcBuf)
        ElseIf IsUnicode = True Then
            Dim nrByte As Integer = 2 * EbcBuf
            Dim j As Integer = 1
            Dim BLen As Integer
            ' Decodes little-endian UTF-16 with j on the high byte of each pair: bytes 0x41, 0x00
            ' give 0x00*256 + 0x41, the character A.
            Do While j <= nrByte
                BLen = SqlStmt(iStmt).buf(cCol).b(j)
                BLen = BLen * 256
                BLen = BLen + SqlStmt(iStmt).buf(cCol).b(j - 1)
                k = k + 1
                Mid$(buf, k, 1) = CType(ChrW(BLen), String)
                j = j + 2
            Loop
        Else
            CopyArrayToString(buf, SqlStmt(iStmt).buf(cCol).b, EbcBuf)
        End If
        ' When the copy filled a string of exactly BufLen characters, the NUL replaces the last
        ' copied character so the string need not grow; otherwise it goes just after the data.
        If EbcBuf = BufLen AndAlso buf.Length = BufLen Then
            Mid$(buf, EbcBuf, 1) = vbNullChar
        Else
            Mid$(buf, EbcBuf + 1, 1) = vbNullChar
        End If
        Return (rc)
    End Function


    ''' <summary>
    ''' Multi-column form of ByteArrayToBuf for single-byte data. It copies columns 1 to FieldCount
    ''' into BufArray(1) to BufArray(FieldCount) under the same NULL, truncation and NUL rules,
    ''' without wide decoding or an indicator. Returns SQLE_TRUNCATED if any column was cut.
    ''' </summary>
    Private Function ByteArraysToBufArrays(ByVal StmtIndex As Integer, ByVal FieldCount As Integer, ByRef BufArray() As String, ByVal BufLen As Integer) As Integer
        Dim xlen1, rlen1 As Integer
        Dim EbcBuf As Integer
        Dim i As Integer
        Dim iStmt As Integer = StmtIndex
        Dim rc As Integer = 0
        For i = 1 To FieldCount
            rlen1 = SqlStmt(iStmt).buf(i).rLen
            xlen1 = SqlStmt(iStmt).buf(i).bLen
            ' SQL_NO_TOTAL takes the whole bound buffer here, its 2 spare bytes included.
            If rlen1 = -4 Then
                EbcBuf = xlen1
            ElseIf rlen1 = -1 Then
                Mid$(BufArray(i), 1, 1) = vbNullChar
                Continue For
            ElseIf rlen1 < 1 Then
                Mid$(BufArray(i), 1, 1) = vbNullChar
                Continue For
            Else
                If rlen1 >= xlen1 Then
                    rc = SQLE_TRUNCATED
                    EbcBuf = xlen1
                Else
                    EbcBuf = rlen1
                End If
            End If
            If EbcBuf > BufLen Then
                rc = SQLE_TRUNCATED
                EbcBuf = BufLen
            End If
            CopyArrayToString(BufArray(i), SqlStmt(iStmt).buf(i).b, EbcBuf)
            ' Unlike ByteArrayToBuf this does not check the string length; the NUL always
            ' overwrites the last character when the copy reached BufLen.
            If EbcBuf = BufLen Then
                Mid$(BufArray(i), EbcBuf, 1) = vbNullChar
            Else
                Mid$(BufArray(i), EbcBuf + 1, 1) = vbNullChar
            End If
        Next
        Return (rc)
    End Function

    ''' <summary>
    ''' Selects the driver-specific branches for error mapping, message cleanup and literal
    ''' conversion; Set_ErrInfo reads the flag at the time of each error, so it must be set before
    ''' connecting for connect errors to be mapped.
    ''' </summary>
    Public Property UseFBSQL() As Boolean
        Get
            Return USE_FBSQL
        End Get
        Set(ByVal Value As Boolean)
            USE_FBSQL = Value
        End Set
    End Property


    Public Property UseMSSQL() As Boolean
        Get
            Return USE_MSSQL
        End Get
        Set(ByVal Value As Boolean)
            USE_MSSQL = Value
        End Set
    End Property
    Public Property DsnName() As String
        Get
            Return OdbcDsn
        End Get
        Set(ByVal Value As String)
            ' Only the first colon becomes a hyphen, so a:b:c becomes a-b:c; ConnectDatabase puts
            ' the result into the connection string as the DSN.
            OdbcDsn = Replace(Value, ":", "-", 1, 1, CompareMethod.Text)
        End Set
    End Property
    ''' <summary>
    ''' Stored and returned unchanged; no other member of this class reads it.
    ''' </summary>
    Public Property ConName() As String
        Get
            Return HliCon
        End Get
        Set(ByVal Value As String)
            HliCon = Value
        End Set
    End Property

    Private Function Sql_CloseStmt(ByVal Stmt As IntPtr) As Integer
        Dim SqlRes As Short
        'SQLFreeStmt(SQL_CLOSE)
        'Closes the cursor associated with Stmt (if any) and discards all pending results. 
        'I/O errors are ignored when closing a cursor. The application should call SQLError() if 
        'it wants to see whether an I/O error occured while closing the cursor.

        'SQLFreeStmt(SQL_UNBIND)
        'Releases all column buffers bound by SQLBindCol() for the given statement.
        'Calling SQLFreeStmt() with the SQL_UNBIND option is equivalent to calling SQLBindCol() with 
        'ColumnNumber == 0 for all columns that are bound on the given statement.
        SqlRes = SQLFreeStmt(Stmt, SQL_CLOSE)
        ' If closing fails, the unbind step is skipped and the close error's code is returned.
        If SqlRes <> 0 Then
            Return Set_ErrInfo(SqlRes, SqlDbc, Stmt, "SQLFreeStmt(SQL_CLOSE)")
        End If

        SqlRes = SQLFreeStmt(Stmt, SQL_UNBIND)
        If SqlRes <> 0 Then
            Return Set_ErrInfo(SqlRes, SqlDbc, Stmt, "SQLFreeStmt(SQL_UNBIND)")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Frees a statement handle and sets the caller's variable to 0 even when the free fails, so a
    ''' slot reads as not open afterwards. IgnoreState lets callers silence one expected state from
    ''' the free.
    ''' </summary>
    Private Function Sql_DropStmt(ByRef Stmt As IntPtr, Optional ByVal IgnoreState As String = "") As Integer
        Dim SqlRes As Short
        'SQLFreeStmt(SQL_DROP)

        SqlRes = SQLFreeStmt(Stmt, SQL_DROP)
        If SqlRes <> 0 Then
            Sql_DropStmt = Set_ErrInfo(SqlRes, SqlDbc, Stmt, "SQLFreeStmt(SQL_DROP)", IgnoreState)
        Else
            Sql_DropStmt = 0
        End If
        Stmt = 0
    End Function
    ''' <summary>
    ''' Runs one SQL statement on its own temporary handle, outside the cursor slots. Returns 0 on
    ''' success, 1 when the driver returned info (which is recorded for GetErrMsg), and otherwise
    ''' Set_ErrInfo's code. The handle is dropped once the SQL has run, whatever the outcome, and
    ''' the drop's own result is discarded.
    ''' </summary>
    Public Function ExecuteStatement(ByVal xsql As String) As Integer
        Dim SqlStmt1 As IntPtr
        Dim SqlRes As Short
        SqlRes = SQLAllocStmt(SqlDbc, SqlStmt1)
        If SqlRes <> 0 Then
            Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLAllocStmt()")
        End If
        ' Literals are rewritten according to the driver flags before the text is passed
        ' NUL-terminated with SQL_NTS.
        xsql = ConvertToUnicodeSQL(xsql)
        SqlRes = SQLExecDirect(SqlStmt1, CType(xsql & vbNullChar, String), SQL_NTS)
        Select Case SqlRes
            Case 0 'SQL_SUCCESS
                ExecuteStatement = 0
            Case 1 'SQL_SUCCESS_WITH_INFO
                'for create table errors
                Set_ErrInfo(SqlRes, SqlDbc, SqlStmt1, "SQLExecDirect()")
                ExecuteStatement = 1
            Case Else
                ExecuteStatement = Set_ErrInfo(SqlRes, SqlDbc, SqlStmt1, "SQLExecDirect()")
        End Select
        Sql_DropStmt(SqlStmt1, "S1000")
    End Function

    ''' <summary>
    ''' Prepares SQL text for the driver. With UseFBSQL it is unchanged, and with USE_UNICODE off
    ''' every character above 255 becomes '?'. Otherwise each quoted literal containing such a
    ''' character is rewritten, as N'...' under UseMSSQL or as a UNISTR call otherwise.
    ''' </summary>
    Private Function ConvertToUnicodeSQL(ByVal xsql As String) As String
        Dim TextList As New List(Of String)
        Dim EndStr As String
        Dim p1, p2 As Integer
        If USE_FBSQL = True Then
            Return xsql
        ElseIf Not USE_UNICODE Then
            Return ReplaceUnicodeChar(xsql)
        Else
            Dim i As Integer
            Dim containsQuote As Boolean
            ' Scans quote pairs from left to right and collects each distinct literal with its
            ' quotes, skipping the empty literal ''. E.g. a='x' and b='' collects only 'x'.
            Do
                containsQuote = False
                p1 = InStr(p2 + 1, xsql, "'", CompareMethod.Binary)
                If p1 = 0 Then Exit Do
                containsQuote = True
                p2 = InStr(p1 + 1, xsql, "'", CompareMethod.Binary)
                If p2 = 0 Then Exit Do
                EndStr = Mid(xsql, p1, p2 - p1 + 1)
                If EndStr = "''" Then Continue Do
                If TextList.Contains(EndStr) = False Then TextList.Add(EndStr)
            Loop
            ' containsQuote is still True only when an opening quote had no closing partner, and
            ' the text is then returned unchanged; when the scan runs out of quotes it is False
            ' and the rewrite runs.
            If containsQuote = True Then
                Return xsql
            Else
                Dim UniStr As String
                For i = 0 To TextList.Count - 1
                    If ContainsUnicodeChar(TextList(i)) Then
                        If USE_MSSQL Then
                            ' Replace acts on every occurrence of the literal text in the
                            ' statement; e.g. a='Ω' becomes a=N'Ω'.
                            xsql = Replace(xsql, TextList(i), "N" & TextList(i))
                        Else
                            UniStr = AnywhereUniStr(TextList(i))
                            xsql = Replace(xsql, TextList(i), UniStr)
                        End If
                    End If
                Next
                Return xsql
            End If
        End If
    End Function

    Private Function AnywhereUniStr(ByVal s As String) As String
        Dim strarr() As Char = s.ToCharArray()
        Dim res As String = "UNISTR('"
        Dim AscWord As Integer

        For i = 1 To strarr.Length - 2
            AscWord = AscW(strarr(i))
            res = res & "\u" & Right("000" & Hex(AscWord), 4)
        Next
        res = res & "')"
        Return res
    End Function

    ''' <summary>
    ''' True if any character has a code above 255, that is, outside the single-byte range.
    ''' </summary>
    Private Function ContainsUnicodeChar(ByVal s As String) As Boolean
        Dim strarr() As Char = s.ToCharArray()
        For i = 0 To strarr.Length - 1
            If AscW(strarr(i)) > 255 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Replaces each character with a code above 255 by '?' in its own copy of s; an empty string
    ''' is returned as is.
    ''' </summary>
    Private Function ReplaceUnicodeChar(ByVal s As String) As String
        If s = "" Then Return s
        Dim i As Integer
        Dim cVal As Char
        For i = 1 To s.Length
            cVal = CType(Mid(s, i, 1), Char)
            If AscW(cVal) > 255 Then Mid(s, i, 1) = "?"
        Next
        Return s
    End Function

    ''' <summary>
    ''' Finds the slot whose cursor name matches, then copies one column of the current row. Index
    ''' is zero-based, so Index 0 reads column 1, and an Index at or beyond the column count returns
    ''' SQLE_NOT_ENOUGH_HOST_VARS.
    ''' </summary>
    Public Function GetField(ByVal Curs As String, ByVal Index As Integer, ByRef ind As Short, ByRef buf As String, ByVal BufLen As Integer) As Integer
        Dim StmtIndex, xField As Integer
        StmtIndex = 1
        ' Slot lookup used by each cursor method: a name match with handle 0 means declared but
        ' not open, and a scan that runs past slot 3 leaves the index at 4, meaning not declared.
        Do
            If SqlStmt(StmtIndex).Curs = Curs Then
                If SqlStmt(StmtIndex).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN '"cursor not open",
                Exit Do
            End If
            StmtIndex = StmtIndex + 1
        Loop Until StmtIndex > MAX_STMT
        If StmtIndex = MAX_STMT + 1 Then Return SQLE_CURSOR_NOT_DECLARED 'cursor defn not found
        xField = Index + 1
        If xField > SqlStmt(StmtIndex).Cols Then Return SQLE_NOT_ENOUGH_HOST_VARS
        Return ByteArrayToBuf(StmtIndex, xField, ind, buf, BufLen)
    End Function

    ''' <summary>
    ''' Copies FieldCount columns of the current row into BufArray starting at element 1; FieldCount
    ''' must be at least the cursor's column count.
    ''' </summary>
    Public Function GetFields(ByVal Curs As String, ByVal FieldCount As Integer, ByRef BufArray() As String, ByVal BufLen As Integer) As Integer
        Dim StmtIndex As Integer
        StmtIndex = 1
        Do
            If SqlStmt(StmtIndex).Curs = Curs Then
                If SqlStmt(StmtIndex).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN '"cursor not open",
                Exit Do
            End If
            StmtIndex = StmtIndex + 1
        Loop Until StmtIndex > MAX_STMT
        If StmtIndex = MAX_STMT + 1 Then Return SQLE_CURSOR_NOT_DECLARED 'cursor defn not found
        If FieldCount < SqlStmt(StmtIndex).Cols Then Return SQLE_NOT_ENOUGH_HOST_VARS
        Return ByteArraysToBufArrays(StmtIndex, FieldCount, BufArray, BufLen)
    End Function

    ''' <summary>
    ''' The driver keeps a bound buffer's address until the statement is dropped, so the buffer is
    ''' pinned, with 8 bytes after the data for the driver's length; ReadBoundLengths copies that
    ''' into rLen after each fetch.
    ''' </summary>
    Private Function BindPinned(ByVal Stmt As IntPtr, ByVal iCol As Short, ByVal ColType As Short, ByRef b() As Byte, ByVal xlen As Integer, ByRef Pin As GCHandle) As Short
        ' The pin from the previous bind is released first, because every fetch binds the same
        ' array again.
        If Pin.IsAllocated Then Pin.Free()
        ' Growing the array replaces it, so this must come before pinning; the extra 8 bytes
        ' receive the driver's length.
        If b.Length < xlen + 8 Then ReDim Preserve b(xlen + 7)
        Pin = GCHandle.Alloc(b, GCHandleType.Pinned)
        Dim p As IntPtr = Pin.AddrOfPinnedObject()
        Return SQLBindCol(Stmt, iCol, ColType, p, xlen, p + xlen)
    End Function

    ''' <summary>
    ''' After a fetch, copies the length each bound column wrote after its data into rLen, reading
    ''' the first four of the eight reserved bytes as an Int32. Buffers that were never bound have
    ''' no pin and keep their earlier rLen.
    ''' </summary>
    Private Sub ReadBoundLengths(ByVal iStmt As Integer)
        If SqlStmt(iStmt).Curs = "C3" And SqlStmt(iStmt).Cols = 1 Then
            If buf_8k.Pin.IsAllocated Then buf_8k.rLen = BitConverter.ToInt32(buf_8k.b, MAX_BUFLEN_8k)
        ElseIf Not SqlStmt(iStmt).buf Is Nothing Then
            For i As Integer = 1 To SqlStmt(iStmt).Cols
                With SqlStmt(iStmt).buf(i)
                    If .Pin.IsAllocated Then .rLen = BitConverter.ToInt32(.b, .bLen)
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Frees the shared buffer's pin on every call, whatever the slot, then every pinned column
    ''' buffer of the given slot, element 0 included.
    ''' </summary>
    Private Sub ReleasePins(ByVal iStmt As Integer)
        If buf_8k.Pin.IsAllocated Then buf_8k.Pin.Free()
        If SqlStmt(iStmt).buf Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(SqlStmt(iStmt).buf)
            If SqlStmt(iStmt).buf(i).Pin.IsAllocated Then SqlStmt(iStmt).buf(i).Pin.Free()
        Next
    End Sub

    ''' <summary>
    ''' Binds each result column of an open slot to its pinned byte buffer and runs before every
    ''' fetch. Wide types bind as SQL_C_WCHAR under USE_UNICODE and all others as SQL_C_CHAR, so
    ''' every value arrives as text. A slot without columns records and returns -86, and the first
    ''' failed bind stops the loop and returns its code.
    ''' </summary>
    Private Function BindColumns(ByVal StmtIndex As Integer) As Integer
        Dim SqlFct As String
        Dim xlen As Integer
        Dim SqlRes As Short
        Dim iStmt As Integer = StmtIndex
        If (SqlStmt(iStmt).Cols < 1) Then
            SqlFct = "SQLBindCol(" & SqlStmt(iStmt).Cols & ")"
            xlen = -86
            PutErrMsg(SqlFct, "S1000", "Column error in BindColumns()", xlen)
            Return xlen 'no column err
        End If
        Dim i, ColType As Short
        ' The single-column "C3" cursor binds the shared buffer with its full 8194-byte size.
        If SqlStmt(iStmt).Curs = "C3" And SqlStmt(iStmt).Cols = 1 Then
            xlen = MAX_BUFLEN_8k
            i = 1
            ColType = SQL_C_CHAR
            SqlRes = BindPinned(SqlStmt(iStmt).SqlStmt, i, ColType, buf_8k.b, xlen, buf_8k.Pin)
            If SqlRes <> 0 Then
                SqlFct = "SQLBindCol(" & i & ")"
                Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(iStmt).SqlStmt, SqlFct)
            End If
        Else
            For i = 1 To SqlStmt(iStmt).Cols
                xlen = SqlStmt(iStmt).buf(i).bLen
                Select Case SqlStmt(iStmt).buf(i).sqlType
                    Case -9, -8
                        If USE_UNICODE Then
                            ColType = SQL_C_WCHAR
                        Else
                            ColType = SQL_C_CHAR
                        End If
                    Case Else
                        ColType = SQL_C_CHAR
                End Select
                SqlRes = BindPinned(SqlStmt(iStmt).SqlStmt, i, ColType, SqlStmt(iStmt).buf(i).b, xlen, SqlStmt(iStmt).buf(i).Pin)
                If SqlRes <> 0 Then
                    SqlFct = "SQLBindCol(" & i & ")"
                    Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(iStmt).SqlStmt, SqlFct)
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Replaces each column's buffer content with a text description from SQLDescribeCol, so
    ''' GetField then returns descriptions instead of data. Size, type and nullability are each
    ''' right-aligned in four characters, followed by the column name; e.g. size 30, type 12,
    ''' nullable 1 and name ID give "  30  12   1ID", and sizes above 9999 show as 9999.
    ''' </summary>
    Private Function DescribeColumns(ByVal StmtIndex As Integer) As Integer
        Dim SqlFct, ColName As String
        Dim NameLen1, FieldType1, Decimals1, Nullable1 As Short
        Dim ColTypeStr, SizeStr, FldSizeStr As String
        Dim TypeBuf, TypeLen As Integer
        Dim SqlRes As Short
        Dim i As Integer
        Dim iStmt As Integer = StmtIndex
        Dim ColTypeLen As Long
        Dim TypeBufLen As Integer
        If SqlStmt(iStmt).Cols < 1 Then
            SqlFct = "SQLDescribeCol(" & CStr(SqlStmt(iStmt).Cols) & ")"
            TypeLen = -86
            PutErrMsg(SqlFct, "S1000", "Column error in DescribeColumns()", TypeLen)
            Return (TypeLen)  'no column err
        End If

        Dim xCol As Short
        Dim buf100 As String = ""

        ' The "C3" path writes into the shared buffer that OpenCursor allocated and sets its rLen
        ' to the text length.
        If SqlStmt(iStmt).Curs = "C3" And SqlStmt(iStmt).Cols = 1 Then
            xCol = 1
            ColName = New String(Nothing, 64)
            SqlRes = SQLDescribeCol(SqlStmt(iStmt).SqlStmt, xCol, ColName, 64, NameLen1, FieldType1, ColTypeLen, Decimals1, Nullable1)
            If SqlRes <> 0 Then
                SqlFct = "SQLDescribeCol(" & xCol & ")"
                Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(iStmt).SqlStmt, SqlFct)
            End If
            If ColTypeLen > 9999 Then
                SizeStr = "9999"
            Else
                SizeStr = Right$(Space(3) + CStr(ColTypeLen), 4)
            End If
            ColTypeStr = Right$(Space(3) + CStr(FieldType1), 4)
            FldSizeStr = Right$(Space(3) + CStr(Nullable1), 4)
            buf100 = SizeStr + ColTypeStr + FldSizeStr + Remove0(ColName)
            TypeBufLen = Len(buf100)
            For i = 1 To TypeBufLen
                buf_8k.b(i - 1) = Asc(Mid$(buf100, i, 1))
                buf_8k.rLen = Len(buf100)
            Next
        Else
            For xCol = 1 To SqlStmt(iStmt).Cols
                ColName = New String(Nothing, 66)
                SqlRes = SQLDescribeCol(SqlStmt(iStmt).SqlStmt, xCol, ColName, 64, NameLen1, FieldType1, ColTypeLen, Decimals1, Nullable1)
                If SqlRes <> 0 Then
                    SqlFct = "SQLDescribeCol(" & xCol & ")"
                    Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(iStmt).SqlStmt, SqlFct)
                End If
                If ColTypeLen > 9999 Then
                    SizeStr = "9999"
                Else
                    SizeStr = Right$(Space(3) + CStr(ColTypeLen), 4)
                End If
                ColTypeStr = Right$(Space(3) + CStr(FieldType1), 4)
                FldSizeStr = Right$(Space(3) + CStr(Nullable1), 4)
                buf100 = SizeStr + ColTypeStr + FldSizeStr + Remove0(ColName)
                TypeBufLen = Len(buf100)
                ' bLen becomes the text length plus 2 and b is reallocated to that size;
                ' BindColumns reads both on any later fetch of this slot.
                SqlStmt(iStmt).buf(xCol).rLen = TypeBufLen
                TypeBuf = TypeBufLen + 2
                SqlStmt(iStmt).buf(xCol).bLen = TypeBuf
                ReDim SqlStmt(iStmt).buf(xCol).b(TypeBuf - 1)
                For i = 1 To TypeBufLen
                    SqlStmt(iStmt).buf(xCol).b(i - 1) = Asc(Mid$(buf100, i, 1))
                Next
            Next
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Binds the columns again, then positions the cursor on row xRow with an absolute
    ''' SQLExtendedFetch, which relies on the keyset-driven scroll options set by OpenCursor.
    ''' Returns 0, 100 when there is no such row, or an error code.
    ''' </summary>
    Public Function FetchCursorAbsolute(ByVal Curs As String, ByVal xRow As Integer) As Integer
        Dim RowsFetched As Long
        Dim StmtIndex, RcBind As Integer
        Dim res1 As Short
        StmtIndex = 1
        Do
            If SqlStmt(StmtIndex).Curs = Curs Then
                '-180 cursor not open
                If SqlStmt(StmtIndex).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN 'SQL CURSOR IS NOT OPEN
                Exit Do
            End If
            StmtIndex = StmtIndex + 1
        Loop Until StmtIndex > MAX_STMT
        If StmtIndex = MAX_STMT + 1 Then 'cursor defn not found
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED
        End If
        RcBind = BindColumns(StmtIndex)
        If RcBind <> 0 Then Return RcBind
        res1 = SQLExtendedFetch(SqlStmt(StmtIndex).SqlStmt, SQL_FETCH_ABSOLUTE, xRow, RowsFetched, -1)
        ' Lengths are read before the result is checked, so rLen follows the driver's buffers
        ' whatever the fetch returned.
        ReadBoundLengths(StmtIndex)
        If res1 <> 0 Then
            Return Set_ErrInfo(res1, SqlDbc, SqlStmt(StmtIndex).SqlStmt, "SQLExtendedFetch()")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Binds the columns again, then fetches the next row. Returns 0, 100 at the end of the result
    ''' set (through Set_ErrInfo, which also records a 02000 message), or an error code.
    ''' </summary>
    Public Function FetchCursor(ByVal Curs As String) As Integer
        Dim SqlBind, StmtIndex As Integer
        Dim SqlRes As Short
        StmtIndex = 1
        Do
            If SqlStmt(StmtIndex).Curs = Curs Then
                '-180 cursor not open
                If SqlStmt(StmtIndex).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN 'curs not open
                Exit Do
            End If
            StmtIndex = StmtIndex + 1
        Loop Until StmtIndex > MAX_STMT
        If StmtIndex = MAX_STMT + 1 Then
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED '' cursor defn not found
        End If
        SqlBind = BindColumns(StmtIndex)
        If SqlBind <> 0 Then Return (SqlBind)
        SqlRes = SQLFetch(SqlStmt(StmtIndex).SqlStmt)
        ReadBoundLengths(StmtIndex)
        If SqlRes <> 0 Then
            Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(StmtIndex).SqlStmt, "SQLFetch()")
        End If
        Return (0)
    End Function

    ''' <summary>
    ''' Looks up an open cursor and fills its buffers with column descriptions through
    ''' DescribeColumns; GetField or GetFields then read them.
    ''' </summary>
    Public Function DescribeCursor(ByVal Curs As String) As Integer
        Dim StmtIndex, SqlRes As Integer
        StmtIndex = 1
        Do
            If SqlStmt(StmtIndex).Curs = Curs Then
                '-180 cursor not open
                If SqlStmt(StmtIndex).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN
                Exit Do
            End If
            StmtIndex = StmtIndex + 1
        Loop Until StmtIndex > MAX_STMT
        If StmtIndex = MAX_STMT + 1 Then
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED
        End If
        SqlRes = DescribeColumns(StmtIndex)
        If SqlRes <> 0 Then
            Return SqlRes
        End If
        Return (0)
    End Function
    ''' <summary>
    ''' Finds the slot by statement name rather than cursor name, then drops its handle and pins.
    ''' When the slot had columns it also erases the buffers and clears the name, SQL and column
    ''' count, so PrepareStatement can reuse the slot. The cursor name is left in place, and the
    ''' drop's result is returned.
    ''' </summary>
    Public Function DropStatement(ByVal Stmt As String) As Integer
        Dim i, SqlRes As Integer
        i = 1
        Do
            If SqlStmt(i).Stmt = Stmt Then
                '-180 cursor not open
                If SqlStmt(i).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN
                Exit Do
            End If
            i = i + 1
        Loop Until i > MAX_STMT
        If i = MAX_STMT + 1 Then
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED
        End If
        SqlRes = Sql_DropStmt(SqlStmt(i).SqlStmt)
        ReleasePins(i)
        If SqlStmt(i).Cols <> 0 Then
            ' The shared buffer is erased only when this slot had no per-column buffers, which is
            ' the case for the single-column "C3" cursor.
            If Not buf_8k.b Is Nothing And SqlStmt(i).buf Is Nothing Then Erase buf_8k.b
            If Not SqlStmt(i).buf Is Nothing Then Erase SqlStmt(i).buf
            SqlStmt(i).Cols = 0
            SqlStmt(i).Stmt = ""
            SqlStmt(i).xsql = ""
        End If
        Return SqlRes
    End Function
    ''' <summary>
    ''' Only removes the cursor name from the slot; the statement handle and buffers stay until
    ''' DropStatement or DisconnectDatabase. Because the handle remains, declaring the cursor again
    ''' and calling OpenCursor returns SQLE_CURSOR_ALREADY_OPEN until the statement is dropped.
    ''' </summary>
    Public Function CloseCursor(ByVal Curs As String) As Integer
        Dim i As Integer
        i = 1
        Do
            If SqlStmt(i).Curs = Curs Then
                '-180 cursor not open
                If SqlStmt(i).SqlStmt = 0 Then Return SQLE_CURSOR_NOT_OPEN
                Exit Do
            End If
            i = i + 1
        Loop Until i > MAX_STMT
        If i = MAX_STMT + 1 Then
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED
        End If
        SqlStmt(i).Curs = ""
        Return (0)
    End Function

    ''' <summary>
    ''' Executes the slot's SQL under a new statement handle and prepares buffers for its result
    ''' columns, to be filled later by FetchCursor. Requires DeclareCursor first and an open
    ''' connection. Failures from the allocation up to the column-count check drop the handle again,
    ''' so the slot reads as closed.
    ''' </summary>
    Public Function OpenCursor(ByVal Curs As String) As Integer
        Dim j As Integer
        Dim SqlRes As Short
        Dim i, ColType, CLen, FieldNum, Nullable1 As Short
        Dim CharLen As Long
        Dim CharName As String
        Dim BindLen1 As Integer
        Dim SqlFct As String
        Dim rc As Integer
        j = 1
        Do
            If SqlStmt(j).Curs = Curs Then
                '-172 already open
                If SqlStmt(j).SqlStmt <> 0 Then Return SQLE_CURSOR_ALREADY_OPEN
                Exit Do
            End If
            j = j + 1
        Loop Until j > MAX_STMT
        If j = MAX_STMT + 1 Then
            '-170 no Cursor match in SQL table
            Return SQLE_CURSOR_NOT_DECLARED
        End If
        SqlRes = SQLAllocStmt(SqlDbc, SqlStmt(j).SqlStmt)
        If SqlRes <> 0 Then
            Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLAllocStmt()")
        End If
        ' Read-only keyset-driven cursor with a rowset of one row, which FetchCursorAbsolute's
        ' SQL_FETCH_ABSOLUTE relies on.
        SqlRes = SQLSetScrollOptions(SqlStmt(j).SqlStmt, SQL_CONCUR_READ_ONLY, SQL_KEYSET_DRIVEN, 1)
        If SqlRes <> 0 Then
            rc = Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(j).SqlStmt, "SQLSetScrollOptions()")
            Sql_DropStmt(SqlStmt(j).SqlStmt, "S1000")
            Return (rc)
        End If

        SqlStmt(j).xsql = ConvertToUnicodeSQL(SqlStmt(j).xsql)
        SqlRes = SQLExecDirect(SqlStmt(j).SqlStmt, CType(SqlStmt(j).xsql & vbNullChar, String), SQL_NTS)
        If SqlRes <> 0 Then
            ' State 01S02 (option value changed) is ignored, so the cursor still opens when the
            ' driver substitutes another cursor type; any other warning or error fails the open.
            rc = Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(j).SqlStmt, "SQLExecDirect()", "01S02")
            If rc <> 0 Then
                Sql_DropStmt(SqlStmt(j).SqlStmt, "S1000")
                Return (rc)
            End If
        End If

        SqlRes = SQLNumResultCols(SqlStmt(j).SqlStmt, SqlStmt(j).Cols)
        If SqlRes <> 0 Then
            rc = Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(j).SqlStmt, "SQLNumResultCols()")
            Sql_DropStmt(SqlStmt(j).SqlStmt, "S1000")
            Return (rc)
        End If
        ' A statement without a result set, such as an UPDATE, has no columns and is rejected with
        ' -86.
        If (SqlStmt(j).Cols < 1) Then
            SqlFct = "SQLNumResultCols(" & SqlStmt(j).Cols & ")"
            rc = -86
            PutErrMsg(SqlFct, "S1000", "Column error in OpenCursor()", rc)
            Sql_DropStmt(SqlStmt(j).SqlStmt, "S1000")
            Return (rc)
        End If
        ' The single-column "C3" case allocates only the shared buffer; other cursors get buf(0)
        ' to buf(Cols), with element 0 unused.
        If SqlStmt(j).Curs = "C3" And SqlStmt(j).Cols = 1 Then
            ReDim buf_8k.b(MAX_BUFLEN_8k - 1)
        Else
            ReDim SqlStmt(j).buf(SqlStmt(j).Cols)
            For i = 1 To SqlStmt(j).Cols
                CharName = New String(Nothing, 66)
                SqlRes = SQLDescribeCol(SqlStmt(j).SqlStmt, i, CharName, 64, CLen, ColType, CharLen, FieldNum, Nullable1)
                If SqlRes <> 0 Then
                    SqlFct = "SQLDescribeCol(" & i & ")"
                    Return Set_ErrInfo(SqlRes, SqlDbc, SqlStmt(j).SqlStmt, SqlFct)
                End If
                ' Wide columns need two bytes per character when bound as SQL_C_WCHAR.
                If ColType = -9 OrElse ColType = -8 Then
                    If USE_UNICODE Then
                        CharLen = (2 * CharLen)
                    End If
                End If
                ' Buffer size in bytes is at least 34, at most 8194, and otherwise the column size
                ' plus 2; e.g. size 10 gives 34, 100 gives 102, a wide column of 50 gives 102, and
                ' 9000 gives 8194.
                If CharLen <= 32 Then
                    BindLen1 = 32 + 2
                ElseIf CharLen >= (MAX_BUFLEN_8k - 2) Then
                    BindLen1 = MAX_BUFLEN_8k
                Else
                    BindLen1 = CharLen + 2
                End If
                SqlStmt(j).buf(i).bLen = BindLen1
                SqlStmt(j).buf(i).sqlType = ColType
                ReDim SqlStmt(j).buf(i).b(BindLen1 - 1)
            Next i
        End If
        Return (0)
    End Function

    ''' <summary>
    ''' Attaches a cursor name to the slot of an already prepared statement and returns the slot
    ''' index, or 0 when no slot holds that statement. The name is first removed from every slot,
    ''' even when the statement is not found, so a cursor name refers to at most one slot.
    ''' </summary>
    Public Function DeclareCursor(ByVal Stmt As String, ByVal NewCurs As String) As Integer
        Dim i As Integer
        i = 1
        Do
            If SqlStmt(i).Curs = NewCurs Then SqlStmt(i).Curs = ""
            i = i + 1
        Loop Until i > MAX_STMT
        i = 1
        Do
            If SqlStmt(i).Stmt = Stmt Then
                SqlStmt(i).Curs = NewCurs
                Return (i)
            End If
            i = i + 1
        Loop Until i > MAX_STMT
        Return (0)
    End Function

    ''' <summary>
    ''' Stores the SQL text under a statement name without contacting the driver. A slot with that
    ''' name has its text replaced; otherwise the first slot with an empty name is taken. Returns
    ''' the slot index, or 0 when all three slots are in use.
    ''' </summary>
    Public Function PrepareStatement(ByVal NewStmt As String, ByVal NewXSql As String) As Integer
        Dim i As Integer
        i = 1
        Do
            If SqlStmt(i).Stmt = NewStmt Then
                SqlStmt(i).xsql = NewXSql
                Return (i)
            End If
            i = i + 1
        Loop Until i > MAX_STMT
        i = 1
        Do
            If SqlStmt(i).Stmt = "" Then
                SqlStmt(i).Stmt = NewStmt
                SqlStmt(i).xsql = NewXSql
                Return (i)
            End If
            i = i + 1
        Loop Until i > MAX_STMT
        Return (0)
    End Function

    ''' <summary>
    ''' Returns the collected diagnostics as one NUL-terminated text headed by "ODBC-State: " and
    ''' the chosen state, with the stored native code as the result; with nothing collected it
    ''' returns 0 and "No error". Reading clears the message count, the state and the duplicate
    ''' check, so the next error starts a new batch.
    ''' </summary>
    Public Function GetErrMsg(ByRef ErrMsg As String) As Integer
        Dim r1 As String
        If ErrMsgCnt = 0 Then
            GetErrMsg = 0
            ErrMsg = "No error" & vbNullChar
            Exit Function
        End If
        r1 = "ODBC-State: " & xSqlStateX & vbCrLf & vbCrLf
        ' With a single message xSqlErr holds only the text, so the function name is added here;
        ' from two messages on, xSqlErr already contains the names.
        If ErrMsgCnt = 1 Then
            r1 = r1 & xSqlFct & vbCrLf & xSqlErr & vbNullChar
        Else
            r1 = r1 & xSqlErr & vbNullChar
        End If
        xSqlStateX = ""
        LastSqlErrMsg = ""
        ErrMsgCnt = 0
        GetErrMsg = LastSqlNErr
        ErrMsg = r1
    End Function

    Public Function SwitchAutoCommit(ByVal SwitchOn As Boolean) As Integer
        Dim SqlRes As Short
        Dim ValBuf As Integer
        Dim SqlFct As String
        ' True converts to -1 in VB, so Abs gives 1 for on and 0 for off, the two values
        ' SQL_AUTOCOMMIT takes.
        ValBuf = System.Math.Abs(CType(SwitchOn = True, Integer))
        SqlRes = SQLSetConnectOption(SqlDbc, SQL_AUTOCOMMIT, ValBuf) '102 = Autocommit
        Select Case SqlRes
            Case 0 'SQL_SUCCESS
                Return 0
            ' The info is recorded for GetErrMsg and 1 is returned; the option was still set.
            Case 1 'SQL_SUCCESS_WITH_INFO
                SqlFct = "SQLSetConnectOption(SQL_AUTOCOMMIT=" & ValBuf & ")"
                Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, SqlFct)
                Return 1
            Case Else
                SqlFct = "SQLSetConnectOption(SQL_AUTOCOMMIT=" & ValBuf & ")"
                Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, SqlFct)
        End Select
    End Function

    ''' <summary>
    ''' Reads an SQLGetInfo item as text into InfoData, up to 1024 characters, using the length the
    ''' driver reports; a length of 0 or less yields an empty string.
    ''' </summary>
    Public Function GetSqlInfo(ByVal fInfoType As Short, ByRef InfoData As String) As Integer
        Dim rc1 As Short
        Dim SqlRes As Short
        Dim SqlBuf100 As New VB6.FixedLengthString(1024 + 1)
        Dim SqlFct, DbMeld As String
        SqlBuf100.Value = " "
        SqlRes = SQLGetInfo(SqlDbc, fInfoType, SqlBuf100.Value, Len(SqlBuf100.Value) - 1, rc1)
        If SqlRes <> 0 Then
            SqlFct = "SQLGetInfo(SQL_INFOTYPE=" & fInfoType & ")"
            Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, SqlFct)
        End If
        DbMeld = ""
        If rc1 > 0 Then
            DbMeld = Mid$(SqlBuf100.Value, 1, rc1)
        End If
        InfoData = DbMeld
        Return (0)
    End Function

    ''' <summary>
    ''' Commits the connection's transaction. SqlFct1 prefixes the function label in the recorded
    ''' message, and IgnoreState silences one expected state, as DisconnectDatabase does with S1000.
    ''' </summary>
    Public Function CommitCommand(Optional ByVal SqlFct1 As String = "", Optional ByVal IgnoreState As String = "") As Integer
        Dim SqlRes As Short
        Dim SqlFct As String

        SqlRes = SQLTransact(SqlEnv, SqlDbc, SQL_COMMIT)
        If SqlRes <> 0 Then
            SqlFct = ""
            If SqlFct1 <> "" Then SqlFct = SqlFct1 & " - "
            SqlFct = SqlFct & "SQLTransact(COMMIT)"
            Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, SqlFct, IgnoreState)
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Rolls back with the same labelling as CommitCommand but without an ignored state.
    ''' </summary>
    Public Function RollbackCommand(Optional ByVal SqlFct1 As String = "") As Integer
        Dim SqlRes As Short
        Dim SqlFct As String

        SqlRes = SQLTransact(SqlEnv, SqlDbc, SQL_ROLLBACK)
        If SqlRes <> 0 Then
            SqlFct = ""
            If SqlFct1 <> "" Then SqlFct = SqlFct1 & " - "
            SqlFct = SqlFct & "SQLTransact(ROLLBACK)"
            Return Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, SqlFct)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Tears down in a fixed order: commit if connected, drop each slot's handle and free its pins,
    ''' disconnect, free the connection, then free the environment. Each step runs even after an
    ''' earlier one failed, and freed handles are set to 0, so a second call skips them. Slot names,
    ''' SQL text and buffers remain.
    ''' </summary>
    Public Function DisconnectDatabase() As Integer
        Dim SqlCom1, i As Integer
        Dim SqlRes As Short
        Dim SqlErr As Boolean
        If DbConnected Then
            ' Pending work is committed, not rolled back, before disconnecting.
            SqlCom1 = CommitCommand("DisconnectDatabase()", "S1000")
            If SqlCom1 <> 0 Then SqlErr = True
        End If

        For i = 1 To MAX_STMT
            If SqlStmt(i).SqlStmt <> 0 Then Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
            ReleasePins(i)
        Next

        If DbConnected Then
            SqlRes = SQLDisconnect(SqlDbc)
            If SqlRes <> 0 Then
                SqlCom1 = Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLDisconnect()", "S1000")
                If SqlErr = False Then SqlErr = (SqlCom1 <> 0)
            End If
            DbConnected = False
        End If

        If SqlDbc <> 0 Then
            SqlRes = SQLFreeConnect(SqlDbc)
            If SqlRes <> 0 Then
                SqlCom1 = Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLFreeConnect()", "S1010")
                If SqlErr = False Then SqlErr = (SqlCom1 <> 0)
            End If
            SqlDbc = 0
        End If

        If SqlEnv <> 0 Then
            SqlRes = SQLFreeEnv(SqlEnv)
            If SqlRes <> 0 Then
                SqlCom1 = Set_ErrInfo(SqlRes, SQL_NULL_DBC, SQL_NULL_STMT, "SQLFreeEnv()", "S1010")
                If SqlErr = False Then SqlErr = (SqlCom1 <> 0)
            End If
            SqlEnv = 0
        End If

        ' SqlErr records that some step failed; the value returned is SqlCom1 as set by the last
        ' failing step.
        If SqlErr Then Return (SqlCom1)
        Return 0
    End Function

    ''' <summary>
    ''' Allocates the environment and connection, connects through the DSN set in DsnName with uid
    ''' and pwd, and switches autocommit off. Allocation failures return -82, and a failed connect
    ''' returns Set_ErrInfo's code with a plain -1 turned into -82. Each failure path releases what
    ''' was allocated through DisconnectDatabase. Returns 0, or 1 when the driver connected with
    ''' info.
    ''' </summary>
    Public Function ConnectDatabase(ByVal uid As String, ByVal pwd As String) As Integer
        Dim retCon As String
        Dim SqlCom1 As Integer
        Dim SqlRes As Short
        Dim SqlLen As Short
        Dim SqlBuf100 As New VB6.FixedLengthString(1024 + 1)
        SqlRes = SQLAllocEnv(SqlEnv)
        If SqlRes <> 0 Then
            Set_ErrInfo(SqlRes, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()")
            Return (-82)
        End If
        SqlRes = SQLAllocConnect(SqlEnv, SqlDbc)
        If SqlRes <> 0 Then
            Set_ErrInfo(SqlRes, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()")
            DisconnectDatabase()
            Return (-82)
        End If

        retCon = "DSN=" & OdbcDsn & ";" & "UID=" & uid & ";" & "PWD=" & pwd
        SqlLen = CType(Len(retCon), Short)

        SqlBuf100.Value = " "
        ' Window handle 0 and completion mode 0 (SQL_DRIVER_NOPROMPT) make the driver connect
        ' without a dialog; the completed connection string it writes back is not used.
        SqlRes = SQLDriverConnect(SqlDbc, 0, retCon, SqlLen, SqlBuf100.Value, Len(SqlBuf100.Value) - 1, SqlLen, 0)
        Select Case SqlRes
            Case 0 'SQL_SUCCESS
                ConnectDatabase = 0
            Case 1 'SQL_SUCCESS_WITH_INFO
                SqlCom1 = Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLConnect(" & OdbcDsn & ")")
                ConnectDatabase = 1
            Case Else
                SqlCom1 = Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLConnect(" & OdbcDsn & ")")
                DisconnectDatabase()
                If SqlCom1 = -1 Then SqlCom1 = -82
                Return (SqlCom1)
        End Select
        ' Set before the autocommit call so that DisconnectDatabase also issues SQLDisconnect if
        ' that call fails.
        DbConnected = True

        '-------- AUTOCOMMIT - nicht auto, damit der User selbst Commit/Rollback festlegt -----------------------
        SqlRes = SQLSetConnectOption(SqlDbc, SQL_AUTOCOMMIT, 0)
        If SqlRes <> 0 Then
            Set_ErrInfo(SqlRes, SqlDbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)")
            DisconnectDatabase()
            ConnectDatabase = -1
        End If
    End Function

    ''' <summary>
    ''' Releases the connection and every handle, discarding the result code.
    ''' </summary>
    Public Sub QueryUnload()

        DisconnectDatabase()
    End Sub
End Class
