Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module USINGX
	
	
	''' <summary>
	''' Short overload; the value is widened to Integer and formatted the same way as in using1I.
	''' </summary>
	Public Function using1I16(ByVal  u As String, ByVal p1 As Short) As String
		using1I16 = using1I(u, p1)
	End Function

    '  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	'  besetzt Platzhalter mit einer Ganzzahl
	'  Eingabe:    1. String mit Platzhaltern. "#" sind reserviert.
	'              2. Ganzzahl
	'  Ausgabe:    Eingabestring, in den die Zahl reingemischt wurde
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
		' Only the first run of consecutive "#" is filled, and any later "#" stay in the result.
		' Without a "#" the template is returned unchanged.
		Dim x As String ' Rückgabewert
		' Hilfsvariable
		Dim i1 As Integer ' Position einer neuen Raute
		Dim i2 As Integer ' Länge der aktuellen Raute
		Dim i3 As Integer
		Dim xx As String
		Dim i4 As Integer
		
		x = u
		i1 = InStr(u, "#")
		i2 = 1
		If (i1 = 0) Then
			using1I = x
		Else
			' i1 zeigt jetzt auf das erste "#"-Zeichen in der Platzhalterbeschreibung ...
			
			For i3 = i1 + 1 To Len(u) ' hier die Länge der schon ermittelten "#"-Sequenz
				' The run ends at the first position that is not "#"; i2 counts its length.
				If (InStr(i3, u, "#") <> i3) Then Exit For
				i2 = i2 + 1
			Next 
			
			' Jetzt wird bestimmt, wieviel Zeichen die Zahl nach der Formatierung
			' nach is Format belegt:
			i3 = Len(LTrim(Str(p1)))
			
			
			' i3 ist die Länge der Zahl nach der Formatierung.
			' Die Stelle "i1" im String "x" besitzt die Länge "i2".
			' i3 muß mit i2 auf Übereinstimmung gebracht werden.
			If (i3 > i2) Then
				' Die Platzhalterstelle ist zu klein.
				' Sie muß noch um die Differenz vergrößert werden...
				i4 = i3 - i2
				xx = x
				' Spaces go in front of the run so that the padding plus the run is as wide as the
				' number, e.g. "Anz: ##." with 12345: i1=6, i2=2, i3=5, three spaces are inserted,
				' and Mid(x, 6, 5) then gives "Anz: 12345.".
				x = Mid(xx, 1, i1 - 1) & Space(i4) & Mid(xx, i1) ' fügt die Differenz
				i2 = i3 ' setzt i2 auf die neue Stellenanzahl...
			End If
			
			' The Mid statement keeps the length of x, so text after the placeholder stays in
			' place. A shorter number is padded with spaces to the placeholder width by the "@"
			' format.
			Mid(x, i1, i2) = VB6.Format(p1, StringS("@", i2)) ' schiebt die Zahl in "x" rein
			using1I = x ' und Fertig
		End If
	End Function
	
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	'  belegt Platzhalter(Variablen) mit einer Zeichenkette
	'
	'  1. Parameter: der Text, der als Gerüst dient
	'  2. Parameter: die anzufügende Zeichenkette
	'
	'  Ausgabe....:  verändertes Gerüst mit eingefügter Zeichenkette
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	Public Function using1S(ByVal u As String, ByVal p1 As String) As String
		' Same rules as using1I, but the width needed is Len(p1) itself.
		Dim x As String ' Rückgabewert
		' Hilfsvariable
		Dim i1 As Integer ' Position einer neuen Raute
		Dim i2 As Integer ' Länge der aktuellen Raute
		Dim i3 As Integer
		Dim xx As String
		Dim i4 As Integer
		
		x = u
		i1 = InStr(u, "#")
		i2 = 1
		If (i1 = 0) Then
			using1S = x
		Else
			' i1 zeigt jetzt auf das erste "#"-Zeichen in der Platzhalterbeschreibung ...
			
			For i3 = i1 + 1 To Len(u) ' hier die Länge der schon ermittelten "#"-Sequenz
				If (InStr(i3, u, "#") <> i3) Then Exit For
				i2 = i2 + 1
			Next 
			
			' Jetzt wird bestimmt, wieviel Zeichen der String benötigt
			i3 = Len(p1) ' Die Anzahl der Zeichen  bestimmen.
			
			
			' Die Stelle "i1" im String "x" besitzt die Länge "i2".
			' i3 muß mit i2 auf Übereinstimmung gebracht werden.
			If (i3 > i2) Then
				' Die Platzhalterstelle ist zu klein.
				' Sie muß noch um die Differenz vergrößert werden...
				i4 = i3 - i2
				xx = x
				x = Mid(xx, 1, i1 - 1) & Space(i4) & Mid(xx, i1) ' fügt die Differenz
				i2 = i3 ' setzt i2 auf die neue Stellenanzahl...
			End If
			
			' A shorter or empty p1 is padded with spaces to the run's width.
			Mid(x, i1, i2) = LSet(p1, i2) ' eigentliche Funktion:
			using1S = x
		End If
	End Function
	
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	'  besetzt 2 Platzhalter mit 2 Ganzzahlen
	'  Eingabe: 1. String mit Platzhaltern. "#" sind reserviert.
	'           2. Ganzzahl
	'           3. Ganzzahl
	'  Ausgabe: Das Eingabegerüst mit den neu eingetragenen Zahlen
	'           Logischerweise aehnliche Funktion wie using2S
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
		' Short overload; the values are widened to Integer and filled as in using2I.
		using2I16 = using2I(u, p1, p2)
	End Function
	
	Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
		' Fills the first two "#" runs in order and keeps the text before, between and after them.
		' With only one run, p2 is not used.
		Dim x As String ' Rückgabewert
		' Hilfsvariable
		Dim i1 As Integer ' Position einer neuen Raute
		Dim i2 As Integer ' Länge der aktuellen Raute
		Dim i3 As Integer ' u bzw. x
		Dim i4 As Integer ' Hilfsindex innerhalb der For-Next-Schleife
		Dim i5 As Integer ' alte Position der Raute beim 2. Platzhalter
		Dim i6 As Integer ' verschiebungswert
		Dim xx As String
		Dim i7 As Integer
		
		x = u
		i1 = InStr(u, "#")
		i2 = 1
		If (i1 = 0) Then
			using2I = x
		Else
			' Der Bereich bis zur Raute wird nicht verändert.
			' i1 zeigt jetzt auf das erste "}#"-Zeichen in der Platzhalterbeschreibung ...
			For i3 = i1 + 1 To Len(u) ' hier die Länge der schon ermittelten "#"-Sequenz
				' After the loop, i5 holds the InStr result that ended the run: the start of the
				' second run, or 0 if u has no further "#".
				i5 = InStr(i3, u, "#") ' ermittelt ohne rückweise, ob die Reihe "#" noch andauert
				If (i5 <> i3) Then Exit For
				i2 = i2 + 1
			Next 
			' Jetzt wird bestimmt, wieviel Zeichen die Zahl nach der Formatierung
			' innerhalb is Format zur Darstellung benötigt:
			i3 = Len(LTrim(Str(p1))) ' zum z.B. aus i3 und i4 ein i3 zu basteln...
			
			' i3 ist die Länge der Zahl nach der Formatierung.
			' Die Stelle "i1" im String "x" besitzt die Länge "i2".
			' i3 muß mit i2 auf Übereinstimmung gebracht werden.
			If (i3 > i2) Then
				' Die Platzhalterstelle ist zu klein.
				' Sie muß noch um die Differenz vergrößert werden...
				i6 = i3 - i2
				' Spaces inserted for the first value push the second run right by the same
				' amount, e.g. i5=12 and i6=3 make it 15.
				If i5 > 0 Then i5 = i5 + i6 ' Verschiebung gilt auch für den 2. Platzhalter !
				xx = x
				x = Mid(xx, 1, i1 - 1) & Space(i6) & Mid(xx, i1) ' fügt die Differenz
				i2 = i3 ' setzt i2 auf die neue Stellenanzahl...
			End If
			' Mid keeps the length of x, so i5 still points at the second run after this write.
			Mid(x, i1, i2) = VB6.Format(p1, StringS("@", i2)) ' schiebt die Zahl in "x" rein
			' Der Bereich zwischen den Platzhaltern wird nicht verändert.
			' Ermittlung des 2. Platzhalters
			i7 = i5
			i3 = 1
			' i7 below i1 means no second "#" was found, because InStr gave 0, so only p1 is
			' filled.
			If (i7 >= i1 + i2) Then
				' Der zweite Platzhalter existiert
				For i5 = i7 + 1 To Len(x) ' hier die Länge der schon ermittelten "#"-Sequenz
					i4 = InStr(i5, x, "#") ' ermittelt ohne rückweise, ob die Reihe "#" noch andauert
					If (i4 <> i5) Then Exit For
					i3 = i3 + 1
				Next 
				
				' i3 ist die Länge des Platzhalters in x
				' Jetzt wird bestimmt, wieviel Zeichen die Zahl nach der Formatierung
				' innerhalb is Format zur Darstellung benötigt:
				i5 = Len(LTrim(Str(p2))) ' zum z.B. aus i3 und i4 ein i3 zu basteln...
				
				If (i5 > i3) Then
					' i3 ist die Länge der Zahl nach der Formatierung.
					' Die Stelle "i1" im String "x" besitzt die Länge "i2".
					' i3 muß mit i2 auf Übereinstimmung gebracht werden.
					' Die Platzhalterstelle ist zu klein.
					' Sie muß noch um die Differenz vergrößert werden...
					i6 = i5 - i3
					xx = x
					' Widening happens in front of the second run only, so the first value keeps
					' its place.
					x = Mid(xx, 1, i7 - 1) & Space(i6) & Mid(xx, i7) ' fügt die Differenz
					i3 = i5 ' setzt i3 auf die neue Stellenanzahl...
				End If
				Mid(x, i7, i3) = VB6.Format(p2, StringS("@", i3)) ' schiebt die Zahl in "x" rein
			End If
			using2I = x ' und Fertig
		End If
	End Function
	
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	'  besetzt 2 Platzhalter mit 2 Zeichenketten
	'  Eingabe: 1. String mit Platzhaltern. "#" sind reserviert.
	'           2. String mit einzubetzender Zeichenkette
	'           3. String mit einzubetzender Zeichenkette
	'  Ausgabe: Das Eingabegerüst mit den neu eingetragenen Zeichenketten
	'           Logischerweise aehnliche Funktion wie using2I
	'  %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
	Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
		' String counterpart of using2I; the widths needed are Len(p1) and Len(p2).
		Dim x As String ' Rückgabewert
		' Hilfsvariable
		Dim i1 As Integer ' Position einer neuen Raute
		Dim i2 As Integer ' Länge der aktuellen Raute
		Dim i3 As Integer ' u bzw. x
		Dim i4 As Integer ' Hilfsindex innerhalb der For-Next-Schleife
		Dim i5 As Integer ' alte Position der Raute beim 2. Platzhalter
		Dim i6 As Integer ' verschiebungswert
		Dim xx As String
		Dim i7 As Integer
		
		x = u
		i1 = InStr(u, "#")
		i2 = 1
		If (i1 = 0) Then
			using2S = x
		Else
			' Der Bereich bis zur Raute wird nicht verändert.
			' i1 zeigt jetzt auf das erste "}#"-Zeichen in der Platzhalterbeschreibung ...
			For i3 = i1 + 1 To Len(u) ' hier die Länge der schon ermittelten "#"-Sequenz
				i5 = InStr(i3, u, "#") ' ermittelt ohne rückweise, ob die Reihe "#" noch andauert
				If (i5 <> i3) Then Exit For
				i2 = i2 + 1
			Next 
			' Jetzt wird bestimmt, wieviel Zeichen der String benötigt
			i3 = Len(p1) ' Die Anzahl der Zeichen  bestimmen.
			
			
			' i3 ist die Länge der Zahl nach der Formatierung.
			' Die Stelle "i1" im String "x" besitzt die Länge "i2".
			' i3 muß mit i2 auf Übereinstimmung gebracht werden.
			If (i3 > i2) Then
				' Die Platzhalterstelle ist zu klein.
				' Sie muß noch um die Differenz vergrößert werden...
				i6 = i3 - i2
				If i5 > 0 Then i5 = i5 + i6 ' Verschiebung gilt auch für den 2. Platzhalter !
				xx = x
				x = Mid(xx, 1, i1 - 1) & Space(i6) & Mid(xx, i1) ' fügt die Differenz
				i2 = i3 ' setzt i2 auf die neue Stellenanzahl...
			End If
			
			' As in using1S, a p1 shorter than its run is padded with spaces.
			Mid(x, i1, i2) = LSet(p1, i2) ' eigentliche Funktion eins:
			' Der Bereich zwischen den Platzhaltern wird nicht verändert.
			' Ermittlung des 2. Platzhalters
			i7 = i5
			i3 = 1
			If (i7 >= i1 + i2) Then
				' Der zweite Platzhalter existiert
				For i5 = i7 + 1 To Len(x) ' hier die Länge der schon ermittelten "#"-Sequenz
					i4 = InStr(i5, x, "#") ' ermittelt ohne rückweise, ob die Reihe "#" noch andauert
					If (i4 <> i5) Then Exit For
					i3 = i3 + 1
				Next 
				' i3 ist die Länge des Platzhalters in x
				
				' Jetzt wird bestimmt, wieviel Zeichen die Zahl benötigt
				i5 = Len(p2) ' Die Anzahl der Zeichen  bestimmen.
				
				If (i5 > i3) Then
					' i3 ist die Länge der Zahl nach der Formatierung.
					' Die Stelle "i1" im String "x" besitzt die Länge "i2".
					' i3 muß mit i2 auf Übereinstimmung gebracht werden.
					' Die Platzhalterstelle ist zu klein.
					' Sie muß noch um die Differenz vergrößert werden...
					i6 = i5 - i3
					xx = x
					x = Mid(xx, 1, i7 - 1) & Space(i6) & Mid(xx, i7) ' fügt die Differenz
					i3 = i5 ' setzt i3 auf die neue Stellenanzahl...
				End If
				
				' A shorter p2 is padded with spaces to the second run's width.
				Mid(x, i7, i3) = LSet(p2, i3) ' eigentliche Funktion zwei:
			End If
			using2S = x ' und Fertig
		End If
	End Function
End Module
