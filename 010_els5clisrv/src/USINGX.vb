Option Compare Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module USINGX

    '===================================================================================
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        '===================================================================================
        ' sucht in u das erste '#' und ersetzt die folgenden nach rechts bündig mit p1
        using1I16 = using1I(u, CInt(p1))
    End Function

    '===================================================================================
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        '===================================================================================

        Dim pp1 As Integer
        ' ksz is the length of the '#' run at upos, and the run is the field that receives p1.
        Dim upos As Integer, ksz As Integer, dsz As Integer, aend As Integer
        Dim us As String

        us = u
        upos = InStr(1, u, "#")
        ksz = 1
        If upos = 0 Then
            using1I = us
        Else
            For pp1 = upos + 1 To Len(u)
                If InStr(pp1, u, "#") <> pp1 Then Exit For
                ksz = ksz + 1
            Next pp1
            ' LTrim drops the blank Str puts before non-negative numbers, while a negative value
            ' keeps its '-' in the width.
            dsz = Len(LTrim(Str(p1)))
            If dsz > ksz Then
                aend = dsz - ksz
                ' Mid$ assignment never changes the string length and writes at most ksz
                ' characters, so without these inserted spaces a longer value would be cut off.
                ' With "aber # Textzeilen" and p1 = 250, two spaces go before '#' and the result
                ' is "aber 250 Textzeilen".
                us = Mid$(us, 1, upos - 1) & Space(aend) & Mid$(us, upos)
                ksz = dsz
            End If
            Mid$(us, upos, ksz) = VB6.Format(p1, StringS("@", ksz))
            using1I = us
        End If
    End Function

    '===================================================================================
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        '===================================================================================

        Dim pp1 As Integer
        ' Same field logic as using1I, but p1's width is its plain length.
        Dim upos As Integer, ksz As Integer, dsz As Integer, aend As Integer
        Dim us As String

        us = u
        upos = InStr(1, u, "#")
        ksz = 1
        If upos = 0 Then
            using1S = us
        Else
            For pp1 = upos + 1 To Len(u)
                If InStr(pp1, u, "#") <> pp1 Then Exit For
                ksz = ksz + 1
            Next pp1
            dsz = Len(p1)
            If dsz > ksz Then
                aend = dsz - ksz
                us = Mid$(us, 1, upos - 1) & Space(aend) & Mid$(us, upos)
                ksz = dsz
            End If
            Mid$(us, upos, ksz) = VB6.Format(p1, StringS("@", ksz))
            using1S = us
        End If
    End Function

    '===================================================================================
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        '===================================================================================
        ' sucht in u das erste '#' und ersetzt die folgenden nach rechts bündig mit p1
        ' sucht in u das zweite '#' und ersetzt die folgenden nach rechts bündig mit p2
        using2I16 = using2I(u, CInt(p1), CInt(p2))
    End Function

    '===================================================================================
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        '===================================================================================
        '=========================
        ' Aufgabe:
        ' sucht in u das erste '#' und ersetzt die folgenden nach rechts bündig mit p1
        ' sucht in u das zweite '#' und ersetzt die folgenden nach rechts bündig mit p2
        '==========================
        'pp1 : Index innerhalb von u für die Länge von p1
        'upos1, upos2, upos3 : Position der Schlüsselzeichen '#' in u
        'ksz1, ksz2 : Kennung für Anzahl Schlüsselzeichen
        'dsz1 : Eingelesene Länge des 1. Schlüsselworts
        'dsz2 : Eingelesene Länge des 2. Schlüsselworts
        'aend : Längenunterschied zwischen Schlüsselwort und Arbeitswert
        'us : Text u, der während der Funktion bearbeitet wird
        Dim pp1 As Integer
        ' Fills the first '#' run with p1 and the next run with p2. If there is no second run,
        ' only p1 is filled.
        Dim upos1 As Integer, ksz1 As Integer, dsz1 As Integer, aend1 As Integer
        Dim upos2 As Integer, ksz2 As Integer, dsz2 As Integer, aend2 As Integer
        Dim upos3 As Integer
        Dim us As String

        us = u
        ' 1. Teil
        upos1 = InStr(1, u, "#")
        ksz1 = 1
        If upos1 = 0 Then
            using2I = us
        Else
            For pp1 = upos1 + 1 To Len(u)
                ' When the loop stops, upos2 holds the position of the next '#' after the first
                ' run, or 0 if there is none.
                upos2 = InStr(pp1, u, "#")
                If upos2 <> pp1 Then Exit For
                ksz1 = ksz1 + 1
            Next pp1
            dsz1 = Len(LTrim(Str$(p1)))
            If dsz1 > ksz1 Then
                aend1 = dsz1 - ksz1
                ' The inserted spaces shift all later text right, so upos2 moves by the same
                ' amount to keep pointing at the second run in us.
                If upos2 > 0 Then upos2 = upos2 + aend1
                us = Mid$(us, 1, upos1 - 1) & Space(aend1) & Mid$(us, upos1)
                ksz1 = dsz1
            End If
            Mid$(us, upos1, ksz1) = VB6.Format(p1, StringS("@", ksz1))

            ' 2. Teil
            upos3 = upos2
            ksz2 = 1
            ' upos2 = 0 means no second placeholder, so the text is returned with only p1 filled
            ' in.
            If upos3 < upos1 + ksz1 Then
                using2I = us
                Exit Function
            End If
            ' The second run is searched in us, because positions after widening no longer match
            ' u.
            For pp1 = upos3 + 1 To Len(us)
                upos2 = InStr(pp1, us, "#")
                If upos2 <> pp1 Then Exit For
                ksz2 = ksz2 + 1
            Next pp1
            dsz2 = Len(LTrim(Str$(p2)))
            If dsz2 > ksz2 Then
                aend2 = dsz2 - ksz2
                us = Mid$(us, 1, upos3 - 1) & Space(aend2) & Mid$(us, upos3)
                ksz2 = dsz2
            End If
            Mid$(us, upos3, ksz2) = VB6.Format(p2, StringS("@", ksz2))
            using2I = us
            Exit Function
        End If
    End Function

    '===================================================================================
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        '===================================================================================
        '=========================
        ' Aufgabe:
        ' sucht in u das erste '#' und ersetzt die folgenden nach rechts bündig mit p1
        ' sucht in u das zweite '#' und ersetzt die folgenden nach rechts bündig mit p2
        '==========================
        'pp1 : Index innerhalb von u für die Länge von p1
        'upos1, upos2, upos3 : Position der Schlüsselzeichen '#' in u
        'ksz1, ksz2 : Kennung für Anzahl Schlüsselzeichen
        'dsz1 : Eingelesene Länge des 1. Schlüsselworts
        'dsz2 : Eingelesene Länge des 2. Schlüsselworts
        'aend1 : Längenunterschied zwischen Schlüsselwort und p1-Wert
        'aend2 : Längenunterschied zwischen Schlüsselwort und p2-Wert
        'us : Text u, der während der Funktion bearbeitet wird
        Dim pp1 As Integer
        ' Example: ("hat # Textzeilen in Sektion: #.", "12", "[UK]") widens the first field by 1
        ' and the second by 3, giving "hat 12 Textzeilen in Sektion: [UK].".
        Dim upos1 As Integer, ksz1 As Integer, dsz1 As Integer, aend1 As Integer
        Dim upos2 As Integer, ksz2 As Integer, dsz2 As Integer, aend2 As Integer
        Dim upos3 As Integer
        Dim us As String

        us = u
        ' 1. Teil
        upos1 = InStr(1, u, "#")
        ksz1 = 1
        If upos1 = 0 Then
            using2S = us
        Else
            For pp1 = upos1 + 1 To Len(u)
                upos2 = InStr(pp1, u, "#")
                If upos2 <> pp1 Then Exit For
                ksz1 = ksz1 + 1
            Next pp1
            dsz1 = Len(p1)
            If dsz1 > ksz1 Then
                aend1 = dsz1 - ksz1
                ' The same shift as in using2I keeps upos2 valid in us after the first field
                ' grows.
                If upos2 > 0 Then upos2 = upos2 + aend1
                us = Mid$(us, 1, upos1 - 1) & Space(aend1) & Mid$(us, upos1)
                ksz1 = dsz1
            End If
            Mid$(us, upos1, ksz1) = VB6.Format(p1, StringS("@", ksz1))

            ' 2. Teil
            upos3 = upos2
            ksz2 = 1
            If upos3 < upos1 + ksz1 Then
                using2S = us
                Exit Function
            End If
            For pp1 = upos3 + 1 To Len(us)
                upos2 = InStr(pp1, us, "#")
                If upos2 <> pp1 Then Exit For
                ksz2 = ksz2 + 1
            Next pp1
            dsz2 = Len(p2)
            If dsz2 > ksz2 Then
                aend2 = dsz2 - ksz2
                us = Mid$(us, 1, upos3 - 1) & Space(aend2) & Mid$(us, upos3)
                ksz2 = dsz2
            End If
            Mid$(us, upos3, ksz2) = VB6.Format(p2, StringS("@", ksz2))
            using2S = us
            Exit Function
        End If
    End Function

End Module
