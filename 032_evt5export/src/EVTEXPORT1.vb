' Holds the shared globals and helper routines of an event-export tool and drives its startup.
' MainInit reads the command line and the INI file, loads the language texts into lg, refuses a
' second instance, starts or finds the database engine through Start_els5db, and then connects and
' checks the configuration with Check_Online2. Database reads go through ReadXRowsXFields, which
' prepares a statement, opens a cursor, fetches into a 1-based string grid and cleans up again;
' Get_Field, the count helpers and the table readers are thin wrappers over it. FindWindowByEnum
' and its EnumWindows callback share WindowCaption and WindowHWnd. The xTimer1 statics must be
' armed with mode 1 before they are polled with mode 2, and messages pass through MsgBox1, which
' logs them and, in auto mode, answers without showing a dialog.
Option Strict Off
Option Explicit On

Module EVTEXPORT1
	
	'Globally defined variables
    
    Public Const MAX_SZ As Integer = 87
	
    ''' <summary>
    ''' Module name written into the headers of messages from Display_ErrMsg.
    ''' </summary>
    Private Const MODUL_NAME As String = "EVTEXPORT1"

    ''' <summary>
    ''' Language texts filled by LoadTextFile in MainInit, indexed 0 to MAX_SZ; the messages built
    ''' here read entries such as lg(56) to lg(69), so they only make sense after MainInit has
    ''' loaded the file.
    ''' </summary>
    Public lg(MAX_SZ) As String
	Public DB_SERV As String
    Public DB_START As String
    Public AppDir As String
    Public AppTitle As String
    Public bediener As String
    Public ELS5_IniFile As String
    Public SybaseWin32Dir As String
    Public KUNDEN_NAME As String
    Public EVT5_DB As String
    Public EVT5_DB0 As String
    Public DB_I8Version As Integer
    Public OPTIONEN As Integer
    Public MAX_MANDANT As Integer
    Public ANLAGEN_NR As Integer
    Public ANLAGEN_NR_ALT As Integer
    Public MaxEvtEvents As Integer
    ''' <summary>
    ''' Language number chosen in MainInit; Read_EventDesc also uses it as the column suffix for
    ''' event descriptions.
    ''' </summary>
    Public xLG_PG As Integer
    Public MaxListMonths As Integer
    ''' <summary>
    ''' Version of the installation found by Check_SqlAny1xWin32Dir, 0 when none; Start_els5db uses
    ''' 10 or more to pick the window title it waits for.
    ''' </summary>
    Public SQLANY1X As Integer
    Public UserIsDBA As Boolean
    Public SQLCLIENT As Boolean
    ''' <summary>
    ''' Set by Start_els5db when Stop_els5db should shut the engine down at exit.
    ''' </summary>
    Public Do_DbStop As Boolean
    Public DO_DEBUGMODE As Boolean
    ''' <summary>
    ''' Set by MODE=AUTO on the command line; MsgBox1 then logs instead of showing dialogs.
    ''' </summary>
    Public DO_AUTOMODE As Boolean
    Public LogStartInfoDone As Boolean
    ''' <summary>
    ''' Per event-number description and log number, filled by Read_EventDesc; an xLogNr of -1 marks
    ''' a number with no usable row.
    ''' </summary>
    Public xEventDesc(MAX_EREIGNISNR) As String
    Public xLogNr(MAX_EREIGNISNR) As Integer
    Public SQLANY1201_OEM As Boolean

    ''' <summary>
    ''' Search text and result handle shared between FindWindowByEnum and EnumWindowsProc, so only
    ''' one window search can run at a time.
    ''' </summary>
    Private WindowCaption As String
    Private WindowHWnd As Integer
    ''' <summary>
    ''' Number of production lines found by Read_Lines and used as the loop bound in Send_OnlineCmd,
    ''' where a single-line command sets it to 1.
    ''' </summary>
    Private xLineCount As Integer

    ''' <summary>
    ''' Builds a text made of the lg(59) label, the number and the system message in parentheses.
    ''' FormatMessage fills a 512-character buffer and returns the count of characters written,
    ''' which cuts away the padding. When the system has no text for the code, r is 0, the message
    ''' part is empty and Format2 leaves off the parentheses.
    ''' </summary>
    Public Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
        Dim tBuff As String
        Dim xText As String, r As Integer

        tBuff = Space(512)
        r = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, tBuff, Len(tBuff), 0)
        xText = Left(tBuff, r)
        ' System messages end with a line break; removing it keeps the parenthesised text on the
        ' same line as the number.
        If Right(xText, 2) = vbNewLine Then
            tBuff = Left(xText, r - 2)
        Else
            tBuff = xText
        End If
        xText = lg(59) & ": " & CStr(ErrCode)
        Get_ApiErrMsg = Format2(xText, tBuff)
    End Function

    ''' <summary>
    ''' Pumps pending window messages so long waits keep the forms responsive; both calls work on
    ''' the Windows Forms message queue.
    ''' </summary>
    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()

        ' simulation of VB6 doevents
        My.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Copies ddfSrc to ddfDst with FileCopy and returns True; any error shows a message through
    ''' Display_ErrMsg and the function returns its default False.
    ''' </summary>
    Public Function CopyFile(ddfSrc As String, ddfDst As String) As Boolean
        On Error GoTo err_

        FileCopy(ddfSrc, ddfDst)

        CopyFile = True
        Exit Function
err_:
        Display_ErrMsg(Err, MODUL_NAME, "CopyFile", ddfSrc & " -> " & ddfDst)
    End Function

    ''' <summary>
    ''' Renames ddfSrc to ddfDst or, when ddfDst already exists, to the first free name made by
    ''' inserting a counter before the extension: for an existing report.txt it tries report
    ''' (2).txt, then report (3).txt and so on. Errors show a message and return False.
    ''' </summary>
    Public Function RenameFile(ddfSrc As String, ddfDst As String) As Boolean
        Dim i As Integer
        Dim pathname As String
        Dim newname As String

        On Error GoTo err_

        If Not System.IO.File.Exists(ddfDst) Then
            Rename(ddfSrc, ddfDst)
            RenameFile = True
            Exit Function
        End If

        'Check if file exists

        Dim fi As New System.IO.FileInfo(ddfDst)

        Dim extensiion As String
        Dim name As String
        Dim length As Integer
        Dim pos As Integer
        Dim oldname As String

        extensiion = fi.Extension
        oldname = fi.FullName

        length = Len(extensiion)
        pos = Len(oldname)
        ' Strips the extension from the full path so the counter can be placed between the base
        ' name and the extension; with no extension, length is 0 and the whole path is kept.
        name = Mid(oldname, 1, pos - length)

        i = 2 ' Ittereate through file names


        ' The loop ends only by a successful rename or by an error that jumps to err_.
        Do
            newname = name & " (" & CStr(i) & ")" & extensiion
            If Not System.IO.File.Exists(newname) Then
                Rename(ddfSrc, newname)

                RenameFile = True
                Exit Function
            End If

            i = i + 1

        Loop

        Exit Function
err_:
        Display_ErrMsg(Err, MODUL_NAME, "RenameFile", ddfSrc & " -> " & ddfDst)
    End Function

    ''' <summary>
    ''' Pads the decimal form of v with leading zeros to at least anz characters: str0(7, 3) gives
    ''' 007, while str0(1234, 3) keeps 1234 because longer numbers are never cut. An anz below 1 is
    ''' treated as 1.
    ''' </summary>
    Public Function str0(v As Integer, anz As Integer) As String
        Dim h As String

        If anz < 1 Then
            anz = 1
        End If

        h = CStr(v)
        If Len(h) >= anz Then
            str0 = h
        Else
            str0 = Right(StringS("0", anz) & h, anz)
        End If
    End Function

    ''' <summary>
    ''' Selects the whole text of t unless the selection length already equals the text length, so
    ''' repeated focus events leave an existing full selection alone.
    ''' </summary>
    Public Sub SetSelText(t As System.Windows.Forms.TextBox)
        Dim l As Integer

        l = Len(t.Text)
        If l <> t.SelectionLength Then
            t.SelectionStart = 0
            t.SelectionLength = l
        End If
    End Sub

    ''' <summary>
    ''' Centres fForm on the primary screen, whatever monitor the form is on;
    ''' BoundsSpecified.Location makes SetBounds ignore the zero width and height and keep the
    ''' form's size.
    ''' </summary>
    Public Sub CenterForm(fForm As System.Windows.Forms.Form)
        Dim PosX As Integer, PosY As Integer

        PosX = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - fForm.Width) \ 2
        PosY = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - fForm.Height) \ 2
        fForm.SetBounds(PosX, PosY, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
    End Sub

    Public Function MinI16(a As Short, b As Short) As Short
        If a < b Then
            MinI16 = a
        Else
            MinI16 = b
        End If
    End Function

    Public Function MaxI16(a As Short, b As Short) As Short
        If a > b Then
            MaxI16 = a
        Else
            MaxI16 = b
        End If
    End Function

    Public Function MaxI(a As Integer, b As Integer) As Integer
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    ''' <summary>
    ''' Compares after trimming and lower-casing both strings, so a padded Auto equals AUTO;
    ''' StrUnEqual below is its exact negation.
    ''' </summary>
    Public Function StrEqual(s1 As String, s2 As String) As Boolean
        StrEqual = LCase(Trim(s1)) = LCase(Trim(s2))
    End Function

    Public Function StrUnEqual(s1 As String, s2 As String) As Boolean
        StrUnEqual = LCase(Trim(s1)) <> LCase(Trim(s2))
    End Function

    ''' <summary>
    ''' EnumWindows callback that reads each top-level window title and looks for WindowCaption in
    ''' it, ignoring case. Returning 1 lets the enumeration continue; on a match it stores hwnd in
    ''' WindowHWnd and leaves with the default 0, which stops EnumWindows. ProcID is the value
    ''' FindWindowByEnum passed: 1111 asks for the stricter find-only match, and any other value
    ''' accepts the caption anywhere in the title.
    ''' </summary>
    Public Function EnumWindowsProc(hwnd As Integer, ProcID As Integer) As Integer
        Dim szWindow As String
        Dim xWindow As String
        Dim rc As Integer
        Dim xLen As Integer
        Dim xPos As Integer
        Dim Found As Boolean

        rc = GetWindowTextLength(hwnd)
        If rc > 0 Then
            ' Adds room for the terminating null so GetWindowText can copy the whole title; rc
            ' then becomes the number of characters actually copied.
            rc = rc + 1
            szWindow = New String(Chr(0), rc)
            rc = GetWindowText(hwnd, szWindow, rc)
            If rc > 0 Then
                xWindow = Mid$(szWindow, 1, rc)
                xPos = InStr(1, xWindow, WindowCaption, CompareMethod.Text)
                If xPos > 0 Then
                    ' Find-only match: the title must equal the caption exactly, or the text just
                    ' past the caption's length must be one of the two server suffixes, or the
                    ' title must start with the caption and contain the last server text somewhere
                    ' after it. With caption els5, a title of els5 plus one of those suffixes
                    ' matches, while my els5 does not.
                    If ProcID = 1111 Then
                        xLen = Len(WindowCaption)
                        Found = ((xPos = 1) And (rc = xLen))
                        If Not Found Then
                            Found = (Mid(xWindow, xLen + 1, Len(" - Adaptive Server Anywhere")) = " - Adaptive Server Anywhere")
                        End If
                        If Not Found Then
                            Found = (Mid(xWindow, xLen + 1, Len(" - SQL Anywhere")) = " - SQL Anywhere")
                        End If
                        If (Not Found) And xPos = 1 Then
                            Found = (InStr(xLen + 1, xWindow, "SQL Anywhere", CompareMethod.Text) > 0)
                        End If
                    Else
                        Found = True
                    End If
                    If Found Then
                        WindowHWnd = hwnd
                        Exit Function
                    End If
                End If
            End If
        End If
        EnumWindowsProc = 1
    End Function

    ''' <summary>
    ''' Searches all top-level windows for a title containing wCaption and returns True with its
    ''' handle in hwnd; hwnd is left unchanged when nothing matches. FindOnly selects the stricter
    ''' title rules in EnumWindowsProc. The shared fields are reset first so a handle from an
    ''' earlier search cannot be returned.
    ''' </summary>
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        Dim proc As Integer

        WindowCaption = wCaption
        WindowHWnd = 0
        If FindOnly Then
            proc = 1111
        Else
            proc = 1234
        End If
        ' EnumWindows returns 0 when the callback stopped it, which here happens only on a match;
        ' WindowHWnd is still checked because 0 is also returned when the enumeration itself
        ' fails.
        If EnumWindows(AddressOf EnumWindowsProc, proc) = 0 Then
            If WindowHWnd <> 0 Then
                hwnd = WindowHWnd
                FindWindowByEnum = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a stored 0 or 1 flag to an unchecked or checked state; every other value, including -1,
    ''' shows as indeterminate.
    ''' </summary>
    Public Function CCheckState(ByVal i As Integer) As System.Windows.Forms.CheckState
        Select Case i
            Case 0
                CCheckState = System.Windows.Forms.CheckState.Unchecked
            Case 1
                CCheckState = System.Windows.Forms.CheckState.Checked
            Case Else
                CCheckState = System.Windows.Forms.CheckState.Indeterminate
        End Select
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New System.String(c, count)
    End Function
    ''' <summary>
    ''' With Option Strict Off, c is converted to a Char, so only its first character is repeated: a
    ''' dash with count 3 gives three dashes.
    ''' </summary>
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New System.String(c, count)
    End Function

    ''' <summary>
    ''' Converts v with CShort; on any failure the error handler resumes after the assignment, so
    ''' the function returns 0. An empty string fails silently, while other bad input such as 40000
    ''' shows a message only in debug mode. valI below works the same way for Integer.
    ''' </summary>
    Public Function valI16(v As String) As Short
        On Error GoTo err_

        valI16 = CShort(v)
        Exit Function
err_:
        If v = "" Then
            Resume Next
        End If
        If DO_DEBUGMODE Then
            MsgBox(using1S("Overflow in function valI16(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume Next
    End Function

    Public Function valI(v As String) As Integer
        On Error GoTo err_

        valI = CInt(v)
        Exit Function
err_:
        If v = "" Then
            Resume Next
        End If
        If DO_DEBUGMODE Then
            MsgBox(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Reads v as a hexadecimal byte by prefixing &amp;H: FF gives 255, while 1FF overflows and
    ''' returns 0 after the same silent-or-debug error handling as valI16.
    ''' </summary>
    Public Function valHexStrB(v As String) As Byte
        Dim s As String

        On Error GoTo err_

        s = "&H" & v
        valHexStrB = CByte(s)
        Exit Function
err_:
        If v = "" Or v = "&H" Then
            Resume Next
        End If
        If DO_DEBUGMODE Then
            MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Reads v as hexadecimal into an Integer through a Long intermediate; empty input returns 0.
    ''' </summary>
    Public Function valHexStrI(v As String) As Integer
        Dim l As Long
        Dim s As String, h As String

        On Error GoTo err_

        s = "&H" & v
        l = CLng(s)
        ' Values above the Integer maximum are read again with Val before narrowing.
        If l > 2147483647 Then
            l = CLng(Val(s))
        End If
        ' From here errors are no longer caught, so a failing CInt reaches the caller instead of
        ' returning 0.
        On Error GoTo 0
        valHexStrI = CInt(l)
        Exit Function
err_:
        If v = "" Or v = "&H" Then
            Resume Next
        End If
        If DO_DEBUGMODE Then
            MsgBox(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Wraps s in single quotes for SQL text, adding only the quotes that are missing: abc becomes
    ''' 'abc', 'abc gets its closing quote, and an empty string gives ''. Quotes inside s are left
    ''' as they are, so callers escape them first, as Check_User does.
    ''' </summary>
    Public Function AddHk(s As String) As String
        Dim h As String

        If s = "" Then
            AddHk = "''"
            Exit Function
        End If
        If Left(s, 1) <> "'" Then
            h = "'" & s
        Else
            h = s
        End If
        If Right(s, 1) <> "'" Then
            h = h & "'"
        End If
        AddHk = h
    End Function

    ''' <summary>
    ''' Same rule as AddHk with double quotes; used to set off file names in messages.
    ''' </summary>
    Public Function AddChr34(s As String) As String
        Dim h As String

        If s = "" Then
            AddChr34 = """"""
            Exit Function
        End If
        If Left(s, 1) <> Chr(34) Then
            h = Chr(34) & s
        Else
            h = s
        End If
        If Right(s, 1) <> Chr(34) Then
            h = h & Chr(34)
        End If
        AddChr34 = h
    End Function

    ''' <summary>
    ''' Passes s1 through CheckSql and returns the SQL literal null when the result is empty,
    ''' otherwise the text in single quotes.
    ''' </summary>
    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim h As String

        h = CheckSql(s1)
        If h = "" Then
            EncloseOrNull = "null"
            Exit Function
        End If
        EncloseOrNull = AddHk(h)
    End Function

    ''' <summary>
    ''' Turns an eight-digit yyyymmdd number into dd.mm.yyyy text by taking fixed digit positions; a
    ''' number with any other digit count, such as 0, is returned unchanged.
    ''' </summary>
    Public Function DateInt32ToGr(dl As Integer) As String
        Dim d8 As String

        d8 = CStr(dl)
        If Len(d8) = 8 Then
            DateInt32ToGr = Mid(d8, 7, 2) & "." & Mid(d8, 5, 2) & "." & Mid(d8, 1, 4)
        Else
            DateInt32ToGr = d8
        End If
    End Function

    ''' <summary>
    ''' Same digit positions as DateInt32ToGr, written in the database form yyyy-mm-dd.
    ''' </summary>
    Public Function DateInt32ToDb(dl As Integer) As String
        Dim d8 As String

        d8 = CStr(dl)
        If Len(d8) = 8 Then
            DateInt32ToDb = Mid(d8, 1, 4) & "-" & Mid(d8, 5, 2) & "-" & Mid(d8, 7, 2)
        Else
            DateInt32ToDb = d8
        End If
    End Function

    ''' <summary>
    ''' Zero-pads the hhmmss number to six digits first, so 93005 becomes 093005 and then 09:30:05.
    ''' </summary>
    Public Function TimeInt32ToDb(tl As Integer) As String
        Dim t8 As String

        t8 = str0(tl, 6)
        TimeInt32ToDb = Mid(t8, 1, 2) & ":" & Mid(t8, 3, 2) & ":" & Mid(t8, 5, 2)
    End Function

    ''' <summary>
    ''' Reorders a ten-character yyyy-mm-dd text into dd.mm.yyyy; text of any other length is
    ''' returned as given.
    ''' </summary>
    Public Function DateDbToGr(d As String) As String
        If Len(d) <> 10 Then
            DateDbToGr = d
        Else
            DateDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
        End If
    End Function

    ''' <summary>
    ''' Inverse of TimeInt32ToDb: removes up to two colons, so 09:30:05 becomes 093005 and the
    ''' result is 93005; anything that is not six digits afterwards gives 0.
    ''' </summary>
    Public Function TimeToInt32(t8 As String) As Integer
        Dim h As String

        h = Replace(t8, ":", "", 1, 2, CompareMethod.Text)
        If Len(h) = 6 Then
            If IsNumeric(h) Then
                TimeToInt32 = valI(h)
            End If
        End If
    End Function

    ''' <summary>
    ''' Inverse of DateInt32ToDb: removes up to two dashes and returns the eight digits as a number,
    ''' or 0 when the text does not reduce to eight numeric characters.
    ''' </summary>
    Public Function DateDbToInt32(d10r As String) As Integer
        Dim h As String

        h = Replace(d10r, "-", "", 1, 2, CompareMethod.Text)
        If Len(h) = 8 Then
            If IsNumeric(h) Then
                DateDbToInt32 = valI(h)
            End If
        End If
    End Function

    ''' <summary>
    ''' Needs at least the 19 characters of yyyy-mm-dd hh:mm:ss and returns dd.mm.yyyy hh:mm without
    ''' the seconds, while DateTimeDbToGrSS below keeps them. Shorter texts pass through unchanged.
    ''' </summary>
    Public Function DateTimeDbToGr(ByVal d As String) As String
        If Len(d) < 19 Then
            DateTimeDbToGr = d
        Else
            DateTimeDbToGr = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
        End If
    End Function

    Public Function DateTimeDbToGrSS(ByVal d As String) As String
        If Len(d) < 19 Then
            DateTimeDbToGrSS = d
        Else
            DateTimeDbToGrSS = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
        End If
    End Function

    ''' <summary>
    ''' Sets focus and ignores any error, so callers can use it on controls that cannot take focus
    ''' at that moment.
    ''' </summary>
    Public Sub xSetFocus(ctrl As System.Windows.Forms.Control)
        On Error GoTo err_

        ctrl.Focus()
        Exit Sub
err_:
        Resume Next
    End Sub

    ''' <summary>
    ''' Appends s2 in parentheses when it is present: a and b give a (b), and an empty s2 returns s1
    ''' alone.
    ''' </summary>
    Public Function Format2(s1 As String, s2 As String) As String
        If s2 = "" Then
            Format2 = s1
            Exit Function
        End If
        Format2 = s1 & " (" & s2 & ")"
    End Function

    ''' <summary>
    ''' Returns everything before the last backslash, so a\b\c.txt gives a\b; a path with no
    ''' backslash, or whose only backslash is the first character, gives an empty string.
    ''' </summary>
    Public Function Extract_Pathname(f As String) As String
        Dim i As Integer

        For i = Len(f) To 1 Step -1
            If Mid(f, i, 1) = "\" Then
                If i > 1 Then
                    Extract_Pathname = Mid(f, 1, i - 1)
                Else
                    Extract_Pathname = ""
                End If
                Exit Function
            End If
        Next
        Extract_Pathname = ""
    End Function

    ''' <summary>
    ''' Waits about msec milliseconds while pumping messages. Timer counts seconds since midnight,
    ''' so multiplying by 100 gives hundredths: pause(100) waits until more than 10 hundredths have
    ''' passed. The t &gt;= pStart test ends the wait early if the clock passes midnight and the
    ''' count restarts from zero.
    ''' </summary>
    Public Sub pause(ByVal msec As Integer)
        Dim pStart As Integer = Microsoft.VisualBasic.DateAndTime.Timer * 100, t As Integer = pStart
        Call PauseTimer(msec, 1)
        Do While t >= pStart And t - pStart <= msec \ 10
            System.Windows.Forms.Application.DoEvents()
            t = Microsoft.VisualBasic.DateAndTime.Timer * 100
        Loop
    End Sub

    ''' <summary>
    ''' Countdown state kept in Static variables: mode 1 stores the start time and the wait in
    ''' hundredths, and mode 2 returns True once the wait has passed or the clock has wrapped at
    ''' midnight.
    ''' </summary>
    Private Function PauseTimer(msec As Integer, mode As Integer) As Boolean
        Static startTicks As Integer, waitTicks As Integer
        Dim endt As Integer

        Select Case mode
            Case 1  'Initialisierung
                startTicks = Microsoft.VisualBasic.DateAndTime.Timer * 100
                waitTicks = msec \ 10
            Case 2  'Zeit abgelaufen ??
                endt = Microsoft.VisualBasic.DateAndTime.Timer * 100
                If startTicks > endt Or (endt - startTicks) > waitTicks Then
                    waitTicks = 0
                    PauseTimer = True
                End If
        End Select
    End Function


    ''' <summary>
    ''' Upper-case hexadecimal of x, zero-padded and cut on the left to stellen digits: hex0(255, 4)
    ''' gives 00FF, and hex0(-1, 4) gives FFFF because the left digits of FFFFFFFF are dropped.
    ''' </summary>
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' One-shot timer with its own Static state: call it with mode 1 and the wait in milliseconds
    ''' to arm it, then poll it with mode 2, which returns True once more than msec\10 hundredths or
    ''' midnight have passed. Setting waitTicks to 0 keeps later polls True until the timer is armed
    ''' again. Start_els5db and Stop_els5db both use this instance, so their waits must not overlap.
    ''' </summary>
    Public Function xTimer1(msec As Integer, mode As Integer) As Boolean
        Static startTicks As Integer, waitTicks As Integer
        Dim endt As Integer

        Select Case mode
            Case 1  'Initialisierung
                startTicks = Microsoft.VisualBasic.DateAndTime.Timer * 100
                waitTicks = msec \ 10
            Case 2  'Zeit abgelaufen ??
                endt = Microsoft.VisualBasic.DateAndTime.Timer * 100
                If startTicks > endt Or (endt - startTicks) > waitTicks Then
                    waitTicks = 0
                    xTimer1 = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Independent copy of xTimer1 with separate Static state, so two waits can run at the same
    ''' time.
    ''' </summary>
    Public Function xTimer2(msec As Integer, mode As Integer) As Boolean
        Static startTicks As Integer, waitTicks As Integer
        Dim endt As Integer

        Select Case mode
            Case 1  'Initialisierung
                startTicks = Microsoft.VisualBasic.DateAndTime.Timer * 100
                waitTicks = msec \ 10
            Case 2  'Zeit abgelaufen ??
                endt = Microsoft.VisualBasic.DateAndTime.Timer * 100
                If startTicks > endt Or (endt - startTicks) > waitTicks Then
                    waitTicks = 0
                    xTimer2 = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Finds the database for this installation in the INI file and makes sure it is reachable,
    ''' starting the engine when needed. It returns True when the database is taken as available or
    ''' is reached through ODBC without a local process, and False after a missing setting, a failed
    ''' launch or a timed wait without the server window. Along the way it sets SQLSERVER,
    ''' SQLCLIENT, USE_ODBC, USE_MSSQL, USE_FBSQL, FB_DBNAME, SybaseWin32Dir and SQLANY1X, plus
    ''' Do_DbStop, which tells Stop_els5db whether to shut the engine down on exit.
    ''' </summary>
    Public Function Start_els5db() As Boolean
        Dim n As Integer
        Dim els5dbX As String, xStart As String
        Dim cTab() As String
        Dim c As String, t As String, x As String, l As String
        Dim hwnd As Integer
        Dim i As Integer
        Dim j As Integer
        Dim el6srv As Boolean, dbeng As Boolean, rdsk As Boolean
        Dim dbengX As Boolean
        Dim StartError As Boolean
        Dim SqlAny As Boolean

        ' All result flags are reset first so nothing from an earlier call carries over.
        Do_DbStop = False
        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = 0

        '----Find database service/server ----
        DB_SERV = SearchIniString(ELS5_IniFile, "Settings", "SQLservername", "")
        ' Without a server name in [Settings] nothing can be started; the message names the INI
        ' file and the missing key.
        If DB_SERV = "" Then
            t = using1S(lg(56), ELS5_IniFile) & vbNewLine
            t = t & using2S(lg(57), "SQLservername", "Settings")
            MsgBox1(t, MsgBoxStyle.Exclamation)
            Start_els5db = False
            Exit Function
        End If
        ' The start command line is read from the section named after the server, so each server
        ' entry carries its own SQLstart.
        els5dbX = SearchIniString(ELS5_IniFile, DB_SERV, "SQLstart", "")
        If els5dbX = "" Then
            t = using1S(lg(56), ELS5_IniFile) & vbNewLine
            t = t & using2S(lg(57), "SQLstart", DB_SERV)
            MsgBox1(t, MsgBoxStyle.Exclamation)
            Start_els5db = False
            Exit Function
        End If
        l = "els5"
        ' DB_START joins the server name with the database name; its first five characters select
        ' the MSSQL or FBSQL path below.
        DB_START = DB_SERV & ":" & l

        ' A start line containing $(ODBC) means the database is reached through ODBC; the marker
        ' is removed and the rest of the line is checked for further markers.
        USE_ODBC = (InStr(1, els5dbX, "$(ODBC)", CompareMethod.Text) > 0)
        If USE_ODBC Then
            t = Replace(els5dbX, "$(ODBC)", "", 1, 1, CompareMethod.Text)
            els5dbX = Trim(t)
            USE_MSSQL = StrEqual(Mid$(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid$(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                ' For these two engines the program acts as server only when the line begins with
                ' $(SERVER); otherwise it is a client.
                SQLSERVER = (InStr(1, els5dbX, "$(SERVER)", CompareMethod.Text) = 1)
                If SQLSERVER Then
                    SQLSERVER = True
                Else
                    SQLCLIENT = True
                End If
                If USE_FBSQL Then
                    j = InStr(1, els5dbX, "$(DBNAME)", CompareMethod.Text)
                    If j > 0 Then
                        ' Everything after $(DBNAME), whose nine characters j + 9 skips, is taken
                        ' as the database name.
                        t = Trim(Mid(els5dbX, j + 9))
                        FB_DBNAME = t

                        If SQLSERVER Then
                            t = SelectFbServerName(FB_DBNAME)
                            If t <> "" Then
                                ' A database hosted on a machine other than LocalHost makes this
                                ' program a client even when $(SERVER) was given.
                                If StrUnEqual(t, "LocalHost") Then
                                    SQLSERVER = False
                                    SQLCLIENT = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' These two engines need no local process, so the function returns without
                ' starting anything and leaves Do_DbStop False.
                Start_els5db = True
                Exit Function
            Else
                ' Other ODBC engines still need the tool directory used by Stop_els5db; newer
                ' installations are looked for first, older ones only if none is found.
                Check_SqlAny1xWin32Dir(0)
                If SybaseWin32Dir = "" Then
                    Check_Sybase89Win32Dir(0)
                End If
            End If
            ' A $(CLIENT) marker means no local engine is started.
            SQLCLIENT = (InStr(1, els5dbX, "$(CLIENT)", CompareMethod.Text) > 0)
            If SQLCLIENT Then
                Start_els5db = True
                Exit Function
            End If
        End If

        ' The first word of the start line is the program to run; an empty line splits into no
        ' words and is accepted without starting anything.
        cTab = Split(els5dbX, " ", -1, CompareMethod.Text)
        If UBound(cTab) = -1 Then
            Start_els5db = True
            Exit Function
        End If
        c = LCase(cTab(0))
        ' Puts the server name in place of the $(SQLservername) placeholder; xStart is what Shell
        ' runs later.
        xStart = Replace(els5dbX, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
        If xStart <> "" Then
            els5dbX = xStart
        End If
        ' Client mode comes from dbclient in the command or from SQLclient=1 in the server's INI
        ' section; only without it is the engine kind worked out.
        SQLCLIENT = InStr(1, LCase(els5dbX), "dbclient", CompareMethod.Text) > 0
        If Not SQLCLIENT Then
            SQLCLIENT = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1")
            If Not SQLCLIENT Then
                ' Recognises the older engine programs by name; if none fits, the loop tries
                ' versioned names from 18 down to 8 and uses the first version found to locate its
                ' tool directory, through Check_Sybase89Win32Dir below 10 and
                ' Check_SqlAny1xWin32Dir from 10. For a command starting with dbsrv12, j = 12
                ' matches and Check_SqlAny1xWin32Dir(12) is called.
                el6srv = (InStr(1, c, "dbsrv50", CompareMethod.Text) > 0)
                dbeng = (InStr(1, c, "dbeng50", CompareMethod.Text) > 0)
                rdsk = (InStr(1, c, "rtdsk50", CompareMethod.Text) > 0)
                If Not el6srv And Not dbeng And Not rdsk Then
                    For j = 18 To 8 Step -1
                        l = using1I("dbeng#", j)
                        t = using1I("dbsrv#", j)
                        dbengX = (InStr(1, c, l, CompareMethod.Text) > 0)
                        SqlAny = (InStr(1, c, t, CompareMethod.Text) > 0)
                        If dbengX Or SqlAny Then
                            If j < 10 Then
                                Check_Sybase89Win32Dir(j)
                            Else
                                Check_SqlAny1xWin32Dir(j)
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' Only the server program names set server mode here; the SQLserver=1 INI key can
                ' also set it.
                SQLSERVER = el6srv Or SqlAny

                If Not SQLSERVER Then
                    SQLSERVER = (SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1")
                End If
            End If
        End If

        ' A window titled with the server name means the engine is already running. Do_DbStop is
        ' then set for client mode or for a command naming rtdsk50, so Stop_els5db still shuts
        ' those down at exit.
        If FindWindowByEnum(DB_SERV, hwnd, True) Then
            If els5dbX <> "" Then
                Do_DbStop = SQLCLIENT
                If Not Do_DbStop Then
                    Do_DbStop = (InStr(1, LCase(els5dbX), "rtdsk50", CompareMethod.Text) > 0)
                End If
            End If
            Start_els5db = True
            Exit Function
        End If

        ' A server already running as a Windows service, as detected by Check_ASANYservice, needs
        ' no start.
        If SQLSERVER Then
            Dim mount_pt As Integer
            Check_ASANYservice(mount_pt)
            If ASANYServiceFound Then
                Start_els5db = True
                Exit Function
            End If
        End If

        ' With no command to run, the database is taken as available.
        If xStart = "" Then
            Start_els5db = True
            Exit Function
        End If

        'Check database server
        On Error GoTo err_3
        ' Errors from launching the program jump to err_3, which shows the command and the error
        ' and returns False.
        Shell(xStart, AppWinStyle.MinimizedNoFocus)
        On Error GoTo 0

        ' Wait loop. n tracks the engine's own window: 0 while it has not been seen, 1 while it is
        ' visible, 2 after it has gone. While n is 1 the loop keeps running past the timeout; when
        ' that window closes, the timer is re-armed to 1 second if an error window was seen, else
        ' 5 seconds, and no more titles are checked. Finding the server-name window at any point
        ' jumps to doWAIT.
        xTimer1(20000, 1)
        n = 0
        Do
            DoWait(200)
            System.Windows.Forms.Application.DoEvents()
            If FindWindowByEnum(DB_SERV, hwnd, True) Then
                pause(100)
                GoTo doWAIT
            End If
            ' The title to look for depends on the engine kind: a client window, a newer or older
            ' versioned engine chosen by SQLANY1X, or the older unversioned engine outside server
            ' mode. For server mode with the older programs t stays empty and only the server-name
            ' window counts.
            If n <> 2 Then
                t = ""
                If SQLCLIENT Then
                    t = "Client"
                ElseIf (dbengX Or SqlAny) Then
                    If SQLANY1X >= 10 Then
                        t = "SQL Anywhere"
                    Else
                        t = "Sybase Adaptive Server Anywhere"
                    End If
                ElseIf Not SQLSERVER Then
                    t = "Sybase SQL Anywhere"
                End If
                If t <> "" Then
                    If FindWindowByEnum(t, hwnd, True) Then
                        n = 1
                        ' Looks for a startup-error window while none has been found yet: the
                        ' client has one title for it, the engine either an English or a German
                        ' one.
                        If Not StartError Then
                            If SQLCLIENT Then
                                t = "Startup error"
                                StartError = FindWindowByEnum(t, hwnd, True)
                            Else
                                t = "Error"
                                StartError = FindWindowByEnum(t, hwnd, True)
                                If Not StartError Then
                                    t = "Fehler"
                                    StartError = FindWindowByEnum(t, hwnd, True)
                                End If
                            End If
                        End If
                    Else
                        If n = 1 Then
                            n = 2
                            If StartError Then
                                Call xTimer1(1000, 1)
                            Else
                                Call xTimer1(5000, 1)
                            End If
                        End If
                    End If
                End If
            End If
        Loop While n = 1 OrElse Not xTimer1(0, 2)
        ' Reached when the timer ran out without the server window: shows lg(58) with the server
        ' name and writes it to the debug file.
        MsgBoxDbg(using1S(lg(58), DB_SERV), MsgBoxStyle.Critical)
exitFalse:
        Start_els5db = False
        Exit Function
doWAIT:
        ' A server engine is given extra time to finish opening the database, 10 seconds for the
        ' older server program and 5 for the others, and is not stopped at exit.
        If SQLSERVER Then
            If el6srv Then
                pause(10000)
            Else
                pause(5000)
            End If
            Start_els5db = True
            Exit Function
        End If

        ' A locally started engine that is not a server is stopped again by Stop_els5db.
        Do_DbStop = True
        Start_els5db = True
        Exit Function
' Resume exitFalse clears the error state and leaves through the False exit.
err_3:
        t = xStart & vbNewLine & vbNewLine & lg(59) & ": " & CStr(Err.Number) & vbNewLine & Err.Description
        MsgBox1(t, MsgBoxStyle.Exclamation)
        Resume exitFalse

    End Function

    ''' <summary>
    ''' Shuts the engine down only when Start_els5db set Do_DbStop and neither the MSSQL nor the
    ''' FBSQL path is in use. It runs dbstop.exe from SybaseWin32Dir with the server name and polls
    ''' for about a second until the server window disappears. Every error is skipped with Resume
    ''' Next, so a failing stop does not hold up program exit.
    ''' </summary>
    Public Sub Stop_els5db()
        Dim hwnd As Integer

        On Error GoTo err_

        If Do_DbStop Then
            If USE_MSSQL = False And USE_FBSQL = False Then
                pause(100)
                Dim exObj As Object
                If FindWindowByEnum(DB_SERV, hwnd, True) Then
                    ' SybaseWin32Dir ends with a backslash, as the Check_*Win32Dir routines set
                    ' it, so the program name is appended directly.
                    exObj = Shell(SybaseWin32Dir & "dbstop.exe -x " & DB_SERV, AppWinStyle.MinimizedNoFocus)
                    Call xTimer1(1000, 1)
                    Do
                        pause(100)
                        If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Do
                    Loop While Not xTimer1(0, 2)
                End If
            End If
        End If
        Exit Sub
err_:
        Resume Next

    End Sub

    ''' <summary>
    ''' Reads up to maxrec rows of maxcol columns into dest with 1-based indexes, so dest must be
    ''' sized at least (maxrec, maxcol). The select is prepared as statement S1, opened as cursor C1
    ''' and fetched row by row, and both are closed and dropped afterwards. recfound receives the
    ''' number of stored rows and moredata tells whether another row was left. IgnoreRet names a
    ''' return code the calls may treat as no error, and IgnoreRetDone reports whether it occurred.
    ''' </summary>
    Public Function ReadXRowsXFields(xtable As String, xfield As String, xwhere As String, xorder As String, maxcol As Integer, maxrec As Integer, ByRef dest As String(,), IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByRef recfound As Integer, ByRef moredata As Boolean) As Boolean
        ' Return                               Wert
        '                    IgnoreRet    IgnoreRetDone        Result
        '----------------------------------------------------------------------
        '1)                      0             wegen             True
        '                                     Fehler
        '----------------------------------------------------------------------
        '2)                      0             wegen              False
        '                                     Nicht-
        '                                     Fehler
        '----------------------------------------------------------------------
        '3)                   Fehler           wegen              True
        '                                     Ign.-
        '                                     Ret.
        '----------------------------------------------------------------------
        '4)                   Fehler           wegen              False
        '                                     Nicht-
        '                                     Ign.-
        '                                     Ret.
        '----------------------------------------------------------------------
        '5)                  keinFehler                          True
        '
        '
        '----------------------------------------------------------------------

        Dim Cmd As String, Cmd2 As String
        Dim h As String
        Dim i As Integer, rc As Integer, j As Integer, rc_c As Integer, rc_s As Integer
        ' Blocks a second call while a read is still running, for example one started from a
        ' message processed during a wait; the statement and cursor names are fixed, so a nested
        ' read would reuse them.
        Static done As Boolean
        Dim sqlc As Boolean
        Dim xtmp() As String
        Dim closeDone As Boolean
        Dim dropDone As Boolean

        recfound = 0
        moredata = False
        If done Then
            MsgBox1("<Can't execute read(X)>" & vbNewLine & _
            "<last reading from database still in progress>", MsgBoxStyle.Exclamation)
            Exit Function
        End If
        done = True
        ' For these engines the field and where texts, and with FBSQL also the table, are
        ' rewritten by Check_SQLSyntax before the statement is built.
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then
                xtable = Check_SQLSyntax(xtable)
            End If
        End If
        ' The statement is assembled from the parts as given, so xwhere and xorder must include
        ' their where and order by keywords.
        Cmd = "prepare S1 from select " & xfield
        If xtable <> "" Then
            Cmd = Cmd & " from " & xtable
        End If
        If xwhere <> "" Then
            Cmd = Cmd & " " & xwhere
        End If
        If xorder <> "" Then
            Cmd = Cmd & " " & xorder
        End If
        If SendWsqlExec(Cmd, rc, 1, IgnoreRetDone, "") Then
            If SendWsqlExec("DECLARE C1 CURSOR FOR S1", rc, 0, IgnoreRetDone, "") Then
                ' With -141 as the ignored code, the cursor is opened with that code allowed; when
                ' it occurs the function returns True without fetching, otherwise it goes on to
                ' the fetch loop.
                If IgnoreRet = -141 Then
                    If Not SendWsqlExec("OPEN C1", rc, IgnoreRet, IgnoreRetDone, "") Then
                        SendWsqlExec("DROP STATEMENT S1", rc_s, 0, dropDone, "")
                        GoTo lx2
                    End If
                    If Not IgnoreRetDone Then
                        GoTo lx1
                    End If
                    ReadXRowsXFields = True
                    GoTo lx2
                End If
                ' A failed OPEN drops the prepared statement before leaving, so the next read can
                ' prepare S1 again.
                If Not SendWsqlExec("OPEN C1", rc, 0, IgnoreRetDone, Cmd) Then
                    SendWsqlExec("DROP STATEMENT S1", rc_s, 0, dropDone, "")
                    GoTo lx2
                End If
lx1:
                ' One buffer row, indexed 1 to maxcol, is reused for every fetch and copied into
                ' dest.
                ReDim xtmp(maxcol)
                i = 0
                Do
                    i = i + 1
                    ' Once maxrec rows are stored, i is stepped back to the real count before the
                    ' look-ahead fetch.
                    If i > maxrec Then
                        i = i - 1
                        ' One more fetch only tells whether more rows are left; its not-found is
                        ' no error and leaves rc and IgnoreRetDone as the stored rows set them.
                        moredata = FetchSqlDb(256, maxcol, xtmp, 1, rc_c, 100, sqlc)
                        Exit Do
                    End If
                    ' A failed fetch ends the loop, and i is stepped back because that row was not
                    ' stored. When the failure was the ignored code, rc is cleared so the end of
                    ' the rows does not count as an error.
                    If Not FetchSqlDb(256, maxcol, xtmp, 1, rc, IgnoreRet, IgnoreRetDone) Then
                        If IgnoreRetDone Then
                            rc = 0  '-----Fehler wurde ignoriert. Ignorierten Fehler
                            '            abwischen
                        End If
                        i = i - 1
                        Exit Do
                    End If

                    For j = 1 To maxcol
                        dest(i, j) = xtmp(j)
                    Next
                Loop
                ' On this path the cursor and statement are closed and dropped after fetching, and
                ' their own return codes feed the result, so a read whose rows came back can still
                ' report False if this cleanup fails.
                SendWsqlExec("CLOSE C1", rc_c, 0, closeDone, "")
                SendWsqlExec("DROP STATEMENT S1", rc_s, 0, dropDone, "")
                recfound = i
                ReadXRowsXFields = (rc = 0 And rc_c = 0 And rc_s = 0)
            Else
                SendWsqlExec("DROP STATEMENT S1", rc_s, 0, dropDone, "")
            End If
        End If
' All paths after the guard was set pass here, which frees it for the next read.
lx2:
        done = False
    End Function

    ''' <summary>
    ''' Reads one column of the ELS_VarConfig table; Get_FieldError reports a failed read, and the
    ''' result is then empty.
    ''' </summary>
    Public Function Read_VarConfig(xfield As String, ByRef Get_FieldError As Boolean) As String
        Dim o As String

        o = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
        Read_VarConfig = o
    End Function

    ''' <summary>
    ''' Updates one column in every row of ELS_VarConfig. xvalue is inserted as raw SQL, so text
    ''' values must already be quoted, for example with AddHk or EncloseOrNull. DoCommit is passed
    ''' on to SQL_ExecUpdateStatement.
    ''' </summary>
    Public Function Write_VarConfig(xfield As String, xvalue As String, DoCommit As Boolean) As Boolean
        Dim xtable As String
        Dim cmd As String

        xtable = "quadalin.ELS_VarConfig"
        cmd = "update " & xtable & " set " & xfield & "=" & xvalue
        Write_VarConfig = SQL_ExecUpdateStatement(xtable, "", "", cmd, 0, False, "", -1, DoCommit)
    End Function

    ''' <summary>
    ''' Asks the database for its current time in each engine's form: MSSQL without a table, FBSQL
    ''' from rdb$database and the default engine from DUMMY with now(*). The first 19 characters
    ''' give yyyy-mm-dd hh:mm:ss; a failed read sets DbError and returns an empty string.
    ''' </summary>
    Public Function SelectNow(ByRef DbError As Boolean) As String
        Dim h10 As String, dTime As String

        If USE_MSSQL Then
            h10 = Get_Field("", "current_timestamp", "", DbError)
        ElseIf USE_FBSQL Then
            h10 = Get_Field("rdb$database", "current_timestamp", "", DbError)
        Else
            h10 = Get_Field("DUMMY", "now(*)", "", DbError)
        End If
        If DbError Then
            SelectNow = ""
        Else
            SelectNow = Left(h10, 19)
        End If
    End Function

    ''' <summary>
    ''' Counts the rows of xtable matching xwhere by reading count(*) into a one-row, one-column
    ''' grid. A count of 0 or text that is not a valid Short returns DefaultValue, as does a failed
    ''' read, which also sets Get_CountError. Get_CountI below is the Integer version.
    ''' </summary>
    Public Function Get_CountI16(xtable As String, xwhere As String, DefaultValue As Short, ByRef Get_CountError As Boolean) As Short
        Dim count As String
        Dim A1(,) As String
        Dim xorder As String
        Dim rc As Integer, recfound As Integer
        Dim i As Short
        Dim done As Boolean, moredata As Boolean

        Get_CountError = False
        count = "count(*)"
        xorder = ""
        Const maxcol As Integer = 1
        Const maxrec As Integer = 1
        ReDim A1(maxrec, maxcol)
        If Not ReadXRowsXFields(xtable, count, xwhere, xorder, maxcol, maxrec, A1, 100, done, rc, moredata) Then
            A1 = Nothing
            Get_CountError = True
            Get_CountI16 = DefaultValue
            Exit Function
        End If
        i = valI16(A1(1, 1))
        If i = 0 Then
            Get_CountI16 = DefaultValue
        Else
            Get_CountI16 = i
        End If
        A1 = Nothing
    End Function

    Public Function Get_CountI(xtable As String, xwhere As String, DefaultValue As Integer, ByRef Get_CountError As Boolean) As Integer
        Dim count As String
        Dim A1(,) As String
        Dim xorder As String
        Dim rc As Integer, recfound As Integer
        Dim i As Integer
        Dim done As Boolean, moredata As Boolean

        Get_CountError = False
        count = "count(*)"
        xorder = ""
        Const maxcol As Integer = 1
        Const maxrec As Integer = 1
        ReDim A1(maxrec, maxcol)
        If Not ReadXRowsXFields(xtable, count, xwhere, xorder, maxcol, maxrec, A1, 100, done, rc, moredata) Then
            A1 = Nothing
            Get_CountError = True
            Get_CountI = DefaultValue
            Exit Function
        End If
        i = valI(A1(1, 1))
        If i = 0 Then
            Get_CountI = DefaultValue
        Else
            Get_CountI = i
        End If
        A1 = Nothing
    End Function

    ''' <summary>
    ''' Reads xfield of the first matching row as an Integer; a failed read sets Get_ResultError and
    ''' returns 0, and a value that cannot be converted also gives 0.
    ''' </summary>
    Public Function Get_Result(xtable As String, xfield As String, xwhere As String, ByRef Get_ResultError As Boolean) As Integer

        Dim Result As String
        Dim A1(,) As String
        Dim xorder As String
        Dim rc As Integer, recfound As Integer
        Dim done As Boolean, moredata As Boolean

        Get_ResultError = False
        Result = ""
        xorder = ""
        Const maxcol As Integer = 1
        Const maxrec As Integer = 1
        ReDim A1(maxrec, maxcol)
        If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, A1, 100, done, rc, moredata) Then
            A1 = Nothing
            Get_ResultError = True
            Exit Function
        End If
        Get_Result = valI(A1(1, 1))
        A1 = Nothing
    End Function

    ''' <summary>
    ''' Returns the first matching row's xfield as text, or an empty string with Get_FieldError set
    ''' when the read fails; with no matching row the cell keeps its unset value, which compares
    ''' equal to an empty string.
    ''' </summary>
    Public Function Get_Field(xtable As String, xfield As String, xwhere As String, ByRef Get_FieldError As Boolean) As String

        Dim A1(,) As String
        Dim rc As Integer, recfound As Integer
        Dim done As Boolean, moredata As Boolean

        Get_FieldError = False
        Const maxcol As Integer = 1
        Const maxrec As Integer = 1
        ReDim A1(maxrec, maxcol)
        If Not ReadXRowsXFields(xtable, xfield, xwhere, "", maxcol, maxrec, A1, 100, done, rc, moredata) Then
            A1 = Nothing
            Get_FieldError = True
            Get_Field = ""
            Exit Function
        End If

        Get_Field = A1(1, 1)
        A1 = Nothing
    End Function

    ''' <summary>
    ''' Line numbers read by Read_Lines in ascending order, indexed from 1.
    ''' </summary>
    Private LineArray() As Integer
    ''' <summary>
    ''' Counts the lines with LineNr above 0 and then reads their numbers into LineArray, sized for
    ''' at least one entry. For zero lines Get_CountI16 returns its default 1, so xLineCount is
    ''' never 0 and Send_OnlineCmd loops at least once. The loop bound rc receives the number of
    ''' rows read, because it is passed in the recfound position.
    ''' </summary>
    Private Function Read_Lines() As Boolean
        Dim a As Boolean
        Dim xwhere As String
        Dim xfield As String
        Dim Cmd As String
        Dim size As Integer
        Dim i As Integer
        Dim rc As Integer, recfound As Integer
        Dim done As Boolean, moredata As Boolean
        Dim DbError As Boolean

        xwhere = "where LineNr >0"
        xLineCount = Get_CountI16("quadalin.Lines", xwhere, 1, DbError)
        If DbError Then
            Exit Function
        End If
        Dim A1(,) As String
        size = MaxI(xLineCount, 1)
        ReDim LineArray(size)
        ReDim A1(size, 1)
        Cmd = "quadalin.Lines"
        xfield = "LineNr"
        Dim corder As String
        corder = "order by LineNr"
        If Not ReadXRowsXFields(Cmd, xfield, xwhere, corder, 1, size, A1, 100, done, rc, moredata) Then
            A1 = Nothing
            Exit Function
        End If
        For i = 1 To rc
            LineArray(i) = valI16(A1(i, 1))
        Next
        A1 = Nothing
        a = True


        Read_Lines = a

    End Function

    ''' <summary>
    ''' Writes an online command into the OnlineCmd table, one row per production line from
    ''' Read_Lines. ED addresses every line; ED1 writes a single ED row for the first line in
    ''' LineArray; any other command is rejected with a debug message. With DoCommit, a failure is
    ''' rolled back, success is committed, and a failed commit is rolled back too.
    ''' </summary>
    Public Function Send_OnlineCmd(kommando As String, DoCommit As Boolean) As Boolean
        Dim Cmd As String, Cmd2 As String, Cmd3 As String
        Dim h17 As Integer, d9 As Integer, successful As Boolean, ZeileKommando As Boolean
        Dim i As Integer, y As Integer
        Dim rc As Integer

        Cmd = "quadalin.OnlineCmd"
        y = 3
        successful = True
        Select Case kommando
            Case "ED"
                y = 1
            Case "ED1"
                ZeileKommando = True
                y = 1
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Send_OnlineCmd", MsgBoxStyle.Exclamation, "EVTEXPORT <Internal error>")
                successful = False
                GoTo Send_OnlineCmd_2
        End Select

        'Anzahl Zeilen bestimmen
        If Not Read_Lines Then
            successful = False
            GoTo Send_OnlineCmd_2
        End If
        'Kommando in Tabelle OnlineCmd einfuegen )Kommando/Zeile)
        If ZeileKommando Then
            ' A single-line command is stored under the plain ED name, for the first line only.
            xLineCount = 1
            kommando = "ED"
        End If

        For i = 1 To xLineCount
            If USE_MSSQL Then
                Cmd2 = ""
            Else
                ' Outside MSSQL the first column receives an explicit null, so the value lists
                ' differ by one leading value between the engines.
                Cmd2 = "null,"
            End If
            ' Row values: type y, line number, server time now(*), command, then h17 and d9, which
            ' stay at their default 0, and a reserve column as null. For LineNr 3 on the default
            ' engine this gives null,1,3,now(*),'ED',0,0,null.
            Cmd2 = Cmd2 & CStr(y) & "," & CStr(LineArray(i)) & ",now(*),'" & kommando & "',"
            Cmd2 = Cmd2 & CStr(h17) & ","                                   '  TaetigkeitsNr
            Cmd2 = Cmd2 & CStr(d9) & ","
            Cmd2 = Cmd2 & "null"                       'Reserve
            Cmd3 = using2S("insert into # values(#)", Cmd, Cmd2)
            ' The first failed insert stops the loop; rows already inserted are undone only by the
            ' rollback when DoCommit is set.
            If Not SQL_ExecInsertStatement("Online-Kommando", "", Cmd3, 0, False, "", -1, False) Then
                successful = False
                Exit For
            End If
        Next
Send_OnlineCmd_2:
        If Not successful Then
            If DoCommit Then
                Call Rollback()
            End If
            Send_OnlineCmd = False
            Exit Function
        End If

        If DoCommit Then
            If Not Commit() Then
                Call Rollback()
                Send_OnlineCmd = False
                Exit Function
            End If
        End If
        Send_OnlineCmd = True
    End Function

    ''' <summary>
    ''' Shows an error from ErrObj with module, function, optional detail, error number in hex and
    ''' decimal and the description, and writes it to the debug file. For code 80131500 (taking the
    ''' number from Source when it is numeric) and for codes starting with 8004, only the low 16
    ''' bits are kept, so &amp;H80040154 is shown as 0x154 (340). Without AskForContinue it returns
    ''' False; with it, lg(61) is appended, No is the default button and the result is True only for
    ''' Yes.
    ''' </summary>
    Public Function Display_ErrMsg(ErrObj As Microsoft.VisualBasic.ErrObject, xModule As String, xFctName As String, Optional AdditionalInfo As String = "", Optional AskForContinue As Boolean = False) As Boolean
        Dim e2 As String, ErrDesc As String, ErrSource As String, h As String, t As String
        Dim ErrNum As Integer
        Dim r As Integer

        ErrNum = ErrObj.Number
        ErrDesc = ErrObj.Description
        ErrSource = ErrObj.Source

        ' Only codes with more than four hex digits are candidates for reduction; shorter codes
        ' are shown as they are.
        e2 = Hex(ErrNum)
        If Len(e2) > 4 Then
            If e2 = "80131500" Then
                'Runtime error error code (always 80131500)
                If IsNumeric(ErrSource) Then
                    ErrNum = valI(ErrSource)
                End If
                ErrNum = ErrNum And &HFFFF%
            Else
                'Win32 error code description stored as hex value in ERROBJ.Number
                If Left(e2, 4) = "8004" Then
                    ErrNum = ErrNum And &HFFFF%
                End If
            End If
        End If

        e2 = Format2("0x" & Hex(ErrNum), CStr(ErrNum))
        t = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            t = t & "(" & AdditionalInfo & ")"
        Else
            t = t & "()"
        End If
        t = t & vbNewLine & vbNewLine
        t = t & using1S(lg(60), e2) & vbNewLine
        t = t & ErrDesc
        If Not AskForContinue Then
            MsgBoxDbg(t, MsgBoxStyle.Exclamation)
            Exit Function
        End If
        t = t & vbNewLine & vbNewLine
        t = t & lg(61)

        Display_ErrMsg = (MsgBoxDbg(t, MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
    End Function

    ''' <summary>
    ''' Appends a trailing backslash to f in place unless it is empty or already ends with one;
    ''' Add_BS below returns the result instead of changing its argument.
    ''' </summary>
    Public Sub AddBS(ByRef f As String)
        If f = "" Then Exit Sub
        If Right(f, 1) <> "\" Then f = f & "\"
    End Sub

    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
        ElseIf Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    ''' <summary>
    ''' Reads a key from an INI file with GetPrivateProfileString into a 256-character buffer; the
    ''' return value is the number of characters copied, so Mid cuts away the unused nulls. Longer
    ''' values are cut by the API, and a missing key returns DefaultString.
    ''' </summary>
    Public Function SearchIniString(Inifile As String, ByVal section As String, SearchString As String, DefaultString As String) As String
        Dim ReturnedString As String
        Dim Sekt As String, Such As String, default_ As String, File As String
        Dim SIZE As Integer
        Dim rc As Integer

        '-----------------------------------------------------------
        'Section suchen und zurueckgeben
        '-----------------------------------------------------------
        Sekt = section & Chr(0)
        Such = SearchString & Chr(0)
        default_ = DefaultString & Chr(0)
        SIZE = 256
        ReturnedString = New String(Chr(0), SIZE)
        File = Inifile & Chr(0)
        rc = GetPrivateProfileString(Sekt, Such, default_, ReturnedString, SIZE, File)
        'bestimmt Laenge des gefundenen Strings
        SearchIniString = Mid(ReturnedString, 1, rc)
    End Function

    ''' <summary>
    ''' Tests for a file by opening it for shared reading and closing it again, so a file that
    ''' exists but cannot be opened, for instance when locked or without rights, also counts as
    ''' missing. With DisplayErrMsg the name, error number and description are shown.
    ''' </summary>
    Public Function FileExists(Filename As String, DisplayErrMsg As Boolean) As Boolean
        Dim FilNum As Integer
        Dim DateiInfo As IO.FileInfo
        Dim errnum As String, errdesc As String

        FilNum = FreeFile()

        On Error GoTo err_

        FileOpen(FilNum, Filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(FilNum)

        FileExists = True
        Exit Function
err_:
        If DisplayErrMsg Then
            errnum = CStr(Err.Number)
            errdesc = Err.Description
            MsgBoxDbg(AddChr34(Filename) & vbNewLine & vbNewLine & using1S(lg(60), errnum) & vbNewLine & errdesc, MsgBoxStyle.Exclamation)
        End If
    End Function

    ''' <summary>
    ''' Looks up the tool directory of version 8 or 9 installations from the ASANY8 or ASANY9
    ''' environment variable. nr 0 tries 8 and then 9, any other nr only that version. A directory
    ''' counts only when its win32 folder holds both dbbackup.exe and dbstop.exe; SybaseWin32Dir
    ''' then gets that folder with a trailing backslash, otherwise it stays empty.
    ''' </summary>
    Public Sub Check_Sybase89Win32Dir(nr As Integer)
        Dim x As String
        Dim y As String
        Dim Nr1 As Integer, nr2 As Integer, i As Integer

        SybaseWin32Dir = ""
        If nr = 0 Then
            Nr1 = 8
            nr2 = 9
        Else
            Nr1 = nr
            nr2 = nr
        End If
        For i = Nr1 To nr2
            x = Environ(using1I("ASANY#", i))
            If x <> "" Then
                y = x & "\win32\"
                If FileExists(y & "dbbackup.exe", False) Then
                    If FileExists(y & "dbstop.exe", False) Then
                        'Server db lokal
                        SybaseWin32Dir = y
                    End If
                End If
            End If
            If SybaseWin32Dir <> "" Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Same search for version 10 and newer using SQLANY10 to SQLANY18; nr 0 goes from 18 down to
    ''' 10, so the newest installation found wins. Version 10 keeps its tools in win32, later
    ''' versions in Bin32. On success SQLANY1X receives the version number.
    ''' </summary>
    Public Sub Check_SqlAny1xWin32Dir(nr As Integer)
        Dim x As String, y As String
        Dim i As Integer, Nr1 As Integer, nr2 As Integer

        SybaseWin32Dir = ""
        If nr = 0 Then
            Nr1 = 18
            nr2 = 10
        Else
            Nr1 = nr
            nr2 = nr
        End If
        For i = Nr1 To nr2 Step -1
            x = Environ(using1I("SQLANY#", i))
            If x Is Nothing Then x = ""
            If x = "" Then
                ' Only an explicit request for version 12 falls back, when the environment
                ' variable is missing, to the SQLAnywhere12 key in [Settings] or the sqlany12
                ' folder under AppDir, and marks SQLANY1201_OEM.
                If nr = 12 Then
                    x = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
                    If x = "" Then
                        x = AppDir & "sqlany12"
                    End If
                    SQLANY1201_OEM = True
                End If
            End If
            If x <> "" Then
                If i = 10 Then
                    y = x & "\win32\"
                Else
                    y = x & "\Bin32\"
                End If
                If FileExists(y & "dbbackup.exe", False) Then
                    If FileExists(y & "dbstop.exe", False) Then
                        'Server db lokal 
                        SybaseWin32Dir = y
                        SQLANY1X = i
                    End If
                End If
            End If
            If SybaseWin32Dir <> "" Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Program start: works out AppDir and the INI file, reads the language and loads the texts,
    ''' refuses a second running instance, checks the start atom, starts the database and connects.
    ''' Returns True only when the connection and Check_Online2 succeed; after a failed check it
    ''' disconnects and stops the engine before returning False.
    ''' </summary>
    Public Function MainInit() As Boolean
        Dim inix As String, xCmd As String, xp As String
        Dim FehlerTxt As String, TimeStr As String
        Dim lNr As Integer, i As Integer
        Dim ls As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(2)
        Dim h As String, h2 As String, h3 As String, h4 As String
        Dim HELPFILE As String
        Dim ax As Integer, ux As Boolean
        Dim Result As Integer
        Dim cTab() As String
        Dim twas As Integer
        Dim StartHwnd As Integer
        Dim xAtom As String
        Dim GlobalAtom As Short
        Dim iLogPath As String

        ' The whole command line is upper-cased, so every argument value, including USER= and
        ' DIR=, arrives in capitals.
        xCmd = UCase(Command())
        ' The exact word TESTDEBUG_V5 switches to debug mode, registers the start atom itself and
        ' replaces the command line with fixed development settings.
        If xCmd = "TESTDEBUG_V5" Then
            DO_DEBUGMODE = True
            xAtom = "SZTWV93625" & Chr(0)
            Call GlobalAddAtom(xAtom)
            xCmd = "DIR=D:\VB-NET2\ELS5\;USER=DOM;MODE=!AUTO"
            AppDir = "D:\VB-NET2\els5"
        Else
            AppDir = My.Application.Info.DirectoryPath
        End If
        AppTitle = "EVTEXPORT"

        ' Switches drive and folder to AppDir so relative file names resolve there, then adds the
        ' trailing backslash that later file names rely on.
        If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir)
        ChDir(AppDir)
        AddBS(AppDir)
        ELS5_IniFile = AppDir & "els5.ini"
        bediener = "quadalin"
        DO_AUTOMODE = False
        ' Arguments are separated by semicolons and recognised only at the start of each part:
        ' DIR= gives the folder of els5.ini and must end with a backslash because the file name is
        ' appended directly, USER= sets bediener, MODE=AUTO turns on auto mode and ATOM= with the
        ' expected name registers the start atom.
        cTab = Split(xCmd, ";", -1, CompareMethod.Text)
        For twas = 0 To UBound(cTab)
            If InStr(1, cTab(twas), "DIR=", CompareMethod.Text) = 1 Then
                ELS5_IniFile = Mid(cTab(twas), 5) & "els5.ini"
            End If
            If InStr(1, cTab(twas), "USER=", CompareMethod.Text) = 1 Then
                bediener = Mid(cTab(twas), 6)
            End If
            If InStr(1, cTab(twas), "MODE=", CompareMethod.Text) = 1 Then
                DO_AUTOMODE = StrEqual(Mid(cTab(twas), 6), "AUTO")
            End If
            If InStr(1, cTab(twas), "ATOM=", CompareMethod.Text) = 1 Then
                If StrEqual(Mid(cTab(twas), 6), "SZTWV93625") Then
                    xAtom = "SZTWV93625" & Chr(0)
                    Call GlobalAddAtom(xAtom)
                End If
            End If
        Next

        ' The language code is held in a two-character fixed-length string, so longer INI values
        ' are cut to two characters; an unknown or missing value, read as the default @@, falls
        ' back to GR.
        ls.Value = SearchIniString(ELS5_IniFile, "Settings", "Language", "@@")
        Select Case ls.Value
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
                ls.Value = "GR"
                xLG_PG = LG_GR
        End Select
        Dim curlang As String
        curlang = AppDir & "evt5-export.lg"
        h = curlang
        ' The language file must exist before lg holds any text, so this message is picked here in
        ' German or English by the code alone.
        If Not FileExists(h, False) Then
            Select Case ls.Value
                Case "GR"
                    h3 = using1S("Textfile: # nicht gefunden !", h)
                Case Else
                    h3 = using1S("Language file: # not found !", h)
            End Select
            MsgBox(h3, MsgBoxStyle.Critical, AppTitle)
            MainInit = False
            Exit Function
        End If
        ' Loads the texts for the chosen language into lg, up to MAX_SZ entries; every later
        ' message depends on them.
        If Not LoadTextFile(h, ls.Value, MAX_SZ) Then
            MainInit = False
            Exit Function
        End If
        If Not FileExists(ELS5_IniFile, True) Then
            MainInit = False
            Exit Function
        End If

        ' A window whose title contains the program title followed by a dash means another
        ' instance is running; outside auto mode it is restored or shown and brought to the front,
        ' and this start ends with False.
        If FindWindowByEnum("ELS5 " & lg(1) & " - ", StartHwnd) Then
            '-----Programm schon aktiv-----------
            If Not DO_AUTOMODE Then
                If IsIconic(StartHwnd) Then
                    Result = ShowWindow(StartHwnd, SW_RESTORE)
                Else
                    Result = ShowWindow(StartHwnd, SW_SHOW)
                End If
                ' ShowWindow returns nonzero when the window was visible before the call; only
                ' then is it made the foreground window.
                If Result <> Nothing Then                       ' Window was active
                    Call SetForegroundWindow(StartHwnd)         ' Activate Window
                End If
            End If
            MainInit = False
            Exit Function
        End If

        Dim xTitle As String
        AppTitle = "ELS5 " & lg(1)
        xTitle = "SZTWV93625" & Chr(0)
        ' The start atom must exist, registered by the debug switch, an ATOM= argument or another
        ' process; without it the start is refused. Deleting it afterwards means each registration
        ' allows one start.
        GlobalAtom = GlobalFindAtom(xTitle)
        If GlobalAtom = Nothing Then
            MsgBox1(using1S(lg(62), AppTitle), MsgBoxStyle.Critical)
            MainInit = False
            Exit Function
        End If
        Call GlobalDeleteAtom(GlobalAtom)

        'Datenbank starten
        If Not Start_els5db() Then
            MainInit = False
            Exit Function
        End If

        ' With FBSQL only the default user quadalin is replaced, and other USER= values are kept.
        If USE_FBSQL Then
            'User not changeable
            If bediener = "quadalin" Then
                bediener = "DOMELSDBA"
            End If
        End If

        'DB: Connect as quadalin
        If ConnectAsQuadalin() Then
            ' The configuration check runs on the open connection; if it fails, the connection is
            ' closed and the engine stopped before returning False.
            If Check_Online2() Then
                'Datenbank angemeldet
                MainInit = True
                Exit Function
            End If
            DisconnectQuadalin()
        End If
        Stop_els5db()
        MainInit = False
    End Function

    ''' <summary>
    ''' Writes a key through WritePrivateProfileString; a nonzero return counts as success.
    ''' </summary>
    Public Function WriteIniString(Inifile As String, ByVal section As String, KeyString As String, WriteString As String) As Boolean
        Dim rc As Integer
        Dim Sekt As String, Such As String, Wert As String, File As String

        '----INI-File-Eintrag schreiben
        'INI-File-Eintrag
        Sekt = section & Chr(0)
        Such = KeyString & Chr(0)
        Wert = WriteString & Chr(0)
        File = Inifile & Chr(0)
        rc = WritePrivateProfileString(Sekt, Such, Wert, File)
        WriteIniString = (rc <> Nothing)
    End Function

    ''' <summary>
    ''' Writes xText to the log and opens each program run with a 76-dash separator line without a
    ''' timestamp. Text with line breaks is split, and each non-empty line gets its own timestamped
    ''' entry.
    ''' </summary>
    Public Sub WriteLogFileX(xText As String)

        If xText = "" Then Exit Sub
        If Not LogStartInfoDone Then
            LogStartInfoDone = True
            WriteLogFile(StringS("-", 76), False)
        End If
        If InStr(1, xText, vbNewLine, CompareMethod.Text) = 0 Then
            WriteLogFile(xText)
            Exit Sub
        End If
        Dim jTab() As String
        Dim j As Integer
        jTab = Split(xText, vbNewLine, -1, CompareMethod.Text)
        For j = 0 To UBound(jTab)
            If jTab(j) <> "" Then
                WriteLogFile(jTab(j))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one line to evtexport.txt in AppDir, optionally prefixed with dd.mm.yyyy hh:mm.
    ''' DateString has the form mm-dd-yyyy, so month and day are swapped by position. On Error
    ''' Resume Next lets a locked or missing log file be skipped without stopping the caller.
    ''' </summary>
    Public Sub WriteLogFile(xText As String, Optional IncludeDateTime As Boolean = True)
        Dim xfile As String
        Dim filenr As Integer
        Dim DateTime As String, dt8 As String, t8 As String

        xfile = AppDir & "evtexport.txt"
        On Error Resume Next
        filenr = FreeFile()
        FileOpen(filenr, xfile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        If IncludeDateTime Then
            DateTime = DateString
            dt8 = Mid(DateTime, 4, 2) & "." & Mid(DateTime, 1, 2) & "." & Mid(DateTime, 7, 4)
            t8 = Mid(TimeString, 1, 5)
            Print(filenr, dt8 & " " & t8 & " : ")
        End If
        PrintLine(filenr, xText)
        FileClose(filenr)
    End Sub

    ''' <summary>
    ''' Appends xText to evtexport.err between a dashed header carrying date and time and a dashed
    ''' footer, ignoring errors the same way as WriteLogFile.
    ''' </summary>
    Public Sub WriteDebugFile(xText As String)
        Dim xfile As String
        Dim filenr As Integer
        Dim DateTime As String, dt8 As String, t8 As String

        xfile = AppDir & "evtexport.err"
        On Error Resume Next
        filenr = FreeFile()
        FileOpen(filenr, xfile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        DateTime = DateString
        dt8 = Mid(DateTime, 4, 2) & "." & Mid(DateTime, 1, 2) & "." & Mid(DateTime, 7, 4)
        t8 = Mid(TimeString, 1, 5)

        PrintLine(filenr, StringS("-", 15) & " " & dt8 & " " & t8 & " " & StringS("-", 15))
        PrintLine(filenr, xText)
        PrintLine(filenr, StringS("-", 48))
        FileClose(filenr)
    End Sub

    ''' <summary>
    ''' Writes every message to the debug file before passing it to MsgBox1 for display or logging.
    ''' </summary>
    Public Function MsgBoxDbg(xText As String, xType As MsgBoxStyle, Optional xCaption As String = "") As MsgBoxResult
        WriteDebugFile(xText)
        If xCaption = "" Then
            MsgBoxDbg = MsgBox1(xText, xType)
        Else
            MsgBoxDbg = MsgBox1(xText, xType, xCaption)
        End If
    End Function

    ''' <summary>
    ''' Central message output. In auto mode nothing is shown: the text goes to the log, questions
    ''' are answered No and other styles return the default 0. Interactively, critical and
    ''' exclamation messages are also logged before the box is shown.
    ''' </summary>
    Public Function MsgBox1(xText As String, xType As MsgBoxStyle, Optional xCaption As String = "") As MsgBoxResult
        Dim isError As Boolean, isQuestion As Boolean

        System.Windows.Forms.Application.DoEvents()

        ' The tests use bit masks: Exclamation is 48 and holds both the Critical bit 16 and the
        ' Question bit 32, so an exclamation box counts as an error and as a question, and in auto
        ' mode it also returns No. Question alone (32) is not an error.
        isError = ((xType And MsgBoxStyle.Critical) = MsgBoxStyle.Critical) Or ((xType And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation)
        isQuestion = ((xType And MsgBoxStyle.Question) = MsgBoxStyle.Question)
        If DO_AUTOMODE Then
            Call WriteLogFileX(xText)
            If isQuestion Then
                MsgBox1 = MsgBoxResult.No
                Exit Function
            End If
        Else
            If isError Then
                Call WriteLogFileX(xText)
            End If

            If xCaption = "" Then
                MsgBox1 = MsgBox(xText, xType)
            Else
                MsgBox1 = MsgBox(xText, xType, xCaption)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the VELS_Config row with options, customer serial number and maximum number of
    ''' clients, and fills OPTIONEN, ANLAGEN_NR, ANLAGEN_NR_ALT and MAX_MANDANT. Fails with a
    ''' message when the row is missing or the option bit with value 2 is not set.
    ''' </summary>
    Private Function Check_Online2() As Boolean
        Dim xtable As String
        Dim xfield As String
        Dim xwhere As String
        Dim xorder As String
        Dim A1(,) As String
        Dim maxcol As Integer
        Dim maxrec As Integer
        Dim rc As Integer, recfound, idx As Integer
        Dim xI3 As String
        Dim ANLAGEN_NR_TEXT As String
        Dim Done As Boolean, moredata As Boolean, DbError As Boolean


        xtable = "quadalin.VELS_Config"
        xfield = "Optionen,Kunden_SerienNr,Max_Mandanten"
        xwhere = ""
        xorder = ""
        maxcol = 3
        maxrec = 1
        ReDim A1(maxrec, maxcol)

        If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, A1, 0, Done, rc, moredata) Then
            A1 = Nothing
            Exit Function
        End If
        ' rc holds the row count because it is passed in the recfound position; 0 means the
        ' configuration row is missing.
        If rc = 0 Then
            xtable = "ELS_Config"
            MsgBox1(using1S(lg(63), xtable), MsgBoxStyle.Critical)
            A1 = Nothing
            Exit Function
        End If
        OPTIONEN = valI(A1(1, 1))
        ' The option bit with value 2 must be set for this program to run: 6 passes, 5 does not.
        If (OPTIONEN And 2) = 0 Then
            ANLAGEN_NR_TEXT = using1S(lg(65), AppTitle)
            A1 = Nothing
            MsgBox1(lg(64) & vbNewLine & ANLAGEN_NR_TEXT, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' The plant number is the serial number's text before the dash, minus its last four
        ' characters, read as hexadecimal: with the dash at position 9 the first four characters
        ' are used, so ABCD gives 43981. A dash at position 7 or earlier leaves ANLAGEN_NR
        ' unchanged.
        idx = InStr(1, A1(1, 2), "-", CompareMethod.Text)
        If idx > 7 Then
            ANLAGEN_NR = valHexStrI(Mid(A1(1, 2), 1, idx - 5))
        End If

        ' An I3 entry in ELS_VarConfig replaces the plant number; the previous number is kept in
        ' ANLAGEN_NR_ALT, or set to 0 when both are equal.
        xI3 = Read_VarConfig("I3", DbError)
        If xI3 <> "" Then
            ANLAGEN_NR_ALT = ANLAGEN_NR
            ANLAGEN_NR = valI(hex0(valI(xI3), 8))
            If ANLAGEN_NR = ANLAGEN_NR_ALT Then
                ANLAGEN_NR_ALT = 0
            End If
        End If

        MAX_MANDANT = valI(A1(1, 3))
        A1 = Nothing
        Check_Online2 = True
    End Function

    ''' <summary>
    ''' Checks that uid has a row in VUsers; single quotes in the name are doubled before it goes
    ''' into the where clause. A missing user beeps and shows a message, and the check still
    ''' succeeds for a DBA, with placeholder client values in the local result grid.
    ''' </summary>
    Public Function Check_User(uid As String) As Boolean
        Dim xtable As String
        Dim xfield As String
        Dim xwhere As String
        Dim xorder As String
        Dim A1(,) As String
        Const maxcol As Integer = 4
        Const maxrec As Integer = 1
        Dim rc As Integer, recfound As Integer
        Dim Done As Boolean, moredata As Boolean

        xtable = "quadalin.VUsers"
        xfield = "Beschreibung,Zugriffsrechte,MandantNr,MNDT_Beschreibung"
        Check_User = False
        xwhere = using1S("where user_name='#'", Replace(uid, "'", "''"))
        xorder = ""
        ReDim A1(maxrec, maxcol)

        If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, maxrec, A1, 100, Done, rc, moredata) Then
            A1 = Nothing
            Exit Function
        End If
        If rc = 0 Then
            Beep()
            MsgBoxDbg(using2S(lg(66), xwhere, Remove_QuadaLin(xtable)), MsgBoxStyle.Critical)
            If Not UserIsDBA Then
                A1 = Nothing
                Exit Function
            End If
            A1(1, 3) = "-1"
            A1(1, 4) = "<Unknown User>"
        End If
        Check_User = True
    End Function

    ''' <summary>
    ''' Loads the event descriptions in the current language into xEventDesc and their log numbers
    ''' into xLogNr, both indexed by event number. The table is counted first so the grid can hold
    ''' every row; an empty table is reported and returns False.
    ''' </summary>
    Public Function Read_EventDesc() As Boolean
        Dim A1(,) As String
        Dim n As Integer, logno As Integer, max_l As Integer
        Dim xtable As String
        Dim xfield As String
        Dim xwhere As String
        Dim xorder As String
        Dim s3 As String, ErrStr As String, s3re As String
        Dim s1 As String
        Dim maxcol As Integer
        Dim rc As Integer, recfound As Integer
        Dim Done As Boolean, moredata As Boolean, DbError As Boolean

        Read_EventDesc = False

        xtable = "quadalin.Ereignis_Nummern"
        ' A failed count returns False without a message of its own.
        max_l = Get_CountI(xtable, "", 0, DbError)
        If DbError Then
            Exit Function
        End If
        If max_l = 0 Then
            MsgBox1(lg(67), MsgBoxStyle.Critical)
            A1 = Nothing
            Exit Function
        End If
        xwhere = ""
        xorder = ""
        ' The description column is picked by the language number, which becomes the suffix of
        ' Beschreibung_.
        xfield = using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_PG)
        logno = 0
        maxcol = 3
        ReDim A1(max_l, maxcol)
        If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, maxcol, max_l, A1, logno, Done, rc, moredata) Then
            A1 = Nothing
            Exit Function
        End If

        ' Old texts are cleared and every log number is set to -1, so numbers missing from the
        ' table read as empty with log number -1.
        System.Array.Clear(xEventDesc, 0, xEventDesc.Length)
        'Ereignisbeschreibungen inkl "&" lesen
        ErrStr = CheckSql(lg(68))
        For n = 0 To MAX_EREIGNISNR
            xLogNr(n) = -1
        Next

        For n = 1 To rc
            logno = valI(A1(n, 1))
            Select Case logno
                ' Only numbers within the array bounds are stored; others are reported and
                ' skipped, so one bad row does not stop the load.
                Case 0 To MAX_EREIGNISNR
                    s1 = "$(MID)"
                    ' The first $(MID) in a description is replaced by the lg(68) text as returned
                    ' by CheckSql.
                    If InStr(1, A1(n, 2), s1, CompareMethod.Text) > 0 Then
                        s3re = Replace(A1(n, 2), s1, ErrStr, 1, 1, CompareMethod.Text)
                    Else
                        s3re = A1(n, 2)
                    End If
                    ' Event number 4 is never stored and keeps an empty text and log number -1.
                    If logno <> 4 Then
                        xEventDesc(logno) = s3re
                        xLogNr(logno) = valI16(A1(n, 3))   'evt5-ID
                    End If
                Case Else
                    MsgBox1(using2S(lg(69), CStr(logno), A1(n, 2)), MsgBoxStyle.Exclamation)
            End Select
        Next
        A1 = Nothing
        Read_EventDesc = True

    End Function

End Module
