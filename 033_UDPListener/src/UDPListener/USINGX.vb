Imports Microsoft.VisualBasic.Compatibility
Namespace UDPListener
Module USINGX

    Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        Dim p2 As Integer

        p2 = p1
        using1I16 = using1I(u, p2)
    End Function
    ''' <summary>
    ''' Replaces the first run of # characters in u with p1; u comes back unchanged when it has no
    ''' #. Example: "Error: #" with 12345 gives "Error: 12345".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim posStart, lenT, LenD, zu, i, j, posd As Integer
        Dim retU, temp As String

        retU = u
        'u 문자열 중 첫 번째 #를 찾아 posStart에 위치 기록
        posStart = InStr(u, "#")
        'lenT에 기존 자리의 크기 기록하기
        lenT = 1
        If posStart = 0 Then
            using1I = retU
            Exit Function
        End If
        ' Counts the # run; when the loop stops, zu holds the position of the next # after the
        ' run, or 0 if there is none.
        For i = posStart + 1 To Len(u)
            zu = InStr(i, u, "#")
            If zu <> i Then Exit For
            lenT = lenT + 1
        Next

        ' Str puts a leading space before non-negative numbers, so LTrim leaves only the digits
        ' and any minus sign.
        LenD = Len(LTrim(Str(p1)))
        ' A run shorter than the number is widened by inserting spaces before it, so text after
        ' the run is never overwritten.
        If LenD > lenT Then
            posd = LenD - lenT
            temp = retU
            retU = Mid(temp, 1, posStart - 1) & Space(posd) & Mid(temp, posStart)
            lenT = LenD
        End If

        ' The @ pattern right-aligns p1 in lenT characters and pads with spaces, so every # in the
        ' run is replaced.
        Mid(retU, posStart, lenT) = VB6.Format(p1, StringS("@", lenT))
        using1I = retU
    End Function
    Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim posStart, lenT, LenD, zu, i, j, posd As Integer
        Dim retU, temp As String

        retU = u
        'u 문자열 중 첫 번째 #를 찾아 posStart에 위치 기록
        posStart = InStr(u, "#")
        'lenT에 기존 자리의 크기 기록하기
        lenT = 1
        If posStart = 0 Then
            using1S = retU
            Exit Function
        End If
        For i = posStart + 1 To Len(u)
            zu = InStr(i, u, "#")
            If zu <> i Then Exit For
            lenT = lenT + 1
        Next

        LenD = Len(p1)
        If LenD > lenT Then
            posd = LenD - lenT
            temp = retU
            retU = Mid(temp, 1, posStart - 1) & Space(posd) & Mid(temp, posStart)
            lenT = LenD
        End If

        ' A shorter p1 is padded with spaces to the run's width.
        Mid(retU, posStart, lenT) = LSet(p1, lenT)
        using1S = retU
    End Function
    Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        Dim Ip1, Ip2 As Integer

        Ip1 = p1
        Ip2 = p2
        using2I16 = using2I(u, Ip1, Ip2)
    End Function
    ''' <summary>
    ''' Fills the first two # runs of u with p1 and p2 by the same rules as using1I. Example: "#
    ''' (#)" with 5 and 17 gives "5 (17)".
    ''' </summary>
    Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim posStart, lenT, LenD, zu, i, j, posd As Integer
        Dim retU, temp As String
        Dim preLen, posd11 As Integer
        'u 문자열 중에서 첫번째 나타나는 #의 위치 정보를 posStart에 기록한다
        'lenT에 기존자리의 크기정보 기록한다

        retU = u
        'u 문자열 중 첫번째 #을 찾아 posStart 변수에 저장
        posStart = InStr(u, "#")
        'lenT 변수에 기존 자리수의 크기 저장
        lenT = 1
        If posStart = 0 Then
            using2I = retU
            Exit Function
        End If
        For i = posStart + 1 To Len(u)
            zu = InStr(i, u, "#")
            If zu <> i Then Exit For
            lenT = lenT + 1
        Next
        LenD = Len(LTrim(Str(p1)))
        If LenD > lenT Then
            posd = LenD - lenT
            ' The inserted spaces shift the second run right, so its start moves by the same
            ' amount.
            If zu > 0 Then zu = zu + posd
            temp = retU
            retU = Mid(temp, 1, posStart - 1) & Space(posd) & Mid(temp, posStart)
            lenT = LenD
        End If

        Mid(retU, posStart, lenT) = VB6.Format(p1, StringS("@", lenT))

        preLen = zu
        posd11 = 1
        ' A position before the first run means no second run was found, so only p1 is filled.
        If preLen < posStart + lenT Then
            using2I = retU
            Exit Function
        End If

        For i = preLen + 1 To Len(retU)
            zu = InStr(i, retU, "#")
            If zu <> i Then Exit For
            posd11 = posd11 + 1
        Next
        LenD = Len(LTrim(Str(p2)))
        If LenD > posd11 Then
            posd = LenD - posd11
            temp = retU
            retU = Mid(temp, 1, preLen - 1) & Space(posd) & Mid(temp, preLen)
            posd11 = LenD
        End If
        Mid(retU, preLen, posd11) = VB6.Format(p2, StringS("@", posd11))

        using2I = retU
    End Function
    ''' <summary>
    ''' String form of using2I; Format2 uses it to build "s1 (s2)".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim posStart, lenT, LenD, zu, i, j, posd As Integer
        Dim retU, temp As String
        Dim preLen, posd11 As Integer
        'u 문자열 중에서 첫번째 나타나는 #의 위치 정보를 posStart에 기록한다
        'lenT에 기존자리의 크기정보 기록한다

        retU = u
        'u 문자열 중 첫번째 #을 찾아 posStart 변수에 저장
        posStart = InStr(u, "#")
        'lenT 변수에 기존 자리수의 크기 저장
        lenT = 1
        If posStart = 0 Then
            using2S = retU
            Exit Function
        End If
        For i = posStart + 1 To Len(u)
            zu = InStr(i, u, "#")
            If zu <> i Then Exit For
            lenT = lenT + 1
        Next
        LenD = Len(p1)
        If LenD > lenT Then
            posd = LenD - lenT
            If zu > 0 Then zu = zu + posd
            temp = retU
            retU = Mid(temp, 1, posStart - 1) & Space(posd) & Mid(temp, posStart)
            lenT = LenD
        End If

        Mid(retU, posStart, lenT) = LSet(p1, lenT)

        preLen = zu
        posd11 = 1
        If preLen < posStart + lenT Then
            using2S = retU
            Exit Function
        End If

        For i = preLen + 1 To Len(retU)
            zu = InStr(i, retU, "#")
            If zu <> i Then Exit For
            posd11 = posd11 + 1
        Next
        'p2문자열의 크기 측정 (문자열이므로 Len, 숫자이므로 Str에 해당 함수)
        LenD = Len(p2)
        If LenD > posd11 Then
            posd = LenD - posd11
            temp = retU
            retU = Mid(temp, 1, preLen - 1) & Space(posd) & Mid(temp, preLen)
            posd11 = LenD
        End If
        ' As in using1S, a p2 shorter than its run is padded with spaces.
        Mid(retU, preLen, posd11) = LSet(p2, posd11)

        using2S = retU
    End Function
End Module
End Namespace
