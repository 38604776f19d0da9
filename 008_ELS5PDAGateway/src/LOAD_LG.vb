' Option Compare Text makes string comparisons here case-insensitive, so "[de]" matches "[DE]".
' LoadTextFile fills the shared lg table from one bracketed section of a text file. Entries are
' keyed by a four-digit number. A load fails with a message on a duplicate entry, a wrong highest
' number, or a gap.
Option Compare Text

Module LOAD_LG
    Public Const MAX_SZ As Integer = 4
    ''' <summary>
    ''' Entries are stored at lg(1) to lg(anz), and lg(0) is unused. Callers must keep anz at or
    ''' below MAX_SZ.
    ''' </summary>
    Public lg(MAX_SZ) As String

    Public Function LoadTextFile(f As String, LgExt As String, anz As Integer) As Boolean
        Dim i, terr, no As Integer
        Dim inTeil As Boolean
        Dim s1, ts As String
        Dim FNr As Integer

        ' als Parameter übergeben wg. Mehrsprachigkeit
        ts = "[" & UCase(LgExt) & "]"

        FNr = FreeFile()
        FileOpen(FNr, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
        Do While Not EOF(FNr)
            s1 = LineInput(FNr)
            If Not inTeil Then
                ' The whole line must equal the header, for example "[DE]" for LgExt "de". Lines
                ' before it are skipped.
                inTeil = (s1 = ts)
            Else
                ' The next section header ends the scan.
                If Left(LTrim(s1), 1) = "[" Then Exit Do
                ' Expected form is "0001=Beenden": number in columns 1 to 4, "=" in column 5. This
                ' gives lg(1) = "Beenden" with all double quotes removed.
                If Mid(s1, 5, 1) = "=" Then
                    no = Val(Mid(s1, 1, 4))
                    If no > 0 And no <= anz Then
                        ' A slot that is already filled means the same number appeared twice in
                        ' the section.
                        If lg(no) = "" Then
                            lg(no) = Replace(Mid(s1, 6), """", "")
                        Else
                            FileClose(FNr)
                            MsgBox(using1S("Fehler in Datei: #.", f) & vbNewLine & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(no, 4), ts), vbExclamation)
                            Return False
                        End If
                    End If
                    ' terr records the highest number seen, including numbers above anz. So with
                    ' anz 4, an entry "0005=" makes the count check fail.
                    If no > terr Then terr = no
                End If
            End If
        Loop
        FileClose(FNr)
        If terr <> anz Then
            MsgBox(f & vbNewLine & using2S("hat # Textzeilen in Sektion: #.", terr, ts) & vbNewLine & vbNewLine & _
                using1I("Erwartet wurden aber # Textzeilen !", anz), vbExclamation)
            Return False
        End If

        ' This catches gaps: entries 1, 2 and 4 give terr 4 but leave lg(3) empty.
        For i = 1 To anz
            If lg(i) = "" Then
                MsgBox(using1S("Fehler in Datei: #.", f) & vbNewLine & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), ts), vbExclamation)
                Return False
            End If
        Next i

        Return True
    End Function

End Module
