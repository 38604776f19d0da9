''' <summary>
''' Declares the native ODBC entry points in odbc32.dll and the wsqlcalt.dll calls, together with
''' the ODBC and HLI numeric codes they take and return, and the structures that hold per-statement
''' and per-column state. A StmtType carries an ODBC statement handle, its result column count, some
''' statement strings and one BufType per column. Each BufType's byte array and length indicator can
''' be given to SQLBindCol by address, and the GCHandle field lets that array stay fixed in memory
''' while bound. CopyArrayToString turns fetched bytes into text. Handles move in ODBC order:
''' environment, connection, statement, then prepare or execute, bind, fetch, and free in reverse.
''' </summary>
Module HLI2ODBC4
    ''' <summary>
    ''' Holds one bound result column: b receives the column data and rLen the driver's length or
    ''' null indicator. SQLBindCol takes raw addresses, so b must stay pinned through Pin for as
    ''' long as the binding lasts, or a garbage collection could move it under the driver.
    ''' </summary>
    Public Structure BufType
        Dim b() As Byte
        Dim rLen As Integer
        Dim bLen As Integer
        Dim sqlType As Short
        Dim Pin As GCHandle
    End Structure
    ''' <summary>
    ''' Same buffer and indicator pair as BufType, without the length and SQL type fields.
    ''' </summary>
    Public Structure BufType_8k
        Dim b() As Byte
        Dim rLen As Integer
        Dim Pin As GCHandle
    End Structure
    ''' <summary>
    ''' Holds one ODBC statement; buf is expected to hold one entry per result column, Cols of them,
    ''' for binding.
    ''' </summary>
    Public Structure StmtType
        Dim SqlStmt As IntPtr
        Dim Cols As Short
        Dim Stmt As String
        Dim Curs As String
        Dim xsql As String
        Dim buf() As BufType
    End Structure

    ''' <summary>
    ''' Values for the fFetchType argument of SQLExtendedFetch; irow is only read for ABSOLUTE and
    ''' RELATIVE.
    ''' </summary>
    Public Const SQL_FETCH_NEXT As Short = &H1S
    Public Const SQL_FETCH_FIRST As Short = &H2S
    Public Const SQL_FETCH_LAST As Short = &H3S
    Public Const SQL_FETCH_PRIOR As Short = &H4S
    Public Const SQL_FETCH_ABSOLUTE As Short = &H5S
    Public Const SQL_FETCH_RELATIVE As Short = &H6S
    ''' <summary>
    ''' Values SQLExtendedFetch writes into rgfRowStatus for a fetched row.
    ''' </summary>
    Public Const SQL_ROW_SUCCESS As Short = 0
    Public Const SQL_ROW_DELETED As Short = 1
    Public Const SQL_ROW_UPDATED As Short = 2
    Public Const SQL_ROW_NOROW As Short = 3
    Public Const SQL_CONCUR_READ_ONLY As Short = 1
    Public Const SQL_SCROLL_FORWARD_ONLY As Short = 0
    ''' <summary>
    ''' Negative values go in the crowKeySet argument of SQLSetScrollOptions to choose the cursor
    ''' model instead of a keyset size.
    ''' </summary>
    Public Const SQL_SCROLL_KEYSET_DRIVEN As Short = -1
    Public Const SQL_KEYSET_DRIVEN As Short = SQL_SCROLL_KEYSET_DRIVEN
    Public Const SQL_SCROLL_DYNAMIC As Short = -2
    ''' <summary>
    ''' Information types accepted by SQLGetInfo as fInfoType.
    ''' </summary>
    Public Const SQL_DRIVER_NAME As Short = 6
    Public Const SQL_DATABASE_NAME As Short = 16
    Public Const SQL_DATA_SOURCE_READ_ONLY As Short = 25
    Public Const SQL_CATALOG_TERM As Short = 42
    ''' <summary>
    ''' Values for fDriverCompletion of SQLDriverConnect; only NOPROMPT never shows a dialog, so
    ''' only it works without a valid hwnd.
    ''' </summary>
    Public Const SQL_DRIVER_NOPROMPT As Short = 0
    Public Const SQL_DRIVER_COMPLETE As Short = 1
    Public Const SQL_DRIVER_PROMPT As Short = 2
    Public Const SQL_DRIVER_COMPLETE_REQUIRED As Short = 3
    ''' <summary>
    ''' Return codes of the ODBC calls; SUCCESS_WITH_INFO is also a success, so a test for
    ''' SQL_SUCCESS alone treats it as failure.
    ''' </summary>
    Public Const SQL_SUCCESS As Short = 0
    Public Const SQL_ERROR As Short = (-1)
    Public Const SQL_INVALID_HANDLE As Short = (-2)
    Public Const SQL_SUCCESS_WITH_INFO As Short = 1
    Public Const SQL_STILL_EXECUTING As Short = 2
    Public Const SQL_NEED_DATA As Short = 99
    Public Const SQL_NO_DATA_FOUND As Short = 100
    ''' <summary>
    ''' SQL_NTS as a length means the string is null terminated; SQL_NULL_DATA in an indicator such
    ''' as rLen means the column value is NULL.
    ''' </summary>
    Public Const SQL_NTS As Short = (-3)
    Public Const SQL_NULL_DATA As Short = (-1)
    Public Const SQL_DATA_AT_EXEC As Short = (-2)
    Public Const SQL_NO_TOTAL As Short = (-4)
    ''' <summary>
    ''' Values up to 5 are statement options; 101 to 108 are connection options for
    ''' SQLSetConnectOption.
    ''' </summary>
    Public Const SQL_QUERY_TIMEOUT As Short = 0
    Public Const SQL_MAX_ROWS As Short = 1
    Public Const SQL_NOSCAN As Short = 2
    Public Const SQL_MAX_LENGTH As Short = 3
    Public Const SQL_ASYNC_ENABLE As Short = 4
    Public Const SQL_BIND_TYPE As Short = 5
    Public Const SQL_ACCESS_MODE As Short = 101
    Public Const SQL_AUTOCOMMIT As Short = 102
    Public Const SQL_LOGIN_TIMEOUT As Short = 103
    Public Const SQL_OPT_TRACE As Short = 104
    Public Const SQL_OPT_TRACEFILE As Short = 105
    Public Const SQL_TRANSLATE_DLL As Short = 106
    Public Const SQL_TRANSLATE_OPTION As Short = 107
    Public Const SQL_TXN_ISOLATION As Short = 108
    Public Const SQL_CONNECT_OPT_DRVR_START As Short = 1000
    ''' <summary>
    ''' fType values for SQLTransact.
    ''' </summary>
    Public Const SQL_COMMIT As Short = 0
    Public Const SQL_ROLLBACK As Short = 1
    ''' <summary>
    ''' SQLFreeStmt options: CLOSE only closes the cursor so the handle can run again, while DROP
    ''' frees the handle and SqlStmt must not be used afterwards.
    ''' </summary>
    Public Const SQL_CLOSE As Short = 0
    Public Const SQL_DROP As Short = 1
    Public Const SQL_UNBIND As Short = 2
    Public Const SQL_RESET_PARAMS As Short = 3
    ''' <summary>
    ''' SQL data types, as SQLDescribeCol reports them in fSqlType.
    ''' </summary>
    Public Const SQL_WVARCHAR As Short = (-9)
    Public Const SQL_WCHAR As Short = (-8)
    Public Const SQL_TYPE_NULL As Short = 0
    Public Const SQL_CHAR As Short = 1
    Public Const SQL_NUMERIC As Short = 2
    Public Const SQL_DECIMAL As Short = 3
    Public Const SQL_INTEGER As Short = 4
    Public Const SQL_SMALLINT As Short = 5
    Public Const SQL_FLOAT As Short = 6
    Public Const SQL_REAL As Short = 7
    Public Const SQL_DOUBLE As Short = 8
    Public Const SQL_DATE As Short = 9
    Public Const SQL_TIME As Short = 10
    Public Const SQL_TIMESTAMP As Short = 11
    Public Const SQL_VARCHAR As Short = 12
    Public Const SQL_BIT As Short = (-7)
    Public Const SQL_TINYINT As Short = (-6)
    Public Const SQL_BIGINT As Short = (-5)
    Public Const SQL_LONGVARBINARY As Short = (-4)
    Public Const SQL_VARBINARY As Short = (-3)
    Public Const SQL_BINARY As Short = (-2)
    Public Const SQL_LONGVARCHAR As Short = (-1)
    ''' <summary>
    ''' C data types for the iCType argument of SQLBindCol, telling the driver how to convert into
    ''' the bound buffer.
    ''' </summary>
    Public Const SQL_C_DEFAULT As Short = 99
    Public Const SQL_SIGNED_OFFSET As Short = (-20)
    Public Const SQL_UNSIGNED_OFFSET As Short = (-22)
    Public Const SQL_TYPE_MIN As Short = (-7)
    Public Const SQL_TYPE_MAX As Short = 12
    Public Const SQL_ALL_TYPES As Short = 0
    Public Const SQL_C_CHAR As Short = 1
    Public Const SQL_C_WCHAR As Short = SQL_WCHAR
    Public Const SQL_C_LONG As Short = 4
    Public Const SQL_C_SHORT As Short = 5
    Public Const SQL_C_FLOAT As Short = 7
    Public Const SQL_C_DOUBLE As Short = 8
    Public Const SQL_C_DATE As Short = 9
    Public Const SQL_C_TIME As Short = 10
    Public Const SQL_C_TIMESTAMP As Short = 11
    Public Const SQL_C_BINARY As Short = (-2)
    Public Const SQL_C_BIT As Short = (-7)
    Public Const SQL_C_TINYINT As Short = (-6)
    Public Const SQL_C_ULONG As Integer = (-18)
    ''' <summary>
    ''' Parameter kinds used by ODBC parameter descriptions.
    ''' </summary>
    Public Const SQL_PARAM_TYPE_UNKNOWN As Short = 0
    Public Const SQL_PARAM_INPUT As Short = 1
    Public Const SQL_PARAM_INPUT_OUTPUT As Short = 2
    Public Const SQL_RESULT_COL As Short = 3
    Public Const SQL_PARAM_OUTPUT As Short = 4
    Public Const SQL_RETURN_VALUE As Short = 5

    ''' <summary>
    ''' HLI result codes: negative values are errors, zero is no error, 100 is not found and 101 is
    ''' truncation.
    ''' </summary>
    Public Const SQLE_HLI_CONNECTION_IN_USE As Integer = -410
    Public Const SQLE_HLI_BAD_STATEMENT As Integer = -402
    Public Const SQLE_HLI_BAD_SYNTAX As Integer = -400
    Public Const SQLE_NOT_ENOUGH_HOST_VARS As Integer = -188
    Public Const SQLE_CURSOR_NOT_OPEN As Integer = -180
    Public Const SQLE_CURSOR_ALREADY_OPEN As Integer = -172
    Public Const SQLE_CURSOR_NOT_DECLARED As Integer = -170
    Public Const SQLE_NOT_IMPLEMENTED As Integer = -134
    Public Const SQLE_STILL_ACTIVE_CONNECTIONS As Integer = -109
    Public Const SQLE_CONNECTION_NOT_FOUND As Integer = -108
    Public Const SQLE_TOO_MANY_CONNECTIONS As Integer = -102
    Public Const SQLE_NOT_CONNECTED As Integer = -101
    Public Const SQLE_NO_MEMORY As Integer = -86
    Public Const SQLE_UNABLE_TO_START_DATABASE As Integer = -82
    Public Const SQLE_DATABASE_NOT_ACTIVE As Integer = -74
    Public Const SQLE_NOERROR As Integer = 0
    Public Const SQLE_NOTFOUND As Integer = 100
    Public Const SQLE_TRUNCATED As Integer = 101

    ''' <summary>
    ''' Decodes the first Length bytes as code page 1252 and overwrites xString in place from its
    ''' first character. The Mid$ statement never changes the string's length. With ten spaces and
    ''' the bytes for "abc" with Length 3, the result is "abc" and seven spaces. A Length beyond the
    ''' array makes GetString throw.
    ''' </summary>
    Public Sub CopyArrayToString(ByRef xString As String, ByVal xArray() As Byte, ByVal Length As Integer)
        Mid$(xString, 1, Length) = Encoding.GetEncoding(1252).GetString(xArray, 0, Length)
    End Sub
    ''' <summary>
    ''' Only this entry point is declared Unicode, so CmdLen counts characters. The other String
    ''' arguments in this module are passed as ANSI. Mono passes a Declare's ByVal String as ANSI
    ''' whatever the Declare says, hence the MarshalAs.
    ''' </summary>
    Public Declare Unicode Function SQLExecDirect Lib "odbc32.dll" Alias "SQLExecDirectW" (ByVal hstmt As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal SqlCmd As String, ByVal CmdLen As Integer) As Short
    ''' <summary>
    ''' The command goes out as an ANSI string; the Integer result is the call's return code.
    ''' </summary>
    Public Declare Function hli_wsqlexec Lib "wsqlcalt.dll" Alias "wsqlexec" (ByVal cmd As String) As Integer
    ''' <summary>
    ''' ind is written back through ByRef, and BufLen bounds what the callee may place in buf.
    ''' </summary>
    Public Declare Function hli_wsqlgetfield Lib "wsqlcalt.dll" Alias "wsqlgetfield" (ByVal cur As String, ByVal Index As Integer, ByRef ind As Short, ByVal buf As String, ByVal BufLen As Integer) As Integer
    Public Declare Function hli_wsqllasterror Lib "wsqlcalt.dll" Alias "wsqllasterror" (ByVal buf As String, ByVal BufLen As Integer) As Integer
    ''' <summary>
    ''' pcrow receives the number of rows fetched and rgfRowStatus a SQL_ROW_* value; irow matters
    ''' only for absolute or relative fetches.
    ''' </summary>
    Public Declare Function SQLExtendedFetch Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal fFetchType As Short, ByVal irow As Long, ByRef pcrow As Long, ByRef rgfRowStatus As Short) As Short
    Public Declare Function SQLSetScrollOptions Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal fConcurrency As Short, ByVal crowKeySet As Long, ByVal crowRowSet As Short) As Short
    Public Declare Function SQLTables Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal szTableQualifier As String, ByVal cbTableQualifier As Short, ByVal szTableOwner As String, ByVal cbTableOwner As Short, ByVal szTableName As String, ByVal cbTableName As Short, ByVal szTableType As String, ByVal cbTableType As Short) As Short

    'Handle management functions
    Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef phenv As IntPtr) As Short
    ''' <summary>
    ''' Free in reverse order of allocation: statements with SQL_DROP, then SQLDisconnect and
    ''' SQLFreeConnect, and SQLFreeEnv last, because ODBC will not free a handle that still has live
    ''' child handles.
    ''' </summary>
    Declare Function SQLFreeEnv Lib "odbc32.dll" (ByVal henv As IntPtr) As Short
    Declare Function SQLAllocConnect Lib "odbc32.dll" (ByVal henv As IntPtr, ByRef phdbc As IntPtr) As Short
    Declare Function SQLFreeConnect Lib "odbc32.dll" (ByVal hdbc As IntPtr) As Short
    ''' <summary>
    ''' Each length argument may be SQL_NTS for a null-terminated string.
    ''' </summary>
    Declare Function SQLConnect Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByVal DbaseName As String, ByVal para1 As Short, ByVal UserId As String, ByVal para2 As Short, ByVal PWord As String, ByVal para3 As Short) As Short
    Declare Function SQLSetConnectOption Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByVal fOption As Short, ByVal vParam As Long) As Short
    Declare Function SQLDisconnect Lib "odbc32.dll" (ByVal hdbc As IntPtr) As Short
    Declare Function SQLAllocStmt Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByRef phstmt As IntPtr) As Short
    Declare Function SQLFreeStmt Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal para1 As Short) As Short

    ' binding cursor
    Declare Function SQLBindCol Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal icol As Short, ByVal iCType As Short, ByVal ValuePtr As IntPtr, ByVal ValueMax As Long, ByVal RetValue As IntPtr) As Short
    Declare Function SQLFetch Lib "odbc32.dll" (ByVal hstmt As IntPtr) As Short

    ' Preparing & executing SQL
    Declare Function SQLNumResultCols Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByRef cCol As Short) As Short
    ''' <summary>
    ''' Prepare once and call SQLExecute as often as needed; cbSqlStr may be SQL_NTS.
    ''' </summary>
    Declare Function SQLPrepare Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal szSqlStr As String, ByVal cbSqlStr As Integer) As Short
    Declare Function SQLExecute Lib "odbc32.dll" (ByVal hstmt As IntPtr) As Short
    Declare Function SQLTransact Lib "odbc32.dll" (ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal fType As Short) As Short
    ''' <summary>
    ''' SqlState needs room for five characters plus a terminator. Repeated calls return further
    ''' diagnostics until SQL_NO_DATA_FOUND.
    ''' </summary>
    Declare Function SqlError Lib "odbc32.dll" Alias "SQLError" (ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal hstmt As IntPtr, ByVal SqlState As String, ByRef NativeError As Integer, ByVal ErrMsg As String, ByVal ErrMsgMax As Short, ByRef ErrMsgRet As Short) As Short

    ' Results processing functions
    Declare Function SQLDescribeCol Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal icol As Short, ByVal szColName As String, ByVal cbColNameMax As Short, ByRef cbColName As Short, ByRef fSqlType As Short, ByRef cbColDef As Long, ByRef ibScale As Short, ByRef fNullable As Short) As Short
    ''' <summary>
    ''' fInfoType takes values such as SQL_DRIVER_NAME or SQL_DATABASE_NAME, and the answer is
    ''' written into rgbInfoValue up to cbInfoValueMax.
    ''' </summary>
    Declare Function SQLGetInfo Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByVal fInfoType As Short, ByVal rgbInfoValue As String, ByVal cbInfoValueMax As Short, ByRef pcbInfoValue As Short) As Short

    ' User login
    Declare Function SQLDriverConnect Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByVal hwnd As IntPtr, ByVal szConnStrIn As String, ByVal cbConnStrIn As Short, ByVal szConnStrOut As String, ByVal cbConnStrOutMax As Short, ByRef pcbConnStrOut As Short, ByVal fDriverCompletion As Short) As Short
End Module
