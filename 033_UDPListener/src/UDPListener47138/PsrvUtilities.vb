' Collects general helpers for the UDP listener program: text checks, pixel/twip conversion,
' hex-text and byte-array conversion in both byte orders, date and time formatting, and file,
' directory and INI access. Many conversion and file helpers use On Error handlers that hand back
' the function's default value (0, False or an empty result) instead of raising. They show a
' message box only when the debug-mode flag on PSRVTCP1 is set. The hex helpers build on each
' other: hex0, valHexStrB and valHexStrI underlie the routines that write integers into byte
' buffers low byte first or high byte first. The pause routine and PauseTimer share static locals,
' so only one pause timer exists at a time.
Imports Microsoft.VisualBasic.Compatibility

Module PSRV_FCT
    Private Const ModuleName As String = "PSRV_FCT"
    Dim Debugfile As String

    Public Function IsIpAddr(ByVal ip As String) As Boolean
        If Len(ip) > 15 Then Exit Function
        Dim p() As String = Split(ip, ".", -1, CompareMethod.Text)
        If UBound(p) <> 3 Then Exit Function
        Dim sp As String
        For i As Integer = 0 To 3
            sp = p(i)
            If Len(sp) = 0 Or Len(sp) > 3 Then Exit Function
            ' The Like pattern rejects any part that holds a non-digit, so signs, spaces and hex
            ' are refused before Val is used.
            If sp Like "*[!0-9]*" OrElse Val(sp) > 255 Then Exit Function
        Next
        IsIpAddr = True
    End Function

    ''' <summary>
    ''' Accepts only decimal digits, or, after a leading "&amp;H", also uppercase A to F; no sign,
    ''' point or space is allowed. "&amp;H1F" is True, while "&amp;h1f" and "&amp;H1f" are False.
    ''' </summary>
    Public Function Is_Numeric(ByVal s As String) As Boolean
        If s Is Nothing OrElse s = "" Then
            Is_Numeric = False
            Exit Function
        End If
        Dim IsHex As Boolean
        Dim start As Integer = 1
        Dim ende As Integer = s.Length
        ' The "&H" prefix is recognised only when at least one character follows it, so "&H" alone
        ' falls through and fails on the "&".
        If ende > 2 Then
            If Mid(s, 1, 2) = "&H" Then
                start = 3
                IsHex = True
            End If
        End If

        For i As Integer = start To ende
            Select Case Mid(s, i, 1)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                Case Else
                    If IsHex Then
                        Select Case Mid(s, i, 1)
                            Case "A", "B", "C", "D", "E", "F"
                            Case Else
                                Is_Numeric = False
                                Exit Function
                        End Select
                    Else
                        Is_Numeric = False
                        Exit Function
                    End If
            End Select
        Next
        Is_Numeric = True
    End Function

    ''' <summary>
    ''' Measures the string in the control's current font; if creating the graphics or measuring
    ''' fails, it falls back to seven pixels per character, e.g. 70 for ten characters.
    ''' </summary>
    Public Function TextWidth(ByVal ctrl As Control, ByVal s As String) As Integer
        On Error GoTo l_error
TextWidth:
        Dim grfx As Graphics = ctrl.CreateGraphics()
        Dim Size As New SizeF
        Size = grfx.MeasureString(s, ctrl.Font)
        grfx.Dispose()
        ' The Single width is narrowed to Integer on return.
        Return Size.Width
l_exit:
        Exit Function
l_error:
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Error in function TextWidth(#)", s) & vbCrLf & Err.Description, vbExclamation)
        TextWidth = Len(s) * 7
        Resume l_exit
    End Function
    Public Function ScreenWidth() As Integer
        Return Screen.PrimaryScreen.Bounds.Width
    End Function
    Public Function ScreenHeight() As Integer
        Return Screen.PrimaryScreen.Bounds.Height
    End Function

    ''' <summary>
    ''' The four twip/pixel converters go through the compatibility library and narrow its Double
    ''' result to Integer on assignment.
    ''' </summary>
    Public Function CTwipsX(ByVal PixelsX As Integer) As Integer
        Dim xx As Double = VB6.Support.PixelsToTwipsX(PixelsX)
        CTwipsX = xx
    End Function

    Public Function CTwipsY(ByVal PixelsY As Integer) As Integer
        Dim xx As Double = VB6.Support.PixelsToTwipsY(PixelsY)
        CTwipsY = xx
    End Function

    Public Function CPixelsX(ByVal TwipsX As Integer) As Integer
        Dim xx As Double = VB6.Support.TwipsToPixelsX(TwipsX)
        CPixelsX = xx
    End Function

    Public Function CPixelsY(ByVal TwipsY As Integer) As Integer
        Dim xx As Double = VB6.Support.TwipsToPixelsY(TwipsY)
        CPixelsY = xx
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Return New String(c, count)
    End Function

    ''' <summary>
    ''' Only the first character of c is repeated.
    ''' </summary>
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        Return New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Returns the text up to the first null character and drops everything after it, even
    ''' characters that are not null; input with no null comes back whole.
    ''' </summary>
    Public Function RemoveEndingNull(ByVal sxx As String) As String
        Dim retS As String = ""
        Dim x As String
        For i As Integer = 1 To Len(sxx)
            x = Mid(sxx, i, 1)
            If x = vbNullChar Then
                Exit For
            End If
            retS += x
        Next
        Return retS
    End Function


    ''' <summary>
    ''' The overflow raised by the addition is swallowed, so i keeps its old value instead of
    ''' wrapping; Short.MaxValue plus 1 stays Short.MaxValue.
    ''' </summary>
    Public Sub incrI16(ByRef i As Short, Optional ByVal xvalue As Short = 1)
        On Error Resume Next
        i += xvalue
        On Error GoTo 0
    End Sub

    Public Sub incrI(ByRef i As Integer, Optional ByVal xvalue As Integer = 1)
        On Error Resume Next
        i += xvalue
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Compares while ignoring case and leading or trailing spaces, so " Abc" equals "abc ".
    ''' </summary>
    Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        Return LCase(Trim(s1)) = LCase(Trim(s2))
    End Function

    Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        Return LCase(Trim(s1)) <> LCase(Trim(s2))
    End Function

    ''' <summary>
    ''' Waits msec milliseconds while pumping the message loop with DoEvents, so the UI keeps
    ''' responding and other event handlers can run during the wait.
    ''' </summary>
    Public Sub pause(ByVal msec As Integer)
        PauseTimer(msec, 1)
        While PauseTimer(0, 2) = False
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Mode 1 stores the start tick and the interval in static locals; mode 2 reports True once the
    ''' interval has passed. If the tick count has moved below the start value, the wait ends at
    ''' once instead of hanging. Any other mode returns False.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static start As Integer
        Static pauseInterval As Integer
        Dim Actual As Integer

        Select Case mode
            Case 1   'start
                start = PSRVTCP1.Get_TickCount()
                pauseInterval = msec
            Case 2   'test
                Actual = PSRVTCP1.Get_TickCount()
                If start <= Actual Then
                    If Actual - start >= pauseInterval Then
                        ' Clearing the interval makes later tests return True until the next
                        ' start.
                        pauseInterval = 0
                        PauseTimer = True
                    End If
                Else
                    pauseInterval = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Creates one directory and treats error 75 as success, so an existing directory returns True.
    ''' Other errors fill errDesc, show a critical message and return False.
    ''' </summary>
    Public Function MkDirX(ByVal d As String, ByRef errDesc As String) As Boolean
        On Error GoTo l_error
MkDirX:
        MkDir(d)
        MkDirX = True
l_exit:
        Exit Function
l_error:
        If Err.Number = 75 Then            'file already exists
            MkDirX = True                  'failure is not an error
        Else
            Dim s1 As String = Format2(CStr(Err.Number), Err.Description)
            errDesc = USINGX.using2S("Fehler: # beim Versuch das Verzeichnis # zu erstellen.", s1, d)
            ShowMessageBox(errDesc, vbCritical)
        End If
        Resume l_exit
    End Function

    ''' <summary>
    ''' DoEvents runs first so pending UI work is handled before the modal box; an empty caption
    ''' falls back to the application title.
    ''' </summary>
    Public Function ShowMessageBox(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Application.DoEvents()
        If xCaption = "" Then
            ShowMessageBox = MsgBox(xText, xType, PSRVTCP1.AppTitle)
        Else
            ShowMessageBox = MsgBox(xText, xType, xCaption)
        End If
    End Function
    ''' <summary>
    ''' Lays out the message as "module:function(info)", then the error number in hex and decimal,
    ''' then the description. An errNr of 53 gives "0x35 (53)".
    ''' </summary>
    Public Sub Display_ErrMsg(ByVal errNr As Integer, ByVal errDesc As String, ByVal xModule As String, ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "")
        Dim s1 = "0x" & Hex(errNr) & " (" & CStr(errNr) & ")"
        Dim info As String = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            info += "(" & AdditionalInfo & ")"
        Else
            info += "()"
        End If
        info += vbCrLf
        info += USINGX.using1S("Fehler: #", s1) & vbCrLf
        info += errDesc
        ShowMessageBox(info, vbExclamation)
    End Sub

    ''' <summary>
    ''' Ensures a trailing backslash for joining paths; an empty string stays empty, so no root "\"
    ''' is produced.
    ''' </summary>
    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
        Else
            If Right(f, 1) = "\" Then
                Add_BS = f
            Else
                Add_BS = f & "\"
            End If
        End If
    End Function


    ''' <summary>
    ''' Deletes the file. Error 53 (file not found) returns False silently, and any other error is
    ''' shown with the file name and also returns False.
    ''' </summary>
    Public Function KillX(ByRef f As String) As Boolean
        On Error GoTo l_error
KillX:
        Kill(f)
        KillX = True
l_exit:
        Exit Function
l_error:
        Dim ErrNum As Integer = Err.Number
        Dim ErrMsg As String = Err.Description
        If ErrNum = 53 Then
            Resume l_exit
        End If
        Display_ErrMsg(ErrNum, ErrMsg, ModuleName, "KillX", f)
        Resume l_exit
    End Function

    ''' <summary>
    ''' Reads one key from an INI file. Each argument gets an explicit null terminator, and the
    ''' returned count is the length of text taken from the 256-character buffer, so longer values
    ''' are cut.
    ''' </summary>
    Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Const bufferChars As Integer = 256
        Dim Buffer As String
        Dim AnzZeichen As Integer

        Dim SectionX As String = Section & vbNullChar
        Dim SearchStringX As String = SearchString & vbNullChar
        Dim DefaultStringX As String = DefaultString & vbNullChar
        Buffer = New String(Chr(0), bufferChars)
        Dim InifileX As String = Inifile & vbNullChar
        AnzZeichen = DECLARES.GetPrivateProfileString(SectionX, SearchStringX, DefaultStringX, Buffer, bufferChars, InifileX)
        SearchIniString = Mid(Buffer, 1, AnzZeichen)
    End Function

    ''' <summary>
    ''' Checks that the file exists by opening it for shared reading and closing it at once. Error
    ''' 53 returns False, error 70 (permission denied) counts as existing, and any other error
    ''' returns False; messages appear only when DisplayErrMsg is set.
    ''' </summary>
    Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim FileHandle As Integer
        Dim s1 As String
        ' The handle is taken before the error handler is armed.
        FileHandle = FreeFile()
        On Error GoTo l_error
FileExists:
        FileOpen(FileHandle, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(FileHandle)
        Return True
l_exit:
        Exit Function
l_error:
        Select Case Err.Number
            Case 53
                If DisplayErrMsg Then ShowMessageBox(USINGX.using1S("Datei: # wurde nicht gefunden.", FileName), vbExclamation)
            Case 70
                Return True ' existing file is opened by another process
            Case Else
                If DisplayErrMsg Then
                    s1 = Format2(CStr(Err.Number), Err.Description)
                    ShowMessageBox(USINGX.using2S("Fehler: # beim Versuch die Datei: # zu öffnen.", s1, FileName), vbExclamation)
                End If
        End Select
        Resume l_exit
    End Function
    ''' <summary>
    ''' Appends s2 in parentheses only when it is not empty; callers use it to pair an error number
    ''' with its description.
    ''' </summary>
    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = USINGX.using2S("# (#)", s1, s2)
        End If
    End Function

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

    ''' <summary>
    ''' These three converters return 0 for any failed conversion, such as "300" for a Byte or
    ''' "abc", because the handler leaves the default result.
    ''' </summary>
    Public Function valB(ByVal v As String) As Byte
        On Error GoTo l_error
valHexStrB:
        valB = CByte(v)
l_exit:
        Exit Function
l_error:
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valB(#)", v), vbExclamation)
        Resume l_exit
    End Function

    Public Function valI16(ByVal v As String) As Short
        'Single , Boolean ,Decimal, String ,String Overflow
        On Error GoTo l_error
valHexStrB:
        valI16 = CShort(v)
l_exit:
        Exit Function
l_error:
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valI16(#)", v), vbExclamation)
        Resume l_exit
    End Function
    Public Function valI(ByVal v As String) As Integer
        'Single , Boolean ,Decimal, String ,String Overflow
        On Error GoTo l_error
valHexStrB:
        valI = CInt(v)
l_exit:
        Exit Function
l_error:
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valI(#)", v), vbExclamation)
        Resume l_exit
    End Function

    ''' <summary>
    ''' Reads v as hex digits by adding "&amp;H"; empty input or a bare prefix returns 0 without a
    ''' debug message. "FF" gives 255, while "100" overflows and gives 0.
    ''' </summary>
    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo l_error
valHexStrB:
        valHexStrB = CByte("&H" & v)
l_exit:
        Exit Function
l_error:
        If v = "" Or v = "&H" Then Resume l_exit
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrB(#)", v), vbExclamation)
        Resume l_exit
    End Function
    ''' <summary>
    ''' Parses v as hex into a Long first; values above Integer.MaxValue are read again with Val
    ''' before the result is narrowed to Integer, and any error returns 0.
    ''' </summary>
    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo l_error
valHexStrI:
        Dim hexStr As String = "&H" & v
        Dim lval As Long = CLng(hexStr)
        If lval > 2147483647L Then
            lval = CLng(Val(hexStr))
        End If     'Overflow!!!
        valHexStrI = lval
l_exit:
        Exit Function
l_error:
        If v = "" Or v = "&H" Then Resume l_exit
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrI(#)", v), vbExclamation)
        Resume l_exit
    End Function
    'les fonctions  date et time
    Public Function dateI() As Integer
        ' DateString gives month, day and year at fixed positions; they are reordered as yyyymmdd
        ' digits, so the Integer sorts in date order.
        Dim s As String = DateString    'mm.dd.yyyy
        dateI = valI(Mid(s, 7, 4) & Mid(s, 1, 2) & Mid(s, 4, 2))
    End Function

    ''' <summary>
    ''' Builds a German weekday abbreviation plus "dd.MM.yyyy HH:mm". The names are filled on the
    ''' first call and kept static, and slot 0 stays unused because Weekday counts Sunday as 1.
    ''' </summary>
    Public Function TagDatumZeit() As String
        Static ws(7) As String
        Static jeste As Boolean
        Dim wd As Integer
        If jeste = False Then
            jeste = True
            ws(1) = "Son"
            ws(2) = "Mon"
            ws(3) = "Die"
            ws(4) = "Mit"
            ws(5) = "Don"
            ws(6) = "Fre"
            ws(7) = "Sam"
        End If
        wd = Weekday(Now)
        TagDatumZeit = ws(wd) & ". " & VB6.Support.Format(Now, "dd.MM.yyyy HH:mm")
    End Function

    ''' <summary>
    ''' Uses the same reordering as dateI to produce "yyyy-MM-dd hh:mm:ss" text.
    ''' </summary>
    Public Function DateTimeToDB() As String
        Dim s As String = DateString    'mm.dd.yyyy
        Dim ts As String = TimeString  ' hh:nn:ss
        DateTimeToDB = Mid(s, 7, 4) & "-" & Mid(s, 1, 2) & "-" & Mid(s, 4, 2) & " " & ts
    End Function

    Public Function DateGR() As String
        DateGR = VB6.Support.Format(Now, "dd.MM.yyyy")
    End Function

    ''' <summary>
    ''' Left-pads with zeros to exactly stellen characters; longer values keep only their rightmost
    ''' digits. str0(7, 3) is "007" and str0(1234, 2) is "34".
    ''' </summary>
    Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        str0 = Right(StringS("0", stellen) & x, stellen)
    End Function
    ''' <summary>
    ''' Applies the same padding to uppercase hex; negative Integers give Hex's two's-complement
    ''' digits, so hex0(-1, 8) is "FFFFFFFF".
    ''' </summary>
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function
    Public Function hex0L(ByVal x As Long, ByVal stellen As Integer) As String
        hex0L = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Decodes dLen hex pairs from the start of str into tBuf from idx onward; a pair that fails to
    ''' parse writes 0.
    ''' </summary>
    Public Sub Insert_HexAscii(ByVal idx As Integer, ByVal dLen As Integer, ByVal str As String, ByRef tBuf() As Byte)
        Dim k As Integer = 1
        For i As Integer = 1 To dLen
            tBuf(idx) = valHexStrB(Mid(str, k, 2))
            idx += 1
            k += 2
        Next
    End Sub

    ''' <summary>
    ''' Writes the four bytes of value low byte first by walking the eight hex digits from the
    ''' right; &amp;H01020304 becomes 04 03 02 01.
    ''' </summary>
    Public Sub Insert_Int32LoHi(ByVal value As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim s As String = hex0(value, 8)
        For i As Integer = 7 To 1 Step -2
            Dim ss As String = Mid(s, i, 2)
            Buffer(idx) = Val("&H" & ss)
            idx += 1
        Next
    End Sub

    Public Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByVal sBuf() As Byte, ByRef tBuf() As Byte)
        For i As Integer = 0 To dLen - 1
            tBuf(idx) = sBuf(i)
            idx += 1
        Next
    End Sub
    ''' <summary>
    ''' Writes the serial number high byte first, the opposite order to Insert_Int32LoHi;
    ''' Extract_DeviceSNr reads the same four bytes back.
    ''' </summary>
    Public Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim s As String = hex0(DeviceSNr, 8)
        For i As Integer = 1 To 8 Step 2
            Dim ss As String = Mid(s, i, 2)
            Buffer(idx) = valHexStrB(ss)
            idx += 1
        Next
    End Sub
    ''' <summary>
    ''' Joins four bytes from idx as eight hex digits, high byte first, and parses them with
    ''' valHexStrI.
    ''' </summary>
    Public Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim s As String = ""
        For i As Integer = idx To idx + 3
            Dim s1 As String = hex0(Buffer(i), 2)
            s += s1
        Next
        Extract_DeviceSNr = valHexStrI(s)
    End Function

    ''' <summary>
    ''' Returns seconds since the Unix epoch, and earlier dates give 0. The mask keeps the low 32
    ''' bits and the Xor/subtract pair sign-extends them, so 2147483648 becomes -2147483648 and
    ''' 4294967301 wraps to 5.
    ''' </summary>
    Public Function Set_DateTimeS_1970(ByVal dt As Date) As Integer
        Dim dt1970 As Date = "1970-01-01 00:00:00"
        Dim l As Long = DateDiff(DateInterval.Second, dt1970, dt)
        If l < 0 Then
            Set_DateTimeS_1970 = 0
        Else
            Set_DateTimeS_1970 = CInt(((l And &HFFFFFFFFL) Xor &H80000000L) - &H80000000L)
        End If
    End Function

    ''' <summary>
    ''' Turns each pair of hex digits into one byte; "0A1B" gives {10, 27}, and a pair that fails to
    ''' parse gives 0.
    ''' </summary>
    Public Function HexAsciiToByteArray(ByVal sHexData As String) As Byte()
        Dim l As Integer = sHexData.Length
        Dim bArray((l \ 2) - 1) As Byte
        Dim idx As Integer = 0
        Dim s1 As String
        For i As Integer = 1 To l Step 2
            s1 = Mid(sHexData, i, 2)
            bArray(idx) = valHexStrB(s1)
            idx += 1
        Next
        Return bArray
    End Function
    ''' <summary>
    ''' Writes four bytes from bIndex as dotted decimal text.
    ''' </summary>
    Public Function ByteArrayToIP(ByVal bArray() As Byte, ByVal bIndex As Integer) As String
        Dim s As String = ""
        For i As Integer = bIndex To bIndex + 3
            If s = "" Then
                s = CStr(bArray(i))
            Else
                s += "." & CStr(bArray(i))
            End If
        Next
        Return s
    End Function
    ''' <summary>
    ''' Reads two bytes high byte first; {1, 2} gives 258.
    ''' </summary>
    Public Function ByteArrayToInt16(ByVal bArray() As Byte, ByVal bIndex As Integer) As Integer
        Return bArray(bIndex + 0) * 256 + bArray(bIndex + 1)
    End Function
    ''' <summary>
    ''' Reads the first four hex digits as a 16-bit value stored low byte first; "3412" gives
    ''' &amp;H1234, which is 4660.
    ''' </summary>
    Public Function valH4LoHi(ByVal retinfo As String) As Integer
        Dim wBA(1) As Byte
        Dim idx As Integer = 0
        For i As Integer = 1 To 4 Step 2
            wBA(idx) = valHexStrB(Mid(retinfo, i, 2))
            idx += 1
        Next
        valH4LoHi = wBA(1) * 256 + wBA(0)
    End Function

    ''' <summary>
    ''' Pads to stellen hex digits, then emits the digit pairs from the right, which reverses the
    ''' byte order; hex0LoHi(&amp;H1234, 4) is "3412".
    ''' </summary>
    Public Function hex0LoHi(ByVal x As Integer, ByVal stellen As Integer) As String
        Dim s As String = Right(StringS("0", stellen) & Hex(x), stellen)
        Dim sx As String = ""
        For i = Len(s) - 1 To 1 Step -2
            sx += Mid(s, i, 2)
        Next
        hex0LoHi = sx
    End Function

    ''' <summary>
    ''' Reverses the byte order of an eight-digit hex value and returns it as a signed Integer.
    ''' "01000000" is read, rewritten as "00000001" and gives 1.
    ''' </summary>
    Public Function valH8ILoHi(ByVal v As String) As Integer
        Dim ival As Integer = valHexStrI(v)
        v = hex0LoHi(ival, 8)
        On Error GoTo l_error
valHex8ILoHi:
        Dim hexStr As String = "&H" & v
        Dim lval As Long = CLng(hexStr)
        If lval > 2147483647L Then
            lval = CLng(Val(hexStr))
        End If     'Overflow!!!
        ' The mask and the subtraction of 2^32 map values from &H80000000 upward onto the negative
        ' Integer range.
        lval = lval And &HFFFFFFFFL
        If lval > 2147483647L Then lval -= 4294967296L
        valH8ILoHi = CInt(lval)
l_exit:
        Exit Function
l_error:
        If v = "" Then Resume l_exit
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valH8ILoHi(#)", v), vbExclamation)
        Resume l_exit
    End Function

    Public Function valHexStrLoHiL(ByVal hxLoHi As String) As Long
        Return valHexStrL(HexStringHiLo(hxLoHi))
    End Function
    ''' <summary>
    ''' Reverses the order of hex digit pairs, turning "78563412" into "12345678"; input of odd
    ''' length and empty input come back unchanged.
    ''' </summary>
    Public Function HexStringHiLo(ByVal hxLoHi As String) As String
        Dim s As String = ""
        Dim l As Integer = hxLoHi.Length
        If l Mod 2 = 1 Or l = 0 Then
            Return hxLoHi
        End If
        l -= 1
        For i As Integer = l To 1 Step -2
            s += Mid(hxLoHi, i, 2)
        Next
        Return s
    End Function

    Public Function valHexStrL(ByVal v As String) As Long
        On Error GoTo l_error
valHexStrL:
        valHexStrL = CLng("&H" & v)
l_exit:
        Exit Function
l_error:
        If v = "" Then Resume l_exit
        If PSRVTCP1.DO_DEBUGMODE Then MsgBox(USINGX.using1S("Overflow in function valHexStrL(#)", v), vbExclamation)
        Resume l_exit
    End Function

    ''' <summary>
    ''' Formats a count of seconds as "mm:ss" under an hour, "hh:mm:ss" under a day and "dT
    ''' hh:mm:ss" beyond that. 125 gives "02:05", 3725 gives "01:02:05" and 90061 gives "1T
    ''' 01:01:01".
    ''' </summary>
    Public Function TimeStr60(ByVal l As Long) As String
        Dim i As Integer = CInt(l And &HFFFFFFFF)
        Dim sek As Integer = i Mod 60
        Dim min60 As Integer = i \ 60
        Dim std As Integer
        Dim s As String
        Dim tag As Integer
        If min60 < 60 Then
            s = str0(min60, 2) & ":" & str0(sek, 2)
        Else
            If min60 < 24 * 60 Then
                std = min60 \ 60
                min60 = min60 Mod 60
                s = str0(std, 2) & ":" & str0(min60, 2) & ":" & str0(sek, 2)
            Else
                std = min60 \ 60
                tag = std \ 24
                std = std Mod 24
                min60 = min60 Mod 60
                s = CStr(tag) & "T " & str0(std, 2) & ":" & str0(min60, 2) & ":" & str0(sek, 2)
            End If
        End If
        TimeStr60 = s
    End Function

    ''' <summary>
    ''' Decodes hex pairs into characters, turning "4142" into "AB"; empty input gives "" and input
    ''' of odd length comes back unchanged.
    ''' </summary>
    Public Function Hex2StringToString(ByVal h2 As String) As String
        Dim s As String = ""
        Dim s2 As String
        Dim l As Integer = Len(h2)
        If l = 0 Then Return ""
        If l Mod 2 = 1 Then Return h2
        Dim c As Byte
        For i As Integer = 1 To l Step 2
            s2 = Mid(h2, i, 2)
            c = CByte("&H" & s2)
            s += Chr(c)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Writes two uppercase hex digits per byte, with dots between bytes when asked; {1, 171} gives
    ''' "01AB", or "01.AB" with dots.
    ''' </summary>
    Public Function ByteArrayToHexAscii(ByVal bData() As Byte, Optional ByVal InsertDots As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder
        Dim l As Integer = bData.Length
        For i = 0 To l - 1
            sb.Append(hex0(bData(i), 2))
            If InsertDots Then
                If i < l - 1 Then sb.Append(".")
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Keeps only the low eight bits of each character's Asc value; empty input gives an empty
    ''' array rather than Nothing.
    ''' </summary>
    Public Function StringToByteArray(ByVal s As String) As Byte()
        Dim A() As Byte = {}
        Dim l As Integer = s.Length
        If l = 0 Then Return A
        ReDim A(l - 1)
        For i As Integer = 1 To l
            A(i - 1) = CByte(Asc(Mid(s, i, 1)) And 255)
        Next
        Return A
    End Function
    Public Function StringToHexAscii(ByVal s As String) As String
        Return ByteArrayToHexAscii(StringToByteArray(s))
    End Function

    Public Function IpToString4Hex(ByVal ip As String) As String
        Dim s As String
        On Error GoTo l_error
IpToString4Hex:
        Dim epos As Integer
        Dim spos As Integer = 1
        epos = InStr(spos, ip, ".")
        s = hex0(Val(Mid(ip, spos, epos - spos)), 2)
        spos = epos + 1
        epos = InStr(spos, ip, ".")
        s += hex0(Val(Mid(ip, spos, epos - spos)), 2)
        spos = epos + 1
        epos = InStr(spos, ip, ".")
        s += hex0(Val(Mid(ip, spos, epos - spos)), 2)
        spos = epos + 1
        ' The last octet runs to the end of the string, so it needs no closing dot.
        s += hex0(Val(Mid(ip, spos)), 2)
l_exit:
        Return s
l_error:
        s = New String("0"c, 8)
        Resume l_exit
    End Function

    ''' <summary>
    ''' Adds a double quote at either end only where one is missing; empty input and a lone quote
    ''' both become a pair of quotes.
    ''' </summary>
    Public Function AddChr34(ByVal s As String) As String
        If Left(s, 1) <> """" Then s = """" & s
        If Len(s) = 1 OrElse Right(s, 1) <> """" Then s &= """"
        Return s
    End Function

    Public Function CheckIfDirectoryExists(ByVal d As String) As Boolean
        Return System.IO.Directory.Exists(d)
    End Function

    ''' <summary>
    ''' Seconds since 1970 as "dd.MM.yyyy HH:mm:ss".
    ''' </summary>
    Public Function Get_CurrentDateTimeS_1970(ByVal SecondsSince1970 As Long) As String
        Return VB6.Support.Format(DateAdd(DateInterval.Second, CDbl(SecondsSince1970), #1/1/1970#), "dd.MM.yyyy HH:mm:ss")
    End Function

    ''' <summary>
    ''' Shown only in debug mode; otherwise the answer is Cancel.
    ''' </summary>
    Public Function MsgBox1(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        If Not PSRVTCP1.DO_DEBUGMODE Then Return MsgBoxResult.Cancel
        Return ShowMessageBox(s, x, xCaption)
    End Function

    ''' <summary>
    ''' Once program start-up is done, the text is also passed with 12 to the form's AddToText, and
    ''' it is then shown as a message only in debug mode.
    ''' </summary>
    Public Function MsgBoxDbg(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        If PSRVTCP1.InitProgramDone Then pservtcpF.AddToText(s, 12)
        Return MsgBox1(s, x, xCaption)
    End Function

End Module
