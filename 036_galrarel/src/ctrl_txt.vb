' Extends the standard text box with per-keystroke character filtering and on-leave validation for
' integer, hexadecimal, comma list/range, time and date input, and re-raises key and mouse events
' with integer codes and Shift/Ctrl/Alt bit masks. KeyPress passes each character to Check_txt,
' which beeps and zeroes disallowed codes. LostFocus then runs the Error function that matches
' KeyCheck: it calls the private check function and either rewrites Text in normalized form or
' switches to the error fore colour, which the next key press clears. Focus and mouse handlers,
' through txt1HasFocus and txt1MouseDown, switch between the edit and default back colours and
' decide when to select all text. MinValue and MaxValue both start at 0, which disables range
' clamping, and each setter rejects a value that would cross the other bound, so raise MaxValue
' before MinValue. Option Strict Off lets numbers be assigned directly to strings and Text.
Option Strict Off
Option Explicit On

Public Class ctrl_txt
Inherits TextBox

    Public Event DblClick()
    ''' <summary>
    ''' Shift is a bit mask built from the modifier keys: 1 for Shift, 2 for Ctrl, 4 for Alt.
    ''' </summary>
    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' KeyAscii is ByRef so a handler can replace the character or set it to 0 to discard it;
    ''' txt_KeyPress applies the result before its own filtering.
    ''' </summary>
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event KeyUpX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    ''' <summary>
    ''' Button is a mask with 1 for left, 2 for right and 4 for middle; X and Y come straight from
    ''' the mouse event.
    ''' </summary>
    Public Event MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    ''' <summary>
    ''' Parses h, h:m or h:m:s and checks 0-23 and 0-59. On success it writes the rebuilt time to
    ''' tx; on failure it returns False through the error handler or an early Exit Function, leaving
    ''' tx untouched. Seconds are validated even when IncludeSecond drops them, so 7:05:30 passes
    ''' and comes back as hours and minutes only.
    ''' </summary>
    Private Function checkTime(ByVal t As String, ByRef tx As String, ByVal IncludeSecond As Boolean) As Boolean
        On Error GoTo DoErr
        Dim m1() As String
        Dim h, m, s, tr As Integer

        m1 = Split(t, ":", -1, CompareMethod.Text)
        tr = m1.GetUpperBound(0)
        Select Case tr
            Case 0
                ' CInt raises an error on non-numeric parts such as an empty string, which DoErr
                ' turns into a False result.
                h = CInt(m1(0))
                m = 0
                s = 0
            Case 1
                h = CInt(m1(0))
                m = CInt(m1(1))
                s = 0
            Case 2
                h = CInt(m1(0))
                m = CInt(m1(1))
                s = CInt(m1(2))
            ' An upper bound of -1 skips parsing and leaves h, m and s at 0, so it passes as
            ' midnight.
            Case -1
            Case Else
                Exit Function
        End Select

        Select Case h
            Case 0 To 23
            Case Else : Exit Function
        End Select
        Select Case m
            Case 0 To 59
            Case Else : Exit Function
        End Select
        Select Case s
            Case 0 To 59
            Case Else : Exit Function
        End Select
        tx = str0(h, 2) & ":" & str0(m, 2)
        If IncludeSecond Then tx = tx & ":" & str0(s, 2)
        Return True
DoExit:
        Exit Function
DoErr:
        Resume DoExit
    End Function ' checkTime

    ''' <summary>
    ''' Converts h to a Long, maps it to a 32-bit Integer, clamps it when a range is set and returns
    ''' Hex text. An empty h clears hx and returns False, because True is only assigned at the end.
    ''' </summary>
    Private Function checkHex(ByVal h As String, ByRef hx As String, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Boolean
        On Error GoTo DoErr
        Dim temp As Long
        Dim itemp As Integer

        If h = "" Then hx = "" : Exit Function
        ' Resume Next here means an overflow when assigning temp to itemp is skipped, so itemp
        ' keeps 0 instead of failing.
        On Error Resume Next
        ' The trailing & is the Long type suffix, so Val reads the digits as a Long rather than an
        ' Integer.
        temp = Val("&H" & h & "&")
        ' Eight digits above 7FFFFFFF become the Integer with the same bits.
        If temp > Integer.MaxValue Then temp = temp - 4294967296L
        itemp = temp
        On Error GoTo 0
        ' When both limits are 0 there is no range; otherwise values are clamped rather than
        ' rejected, so 1FF with 0 to 255 becomes FF.
        If MinValue <> 0 Or MaxValue <> 0 Then
            If itemp < MinValue Then itemp = MinValue
            If itemp > MaxValue Then itemp = MaxValue
        End If
        hx = Hex(itemp)
        checkHex = True
DoExit:
        Exit Function
DoErr:
        Resume DoExit
    End Function ' checkHex

    ''' <summary>
    ''' Accepts one to three dot-separated fields and fills the missing ones from today's date. It
    ''' expands a two-digit year with the current century and writes the result back as three
    ''' dot-separated fields. Parse errors and invalid combinations return False.
    ''' </summary>
    Private Function checkDate(ByVal d As String, ByRef dx As String) As Boolean
        On Error GoTo DoErr
        Dim tday, tmonth, tyear As Integer
        Dim temp As Integer
        Dim m() As String


        ' DateString is MM-dd-yyyy, so tmonth takes today's day from positions 4-5 and tday takes
        ' today's month from positions 1-2.
        dx = DateString
        tmonth = Val(Mid(dx, 4, 2))
        tday = Val(Mid(dx, 1, 2))
        tyear = Val(Mid(dx, 7, 4))

        m = Split(d, ".", -1, CompareMethod.Text)
        Select Case m.GetUpperBound(0)
            ' The first field goes to tmonth and the second to tday, matching the defaults above.
            ' Input therefore reads day first: 5.3 means the 5th of the third month of the current
            ' year.
            Case 0 : tmonth = CInt(m(0))
            Case 1 : tmonth = CInt(m(0)) : tday = CInt(m(1))
            Case 2 : tmonth = CInt(m(0)) : tday = CInt(m(1)) : tyear = CInt(m(2))
            Case Else : Exit Function
        End Select
        ' Example: 5.3.24 gives tyear 24, to which the first two digits of the current year times
        ' 100 are added.
        If tyear < 100 Then
            temp = Val(Mid(dx, 7, 2)) * 100
            tyear = tyear + temp
        End If

        ' tday is checked as the month number and tmonth as the day within it; any tday outside 1
        ' to 12 fails.
        Select Case tday

            ' FEBRUARY
            Case 2
                Select Case tmonth
                    ' CInt(True) is -1, so the absolute value adds 1 to the limit when
                    ' IsSchaltjahr returns True, allowing 29.
                    Case 1 To 28 + Math.Abs(CInt(IsSchaltjahr(tyear)))
                    Case Else : Exit Function
                End Select

                ' APRIL, JUNE, SEPTEMBER, NOVEMBER
            Case 4, 6, 9, 11
                Select Case tmonth
                    Case 1 To 30
                    Case Else : Exit Function
                End Select

                ' JANUARY(1), MARCH(3), MAY(5), JULY(7), AUGUST(8), OCTOBER(10), DECEMBER(12)
            Case 1, 3, 5, 7, 8, 10, 12
                Select Case tmonth
                    Case 1 To 31
                    Case Else : Exit Function
                End Select

            Case Else
                Exit Function

        End Select

        dx = str0(tmonth, 2) & "." & str0(tday, 2) & "." & str0(tyear, 4)
        Return True
DoExit:
        Exit Function
DoErr:
        Resume DoExit

    End Function ' checkDate

    ''' <summary>
    ''' Parses a comma list of values and lo-hi ranges, clamping to MinValue..MaxValue when either
    ''' is nonzero. The Do loop walks the list twice. The first pass appends normalized text to ax
    ''' and records the highest value, and txtArray is then sized to it; the second pass sets
    ''' txtArray(n) = 1 for each listed number. Example: 3,7-5 gives ax "3, 5-7" and txtArray(0 To
    ''' 7) with indices 3, 5, 6 and 7 set.
    ''' </summary>
    Private Function checkArray(ByVal a As String, ByRef ax As String, ByVal MinValue As Integer, ByVal MaxValue As Integer, ByRef txtArray() As Integer) As Boolean
        On Error GoTo DoErr
        Dim s() As String
        Dim i, v, Max, Min, dummy, j As Integer
        Dim upper As Integer
        Dim dashpos As Integer
        Dim isArray, boundscheck As Boolean

        ' Cleared first so that a failure leaves the caller's array as Nothing.
        txtArray = Nothing
        boundscheck = Not ((MinValue = 0) And (MaxValue = 0))
        Min = Integer.MaxValue
        s = Split(a, ",", -1, CompareMethod.Text)

        ' An empty split array counts as valid, with no array allocated.
        If s.GetUpperBound(0) = -1 Then Return True

        Do
            i = s.GetUpperBound(0)
            For j = 0 To i
                dashpos = InStr(1, s(j), "-", CompareMethod.Text)

                If dashpos = 0 Then ' single value

                    v = CInt(s(j))
                    If boundscheck Then
                        If v < MinValue Then v = MinValue
                        If v > MaxValue Then v = MaxValue
                    End If
                    Max = v

                    If isArray Then
                        txtArray(v) = 1
                    ElseIf ax = "" Then
                        ' ax is ByRef and is appended to, so the caller must pass it empty, as
                        ' ArrayError does.
                        ax = v
                    Else
                        ax = ax & ", " & v
                    End If


                Else ' range definition

                    ' A dash in the first or last position, as in -5 or 5-, fails, so negative
                    ' numbers cannot be entered.
                    If (dashpos < 2) Or (dashpos > Len(s(j)) - 1) Then Exit Function

                    v = CInt(Strings.Left(s(j), dashpos - 1))
                    Max = CInt(Mid(s(j), dashpos + 1))
                    ' Descending ranges are swapped; dummy is reused later as the loop counter.
                    If v > Max Then dummy = v : v = Max : Max = dummy

                    If boundscheck Then
                        If v < MinValue Then v = MinValue
                        If v > MaxValue Then v = MaxValue
                        If Max < MinValue Then Max = MinValue
                        If Max > MaxValue Then Max = MaxValue
                    End If

                    If isArray Then
                        For dummy = v To Max
                            txtArray(dummy) = 1
                        Next dummy
                    ElseIf ax = "" Then
                        ax = v & "-" & Max
                    Else
                        ax = ax & ", " & v & "-" & Max
                    End If

                End If

                If Not isArray Then
                    If boundscheck Then
                        If v < MinValue Or Max > MaxValue Then Exit Function
                    End If
                    If v < Min Then Min = v
                    If Max > upper Then upper = Max
                End If

            Next j

            If isArray Then Exit Do

            ' Sized from the largest value seen in the first pass, so every index the second pass
            ' writes exists.
            ReDim txtArray(upper)
            isArray = True

        Loop

        Return True
DoExit:
        Exit Function

DoErr:
        Resume DoExit

    End Function ' checkArray

    ''' <summary>
    ''' Filters one character code according to KeyCheck. Allowed codes pass unchanged, and
    ''' lowercase letters are shifted by 32 to uppercase where the mode expects capitals. Anything
    ''' else beeps and is set to 0, which the caller treats as discarding the key.
    ''' </summary>
    Private Sub Check_txt(ByRef z As Integer, ByVal kcType As KeyCheckEnum)

        Select Case kcType
            Case KeyCheckEnum.kcNone
            Case KeyCheckEnum.kcInteger
                Select Case z
                    ' No minus sign is admitted, so integer input stays non-negative.
                    Case 8, 48 To 57 ' back space, numeric
                    Case Else : Beep() : z = 0
                End Select

            Case KeyCheckEnum.kcDate
                Select Case z
                    ' Keys.Delete has the value 46, which is also the code of the period, so this
                    ' admits backspace and the date separator.
                    Case System.Windows.Forms.Keys.Back, System.Windows.Forms.Keys.Delete ' back space, point
                    Case 48 To 57 ' numeric
                    Case Else : Beep() : z = 0
                End Select

            Case KeyCheckEnum.kcTime
                Select Case z
                    ' 58 is the colon, so digits and : pass.
                    Case 8, 48 To 58
                    Case Else : Beep() : z = 0
                End Select

            Case KeyCheckEnum.kcArray
                Select Case z
                    Case 8, 44 To 45, 48 To 57 ' numeric, comma, minus
                    Case Else : Beep() : z = 0
                End Select

            Case KeyCheckEnum.kcAlpha
                Select Case z
                    ' Besides backspace and space, this admits parentheses and codes 45 to 57,
                    ' which cover minus, period, slash and digits.
                    Case 8, 32, 40 To 41, 45 To 57, 65 To 90 ' High case
                    Case 97 To 122 ' Low case
                        z = z - 32
                    Case Else : Beep() : z = 0
                End Select

            Case KeyCheckEnum.kcHex
                Select Case z
                    Case 8
                    Case 48 To 57 ' numeric
                    Case 65 To 70 ' High case
                    Case 97 To 102 ' Low case
                        z = z - 32
                    Case Else : Beep() : z = 0
                End Select
        End Select

    End Sub ' Check_txt

#Region "Properties"
    Public Property BackColorDefault() As System.Drawing.Color
        Get
            Return txt1DefBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txt1DefBackColor = Value
        End Set
    End Property
    Public Property EditBackColor() As System.Drawing.Color
        Get
            EditBackColor = txt1EditBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txt1EditBackColor = Value
        End Set
    End Property
    Public Property ErrorForeColor() As System.Drawing.Color
        Get
            ErrorForeColor = txt1ErrorForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txt1ErrorForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, hovering focuses the box, and focus gained by a click still selects all text.
    ''' </summary>
    Public Property AutoFocus() As Boolean
        Get
            AutoFocus = txt1AutoFocus
        End Get
        Set(ByVal Value As Boolean)
            txt1AutoFocus = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns True when the text is not valid hex. Text is rewritten or coloured only when
    ''' KeyCheck is kcHex. With HexLength above 0, the result passes through str0S with that length.
    ''' Empty text counts as an error.
    ''' </summary>
    Public Function HexError() As Boolean
        ' like the Excel function VALUE(): convert any string to a hexvalue
        ' invalid characters or an empty string result in zero
        Dim h As Boolean
        Dim temp As String
        temp = ""
        h = checkHex(Me.Text, temp, txt1MinValue, txt1MaxValue)
        If txt1KeyCheck = KeyCheckEnum.kcHex Then
            If h = True Then
                Me.ForeColor = txt1DefForeColor
                If txt1HexLength > 0 Then
                    temp = str0S(temp, txt1HexLength)
                    Me.Text = temp
                Else
                    Me.Text = temp
                End If
            Else
                Me.ForeColor = txt1ErrorForeColor
            End If
            ' Reselects the whole rewritten text while the box has focus, so the next keystroke
            ' replaces it.
            If txt1HasFocus Then
                Me.SelectionStart = 0
                Me.SelectionLength = Len(Me.Text)
            End If
        End If
        HexError = Not (h)
    End Function

    ''' <summary>
    ''' Follows the same pattern as HexError, using checkTime without seconds, so a valid entry with
    ''' seconds is rewritten as hours and minutes.
    ''' </summary>
    Public Function TimeError() As Boolean
        Dim t As Boolean
        Dim temp As String
        temp = ""
        t = checkTime(Me.Text, temp, False)
        If txt1KeyCheck = KeyCheckEnum.kcTime Then
            If t = True Then
                Me.ForeColor = txt1DefForeColor
                Me.Text = temp
            Else
                Me.ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                Me.SelectionStart = 0
                Me.SelectionLength = Len(Me.Text)
            End If
        End If
        TimeError = Not (t)
    End Function
    ''' <summary>
    ''' Follows the same pattern using checkDate; a valid entry is replaced by the completed form
    ''' with a four-digit year.
    ''' </summary>
    Public Function DateError() As Boolean
        Dim d As Boolean
        Dim temp As String
        temp = ""
        d = checkDate(Me.Text, temp)
        If txt1KeyCheck = KeyCheckEnum.kcDate Then
            If d = True Then
                Me.ForeColor = txt1DefForeColor
                Me.Text = temp
            Else
                Me.ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                Me.SelectionStart = 0
                Me.SelectionLength = Len(Me.Text)
            End If
        End If
        DateError = Not (d)
    End Function

    ''' <summary>
    ''' Besides the text, this refreshes txt1Array with the marked indices, or with Nothing if
    ''' parsing fails.
    ''' </summary>
    Public Function ArrayError() As Boolean
        Dim a As Boolean
        Dim temp As String
        temp = ""
        a = checkArray(Me.Text, temp, txt1MinValue, txt1MaxValue, txt1Array)
        If txt1KeyCheck = KeyCheckEnum.kcArray Then
            If a = True Then
                Me.ForeColor = txt1DefForeColor
                Me.Text = temp
            Else
                Me.ForeColor = txt1ErrorForeColor
            End If
            If txt1HasFocus Then
                Me.SelectionStart = 0
                Me.SelectionLength = Len(Me.Text)
            End If
        End If
        ArrayError = Not (a)
    End Function
    Public Enum KeyCheckEnum
        kcNone
        kcAlpha
        kcInteger
        kcHex
        kcArray
        kcTime
        kcDate
    End Enum
    Public Property KeyCheck() As KeyCheckEnum
        Get
            KeyCheck = txt1KeyCheck
        End Get
        Set(ByVal Value As KeyCheckEnum)
            txt1KeyCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' Ignored when above MaxValue. Both start at 0, so set MaxValue first when raising the range
    ''' and MinValue first when lowering it below zero.
    ''' </summary>
    Public Property MinValue() As Integer
        Get
            MinValue = txt1MinValue
        End Get
        Set(ByVal Value As Integer)
            If Value <= txt1MaxValue Then txt1MinValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Ignored when below MinValue; see MinValue for the order of assignment.
    ''' </summary>
    Public Property MaxValue() As Integer
        Get
            MaxValue = txt1MaxValue
        End Get
        Set(ByVal Value As Integer)
            If Value >= txt1MinValue Then txt1MaxValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Values outside 0 to 8 are ignored; 8 hex digits cover a 32-bit Integer.
    ''' </summary>
    Public Property HexLength() As Integer
        Get
            HexLength = txt1HexLength
        End Get

        Set(ByVal Value As Integer)
            If Not (Value < 0 Or Value > 8) Then txt1HexLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Treats Text as hex bytes and reverses their order: an odd length gets a leading 0, then
    ''' pairs are read from the end. Example: 12345 becomes 012345, and the pairs at positions 5, 3
    ''' and 1 give 452301.
    ''' </summary>
    Public ReadOnly Property TextLoHi() As String
        Get
            Dim t As String
            Dim l As Integer
            Dim Index As Integer
            Dim result As String

            t = Me.Text
            l = Len(t)
            If l = 0 Then
                TextLoHi = ""
                Exit Property
            End If
            If l Mod 2 = 1 Then
                t = "0" & t
                l = l + 1
            End If
            result = ""
            Index = l - 1
            Do While Index > 0
                result = result & Mid(t, Index, 2)
                Index = Index - 2
            Loop
            TextLoHi = result
        End Get
    End Property

    Public Property SelStart() As Integer
        Get
            SelStart = MyBase.SelectionStart
        End Get
        Set(ByVal i As Integer)
            MyBase.SelectionStart = i
        End Set
    End Property
    Public Property SelLength() As Integer
        Get
            SelLength = MyBase.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            MyBase.SelectionLength = Value
        End Set
    End Property
    Public Property TrimText() As Boolean
        Get
            TrimText = txt1TrimText
        End Get
        Set(ByVal Value As Boolean)
            txt1TrimText = Value
        End Set
    End Property
    Private txtToolTip As String = ""
    Public Property ToolTipText() As String
        Get
            ToolTipText = txtToolTip
        End Get
        Set(ByVal Value As String)
            txtToolTip = Value
        End Set
    End Property
#End Region

    Private Sub txt_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Folds the modifier flags into the 1/2/4 mask passed to KeyDownX.
    ''' </summary>
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim shift As Integer
        If e.Shift Then shift = 1
        If e.Control Then shift = shift Or 2
        If e.Alt Then shift = shift Or 4
        RaiseEvent KeyDownX(e.KeyCode, shift)
    End Sub

    ''' <summary>
    ''' Order matters here. Subscribers see the character first and may change or cancel it, and any
    ''' error colour is cleared because the user is editing again. Check_txt then filters what
    ''' remains.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim i As Integer
        i = AscW(e.KeyChar)
        RaiseEvent KeyPressX(i)
        If System.Drawing.ColorTranslator.ToOle(Me.ForeColor) <> System.Drawing.ColorTranslator.ToOle(txt1DefForeColor) Then Me.ForeColor = txt1DefForeColor
        If i = 0 Then e.Handled = True : Exit Sub
        If txt1KeyCheck <> KeyCheckEnum.kcNone Then
            Check_txt(i, txt1KeyCheck)
            If i = 0 Then e.Handled = True : Exit Sub
        End If
        ' Writes back a character changed by a handler or by Check_txt; for example, lowercase a
        ' becomes A under kcHex.
        If ChrW(i) <> e.KeyChar Then e.KeyChar = ChrW(i) ' changes the KeyCode
    End Sub

    Private Sub txt_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim shift As Integer
        If e.Shift Then shift = 1
        If e.Control Then shift = shift Or 2
        If e.Alt Then shift = shift Or 4
        RaiseEvent KeyUpX(e.KeyCode, shift)
    End Sub

    ''' <summary>
    ''' Read-only boxes keep their colours and do not set txt1HasFocus. The whole text is selected
    ''' on entry unless focus came from a mouse press without AutoFocus, so a click keeps its caret.
    ''' Selection happens only when the back colour was not already the edit colour.
    ''' </summary>
    Private Sub ctrl_txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If Not (Me.ReadOnly) Then
            If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(txt1EditBackColor) Then
                Me.BackColor = txt1EditBackColor
                If txt1AutoFocus Or Not txt1MouseDown Then
                    Me.SelectionStart = 0
                    Me.SelectionLength = Len(Me.Text)
                End If
            End If
            txt1HasFocus = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the default back colour, clears the focus and mouse flags, then validates according
    ''' to KeyCheck; kcAlpha and kcNone have no leave check.
    ''' </summary>
    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Dim d As Integer
        If Not (Me.ReadOnly) Then
            If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(txt1DefBackColor) Then Me.BackColor = txt1DefBackColor
            txt1HasFocus = False
            txt1MouseDown = False
            Select Case txt1KeyCheck
                Case KeyCheckEnum.kcDate : DateError()
                Case KeyCheckEnum.kcHex : HexError()
                Case KeyCheckEnum.kcTime : TimeError()
                Case KeyCheckEnum.kcArray
                    ArrayError()
                Case KeyCheckEnum.kcInteger
                    ' Integers are clamped only when a range is set, so 300 with 0 to 255 becomes
                    ' 255. Non-numeric or oversized text jumps to DoErr and shows the error colour
                    ' without changing the text.
                    If Not ((txt1MinValue = 0) And (txt1MaxValue = 0)) Then
                        On Error GoTo DoErr
                        d = CInt(Me.Text)
                        If d < txt1MinValue Then Me.Text = txt1MinValue
                        If d > txt1MaxValue Then Me.Text = txt1MaxValue
DoExit:
                        Exit Sub
DoErr:
                        Me.ForeColor = txt1ErrorForeColor
                        Resume DoExit
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sets txt1MouseDown, which the focus handler reads to decide on select-all. Raises MouseDownX
    ''' with a button mask and a modifier mask read from the current keyboard state.
    ''' </summary>
    Private Sub txt_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim Button, shift As Integer

        txt1MouseDown = True
        If e.Button = Windows.Forms.MouseButtons.Left Then Button = 1
        If e.Button = Windows.Forms.MouseButtons.Right Then Button = Button Or 2
        If e.Button = Windows.Forms.MouseButtons.Middle Then Button = Button Or 4
        If My.Computer.Keyboard.ShiftKeyDown Then shift = 1
        If My.Computer.Keyboard.CtrlKeyDown Then shift = shift Or 2
        If My.Computer.Keyboard.AltKeyDown Then shift = shift Or 4

        RaiseEvent MouseDownX(Button, shift, e.X, e.Y)
    End Sub

    ''' <summary>
    ''' With AutoFocus, the pointer passing over the box focuses it, and errors from Focus are
    ''' ignored. If the box already has focus, the edit back colour is restored.
    ''' </summary>
    Private Sub txt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If Not (Me.ReadOnly) Then
            If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(txt1EditBackColor) Then
                If txt1HasFocus Then
                    If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(txt1EditBackColor) Then Me.BackColor = txt1EditBackColor
                ElseIf txt1AutoFocus Then
                    On Error Resume Next
                    Me.Focus()
                    On Error GoTo 0
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clearing the flag here and in LostFocus limits it to the span of a press.
    ''' </summary>
    Private Sub txt_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        txt1MouseDown = False
    End Sub

    Public Property DefaultForeColor() As System.Drawing.Color
        Get
            Return txt1DefForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txt1DefForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by ArrayError through checkArray: entry n is 1 when n was listed.
    ''' </summary>
    Private txt1Array() As Integer
    Private txt1DefBackColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private txt1EditBackColor As System.Drawing.Color = System.Drawing.SystemColors.Window
    Private txt1DefForeColor As System.Drawing.Color = System.Drawing.SystemColors.WindowText
    Private txt1ErrorForeColor As System.Drawing.Color = System.Drawing.Color.Red
    Private txt1KeyCheck As KeyCheckEnum
    ''' <summary>
    ''' MinValue and MaxValue both 0 means no range for the integer, hex and list checks.
    ''' </summary>
    Private txt1MinValue As Integer = 0
    Private txt1MaxValue As Integer = 0
    ''' <summary>
    ''' 0 leaves hex text at its converted length.
    ''' </summary>
    Private txt1HexLength As Integer = 0
    ''' <summary>
    ''' True between GotFocus and LostFocus for editable boxes; the Error functions use it to
    ''' reselect text.
    ''' </summary>
    Private txt1HasFocus As Boolean
    Private txt1AutoFocus As Boolean
    Private txt1MouseDown As Boolean
    Private txt1TrimText As Boolean
    Private txt1InitDone As Boolean

    ''' <summary>
    ''' Applies the default back colour at construction, so an unfocused box shows it from the
    ''' start.
    ''' </summary>
    Public Sub New()
        Me.BackColor = txt1DefBackColor
    End Sub
End Class
