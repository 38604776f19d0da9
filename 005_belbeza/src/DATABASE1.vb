Module DATABASE1
    Public SybaseWin32Dir As String
    Public FB_DBNAME As String
    Public SQLANY1X As Integer
    Public USE_ODBC As Boolean
    Public USE_MSSQL As Boolean
    Public USE_FBSQL As Boolean
    Dim IsFetchCommand As Boolean
    Dim IsActionCommand As Boolean
    Dim NoPermission As Boolean
    Dim StartDatabase As Boolean
    Dim UserConnected As Boolean
    Public Do_Dbstop As Boolean
    Public SQLSERVER As Boolean
    Public SQLCLIENT As Boolean
    Public ASANYServiceFound As Boolean
    Dim ASANYServiceName As String
    Public LastSqlError As Integer
    Public CancelProgram As Boolean

    Public Function WhereStammNr(ByVal StammNr As Integer) As String
        WhereStammNr = "where (StammNr=" & StammNr & ")"
    End Function

    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where (DeviceNr=" & DeviceNr & ")"
    End Function

    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
        Dim path2 As String
        Dim XASANY As String
        Dim _from As Integer
        Dim _to As Integer
        Dim i As Integer

        SybaseWin32Dir = ""
        If nr = 0 Then
            _from = 8
            _to = 9
        Else
            _from = nr
            _to = nr
        End If
        For i = _from To _to
            XASANY = Environ(using1I("ASANY#", i))
            If XASANY <> "" Then
                path2 = XASANY & "\win32\"
                If FileExists(path2 & "dbbackup.exe", False) Then
                    If FileExists(path2 & "dbstop.exe", False) Then
                        SybaseWin32Dir = path2
                        Return
                    End If
                End If
            End If
        Next i
    End Sub

    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        Dim path2 As String
        Dim XSQLANY As String
        Dim _from As Integer
        Dim _to As Integer
        Dim i As Integer

        SybaseWin32Dir = ""
        If nr = 0 Then
            _from = 18
            _to = 10
        Else
            _from = nr
            _to = nr
        End If
        For i = _from To _to Step -1
            XSQLANY = Environ(using1I("SQLANY#", i))
            If XSQLANY Is Nothing Then XSQLANY = ""
            If XSQLANY = "" And nr = 12 Then 'possibly reg-entries didn't work out
                XSQLANY = SearchIniString(ELS5_Inifile, XSETTINGS, "SQLAnywhere12", "")
                If XSQLANY = "" Then
                    XSQLANY = AppDir & "sqlany12"
                End If
            End If
            If XSQLANY <> "" Then
                If i = 10 Then
                    path2 = XSQLANY & "\win32\"
                Else
                    path2 = XSQLANY & "\Bin32\"
                End If
                If FileExists(path2 & "dbbackup.exe", False) Then
                    If FileExists(path2 & "dbstop.exe", False) Then
                        SybaseWin32Dir = path2
                        SQLANY1X = i
                        Return
                    End If
                End If
            End If
        Next i
    End Sub

    Private Function BA2S(ByVal b() As Byte) As String
        Dim ix As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim sx As String
        Dim sr As String
        Dim v() As Byte
        ReDim v(15)

        On Error Resume Next

        j = -1
        For k = 17 To 24
            j = j + 1
            v(j) = (b(k) \ 16)
            j = j + 1
            v(j) = (b(k) And 15)
        Next k
        l = (b(16) - 100)

        sx = ""
        For k = 0 To 15
            ix = b(v(k))
            sx = sx & hex0(ix, 2)
        Next

        sr = ""
        For ix = 1 To (l * 2) Step 2
            k = valHexStrB(Mid(sx, ix, 2))
            j = ix Mod 8
            Select Case j
                Case 0 : k = k - 21
                Case 1 : k = k - 32
                Case 2 : k = k - 16
                Case 3 : k = k - 43
                Case 4 : k = k - 27
                Case 5 : k = k - 17
                Case 6 : k = k - 33
                Case 7 : k = k - 23
            End Select
            sr = sr & Chr(k)
        Next
        BA2S = sr
    End Function

    '-----------------------------------------------------------------
    ' create DB-Login-Name '
    Public Sub GDNP(ByRef pn As String, ByRef pw As String)
        Dim bytes() As Byte 'Byte Array.

        If USE_FBSQL Then
            pn = "PELROFEN"
            bytes = New Byte(24) {} 'encoded password (placeholder)
            pw = BA2S(bytes)
            Exit Sub
        End If
        pn = "quadalin"
        bytes = New Byte(24) {} 'encoded password (placeholder)
        pw = BA2S(bytes)
    End Sub

    Public Function Convert_DateTime(ByVal xdt As String) As String
        If xdt = "" Or xdt = "null" Then
            Return "null"
        ElseIf xdt = "now(*)" Then
            Return xdt
        ElseIf USE_MSSQL Then
            Return using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            Return using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            Return AddHk(xdt)
        End If
    End Function

    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        Dim esql As String
        Dim xdef As String

        If USE_MSSQL Or USE_FBSQL Then
            esql = xsql
            If InStr(1, esql, "date(now(*))", CompareMethod.Text) > 0 Then
                If USE_FBSQL Then
                    esql = Replace(esql, "date(now(*))", "current_date", , , CompareMethod.Text)
                Else
                    esql = Replace(esql, "date(now(*))", "convert(varchar(10),current_timestamp,120)", , , CompareMethod.Text)
                End If
            End If
            If InStr(1, esql, "now(*)", CompareMethod.Text) > 0 Then
                esql = Replace(esql, "now(*)", "current_timestamp", , , CompareMethod.Text)
            End If
            If USE_FBSQL Then
                xdef = "quadalin."
                If InStr(1, esql, xdef, CompareMethod.Text) > 0 Then
                    esql = Replace(esql, xdef, "", , , CompareMethod.Text)
                End If
            End If
            Return esql
        End If
        Return xsql
    End Function

    Public Function NameVorname(ByVal na As String, ByVal vn As String) As String
        If Trim(vn) <> "" Then
            NameVorname = na & ", " & vn
        Else
            NameVorname = na
        End If
    End Function

    Public Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim xid As String

        If KartenNr = "" Then
            xid = "[S-ID: " & StammNr & "]"
        Else
            xid = "[" & karte & ": " & KartenNr & "]"
        End If
        If StammDesc = "" Then
            KartenName = xid
        Else
            KartenName = StammDesc & " " & xid
        End If
    End Function

    Public Sub SortIntegerArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As Integer, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        Dim i As Integer
        Dim j As Integer
        Dim s() As Integer

        ReDim s(xrows)
        If IncludeIndex0 Then
            j = 0
        Else
            j = 1
        End If
        For i = j To xrows
            s(i) = xarray(i, xcol)
            IndexArray(i) = i
        Next i
        Array.Sort(s, IndexArray, j, xrows + 1 - j)
        s = Nothing
    End Sub

    Public Function DateToDB() As String
        Dim hs As String
        Dim d10 As String

        hs = DateString
        d10 = Mid(hs, 7, 4) & "-" & Mid(hs, 1, 2) & "-" & Mid(hs, 4, 2)
        DateToDB = d10
    End Function

    Public Function DateDbToGr(ByVal d As String) As String
        Dim hs As String

        If Len(d) <> 10 Then Return d
        hs = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
        Return hs
    End Function

    Public Function ShortDateTimeDbToDouble(ByVal d16 As String) As Double
        Dim hs As String
        Dim h16 As String

        If Len(d16) < 16 Then Return Nothing
        If valI(Mid(d16, 1, 2)) < 20 Then
            hs = "010100"
            h16 = "0000"
        Else
            hs = Mid(d16, 9, 2) & Mid(d16, 6, 2) & Mid(d16, 3, 2)
            h16 = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        End If
        Return valD(hs & h16)
    End Function

    Public Function DateToDateTimeDB(ByVal dt As DateTime) As String
        Dim y As Integer
        Dim m As Integer
        Dim d As Integer
        Dim hr As Integer
        Dim mn As Integer
        Dim sc As Integer

        y = dt.Year
        m = dt.Month
        d = dt.Day
        hr = dt.Hour
        mn = dt.Minute
        sc = dt.Second
        Return y & "-" & str0(m, 2) & "-" & str0(d, 2) & " " & str0(hr, 2) & ":" & str0(mn, 2) & ":" & str0(sc, 2)
    End Function

    Public Function DateTimeDbToGr(ByVal d As String, Optional ByVal IncludeSeconds As Boolean = False) As String
        Dim hs As String
        Dim tm As String

        If Len(d) < 19 Then Return d
        If IncludeSeconds Then
            tm = Mid(d, 12, 8)
        Else
            tm = Mid(d, 12, 5)
        End If
        hs = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & tm
        Return hs
    End Function

    Public Function DateTimeToDB() As String
        Dim hs As String
        Dim hd As String
        Dim ht As String

        hd = DateString
        ht = TimeString
        hs = Mid(hd, 7, 4) & "-" & Mid(hd, 1, 2) & "-" & Mid(hd, 4, 2) & " " & ht
        DateTimeToDB = hs
    End Function

    Public Function DateTimeDBToDate(ByVal dtDB As String) As DateTime
        Dim y As Integer
        Dim m As Integer
        Dim d As Integer
        Dim hr As Integer
        Dim mn As Integer
        Dim sc As Integer
        Dim errmsg As String

        Try
            If dtDB.Length < 19 Then Return Now
            y = valI(Mid(dtDB, 1, 4))
            m = valI(Mid(dtDB, 6, 2))
            d = valI(Mid(dtDB, 9, 2))
            hr = valI(Mid(dtDB, 12, 2))
            mn = valI(Mid(dtDB, 15, 2))
            sc = valI(Mid(dtDB, 18, 2))
            Return New DateTime(y, m, d, hr, mn, sc)
        Catch xex As Exception
            errmsg = xex.Message
            If DO_DEBUGMODE Then
                MsgBoxDbg(dtDB & " -> " & errmsg, MsgBoxStyle.Exclamation)
            Else
                WriteErrorFile(dtDB & " -> " & errmsg)
            End If
            Return Now
        End Try
    End Function

    Public Sub Check_ASANYservice(ByRef DbServiceStatus As Integer)
        Dim sv As Integer
        Dim ststus As Integer

        ASANYServiceFound = False
        DbServiceStatus = 0
        If Not IsWinNT() Then Return
        If SearchIniString(ELS5_Inifile, XSETTINGS, "DisableService", "0") = "1" Then Return

        ASANYServiceName = SearchIniString(ELS5_Inifile, XSETTINGS, "ServiceName", "ASANYs_els5dbsvc")
        sv = SP_FindInstalledService(ASANYServiceName, ststus)
        If sv = 0 Then
            If ASANYServiceName = "ASANYs_els5dbsvc" Then
                ASANYServiceName = "SQLANYs_els5dbsvc"
                sv = SP_FindInstalledService(ASANYServiceName, ststus)
            End If
        End If
        If sv <> 0 Then
            ASANYServiceFound = True
            If sv = 4 Then
                DbServiceStatus = 4
            End If
        End If
    End Sub

    Public Function SelectFbServerName(ByVal FbDbName As String) As String
        Dim pos As Integer
        Dim pos1 As Integer

        If USE_FBSQL Then
            pos = InStr(1, FbDbName, ":", CompareMethod.Text)
            pos1 = InStr(1, FbDbName, ":\", CompareMethod.Text)
            If pos < pos1 Then
                If pos > 1 Then
                    SelectFbServerName = Mid(FbDbName, 1, pos - 1)
                    Exit Function
                End If
            End If
        End If
        SelectFbServerName = ""
    End Function

    Private Sub StartFbServer(ByVal DbServStart As String)
        Dim st As Integer
        Dim er As Integer
        Dim k As Integer
        Dim sname As String
        Dim sdir As String
        Dim dbf As Boolean
        Dim dname As String
        Dim hd As String

        dname = ""
        sname = "FirebirdGuardianDefaultInstance"
        If FindInstalledService(sname, er) <> 0 Then
            dname = "Firebird Guardian"
            If Not FindWindowByEnum(dname, st, True) Then
                dbf = True
            End If
        End If
        If Not dbf Then
            dname = "Firebird Server"
            sname = "FirebirdServerDefaultInstance"
            dbf = (FindInstalledService(sname, er) <> 0)
        End If
        If dbf Then
            If StartInstalledService(sname, er) <> 0 Then
                For k = 1 To 10
                    pause(500)
                    If FindWindowByEnum(dname, st, True) Then
                        Return
                    End If
                Next k
                Return
            Else
                If er = 1056 Then Exit Sub
            End If
        End If
        If RUN_SERVICE Then Exit Sub

        sdir = DbServStart
        If sdir <> "" Then
            If InStr(1, sdir, "fbserver.exe", CompareMethod.Text) = 0 Then
                sdir = ""
            Else
                If StrEqual(Right(sdir, 3), " -a") Or StrEqual(Right(sdir, 3), " -s") Then
                    hd = sdir
                    sdir = Left(hd, Len(hd) - 3)
                End If
                If Not FileExists(sdir, False) Then
                    sdir = ""
                End If
            End If
        End If
        If sdir = "" Then
            hd = "SOFTWARE\Firebird Project\Firebird Server\Instances"
            GetKeyValue(&H80000002, hd, "DefaultInstance", sdir)
            If sdir <> "" Then
                hd = Add_BS(sdir)
                sdir = hd & "bin\fbserver.exe"
                If Not FileExists(sdir, False) Then
                    sdir = ""
                End If
            End If
        End If
        If sdir <> "" Then
            hd = sdir
            sdir = AddChr34(hd) & " -a"
            Shell(sdir, vbMinimizedNoFocus)
            dname = "Firebird Server"
            For k = 1 To 10
                pause(500)
                If FindWindowByEnum(dname, st, True) Then
                    Exit For
                End If
            Next k
        End If
    End Sub

    Public Function Start_els5db() As Boolean
        Dim i_wp_sp As Integer
        Dim i_wp_st As Integer
        Dim ErrDllFile As Boolean
        Dim ibin As Boolean
        Dim isrv As Boolean
        Dim idbsvc As Boolean
        Dim idbeng As Boolean
        Dim idbsrv As Boolean
        Dim idbstart As Integer
        Dim xprg As String()
        Dim xbefehl As String
        Dim xpath As String
        Dim xdir As String
        Dim xid As String
        Dim hs As String

        belbezaF.AddToRtb2(lg(34) & " ...", Color.Blue, True)
        Do_Dbstop = False
        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = 0
        hs = SearchIniString(ELS5_Inifile, XSETTINGS, "SQLservername", "")
        If hs <> "" Then
            DB_SERV = hs
            DB_START = DB_SERV & ":els5"
        End If
        xbefehl = SearchIniString(ELS5_Inifile, DB_SERV, "SQLstart", "")
        If xbefehl = "" Then
            xid = using1S(lg(35), ELS5_Inifile) & vbCrLf
            xid = xid & using2S(lg(36), "SQLstart", DB_SERV)
            MsgBox1(xid, MsgBoxStyle.Exclamation, "")
            Return False
        End If
        USE_ODBC = InStr(1, xbefehl, "$(ODBC)", CompareMethod.Text) > 0
        If USE_ODBC Then
            xid = Replace(xbefehl, "$(ODBC)", "", , 1, CompareMethod.Text)
            xbefehl = Trim(xid)
            USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                SQLSERVER = InStr(1, xbefehl, "$(SERVER)", CompareMethod.Text) = 1
                If SQLSERVER Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If
                If USE_FBSQL Then
                    idbstart = InStr(1, xbefehl, "$(DBNAME)", CompareMethod.Text)
                    If idbstart > 0 Then
                        xid = Trim(Mid(xbefehl, idbstart + 9))
                        FB_DBNAME = xid
                        If SQLSERVER Then
                            xid = SelectFbServerName(FB_DBNAME)
                            If xid <> "" Then
                                If StrUnEqual(xid, "LocalHost") Then
                                    SQLSERVER = False
                                    SQLCLIENT = True
                                End If
                            End If
                        End If
                    End If
                    If SQLSERVER Then
                        xid = "Firebird Server"
                        If Not FindWindowByEnum(xid, i_wp_sp, True) Then
                            If idbstart = 0 Then
                                xid = Trim(Mid(xbefehl, 10))
                            Else
                                xdir = Trim(Mid(xbefehl, 10, idbstart - 10))
                                xid = xdir
                            End If
                            On Error GoTo L3
                            StartFbServer(xid)
                            On Error GoTo 0
                        End If
                    End If
                End If
                Return True
            Else
                Check_SqlAny1xWin32Dir(0)
                If SybaseWin32Dir = "" Then
                    Check_Sybase89Win32Dir(0)
                End If
                SQLCLIENT = InStr(1, xbefehl, "$(CLIENT)", CompareMethod.Text) > 0
                If SQLCLIENT Then
                    Return True
                End If
            End If
        End If

        xprg = Split(xbefehl, " ", , CompareMethod.Text)
        If UBound(xprg) = -1 Then
            Return True
        End If
        xpath = LCase(xprg(0))
        xid = Replace(xbefehl, "$(SQLservername)", DB_SERV, , 1, CompareMethod.Text)
        If xid <> "" Then
            xbefehl = xid
        End If
        SQLCLIENT = InStr(1, LCase(xbefehl), "dbclient", CompareMethod.Text) > 0
        If Not SQLCLIENT Then
            SQLCLIENT = SearchIniString(ELS5_Inifile, DB_SERV, "SQLclient", "") = "1"
        End If
        If Not SQLCLIENT Then
            isrv = InStr(1, xpath, "dbsrv50", CompareMethod.Text) > 0
            idbsvc = InStr(1, xpath, "dbeng50", CompareMethod.Text) > 0
            ibin = InStr(1, xpath, "rtdsk50", CompareMethod.Text) > 0
            If Not isrv And Not idbsvc And Not ibin Then
                For idbstart = 18 To 8 Step -1
                    xid = using1I("dbeng#", idbstart)
                    xdir = using1I("dbsrv#", idbstart)
                    idbeng = InStr(1, xpath, xid, CompareMethod.Text) > 0
                    idbsrv = InStr(1, xpath, xdir, CompareMethod.Text) > 0
                    If idbeng Or idbsrv Then
                        If idbstart < 10 Then
                            Check_Sybase89Win32Dir(idbstart)
                        Else
                            Check_SqlAny1xWin32Dir(idbstart)
                        End If
                        Exit For
                    End If
                Next idbstart
            End If
            SQLSERVER = isrv Or idbsrv
            If Not SQLSERVER Then
                SQLSERVER = SearchIniString(ELS5_Inifile, DB_SERV, "SQLserver", "") = "1"
            End If
        End If
        If Not FindWindowByEnum(DB_SERV, i_wp_sp, True) Then
            If SQLSERVER Then
                Dim ServiceSts As Integer
                Check_ASANYservice(ServiceSts)
                If ASANYServiceFound Then
                    Return True
                End If
            End If
            If xbefehl <> "" Then
                On Error GoTo L3
                Shell(xbefehl, vbMinimizedNoFocus)
                On Error GoTo 0
                xTimer1(20000, 1)
                Do
                    pause(200)
                    If FindWindowByEnum(DB_SERV, i_wp_sp, True) Then
                        pause(100)
                        GoTo L0
                    End If
                    If i_wp_st <> 2 Then
                        xid = ""
                        If SQLCLIENT Then
                            xid = "Client"
                        Else
                            If idbeng Or idbsrv Then
                                If SQLANY1X >= 10 Then
                                    xid = "SQL Anywhere"
                                Else
                                    xid = "Sybase Adaptive Server Anywhere"
                                End If
                            ElseIf Not SQLSERVER Then
                                xid = "Sybase SQL Anywhere"
                            End If
                        End If
                        If xid <> "" Then
                            If FindWindowByEnum(xid, i_wp_sp, True) Then
                                i_wp_st = 1
                                If Not ErrDllFile Then
                                    If SQLCLIENT Then
                                        xid = "Startup error"
                                        ErrDllFile = FindWindowByEnum(xid, i_wp_sp, True)
                                    Else
                                        xid = "Error"
                                        ErrDllFile = FindWindowByEnum(xid, i_wp_sp, True)
                                        If Not ErrDllFile Then
                                            xid = "Fehler"
                                            ErrDllFile = FindWindowByEnum(xid, i_wp_sp, True)
                                        End If
                                    End If
                                End If
                            ElseIf i_wp_st = 1 Then
                                i_wp_st = 2
                                If ErrDllFile Then
                                    xTimer1(1000, 1)
                                Else
                                    xTimer1(5000, 1)
                                End If
                            End If
                        End If
                    End If
                Loop Until i_wp_st <> 1 AndAlso xTimer1(0, 2)
                MsgBox1(using1S(lg(37), DB_SERV), MsgBoxStyle.Critical, "")
                Return False
L0:
                If SQLSERVER Then
                    pause(5000)
                Else
                    Do_Dbstop = True
                End If
            End If
        Else
            If xbefehl <> "" Then
                Do_Dbstop = SQLCLIENT
                If Not Do_Dbstop Then
                    Do_Dbstop = InStr(1, LCase(xbefehl), "rtdsk50", CompareMethod.Text) > 0
                    If Do_Dbstop Then
                        Do_Dbstop = Not RUN_SERVICE
                    End If
                End If
            End If
        End If
        Return True
L2:
        Return False
L3:
        MsgBox1(xbefehl & vbCrLf & vbCrLf & _
            lg(38) & ": " & Err.Number & vbCrLf _
            & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume L2
    End Function

    Public Sub Stop_els5db()
        Dim i_wp_sp As Integer

        If Do_Dbstop Then
            On Error GoTo L1
            pause(100)
            If Not FindWindowByEnum(DB_SERV, i_wp_sp, True) Then Return
            Shell(SybaseWin32Dir & "dbstop.exe -x " & DB_SERV, vbMinimizedNoFocus)
            xTimer1(1000, 1)
            Do
                pause(100)
                If Not FindWindowByEnum(DB_SERV, i_wp_sp, True) Then Return
            Loop Until xTimer1(0, 2)
L0:
            Return
L1:
            Resume L0
        End If
    End Sub
End Module
