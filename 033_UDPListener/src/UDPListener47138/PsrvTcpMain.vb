' Startup state and window helpers. MainInit sets AppTitle, AppDir, the log path and the
' command-line flags; SaveFormSettings and LoadFormSettings key their registry values on AppTitle,
' so MainInit must run first. FindWindowByEnum and EnumWindowsProc communicate only through the
' module fields WindowCaption and WindowHWnd, so one search must finish before another starts.
' xTimer1 and xTimer2 are two independent polling timeouts built on Get_TickCount.
Option Strict Off
Option Explicit On
Namespace UDPListener47138
Module PsrvTcpMain
Public AppDir As String                   'EXE Pfad
Public AppTitle As String                 'EXE Titelname
Public UdpListenerLogFile As String       'UDPListener Log File
Public DO_DEBUGMODE As Boolean            'Startparameter /DEBUGMODE
Public StartMinimized As Boolean          'Programm minimiert starten
Public NetworkAvailable As Boolean
Public NetworkStateChanged As Boolean
Public udpListenerF_loaded As Boolean
Public WINDOWS_8 As Boolean               'Win8 Plattform x.2
''' <summary>
''' Written by FindWindowByEnum before enumeration and read by EnumWindowsProc for each window;
''' WindowHWnd carries the result back.
''' </summary>
Dim WindowCaption As String
Dim WindowHWnd As Integer
''' <summary>
''' GetWindowTextLength excludes the terminator, hence the +1 before sizing the buffer. InStr with
''' CompareMethod.Text matches without regard to case. In exact mode (ProcID 1111), the caption must
''' start at position 1 and be the whole title. Example with caption "ELS UDPListener" (15 chars):
''' title "ELS UDPListener - Log" (21 chars) matches in substring mode but not in exact mode. A
''' match leaves through Exit Function with the return value 0, which stops EnumWindows; every other
''' window returns 1 to continue.
''' </summary>
Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    Dim ret As Integer, wstr, wSearch As String, wlen, wCapLen As Integer

    ret = DECLARES.GetWindowTextLength(hwnd)
    If ret > 0 Then
        ret = ret + 1
        wstr = StringC(vbNullChar, ret)
        ret = DECLARES.GetWindowText(hwnd, wstr, ret)
        If ret > 0 Then
            wSearch = Mid$(wstr, 1, ret)
            wlen = InStr(1, wSearch, WindowCaption, CompareMethod.Text)
            If wlen > 0 Then
                wCapLen = Len(WindowCaption)
                If ProcID = 1111 Then
                    If wlen = 1 And ret = wCapLen Then
                        WindowHWnd = hwnd
                        Exit Function
                    End If
                Else
                    WindowHWnd = hwnd
                    Exit Function
                End If
            End If
        End If
    End If
    EnumWindowsProc = 1
End Function
''' <summary>
''' EnumWindows returns 0 when the callback stopped it, which here means a match, and WindowHWnd is
''' checked as well. If nothing matches, the result is False and hwnd is left unchanged.
''' </summary>
Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
    Dim ProcId As Integer

    WindowCaption = wCaption : WindowHWnd = 0
    If FindOnly Then ProcId = 1111 Else ProcId = 1234
    If DECLARES.EnumWindows(AddressOf EnumWindowsProc, ProcId) = 0 Then
        If WindowHWnd <> 0 Then
            hwnd = WindowHWnd : FindWindowByEnum = True
        End If
    End If
End Function
Function Get_TickCount() As Integer
    ' The mask keeps the low 30 bits, so the value is never negative and wraps to 0 every 2^30 ms
    ' (about 12.4 days).
    Get_TickCount = My.Computer.Clock.TickCount And &H3FFFFFFF
End Function
''' <summary>
''' t0 and t1 are Static, so this function holds exactly one timer, separate from xTimer2. Example:
''' started at tick 1000 with msec 500, it reports False at 1400 and True at 1500. A wrap of the
''' tick count (t0 &gt; now) also counts as expired. Setting t1 to 0 makes every later TIMER_DONE
''' return True until the next TIMER_START; polling before any start returns True at once.
''' </summary>
Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
    Dim tdat As Integer
    Static t0, t1 As Integer

    Select Case mode
        Case TIMER_START : t0 = Get_TickCount() : t1 = msec
        Case TIMER_DONE
            tdat = Get_TickCount()
            If t0 > tdat OrElse tdat - t0 >= t1 Then t1 = 0 : xTimer1 = True
    End Select
End Function
Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
    Dim tdat As Integer
    Static t0, t1 As Integer

    Select Case mode
        Case TIMER_START : t0 = Get_TickCount() : t1 = msec
        Case TIMER_DONE
            tdat = Get_TickCount()
            If t0 > tdat OrElse tdat - t0 >= t1 Then t1 = 0 : xTimer2 = True
    End Select
End Function
''' <summary>
''' Each argument gets an explicit vbNullChar before being passed to the ANSI API.
''' </summary>
Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, ByVal KeyString As String, ByVal WriteString As String)
    Dim Sect, KeyStr, WriteStr, FileStr As String
    Sect = Section & vbNullChar
    KeyStr = KeyString & vbNullChar
    WriteStr = WriteString & vbNullChar
    FileStr = Inifile & vbNullChar
    Call DECLARES.WritePrivateProfileString(Sect, KeyStr, WriteStr, FileStr)
End Sub
''' <summary>
''' True for any system that reports version 6.2.
''' </summary>
Private Function IsWin8() As Boolean
    With Environment.OSVersion.Version
        If (.Major = 6) AndAlso (.Minor = 2) Then
           IsWin8 = True
        Else
           IsWin8 = False
        End If
    End With
End Function
''' <summary>
''' Bounds are stored only in the Normal state, so a minimized or maximized form keeps its last
''' normal bounds in the registry.
''' </summary>
Public Sub SaveFormSettings(ByVal f As Form)
    Dim str_X As String
    With f
        If (.WindowState = FormWindowState.Normal) Then
            str_X = .Name & "_LeftP" : SaveSetting(AppTitle, "Settings", str_X, CStr(.Left))
            str_X = .Name & "_TopP" : SaveSetting(AppTitle, "Settings", str_X, CStr(.Top))
            str_X = .Name & "_WidthP" : SaveSetting(AppTitle, "Settings", str_X, CStr(.Width))
            str_X = .Name & "_HeightP" : SaveSetting(AppTitle, "Settings", str_X, CStr(.Height))
        End If
    End With
End Sub
''' <summary>
''' Width and height are clamped before left and top because the position limits use them. Each
''' value is raised to 50 first and then capped, so the cap wins on small screens. Example: a
''' 1920-wide work area with stored width 2000 gives 1870, and stored left 10 becomes 50 and is then
''' capped to 1920-1870-50 = 0. Forms that are not sizable take only the location.
''' </summary>
Public Sub LoadFormSettings(ByVal f As Form)
    Dim str_X As String
    Dim _Left, _Top, _Width, _Height As Integer
    Dim r_sz As Rectangle = My.Computer.Screen.WorkingArea
    With f
        str_X = .Name & "_HeightP" : _Height = valI(GetSetting(AppTitle, "Settings", str_X, CStr(.Height)))
        _Height = MaxI(_Height, 50) : _Height = MinI(_Height, (r_sz.Height - 50))
        str_X = .Name & "_WidthP" : _Width = valI(GetSetting(AppTitle, "Settings", str_X, CStr(.Width)))
        _Width = MaxI(_Width, 50) : _Width = MinI(_Width, (r_sz.Width - 50))
        str_X = .Name & "_LeftP" : _Left = valI(GetSetting(AppTitle, "Settings", str_X, CStr(.Left)))
        _Left = MaxI(_Left, 50) : _Left = MinI(_Left, (r_sz.Width - _Width - 50))
        str_X = .Name & "_TopP" : _Top = valI(GetSetting(AppTitle, "Settings", str_X, CStr(.Top)))
        _Top = MaxI(_Top, 50) : _Top = MinI(_Top, (r_sz.Height - _Height - 50))
        If (.FormBorderStyle = FormBorderStyle.Sizable) Then
            .SetBounds(_Left, _Top, _Width, _Height)
        Else
            .SetBounds(_Left, _Top, 0, 0, BoundsSpecified.Location)
        End If
    End With
End Sub
''' <summary>
''' Always returns True.
''' </summary>
Public Function MainInit() As Boolean
    MainInit = True

    WINDOWS_8 = IsWin8()        'check if Win8 Environment

    '.AppTitle 
    AppTitle = "ELS UDPListener"

    '.CommandLine / Options 
    Dim opt1 As String : opt1 = " " & UCase$(Command()) & " "
    ' The command line is upper-cased and padded with spaces so options only match as whole words,
    ' including at the start or end: "/min" becomes " /MIN " and matches.
    DO_DEBUGMODE = InStr(1, opt1, " /DEBUGMODE ", CompareMethod.Text) > 0
    StartMinimized = InStr(1, opt1, " /MIN ", CompareMethod.Binary) > 0

    '.AppDir, AppPath 
    AppDir = Add_BS(My.Application.Info.DirectoryPath)
    UdpListenerLogFile = AppDir & "UDPListener.log"

    ' Stores "1" under PSTCP_WINDOWSTATE in the shared Settings section whenever /MIN is given.
    If StartMinimized Then SaveSetting(AppTitle, CONSTS.AppSettings, CONSTS.PSTCP_WINDOWSTATE, CStr(1))

End Function
End Module
End Namespace
