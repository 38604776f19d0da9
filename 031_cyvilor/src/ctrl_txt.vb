' Extends a WinForms TextBox with keystroke filtering and on-exit validation for plain,
' alphanumeric, integer, hex, list, time, date and dotted-address input. Each key passes through
' txt_KeyPress, which raises KeyPressX so a handler can change or cancel the character, then lets
' Check_txt filter it by the KeyCheck mode. On losing focus the text is optionally trimmed, then
' handed to the matching *Error method, which calls a private check function, rewrites the text in
' normalised form or paints it in the error colour. Focus and mouse handlers swap between the
' default and edit background colours, sharing the txt1HasFocus and txt1MouseDown flags.
Imports System.ComponentModel

Public Class ctrl_txt
    Inherits TextBox
    '******************************************************************
    'ctrl_txt
    '******************************************************************
    Event DblClick()
    Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Event KeyPressX(ByRef KeyAscii As Integer)
    Event KeyUpX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' Shift uses the mask 1 = Shift, 2 = Ctrl, 4 = Alt; Button uses 1 = left, 2 = right, 4 =
    ''' middle.
    ''' </summary>
    Event MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    ''' <summary>
    ''' kcNone and None share the value 0, so either name turns filtering and validation off.
    ''' </summary>
    Public Enum KeyCheckEnum
        kcNone = 0
        None = 0
        kcAlpha = 1
        kcInteger = 2
        kcHex = 3
        kcArray = 4
        kcTime = 5
        kcDate = 6
        kcIpAddr = 7
    End Enum
    ''' <summary>
    ''' Accepts "h", "h:m" or "h:m:s"; missing parts count as 0. Any CInt failure jumps to Error0,
    ''' so the function returns False with tx untouched.
    ''' </summary>
    Private Function checkTime(ByVal t As String, ByRef tx As String, ByVal IncludeSecond As Boolean) As Boolean
        Dim b() As String
        Dim h As Integer, m As Integer, s As Integer
        On Error GoTo Error0
        b = Split(t, ":", -1, CompareMethod.Text)
        Select Case UBound(b)
            Case 0
                h = CInt(b(0)) : m = 0 : s = 0
            Case 1
                h = CInt(b(0)) : m = CInt(b(1)) : s = 0
            Case 2
                h = CInt(b(0)) : m = CInt(b(1)) : s = CInt(b(2))
            ' An empty split result keeps h, m and s at 0; more than two colons returns False.
            Case -1
            Case Else
                Exit Function
        End Select
        Select Case h
            Case 0 To 23
            Case Else
                Exit Function
        End Select
        Select Case m
            Case 0 To 59
            Case Else
                Exit Function
        End Select
        Select Case s
            Case 0 To 59
            Case Else
                Exit Function
        End Select
        ' With IncludeSecond False the seconds are range-checked but dropped from tx.
        tx = str0(h, 2) & ":" & str0(m, 2)
        If IncludeSecond Then tx = tx & ":" & str0(s, 2)
        checkTime = True
Exit0:
        Exit Function
Error0:
        Resume Exit0
    End Function
    ''' <summary>
    ''' Only the count of four dot-separated parts and that none is empty are tested here; which
    ''' characters can be typed is limited by Check_txt.
    ''' </summary>
    Private Function checkIpAddr(ByVal ip As String) As Boolean
        Dim sn() As String, i As Integer
        sn = Split(ip, ".")
        If sn.Length <> 4 Then
            checkIpAddr = False
        Else
            For i = 0 To 3
                If sn(i) = "" Then
                    checkIpAddr = False
                    Exit Function
                End If
            Next i
            checkIpAddr = True
        End If
    End Function
    Private Function checkHex(ByVal h As String, ByRef hx As String, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Boolean
        Dim l As Long, i As Integer
        On Error GoTo Error0
        ' Empty input returns False and clears hx.
        If h = "" Then
            hx = ""
            Exit Function
        End If
        ' Text longer than eight digits passes unchanged only when no Min/Max range is set (both
        ' 0); otherwise it is rejected.
        If h.Length > 8 Then
            If MinValue = 0 And MaxValue = 0 Then
                hx = h
                checkHex = True
                Exit Function
            End If
            Exit Function
        End If
        ' From here conversion errors are ignored rather than routed to Error0, so the steps
        ' continue with whatever l and i hold.
        On Error Resume Next
        ' The trailing & makes Val read the hex as Long; eight digits above 7FFFFFFF become the
        ' Integer with the same bits. Clamping applies only when a Min/Max
        ' range is set: "1F" with 0..20 gives 31, clamped to 20, written as "14".
        l = Val("&H" & h & "&")
        If l > Integer.MaxValue Then l = l - 4294967296L
        i = CInt(l)
        On Error GoTo 0
        If Not (MinValue = 0 And MaxValue = 0) Then
            If i < MinValue Then i = MinValue
            If i > MaxValue Then i = MaxValue
        End If
        ' Hex$ gives uppercase digits with no leading zeros; HexError pads the result to HexLength
        ' through str0S.
        hx = Hex$(i)
        checkHex = True
Exit0:
        Exit Function
Error0:
        Resume Exit0
    End Function
    Private Function checkDate(ByVal d As String, ByRef dx As String) As Boolean
        Dim a() As String, m As Integer, t As Integer, jr As Integer
        Dim i As Integer, s As Boolean
        On Error GoTo Error0
        ' DateString yields month-day-year, so m starts as today's day, t as today's month and jr
        ' as the current year; parts missing from the input keep these values.
        dx = DateString
        m = Val(Mid(dx, 4, 2))
        t = Val(Mid(dx, 1, 2))
        jr = Val(Mid(dx, 7, 4))
        ' The first field is checked as the day and the second as the month: "5.3" gives m = 5, t
        ' = 3, and the year comes from today.
        a = Split(d, ".", -1, CompareMethod.Text)
        Select Case UBound(a)
            Case 0
                m = CInt(a(0))
            Case 1
                m = CInt(a(0)) : t = CInt(a(1))
            Case 2
                m = CInt(a(0)) : t = CInt(a(1)) : jr = CInt(a(2))
            Case -1
            Case Else
                Exit Function
        End Select
        ' A one- or two-digit year takes the century from the first two digits of the current
        ' year, multiplied by 100.
        If jr < 100 Then
            i = Val(Mid(dx, 7, 2)) * 100
            jr = jr + i
        End If
        s = IsSchaltjahr(jr)
        Select Case t
            Case 2
                Select Case m
                    ' CInt(True) is -1, so when IsSchaltjahr returns True February allows days 1
                    ' to 29, otherwise 1 to 28.
                    Case 1 To 28 + Math.Abs(CInt(s))
                    Case Else
                        Exit Function
                End Select
            Case 4, 6, 9, 11
                Select Case m
                    Case 1 To 30
                    Case Else
                        Exit Function
                End Select
            Case 1, 3, 5, 7, 8, 10, 12
                Select Case m
                    Case 1 To 31
                    Case Else
                        Exit Function
                End Select
            Case Else
                Exit Function
        End Select
        dx = str0(m, 2) & "." & str0(t, 2) & "." & str0(jr, 4)
        checkDate = True
Exit0:
        Exit Function
Error0:
        Resume Exit0
    End Function
    ''' <summary>
    ''' Parses a comma list of numbers and "a-b" ranges in two passes: the first builds the
    ''' normalised text ax and the highest value mx, then txtArray is sized 0..mx and the second
    ''' pass marks every listed value with 1. Example "5,1-3" without a range gives ax "5, 1-3",
    ''' txtArray(0..5), with entries 1, 2, 3 and 5 set.
    ''' </summary>
    Private Function checkArray(ByVal a As String, ByRef ax As String, ByVal MinValue As Integer, ByVal MaxValue As Integer, ByRef txtArray() As Integer) As Boolean
        'txtArray() als ByRef, da Redim kein ByVal kann
        Dim b() As String, f As Integer, c As Integer, h As Integer, g As Integer
        Dim p As Integer, i As Integer, e As Boolean, n As Boolean, mx As Integer
        On Error GoTo Error0
        ' Erased first so a previous result does not remain when the input is empty or parsing
        ' stops before the ReDim.
        Erase txtArray
        ' e is True when a Min/Max range is set; values are then clamped into it, so "50" with
        ' 0..20 becomes 20.
        e = Not (MinValue = 0 And MaxValue = 0)
        g = &H7FFFFFFF
        mx = 0
        b = Split(a, ",", -1, CompareMethod.Text)
        If UBound(b) = -1 Then
            checkArray = True
            Exit Function
        End If
        Do
            For f = 0 To UBound(b)
                p = InStr(1, b(f), "-", CompareMethod.Text)
                If p = 0 Then
                    c = CInt(b(f))
                    If e Then
                        If c < MinValue Then c = MinValue
                        If c > MaxValue Then c = MaxValue
                    End If
                    h = c
                    If n Then
                        txtArray(c) = 1
                    Else
                        If ax = "" Then
                            ax = c
                        Else
                            ax = ax & ", " & CStr(c)
                        End If
                    End If
                Else
                    ' A hyphen at the first or last position, as in "-3" or "3-", makes the input
                    ' invalid.
                    If p < 2 Or p > Len(b(f)) - 1 Then Exit Function
                    c = CInt(Strings.Left(b(f), p - 1))
                    h = CInt(Mid(b(f), p + 1))
                    ' Reversed ranges are swapped, so "7-2" is stored and shown as "2-7".
                    If c > h Then i = c : c = h : h = i

                    If e Then
                        If c < MinValue Then c = MinValue
                        If c > MaxValue Then c = MaxValue
                        If h < MinValue Then h = MinValue
                        If h > MaxValue Then h = MaxValue
                    End If
                    If n Then
                        For i = c To h
                            txtArray(i) = 1
                        Next i
                    Else
                        If ax = "" Then
                            ax = CStr(c) & "-" & CStr(h)
                        Else
                            ax = ax & ", " & CStr(c) & "-" & CStr(h)
                        End If
                    End If
                End If
                If Not n Then
                    If e Then
                        If c < MinValue Or h > MaxValue Then Exit Function
                    End If
                    If c < g Then g = c
                    If h > mx Then mx = h
                End If
            Next f
            ' The second pass only fills txtArray; ax and mx are final after the first.
            If n Then Exit Do
            ReDim txtArray(mx)
            n = True
        Loop
        checkArray = True
Exit0:
        Exit Function
Error0:
        Resume Exit0
    End Function
    ''' <summary>
    ''' Rejects a typed character by beep and setting z to 0, which txt_KeyPress then treats as
    ''' handled. Code 8 (Backspace) is allowed in every mode; for alpha and hex, lowercase letters
    ''' are turned into uppercase by subtracting 32.
    ''' </summary>
    Private Sub Check_txt(ByRef z As Integer, ByVal kcType As KeyCheckEnum)
        Select Case kcType
            Case KeyCheckEnum.kcNone
            Case KeyCheckEnum.kcInteger
                Select Case z
                    Case 8
                    Case 48 To 57
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcDate
                Select Case z
                    Case 8, 46
                    Case 48 To 57
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcTime
                Select Case z
                    Case 8, 58
                    Case 48 To 57
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcArray
                Select Case z
                    Case 8, 44, 45
                    Case 48 To 57
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcAlpha
                Select Case z
                    ' Besides letters and digits, alpha mode allows space, "(", ")", "-", "." and
                    ' "/".
                    Case 8, 32, 40, 41, 45, 46, 47
                    Case 48 To 57
                    Case 65 To 90
                    Case 97 To 122 : z = z - 32
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcHex
                Select Case z
                    Case 8
                    Case 48 To 57
                    Case 65 To 70
                    Case 97 To 102 : z = z - 32
                    Case Else
                        Beep() : z = 0
                End Select
            Case KeyCheckEnum.kcIpAddr
                Select Case z
                    Case 8, 46
                    Case 48 To 57
                    Case Else
                        Beep() : z = 0
                End Select
        End Select
    End Sub
    Public Property BackColorDefault() As Drawing.Color
        Get
            BackColorDefault = txt1DefBackColor
        End Get
        Set(ByVal DefBackColor As Drawing.Color)
            txt1DefBackColor = DefBackColor
        End Set
    End Property

    Public Property EditBackColor() As Drawing.Color
        Get
            EditBackColor = txt1EditBackColor
        End Get
        Set(ByVal EditBackColor As Drawing.Color)
            txt1EditBackColor = EditBackColor
        End Set
    End Property

    Public Property ErrorForeColor() As Drawing.Color
        Get
            ErrorForeColor = txt1ErrorForeColor
        End Get
        Set(ByVal ErrorForeColor As Drawing.Color)
            txt1ErrorForeColor = ErrorForeColor
        End Set
    End Property

    Public Property AutoFocus() As Boolean
        Get
            AutoFocus = txt1AutoFocus
        End Get
        Set(ByVal AutoFocus As Boolean)
            txt1AutoFocus = AutoFocus
        End Set
    End Property

    ''' <summary>
    ''' The check always runs, but colours and selection change only when KeyCheck is kcIpAddr; the
    ''' result is True when the text is invalid.
    ''' </summary>
    Public Function IpAddrError() As Boolean
        Dim b As Boolean
        b = checkIpAddr(MyBase.Text)
        If txt1KeyCheck = KeyCheckEnum.kcIpAddr Then
            If b Then
                ForeColor = txt1DefForeColor
            Else
                ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                ' While focused, all text is reselected so the user can retype at once.
                MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
            End If
        End If
        IpAddrError = Not b
    End Function
    ''' <summary>
    ''' Same pattern as IpAddrError, but valid input also replaces the text with the normalised hex,
    ''' padded to HexLength when that is above 0.
    ''' </summary>
    Public Function HexError() As Boolean
        Dim b As Boolean, h As String
        h = ""
        b = checkHex(MyBase.Text, h, txt1MinValue, txt1MaxValue)
        If txt1KeyCheck = KeyCheckEnum.kcHex Then
            If b Then
                ForeColor = txt1DefForeColor
                If txt1HexLength > 0 Then
                    h = str0S(h, txt1HexLength)
                    MyBase.Text = h
                Else
                    MyBase.Text = h
                End If
            Else
                ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
            End If
        End If
        HexError = Not b
    End Function
    ''' <summary>
    ''' Valid input is rewritten as "hh:mm" through checkTime without seconds.
    ''' </summary>
    Public Function TimeError() As Boolean
        Dim b As Boolean, t As String
        t = ""
        b = checkTime(MyBase.Text, t, False)
        If txt1KeyCheck = KeyCheckEnum.kcTime Then
            If b Then
                ForeColor = txt1DefForeColor
                MyBase.Text = t
            Else
                ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
            End If
        End If
        TimeError = Not b
    End Function
    ''' <summary>
    ''' Valid input is rewritten as day.month.year through checkDate.
    ''' </summary>
    Public Function DateError() As Boolean
        Dim b As Boolean, d As String
        d = ""
        b = checkDate(MyBase.Text, d)
        If txt1KeyCheck = KeyCheckEnum.kcDate Then
            If b Then
                ForeColor = txt1DefForeColor
                MyBase.Text = d
            Else
                ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
            End If
        End If
        DateError = Not b
    End Function
    ''' <summary>
    ''' Besides colouring, this refreshes txt1Array with the values the list marks.
    ''' </summary>
    Public Function ArrayError() As Boolean
        Dim b As Boolean, a As String
        a = ""
        b = checkArray(MyBase.Text, a, txt1MinValue, txt1MaxValue, txt1Array)
        If txt1KeyCheck = KeyCheckEnum.kcArray Then
            If b Then
                ForeColor = txt1DefForeColor
                MyBase.Text = a
            Else
                ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
            End If
        End If
        ArrayError = Not b
    End Function

    Public Property KeyCheck() As KeyCheckEnum
        Get
            KeyCheck = txt1KeyCheck
        End Get
        Set(ByVal KeyCheck As KeyCheckEnum)
            txt1KeyCheck = KeyCheck
        End Set
    End Property

    Public Property MinValue() As Integer
        Get
            MinValue = txt1MinValue
        End Get
        Set(ByVal MinValue As Integer)
            ' Since both bounds start at 0, a positive range needs MaxValue set before MinValue:
            ' setting MinValue = 10 first is ignored while MaxValue is still 0.
            If MinValue > txt1MaxValue Then Exit Property
            txt1MinValue = MinValue
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            MaxValue = txt1MaxValue
        End Get
        Set(ByVal MaxValue As Integer)
            If MaxValue < txt1MinValue Then Exit Property
            txt1MaxValue = MaxValue
        End Set
    End Property

    ''' <summary>
    ''' Only accepted after KeyCheck is kcHex, and only for 0 to 64. Above 8 the range is cleared,
    ''' because checkHex passes strings longer than eight digits only when Min and Max are both 0.
    ''' </summary>
    Public Property HexLength() As Integer
        Get
            HexLength = txt1HexLength
        End Get
        Set(ByVal HexLength As Integer)
            If txt1KeyCheck <> KeyCheckEnum.kcHex Then Exit Property
            If HexLength < 0 Or HexLength > 64 Then Exit Property
            If HexLength > 8 Then MinValue = 0 : MaxValue = 0
            txt1HexLength = HexLength
        End Set
    End Property

    ''' <summary>
    ''' Reverses the order of two-character pairs, padding odd lengths with a leading "0": "12345"
    ''' becomes "012345", read from the end as "45", "23", "01", giving "452301".
    ''' </summary>
    Public ReadOnly Property TextLoHi() As String
        Get
            Dim t As String, i As Integer, l As Integer, h As String
            t = Text
            l = Len(t)
            If l = 0 Then TextLoHi = "" : Exit Property
            If (l Mod 2) = 1 Then h = t : t = "0" + h : l = l + 1
            TextLoHi = ""
            For i = l - 1 To 1 Step -2
                TextLoHi = TextLoHi + Mid(t, i, 2)
            Next i
        End Get
    End Property

    Public Property SelStart() As Integer
        Get
            SelStart = MyBase.SelectionStart
        End Get
        Set(ByVal SelStart As Integer)
            MyBase.SelectionStart = SelStart
        End Set
    End Property

    Public Property SelLength() As Integer
        Get
            SelLength = MyBase.SelectionLength
        End Get
        Set(ByVal SelLength As Integer)
            MyBase.SelectionLength = SelLength
        End Set
    End Property

    Public Property TrimText() As Boolean
        Get
            TrimText = txt1TrimText
        End Get
        Set(ByVal TrimText As Boolean)
            txt1TrimText = TrimText
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            ToolTipText = txtToolTip
        End Get
        Set(ByVal ToolTipText As String)
            txtToolTip = ToolTipText
        End Set
    End Property

    Dim txtToolTip As String = ""
    Dim txt1Array() As Integer
    Dim txt1DefBackColor As Drawing.Color = ColorTranslator.FromOle(&HF0FFFF)
    Dim txt1EditBackColor As Drawing.Color = SystemColors.Window
    Dim txt1DefForeColor As Drawing.Color = SystemColors.WindowText
    Dim txt1ErrorForeColor As Drawing.Color = Color.Red
    Dim txt1KeyCheck As KeyCheckEnum
    Dim txt1MinValue As Integer = 0
    Dim txt1MaxValue As Integer = 0
    Dim txt1HexLength As Integer = 0
    ''' <summary>
    ''' txt1HasFocus and txt1MouseDown are set by the focus and mouse handlers and decide whether
    ''' text is selected on focus and validation.
    ''' </summary>
    Dim txt1HasFocus As Boolean
    Dim txt1AutoFocus As Boolean
    Dim txt1MouseDown As Boolean
    Dim txt1TrimText As Boolean
    Dim txt1InitDone As Boolean

    Private Sub txt_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Dim sh As Integer

        If e.Shift Then sh = 1 Else sh = 0
        If e.Control Then sh = sh Or 2
        If e.Alt Then sh = sh Or 4
        RaiseEvent KeyDownX(e.KeyCode, sh)
    End Sub
    ''' <summary>
    ''' KeyPressX passes the code ByRef, so a handler can replace it or cancel the key by setting 0
    ''' before the KeyCheck filter runs.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        Dim i As Integer
        i = AscW(e.KeyChar)
        RaiseEvent KeyPressX(i)
        ' Any keystroke clears an error colour left by the last validation.
        If ColorTranslator.ToOle(ForeColor) <> ColorTranslator.ToOle(txt1DefForeColor) Then ForeColor = txt1DefForeColor
        If i = 0 Then e.Handled = True : Exit Sub
        If txt1KeyCheck <> KeyCheckEnum.kcNone Then
            Check_txt(i, txt1KeyCheck)
            If i = 0 Then e.Handled = True : Exit Sub
        End If
        ' Writes back a character changed by the handler or by the uppercase conversion in
        ' Check_txt.
        If ChrW(i) <> e.KeyChar Then e.KeyChar = ChrW(i)
    End Sub
    Private Sub txt_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        Dim sh As Integer

        If e.Shift Then sh = 1 Else sh = 0
        If e.Control Then sh = sh Or 2
        If e.Alt Then sh = sh Or 4
        RaiseEvent KeyUpX(e.KeyCode, sh)
    End Sub
    ''' <summary>
    ''' Colours and selection change only when the background is not yet the edit colour, that is on
    ''' first entry. Text is selected on keyboard entry, or on a click when AutoFocus is set.
    ''' </summary>
    Private Sub ctrl_txt_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
        If [ReadOnly] Then Exit Sub
        If ColorTranslator.ToOle(BackColor) <> ColorTranslator.ToOle(txt1EditBackColor) Then
            BackColor = txt1EditBackColor
            If txt1AutoFocus Or (Not txt1MouseDown) Then MyBase.SelectionStart = 0 : MyBase.SelectionLength = Len(MyBase.Text)
        End If
        txt1HasFocus = True
    End Sub
    ''' <summary>
    ''' Leaving the control restores the default background, clears the focus and mouse flags,
    ''' optionally trims, then runs the validation for the current KeyCheck mode.
    ''' </summary>
    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
        Dim t As String, l As Integer
        If [ReadOnly] Then Exit Sub
        If ColorTranslator.ToOle(MyBase.BackColor) <> ColorTranslator.ToOle(txt1DefBackColor) Then
            MyBase.BackColor = txt1DefBackColor
        End If
        txt1HasFocus = False
        txt1MouseDown = False
        If txt1TrimText Then t = Trim(MyBase.Text) : MyBase.Text = t
        Select Case txt1KeyCheck
            Case KeyCheckEnum.kcDate
                DateError()
            Case KeyCheckEnum.kcHex
                HexError()
            Case KeyCheckEnum.kcTime
                TimeError()
            Case KeyCheckEnum.kcArray
                ArrayError()
            Case KeyCheckEnum.kcInteger
                ' With no range (both 0) integer text is left as typed.
                If txt1MinValue = 0 And txt1MaxValue = 0 Then Exit Sub
                On Error GoTo Error0
                ' Text that CInt cannot convert, including an empty field, jumps to Error0 and is
                ' shown in the error colour; out-of-range values are replaced by the nearest
                ' bound.
                l = CInt(MyBase.Text)
                If l < txt1MinValue Then MyBase.Text = CStr(txt1MinValue)
                If l > txt1MaxValue Then MyBase.Text = CStr(txt1MaxValue)
            Case KeyCheckEnum.kcIpAddr
                IpAddrError()
            Case Else
                Exit Sub
        End Select
Exit0:
        Exit Sub
Error0:
        ForeColor = txt1ErrorForeColor
        Resume Exit0
    End Sub
    Private Sub txt_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        Dim b As Integer, sh As Integer
        ' Read by GotFocus so a click that gives focus keeps the caret where the user clicked.
        txt1MouseDown = True
        If e.Button = MouseButtons.Left Then b = 1
        If e.Button = MouseButtons.Right Then b = b Or 2
        If e.Button = MouseButtons.Middle Then b = b Or 4

        ' MouseEventArgs carries no modifier keys, so they are read from the keyboard state with
        ' the same 1/2/4 mask as KeyDownX.
        If My.Computer.Keyboard.ShiftKeyDown Then sh = 1
        If My.Computer.Keyboard.CtrlKeyDown Then sh = sh Or 2
        If My.Computer.Keyboard.AltKeyDown Then sh = sh Or 4
        RaiseEvent MouseDownX(b, sh, e.X, e.Y)
    End Sub
    ''' <summary>
    ''' With AutoFocus, hovering over an unfocused editable box gives it focus; focus failures are
    ''' ignored.
    ''' </summary>
    Private Sub txt_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If [ReadOnly] Then Exit Sub
        ' Already in edit colour means the control is active, so nothing more is done.
        If ColorTranslator.ToOle(MyBase.BackColor) = ColorTranslator.ToOle(txt1EditBackColor) Then Exit Sub
        If txt1HasFocus Then
            If ColorTranslator.ToOle(MyBase.BackColor) <> ColorTranslator.ToOle(txt1EditBackColor) Then MyBase.BackColor = txt1EditBackColor
            Exit Sub
        End If
        If txt1AutoFocus Then
            On Error Resume Next
            MyBase.Focus()
            On Error GoTo 0
        End If
    End Sub
    Private Sub txt_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        txt1MouseDown = False
    End Sub

    Public Property DefaultForeColor() As Drawing.Color
        Get
            DefaultForeColor = txt1DefForeColor
        End Get
        Set(ByVal DefaultForeColor As Drawing.Color)
            txt1DefForeColor = DefaultForeColor
        End Set
    End Property
    ''' <summary>
    ''' Shows the default background before the control first receives focus.
    ''' </summary>
    Sub New()
        BackColor = txt1DefBackColor
    End Sub
End Class
