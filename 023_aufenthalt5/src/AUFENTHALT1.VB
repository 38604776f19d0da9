Module AUFENTHALT1
    Public Const MAX_SZ = 37
    Public lg(37) As String   'Sprachabhaengige Textstrings
    Public Const TIMER_START = 1      'Constants for Timer-function
    Public Const TIMER_DONE = 2

    Public Const LG_GR = 1            'Wert in lg.ini
    Public Const LG_UK = 2
    Public Const LG_NL = 3
    Public Const LG_FR = 4
    Public Const LG_SP = 5
    Public Const LG_IT = 6
    Public xLG_PG As Integer          'Eingestellte Sprache

    Public AppTitle As String         'Bezeichnung des Programms

    Public AppDir As String           'Arbeitsverzeichnisse
    Public AufenthaltLogFile As String = ""
    Public SybaseWin32Dir As String

    Public ELS5_IniFile As String

    Public DB_SERV As String
    Public DB_START As String
    Public SQLCLIENT As Boolean
    Public SQLANY1X As Boolean          '<added 01.11.2017>

    Public Do_DbStop As Boolean
    Public CancelRequest As Boolean
    Public DO_DEBUGMODE As Boolean

    Private WindowCaption As String
    Private WindowHWnd As Integer

    Public Function MsgBox1(ByVal msg As String, ByVal mbs As MsgBoxStyle, Optional ByVal xtitle As String = "") As MsgBoxResult
        Application.DoEvents()
        If xtitle = "" Then xtitle = AppTitle
        MsgBox1 = MsgBox(msg, mbs, xtitle)
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Return (New String(c, count))
    End Function

    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        Return (New String(CChar(c), count))
    End Function


    Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        Dim t As String

        t = Right$(StringS("0", stellen) & x, stellen)
        str0 = t

    End Function

    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function


    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String

        Dim t As String

        t = Right$(StringS("0", stellen) & Hex$(x), stellen)
        hex0 = t

    End Function

    Public Function valHexStrB(ByVal v As String) As Byte

        On Error GoTo HEXERR
        valHexStrB = CByte("&H" & v)
        On Error GoTo 0

        Exit Function

HEXERR:

        If v = "" Or v = "&H" Then
            Resume Next
        End If

        If DO_DEBUGMODE Then
            MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)

        End If

        Resume Next

    End Function

    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer

        ' This routine will be called from Win32 for each window
        ' Check to see if this window is our main Window
        '
        Dim WindowCaptionLength As Integer
        WindowCaptionLength = GetWindowTextLength(hwnd)
        Dim ncStr As String

        If WindowCaptionLength > 0 Then
            WindowCaptionLength += 1                    ' Apparently includes reserved Null byte

            ncStr = New String(vbNullChar, WindowCaptionLength)
            WindowCaptionLength = GetWindowText(hwnd, ncStr, WindowCaptionLength)
            If WindowCaptionLength > 0 Then
                Dim enumStr As String = Mid$(ncStr, 1, WindowCaptionLength)
                Dim i As Integer = InStr(1, enumStr, WindowCaption, CompareMethod.Text)

                If i > 0 Then
                    Dim hit As Boolean
                    If ProcID = 1111 Then
                        Dim lwc As Integer = Len(WindowCaption)
                        hit = (i = 1 And WindowCaptionLength = lwc)

                        If Not (hit) Then
                            hit = Mid$(enumStr, lwc + 1, 27) = " - Adaptive Server Anywhere"
                        End If
                        If Not (hit) Then
                            hit = Mid$(enumStr, lwc + 1, 15) = " - SQL Anywhere"
                        End If

                        If Not (hit) And (i = 1) Then
                            hit = InStr(lwc + 1, enumStr, "SQL Anywhere", CompareMethod.Text) > 0
                        End If

                    Else
                        hit = True
                    End If

                    If (hit) Then
                        WindowHWnd = hwnd
                        Return 0
                    End If

                End If

            End If

        End If

        Return 1

    End Function


    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        ' For scanning all windows - use enumFunction pointer
        '

        WindowCaption = wCaption
        WindowHWnd = 0
        Dim IdProc As Integer

        If FindOnly Then
            IdProc = 1111
        Else
            IdProc = 1234
        End If

        If EnumWindows(AddressOf EnumWindowsProc, IdProc) = 0 Then

            If WindowHWnd <> 0 Then

                hwnd = WindowHWnd
                FindWindowByEnum = True

            End If

        End If

    End Function

    Public Function Get_LongDate() As String

        On Error Resume Next
        Get_LongDate = Microsoft.VisualBasic.Compatibility.VB6.Format(Today, "Long Date")
        On Error GoTo 0

    End Function

    Public Sub SetSelText(ByVal t As TextBox)

        Dim n As Integer

        n = Len(t.Text)
        If n <> t.SelectionLength Then
            t.SelectionStart = 0
            t.SelectionLength = n
        End If

    End Sub


    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String

        Format2 = s1 & " (" & s2 & ")"

    End Function


    Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, ByRef IsLocked As Boolean) As Boolean

        ' THIS FUNCTION ONLY RETURNS TRUE IF WE FOUND THE
        ' FILE OR IF THE FILE EXISTS BUT IS LOCKED '
        ' OTHER ERRORS RETURN FALSE AND DISPLAY THE ERROR MESSAGE BOX '
        ' IF REQUESTED '
        ' LOCKED FILES DON'T CAUSE ERROR MESSAGES TO BE DISPLAYED '

        Dim fnum As Integer
        Dim msg As String

        IsLocked = False
        If Trim(filename) = "" Then
            Exit Function
        End If

        fnum = FreeFile()

        On Error GoTo FileExistsError

        FileOpen(fnum, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(fnum)

        FileExists = True
FileExistsExit:
        Exit Function

FileExistsError:

        Select Case (Err.Number)
            Case 53
                ' FILE NOT FOUND ERROR '
                If (DisplayErrMsg) Then
                    Beep()
                    MsgBox(using1S(lg(16), filename), MsgBoxStyle.Exclamation)
                End If

            Case 70
                ' FILE LOCKED ERROR '
                IsLocked = True
                FileExists = True

            Case Else
                ' OTHER ERROR IN ACCESSING FILE '
                If (DisplayErrMsg) Then
                    Beep()
                    msg = Format2(CStr(Err.Number), Err.Description)
                    MsgBox(using2S(lg(17), msg, filename), MsgBoxStyle.Exclamation)
                End If
        End Select

        Resume FileExistsExit

    End Function
    Public Function Extract_Pathname(ByVal f As String) As String

        Dim i As Integer

        For i = Len(f) To 1 Step -1
            If Mid$(f, i, 1) = "\" Then
                If i > 1 Then
                    Extract_Pathname = Mid$(f, 1, i - 1)
                Else
                    Extract_Pathname = ""
                End If
                Exit Function
            End If
        Next
        Extract_Pathname = ""

    End Function

    Public Sub pause(ByVal msec As Integer)

        PauseTimer(msec, TIMER_START)

        While Not PauseTimer(0, TIMER_DONE)
            Application.DoEvents()
        End While

    End Sub

    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Static s1 As Integer
        Static s2 As Integer
        Dim lt As Integer
        Select Case mode

            Case TIMER_START
                s1 = DateAndTime.Timer * 100
                s2 = msec \ 10
            Case TIMER_DONE
                lt = DateAndTime.Timer * 100
                If (s1 > lt) Or ((lt - s1) > s2) Then
                    s2 = 0
                    PauseTimer = True
                End If
        End Select

    End Function

    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Static s3 As Integer
        Static s4 As Integer
        Dim lt As Integer

        Select Case mode

            Case TIMER_START
                s3 = DateAndTime.Timer * 100
                s4 = msec \ 10
            Case TIMER_DONE
                lt = DateAndTime.Timer * 100
                If (s3 > lt) Or ((lt - s3) > s4) Then
                    s4 = 0
                    xTimer1 = True
                End If
        End Select

    End Function

    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Static s5 As Integer
        Static s6 As Integer
        Dim lt As Integer

        Select Case mode

            Case TIMER_START
                s5 = DateAndTime.Timer * 100
                s6 = msec \ 10
            Case TIMER_DONE
                lt = DateAndTime.Timer * 100
                If (s5 > lt) Or ((lt - s5) > s6) Then
                    s6 = 0
                    xTimer2 = True
                End If
        End Select

    End Function

    Private Function SelectFbServerName(ByVal FbDbName As String) As String

        Dim i1, i2 As Integer

        If USE_FBSQL Then
            '<15.02.2022 20:15>
            i1 = InStr(1, FbDbName, ":", CompareMethod.Text)
            i2 = InStr(1, FbDbName, ":\", CompareMethod.Text)
            If (i1 < i2) And (i1 > 1) Then
                SelectFbServerName = Mid$(FbDbName, 1, i1 - 1)
            Else
                SelectFbServerName = ""
            End If
            '</15.02.2022 20:15>

        Else
            SelectFbServerName = ""

        End If

    End Function


    Public Function Start_els5db() As Boolean

        Dim pos2 As Integer
        Dim i As Integer
        Dim npos As Integer
        Dim s As String
        Dim t As String
        Dim p As String
        Dim SqlStartStr() As String
        Dim WhWndHndl As Integer
        Dim ExecState As Integer
        Dim IsLocked As Boolean
        Dim foundsrv As Boolean
        Dim rstart As String
        Dim dstart As String
        Dim i_dbsrv As Boolean
        Dim i_dbeng As Boolean
        Dim n_dbsrv As Boolean
        Dim n_dbeng As Boolean

        Do_DbStop = False

        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = False

        If Not FileExists(ELS5_IniFile, True, IsLocked) Then
            Exit Function
        End If

        t = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
        If t <> "" Then
            DB_SERV = t
            DB_START = DB_SERV & ":els5"
        End If

        p = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
        If p = "" Then
            t = using1S(lg(31), ELS5_IniFile) & vbCrLf
            t = t & using2S(lg(32), "SQLstart", DB_SERV)
            MsgBox(t, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        USE_ODBC = (InStr(1, p, "$(ODBC)", CompareMethod.Text) > 0)

        If USE_ODBC Then
            t = Replace(p, "$(ODBC)", "", 1, 1, CompareMethod.Text)
            p = Trim(t)

            USE_MSSQL = StrEqual(Mid$(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid$(DB_START, 1, 5), "FBSQL")

            If USE_MSSQL Or USE_FBSQL Then

                SQLSERVER = (InStr(1, p, "$(SERVER)", CompareMethod.Text) = 1)
                If SQLSERVER Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If

                If USE_FBSQL Then

                    pos2 = InStr(1, p, "$(DBNAME)", CompareMethod.Text)
                    If pos2 > 0 Then
                        t = Trim(Mid$(p, pos2 + 9))
                        FB_DBNAME = t

                        If SQLSERVER Then
                            t = SelectFbServerName(FB_DBNAME)
                            If (t <> "") AndAlso StrUnEqual(t, "LocalHost") Then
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

            SQLCLIENT = (InStr(1, p, "$(CLIENT)", CompareMethod.Text) > 0)
            If SQLCLIENT Then
                Return True
            End If

        End If

        '<11.06.2010 12:35>
        SqlStartStr = Split(p, " ", -1, CompareMethod.Text)
        '</11.06.2010 12:35>
        If UBound(SqlStartStr) = -1 Then
            Return True
        End If

        t = LCase(SqlStartStr(0))               '<17.01.2007 07:19>

        '<11.06.2010 12:35>
        s = Replace(p, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
        If s <> "" Then
            p = s
        End If
        '</11.06.2010 12:35>

        SQLCLIENT = (InStr(1, LCase(p), "dbclient", CompareMethod.Text) > 0)

        If Not SQLCLIENT Then

            SQLCLIENT = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1")

            If Not SQLCLIENT Then

                '<17.01.2007 07:19>
                i_dbsrv = (InStr(1, t, "dbsrv50", CompareMethod.Text) > 0)
                i_dbeng = (InStr(1, t, "dbeng50", CompareMethod.Text) > 0)
                Dim i_rtdsk As Boolean = (InStr(1, t, "rtdsk50", CompareMethod.Text) > 0)

                If Not (i_dbsrv Or i_dbeng Or i_rtdsk) Then

                    For npos = 18 To 8 Step -1                '<09.08.2007 16:41>

                        rstart = using1I("dbeng#", npos)
                        dstart = using1I("dbsrv#", npos)

                        n_dbeng = (InStr(1, t, rstart, CompareMethod.Text) > 0)
                        n_dbsrv = (InStr(1, t, dstart, CompareMethod.Text) > 0)

                        If n_dbeng Or n_dbsrv Then
                            If npos < 10 Then                                   'asany9  or sybase89
                                Check_Sybase89Win32Dir(npos)
                            Else
                                Check_SqlAny1xWin32Dir(npos)
                            End If
                            Exit For
                        End If

                    Next

                End If
                '</17.01.2007 07:19>

                SQLSERVER = i_dbsrv Or n_dbsrv
                '<18.10.2007 18:24>
                If Not SQLSERVER Then
                    SQLSERVER = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1")
                End If
                '</18.10.2007 18:24>
            End If

        End If
        If Not FindWindowByEnum(DB_SERV, WhWndHndl, True) Then

            '<17.01.2007 07:19>
            If SQLSERVER Then

                Check_ASANYservice(i)

                If ASANYServiceFound Then
                    Return True
                End If

            End If
            '</17.01.2007 07:19>

            '-----------------------------------------------------------
            '          STARTEN   SQLSERVERS / CLIENTS
            '-----------------------------------------------------------
            If p <> "" Then
                ' START A NEW INSTANCE FOR SQLSERVER /CLIENT


                On Error GoTo ErrShell
                '<11.06.2010 12:55>
                Shell(p, vbMinimizedNoFocus)
                '</11.06.2010 12:55>
                On Error GoTo 0

                ' Note: ExecState can have the following values:
                ' 0 = Started, 1 = Still Running, 2 = Terminated
                xTimer1(20000, TIMER_START)

                Do
                    pause(200)

                    If FindWindowByEnum(DB_SERV, WhWndHndl, True) Then

                        ExecState = 0
                        pause(100)
                        GoTo Cont1

                    End If

                    If ExecState <> 2 Then
                        t = ""

                        If SQLCLIENT Then
                            t = "Client"
                        Else
                            If n_dbeng Or n_dbsrv Then
                                If SQLANY1X Then
                                    t = "SQL Anywhere"
                                Else
                                    t = "Sybase Adaptive Server Anywhere"
                                End If
                            Else
                                If Not SQLSERVER Then
                                    t = "Sybase SQL Anywhere"
                                End If
                            End If
                        End If

                        If t <> "" Then
                            If FindWindowByEnum(t, WhWndHndl, True) Then

                                ExecState = 1

                                If Not foundsrv Then

                                    If SQLCLIENT Then
                                        t = "Startup error"
                                        foundsrv = FindWindowByEnum(t, WhWndHndl, True)
                                    Else
                                        t = "Error"
                                        foundsrv = FindWindowByEnum(t, WhWndHndl, True)
                                        If Not foundsrv Then
                                            t = "Fehler"
                                            foundsrv = FindWindowByEnum(t, WhWndHndl, True)
                                        End If
                                    End If

                                End If
                            Else
                                If ExecState = 1 Then

                                    ExecState = 2

                                    If foundsrv Then
                                        xTimer1(1000, TIMER_START)
                                    Else
                                        xTimer1(5000, TIMER_START)
                                    End If

                                End If

                            End If

                        End If

                    End If

                Loop While ExecState = 1 OrElse (Not xTimer1(0, TIMER_DONE))

                '<24.07.2009 14:09>
                MsgBox(using1S(lg(33), DB_SERV), MsgBoxStyle.Critical)
                Exit Function
                '</24.07.2009 14:09>
Cont1:

                If SQLSERVER Then

                    '<17.01.2007 07:19>
                    If i_dbsrv Then
                        pause(10000)
                    Else
                        pause(5000)
                    End If
                    '</17.01.2007 07:19>
                Else
                    Do_DbStop = 1
                End If
            End If
        Else
            ' dbextract  restarts could use same instance without creating a new one
            If p <> "" Then
                Do_DbStop = SQLCLIENT       '<17.01.2007 07:19>
                If Not Do_DbStop Then
                    Do_DbStop = InStr(1, LCase(p), "rtdsk50", CompareMethod.Text) > 0  '<17.01.2007 07:19>
                End If
            End If

        End If

        Return True

ShellExit:
        Exit Function

ErrShell:
        MsgBox(p & vbCrLf & vbCrLf & lg(34) & ": " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)

        Resume ShellExit

    End Function



    Public Sub Stop_els5db()

        Dim s As String
        Dim WhWndHndl As Integer               '<01.02.2007 15:31>

        If Do_DbStop Then

            On Error GoTo Err_Stop
            Dim ExecState As Integer

            ' WAIT FOR POSSIBLE RUNNING WINDOW TO CLOSE '
            pause(100)

            '<11.06.2010 12:25>
            If Not FindWindowByEnum(DB_SERV, WhWndHndl, True) Then
                Exit Sub
            End If
            '</11.06.2010 12:25>

            s = SybaseWin32Dir & "dbstop.exe -x " & DB_SERV
            Shell(s, vbMinimizedNoFocus)

            ' Note: ExecState can have the following values: 
            ' 0 = Started, 1 = Still Running, 2 = Terminated 
            xTimer1(1000, TIMER_START)

            Do
                pause(100)

                '<11.06.2010 12:25>
                If Not FindWindowByEnum(DB_SERV, WhWndHndl, True) Then
                    ExecState = 0
                    Exit Sub
                End If
                '</11.06.2010 12:25>

            Loop Until xTimer1(0, TIMER_DONE)

Stop_Exit:
            Exit Sub
Err_Stop:
            Resume Stop_Exit

        End If

    End Sub

    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest(,) As String, ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean

        '-------------------------------------------------------------------
        ' Diese Funktion ermoeglicht das Einlesen von max. maxrec Zeilen
        ' in ein 2 Dimensionales Array, wobei die Anzahl der Spalten
        ' beliebig vorgegeben werden kann. Dabei kann ein 'where'-Bereich
        ' angegeben werden.
        ' INPUT : - Name der Tabelle
        '         - Namen der Spalten '*' für alle, oder z.B."ID_NR,NNAME"
        '         - WHERE-Bereich  oder ohne
        '         - ORDER-Bereich oder ohne
        '         - Anzahl Spalten
        '         - Anzahl Zeilen
        '         - Zielarray, string
        '-----------------------------------------------------------------

        Static rdxrowrunning As Boolean
        Dim numcol As Integer
        Dim myrec As String
        Dim AnzRows As Integer
        Dim xrez As Boolean                 '<02.02.2022 22:55>

        recfound = 0
        moredata = False

        If rdxrowrunning Then
            Beep()
            MsgBox("<Can't execute read(X)>" & vbCrLf & "<last reading from database still in progress>", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        rdxrowrunning = True

        Dim mystr() As String
        Dim c_row As Integer

        myrec = "prepare S1 from select " & xfield

        If xtable <> "" Then
            myrec = myrec & " from " & xtable
        End If

        If xwhere <> "" Then
            myrec = myrec & " " & xwhere
        End If

        If xorder <> "" Then
            myrec = myrec & " " & xorder
        End If

        If Not SendWsqlExec(myrec, AnzRows, 1, xrez, "") Then
            rdxrowrunning = False
            Exit Function
        End If

        If Not SendWsqlExec("DECLARE C1 CURSOR FOR S1", AnzRows, 0, xrez, "") Then
            rdxrowrunning = False
            Exit Function
        End If

        If IgnoreRet = -141 Then
            If Not SendWsqlExec("OPEN C1", AnzRows, IgnoreRet, xrez, "") Then
                rdxrowrunning = False
                Exit Function
            End If
            If xrez Then
                ReadXRowsXFields = True
                rdxrowrunning = False
                Exit Function
            End If
        Else
            If Not SendWsqlExec("OPEN C1", AnzRows, 0, xrez, myrec) Then
                rdxrowrunning = False
                Exit Function
            End If
        End If
Fetch1:

        ReDim mystr(maxcol)

        Do

            c_row = c_row + 1

            If c_row > maxrec Then
                c_row -= 1
                Exit Do
            End If

            If Not FetchSqlDb(256, maxcol, mystr, 1, IgnoreRet, xrez) Then
                c_row -= 1
                Exit Do
            End If

            If c_row > maxrec Then
                c_row -= 1
                moredata = True
                Exit Do
            End If

            For numcol = 1 To maxcol
                dest(c_row, numcol) = mystr(numcol)
            Next

        Loop

        SendWsqlExec("CLOSE C1", AnzRows, 0, xrez, "")
        SendWsqlExec("DROP STATEMENT S1", AnzRows, 0, xrez, "")

        recfound = c_row
        ReadXRowsXFields = True
        rdxrowrunning = False

    End Function

    Public Function Get_Count(ByVal xtable As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        '-------------------------------------------------------------------------
        ' Diese Funktion ermittelt die Anzahl Datensaetze in einer bestimmten
        ' Datenablage
        ' INPUT :   - xtable     Name der Datenablage
        '           - DefaultValue Wert der zurueckgegeben wird, wenn der Zaehler 0 oder Kr-Fehler
        ' OUTPUT:   - Anzahl Saetze
        '           - Get_CountError = TRUE, wenn Kr-Fehler
        '-------------------------------------------------------------------------
        Dim retVal As Integer
        Dim s As String
        Dim desarray(,) As String
        Dim dpomaxcol As Integer
        Dim dpomaxrec As Integer

        Get_CountError = False
        s = "count(*)"
        Dim ywhere As String = ""
        Dim yorder As String = ""
        dpomaxcol = 1
        dpomaxrec = 1

        ReDim desarray(dpomaxrec, dpomaxcol)

        Dim recordsfound As Integer
        Dim ismoredata As Boolean

        If Not ReadXRowsXFields(xtable, s, ywhere, yorder, dpomaxcol, dpomaxrec, desarray, -141, recordsfound, ismoredata) Then
            desarray = Nothing
            Get_CountError = True
            Get_Count = DefaultValue
            Exit Function
        End If

        retVal = Val(desarray(1, 1))
        If retVal = 0 Then
            Get_Count = DefaultValue
        Else
            Get_Count = retVal
        End If
        desarray = Nothing

    End Function

    ' The form with a where clause, as the linked DATABASE module calls it
    Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Get_Count = Get_Count(Trim(xtable & " " & xwhere), DefaultValue, Get_CountError)
    End Function
    
    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        '-------------------------------------------------------------------------
        ' Diese Funktion ermittelt das Resultat eines bestimmten Feldes 
        ' in einer bestimmten Datentabelle mit einer bestimmten Bedingung
        ' Beispiel: RESULT = Get_Result("dom_car", "LZAN", "where Kfz='abc5640' and pers_nr=546", err) 
        ' INPUT :   - xtable     Name der Datenablage
        '           - xfield    Name des gesuchten Feldes '*' für alle, oder z.B."ID_NR,NNAME"
        '           - xwhere    Indentifikations-Bedingung
        ' OUTPUT:   - Resultat
        '           - Get_ResultError = TRUE, wenn Kr-Fehler
        '-------------------------------------------------------------------------

        Get_ResultError = False
        Dim retVal As Integer
        Dim desarray(,) As String
        Dim yorder As String = ""
        Dim dpomaxcol As Integer = 1
        Dim dpomaxrec As Integer = 1

        ReDim desarray(dpomaxrec, dpomaxcol)

        Dim recordsfound As Integer
        Dim ismoredata As Boolean

        If Not ReadXRowsXFields(xtable, xfield, xwhere, yorder, dpomaxcol, dpomaxrec, desarray, 100, recordsfound, ismoredata) Then
            desarray = Nothing
            Get_ResultError = True
            Exit Function
        End If

        retVal = Val(desarray(1, 1))
        Get_Result = retVal
        desarray = Nothing

    End Function

    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
        '-------------------------------------------------------------------------
        ' Diese Funktion ermittelt das Resultat eines bestimmten Feldes 
        ' in einer bestimmten Datentabelle mit einer bestimmten Bedingung
        ' Beispiel: RESULT = Get_Field("dom_car", "LZAN", "where Kfz='abc5640' ", err) 
        ' INPUT :   - xtable     Name der Datenablage
        '           - xfield    Name des gesuchten Feldes '*' für alle, oder z.B."ID_NR,NNAME"
        '           - xwhere    Indentifikations-Bedingung
        ' OUTPUT:   - Resultat
        '           - Get_FieldError = TRUE, wenn Kr-Fehler
        '-------------------------------------------------------------------------

        Get_FieldError = False
        Dim retVal As String
        Dim desarray(,) As String
        Dim yorder As String = ""
        Dim dpomaxcol As Integer = 1
        Dim dpomaxrec As Integer = 1

        ReDim desarray(dpomaxrec, dpomaxcol)

        Dim recordsfound As Integer
        Dim ismoredata As Boolean

        If Not ReadXRowsXFields(xtable, xfield, xwhere, yorder, dpomaxcol, dpomaxrec, desarray, 100, recordsfound, ismoredata) Then
            desarray = Nothing
            Get_FieldError = True
            Get_Field = ""
            Exit Function
        End If

        retVal = desarray(1, 1)
        Get_Field = retVal
        desarray = Nothing

    End Function

    Public Sub AddBS(ByRef f As String)

        If f <> "" Then
            If Right$(f, 1) <> "\" Then
                f = f & "\"
            End If
        End If

    End Sub

    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String

        Dim s As String
        Dim keystr As String
        Dim buffer As String
        Dim defstr As String
        Dim t1 As String
        Dim rez As Integer
        Dim dim1 As Integer

        s = section & vbNullChar
        keystr = SearchString & vbNullChar
        defstr = DefaultString & vbNullChar
        dim1 = 256
        buffer = New String(vbNullChar, dim1)
        t1 = Inifile & vbNullChar
        rez = GetPrivateProfileString(s, keystr, defstr, buffer, dim1, t1)
        SearchIniString = Mid$(buffer, 1, rez)

    End Function


    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)

        Dim s As String
        Dim t As String
        Dim i As Integer
        Dim a As Integer
        Dim b As Integer
        Dim IsLocked As Boolean

        SybaseWin32Dir = ""

        If nr = 0 Then
            a = 8
            b = 9
        Else
            a = nr
            b = nr
        End If

        For i = a To b
            s = Environ(using1I("ASANY#", i))
            If s <> "" Then
                t = s & "\win32\"
                If FileExists(t & "dbbackup.exe", False, IsLocked) AndAlso FileExists(t & "dbstop.exe", False, IsLocked) Then
                    SybaseWin32Dir = t
                    Exit Sub
                End If
            End If
        Next

    End Sub

    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)

        Dim s As String
        Dim t As String
        Dim i As Integer
        Dim a As Integer
        Dim b As Integer
        Dim IsLocked As Boolean

        SybaseWin32Dir = ""

        If nr = 0 Then
            a = 18
            b = 10
        Else
            a = nr
            b = nr
        End If

        For i = a To b Step -1

            s = Environ(using1I("SQLANY#", i))
            If s Is Nothing Then
                s = ""
            End If

            If s = "" And nr = 12 Then

                s = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
                If s = "" Then s = AppDir & "sqlany12"

            End If

            If s <> "" Then

                If i = 10 Then
                    t = s & "\win32\"
                Else
                    t = s & "\Bin32\"
                End If
                If FileExists(t & "dbbackup.exe", False, IsLocked) AndAlso FileExists(t & "dbstop.exe", False, IsLocked) Then
                    SybaseWin32Dir = t
                    SQLANY1X = True
                    Exit Sub
                End If

            End If

        Next

    End Sub

    Public Function MainInit() As Boolean

        Dim LgFile As String
        Dim lgstr As String
        Dim foundatom As Short
        Dim xatom As String
        Dim FileLocked As Boolean
        Dim cp As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(2)
        Dim xcmdline As String
        Dim langstr As String

        xcmdline = " " & UCase(Command()) & " "
        If xcmdline = " TESTDEBUG_V5 " Then
            DO_DEBUGMODE = True
            xatom = "QDPRX14875" & vbNullChar
            GlobalAddAtom(xatom)
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir = CurDir()
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If

        AppTitle = "AUFENTHALT"
        If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir) ' a path with a drive letter
        ChDir(AppDir)

        AddBS(AppDir)

        ' ANFANG LESEN EIGENE ELS5 -INI -Datei
        '
        If Right$(xcmdline, 2) = "\ " Then
            ELS5_IniFile = Trim(xcmdline) & "els5.ini"
        Else
            ELS5_IniFile = AppDir & "els5.ini"
        End If

        ' ########################################
        ' ### EINLESEN ELS5 SPRACHE           ####
        ' ########################################
        cp.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")

        Select Case cp.Value.ToString
            Case "UK"
                xLG_PG = LG_UK
            Case "NL"
                xLG_PG = LG_NL
            Case "FR"
                xLG_PG = LG_FR
            Case "SP"
                xLG_PG = LG_SP
            Case "IT"
                xLG_PG = LG_IT
            Case Else
                cp.Value = "GR"
                xLG_PG = LG_GR
        End Select

        ' ##################################################
        ' ###           Lesen TEXT-File EXTERN            ####
        ' ##################################################
        LgFile = AppDir & "els5-aufenthalt.lg"

        If Not FileExists(LgFile, False, FileLocked) Then
            Select Case cp.Value.ToString
                Case "FR", "UK"
                    lgstr = using1S("Language file: # not found !", LgFile)
                Case Else
                    lgstr = using1S("Textfile: # nicht gefunden !", LgFile)
            End Select

            MsgBox(lgstr, MsgBoxStyle.Critical, AppTitle)
            Return False

        End If

        If Not LoadTextFile(LgFile, cp.Value, MAX_SZ) Then
            Return False
        End If

        lgstr = using1S(lg(18), AppTitle)
        AppTitle = lg(1)

        AufenthaltLogFile = AppDir & lg(36)

        xatom = "QDPRX14875" & vbNullChar

        If Trim(xcmdline) & vbNullChar <> xatom Then

            foundatom = GlobalFindAtom(xatom)

            If foundatom Then
                'ATOM is registered '
            Else
                'ATOM is not registered '
                langstr = using1S(lg(19), AppTitle)
                Beep()
                MsgBox(langstr, MsgBoxStyle.Critical)
                Return False
            End If

            GlobalDeleteAtom(foundatom)         'Delete the atom and decrease the reference count '

        End If
        '###################################################################
        '           START asany9.exe servername  IN ALL CASES
        '###################################################################

        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        If Not Start_els5db() Then
            Return False
        End If

        If ConnectAsQuadalin() Then
            If Check_Online2() Then
                Return True
            End If
            DisconnectQuadalin()
        End If

        Stop_els5db()       'Stops the server only if it was started in this process
        Return False

    End Function

    Public Sub WriteIniString(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String)

        Dim s As String
        Dim keystr As String
        Dim writestr As String
        Dim t As String

        s = section & vbNullChar
        keystr = KeyString & vbNullChar
        writestr = WriteString & vbNullChar
        t = Inifile & vbNullChar

        WritePrivateProfileString(s, keystr, writestr, t)

    End Sub

    Public Function Check_Online2() As Boolean

        Dim xcount As Integer
        Dim desarray(,) As String
        Dim tabname As String
        Dim fldname As String
        Dim cond As String
        Dim yorder As String = ""
        Dim str1 As String
        Dim str2 As String
        Dim dpomaxcol As Integer = 1
        Dim dpomaxrec As Integer = 1

        ReDim desarray(dpomaxrec, dpomaxcol)

        Dim recordsfound As Integer
        Dim ismoredata As Boolean

        tabname = "quadalin.VELS_Config"
        fldname = "optionen"
        cond = ""

        If Not ReadXRowsXFields(tabname, fldname, cond, yorder, dpomaxcol, dpomaxrec, desarray, 0, recordsfound, ismoredata) Then
            desarray = Nothing
            Exit Function
        End If

        If recordsfound = 0 Then
            tabname = "ELS_Config"
            str2 = using1S(lg(20), tabname)
            MsgBox(str2, MsgBoxStyle.Critical)
            desarray = Nothing
            Exit Function
        End If

        xcount = Val(desarray(1, 1))
        desarray = Nothing

        If (xcount And 2) = 0 Then    'programm is not selected to be online	
            str1 = lg(21)
            str2 = lg(22)
            MsgBox(str1 & vbCrLf & str2, MsgBoxStyle.Exclamation)
        End If

        Return True

    End Function
    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
    End Function

    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String

        Dim s As String
        Dim rezstr As String
        Dim rezlen As Integer

        s = Space(512)
        rezlen = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, s, Len(s), 0)
        rezstr = Left$(s, rezlen)
        If Right$(rezstr, 2) = vbCrLf Then
            s = Left$(rezstr, rezlen - 2)
        Else
            s = rezstr
        End If
        rezstr = lg(34) & ": " & ErrCode
        Get_ApiErrMsg = Format2(rezstr, s)

    End Function


End Module
