Module ConstsAndFunctions
	''' <summary>
	''' Constant order does not matter here; LVM_FIRST + 12 is &amp;H100C.
	''' </summary>
	Public Const LVM_GETNEXTITEM As Integer = LVM_FIRST + 12
	Declare Function SendMessage0 Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

	Public Const LVM_GETCOUNTPERPAGE As Integer = LVM_FIRST + 40
	Public Const LVM_GETSELECTEDCOUNT As Integer = LVM_FIRST + 50
	Public Const LVNI_SELECTED As Integer = &H2
    Const LVM_FIRST As Integer = &H1000
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    Public Const vbWhiteYellow As Integer = &HF0FFFF
    Public Const mbs_48 As Microsoft.VisualBasic.MsgBoxStyle = CType(48, Microsoft.VisualBasic.MsgBoxStyle)

    Declare Function GetTickCount Lib "kernel32" () As Integer
	Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
	Declare Function WindowFromPoint Lib "user32" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
	Private Declare Function WindowFromPointPt Lib "user32" Alias "WindowFromPoint" (ByVal Point As POINTAPI) As Integer
	Structure POINTAPI
		Dim X As Integer
		Dim Y As Integer
	End Structure

	''' <summary>
	''' Calls are removed in builds without DEBUG, so their arguments are not evaluated either.
	''' </summary>
	<Conditional("DEBUG")>
	Public Sub DbgMsgBox(ByVal xErr As ErrObject, ByVal FunctionName As String)
		MsgBox("Error: " & xErr.Number & vbCrLf & xErr.Description & vbCrLf & "Function: " & FunctionName, mbs_48)
	End Sub

	Public Function minI(ByVal a As Integer, ByVal b As Integer) As Integer
		If a < b Then
			minI = a
		Else
			minI = b
		End If
	End Function

	Public Function maxI(ByVal a As Integer, ByVal b As Integer) As Integer
		If a > b Then
			maxI = a
		Else
			maxI = b
		End If
	End Function
	''' <summary>
	''' calculates delay and repeat times from settings in Windows
	''' </summary>
	''' <param name="KeybWaitTime">delay time without repetition, in milliseconds</param>
	''' <param name="KeybRepeatTime">repetition rate in milliseconds</param>
	''' <remarks>user settings from Windows: 0 to 31, 20 approx to 3 char/s
	''' milliseconds = 400 -11.7*W-System.Windows.Forms.SystemInformation.KeyboardSpeed 
	''' a value of 403 is a better approximation
	''' </remarks>
	Public Sub Get_KeybTimes(ByRef KeybWaitTime As Integer, ByRef KeybRepeatTime As Integer)
		' get the user setting from Windows
		Dim KeybWinSpeed As Integer = System.Windows.Forms.SystemInformation.KeyboardSpeed
		Select Case KeybWinSpeed
			Case 0 To 31 : ' OK
			' Any value outside 0 to 31 is treated as 20, i.e. a 166 ms repeat time.
			Case Else : KeybWinSpeed = 20 : ' expect a valid value
		End Select
		' KeyboardSpeed 0 to 31 maps to 400 down to 37 ms, e.g. 20 gives 400 - 234 = 166 ms; CInt
		' rounds 362.7 to 363 for 31.
		KeybRepeatTime = 400 - CInt(KeybWinSpeed * 11.7)
		' delay: user setting: 0 to 3, adjust
		Dim KeybWinDelay As Integer = System.Windows.Forms.SystemInformation.KeyboardDelay
		Select Case KeybWinDelay
			Case 0 To 3 : ' OK
			' Any value outside 0 to 3 is treated as 1, i.e. a 560 ms delay.
			Case Else : KeybWinDelay = 1 : ' expect a valid value
		End Select
		' Delay 0 to 3 gives 310, 560, 810 or 1060 ms, e.g. 1 gives 2 * 250 + 60 = 560 ms.
		KeybWaitTime = (KeybWinDelay + 1) * 250 + 60
	End Sub
	Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean
		Dim schalt As Boolean
		schalt = (jahr Mod 4 = 0)
		' Century years are leap years only when divisible by 400: 1900 gives False, 2000 gives
		' True.
		If schalt Then schalt = ((jahr Mod 100) <> 0) Or ((jahr Mod 400) = 0)
		IsSchaltjahr = schalt
	End Function
        ''' <summary>
        ''' Converts integer v into string of length anz using zero padded characters to left side
        ''' </summary>
        ''' <param name="v">integer to convert</param>
        ''' <param name="anz">target length of string</param>
        ''' <returns>string with integer in zero padded field of width anz</returns>
        Public Function str0(ByVal v As Integer, ByVal anz As Integer) As String
                ' create a string of length anz with zero characters.
                If anz < 1 Then anz = 1 ' anz must be at least 1
                Dim bigstr As String : bigstr = New String(CChar("0"), anz)
                Dim valstr As String = CStr(v)
                If Len(valstr) >= anz Then
                        str0 = valstr
                Else
                        str0 = Right(bigstr + valstr, anz)
                End If
        End Function
        ''' <summary>
        ''' Converts string s into string of length anz using zero padded characters to left side
        ''' </summary>
        ''' <param name="s">string to convert</param>
        ''' <param name="anz">target length of string</param>
        ''' <returns>string s in zero padded field of width anz</returns>
        Public Function str0S(ByVal s As String, ByVal anz As Integer) As String
                ' create a string of length anz with zero characters.
                If anz < 1 Then anz = 1 ' anz must be at least 1
                Dim bigstr As String : bigstr = New String(CChar("0"), anz)
                ' A value longer than anz is returned whole, never cut; a Nothing string gives anz
                ' zeros.
                If Len(s) >= anz Then
                        str0S = s
                Else
                        str0S = Right(bigstr + s, anz)
                End If
        End Function
        ''' <summary>
        ''' Checks if MouseCursor is over object
        ''' </summary>
        ''' <param name="xObj_hwnd">the hWnd of the object to check</param>
        ''' <returns>true if cursor is over object, else false</returns>
        Public Function UnderMouse(ByVal xObj_hwnd As Integer) As Boolean
                Dim MousePos As POINTAPI
                GetCursorPos(MousePos)
                ' WindowFromPoint returns the innermost window under the cursor, so a parent
                ' handle gives False while a child control is under the mouse.
                UnderMouse = (WindowFromPointPt(MousePos) = xObj_hwnd)
        End Function
End Module
