' Gathers device settings and calendar data, from device replies and database tables, and loads
' them into the shared domcom object. Read_EpromType_All asks each online device whose EpromType
' is still empty for its type, first in parallel through the DC threads and then one device at a
' time over Send_DomCom. It stores each reply and adjusts the device's transponder wait time and
' add-on info, committing the changes once at the end. The Prepare_ functions read holiday,
' vacation, daylight-saving and time-zone rows and write them into domcom's FTagBuf or zone
' buffers. Each one resets FTagCount or ZZoneCount first, so the count reflects only the most
' recent call.
Partial Module DEVICE1

    ''' <summary>
    ''' Returns True when there are no active devices or when every settings write succeeded, and
    ''' False when a transponder or add-on write failed. Failed device replies do not make the
    ''' result False; they only change OnlineStatus.
    ''' </summary>
    Function Read_EpromType_All() As Boolean
        Dim i As Integer
        Dim lTmp As String
        Dim s8x_astr As String
        Dim s8xdata As String
        Dim hi85astr As String
        Dim hi85data As String
        Dim hi85lng As Integer
        Dim actdev As Integer
        Dim zDoSave As Boolean
        Dim bFehler As Boolean
        Dim waittime As Integer
        Dim i_bOK As Boolean

        If ActiveDevices = 0 Then
            Read_EpromType_All = True : Exit Function
        End If

        zDoSave = False
        ' Phase one runs only when DC threads are available. The S8X request is queued for every
        ' online device (OnlineStatus -1) with no EpromType, all threads run together, and the
        ' results are read back by device index.
        If DCThreadsAvailable(False) Then
            s8x_astr = "S8X"
            Call domcom.Set_EpromAddr(0, -1)
            Call SetDCThreadsSendDataAll()
            For i = 1 To ActiveDevices
                If xDevice(i).OnlineStatus = -1 Then
                    If xDevice(i).EpromType = "" Then
                        Call SetDCThreadSendStruc(i, s8x_astr, -1, False)
                    End If
                End If
            Next i
            Call RunDCThreads(False, 1, False)
            For i = 1 To ActiveDevices
                ' Only replies with result 0 are parsed. A device without such a reply keeps an
                ' empty EpromType, so the sequential phase below asks it again.
                If GetDCThreadResult(i) = 0 Then
                    s8xdata = GetDCThreadRecvData(i)
                    ' Reply layout: characters 1–2 are the EPROM type, 3–4 go into hi85astr and
                    ' are not used further, and 5–14 hold the add-on number.
                    lTmp = Mid(s8xdata, 1, 2)
                    hi85astr = Mid(s8xdata, 3, 2)
                    hi85data = Mid(s8xdata, 5, 10)

                    xDevice(i).EpromType = lTmp
                    ' The wait time depends on DeviceTyp1, and the same table is repeated in the
                    ' sequential phase, so both copies must change together. For "36" the
                    ' transponder mode chooses the value: 32000 when indexed, 300 when
                    ' intelligent, otherwise 3000.
                    Select Case xDevice(i).DeviceTyp1.Value
                        Case "3C"
                            waittime = 32000
                        Case "3E"
                            waittime = 3000
                        Case "3F"
                            waittime = 3000
                        Case "36"
                            If PRO_TRSMODE_INDIZIERT Then
                                waittime = 32000
                            ElseIf PRO_TRSMODE_INTELLIGENT Then
                                waittime = 300
                            Else
                                waittime = 3000
                            End If
                        Case "42"
                            waittime = 3000
                        Case Else
                            waittime = 1000
                    End Select

                    ' The database write through Set_DeviceTransponder happens first, and the
                    ' in-memory value changes only when it succeeds. zDoSave records that a commit
                    ' is needed.
                    If xDevice(i).Max_Transponder <> waittime Then
                        If Set_DeviceTransponder(xDevice(i).DeviceNr, waittime, False) Then
                            xDevice(i).Max_Transponder = waittime
                            zDoSave = True
                        Else
                            ' A failed transponder write jumps straight to ENDE_L and skips the
                            ' whole sequential phase, but the status restore and commit there
                            ' still run.
                            bFehler = True : GoTo ENDE_L
                        End If
                    End If

                    ' hi85data is parsed as an integer after RemoveEndingNull, and a value that
                    ' differs is written through Set_DeviceAddOnInfo.
                    hi85lng = valI(RemoveEndingNull(hi85data))
                    If hi85lng <> xDevice(i).AddOnInfo Then
                        If Set_DeviceAddOnInfo(xDevice(i).DeviceNr, hi85lng, False) Then
                            xDevice(i).AddOnInfo = hi85lng
                            zDoSave = True
                        Else
                            ' This failure leaves only the phase-one loop, so the sequential phase
                            ' still runs and the function returns False.
                            bFehler = True : Exit For
                        End If
                    End If
                End If
            Next i
        End If


        ' Phase two works device by device on those still without an EpromType. "C" is sent to all
        ' of them first, Do_WaitData follows, and each one is then read back with a second send.
        ' DeviceTyp1 "17" is skipped throughout.
        s8xdata = "" : hi85data = "" : lTmp = ""
        s8x_astr = "C"
        actdev = 0
        For i = 1 To ActiveDevices
            If xDevice(i).DeviceTyp1.Value <> "17" Then
                If xDevice(i).OnlineStatus = -1 Then
                    If xDevice(i).EpromType = "" Then
                        Call domcom.Set_EpromAddr(1, 4)
                        ' A successful first send records the device. actdev ends as the highest
                        ' such index and bounds the read-back loop below.
                        If Send_DomCom(xDevice(i), s8x_astr, -1, 1, lTmp, False) Then
                            'gefunden
                            actdev = i
                            xDevice(i).Step1Done = True

                        Else
                            ' A device that does not answer gets status 0 while modem programming
                            ' is active and 1 otherwise. In both cases it no longer matches
                            ' OnlineStatus -1, so the read-back loop skips it.
                            If ModemProgIsActive Then
                                xDevice(i).OnlineStatus = 0 ' verloren
                            Else
                                xDevice(i).OnlineStatus = 1
                            End If
                        End If
                    End If
                End If
            End If
            ' CancelProgram is checked after each device, so a cancel stops sending at once; the
            ' read-back loop checks it too.
            If CancelProgram Then
                Exit For
            End If
        Next i

        If actdev > 0 Then 'min 1 device found
            ' Called only when at least one device answered, and given the request plus the last
            ' answering index.
            Call Do_WaitData(s8x_astr, actdev)
        End If


        ' Stops at actdev. Every qualifying device after it either failed its first send and went
        ' offline or was never reached because of a cancel.
        For i = 1 To actdev
            If xDevice(i).DeviceTyp1.Value <> "17" Then
                If xDevice(i).OnlineStatus = -1 Then
                    If xDevice(i).EpromType = "" Then
                        ' Each DeviceTyp2 group gets its type differently. The "15"…"3F" group
                        ' asks for S8X, except DeviceTyp1 "15" with a version starting "V1", which
                        ' asks for "C". "16" asks for "C" at address (1, 56). The "22" group and
                        ' the precise group are not asked and get "FF". All other types ask for
                        ' "C" at (1, 4).
                        Select Case xDevice(i).DeviceTyp2.Value
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                If (xDevice(i).DeviceTyp1.Value = "15") And (Left(xDevice(i).DeviceVersion, 2) = "V1") Then
                                    Call domcom.Set_EpromAddr(1, 4)
                                    i_bOK = Send_DomCom(xDevice(i), s8x_astr, -1, 2, lTmp, False)
                                    ' The V1 path gets no add-on data, so hi85data is emptied
                                    ' instead of keeping another device's reply.
                                    hi85data = ""
                                Else
                                    i_bOK = Send_DomCom(xDevice(i), "S8X", -1, 2, s8xdata, False)
                                    ' After a failed send the reply becomes 20 zeros, so the
                                    ' fields below never keep the previous device's data. The
                                    ' device is then marked offline further down.
                                    If Not i_bOK Then s8xdata = StringS("0", 20)
                                    lTmp = Mid(s8xdata, 1, 2)
                                    hi85astr = Mid(s8xdata, 3, 2)
                                    hi85data = Mid(s8xdata, 5, 10)
                                End If

                            Case "16"

                                Call domcom.Set_EpromAddr(1, 56)
                                i_bOK = Send_DomCom(xDevice(i), s8x_astr, -1, 2, lTmp, False)

                            Case "22", "47", "4B", "4F"
                                lTmp = "FF" : i_bOK = True
                            Case "26", "2E", "2F", "48", "28", "50", "53", "58", "5C", "62", "71" 'precise
                                lTmp = "FF" : i_bOK = True
                            Case Else
                                Call domcom.Set_EpromAddr(1, 4)
                                i_bOK = Send_DomCom(xDevice(i), s8x_astr, -1, 2, lTmp, False)
                        End Select

                        If i_bOK Then
                            xDevice(i).EpromType = lTmp

                            ' Waittime umstellen (für NON_PRECISE-Geräte können nur Vielfache von 100 verwendet werden)
                            waittime = xDevice(i).Max_Transponder
                            Select Case xDevice(i).DeviceTyp2.Value
                                Case "15", "32", "34", "36", "3C", "3E", "3F"
                                    Select Case xDevice(i).DeviceTyp1.Value
                                        Case "3C"
                                            waittime = 32000
                                        Case "3E"
                                            waittime = 3000
                                        Case "3F"
                                            waittime = 3000
                                        Case "36"
                                            If PRO_TRSMODE_INDIZIERT Then
                                                waittime = 32000
                                            ElseIf PRO_TRSMODE_INTELLIGENT Then
                                                waittime = 300
                                            Else
                                                waittime = 3000
                                            End If
                                        Case "42"
                                            waittime = 3000
                                        Case Else
                                            waittime = 1000
                                    End Select
                                    ' Only this group updates AddOnInfo, using hi85data from its
                                    ' S8X reply.
                                    hi85lng = valI(RemoveEndingNull(hi85data))
                                    If hi85lng <> xDevice(i).AddOnInfo Then
                                        If Set_DeviceAddOnInfo(xDevice(i).DeviceNr, hi85lng, False) Then
                                            xDevice(i).AddOnInfo = hi85lng
                                            zDoSave = True
                                        Else
                                            bFehler = True : Exit For
                                        End If
                                    End If

                                Case "16" '2353, 22(2321)
                                    waittime = 32000 : lTmp = "FF"
                                Case "22", "47", "4B", "4F"
                                    ' The transponder mode chooses the value here, as it does for
                                    ' DeviceTyp1 "36": 32000 when indexed, 300 when intelligent,
                                    ' otherwise 3000.
                                    If PRO_TRSMODE_INDIZIERT Then
                                        waittime = 32000
                                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                                        waittime = 300
                                    Else
                                        waittime = 3000
                                    End If
                                Case Else
                                    ' The remaining types are chosen by the EPROM type just read.
                                    ' "08" gives 1000 for DeviceTyp1 "12", 10 for "14" and 500
                                    ' otherwise. "32" gives 3000. Any other reply keeps the
                                    ' current value.
                                    Select Case lTmp
                                        Case "08"
                                            Select Case xDevice(i).DeviceTyp1.Value
                                                Case "12" '52
                                                    waittime = 1000
                                                Case "14" '54
                                                    waittime = 10
                                                Case Else
                                                    waittime = 500
                                            End Select
                                        Case "32"
                                            waittime = 3000
                                    End Select

                            End Select

                            ' The same write-then-update rule as phase one applies. A failure ends
                            ' the read-back loop, and the devices not yet handled keep an empty
                            ' EpromType.
                            If waittime <> xDevice(i).Max_Transponder Then
                                If Set_DeviceTransponder(xDevice(i).DeviceNr, waittime, False) Then
                                    xDevice(i).Max_Transponder = waittime
                                    zDoSave = True
                                Else
                                    bFehler = True : Exit For
                                End If
                            End If


                        Else
                            If ModemProgIsActive Then
                                xDevice(i).OnlineStatus = 0 ' verloren
                            Else
                                xDevice(i).OnlineStatus = 1
                            End If


                        End If
                    End If
                End If
            End If
            If CancelProgram Then
                Exit For
            End If

        Next i

' Both phases end here, including the jump from phase one. Devices with OnlineStatus -2 go back to
' -1; nothing in this function sets -2.
ENDE_L:

        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -2 Then
                xDevice(i).OnlineStatus = -1
            End If
        Next i
        ' One commit covers all writes from both phases, and Rollback is called if Commit fails.
        ' The in-memory device fields keep their new values, and the result still depends only on
        ' bFehler.
        If zDoSave Then
            If Not Commit() Then Rollback()
        End If

        If Not bFehler Then Read_EpromType_All = True

    End Function

    ''' <summary>
    ''' Loads the current and future holidays of one calendar into FTagBuf, from slot 1 onward in
    ''' ascending date order, and sets FTagCount to the number of rows. Returns False when the read
    ''' fails.
    ''' </summary>
    Function Prepare_Feiertage(ByVal FTagKalenderNr As Integer) As Boolean
        Dim Fieldlist As String
        Dim Liste As String
        Dim Sorting As String
        Dim FTagArray(,) As String
        Dim i, y As Integer
        Dim y1, m1, d1 As Byte
        Dim y2 As Byte
        Dim tabakt As String
        Dim readgood As Boolean
        Dim lFehler As Boolean

        tabakt = "quadalin.Feiertage"
        i = 1

        ' The array is sized by a count over the whole table, so any filtered subset fits. Reading
        ' continues only when Get_Count leaves readgood False; otherwise the function returns its
        ' default False and leaves domcom untouched.
        y = Get_Count(tabakt, "", 1, readgood)
        If Not readgood Then
            ReDim FTagArray(y, i)
            Fieldlist = "Datum"
            ' Filter: this calendar, dates from DateToDB on. Each # is replaced by the arguments
            ' in order.
            Liste = USINGX.using2S("where FTagKalenderNr=# and Datum >= '#'", FTagKalenderNr, DateToDB)
            Sorting = "order by Datum asc"
            Dim aus As Boolean
            Dim lEndNr As Integer
            If Not ReadXRowsXFields(tabakt, Fieldlist, Liste, Sorting, i, y, FTagArray, IGNORE_ROWNOTFOUND, aus, lEndNr, lFehler, 0) Then
                FTagArray = Nothing
                Prepare_Feiertage = False : Exit Function
            Else

                ' With no rows, FTagCount is 0 and the loop below does not run.
                If lEndNr < 1 Then
                    domcom.FTagCount = 0
                Else
                    domcom.FTagCount = CShort(lEndNr)
                End If
                For y = 1 To lEndNr

                    ' The date text is split by position: characters 1–2 and 3–4 give the two
                    ' halves of the year, 6–7 the month and 9–10 the day, with separators at 5 and
                    ' 8. Slot y receives day, month, high year half, low year half.
                    d1 = valB(Mid(FTagArray(y, 1), 9, 2))
                    m1 = valB(Mid(FTagArray(y, 1), 6, 2))
                    y1 = valB(Mid(FTagArray(y, 1), 1, 2))
                    y2 = valB(Mid(FTagArray(y, 1), 3, 2))
                    domcom.Set_FTagBuf(CShort(y), d1, m1, y1, y2)

                Next y
                FTagArray = Nothing
                Prepare_Feiertage = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads the vacation ranges of one calendar that have not yet ended into FTagBuf, with each
    ''' range taking two consecutive slots. Returns False when the read fails; the same readgood
    ''' rule as in Prepare_Feiertage applies.
    ''' </summary>
    Function Prepare_Ferien(ByVal FTagKalenderNr As Integer) As Boolean
        Dim Fieldlist As String
        Dim Liste As String
        Dim Sorting As String
        Dim FTagArray(,) As String
        Dim i, y As Integer
        Dim ftIdx As Integer
        Dim y1, m1, d1 As Byte
        Dim y2, m2, d2 As Byte
        Dim tabakt As String
        Dim readgood As Boolean
        Dim lFehler As Boolean
        Dim datum As String

        tabakt = "quadalin.Ferientage"
        i = 2

        y = Get_Count(tabakt, "", 1, readgood)
        If Not readgood Then
            ReDim FTagArray(y, i)
            Fieldlist = "DatumVon,DatumBis"
            datum = DateToDB()
            Liste = USINGX.using1I("where FTagKalenderNr=#", FTagKalenderNr)
            ' A range is kept when its start or its end is today or later, so a range that is
            ' already running is included. Ranges are ordered by start.
            Liste = Liste & USINGX.using2S(" and ((DatumVon >= '#') or (DatumBis >= '#'))", datum, datum)
            Sorting = "order by DatumVon"
            Dim aus As Boolean
            Dim lEndNr As Integer
            If Not ReadXRowsXFields(tabakt, Fieldlist, Liste, Sorting, i, y, FTagArray, IGNORE_ROWNOTFOUND, aus, lEndNr, lFehler, 0) Then
                FTagArray = Nothing
                Prepare_Ferien = False : Exit Function
            Else

                If lEndNr < 1 Then
                    domcom.FTagCount = 0
                Else
                    ' Each range uses two slots. For example, 3 ranges give FTagCount 6, with
                    ' starts in slots 1, 3, 5 and ends in 2, 4, 6.
                    domcom.FTagCount = lEndNr * 2
                End If

                ftIdx = 0
                For y = 1 To lEndNr

                    d1 = valB(Mid(FTagArray(y, 1), 9, 2))
                    m1 = valB(Mid(FTagArray(y, 1), 6, 2))
                    y1 = valB(Mid(FTagArray(y, 1), 1, 2))
                    y2 = valB(Mid(FTagArray(y, 1), 3, 2))
                    ' ftIdx is advanced before each write, so numbering starts at slot 1. Day,
                    ' month and the two year halves come from the same character positions as in
                    ' Prepare_Feiertage.
                    incrI(ftIdx, 1)
                    domcom.Set_FTagBuf(CShort(ftIdx), d1, m1, y1, y2)

                    d2 = valB(Mid(FTagArray(y, 2), 9, 2))
                    m2 = valB(Mid(FTagArray(y, 2), 6, 2))
                    y1 = valB(Mid(FTagArray(y, 2), 1, 2))
                    y2 = valB(Mid(FTagArray(y, 2), 3, 2))
                    incrI(ftIdx, 1)
                    domcom.Set_FTagBuf(CShort(ftIdx), d2, m2, y1, y2)

                Next y
                FTagArray = Nothing
                Prepare_Ferien = True
            End If
        End If
    End Function


    ''' <summary>
    ''' Reads one daylight-saving row and writes its start date into FTagBuf slot 1 and its end date
    ''' into slot 2. Returns False only when the read fails.
    ''' </summary>
    Function Prepare_Sommerzeit() As Boolean
        Dim Fieldlist As String
        Dim Liste As String
        Dim Sorting As String
        Dim FTagArray(,) As String
        Dim i As Integer
        Dim rows As Integer
        Dim y1, m1, d1 As Byte
        Dim y2, m2, d2 As Byte
        Dim tabakt As String
        Dim lFehler As Boolean


        i = 2
        rows = 1
        ' The array holds a single row, so only the first row of the unfiltered, unsorted read is
        ' used.
        ReDim FTagArray(rows, i)
        tabakt = "quadalin.Sommerzeit"
        Fieldlist = "EinDatum, AusDatum"
        Liste = ""
        Sorting = ""
        Dim aus As Boolean
        Dim lEndNr As Integer
        If Not ReadXRowsXFields(tabakt, Fieldlist, Liste, Sorting, i, rows, FTagArray, IGNORE_ROWNOTFOUND, aus, lEndNr, lFehler, 0) Then
            FTagArray = Nothing
            Prepare_Sommerzeit = False : Exit Function
        End If
        ' FTagCount is 2 even when no row exists. In that case slots 1 and 2 are not written here,
        ' and the function still returns True.
        domcom.FTagCount = 2
        If lEndNr > 0 Then

            d1 = valB(Mid(FTagArray(1, 1), 9, 2))
            m1 = valB(Mid(FTagArray(1, 1), 6, 2))
            y1 = valB(Mid(FTagArray(1, 1), 1, 2))
            y2 = valB(Mid(FTagArray(1, 1), 3, 2))
            domcom.Set_FTagBuf(1, d1, m1, y1, y2)

            d2 = valB(Mid(FTagArray(1, 2), 9, 2))
            m2 = valB(Mid(FTagArray(1, 2), 6, 2))
            y1 = valB(Mid(FTagArray(1, 2), 1, 2))
            y2 = valB(Mid(FTagArray(1, 2), 3, 2))
            domcom.Set_FTagBuf(2, d2, m2, y1, y2)
        End If

        FTagArray = Nothing
        Prepare_Sommerzeit = True
    End Function


    ''' <summary>
    ''' Loads time zone zzone into domcom's 7-row and 4-row buffers and then runs
    ''' Fill_ZZoneMinuten15. DoDelete returns True when the zone has no row, and in that case every
    ''' byte sent is 255. Returns False only when the read fails.
    ''' </summary>
    Function Prepare_Zeitzone(ByVal zzone As Integer, ByRef DoDelete As Boolean) As Boolean
        Dim ZZoneArray(,) As String
        Dim ZZoneBuf7(,,) As Byte
        Dim ZZoneBuf4(,,) As Byte
        Dim Fieldlist As String
        Dim Liste As String
        Dim Sorting As String
        Dim D1, D2 As Integer
        Dim tabakt As String
        Dim d, p As Integer
        Dim rows As Integer
        Dim endNr As Integer
        Dim lFehler As Boolean


        d = 2
        rows = 1
        ReDim ZZoneArray(rows, d)
        tabakt = "quadalin.Zeitzonen"

        Fieldlist = "ZeitenString,ZeitenString2"

        Liste = "where ZeitzonenNr=" & zzone
        Sorting = ""
        Dim aus As Boolean
        If Not ReadXRowsXFields(tabakt, Fieldlist, Liste, Sorting, d, rows, ZZoneArray, IGNORE_ROWNOTFOUND, aus, endNr, lFehler, 0) Then
            ZZoneArray = Nothing
            Prepare_Zeitzone = False : Exit Function
        End If
        DoDelete = (endNr = 0)
        ' Index 0 of every dimension stays unused, because the loops start at 1. That leaves 7 (or
        ' 4) rows × 3 groups × 4 values.
        ReDim ZZoneBuf7(7, 3, 4) : ReDim ZZoneBuf4(4, 3, 4)

        domcom.ZZoneCount = 0

        If DoDelete Then

            ' With no zone row, both buffers are sent filled with 255, and ZZoneCount stays 0.
            For D1 = 1 To 7
                For D2 = 1 To 3
                    ZZoneBuf7(D1, D2, 1) = 255
                    ZZoneBuf7(D1, D2, 2) = 255
                    ZZoneBuf7(D1, D2, 3) = 255
                    ZZoneBuf7(D1, D2, 4) = 255
                Next D2
            Next D1
            Call domcom.Set_ZZoneBuf7(CByte(zzone), 0, ZZoneBuf7)

            For D1 = 1 To 4
                For D2 = 1 To 3
                    ZZoneBuf4(D1, D2, 1) = 255
                    ZZoneBuf4(D1, D2, 2) = 255
                    ZZoneBuf4(D1, D2, 3) = 255
                    ZZoneBuf4(D1, D2, 4) = 255

                Next D2
            Next D1
            Call domcom.Set_ZZoneBuf4(0, ZZoneBuf4)

        Else
            ' ZeitenString holds two characters per value, in the order row, group, value: 7×3×4 =
            ' 84 values, or 168 characters. Each row uses 24 characters, so row 2, group 1 starts
            ' at p = 25.
            p = 1
            For D1 = 1 To 7
                For D2 = 1 To 3
                    ZZoneBuf7(D1, D2, 1) = valB(Mid(ZZoneArray(1, 1), p, 2))
                    p = p + 2
                    ZZoneBuf7(D1, D2, 2) = valB(Mid(ZZoneArray(1, 1), p, 2))
                    p = p + 2
                    ZZoneBuf7(D1, D2, 3) = valB(Mid(ZZoneArray(1, 1), p, 2))
                    p = p + 2
                    ZZoneBuf7(D1, D2, 4) = valB(Mid(ZZoneArray(1, 1), p, 2))
                    p = p + 2
                Next D2
            Next D1
            Call domcom.Set_ZZoneBuf7(CByte(zzone), 0, ZZoneBuf7)

            p = 1
            For D1 = 1 To 4
                For D2 = 1 To 3
                    ' ZeitenString2 is parsed only when it is exactly 96 characters long (4×3×4
                    ' values × 2). Otherwise each of the 4 rows copies row 7 of the 7-row buffer
                    ' group by group.
                    If Len(ZZoneArray(1, 2)) = 96 Then
                        ZZoneBuf4(D1, D2, 1) = valB(Mid(ZZoneArray(1, 2), p, 2))
                        p = p + 2
                        ZZoneBuf4(D1, D2, 2) = valB(Mid(ZZoneArray(1, 2), p, 2))
                        p = p + 2
                        ZZoneBuf4(D1, D2, 3) = valB(Mid(ZZoneArray(1, 2), p, 2))
                        p = p + 2
                        ZZoneBuf4(D1, D2, 4) = valB(Mid(ZZoneArray(1, 2), p, 2))
                        p = p + 2
                    Else
                        ZZoneBuf4(D1, D2, 1) = ZZoneBuf7(7, D2, 1)
                        ZZoneBuf4(D1, D2, 2) = ZZoneBuf7(7, D2, 2)
                        ZZoneBuf4(D1, D2, 3) = ZZoneBuf7(7, D2, 3)
                        ZZoneBuf4(D1, D2, 4) = ZZoneBuf7(7, D2, 4)
                    End If
                Next D2
            Next D1
            Call domcom.Set_ZZoneBuf4(0, ZZoneBuf4)
        End If


        ZZoneArray = Nothing
        ZZoneBuf4 = Nothing
        ZZoneBuf7 = Nothing
        ' Runs on both the delete path and the normal path, after both buffers have been handed to
        ' domcom.
        Call Fill_ZZoneMinuten15(zzone)
        Prepare_Zeitzone = True
    End Function


End Module
