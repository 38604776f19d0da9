' Modul : EVTEXPORT1.vb
' Zweck : (Start/Stop) ELS5-DB, Konfiguration, Online-Kommandos

Imports Microsoft.VisualBasic.Compatibility

Module EVTEXPORT1
    Public lg(87) As String, xEventDesc(299) As String, xLogNr(299) As Integer
    Public Const MAX_SZ As Integer = 87
    Private Const MODUL_NAME As String = "EVTEXPORT1"
    Public DB_SERV As String, DB_START As String
    Public AppDir As String, AppTitle As String, bediener As String
    Public ELS5_IniFile As String, SybaseWin32Dir As String
    Public KUNDEN_NAME As String, EVT5_DB As String, EVT5_DB0 As String
    Public DB_I8Version As Integer
    Public OPTIONEN As Integer
    Public MAX_MANDANT As Integer
    Public ANLAGEN_NR As Integer
    Public MaxEvtEvents As Integer
    Public xLG_PG As Integer
    Public MaxListMonths As Integer
    Public SQLANY1X As Integer 'if sqlanywhere 1001/1102, then 10/11
    Public UserIsDBA As Boolean
    Public SQLCLIENT As Boolean
    Public Do_DbStop As Boolean
    Public DO_DEBUGMODE As Boolean, DO_AUTOMODE As Boolean
    Public LogStartInfoDone As Boolean
    Public SQLANY1201_OEM As Boolean
    '
    ' Rueckkehrwert   : Fehlertext zum APIErrCode
    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
        Dim s As String
        Dim c As Integer
        Dim t As String, ss As String
        '
        s = Space(512)
        c = CONSTS.FormatMessage(&H1000, 0, ErrCode, 0, s, Len(s), 0) ' FORMAT_MESSAGE_FROM_SYSTEM
        t = Left(s, c)
        If Right(t, 2) = Chr(13) & Chr(10) Then
            s = Left(t, c - 2)
        Else
            s = t
        End If
        ss = lg(59) & ": " & ErrCode
        Get_ApiErrMsg = Format2(ss, s)
    End Function
    ' Beschreibung    : wrapper for DoEvents der Anwendung und .NET-Assembly
    ' Rueckkehrwert   : none
    ' Param. Output   : none
    ' Param. Input    : none
    Public Sub DoEvents()
        Application.DoEvents()
        My.Application.DoEvents()
    End Sub

    Public Function CopyFile(ByVal ddfSrc As String, ByVal ddfDst As String) As Boolean
        On Error GoTo L1
        FileCopy(ddfSrc, ddfDst)
        CopyFile = True
L0:
        Exit Function
L1:
        Display_ErrMsg(Err, MODUL_NAME, "CopyFile", ddfSrc & " -> " & ddfDst)
        Resume L0
    End Function

    Public Function RenameFile(ByVal ddfSrc As String, ByVal ddfDst As String) As Boolean
        On Error GoTo L1
        Dim ext1 As String
        If Not System.IO.File.Exists(ddfDst) Then
            Rename(ddfSrc, ddfDst)
            RenameFile = True
            Exit Function
        End If

        ' gleichlautende Dateinamen mit Endung (2)...(n) iterieren
        Dim file1 As New System.IO.FileInfo(ddfDst)
        ext1 = file1.Extension
        Dim i, l1, l2 As Integer
        Dim fn As String, fnDst As String
        fnDst = file1.FullName
        l1 = Len(ext1)
        l2 = Len(fnDst) : fn = Mid(fnDst, 1, l2 - l1)
        i = 2
        Do
            fnDst = fn + "(" & i & ")" + ext1
            If Not System.IO.File.Exists(fnDst) Then
                Rename(ddfSrc, fnDst)
                RenameFile = True
                Exit Function
            End If
            i = i + 1
        Loop
L0:
        Exit Function
L1:
        Display_ErrMsg(Err, MODUL_NAME, "RenameFile", ddfSrc & " -> " & ddfDst)
        Resume L0
    End Function

    Public Function str0(ByVal v As Integer, ByVal anz As Integer) As String
        Dim t As String
        Dim k As Integer
        If anz < 1 Then anz = 1
        t = v
        k = Len(t)
        If k >= anz Then
            str0 = t
        Else
            str0 = Right(StringS("0", anz) + t, anz)
        End If
    End Function
    ' Beschreibung    : markiert den gesamten Inhalt eines TextBoxes
    ' Rueckkehrwert   : nur wenn Text nicht selektiert.
    ' Param. Output   : nichts
    ' Param. Input    : TextBox
    Public Sub SetSelText(ByVal t As TextBox)
        Dim k As Integer
        k = Len(t.Text)
        If k <> t.SelectionLength Then
            t.SelectionStart = 0 : t.SelectionLength = k
        End If
    End Sub
    ' Beschreibung    : CentOfForm, bezogen auf Arbeitsplatz DeskTop
    ' Param. Input    : Form
    Public Sub CenterForm(ByVal fForm As Form)
        Dim dw, dh As Integer
        dw = (Screen.PrimaryScreen.Bounds.Width - fForm.Width) \ 2
        dh = (Screen.PrimaryScreen.Bounds.Height - fForm.Height) \ 2
        fForm.SetBounds(dw, dh, 0, 0, BoundsSpecified.Location)
    End Sub

    Public Function MinI16(ByVal a As Short, ByVal b As Short) As Short
        If a < b Then MinI16 = a Else MinI16 = b
    End Function

    Public Function MaxI16(ByVal a As Short, ByVal b As Short) As Short
        If a > b Then MaxI16 = a Else MaxI16 = b
    End Function

    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then MaxI = a Else MaxI = b
    End Function
    '
    ' Rueckkehrwert   : TRUE if Text1=Text2
    ' Param. Input    : Text1,Text2
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
    End Function
    '
    ' Rueckkehrwert   : TRUE if Text1<>Text2
    ' Param. Input    : Text1,Text2
    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = LCase(Trim(s1)) <> LCase(Trim(s2))
    End Function
    ' Beschreibung    : Window-Handle ermitteln
    ' Bemerkungen     : wird als Funktionszeiger uebergeben
    ' Rueckkehrwert   : TRUE if Caption-Text gefunden
    ' Param. Output   : hwnd
    ' Param. Input    : WindowCaption
    Private WindowCaption As String
    Private WindowHWnd As Integer
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim lpBuff As String, lCount As Integer, slen As Integer
        Dim y As Integer, k1 As Integer, z As Boolean
        lCount = CONSTS.GetWindowTextLength(hwnd)
        If lCount > 0 Then
            lCount = lCount + 1
            lpBuff = New String(Chr(0), lCount)
            lCount = CONSTS.GetWindowText(hwnd, lpBuff, lCount)
            If lCount > 0 Then
                Dim Tasktext As String
                Tasktext = Mid(lpBuff, 1, lCount)
                k1 = InStr(1, Tasktext, WindowCaption, vbTextCompare)
                If k1 > 0 Then
                    If ProcID = 1111 Then
                        slen = Len(WindowCaption)
                        z = (k1 = 1) And (lCount = slen)
                        If Not z Then z = Mid(Tasktext, slen + 1, 27) = " - Adaptive Server Anywhere"
                        If Not z Then z = Mid(Tasktext, slen + 1, 15) = " - SQL Anywhere"
                        If Not z Then
                            If k1 = 1 Then 'dbclient inc. Firebird-dbclient
                                y = InStr(slen + 1, Tasktext, "SQL Anywhere", vbTextCompare)
                                z = y > 0
                            End If
                        End If
                    Else : z = True
                    End If
                    If z Then WindowHWnd = hwnd : Exit Function
                End If
            End If
        End If
        EnumWindowsProc = 1
    End Function

    ' Rueckkehrwert   : TRUE if Caption-Text gefunden
    ' Param. Output   : hwnd
    ' Param. Input    : WindowCaption
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, _
        Optional ByVal FindOnly As Boolean = False) As Boolean
        Dim proc As Integer
        WindowCaption = wCaption : WindowHWnd = 0
        If FindOnly Then proc = 1111 Else proc = 1234
        If CONSTS.EnumWindows(AddressOf EnumWindowsProc, proc) = 0 Then
            If WindowHWnd <> 0 Then hwnd = WindowHWnd : FindWindowByEnum = True
        End If
    End Function

    Public Function CCheckState(ByVal i As Integer) As CheckState
        Select Case i
            Case 0 : Return CheckState.Unchecked
            Case 1 : Return CheckState.Checked
            Case Else : Return CheckState.Indeterminate
        End Select
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Return New String(c, count)
    End Function

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        Return New String(CChar(c), count)
    End Function

    Public Function valI16(ByVal v As String) As Short
        On Error GoTo L1
        Dim i8 As Short : i8 = CShort(v)
L0:
        valI16 = i8
        Exit Function
L1:
        If v = "" Then Resume L0
        If DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valI16(#)", v), MsgBoxStyle.Exclamation)
        Resume L0
    End Function

    Public Function valI(ByVal v As String) As Integer
        On Error GoTo L1
        Dim i4 As Integer : i4 = CInt(v)
L0:
        valI = i4
        Exit Function
L1:
        If v = "" Then Resume L0
        If DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        Resume L0
    End Function

    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo L1
        Dim i4 As Byte : i4 = CByte("&H" + v)
L0:
        valHexStrB = i4
        Exit Function
L1:
        If v = "" Or v = "&H" Then Resume L0
        If DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        Resume L0
    End Function
    '
    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo L1
        Dim i4r As String : i4r = "&H" + v
        Dim l As Long : l = CLng(i4r)
        If l > Integer.MaxValue Then l = Val(i4r)
L0:
        On Error Resume Next
        valHexStrI = CInt(l)
        Exit Function
L1:
        If v = "" Or v = "&H" Then Resume L0
        If DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        Resume L0
    End Function
    '
    Public Function AddHk(ByVal s As String) As String
        If s = "" Then AddHk = "''" : Exit Function
        Dim t As String
        If Left(s, 1) <> "'" Then t = ("'") & s Else t = s
        If Right(s, 1) <> "'" Then t = t & ("'")
        AddHk = t
    End Function

    Public Function AddChr34(ByVal s As String) As String
        If s = "" Then AddChr34 = """""" : Exit Function
        Dim t As String
        If Left(s, 1) <> """" Then t = """" & s Else t = s
        If Right(s, 1) <> """" Then t = t & """"
        AddChr34 = t
    End Function

    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim s As String
        s = DATABASE.CheckSql(s1)
        If s = "" Then EncloseOrNull = "null" Else EncloseOrNull = AddHk(s)
    End Function

    Public Function DateInt32ToGr(ByVal dl As Integer) As String
        Dim t As String
        t = CStr(dl)
        If Len(t) = 8 Then
            DateInt32ToGr = Mid(t, 7, 2) & "." & Mid(t, 5, 2) & "." & Mid(t, 1, 4)
        Else
            DateInt32ToGr = t
        End If
    End Function

    Public Function DateInt32ToDb(ByVal dl As Integer) As String
        Dim t As String
        t = CStr(dl)
        If Len(t) = 8 Then
            DateInt32ToDb = Mid(t, 1, 4) & "-" & Mid(t, 5, 2) & "-" & Mid(t, 7, 2)
        Else
            DateInt32ToDb = t
        End If
    End Function

    Public Function TimeInt32ToDb(ByVal tl As Integer) As String
        Dim t As String
        t = str0(tl, 6)
        TimeInt32ToDb = Mid(t, 1, 2) & ":" & Mid(t, 3, 2) & ":" & Mid(t, 5, 2)
    End Function

    Public Function DateDbToGr(ByVal d As String) As String
        If Len(d) <> 10 Then DateDbToGr = d : Exit Function
        DateDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
    End Function
    '
    Public Function TimeToInt32(ByVal t8 As String) As Integer
        Dim t6 As String
        t6 = Replace(t8, ":", "", 1, 2, vbTextCompare)
        If Len(t6) = 6 Then
            If Not IsNumeric(t6) Then Exit Function
            TimeToInt32 = valI(t6)
        End If
    End Function
    '
    Public Function DateDbToInt32(ByVal d10r As String) As Integer
        Dim d8 As String
        d8 = Replace(d10r, "-", "", 1, 2, vbTextCompare)
        If Len(d8) = 8 Then
            If Not IsNumeric(d8) Then Exit Function
            DateDbToInt32 = valI(d8)
        End If
    End Function
    '
    Public Function DateTimeDbToGr(ByVal d As String) As String
        If Len(d) < 19 Then DateTimeDbToGr = d : Exit Function
        DateTimeDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
    End Function
    '
    Public Function DateTimeDbToGrSS(ByVal d As String) As String
        If Len(d) < 19 Then DateTimeDbToGrSS = d : Exit Function
        DateTimeDbToGrSS = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
    End Function
    '
    ' Param. Input    : Control
    Public Sub xSetFocus(ByVal ctrl As Control)
        On Error GoTo L1
        ctrl.Focus()
L0:
        Exit Sub
L1:
        Resume L0
    End Sub
    '
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then Format2 = s1 Else Format2 = s1 + " (" + s2 + ")"
    End Function

    ' Param. Input    : f
    Public Function Extract_Pathname(ByVal f As String) As String
        Dim i As Integer
        Extract_Pathname = ""
        For i = Len(f) To 1 Step -1
            If Mid(f, i, 1) = "\" Then
                If i > 1 Then Extract_Pathname = Mid(f, 1, i - 1)
                Exit Function
            End If
        Next
    End Function
    '
    Public Sub pause(ByVal msec As Integer)
        Dim pStart As Integer = DateAndTime.Timer * 100, t As Integer = pStart
        PauseTimer(msec, 1)
        While t >= pStart And t - pStart <= msec \ 10
            Application.DoEvents()
            t = DateAndTime.Timer * 100
        End While
    End Sub

    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTicks, WaitTicks As Integer
        Dim m As Integer
        Select Case mode
            Case 1 'Start
                StartTicks = DateAndTime.Timer * 100
                WaitTicks = msec \ 10
            Case 2 'Check
                m = DateAndTime.Timer * 100
                If StartTicks > m Or (m - StartTicks) > WaitTicks Then
                    WaitTicks = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) + Hex(x), stellen)
    End Function

    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTicks, WaitTicks As Integer
        Dim m As Integer
        Select Case mode
            Case 1 'Start
                StartTicks = DateAndTime.Timer * 100
                WaitTicks = msec \ 10
            Case 2 'Check
                m = DateAndTime.Timer * 100
                If StartTicks > m Or (m - StartTicks) > WaitTicks Then
                    WaitTicks = 0
                    xTimer1 = True
                End If
        End Select
    End Function

    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTicks, WaitTicks As Integer
        Dim m As Integer
        Select Case mode
            Case 1 'Start
                StartTicks = DateAndTime.Timer * 100
                WaitTicks = msec \ 10
            Case 2 'Check
                m = DateAndTime.Timer * 100
                If StartTicks > m Or (m - StartTicks) > WaitTicks Then
                    WaitTicks = 0
                    xTimer2 = True
                End If
        End Select
    End Function
    '
    Public Function Start_els5db() As Boolean
        Dim e As Integer, StartState As Integer, ASANYflag As Boolean
        Dim SQLanyFlag, IsDbEng9, IsDbSrv9, IsDbEngX, IsDbSrvX As Boolean
        Dim SrcStr8 As String

        Do_DbStop = False
        DATABASE.SQLSERVER = False : SQLCLIENT = False
        DATABASE.USE_MSSQL = False : DATABASE.USE_FBSQL = False : DATABASE.FB_DBNAME = ""
        SybaseWin32Dir = "" : SQLANY1X = 0

        DB_SERV = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
        If DB_SERV = "" Then
            SrcStr8 = USINGX.using1S(lg(56), ELS5_IniFile) + vbCrLf
            SrcStr8 = SrcStr8 + USINGX.using2S(lg(57), "SQLservername", "Settings")
            MsgBox1(SrcStr8, MsgBoxStyle.Exclamation)
            Exit Function
        End If
        Dim Cmdline As String
        Cmdline = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
        If Cmdline = "" Then
            SrcStr8 = USINGX.using1S(lg(56), ELS5_IniFile) + vbCrLf
            SrcStr8 = SrcStr8 + USINGX.using2S(lg(57), "SQLstart", DB_SERV)
            MsgBox1(SrcStr8, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        DB_START = DB_SERV & ":" & "els5"
        DATABASE.USE_ODBC = InStr(1, Cmdline, "$(ODBC)", vbTextCompare) > 0

        If DATABASE.USE_ODBC Then
            SrcStr8 = Replace(Cmdline, "$(ODBC)", "", , 1, vbTextCompare)
            Cmdline = Trim(SrcStr8)
            DATABASE.USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            DATABASE.USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
                DATABASE.SQLSERVER = InStr(1, Cmdline, "$(SERVER)", vbTextCompare) = 1
                If DATABASE.SQLSERVER Then DATABASE.SQLSERVER = True Else SQLCLIENT = True
                If DATABASE.USE_FBSQL Then
                    Dim d As Integer
                    d = InStr(1, Cmdline, "$(DBNAME)", vbTextCompare)
                    If d > 0 Then
                        SrcStr8 = Mid(Cmdline, d + 9) : SrcStr8 = Trim(SrcStr8)
                        DATABASE.FB_DBNAME = SrcStr8
                        If DATABASE.SQLSERVER Then
                            SrcStr8 = DATABASE.SelectFbServerName(DATABASE.FB_DBNAME)
                            If SrcStr8 <> "" Then
                                If StrUnEqual(SrcStr8, "LocalHost") Then
                                    DATABASE.SQLSERVER = False : SQLCLIENT = True
                                End If
                            End If
                        End If
                    End If
                End If
                Start_els5db = True : Exit Function 'found MSSQL or FBSQL
            End If
            ''Sybase-Phase:
            Check_SqlAny1xWin32Dir(0)
            If SybaseWin32Dir = "" Then Check_Sybase89Win32Dir(0)
            SQLCLIENT = InStr(1, Cmdline, "$(CLIENT)", vbTextCompare) > 0
            If SQLCLIENT Then Start_els5db = True : Exit Function
        End If

        Dim parse1() As String
        parse1 = Split(Cmdline, " ", , vbTextCompare)
        If UBound(parse1) = -1 Then Start_els5db = True : Exit Function

        Dim file1 As String
        file1 = LCase(parse1(0))
        SrcStr8 = Replace(Cmdline, "$(SQLservername)", DB_SERV, , 1, vbTextCompare)
        If SrcStr8 <> "" Then Cmdline = SrcStr8 'prevent SQLclient-test on Cmdline (without exe-names)
        SQLCLIENT = InStr(1, LCase(Cmdline), "dbclient", vbTextCompare) > 0
        If Not SQLCLIENT Then
            SQLCLIENT = SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1"
            If Not SQLCLIENT Then
                IsDbSrv9 = InStr(1, file1, "dbsrv50", vbTextCompare) > 0
                IsDbEng9 = InStr(1, file1, "dbeng50", vbTextCompare) > 0
                SQLanyFlag = InStr(1, file1, "rtdsk50", vbTextCompare) > 0
                If Not IsDbSrv9 AndAlso Not IsDbEng9 AndAlso Not SQLanyFlag Then
                    Dim dbeng1, dbsrv1 As String
                    For e = 18 To 8 Step -1
                        dbeng1 = USINGX.using1I("dbeng#", e) : dbsrv1 = USINGX.using1I("dbsrv#", e)
                        IsDbEngX = InStr(1, file1, dbeng1, vbTextCompare) > 0
                        IsDbSrvX = InStr(1, file1, dbsrv1, vbTextCompare) > 0
                        If IsDbEngX Or IsDbSrvX Then
                            If e < 10 Then
                                Check_Sybase89Win32Dir(e) : Exit For
                            Else
                                Check_SqlAny1xWin32Dir(e) : Exit For
                            End If
                        End If
                    Next
                End If

                DATABASE.SQLSERVER = IsDbSrv9 Or IsDbSrvX
                If Not DATABASE.SQLSERVER Then _
                    DATABASE.SQLSERVER = SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1"
            End If
        End If

        Dim hwnd As Integer
        If Not FindWindowByEnum(DB_SERV, hwnd, True) Then
            If DATABASE.SQLSERVER Then
                Dim rc As Integer
                DB_SERVICE.Check_ASANYservice(rc)
                If DB_SERVICE.ASANYServiceFound Then Start_els5db = True : Exit Function
            End If

            If Cmdline <> "" Then
                On Error GoTo L2
                Shell(Cmdline, vbMinimizedNoFocus)
                On Error GoTo 0

                xTimer1(20000, 1)
                Do
                    CONSTS.DoWait(200)
                    Application.DoEvents()
                    If FindWindowByEnum(DB_SERV, hwnd, True) Then
                        pause(100) : Exit Do
                    End If
                    If StartState <> 2 Then
                        SrcStr8 = ""
                        If SQLCLIENT Then
                            SrcStr8 = "Client"
                        ElseIf IsDbEngX Or IsDbSrvX Then
                            If SQLANY1X >= 10 Then
                                SrcStr8 = "SQL Anywhere"
                            Else
                                SrcStr8 = "Sybase Adaptive Server Anywhere"
                            End If
                        ElseIf Not DATABASE.SQLSERVER Then
                            SrcStr8 = "Sybase SQL Anywhere"
                        End If
                        If SrcStr8 <> "" Then
                            If FindWindowByEnum(SrcStr8, hwnd, True) Then
                                StartState = 1
                                If Not ASANYflag Then
                                    If SQLCLIENT Then
                                        SrcStr8 = "Startup error"
                                        ASANYflag = FindWindowByEnum(SrcStr8, hwnd, True)
                                    Else
                                        SrcStr8 = "Error"
                                        ASANYflag = FindWindowByEnum(SrcStr8, hwnd, True)
                                        If Not ASANYflag Then
                                            SrcStr8 = "Fehler"
                                            ASANYflag = FindWindowByEnum(SrcStr8, hwnd, True)
                                        End If
                                    End If
                                End If
                            ElseIf StartState = 1 Then
                                'hang on and try again
                                StartState = 2
                                If ASANYflag Then xTimer1(1000, 1) Else xTimer1(5000, 1)
                            End If
                        End If
                    End If
                    If StartState <> 1 Then
                        If xTimer1(0, 2) Then
                            MsgBoxDbg(USINGX.using1S(lg(58), DB_SERV), MsgBoxStyle.Critical)
                            GoTo L1
                        End If
                    End If
                Loop

                If DATABASE.SQLSERVER Then
                    'pause for "SQL Anywhere Startup error"
                    If IsDbSrv9 Then
                        pause(10000)
                    Else
                        pause(5000)
                    End If
                Else : Do_DbStop = True
                End If
            End If
        Else
            If Cmdline <> "" Then
                Do_DbStop = SQLCLIENT
                If Not Do_DbStop Then Do_DbStop = InStr(1, LCase(Cmdline), "rtdsk50", vbTextCompare) > 0
            End If
        End If

        Start_els5db = True
        Exit Function
L1:
        Exit Function
L2:
        MsgBox1(Cmdline & vbCrLf & vbCrLf & lg(59) & ": " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        Resume L1
    End Function

    '
    Public Sub Stop_els5db()
        Dim hwnd As Integer
        If Not Do_DbStop Then Exit Sub
        If DATABASE.USE_MSSQL OrElse DATABASE.USE_FBSQL Then Exit Sub
        On Error GoTo L1
        pause(100)
        If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Sub
        Const DBSTOP As String = "dbstop.exe -x "
        Shell((SybaseWin32Dir + DBSTOP) + DB_SERV, vbMinimizedNoFocus)

        xTimer1(1000, 1)
        Do
            pause(100)
            If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Do
            If xTimer1(0, 2) Then Exit Do
        Loop
L0:
        Exit Sub
L1:
        Resume L0
    End Sub
    '
    ' Beschreibung    : allgemeine Funktion
    ' Param. Output   : dest,recfound,moredata
    ' Param. Input    : xtable,xfield,xwhere,xorder,maxcol,maxrec,IgnoreRet
    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
                            ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, _
                            ByRef dest(,) As String, ByVal IgnoreRet As Integer, _
                            ByRef IgnoreRetDone As Boolean, _
                            ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
        Static Reading As Boolean
        Dim x1, x2, x3, nc, rc As Integer, WsqlExec4 As Boolean
        Dim WsqlExec5, WsqlExec6, WsqlExec7, WsqlExec8 As Boolean
        Dim fld() As String
        recfound = 0 : moredata = False
        If Reading Then
            MsgBox1("<Can't execute read(X)>" + vbCrLf + _
                    "<last reading from database still in progress>", MsgBoxStyle.Exclamation)
            Exit Function
        End If
        Reading = True
        If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
            xfield = DATABASE.Check_SQLSyntax(xfield)
            xwhere = DATABASE.Check_SQLSyntax(xwhere)
            If DATABASE.USE_FBSQL Then xtable = DATABASE.Check_SQLSyntax(xtable)
        End If

        Dim c As String
        c = "prepare S1 from select " & xfield
        If xtable <> "" Then c = c + " from " + xtable
        If xwhere <> "" Then c = c + " " + xwhere
        If xorder <> "" Then c = c + " " + xorder
        WsqlExec4 = DATABASE.SendWsqlExec(c, x1, 1, IgnoreRetDone) : If Not WsqlExec4 Then GoTo L1 'prepare
        WsqlExec5 = DATABASE.SendWsqlExec("DECLARE C1 CURSOR FOR S1", x1, 0, IgnoreRetDone) : If Not WsqlExec5 Then DATABASE.SendWsqlExec("DROP STATEMENT S1", x3, 0, WsqlExec8) : GoTo L1
        If IgnoreRet <> -141 Then
            WsqlExec6 = DATABASE.SendWsqlExec("OPEN C1", x1, 0, IgnoreRetDone, c) : If Not WsqlExec6 Then DATABASE.SendWsqlExec("DROP STATEMENT S1", x3, 0, WsqlExec8) : GoTo L1
        Else
            WsqlExec6 = DATABASE.SendWsqlExec("OPEN C1", x1, IgnoreRet, IgnoreRetDone) : If Not WsqlExec6 Then DATABASE.SendWsqlExec("DROP STATEMENT S1", x3, 0, WsqlExec8) : GoTo L1 'open
            If Not IgnoreRetDone Then GoTo L0
            ReadXRowsXFields = True : GoTo L1
        End If
L0:
        ReDim fld(maxcol)
        Do While True
            rc = rc + 1
            ' Past maxrec one more fetch only tells whether rows are left; its not-found is no error.
            If rc > maxrec Then rc = rc - 1 : moredata = DATABASE.FetchSqlDb(256, maxcol, fld, 1, x2, 100, WsqlExec7) : Exit Do
            If DATABASE.FetchSqlDb(256, maxcol, fld, 1, x1, IgnoreRet, IgnoreRetDone) Then
                For nc = 1 To maxcol : dest(rc, nc) = fld(nc) : Next
            Else 'EOF or Error
                If IgnoreRetDone Then x1 = 0
                rc = rc - 1 : Exit Do 'NOT-FOUND or IgnoreRet
            End If
        Loop
        DATABASE.SendWsqlExec("CLOSE C1", x2, 0, WsqlExec7)
        DATABASE.SendWsqlExec("DROP STATEMENT S1", x3, 0, WsqlExec8)
        recfound = rc : ReadXRowsXFields = (x1 = 0) And (x2 = 0) And (x3 = 0)

L1:
        Reading = False
    End Function
'
'-------------------------------------------------------
'-------VarConfig-------------------------VarConfig-----
'-------------------------------------------------------
    Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
        Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
    End Function

    Public Function Write_VarConfig(ByVal xfield As String, ByVal xvalue As String, ByVal DoCommit As Boolean) As Boolean
        Const table0 As String = "quadalin.ELS_VarConfig" : Dim p1 As String
        Dim WsqlExec1, UpdateError As Boolean

        p1 = "update " + table0 + " set " + xfield + "=" + xvalue
        WsqlExec1 = DATABASE.SQL_ExecUpdateStatement(table0, "", "", p1, 0, UpdateError, "", -1, DoCommit)

        Write_VarConfig = WsqlExec1
    End Function

    Public Function SelectNow(ByRef DbError As Boolean) As String
        Dim s As String, t As String
        If DATABASE.USE_MSSQL Then
            s = Get_Field("", "current_timestamp", "", DbError)
        ElseIf DATABASE.USE_FBSQL Then
            s = Get_Field("rdb$database", "current_timestamp", "", DbError)
        Else
            s = Get_Field("DUMMY", "now(*)", "", DbError)
        End If
        If DbError Then SelectNow = "" : Exit Function
        t = Left(s, 19)
        SelectNow = t
    End Function

    Public Function Get_CountI16(ByVal xtable As String, ByVal xwhere As String, _
                ByVal DefaultValue As Short, ByRef Get_CountError As Boolean) As Short
        Get_CountError = False
        Dim j, k1 As Integer
        Dim rc As Boolean, rd As Integer, re As Boolean, rf As Boolean
        Dim z As String(,), nx As Short
        Dim xfield, xorder As String
        xfield = "count(*)" : xorder = "" : j = 1 : k1 = 1
        ReDim z(k1, j)
        rf = ReadXRowsXFields(xtable, xfield, xwhere, xorder, j, k1, z, 100, re, rd, rc)
        If Not rf Then z = Nothing : Get_CountError = True : Get_CountI16 = DefaultValue : Exit Function
        nx = valI16(z(1, 1))
        If nx = 0 Then Get_CountI16 = DefaultValue Else Get_CountI16 = nx
        z = Nothing
    End Function

    Public Function Get_CountI(ByVal xtable As String, ByVal xwhere As String, _
                ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Get_CountError = False
        Dim j, k1 As Integer
        Dim rc As Boolean, rd As Integer, re As Boolean, rf As Boolean
        Dim z As String(,), nx As Integer
        Dim xfield, xorder As String
        xfield = "count(*)" : xorder = "" : j = 1 : k1 = 1
        ReDim z(k1, j)
        rf = ReadXRowsXFields(xtable, xfield, xwhere, xorder, j, k1, z, 100, re, rd, rc)
        If Not rf Then z = Nothing : Get_CountError = True : Get_CountI = DefaultValue : Exit Function
        nx = valI(z(1, 1))
        If nx = 0 Then Get_CountI = DefaultValue Else Get_CountI = nx
        z = Nothing
    End Function

    '2013-06-01:select value where condition
    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, _
                ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Get_ResultError = False
        Dim j, k1 As Integer
        Dim rc As Boolean, rd As Integer, re As Boolean, rf As Boolean
        Dim z As String(,), nx As Integer
        Dim xorder As String
        xorder = "" : j = 1 : k1 = 1
        ReDim z(k1, j)
        rf = ReadXRowsXFields(xtable, xfield, xwhere, xorder, j, k1, z, 100, re, rd, rc)
        If Not rf Then z = Nothing : Get_ResultError = True : Exit Function
        nx = valI(z(1, 1))
        Get_Result = nx
        z = Nothing
    End Function

    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, _
                ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
        Get_FieldError = False
        Dim j, k1 As Integer
        Dim rc As Boolean, rd As Integer, re As Boolean, rf As Boolean
        Dim z As String(,), nx As String
        Dim xorder As String
        xorder = "" : j = 1 : k1 = 1
        ReDim z(k1, j)
        rf = ReadXRowsXFields(xtable, xfield, xwhere, xorder, j, k1, z, 100, re, rd, rc)
        If Not rf Then z = Nothing : Get_FieldError = True : Return ""
        nx = z(1, 1) : z = Nothing : Get_Field = nx
    End Function
    '
    ' Rueckkehrwert   : FALSE if error
    Private xLineCount As Integer, LineArray() As Integer
    Private Function Read_Lines() As Boolean
        Const xtable1 As String = "quadalin.Lines"
        Const xwhere1 As String = "where LineNr >0"
        Dim Exec1, Exec2 As Boolean, z As Integer
        Dim NotFound, MoreData As Boolean, r3, t1 As Integer
        Dim xLine8 As String(,)
        xLineCount = Get_CountI16(xtable1, xwhere1, 1, Exec1) : If Exec1 Then Return False
        z = MaxI(xLineCount, 1) : ReDim LineArray(z)
        '
        Dim ts1, ts2, ts3 As String
        ts1 = "LineNr" : ts2 = "order by LineNr"
        ts3 = "quadalin.Lines"
        t1 = 1
        ReDim xLine8(z, t1)
        If Not ReadXRowsXFields(ts3, ts1, xwhere1, ts2, t1, z, xLine8, _
                100, NotFound, r3, MoreData) Then xLine8 = Nothing : GoTo L1
        '
        Dim i As Integer
        For i = 1 To r3 : LineArray(i) = valI16(xLine8(i, 1)) : Next
        xLine8 = Nothing
        Exec2 = True
L1:
        Read_Lines = Exec2
    End Function
    '
    Public Function Send_OnlineCmd(ByVal kommando As String, ByVal DoCommit As Boolean) As Boolean
        Const table0 As String = "quadalin.OnlineCmd" : Dim ok As Boolean
        Dim WsqlExec1, WsqlExec2 As Boolean
        Dim i, a, AnlageNr, MandantNr As Integer, p2 As String, Ed1 As Boolean
        a = 3
        Select Case kommando
            Case "ED" : a = 1
            Case "ED1" : Ed1 = True : a = 1
            Case Else
                MsgBoxDbg("Unknown command " + ("""" + (kommando + """")) + " in function Send_OnlineCmd", _
                MsgBoxStyle.Exclamation, "EVTEXPORT <Internal error>")
                ok = True : GoTo L0
        End Select
        If Not Read_Lines() Then ok = True : GoTo L0
        If Ed1 Then xLineCount = 1 : kommando = "ED"
        For i = 1 To xLineCount
            Dim t1 As String
            If DATABASE.USE_MSSQL Then t1 = "" Else t1 = "null,"
            t1 = t1 & a & "," & LineArray(i) & ",now(*),'" & kommando & "',"
            t1 = t1 & AnlageNr & ","
            t1 = t1 & MandantNr & ","
            t1 = t1 & "null"
            p2 = USINGX.using2S("insert into # values(#)", table0, t1)
            WsqlExec2 = DATABASE.SQL_ExecInsertStatement("Online-Kommando", "", p2, 0, WsqlExec1, "", -1, False) 'append error
            If Not WsqlExec2 Then ok = True : Exit For
        Next
L0:
        If ok Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit AndAlso Not DATABASE.Commit() Then
            DATABASE.Rollback()
        Else
            Send_OnlineCmd = True
        End If
    End Function

    Public Function Display_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String, ByVal xFctName As String, _
                    Optional ByVal AdditionalInfo As String = "", Optional ByVal AskForContinue As Boolean = False) As Boolean
        Dim code As Integer, descr As String, src As String, t1 As String, t2 As String
        code = ErrObj.Number
        descr = ErrObj.Description
        src = ErrObj.Source
        t1 = Hex(code)
        If Len(t1) > 4 Then
            If t1 = "80131500" Then
                If IsNumeric(src) Then
                    code = valI(src)
                End If
                code = code And 65535
            ElseIf Left(t1, 4) = "8004" Then
                code = code And 65535
            End If
        End If
        t1 = Format2("0x" & Hex(code), code)
        t2 = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then t2 = t2 & "(" & AdditionalInfo & ")" Else t2 = t2 & "()"
        t2 = t2 & vbCrLf & vbCrLf
        t2 = t2 & USINGX.using1S(lg(60), t1) & vbCrLf
        t2 = t2 & descr
        If Not AskForContinue Then MsgBoxDbg(t2, MsgBoxStyle.Exclamation) : Exit Function
        t2 = t2 & vbCrLf & vbCrLf
        t2 = t2 & lg(61)
        Display_ErrMsg = MsgBoxDbg(t2, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes
    End Function
    '
    Public Sub AddBS(ByRef f As String)
        If f = "" Then Exit Sub
        If Right(f, 1) <> "\" Then f = f + "\"
    End Sub

    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then Return ""
        If Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f + "\"
        End If
    End Function
    ' Param. Input    : Inifile,section,SearchString,DefaultString
    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, _
        ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim sect As String, key As String
        Dim deflt As String, buf As String, bufsiz As Integer
        Dim inif As String, Result As Integer
        sect = section + Chr(0)
        key = SearchString + Chr(0)
        deflt = DefaultString + Chr(0)
        bufsiz = 256 : buf = New String(Chr(0), bufsiz)
        inif = Inifile + Chr(0)
        Result = CONSTS.GetPrivateProfileString(sect, key, deflt, buf, bufsiz, inif)
        SearchIniString = Mid(buf, 1, Result)
    End Function

    ' Rueckkehrwert   : TRUE if Filename exists
    ' Param. Input    : Filename
    Public Function FileExists(ByVal Filename As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim Fnr As Integer, msg1, msg2, fehler As String
        Fnr = FreeFile()
        On Error GoTo L1
        FileOpen(Fnr, Filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(Fnr) : FileExists = True
L0:
        Exit Function
L1:
        If DisplayErrMsg Then
            msg1 = CStr(Err.Number)
            msg2 = Err.Description
            fehler = AddChr34(Filename) + vbCrLf + vbCrLf
            fehler = fehler + USINGX.using1S(lg(60), msg1) + vbCrLf + msg2
            MsgBoxDbg(fehler, MsgBoxStyle.Exclamation)
        End If
        Resume L0
    End Function

    ' Param. Input    : nr (if 0, all are checked)
    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
        SybaseWin32Dir = ""
        Dim a As String, sbwd As String, b As String
        Dim k As Integer, lo, hi As Integer
        If nr = 0 Then lo = 8 : hi = 9 Else lo = nr : hi = nr
        For k = lo To hi
            a = USINGX.using1I("ASANY#", k)
            Dim t As String
            t = Environ(a)
            If t <> "" Then
                sbwd = t + "\win32\"
                b = sbwd + "dbbackup.exe"
                If FileExists(b, False) Then
                    b = sbwd + "dbstop.exe"
                    If FileExists(b, False) Then SybaseWin32Dir = sbwd : Exit Sub
                End If
            End If
        Next k
    End Sub

    ' Param. Input    : nr (if 0, all are checked)
    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        SybaseWin32Dir = ""
        Dim a As String, sbwd As String, b As String
        Dim k As Integer, lo, hi As Integer
        If nr = 0 Then lo = 18 : hi = 10 Else lo = nr : hi = nr
        For k = lo To hi Step -1 : a = USINGX.using1I("SQLANY#", k)
            Dim t As String
            t = Environ(a) : If t Is Nothing Then t = ""
            If t = "" And nr = 12 Then
                t = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
                If t = "" Then t = AppDir + "sqlany12"
                SQLANY1201_OEM = True
            End If
            If t <> "" Then
                If k = 10 Then sbwd = t + "\win32\" Else sbwd = t + "\Bin32\"
                b = sbwd + "dbbackup.exe"
                If FileExists(b, False) Then
                    b = sbwd + "dbstop.exe"
                    If FileExists(b, False) Then _
                        SybaseWin32Dir = sbwd : SQLANY1X = k : Exit Sub
                End If
            End If
        Next k
    End Sub

    Public Function MainInit() As Boolean
        Dim Buf0 As Short, Atmx As String
        Dim k1 As Integer
        Dim msginitdir As New VB6.FixedLengthString(2)
        Dim p As String, cmdline As String, z() As String, atom As Integer
        cmdline = UCase(Command())
        If cmdline = "TESTDEBUG_V5" Then 'release-dbg
            DO_DEBUGMODE = True
            Atmx = "SZTWV93625" + vbNullChar : atom = CONSTS.GlobalAddAtom(Atmx)
            cmdline = ("DIR=D:\VB-NET2\ELS5\;") + "USER=DOM;MODE=!AUTO"
            AppDir = "D:\VB-NET2\els5"
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If
        AppTitle = "EVTEXPORT"

        ChDrive(AppDir)
        ChDir(AppDir)
        AddBS(AppDir) : ELS5_IniFile = AppDir & "els5.ini"
        bediener = "quadalin"
        DO_AUTOMODE = False
        z = Split(cmdline, ";", , vbTextCompare)
        For k1 = 0 To UBound(z)
            atom = InStr(1, z(k1), "DIR=", vbTextCompare)
            If atom = 1 Then ELS5_IniFile = Mid(z(k1), 5) & "els5.ini"
            atom = InStr(1, z(k1), "USER=", vbTextCompare)
            If atom = 1 Then bediener = Mid(z(k1), 6)
            atom = InStr(1, z(k1), "MODE=", vbTextCompare)
            If atom = 1 Then DO_AUTOMODE = StrEqual(Mid(z(k1), 6), "AUTO")
            atom = InStr(1, z(k1), "ATOM=", vbTextCompare)
            If atom = 1 AndAlso StrEqual(Mid(z(k1), 6), "SZTWV93625") Then _
                Atmx = "SZTWV93625" + vbNullChar : atom = CONSTS.GlobalAddAtom(Atmx)
        Next k1

        msginitdir.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
        Select Case msginitdir.Value
            Case "UK" : xLG_PG = 2
            Case "NL" : xLG_PG = 3
            Case "FR" : xLG_PG = 4
            Case "SP" : xLG_PG = 5
            Case "IT" : xLG_PG = 6
            Case Else : msginitdir.Value = "GR" : xLG_PG = 1
        End Select
        Dim file1 As String
        file1 = AppDir + "evt5-export.lg"
        If Not FileExists(file1, False) Then
            Select Case msginitdir.Value
                Case "GR" : p = USINGX.using1S("Textfile: # nicht gefunden !", file1)
                Case Else : p = USINGX.using1S("Language file: # not found !", file1)
            End Select
            MsgBox(p, MsgBoxStyle.Critical, AppTitle) : Exit Function
        End If
        If Not LOAD_LG.LoadTextFile(file1, msginitdir.Value, MAX_SZ) Then Exit Function

        If Not FileExists(ELS5_IniFile, True) Then Exit Function
        Dim Window_Caption_8, s8 As String, hwnd, rc As Integer
        Window_Caption_8 = "ELS5 " & (lg(1) & " - ")
        If FindWindowByEnum(Window_Caption_8, hwnd, False) Then
            If Not DO_AUTOMODE Then
                If CONSTS.IsIconic(hwnd) <> 0 Then rc = CONSTS.ShowWindow(hwnd, 9) Else rc = CONSTS.ShowWindow(hwnd, 5) ' SW_RESTORE / SW_SHOW
                If rc <> 0 Then CONSTS.SetForegroundWindow(hwnd)
            End If
            Exit Function
        End If
        AppTitle = "ELS5 " + lg(1)
        Atmx = "SZTWV93625" + vbNullChar : Buf0 = CONSTS.GlobalFindAtom(Atmx)
        If Buf0 = 0 Then
            s8 = USINGX.using1S(lg(62), AppTitle)
            MsgBox1(s8, MsgBoxStyle.Critical)
            Exit Function
        End If
        CONSTS.GlobalDeleteAtom(Buf0)

        If Not Start_els5db() Then Exit Function

        'on user FBSQL=domelsdba
        If DATABASE.USE_FBSQL AndAlso bediener = "quadalin" Then bediener = "DOMELSDBA"

        If DATABASE.ConnectAsQuadalin() Then
            If Check_Online2() Then Return True
            DATABASE.DisconnectQuadalin()
        End If
        Stop_els5db()
    End Function
    ' Param. Input    : Inifile,section,KeyString,WriteString
    Public Function WriteIniString(ByVal Inifile As String, ByVal section As String, _
        ByVal KeyString As String, ByVal WriteString As String) As Boolean
        Dim sect As String, key As String
        Dim str As String, inif As String, Result As Integer
        sect = section + Chr(0)
        key = KeyString + Chr(0)
        str = WriteString + Chr(0)
        inif = Inifile + Chr(0)
        Result = CONSTS.WritePrivateProfileString(sect, key, str, inif)
        WriteIniString = Result <> 0

    End Function
    ' Param. Input    : xText
    Public Sub WriteLogFileX(ByVal xText As String)
        Dim i As Integer
        If xText = "" Then Exit Sub
        If LogStartInfoDone = False Then LogStartInfoDone = True : _
            WriteLogFile(StringS("-", 76), False)
        If InStr(1, xText, vbCrLf, vbTextCompare) = 0 Then
            WriteLogFile(xText) : Exit Sub
        End If
        Dim arr() As String
        arr = Split(xText, vbCrLf, , vbTextCompare)
        For i = 0 To UBound(arr)
            If arr(i) <> "" Then WriteLogFile(arr(i))
        Next i
    End Sub

    ' Param. Input    : xText,IncludeDateTime
    Public Sub WriteLogFile(ByVal xText As String, Optional ByVal IncludeDateTime As Boolean = True)
        Dim outfile1, d1, da, tm As String, fnr As Integer
        outfile1 = AppDir & "evtexport.txt"
        On Error Resume Next
        fnr = FreeFile()
        FileOpen(fnr, outfile1, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        If IncludeDateTime Then
            da = DateString ' "mm-dd-yyyy"
            d1 = Mid(da, 4, 2) + "." + (Mid(da, 1, 2) + ("." + Mid(da, 7, 4)))
            tm = Mid(TimeString, 1, 5)
            Print(fnr, d1 & " " & tm & " : ")
        End If
        PrintLine(fnr, xText)
        FileClose(fnr)
    End Sub

    Public Sub WriteDebugFile(ByVal xText As String)
        Dim outfile1, d1, da, tm As String, fnr As Integer
        outfile1 = AppDir & "evtexport.err"
        da = DateString ' "mm-dd-yyyy"
        d1 = Mid(da, 4, 2) & "." & (Mid(da, 1, 2) & ("." & Mid(da, 7, 4)))
        tm = Mid(TimeString, 1, 5)
        On Error Resume Next
        fnr = FreeFile()
        FileOpen(fnr, outfile1, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        PrintLine(fnr, StringS("-", 15) & " " & d1 & " " & tm & " " & StringS("-", 15))
        PrintLine(fnr, xText) : PrintLine(fnr, StringS("-", 48))
        FileClose(fnr)
    End Sub
    ' Beschreibung    : MsgBox mit Ausgabe in eine internes file
    Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        WriteDebugFile(xText)
        If xCaption = "" Then MsgBoxDbg = MsgBox1(xText, xType) Else MsgBoxDbg = MsgBox1(xText, xType, xCaption)
    End Function

    Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Application.DoEvents()
        Dim xCrit, xQuestion As Boolean
        xCrit = (xType And MsgBoxStyle.Critical) = MsgBoxStyle.Critical Or (xType And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation
        xQuestion = (xType And MsgBoxStyle.Question) = MsgBoxStyle.Question
        '--------------------------------------------------------------
        If DO_AUTOMODE Then
            WriteLogFileX(xText)
            If xQuestion Then MsgBox1 = MsgBoxResult.No : Exit Function
        Else
            If xCrit Then WriteLogFileX(xText)
            If xCaption = "" Then MsgBox1 = MsgBox(xText, xType) Else MsgBox1 = MsgBox(xText, xType, xCaption)
        End If
        '--------------------------------------------------------------
    End Function
    '
    ' Rueckkehrwert   : TRUE if successful, not locked
    Private Function Check_Online2() As Boolean
        Dim table0 As String = "quadalin.VELS_Config"
        Dim Exec1 As Boolean,
                msg1 As String, tzo As String, k1, k2 As Integer
        Dim NotFound, MoreData As Boolean, r3 As Integer
        Dim Result2(,) As String, join0, field0, p2 As String
        field0 = "Optionen,Kunden_SerienNr,Max_Mandanten"
        join0 = "" : p2 = "" : k1 = 1 : k2 = 3
        ReDim Result2(k1, k2)
        If Not ReadXRowsXFields(table0, field0, join0, p2, k2, k1, Result2, _
                0, NotFound, r3, MoreData) Then Result2 = Nothing : GoTo L0
        If r3 = 0 Then
            table0 = "ELS_Config" : MsgBox1(USINGX.using1S(lg(63), table0), MsgBoxStyle.Critical)
            Result2 = Nothing : GoTo L0
        End If
        OPTIONEN = valI(Result2(1, 1))
        If (OPTIONEN And 2) = 0 Then
            msg1 = lg(64) : tzo = USINGX.using1S(lg(65), AppTitle)
            Result2 = Nothing : MsgBox1(msg1 + vbCrLf + tzo, MsgBoxStyle.Exclamation)
            GoTo L0
        End If
        Dim i As Integer
        i = InStr(1, Result2(1, 2), "-", vbTextCompare)
        If i > 7 Then
            Dim t As String : t = Mid(Result2(1, 2), 1, i - 5) : ANLAGEN_NR = valHexStrI(t)
        End If
        MAX_MANDANT = valI(Result2(1, 3)) : Result2 = Nothing : Exec1 = True
L0:     Check_Online2 = Exec1
    End Function
    '
    ' Rueckkehrwert   : TRUE if successful
    ' Param. Input    : uid
    Public Function Check_User(ByVal uid As String) As Boolean
        Const table0 As String = "quadalin.VUsers"
        Dim k1, k2 As Integer, field0 As String
        Dim NotFound, MoreData As Boolean, r3 As Integer
        Dim Result2(,) As String, join0, p2 As String
        k1 = 1 : k2 = 4 : ReDim Result2(k1, k2)
        field0 = "Beschreibung,Zugriffsrechte,MandantNr,MNDT_Beschreibung"
        join0 = USINGX.using1S("where user_name='#'", Replace(uid, "'", "''")) : p2 = ""
        If Not ReadXRowsXFields(table0, field0, join0, p2, k2, k1, Result2, _
                100, NotFound, r3, MoreData) Then Result2 = Nothing : GoTo L0
        'NoDataWarning if not found
        If r3 = 0 Then
            Beep()
            MsgBoxDbg(USINGX.using2S(lg(66), join0, DATABASE.Remove_QuadaLin(table0)), MsgBoxStyle.Critical)
            If Not UserIsDBA Then Result2 = Nothing : GoTo L0
            Result2(1, 3) = "-1" : Result2(1, 4) = "<Unknown User>"
        End If
        Check_User = True
L0:     Exit Function
    End Function
    '
    ' Rueckkehrwert   : FALSE if error
    Public Function Read_EventDesc() As Boolean
        Const table1 As String = "quadalin.Ereignis_Nummern"
        Dim Exec1 As Boolean, i, EreignisNr As Integer
        Dim NotFound, MoreData As Boolean, r3, EreignisAnz As Integer
        Dim Result3(,) As String
        EreignisAnz = Get_CountI(table1, "", 0, Exec1) : If Exec1 Then Return False
        If EreignisAnz = 0 Then _
            MsgBox1(lg(67), MsgBoxStyle.Critical) : Result3 = Nothing : GoTo L0
        '
        Dim pjoin0, tf As String, tl As String
        pjoin0 = "" : tf = "" : tl = USINGX.using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_PG)
        i = 0
        ReDim Result3(EreignisAnz, 3)
        If Not ReadXRowsXFields(table1, tl, pjoin0, tf, 3, EreignisAnz, _
                Result3, i, NotFound, r3, MoreData) Then Result3 = Nothing : GoTo L0
        System.Array.Clear(xEventDesc, 0, xEventDesc.Length)
        Dim MID_REPLACE As String
        MID_REPLACE = DATABASE.CheckSql(lg(68))
        For i = 0 To 299 : xLogNr(i) = -1 : Next
        For i = 1 To r3
            EreignisNr = valI(Result3(i, 1)) : Dim SearchStr, OutPuTstr As String
            Select Case EreignisNr
                Case 0 To 299
                    SearchStr = "$(MID)"
                    If InStr(1, Result3(i, 2), SearchStr, vbTextCompare) > 0 Then
                        OutPuTstr = Replace(Result3(i, 2), SearchStr, MID_REPLACE, , 1, vbTextCompare)
                    Else : OutPuTstr = Result3(i, 2)
                    End If
                    Select Case EreignisNr
                        Case 4
                        Case Else 'EreignisNr
                            xEventDesc(EreignisNr) = OutPuTstr : xLogNr(EreignisNr) = valI16(Result3(i, 3))
                    End Select
                Case Else
                    MsgBox1(USINGX.using2S(lg(69), CStr(EreignisNr), Result3(i, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next
        Result3 = Nothing : Read_EventDesc = True
L0:
    End Function

End Module
