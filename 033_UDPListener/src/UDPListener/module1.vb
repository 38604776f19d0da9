' Helper routines for the listener's UI. Is_Numeric and IsIpAddr validate text input, and AsciiStr
' and Hex2Str render received data as printable text or as spaced hex bytes. DisplayErrMsg builds
' a message box by filling '#' templates through Format2, using1S and using2S. pause busy-waits
' while pumping window messages. pause calls PauseTimer in mode 1, which stores its start tick and
' limit in the shared pauseUL and pauseLim fields that mode 2 later checks.
Imports VB = Microsoft.VisualBasic
Namespace UDPListener
Module Module1
    Private pauseUL As Integer
    Private pauseLim As Integer

    Function Is_Numeric(ByVal s As String) As Boolean
        Dim i, pos, length As Integer
        Dim c, h As String
        Dim ishex As Boolean

        'null string test
        If s Is Nothing OrElse s = "" Then Return False

        pos = 1
        length = s.Length
        'check the hex format
        If length > 2 Then
            If Mid(s, 1, 2) = "&H" Then
                pos = 3
                ishex = True
            End If
        End If

        For i = pos To length
            c = Mid(s, i, 1)
            Select Case c
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                Case Else
                    If ishex Then
                        h = Mid(s, i, 1)
                        Select Case h
                            Case "A", "B", "C", "D", "E", "F"
                            Case Else
                                Return False
                        End Select
                    Else
                        Return False
                    End If
            End Select
        Next i
        Return True
    End Function
    Function IsIpAddr(ByVal ip As String) As Boolean
        Dim i As Integer
        Dim s As String

        If Len(ip) > 15 Then Exit Function
        Dim arrtemp() As String = Split(ip, ".", , CompareMethod.Text)
        ' Exactly four parts are required; each must be 1 to 3 digits, none above 255.
        ' Exit Function returns False.
        If UBound(arrtemp) <> 3 Then Exit Function
        For i = 0 To 3
            s = arrtemp(i)
            If Len(s) = 0 Or Len(s) > 3 Then Exit Function
            If s Like "*[!0-9]*" OrElse Val(s) > 255 Then Exit Function
        Next
        IsIpAddr = True
    End Function

    Function AsciiStr(ByVal s1 As String) As String
        Dim i, length As Integer
        Dim s As String

        length = Len(s1)
        If length = 0 Then Return ""
        AsciiStr = s1
        For i = 1 To length
            ' Control characters become ".", so the length is unchanged: "A" & Chr(10) gives "A.".
            If Asc(Mid(s1, i, 1)) < 32 Then
                Mid(AsciiStr, i, 1) = "."
            End If
        Next i
    End Function

    Function Hex2Str(ByVal s1 As String) As String
        Dim i, length As Integer
        Dim c As Byte

        length = Len(s1)
        If length = 0 Then Return ""
        Hex2Str = ""
        For i = 1 To length
            ' Only the low byte is kept, and single digits get a leading zero: Chr(10) & "A" gives
            ' "0A 41".
            c = Asc(Mid(s1, i, 1)) And 255
            If c < 16 Then
                Hex2Str = Hex2Str & "0" & Hex(c)
            Else
                Hex2Str = Hex2Str & Hex(c)
            End If
            If i < length Then Hex2Str = Hex2Str & " "
        Next i
    End Function

    Function StringS(ByVal c As String, ByVal count As Integer) As String
        ' Only the first character of c is repeated.
        StringS = New String(CChar(c), count)
    End Function
    Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            ' Filling the template "# (#)" with "err" and "5" gives "err (5)". The first run
            ' widens to fit s1, which shifts the second '#' along with it.
            Format2 = using2S("# (#)", s1, s2)
        End If
    End Function
    Sub DisplayErrMsg(ByVal xError As ErrObject, ByVal info As String)
        Dim code, msg, Source, errcode As String
        Dim num As Integer
        num = xError.Number
        msg = xError.Description
        Source = xError.Source
        errcode = "0x" + Hex(num)
        code = info + VB.Chr(13) + VB.Chr(10)
        If Source <> "" Then
            code = Format2(code, Source)
        End If
        ' Format2 joins the hex code and the decimal number, so the line reads "Error: 0x5 (5)".
        ' The description is then appended in parentheses.
        code = code + VB.Chr(13) + VB.Chr(10) + VB.Chr(13) + VB.Chr(10) + using1S("Error: #", Format2(errcode, num)) + VB.Chr(13) + VB.Chr(10)
        code = Format2(code, msg)
        MsgBox(code, MsgBoxStyle.Exclamation)
    End Sub
    Sub pause(ByVal msec As Integer)
        Dim btemp As Boolean
        Dim pStart As Integer = GetTickCount(), t As Integer = pStart
        btemp = PauseTimer(msec, 1)
        Do
            ' A tick count below the start is taken as a wraparound and ends the wait early.
            ' DoEvents keeps the UI responsive, so event handlers can run during the pause.
            If t < pStart Or t - pStart >= msec Then Exit Sub
            Application.DoEvents()
            t = GetTickCount()
        Loop
    End Sub
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Select Case mode
            '입력
            Case 1

                pauseUL = GetTickCount()
                pauseLim = msec
            Case 2
                Dim ut As Integer
                ut = GetTickCount()
                ' As in pause, a current tick below the stored start counts as expired. Clearing
                ' pauseLim makes later mode 2 checks succeed immediately until mode 1 runs again.
                If (pauseUL > ut) Or ((ut - pauseUL) >= pauseLim) Then
                    PauseTimer = True
                    pauseLim = 0
                End If
        End Select
    End Function
    Public Sub DoEvents()
        Application.DoEvents()
    End Sub
End Module
End Namespace
