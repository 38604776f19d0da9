' Loads one language section of a text file into the LG array and checks that it is complete.
' Reading starts after the matching header and stops at the next one; each "NNNN=text" line fills
' slot NNNN, and duplicates, a wrong highest number or a gap report an error and return False.
Option Compare Text
Option Strict Off
Option Explicit On
Module LOAD_LG
    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim DL As Integer
        Dim keyWord As String = "[" & UCase(LgExt) & "]"
        Dim found As Boolean
        Dim buf As String
        Dim nr As Integer

        Dim n As Integer = FreeFile()
        FileOpen(n, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do Until EOF(n)
            buf = LineInput(n)
            If Not found Then
                ' Option Compare Text makes this header match ignore case.
                found = (buf = keyWord)
            Else
                If Left(LTrim(buf), 1) = "[" Then Exit Do
                ' For "0007=Hello", "0007" gives the slot and LG(7) receives Hello with double
                ' quotes removed.
                If Mid(buf, 5, 1) = "=" Then
                    nr = valI(Mid(buf, 1, 4), False)
                    If nr > 0 And nr <= anz Then
                        ' Slots must start empty; a filled one counts as a duplicate.
                        If LG(nr) = "" Then
                            LG(nr) = Replace(Mid(buf, 6), Chr(34), "")
                        Else
                            FileClose(n)
                            MsgBoxDbg(using1S("Fehler in Datei: #.", f) & vbCrLf & _
                                using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(nr, 4), keyWord), _
                                MsgBoxStyle.Exclamation, AppTitle)
                            Return False
                        End If
                    End If
                    ' DL keeps the highest number seen, even one outside 1..anz.
                    If nr > DL Then DL = nr
                End If
            End If
        Loop
        FileClose(n)
        If DL <> anz Then
            MsgBoxDbg(f & vbCrLf & using2S("hat # Textzeilen in Sektion: #.", CStr(DL), keyWord) & (vbCrLf & vbCrLf) & _
                using1I("Erwartet wurden aber # Textzeilen !", anz), MsgBoxStyle.Exclamation, AppTitle)
            Return False
        End If
        ' This check is still needed because the numbers can skip a slot yet still reach anz.
        For nr = 1 To anz
            If LG(nr) = "" Then
                MsgBoxDbg(using1S("Fehler in Datei: #.", f) & vbCrLf & _
                    using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(nr, 4), keyWord), _
                    MsgBoxStyle.Exclamation, AppTitle)
                Return False
            End If
        Next
        Return True
    End Function
End Module
