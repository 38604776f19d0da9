' Loads the numbered text lines of one language section of an INI-style file into the shared lg
' array, then checks that exactly the numbers 1 to anz are present. Option Compare Text makes the
' header match and the other string tests case-insensitive.
Option Compare Text

Module LOAD_LG
	Public Function LoadTextFile(ByVal f As String,ByVal LgExt As String, ByVal anz As Integer) As Boolean
		Dim nr as Integer
		Dim sect,zeile As String
		Dim lSectionEF,lSectionSt As Boolean
		Dim i,j As Integer
		sect="[" & UCase(LgExt) & "]"
		
		lSectionSt=False
		lSectionEF=False
		nr=Freefile()
		FileOpen(nr,f,OpenMode.Input,OpenAccess.Read,OpenShare.Shared,-1)
		While Not EOF(nr)
			zeile=LineInput(nr)
			If Not lSectionSt Then
				lSectionSt = (zeile=sect)
			Else
				lSectionEF = (Left(LTrim(zeile),1)="[")
				If lSectionEF Then Exit While
				' Only lines with "=" in column 5 count; for example, 0012="Hallo" gives i=12 and
				' lg(12)=Hallo, with every double quote removed.
				If MID(zeile,5,1) = "=" Then
					i=Val(MID(zeile,1,4))
					If i>0 And i<=anz Then
						' An already filled slot counts as a duplicate, so lg must hold empty
						' strings before the call.
						If lg(i)="" then
							lg(i)=Replace(MID(zeile,6),"""","")
						Else
							FileClose(nr)
							MsgBoxDbg(using1S("Fehler in Datei: #.",f) & vbNewLine & _
							USINGx.using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", _
										 str0(i,4),sect),vbExclamation)
							LoadTextFile=False
							Exit Function
						End If
					End If
					' j tracks the highest number seen, including numbers above anz, so any such
					' entry makes j differ from anz below.
					If i>j Then j=i
				End If
			End If
		End While
		FileClose(nr)
		If j<>anz Then
			MsgBoxDbg(f & vbNewLine & _
						USINGx.using2S("hat # Textzeilen in Sektion: #.",j,sect) & vbNewLine & vbNewLine & _
						USINGx.using1I("Erwartet wurden aber # Textzeilen !",anz) ,vbExclamation)
			LoadTextFile=False
		Else
			For i=1 To anz
				If lg(i)="" then
					MsgBoxDbg(using1S("Fehler in Datei: #.",f) & vbNewLine & _
					USINGx.using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", _
								 str0(i,4),sect),vbExclamation)
					LoadTextFile=False
					Exit Function
				End If
			Next i
			LoadTextFile=True
		End If
	End Function
End Module
