Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Main module of els5import: start (MainInit), settings from els5.ini, language texts, the
''' database start and the read helpers that the forms and modules call.
''' </summary>
Module IMPORT1

    Public Const MAX_LG As Integer = 107

    Public lg(MAX_LG) As String
    Public AppDir, AppTitle, ELS5_IniFile As String
    Public DO_CONFIG, DO_ODBC1, DO_ODBC2, USE_MSSQL, USE_FBSQL As Boolean
    Public FB_DBNAME, ASA_DBNAME, OdbcSqlStart, RequestedOdbcDsn As String
    Public SQLANY1X As Integer 'if SQL Anywhere 10..18 is installed: 10..18
    Public SQLANY1201_OEM, ExecutedAsAdmin As Boolean
    Public SybaseWin32Dir As String = ""
    Public selectF_loaded As Boolean
    Private LogFile As String

    ''' <summary>
    ''' Command line (separated by ';'): DIR=&lt;folder of els5.ini&gt;, CONFIG (the configuration
    ''' tables are copied too), DSN=&lt;destination DSN&gt;. Reads language and database settings
    ''' from els5.ini and the texts from els5import.lg.
    ''' </summary>
    Public Function MainInit() As Boolean
        Dim z() As String, k As Integer, LgExt, f, DB_SERV As String

        AppDir = My.Application.Info.DirectoryPath
        If Right(AppDir, 1) <> "\" Then AppDir = AppDir & "\"
        ELS5_IniFile = AppDir & "els5.ini"
        AppTitle = "els5import"
        LogFile = AppDir & "els5import.log"
        RequestedOdbcDsn = ""
        z = Split(Command(), ";")
        For k = 0 To UBound(z)
            f = Trim(z(k))
            If InStr(1, f, "DIR=", CompareMethod.Text) = 1 Then
                ELS5_IniFile = Mid(f, 5)
                If Right(ELS5_IniFile, 1) <> "\" Then ELS5_IniFile = ELS5_IniFile & "\"
                ELS5_IniFile = ELS5_IniFile & "els5.ini"
            ElseIf StrEqual(f, "CONFIG") Then
                DO_CONFIG = True
            ElseIf InStr(1, f, "DSN=", CompareMethod.Text) = 1 Then
                RequestedOdbcDsn = Mid(f, 5)
            End If
        Next k

        LgExt = SearchIniString(ELS5_IniFile, "Settings", "Language", "GR")
        f = AppDir & "els5import.lg"
        If Not FileExists(f, False) Then
            MsgBox(using1S("Language file: # not found !", f), MsgBoxStyle.Critical, AppTitle)
            Exit Function
        End If
        If Not LoadTextFile(f, LgExt, MAX_LG) Then Exit Function
        AppTitle = lg(1)

        ' ODBC: "$(ODBC)" in SQLstart of the server section; the destination is then an ODBC DSN
        ' "<server>-els5".
        DB_SERV = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
        OdbcSqlStart = ""
        If DB_SERV <> "" Then
            OdbcSqlStart = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
            DO_ODBC2 = InStr(1, OdbcSqlStart, "$(ODBC)", CompareMethod.Text) > 0
            If DO_ODBC2 Then
                OdbcSqlStart = Trim(Replace(OdbcSqlStart, "$(ODBC)", "", 1, 1, CompareMethod.Text))
                If RequestedOdbcDsn = "" Then RequestedOdbcDsn = DB_SERV & "-els5"
            End If
        End If

        ' SQL Anywhere 10 and later sets SQLANY<version> to its folder
        SQLANY1X = 0
        For k = 18 To 10 Step -1
            If Environ(using1I("SQLANY#", k)) <> "" Then
                SQLANY1X = k
                Exit For
            End If
        Next k

        MainInit = True
    End Function

    Public Function SearchIniString(ByVal IniFile As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim buf As String = Space(512)
        Dim n As Integer
        n = GetPrivateProfileString(Section, Key, DefaultValue, buf, Len(buf), IniFile)
        SearchIniString = Left(buf, n)
    End Function

    ''' <summary>
    ''' Lets the user pick a database file named like mask (e.g. "els*") below path; path is
    ''' set to the folder of the picked file. Returns the file or "" when cancelled.
    ''' </summary>
    Public Function DbSearch(ByRef path As String, ByVal mask As String, ByVal IsSource As Boolean) As String
        Dim dlg As New OpenFileDialog
        dlg.Title = lg(3)
        If Not IsSource Then dlg.Title = lg(4)
        dlg.Filter = using1S("ELS (#.db)|#.db", mask)
        dlg.Filter = Replace(dlg.Filter, "#", mask)
        dlg.InitialDirectory = path
        dlg.CheckFileExists = IsSource
        DbSearch = ""
        If dlg.ShowDialog() = DialogResult.OK Then
            DbSearch = dlg.FileName
            path = IO.Path.GetDirectoryName(dlg.FileName) & "\"
        End If
        dlg.Dispose()
    End Function

    ''' <summary>
    ''' The database server runs as a service of this machine and is reached through its DSN
    ''' (engine name and database of the START USING DATABASE command): nothing is started for
    ''' a file; the file must exist.
    ''' </summary>
    Public Function Start_ELSDB(ByVal DbServ As String, ByVal DbFile As String) As Boolean
        Start_ELSDB = FileExists(DbFile, True)
    End Function

    Public Sub Stop_ELSDB(ByVal DbServ As String)
    End Sub

    ''' <summary>
    ''' A database without customer data ("0-0-0") may be filled only with a licence of this
    ''' machine. No licence can be verified here, so the import is refused.
    ''' </summary>
    Public Function CheckRegistryLicense() As Boolean
        Beep()
        MsgBox(lg(105) & vbCrLf & lg(106), MsgBoxStyle.Critical, AppTitle)
        CheckRegistryLicense = False
    End Function

    ''' <summary>
    ''' Customer serial number "&lt;version&gt;-&lt;options&gt;-&lt;number&gt;": True when its options hold opt;
    ''' then opt is added to DbOpt. SerOpt returns the serial number's options.
    ''' </summary>
    Public Function SplitKSNr_InsertOpt(ByVal KSNr As String, ByVal opt As Integer, ByRef DbOpt As Integer, ByRef SerOpt As Integer) As Boolean
        Dim z() As String = Split(KSNr, "-")
        SerOpt = 0
        If UBound(z) >= 1 Then SerOpt = valI(z(1))
        If (SerOpt And opt) = 0 Then Exit Function
        DbOpt = DbOpt Or opt
        SplitKSNr_InsertOpt = True
    End Function

    Public Sub WriteLogfile(ByVal s As String, ByVal WithTime As Boolean)
        Dim h As Integer
        On Error Resume Next
        h = FreeFile()
        FileOpen(h, LogFile, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
        If WithTime Then s = Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & s
        PrintLine(h, s)
        FileClose(h)
    End Sub

    Public Sub Start_Notepad_Logfile()
        On Error Resume Next
        If FileExists(LogFile, False) Then Shell(NOTEPAD_EXE & " " & LogFile, AppWinStyle.NormalFocus)
    End Sub

    '--- Reading from the current connection

    Public Function Get_Count(ByVal xtable As String, ByVal DefaultValue As Integer, ByRef Get_CountError As Boolean, ByVal xwhere As String) As Integer
        Dim i As Integer
        Get_CountError = Not Get_Row1(xtable, "count(*)", xwhere, Get_Count)
        If Get_CountError Then
            Get_Count = DefaultValue
        Else
            i = valI(Get_Count)
            If i = 0 Then i = DefaultValue
            Get_Count = i
        End If
    End Function

    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_ResultError As Boolean) As Integer
        Dim v As String = ""
        Get_ResultError = Not Get_Row1(xtable, xfield, xwhere, v)
        Get_Result = valI(v)
    End Function

    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef Get_FieldError As Boolean) As String
        Dim v As String = ""
        Get_FieldError = Not Get_Row1(xtable, xfield, xwhere, v)
        Get_Field = v
    End Function

    Private Function Get_Row1(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef v As String) As Boolean
        Dim rows(1, 1) As String, recfound As Integer, moredata As Boolean
        If Not ReadXRowsXFields(xtable, xfield, xwhere, "", 1, 1, rows, 100, recfound, moredata) Then Exit Function
        v = rows(1, 1)
        Get_Row1 = True
    End Function

    ''' <summary>
    ''' Reads up to maxrec rows of maxcol fields into dest(1.., 1..); recfound gets the count,
    ''' moredata tells that more rows were there.
    ''' </summary>
    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest As String(,), ByVal IgnoreRet As Integer, ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
        Dim cmd As String, ret, cc, i As Integer, e As Boolean
        Dim record() As String
        If IsODBCCon Then
            Return ReadXRowsXFields2(xtable, xfield, xwhere, xorder, maxcol, maxrec, dest, IgnoreRet, recfound, moredata)
        End If
        recfound = 0
        moredata = False
        cmd = "prepare S1 from select " & xfield
        If xtable <> "" Then cmd = cmd & " from " & xtable
        If xwhere <> "" Then cmd = cmd & " " & xwhere
        If xorder <> "" Then cmd = cmd & " " & xorder
        If Not SendWsqlExec(cmd, ret, 1, e) Then Exit Function
        If Not SendWsqlExec(WSQL_C1_DECL, ret, 0, e) Then SendWsqlExec(WSQL_C1_DROP, ret, 0, e) : Exit Function
        If Not SendWsqlExec(WSQL_C1_OPEN, ret, 0, e) Then SendWsqlExec(WSQL_C1_DROP, ret, 0, e) : Exit Function
        ReDim record(maxcol)
        Do
            cc = cc + 1
            If cc > maxrec Then IgnoreRet = IGNORE_ROWNOTFOUND
            If Not FetchSqlDb(512, maxcol, record, WSQL_C1, IgnoreRet, e) Then cc = cc - 1 : Exit Do
            If cc > maxrec Then cc = cc - 1 : moredata = True : Exit Do
            For i = 1 To maxcol
                dest(cc, i) = record(i)
            Next i
        Loop
        SendWsqlExec(WSQL_C1_CLOSE, ret, 0, e)
        SendWsqlExec(WSQL_C1_DROP, ret, 0, e)
        recfound = cc
        ReadXRowsXFields = True
    End Function

    '--- Helpers

    Public Function FileExists(ByVal f As String, ByVal DisplayErrMsg As Boolean, Optional ByRef FileErr As Boolean = False) As Boolean
        FileErr = False
        Try
            FileExists = IO.File.Exists(f)
        Catch ex As Exception
            FileErr = True
        End Try
        If Not FileExists And DisplayErrMsg And Not FileErr Then
            Beep()
            MsgBox(using1S(lg(29), f), MsgBoxStyle.Exclamation, AppTitle)
        End If
    End Function

    Public Function valI(ByVal v As String) As Integer
        On Error Resume Next
        valI = CInt(Val(v))
    End Function

    Public Function str0(ByVal n As Integer, ByVal digits As Integer) As String
        str0 = Format(n, StringS("0", digits))
    End Function

    Public Function StringS(ByVal c As String, ByVal n As Integer) As String
        StringS = New String(CChar(Left(c, 1)), n)
    End Function

    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = s1 & " (" & s2 & ")"
        End If
    End Function

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then MinI = a Else MinI = b
    End Function

    Public Sub pause(ByVal ms As Integer)
        Dim t As Date = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Sub xSetFocus(ByVal c As Control)
        On Error Resume Next
        If c.Visible And c.Enabled Then c.Focus()
    End Sub

    Public Sub SetSelText(ByVal t As TextBox)
        t.SelectionStart = 0
        t.SelectionLength = Len(t.Text)
    End Sub

    Public Sub CenterForm(ByVal f As Form, ByVal parent As Form)
        Dim r As Rectangle
        If parent Is Nothing Then r = Screen.PrimaryScreen.WorkingArea Else r = parent.Bounds
        f.SetBounds(r.Left + (r.Width - f.Width) \ 2, r.Top + (r.Height - f.Height) \ 2, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
    End Sub

    Public Property ScreenMousePointer() As Integer
        Get
            If Cursor.Current Is Cursors.WaitCursor Then Return 11
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If Value = 11 Then Cursor.Current = Cursors.WaitCursor Else Cursor.Current = Cursors.Default
        End Set
    End Property

    Public Function MsgBox1(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xcaption As String = "") As MsgBoxResult
        If xcaption = "" Then xcaption = AppTitle
        MsgBox1 = MsgBox(s, x, xcaption)
    End Function

    Public Sub Display_ErrMsg(ByVal e As ErrObject, ByVal xModule As String, ByVal xFctName As String, ByVal AdditionalInfo As String, Optional ByVal WriteLog As Boolean = True)
        Dim s As String
        s = using2S("# - #()", xModule, xFctName) & vbCrLf & using2S("Error # : #", CStr(e.Number), e.Description)
        If AdditionalInfo <> "" Then s = s & vbCrLf & AdditionalInfo
        If WriteLog Then WriteLogfile(s, True)
        MsgBox1(s, MsgBoxStyle.Exclamation)
    End Sub

    Public Class MyError
        Public Shared Function Use(ByVal nr As Integer, ByVal fct As String, ByVal v As String) As String
            Use = using2S("Error # in #", CStr(nr), fct) & ": " & v
        End Function
    End Class

End Module
