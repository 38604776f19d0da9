' Fills lg with numbered text lines from one language section of a file. LoadTextFile reads
' entries of the form NNNN=text between the "[EXT]" header and the next header. It then requires
' the highest number to equal anz and every slot 1..anz to be filled; any problem shows a message
' box and returns False.
Option Compare Text

Friend Module LOAD_LG
    Public Const MAX_SZ As Integer = 4
    Public lg(MAX_SZ) As String
    Public Function LoadTextFile(ByVal f As String, ByVal LgExt As String, ByVal anz As Integer) As Boolean
        Dim a6 As Integer, prv As Integer, s6 As String, fid As Integer
        Dim l4 As String, fd As Boolean, keyS As String
        ' Option Compare Text makes this header match case-insensitive, but the line must
        ' otherwise equal it exactly, with no surrounding spaces.
        keyS = "[" & UCase(LgExt) & "]" ' [EN] [GR]
        fid = FreeFile()
        FileOpen(fid, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        While Not EOF(fid)
            l4 = LineInput(fid)
            If Not fd Then
                fd = (l4 = keyS)
            Else
                If Left(LTrim(l4), 1) = "[" Then Exit While
                ' Example: 0002="Exit" has "=" at position 5, so Val("0002") is 2 and lg(2)
                ' becomes Exit with its quotes removed; a non-numeric prefix yields 0 and is
                ' skipped.
                If Mid(l4, 5, 1) = "=" Then
                    a6 = CInt(Val(Mid(l4, 1, MAX_SZ)))
                    If a6 > 0 And a6 <= anz Then
                        If lg(a6) = "" Then
                            lg(a6) = Replace(Mid(l4, 6), """", "")
                        Else
                            FileClose(fid)
                            s6 = USINGX.using1S("Fehler in Datei: #.", f) & vbCrLf
                            s6 = s6 & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(a6, MAX_SZ), keyS)
                            MsgBox(s6, MsgBoxStyle.Exclamation)
                            Return False
                        End If
                    End If
                    ' prv tracks the highest number even outside 1..anz, so an entry 0005 with anz
                    ' = 4 fails the count check below.
                    If a6 > prv Then prv = a6
                End If
            End If
        End While
        FileClose(fid)
        If prv <> anz Then
            s6 = f & vbCrLf
            s6 = s6 & USINGX.using2S("hat # Textzeilen in Sektion: #.", CStr(prv), keyS) & vbCrLf & vbCrLf
            s6 = s6 & USINGX.using1I("Erwartet wurden aber # Textzeilen !", anz)
            MsgBox(s6, MsgBoxStyle.Exclamation)
            Return False
        End If
        For a6 = 1 To anz
            If lg(a6) = "" Then
                s6 = USINGX.using1S("Fehler in Datei: #.", f) & vbCrLf
                s6 = s6 & USINGX.using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(a6, MAX_SZ), keyS)
                MsgBox(s6, MsgBoxStyle.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function
End Module
