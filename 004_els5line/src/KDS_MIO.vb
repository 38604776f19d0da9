' Drives the relay outputs of I/O devices from two sources: changes on their inputs, and time-zone
' schedules read from the database. Fill_ZZoneMinuten decodes each zone's weekly time string into
' a per-minute bitmap, and IsZZoneActive reads that bitmap back. Execute_IO_Action3 uses the
' bitmap and the device's day of the week, where holidays and vacations count as day 7, to switch
' outputs only when a zone turns on or off; it also closes outputs whose timed run has ended.
' Execute_IO_Action decodes a status word for each device type and applies the linked output
' actions for each changed input, while Execute_IO_Action2 only refreshes the stored states. Every
' switch goes through Set_Kds_Relais, which rebuilds the full four-output mask from the remembered
' output states. Until a zone has been loaded, its bitmap is all zero and the zone reads as
' inactive.
Imports els5line.FUNCTIONS
Imports els5line.DEVICE1
Imports els5line.CONFIG
Imports els5line.KDS10
Imports els5line.ONLINE1
Imports els5line.USINGX
Imports els5line.DOMCOM1

Module KDS_MIO
    ''' <summary>
    ''' Bit masks for the minute bitmap. Within each byte the earliest minute uses BIT_7 and the
    ''' latest uses BIT_0.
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
    ''' Minute bitmap indexed as (zone 1..31, day 1..7, byte 1..180); index 0 of each dimension is
    ''' not used. The 180 bytes hold 8 minutes each, which covers 1440 minutes. Minute m is stored
    ''' in byte m\8+1 at bit 7-(m Mod 8).
    ''' </summary>
    Private ZZoneMinuten(31, 7, 180) As Byte
    ''' <summary>
    ''' Shared buffer that pads or cuts a fetched description to exactly 480 characters, which is 8
    ''' fields of 60 characters each.
    ''' </summary>
    Private s480 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(480)

    Public Function IsFeiertagActive(ByVal FTagKalenderNr As Integer) As Boolean
        Const xtable As String = "quadalin.Feiertage"
        Dim columns(0, 0) As String
        Dim xConstr, where1, Orderby, datum1 As String
        Dim j, xRows, cols As Integer
        Dim hasData As Boolean
        ' One row with one field is enough, because only the number of matches in j is used.
        cols = 1 : xRows = 1 : ReDim columns(xRows, cols)

        datum1 = DateToDB()
        where1 = "Datum"
        xConstr = using2S("where FTagKalenderNr=# and Datum = '#'", FTagKalenderNr, datum1)
        Orderby = ""
        ' On a failed read the function leaves early and returns the default False.
        If Not ReadXRowsXFields(xtable, where1, xConstr, Orderby, cols, xRows, columns, IGNORE_ROWNOTFOUND, False, j, hasData, 0) Then
            columns = Nothing : Exit Function
        End If
        columns = Nothing
        ' A holiday counts as active only when the read reports exactly one row for this calendar
        ' with today's date.
        IsFeiertagActive = (j = 1)

    End Function
    Public Function IsFerienActive(ByVal FTagKalenderNr As Integer) As Boolean
        Const xtable As String = "quadalin.Ferientage"
        Dim columns(0, 0) As String
        Dim xConstr, where1, Orderby, datum1 As String
        Dim j, xRows, cols As Integer
        Dim hasData As Boolean
        ' Reserves space for one row, because the result depends only on the match count j.
        cols = 2 : xRows = 1 : ReDim columns(xRows, cols)

        where1 = "DatumVon,DatumBis"
        datum1 = DateToDB()
        xConstr = using1I("where FTagKalenderNr=#", FTagKalenderNr)
        ' The same date goes into both places, so the range check is inclusive. For example, a
        ' vacation from the 1st to the 5th matches on the 1st and on the 5th.
        xConstr += using2S(" and ((DatumVon <= '#') and (DatumBis >= '#'))", datum1, datum1)
        Orderby = ""
        If Not ReadXRowsXFields(xtable, where1, xConstr, Orderby, cols, xRows, columns, IGNORE_ROWNOTFOUND, False, j, hasData, 0) Then
            columns = Nothing : Exit Function
        End If
        columns = Nothing
        ' Returns True only when the read counts exactly one vacation range around today; zero
        ' rows or a failed read give False.
        IsFerienActive = (j = 1)

    End Function
    Public Function Fill_ZZoneMinuten(ByVal ZeitzonenNr As Integer) As Boolean
        Dim columns(0, 0) As String
        Dim filter, Where1, Orderby, zeitstr As String
        Dim xrows, zrows, cols, j_zeile As Integer
        Dim hasData As Boolean

        ' With -1, all zones are cleared and reloaded. Any other value reloads only that zone,
        ' after clearing days 1..7 and bytes 1..180.
        If ZeitzonenNr = -1 Then    '-1 = alle Zeitzonen löschen
            Array.Clear(ZZoneMinuten, 0, ZZoneMinuten.Length)
            filter = "where ZeitzonenNr between 1 and 31"
            zrows = 31
        Else
            ' Numbers outside 1..31 return False without touching the bitmap or the database.
            If ZeitzonenNr < 1 Or ZeitzonenNr > 31 Then Exit Function
            For xday As Integer = 1 To 7
                For yz As Integer = 1 To 180
                    ZZoneMinuten(ZeitzonenNr, xday, yz) = 0
                Next
            Next
            filter = "where ZeitzonenNr=" & CStr(ZeitzonenNr)
            zrows = 1
        End If
        Where1 = "ZeitzonenNr,ZeitenString"
        Orderby = "order by ZeitzonenNr"
        cols = 2
        ' Room for 31 rows when all zones are loaded, and for 1 row otherwise.
        ReDim columns(zrows, cols)
        If Not ReadXRowsXFields("quadalin.Zeitzonen", Where1, filter, Orderby, cols, zrows, columns, IGNORE_ROWNOTFOUND, False, xrows, hasData, 0) Then
            columns = Nothing
            Exit Function
        End If
        Dim start, minuten, tagnr, stime, etime As Integer
        Dim afield As String
        For j_zeile = 1 To xrows
            ' Despite its name, tagnr holds the zone number from the first column; it selects the
            ' bitmap plane.
            tagnr = valI(columns(j_zeile, 1))
            zeitstr = columns(j_zeile, 2)
            ' The time string is read as 7 days × 3 slots × 8 characters. start moves forward by 8
            ' after every slot, so day d slot s begins at character (d-1)*24+(s-1)*8+1.
            start = 1
            For xday As Integer = 1 To 7            '7 days
                For j As Integer = 1 To 3           '3 timelines
                    afield = Mid(zeitstr, start, 8)
                    ' An all-zero slot is unused and skipped. Otherwise the slot is HHMMHHMM; for
                    ' example "08001230" gives stime 480 and etime 750.
                    If afield <> StringS("0", 8) Then
                        stime = valI(Mid(afield, 1, 2)) * 60 + valI(Mid(afield, 3, 2))  '= Start (0..1440min)
                        etime = valI(Mid(afield, 5, 2)) * 60 + valI(Mid(afield, 7, 2))  '= Ende (0..1440min)
                        ' Both ends are included, and the end is capped at 1439, so "00002400"
                        ' fills the whole day. If the end is before the start, nothing is set.
                        ' Minute 605 falls in byte 76 (605\8+1); 605 Mod 8 = 5 selects BIT_2.
                        For minuten = stime To Math.Min(etime, 1439)
                            Select Case minuten Mod 8
                                ' Slots are ORed together, so overlapping time ranges merge
                                ' instead of overwriting each other.
                                Case 0 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_7
                                Case 1 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_6
                                Case 2 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_5
                                Case 3 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_4
                                Case 4 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_3
                                Case 5 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_2
                                Case 6 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_1
                                Case 7 : ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) = ZZoneMinuten(tagnr, xday, minuten \ 8 + 1) Or BIT_0
                            End Select
                        Next
                    End If
                    start += 8
                Next
            Next
        Next
        columns = Nothing
        ' Reached only after a successful read; each early exit returns False.
        Fill_ZZoneMinuten = True
    End Function
    Public Function IsZZoneActive(ByVal zzone As Integer, ByVal xTag As Integer, ByVal Minuten As Integer) As Boolean
        ' Same mapping used by Fill_ZZoneMinuten. The caller must pass a zone 1..31, a day 1..7
        ' and minutes 0..1439, because indexes are not checked here.
        Dim dbyte As Integer = Minuten \ 8 + 1
        Dim bitnr = Minuten Mod 8
        Select Case bitnr
            ' The masked byte becomes a Boolean, so any non-zero bit gives True.
            Case 0 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_7
            Case 1 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_6
            Case 2 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_5
            Case 3 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_4
            Case 4 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_3
            Case 5 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_2
            Case 6 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_1
            Case 7 : IsZZoneActive = ZZoneMinuten(zzone, xTag, dbyte) And BIT_0
        End Select
    End Function
    Public Function Get_KDS_IO_ZE_Zuordnung(ByRef io_xdev As DeviceType) As Boolean
        ' Falls der Leser nur als I/O-Gerät verwendet wird, ist hier öffnen_nach/schließen_nach entscheidend, welches Relais offen/geschlossen wird.
        Array.Clear(io_xdev.ausgZZone, 0, io_xdev.ausgZZone.Length)
        ' Clearing statZZone resets every output to state 0, which is neither 1 nor -1.
        ' Execute_IO_Action3 therefore acts on the next zone check whichever way the zone stands.
        Array.Clear(io_xdev.statZZone, 0, io_xdev.statZZone.Length)

        Dim columns(0, 0) As String
        Dim Filter, Where As String
        Dim i, xRows As Integer
        Dim aus, zzo As Integer
        Dim hasData As Boolean

        Where = "Ausgang,ZeitzonenNr"
        ' Only links with a zone number above 0 are read. Ordering by output means that when one
        ' output has several rows, the last one read wins.
        Filter = "where O_DeviceNr=" & CStr(io_xdev.DeviceNr) & " and ZeitzonenNr >0"
        Dim orderby = "order by Ausgang"
        Dim cols% = 4
        Dim rows% = 2
        ReDim columns(cols, rows)

        If Not ReadXRowsXFields("quadalin.IO_ZE_Device_Zuordnung", Where, Filter, orderby, rows, cols, columns, IGNORE_ROWNOTFOUND, False, xRows, hasData, 0) Then
            columns = Nothing
            Exit Function
        End If
        For i = 1 To xRows
            aus = valI(columns(i, 1))
            zzo = valI(columns(i, 2))
            ' Only outputs 1..4 with zone numbers below 32 are kept; other rows are ignored.
            If aus >= 1 And aus <= 4 Then
                If zzo < 32 Then
                    io_xdev.ausgZZone(aus) = zzo
                End If
            End If
        Next i

        columns = Nothing
        ' Returns True only after a successful read, even when no rows matched.
        Get_KDS_IO_ZE_Zuordnung = True

    End Function
    '-------------------------------------------------------------------------------------------
    ' Get_IO_Description
    '   reads the Database-Table Devices.DX_C3 and returns the name of an input or output.
    '-------------------------------------------------------------------------------------------
    Private Function Get_IO_Description(ByRef io_xdev As DeviceType, ByVal eingang As Integer, ByVal ausgang As Integer, ByRef DbError As Boolean) As String
        Dim helps As String = ""
        ' The description is fetched once and kept in the device. After padding it is 480
        ' characters, so a device with no stored text still gets a non-empty cache and is not
        ' queried again.
        If io_xdev.IO_Description = "" Then
            Dim xfield = "DX_C3"
            Dim Filter = "where DeviceNr=" & io_xdev.DeviceNr
            helps = Get_Field("quadalin.Devices", xfield, Filter, DbError)
            s480.Value = helps
            io_xdev.IO_Description = s480.Value
        End If
        Dim xi As Integer
        If eingang > 0 Then
            ' Inputs 1..4 use 60-character fields 0..3; for example, input 2 starts at character
            ' 61.
            xi = (eingang - 1) * 60 + 1
            helps = Trim(Mid(io_xdev.IO_Description, xi, 60))

            If helps = "" Then
                ' When a field is blank, a generic label is built; xLG_DB = 1 selects the "E"
                ' prefix instead of "I".
                If xLG_DB = 1 Then
                    helps = "E: " & eingang
                Else
                    helps = "I: " & eingang
                End If
            End If
            Get_IO_Description = helps
        Else
            ' Outputs 1..4 use fields 4..7; for example, output 1 starts at character (1+3)*60+1 =
            ' 241.
            xi = (ausgang + 3) * 60 + 1
            helps = Trim(Mid(io_xdev.IO_Description, xi, 60))
            If helps = "" Then
                If xLG_DB = 1 Then
                    helps = "A: " & ausgang
                Else
                    helps = "O: " & ausgang
                End If
            End If
            Get_IO_Description = helps
        End If

    End Function
    Private Function Set_Kds_Relais(ByRef o_xdev As DeviceType, ByVal ausgang As Integer, ByVal DoSetAction As Boolean) As Boolean
        Dim blank As String = ""
        Dim i As Integer
        Dim helps As String
        Dim xData As Integer = 0
        ' Outputs 1..4 map to mask values 16, 32, 64 and 128 (bits 4..7).
        Dim a As Integer = 16
        For i = 1 To 4
            ' Only the target output takes the new state; the others keep their remembered state,
            ' so the whole mask is sent. For example, setting output 2 while output 4 is already
            ' on gives 32 Or 128 = 160.
            If i = ausgang Then
                If DoSetAction = True Then
                    xData = xData Or a
                    ' The remembered state changes before any sending, so it is updated even when
                    ' the device is not online.
                    o_xdev.ausgang(i) = True
                Else
                    o_xdev.ausgang(i) = False
                End If
            Else
                If o_xdev.ausgang(i) = True Then
                    xData = xData Or a
                End If
            End If
            a = a * 2
        Next
        ' The command is sent only when OnlineStatus is -1. Otherwise a red "no connection" line
        ' is logged and the function returns the default False.
        If o_xdev.OnlineStatus = -1 Then
            Set_Kds_Relais = Send_DomCom(o_xdev, "M", xData, 2, blank, False)
        Else
            helps = LeserNameX(o_xdev)
            onlineF.AddToText(vbTab & using1S(lg(89), helps), 12, False, False)
        End If

    End Function
    ''' <summary>
    ''' stat1 is the new status and stat1x the previous one; equal values do nothing. Changed inputs
    ''' run their links from quadalin.IO_Device_Zuordnung.
    ''' </summary>
    Public Sub Execute_IO_Action(ByRef i_xdev As DeviceType, ByVal stat1 As Integer, ByVal stat1x As Integer)
        Dim xz As Boolean
        Dim zelle() As Boolean = {False, False, False, False, False}
        Dim xzelle() As Boolean = {False, False, False, False, False}
        Dim ie, max_ie, ic As Integer
        Dim z_sql, of_sql, lz_sql As String
        Dim columns(0, 0) As String
        Dim xrows, xcols, xrows2 As Integer
        Dim minutenJetzt As Integer
        Dim DbError As Boolean
        Dim io_xdev As New DeviceType : io_xdev.Initialize()
        Dim lz_xdev As New DeviceType : lz_xdev.Initialize()
        ' An unchanged status word does nothing at all, not even a state refresh.
        If stat1 <> stat1x Then
            Dim hasData As Boolean
            Dim a1i, e1, e2 As Integer
            Dim e1x, e2x, a1x As Integer
            Dim LeserName As String
            Dim IO_name As String
            Dim IO_namex As String
            Dim blank As String
            Dim xwh As Boolean
            Dim moreworktodo As Integer
            Dim button As String
            Dim button_xdev_index As Integer
            Dim datentyp11 As String = i_xdev.DeviceTyp1.Value
            Select Case datentyp11
                Case "12" ' KDS-MIO4
                    ' For this type, the low nibble holds the outputs in reverse order (bit 0 is
                    ' output 4, bit 3 is output 1). The next nibble holds the inputs in the same
                    ' reversed order, and a set bit means active.
                    For ie = 4 To 1 Step -1
                        a1i = stat1 And 1
                        i_xdev.ausgang(ie) = (a1i = 1)
                        stat1 = stat1 \ 2
                    Next ie

                    ' Drops the output nibble of the previous status, so only the input bits are
                    ' compared.
                    stat1x = stat1x \ 16

                    For ie = 4 To 1 Step -1
                        a1i = stat1 And 1
                        a1x = stat1x And 1
                        If a1i <> a1x Then
                            zelle(ie) = (a1i = 1)
                            xzelle(ie) = True
                            ' The loop runs from 4 down to 1, so the first change found is the
                            ' highest changed input, and the link loop stops there. For example, a
                            ' status word of 144 (1001 0000) makes inputs 1 and 4 active and all
                            ' outputs inactive.
                            If max_ie = 0 Then max_ie = ie ' Der höchste geänderte Eingang (Abbruch-Bedingung)
                        End If
                        i_xdev.eingang(ie) = (a1i = 1)
                        stat1 = stat1 \ 2
                        stat1x = stat1x \ 2
                    Next ie
                Case "13" ' TFL (adapted from ELS-TFL)
                    ' A single input on bit 0 that is active low: a bit value of 0 means active.
                    e1 = stat1 And 1
                    e1x = stat1x And 1
                    If e1 <> e1x Then
                        zelle(1) = (e1 = 0) ' Platine 1.7 LED rot
                        xzelle(1) = True ' Platine 1.7 LED rot
                        max_ie = 1
                    End If
                    i_xdev.eingang(1) = (e1 = 0)
                Case "15" ' KDS-SIO22
                    ' Eingänge
                    For ie = 1 To 4
                        ' Inputs 1..4 on bits 0..3, active low. Because the loop counts upward,
                        ' max_ie ends as the highest changed input.
                        e2 = stat1 And 1
                        e2x = stat1x And 1
                        If e2 <> e2x Then
                            zelle(ie) = (e2 = 0)
                            xzelle(ie) = True
                            max_ie = ie
                        End If
                        i_xdev.eingang(ie) = (e2 = 0)
                        stat1 = stat1 \ 2
                        stat1x = stat1x \ 2
                    Next ie
                Case "17" ' KDS-ASM22
                    ' Eingänge
                    For ie = 1 To 4
                        e2 = stat1 And 1
                        e2x = stat1x And 1
                        If e2 <> e2x Then
                            zelle(ie) = (e2 = 0)
                            xzelle(ie) = True
                            max_ie = ie
                        End If
                        i_xdev.eingang(ie) = (e2 = 0)
                        stat1 = stat1 \ 2
                        stat1x = stat1x \ 2
                    Next ie

                    ' Ausgänge
                    For ie = 1 To 4
                        ' Outputs 1..4 come from bits 4..7 and are active high. Their previous
                        ' values are read but never compared, so output changes do not trigger
                        ' links.
                        e2 = stat1 And 1
                        e2x = stat1x And 1
                        i_xdev.ausgang(ie) = (e2 = 1)
                        stat1 = stat1 \ 2
                        stat1x = stat1x \ 2
                    Next ie
            End Select
            If DebugOn Then
                z_sql = i_xdev.DeviceTyp1.Value & "." & i_xdev.DeviceSNr.Value & " - Eingänge="
                For ie = 1 To 4
                    ' CInt(True) is -1, so Abs gives the digits 1 and 0 in the debug line.
                    z_sql &= CStr(Math.Abs(CInt(i_xdev.eingang(ie))))
                Next ie
                z_sql &= " - Ausgänge="
                For ie = 1 To 4
                    z_sql &= CStr(Math.Abs(CInt(i_xdev.ausgang(ie))))
                Next ie
                onlineF.AddToText(z_sql, 5, True, False)                         '5=yellow
            End If
            If max_ie > 0 Then
                ' Dateien vom IO-Reader suchen... die vorher mit "I" gewählt wurden.
                of_sql = "O_DeviceNr,Ausgang,Zeitdauer,Oeffner"
                lz_sql = ""
                'Anzahl der verbundenen Eingänge bestimmen
                xrows = MaxI(1, (ActiveDevices * 4))
                xcols = 4
                ReDim columns(xrows, xcols)
                For ie = 1 To max_ie ' alle Eingänge checken
                    ' Only inputs whose bit changed are processed; unchanged inputs below max_ie
                    ' are skipped.
                    If xzelle(ie) = True Then
                        ' Anzahl der verbundenen Eingänge bestimmen
                        z_sql = "where I_DeviceNr=" & CStr(i_xdev.DeviceNr) & " and Eingang=" & CStr(ie)
                        If Not ReadXRowsXFields("quadalin.IO_Device_Zuordnung", of_sql, z_sql, lz_sql, xcols, xrows, columns, IGNORE_ROWNOTFOUND, False, xrows2, hasData, 0) Then
                            columns = Nothing
                            Exit Sub
                        End If
                        For ic = 1 To xrows2
                            ' ausgehend vom oben festgelegten Leser
                            a1i = valI(columns(ic, 1))          ' O_DeviceNr
                            e1 = valI(columns(ic, 2))           ' Ausgang
                            a1x = valI(columns(ic, 3))          ' Zeitdauer

                            xwh = (columns(ic, 4) = "1")        ' Oeffner

                            moreworktodo = 0 ' Default: no change
                            ' -1 marks the sending device itself as the target, so the result is
                            ' written back to i_xdev.
                            button_xdev_index = -1
                            ' xz is the changed input state XOR the normally-closed flag: an input
                            ' that turned active on a normal link, or turned inactive on a
                            ' normally-closed link, asks for "activate".
                            If zelle(ie) = True Then
                                If xwh Then xz = False Else xz = True
                            Else ' nur wenn "zelle(ie)" = False ist übergeben...
                                If xwh Then xz = True Else xz = False
                            End If
                            If a1i = i_xdev.DeviceNr Then ' the button we are working on right now...
                                lz_xdev = i_xdev
                            Else ' another button...
                                ' Index 0 means the target device is not in the active list. The
                                ' intended action is logged together with a "no connection" line,
                                ' and that link is skipped.
                                button_xdev_index = Get_DeviceIndex(a1i) ' >0 =other button 
                                If button_xdev_index = 0 Then ' button not found on the list...
                                    LeserName = LeserNameX50(i_xdev)
                                    IO_name = Get_IO_Description(i_xdev, ie, 0, DbError)
                                    button = LeserName & " - " & IO_name
                                    LeserName = Get_LeserName(a1i)
                                    lz_xdev = io_xdev
                                    lz_xdev.DeviceNr = a1i       ' get DeviceNr
                                    If xz Then
                                        blank = " --> [+] --> "
                                    Else
                                        blank = " --> [--] --> "
                                    End If
                                    IO_namex = Get_IO_Description(lz_xdev, 0, e1, DbError)
                                    button = button & blank & LeserName & " - " & IO_namex
                                    onlineF.AddToText(button, 9, False, False)                         '9 
                                    onlineF.AddToText(vbTab & using1S(lg(89), LeserName), 12, False, False)   '12= red, "keine Verbindung..."
                                    Continue For
                                Else ' the other button is in our List of Devices
                                    lz_xdev = xDevice(button_xdev_index)
                                End If
                            End If
                            If xz Then
                                ' Duration code for activate: -3 only closes, -2 only opens, -1
                                ' toggles outputs 1..4 by their remembered state, 0 opens, and any
                                ' other value opens and starts a timer.
                                If a1x = -3 Then
                                    moreworktodo = -1 ' close only
                                ElseIf a1x = -2 Then
                                    moreworktodo = 1 ' open only
                                ElseIf a1x = -1 Then
                                    If e1 >= 1 And e1 <= 4 Then
                                        If lz_xdev.ausgang(e1) = True Then   ' Open & leave open until a= 0
                                            moreworktodo = -1 ' close only
                                        Else                                     ' Close always
                                            moreworktodo = 1 ' open only
                                        End If
                                    End If
                                ElseIf a1x = 0 Then  'open & close from konfig
                                    moreworktodo = 1
                                Else
                                    moreworktodo = 1
                                    If e1 >= 1 And e1 <= 4 Then
                                        ' The duration is stored in seconds together with the
                                        ' start second of the day. Execute_IO_Action3 later
                                        ' compares these to close the output.
                                        lz_xdev.ausgZeit(e1) = a1x
                                        lz_xdev.TagesSek(e1) = TimeToSeconds(minutenJetzt)
                                    End If
                                End If
                            Else
                                ' delay is the only allowwed command from a button
                                If a1x <> -3 And a1x <> -2 And a1x <> -1 Then
                                    ' stop is standard?
                                    If a1x = 0 Then
                                        moreworktodo = -1
                                    End If
                                End If
                            End If
                            If moreworktodo Then
                                If moreworktodo = -1 Then
                                    blank = " --> [--] --> "
                                Else
                                    blank = " --> [+] --> "
                                End If
                                LeserName = LeserNameX50(i_xdev)                ' Leser-Name des Senders
                                IO_name = Get_IO_Description(i_xdev, ie, 0, DbError)              ' Eingangs-Name des Senders
                                button = LeserName & " - " & IO_name
                                LeserName = LeserNameX50(lz_xdev)               ' Leser-Name des Empfängers
                                IO_namex = Get_IO_Description(lz_xdev, 0, e1, DbError)   ' Ausgangs-Name des Empfängers
                                button = button & blank & LeserName & " - " & IO_namex
                                onlineF.AddToText(button, 9, False, False)         '9
                                ' Set_Kds_Relais updates lz_xdev's remembered outputs, and the
                                ' copy is then stored back. This lets later links in the same
                                ' loop, such as a -1 toggle, see the new state.
                                Set_Kds_Relais(lz_xdev, e1, moreworktodo = 1)

                                If button_xdev_index = -1 Then
                                    i_xdev = lz_xdev
                                Else
                                    xDevice(button_xdev_index) = lz_xdev
                                End If
                            End If
                        Next ic
                    End If
                Next ie '  alle Eingänge checken

                columns = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decodes the status word with the same bit layouts as Execute_IO_Action, but without
    ''' comparing to a previous status or running any links.
    ''' </summary>
    Public Sub Execute_IO_Action2(ByRef i_xdev As DeviceType, ByVal stat1 As Integer)
        ' Aktion des Relais aktualisieren....
        Dim h2 As String
        Dim ie As Integer
        Dim xzelle As Integer
        Dim datentyp11 As String = i_xdev.DeviceTyp1.Value
        Select Case datentyp11
            ' Low nibble holds the outputs and the next nibble the inputs, both in reverse order
            ' and active high.
            Case "12" ' KDS-MIO4
                For ie = 4 To 1 Step -1
                    xzelle = stat1 And 1
                    i_xdev.ausgang(ie) = (xzelle = 1)
                    stat1 = stat1 \ 2
                Next ie

                For ie = 4 To 1 Step -1
                    xzelle = stat1 And 1
                    i_xdev.eingang(ie) = (xzelle = 1)
                    stat1 = stat1 \ 2
                Next ie
            ' Single input on bit 0, active low.
            Case "13" ' TFL (adapted from ELS-TFL)
                xzelle = stat1 And 1
                i_xdev.eingang(1) = (xzelle = 0)
            Case "15" ' KDS-SIO22
                ' Eingänge
                For ie = 1 To 4
                    xzelle = stat1 And 1
                    i_xdev.eingang(ie) = (xzelle = 0)
                    stat1 = stat1 \ 2
                Next ie
            Case "17" ' KDS-ASM22
                ' Eingänge
                For ie = 1 To 4
                    xzelle = stat1 And 1
                    i_xdev.eingang(ie) = (xzelle = 0)
                    stat1 = stat1 \ 2
                Next ie
                ' Ausgänge
                For ie = 1 To 4
                    xzelle = stat1 And 1
                    i_xdev.ausgang(ie) = (xzelle = 1)
                    stat1 = stat1 \ 2
                Next ie
        End Select
        If DebugOn Then
            h2 = i_xdev.DeviceTyp1.Value & "." & i_xdev.DeviceSNr.Value & " - Eingänge="
            For ie = 1 To 4
                h2 = h2 & CStr(Math.Abs(CInt(i_xdev.eingang(ie))))
            Next ie
            h2 = h2 & " - Ausgänge="
            For ie = 1 To 4
                h2 = h2 & CStr(Math.Abs(CInt(i_xdev.ausgang(ie))))
            Next ie
            onlineF.AddToText(h2, 5, True, False)                         '5=yellow
        End If
    End Sub

    Public Sub Execute_IO_Action3(ByRef o_xdev As DeviceType)
        Dim blank As String
        Dim LeserName As String
        Dim LeserName50 As String
        Dim SekundenTagJetzt As Integer
        Dim MinutenTagJetzt As Integer
        Dim output, xZne As Integer
        Dim DbError As Boolean
        ' Once an hour, type "17" devices get version "?". That mark is what triggers the zone
        ' check below for each such device.
        If Counter60kds Then
            ' 1 mal pro Stunde...
            ' Die Firmware-Version auf "?" setzen, regt die Firmware-Version-Abfrage an...
            Counter60kds = False
            For j As Integer = 1 To ActiveDevices
                If xDevice(j).DeviceTyp1.Value = "17" Then
                    xDevice(j).DeviceVersion = "?"
                End If
            Next j
        End If
        ' Once a day, the cached day of week is reset, so the next zone check works out the day
        ' and the holiday state again.
        If TagesWechselKds Then
            TagesWechselKds = False
            ' 1 mal pro Tag...
            ' Wochentag zurücksetzen, erzwingt die Neubestimmung des Wochentags...
            For j As Integer = 1 To ActiveDevices
                If xDevice(j).DeviceTyp1.Value = "17" Then
                    xDevice(j).Wochentag = 0
                End If
            Next j
        End If

        ' The zone lookup below uses MinutenTagJetzt as it stands after this call, and the timer
        ' check uses the returned seconds.
        SekundenTagJetzt = TimeToSeconds(MinutenTagJetzt)
        ' Clearing the mark means zones are evaluated once for each time the mark is set, not on
        ' every call.
        If o_xdev.DeviceVersion = "?" Then
            o_xdev.DeviceVersion = ""
            For output = 1 To 4
                xZne = o_xdev.ausgZZone(output)
                If xZne > 0 Then ' zone checking is set for this relay
                    ' The day is cached in Wochentag: Monday gives 1 and Sunday gives 7. With a
                    ' calendar assigned, an active vacation or holiday forces day 7, so Sunday's
                    ' schedule applies.
                    If o_xdev.Wochentag = 0 Then
                        If o_xdev.FTagKalenderNr = 0 Then ' no public holiday active
                            o_xdev.Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
                        Else
                            If IsFerienActive(o_xdev.FTagKalenderNr) Then
                                o_xdev.Wochentag = 7
                            Else
                                If IsFeiertagActive(o_xdev.FTagKalenderNr) Then
                                    o_xdev.Wochentag = 7
                                Else
                                    o_xdev.Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
                                End If
                            End If
                        End If
                    End If
                    If IsZZoneActive(xZne, o_xdev.Wochentag, MinutenTagJetzt) Then ' Zonen-Time is active
                        ' statZZone stores the last action (1 for on, -1 for off), so the relay is
                        ' switched and logged only when the zone state changes.
                        If o_xdev.statZZone(output) <> 1 Then
                            ' Aktion anzeigen und ausführen
                            o_xdev.statZZone(output) = 1 ' 1= [+]
                            blank = lg(165) & ": " & CStr(xZne) & " --> [+] --> "     ' Zeitzone aktiviert
                            LeserName = LeserNameX50(o_xdev)
                            LeserName50 = Get_IO_Description(o_xdev, 0, output, DbError)        ' name des elsWebs/ausgangs
                            blank = blank & LeserName & " - " & LeserName50
                            onlineF.AddToText(blank, 9, False, False)
                            Set_Kds_Relais(o_xdev, output, True)
                        End If
                    Else
                        If o_xdev.statZZone(output) <> -1 Then
                            ' der status auf der "--" setzen un die Aktion ausführen 
                            o_xdev.statZZone(output) = -1
                            blank = lg(165) & ": " & CStr(xZne) & " --> [--] --> "    ' Zeitzone nicht aktiviert/deaktiviert
                            LeserName = LeserNameX50(o_xdev)
                            LeserName50 = Get_IO_Description(o_xdev, 0, output, DbError)        ' name des elsWebs/ausgangs
                            blank = blank & LeserName & " - " & LeserName50
                            onlineF.AddToText(blank, 9, False, False)
                            Set_Kds_Relais(o_xdev, output, False)
                        End If
                    End If
                End If
            Next output  'for outputs 1..4
        End If
        ' Time management - the time has expired
        For output = 1 To 4
            If o_xdev.ausgZeit(output) <> 0 Then
                ' if the actual time is smaller, then it has been wrapped around midnight. Time to add
                Dim sekJetzt As Integer = SekundenTagJetzt
                ' A start second later than now means the timer crossed midnight. For example, a
                ' start of 86000 and a time now of 300 gives 86700-86000 = 700 seconds, which ends
                ' a 600-second run.
                If sekJetzt < o_xdev.TagesSek(output) Then sekJetzt += 86400

                If sekJetzt - o_xdev.TagesSek(output) >= o_xdev.ausgZeit(output) Then
                    ' Aktion anzeigen und ausführen
                    blank = lg(177) & ": " & CStr(o_xdev.ausgZeit(output)) & " " & lg(107) & " --> [--] --> "    ' Time
                    LeserName = LeserNameX50(o_xdev)
                    LeserName50 = Get_IO_Description(o_xdev, 0, output, DbError)        ' name des elsWebs/ausgangs
                    blank = blank & LeserName & " - " & LeserName50
                    onlineF.AddToText(blank, 9, False, False)
                    Set_Kds_Relais(o_xdev, output, False)
                    ' Resetting the duration to 0 stops the timer, so the output is closed only
                    ' once.
                    o_xdev.ausgZeit(output) = 0
                End If
            End If
        Next output  'for outputs 1..4

    End Sub
End Module
