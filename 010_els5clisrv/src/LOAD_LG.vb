' Loads one language section of an INI-style text file into the string table CLISRVTCP1.lg, slots
' 1 to anz. Option Compare Text makes the header comparison ignore case. Duplicates, a wrong
' highest entry number, or gaps are reported through MsgBoxDbg and return False. A missing file
' makes FileOpen throw.
Option Compare Text
Module LOAD_LG

    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim lgsec As String
        Dim rstr As String
        Dim i As Integer, j As Integer
        Dim mx As Integer
        Dim nn As Boolean

        ' The whole line must equal this header, so leading or trailing spaces around it prevent a
        ' match.
        lgsec = "[" & UCase(LgExt) & "]"
        j = FreeFile()
        FileOpen(j, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        While Not EOF(j)
            rstr = LineInput(j)
            If nn = False Then
                nn = (rstr = lgsec)
            Else
                ' Once inside the section, the next line whose first non-blank character is "["
                ' ends it.
                If Left(LTrim(rstr), 1) = "[" Then Exit While
                If Mid(rstr, 5, 1) = "=" Then

                    ' Val reads the four-character prefix, e.g. "0012=Text" gives 12. A
                    ' non-numeric prefix gives 0, which is outside 1 to anz and is skipped.
                    i = Val(Mid(rstr, 1, 4))
                    If (i > 0) And (i <= anz) Then
                        ' Duplicate detection relies on lg(i) being empty before this call. An
                        ' earlier entry whose value was empty is not detected as a duplicate.
                        If CLISRVTCP1.lg(i) = "" Then
                            ' The value is everything after "=" with every double quote removed,
                            ' e.g. 0003="Hallo" stores Hallo.
                            CLISRVTCP1.lg(i) = Replace(Mid(rstr, 6), """", "")
                        Else
                            FileClose(j)
                            MsgBoxDbg(using1S("Fehler in Datei: #.", f) & vbCrLf & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(i, 4), lgsec), MsgBoxStyle.Exclamation, "")
                            LoadTextFile = False
                            Exit Function
                        End If
                    End If
                    ' Numbers above anz also raise mx, so they make the count check below fail.
                    If i > mx Then mx = i

                End If
            End If
        End While
        FileClose(j)
        If mx <> anz Then
            MsgBoxDbg(f & vbCrLf & using2S("hat # Textzeilen in Sektion: #.", CStr(mx), lgsec) & vbCrLf & vbCrLf & using1I("Erwartet wurden aber # Textzeilen !", anz), MsgBoxStyle.Exclamation, "")
            LoadTextFile = False
        Else
            ' A gap inside 1 to anz is still possible even when mx equals anz, so each slot is
            ' checked here.
            For i = 1 To anz
                If CLISRVTCP1.lg(i) = "" Then
                    MsgBoxDbg(using1S("Fehler in Datei: #.", f) & vbCrLf & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), lgsec), MsgBoxStyle.Exclamation, "")
                    LoadTextFile = False
                    Exit Function
                End If
            Next
            LoadTextFile = True
        End If
    End Function

End Module
