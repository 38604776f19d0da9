' Fills runs of '#' in a template with values. When a value is longer than its run, spaces are
' inserted to widen the run, so the value is never cut. The one-value functions fill only the
' first run. The two-value functions fill the first run and then the run that starts at the next
' '#'. String values are padded to the run width with LSet. Integers are measured through Str and
' written with VB6.Format. The Short overloads only widen their arguments to Integer.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module USINGX

Function using1I16(ByVal u As String, ByVal p1 As Short) As String
Return using1I(u, p1)
End Function

Function using1I(ByVal u As String, ByVal p1 As Integer) As String
    Dim infAnz As Integer
    Dim s0b_Old As String, s0b_Neu As String
    Dim lTxt As Integer, uxNr As Integer
    Dim i As Integer
    Dim k As Integer

    s0b_Old = u
    uxNr = InStr(u, "#")
    infAnz = 1
    If uxNr = 0 Then
        using1I = s0b_Old
        Exit Function
    End If
    ' Counts the '#' directly after the first one, so infAnz is the width of the first run; any
    ' later '#' stays in the text.
    For i = uxNr + 1 To Len(u)
        If InStr(i, u, "#") <> i Then Exit For
        infAnz = infAnz + 1
    Next i

    ' Str puts a space before non-negative numbers, which LTrim removes, so lTxt is the digit
    ' count plus any minus sign.
    lTxt = Len(LTrim(Str(p1)))
    If lTxt > infAnz Then
        k = lTxt - infAnz
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        ' Inserts k spaces in front of the run, giving a field of lTxt characters. For example,
        ' using1I("#x", 123) becomes "  #x" and then "123x".
        s0b_Old = Mid(s0b_Neu, 1, uxNr - 1) & Space(k) & Mid(s0b_Neu, uxNr)
        infAnz = lTxt
    End If
    Mid(s0b_Old, uxNr, infAnz) = VB6.Format(p1, INC_CLIENT.StringS("@", infAnz))

    using1I = s0b_Old
    Exit Function
End Function

Function using1S(ByVal u As String, ByVal p1 As String) As String
    Dim infAnz As Integer
    Dim s0b_Old As String, s0b_Neu As String
    Dim lTxt As Integer, uxNr As Integer
    Dim i As Integer
    Dim k As Integer

    s0b_Old = u
    uxNr = InStr(u, "#")
    infAnz = 1
    If uxNr = 0 Then
        using1S = s0b_Old
        Exit Function
    End If
    For i = uxNr + 1 To Len(u)
        If InStr(i, u, "#") <> i Then Exit For
        infAnz = infAnz + 1
    Next i

    lTxt = Len(p1)
    If lTxt > infAnz Then
        k = lTxt - infAnz
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        s0b_Old = Mid(s0b_Neu, 1, uxNr - 1) & Space(k) & Mid(s0b_Neu, uxNr)
        infAnz = lTxt
    End If
    ' LSet pads a short p1 with trailing spaces to infAnz, so the value is left-aligned and an
    ' empty one blanks the run.
    Mid(s0b_Old, uxNr, infAnz) = LSet(p1, infAnz)

    using1S = s0b_Old
    Exit Function
End Function


Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
Return using2I(u, p1, p2)
End Function

Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
    Dim infAnz As Integer
    Dim lTxt As Integer, lTxt2 As Integer, uxNr As Integer
    Dim s0b_Old As String, s0b_Neu As String
    Dim uxNr12 As Integer, uxNr2 As Integer
    Dim i As Integer
    Dim k As Integer, m As Integer

    s0b_Old = u
    uxNr = InStr(u, "#")
    infAnz = 1
    If uxNr = 0 Then
        using2I = s0b_Old
        Exit Function
    End If
    For i = uxNr + 1 To Len(u)
        ' After the loop, m holds the position of the next '#' after the first run, or 0 if there
        ' is none.
        m = InStr(i, u, "#")
        If m <> i Then Exit For
        infAnz = infAnz + 1
    Next i
    lTxt = Len(LTrim(Str(p1)))
    If lTxt > infAnz Then
        k = lTxt - infAnz
        ' The inserted spaces push the second run right by k, so its position moves with them.
        If m > 0 Then m = m + k
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        s0b_Old = Mid(s0b_Neu, 1, uxNr - 1) & Space(k) & Mid(s0b_Neu, uxNr)
        infAnz = lTxt
    End If
    Mid(s0b_Old, uxNr, infAnz) = VB6.Format(p1, StringS("@", infAnz))

    uxNr12 = m
    uxNr2 = 1
    ' Stops after the first value when m is 0, or when the first run reaches the text's end and m
    ' lies inside it.
    If uxNr12 < uxNr + infAnz Then
        using2I = s0b_Old
        Exit Function
    End If
    For i = uxNr12 + 1 To Len(s0b_Old)
        m = InStr(i, s0b_Old, "#")
        If m <> i Then Exit For
        uxNr2 = uxNr2 + 1
    Next i
    lTxt2 = Len(LTrim(Str(p2)))
    If lTxt2 > uxNr2 Then
        k = lTxt2 - uxNr2
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        s0b_Old = Mid(s0b_Neu, 1, uxNr12 - 1) & Space(k) & Mid(s0b_Neu, uxNr12)
        uxNr2 = lTxt2
    End If
    ' For example, using2I("# -> #", 1, 12) widens the one-character second run by a space and
    ' gives "1 -> 12".
    Mid(s0b_Old, uxNr12, uxNr2) = VB6.Format(p2, StringS("@", uxNr2))
    using2I = s0b_Old
    Exit Function
End Function

Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
    Dim infAnz As Integer
    Dim lTxt As Integer, lTxt2 As Integer, uxNr As Integer
    Dim s0b_Old As String, s0b_Neu As String
    Dim uxNr12 As Integer, uxNr2 As Integer
    Dim i As Integer
    Dim k As Integer, m As Integer

    s0b_Old = u
    uxNr = InStr(u, "#")
    infAnz = 1
    If uxNr = 0 Then
        using2S = s0b_Old
        Exit Function
    End If
    For i = uxNr + 1 To Len(u)
        m = InStr(i, u, "#")
        If m <> i Then Exit For
        infAnz = infAnz + 1
    Next i
    lTxt = Len(p1)
    If lTxt > infAnz Then
        k = lTxt - infAnz
        If m > 0 Then m = m + k
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        s0b_Old = Mid(s0b_Neu, 1, uxNr - 1) & Space(k) & Mid(s0b_Neu, uxNr)
        infAnz = lTxt
    End If
    Mid(s0b_Old, uxNr, infAnz) = LSet(p1, infAnz)

    uxNr12 = m
    uxNr2 = 1
    If uxNr12 < uxNr + infAnz Then
        using2S = s0b_Old
        Exit Function
    End If
    For i = uxNr12 + 1 To Len(s0b_Old)
        m = InStr(i, s0b_Old, "#")
        If m <> i Then Exit For
        uxNr2 = uxNr2 + 1
    Next i
    lTxt2 = Len(p2)
    If lTxt2 > uxNr2 Then
        k = lTxt2 - uxNr2
        s0b_Neu = s0b_Old     ' auf vorgegebene Laenge auffuellen und Spaces einfuegen
        s0b_Old = Mid(s0b_Neu, 1, uxNr12 - 1) & Space(k) & Mid(s0b_Neu, uxNr12)
        uxNr2 = lTxt2
    End If
    ' For example, using2S(": # -> #", "", "7") gives ":   -> 7", because the empty first value
    ' leaves a space in its run.
    Mid(s0b_Old, uxNr12, uxNr2) = LSet(p2, uxNr2)
    using2S = s0b_Old
    Exit Function

End Function

End Module
