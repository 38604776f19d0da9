' Reads string and DWORD values from the Windows registry, fills '#' placeholders in text
' templates with numbers or strings, and decides whether access is allowed at the current time.
' CheckAccessOk picks a day index (1–7, with 7 also used for holidays and vacation days found in
' the database) and converts the clock time to minutes since midnight. It then tests one bit in
' the ZZoneMinuten table, which Fill_ZZoneMinuten must have filled for that zone beforehand. The
' two database lookups build their WHERE clauses with using1S and using2S.
Imports Microsoft.VisualBasic.Compatibility

Module REGISTRY1

    Private Const READ_CONTROL = &H20000
    Private Const KEY_QUERY_VALUE = &H1
    Private Const KEY_SET_VALUE = &H2
    Private Const KEY_CREATE_SUB_KEY = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS = &H8
    Private Const KEY_NOTIFY = &H10
    Private Const KEY_CREATE_LINK = &H20
    Private Const KEY_ALL_ACCESS = (KEY_QUERY_VALUE + KEY_SET_VALUE + KEY_CREATE_SUB_KEY + KEY_ENUMERATE_SUB_KEYS + KEY_NOTIFY + KEY_CREATE_LINK + READ_CONTROL)

    ''' <summary>
    ''' Predefined root handles a caller passes as KeyRoot to GetKeyValue.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT = &H80000000
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_USERS = &H80000003

    Private Const ERROR_SUCCESS = 0
    Private Const REG_SZ = 1                      ' Unicode nul terminated string
    Private Const REG_DWORD = 4                   ' 32-bit number

    ''' <summary>
    ''' The ANSI "A" entry points are used, so names and string data cross the API as single-byte
    ''' strings and handles are plain Integers.
    ''' </summary>
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer


    ''' <summary>
    ''' Returns True and the value in KeyVal when the key opens read-only and the named value can be
    ''' queried; otherwise returns False with KeyVal empty. REG_DWORD values come back as converted
    ''' text, and every other type comes back as its raw buffer contents.
    ''' </summary>
    Public Function GetKeyValue(ByVal KeyRoot As Integer, ByVal KeyName As String, ByVal SubKeyRef As String, ByRef KeyVal As String) As Boolean
        Dim i As Integer
        Dim rc As Integer
        Dim hKey As Integer
        Dim KeyValType As Integer
        Dim KeyValSize As Integer
        Dim tmpVal As String

        ' Cleared first so the caller never sees a value left over from an earlier call.
        KeyVal = ""
        rc = RegOpenKeyEx(KeyRoot, KeyName, 0, KEY_QUERY_VALUE, hKey) ' Open Reg Key
        If (rc = ERROR_SUCCESS) Then

            ' The fixed 1024-character buffer limits how much data one query can return.
            tmpVal = New String(Chr(0), 1024)             ' Allocate Variable Space
            KeyValSize = 1024                            ' Mark Variable Size

            ' KeyValSize goes in as the buffer size and comes back as the number of bytes actually
            ' written.
            rc = RegQueryValueEx(hKey, SubKeyRef, 0, KeyValType, tmpVal, KeyValSize)    ' Get/Create Key Value

            If (rc = ERROR_SUCCESS) Then

                If (KeyValType = REG_SZ) Then                  ' Win32 Unicode String
                    ' For REG_SZ the returned size includes the terminating nul; e.g. "abc" comes
                    ' back with size 4 and a nul at position 4, so the string is cut to 3
                    ' characters.
                    If (KeyValSize > 0 AndAlso Asc(Mid$(tmpVal, KeyValSize, 1)) = 0) Then   ' Nul Found, Agjust KeyValSize
                        tmpVal = Left(tmpVal, KeyValSize - 1)
                    Else                                   ' Nul Not Found, Return Truncated String (Win95/98)
                        tmpVal = Left(tmpVal, KeyValSize)
                    End If
                Else
                    tmpVal = Left(tmpVal, KeyValSize)
                End If

                Select Case KeyValType                      ' System/User Specified Value?
                    Case REG_DWORD                             ' 32-bit Number (encoded hex)
                        ' Walks the four data bytes from last to first, so the most significant
                        ' byte of the little-endian DWORD comes first in the text handed to
                        ' valHexStrI.
                        For i = Len(tmpVal) To 1 Step -1            ' Deal with String As Hex String
                            KeyVal = KeyVal + hex0(Asc(Mid(tmpVal, i, 1)), 2)
                        Next

                        KeyVal = valHexStrI(KeyVal)                  ' Convert From Double Word
                    Case Else                                    ' Other Data Types (As String)
                        KeyVal = tmpVal
                End Select

                GetKeyValue = True                               ' Success
                ' The key is closed on the success path before leaving, because the shared cleanup
                ' below is skipped by Exit Function.
                rc = RegCloseKey(hKey)                       ' Close Key
                Exit Function
            End If
        End If

        ' Reached when either the open or the query fails.
        KeyVal = ""
        GetKeyValue = False
        rc = RegCloseKey(hKey)                        ' Close Key

    End Function
End Module

Module USINGX
    ''' <summary>
    ''' Widens the Short to Integer and delegates, so the result is identical to using1I.
    ''' </summary>
    Public Function using1I16(ByVal u As String, ByVal p1 As Short) As String
        Dim w1 As Integer

        w1 = p1
        using1I16 = using1I(u, w1)
    End Function

    ''' <summary>
    ''' Replaces the first run of consecutive '#' characters in u with p1, right-aligned to the
    ''' run's width by the "@" pattern. If the number has more digits than the run, spaces are first
    ''' inserted before the run so that no digits are lost. A template without '#' is returned
    ''' unchanged.
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim i As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim w1 As Integer
        Dim HashPos As Integer
        Dim HashLen As Integer
        Dim Heap As String

        using1I = u
        HashPos = InStr(u, "#")
        HashLen = 1
        If HashPos = 0 Then
            Exit Function
        End If

        ' InStr returning exactly i means character i is another '#'; the first non-'#' ends the
        ' run.
        For i = HashPos + 1 To Len(u)
            n = InStr(i, u, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        ' LTrim strips the sign space that Str puts before non-negative numbers, so w1 is the
        ' digit count, plus one for a minus sign.
        w1 = Len(LTrim(Str(p1)))
        If w1 > HashLen Then
            n = w1 - HashLen
            Heap = using1I
            ' Example: "Nr ##" with 12345 has HashPos 4 and HashLen 2, so 3 spaces are inserted,
            ' giving "Nr    ##"; the 5-character field starting at 4 then becomes "12345", giving
            ' "Nr 12345".
            using1I = Mid(Heap, 1, HashPos - 1) + Space(n) + Mid(Heap, HashPos)
            HashLen = w1
        End If
        ' "Nr ###" with 7 produces "Nr   7", padded on the left to the run's width.
        Mid(using1I, HashPos, HashLen) = VB6.Format(p1, StringS("@", HashLen))
    End Function

    ''' <summary>
    ''' String form of using1I: p1 is written into the first '#' run as it is, with the template
    ''' widened first if p1 is longer.
    ''' </summary>
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim i As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim w1 As Integer
        Dim HashPos As Integer
        Dim HashLen As Integer
        Dim Heap As String

        using1S = u
        HashPos = InStr(u, "#")
        HashLen = 1
        If HashPos = 0 Then
            Exit Function
        End If

        For i = HashPos + 1 To Len(u)
            n = InStr(i, u, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        w1 = Len(p1)
        If w1 > HashLen Then
            n = w1 - HashLen
            Heap = using1S
            using1S = Mid(Heap, 1, HashPos - 1) + Space(n) + Mid(Heap, HashPos)
            HashLen = w1
        End If
        ' The Mid statement writes at most Len(p1) characters, so a value shorter than the run is
        ' placed left-aligned and the remaining '#' characters of the run stay.
        Mid(using1S, HashPos, HashLen) = p1
    End Function

    Public Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
        Dim w1 As Integer
        Dim w2 As Integer

        w1 = p1
        w2 = p2
        using2I16 = using2I(u, w1, w2)
    End Function

    ''' <summary>
    ''' Fills the first '#' run with p1 and the next run with p2, using the same right-aligned
    ''' formatting and widening as using1I.
    ''' </summary>
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim i As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim w1 As Integer
        Dim HashPos As Integer
        Dim HashLen As Integer
        Dim Heap As String

        using2I = u
        HashPos = InStr(u, "#")
        HashLen = 1
        If HashPos = 0 Then
            Exit Function
        End If

        For i = HashPos + 1 To Len(u)
            ' After the loop, n holds the position of the next '#' beyond the first run, or 0 if
            ' there is none; that position becomes the start of the second field.
            n = InStr(i, u, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        w1 = Len(LTrim(Str(p1)))
        If w1 > HashLen Then
            n2 = w1 - HashLen
            ' Spaces inserted before the first run push the second run to the right by n2, so its
            ' saved position is shifted by the same amount.
            If n > 0 Then n += n2
            Heap = using2I
            using2I = Mid(Heap, 1, HashPos - 1) + Space(n2) + Mid(Heap, HashPos)
            HashLen = w1
        End If
        Mid(using2I, HashPos, HashLen) = VB6.Format(p1, StringS("@", HashLen))
        n1 = n
        ' Ends with only p1 filled when no second run exists, that is, when n is 0 or still points
        ' inside the first run because that run reached the end of the string.
        If n1 < HashPos + HashLen Then
            Exit Function
        End If
        HashLen = 1

        For i = n1 + 1 To Len(using2I)
            n = InStr(i, using2I, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        w1 = Len(LTrim(Str(p2)))
        If w1 > HashLen Then
            n2 = w1 - HashLen
            Heap = using2I
            ' Example: "A ## B ##" with 5 and 6 finds the second run at 8 and fills it in place,
            ' giving "A  5 B  6"; a wider p2 inserts spaces at n1 instead.
            using2I = Mid(Heap, 1, n1 - 1) + Space(n2) + Mid(Heap, n1)
            HashLen = w1
        End If
        Mid(using2I, n1, HashLen) = VB6.Format(p2, StringS("@", HashLen))
    End Function

    ''' <summary>
    ''' String counterpart of using2I: both values are written as they are into the first and second
    ''' '#' runs, with the same position tracking and widening.
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim i As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim w1 As Integer
        Dim HashPos As Integer
        Dim HashLen As Integer
        Dim Heap As String

        using2S = u
        HashPos = InStr(u, "#")
        HashLen = 1
        If HashPos = 0 Then
            Exit Function
        End If

        For i = HashPos + 1 To Len(u)
            n = InStr(i, u, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        w1 = Len(p1)
        If w1 > HashLen Then
            n2 = w1 - HashLen
            If n > 0 Then n += n2
            Heap = using2S
            using2S = Mid(Heap, 1, HashPos - 1) + Space(n2) + Mid(Heap, HashPos)
            HashLen = w1
        End If
        Mid(using2S, HashPos, HashLen) = p1
        n1 = n
        If n1 < HashPos + HashLen Then
            Exit Function
        End If
        HashLen = 1

        For i = n1 + 1 To Len(using2S)
            n = InStr(i, using2S, "#")
            If n <> i Then
                Exit For
            End If
            HashLen = HashLen + 1
        Next i

        w1 = Len(p2)
        If w1 > HashLen Then
            n2 = w1 - HashLen
            Heap = using2S
            using2S = Mid(Heap, 1, n1 - 1) + Space(n2) + Mid(Heap, n1)
            HashLen = w1
        End If
        Mid(using2S, n1, HashLen) = p2
    End Function

End Module

Module ACCESS_OK

    ''' <summary>
    ''' One mask per minute within a byte; minute offset 0 maps to BIT_7, so each byte stores eight
    ''' consecutive minutes with the earliest in the most significant bit.
    ''' </summary>
    Private Const BIT_0 As Byte = 1
    Private Const BIT_1 As Byte = 2
    Private Const BIT_2 As Byte = 4
    Private Const BIT_3 As Byte = 8
    Private Const BIT_4 As Byte = 16
    Private Const BIT_5 As Byte = 32
    Private Const BIT_6 As Byte = 64
    Private Const BIT_7 As Byte = 128

    'Zeitliche Steuerung
    '1 - Tag = Mo.
    '2 - Tag = Di.
    '3 - Tag = Mi.
    '4 - Tag = Do.
    '5 - Tag = Fr.
    '6 - Tag = Sa.
    '7 - Tag = Frei + Ruhepausen
    Private ZZoneMinuten(31, 7, 180) As Byte

    Private s480 As New VB6.FixedLengthString(480)


    ''' <summary>
    ''' True only when the Feiertage table returns exactly one row whose Datum equals DateToDB(). A
    ''' failed read sets DbError and returns False.
    ''' </summary>
    Private Function IsFeiertagActive(ByVal OdbcCon As clsOdbc4, ByRef DbError As Boolean, ByRef DebugMsg As String) As Boolean
        Dim TestDate As String
        Dim TableName As String
        Dim AnzFelder As Integer
        Dim AnzSaetze As Integer
        Dim Reccount As Integer
        Dim KeyFieldW0 As String
        Dim KeyField As String
        Dim Found As Boolean
        Dim FieldBuffer(,) As String
        Dim MaxAnzSaetze As Integer

        TableName = "quadalin.Feiertage"
        AnzFelder = 1
        AnzSaetze = 1
        ' Room for one row of one field; only Reccount is used afterwards, and the buffer is
        ' erased on both paths.
        ReDim FieldBuffer(AnzSaetze, AnzFelder)

        TestDate = DateToDB()
        KeyFieldW0 = "Datum"
        KeyField = using1S("where Datum='#'", TestDate)
        If OdbcCon.ODBC_ReadXRowsXFields(TableName, KeyFieldW0, KeyField, "", AnzFelder, AnzSaetze, FieldBuffer, 100, Reccount, Found, DebugMsg, 0, 0) = False Then
            DbError = True
            Erase FieldBuffer
            Exit Function
        End If

        Erase FieldBuffer
        IsFeiertagActive = Reccount = 1
    End Function

    ''' <summary>
    ''' True only when exactly one row in Ferientage has a DatumVon to DatumBis range that includes
    ''' the current DateToDB() value, with both ends inclusive. A failed read sets DbError and
    ''' returns False.
    ''' </summary>
    Private Function IsFerienActive(ByVal OdbcCon As clsOdbc4, ByRef DbError As Boolean, ByRef DebugMsg As String) As Boolean
        Dim TestDate As String
        Dim TableName As String
        Dim AnzFelder As Integer
        Dim AnzSaetze As Integer
        Dim Reccount As Integer
        Dim KeyFieldW0 As String
        Dim KeyField As String
        Dim Found As Boolean
        Dim FieldBuffer(,) As String
        Dim MaxAnzSaetze As Integer

        TableName = "quadalin.Ferientage"
        AnzFelder = 2
        AnzSaetze = 1
        ReDim FieldBuffer(AnzSaetze, AnzFelder)

        KeyFieldW0 = "DatumVon,DatumBis"
        TestDate = DateToDB()
        ' Both '#' characters receive the same date, each widened to the date's length by using2S.
        KeyField = using2S("where (DatumVon <= '#') and (DatumBis >= '#')", TestDate, TestDate)
        If OdbcCon.ODBC_ReadXRowsXFields(TableName, KeyFieldW0, KeyField, "", AnzFelder, AnzSaetze, FieldBuffer, 100, Reccount, Found, DebugMsg, 0, 0) = False Then
            DbError = True
            Erase FieldBuffer
            Exit Function
        End If

        Erase FieldBuffer
        IsFerienActive = Reccount = 1
    End Function

    ''' <summary>
    ''' Rebuilds the minute bitmap of one zone for days 1 to 7, with 180 bytes per day giving 1440
    ''' bits, one per minute. ZeitenString is read as 7 days of 3 windows of 8 characters
    ''' "HHMMHHMM", 168 characters in all.
    ''' </summary>
    Public Sub Fill_ZZoneMinuten(ByVal zzone As Integer, ByVal ZeitenString As String, ByVal ZeitenString2 As String)
        Dim h1 As Integer
        Dim m1 As Integer
        Dim h2 As Integer
        Dim m2 As Integer
        Dim i As Integer
        Dim VonMinute As Integer
        Dim BisMinute As Integer

        Dim s As String
        Dim XTag As Integer
        Dim j As Integer
        Dim IByte As Integer
        Dim IBit As Integer
        Dim n As Integer
        Dim n1 As Integer

        ' All bits of the zone are cleared first, so windows from a previous fill do not survive.
        For XTag = 1 To 7
            For IByte = 1 To 180
                ZZoneMinuten(zzone, XTag, IByte) = CByte(0)
            Next IByte
        Next XTag

        n = 1
        For XTag = 1 To 7
            For j = 1 To 3
                ' Each window advances n by 8 whether or not it is used; a window written as eight
                ' zeros is skipped.
                s = Mid(ZeitenString, n, 8)
                If s = StringS("0", 8) Then
                    n += 8
                    Continue For
                End If
                h1 = valI(Mid(s, 1, 2))
                m1 = valI(Mid(s, 3, 2))
                h2 = valI(Mid(s, 5, 2))
                m2 = valI(Mid(s, 7, 2))
                VonMinute = h1 * 60 + m1
                BisMinute = h2 * 60 + m2
                ' Both ends are inclusive: "08001200" marks minutes 480 through 720, that is, 241
                ' bits.
                For i = VonMinute To BisMinute
                    ' Minute 480 gives byte 61, bit offset 0, which sets BIT_7; minute 487 gives
                    ' byte 61, offset 7, which sets BIT_0.
                    IByte = (i \ 8) + 1
                    IBit = i Mod 8
                    Select Case IBit
                        Case 0
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_7
                        Case 1
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_6
                        Case 2
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_5
                        Case 3
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_4
                        Case 4
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_3
                        Case 5
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_2
                        Case 6
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_1
                        Case 7
                            ZZoneMinuten(zzone, XTag, IByte) = ZZoneMinuten(zzone, XTag, IByte) Or BIT_0
                    End Select
                Next i
                n += 8
            Next j
        Next XTag
    End Sub

    ''' <summary>
    ''' Reads back the bit Fill_ZZoneMinuten set for this zone, day and minute of the day, using the
    ''' same byte and bit mapping.
    ''' </summary>
    Private Function IsZZoneActive(ByVal zzone As Integer, ByVal xTag As Integer, ByVal Minuten As Integer) As Boolean
        Dim Ret As Boolean
        Dim w1 As Integer
        Dim IByte As Integer
        Dim IBit As Integer

        ' Example: 10:05 is minute 605, giving byte 76 (605 \ 8 + 1) and offset 5, so BIT_2 is
        ' tested.
        IByte = (Minuten \ 8) + 1
        IBit = Minuten Mod 8
        Select Case IBit
            Case 0
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_7) = BIT_7
            Case 1
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_6) = BIT_6
            Case 2
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_5) = BIT_5
            Case 3
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_4) = BIT_4
            Case 4
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_3) = BIT_3
            Case 5
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_2) = BIT_2
            Case 6
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_1) = BIT_1
            Case 7
                Ret = (ZZoneMinuten(zzone, xTag, IByte) And BIT_0) = BIT_0
        End Select
        IsZZoneActive = Ret
    End Function

    ''' <summary>
    ''' Returns whether the current minute is marked for zone zzone on the current day index. On a
    ''' database error it returns False with DbError set.
    ''' </summary>
    Public Function CheckAccessOk(ByVal zzone As Integer, ByVal OdbcCon As clsOdbc4, ByRef DbError As Boolean, ByRef DebugMsg As String) As Boolean
        Dim ZeitString As String
        Dim w1 As Integer
        Dim w2 As Integer
        Dim zone As Integer
        Dim Minuten As Integer
        Dim IsFerien As Boolean

        ' The day index is determined only while Wochentag is 0; once it is set, later calls use
        ' the stored value. With FTagKalenderNr 0 no database lookup is made.
        If Wochentag = 0 Then
            If FTagKalenderNr = 0 Then
                'Der aktuelle Wochentag
                Wochentag = Weekday(Now(), FirstDayOfWeek.Monday)
            Else
                ' Vacation is checked before holidays, and a match on either forces day 7. A
                ' DbError exits early and leaves Wochentag at 0, so the next call tries again.
                IsFerien = IsFerienActive(OdbcCon, DbError, DebugMsg)
                If DbError = True Then
                    Exit Function
                End If
                If IsFerien = True Then
                    Wochentag = 7
                Else
                    IsFerien = IsFeiertagActive(OdbcCon, DbError, DebugMsg)
                    If DbError = True Then
                        Exit Function
                    End If
                    If IsFerien = True Then
                        Wochentag = 7
                    Else
                        Wochentag = Weekday(Now(), FirstDayOfWeek.Monday)
                    End If
                End If
            End If
        End If

        'Die aktuelle Zeit
        ZeitString = TimeString
        ' TimeString is "HH:mm:ss" in 24-hour form; for example, 13:45 gives 13 * 60 + 45 = 825.
        w1 = valI(Mid(ZeitString, 1, 2))
        w2 = valI(Mid(ZeitString, 4, 2))
        Minuten = w1 * 60 + w2

        ' With Monday as the first day of the week, an ordinary Sunday is also index 7, so it uses
        ' the same windows as holidays and vacation days.
        CheckAccessOk = IsZZoneActive(zzone, Wochentag, Minuten)
    End Function

End Module
