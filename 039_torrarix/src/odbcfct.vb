' Wraps the ODBC API of odbc32.dll in a COM-visible class that holds one environment, one
' connection and one reusable statement, runs SQL into two-dimensional string arrays, reads and
' writes a single binary column, and queries driver information. A connect method must run first:
' it allocates the environment and connection handle, connects and switches autocommit off, and
' ODBC_Disconnect commits and undoes those stages in reverse order. Result sets are read by
' binding pinned per-column byte buffers, fetching row by row, copying the driver's length
' indicators into rlen and turning each buffer into text with ByteArray. Every failing call goes
' through ODBC_ErrInfo, which drains the driver's diagnostics into text that callers read and
' clear with GetErrMsg, and keeps the latest state in LastSqlState. The using* helpers fill "#"
' placeholders in messages and SQL text.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The ProgId attribute gives the COM name under which this class is exposed; all state lives in
''' instance fields, so each instance holds its own handles and its own collected error text.
''' </summary>
<ProgId("odbcfct_NET.odbcfct")> Public Class odbcfct

	''' <summary>
	''' Info types passed to SQLGetInfo by GetDriverName, GetDatabaseName, GetDataSourceReadOnly and
	''' GetCatalogTerm; each selects which property the driver writes into the string buffer.
	''' </summary>
	Private Const SQL_DRIVER_NAME                    As Short = 6
	Private Const SQL_DATABASE_NAME                  As Short = 16
	Private Const SQL_DATA_SOURCE_READ_ONLY          As Short = 25
	Private Const SQL_CATALOG_TERM                   As Short = 42

	''' <summary>
	''' Return codes of the ODBC calls. Most callers test the result with a bare If sqlrc Then, so
	''' every nonzero code, SQL_SUCCESS_WITH_INFO and SQL_NO_DATA_FOUND included, takes the branch
	''' that calls ODBC_ErrInfo unless a Select Case picks it out first.
	''' </summary>
	Private Const SQL_SUCCESS                        As Short = 0
	Private Const SQL_ERROR                          As Short = (-1)
	Private Const SQL_INVALID_HANDLE                 As Short = (-2)
	Private Const SQL_SUCCESS_WITH_INFO              As Short = 1
	Private Const SQL_STILL_EXECUTING                As Short = 2
	Private Const SQL_NEED_DATA                      As Short = 99
	Private Const SQL_NO_DATA_FOUND                  As Short = 100

	''' <summary>
	''' SQL_NTS tells the driver a string argument ends at a NUL, which is why SQL text, names and
	''' the password are passed with Chr(0) appended. SQL_NULL_DATA and SQL_NO_TOTAL arrive as
	''' length indicators after a fetch and are sorted out in ByteArray.
	''' </summary>
	Private Const SQL_NTS                            As Short = (-(3))
	Private Const SQL_NULL_DATA                      As Short = (-(1))
	Private Const SQL_DATA_AT_EXEC                   As Short = (-(2))
	Private Const SQL_NO_TOTAL                       As Short = (-(4))

	Private Const SQL_QUERY_TIMEOUT                  As Short = 0
	Private Const SQL_MAX_ROWS                       As Short = 1
	Private Const SQL_NOSCAN                         As Short = 2
	Private Const SQL_MAX_LENGTH                     As Short = 3
	Private Const SQL_ASYNC_ENABLE                   As Short = 4
	Private Const SQL_BIND_TYPE                      As Short = 5

	''' <summary>
	''' Of these connection options only SQL_AUTOCOMMIT is set, with 0 for off and 1 for on, by the
	''' connect methods and SwitchAutoCommit.
	''' </summary>
	Private Const SQL_ACCESS_MODE                    As Short = 101
	Private Const SQL_AUTOCOMMIT                     As Short = 102
	Private Const SQL_LOGIN_TIMEOUT                  As Short = 103
	Private Const SQL_OPT_TRACE                      As Short = 104
	Private Const SQL_OPT_TRACEFILE                  As Short = 105
	Private Const SQL_TRANSLATE_DLL                  As Short = 106
	Private Const SQL_TRANSLATE_OPTION               As Short = 107
	Private Const SQL_TXN_ISOLATION                  As Short = 108
	Private Const SQL_CONNECT_OPT_DRVR_START         As Short = 1000

	''' <summary>
	''' Completion types for SQLTransact, used by ODBC_Commit and ODBC_Rollback.
	''' </summary>
	Private Const SQL_COMMIT                         As Short = 0
	Private Const SQL_ROLLBACK                       As Short = 1

	''' <summary>
	''' SQLFreeStmt options: SQL_CLOSE ends the cursor but keeps the handle, SQL_DROP frees the
	''' handle; ODBC_CloseStmt and ODBC_DropStmt use one each.
	''' </summary>
	Private Const SQL_CLOSE                          As Short = 0
	Private Const SQL_DROP                           As Short = 1
	Private Const SQL_UNBIND                         As Short = 2
	Private Const SQL_RESET_PARAMS                   As Short = 3

	''' <summary>
	''' SQL data types as reported by SQLDescribeCol; ODBC_BindCol checks the three binary ones to
	''' choose a binary C type, and SQL_Put_BinData declares its parameters with SQL_INTEGER,
	''' SQL_CHAR and SQL_LONGVARBINARY.
	''' </summary>
	Private Const SQL_TYPE_NULL                      As Short = 0
	Private Const SQL_CHAR                           As Short = 1
	Private Const SQL_NUMERIC                        As Short = 2
	Private Const SQL_DECIMAL                        As Short = 3
	Private Const SQL_INTEGER                        As Short = 4
	Private Const SQL_SMALLINT                       As Short = 5
	Private Const SQL_FLOAT                          As Short = 6
	Private Const SQL_REAL                           As Short = 7
	Private Const SQL_DOUBLE                         As Short = 8
	Private Const SQL_DATE                           As Short = 9
	Private Const SQL_TIME                           As Short = 10
	Private Const SQL_TIMESTAMP                      As Short = 11
	Private Const SQL_VARCHAR                        As Short = 12

	Private Const SQL_BIT                            As Short = -7
	Private Const SQL_TINYINT                        As Short = -6
	Private Const SQL_BIGINT                         As Short = -5
	Private Const SQL_LONGVARBINARY                  As Short = -4
	Private Const SQL_VARBINARY                      As Short = -3
	Private Const SQL_BINARY                         As Short = -2
	Private Const SQL_LONGVARCHAR                    As Short = -1

	Private Const SQL_C_DEFAULT                      As Short = 99
	Private Const SQL_SIGNED_OFFSET                  As Short = -20
	Private Const SQL_UNSIGNED_OFFSET                As Short = -22

	Private Const SQL_TYPE_MIN                       As Short = (-(7))
	Private Const SQL_TYPE_MAX                       As Short = 12
	Private Const SQL_ALL_TYPES                      As Short = 0

	Private Const SQL_C_CHAR                         As Short = 1
	Private Const SQL_C_LONG                         As Short = 4
	Private Const SQL_C_SHORT                        As Short = 5
	Private Const SQL_C_FLOAT                        As Short = 7
	Private Const SQL_C_DOUBLE                       As Short = 8
	Private Const SQL_C_DATE                         As Short = 9
	Private Const SQL_C_TIME                         As Short = 10
	Private Const SQL_C_TIMESTAMP                    As Short = 11
	Private Const SQL_C_BINARY                       As Short = -2
	Private Const SQL_C_BIT                          As Short = -7
	Private Const SQL_C_TINYINT                      As Short = -6
	Private Const SQL_C_ULONG                        As Integer = -18

	''' <summary>
	''' Parameter directions for SQLBindParameter; all five parameters of SQL_Put_BinData are bound
	''' as SQL_PARAM_INPUT.
	''' </summary>
	Private Const SQL_PARAM_TYPE_UNKNOWN             As Short = 0
	Private Const SQL_PARAM_INPUT                    As Short = 1
	Private Const SQL_PARAM_INPUT_OUTPUT             As Short = 2
	Private Const SQL_RESULT_COL                     As Short = 3
	Private Const SQL_PARAM_OUTPUT                   As Short = 4
	Private Const SQL_RETURN_VALUE                   As Short = 5


	''' <summary>
	''' Text that ByteArray returns for a NULL column while DisableNull is False.
	''' </summary>
	Private Const DB_NULL                            As String = "<null>"
	Private Const sp_0                               As String = ""
	Private Const sp_1                               As String = " "
	Private Const tr_3                               As String = " - "
	''' <summary>
	''' cStrLen (501) is the highest byte index ByteArray copies and the buffer size given to
	''' SQLGetInfo; cStrLen1 (502) is the buffer length given to SQLBindCol and also the byte offset
	''' in each cString where the driver's length indicator lands.
	''' </summary>
	Private Const cStrLen                            As Integer = 501
	Private Const cStrLen1                           As Integer = 502

	''' <summary>
	''' Error text collected by PutErrMsg: s1x holds the context of each error, s2x its SQL state
	''' and s3x its message, one line per error; s4x holds a single state, and s1x2x3x the last
	''' joined triple so an exact repeat is not added twice.
	''' </summary>
	Private s3x       As String
	Private s1x       As String
	Private s2x       As String
	Private s4x       As String
	Private s1x2x3x   As String

	''' <summary>
	''' Written by ODBC_ErrInfo each time SQLError yields a stored record; nothing else resets it,
	''' so callers read it straight after the failing call to test for states such as "01004",
	''' "S1C00" or "28000".
	''' </summary>
	Dim LastSqlState As String

	''' <summary>
	''' These two are not assigned anywhere here, so they stay zero and are passed where an ODBC
	''' call takes a connection or statement handle that does not apply.
	''' </summary>
	Dim SQL_NULL_DBC         As IntPtr
	Dim SQL_NULL_STMT        As IntPtr
	''' <summary>
	''' Environment and connection handles filled by SQLAllocEnv and SQLAllocConnect in the connect
	''' methods; the Get* info methods treat sqldbc = 0 as not connected.
	''' </summary>
	Dim sqlenv               As IntPtr
	Dim sqldbc               As IntPtr
	''' <summary>
	''' Statement used by ODBC_ExecXStmt and read by SQLExec. It is dropped before each new
	''' allocation and in ODBC_Disconnect, and ODBC_DropStmt zeroes it on success, which makes the
	''' "xstmt &lt;&gt; 0" checks skip a handle already dropped.
	''' </summary>
	Dim xstmt                As IntPtr
	''' <summary>
	''' Each flag records that one stage of connecting succeeded, so ODBC_Disconnect undoes exactly
	''' those stages.
	''' </summary>
	Dim SQL_AllocEnv         As Boolean
	Dim SQL_PassAllocConnect As Boolean
	Dim SQL_PassConnect      As Boolean
	''' <summary>
	''' False by default, so ByteArray shows DB_NULL for NULL columns; DisplayNullInfo(False) sets
	''' it and NULLs then come back as empty strings.
	''' </summary>
	Dim DisableNull          As Boolean
    
	''' <summary>
	''' Receive buffer for one bound column. Initialize gives 502 bytes (indexes 0 to 501);
	''' ODBC_BindCol grows it to 510 bytes and pins it, the driver writes data from index 0 and the
	''' length at index 502, and ReadBoundLengths copies that length into rlen for ByteArray.
	''' </summary>
	Private Structure cString
		<VBFixedArray(cStrLen)> Public x() As Byte
		Public rlen As Integer
		Public Pin As GCHandle
        Public Sub Initialize()
            ReDim x(cStrLen)
        End Sub
	End Structure

	''' <summary>
	''' Holds the file name bytes bound as parameter 2 of SQL_Put_BinData; Initialize gives 257
	''' bytes.
	''' </summary>
	Private Structure cStr256
		<VBFixedArray(256)> Public x() As Byte
        Public Sub Initialize()
            ReDim x(256)
        End Sub
	End Structure

	''' <summary>
	''' Holds the one-byte value bound as parameter 4 of SQL_Put_BinData; Initialize gives 2 bytes.
	''' </summary>
	Private Structure cStr1
		<VBFixedArray(1)> Public x() As Byte
        Public Sub Initialize()
            ReDim x(1)
        End Sub
	End Structure

    ''' <summary>
    ''' VBByRefStr passes each String as a writable buffer and copies what the native call leaves
    ''' there back into the variable, so output strings need a preset length, which callers get from
    ''' VB6.FixedLengthString.
    ''' </summary>
    Private Declare Function SQLTables Lib "odbc32.dll" (
     hstmt As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szTableQualifier As String, cbTableQualifier As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szTableOwner As String, cbTableOwner As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szTableName As String, cbTableName As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szTableType As String, cbTableType As Short) As Short
    Private Declare Function SQLAllocEnv Lib "odbc32.dll" (
     ByRef phenv As IntPtr) As Short
    Private Declare Function SQLFreeEnv Lib "odbc32.dll" (
     henv As IntPtr) As Short
    Private Declare Function SQLAllocConnect Lib "odbc32.dll" (
     henv As IntPtr, ByRef phdbc As IntPtr) As Short

    Private Declare Function SQLFreeConnect Lib "odbc32.dll" (
     hdbc As IntPtr) As Short

    Private Declare Function SQLConnect Lib "odbc32.dll" (
     hdbc As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef DbaseName As String, para1 As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef UserId As String, para2 As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef PWord As String, para3 As Short) As Short

    Private Declare Function SQLSetConnectOption Lib "odbc32.dll" (
      hdbc As IntPtr, fOption As Short, vParam As Long) As Short

    Private Declare Function SQLDisconnect Lib "odbc32.dll" (
     hdbc As IntPtr) As Short

    Private Declare Function SQLAllocStmt Lib "odbc32.dll" ( _
    hdbc As IntPtr, ByRef phstmt As IntPtr) As Short
    Private Declare Function SQLFreeStmt Lib "odbc32.dll" ( _
    hstmt As IntPtr, para1 As Short) As Short

    Private Declare Function SQLExecDirect Lib "odbc32.dll" ( _
    hstmt As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef SqlCmd As String, CmdLen As Integer) As Short

    ''' <summary>
    ''' The driver keeps ValuePtr and RetValue as raw addresses and writes through them on each
    ''' fetch, which is why every caller binds into pinned arrays.
    ''' </summary>
    Public Declare Function SQLBindCol Lib "odbc32.dll" (
     hstmt As IntPtr, icol As Short, iCType As Short, ValuePtr As IntPtr, ValueMax As Long, RetValue As IntPtr) As Short

    Private Declare Function SQLBindParameter Lib "odbc32.dll" (
     hstmt As IntPtr, ipar As Short, ioType As Short, vType As Short, pType As Short, cSize As Long, dDigits As Short, ValuePtr As IntPtr, ValueMax As Long, RetValue As IntPtr) As Short

    Private Declare Function SQLFetch Lib "odbc32.dll" ( _
    hstmt As IntPtr) As Short
    Private Declare Function SQLNumResultCols Lib "odbc32.dll" ( _
    hstmt As IntPtr, ByRef ccol As Short) As Short

    Private Declare Function SQLPrepare Lib "odbc32.dll" ( _
    hstmt As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szSqlStr As String, cbSqlStr As Integer) As Short
    Private Declare Function SQLSetParam Lib "odbc32.dll" ( _
    hstmt As IntPtr, ipar As Short, fCType As Short, fSqlType As Short, cbColDef As Long, ibScale As Short, rgbValue As IntPtr, pcbValue As IntPtr) As Short
    Private Declare Function SQLExecute Lib "odbc32.dll" ( _
    hstmt As IntPtr) As Short


    Private Declare Function SQLTransact Lib "odbc32.dll" ( _
    henv As IntPtr, hdbc As IntPtr, fType As Short) As Short
    ''' <summary>
    ''' Aliased to SQLError; returns one diagnostic record per call for the given environment,
    ''' connection or statement, and ODBC_ErrInfo calls it until it reports no more records.
    ''' </summary>
    Private Declare Function SqlError Lib "odbc32.dll" Alias "SQLError" (
    henv As IntPtr, hdbc As IntPtr, hstmt As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef SqlState As String, ByRef NativeError As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ErrMsg As String, ErrMsgMax As Short, ByRef ErrMsgRet As Short) As Short
    Private Declare Function SQLDescribeCol Lib "odbc32.dll" (
     hstmt As IntPtr, icol As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szColName As String, cbColNameMax As Short, ByRef cbColName As Short, ByRef fSqlType As Short, ByRef cbColDef As Long, ByRef ibScale As Short, ByRef fNullable As Short) As Short
    Public Declare Function SQLGetInfo Lib "odbc32.dll" (hdbc As IntPtr, fInfoType As Short, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef rgbInfoValue As String, cbInfoValueMax As Short, ByRef pcbInfoValue As Short) As Short

	''' <summary>
	''' Nothing is set up here; a connect method must run before any query, since every call goes
	''' through sqldbc.
	''' </summary>
	Public Sub New()
	End Sub

    ''' <summary>
    ''' Stores the inverse: True shows NULL columns as DB_NULL, False shows them as empty strings.
    ''' </summary>
    Public Sub DisplayNullInfo(xbool As Boolean)
        DisableNull = Not (xbool)
    End Sub

    ''' <summary>
    ''' Adds one error to the collected text. The three parts are compared as one joined string with
    ''' the last error added, so the same error reported twice in a row is stored once; a different
    ''' one is appended to s1x, s2x and s3x after a CRLF.
    ''' </summary>
    Private Sub PutErrMsg(s1 As String, s2 As String, s3 As String)
        Dim s1x2x3x As String = s1 + s2 + s3
        If s1x2x3x <> Me.s1x2x3x Then
            If s1x = sp_0 Then
                s1x = s1
            Else
                s1x = s1x + vbCrLf + s1
            End If
            If s2x = sp_0 Then
                s2x = s2
            Else
                s2x = s2x + vbCrLf + s2
            End If
            ' s4x takes the first state, then each later state except "01000": with "S1000"
            ' followed by "01000", s4x stays "S1000" while s2x ends as two lines.
            If s4x = sp_0 Then
                s4x = s2
            ElseIf s2 <> "01000" Then
                s4x = s2
            End If
            If s3x = sp_0 Then
                s3x = s3
            Else
                s3x = s3x + vbCrLf + s3
            End If
            Me.s1x2x3x = s1x2x3x
        End If
    End Sub
    ''' <summary>
    ''' Hands out the collected text and clears it, so each error reaches one caller once; clearing
    ''' s1x2x3x as well lets the same error be recorded again after it has been read.
    ''' </summary>
    Public Sub GetErrMsg(ByRef s1 As String, ByRef s2 As String, ByRef s3 As String, ByRef s4 As String)
        s1 = s1x
        s2 = s2x
        s3 = s3x
        s4 = s4x

        s1x = sp_0
        s2x = sp_0
        s3x = sp_0
        s4x = sp_0
        s1x2x3x = sp_0
    End Sub

    ''' <summary>
    ''' Trims a string filled by native code: with a NUL present, the text before the first NUL is
    ''' kept as is; without one, trailing spaces are removed. "S1000" followed by Chr(0) gives
    ''' "S1000", and "abc   " gives "abc".
    ''' </summary>
    Public Function ExchangeChr0(s1 As String) As String
        Dim DummyX As String
        Dim pos As Integer
        DummyX = s1
		pos = InStr(DummyX, Chr(0))
        If pos > 0 Then
            ExchangeChr0 = Mid(DummyX, 1, pos - 1)
        Else
            ExchangeChr0 = RTrim(DummyX)
        End If
	End Function

    ''' <summary>
    ''' Turns a bound cString into text from its rlen. -1 gives DB_NULL or an empty string per
    ''' DisableNull; -4 (length unknown) and lengths of 502 or more copy bytes 0 to 501; 0 and other
    ''' negatives give an empty string. rlen 5 copies bytes 0 to 4, one Chr per byte, so binary
    ''' columns also come back one character per byte.
    ''' </summary>
    Private Function ByteArray(ByRef cb As cString) As String
        Dim i As Integer, maxx As Integer

        ' The order of cases matters: -1 and -4 must be matched before "Is < 1", which would
        ' otherwise catch them.
        Select Case cb.rlen
            Case (SQL_NULL_DATA)
                If DisableNull Then
                    ByteArray = ""
                Else
                    ByteArray = DB_NULL
                End If
                Exit Function
            Case (SQL_NO_TOTAL)
                maxx = cStrLen
            Case Is < 1
                ByteArray = ""
                Exit Function
            Case Is > cStrLen1
                maxx = cStrLen
            Case Else
                maxx = cb.rlen - 1
        End Select

        If maxx >= 0 Then
            Dim DummyX As String = ""
            For i = 0 To maxx
                DummyX = DummyX + Chr(cb.x(i))
            Next i
            ByteArray = DummyX
        End If

    End Function
    ''' <summary>
    ''' Runs sel on xstmt and reads the result into rRecord: row 0 gets one header per column, rows
    ''' 1 onward the fetched values, and recfound the row count. Columns are described and bound up
    ''' to maxcolumn, not up to the count the driver reports in anzcolumn, so rRecord must hold at
    ''' least maxrec rows and maxcolumn columns. Any failure returns False with the error already
    ''' collected.
    ''' </summary>
    Private Function SQLExec(mode As Integer, sel As String, maxcolumn As Integer, ByRef cRecord() As cString, ByRef rRecord As String(,), maxrec As Integer, ByRef recfound As Integer, ByRef anzcolumn As Short, ByRef DataTruncated As Boolean) As Boolean
        Dim satz As Integer
        Dim i As Integer

        Dim fct As String = "SQLExec()"
        ' A nonzero mode returns True right after execution, leaving any result unread on xstmt.
        If ODBC_ExecXStmt(fct, sel) Then

            ' satz=0 daher Kopfdatensatz
            If mode Then
                SQLExec = True     ' Kopfzeile nicht gewünscht
                Exit Function
            End If

            fct = using1S("SQLExec(#)", sel)
            If ODBC_NumResultCols(fct, xstmt, anzcolumn) Then
                Dim c_type() As Short
                ' Index 0 of c_type is not used; column numbers start at 1.
                ReDim c_type(maxcolumn)

                Dim c_buf As String
                Dim c_trenn As String
                Dim c_len As String
                Dim c_rename As String

                Dim c_len1 As Long

                Dim c_trenn1 As Short
                For satz = 1 To maxcolumn
                    c_rename = sp_0
                    If ODBC_DescribeCol(fct, xstmt, satz, c_rename, c_len1, c_type(satz), c_trenn1) Then
                        ' Header layout: column size, SQL type and decimal digits, each
                        ' right-aligned in four characters, then the name. Size 20, type 12,
                        ' digits 0 and name NAME give "  20  12   0NAME"; sizes above 9999 are
                        ' written as "9999".
                        If c_len1 > 9999 Then
                            c_buf = "9999"
                        Else
                            c_buf = Right(Space(2) + Str$(c_len1), 4)
                        End If
                        c_trenn = Right(Space(2) + Str$(c_type(satz)), 4)
                        c_len = Right(Space(2) + Str$(c_trenn1), 4)
                        rRecord(0, satz) = c_buf + c_trenn + c_len + c_rename
                    Else
                        Exit Function
                    End If
                Next satz

                Dim satz1 As Integer
                Dim sqlrc As Short
                satz1 = 0
                ' satz1 is raised before each fetch, so when no data is reported the rows actually
                ' read number satz1 - 1.
                Do
                    ' DoEvents lets the window process messages during long reads, which can run
                    ' other handlers in the middle of this method; HandleSQLExec's busy flag turns
                    ' away a nested call.
                    System.Windows.Forms.Application.DoEvents()
                    satz1 = satz1 + 1

                    ' rlen and the first byte are cleared before every fetch and the column is
                    ' bound again; ODBC_BindCol frees the previous pin and pins the buffer anew
                    ' each time.
                    For i = 1 To maxcolumn
                        With cRecord(i)
                            .rlen = 0
                            .x(0) = 0
                        End With
                        If Not (ODBC_BindCol(fct, xstmt, i, c_type(i), cRecord(i))) Then Exit Function
                    Next i

                    'schicke Sql-Anweisung ab
                    sqlrc = SQLFetch(xstmt)
                    ' The driver wrote the lengths into the buffers, not into rlen, so they are
                    ' copied over before ByteArray reads them.
                    ReadBoundLengths(cRecord, maxcolumn)
                    Select Case sqlrc
                        Case SQL_SUCCESS
                            ' nix.
                        Case (SQL_NO_DATA_FOUND)
                            ' Example: with three rows the fourth fetch reports no data while
                            ' satz1 is 4, so recfound becomes 3.
                            recfound = satz1 - 1
                            Return True
                        Case Else
                            c_trenn = using1S("SQLFetch() - #", fct)
                            ODBC_ErrInfo(sqlrc, sqldbc, xstmt, c_trenn, sp_0)
                            ' State "01004" (string data right-truncated) still stores the row and
                            ' sets DataTruncated; any other fetch problem ends with False.
                            If LastSqlState = "01004" Then
                                DataTruncated = True
                            Else
                                Exit Function
                            End If
                    End Select

                    For i = 1 To maxcolumn
                        rRecord(satz1, i) = ByteArray(cRecord(i))
                    Next i
                Loop While satz1 <> maxrec

                ' Reaching here means maxrec rows were read; further rows stay unread on xstmt.
                recfound = satz1
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads one binary column of the first row returned by "select xfield from xtable " followed
    ''' by xwhere, which is appended as is and brings its own clause. Returns True on a read, on no
    ''' matching row (after a Beep), and on truncation "01004" with DataTruncated set; the private
    ''' statement is dropped and both pins freed on every path after allocation.
    ''' </summary>
    Public Function SQL_Get_BinData(xtable As String, xfield As String, xwhere As String, ByRef bindata As Byte(), binlen As Integer, ByRef DataTruncated As Boolean) As Boolean
        Dim fct As String = sp_0
        Dim xwhere2 As String
        Dim sqlstmt As IntPtr
        Dim insert_len As Integer
        Dim sqlrc As Short
        Dim GetBusy As Boolean
        ' Context for the drop message, with table and where text filled into the placeholders.
        xwhere2 = using2S("SQL_Get_BinData(#, #, ...)", xtable, xwhere)
        DataTruncated = False
        If GetBusy Then
            PutErrMsg(fct, "GBUSY", "SQL_Get_BinData() aready in use ...")
            Exit Function
        End If
        GetBusy = True

        sqlrc = SQLAllocStmt(sqldbc, sqlstmt)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(binstmt)", sp_0)
            GetBusy = False
            Exit Function
        End If

        ' bindata is pinned so its address stays fixed from SQLBindCol through SQLFetch; since
        ' writing starts at index 1, the array needs at least binlen + 1 bytes.
        Dim DataPin As GCHandle = GCHandle.Alloc(bindata, GCHandleType.Pinned)
        ' The length indicator goes into a pinned one-element Long array, giving it a fixed
        ' eight-byte slot.
        Dim LenPin As GCHandle = GCHandle.Alloc(New Long(0) {}, GCHandleType.Pinned)
        fct = using2S("select # from # ", xfield, xtable) + xwhere
        sqlrc = SQLExecDirect(sqlstmt, fct + Chr(0), SQL_NTS)
        If sqlrc Then
            fct = "SQLExecDirect(" + fct + ")"
            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
        Else
            ' UnsafeAddrOfPinnedArrayElement(bindata, 1) is the address of index 1, so the driver
            ' writes from bindata(1) on.
            sqlrc = SQLBindCol(sqlstmt, 1, SQL_C_BINARY, Marshal.UnsafeAddrOfPinnedArrayElement(bindata, 1), binlen, LenPin.AddrOfPinnedObject())
            If sqlrc Then
                fct = "SQLBindCol(" + fct + ")"
                ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
            Else
                sqlrc = SQLFetch(sqlstmt)
                If sqlrc Then
                    Select Case sqlrc
                        Case (SQL_NO_DATA_FOUND)
                            Beep()
                            SQL_Get_BinData = True
                        Case Else
                            fct = "SQLFetch(" + fct + ")"
                            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                            If LastSqlState = "01004" Then
                                DataTruncated = True
                                SQL_Get_BinData = True
                            End If
                    End Select
                Else
                    SQL_Get_BinData = True
                End If
            End If
        End If
        ODBC_DropStmt(xwhere2, sqlstmt)
        DataPin.Free()
        LenPin.Free()
        GetBusy = False

    End Function
    ''' <summary>
    ''' Inserts one row into xtable with five values in order: keyNr, FileName, binLen, a fixed
    ''' one-byte value, and binLen bytes of bindata from index 1. The statement is prepared, the
    ''' parameters are bound to pinned memory, it is executed and optionally committed; True only
    ''' after a successful execute and, with DoCommit, a successful commit.
    ''' </summary>
    Public Function SQL_Put_BinData(
            xtable As String,
            keyNr As Byte,
            ByRef bindata As Byte(),
            FileName As String,
            binLen As Byte,
            DoCommit As Boolean) As Boolean

        ' Static keeps the flag between calls on this instance; it is cleared on each exit taken
        ' after it is set.
        Static PutBusy As Boolean
        Dim fct As String
        Dim fct1 As String
        Dim xFileName As cStr256
        xFileName.Initialize()
        Dim xmandant As cStr1
        xmandant.Initialize()

        Dim sqlstmt As IntPtr
        Dim sqlrc As Short
        Dim cbValue As Integer
        Dim xint As Integer
        Dim xLen As Integer
        ' keyNr is converted to its decimal text for the "#" placeholder.
        fct1 = using2S("SQL_Put_BinData(#, #, ...)", xtable, keyNr)
        fct = using1S("insert into # values (?,?,?,?,?)", xtable)
        If PutBusy Then
            PutErrMsg(fct, "PBUSY", "SQL_Put_BinData() aready in use ...")
            Exit Function
        End If
        PutBusy = True
        ' File name characters go in as their Asc codes, at most 256 of them, into indexes 0 to
        ' 255.
        For xLen = 1 To Len(FileName)
            xFileName.x(xLen - 1) = Asc(Mid(FileName, xLen, 1))
            If (xLen = 256) Then Exit For
        Next xLen
        xmandant.x(0) = 43

        sqlrc = SQLAllocStmt(sqldbc, sqlstmt)
        If sqlrc Then
            fct = "SQLAllocStmt(binstmt)"
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, fct, sp_0)
            PutBusy = False
            Exit Function
        End If

        ' SQLExecute reads the bound values and lengths, so each sits pinned until the drop.
        Dim ParVal() As Integer = {keyNr, binLen}
        ' ParVal holds two 4-byte Integers, so parameter 3 reads binLen at offset 4; ParLen holds
        ' five 8-byte Longs, one length indicator per parameter, at offsets 0, 8, 16, 24 and 32
        ' from LenPtr. With FileName "a.bin" and binLen 200 the indicators read 0, 5, 0, 1 and
        ' 200.
        Dim ParLen() As Long = {0, Len(FileName), 0, 1, binLen}
        Dim Pins() As GCHandle = {GCHandle.Alloc(ParVal, GCHandleType.Pinned), GCHandle.Alloc(ParLen, GCHandleType.Pinned),
            GCHandle.Alloc(xFileName.x, GCHandleType.Pinned), GCHandle.Alloc(xmandant.x, GCHandleType.Pinned), GCHandle.Alloc(bindata, GCHandleType.Pinned)}
        Dim LenPtr As IntPtr = Pins(1).AddrOfPinnedObject()
        ' The insert text is NUL-terminated and prepared once; parameters are then bound by
        ' position 1 to 5.
        sqlrc = SQLPrepare(sqlstmt, fct + Chr(0), SQL_NTS)
        If sqlrc Then
            fct = "SQLPrepare()"
            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
        Else
            cbValue = 0
            ' Each bind runs only when the one before succeeded; the first failure records its
            ' error under the parameter's label and goes straight to the drop.
            sqlrc = SQLBindParameter(
            sqlstmt, 1, SQL_PARAM_INPUT, SQL_C_ULONG, SQL_INTEGER, 0, 0, Pins(0).AddrOfPinnedObject(), 0, LenPtr)
            If sqlrc Then
                fct = "SQLBindParameter(heinnr)"
                ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
            Else
                xint = Len(FileName)
                sqlrc = SQLBindParameter(
                sqlstmt, 2, SQL_PARAM_INPUT, SQL_C_CHAR, SQL_CHAR, 256, 0, Pins(2).AddrOfPinnedObject(), 0, LenPtr + 8)
                If sqlrc Then
                    fct = "SQLBindParameter(BinFile_Name)"
                    ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                Else
                    cbValue = 0
                    sqlrc = SQLBindParameter(
                    sqlstmt, 3, SQL_PARAM_INPUT, SQL_C_ULONG, SQL_INTEGER, 0, 0, Pins(0).AddrOfPinnedObject() + 4, 0, LenPtr + 16)
                    If sqlrc Then
                        fct = "SQLBindParameter(BinFile_Len)"
                        ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                    Else
                        xint = 1
                        sqlrc = SQLBindParameter(
                        sqlstmt, 4, SQL_PARAM_INPUT, SQL_C_CHAR, SQL_CHAR, 1, 0, Pins(3).AddrOfPinnedObject(), 0, LenPtr + 24)
                        If sqlrc Then
                            fct = "SQLBindParameter(mandant)"
                            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                        Else
                            xint = binLen
                            ' The data parameter has column size binLen and its indicator at
                            ' offset 32 also holds binLen, so the driver takes exactly binLen
                            ' bytes from bindata(1) on; binLen is a Byte, so at most 255.
                            sqlrc = SQLBindParameter(
                                    sqlstmt, 5, SQL_PARAM_INPUT, SQL_C_BINARY, SQL_LONGVARBINARY, binLen, 0, Marshal.UnsafeAddrOfPinnedArrayElement(bindata, 1), 0, LenPtr + 32)

                            If sqlrc Then
                                fct = "SQLBindParameter(bindata)"
                                ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                            Else
                                sqlrc = SQLExecute(sqlstmt)
                                If sqlrc Then
                                    fct = "SQLExecute(" + fct + ")"
                                    ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, fct, sp_0)
                                ElseIf DoCommit Then
                                    If ODBC_Commit(fct1) Then
                                        SQL_Put_BinData = True
                                    Else
                                        ODBC_Rollback(fct1)
                                    End If
                                Else
                                    SQL_Put_BinData = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The drop and the pin release run on every path after allocation, bind failures included.
        ODBC_DropStmt(fct1, sqlstmt)
        For Each Pin As GCHandle In Pins
            Pin.Free()
        Next
        PutBusy = False
    End Function

    ''' <summary>
    ''' Runs sel through SQLExec with max_colmn + 1 fresh buffers and returns the number of rows
    ''' read, or -1 on failure or when a call is already running on this instance. rRecord must be
    ''' at least (max_field, max_colmn); anzcolumn receives the column count the driver reports.
    ''' </summary>
    Public Function HandleSQLExec( _
            mode As Short, _
            sel As String, _
            max_field As Integer, _
            max_colmn As Integer, _
            ByRef rRecord As String(,), _
            ByRef anzcolumn As Short, _
            ByRef DataTruncated As Boolean) As Integer

        ' Guards against re-entry: SQLExec calls DoEvents, so a window event can reach this method
        ' again while a read is under way.
        Static ExecBusy As Boolean
        Dim cc As Integer, recnr As Integer
        Dim cRecord() As cString

        If ExecBusy Then
            PutErrMsg(sel, "HBUSY", "HandleSQLExec() aready in use ...")
            Return -1
        End If
        ExecBusy = True

        ' Index 0 is initialized and released like the others, though SQLExec uses only 1 to
        ' max_colmn.
        ReDim cRecord(max_colmn)
        For cc = 0 To max_colmn
            cRecord(cc).Initialize()
        Next cc

        If Not (SQLExec(mode, sel, max_colmn, cRecord, rRecord, max_field, recnr, anzcolumn, DataTruncated)) Then
            ' Pins are released on the failure path too, since SQLExec can leave buffers pinned
            ' when it exits early.
            ReleasePins(cRecord)
            HandleSQLExec = -1
            ExecBusy = False
            Exit Function
        End If

        ReleasePins(cRecord)
        cRecord = Nothing
        HandleSQLExec = recnr
        ExecBusy = False
    End Function

    ''' <summary>
    ''' Lists tables through SQLTables and stores rows like SQLExec: row 0 gets each column name,
    ''' rows 1 onward the catalog values as text. xuser is passed as the owner, "%" as the table
    ''' name pattern and xtable as the table-type argument; an xtable of Nothing or "" takes the
    ''' unfiltered call, since VB string comparison treats both as equal. Once allocated, the
    ''' private statement is dropped on every exit.
    ''' </summary>
    Private Function ReadUserTable(
            xuser As String,
            xtable As String,
            maxcolumn As Short,
            ByRef cRecord() As cString,
            ByRef rRecord As String(,),
            maxrec As Short,
            ByRef recfound As Integer,
            ByRef anzcolumn As Short) As Boolean

        Dim fct As String = using2S("ReadUserTable(#.#)", xuser, xtable)

        Dim snr As Short
        Dim lenx As Integer
        Dim satz As Integer
        Dim sqlstmt As IntPtr

        Dim fSqlType As Short
        Dim ibScale As Short

        Dim sqlrc As Short

        sqlrc = SQLAllocStmt(sqldbc, sqlstmt)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(xstmt)", sp_0)
            Exit Function
        End If

        Dim c_buf As String
        If xtable = Nothing Then
            sqlrc = SQLTables(sqlstmt, Nothing, 0, Nothing, 0, Nothing, 0, Nothing, 0)
        Else
            ' "%" with length 1 matches every table name.
            sqlrc = SQLTables(sqlstmt, Nothing, 0, xuser, Len(xuser), "%", 1, xtable, Len(xtable))
        End If

        If sqlrc Then
            c_buf = "SQLtables()"
            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, c_buf, sp_0)
            ODBC_DropStmt(fct, sqlstmt)
            Exit Function
        End If

        If Not (ODBC_NumResultCols(fct, sqlstmt, anzcolumn)) Then
            ODBC_DropStmt(fct, sqlstmt)
        Else
            ' Unlike SQLExec, columns are bound once before the loop, all as character data, then
            ' each is described for its header name.
            For snr = 1 To maxcolumn
                If Not (ODBC_BindCol(fct, sqlstmt, snr, SQL_C_CHAR, cRecord(snr))) Then
                    ODBC_DropStmt(fct, sqlstmt)
                    Exit Function
                End If

                c_buf = sp_0
                If Not (ODBC_DescribeCol(fct, sqlstmt, snr, c_buf, lenx, fSqlType, _
                ibScale)) Then
                    ODBC_DropStmt(fct, sqlstmt)
                    Exit Function
                End If
                rRecord(0, snr) = c_buf
            Next snr

            satz = 0
            ' Same counting as SQLExec: satz is raised before the fetch and lowered by one on no
            ' data; reaching maxrec ends the loop with rows possibly left unread.
            Do
                System.Windows.Forms.Application.DoEvents()
                satz = satz + 1
                sqlrc = SQLFetch(sqlstmt)
                ReadBoundLengths(cRecord, maxcolumn)
                If sqlrc Then
                    Select Case sqlrc
                        Case (SQL_NO_DATA_FOUND)
                            satz = satz - 1
                        Case Else
                            c_buf = using1S("SQLFetch() - #", fct)
                            ODBC_ErrInfo(sqlrc, sqldbc, sqlstmt, c_buf, sp_0)
                            ODBC_DropStmt(fct, sqlstmt)
                            Exit Function
                    End Select
                    Exit Do
                End If
                ' lenx is reused here as the column index.
                For lenx = 1 To maxcolumn
                    rRecord(satz, lenx) = ByteArray(cRecord(lenx))
                Next lenx
            Loop While satz <> maxrec
            recfound = satz
            ODBC_DropStmt(fct, sqlstmt)

            ReadUserTable = True
        End If
    End Function
    ''' <summary>
    ''' Returns the driver name from SQLGetInfo, or an empty string when not connected (SqlError
    ''' stays False) or when the call fails (SqlError True, error collected). Only the first
    ''' pcbInfoValue characters are kept, so a reported length of 11 yields 11 characters.
    ''' </summary>
    Public Function GetDriverName(ByRef SqlError As Boolean) As String
        SqlError = False
        If sqldbc = 0 Then
            GetDriverName = ""
            Exit Function
        End If

        ' The fixed-length string gives the native call a 502-character buffer; 501 is declared as
        ' the maximum.
        Dim ff As New VB6.FixedLengthString(cStrLen1)
        Dim fInfoType As Short
        Dim cbInfoValueMax As Short
        Dim pcbInfoValue As Short
        Dim sqlrc As Short

        fInfoType = SQL_DRIVER_NAME
        cbInfoValueMax = cStrLen
        sqlrc = SQLGetInfo(sqldbc, fInfoType, ff.Value, cbInfoValueMax, pcbInfoValue)

        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DRIVER_NAME)", sp_0)
            SqlError = True
            GetDriverName = sp_0
            Exit Function
        End If
        If pcbInfoValue > 0 Then
            GetDriverName = Mid(ff.Value, 1, pcbInfoValue)
        Else
            GetDriverName = sp_0
        End If

    End Function
    ''' <summary>
    ''' Same steps as GetDriverName for SQL_DATA_SOURCE_READ_ONLY, which ODBC reports as "Y" or "N".
    ''' </summary>
    Public Function GetDataSourceReadOnly(ByRef SqlError As Boolean) As String
        SqlError = False
        If sqldbc = 0 Then
            GetDataSourceReadOnly = ""
            Exit Function
        End If

        Dim ff As New VB6.FixedLengthString(cStrLen1)
        Dim fInfoType As Short
        Dim cbInfoValueMax As Short
        Dim pcbInfoValue As Short
        Dim sqlrc As Short

        fInfoType = SQL_DATA_SOURCE_READ_ONLY
        cbInfoValueMax = cStrLen
        sqlrc = SQLGetInfo(sqldbc, fInfoType, ff.Value, cbInfoValueMax, pcbInfoValue)

        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DATA_SOURCE_READ_ONLY)", sp_0)
            SqlError = True
            GetDataSourceReadOnly = sp_0
            Exit Function
        End If
        If pcbInfoValue > 0 Then
            GetDataSourceReadOnly = Mid(ff.Value, 1, pcbInfoValue)
        Else
            GetDataSourceReadOnly = sp_0
        End If

    End Function
    ''' <summary>
    ''' Same steps as GetDriverName, for the term the data source uses for a catalog.
    ''' </summary>
    Public Function GetCatalogTerm(ByRef SqlError As Boolean) As String
        SqlError = False
        If sqldbc = 0 Then
            GetCatalogTerm = ""
            Exit Function
        End If

        Dim ff As New VB6.FixedLengthString(cStrLen1)
        Dim fInfoType As Short
        Dim cbInfoValueMax As Short
        Dim pcbInfoValue As Short
        Dim sqlrc As Short

        fInfoType = SQL_CATALOG_TERM
        cbInfoValueMax = cStrLen
        sqlrc = SQLGetInfo(sqldbc, fInfoType, ff.Value, cbInfoValueMax, pcbInfoValue)

        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_CATALOG_TERM)", sp_0)
            SqlError = True
            GetCatalogTerm = sp_0
            Exit Function
        End If
        If pcbInfoValue > 0 Then
            GetCatalogTerm = Mid(ff.Value, 1, pcbInfoValue)
        Else
            GetCatalogTerm = sp_0
        End If

    End Function
    ''' <summary>
    ''' Same steps as GetDriverName, for the name of the current database.
    ''' </summary>
    Public Function GetDatabaseName(ByRef SqlError As Boolean) As String
        SqlError = False
        If sqldbc = 0 Then
            GetDatabaseName = ""
            Exit Function
        End If

        Dim ff As New VB6.FixedLengthString(cStrLen1)
        Dim fInfoType As Short
        Dim cbInfoValueMax As Short
        Dim pcbInfoValue As Short
        Dim sqlrc As Short

        fInfoType = SQL_DATABASE_NAME
        cbInfoValueMax = cStrLen
        sqlrc = SQLGetInfo(sqldbc, fInfoType, ff.Value, cbInfoValueMax, pcbInfoValue)

        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DATABASE_NAME)", sp_0)
            SqlError = True
            GetDatabaseName = sp_0
            Exit Function
        End If
        If pcbInfoValue > 0 Then
            GetDatabaseName = Mid(ff.Value, 1, pcbInfoValue)
        Else
            GetDatabaseName = sp_0
        End If

    End Function
    ''' <summary>
    ''' Wraps ReadUserTable with max_colmn + 1 fresh buffers and returns the number of rows read. It
    ''' returns -1 on failure, except when the last recorded state is "S1C00", in which case the row
    ''' count, possibly 0, is returned instead.
    ''' </summary>
    Public Function GetFromUserTable( _
            xuser As String, _
            xtable As String, _
            max_field As Short, _
            max_colmn As Short, _
            ByRef rRecord As String(,), _
            ByRef anzcolumn As Short) As Integer
        Dim cc As Integer, recnr As Integer
        Dim cRecord() As cString
        ReDim cRecord(max_colmn)
        For cc = 0 To max_colmn
            cRecord(cc).Initialize()
        Next cc
        Dim UserTableRead As Boolean = ReadUserTable(xuser, xtable, max_colmn, cRecord, rRecord, max_field, recnr, anzcolumn)
        ReleasePins(cRecord)
        If Not UserTableRead AndAlso LastSqlState <> "S1C00" Then
            ' On failure the buffer array is cleared before it is let go.
            Array.Clear(cRecord, 0, cRecord.Length)   'daher Loeschen aller Strings
            GetFromUserTable = -1
        Else
            cRecord = Nothing
            GetFromUserTable = recnr
        End If

    End Function

    ''' <summary>
    ''' Drains the driver's diagnostics for a failed call into the collected text. For SQL_ERROR and
    ''' SQL_SUCCESS_WITH_INFO each record goes to PutErrMsg with xsql as context; other codes store
    ''' a fixed description with no state. Returns True only when a record's state equals
    ''' IgnoreState; draining then stops and that record is not stored, which lets ODBC_Connect
    ''' replace a "28000" with its own message.
    ''' </summary>
    Private Function ODBC_ErrInfo(rcode As Short, dbc As IntPtr, stmt As IntPtr, xsql As String, IgnoreState As String) As Boolean
        ' IgnoreState gibt einen SqlState an, der nicht als Fehler
        ' gewertet werden soll.

        Dim SqlState As New VB6.FixedLengthString(6)
        ' SqlState holds six characters for the five-character state plus NUL, ErrMsg 1024 for the
        ' message; ExchangeChr0 cuts both at the first NUL.
        Dim NativeError As Integer
        Dim ErrMsg As New VB6.FixedLengthString(1024)  'Fehlermeldungsbuffer
        Dim ErrMsgRet As Short   'Anzahl geschriebener Bytes
        Dim sqlrc As Short

        Select Case rcode                       'Was ist passiert ?

            Case SQL_ERROR, SQL_SUCCESS_WITH_INFO

				' es wird so lange abgerufen bis alle Message abgeholt wurden
				' (Return=> SQL_NO_DATA_FOUND )

                Do
                    ' Each call returns the next record; the loop ends on SQL_NO_DATA_FOUND or
                    ' when SQLError itself fails, which is stored with its code.
                    sqlrc = SqlError(sqlenv, dbc, stmt, SqlState.Value, NativeError, ErrMsg.Value, Len(ErrMsg.Value), ErrMsgRet)
                    Select Case sqlrc
                        Case SQL_SUCCESS          'SQLError() erfolgreich

                            If ExchangeChr0(SqlState.Value) = IgnoreState Then
                                ODBC_ErrInfo = True
                                Exit Function
                            End If

                            ' LastSqlState changes only for stored records, so an ignored state
                            ' leaves the previous value in place.
                            LastSqlState = ExchangeChr0(SqlState.Value)
                            PutErrMsg(xsql, LastSqlState, ExchangeChr0(ErrMsg.Value))

                        Case SQL_NO_DATA_FOUND   ' keine weiteren Nachrichten
                            Exit Do

                        Case Else 'SQLError() selbst fehlerhaft
                            PutErrMsg(xsql, sp_0, using1I16("SQLError() - Error: #", sqlrc))
                            Exit Do
                    End Select
                Loop

            Case SQL_INVALID_HANDLE            'ungueltiger Handle uebergeben
                PutErrMsg(xsql, sp_0, "INVALID HANDLE")

            Case SQL_STILL_EXECUTING           'Sql-Befehl wird noch ausgefuehrt
                PutErrMsg(xsql, sp_0, "STILL EXECUTING")

            Case SQL_NEED_DATA                 'es fehlen Daten
                PutErrMsg(xsql, sp_0, "NEED DATA")

            Case SQL_NO_DATA_FOUND             'es wurden keine Daten gefunden(entweder von der Datenbank selbst oder von einer ODBC-Funktion
                PutErrMsg(xsql, sp_0, "NO DATA FOUND")

            Case Else
                PutErrMsg(xsql, sp_0, using1I16("UNKNOWN ERROR: #", rcode))
        End Select

    End Function
    ''' <summary>
    ''' Commits the open transaction on the connection; on failure the error is stored under fct
    ''' plus " - SQLTransact(COMMIT)" and False is returned.
    ''' </summary>
    Public Function ODBC_Commit(fct As String) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short

		' Änderungen (Insert, Update, Delete ...) festschreiben

        sqlrc = SQLTransact(sqlenv, sqldbc, SQL_COMMIT)
        If sqlrc Then
            fct1 = fct + " - SQLTransact(COMMIT)"
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, fct1, sp_0)
        Else
            ODBC_Commit = True
        End If
    End Function
    ''' <summary>
    ''' Same as ODBC_Commit with SQL_ROLLBACK; SQL_Put_BinData calls it when a commit fails.
    ''' </summary>
    Public Function ODBC_Rollback(fct As String) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short

        sqlrc = SQLTransact(sqlenv, sqldbc, SQL_ROLLBACK)
        If sqlrc Then
            fct1 = fct + " - SQLTransact(ROLLBACK)"
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, fct1, sp_0)
        Else
            ODBC_Rollback = True
        End If
    End Function
    ''' <summary>
    ''' Allocates a statement on sqldbc into stmt and reports a failure under fct plus " -
    ''' SQLAllocStmt()".
    ''' </summary>
    Private Function ODBC_AllocStmt(ByRef fct As String, ByRef stmt As IntPtr) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short

        sqlrc = SQLAllocStmt(sqldbc, stmt)
        If sqlrc Then
            fct1 = fct + " - SQLAllocStmt()"
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, fct1, sp_0)
        Else
            ODBC_AllocStmt = True
        End If
    End Function
    ''' <summary>
    ''' Binds column ccol to the pinned buffer of xfield: binary SQL types as SQL_C_BINARY, every
    ''' other type as character data. xfield stays pinned until the next bind or ReleasePins frees
    ''' it.
    ''' </summary>
    Private Function ODBC_BindCol(fct As String, stmt As IntPtr, ccol As Short, fSqlType As Short, ByRef xfield As cString) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short
        Dim ObjectSqlType As Short
        Select Case fSqlType
            Case SQL_BINARY, SQL_VARBINARY, SQL_LONGVARBINARY
                ObjectSqlType = SQL_C_BINARY
            Case Else
                ObjectSqlType = SQL_C_CHAR
        End Select

        ' The driver keeps the address until the statement is dropped: the buffer is pinned, with
        ' 8 bytes after the data for the length that ReadBoundLengths copies into rlen.
        If xfield.Pin.IsAllocated Then xfield.Pin.Free()
        ' Example: with cStrLen1 = 502 the array is grown to index 509, giving bytes 0 to 501 for
        ' data and 502 to 509 for an eight-byte length.
        If UBound(xfield.x) < cStrLen1 + 7 Then ReDim Preserve xfield.x(cStrLen1 + 7)
        xfield.Pin = GCHandle.Alloc(xfield.x, GCHandleType.Pinned)
        ' Passes 502 as the data buffer length, so a character column holds up to 501 characters
        ' plus the NUL the driver adds.
        sqlrc = SQLBindCol(stmt, ccol, ObjectSqlType, xfield.Pin.AddrOfPinnedObject(), cStrLen1, xfield.Pin.AddrOfPinnedObject() + cStrLen1)
        If sqlrc Then
            fct1 = using1I16("SQLBindCol(#)", ccol)
            ODBC_ErrInfo(sqlrc, sqldbc, stmt, fct, sp_0)
        Else
            ODBC_BindCol = True
        End If
    End Function
    ''' <summary>
    ''' After a fetch, reads the first four bytes of each pinned column's length slot as an Int32
    ''' into rlen; in little-endian order a length of 5 reads as 5, and SQL_NULL_DATA written as
    ''' eight bytes also reads as -1. Unpinned columns keep their rlen.
    ''' </summary>
    Private Sub ReadBoundLengths(ByRef cRecord() As cString, maxcolumn As Integer)
        For i As Integer = 1 To maxcolumn
            If cRecord(i).Pin.IsAllocated Then cRecord(i).rlen = BitConverter.ToInt32(cRecord(i).x, cStrLen1)
        Next
    End Sub
    ''' <summary>
    ''' Frees every allocated pin in the array, index 0 included; columns never bound have no pin
    ''' and are skipped.
    ''' </summary>
    Private Sub ReleasePins(ByRef cRecord() As cString)
        For i As Integer = 0 To UBound(cRecord)
            If cRecord(i).Pin.IsAllocated Then cRecord(i).Pin.Free()
        Next
    End Sub
    ''' <summary>
    ''' Describes column ccol: the name into a 64-character buffer, cut at the first NUL, plus size,
    ''' SQL type and decimal digits; nullability is read but not returned.
    ''' </summary>
    Private Function ODBC_DescribeCol(
            fct As String,
            stmt As IntPtr,
            ccol As Short,
            ByRef ColName As String,
            ByRef cbColDef As Long,
            ByRef fSqlType As Short,
            ByRef ibScale As Short) As Boolean

        ' The buffer starts as a single space padded to 64 characters, so when the name has no NUL
        ' after it ExchangeChr0 trims the padding.
        Dim dummyfct As New VB6.FixedLengthString(4 * 16)
        dummyfct.Value = sp_1
        Dim sqlrc As Short
        Dim pcbColName As Short
        Dim ibNullable As Short
        sqlrc = SQLDescribeCol(stmt, ccol, dummyfct.Value, 4 * 16, pcbColName, fSqlType, cbColDef, ibScale, ibNullable)
        If sqlrc Then
            using1I16("SQLDescribeCol(#)", ccol)
            ODBC_ErrInfo(sqlrc, sqldbc, stmt, fct, sp_0)
        Else
            ColName = ExchangeChr0(dummyfct.Value)
            ODBC_DescribeCol = True
        End If
    End Function
    ''' <summary>
    ''' Gets the column count of stmt's result into ccol, recording any error under fct.
    ''' </summary>
    Private Function ODBC_NumResultCols(fct As String, stmt As IntPtr, ByRef ccol As Short) As Boolean
        Dim sqlrc As Short
        sqlrc = SQLNumResultCols(stmt, ccol)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, stmt, fct, sp_0)
        Else
            ODBC_NumResultCols = True
        End If
    End Function
    ''' <summary>
    ''' SQL_CLOSE ends the open cursor but keeps the handle and its bindings.
    ''' </summary>
    Private Function ODBC_CloseStmt(ByRef fct As String, stmt As IntPtr) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short

        sqlrc = SQLFreeStmt(stmt, SQL_CLOSE)
        If sqlrc Then
            fct1 = fct + " - SQLFreeStmt(SQL_CLOSE)"
            ODBC_ErrInfo(sqlrc, sqldbc, stmt, fct1, sp_0)
        Else
            ODBC_CloseStmt = True
        End If
    End Function
    ''' <summary>
    ''' Frees the statement with SQL_DROP and zeroes stmt on success so later checks see no handle;
    ''' "S1000" is passed as IgnoreState, so such a record is not stored.
    ''' </summary>
    Private Function ODBC_DropStmt(fct As String, ByRef stmt As IntPtr) As Boolean
        Dim fct1 As String
        Dim sqlrc As Short
        sqlrc = SQLFreeStmt(stmt, SQL_DROP)
        If sqlrc Then
            fct1 = fct + " - SQLFreeStmt(SQL_DROP)"
            ODBC_ErrInfo(sqlrc, sqldbc, stmt, fct1, "S1000")
        Else
            stmt = 0
            ODBC_DropStmt = True
        End If
    End Function
    ''' <summary>
    ''' Sets autocommit on (1) or off (0) and returns the raw code; SqlState receives LastSqlState
    ''' whatever the outcome, so after success it can hold the state of an earlier error.
    ''' </summary>
    Public Function SwitchAutoCommit(SwitchOn As Boolean, ByRef SqlState As String) As Short
        Dim sqlrc As Short

        If SwitchOn Then
            sqlrc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 1)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=1)", sp_0)
            End If
        Else
            sqlrc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", sp_0)
            End If
        End If
        SqlState = LastSqlState
        SwitchAutoCommit = sqlrc
    End Function
    ''' <summary>
    ''' Drops the previous xstmt, allocates a new one and executes sel directly; True means the
    ''' statement ran, with any result left on xstmt for SQLExec to read.
    ''' </summary>
    Public Function ODBC_ExecXStmt(fct As String, sel As String) As Boolean
        Dim sqlrc As Short

        If xstmt <> 0 Then ODBC_DropStmt(fct, xstmt)

        sqlrc = SQLAllocStmt(sqldbc, xstmt)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(xstmt)", sp_0)
            Exit Function
        End If

        Dim c_msg As String
        ' On failure xstmt stays allocated; the next call here or ODBC_Disconnect drops it.
        sqlrc = SQLExecDirect(xstmt, sel + Chr(0), SQL_NTS)
        If sqlrc Then
            c_msg = "SQLExecDirect(" + sel + ")"
            ODBC_ErrInfo(sqlrc, sqldbc, xstmt, c_msg, sp_0)
        Else
            ODBC_ExecXStmt = True
        End If
    End Function
    ''' <summary>
    ''' Opens the connection in three stages (environment, connection handle, connect), setting a
    ''' flag after each, then switches autocommit off; any earlier connection is closed first. The
    ''' return value is set as soon as SQLConnect succeeds, while SQL_PassConnect, which controls
    ''' the commit and SQLDisconnect in ODBC_Disconnect, is set only when autocommit was switched
    ''' off or the driver answered "S1C00".
    ''' </summary>
    Public Function ODBC_Connect(odbcname As String, uid As String, pwd As String) As Boolean
        Dim sqlrc As Short
        Dim ErrMsg1 As String
        Dim ErrMsg2 As String
        ODBC_Disconnect()

        sqlrc = SQLAllocEnv(sqlenv)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()", sp_0)
        Else
            SQL_AllocEnv = True

            sqlrc = SQLAllocConnect(sqlenv, sqldbc)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()", sp_0)
            Else
                SQL_PassAllocConnect = True

                ' Each argument is NUL-terminated and passed with SQL_NTS.
                sqlrc = SQLConnect(sqldbc, odbcname + Chr(0), SQL_NTS, uid + Chr(0), SQL_NTS, pwd + Chr(0), SQL_NTS)
                Select Case sqlrc
                    Case SQL_SUCCESS
                        ODBC_Connect = True
                    Case SQL_SUCCESS_WITH_INFO
                        ODBC_ErrInfo(sqlrc, sqldbc, 0, "SQLConnect(" + odbcname + ")", sp_0)
                        ODBC_Connect = True
                    Case Else
                        ' A rejected login ("28000") is not stored as the driver sent it; a
                        ' message naming uid and odbcname takes its place and the handles are
                        ' released. Other failures keep the driver's records and leave the
                        ' environment and connection handle allocated until the next connect or
                        ' disconnect.
                        If ODBC_ErrInfo(sqlrc, sqldbc, 0, "SQLConnect(" + odbcname + ")", "28000") Then
                            ErrMsg1 = using2S("Anmeldung als '#' an '#' wurde abgelehnt.", uid, odbcname)
                            ErrMsg2 = "Bitte Benutzername und Kennwort überprüfen."
                            PutErrMsg(ErrMsg1, sp_0, ErrMsg2)

                            ODBC_Disconnect()
                            Exit Function
                        End If
                        Exit Function
                End Select
                sqlrc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
                If sqlrc Then
                    ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", sp_0)
                    ' "S1C00" is tolerated here, so a driver without this option still connects,
                    ' in its default commit mode.
                    If LastSqlState <> "S1C00" Then
                        Exit Function
                    End If
                End If
                SQL_PassConnect = True
            End If
        End If 
    End Function

    ''' <summary>
    ''' Same stages as ODBC_Connect, but it also reports a state in SqlState: "28000" for a rejected
    ''' login, LastSqlState for any other connect failure. It does not tolerate "S1C00" when
    ''' switching autocommit off, and then leaves SQL_PassConnect unset.
    ''' </summary>
    Public Function ODBC_Connect_X(odbcname As String, uid As String, pwd As String, ByRef SqlState As String) As Boolean
        Dim sqlrc As Short
        Dim ErrMsg1 As String
        Dim ErrMsg2 As String
        ODBC_Disconnect()

        sqlrc = SQLAllocEnv(sqlenv)
        If sqlrc Then
            ODBC_ErrInfo(sqlrc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()", sp_0)
        Else
            SQL_AllocEnv = True

            sqlrc = SQLAllocConnect(sqlenv, sqldbc)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()", sp_0)
            Else
                SQL_PassAllocConnect = True

                sqlrc = SQLConnect(sqldbc, odbcname + Chr(0), SQL_NTS, uid + Chr(0), SQL_NTS, pwd + Chr(0), SQL_NTS)
                Select Case sqlrc
                    Case SQL_SUCCESS
                        ODBC_Connect_X = True
                    Case SQL_SUCCESS_WITH_INFO
                        ODBC_ErrInfo(sqlrc, sqldbc, 0, "SQLConnect(" + odbcname + ")", sp_0)
                        ODBC_Connect_X = True
                    Case Else
                        If ODBC_ErrInfo(sqlrc, sqldbc, 0, "SQLConnect(" + odbcname + ")", "28000") Then
                            ErrMsg1 = using2S("Anmeldung als '#' an '#' wurde abgelehnt.", uid, odbcname)
                            ErrMsg2 = "Bitte UserID und Kennwort überprüfen."
                            PutErrMsg(ErrMsg1, sp_0, ErrMsg2)

                            ODBC_Disconnect()
                            SqlState = "28000"
                            Exit Function
                        End If
                        SqlState = LastSqlState
                        Exit Function
                End Select
                sqlrc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
                If sqlrc Then
                    ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", sp_0)
                    Exit Function
                End If
                SQL_PassConnect = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Releases in reverse order of connecting: commits pending work, drops xstmt, disconnects,
    ''' frees the connection, then the environment. Each flag is cleared before its call, so a
    ''' failing release is not tried again later. sqldbc is zeroed only after its handle is freed,
    ''' which the Get* methods use as their not-connected test.
    ''' </summary>
    Public Sub ODBC_Disconnect()
        Dim sqlrc As Short
        If SQL_PassConnect Then
            ODBC_Commit("ODBC_Disconnect()")
        End If
        If xstmt <> 0 Then ODBC_DropStmt("xstmt", xstmt)

        If SQL_PassConnect Then
            SQL_PassConnect = False
            sqlrc = SQLDisconnect(sqldbc)
            If sqlrc Then
                ' "S1000" is passed as IgnoreState, so a record with that state ends draining
                ' without being stored; the frees below do the same with "S1010".
                ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLDisconnect()", "S1000")
            End If
        End If

        If (SQL_PassAllocConnect) Then
            SQL_PassAllocConnect = False
            sqlrc = SQLFreeConnect(sqldbc)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, sqldbc, SQL_NULL_STMT, "SQLFreeConnect()", "S1010")
            Else
                sqldbc = 0
            End If
        End If

        If (SQL_AllocEnv) Then
            SQL_AllocEnv = False
            sqlrc = SQLFreeEnv(sqlenv)
            If sqlrc Then
                ODBC_ErrInfo(sqlrc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLFreeEnv()", "S1010")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns count copies of the first character of c; using1I and using2I build "@" masks with
    ''' it, for example StringS("@", 3) gives "@@@".
    ''' </summary>
    Public Function StringS(c As String, count As Integer) As String
        Return New String(c, count)
    End Function


    ' **************** String-Manipulations-Functions *****************
    Public Function using1I16(u As String, p1 As Short) As String
        ' Widens the Short and formats it through using1I.
        using1I16 = using1I(u, p1)
    End Function

    ''' <summary>
    ''' Replaces the first run of "#" in u with the decimal text of p1, right-aligned in the run;
    ''' the run is widened with spaces first when the number is longer. "SQLBindCol(#)" with 12: the
    ''' run has length 1, "12" needs 2, one space is inserted to give "SQLBindCol( #)", and Mid
    ''' writes "12" over positions 12 and 13, giving "SQLBindCol(12)". A template without "#" comes
    ''' back unchanged.
    ''' </summary>
    Public Function using1I(u As String, p1 As Integer) As String
        Dim c As String = u
        Dim tmpx As String
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim len1 As Integer
        Dim len2 As Integer

        ' The loop counts consecutive "#": "x###y" gives pos1 2 and len1 3.
        pos1 = InStr(1, u, "#", CompareMethod.Text)
        len1 = 1
        If pos1 = 0 Then
            Return c
        End If
        For pos2 = (pos1 + 1) To Len(u)
            If InStr(pos2, u, "#", CompareMethod.Text) <> pos2 Then Exit For
            len1 = len1 + 1
        Next pos2

        ' Str puts a space before non-negative numbers, which LTrim removes; a negative keeps its
        ' minus sign, so -5 needs two characters.
        pos2 = Len(LTrim(Str(p1)))
        If pos2 > len1 Then
            len2 = pos2 - len1
            tmpx = c
            c = Mid(tmpx, 1, pos1 - 1) + Space(len2) + Mid(tmpx, pos1)
            len1 = pos2
        End If

        ' Format with an "@" mask of the run's length right-aligns the text: 7 in "###" gives "
        ' 7".
        Mid(c, pos1, len1) = VB6.Format(p1, StringS("@", len1))
        using1I = c
    End Function

    ''' <summary>
    ''' Same as using1I but writes p1 as is from the start of the run: "SQLExec(#)" with "abc"
    ''' becomes "SQLExec(abc)". A p1 shorter than the run overwrites only its own length, leaving
    ''' the remaining "#" characters, and an empty p1 leaves the run as it was.
    ''' </summary>
    Public Function using1S(u As String, p1 As String) As String
        Dim c As String = u
        Dim tmpx As String
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim len1 As Integer
        Dim len2 As Integer

        pos1 = InStr(1, u, "#", CompareMethod.Text)
        len1 = 1
        If pos1 = 0 Then
            Return c
        End If
        For pos2 = (pos1 + 1) To Len(u)
            If InStr(pos2, u, "#", CompareMethod.Text) <> pos2 Then Exit For
            len1 = len1 + 1
        Next pos2

        pos2 = Len(p1)
        If pos2 > len1 Then
            len2 = pos2 - len1
            tmpx = c
            c = Mid(tmpx, 1, pos1 - 1) + Space(len2) + Mid(tmpx, pos1)
            len1 = pos2
        End If

        Mid(c, pos1, len1) = p1
        using1S = c
    End Function

    ''' <summary>
    ''' Widens both Shorts and formats them through using2I.
    ''' </summary>
    Public Function using2I16(u As String, p1 As Short, p2 As Short) As String
        using2I16 = using2I(u, p1, p2)
    End Function
    ''' <summary>
    ''' Fills the first two runs of "#" in u with p1 and p2, each as using1I does for one. Where the
    ''' first run's scan stops, pos1_end holds the position of the next "#", shifted by any spaces
    ''' inserted for p1; without a second "#" after the first run, only p1 is filled.
    ''' </summary>
    Public Function using2I(u As String, p1 As Integer, p2 As Integer) As String
        Dim c As String = u
        Dim tmpx As String
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim pos3 As Integer

        Dim len1 As Integer
        Dim len2 As Integer
        Dim len3 As Integer    ' Platzhalter

        Dim len_x1 As Integer   'erweiterte Laenge pos1-index
        Dim len_x2 As Integer   'erweiterte Laenge pos2-index

        Dim pos1_end As Integer
        Dim pos2_end As Integer
        pos1 = InStr(1, u, "#", CompareMethod.Text)
        len1 = 1
        If pos1 = 0 Then
            using2I = c
            Exit Function
        End If
        For pos3 = (pos1 + 1) To Len(u)
            pos1_end = InStr(pos3, u, "#", CompareMethod.Text)
            If pos1_end <> pos3 Then Exit For
            len1 = len1 + 1
        Next pos3

        len2 = Len(LTrim(Str(p1)))
        If len2 > len1 Then
            len_x1 = len2 - len1
            ' Example: in "# of #" with p1 = 123, pos1_end is 6, the run is widened by 2, so the
            ' second "#" moves to 8 and the result so far is "123 of #".
            If pos1_end > 0 Then pos1_end = pos1_end + len_x1
            tmpx = c
            c = Mid(tmpx, 1, pos1 - 1) + Space(len_x1) + Mid(tmpx, pos1)
            len1 = len2
        End If

        Mid(c, pos1, len1) = VB6.Format(p1, StringS("@", len1))

        pos2_end = pos1_end

        pos2 = pos2_end
        len2 = 1
        ' A zero pos2, or one inside the first run, ends here with only p1 filled.
        If pos2 < pos1 + len1 Then
            using2I = c
            Exit Function
        End If
        For pos3 = (pos2 + 1) To Len(c)
            pos2_end = InStr(pos3, c, "#", CompareMethod.Text)
            If pos2_end <> pos3 Then Exit For
            len2 = len2 + 1
        Next pos3

        len3 = Len(LTrim(Str(p2)))
        If len3 > len2 Then
            len_x2 = len3 - len2
            tmpx = c
            c = Mid(tmpx, 1, pos2 - 1) + Space(len_x2) + Mid(tmpx, pos2)
            len2 = len3
        End If

        Mid(c, pos2, len2) = VB6.Format(p2, StringS("@", len2))
        using2I = c
    End Function

    ''' <summary>
    ''' Same as using2I with strings written as is: "SQL_Get_BinData(#, #, ...)" with "T" and "W"
    ''' gives "SQL_Get_BinData(T, W, ...)"; with "Tab" as p1, two spaces are inserted, the second
    ''' "#" moves from 20 to 22, and the result is "SQL_Get_BinData(Tab, W, ...)".
    ''' </summary>
    Public Function using2S(u As String, p1 As String, p2 As String) As String
        Dim c As String = u
        Dim tmpx As String
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim pos3 As Integer

        Dim len1 As Integer
        Dim len2 As Integer
        Dim len3 As Integer    ' Platzhalter

        Dim len_x1 As Integer   'erweiterte Laenge pos1-index
        Dim len_x2 As Integer   'erweiterte Laenge pos2-index

        Dim pos1_end As Integer
        Dim pos2_end As Integer

        pos1 = InStr(1, u, "#", CompareMethod.Text)
        len1 = 1
        If pos1 = 0 Then
            using2S = c
            Exit Function
        End If
        For pos3 = (pos1 + 1) To Len(u)
            pos1_end = InStr(pos3, u, "#", CompareMethod.Text)
            If pos1_end <> pos3 Then Exit For
            len1 = len1 + 1
        Next pos3

        len2 = Len(p1)
        If len2 > len1 Then
            len_x1 = len2 - len1
            If pos1_end > 0 Then pos1_end = pos1_end + len_x1
            tmpx = c
            c = Mid(tmpx, 1, pos1 - 1) + Space(len_x1) + Mid(tmpx, pos1)
            len1 = len2
        End If

        Mid(c, pos1, len1) = p1
        pos2_end = pos1_end

        pos2 = pos2_end
        len2 = 1
        If pos2 < pos1 + len1 Then
            using2S = c
            Exit Function
        End If
        For pos3 = (pos2 + 1) To Len(c)
            pos2_end = InStr(pos3, c, "#", CompareMethod.Text)
            If pos2_end <> pos3 Then Exit For
            len2 = len2 + 1
        Next pos3

        len3 = Len(p2)
        If len3 > len2 Then
            len_x2 = len3 - len2
            tmpx = c
            c = Mid(tmpx, 1, pos2 - 1) + Space(len_x2) + Mid(tmpx, pos2)
            len2 = len3
        End If

        Mid(c, pos2, len2) = p2
        using2S = c
    End Function

    ''' <summary>
    ''' Releases the connection and handles through ODBC_Disconnect.
    ''' </summary>
    Private Sub TerminateClass()
        ODBC_Disconnect()
    End Sub
End Class
