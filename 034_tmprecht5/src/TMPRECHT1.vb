' Holds the program's global settings and flags and starts or stops the local database engine
' named in an INI file. It also wraps every read from that database and supplies small string,
' date and number helpers. MainInit drives startup: it reads the DIR, USER and MNDT parameters,
' loads the language texts into lg and refuses a second running copy. It then calls Start_els5db,
' ConnectAsQuadalin and Check_Online2, and calls Stop_els5db again if any of these fail. Reads go
' through ReadXRowsXFields, which Get_Field, Get_Count and Get_Result call with a one-by-one
' result array, and which can append a client filter built from the mandant state that Check_User
' fills. Many globals, such as USE_FBSQL, SQLSERVER, SybaseWin32Dir and CheckMandant, are set by
' one routine and read by another, so the order of calls matters.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports galrarel

Module TMPRECHT1

Public DO_DEBUGMODE As Boolean
''' <summary>
''' Filled by Check_User. ReadXRowsXFields reads its MandantSel and MandantSel2, through
''' MandantSelectX, to restrict queries to one client.
''' </summary>
Public mandant As MandantType
Public DB_SERV As String, DB_START As String
Public AppDir As String, AppTitle As String
Public bediener As String
''' <summary>
''' The enumeration callback only receives a window handle and one integer. These two fields
''' therefore carry the search text into EnumWindowsProc and the matching handle back out.
''' FindWindowByEnum resets them before each enumeration.
''' </summary>
Private WindowCaption As String, WindowHWnd As Int32
Public ELS5_IniFile As String
Public SybaseWin32Dir As String, karte As String, leser As String
Public DB_I8Version As Int32
Public Const MAX_SZ As Int32 = 114
''' <summary>
''' Language texts indexed 0 to MAX_SZ. LoadTextFile is called with the same bound, and many
''' messages and table names below read fixed indexes of it.
''' </summary>
Public lg(MAX_SZ) As String
Public xDeviceTypen(255) As String, xTrspTypen(255) As String
Public OPTIONEN As Int32, MAX_MANDANT As Int32
''' <summary>
''' ZUGRIFFSRECHT is indexed 1 to 60 and filled by Check_User. xLG_PG is the language page from 1 to
''' 6, chosen in MainInit. MNDT_TO_CHK comes from the MNDT= start parameter.
''' </summary>
Public ZUGRIFFSRECHT(60) As Int32, ANLAGEN_NR As Int32, ANLAGEN_NR_ALT As Int32, xLG_PG As Int32, MNDT_TO_CHK As Int32
Public SQLCLIENT As Boolean, SQLANY1X As Boolean
''' <summary>
''' Set by Start_els5db only for engines this process should shut down again. Stop_els5db does
''' nothing while it is False.
''' </summary>
Public Do_DbStop As Boolean
Public CancelRequest As Boolean
''' <summary>
''' CheckMandant works as a one-shot request. ReadXRowsXFields clears it after building a query, so
''' it must be set again before each read that needs the client filter.
''' </summary>
Public ShowMandant As Boolean, UserIsDBA As Boolean, CheckMandant As Boolean
Public findF_Active As Boolean, selectF_loaded As Boolean, rechtselF_loaded As Boolean
Public PTG_AVAILABLE As Boolean, XXX_PRO_SELTAVAN As Boolean
Public MANDANTEN_VERSION As Boolean, HAENDLER_VERSION As Boolean, BUT_VERSION As Boolean, USE_AREA_ZUO As Boolean
Public StammTypUpdateAllOk As Boolean
Public PRO_TRSMODE_INTELLIGENT As Boolean, PELSAZO_ACTIVE As Boolean

Function SpecialKeyPressed(ByVal vKey As Int32) As Boolean
Dim lResult As Int16
lResult = GetAsyncKeyState(vKey)
' The high bit &H8000 of the returned state is set while the key is held down at the moment of the
' call.
SpecialKeyPressed = (GetAsyncKeyState(vKey) And &H8000S) = &H8000S
End Function

Function Date10ToDb(ByVal d10 As String) As String
' Only input of exactly 10 characters in the form DD.MM.YYYY is rearranged. Any other length comes
' back unchanged.
If Len(d10) <> 10 Then
    Date10ToDb = d10
Else
    'DD.MM.YYYY >> YYYY-MM-DD
    Date10ToDb = Mid(d10, 7, 4) & "-" & Mid(d10, 4, 2) & "-" & Mid(d10, 1, 2)
End If
End Function

Function DateTimeDbToInt64(ByVal d16 As String) As Int64
Dim dx As String, tx As String
' Input shorter than 16 characters returns the default 0. Seconds and milliseconds are dropped,
' which leaves a 12-digit number that needs Int64.
If Len(d16) < 16 Then Exit Function
'YYYY-MM-DD hh:mm:ss:nnn >> YYYYMMDDhhmm
dx = Mid(d16, 1, 4) & Mid(d16, 6, 2) & Mid(d16, 9, 2)
tx = Mid(d16, 12, 2) & Mid(d16, 15, 2)
DateTimeDbToInt64 = valInt64(dx & tx)
End Function

Function DateToInt32() As Int32
Dim d As String, dx As String
' DateString is always in MM-dd-yyyy order, so the fixed positions hold whatever the regional
' settings are. The 8-digit result fits Int32.
d = DateString
'MM-DD-YYYY >> YYYYMMDD
dx = Mid(d, 7, 4) & Mid(d, 1, 2) & Mid(d, 4, 2)
DateToInt32 = valI(dx)
End Function

Function TimeToInt32() As Int32
Dim t As String, tx As String
' TimeString uses 24-hour time, so the result runs from 0 to 2359.
t = Mid(TimeString, 1, 5)
'hh:mm >> hhmm
tx = Mid(t, 1, 2) & Mid(t, 4, 2)
TimeToInt32 = valI(tx)
End Function

Function str0(ByVal v As Int32, ByVal anz As Int32) As String
Dim s As String
' Pads on the left with zeros. For v=7 and anz=3, s is "7", so Right("0007", 3) gives "007". Text
' already at least anz long, such as 1234 with anz=3, is returned whole.
If anz < 1 Then anz = 1
s = v
If Len(s) >= anz Then str0 = s : Exit Function
str0 = Right(StringS("0", anz) + s, anz)
End Function

''' <summary>
''' The form moves up or left in 20-pixel steps until its right and bottom edges lie inside the
''' primary screen. A negative Left is set to 0, but a negative Top is not changed.
''' </summary>
Public Sub ValidateVisible(f As Form)
Dim nx As Int32, ny As Int32, px As Int32, py As Int32
nx = f.Width
ny = f.Height
px = Screen.PrimaryScreen.Bounds.Width
py = Screen.PrimaryScreen.Bounds.Height
If f.Left < 0 Then
    f.Left = 0
Else
    Do While f.Left + nx > px
        f.Left = f.Left - 20
    Loop
End If
Do While f.Top + ny > py
    f.Top = f.Top - 20
Loop
End Sub

''' <summary>
''' The find dialog is created on first use and placed 44 pixels below the list view. FindNext is
''' then forced to False, so the first call always shows the dialog. Later calls with FindNext set
''' rerun the search through cmdSearchX without showing anything.
''' </summary>
Public Sub Find_lv(f As Form, ByRef fx As findlvF, lvX As ctrl_lv, ByRef FindNext As Boolean)
Dim disab As Boolean
If fx Is Nothing Then
    fx = New findlvF
    fx.Set_ListView(lvX)
    fx.Set_ParentData(f.Left + lvX.Left, f.Top + lvX.Top + lvX.Height + 44, f.Text)
    FindNext = False
End If
If FindNext Then
    fx.Tag = "update"
    fx.cmdSearchX()
Else
    findF_Active = True
    ' DisableBackColorAutoSet is switched on only if it was off, and only then restored. A caller
    ' that had already disabled it keeps it disabled.
    If lvX.DisableBackColorAutoSet = False Then
        lvX.DisableBackColorAutoSet = True
        disab = True
    End If
    fx.Tag = "insert"
    fx.ShowDialog()
    If disab Then lvX.DisableBackColorAutoSet = False
    findF_Active = False
End If
End Sub

''' <summary>
''' Clearing the ByRef variable after Dispose makes the next Find_lv call build a new dialog.
''' </summary>
Public Sub UnloadFindLVForm(ByRef f As findlvF)
If Not (f Is Nothing) Then
    f.Dispose()
    f = Nothing
End If
End Sub

Sub CenterForm(ByVal fForm As Form, ByVal fMain As Form)
' Converts the screen and form sizes to twips, halves the difference and converts back to pixels.
' Only the location is changed, because BoundsSpecified.Location makes SetBounds ignore the zero
' width and height.
fForm.SetBounds(CPixelsX((CTwipsX(Screen.PrimaryScreen.Bounds.Width) - CTwipsX(fForm.Width)) \ 2), _
    CPixelsY((CTwipsY(Screen.PrimaryScreen.Bounds.Height) - CTwipsY(fForm.Height)) \ 2), _
    0, 0, BoundsSpecified.Location)
End Sub

Function MaxInt16(ByVal a As Int16, ByVal b As Int16) As Int16
If a > b Then MaxInt16 = a Else MaxInt16 = b
End Function

Function MaxI(ByVal a As Int32, ByVal b As Int32) As Int32
If a > b Then MaxI = a Else MaxI = b
End Function

Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
' Compares case-insensitively after trimming surrounding spaces, so "  Abc" equals "abc".
StrEqual = LCase(Trim$(s1)) = LCase(Trim$(s2))
End Function

''' <summary>
''' Callback for EnumWindows. Returning 1 continues the enumeration. A match leaves by Exit Function
''' and returns the default 0, which stops the enumeration with the handle stored in WindowHWnd.
''' ProcID 1111 selects the strict matching used for the database engine window. Any other value
''' accepts a caption that starts with the search text or starts with "[".
''' </summary>
Public Function EnumWindowsProc(ByVal hwnd As Int32, ByVal ProcID As Int32) As Int32
Dim xDElen As Int32, buffstr As String
Dim curCaptionLen As Int32, curCaption As String, WComp As Int32, WindowCaptionLen As Int32, CompLen As Boolean

'this is an enumerating windows handles callback function

xDElen = GetWindowTextLength(hwnd)
If xDElen > 0 Then
   xDElen = xDElen + 1
   ' One extra character leaves room for the terminating null that GetWindowText writes.
   buffstr = StringC(vbNullChar, xDElen)
   curCaptionLen = GetWindowText(hwnd, buffstr, xDElen)
   If curCaptionLen > 0 Then
      'this window has a caption, check it's caption
      curCaption = Mid$(buffstr, 1, curCaptionLen)
      ' The last argument 1 makes the search case-insensitive.
      WComp = InStr(1, curCaption, WindowCaption, 1)
      If WComp > 0 Then
         If ProcID = 1111 Then
            ' special case for Databaseserver startup
            WindowCaptionLen = Len(WindowCaption)
            
            ' In strict mode a caption matches when it equals the search text or continues
            ' directly with one of the fixed engine suffixes. When it begins with the search text,
            ' a caption also matches if the engine name appears anywhere after it.
            CompLen = WComp = 1 And curCaptionLen = WindowCaptionLen
            If Not CompLen Then
                CompLen = Mid(curCaption, WindowCaptionLen + 1, 27) = " - Adaptive Server Anywhere"
            End If
            If Not CompLen Then
                CompLen = Mid(curCaption, WindowCaptionLen + 1, 15) = " - SQL Anywhere"
            End If
            If (Not CompLen) And WComp = 1 Then
                CompLen = InStr(WindowCaptionLen + 1, curCaption, "SQL Anywhere", 1) > 0
            End If
         Else
            CompLen = WComp = 1
            If Not CompLen Then
                CompLen = Mid$(curCaption, 1, 1) = "["
            End If
         End If
         If CompLen Then
             WindowHWnd = hwnd
             Exit Function
         End If
      End If
   End If
End If
EnumWindowsProc = 1
End Function

Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Int32, Optional ByVal FindOnly As Boolean = False) As Boolean
WindowCaption = wCaption
WindowHWnd = 0
Dim ProcID As Int32
' FindOnly selects strict matching. The default loose mode is what MainInit uses to find another
' running copy's main window.
If FindOnly Then ProcID = 1111 Else ProcID = 1234
' EnumWindows returns 0 whenever the callback stops it, so a match is confirmed only by a nonzero
' WindowHWnd. If nothing is found, hwnd is left unchanged.
If EnumWindows(AddressOf EnumWindowsProc, ProcID) = 0 Then
    If WindowHWnd <> 0 Then
        hwnd = WindowHWnd
        FindWindowByEnum = True
    End If
End If
End Function

''' <summary>
''' Keeps only ASCII digits and letters, so "A-1 b" becomes "A1b".
''' </summary>
Public Function CheckAlphaNum(ByVal s As String) As String
Dim a As String, i As Int32, x As Int32, s2 As String
s2 = ""
For i = 1 To Len(s)
    a = Mid(s, i, 1)
    x = Asc(a)
    Select Case x
        Case 48 To 57 ' 0..9
            s2 = s2 + a
        Case 65 To 90 ' A..Z
            s2 = s2 + a
        Case 97 To 122 ' a..z
            s2 = s2 + a
        Case Else
    End Select
Next i
CheckAlphaNum = s2
End Function

Public Function Get_LongDate() As String
' A formatting error is swallowed, and the function then returns Nothing.
On Error Resume Next
Get_LongDate = Support.Format(Today, "Long Date", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
On Error GoTo 0
End Function

Public Function valB(ByVal v As String) As Byte
' These val functions rely on VB's implicit string-to-number conversion. On any conversion error
' the handler resumes after the assignment, so the result is 0. Empty input, and "&H" for the byte
' forms, give 0 silently. Other bad input shows a message only in debug mode.
On Error GoTo ex
valB = v
Exit Function
ex:
If v = "" Or v = "&H" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valB(#)", v), vbExclamation)
Resume Next
End Function

Public Function valInt16(ByVal v As String) As Int16
On Error GoTo ex
valInt16 = v
Exit Function
ex:
If v = "" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valInt16(#)", v), vbExclamation)
Resume Next
End Function

Public Function valI(ByVal v As String) As Int32
On Error GoTo ex
valI = v
Exit Function
ex:
If v = "" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valI(#)", v), vbExclamation)
Resume Next
End Function

Public Function valInt64(ByVal v As String) As Int64
On Error GoTo ex
valInt64 = v
Exit Function
ex:
If v = "" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valInt64(#)", v), vbExclamation)
Resume Next
End Function

Public Function valHexStrB(ByVal v As String) As Byte
On Error GoTo ex
' The "&H" prefix makes the text parse as hex: "1F" gives 31, while "100" is 256, overflows a Byte
' and returns 0.
valHexStrB = "&H" & v
Exit Function
ex:
If v = "" Or v = "&H" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrB(#)", v), vbExclamation)
Resume Next
End Function

Public Function valHexStrI(ByVal v As String) As Int32
Dim s2 As String, l2 As Int64
On Error GoTo ex
s2 = "&H" & v
' The value is converted into Int64 first. Anything above &H7FFFFFFF is converted again with Val
' so that it can fit the Int32 result.
l2 = s2
If l2 > &H7FFFFFFF Then l2 = Val(s2)
L0:
' The final assignment runs under Resume Next, so a value that still does not fit Int32 leaves the
' result at 0.
On Error Resume Next
valHexStrI = l2
Exit Function
ex:
' Every error path goes to L0. The function then returns whatever l2 holds, which is 0 if the
' first conversion failed.
If v = "" Or v = "&H" Then Resume L0
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrI(#)", v), vbExclamation)
Resume L0
End Function

Public Function AddHk(ByVal s As String) As String
Dim x As String
' An empty string becomes the empty SQL literal ''. Otherwise a quote is added only at an end that
' lacks one: "abc" and "'abc" both become "'abc'".
If s = "" Then AddHk = "''" : Exit Function

If Left(s, 1) <> "'" Then x = "'" & s Else x = s
If Right(s, 1) <> "'" Then x = x & "'"
AddHk = x
End Function

Public Function EncloseOrNull(ByVal s1 As String) As String
Dim s2 As String
s2 = CheckSql(s1)
' An empty CheckSql result becomes an unquoted SQL null. Any other text is quoted with AddHk.
If s2 = "" Then EncloseOrNull = "null" Else EncloseOrNull = AddHk(s2)
End Function

Public Function DateTimeDbToGr(ByVal d As String) As String
' Anything shorter than a full YYYY-MM-DD hh:mm:ss value of 19 characters is returned as is. This
' form keeps hh:mm, while DateTimeDbToGrSS below keeps hh:mm:ss.
If Len(d) < 19 Then DateTimeDbToGr = d : Exit Function
'                   2007-12-31 23:59
' 31.12.2007 23:59  0123456789012345
DateTimeDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
End Function

Public Function DateTimeDbToGrSS(ByVal d As String) As String
If Len(d) < 19 Then DateTimeDbToGrSS = d : Exit Function
'                   2007-12-31 23:59
' 31.12.2007 23:59  0123456789012345
DateTimeDbToGrSS = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
End Function

Sub xSetFocus(ByVal ctrl As Control)
' Any error raised by Focus is ignored.
On Error GoTo ex
ctrl.Focus()
Exit Sub
ex:
Resume Next
End Sub

Public Sub SetSelText(ByVal t As TextBox)
Dim l As Int32
l = Len(t.Text)
' Selects all of the text unless the selection already has the full length. An empty box with no
' selection exits at once.
If l = t.SelectionLength Then Exit Sub
t.SelectionStart = 0
t.SelectionLength = l
End Sub

Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
' For example, Format2("Error 5", "text") gives "Error 5 (text)". An empty s2 returns s1 alone.
If s2 = "" Then Format2 = s1 Else Format2 = s1 + " (" + s2 + ")"
End Function

''' <summary>
''' A file counts as existing if it can be opened for shared reading. It is closed again
''' immediately. A blank name returns False without any message.
''' </summary>
Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, ByRef IsLocked As Boolean) As Boolean
Dim ff As Int32, msg As String, errMsg As String
IsLocked = False
If Trim(filename) = "" Then Exit Function
ff = FreeFile()
On Error GoTo ex
FileOpen(ff, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
FileClose(ff)
Return True
ex:
' Error 53 (file not found) gives False. Error 70 (access denied) counts as an existing but locked
' file. Other errors give False, and a message appears only when DisplayErrMsg is set.
Select Case Err.Number
    Case 53
        If DisplayErrMsg Then
            MsgBox1(using1S(lg(77), filename), MsgBoxStyle.Exclamation)
        End If
    Case 70
        IsLocked = True
        FileExists = True
    Case Else
        If DisplayErrMsg Then
            msg = Format2(Err.Number, Err.Description)
            MsgBox1(using2S(lg(78), msg, filename), MsgBoxStyle.Exclamation)
        End If
End Select
' Resume clears the error state before leaving with whatever FileExists holds.
Resume L1
L1:
End Function

''' <summary>
''' Returns the text before the last backslash, without that backslash: "x\y\z.ini" gives "x\y".
''' With no backslash, or only one at the first position, it returns "".
''' </summary>
Public Function Extract_Pathname(ByVal f As String) As String
Dim i As Int32
For i = Len(f) To 1 Step -1
    If Mid(f, i, 1) = "\" Then
        If i > 1 Then
            Extract_Pathname = Mid(f, 1, i - 1)
            Exit Function
        Else
            Extract_Pathname = ""
            Exit Function
        End If
    End If
Next i
Extract_Pathname = ""
End Function

Public Sub pause(ByVal msec As Int32)
' Timer*100 counts hundredths of a second since midnight. The loop waits msec\10 of them while
' processing messages. The t >= pStart test ends the wait if the counter wraps at midnight.
Dim pStart As Int32 = DateAndTime.Timer * 100, t As Int32 = pStart
PauseTimer(msec, 1)
Do While t >= pStart And t - pStart <= msec \ 10
    Application.DoEvents()
    t = DateAndTime.Timer * 100
Loop
End Sub

Private Function PauseTimer(ByVal msec As Int32, ByVal mode As Int32) As Boolean
' These Static values are shared by every caller. pause keeps its own start, so a pause started
' from an event that runs during DoEvents does not end the outer wait.
Static ab As Int32, ac As Int32
Dim ad As Int32
Select Case mode
    Case 1
        ab = DateAndTime.Timer * 100
        ac = msec \ 10
    Case 2
        ad = DateAndTime.Timer * 100
        ' A clock that has gone backwards also counts as expired. Setting the limit to 0 keeps
        ' later checks true until mode 1 arms the timer again.
        If ab > ad Or ad - ab > ac Then
            ac = 0
            Return True
        End If
End Select
End Function

Public Function hex0(ByVal X As Int32, ByVal stellen As Int32) As String
' Pads with zeros to a fixed width: hex0(255, 4) gives "00FF". Extra leading digits are cut off,
' so hex0(&H12345, 4) gives "2345".
hex0 = Right(StringS("0", stellen) + Hex(X), stellen)
End Function

Function xTimer1(ByVal msec As Int32, ByVal mode As Int32) As Boolean
' Mode 1 arms a deadline of msec in hundredths of a second, and mode 2 polls it. The Static values
' make one deadline shared by all callers. Start_els5db and Stop_els5db re-arm it, so arming it
' again replaces the earlier wait.
Static ax As Int32, ay As Int32
Dim az As Int32
Select Case mode
    Case 1
        ax = DateAndTime.Timer * 100
        ay = msec \ 10
    Case 2
        az = DateAndTime.Timer * 100
        If ax > az Or az - ax > ay Then
            ay = 0
            xTimer1 = True
        End If
End Select
End Function

Function xTimer2(ByVal msec As Int32, ByVal mode As Int32) As Boolean
' Works the same way as xTimer1 but keeps its own Static deadline, so the two can run at the same
' time.
Static ax As Int32, ay As Int32
Dim az As Int32
Select Case mode
    Case 1
        ax = DateAndTime.Timer * 100
        ay = msec \ 10
    Case 2
        az = DateAndTime.Timer * 100
        If ax > az Or az - ax > ay Then
            ay = 0
            xTimer2 = True
        End If
End Select
End Function

'---------------------------------------------------------------------------------------
Private Function SelectFbServerName(ByVal FbDbName As String) As String
' Returns the host part of a database name in the form host:drive:\path. For "srv:C:\db\x.fdb", p
' is 4 and pp is 6, which gives "srv". A plain "C:\db" has p equal to pp, and a name without ":\"
' has pp 0, so both return "".
Dim p As Int32, pp As Int32, s1 As String
If USE_FBSQL Then
    p = InStr(1, FbDbName, ":", 1)
    pp = InStr(1, FbDbName, ":\", 1)
    If p < pp Then
        If p > 1 Then
            s1 = Mid(FbDbName, 1, p - 1)
            SelectFbServerName = s1
            Exit Function
        End If
    End If
End If
SelectFbServerName = ""
End Function

'---------------------------------------------------------------------------------------
Public Function Start_els5db() As Boolean
Dim exe As String, args As String, ncreate As Int32, ncheck As Int32
Dim winList() As String, wbin32 As String, wsrv As String, wsrvService As String
Dim xdbclient As Boolean, xdbeng50 As Boolean, xdbsrv50 As Boolean, xrtdsk50 As Boolean, x As Boolean, s As String, ss As String, nver As Int32
Dim found As Boolean, svcbsy As Boolean, msg As String, hWnd As Int32
Dim IsService As Boolean, ServiceStartMode As Int32

' Every engine global is reset, so each call decides the mode again from the INI file alone.
Do_DbStop = False
SQLSERVER = False
SQLCLIENT = False
USE_MSSQL = False
USE_FBSQL = False
FB_DBNAME = ""
SybaseWin32Dir = ""
SQLANY1X = False
' The server name comes from the Settings section. The start command then comes from the section
' named after that server, and a missing entry in either place ends the function with False.
DB_SERV = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
If DB_SERV = "" Then
    msg = using1S(lg(79), ELS5_IniFile) + vbCrLf
    msg = msg + using2S(lg(80), "SQLservername", "Settings")
    MsgBox1(msg, vbExclamation)
    Exit Function
End If
exe = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
If exe = "" Then
    msg = using1S(lg(79), ELS5_IniFile) + vbCrLf
    msg = msg + using2S(lg(80), "SQLstart", DB_SERV)
    MsgBox1(msg, vbExclamation)
    Exit Function
End If

Dim dbn As String
dbn = "els5"
DB_START = DB_SERV + ":" + dbn
' A "$(ODBC)" marker in the command is removed. The first five characters of the server name then
' decide between MSSQL and FBSQL.
USE_ODBC = (InStr(1, exe, "$(ODBC)", 1) > 0)
If USE_ODBC Then
    msg = Replace(exe, "$(ODBC)", "", 1, 1, CompareMethod.Text)
    exe = Trim(msg)
    USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
    USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
    If USE_MSSQL Or USE_FBSQL Then
        ' "$(SERVER)" at the very start of the command means server mode, and anything else means
        ' client mode.
        SQLSERVER = InStr(1, exe, "$(SERVER)", 1) = 1
        If SQLSERVER Then SQLSERVER = True Else SQLCLIENT = True
        If USE_FBSQL Then
            ' The text after "$(DBNAME)", which is 9 characters long, becomes FB_DBNAME. A host
            ' other than LocalHost in that name switches to client mode.
            nver = InStr(1, exe, "$(DBNAME)", 1)
            If nver > 0 Then
                msg = Trim(Mid(exe, nver + 9))
                FB_DBNAME = msg
                If SQLSERVER Then
                    msg = SelectFbServerName(FB_DBNAME)
                    If msg <> "" Then
                        If StrUnEqual(msg, "LocalHost") Then
                            SQLSERVER = False
                            SQLCLIENT = True
                        End If
                    End If
                End If
            End If
        End If
        ' MSSQL and FBSQL setups return here without starting any process.
        Return True
    End If
    ' Other ODBC setups only look for the engine's tool directory. A "$(CLIENT)" marker then also
    ' returns without starting anything.
    Check_SqlAny1xWin32Dir(0)
    If SybaseWin32Dir = "" Then Check_Sybase89Win32Dir(0)
    SQLCLIENT = InStr(1, exe, "$(CLIENT)", 1) > 0
    If SQLCLIENT Then Return True
End If

winList = Split(exe, " ", , 1)
If UBound(winList) = -1 Then Return True
' The first word of the command is the executable name used to detect the engine type and version.
wsrv = LCase(winList(0))

' Replaces the $(SQLservername) placeholder with the configured server name.
msg = Replace(exe, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
If msg <> "" Then exe = msg
' Client mode applies when the command mentions dbclient or the INI sets SQLclient=1.
SQLCLIENT = InStr(1, LCase(exe), "dbclient", 1) > 0
If Not SQLCLIENT Then
    SQLCLIENT = SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1"
    If Not SQLCLIENT Then
        xdbsrv50 = InStr(1, wsrv, "dbsrv50", 1) > 0
        xdbeng50 = InStr(1, wsrv, "dbeng50", 1) > 0
        xrtdsk50 = InStr(1, wsrv, "rtdsk50", 1) > 0
        If Not xdbsrv50 And Not xdbeng50 And Not xrtdsk50 Then
            ' Scans version numbers from 18 down to 8 for dbengN or dbsrvN in the executable name.
            ' A name such as dbsrv12 stops the scan at 12 with found True, which means server
            ' mode, and looks for the tools of that version. If nothing matches, x and found keep
            ' the False values of the last pass.
            For nver = 18 To 8 Step -1
                wbin32 = using1I("dbeng#", nver)
                wsrvService = using1I("dbsrv#", nver)
                x = (InStr(1, wsrv, wbin32, 1) > 0)
                found = (InStr(1, wsrv, wsrvService, 1) > 0)
                If x Or found Then
                    If nver < 10 Then
                        Check_Sybase89Win32Dir(nver)
                    Else
                        Check_SqlAny1xWin32Dir(nver)
                    End If
                    Exit For
                End If
            Next nver
        End If
        ' Server mode applies to the dbsrv50 executable, a matching dbsrvN name, or SQLserver=1 in
        ' the INI.
        SQLSERVER = xdbsrv50 Or found
        If SQLSERVER = False Then
            SQLSERVER = SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1"
        End If
    End If
End If
'--------------------------------------------------------------------------------------------
If FindWindowByEnum(DB_SERV, hWnd, True) = False Then
    If SQLSERVER Then
        ' In server mode a service found by DB_SERVICE counts as success, and no process is
        ' started.
        DB_SERVICE.Check_ASANYservice(ServiceStartMode)
        If DB_SERVICE.ASANYServiceFound Then Return True
    End If
    If exe <> "" Then
        On Error GoTo ex1
        ' Starts the engine minimized without focus. If the start fails, ex1 shows the command and
        ' the error, and the function returns False.
        ncreate = Shell(exe, AppWinStyle.MinimizedNoFocus, False)
        On Error GoTo 0
        'warten auf Fenster
        xTimer1(20000, 1)
        Do
            DoWait(200)
            System.Windows.Forms.Application.DoEvents()
            If FindWindowByEnum(DB_SERV, hWnd, True) Then
                pause(100)
                GoTo dbfound
            End If
            ' ncheck follows the engine's own window: 0 means not yet seen, 1 means seen and 2
            ' means it has disappeared again. While the window is shown, the code also looks for
            ' an error window with "Startup error", "Error" or "Fehler" in its caption.
            If ncheck <> 2 Then
                s = ""
                If SQLCLIENT Then
                    s = "Client"
                ElseIf x Or found Then
                    If SQLANY1X Then
                        s = "SQL Anywhere"
                    Else
                        s = "Sybase Adaptive Server Anywhere"
                    End If
                ElseIf SQLSERVER = False Then
                    s = "Sybase SQL Anywhere"
                End If
                If s <> "" Then
                    If FindWindowByEnum(s, hWnd, True) Then
                        ncheck = 1
                        If svcbsy = False Then
                            If SQLCLIENT Then
                                ss = "Startup error"
                                svcbsy = FindWindowByEnum(ss, hWnd, True)
                            Else
                                ss = "Error"
                                svcbsy = FindWindowByEnum(ss, hWnd, True)
                                If svcbsy = False Then
                                    ss = "Fehler"
                                    svcbsy = FindWindowByEnum(ss, hWnd, True)
                                End If
                            End If
                        End If
                    ElseIf ncheck = 1 Then
                        ncheck = 2
                        ' When the window disappears, a grace period of 1 second after an error
                        ' window, or 5 seconds otherwise, is armed in place of the 20-second
                        ' limit.
                        If svcbsy Then xTimer1(1000, 1) Else xTimer1(5000, 1)
                    End If
                End If
            End If
        Loop Until ncheck <> 1 AndAlso xTimer1(0, 2)
        ' On timeout the message is written to the debug file and shown, and the function returns
        ' False.
        MsgBoxDbg(using1S(lg(81), DB_SERV), vbCritical, "")
        GoTo dberror
dbfound:
        If SQLSERVER Then
            ' A started server gets extra time, 10 seconds for dbsrv50 and 5 seconds otherwise.
            ' Any other started engine is marked for Stop_els5db.
            If xdbsrv50 Then pause(10000) Else pause(5000)
        Else
            Do_DbStop = True
        End If
    End If
Else
    If exe <> "" Then
        ' If the engine was already running, it is stopped at exit only in client mode or when the
        ' command names rtdsk50.
        Do_DbStop = SQLCLIENT
        If Not Do_DbStop Then
            Do_DbStop = (InStr(1, LCase(exe), "rtdsk50", 1) > 0)
        End If
    End If
End If

Start_els5db = True
Exit Function
'--------------------------------------------------
dberror:
Start_els5db = False
Exit Function
ex1:
MsgBox1(exe & vbCrLf & vbCrLf + lg(82) + ": " & Err.Number & vbCrLf & Err.Description, vbExclamation)
Resume dberror
End Function


Public Sub Stop_els5db()
Dim hWnd As Int32
' Acts only on an engine that Start_els5db marked. It runs dbstop from SybaseWin32Dir with the
' server name, then polls every 100 ms for up to about 1 second until the window is gone. Any
' error simply ends the routine.
If Do_DbStop = False Then Exit Sub
On Error GoTo ex
'warten auf Fenster
pause(100)
If FindWindowByEnum(DB_SERV, hWnd, True) = False Then Exit Sub
Call Shell(SybaseWin32Dir + "dbstop.exe -x " + DB_SERV, AppWinStyle.MinimizedNoFocus, False)
xTimer1(1000, 1)
Do
    pause(100)
    If FindWindowByEnum(DB_SERV, hWnd, True) = False Then Exit Sub
Loop Until xTimer1(0, 2)
done:
Exit Sub
ex:
Resume done
End Sub

Private Function MandantSelectX(ByVal MandantNr As Int32, ByVal xtable As String) As String
Dim sel As String, msg As String, prefix As String, s As String
' Without HAENDLER_VERSION, and for any table not listed below, the filter is simply the
' MandantSel2 text built by Check_User.
If HAENDLER_VERSION = False Then
    MandantSelectX = mandant.MandantSel2
    Exit Function
End If
sel = "MandantNr=" & MandantNr
' With FBSQL the schema prefix is added to the table name so that the Case labels match. The
' prefix is removed from the finished filter at the end.
If USE_FBSQL Then
    prefix = "quadalin."
    If InStr(1, xtable, prefix, 1) <> 1 Then
        s = xtable
        xtable = prefix & s
    End If
Else
    prefix = ""
End If
Select Case xtable
    ' Each case builds a subquery that finds the rows assigned to the client. For Stamms, rows
    ' with TransponderTyp F2 are also excluded.
    Case "quadalin.Stamms", "quadalin.VStamms"
        msg = "StammNr in (select StammNr from quadalin.VMandantenStamm where " & sel & ")"
        msg = msg + using1S(" and not (TransponderTyp='#')", "F2")
    Case "quadalin.Devices", "quadalin.Devices dx", "quadalin.VDevices", "quadalin.VDevice_Zuordnung", "quadalin.VDevice_Rechte"
        msg = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & sel & ")"
    Case "quadalin.VEreignisse", "quadalin.VEreignis_Info_Devices"
        msg = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & sel & ")"
    Case "quadalin.Ereignis_Infos"
        s = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & sel & ")"
        msg = "EreignisInfoNr in (select EreignisInfoNr from quadalin.VEreignis_Info_Devices where " & s & ")"
    ' For this view both halves of the final or change. One half tests the device's client and the
    ' other tests the person's client.
    Case "quadalin.VDevice_TempRechte"
        s = sel
        msg = "DeviceMandantNr=" & MandantNr
        msg = msg & " or DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where " & s & ")"
        sel = "StammMandantNr=" & MandantNr
        sel = sel + " or StammNr in (select StammNr from quadalin.VMandantenStamm where " & s & ")"
    Case Else
        MandantSelectX = mandant.MandantSel2
        Exit Function
End Select
' Example for client 3 and quadalin.Devices: "(MandantNr=3 or DeviceNr in (select DeviceNr from
' quadalin.VMandantenDevice where MandantNr=3))".
s = "(" & sel & " or " & msg & ")"
If USE_FBSQL Then
    If InStr(1, s, prefix, 1) > 0 Then
        msg = s
        s = Replace(msg, prefix, "", 1, -1, 1)
    End If
End If
MandantSelectX = s
End Function

Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByVal xorder As String, ByVal maxcol As Int32, _
    ByVal maxrec As Int32, ByRef dest(,) As String, ByVal IgnoreRet As Int32, _
    ByRef recfound As Int32, ByRef moredata As Boolean) As Boolean
Dim cmd As String
' The fixed statement and cursor names S1 and C1 allow only one read at a time. bsy blocks a
' second call, for example one made from an event during DoEvents. Every exit after it is set
' clears it again.
Static bsy As Boolean
recfound = 0
moredata = False
If bsy Then MsgBox1("<Can't execute read(X)>" & vbCrLf + "<last reading from database still in progress>", vbExclamation) : Exit Function
bsy = True
If USE_MSSQL Or USE_FBSQL Then
    ' For MSSQL and FBSQL the field, where and table texts first pass through Check_SQLSyntax.
    xfield = Check_SQLSyntax(xfield)
    xwhere = Check_SQLSyntax(xwhere)
    If USE_FBSQL Then
        xtable = Check_SQLSyntax(xtable)
    End If
End If

' xwhere and xorder are appended as they are, so they must contain their own WHERE and ORDER BY
' keywords. Check_User, for instance, passes "where user_name='…'".
cmd = "prepare S1 from select " & xfield
If xtable <> "" Then cmd = cmd & " from " & xtable
If xwhere <> "" Then cmd = cmd & " " & xwhere
If CheckMandant Then
    If mandant.MandantSel Then
        ' The client filter is joined with WHERE or AND, depending on whether the caller gave a
        ' where clause.
        If xwhere = "" Then cmd = cmd + " where " Else cmd = cmd + " and "
        cmd = cmd + MandantSelectX(mandant.MandantNr, xtable)
    End If
    CheckMandant = False
End If
If xorder <> "" Then cmd = cmd & " " & xorder

Dim ret As Int32, ret2 As Int32, msg As String, tabelle As String, komt As Boolean

If SendWsqlExec(cmd, ret, 1, komt, "") = False Then bsy = False : Exit Function
If SendWsqlExec("DECLARE C1 CURSOR FOR S1", ret, 0, komt, "") = False Then bsy = False : Exit Function
' In this mode OPEN reports through komt. When komt comes back True, the statement is dropped and
' the call succeeds with zero rows.
If IgnoreRet = IGNORE_TABLE_NOT_FOUND Then
    If SendWsqlExec("OPEN C1", ret, IgnoreRet, komt, "") = False Then bsy = False : Exit Function
    If komt = True Then SendWsqlExec("DROP STATEMENT S1", ret, 0, komt, "") : ReadXRowsXFields = True : bsy = False : Exit Function
Else
    If SendWsqlExec("OPEN C1", ret, 0, komt, cmd) = False Then bsy = False : Exit Function
End If

Dim ff As Int32, colcnt As Int32, i As Int32, reccnt As Int32, d() As String

' Both d and dest are used from index 1. dest must allow at least maxrec rows and maxcol columns.
ReDim d(maxcol)
reccnt = 0
' A failed fetch ends the rows. One row beyond maxrec is fetched only to set moredata and is not
' stored. With maxrec 1, a second successful fetch makes reccnt 2, which is set back to 1 with
' moredata True.
Do
    reccnt = reccnt + 1
 
    If FetchSqlDb(256, maxcol, d, 1, IgnoreRet, komt) = False Then reccnt = reccnt - 1 : Exit Do
    If reccnt > maxrec Then reccnt = reccnt - 1 : moredata = True : Exit Do
    For i = 1 To maxcol
        dest(reccnt, i) = d(i)
    Next i
Loop

' Closing C1 and dropping S1 frees both names for the next call.
SendWsqlExec("CLOSE C1", ret, 0, komt, "")
SendWsqlExec("DROP STATEMENT S1", ret, 0, komt, "")
recfound = reccnt
ReadXRowsXFields = True
bsy = False
End Function

Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
End Function

Public Function SelectNow(ByRef DbError As Boolean) As String
Dim s As String
If USE_MSSQL Then
    s = Get_Field("", "current_timestamp", "", DbError)
ElseIf USE_FBSQL Then
    s = Get_Field("rdb$database", "current_timestamp", "", DbError)
Else
    s = Get_Field("", "now(*)", "", DbError)
End If
' The engine-specific expression for the current time is cut to 19 characters (YYYY-MM-DD
' hh:mm:ss), the form that DateTimeDbToGr expects.
If DbError Then SelectNow = "" Else SelectNow = Left(s, 19)
End Function

Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Int32, _
        ByRef Get_CountError As Boolean) As Int32
Dim dx(,) As String, x As String, xorder As String, cval As Int32
Get_CountError = False
x = "count(*)"
xorder = ""
Dim reccnt As Int32, colcnt As Int32 = 1, recfound As Int32, moredata As Boolean
reccnt = 1
ReDim dx(reccnt, colcnt)
' The count is read as a single cell, with IgnoreRet 100 passed through.
If ReadXRowsXFields(xtable, x, xwhere, xorder, colcnt, reccnt, dx, 100, recfound, moredata) = False Then
    dx = Nothing
    Get_CountError = True
    Get_Count = DefaultValue
Else
    cval = valI(dx(1, 1))
    dx = Nothing
    ' A count of 0 also returns DefaultValue. With DefaultValue -1, an empty table gives -1, not
    ' 0.
    If cval = 0 Then Get_Count = DefaultValue Else Get_Count = cval
End If
End Function

Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByRef Get_ResultError As Boolean) As Int32
Dim dx(,) As String, xorder As String
Dim reccnt As Int32, colcnt As Int32 = 1, recfound As Int32, moredata As Boolean
Get_ResultError = False
xorder = ""
reccnt = 1
ReDim dx(reccnt, colcnt)
If ReadXRowsXFields(xtable, xfield, xwhere, xorder, colcnt, reccnt, dx, 100, recfound, moredata) = False Then
    dx = Nothing
    Get_ResultError = True
Else
    ' Returns the first cell as Int32. On a read error it returns 0 with the error flag set.
    Get_Result = valI(dx(1, 1))
    dx = Nothing
End If
End Function

Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
        ByRef Get_FieldError As Boolean) As String
Dim d(,) As String, xorder As String
Get_FieldError = False
If USE_FBSQL Then
    ' FBSQL needs a FROM clause, so a call without a table reads from rdb$database.
    If xtable = "" Then xtable = "rdb$database"
End If
xorder = ""
Dim reccnt As Int32 = 1, colcnt As Int32 = 1, recfound As Int32, moredata As Boolean
ReDim d(reccnt, colcnt)
If ReadXRowsXFields(xtable, xfield, xwhere, xorder, colcnt, reccnt, d, 100, recfound, moredata) = False Then
    d = Nothing
    Get_FieldError = True
    Get_Field = ""
Else
    ' Returns the first column of the first row. If no row matched, the cell stays unfilled.
    Get_Field = d(1, 1)
    d = Nothing
End If
End Function

Public Sub AddBS(ByRef f As String)
If f = "" Then Exit Sub
' An empty path stays empty, so it never becomes a bare backslash.
If Right(f, 1) <> "\" Then f = f + "\"
End Sub

Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, _
    ByVal DefaultString As String) As String
Dim ild As Int32, x1 As String, x2 As String
Dim x As String, sect As String, key As String, dflt As String

sect = section + vbNullChar
key = SearchString + vbNullChar

dflt = DefaultString + vbNullChar

Dim Size As Int32
Size = 256
' A 256-character buffer receives the value. The API's return value is the number of characters
' copied, which trims the padding, and longer values are cut.
x1 = StringC(vbNullChar, Size)
x2 = Inifile + vbNullChar
ild = GetPrivateProfileString(sect, key, dflt, x1, Size, x2)
SearchIniString = Mid(x1, 1, ild)
End Function

Public Sub Check_Sybase89Win32Dir(ByVal nr As Int32)
Dim j As Int32, nj As Int32, i1 As Int32, i2 As Int32, fx As String, s As String, x As Boolean
SybaseWin32Dir = ""
' With nr 0 it tries versions 8 and 9. A directory counts only if dbbackup.exe and dbstop.exe both
' exist in it, and SybaseWin32Dir stays "" if none qualifies.
If nr = 0 Then i1 = 8 : i2 = 9 Else i1 = nr : i2 = nr
For j = i1 To i2
    s = Environ(using1I("ASANY#", j))
    If s <> "" Then
        fx = s & "\win32\"
        If FileExists(fx & "dbbackup.exe", False, x) Then
            If FileExists(fx & "dbstop.exe", False, x) Then
                SybaseWin32Dir = fx
                Exit Sub
            End If
        End If
    End If
Next j
End Sub

Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Int32)
Dim j As Int32, nj As Int32, i1 As Int32, i2 As Int32, fx As String, s As String, x As Boolean
SybaseWin32Dir = ""
' With nr 0 it tries versions 18 down to 10 and stops at the first directory that has both tools,
' which also sets SQLANY1X.
If nr = 0 Then i1 = 18 : i2 = 10 Else i1 = nr : i2 = nr
For j = i1 To i2 Step -1
    s = Environ(using1I("SQLANY#", j))
    If s Is Nothing Then s = ""
    If s = "" Then
        ' The INI entry and the sqlany12 folder under AppDir are used only when the function is
        ' called with 12 exactly. A scan with nr 0 does not use them.
        If nr = 12 Then
            s = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
            If s = "" Then s = AppDir + "sqlany12"
        End If
    End If
    If s <> "" Then
        ' Version 10 keeps its tools under win32, and the later versions use Bin32.
        If j = 10 Then
            fx = s & "\win32\"
        Else
            fx = s & "\Bin32\"
        End If
        If FileExists(fx & "dbbackup.exe", False, x) Then
            If FileExists(fx & "dbstop.exe", False, x) Then
                SybaseWin32Dir = fx
                SQLANY1X = True
                Exit Sub
            End If
        End If
    End If
Next j
End Sub

Public Function MainInit() As Boolean
Dim s As String, x As String, F As Boolean, lgz As String, i As Int32, msg As String, ms As String
Dim nc As Int32, ns As Int16, nx As String, na As Int32, hWnd As Int32
Dim LGCODE As New FixedLengthString(2)
' The DIR and USER values keep their case: a folder name is case-sensitive off Windows.
x = Command()
' The TESTDEBUG_V5 argument turns on debug mode. It registers the atom checked below, supplies
' fixed parameters and works from three folders above the executable.
If UCase(x) = "TESTDEBUG_V5" Then
    DO_DEBUGMODE = True
    nx = "RPHWD59255" & vbNullChar
    GlobalAddAtom(nx)
    x = "DIR=D:\VB-NET2\els5\;USER=DOM;MNDT=1"
    ChDir(My.Application.Info.DirectoryPath)
    ChDir("..\..\..")
    AppDir = CurDir()
Else
    AppDir = My.Application.Info.DirectoryPath
End If
AppTitle = "TempRechte"
' ChDrive applies only to a path with a drive letter, not to a network path.
If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir) ' a path with a drive letter
ChDir(AppDir)
AddBS(AppDir)
ELS5_IniFile = AppDir + "els5.ini"
bediener = "quadalin"
MNDT_TO_CHK = 0
' als Parameter:
' DIR=D:\VBASIC\els5\     ..... path for els5.ini
' USER=DOM                ..... user name
' MNDT=nn                 ..... mandant number
Dim par() As String
' Parameters are separated by ";" and recognised by a case-insensitive prefix. els5.ini is
' appended straight to the DIR value, so that value must end with a backslash.
par = Split(x, ";", , CompareMethod.Text)
For i = 0 To UBound(par)
    If InStr(1, par(i), "DIR=", CompareMethod.Text) = 1 Then
        ELS5_IniFile = Mid(par(i), 5) + "els5.ini"
    End If
    If InStr(1, par(i), "USER=", CompareMethod.Text) = 1 Then
        bediener = Mid(par(i), 6)
    End If
    If InStr(1, par(i), "MNDT=", CompareMethod.Text) = 1 Then
        MNDT_TO_CHK = valI(Mid(par(i), 6))
    End If
Next i

' FixedLengthString(2) holds exactly two characters. The "@@" default and any unknown code fall
' back to GR, which is language page 1.
LGCODE.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
Select Case LGCODE.Value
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
        LGCODE.Value = "GR"
        xLG_PG = 1
End Select

lgz = AppDir + "els5-temprechte.lg"
' lg is not loaded yet, so the message about a missing language file is chosen by the language
' code.
If FileExists(lgz, False, F) = False Then
    Select Case LGCODE.Value
        Case "GR"
            msg = using1S("Textfile: # nicht gefunden !", lgz)
            MsgBox(msg, vbCritical + vbApplicationModal, AppTitle)
        Case Else
            msg = using1S("Language file: # not found !", lgz)
            MsgBox(msg, vbCritical + vbApplicationModal, AppTitle)
    End Select
    MainInit = False
    Exit Function
End If
If LoadTextFile(lgz, LGCODE.Value, MAX_SZ) = False Then
    MainInit = False
    Exit Function
End If
If FileExists(ELS5_IniFile, True, F) = False Then
    MainInit = False
    Exit Function
End If
' lg(14) comes from the language file, so this check must follow LoadTextFile. If another running
' copy is found, its window is restored (9) or shown (5), brought to the front when ShowWindow
' returns nonzero, and this start is abandoned.
If FindWindowByEnum("ELS5 " + lg(14) + " - ", hWnd, False) Then
    If IsIconic(hWnd) Then
        na = ShowWindow(hWnd, 9)
    Else
        na = ShowWindow(hWnd, 5)
    End If
    If na Then Call SetForegroundWindow(hWnd)
    MainInit = False
    Exit Function
End If
AppTitle = "ELS5 " + lg(14)

nx = "RPHWD59255" & vbNullChar
ns = GlobalFindAtom(nx)
' The atom must already exist when MainInit runs, otherwise startup stops with lg(83). It is
' deleted once it has been found, so it serves a single start.
If ns = 0 Then
    MsgBox(using1S(lg(83), AppTitle), vbCritical + vbApplicationModal, AppTitle)
    MainInit = False
    Exit Function
End If

ns = GlobalDeleteAtom(ns)

' The table captions also come from the language file.
TBL_LESER = lg(84)
TBL_ZUTRITTSRECHT = lg(85)
TBL_TEMPRECHT = lg(86)
TBL_ONLINE_CMD = lg(87)
TBL_GRUPPENZUORDNUNG = lg(111)
PrinterDeviceName = Print_LV.Get_Printer_DeviceName()
If Start_els5db() = False Then
    MainInit = False
    Exit Function
End If
If USE_FBSQL Then
    ' With FBSQL the default user name is replaced before connecting.
    If StrEqual(bediener, "quadalin") Then bediener = "DOMELSDBA"
End If
If ConnectAsQuadalin() Then
    If Check_Online2() Then
        MainInit = True
        Exit Function
    End If
    ' If the connection works but the configuration check fails, the connection is closed.
    ' Stop_els5db then runs on every failure path, although it only acts when Do_DbStop is set.
    DisconnectQuadalin()
End If
Stop_els5db()
MainInit = False
End Function

Public Function WriteIniString(ByRef Inifile As String, ByRef section As String, _
    ByRef KeyString As String, ByRef WriteString As String) As Boolean
Dim s1 As String, s2 As String, s3 As String
s1 = section + vbNullChar
s2 = KeyString + vbNullChar
s3 = WriteString + vbNullChar

Dim x2 As String
x2 = Inifile + vbNullChar

' The strings are passed with explicit null terminators. The API result is returned as the success
' flag.
WriteIniString = WritePrivateProfileString(s1, s2, s3, x2)
End Function

Public Sub WriteDebugFile(ByVal xText As String)
Dim aText As String, f As Int32
aText = AppDir & "tmprecht.err"
Dim d As String, dx As String
d = DateString
' DateString is MM-dd-yyyy, so this rearranges it to DD.MM.YYYY for the header line.
dx = Mid(d, 4, 2) & "." & Mid(d, 1, 2) & "." & Mid(d, 7, 4)
Dim d2 As String, d2x As String
d2 = TimeString
d2x = Mid(d2, 1, 5)
' Every file error is ignored, so logging can never stop the caller.
On Error Resume Next
f = FreeFile()
FileOpen(f, aText, OpenMode.Append)
PrintLine(f, StringS("-", 15) & " " & dx & " " & d2x & " " & StringS("-", 15))
PrintLine(f, xText)
PrintLine(f, StringS("-", 48))
FileClose(f)
End Sub

Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
' Appends the text to tmprecht.err before showing it.
WriteDebugFile(xText)
If xCaption = "" Then
    MsgBoxDbg = MsgBox1(xText, xType)
Else
    MsgBoxDbg = MsgBox1(xText, xType, xCaption)
End If
End Function

Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
' Pending window messages are processed before the modal box opens.
Application.DoEvents()
If xCaption = "" Then
    MsgBox1 = MsgBox(xText, xType)
Else
    MsgBox1 = MsgBox(xText, xType, xCaption)
End If
End Function

Private Function Check_Online2() As Boolean
Dim xtable As String, xfield As String, xwhere As String, xorder As String
Dim s1 As String, ss As String, s2(,) As String, slen As Int32, moredata As Boolean
Dim mandanten As Int32, varErr As Boolean
Dim xname() As String, xtyp() As Int32, xlen() As Int32, i As Int32
Dim dev() As String, devid() As Int32, ndevices As Int64, ktyp As Int32, st As Int64, nst As Int64
Dim bdev As Int32, msg As String, lm As Int32
Dim reccnt As Int32, colcnt As Int32, recfound As Int32
xtable = "quadalin.VELS_Config"
xfield = "Optionen,Kunden_SerienNr,Max_Mandanten"
xwhere = ""
xorder = ""
reccnt = 1
colcnt = 3
ReDim s2(reccnt, colcnt)
' Reads one row of three columns: Optionen, Kunden_SerienNr and Max_Mandanten. A missing row is
' reported under the table name ELS_Config.
If ReadXRowsXFields(xtable, xfield, xwhere, xorder, colcnt, reccnt, s2, 0, recfound, moredata) = False Then
    s2 = Nothing
ElseIf recfound = 0 Then
    xtable = "ELS_Config"
    MsgBox1(using1S(lg(88), xtable), MsgBoxStyle.Critical)
    s2 = Nothing
Else
    OPTIONEN = valI(s2(1, 1))
    ' Without bit 2 in OPTIONEN the program refuses to run. The other bits set the feature flags.
    If (OPTIONEN And 2) = 0 Then
        msg = lg(89)
        ss = using1S(lg(90), AppTitle)
        s2 = Nothing
        MsgBox1(msg + vbCrLf + ss, vbExclamation)
        Exit Function
    End If
    PRO_TRSMODE_INTELLIGENT = (OPTIONEN And &H2000) = &H2000

    BUT_VERSION = (OPTIONEN And &H200) = &H200
    HAENDLER_VERSION = (OPTIONEN And &H80) = &H80
    USE_AREA_ZUO = (OPTIONEN And &H20) = &H20
    
    ' If a "-" appears after position 7, the text before it, minus its last four characters, is
    ' read as hex. For "12345678WXYZ-…", lm is 13 and Mid takes "12345678", which gives
    ' &H12345678.
    lm = InStr(1, s2(1, 2), "-", CompareMethod.Text)
    If lm > 7 Then
        ANLAGEN_NR = valHexStrI(Mid(s2(1, 2), 1, lm - 5))
    End If
    msg = Read_VarConfig("I3", varErr)
    ' If I3 holds a value, it replaces ANLAGEN_NR and the old number moves to ANLAGEN_NR_ALT. ALT
    ' is cleared when both are equal.
    If msg <> "" Then
        ANLAGEN_NR_ALT = ANLAGEN_NR
        ANLAGEN_NR = valI(hex0(valI(msg), 8))
        If ANLAGEN_NR = ANLAGEN_NR_ALT Then ANLAGEN_NR_ALT = 0
    End If
    MAX_MANDANT = valI(s2(1, 3))
    s2 = Nothing
    Check_Online2 = True
End If
End Function

Public Function Check_User(ByVal uid As String) As Boolean
Dim xtable As String, xfield As String, xwhere As String, xorder As String, s As String
Dim s2(,) As String, x As String, nv As Int32, ny As Int32, i As Int32, f As Boolean
Dim reccnt As Int32 = 1, colcnt As Int32 = 4, recfound As Int32, moredata As Boolean
ReDim s2(reccnt, colcnt)
xtable = "quadalin.VUsers"
xfield = "Beschreibung,Zugriffsrechte,MandantNr,MNDT_Beschreibung"
' Single quotes in the user name are doubled before it is put into the SQL literal.
xwhere = using1S("where user_name='#'", Replace(uid, "'", "''"))
xorder = ""
If ReadXRowsXFields(xtable, xfield, xwhere, xorder, colcnt, reccnt, s2, 100, recfound, moredata) = False Then
    s2 = Nothing
    Exit Function
End If
If recfound = 0 Then
    Beep()
    MsgBoxDbg(using2S(lg(91), xwhere, Remove_QuadaLin(xtable)), MsgBoxStyle.Critical)
    ' An unknown user fails, except for a DBA, who continues with client -1 and a placeholder
    ' description.
    If UserIsDBA = False Then
        s2 = Nothing
        Exit Function
    End If
    s2(1, 3) = "-1"
    s2(1, 4) = "<Unknown User>"
Else
    ' Each of the first 60 characters carries one right: the character code minus 64, so "@" gives
    ' 0, "E" gives 5 and "O" gives 15. Characters outside that range leave the earlier value in
    ' place.
    For i = 1 To 60
        nv = Asc(Mid(s2(1, 2), i, 1)) - 64
        Select Case nv
            Case 0 To 15
                ZUGRIFFSRECHT(i) = nv
        End Select
    Next i
End If
nv = valI(s2(1, 3))
' A user without an assigned client (0) takes the MNDT parameter if it is within MAX_MANDANT. The
' description is then loaded, and a read error fails the check.
If nv = 0 And MNDT_TO_CHK <> 0 Then
    If MNDT_TO_CHK <= MAX_MANDANT Then
        nv = MNDT_TO_CHK
        xtable = "quadalin.VMandanten"
        xfield = "Beschreibung"
        xwhere = using1I("where MandantNr=#", nv)
        s2(1, 4) = Get_Field(xtable, xfield, xwhere, f)
        If f Then s2 = Nothing : Exit Function
    End If
End If
StammTypUpdateAllOk = True
' The flag stays True only if rights 10 to 14 all have bit 4 set.
For i = 0 To 4
    If (ZUGRIFFSRECHT(10 + i) And 4) <> 4 Then StammTypUpdateAllOk = False : Exit For
Next i

mandant.MandantNr = nv
mandant.MandantDesc = s2(1, 4)
' A single-client installation is forced to client 1 with no filter. Otherwise the filter
' "(MandantNr=0 or MandantNr=n)" also admits the shared rows of client 0.
If MAX_MANDANT < 2 Then mandant.MandantNr = 1
If mandant.MandantNr < 1 Or MAX_MANDANT < 2 Then
    mandant.MandantSel = False
    mandant.MandantSel2 = ""
Else
    mandant.MandantSel = True
    mandant.MandantSel2 = using1I("(MandantNr=0 or MandantNr=#)", mandant.MandantNr)
End If
MANDANTEN_VERSION = (MAX_MANDANT > 1)
' The client is shown when several clients exist and the user has none fixed, for example -1 for
' an unknown DBA.
ShowMandant = (MANDANTEN_VERSION And mandant.MandantNr < 1)
Check_User = True
End Function

Public Function Get_ComputerName() As String
Dim xstring As String, ByteLen As Int32
xstring = StringC(vbNullChar, 256)
ByteLen = 256
Call GetComputerName(xstring, ByteLen)
' The buffer passes through Remove0 and is lowercased.
Get_ComputerName = LCase(Remove0(xstring))
End Function

Function MinInt16(ByVal a As Int16, ByVal b As Int16) As Int16
If a < b Then MinInt16 = a Else MinInt16 = b
End Function

Function MinI(ByVal a As Int32, ByVal b As Int32) As Int32
If a < b Then MinI = a Else MinI = b
End Function

Function fmStrL(ByVal s As String, ByVal w As Int32) As String
Dim ln As Int32
ln = Len(s)
' Pads on the right with spaces to width w, or shortens and marks the cut with dots. With w=6,
' "abcdefgh" becomes "abc...", and with w=2 it becomes "a.".
If ln = w Then fmStrL = s : Exit Function
If ln > w Then
    Select Case w
        Case 0
            fmStrL = ""
        Case 1
            fmStrL = Mid(s, 1, 1)
        Case 2
            fmStrL = Mid(s, 1, 1) + "."
        Case 3
            fmStrL = Mid(s, 1, 2) + "."
        Case 4
            fmStrL = Mid(s, 1, 2) + ".."
        Case Else
            fmStrL = Mid(s, 1, w - 3) + "..."
    End Select
    Exit Function
End If
fmStrL = Left(s + Space(w), w)
End Function
'---------------------------------------------------------------------------------------
Public Function CTwipsX(ByVal PixelsX As Int32) As Int32
' These four helpers convert between pixels and twips using the VB6 compatibility Support class.
' CenterForm uses them.
CTwipsX = Support.PixelsToTwipsX(PixelsX)
End Function

Public Function CTwipsY(ByVal PixelsY As Int32) As Int32
CTwipsY = Support.PixelsToTwipsY(PixelsY)
End Function

Public Function CPixelsX(ByVal TwipsX As Int32) As Int32
CPixelsX = Support.TwipsToPixelsX(TwipsX)
End Function

Public Function CPixelsY(ByVal TwipsY As Int32) As Int32
CPixelsY = Support.TwipsToPixelsY(TwipsY)
End Function
'---------------------------------------------------------------------------------------
' compatibilty VB6 -> VB.NET
Public Function StringC(ByVal c As Char, ByVal count As Int32) As String
Return StringS(c, count)
End Function

Public Function StringS(ByVal c As String, ByVal count As Int32) As String
' Only the first character of c is repeated.
Return New String(CChar(c), count)
End Function
'---------------------------------------------------------------------------------------
Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
StrUnEqual = LCase(Trim(s1)) <> LCase(Trim(s2))
End Function

Public Function Get_ApiErrMsg(ByVal ErrCode As Int32) As String
Dim Buffer As String, RetString As String, MsgLen As Int32
Buffer = Space(512)
' Gets the system text for the error code and strips its trailing CrLf. The result looks like
' "lg(82): 5 (text)".
MsgLen = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, _
    Buffer, Len(Buffer), 0)
RetString = Left(Buffer, MsgLen)
If Right(RetString, 2) = vbCrLf Then
    Buffer = Left(RetString, MsgLen - 2)
Else
    Buffer = RetString
End If
RetString = lg(82) + ": " + CStr(ErrCode)
Get_ApiErrMsg = Format2(RetString, Buffer)
End Function

Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Int32) As String
Dim l As Int32, s2 As String
l = Len(s)
If l = 0 Then StringMaxChars = "" : Exit Function
' Any non-empty text with MaxChars below 3 becomes "..".
If MaxChars < 3 Then StringMaxChars = ".." : Exit Function
If l > MaxChars Then
    ' Longer text keeps MaxChars-2 characters plus "..", so "abcdefg" with 5 gives "abc..".
    s2 = Mid(s, 1, MaxChars - 2)
    s2 = s2 + ".."
Else
    s2 = s
End If
StringMaxChars = s2
End Function

End Module
