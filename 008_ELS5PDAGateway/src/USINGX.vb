' Fills runs of '#' in a template with an integer or string value, for one value or two. The
' length of the run sets the field width. Strings are padded on the right with LSet, and integers
' are right-aligned by a VB6 "@" format mask. When a value is longer than its run, spaces are
' inserted before the run so it fits, e.g. "Nr: #" with 123 becomes "Nr: 123". The Int16 versions
' only widen their arguments and call the Int32 versions.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Module USINGX

    Public Function using1I16(ByVal u As String, ByVal p1 As System.Int16) As String
        Dim i As Int32 = p1
        using1I16 = using1I(u, i)
    End Function

    Public Function using1I(ByVal u As String, ByVal p1 As Int32) As String
        Dim p As Int32
        Dim ua As String
        Dim ia, l1, l2, dl As Int32

        ua = u
        ' A template without any '#' is returned unchanged.
        p = InStr(u, "#") 'erstes #
        l1 = 1
        If p = 0 Then
            using1I = ua
            Exit Function
        End If
        ' Counts consecutive '#' after the first one, so l1 is the field width.
        For ia = p + 1 To Len(u)
            If InStr(ia, u, "#") <> ia Then Exit For
            l1 = l1 + 1
        Next ia
        l2 = Len(LTrim(Str(p1)))
        If l2 > l1 Then
            dl = l2 - l1
            ' Inserting dl spaces before the run and then overwriting l2 characters from p
            ' replaces the whole run and leaves the text after it intact.
            ua = Mid$(ua, 1, p - 1) + Space(dl) + Mid$(ua, p)
            l1 = l2
        End If

        Mid$(ua, p, l1) = VB6.Format(p1, StringS("@", l1))

        using1I = ua
    End Function

    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim p As Int32
        Dim ua As String
        Dim ia, l1, l2, dl As Int32
        ua = u
        p = InStr(u, "#") 'erstes #
        l1 = 1
        If p = 0 Then
            using1S = ua
            Exit Function
        End If
        For ia = p + 1 To Len(u)
            If InStr(ia, u, "#") <> ia Then Exit For
            l1 = l1 + 1
        Next ia
        l2 = Len(p1)
        If l2 > l1 Then
            dl = l2 - l1
            ua = Mid$(ua, 1, p - 1) + Space(dl) + Mid$(ua, p)
            l1 = l2
        End If
        ' LSet pads a shorter string with spaces, e.g. "[###]" with "ab" gives "[ab ]".
        Mid$(ua, p, l1) = LSet(p1, l1)
        using1S = ua
    End Function


    Public Function using2I16(ByVal u As String, ByVal p1 As System.Int16, ByVal p2 As System.Int16) As String
        Dim _p1 As Int32 = p1
        Dim _p2 As Int32 = p2
        using2I16 = using2I(u, _p1, _p2)
    End Function

    Public Function using2I(ByVal u As String, ByVal p1 As Int32, ByVal p2 As Int32) As String
        Dim ua As String
        Dim p As Int32
        Dim ip1, ip2 As Int32
        Dim ia, l1, l2, dl As Int32
        Dim pn As Int32

        ua = u
        p = InStr(u, "#") 'erstes #
        l1 = 1
        If p = 0 Then
            using2I = ua
            Exit Function
        End If
        For ia = p + 1 To Len(u)
            ' When the loop leaves at the first non-'#' character, pn already holds the position
            ' of the next '#', which is the start of the second run.
            pn = InStr(ia, u, "#")
            If pn <> ia Then Exit For
            l1 = l1 + 1
        Next ia

        l2 = Len(LTrim(Str(p1)))
        If l2 > l1 Then
            dl = l2 - l1
            ' The second run's position moves right by the spaces inserted for the first value.
            If pn > 0 Then pn = pn + dl
            ua = Mid$(ua, 1, p - 1) + Space(dl) + Mid$(ua, p)
            l1 = l2
        End If

        Mid$(ua, p, l1) = VB6.Format(p1, StringS("@", l1))

        ip1 = pn
        ip2 = 1
        ' Stops early when there is no second run (pn is 0) or when the first run reaches the end
        ' of the template (pn still points inside it).
        If ip1 < p + l1 Then
            using2I = ua
            Exit Function
        End If
        For ia = ip1 + 1 To Len(ua)
            pn = InStr(ia, ua, "#")
            If pn <> ia Then Exit For
            ip2 = ip2 + 1
        Next ia
        l2 = Len(LTrim(Str(p2)))
        If l2 > ip2 Then
            dl = l2 - ip2
            ua = Mid$(ua, 1, ip1 - 1) + Space(dl) + Mid$(ua, ip1)
            ip2 = l2
        End If

        Mid$(ua, ip1, ip2) = VB6.Format(p2, StringS("@", ip2))

        using2I = ua
    End Function

    ''' <summary>
    ''' Behaves the same way as using2I but with string values. Format2 relies on it: "# (#)" with
    ''' "abc" and "x" widens the first run to 3 and moves the second from position 4 to 6, giving
    ''' "abc (x)".
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim ua As String
        Dim p As Int32
        Dim ip1, ip2 As Int32
        Dim ia, l1, l2, dl As Int32
        Dim pn As Int32

        ua = u
        p = InStr(u, "#") 'erstes #
        l1 = 1
        If p = 0 Then
            using2S = ua
            Exit Function
        End If
        For ia = p + 1 To Len(u)
            pn = InStr(ia, u, "#")
            If pn <> ia Then Exit For
            l1 = l1 + 1
        Next ia

        l2 = Len(p1)
        If l2 > l1 Then
            dl = l2 - l1
            If pn > 0 Then pn = pn + dl
            ua = Mid$(ua, 1, p - 1) + Space(dl) + Mid$(ua, p)
            l1 = l2
        End If

        Mid$(ua, p, l1) = LSet(p1, l1)

        ip1 = pn 'position 1.
        ip2 = 1  'laenge  1.
        If ip1 < p + l1 Then
            using2S = ua
            Exit Function
        End If
        ' The second run is measured in ua, after the first value has been inserted, starting from
        ' its shifted position.
        For ia = ip1 + 1 To Len(ua)
            pn = InStr(ia, ua, "#")
            If pn <> ia Then Exit For
            ip2 = ip2 + 1
        Next ia
        l2 = Len(p2)
        If l2 > ip2 Then
            dl = l2 - ip2
            ua = Mid$(ua, 1, ip1 - 1) + Space(dl) + Mid$(ua, ip1)
            ip2 = l2
        End If
        Mid$(ua, ip1, ip2) = LSet(p2, ip2)
        using2S = ua
    End Function

End Module
