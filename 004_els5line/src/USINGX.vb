Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Helpers that fill runs of # in a format string, one value per run.
''' </summary>
Module USINGX

    ''' <summary>
    ''' Widens to Integer and formats like using1I.
    ''' </summary>
    Public Function using1I16(ByVal u As String, ByVal p1 As Int16) As String
        using1I16 = using1I(u, CInt(p1))
    End Function
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        'Ersatz für die Visual-Basic-Funktion PRINT USING
        ' (Nur eine Zahl kann formatiert werden)
        'Parameter : u   = Formatstring. Das Zeichen # kann zum Reservieren
        '                  der Ausgabeposition verwendet werden.
        '            p1  = Zahl, die formatiert werden soll.
        'Beispiel:
        '             using( "######", 123 ) ->   "   123";
        Dim s, t0 As String
        Dim X, i, len1 As Integer

        s = u
        ' Only the first run of adjacent # is filled; without any #, u comes back unchanged.
        i = InStr(u, "#")
        len1 = 1
        If i = 0 Then
            using1I = s : Exit Function
        End If
        For X = i + 1 To Len(u)
            If InStr(X, u, "#") <> X Then Exit For
            len1 = len1 + 1
        Next X
        ' LTrim drops the leading space Str gives non-negative numbers; a minus sign counts toward
        ' the width.
        X = Len(LTrim$(Str(p1)))
        ' A value wider than the run is not cut: spaces are inserted before the run so it grows.
        ' Example: "a##b", 12345 gives "a12345b".
        If X > len1 Then
            Dim j As Integer
            j = X - len1
            t0 = s : s = Mid$(t0, 1, i - 1) & Space(j) & Mid$(t0, i)
            len1 = X
        End If
        Mid$(s, i, len1) = VB6.Format(p1, StringS("@", len1))
        using1I = s
    End Function

    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        'Ersatz für die Visual-Basic-Funktion PRINT USING
        ' (Nur ein Text kann eingesetzt werden)
        'Parameter : u   = Formatstring. Das Zeichen # kann zum Reservieren
        '                  der Ausgabeposition verwendet werden.
        '            p1  = Text, der eingesetzt werden soll.
        Dim s, t0 As String
        Dim X, i, len1 As Integer

        s = u
        i = InStr(u, "#")
        len1 = 1
        If i = 0 Then
            using1S = s : Exit Function
        End If
        For X = i + 1 To Len(u)
            If InStr(X, u, "#") <> X Then Exit For
            len1 = len1 + 1
        Next X
        X = Len(p1)
        If X > len1 Then
            Dim j As Integer
            j = X - len1
            t0 = s : s = Mid$(t0, 1, i - 1) & Space(j) & Mid$(t0, i)
            len1 = X
        End If
        ' A shorter text is padded with spaces to the run's width: "A_##", "5" gives "A_5 ".
        Mid$(s, i, len1) = LSet(p1, len1)
        using1S = s
    End Function

    Public Function using2I16(ByVal u As String, ByVal p1 As Int16, ByVal p2 As Int16) As String
        using2I16 = using2I(u, CInt(p1), CInt(p2))
    End Function
    ''' <summary>
    ''' Fills the first run with p1 and the next run after it with p2.
    ''' </summary>
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        'Ersatz für die Visual-Basic-Funktion PRINT USING
        ' (Nur 2 Zahlen können formatiert werden)
        'Parameter : u   = Formatstring. Das Zeichen # kann zum Reservieren
        '                  der Ausgabeposition verwendet werden.
        '            p1  = Zahl, die formatiert werden soll.
        'Beispiel:
        '             using( "######  ####", 123,4567 ) ->   "   123  4567";
        Dim s, t0 As String
        Dim X, i, j, len1, max1, start1 As Integer

        s = u
        i = InStr(u, "#")
        len1 = 1
        If i = 0 Then
            using2I = s : Exit Function
        End If
        For X = i + 1 To Len(u)
            ' On exit j is the start of the next # after the first run, or 0 when there is none.
            j = InStr(X, u, "#")
            If j <> X Then Exit For
            len1 = len1 + 1
        Next X
        If X > Len(u) Then j = 0
        X = Len(LTrim$(Str(p1)))
        If X > len1 Then
            Dim k As Integer
            k = X - len1
            ' Moves the second run's start by the spaces inserted before the first. Example: "##
            ' #", 12345, 7 gives "12345 7".
            If j > 0 Then j = j + k
            t0 = s : s = Mid$(t0, 1, i - 1) & Space(k) & Mid$(t0, i)
            len1 = X
        End If
        Mid$(s, i, len1) = VB6.Format(p1, StringS("@", len1))

        'hier kommt der zweite Parameter hinein
        max1 = j : start1 = 1

        ' With no second run (max1 = 0) only p1 is placed.
        If max1 >= i Then
            For X = max1 + 1 To Len(s)
                j = InStr(X, s, "#")
                If j <> X Then Exit For
                start1 = start1 + 1
            Next X
            X = Len(LTrim$(Str(p2)))
            If X > start1 Then
                Dim k As Integer
                k = X - start1
                t0 = s : s = Mid$(t0, 1, max1 - 1) & Space(k) & Mid$(t0, max1)
                start1 = X
            End If
            Mid$(s, max1, start1) = VB6.Format(p2, StringS("@", start1))
            using2I = s
        Else
            using2I = s
        End If
    End Function

    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        'Ersatz für die Visual-Basic-Funktion PRINT USING
        ' (Nur 2 Texte können eingesetzt werden)
        'Parameter : u   = Formatstring. Das Zeichen # kann zum Reservieren
        '                  der Ausgabeposition verwendet werden.
        '            p1  = Text, der eingesetzt werden soll.
        Dim s, t0 As String
        Dim X, i, j, len1, max1, start1 As Integer

        s = u
        i = InStr(u, "#")
        len1 = 1
        If i = 0 Then
            using2S = s : Exit Function
        End If
        For X = i + 1 To Len(u)
            j = InStr(X, u, "#")
            If j <> X Then Exit For
            len1 = len1 + 1
        Next X
        If X > Len(u) Then j = 0
        X = Len(p1)
        If X > len1 Then
            Dim k As Integer
            k = X - len1
            If j > 0 Then j = j + k
            t0 = s : s = Mid$(t0, 1, i - 1) & Space(k) & Mid$(t0, i)
            len1 = X
        End If
        ' Both texts are padded as in using1S.
        Mid$(s, i, len1) = LSet(p1, len1)

        'hier kommt der zweite Parameter hinein
        max1 = j : start1 = 1

        If max1 >= i Then
            For X = max1 + 1 To Len(s)
                j = InStr(X, s, "#")
                If j <> X Then Exit For
                start1 = start1 + 1
            Next X
            X = Len(p2)
            If X > start1 Then
                Dim k As Integer
                k = X - start1
                t0 = s : s = Mid$(t0, 1, max1 - 1) & Space(k) & Mid$(t0, max1)
                start1 = X
            End If
            Mid$(s, max1, start1) = LSet(p2, start1)
            using2S = s
        Else
            using2S = s
        End If
    End Function

End Module
