' Shared helpers for the client/server program: lenient string-to-number conversions, display and
' pixel/twip conversions, logging to a debug file and to dated log files, message boxes that are
' skipped when no desktop is present, INI lookups, packing device serial numbers into byte
' buffers, and hex-plus-AES encoding of text. Error reporting goes through MsgBoxDbg, which always
' appends the text to the debug file through WriteDebugFile and only then hands it to MsgBox1. The
' log and debug file paths are worked out on first use and kept in module or global state.
' Encode32 and Decode32 share one AES128 instance held by the module.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module CLISRV_FCT
    Private Const ModuleName As String = "CLISRV_FCT"
    ''' <summary>
    ''' File name only; WriteDebugFile puts it after AppDir.
    ''' </summary>
    Private Const ERRORFILE As String = "clisrvtcp.err"
    ''' <summary>
    ''' Empty until WriteDebugFile first runs, which then sets it to AppDir plus ERRORFILE and keeps
    ''' it for later calls.
    ''' </summary>
    Private Debugfile As String
    ''' <summary>
    ''' One instance shared by Encode32 and Decode32.
    ''' </summary>
    Private AES As New AES128   '##V5.3.26.6

    '**************************************************
    '* Function  : DoEvents
    '* Purpose   : Diese Funktion ruft DoEvents für VB5+VB6 auf, da
    '*             die Application.DoEvents-Methode nicht funktioniert!
    '**************************************************
    '##V2.6.4
    Public Sub DoEvents()
        ' Pumps pending window messages through both the My.Application and the Windows Forms
        ' entry points, one after the other.
        Call My.Application.DoEvents()
        Call System.Windows.Forms.Application.DoEvents()
    End Sub

    '**************************************************
    '* Function  : AsciiStr
    '* Purpose   : Steuerzeichen NUL, TAB, LF, CR und 28..31 durch Punkt ersetzen
    '**************************************************
    '##V1.13c
    Public Function AsciiStr(ByVal s As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim xC As Byte

        ' The result starts as a copy of s and is edited in place, so its length always equals the
        ' input length.
        AsciiStr = s
        For i = 1 To Len(s)
            xC = Asc(Mid(s, i, 1))
            ' Empty cases keep the character; NUL, TAB, LF, CR and codes 28..31 fall to Case Else.
            ' For example, "A" & vbTab & "B" becomes "A.B".
            Select Case xC
                Case CByte(1) To CByte(8)       '1..8
                Case CByte(11) To CByte(12)     '11..12
                Case CByte(14) To CByte(27)     '14..27
                Case CByte(32) To 255           '32..255
                Case Else                   'NUL, TAB, LF, CR, 28..31
                    Mid(AsciiStr, i, 1) = "."
            End Select
        Next i
    End Function


    '**************************************************
    '* Function  : CBoolToAbsS
    '* Purpose   : Bool in Absoltentwert umwandeln
    '**************************************************
    Function CBoolToAbsS(ByVal xbool As Boolean) As String
        ' CInt(True) is -1, so Abs turns True into "1" and False into "0".
        CBoolToAbsS = CStr(Math.Abs(CInt(xbool)))
    End Function

    '**************************************************
    '* Function  : TextWidth
    '* Purpose   : Bestimmt die Breite eines Strings
    '**************************************************
    '##V5.5.6.11
    Public Function TextWidth(ByVal ctrl As Control, ByVal s As String) As Integer
        On Error GoTo errhandler
        Dim g As Drawing.Graphics
        Dim ss As Drawing.SizeF
        Dim adef As String

        ' MeasureString returns the width in pixels for the control's own font; the Graphics
        ' object is released right after measuring.
        g = ctrl.CreateGraphics
        ss = New Drawing.SizeF
        ss = g.MeasureString(s, ctrl.Font)
        g.Dispose()

        TextWidth = CInt(ss.Width)
endFunc:
        Exit Function

errhandler:
        If DO_DEBUGMODE Then
            adef = USINGX.using1S("Error in function TextWidth(#)", s) & vbNewLine & Err.Description
            MsgBox(adef, MsgBoxStyle.Exclamation)
        End If
        ' Fallback estimate of 7 pixels per character, so a 10-character string gives 70.
        TextWidth = Len(s) * 7
        Resume endFunc
    End Function

    '**************************************************
    '* Function  : ScreenWidth/Height
    '**************************************************
    Public Function ScreenWidth() As Integer
        ScreenWidth = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    End Function
    Public Function ScreenHeight() As Integer
        ScreenHeight = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
    End Function
    Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
        ' The VB6 compatibility conversions use the screen resolution; at 96 dots per inch one
        ' pixel is 15 twips, so CTwipsX(10) gives 150.
        CTwipsX = CInt(VB6.PixelsToTwipsX(PixelsX))
    End Function
    Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
        CTwipsY = CInt(VB6.PixelsToTwipsY(PixelsY))
    End Function
    Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
        CPixelsX = CInt(VB6.TwipsToPixelsX(TwipsX))
    End Function
    Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
        CPixelsY = CInt(VB6.TwipsToPixelsY(TwipsY))
    End Function


    '**************************************************
    '* Function  : String/StringC/StringS
    '* Purpose   : Bildet einen String aus einem Byte (String) und Counter
    '**************************************************
    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New String(c, count)
    End Function
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        ' Only the first character of c is repeated, so StringS("-", 15) gives fifteen dashes.
        StringS = New String(CChar(c), count)
    End Function
    '**************************************************
    '* Function  : RemoveEndingNull
    '**************************************************
    '##V1.15P
    Public Function RemoveEndingNull(ByVal sxx As String) As String
        Dim s As String
        Dim s1 As String
        Dim i As Integer

        '*** LÄNGE "0", zurückgeben
        '##V5.4.11.1  !!!
        RemoveEndingNull = ""

        s1 = ""
        For i = 1 To Len(sxx)
            s = Mid(sxx, i, 1)
            ' Cuts at the first NUL character (vbNullChar): "AB" & vbNullChar & "C" gives
            ' "AB", and text starting with NUL gives "".
            If s = vbNullChar Then Exit For
            s1 = s1 & s
        Next i
        RemoveEndingNull = s1
    End Function

    '**************************************************
    '* Function  : StringEqual/Unequal
    '**************************************************
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        ' Compares without case and ignores leading and trailing spaces, so " Abc" equals "abc ".
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function
    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
    End Function

    '**************************************************
    '* Function  : Pause
    '* Purpose   : Pause in ms
    '**************************************************
    '##V5.1.4.0
    Public Sub pause(ByVal msec As Integer)
        ' Busy-waits while pumping messages, so events and timers keep running for the whole pause
        ' and can re-enter this code.
        Dim pStart As Integer = Get_TickCount()
        Dim t As Integer = pStart
        Call PauseTimer(msec, 1)
        ' The t >= pStart test ends the wait if the tick count ever drops below the start value,
        ' rather than waiting for a count that would not arrive.
        Do While t >= pStart AndAlso t - pStart < msec
            System.Windows.Forms.Application.DoEvents()
            t = Get_TickCount()
        Loop
    End Sub


    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Start and duration are static and shared by every caller. pause keeps its own start and
        ' duration, so a pause begun from an event handled inside another pause's DoEvents loop
        ' does not end the outer pause early.
        Static PauseStart As Integer
        Static PauseDur As Integer
        Dim t As Integer

        ' Mode 1 records a start and duration and returns False; mode 2 returns True once the
        ' duration has passed or the tick count has gone below the start. Any other mode does
        ' nothing and returns False.
        Select Case mode
            Case 1
                '*** START
                PauseStart = Get_TickCount()
                PauseDur = msec

            Case 2
                '*** CHECK FOR END
                t = Get_TickCount()
                If PauseStart > t OrElse t - PauseStart >= PauseDur Then
                    ' Clearing the duration means any later mode 2 check also reports the pause as
                    ' ended until mode 1 is called again.
                    PauseDur = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    '**************************************************
    '* Function  : WriteDebugFile
    '* Purpose   : Fehlerprotokoll in Datei ausgeben
    '**************************************************
    Public Sub WriteDebugFile(ByVal xText As String)
        Dim d As String
        Dim t As String
        Dim h As String
        Dim s As String
        Dim f As Integer

        '##V5.5.6.14  --------------------------
        'Debug-Text erzeugen
        If Debugfile = "" Then
            Debugfile = AppDir & ERRORFILE
        End If

        ' DateString is always in month-day-year order (mm-dd-yyyy), which is why the parts are
        ' picked by fixed positions and rearranged into day.month.year.
        d = DateString
        ' The first five characters of TimeString are hours and minutes, "HH:mm".
        t = Mid(TimeString, 1, 5)
        'dd.mm.yyyy
        h = Mid(d, 4, 2) & "." & Mid(d, 1, 2) & "." & Mid(d, 7, 4)


        ' From here on, any failure to open or write the file is skipped without notice, so
        ' logging never raises an error to the caller.
        On Error Resume Next

        'schreiben
        f = FreeFile()
        FileOpen(f, Debugfile, OpenMode.Append)
        ' Each entry is written as a dashed header holding the date and time, then the text, then
        ' a line of 48 dashes.
        s = (StringS("-", 15) & " " & h & " " & t & " " & StringS("-", 15))
        PrintLine(f, s)
        PrintLine(f, xText)
        PrintLine(f, StringS("-", 48))
        FileClose(f)

    End Sub

    '**************************************************
    '* Function  : MkDirX
    '**************************************************
    '##V5.4.20.0
    Public Function MkDirX(ByVal d As String, ByRef errDesc As String) As Boolean
        On Error GoTo errhandler
        ' Returns True when the directory was created; the error handler decides the result for
        ' every other case.
        MkDir(d)
        Return True
errEnd:
        Exit Function

errhandler:
        ' Error 75 is taken to mean the directory is already there, which counts as success;
        ' nested paths need their parent created first, as WriteLogFile does.
        If Err.Number = 75 Then   'path already exists
            MkDirX = True
        Else
            Dim adef As String
            adef = Format2(CStr(Err.Number), Err.Description)
            errDesc = USINGX.using2S(lg(23), adef, d)   'OS: create dir #2 failed (#1)
            MsgBoxDbg(errDesc, vbCritical + vbOKOnly)
            ' Any other failure reports the error and arms the form's UnloadTimer with a 1000 ms
            ' interval; the function then returns False.
            clisrvtcpF.UnloadTimer.Interval = 1000
            clisrvtcpF.UnloadTimer.Enabled = True
        End If
        Resume errEnd
    End Function

    '**************************************************
    '* Function  : WriteLogFile
    '* Purpose   : Hilfsprotokoll in Datei ausgeben
    '**************************************************
    '##V5.1.4.6
    Public Function WriteLogFile(ByVal s As String, ByRef errDesc As String) As Boolean
        Dim fn As String
        Dim fd As String
        Dim fm As String
        Dim fy As String
        Dim adef As String
        Dim xstep As String
        Dim f As Integer
        Dim errNr As Integer
        Dim tryCnt As Integer

        '***
        '##V5.4.24.9
        If DisableLogFile Then
            Return True
        End If

        ' The path is rebuilt only when CheckLogFile is set or no path exists yet. It has the form
        ' AppDir\Els-CliSrv-Log-yyyy\mm\dd.TXT, with one folder per year, a subfolder per month
        ' and a file per day.
        If CheckLogFile Or CliSrvLogFile = "" Then
            fd = DateString
            fm = "Els-CliSrv-Log-" & Mid(fd, 7, 4)
            fy = "\" & Mid(fd, 1, 2)
            fn = "\" & Mid(fd, 4, 2) & ".TXT"
            CliSrvLogFile = AppDir & fm & fy & fn
            CheckLogFile = False
        End If

        '***
        On Error GoTo errhandler

Startfunc:
        '##V3.5EK
        f = FreeFile()
        xstep = "(open)"
        ' Opened in append mode with shared access so that other writers can have the same file
        ' open.
        FileOpen(f, CliSrvLogFile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        xstep = "(print)"
        ' Print writes no line break, so callers must put their own line endings into s.
        Print(f, s)
        xstep = "(close)"
        FileClose(f)
        Return True
errEnd:
        Exit Function

errhandler:
        errNr = Err.Number
        adef = Format2(CStr(errNr), Err.Description)
        ' After a failure past the open step the file number is still in use and is closed here;
        ' the close ignores its own errors.
        If xstep <> "(open)" Then CloseLogFile(f)
        Select Case errNr
            ' Error 70 on open is taken as the file being locked. tryCnt is local, so each call
            ' makes at most four open attempts with a one-second pause between them, then falls
            ' through to the error report.
            Case 70
                If xstep = "(open)" Then
                    'ev. file locked -> 3 sec.warten
                    tryCnt += 1
                    If tryCnt < 4 Then
                        pause(1000)
                        Resume Startfunc
                    End If
                End If

            ' Error 76 means a folder is missing. The year folder and then the month folder are
            ' created, in that order because the month folder lies inside the year folder, and the
            ' whole write is retried.
            Case 76
                'path not found -> create log-dir
                fy = System.IO.Path.GetDirectoryName(CliSrvLogFile)
                fm = System.IO.Path.GetDirectoryName(fy)
                If Not MkDirX(fm, errDesc) Then Resume errEnd
                If Not MkDirX(fy, errDesc) Then Resume errEnd
                Resume Startfunc
        End Select

        'Fehlerausgabe
        If xstep = "(open)" Then
            errDesc = USINGX.using2S(lg(24), adef, CliSrvLogFile)   'OS: open log-file failed: # (#)
        Else
            errDesc = lg(25) & ": " & adef & vbCrLf & xstep & vbCrLf & CliSrvLogFile   'Write failed
            MsgBoxDbg(errDesc, vbCritical + vbOKOnly)
            clisrvtcpF.UnloadTimer.Interval = 1000
            clisrvtcpF.UnloadTimer.Enabled = True
        End If
        Resume errEnd
    End Function

    Private Sub CloseLogFile(ByVal f As Integer)
        ' Errors from closing are ignored, so this can be called on a file number that was never
        ' opened.
        On Error Resume Next
        FileClose(f)
    End Sub

    '**************************************************
    '* Function  : Message_Box
    '**************************************************
    Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        '##V5.4.7.0
        If RUN_SERVICE = False Then DesktopOk = TaskbarExists()
        ' Without a desktop no box is shown and Ok is returned. A caller expecting Yes or No
        ' therefore never gets Yes.
        If DesktopOk = False Then
            '##V5.5.0.2
            Return MsgBoxResult.Ok
        End If
        '## V5.4.7.0

        System.Windows.Forms.Application.DoEvents()
        ' An empty caption means the application title is used.
        If xCaption = "" Then
            MsgBox1 = MsgBox(xText, xType, AppTitle)
        Else
            MsgBox1 = MsgBox(xText, xType, xCaption)
        End If
    End Function
    '##V5.2.12.0
    Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        ' The debug file is written before the box is shown, so the text is logged even when
        ' MsgBox1 shows nothing.
        WriteDebugFile(xText)
        If xCaption = "" Then
            MsgBoxDbg = MsgBox1(xText, xType)
        Else
            MsgBoxDbg = MsgBox1(xText, xType, xCaption)
        End If
    End Function

    '**************************************************
    '* Function  : Display_ErrMsg
    '* Parms     : xModule : Modulname (State/Class)
    '*             xFctName: Funktion, wo Fehler aufgetreten ist
    '*             AdditionalInfo (optional), Zusatzinfo z.B Variblenname
    '* Return    : Antwort auf Dialogampel, falls AskForContinue=True
    '**************************************************
    Public Function Display_ErrMsg(ByVal errNr As Integer, ByVal errDesc As String, _
                    ByVal xModule As String, ByVal xFctName As String, _
                    Optional ByVal AdditionalInfo As String = "", Optional ByVal AskForContinue As Boolean = False) As Boolean
        Dim adef As String
        Dim a2 As String

        ' Shows the code in both hex and decimal; for example, 53 gives "0x35 (53)".
        a2 = "0x" & Hex(errNr) & " (" & errNr & ")"

        ' The heading has the form Module:Function(Info), or Module:Function() when no extra info
        ' is given.
        adef = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            adef = adef & "(" & AdditionalInfo & ")"
        Else
            adef = adef & "()"
        End If
        adef = adef & vbNewLine & vbNewLine
        adef = adef & USINGX.using1S(lg(1), a2) & vbNewLine '##V3.8p
        adef = adef & errDesc
        ' In this branch the function returns its default value, False.
        If Not AskForContinue Then
            MsgBoxDbg(adef, vbOKOnly + vbExclamation + vbApplicationModal)
        Else
            adef = adef & vbNewLine & vbNewLine & lg(26)
            ' No is the default button, and True comes back only for Yes. When MsgBox1 shows
            ' nothing because no desktop is present, Ok comes back, so the result is False.
            Return (MsgBoxDbg(adef, vbExclamation + vbYesNo + vbDefaultButton2) = vbYes)
        End If
    End Function


    '**************************************************
    '* Function  : Add_BS
    '**************************************************
    '##V1.13e
    Public Function Add_BS(ByVal f As String) As String
        ' Empty stays empty instead of becoming a bare backslash; a path that already ends in "\"
        ' is returned unchanged.
        If f = "" Then
            Add_BS = ""
        ElseIf Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    '**************************************************
    '* Function  : KillX
    '* Purpose   : Löschen, ohne Fehler zurückgeben
    '**************************************************
    Public Function KillX(ByRef f As String) As Boolean
        Dim errNr As Integer
        Dim errDesc As String

        On Error GoTo errhandler
        ' f is declared ByRef but never changed here.
        Kill(f)
killOk:
        Return True
errEnd:
        Exit Function

errhandler:
        errNr = Err.Number
        errDesc = Err.Description
        ' A file that does not exist (error 53) counts as deleted and returns True. Any other
        ' error is shown through Display_ErrMsg and returns False.
        If errNr = 53 Then Resume killOk   'file not found
        Call Display_ErrMsg(errNr, errDesc, ModuleName, "KillX", f)
        Resume errEnd

    End Function


    '**************************************************
    '* Function  : SearchIniString
    '* Purpose   : In INI-File suchen
    '**************************************************
    Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim s As String
        Dim Section1 As String
        Dim SearchString1 As String
        Dim DefaultString1 As String
        Dim retstring As String
        Dim Inifile1 As String
        Dim retlen As Integer

        ' Each argument gets a terminating NUL before it is passed to the Win32 API.
        Section1 = Section & vbNullChar
        SearchString1 = SearchString & vbNullChar
        DefaultString1 = DefaultString & vbNullChar
        Dim nSize As Integer = 256
        ' Fixed 256-character buffer; values that do not fit are cut short by
        ' GetPrivateProfileString.
        retstring = New String(vbNullChar, nSize)
        Inifile1 = Inifile & vbNullChar    '##V5.5.4.3
        ' Returns the number of characters copied, not counting the terminating NUL. The default
        ' string is copied when the section or key is missing.
        retlen = GetPrivateProfileString(Section1, SearchString1, DefaultString1, retstring, nSize, Inifile1)
        ' Keeps only the copied characters and drops the unused NUL filler.
        s = Mid(retstring, 1, retlen)
        Return s
    End Function

    '**************************************************
    '* Function  : FileExists
    '* Purpose   : Prüft die Existenz einer Datei, '##V5.5.4.3
    '**************************************************
    Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim Ftnr As Integer
        ' The file number is taken before the error handler is active.
        Ftnr = FreeFile()
        On Error GoTo errhandler

        ' Existence is tested by actually opening the file for shared reading and closing it again
        ' at once.
        FileOpen(Ftnr, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(Ftnr)
        Return True
errEnd:
        Exit Function

errhandler:
        Dim f As String
        Dim errNr As Integer = Err.Number
        Select Case errNr
            Case 53 'file not found
                If DisplayErrMsg Then
                    f = USINGX.using1S(lg(27), FileName)     '# does not exist
                    Call MsgBox1(f, vbExclamation)
                End If

            ' Error 70 means access was denied, but the file is there, so the function returns
            ' True without a message.
            Case 70 'access denied -> file exists
                FileExists = True

            ' Errors 53 and any others return False; a message appears only when DisplayErrMsg is
            ' set.
            Case Else
                If DisplayErrMsg Then
                    Dim adef As String
                    adef = Format2(CStr(Err.Number), Err.Description)
                    Call MsgBoxDbg(USINGX.using2S(lg(24), adef, FileName), vbExclamation)       'DL: open #2 failed: #1
                End If
        End Select

        Resume errEnd
    End Function

    '**************************************************
    '* Function  : Format2
    '* Return    : # (#)
    '**************************************************
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        ' With an empty description only s1 is returned; otherwise both are filled into the "#
        ' (#)" pattern, number first.
        If s2 = "" Then
            Return s1
        Else
            Return USINGX.using2S("# (#)", s1, s2)
        End If
    End Function


    '**************************************************
    '* Function  : MaxI
    '**************************************************
    Public Function MaxI16(ByVal a As Short, ByVal b As Short) As Short
        If a > b Then
            MaxI16 = a
        Else
            MaxI16 = b
        End If
    End Function
    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    '**************************************************
    '* Function  : MinI
    '**************************************************
    Public Function MinI16(ByVal a As Short, ByVal b As Short) As Short
        If a < b Then
            MinI16 = a
        Else
            MinI16 = b
        End If
    End Function
    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            MinI = a
        Else
            MinI = b
        End If
    End Function


    '**************************************************
    '* Function  : valB
    '**************************************************
    Public Function valB(ByVal v As String) As Byte
        On Error GoTo errhandler
        ' Any conversion failure, whether from text that is not a number or from a value outside
        ' 0..255, leaves the function at its default of 0. A message appears only in debug mode.
        ' valI16 and valI below follow the same rule for their ranges.
        valB = CByte(v)
endFunc:
        Exit Function

errhandler:
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume endFunc
    End Function
    Public Function valI16(ByVal v As String) As Short
        On Error GoTo errhandler
        valI16 = CShort(v)
endFunc:
        Exit Function

errhandler:
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valI16(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume endFunc
    End Function
    Public Function valI(ByVal v As String) As Integer
        On Error GoTo errhandler
        valI = CInt(v)
endFunc:
        Exit Function

errhandler:
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume endFunc
    End Function

    '**************************************************
    '* Function  : valHexStr
    '* Purpose   :  z.B. "FE" -> 254
    '**************************************************
    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo errhandler
        ' The hex prefix is added before converting, so "FE" gives 254. A value above FF overflows
        ' and returns 0.
        valHexStrB = CByte("&H" & v)
endFunc:
        Exit Function

errhandler:
        ' An empty input fails the conversion and returns 0 with no message even in debug mode.
        If v = "" Or v = "&H" Then Resume endFunc
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume endFunc
    End Function
    '##V5.5.9.12
    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo errhandler
        Dim s As String
        Dim l As Long

        ' The value is read as a Long first so that eight-digit hex values can be parsed before
        ' they are narrowed to Integer.
        s = "&H" & v
        l = CLng(s)
        ' Values above the Integer maximum are read again with Val before the final narrowing.
        If l > &H7FFFFFFF Then
            '##V10.0.3.4
            l = CLng(Val(s))
            '## V10.0.3.4
        End If

Startfunc:
        ' If CLng fails, l keeps its initial 0, so bad or empty input returns 0.
        On Error Resume Next
        Return CInt(l)
errhandler:
        If v = "" Or v = "&H" Then Resume Startfunc
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume Startfunc
    End Function

    '**************************************************
    '* Function  : dateI
    '* Purpose   : Datum als Zahl zurückgeben (YYYYMMDD)
    '**************************************************
    Public Function dateI() As Integer
        Dim d As String
        ' The mm-dd-yyyy parts are reordered into yyyymmdd and read as a number, which fits in an
        ' Integer.
        d = DateString
        '08/15/2006 -> 20060815
        dateI = valI(Mid(d, 7, 4) & Mid(d, 1, 2) & Mid(d, 4, 2))
    End Function

    '**************************************************
    '* Function  : TagDatumZeit
    '* Purpose   : String "Di. 1.1.2008 01:02" zurückgeben
    '**************************************************
    Function TagDatumZeit() As String
        Dim tag As Integer
        ' Static, so the day names are read from lg only on the first call. Index 0 is never used.
        Static ar(7) As String
        Static firstime As Boolean

        If Not firstime Then
            firstime = True
            'uses message datum, jede Woche beginnt mit Sonntag!
            ar(1) = lg(28) 'Sonntag"
            ar(2) = lg(29) 'Montag"
            ar(3) = lg(30) 'Dienstag"
            ar(4) = lg(31) 'Mittwoch"
            ar(5) = lg(32) 'Donnerstag"
            ar(6) = lg(33) 'Freitag"
            ar(7) = lg(34) 'Samstag"
        End If

        ' Weekday uses Sunday as day 1 by default, which matches ar(1) to ar(7).
        tag = Weekday(Now)

        ' The result is the day-name text, a period, then the day, month, year and 24-hour time.
        TagDatumZeit = ar(tag) & ". " & VB6.Format(Now, "dd.MM.yyyy HH:mm")

    End Function
    '##V4.1EH
    Function DateGR() As String
        DateGR = VB6.Format(Now, "dd.MM.yyyy")
    End Function

    '**************************************************
    '* Function  : str0/hex0
    '* Purpose   :  String mit "0" einkleiden
    '**************************************************
    Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        ' Pads on the left with zeros and keeps only the last stellen characters, so str0(7, 3)
        ' gives "007" and str0(1234, 3) gives "234".
        str0 = Right(StringS("0", stellen) & CStr(x), stellen)
    End Function
    '##V4.4ah
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        ' Same padding with uppercase hex digits: hex0(254, 2) gives "FE" and hex0(5, 4) gives
        ' "0005". Extra leading digits are dropped.
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    '**************************************************
    '* Function  : Insert/Extract_DeviceSNr
    '* Purpose   : Geräteaddresse kodieren/dekodieren
    '**************************************************
    Public Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim hex1 As String
        Dim s As String
        Dim i As Integer

        ' The serial becomes eight hex digits and fills four bytes, most significant first. For
        ' example, &H12345678 gives 12, 34, 56, 78 at Buffer(idx) to Buffer(idx + 3).
        hex1 = hex0(DeviceSNr, 8)
        For i = 1 To 8 Step 2
            s = Mid(hex1, i, 2)
            Buffer(idx) = valHexStrB(s)
            ' idx is ByVal, so moving it forward does not change the caller's index. The buffer
            ' must reach idx + 3.
            idx += 1
        Next i
    End Sub
    Public Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim sum As String
        Dim s As String
        Dim i As Integer

        sum = ""
        ' Reads the same four bytes in the order Insert_DeviceSNr wrote them, each as two hex
        ' digits, and joins them into eight digits.
        For i = idx To idx + 3
            s = hex0(Buffer(i), 2)
            sum = sum & s
        Next i
        ' The eight-digit hex text is turned back into an Integer by valHexStrI, which returns 0
        ' if the conversion fails.
        Extract_DeviceSNr = valHexStrI(sum)
    End Function

    '**************************************************
    '* Function  : Encode/Decode32
    '* Purpose   : Verschlüsselung und Umwandlung in HEX
    '**************************************************
    Public Function Encode32(ByVal xx As String, ByVal AESKey32 As String) As String
        Dim hexString As String
        Dim hxs As String
        Dim j As Integer

        '*** Länge muss ein ENCRYPT-Vielfache sein
        Encode32 = xx
        ' Empty input becomes one block of 16 spaces so that at least one block is encrypted.
        If Encode32 = "" Then
            Encode32 = New String(" ", 16)
        End If
        '#V5.3.26.3
        Do While Len(Encode32) Mod 16 <> 0
            ' Pads with spaces up to a multiple of 16 characters; for example, "abc" becomes 16
            ' characters.
            Encode32 = Encode32 & " "
        Loop

        '### HEX-STRING erzeugen
        hexString = ""
        ' Each character becomes two hex digits, so 16 characters give 32 hex digits.
        For j = 1 To Len(Encode32)
            hxs = hex0(Asc(Mid(Encode32, j, 1)), 2)
            hexString = hexString + hxs
        Next j

        '### ENCRYPTION in 32er SCHRITTEN
        Encode32 = ""
        ' Each 32-digit chunk, which is 16 original characters, is passed to AES.Encrypt32_32 with
        ' the key, and the results are joined in order.
        For j = 1 To Len(hexString) Step 32
            Encode32 = Encode32 & AES.Encrypt32_32(Mid(hexString, j, 32), AESKey32)
        Next j
    End Function
    '##V5.4.54.3
    Public Function Decode32(ByVal xx As String, ByVal AESKey32 As String) As String
        Dim j As Integer

        Decode32 = ""
        ' Splits the input into 32-character chunks, decrypts each with AES.Decrypt32_16, and
        ' joins the results in order.
        For j = 1 To Len(xx) Step 32
            Decode32 = Decode32 & AES.Decrypt32_16(Mid(xx, j, 32), AESKey32)
        Next j
        ' Removes the space padding added by Encode32; trailing spaces that were in the original
        ' text are removed as well.
        Decode32 = RTrim(Decode32)
    End Function

    '**************************************************
    '* Function  : CreateRandomNumber
    '* Purpose   : Zufallszahl erzeugen
    '**************************************************
    Public Function CreateRandomNumber(ByVal Count As Integer) As String
        Dim hexString As String
        Dim i As Integer
        Dim v As Integer
        Dim rb(0) As Byte

        hexString = ""
        ' Bytes come from the framework's cryptographic random number generator, which is disposed
        ' when the Using block ends.
        Using rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
            For i = 1 To Count
                ' A zero byte is drawn again, so every byte is in 1..255 and never encodes as
                ' "00".
                Do
                    rng.GetBytes(rb)
                Loop While rb(0) = 0
                v = rb(0)
                ' Each byte adds two hex digits, so Count 16 gives 32 characters, the length
                ' RandomNumberMix reads.
                hexString = hexString + hex0(v, 2)
            Next i
        End Using
        CreateRandomNumber = hexString
    End Function
    '##V5.3.26.1 geändert
    '### und Mixen der reinen Randomzahl von 64 Stellen
    Public Function RandomNumberMix(ByVal r1Nr As String) As String
        Dim hexString As String

        ' Starts as 32 zeros. If r1Nr is shorter than 32 characters, positions whose source is
        ' missing keep their "0".
        hexString = StringC("0", 32)
        ' Each output position takes one input character. The 32 source positions used below are
        ' all different and cover 1..32, so the result reorders the first 32 characters of r1Nr,
        ' and anything past character 32 is ignored.
        Mid(hexString, 1, 1) = Mid(r1Nr, 24, 1)
        Mid(hexString, 2, 1) = Mid(r1Nr, 10, 1)
        Mid(hexString, 3, 1) = Mid(r1Nr, 16, 1)
        Mid(hexString, 4, 1) = Mid(r1Nr, 3, 1)
        Mid(hexString, 5, 1) = Mid(r1Nr, 15, 1)
        Mid(hexString, 6, 1) = Mid(r1Nr, 21, 1)
        Mid(hexString, 7, 1) = Mid(r1Nr, 7, 1)
        Mid(hexString, 8, 1) = Mid(r1Nr, 19, 1)
        Mid(hexString, 9, 1) = Mid(r1Nr, 27, 1)
        Mid(hexString, 10, 1) = Mid(r1Nr, 2, 1)
        Mid(hexString, 11, 1) = Mid(r1Nr, 14, 1)
        Mid(hexString, 12, 1) = Mid(r1Nr, 31, 1)
        Mid(hexString, 13, 1) = Mid(r1Nr, 6, 1)
        Mid(hexString, 14, 1) = Mid(r1Nr, 23, 1)
        Mid(hexString, 15, 1) = Mid(r1Nr, 1, 1)
        Mid(hexString, 16, 1) = Mid(r1Nr, 5, 1)
        Mid(hexString, 17, 1) = Mid(r1Nr, 18, 1)
        Mid(hexString, 18, 1) = Mid(r1Nr, 26, 1)
        Mid(hexString, 19, 1) = Mid(r1Nr, 13, 1)
        Mid(hexString, 20, 1) = Mid(r1Nr, 30, 1)
        Mid(hexString, 21, 1) = Mid(r1Nr, 20, 1)
        Mid(hexString, 22, 1) = Mid(r1Nr, 8, 1)
        Mid(hexString, 23, 1) = Mid(r1Nr, 22, 1)
        Mid(hexString, 24, 1) = Mid(r1Nr, 11, 1)
        Mid(hexString, 25, 1) = Mid(r1Nr, 29, 1)
        Mid(hexString, 26, 1) = Mid(r1Nr, 32, 1)
        Mid(hexString, 27, 1) = Mid(r1Nr, 17, 1)
        Mid(hexString, 28, 1) = Mid(r1Nr, 4, 1)
        Mid(hexString, 29, 1) = Mid(r1Nr, 25, 1)
        Mid(hexString, 30, 1) = Mid(r1Nr, 12, 1)
        Mid(hexString, 31, 1) = Mid(r1Nr, 9, 1)
        Mid(hexString, 32, 1) = Mid(r1Nr, 28, 1)
        RandomNumberMix = hexString
    End Function


End Module
