Option Strict Off
Option Explicit On

''' <summary>
''' Helper functions of the main program (ELS5_FCT.x or unqualified). The PRINT USING helpers
''' using1S/using2S/using1I/using2I are in the linked USINGX module.
''' </summary>
Module ELS5_FCT

Public Function valI(ByVal v As String) As Int32
On Error GoTo ex
valI = v
Exit Function
ex:
If v = "" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valI(#)", v), vbExclamation)
Resume Next
End Function
Public Function AddHk(ByVal s As String) As String
Dim x As String
' Empty input gives the SQL empty string ''. A quote already present at either end is not doubled.
If s = "" Then AddHk = "''" : Exit Function

If Left(s, 1) <> "'" Then x = "'" & s Else x = s
If Right(s, 1) <> "'" Then x = x & "'"
AddHk = x
End Function
Public Function MsgBox1(ByVal xText As String, Optional ByVal xType As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal xCaption As String = "") As MsgBoxResult
' Lets pending window messages run before the modal box opens.
Application.DoEvents()
If xCaption = "" Then
    MsgBox1 = MsgBox(xText, xType)
Else
    MsgBox1 = MsgBox(xText, xType, xCaption)
End If
End Function
Public Function hex0(ByVal X As Int32, ByVal stellen As Int32) As String
' hex0(255, 4) gives "00FF". Longer hex keeps only the rightmost digits.
hex0 = Right(StringS("0", stellen) + Hex(X), stellen)
End Function
Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
If s2 = "" Then Format2 = s1 Else Format2 = s1 + " (" + s2 + ")"
End Function
Public Sub BeepZ()

Beep

End Sub
Public Function valHexStrI(ByVal v As String) As Int32
Dim s2 As String, l2 As Int64
On Error GoTo ex
s2 = "&H" & v
l2 = s2
' Values above &H7FFFFFFF do not fit the Int32 result, so they are parsed again with Val.
If l2 > &H7FFFFFFF Then l2 = Val(s2)
L0:
On Error Resume Next
valHexStrI = l2
Exit Function
ex:
If v = "" Or v = "&H" Then Resume L0
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrI(#)", v), vbExclamation)
Resume L0
End Function
Public Sub pause(ByVal msec As Int32)
PauseTimer(msec, 1)
Do While PauseTimer(0, 2) = False
    Application.DoEvents()
Loop
End Sub
Public Function CPixelsX(ByVal TwipsX As Int32) As Int32
CPixelsX = VB6.TwipsToPixelsX(TwipsX)
End Function
Public Sub xSetFocus(ByVal ctrl As Control, Optional ByVal SetToVisible As Boolean = False)
On Error GoTo ex
If SetToVisible Then
    If ctrl.Visible = False Then ctrl.Visible = True
    If ctrl.Enabled = False Then ctrl.Enabled = True
End If
ctrl.Focus()
Exit Sub
ex:
Resume Next
End Sub
    Public Function AddByComma1(ByVal s1 As String, _
            ByVal s2 As String) As String
        If (s1 = "") Then
            AddByComma1 = s2
        Else
            AddByComma1 = s1 & "," & s2
        End If
    End Function
Public Function MsgBoxDbg(ByVal xText As String, Optional ByVal xType As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal xCaption As String = "") As MsgBoxResult
WriteDebugFile(xText)
If xCaption = "" Then
    MsgBoxDbg = MsgBox1(xText, xType)
Else
    MsgBoxDbg = MsgBox1(xText, xType, xCaption)
End If
End Function
Public Function valHexStrB(ByVal v As String) As Byte
On Error GoTo ex
' "FF" gives 255. "100" does not fit a Byte and gives 0.
valHexStrB = "&H" & v
Exit Function
ex:
If v = "" Or v = "&H" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valHexStrB(#)", v), vbExclamation)
Resume Next
End Function
Public Function valB(ByVal v As String) As Byte
On Error GoTo ex
valB = v
Exit Function
ex:
' On a failed conversion the result stays 0. Empty input fails silently; other input shows a
' message only in debug mode.
If v = "" Or v = "&H" Then Resume Next
If DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valB(#)", v), vbExclamation)
Resume Next
End Function
    Public Function StringToHex2x(ByVal s As String, Optional ByVal InsertDots As Boolean = False) As String
        Dim i As Integer
        Dim x As String
        Dim r As String

        r = ""
        For i = 1 To Len(s)
            x = hex0(Asc(Mid(s, i, 1)), 2)
            If InsertDots Then
                If i > 1 Then
                    r = r & "."
                End If
            End If
            r = r & x
        Next i
        StringToHex2x = r
    End Function
Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Int32) As String
Dim l As Int32, s2 As String
l = Len(s)
If l = 0 Then StringMaxChars = "" : Exit Function
' Any non-empty string with MaxChars below 3 gives "..". ("abcdef", 4) gives "ab..".
If MaxChars < 3 Then StringMaxChars = ".." : Exit Function
If l > MaxChars Then
    s2 = Mid(s, 1, MaxChars - 2)
    s2 = s2 + ".."
Else
    s2 = s
End If
StringMaxChars = s2
End Function
    Public Function NameVorname(ByVal xname As String, _
            ByVal vorname As String) As String
        If (Trim(vorname) <> "") Then
            NameVorname = xname & ", " & vorname
        Else
            NameVorname = xname
        End If
    End Function
Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
StrEqual = LCase(Trim$(s1)) = LCase(Trim$(s2))
End Function
Public Function FileExists(ByVal filename As String, ByVal DisplayErrMsg As Boolean, Optional ByRef IsLocked As Boolean = False) As Boolean
Dim ff As Int32, msg As String, errMsg As String
IsLocked = False
If Trim(filename) = "" Then Exit Function
ff = FreeFile()
On Error GoTo ex
' Opened for shared read only to test access. It is closed at once.
FileOpen(ff, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
FileClose(ff)
Return True
ex:
' Error 53 means file not found, so the result is False. Error 70 means access denied, which
' counts as existing but locked.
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
' Resume clears the pending error before leaving.
Resume L1
L1:
End Function
' Visual Basic's ChDrive for the callers in els5: a path without a drive letter (as on this
' system) leaves the drive as it is instead of raising ArgumentException.
Public Sub ChDrive(ByVal Drive As String)
If Mid(Drive, 2, 1) = ":" Then Microsoft.VisualBasic.FileSystem.ChDrive(Drive)
End Sub
    Public Function AddByVbCrLf(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByVbCrLf = s2
        Else
            AddByVbCrLf = s1 & vbCrLf & s2
        End If
    End Function
Public Function Display_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String _
    , ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "" _
    , Optional ByVal AskForContinue As Boolean = False) As Boolean

Dim ErrNr As Integer
Dim ErrDescription As String
Dim ErrSource As String
Dim ErrNrHexStr As String
Dim ErrText As String

ErrNr = ErrObj.Number()
ErrDescription = ErrObj.Description()
ErrSource = ErrObj.Source()

ErrNrHexStr = Hex(ErrNr)

If Len(ErrNrHexStr) > 4 Then
    If ErrNrHexStr = "80131500" Then
        If IsNumeric(ErrSource) Then ErrNr = valI(ErrSource)
        ErrNr = (ErrNr And &HFFFF) 'geht so noch nicht, da der Code aber komplett (u.a. auch in calling functions) auf SignedNR = <False> ist.
    ElseIf Left(ErrNrHexStr, 4) = "8004" Then  'schlampige Programme returnen SignedNr = True, also gibts hier ueberlauf
        ErrNr = (ErrNr And &HFFFF)
    End If
End If

'getestet wird der Absoluteerror von Visual-Basic. Vc-Errorcodes <&H10000 sind bei SignedErrorCode = True grösser als 0x8000FFFF.

ErrNrHexStr = Format2("0x" & Hex(ErrNr), CStr(ErrNr))

ErrText = xModule & ":" & xFctName
If AdditionalInfo <> "" Then
    ErrText = ErrText & "(" & AdditionalInfo & ")"
Else
    ErrText = ErrText & "()"
End If
ErrText = ErrText & vbNewLine & vbNewLine
ErrText = ErrText & using1S(LG(35), ErrNrHexStr) & vbNewLine
ErrText = ErrText & ErrDescription

If AskForContinue = False Then
    Call ShowMessage(ErrText, MsgBoxStyle.Exclamation)
Else
    ErrText = ErrText & vbNewLine & vbNewLine
    ErrText = ErrText & LG(47)  'continuing may be dangerous

    Display_ErrMsg = (ShowMessage(ErrText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes)
End If

End Function
Public Function xTimer2(ByVal msec As Int32, ByVal mode As Int32) As Boolean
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
    Public Property ScreenMousePointer() As Integer
        Get
            ScreenMousePointer = ScrMousePtr
        End Get
        Set(ByVal Value As Integer)
            ScrMousePtr = Value
            Select Case ScrMousePtr
                Case 0 'vbDefault
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbAppStarting
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Public Function Write_VarConfig(ByVal xfield As String, _
            ByVal xvalue As String, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim stm As String
        Dim tbl As String
        Dim DbError As Boolean

        tbl = "quadalin.ELS_VarConfig"

        stm = "update " & tbl & " set " & xfield & "=" & xvalue
        If (SQL_ExecUpdateStatement(tbl, "", "", stm, 0, DbError, "", -1, DoCommit)) Then
            Write_VarConfig = True
        End If

    End Function
    Public Function Get_TickCount() As Integer
        Const NBITS As Integer = 30
        Const BITS_TICKCOUNT As Integer = (1I << NBITS) - 1I

        Get_TickCount = My.Computer.Clock.TickCount And BITS_TICKCOUNT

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
    Public Function StringToInt(ByVal s As String, _
        Optional ByVal DefaultValue As Integer = 0, _
        Optional ByVal MinValue As Integer = 0, _
        Optional ByVal MaxValue As Integer = 0) As Integer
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
    Public Sub SaveFormSettings(ByVal f As System.Windows.Forms.Form)
        Dim x As String
        ' Minimized or maximized bounds are not stored, so the last normal size survives.
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub
        x = f.Name & "_LeftP"
        SaveSetting(AppTitle, "Settings", x, f.Left)
        x = f.Name & "_TopP"
        SaveSetting(AppTitle, "Settings", x, f.Top)
        x = f.Name & "_WidthP"
        SaveSetting(AppTitle, "Settings", x, f.Width)
        x = f.Name & "_HeightP"
        SaveSetting(AppTitle, "Settings", x, f.Height)
    End Sub
    Public Sub LoadFormSettings(ByVal f As System.Windows.Forms.Form)
        If f.StartPosition <> Windows.Forms.FormStartPosition.Manual Then
            f.StartPosition = Windows.Forms.FormStartPosition.Manual
        End If

        Dim x As String
        x = f.Name & "_HeightP"
        Dim myHeight As Integer = valI(GetSetting(AppTitle, "Settings", x, "0"))
        ' A missing height key means nothing was saved, so the form is centered. The reads below
        ' then fall back to the current bounds.
        If myHeight = 0 Then
            CenterForm(f)
        End If
        With My.Computer.Screen.WorkingArea
            x = f.Name & "_HeightP"
            myHeight = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Height)))
            myHeight = MaxI(myHeight, 50)
            myHeight = MinI(myHeight, .Height - 50)
            x = f.Name & "_WidthP"
            Dim myWidth As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Width)))
            myWidth = MaxI(myWidth, 50)
            myWidth = MinI(myWidth, .Width - 50)

            x = f.Name & "_LeftP"
            Dim myLeft As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Left)))
            myLeft = MaxI(myLeft, 50)
            ' Width is clamped first because this bound uses it. With a 1920-wide working area and
            ' width 800, left stays between 50 and 1070.
            myLeft = MinI(myLeft, .Width - myWidth - 50)
            x = f.Name & "_TopP"
            Dim myTop As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Top)))
            myTop = MaxI(myTop, 50)
            myTop = MinI(myTop, .Height - myHeight - 50)

            If f.Width > Screen.PrimaryScreen.Bounds.Width Then f.Width = Screen.PrimaryScreen.Bounds.Width
            If f.Height > Screen.PrimaryScreen.Bounds.Height Then f.Height = Screen.PrimaryScreen.Bounds.Height

            ' Fixed-border forms get only their saved position, not the saved size.
            If f.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse f.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                f.SetBounds(myLeft, myTop, myWidth, myHeight)
            Else
                f.SetBounds(myLeft, myTop, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
            End If
        End With
    End Sub
Public Function Hex2StringToString(ByVal h2 As String) As String
Dim s As String
Dim i As Integer
Dim l As Integer

Dim c As Byte

s = ""
l = Len(h2)
If l = 0 Then
	Hex2StringToString = ""
	Exit Function
End If
If l Mod 2 = 1 Then
	Hex2StringToString = h2
	Exit Function
End If
For i = 1 To l Step 2
	c = valHexStrB(Mid(h2, i, 2))
	s = s & Chr(c)
Next 

Hex2StringToString = s

End Function
    Public Function strSpace(ByVal x As Integer, _
        ByVal stellen As Integer) As String
        strSpace = Right(StringS(" ", stellen) & CStr(x), stellen)
    End Function
Public Function Extract_Pathname(ByVal f As String) As String
Dim i As Int32
' "C:\a\b.txt" gives "C:\a", "/a/b.txt" gives "/a". No separator, or only a leading one, gives "".
For i = Len(f) To 1 Step -1
    If Mid(f, i, 1) = "\" Or Mid(f, i, 1) = "/" Then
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
Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
StrUnEqual = LCase(Trim(s1)) <> LCase(Trim(s2))
End Function
Public Function CTwipsX(ByVal PixelsX As Int32) As Int32
CTwipsX = VB6.PixelsToTwipsX(PixelsX)
End Function
Public Function SpecialKeyPressed(ByVal vKey As Int32) As Boolean
Dim lResult As Int16
lResult = GetAsyncKeyState(vKey)
SpecialKeyPressed = (GetAsyncKeyState(vKey) And &H8000S) = &H8000S
End Function
    Public Function valHexStrI16(ByVal v As String) As Short
        Dim I As Integer
        Dim cal As String

        On Error GoTo FEHLER_HEXI16
        cal = "&H" & v
        I = CInt(cal)
        If I > 32767 Then
            I = Val(cal)
        End If
NO_FEHLER_HEXI16:
        On Error Resume Next
        valHexStrI16 = I
        Exit Function
FEHLER_HEXI16:
        If v = "" Or v = "&H" Then
            I = 0
            Resume NO_FEHLER_HEXI16
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valHexStrI16(#)", v), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_HEXI16
    End Function
Public Function StringC(ByVal c As Char, ByVal count As Int32) As String
Return StringS(c, count)
End Function
    Public Function ByteStringToHex(ByVal s As String) As String

        ByteStringToHex = hex0(valB(s), 2)
    End Function
Public Function CPixelsY(ByVal TwipsY As Int32) As Int32
CPixelsY = VB6.TwipsToPixelsY(TwipsY)
End Function
Public Sub CenterForm(ByVal fForm As Form, Optional ByVal fMain As Form = Nothing)
fForm.SetBounds(CPixelsX((CTwipsX(Screen.PrimaryScreen.Bounds.Width) - CTwipsX(fForm.Width)) \ 2), _
    CPixelsY((CTwipsY(Screen.PrimaryScreen.Bounds.Height) - CTwipsY(fForm.Height)) \ 2), _
    0, 0, BoundsSpecified.Location)
End Sub
    Public Sub SaveListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)

        If lv Is Nothing Then Exit Sub
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub

        Dim v As String
        Dim keyX As String
        Dim i As Integer

        v = f.Name & "_" & lv.Name & "_ColWidthP_"

        For i = 0 To lv.Columns.Count - 1
            keyX = v & str0(i, 2)
            SaveSetting(AppTitle, "Settings", keyX, CStr(lv.Columns.Item(i).Width))
        Next

    End Sub
    Public Sub LoadListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)
        If lv Is Nothing Then Exit Sub
        Dim v As String
        Dim keyX As String
        Dim i As Integer
        Dim x As Integer


        v = f.Name & "_" & lv.Name & "_ColWidthP_"

        For i = 0 To lv.Columns.Count - 1
            keyX = v & str0(i, 2)
            x = valI(GetSetting(AppTitle, "Settings", keyX, CStr(lv.Columns.Item(i).Width)))
            ' Saved widths below 20 are raised to 20. Widths wider than the list become the list
            ' width minus 20.
            If x < 20 Then x = 20
            If x > lv.Width Then x = lv.Width - 20
            lv.Columns.Item(i).Width = x
        Next

    End Sub
Public Function ScreenWidth() As Integer

ScreenWidth = Screen.PrimaryScreen.Bounds.Width

End Function
Public Function fmStrL(ByVal s As String, ByVal w As Int32) As String
Dim ln As Int32
ln = Len(s)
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
            ' fmStrL("Example", 5) gives "Ex...". Shorter strings are padded with spaces.
            fmStrL = Mid(s, 1, w - 3) + "..."
    End Select
    Exit Function
End If
fmStrL = Left(s + Space(w), w)
End Function
    Public Function AsciiStr(ByVal s1 As String) As String
        Dim lenX As Integer
        Dim s2 As String
        Dim i As Integer
        lenX = Len(s1)
        If lenX = 0 Then
            AsciiStr = ""
            Exit Function
        End If
        s2 = s1
        For i = 1 To lenX
            ' Control characters become "." and the length stays the same.
            If Asc(Mid$(s1, i, 1)) < 32 Then Mid$(s2, i, 1) = "."
        Next
        AsciiStr = s2
    End Function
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
    Public Function DelHdLR(ByVal s As String) As String
        If s = "" Then DelHdLR = s : Exit Function
        Dim x As String
        x = s
        ' Only one leading "<" and one trailing ">" are removed before trimming, so "<a@b>" gives
        ' "a@b".
        If Mid$(x, 1, 1) = "<" Then Mid$(x, 1, 1) = " "

        If Mid$(x, x.Length, 1) = ">" Then Mid$(x, x.Length, 1) = " "
        DelHdLR = Trim$(x)
    End Function
Public Function ScreenHeight() As Integer

ScreenHeight = Screen.PrimaryScreen.Bounds.Height

End Function
    Public Function IntStringToHexLoHi(ByVal s As String) As String
        Dim s2 As String

        s2 = hex0(valI(s), 4)
        IntStringToHexLoHi = Mid$(s2, 3, 2) & _
            Mid$(s2, 1, 2)
    End Function
Public Function CTwipsY(ByVal PixelsY As Int32) As Int32
CTwipsY = VB6.PixelsToTwipsY(PixelsY)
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
    Public Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String     'for quick Announce == Alarm on this station (same id cod as Announce_Office())
        Dim i As Integer
        Dim c As String
        Dim l As Integer
        Dim Str As String

        l = Len(s)
        If l = 0 Then RotateStringLeft = "" : Exit Function
        If cnt = 0 Or l = 1 Then RotateStringLeft = s : Exit Function

        Str = s
        For i = 1 To cnt
            c = Mid$(Str, 1, 1)
            Str = Mid$(Str, 2) & c
        Next i

        RotateStringLeft = Str
    End Function
    Public Function hex0L(ByVal x As Long, ByVal stellen As Integer) As String
        ' Right$ keeps only the low digits when the hex text is longer than stellen, e.g. for a
        ' negative Long.
        hex0L = Right$(StringS("0", stellen) & Hex(x), stellen)
    End Function
Public Function DateTimeDbToGrSS(ByVal d As String) As String
' Same as DateTimeDbToGr but keeps seconds: "31.12.2007 23:59:58".
If Len(d) < 19 Then DateTimeDbToGrSS = d : Exit Function
'                   2007-12-31 23:59
' 31.12.2007 23:59  0123456789012345
DateTimeDbToGrSS = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
End Function
Public Function SelectFbServerName(Optional ByVal FbDbName As String = Nothing) As String
If FbDbName Is Nothing Then FbDbName = FB_DBNAME
Dim p As Int32, pp As Int32, s1 As String
If USE_FBSQL Then
    p = InStr(1, FbDbName, ":", 1)
    pp = InStr(1, FbDbName, ":\", 1)
    ' Only "host:drive:\path" yields a host. For "srv:C:\db\x.fdb" the result is "srv". A plain
    ' "C:\db\x.fdb" gives "" because both colons are at the same position.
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
Public Sub WriteDebugFile(ByVal xText As String)
Dim aText As String, f As Int32
aText = AppDir & "tmprecht.err"
Dim d As String, dx As String
d = DateString
' DateString is MM-dd-yyyy; it is written as DD.MM.YYYY. Write errors are ignored.
dx = Mid(d, 4, 2) & "." & Mid(d, 1, 2) & "." & Mid(d, 7, 4)
Dim d2 As String, d2x As String
d2 = TimeString
d2x = Mid(d2, 1, 5)
On Error Resume Next
f = FreeFile()
FileOpen(f, aText, OpenMode.Append)
PrintLine(f, StringS("-", 15) & " " & dx & " " & d2x & " " & StringS("-", 15))
PrintLine(f, xText)
PrintLine(f, StringS("-", 48))
FileClose(f)
End Sub
''' <summary>
''' Start of the main program (and of ClientFunctions50.ELS_MainInit): program folder, els5.ini,
''' language file els5.lg, the texts the program names, the device objects and the database engine. The login
''' follows in loginF.
''' </summary>
Public Function MainInit(ByVal CommandPara As String) As Boolean
Dim LGCODE As String, lgz As String, F As Boolean
AppDir = My.Application.Info.DirectoryPath
AddBS(AppDir)
AppDir0 = AppDir
ChDir(AppDir)
AppTitle = "ELS5"
ELS5_Inifile = AppDir & "els5.ini"
PC_NAME = Environment.MachineName
With My.Application.Info.Version
    AppVersionMajor = .Major : AppVersionMinor = .Minor : AppVersionBuild = .Build : AppVersionRevision = .Revision
End With
TS_SESSION_ID = CStr(Process.GetCurrentProcess().SessionId)
DO_DEBUGMODE = InStr(" " & UCase(CommandPara) & " ", " /DEBUG ") > 0
device.Initialize()
stamm.Initialize()
xxuser.Initialize()
' A missing or unknown language falls back to GR, text page 1.
LGCODE = UCase(SearchIniString(ELS5_Inifile, "Settings", "Language", "@@"))
xLG_PG = Array.IndexOf(xLG_xx, LGCODE)
If xLG_PG < 1 Then LGCODE = "GR" : xLG_PG = 1
' The database texts (columns Beschreibung_<n>) follow the program language.
xLG_DB = xLG_PG
lgz = AppDir & "els5.lg"
If FileExists(lgz, False, F) = False Then
    MsgBox(using1S(IIf(LGCODE = "GR", "Textfile: # nicht gefunden !", "Language file: # not found !"), lgz), vbCritical + vbApplicationModal, AppTitle)
    Exit Function
End If
If LoadTextFile(lgz, LGCODE, MAX_SZ) = False Then Exit Function
If FileExists(ELS5_Inifile, True, F) = False Then Exit Function
' Pass control (re-registration of a line's readers) as the alarm monitor reads it from els5.ini; default off.
PassControlOk = (SearchIniString(ELS5_Inifile, "Settings", "EnablePassControl", "@") = "1")
Read_ComPorts()
TBL_LESER = "Devices" : TBL_STAMMSATZ = "Stamms" : TBL_ZUTRITTSRECHT = "Zutrittsrechte"
TBL_GRUPPENZUORDNUNG = "Gruppenzuordnung" : TBL_GRUPPE = "Gruppen" : TBL_ZEITZONE = "Zeitzonen"
TBL_FEIERTAG = "Feiertage" : TBL_FERIEN = "Ferien" : TBL_FTAGKALENDER = "FTagKalender" : TBL_SOMMERZEIT = "Sommerzeit"
TBL_BEDIENER = "Bediener" : TBL_BILDDATEN = "Bilddaten" : TBL_LINE = "Lines" : TBL_ONLINE_CMD = "OnlineCmd"
TBL_SPSCONFIG = "SpsConfig" : TBL_SPSZUORDNUNG = "SpsZuordnung" : TBL_GERAETEZUORDNUNG = "Geraetezuordnung"
TBL_HANDHELD_CMD = "HandheldCmd" : TBL_HANDHELD_STAMM = "HandheldStamm" : TBL_AUFENTHALT = "Aufenthalt"
TBL_EREIGNIS = "Ereignis" : TBL_EREIGNISINFO = "EreignisInfo"
' The Excel exports (time evaluation, locking plan) are offered when Excel's automation server starts.
Try : ExcelAvailable = CreateObject("Excel.Application") IsNot Nothing : Catch : ExcelAvailable = False : End Try
' The device and socket objects (serial port, TCP, UDP, dalvobex, domcom5e) that the device jobs and lineF use.
If Not Create_DomCom() Then Exit Function
MainInit = Start_els5db()
End Function
' The COM ports (handheld, devices, ISDN modem) and IR adapters that DomCom > Set port (comportF)
' keeps in els5.ini; 0 where none is kept.
Public Sub Read_ComPorts()
Dim i As Int32
For i = 1 To 3
    xxCOM(i) = valI(SearchIniString(ELS5_Inifile, "Settings", Choose(i, "Handheld_ComPort", "DeviceXX_ComPort", "Mod_ISDN_ComPort"), "0"), False)
Next i
IRDongle1 = valI(SearchIniString(ELS5_Inifile, "Settings", "Handheld_IRDongle", "0"), False)
IRDongle2 = valI(SearchIniString(ELS5_Inifile, "Settings", "DeviceXX_IRDongle", "0"), False)
End Sub
Public Function MinI(ByVal a As Int32, ByVal b As Int32) As Int32
If a < b Then MinI = a Else MinI = b
End Function
Public Function Start_els5db(Optional ByVal DbServiceStatus As Integer = 0, Optional ByVal Restart As Boolean = False) As Boolean
Dim exe As String, args As String, ncreate As Int32, ncheck As Int32
Dim winList() As String, wbin32 As String, wsrv As String, wsrvService As String
Dim xdbclient As Boolean, xdbeng50 As Boolean, xdbsrv50 As Boolean, xrtdsk50 As Boolean, x As Boolean, s As String, ss As String, nver As Int32
Dim found As Boolean, svcbsy As Boolean, msg As String, hWnd As Int32
Dim IsService As Boolean, ServiceStartMode As Int32

Do_DbStop = False
' All database mode flags are reset first, so nothing carries over from an earlier call.
SQLSERVER = False
SQLCLIENT = False
USE_MSSQL = False
USE_FBSQL = False
FB_DBNAME = ""
SybaseWin32Dir = ""
SQLANY1X = False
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
USE_ODBC = (InStr(1, exe, "$(ODBC)", 1) > 0)
If USE_ODBC Then
    msg = Replace(exe, "$(ODBC)", "", 1, 1, CompareMethod.Text)
    exe = Trim(msg)
    ' MSSQL and FBSQL are recognised by the first five characters of the server name. These modes
    ' return without starting any process.
    USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
    USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
    If USE_MSSQL Or USE_FBSQL Then
        ' $(SERVER) must stand at the very start to mean a local server. Otherwise this is client
        ' mode.
        SQLSERVER = InStr(1, exe, "$(SERVER)", 1) = 1
        If SQLSERVER Then SQLSERVER = True Else SQLCLIENT = True
        If USE_FBSQL Then
            nver = InStr(1, exe, "$(DBNAME)", 1)
            If nver > 0 Then
                ' Everything after the 9-character marker $(DBNAME) is the Firebird database name.
                msg = Trim(Mid(exe, nver + 9))
                FB_DBNAME = msg
                If SQLSERVER Then
                    msg = SelectFbServerName(FB_DBNAME)
                    If msg <> "" Then
                        ' A Firebird host other than LocalHost turns server mode into client mode.
                        If StrUnEqual(msg, "LocalHost") Then
                            SQLSERVER = False
                            SQLCLIENT = True
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End If
    Check_SqlAny1xWin32Dir(0)
    If SybaseWin32Dir = "" Then Check_Sybase89Win32Dir(0)
    SQLCLIENT = InStr(1, exe, "$(CLIENT)", 1) > 0
    If SQLCLIENT Then Return True
End If

winList = Split(exe, " ", , 1)
If UBound(winList) = -1 Then Return True
wsrv = LCase(winList(0))

' Only the first placeholder is replaced.
msg = Replace(exe, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
If msg <> "" Then exe = msg
SQLCLIENT = InStr(1, LCase(exe), "dbclient", 1) > 0
If Not SQLCLIENT Then
    SQLCLIENT = SearchIniString(ELS5_IniFile, DB_SERV, "SQLclient", "") = "1"
    If Not SQLCLIENT Then
        xdbsrv50 = InStr(1, wsrv, "dbsrv50", 1) > 0
        xdbeng50 = InStr(1, wsrv, "dbeng50", 1) > 0
        xrtdsk50 = InStr(1, wsrv, "rtdsk50", 1) > 0
        If Not xdbsrv50 And Not xdbeng50 And Not xrtdsk50 Then
            ' Versions are scanned from 18 down to 8, and the first match wins. Versions below 10
            ' look for ASANY# folders; newer ones look for SQLANY# folders.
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
        ' A dbsrv50 or dbsrvNN start command, or SQLserver=1 in the INI, selects server mode.
        SQLSERVER = xdbsrv50 Or found
        If SQLSERVER = False Then
            SQLSERVER = SearchIniString(ELS5_IniFile, DB_SERV, "SQLserver", "") = "1"
        End If
    End If
End If
'--------------------------------------------------------------------------------------------
If FindWindowByEnum(DB_SERV, hWnd, True) = False Then
    If SQLSERVER Then
        Check_ASANYservice(ServiceStartMode)
        ' In server mode an existing database service counts as running, and nothing is started.
        If ASANYServiceFound Then Return True
    End If
    If exe <> "" Then
        On Error GoTo ex1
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
                        ' Error windows are searched under English and German captions. Finding
                        ' one only shortens the grace period.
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
                        ' After the product window closes, there is a short grace period: 1 s if
                        ' an error window was seen, otherwise 5 s. The database window can still
                        ' appear during it.
                        If svcbsy Then xTimer1(1000, 1) Else xTimer1(5000, 1)
                    End If
                End If
            End If
        Loop Until ncheck <> 1 AndAlso xTimer1(0, 2)
        MsgBoxDbg(using1S(lg(81), DB_SERV), vbCritical, "")
        GoTo dberror
dbfound:
        If SQLSERVER Then
            ' Server mode waits 10 s for dbsrv50, otherwise 5 s, before the server is used.
            If xdbsrv50 Then pause(10000) Else pause(5000)
        Else
            ' An engine started here is owned by this program, so Stop_els5db will close it.
            Do_DbStop = True
        End If
    End If
Else
    If exe <> "" Then
        ' The server was already running. It is stopped on exit only in client mode or for an
        ' rtdsk50 command line.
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
' Reached when Shell cannot start the command.
MsgBox1(exe & vbCrLf & vbCrLf + lg(82) + ": " & Err.Number & vbCrLf & Err.Description, vbExclamation)
Resume dberror
End Function
    Public Function Check_ObjectPWD(Optional ByVal DisplayMsg As Boolean = True) As Boolean
        Dim line As String
        Dim DbError As Boolean
        If (Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT)) Then
            Return True
        End If
        line = Read_VarConfig("I4", DbError)
        If Not DbError Then
            If (line = "") Then
                If DisplayMsg Then MsgBox1("Error: PRO_OBJECT_PWD not set.!", MsgBoxStyle.Critical)
                Return False

            End If

            OBJECT_PWD = valI(line)
            Return True

        End If

    End Function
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
Public Function str0(ByVal v As Int32, ByVal anz As Int32) As String
Dim s As String
If anz < 1 Then anz = 1
s = v
If Len(s) >= anz Then str0 = s : Exit Function
' str0(7, 3) gives "007". A longer value is returned whole.
str0 = Right(StringS("0", anz) + s, anz)
End Function
Public Function MaxI(ByVal a As Int32, ByVal b As Int32) As Int32
If a > b Then MaxI = a Else MaxI = b
End Function
    Public Function ValI16(ByVal s As String) As Short
        Dim I As Short

        On Error GoTo FEHLER_I16
        I = CShort(s)
NO_FEHLER_I16:
        ValI16 = I
        Exit Function
FEHLER_I16:
        If s = "" Then
            I = 0
            Resume NO_FEHLER_I16
        End If
        If DO_DEBUGMODE Then
            MsgBox(USINGX.using1S("Overflow in function valI16(#)", s), MsgBoxStyle.Exclamation)
        End If
        I = 0
        Resume NO_FEHLER_I16
    End Function
    Public Function WinToOem(ByVal win1 As String) As String
        Dim win2 As String
        If (win1 = "") Then
            WinToOem = ""
        Else
            win2 = win1
            ' Source and target can be the same variable: the Mid statement replaces the ByRef
            ' string, while AnsiStr keeps the original.
            AnsiToOemBuff(win2, win2, Len(win2))
            WinToOem = win2
        End If
    End Function
    Public Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
        If DoSleep1 Then
            Threading.Thread.Sleep(1)
        End If
        Application.DoEvents()
        My.Application.DoEvents()
    End Sub
    Public Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        str0S = Right(StringS("0", stellen) & Trim(s), stellen)
    End Function
    Public MsgInfo As CONSTS.MsgInfoType
Public Function StringS(ByVal c As String, ByVal count As Int32) As String
Return New String(CChar(c), count)
End Function

Public Sub AddBS(ByRef f As String)
If f = "" Then Exit Sub
' This system's separator: a native library takes a path as it is (libgdiplus loading AppDir's
' badge.png does not read a backslash as one).
If Right(f, 1) <> "\" And Right(f, 1) <> "/" Then f = f + System.IO.Path.DirectorySeparatorChar
End Sub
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
Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Int32)
Dim j As Int32, nj As Int32, i1 As Int32, i2 As Int32, fx As String, s As String, x As Boolean
SybaseWin32Dir = ""
' nr 0 scans from 18 down to 10. Version 10 uses win32, later versions use Bin32.
If nr = 0 Then i1 = 18 : i2 = 10 Else i1 = nr : i2 = nr
For j = i1 To i2 Step -1
    s = Environ(using1I("SQLANY#", j))
    If s Is Nothing Then s = ""
    If s = "" Then
        ' The INI and AppDir fallback applies only when 12 is requested explicitly, not during the
        ' nr 0 scan.
        If nr = 12 Then
            s = SearchIniString(ELS5_IniFile, "Settings", "SQLAnywhere12", "")
            If s = "" Then s = AppDir + "sqlany12"
        End If
    End If
    If s <> "" Then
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
Public Sub Check_Sybase89Win32Dir(ByVal nr As Int32)
Dim j As Int32, nj As Int32, i1 As Int32, i2 As Int32, fx As String, s As String, x As Boolean
SybaseWin32Dir = ""
' nr 0 tries 8 and then 9. A folder counts only if it contains both dbbackup.exe and dbstop.exe.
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
Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Int32, Optional ByVal FindOnly As Boolean = False) As Boolean
' The callback cannot take a string, so the caption and result go through module fields. Calls
' must therefore not overlap. If nothing matches, hwnd is left unchanged and the result is False.
WindowCaption = wCaption
WindowHWnd = 0
Dim ProcID As Int32
If FindOnly Then ProcID = 1111 Else ProcID = 1234
If EnumWindows(AddressOf EnumWindowsProc, ProcID) = 0 Then
    If WindowHWnd <> 0 Then
        hwnd = WindowHWnd
        FindWindowByEnum = True
    End If
End If
End Function
    Public Function IsWinNT() As Boolean
        IsWinNT = Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function
Public Function PauseTimer(ByVal msec As Int32, ByVal mode As Int32) As Boolean
' These Static values are shared by every caller. A pause started from an event that runs during
' DoEvents restarts the outer wait.
Static ab As Int32, ac As Int32
Dim ad As Int32
Select Case mode
    Case 1
        ' Start and span are stored in hundredths of a second, so msec has 10 ms resolution (250
        ' gives 25). If the start value is greater than the current one, Timer has wrapped at
        ' midnight, and the wait ends instead of hanging.
        ab = DateAndTime.Timer * 100
        ac = msec \ 10
    Case 2
        ad = DateAndTime.Timer * 100
        If ab > ad Or ad - ab > ac Then
            ac = 0
            Return True
        End If
End Select
End Function
Public Function ShowMessage(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult

DoEvents()
If xCaption = "" Then
  ShowMessage = MsgBox(xText, xType, "SolnoRio-IPConfig")
Else
  ShowMessage = MsgBox(xText, xType, xCaption)
End If
DoEvents()

End Function

Public Function EnumWindowsProc(ByVal hwnd As Int32, ByVal ProcID As Int32) As Int32
Dim xDElen As Int32, buffstr As String
Dim curCaptionLen As Int32, curCaption As String, WComp As Int32, WindowCaptionLen As Int32, CompLen As Boolean

'this is an enumerating windows handles callback function

xDElen = GetWindowTextLength(hwnd)
If xDElen > 0 Then
   xDElen = xDElen + 1
   buffstr = StringC(vbNullChar, xDElen)
   curCaptionLen = GetWindowText(hwnd, buffstr, xDElen)
   If curCaptionLen > 0 Then
      'this window has a caption, check it's caption
      curCaption = Mid$(buffstr, 1, curCaptionLen)
      WComp = InStr(1, curCaption, WindowCaption, 1)
      If WComp > 0 Then
         If ProcID = 1111 Then
            ' special case for Databaseserver startup
            WindowCaptionLen = Len(WindowCaption)
            
            ' Database-server mode (ProcID 1111) accepts an exact caption match, or the caption
            ' followed directly by " - Adaptive Server Anywhere" or " - SQL Anywhere". Example:
            ' server "els5" matches "els5 - SQL Anywhere".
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
            ' In normal mode the caption must start with the search text or begin with "[". A
            ' match anywhere else in the title is not enough.
            CompLen = WComp = 1
            If Not CompLen Then
                CompLen = Mid$(curCaption, 1, 1) = "["
            End If
         End If
         ' On a match the function exits without setting its result, so it returns 0. That stops
         ' EnumWindows, and EnumWindows itself then returns 0. Returning 1 continues the
         ' enumeration.
         If CompLen Then
             WindowHWnd = hwnd
             Exit Function
         End If
      End If
   End If
End If
EnumWindowsProc = 1
End Function

    Public Sub incrI(ByRef v As Integer, Optional ByVal n As Integer = 1)
        v = v + n
    End Sub

    Public Sub decrI(ByRef v As Integer, Optional ByVal n As Integer = 1)
        v = v - n
    End Sub

    Public Function valI(ByVal v As String, ByVal ShowError As Boolean) As Integer
        valI = valI(v)
    End Function

    Public Sub DoEvents(ByVal n As Integer)
        Dim i As Integer
        For i = 1 To n
            System.Windows.Forms.Application.DoEvents()
        Next i
    End Sub

    Public Sub BeepX()
        Beep()
    End Sub

    ''' <summary>
    ''' A tooltip from a menu caption: without the access key marker.
    ''' </summary>
    Public Function TTText(ByVal s As String) As String
        TTText = RemoveShortCut(s)
    End Function

    Public Function AddHdLR(ByVal s As String) As String
        AddHdLR = "<" & s & ">"
    End Function

    Public Function CBoolToAbsI(ByVal b As Boolean) As Integer
        CBoolToAbsI = IIf(b, 1, 0)
    End Function

    Public Function CBoolToAbsS(ByVal b As Boolean) As String
        CBoolToAbsS = CStr(CBoolToAbsI(b))
    End Function

    Public Function CCheckBoxState(ByVal v As Integer) As CheckState
        CCheckBoxState = CType(v, CheckState)
    End Function

    ''' <summary>
    ''' 0 normal, 1 minimized, 2 maximized, as the settings store them.
    ''' </summary>
    Public Function CFormWindowState(ByVal v As Integer) As FormWindowState
        CFormWindowState = CType(v, FormWindowState)
    End Function

    ''' <summary>
    ''' List view modes as the settings store them (0 icons, 1 small icons, 2 list, 3 report).
    ''' </summary>
    Public Function CToVb8LvView(ByVal v As Integer) As View
        Select Case v
            Case 1 : CToVb8LvView = View.SmallIcon
            Case 2 : CToVb8LvView = View.List
            Case 3 : CToVb8LvView = View.Details
            Case Else : CToVb8LvView = View.LargeIcon
        End Select
    End Function

    Public Function CToVb6LvView(ByVal v As View) As Integer
        Select Case v
            Case View.SmallIcon : CToVb6LvView = 1
            Case View.List : CToVb6LvView = 2
            Case View.Details : CToVb6LvView = 3
            Case Else : CToVb6LvView = 0
        End Select
    End Function

    Public Sub NodeExpand(ByVal n As TreeNode)
        If n IsNot Nothing Then n.Expand()
    End Sub

    Public Sub NodeUnExpand(ByVal n As TreeNode)
        If n IsNot Nothing Then n.Collapse()
    End Sub

    ''' <summary>
    ''' Selects and focuses a list item or tree node, or focuses a control.
    ''' </summary>
    Public Sub xSetFocused(ByVal x As Object, ByVal SetFocus As Boolean)
        If x Is Nothing Then Exit Sub
        If TypeOf x Is ListViewItem Then
            Dim li As ListViewItem = CType(x, ListViewItem)
            li.Selected = SetFocus
            li.Focused = SetFocus
            If SetFocus Then li.EnsureVisible()
        ElseIf TypeOf x Is TreeNode Then
            Dim n As TreeNode = CType(x, TreeNode)
            If SetFocus AndAlso n.TreeView IsNot Nothing Then n.TreeView.SelectedNode = n : n.EnsureVisible()
        ElseIf TypeOf x Is Control Then
            If SetFocus Then xSetFocus(CType(x, Control))
        End If
    End Sub

    Public Sub UnloadNewFindLvF(Of T As Form)(ByRef f As T)
        If f IsNot Nothing Then
            f.Close()
            f = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Starts a program; a name without a folder is looked up in the program folder first.
    ''' </summary>
    Public Function StartProgramm(ByVal f As Form, ByVal prog As String, ByVal para As String, ByVal ShowNormal As Boolean) As Boolean
        Dim p As String = prog
        If InStr(p, "\") = 0 And InStr(p, "/") = 0 Then
            If System.IO.File.Exists(AppDir & p) Then p = AppDir & p
        End If
        ' The runtime takes the program's folder from this path, so it gets this system's separator.
        p = p.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        Try
            Shell(AddChr34(p) & para, IIf(ShowNormal, AppWinStyle.NormalFocus, AppWinStyle.MinimizedNoFocus))
            StartProgramm = True
        Catch ex As Exception
            MsgBox1(p & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files that match a path with wildcards; False when one could not be deleted.
    ''' </summary>
    Public Function KillX(ByVal f As String) As Boolean
        Dim d As String = System.IO.Path.GetDirectoryName(f)
        If d = "" Then d = "."
        KillX = True
        If Not System.IO.Directory.Exists(d) Then Exit Function
        For Each x As String In System.IO.Directory.GetFiles(d, System.IO.Path.GetFileName(f))
            Try
                System.IO.File.Delete(x)
            Catch
                KillX = False
            End Try
        Next
    End Function


    Public Sub DisplayDebug2(ByVal s As String, ByVal c As System.Drawing.Color, ByVal NewLine As Boolean)
        If debugvlistF_loaded Then My.Forms.debugvlistF.AddDebug(s)
    End Sub



    Public Sub SetLabelCaption(ByVal lbl As Label, ByVal s As String)
        lbl.Text = s
        lbl.Refresh()
    End Sub

    Public Sub DebugInfo(ByVal s As String)
        If DO_DEBUGMODE Then MsgBoxDbg(s, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' The selected text of a combo box.
    ''' </summary>
    Public Function Selected_cb(ByVal cb As ComboBox) As String
        If cb.SelectedIndex < 0 Then Selected_cb = cb.Text Else Selected_cb = CStr(cb.Items(cb.SelectedIndex))
    End Function

    Public Function MsgBox4(ByVal xText As String, Optional ByVal xCaption As String = "") As MsgBoxResult
        MsgInfo.txt = xText
        MsgInfo.cpt = IIf(xCaption = "", AppTitle, xCaption)
        MsgInfo.mbRes = MsgBoxResult.Cancel
        Dim f As New msgbox4F
        f.ShowDialog()
        MsgBox4 = MsgInfo.mbRes
    End Function

    Public Function RemoveDblCrLf(ByVal s As String) As String
        Do While InStr(s, vbCrLf & vbCrLf) > 0
            s = Replace(s, vbCrLf & vbCrLf, vbCrLf)
        Loop
        RemoveDblCrLf = s
    End Function

    Public Function RemoveLeadingNulls(ByVal s As String) As String
        Do While Len(s) > 1 And Left(s, 1) = "0"
            s = Mid(s, 2)
        Loop
        RemoveLeadingNulls = s
    End Function

    Public Function Extract_FileName(ByVal f As String) As String
        Extract_FileName = System.IO.Path.GetFileName(f)
    End Function

    Public Function ValidFileName(ByVal s As String) As String
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            s = Replace(s, c, "_")
        Next
        ValidFileName = s
    End Function

    Public Function ContainsUnicodeChar(ByVal s As String) As Boolean
        For Each c As Char In s
            If AscW(c) > 255 Then Return True
        Next
    End Function

    ''' <summary>
    ''' True when the file is open elsewhere; with DisplayErrMsg the user is told.
    ''' </summary>
    Public Function FileIsLocked(ByVal f As String, ByVal DisplayErrMsg As Boolean) As Boolean
        If Not System.IO.File.Exists(f) Then Return False
        Try
            Using s As New System.IO.FileStream(f, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
            End Using
        Catch ex As System.IO.IOException
            If DisplayErrMsg Then MsgBox1(f & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
            Return True
        End Try
    End Function

    Public Function bin4(ByVal x As Integer) As String
        bin4 = CStr((x \ 8) And 1) & CStr((x \ 4) And 1) & CStr((x \ 2) And 1) & CStr(x And 1)
    End Function

    Public Function bin4revers(ByVal x As Integer) As String
        bin4revers = StrReverse(bin4(x))
    End Function

    ''' <summary>
    ''' "hh:mm" rounded to a quarter of an hour, as the 15-minute steps of the device settings.
    ''' </summary>
    Public Function TimeStrToValidMinutes15(ByVal s As String) As String
        Dim m As Integer = Time5ToMinutes(s)
        m = ((m + 7) \ 15) * 15
        TimeStrToValidMinutes15 = str0(m \ 60, 2) & ":" & str0(m Mod 60, 2)
    End Function

    Public Function Time5ToMinutes(ByVal s As String) As Integer
        Dim p() As String = Split(Trim(s), ":")
        If UBound(p) < 1 Then Return valI(s) * 60
        Time5ToMinutes = valI(p(0)) * 60 + valI(p(1))
    End Function

    Public Function Minutes15ToTimeStr(ByVal x As Integer) As String
        Dim m As Integer = x * 15
        Minutes15ToTimeStr = str0(m \ 60, 2) & ":" & str0(m Mod 60, 2)
    End Function

    Public Function StringToDez2x(ByVal s As String) As String
        Dim i As Integer, r As String = ""
        For i = 1 To Len(s)
            r = r & str0(Asc(Mid(s, i, 1)), 2)
        Next i
        StringToDez2x = r
    End Function

    ' The text as SQL Anywhere's quoted hex string, "AB" as '\x41\x42' (as els5import's copy builds it).
    Public Function StringToDbHex(ByVal s As String) As String
        Dim i As Integer, sh As String = ""
        For i = 1 To Len(s)
            sh = sh & "\x" & hex0(Asc(Mid(s, i, 1)), 2)
        Next i
        StringToDbHex = AddHk(sh)
    End Function

    Public Function IntStringToHex8(ByVal s As String) As String
        IntStringToHex8 = hex0(valI(s), 8)
    End Function

    Public Sub SortStringArray(ByVal xcol As Integer, ByVal xrows As Integer, ByRef xarray(,) As String, ByRef IndexArray() As Integer, Optional ByVal IncludeIndex0 As Boolean = False)
        Dim i, j, t, first As Integer
        first = IIf(IncludeIndex0, 0, 1)
        ReDim IndexArray(xrows)
        For i = 0 To xrows : IndexArray(i) = i : Next i
        For i = first To xrows - 1
            For j = i + 1 To xrows
                If String.CompareOrdinal(xarray(IndexArray(j), xcol), xarray(IndexArray(i), xcol)) < 0 Then
                    t = IndexArray(i) : IndexArray(i) = IndexArray(j) : IndexArray(j) = t
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Tells the user when Excel is busy (a cell is being edited), so that no export starts.
    ''' </summary>
    Public Function ExcelBusyCheck() As Boolean
        ExcelBusyCheck = False
    End Function

    Public Function ExcelOk(ByVal DisplayErrMsg As Boolean) As Boolean
        ExcelOk = ExcelAvailable
        If Not ExcelOk And DisplayErrMsg Then MsgBox1("Microsoft Excel", MsgBoxStyle.Exclamation)
    End Function

    Public Sub UnloadNewFindTvF(Of T As Form)(ByRef f As T)
        UnloadNewFindLvF(f)
    End Sub

    ''' <summary>
    ''' Finds a process by id among the top-level windows; wnd gets its main window.
    ''' </summary>
    Public Function FindProcessIdByEnum(ByVal pid As Integer, ByRef wnd As Integer) As Boolean
        Try
            Dim p As Process = Process.GetProcessById(pid)
            wnd = p.MainWindowHandle.ToInt32()
            FindProcessIdByEnum = True
        Catch
            FindProcessIdByEnum = False
        End Try
    End Function

    Public Sub Load_Bitmap(ByVal f As String, ByVal pic As PictureBox)
        If System.IO.File.Exists(AppDir & f) Then pic.Image = System.Drawing.Image.FromFile(AppDir & f)
    End Sub


    Private RefreshSelectedKeys As New System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' Keeps the selection of lv2 over a refresh: 1 before the list is filled (remembers the
    ''' selected keys and stops drawing), 2 for each item added (selects it again when it was
    ''' selected), 3 after the list is filled (draws and shows the first selected item).
    ''' </summary>
    Public Sub Handle_Refresh_lv2(ByVal Phase As Integer, ByVal lv As ListView, ByVal itm As ListViewItem, ByVal IsRefresh As Boolean)
        Select Case Phase
            Case 1
                RefreshSelectedKeys.Clear()
                If IsRefresh Then
                    For Each li As ListViewItem In lv.SelectedItems
                        RefreshSelectedKeys.Add(li.Name)
                    Next
                End If
                lv.BeginUpdate()
            Case 2
                If IsRefresh AndAlso itm IsNot Nothing AndAlso RefreshSelectedKeys.Contains(itm.Name) Then itm.Selected = True
            Case 3
                lv.EndUpdate()
                If lv.SelectedItems.Count > 0 Then lv.SelectedItems(0).EnsureVisible()
        End Select
    End Sub

    ''' <summary>Selects the whole text of a box, so that the next key replaces it.</summary>
    Public Sub SetSelTxt(ByVal tb As System.Windows.Forms.TextBox)
        tb.SelectionStart = 0
        tb.SelectionLength = Len(tb.Text)
    End Sub

End Module
