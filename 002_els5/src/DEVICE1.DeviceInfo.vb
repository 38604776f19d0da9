' Looks up devices and their readers by querying the Devices, Device_History and Device_OtherData
' tables through ReadXRowsXFields and Get_Field, returning descriptions, reader numbers,
' ZE_Buchung values and MandantNr. Lookups given a timestamp first take the newest Device_History
' row changed at or before the end of that minute. If history has nothing, they fall back to the
' current tables. Most functions signal failure through a False result or a ByRef error flag,
' leaving outputs at their reset or default values. Get_Device_Typen clears and refills the shared
' xDeviceTypen array with type descriptions, and Get_KomGeh_cb fills a combo box from the shared
' xZEBucDesc array.
Partial Module DEVICE1
    'Aenderung 19.01.15: zuerst aus Historie auslesen
    Public Function Get_DeviceReaderInfo(DeviceTyp2 As String, erDatum As String, DeviceNr As Int32, LeserIdx As Int32, ByRef KBez20 As String, ByRef xName As String, ByRef ZEBuc As Integer) As Boolean
        ' Maps the device type to its reader type, then reads the reader's newest history row by
        ' DeviceTypSNr, built from the reader type followed by LeserIdx formatted by str0 to width
        ' 8 (for "4D" and index 2, the key starts with "43"). Only if history has no row does it
        ' read Device_OtherData.
        Get_DeviceReaderInfo = False
        Dim DbError As Boolean, ReaderTyp As String
        ' Each listed device type maps to one reader type. Types 47 and 2F have no reader lookup,
        ' so they report success and leave every ByRef output unchanged.
        Select Case DeviceTyp2

            Case "32" : ReaderTyp = "31" 'Access On/Off Match (Match Transpoderkarte mit Code Buch RF As)
            Case "34" : ReaderTyp = "33"
            Case "36" : ReaderTyp = "35"
            Case "3C" : ReaderTyp = "3B"
            Case "3E", "3F" : ReaderTyp = "3D"
            Case "4D", "4F" : ReaderTyp = "43" 'Access On/Off Match (Match Transpoderkarte mit Code Buch RF As)
            Case "47" : Get_DeviceReaderInfo = True : Exit Function
            Case "26", "2E" : ReaderTyp = "25"
            Case "2F" : Get_DeviceReaderInfo = True : Exit Function
            Case "62" : ReaderTyp = "61"

            ' Unmatched types also return True with outputs untouched; only types that
            ' IsMifareDevice rejects are written to the debug log.
            Case Else : If Not IsMifareDevice(DeviceTyp2, True) Then DebugInfo(using1S("Falscher Typ: '#' in Get_DeviceReaderInfo", DeviceTyp2))
                Get_DeviceReaderInfo = True : Exit Function

        End Select
        Dim TabNam As String, TabFld As String, whr As String, optln As String
        TabNam = "quadalin.Device_History"
        TabFld = "Beschreibung,LeserNr,ZE_Buchung"

        whr = ReaderTyp & str0(LeserIdx, 8)
        ' Cutting erDatum to its first 16 characters and appending ":59" moves the bound to the
        ' last second of that minute, so a change made later in the same minute still counts as
        ' valid at that time.
        Dim DTreadC As String = Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
        whr = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", whr, DTreadC)
        whr = whr & " and DeviceNr=" & DeviceNr
        ' With descending order and ResRows = 1, only the newest history entry at or before the
        ' timestamp is returned.
        optln = "order by LetzteAenderung_am desc"

        Dim ArraWidth As Int32 = 3, ResRows As Int32 = 1, ResultTable(,) As String, FoundRows As Int32
        ReDim ResultTable(ResRows, ArraWidth)
        ' A failed read returns False and leaves xName, KBez20 and ZEBuc as the caller passed
        ' them.
        If Not ReadXRowsXFields(TabNam, TabFld, whr, optln, ArraWidth, ResRows, ResultTable, 100, FoundRows, DbError, 0, 1) Then
            ResultTable = Nothing : Exit Function
        End If

        If FoundRows > 0 Then
            ' The columns come back in TabFld order, so xName receives Beschreibung and KBez20
            ' receives the LeserNr column from history.
            xName = ResultTable(1, 1)
            KBez20 = ResultTable(1, 2) : ZEBuc = valI(ResultTable(1, 3), False)
            ResultTable = Nothing
            Get_DeviceReaderInfo = True : Exit Function
        End If

        TabNam = "quadalin.Device_OtherData"
        TabFld = "Beschreibung,KBez20,ZE_Buchung"
        ' The fallback reads the reader's current row in Device_OtherData by device number, reader
        ' type and reader index.
        whr = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(ReaderTyp)
        whr = whr & " and LeserIdx=" & LeserIdx
        optln = ""
        ReDim ResultTable(1, 3)
        If Not ReadXRowsXFields(TabNam, TabFld, whr, optln, 3, 1, ResultTable, 100, FoundRows, DbError, 0, 0) Then
            ResultTable = Nothing : Exit Function
        Else
            If FoundRows = 0 Then
                ' With no row, a default name is built from the caller's xName: it is cut to 20
                ' characters, followed by LG(13) and the reader index, or "B" for reader type 43
                ' index 1. For example, "Door" with index 2 gives "Door - " & LG(13) & " 2".
                xName = StringMaxChars(xName, 20) & " - " & LG(13) & " "
                If LeserIdx = 1 And ReaderTyp = "43" Then
                    xName = xName & "B"
                Else
                    xName = xName & LeserIdx
                End If
                KBez20 = "" : ZEBuc = 0
            Else
                xName = ResultTable(1, 1)
                KBez20 = ResultTable(1, 2) : ZEBuc = valI(ResultTable(1, 3), False)
            End If
            ResultTable = Nothing : Get_DeviceReaderInfo = True
        End If
    End Function
    ''' <summary>
    ''' dTyp2Hk and dSNr8Hk are inserted into SQL without added quotes, so they arrive already
    ''' quoted. Mid from position 2 skips the leading quote to build the DeviceTypSNr history key of
    ''' two type characters plus eight serial characters.
    ''' </summary>
    Public Function Get_DeviceInfo(erDatum As String, dTyp2Hk As String, dSNr8Hk As String, ByRef DeviceNr As Int32, ByRef LeserNr As String, ByRef xName As String, ByRef ZEBuc As Integer, ByRef DeviceMndt As Integer) As Boolean
        Dim DbError As Boolean, LastRead = False, Search As String, wster = False, wster2 As Boolean
        ' The outputs are reset first, so every early exit returns False with zero or empty
        ' values.
        DeviceNr = 0 : LeserNr = "" : ZEBuc = 0 : DeviceMndt = 0
        ' The literal "null" type gets the LG(719) text as its name and no lookup.
        If dTyp2Hk = "null" Then xName = LG(719) : Exit Function
        ' This "type.serial" name plus the LG(296) text stays in place when no device is found.
        xName = Mid(dTyp2Hk, 2, 2) & "." & Mid(dSNr8Hk, 2, 8) & " "
        xName = xName & LG(296)
        If erDatum <> "" Then LastRead = True

        Dim ResRows As Int32 = 1, Fields As Int32 = 5, FoundRows As Int32
        Dim ResultTable(ResRows, Fields) As String

        Dim xTable1 As String, xWhere As String, xfld As String = "DeviceNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"
        Dim s2nd_Opt As String
' The search re-enters here at most once: after a history miss, LastRead is cleared and wster2 is
' set, so the second pass searches the Devices table.
StartSuche:
        If LastRead Then
            xTable1 = "quadalin.Device_History"
            'DeviceTypSNr='0A12345'
            Search = Mid(dTyp2Hk, 2, 2) & Mid(dSNr8Hk, 2, 8)
            Dim LastReadHistD As String = Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
            xWhere = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", Search, LastReadHistD)
            s2nd_Opt = "order by LetzteAenderung_am desc"
        Else
            xTable1 = "quadalin.Devices"
            xWhere = using2S("where DeviceTyp=# and DeviceSerienNr=#", dTyp2Hk, dSNr8Hk)
            s2nd_Opt = ""
        End If

        If Not ReadXRowsXFields(xTable1, xfld, xWhere, s2nd_Opt, Fields, ResRows, ResultTable, 100, FoundRows, DbError, 0, 1) Then
            ResultTable = Nothing : Exit Function
        End If
        ' If the check for installed type 42 devices raises an error, the function exits with
        ' False.
        Dim Is42Device = DeviceTypExists("'42'", wster)
        If wster Then Exit Function
        ' For type 42 installations, a miss in Devices is retried through the Device_OtherData row
        ' with LeserIdx 300 that carries this type and serial. The Devices row is then reloaded by
        ' the DeviceNr found there. Only the current-table pass takes this path.
        If Is42Device AndAlso FoundRows = 0 AndAlso LastRead = False Then
            ResRows = 1 : Fields = 1 : ReDim ResultTable(ResRows, Fields)
            xfld = "DeviceNr"
            xWhere = using2S("where DeviceTyp=# and DeviceSerienNr=# and LeserIdx=300", dTyp2Hk, dSNr8Hk)
            s2nd_Opt = ""
            If Not ReadXRowsXFields("quadalin.Device_OtherData", xfld, xWhere, s2nd_Opt, Fields, ResRows, ResultTable, 100, FoundRows, DbError, 0, 0) Then
                ResultTable = Nothing : Exit Function
            End If
            If FoundRows > 0 Then
                DeviceNr = valI(ResultTable(1, 1), False)
                Fields = 5 : ResRows = 1 : ReDim ResultTable(ResRows, Fields)
                xfld = "DeviceNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"
                xWhere = WhereDeviceNr(DeviceNr)
                If Not ReadXRowsXFields(xTable1, xfld, xWhere, s2nd_Opt, Fields, ResRows, ResultTable, 100, FoundRows, DbError, 0, 1) Then
                    ResultTable = Nothing : Exit Function
                End If
            End If
        End If
        If FoundRows > 0 Then
            DeviceNr = valI(ResultTable(1, 1), False)
            If LastRead Then
                ' A history hit is checked against Devices. If the device no longer exists,
                ' DeviceNr is set to 0, the LeserNr and description from history are returned, and
                ' the result is False.
                xTable1 = Get_Field("quadalin.Devices", "DeviceNr", "where DeviceNr=" & DeviceNr, wster, False)
                If wster Then DeviceNr = 0 : ResultTable = Nothing : Exit Function
                If xTable1 = "" Then
                    DeviceNr = 0 : LeserNr = ResultTable(1, 2)
                    xName = ResultTable(1, 3) : ResultTable = Nothing : Exit Function
                End If
            End If
            ' On the fallback pass the default "type.serial" name is kept and LeserNr and ZEBuc
            ' stay empty, but DeviceMndt is still taken from the current row.
            If wster2 Then 'Aufruf History 56 im Ldia, wegen altem Datum ist kein LeserNr verfügbar und ZE, wird nicht mehr gebraucht
                LeserNr = "" : ZEBuc = 0
            Else
                xName = ResultTable(1, 3) : LeserNr = ResultTable(1, 2)
                ZEBuc = StringToInt(ResultTable(1, 4), 0, 0, 0)
            End If
            DeviceMndt = StringToInt(ResultTable(1, 5), 0, 0, 0)
            Get_DeviceInfo = True
        ElseIf LastRead Then
            ' A history miss searches again in the current tables instead of failing.
            wster2 = True : LastRead = False : GoTo StartSuche

        End If
        ResultTable = Nothing
    End Function
    Public Function Get_DeviceNr(DeviceTyp As String, DeviceSNr As String, ByRef DbError As Boolean) As Int32
        Dim TabFld As String, whr As String
        ' AddHk wraps the type and serial for the SQL text, unlike Get_DeviceInfo, which expects
        ' them already wrapped.
        TabFld = "DeviceNr" : whr = "where DeviceTyp=" & AddHk(DeviceTyp)
        whr = whr & " and DeviceSerienNr=" & AddHk(DeviceSNr)
        Get_DeviceNr = valI(Get_Field("quadalin.Devices", TabFld, whr, DbError, False), False)
    End Function
    Public Function Get_DeviceFieldX(iDeviceNr As Int32, xfield As String, ByRef DbError As Boolean) As String
        Get_DeviceFieldX = ""
        Dim whr As String
        whr = WhereDeviceNr(iDeviceNr)
        ' xfield is placed into the query as the column name exactly as given.
        Get_DeviceFieldX = Get_Field("quadalin.Devices", xfield, whr, DbError, False)
    End Function
    Public Function Get_DeviceDesc(xDeviceNr As String, ByRef DbError As Boolean) As String
        Get_DeviceDesc = ""
        Dim TabFld As String, whr As String
        TabFld = "Beschreibung"
        ' xDeviceNr is appended unquoted, so it must be numeric text.
        whr = "where DeviceNr=" & xDeviceNr
        Get_DeviceDesc = Get_Field("quadalin.Devices", TabFld, whr, DbError, False)
    End Function
    'Aenderung 10.10.13: Geraetetyp 2-stellig ermitteln Device._OtherData (_HIstory besser nicht), soweit moeglich
    Public Function Get_DeviceTyp2(xDeviceNr As Int32, DeviceTyp1 As String, ByRef DbError As Boolean) As String
        Dim w As String = ""
        If DeviceTyp1 = "42" Then
            ' A type 42 device stores its real two-character type in its Device_OtherData row 300.
            ' A failed read sets DbError and returns "", and any other type is returned unchanged.
            If Not Get_DeviceOtherData(xDeviceNr, 300, "DeviceTyp", w, "") Then DbError = True : Return ""
            Return w
        End If

        Return DeviceTyp1
    End Function
    Public Function Get_DeviceTyp(xDeviceNr As String, ByRef DbError As Boolean) As String
        Get_DeviceTyp = ""
        Dim TabFld As String, whr As String
        TabFld = "DeviceTyp"
        whr = "where DeviceNr=" & xDeviceNr
        Get_DeviceTyp = Get_Field("quadalin.Devices", TabFld, whr, DbError, False)
    End Function
    Public Function Get_DeviceSNr(xDeviceNr As String, ByRef DbError As Boolean) As String
        Get_DeviceSNr = ""
        Dim TabFld As String, whr As String
        TabFld = "DeviceSerienNr"
        whr = "where DeviceNr=" & xDeviceNr
        Get_DeviceSNr = Get_Field("quadalin.Devices", TabFld, whr, DbError, False)
    End Function
    Public Function Get_DeviceTypDesc(DeviceTyp As String, ByRef DbError As Boolean) As String
        Get_DeviceTypDesc = ""
        ' Types 0A, 0B and FF take their text from LG and never query Device_Typen.
        Select Case DeviceTyp
            Case "0A", "0B" : Return LG(1072)
            Case "FF" : Return LG(1040)
        End Select
        Dim TabFld As String, whr As String
        TabFld = "Beschreibung"
        ' Single quotes are doubled so the type stays one SQL string literal.
        whr = "where DeviceTyp='" & Replace(DeviceTyp, "'", "''") & "'" '08.12.17 Knx ist eine hexadezimalzahl
        Get_DeviceTypDesc = Get_Field("quadalin.Device_Typen", TabFld, whr, DbError, False)
    End Function
    'füllt Array xDeviceTypen als Basis für viele Lesevorgänge mit Funktion Get_DeviceTypDesc
    Public Function Get_Device_Typen() As Boolean 'Aenderung 12.08.16
        Get_Device_Typen = False
        Dim DbError As Boolean, xDeviceClock As Int32
        ' Clearing the whole array leaves every index not loaded below as "".
        For xDeviceClock = 0 To UBound(xDeviceTypen) : xDeviceTypen(xDeviceClock) = "" : Next

        ' The index is the decimal type number and hex0 turns it into the two-character key; index
        ' 64, for example, queries type "40". The first DbError returns False with the array only
        ' partly filled.
        For xDeviceClock = 4 To 24
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next
        For xDeviceClock = 32 To 34
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next

        For xDeviceClock = 36 To 38
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next

        For xDeviceClock = 45 To 47
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next
        For xDeviceClock = 49 To 63 '49 ist fließender Emag 300° - 550°   'Alarm-Rauchmelder (Erweiterung)
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next

        For xDeviceClock = 64 To 79
            xDeviceTypen(xDeviceClock) = Get_DeviceTypDesc(hex0(xDeviceClock, 2), DbError)
            If DbError Then Exit Function
        Next
        xDeviceTypen(80) = Get_DeviceTypDesc(hex0(80, 2), DbError)
        If DbError Then Exit Function
        xDeviceTypen(83) = Get_DeviceTypDesc(hex0(83, 2), DbError) 'Schalteinheit elastisch schliessend  15.06.16
        If DbError Then Exit Function
        xDeviceTypen(88) = Get_DeviceTypDesc(hex0(88, 2), DbError) '10.05.13  E-mag 500
        If DbError Then Exit Function
        xDeviceTypen(92) = Get_DeviceTypDesc(hex0(92, 2), DbError) 'extreme -LSM variable, Taster EU
        If DbError Then Exit Function
        xDeviceTypen(98) = Get_DeviceTypDesc(hex0(98, 2), DbError)
        If DbError Then Exit Function
        xDeviceTypen(99) = Get_DeviceTypDesc(hex0(99, 2), DbError)
        If DbError Then Exit Function
        xDeviceTypen(109) = Get_DeviceTypDesc(hex0(109, 2), DbError) 'SEM Secuentry Mini OEM
        If DbError Then Exit Function
        xDeviceTypen(113) = Get_DeviceTypDesc(hex0(113, 2), DbError) 'key.Safe
        If DbError Then Exit Function

        ' Indexes 40 and 41 are loaded last but otherwise in the same way as the rest.
        xDeviceTypen(40) = Get_DeviceTypDesc(hex0(40, 2), DbError) '40   linear
        If DbError Then Exit Function
        xDeviceTypen(41) = Get_DeviceTypDesc(hex0(41, 2), DbError) '41   Linear Locking
        If DbError Then Exit Function
        Get_Device_Typen = True
    End Function
    'siehe Status auch unter Module_COMMON "Device_Status"
    Public Function Get_Device_Status(DeviceNr As Int32, ByRef Get_ResultError As Boolean) As Int32
        Dim TabFld As String, whr As String
        TabFld = "Status"
        whr = "where DeviceNr=" & DeviceNr
        ' The Status column is read through Get_Result, not Get_Field, so the function returns a
        ' number, and any error is reported in Get_ResultError.
        Get_Device_Status = Get_Result("quadalin.Devices", TabFld, whr, Get_ResultError)
    End Function

    Public Function Get_KomGeh_cb(cb As System.Windows.Forms.ComboBox, DeviceKomGeh As Boolean) As Boolean
        cb.Items.Clear()
        Dim KcCounter As Int32, KcMax As Int32
        ' Only entries 0 to 2 are offered when the device supports KomGeh and the global KOMGEH
        ' flag is off. Otherwise entries 0 to 4 are offered.
        If DeviceKomGeh And KOMGEH = False Then KcMax = 2 Else KcMax = 4 'Aenderung 07.05.15

        For KcCounter = 0 To KcMax
            ' Empty descriptions are skipped, so list positions can differ from the indexes.
            If xZEBucDesc(KcCounter) <> "" Then
                ' Each item carries its xZEBucDesc index as item data, so a selection maps back to
                ' its index even when entries were skipped.
                cb.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(xZEBucDesc(KcCounter), KcCounter))
            End If
        Next KcCounter
        Get_KomGeh_cb = True
    End Function

End Module
