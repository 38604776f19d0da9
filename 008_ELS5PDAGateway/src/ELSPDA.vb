' Holds start-up and helper routines for the gateway. MainInit finds the program folder (three
' levels above the exe when /NET2ELS5 is on the command line) and checks that els5.ini and
' els5-pdaGate.lg exist. It then picks a language, hands the language file to LoadTextFile, and
' fills elsConnectPort and pdaConnectPort from the PDA_Settings section. Those fields are only
' valid after MainInit has returned True. Errors before the load use hard-coded text, while later
' ones use lg texts. The remaining helpers wrap the INI API, format error messages through Format2
' and the USINGX templates, and pump Windows messages during a timed pause.
Option Strict Off
Option Explicit On

Module ELSPDA

    ''' <summary>
    ''' Set only by MainInit. If the key is missing, the default is also written back to els5.ini. A
    ''' value read from the file must lie in 1025..32767, or start-up fails.
    ''' </summary>
    Public elsConnectPort As Int32
    Public pdaConnectPort As Int32

    ''' <summary>
    ''' Err.Raise jumps straight into this routine's own handler, so the error never reaches the
    ''' caller. Its only effect is that DisplayErrMsg shows the passed number, source and
    ''' description together with info.
    ''' </summary>
    Public Sub RaiseHandledError(ByVal Number As Integer, ByVal Source As String, ByVal Description As String, ByVal info As String)
        On Error GoTo ErrorHandler

        'An error occured, so raise the passed error
        Err.Raise(Number, Source, Description)
        Exit Sub

ErrorHandler:

        Call DisplayErrMsg(Err, info)

    End Sub

    ''' <summary>
    ''' Builds the message as info, then "(source)" on the next line when a source is set, then a
    ''' blank line. Next comes the lg(3) template filled with hex and decimal numbers, e.g. 500
    ''' gives "0x1F4 (500)", and finally "(description)".
    ''' </summary>
    Public Sub DisplayErrMsg(ByVal xError As ErrObject, ByVal info As String)

        Dim Msgstr, HexErrNo, xErrDesc, xErrSrc As String
        Dim ErrNo As Int32

        ErrNo = xError.Number
        xErrDesc = xError.Description
        xErrSrc = xError.Source

        HexErrNo = "0x" & Hex(ErrNo)

        Msgstr = info & vbCrLf
        If xErrSrc <> "" Then Msgstr = Format2(Msgstr, xErrSrc)
        Msgstr = Msgstr & vbCrLf & vbCrLf & _
                 using1S(lg(3), Format2(HexErrNo, CStr(ErrNo))) & vbCrLf
        Msgstr = Format2(Msgstr, xErrDesc)

        MsgBox(Msgstr, MsgBoxStyle.Exclamation)

    End Sub

    ''' <summary>
    ''' Pumps Windows messages until the interval has passed, so the UI stays responsive but other
    ''' event handlers can run during the wait. PauseTimer's state is Static and therefore shared,
    ''' so a nested pause call restarts the same timer.
    ''' </summary>
    Public Sub pause(ByVal msec As Int32)

        PauseTimer(msec, 1)
        Do While Not PauseTimer(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' Mode 1 stores the start tick and the duration and returns False. Mode 2 returns True once
    ''' the elapsed time reaches the duration, e.g. start 1000 with msec 500 is False at 1499 and
    ''' True at 1500. Any other mode returns False.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Int32, ByVal mode As Int32) As Boolean

        Const TIMER_START As Int32 = 1
        Const TIMER_DONE As Int32 = 2
        Static TimerStart, TimerValue As Int32
        Dim tb As Int32

        Select Case mode
            Case TIMER_START
                TimerStart = GetTickCount
                TimerValue = msec
            Case TIMER_DONE
                tb = GetTickCount
                ' A current tick lower than the start, as after the counter wraps, also counts as
                ' done, so the pause ends early instead of hanging.
                If TimerStart > tb Or tb - TimerStart >= TimerValue Then
                    TimerValue = 0
                    PauseTimer = True
                End If
        End Select

    End Function

    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Relies on the implicit String-to-Int32 conversion of Option Strict Off. When the conversion
    ''' fails (empty, non-numeric or too large), Resume Next skips the assignment, so the result
    ''' stays 0; MainInit's range check then rejects that 0.
    ''' </summary>
    Public Function valI(ByVal v As String) As Int32
        On Error GoTo err_0

        valI = v
        Exit Function

err_0:
        If v = "" Then Resume Next
        Resume Next
    End Function

    ''' <summary>
    ''' Ignores case and outer spaces, e.g. " gr" equals "GR".
    ''' </summary>
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
    End Function

    ''' <summary>
    ''' Yields "s1 (s2)", e.g. "abc" and "x" give "abc (x)", because using2S widens each single # to
    ''' the length of its value. An empty s2 returns s1 unchanged.
    ''' </summary>
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then Format2 = s1 Else Format2 = using2S("# (#)", s1, s2)
    End Function

    ''' <summary>
    ''' CChar takes only the first character of c.
    ''' </summary>
    Public Function StringS(ByVal c As String, ByVal count As Int32) As String
        StringS = New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Left-pads with zeros to anz characters and never truncates, e.g. 7 with anz 3 gives "007"
    ''' and 1234 gives "1234". An anz below 1 is treated as 1.
    ''' </summary>
    Public Function str0(ByVal v As Int32, ByVal anz As Int32) As String
        Dim s As String

        If anz < 1 Then anz = 1
        s = v
        If Len(s) >= anz Then
            str0 = s
        Else
            str0 = Right$(StringS("0", anz) & s, anz)
        End If
    End Function

    'function to get a string from a ini file
    Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String, _
                                    ByVal SearchString As String, ByVal DefaultString As String) As String
        ' Section, key, default and file name get explicit null terminators. The 256-character
        ' buffer is cut to the returned length, so longer values come back shortened. A missing
        ' key yields DefaultString.
        Dim searchdata, searchstring2, defaultstring2, buffer As String
        Dim returnsize, maxsize As Int32

        searchdata = Section & vbNullChar
        searchstring2 = SearchString & vbNullChar
        defaultstring2 = DefaultString & vbNullChar

        maxsize = 256
        buffer = New String(vbNullChar, maxsize)
        Inifile = Inifile & vbNullChar
        returnsize = GetPrivateProfileString(searchdata, searchstring2, _
                                 defaultstring2, buffer, maxsize, Inifile)
        SearchIniString = Mid(buffer, 1, returnsize)

    End Function

    ''' <summary>
    ''' Creates the section or key if it is absent. The API result is not available here.
    ''' </summary>
    Public Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, _
                              ByVal KeyString As String, ByVal WriteString As String)
        Dim searchdata, searchstring2, writestring2 As String

        searchdata = Section & vbNullChar
        searchstring2 = KeyString & vbNullChar
        writestring2 = WriteString & vbNullChar
        Inifile = Inifile & vbNullChar
        WritePrivateProfileString(searchdata, searchstring2, writestring2, Inifile)

    End Sub

    ''' <summary>
    ''' Existence is tested by really opening the file for shared reading, so a locked or unreadable
    ''' file also returns False. Inside this function the name DisplayErrMsg means the Boolean
    ''' parameter, not the Sub.
    ''' </summary>
    Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim n As Int32
        Dim msgstr As String

        n = FreeFile()
        On Error GoTo ErrorHandler
        FileOpen(n, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(n)
        FileExists = True
        Exit Function

ErrorHandler:
        If DisplayErrMsg Then
            ' Err.Number is converted implicitly, giving e.g. "53 (description)".
            msgstr = Format2(Err.Number, Err.Description)
            MsgBox(using2S(lg(4), msgstr, filename), MsgBoxStyle.Exclamation)
        End If

        ' keine moeglichkeit gefunden, ohne error-handling das File
        ' auf mögliche fehler zu prüfen.

    End Function

    Public Function MainInit() As Boolean

        Dim inifile As String
        Dim initstr As String
        Dim Language As String
        Dim lgfile As String
        Dim inistr As String
        Dim msgstr As String
        Dim udir As String
        Dim p As Int32
        Dim selfpath As String

        '        u-statement: udir holen , programmverzeichnis holen, drive wechsel auf programmverzeichnis
        udir = " " & UCase(Command()) & " "
        p = InStr(udir, " /NET2ELS5 ")
        If p > 0 Then
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\..\..")
            selfpath = CurDir()
        Else
            selfpath = My.Application.Info.DirectoryPath
        End If

        ' Only drive-letter paths switch the drive; UNC paths skip this step.
        If Mid(selfpath, 2, 1) = ":" Then ChDrive(selfpath)
        ChDir(selfpath)

        ' A trailing backslash lets file names be appended directly.
        If Right$(selfpath, 1) <> "\" Then selfpath = selfpath & "\"


        inifile = selfpath & "els5.ini"

        If Not FileExists(inifile, False) Then
            ' The ini has not been read yet, so the message language follows the installed UI
            ' culture.
            If My.Computer.Info.InstalledUICulture.LCID = 1031 Then
                msgstr = using1S("Datei: '#' wurde nicht gefunden.!", inifile)
            Else
                msgstr = using1S("File: '#' not found.!", inifile)
            End If
            MsgBox(msgstr, MsgBoxStyle.Exclamation)
            MainInit = False
            Exit Function
        End If

        ' "@@" is not in the list, so a missing key falls back to GR. The check upper-cases the
        ' value, but Language keeps the case it had in the file.
        Language = SearchIniString(inifile, XSETTINGS, "Language", "@@")
        Select Case UCase(Language)
            Case "UK", "NL", "FR", "SP", "IT"
            Case Else             '(holland eingefügt: 17.12.99)
                Language = "GR"
        End Select

        'language file
        lgfile = selfpath & "els5-pdaGate.lg"
        If Not FileExists(lgfile, False) Then
            If StrEqual(Language, "GR") Then
                msgstr = using1S("Datei: '#' wurde nicht gefunden !", lgfile)
            Else
                msgstr = using1S("File: '#' not found !", lgfile)
            End If
            MsgBox(msgstr, MsgBoxStyle.Exclamation)
            MainInit = False
            Exit Function
        End If
        ' A False result aborts start-up without a further message here. Only after this call do
        ' the lg texts below become usable.
        If Not LoadTextFile(lgfile, Language, 4) Then
            MainInit = False
            Exit Function
        End If

        'ports
        'ELS5-Port 
        inistr = SearchIniString(inifile, PDA_SETTINGS, "elsConnectPort", "")
        ' An empty result means a missing key or an empty value. Writing the default makes it
        ' explicit in the file.
        If inistr = "" Then
            elsConnectPort = 18018
            WriteIniString(inifile, PDA_SETTINGS, "elsConnectPort", _
                           CStr(elsConnectPort))
        Else
            elsConnectPort = valI(inistr)
            ' Non-numeric text arrives here as 0 and is rejected too. The message shows the file,
            ' section, key and value, followed by lg(2).
            If elsConnectPort < 1025 Or elsConnectPort > 32767 Then
                initstr = inifile & vbCrLf & _
                          "[PDA_Settings]" & vbCrLf & _
                          "elsConnectPort=" & elsConnectPort & vbCrLf & vbCrLf
                initstr = initstr & lg(2)
                MsgBox(initstr, MsgBoxStyle.Exclamation)
                MainInit = False
                Exit Function
            End If
        End If
        'pda-Port
        inistr = SearchIniString(inifile, PDA_SETTINGS, "pdaConnectPort", "")
        If inistr = "" Then
            pdaConnectPort = 4297
            WriteIniString(inifile, PDA_SETTINGS, "pdaConnectPort", _
                           CStr(pdaConnectPort))
        Else
            pdaConnectPort = valI(inistr)
            If pdaConnectPort < 1025 Or pdaConnectPort > 32767 Then
                initstr = inifile & vbCrLf & _
                          "[PDA_Settings]" & vbCrLf & _
                          "pdaConnectPort=" & pdaConnectPort & vbCrLf & vbCrLf
                initstr = initstr & lg(2)
                MsgBox(initstr, MsgBoxStyle.Exclamation)
                MainInit = False
                Exit Function
            End If
        End If


        ' Reached only when both files were found and both ports are valid.
        MainInit = True

    End Function

End Module
