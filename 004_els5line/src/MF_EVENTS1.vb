''' <summary>
''' Translates one raw device event record into a display text plus an event number and a log class,
''' and for two record types also reads or writes a transponder's valid-until date in
''' quadalin.Stamms.
''' </summary>
Module MF_EVENTS1

    ''' <summary>
    ''' Five class codes numbered 0 to 4. EreignisTextMF never uses these names: it assigns LogNrELS
    ''' as bare literals from the same 0 to 4 range. When it recognises no class it leaves LogNrELS
    ''' at -1. Any code that compares LogNrELS with these constants therefore depends on the numbers
    ''' staying the same.
    ''' </summary>
    Public Const EVENT_SYSTEM As Integer = &H0
    Public Const EVENT_ACCESS As Integer = &H1
    Public Const EVENT_DENIED As Integer = &H2
    Public Const EVENT_ALARM As Integer = &H3
    Public Const EVENT_OTHER As Integer = &H4

    ''' <summary>
    ''' Turns a count of minutes since 1970-01-01 00:00 into a Date in local time. Zero or a
    ''' negative count returns the base date itself, without the local-time shift, so callers see
    ''' exactly 1970-01-01 00:00. Example: 5000 minutes is 3 days 11 hours 20 minutes, which gives
    ''' 1970-01-04 11:20 before the shift to local time.
    ''' </summary>
    Private Function Build_GU(ByVal mx As Double) As Date

        Dim BG As Date

        ' The base is built without a DateTimeKind, so it is Unspecified. ToLocalTime treats such
        ' a value as UTC, so the added minutes count as UTC and are moved by the machine's
        ' time-zone offset, daylight saving included.
        BG = New Date(1970, 1, 1, 0, 0, 0)
        If mx <= 0 Then
            Build_GU = BG
        Else
            Build_GU = BG.AddMinutes(mx).ToLocalTime
        End If

    End Function

    ''' <summary>
    ''' Writes a transponder's valid-until date into quadalin.Stamms, together with the event time,
    ''' for the master record found by type code and serial. It acts only in the intelligent
    ''' transponder mode and only for type "0C". When the mode is off, the type differs or
    ''' Get_StammInfo finds no record, it does nothing. EreignisTextMF calls it from the 0x9D branch
    ''' for device types "2E" and "2F".
    ''' </summary>
    Private Sub Set_ValidToData(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal dtGUbis As Date, ByVal erDatum As String)

        Dim dt20 As String

        If PRO_TRSMODE_INTELLIGENT Then
            If tTyp2 = "0C" Then
                ' Type and serial are passed through FUNCTIONS.AddHk before the lookup, the same
                ' call the 0x5F branch uses when it builds its WHERE clause on the same columns.
                Dim CARD_TYP As String = FUNCTIONS.AddHk(tTyp2)
                Dim CARD_SNR As String = FUNCTIONS.AddHk(tSNr8)
                Dim StmN As Integer
                Dim ePTyp As String = ""
                Dim ePSnr As String = ""
                Dim eBTxt As String = ""
                Dim bVIP As Boolean
                Dim eRights As Integer
                ' Get_StammInfo fills StmN with the master record number, which becomes the key of
                ' the update below. The other out values it fills are not used here.
                If STAMM.Get_StammInfo(erDatum, CARD_TYP, CARD_SNR, StmN, ePTyp, ePSnr, eBTxt, bVIP, eRights) Then
                    ' ST_T1 := datum, ST_T2 := Bis (bis-) Datum
                    Dim bRecent As Boolean = Math.Abs(DEVICE2.SelectSecondsToNow(erDatum)) < 20
                    ' bRecent, set just above, is true when the event time lies less than 20
                    ' seconds from now in either direction, because the absolute value of the
                    ' seconds difference is compared.
                    Dim dt19_1 As String
                    Dim dt19_2 As String
                    Dim qFields As String
                    Dim Timeout As Integer
                    Dim bExecResult As Boolean
                    ' The valid-until date goes through DateToDateTimeDB first and then, like the
                    ' event time, through WSQLLINE.Convert_DateTime. Both columns therefore
                    ' receive their values from the same conversion.
                    dt20 = DateToDateTimeDB(dtGUbis)
                    dt19_1 = WSQLLINE.Convert_DateTime(erDatum)
                    dt19_2 = WSQLLINE.Convert_DateTime(dt20)
                    ' The statement is built in three pieces: the table, the SET list for both
                    ' columns, and a WHERE clause chosen by bRecent.
                    qFields = USINGX.using1S("update # set ", "quadalin.Stamms")
                    qFields += USINGX.using2S("ST_T1=#, ST_T2=# ", dt19_1, dt19_2)
                    ' A recent event overwrites ST_T1 and ST_T2 unconditionally. Any other event
                    ' updates the record only when ST_T2 is empty or earlier than the new date.
                    ' Records handled late or out of order can therefore move the stored
                    ' valid-until date forward but never back.
                    If bRecent Then
                        qFields += USINGX.using1I("where StammNr=#", StmN)
                        Timeout = 0
                    Else
                        ' StmN is turned into a string here because using2S takes two strings,
                        ' while the recent path passes it as an integer through using1I.
                        qFields += USINGX.using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))", CStr(StmN), dt19_2)
                        Timeout = 100
                    End If
                    ' The update result lands in bExecResult and goes no further. The text and
                    ' numbers that EreignisTextMF returns for the event do not depend on whether
                    ' this write succeeded.
                    WSQLLINE.SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", qFields, Timeout, bExecResult, "", -1, False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decodes one event record. buf(1) selects the record type and buf(2) carries the info bits.
    ''' buf(7) and buf(8) to buf(14) carry a type byte and serial bytes, so buf must hold at least
    ''' 15 bytes. The result is the display text. EreignisNrELS and LogNrELS return the event number
    ''' and log class. erDatum matters only in the 0x9D path. The 0x5F path and the 0x9D path can
    ''' read or write the database as a side effect.
    ''' </summary>
    Public Function EreignisTextMF(ByVal buf() As Byte, ByVal DeviceTyp2 As String, ByRef EreignisNrELS As Integer, ByRef LogNrELS As Integer, ByVal erDatum As String) As String

        ' The device family comes from the first character of DeviceTyp2 ("5", "6" or "7"). When
        ' none of these matches, a few two-character codes are mapped onto a family and also
        ' flagged with isG. Example: "2F" sets isG and is6, "28" sets isG and is5, and "31" sets
        ' none of the flags.
        Dim is5 As Boolean = Mid(DeviceTyp2, 1, 1) = "5"
        Dim is6 As Boolean = Mid(DeviceTyp2, 1, 1) = "6"
        Dim is7 As Boolean = Mid(DeviceTyp2, 1, 1) = "7"

        Dim isG As Boolean
        Dim bGetFieldResult As Boolean
        Dim bExecResult As Boolean

        If Not (is5 Or is6 Or is7) Then
            Select Case DeviceTyp2
                Case "26", "2E", "2F"
                    isG = True
                    is6 = True
                Case "48", "28"
                    isG = True
                    is5 = True
                Case Else

            End Select
        End If

        Dim deviceLab As String

        ' deviceLab is used only in the 0xC7 texts. is7 is tested first, then is5, then is6, and
        ' "Device" is used when no family flag is set.
        If is7 Then
            deviceLab = "Guardian"
        ElseIf is5 Then
            deviceLab = "Pro/Protector"
        ElseIf is6 Then
            deviceLab = "AccessManager"
        Else
            deviceLab = "Device"
        End If

        ' buf(2) is split in two: infV0 takes the low five bits and infV1 the top three. Example:
        ' buf(2) = &HA5 (165) gives infV0 = 5 and infV1 = 165 \ 32 = 5. Because infV1 is always 0
        ' to 7, an inner Select that lists all eight values always sets a text or event.
        Dim buf1 As Integer = buf(1)
        Dim buf2 As Integer = buf(2)
        Dim infV0 As Integer = buf2 And &H1F
        Dim infV1 As Integer = buf2 \ 32

        ' These defaults are what the caller gets for a record type not listed below, for the
        ' early return of 0x5F, and for inner Case Else branches that set no numbers of their own
        ' (0x75, 0x76, 0x89, 0xC2, 0xC4).
        EreignisNrELS = 256
        LogNrELS = -1

        ' st starts empty. Branches that set only the event number, such as 0x90 values 2 to 7,
        ' 0xC4 value 0 or 0xD0 values 1 to 3, return an empty text.
        Dim st As String = ""

        Dim StammTyp As String
        Dim StammSNr As String

        ' StammTyp is buf(7) as two hex digits, and StammSNr is buf(8) to buf(14) as fourteen hex
        ' digits in byte order. Example: buf(7) = &H0C and buf(8..14) = 01 02 03 04 05 06 07 give
        ' "0C" and "01020304050607". Mid(StammSNr, 1, 8) covers buf(8) to buf(11). In 0x9D, 0x96,
        ' 0xDB and 0x64 these same bytes carry other data.
        StammTyp = hex0(buf(7), 2)
        StammSNr = ""
        For i As Integer = 8 To 14
            StammSNr = StammSNr & hex0(buf(i), 2)
        Next

        ' Unknown record types end in the last Case Else, which returns "0x", two hex digits and
        ' infV1. Example: buf(1) = &H10 and infV1 = 2 give "0x10-2", with event 256 and log class
        ' -1 left from the defaults.
        Select Case buf1

            ' Types 0x01 to 0x04 share the texts lg(153) and lg(152) for info values 0 and 1 and
            ' differ only in event number, 96 to 99. Every one uses log class 4. Any other info
            ' value gives the "<Undef. info value: #.#>" marker filled with buf1 and infV1, while
            ' the event number set above is kept.
            Case &H1

                EreignisNrELS = 96
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(153)
                    Case &H1 : st = lg(152)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H2

                EreignisNrELS = 97
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(153)
                    Case &H1 : st = lg(152)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H3

                EreignisNrELS = 98
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(153)
                    Case &H1 : st = lg(152)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H4

                EreignisNrELS = 99
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(153)
                    Case &H1 : st = lg(152)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            ' Types 0x21 to 0x24 follow the same pattern as 0x01 to 0x04, with events 100 to 103
            ' and the texts lg(327) and lg(328).
            Case &H21

                EreignisNrELS = 100
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(327)
                    Case &H1 : st = lg(328)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H22

                EreignisNrELS = 101
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(327)
                    Case &H1 : st = lg(328)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H23

                EreignisNrELS = 102
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(327)
                    Case &H1 : st = lg(328)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H24

                EreignisNrELS = 103
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = lg(327)
                    Case &H1 : st = lg(328)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            ' 0x5F is decoded only for device type "2F". For every other type the function returns
            ' at once with "0x5F-" and infV1, event 256 and log class -1, so nothing below runs.
            Case &H5F
                If Not DeviceTyp2 = "2F" Then
                    EreignisNrELS = 256
                    st = "0x" & hex0(buf1, 2) & "-" & CStr(infV1)
                    EreignisTextMF = st
                    Exit Function
                End If
                EreignisNrELS = 27
                LogNrELS = 4

                Select Case infV1

                    ' After pause(300), the branch reads ST_T2 for the transponder type and the
                    ' first eight serial hex digits. A result shorter than 19 characters, the
                    ' length of a "yyyy-MM-dd HH:mm:ss" value such as the one written for info
                    ' value 1, gives event 299 with an empty text. Otherwise the date is shown
                    ' between tildes as dd.MM.yyyy HH:mm after lg(418).
                    Case &H0 : pause(300)
                        Dim sWhere As String = "where TransponderTyp=" & FUNCTIONS.AddHk(StammTyp) & " and TransponderSNr=" & FUNCTIONS.AddHk(Mid(StammSNr, 1, 8))
                        Dim sValidTo As String = Get_Field("quadalin.Stamms", "ST_T2", sWhere, bGetFieldResult)
                        If sValidTo.Length < 19 Then
                            EreignisNrELS = 299
                        Else
                            Dim dt As Date = DateTimeDBToDate(sValidTo)
                            Dim xS As String = dt.ToString("dd.MM.yyyy HH:mm")
                            st = lg(418) & " -> ~" & xS & "~"
                        End If

                    Case &H1
                        Dim sWhere As String = "where TransponderTyp=" & FUNCTIONS.AddHk(StammTyp) & " and TransponderSNr=" & FUNCTIONS.AddHk(Mid(StammSNr, 1, 8))
                        ' Info value 1 sets ST_T2 to 1970-01-01 00:00:00, the same base Build_GU
                        ' returns for a non-positive count, and reports event 166, log class 2 and
                        ' no text. This write is not limited to the intelligent mode or to type
                        ' "0C", unlike Set_ValidToData.
                        Dim sUpdate As String = "update quadalin.Stamms set ST_T2 = " & FUNCTIONS.AddHk("1970-01-01 00:00:00") & " " & sWhere
                        WSQLLINE.SQL_ExecUpdateStatement("", "", sUpdate, 0, bExecResult, "", -1, True)
                        EreignisNrELS = 166
                        LogNrELS = 2
                        st = ""

                    ' Info value 2 gives event 298 with log class 1 and no text. No database
                    ' access happens for it.
                    Case &H2 : EreignisNrELS = 298
                        LogNrELS = 1
                        st = ""

                    ' Unknown info values of 0x5F fall back to event 256 and the raw "0x5F-n"
                    ' text, but keep log class 4 from above.
                    Case Else : EreignisNrELS = 256
                        st = "0x" & hex0(buf1, 2) & "-" & CStr(infV1) ' <Undef. info value > !!!

                End Select

            Case &H64

                ' FwNr joins type and serial hex through Format2 and is always part of the text.
                ' ext reaches the text only when DebugOn is set, joined to FwNr and cut to 80
                ' characters by StringMaxChars. Otherwise st is FwNr alone.
                Dim FwNr As String = Format2(StammTyp, StammSNr)
                EreignisNrELS = 22
                LogNrELS = 0

                Dim ext As String

                ' Codes below 0x10 get the generic watchdog text first. The Select may then
                ' replace it, for example "01" gets the VEEPROM wording. Example: "05" gives 5,
                ' which keeps the generic text, while "22" gives 34, which ends empty.
                If (valHexStrI(StammTyp) < 16) Then ext = "Watchdog ausgelöst"

                Select Case StammTyp
                    Case "01" : ext = "Watchdog ausgelöst -> Problem mit VEEPROM"
                    Case "10" : ext = "Aktuell gemessene Spg. und Temp. des Batteriemanagements"
                    Case "11" : ext = "Aktueller Status des Batteriemanagements"
                    Case "12" : ext = "Letzten Spannungs-/Temperaturwerte"
                    Case "13" : ext = "Letzten Spannungs-/Temperaturwerte"
                    Case "14" : ext = "Weitere Daten des Batteriemanagements"
                    Case "15" : ext = "Falscher Temperaturwert erfasst"
                    Case "16" : ext = "Falscher Spannungswert erfast"
                    Case "17" : ext = "Weitere Daten des Batteriemanagements"
                    Case "18" : ext = "Weitere Daten des Batteriemanagements"
                    Case "20" : ext = "System war eine bestimmte Zeit lang wach"
                    Case "21" : ext = "Max. Wachzeit des Systems wurde überschritten"
                    Case "30" : ext = "Es gab ein Problem mit der Signalisierung"
                    Case "40" : ext = "Datum/Uhrzeit setzte sich auf einen Default-Wert zurück"
                    Case "50" : ext = "Anzahl der Systemstarts etc. wurde weg geschrieben"
                    Case "60" : ext = "Der Watchdog des Systems hat ausgelöst"
                    Case "70" : ext = "Problem beim Auskuppeln"
                    Case "71" : ext = "Problem beim Einkuppeln"
                    Case "74" : ext = "Problem mit der Sich.-schaltung bei den Kuppelbefehlen"
                    Case "75" : ext = "Komm.-problem über I²C z.B. mit der Sich.-schaltung"
                    Case "76" : ext = "Events mit Motordaten beim Dauertest für die Kupplung"
                    Case "80" : ext = "Event, Update/Reset der FW-Datenbank"
                    Case "81" : ext = "E_SERVICE_FW_REFLASH"
                    ' This branch clears ext only for codes of 0x10 and above. Codes "00" and "02"
                    ' to "0F" therefore keep the default set before the Select, so ext is assigned
                    ' on every path.
                    Case Else : If valHexStrI(StammTyp) >= 16 Then ext = ""
                End Select
                If DebugOn Then
                    st = StringMaxChars(Format2(FwNr, ext), 80)
                Else
                    st = FwNr
                End If

            Case &H6D

                EreignisNrELS = 218
                LogNrELS = 3

                ' 0x6D and 0x6F each know info values 1 and 2 and differ in event number (218 and
                ' 219) and log class (3 and 4). Value 0 and higher values give the undefined
                ' marker.
                Select Case infV1
                    Case &H1 : st = lg(271)
                    Case &H2 : st = lg(272)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H6F

                EreignisNrELS = 219
                LogNrELS = 4

                Select Case infV1
                    Case &H1 : st = lg(273)
                    Case &H2 : st = lg(274)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H72

                EreignisNrELS = 221
                LogNrELS = 3

                ' For this type and the others handled the same way (0x73, 0x7C to 0x7E, 0xAB,
                ' 0xB8 to 0xBA, 0xCA, 0xCB, 0xCE, 0xD2, 0xD6, 0xDA), only info value 0 is
                ' expected. It yields an empty text. Any other value yields the undefined marker
                ' with the fixed event number.
                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H73

                EreignisNrELS = 15
                LogNrELS = 4

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H74

                EreignisNrELS = 39
                LogNrELS = 0

                ' All eight info values are listed, and the text index runs consecutively: infV1 =
                ' 3 selects lg(332), which is 329 + 3.
                Select Case infV1
                    Case &H0 : st = lg(329)
                    Case &H1 : st = lg(330)
                    Case &H2 : st = lg(331)
                    Case &H3 : st = lg(332)
                    Case &H4 : st = lg(333)
                    Case &H5 : st = lg(334)
                    Case &H6 : st = lg(335)
                    Case &H7 : st = lg(336)
                End Select

            Case &H75

                ' Same scheme as 0x76 below, with events 176 and 183: even values give 176, odd
                ' values give 183, and each pair shares a text. Example: infV1 = 5 gives event 183
                ' with "(" & lg(165) & ")". Log class 0 is set per case, so the Case Else keeps
                ' the defaults 256 and -1.
                Select Case infV1

                    Case 0
                        EreignisNrELS = 176
                        LogNrELS = 0
                        st = "(" & lg(337) & ")"
                    Case 1
                        EreignisNrELS = 183
                        LogNrELS = 0
                        st = "(" & lg(337) & ")"
                    Case 2
                        EreignisNrELS = 176
                        LogNrELS = 0
                        st = "(" & lg(312) & ")"
                    Case 3
                        EreignisNrELS = 183
                        LogNrELS = 0
                        st = "(" & lg(312) & ")"
                    Case 4
                        EreignisNrELS = 176
                        LogNrELS = 0
                        st = "(" & lg(165) & ")"
                    Case 5
                        EreignisNrELS = 183
                        LogNrELS = 0
                        st = "(" & lg(165) & ")"
                    Case 6
                        EreignisNrELS = 176
                        LogNrELS = 0
                        st = "(" & lg(174) & " / RFNM)"
                    Case 7
                        EreignisNrELS = 183
                        LogNrELS = 0
                        st = "(" & lg(174) & " / RFNM)"
                    Case Else
                        st = "Set period (permanent) mode: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H76

                ' Even info values give event 177 and odd values give 184. Each pair (0/1, 2/3,
                ' 4/5, 6/7) shares the same text.
                Select Case infV1

                    Case &H0
                        EreignisNrELS = 177
                        LogNrELS = 0
                        st = "(" & lg(337) & ")"
                    Case &H1
                        EreignisNrELS = 184
                        LogNrELS = 0
                        st = "(" & lg(337) & ")"
                    Case &H2
                        EreignisNrELS = 177
                        LogNrELS = 0
                        st = "(" & lg(312) & ")"
                    Case &H3
                        EreignisNrELS = 184
                        LogNrELS = 0
                        st = "(" & lg(312) & ")"
                    Case &H4
                        EreignisNrELS = 177
                        LogNrELS = 0
                        st = "(" & lg(165) & ")"
                    Case &H5
                        EreignisNrELS = 184
                        LogNrELS = 0
                        st = "(" & lg(165) & ")"
                    Case &H6
                        EreignisNrELS = 177
                        LogNrELS = 0
                        st = "(" & lg(174) & " / RFNM)"
                    Case &H7
                        EreignisNrELS = 184
                        LogNrELS = 0
                        st = "(" & lg(174) & " / RFNM)"
                    Case Else
                        st = "Reset period (permanent) mode: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H77

                EreignisNrELS = 7
                LogNrELS = 0

                ' Event 7 and log class 0 are fixed for 0x77. Only the text depends on infV1, and
                ' values 5 to 7 give the undefined marker.
                Select Case infV1
                    Case 0 : st = lg(338) & "(" & lg(312) & " + " & lg(339) & ")"
                    Case 1 : st = lg(340)
                    Case 2 : st = lg(341) & " (-> 1. " & lg(312) & ")"
                    Case 3 : st = lg(341) & " (-> " & lg(339) & " / " & lg(178) & ")"
                    Case 4 : st = Format2(lg(342), lg(343) & " / " & lg(312))
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H78

                EreignisNrELS = 8
                LogNrELS = 1

                ' Log class 1 is the default here. Info value 1 raises it to 4, and values 4 and 5
                ' lower it to 0. Values 3, 6 and 7 end in the Case Else with the marker and keep
                ' class 1.
                Select Case infV1

                    Case &H0 : st = lg(171) & " 1x " & lg(344)
                    Case &H1 : st = lg(171) & " 1x " & lg(344) & " -> " & lg(345)
                        LogNrELS = 4
                    Case &H2 : st = lg(318) & " -> " & lg(312)
                    Case &H4 : st = lg(346) & " -> " & lg(312)
                        LogNrELS = 0
                    Case &H5 : st = lg(346) & " -> " & lg(165)
                        LogNrELS = 0
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H79

                EreignisNrELS = 31
                LogNrELS = 1

                ' All eight values are listed. Even values end with lg(347) and odd values with
                ' lg(348). Log class stays 1 for values 0 and 2, becomes 4 for 1, 6 and 7, and 0
                ' for 3, 4 and 5.
                Select Case infV1

                    Case &H0 : st = lg(171) & " 1x " & lg(344) & " " & lg(347)
                    Case &H1 : st = lg(171) & " 1x " & lg(344) & " " & lg(348)
                        LogNrELS = 4
                    Case &H2 : st = lg(318) & " " & lg(347)
                    Case &H3 : st = lg(318) & " " & lg(348)
                        LogNrELS = 0
                    Case &H4 : st = lg(346) & " " & lg(347)
                        LogNrELS = 0
                    Case &H5 : st = lg(346) & " " & lg(348)
                        LogNrELS = 0
                    Case &H6 : st = lg(171) & " 1x " & lg(344) & " " & lg(347) & " -> " & lg(345)
                        LogNrELS = 4
                    Case &H7 : st = lg(171) & " 1x " & lg(344) & " " & lg(348) & " -> " & lg(345)
                        LogNrELS = 4

                End Select

            Case &H7A

                EreignisNrELS = 36
                LogNrELS = 0

                ' Log class 0 set above is kept for values 4 and 5. Values 0 and 1 change it to 1,
                ' value 2 to 2, and the Case Else (3, 6, 7) to 4.
                Select Case infV1

                    Case &H0 : st = Format2(lg(338), lg(350))
                        LogNrELS = 1
                    Case &H1 : st = Format2(lg(338), lg(351))
                        LogNrELS = 1
                    Case &H2 : st = Format2(lg(352), lg(353) & " / " & lg(354))
                        LogNrELS = 2
                    Case &H4 : st = lg(355)
                    Case &H5 : st = lg(346) & " -> " & lg(165)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                        LogNrELS = 4
                End Select

            Case &H7B

                EreignisNrELS = 31
                LogNrELS = 0

                Select Case infV1

                    Case &H0 : st = lg(356)
                    Case &H1 : st = lg(357)
                    Case &H2 : st = lg(358)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H7C

                EreignisNrELS = 82
                LogNrELS = 3

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H7D

                EreignisNrELS = 80
                LogNrELS = 4

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H7E

                EreignisNrELS = 83
                LogNrELS = 4

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H7F

                ' Only info value 0 gives event 162 with log class 1. Every other value gives 189
                ' with class 0. Values 1 to 3 nest Format2 calls that put lg(360) first and
                ' lg(361) last, with a different middle text each.
                Select Case infV1

                    Case &H0 : EreignisNrELS = 162
                        LogNrELS = 1
                        st = "(" & lg(359) & " / RFNM)"
                    Case &H1 : EreignisNrELS = 189
                        LogNrELS = 0
                        st = Format2(lg(360), Format2(lg(435), lg(361)))
                    Case &H2 : EreignisNrELS = 189
                        LogNrELS = 0
                        st = Format2(lg(360), Format2(lg(436), lg(361)))
                    Case &H3 : EreignisNrELS = 189
                        LogNrELS = 0
                        st = Format2(lg(360), Format2(AddHdLR(lg(439)), lg(361)))
                    Case Else : EreignisNrELS = 189
                        LogNrELS = 0
                        st = lg(360) & ": "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H80

                EreignisNrELS = 128
                LogNrELS = 1

                ' Event 128 and log class 1 hold for every value. Value 0 leaves the text empty,
                ' and value 7 uses a fixed string instead of an lg entry.
                Select Case infV1

                    Case &H0
                    Case &H1 : st = lg(364)
                    Case &H2 : st = Format2(lg(347), lg(171) & " " & lg(365))
                    Case &H3 : st = Format2(lg(347), lg(171) & " " & lg(366))
                    Case &H4 : st = lg(363) & " + " & lg(367) & " " & lg(361)
                    Case &H5 : st = lg(368)
                    Case &H6 : st = lg(369)
                    Case &H7 : st = "Online Freigabe (SW / RFNM)"

                End Select

            Case &H81

                ' All eight values are listed and all use log class 2. Values 0, 1, 5 and 7 give
                ' event 147, values 2 and 3 give 164, value 4 gives 146 and value 6 gives 149.
                ' Values 4 and 6 return no text.
                Select Case infV1

                    Case &H0 : EreignisNrELS = 147
                        LogNrELS = 2
                        st = lg(370) & "/" & using1I(lg(82), 0)
                    Case &H1 : EreignisNrELS = 147
                        LogNrELS = 2
                        st = "(Wrong key/Transponder blocked/No Contoso AID)"
                    Case &H2 : EreignisNrELS = 164
                        LogNrELS = 2
                        st = lg(371)
                    Case &H3 : EreignisNrELS = 164
                        LogNrELS = 2
                        st = lg(372)

                    Case &H4 : EreignisNrELS = 146
                        LogNrELS = 2
                        st = ""
                    Case &H5 : EreignisNrELS = 147
                        LogNrELS = 2
                        st = lg(353)

                    Case &H6 : EreignisNrELS = 149
                        LogNrELS = 2
                        st = ""
                    Case &H7 : EreignisNrELS = 147
                        LogNrELS = 2
                        st = "-> " & lg(367)
                End Select

            Case &H82

                EreignisNrELS = 147
                LogNrELS = 2

                ' Value 2 switches the event to 150 with an empty text. The other values keep 147
                ' and log class 2.
                Select Case infV1

                    Case &H0 : st = ">>" & lg(165) & " <> 32  + " & lg(373) & " " & lg(374)
                    Case &H2 : EreignisNrELS = 150
                        st = ""
                    Case &H7 : st = "-> " & lg(454)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H85

                EreignisNrELS = 190
                LogNrELS = 4

                st = "Transponder erkannt"
                ' The fixed text "Transponder erkannt" gets the marker appended only for a
                ' non-zero info value.
                If Not infV1 = 0 Then st = st & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H86

                EreignisNrELS = 35
                LogNrELS = 1

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &H89

                ' The prefix lg(375) & ": " is set before the Select, and each known value sets
                ' its own event and class. Value 1 replaces the prefix with lg(375) alone. In the
                ' Case Else (values 3, 5, 6, 7), only the marker is appended, so event 256 and log
                ' class -1 from the defaults remain.
                st = lg(375) & ": "

                Select Case infV1

                    Case &H0 : EreignisNrELS = 128
                        LogNrELS = 1
                        st = st & "2." & lg(312)
                    Case &H1 : EreignisNrELS = 15
                        LogNrELS = 4
                        st = lg(375)
                    Case &H2 : EreignisNrELS = 35
                        LogNrELS = 1
                        st = st & "1. " & lg(312)
                    Case &H4 : EreignisNrELS = 147
                        LogNrELS = 2
                        st = st & lg(377)
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H8A

                ' 0x8A puts both lg(378) and lg(300) before the colon and adds lg(346) for 0,
                ' lg(318) for 1 or the marker otherwise. The event is always 189 and the log class
                ' 0.
                st = lg(378) & " / " & lg(300) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case infV1

                    Case &H0 : st = st & lg(346)
                    Case &H1 : st = st & lg(318)
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H8B

                EreignisNrELS = 38
                LogNrELS = 0

                ' 0x8B and 0x8C both report event 38 with log class 0. 0x8B maps values 0 to 5
                ' onto lg(379) to lg(384), and 0x8C maps 1 to 6 onto lg(385) to lg(390).
                Select Case infV1
                    Case &H0 : st = lg(379)
                    Case &H1 : st = lg(380)
                    Case &H2 : st = lg(381)
                    Case &H3 : st = lg(382)
                    Case &H4 : st = lg(383)
                    Case &H5 : st = lg(384)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H8C

                EreignisNrELS = 38
                LogNrELS = 0

                Select Case infV1
                    Case &H1 : st = lg(385)
                    Case &H2 : st = lg(386)
                    Case &H3 : st = lg(387)
                    Case &H4 : st = lg(388)
                    Case &H5 : st = lg(389)
                    Case &H6 : st = lg(390)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H8D

                EreignisNrELS = 25
                LogNrELS = 0

                Select Case infV1
                    Case &H0 : st = Format2(lg(319), "RFNM")
                    Case &H1 : st = Format2(lg(318), "RFNM")
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H8E

                EreignisNrELS = 189
                LogNrELS = 0

                Select Case infV1

                    ' st is still empty in this branch, so values 4 to 7 return the plain lg
                    ' texts. Only the Case Else (values 0 to 3) adds the lg(402) prefix before the
                    ' marker.
                    Case &H4 : st = st & lg(455)
                    Case &H5 : st = st & lg(456)
                    Case &H6 : st = st & lg(457)
                    Case &H7 : st = st & lg(458)
                    Case Else : st = lg(402) & ": "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H8F

                EreignisNrELS = 189
                LogNrELS = 0
                Select Case infV1
                    Case &H0 : st = lg(391)
                    Case &H1 : st = lg(392)

                    Case Else : st = lg(393) & ": "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H90 ' 144

                LogNrELS = 0

                ' Values 0 and 1 give event 189 with a text. Values 2 to 7 give only an event
                ' number (204, 205, 201, 202, 200, 203) and an empty text. Log class is 0
                ' throughout.
                Select Case infV1

                    Case &H0 : st = lg(394) : EreignisNrELS = 189
                    Case &H1 : st = lg(395) : EreignisNrELS = 189
                    Case &H2 : EreignisNrELS = 204
                    Case &H3 : EreignisNrELS = 205
                    Case &H4 : EreignisNrELS = 201
                    Case &H5 : EreignisNrELS = 202
                    Case &H6 : EreignisNrELS = 200
                    Case &H7 : EreignisNrELS = 203

                End Select

            Case &H91

                EreignisNrELS = 189
                LogNrELS = 0

                ' Event 189 is the default. Values 1, 6 and 7 replace it with 187, 179 and 180 and
                ' leave the text empty. The other values keep 189 with an lg text.
                Select Case infV1

                    Case &H0 : st = lg(396)
                    Case &H1 : EreignisNrELS = 187
                    Case &H2 : st = lg(459)
                    Case &H3 : st = lg(460)

                    Case &H4 : st = lg(398)
                    Case &H5 : st = lg(399)

                    Case &H6 : EreignisNrELS = 179
                    Case &H7 : EreignisNrELS = 180

                End Select

            Case &H92

                ' Values 0, 4 and 6 give events 186, 185 and 178 without text. Every other value,
                ' including 1, 2, 3, 5 and 7, gives 189 with the "All transponders deleted" prefix
                ' and the marker.
                Select Case infV1

                    Case &H0 : EreignisNrELS = 186
                        LogNrELS = 0
                    Case &H4 : EreignisNrELS = 185
                        LogNrELS = 0
                    Case &H6 : EreignisNrELS = 178
                        LogNrELS = 0
                    Case Else
                        EreignisNrELS = 189
                        LogNrELS = 0
                        st = "All transponders deleted"
                        st = st & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H93

                EreignisNrELS = 34
                LogNrELS = 4
                Select Case infV1
                    ' Event 34 and log class 4 stay fixed. Values 0, 4 and 6 pick lg(403), lg(404)
                    ' and lg(405) after an arrow, and any other value gives the marker.
                    Case &H0 : st = "-> " & lg(403)
                    Case &H4 : st = "-> " & lg(404)
                    Case &H6 : st = "-> " & lg(405)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H94

                EreignisNrELS = 191
                LogNrELS = 4
                ' All eight values are listed and map onto lg(406) to lg(413), so infV1 = 2 gives
                ' lg(408). Event 191 and log class 4 stay fixed.
                Select Case infV1
                    Case &H0 : st = lg(406)
                    Case &H1 : st = lg(407)
                    Case &H2 : st = lg(408)
                    Case &H3 : st = lg(409)
                    Case &H4 : st = lg(410)
                    Case &H5 : st = lg(411)
                    Case &H6 : st = lg(412)
                    Case &H7 : st = lg(413)
                End Select

            Case &H95

                EreignisNrELS = 170
                LogNrELS = 4

                ' isG devices show the type and only the first eight serial hex digits, and all
                ' other devices show all fourteen. Example: with the bytes 0C and 01 to 07, isG
                ' gives "0C.01020304" and other devices give "0C.01020304050607".
                If isG Then
                    st = StammTyp & "." & Mid(StammSNr, 1, 8)
                Else
                    st = StammTyp & "." & StammSNr
                End If
                If Not infV1 = 0 Then st = Format2(st, using2I("<Undef. info value: #.#>", buf1, infV1))

            Case &H96

                EreignisNrELS = 189
                LogNrELS = 0

                st = lg(414)
                Select Case infV1
                    Case &H0
                    Case &H1 : st = st & ": " & lg(449)
                    Case &H2 : st = st & ": " & lg(450)
                    Case &H3 : st = st & ": " & lg(451)
                    Case &H4 : st = st & ": " & lg(452)
                    Case &H5
                        ' Left(StammTyp & StammSNr, 8) takes buf(7) to buf(10), and
                        ' Right(StammSNr, 8) takes buf(11) to buf(14). Each group is passed to
                        ' MIFARE1.valH8ILoHi, and the two integers fill the two markers of
                        ' lg(453).
                        Dim tx1 As Integer = MIFARE1.valH8ILoHi(Left(StammTyp & StammSNr, 8))
                        Dim tx2 As Integer = MIFARE1.valH8ILoHi(Right(StammSNr, 8))
                        st = st & ": " & using2I(lg(453), tx1, tx2)
                    Case Else : st = st & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H9A

                EreignisNrELS = 37
                LogNrELS = 0

                ' infV1 acts as a three-bit mask: bit 0 adds lg(415), bit 1 adds lg(416) and bit 2
                ' adds lg(417), joined by " / ". Example: 6 gives lg(416) & " / " & lg(417). Value
                ' 0 gives the marker.
                Select Case infV1
                    Case &H1 : st = lg(415)
                    Case &H2 : st = lg(416)
                    Case &H3 : st = lg(415) & " / " & lg(416)
                    Case &H4 : st = lg(417)
                    Case &H5 : st = lg(415) & " / " & lg(417)
                    Case &H6 : st = lg(416) & " / " & lg(417)
                    Case &H7 : st = lg(415) & " / " & lg(416) & " / " & lg(417)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H9C

                st = lg(461) & ": "
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case infV1
                    Case &H0 : st = st & lg(462)
                    Case &H1 : st = st & lg(463)
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &H9D

                EreignisNrELS = 27
                LogNrELS = 4

                Select Case infV1

                    Case &H0

                        ' Three bytes, buf(12) to buf(14), and the digits "00" form eight hex
                        ' digits for MIFARE1.valH8DLoHi_UInt. Its result times 5 is the minute
                        ' count for Build_GU. Example: a result of 1000 gives 5000 minutes, which
                        ' is 1970-01-04 11:20 UTC before the local shift. A result of 0 shows
                        ' 01.01.1970 00:00.
                        Dim dtX As Date = Build_GU(MIFARE1.valH8DLoHi_UInt(hex0(buf(12), 2) & hex0(buf(13), 2) & hex0(buf(14), 2) & "00") * 5)
                        Dim st1 As String = dtX.ToString("dd.MM.yyyy HH:mm")
                        st = lg(418) & " -> " & st1

                        Select Case DeviceTyp2

                            ' Only device types "2E" and "2F" store the decoded date. Because
                            ' buf(12) to buf(14) also form the tail of StammSNr, only the first
                            ' eight hex digits (buf(8) to buf(11)) are passed as the serial.
                            ' erDatum goes along for the recency test and ST_T1.
                            Case "2E", "2F"

                                Set_ValidToData(StammTyp, Mid(StammSNr, 1, 8), dtX, erDatum)

                            Case Else

                        End Select

                    Case &H1 : st = lg(464)
                    Case &H2 : st = lg(465)
                    Case &H4 : st = lg(466)
                    Case Else
                        st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &H9E

                EreignisNrELS = 27
                LogNrELS = 4

                ' 0x9E reports lg(419) for info value 0 under the same event 27 and log class 4 as
                ' 0x9D. Any other value gives the marker.
                If infV1 = 0 Then
                    st = lg(419)
                Else
                    st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End If

            Case &H9F

                st = lg(467) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                ' The lg(467) prefix is kept for values 0 to 2. The Case Else assigns st afresh,
                ' so the prefix is dropped and only the marker is returned.
                Select Case infV1
                    Case &H0 : st = st & lg(468)
                    Case &H1 : st = st & lg(469)
                    Case &H2 : st = st & lg(470)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HAA

                EreignisNrELS = 210
                LogNrELS = 3

                ' Values 0 to 4 map onto lg(487) to lg(491) with event 210 and log class 3, the
                ' same pair 0xD5 uses for its own texts.
                Select Case infV1
                    Case &H0 : st = lg(487)
                    Case &H1 : st = lg(488)
                    Case &H2 : st = lg(489)
                    Case &H3 : st = lg(490)
                    Case &H4 : st = lg(491)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HAB

                EreignisNrELS = 211
                LogNrELS = 3
                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HAC

                ' Values 1 to 3 give events 192, 196 and 194 with no text. 0xAD below gives 193,
                ' 197 and 195. Every other value, 0 included, gives 189 with a fixed prefix and
                ' the marker. Log class is 3 in each case.
                Select Case infV1
                    Case &H1 : EreignisNrELS = 192
                        LogNrELS = 3

                    Case &H2 : EreignisNrELS = 196
                        LogNrELS = 3

                    Case &H3 : EreignisNrELS = 194
                        LogNrELS = 3

                    Case Else : EreignisNrELS = 189
                        LogNrELS = 3
                        st = "Sabotagealarm: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HAD

                Select Case infV1
                    Case &H1 : EreignisNrELS = 193
                        LogNrELS = 3

                    Case &H2 : EreignisNrELS = 197
                        LogNrELS = 3

                    Case &H3 : EreignisNrELS = 195
                        LogNrELS = 3

                    Case Else : EreignisNrELS = 189
                        LogNrELS = 3
                        st = "Sabotagealarm done: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HB0

                EreignisNrELS = 40
                LogNrELS = 4

                ' Even values use lg(420) and odd values use lg(421), with infV1 \ 2 as the
                ' inserted number. Example: infV1 = 5 gives lg(421) filled with 2. All eight
                ' values are covered.
                Select Case infV1

                    Case &H0 : st = using1I(lg(420), 0)
                    Case &H1 : st = using1I(lg(421), 0)
                    Case &H2 : st = using1I(lg(420), 1)
                    Case &H3 : st = using1I(lg(421), 1)
                    Case &H4 : st = using1I(lg(420), 2)
                    Case &H5 : st = using1I(lg(421), 2)
                    Case &H6 : st = using1I(lg(420), 3)
                    Case &H7 : st = using1I(lg(421), 3)

                End Select

            Case &HB8

                EreignisNrELS = 17
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HB9

                EreignisNrELS = 16
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HBA

                EreignisNrELS = 23
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HC2

                ' Values 0 and 2 give event 199, and values 1 and 3 give event 1. Only value 3
                ' lowers the log class to 0. Values 2 and 3 add a text, and 0 and 1 leave it
                ' empty. The Case Else sets no numbers, so 256 and -1 remain.
                Select Case infV1
                    Case &H0 : EreignisNrELS = 199
                        LogNrELS = 4
                    Case &H1 : EreignisNrELS = 1
                        LogNrELS = 4
                    Case &H2 : st = lg(471) & "/" & lg(472)
                        EreignisNrELS = 199
                        LogNrELS = 4
                    Case &H3 : st = lg(471) & "/" & lg(472)
                        EreignisNrELS = 1
                        LogNrELS = 0
                    Case Else : st = "Date/time: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HC3

                EreignisNrELS = 190
                LogNrELS = 4

                Select Case infV1
                    Case &H0 : st = "-> " & lg(422)
                    Case &H1 : st = "-> " & lg(423)
                    Case Else : st = "Daylight saving time: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HC4

                ' Only values 0 and 7 set an event. Any other value returns the text with event
                ' 256 and log class -1 left from the defaults.
                Select Case infV1
                    Case &H0 : EreignisNrELS = 3
                        LogNrELS = 4
                    Case &H7 : EreignisNrELS = 169
                        LogNrELS = 0
                    Case Else : st = "Event handling ?: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HC6

                ' 0xC6 to 0xC9 pick the event number by device family: 208 when is6 is set, 207
                ' when is7 is set, and 206 otherwise, which covers is5 and unknown types.
                If is6 Then
                    EreignisNrELS = 208
                ElseIf is7 Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0

                Select Case infV1
                    Case &H0 : st = "RF Quality: None"
                    Case &H1 : st = "RF Quality: --"
                    Case &H2 : st = "RF Quality: +/-"
                    Case &H3 : st = "RF Quality: ++"
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HC7

                If is6 Then
                    EreignisNrELS = 208
                ElseIf is7 Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0

                Select Case infV1
                    ' The family label chosen at the start fills the marker in lg(473) or lg(474).
                    Case &H0 : st = using1S(lg(473), deviceLab)
                    Case &H1 : st = using1S(lg(474), deviceLab)

                    Case &H2 : st = "Mismatch desired/available Enddevices"
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HC8

                If is6 Then
                    EreignisNrELS = 208
                ElseIf is7 Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0

                If infV1 = 0 Then
                    st = lg(309)
                Else
                    st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End If

            Case &HC9

                If is6 Then
                    EreignisNrELS = 208
                ElseIf is7 Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0

                If infV1 = 0 Then
                    st = lg(310)
                Else
                    st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End If

            Case &HCA

                EreignisNrELS = 28
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HCB

                EreignisNrELS = 29
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HCC

                EreignisNrELS = 189
                LogNrELS = 0

                st = "System reseted: "
                ' The "System reseted" prefix stays in every case. Value 1 adds "-> MID", value 2
                ' adds "-> Prüfplatz/Software", and any other value adds the marker.
                Select Case infV1
                    Case &H1 : st = st & "-> MID"
                    Case &H2 : st = st & "-> Prüfplatz/Software"
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HCD

                EreignisNrELS = 41
                LogNrELS = 0

                Select Case infV1
                    Case &H0 : st = lg(424)
                    Case &H1 : st = lg(425)
                    Case &H2 : st = lg(426)
                    Case &H3 : st = lg(427)
                    Case &H4 : st = lg(428)
                    Case &H5 : st = lg(429)
                    Case &H6 : st = lg(430)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HCE

                EreignisNrELS = 145
                LogNrELS = 2

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HCF

                EreignisNrELS = 189
                LogNrELS = 0

                Select Case infV1
                    Case &H0 : st = "No ethernet link available"
                    Case &H1 : st = "Valid ethernet link established"
                    Case Else : st = "Ethernet communication: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HD0

                EreignisNrELS = 189
                LogNrELS = 0

                ' Values 1 to 3 give events 48, 49 and 52 with no text. All other values keep 189
                ' and get the "Power Reset" prefix and the marker.
                Select Case infV1
                    Case &H1 : EreignisNrELS = 48
                    Case &H2 : EreignisNrELS = 49
                    Case &H3 : EreignisNrELS = 52
                    Case Else : st = "Power Reset <?>: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HD2

                EreignisNrELS = 64
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HD3

                EreignisNrELS = 4
                LogNrELS = 0

                Select Case infV1

                    ' 0xD3 is one of the few types whose texts are fixed English strings rather
                    ' than lg entries. Values 0 to 5 each have a text, and 6 and 7 give the
                    ' marker.
                    Case &H0 : st = "Wrong Memory Access"
                    Case &H1 : st = "Maximum SPS-Runtime exeeded"
                    Case &H2 : st = "SPS argument out of range"
                    Case &H3 : st = "Unknown Command"
                    Case &H4 : st = "Wrong Parameter"
                    Case &H5 : st = "CRC32 wrong"

                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HD4

                EreignisNrELS = 189
                LogNrELS = 0

                ' The lg(475) prefix is kept for every value. Values 0 to 5 append lg(476) to
                ' lg(481), and 6 or 7 append the marker.
                st = lg(475) & ": "
                Select Case infV1

                    Case &H0 : st = st & lg(476)
                    Case &H1 : st = st & lg(477)
                    Case &H2 : st = st & lg(478)
                    Case &H3 : st = st & lg(479)
                    Case &H4 : st = st & lg(480)
                    Case &H5
                        st = st & lg(481)
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HD5

                EreignisNrELS = 210
                LogNrELS = 3
                Select Case infV1
                    Case &H0 : st = "RFNM (e.g. door open time expired)"
                    Case &H1 : st = "RFNM Input 1"
                    Case &H2 : st = "RFNM Input 2"

                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HD6

                EreignisNrELS = 0
                LogNrELS = 4

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HD7

                st = lg(482) & ": "
                EreignisNrELS = 190
                LogNrELS = 4

                Select Case infV1
                    ' Only info values 0 and 1 have texts, appended to the lg(482) prefix.
                    Case &H0 : st = st & "Knauf demontiert"
                    Case &H1 : st = st & "Knauf montiert"
                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HD8

                EreignisNrELS = 80
                LogNrELS = 4

                ' 0xD8 and 0xD9 both start from a fixed text and append the marker after ": " only
                ' for non-zero info values. They differ in event number (80 and 189) and log class
                ' (4 and 0).
                st = "+Alarm acknowledgment <RFNM>"
                If Not infV1 = 0 Then st = st & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HD9

                EreignisNrELS = 189
                LogNrELS = 0

                st = "Alarm acknowledgment (Output) <RFNM>"
                If Not infV1 = 0 Then st = st & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HDA

                EreignisNrELS = 30
                LogNrELS = 0

                If Not infV1 = 0 Then st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HDB

                EreignisNrELS = 189
                LogNrELS = 0

                st = "Feature-Unlock: "
                Select Case infV1

                    ' 0xDB uses infV0, the low five bits of buf(2), shown as four hex digits, and
                    ' the first four hex digits of StammSNr, which are buf(8) and buf(9). Reset
                    ' prints the serial part first, and set prints the reverse. Example: buf(2) =
                    ' &H23 gives infV1 = 1 and infV0 = 3, so the text is "Flags set: 0003 -> "
                    ' followed by those digits.
                    Case &H0 : st = st & using2S("Flags reseted: # -> #", Mid(StammSNr, 1, 4), hex0(infV0, 4))
                    Case &H1 : st = st & using2S("Flags set: # -> #", hex0(infV0, 4), Mid(StammSNr, 1, 4))

                    Case Else : st = st & using1I("<Undef. info value: #>", infV1)

                End Select

            Case &HDC

                EreignisNrELS = 18
                LogNrELS = 0

                ' Value 0 and value 1 build the same hyphenated text, and value 1 adds lg(1) at
                ' the end. Values 2 to 4 name battery data parts 0 to 2, and the others give a
                ' one-number marker.
                Select Case infV1

                    Case &H0 : st = " -> " & lg(431) & "-" & lg(432)
                    Case &H1 : st = " -> " & lg(431) & "-" & lg(432) & "-" & lg(1)
                    Case &H2 : st = using1I("Backup (battery data part #)", 0)
                    Case &H3 : st = using1I("Backup (battery data part #)", 1)
                    Case &H4 : st = using1I("Backup (battery data part #)", 2)

                    Case Else : st = using1I("<Undef. info value: #>", infV1)

                End Select

            Case &HDD

                EreignisNrELS = 19
                LogNrELS = 0

                Select Case infV1

                    ' lg(291) is filled with infV1 itself for values 0 to 3. Only value 0 adds
                    ' lg(433) in parentheses.
                    Case &H0 : st = using1I(lg(291), 0)
                        st = st & " (" & lg(433) & ")"
                    Case &H1 : st = using1I(lg(291), 1)
                    Case &H2 : st = using1I(lg(291), 2)
                    Case &H3 : st = using1I(lg(291), 3)
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HDE

                st = "SF1-" & lg(434) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim s1 As String = FUNCTIONS1.DelHdLR(lg(435))
                Dim s2 As String = FUNCTIONS1.DelHdLR(lg(436))
                Dim s3 As String = lg(437)
                ' infV1 acts as a three-bit mask: bit 0 adds s1, bit 1 adds s2 and bit 2 adds s3,
                ' joined by ", ". Example: 3 gives "SF1-" & lg(434) & ": " & s1 & ", " & s2. Value
                ' 0 gives only the marker, without the prefix. s1 and s2 pass through DelHdLR and
                ' s3 does not.
                Select Case infV1
                    Case &H1 : st = st & s1
                    Case &H2 : st = st & s2
                    Case &H3 : st = st & s1 & ", " & s2
                    Case &H4 : st = st & s3
                    Case &H5 : st = st & s1 & ", " & s3
                    Case &H6 : st = st & s2 & ", " & s3
                    Case &H7 : st = st & s1 & ", " & s2 & ", " & s3
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HDF

                st = "SF2-" & lg(434) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim s1 As String = FUNCTIONS1.DelHdLR(lg(375))
                Dim s2 As String = lg(438)
                Dim s3 As String = lg(439)
                ' This uses the same three-bit mask as 0xDE with different texts. Combinations
                ' that include s3 are joined with ": ", while the pair s1 and s2 (value 3) is
                ' joined with ", ".
                Select Case infV1
                    Case &H1 : st = st & s1
                    Case &H2 : st = st & s2
                    Case &H3 : st = st & s1 & ", " & s2
                    Case &H4 : st = st & s3
                    Case &H5 : st = st & s1 & ": " & s3
                    Case &H6 : st = st & s2 & ": " & s3
                    Case &H7 : st = st & s1 & ": " & s2 & ": " & s3
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HE0

                st = lg(440) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                ' Value 1 gives event 166 with log class 2 and an empty text, the same numbers as
                ' 0x5F value 1 on "2F" devices, but without any database write.
                Select Case infV1

                    Case &H0 : st = st & lg(441)
                    Case &H1 : EreignisNrELS = 166
                        LogNrELS = 2
                        st = ""

                    Case Else : st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End Select

            Case &HE1

                EreignisNrELS = 189
                LogNrELS = 0

                ' Info value 0 gives lg(443). Any other value gives a fixed English prefix and the
                ' marker. The event stays 189.
                If infV1 = 0 Then
                    st = lg(443)
                Else
                    st = "Black list read from transponder: "
                    st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End If

            Case &HE2

                EreignisNrELS = 30
                LogNrELS = 0

                ' The one-line If picks lg(292) for 0 and the prefixed marker otherwise. 0xE3 to
                ' 0xE5 below follow the same form.
                If infV1 = 0 Then st = lg(292) Else st = "Couple time changed: " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HE3

                EreignisNrELS = 190
                LogNrELS = 4

                If infV1 = 0 Then st = Format2(lg(444), lg(318)) Else st = "Signaling activated: " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HE4

                EreignisNrELS = 190
                LogNrELS = 4

                If infV1 = 0 Then st = Format2(lg(444), lg(346)) Else st = "Signaling deactivated: " & ": " & using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HE5

                EreignisNrELS = 21
                LogNrELS = 0

                If infV1 = 0 Then st = lg(295) & ".!" Else st = using2I("<Undef. info value: #.#>", buf1, infV1)

            Case &HE6

                st = "SF3-" & lg(434) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim s1 As String = lg(445)
                Dim s2 As String = lg(146)
                Dim s3 As String = lg(446)
                ' This uses the same three-bit mask as 0xDE, with lg(445), lg(146) and lg(446)
                ' joined by ", ", and value 0 gives only the marker.
                Select Case infV1
                    Case &H1 : st = st & s1
                    Case &H2 : st = st & s2
                    Case &H3 : st = st & s1 & ", " & s2
                    Case &H4 : st = st & s3
                    Case &H5 : st = st & s1 & ", " & s3
                    Case &H6 : st = st & s2 & ", " & s3
                    Case &H7 : st = st & s1 & ", " & s2 & ", " & s3
                    Case Else : st = using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HE7
                EreignisNrELS = 189
                LogNrELS = 0

                ' Only info value 0 switches the event to 30 with lg(296). Other values keep 189
                ' with a prefix and the marker. 0xE8 and 0xE9 below do the same with value 7
                ' instead.
                If infV1 = 0 Then
                    EreignisNrELS = 30
                    st = lg(296)
                Else : st = "Object-ID changed: "
                    st = st & using2I("<Undef. info value: #.#>", buf1, infV1)
                End If

            Case &HE8

                EreignisNrELS = 189
                LogNrELS = 0

                Select Case infV1

                    ' Value 0 keeps event 189 with a fixed text, value 7 switches to event 30 with
                    ' lg(297), and any other value adds the marker to the "Device-ID changed"
                    ' prefix.
                    Case &H0 : st = "Device-ID reader changed"
                    Case &H7 : EreignisNrELS = 30
                        st = lg(297)
                    Case Else : st = "Device-ID changed: "

                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HE9

                EreignisNrELS = 189
                LogNrELS = 0
                Select Case infV1

                    Case &H0 : st = "Area-ID reader changed"
                    Case &H7 : EreignisNrELS = 30
                        st = lg(298)
                    Case Else : st = "Area-ID changed: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HEB

                st = "Login/Logout: PC/Netbook: "
                LogNrELS = 4

                ' Log class is 4 for every value. Values 2 to 5 replace the prefix with an AddHdLR
                ' text, with events 68 for 2 and 3 and 70 for 4 and 5. Values 0, 1, 6 and 7 keep
                ' the prefix, get the marker and use event 189.
                Select Case infV1

                    Case &H2 : EreignisNrELS = 68
                        st = AddHdLR("OK")
                    Case &H3 : EreignisNrELS = 68
                        st = AddHdLR("NOT OK.!")
                    Case &H4 : EreignisNrELS = 70
                        st = AddHdLR(lg(194))
                    Case &H5 : EreignisNrELS = 70
                        st = AddHdLR("Timeout")

                    Case Else : EreignisNrELS = 189
                        LogNrELS = 4
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HED

                ' Urlaubstage, Zeitzonen, Tagespläne programmieren

                LogNrELS = 0

                ' Values 1 and 2 give events 171 and 188 with no text, and value 4 gives 299 with
                ' a fixed text. Any other value gives 189 with the prefix and the marker.
                Select Case infV1

                    Case &H1 : EreignisNrELS = 171
                    Case &H2 : EreignisNrELS = 188
                    Case &H4 : st = "Zeitzonen-Tagespläne programmiert"
                        EreignisNrELS = 299

                    Case Else : EreignisNrELS = 189
                        LogNrELS = 0
                        st = "Vacations, timezones, dayplans programmed: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            Case &HEE

                '  und löschen...

                EreignisNrELS = 189
                LogNrELS = 0

                ' Value 1 switches to event 172 with an empty text. Values 2 and 4 keep 189 and
                ' show lg(447) or lg(448). All others add the marker to the fixed prefix.
                Select Case infV1

                    Case &H1 : EreignisNrELS = 172
                    Case &H2 : st = lg(447)
                    Case &H4 : st = lg(448)
                    Case Else : st = "Vacations, timezones, dayplans deleted: "
                        st = st & using2I("<Undef. info value: #.#>", buf1, infV1)

                End Select

            ' Record types with no Case above keep event 256 and log class -1, and their text
            ' carries the raw type and info value.
            Case Else : st = "0x" & hex0(buf1, 2) & "-" & CStr(infV1)

        End Select

        ' Every path that reaches this point returns st, which may be empty even when a valid
        ' event number was set.
        EreignisTextMF = st

    End Function

End Module
