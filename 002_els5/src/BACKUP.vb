' Runs database backups in two ways, interactively through a save dialog and unattended into a
' per-weekday target, for either the dbbackup.exe tool or SQL Server through sqlcmd.exe. Each
' interactive routine asks for a target named after the database and remembers the chosen folder
' per DB_SERV. It starts the external tool with Shell and waits for the tool's window so that
' backupF can follow it. It then reads the tool's output file, records the action in the journal
' and shows any output. The unattended routines only start the tool and report success once the
' process has launched.
Option Strict Off
Option Explicit On

Module BACKUP
    ''' <summary>
    ''' Appended to DB_SERV to form the setting name that stores the last backup folder, so each
    ''' server keeps its own folder.
    ''' </summary>
    Private Const LAST_BACKUP_DIR As String = "_LastBackupDir2"
    Private Const DB_EXT As String = ".db"
    Private Const DB_BACKUP As String = "dbbackup"
    Private Const BACKUP_LOG As String = "els-bkup.log"
    ''' <summary>
    ''' The # is filled with the weekday number, which gives each weekday its own unattended log
    ''' file.
    ''' </summary>
    Private Const BACKUPx_LOG As String = "els-bkup#.log"

    ''' <summary>
    ''' Writes an "O" journal entry with the LG(959) text; when PC_NAME is set the target is
    ''' prefixed with it, e.g. PC_NAME "WS1" and dd "D:\bk\" become "[WS1] D:\bk\".
    ''' </summary>
    Private Sub Journalize_Backup(ByVal uid As String, ByVal dd As String, ByVal MandantNr As Integer)
        ' Jira ELS5-219: dbbackup-Aktion in LOGBUCH aufnehmen
        Dim srv As String
        If PC_NAME = "" Then
            srv = dd
        Else
            srv = "[" & PC_NAME & "] " & dd
        End If
        Write_Journal("O", LG(959), "", srv, uid, MandantNr, True)
    End Sub

    ''' <summary>
    ''' Copies the four configuration files from AppDir into DstDir, skipping any that do not exist;
    ''' DstDir must already end in a backslash because names are appended directly.
    ''' </summary>
    Private Function CopyIniFiles(ByVal DstDir As String) As Boolean
        ' ELS5 - [12.01.2017]
        Dim f1 As String = ""
        Dim f2 As String = ""
        ' The first failing copy jumps to the Catch, so the files after it are not copied; f1 and
        ' f2 still hold the failing pair for the message.
        Try
            f1 = AppDir & "els5.ini"
            f2 = DstDir & "els5.ini"
            If Not FileExists(f1, True) Then
            Else
                FileCopy(f1, f2)
            End If
            f1 = AppDir & "els5line.ini"
            f2 = DstDir & "els5line.ini"
            If Not FileExists(f1, False) Then
            Else
                FileCopy(f1, f2)
            End If
            f1 = AppDir & "els5psrv.ini"
            f2 = DstDir & "els5psrv.ini"
            If Not FileExists(f1, False) Then
            Else
                FileCopy(f1, f2)
            End If
            f1 = AppDir & "els5-alarm.ini"
            f2 = DstDir & "els5-alarm.ini"
            If Not FileExists(f1, False) Then
            Else
                FileCopy(f1, f2)
            End If
        Catch ex As Exception
            MsgBox1("FileCopy exception.!" & vbCrLf & vbCrLf & f1 & " ->" & vbCrLf & f2 & vbCrLf & vbCrLf & "(" & ex.Message & ")", MsgBoxStyle.Exclamation, "")
            Return False
        End Try
        Return True
    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Sub DbBackup(ByVal DbFile As String)
        Dim db As String
        Dim f0 As String
        Dim f1 As String
        Dim dbnm As String
        Dim dest As String
        Dim myCmd As String
        Dim logf As String
        Dim qlog As String
        Dim xtra As String = ""
        Dim ex As DialogResult
        Dim stat As Boolean
        Dim pid As Integer
        Dim fn As Integer
        Dim cat As Integer
        Dim wnd As Integer
        Dim errNr As Integer
        With els5F
            .cDlg1Save.Title = LG(959) & " ..."
            ' Each # in the filter is replaced by a localized label, one for database files and
            ' one for all files.
            f0 = "# (*.db)|*.db|# (*.*)|*.*"
            .cDlg1Save.Filter = using2S(f0, LG(960), LG(345))
            .cDlg1Save.FilterIndex = 1
            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = False
            .cDlg1Save.FileName = DbFile & DB_EXT
            ' Falls back to AppDir0 when no folder has been stored for this DB_SERV yet.
            dest = GetSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, AppDir0)
            .cDlg1Save.InitialDirectory = dest
            On Error GoTo L0
L1:
            ' L1 is the retry point: every rejected choice sets the dialog again and jumps back
            ' here, and Cancel sets stat and leaves through L2.
            ex = .cDlg1Save.ShowDialog
            DoEvents(False)
            If (ex <> DialogResult.OK) Then stat = True : GoTo L2
            f0 = .cDlg1Save.FileName
            ' Rejects a target equal to the live database file in AppDir, because the backup would
            ' overwrite the file being backed up.
            If UCase(f0) = UCase(AppDir & DbFile & DB_EXT) Then
                MsgBox1(using1S(LG(961), AddChr34(AppDir0)), MsgBoxStyle.Exclamation, "")
                GoTo L1
            End If
            If ContainsUnicodeChar(.cDlg1Save.FileName) Then
                dbnm = LG(1562) & vbCrLf
                dbnm &= "(" & .cDlg1Save.FileName & ")"
                MsgBox1(dbnm, MsgBoxStyle.Exclamation, "")
                GoTo L1
            End If
            ' Only the folder may be changed; any other file name is reset to DbFile.db and the
            ' dialog opens again.
            f0 = Extract_FileName(.cDlg1Save.FileName)
            If (UCase(f0) = UCase(DbFile & DB_EXT)) Then GoTo L2
            MsgBox1(using1S(LG(962), AddChr34(DbFile & DB_EXT)), MsgBoxStyle.Exclamation, "")
            .cDlg1Save.FileName = DbFile & DB_EXT
            GoTo L1
L2:
            ' The save dialog can change the current drive and directory, so both are reset to
            ' AppDir0 before leaving or continuing.
            ChDrive(AppDir0)
            ChDir(AppDir0)
            If stat Then Exit Sub

            f0 = .cDlg1Save.FileName     '(complet pathname + file)
            ' db is the bare target folder; an empty folder means nothing usable was chosen.
            db = Extract_Pathname(f0)
            '...user pressed "Abort"
            If db = "" Then Exit Sub
            ' A drive root such as "D:" comes back without a backslash and becomes "D:\", which
            ' the later Right(f1, 1) test relies on.
            If db.Length = 2 Then
                If Right(db, 1) = ":" Then
                    db = db & "\"
                    dest = db
                End If
            End If
            dest = Add_BS(db)
            '...memorize backup directory
            SaveSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, db)
            f1 = db
            If Right(f1, 1) = "\" Then
                ' f1 is the full backup file path that will be written, used only for the
                ' overwrite and lock checks.
                f1 = f1 & DbFile & DB_EXT
            Else
                f1 = f1 & "\" & DbFile & DB_EXT
            End If
            '...check if the backup file already exists
            If FileExists(f1, False) Then
                f0 = using1S(LG(963), f1) & vbCrLf
                f0 = f0 & LG(964)
                ' A reply other than Yes leaves the existing backup untouched.
                If MsgBox1(f0, MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then Exit Sub
            End If
            '...check if the file is locked
            If FileIsLocked(f1, True) = True Then Exit Sub
            logf = AppDir & BACKUP_LOG        '(the complete file)
            '...delete old file before starting
            errNr = 0
            ' Removes the previous log so that its existence afterwards proves that this run wrote
            ' it; error 53 (file not found) is expected on a first run and ignored.
            Kill(logf)
            If (errNr <> 0) Then
                If (errNr <> 53) Then
                    BeepZ()
                    MsgBoxDbg(using1S(LG(965), logf) & xtra, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
            End If
            ' Paths with spaces are quoted because they are passed on the command line; dest keeps
            ' the unquoted folder for CopyIniFiles.
            If InStr(1, db, " ", CompareMethod.Text) > 0 Then
                f1 = db
                db = """" & f1 & """"       'gap in path found (use quot)
            End If
            If InStr(1, AppDir, " ", CompareMethod.Text) > 0 Then
                qlog = """" & logf & """"       'gap in path found (use quot)
            Else
                qlog = logf
            End If
            errNr = 0
            f0 = SybaseWin32Dir & DB_BACKUP & ".exe"     '(complet pathname + file)
            ' The -c connection string holds the logged-in user and password, and the closing
            ' quote is added in one of the two branches below.
            myCmd = f0 & " -c ""uid=" & bediener & ";pwd=" & kennwort

            '...setup command string
            If (USE_ODBC And SQLCLIENT) Then
                ' ODBC client mode connects through the "<DB_SERV>-els5" data source; otherwise
                ' the engine name and database name are given directly.
                myCmd = myCmd & ";dsn=" & DB_SERV & "-els5"" -y -o " & qlog & " " & db
            Else
                myCmd = myCmd & ";eng=" & DB_SERV & ";dbn=" & DbFile & """ -y -o " & qlog & " " & db    'ReadonlyRight
            End If

            '...start the backup program
            pid = Shell(myCmd, AppWinStyle.MinimizedFocus, False)
            ' errNr is non-zero only if Shell raised an error, for example when the executable is
            ' missing.
            If (errNr <> 0) Then
                BeepZ()
                MsgBoxDbg(using1S(LG(966), f0) & xtra, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            '...wait for the backup completion dialog
            For cat = 1 To 20
                ' Polls up to 20 times at about 200 ms, roughly 4 s in all, until
                ' FindProcessIdByEnum reports a window for the started process in wnd.
                pause(100)
                If FindProcessIdByEnum(pid, wnd) = True Then Exit For
                pause(100)
            Next cat
            ' Without a window, success is judged only by whether the log file now exists.
            If (wnd = 0) Then
                GoTo L4
            End If
            ' backupF gets the tool's window handle through Tag, and its dialog result stands for
            ' the tool's result.
            backupF.Tag = CStr(wnd)
            SetForegroundWindow(.Handle.ToInt32)       'Bring dialog to front (it could be behind other open windows)
            ex = backupF.ShowDialog()
            DoEvents(False)
            GoTo L3
L4:
            If (FileExists(logf, False) = True) Then
                ex = DialogResult.OK
            Else
                ex = DialogResult.None
            End If
L3:
            '...OK = SUCCESS
            If (ex = DialogResult.OK) Then
                ' A success is journaled before the log is read, so it is logged even when the log
                ' cannot be opened.
                Journalize_Backup(bediener, db, mandant.MandantNr)
                '...check if the log file contains a final "warning"
                f1 = ""
                errNr = 0
                fn = FreeFile()         'get free file
                ' If opening fails, errNr is set by the handler, the read is skipped and f1 stays
                ' empty.
                FileOpen(fn, logf, OpenMode.Input)
                If (errNr = 0) Then
                    ' Joins all log lines with CrLf; an empty log shows no message and copies no
                    ' configuration files.
                    Do Until EOF(fn)
                        f0 = LineInput(fn)
                        If (f1 = "") Then f1 = f0 Else f1 = f1 & vbCrLf & f0
                    Loop
                    FileClose(fn)
                End If
                '...Just show warning from backup program...
                If f1 <> "" Then
                    'copy backup-related files
                    CopyIniFiles(dest)
                    f0 = SybaseWin32Dir & DB_BACKUP & ".exe"     '(complet pathname + file)
                    MsgBox1(using1S(LG(967), f0) & vbCrLf & vbCrLf & f1, MsgBoxStyle.Information, "")
                End If
            End If
        End With
        Exit Sub
L0:
        ' Resume Next continues after the failing statement, so each caller checks errNr or its
        ' own state.
        errNr = Err().Number
        xtra = vbCrLf & "(" & Err().Description & ")"
        Resume Next
    End Sub
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Starts an unattended dbbackup.exe run into a weekday target under dd and returns True once
    ''' Shell gives a process id. It does not wait for the backup to finish.
    ''' </summary>
    Public Function AutoDbBackup(ByVal DbFile As String, ByVal pn As String, ByVal pw As String, ByVal dd As String) As Boolean
        On Error GoTo L1
        Dim db As String
        Dim f0 As String
        Dim dest As String
        Dim myCmd As String
        Dim qlog As String
        Dim pid As Integer
        Dim cat As Integer      'day -> subdirectory
        Dim errX As Integer     '"75" directory already exists
        Dim errNo As Integer
        Dim errTxt As String
        ' With Monday as the first day, cat runs 1 to 7 and also selects the day name and the log
        ' file number.
        cat = Weekday(Now, FirstDayOfWeek.Monday)

        dest = Add_BS(dd)       'here we use "dd" (backup directory)
        db = Extract_Pathname(dest)
        ' errX marks error 75 as tolerated while MkDir runs, because the folder may already exist;
        ' it is reset to -1 right after so that later errors are reported.
        errX = 75
        MkDir(db)
        errX = -1
        ' The localized weekday name is appended directly to dest, so each weekday keeps its own
        ' target and it is overwritten a week later.
        Select Case cat
            Case 1
                f0 = LG(126)
            Case 2
                f0 = LG(127)
            Case 3
                f0 = LG(128)
            Case 4
                f0 = LG(129)
            Case 5
                f0 = LG(130)
            Case 6
                f0 = LG(131)
            Case 7
                f0 = LG(132)
            Case Else
                f0 = DateString
        End Select
        db = dest & f0      '(file = """ & dest & f0 & """ ....)
        If InStr(1, db, " ", CompareMethod.Text) > 0 Then
            dest = db
            db = """" & dest & """"       '("gap in path found (use quot)")
        End If
        ' The weekday log is cleared via KillX before the run, so it holds only the latest run for
        ' that day.
        f0 = AppDir & using1I(BACKUPx_LOG, cat)
        KillX(f0)
        If InStr(1, AppDir, " ", CompareMethod.Text) > 0 Then
            qlog = """" & f0 & """"       '("gap in path found (use quot)")
        Else
            qlog = f0
        End If
        '...starte dbbackup.exe....
        myCmd = SybaseWin32Dir & "dbbackup.exe -c ""uid=" & pn & ";pwd=" & pw
        ' Same connection choice as in DbBackup, except that the non-ODBC form passes DbFile as
        ' dbf= instead of dbn=.
        If (USE_ODBC And SQLCLIENT) Then
            myCmd = myCmd & ";dsn=" & DB_SERV & "-els5"" -y -o " & qlog & " " & db
        Else
            myCmd = myCmd & ";eng=" & DB_SERV & ";dbf=" & DbFile & """ -y -o " & qlog & " " & db    'ReadonlyRight
        End If

        pid = Shell(myCmd, AppWinStyle.MinimizedFocus, False)
        ' A zero pid leaves the function False; the 4 s pause gives the tool time to start before
        ' the journal entry is written with MandantNr 0.
        If (pid <> 0) Then
            pause(4000)     '...allow 4 sec. tp start up the backup program
            Journalize_Backup(pn, db, 0)
            AutoDbBackup = True
        End If
L0:
        Exit Function
L1:
        ' Any error other than the tolerated one shows its number and text and exits through L0
        ' with the result still False; the tolerated one resumes at the next statement.
        errNo = Err().Number
        errTxt = Err().Description
        If errNo <> errX Then
            MsgBoxDbg(using1I(LG(772), errNo) & vbCrLf & errTxt, MsgBoxStyle.Exclamation, "")
            Resume L0
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Append mode creates the file if needed and PrintLine ends the text with a newline; any error
    ''' is ignored because of On Error Resume Next.
    ''' </summary>
    Private Sub FileAppendText(ByVal f As String, ByVal txt As String)
        ' ============================================================================
        ' Function : (Private)FileAppendText
        ' Date     : (25, 04, 2018)
        ' Purpose  : Sub appends a line of text to a text file
        ' ============================================================================
        On Error Resume Next
        Dim FileNum As Integer = FreeFile()
        FileOpen(FileNum, f, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
        PrintLine(FileNum, txt)
        FileClose(FileNum)
    End Sub

    Private Function MS_GetServerName(ByRef MSServerName As String) As Boolean
        If Not USE_MSSQL Then Return True
        Dim stat As Boolean
        '...Get name of the server on which the SQLServer engine runs
        MSServerName = Get_Field("", "@@SERVERNAME", "", stat, False)
        If Not stat Then Return True
        MS_GetServerName = False
    End Function

    ''' <summary>
    ''' Marks the session as server-side when the SQL Server name starts with PC_NAME, ignoring
    ''' case; for example "PC01\SQLEXPRESS" with PC_NAME "PC01" gives InStr 1, so SQLSERVER is True
    ''' and SQLCLIENT is False.
    ''' </summary>
    Sub MS_CheckIfRemoteServer()
        Dim srv As String

        If Not USE_MSSQL Then Exit Sub

        srv = ""
        If Not MS_GetServerName(srv) Then Exit Sub

        SQLSERVER = InStr(1, srv, PC_NAME, CompareMethod.Text) = 1
        SQLCLIENT = Not SQLSERVER

    End Sub

    ''' <summary>
    ''' SQL Server version of DbBackup: the user picks a folder for DbFile.bak and sqlcmd.exe runs
    ''' BACKUP DATABASE. The dialog, error handler, window wait and result handling work the same
    ''' way, except that there is no check against the live database file.
    ''' </summary>
    Public Sub MS_DbBackup(ByVal DbFile As String)
        Dim db As String
        Dim f0 As String
        Dim f1 As String
        Dim dbnm As String
        Dim dest As String
        Dim myCmd As String
        Dim xtra As String = ""
        Dim ex As DialogResult
        Dim stat As Boolean
        Dim pid As Integer
        Dim fn As Integer
        Dim cat As Integer
        Dim wnd As Integer
        Dim errNr As Integer
        Dim f2 As String
        Dim logf As String
        Dim srv As String
        Dim txt As String
        Dim ext As String = ".bak"
        With els5F
            .cDlg1Save.Title = LG(959) & " ..."
            f0 = "# (*.bak)|*.bak|# (*.*)|*.*"
            ' Only the label of the first filter depends on the interface language.
            If xLG_PG = 1 Then
                .cDlg1Save.Filter = using2S(f0, "MSSQLServer-Backupdateien", LG(345))
            Else
                .cDlg1Save.Filter = using2S(f0, "MSSQLServer backup files", LG(345))
            End If
            .cDlg1Save.FilterIndex = 1
            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = False
            .cDlg1Save.FileName = DbFile & ext
            dest = GetSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, AppDir0)
            .cDlg1Save.InitialDirectory = dest
            On Error GoTo L0
L1:
            ex = .cDlg1Save.ShowDialog
            DoEvents(False)
            If (ex <> DialogResult.OK) Then stat = True : GoTo L2
            If ContainsUnicodeChar(.cDlg1Save.FileName) Then
                dbnm = LG(1562) & vbCrLf
                dbnm &= "(" & .cDlg1Save.FileName & ")"
                MsgBox1(dbnm, MsgBoxStyle.Exclamation, "")
                GoTo L1
            End If
            f0 = Extract_FileName(.cDlg1Save.FileName)
            If (UCase(f0) = UCase(DbFile & ext)) Then GoTo L2
            MsgBox1(using1S(LG(962), AddChr34(DbFile & ext)), MsgBoxStyle.Exclamation, "")
            .cDlg1Save.FileName = DbFile & ext
            GoTo L1
L2:
            ChDrive(AppDir0)
            ChDir(AppDir0)
            If stat Then Exit Sub

            f0 = .cDlg1Save.FileName     '(complete pathname + file)
            db = Extract_Pathname(f0)
            '...user pressed "Abort"
            If db = "" Then Exit Sub
            If db.Length = 2 Then
                If Right(db, 1) = ":" Then
                    db = db & "\"
                    dest = db
                End If
            End If
            dest = Add_BS(db)
            '...memorize backup directory
            SaveSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, db)
            '...check if the backup file already exists
            If FileExists(f0, False) Then
                txt = using1S(LG(963), AddChr34(f0)) & vbCrLf
                txt = txt & LG(964)
                If MsgBox1(txt, MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then Exit Sub
            End If
            '...check if the file is locked
            If FileIsLocked(f0, True) = True Then Exit Sub
            ' _1.txt is a running history for this database, and _2.txt receives the sqlcmd output
            ' of the current run.
            logf = AppDir & using1S("MSBKUP-#_1.txt", DbFile)
            f1 = AppDir & using1S("MSBKUP-#_2.txt", DbFile)
            ' Before a new run, the previous run's output is added to the history so it is not
            ' lost when sqlcmd overwrites _2.txt.
            If FileExists(f1, False) Then
                txt = System.IO.File.ReadAllText(f1, System.Text.Encoding.ASCII)
                FileAppendText(logf, txt)
            End If
            ' Each run adds a header line with the start time followed by 44 dashes.
            txt = "Database backup started: " & DateTimeToDB()
            txt = txt & vbCrLf & StringS("-", 44)
            FileAppendText(logf, txt)
            srv = ""
            ' If the server name cannot be read, the routine stops after the header has already
            ' been written.
            If Not MS_GetServerName(srv) Then Exit Sub
            errNr = 0
            ' Doubling ] keeps the name valid inside brackets, and doubling ' keeps the path valid
            ' inside the T-SQL string literal; WITH INIT overwrites any existing backup sets in
            ' the file.
            myCmd = "sqlcmd.exe -Q " & AddChr34(using2S("Backup database [#] to disk='#' with init", Replace(DbFile, "]", "]]"), Replace(f0, "'", "''")))
            ' The server, credentials and output file go on the command line, and -o sends
            ' sqlcmd's output to _2.txt.
            myCmd = myCmd & String.Format(" -S {0} -U {1} -P {2} -o {3}", srv, bediener, kennwort, AddChr34(f1))
            '...start the backup process
            pid = Shell(myCmd, AppWinStyle.MinimizedNoFocus, False)
            If (errNr <> 0) Then
                db = AddChr34("sqlcmd.exe")
                MsgBox1(using1S(LG(966), db) & xtra, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            '...wait for the backup completion dialog
            For cat = 1 To 20
                pause(100)
                If FindProcessIdByEnum(pid, wnd) = True Then Exit For
                pause(100)
            Next cat
            If (wnd = 0) Then
                GoTo L4
            End If
            backupF.Tag = CStr(wnd)
            SetForegroundWindow(.Handle.ToInt32)       'Bring dialog to front (it could be behind other open windows)
            ex = backupF.ShowDialog()
            DoEvents(False)
            GoTo L3
L4:
            ' Without a tracked window, success is assumed when the sqlcmd output file exists.
            If (FileExists(f1, False) = True) Then
                ex = DialogResult.OK
            Else
                ex = DialogResult.None
            End If
L3:
            '...OK = SUCCESS
            If (ex = DialogResult.OK) Then
                ' db is the chosen folder here, so it is what the journal records.
                Journalize_Backup(bediener, db, mandant.MandantNr)
                '...check if the log file contains a final "warning"
                f2 = ""
                errNr = 0
                fn = FreeFile()         'get free file
                ' The sqlcmd output becomes the message text; if it is empty, no message is shown
                ' and no configuration files are copied.
                FileOpen(fn, f1, OpenMode.Input)
                If (errNr = 0) Then
                    Do Until EOF(fn)
                        f0 = LineInput(fn)
                        If (f2 = "") Then f2 = f0 Else f2 = f2 & vbCrLf & f0
                    Loop
                    FileClose(fn)
                End If
                '...Just show warning from backup program...
                If f2 <> "" Then
                    'copy backup-related files
                    CopyIniFiles(dest)
                    db = AddChr34("sqlcmd.exe")
                    MsgBox1(using1S(LG(967), db) & vbCrLf & vbCrLf & f2, MsgBoxStyle.Information, "")
                End If
            End If
        End With
        Exit Sub
L0:
        errNr = Err().Number
        xtra = vbCrLf & "(" & Err().Description & ")"
        Resume Next
    End Sub

    ''' <summary>
    ''' Unattended SQL Server backup into a weekday subfolder of dd, which is created if missing; it
    ''' returns True once sqlcmd.exe has started.
    ''' </summary>
    Public Function MS_AutoDbBackup(ByVal pn As String, ByVal pw As String, ByVal dd As String) As Boolean
        On Error GoTo L1
        Dim db As String
        Dim f0 As String
        Dim dest As String
        Dim bakf As String
        Dim myCmd As String
        Dim pid As Integer
        Dim cat As Integer      'day -> subdirectory
        Dim errX As Integer     '"75" directory already exists
        Dim errNo As Integer
        Dim errTxt As String
        Dim dbnm As String
        Dim stat As Boolean
        Dim cmsg As String
        Dim txt As String
        cat = Weekday(Now, FirstDayOfWeek.Monday)

        dest = Add_BS(dd)       'here we use "dd" (backup directory)
        db = Extract_Pathname(dest)
        errX = 75
        MkDir(db)
        errX = -1
        ' The numeric prefix keeps the seven weekday folders in order, e.g. Tuesday gives "2_"
        ' followed by LG(127).
        Select Case cat
            Case 1
                cmsg = "1_"
                f0 = cmsg & LG(126)
            Case 2
                cmsg = "2_"
                f0 = cmsg & LG(127)
            Case 3
                cmsg = "3_"
                f0 = cmsg & LG(128)
            Case 4
                cmsg = "4_"
                f0 = cmsg & LG(129)
            Case 5
                cmsg = "5_"
                f0 = cmsg & LG(130)
            Case 6
                cmsg = "6_"
                f0 = cmsg & LG(131)
            Case 7
                cmsg = "7_"
                f0 = cmsg & LG(132)
            Case Else
                f0 = DateString
        End Select
        db = dest & f0      '(file = """ & dest & f0 & """ ....)
        ' The weekday folder itself must exist because the .bak file is written inside it; error
        ' 75 is tolerated again for an existing folder.
        errX = 75
        MkDir(db)
        errX = -1
        ' A True stat means no database name was obtained, so nothing is started and the result
        ' stays False.
        dbnm = Get_DatabaseName(stat)
        If stat = True Then
            Exit Function
        End If
        ' These are the same two log files as in MS_DbBackup, keyed by the database name, so
        ' manual and unattended runs share one history.
        f0 = AppDir & using1S("MSBKUP-#_1.txt", dbnm)
        dest = AppDir & using1S("MSBKUP-#_2.txt", dbnm)
        If FileExists(dest, False) Then
            txt = System.IO.File.ReadAllText(dest, System.Text.Encoding.ASCII)
            FileAppendText(f0, txt)
        End If
        txt = "Database backup started: " & DateTimeToDB()
        txt = txt & vbCrLf & StringS("-", 44)
        FileAppendText(f0, txt)
        txt = ""
        If Not MS_GetServerName(txt) Then Exit Function
        ' For example, with dd "D:\bk" on a Tuesday, the target is "D:\bk\2_" & LG(127) & "\" &
        ' dbnm & ".bak".
        bakf = Add_BS(db) & dbnm & ".bak"    'Backup database MS5K_AUTOMAT to disk='c:\dataout\backup4.bak' with init")
        myCmd = "sqlcmd.exe -Q " & AddChr34(using2S("Backup database [#] to disk='#' with init", Replace(dbnm, "]", "]]"), Replace(bakf, "'", "''")))
        myCmd = myCmd & String.Format(" -S {0} -U {1} -P {2} -o {3}", txt, pn, pw, AddChr34(dest))
        '...start the backup process
        pid = Shell(myCmd, AppWinStyle.MinimizedNoFocus, False)
        ' As in AutoDbBackup, success means only that the process started; the backup result is
        ' left in the _2.txt output file.
        If (pid <> 0) Then
            pause(4000)     '...allow 4 sec. tp start up the backup program
            Journalize_Backup(pn, db, 0)
            MS_AutoDbBackup = True
        End If
L0:
        Exit Function
L1:
        ' Errors are handled as in AutoDbBackup: only the tolerated MkDir error continues, and any
        ' other error shows a message and returns False.
        errNo = Err().Number
        errTxt = Err().Description
        If errNo <> errX Then
            MsgBoxDbg(using1I(LG(772), errNo) & vbCrLf & errTxt, MsgBoxStyle.Exclamation, "")
            Resume L0
        End If
        Resume Next
    End Function
End Module
