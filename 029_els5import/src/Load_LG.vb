' Loads one language section of a file into the shared lg array, returning False after a message
' box on any problem. The section runs from the line equal to "[LgExt]" to the next line starting
' with "["; only lines with "=" as their fifth character are read. Keys 1 to anz must each appear
' once, and none may be higher.
Option Compare Text
Option Strict Off
Option Explicit On
Module LOAD_LG
	
	Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim h, e, i, l As Integer
        Dim b, x As String
        Dim gefunden As Boolean

        LoadTextFile = False
        b = "[" & UCase(LgExt) & "]"

        gefunden = False
        h = FreeFile() : FileOpen(h, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        While Not EOF(h)
            x = LineInput(h)

            If Not gefunden Then
                gefunden = (x = b)
            Else
                If Left(LTrim(x), 1) = "[" Then Exit While

                If Mid(x, 5, 1) = "=" Then
                    e = valI(Mid(x, 1, 4))
                    If (e > 0) And (e <= anz) Then
                        ' An empty slot counts as not yet loaded, so lg must hold empty entries
                        ' for 1 to anz on entry.
                        If lg(e) = "" Then
                            lg(e) = Replace(Mid(x, 6), """", "")
                        Else
                            FileClose(h)
                            MsgBox(using1S("Fehler in Datei: #.", f) & vbCrLf & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(e, 4), b), MsgBoxStyle.Exclamation, AppTitle)
                            Return False
                        End If
                    End If
                    ' Keys above anz are not stored but still raise l, so with anz 3 a "0004="
                    ' line fails the check below.
                    If e > l Then l = e

                End If
            End If
        End While
        FileClose(h)
        If l <> anz Then
            MsgBox(f & vbCrLf & using2S("hat # Textzeilen in Sektion: #.", CStr(l), b) & vbCrLf & vbCrLf _
               & using1I("Erwartet wurden aber # Textzeilen !", anz), MsgBoxStyle.Exclamation, AppTitle)
            Return False
        End If

        ' Needed for gaps: keys 1 and 3 with anz 3 give l = 3 yet leave lg(2) empty.
        For e = 1 To anz
            If lg(e) = "" Then
                MsgBox(using1S("Fehler in Datei: #.", f) & vbCrLf & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(e, 4), b), MsgBoxStyle.Exclamation, AppTitle)
                Return False
            End If
        Next e
        LoadTextFile = True
	End Function
End Module
