' Decides whether access is allowed right now for a numbered time zone: the zone's weekly time
' windows are read from the database, turned into a per-minute bitmap, and the bit for the current
' minute is tested. CheckAccessOkX drives the process. It first settles the shared day index
' Wochentag, using day 7 when a holiday calendar is set and today falls in a holiday period or on
' a public holiday. It then reloads the zone's row through Get_ELS_Zeitzone, which rebuilds that
' zone's part of ZZoneMinuten via Fill_ZZoneMinuten, and finally asks IsZZoneActive for the
' current minute's bit. Filling and testing share one minute-to-bit mapping, so they must be
' changed together.
Imports System.Data.Odbc
Imports skwsock5.Ws_Sock
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module ACCESS_OK
    ''' <summary>
    ''' Single-bit masks; minute 0 of each byte goes to BIT_7, so minutes are packed most
    ''' significant bit first.
    ''' </summary>
    Private Const BIT_0 As Byte = 1
    Private Const BIT_1 As Byte = 2
    Private Const BIT_2 As Byte = 4
    Private Const BIT_3 As Byte = 8
    Private Const BIT_4 As Byte = 16
    Private Const BIT_5 As Byte = 32
    Private Const BIT_6 As Byte = 64
    Private Const BIT_7 As Byte = 128
    ''' <summary>
    ''' Minute bitmap indexed (zone, day, byte): zones 0 to 31, days 1 to 7 with Monday as 1, and
    ''' bytes 1 to 180 holding 8 minutes each for the 1440 minutes of a day. Index 0 of the day and
    ''' byte dimensions is never written, and a zone number above 31 throws an
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private ZZoneMinuten(31, 7, 180) As Byte
    Private s480 As New VB6.FixedLengthString(480)

    ''' <summary>
    ''' Returns True when the read finds exactly one Feiertage row whose Datum equals the string
    ''' DateToDB returns. A failed read sets DbError and returns False; DbError is never set back to
    ''' False here, so the caller has to clear it beforehand.
    ''' </summary>
    Private Function IsFeiertagActive(ByVal OdbcCon As clsOdbc, ByRef DbError As Boolean, ByRef DebugMsg As String) As Boolean
        Dim Tabelle As String = "quadalin.Feiertage"
        Dim felder As String
        Dim where As String
        Dim order As String
        Dim cols As Integer = 1
        Dim rows As Integer = 1
        Dim data(rows, cols) As String
        Dim LastDatum As String = DateToDB()
        felder = "Datum"
        ' using1S widens the one-character placeholder to the full length of the date string, so
        ' the quotes end up around the whole value.
        where = using1S("where Datum='#'", LastDatum)
        order = ""
        Dim Readrows As Integer
        Dim ReadFully As Boolean
        If OdbcCon.ODBC_ReadXRowsXFields(Tabelle, _
                              felder, _
                              where, order, _
                              cols, rows, data, 100, _
                              Readrows, _
                              ReadFully, _
                              DebugMsg, 0, 0) = False Then
            DbError = True
            data = Nothing
            Return False
        End If
        data = Nothing
        If Readrows = 1 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Same pattern as IsFeiertagActive, but it matches a Ferientage row whose range DatumVon to
    ''' DatumBis contains the date string, with both bounds inclusive.
    ''' </summary>
    Private Function IsFerienActive(ByVal OdbcCon As clsOdbc, ByRef DbError As Boolean, ByRef DebugMsg As String) As Boolean
        Dim Tabelle As String = "quadalin.Ferientage"
        Dim felder As String
        Dim where As String
        Dim order As String
        Dim cols As Integer = 2
        Dim rows As Integer = 1
        Dim data(rows, cols) As String
        felder = "DatumVon,DatumBis"
        Dim LastDatumX As String
        LastDatumX = DateToDB()
        ' using2S fills both placeholders with the same value; after the first one is widened, the
        ' position of the second is shifted by the same amount before it is filled.
        where = using2S("where (DatumVon <= '#') and (DatumBis >= '#')", LastDatumX, LastDatumX)
        order = ""
        Dim Readrows As Integer
        Dim ReadFully As Boolean
        If OdbcCon.ODBC_ReadXRowsXFields(Tabelle, _
                              felder, _
                              where, order, _
                              cols, rows, data, 100, _
                              Readrows, _
                              ReadFully, _
                              DebugMsg, 0, 0) = False Then
            DbError = True
            data = Nothing
            Return False
        End If
        data = Nothing
        If Readrows = 1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds one zone's bitmap from ZeitenString, read as 21 consecutive 8-character windows,
    ''' three per day for days 1 to 7. Each window is an HHMM start followed by an HHMM end, and
    ''' both end minutes are included. All-zero windows are skipped, and windows of the same day are
    ''' ORed together. Example: 08001230 covers minutes 480 to 750, so minute 480 is BIT_7 of byte
    ''' 61 and minute 750 is BIT_1 of byte 94. A window whose end is before its start sets no bit.
    ''' </summary>
    Public Sub Fill_ZZoneMinuten(ByVal zzone As Integer, ByVal ZeitenString As String, ByVal ZeitenString2 As String)
        Dim x0, x, n1, iby, von, bis As Integer
        Dim ZeitString As String
        ' Clears the zone first, so windows removed from the database stop granting access after a
        ' reload.
        For n1 = 1 To 7
            For iby = 1 To 180
                ZZoneMinuten(zzone, n1, iby) = 0
            Next iby
        Next n1
        ' x0 walks through ZeitenString 8 characters at a time and also advances for skipped
        ' windows, so window k of day d always starts at ((d-1)*3 + k - 1)*8 + 1.
        x0 = 1
        For n1 = 1 To 7
            For x = 1 To 3
                ZeitString = Mid$(ZeitenString, x0, 8)
                If ZeitString <> StringS("0", 8) Then
                    Dim sh2 As Integer = valI(Mid$(ZeitString, 1, 2))
                    Dim sm2 As Integer = valI(Mid$(ZeitString, 3, 2))
                    Dim sh As Integer = valI(Mid$(ZeitString, 5, 2))
                    Dim sm As Integer = valI(Mid$(ZeitString, 7, 2))
                    von = sh2 * 60 + sm2
                    bis = sh * 60 + sm
                    ' A "to" time of 24:00 (1440) ends at minute 1439, the last bit of byte 180.
                    For iby = von To Math.Min(bis, 1439)
                        ' The byte index is minute\8 + 1, and the bit within the byte is minute
                        ' Mod 8 counted from the high bit; IsZZoneActive decodes with the same
                        ' rule.
                        Dim ibyM As Integer = CInt(iby \ 8) + 1
                        Select Case iby Mod 8
                            Case 0 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_7
                            Case 1 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_6
                            Case 2 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_5
                            Case 3 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_4
                            Case 4 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_3
                            Case 5 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_2
                            Case 6 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_1
                            Case 7 : ZZoneMinuten(zzone, n1, ibyM) = ZZoneMinuten(zzone, n1, ibyM) Or BIT_0
                        End Select
                    Next iby
                End If
                x0 = x0 + 8
            Next x
        Next n1
    End Sub
    ''' <summary>
    ''' Loads the zone's row and, when exactly one row matches, rebuilds its bitmap. It returns
    ''' False only when the read fails, so a missing row still yields True and leaves whatever bits
    ''' the zone held before (all zero if never loaded). DbError is not touched here.
    ''' </summary>
    Private Function Get_ELS_Zeitzone(ByVal zzone As Integer, ByVal OdbcCon As clsOdbc, ByRef DebugMsg As String) As Boolean
        Dim data(,) As String
        Dim tabelle As String = "quadalin.Zeitzonen"
        Dim felder As String = "ZeitzonenNr,ZeitenString,ZeitenString2"
        Dim where As String = "where ZeitzonenNr=" & CStr(zzone)
        Dim order As String = ""
        Dim cols As Integer = 1
        ' rows (3) is passed in the slot the other readers fill with the field count, matching the
        ' three fields in felder. data is then read as data(row, field), so data(1, 2) and data(1,
        ' 3) are the two time strings.
        Dim rows As Integer = 3
        ReDim data(cols, rows)
        Dim ReadRows As Integer
        Dim ReadFully As Boolean
        If OdbcCon.ODBC_ReadXRowsXFields(tabelle, felder, where, order, rows, cols, data, 100, ReadRows, ReadFully, DebugMsg, 0, 0) = False Then Return False
        If ReadRows = 1 Then
            Fill_ZZoneMinuten(zzone, data(1, 2), data(1, 3))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads back the bit Fill_ZZoneMinuten set for minute Minuten of day xTag; a Minuten above
    ''' 1439 or an xTag above 7 is out of the array's range. Example: 845 (14:05) is byte 106, bit
    ''' 845 Mod 8 = 5, mask BIT_2.
    ''' </summary>
    Private Function IsZZoneActive(ByVal zzone As Integer, ByVal xTag As Integer, ByVal Minuten As Integer) As Boolean
        Dim Minuteb As Boolean
        Dim byAdr As Integer
        byAdr = CInt(Minuten \ 8) + 1
        Dim byBit As Integer = Minuten Mod 8
        Select Case byBit
            Case 0 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_7) = BIT_7)
            Case 1 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_6) = BIT_6)
            Case 2 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_5) = BIT_5)
            Case 3 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_4) = BIT_4)
            Case 4 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_3) = BIT_3)
            Case 5 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_2) = BIT_2)
            Case 6 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_1) = BIT_1)
            Case 7 : Minuteb = ((ZZoneMinuten(zzone, xTag, byAdr) And BIT_0) = BIT_0)
        End Select
        Return Minuteb
    End Function
    ''' <summary>
    ''' Returns True only when the zone's bit for the current minute of day Wochentag is set. Any
    ''' failed read returns False, but DbError is set only by the calendar lookups.
    ''' </summary>
    Public Function CheckAccessOkX(ByVal zzone As Integer, _
                                   ByVal OdbcCon As clsOdbc, _
                                   ByRef DbError As Boolean, _
                                   ByRef DebugMsg As String) As Boolean
        Dim h, m As Integer
        Dim xMinuten As Integer
        ' Wochentag is worked out only when it is 0, so a nonzero value stays in use for later
        ' calls. Weekday with FirstDayOfWeek.Monday gives Monday as 1 through Sunday as 7,
        ' matching the day dimension of the bitmap.
        If Wochentag = 0 Then
            'ggf. Feiertagskalender aktivieren
            If FTagKalenderNr = 0 Then
                Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
            Else
                'Ist Ferienzeit
                Dim isActive As Boolean = IsFerienActive(OdbcCon, DbError, DebugMsg)
                If DbError = True Then Return False
                If isActive = True Then
                    Wochentag = 7
                Else
                    'Ist Feiertag
                    isActive = IsFeiertagActive(OdbcCon, DbError, DebugMsg)
                    If DbError = True Then Return False
                    If isActive = True Then
                        Wochentag = 7
                    Else
                        Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
                    End If
                End If
            End If
        End If
        ' TimeString gives the 24-hour time as HH:mm:ss, so characters 1-2 are the hours and 4-5
        ' the minutes; for example, 14:05:30 becomes 845.
        Dim xt As String = TimeString()
        h = valI(Mid(xt, 1, 2))
        m = valI(Mid(xt, 4, 2))
        xMinuten = (h * 60) + m
        ' The zone row is read from the database on every call, so changes to its windows take
        ' effect on the next check.
        If Get_ELS_Zeitzone(zzone, OdbcCon, DebugMsg) = False Then Return False
        If IsZZoneActive(zzone, Wochentag, xMinuten) = False Then
            Return False
        End If
        Return True
    End Function
End Module
