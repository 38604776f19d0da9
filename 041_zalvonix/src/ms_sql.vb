Public Class ms_sql

    Private Const MAX_XCON As Integer = 6
    Private SqlCon(MAX_XCON) As SqlClient.SqlConnection
    Private Transaction(MAX_XCON) As SqlClient.SqlTransaction
    Private ConName(MAX_XCON) As String

    Private SqlExecLock As Object
    Private SqlThreadData As FUNCTIONS.SqlThreadDataStruc

    Private LastSqlError As SqlClient.SqlError
    Private DatabaseName As String
    Private ConnectionString As String
    Private DebugFile As String
    Private xCon As Integer
    Private RunAsThread As Boolean
    Private ThreadInProgress As Boolean
    Private CancelProgram As Boolean
    Private TransactionInProgress(MAX_XCON) As Boolean
    Private DbConnected(MAX_XCON) As Boolean
    Private LG_UK As Boolean
    Private DO_DEBUGMODE As Boolean
    Private AutoCommitOn As Boolean

    Private AnlagenLG As Byte()
    Private MaxAnlagenNr As Integer
    Private AnlagenCol As Integer

    Private Const IGNORE_NOTHING As Integer = 0
    '
    Public Sub New()
        Initialize()
    End Sub
    '
    Private Sub Initialize()
        Dim i As Integer
        '
        For i = 0 To MAX_XCON
            ConName(i) = ""
            SqlCon(i) = Nothing
            Transaction(i) = Nothing
        Next
        SqlExecLock = New Object
        SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
        '
        LastSqlError = Nothing
        RunAsThread = False
        DatabaseName = ""
        ConnectionString = ""
        DebugFile = ""
    End Sub
    '
    Private Sub DeInitialize()
        Try
            If Not SqlCon(xCon) Is Nothing Then
                If SqlCon(xCon).State = ConnectionState.Open Then SqlCon(xCon).Close()
            End If
        Catch ex As Exception
            System.Windows.Forms.Application.DoEvents()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "DEBUG")
        End Try
        SqlCon(xCon) = Nothing
        Transaction(xCon) = Nothing
        '
        DatabaseName = ""
        ConnectionString = ""
        ConName(xCon) = ""
        xCon = 0
    End Sub
    '
    '   valI
    '
    Private Function valI(v As String) As Integer
        On Error GoTo L1

        valI = CInt(v)
L0:
        Exit Function
L1:
        If v = "" Then Resume L0
        If DO_DEBUGMODE Then
            System.Windows.Forms.Application.DoEvents()
            MsgBox(USINGX.using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume L0
    End Function
    '
    Public Sub SetAutoCommitOn1x()
        AutoCommitOn = True
    End Sub
    '
    '   DebugMode
    '
    Public Property SetDebugMode() As Boolean
        Get
            Return DO_DEBUGMODE
        End Get
        Set(ByVal value As Boolean)
            DO_DEBUGMODE = value
        End Set
    End Property
    '
    Public Property SetDebugFile() As String
        Get
            SetDebugFile = DebugFile
        End Get
        Set(ByVal value As String)
            DebugFile = value
        End Set
    End Property
    '
    Private Sub WriteDebugFile(msg As String, IgnoreDebugMode As Boolean, Optional IncludeDateTime As Boolean = True)
        '
        Dim wrktxt As String
        '
        If DebugFile = "" Then Exit Sub
        If msg = "" Then Exit Sub
        If Not DO_DEBUGMODE Then
            '
            '   DebugMode is not active and IgnoreDebugMode
            '   parameter is not True, so leave..
            '
            If Not IgnoreDebugMode Then Exit Sub
        End If
        Try
            ' Prepare log text
            If IncludeDateTime Then
                wrktxt = Format$(Now(), "yyyy-MM-dd HH:mm:ss") + "  " + msg
            Else
                wrktxt = msg
            End If
            If Right(msg, 2) <> vbCrLf Then wrktxt = wrktxt + vbCrLf
            System.IO.File.AppendAllText(DebugFile, wrktxt, System.Text.Encoding.UTF8)
        Catch ex As Exception
            System.Windows.Forms.Application.DoEvents()
            MsgBox(DebugFile + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, "DEBUG")
        End Try

    End Sub
    '
    Public Property LanguageUK() As Boolean
        Get
            LanguageUK = LG_UK
        End Get
        Set(ByVal value As Boolean)
            LG_UK = value
        End Set
    End Property
    '
    Public ReadOnly Property SQL_DbConnected() As Boolean
        Get
            SQL_DbConnected = DbConnected(xCon)
        End Get
    End Property
    '
    Public Property SQL_TransactionInProgress() As Boolean
        Get
            SQL_TransactionInProgress = TransactionInProgress(xCon)
        End Get
        Set(ByVal value As Boolean)
            TransactionInProgress(xCon) = value
        End Set
    End Property
    '
    Public Property SQL_DatabaseName() As String
        Get
            SQL_DatabaseName = DatabaseName
        End Get
        Set(ByVal value As String)
            DatabaseName = value
        End Set
    End Property
    '
    Public Property SQL_ConnectionString() As String
        Get
            SQL_ConnectionString = ConnectionString
        End Get
        Set(ByVal value As String)
            ConnectionString = value
        End Set
    End Property
    '
    Public Property SQL_RunAsThread() As Boolean
        Get
            SQL_RunAsThread = RunAsThread
        End Get
        Set(ByVal value As Boolean)
            RunAsThread = value
        End Set
    End Property
    '
    Public WriteOnly Property CancelSQL() As Boolean
        Set(ByVal value As Boolean)
            CancelProgram = value
        End Set
    End Property
    '
    Public ReadOnly Property SQL_LastSqlError() As SqlClient.SqlError
        Get
            SQL_LastSqlError = LastSqlError
        End Get
    End Property
    '
    Public ReadOnly Property SQL_LastSqlErrorNumber() As Integer
        Get
            If LastSqlError Is Nothing Then
                SQL_LastSqlErrorNumber = -1
            Else
                SQL_LastSqlErrorNumber = LastSqlError.Number
            End If
        End Get
    End Property
    '
    '   Ignore_PrimaryKeyError
    '
    Public ReadOnly Property Ignore_PrimaryKeyError() As Integer
        Get
            Ignore_PrimaryKeyError = 2627
        End Get
    End Property
    '
    '   Ignore_ForeignKeyError
    '
    Public ReadOnly Property Ignore_ForeignKeyError() As Integer
        Get
            Ignore_ForeignKeyError = 547
        End Get
    End Property
    '
    Public Function Convert_DateTime(xdt As String) As String
        '
        If (xdt = "") Or (xdt = "null") Then
            Convert_DateTime = "null"
        ElseIf xdt = "now(*)" Then
            Convert_DateTime = "now(*)"
        Else
            Convert_DateTime = USINGX.using1S("convert(datetime,'#',120)", xdt)
        End If

    End Function
    '
    Private Function hex0(ByVal v As Integer, count As Integer) As String
        Dim h As String
        Dim Z As String
        '
        If count < 1 Then count = 1
        h = Hex$(v)
        Z = Right$(New String("0"c, count) + h, count)
        hex0 = Z
    End Function
    '
    '   Funktion um einen String in eine Hex-Zeichenfolge umzuwandeln
    '
    Public Function StringToDbHex(s As String) As String
        Dim c As Integer, i As Integer
        Dim sdbs As String
        Dim hexs As String = ""
        Dim ReturnStr As Integer

        c = Len(s)
        For i = 1 To c
            ReturnStr = Asc(Mid(s, i, 1))
            If i = 1 Then
                sdbs = "0x" + hex0(ReturnStr, 2)
            Else
                sdbs = hex0(ReturnStr, 2)
            End If
            hexs += sdbs
        Next
        If hexs = "" Then StringToDbHex = "''" Else StringToDbHex = hexs
    End Function
    '
    Private Function Check_SQLSyntax(xsql As String) As String
        '
        Dim r As String
        r = xsql

        If InStr(1, r, "date(now(*))", CompareMethod.Text) > 0 Then
            r = Replace(r, "date(now(*))", "convert(varchar(10),current_timestamp,120)", 1, , CompareMethod.Text)
        End If
        If InStr(1, r, "now(*)", CompareMethod.Text) > 0 Then
            r = Replace(r, "now(*)", "current_timestamp", 1, , CompareMethod.Text)
        End If

        Check_SQLSyntax = r
    End Function
    '
    Private Sub SqlExecThread()
        '
        SyncLock SqlExecLock
            With SqlThreadData
                Try
                    If .IsOpenRequest Then
                        .ok = OpenDatabaseX(.ErrorMsg)
                    ElseIf .IsCloseRequest Then
                        .ok = CloseDatabaseX(.ErrorMsg)
                    ElseIf .IsCountRequest Then
                        .recfound = Get_CountX(.xtable, .xfield, .xwhere, .DefaultValue, .DbError, .ErrorMsg)
                    ElseIf .IsFieldRequest Then
                        .dest(1, 1) = Get_FieldX(.xtable, .xfield, .xwhere, .xorder, .DbError, .ErrorMsg)
                    ElseIf .IsSelectRequest Then
                        .ok = ReadXRowsXFieldsX(.xtable, .xfield, .xwhere, .xorder, .maxcol, .maxrec, .dest, .IgnoreRet, .recfound, .moredata, .ErrorMsg, .SqlMaxRows)
                    ElseIf .IsDeleteRequest Then
                        .ok = ExecDeleteStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .ErrorMsg)
                    ElseIf .IsInsertRequest Then
                        .ok = ExecInsertStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .ErrorMsg)
                    ElseIf .IsUpdateRequest Then
                        .ok = ExecUpdateStatementX(.xtable, .xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .ErrorMsg)
                    ElseIf .IsSqlRequest Then
                        .ok = ExecSqlStatementX(.xsql, .IgnoreRet, .IgnoreRetDone, .DoCommit, .ErrorMsg)
                    End If
                Catch ex As Exception
                    Dim ws As String
                    ws = FUNCTIONS.StringS("-", 80)
                    .ErrorMsg = FUNCTIONS.AddByCrLf(.ErrorMsg, ws)
                    ws = "<" + .xsql + ">"
                    .ErrorMsg = FUNCTIONS.AddByCrLf(.ErrorMsg, ws)
                    ws = "Error: " + ex.Message
                    .ErrorMsg = FUNCTIONS.AddByCrLf(.ErrorMsg, ws)
                    ws = FUNCTIONS.StringS("-", 80)
                    .ErrorMsg = FUNCTIONS.AddByCrLf(.ErrorMsg, ws)
                    .DbError = True
                End Try
            End With
            ThreadInProgress = False
        End SyncLock
        '
    End Sub
    '
    '   Zuweisung der Verbindung ohne neue Transaktion oder AutoCommit
    '
    Private Function AssignConnection(SqlCmd As SqlClient.SqlCommand) As Boolean
        '
        If CancelProgram Then Return False
        SqlCmd.Connection = SqlCon(xCon)
        If AutoCommitOn Then
            '
            '   AutoCommit Mode. Commit the active Transaction
            '
            If Not (Transaction(xCon) Is Nothing) Then Transaction(xCon).Commit()
            Transaction(xCon) = Nothing
            AutoCommitOn = False
        Else
            If Transaction(xCon) Is Nothing Then Transaction(xCon) = SqlCon(xCon).BeginTransaction()
        End If
        SqlCmd.Transaction = Transaction(xCon)
        SqlCmd.CommandType = CommandType.Text
        Return True
    End Function
    '
    '   OpenDatabase    Datenbank anwählen und konfigurieren
    '
    Public Function SQL_OpenDatabase(xConName As String, ByRef ErrorMsg As String) As Boolean
        Dim ok As Boolean
        Dim i As Integer
        Dim PrevCon As Integer = xCon
        '
        LastSqlError = Nothing
        '
        For i = 1 To MAX_XCON
            If Not SqlCon(i) Is Nothing Then
                If ConName(i) = xConName Then
                    If LG_UK Then
                        ErrorMsg = USINGX.using1S("Connection: # already in use.!", xConName)
                    Else
                        ErrorMsg = USINGX.using1S("Verbindungsname: # wird bereits benutzt.!", xConName)
                    End If
                    Return False
                End If
            End If
        Next
        For i = 1 To MAX_XCON
            If SqlCon(i) Is Nothing Then
                SqlCon(i) = New SqlClient.SqlConnection
                ConName(i) = xConName
                xCon = i
                Exit For
            End If
        Next
        If i = MAX_XCON + 1 Then
            If LG_UK Then
                ErrorMsg = "No more free connection available.!"
            Else
                ErrorMsg = "Keine freie Verbindung mehr verfügbar.!"
            End If
            Return False
        End If
        '
        Try
            ok = OpenDatabase(ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        If DO_DEBUGMODE Then
            WriteDebugFile("OpenDatabase(" + DatabaseName + ") = " + ok.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        If Not ok Then
            DeInitialize()
            xCon = PrevCon
            Return False
        End If
        ConName(xCon) = xConName
        SQL_OpenDatabase = True
    End Function
    '
    '
    '
    Private Function OpenDatabase(ByRef ErrorMsg As String) As Boolean
        If CancelProgram Then Return False
        If DatabaseName = "" Then
            ErrorMsg = "SQL_DatabaseName not set.!"
            Return False
        End If
        If ConnectionString = "" Then
            ErrorMsg = "SQL_Connectionstring not set.!"
            Return False
        End If
        If RunAsThread Then
            '
            '   in thread mode
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsOpenRequest = True
                .xtable = ""
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = "OpenDatabase: " + DatabaseName
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                ErrorMsg = .ErrorMsg
                OpenDatabase = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- not in thread, regular
            '
            OpenDatabase = OpenDatabaseX(ErrorMsg)
        End If
        '
        Exit Function
        '
    End Function
    '
    Private Function OpenDatabaseX(ByRef ErrorMsg As String) As Boolean
        Dim xwc0 As String, xwc1 As String
        Dim ErrCode As Integer = -1

        LastSqlError = Nothing
        Try
            SqlCon(xCon).ConnectionString = ConnectionString
            SqlCon(xCon).Open()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            xwc0 = ex.Message
            If LG_UK Then
                xwc1 = USINGX.using1S("Connect database: '#' failed.!", DatabaseName)
            Else
                xwc1 = USINGX.using1S("Verbindung mit Datenbank: '#' konnte nicht aufgebaut werden.!", DatabaseName)
            End If
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xwc1 + vbCrLf)
            xwc1 = "Error: " + CStr(ErrCode) + " - " + xwc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xwc1)
            OpenDatabaseX = False
            Exit Function
        Catch ex As Exception
            xwc0 = ex.Message
            If LG_UK Then
                xwc1 = USINGX.using1S("Connect database: '#' failed.!", DatabaseName)
            Else
                xwc1 = USINGX.using1S("Verbindung mit Datenbank: '#' konnte nicht aufgebaut werden.!", DatabaseName)
            End If
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xwc1 + vbCrLf)
            xwc1 = "Error: " + xwc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xwc1)
            OpenDatabaseX = False
            Exit Function
        End Try
        '
        DbConnected(xCon) = True

        OpenDatabaseX = True
    End Function
    '
    '   SQL_Get_Result
    '
    Public Function SQL_Get_Result(xtable As String, xfield As String, xwhere As String, ByRef DbError As Boolean, ByRef ErrorMsg As String) As Integer
        Dim ws As String

        ws = SQL_Get_Field(xtable, xfield, xwhere, DbError, ErrorMsg, False)
        SQL_Get_Result = valI(ws)
    End Function
    '
    '   SQL_Get_Count
    '
    Public Function SQL_Get_Count(xtable As String, xwhere As String, DefaultValue As Integer, ByRef DbError As Boolean, ByRef ErrorMsg As String, Optional xfield As String = "*") As Integer
        Dim xs As String
        '
        xwhere = Check_SQLSyntax(xwhere)
        Try
            SQL_Get_Count = Get_Count(xtable, xfield, xwhere, DefaultValue, DbError, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
            DbError = True
        End Try
        '
        If DO_DEBUGMODE Then
            xs = FUNCTIONS.Build_SelectCountStatement(xtable, xfield, xwhere)
            WriteDebugFile(xs + " = " + CStr(SQL_Get_Count), False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        '
    End Function
    '
    '   Get_Count:
    '   Liefert als Integer das Ergebnis einer Tabelle
    '   Parameter:
    '       xtable      Tabellenname
    '       xfields     Felder auf die der Inhalt geprüft wird (z.B. "*", "count(*)", usw..)
    '       xwhere      Where-Bedingung
    '
    Private Function Get_Count(xtable As String, xfield As String, xwhere As String,
        DefaultValue As Integer,
        ByRef DbError As Boolean, ByRef ErrorMsg As String) As Integer
        '
        Dim recfound As Integer
        '
        If CancelProgram Then Return 0
        DbError = False
        ErrorMsg = ""
        If RunAsThread Then
            '
            '   in thread mode
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsCountRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = ""
                .xsql = FUNCTIONS.Build_SelectCountStatement(xtable, xfield, xwhere)
                .DefaultValue = DefaultValue
                .DbError = DbError
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            SqlThread.Priority = Threading.ThreadPriority.AboveNormal 'prevent starvation on high workload network
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                DbError = .DbError
                ErrorMsg = .ErrorMsg
                recfound = .recfound
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- not in thread, regular
            '
            recfound = Get_CountX(xtable, xfield, xwhere, DefaultValue, DbError, ErrorMsg)
        End If
        '
        Get_Count = recfound
        '
        Exit Function
        '
    End Function
    '
    '   Get_CountX
    '
    Private Function Get_CountX(xtable As String, xfield As String, xwhere As String,
        DefaultValue As Integer,
        ByRef DbError As Boolean, ByRef ErrorMsg As String) As Integer
        '
        Dim rec As Integer
        Dim SqlCmd As SqlClient.SqlCommand
        Dim wc0 As String, wc1 As String, xsql As String
        Dim ErrCode As Integer = -1
        '
        LastSqlError = Nothing
        '
        '   Select count
        '
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return 0
        xsql = "select count(" + xfield + ") from " + xtable
        If xwhere <> "" Then
            xsql = xsql + " " + xwhere
        End If
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            rec = CInt(SqlCmd.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            DbError = True
        End Try
        '
        SqlCmd.Dispose()
        SqlCmd = Nothing
        Get_CountX = FUNCTIONS.MaxI(rec, DefaultValue)
        '
    End Function
    '
    '   SQL_Get_Field
    '   Liefert als String das Ergebnis eines Felds einer Tabelle
    '   Parameter:
    '       xtable      Tabellenname
    '       xfields     Felder
    '       xwhere      Where-Bedingung
    '
    Public Function SQL_Get_Field(xtable As String, xfield As String, xwhere As String,
        ByRef DbError As Boolean, ByRef ErrorMsg As String, Optional IgnoreValueTruncated As Boolean = False) As String
        Dim xorder As String, xs As String
        '
        xfield = Check_SQLSyntax(xfield)
        xwhere = Check_SQLSyntax(xwhere)
        xorder = ""
        Try
            SQL_Get_Field = Get_Field(xtable, xfield, xwhere, xorder, DbError, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
            DbError = True
            SQL_Get_Field = ""
        End Try
        '
        If DO_DEBUGMODE Then
            xs = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, 0)
            WriteDebugFile(xs + " = " + Chr(34) + SQL_Get_Field + Chr(34), False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        '
    End Function
    '
    Private Function Get_Field(xtable As String, xfield As String, xwhere As String, xorder As String, ByRef DbError As Boolean, ByRef ErrorMsg As String) As String

        If CancelProgram Then Return ""
        DbError = False
        ErrorMsg = ""
        If RunAsThread Then
            '
            '   in thread mode
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsFieldRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = xorder
                .xsql = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, 0)
                .DbError = DbError
                .ErrorMsg = ErrorMsg
                .maxrec = 1
                .maxcol = 1
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
                .dest(0, 1) = ""
                .dest(1, 0) = ""
                .dest(1, 1) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            SqlThread.Priority = Threading.ThreadPriority.AboveNormal 'prevent starvation on high workload network
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                DbError = .DbError
                ErrorMsg = .ErrorMsg
                Get_Field = .dest(1, 1)
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- not in thread, regular
            '
            Get_Field = Get_FieldX(xtable, xfield, xwhere, xorder, DbError, ErrorMsg)
        End If
        '
        Exit Function
        '
    End Function
    '
    Private Function Get_FieldX(xtable As String, xfield As String, xwhere As String, xorder As String, ByRef DbError As Boolean, ByRef ErrorMsg As String) As String
        Dim SqlCmd As SqlClient.SqlCommand
        Dim SqlRead As SqlClient.SqlDataReader
        Dim rec(0) As String

        Dim xtn As String, xsql As String, xrow As String
        Dim wc0 As String, wc1 As String
        Dim FieldCount As Integer
        Dim ri As Integer, i As Integer
        Dim ErrCode As Integer = -1

        LastSqlError = Nothing
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return ""
        xsql = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, 0)
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            SqlRead = SqlCmd.ExecuteReader
            If Not SqlRead.HasRows Then
                SqlRead.Close()
                GoTo ExitPoint
            End If
            Dim row0(SqlRead.FieldCount - 1) As Object

            If SqlRead.Read Then
                FieldCount = SqlRead.FieldCount - 1
                Dim ColumnTypes(FieldCount) As String
                Dim ColumnNames(FieldCount) As String
                ReDim rec(FieldCount)
                '
                '   zuerst die Column Struktur bestimmen
                '
                For i = 0 To FieldCount
                    ColumnTypes(i) = UCase$(SqlRead.GetDataTypeName(i))
                    ColumnNames(i) = SqlRead.GetName(i)
                Next
                ColumnNames = Nothing
                '
                '   nun die Daten bereitstellen
                '
                ' --- read row
                SqlRead.GetValues(row0)
                ' --- translate fields
                For i = 0 To FieldCount
                    xrow = FUNCTIONS.ConvertType(ColumnTypes(i), row0(i))
                    rec(i) = xrow
                Next
            End If
            SqlRead.Close()
            '
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            DbError = True
            '
        Finally
            If Not SqlRead Is Nothing Then
                If Not SqlRead.IsClosed Then SqlRead.Close()
            End If
        End Try
ExitPoint:
        SqlRead = Nothing
        SqlCmd.Dispose()
        SqlCmd = Nothing
        '
        Get_FieldX = rec(0)
        '
    End Function
    '
    '   SQL_ReadXRowsXFields
    '
    Public Function SQL_ReadXRowsXFields(xtable As String, xfield As String, xwhere As String, xorder As String, maxcol As Integer, maxrec As Integer, ByRef dest As String(,), IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, ByRef ErrorMsg As String, Optional SqlMaxRows As Integer = 0) As Boolean
        Dim ok As Boolean, xs As String
        Static NestedCall As Boolean
        '
        If NestedCall Then
            xs = "<Can't execute read(X)>" + vbCrLf + "<last reading from database still in progress>"
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xs)
            Exit Function
        End If
        NestedCall = True
        xfield = Check_SQLSyntax(xfield)
        xwhere = Check_SQLSyntax(xwhere)
        Try
            ok = ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet, recfound, moredata, ErrorMsg, SqlMaxRows)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
            ok = False
        End Try
        '
        If DO_DEBUGMODE Then
            xs = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, SqlMaxRows)
            WriteDebugFile(xs + " - " + CStr(maxcol) + ", " + CStr(maxrec) + " = " + CStr(recfound), False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        If ok Then SQL_ReadXRowsXFields = True
        NestedCall = False
        '
    End Function
    '
    '   ReadXRowsXFields
    '
    Private Function ReadXRowsXFields(xtable As String, xfield As String, xwhere As String, xorder As String, maxcol As Integer, maxrec As Integer, ByRef dest As String(,), IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, ByRef ErrorMsg As String, SqlMaxRows As Integer) As Boolean
        '
        If CancelProgram Then Return False
        If RunAsThread Then
            '
            '   in thread mode
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsSelectRequest = True
                .xtable = xtable
                .xfield = xfield
                .xwhere = xwhere
                .xorder = xorder
                .xsql = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, SqlMaxRows)
                .maxcol = maxcol
                .maxrec = maxrec
                .IgnoreRet = IgnoreRet
                .ErrorMsg = ErrorMsg
                .SqlMaxRows = SqlMaxRows
                ReDim .dest(maxrec, maxcol)
                Dim i As Integer, j As Integer
                For i = 0 To maxrec
                    For j = 0 To maxcol
                        dest(i, j) = ""
                    Next
                Next
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            SqlThread.Priority = Threading.ThreadPriority.AboveNormal 'prevent starvation on high workload network
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                Array.Copy(.dest, dest, .dest.Length)
                recfound = .recfound
                moredata = .moredata
                ErrorMsg = .ErrorMsg
                ReadXRowsXFields = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- not in thread, regular
            '
            ReadXRowsXFields = ReadXRowsXFieldsX(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet, recfound, moredata, ErrorMsg, SqlMaxRows)
        End If
        '
    End Function
    '
    '   ReadXRowsXFieldsX
    '
    Private Function ReadXRowsXFieldsX(xtable As String, xfield As String, xwhere As String, xorder As String, maxcol As Integer, maxrec As Integer, ByRef dest As String(,), IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean, ByRef ErrorMsg As String, SqlMaxRows As Integer) As Boolean
        '
        Dim SqlCmd As SqlClient.SqlCommand
        Dim SqlRead As SqlClient.SqlDataReader

        Dim xtn As String, xsql As String, xrow As String, AnlagenNr As Integer
        Dim wc0 As String, wc1 As String
        Dim FieldCount As Integer, ri As Integer, i As Integer, j As Integer
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean

        LastSqlError = Nothing

        If maxrec < 1 Or maxcol < 1 Then
            Err.Raise(5)
            Return False
        End If
        For i = 0 To maxrec
            For j = 0 To maxcol
                dest(i, j) = ""
            Next
        Next
        recfound = 0
        moredata = False
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return False
        xsql = FUNCTIONS.Build_SelectFieldStatement(xtable, xfield, xwhere, xorder, SqlMaxRows)
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            SqlRead = SqlCmd.ExecuteReader
            If Not SqlRead.HasRows Then
                SqlRead.Close()
                GoTo ExitPoint
            End If
            Dim row0(SqlRead.FieldCount - 1) As Object
            Dim row1() As String = {""}
            Dim ColumnNames() As String = {""}
            '
            i = -1
            Do While SqlRead.Read
                i += 1
                If i = maxrec Then
                    i -= 1
                    moredata = True
                    Exit Do
                End If

                If i = 0 Then
                    FieldCount = SqlRead.FieldCount - 1
                    ReDim row1(FieldCount)
                    ReDim ColumnNames(FieldCount)
                    For j = 0 To FieldCount
                        row1(j) = SqlRead.GetDataTypeName(j)
                        ColumnNames(j) = SqlRead.GetName(j)
                        If j < maxcol Then dest(i, j + 1) = row1(j)
                    Next
                    ColumnNames = Nothing
                End If
                SqlRead.GetValues(row0)
                ' Convert field values from object type
                ' and set to values string array 
                For j = 0 To FieldCount
                    xrow = FUNCTIONS.ConvertType(row1(j), row0(j))
                    If j < maxcol Then
                        dest(i + 1, j + 1) = xrow
                    Else
                        Exit For
                    End If
                Next
                If AnlagenCol > 0 Then
                    If AnlagenCol <= maxcol Then
                        AnlagenNr = valI(dest(i + 1, AnlagenCol))
                        If AnlagenNr > 0 Then
                            If AnlagenNr <= MaxAnlagenNr Then
                                If AnlagenLG(AnlagenNr) <> 1 Then
                                    For j = 0 To FieldCount
                                        If j < maxcol Then
                                            dest(i + 1, j + 1) = ""
                                        Else
                                            Exit For
                                        End If
                                    Next
                                    i -= 1
                                End If
                            End If
                        End If
                    End If
                End If

            Loop
            SqlRead.Close()
            recfound = i + 1
            '
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            ReadError = True
        Finally
            If Not SqlRead Is Nothing Then
                If Not SqlRead.IsClosed Then SqlRead.Close()
            End If
        End Try
ExitPoint:
        SqlRead = Nothing
        SqlCmd.Dispose()
        SqlCmd = Nothing
        AnlagenCol = 0
        If Not ReadError Then ReadXRowsXFieldsX = True
        '
    End Function

    '
    '   Exec_Delete
    '
    Public Function SQL_ExecDeleteStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        xsql = Check_SQLSyntax(xsql)
        xsql = FUNCTIONS.FormatComma(xsql)
        Try
            ReturnCode = ExecDeleteStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = xsql
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_ExecDeleteStatement = ReturnCode
    End Function
    '
    '   Exec_Delete
    '
    Private Function ExecDeleteStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        If CancelProgram Then Return False
        If SQL_RunAsThread Then
            '
            '   ExecDeleteStatement von Thread
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsDeleteRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                IgnoreRetDone = .IgnoreRetDone
                ErrorMsg = .ErrorMsg
                ExecDeleteStatement = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- ExecDeleteStatement regular (not in thread)
            '
            ExecDeleteStatement = ExecDeleteStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        End If
        '
    End Function
    '
    '
    Private Function ExecDeleteStatementX(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        Dim SqlCmd As SqlClient.SqlCommand
        Dim wc0 As String, wc1 As String, xwhere As String, xw As String, rec As Integer
        Dim ri As Integer, i As Integer, ei As Integer
        Dim ReadError As Boolean
        Dim ErrCode As Integer = -1

        LastSqlError = Nothing
        IgnoreRetDone = False

        If IgnoreRet = 100100 Then
            ' --- Ignore return code 100 (row not found), if table is already empty
            xtable = ""
            xwhere = ""
            For ei = 13 To Len(xsql)
                xw = Mid$(xsql, ei, 1)
                If xw = " " Then
                    xwhere = Mid$(xsql, ei + 1)
                    Exit For
                Else
                    xtable = xtable + xw
                End If
            Next
            rec = Get_CountX(xtable, "*", xwhere, 0, ReadError, ErrorMsg)
            If ReadError Then GoTo ExitPoint
            If rec = 0 Then
                IgnoreRetDone = True
                ExecDeleteStatementX = True
                GoTo ExitPoint
            End If
            IgnoreRet = 100
        End If
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return False
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            ri = SqlCmd.ExecuteNonQuery()
            If ri = 0 And IgnoreRet = 100 Then
                IgnoreRetDone = True
            ElseIf ri = 0 Then
                wc1 = "Error: 100 - Row not found"
                ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
                ReadError = True
            End If
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            If IgnoreRet <> 0 Then
                IgnoreRetDone = (ErrCode = IgnoreRet)
            End If
            If Not IgnoreRetDone Then ReadError = True
        End Try
        If ReadError Then
            SQL_Rollback(ErrorMsg)
        Else
            If DoCommit Then
                If Not SQL_Commit(ErrorMsg) Then
                    SQL_Rollback(ErrorMsg)
                    ReadError = True
                End If
            End If
        End If
        SqlCmd.Dispose()
        SqlCmd = Nothing
        If ReadError Then
            ExecDeleteStatementX = False
        Else
            ExecDeleteStatementX = True
        End If

ExitPoint:

    End Function
    '
    '   SQL_ExecInsertStatement...
    '
    Public Function SQL_ExecInsertStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        xsql = Check_SQLSyntax(xsql)
        xsql = FUNCTIONS.FormatComma(xsql)
        Try
            ReturnCode = ExecInsertStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = xsql
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_ExecInsertStatement = ReturnCode
    End Function
    '
    Private Function ExecInsertStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        '
        If CancelProgram Then Return False
        If SQL_RunAsThread Then
            '
            '   ExecInsertStatement von Thread
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsInsertRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                IgnoreRetDone = .IgnoreRetDone
                ErrorMsg = .ErrorMsg
                ExecInsertStatement = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- ExecInsertStatement regular (not in thread)
            '
            ExecInsertStatement = ExecInsertStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        End If
        '
    End Function
    '
    '
    '
    Private Function ExecInsertStatementX(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        Dim SqlCmd As SqlClient.SqlCommand
        Dim wc0 As String, wc1 As String, xwhere As String, xw As String, rec As Integer
        Dim ri As Integer, i As Integer, ei As Integer
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean

        LastSqlError = Nothing
        '
        '   Insert row
        '
        IgnoreRetDone = False
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return False
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            SqlCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            If IgnoreRet <> 0 Then
                IgnoreRetDone = (ErrCode = IgnoreRet)
            End If
            If Not IgnoreRetDone Then ReadError = True
        End Try
        If ReadError Then
            SQL_Rollback(ErrorMsg)
        Else
            If DoCommit Then
                If Not SQL_Commit(ErrorMsg) Then
                    SQL_Rollback(ErrorMsg)
                    ReadError = True
                End If
            End If
        End If
        SqlCmd.Dispose()
        SqlCmd = Nothing
        If ReadError Then
            ExecInsertStatementX = False
        Else
            ExecInsertStatementX = True
        End If

    End Function
    '
    '   SQL_ExecUpdateStatement..
    '
    Public Function SQL_ExecUpdateStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        xsql = Check_SQLSyntax(xsql)
        xsql = FUNCTIONS.FormatComma(xsql)
        Try
            ReturnCode = ExecUpdateStatement(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = xsql
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_ExecUpdateStatement = ReturnCode
    End Function
    '
    Private Function ExecUpdateStatement(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        If CancelProgram Then Return False
        If SQL_RunAsThread Then
            '
            '   ExecUpdateStatement von Thread
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsUpdateRequest = True
                .xtable = xtable
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                IgnoreRetDone = .IgnoreRetDone
                ErrorMsg = .ErrorMsg
                ExecUpdateStatement = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- ExecUpdateStatement regular (not in thread)
            '
            ExecUpdateStatement = ExecUpdateStatementX(xtable, xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        End If
        '
    End Function
    '
    '
    '
    Private Function ExecUpdateStatementX(xtable As String, xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        Dim SqlCmd As SqlClient.SqlCommand
        Dim wc0 As String, wc1 As String, xwhere As String, xw As String, rec As Integer
        Dim ri As Integer, i As Integer, ei As Integer, wi As Integer
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean

        LastSqlError = Nothing
        IgnoreRetDone = False
        '
        If (IgnoreRet = 100100) Then
            '
            '   Ignore return code 100 (row not found), if table is already empty
            '
            xtable = ""
            xwhere = ""
            For ei = 8 To Len(xsql)
                xw = Mid$(xsql, ei, 1)
                If xw = " " Then
                    xw = LCase(xsql)
                    wi = InStr(ei, xw, " where ", CompareMethod.Text)
                    If wi <= ei Then Exit For
                    xwhere = Mid$(xsql, wi + 1)
                    Exit For
                Else
                    xtable = xtable + xw
                End If
            Next
            rec = Get_CountX(xtable, "*", xwhere, 0, ReadError, ErrorMsg)
            If ReadError Then GoTo ExitPoint
            If rec = 0 Then
                IgnoreRetDone = True
                ExecUpdateStatementX = True
                GoTo ExitPoint
            End If
            IgnoreRet = 100
        End If
        SqlCmd = New SqlClient.SqlCommand
        If Not AssignConnection(SqlCmd) Then Return False
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            SqlCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            If IgnoreRet <> 0 Then
                IgnoreRetDone = (ErrCode = IgnoreRet)
            End If
            If Not IgnoreRetDone Then ReadError = True
        End Try
        If ReadError Then
            SQL_Rollback(ErrorMsg)
        Else
            If DoCommit Then
                If Not SQL_Commit(ErrorMsg) Then
                    SQL_Rollback(ErrorMsg)
                    ReadError = True
                End If
            End If
        End If
        SqlCmd.Dispose()
        SqlCmd = Nothing
        If ReadError Then
            ExecUpdateStatementX = False
        Else
            ExecUpdateStatementX = True
        End If

ExitPoint:

    End Function
    '
    '   SQL_ExecSqlStatement
    '
    Public Function SQL_ExecSqlStatement(xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        xsql = Check_SQLSyntax(xsql)
        xsql = FUNCTIONS.FormatComma(xsql)
        Try
            ReturnCode = ExecSqlStatement(xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = xsql
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_ExecSqlStatement = ReturnCode
    End Function
    '
    Private Function ExecSqlStatement(xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        If CancelProgram Then Return False
        If SQL_RunAsThread Then
            '
            '   ExecSqlStatement von Thread
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsSqlRequest = True
                .xtable = ""
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = xsql
                .IgnoreRet = IgnoreRet
                .DoCommit = DoCommit
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                IgnoreRetDone = .IgnoreRetDone
                ErrorMsg = .ErrorMsg
                ExecSqlStatement = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- ExecSqlStatement regular (not in thread)
            '
            ExecSqlStatement = ExecSqlStatementX(xsql, IgnoreRet, IgnoreRetDone, DoCommit, ErrorMsg)
        End If
        '
    End Function
    '
    '
    '
    Private Function ExecSqlStatementX(xsql As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, DoCommit As Boolean, ByRef ErrorMsg As String) As Boolean
        '
        Dim SqlCmd As SqlClient.SqlCommand
        Dim wc0 As String, wc1 As String, xwhere As String, xw As String, rec As Integer
        Dim ri As Integer, i As Integer, ei As Integer
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean

        LastSqlError = Nothing
        '
        '   ExecSqlStatement
        '
        IgnoreRetDone = False
        SqlCmd = New SqlClient.SqlCommand()
        If Not AssignConnection(SqlCmd) Then Return False
        SqlCmd.CommandText() = xsql
        '
        Try
            SqlCmd.Prepare()
            SqlCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, xsql + vbCrLf)
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            If IgnoreRet <> 0 Then
                IgnoreRetDone = (ErrCode = IgnoreRet)
            End If
            If Not IgnoreRetDone Then ReadError = True
        End Try
        If ReadError Then
            SQL_Rollback(ErrorMsg)
        Else
            If DoCommit Then
                If Not SQL_Commit(ErrorMsg) Then
                    SQL_Rollback(ErrorMsg)
                    ReadError = True
                End If
            End If
        End If
        SqlCmd.Dispose()
        SqlCmd = Nothing
        If ReadError Then
            ExecSqlStatementX = False
        Else
            ExecSqlStatementX = True
        End If

    End Function
    '
    '   SQL_CloseDatabase
    '
    Public Function SQL_CloseDatabase(xConName As String, ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xwc1 As String, xs As String
        Dim i As Integer
        '
        LastSqlError = Nothing
        '
        '   suchen aktiven Con
        '
        For i = 1 To MAX_XCON
            If xConName = ConName(i) Then
                If i = xCon Then
                    Exit For
                Else
                    If LG_UK Then
                        ErrorMsg = "Close database failed.!" + vbCrLf
                        ErrorMsg = ErrorMsg + USINGX.using1S("(Connection: # is not active)", xConName)
                    Else
                        ErrorMsg = "Fehler beim schliessen der Datenbank.!" + vbCrLf
                        ErrorMsg = ErrorMsg + USINGX.using1S("(Verbindung: # ist nicht aktiv)", xConName)
                    End If
                    Return False
                End If
            End If
        Next
        If i = MAX_XCON + 1 Then
            If LG_UK Then
                ErrorMsg = "Close database failed.!" + vbCrLf
                ErrorMsg = ErrorMsg + USINGX.using1S("(Connection: # not found)", xConName)
            Else
                ErrorMsg = "Fehler beim schliessen der Datenbank.!" + vbCrLf
                ErrorMsg = ErrorMsg + USINGX.using1S("(Verbindung: # wurde nicht gefunden)", xConName)
            End If
            Return False
        End If
        '
        Try
            ReturnCode = CloseDatabase(ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = "CloseDatabase(" + DatabaseName + ")"
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        '
        ' --- Connection inactive setzen
        '
        DeInitialize()
        SQL_CloseDatabase = ReturnCode

        Exit Function
        '
    End Function

    '
    '   Close Database
    '
    Private Function CloseDatabase(ByRef ErrorMsg As String) As Boolean
        '
        '
        If RunAsThread Then
            '
            '   in thread mode
            '
            Dim SqlThread As Threading.Thread
            '
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            Dim PrevData As FUNCTIONS.SqlThreadDataStruc = SqlThreadData
            SqlThreadData = New FUNCTIONS.SqlThreadDataStruc
            With SqlThreadData
                .IsCloseRequest = True
                .xtable = ""
                .xfield = ""
                .xwhere = ""
                .xorder = ""
                .xsql = "CloseDatabase: " + DatabaseName
                .ErrorMsg = ErrorMsg
                .maxrec = 0
                .maxcol = 0
                ReDim .dest(.maxrec, .maxcol)
                .dest(0, 0) = ""
            End With
            '
            SqlThread = New Threading.Thread(AddressOf SqlExecThread)
            SqlThread.IsBackground = True
            ThreadInProgress = True
            SqlThread.Start()
            Do While ThreadInProgress
                System.Windows.Forms.Application.DoEvents()
            Loop
            '
            ' --- return values
            '
            With SqlThreadData
                ErrorMsg = .ErrorMsg
                CloseDatabase = .ok
            End With
            SqlThreadData.Dispose()
            SqlThreadData = PrevData
        Else
            '
            ' --- in regular mode
            '
            CloseDatabase = CloseDatabaseX(ErrorMsg)
        End If
        '
        Exit Function
        '
    End Function
    '
    '
    '
    Private Function CloseDatabaseX(ByRef ErrorMsg As String) As Boolean
        '
        Dim wc0 As String, wc1 As String
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean = True
        '
        LastSqlError = Nothing
        DbConnected(xCon) = False
        If SqlCon(xCon) Is Nothing Then
            Return True
        End If
        Try
            SqlCon(xCon).Close()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            ReadError = False
        End Try
        Transaction(xCon) = Nothing
        '
        Return ReadError
        '
    End Function

    '
    '   SQL_SetConnection
    '
    Public Function SQL_SetConnection(xConName As String, ByRef ErrorMsg As String) As Boolean
        Dim i As Integer
        '
        For i = 1 To MAX_XCON
            If xConName = ConName(i) Then
                If Not SqlCon(i) Is Nothing Then
                    xCon = i
                    Return True
                Else
                    If LG_UK Then
                        ErrorMsg = USINGX.using1S("Connection: # found, but SqlConnection is Nothing.!", xConName)
                    Else
                        ErrorMsg = USINGX.using1S("Verbindung: # wurde gefunden, aber SqlConnection ist nicht verfügbar.!", xConName)
                    End If
                    Return False
                End If
            End If
        Next
        If LG_UK Then
            ErrorMsg = USINGX.using1S("Connection: # not found.!", xConName)
        Else
            ErrorMsg = USINGX.using1S("Verbindung: # wurde nicht gefunden.!", xConName)
        End If
        Return False

    End Function
    '
    '   Commit
    '
    Public Function SQL_Commit(ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        Try
            ReturnCode = Commit(ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = "Commit()"
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_Commit = ReturnCode
    End Function
    Private Function Commit(ByRef ErrorMsg As String) As Boolean
        '
        Dim wc0 As String, wc1 As String
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean = True

        '
        TransactionInProgress(xCon) = False
        If CancelProgram Then Return False
        '
        '   Commit the active Transaction
        '
        If Transaction(xCon) Is Nothing Then Return ReadError
        Try
            Transaction(xCon).Commit()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, "Commit")
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            ReadError = False
        End Try
        Transaction(xCon).Dispose()
        Transaction(xCon) = Nothing
        Return ReadError
    End Function
    '
    '   Rollback
    '
    Public Function SQL_Rollback(ByRef ErrorMsg As String) As Boolean
        Dim ReturnCode As Boolean
        Dim xs As String
        '
        Try
            ReturnCode = Rollback(ErrorMsg)
        Catch ex As Exception
            ErrorMsg = "MSSQL-Server error.!" + vbCrLf + ex.Message
        End Try
        '
        If DO_DEBUGMODE Then
            xs = "Rollback()"
            WriteDebugFile(xs + " = " + ReturnCode.ToString, False, True)
            WriteDebugFile(ErrorMsg, False, False)
        End If
        SQL_Rollback = ReturnCode
    End Function
    '
    Private Function Rollback(ByRef ErrorMsg As String) As Boolean
        '
        Dim wc0 As String, wc1 As String
        Dim ErrCode As Integer = -1
        Dim ReadError As Boolean = True
        '
        TransactionInProgress(xCon) = False
        If CancelProgram Then Return False
        '
        '   Rollback the active Transaction
        '
        If Transaction(xCon) Is Nothing Then Return ReadError
        Try
            Transaction(xCon).Rollback()
        Catch ex As SqlClient.SqlException
            If ex.Errors.Count > 0 Then
                LastSqlError = ex.Errors(0)
                ErrCode = ex.Errors(0).Number
            Else
                ErrCode = ex.ErrorCode
            End If
            wc0 = ex.Message
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, "Rollback")
            wc1 = "Error: " + CStr(ErrCode) + " - " + wc0
            ErrorMsg = FUNCTIONS.AddByCrLf(ErrorMsg, wc1)
            ReadError = False
        End Try
        Transaction(xCon).Dispose()
        Transaction(xCon) = Nothing
        Return ReadError
    End Function
    '
    '
    '
    Public ReadOnly Property SQL_ActiveConnection() As String
        Get
            If SqlCon(xCon) Is Nothing Then
                SQL_ActiveConnection = ""
            Else
                SQL_ActiveConnection = ConName(xCon)
            End If
        End Get
    End Property
    '
    '
    '
    Public ReadOnly Property SQL_ActiveDatabase() As String
        Get
            If SqlCon(xCon) Is Nothing Then
                SQL_ActiveDatabase = ""
            Else
                SQL_ActiveDatabase = SqlCon(xCon).Database
            End If
        End Get
    End Property

    '
    '
    '
    Public Sub Z_Connect(xSrvName As String, xDbName As String, xConName As String, xUid As String, xPwd As String)
        '
        Dim xwerrmsg As String
        '
        DatabaseName = xDbName
        ConnectionString = USINGX.using2S("Data Source=#;Initial Catalog=#;", xSrvName, xDbName)
        ConnectionString += USINGX.using2S("User Id=#;Password=#", xUid, xPwd)
        ConnectionString += ";Connect Timeout=5"
        xwerrmsg = ""
        If Not SQL_OpenDatabase(xConName, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Disconnect(xConName As String)
        '
        Dim xwerrmsg As String
        '
        xwerrmsg = ""
        If Not SQL_CloseDatabase(xConName, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Commit()
        '
        Dim xwerrmsg As String
        '
        xwerrmsg = ""
        If Not SQL_Commit(xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Rollback()
        '
        Dim xwerrmsg As String
        '
        xwerrmsg = ""
        If Not SQL_Rollback(xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_ExecuteSQLCmd(SQLcmd As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        '
        Dim xwerrmsg As String

        xwerrmsg = ""
        If Not SQL_ExecSqlStatement(SQLcmd, IgnoreRet, IgnoreRetDone, False, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Insert(xTable As String, xFields As String, xValues As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        '
        Dim wwwinecmd As String, wwwinewerrmsg As String

        wwwinecmd = "INSERT INTO " + xTable + " (" + xFields + ") VALUES (" + xValues + ")"
        wwwinewerrmsg = ""
        If Not SQL_ExecInsertStatement(xTable, wwwinecmd, IgnoreRet, IgnoreRetDone, False, wwwinewerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), wwwinewerrmsg)
        '
    End Sub

    Public Sub Z_Insert(xTable As String, xValues As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        '
        Dim wwwinecmd As String, wwwinewerrmsg As String

        wwwinecmd = "INSERT INTO " + xTable + " VALUES (" + xValues + ")"
        wwwinewerrmsg = ""
        If Not SQL_ExecInsertStatement(xTable, wwwinecmd, IgnoreRet, IgnoreRetDone, False, wwwinewerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), wwwinewerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Update(xTable As String, xValues As String, xwhere As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        '
        Dim xwerrmsg As String, xwcmd As String, ys As String

        If xwhere <> "" Then
            ys = " WHERE " + xwhere
        Else
            ys = ""
        End If
        xwcmd = "UPDATE " + xTable + " SET " + xValues + ys
        xwerrmsg = ""
        If Not SQL_ExecUpdateStatement(xTable, xwcmd, IgnoreRet, IgnoreRetDone, False, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Sub Z_Delete(xTable As String, xwhere As String, IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean)
        '
        Dim xwerrmsg As String, xwcmd As String, ys As String

        If xwhere <> "" Then
            ys = " WHERE " + xwhere
        Else
            ys = ""
        End If
        xwcmd = "DELETE FROM " + xTable + ys
        xwerrmsg = ""
        If Not SQL_ExecDeleteStatement(xTable, xwcmd, IgnoreRet, IgnoreRetDone, False, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        '
    End Sub
    '
    '
    '
    Public Function Z_SelectCount(xTable As String, xWhere As String) As Integer
        '
        Dim xN As Integer
        Dim Values(,) As String

        Dim xstwhere As String, iTmp1 As Integer, iTmp2 As Integer, xwerrmsg As String, ymoredata As Boolean
        '
        If xWhere <> "" Then
            xstwhere = "WHERE " + xWhere
        Else
            xstwhere = ""
        End If
        iTmp1 = 1
        iTmp2 = 1
        ReDim Values(iTmp1, iTmp2)
        xwerrmsg = ""
        If Not SQL_ReadXRowsXFields(xTable, "count(*)", xstwhere, "", iTmp2, iTmp1, Values, IGNORE_NOTHING, xN, ymoredata, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        If xN = 1 Then Z_SelectCount = valI(Values(1, 1)) Else Z_SelectCount = 0
        '
    End Function
    '
    '
    '
    Public Function Z_SelectRecords(xTable As String, xfield As String, xwhere As String, xgroup As String, xorder As String, ByVal maxrec As Integer, ByRef maxcol As Integer, ByRef record As String(,), ByRef moredata As Boolean) As Integer
        '
        Dim xstwhere As String, xstgroup As String, lnorec As Integer, xwerrmsg As String, n As Integer, m As Integer
        '
        xstwhere = ""
        xstgroup = ""
        If xwhere <> "" Then xstwhere = "WHERE " + xwhere
        If xgroup <> "" Then xstgroup = "GROUP BY " + xgroup
        If xorder <> "" Then
            If xstgroup = "" Then
                xstgroup = "ORDER BY " + xorder
            Else
                xstgroup = xstgroup + " ORDER BY " + xorder
            End If
        End If
        For n = 0 To maxrec
            For m = 0 To maxcol
                record(n, m) = ""
            Next m
        Next n
        xwerrmsg = ""
        If Not SQL_ReadXRowsXFields(xTable, xfield, xstwhere, xstgroup, maxcol, maxrec, record, IGNORE_NOTHING, lnorec, moredata, xwerrmsg) Then Err.Raise(10000, CStr(SQL_LastSqlErrorNumber), xwerrmsg)
        Z_SelectRecords = lnorec
    End Function
    '
    '   Ignore_NOTHING  = 0         = Im Fehlerfall nichts weiter tun
    '
    Public Sub ReDimAnlagenLG(NewCount As Integer)
        '
        MaxAnlagenNr = NewCount
        ReDim AnlagenLG(NewCount)
        '
    End Sub
    '
    '
    '
    Public Sub SetAnlagenLG(aNr As Integer)

        If aNr <= MaxAnlagenNr Then AnlagenLG(aNr) = 1

    End Sub
    '
    '
    '
    Public Sub SetAnlagenColumn(aCol As Integer)

        AnlagenCol = aCol

    End Sub

End Class
