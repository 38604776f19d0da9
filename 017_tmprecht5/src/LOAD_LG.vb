' Loads the numbered text lines of one language section from a language file and checks that each
' number from 1 to anz appears exactly once. Option Compare Text makes every string comparison
' here case-insensitive, so "[uk]" in the file matches the "[UK]" header built below. LoadTextFile
' shows its own message box and returns False on a duplicate entry, a wrong highest entry number
' or a gap, so the caller only has to check the result.
Option Compare Text
Option Strict Off
Option Explicit On

Friend Module LOAD_LG
    Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim s10, s15, s As String
        Dim LgId, i, anz1, line_no As Integer
        Dim Abschnitt_gefunden As Boolean
        ' GR and UK are accepted as they are; any other code is kept only if its section has a key
        ' "0001", otherwise UK is used.
        Select Case LgExt
            Case "GR", "UK"
            Case Else
                s = SearchIniString(f, LgExt, "0001", "")
                If s = "" Then
                    LgExt = "UK"
                End If

        End Select

        s15 = "[" & UCase(LgExt) & "]"
        line_no = FreeFile()
        FileOpen(line_no, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)


        Do Until EOF(line_no) = True

            s = LineInput(line_no)

            If Abschnitt_gefunden = False Then
                ' The header must fill the whole line, and reading stops at the next line that
                ' starts with "[" after leading blanks.
                If s = s15 Then Abschnitt_gefunden = True
            Else 'Eintrag suchen
                If Left(LTrim(s), 1) = "[" Then Exit Do '### Abschnitt geändert ###

                ' An entry is four digits, "=" and the text, for example 0012="Abbrechen" gives
                ' LgId 12 and the text Abbrechen; every double quote in the text is removed, not
                ' only the outer ones. A slot that is already filled counts as a duplicate, so all
                ' slots must be empty before the call.
                If Mid(s, 5, 1) = "=" Then
                    LgId = valI(Mid(s, 1, 4))

                    If LgId > 0 And LgId <= anz Then
                        If lg(LgId) = "" Then
                            lg(LgId) = Replace(Mid(s, 6), Chr(34), "", 1, -1, CompareMethod.Text)
                        Else
                            FileClose(line_no)
                            s10 = using1S("Fehler in Datei: #.", f) & vbCrLf
                            s10 = s10 & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(LgId, 4), s15)
                            MsgBox(s10, mbs_48, AppTitle)
                            Return False
                        End If
                    End If
                    ' anz1 tracks the highest number seen, even outside 1 to anz: with anz = 300,
                    ' an entry 0305 makes anz1 305 and fails the count check. A missing section
                    ' leaves anz1 at 0, which fails too unless anz is 0.
                    If LgId > anz1 Then anz1 = LgId
                End If
            End If
        Loop
        FileClose(line_no)

        If anz1 <> anz Then
            s10 = f & vbCrLf
            s10 = s10 & using2S("hat # Textzeilen in Sektion: #.", anz1, s15) & vbCrLf & vbCrLf
            s10 = s10 & using1I("Erwartet wurden aber # Textzeilen !", anz)
            MsgBox(s10, mbs_48, AppTitle)
            Return False
        Else 'alle Einträge vorhanden ##########################################################
            For i = 1 To anz
                If lg(i) = "" Then
                    s10 = using1S("Fehler in Datei: #.", f) & vbCrLf
                    s10 = s10 & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), s15)
                    MsgBox(s10, mbs_48, AppTitle)
                    Return False
                End If
            Next i
        End If
        Return True

    End Function
End Module
