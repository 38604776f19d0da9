Imports Microsoft.VisualBasic.Compatibility

Module FUNCTIONS1

    Function SSRunning() As Boolean
        On Error Resume Next
        Dim R1 As Integer
        Dim tmp As Integer
        R1 = SystemParametersInfoSS(SPI_SCREENSAVERRUNNING, 0&, tmp, 0&)
        SSRunning = (tmp <> 0)
    End Function

    Private ScrMousePtr As Integer

    Property ScreenMousePointer() As Integer
        Get
            ScreenMousePointer = ScrMousePtr
        End Get
        Set(ByVal Value As Integer)

            ScrMousePtr = Value
            Select Case ScrMousePtr
                Case 0 'ausschalten
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

                Case 11 'an = Sanduhr
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                Case 13 'vbAppStarting)
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.AppStarting

                Case Else

                    Err.Raise(5)
            End Select

        End Set
    End Property

    Function TagDatumZeit(Optional ByVal DoFullTime As Boolean = False) As String

        Static tagen(7) As String
        Static lg_pg As Integer

        If lg_pg <> xLG_PG Then
            lg_pg = xLG_PG

            tagen(0) = ""
            tagen(1) = lg(51)
            tagen(2) = lg(45)
            tagen(3) = lg(46)
            tagen(4) = lg(47)
            tagen(5) = lg(48)
            tagen(6) = lg(49)
            tagen(7) = lg(50)
        End If

        Dim T1 As String
        Dim a As Integer


        a = Weekday(Now, vbSunday)

        If (DoFullTime = True) Then
            T1 = tagen(a) & " " & VB6.Format(Now, "dd.MM.yyyy HH:mm:ss")
        Else
            T1 = tagen(a) & " " & VB6.Format(Now, "dd.MM.yyyy HH:mm")
        End If


        TagDatumZeit = T1
    End Function
    '*************************************************************************

    Function cmd1(ByVal cmd2 As String) As String
        Dim c As String
        If Len(cmd2) = 1 Then
            cmd1 = cmd2
            Exit Function
        End If
        c = Mid(cmd2, 1, 1)
        If Mid(cmd2, 2, 1) = "8" Then c = Chr(Asc(c) Or 128)
        cmd1 = c
    End Function

    Sub BeepZ()

        If DO_DEBUGMODE Then
            Beep()
        End If
    End Sub

    Public Function AddByCrLf(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByCrLf = s2
            Exit Function
        End If
        AddByCrLf = s1 & vbCrLf & s2
    End Function

    Public Function AddByCrLfTS(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByCrLfTS = TimeString & ": " & s2
            Exit Function
        End If
        AddByCrLfTS = s1 & vbCrLf & TimeString & ": " & s2
    End Function

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then MinI = a Else MinI = b
    End Function

    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then MaxI = a Else MaxI = b
    End Function

    Public Function valI(ByVal v As String) As Integer
        On Error GoTo Schief
        valI = CInt(v)
        Exit Function
Schief:
        If v = "" Then Resume Next
        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valI(#)", v), vbExclamation + vbOKOnly, "DEBUG")
        Resume Next
    End Function

    Public Function valD(ByVal v As String) As Double
        On Error GoTo Schief
        valD = CDbl(v)
        Exit Function
Schief:
        If v = "" Or v = "&H" Then Resume Next
        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valD(#)", v), vbExclamation + vbOKOnly, "DEBUG")
        Resume Next
    End Function


    Public Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo Schief
        valHexStrB = CByte("&H" & v)
        Exit Function
Schief:
        Resume Next
    End Function

    Public Function valHexStrI(ByVal v As String) As Integer
        On Error GoTo Schief
        Dim v1 As String
        Dim V2 As Long
        v1 = "&H" & v
        V2 = CLng(v1)
        If V2 > 2147483647 Then V2 = Val(v1)
Weiter:
        On Error Resume Next
        valHexStrI = CInt(V2)
        Exit Function
Schief:
        If v = "" Or v = "&H" Then Resume Next
        If DO_DEBUGMODE Then MsgBox1(using1S("Overflow in function valHexStrI(#)", v), vbExclamation + vbOKOnly, "DEBUG")
        Resume Next

    End Function

    Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        str0 = Right(StringS("0", stellen) & x, stellen)
    End Function

    Public Function AsciiStr(ByVal s1 As String) As String
        Dim B As Integer
        Dim i As Integer
        Dim s2 As String

        B = Len(s1)
        If B = 0 Then
            AsciiStr = ""
            Exit Function
        End If
        s2 = s1
        For i = 1 To B
            If Asc(Mid(s1, i, 1)) < 32 Then Mid(s2, i, 1) = "."
        Next i
        AsciiStr = s2
    End Function

    Function StrEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    Function StrUnEqual(ByVal s1 As String, ByVal s2 As String) As Boolean
        StrUnEqual = (LCase(Trim(s1)) <> LCase(Trim(s2)))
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

    Public Function Get_TickCount() As Integer

        Get_TickCount = My.Computer.Clock.TickCount
        'JETZT noch // Flag setzen, da ansonsten bei Maschinen, die länger als 25 Tage
        ' laufen negativ werden können
        Get_TickCount = Get_TickCount And &H3FFFFFFF

    End Function

    Public Sub pause(ByVal msec As Integer)
        Dim pStart As Integer = Get_TickCount(), t As Integer = pStart
        PauseTimer(msec, 1)
        Do While t >= pStart And t - pStart < msec
            DoEvents()
            t = Get_TickCount()
        Loop

    End Sub

    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        'mode 1 = Initialisiert
        'mode 2 = prüfen
        Static msec0 As Integer
        Static StartTime As Integer
        Dim T1 As Integer

        Select Case mode
            Case 1
                StartTime = Get_TickCount()
                msec0 = msec
                Exit Function
            Case 2
                T1 = Get_TickCount()
                If StartTime > T1 Or (T1 - StartTime) >= msec0 Then
                    msec0 = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    Public Sub DoEvents()
        Threading.Thread.Sleep(1)
        Application.DoEvents()
        Threading.Thread.Sleep(0)
    End Sub


    Public Sub AddBS(ByRef f As String)
        ' Backslash anhängen, wenn nicht schon da
        If f = "" Then Exit Sub
        If Right(f, 1) <> "\" Then f = f & "\"
    End Sub

    Public Function Add_BS(ByVal f As String) As String
        ' Backslash anhängen, wenn nicht schon da
        If f = "" Then
            Add_BS = ""
            Exit Function
        End If

        If Right(f, 1) = "\" Then
            Add_BS = f
        Else
            Add_BS = f & "\"
        End If
    End Function

    Public Function AddHk(ByVal s As String) As String
        If s = "" Then
            AddHk = "''"
            Exit Function
        End If

        Dim s1 As String
        If Left(s, 1) <> "'" Then
            s1 = "'" & s
        Else
            s1 = s
        End If
        If Right(s, 1) <> "'" Then
            s1 = s1 & "'"
        End If
        AddHk = s1
    End Function

    Public Function AddChr34(ByVal s As String) As String
        If s = "" Then
            AddChr34 = """"""
            Exit Function
        End If

        Dim s1 As String
        If Left(s, 1) <> Chr(34) Then
            s1 = Chr(34) & s
        Else
            s1 = s
        End If
        If Right(s, 1) <> Chr(34) Then
            s1 = s1 & Chr(34)
        End If
        AddChr34 = s1
    End Function


    Public Function NameVorname(ByVal na As String, ByVal vn As String) As String

        If Trim(vn) <> "" Then
            NameVorname = na & ", " & vn
        Else
            NameVorname = na
        End If
    End Function

    Public Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim KartenText As String
        If KartenNr = "" Then
            KartenText = "[" & lg(71) & ": " & StammNr & "]"
        Else
            KartenText = "[" & karte & ": " & KartenNr & "]"
        End If

        If StammDesc = "" Then
            KartenName = KartenText
        Else
            KartenName = StammDesc & " " & KartenText
        End If

    End Function

    Function Extract_DeviceSNr(idx As Integer, ByVal Buffer() As Byte) As Integer
        Dim tmp8 As String
        Dim tmp2 As String
        Dim i As Integer
        tmp8 = ""
        For i = idx To idx + 3
            tmp2 = hex0(Buffer(i), 2)
            tmp8 = tmp8 & tmp2
        Next
        Extract_DeviceSNr = valHexStrI(tmp8)
    End Function

    Public Function Hex2StringToString(h2 As String) As String
        Dim b As Byte
        Dim i As Integer
        Dim h2b As String
        Dim s5 As String
        s5 = ""
        Dim ln As Integer
        ln = Len(h2)
        If ln = 0 Then
            Return ""
        End If
        If ln Mod 2 = 1 Then Return h2

        For i = 1 To ln Step 2
            h2b = Mid(h2, i, 2)
            b = valHexStrB(h2b)
            s5 = s5 & Chr(b)
        Next

        Return s5
    End Function

    Public Function StringToHex2x(s As String, Optional InsertDots As Boolean = False) As String
        Dim b As Integer
        Dim i As Integer
        Dim hx As String
        Dim x As String
        x = ""
        For i = 1 To Len(s)
            b = Asc(Mid(s, i, 1))
            hx = hex0(b, 2)
            If InsertDots = True Then
                If i > 1 Then
                    x = x & "."
                End If
            End If
            x = x & hx
        Next
        Return x
    End Function

    Public Function StringMaxChars(s As String, MaxChars As Integer) As String
        Dim ls As Integer
        Dim s2 As String
        ls = Len(s)
        If ls = 0 Then
            Return ""
        End If

        If MaxChars < 3 Then
            Return ".."
        End If
        If ls > MaxChars Then
            s2 = Mid(s, 1, MaxChars - 2)
            s2 = s2 & ".."
        Else
            s2 = s
        End If
        Return s2

    End Function

    Public Function ShortDateTimeDbToDouble(d16 As String) As Double
        If Len(d16) < 16 Then Return 0
        Dim j As Integer
        j = valI(Mid(d16, 1, 2))
        Dim dt As String
        Dim tm As String
        If j < 20 Then
            dt = "010100"
            tm = "0000"
        Else
            dt = Mid(d16, 9, 2) & Mid(d16, 6, 2) & Mid(d16, 3, 2)
            tm = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        End If

        Return valD(dt & tm)
    End Function

    Public Sub SortIntegerArray(xcol As Integer, xrows As Integer, ByRef xarray(,) As Integer, ByRef IndexArray() As Integer, Optional IncludeIndex0 As Boolean = False)
        Dim StartRow As Integer
        Dim RowIdx As Integer
        Dim IDX0() As Integer
        ReDim IDX0(xrows)
        If IncludeIndex0 = False Then
            StartRow = 1
        Else
            StartRow = 0
        End If
        For RowIdx = StartRow To xrows
            IDX0(RowIdx) = xarray(RowIdx, xcol)
            IndexArray(RowIdx) = RowIdx
        Next
        Array.Sort(Of Integer, Integer)(IDX0, IndexArray, StartRow, xrows + 1 - StartRow)
        Erase IDX0
    End Sub


End Module
