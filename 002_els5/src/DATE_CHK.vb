Option Compare Text
Imports Microsoft.VisualBasic.Compatibility.VB6
Module DATE_CHK
    ''' <summary>
    ''' Packs into 32 bits. Byte 0: day in 5 bits, month high 3 bits. Byte 1: month low bit,
    ''' year-2000 in 6 bits, hour high bit. Byte 2: hour low 4 bits, minute high 4 bits. Byte 3:
    ''' minute low 2 bits, second in 6 bits. Example: 2010-12-31 10:01:02 gives the hex text
    ''' "FE14A042".
    ''' </summary>
    Public Function DateTimeToInteger(ByVal dt As DateTime) As Integer
        ' (Komprimieren)
        Dim b(3) As Byte, Wert As Integer

        Wert = (dt.Day * 8) Or (dt.Month \ 2)
        b(0) = Wert And &HFF
        ' Subtraction binds tighter than And, so (Year - 2000) And &H3F keeps 6 bits. Only years
        ' 2000 to 2063 survive the round trip.
        Wert = ((dt.Month And 1) * &H80) Or ((dt.Year - 2000 And &H3F) * 2) Or (dt.Hour \ 16)
        b(1) = Wert And &HFF
        Wert = ((dt.Hour And 15) * 16) Or (dt.Minute \ 4)
        b(2) = Wert And &HFF
        Wert = ((dt.Minute And 3) * &H40) Or (dt.Second)
        b(3) = Wert And &HFF
        Wert = valHexStrI(hex0(b(0), 2) & hex0(b(1), 2) & hex0(b(2), 2) & hex0(b(3), 2))
        Return Wert
    End Function
    ''' <summary>
    ''' Reverses the layout of DateTimeToInteger. A combination that is no real date, such as day 0,
    ''' returns the current time instead of throwing.
    ''' </summary>
    Public Function IntegerToDateTime(ByVal i As Integer) As DateTime
        Dim b(3) As Byte
        Dim hs As String = hex0(i, 8)
        b(0) = valHexStrB(Mid(hs, 1, 2))
        b(1) = valHexStrB(Mid(hs, 3, 2))
        b(2) = valHexStrB(Mid(hs, 5, 2))
        b(3) = valHexStrB(Mid(hs, 7, 2))

        Dim Tag As Integer = (b(0) And &HF8) \ 8
        Dim Monat As Integer = ((b(0) And 7) * 2) + ((b(1) And &H80) \ &H80)
        Dim Jahr As Integer = ((b(1) And &H7E) \ 2) + 2000
        Dim Stunde As Integer = ((b(1) And 1) * 16) + ((b(2) And &HF0) \ 16)
        Dim Minute As Integer = ((b(2) And &HF) * 4) + ((((b(3) And &HC0) \ 64)))
        Dim Sekunde As Integer = b(3) And &H3F
        Try
            Return New DateTime(Jahr, Monat, Tag, Stunde, Minute, Sekunde)
        Catch ex As Exception
            Return DateTime.Now
        End Try
    End Function
    Public Function DateTimeDBIsFutureDate(ByVal dtDB As String) As Boolean
        ' Builds yyyyMMddHHmm as a number to match DateTimeDbToDouble. str0 pads the time so 9:05
        ' becomes "0905", e.g. 201012310905. Returns False when the DB value is not later.
        Dim dtlDate As Double = Val(DateToInteger() & str0(TimeToInteger(), 4))
        If DateTimeDbToDouble(dtDB) > dtlDate Then Return True
    End Function
    Public Function DateIsToday(ByVal dt As DateTime) As Boolean
        Dim dtx As DateTime = System.DateTime.Now
        If dt.Year = dtx.Year AndAlso _
            dt.Month = dtx.Month AndAlso _
            dt.Day = dtx.Day Then
            Return True
        End If
    End Function
    Public Function DateToDateTimeDB(ByVal dt As DateTime) As String
        Dim iJahr As Integer = dt.Year
        Dim iMonat As Integer = dt.Month
        Dim iTag As Integer = dt.Day
        Dim iStunde As Integer = dt.Hour
        Dim iMinute As Integer = dt.Minute
        Dim iSekunde As Integer = dt.Second
        'Datum formatieren
        Return iJahr & "-" & str0(iMonat, 2) & "-" & str0(iTag, 2) & " " & str0(iStunde, 2) & ":" & str0(iMinute, 2) & ":" & str0(iSekunde, 2)
    End Function


    Public Function DateToInteger() As Integer '20101231
        Dim DatumDt As New FixedLengthString(10)

        ' DateString is in MM-dd-yyyy order, hence the positions 7, 1 and 4.
        DatumDt.Value = DateString

        DateToInteger = valI(Mid(DatumDt.Value, 7, 4) & Mid(DatumDt.Value, 1, 2) & Mid(DatumDt.Value, 4, 2))
    End Function
    Public Function DateToDB() As String 'Datum von vb6 in mySql-Format  "2010-12-31"
        Dim s As String = DateString
        Return Mid(s, 7, 4) & "-" & Mid(s, 1, 2) & "-" & Mid(s, 4, 2)
    End Function
    Public Function DateTimeToDB() As String 'Datum von vb6 in mySql-Format  "2010-12-31 10:01:02"
        Dim s1 As String = DateString
        Dim s2 As String = TimeString
        ' TimeString already comes as HH:mm:ss.
        Return Mid(s1, 7, 4) & "-" & Mid(s1, 1, 2) & "-" & Mid(s1, 4, 2) & " " & s2
    End Function
    Public Function Date10ToInteger(ByVal d10 As String) As Integer
        If Len(d10) <> 10 Then

            DebugInfo(using1S("Falsches Datum: '#' in Date10ToInteger", d10))
            ' Nothing as Integer is 0, so a wrong length yields 0.
            Return Nothing
        End If
        Return valI(Mid(d10, 7, 4) & Mid(d10, 4, 2) & Mid(d10, 1, 2))
    End Function
    Public Function DateDbToInteger(ByVal d10r As String) As Integer
        Dim d10 As String
        ' The count of 2 removes only the first two hyphens, so "2010-12-31" becomes "20101231".
        d10 = Replace(d10r, "-", "", 1, 2) '"2010-12-31"
        If Len(d10) <> 8 Then
            BeepX()
            Return Nothing
        End If
        If Not IsNumeric(d10) Then
            BeepX()
            Return Nothing
        End If

        Return valI(d10)
    End Function
    ''' <summary>
    ''' Only eight-digit values are turned into dd.MM.yyyy, e.g. 20101231 -&gt; "31.12.2010".
    ''' Anything else comes back as plain digits.
    ''' </summary>
    Public Function DateIntegerToGr(ByVal dl As Integer) As String
        Dim d10 As String
        d10 = CStr(dl)
        If Len(d10) = 8 Then
            Return Mid(d10, 7, 2) & _
                "." & Mid(d10, 5, 2) & _
                "." & Mid(d10, 1, 4)
        End If
        Return d10
    End Function
    ''' <summary>
    ''' "31.12.2010 10:20" -&gt; 201012311020. Input shorter than 16 characters yields 0.
    ''' </summary>
    Public Function Date16ToDouble(ByVal d16 As String) As Double
        If Len(d16) < 16 Then Return Nothing
        Dim ds As String = Mid(d16, 7, 4) & Mid(d16, 4, 2) & Mid(d16, 1, 2)
        Dim ts As String = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        Return valD(ds & ts)
    End Function
    Public Function DateTimeDbToDouble(ByVal d16 As String) As Double
        If Len(d16) < 16 Then Return Nothing

        Dim ds As String = Mid(d16, 1, 4) & Mid(d16, 6, 2) & Mid(d16, 9, 2) '"2010-12-31 10:20"
        Dim ts As String = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        Return valD(ds & ts)
    End Function
    ''' <summary>
    ''' Reads "yyyy-MM-dd HH:mm" into ddMMyyHHmm, e.g. "2010-12-31 10:20" -&gt; 3112101020.
    ''' </summary>
    Public Function ShortDateTimeDbToDouble(ByVal d16 As String) As Double
        If Len(d16) < 16 Then Return Nothing
        Dim ds As String
        Dim ts As String
        ' A year whose first two digits are below 20 maps to the fixed value 01.01.00 00:00.
        If (valI(Mid(d16, 1, 2))) < 20 Then
            ds = "010100" '2000
            ts = "0000"
        Else
            ds = Mid(d16, 9, 2) & Mid(d16, 6, 2) & Mid(d16, 3, 2) '"01-02-56 10:20"
            ts = Mid(d16, 12, 2) & Mid(d16, 15, 2)
        End If
        Return valD(ds & ts)
    End Function
    Public Function ShortDateTimeDblToDb(ByVal xDbl As Double) As String
        ' A Double drops the leading zero of days below 10, so padding to ten digits restores it:
        ' 907232010 -> "0907232010" -> "2010-07-09 23:20:00".
        Dim s As String = Right(StringS("0", 9) & xDbl, 10) '"0907232010"
        Return "20" & Mid(s, 5, 2) & "-" & Mid(s, 3, 2) & "-" & Mid(s, 1, 2) _
                 & " " & Mid(s, 7, 2) & ":" & Mid(s, 9, 2) & ":00"

    End Function
    Public Function Date10ToDb(ByVal d10 As String) As String
        If Len(d10) <> 10 Then Return d10
        Return Mid(d10, 7, 4) & "-" & Mid(d10, 4, 2) & "-" & Mid(d10, 1, 2)
    End Function

    ''' <summary>
    ''' Accepts d.m.yy up to dd.mm.yyyy. A two-digit year gets 2000 added, and years above 2099 are
    ''' rejected. On success datum10 is dd.MM.yyyy. On failure datum10 is the input and the result
    ''' is False.
    ''' </summary>
    Public Function DateCheck(ByVal datum1 As String, ByRef datum10 As String) As Boolean
        '21.5.2010 -> 21.05.2010
        'Wenn Datum1 zu akzeptieren:
        Dim i, j, k, p, v, q As Integer
        Dim lip, lmo, lja As Integer
        Dim mo, ta, ja As String
        ' Days that exist in the month are set to -1. Index 0 and unset days stay 0 and mark an
        ' impossible day.
        Dim tage(31) As Integer

        i = InStr(1, datum1, ".")
        If i > 0 Then
            ta = Mid(datum1, 1, i - 1)
            p = Len(ta)
            If p <> 0 And p <= 2 Then
                lip = valI(ta)

                k = i + 1
                i = InStr(k, datum1, ".")
                If i > 0 Then
                    mo = Mid(datum1, k, i - k)
                    j = Len(mo)
                    If j <> 0 And j <= 2 Then
                        lmo = valI(mo)

                        k = i + 1
                        ja = Mid(datum1, k)
                        v = Len(ja)
                        If v <> 0 And v <= 4 Then
                            lja = valI(ja)

                            If v = 2 Then
                                lja = lja + 2000
                            ElseIf v <> 4 Then
                                GoTo ungueltig
                            End If
                            If lja > 2099 Then GoTo ungueltig 'Maximum 2099

                            q = lja
                            'Array erstellen mit Anzahl Tage im Monat
                            Dim bSjahr As Boolean = ((q Mod 4) = 0)
                            For i = 1 To 28
                                tage(i) = -1
                            Next
                            If lmo < 1 Or lmo > 12 Then GoTo ungueltig
                            Select Case lmo
                                Case 2
                                    If bSjahr Then
                                        tage(29) = -1
                                    End If
                                Case 4, 6, 9, 11
                                    For i = 29 To 30
                                        tage(i) = -1
                                    Next
                                Case 1, 3, 5, 7, 8, 10, 12
                                    For i = 29 To 31
                                        tage(i) = -1
                                    Next
                            End Select
                            'Prüfen, ob Tag im gewählten Monat möglich
                            i = 0
                            ' A day outside 0..31, e.g. 40, raises an index error. The error is
                            ' caught here and treated as invalid.
                            On Error Resume Next
                            i = tage(lip)
                            k = Err.Number
                            On Error GoTo 0
                            If i = 0 Or k <> 0 Then
                                GoTo ungueltig
                            End If
                            If p = 1 Then ta = "0" & ta
                            If j = 1 Then mo = "0" & mo
                            ja = Format(lja, "####")
                            datum10 = ta & "." & mo & "." & ja
                            Return True
                        End If
                    End If
                End If
            End If
        End If
ungueltig:
        datum10 = datum1
    End Function
    ''' <summary>
    ''' Accepts up to 5 characters. Without a colon the value is minutes only: "7" -&gt; "00:07".
    ''' With one colon the parts are padded: "9:5" -&gt; "09:05". Hours of 24 or more and minutes of
    ''' 60 or more return False and leave zeit5 unchanged.
    ''' </summary>
    Public Function TimeCheck(ByVal zeit1 As String, ByRef zeit5 As String) As Boolean
        Dim i, l, s, m As Integer
        Dim sta, smi As String
        l = Len(zeit1)
        If l <= 5 Then
            i = InStr(1, zeit1, ":")
            If i = 0 Then

                m = valI(zeit1)
                If m < 10 Then
                    zeit5 = using1I("00:0#", m)
                    TimeCheck = True
                ElseIf m < 60 Then
                    zeit5 = using1I("00:##", m)
                    TimeCheck = True
                End If
            ElseIf InStr(i + 1, zeit1, ":") <= 0 Then
                ' An empty hour or minute part, as in ":30", stays 0.
                If i > 1 Then
                    s = valI(Mid(zeit1, 1, i - 1))
                End If
                If i < l Then
                    m = valI(Mid(zeit1, i + 1, l - i))
                End If
                If s < 10 Then
                    sta = using1I("0#", s)
                ElseIf s >= 24 Then
                    GoTo ungueltig
                Else
                    sta = using1I("##", s)
                End If
                If m < 10 Then
                    smi = using1I("0#", m)
                ElseIf m >= 60 Then
                    GoTo ungueltig
                Else
                    smi = using1I("##", m)
                End If
                zeit5 = sta & ":" & smi
                Return True
            End If
        End If
ungueltig:
    End Function
    Public Function TimeToInteger6() As Integer
        Dim TimeDt As String = TimeString
        TimeToInteger6 = valI(Mid(TimeDt, 1, 2) & Mid(TimeDt, 4, 2) & Mid(TimeDt, 7, 2))
    End Function
    Public Function TimeToInteger() As Integer
        Dim ts As String = Mid(TimeString, 1, 5)
        Return valI(Mid(ts, 1, 2) & Mid(ts, 4, 2))
    End Function
    Public Function Time5ToInteger(ByVal zeit5 As String) As Integer
        'Uhrzeit umwandeln
        Dim l As Integer = valI(Mid(zeit5, 1, 2) & Mid(zeit5, 4, 2))
        ' "09:05" -> 905. Values above 2359 return 0.
        If l <= 2359 Then Return l
    End Function
    ''' <summary>
    ''' Full Gregorian rule: 1900 is no leap year, 2000 is.
    ''' </summary>
    Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean
        IsSchaltjahr = ((jahr Mod 4) = 0)
        If IsSchaltjahr AndAlso ((jahr Mod 100) = 0) Then
            IsSchaltjahr = ((jahr Mod 400) = 0)
        End If
    End Function
    Public Function DateTimeDBToDate(ByVal dtDB As String) As DateTime
        '"2010-12-31 23:55:01"
        Try
            ' Input shorter than "yyyy-MM-dd HH:mm:ss" returns the current time. So does any parse
            ' failure, after it is logged.
            If dtDB.Length < 19 Then Return System.DateTime.Now
            Dim y As Integer = valI(Mid(dtDB, 1, 4))
            Dim m As Integer = valI(Mid(dtDB, 6, 2))
            Dim d As Integer = valI(Mid(dtDB, 9, 2))
            Dim h As Integer = valI(Mid(dtDB, 12, 2))
            Dim mi As Integer = valI(Mid(dtDB, 15, 2))
            Dim s As Integer = valI(Mid(dtDB, 18, 2))
            Return New DateTime(y, m, d, h, mi, s)
        Catch ex As Exception
            Dim msg As String = ex.Message
            'Fehler weiterleiten
            If DO_DEBUGMODE Then
                MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
            Else
                WriteDebugFile(msg)
            End If
            Return System.DateTime.Now
        End Try
    End Function
End Module
