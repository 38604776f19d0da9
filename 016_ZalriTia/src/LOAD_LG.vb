' Loads one language's UI strings into the shared LG array from a language file in the application
' folder, so other code can read captions and messages by number. LoadLanguage checks the code and
' the file, clears LG, and then calls LoadTextFile. LoadTextFile reads only the matching section
' and enforces that slots 1 to MAX_SZ are each filled exactly once. Option Compare Text makes the
' section header match case-insensitive.
Option Compare Text

Friend Module LOAD_LG

    Private Const MAX_SZ = 49

    ''' <summary>
    ''' Indexes run 0 to MAX_SZ, but only 1 to MAX_SZ are ever loaded, so LG(0) stays empty.
    ''' </summary>
    Public LG(MAX_SZ) As String

    Public Function LoadLanguage(ByVal LgExt As String) As Boolean
        Dim FilePath As String
        Dim FullName As String
        Dim LoadMessage As String
        ' Any unlisted code, including an empty one, falls back to the GR section.
        Select Case UCase(LgExt)
            Case "UK", "NL", "FR", "SP", "IT"
            Case Else
                LgExt = "GR"
        End Select
        FilePath = My.Application.Info.DirectoryPath()
        If Not Right(FilePath, 1) = "\" Then FilePath = FilePath & "\"
        FullName = FilePath & "SolnoRio-IPConfig.lg"
        If Not New System.IO.FileInfo(FullName).Exists() Then
            ' LCID 1031 is German (Germany), so that UI culture gets the German message.
            If My.Application.Culture.LCID() = 1031 Then
                LoadMessage = using1S("Sprachdatei: # wurde nicht gefunden !", AddChr34(FullName))
            Else
                LoadMessage = using1S("Language file: # not found !", AddChr34(FullName))
            End If
            MsgBox(LoadMessage, MsgBoxStyle.Exclamation, "SolnoRio-IPConfig")
            Return False
        Else
            Dim i As Integer
            ' Clearing is required because LoadTextFile treats a non-empty slot as a duplicate
            ' entry. Without it, reloading a language would fail at the first key.
            For i = 0 To LG.Length() - 1
                LG(i) = ""
            Next
            If LoadTextFile(FullName, LgExt) = False Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Function LoadTextFile(ByVal f As String, ByVal LgExt As String) As Boolean
        ' With LgExt "uk", this builds "[UK]".
        Dim SectionStart As String = "[" & UCase(LgExt) & "]"
        Dim lPos As Integer
        Dim Text As String
        Dim Value As Integer
        Dim KeyName As String
        Dim MaxVal As Integer
        Dim Found As Boolean
        Dim iFilNr As Integer = FreeFile()
        FileOpen(iFilNr, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do Until EOF(iFilNr)
            Text = LineInput(iFilNr)
            If Not Found Then
                If Text = SectionStart Then Found = True
            Else
                ' The section ends at the next line whose trimmed text starts with a bracket.
                If Left(LTrim(Text), 1) = "[" Then Exit Do
                ' Entry lines need a four-character key followed by '=' in column five. For
                ' example, "0021=OK" stores "OK" in LG(21), with any double quotes removed.
                If Mid(Text, 5, 1) = "=" Then
                    Value = valI(Mid(Text, 1, 4))
                    If Value > 0 And Value <= MAX_SZ Then
                        If LG(Value) = "" Then
                            LG(Value) = Replace(Mid(Text, 6), Chr(34), "")
                        Else
                            FileClose(iFilNr)
                            MsgBox(using1S("Fehler in Datei: #.", f) + vbNewLine + using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", IntToPaddedString(Value, 4), SectionStart), MsgBoxStyle.Exclamation, "SolnoRio-IPConfig")
                            Return (False)
                        End If
                    End If
                    ' Keys outside 1 to MAX_SZ are not stored, but they still raise MaxVal. A key
                    ' above 49 therefore fails the count check below.
                    If Value > MaxVal Then MaxVal = Value
                End If
            End If
        Loop
        FileClose(iFilNr)
        ' A highest key other than 49 is rejected first. After that, gaps are caught by the
        ' empty-slot scan.
        If MaxVal <> MAX_SZ Then
            MsgBox(f + vbNewLine + using2S("hat # Textzeilen in Sektion: #.", CStr(MaxVal), SectionStart) + vbNewLine + vbNewLine + using1I("Erwartet wurden aber # Textzeilen !", CInt(MAX_SZ)), MsgBoxStyle.Exclamation, "SolnoRio-IPConfig")
            Return (False)
        Else
            For Value = 1 To MAX_SZ
                If LG(Value) = "" Then
                    MsgBox(using1S("Fehler in Datei: #.", f) + vbNewLine + using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", IntToPaddedString(Value, 4), SectionStart), MsgBoxStyle.Exclamation, "SolnoRio-IPConfig")
                    Return (False)
                End If
            Next
        End If
        Return (True)
    End Function

End Module
