' Loads the numbered text lines of one language section from an INI-style file into the global lg
' array and checks that every number from 1 to anz appears exactly once. Option Compare Text makes
' the section-name and bracket comparisons case-insensitive. On any problem it shows a message and
' returns False.
Option Compare Text
Option Explicit On

Module LOAD_LG1
	Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
		' Slots 1 to 96 are cleared so that an empty slot can mean "not yet read"; slots above 96
		' are not reset here.
		lg(0) = "Unused"
		Dim Index As Integer = 1
		Do While Index <= 96
			lg(Index) = ""
            Index = Index + 1
        Loop 
        Dim AnzahlRows As Integer
        Dim SectionName As String = "[" & UCase(LgExt) & "]"
		Dim ErrMsg As String
		Dim SektionGefunden As Boolean
		
		Dim FileID As Integer = FreeFile()
		FileOpen(FileID, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		Do While Not EOF(FileID)
            Dim sLine As String = LineInput(FileID)
            If Not SektionGefunden Then
                SektionGefunden = (sLine = SectionName)
            Else
                ' After the section is found, the next line starting with "[" (ignoring leading
                ' spaces) ends it.
                If Left(LTrim(sLine), 1) = "[" Then
                    Exit Do
                Else
                    ' Lines have the form NNNN=text. For example, "0012="Hallo"" gives Index 12
                    ' and text Hallo, because all double quotes are removed.
                    If Mid(sLine, 5, 1) = "=" Then
                        Index = CInt(Val(Mid(sLine, 1, 4)))
                        If Index > 0 And Index <= anz Then
                            ' A non-empty slot means this number has already been read in the
                            ' section, so it is reported as a duplicate. An entry whose text is
                            ' empty after quote removal does not fill its slot.
                            If lg(Index) = "" Then
                                lg(Index) = Replace(Mid(sLine, 6), """", "")
                            Else
                                FileClose(FileID)
                                ErrMsg = USINGX.using1S("Fehler in Datei: #.", f) & Chr(13) & Chr(10)
                                ErrMsg = ErrMsg & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(Index, 4), SectionName)
                                MsgBox1(ErrMsg, MsgBoxStyle.Exclamation, "")
                                Return False
                            End If
                        End If
                        ' This runs for any number, even one above anz, so for example an entry 97
                        ' with anz=96 makes AnzahlRows 97 and fails the check below.
                        If Index > AnzahlRows Then AnzahlRows = Index
                    End If
                End If
            End If
        Loop
		FileClose(FileID)
		If AnzahlRows <> anz Then
			ErrMsg = f & Chr(13) & Chr(10)
			ErrMsg = ErrMsg & USINGX.using2S("hat # Textzeilen in Sektion: #.", CStr(AnzahlRows), SectionName) & Chr(13) & Chr(10) & Chr(13) & Chr(10)
			ErrMsg = ErrMsg & USINGX.using1I("Erwartet wurden aber # Textzeilen !", anz)
			MsgBox1(ErrMsg, MsgBoxStyle.Exclamation, "")
			Return False
		End If
		Index = 1
		' The highest number can equal anz while lower numbers are still missing or empty, so each
		' slot is checked here.
		Do While Index <= anz
			If lg(Index) = "" Then
				ErrMsg = USINGX.using1S("Fehler in Datei: #.", f) & Chr(13) & Chr(10)
				ErrMsg = ErrMsg & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(Index, 4), SectionName)
				MsgBox1(ErrMsg, MsgBoxStyle.Exclamation, "")
				Return False
			End If
            Index = Index + 1
        Loop 
        Return True
    End Function
End Module
