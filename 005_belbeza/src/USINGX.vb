' Fills runs of '#' in a template string with values, in the manner of a print-using mask. Each
' function finds the first run of consecutive '#' and, when the value's text is longer than the
' run, widens it with inserted spaces. It then overwrites the run in place: numbers are
' right-aligned through VB6.Format with one '@' per position, and strings are left-aligned and
' space-padded through LSet. The two-value versions repeat this for the next run after the first,
' shifting its position by any widening, and the Short overloads forward to the Integer ones.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module USINGX
#Region "using Functions"

    ''' <summary>
    ''' USING von UNITs für Integer
    ''' 14.09.07   11.09.09
    ''' </summary>
    ''' <param name="u">Formatdefinition</param>
    ''' <param name="p1">Variablenname oder numerischer Wert</param>
    ''' <returns>formatierter wert</returns>
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        using1I16 = using1I(u, p1)
    End Function
    ''' <summary>
    ''' With no '#' the template comes back unchanged. The run length counts every '#' directly
    ''' following the first one. The value's width comes from Str without its leading space, so a
    ''' negative number counts its minus sign. Example: using1I("Nr #", 123) finds a run of 1 and a
    ''' width of 3, inserts two spaces before the '#' to give "Nr   #", and the Mid$ statement
    ''' writes 123 over positions 4 to 6, giving "Nr 123".
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim sx As String
        Dim ln, newln As Integer
        Dim du As String
        Dim x, nx As Integer
        du = u
        x = InStr(u, "#")
        ln = 1
        If x = 0 Then
            using1I = du
            Exit Function
        End If
        For nx = x + 1 To Len(u)
            If InStr(nx, u, "#") <> nx Then Exit For
            ln = ln + 1
        Next nx
        newln = Len(LTrim(Str(p1)))
        If newln > ln Then
            Dim diff As Integer
            diff = newln - ln
            sx = du
            du = Mid$(sx, 1, x - 1) & Space(diff) & Mid$(sx, x)
            ln = newln
        End If
        ' The Mid$ statement never changes the string's length, so the widening above is what
        ' keeps long values from being cut; a shorter value is padded on the left by the @
        ' placeholders.
        Mid$(du, x, ln) = VB6.Format(p1, StringS("@", ln))
        using1I = du
        Exit Function
    End Function
    ''' <summary>
    ''' Same as using1I but for text: Len(p1) is the width, and LSet left-aligns, so a short value
    ''' gets trailing spaces inside the run and an empty value blanks the run.
    ''' </summary>
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim sx As String
        Dim ln, newln As Integer
        Dim du As String
        Dim x, nx As Integer
        du = u
        x = InStr(u, "#")
        ln = 1
        If x = 0 Then
            using1S = du
            Exit Function
        End If
        For nx = x + 1 To Len(u)
            If InStr(nx, u, "#") <> nx Then Exit For
            ln = ln + 1
        Next nx
        newln = Len(p1)
        If newln > ln Then
            Dim diff As Integer
            diff = newln - ln
            sx = du
            du = Mid$(sx, 1, x - 1) & Space(diff) & Mid$(sx, x)
            ln = newln
        End If
        Mid$(du, x, ln) = LSet(p1, ln)
        using1S = du
        Exit Function
    End Function
    ''' <summary>
    ''' USING von UNITs für 2 Integerwerte
    ''' 14.09.07
    ''' </summary>
    ''' <param name="u">Formataufbau</param>
    ''' <param name="p1">1.Wert</param>
    ''' <param name="p2">2.Wert</param>
    ''' <returns>formatierter Wert</returns>
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        using2I16 = using2I(u, p1, p2)
    End Function
    ''' <summary>
    ''' After the first loop, xn holds the start of the next '#' run. It is instead a position
    ''' inside the first run when that run reaches the end of the template, or 0 when the loop never
    ''' runs. The test x2 &gt;= x + ln therefore accepts only a second run lying after the first;
    ''' otherwise the result carries p1 alone.
    ''' </summary>
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim sx As String
        Dim ln, newln As Integer
        Dim du As String
        Dim x, nx, xn As Integer
        du = u
        x = InStr(u, "#")
        ln = 1
        If x = 0 Then
            using2I = du
            Exit Function
        End If
        For nx = x + 1 To Len(u)
            xn = (InStr(nx, u, "#"))
            If xn <> nx Then Exit For
            ln = ln + 1
        Next nx
        newln = Len(LTrim(Str(p1)))
        If newln > ln Then
            Dim diff As Integer
            diff = newln - ln
            ' Keeps xn pointing at the second run after spaces are inserted in front of the first.
            If xn > 0 Then xn = xn + diff
            sx = du
            du = Mid$(sx, 1, x - 1) & Space(diff) & Mid$(sx, x)
            ln = newln
        End If
        Mid$(du, x, ln) = VB6.Format(p1, StringS("@", ln))

        Dim ln2, x2, nx2 As Integer
        x2 = xn
        ln2 = 1
        If x2 >= x + ln Then
            ' The second run is counted in du, which already holds the formatted first value, and
            ' it is widened and filled the same way as the first.
            For nx2 = x2 + 1 To Len(du)
                xn = InStr(nx2, du, "#")
                If xn <> nx2 Then Exit For
                ln2 = ln2 + 1
            Next nx2
            newln = Len(LTrim(Str(p2)))
            If newln > ln2 Then
                Dim diff As Integer
                sx = du
                diff = newln - ln2
                du = Mid$(sx, 1, x2 - 1) & Space(diff) & Mid$(sx, x2)
                ln2 = newln
            End If
            Mid$(du, x2, ln2) = VB6.Format(p2, StringS("@", ln2))
            using2I = du
        Else
            using2I = du
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' String form of using2I. Example from the access check: in "... &lt;= '#') and (... &gt;=
    ''' '#')" with a 10-character value, the first run is widened by 9, the second '#' moves 9
    ''' places right, and then it is widened and filled too.
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim sx As String
        Dim ln, newln As Integer
        Dim du As String
        Dim x, nx, xn As Integer
        du = u
        x = InStr(u, "#")
        ln = 1
        If x = 0 Then
            using2S = du
            Exit Function
        End If
        For nx = x + 1 To Len(u)
            xn = (InStr(nx, u, "#"))
            If xn <> nx Then Exit For
            ln = ln + 1
        Next nx
        newln = Len(p1)
        If newln > ln Then
            Dim diff As Integer
            diff = newln - ln
            If xn > 0 Then xn = xn + diff
            sx = du
            du = Mid$(sx, 1, x - 1) & Space(diff) & Mid$(sx, x)
            ln = newln
        End If
        ' LSet pads p1 with spaces to the run length; since the run was widened to at least
        ' Len(p1), nothing is cut.
        Mid$(du, x, ln) = LSet(p1, ln)

        Dim ln2, x2, nx2 As Integer
        x2 = xn
        ln2 = 1
        If x2 >= x + ln Then
            For nx2 = x2 + 1 To Len(du)
                xn = InStr(nx2, du, "#")
                If xn <> nx2 Then Exit For
                ln2 = ln2 + 1
            Next nx2
            newln = Len(p2)
            If newln > ln2 Then
                Dim diff As Integer
                sx = du
                diff = newln - ln2
                du = Mid$(sx, 1, x2 - 1) & Space(diff) & Mid$(sx, x2)
                ln2 = newln
            End If
            Mid$(du, x2, ln2) = LSet(p2, ln2)
            using2S = du
        Else
            using2S = du
        End If
        Exit Function
    End Function
#End Region
End Module
