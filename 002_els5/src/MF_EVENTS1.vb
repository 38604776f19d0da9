' Decodes one raw device event record into a log text, an ELS event number and a log level, and
' keeps a card's validity end date in quadalin.Stamms in step with certain records. EreignisTextMF
' works out the device family from DeviceTyp2 and splits the info byte into an info type and a
' three-bit InfoInfo value. It reads the card type and serial from fixed byte positions and picks
' texts and numbers through a large Select on the info type. For info type 157 on devices 2E and
' 2F it decodes a date with Build_GU and passes it to Set_ValidToData, which updates ST_T1 and
' ST_T2 for the card's Stamms row. Info type &H5F on device 2F reads that same ST_T2 back for
' display or resets it to the 1970 base date, so these branches share that column and a card key
' built from the first eight serial characters.
Option Strict Off
Option Explicit On

Module MF_EVENTS1

    ''' <summary>
    ''' Category codes run 0 to 4 in the order system, access, denied, alarm, other; changing a
    ''' value changes the meaning of any category already stored under it.
    ''' </summary>
    Public Const EVENT_SYSTEM = 0
    Public Const EVENT_ACCESS = 1
    Public Const EVENT_DENIED = 2
    Public Const EVENT_ALARM = 3
    Public Const EVENT_OTHER = 4       'EVENT_xxx: Werte für elsTransfer-Tabelle verwenden


    Public evt As Byte()

    ''' <summary>
    ''' Turns a minute count since 1970-01-01 00:00 into a DateTime. A count of zero or below
    ''' returns the bare 1970 base; a positive count is added as minutes and then converted with
    ''' ToLocalTime. The base has DateTimeKind.Unspecified, so ToLocalTime treats the sum as UTC,
    ''' which means the minutes count as UTC minutes. Example: mx = 90 gives 1970-01-01 01:30 UTC,
    ''' returned in the local zone.
    ''' </summary>
    Private Function Build_GU(ByVal mx As Double) As DateTime

        Dim tDate As DateTime
        Dim tBase As DateTime

        tBase = New DateTime(1970, 1, 1, 0, 0, 0)
        ' GU: 1970-01-01 00:00:00
        If (mx <= 0) Then
            ' The base is returned without ToLocalTime, so a non-positive count gives the fixed
            ' value 1970-01-01 00:00:00 in every time zone. The &H5F branch of EreignisTextMF
            ' writes this same literal into ST_T2 when it clears a card's date.
            tDate = tBase
        Else
            ' The minute count is added to the 1970 base before the local conversion. A count that
            ' goes past DateTime.MaxValue makes AddMinutes throw.
            tDate = tBase.AddMinutes(mx)
            tDate = tDate.ToLocalTime()
        End If

        Build_GU = tDate

    End Function

    ''' <summary>
    ''' Writes the key validity for card type 0C into quadalin.Stamms: ST_T1 gets the event time
    ''' erDatum and ST_T2 gets dtGUbis. Nothing is written unless PRO_TRSMODE_INTELLIGENT is set,
    ''' tTyp2 is exactly "0C" and Get_StammInfo succeeds for this type and serial.
    ''' </summary>
    Private Sub Set_ValidToData(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal dtGUbis As DateTime, ByVal erDatum As String)

        Dim kunr As String
        Dim ident As String

        Dim StammNr As Integer

        Dim Nachname As String
        Dim Vorname As String
        Dim Firma As String
        Dim Sperre As Boolean
        Dim DeviceTypeGrp As Integer

        Dim sec As Integer

        Dim IsCritical As Boolean

        Dim tST_T1 As String
        Dim tST_T2 As String

        Dim aCmd As String

        Dim IsOk As Boolean


        ' Both the mode flag and the card type text must match before anything is looked up. The
        ' comparison is an exact string test, so text differing only in case or spacing does not
        ' match.
        If (PRO_TRSMODE_INTELLIGENT AndAlso (tTyp2 = "0C")) Then

            ' Both tTyp2 and tSNr8 go through AddHk before Get_StammInfo, so the lookup receives
            ' them in that form and not as raw text.
            kunr = AddHk(tTyp2)
            ident = AddHk(tSNr8)
            Nachname = ""
            Vorname = ""
            Firma = ""
            ' Nachname, Vorname and Firma are cleared so that Get_StammInfo starts from empty
            ' text. Of its ByRef outputs, only StammNr is used afterwards, as the key of the
            ' update.
            If (Get_StammInfo(erDatum, kunr, ident, StammNr, Nachname, Vorname, Firma, Sperre, DeviceTypeGrp)) Then

                ' IsCritical is True only when SelectSecondsToNow(erDatum) returns 0 to 19.
                ' Example: 5 makes the update unconditional, while 20, 3600 or any negative value
                ' fall to the guarded form below.
                sec = SelectSecondsToNow(erDatum)
                IsCritical = ((sec >= 0) And (sec < 20))        ' TRUE: "..._T2-Eintragung" sollte auf jeden Fall gemacht werden

                ' dtGUbis passes through DATE_CHK.DateToDateTimeDB and then Convert_DateTime,
                ' while erDatum goes straight to Convert_DateTime. The same tST_T2 text is both
                ' stored and used in the guard of the non-critical where clause, so the comparison
                ' and the stored value have the same form.
                tST_T2 = DATE_CHK.DateToDateTimeDB(dtGUbis)
                tST_T1 = Convert_DateTime(erDatum)
                tST_T2 = Convert_DateTime(tST_T2)
                ' The statement is assembled from # templates: using1S puts in the table name, and
                ' the two # marks of the set list take tST_T1 and tST_T2 in that order.
                aCmd = using1S("update # set ", "quadalin.Stamms")
                aCmd = aCmd & using2S("ST_T1=#, ST_T2=# ", tST_T1, tST_T2)
                ' A critical event overwrites ST_T1 and ST_T2 whatever is stored. Otherwise the
                ' row changes only when ST_T2 is null or earlier than the new value, so an older
                ' record processed later cannot move the stored end date backwards. If the stored
                ' ST_T2 is later, the row, including ST_T1, stays as it is.
                If (IsCritical) Then
                    aCmd = aCmd & using1I("where StammNr=#", StammNr)
                Else
                    ' StammNr goes in as text through CStr here because using2S takes strings,
                    ' whereas the critical branch passes it to using1I as an integer.
                    aCmd = aCmd & using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))", CStr(StammNr), tST_T2)
                End If
                SQL_ExecUpdateStatement("", "", "", aCmd, 100, IsOk, "", -1, False)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Builds the log text for one device record and returns the ELS event number and log level
    ''' through EreignisNrELS and LogNrELS. buf(1) selects the event, buf(2) carries its detail, and
    ''' buf(7) to buf(14) carry the card type and serial. DeviceTyp2 picks the device family. Some
    ''' records also read or write quadalin.Stamms: InfoTyp &amp;H5F on device type 2F, and InfoTyp
    ''' 157 on 2E or 2F. Calling this is therefore not free of side effects.
    ''' </summary>
    Function EreignisTextMF(ByVal buf() As Byte, ByVal DeviceTyp2 As String, ByRef EreignisNrELS As Integer, ByRef LogNrELS As Integer, ByVal erDatum As String) As String

        Dim CardTyp As String
        Dim CardSNr As String
        Dim dummy As Boolean

        Dim ts As String

        Dim IsPro As Boolean
        Dim IsAcc As Boolean
        Dim IsG As Boolean

        Dim DOM_ADR As Boolean

        Dim DevText As String

        Dim Ereignis As String

        Dim InfoTyp As Integer
        Dim InfoInfo As Integer

        Dim ix As Integer
        Dim IxFk As Integer

        Dim IsOk As Boolean
        Dim aCmd As String
        Dim aWhere As String
        Dim tst_t2 As String

        Dim dtFrom As DateTime
        Dim tDate As DateTime
        Dim SLM As String

        Dim dtb_text As String

        '20091208:
        IsPro = Mid(DeviceTyp2, 1, 1) = "5"
        ' The family comes from the first character of DeviceTyp2: 5 is Pro/Protector, 6 is
        ' AccessManager and 7 is Guardian. An empty DeviceTyp2 matches none of them.
        IsAcc = Mid(DeviceTyp2, 1, 1) = "6"
        IsG = Mid(DeviceTyp2, 1, 1) = "7"

        ' The fixed code list is tried only when none of the three prefixes matched, so afterwards
        ' at most one of IsPro, IsAcc and IsG is True. DOM_ADR is set nowhere else and stays False
        ' for 5x, 6x and 7x codes. Example: "2E" sets DOM_ADR and IsAcc, "48" sets DOM_ADR and
        ' IsPro, and "31" sets nothing.
        If Not (IsPro Or IsAcc Or IsG) Then
            Select Case DeviceTyp2
                Case "24", "26", "2D", "2E", "2F"
                    DOM_ADR = True
                    IsAcc = True

                Case "48", "28", "29"
                    DOM_ADR = True
                    IsPro = True

            End Select
        End If

        ' Guardian is tested first, but at most one flag can be True, so the order does not change
        ' the result. A code outside every list ends as "Device". DevText is read only by info
        ' type 199.
        If (IsG) Then
            DevText = "Guardian"
        ElseIf IsPro Then
            DevText = "Pro/Protector"
        ElseIf IsAcc Then
            DevText = "AccessManager"
        Else
            DevText = "Device"
        End If

        ' buf(1) is the info type that drives the large Select below. buf(2) packs two fields:
        ' IxFk is its low five bits and InfoInfo its top three bits, taken by integer division by
        ' 32. Example: buf(2) = &H47 (71) gives IxFk = 7 and InfoInfo = 2. A byte is at most 255,
        ' so InfoInfo is always 0 to 7, and sub-selects that list all eight values cover every
        ' input.
        InfoTyp = buf(1)
        InfoInfo = buf(2)
        IxFk = InfoInfo And &H1F
        InfoInfo = InfoInfo \ 32
        ' These defaults apply to anything a branch does not set: event 256, level -1 and empty
        ' text. Branches that set only the number and level, such as several InfoInfo values of
        ' 144 or 208, therefore return empty text.
        EreignisNrELS = 256
        LogNrELS = -1
        Ereignis = ""

        ' CardTyp is buf(7) as two hex characters, and CardSNr joins buf(8) to buf(14) the same
        ' way, fourteen characters in all. buf therefore needs at least fifteen elements or
        ' indexing throws, even for info types that ignore the card fields. Example: buf(7) = &H0C
        ' and buf(8..14) = 01 02 03 04 05 06 07 give "0C" and "01020304050607".
        CardTyp = hex0(buf(7), 2)
        CardSNr = ""
        For ix = 8 To 14
            CardSNr = CardSNr & hex0(buf(ix), 2)
        Next ix

        ' Each Case sets EreignisNrELS, LogNrELS and Ereignis for one info type. Nested selects on
        ' InfoInfo pick the text and sometimes override the number or the level.
        Select Case InfoTyp

            ' Info types 1 to 4 share one shape: a fixed event number from 96 to 99, level 4, and
            ' LG(283) for InfoInfo 0 or LG(280) for 1. The other six values get the generic
            ' undefined-value text built from both numbers.
            Case 1
                EreignisNrELS = 96 'PowerOnReset (ResetSourceERR: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(283)
                    Case 1
                        Ereignis = LG(280)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 2
                EreignisNrELS = 97 'PowerOnReset (ResetSourceConfig: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(283)
                    Case 1
                        Ereignis = LG(280)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 3
                EreignisNrELS = 98 'PowerOnReset (ResetSourceRFtimeOut: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(283)
                    Case 1
                        Ereignis = LG(280)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 4
                EreignisNrELS = 99 'PowerOnReset (ResetSourceRTC: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(283)
                    Case 1
                        Ereignis = LG(280)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 33 to 36 repeat that shape, with event numbers 100 to 103 and texts LG(1619)
            ' and LG(1620).
            Case 33
                EreignisNrELS = 100 'PowerOnReset (ResetSourceWDOG: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1619)
                    Case 1
                        Ereignis = LG(1620)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 34
                EreignisNrELS = 101 'PowerOnReset (Not defined 1: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1619)
                    Case 1
                        Ereignis = LG(1620)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 35
                EreignisNrELS = 102 'PowerOnReset (Not defined 2: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1619)
                    Case 1
                        Ereignis = LG(1620)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 36
                EreignisNrELS = 103 'PowerOnReset (Not defined 3: Not Defined)
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1619)
                    Case 1
                        Ereignis = LG(1620)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' &H5F (95) is decoded only for device type "2F". Any other device takes the Else
            ' path, which returns at once with event 256, the hex code text and LogNrELS still at
            ' -1. That is the same result as an unknown info type.
            Case &H5F                                'Watchdog
                If (DeviceTyp2 = "2F") Then
                    EreignisNrELS = 27 'Watchdog
                    LogNrELS = 4

                    Select Case InfoInfo
                        ' pause(100) is called before the stored ST_T2 for this card is looked up.
                        ' The key is TransponderTyp = CardTyp and TransponderSNr = the first eight
                        ' characters of CardSNr, that is buf(8) to buf(11). Info type 157 writes
                        ' the same column through Set_ValidToData, passing the same eight
                        ' characters.
                        Case 0
                            pause(100)
                            aWhere = "where TransponderTyp=" & AddHk(CardTyp) & " and TransponderSNr=" & AddHk(Mid$(CardSNr, 1, 8))
                            tst_t2 = Get_Field("quadalin.Stamms", "ST_T2", aWhere, dummy, False)
                            ' A result shorter than 19 characters, including an empty one, counts
                            ' as no usable date: the event becomes 299 and Ereignis stays empty.
                            ' The 1970 literal written by InfoInfo 1 is itself 19 characters long,
                            ' so a cleared date passes this test.
                            If (tst_t2.Length < 19) Then
                                EreignisNrELS = 299
                            Else
                                ' The database text is parsed by DateTimeDBToDate and shown as
                                ' dd.MM.yyyy HH:mm between tildes after LG(1705), the same prefix
                                ' that info type 157 uses for its decoded date.
                                tDate = DateTimeDBToDate(tst_t2)
                                dtb_text = tDate.ToString("dd.MM.yyyy HH:mm")
                                Ereignis = LG(1705) & " -> ~" & dtb_text & "~"
                            End If
                        ' InfoInfo 1 clears the card's date by writing the 1970 base into ST_T2
                        ' for every Stamms row that matches the type and the eight-character
                        ' serial. It then reports event 166 at level 2 with no text. After this
                        ' reset, a later non-critical Set_ValidToData call carrying a later date
                        ' passes its ST_T2 < guard.
                        Case 1
                            aWhere = "where TransponderTyp=" & AddHk(CardTyp) & " and TransponderSNr=" & AddHk(Mid$(CardSNr, 1, 8))
                            aCmd = "update quadalin.Stamms set ST_T2 = " & AddHk("1970-01-01 00:00:00") & " " & aWhere
                            SQL_ExecUpdateStatement("quadalin.Stamms", "", "", aCmd, 0, IsOk, "", -1, True)
                            EreignisNrELS = 166 'Wachtelbeschluss, RFnm-Event ausfiltern
                            LogNrELS = 2
                            Ereignis = ""
                        ' InfoInfo 2 yields event 298 at level 1 with empty text and touches no
                        ' table.
                        Case 2
                            EreignisNrELS = 298 ' Wachtelbeschluss, RFnm-Event gesetzt, aber nicht geloggt
                            LogNrELS = 1
                            Ereignis = ""
                        ' Values 3 to 7 fall back to event 256 with the hex code text, but
                        ' LogNrELS keeps the 4 set above, unlike the path for devices other than
                        ' "2F".
                        Case Else
                            EreignisNrELS = 256
                            Ereignis = "0x" & hex0(InfoTyp, 2) & "-" & CStr(InfoInfo)
                    End Select
                Else
                    EreignisNrELS = 256
                    Ereignis = "0x" & hex0(InfoTyp, 2) & "-" & CStr(InfoInfo)
                    EreignisTextMF = Ereignis
                    Exit Function
                End If

            ' Info type 100 ignores InfoInfo. It reports event 22 at level 0, and Ereignis is
            ' CardTyp and CardSNr joined by Format2. The CardTyp code only feeds SLM, a German
            ' explanation that reaches the text only when DO_DEBUGMODE is set.
            Case 100
                ts = Format2(CardTyp, CardSNr)
                EreignisNrELS = 22
                LogNrELS = 0
                ' SLM is first set for any CardTyp below 16 and may then be overridden by a
                ' specific code. For values of 16 and above, the matching code fills SLM, or Case
                ' Else clears it to "". Example: "01" ends with the VEEPROM text, "05" keeps the
                ' generic text from this line, and "9A" ends as "".
                If (valHexStrI(CardTyp) < 16) Then
                    SLM = "Watchdog ausgelöst"
                End If

                Select Case CardTyp
                    Case "01"                 'Kartentyp/Fehlercode: 01
                        SLM = "Watchdog ausgelöst -> Problem mit VEEPROM"

                    Case "10"                        'IN_MIFARE aktuell
                        SLM = "Aktuell gemessene Spg. und Temp. des Batteriemanagements"

                    Case "11"                'Batteriemanagement-Status aktuell
                        SLM = "Aktueller Status des Batteriemanagements"

                    Case "12"                 'IN_MIFARE letzte(r) Temperatur-Werte (Fehler)
                        SLM = "Letzten Spannungs-/Temperaturwerte"
                    Case "13"                    'IN_MIFARE letzte(r) Temperatur-Werte
                        SLM = "Letzten Spannungs-/Temperaturwerte"
                    Case "14"                    'IN_MIFARE erste 2 Bytes Spg.
                        SLM = "Weitere Daten des Batteriemanagements"
                    Case "15"                    'IN_MIFARE falscher Temperatur Wert
                        SLM = "Falscher Temperaturwert erfasst"
                    Case "16"                    'IN_MIFARE falscher Spannungs Wert
                        SLM = "Falscher Spannungswert erfast"

                    Case "17"                    'IN_MIFARE erste 3 Bytes Spg.
                        SLM = "Weitere Daten des Batteriemanagements"
                    Case "18"                    'IN_MIFARE zweiten 2 Bytes Spg.
                        SLM = "Weitere Daten des Batteriemanagements"

                    Case "20"              'Gerätelaufzeit
                        SLM = "System war eine bestimmte Zeit lang wach"
                    Case "21"                  'Max. Wachzeit
                        SLM = "Max. Wachzeit des Systems wurde überschritten"

                    Case "30"                  'SignalIst
                        SLM = "Es gab ein Problem mit der Signalisierung"

                    Case "40"                      'SysTime
                        SLM = "Datum/Uhrzeit setzte sich auf einen Default-Wert zurück"

                    Case "50"                     ' call ReportStatistic()
                        SLM = "Anzahl der Systemstarts etc. wurde weg geschrieben"

                    Case "60"                         'Watchdog
                        SLM = "Der Watchdog des Systems hat ausgelöst"

                    Case "70"
                        SLM = "Problem beim Auskuppeln"

                    Case "71"
                        SLM = "Problem beim Einkuppeln"

                    Case "74"                     'I²C -> Ampel rot
                        SLM = "Problem mit der Sich.-schaltung bei den Kuppelbefehlen"

                    Case "75"                     'I²C
                        SLM = "Komm.-problem über I²C " &
                             "z.B. mit der Sich.-schaltung"

                    Case "76"                     'TMPERM
                        SLM = "Events mit Motordaten beim Dauertest für " &
                             "die Kupplung"

                    Case "80"
                        SLM = "Event, Update/Reset der FW-Datenbank"

                    Case "81"                     'TRSTYP_DDOEXC, TRSTYP_RSTCLR
                        SLM = "E_SERVICE_FW_REFLASH"

                    Case Else
                        If valHexStrI(CardTyp) >= 16 Then SLM = ""
                End Select

                ' In debug mode, StringMaxChars cuts the combined code pair and SLM text to 80
                ' characters. Without debug mode only the code pair is logged.
                If (DO_DEBUGMODE) Then
                    Ereignis = StringMaxChars(Format2(ts, SLM), 80)
                Else
                    Ereignis = ts
                End If

            ' &H6D and &H6F give events 218 and 219 at levels 3 and 4. Only InfoInfo 1 and 2 have
            ' texts, so 0 and 3 to 7 produce the undefined-value text.
            Case &H6D
                EreignisNrELS = 218 'SafeErrorMessage
                LogNrELS = 3
                Select Case InfoInfo
                    Case 1
                        Ereignis = LG(1349)
                    Case 2
                        Ereignis = LG(1350)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case &H6F
                EreignisNrELS = 219 'SafeErrorReset
                LogNrELS = 4
                Select Case InfoInfo
                    Case 1
                        Ereignis = LG(1351)
                    Case 2
                        Ereignis = LG(1352)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Types 114 and 115, like several later single-meaning types, keep an empty text for
            ' InfoInfo 0 and show the undefined-value text for any other value. The event number
            ' alone describes the event.
            Case 114  'WD_EXTRST
                EreignisNrELS = 221 'Watchdog - Zurücksetzen durch RTC.. (EXTERNAL_RST), eigener LG-Text ist noch nötig...
                LogNrELS = 3
                ' System-Event, Kunden-Massnahmen aber erforderlich...
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 115   'WD_MEMACCESS
                EreignisNrELS = 15 'Watchdog
                LogNrELS = 4
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' All eight InfoInfo values have a text, LG(1621) to LG(1628).
            Case 116  'WD_SPSJOUR
                EreignisNrELS = 39 'Watchdog
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1621)
                    Case 1
                        Ereignis = LG(1622)
                    Case 2
                        Ereignis = LG(1623)
                    Case 3
                        Ereignis = LG(1624)
                    Case 4
                        Ereignis = LG(1625)
                    Case 5
                        Ereignis = LG(1626)
                    Case 6
                        Ereignis = LG(1627)
                    Case 7
                        Ereignis = LG(1628)
                End Select

            ' Types 117 and 118 encode two things in InfoInfo. Even values enable and odd values
            ' disable the relay: events 176/183 for 117 and 177/184 for 118. InfoInfo \ 2 picks
            ' the reason text: LG(1629), LG(523), LG(119), or LG(1232) with " / RFNM". Example:
            ' InfoInfo 5 gives event 183 with "(" & LG(119) & ")".
            Case 117
                Select Case InfoInfo
                    Case 0
                        EreignisNrELS = 176 'AutomaticEnable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(1629) & ")"
                    Case 1
                        EreignisNrELS = 183 'AutomaticDisable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(1629) & ")"
                    Case 2
                        EreignisNrELS = 176 'AutomaticEnable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(523) & ")"
                    Case 3
                        EreignisNrELS = 183 'AutomaticDisable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(523) & ")"
                    Case 4
                        EreignisNrELS = 176 'AutomaticEnable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(119) & ")"
                    Case 5
                        EreignisNrELS = 183 'AutomaticDisable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(119) & ")"
                    Case 6
                        EreignisNrELS = 176 'AutomaticEnable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(1232) & " / RFNM)"
                    Case 7
                        EreignisNrELS = 183 'AutomaticDisable Relay1
                        LogNrELS = 0
                        Ereignis = "(" & LG(1232) & " / RFNM)"

                    Case Else
                        Ereignis = "Set period (permanent) mode: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            Case 118
                Select Case InfoInfo
                    Case 0
                        EreignisNrELS = 177 'AutomaticEnable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(1629) & ")"
                    Case 1
                        EreignisNrELS = 184 'AutomaticDisable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(1629) & ")"
                    Case 2
                        EreignisNrELS = 177 'AutomaticEnable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(523) & ")"
                    Case 3
                        EreignisNrELS = 184 'AutomaticDisable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(523) & ")"
                    Case 4
                        EreignisNrELS = 177 'AutomaticEnable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(119) & ")"
                    Case 5
                        EreignisNrELS = 184 'AutomaticDisable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(119) & ")"
                    Case 6
                        EreignisNrELS = 177 'AutomaticEnable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(1232) & " / RFNM)"
                    Case 7
                        EreignisNrELS = 184 'AutomaticDisable Relay2
                        LogNrELS = 0
                        Ereignis = "(" & LG(1232) & " / RFNM)"
                    Case Else
                        Ereignis = "Reset period (permanent) mode: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 119 keeps event 7 at level 0 for every value; only the text changes, assembled
            ' from several LG entries.
            Case 119
                EreignisNrELS = 7
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1630) &
                                      " (" & LG(523) & " + " &
                                      LG(1631) & ")"
                    Case 1
                        Ereignis = LG(1632)
                    Case 2
                        Ereignis = LG(1633) &
                                      " (-> 1. " & LG(523) & ")"
                    Case 3
                        Ereignis = LG(1633) &
                                      " (-> " & LG(1631) &
                                      " / " & LG(1264) & ")"
                    Case 4
                        Ereignis = Format2(LG(1634), LG(1635) & " / " & LG(523))
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)

                End Select

            ' Type 120 defaults to level 1, raises InfoInfo 1 to level 4, and lowers 4 and 5 to
            ' level 0. Values 3, 6 and 7 have no case and get the undefined-value text at level 1.
            Case 120
                EreignisNrELS = 8
                LogNrELS = 1
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1019) & " 1x " & LG(1636)
                    Case 1
                        Ereignis = LG(1019) & " 1x " & LG(1636) & " -> " & LG(1637)
                        LogNrELS = 4
                    Case 2
                        Ereignis = LG(249) & " -> " & LG(523)
                    Case 4
                        Ereignis = LG(1638) & " -> " & LG(523)
                        LogNrELS = 0
                    Case 5
                        Ereignis = LG(1638) & " -> " & LG(119)
                        LogNrELS = 0
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 121 lists all eight values, and the level depends on the value: 0 and 2 stay at
            ' 1; 1, 6 and 7 become 4; 3, 4 and 5 become 0. Even values end in LG(1639) and odd
            ' values in LG(1640).
            Case 121
                EreignisNrELS = 31
                LogNrELS = 1
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1019) & " 1x " & LG(1636) & " " &
                                        LG(1639) '"RFNM_CO"
                    Case 1
                        Ereignis = LG(1019) & " 1x " & LG(1636) & " " &
                                        LG(1640) '"RFNM_CO"
                        LogNrELS = 4
                    Case 2
                        Ereignis = LG(249) & " " & LG(1639)
                    Case 3
                        Ereignis = LG(249) & " " & LG(1640)
                        LogNrELS = 0
                    Case 4
                        Ereignis = LG(1638) & " " & LG(1639)
                        LogNrELS = 0
                    Case 5
                        Ereignis = LG(1638) & " " & LG(1640)
                        LogNrELS = 0
                    Case 6
                        Ereignis = LG(1019) & " 1x " & LG(1636) & " " &
                                       LG(1639) & " -> " & LG(1637)
                        LogNrELS = 4
                    Case 7
                        Ereignis = LG(1019) & " 1x " & LG(1636) & " " &
                                       LG(1640) & " -> " & LG(1637)
                        LogNrELS = 4
                End Select

            ' Type 122 starts at level 0, and each case sets its own level where needed: 0 and 1
            ' give 1, 2 gives 2, 4 and 5 keep 0, and the unlisted values 3, 6 and 7 give level 4.
            Case 122
                EreignisNrELS = 36 'CouplingState
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0
                        Ereignis = Format2(LG(1630), LG(1642))
                        LogNrELS = 1
                    Case 1
                        Ereignis = Format2(LG(1630), LG(1643))
                        LogNrELS = 1
                    Case 2
                        Ereignis = Format2(LG(1644), LG(1645) & " / " & LG(1646))     '"NOT IMPLEMENTED"
                        LogNrELS = 2
                    Case 4
                        Ereignis = LG(1647) '"MANUAL MODE" '"Manuell - Ein"
                    Case 5
                        Ereignis = LG(1638) & " -> " & LG(119)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                        LogNrELS = 4
                End Select

            ' Type 123 shares event 31 with type 121 but uses level 0, and has texts only for
            ' InfoInfo 0 to 2.
            Case 123
                EreignisNrELS = 31 'DoorCoupled ???
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1648)
                    Case 1
                        Ereignis = LG(1649)
                    Case 2
                        Ereignis = LG(1650)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Types 124 to 126 follow the empty-text pattern, with events 82, 80 and 83 at levels
            ' 3, 4 and 4.
            Case 124  'PW_TO_MODE
                EreignisNrELS = 82 'PW_TO_MODE
                LogNrELS = 3
                ' System-Event, Kunden-Massnahmen aber erforderlich...
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 125  'PW_CMEM_SETUP
                EreignisNrELS = 80 'PW_CMEM_SETUP
                LogNrELS = 4
                ' System-Event, Kunden-Massnahmen aber erforderlich...
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 126  'PW_SMEM_PARA
                EreignisNrELS = 83 'PW_CMEM_PARA
                LogNrELS = 4
                ' System-Event, Kunden-Massnahmen aber erforderlich...
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If


            ' For type 127, InfoInfo 0 is event 162 at level 1. Every other value, listed or not,
            ' becomes event 189 at level 0, and values 1 to 3 name their variant through nested
            ' Format2 calls.
            Case 127  'Note: ERR_ERRCMDSTREAM and ERR_ERRCMDCRC handled for COM_RFNM only!
                Select Case InfoInfo
                    Case 0
                        EreignisNrELS = 162 'CmdReceived "BatDoorOpenTime"
                        LogNrELS = 1
                        Ereignis = "(" & LG(1651) & " / RFNM)"
                    Case 1
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = Format2(LG(1652), Format2(LG(1639), LG(1653))) 'COM_RFNM
                    Case 2
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = Format2(LG(1652), Format2(LG(1640), LG(1653))) 'COM_RFNM
                    Case 3
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = Format2(LG(1652), Format2(AddHdLR(LG(1556)), LG(1653))) 'COM_RFNM
                    Case Else
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = LG(1652) & ": "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 128 is event 128 at level 1 for every InfoInfo. Value 0 leaves the text empty,
            ' and 7 uses a fixed German literal instead of an LG entry.
            Case 128
                EreignisNrELS = 128 'CancelService
                LogNrELS = 1

                Select Case InfoInfo
                    Case 0
                        '<Leer, da bereits in eigenem Event erfasst>
                    Case 1
                        Ereignis = LG(1655) 'TRSTYP_HALL
                    Case 2
                        Ereignis = Format2(LG(1639), LG(1019) & " " & LG(1656)) ' TRSTYP_CCLOSECO
                    Case 3
                        Ereignis = Format2(LG(1639), LG(1019) & " " & LG(1657))
                    Case 4
                        Ereignis = LG(1654) & " + " & LG(1658) & " " & LG(1653) ' TRSTYP_NORMTECH
                    Case 5
                        Ereignis = LG(1659) ' TRSTYP_NORMT2C
                    Case 6
                        Ereignis = LG(1660) ' TRSTYP_HALLT2C
                    Case 7
                        Ereignis = "Online Freigabe (SW / RFNM)"
                End Select



            ' Type 129 uses level 2 throughout, and the event number depends on InfoInfo: 147 for
            ' 0, 1, 5 and 7; 164 for 2 and 3; 146 for 4; and 149 for 6. The last two have empty
            ' text.
            Case 129  ' InfoInfo:
                Select Case InfoInfo
                    Case 0
                        EreignisNrELS = 147
                        LogNrELS = 2

                        Ereignis = LG(1661) & "/" & using1I(LG(142), 0)
                    Case 1
                        EreignisNrELS = 147 'WRONG KEY
                        LogNrELS = 2

                        Ereignis = ("(Wrong key/Transponder blocked/No DOM AID)")
                    Case 2
                        EreignisNrELS = 164
                        LogNrELS = 2

                        Ereignis = LG(1662)
                    Case 3
                        EreignisNrELS = 164
                        LogNrELS = 2

                        Ereignis = LG(1663)
                    Case 4
                        EreignisNrELS = 146
                        LogNrELS = 2

                        Ereignis = ("")
                    Case 5
                        EreignisNrELS = 147
                        LogNrELS = 2

                        Ereignis = LG(1645)  'CLOSED
                    Case 6
                        EreignisNrELS = 149
                        LogNrELS = 2

                        Ereignis = ""
                    Case 7
                        EreignisNrELS = 147
                        LogNrELS = 2

                        Ereignis = "-> " & LG(1658)   ' "Öffnungsanforderung"
                End Select


            ' Type 130 defaults to event 147. InfoInfo 2 switches to event 150 with empty text,
            ' and only 0, 2 and 7 are listed.
            Case 130
                EreignisNrELS = 147 'AccessDenied
                LogNrELS = 2

                Select Case InfoInfo
                    Case 0
                        Ereignis = "-> " & LG(208) & " " & LG(1664)
                    Case 2
                        EreignisNrELS = 150
                        Ereignis = ""
                    Case 7
                        Ereignis = "-> " & LG(1790)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)

                End Select

            ' Type 133 starts from LG(1773) in every case. For a non-zero InfoInfo it appends the
            ' undefined-value text after ": " instead of replacing LG(1773).
            Case 133  'ERR_FORBIDDENMODE = 12,        'forbidden mode                       CmdReceived *** (Problem, ack-Warte ?)
                EreignisNrELS = 190
                LogNrELS = 4
                Ereignis = LG(1773) '"Forbidden Mode: Door opening delayed due to open door or automatic mode"
                If (InfoInfo <> 0) Then
                    Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 134  'ERR_SENSORCLOSE = 13,       Transponderschloss geschlossen,w‰hrend der Kontaktauslgs-Verz.
                EreignisNrELS = 35
                LogNrELS = 1
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' The LG(1447) prefix is kept for 0, 2, 4 and unlisted values, but InfoInfo 1 assigns
            ' LG(1447) alone, replacing the prefix. Each listed value sets its own event number
            ' and level: 128/1, 15/4, 35/1 and 147/2.
            Case 137  'ERR_TRIGGERCLOSE = 16,      ausgel‰st am offenen T¸r-/Schlossschalter
                Ereignis = LG(1447) & ": "
                Select Case InfoInfo
                    Case 0
                        EreignisNrELS = 128
                        LogNrELS = 1
                        Ereignis = Ereignis & "2." & LG(523) '"CancelService" (reset/err)
                    Case 1
                        EreignisNrELS = 15
                        LogNrELS = 4
                        Ereignis = LG(1447)      '"AccessDenied:  Türschalter/Schlossfalle offen")
                    Case 2
                        EreignisNrELS = 35
                        LogNrELS = 1
                        Ereignis = Ereignis & "1. " & LG(523) '"Relay open"      Mit Akustik
                    Case 4
                        EreignisNrELS = 147
                        LogNrELS = 2
                        Ereignis = Ereignis & LG(1666)  '" Kontakt offen"
                    ' The unlisted values 3, 5, 6 and 7 set no event number or level, so they
                    ' return 256 and -1 with the prefixed fallback text.
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 138 builds a prefix from LG(1667) and LG(334), then appends LG(1638) for 0 or
            ' LG(249) for 1.
            Case 138  'ERR_BUZZER = 17,            'Türsummer ausgelðst
                Ereignis = LG(1667) & " / " & LG(334) & ": " '"Türsummer Aktiv"
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = Ereignis & LG(1638) '"stopped"
                    Case 1
                        Ereignis = Ereignis & LG(249) '"started"
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 139 and 140 both report event 38 at level 0; the inline notes name the
            ' schedule action for each InfoInfo value.
            Case 139  'ERR_SCHEDULE = 20,         'Schaltuhr (user defined access mode) - unused
                EreignisNrELS = 38
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0          ' Einschalten, zyklisch
                        Ereignis = LG(1668)
                    Case 1          ' Einschalten, einmalig
                        Ereignis = LG(1669)
                    Case 2          ' Automatisch einschalten (TMPERM)
                        Ereignis = LG(1670)
                    Case 3          ' Ausschalten, zyklisch
                        Ereignis = LG(1671)
                    Case 4          ' Ausschalten, einmalig
                        Ereignis = LG(1672)
                    Case 5          ' Automatisch ausschalten (TMPERM)
                        Ereignis = LG(1673)

                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            Case 140  'ERR_SCHEDULEact = 21,      'Schaltuhr aktiv
                EreignisNrELS = 38
                LogNrELS = 0
                Select Case InfoInfo
                    Case 1          '+/-
                        Ereignis = LG(1674)
                    Case 2          ' Verzögert ausgelöst von Eingang 1 (...) + INFO
                        Ereignis = LG(1675)
                    Case 3          ' Verzögert ausgelöst von Transponderschloss/Laden ...
                        Ereignis = LG(1676)
                    Case 4          ' Automatik vorübergehend deaktiviert (priv. Buchung)
                        Ereignis = LG(1677)
                    Case 5          ' Einschalten Auto-Anfrage ...
                        Ereignis = LG(1678)
                    Case 6          ' von Eingang 1 ausgelöst Ausschalten
                        Ereignis = LG(1679)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 141 joins LG(1638) or LG(249) with "RFNM" through Format2.
            Case 141  ' Von Eingang 1 ausgelöst
                EreignisNrELS = 25 'ActivatedDoorOpen
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0      'TRSTYP_STARTDARMITT
                        Ereignis = Format2(LG(1638), "RFNM")  '  "stopped"
                    Case 1      'TRSTYP_STARTDARMIT
                        Ereignis = Format2(LG(249), "RFNM")   ' "started"

                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Ereignis is still empty when type 142 starts, so values 4 to 7 yield the LG text
            ' alone, while 0 to 3 get LG(1734) with the undefined-value text.
            Case 142
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 4
                        Ereignis = Ereignis & LG(1730) ' + Schlossöffnung gesperrt
                    Case 5
                        Ereignis = Ereignis & LG(1731) ' + Neustart D.ARMI
                    Case 6
                        Ereignis = Ereignis & LG(1732) ' + Backup Batteriedaten
                    Case 7
                        Ereignis = Ereignis & LG(1733) ' + Dauertest (denied)

                    Case Else
                        Ereignis = LG(1734) & ": "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            Case 143
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1680) '"Reset" '"Transponder gelöscht"
                    Case 1
                        ' sys_SHORT_NAME is fixed to "ELS" in this block, and using1S places it
                        ' into LG(1681).
                        Dim sys_SHORT_NAME As String = "ELS"
                        Ereignis = using1S(LG(1681), sys_SHORT_NAME) '"Transponder gelöscht durch " + PROJ_NAME
                    Case Else
                        Ereignis = LG(1682) & ": "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 144 sets only the level up front, and each InfoInfo value picks its own event
            ' number. Values 2 to 7 leave the text empty, so the number alone carries the meaning:
            ' 204, 205, 201, 202, 200 and 203.
            Case 144
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0   'Wird generiert, von SER nicht mehr verwendet..
                        Ereignis = LG(1683) '"Transponder nicht verfügbar"
                        EreignisNrELS = 189
                    Case 1   'Wird generiert, von SER nicht mehr verwendet..
                        Ereignis = LG(1684) 'Transponder verfügbar"
                        EreignisNrELS = 189
                    Case 2   'TRSTYP_SETCOUPCOM  ' via RS232/RFNM
                        EreignisNrELS = 204 'Kupplungszeit vom RFnm / Leser-Software
                    Case 3   'TRSTYP_INFOCOM   ' via RS232/RFNM
                        EreignisNrELS = 205 'Update-Command vom Leser / Software
                    Case 4   'TRSTYP_SETHOLIDAY
                        EreignisNrELS = 201 'Das Sondertageprogramm wurde programmiert
                    Case 5   'TRSTYP_SETTIMEZONES   ' INFOOBJ
                        EreignisNrELS = 202 'Zeitzonenprogramm wurde programmiert
                    Case 6   'TRSTYP_SETSPECIALDAY
                        EreignisNrELS = 200 'Das Urlaubsprogramm wurde programmiert
                    Case 7   'TRSTYP_SETEMERGENCY
                        EreignisNrELS = 203
                End Select

            ' Type 145 defaults to event 189. Values 1, 6 and 7 switch to 187, 179 and 180 with
            ' empty text; the rest keep 189 with an LG text.
            Case 145  ' InfoInfo:
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = LG(1685)
                    Case 1
                        EreignisNrELS = 187 'Stamm Transponder / Änderung der Transponderschloss-Eigenschaften ins System
                    Case 2
                        Ereignis = LG(1774)
                    Case 3
                        Ereignis = LG(1775) '"vorübergehendes Deaktivieren"
                    Case 4
                        Ereignis = LG(1687) '"Deaktivieren"
                    Case 5
                        Ereignis = LG(1688) '"Deaktivieren über priv. Transponder"
                    Case 6
                        EreignisNrELS = 179
                    Case 7
                        EreignisNrELS = 180

                End Select

            ' Type 146 maps InfoInfo 0, 4 and 6 to events 186, 185 and 178 without text. Any other
            ' value is event 189 with an English label plus the undefined-value text.
            Case 146
                Select Case InfoInfo
                    Case 0             ' TRSTYP_DELETEALL mit TRSTYP_IENABLEOPEN
                        EreignisNrELS = 186 'Freigabe der Sperre Transponder
                        LogNrELS = 0
                    Case 4             ' TRSTYP_DELETEALL mit TRSTYP_IENABLEDOORKEY
                        EreignisNrELS = 185 'Freigabe der Sperre Türschlüssel
                        LogNrELS = 0
                    Case 6             ' TRSTYP_DELETEMASTER
                        EreignisNrELS = 178 'masterarten gel
                        LogNrELS = 0
                    Case Else
                        EreignisNrELS = 189 'All transponders deleted
                        LogNrELS = 0
                        Ereignis = "All transponders deleted"
                        Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 147 is event 34 at level 4; only 0, 4 and 6 have texts, matching the three
            ' block kinds in the inline notes.
            Case 147  'ERR_BLOCK = 24,            'Transponderschloss gesperrt
                EreignisNrELS = 34
                LogNrELS = 4

                Select Case InfoInfo
                    Case 0      'TRSTYP_BLOCKALL
                        Ereignis = "-> " & LG(1692) '"Kontakt offen + Öffnungsandorderung"  - genauer geht es nicht...
                    Case 4      'TRSTYP_BLOCKDOORKEY
                        Ereignis = "-> " & LG(1588) '"Türschlüssel gesperrt"
                    Case 6      'TRSTYP_BLOCKMASTER
                        Ereignis = "-> " & LG(1587)  '"Masterarten gesperrt"
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)

                End Select


            ' Type 148 reports event 191 at level 4 and lists all eight InfoInfo values.
            Case 148
                EreignisNrELS = 191
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0       'NO_SABOTAGE
                        Ereignis = LG(1693)  '"Alarm bei Sabotage eingeschaltet"
                    Case 1       'TRSHOCK
                        Ereignis = LG(1694) ' "Maximale Kippzeit überschritten"
                    Case 2       'TRSHOCK2
                        Ereignis = LG(1695) ' "Mindest Kippzeit unterschritten"
                    Case 3             'END_SABOTAGE
                        Ereignis = LG(1696)  '"Alarm bei Sabotage ausgeschaltet"
                    Case 4             'SAB_SHOCK_1
                        Ereignis = LG(1697)  '"Maximale Kippzeit überschritten (3x)"
                    Case 5             'SAB_SHORT_2
                        Ereignis = LG(1698) ' "Mindest Kippzeit unterschritten (3x)"
                    Case 6             'TRSTYP_MOTOR_ISSUE
                        Ereignis = LG(1699) ' "Problem mit dem Motor"
                    Case 7             'TRSTYP_MOTOR_PERM
                        Ereignis = LG(1700) ' "Events zum Motorverhalten"
                End Select

            ' Type 149 prints the card identity. With DOM_ADR, the serial is cut to its first
            ' eight characters, buf(8) to buf(11); otherwise all fourteen are shown. Example:
            ' CardTyp "0C" and CardSNr "01020304050607" give "0C.01020304" for device "2E" but
            ' "0C.01020304050607" for a 6x device.
            Case 149  'Info: MASTER-TRS, GELBE LED BLINKEND
                EreignisNrELS = 170
                LogNrELS = 4
                If (DOM_ADR) Then
                    Ereignis = CardTyp & "." & Mid$(CardSNr, 1, 8)
                Else
                    Ereignis = CardTyp & "." & CardSNr
                End If
                If (InfoInfo <> 0) Then
                    Ereignis = Format2(Ereignis, using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo))
                End If
            ' Type 150 starts from LG(1701) & ": ", and each listed case appends another ": "
            ' before its own text. InfoInfo 0 leaves just the prefix.
            Case 150
                EreignisNrELS = 189
                LogNrELS = 0
                Ereignis = LG(1701) & ": "

                Select Case InfoInfo
                    Case 0
                    Case 1
                        Ereignis = Ereignis & ": " & LG(1735)    '  "Block (ungültig in der Gültigkeitszeitzone)"
                    Case 2
                        Ereignis = Ereignis & ": " & LG(1736)    '     "Von der Gültigkeitszeit ausgeschlossen"
                    Case 3
                        Ereignis = Ereignis & ": " & LG(1737)    '     "Restriktion für Urlaubszeitzone"
                    Case 4
                        Ereignis = Ereignis & ": " & LG(1738)    '     "Von der Sommerzeit ausgeschlossen"
                    Case 5              ' #ERR_STDID_LOCKED (blacklisted)
                        ' For InfoInfo 5, the card bytes are split into two eight-character hex
                        ' groups for valH8ILoHi. am comes from CardTyp plus the first six serial
                        ' characters (buf(7) to buf(10)), and an from the last eight (buf(11) to
                        ' buf(14)). Example: "0C" with "01020304050607" gives "0C010203" and
                        ' "04050607". Both results fill LG(1739) through using2I.
                        Dim am As Int32 = valH8ILoHi(Left$(CardTyp & CardSNr, 8))
                        Dim an As Int32 = valH8ILoHi(Right$(CardSNr, 8))
                        Ereignis = Ereignis & ": " & using2I(LG(1739), am, an)

                    Case Else
                        Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 154 reads InfoInfo as three flags: bit 0 adds LG(1702), bit 1 adds LG(1703) and
            ' bit 2 adds LG(1704), joined with " / ". Example: 5 (bits 0 and 2) gives LG(1702) & "
            ' / " & LG(1704). With no bit set, 0 falls to the undefined-value text.
            Case 154
                EreignisNrELS = 37 'BlockedTimeZone
                LogNrELS = 0
                Select Case InfoInfo
                    Case 1
                        Ereignis = LG(1702)
                    Case 2
                        Ereignis = LG(1703)
                    Case 3
                        Ereignis = LG(1702) & " / " & LG(1703)
                    Case 4
                        Ereignis = LG(1704)
                    Case 5
                        Ereignis = LG(1702) & " / " & LG(1704)
                    Case 6
                        Ereignis = LG(1703) & " / " & LG(1704)
                    Case 7
                        Ereignis = LG(1702) & " / " & LG(1703) & " / " & LG(1704)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 156 appends LG(1777) or LG(1778) to the LG(1776) prefix, at event 189 and level
            ' 0.
            Case 156
                Ereignis = LG(1776) & ": "
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = Ereignis & LG(1777)
                    Case 1
                        Ereignis = Ereignis & LG(1778)
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)

                End Select


            ' For InfoInfo 0, type 157 carries a date in the card fields. The bytes buf(12) to
            ' buf(14) become six hex digits, "00" is appended to make eight, and valH8DLoHi_UInt
            ' turns that into a number; five times that number is the minute count passed to
            ' Build_GU. Example: if valH8DLoHi_UInt returns 12, Build_GU gets 60 minutes, which is
            ' 01:00 UTC on the 1970 base, shown in local time. A result of 0 gives the 1970 base
            ' unconverted.
            Case 157
                EreignisNrELS = 27 'Watchdog
                LogNrELS = 4

                Select Case InfoInfo
                    Case 0
                        dtFrom = Build_GU(valH8DLoHi_UInt(hex0(buf(12), 2) & hex0(buf(13), 2) & hex0(buf(14), 2) & "00") * 5)
                        dtb_text = dtFrom.ToString("dd.MM.yyyy HH:mm")
                        Ereignis = LG(1705) & " -> " & dtb_text
                        ' Only devices "2E" and "2F" store the date. The serial passed on is the
                        ' first eight characters of CardSNr, buf(8) to buf(11), so the date bytes
                        ' buf(12) to buf(14) are not part of the key. The &H5F branch reads and
                        ' clears ST_T2 using the same eight characters.
                        Select Case DeviceTyp2
                            Case "2E", "2F"
                                Set_ValidToData(CardTyp, Mid$(CardSNr, 1, 8), dtFrom, erDatum)
                        End Select

                    ' InfoInfo 1, 2 and 4 only set a text; 3, 5, 6 and 7 fall to Case Else.
                    Case 1
                        Ereignis = LG(1779)
                    Case 2
                        Ereignis = LG(1780)
                    Case 4
                        Ereignis = LG(1781)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 158 uses event 27, like 157 and &H5F, and has a single defined InfoInfo value,
            ' 0.
            Case 158  ' MSR_CHANGE_ID_MARKER
                EreignisNrELS = 27 'MSR_CHANGE_ID_MARKER
                LogNrELS = 4
                If (InfoInfo = 0) Then
                    Ereignis = LG(1706)
                Else
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If


            ' For type 159, InfoInfo 0 to 2 append to the LG(1782) prefix, while Case Else assigns
            ' the undefined-value text on its own, without that prefix.
            Case 159
                Ereignis = LG(1782) & ": "
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = Ereignis & LG(1783)
                    Case 1
                        Ereignis = Ereignis & LG(1784)

                    Case 2
                        Ereignis = Ereignis & LG(1785)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 170 (&HAA) and 213 (&HD5) both report event 210 at level 3. Here, InfoInfo 0
            ' to 4 select LG(1873) to LG(1877).
            Case 170  '   0xAA
                EreignisNrELS = 210 'Install Mode
                LogNrELS = 3
                Select Case InfoInfo
                    Case 0      '0:	ERR_SNR_ERROR
                        Ereignis = LG(1873)
                    Case 1      '1:	ERR_MASTER_TRS_ERROR
                        Ereignis = LG(1874)
                    Case 2      '2:	ERR_STAMM_TR_ERROR
                        Ereignis = LG(1875)
                    Case 3      '3:	ERR_STAMM_TR_LIST_ERROR
                        Ereignis = LG(1876)
                    Case 4      '4:	ERR_INSTALLED_OK
                        Ereignis = LG(1877)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 171 (&HAB) is event 211 at level 3, with empty text for InfoInfo 0.
            Case 171  'ERR_RF_FAIL   (0xAB)
                EreignisNrELS = 211
                LogNrELS = 3
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If


            ' Types 172 and 173 both use level 3. InfoInfo 1 to 3 select events 192, 196 and 194
            ' for 172, and 193, 197 and 195 for 173, all with empty text. Other values fall back
            ' to 189 with a German prefix and the undefined-value text.
            Case 172  'ERR_SABOTAGE  (0xAC)
                Select Case InfoInfo
                    Case 1      'TRSHOCK
                        EreignisNrELS = 192 'Sabotage alarm...
                        LogNrELS = 3
                    Case 2      'TRSHOCK2
                        EreignisNrELS = 196
                        LogNrELS = 3
                    Case 3      'SAB_SHOCK_1
                        EreignisNrELS = 194
                        LogNrELS = 3
                    Case Else
                        EreignisNrELS = 189 'Sabotage alarm...
                        LogNrELS = 3
                        Ereignis = "Sabotagealarm: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            Case 173  'ERR_SABOTAGE_OK   (0xAD)
                Select Case InfoInfo
                    Case 1      'END_SABOTAGE
                        EreignisNrELS = 193 'Sabotage alarm cleared
                        LogNrELS = 3
                    Case 2      'SAB_SHOCK_1
                        EreignisNrELS = 197
                        LogNrELS = 3
                    Case 3      'RFNM ack.-Warte-Handling...
                        EreignisNrELS = 195
                        LogNrELS = 3
                    Case Else
                        EreignisNrELS = 189 'Sabotage alarm...
                        LogNrELS = 3
                        Ereignis = "Sabotagealarm done: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 176 lists all eight values. Even ones use LG(1707) and odd ones LG(1708), and
            ' InfoInfo \ 2 is the number placed into the text. Example: InfoInfo 5 gives
            ' using1I(LG(1708), 2).
            Case 176  'AutomaticEnable Relay1
                EreignisNrELS = 40
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0
                        Ereignis = using1I(LG(1707), 0) 'Relay1
                    Case 1
                        Ereignis = using1I(LG(1708), 0) 'Relay1
                    Case 2
                        Ereignis = using1I(LG(1707), 1) 'Relay2
                    Case 3
                        Ereignis = using1I(LG(1708), 1) 'Relay2
                    Case 4
                        Ereignis = using1I(LG(1707), 2) 'Relay3
                    Case 5
                        Ereignis = using1I(LG(1708), 2) 'Relay3
                    Case 6
                        Ereignis = using1I(LG(1707), 3) 'Relay4
                    Case 7
                        Ereignis = using1I(LG(1708), 3) 'Relay4
                End Select


            ' Types 184 to 186 follow the empty-text pattern, with events 17, 16 and 23 at level
            ' 0.
            Case 184
                EreignisNrELS = 17  'TRSTYP_IENABLEMOTOR
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 185
                EreignisNrELS = 16  'TRSTYP_IENABLEMOTOR & TRSTYP_IENABLEOPEN
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If


            Case 186
                EreignisNrELS = 23 'TRSTYP_IENABLEOPEN
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Type 194 splits by parity: even InfoInfo gives event 199 and odd gives event 1.
            ' Values 2 and 3 add LG(1786) & "/" & LG(460), and 3 is the only value at level 0.
            Case 194       'Set Datum/Clock   From Guardian
                Select Case InfoInfo

                    Case 0
                        EreignisNrELS = 199
                        LogNrELS = 4
                    Case 1
                        EreignisNrELS = 1
                        LogNrELS = 4
                    Case 2             'Funktion noch nicht abgeschlossen
                        Ereignis = LG(1786) & "/" & LG(460)
                        EreignisNrELS = 199
                        LogNrELS = 4
                    Case 3             'Funktion noch nicht abgeschlossen
                        Ereignis = LG(1786) & "/" & LG(460)
                        EreignisNrELS = 1
                        LogNrELS = 0
                    ' Values 4 to 7 set neither the number nor the level, so they return 256 and
                    ' -1 with the "Date/time: " text.
                    Case Else
                        Ereignis = "Date/time: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            ' Type 195 is event 190 at level 4, with LG(1709) or LG(1710) after an arrow.
            Case 195  'Sommerzeit From Guardian
                EreignisNrELS = 190
                LogNrELS = 4
                Select Case InfoInfo

                    Case 0
                        Ereignis = "-> " & LG(1709)
                    Case 1
                        Ereignis = "-> " & LG(1710)

                    Case Else
                        Ereignis = "Daylight saving time: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            ' Type 196 sets the event only for 0 (event 3, level 4) and 7 (event 169, level 0).
            ' Other values keep the defaults 256 and -1 and get an English text.
            Case 196   'Events Handling From Guardian
                Select Case InfoInfo

                    Case 0
                        EreignisNrELS = 3
                        LogNrELS = 4
                    Case 7
                        EreignisNrELS = 169
                        LogNrELS = 0
                    Case Else
                        Ereignis = "Event handling ?"
                        Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            ' Types 198 to 201 choose the event number from the device family: 208 for
            ' AccessManager, 207 for Guardian, and 206 for Pro/Protector or any code that set no
            ' flag. At most one flag is True, so testing IsAcc before IsG does not change the
            ' outcome.
            Case 198  'RQuality From Guardian
                If (IsAcc) Then
                    EreignisNrELS = 208
                ElseIf IsG Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0
                ' The four RF quality levels are spelled out in English and not taken from LG.
                Select Case InfoInfo

                    Case 0
                        'RQ_NONE	            '0
                        Ereignis = "RF Quality: None"
                    Case 1
                        'RQ_REG	            '1
                        Ereignis = "RF Quality: --"
                    Case 2
                        'RQ_SKIP	            '2
                        Ereignis = "RF Quality: +/-"
                    Case 3
                        'RQ_TEC	            '3
                        Ereignis = "RF Quality: ++"
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 199   'ERP_MYINIT_YET, MY_GUARDIAN_DESIRE etc          'IT'S ALIVE
                If (IsAcc) Then
                    EreignisNrELS = 208
                ElseIf IsG Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0
                Select Case InfoInfo

                    ' using1S places DevText, the family name chosen near the top, into LG(1787)
                    ' or LG(1788). This is the only branch that reads DevText.
                    Case 0
                        Ereignis = using1S(LG(1787), DevText)
                    Case 1
                        Ereignis = using1S(LG(1788), DevText)
                    Case 2
                        Ereignis = "Mismatch desired/available enddevices"
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            Case 200  'AD_MOBEND_MIFAREST
                If (IsAcc) Then
                    EreignisNrELS = 208
                ElseIf IsG Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0
                If (InfoInfo = 0) Then  '0 = MIFARE_ST, 1 = MIFARE_EX
                    Ereignis = LG(1465) 'Öffnen per Handsender/MIFAREST aktiviert (in DOMHID)
                Else
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If
            Case 201  'AD_MOBEND_MIFAREX
                If (IsAcc) Then
                    EreignisNrELS = 208
                ElseIf IsG Then
                    EreignisNrELS = 207
                Else
                    EreignisNrELS = 206
                End If
                LogNrELS = 0
                If (InfoInfo = 0) Then
                    Ereignis = LG(1466) 'Öffnen per Handsender/MIFAREEX aktiviert (in DOMHID)
                Else
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If
            ' Types 202 and 203 follow the empty-text pattern, with events 28 and 29 at level 0.
            Case 202   'DA_HK_OPEN
                EreignisNrELS = 28
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If
            Case 203   ' Hand activate Notrufalarm from DA_SCANx_... or from e2safe() (TARGET_SAFEWAY)
                EreignisNrELS = 29
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If
            ' Type 204 adds the source of the new ID after the LG(1789) prefix; values 1 and 2
            ' have fixed German texts.
            Case 204  ' COM_SET_NEW_TID
                EreignisNrELS = 189
                LogNrELS = 0
                Ereignis = LG(1789) & ": "
                Select Case InfoInfo
                    Case 1
                        Ereignis = Ereignis & "-> Masterkarte"
                    Case 2  'TINFO_FROM_TOOL (=2)
                        Ereignis = Ereignis & "-> Prüfplatz/Software"
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            ' Type 205 is event 41, with one text from LG(1711) to LG(1717) for each of InfoInfo 0
            ' to 6. Value 7 falls to the undefined-value text.
            Case 205  ' COM_INIT_TINFO          0x4! (Transponder- und Geräte-Infos nach einem Reset intern reinitialisieren. / ClearBatDatasAndReset())
                EreignisNrELS = 41 'ClearBatteryManagementAndReset()
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0  'BMSW_WD
                        Ereignis = LG(1711)
                    Case 1  'BMSW_RTC
                        Ereignis = LG(1712)
                    Case 2  'BMSW_I2C
                        Ereignis = LG(1713)
                    Case 3  'BMSW_BATTLOADER
                        Ereignis = LG(1714)
                    Case 4  'BMSW_FORCDEEPDISCH
                        Ereignis = LG(1715)
                    Case 5  'BMSW_FACTORY
                        Ereignis = LG(1716)
                    Case 6  'BMSW_USER_RESET
                        Ereignis = LG(1717)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 206 is event 145 at level 2, with empty text for InfoInfo 0.
            Case 206   ' SID/STamms gel.. and
                EreignisNrELS = 145 '"Ethernet lost IP address"
                LogNrELS = 2

                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Type 207 reports the Ethernet link state in English at event 189.
            Case 207  ' Ethernet status..
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0
                        Ereignis = "No ethernet link available"
                    Case 1
                        Ereignis = "Valid ethernet link established"
                    Case Else
                        Ereignis = "Ethernet communication: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 208 maps InfoInfo 1, 2 and 3 to events 48, 49 and 52 with empty text. Values 0
            ' and 4 to 7 keep event 189 with the fallback text.
            Case 208  ' Power Reset success <= INFO_RESET_TO_BOARD, INFO_HARDWARE_RESET or TRSTYP_SETRESET...
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case InfoInfo
                    Case 1      'Power-on Reset (BATTERY)
                        EreignisNrELS = 48
                    Case 2      'Power Reset successful
                        EreignisNrELS = 49
                    Case 3      'System restarted
                        EreignisNrELS = 52
                    Case Else
                        Ereignis = "Power Reset <?>: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 210 and 211 cover SPS errors with events 64 and 4; type 211 names six error
            ' kinds in English.
            Case 210   ' SPS source code error
                EreignisNrELS = 64
                LogNrELS = 0

                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 211   ' SPS runtime error
                EreignisNrELS = 4 'TRSTYP_SPS_RUNERR
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0   ' ERR_MEMACCESS  SPS_MEMERR
                        Ereignis = "Wrong Memory Access"
                    Case 1   ' ERR_TIMEBUDGET  SPS_TIMEERR
                        Ereignis = "Maximum SPS-Runtime exeeded"
                    Case 2   '2:	ERR_SPS_DIVBYZERO	        'ERR_SPS_ARGOUTOFRANGE
                        Ereignis = "SPS argument out of range"
                    Case 3   '3:	ERR_SPS_CMDUNKNOWN
                        Ereignis = "Unknown Command"
                    Case 4   '4:	ERR_SPS_PARAMETER
                        Ereignis = "Wrong Parameter"
                    Case 5   '5:	ERR_SPS_CHECKSUM
                        Ereignis = "CRC32 wrong"
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 212 appends one of LG(1792) to LG(1797), for InfoInfo 0 to 5, after the
            ' LG(1791) prefix.
            Case 212
                EreignisNrELS = 189
                LogNrELS = 0
                Ereignis = LG(1791) & ": "

                Select Case InfoInfo
                    Case &H0
                        Ereignis = Ereignis & LG(1792)
                    Case &H1
                        Ereignis = Ereignis & LG(1793)
                    Case &H2
                        Ereignis = Ereignis & LG(1794)
                    Case &H3
                        Ereignis = Ereignis & LG(1795)
                    Case &H4
                        Ereignis = Ereignis & LG(1796)
                    Case &H5
                        Ereignis = Ereignis & LG(1797)
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            Case 213   '#(0xD5)
                EreignisNrELS = 210 'Install Mode
                LogNrELS = 3

                Select Case InfoInfo
                    Case 0   'Event-Handling / NO_INPUT  (EL.RFnm)
                        Ereignis = "RFNM (e.g. door open time expired)"
                    Case 1   'IOPOW_IN1
                        Ereignis = "RFNM Input 1"
                    Case 2   'IOPOW_IN2
                        Ereignis = "RFNM Input 2"
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 214 is event 0 at level 4, with empty text for InfoInfo 0.
            Case 214   'DATIM
                EreignisNrELS = 0
                LogNrELS = 4
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If


            ' Type 215 appends LG(1799) or LG(1800) to the LG(1798) prefix, at event 190.
            Case 215   ' Time protection...
                Ereignis = LG(1798) & ": "
                EreignisNrELS = 190
                LogNrELS = 4
                Select Case InfoInfo
                    Case 0      ' TMPRO_OK
                        Ereignis = Ereignis & LG(1799)
                    Case 1
                        Ereignis = Ereignis & LG(1800)
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 216 and 217 share a fixed English text. 216 is event 80 at level 4 with a
            ' leading "+", and 217 is event 189 at level 0.
            Case 216  ' COM_ACK_SIGNALING
                EreignisNrELS = 80
                LogNrELS = 4
                Ereignis = "+Alarm acknowledgment <RFNM>"
                If (InfoInfo <> 0) Then
                    Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 217
                EreignisNrELS = 189
                LogNrELS = 0
                Ereignis = "Alarm acknowledgment <RFNM>"
                If (InfoInfo <> 0) Then
                    Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Type 218 is event 30, a number that types 226, 231, 232 and 233 also produce for
            ' some values.
            Case 218  'TRSTYP_RELAY - not used anymore...
                EreignisNrELS = 30
                LogNrELS = 0
                If (InfoInfo <> 0) Then
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Type 219 is the only place that reads IxFk, the low five bits of buf(2). It pairs
            ' IxFk with the first two characters of CardSNr, which is buf(8). InfoInfo 0 prints
            ' the serial byte first and IxFk second; InfoInfo 1 swaps the order. Example: buf(2) =
            ' &H25 gives InfoInfo 1 and IxFk 5, and with buf(8) = &H1F the text ends in "Flags
            ' set: 05 -> 1F".
            Case 219
                EreignisNrELS = 189
                LogNrELS = 0
                Ereignis = "Feature-Unlock: "
                Select Case InfoInfo
                    Case 0      '(Re)set
                        Ereignis = Ereignis & using2S("Flags reseted: # -> #", Mid$(CardSNr, 1, 2), hex0(IxFk, 2))
                    Case 1      'Set
                        Ereignis = Ereignis & using2S("Flags set: # -> #", hex0(IxFk, 2), Mid$(CardSNr, 1, 2))
                    Case Else
                        ' This fallback prints only InfoInfo, not the info type.
                        Ereignis = Ereignis & using1I("<Undef. info value: #>", InfoInfo)
                End Select


            ' Type 220 is event 18; InfoInfo 2 to 4 become battery backup parts 0 to 2.
            Case 220
                EreignisNrELS = 18
                LogNrELS = 0
                Select Case InfoInfo
                    Case 0
                        Ereignis = " -> " & LG(1468) & "-" & LG(1718)
                    Case 1
                        Ereignis = " -> " & LG(1468) & "-" & LG(1718) & "-" & LG(12)
                    Case 2
                        Ereignis = using1I("Backup (battery data part #)", 0)
                    Case 3
                        Ereignis = using1I("Backup (battery data part #)", 1)
                    Case 4
                        Ereignis = using1I("Backup (battery data part #)", 2)
                    Case Else
                        Ereignis = using1I("<Undef. info value: #>", InfoInfo)
                End Select
            ' Type 221 is event 19 and uses using1I to put InfoInfo 0 to 3 into LG(1364); value 0
            ' also gets LG(1719) in parentheses.
            Case 221  'TRSTYP_OPMODE
                EreignisNrELS = 19 '"Batteriemanagement - Betriebsmodus"
                LogNrELS = 0

                Select Case InfoInfo

                    Case 0
                        Ereignis = using1I(LG(1364), 0)
                        Ereignis = Ereignis & " (" & LG(1719) & ")"

                    Case 1
                        Ereignis = using1I(LG(1364), 1)
                    Case 2
                        Ereignis = using1I(LG(1364), 2)
                    Case 3
                        Ereignis = using1I(LG(1364), 3)
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select
            ' Types 222, 223 and 230 read InfoInfo as three flags. Bit 0 selects x1, bit 1 the
            ' second label and bit 2 the third, and the set ones are listed after the prefix. The
            ' x variables are declared inside each Case block, so the repeated names do not clash.
            ' InfoInfo 0 has no flag set and falls to Case Else, which replaces the prefix with
            ' the undefined-value text. Example: 6 gives x4 and x8.
            Case 222
                Ereignis = "SF1-"
                Ereignis = Ereignis & LG(1720) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim x1 As String = DelHdLR(LG(1174))
                Dim x4 As String = DelHdLR(LG(1173))
                Dim x8 As String = LG(1721) '"Transponderleser"
                Select Case InfoInfo
                    Case 1
                        Ereignis = Ereignis & x1
                    Case 2
                        Ereignis = Ereignis & x4
                    Case 3
                        Ereignis = Ereignis & x1 & ", " & x4
                    Case 4
                        Ereignis = Ereignis & x8
                    Case 5
                        Ereignis = Ereignis & x1 & ", " & x8
                    Case 6
                        Ereignis = Ereignis & x4 & ", " & x8
                    Case 7
                        Ereignis = Ereignis & x1 & ", " & x4 & ", " & x8  'Immer alles neu...
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 223 uses the same flag scheme with LG(1447), LG(1448) and LG(1556), but joins
            ' combinations that include the third label with ": " instead of ", ".
            Case 223
                Ereignis = "SF2-"
                Ereignis = Ereignis & LG(1720) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim x1 As String = DelHdLR(LG(1447))
                Dim x4 As String = DelHdLR(LG(1448))
                Dim x8 As String = LG(1556) 'Config Version
                Select Case InfoInfo
                    Case 1
                        Ereignis = Ereignis & x1
                    Case 2
                        Ereignis = Ereignis & x4
                    Case 3
                        Ereignis = Ereignis & x1 & ", " & x4
                    Case 4
                        Ereignis = Ereignis & x8
                    Case 5
                        Ereignis = Ereignis & x1 & ": " & x8
                    Case 6
                        Ereignis = Ereignis & x4 & ": " & x8
                    Case 7
                        Ereignis = Ereignis & x1 & ": " & x4 & ": " & x8  'Immer alles neu...
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' For type 224, InfoInfo 1 yields event 166 at level 2 with empty text. That is the
            ' same result as &H5F with InfoInfo 1, but without the database write.
            Case 224
                Ereignis = LG(1723) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0      'Takeover finished
                        Ereignis = Ereignis & LG(1724)
                    Case 1
                        EreignisNrELS = 166 'Wachtel-Event bereinigen; RFNM schon geloggt (Black-List>Tag processing)..
                        LogNrELS = 2
                        Ereignis = ""
                    Case Else
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Types 225 to 229 each define one value, 0, with a text. Types 225 to 228 put an
            ' English label before the undefined-value text for other values; 229 gives that text
            ' alone.
            Case 225
                EreignisNrELS = 189
                LogNrELS = 0
                If (InfoInfo = 0) Then
                    Ereignis = LG(1726)
                Else
                    Ereignis = "Black list read from transponder: "
                    Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 226    'TRSTYP_COUPLETIME_CHANGED
                EreignisNrELS = 30
                LogNrELS = 0
                If (InfoInfo = 0) Then
                    Ereignis = LG(1370) 'Kupplungszeit geändert
                Else
                    Ereignis = "Couple time changed: "
                    Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 227    'TRSTYP_SIGNALACTIVATE
                EreignisNrELS = 190
                LogNrELS = 4
                If (InfoInfo = 0) Then
                    Ereignis = Format2(LG(1727), LG(249))
                Else
                    Ereignis = "Signaling activated: "
                    Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 228  'TRSTYP_SIGNALDISABLE
                EreignisNrELS = 190
                LogNrELS = 4
                If (InfoInfo = 0) Then
                    Ereignis = Format2(LG(1727), LG(1638))
                Else
                    Ereignis = "Signaling deactivated: "
                    Ereignis = Ereignis & ": " & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            Case 229
                EreignisNrELS = 21 'SITEID_CHA
                LogNrELS = 0

                If (InfoInfo = 0) Then
                    Ereignis = LG(1367) & ".!"
                Else
                    Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Type 230 applies the three-flag scheme to LG(1581), LG(720) and LG(1450).
            Case 230
                Ereignis = "SF3-"
                Ereignis = Ereignis & LG(1720) & ": "
                EreignisNrELS = 189
                LogNrELS = 0

                Dim x1 As String = LG(1581) '"Hupsignal"
                Dim x2 As String = LG(720) '"Optisches Signal"
                Dim x4 As String = LG(1450) '"Aktivieren nach Programmierung"
                Select Case InfoInfo
                    Case 1
                        Ereignis = Ereignis & x1
                    Case 2
                        Ereignis = Ereignis & x2
                    Case 3
                        Ereignis = Ereignis & x1 & ", " & x2
                    Case 4
                        Ereignis = Ereignis & x4
                    Case 5
                        Ereignis = Ereignis & x1 & ", " & x4
                    Case 6
                        Ereignis = Ereignis & x2 & ", " & x4
                    Case 7
                        Ereignis = Ereignis & x1 & ", " & x2 & ", " & x4  'Immer alles neu...
                    Case Else
                        Ereignis = using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            ' Type 231 defaults to event 189 and switches to event 30 only for InfoInfo 0.
            Case 231
                EreignisNrELS = 189
                LogNrELS = 0

                If (InfoInfo = 0) Then
                    EreignisNrELS = 30
                    Ereignis = LG(1250) '"Reset Objekt-ID"
                Else
                    Ereignis = "Object-ID changed: "
                    Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End If

            ' Types 232 and 233 distinguish 0, a reader change at event 189, from 7, which is
            ' event 30 with LG(204) or LG(1442).
            Case 232
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0 'von DOMHID...
                        Ereignis = "Device-ID reader changed"
                    Case 7 'von DOMHID...
                        EreignisNrELS = 30
                        Ereignis = LG(204)
                    Case Else
                        Ereignis = "Device-ID changed: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select

            Case 233
                EreignisNrELS = 189
                LogNrELS = 0

                Select Case InfoInfo
                    Case 0 'von DOMHID...
                        Ereignis = "Area-ID reader changed"
                    Case 7 'von DOMHID...
                        EreignisNrELS = 30
                        Ereignis = LG(1442)
                    Case Else
                        Ereignis = "Area-ID changed: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Type 235 is level 4 for InfoInfo 2 to 5: 2 and 3 are login event 68, and 4 and 5 are
            ' logout event 70. Each of these replaces the "Login/Logout: " prefix with an AddHdLR
            ' text. Other values go to event 189 at level 0 and keep the prefix.
            Case 235
                Ereignis = "Login/Logout: "
                LogNrELS = 4
                Select Case InfoInfo

                    Case 2
                        EreignisNrELS = 68      ' System Login - ist aktiv
                        Ereignis = AddHdLR("OK")
                    Case 3
                        EreignisNrELS = 68       ' System Login - nicht aktiv
                        Ereignis = AddHdLR("NOT OK.!")
                    Case 4
                        EreignisNrELS = 70      ' System Logout - logout requested
                        Ereignis = AddHdLR(LG(9)) ' Logout
                    Case 5
                        EreignisNrELS = 70      ' System Logout - timeout requested
                        Ereignis = AddHdLR("Timeout")
                    Case Else
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            ' Types 237 and 238 use event 299 for InfoInfo 4, as the &H5F branch does when no date
            ' is stored. Their other listed values pick 171, 188 or 172, or keep 189.
            Case 237
                LogNrELS = 0
                Select Case InfoInfo
                    Case 1
                        EreignisNrELS = 171
                    Case 2
                        EreignisNrELS = 188
                    Case 4
                        Ereignis = "Zeitzonen-Tagespläne programmiert"
                        EreignisNrELS = 299 'Nicht anzeigen...
                    Case Else
                        EreignisNrELS = 189
                        LogNrELS = 0
                        Ereignis = "Vacations/holidays, timezones programmed: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select


            Case 238
                EreignisNrELS = 189
                LogNrELS = 0
                Select Case InfoInfo
                    Case 1
                        EreignisNrELS = 172 'TRSTYP_DELSPECIALDAY
                    Case 2
                        Ereignis = LG(1728) '"Urlaub-Programm wurde gelöscht"
                    Case 4
                        Ereignis = LG(1729) '"Zeitzonen-Tagespläne wurden gelöscht"
                        EreignisNrELS = 299 'Nicht anzeigen...
                    Case Else
                        Ereignis = "Vacations/holidays, timezones deleted: "
                        Ereignis = Ereignis & using2I("<Undef. info value: #.#>", InfoTyp, InfoInfo)
                End Select



            ' Unknown info types keep event 256 and level -1, and show the code as "0x" plus two
            ' hex digits, a dash and InfoInfo. Example: InfoTyp 250 with buf(2) = &H60 gives
            ' InfoInfo 3 and "0xFA-3".
            Case Else
                Ereignis = "0x" & hex0(InfoTyp, 2) & "-" & CStr(InfoInfo)

        End Select


        ' Only the &H5F path for devices other than "2F" returns earlier; every other branch
        ' reaches this single assignment.
        EreignisTextMF = Ereignis

    End Function

End Module
