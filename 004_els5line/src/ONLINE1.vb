' Holds the module-wide state of one line process and the routines that start it, poll its devices
' and query its database. MainInit runs at start-up: it reads the command-line switches and the
' two ini files, loads the text table lg, allows only one window per line, and finally starts or
' finds the database server through Start_els5db. DoMainLoop is meant to be called again and
' again; its static locals carry the device round-robin and the start-up phase from one call to
' the next, and each call runs at most one scheduled job before polling the next device. Database
' reads go through ReadXRowsXFields, whose fixed statement and cursor names S1 and C1 allow only
' one open query at a time. Waits rely on Get_TickCount and the one-shot timers, which keep their
' start points in static variables.
Imports Microsoft.VisualBasic.Compatibility
Imports els5line.CONFIG

Module ONLINE1

#Region " Deklarationen "

    ''' <summary>
    ''' lg is declared with this upper bound, so it has MAX_SZ + 1 slots, 0 to 491. MainInit passes
    ''' the same bound to LoadTextFile. The code reads message templates, table names and weekday
    ''' names from fixed indexes of lg.
    ''' </summary>
    Public Const MAX_SZ As Integer = 491
    Public lg(MAX_SZ) As String
    ' *********************************
    ' * ELS5LINE - GLOBALE DEKLARATIONEN
    ' *********************************
    Public LineArray() As Integer
    ''' <summary>
    ''' Set up once in MainInit: after Initialize, the service id is "1", every separator is "|" and
    ''' CrLf holds vbCrLf.
    ''' </summary>
    Public komgehRec As CONFIG.KomGehRecType
#Region " Strings "
    Public DB_SERV As String  ' Kurzname des DB-Servers
    Public DB_START As String ' Servername plus zu startendes Datenbankfile
    Public TBL_LESER As String
    Public TBL_STAMMSATZ As String
    Public TBL_ZUTRITTSRECHT As String
    Public TBL_AUFENTHALT As String
    Public TBL_EREIGNIS As String
    Public TBL_EREIGNISINFO As String
    Public TBL_ONLINE_CMD As String
    Public TBL_HANDHELD_CMD As String
    Public TBL_HANDHELD_STAMM As String
    Public TBL_GRUPPENZUORDNUNG As String
    Public TBL_KOMMANDO As String
    Public TBL_ONLINESTAT As String
    Public MASTER_CARD As String
    Public VALID_CHECK As String
    Public VALID_LESER As String
    Public karte As String
    Public leser As String
    ''' <summary>
    ''' Weekday texts lg(28) to lg(34), each with a trailing dot, filled by MainInit. TagDatumZeit
    ''' keeps its own Sunday-first copy of the same texts.
    ''' </summary>
    Public wtag(6) As String
    Public AppDir0 As String ' wie AppDir, jedoch ohne
    '    abschliessendes Backslash
    Public AppDir As String
    Public AppTitle As String
    Public AppHelpFile As String
    Public bediener As String
    Public OnlineLogFile As String
    Public ELS5_Inifile As String
    Public LINE_Inifile As String
    Public OnlineLogXFile As String
    Public CaptLineExefile As String
    Public OBJECT_ID6 As String
    Public PC_NAME As String
    Public TYP_UM_RDR1 As String
    Public TYP_UM_RDR2 As String
    Public TYP_UM_RDR3 As String
    Public TYP_UM_RDR4 As String
    Public KUNDEN_SERIENNR As String
    Public KUNDEN_NAME As String
    Public DB_VERSION As String
#End Region
#Region " Integer "
    ''' <summary>
    ''' Taken by Check_KSNr from the hex digits of the first licence-key part. A non-empty I3 value
    ''' in ELS_VarConfig replaces it; ANLAGEN_NR_ALT then keeps the key's number, or 0 when the two
    ''' agree.
    ''' </summary>
    Public ANLAGEN_NR As Integer
    Public ANLAGEN_NR_ALT As Integer
    Public MAX_PERSON As Integer
    Public MAX_USER As Integer
    Public MAX_MANDANT As Integer
    Public MAX_LESER As Integer
    Public OPTIONEN As Integer
    ''' <summary>
    ''' Window that had the focus when MainInit started, read before this process shows any window.
    ''' </summary>
    Public hForeGroundWindow As Integer
    Public EventsDeletedDate As Integer ' wurden Ereignisse beim Systemstart bereits gelöscht? Ja/Nein.
    ''' <summary>
    ''' Reset to 0 at the start of each DoMainLoop call. Set to 10 after a full device pass that
    ''' found no messages, when no TCP event signal is pending and no command check is running.
    ''' </summary>
    Public SuspendTimer1 As Integer
    ''' <summary>
    ''' Language index picked by MainInit: 2 UK, 3 NL, 4 FR, 5 SP, 6 IT, and 1 for GR or any other
    ''' code.
    ''' </summary>
    Public xLG_PG As Integer
    Public xLG_DB As Integer
    ''' <summary>
    ''' Seconds from /WAIT:xx, clamped to 0..120. When it is not 0, Start_els5db skips its fixed
    ''' settling pause after starting a server.
    ''' </summary>
    Public xWAIT_Server As Integer
    Public xLineNr As Integer ' 0x01, 0x02, ...... 
    Public xLineCount As Integer ' aktuell verwendete Anzahl von Linien
    Public PSrvPort As Integer
    ''' <summary>
    ''' Read from the I4 value of ELS_VarConfig by Check_ObjectPWD, and only in the two PRO
    ''' transponder modes. Get_ELS_Config resets it to 0 before deciding the version.
    ''' </summary>
    Public OBJECT_PWD As Integer
    ''' <summary>
    ''' Version of the database engine whose tool folder Check_SqlAny1xWin32Dir found, 10 to 18.
    ''' Start_els5db resets it to 0 first.
    ''' </summary>
    Public SQLANY1X As Integer
    ''' <summary>
    ''' Derived in MainInit from the ReactivatingMinutes settings as (minutes * 60 + 5) \ 5. The
    ''' default of 16 minutes gives 193; 9 minutes gives 109.
    ''' </summary>
    Public ONLINE_ERROR_PRO_TW As Integer
    Public ONLINE_ERROR_OTHER As Integer
    Public xxCOM(3) As Integer
#End Region
#Region " Boolean "
    ''' <summary>
    ''' From option bit &amp;H10. DoMainLoop runs Check_AutoDial_All only while it is set.
    ''' </summary>
    Public AUSSENSTELLEN As Boolean
    Public USE_AREA_ZUO As Boolean
    Public KOMGEH As Boolean
    Public EXTERN_KOMGEH As Boolean  'komgeh dll
    Public ELS_ZA_KOMGEH As Boolean
    ' Lizenz- Versions- spezifische Kennzeichen
    Public SQLCLIENT As Boolean
    Public SQLSERVER As Boolean
    Public MANDANTEN_VERSION As Boolean
    Public MANDANTEN_SELECT As Boolean ' Gewählter Mandant
    Public DEMO_VERSION As Boolean
    Public ELS_VERSION As Boolean
    Public OEM_VERSION As Boolean
    Public BUT_VERSION As Boolean
    Public ACM_VERSION As Boolean
    Public PRO_VERSION As Boolean
    Public PRO_TRSMODE_INDIZIERT As Boolean
    Public PRO_TRSMODE_INTELLIGENT As Boolean
    Public FENVOLIO_VERSION As Boolean
    Public XXX_ELS_DEVICES As Boolean
    Public XXX_V10_DEVICES As Boolean
    Public XXX_OEM_DEVICES As Boolean
    Public XXX_BUT_DEVICES As Boolean
    Public XXX_KDS_DEVICES As Boolean
    Public XXX_PTG_DEVICES As Boolean
    Public PTG_AVAILABLE As Boolean
    Public XXX_PRO_DEISTER As Boolean
    Public XXX_ACM_DEVICES As Boolean
    Public XXX_PRO_DEVICES As Boolean
    Public IsRuntimeEngine As Boolean
    ' Debugdaten loggen?
    Public DebugOn As Boolean
    ''' <summary>
    ''' DoMainLoop tests and clears these flags. Counter1 lets FindOnlineCmdAtom look for the atom
    ''' once. Counter5 keeps the command table being checked. Counter60 runs the hourly validity
    ''' checks, and Counter60xxx runs the per-minute device setup.
    ''' </summary>
    Public Counter1 As Boolean
    Public Counter5 As Boolean
    Public Counter60 As Boolean
    Public Counter60xxx As Boolean
    Public Counter60kds As Boolean
    ''' <summary>
    ''' Set by MainInit so that DoMainLoop sends the date and time to all devices early. DoMainLoop
    ''' clears it only when the send actually takes place.
    ''' </summary>
    Public SendDateTime As Boolean
    Public CheckAutoDial As Boolean
    Public CheckAppendZLog As Boolean
    ''' <summary>
    ''' Set by MkDirX when a folder cannot be created.
    ''' </summary>
    Public CancelProgram As Boolean
    Public Do_Dbstop As Boolean
    Public EventDeleteDone As Boolean
    Public LowHighDoAll As Boolean  ' Alle Devices LowHigh einstellen (/All)
    Public CommitRequired As Boolean ' SQL-Praefix COMMIT erforderlich?
    ''' <summary>
    ''' While set, Check_OnlineCmd reads only XX commands and RD rows that already carry a
    ''' parameter.
    ''' </summary>
    Public WaitingForRD As Boolean ' Auf Antwort vom RD-Kommando warten?
    Public ComParameterFound As Boolean ' Wurde Comport im Kommandozeilenparameter angegeben?
    Public CheckMsgDone As Boolean
    Public TagesWechselKds As Boolean
    Public CheckDallevexAlive As Boolean
    Public MASTERCARD_DELETE_1_OK As Boolean
    Public MASTERCARD_DELETE_ALL_OK As Boolean
    Public MASTERCARD_INSERT_OK As Boolean
    Public DisableLogFile As Boolean
    ''' <summary>
    ''' Set by MainInit. While it is True, DoMainLoop sends the alive and date/time commands even
    ''' with a TCP event signal pending, and each device step in phase 4 requests an event read.
    ''' </summary>
    Public SystemStart As Boolean
    Public ButIdProgOk As Boolean
    Public DesktopOk As Boolean
    Public DoAreaConfig As Boolean
    Public NoMoreEventsAvailable As Boolean
    ''' <summary>
    ''' Set together with Counter5 when DoMainLoop finds the command atom.
    ''' </summary>
    Public DisableNextCounter5 As Boolean
    Public SendAliveAll As Boolean
    Public SendAliveNone As Boolean
    ''' <summary>
    ''' Makes DoMainLoop call Start_ELS5PSRV only once: on the first call that sees UDP devices or
    ''' any active device.
    ''' </summary>
    Public FirstPSrvStartDone As Boolean
    Public NetworkAvailable As Boolean ' Windows-WAN anwesend
    Public NetworkStateChanged As Boolean ' Windows-WAN gerade eingesteckt / abgesteckt
    Public WINDOWS_8 As Boolean
#End Region
#Region " Byte "
    Public PRO_TRSCONFIG As Byte
    ''' <summary>
    ''' Translation tables filled from the 256-byte OEMANSI.DAT by InitOemAndAnsi. Only indexes 128
    ''' to 255 are filled. AnsiToOemBuff reads ansiX for characters in that range.
    ''' </summary>
    Private oemX(255) As Byte
    Private ansiX(255) As Byte
#End Region

#Region " Windows NT-Variablen "

    ''' <summary>
    ''' Shared by FindWindowByEnum and its callback EnumWindowsProc: the caption searched for and
    ''' the handle of the match. Because they are module fields, only one window search can run at a
    ''' time.
    ''' </summary>
    Private WindowCaption As String
    ''' <summary>
    ''' Name of this line's global atom, built by InitOnlineCmdAtom with a trailing null, and the
    ''' atom value found or added for it. A non-zero value makes DoMainLoop start checking the
    ''' command table.
    ''' </summary>
    Private OnlineCmdAtomX As String
    Private WindowHWnd As Integer
    Private OnlineCmdAtomI As Short

#End Region

#End Region

    ''' <summary>
    ''' Pumps window messages so the form and its timers keep working during waits. With DoSleep1
    ''' the thread first sleeps 1 ms, so wait loops such as pause do not spin without a break.
    ''' </summary>
    Public Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
        If DoSleep1 Then
            Threading.Thread.Sleep(1)
        End If
        Application.DoEvents()
        My.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Works only with DebugOn set. It appends the message plus CrLf through WriteLineLogFile; if
    ''' that write fails, its error text is shown and the message is lost.
    ''' </summary>
    Public Sub WriteLogfile(ByVal DebugMsg As String)
        Dim ErrMsg As String = ""
        If (Not DebugOn) Then Exit Sub

        If (Not WriteLineLogFile(
                DebugMsg & ControlChars.CrLf, ErrMsg, True)) Then

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation)
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Formats a signed minute count as hours and minutes. The sign is removed first so that \ and
    ''' Mod work on a positive value. Minutes are padded to two digits, hours are not: -75 gives
    ''' "-1h:15m" and 605 gives "10h:05m".
    ''' </summary>
    Public Function hm60(ByVal mx As Integer) As String
        Dim minustr As String = ""
        Dim hx As String
        Dim mxx As String
        Dim minus1 As Boolean

        If (mx < 0) Then
            mx = Math.Abs(mx)
            minus1 = True
        End If

        hx = CStr(mx \ 60)
        mx = mx Mod 60
        If (mx < 10) Then
            mxx = "0" & CStr(mx)
        Else
            mxx = CStr(mx)
        End If

        If (minus1) Then
            hm60 = "-" & hx & "h:" & mxx & "m"
        Else
            hm60 = hx & "h:" & mxx & "m"
        End If

    End Function

    ''' <summary>
    ''' Formats minutes as hh:mm, each part padded to at least two digits. 605 gives "10:05" and 65
    ''' gives "01:05"; hours above 99 keep every digit, so 6000 gives "100:00".
    ''' </summary>
    Public Function hhmm60(ByVal mx As Integer) As String
        Dim hx As Integer
        Dim mxx As String

        hx = mx \ 60
        mx = mx Mod 60
        If (hx < 10) Then
            mxx = "0" & CStr(hx)
        Else
            mxx = CStr(hx)
        End If
        mxx = mxx & ":"
        If (mx < 10) Then
            mxx = mxx & "0" & CStr(mx)
        Else
            mxx = mxx & CStr(mx)
        End If

        hhmm60 = mxx
    End Function

    ''' <summary>
    ''' Same layout for seconds: 125 gives "02:05". Minutes are not folded into hours, so 3725 gives
    ''' "62:05".
    ''' </summary>
    Public Function mmss60(ByVal sx As Integer) As String
        Dim sxx As String
        Dim mx As Integer
        Dim secx As Integer
        secx = sx Mod 60
        mx = sx \ 60
        If (mx < 10) Then
            sxx = "0" & CStr(mx)
        Else
            sxx = CStr(mx)
        End If
        sxx = sxx & ":"
        If (secx < 10) Then
            sxx = sxx & "0" & CStr(secx)
        Else
            sxx = sxx & CStr(secx)
        End If

        mmss60 = sxx
    End Function

    ''' <summary>
    ''' Message box wrapper. When the program runs as a service without desktop access, nothing is
    ''' shown and Ok is returned, so callers go on as if the user had confirmed. Otherwise pending
    ''' messages are pumped before the modal box, and the caption is passed only when one is given.
    ''' </summary>
    Public Function MsgBox1(ByVal s As String, _
            ByVal x As MsgBoxStyle, _
            Optional ByVal xcaption As String = "") As MsgBoxResult
        If (RUN_SERVICE AndAlso (Not DesktopOk)) Then
            MsgBox1 = MsgBoxResult.Ok
        Else
            Application.DoEvents()
            If (xcaption = "") Then
                MsgBox1 = MsgBox(s, x)
            Else
                MsgBox1 = MsgBox(s, x, xcaption)
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the number in front of the first space: "12 abc" gives 12. A string with no space,
    ''' one that starts with a space, or a non-numeric prefix gives DefaultValue.
    ''' </summary>
    Public Function GetLeftNumeric(ByVal s As String, _
            Optional ByVal DefaultValue As Integer = 0) As Integer
        Dim i As Integer
        Dim ss As String

        i = InStr(1, s, " ", CompareMethod.Text)
        If (i < 2) Then
            GetLeftNumeric = DefaultValue
            Exit Function
        End If
        ss = Mid$(s, 1, i - 1)
        If (IsNumeric(ss)) Then
            GetLeftNumeric = valI(ss)
        Else
            GetLeftNumeric = DefaultValue
        End If
    End Function

    ''' <summary>
    ''' Puts a dot between every pair of characters: "123" gives "1.2.3". A single character comes
    ''' back unchanged and "" stays "".
    ''' </summary>
    Public Function InsertDots(ByVal s As String) As String
        Dim ss As String
        Dim i As Integer
        Dim le As Integer

        le = Len(s)
        If (le = 0) Then
            InsertDots = ""
            Exit Function
        End If

        ss = ""
        For i = 1 To le - 1
            ss = ss & Mid$(s, i, 1) & "."
        Next i
        ss = ss & Mid$(s, le, 1)
        InsertDots = ss
    End Function

    ''' <summary>
    ''' Converts to the OEM code page through the table from OEMANSI.DAT. The copy is passed as both
    ''' source and target, so characters below 128 stay as they are. InitOemAndAnsi must have run
    ''' first; otherwise characters above 127 become Chr(0).
    ''' </summary>
    Public Function WinToOem(ByVal win1 As String) As String
        Dim win2 As String
        If (win1 = "") Then
            WinToOem = ""
        Else
            win2 = win1
            AnsiToOemBuff(win2, win2, Len(win2))
            WinToOem = win2
        End If
    End Function

    ''' <summary>
    ''' Loads the translation file from AppDir. The first open, in Input mode, only tests that the
    ''' file opens and captures the error number into ret. The second open uses 1-byte records:
    ''' records 1 to 128 fill oemX(128..255) and records 129 to 256 fill ansiX(128..255). The
    ''' function returns False with ret set to the open error, or to -1 when the length is not 256.
    ''' dd receives the full path for MainInit's message.
    ''' </summary>
    Public Function InitOemAndAnsi(ByRef dd As String, ByRef ret As Integer) As Boolean
        Dim i As Integer
        Dim fnr As Integer
        Dim x As Byte
        dd = AppDir & "OEMANSI.DAT"
        fnr = FreeFile()
        On Error Resume Next
        FileOpen(fnr, dd, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ret = Err.Number
        On Error GoTo 0
        If (ret <> 0) Then Exit Function
        FileClose(fnr)

        fnr = FreeFile()
        FileOpen(fnr, dd, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, 1)
        If (LOF(fnr) <> 256) Then
            FileClose(fnr)
            ret = -1
        Else
            For i = 1 To 128
                FileGet(fnr, x, i)
                oemX(i + 127) = x
            Next i

            For i = 128 To 255
                FileGet(fnr, x, i + 1)
                ansiX(i) = x
            Next i
            FileClose(fnr)
            InitOemAndAnsi = True
        End If

    End Function

    ''' <summary>
    ''' Replaces each character whose code is 128 to 255 with ansiX of that code, position by
    ''' position. Other characters and the string length stay the same. AnsiLen must not exceed the
    ''' length of either string.
    ''' </summary>
    Public Sub AnsiToOemBuff(ByVal AnsiStr As String, _
            ByRef OemStr As String, ByVal AnsiLen As Integer)
        Dim i As Integer
        Dim a As Integer

        For i = 1 To AnsiLen
            a = Asc(Mid$(AnsiStr, i, 1))
            If ((a > 127) And (a < 256)) Then
                Mid(OemStr, i, 1) = Chr(ansiX(a))
            End If
        Next i

    End Sub

    ''' <summary>
    ''' No where clause, so the field comes from the first row of quadalin.ELS_VarConfig. The result
    ''' is empty on error, with DbError set.
    ''' </summary>
    Public Function Read_VarConfig(ByVal xfield As String, _
            ByRef DbError As Boolean) As String
        Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", DbError)
    End Function

    ''' <summary>
    ''' Writes one column of ELS_VarConfig with an update that has no where clause, so every row of
    ''' the table gets the value. xvalue is pasted into the SQL text as given, so text values must
    ''' arrive already quoted. Returns True only when SQL_ExecUpdateStatement succeeds; DoCommit is
    ''' passed through.
    ''' </summary>
    Public Function Write_VarConfig(ByVal xfield As String, _
            ByVal xvalue As String, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim stm As String
        Dim tbl As String
        Dim DbError As Boolean

        tbl = "quadalin.ELS_VarConfig"

        stm = "update " & tbl & " set " & xfield & "=" & xvalue
        If (SQL_ExecUpdateStatement(tbl, "", stm, 0, DbError, "", -1, DoCommit)) Then
            Write_VarConfig = True
        End If

    End Function

    ''' <summary>
    ''' Runs one select and copies up to maxrec rows of maxcol columns into dest(row, col), both
    ''' counted from 1. It returns False as soon as the prepare, declare or open fails. The
    ''' statement and cursor are always named S1 and C1 and are dropped at the end, so no second
    ''' query may start while one is open. recfound is the number of rows copied. Only row 1 of dest
    ''' is cleared beforehand, so rows beyond recfound may still hold earlier data.
    ''' </summary>
    Public Function ReadXRowsXFields(ByVal xtable As String, _
            ByVal xfield As String, ByVal xwhere As String, _
            ByVal xorder As String, _
            ByVal maxcol As Integer, ByVal maxrec As Integer, _
            ByRef dest(,) As String, ByVal IgnoreRet As Integer, _
            ByRef IgnoreRetDone As Boolean, ByRef recfound As Integer, _
            ByRef moredata As Boolean, _
            Optional ByVal SqlMaxRows As Integer = 0) As Boolean
        Dim wsqlret As Integer
        Dim rec As Integer
        Dim col As Integer
        Dim i As Integer
        Dim d() As String
        Dim retdummy As Boolean
        Dim stm As String

        recfound = 0
        moredata = False
        ' evtl. vorherige Werte löschen
        For i = 1 To MinI(1, maxrec)
            For col = 1 To maxcol
                dest(i, col) = ""
            Next col
        Next i

        ' For the two ODBC server engines, the field list and where clause pass through
        ' Check_SQLSyntax. For FBSQL the table name does too, and the word Parameter is quoted
        ' wherever it appears, ignoring case, which covers the Parameter column read by
        ' Check_OnlineCmd.
        If (USE_MSSQL Or USE_FBSQL) Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If (USE_FBSQL) Then
                xtable = Check_SQLSyntax(xtable)
                xfield = Replace(xfield, "Parameter", _
                    AddChr34("Parameter"), 1, , CompareMethod.Text)
                xwhere = Replace(xwhere, "Parameter", _
                    AddChr34("Parameter"), 1, , CompareMethod.Text)
            End If
        End If

        stm = "prepare S1 from select "
        ' A row limit is added only under ODBC. FBSQL puts "first n" before the fields; the others
        ' use "top n" and, when no order is given, an order by over the field list, so the limit
        ' takes rows in a fixed order. Example: SqlMaxRows 2 with field LfdNr gives "prepare S1
        ' from select top 2 LfdNr".
        If (USE_ODBC And (SqlMaxRows > 0)) Then
            If (USE_FBSQL) Then
                stm = stm & "first " & CStr(SqlMaxRows) & " " & xfield
            Else
                stm = stm & "top " & CStr(SqlMaxRows) & " " & xfield
                If (xorder = "") Then
                    xorder = "order by " & xfield
                End If
            End If
        Else
            stm = stm & xfield
        End If

        If (xtable <> "") Then stm = stm & " from " & xtable
        If (xwhere <> "") Then stm = stm & " " & xwhere
        If (xorder <> "") Then stm = stm & " " & xorder

        ' A failed prepare, declare or open returns False at once, before the close and drop at
        ' the end of the function.
        If (Not _
            SendWsqlExec(stm, wsqlret, 1, IgnoreRetDone, "")) Then Exit Function

        If (Not _
            SendWsqlExec("DECLARE C1 CURSOR FOR S1", wsqlret, 0, IgnoreRetDone, "")) Then Exit Function

        ' With IGNORE_COLUMN_NOT_FOUND the open may raise the tolerated error. IgnoreRetDone then
        ' comes back True, and the call succeeds with no rows. Otherwise the open worked, and the
        ' jump to L0 skips the normal open, so the cursor is opened only once.
        If (IgnoreRet = IGNORE_COLUMN_NOT_FOUND) Then ' "Eine Anweisung befindet sich in einem Statusfehler"
            If (Not _
                SendWsqlExec("OPEN C1", wsqlret, IgnoreRet, IgnoreRetDone, "")) Then Exit Function
            If (Not IgnoreRetDone) Then GoTo L0
            ReadXRowsXFields = True
            Exit Function

        End If

        If (Not _
            SendWsqlExec("OPEN C1", wsqlret, 0, IgnoreRetDone, stm)) Then Exit Function

' d is filled from index 1 to maxcol by FetchSqlDb. rec is counted up before each fetch. When it
' passes maxrec, or FetchSqlDb returns False, it is stepped back, so it ends equal to the number
' of rows copied. Example: maxrec 2 and three result rows stop after rows 1 and 2 with rec = 2.
L0:     ReDim d(maxcol)
        Do

            rec = rec + 1
            If (rec > maxrec) Then
                rec = rec - 1
                Exit Do

            ElseIf (Not FetchSqlDb(rec, maxcol, d, 1, _
                IgnoreRet, IgnoreRetDone)) Then
                rec = rec - 1
                Exit Do

            ElseIf (rec > maxrec) Then
                rec = rec - 1
                moredata = True
                Exit Do
            End If

            For col = 1 To maxcol
                ' Ergebnis in Liste eintragen
                dest(rec, col) = d(col)

            Next col

        Loop

        ' Close and drop run after the loop whatever it found, and their results are ignored, so
        ' S1 and C1 are free for the next query.
        SendWsqlExec("CLOSE C1", wsqlret, 0, retdummy, "")
        SendWsqlExec("DROP STATEMENT S1", wsqlret, 0, retdummy, "")

        recfound = rec
        ReadXRowsXFields = True

    End Function

    ''' <summary>
    ''' Creates the COM object from dalvobex.dll into domcom. On failure the handler logs and shows
    ''' lg(164), filled with the class and DLL names plus the error text, and the function returns
    ''' False.
    ''' </summary>
    Public Function Create_DalvoBex() As Boolean
        Dim modulnamex As String
        Dim dllname As String
        On Error GoTo L1
        modulnamex = "domcom"
        dllname = "dalvobex.dll"
        domcom = New Global.dalvobex.domcom()
        Create_DalvoBex = True

        Exit Function

L0:     Exit Function

L1:     MsgBoxDbg(using2S(lg(164), modulnamex, dllname) & _
            ControlChars.CrLf & "(" & Err.Description & ")", _
            MsgBoxStyle.Exclamation)
        Resume L0

    End Function

    ''' <summary>
    ''' Creates two objects in turn: the domcom class of domcom5e.dll and the xsock class of
    ''' skwsock5.dll. modulnamex and dllname are updated before each New, so the message names the
    ''' one that failed; a failure on the first skips the second.
    ''' </summary>
    Public Function Create_DomCom5e() As Boolean
        Dim modulnamex As String
        Dim dllname As String
        On Error GoTo L1
        modulnamex = "domcom"
        dllname = "domcom5e.dll"
        domcom5e = New Global.domcom5e.domcom()

        modulnamex = "xsock"
        dllname = "skwsock5.dll"
        xsock5 = New skwsock5.xsock()
        Create_DomCom5e = True

        Exit Function

L0:     Exit Function

L1:     MsgBoxDbg(using2S(lg(164), modulnamex, dllname) & _
            ControlChars.CrLf & "(" & Err.Description & ")", _
            MsgBoxStyle.Exclamation)
        Resume L0

    End Function

    ''' <summary>
    ''' Builds "yyyy-MM-dd HH:mm:ss" from the parts, padding month, day, hour, minute and second to
    ''' two digits with str0. The 24-hour result does not depend on the regional date format.
    ''' </summary>
    Public Function DateToDateTimeDB(ByVal dt As Date) As String
        Dim yy As Integer
        Dim mo As Integer
        Dim dd As Integer
        Dim hh As Integer
        Dim mi As Integer
        Dim ss As Integer
        yy = dt.Year
        mo = dt.Month
        dd = dt.Day
        hh = dt.Hour
        mi = dt.Minute
        ss = dt.Second

        DateToDateTimeDB = CStr(yy) & "-" & _
            str0(mo, 2) & _
            "-" & str0(dd, 2) & " " & str0(hh, 2) & _
            ":" & str0(mi, 2) & ":" & str0(ss, 2)
    End Function

    ''' <summary>
    ''' Current date as dd.MM.yyyy.
    ''' </summary>
    Public Function DateGR() As String
        DateGR = VB6.Format(Now, "dd.MM.yyyy")
    End Function

    ''' <summary>
    ''' DateString is month-day-year with dashes; the parts are cut by position and reordered to
    ''' yyyy-MM-dd.
    ''' </summary>
    Public Function DateToDB() As String
        Dim ds As String

        ds = Microsoft.VisualBasic.DateString
        DateToDB = Mid$(ds, 7, 4) & "-" & Mid$(ds, 1, 2) & _
            "-" & Mid$(ds, 4, 2)

    End Function

    ''' <summary>
    ''' True when no PTG devices are configured, or when the seconds of the current time are 0 to 5;
    ''' otherwise False. DoMainLoop uses it to hold the date/time send back to the first seconds of
    ''' a minute when PTG devices exist.
    ''' </summary>
    Private Function TimeInFirst5SecondsIfPtg() As Boolean
        If (Not XXX_PTG_DEVICES) Then
            Return True
        ElseIf (valI(Mid$(TimeString, 7, 2)) <= 5) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' True as soon as one active device marked by ProgGeraetDX has OnlineStatus 1. False when
    ''' there is none, and also when ActiveDevices is 0.
    ''' </summary>
    Private Function TryCheckProgDevice() As Boolean
        Dim dix As Integer
        For dix = 1 To ActiveDevices
            If (ProgGeraetDX(dix)) Then
                If (xDevice(dix).OnlineStatus = 1) Then
                    Return True
                End If
            End If
        Next dix
    End Function

    ''' <summary>
    ''' One step of the line's work. Scheduled jobs are tried in a fixed order, and most end the
    ''' call once they run: the per-minute device setup, the hourly validity checks, the event read,
    ''' the alive command, and the version reads. The date/time send ends the call the same way.
    ''' When no job ends the call, the step checks the command table, feeds TCP events and sends a
    ''' status command to the next device in turn. Static locals carry state between calls.
    ''' </summary>
    Public Sub DoMainLoop()
        ' Fields of the command last read by Check_OnlineCmd. Being static, vkommando keeps its
        ' value when no check runs in a call, so the TCP step still sees the last command.
        Static vkommando As String
        Static vLfdNr As String
        Static vdatum As String
        Static vParameter As String
        ' Target master-record and device numbers of that command, passed on to Execute_OnlineCmd.
        Static zdest As Integer
        Static xdest As Integer
        ' Loop index for the device scans; the error handler reuses it to hold the Erl label.
        Static xxi As Integer
        ' Device polled last, 1 to ActiveDevices. It steps by one per call and wraps to 1. An RD
        ' or R1 command resets it to 0, so the next poll starts again at device 1.
        Static TakeNextDevice As Integer
        ' Start-up phase. It grows by one after each full pass over the devices until it reaches
        ' 4, and is set to 4 at once when there are no devices. The command atom, the command
        ' table, event reads and TCP event handling all wait for phase 4. With three devices that
        ' takes twelve calls.
        Static BereichGLV As Integer
        ' Runs of HandleTcpEvents right after a command, at most 3, ending early when the event
        ' signal disappears.
        Static sendCnt As Integer
        ' Set when xCheckForMsg reports messages, or during system start-up in phase 4. The next
        ' call then reads all events, in phase 4 only, and ends.
        Static ReadCheckEvents As Boolean
        ' Manages the delay for programming devices. When ProgDeviceWaiting counts down to 0 and
        ' one of them is online, this is set and the count restarts at 3, so Prog_Devices runs
        ' three passes later. If none is online at 0, Prog_Devices runs at once.
        Static ProStartupOk As Boolean

        ' Errors are caught only without DebugOn; in debug mode they reach the caller. The numeric
        ' labels in the body let Erl name the failing step in the error message.
        If (Not DebugOn) Then
            On Error GoTo L0
        End If

300:    If (ShowAreaTrspListIdx > 0) Then
301:        ShowAreaTrspList(ShowAreaTrspListIdx)
302:        ShowAreaTrspListIdx = 0
303:    End If
101:    SuspendTimer1 = 0
102:    If (CommitRequired) Then
            ' execute Prefix COMMIT
103:        If (Not Commit()) Then
104:            Exit Sub
            End If
106:    End If
107:    If (DoCloseSockets) Then
108:        CloseSockets()
109:    End If
110:    Do
111:        If (Not onlineF.DoTextList()) Then
112:            Exit Do
            End If
114:    Loop
        ' initialize every minute
115:    If (Counter60xxx) Then
116:        Counter60xxx = False
117:        For xxi = 1 To ActiveDevices
118:            If (xDevice(xxi).OnlineStatus = -1) Or _
                        (xDevice(xxi).OnlineStatus = 1) Then
119:                Exit For
                End If
121:        Next xxi
122:        If (xxi > ActiveDevices) Then
123:            If (xcomm1.PortOpen) Then
124:                xcomm1.PortOpen = False
125:            End If
126:        End If
127:        If (Not Get_Handhelds_hDevice()) Then
128:            Exit Sub
            End If
130:        For xxi = 1 To ActiveDevices
131:            Set_LoHi_CheckValue(xDevice(xxi), (xxi = 1))
132:        Next xxi
133:        Exit Sub
        End If
        ' initialize every hour
135:    If (Counter60) Then
136:        Counter60 = False
137:        Check_StammGueltigVon()
138:        Check_StammGueltigBis()
139:        Check_StammGueltigX()
304:        Check_StammTempRechteBis()
305:        Check_StammTempRechteVon()
306:        Check_StammAreaDuration(False)
140:        Exit Sub
        End If
142:    If (ReadCheckEvents) Then
143:        ReadCheckEvents = False
144:        If (BereichGLV = 4) Then
145:            Read_Events_All()
146:        End If
147:        Exit Sub
        End If
400:    If (CheckDallevexAlive) Then
401:        If (PSRVTCP.TcpEventAtomI = 0) Or SystemStart Or R1_CmdDone Then
402:            CheckDallevexAlive = False
403:            SendDallevexAliveCmd_All()
404:            R1_CmdDone = False
405:            Exit Sub
            End If
407:    End If
600:    If (Udp56DeviceCnt > 0) OrElse (Udp78DeviceCnt > 0) Then
601:        If (Not FirstPSrvStartDone) Then
602:            FirstPSrvStartDone = True
603:            Start_ELS5PSRV()
604:        End If
605:    End If
149:    If (ReadVersionRequired) Then
150:        ReadVersionRequired = False
151:        Read_Version_All()
152:        Read_EpromType_All()
153:        Read_BatteryStat_All() ' nur PRO-Version
500:        Read_TuerStatus_Udp2() ' nur PRO-Version
            ' This exit ends the call after the version, EPROM type, battery and door-status
            ' reads. The date/time send and the later steps wait for the next call.
            Exit Sub
        End If
155:    If (SendDateTime) Then
307:        If (TimeInFirst5SecondsIfPtg()) Then
308:            If (PSRVTCP.TcpEventAtomI = 0) Or SystemStart Then
156:                SendDateTime = False
157:                Send_DateTime_All()
158:                Exit Sub
159:            End If
310:        End If
        End If
160:    If (EXTERN_KOMGEH) Then
161:        If (CheckAppendZLog) Then
162:            CheckAppendZLog = False
163:            AppendLogZutritt()
164:        End If
165:    End If
166:    If (AUSSENSTELLEN) Then
167:        If (CheckAutoDial) Then
168:            CheckAutoDial = False
169:            Check_AutoDial_All()
170:        End If
171:    End If
501:    If (Not Counter5) Then
502:        If (BereichGLV = 4) Then
503:            FindOnlineCmdAtom()
504:            If (OnlineCmdAtomI <> 0) Then
505:                DisableNextCounter5 = True
506:                Counter5 = True
507:            End If
508:        End If
509:    End If
172:    If (Counter5 And (BereichGLV = 4)) Then
173:        If (Not Check_OnlineCmd(vLfdNr, vdatum, vkommando, xdest, zdest, vParameter)) Then
174:            Exit Sub
            End If
176:        If (vkommando = "") Then
                ' kein Kommando vorhanden
510:            DeleteOnlineCmdAtom()
177:            Counter5 = False
178:        Else
                ' Kommando vorhanden
179:            Execute_OnlineCmd(vLfdNr, vdatum, vkommando, xdest, zdest, vParameter)
180:            If (vkommando = "RD") Or (vkommando = "R1") Then
181:                TakeNextDevice = 0
182:            End If
183:            If (vkommando = "R1") Then Exit Sub
184:        End If
185:    End If
186:    Application.DoEvents()
187:    If (ActiveDevices > 0) Then
188:        TakeNextDevice = TakeNextDevice + 1
189:        If (TakeNextDevice > ActiveDevices) Then
190:            TakeNextDevice = 1
191:        End If
511:        If (Not FirstPSrvStartDone) Then
512:            FirstPSrvStartDone = True
513:            Start_ELS5PSRV()
514:        End If
408:        If (BereichGLV = 4) Then
409:            If ((TakeNextDevice Mod 10) = 1) Then
410:                If (PSRVTCP.TcpEventAtomI = 0) Then
411:                    PSRVTCP.FindTcpEventAtom()
412:                    If (PSRVTCP.TcpEventAtomI = 0) Then
413:                        If (EventTimer(0, 2)) Then
414:                            If (PSRVTCP.GetDiffTcpEventDat() <> 0) Then
415:                                PSRVTCP.AddTcpEventAtom()
416:                            End If
417:                            EventTimer(5000, 1)
418:                        End If
419:                    End If
420:                End If
421:            End If
422:            If (PSRVTCP.TcpEventAtomI <> 0) Then
423:                If (vkommando <> "") Then
424:                    For sendCnt = 1 To 3
425:                        PSRVTCP.HandleTcpEvents()
426:                        If (PSRVTCP.TcpEventAtomI = 0) Then Exit For
427:                    Next sendCnt
428:                Else
429:                    PSRVTCP.HandleTcpEvents()
                    End If
430:                EventTimer(5000, 1)
431:            End If
432:            If (SystemStart) Then
433:                If (Not ReadCheckEvents) Then
434:                    ReadCheckEvents = True
435:                End If
436:            End If
437:        End If
            ' read next value
192:        Send_Status_Command(xDevice(TakeNextDevice))
193:        If (TakeNextDevice = ActiveDevices) Then
194:            If (BereichGLV < 4) Then
195:                incrI(BereichGLV, 1)
196:            End If
197:            If (ProgDeviceWaiting > 0) Then
198:                ProgDeviceWaiting = ProgDeviceWaiting - 1
199:                If (ProgDeviceWaiting = 0) Then
                        ' Erster Start, aktiviere Programmiergeräte mit etwas Verzögerung,
                        ' wenn min. ein Programmiergerät wieder online ist.
200:                    If (Not ProStartupOk) Then
201:                        If (TryCheckProgDevice()) Then
202:                            ProStartupOk = True
203:                            ProgDeviceWaiting = 3
204:                        End If
205:                    End If
206:                    If (ProgDeviceWaiting = 0) Then
207:                        ProStartupOk = False
208:                        Prog_Devices()
209:                    End If
210:                End If
211:            End If
212:            If (xCheckForMsg(PSRVTCP.TcpEventAtomI <> 0)) Then
213:                ReadCheckEvents = True
214:            Else
                    ' evtl. Timer1 auf 10ms stellen
438:                If (PSRVTCP.TcpEventAtomI = 0) And (Not Counter5) Then
439:                    SuspendTimer1 = 10
440:                End If
216:            End If
217:        End If
218:    Else
219:        BereichGLV = 4
220:    End If
221:    Exit Sub

' Reached only without DebugOn. vdatum is reused to build the message: the time, the Erl label of
' the failing step, and the error number and text.
L0:
        xxi = Erl()
        vdatum = Now() & vbCrLf
        vdatum = vdatum & "<DoMainLoop(" & CStr(xxi) & ")>" & vbCrLf & vbCrLf
        vdatum = vdatum & lg(145) & ": " & CStr(Err.Number) & vbCrLf
        vdatum = vdatum & "(" & Err.Description & ")"

        ' The running flag for this line number is reset to "0" before the message box appears, so
        ' it is already cleared while the box waits for the user.
        SaveSetting(AppTitle, "Settings", using1I("online5F_Running_#", xLineNr), "0")
        MsgBox1(vdatum, MsgBoxStyle.Exclamation)
        ' End follows right after closing the form and stops the whole process.
        onlineF.Close()

        End ' ELS5 LINE -Stop

    End Sub

    ''' <summary>
    ''' True when every character is a printable ASCII code from 0x20 to 0x7E. The first other
    ''' character jumps past the assignment and leaves False. An empty string gives True.
    ''' </summary>
    Public Function IsAsciiString(ByVal s As String) As Boolean
        Dim z As Integer
        Dim i As Integer
        Dim n As Integer

        z = Len(s)
        For i = 1 To z
            n = Asc(Mid$(s, i, 1))
            If (n < &H20) Or (n > &H7E) Then GoTo L1
        Next i
        IsAsciiString = True
L1:
    End Function

    ''' <summary>
    ''' Counts rows with a select Count(*) through ReadXRowsXFields, using IgnoreRet 100. A failed
    ''' query sets DbError and returns DefaultValue. A count of 0, or a value valI cannot read, also
    ''' returns DefaultValue, so callers cannot tell zero rows from the default. Check_OnlineCmd
    ''' passes 0 and so gets 0 for an empty table.
    ''' </summary>
    Public Function Get_Count(ByVal xtable As String, _
            ByVal xwhere As String, ByVal DefaultValue As Integer, _
            ByRef DbError As Boolean) As Integer
        DbError = False

        Dim xxfield As String
        Dim xxorder As String
        Dim i As Integer
        Dim ff(,) As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim doit As Boolean

        xxfield = "Count(*)"
        xxorder = ""
        maxcol = 1
        maxrec = 1
        ReDim ff(maxrec, maxcol)

        If (Not _
            ReadXRowsXFields(xtable, xxfield, xwhere, xxorder, _
                maxcol, maxrec, ff, 100, doit, recfound, moredata)) Then
            ff = Nothing
            DbError = True
            Get_Count = DefaultValue
            Exit Function
        End If

        i = valI(ff(1, 1))
        If (i = 0) Then
            Get_Count = DefaultValue
        Else
            Get_Count = i
        End If
        ff = Nothing
    End Function

    ''' <summary>
    ''' Callback for EnumWindows, run once per top-level window. It reads the title and looks for
    ''' WindowCaption in it, ignoring case. ProcID 1111 needs the caption at the very start of the
    ''' title, followed by nothing or by one of the engine subtitles tested below. Any other ProcID
    ''' accepts any title that contains the caption. A match stores the handle in WindowHWnd and
    ''' returns 0, which stops the enumeration; every other path returns 1.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        ' ProcID holds the value from the calling procedure
        ' denotes search for full or partial title
        Dim RetVal As Integer
        Dim MaxLen As Integer
        Dim Text As String
        Dim WdwText As String
        Dim TextLen As Integer
        Dim WdwTextLen As Integer

        ' GetWindowTextLength counts no terminator, so one more character is allocated. RetVal,
        ' and TextLen, is the count GetWindowText actually copied.
        MaxLen = GetWindowTextLength(hwnd)
        If (MaxLen > 0) Then
            MaxLen = MaxLen + 1
            Text = New String(vbNullChar, MaxLen)
            RetVal = GetWindowText(hwnd, Text, MaxLen)
            TextLen = RetVal
            If (RetVal > 0) Then

                WdwText = Microsoft.VisualBasic.Mid$(Text, 1, RetVal)
                RetVal = InStr(1, WdwText, WindowCaption, CompareMethod.Text)
                If (RetVal > 0) Then
                    WdwTextLen = Len(WindowCaption)
                    ' Example: caption "ELS5 LINE1" matches title "ELS5 LINE10" at position 1. The
                    ' title is one character longer, and that character is "0" rather than a
                    ' listed subtitle, so the window is skipped.
                    If (ProcID = 1111) Then ' suche exakten Windowstext
                        ' Ein Fensteruntertitel ist erlaubt,
                        ' z.B. " - Adaptive Server Anywhere"
                        ' oder " - SQL Anywhere".
                        If (RetVal <> 1) Then GoTo L1
                        If Not _
                            ((RetVal = 1) And (TextLen = WdwTextLen)) Then
                            If (Not (Microsoft.VisualBasic.Mid$(WdwText, WdwTextLen + 1, 27) _
                                    = " - Adaptive Server Anywhere")) Then
                                If (Not (Microsoft.VisualBasic.Mid$(WdwText, WdwTextLen + 1, 15) _
                                    = " - SQL Anywhere")) Then
                                    If (Not ((RetVal = 1) And _
                                        (InStr(WdwTextLen + 1, WdwText, "SQL Anywhere", CompareMethod.Text) > 0))) Then
                                        GoTo L1
                                    End If
                                End If
                            End If
                        End If


                        WindowHWnd = hwnd
                        Exit Function

                    Else ' suche Fenster, dessen Text WindowCaption enthält, z.B. ELS5LINE - Linie 1
                        WindowHWnd = hwnd
                        Exit Function

                    End If

                End If
            End If
        End If

L1:
        EnumWindowsProc = 1

    End Function

    ''' <summary>
    ''' Enumerates all top-level windows with EnumWindowsProc. FindOnly selects the exact-title mode
    ''' 1111; otherwise the contains mode 1234 is used. EnumWindows returns non-zero only when it
    ''' went through every window without the callback stopping it, so that result means no match.
    ''' On a match hwnd gets the handle and the result is True; otherwise hwnd is left unchanged.
    ''' </summary>
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, _
            Optional ByVal FindOnly As Boolean = False) As Boolean
        WindowCaption = wCaption
        WindowHWnd = 0
        Dim RetVal As Integer
        Dim ProcID As Integer
        If (FindOnly) Then
            ProcID = 1111
        Else
            ProcID = 1234
        End If

        RetVal = EnumWindows(AddressOf EnumWindowsProc, ProcID)
        If (RetVal <> 0) Then Exit Function
        If (WindowHWnd = 0) Then Exit Function

        ' Window wurde gefunden!!!
        hwnd = WindowHWnd
        FindWindowByEnum = True

    End Function

    ''' <summary>
    ''' Finds the tool folder of the older engine versions. nr 0 tries versions 8 and then 9; any
    ''' other nr tries only that version. For each version, the environment variable named by
    ''' using1I from "ASANY#" and the version gives an install path. Its win32 subfolder counts only
    ''' if it holds both dbbackup.exe and dbstop.exe. The first match, with a trailing backslash,
    ''' goes to SybaseWin32Dir, which stays "" when nothing fits.
    ''' </summary>
    Public Sub Check_Sybase89Win32Dir(ByVal nr As Integer)
        Dim i As Integer
        Dim si As Integer
        Dim ei As Integer
        Dim x As String
        Dim y As String
        SybaseWin32Dir = ""

        If (nr = 0) Then
            si = 8
            ei = 9
        Else
            si = nr
            ei = nr
        End If

        For i = si To ei

            y = Environ(using1I("ASANY#", i))
            If (y <> "") Then
                x = y & "\win32\"
                If (FileExists(x & "dbbackup.exe", False)) Then
                    If (FileExists(x & "dbstop.exe", False)) Then
                        SybaseWin32Dir = x
                        Exit Sub
                    End If
                End If
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Same search for versions 10 and later. With nr 0 it runs from 18 down to 10, so the newest
    ''' installed version wins; any other nr tests only that version. Version 10 keeps its tools in
    ''' win32, later ones in Bin32. On success SQLANY1X gets the version.
    ''' </summary>
    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        Dim i As Integer
        Dim si As Integer
        Dim ei As Integer
        Dim x As String
        Dim y As String
        SybaseWin32Dir = ""

        If (nr = 0) Then
            si = 18
            ei = 10
        Else
            si = nr
            ei = nr
        End If

        For i = si To ei Step -1 ' ACHTUNG: !!! Rückwärtszählen !!!

            y = Environ(using1I("SQLANY#", i))
            If y Is Nothing Then
                y = ""
            End If
            ' Only a direct request for version 12 falls back, when its variable is missing, to
            ' the SQLAnywhere12 key of the main ini and then to the sqlany12 folder under AppDir.
            ' The nr 0 scan has no such fallback.
            If (y = "") Then
                If (nr = 12) Then
                    y = SearchIniString(ELS5_Inifile, "Settings", "SQLAnywhere12", "")
                    If (y = "") Then
                        y = AppDir & "sqlany12"
                    End If
                End If
            End If

            If (y <> "") Then
                If (i = 10) Then
                    x = y & "\win32\"
                Else
                    x = y & "\Bin32\"
                End If

                If FileExists(x & "dbbackup.exe", False) Then
                    If FileExists(x & "dbstop.exe", False) Then
                        SybaseWin32Dir = x
                        SQLANY1X = i
                        Exit Sub
                    End If
                End If
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash or directory separator, or the whole string when
    ''' there is none. "" stays "".
    ''' </summary>
    Private Function ExtractFileName(ByVal dd As String) As String
        Dim i As Integer
        Dim le As Integer

        le = Len(dd)
        If (le = 0) Then
            ExtractFileName = ""
            Exit Function
        End If

        For i = le To 1 Step -1
            If (Mid$(dd, i, 1) = "\") Or (Mid$(dd, i, 1) = IO.Path.DirectorySeparatorChar) Then
                ExtractFileName = Mid$(dd, i + 1)
                Exit Function
            End If
        Next i
        ExtractFileName = dd

    End Function

    ''' <summary>
    ''' True only when the runtime reports OS version 6.2.
    ''' </summary>
    Private Function IsWin8() As Boolean
        Dim osVersion As Version = Environment.OSVersion.Version()
        If osVersion.Major = 6 AndAlso osVersion.Minor = 2 Then
            IsWin8 = True
        Else
            osVersion = Nothing
            IsWin8 = False
        End If
    End Function


    ''' <summary>
    ''' Start-up of a line process; it returns False, after any message, when the process must not
    ''' go on. Order of steps: switches; the application folder and ini paths; line number; language
    ''' file; exe name; the single-window check; table names and defaults; the OEM table; COM port
    ''' and tuning values; service check; atoms and TCP port; and last the database. A False result
    ''' from any step ends start-up.
    ''' </summary>
    Public Function MainInit() As Boolean
        ' MainInit wird in ELS5PSRV (SERVICE1) verwendet
        Dim rep As String
        Dim i As Integer
        Dim le As Integer
        Dim si As String
        Dim errx As Integer
        Dim s1 As String
        Dim s3 As String
        Dim s5 As String
        Dim lgelsx As String
        Dim elsx As String
        Dim hwnd As Integer
        Dim xComPort As Integer

        '####################################################################
        ' Standard-setting
        WINDOWS_8 = IsWin8()

        AppTitle = My.Application.Info.Title

        AppTitle = "ELS5 LINE"

        ' Kommandozeile in Grossbuchstaben umwandeln
        Dim XCMD As String = " " & UCase$(Microsoft.VisualBasic.Command()) & " "

        ' The command line was uppercased and wrapped in blanks above, so each switch is matched
        ' as " /NAME " with blanks on both sides: "/ALLX" does not count as /ALL.
        hForeGroundWindow = GetForegroundWindow()

        ' Check for /DEBUG
        i = InStr(XCMD, " /DEBUG ")
        If (i = 0) Then
            i = InStr(XCMD, " /DEBUGMODE ")
        End If
        DebugOn = False
        i = InStr(XCMD, " /ALL ")
        LowHighDoAll = (i > 0)

        CheckMsgDone = True
        i = InStr(XCMD, " /AREACONFIG ")

        ' /AREACONFIG changes the window title, skips the service check and sends licence errors
        ' to plain message boxes.
        DoAreaConfig = (i > 0)

        ' With /NET2ELS5 the application folder is three levels above the exe folder and
        ' IDE_ACTIVE is set; otherwise it is the exe folder. The drive is changed too when the
        ' path starts with a drive letter, so relative file names resolve in that folder.
        i = InStr(1, XCMD, " /NET2ELS5 ", CompareMethod.Text)
        If i > 0 Then
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir0 = CurDir()
            PSRVTCP.IDE_ACTIVE = True
        Else
            AppDir0 = My.Application.Info.DirectoryPath
        End If

        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
        ChDir(AppDir0)
        AppDir = AppDir0

        ' AddBS gives AppDir the trailing backslash that every path built from it relies on;
        ' AppDir0 keeps the form without it.
        AddBS(AppDir)

        ELS5_Inifile = AppDir & "els5.ini"
        LINE_Inifile = AppDir & "els5line.ini"

        ' Find the LINE-Nummer
        ' check /LINE:xx
        i = InStr(XCMD, " /LINE:")
        ' " /LINE:" is seven characters long, so i + 7 is the first digit. Digits are collected up
        ' to the first non-digit. StringToInt clamps the result to 0..33, and both 0 and 33 mean
        ' no valid number. "/LINE:5" gives 5; "/LINE:40" is clamped to 33 and falls back to the
        ' ini. With no digits, CInt fails and the default 0 applies.
        If (i > 0) Then
            le = i + 7
            rep = ""
            Do
                si = Mid$(XCMD, le, 1)
                If (si < "0") Then
                    Exit Do
                ElseIf (si > "9") Then
                    Exit Do
                Else
                    rep = rep & Mid$(XCMD, le, 1)
                    le = le + 1
                End If
            Loop
            xLineNr = StringToInt(rep, 0, 0, 33)
            If (xLineNr = 0) Or (xLineNr = 33) Then
                xLineNr = 0
            End If

        Else
            xLineNr = 0
        End If

        If (xLineNr = 0) Then
            rep = SearchIniString(LINE_Inifile, "Settings", _
                "LineNr", "@")
            If (rep = "@") Then
                xLineNr = 1
            Else
                xLineNr = StringToInt(rep, 0, 0, 17)
                If (xLineNr = 0) Or (xLineNr = 17) Then
                    xLineNr = 1
                End If
            End If
        End If

        ' The line number in effect is stored, so a later start without /LINE uses it.
        ' WriteIniString writes only when the value changed.
        WriteIniString(LINE_Inifile, "Settings", "LineNr", CStr(xLineNr))
        '####################################################################

        ' set language
        s5 = SearchIniString(LINE_Inifile, "Settings", "Language", "@@")
        ' The line ini wins over the main ini. Any code other than UK, NL, FR, SP or IT, an empty
        ' one included, becomes GR.
        If (s5 = "@@") Then
            s5 = SearchIniString(ELS5_Inifile, "Settings", "Language", "@@")
        End If
        s3 = UCase$(s5)

        Select Case s3
            Case "UK"
                xLG_PG = 2
            Case "NL"
                xLG_PG = 3
            Case "FR"
                xLG_PG = 4
            Case "SP"
                xLG_PG = 5
            Case "IT"
                xLG_PG = 6
            Case Else
                s5 = "GR"
                xLG_PG = 1
        End Select

        lgelsx = AppDir & "els5line.lg"
        ' This message is built in German or English from the chosen code, because lg is not
        ' loaded yet.
        If (Not FileExists(lgelsx, False)) Then
            If (StrEqual(s5, "GR")) Then
                s3 = using1S("Textfile: # nicht gefunden !", lgelsx)
            Else
                s3 = using1S("Language file: # not found !", lgelsx)
            End If
            MsgBox(s3, MsgBoxStyle.Critical, AppTitle)
            Return False
        End If

        ' From here on lg can be used.
        If (Not LoadTextFile(lgelsx, s5, MAX_SZ)) Then
            Return False ' ANWENDUNGSENDE 
        End If

        ' The exe file name must equal the assembly name plus ".exe", compared by StrUnEqual. A
        ' renamed exe stops start-up with lg(13) and lg(14).
        elsx = LCase$(My.Application.Info.AssemblyName & ".EXE")

        s5 = ExtractFileName(Application.ExecutablePath)
        If (StrUnEqual(elsx, s5)) Then
            s3 = using2S(lg(13), AddChr34(elsx), AddChr34(s5)) & ".!" & vbCrLf
            s3 = s3 & lg(14)
            MsgBoxDbg(s3, MsgBoxStyle.Critical)
            Return False
        End If

        s5 = using1S(lg(15), AppTitle)
        s5 = lg(362)

        s3 = AppTitle & CStr(xLineNr)
        If (DoAreaConfig) Then
            s5 = "LINE" & CStr(xLineNr)
            s3 = Format2(lg(180), lg(198)) & " - " & s5
        End If

        AppTitle = "ELS5LINE-MAIN"
        ' Looks for a window titled exactly as this line's window (ELS5 LINE1 is not ELS5 LINE10).
        ' If one is found, it is restored (9) or shown (5) and brought to the front, and start-up
        ' ends, so only one instance runs per line.
        If (FindWindowByEnum(s3, hwnd, True)) Then

            If (IsIconic(hwnd) <> 0) Then
                i = ShowWindow(hwnd, 9)
            Else
                i = ShowWindow(hwnd, 5)
            End If

            ' ShowWindow returns non-zero when the window was already visible before the call, and
            ' only then is it brought to the front.
            If (i <> 0) Then
                SetForegroundWindow(hwnd)
            End If

            Return False

        End If

        ' AppTitle now holds the line's own title. The SaveSetting calls below and in DoMainLoop's
        ' error handler are keyed by it, so settings are kept per line.
        AppTitle = s3

        ' Defaults. Start_els5db replaces DB_SERV and DB_START when the main ini has
        ' SQLservername. The table names come from lg entries; TBL_ONLINE_CMD and TBL_KOMMANDO
        ' both use lg(21).
        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        TBL_LESER = lg(146)
        TBL_STAMMSATZ = lg(16)
        TBL_ZUTRITTSRECHT = lg(17)
        TBL_AUFENTHALT = lg(18)
        TBL_EREIGNIS = lg(19)
        TBL_EREIGNISINFO = lg(20)
        TBL_KOMMANDO = lg(21)
        TBL_ONLINESTAT = lg(22)
        TBL_ONLINE_CMD = lg(21)
        TBL_HANDHELD_CMD = lg(23)
        TBL_HANDHELD_STAMM = lg(24)
        TBL_GRUPPENZUORDNUNG = lg(264)
        ' These texts pass through CheckSql and are cut to 20 characters.
        MASTER_CARD = StringMaxChars(CheckSql(lg(25)), 20)
        VALID_CHECK = StringMaxChars(CheckSql(lg(27)), 20)
        VALID_LESER = StringMaxChars(CheckSql(lg(190)), 20)

        ' Wochentage erzeugen
        ' The Week-days
        wtag(0) = lg(28) & "."
        wtag(1) = lg(29) & "."
        wtag(2) = lg(30) & "."
        wtag(3) = lg(31) & "."
        wtag(4) = lg(32) & "."
        wtag(5) = lg(33) & "."
        wtag(6) = lg(34) & "."

        With komgehRec
            .Initialize()
            .tserv = "1"c ' service id valid for type
            .sep0 = "|"c
            .sep1 = .sep0
            .sep2 = .sep0
            .sep3 = .sep0
            .sep4 = .sep0
            .sep5 = .sep0
            .CrLf.Value = vbCrLf
        End With

        ' Access log paths in the application folder.
        ZUTRITT_LOGFILE = AppDir & "zutritt.log"
        ZUTRITT_X_LOGFILE = AppDir & "zutrittx.log"

        ' These three flags make the first DoMainLoop calls run the per-minute device setup, the
        ' alive command and the date/time send.
        Counter60xxx = True
        CheckDallevexAlive = True
        SendDateTime = True
        OnlineLogFile = "els5line.rtf"
        CaptLineExefile = "capt5line.exe"

        ' A file that cannot be opened shows its path and the error text; a wrong length shows the
        ' length message. Both end start-up.
        If (Not InitOemAndAnsi(rep, errx)) Then
            If (errx < 0) Then
                MsgBoxDbg(rep & " hat nicht die vorgeschriebene Länge von 256 Bytes!", MsgBoxStyle.Exclamation)
            Else
                MsgBoxDbg(rep & vbCrLf & _
                    ErrorToString(errx), MsgBoxStyle.Exclamation)
            End If
            Return False
        End If

        ' check /COM:x
        i = InStr(XCMD, " /COM")

        ' " /COM" is five characters long, so i + 5 is the first character after COM. Only the
        ' digits 1 to 8 are collected. "/COM3" gives 3. "/COM:3" or "/COM9" collect nothing, CInt
        ' fails, and the ini value is used. StringToInt clamps to 0..9, with 0 and 9 treated as no
        ' value. A valid port sets ComParameterFound.
        If (i > 0) Then
            le = i + 5
            rep = ""
            Do
                si = Mid$(XCMD, le, 1)
                If (si < "1") Then
                    Exit Do
                ElseIf (si > "8") Then
                    Exit Do
                Else
                    rep = rep & Mid$(XCMD, le, 1)
                    le = le + 1
                End If
            Loop
            xComPort = StringToInt(rep, 0, 0, 9)
            If (xComPort = 0) Or (xComPort = 9) Then
                xComPort = 0
            Else
                ComParameterFound = True
            End If

        Else
            xComPort = 0
        End If

        ' The ini fallback uses the same range, with 1 as default. The result is stored back under
        ' DeviceXX_ComPort, so a port given on the command line becomes the stored default.
        If (xComPort = 0) Then
            rep = SearchIniString(ELS5_Inifile, "Settings", _
                "DeviceXX_ComPort", "@")
            If (rep = "@") Then
                xComPort = 1
            Else
                xComPort = StringToInt(rep, 0, 0, 9)
                If (xComPort = 0) Or (xComPort = 9) Then
                    xComPort = 1
                End If
            End If
        End If

        WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_ComPort", CStr(xComPort))

        ' /MIN stores "1" as onlineF_WindowState under this line's title.
        If (InStr(XCMD, " /MIN ") > 0) Then
            SaveSetting(AppTitle, "Settings", "onlineF_WindowState", "1")
        End If

        ' check /WAIT:xx
        i = InStr(XCMD, " /WAIT:")
        ' Same digit scan as for /LINE; the result is clamped to 0..120.
        If (i > 0) Then
            le = i + 7
            rep = ""
            Do
                si = Mid$(XCMD, le, 1)
                If (si < "0") Then
                    Exit Do
                ElseIf (si > "9") Then
                    Exit Do
                Else
                    rep = rep & Mid$(XCMD, le, 1)
                    le = le + 1
                End If
            Loop
            xWAIT_Server = StringToInt(rep, 0, 0, 120)
        End If

        ' Only "1" enables ShutDownRF_Ok. Any value other than "0" or "1", a missing key included,
        ' is rewritten as "0".
        rep = SearchIniString(LINE_Inifile, "Settings", _
            "ShutDownRF", "@")
        ShutDownRF_Ok = False
        If rep <> "0" Then
            If rep = "1" Then
                ShutDownRF_Ok = True
            Else
                WriteIniString(LINE_Inifile, "Settings", "ShutDownRF", "0")
            End If
        End If

        ' SendDevice is set up only when the TCP_IP_ON_ACCESS section has a SendDevice key.
        rep = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", _
            "SendDevice", "@")
        If (rep <> "@") Then
            SendDevice.Initialize()
            Build_SendDevice(rep)
        End If

        ' Same rule for WriteLogFile: logging stays disabled unless the key is "1", and any other
        ' value except "0" is rewritten as "0".
        rep = SearchIniString(LINE_Inifile, "Settings", _
            "WriteLogFile", "@")
        DisableLogFile = True
        If rep <> "0" Then
            If (rep = "1") Then
                DisableLogFile = False
            Else
                WriteIniString(LINE_Inifile, "Settings", _
                    "WriteLogFile", "0")
            End If
        End If

        ' Unless /AREACONFIG is given or the main ini sets DisableService to "1", CheckMyService
        ' must succeed with the full command line, or start-up ends.
        If (Not (DoAreaConfig)) Then
            ' LINE SERVICE starten. Alle Linien in einem Dienst!
            rep = SearchIniString(ELS5_Inifile, "Settings", _
                "DisableService", "0")
            If (rep <> "1") Then
                If Not CheckMyService(XCMD) Then
                    Return False
                End If
            End If

        End If

        rep = SearchIniString(LINE_Inifile, "Settings", _
            "WaitNextDialog", "0")
        ' WaitNextDialog is clamped to 0..200.
        WaitNextDialog = valI(rep)
        If (WaitNextDialog < 0) Then
            WaitNextDialog = 0
        ElseIf (WaitNextDialog > 200) Then
            WaitNextDialog = 200
        End If

        rep = SearchIniString(LINE_Inifile, "Settings", _
            "AddTimeout", "0")
        ' AddTimeout is clamped to -500..10000 and cut toward zero to a multiple of 10: 1234 gives
        ' 1230 and -15 gives -10.
        AddTimeout2 = valI(rep)
        If (AddTimeout2 < -500) Then
            AddTimeout2 = -500
        ElseIf (AddTimeout2 > 10000) Then
            AddTimeout2 = 10000
        End If
        If (AddTimeout2 <> 0) Then
            AddTimeout2 = (AddTimeout2 \ 10) * 10
        End If

        rep = SearchIniString(LINE_Inifile, "Settings", _
            "MaxDialogRetry", "4")
        ' MaxDialogRetry defaults to 4 and is clamped to 1..9, or to 1..19 with DebugOn.
        MaxDialogRetry = valI(rep)
        If (DebugOn) Then
            le = 19
        Else
            le = 9
        End If
        If (MaxDialogRetry < 1) Then
            MaxDialogRetry = 1
        ElseIf (MaxDialogRetry > le) Then
            MaxDialogRetry = le
        End If

        ' The command atom name and the TCP event atom are set up before the database starts, and
        ' the TCP event atom is added right away. PServEventFile is named per line.
        InitOnlineCmdAtom()
        PSRVTCP.InitTcpEventAtom()
        PSRVTCP.AddTcpEventAtom()
        PSRVTCP.PServEventFile = AppDir & using1I("psrv-ev#.dat", xLineNr)

        rep = SearchIniString(LINE_Inifile, "Settings", _
            "PortNr", "")
        PSrvPort = valI(rep)
        If (PSrvPort < 1024) Or (PSrvPort > 65535) Then
            PSrvPort = 0
        End If
        If (PSrvPort = 0) Then
            PSrvPort = 9600 + xLineNr
            rep = CStr(PSrvPort)
            WriteIniString(LINE_Inifile, "Settings", _
                "PortNr", rep)
        End If

        rep = SearchIniString(LINE_Inifile, "Settings", _
                "SendAliveAll", "0")
        ' SendAliveAll and SendAliveNone are True only for "1".
        SendAliveAll = (rep = "1")

        rep = SearchIniString(LINE_Inifile, "Settings", _
                "SendAliveNone", "0")
        SendAliveNone = (rep = "1")

        ' Default of 16 minutes, written to the ini only with DebugOn. Values below 3 or above 60
        ' are clamped and the clamped value is written back. The result (le * 60 + 5) \ 5 is 193
        ' for 16, 37 for 3 and 721 for 60.
        s1 = "ProTW_ReactivatingMinutes"
        rep = SearchIniString(LINE_Inifile, "Settings", s1, "")
        If (rep = "") Then
            rep = "16"
            If (DebugOn) Then
                WriteIniString(LINE_Inifile, "Settings", s1, rep)
            End If
        End If

        le = valI(rep)
        If (le < 3) Then
            le = 3
            WriteIniString(LINE_Inifile, "Settings", s1, _
                CStr(le))
        End If

        If (le > 60) Then
            le = 60
            WriteIniString(LINE_Inifile, "Settings", s1, _
                CStr(le))
        End If

        ONLINE_ERROR_PRO_TW = (le * 60 + 5) \ 5

        ' Same rules with a default of 9, giving (540 + 5) \ 5 = 109.
        s1 = "Other_ReactivatingMinutes"
        rep = SearchIniString(LINE_Inifile, "Settings", s1, "")
        If (rep = "") Then
            rep = "9"
            If (DebugOn) Then
                WriteIniString(LINE_Inifile, "Settings", s1, rep)
            End If
        End If

        le = valI(rep)
        If (le < 3) Then
            le = 3
            WriteIniString(LINE_Inifile, "Settings", s1, _
                CStr(le))
        End If

        If (le > 60) Then
            le = 60
            WriteIniString(LINE_Inifile, "Settings", s1, _
                CStr(le))
        End If

        ONLINE_ERROR_OTHER = (le * 60 + 5) \ 5

        ' Randomize seeds Rnd from the clock. PServStartSek records the start time through
        ' TagesSekNow.
        Randomize()
        SystemStart = True
        PSRVTCP.PServStartSek = PSRVTCP.TagesSekNow()
        SetProBatteryCheckTime()
        ' The database comes last. If it cannot be started or found, MainInit fails and the device
        ' layers below are not initialised.
        If (Not Start_els5db()) Then
            Return False
        End If

        PTG_ACM_RDR_Initialize()
        PSRVTCP.PSRVTCP_Initialize()
        DC_Initialize()
        MainInit = True

    End Function

    ''' <summary>
    ''' Each character becomes the two hex digits of its code: "AB" gives "4142". A code above 255
    ''' keeps only its last two digits through hex0. StringToHex below does the same.
    ''' </summary>
    Public Function StringToHex2x(ByVal s As String) As String
        Dim s2 As String
        Dim x As String
        Dim i As Integer
        Dim j As Integer
        s2 = ""

        j = Len(s)
        For i = 1 To j
            x = hex0(Asc(Mid$(s, i, 1)), 2)
            s2 = s2 & x
        Next i

        StringToHex2x = s2
    End Function

    ' Wandelt x in die hexadezimale Darstellung mit der Anzahl stellen um
    Public Function hex0(ByVal x As Integer, _
        ByVal stellen As Integer) As String
        ' Pads with zeros on the left and keeps the last stellen digits: hex0(10, 4) is "000A" and
        ' hex0(&H12345, 4) is "2345", so larger values lose their high digits.
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Returns the weekday text with a dot, then dd.MM.yyyy HH:mm, adding seconds when DoFullTime
    ''' is set. The texts are copied from lg once, on the first call, in the order Weekday uses with
    ''' Sunday first: index 1 takes lg(34) and index 2 takes lg(28). lg must be loaded before the
    ''' first call, or the copies stay empty.
    ''' </summary>
    Public Function TagDatumZeit(Optional ByVal DoFullTime As Boolean = False) As String
        Static wtagLG(7) As String
        Static DoOnce As Boolean
        Dim xDayOfWeek As Integer

        If (Not DoOnce) Then
            DoOnce = True
            wtagLG(1) = lg(34)
            wtagLG(2) = lg(28)
            wtagLG(3) = lg(29)
            wtagLG(4) = lg(30)
            wtagLG(5) = lg(31)
            wtagLG(6) = lg(32)
            wtagLG(7) = lg(33)
        End If

        xDayOfWeek = Weekday(Now, FirstDayOfWeek.Sunday)

        If (DoFullTime) Then
            TagDatumZeit = wtagLG(xDayOfWeek) & ". " & _
                VB6.Format(Now, "dd.MM.yyyy HH:mm:ss")
        Else
            TagDatumZeit = wtagLG(xDayOfWeek) & ". " & _
                VB6.Format(Now, "dd.MM.yyyy HH:mm")
        End If
    End Function

    Public Function StringToHex(ByVal s As String) As String
        Dim s2 As String
        Dim x As String
        Dim i As Integer
        Dim j As Integer

        s2 = ""

        j = Len(s)
        For i = 1 To j
            x = hex0(Asc(Mid$(s, i, 1)), 2)
            s2 = s2 & x
        Next i

        StringToHex = s2
    End Function

    ''' <summary>
    ''' Reads a decimal integer and returns it as four hex digits, low byte first: "258" is 0102 and
    ''' gives "0201".
    ''' </summary>
    Public Function IntStringToHexLoHi(ByVal s As String) As String
        Dim s2 As String

        s2 = hex0(valI(s), 4)
        IntStringToHexLoHi = Mid$(s2, 3, 2) & _
            Mid$(s2, 1, 2)
    End Function

    Public Function ByteStringToHex(ByVal s As String) As String

        ' Non-numeric or too large text gives valB's 0 and so "00".
        ByteStringToHex = hex0(valB(s), 2)
    End Function


    ' Wandelt Integer x in die numerische Darstellung
    '   mit der Anzahl stellen um
    Public Function str0(ByVal x As Integer, _
        ByVal stellen As Integer) As String
        ' str0(7, 3) gives "007". Longer numbers are cut from the left: str0(1234, 2) gives "34".
        str0 = Right(StringS("0", stellen) & CStr(x), stellen)
    End Function

    ''' <summary>
    ''' Same padding for trimmed text. str0SLeft pads on the right instead: "12" with 4 gives
    ''' "1200". The strSpace variants below pad with blanks in the same two ways.
    ''' </summary>
    Public Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        str0S = Right(StringS("0", stellen) & Trim(s), stellen)
    End Function

    Public Function str0SLeft(ByVal s As String, ByVal stellen As Integer) As String
        str0SLeft = Left(Trim(s) & StringS("0", stellen), stellen)
    End Function

    Public Function strSpace(ByVal x As Integer, _
        ByVal stellen As Integer) As String
        strSpace = Right(StringS(" ", stellen) & CStr(x), stellen)
    End Function

    Public Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        strSpaceS = Right(StringS(" ", stellen) & Trim(s), stellen)
    End Function

    Public Function strSpaceSLeft(ByVal s As String, ByVal stellen As Integer) As String
        strSpaceSLeft = Left(Trim(s) & StringS(" ", stellen), stellen)
    End Function

    ''' <summary>
    ''' A failed CInt (empty, non-numeric or overflowing text) gives DefaultValue. With MinValue and
    ''' MaxValue both 0 the value is returned unclamped; otherwise it is clamped, and the default is
    ''' clamped too. MainInit relies on this: with 0..33 every larger number becomes 33, which it
    ''' then treats as invalid.
    ''' </summary>
    Public Function StringToInt(ByVal s As String, _
        ByVal DefaultValue As Integer, _
        ByVal MinValue As Integer, _
        ByVal MaxValue As Integer) As Integer
        Dim x As Integer
        On Error GoTo L1
        x = CInt(s)
L0:
        If (MinValue = 0) And (MaxValue = 0) Then
            StringToInt = x
        Else
            StringToInt = MinI(MaxI( _
                x, MinValue), MaxValue)
        End If
        Exit Function

L1:
        x = DefaultValue
        Resume L0

    End Function

    ''' <summary>
    ''' The millisecond tick count masked to its low 30 bits, so the value is never negative and
    ''' wraps to 0 after 2^30 ms, about 12.4 days. The timers below compare against this value.
    ''' </summary>
    Public Function Get_TickCount() As Integer
        Const NBITS As Integer = 30
        Const BITS_TICKCOUNT As Integer = (1I << NBITS) - 1I

        Get_TickCount = My.Computer.Clock.TickCount And BITS_TICKCOUNT

    End Function

    ''' <summary>
    ''' Waits msec milliseconds, sleeping 1 ms and pumping messages on each round so the form stays
    ''' responsive. PauseTimer keeps a single start point, so only one pause can be timed at a time.
    ''' </summary>
    Public Sub pause(ByVal msec As Integer)
        PauseTimer(msec, 1)
        Do
            If (PauseTimer(0, 2)) Then Exit Sub
            DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' One-shot timer with its own static state. Mode 1 stores the start tick and the period and
    ''' returns False. Mode 2 returns True once the period has passed, then sets the period to 0, so
    ''' later mode-2 calls also return True until mode 1 runs again. If the tick value has wrapped
    ''' below the start, the period counts as passed. Example: start 1000 and period 80 give False
    ''' at 1050 and True at 1080.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, _
        ByVal mode As Integer) As Boolean
        Static StartCount As Integer
        Static repeatTime As Integer

        Select Case mode

            Case 1

                ' Startpunkt festlegen
                ' sofort 0 zurückgeben
                StartCount = Get_TickCount()
                repeatTime = msec

            Case 2

                ' prüfen, ob repeatTime kleiner
                ' die vergangene Zeit ist
                Dim count As Integer
                count = Get_TickCount()
                If (StartCount <= count) Then
                    If (count - StartCount < repeatTime) Then
                        ' keine Timer-Ereignis
                        Exit Function
                    End If
                Else ' StartCount > count
                    ' Zähler übergelaufen
                End If
                'Stop-Event generiert
                ' repeatTime auf 0 zurückstellen

                repeatTime = 0
                PauseTimer = True

        End Select

    End Function

    ''' <summary>
    ''' Same one-shot timer with separate state, used for the TCP event check in DoMainLoop, which
    ''' restarts it with 5000 ms after each check or handling. Before its first start both values
    ''' are 0, so the first mode-2 test is True.
    ''' </summary>
    Private Function EventTimer(ByVal msec As Integer, _
        ByVal mode As Integer) As Boolean
        Static StartCount As Integer
        Static repeatTime As Integer

        Select Case mode

            Case 1

                ' Startpunkt festlegen
                ' sofort 0 zurückgeben
                StartCount = Get_TickCount()
                repeatTime = msec

            Case 2

                ' prüfen, ob repeatTime kleiner
                ' die vergangene Zeit ist
                Dim count As Integer
                count = Get_TickCount()
                If (StartCount <= count) Then
                    If (count - StartCount < repeatTime) Then
                        ' keine Timer-Ereignis
                        Exit Function
                    End If
                Else ' StartCount > count
                    ' Zähler übergelaufen
                End If
                'Stop-Event generiert
                ' repeatTime auf 0 zurückstellen

                repeatTime = 0
                EventTimer = True

        End Select

    End Function

    ''' <summary>
    ''' Same timer again, used by Start_els5db for its start-up wait and by Stop_els5db for the stop
    ''' wait.
    ''' </summary>
    Public Function xTimer1(ByVal msec As Integer, _
        ByVal mode As Integer) As Boolean
        Static StartCount1 As Integer
        Static repeatTime1 As Integer

        Select Case mode

            Case 1

                ' Startpunkt festlegen
                ' sofort 0 zurückgeben
                StartCount1 = Get_TickCount()
                repeatTime1 = msec

            Case 2

                ' prüfen, ob repeatTime kleiner
                ' die vergangene Zeit ist
                Dim count As Integer
                count = Get_TickCount()
                If (StartCount1 <= count) Then
                    If (count - StartCount1 < repeatTime1) Then
                        ' keine Timer-Ereignis
                        Exit Function
                    End If
                Else ' StartCount > count
                    ' Zähler übergelaufen
                End If
                'Stop-Event generiert
                ' repeatTime auf 0 zurückstellen

                repeatTime1 = 0
                xTimer1 = True

        End Select

    End Function

    ''' <summary>
    ''' Same timer; Check_OnlineCmd uses it to hold each command read to at least 80 ms.
    ''' </summary>
    Public Function xTimer2(ByVal msec As Integer, _
        ByVal mode As Integer) As Boolean
        Static StartCount2 As Integer
        Static repeatTime2 As Integer

        Select Case mode

            Case 1

                ' Startpunkt festlegen
                ' sofort 0 zurückgeben
                StartCount2 = Get_TickCount()
                repeatTime2 = msec

            Case 2

                ' prüfen, ob repeatTime kleiner
                ' die vergangene Zeit ist
                Dim count As Integer
                count = Get_TickCount()
                If (StartCount2 <= count) Then
                    If (count - StartCount2 < repeatTime2) Then
                        ' keine Timer-Ereignis
                        Exit Function
                    End If
                Else ' StartCount > count
                    ' Zähler übergelaufen
                End If
                'Stop-Event generiert
                ' repeatTime auf 0 zurückstellen

                repeatTime2 = 0
                xTimer2 = True

        End Select

    End Function

    ''' <summary>
    ''' Same timer with its own third state.
    ''' </summary>
    Public Function xTimer3(ByVal msec As Integer, _
        ByVal mode As Integer) As Boolean
        Static StartCount3 As Integer
        Static repeatTime3 As Integer

        Select Case mode

            Case 1

                ' Startpunkt festlegen
                ' sofort 0 zurückgeben
                StartCount3 = Get_TickCount()
                repeatTime3 = msec

            Case 2

                ' prüfen, ob repeatTime kleiner
                ' die vergangene Zeit ist
                Dim count3 As Integer
                count3 = Get_TickCount()
                If (StartCount3 <= count3) Then
                    If (count3 - StartCount3 < repeatTime3) Then
                        ' keine Timer-Ereignis
                        Exit Function
                    End If
                Else ' StartCount > count
                    ' Zähler übergelaufen
                End If
                'Stop-Event generiert
                ' repeatTime auf 0 zurückstellen

                repeatTime3 = 0
                xTimer3 = True

        End Select

    End Function

    ''' <summary>
    ''' Reads one integer: the first column of the first row, through valI, so no row or a
    ''' non-numeric value gives 0. A failed query sets DbError and also returns 0.
    ''' </summary>
    Public Function Get_Result(ByVal xtable As String, _
            ByVal xfield As String, ByVal xwhere As String, _
            ByRef DbError As Boolean) As Integer
        DbError = False

        Dim xxorder As String
        Dim ff(,) As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim doit As Boolean

        xxorder = ""
        maxcol = 1
        maxrec = 1
        ReDim ff(maxrec, maxcol)

        If (Not _
            ReadXRowsXFields(xtable, xfield, xwhere, xxorder, _
                maxcol, maxrec, ff, 100, doit, recfound, moredata)) Then
            ff = Nothing
            DbError = True
            Exit Function
        End If

        Get_Result = valI(ff(1, 1))
        ff = Nothing
    End Function

    ''' <summary>
    ''' Reads one text value the same way. For FBSQL an empty table name becomes the one-row system
    ''' table rdb$database, because a select there needs a from clause; callers can then evaluate an
    ''' expression without a table. A failed query gives "" with DbError set.
    ''' </summary>
    Public Function Get_Field(ByVal xtable As String, _
            ByVal xfield As String, ByVal xwhere As String, _
            ByRef DbError As Boolean) As String
        DbError = False

        Dim ff(,) As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim recfound As Integer
        Dim moredata As Boolean
        Dim doit As Boolean

        If (USE_FBSQL) Then
            If (xtable = "") Then
                xtable = "rdb$database"
            End If
        End If

        maxcol = 1
        maxrec = 1
        ReDim ff(maxrec, maxcol)

        If (Not _
            ReadXRowsXFields(xtable, xfield, xwhere, "", _
                maxcol, maxrec, ff, 100, doit, recfound, moredata)) Then
            ff = Nothing
            DbError = True
            Get_Field = ""
            Exit Function
        End If

        Get_Field = ff(1, 1)
        ff = Nothing
    End Function

    ''' <summary>
    ''' Runs only when neither MSSQL nor FBSQL is set. It returns True when the prepare gives -148,
    ''' or, under ODBC, when the open does. On the ODBC path with a successful open, the cursor is
    ''' closed and the statement dropped. It uses the same names S1 and C1 as ReadXRowsXFields, so
    ''' it must not run while a query is open.
    ''' </summary>
    Public Function CheckForRuntime() As Boolean
        If (Not (USE_MSSQL Or USE_FBSQL)) Then
            If (HLI.wsqlexec("prepare S1 from select user_name()") = _
                -148) Then
                CheckForRuntime = True

            ElseIf (USE_ODBC) Then

                HLI.wsqlexec("declare C1 cursor for S1")
                If (HLI.wsqlexec("open C1") = -148) Then
                    CheckForRuntime = True

                Else
                    HLI.wsqlexec("close C1")
                    HLI.wsqlexec("drop statement S1")
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Only the two PRO transponder modes need the password. An empty I4 shows an error and returns
    ''' False. A read error returns False without a message. Otherwise OBJECT_PWD gets the number
    ''' and the result is True.
    ''' </summary>
    Private Function Check_ObjectPWD() As Boolean
        Dim line As String
        Dim DbError As Boolean
        If (Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT)) Then
            Return True
        End If
        line = Read_VarConfig("I4", DbError)
        If Not DbError Then
            If (line = "") Then
                MsgBox1("Error: PRO_OBJECT_PWD not set.!", MsgBoxStyle.Critical)
                Return False

            End If

            OBJECT_PWD = valI(line)
            Return True

        End If

    End Function

    ''' <summary>
    ''' Reads the licence row from quadalin.VELS_Config and sets the version and device flags from
    ''' OPTIONEN, then the S5, I7 and I6 values from ELS_VarConfig. Returns True only when all steps
    ''' and reads succeed.
    ''' </summary>
    Public Function Get_ELS_Config() As Boolean
        Dim DbError As Boolean
        Dim tbl As String
        Dim xFields As String
        Dim xWhere As String
        Dim xOrderby As String
        Dim c22(,) As String
        Dim ci As Integer
        Dim ci2 As Integer
        Dim kundensernr As String
        Dim FefoNr As Boolean
        Dim RecFound As Integer
        Dim MoreData As Boolean
        Dim s1 As String
        Dim s2 As String

        tbl = "quadalin.VELS_Config"
        xFields = "kunden_seriennr,kunden_name,max_personen," & _
            "max_user,max_mandanten,max_geraete,optionen"
        xWhere = ""
        xOrderby = ""

        Dim maxcol, maxrec As Integer
        maxcol = 7
        maxrec = 1
        ReDim c22(maxrec, maxcol)

        ' IgnoreRet 0 tolerates no error, and a failed read returns False without a message.
        If (Not _
            ReadXRowsXFields(tbl, xFields, xWhere, _
                xOrderby, maxcol, maxrec, c22, 0, FefoNr, _
                RecFound, MoreData)) Then
            c22 = Nothing
            Exit Function
        End If

        If (RecFound = 0) Then
            tbl = "ELS_Config"
            MsgBox1(using1S(lg(35), tbl), MsgBoxStyle.Critical)
            c22 = Nothing
            Exit Function
        End If

        'and get config-values

        kundensernr = c22(1, 1)
        KUNDEN_NAME = c22(1, 2)
        MAX_PERSON = valI(c22(1, 3))
        MAX_USER = valI(c22(1, 4))
        MAX_MANDANT = valI(c22(1, 5))
        ' The device limit is the licensed count plus 25.
        MAX_LESER = valI(c22(1, 6)) + 25
        OPTIONEN = valI(c22(1, 7))

        c22 = Nothing

        ' Check_KSNr compares the key's option digits with OPTIONEN, so OPTIONEN must be set
        ' before this call. With /AREACONFIG the messages go to a plain box; otherwise they go to
        ' the form's text list and to MsgBox1.
        If (Not Check_KSNr(kundensernr, ci2)) Then
            s1 = using1S(lg(36), kundensernr)
            s2 = using1I(lg(37), ci2)
            If (DoAreaConfig) Then
                MsgBox(s1 & vbCrLf & s2, MsgBoxStyle.Exclamation)
            Else
                onlineF.AddToText(s1, 4, False, False)
                onlineF.AddToText(ControlChars.Tab & s2, 12, False, False)
                MsgBox1(s1 & vbCrLf & s2, MsgBoxStyle.Critical)
            End If
            Exit Function
        End If


        ' Option bit &H2 must be set, or start-up stops with lg(38) and lg(39).
        If (Not (OPTIONEN And &H2) = &H2) Then
            s1 = lg(136)
            s1 = lg(38)
            s2 = using1S(lg(39), AppTitle)
            If (DoAreaConfig) Then
                MsgBox(s1 & vbCrLf & s2, MsgBoxStyle.Exclamation)
            Else
                onlineF.AddToText(s1, 4, False, False)
                onlineF.AddToText(ControlChars.Tab & s2, 12, False, False)
                MsgBox1(s1 & vbCrLf & s2, MsgBoxStyle.Critical)
            End If
            Exit Function
        End If

        ' &H4 or &H8 turns KOMGEH on; &H8 alone sets EXTERN_KOMGEH; both together set
        ' ELS_ZA_KOMGEH. &H10 sets AUSSENSTELLEN, &H20 USE_AREA_ZUO and &H80 MANDANTEN_SELECT.
        ' More than one client makes MANDANTEN_VERSION.
        KOMGEH = (OPTIONEN And &HC) > 0
        EXTERN_KOMGEH = (OPTIONEN And &H8) = &H8
        ELS_ZA_KOMGEH = (OPTIONEN And &HC) = &HC
        AUSSENSTELLEN = (OPTIONEN And &H10) = &H10
        USE_AREA_ZUO = (OPTIONEN And &H20) = &H20

        MANDANTEN_SELECT = (OPTIONEN And &H80) = &H80
        MANDANTEN_VERSION = (MAX_MANDANT > 1)

        XXX_ELS_DEVICES = False
        XXX_V10_DEVICES = False
        XXX_OEM_DEVICES = False
        XXX_BUT_DEVICES = False
        XXX_ACM_DEVICES = False
        XXX_PRO_DEVICES = False

        TYP_UM_RDR1 = "32"
        TYP_UM_RDR2 = "34"
        TYP_UM_RDR3 = "36"
        TYP_UM_RDR4 = "3C"

        PRO_TRSMODE_INDIZIERT = False
        PRO_TRSMODE_INTELLIGENT = False
        PRO_TRSCONFIG = 0
        OBJECT_PWD = 0

        ' AKTIVIERE ACM-Geräte je nach Lizenz

        PRO_VERSION = (OPTIONEN And 2 ^ 13) = 2 ^ 13
        ' The version follows the option bits in falling order. Bit 13 gives PRO in intelligent
        ' mode, where bits 11 and 12 set bits 1 and 2 of PRO_TRSCONFIG. Otherwise bit 12 gives PRO
        ' in indexed mode, bit 11 plain PRO, then bit 10 ACM, bit 9 BUT and bit 8 OEM. ELS applies
        ' when none of these is set. Example: OPTIONEN &H2002 gives PRO in intelligent mode with
        ' PRO_TRSCONFIG 0.
        If (PRO_VERSION) Then
            PRO_TRSMODE_INTELLIGENT = True
            XXX_PRO_DEVICES = True
            XXX_ACM_DEVICES = True

            If (OPTIONEN And 2 ^ 11) = 2 ^ 11 Then
                PRO_TRSCONFIG = &H1
            End If

            If (OPTIONEN And 2 ^ 12) = 2 ^ 12 Then
                PRO_TRSCONFIG = PRO_TRSCONFIG Or &H2I
            End If

            ' The password read can still stop the whole configuration here.
            If (Not Check_ObjectPWD()) Then Exit Function

        End If

        If (Not PRO_VERSION) Then
            PRO_VERSION = (OPTIONEN And 2 ^ 12) = 2 ^ 12
            If (PRO_VERSION) Then
                PRO_TRSMODE_INDIZIERT = True
                XXX_PRO_DEVICES = True
                XXX_ACM_DEVICES = True
            End If
            If (Not Check_ObjectPWD()) Then Exit Function
        End If

        If (Not PRO_VERSION) Then
            PRO_VERSION = (OPTIONEN And 2 ^ 11) = 2 ^ 11
            If (PRO_VERSION) Then
                XXX_PRO_DEVICES = True
                XXX_ACM_DEVICES = True
            End If
        End If

        If (Not PRO_VERSION) Then
            ACM_VERSION = (OPTIONEN And 2 ^ 10) = 2 ^ 10
            If (ACM_VERSION) Then
                XXX_ACM_DEVICES = True
            End If
        End If

        If (Not (PRO_VERSION Or ACM_VERSION)) Then
            BUT_VERSION = (OPTIONEN And 2 ^ 9) = 2 ^ 9
            If (BUT_VERSION) Then
                XXX_BUT_DEVICES = True
            End If
        End If

        If (Not (PRO_VERSION Or ACM_VERSION Or BUT_VERSION)) Then
            OEM_VERSION = (OPTIONEN And 2 ^ 8) = 2 ^ 8
            If (OEM_VERSION) Then
                XXX_OEM_DEVICES = True
            End If
        End If

        ELS_VERSION = Not (OEM_VERSION Or BUT_VERSION Or
                             ACM_VERSION Or PRO_VERSION)

        If (ELS_VERSION) Then
            XXX_ELS_DEVICES = True
        End If

        ' S5 bits then adjust the device families: &H1 adds ELS and &H2 removes it (tested after
        ' &H1, so it wins); &H4 adds OEM, &H8 BUT, &H10 ACM and &H20 PRO. Apart from &H2, these
        ' bits only add families.
        ci = valI(Read_VarConfig("S5", DbError))
        If (Not DbError) Then

            If (ci And &H1) = &H1 Then
                XXX_ELS_DEVICES = True
            End If
            If (ci And &H2) = &H2 Then
                XXX_ELS_DEVICES = False
            End If

            If (ci And &H4) = &H4 Then
                XXX_OEM_DEVICES = True
            End If

            If (ci And &H8) = &H8 Then
                XXX_BUT_DEVICES = True
            End If

            If (ci And &H10I) = &H10I Then
                XXX_ACM_DEVICES = True
            End If

            If (ci And 32I) = 32I Then
                XXX_PRO_DEVICES = True
            End If

            ci = valI(Read_VarConfig("I7", DbError))

            If (Not DbError) Then
                ' An I7 above 0 becomes the six-digit OBJECT_ID6, so 42 gives "000042"; otherwise
                ' it is six dashes.
                ButIdProgOk = (ci > 0)
                If (ButIdProgOk) Then
                    OBJECT_ID6 = str0(ci, 6)
                Else
                    OBJECT_ID6 = StringS("-", 6)
                End If

                ci = valI(Read_VarConfig("I6", DbError))

                If (Not DbError) Then

                    ' An I6 above 0 enables PTG and becomes four hex digits in PTG_CUSTOM_DATA, so
                    ' 300 gives "012C"; otherwise it is "0000".
                    PTG_AVAILABLE = (ci > 0)

                    XXX_PRO_DEISTER = PTG_AVAILABLE
                    If (PTG_AVAILABLE) Then
                        PTG_CUSTOM_DATA = hex0(ci, 4)
                    Else
                        PTG_CUSTOM_DATA = hex0(0, 4)
                    End If
                    Get_ELS_Config = True
                End If
            End If

        End If

    End Function

    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a > b) Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a < b) Then
            MinI = a
        Else
            MinI = b
        End If
    End Function

    ''' <summary>
    ''' Creates the folder. Error 75 counts as success. Any other error shows lg(40) with the error
    ''' number, text and path, sets CancelProgram and returns False.
    ''' </summary>
    Public Function MkDirX(ByVal d As String) As Boolean

        On Error GoTo L1
        MkDir(d)
        MkDirX = True

L0:     Exit Function

L1:     If (Err.Number = 75) Then
            MkDirX = True
        Else
            Dim fehler2 As String
            fehler2 = Format2(CStr(Err.Number), Err.Description)
            MsgBox1(using2S(lg(40), fehler2, d), MsgBoxStyle.Critical)
            CancelProgram = True
        End If

        Resume L0

    End Function


    Public Function NameVorname(ByVal xname As String, _
            ByVal vorname As String) As String
        ' The comma is added only when the first name is more than blanks.
        If (Trim(vorname) <> "") Then
            NameVorname = xname & ", " & vorname
        Else
            NameVorname = xname
        End If
    End Function

    ''' <summary>
    ''' Joins with ", ", leaving out the separator when s1 is empty. An empty s2 still adds the
    ''' separator. AddByComma1 uses "," alone.
    ''' </summary>
    Public Function AddByComma(ByVal s1 As String, _
            ByVal s2 As String) As String
        If (s1 = "") Then
            AddByComma = s2
        Else
            AddByComma = s1 & ", " & s2
        End If
    End Function

    Public Function AddByComma1(ByVal s1 As String, _
            ByVal s2 As String) As String
        If (s1 = "") Then
            AddByComma1 = s2
        Else
            AddByComma1 = s1 & "," & s2
        End If
    End Function

    ''' <summary>
    ''' Sum of all character codes modulo 256, as two hex digits: "AB" is 65 + 66 = 131, giving
    ''' "83". Check_KSNr compares this with the last two characters of the key.
    ''' </summary>
    Private Function Add_Check(ByVal s As String) As String
        Dim n As Integer
        Dim s1 As String
        Dim i As Integer
        Dim l As Integer
        Dim a As Integer

        l = Len(s)

        For i = 1 To l
            a = Asc(Mid$(s, i, 1))
            n = n + a
        Next i
        n = n Mod 256
        s1 = hex0(n, 2)
        Add_Check = s1

    End Function

    ''' <summary>
    ''' Centres the form on the screen and changes only X and Y. A form larger than the screen gets
    ''' negative coordinates.
    ''' </summary>
    Public Sub CenterForm(ByVal f As System.Windows.Forms.Form)
        With f
            .SetBounds((ScreenWidth() - .Width) \ 2, _
                (ScreenHeight() - .Height) \ 2, 0, 0, _
                Windows.Forms.BoundsSpecified.X Or _
                Windows.Forms.BoundsSpecified.Y)

        End With
    End Sub

    ''' <summary>
    ''' Turns a short digit string into a number of exactly xLen digits, where the last digit says
    ''' how many zeros replace it. With xLen 4, "122" becomes "12" plus "00" = 1200, and "13"
    ''' becomes 1000. A last digit other than 1 to 3, or a result of the wrong length, gives 0. A
    ''' string longer than xLen gives 0; one of exactly xLen digits is read as it is.
    ''' </summary>
    Private Function ExpandRightTo0(ByVal xLen As Integer, _
            ByVal sx As String) As Integer
        Dim xx As String
        Dim le As Integer

        le = Len(sx)
        If (le > xLen) Then Exit Function
        If (le = xLen) Then
            ExpandRightTo0 = valI(sx)
            Exit Function
        End If

        xx = Right$(sx, 1)
        If (xx <> "1") And (xx <> "2") And (xx <> "3") Then Exit Function

        le = Len(sx) - 1
        sx = Left$(sx, le) & StringS("0", valI(xx))
        le = Len(sx)
        If (le = xLen) Then
            ExpandRightTo0 = valI(sx)
        End If


    End Function

    ''' <summary>
    ''' Checks the licence key, written as four parts joined by dashes, and sets DEMO_VERSION,
    ''' ANLAGEN_NR and DB_VERSION along the way. xErr names the failed step: 1 wrong number of
    ''' parts, 2 to 5 a part too short, 6 checksum, 7 key version newer than the program, 8 to 11 a
    ''' limit exceeded, 13 options not equal to OPTIONEN, -1 a runtime error. "0-0-0" sets True
    ''' first; the split then finds two dashes and exits, so it returns True with xErr 1.
    ''' </summary>
    Private Function Check_KSNr(ByVal KSNr As String, _
            ByRef xErr As Integer) As Boolean
        Dim ksx(4) As String
        Dim DbError As Boolean
        Dim s5 As String

        If (KSNr = "0-0-0") Then
            DEMO_VERSION = True
            xErr = 0
            Check_KSNr = True
        Else
            DEMO_VERSION = False
        End If

        xErr = 1 : On Error GoTo L37

        Dim ci, cj As Integer
        Dim xx As String
        Dim i As Integer
        Dim cx2, cx4 As Integer

        ' Splits on dashes: each dash found ends one part. Exactly three dashes are needed: the
        ' loop leaves when fewer are found, or when a fourth dash would start a fifth part.
        ' Everything after the third dash goes to ksx(4).
        cj = 1
        Do

            cx2 = InStr(cj, KSNr, "-", CompareMethod.Text)
            If (cx2 = 0) Then
                If (ci <> 3) Then
                    Exit Function

                Else ' letzter Parameter
                    Exit Do
                End If
            End If
            ci = ci + 1
            If (ci = 4) Then
                Exit Function
            End If
            ksx(ci) = Mid$(KSNr, cj, cx2 - cj)
            cj = cx2 + 1

        Loop
        ksx(4) = Mid$(KSNr, cj)

        Dim i2 As Integer

        ' A single-character second part is replaced by a four-digit string from this table. Any
        ' other value stays as written. Each digit of the result is later a field width within
        ' ksx(3).
        Select Case ksx(2)
            Case "0"
                ksx(2) = "3111"
            Case "1"
                ksx(2) = "3112"
            Case "2"
                ksx(2) = "3113"
            Case "3"
                ksx(2) = "3211"
            Case "4"
                ksx(2) = "3212"
            Case "5"
                ksx(2) = "3213"
            Case "6"
                ksx(2) = "4112"
            Case "7"
                ksx(2) = "4113"
            Case "8"
                ksx(2) = "4212"
            Case "9"
                ksx(2) = "4213"
            Case "A"
                ksx(2) = "4214"
            Case "B"
                ksx(2) = "5213"
            Case "C"
                ksx(2) = "5214"
            Case "D"
                ksx(2) = "4223"
            Case "E"
                ksx(2) = "5224"
            Case "F"
                ksx(2) = "5234"
            Case "G"
                ksx(2) = "3223"
        End Select

        ' Check if right Length
        xErr = 2
        cj = Len(ksx(1))
        If (cj < 5) Then
            Exit Function

        End If

        xErr = 3
        ci = Len(ksx(2))
        If (ci < 4) Then
            Exit Function

        End If

        xErr = 4
        cj = Len(ksx(3))
        If (cj < 5) Then
            Exit Function

        End If

        xErr = 5
        ci = Len(ksx(4))
        If (ci < 4) Then
            Exit Function

        End If

        ' A six-character last part holds four option hex digits before its two checksum
        ' characters; any other length holds two.
        If (Len(ksx(4)) = 6) Then
            i2 = 4
        Else
            i2 = 2
        End If

        ' Add_Check over the first three parts and the option digits must equal the last two
        ' characters of ksx(4).
        xErr = 6
        xx = Right$(ksx(4), 2)
        If (Add_Check(ksx(1) & ksx(2) & ksx(3) & _
             Left$(ksx(4), i2)) <> xx) Then
            Exit Function

        End If

        ' Anlagennummer ausfiltern
        cx4 = Len(ksx(1))
        ' The installation number is the hex value of part 1 without its last four characters,
        ' which hold the version.
        ANLAGEN_NR = valHexStrI(Left$(ksx(1), cx4 - 4))
        ' check for ANLAGEN_NR ÄNDERUNG
        s5 = Read_VarConfig("I3", DbError)
        ' A non-empty I3 replaces the number: its decimal value is written as eight hex digits,
        ' and those are read back as a decimal number by valI. I3 "16" gives "00000010" and so 10;
        ' a hex form with letters gives 0. ANLAGEN_NR_ALT keeps the key's number when the two
        ' differ.
        If (s5 <> "") Then
            ANLAGEN_NR_ALT = ANLAGEN_NR
            ANLAGEN_NR = valI(hex0(valI(s5), 8))
            If (ANLAGEN_NR = ANLAGEN_NR_ALT) Then
                ANLAGEN_NR_ALT = 0
            End If
        End If

        ' Versionsnummer ausfiltern, z.B. vers=2.2
        xErr = 7
        ' The last four characters of part 1 are two hex bytes, major and minor: "020A" is 2.10,
        ' stored in DB_VERSION. The key is refused when that is higher than the running program's
        ' major.minor.
        xx = Right$(ksx(1), 4)
        ci = valHexStrI(Left$(xx, 2))
        cj = valHexStrI(Right$(xx, 2))
        DB_VERSION = CStr(ci) & "." & CStr(cj)
        If (ci > My.Application.Info.Version.Major) Or _
            ((ci = My.Application.Info.Version.Major) And _
            (cj > My.Application.Info.Version.Minor)) Then
            ' ELS5.EXE muss mehr oder gleich Anlagenversion sein
            Exit Function

        End If


        ' Digits of ksx(2) are read from the right. Each is a width: that many characters are
        ' taken from the right end of ksx(3) and then cut off. The fields may be at most 9500, 200
        ' and 200; the fourth, expanded by ExpandRightTo0, at most 32000, and the loop ends there.
        ' Example: "3111" on "12345" yields 5, 4, 3, then "12" with width 3, expanded to 100.
        ci = 0
        For i = Len(ksx(2)) To 1 Step -1

            cx2 = CInt(Mid$(ksx(2), i, 1))
            xx = Right$(ksx(3), cx2)

            ci = ci + 1
            Select Case ci
                Case 1
                    ' Anzahl Mandant
                    If (valI(xx) > 9500) Then
                        xErr = 8
                        Exit Function
                    End If
                Case 2
                    If (valI(xx) > 200) Then
                        xErr = 9
                        Exit Function
                    End If
                Case 3
                    If (valI(xx) > 200) Then
                        xErr = 10
                        Exit Function
                    End If
                Case 4
                    If (ExpandRightTo0(cx2, xx) > 32000) Then
                        xErr = 11
                        Exit Function
                    End If
                    Exit For
                Case Else
                    xErr = 12
                    Exit Function
            End Select

            ksx(3) = Left$(ksx(3), Len(ksx(3)) - cx2)
        Next i

        xErr = 13
        ' The option digits of part 4, read as hex, must equal OPTIONEN from the licence row.
        ci = valHexStrI(Left$(ksx(4), i2))

        If (ci <> OPTIONEN) Then
            Exit Function

        End If

        Check_KSNr = True
        Exit Function

L36:    Exit Function

L37:    xErr = -1
        Resume L36

    End Function

    ''' <summary>
    ''' Reads the next queued command for this line from quadalin.OnlineCmd into the ByRef arguments.
    ''' Returns True also when there is none, with kommando empty. Returns False only on a database
    ''' error. A True result always comes at least 80 ms after entry (xTimer2), which limits how
    ''' often the table is read.
    ''' </summary>
    Private Function Check_OnlineCmd(ByRef LfdNr As String, _
            ByRef datum As String, ByRef kommando As String, _
            ByRef DeviceNr As Integer, ByRef StammNr As Integer, _
            ByRef CmdPara As String) As Boolean
        Dim xTab As String
        Dim xField As String
        Dim xWhere As String
        Dim xOrderBy As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim c22(,) As String
        Dim errx As Integer
        Dim DbError As Boolean
        Dim FefoNr As Boolean
        Dim RetryAfter5Msec As Boolean
        Dim RetDone As Boolean

        kommando = ""

        ' Starts the 80 ms minimum and marks status-bar item 2 with "X" while the table is read.
        ' Only the success path at the end clears the mark.
        xTimer2(80, 1)
        onlineF.stb2.Items(2).Text = "X"
        onlineF.stb2.Refresh()

        xTab = "quadalin.OnlineCmd"
        xField = "LfdNr"
        ' While an RD reply is awaited, only XX commands and RD rows with a parameter are read,
        ' oldest first. With UDP4 devices the order is priority, then device number descending,
        ' then sequence number; otherwise priority, then sequence number.
        If (WaitingForRD) Then
            ' Warte auf Antwortmeldung durch RD-Kommando
            xWhere = using1I("where LineNr=# and " & _
                "((Kommando='XX') or " & _
                "(Kommando='RD' and Parameter is NOT null))", xLineNr)
            xOrderBy = "order by LfdNr"

        ElseIf (Udp4DeviceCnt > 0) Then
            xWhere = "where LineNr=" & CStr(xLineNr)
            xOrderBy = "order by Prioritaet,DeviceNr desc,LfdNr"
            RetryAfter5Msec = True
        Else
            xWhere = "where LineNr=" & CStr(xLineNr)
            xOrderBy = "order by Prioritaet,LfdNr"

        End If

        ShutDownRF = False
        ' In the UDP4 case two rows are read with a limit of 2; errx gets the row count and
        ' DbError the moredata flag. With no row there is nothing to do. With one row, the first
        ' time the code waits 40 ms and reads again, and FefoNr records that wait; the second time
        ' it takes that row with ShutDownRF True. With two rows it takes the first, and sets
        ' ShutDownRF when the second is for another device.
        If RetryAfter5Msec Then

            xField = "LfdNr,DeviceNr"
            maxcol = 2
            maxrec = 2
            Do
                ReDim c22(maxrec, maxcol)

                If (Not _
                    ReadXRowsXFields(xTab, xField, xWhere, xOrderBy, _
                        maxcol, maxrec, c22, 100, RetDone, errx, DbError, 2)) Then
                    c22 = Nothing
                    GoTo L4

                End If

                If (errx = 0) Then
                    ' kein Eintrag vorhanden
                    LfdNr = ""
                    c22 = Nothing
                    GoTo L1

                ElseIf errx = 1 Then

                    If (Not FefoNr) Then
                        ' Einbinden einer Wartezeit von 40 Millisekunden
                        pause(40)
                        FefoNr = True
                    Else
                        Exit Do

                    End If
                Else
                    LfdNr = c22(1, 1)
                    DeviceNr = valI(c22(1, 2))
                    ShutDownRF = Not (valI(c22(2, 2)) = DeviceNr)
                    GoTo L1

                End If

            Loop
            ' Reached after the repeated one-row read. DeviceNr comes from the full row read
            ' below.
            LfdNr = c22(1, 1)

            ShutDownRF = True

        Else
            ' The other orders need only the first sequence number, with a row limit of 1.
            maxcol = 1
            maxrec = 1
            ReDim c22(maxrec, maxcol)

            If (Not _
                ReadXRowsXFields(xTab, xField, xWhere, xOrderBy, _
                    maxcol, maxrec, c22, 100, RetDone, errx, DbError, 1)) Then
                c22 = Nothing
                GoTo L4

            End If

            If (errx = 0) Then
                ' kein Eintrag vorhanden
                LfdNr = ""
                c22 = Nothing
            Else
                LfdNr = c22(1, 1)

            End If

        End If
' With no command the function skips to the minimum-time wait and returns True with kommando
' empty.
L1:     If (LfdNr = "") Then GoTo L3
        ' Prüfen, ob beim MP -Reader gerade
        ' auf die Bestätigung von einem Zutritt
        ' gewartet wird
        If (PassControlActive) Then

            ' While pass control is active, more than 30 queued commands for this line stop it and
            ' clear Counter60_UM and PassControlOk.
            xWhere = "where LineNr=" & CStr(xLineNr)
            errx = Get_Count(xTab, xWhere, 0, DbError)
            If (DbError) Then GoTo L4
            If (errx > 30) Then

                Stop_PassControl(True)
                Counter60_UM = False
                PassControlOk = False

            End If

        End If

        ' The full command is then read by its sequence number. LfdNr is pasted into the where
        ' clause, so it must be the numeric text from the first read.
        xField = "LfdNr,Datum,Kommando,DeviceNr,StammNr,Parameter"
        xWhere = "where LfdNr=" & LfdNr
        maxcol = 6
        maxrec = 1
        ReDim c22(maxrec, maxcol)

        If (Not _
            ReadXRowsXFields(xTab, xField, xWhere, "", _
                maxcol, maxrec, c22, 100, RetDone, errx, DbError, 0)) Then
            c22 = Nothing
            GoTo L4

        End If

        LfdNr = c22(1, 1)
        datum = c22(1, 2)
        kommando = c22(1, 3)
        DeviceNr = valI(c22(1, 4))
        StammNr = valI(c22(1, 5))
        CmdPara = c22(1, 6)
        c22 = Nothing
        GoTo L3
' Waits, pumping messages, until 80 ms have passed since entry, then clears the status mark. L4,
' taken after a failed query, returns False and leaves the mark set.
L2:     DoEvents(True)
L3:     If (Not xTimer2(0, 2)) Then GoTo L2
        onlineF.stb2.Items(2).Text = ""
        Return True
L4:     Exit Function
    End Function

    ''' <summary>
    ''' Builds a synthetic access record for an online device and stores it with Write_History. It
    ''' acts only on every second call, moves a static device index round-robin, and needs
    ''' OnlineStatus -1 on that device. MinStammNr steps through Stamms rows whose transponder type
    ''' is not 'FF', one per active call, and restarts at 0 when the query returns none. The 8- or
    ''' 10-byte key packs the current date and time with the transponder type and number, in a
    ''' layout chosen by DeviceTyp2.
    ''' </summary>
    Private Sub TEST_Create_Access(ByVal DoCommit As Boolean)
        Dim xx As Integer
        Dim tagx As Integer
        Dim monate As Integer
        Dim jahre As Integer
        Static RecCnt As Integer
        Static MinStammNr As Integer
        Dim data(10) As Byte
        Static dix As Integer
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim c22(,) As String
        Dim tbl As String
        Dim xWhere As String
        Dim xFields As String
        Dim xOrderBy As String
        Dim recfound As Integer
        Dim moredata, ReleaseRS As Boolean
        Dim FefoIKey As New VB6.FixedLengthString(8)
        Dim MifIKey As New VB6.FixedLengthString(10)

        RecCnt = RecCnt + 1
        ' RecCnt goes to 1 and returns, then to 2, which acts and resets it to 0, so every second
        ' call acts.
        If (RecCnt <= 1) Then Exit Sub

        RecCnt = 0
        dix = dix + 1
        If (dix > ActiveDevices) Then
            dix = 1
        End If

        If (xDevice(dix).OnlineStatus <> -1) Then Exit Sub
        tbl = "quadalin.Stamms"
        xFields = "StammNr,TransponderTyp,TransponderSNr"
        xWhere = "where not (TransponderTyp = 'FF') and StammNr >" & CStr(MinStammNr)
        xOrderBy = ""

        maxcol = 3
        maxrec = 1
        ReDim c22(maxrec, maxcol)

        If (Not _
          ReadXRowsXFields(tbl, xFields, xWhere, xOrderBy, _
              maxcol, maxrec, c22, 100, ReleaseRS, _
              recfound, moredata)) Then

            c22 = Nothing
            Exit Sub

        End If

        If (recfound = 0) Then
            ' Zurücksetzen
            MinStammNr = 0
            c22 = Nothing
            Exit Sub

        End If

        MinStammNr = valI(c22(1, 1))
        Dim dt As String

        dt = DateString

        monate = valI(Mid$(dt, 1, 2))
        tagx = valI(Mid$(dt, 4, 2))
        jahre = valI(Mid$(dt, 7, 4))

        Dim tt As String 'Time
        Dim stunden As Integer
        Dim minuten As Integer
        Dim sekunden As Integer

        tt = TimeString

        stunden = valI(Mid$(tt, 1, 2))
        minuten = valI(Mid$(tt, 4, 2))
        sekunden = valI(Mid$(tt, 7, 2))
        data(1) = &H80I

        Select Case xDevice(dix).DeviceTyp2.Value

            ' Packs month * 8 plus hours \ 4, then the low two hour bits times 64 plus minutes,
            ' then day * 16 plus the transponder type, then four bytes parsed from the hex serial.
            ' Month 12 and hour 13 give 96 + 3 = 99 for the first packed byte.
            Case "11", "12", "13" ' R180, TND5000, RS32 OEM
                data(2) = CByte(monate * 8 + stunden \ 4)
                data(3) = CByte((stunden And &H3) * &H40I + minuten)
                data(4) = CByte(tagx * 16 + Val(c22(1, 2)))
                data(5) = valHexStrB(Mid$(c22(1, 3), 1, 2))
                data(6) = valHexStrB(Mid$(c22(1, 3), 3, 2))
                data(7) = valHexStrB(Mid$(c22(1, 3), 5, 2))
                data(8) = valHexStrB(Mid$(c22(1, 3), 7, 2))
                For xx = 1 To 8
                    Mid(FefoIKey.Value, xx, 1) = Chr(data(xx))
                Next xx
                Write_History(xDevice(dix), FefoIKey.Value, _
                    monate, tagx, jahre, False, DoCommit)

            Case "18" ' B18i
                ' Only transponder types "02" and "03" are written for this device type. The year
                ' is split into year \ 100 and year Mod 2000, and only the last two bytes of the
                ' serial are used.
                If Not (c22(1, 2) = "02" Or c22(1, 2) = "03") Then Exit Sub
                data(2) = CByte(monate)
                data(3) = CByte(tagx)
                data(4) = CByte(jahre \ 100)
                data(5) = CByte(jahre Mod 2000)
                data(6) = CByte(stunden)
                data(7) = CByte(minuten)
                data(8) = CByte(0)
                data(9) = valHexStrB(Mid$(c22(1, 3), 5, 2))
                data(10) = valHexStrB(Mid$(c22(1, 3), 7, 2))
                For xx = 1 To 10
                    Mid(MifIKey.Value, xx, 1) = Chr(data(xx))
                Next xx
                Write_History(xDevice(dix), MifIKey.Value, _
                    monate, tagx, jahre, False, DoCommit)

            Case "15", "34", "36", "3C", "3E", "3F"
                ' ACM1, ACM1B, PTG35, PTG36, PTG28, PTG Bling 24h, ACM2, ACM3 Prototyp
                data(2) = CByte(monate * 8 + tagx \ 2)
                ' Month, day, year within the century, hours, minutes and seconds are packed as
                ' bit fields into four bytes, followed by the type byte and four serial bytes.
                data(3) = CByte((tagx And &H1) * &H80I + _
                    (jahre Mod 2000) * 2 + stunden \ 16)
                data(4) = CByte((stunden And &HF) * 16 + _
                    minuten \ 4)
                data(5) = CByte((minuten And &H3) * 64 + _
                    (sekunden And &H3F))

                data(6) = valHexStrB(Mid$(c22(1, 2), 1, 2))
                data(7) = valHexStrB(Mid$(c22(1, 3), 1, 2))
                data(8) = valHexStrB(Mid$(c22(1, 3), 3, 2))
                data(9) = valHexStrB(Mid$(c22(1, 3), 5, 2))
                data(10) = valHexStrB(Mid$(c22(1, 3), 7, 2))
                For xx = 1 To 10
                    Mid(MifIKey.Value, xx, 1) = Chr(data(xx))
                Next xx
                Write_History(xDevice(dix), MifIKey.Value, _
                    monate, tagx, jahre, False, DoCommit)

                ' With pass control active and the first UM reader type "32", a pending UM card
                ' device triggers MakeAcmUMMELD and is then cleared.
                If (PassControlActive) Then
                    If (TYP_UM_RDR1 = "32") Then
                        If (AcmUmCard.DeviceIndex > 0) Then
                            MakeAcmUMMELD()
                            AcmUmCard.DeviceIndex = 0
                        End If
                    End If
                End If

        End Select

        c22 = Nothing

    End Sub

    ''' <summary>
    ''' Reads a key through GetPrivateProfileString into a 512-character buffer and returns the
    ''' number of characters the API reports as copied. Values are therefore cut at 511 characters,
    ''' and a missing key returns DefaultString. Callers pass markers such as "@" as the default to
    ''' tell a missing key from an empty one.
    ''' </summary>
    Public Function SearchIniString( _
            ByVal Inifile As String, _
            ByVal Section As String, _
            ByVal SearchString As String, _
            ByVal DefaultString As String) As String

        Dim s As String
        Dim DefSize As Integer

        Section = Section & vbNullChar
        SearchString = SearchString & vbNullChar
        DefaultString = DefaultString & vbNullChar

        DefSize = 512
        s = New String(vbNullChar, DefSize)

        Dim retsize As Integer
        Inifile = Inifile & vbNullChar
        retsize = GetPrivateProfileString(Section, _
            SearchString, _
            DefaultString, _
            s, _
            DefSize, _
            Inifile)

        SearchIniString = Mid$(s, 1, retsize)
    End Function

    ''' <summary>
    ''' Tests existence by opening the file for shared reading and closing it again. Any error, such
    ''' as a missing file or no read access, gives False and, when asked, a message with lg(41), the
    ''' error and the name.
    ''' </summary>
    Public Function FileExists(ByVal FileName As String, _
            ByVal DisplayErrMsg As Boolean) As Boolean
        Dim FileNr As Integer
        On Error GoTo hell

        FileNr = FreeFile()
        FileOpen(FileNr, FileName, OpenMode.Input, _
                OpenAccess.Read, OpenShare.Shared)

        FileClose(FileNr)
        FileExists = True

L2:     Exit Function

hell:   If (DisplayErrMsg) Then
            Dim fehler As String
            fehler = Format2(CStr(Err.Number), Err.Description)
            MsgBoxDbg(using2S(lg(41), fehler, FileName), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L2

    End Function

    ''' <summary>
    ''' Reads the current value first and writes only when it is empty or differs, so unchanged
    ''' settings leave the file alone. A key that exists with an empty value is always rewritten.
    ''' </summary>
    Public Sub WriteIniString( _
            ByVal Inifile As String, _
            ByVal Section As String, _
            ByVal KeyString As String, _
            ByVal WriteString As String)

        Dim s As String
        s = SearchIniString(Inifile, _
            Section, KeyString, "")

        If (s = "") Then
            'schreibt den entsprechenden Eintrag

        ElseIf (s = WriteString) Then
            'Eintrag besitzt bereits den Inhalt
            Exit Sub

        End If

        Dim Section2, KeyString2, WriteString2, Inifile2 As String
        Section2 = Section & vbNullChar
        KeyString2 = KeyString & vbNullChar
        WriteString2 = WriteString & vbNullChar
        Inifile2 = Inifile & vbNullChar
        WritePrivateProfileString( _
            Section2, KeyString2, WriteString2, Inifile2)


    End Sub

    ''' <summary>
    ''' Starts the local database server of the FBSQL setup. It first picks the guardian service
    ''' when that is installed and its window is not open; otherwise it picks the server service, if
    ''' installed. A service that starts gets up to ten half-second waits for its window, and error
    ''' 1056 means it already runs. In any other case, when the process is not running as a service,
    ''' the server exe is taken from the start command or the registry's DefaultInstance folder and
    ''' run minimised with -a.
    ''' </summary>
    Private Sub StartFbServer(ByVal DbServStart As String)
        Dim wCaption As String
        Dim ServAtom As String
        Dim ServRetProc As Integer
        Dim hwnd As Integer
        Dim i As Integer
        Dim Running As Boolean

        wCaption = ""

        ' Versuche Firebird Guardian zu finden
        ServAtom = "FirebirdGuardianDefaultInstance"
        ServRetProc = FindInstalledService(ServAtom, i)

        If (ServRetProc <> 0) Then
            wCaption = "Firebird Guardian"

            If (Not FindWindowByEnum(wCaption, hwnd, True)) Then
                Running = True
            End If

        End If

        If (Not Running) Then
            ' Versuche den Firebird_Server zu finden
            wCaption = "Firebird Server"
            ServAtom = "FirebirdServerDefaultInstance"
            Running = (FindInstalledService(ServAtom, i) <> 0)

        End If

        If (Running) Then
            ' Installierten Dienst starten
            If (StartInstalledService(ServAtom, i) <> 0) Then
                For i = 1 To 10
                    pause(500)
                    If (FindWindowByEnum(wCaption, hwnd, True)) Then
                        Exit Sub
                    End If
                Next i
                Exit Sub
            ElseIf (i = 1056) Then ' Dienst läuft bereits
                Exit Sub
            End If

        End If

        If (Not RUN_SERVICE) Then
            ' Finde die EXE-Datei aus command oder Registry
            Dim SvrStarData As String
            Dim tx As String
            SvrStarData = DbServStart
            If (SvrStarData <> "") Then
                ' The command is used only when it names fbserver.exe. A trailing " -a" or " -s"
                ' is cut off, and the file must exist.
                If (InStr(1, SvrStarData, "fbserver.exe", CompareMethod.Text) = 0) Then
                    SvrStarData = ""
                Else
                    If (StrEqual(Right$(SvrStarData, 3), " -a") Or StrEqual(Right$(SvrStarData, 3), " -s")) Then
                        tx = SvrStarData
                        SvrStarData = Left$(tx, Len(tx) - 3)
                    End If
                    If (Not FileExists(SvrStarData, False)) Then
                        SvrStarData = ""
                    End If
                End If
            End If

            If (SvrStarData = "") Then
                tx = "SOFTWARE\Firebird Project\Firebird Server\Instances"
                GetKeyValue(HKEY_LOCAL_MACHINE, tx, "DefaultInstance", SvrStarData)
                If (SvrStarData <> "") Then
                    tx = Add_BS(SvrStarData)
                    SvrStarData = tx & "bin\fbserver.exe"
                    If (Not FileExists(SvrStarData, False)) Then
                        SvrStarData = ""
                    End If
                End If
            End If

            If (SvrStarData <> "") Then
                tx = SvrStarData

                SvrStarData = AddChr34(tx) & " -a"
                Shell(SvrStarData, AppWinStyle.MinimizedNoFocus, False)
                wCaption = "Firebird Server"

                For i = 1 To 10
                    pause(500)
                    If (FindWindowByEnum(wCaption, hwnd, True)) Then
                        Exit For
                    End If
                Next i
            End If

        End If

    End Sub

    ''' <summary>
    ''' Finds or starts the database and sets the flags that describe it: USE_ODBC, USE_MSSQL,
    ''' USE_FBSQL, SQLSERVER, SQLCLIENT and Do_Dbstop, plus the engine's tool folder. The SQLstart
    ''' entry of the server's ini section decides the path taken: ODBC server engines return early,
    ''' other ODBC setups may return as clients, and direct commands are analysed and, if the server
    ''' window is missing, run and waited for. A False result always comes with a message.
    ''' </summary>
    Public Function Start_els5db() As Boolean
        Dim hwnd As Integer
        Dim ASANY9LauftImmer As Boolean
        Dim SybaseBackupDbExe As String
        Dim SybaseDbStopExe As String
        Dim ASANY9 As Boolean
        Dim DbEngX As Boolean
        Dim DbSrvX As Boolean
        Dim ErrWndFound As Boolean

        Dim db_serv_start As String
        Dim atoms() As String
        Dim serv2 As String
        Dim DBERR As Boolean
        Dim xx As String
        Dim s5 As String
        Dim errx As Integer
        Dim m As Integer
        Dim n As Integer

        Do_Dbstop = False

        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = 0

        xx = SearchIniString(ELS5_Inifile, "Settings", _
            "SQLservername", "")
        ' A SQLservername in the main ini renames the server, whose section then supplies
        ' SQLstart. A missing SQLstart is fatal.
        If (xx <> "") Then
            DB_SERV = xx
            DB_START = DB_SERV & ":els5"
        End If

        db_serv_start = SearchIniString(ELS5_Inifile, _
            DB_SERV, "SQLstart", "")

        If (db_serv_start = "") Then
            MsgBox1(using1S(lg(148), ELS5_Inifile) & ControlChars.CrLf & _
                using2S(lg(149), "SQLstart", DB_SERV), _
                MsgBoxStyle.Exclamation)
            Return False

        End If

        ' "$(ODBC)" marks an ODBC setup and is removed from the command. The first five characters
        ' of DB_START choose MSSQL or FBSQL. For those, "$(SERVER)" at the very start makes this
        ' machine the server; otherwise it is a client.
        USE_ODBC = (InStr(1, db_serv_start, "$(ODBC)", CompareMethod.Text) > 0)

        If (USE_ODBC) Then
            ' ODBC-Datasource searching

            xx = Replace(db_serv_start, "$(ODBC)", "", 1, 1, CompareMethod.Text)
            db_serv_start = Trim$(xx)

            USE_MSSQL = StrEqual(Mid$(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid$(DB_START, 1, 5), "FBSQL")
            If (USE_MSSQL Or USE_FBSQL) Then
                SQLSERVER = (InStr(1, db_serv_start, "$(SERVER)", _
                    CompareMethod.Text) = 1)

                If (SQLSERVER) Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If
                If (USE_FBSQL) Then
                    ' For FBSQL everything after the nine-character "$(DBNAME)" marker is the
                    ' database name. A server name from SelectFbServerName other than LocalHost
                    ' turns server mode into client mode.
                    n = InStr(1, db_serv_start, "$(DBNAME)", CompareMethod.Text)
                    If (n > 0) Then
                        xx = Trim$(Mid$(db_serv_start, n + 9))
                        FB_DBNAME = xx
                        If (SQLSERVER) Then
                            xx = SelectFbServerName(FB_DBNAME)
                            If xx <> "" Then
                                If (StrUnEqual(xx, "LocalHost")) Then
                                    SQLSERVER = False
                                    SQLCLIENT = True
                                End If
                            End If

                        End If

                    End If

                    ' If the server window is missing, the text between "$(SERVER)" and
                    ' "$(DBNAME)", or to the end, is passed on as the start command; Mid from 10
                    ' skips the nine-character marker.
                    If (SQLSERVER) Then ' LocalHost-Server
                        ' Starte Firebird-Server, wenn nicht vorhanden
                        serv2 = "Firebird Server"

                        If Not FindWindowByEnum(serv2, hwnd, True) Then
                            If (n = 0) Then
                                serv2 = Trim$(Mid$(db_serv_start, 10))
                            Else
                                serv2 = Trim$(Mid$(db_serv_start, 10, n - 10))
                            End If

                            On Error GoTo StartBerr
                            StartFbServer(serv2)
                            On Error GoTo 0

                        End If

                    End If

                End If

                ' MSSQL and FBSQL setups return True here without waiting for the server.
                Return True

            End If

            ' Other ODBC setups look up the engine's tool folder, newest version first, and end
            ' here when the command contains "$(CLIENT)".
            Check_SqlAny1xWin32Dir(0)
            If (SybaseWin32Dir = "") Then
                Check_Sybase89Win32Dir(0)
            End If

            SQLCLIENT = (InStr(1, db_serv_start, "$(CLIENT)", CompareMethod.Text) > 0)
            If (SQLCLIENT) Then
                Return True

            End If

        End If

        ' Direct start: the first blank-separated word of the command, in lower case, is the
        ' program, and "$(SQLservername)" is replaced once by DB_SERV. An empty command splits
        ' into no words and returns True.
        atoms = Split(db_serv_start, " ", , CompareMethod.Text)
        If (UBound(atoms) = -1) Then
            Return True
        End If

        serv2 = LCase$(atoms(0))
        xx = Replace(db_serv_start, "$(SQLservername)", _
            DB_SERV, 1, 1, CompareMethod.Text)

        If (xx <> "") Then
            db_serv_start = xx
        End If


        ' Client mode applies when the command contains "dbclient" or the server's section sets
        ' SQLclient to "1".
        SQLCLIENT = (InStr(1, LCase$(db_serv_start), _
            "dbclient", CompareMethod.Text) > 0)


        If (Not SQLCLIENT) Then
            SQLCLIENT = (SearchIniString(ELS5_Inifile, DB_SERV, _
                    "SQLclient", "") = "1")

            If (Not SQLCLIENT) Then
                ' The program name is matched first against dbsrv50, dbeng50 and rtdsk50. Failing
                ' those, dbeng<n> or dbsrv<n> is looked for with n from 18 down to 8, and the
                ' matching version's tool folder is located. Server mode applies for dbsrv50 or a
                ' dbsrv<n>, or when the ini sets SQLserver to "1".
                DBERR = (InStr(1, serv2, "dbsrv50", CompareMethod.Text) > 0)
                ASANY9 = (InStr(1, serv2, "dbeng50", CompareMethod.Text) > 0)
                ASANY9LauftImmer = (InStr(1, serv2, "rtdsk50", CompareMethod.Text) > 0)

                If (Not DBERR) Then
                    If (Not ASANY9) Then
                        If (Not ASANY9LauftImmer) Then
                            For m = 18 To 8 Step -1

                                SybaseBackupDbExe = using1I("dbeng#", m)
                                SybaseDbStopExe = using1I("dbsrv#", m)
                                ' Neue Version zur Bestimmung des SybasePfades
                                DbEngX = InStr(1, serv2, SybaseBackupDbExe, _
                                        CompareMethod.Text) > 0
                                DbSrvX = InStr(1, serv2, SybaseDbStopExe, _
                                        CompareMethod.Text) > 0
                                If (DbEngX Or DbSrvX) Then
                                    If (m < 10) Then
                                        Check_Sybase89Win32Dir(m)
                                    Else
                                        Check_SqlAny1xWin32Dir(m)
                                    End If
                                    Exit For
                                End If
                            Next m
                        End If
                    End If

                End If

                SQLSERVER = (DBERR Or DbSrvX)
                If (Not SQLSERVER) Then
                    SQLSERVER = (SearchIniString(ELS5_Inifile, DB_SERV, _
                        "SQLserver", "") = "1")
                End If
            End If
        End If

        ' A window titled exactly DB_SERV means the server already runs, so nothing is started.
        ' Do_Dbstop, which lets Stop_els5db stop it at exit, is then set in client mode, or for an
        ' rtdsk50 command when not running as a service.
        If (FindWindowByEnum(DB_SERV, hwnd, True)) Then
            If (db_serv_start <> "") Then
                Do_Dbstop = SQLCLIENT
                If (Not Do_Dbstop) Then
                    Do_Dbstop = (InStr(1, LCase$(db_serv_start), "rtdsk50", _
                        CompareMethod.Text) > 0)
                    If (Do_Dbstop) Then
                        Do_Dbstop = (Not RUN_SERVICE)
                    End If
                End If
            End If
            Return True
        End If

        ' A server registered as a service counts as started when Check_ASANYservice finds it.
        If (SQLSERVER) Then
            Check_ASANYservice(errx)
            If (ASANYServiceFound) Then Return True
        End If

        If (db_serv_start = "") Then Return True

        ' The command is run minimised without waiting for it; a launch failure jumps to
        ' StartBerr.
        On Error GoTo StartBerr
        Shell(db_serv_start, AppWinStyle.MinimizedNoFocus, False)
        On Error GoTo 0

        ' Waits up to 20 s in 200 ms steps for the DB_SERV window. Meanwhile n tracks the engine's
        ' own window: 1 once it has been seen, 2 after it has gone. While n is 1 the loop runs
        ' with no time limit. When that window goes, the remaining wait becomes 1 s if an error
        ' window was seen, otherwise 5 s.
        xTimer1(20000, 1)
L5:     pause(200)

        If (FindWindowByEnum(DB_SERV, hwnd, True)) Then
            pause(100)
            GoTo L8
        End If
        If (n <> 2) Then
            If (SQLCLIENT) Then
                s5 = "Client"
            Else
                If (DbEngX Or DbSrvX) Then
                    If SQLANY1X >= 10 Then
                        s5 = "SQL Anywhere"
                    Else
                        s5 = "Sybase Adaptive Server Anywhere"
                    End If
                ElseIf (Not SQLSERVER) Then
                    s5 = "Sybase SQL Anywhere"
                Else
                    s5 = ""
                End If
            End If
            If (s5 <> "") Then
                If (FindWindowByEnum(s5, hwnd, True)) Then
                    n = 1
                    If (Not ErrWndFound) Then
                        If (SQLCLIENT) Then
                            s5 = "Startup error"
                            ErrWndFound = FindWindowByEnum(s5, hwnd, True)
                        Else
                            s5 = "Error"
                            ErrWndFound = FindWindowByEnum(s5, hwnd, True)
                            If (Not ErrWndFound) Then
                                s5 = "Fehler"
                                ErrWndFound = FindWindowByEnum(s5, hwnd, True)
                            End If
                        End If
                    End If
                ElseIf (n = 1) Then
                    n = 2
                    If (ErrWndFound) Then
                        xTimer1(1000, 1)
                    Else
                        xTimer1(5000, 1)
                    End If
                End If
            End If
        End If
        If (n = 1) Then
            GoTo L5
        ElseIf (Not xTimer1(0, 2)) Then
            GoTo L5

        End If

        ' On timeout, lg(150) is shown with the server name and the result is False.
        MsgBox1(using1S(lg(150), DB_SERV), MsgBoxStyle.Critical)
L7:     Return False

' A server gets a settling pause after its window appears, 10 s for dbsrv50 and 5 s otherwise,
' unless /WAIT gave a value. An engine started here in any other mode is marked for stopping at
' exit.
L8:     If (SQLSERVER) Then
            If (xWAIT_Server = 0) Then
                If (DBERR) Then
                    pause(10000)
                Else
                    pause(5000)
                End If
            End If
        Else
            Do_Dbstop = True
            ' Server-Programm wird beim Beenden gestoppt
        End If
        Return True

' A launch error shows the command and the error, then returns False through L7.
StartBerr: MsgBox1(db_serv_start & ControlChars.CrLf & ControlChars.CrLf & _
            lg(145) & ": " & CStr(Err.Number) & ControlChars.CrLf & _
            Err.Description, _
            MsgBoxStyle.Exclamation)

        Resume L7

    End Function

    ''' <summary>
    ''' Acts only when Do_Dbstop is set and the DB_SERV window exists. It then runs dbstop.exe -x
    ''' for the server from SybaseWin32Dir and checks every 100 ms, for about one second, until the
    ''' window is gone. Errors are ignored.
    ''' </summary>
    Public Sub Stop_els5db()
        Dim hwnd As Integer
        If (Do_Dbstop) Then
            On Error GoTo L1
            pause(100)

            If (FindWindowByEnum(DB_SERV, hwnd, True)) Then
                ' Server-Programm wurde von ELS5 gestartet, also wird es beim
                ' Beenden gestoppt
                Shell(SybaseWin32Dir & "dbstop.exe -x " & DB_SERV, _
                    AppWinStyle.MinimizedNoFocus, False)

                xTimer1(1000, 1)

                Do
                    pause(100)
                    If Not _
                            FindWindowByEnum(DB_SERV, hwnd, True) Then
                        Exit Sub ' beendet
                    End If
                Loop Until xTimer1(0, 2)

            End If
L0:
            Exit Sub

L1:
            Resume L0

        End If
    End Sub

    ''' <summary>
    ''' Appends a block to els5line.err: a dashed header with the date and time, the text, and a
    ''' closing line of 48 dashes. Errors are ignored, so an entry that cannot be written is lost
    ''' without notice.
    ''' </summary>
    Public Sub WriteDebugFile(ByVal d As String)
        On Error Resume Next
        Dim ff As String
        Dim DateiNr As Integer

        ff = AppDir & "els5line.err"
        DateiNr = FreeFile()

        FileOpen(DateiNr, ff, OpenMode.Append, _
                OpenAccess.Default, OpenShare.Default)

        Print(DateiNr, StringS("-", 15) & " ")
        Print(DateiNr, DateTimeDbToGr(DateTimeToDB(), False))
        PrintLine(DateiNr, " " & StringS("-", 15))
        PrintLine(DateiNr, d)
        PrintLine(DateiNr, StringS("-", 48))

        FileClose(DateiNr)

    End Sub

    ''' <summary>
    ''' The text is written to the error file before it is shown, so it is kept even when MsgBox1
    ''' shows nothing under a service.
    ''' </summary>
    Public Function MsgBoxDbg(ByVal s As String, _
            ByVal x As MsgBoxStyle) As MsgBoxResult
        WriteDebugFile(s)
        MsgBoxDbg = MsgBox1(s, x)
    End Function

    ''' <summary>
    ''' The DateString parts are reordered to yyyyMMdd and read as one integer.
    ''' </summary>
    Public Function DateToLong() As Integer
        Dim ds As New VB6.FixedLengthString(10)
        ds.Value = Microsoft.VisualBasic.DateString
        DateToLong = valI(Mid$(ds.Value, 7, 4) & _
            Mid$(ds.Value, 1, 2) & _
            Mid$(ds.Value, 4, 2))

    End Function

    ''' <summary>
    ''' Returns the seconds since midnight and sets Minuten to the minutes since midnight: at
    ''' 13:05:30 Minuten is 785 and the result is 47130.
    ''' </summary>
    Public Function TimeToSeconds(ByRef Minuten As Integer) As Integer
        Dim s As String
        Dim i As Integer
        Dim m As Integer
        Dim h As Integer
        s = TimeString()
        h = valI(Mid$(s, 1, 2))
        m = valI(Mid$(s, 4, 2))
        i = valI(Mid$(s, 7, 2))
        Minuten = h * 60 + m
        TimeToSeconds = (Minuten * 60) + i
    End Function

    ''' <summary>
    ''' HHmmss read as one integer, so leading zeros vanish: 09:05:07 gives 90507.
    ''' </summary>
    Public Function TimeToLong() As Integer
        Dim ts As String
        ts = TimeString()
        TimeToLong = valI(Mid$(ts, 1, 2) & _
            Mid$(ts, 4, 2) & _
            Mid$(ts, 7, 2))

    End Function

    ''' <summary>
    ''' When both hex digits of b are 0 to 9, the byte is read as a two-digit decimal number:
    ''' &amp;H42 gives 42. A byte with a hex letter, such as &amp;H4A, comes back unchanged.
    ''' </summary>
    Public Function bcdB(ByVal b As Byte) As Byte
        Dim s As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim b1 As Boolean
        Dim b2 As Boolean

        s = hex0(b, 2)
        i1 = Asc(Mid$(s, 1, 1))
        i2 = Asc(Mid$(s, 2, 1))
        b1 = Not ((i1 < 48) Or (i1 > 57))
        b2 = Not ((i2 < 48) Or (i2 > 57))
        If (Not (b1 And b2)) Then
            bcdB = b
        Else
            bcdB = valB(s)
        End If
    End Function

    ''' <summary>
    ''' The conversion helpers share one rule: a failed conversion returns 0. Empty input fails
    ''' silently; any other failure shows an overflow message only with DebugOn. valI("x") and
    ''' valI("40000") both give 0.
    ''' </summary>
    Public Function valB(ByVal v As String) As Byte
        On Error GoTo L1
        valB = CByte(v)
L0:     Exit Function
L1:     If v = "" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valB(#)", v), _
                MsgBoxStyle.Exclamation)
        End If

        Resume L0
    End Function

    Public Function valI(ByVal v As String) As Integer
        On Error GoTo L1
        valI = CInt(v)
L0:     Exit Function
L1:     If v = "" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valI(#)", v), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L0
    End Function

    Public Function valL(ByVal v As String) As Long
        On Error GoTo L1
        valL = CLng(v)
L0:     Exit Function
L1:     If v = "" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valL(#)", v), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L0
    End Function

    Public Function valD(ByVal v As String) As Double
        On Error GoTo L1
        valD = CDbl(v)
L0:     Exit Function
L1:     If v = "" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valD(#)", v), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L0
    End Function

    ''' <summary>
    ''' Reads v as hex: "FF" gives 255, "100" overflows and gives 0, and "" or "&amp;H" give 0
    ''' without a message.
    ''' </summary>
    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo L1
        valHexStrB = CByte("&H" & v)
L0:     Exit Function
L1:     If v = "" Or v = "&H" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valHexStrB(#)", v), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L0
    End Function

    ''' <summary>
    ''' Parses v as a hex Long, re-reads values above Int32.MaxValue with Val, and converts to
    ''' Integer with errors ignored. When the first parse fails, the handler continues at L0 and
    ''' converts h, which is still 0.
    ''' </summary>
    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo L1
        Dim s As String
        Dim h As Long

        s = "&H" & v

        h = CLng(s)
        If h > System.Int32.MaxValue Then
            h = Val(s)
        End If

L0:     On Error Resume Next
        valHexStrI = CInt(h)
        Exit Function

L1:     If v = "" Or v = "&H" Then Resume L0
        If DebugOn Then
            MsgBox(using1S("Overflow in function valHexStrI(#)", v), _
                MsgBoxStyle.Exclamation)
        End If
        Resume L0

    End Function

    ''' <summary>
    ''' Expects "yyyy-MM-dd HH:mm" or longer and returns the digits in the order ddMMyyHHmm as a
    ''' number. Strings shorter than 16 characters give 0. When the first two year digits are below
    ''' 20, the fixed value "0101000000" is used, that is 101000000.
    ''' </summary>
    Public Function ShortDateTimeDbToDouble(ByVal d16 As String) As Double
        Dim x As String
        Dim y As String

        If (Len(d16) < 16) Then Exit Function

        If (valI(Mid$(d16, 1, 2)) < 20) Then
            x = "010100"
            y = "0000"
        Else
            x = Mid$(d16, 9, 2) & Mid$(d16, 6, 2) & _
                Mid$(d16, 3, 2)
            y = Mid$(d16, 12, 2) & Mid$(d16, 15, 2)
        End If

        ShortDateTimeDbToDouble = valD(x & y)

    End Function

    ''' <summary>
    ''' Reverse of the above: the number is padded with one zero and cut to its last ten characters,
    ''' then shown as dd.MM.yy HH:mm. A number that stays shorter than ten characters gives "".
    ''' </summary>
    Public Function DoubleDateTimeToGr(ByVal d10 As Double) As String
        Dim ds As String
        ds = Right$("0" & CStr(d10), 10)
        If (Len(ds) <> 10) Then
            DoubleDateTimeToGr = ""
        Else
            DoubleDateTimeToGr = Mid$(ds, 1, 2) & "." & _
                Mid$(ds, 3, 2) & "." & _
                Mid$(ds, 5, 2) & " " & _
                Mid$(ds, 7, 2) & ":" & Mid$(ds, 9, 2)

        End If
    End Function

    ''' <summary>
    ''' Appends one line with the date, the time and the text to els5line.dbg. Before MainInit has
    ''' set AppDir it uses the exe folder. Errors are ignored.
    ''' </summary>
    Public Sub WriteDbgFile(ByVal s As String)
        On Error Resume Next
        Dim xAppDir As String
        Dim file As String
        Dim i As Integer

        If AppDir = "" Then
            xAppDir = My.Application.Info.DirectoryPath
            AddBS(xAppDir)
        Else
            xAppDir = AppDir
        End If

        file = xAppDir & "els5line.dbg"
        i = FreeFile()
        FileOpen(i, file, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
        PrintLine(i, DateGR() & " " & TimeString & " " & s)
        FileClose(i)
    End Sub

    Public Sub InitOnlineCmdAtom()
        ' The name contains the line number, so each line has its own atom, and ends with a null
        ' for the atom calls.
        OnlineCmdAtomX = using1I("LINE5_#_CHECKCMD", xLineNr) & vbNullChar
    End Sub

    ''' <summary>
    ''' Reuses the atom when it already exists and adds it otherwise.
    ''' </summary>
    Public Sub AddOnlineCmdAtom()
        OnlineCmdAtomI = GlobalFindAtom(OnlineCmdAtomX)
        If (OnlineCmdAtomI = 0) Then
            OnlineCmdAtomI = GlobalAddAtom(OnlineCmdAtomX)
        End If
    End Sub

    ''' <summary>
    ''' Looks the atom up only when Counter1 was set since the last look and no atom is known yet,
    ''' so the global atom table is not queried on every call.
    ''' </summary>
    Private Sub FindOnlineCmdAtom()
        ' Alle n Sekunden prüfen ob Programm vorhanden ist
        If (Counter1) Then
            Counter1 = False
            If (OnlineCmdAtomI = 0) Then
                OnlineCmdAtomI = GlobalFindAtom(OnlineCmdAtomX)
            End If

        End If
    End Sub


    ''' <summary>
    ''' GlobalDeleteAtom returns 0 on success, which also clears OnlineCmdAtomI. DoMainLoop calls
    ''' this when the command table is empty, so the signal is cleared until the atom is added
    ''' again.
    ''' </summary>
    Private Sub DeleteOnlineCmdAtom()
        OnlineCmdAtomI = GlobalFindAtom(OnlineCmdAtomX)
        If (OnlineCmdAtomI <> 0) Then
            OnlineCmdAtomI = GlobalDeleteAtom(OnlineCmdAtomI)
        End If
    End Sub

    ' SQL-Datetime in Datum umformen
    Public Function DateTimeDBToDate(ByVal dtDB As String) As System.DateTime
        ' Parses yyyy-MM-dd HH:mm:ss by position. Strings shorter than 19 characters, or parts out
        ' of range, give the current time instead of raising an error.
        Try
            If dtDB.Length < 19 Then
                Return System.DateTime.Now
            End If

            Dim yyyy As Integer = valI(Mid$(dtDB, 1, 4))
            Dim mon As Integer = valI(Mid$(dtDB, 6, 2))
            Dim dd As Integer = valI(Mid$(dtDB, 9, 2))
            Dim hh As Integer = valI(Mid$(dtDB, 12, 2))
            Dim mi As Integer = valI(Mid$(dtDB, 15, 2))
            Dim ss As Integer = valI(Mid$(dtDB, 18, 2))
            Return New System.DateTime(yyyy, mon, dd, hh, mi, ss)

        Catch ex As Exception
            ' Nunmehr: aktuelle Zeit anzeigen !!!
            Return System.DateTime.Now

        End Try
    End Function

End Module
