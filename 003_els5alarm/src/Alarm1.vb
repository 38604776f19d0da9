Module ALARM1

    Dim y As Boolean

    Public Const MAX_SZ = 78    'For Textfile 2
    Public lg(MAX_SZ) As String

    Public xEventDesc(MAX_EREIGNISNR) As String
    Public xLogNr(MAX_EREIGNISNR) As Integer
    Public xZEBucDesc(MAX_ZE_BUCHUNG) As String
    Public xEventGroupDesc(4) As String
    Public xDeviceTypen(&H71) As String

    Public Const TIMER_START = 1
    Public Const TIMER_DONE = 2
    Public xDeviceEventZuo(,) As Boolean
    Public xDeviceEventDOutZuo(,) As Byte

    Public DB_SERV, DB_START, AppDir, AppTitle, bediener As String
    Public ELS5_IniFile, Alarm_IniFile As String
    Public SybaseWin32Dir As String
    Public karte, leser As String
    Public xLoDevNr, xHiDevNr As Integer
    Public DB_I8Version As Integer
    Public OPTIONEN, ANLAGEN_NR, Anlagen_Nr_ALT As Integer
    Public Lfd_Nr As Integer

    Public LGGR As Boolean
    Public Const LG_GR = 1
    Public Const LG_UK = 2
    Public Const LG_NL = 3
    Public Const LG_FR = 4
    Public Const LG_SP = 5
    Public Const LG_IT = 6
    Public xLG_PG As Integer

    Public SQLANY1X As Integer
    Public SQLCLIENT As Boolean
    Public Do_DbStop As Boolean

    Public CancelRequest As Boolean
    Public DO_DEBUGMODE As Boolean
    Public ConnectInProgress As Boolean

    Public LoginOk As Boolean
    Public LogAlarmData As Boolean
    Public PassControlOk As Boolean

    Public PRO_TRSMODE_INTELLIGENT As Boolean
    Public MsgInfo As CONSTS.MsgInfoType

    Public SetForegroundWindowIfOnOrOff As Boolean

    Dim Alarm_IniFound As Boolean

    Public Property ScreenMousePointer() As Integer
        Get
            ScreenMousePointer = ScrMousePtr
        End Get
        Set(ByVal Value As Integer)
            ScrMousePtr = Value
            Select Case ScrMousePtr
                Case 0 'vbDefault
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbAppStarting
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public Sub DoEvents(ByVal DoSleep1 As Boolean)
        If DoSleep1 Then
            System.Threading.Thread.Sleep(1)
        End If
        Application.DoEvents()       'nicht gleich wegtun
    End Sub

    Function BufToWORD(ByVal buffer() As Byte, ByVal idx As Integer) As Integer
        BufToWORD = buffer(idx) * 256 + buffer(idx + 1)
    End Function

    Function BufToDWORD(ByVal buffer() As Byte, ByVal idx As Integer) As Integer
        BufToDWORD = valHexStrI(hex0(buffer(idx), 2) & hex0(buffer(idx + 1), 2) & hex0(buffer(idx + 2), 2) & hex0(buffer(idx + 3), 2))
    End Function

    Function BufToSTRING(ByVal buffer() As Byte, ByVal idx As Integer, ByVal sLen As Integer) As String
        Dim i As Integer
        Dim s As String

        s = ""
        For i = idx To idx + (sLen - 1)
            s = s & Chr(buffer(i))
        Next i
        BufToSTRING = s
    End Function

    Public Function str0(ByVal v As Integer, ByVal Length As Integer) As String
        Dim s As String

        s = CStr(v)
        If Len(s) >= Length Then
            str0 = s
        Else
            str0 = Right$(StringS("0", Length) + s, Length)
        End If
    End Function

    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim Length, retLen As Integer
        Dim Title As String

        EnumWindowsProc = 1
        Length = CONSTS.GetWindowTextLength(hwnd)
        If Length > 0 Then
            Length = Length + 1
            Title = New String(Chr(0), Length)
            retLen = CONSTS.GetWindowText(hwnd, Title, Length)
            If retLen > 0 Then
                Dim strFindIn As String
                strFindIn = Mid(Title, 1, retLen)
                If InStr(1, strFindIn, WindowCaption, CompareMethod.Text) > 0 Then
                    Dim x As Integer
                    Dim xok As Boolean
                    x = Len(WindowCaption)
                    If ProcID = 1111 Then
                        xok = (InStr(1, strFindIn, WindowCaption, CompareMethod.Text) = 1 And retLen = x)
                        If Not xok Then xok = (Mid(strFindIn, x + 1, 27) = " - Adaptive Server Anywhere")
                        If Not xok Then xok = (Mid(strFindIn, x + 1, 15) = " - SQL Anywhere")
                        If Not xok Then
                            xok = (InStr(1, strFindIn, WindowCaption, CompareMethod.Text) = 1)
                            If xok Then
                                xok = InStr(x + 1, strFindIn, "SQL Anywhere", CompareMethod.Text) > 0
                            End If
                        End If
                    Else
                        xok = (InStr(1, strFindIn, WindowCaption, CompareMethod.Text) = 1)
                    End If
                    If xok Then
                        WindowHWnd = hwnd
                        EnumWindowsProc = 0
                    End If
                End If
            End If
        End If
    End Function

    Dim WindowCaption As String
    Dim WindowHWnd As Integer

    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        Dim hRes As Integer
        Dim PId As Integer

        FindWindowByEnum = False
        WindowCaption = wCaption
        WindowHWnd = 0
        If FindOnly Then
            PId = 1111
        Else
            PId = 1234
        End If

        hRes = CONSTS.EnumWindows(AddressOf EnumWindowsProc, PId)
        If hRes = 0 Then
            If Not WindowHWnd = 0 Then
                hwnd = WindowHWnd
                FindWindowByEnum = True
            End If
        End If
    End Function

    Function CheckAlphaNum(ByVal s As String) As String
        Dim i As Integer
        Dim ch As String
        Dim ascii As Integer
        Dim RetString As String

        RetString = ""
        For i = 1 To Len(s)
            ch = Mid$(s, i, 1)
            ascii = Asc(ch)
            If (ascii >= 48) And (ascii <= 57) Then  '// 0 - 9
                RetString = RetString & ch
            ElseIf (ascii >= 65) And (ascii <= 90) Then '// A - Z
                RetString = RetString & ch
            ElseIf (ascii >= 97) And (ascii <= 122) Then '// a - z
                RetString = RetString & ch
            End If
        Next i
        CheckAlphaNum = RetString
    End Function

    Function Get_LongDate() As String

        On Error Resume Next
        Get_LongDate = Microsoft.VisualBasic.Compatibility.VB6.Format(Today, "Long Date")
        On Error GoTo 0

    End Function

    Public Function valB(ByVal v As String) As Byte
        Dim b As Byte

        On Error GoTo FEHLER_B
        b = v
NO_FEHLER_B:
        valB = b
        Exit Function
FEHLER_B:
        If v = "" Or v = "&H" Then
            b = 0
            Resume NO_FEHLER_B
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation)
        End If
        b = 0
        Resume NO_FEHLER_B
    End Function

    Public Function ValI16(ByVal s As String) As Short
        Dim I As Short

        On Error GoTo FEHLER_I16
        I = CShort(s)
NO_FEHLER_I16:
        ValI16 = I
        Exit Function
FEHLER_I16:
        If s = "" Then
            I = 0
            Resume NO_FEHLER_I16
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valI16(#)", s), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_I16
    End Function

    Public Function valI(ByVal v As String) As Integer
        Dim I As Integer

        On Error GoTo FEHLER_I
        I = v
NO_FEHLER_I:
        valI = I
        Exit Function
FEHLER_I:
        If v = "" Then
            I = 0
            Resume NO_FEHLER_I
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_I
    End Function

    Public Function valHexStrB(ByVal v As String) As Byte
        Dim b As Byte

        On Error GoTo FEHLER_HEXB
        b = "&H" & v
NO_FEHLER_HEXB:
        valHexStrB = b
        Exit Function
FEHLER_HEXB:
        If v = "" Or v = "&H" Then
            b = 0
            Resume NO_FEHLER_HEXB
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        End If
        b = 0
        Resume NO_FEHLER_HEXB
    End Function

    Public Function valHexStrI16(ByVal v As String) As Short
        Dim I As Integer
        Dim cal As String

        On Error GoTo FEHLER_HEXI16
        cal = "&H" & v
        I = CInt(cal)
        If I > 32767 Then
            I = Val(cal)
        End If
NO_FEHLER_HEXI16:
        On Error Resume Next
        valHexStrI16 = I
        Exit Function
FEHLER_HEXI16:
        If v = "" Or v = "&H" Then
            I = 0
            Resume NO_FEHLER_HEXI16
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrI16(#)", v), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_HEXI16
    End Function

    Public Function valHexStrI(ByVal v As String) As Integer
        Dim I As Integer
        Dim l As Long
        Dim cal As String

        On Error GoTo FEHLER_HEXI
        cal = "&H" & v
        l = CLng(cal)
        If l > 2147483647 Then
            l = Val(cal)
        End If
NO_FEHLER_HEXI:
        On Error Resume Next
        valHexStrI = l
        Exit Function
FEHLER_HEXI:
        If v = "" Or v = "&H" Then
            I = 0
            Resume NO_FEHLER_HEXI
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_HEXI
    End Function

    Public Function AddHk(ByVal s As String) As String
        If s = "" Then
            AddHk = "''"
            Exit Function
        End If
        If Left(s, 1) <> "'" Then s = "'" & s
        If Right(s, 1) <> "'" Then s = s & "'"
        AddHk = s
    End Function

    Function AddChr34(ByVal s As String) As String
        If s = "" Then
            AddChr34 = """"""
            Exit Function
        End If
        s = Replace(s, """", "")
        AddChr34 = """" & s & """"
    End Function

    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim s As String

        s = CheckSql(s1)
        If s = "" Then
            EncloseOrNull = "null"
        Else
            EncloseOrNull = AddHk(s)
        End If
    End Function

    Function DateTimeDbToGr(ByVal d As String) As String
        If Len(d) < 19 Then
            DateTimeDbToGr = d                  '// Fehler ?
            Exit Function
        End If
        DateTimeDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
    End Function

    Sub xSetFocus(ByVal ctrl As Control)
        On Error GoTo FOCUS_ERR
        ctrl.Focus()
NO_ERR:
        Exit Sub
FOCUS_ERR:
        Resume NO_ERR
    End Sub

    Sub SetSelText(ByVal t As TextBox)
        Dim tl As Integer

        tl = Len(t.Text)
        If tl <> t.SelectionLength Then
            t.SelectionStart = 0
            t.SelectionLength = tl
        End If
    End Sub

    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = s1 & " (" & s2 & ")"
        End If
    End Function

    Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, ByRef IsLocked As Boolean) As Boolean
        Dim s As String
        Dim FileNr As Integer

        IsLocked = False
        FileExists = False
        If Trim(filename) = "" Then Exit Function
        FileNr = FreeFile()
        On Error GoTo FOpen_E
        FileOpen(FileNr, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(FileNr)
        Return True
FOpen_X:
        Exit Function
FOpen_E:
        Select Case Err.Number
            Case 53
                If DisplayErrMsg Then
                    MsgBox1(USINGX.using1S(lg(41), filename), MsgBoxStyle.Exclamation, "")
                End If
            Case 70
                'permission denied
                IsLocked = True
                FileExists = True
            Case Else
                If DisplayErrMsg Then
                    s = Format2(CStr(Err.Number), Err.Description)

                    MsgBox1(USINGX.using2S(lg(42), s, filename), MsgBoxStyle.Exclamation, "")
                End If
        End Select
        Resume FOpen_X
    End Function

    Public Function Extract_Pathname(ByVal f As String) As String
        Dim p As Integer
        Dim Length As Integer

        Length = Len(f)
        p = Length
        While p >= 1
            If Mid(f, p, 1) = "\" Then
                If p > 1 Then
                    Extract_Pathname = Mid(f, 1, p - 1)
                Else
                    Extract_Pathname = ""
                End If
                Exit Function
            End If
            p = p - 1
        End While
        Extract_Pathname = ""
    End Function

    Public Sub pause(ByVal msec As Integer)

        PauseTimer(msec, TIMER_START)
        Do
            If PauseTimer(0, TIMER_DONE) Then Exit Do
            Application.DoEvents()
        Loop

    End Sub

    Dim i, j As Integer
    Dim k As Integer
    Dim l, m As Integer
    Dim n, p As Integer
    Dim q, r As Integer


    Dim ScrMousePtr As Integer

    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim wTime As Integer

        PauseTimer = False
        Select Case mode
            Case 1
                i = CInt(Microsoft.VisualBasic.Timer * 100)
                j = msec \ 10
            Case 2
                wTime = CInt(Microsoft.VisualBasic.Timer * 100)

                If ((i > wTime) Or (wTime - i > j)) Then
                    j = 0
                    PauseTimer = True
                End If
        End Select

    End Function


    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        'Hex mit Vornullen

        hex0 = Right$(StringS("0", stellen) + Hex(x), stellen)

    End Function

    Public Function Stoppuhr(ByVal aktion As Integer) As Integer

        'START TIME (ST)
        If aktion = 1 Then
            k = CInt(Microsoft.VisualBasic.Timer * 100)
        Else
            'END Time (ET)
            Stoppuhr = (CInt(Microsoft.VisualBasic.Timer * 100) - k) * 10
        End If

    End Function


    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim wTime As Integer

        xTimer1 = False
        Select Case mode
            Case 1
                l = CInt(Microsoft.VisualBasic.Timer * 100)
                m = msec \ 10
            Case 2
                wTime = CInt(Microsoft.VisualBasic.Timer * 100)
                If ((l > wTime) Or (wTime - l > m)) Then
                    m = 0
                    xTimer1 = True
                End If
        End Select

    End Function

    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim wTime As Integer

        xTimer2 = False
        Select Case mode
            Case 1
                n = CInt(Microsoft.VisualBasic.Timer * 100)
                p = msec \ 10
            Case 2
                wTime = CInt(Microsoft.VisualBasic.Timer * 100)
                If ((n > wTime) Or (wTime - n > p)) Then
                    p = 0
                    xTimer2 = True
                End If
        End Select

    End Function

    Public Function xTimer3(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim wTime As Integer

        xTimer3 = False
        Select Case mode
            Case 1
                q = CInt(Microsoft.VisualBasic.Timer * 100)
                r = msec \ 10
            Case 2
                wTime = CInt(Microsoft.VisualBasic.Timer * 100)
                If ((q > wTime) Or (wTime - q > r)) Then
                    r = 0
                    xTimer3 = True
                End If
        End Select

    End Function

    Private Function SelectFbServerName(ByVal FbDbName As String) As String
        Dim p, p2 As Integer

        If USE_FBSQL Then
            p = InStr(1, FbDbName, ":", CompareMethod.Text)
            p2 = InStr(1, FbDbName, ":\", CompareMethod.Text)
            If p < p2 AndAlso p > 1 Then
                SelectFbServerName = Mid(FbDbName, 1, p - 1)
                Exit Function
            End If
        End If
        SelectFbServerName = ""
    End Function

    Public Function Start_els5db() As Boolean
        Dim hwnd As Integer
        Dim rC2 As Boolean
        Dim s, ProgramName, su As String
        Dim PArg() As String
        Dim dbeng49, dbeng_xx, dbsrv_xx As String
        Dim s1 As String
        Dim b_dbsrv, b_dbeng49, b_rtdsk As Boolean
        Dim a9work, a9rung As Boolean
        Dim FoundA9 As Boolean
        Dim ErrorA9 As Integer
        Dim SrvHwnd As Integer

        Do_DbStop = False
        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = 0

        DB_SERV = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
        If DB_SERV = "" Then
            su = USINGX.using1S((lg(43)), ELS5_IniFile) & vbNewLine
            su = su & USINGX.using2S((lg(44)), "SQLservername", "Settings")
            MsgBox1(su, MsgBoxStyle.Exclamation, "")
            Return False
        End If

        ProgramName = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
        If ProgramName = "" Then
            su = USINGX.using1S((lg(43)), ELS5_IniFile) & vbNewLine
            su = su & USINGX.using2S((lg(44)), "SQLstart", DB_SERV)
            MsgBox1(su, MsgBoxStyle.Exclamation, "")
            Return False
        End If

        s1 = "els5"
        DB_START = DB_SERV & ":" & s1

        USE_ODBC = (InStr(1, ProgramName, "$(ODBC)", CompareMethod.Text) > 0)
        If USE_ODBC Then
            su = Replace(ProgramName, "$(ODBC)", "", , 1, CompareMethod.Text)
            ProgramName = Trim(su)
            USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                SQLSERVER = (InStr(1, ProgramName, "$(SERVER)", CompareMethod.Text) = 1)
                If SQLSERVER Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If
                If USE_FBSQL Then
                    Dim f As Integer
                    f = InStr(1, ProgramName, "$(DBNAME)", CompareMethod.Text)
                    If f > 0 Then
                        su = Trim(Mid(ProgramName, f + 9))
                        FB_DBNAME = su
                        If SQLSERVER Then
                            su = SelectFbServerName(FB_DBNAME)
                            If su <> "" AndAlso StrUnEqual(su, "LocalHost") Then
                                SQLSERVER = False
                                SQLCLIENT = True
                            End If
                        End If
                    End If
                End If
                Return True
            End If
            Check_SqlAny1xWin32Dir(0)
            If SybaseWin32Dir = "" Then
                Check_Sybase89Win32Dir(0)
            End If
            SQLCLIENT = (InStr(1, ProgramName, "$(CLIENT)", CompareMethod.Text) > 0)
            If SQLCLIENT Then Return True
        End If

        PArg = Split(ProgramName, " ", -1, CompareMethod.Text)
        If UBound(PArg) = -1 Then
            Return True
        End If

        dbeng49 = LCase(PArg(0))

        su = Replace(ProgramName, "$(SQLservername)", DB_SERV, , 1, CompareMethod.Text)
        If su <> "" Then
            ProgramName = su
        End If

        'Test 2 (user set "dbclient.exe" too) :
        SQLCLIENT = (InStr(1, LCase(ProgramName), "dbclient", CompareMethod.Text) > 0)
        If SQLCLIENT = False Then
            'Test 1 (user set SQLCLIENT=1) :
            SQLCLIENT = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1")
            If SQLCLIENT = False Then

                b_dbsrv = ((InStr(1, dbeng49, "dbsrv50", CompareMethod.Text) > 0))
                b_dbeng49 = ((InStr(1, dbeng49, "dbeng50", CompareMethod.Text) > 0))
                b_rtdsk = ((InStr(1, dbeng49, "rtdsk50", CompareMethod.Text) > 0))

                If Not b_dbsrv AndAlso Not b_dbeng49 AndAlso Not b_rtdsk Then
                    Dim xx As Integer
                    xx = 18
                    Do
                        dbeng_xx = USINGX.using1I("dbeng#", xx)
                        dbsrv_xx = USINGX.using1I("dbsrv#", xx)
                        a9work = (InStr(1, dbeng49, dbeng_xx, CompareMethod.Text) > 0)
                        a9rung = (InStr(1, dbeng49, dbsrv_xx, CompareMethod.Text) > 0)
                        If a9work Or a9rung Then
                            If xx < 10 Then
                                Check_Sybase89Win32Dir(xx)
                            Else
                                Check_SqlAny1xWin32Dir(xx)
                            End If
                            Exit Do
                        End If
                        xx = xx - 1
                    Loop While xx >= 8
                End If

                SQLSERVER = ((b_dbsrv) Or a9rung)
                If SQLSERVER = False Then
                    SQLSERVER = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1")
                End If
            End If
        End If

        rC2 = FindWindowByEnum(DB_SERV, hwnd, True)
        If rC2 = False Then

            If SQLSERVER Then   'Wenn schon mal im laufenden System installiert worden ist, schnell gehen
                DB_SERVICE.Check_ASANYservice(SrvHwnd)
                If DB_SERVICE.ASANYServiceFound Then Return True
            End If

            If Not ProgramName = "" Then
                On Error GoTo Start_E
                Shell(ProgramName, AppWinStyle.MinimizedNoFocus)
                On Error GoTo 0
                xTimer1(20000, 1)
                Do
                    CONSTS.DoWait(200)
                    Application.DoEvents()
                    rC2 = FindWindowByEnum(DB_SERV, hwnd, True)
                    If rC2 Then
                        pause(100)
                        GoTo Start_OK
                    End If
                    If ErrorA9 <> 2 Then
                        s = ""
                        If SQLCLIENT Then
                            s = "Client"
                        ElseIf (a9work Or a9rung) Then
                            If SQLANY1X >= 10 Then
                                s = "SQL Anywhere"
                            Else
                                s = "Sybase Adaptive Server Anywhere"
                            End If
                        ElseIf Not SQLSERVER Then
                            s = "Sybase SQL Anywhere"
                            'Else Sybase ASE
                        End If
                        If s <> "" Then
                            rC2 = FindWindowByEnum(s, hwnd, True)
                            If rC2 = True Then  '// Error found
                                ErrorA9 = 1
                                If Not FoundA9 Then
                                    If SQLCLIENT Then
                                        s = "Startup error"
                                        FoundA9 = FindWindowByEnum(s, hwnd, True)
                                    Else
                                        s = "Error"
                                        FoundA9 = FindWindowByEnum(s, hwnd, True)
                                        If Not FoundA9 Then
                                            s = "Fehler"
                                            FoundA9 = FindWindowByEnum(s, hwnd, True)
                                        End If
                                    End If
                                End If
                            ElseIf ErrorA9 = 1 Then      'Error->OK
                                ErrorA9 = 2              'stop errorscan
                                If FoundA9 Then
                                    xTimer1(1000, 1)     'do sleep shorter(don't wait for timeout) -> more exit
                                Else
                                    xTimer1(5000, 1)     'sleep for 5 sec
                                End If
                            End If
                        End If
                    End If
                Loop While ErrorA9 = 1 OrElse xTimer1(0, 2) = False
                s = USINGX.using1S((lg(45)), DB_SERV)
                MsgBoxDbg(s, MsgBoxStyle.Critical, "")
                GoTo Start_X
Start_OK:
                If SQLSERVER Then
                    If b_dbsrv Then
                        pause(10000)
                    Else
                        pause(5000)
                    End If
                Else
                    Do_DbStop = True
                End If
            End If

        Else

            If Not ProgramName = "" Then
                Do_DbStop = SQLCLIENT
                If Do_DbStop = False Then Do_DbStop = (InStr(1, LCase(ProgramName), "rtdsk50", CompareMethod.Text) > 0)
            End If

        End If
        Return True

Start_X:
        Return False
Start_E:
        MsgBox1(ProgramName & vbNewLine & vbNewLine & (lg(46) & ": " & Err.Number & vbNewLine & Err.Description), MsgBoxStyle.Exclamation, "")
        Resume Start_X
    End Function

    Public Sub Stop_els5db()
        Dim hwnd As Integer
        Dim rC2 As Boolean

        If Do_DbStop = False Then Exit Sub

        On Error GoTo Stop_E
        pause(100)
        rC2 = FindWindowByEnum(DB_SERV, hwnd, True)
        If rC2 = False Then Exit Sub

        Shell(SybaseWin32Dir & "dbstop.exe -x " & DB_SERV, AppWinStyle.MinimizedNoFocus)
        xTimer1(1000, 1)
        Do
            pause(100)
            rC2 = FindWindowByEnum(DB_SERV, hwnd, True)
            If rC2 = False Then Exit Sub
        Loop While xTimer1(0, 2) = False
Stop_X:
        Exit Sub
Stop_E:
        Resume Stop_X
    End Sub

    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
        Dim rix As Integer
        Dim XTYP As String
        Dim b() As String

        Dim fc, r As Boolean

        ReadXRowsXFields = False
        recfound = 0
        moredata = False

        If y Then
            MsgBox1("<Can't execute read(X)>" & vbNewLine & _
                    "<last reading from database still in progress>", MsgBoxStyle.Exclamation, "")
        Else
            y = True
            XTYP = "prepare S1 from select " & xfield
            If Not xtable = "" Then XTYP = XTYP & " from " & xtable
            If Not xwhere = "" Then XTYP = XTYP & " " & xwhere
            If Not xorder = "" Then XTYP = XTYP & " " & xorder

            fc = DATABASE.SendWsqlExec(XTYP, rix, 1, r, "")
            If fc Then
                fc = DATABASE.SendWsqlExec("DECLARE C1 CURSOR FOR S1", rix, 0, r, "")
            End If

            If fc Then
                If IgnoreRet = IGNORE_TABLE_NOT_FOUND Then
                    fc = DATABASE.SendWsqlExec("OPEN C1", rix, IgnoreRet, r, "")
                    If fc AndAlso r Then
                        ReadXRowsXFields = True
                        fc = False
                    End If
                Else
                    fc = DATABASE.SendWsqlExec("OPEN C1", rix, 0, r, XTYP)
                End If
            End If

            If fc Then
                ReDim b(0 To maxcol)
                Do
                    recfound = recfound + 1
                    If recfound > maxrec Then
                        recfound = recfound - 1
                        Exit Do
                    End If
                    If Not DATABASE.FetchSqlDb(256, maxcol, b, 1, IgnoreRet, r) Then
                        recfound = recfound - 1      '// null row / no data
                        Exit Do
                    End If

                    If recfound > maxrec Then           '// Mehr Daten abholen als vereinbart 
                        recfound = recfound - 1
                        moredata = True
                        Exit Do
                    End If
                    Dim i As Integer
                    For i = 1 To maxcol
                        dest(recfound, i) = b(i)
                    Next i
                Loop

                DATABASE.SendWsqlExec("CLOSE C1", rix, 0, r, "")
                DATABASE.SendWsqlExec("DROP STATEMENT S1", rix, 0, r, "")
                ReadXRowsXFields = True
            End If
            y = False
        End If
    End Function

    Public Function Read_EventDesc() As Boolean
        Dim MaxErr(,) As String
        Dim el As String, n As Integer
        Dim Str As String, Desc As String, MidText As String, WErr As String
        Dim wherstr, ordbystr As String
        Dim recfound As Integer
        Dim MoreThanExpected As Boolean
        Dim CountError, RetryDefault As Boolean
        Dim IgnoreRet As Integer

        Dim pn As Integer

        Str = "quadalin.Ereignis_Nummern"
        n = Get_Count(Str, "", 0, CountError)
        Read_EventDesc = False
        If CountError Then Exit Function
        If n = 0 Then
            MsgBox1((lg(47)), MsgBoxStyle.Critical, "")
            Exit Function
        End If

        Dim i As Integer
        el = USINGX.using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_PG)

        wherstr = ""
        ordbystr = ""
        IgnoreRet = IGNORE_COLUMN_NOT_FOUND
        i = 3
        ReDim MaxErr(n, i)
        Do
            If Not ReadXRowsXFields(Str, el, wherstr, ordbystr, i, n, MaxErr, IgnoreRet, recfound, MoreThanExpected) Then
                Erase MaxErr
                Exit Function
            End If
            If Not (IgnoreRet = IGNORE_COLUMN_NOT_FOUND And RetryDefault) Then Exit Do
            el = "EreignisNr,Beschreibung,EreignisLogNr"
            IgnoreRet = 0
        Loop

        System.Array.Clear(xEventDesc, 0, xEventDesc.Length)
        MidText = CheckSql(lg(48))
        For i = 0 To MAX_EREIGNISNR
            xLogNr(i) = -1
        Next i
        For i = 1 To recfound
            pn = ValI16(MaxErr(i, 1))
            Select Case pn
                Case 0 To MAX_EREIGNISNR
                    Desc = "$(MID)"
                    WErr = MaxErr(i, 2)
                    If InStr(1, MaxErr(i, 2), Desc, CompareMethod.Text) > 0 Then
                        WErr = Replace(MaxErr(i, 2), Desc, MidText, , 1, CompareMethod.Text)
                    End If
                    If pn = &H101 Or pn = &H102 Then    'Old (wrong) EreignisNr 257,258 (should be 253,254)
                        pn = pn - 4
                    End If
                    xEventDesc(pn) = WErr
                    xLogNr(pn) = ValI16(MaxErr(i, 3))
                Case Else
                    'A write to an old Online should not crash the System here
                    MsgBox1(USINGX.using2S(lg(49), CStr(pn), MaxErr(i, 2)), MsgBoxStyle.Exclamation, "")
            End Select
        Next i

        Erase MaxErr
        Read_EventDesc = True
    End Function

    Public Function Read_ZEBucDesc() As Boolean
        Dim MaxErr(,) As String
        Dim el As String, n As Integer
        Dim Str As String, WErr As String
        Dim wherstr, ordbystr As String
        Dim recfound As Integer
        Dim MoreThanExpected As Boolean
        Dim CountError As Boolean

        Dim pn As Integer

        Str = "quadalin.ZE_Buchungen"
        n = Get_Count(Str, "", 0, CountError)
        Read_ZEBucDesc = False
        If CountError Then Exit Function
        If n = 0 Then
            MsgBox1((lg(50)), MsgBoxStyle.Critical, "")
            Exit Function
        End If

        Dim i As Integer
        el = "ZE_Buchung,Beschreibung"

        wherstr = ""
        ordbystr = ""
        i = 2
        ReDim MaxErr(n, i)
        If Not ReadXRowsXFields(Str, el, wherstr, ordbystr, i, n, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) Then
            Erase MaxErr
            Exit Function
        End If

        System.Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)
        For i = 1 To recfound
            pn = ValI16(MaxErr(i, 1))
            Select Case pn
                Case 0 To MAX_ZE_BUCHUNG
                    WErr = MaxErr(i, 2)
                    xZEBucDesc(pn) = WErr
                Case Else
                    MsgBox1(USINGX.using2S(lg(51), CStr(pn), MaxErr(i, 2)), MsgBoxStyle.Exclamation, "")
            End Select
        Next i

        Erase MaxErr
        Read_ZEBucDesc = True
    End Function

    Public Function Read_XDevTypes() As Boolean
        Dim MaxErr(,) As String
        Dim el As String, n As Integer
        Dim Str As String, WErr As String
        Dim wherstr, ordbystr As String
        Dim recfound As Integer
        Dim MoreThanExpected As Boolean
        Dim CountError As Boolean

        Dim pn As Integer

        Str = "quadalin.VDevices"

        n = Get_Count(Str, "", 0, CountError)
        Read_XDevTypes = False
        If CountError Then Exit Function
        If n = 0 Then
            Read_XDevTypes = True
            Exit Function
        End If

        Dim i As Integer
        el = "distinct DeviceTyp,DT_Beschreibung"

        wherstr = ""
        ordbystr = ""
        i = 2
        ReDim MaxErr(n, i)
        If Not ReadXRowsXFields(Str, el, wherstr, ordbystr, i, n, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) Then
            Erase MaxErr
            Exit Function
        End If

        System.Array.Clear(xDeviceTypen, 0, xDeviceTypen.Length)
        For i = 1 To recfound
            pn = valHexStrI(MaxErr(i, 1))
            Select Case pn
                Case LBound(xDeviceTypen) To UBound(xDeviceTypen)
                    WErr = MaxErr(i, 2)
                    xDeviceTypen(pn) = WErr
            End Select
        Next i

        Erase MaxErr
        Read_XDevTypes = True
    End Function

    Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
        Dim r As String

        r = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
        Return r
    End Function

    Public Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Short
        Dim tabnam, field, wherstr As String

        tabnam = "quadalin.Devices"
        field = "MandantNr"
        wherstr = "where DeviceNr=" & CStr(DeviceNr)

        Get_Device_Mandant = ValI16(Get_Field(tabnam, field, wherstr, DbError))
    End Function

    Public Function SelectNow(ByRef DbError As Boolean) As String
        Dim i As String

        If USE_MSSQL Then
            i = Get_Field("", "current_timestamp", "", DbError)
        Else
            If USE_FBSQL Then
                i = Get_Field("rdb$database", "current_timestamp", "", DbError)
            Else
                i = Get_Field("DUMMY", "now(*)", "", DbError)
            End If
        End If
        If DbError Then
            SelectNow = ""
        Else
            SelectNow = Left(i, 19)
        End If
    End Function

    Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Dim recfound, s As Integer
        Dim MaxErr(,) As String
        Dim Field As String
        Dim ordby As String
        Dim MoreThanExpected As Boolean

        Dim hun As Integer

        Get_CountError = False
        Field = "count(*)"
        ordby = ""
        s = 1
        hun = 1
        ReDim MaxErr(hun, s)

        If ReadXRowsXFields(xtable, Field, xwhere, ordby, s, hun, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) = False Then
            Erase MaxErr
            Get_CountError = True
            Return DefaultValue
        End If
        Get_Count = valI(MaxErr(1, 1))
        If Get_Count = 0 Then Get_Count = DefaultValue
        Erase MaxErr
    End Function

    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Dim recfound As Integer
        Dim MaxErr(,) As String
        Dim ordby As String
        Dim MoreThanExpected As Boolean

        Dim hun As Integer

        Get_ResultError = False
        ordby = ""
        hun = 1
        ReDim MaxErr(hun, 1)

        If ReadXRowsXFields(xtable, xfield, xwhere, ordby, 1, hun, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) = False Then
            Erase MaxErr
            Get_ResultError = True
            Exit Function
        End If
        Get_Result = valI(MaxErr(1, 1))
        Erase MaxErr
    End Function

    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
        Dim recfound As Integer
        Dim MaxErr(,) As String
        Dim MoreThanExpected As Boolean

        Dim hun As Integer

        Get_FieldError = False
        hun = 1
        ReDim MaxErr(hun, 1)

        If ReadXRowsXFields(xtable, xfield, xwhere, "", 1, hun, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) = False Then
            Erase MaxErr
            Get_FieldError = True
            Get_Field = ""
            Exit Function
        End If
        Get_Field = MaxErr(1, 1)

        Erase MaxErr
    End Function

    Public Sub AddBS(ByRef f As String)

        If f = "" Then Exit Sub

        If Not Right$(f, 1) = "\" Then
            f = f & "\"
        End If
    End Sub

    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim i As Integer
        Dim Si As String
        Dim s, qi1, qi2, ini As String

        qi1 = section & Chr(0)
        qi2 = SearchString & Chr(0)
        s = DefaultString & Chr(0)

        i = 1024
        Si = New String(Chr(0), i)
        ini = Inifile & Chr(0)
        i = CONSTS.GetPrivateProfileString(qi1, qi2, s, Si, i, ini)

        SearchIniString = Mid(Si, 1, i)
    End Function

    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
        Dim x As String
        Dim si, sf As String
        Dim i, x1, x2 As Integer
        Dim win32ModeTestFlag As Boolean

        SybaseWin32Dir = ""
        If nr = 0 Then
            x1 = 8
            x2 = 9
        Else
            x1 = nr
            x2 = nr
        End If
        For i = x1 To x2
            si = USINGX.using1I("ASANY#", i)
            x = Environ(si)
            If Not x = "" Then
                sf = x & "\win32\"
                If FileExists(sf & "dbbackup.exe", False, win32ModeTestFlag) AndAlso _
                    FileExists(sf & "dbstop.exe", False, win32ModeTestFlag) Then
                    SybaseWin32Dir = sf
                    Exit Sub
                End If
            End If
        Next
    End Sub


    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        Dim x As String
        Dim si, sf As String
        Dim i, x1, x2 As Integer
        Dim win32ModeTestFlag As Boolean

        SybaseWin32Dir = ""
        If nr = 0 Then
            x1 = 18
            x2 = 10
        Else
            x1 = nr
            x2 = nr
        End If
        For i = x1 To x2 Step -1
            si = USINGX.using1I("SQLANY#", i)
            x = Environ(si)
            If x Is Nothing Then x = ""

            'SQLANYWHERE12 gaat niet in Environment
            If x = "" AndAlso nr = 12 Then
                x = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
                If x = "" Then x = AppDir & "sqlany12"
            End If

            If Not x = "" Then
                If i = 10 Then
                    sf = x & "\win32\"
                Else
                    sf = x & "\Bin32\"
                End If
                If FileExists(sf & "dbbackup.exe", False, win32ModeTestFlag) AndAlso _
                    FileExists(sf & "dbstop.exe", False, win32ModeTestFlag) Then
                    SybaseWin32Dir = sf
                    SQLANY1X = i
                    Exit Sub
                End If
            End If
        Next
    End Sub

#Region "Alarm4 code"

    '' Hilfsfunktionen zur Device-Event-Array-Verwaltung

    Private Sub DeleteCheckAlarmEventAtom()
        Dim s As String
        Dim hatom As Short

        s = "CHECK_ALARM5_EVENT" & vbNullChar
        hatom = CONSTS.GlobalFindAtom(s)
        If hatom <> 0 Then
            hatom = CONSTS.GlobalDeleteAtom(hatom)
        End If
    End Sub

    Public Function MainInit() As Boolean
        Dim hwnd As Integer
        Dim CommandLine, lgfilename, msg, k, s As String
        Dim LngCodeCtrl As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(2)
        Dim hAtom As Short
        Dim rC2 As Boolean
        Dim hres As Integer
        Dim sw As Integer   'ShowWindow

        CommandLine = " " & UCase(Command()) & " "
        If CommandLine = " TESTDEBUG_V5 " Then
            DO_DEBUGMODE = True
            s = "TZPEX74865" & vbNullChar
            hres = CONSTS.GlobalAddAtom(s)     'Nur Für Debug / Alarm2 reicht
            ChDir(My.Application.Info.DirectoryPath)    'Für Debuging aus lg-Verzechnis
            ChDir("..\..\..") '                            gehts zuAppDir
            AppDir = CurDir()
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If

        AppTitle = "ELSALARM"
        If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir) 'switch the drive as so
        ChDir(AppDir)
        AddBS(AppDir)
        If Right$(CommandLine, 2) = "\ " Then
            ELS5_IniFile = Trim(CommandLine) & "els5.ini"
        Else
            ELS5_IniFile = AppDir & "els5.ini"
        End If
        LngCodeCtrl.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
        Select Case LngCodeCtrl.Value
            Case "UK" : xLG_PG = LG_UK
            Case "NL" : xLG_PG = LG_NL
            Case "FR" : xLG_PG = LG_FR
            Case "SP" : xLG_PG = LG_SP
            Case "IT" : xLG_PG = LG_IT
            Case Else
                LngCodeCtrl.Value = "GR"
                xLG_PG = LG_GR
                LGGR = True
        End Select
        lgfilename = AppDir & "els5-alarm.lg"
        If FileExists(lgfilename, False, rC2) = False Then
            Select Case LngCodeCtrl.Value
                Case "GR"
                    msg = USINGX.using1S("Textfile: # nicht gefunden !", lgfilename)
                Case Else
                    msg = USINGX.using1S("Language file: # not found !", lgfilename)
            End Select
            MsgBox(msg, MsgBoxStyle.Critical, AppTitle)
            Return False
        End If

        If Not LOAD_LG.LoadTextFile(lgfilename, LngCodeCtrl.Value, MAX_SZ) Then Return False

        If Not FileExists(ELS5_IniFile, True, rC2) Then
            Return False
        End If

        k = "ELS5 " & (lg(52)) & " - "
        If InStr(1, CommandLine, " /NOCHECK ", CompareMethod.Binary) = 0 Then
            rC2 = FindWindowByEnum(k, hwnd)
            If rC2 Then   'Window exist
                If CONSTS.IsIconic(hwnd) <> 0 Then
                    sw = CONSTS.ShowWindow(hwnd, 9)   'SW_RESTORE
                Else
                    sw = CONSTS.ShowWindow(hwnd, 5)   'SW_SHOW
                End If
                If sw <> 0 Then
                    CONSTS.SetForegroundWindow(hwnd)
                End If
                Return False
            End If
        End If

        AppTitle = "ELS5 " & lg(52)

        Alarm_IniFile = AppDir & "els5-alarm.ini"
        Alarm_IniFound = FileExists(Alarm_IniFile, False, rC2)

        Initialize_SendDevice()

        LogAlarmData = (SearchIniString(ELS5_IniFile, "Settings", "LogAlarmData", "@") <> "0")    '// Default enabled
        PassControlOk = (SearchIniString(ELS5_IniFile, "Settings", "EnablePassControl", "@") = "1")   '// Default disabled

        'Check if a second instance of this program is running:
        k = "TZPEX74865" & vbNullChar
        'And also do the detection if another copy of the program was started with different
        'working directory
        hres = InStr(1, CommandLine, " /ATOM:", CompareMethod.Text)
        If hres > 0 Then
            s = Mid(CommandLine, hres + 7, 10)
            If s & vbNullChar <> k Then hres = 0
        End If
        If hres = 0 Then
            hAtom = CONSTS.GlobalFindAtom(k)
            If hAtom = 0 Then
                s = USINGX.using1S(lg(58), AppTitle)
                MsgBox1(s, MsgBoxStyle.Critical, "")
                Return (False)
            End If
        End If
        hAtom = CONSTS.GlobalDeleteAtom(hAtom)

        xEventGroupDesc(0) = lg(53)
        xEventGroupDesc(1) = lg(54)
        xEventGroupDesc(2) = lg(55)
        xEventGroupDesc(3) = lg(56)
        xEventGroupDesc(4) = lg(57)

        If Not Start_els5db() Then
            MainInit = False
            Exit Function
        End If

        DeleteCheckAlarmEventAtom()

        If ConnectAsQuadalin() Then     '// Open an new Connection to DB

            If Check_Online2() Then
                MainInit = True
            Else
                DisconnectQuadalin()
                Stop_els5db()
                MainInit = False
            End If

        Else
            Stop_els5db()
            MainInit = False
        End If


    End Function

    Public Function WriteIniString(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String) As Boolean
        'ESC ini-String


        '// Dont't write the same content twice
        If SearchIniString(Inifile, section, KeyString, "") = WriteString Then
            WriteIniString = True
        Else
            WriteIniString = WriteIniString2(Inifile, section, KeyString, WriteString)
        End If
    End Function


    Public Function WriteIniString2(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String) As Boolean
        'ESC ini-String
        Dim s, qi1, qi2, ini As String

        qi1 = section & Chr(0)
        qi2 = KeyString & Chr(0)
        s = WriteString & Chr(0)
        ini = Inifile & Chr(0)

        WriteIniString2 = (CONSTS.WritePrivateProfileString(qi1, qi2, s, ini) <> 0)
    End Function

    Public Sub WriteDebugFile(ByVal xText As String)
        Dim textfil, datstr, hdate, htime As String
        Dim l As Integer

        textfil = AppDir & "elsalarm.err"
        datstr = DateString
        hdate = Mid(datstr, 4, 2) & "." & Mid(datstr, 1, 2) & "." & Mid(datstr, 7, 4)
        htime = Mid(TimeString, 1, 5)
        On Error Resume Next
        l = FreeFile()
        FileOpen(l, textfil, OpenMode.Append)
        PrintLine(l, StringS("-", 15) & " " & hdate & " " & htime & " " & StringS("-", 15))
        PrintLine(l, xText)
        PrintLine(l, StringS("-", 48))
        FileClose(l)
    End Sub

    Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        WriteDebugFile(xText)
        If xCaption = "" Then
            MsgBoxDbg = MsgBox1(xText, xType)
        Else
            MsgBoxDbg = MsgBox1(xText, xType, xCaption)
        End If
    End Function

    Public Function MsgBox1(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult   'As MSGBOX_INFO
        Application.DoEvents()              'Wichtig !
        Beep()
        Application.DoEvents()              'Wichtig !

        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle

        Dim F = New msgbox1F()
        F.ShowDialog()
        pause(100)
        F.Dispose()

        MsgBox1 = MsgInfo.mbRes
    End Function

    Public Function MsgBox2(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult   'As MSGBOX_INFO
        Application.DoEvents()              'Wichtig !

        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle

        Dim F = New msgbox2F()
        F.ShowDialog()
        pause(100)
        F.Dispose()

        MsgBox2 = MsgInfo.mbRes
    End Function

    Public Function MsgBox3(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult   'As MSGBOX_INFO
        Application.DoEvents()              'Wichtig !

        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle

        Dim F = New msgbox3F()
        F.ShowDialog()
        pause(100)
        F.Dispose()

        MsgBox3 = MsgInfo.mbRes
    End Function

    Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String     'for quick Announce == Alarm on this station (same id cod as Announce_Office())
        Dim i As Integer
        Dim c As String
        Dim l As Integer
        Dim Str As String

        l = Len(s)
        If l = 0 Then RotateStringLeft = "" : Exit Function
        If cnt = 0 Or l = 1 Then RotateStringLeft = s : Exit Function

        Str = s
        For i = 1 To cnt
            c = Mid$(Str, 1, 1)
            Str = Mid$(Str, 2) & c
        Next i

        RotateStringLeft = Str
    End Function

    Public Function Check_Online2() As Boolean
        Dim el As String, n As Integer
        Dim tabnam, wherstr, ordbystr, Desc, msg As String
        Dim recfound, fnd, hln As Integer
        Dim MaxErr(,) As String
        Dim MoreThanExpected As Boolean
        Dim getfieldErr As Boolean

        Check_Online2 = False
        el = "Optionen,Kunden_SerienNr"
        tabnam = "quadalin.VELS_Config"
        wherstr = ""
        ordbystr = ""
        n = 1
        hln = 2
        ReDim MaxErr(n, hln)
        If ReadXRowsXFields(tabnam, el, wherstr, ordbystr, hln, n, MaxErr, 0, recfound, MoreThanExpected) = False Then
            Erase MaxErr
            Exit Function
        End If
        If recfound = 0 Then
            tabnam = "ELS_Config"
            MsgBox1(USINGX.using1S(lg(59), tabnam), MsgBoxStyle.Critical, "")
            Erase MaxErr
            Exit Function
        End If

        OPTIONEN = valI(MaxErr(1, 1))
        If (OPTIONEN And &H2) = 0 Then
            Desc = lg(60)
            msg = (USINGX.using1S(lg(61), AppTitle))
            Erase MaxErr
            MsgBox1(Desc & vbNewLine & msg, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        fnd = InStr(1, MaxErr(1, 2), "-", CompareMethod.Text)
        If fnd > 7 Then
            ANLAGEN_NR = valHexStrI(Mid$(MaxErr(1, 2), 1, fnd - 5))
        End If

        el = Read_VarConfig("I3", getfieldErr)
        If el <> "" Then
            Anlagen_Nr_ALT = ANLAGEN_NR
            ANLAGEN_NR = valI(hex0(valI(el), 8))
            If ANLAGEN_NR = Anlagen_Nr_ALT Then Anlagen_Nr_ALT = 0
        End If

        If SendDeviceAnz > 0 Then
            If Check_TcpIpOnAlarm_IniFile() = False Then SendDeviceAnz = 0
        End If

        PRO_TRSMODE_INTELLIGENT = ((OPTIONEN And &H2000) = &H2000)

        Erase MaxErr
        Check_Online2 = True

    End Function

    Public Function Get_xDeviceEventZuo() As Boolean
        Dim dnr, it As Integer

        Dim tabnam, fields, k, wherstr, ordbystr As String
        Dim abfr, s, u As String
        Dim n As Integer
        Dim MaxErr(,) As String
        Dim token() As String
        Dim recfound As Integer
        Dim MoreThanExpected As Boolean
        Dim CountError As Boolean
        Dim i, j As Integer

        xLoDevNr = 0
        xHiDevNr = 0
        ReDim xDeviceEventZuo(0, 255)
        ReDim xDeviceEventDOutZuo(0, 255)

        tabnam = "quadalin.Devices"
        fields = "DeviceNr,DX_C4"

        If DB_I8Version >= 50000 Then
            k = "where ((LineNr > 0) and DeviceTyp in (" & "'11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','71'))"
            k = k & " or DeviceTyp in ('2D','6D')"
        ElseIf DB_I8Version >= 40000 Then
            k = "where LineNr >0 and DeviceTyp in (" & "'11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F')"
        ElseIf DB_I8Version >= 30200 Then
            k = "where LineNr >0 and DeviceTyp in (" & "'11','12','13','15','16','18','32','34')"
        ElseIf DB_I8Version >= 30100 Then
            k = "where LineNr >0 and DeviceTyp in (" & "'11','12','13','15','16','18','32')"
        ElseIf DB_I8Version >= 20104 Then  ' Sämtliche Geräte mit Alarm-Erkennung
            k = "where LineNr >0 and DeviceTyp in (" & "'11','12','13','15','16','18')"
        Else
            k = "where status = 1 and DeviceTyp in (" & "'11','12','13','15','16','18')"
        End If

        wherstr = k
        ordbystr = "order by DeviceNr"
        n = Get_Count(tabnam, wherstr, 1, CountError)
        If CountError Then
            Get_xDeviceEventZuo = False
            Exit Function
        End If

        it = 2

        ReDim MaxErr(n, it)
        If Not ReadXRowsXFields(tabnam, fields, wherstr, ordbystr, it, n, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) Then
            Erase MaxErr
            Get_xDeviceEventZuo = False
            Exit Function
        End If

        If recfound > 0 Then
            xLoDevNr = valI(MaxErr(1, 1))
            xHiDevNr = valI(MaxErr(recfound, 1))
            If xHiDevNr < xLoDevNr Then xHiDevNr = xLoDevNr    'Alarm 4 ( kein LineNr )
            ReDim xDeviceEventZuo(xHiDevNr - xLoDevNr, 255)
            Dim bb As Byte
            If SendDeviceAnzMKC > 0 Then
                ReDim xDeviceEventDOutZuo(xHiDevNr - xLoDevNr, 255)
                For i = 0 To (xHiDevNr - xLoDevNr)
                    For j = 0 To 255
                        xDeviceEventDOutZuo(i, j) = 255
                    Next j
                Next i
            End If

            For i = 1 To recfound
                dnr = valI(MaxErr(i, 1))
                u = ""
                If Alarm_IniFound Then
                    s = SearchIniString(Alarm_IniFile, dnr, "DXC4", "@")
                    If s = "@" Then
                        s = MaxErr(i, 2)
                    End If
                    If SendDeviceAnzMKC > 0 Then
                        u = SearchIniString(Alarm_IniFile, dnr, "DOUT", "@")
                        If u = "@" Then
                            u = ""
                        End If
                    End If
                Else
                    s = MaxErr(i, 2)
                End If
                For j = 1 To Len(s) Step 2
                    abfr = "&H" & Mid(s, j, 2)
                    If IsNumeric(abfr) Then
                        bb = valB(abfr)
                        xDeviceEventZuo(dnr - xLoDevNr, bb) = True
                    End If
                Next j
                If SendDeviceAnzMKC > 0 Then
                    If Not u = "" Then
                        Erase token
                        token = Split(u, "-", 256)
                        For j = 0 To token.Length - 1
                            If Len(token(j)) = 4 Then
                                If IsNumeric("&H" & token(j)) Then
                                    bb = valHexStrB(Mid(token(j), 1, 2))    'Hex: CD (Ereignis)
                                    Dim b2 As Byte
                                    b2 = valHexStrB(Mid(token(j), 3, 2))    'Hex: 47 (Remote Out 0x40 + D-Out-Zuo 7)
                                    If (b2 And 63) < D_OUT_cnt Then         '6 Outputs auch bei MKC5/8
                                        xDeviceEventDOutZuo(dnr - xLoDevNr, bb) = b2
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                If Alarm_IniFound = False Then 'Alarm 4
                    WriteIniString(Alarm_IniFile, dnr, "DXC4", s)
                    WriteIniString(Alarm_IniFile, dnr, "DOUT", u)
                End If
            Next i
        End If

        Erase MaxErr
        Lfd_Nr = 0
        Get_xDeviceEventZuo = True
    End Function

    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String       'u1.10
        Dim small, tmp As String
        Dim x As Integer

        tmp = Space(512)
        x = CONSTS.FormatMessage(&H1000, 0, ErrCode, 0, tmp, Len(tmp), 0)    'FORMAT_MESSAGE_FROM_SYSTEM
        small = Left(tmp, x)
        If Right(small, 2) = vbNewLine Then
            tmp = Left(small, x - 2)
        Else
            tmp = small
        End If
        small = lg(46) & ": " & CStr(ErrCode)
        Get_ApiErrMsg = Format2(small, tmp)
    End Function

    Function Get_ComputerName() As String
        Dim ls As Integer
        Dim reserved As String
        Const MM = 256

        reserved = New String(Chr(0), MM)
        ls = MM
        CONSTS.GetComputerName(reserved, ls)

        Get_ComputerName = LCase(DATABASE.Remove0(reserved))
    End Function

    Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a < b) Then
            MinI = a
        Else
            MinI = b
        End If
    End Function

    Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a > b) Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

#End Region

#Region "Announce code"


    Public Function fmStrL(ByVal s As String, ByVal w As Integer) As String
        Dim s1 As String
        Dim beg As Integer

        beg = Len(s)
        If beg = w Then fmStrL = s : Exit Function
        If beg > w Then
            Select Case w
                Case 0 : fmStrL = "" : Exit Function
                Case 1 : fmStrL = Mid(s, 1, 1) : Exit Function
                Case 2 : fmStrL = Mid(s, 1, 1) & "." : Exit Function
                Case 3 : fmStrL = Mid(s, 1, 2) & "." : Exit Function
                Case 4 : fmStrL = Mid(s, 1, 2) & ".." : Exit Function
                Case Else : fmStrL = Mid(s, 1, w - 3) & "..." : Exit Function
            End Select
        End If
        s1 = Space(w)
        fmStrL = Left(s + s1, w)
    End Function

    Public Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim w, s As String

        If LeserNr = "" Then
            w = "[" & lg(21) & ": " & CStr(DeviceNr) & "]"  ' use DeviceNr
        Else
            w = "[" & leser & ": " & LeserNr & "]"
        End If

        If DeviceDesc = "" Then
            s = w
        ElseIf w = "" Then
            s = DeviceDesc
        Else
            s = DeviceDesc & " " & w
        End If
        LeserName = s
    End Function

    Public Function lesername20(ByVal DeviceNr As Integer, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim s As String

        s = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
        lesername20 = LeserName(DeviceNr, LeserNr, s, DeviceTyp)
    End Function

    Function Get_LeserName20(ByVal DeviceNr As Integer) As String
        Dim MaxErr(,) As String
        Dim fields, tabnam, wherstr, ordbystr As String
        Dim recfound, s As Integer
        Dim MoreThanExpected As Boolean

        s = 3
        recfound = 1
        ReDim MaxErr(recfound, s)
        tabnam = "quadalin.Devices"
        fields = "LeserNr,Beschreibung,DeviceTyp"

        wherstr = "where DeviceNr=" & CStr(DeviceNr)
        ordbystr = ""
        If ReadXRowsXFields(tabnam, fields, wherstr, ordbystr, s, recfound, MaxErr, IGNORE_ROWNOTFOUND, recfound, MoreThanExpected) = False Or recfound = 0 Then
            Get_LeserName20 = CStr(DeviceNr)
            Erase MaxErr
            Exit Function
        End If

        Get_LeserName20 = lesername20(DeviceNr, MaxErr(1, 1), MaxErr(1, 2), MaxErr(1, 3))
        Erase MaxErr
    End Function

#End Region

#Region "FormFunktionen Code"

    Public Sub CenterForm(ByVal fForm As Form)
        Dim ix, iy As Integer

        ix = (Screen.PrimaryScreen.Bounds.Width - fForm.Width) \ 2
        iy = (Screen.PrimaryScreen.Bounds.Height - fForm.Height) \ 2
        Call fForm.SetBounds(ix, iy, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)

    End Sub

    Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
        CTwipsX = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(PixelsX)
    End Function

    Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
        CTwipsY = Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsY(PixelsY)
    End Function

    Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
        CPixelsX = Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsX(TwipsX)
    End Function

    Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
        CPixelsY = Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsY(TwipsY)
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New String(c, count)
    End Function

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New String(CChar(c), count)
    End Function

    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
    End Function

    Public Sub SaveListViewSettings(ByVal f As Form, ByVal lv As ListView)
        Dim s As String
        Dim ss As String
        Dim i As Integer

        If lv Is Nothing Then Exit Sub
        If f.WindowState <> FormWindowState.Normal Then Exit Sub
        s = f.Name & "_" & lv.Name & "_ColWidthP_"

        For i = 0 To lv.Columns.Count - 1
            ss = s & str0(i, 2)
            SaveSetting(AppTitle, "Settings", ss, CStr(lv.Columns.Item(i).Width))
        Next
    End Sub

    Public Sub LoadListViewSettings(ByVal f As Form, ByVal lv As ListView)
        Dim s As String
        Dim ss As String
        Dim i, wint As Integer

        If lv Is Nothing Then Exit Sub

        s = f.Name & "_" & lv.Name & "_ColWidthP_"

        For i = 0 To lv.Columns.Count - 1
            ss = s & str0(i, 2)
            wint = valI(GetSetting(AppTitle, "Settings", ss, CStr(lv.Columns.Item(i).Width)))
            If wint < 20 Then wint = 20
            If wint > lv.Width Then wint = lv.Width - 20
            lv.Columns.Item(i).Width = wint
        Next
    End Sub

    Public Sub SaveFormSettings(ByVal f As Form)
        Dim s As String

        If f.WindowState <> FormWindowState.Normal Then Exit Sub
        s = f.Name & "_LeftP"
        SaveSetting(AppTitle, "Settings", s, CStr(f.Left))

        s = f.Name & "_TopP"
        SaveSetting(AppTitle, "Settings", s, CStr(f.Top))

        s = f.Name & "_WidthP"
        SaveSetting(AppTitle, "Settings", s, CStr(f.Width))

        s = f.Name & "_HeightP"
        SaveSetting(AppTitle, "Settings", s, CStr(f.Height))

    End Sub

    Public Sub LoadFormSettings(ByVal f As Form)
        Dim s As String
        Dim x, y, w, h As Integer

        With My.Computer.Screen.WorkingArea

            s = f.Name & "_HeightP"
            h = valI(GetSetting(AppTitle, "Settings", s, CStr(f.Height)))
            h = MaxI(h, 50)
            h = MinI(h, .Height - 50)

            s = f.Name & "_WidthP"
            w = valI(GetSetting(AppTitle, "Settings", s, CStr(f.Width)))
            w = MaxI(w, 50)
            w = MinI(w, .Width - 50)

            s = f.Name & "_LeftP"
            x = valI(GetSetting(AppTitle, "Settings", s, CStr(f.Left)))
            x = MaxI(x, 50)
            x = MinI(x, .Width - w - 50)

            s = f.Name & "_TopP"
            y = valI(GetSetting(AppTitle, "Settings", s, CStr(f.Top)))
            y = MaxI(y, 50)
            y = MinI(y, .Height - h - 50)

            If f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Then
                f.SetBounds(x, y, w, h)
            Else
                f.SetBounds(x, y, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
            End If

        End With

    End Sub

    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where DeviceNr=" & CStr(DeviceNr)
    End Function

    Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByRef xdata As String) As Boolean
        Dim tabnam As String
        Dim xwhere As String
        Dim dbe As Boolean

        Get_DeviceOtherData = False
        tabnam = "quadalin.Device_OtherData"
        xwhere = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & LeserIdx

        xdata = Get_Field(tabnam, xfield, xwhere, dbe)
        If dbe = False Then Get_DeviceOtherData = True
    End Function

#End Region

End Module
