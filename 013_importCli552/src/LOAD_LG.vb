' Loads the numbered texts of one language section into LanguageTexts and checks that entries 1 to
' 41 are all present, each exactly once. Problems are shown in a message box and make the result
' False. Option Compare Text makes the string comparisons below ignore case.
Option Compare Text

Module LOAD_LG
    ''' <summary>
    ''' Only indices 1 to 41 are ever filled, and index 0 is cleared but stays unused.
    ''' </summary>
    Public LanguageTexts(41) As String
    Const MAX_SZ = 41

    Function LoadTextFile(ByVal f As String, ByVal LgExt As String) As Boolean
        Dim m, ee, anz As Integer
        Dim sb, s As String
        Dim rc As Boolean
        Dim fnum As Integer
        Dim SectFound As Boolean
        '              #=12345678901234567890123456789012345678901234567890
        Const MbText = "Fehler in Datei: #."
        Const MbEintrag = "Eintrag: '#=' im Abschnitt: '#' wurde "

        '* Zeilen aus Datei <Typ>.lang im Abschnitt [<Ext>] holen
        '*
        For m = 0 To MAX_SZ
            LanguageTexts(m) = ""
        Next

        sb = "[" & UCase(LgExt) & "]"
        fnum = FreeFile()
        FileOpen(fnum, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        While Not EOF(fnum)

            s = LineInput(fnum)

            If Not SectFound Then
                ' The header must match the whole line with no leading spaces. Lines before it are
                ' skipped.
                SectFound = (s = sb)
            Else
                ' The next section header, with or without leading spaces, ends reading.
                If Left(LTrim(s), 1) = "[" Then Exit While

                ' An entry is four number characters, '=' in column 5 and its text from column 6.
                ' For example, "0007=Abbrechen" stores Abbrechen in LanguageTexts(7), with any
                ' quote characters removed.
                If Mid(s, 5, 1) <> "=" Then GoTo nexti

                ee = Val(Mid(s, 1, 4))
                If ee > 0 And ee <= MAX_SZ Then
                    If LanguageTexts(ee) = "" Then
                        LanguageTexts(ee) = Replace(Mid(s, 6), """", "")
                    Else
                        ' A second entry with the same number closes the file and returns False,
                        ' because rc is still False.
                        FileClose(fnum)
                        MsgBox(using1S(MbText, f) & vbCrLf & using2S(MbEintrag & "doppelt gefunden.!", PadNumber(ee, 4), sb), MsgBoxStyle.Exclamation, AppTitle)
                        rc = False
                        Exit Function
                    End If
                End If
                ' anz tracks the highest number seen, including numbers above 41, so those make
                ' the count check below fail.
                If anz < ee Then anz = ee
            End If
        nexti:
        End While
        FileClose(fnum)

        ' Only the highest number is compared here, and gaps are caught by the loop below. A
        ' missing section leaves anz at 0.
        If anz <> MAX_SZ Then
            MsgBox(f & vbCrLf & using2S("hat # Textzeilen in Sektion: #.", anz, sb) & vbCrLf & vbCrLf & using1I("Erwartet wurden aber # Textzeilen !", MAX_SZ), MsgBoxStyle.Exclamation, AppTitle)
            rc = False
        Else
            For ee = 1 To MAX_SZ
                If LanguageTexts(ee) = "" Then
                    MsgBox(using1S(MbText, f) & vbCrLf & using2S(MbEintrag & "nicht gefunden.!", PadNumber(ee, 4), sb), MsgBoxStyle.Exclamation, AppTitle)
                    rc = False
                    Exit Function
                End If
            Next
            rc = True
        End If
nexte:
        LoadTextFile = rc
    End Function

End Module
