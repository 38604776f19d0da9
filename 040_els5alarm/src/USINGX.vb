' Fills text templates in which a run of "#" characters marks where a value goes. Each function
' finds the first "#", counts the characters that adjoin it to get the field width, and inserts
' spaces when the value is longer, so a value is never cut. Numbers are right-aligned through
' VB6.Format and texts are left-aligned through LSet. The two-value variants then use the next "#"
' after the first run as a second field, and any later fields stay unfilled.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module USINGX

    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        using1I16 = using1I(u, p1)
    End Function

    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        'v3.4.3.5 String

        Dim nm, n, i, z, s As Integer
        Dim ds As String

        ds = u
        s = InStr(u, "#")
        n = 1

        If s = 0 Then
            using1I = ds
            Exit Function
        End If

        ' Each pass checks that the very next character is also "#"; the first gap ends the run,
        ' so "##x" gives n=2.
        For i = s + 1 To Len(u)
            z = InStr(i, u, "#")
            If z <> i Then Exit For
            n = n + 1
        Next i

        ' Str$ puts a leading space before non-negative numbers, so after LTrim nm is the digit
        ' count plus one for a minus sign, e.g. -5 gives 2.
        nm = Len(LTrim$(Str$(p1)))
        If nm > n Then
            ' Zahl komplett einbinden
            i = nm - n
            ds = ds
            ' Example: "Wert: ##" with 1234 gives n=2 and nm=4, so two spaces are inserted at s
            ' and the four columns from s later take the digits, giving "Wert: 1234".
            ds = Mid(ds, 1, s - 1) & Space(i) & Mid(Ds$, s)
            n = nm
        End If

        ' The Mid$ statement overwrites n characters in place, so text after the field keeps its
        ' position; the "@" format pads a shorter number on the left, e.g. 5 in "##" becomes " 5".
        Mid$(ds, s, n) = VB6.Format(p1, StringS("@", n))
        using1I = ds

    End Function

    Public Function using1S(ByVal u As String, ByVal p1 As String) As String

        Dim nm, n, i, z, s As Integer
        Dim ds As String

        ds = u
        s = InStr(u, "#")
        n = 1

        If s = 0 Then
            using1S = ds
            Exit Function
        End If

        For i = s + 1 To Len(u)
            z = InStr(i, u, "#")
            If z <> i Then Exit For
            n = n + 1
        Next i

        nm = Len(p1)
        If nm > n Then
            ' Zahl komplett einbinden
            i = nm - n
            ds = ds
            ds = Mid(ds, 1, s - 1) & Space(i) & Mid(Ds$, s)
            n = nm
        End If

        ' A shorter text is padded with spaces to the run's width.
        Mid$(ds, s, n) = LSet(p1, n)
        using1S = ds

    End Function

    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        using2I16 = using2I(u, p1, p2)
    End Function

    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String

        Dim nm, n, i, z, s As Integer
        Dim ds As String
        Dim p3 As Integer
        Dim n2, j As Integer

        ds = u
        s = InStr(u, "#")
        n = 1

        If s = 0 Then
            using2I = ds
            Exit Function
        End If

        ' On exit z holds the next "#" that does not adjoin the run, or 0 if none follows.
        For i = s + 1 To Len(u)
            z = InStr(i, u, "#")
            If z <> i Then Exit For
            n = n + 1
        Next i

        nm = Len(LTrim$(Str$(p1)))
        If nm > n Then
            ' Zahl komplett einbinden
            i = nm - n
            ' The second field lies behind the inserted spaces, so its remembered position z moves
            ' by the same amount.
            If z > 0 Then z = z + i
            ds = ds
            ds = Mid(ds, 1, s - 1) & Space(i) & Mid(Ds$, s)
            n = nm
        End If

        Mid$(ds, s, n) = VB6.Format(p1, StringS("@", n))

        ' 2.Parameter
        p3 = z

        n2 = 1
        ' p3 >= s+n holds only when another "#" was found past the first run. When there is none,
        ' z is 0, or it is the run's last position if the run reaches the end of the string, and
        ' in both cases the second value is skipped.
        If p3 >= s + n Then

            For j = p3 + 1 To Len(ds)
                z = InStr(j, ds, "#") ' keine Doppelraute erlaubt !
                If z <> j Then Exit For
                n2 = n2 + 1
            Next j

            nm = Len(LTrim$(Str$(p2)))
            If nm > n2 Then
                ' Zahl komplett einbinden
                j = nm - n2
                ds = ds
                ds = Mid(ds, 1, p3 - 1) & Space(j) & Mid(Ds$, p3)
                n2 = nm
            End If

            ' Example: "# von #" with 12 and 3 first becomes "12 von #", p3 moves from 7 to 8, n2
            ' stays 1, and the result is "12 von 3".
            Mid$(ds, p3, n2) = VB6.Format(p2, StringS("@", n2))
        End If

        using2I = ds
    End Function


    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String

        Dim nm, n, i, z, s As Integer
        Dim ds As String
        Dim p3 As Integer
        Dim n2, j As Integer

        ds = u
        s = InStr(u, "#")
        n = 1

        If s = 0 Then
            using2S = ds
            Exit Function
        End If

        For i = s + 1 To Len(u)
            z = InStr(i, u, "#")
            If z <> i Then Exit For
            n = n + 1
        Next i

        nm = Len(p1)
        If nm > n Then
            ' Zahl komplett einbinden
            i = nm - n
            If z > 0 Then z = z + i
            ds = ds
            ds = Mid(ds, 1, s - 1) & Space(i) & Mid(Ds$, s)
            n = nm
        End If

        Mid$(ds, s, n) = LSet(p1, n)

        ' 2.Parameter
        p3 = z

        n2 = 1
        If p3 >= s + n Then

            For j = p3 + 1 To Len(ds)
                z = InStr(j, ds, "#") ' keine Doppelraute erlaubt !
                If z <> j Then Exit For
                n2 = n2 + 1
            Next j

            nm = Len(p2)
            If nm > n2 Then
                ' Zahl komplett einbinden
                j = nm - n2
                ds = ds
                ds = Mid(ds, 1, p3 - 1) & Space(j) & Mid(Ds$, p3)
                n2 = nm
            End If

            Mid$(ds, p3, n2) = LSet(p2, n2)
        End If

        using2S = ds
    End Function

End Module
