Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Friend Module FUNCTIONS

#Region "Private variables"
    Public ErrFile As String = ""
#End Region

#Region "Log- and Error-handling"
    Private LogFileLock As New Object

    Public Sub ErrWrite_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String, ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "")
        Dim ErrNr As Integer
        Dim ErrTxt As String
        Dim Source As String

        Dim ErrNrStr As String
        Dim Msg As String

        ErrNr = ErrObj.Number
        ErrTxt = ErrObj.Description
        Source = ErrObj.Source

        ErrNrStr = Hex(ErrNr)
        If Len(ErrNrStr) > 4 Then
            If ErrNrStr = "80131500" Then
                ' unhandled exceptions (e.g. custom exceptions)
                ' -> get real Number from 'source'
                If IsNumeric(Source) Then
                    ErrNr = valI(Source)
                End If
                ErrNr = (ErrNr And 65535)
            ElseIf Left(ErrNrStr, 4) = "8004" Then
                ErrNr = (ErrNr And 65535)
            End If
        End If
        ErrNrStr = Format2("0x" & Hex(ErrNr), CStr(ErrNr))

        Msg = xModule & ":" & xFctName
        If AdditionalInfo <> "" Then
            Msg = Msg & "(" & AdditionalInfo & ")"
        Else
            Msg = Msg & "()"
        End If
        WriteLogFile(ErrFile, Msg)
        Msg = using1S("Fehler: #", ErrNrStr)
        WriteLogFile(ErrFile, Msg)
        WriteLogFile(ErrFile, ErrTxt)
        WriteLogFile(ErrFile, StringS("-", 90))
    End Sub

#End Region

#Region "GetComputerName and my.computer.clock.ticks"

    Public Function Get_ComputerName() As String
        Dim ccn As String
        ccn = StringC(Chr(0), 256)
        Dim size As Integer = 256
        CONSTS.GetComputerName(ccn, size)
        Get_ComputerName = LCase(Remove0(ccn))
    End Function

    ' protects from overflow of 'My.Computer.Clock.TickCount'
    Public Function Get_TickCount() As Integer
        Return My.Computer.Clock.TickCount And &H3FFFFFFF
    End Function

    ' cuts the string at the first Chr(0)
    Public Function Remove0(ByVal cstring As String) As String
        Dim i As Integer

        i = InStr(1, cstring, vbNullChar)
        If i > 0 Then
            If i > 1 Then
                Remove0 = Mid(cstring, 1, i - 1)
            Else
                Remove0 = ""
            End If
        Else
            Remove0 = RTrim(cstring)
        End If
    End Function

    ' appends a backslash to a path if missing
    Public Function Add_BS(ByVal f As String) As String
        If f = "" Then
            Add_BS = ""
        ElseIf Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function
#End Region

#Region "INI-Files"

    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim r As String
        Dim lpbuffer As String
        Dim xcount As Integer
        Dim ErrorInfo As String
        Dim sections As String
        Dim keystring As String ' : match-Text
        Dim DefaultFile As String
        Dim keylen As Integer

        sections = section & Chr(0)
        keystring = SearchString & Chr(0)
        DefaultFile = DefaultString & Chr(0)
        keylen = 256
        lpbuffer = New String(Chr(0), keylen)

        ErrorInfo = Inifile & Chr(0)

        xcount = CONSTS.GetPrivateProfileString(sections, keystring, DefaultFile, lpbuffer, keylen, ErrorInfo)

        r = Mid(lpbuffer, 1, xcount)

        SearchIniString = r
    End Function

    Public Sub WriteIniString(ByVal Inifile As String, ByVal section As String, ByVal KeyString As String, ByVal WriteString As String)
        Dim r As String
        Dim sections As String
        Dim keystrings As String ' : match-Text
        Dim epoints As String

        sections = section & Chr(0)
        keystrings = KeyString & Chr(0)

        r = WriteString & Chr(0)

        epoints = Inifile & Chr(0)

        CONSTS.WritePrivateProfileString(sections, keystrings, r, epoints)
    End Sub


#End Region

#Region "Kleinhilfen"

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            Return a
        Else
            Return b
        End If
    End Function

    Public Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New String(c, count)
    End Function
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        StringS = New String(c, count)
    End Function

    Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        If s2 = "" Then
            Format2 = s1
        Else
            Format2 = using2S("# (#)", s1, s2)
        End If
    End Function

    Public Function AddByVbCrLf(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByVbCrLf = s2
        Else
            AddByVbCrLf = s1 & vbCrLf & s2
        End If
    End Function

    Public Function StringToHex2x(ByVal s As String, Optional ByVal InsertDots As Boolean = False) As String
        Dim i As Integer
        Dim x As String
        Dim r As String

        r = ""
        For i = 1 To Len(s)
            x = hex0(Asc(Mid(s, i, 1)), 2)
            If InsertDots Then
                If i > 1 Then
                    r = r & "."
                End If
            End If
            r = r & x
        Next i
        StringToHex2x = r
    End Function

    Public Function Hex2StringToString(ByVal h2 As String) As String
        ' "303132" -> "012"
        Dim r As String
        Dim m As Integer
        Dim i As Integer
        Dim c As Byte

        r = ""

        m = Len(h2)
        If m = 0 Then
            Hex2StringToString = ""
        ElseIf (m Mod 2) = 1 Then
            Hex2StringToString = h2
        Else
            For i = 1 To m Step 2
                c = valHexStrB(Mid(h2, i, 2))
                r = r & Chr(c)
            Next i
            Hex2StringToString = r
        End If
    End Function


    'Formatiert das übgergebene Intgerwert mit mehreren führenden Nullen als Hex-Zeichen (binary) entsprechender Anzahl "Stellen" 
    Public Function hex0(ByVal x As Integer, ByVal stellen As Short) As String

        hex0 = Microsoft.VisualBasic.Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ' formatiert: 000031
    Public Function str0(ByVal v As Integer, ByVal anz As Integer) As String
        Dim x As String
        Dim i As Integer

        If anz < 1 Then anz = 1
        x = v
        i = Len(x)
        If i >= anz Then
            str0 = x
        Else
            str0 = Microsoft.VisualBasic.Right(StringS("0", anz) & x, anz)
        End If
    End Function


    Public Function valI(ByVal v As String) As Integer
        On Error GoTo ERR1

        valI = v
ExitFct:
        Exit Function
ERR1:
        Resume ExitFct
    End Function
    Public Function valHexStrB(ByVal v As String) As Byte
        ' "FF" -> 255
        On Error GoTo ERR1

        valHexStrB = "&H" & v
ExitFct:
        Exit Function
ERR1:
        Resume ExitFct
    End Function
    Public Function valHexStrI(ByVal v As String) As Integer
        ' "FFFF" -> 65535
        ' "FFFFFFFF" -> -1
        Dim r As Long
        Dim x As String
        On Error GoTo ERR1

        x = "&H" & v
        r = x
        If r > 2147483647 Then
            r = Val(x)
        End If
ExitFct:
        On Error Resume Next
        valHexStrI = r
        Exit Function
ERR1:
        Resume ExitFct
    End Function

    ' der Teil '1IS' bedeutet: um den Parameter '1' zu ersetzen ist ein Integer-Wert, der auf  String zu formatieren ist, zu erwarten
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        Dim i As Integer
        i = p1
        using1I16 = using1I(u, i)
    End Function
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim r As String
        Dim pos1 As Integer
        Dim posh As Integer
        Dim i As Integer
        Dim d As Integer
        Dim srcstr As String

        r = u
        pos1 = InStr(u, "#")
        posh = 1
        If pos1 = 0 Then
            using1I = r
            Exit Function
        End If

        For i = (pos1 + 1) To Len(u)
            If InStr(i, u, "#") <> i Then Exit For
            posh = posh + 1
        Next i
        i = Len(LTrim(Str(p1)))
        If i > posh Then
            d = i - posh
            srcstr = r
            r = Mid(srcstr, 1, pos1 - 1) & Space(d) & Mid(srcstr, pos1)
            posh = i
        End If
        Mid(r, pos1, posh) = Format(p1, StringS("@", posh))

        using1I = r
    End Function
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim r As String
        Dim pos1 As Integer
        Dim posh As Integer
        Dim i As Integer
        Dim d As Integer
        Dim srcstr As String

        r = u
        pos1 = InStr(u, "#")
        posh = 1
        If pos1 = 0 Then
            using1S = r
            Exit Function
        End If

        For i = (pos1 + 1) To Len(u)
            If InStr(i, u, "#") <> i Then Exit For
            posh = posh + 1
        Next i
        i = Len(p1)
        If i > posh Then
            d = i - posh
            srcstr = r
            r = Mid(srcstr, 1, pos1 - 1) & Space(d) & Mid(srcstr, pos1)
            posh = i
        End If
        Mid(r, pos1, posh) = p1

        using1S = r
    End Function

    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        Dim i1 As Integer
        Dim i2 As Integer

        i1 = p1
        i2 = p2
        using2I16 = using2I(u, i1, i2)

    End Function
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        ' source: using2I(<format>, <cp1>, <cp2>)
        ' format: "...##...>...######...<..."
        '               ^         ^
        '       p1-Pos: ----|      |
        '       p2-Pos: -----------|
        '
        Dim r As String
        Dim pos1 As Integer
        Dim posh As Integer
        Dim posh2 As Integer
        Dim i As Integer
        Dim d As Integer
        Dim srcstr As String
        Dim pos2 As Integer
        Dim pos3 As Integer
        Dim posg As Integer

        r = u
        pos1 = InStr(u, "#")
        posh = 1
        If pos1 = 0 Then
            using2I = r
            Exit Function
        End If

        ' 1) seqeunce of "#" directely after pos1 = "...##.."
        For i = (pos1 + 1) To Len(u)
            pos2 = InStr(i, u, "#")
            If pos2 <> i Then Exit For
            posh = posh + 1
        Next i
        i = Len(LTrim(Str(p1)))
        If i > posh Then
            d = i - posh
            If pos2 > 0 Then pos2 = pos2 + d
            srcstr = r
            r = Mid(srcstr, 1, pos1 - 1) & Space(d) & Mid(srcstr, pos1)
            posh = i
        End If
        Mid(r, pos1, posh) = Format(p1, StringS("@", posh))

        ' 2) sequence of "#" after "#"*? = "0.3.18.###"
        posg = pos2   ' pos/3 +- <d>
        posh2 = 1
        If posg < pos1 + posh Then GoTo exitfct
        pos3 = posg + 1
        For i = pos3 To Len(r)
            pos2 = InStr(i, r, "#")
            If pos2 <> i Then Exit For
            posh2 = posh2 + 1
        Next i
        i = Len(LTrim(Str(p2)))
        If i > posh2 Then
            d = i - posh2
            srcstr = r
            r = Mid(srcstr, 1, posg - 1) & Space(d) & Mid(srcstr, posg)
            posh2 = i
        End If
        Mid(r, posg, posh2) = Format(p2, StringS("@", posh2))

exitfct:
        using2I = r
    End Function
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        ' source: using2S(<format>, <cp1>, <cp2>)
        ' format: "...##...>...######...<..."
        '               ^         ^
        '       p1-Pos: ----|      |
        '       p2-Pos: -----------|
        '
        Dim r As String
        Dim pos1 As Integer
        Dim posh As Integer
        Dim posh2 As Integer
        Dim i As Integer
        Dim d As Integer
        Dim srcstr As String
        Dim pos2 As Integer
        Dim pos3 As Integer
        Dim posg As Integer

        r = u
        pos1 = InStr(u, "#")
        posh = 1
        If pos1 = 0 Then
            using2S = r
            Exit Function
        End If

        ' 1) seqeunce of "#" directely after pos1 = "...##.."
        For i = (pos1 + 1) To Len(u)
            pos2 = InStr(i, u, "#")
            If pos2 <> i Then Exit For
            posh = posh + 1
        Next i
        i = Len(p1)
        If i > posh Then
            d = i - posh
            If pos2 > 0 Then pos2 = pos2 + d
            srcstr = r
            r = Mid(srcstr, 1, pos1 - 1) & Space(d) & Mid(srcstr, pos1)
            posh = i
        End If
        Mid(r, pos1, posh) = p1

        ' 2) sequence of "#" after "#"*? = "0.3.18.###"
        posg = pos2   ' pos/3 +- <d>
        posh2 = 1
        If posg < pos1 + posh Then GoTo exitfct
        pos3 = posg + 1
        For i = pos3 To Len(r)
            pos2 = InStr(i, r, "#")
            If pos2 <> i Then Exit For
            posh2 = posh2 + 1
        Next i
        i = Len(p2)
        If i > posh2 Then
            d = i - posh2
            srcstr = r
            r = Mid(srcstr, 1, posg - 1) & Space(d) & Mid(srcstr, posg)
            posh2 = i
        End If
        Mid(r, posg, posh2) = p2

exitfct:
        using2S = r
    End Function

    Public Sub WriteLogFile(ByVal f As String, ByVal s As String)
        If f = "" Then Exit Sub
        SyncLock LogFileLock
            WriteLogFileX(f, s)
        End SyncLock
    End Sub
    Public Sub WriteLogFileX(ByVal f As String, ByVal s As String)
        Dim fn As Integer
        Dim errn As Integer
        Dim errt As String
        Dim m As String

        On Error GoTo ERR1

        fn = FreeFile()
        FileOpen(fn, f, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        Print(fn, Now.ToString & ": ")
        PrintLine(fn, s)
        FileClose(fn)
        fn = 0

Resume_Ende:
        If fn > 0 Then
            On Error Resume Next
            FileClose(fn)
            On Error GoTo 0
        End If
        Exit Sub

ERR1:
        errn = Err.Number
        errt = Err.Description

        m = using2S("WriteLogFile (#) - #", f, s) & vbCrLf
        m = m & using2S("Error: # - #", CStr(errn), errt)
        Resume Resume_Ende
    End Sub

#End Region

End Module
