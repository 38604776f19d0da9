''' <summary>
''' Globals of the two database connections (ELS and ITT), the start times of the form's timers, the
''' bit masks of the event decoding, and the database helpers that the classes call.
''' </summary>
Module GLOBALS1

    Public ELS_DB_SERV, ELS_DB_START, ELS_DB_DSN, ELS_DB_HOST, ELS_FB_DBNAME As String
    Public ITT_DB_SERV, ITT_DB_START, ITT_DB_DSN, ITT_FB_DBNAME As String
    Public ELS_USE_MSSQL, ELS_USE_FBSQL, ELS_SQLSERVER, ELS_SQLCLIENT As Boolean
    Public ITT_USE_MSSQL, ITT_USE_FBSQL, ITT_SQLSERVER, ITT_SQLCLIENT As Boolean

    Public PassThrough_StartTime, PassThrough_Duration, StatusTimer_StartTime, StatusTimer_Duration As Integer
    Public StatusTimer2_StartTime, StatusTimer2_Duration, SendEvent_StartTime, SendEvent_Duration As Integer
    Public PSrvAlive_StartTime, PSrvAlive_Duration, TrsData_StartTime, TrsData_Duration As Integer
    Public TcpCheckTime_StartTime, TcpCheckTime_Duration As Integer

    Public Const Byte00000001 As Byte = &H1
    Public Const Byte00000111 As Byte = &H7
    Public Const Byte00001111 As Byte = &HF
    Public Const Byte00111111 As Byte = &H3F
    Public Const Byte01111110 As Byte = &H7E
    Public Const Byte10000000 As Byte = &H80
    Public Const Byte11000000 As Byte = &HC0
    Public Const Byte11110000 As Byte = &HF0
    Public Const Byte11111000 As Byte = &HF8

    ''' <summary>
    ''' The login of the ELS database. Its password is not known: the login is made on this machine
    ''' without one (db/setup.sh).
    ''' </summary>
    Public Sub Get_Quadalin_Login(ByRef xUser As String, ByRef xPwd As String)
        xUser = "quadalin"
        xPwd = ""
    End Sub

    ''' <summary>The login of the ITT database, made like the ELS login.</summary>
    Public Sub Get_DOMITTDBA_Login(ByRef xUser As String, ByRef xPwd As String)
        xUser = DOMITTDBA
        xPwd = ""
    End Sub

    Public Function EncloseOrNull(ByVal s1 As String) As String
        If Trim$(s1) = "" Then Return "null"
        Return AddHk(Trim$(s1))
    End Function

    Public Function WhereStammNr(ByVal StammNr As Integer) As String
        WhereStammNr = "where (StammNr=" & StammNr & ")"
    End Function

    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where (DeviceNr=" & DeviceNr & ")"
    End Function

    ''' <summary>Today as yyyy-mm-dd.</summary>
    Public Function DateToDB() As String
        Return Format(Now, "yyyy-MM-dd")
    End Function

    Public Function DateToDateTimeDB(ByVal dt As DateTime) As String
        Return Format(dt, "yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>"2010-12-31 10:20" gives 201012311020.</summary>
    Public Function DateTimeDbToDouble(ByVal d16 As String) As Double
        If Len(d16) < 16 Then Return Nothing
        Return valD(Mid(d16, 1, 4) & Mid(d16, 6, 2) & Mid(d16, 9, 2) & Mid(d16, 12, 2) & Mid(d16, 15, 2))
    End Function

    ''' <summary>"2010-12-31" gives "31.12.2010".</summary>
    Public Function DateDbToGr(ByVal d As String) As String
        If Len(d) <> 10 Then Return d
        Return Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
    End Function

    ''' <summary>"2010-12-31 10:20:30" gives "31.12.2010 10:20".</summary>
    Public Function DateTimeDbToGr(ByVal d As String) As String
        If Len(d) < 19 Then Return d
        Return DateDbToGr(Mid(d, 1, 10)) & " " & Mid(d, 12, 5)
    End Function

    Public Function Get_ComputerName() As String
        Dim Bufer As String = New String(vbNullChar, 256)
        Dim BuferLen As Integer = 256
        GetComputerName(Bufer, BuferLen)
        Return LCase(Left(Bufer, BuferLen))
    End Function

    ''' <summary>"host:C:\db\x.fdb" gives "host"; a local path gives "".</summary>
    Public Function SelectFbServerName(ByVal FbDbName As String) As String
        Dim pos As Integer = InStr(1, FbDbName, ":", CompareMethod.Text)
        If pos > 1 AndAlso pos < InStr(1, FbDbName, ":\", CompareMethod.Text) Then
            Return Mid(FbDbName, 1, pos - 1)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Starts the Firebird server: its installed service, else the fbserver.exe that the start
    ''' string names, and waits up to 5 seconds for its window.
    ''' </summary>
    Public Sub StartFbServer(ByVal DbServStart As String)
        Dim er, k, hwnd As Integer
        If StartInstalledService("FirebirdServerDefaultInstance", er) = 0 Then
            If InStr(1, DbServStart, "fbserver.exe", CompareMethod.Text) = 0 Then Exit Sub
            Shell(DbServStart, AppWinStyle.MinimizedNoFocus)
        End If
        For k = 1 To 10
            pause(500)
            If FindWindowByEnum(FIREBIRD_SERVER, hwnd, True) Then Exit Sub
        Next k
    End Sub

End Module
