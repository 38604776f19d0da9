Option Compare Text
Option Strict Off
Option Explicit On

Module LOAD_LG
	
	''' <summary>
	''' Fills lg(1..anz) from section [LgExt] of f. Returns True only if every number 1..anz appears
	''' once with text and no number above anz appears. lg(1..anz) must be empty on entry, or the
	''' entries are reported as duplicates.
	''' </summary>
	Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
		Dim z1 As String
		Dim i1 As Integer
		Dim i2 As Integer
		Dim InSect As Boolean
		Dim x As String
		Dim maxi As Integer
		
		Select Case LgExt
			' GR and UK are taken without a check. Option Compare Text makes this match and the
			' header match below case-insensitive.
			Case "GR", "UK"
				
			Case Else
				
				' Ist das Sprachkürzel in der ini-Datei enthalten ?
				x = SearchIniString(f, LgExt, "0001", "")
				' Any other code falls back to UK when its key "0001" yields an empty string.
				If x = "" Then LgExt = "UK"
				
		End Select
		
		' Suchstring erzeugen
		z1 = "[" & UCase(LgExt) & "]"
		
		'   ***********************************************************************
		'    Ermittlung der Nachrichten für den eigenen Teil
		'   ***********************************************************************
		i1 = FreeFile
		FileOpen(i1, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		' Solange Datensätze lesen bis der richtige Language-Header gefunden ist !
		While Not EOF(i1)
			x = LineInput(i1)
			If InSect = False Then
				' Welcher Abschnitt ?
				If x = z1 Then
					InSect = True
				End If
			Else
				' The section ends at the next line whose first non-blank character is "[".
				If Left(LTrim(x), 1) = "[" Then Exit While
				'  Prüfung ob ein Messagestring in die Datei kommen soll
				If Mid(x, 5, 1) = "=" Then
					' Lines look like 0012="Text": four digits, "=" in column 5, and text from
					' column 6 with every double quote removed.
					i2 = valI16(Mid(x, 1, 4))
					If (i2 > 0) And (i2 <= anz) Then
						' An entry with empty text stays "", is reported as missing later, and a
						' repeat of it is not caught as a duplicate.
						If lg(i2) = "" Then
							lg(i2) = Replace(Mid(x, 6), """", "")
						Else
							' Derselbe Zähler wurde doppelt benutzt:
							FileClose(i1)
							MsgBox(using1S("Fehler in Datei: #.", f) & vbNewLine & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(i2, 4), z1), MsgBoxStyle.Exclamation, AppTitle)
							LoadTextFile = False
							Exit Function
						End If
					End If
					' Numbers above anz are not stored but still raise maxi, so they fail the
					' count check below.
					If i2 > maxi Then maxi = i2
				End If
			End If
		End While
		FileClose(i1)
		' A missing section leaves maxi at 0, which fails here unless anz is 0.
		If maxi <> anz Then
			MsgBox(f & vbNewLine & using2S("hat # Textzeilen in Sektion: #.", CStr(maxi), z1) & vbNewLine & vbNewLine & using1I("Erwartet wurden aber # Textzeilen !", anz), MsgBoxStyle.Exclamation, AppTitle)
			LoadTextFile = False
		Else
			' Prüfung, ob alle Texte ge ladden wurden.
			For i2 = 1 To anz
				' Prüfung, ob die sprachabhängigen Text fehlen.
				If lg(i2) = "" Then
					MsgBox(using1S("Fehler in Datei: #.", f) & vbNewLine & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i2, 4), z1), MsgBoxStyle.Exclamation, AppTitle)
					LoadTextFile = False
					Exit Function
				End If
			Next 
			LoadTextFile = True
		End If
	End Function
End Module
