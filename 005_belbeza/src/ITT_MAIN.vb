' Holds the global state of one ISRV line instance and its startup, logging and error-report
' helpers. MainInit runs first: it reads the command line and the three ini files, fixes AppDir,
' the line number, the UDP port and the language texts in lg, refuses to start if a matching
' window already exists, creates the shared objects and starts the database. Write_LogFile
' serializes all log writes through one lock into a per-day file, falling back to WriteErrorFile
' when the log cannot be opened. FindWindowByEnum and its EnumWindows callback communicate through
' the private WindowCaption and WindowHWnd fields, so only one search may run at a time.
Option Strict Off
Option Explicit On

Imports svb = Microsoft.VisualBasic
Imports System.ServiceProcess
Imports skwsock5

Module ITT_MAIN

    Public ElsCheckAll As Boolean = True
    ''' <summary>
    ''' Shared by every caller of Write_LogFile so that opening, printing and closing the log never
    ''' interleave between threads.
    ''' </summary>
    Private Write_LogFileLock As Object = New Object

    Public xDevice() As DeviceType
    Public StammData As StammType
    Public AES As AES128
    Public IPF As IP_FCT
    Public els5db1 As clsEls5DB
    Public xsock As skwsock5.xsock

    ''' <summary>
    ''' Indexes 0 to 47, filled by LoadTextFile in MainInit; the error helpers read entries 38 to
    ''' 40, so they give useful text only after MainInit has loaded the file.
    ''' </summary>
    Public lg(47) As String 'Language-Texts
    Public xLG_PG As Integer 'Language-PageNumber
    ''' <summary>
    ''' Kept in the range 1 to 16 by MainInit; it becomes part of the title, the default UDP port
    ''' and the atom name.
    ''' </summary>
    Public xLineNr As Integer 'Face-Nr 1-16
    Public PServIP As String 'IP-Adress Hauptserver
    Public udpConnectPort As Integer
    Public AppTitle As String
    Public AppDir As String
    Public AppDir0 As String
    Public ELS5_Inifile As String
    Public LINE_Inifile As String
    Public ITT_Inifile As String
    Public DB_SERV As String
    Public DB_START As String
    Public DB_DSN As String
    Public PC_NAME As String
    Public LocalHostIP2 As String

    Public OBJECT_PWD As Integer 'Objekt ist mit Passwort geschützt

    Public DO_DEBUGMODE As Boolean
    Public DisableLogFile As Boolean
    Public RUN_SERVICE As Boolean
    ''' <summary>
    ''' Empty or CheckLogFile set makes the next log write rebuild the dated path; otherwise every
    ''' write goes to the same file.
    ''' </summary>
    Public ISrvLogXFile As String
    Public CheckLogFile As Boolean
    Public ISrvPort As Integer
    Public ISrvIPData As String
    Public ISrvIPData4 As String
    ''' <summary>
    ''' Built as "CHECK_ISRV5_FILE_" plus the line number and a trailing NUL, so each line has its
    ''' own global atom.
    ''' </summary>
    Public atomIPF As String 'CHECK_ISRV5_FILE.
    Public ITTDeviceCount As Integer

    Public Wochentag As Integer

    Public MAX_PERSON As Integer
    Public MAX_USER As Integer
    Public MAX_MANDANT As Integer
    Public MAX_LESER As Integer
    Public OPTIONEN As Integer

    Public SM_ANLAGEN_NR As String
    Public KUNDEN_SERIENNR As String
    Public KUNDEN_NAME As String
    Public KUNDE_BEZ As String
    Public karte As String
    Public leser As String

    Public NetworkAvailable As Boolean
    Public NetworkStateChanged As Boolean

    'Pro-Config
    Public PRO_TRSCONFIG As Byte 'Opt.Device-Source

    Public CancelProgramRequest As Boolean
    Public HandleTrsDataActive As Boolean
    Public HandleUdpDataActive As Boolean

    Public StammNrUpdateDone As Boolean
    Public ElsConDone As Boolean
    Public ElsConOk As Boolean
    Public ForceStammNrUpdateCnt As Integer

    Public ANLAGEN_NR_ALT As Integer 'Workingvalue
    Public ANLAGEN_NR As Integer 'Rdpar(39)
    Public FTagKalenderNr As Integer
    Public CheckStammNrActive As Boolean


    Public StartMinimized As Boolean


    Public IDE_ACTIVE As Boolean
    Public MULTILINE As Boolean

    Private WindowCaption As String
    Private WindowHWnd As Integer

    ''' <summary>
    ''' Appends a block to belbeza.err: dashes around a timestamp, the message, then 48 dashes. On
    ''' Error Resume Next means any failure is silently ignored, which is why it serves as the last
    ''' resort for log errors.
    ''' </summary>
    Public Sub WriteErrorFile(ByVal d As String)
        On Error Resume Next

        Dim xFile As String
        Dim xHdl As Integer

        xFile = AppDir & "belbeza.err"
        xHdl = FreeFile()
        FileOpen(xHdl, xFile, OpenMode.Append) 'file wird ans eof positioniert!!
        svb.Print(xHdl, StringS("-", 15) & " ")
        svb.Print(xHdl, DateTimeDbToGr(DateTimeToDB, False))
        svb.PrintLine(xHdl, " " & StringS("-", 15))
        svb.PrintLine(xHdl, d)
        svb.PrintLine(xHdl, StringS("-", 48))
        FileClose(xHdl)
    End Sub
    Public Function BuildErrMsg(ByVal xError As ErrObject, ByVal info As String) As String
        'C-Errors sind immer negativ!!
        Dim s As String
        Dim errVal As Integer
        Dim errHex As String
        Dim errDesc As String
        Dim errSource As String

        ' Keeps only the low 16 bits, so -2147467259 (0x80004005) becomes 0x4005, shown as
        ' "0x4005" with 16389.
        errVal = xError.Number And 65535
        errDesc = xError.Description
        errSource = xError.Source
        errHex = "0x" & Hex$(errVal)
        If errSource <> "" Then
            ' A numeric or empty Source adds nothing useful, so only a textual source is merged
            ' into info.
            If Not IsNumeric(errSource) Then
                s = Format2(info, errSource)
            Else
                s = info
            End If
        Else
            s = info
        End If
        s = s & vbCrLf & using1S(lg(40), Format2(errHex, CStr(errVal)))
        s = Format2(s, errDesc)
        BuildErrMsg = s
    End Function

    Public Sub Write_LogFile(ByVal s As String)
        SyncLock Write_LogFileLock
            Write_LogFileX(s)
        End SyncLock
    End Sub
    Public Sub Write_LogFileX(ByVal s As String)
        Dim xFile As String
        Dim xHdl As Integer
        Dim ds As String
        Dim subF As String
        Dim subD As String
        Dim xRetry As Integer
        Dim xMsg As String
        Dim xErrNr As Integer
        Dim failedOp As String

        If DisableLogFile Then Exit Sub
        ' DateString is "MM-dd-yyyy", so the path becomes AppDir\ELS-ISrv-Log-yyyy\MM\dd.TXT, one
        ' folder per year, one per month, one file per day.
        If CheckLogFile Or ISrvLogXFile = "" Then 'new logfile for current day
            ds = DateString
            subF = "ELS-ISrv-Log-" & Mid(ds, 7, 4)
            subD = "\" & Mid(ds, 1, 2)
            xFile = "\" & Mid(ds, 4, 2) & ".TXT"
            ISrvLogXFile = AppDir & subF & subD & xFile
            CheckLogFile = False
        End If
        Dim lenS As Integer
        lenS = s.Length
        ' The path is computed before this check, so even an empty message refreshes ISrvLogXFile.
        If lenS = 0 Then Exit Sub
        ' Each entry ends with CRLF; Print itself adds no line break.
        If Right(s, 2) <> vbCrLf Then
            s = s & vbCrLf
        End If
        ' failedOp records the step in progress so the handler can tell an open failure from a
        ' print or close failure.
        On Error GoTo Err_WriteLogfile
L0:
        xHdl = FreeFile()
        failedOp = "(open)"
        ' Shared access lets other processes or threads append to the same daily file while it is
        ' open.
        FileOpen(xHdl, ISrvLogXFile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        'lock(wird nicht weggegeben von filesystem)!!
        failedOp = "(print)"
        svb.Print(xHdl, s)
        failedOp = "(close)"
        FileClose(xHdl)
L1:
        ' Reached after an error during Print; the handle is still open and must be closed. After
        ' a normal close failedOp is "(close)" and nothing is done twice.
        If failedOp = "(print)" Then
            failedOp = "(close)"
            FileClose(xHdl)
        End If
        Exit Sub
Err_WriteLogfile:
        xErrNr = Err.Number
        xMsg = Format2(CStr(xErrNr), Err.Description)
        Select Case xErrNr
            ' Only an open failure is retried: xRetry counts 1, 2, 3 with a one second pause each,
            ' so the open is tried four times before falling through to the error report.
            Case 70 '70 Permission denied => logfile still open in another session
                'beim schliessen kann sichs von oder auf netzlauwerk verzögern.....
                If failedOp = "(open)" Then
                    xRetry += 1
                    If xRetry < 4 Then
                        pause(1000)
                        Resume L0
                    End If
                End If
            ' A missing year or month folder is created, year first, then the open is retried; if
            ' either folder cannot be made, the entry is dropped by jumping to L1.
            Case 76 ' 76 Path not found
                If Not MkDirX(AppDir & subF) Then
                    Resume L1
                End If
                If Not MkDirX(AppDir & subF & subD) Then
                    Resume L1
                End If
                Resume L0
        End Select
        ' An open failure is written to belbeza.err and the program continues; a print or close
        ' failure shows a critical box and sets CancelProgram.
        If failedOp = "(open)" Then
            WriteErrorFile(using2S(lg(39), xMsg, ISrvLogXFile))
        Else
            MsgBox1(lg(38) & ": " & xMsg & vbCrLf & failedOp & vbCrLf & ISrvLogXFile, MsgBoxStyle.Critical, "")
            CancelProgram = True
        End If

        Resume L1
    End Sub
    ''' <summary>
    ''' Returns the ServiceControllerStatus of the named service as an integer, for example 1 for
    ''' Stopped or 4 for Running. On any error it returns 0 and sets ErrCode; on success ErrCode is
    ''' left unchanged, so callers must initialise it.
    ''' </summary>
    Public Function SP_FindInstalledService(ByVal ServiceName As String, ByRef ErrCode As Integer) As Integer
        On Error GoTo Err_SP_FindInstalledService
        Dim xController As ServiceController

        xController = New ServiceController(ServiceName)
        If xController.ServiceName <> "" Then
            SP_FindInstalledService = CType(xController.Status, Integer)
        End If
L0:
        If xController IsNot Nothing Then xController.Dispose()
        xController = Nothing
        Exit Function
Err_SP_FindInstalledService:
        ErrCode = Err.Number
        ' Access denied is reported as 1060, so callers see it as the same code as other lookup
        ' failures that return 1060.
        If ErrCode = 5 Then 'Access denied
            ErrCode = 1060
        End If
        Resume L0
    End Function
    ''' <summary>
    ''' Stores the caption in module fields read by EnumWindowsProc, then enumerates all top-level
    ''' windows. ProcID 1111 requests the strict caption match, 1234 accepts any caption that
    ''' contains the text. EnumWindows returns 0 when the callback stops the enumeration, so 0 with
    ''' a stored handle means a window was found.
    ''' </summary>
    Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, _
                                        Optional ByVal FindOnly As Boolean = False) As Boolean
        WindowCaption = wCaption
        WindowHWnd = 0
        Dim ProcID As Integer

        If FindOnly Then
            ProcID = 1111
        Else
            ProcID = 1234
        End If

        Dim xRet As Integer
        xRet = EnumWindows(AddressOf EnumWindowsProc, ProcID)
        If xRet = 0 AndAlso WindowHWnd <> 0 Then
            hwnd = WindowHWnd
            FindWindowByEnum = True
        End If
        Return FindWindowByEnum
    End Function
    ''' <summary>
    ''' Callback for EnumWindows: returning 0 stops the enumeration after storing hwnd, returning 1
    ''' moves on to the next window. The buffer gets one extra char because GetWindowText counts the
    ''' terminating NUL in the size but not in the returned length.
    ''' </summary>
    Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim lenCaption As Integer
        Dim CaptionData As String
        Dim wCaption As String
        Dim wCaptionLen As Integer
        lenCaption = GetWindowTextLength(hwnd)
        If lenCaption > 0 Then
            lenCaption = lenCaption + 1
            CaptionData = New String(vbNullChar, lenCaption)
            lenCaption = GetWindowText(hwnd, CaptionData, lenCaption)
            If lenCaption > 0 Then
                wCaption = Mid$(CaptionData, 1, lenCaption)
                Dim xPos As Integer
                ' Case-insensitive search; the suffix comparisons below with Mid$ are exact-case.
                xPos = InStr(1, wCaption, WindowCaption, vbTextCompare)
                If xPos > 0 Then
                    wCaptionLen = Len(WindowCaption)
                    ' Strict mode: the caption must start with the text and either end there,
                    ' continue with " - Adaptive Server Anywhere" or " - SQL Anywhere", or contain
                    ' "SQL Anywhere" further on. Searching "ABC" accepts "ABC" and "ABC - SQL
                    ' Anywhere" but skips "XABC" and "ABC (2)".
                    If ProcID = 1111 Then
                        If xPos <> 1 Then Return 1
                        If (xPos = 1 And lenCaption = wCaptionLen) _
                            OrElse Mid$(wCaption, wCaptionLen + 1, 27) = " - Adaptive Server Anywhere" _
                            OrElse Mid$(wCaption, wCaptionLen + 1, 15) = " - SQL Anywhere" _
                            OrElse (xPos = 1 AndAlso InStr(wCaptionLen + 1, wCaption, "SQL Anywhere", vbTextCompare) > 0) _
                            Then
                            WindowHWnd = hwnd
                            Return 0
                        End If
                        Return 1
                    End If
                    WindowHWnd = hwnd
                    Return 0
                End If
            End If
        End If
        EnumWindowsProc = 1
    End Function

    ''' <summary>
    ''' With focus, Shell waits up to 2000 ms for the started program to finish; without focus it
    ''' returns at once. Any Shell error, such as a missing file, becomes ErrorMsg via BuildErrMsg
    ''' and the function returns False.
    ''' </summary>
    Public Function StartProgram(ByVal xFile As String, ByRef ErrorMsg As String, Optional ByVal WithFocus As Boolean = False) As Boolean
        On Error GoTo Err_StartProgram
        If WithFocus Then
            Shell(xFile, svb.AppWinStyle.NormalFocus, True, 2000)
        Else
            Shell(xFile, svb.AppWinStyle.NormalNoFocus, False)
        End If
        StartProgram = True
Exit_StartProgram:
        Exit Function
Err_StartProgram:
        ErrorMsg = BuildErrMsg(Err, Format2("StartProgram", xFile))
        Resume Exit_StartProgram
    End Function
    Public Function IsWinNT() As Boolean
        IsWinNT = Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function


    Public Function MainInit() As Boolean
        Dim xVar As String
        Dim hWnd As Integer
        Dim shwRc As Integer
        Dim lg_file As String
        Dim lg_Page As String
        Dim lg_lang As String


        AppTitle = "ELS5 ISRV"

        Dim xCmdL As String
        ' Padding with spaces lets each switch be matched as " /NAME ", so it is found at either
        ' end and not inside a longer word.
        xCmdL = " " & UCase(Command$) & " "

        DO_DEBUGMODE = InStr(xCmdL, " /DEBUGMODE ") > 0
        ' For a run from the build output, the working directory is moved three levels up from the
        ' executable.
        If InStr(1, xCmdL, " /NET2ELS5 ", vbTextCompare) > 0 Then
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            AppDir0 = CurDir()
            IDE_ACTIVE = True
        Else
            AppDir0 = My.Application.Info.DirectoryPath
        End If
        ' ChDir alone does not change the current drive; paths without a drive letter, such as UNC
        ' paths, skip this.
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
        ChDir(AppDir0)
        AppDir = AppDir0
        ' From here AppDir is concatenated directly with file names, as in AppDir & "els5.ini".
        AddBS(AppDir)

        If InStr(1, xCmdL, " /DISPLAYWINDOW ", vbTextCompare) > 0 Then
            IDE_ACTIVE = True
        End If

        ELS5_Inifile = AppDir & "els5.ini"
        LINE_Inifile = AppDir & "els5line.ini"
        ITT_Inifile = AppDir & "belbeza.ini"

        ' Line-Nr
        xVar = SearchIniString(LINE_Inifile, XSETTINGS, "LineNr", "@")
        If xVar = "@" Then
            xLineNr = 1
        Else
            xLineNr = valI(xVar)
            If xLineNr = 0 Or xLineNr > 16 Then
                xLineNr = 1
            End If
        End If
        AppTitle = AppTitle & xLineNr

        xVar = SearchIniString(LINE_Inifile, XSETTINGS, "MultiLine", "@")
        If xVar = "1" Then
            MULTILINE = True
        End If
        If MULTILINE Then
            AppTitle = using1I("[#] ", xLineNr) & AppTitle
        End If

        'Host-port
        xVar = SearchIniString(ITT_Inifile, XSETTINGS, "UDP_ListenerPort", "@")
        If xVar = "@" Then
            udpConnectPort = &HB824 + xLineNr
            WriteIniString(ITT_Inifile, XSETTINGS, "UDP_ListenerPort", CStr(udpConnectPort))
        Else
            udpConnectPort = valI(xVar)
            If udpConnectPort <= 1024 Then
                udpConnectPort = &HB824 + xLineNr
            End If
        End If
        '
        'Host-Ip-Adr
        PServIP = SearchIniString(LINE_Inifile, XSETTINGS, "IPAddress", "")

        ' Language
        lg_lang = SearchIniString(ITT_Inifile, XSETTINGS, "Language", "@@")
        ' belbeza.ini overrides els5.ini; an unknown or missing code selects GR, page 1.
        If lg_lang = "@@" Then
            lg_lang = SearchIniString(ELS5_Inifile, XSETTINGS, "Language", "@@")
        End If
        Select Case UCase(lg_lang)
            Case "UK" : xLG_PG = 2
            Case "NL" : xLG_PG = 3
            Case "FR" : xLG_PG = 4
            Case "SP" : xLG_PG = 5
            Case "IT" : xLG_PG = 6
            Case Else
                lg_lang = "GR"
                xLG_PG = 1
        End Select
        lg_file = AppDir & "belbeza.lg"
        ' The language texts are not loaded yet, so this message is chosen by the language code
        ' and written inline.
        If Not FileExists(lg_file, False) Then
            If StrEqual(lg_lang, "GR") Then
                lg_Page = using1S("Textfile: # nicht gefunden !", lg_file)
            Else
                lg_Page = using1S("Language file: # not found !", lg_file)
            End If
            MsgBox(lg_Page, MsgBoxStyle.Critical, AppTitle)
            Return False
        Else
            If Not LoadTextFile(lg_file, lg_lang, 47) Then
                Return False
            End If
        End If

        ' The title contains the line number, so instances for different lines can run side by
        ' side. Only a window titled exactly as belbezaF is titled stops startup; in debug or
        ' display mode that window is brought to the front first.
        If FindWindowByEnum(Format2(AppTitle, lg(1)), hWnd, True) Then
            If DO_DEBUGMODE OrElse IDE_ACTIVE Then
                If IsIconic(hWnd) <> 0 Then
                    shwRc = ShowWindow(hWnd, 9) 'restore
                Else
                    shwRc = ShowWindow(hWnd, 5) 'show
                End If

                ' Option Strict Off lets the integer result act as the condition; nonzero means
                ' ShowWindow succeeded.
                If shwRc Then
                    SetForegroundWindow(hWnd)
                End If
            End If
            Return False
        End If

        'Computer-Info
        PC_NAME = Get_ComputerName()
        karte = lg(41)
        leser = lg(42)

        If Not FileExists(AppDir & "vbntsvc.dll", True) Then Return False
        If Not FileExists(AppDir & "vbntsvc5.dll", True) Then Return False

        LocalHostIP2 = SearchIniString(ELS5_Inifile, XSETTINGS, "LocalHostIP2", "")
        AES = New AES128
        IPF = New IP_FCT
        StammData.Initialize()
        els5db1 = New clsEls5DB
        els5db1.els5_RunAsThread = True
        ' 255 sets every bit, enabling every device source.
        PRO_TRSCONFIG = 255 'all Device-Sources enabled!
        xsock = New skwsock5.xsock
        xsock.xProtocol = skwsock5.xsock.ProtocolEnum.skConnected
        xsock.ConnectTimeout = 5 'in sec

        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"

        ' Any atom left under this name is deleted so the instance starts without it.
        atomIPF = using1I("CHECK_ISRV5_FILE_#", xLineNr) & Chr(0)
        Dim wAtom As Short
        wAtom = GlobalFindAtom(atomIPF)
        If wAtom Then
            wAtom = GlobalDeleteAtom(wAtom)
        End If

        ISrvLogXFile = ""

        Dim xDbLog As String
        ' Only "1" enables logging; a missing key (default "0") or any other value leaves
        ' DisableLogFile True.
        xDbLog = SearchIniString(LINE_Inifile, XSETTINGS, "WriteLogfile", "0")

        DisableLogFile = True
        If xDbLog <> "0" Then
            If xDbLog = "1" Then DisableLogFile = False
        End If

        ' A database that cannot be started aborts initialisation; DB_DSN is set only after
        ' success.
        If Not Start_els5db() Then
            Return False
        End If

        DB_DSN = DB_SERV & "-els5"

        ' /MIN ..........'Launch from Windows Startup
        If InStr(xCmdL, " /MIN ") > 0 Then
            StartMinimized = True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Shows "module:function(info)", then lg(40) with the code in hex and decimal, for 76 "0x4C
    ''' (76)", then the description, through MsgBoxDbg. The return value is never assigned, so
    ''' callers always get False.
    ''' </summary>
    Public Function Display_ErrMsg(ByVal errNr As Integer, ByVal errDesc As String, ByVal xModule As String, _
                                    ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "") As Boolean
        Dim errHex As String
        Dim errCmd As String
        errHex = "0x" & Hex$(errNr) & " (" & errNr & ")"
        errCmd = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            errCmd &= "(" & AdditionalInfo & ")"
        Else
            errCmd &= "()"
        End If
        errCmd &= vbCrLf
        errCmd &= using1S(lg(40), errHex) & vbCrLf
        errCmd &= errDesc
        MsgBoxDbg(errCmd, MsgBoxStyle.Exclamation)
    End Function

End Module
