' Fills runs of '#' in a template with values, in the manner of PRINT USING. The 1-variants fill
' the first run, and the 2-variants also fill the next run after it. If a value is longer than its
' run, spaces are first inserted before the run so it fits, which pushes the rest of the text
' right. Values are therefore never cut. Integers are right-aligned through a VB6 '@' format, and
' strings are left-aligned with LSet. The I16 wrappers only widen Short to Integer.
Imports Microsoft.VisualBasic.Compatibility

Module USINGX
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        Dim v1 As Integer
        v1 = CInt(p1)
        using1I16 = using1I(u, v1)
    End Function


    ''' <summary>
    ''' Example: "Nr. ## ok" with 5 gives "Nr.  5 ok". With 123, one space is inserted first, so the
    ''' run grows to three characters and the result is "Nr. 123 ok".
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim s1 As String
        Dim so, slen, spos, slen1, anz As Integer
        Dim uu As String

        s1 = u
        so = InStr(u, "#")
        slen = 1

        If so = 0 Then
            using1I = s1
        Else
            ' Counts how many '#' follow the first one without a break.
            For spos = so + 1 To Len(u)
                If InStr(spos, u, "#") <> spos Then Exit For
                slen = slen + 1
            Next spos
            ' Str puts a leading space before positive numbers, which LTrim drops. A minus sign
            ' stays in and counts toward the width.
            slen1 = Len(LTrim(Str(p1)))
            If slen1 > slen Then
                anz = slen1 - slen

                uu = s1
                s1 = Mid(uu, 1, so - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, so)

                slen = slen1
            End If
            ' Each '@' takes one character, and the value fills them from the right, so short
            ' numbers get leading spaces.
            Mid(s1, so, slen) = VB6.Format(p1, StringS("@", slen)) 'Format "@@@@"
            using1I = s1
        End If
    End Function
    ''' <summary>
    ''' Example: "Datei: ###." with "ab" gives "Datei: ab .". With "abcd", the run first grows to
    ''' four characters.
    ''' </summary>
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim s1 As String
        Dim so, slen, spos, slen1, anz As Integer
        Dim uu As String

        s1 = u
        so = InStr(u, "#")
        slen = 1

        If so = 0 Then
            using1S = s1
        Else
            For spos = so + 1 To Len(u)
                If InStr(spos, u, "#") <> spos Then Exit For
                slen = slen + 1
            Next spos
            ' Strings are inserted left-aligned; the rest of the run becomes spaces.
            slen1 = Len(p1)
            If slen1 > slen Then
                anz = slen1 - slen

                uu = s1
                s1 = Mid(uu, 1, so - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, so)

                slen = slen1

            End If
            Mid(s1, so, slen) = LSet(p1, slen)
            using1S = s1
        End If
    End Function
    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        Dim v1, v2 As Integer
        v1 = CInt(p1)
        v2 = CInt(p2)
        using2I16 = using2I(u, v1, v2)
    End Function
    ''' <summary>
    ''' After the first loop, spos2 holds the position of the next '#' beyond the first run. If the
    ''' run reaches the end or no '#' follows, it is 0 or a position inside the run. Example: "#-#"
    ''' with 12 and 3 becomes " #-#" after widening, then "12-3".
    ''' </summary>
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim s1 As String
        Dim so, slen, spos, spos2, slen1, anz As Integer
        Dim enp1, stp2 As Integer
        Dim uu As String

        s1 = u
        so = InStr(u, "#")
        slen = 1

        If so = 0 Then
            using2I = s1
        Else
            For spos = so + 1 To Len(u)
                spos2 = InStr(spos, u, "#")
                If spos2 <> spos Then Exit For
                slen = slen + 1
            Next spos
            slen1 = Len(LTrim(Str(p1)))
            If slen1 > slen Then
                anz = slen1 - slen

                ' The inserted spaces move the second run right, so its recorded start is shifted
                ' by the same amount.
                If spos2 > 0 Then spos2 = spos2 + anz

                uu = s1
                s1 = Mid(uu, 1, so - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, so)

                slen = slen1
            End If
            Mid(s1, so, slen) = VB6.Format(p1, StringS("@", slen)) 'Format "@@@@"

            enp1 = spos2
            stp2 = 1
            ' A start that is not beyond the filled first run means there is no second run, so
            ' only p1 is written.
            If enp1 < so + slen Then
                using2I = s1
                Exit Function
            End If

            ' The second run is measured in s1, because widening may have shifted it.
            For spos = enp1 + 1 To Len(s1)
                spos2 = InStr(spos, s1, "#")
                If spos2 <> spos Then Exit For
                stp2 = stp2 + 1
            Next spos

            slen1 = Len(LTrim(Str(p2)))
            If slen1 > stp2 Then
                anz = slen1 - stp2

                uu = s1
                s1 = Mid(uu, 1, enp1 - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, enp1)

                stp2 = slen1

            End If
            Mid(s1, enp1, stp2) = VB6.Format(p2, StringS("@", stp2))
            using2I = s1
        End If
    End Function
    ''' <summary>
    ''' Works like using2I, but inserts strings left-aligned. For example, LoadTextFile passes
    ''' "0007" and "[UK]" into "'#=' im Abschnitt: '#'".
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim s1 As String
        Dim so, slen, spos, spos2, slen1, anz As Integer
        Dim enp1, stp2 As Integer
        Dim uu As String

        s1 = u
        so = InStr(u, "#")
        slen = 1

        If so = 0 Then
            using2S = s1
        Else
            For spos = so + 1 To Len(u)
                spos2 = InStr(spos, u, "#")
                If spos2 <> spos Then Exit For
                slen = slen + 1
            Next spos
            slen1 = Len(p1)
            If slen1 > slen Then
                anz = slen1 - slen

                If spos2 > 0 Then spos2 = spos2 + anz

                uu = s1
                s1 = Mid(uu, 1, so - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, so)

                slen = slen1
            End If
            Mid(s1, so, slen) = LSet(p1, slen)
            enp1 = spos2
            stp2 = 1
            ' If no '#' follows the first run, only p1 is written and p2 is ignored.
            If enp1 < so + slen Then
                using2S = s1
                Exit Function
            End If

            For spos = enp1 + 1 To Len(s1)
                spos2 = InStr(spos, s1, "#")
                If spos2 <> spos Then Exit For
                stp2 = stp2 + 1
            Next spos

            slen1 = Len(p2)
            If slen1 > stp2 Then
                anz = slen1 - stp2

                uu = s1
                s1 = Mid(uu, 1, enp1 - 1) & Microsoft.VisualBasic.Strings.Space(anz) & Mid(uu, enp1)

                stp2 = slen1

            End If
            Mid(s1, enp1, stp2) = LSet(p2, stp2)
            using2S = s1
        End If
    End Function


End Module
