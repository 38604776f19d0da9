Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module USINGX

    'Simulation der pascal funktion USING

    ' Ersetzt das n-te Auftreten von einem Text '#' mit dem Inhalt von p1 , linksbündig
    ' Ist p1 kleiner als die Anzahl '#', so werden die restlichen Zeichen gelöscht
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        Return using1I(u, p1)
    End Function

    ' Ersetzt das n-te Auftreten von einem Text "#" mit dem Inhalt von p1 , linksbündig
    ' Ist p1 kleiner als die Anzahl "#", so werden die restlichen Zeichen gelöscht
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim r, b, s As String
        Dim sp, nr, anz2, anz3, l As Integer
        Dim a As Integer

        r = u                                   'Resultat/Rückgabetext

        sp = InStr(u, "#") ' Sprung zur ersten # stelle
        anz2 = 1           ' Anzahl # berechnen ab hier

        If sp = 0 Then ' keine # da?
            using1I = r      ' nichts ersetzeh
            Exit Function
        End If

        ' Measures the run starting at sp. The loop stops at the first character that is not "#".
        For nr = sp + 1 To Len(u)
            If InStr(nr, u, "#") <> nr Then Exit For
            anz2 = anz2 + 1
        Next nr

        ' Str puts a sign space before non-negative values. LTrim removes it so only the digits
        ' are counted, e.g. " 42" counts as 2.
        s = Str(p1)
        anz3 = Len(LTrim(s))
        If anz3 > anz2 Then ' string ist größer?
            l = anz3 - anz2                 ' unterschied
            b = r                           ' einfügen von ein paar Spaces
            ' Spaces go in before the run, so the run becomes anz3 long. For the example: sp=7,
            ' l=3, giving "Wert:    ##". Overwriting 5 characters at 7 then gives "Wert: 12345".
            r = Mid(b, 1, sp - 1) & Space(l) & Mid(b, sp)
            anz2 = anz3                     ' anzahl korrigieren
        End If

        '3x formatieren
        Mid(r, sp, anz2) = VB6.Format(p1, StringS("@", anz2))

        Return r
    End Function
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim r, b As String
        Dim sp, nr, anz2, anz3, l As Integer
        Dim a As Integer

        r = u                                   'Resultat/Rückgabetext

        sp = InStr(u, "#") ' Sprung zur ersten # stelle
        anz2 = 1           ' Anzahl # berechnen ab hier

        If sp = 0 Then ' keine # da?
            Return r      ' nichts ersetzeh
        End If

        For nr = sp + 1 To Len(u)
            If InStr(nr, u, "#") <> nr Then Exit For
            anz2 = anz2 + 1
        Next nr

        anz3 = Len(p1)
        If anz3 > anz2 Then ' string ist größer?
            l = anz3 - anz2                 ' unterschied
            b = r                           ' einfügen von ein paar Spaces
            r = Mid(b, 1, sp - 1) & Space(l) & Mid(b, sp)
            anz2 = anz3                     ' anzahl korrigieren
        End If


        ' A p1 shorter than the run is padded with spaces to the run's width.
        Mid(r, sp, anz2) = LSet(p1, anz2)

        Return r
    End Function

    ' Ersetzt das n-te und n+1-te Auftreten von einem Text "#" mit dem Inhalt von p1 & p2, linksbündig
    '                                                       ( siehe Using1I() )
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        Return using2I(u, p1, p2)
    End Function

    ' Ersetzt das n-te und n+1-te Auftreten von einem Text "#" mit dem Inhalt von p1 & p2, linksbündig
    '                                                       ( siehe Using1I() )
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim r, b, s As String
        Dim sp, nr, anz2, anz3, l As Integer
        Dim i, j As Integer
        Dim a, a2 As Integer

        r = u                                   'Resultat/Rückgabetext

        sp = InStr(u, "#") ' Sprung zur ersten # stelle
        anz2 = 1           ' Anzahl # berechnen ab hier

        If sp = 0 Then ' keine # da?
            Return r      ' nichts ersetzeh
        End If

        For nr = sp + 1 To Len(u)
            ' When the loop exits, a holds the position of the next "#" after the first run, or 0
            ' if there is none. This is the start of the second placeholder.
            a = InStr(nr, u, "#")
            If a <> nr Then Exit For
            anz2 = anz2 + 1
        Next nr

        s = Str(p1)
        anz3 = Len(LTrim(s))
        If anz3 > anz2 Then ' string ist größer?
            l = anz3 - anz2                 ' unterschied
            ' The inserted spaces push the second run right by l, so its position moves by the
            ' same amount.
            If a > 0 Then a = a + l                         'pos
            b = r                           ' einfügen von ein paar Spaces
            r = Mid(b, 1, sp - 1) & Space(l) & Mid(b, sp)
            anz2 = anz3                     ' anzahl korrigieren
        End If

        ' 3x "@" formatieren
        Mid(r, sp, anz2) = VB6.Format(p1, StringS("@", anz2))

        ' zweiten "#" suchen
        i = a
        j = 1
        ' If no second "#" was found, only p1 is filled in.
        If i < sp + anz2 Then
            Return r  ' kein zweiter "#" mehr gefunden
        End If
        ' The second run is measured in r, after the first replacement, so the positions match the
        ' widened text.
        For nr = i + 1 To Len(r)
            a = InStr(nr, r, "#")
            If a <> nr Then Exit For
            j = j + 1
        Next nr

        s = Str(p2)
        anz3 = Len(LTrim(s))
        If anz3 > j Then ' string ist größer?
            l = anz3 - j                 ' unterschied
            b = r                           ' einfügen von ein paar Spaces
            r = Mid(b, 1, i - 1) & Space(l) & Mid(b, i)
            j = anz3                     ' anzahl korrigieren
        End If

        ' 3x "@" formatieren
        Mid(r, i, j) = VB6.Format(p2, StringS("@", j))
        Return r

    End Function
    ' Ersetzt das n-te und n+1-te Auftreten von einem Text "#" mit dem Inhalt von p1 & p2, linksbündig
    '                                                       ( siehe Using1I() )
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim r, b As String
        Dim sp, nr, anz2, anz3, l As Integer
        Dim i, j As Integer
        Dim a, a2 As Integer

        r = u                                   'Resultat/Rückgabetext

        sp = InStr(u, "#") ' Sprung zur ersten # stelle
        anz2 = 1           ' Anzahl # berechnen ab hier

        If sp = 0 Then ' keine # da?
            Return r      ' nichts ersetzeh
        End If

        For nr = sp + 1 To Len(u)
            a = InStr(nr, u, "#")
            If a <> nr Then Exit For
            anz2 = anz2 + 1
        Next nr

        anz3 = Len(p1)
        If anz3 > anz2 Then ' string ist größer?
            l = anz3 - anz2                 ' unterschied
            ' The second run moves right by the number of spaces inserted.
            If a > 0 Then a = a + l                         'pos
            b = r                           ' einfügen von ein paar Spaces
            r = Mid(b, 1, sp - 1) & Space(l) & Mid(b, sp)
            anz2 = anz3                     ' anzahl korrigieren
        End If

        Mid(r, sp, anz2) = LSet(p1, anz2)

        ' zweiten "#" suchen
        i = a
        j = 1
        If i < sp + anz2 Then
            Return r  ' kein zweiter "#" mehr gefunden
        End If
        For nr = i + 1 To Len(r)
            a = InStr(nr, r, "#")
            If a <> nr Then Exit For
            j = j + 1
        Next nr

        anz3 = Len(p2)
        If anz3 > j Then ' string ist größer?
            l = anz3 - j                 ' unterschied
            b = r                           ' einfügen von ein paar Spaces
            r = Mid(b, 1, i - 1) & Space(l) & Mid(b, i)
            j = anz3                     ' anzahl korrigieren
        End If

        Mid(r, i, j) = LSet(p2, j)
        Return r

    End Function
End Module
