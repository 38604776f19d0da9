' Loads entries 1 to anz of one language section of an INI-style text file into the shared lg
' array and reports whether the load succeeded. GR and UK are taken as they are. Any other code is
' probed by looking up key 0001 in its section, and falls back to UK if that lookup gives nothing.
' Lines are scanned until the section header is found. From there, lines of the form NNNN=text are
' collected until the next header. The function fails with a message box on a duplicate key, a
' wrong highest key or a missing entry.
Option Compare Text
Option Strict Off
Option Explicit On
Module LOAD_LG
    '======================================================
    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim S As String
        Dim SecMark As String
        Dim LgHandle As Integer
        Dim i As Integer
        Dim textNr As Integer
        Dim maxNr As Integer
        Dim FoundSec As Boolean
        Select Case LgExt
            Case "GR", "UK" '--- ok ---
            Case Else : S = SearchIniString(f, LgExt, "0001", "")
                If S = "" Then LgExt = "UK"
        End Select
        SecMark = "[" & UCase$(LgExt) & "]"
        LgHandle = FreeFile()
        FileOpen(LgHandle, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do Until (EOF(LgHandle))
            S = LineInput(LgHandle)
            If (FoundSec = False) Then
                ' Option Compare Text makes this header match case-insensitive, but the whole line
                ' must match, so spaces around the header prevent a match.
                If (S = SecMark) Then FoundSec = True
            Else
                If (Left$(LTrim$(S), 1) = "[") Then
                    Exit Do
                End If
                ' The key is the first four characters. For example, "0012=Alarm" stores "Alarm"
                ' in lg(12).
                If (Mid$(S, 5, 1) = "=") Then
                    textNr = ValI16(Mid$(S, 1, 4))
                    ' Keys outside 1..anz are not stored but still raise maxNr below. With anz 40,
                    ' an entry 0041 makes maxNr 41 and the load fails.
                    If textNr > 0 And textNr <= anz Then
                        ' Duplicate detection relies on lg being empty beforehand. An entry whose
                        ' text is empty or only quotes counts as unfilled and is reported as
                        ' missing by the final loop.
                        If lg(textNr) = "" Then
                            lg(textNr) = Replace(Mid$(S, 6), """", "")
                        Else
                            FileClose(LgHandle)
                            MsgBox(using1S("Fehler in Datei: #.", f) & vbCrLf & _
                                   using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(textNr, 4), SecMark) _
                                   , MsgBoxStyle.Exclamation, AppTitle)
                            LoadTextFile = False
                            Exit Function
                        End If
                    End If
                    If textNr > maxNr Then maxNr = textNr
                End If
            End If
        Loop
        FileClose(LgHandle)
        ' The highest key seen must equal anz exactly, so fewer or extra keys are both rejected.
        If maxNr <> anz Then
            MsgBox(f & vbCrLf & _
                   using2S("hat # Textzeilen in Sektion: #.", CStr(maxNr), SecMark) & vbCrLf & vbCrLf & _
                   using1I("Erwartet wurden aber # Textzeilen !", anz) _
                   , MsgBoxStyle.Exclamation, AppTitle)
            LoadTextFile = False
            Exit Function
        End If
        For i = 1 To anz
            If lg(i) = "" Then
                MsgBox(using1S("Fehler in Datei: #.", f) & vbCrLf & _
                       using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), SecMark) _
                       , MsgBoxStyle.Exclamation, AppTitle)
                LoadTextFile = False
                Exit Function
            End If
        Next i
        LoadTextFile = True
    End Function
End Module
