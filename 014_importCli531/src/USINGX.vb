' Fills "#" placeholders in a template string with values and returns the result. Each function
' finds the first run of consecutive "#" characters and uses its length as the field width. If the
' value is longer than the field, spaces are inserted in front of the run, so the value is never
' cut off. The value is then written over the field in place. The two-value versions start
' searching for a second run after the first one has been filled, and the Int16 versions widen
' their arguments and delegate.
Option Strict On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module USINGX
	Public Function using1I16(ByVal u As String, ByVal p1 As Int16) As String
		Return using1I(u, CInt(p1))
	End Function
	Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
		'ersetzt alle # durch eine int.zahl im sinne von '"-# ###;@"
		'als erstes sollten alle anderen variablen ausgeführt
		'und in den  string eingebettet werden!
		Dim a As Integer
		Dim poLen As Integer ' laenge oder position des textblocks
		Dim pos As Integer ' position des ersten zeichens
		Dim Sstring As String
		Dim s As String
		Dim k As Integer
		Sstring = u
		pos = InStr(u, "#")
		poLen = 1
		If pos <> 0 Then
			' Counts the "#" characters directly after pos; the loop stops at the first position
			' that holds no "#".
			For a = pos + 1 To Len(u)
				k = InStr(a, u, "#")
				If k <> a Then Exit For
				poLen = poLen + 1
			Next a
			' LTrim removes the leading space that Str puts before non-negative numbers, so only a
			' minus sign adds to the width, e.g. -5 needs 2 characters.
			a = Len(LTrim(Str(p1)))
			If a > poLen Then
				k = a - poLen
				s = Sstring
				' Example: "Nr ###" with 12345 gives a=5 and k=2, so the text becomes "Nr   ###"
				' and the 5-character field at position 4 covers both new spaces.
				Sstring = Mid(s, 1, pos - 1) & Space(k) & Mid(s, pos)
				poLen = a
			End If
			' The Mid statement overwrites exactly poLen characters and never changes the string's
			' length, so the widening above must come first.
			Mid(Sstring, pos, poLen) = VB6.Format(p1, StringS("@", poLen))
			Return Sstring
			'useX ohne #
		Else
			Return Sstring
		End If
	End Function
	Public Function using1S(ByVal u As String, ByVal p1 As String) As String
		Dim a As Integer
		Dim poLen As Integer ' laenge oder position des textblocks
		Dim pos As Integer ' position des ersten zeichens
		Dim Sstring As String
		Dim s As String
		Dim k As Integer
		Sstring = u
		pos = InStr(u, "#")
		poLen = 1
		If pos <> 0 Then
			For a = pos + 1 To Len(u)
				k = InStr(a, u, "#")
				If k <> a Then Exit For
				poLen = poLen + 1
			Next a
			a = Len(p1)
			If a > poLen Then
				k = a - poLen
				s = Sstring
				Sstring = Mid(s, 1, pos - 1) & Space(k) & Mid(s, pos)
				poLen = a
			End If
			' LSet pads a shorter value with trailing spaces, so an empty p1 leaves the field as
			' blanks.
			Mid(Sstring, pos, poLen) = LSet(p1, poLen)
			Return Sstring
			'useX ohne #
		Else
			Return Sstring
		End If
	End Function
	Public Function using2I16(ByVal u As String, ByVal p1 As Int16, ByVal p2 As Int16) As String
		Return using2I(u, CInt(p1), CInt(p2))
	End Function
	Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
		'2x nach #1 und #2 formatieren
		Dim a As Integer
		Dim poLen As Integer ' laenge oder position des textblocks
		Dim pos As Integer ' position des ersten zeichens
		Dim Sstring As String
		Dim s As String
		Dim f As Integer
		Dim k As Integer
		Dim pos2 As Integer
		Dim poLen2 As Integer
		Sstring = u
		pos = InStr(u, "#")
		poLen = 1
		If pos <> 0 Then
			For a = pos + 1 To Len(u)
				' When the loop exits, pos2 holds the next "#" after the first run, or 0 if there
				' is none. If the run reaches the end of u, pos2 instead holds a position inside
				' the run.
				pos2 = InStr(a, u, "#")
				If pos2 <> a Then Exit For
				poLen = poLen + 1
			Next a
			a = Len(LTrim(Str(p1)))
			If a > poLen Then
				k = a - poLen
				' Widening shifts everything after the first field, so the second field's position
				' moves by the same k.
				If pos2 > 0 Then pos2 = pos2 + k
				s = Sstring
				Sstring = Mid(s, 1, pos - 1) & Space(k) & Mid(s, pos)
				poLen = a
			End If
			Mid(Sstring, pos, poLen) = VB6.Format(p1, StringS("@", poLen))
			f = pos2
			poLen2 = 1
			' A second field that is 0 or lies inside the first field means there is no second
			' run, and only p1 is filled. Example: "# -> #" with 1 and 3 gives f=6 and the result
			' "1 -> 3".
			If f < pos + poLen Then
				Return Sstring
			Else
				' The second run is measured in Sstring, not u, because any widening has already
				' been applied there.
				For a = f + 1 To Len(Sstring)
					k = InStr(a, Sstring, "#")
					If k <> a Then Exit For
					poLen2 = poLen2 + 1
				Next a
				a = Len(LTrim(Str(p2)))
				If a > poLen2 Then
					k = a - poLen2
					s = Sstring
					Sstring = Mid(s, 1, f - 1) & Space(k) & Mid(s, f)
					poLen2 = a
				End If
				Mid(Sstring, f, poLen2) = VB6.Format(p2, StringS("@", poLen2))
				Return Sstring
			End If
			'useX ohne #
		Else
			Return Sstring
		End If
	End Function
	Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
		'2x nach #1 und #2 formatieren
		Dim a As Integer
		Dim poLen As Integer ' laenge oder position des textblocks
		Dim pos As Integer ' position des ersten zeichens
		Dim Sstring As String
		Dim s As String
		Dim f As Integer
		Dim k As Integer
		Dim pos2 As Integer
		Dim poLen2 As Integer
		Sstring = u
		pos = InStr(u, "#")
		poLen = 1
		If pos <> 0 Then
			For a = pos + 1 To Len(u)
				pos2 = InStr(a, u, "#")
				If pos2 <> a Then Exit For
				poLen = poLen + 1
			Next a
			a = Len(p1)
			If a > poLen Then
				k = a - poLen
				If pos2 > 0 Then pos2 = pos2 + k
				s = Sstring
				Sstring = Mid(s, 1, pos - 1) & Space(k) & Mid(s, pos)
				poLen = a
			End If
			Mid(Sstring, pos, poLen) = LSet(p1, poLen)
			f = pos2
			poLen2 = 1
			If f < pos + poLen Then
				Return Sstring
			Else
				For a = f + 1 To Len(Sstring)
					k = InStr(a, Sstring, "#")
					If k <> a Then Exit For
					poLen2 = poLen2 + 1
				Next a
				a = Len(p2)
				If a > poLen2 Then
					k = a - poLen2
					s = Sstring
					Sstring = Mid(s, 1, f - 1) & Space(k) & Mid(s, f)
					poLen2 = a
				End If
				Mid(Sstring, f, poLen2) = LSet(p2, poLen2)
				Return Sstring
			End If
			'useX ohne #
		Else
			Return Sstring
		End If
	End Function
End Module
