Option Explicit On

Imports System.Threading

Module ALARM1
    Const SYBASE_DBENG As Integer = 8
    Const SYBASE_ASASRV_MIN As Integer = 10
    Const SYBASE_ASASRV_MAX As Integer = 18

    Public leser, karte As String
    Public xDeviceEventZuo(,) As Boolean
    Public xDeviceEventDOutZuo(,) As Byte

    Public MsgInfo As MsgInfoType
    Public LGGR As Boolean
    Public Const MAX_SZ As Integer = 78
    Public DB_SERV, DB_START, AppDir, AppTitle As String
    Public bediener, ELS5_IniFile, Alarm_IniFile As String
    Public xEventDesc(MAX_EREIGNISNR), lg(78) As String
    Public xZEBucDesc(4), xEventGroupDesc(4) As String
    Public xDeviceTypen(113) As String
    Public SybaseWin32Dir As String
    Public DB_I8Version As Integer
    Public OPTIONEN, Anlagen_Nr As Integer
    Public Lfd_Nr, xLG_PG, SQLANY1X As Integer
    Public xLoDevNr, xHiDevNr As Integer
    Public SQLCLIENT, Do_DbStop, CancelRequest, DO_DEBUGMODE As Boolean
    Public ConnectInProgress, LoginOk, LogAlarmData, PassControlOk As Boolean
    Public PRO_TRSMODE_INTELLIGENT, SetForegroundWindowIfOnOrOff As Boolean
    Public xLogNr(MAX_EREIGNISNR) As Integer
    Private WindowCaption As String
    Private Alarm_IniFound As Boolean
    Private WindowHWnd As Integer
    Private ScrMousePtr As Integer
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    Public Const LG_GR As Integer = 1
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6

    Public Property ScreenMousePointer() As Integer
        Get
            Return ScrMousePtr
        End Get
        Set(ByVal value As Integer)
            ScrMousePtr = value
            Select Case ScrMousePtr
                Case 0
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                Case 11 '#define IDC_WAIT    MAKEINTRESOURCE(32514)
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Case 13 '#define IDC_APPSTARTING 32650/*OS 2.0 */
                    System.Windows.Forms.Cursor.Current = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public Sub DoEvents(ByVal DoSleep1 As Boolean)
        If DoSleep1 Then
            Thread.Sleep(1)
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Function BufToWORD(ByVal buffer() As Byte, ByVal idx As Integer) As Integer
        BufToWORD = buffer(idx)
        BufToWORD = (BufToWORD * 256) + buffer(idx + 1)
    End Function
    Public Function BufToDWORD(ByVal buffer() As Byte, ByVal idx As Integer) As Integer
        Dim sVal As String
        sVal = hex0(buffer(idx), 2)
        sVal = sVal & hex0(buffer(idx + 1), 2)
        sVal = sVal & hex0(buffer(idx + 2), 2)
        sVal = sVal & hex0(buffer(idx + 3), 2)
        BufToDWORD = valHexStrI(sVal)
    End Function
    Public Function BufToSTRING(ByVal buffer() As Byte, ByVal idx As Integer, _
                                ByVal sLen As Integer) As String
        Dim i As Integer
        BufToSTRING = ""
        For i = idx To idx + (sLen - 1)
            BufToSTRING = BufToSTRING & Chr(buffer(i))
        Next
    End Function
    Public Function str0(ByVal v As Integer, ByVal Length As Integer) As String
        Dim sTmp As String
        sTmp = CStr(v)
        If Len(sTmp) >= Length Then
            str0 = sTmp
        Else
            str0 = Right(StringS("0", Length) & sTmp, Length)
        End If
    End Function
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim lg As Integer
        Dim lret As Integer
        Dim w_title As String
        Dim w_len, w1, wPos As Integer
        Dim wFound As Boolean
        lg = GetWindowTextLength(hwnd)
        If lg > 0 Then
            lg = lg + 1
            w_title = New String(vbNullChar, lg)
            lret = GetWindowText(hwnd, w_title, lg)
            If lret > 0 Then
                w_title = Mid(w_title, 1, lret)
                wPos = InStr(1, w_title, WindowCaption, CompareMethod.Text)
                If wPos > 0 Then
                    If ProcID = 1111 Then 'IsWindowSybase
                        w_len = Len(WindowCaption)
                        wFound = wPos = 1 And lret = w_len
                        If Not wFound Then
                            wFound = Mid(w_title, w_len + 1, 27) = " - Adaptive Server Anywhere"
                        End If
                        If Not wFound Then
                            wFound = Mid(w_title, w_len + 1, 15) = " - SQL Anywhere"
                        End If
                        If Not wFound Then
                            If wPos = 1 Then
                                w1 = InStr(w_len + 1, w_title, "SQL Anywhere", CompareMethod.Text)
                                If w1 > 0 Then
                                    wFound = True
                                End If
                            End If
                        End If
                    Else
                        wFound = (wPos = 1)
                    End If
                    If wFound Then
                        WindowHWnd = hwnd
                        Return 0
                    End If
                End If
            End If
        End If
        Return 1
    End Function
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, _
                                     Optional ByVal FindOnly As Boolean = False) As Boolean
        WindowCaption = wCaption
        WindowHWnd = 0
        Dim ProcId As Integer
        If FindOnly Then
            ProcId = 1111
        Else
            ProcId = 1234
        End If
        If EnumWindows(AddressOf EnumWindowsProc, ProcId) = 0 Then
            If WindowHWnd <> 0 Then
                hwnd = WindowHWnd
                Return True
            End If
        End If
    End Function
    Public Function CheckAlphaNum(ByVal s As String) As String
        Dim i, w As Integer
        Dim c As String
        CheckAlphaNum = ""
        For i = 1 To Len(s)
            c = Mid(s, i, 1)
            w = Asc(c)
            If w >= 48 And w <= 57 Then
                '0-9
                CheckAlphaNum = CheckAlphaNum & c
            ElseIf w >= 65 And w <= 90 Then
                'A-Z
                CheckAlphaNum = CheckAlphaNum & c
            ElseIf w >= 97 And w <= 122 Then
                'a-z
                CheckAlphaNum = CheckAlphaNum & c
            End If
        Next
    End Function
    Public Function Get_LongDate() As String
        On Error Resume Next
        Get_LongDate = Microsoft.VisualBasic.Compatibility.VB6.Format(Today, "Long Date")
        On Error GoTo 0
    End Function
    Public Function valB(ByVal v As String) As Byte
        On Error GoTo Err1
        valB = CByte(v)
Ret1:
        Exit Function
Err1:
        If v = "" Or v = "&H" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function ValI16(ByVal s As String) As Short
        On Error GoTo Err1
        ValI16 = CShort(s)
Ret1:
        Exit Function
Err1:
        If s = "" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valI16(#)", s), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function valI(ByVal v As String) As Integer
        On Error GoTo Err1
        valI = CInt(v)
Ret1:
        Exit Function
Err1:
        If v = "" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo Err1
        valHexStrB = CByte("&H" & v)
Ret1:
        Exit Function
Err1:
        If v = "" Or v = "&H" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function valHexStrI16(ByVal v As String) As Short
        Dim sna As String
        Dim i As Integer
        On Error GoTo Err1
        sna = "&H" & v
        i = CInt(sna)
        If i > 32767 Then
            i = CInt(Val(sna))
        End If
Ret1:
        On Error Resume Next
        valHexStrI16 = CShort(i)
        Exit Function
Err1:
        If v = "" Or v = "&H" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrI16(#)", v), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function valHexStrI(ByVal v As String) As Integer
        Dim sna As String
        Dim lo As Long
        On Error GoTo Err1
        sna = "&H" & v
        lo = CLng(sna)
        If lo > 2147483647 Then
            lo = CLng(Val(sna))
        End If
Ret1:
        On Error Resume Next
        valHexStrI = CInt(lo)
        Exit Function
Err1:
        If v = "" Or v = "&H" Then Resume Ret1
        If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        Resume Ret1
    End Function
    Public Function AddHk(ByVal s As String) As String
        Dim d As String
        If s = "" Then
            AddHk = "''"
        Else
            If Left(s, 1) <> "'" Then d = "'" & s Else d = s
            If Right(s, 1) <> "'" Then d = d & "'"
            AddHk = d
        End If
    End Function
    Public Function AddChr34(ByVal s As String) As String
        Dim t As String
        If s = "" Then
            AddChr34 = "" & Chr(34) & Chr(34)
        Else
            t = Replace(s, Chr(34), "")
            AddChr34 = Chr(34) & t & Chr(34)
        End If
    End Function
    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim s2 As String
        s2 = CheckSql(s1)
        If s2 = "" Then
            EncloseOrNull = "null"
        Else
            EncloseOrNull = AddHk(s2)
        End If
    End Function
    Public Function DateTimeDbToGr(ByVal d As String) As String
        Dim sGr As String
        If Len(d) < 19 Then
            ' Format must be yyyy-mm-dd hh:mm:ss:ffff
            DateTimeDbToGr = d
            Exit Function
        End If
        sGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
        DateTimeDbToGr = sGr
    End Function
    Public Sub xSetFocus(ByVal ctrl As System.Windows.Forms.Control)
        On Error GoTo Err1
        ctrl.Focus()
Ret1:
        Exit Sub
Err1:
        Resume Ret1
    End Sub
    Public Sub SetSelText(ByVal t As System.Windows.Forms.TextBox)
        Dim l As Integer
        l = Len(t.Text)
        If l <> t.SelectionLength Then
            t.SelectionStart = 0
            t.SelectionLength = l
        End If
    End Sub
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = s1 & " (" & s2 & ")"
        End If
    End Function

    Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, _
                               ByRef IsLocked As Boolean) As Boolean
        Dim filenr As Integer
        Dim filenrs(0) As Integer
        Dim s1 As String
        Dim errnr As Integer
        IsLocked = False
        If Trim(filename) = "" Then
            Exit Function
        End If
        filenr = FreeFile()
        On Error GoTo File_Error
        FileOpen(filenr, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        filenrs(0) = filenr
        FileClose(filenrs)
        FileExists = True
Ret_Flag:
        Exit Function

File_Error:
        errnr = Err.Number
        Select Case errnr
            Case 53 : If DisplayErrMsg Then MsgBox1(using1S(lg(41), filename), _
                                        MsgBoxStyle.Exclamation)
            Case 70 : IsLocked = True : FileExists = True
            Case Else
                If DisplayErrMsg Then
                    s1 = Format2(CStr(Err.Number), Err.Description)
                    MsgBox1(using2S(lg(42), s1, filename), MsgBoxStyle.Exclamation)
                End If
        End Select
        Resume Ret_Flag
    End Function
    Public Function Extract_Pathname(ByVal f As String) As String
        Dim i As Integer
        For i = Len(f) To 1 Step -1
            If Mid(f, i, 1) = "\" Then
                If i > 1 Then
                    Extract_Pathname = Mid(f, 1, i - 1)
                Else
                    Extract_Pathname = ""
                End If
                Exit Function
            End If
        Next
        Extract_Pathname = ""
    End Function
    Public Sub pause(ByVal msec As Integer)
        'Wartet (1 msec nicht genau, aber kurz !), ohne die Applikation
        'anzuhalten ..
        Dim pStart As Integer = CInt(Microsoft.VisualBasic.Timer * 100), t As Integer = pStart
        PauseTimer(msec, 1)
        While t >= pStart And t - pStart <= msec \ 10
            System.Windows.Forms.Application.DoEvents()
            t = CInt(Microsoft.VisualBasic.Timer * 100)
        End While
    End Sub
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim Actual As Integer 'Hundredths of a second.
        Static wStart1 As Integer
        Static Slice As Integer

        Select Case mode
            Case TIMER_START
                wStart1 = CInt(Microsoft.VisualBasic.Timer * 100)
                Slice = msec \ 10
            Case TIMER_DONE
                Actual = CInt(Microsoft.VisualBasic.Timer * 100)
                If (wStart1 > Actual) Or (Actual - wStart1 > Slice) Then
                    Slice = 0
                    Return True
                End If
        End Select
        Return False
    End Function
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function
    Public Function Stoppuhr(ByVal aktion As Integer) As Integer
        Dim a, e, lng As Integer 'sec
        Static w As Integer
        If aktion = TIMER_START Then
            w = CInt(Microsoft.VisualBasic.Timer * 100)
        Else
            e = CInt(Microsoft.VisualBasic.Timer * 100)
            a = e - w
            lng = a * 10
            Stoppuhr = lng
        End If
    End Function
    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim Actual As Integer 'Hundredths of a second.
        Static wStart2 As Integer
        Static Slice As Integer

        Select Case mode
            Case TIMER_START
                wStart2 = CInt(Microsoft.VisualBasic.Timer * 100)
                Slice = msec \ 10
            Case TIMER_DONE
                Actual = CInt(Microsoft.VisualBasic.Timer * 100)
                If (wStart2 > Actual) Or (Actual - wStart2 > Slice) Then
                    Slice = 0
                    Return True
                End If
        End Select
        Return False
    End Function
    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim Actual As Integer 'Hundredths of a second.
        Static wStart3 As Integer
        Static Slice As Integer

        Select Case mode
            Case TIMER_START
                wStart3 = CInt(Microsoft.VisualBasic.Timer * 100)
                Slice = msec \ 10
            Case TIMER_DONE
                Actual = CInt(Microsoft.VisualBasic.Timer * 100)
                If (wStart3 > Actual) Or (Actual - wStart3 > Slice) Then
                    Slice = 0
                    Return True
                End If
        End Select
        Return False
    End Function
    Public Function xTimer3(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim Actual As Integer 'Hundredths of a second.
        Static wStart4 As Integer
        Static Slice As Integer

        Select Case mode
            Case TIMER_START
                wStart4 = CInt(Microsoft.VisualBasic.Timer * 100)
                Slice = msec \ 10
            Case TIMER_DONE
                Actual = CInt(Microsoft.VisualBasic.Timer * 100)
                If (wStart4 > Actual) Or (Actual - wStart4 > Slice) Then
                    Slice = 0
                    Return True
                End If
        End Select
        Return False
    End Function
    Private Function SelectFbServerName(ByVal FbDbName As String) As String
        Dim w, w1 As Integer
        If Not USE_FBSQL Then
        Else
            w = InStr(1, FbDbName, ":", CompareMethod.Text)
            w1 = InStr(1, FbDbName, ":\", CompareMethod.Text)
            If w < w1 Then
                If (w > 1) Then
                    Return Mid(FbDbName, 1, w - 1)
                End If
            End If
        End If
        Return ""
    End Function
    Public Function Start_els5db() As Boolean
        Dim w, w1, wCount As Integer
        Dim xWindowState_Start As Integer
        Dim w1Found As Boolean
        Dim wDBSRV, wDBENG, wRTDSK As Boolean
        Dim wEngGefunden, wSrvGefunden As Boolean
        Dim wStartCommand As String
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
            MsgBox1(using1S(lg(43), ELS5_IniFile) & vbCrLf & _
                    using2S(lg(44), "SQLservername", "Settings"), MsgBoxStyle.Exclamation)
            Return False
        End If
        ' DB-Parameter using1S
        wStartCommand = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
        If wStartCommand = "" Then
            MsgBox1(using1S(lg(43), ELS5_IniFile) & vbCrLf & _
                    using2S(lg(44), "SQLstart", DB_SERV), MsgBoxStyle.Exclamation)
            Return False
        End If
        DB_START = DB_SERV & ":" & "els5"
        USE_ODBC = (InStr(1, wStartCommand, "$(ODBC)", CompareMethod.Text) > 0)
        If USE_ODBC Then
            wStartCommand = Replace(wStartCommand, "$(ODBC)", "", 1, 1, CompareMethod.Text)
            wStartCommand = Trim(wStartCommand)
            USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                SQLSERVER = (InStr(1, wStartCommand, "$(SERVER)", CompareMethod.Text) = 1)
                If SQLSERVER Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If
                If USE_FBSQL Then
                    w = InStr(1, wStartCommand, "$(DBNAME)", CompareMethod.Text)
                    If w > 0 Then
                        FB_DBNAME = Trim(Mid(wStartCommand, w + 9))
                        If (SQLSERVER) Then
                            wStartCommand = SelectFbServerName(FB_DBNAME)
                            If (wStartCommand <> "") Then
                                If (StrUnEqual(wStartCommand, "LocalHost")) Then
                                    'DB Server runs on a different computer
                                    SQLSERVER = False
                                    SQLCLIENT = True
                                End If
                            End If
                        End If
                    End If
                End If
                Return True
            End If
            Check_SqlAny1xWin32Dir(0)
            If SybaseWin32Dir = "" Then Check_Sybase89Win32Dir(0)
            SQLCLIENT = (InStr(1, wStartCommand, "$(CLIENT)", CompareMethod.Text) > 0)
            If SQLCLIENT Then
                Return True
            End If
        End If
        Dim wargs() As String
        Dim Command_Name, new_Command As String
        wargs = Split(wStartCommand, " ", -1, CompareMethod.Text)
        If UBound(wargs) = -1 Then
            Return True
        End If
        Command_Name = LCase(wargs(0))
        new_Command = Replace(wStartCommand, "$(SQLservername)", DB_SERV, 1, 1, _
                                  CompareMethod.Text)
        If new_Command <> "" Then
            wStartCommand = new_Command
        End If
        SQLCLIENT = InStr(1, LCase(wStartCommand), "dbclient", CompareMethod.Text) > 0
        If Not SQLCLIENT Then
            SQLCLIENT = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1")
            If Not SQLCLIENT Then  'Keine Registry-Eintraege oder Service .. Win32Dir suchen
                wDBSRV = InStr(1, Command_Name, "dbsrv50", CompareMethod.Text) > 0
                wDBENG = InStr(1, Command_Name, "dbeng50", CompareMethod.Text) > 0
                wRTDSK = InStr(1, Command_Name, "rtdsk50", CompareMethod.Text) > 0
                If Not wDBSRV And Not wDBENG And Not wRTDSK Then
                    Dim wSrvName, wEngName As String
                    For w = SYBASE_ASASRV_MAX To SYBASE_DBENG Step -1
                        wEngName = using1I("dbeng#", w)
                        wSrvName = using1I("dbsrv#", w)
                        wEngGefunden = (InStr(1, Command_Name, wEngName, CompareMethod.Text) > 0)
                        wSrvGefunden = (InStr(1, Command_Name, wSrvName, CompareMethod.Text) > 0)
                        If wEngGefunden Or wSrvGefunden Then
                            If w < 10 Then
                                Check_Sybase89Win32Dir(w)
                            Else
                                Check_SqlAny1xWin32Dir(w)
                            End If
                            Exit For
                        End If
                    Next
                End If
                SQLSERVER = (wDBSRV Or wSrvGefunden)
                'ein neues Win2000 DB-Programm, das als Service mit Monitor benoetigt wird
                If Not SQLSERVER Then
                    SQLSERVER = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1")
                End If
            End If
        End If
        If Not FindWindowByEnum(DB_SERV, w, True) Then
            If SQLSERVER Then
                'Win2000 DB-Programm als Windows-Service mit Monitor
                Dim v As Integer
                Check_ASANYservice(v)
                If ASANYServiceFound Then
                    Return True
                End If
            End If
            If wStartCommand <> "" Then
                Dim ConsoleWinStyle As Integer
                ' On Windows95, these commands Error (with OptComm-Services)
                ' when one el5-Client is already running : Overflow ...
                ' This Freeze can be avoided in Win95, when these two commands are
                ' executed at each startup.
                On Error GoTo Err1
                ConsoleWinStyle = 6
                Shell(wStartCommand, ConsoleWinStyle)
                On Error GoTo 0

                xTimer1(20000, TIMER_START)
                Do
                    DoWait(200)
                    System.Windows.Forms.Application.DoEvents()
                    If FindWindowByEnum(DB_SERV, w, True) Then
                        pause(100)
                        Exit Do
                    Else
                        If xWindowState_Start <> 2 Then
                            'can be that dbsrv also launches dbeng (also for diplay name,
                            'but dbsrv window deleted, removed from taskbar : Always hidden)
                            Dim wWin_Name As String
                            wWin_Name = ""
                            If SQLCLIENT Then
                                wWin_Name = "Client"
                            ElseIf wEngGefunden Or wSrvGefunden Then
                                If SQLANY1X >= 10 Then
                                    wWin_Name = "SQL Anywhere"
                                Else
                                    wWin_Name = "Sybase Adaptive Server Anywhere"
                                End If
                            Else
                                If Not SQLSERVER Then
                                    'process dbsrv50<$(PROCID)>.exe -n <service_name>
                                    '-i should free the main window.
                                    wWin_Name = "Sybase SQL Anywhere"
                                End If
                            End If
                            If wWin_Name <> "" Then
                                If FindWindowByEnum(wWin_Name, w, True) Then
                                    xWindowState_Start = 1
                                    If Not w1Found Then
                                        'Fenster "Starten" Anzeigen (State2 = HIDE )
                                        If SQLCLIENT Then
                                            wWin_Name = "Startup error"
                                            w1Found = FindWindowByEnum(wWin_Name, w, True)
                                        Else
                                            wWin_Name = "Error"
                                            w1Found = FindWindowByEnum(wWin_Name, w, True)
                                            If Not w1Found Then
                                                wWin_Name = "Fehler" ' 23.10.02
                                                w1Found = FindWindowByEnum(wWin_Name, w, True)
                                            End If
                                        End If
                                    End If
                                ElseIf xWindowState_Start = 1 Then
                                    'Fenster "Starten" schliessen (State3 = CLOSE)
                                    xWindowState_Start = 2
                                    If w1Found Then
                                        xTimer1(1000, TIMER_START)
                                    Else
                                        xTimer1(5000, TIMER_START)
                                    End If
                                End If
                            End If
                        End If
                        If xWindowState_Start <> 1 Then
                            'DB_SERV can't be started
                            If xTimer1(0, TIMER_DONE) Then
                                MsgBoxDbg(using1S(lg(45), DB_SERV), MsgBoxStyle.Critical)
                                Exit Function
                            End If
                        End If
                    End If
                Loop
                If SQLSERVER Then
                    If wDBSRV Then
                        pause(10000)
                    Else
                        pause(5000)
                    End If
                Else
                    Do_DbStop = True
                End If
            End If
        Else
            If wStartCommand <> "" Then
                Do_DbStop = SQLCLIENT   'skc_dbstart does dbstart, if el5db in use fails
                If Not Do_DbStop Then
                    Do_DbStop = (InStr(1, LCase(wStartCommand), "rtdsk50", CompareMethod.Text) > 0)
                End If
            End If
        End If
        Return True
        ' 8/25/00 15:06:11 try to Debug Win95-Freeze at startup.
Exit3:
        Exit Function
Err1:
        MsgBox1(wStartCommand & vbCrLf & vbCrLf & _
                lg(46) & ": " & Err.Number & vbCrLf & _
                Err.Description, MsgBoxStyle.Exclamation)
        Resume Exit3
    End Function
    Public Sub Stop_els5db()
        Dim w As Integer
        Dim wStop_Cmd As String
        If Not Do_DbStop Then Exit Sub
        On Error GoTo Err4
        pause(100)
        If Not FindWindowByEnum(DB_SERV, w, True) Then Exit Sub
        wStop_Cmd = SybaseWin32Dir & "dbstop.exe -x " & DB_SERV

        Shell(wStop_Cmd, 6)

        xTimer1(1000, TIMER_START)
        Do
            pause(100)
            If Not FindWindowByEnum(DB_SERV, w, True) Then
                Exit Do
            Else
                If xTimer1(0, TIMER_DONE) Then Exit Do
            End If
        Loop
Exit4:
        Exit Sub
Err4:
        Resume Exit4
    End Sub
    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, _
                                     ByVal xwhere As String, ByVal xorder As String, _
                                     ByVal maxcol As Integer, ByVal maxrec As Integer, _
                                     ByRef dest(,) As String, ByVal IgnoreRet As Integer, _
                                     ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
        Dim x1 As String
        Dim recnr, rcol As Integer
        Dim ok As Boolean
        Static IsReadingD As Boolean
        Dim row() As String
        Dim xh As Integer
        recfound = 0
        moredata = False
        If IsReadingD Then
            MsgBox1("<Can't execute read(X)>" & vbCrLf & "<last reading from database still in progress>", _
                    MsgBoxStyle.Exclamation)
            Exit Function
        End If
        IsReadingD = True
        x1 = "prepare S1 from select " & xfield
        If xtable <> "" Then x1 = x1 & " from " & xtable
        If xwhere <> "" Then x1 = x1 & " " & xwhere
        If xorder <> "" Then x1 = x1 & " " & xorder
        If Not SendWsqlExec(x1, xh, 1, ok, "") Then GoTo Ende
        If Not SendWsqlExec("DECLARE C1 CURSOR FOR S1", xh, 0, ok, "") Then GoTo Ende
        If IgnoreRet = -141 Then
            If Not SendWsqlExec("OPEN C1", xh, IgnoreRet, ok, "") Then GoTo Ende
            If Not ok Then GoTo Noresult
            ReadXRowsXFields = True
            GoTo Ende
        Else
            If Not SendWsqlExec("OPEN C1", xh, 0, ok, x1) Then GoTo Ende
        End If
Noresult:
        ReDim row(maxcol)
        Do
            recnr = recnr + 1
            If recnr > maxrec Then
                recnr = recnr - 1 : Exit Do
            End If
            If Not FetchSqlDb(256, maxcol, row, 1, IgnoreRet, ok) Then
                recnr = recnr - 1 : Exit Do
            End If
            If recnr > maxrec Then
                recnr = recnr - 1 : moredata = True : Exit Do
            End If
            For rcol = 1 To maxcol
                dest(recnr, rcol) = row(rcol)
            Next
        Loop
        SendWsqlExec("CLOSE C1", xh, 0, ok, "")
        SendWsqlExec("DROP STATEMENT S1", xh, 0, ok, "")
        recfound = recnr
        ReadXRowsXFields = True
Ende:
        IsReadingD = False
    End Function
    Public Function Read_EventDesc() As Boolean
        Dim found As Boolean
        Dim i As Integer
        Dim recnr, recfound, LogNr, maxrec As Integer
        Dim MID_Field, MID_DESC As String
        Dim dest(,) As String
        Dim ErrSchl As Integer
        Dim wWhere, ord, fields As String
        Dim ok, moredata As Boolean
        Dim xTable As String = "quadalin.Ereignis_Nummern"
        maxrec = Get_Count(xTable, "", 0, ok)
        If ok Then Exit Function
        If maxrec = 0 Then
            MsgBox1(lg(47), MsgBoxStyle.Critical)
            GoTo Exit2
        End If
        fields = using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_PG)
        wWhere = ""
        ord = ""
        ErrSchl = -143
        ReDim dest(maxrec, 3)
retry:
        If Not ReadXRowsXFields(xTable, fields, wWhere, ord, 3, maxrec, dest, _
                                ErrSchl, recfound, moredata) Then
            dest = Nothing
            GoTo Exit2
        End If
        If ErrSchl = -143 And found Then
            fields = "EreignisNr,Beschreibung,EreignisLogNr"
            ErrSchl = 0
            GoTo retry
        End If
        Array.Clear(xEventDesc, 0, xEventDesc.Length)
        MID_DESC = CheckSql(lg(48))
        For i = 0 To MAX_EREIGNISNR : xLogNr(i) = -1 : Next
        For recnr = 1 To recfound
            LogNr = ValI16(dest(recnr, 1))

            Select Case LogNr
                Case 0 To MAX_EREIGNISNR
                    MID_Field = "$(MID)"
                    ord = dest(recnr, 2)
                    If InStr(1, dest(recnr, 2), MID_Field, CompareMethod.Text) > 0 Then
                        ord = Replace(dest(recnr, 2), MID_Field, MID_DESC, 1, 1, CompareMethod.Text)
                    End If
                    If LogNr = 257 Or LogNr = 258 Then
                        LogNr = LogNr - 4
                    End If
                    xEventDesc(LogNr) = ord
                    xLogNr(LogNr) = ValI16(dest(recnr, 3))
                Case Else
                    MsgBox1(using2S(lg(49), CStr(LogNr), dest(recnr, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next
        dest = Nothing
        Read_EventDesc = True
Exit2:
    End Function
    Public Function Read_ZEBucDesc() As Boolean
        Dim ok As Boolean
        Dim recnr, w, maxrec As Integer
        Dim found As Boolean
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim dest(,) As String
        Dim fields, SearchOrder As String

        Dim xTable As String = "quadalin.ZE_Buchungen"
        maxrec = Get_Count(xTable, "", 0, ok)
        If ok Then Exit Function
        If maxrec = 0 Then
            MsgBox1(lg(50), MsgBoxStyle.Critical)
            GoTo Exit2
        End If
        fields = "ZE_Buchung,Beschreibung"
        SearchOrder = ""

        ReDim dest(maxrec, 2)

        If Not ReadXRowsXFields(xTable, fields, SearchOrder, "", 2, maxrec, dest, _
                                100, recfound, moredata) Then
            dest = Nothing
            GoTo Exit2
        End If
        Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)

        For recnr = 1 To recfound
            w = ValI16(dest(recnr, 1))
            Select Case w
                Case 0, 1, 2, 3, 4
                    xZEBucDesc(w) = dest(recnr, 2)
                Case Else
                    MsgBox1(using2S(lg(51), CStr(w), dest(recnr, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next
        dest = Nothing
        Read_ZEBucDesc = True
Exit2:
    End Function

    Public Function Read_XDevTypes() As Boolean
        Dim ok As Boolean
        Dim recnr, w, maxrec As Integer
        Dim found As Boolean
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim dest(,) As String
        Dim fields, SearchOrder As String

        Dim xTable As String = "quadalin.VDevices"
        maxrec = Get_Count(xTable, "", 0, ok)
        If ok Then Exit Function
        If maxrec = 0 Then
            Read_XDevTypes = True
            GoTo Exit2
        End If
        fields = "distinct DeviceTyp,DT_Beschreibung"
        SearchOrder = ""

        ReDim dest(maxrec, 2)

        If Not ReadXRowsXFields(xTable, fields, SearchOrder, "", 2, maxrec, dest, _
                                100, recfound, moredata) Then
            dest = Nothing
            GoTo Exit2
        End If
        Array.Clear(xDeviceTypen, 0, xDeviceTypen.Length)

        For recnr = 1 To recfound
            w = valHexStrI(dest(recnr, 1))
            If w >= LBound(xDeviceTypen) And w <= UBound(xDeviceTypen) Then
                xDeviceTypen(w) = dest(recnr, 2)
            End If
        Next
        dest = Nothing
        Read_XDevTypes = True
Exit2:
    End Function
    Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
        Return Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
    End Function
    Public Function Get_Device_Mandant(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Short
        Dim xTable, xField, xWhere, s0 As String
        xTable = "quadalin.Devices"
        xField = "MandantNr"
        xWhere = "where DeviceNr=" & CStr(DeviceNr)
        s0 = Get_Field(xTable, xField, xWhere, DbError)
        Get_Device_Mandant = ValI16(s0)
    End Function

    Public Function SelectNow(ByRef DbError As Boolean) As String
        Dim s1 As String
        If USE_MSSQL Then
            s1 = Get_Field("", "current_timestamp", "", DbError)
        ElseIf USE_FBSQL Then
            s1 = Get_Field("rdb$database", "current_timestamp", "", DbError)
        Else
            s1 = Get_Field("DUMMY", "now(*)", "", DbError)
        End If
        If DbError Then
            SelectNow = ""
        Else
            SelectNow = Left(s1, 19)
        End If

    End Function
    Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Dim dest(,) As String
        Dim recfound As Integer
        Dim ok, moredata As Boolean
        Dim fields As String
        Dim maxcol, maxrec, count As Integer

        Get_CountError = False
        fields = "count(*)"
        maxcol = 1
        maxrec = 1
        ReDim dest(maxrec, maxcol)

        ok = ReadXRowsXFields(xtable, fields, xwhere, "", maxcol, maxrec, dest, 100, _
                                recfound, moredata)
        If Not ok Then
            dest = Nothing
            Get_CountError = True
            Return DefaultValue
        End If
        count = valI(dest(1, 1))
        If count = 0 Then
            Get_Count = DefaultValue
        Else
            Get_Count = count
        End If
        dest = Nothing
    End Function
    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Dim dest(,) As String
        Dim recfound As Integer
        Dim ok, moredata As Boolean
        Dim maxcol, maxrec As Integer

        Get_ResultError = False
        maxcol = 1
        maxrec = 1
        ReDim dest(maxrec, maxcol)

        ok = ReadXRowsXFields(xtable, xfield, xwhere, "", maxcol, maxrec, dest, 100, _
                                recfound, moredata)

        If Not ok Then
            dest = Nothing
            Get_ResultError = True
            Return 0
        End If
        Get_Result = valI(dest(1, 1))
        dest = Nothing
    End Function
    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
        Dim dest(,) As String
        Dim recfound As Integer
        Dim ok, moredata As Boolean
        Dim fields As String
        Dim maxcol, maxrec As Integer

        Get_FieldError = False
        fields = xfield
        maxcol = 1
        maxrec = 1
        ReDim dest(maxrec, maxcol)

        ok = ReadXRowsXFields(xtable, fields, xwhere, "", maxcol, maxrec, dest, _
                                100, _
                                recfound, moredata)
        If Not ok Then
            dest = Nothing
            Get_FieldError = True
            Return ""
        End If
        Get_Field = dest(1, 1)
        dest = Nothing
    End Function

    Public Sub AddBS(ByRef f As String)
        If f = "" Then
            Exit Sub
        End If
        If Right(f, 1) <> "\" Then
            f = f & "\"
        End If
    End Sub
    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, _
                                    ByVal SearchString As String, _
                                    ByVal DefaultString As String) As String
        Const TCHAR_SIZE As Integer = 1024
        Dim section1, SearchString1, DefaultString1, Inifile1 As String
        Dim PathFound As String
        Dim PathCount, w As Integer

        section1 = section & vbNullChar
        SearchString1 = SearchString & vbNullChar
        DefaultString1 = DefaultString & vbNullChar
        PathCount = TCHAR_SIZE
        PathFound = New String(vbNullChar, PathCount)

        Inifile1 = Inifile & vbNullChar
        w = GetPrivateProfileString(section1, SearchString1, _
                               DefaultString1, PathFound, PathCount, Inifile1)
        SearchIniString = Mid(PathFound, 1, w)
    End Function
    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
        SybaseWin32Dir = ""
        Dim [from], up, i As Integer
        Dim iVar, lw32 As String
        If nr = 0 Then
            [from] = 8
            up = 9
        Else
            [from] = nr
            up = nr
        End If
        For i = [from] To up
            'Sybase 83 instance Check
            iVar = using1I("ASANY#", i)
            lw32 = Environ(iVar)
            If lw32 <> "" Then
                'Sybase 83 known
                SybaseWin32Dir = lw32 & "\win32\"

                Dim dbFile As String
                dbFile = SybaseWin32Dir & "dbbackup.exe"

                If Not FileExists(dbFile, False, False) Then
                Else
                    dbFile = SybaseWin32Dir & "dbstop.exe"
                    If FileExists(dbFile, False, False) Then
                        Exit For
                    End If
                End If
                SybaseWin32Dir = ""
            End If
        Next
    End Sub
    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        SybaseWin32Dir = ""
        Dim [from], up, i As Integer
        Dim iVar, lw32 As String
        If nr = 0 Then
            [from] = 18
            up = SYBASE_ASASRV_MIN
        Else
            [from] = nr
            up = nr
        End If
        For i = [from] To up Step -1
            'SqlAny1x instance check
            iVar = using1I("SQLANY#", i)
            lw32 = Environ(iVar)
            If lw32 Is Nothing Then lw32 = ""
            If lw32 = "" AndAlso nr = 12 Then
                lw32 = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
                If lw32 = "" Then lw32 = AppDir & "sqlany12"
            End If

            If lw32 <> "" Then
                SybaseWin32Dir = lw32 & IIf(i = SYBASE_ASASRV_MIN, "\win32\", "\Bin32\")
                Dim dbFile As String
                dbFile = SybaseWin32Dir & "dbbackup.exe"
                If Not FileExists(dbFile, False, False) Then
                Else
                    dbFile = SybaseWin32Dir & "dbstop.exe"
                    If FileExists(dbFile, False, False) Then
                        SQLANY1X = i
                        Exit For
                    End If
                End If
                SybaseWin32Dir = ""
            End If
        Next
    End Sub

    Private Sub DeleteCheckAlarmEventAtom()
        Dim atom As Short
        ' DeleteCheckAlarmEventAtom/ Windows-Atom löschen
        Const Atom_name1 As String = "CHECK_ALARM5_EVENT" & vbNullChar
        atom = GlobalFindAtom(Atom_name1)
        If atom <> 0 Then
            atom = GlobalDeleteAtom(atom)
        End If
    End Sub
    Public Function MainInit() As Boolean
        Dim w, Sheet, wPos As Integer
        Dim Atom As Short
        Dim new_Atomname, s1, Windowtitel, flg, lg_bin As String
        Dim ok1 As Boolean
        Dim lgFile As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(2)

        new_Atomname = " " & UCase(Command()) & " "
        If new_Atomname = " TESTDEBUG_V5 " Then
            DO_DEBUGMODE = True
            s1 = "TZPEX74865" & vbNullChar
            wPos = GlobalAddAtom(s1)
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir = CurDir()
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If
        AppTitle = "ELSALARM"

        'change to the User Program Directory
        ChDrive(AppDir)
        ChDir(AppDir)
        AddBS(AppDir)
        If Right(new_Atomname, 2) = "\ " Then
            ELS5_IniFile = Trim(new_Atomname) & "els5.ini"
        Else
            ELS5_IniFile = AppDir & "els5.ini"
        End If
        lgFile.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
        Select Case lgFile.Value
            Case "UK" : xLG_PG = LG_UK
            Case "NL" : xLG_PG = LG_NL
            Case "FR" : xLG_PG = LG_FR
            Case "SP" : xLG_PG = LG_SP
            Case "IT" : xLG_PG = LG_IT
            Case Else
                lgFile.Value = "GR"
                xLG_PG = LG_GR
                LGGR = True
        End Select
        'Init Language
        lg_bin = AppDir & "els5-alarm.lg"
        If Not FileExists(lg_bin, False, ok1) Then
            If lgFile.Value = "GR" Then
                flg = using1S("Textfile: # nicht gefunden !", lg_bin)
            Else
                flg = using1S("Language file: # not found !", lg_bin)
            End If
            MsgBox(flg, MsgBoxStyle.Critical, AppTitle)
            Return False
        End If
        If Not LoadTextFile(lg_bin, lgFile.Value, MAX_SZ) Then Return False
        If Not FileExists(ELS5_IniFile, True, ok1) Then Return False

        ' Test If ELSALARM2 is already active
        Windowtitel = "ELS5 " & lg(52) & " - "
        If InStr(1, new_Atomname, " /NOCHECK ", CompareMethod.Binary) = 0 Then
            If FindWindowByEnum(Windowtitel, Sheet, False) Then
                If IsIconic(Sheet) <> 0 Then
                    w = ShowWindow(Sheet, SW_RESTORE)
                Else
                    w = ShowWindow(Sheet, SW_SHOW)
                End If
                If w <> 0 Then
                    SetForegroundWindow(Sheet)
                End If
                Return False
            End If
        End If
        AppTitle = "ELS5 " & lg(52)
        Alarm_IniFile = AppDir & "els5-alarm.ini"
        Alarm_IniFound = FileExists(Alarm_IniFile, False, ok1)
        Initialize_SendDevice()
        LogAlarmData = SearchIniString(ELS5_IniFile, "Settings", "LogAlarmData", "@") <> "0"
        PassControlOk = SearchIniString(ELS5_IniFile, "Settings", "EnablePassControl", "@") = "1"
        Const Atom_name1 As String = "TZPEX74865" & vbNullChar
        wPos = InStr(1, new_Atomname, " /ATOM:", CompareMethod.Text)
        If wPos > 0 Then
            Windowtitel = Mid(new_Atomname, wPos + 7, 10)
            If Windowtitel & vbNullChar <> Atom_name1 Then
                wPos = 0
            End If
        End If
        If wPos = 0 Then
            Atom = GlobalFindAtom(Atom_name1)
            If Atom = 0 Then
                Windowtitel = using1S(lg(58), AppTitle)
                MsgBox1(Windowtitel, MsgBoxStyle.Critical)
                Return False
            End If
        End If
        Atom = GlobalDeleteAtom(Atom)
        xEventGroupDesc(0) = lg(53)
        xEventGroupDesc(1) = lg(54)
        xEventGroupDesc(2) = lg(55)
        xEventGroupDesc(3) = lg(56)
        xEventGroupDesc(4) = lg(57)
        If Not Start_els5db() Then Exit Function
        'Delete CHECK_ALARM5_EVENT atom
        'This old message should not exists anymore
        DeleteCheckAlarmEventAtom()
        If ConnectAsQuadalin() Then
            If Check_Online2() Then
                Return True
            End If
            DisconnectQuadalin()
        End If
        Stop_els5db()
    End Function
    Public Function WriteIniString(ByVal Inifile As String, ByVal section As String, _
                                   ByVal KeyString As String, _
                                   ByVal WriteString As String) As Boolean
        Dim s1 As String

        s1 = SearchIniString(Inifile, section, KeyString, "")
        If s1 = WriteString Then
            Return True
        Else
            Return WriteIniString2(Inifile, section, KeyString, WriteString)
        End If
    End Function
    Public Function WriteIniString2(ByVal Inifile As String, ByVal section As String, _
        ByVal KeyString As String, _
        ByVal WriteString As String) As Boolean
        Dim section1, KeyString1, WriteString1, Inifile1 As String
        Dim w As Integer

        section1 = section & vbNullChar
        KeyString1 = KeyString & vbNullChar
        WriteString1 = WriteString & vbNullChar
        Inifile1 = Inifile & vbNullChar
        w = WritePrivateProfileString(section1, KeyString1, _
        WriteString1, Inifile1)
        WriteIniString2 = (w <> 0)
    End Function
    Public Sub WriteDebugFile(ByVal xText As String)
        Dim DebugTxt, yDate, yTime As String
        Dim xHandle As Integer
        yDate = DateString
        yDate = Mid(yDate, 4, 2) & "." & Mid(yDate, 1, 2) & "." & Mid(yDate, 7, 4)
        yTime = Mid(TimeString, 1, 5)
        On Error Resume Next
        DebugTxt = AppDir & "elsalarm.err"
        xHandle = FreeFile()
        FileOpen(xHandle, DebugTxt, OpenMode.Append)
        PrintLine(xHandle, StringS("-", 15) & " " & yDate & " " & yTime & _
        " " & StringS("-", 15))
        PrintLine(xHandle, xText)
        PrintLine(xHandle, StringS("-", 48))
        FileClose(xHandle)
    End Sub

    Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        WriteDebugFile(xText)
        If xCaption = "" Then
            MsgBoxDbg = MsgBox1(xText, xType)
        Else
            MsgBoxDbg = MsgBox1(xText, xType, xCaption)
        End If
    End Function
    Public Function MsgBox1(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Dim msg_form As Form
        System.Windows.Forms.Application.DoEvents()
        Beep()
        System.Windows.Forms.Application.DoEvents()
        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle
        msg_form = New msgbox1F()
        msg_form.ShowDialog()
        pause(100)
        msg_form.Dispose()
        msg_form = Nothing
        MsgBox1 = MsgInfo.mbRes
    End Function
    Public Function MsgBox2(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Dim msg_form As Form

        System.Windows.Forms.Application.DoEvents()
        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle
        msg_form = New msgbox2F()
        msg_form.ShowDialog()
        pause(100)
        msg_form.Dispose()
        msg_form = Nothing
        MsgBox2 = MsgInfo.mbRes
    End Function
    Public Function MsgBox3(ByVal xText As String, ByVal xStyle As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Dim msg_form As Form

        System.Windows.Forms.Application.DoEvents()
        If xCaption = "" Then
            MsgInfo.cpt = AppTitle
        Else
            MsgInfo.cpt = xCaption
        End If
        MsgInfo.txt = xText
        MsgInfo.mbStyle = xStyle
        msg_form = New msgbox3F()
        msg_form.ShowDialog()
        pause(100)
        msg_form.Dispose()
        msg_form = Nothing
        MsgBox3 = MsgInfo.mbRes
    End Function
    Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        Dim ch, ch1, s1 As String
        Dim i, l As Integer
        l = Len(s)
        If l = 0 Then
            Return ""
        End If
        If (cnt = 0) Or (l = 1) Then
            Return s
        End If
        s1 = s
        For i = 1 To cnt
            ch = Mid(s1, 1, 1)
            ch1 = Mid(s1, 2)
            s1 = ch1 & ch
        Next
        RotateStringLeft = s1
    End Function
    Public Function Check_Online2() As Boolean
        Dim xTable, xField, SearchOrder, wOrder As String
        Dim w, maxrec, maxcol As Integer
        Dim moredata As Boolean
        Dim recfound As Integer
        Dim dest(,) As String
        Dim s1, s2 As String

        xTable = "quadalin.VELS_Config"

        xField = "Optionen,Kunden_SerienNr"
        SearchOrder = ""
        wOrder = ""
        maxrec = 1
        maxcol = 2
        ReDim dest(maxrec, maxcol)
        If Not ReadXRowsXFields(xTable, xField, SearchOrder, wOrder, maxcol, maxrec, dest, _
                                0, recfound, moredata) Then
            dest = Nothing
            Exit Function
        End If
        If recfound = 0 Then
            xTable = "ELS_Config"
            MsgBox1(using1S(lg(59), xTable), MsgBoxStyle.Critical)
            dest = Nothing
            Exit Function
        End If
        OPTIONEN = valI(dest(1, 1))
        'dann OPTIONEN.BIT2 testen : Wenn Null, ist kein ELSALARM2 erlaubt
        If (OPTIONEN And 2) = 0 Then
            s1 = lg(60)
            s2 = using1S(lg(61), AppTitle)
            dest = Nothing
            MsgBox1(s1 & vbCrLf & s2, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        '############################################################################
        '# nach OPTIONEN-Test : Definition der Anlagen_Nr aus SERIE#-NR             ##
        '############################################################################
        w = InStr(1, dest(1, 2), "-", CompareMethod.Text)
        If w > 7 Then
            s1 = Mid(dest(1, 2), 1, w - 5)
            Anlagen_Nr = valHexStrI(s1)
        End If
        If SendDeviceAnz > 0 Then
            If Not Check_TcpIpOnAlarm_IniFile() Then
                SendDeviceAnz = 0
            End If
        End If
        PRO_TRSMODE_INTELLIGENT = ((OPTIONEN And 8192) = 8192)

        dest = Nothing
        Check_Online2 = True
    End Function
    Public Function Get_xDeviceEventZuo() As Boolean
        Dim dev_nr, zeile, RevqAusgabe As String
        Dim ok, moredata As Boolean
        Dim w, pos, recnr, maxrec, maxcol, i As Integer
        Dim xTable, fields, order, wOrder As String
        Dim recfound As Integer
        Dim dest(,) As String

        '########################################################################
        '#### Get xDeviceEventZuo                                                  ## 

        xLoDevNr = 0
        xHiDevNr = 0
        ReDim xDeviceEventZuo(0, 255)
        'added 27.10.2005 for AlarmRelayModulView
        ReDim xDeviceEventDOutZuo(0, 255)

        xTable = "quadalin.Devices"
        fields = "DeviceNr,DX_C4"
        order = "order by DeviceNr"
        If DB_I8Version >= 50000 Then
            wOrder = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F','50','53','58','5C','62','6E','71')"
        ElseIf DB_I8Version >= 40000 Then
            wOrder = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F')"
        ElseIf DB_I8Version >= 30200 Then
            wOrder = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32','34')"
        ElseIf DB_I8Version >= 30100 Then
            wOrder = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32')"
        ElseIf DB_I8Version >= 20104 Then
            wOrder = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18')"
        Else
            wOrder = "where status = 1 and DeviceTyp in ('11','12','13','15','16','18')"
        End If
        maxrec = Get_Count(xTable, wOrder, 1, ok)
        If ok Then Exit Function
        maxcol = 2
        ReDim dest(maxrec, maxcol)
        If Not ReadXRowsXFields(xTable, fields, wOrder, order, maxcol, maxrec, dest, _
                                100, recfound, moredata) Then
            dest = Nothing
            Exit Function
        End If

        If recfound > 0 Then
            xLoDevNr = valI(dest(1, 1))  ' dev_nr
            xHiDevNr = valI(dest(recfound, 1))  'dev_nr
            If xHiDevNr < xLoDevNr Then
                xHiDevNr = xLoDevNr
            End If

            ReDim xDeviceEventZuo(xHiDevNr - xLoDevNr, 255)
            If SendDeviceAnzMKC > 0 Then

                ReDim xDeviceEventDOutZuo(xHiDevNr - xLoDevNr, 255)
                Dim ix, ux As Integer
                For ix = 0 To xHiDevNr - xLoDevNr
                    For ux = 0 To 255
                        xDeviceEventDOutZuo(ix, ux) = 255
                    Next
                Next
            End If

            For recnr = 1 To recfound

                w = valI(dest(recnr, 1))
                dev_nr = CStr(w)
                RevqAusgabe = ""
                If Alarm_IniFound Then
                    zeile = SearchIniString(Alarm_IniFile, dev_nr, "DXC4", "@")
                    If zeile = "@" Then
                        zeile = dest(recnr, 2)
                    End If
                    If SendDeviceAnzMKC > 0 Then
                        RevqAusgabe = SearchIniString(Alarm_IniFile, dev_nr, "DOUT", "@")
                        If RevqAusgabe = "@" Then RevqAusgabe = ""
                    End If
                Else
                    zeile = dest(recnr, 2)
                End If
                For i = 1 To Len(zeile) Step 2
                    Dim wHex As String
                    wHex = "&H" & Mid(zeile, i, 2)
                    If IsNumeric(wHex) Then
                        pos = valB(wHex)
                        xDeviceEventZuo(w - xLoDevNr, pos) = True
                    End If
                Next
                ' added 27.10.2005 for AlarmRelayModulView
                If SendDeviceAnzMKC > 0 Then
                    If RevqAusgabe <> "" Then
                        Dim wREVQ() As String
                        Dim wOutFlags, revqpos As Byte
                        Dim wRevqDetails As String
                        Erase wREVQ
                        wREVQ = Split(RevqAusgabe, "-", 256)
                        For i = 0 To wREVQ.Length - 1
                            wRevqDetails = wREVQ(i)
                            If Len(wRevqDetails) = 4 AndAlso IsNumeric("&H" & wRevqDetails) Then
                                revqpos = valHexStrB(Mid(wRevqDetails, 1, 2))
                                wOutFlags = valHexStrB(Mid(wRevqDetails, 3, 2))
                                If (wOutFlags And &H3F) < D_OUT_cnt Then
                                    xDeviceEventDOutZuo(w - xLoDevNr, revqpos) = wOutFlags
                                End If
                            End If
                        Next
                    End If
                End If
                If Not Alarm_IniFound Then
                    WriteIniString(Alarm_IniFile, dev_nr, "DXC4", zeile)
                    'added 27.10.2005 for AlarmRelayModulView
                    WriteIniString(Alarm_IniFile, dev_nr, "DOUT", RevqAusgabe)
                End If
            Next
        End If
        dest = Nothing
        Lfd_Nr = 0
        Get_xDeviceEventZuo = True
    End Function
    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
        Dim SysMsg, CrLf, FrmMsg As String
        Dim RLgt As Integer

        SysMsg = Space(512)
        RLgt = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, _
                              0, _
                              ErrCode, _
                              0, _
                              SysMsg, _
                              Len(SysMsg), 0)
        CrLf = Left(SysMsg, RLgt)
        If Right(CrLf, 2) = vbCrLf Then
            SysMsg = Left(CrLf, RLgt - 2)
        Else
            SysMsg = CrLf
        End If
        CrLf = lg(46) & ": " & CStr(ErrCode)
        FrmMsg = Format2(CrLf, SysMsg)
        Return FrmMsg
    End Function
    Public Function Get_ComputerName() As String
        Dim rs As String
        Dim CompName As String = New String(vbNullChar, 256)
        Dim w As Integer
        Dim Lgt As Integer = 256
        w = GetComputerName(CompName, Lgt)
        rs = ALARM2.Remove0(CompName)
        Return LCase(rs)
    End Function
    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then Return a Else Return b
    End Function
    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then Return a Else Return b
    End Function
    Public Function fmStrL(ByVal s As String, ByVal w As Integer) As String
        Dim lgt As Integer
        lgt = Len(s)
        If lgt = w Then
            fmStrL = s
        ElseIf lgt > w Then
            Select Case w
                Case 0 : fmStrL = ""
                Case 1 : fmStrL = Mid(s, 1, 1)
                Case 2 : fmStrL = Mid(s, 1, 1) & "."
                Case 3 : fmStrL = Mid(s, 1, 2) & "."
                Case 4 : fmStrL = Mid(s, 1, 2) & ".."
                Case Else : fmStrL = Mid(s, 1, w - 3) & "..."
            End Select
        Else
            fmStrL = Left(s & Space(w), w)
        End If
    End Function
    Public Function LeserName(ByVal DeviceNr As Integer, ByVal LeserNr As String, _
              ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim wName As String
        If LeserNr = "" Then
            wName = "[" & lg(21) & ": " & CStr(DeviceNr) & "]"
        Else
            wName = "[" & leser & ": " & LeserNr & "]"
        End If
        If DeviceDesc = "" Then
            LeserName = wName
        ElseIf wName = "" Then
            LeserName = DeviceDesc
        Else
            LeserName = DeviceDesc & " " & wName
        End If
    End Function
    Public Function lesername20(ByVal DeviceNr As Integer, ByVal LeserNr As String, _
                         ByVal DeviceDesc As String, ByVal DeviceTyp As String) As String
        Dim t0 As String
        t0 = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
        lesername20 = LeserName(DeviceNr, LeserNr, t0, DeviceTyp)
    End Function
    Public Function Get_LeserName20(ByVal DeviceNr As Integer) As String
        Dim xtable, xfield, wOrder, w0 As String
        Dim ok, moredata As Boolean
        Dim maxcol, maxrec As Integer
        Dim recfound As Integer
        Dim dest(,) As String

        'to ensure DeviceTyp = "42" for MTS,10-1-2008
        xfield = "LeserNr,Beschreibung,DeviceTyp"
        xtable = "quadalin.Devices"
        wOrder = "where DeviceNr=" & CStr(DeviceNr)
        w0 = ""
        maxrec = 1
        maxcol = 3
        ReDim dest(maxrec, maxcol)
        ok = ReadXRowsXFields(xtable, xfield, wOrder, w0, maxcol, maxrec, dest, 100, _
                                recfound, moredata)
        If Not ok Or recfound = 0 Then
            dest = Nothing
            Get_LeserName20 = CStr(DeviceNr)
        Else
            Get_LeserName20 = lesername20(DeviceNr, dest(1, 1), dest(1, 2), dest(1, 3))
            dest = Nothing
        End If
    End Function
    Public Sub CenterForm(ByVal fForm As Form)
        Dim Left As Integer = (Screen.PrimaryScreen.Bounds.Width - fForm.Width) \ 2
        Dim Top As Integer = (Screen.PrimaryScreen.Bounds.Height - fForm.Height) \ 2
        fForm.SetBounds(Left, Top, 0, 0, BoundsSpecified.Location)
    End Sub
    Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
        Return CInt(Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(PixelsX))
    End Function
    Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
        Return CInt(Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsY(PixelsY))
    End Function
    Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
        Return CInt(Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsX(TwipsX))
    End Function
    Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
        Return CInt(Microsoft.VisualBasic.Compatibility.VB6.TwipsToPixelsY(TwipsY))
    End Function
    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Return New String(c, count)
    End Function

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        Return New String(CChar(c), count)
    End Function
    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
    End Function
    Public Sub SaveListViewSettings(ByVal f As Form, ByVal lv As ListView)
        Dim wName As String
        Dim w, x As Integer
        If lv Is Nothing Then Exit Sub
        If f.WindowState <> FormWindowState.Normal Then Exit Sub
        wName = f.Name & "_" & lv.Name & "_ColWidthP_"
        For w = 0 To lv.Columns.Count - 1
            x = w   'vb-Bug (with optimize)
            SaveSetting(AppTitle, "Settings", wName & str0(x, 2), CStr(lv.Columns(w).Width))
        Next
    End Sub
    Public Sub LoadListViewSettings(ByVal f As Form, ByVal lv As ListView)
        Dim wName As String
        Dim w, x As Integer
        Dim lv_width As Integer
        If lv Is Nothing Then Exit Sub
        wName = f.Name & "_" & lv.Name & "_ColWidthP_"
        For w = 0 To lv.Columns.Count - 1
            x = w   'vb-Bug (with optimize)
            lv_width = valI(GetSetting(AppTitle, "Settings", wName & str0(x, 2), CStr(lv.Columns(w).Width)))
            If lv_width < 20 Then lv_width = 20 'Innerhalb sichtbaren Bereich rücken.
            If lv_width > lv.Width Then lv_width = lv.Width - 20
            lv.Columns(w).Width = lv_width
        Next
    End Sub
    Public Sub SaveFormSettings(ByVal f As Form)
        Dim wName As String
        If f.WindowState <> FormWindowState.Normal Then Exit Sub
        wName = f.Name & "_LeftP"
        SaveSetting(AppTitle, "Settings", wName, CStr(f.Left))
        wName = f.Name & "_TopP"
        SaveSetting(AppTitle, "Settings", wName, CStr(f.Top))
        wName = f.Name & "_WidthP"
        SaveSetting(AppTitle, "Settings", wName, CStr(f.Width))
        wName = f.Name & "_HeightP"
        SaveSetting(AppTitle, "Settings", wName, CStr(f.Height))
    End Sub
    Public Sub LoadFormSettings(ByVal f As Form)
        Dim wRect As System.Drawing.Rectangle
        wRect = My.Computer.Screen.WorkingArea
        Dim h, w, l, t As Integer
        Dim wName As String
        wName = f.Name & "_HeightP"

        h = valI(GetSetting(AppTitle, "Settings", wName, CStr(f.Height)))
        h = MaxI(h, 50) 'im Kleinfenster mit Caption und Border
        h = MinI(h, wRect.Height - 50) 'im Groessfeld nach oben 50 Punkte
        wName = f.Name & "_WidthP"
        w = valI(GetSetting(AppTitle, "Settings", wName, CStr(f.Width)))
        w = MaxI(w, 50) 'im Kleinfenster mit Caption und Border
        w = MinI(w, wRect.Width - 50) 'im Groessfeld nach oben 50 Punkte

        wName = f.Name & "_LeftP"
        l = valI(GetSetting(AppTitle, "Settings", wName, CStr(f.Left)))
        l = MaxI(l, 50) 'nach links 50 Punkte
        l = MinI(l, wRect.Width - w - 50) 'nach rechts 50 Punkte
        wName = f.Name & "_TopP"

        t = valI(GetSetting(AppTitle, "Settings", wName, CStr(f.Top)))
        t = MaxI(t, 50) 'nach oben 50 Punkte
        t = MinI(t, wRect.Height - h - 50) 'nach unten 50 Punkte

        If f.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Then
            f.SetBounds(l, t, w, h)
        Else
            f.SetBounds(l, t, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
        End If
    End Sub

    Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
        WhereDeviceNr = "where DeviceNr=" & CStr(DeviceNr)
    End Function
    Public Function Get_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, _
                                         ByVal xfield As String, ByRef xdata As String) As Boolean
        Dim xTable, xWhere As String
        Dim Get_FieldError As Boolean

        xTable = "quadalin.Device_OtherData"
        xWhere = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & CStr(LeserIdx)
        xdata = Get_Field(xTable, xfield, xWhere, Get_FieldError)
        If Get_FieldError Then
            Return False
        End If
        Return True
    End Function

End Module
