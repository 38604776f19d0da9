' Fills runs of '#' characters in a template string with a number or text, in the style of a PRINT
' USING mask. Each function finds the first run of consecutive '#', and the two-value versions
' then the next run after it. A value longer than its run widens the run by inserting spaces in
' front of it, so text after the run shifts right instead of being overwritten. A template with no
' '#' comes back unchanged.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module USINGX
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        using1I16 = using1I(u, p1)
    End Function
    ''' <summary>
    ''' Worked example: u = "Val ##!" and p1 = 1234 give i1 = 5, j = 2 and a needed width of 4, so
    ''' two spaces go in before the run ("Val   ##!") and positions 5 to 8 become "1234", returning
    ''' "Val 1234!".
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim r As String
        r = u
        Dim i As Integer
        Dim j As Integer
        Dim i1 As Integer
        i1 = InStr(u, "#")
        j = 1
        If i1 = 0 Then
            using1I = r
            Exit Function
        End If
        ' Stops at the first position after i1 that is not '#', leaving j as the length of the
        ' run.
        For i = i1 + 1 To Len(u)
            If InStr(i, u, "#") <> i Then Exit For
            j = j + 1
        Next i
        ' Str puts a leading space before non-negative numbers, so LTrim is needed to count only
        ' the digits and any minus sign.
        i = Len(LTrim(Str(p1)))
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            Dim s As String
            s = r
            r = Mid(s, 1, i1 - 1) & Space(d1) & Mid(s, i1)
            j = i
        End If
        ' The '@' mask is j places wide, so the formatted value fills exactly the run and the
        ' string length does not change.
        Mid$(r, i1, j) = VB6.Format(p1, StringS("@", j))
        using1I = r
    End Function
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim r As String
        r = u
        Dim i As Integer
        Dim j As Integer
        Dim i1 As Integer
        i1 = InStr(u, "#")
        j = 1
        If i1 = 0 Then
            using1S = r
            Exit Function
        End If
        For i = i1 + 1 To Len(u)
            If InStr(i, u, "#") <> i Then Exit For
            j = j + 1
        Next i
        i = Len(p1)
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            Dim s As String
            s = r
            r = Mid(s, 1, i1 - 1) & Space(d1) & Mid(s, i1)
            j = i
        End If
        ' j is at least Len(p1) here, so LSet pads with trailing spaces and never cuts the value.
        Mid$(r, i1, j) = LSet(p1, j)
        using1S = r
    End Function
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        using2I16 = using2I(u, p1, p2)
    End Function
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim r As String
        r = u
        Dim i As Integer
        Dim j, k As Integer
        Dim i1 As Integer
        Dim k1 As Integer
        i1 = InStr(u, "#")
        j = 1
        If i1 = 0 Then
            using2I = r
            Exit Function
        End If
        For i = i1 + 1 To Len(u)
            k1 = InStr(i, u, "#")
            If k1 <> i Then Exit For
            j = j + 1
        Next i
        ' k1 marks a second run only when InStr jumped past i. A result of 0, or the last '#' of a
        ' run that reaches the end of the string, is reset to 0, meaning there is no second
        ' placeholder.
        If k1 < i Then k1 = 0
        i = Len(LTrim(Str(p1)))
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            ' Spaces inserted before the first run push the second run right by the same d1
            ' characters.
            If k1 > 0 Then k1 = k1 + d1
            r = u
            u = Mid(r, 1, i1 - 1) & Space(d1) & Mid(r, i1)
            j = i
        End If
        Mid$(u, i1, j) = VB6.Format(p1, StringS("@", j))
        k = k1
        j = 1
        ' k is below i1 only when it is 0, meaning the template had one run, so p2 is not placed.
        If k < i1 Then
            using2I = u
            Exit Function
        End If
        For i = k + 1 To Len(u)
            k1 = InStr(i, u, "#")
            If k1 <> i Then Exit For
            j = j + 1
        Next i
        i = Len(LTrim(Str(p2)))
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            r = u
            u = Mid(r, 1, k - 1) & Space(d1) & Mid(r, k)
            j = i
        End If
        Mid$(u, k, j) = VB6.Format(p2, StringS("@", j))
        using2I = u
    End Function
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim r As String
        r = u
        Dim i As Integer
        Dim j, k As Integer
        Dim i1 As Integer
        Dim k1 As Integer
        i1 = InStr(u, "#")
        j = 1
        If i1 = 0 Then
            using2S = r
            Exit Function
        End If
        For i = i1 + 1 To Len(u)
            k1 = InStr(i, u, "#")
            If k1 <> i Then Exit For
            j = j + 1
        Next i
        If k1 < i Then k1 = 0
        i = Len(p1)
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            If k1 > 0 Then k1 = k1 + d1
            r = u
            u = Mid(r, 1, i1 - 1) & Space(d1) & Mid(r, i1)
            j = i
        End If
        Mid$(u, i1, j) = LSet(p1, j)
        k = k1
        j = 1
        If k < i1 Then
            using2S = u
            Exit Function
        End If
        For i = k + 1 To Len(u)
            k1 = InStr(i, u, "#")
            If k1 <> i Then Exit For
            j = j + 1
        Next i
        i = Len(p2)
        If (i > j) Then
            Dim d1 As Integer
            d1 = i - j
            r = u
            u = Mid(r, 1, k - 1) & Space(d1) & Mid(r, k)
            j = i
        End If
        Mid$(u, k, j) = LSet(p2, j)
        using2S = u
    End Function
End Module
