' Provides the shared helpers for the rest of the program: padding, quoting and comparing strings,
' converting between hex text, byte arrays and numbers, writing values into caller-owned byte
' buffers at an index, reading and writing INI keys through the Win32 profile functions,
' tick-count timers, date conversions and saving form bounds. The numeric parsers catch their own
' errors, return 0 and report only through MsgBox1, which shows nothing unless DO_DEBUGMODE is
' set. The timers keep their start tick and interval in module fields, so every caller shares one
' state per timer, and each must be armed with mode 1 before it is polled with mode 2. Hex text is
' produced by hex0 and parsed by valHexStrB, and the Insert_* routines use both to lay out bytes
' in a fixed order.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Module FUNCTIONS1
	
	'Entfernt die "CHR(0)-Zeichen" aus einem C-String
	Public Function Remove0(ByVal cstring As String) As String
		Dim a As Integer
		' Everything from the first NUL onward is dropped, so "abc" & NUL & "xyz" gives "abc" and
		' a string that starts with NUL gives "".
		a = InStr(1, cstring, vbNullChar, CompareMethod.Text)

		If a > 0 Then
			If a > 1 Then
				Remove0 = Mid(cstring, 1, a - 1)
			Else
				Remove0 = ""
			End If
		Else
			' Without a NUL, only trailing spaces are removed, which handles fixed-length
			' space-padded buffers.
			Remove0 = RTrim(cstring)
		End If
	End Function
	
	'Fügt einen Backslash hinzu, wenn der "Pfad" noch nicht durch einen endet.
	Public Sub AddBS(ByRef f As String)
		' An empty path stays empty, so no bare "\" is produced.
		If f <> "" Then
			If Right(f, 1) <> "\" Then
				f = f & "\"
			End If
		End If
	End Sub
	
	'Fügt einen Backslash hinzu, wenn der "Pfad" noch nicht durch einen endet.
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
	''' Adds only the double quotes that are missing at either end, and an empty input becomes a
	''' pair of quotes.
	''' </summary>
	Public Function AddChr34(ByVal s As String) As String
		If s = "" Then
			AddChr34 = """" & """"
		Else
			Dim ss As String
			If Left(s, 1) <> """" Then
				ss = """" & s
			Else
				ss = s
			End If
			If Right(s, 1) <> """" Then
				ss = ss & """"
			End If
			AddChr34 = ss
		End If
	End Function

	Public Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		' Compares without regard to case or to leading and trailing spaces, so " Abc" equals "abc
		' ".
		StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
	End Function
	
	Public Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
		StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
	End Function
	
	Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
		' The zero padding is prepended and Right keeps the last stellen characters: str0(7, 3)
		' gives "007", but str0(12345, 3) gives "345" because the higher digits are cut off.
		str0 = Right(StringS("0", stellen) & x, stellen)
	End Function
	Public Function str0S(ByVal s As String, ByVal stellen As Integer) As String
		str0S = Right(StringS("0", stellen) & Trim(s), stellen)
	End Function
	
	Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
		StringC = New String(c, count)
	End Function
	
	Public Function StringS(ByVal c As String, ByVal count As Integer) As String
		' CChar uses only the first character of c, so only that character is repeated.
		StringS = New String(CChar(c), count)
	End Function
	
	
	''' <summary>
	''' Copies the first dLen bytes of sBuf into tBuf starting at idx. idx is passed ByVal, so the
	''' caller's index does not move, and tBuf must already be long enough.
	''' </summary>
	Public Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByVal sBuf() As Byte, ByRef tBuf() As Byte)
		Dim j As Integer
		For j = 0 To dLen - 1
			tBuf(idx) = sBuf(j)
			idx = idx + 1
		Next j
	End Sub
	
	Public Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
		Dim hx2 As String
		Dim hx As String
		Dim j As Integer
		' Writes the serial number big-endian. hex0 gives eight hex digits, and the pairs are
		' taken from the left, so &H12345678 becomes bytes 12 34 56 78.
		hx = hex0(DeviceSNr, 8)
		For j = 1 To 8 Step 2
			hx2 = Mid(hx, j, 2)
			Buffer(idx) = valHexStrB(hx2)
			idx = idx + 1
		Next j
	End Sub
	
	Public Sub Insert_Int32LoHi(ByVal value As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
		Dim hx2 As String
		Dim hx As String
		Dim j As Integer
		hx = hex0(value, 8)
		' Takes the hex pairs from position 7 down to 1, which writes little-endian: &H12345678
		' becomes bytes 78 56 34 12.
		For j = 7 To 1 Step -2
			hx2 = Mid(hx, j, 2)
			Buffer(idx) = CByte(Val("&H" & hx2))
			idx = idx + 1
		Next j
	End Sub
	
	
	''' <summary>
	''' dLen counts bytes, so str must hold 2 * dLen hex digits. j advances two characters for each
	''' byte written.
	''' </summary>
	Public Sub Insert_HexAscii(ByVal idx As Integer, ByVal dLen As Integer, ByVal str As String, ByRef tBuf() As Byte)
		Dim i As Integer
		Dim j As Integer
		j = 1
		For i = 1 To dLen
			tBuf(idx) = valHexStrB(Mid(str, j, 2))
			idx = idx + 1
			j = j + 2
		Next i
	End Sub
	
	Public Function StringToByteArray(ByVal s As String) As Byte()
		'Converts String characters to bytes
		Dim bData(-1) As Byte
		Dim L As Integer
		Dim j As Integer
		L = s.Length
		' A zero length skips the ReDim, and the result is the empty array declared above.
		If L Then
			ReDim bData(L - 1)
			For j = 1 To L
				' Asc can return codes outside 0 to 255; And 255 keeps the low byte so that CByte
				' cannot overflow.
				bData(j - 1) = CByte(Asc(Mid(s, j, 1)) And 255)
			Next
		End If
		StringToByteArray = bData
	End Function
	
	Public Function Hex2StringToString(ByVal h2 As String) As String
		Dim c As Byte
		Dim hx2 As String
		Dim s As String
		Dim i As Integer
		Dim L As Integer
		s = ""
		L = Len(h2)
		If L = 0 Then
			Hex2StringToString = ""
		ElseIf L Mod 2 = 1 Then
			Hex2StringToString = h2
		Else
			For i = 1 To L Step 2
				hx2 = Mid(h2, i, 2)
				' Unlike valHexStrB, an invalid pair here raises an error instead of yielding 0.
				c = CByte("&H" & hx2)
				s = s & CStr(Chr(c))
			Next i
			Hex2StringToString = s
		End If
	End Function
	
	
	''' <summary>
	''' Each byte becomes two uppercase hex digits. With InsertDots, a dot goes between bytes but
	''' not after the last one, so {1, 171} gives "01.AB".
	''' </summary>
	Public Function ByteArrayToHexAscii(ByVal bData() As Byte, Optional ByVal InsertDots As Boolean = False) As String
		Dim sb As New System.Text.StringBuilder
		Dim up As Integer
		Dim j As Integer

		up = bData.Length
		For j = 0 To up - 1
			sb.Append(hex0(bData(j), 2))
			If InsertDots Then
				If j < (up - 1) Then
					sb.Append(".")
				End If
			End If
		Next
		ByteArrayToHexAscii = sb.ToString
	End Function
	
	Public Function HexAsciiToByteArray(ByVal sHexData As String) As Byte()
		Dim S2 As String
		Dim bData() As Byte
		Dim i As Integer
		Dim j As Integer
		Dim Le As Integer
		'Hinweis: wir verwenden sowohl bei ASCII als auch bei Byte immer ±1 = verschoben
		Le = sHexData.Length
		' Expects an even number of digits: "0AFF" gives a two-element array. A malformed pair
		' becomes 0 through valHexStrB.
		ReDim bData(Le \ 2 - 1)
		j = 0
		For i = 1 To Le Step 2
			S2 = Mid(sHexData, i, 2)
			bData(j) = valHexStrB(S2)
			j = j + 1
		Next
		HexAsciiToByteArray = bData
	End Function
	
	Public Function ByteArrayToIP(ByVal bArray() As Byte, ByVal bIndex As Integer) As String
		Dim sb As String
		Dim j As Integer
		sb = ""
		' Reads four consecutive bytes from bIndex and joins them in decimal with dots. bArray
		' must hold bIndex + 3.
		For j = bIndex To bIndex + 3
			If sb = "" Then
				sb = CStr(bArray(j))
			Else
				sb = sb & "." & bArray(j)
			End If
		Next
		ByteArrayToIP = sb
	End Function
	
	Public Function ByteArrayToInt16(ByVal bArray() As Byte, ByVal bIndex As Integer) As Integer
		' Reads two bytes big-endian, so {1, 2} gives 1 * 256 + 2 = 258.
		ByteArrayToInt16 = bArray(bIndex + 0) * 256 + bArray(bIndex + 1)
	End Function
	
	Public Function StringToHexAscii(ByVal s As String) As String
		' Turns each character into one byte and then into two hex digits, so "AB" gives "4142".
		StringToHexAscii = ByteArrayToHexAscii(StringToByteArray(s), False)
	End Function
	
	'Formatiert string. Falls s2 empty = dann nur s1.
	Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
		' An empty s2 returns s1 and an empty s1 returns s2, so two empty inputs give "". Only
		' when both are non-empty does the "# (#)" pattern apply.
		If s2 = "" Then
			Format2 = s1
		ElseIf s1 = "" Then
			Format2 = s2
		Else
			Format2 = using2S("# (#)", s1, s2)
		End If
	End Function
	
	'Sucht in einerm  Inifile den String  [Section] searchstring= nd gibt dessen Wert zurück
	Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
		Dim RC As String
		Dim s1 As String
		Dim s2 As String
		Dim s3 As String
		
		Dim sLen As Integer
		Dim sTest As String
		Dim si As String

		' Every argument gets an explicit NUL terminator before it is passed to the native profile
		' call.
		sTest = Section & vbNullChar
		s2 = SearchString & vbNullChar
		s3 = DefaultString & vbNullChar

		sLen = 512
		' The buffer holds 512 characters. GetPrivateProfileString returns the number of
		' characters copied, without the terminator, so Mid cuts the result to the value exactly.
		' Longer values are truncated to fit the buffer.
		s1 = New String(vbNullChar, sLen)
		si = Inifile & vbNullChar
		sLen = GetPrivateProfileString(sTest, s2, s3, s1, sLen, si)

		RC = Mid(s1, 1, sLen)
		SearchIniString = RC
	End Function
	'Schreibt Key 'Keystring' mit Value wert unter  [Section] searchstring= in ein EXIsting INI-File
	Public Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, ByVal KeyString As String, ByVal WriteString As String)
		Dim se As String
		Dim s1 As String
		Dim s2 As String
		Dim s3 As String
		Dim sx As String
		
		se = SearchIniString(Inifile, Section, KeyString, "")
		' The key is written only when its stored value differs. A missing or empty key always
		' triggers a write, even when WriteString is empty.
		If (se = "") OrElse (se <> WriteString) Then
			s1 = Section & vbNullChar
			s2 = KeyString & vbNullChar
			sx = WriteString & vbNullChar
			s3 = Inifile & vbNullChar
			WritePrivateProfileString(s1, s2, sx, s3)
		End If
	End Sub
	
	
	'Returns TRUE, when file exists, or returns FALSE in case of an error (with optional error message)
	'Gibt WAHR zurück, wenn File existiert, ansonsten FALSE bei einem Fehler, wenn gewünscht immer mit Fehlermeldung
	Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
		Dim s As String
		Dim fNr As Integer
		On Error GoTo ErrHandler
		
		' Existence is tested by opening the file for shared reading and closing it again. Any
		' failure, such as a missing file, denied access or a lock, leaves the Boolean default
		' False.
		fNr = FreeFile
		FileOpen(fNr, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		FileClose(fNr)
		
		FileExists = True
Exit_Handler:
		Exit Function
		
ErrHandler:
		If DisplayErrMsg Then
			s = Format2(CStr(Err.Number), Err.Description)
			' The message goes through MsgBoxDbg, so it is logged even when no dialog appears.
			MsgBoxDbg(using2S(lg(39), s, FileName), MsgBoxStyle.Exclamation)
		End If
		Resume Exit_Handler
	End Function
	
	
	'Ruft die API "DoEvents" etwas intelligenter auf. Erstellt eine echte Pause
	Public Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
		' The optional 1 ms sleep gives up the CPU, so polling loops that call this do not spin.
		If DoSleep1 Then
			System.Threading.Thread.Sleep(1)
		End If
		Application.DoEvents()
	End Sub
	
	
	Public Function MsgBoxDbg(ByVal s As String, ByVal x As MsgBoxStyle) As MsgBoxResult
		' The text is written to the error file first, whether or not MsgBox1 shows a dialog.
		WriteErrorFile(s)
		MsgBoxDbg = MsgBox1(s, x)
	End Function
	
	Public Function MsgBox1(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xcaption As String = "") As MsgBoxResult
		' Outside debug mode no dialog appears and Cancel is returned, so callers get no real user
		' answer in that case.
		If Not DO_DEBUGMODE Then
			MsgBox1 = MsgBoxResult.Cancel
		Else
			' Pending window messages are processed before and after the modal dialog.
			DoEvents()
			If xcaption = "" Then
				MsgBox1 = MsgBox(s, x)
			Else
				MsgBox1 = MsgBox(s, x, xcaption)
			End If
			DoEvents()
		End If
	End Function
	
	Public Function valI(ByVal v As String) As Integer
		On Error GoTo ErrorHandler
		
		' Input that is not numeric or does not fit an Integer goes to the handler and returns 0.
		' Empty input fails silently, and other failures are reported only in debug mode.
		valI = CInt(v)
ExitHandler:
		Exit Function
		
ErrorHandler:
		If v = "" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
		End If
		Resume ExitHandler
	End Function
	
	Public Function valD(ByVal v As String) As Double
		On Error GoTo ErrorHandler
		
		valD = CDbl(v)
ExitHandler:
		Exit Function
		
ErrorHandler:
		' "&H" on its own is also treated as empty input and fails silently.
		If v = "" Or v = "&H" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valD(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
		End If
		Resume ExitHandler
	End Function
	
	Public Function valHexStrLoHiL(ByVal hxLoHi As String) As Long
		' Parses hex given low byte first: "78563412" is reversed to "12345678" and read as
		' &H12345678.
		valHexStrLoHiL = valHexStrL(HexStringHiLo(hxLoHi))
	End Function
	
	Public Function HexStringHiLo(ByVal hx2 As String) As String
		Dim s As String
		Dim L As Integer
		Dim j As Integer

		'if we have 12345678, we return 78563412
		s = ""
		L = hx2.Length
		' Empty text or text with an odd length is returned unchanged.
		If (L Mod 2 = 1) Or (L = 0) Then
			HexStringHiLo = hx2
			Exit Function
		End If
		L = L - 1
		' For length 8, j runs 7, 5, 3, 1 and collects "78", "56", "34", "12" from "12345678".
		For j = L To 1 Step -2
			s = s & Mid(hx2, j, 2)
		Next j
		HexStringHiLo = s
	End Function
	
	Public Function valHexStrL(ByVal v As String) As Long
		On Error GoTo ErrorHandler
		
		valHexStrL = CLng("&H" & v)
ExitHandler:
		Exit Function
		
ErrorHandler:
		If v = "" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valHexStrL(#)", v), MsgBoxStyle.Exclamation)
		End If
		Resume ExitHandler
	End Function
	
	Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
		' Hex gives uppercase digits, and a negative Integer gives its eight-digit
		' two's-complement form. hex0(255, 4) gives "00FF", while hex0(4660, 2) gives "34" because
		' the high digits are cut off.
		hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
	End Function
	
	Public Function hex0L(ByVal x As Long, ByVal stellen As Integer) As String
		hex0L = Right(StringS("0", stellen) & Hex(x), stellen)
	End Function
	
	Public Function valHexStrB(ByVal v As String) As Byte
		'schaut, in welchen wert v umgewandelt werden kann
		On Error GoTo ErrorHandler
		
		' Only 00 to FF fits in a Byte. A larger or invalid value falls to the handler and leaves
		' 0.
		valHexStrB = CByte("&H" & v) '-128
ExitHandler:
		Exit Function
		
ErrorHandler:
		If v = "" Or v = "&H" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
		End If
		Resume ExitHandler
	End Function
	
	Public Function valHexStrI16(ByVal v As String) As Short
		'schaut, in welchen wert v umgewandelt werden kann
		On Error GoTo ErrorHandler
		
		Dim i As Integer
		Dim x As String
		x = "&H" & v
		i = CInt(x)
		' A value above 32767 is read again with Val, which reads a four-digit hex string as a
		' signed 16-bit value, so "FFFF" gives -1.
		If i > 32767 Then
			i = CInt(Val(x))
		End If
ExitHandler:
		' Errors are resumed here, so a failing CShort cannot re-enter the handler. The result
		' then stays 0.
		On Error Resume Next
		valHexStrI16 = CShort(i)
		Exit Function
		
ErrorHandler:
		If v = "" Or v = "&H" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valHexStrI16(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
		End If
		Resume ExitHandler
		
	End Function
	Public Function valHexStrI(ByVal v As String) As Integer
		'schaut, in welchen wert v umgewandelt werden kann
		On Error GoTo ErrorHandler
		
		Dim i As Long
		Dim x As String
		x = "&H" & v
		i = CLng(x)
		' The same re-read maps eight-digit values above the Integer range to signed numbers, so
		' "FFFFFFFF" gives -1. A failing CInt below leaves 0.
		If i > 2147483647 Then
			i = CLng(Val(x))
		End If
ExitHandler:
		On Error Resume Next
		valHexStrI = CInt(i)
		Exit Function
		
ErrorHandler:
		If v = "" Or v = "&H" Then
			Resume ExitHandler
		End If
		If DO_DEBUGMODE Then
			MsgBox1(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation, "DEBUG")
		End If
		Resume ExitHandler
		
	End Function
	
	Public Function AddByCrLf(ByVal s1 As String, ByVal s2 As String) As String
		' An empty s1 gives s2 without a leading line break. An empty s2 is not checked, so s1 is
		' still followed by CrLf.
		If (s1 = "") Then
			AddByCrLf = s2
		Else
			AddByCrLf = s1 & vbCrLf & s2
		End If
	End Function
	
	
	Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
		If (a < b) Then
			MinI = a
		Else
			MinI = b
		End If
	End Function
	
	Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
		If (a > b) Then
			MaxI = a
		Else
			MaxI = b
		End If
	End Function
	
	
	
	''' <summary>
	''' Follows the same rule as AddChr34, but uses single quotes.
	''' </summary>
	Public Function AddHk(ByVal s As String) As String
		If s = "" Then
			AddHk = "''"
		Else
			Dim ss As String
			If Left(s, 1) <> "'" Then
				ss = "'" & s
			Else
				ss = s
			End If
			If Right(s, 1) <> "'" Then
				ss = ss & "'"
			End If
			AddHk = ss
		End If
	End Function
	
	''' <summary>
	''' The start tick and interval for xTimer1 are shared by every caller of xTimer1.
	''' </summary>
	Dim gXTimer1 As Integer
	Dim gXTimer1Dif As Integer
	Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim ti As Integer
		' Mode 1 arms the timer and mode 2 polls it. Any other mode, and any poll before expiry,
		' returns False.
		Select Case (mode)
			Case 1 ''set
				gXTimer1 = Get_TickCount
				gXTimer1Dif = msec
			Case 2 ''read
				ti = Get_TickCount
				' A start tick later than now means the 30-bit tick count has wrapped, and that
				' counts as expiry. On expiry the start is reset to now, so the timer fires again
				' every msec milliseconds.
				If (gXTimer1 > ti) Then
					gXTimer1 = ti
					xTimer1 = True
				Else
					If (ti - gXTimer1) >= gXTimer1Dif Then
						gXTimer1 = ti
						xTimer1 = True
					End If
				End If
		End Select
	End Function
	
	Dim gXTimer2 As Integer
	Dim gXTimer2Dif As Integer
	Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim ti As Integer
		Select Case (mode)
			Case 1 'set
				gXTimer2 = Get_TickCount
				gXTimer2Dif = msec
			Case 2 'read
				ti = Get_TickCount
				' Unlike xTimer1, the start tick is kept and the interval is set to 0 on expiry.
				' Every later poll therefore returns True until mode 1 arms the timer again.
				If (gXTimer2 > ti) Then
					xTimer2 = True
					gXTimer2Dif = 0
				Else
					If (ti - gXTimer2) >= gXTimer2Dif Then
						gXTimer2Dif = 0
						xTimer2 = True
					End If
				End If
		End Select
	End Function
	
	Public Function Get_TickCount() As Integer
		' Keeping the low 30 bits makes the value non-negative, and it wraps after 1073741824 ms,
		' about 12.4 days. The timers check for this wrap.
		Get_TickCount = My.Computer.Clock.TickCount And 1073741823
	End Function
	
	
	
	'Pausiert
	Public Sub pause(ByVal msec As Integer)
		' The start is kept here, so a pause begun from an event processed inside this loop does
		' not end this one early.
		Dim pStart As Integer = Get_TickCount(), t As Integer = pStart
		' PauseTimer is also armed, so other code can poll it with mode 2. The loop below uses
		' only its local start tick.
		PauseTimer(msec, 1)
		' With pStart = 1000 and msec = 50, the loop runs until the tick reaches 1050. If the tick
		' wraps below pStart, the loop ends at once.
		Do While t >= pStart AndAlso t - pStart < msec
			DoEvents(True)
			t = Get_TickCount()
		Loop
	End Sub
	Dim gPauseTimer As Integer
	Dim gPauseTimerDif As Integer
	Public Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim ti As Integer
		Select Case (mode)
			Case 1 ''set
				gPauseTimer = Get_TickCount()
				gPauseTimerDif = msec
			Case 2 ''read
				ti = Get_TickCount()
				If (gPauseTimer > ti) Then
					' On expiry the interval is set to 0 and the start tick is kept, so later
					' polls return True until the timer is armed again, the same as xTimer2.
					gPauseTimerDif = 0
					PauseTimer = True
				Else
					If (ti - gPauseTimer) >= gPauseTimerDif Then
						gPauseTimerDif = 0
						PauseTimer = True
					End If
				End If
		End Select
	End Function
	
	
	Public Sub PRO_Insert_Gueltig(ByVal gu As Double, ByVal IsGUvon As Boolean, ByVal idx As Integer, ByRef Buffer() As Byte)
		Dim hx2 As String
		Dim hx As String
		Dim j As Integer
		Dim x As Integer
		' gu is rendered as decimal digits and padded or cut to ten characters. The last two
		' digits are then snapped down to one of the minute values 0, 10, 15, 20, 30, 40, 45 or
		' 50, the same set that Build_ValidFrom3Bytes decodes. Values above 50 become 50.
		hx = Right(StringS("0", 9) & gu, 10)
		
		x = CInt(Val(Right(hx, 2)))
		Select Case x
			Case 0, 10, 15, 20, 30, 40, 45, 50
				'OK
			Case 1 To 9
				Mid(hx, 9, 2) = "00"
			Case 11 To 14
				Mid(hx, 9, 2) = "10"
			Case 16 To 19
				Mid(hx, 9, 2) = "15"
			Case 21 To 29
				Mid(hx, 9, 2) = "20"
			Case 31 To 39
				Mid(hx, 9, 2) = "30"
			Case 41 To 44
				Mid(hx, 9, 2) = "40"
			Case 46 To 49
				Mid(hx, 9, 2) = "45"
			Case Else
				Mid(hx, 9, 2) = "50"
		End Select
		
		
		For j = 1 To 10 Step 2
			hx2 = Mid(hx, j, 2)
			' CByte reads each pair as decimal, not hex. For example, "2403151237" becomes
			' "2403151230" and then the bytes 24, 3, 15, 12, 30.
			Buffer(idx) = CByte(hx2)
			idx = idx + 1
		Next j
	End Sub
	
	'Gibt die Bankzeit zurück. Zeitlich geordnet.
	Public Function TagDatumZeit(Optional ByVal DoFullTime As Boolean = False) As String
		' The weekday names are cached in a static array, which is refilled only when xLG_PG
		' differs from the value seen last. Slot 0 is never used.
		Static dLg(7) As String
		Dim w As Integer
		Static LastT As Integer
		
		If LastT <> xLG_PG Then
			LastT = xLG_PG
			dLg(0) = ""
			dLg(1) = lg(23)
			dLg(2) = lg(17)
			dLg(3) = lg(18)
			dLg(4) = lg(19)
			dLg(5) = lg(20)
			dLg(6) = lg(21)
			dLg(7) = lg(22)
		End If
		' With Sunday as the first day, Weekday returns 1 to 7, so dLg(1), which is lg(23),
		' belongs to Sunday. Build_WTagAndDateDB uses the same pairing.
		w = Weekday(Now, FirstDayOfWeek.Sunday)
		If DoFullTime Then
			TagDatumZeit = dLg(w) & " " & VB6.Format(Now, "dd.MM.yyyy HH:mm:ss")
		Else
			TagDatumZeit = dLg(w) & " " & VB6.Format(Now, "dd.MM.yyyy HH:mm")
		End If
	End Function
	
	
	Public Function Get_ComputerName() As String
		Dim Bufer As String
		Dim BuferLen As Integer
		Bufer = New String(vbNullChar, 256)
		BuferLen = 256
		' The 256-character NUL buffer receives a NUL-terminated name, and Remove0 cuts it at that
		' terminator before lowercasing.
		GetComputerName(Bufer, BuferLen)
		Get_ComputerName = LCase(Remove0(Bufer))
	End Function
	
	Public Function Set_DateTimeS_1970(ByVal dt As Date) As Integer
		'Berechnung der Sekunden seit 1970-01-01 00:00
		Dim i As Long
		Dim dBegin As Date = CDate("1970-01-01 00:00:00")
		i = DateDiff(Microsoft.VisualBasic.DateInterval.Second, dBegin, dt)
		' Times before the epoch give 0.
		If i < 0 Then
			Set_DateTimeS_1970 = 0
		Else
			' Keeps the low 32 bits and reinterprets them as signed instead of letting CInt
			' overflow, so 2147483648 becomes (0 - &H80000000), which is -2147483648.
			Set_DateTimeS_1970 = CInt(((i And &HFFFFFFFFL) Xor &H80000000L) - &H80000000L)
		End If
	End Function
	
	
	Public Function Get_CurrentDateTimeS_1970(ByVal SecondsSince1970 As Double) As String
		Dim dt As Date
		Dim s1, s2, s3, s4, s5, s6 As String
		'31.01.2008 11:20:23
		
		If SecondsSince1970 < 0 Then
			SecondsSince1970 = 0
		End If
		Dim dBeginTimerRef As New DateTime(1970, 1, 1, _
			0, 0, 0)
		
		Const MAX_INTEGER As Double = 2147483647.0
		
		' The seconds are added in at most two steps, each no larger than 2147483647, and anything
		' beyond twice that is dropped. For example, 3000000000 is added as 2147483647 and then
		' 852516353.
		If SecondsSince1970 >= MAX_INTEGER + 1 Then
			Dim dMAX As Double = MAX_INTEGER
			' сначала делаем пробний шаг
			dt = DateAdd(DateInterval.Second, dMAX, _
				dBeginTimerRef)
			Dim dZ As Double = SecondsSince1970 - dMAX
			If dZ >= MAX_INTEGER + 1 Then
				dZ = MAX_INTEGER
			End If
			dt = DateAdd(DateInterval.Second, dZ, dt)
		Else
			dt = DateAdd(DateInterval.Second, SecondsSince1970, _
				dBeginTimerRef)
		End If
		
		' The result of DateAdd has an unspecified kind, which ToLocalTime treats as UTC. The text
		' shown is therefore local time.
		dt = dt.ToLocalTime
		
		s1 = str0(dt.Day, 2)
		s2 = str0(dt.Month, 2)
		s3 = str0(dt.Year, 4)
		
		s4 = str0(dt.Hour, 2)
		s5 = str0(dt.Minute, 2)
		s6 = str0(dt.Second, 2)
		
		Get_CurrentDateTimeS_1970 = s1 & "." & s2 & "." & s3 & " " & s4 & ":" & s5 & ":" & s6
	End Function
	
	
	Public Sub SaveFormSettings(ByVal f As Form)
		Dim s2 As String
		' Bounds are saved only while the form is in its normal state, so maximized or minimized
		' sizes do not overwrite them.
		If f.WindowState = 0 Then
			s2 = f.Name & "_LeftP"
			SaveSetting(AppTitle, XSETTINGS, s2, CStr(f.Left))
			s2 = f.Name & "_TopP"
			SaveSetting(AppTitle, XSETTINGS, s2, CStr(f.Top))
			s2 = f.Name & "_WidthP"
			SaveSetting(AppTitle, XSETTINGS, s2, CStr(f.Width))
			s2 = f.Name & "_HeightP"
			SaveSetting(AppTitle, XSETTINGS, s2, CStr(f.Height))
		End If
	End Sub
	
	Public Sub LoadFormSettings(ByVal f As Form)
		Dim s2 As String
		Dim ix As Integer
		Dim iy As Integer
		Dim ih As Integer
		Dim iw As Integer
		Dim b As Rectangle
		b = My.Computer.Screen.WorkingArea
		
		
		s2 = f.Name & "_HeightP"
		' Each value defaults to the form's current one. It is raised to at least 50 and then
		' capped to leave a 50-pixel margin inside the working area. Size is computed before
		' position because the position limits depend on it.
		ih = valI(GetSetting(AppTitle, XSETTINGS, s2, CStr(f.Height)))
		ih = MaxI(ih, 50)
		ih = MinI(ih, b.Height - 50)
		
		s2 = f.Name & "_WidthP"
		iw = valI(GetSetting(AppTitle, XSETTINGS, s2, CStr(f.Width)))
		iw = MaxI(iw, 50)
		iw = MinI(iw, b.Width - 50)
		
		s2 = f.Name & "_LeftP"
		ix = valI(GetSetting(AppTitle, XSETTINGS, s2, CStr(f.Left)))
		ix = MaxI(ix, 50)
		' The cap is applied after the minimum, so it wins. With a width of 1920, a saved width of
		' 2000 becomes 1870, and the left edge then becomes MinI(100, 0), which is 0.
		ix = MinI(ix, b.Width - iw - 50)
		
		s2 = f.Name & "_TopP"
		iy = valI(GetSetting(AppTitle, XSETTINGS, s2, CStr(f.Top)))
		iy = MaxI(iy, 50)
		iy = MinI(iy, b.Height - ih - 50)
		
		' Only sizable forms get their size restored. Other forms are only moved.
		If f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Then
			f.SetBounds(ix, iy, iw, ih)
		Else
			f.SetBounds(ix, iy, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
		End If
	End Sub
	
	Public Function TimerXXX() As String
		' Returns the last three digits of the rounded milliseconds since midnight: 12.3456
		' seconds gives 12346 and then "346".
		TimerXXX = Right(CStr(CInt(Microsoft.VisualBasic.DateAndTime.Timer * 1000)), 3)
	End Function
	
	
	Public Function Build_ValidFrom3Bytes(ByVal v3 As String) As String
		Dim b1, b2, b3 As Integer
		Dim year, month, day, h, m As Integer
		
		If v3.Length <> 6 Then
			Build_ValidFrom3Bytes = ""
			Exit Function
		End If
		' Any pair that is not valid hex becomes 0 through valHexStrI.
		b1 = valHexStrI(Mid(v3, 1, 2))
		b2 = valHexStrI(Mid(v3, 3, 2))
		b3 = valHexStrI(Mid(v3, 5, 2))
		
		' 11111000 00000111 11111111
		'  Day.        Mon    Year
		
		day = (b1 And 248) >> 3
		' Day, month and year are stored minus 1, minus 1 and minus 2000 respectively. The month's
		' four bits are split between the low three bits of b1 and the top bit of b2.
		month = ((b1 And 7) << 1) Or ((b2 And &H80) >> 7)
		year = b2 And &H7F
		
		h = (b3 And 248) >> 3
		' The low three bits of b3 are a minute code, and the top five bits are the hour. For
		' example, b3 = &H64 gives hour 12 and code 4, which is 12:30.
		Select Case b3 And 7

			Case 1
				m = 10
			Case 2
				m = 15
			Case 3
				m = 20
			Case 4
				m = 30
			Case 5
				m = 40
			Case 6
				m = 45
			Case 7
				m = 50
			Case Else
				m = 0
		End Select
		
		day = day + 1
		month = month + 1
		Build_ValidFrom3Bytes = CStr(2000 + year) & "-" & str0(month, 2) & "-" & str0(day, 2) & " " & str0(h, 2) & ":" & str0(m, 2)
	End Function
	
	Public Function Build_WTagAndDateDB(ByVal DateTimeDB As String) As String
		Dim w As Integer
		' With Monday as the first day, lg(17) to lg(23) map to Monday through Sunday. Only the
		' first ten characters, the date part, are passed on to DateDbToGr.
		w = Weekday(DateTimeDBToDate(DateTimeDB), FirstDayOfWeek.Monday)
		Dim x As String
		Select Case w
			Case 1
				x = lg(17)
			Case 2
				x = lg(18)
			Case 3
				x = lg(19)
			Case 4
				x = lg(20)
			Case 5
				x = lg(21)
			Case 6
				x = lg(22)
			Case 7
				x = lg(23)
			Case Else
				x = "<?>."
		End Select
		
		
		Build_WTagAndDateDB = x & " " & DateDbToGr(Mid(DateTimeDB, 1, 10))
	End Function
	
	' Возвращает TRUE, когда каталог успешно создан.
	Function MkDirX(ByVal d As String) As Boolean
		On Error GoTo Err_MkDir
		
		MkDir(d)
		MkDirX = True
		
Exit_MkDir:
		Exit Function
		
Err_MkDir:
		' Error 75 counts as success. Any other error shows a message, sets CancelProgram and
		' returns False.
		If Err.Number = 75 Then
			'Дирректории существуют.
			MkDirX = True
		Else
			Dim s1 As String
			s1 = Format2(CStr(Err.Number), Err.Description)
			MsgBox1(using2S(lg(47), s1, d), MsgBoxStyle.Critical, "")
			CancelProgram = True
		End If
		Resume Exit_MkDir
	End Function
End Module
