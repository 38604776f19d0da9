' Loads the numbered texts of one language section of an INI-style file into lg and checks that
' the set is complete. Option Compare Text makes the header match case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Module LOAD_LG

    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        ' --------------------------------------------------------------------------
        ' read ini-file and store into string array LG()
        ' --------------------------------------------------------------------------
        Dim i, t As Integer
        Dim InSection As Boolean
        Dim txt, msg As String
        Dim x As Integer
        Dim s As String

        ' test if section exists
        Select Case LgExt
            Case "GR", "UK"
            Case Else
                ' Other languages fall back to UK when their section lacks key 0001.
                s = SearchIniString(f, LgExt, "0001", "")
                If s = "" Then
                    LgExt = "UK"
                End If
        End Select

        txt = "[" & UCase(LgExt) & "]"


        InSection = False

        x = FreeFile()
        FileOpen(x, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        While Not EOF(x)

            s = LineInput(x)

            If InSection = False Then
                InSection = (s = txt)
            Else

                If Left$(LTrim$(s), 1) = "[" Then ' 1.7.1
                    Exit While
                End If

                ' Only lines of the form NNNN=text count, with a four-character key and "=" in
                ' column five; all double quotes are removed from the text.
                If Mid(s, 5, 1) = "=" Then
                    i = ValI16(Mid(s, 1, 4))

                    If i > 0 And i <= anz Then
                        ' A filled slot counts as a duplicate, so lg must be empty for 1..anz
                        ' before the call.
                        If lg(i) = "" Then
                            lg(i) = Replace(Mid(s, 6), ChrW(&H22), "")
                        Else
                            FileClose(x)
                            msg = using1S("Fehler in Datei: #.", f) & vbCrLf
                            msg = msg & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(i, 4), txt)

                            MsgBox(msg, MsgBoxStyle.Exclamation, AppTitle)
                            LoadTextFile = False
                            Exit Function
                        End If
                    End If

                    ' t records the highest key seen, including keys beyond anz, so the count
                    ' check catches both missing tail entries and extra ones; e.g. keys 1, 2 and 4
                    ' with anz=3 give t=4.
                    If i > t Then t = i
                End If
            End If

        End While
        FileClose(x)

        If t <> anz Then
            msg = f & vbCrLf
            msg = msg & using2S("hat # Textzeilen in Sektion: #.", CStr(t), txt) & vbCrLf & vbCrLf
            msg = msg & using1I("Erwartet wurden aber # Textzeilen !", (anz))

            MsgBox(msg, MsgBoxStyle.Exclamation, AppTitle)
            LoadTextFile = False
            Exit Function
        End If

        ' Gaps pass the count check, e.g. keys 1 and 3 with anz=3 give t=3, so each slot is
        ' checked here.
        For i = 1 To anz
            If lg(i) = "" Then
                msg = using1S("Fehler in Datei: #.", f) & vbCrLf
                msg = msg & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), txt)

                MsgBox(msg, MsgBoxStyle.Exclamation, AppTitle)
                LoadTextFile = False
                Exit Function
            End If
        Next i

        LoadTextFile = True

    End Function

End Module
