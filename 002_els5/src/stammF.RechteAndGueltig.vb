' Fills the person-record form's group lists and device-rights list, loads the stored picture, and
' checks the validity period typed into the form. Each database read goes through ReadXRowsXFields
' into a two-dimensional DATA array that the code indexes from row 1 and column 1, with columns in
' the order of the Fields string. Get_PicData shares the form fields ck and cl with later calls,
' together with Valid_Picture, so an unchanged picture is not read again. Check_Gueltig must run
' GueltigCheck first, because GueltigCheck sets the gueltig flag whose value then decides
' picNichtGueltig.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32

Partial Friend Class stammF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Get_PicData sets this together with cl only after a picture loads successfully; it holds the
    ''' letzteaenderung_am value read for that picture.
    ''' </summary>
    Private ck As String
    ''' <summary>
    ''' The StammNr whose picture was last loaded successfully; Get_PicData compares it with ck to
    ''' decide whether the blocks must be read again.
    ''' </summary>
    Private cl As Integer

    ''' <summary>
    ''' Puts the groups already assigned to StammNr into _lvGroup_1 (Tag "1") and the remaining
    ''' groups that pass Check_Gruppen_Rechte into _lvGroup_0 (Tag "0"), then enables the two assign
    ''' buttons. It returns True only after both reads and every rights check succeed; a count error
    ''' or a failed read returns the default False.
    ''' </summary>
    Private Function Get_Gruppen_Rechte_All(ByVal StammNr As Integer) As Boolean
        Dim cnt As Integer
        Dim Result, dbLastError As Boolean

        ' Both lists are cleared first, so a repeated call for another StammNr does not add to the
        ' rows from the previous one.
        _lvGroup_0.Clear(False)
        _lvGroup_1.Clear(False)
        Dim DATA(,) As String
        Dim Fields As String
        Dim From As String
        Dim WHERE_ As String
        Dim OrderBy As String
        Dim NumberOfSelRows As Integer
        Dim NumberOfFields As Integer
        Dim NumberOfRows As Integer
        Dim DataRead, ZugriffOk, ok As Boolean

        Dim MandantNr As Integer
        MandantNr = Get_MandantNr_cb(cbMandant)

        ' The total group count sizes DATA, and both queries below reuse that array.
        NumberOfRows = Get_Count("quadalin.Gruppen", "", 1, dbLastError)
        If dbLastError = True Then Return (Result)

        NumberOfFields = 3
        ReDim DATA(NumberOfRows, NumberOfFields)

        From = "quadalin.VGruppen_Zuordnung"
        Fields = "GruppenNr,Gruppen_Beschreibung,GP_C4"
        WHERE_ = "where StammNr=" & CStr(StammNr)
        OrderBy = "order by Gruppen_Beschreibung,GruppenNr"

        CheckMandant = True

        ' Columns come back in Fields order: 1 is GruppenNr, 2 the description, 3 GP_C4.
        If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
            DATA = Nothing
            Exit Function
        End If

        With _lvGroup_1
            For cnt = 1 To NumberOfSelRows
                ' The description becomes the item text, while the number and GP_C4 go into
                ' subitems.
                itmGr = .ListItems.Add(DATA(cnt, 2), ICON_GRUPPE)
                itmGr.SubItems.Add(DATA(cnt, 1))
                itmGr.SubItems.Add(DATA(cnt, 3))
                itmGr.Tag = "1"
            Next
        End With

        'SecondList
        From = "quadalin.Gruppen"
        Fields = "GruppenNr,Beschreibung,GP_C4"
        ' When nothing is assigned, the NOT IN subquery is dropped in favour of GruppenNr > 0,
        ' which also leaves out groups numbered 0 or below.
        If NumberOfSelRows = 0 Then
            WHERE_ = "where GruppenNr >0" 'alle Gruppen verfügbar
        Else
            WHERE_ = using2S("where not GruppenNr in (select GruppenNr from # where StammNr=#)", "quadalin.VGruppen_Zuordnung", StammNr)
        End If
        OrderBy = "order by Beschreibung,GruppenNr"

        ' The Mandant filter is appended only when ShowMandant is set and a positive MandantNr is
        ' chosen; otherwise the read relies on the CheckMandant flag, as the first read does.
        If ShowMandant = True Then
            If MandantNr > 0 Then WHERE_ = WHERE_ & " and MandantNr=" & CStr(MandantNr)
        Else
            CheckMandant = True
        End If

        ' This read overwrites DATA and NumberOfSelRows, which is harmless because the assigned
        ' rows are already in _lvGroup_1.
        If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
            DATA = Nothing
            Exit Function
        End If

        Dim GruppenBeschr As String
        Dim GruppenTyp As Integer

        With _lvGroup_0
            GruppenBeschr = ar(4)
            For cnt = 1 To NumberOfSelRows
                ' The GruppenNr column is passed on as the group type. A failed check aborts the
                ' whole fill with _lvGroup_0 only partly built, and a group for which ZugriffOk
                ' comes back False is simply left out.
                GruppenTyp = valI(DATA(cnt, 1))
                ok = Check_Gruppen_Rechte(stamm.TransponderTyp.Value, StammNr, GruppenTyp, ZugriffOk, True)
                If ok = False Then
                    DATA = Nothing
                    Exit Function
                End If
                If ZugriffOk = True Then
                    itmGr = .ListItems.Add(DATA(cnt, 2), ICON_GRUPPE_NZUO)
                    itmGr.SubItems.Add(DATA(cnt, 1))
                    itmGr.SubItems.Add(DATA(cnt, 3))
                    itmGr.Tag = "0"
                End If
            Next
        End With
        ' Each button is enabled only when the user has SelectRightOk and the list it moves items
        ' from is not empty.
        cmdGrpZuo(0).Enabled = (SelectRightOk And (_lvGroup_0.Count > 0))
        cmdGrpZuo(1).Enabled = (SelectRightOk And (_lvGroup_1.Count > 0))
        _lvGroup_0.SortKey = 0
        _lvGroup_1.SortKey = 0

        DATA = Nothing

        Return (True)

    End Function

    ''' <summary>
    ''' Fills lvRechte with the devices StammNr already has rights for (source 1, from
    ''' VDevice_Rechte), followed by devices it could still be given (source 2, from Devices). The
    ''' hidden lstSort list orders the rows: each entry's text is DeviceTyp plus description, and
    ''' its ItemData encodes the source digit followed by the row number. The function then selects
    ''' the row of stamm.ZuoDeviceNr and sets the visibility and enabled state of cmdSBitsZuo and
    ''' cmdABZuo.
    ''' </summary>
    Private Function Get_Device_Rechte_All(ByVal StammNr As Integer) As Boolean 'für DC1

        Dim Result, dbLastError As Boolean
        Dim ItmLastZutrDef As System.Windows.Forms.ListViewItem = Nothing
        Dim keyZutr As String = ""
        With lvRechte
            If .ListItems.Count > 0 Then .Clear(False)
        End With

        If lstSort.ListCount > 0 Then CType(Me.lstSort, ListBox).Items.Clear()

        Dim DATA(,) As String
        Dim DATA1(,) As String
        Dim Fields As String
        Dim From As String
        Dim WHERE_ As String
        Dim OrderBy As String
        Dim NumberOfSelRows As Integer
        Dim NumberOfFields As Integer
        Dim NumberOfRows As Integer
        Dim DataRead, ZugriffOk As Boolean
        Dim l As Integer
        Dim Sp As Integer
        Dim IconIndex As Integer
        Dim LeserNr As Integer
        Dim DeviceTyp_in_String As String
        Dim DeviceNr_not_in_String As String
        Dim ltr As Boolean
        Dim MandantNr As Integer
        Dim ZutrRegs1_Count, ZutrRegs2_Count, ABRegs_Count, ABRegs2_Count As Integer
        Dim SBitsCount As Integer

        MandantNr = Get_MandantNr_cb(cbMandant)
        From = "quadalin.Devices"

        NumberOfRows = Get_Count(From, "", 1, dbLastError)
        If dbLastError = True Then Return (Result)

        NumberOfFields = 6
        ReDim DATA(NumberOfRows, NumberOfFields)

        From = "quadalin.VDevice_Rechte"
        Fields = "DeviceTyp,DeviceNr,LeserNr,ZeitzonenNr,Device_Beschreibung,DX_I4"
        WHERE_ = "where StammNr=" & CStr(StammNr)
        OrderBy = "order by DeviceTyp,Device_Beschreibung,LeserNr,DeviceNr"

        If Activating = True Then 'vom logout() kommend
            CheckMandant = True
        Else
            MandantSelectX1(MandantNr, From, WHERE_)
        End If

        If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
            DATA = Nothing
            Exit Function
        End If

        ' Holds the number of assigned rows only; it is taken before the second read overwrites
        ' NumberOfSelRows.
        ZutrittsRechteCount = NumberOfSelRows

        'list sortiert alle DC1 Leser zusammen, innerhalb eines Lesers nach DeviceTyp-Typ

        With lstSort
            For l = 1 To NumberOfSelRows
                ' The key is the source digit followed by the row index. For example, row 12 gives
                ' "112", stored as 112, and later Mid$ turns it back into source "1" and row 12.
                Sp = .AddItem(DATA(l, 1) & DATA(l, 5))
                .ItemData(Sp) = valI("1" & CStr(l))

                ' keyZutr remembers the first assigned row whose DeviceNr equals ZuoDeviceNr; ltr
                ' stops the search there and tells the second part whether that device still has
                ' to be found.
                If stamm.ZuoDeviceNr > 0 Then
                    If ltr = False Then
                        ltr = (DATA(l, 2) = CStr(stamm.ZuoDeviceNr))
                        If ltr = True Then keyZutr = "1" & CStr(l)
                    End If
                End If
            Next
        End With


        'zweiter part
        'nur, wenn kein PRO_TRSMODE_INTELLIGENT sein sollte

        NumberOfFields = 4
        ' DATA1 uses the same device-count bound, with columns DeviceTyp, DeviceNr, LeserNr and
        ' Beschreibung.
        ReDim DATA1(NumberOfRows, NumberOfFields)

        From = "quadalin.Devices"
        Fields = "DeviceTyp,DeviceNr,LeserNr,Beschreibung"
        OrderBy = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"


        ' In this branch only the ZuoDeviceNr device is added, and only when the assigned rows did
        ' not already contain it; the Else branch instead adds every unassigned device whose type
        ' fits the transponder type.
        If V10_VERSION = True And Not (XXX_GRUPPEN Or XXX_TRANSPONDER) Then 'nicht alle Devices (was später eh nicht mehr auswählbar ist)

            'Zuordnung
            If stamm.ZuoDeviceNr > 0 Then
                If ltr = False Then

                    WHERE_ = "where DeviceNr=" & stamm.ZuoDeviceNr
                    MandantSelectX1(MandantNr, From, WHERE_)

                    If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA1, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
                        DATA1 = Nothing : DATA = Nothing : Exit Function
                    End If
                    With lstSort
                        ' A result of exactly one row is added under the key 21, which also
                        ' becomes keyZutr; any other row count adds nothing.
                        If NumberOfSelRows = 1 Then
                            l = 1
                            Sp = .AddItem(DATA1(l, 1) & DATA1(l, 4))
                            .ItemData(Sp) = valI("2" & CStr(l))
                            keyZutr = "2" & CStr(l)
                        End If
                    End With
                End If
            End If
        Else
            ' The transponder type picks the allowed DeviceTyp codes. "F2", "FF" and unknown types
            ' use null, and because IN (null) matches no row in SQL, they get no second-source
            ' devices; an unknown type also raises a debug message.
            Select Case stamm.TransponderTyp.Value
                Case "00", "01" : DeviceTyp_in_String = "'11','12','13','14','15','21','22','26','2E','2F','32','34','36','3E','3F'"
                    DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'")
                    'prozon, zonenWatcher

                Case "02"   'Fingerscan
                    'smARTie nicht
                    DeviceTyp_in_String = "'11','12','13'"  'btScannerN ?
                    ' Feature flags extend the allowed list one code group at a time through
                    ' AddByComma1.
                    If XXX_PTG_DEVICES Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'18'")
                    If XXX_PTG_DEVICES Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'3C'")
                    DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'34'")
                    If XXX_PRO_DEISTER = True Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'") 'prozon, zonenWatcher

                Case "03"   'ICard light
                    'SmarTrico nicht
                    'dcEasy nur Lesevorgänge
                    DeviceTyp_in_String = "'11','12','13'"  'btScannerN ?
                    If XXX_PTG_DEVICES Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'18'")
                    If XXX_PTG_DEVICES Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'3C'")
                    DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'34'")
                    If XXX_PRO_DEISTER = True Then DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'") 'prozon, zonenWatcher

                Case "0A" 'Union-Tresor
                    DeviceTyp_in_String = "'16'"
                Case "0C"   'Alle UDP Devices MIFARE (ICClass) Barcode
                    DeviceTyp_in_String = "'21','22','26','2E','2F','32','34','36','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29'"
                Case "2A", "2B"   'Alle UDP Devices MIFARE Ultralight\ Desfire
                    DeviceTyp_in_String = "'21','22','26','2E','2F','34','36','3E','3F'"
                    DeviceTyp_in_String = AddByComma1(DeviceTyp_in_String, "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29'") 'prozon, zonenWatcher

                Case "09", "47" 'arKey
                    DeviceTyp_in_String = "'50','53','58','5C','62','71'"
                Case "F2" 'phoneKey
                    DeviceTyp_in_String = "null" : DeviceNr_not_in_String = ""
                Case "FF"   'smARTie
                    DeviceTyp_in_String = "null" : DeviceNr_not_in_String = ""
                Case Else
                    MsgBoxDbg("Internal error in '" & "Get_Device_Rechte_All()'", MsgBoxStyle.Exclamation, "")
                    DeviceTyp_in_String = "null" : DeviceNr_not_in_String = ""
            End Select

            WHERE_ = using1S("where DeviceTyp in (#)", DeviceTyp_in_String)
            ' The subquery leaves out every device that already has a Device_Rechte row for this
            ' StammNr, so no device appears in both sources.
            DeviceNr_not_in_String = "select DeviceNr from quadalin.Device_Rechte where StammNr=" & CStr(StammNr)
            WHERE_ = CStr(WHERE_ & " " & "and not DeviceNr in (" & DeviceNr_not_in_String & ")")

            MandantSelectX1(MandantNr, From, WHERE_)
            If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA1, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
                DATA1 = Nothing : DATA = Nothing : Exit Function
            End If

            'nur , wenn hier nicht schon vorhanden bzw dazuordnung
            With lstSort
                ' Second-source entries use the prefix "2", and the ZuoDeviceNr search continues
                ' here only if the assigned rows had no match.
                For l = 1 To NumberOfSelRows
                    Sp = .AddItem(DATA1(l, 1) & DATA1(l, 4))
                    .ItemData(Sp) = valI("2" & CStr(l))

                    If stamm.ZuoDeviceNr > 0 Then
                        If ltr = False Then
                            If DATA1(l, 2) = CStr(stamm.ZuoDeviceNr) Then
                                ltr = True
                                keyZutr = "2" & CStr(l)
                            End If
                        End If
                    End If

                Next
            End With
        End If


        'list sortiert nach DeviceTyp-Typ

        Dim SubKey As String

        With lstSort
            ' Rows are added to lvRechte in lstSort's order, so assigned and unassigned devices
            ' are mixed by DeviceTyp and description, not grouped by source.
            For l = 0 To .ListCount - 1 '(l:1)scanner, (2):Devices
                SubKey = CStr(.ItemData(l))
                ZugriffOk = False


                'select letzte Zuordnung
                If stamm.ZuoDeviceNr > 0 Then
                    If SubKey = keyZutr Then
                        ZugriffOk = True
                    End If
                End If

                'einzutragen sind nur Eigenschaften
                LeserNr = valI(Mid$(SubKey, 2))
                ' The leading digit picks DATA or DATA1 and the rest is the row index into that
                ' array. Assigned rows show their ZeitzonenNr in a column and in Tag, while
                ' unassigned rows carry "---" in both places, which tells the two apart.
                If Mid$(SubKey, 1, 1) = "1" Then

                    IconIndex = IconIdx_Device(DATA(LeserNr, 1), valI(DATA(LeserNr, 2)))
                    itmDx = lvRechte.ListItems.Add(DATA(LeserNr, 5), IconIndex)

                    If ZugriffOk = True Then
                        ItmLastZutrDef = itmDx
                    End If
                    itmDx.SubItems.Add(DATA(LeserNr, 2))
                    itmDx.SubItems.Add(strSpaceS(DATA(LeserNr, 3), 5))

                    itmDx.SubItems.Add(DATA(LeserNr, 4)) 'ZeitzonenNr
                    itmDx.SubItems.Add(DATA(LeserNr, 1))
                    itmDx.Tag = DATA(LeserNr, 4) 'ZeitzonenNr

                    ' For assigned type "15" rows, a non-empty, non-zero DX_I4 counts toward
                    ' ZutrRegs2_Count and anything else toward ZutrRegs1_Count.
                    If DATA(LeserNr, 1) = "15" Then       'zonenWatcher
                        If DATA(LeserNr, 6) <> "" And DATA(LeserNr, 6) <> "0" Then
                            ZutrRegs2_Count = ZutrRegs2_Count + 1
                        Else
                            ZutrRegs1_Count = ZutrRegs1_Count + 1
                        End If
                    End If

                    ' Assigned "4D"/"4F" rows are counted separately from unassigned ones
                    ' (ABRegs2_Count) because only the assigned count can keep cmdABZuo enabled.
                    If DATA(LeserNr, 1) = "4D" Or DATA(LeserNr, 1) = "4F" Then     'Abbuchung
                        ABRegs_Count = ABRegs_Count + 1
                    End If


                Else
                    IconIndex = IconIdx_Device_ZE0(DATA1(LeserNr, 1), valI(DATA1(LeserNr, 2)))
                    itmDx = lvRechte.ListItems.Add(DATA1(LeserNr, 4), IconIndex)

                    If ZugriffOk = True Then
                        ItmLastZutrDef = itmDx
                    End If

                    itmDx.SubItems.Add(DATA1(LeserNr, 2))
                    itmDx.SubItems.Add(strSpaceS(DATA1(LeserNr, 3), 5))

                    itmDx.SubItems.Add("---")
                    itmDx.SubItems.Add(DATA1(LeserNr, 1))

                    itmDx.Tag = "---"


                    ' An unassigned type "15" row has no DX_I4 column, so it always counts as
                    ' ZutrRegs1.
                    If DATA1(LeserNr, 1) = "15" Then       'zonenWatcher
                        ZutrRegs1_Count = ZutrRegs1_Count + 1
                    End If

                    If DATA1(LeserNr, 1) = "4D" Or DATA1(LeserNr, 1) = "4F" Then     'Abbuchung
                        ABRegs2_Count = ABRegs2_Count + 1
                    End If

                End If
            Next
        End With

        DATA = Nothing : DATA1 = Nothing
        ' The row of the last assignment, found in either source, is selected, focused and
        ' scrolled into view.
        If Not ItmLastZutrDef Is Nothing Then
            ItmLastZutrDef.Selected = True
            ItmLastZutrDef.Focused = True
            ItmLastZutrDef.EnsureVisible()
            ItmLastZutrDef = Nothing
        End If

        ' cmdSBitsZuo is shown only when some type "15" row exists and Get_AddModuleCnt reports
        ' modules for the Mandant. Its enabled state can only be switched off here, never on; for
        ' example, two "15" rows with empty DX_I4 and a module count of 3 make it visible but
        ' disabled.
        If ZutrRegs2_Count > 0 Or ZutrRegs1_Count > 0 Then
            SBitsCount = Get_AddModuleCnt(MandantNr, dbLastError)
            cmdSBitsZuo.Visible = (SBitsCount > 0)
            If SBitsCount > 0 Then
                If cmdSBitsZuo.Enabled = True Then cmdSBitsZuo.Enabled = (ZutrRegs2_Count > 0)
            End If
        Else
            cmdSBitsZuo.Visible = False
        End If
        ' Otherwise cmdABZuo is shown when any "4D"/"4F" row exists, and it stays enabled only if
        ' it already was and at least one such row is assigned.
        If PRO_TRSMODE_INTELLIGENT = True Then
            cmdABZuo.Visible = False
        Else
            If ABRegs2_Count > 0 Or ABRegs_Count > 0 Then
                cmdABZuo.Visible = True
                If cmdABZuo.Enabled = True Then cmdABZuo.Enabled = (ABRegs_Count > 0)
            Else
                cmdABZuo.Visible = False
            End If
        End If

        Return (True)


    End Function

    ''' <summary>
    ''' Reads the picture length and change stamp for StammNr. If the cached picture is not valid or
    ''' belongs to another record or stamp, it reads the picture block by block as a hex text
    ''' string, decodes each block into a temp file, and loads that file into picUser through
    ''' picTemp. The cache is marked valid only after a successful load.
    ''' </summary>
    Private Function Get_PicData(ByVal StammNr As Integer) As Boolean

        Dim x As Integer
        Dim NumberOfSelRows As Integer
        Dim DataRead As Boolean
        Dim ck1 As String
        Dim cl1 As Integer
        Dim VerifyRec As Boolean
        Dim ByteCount As Integer
        Dim bin As String
        Dim byteCount1 As Integer
        Dim TempFileName As String = ""
        Dim MaxBytesToPut As Integer
        Dim FileNo As Integer
        Dim block As Integer
        Dim BlockCount As Integer
        Dim TempX As String
        Dim cnt As Integer
        Dim DATA(,) As String
        Dim Fields As String
        Dim From As String
        Dim WHERE_ As String
        Dim OrderBy As String
        Dim NumberOfFields As Integer
        Dim NumberOfRows As Integer


        ' MaxBytesToPut is the number of decoded bytes per block; each block arrives as text twice
        ' that long.
        If USE_MSSQL = True Or USE_FBSQL = True Then
            MaxBytesToPut = 3000
        Else
            MaxBytesToPut = 4096
        End If


        NumberOfFields = 2
        NumberOfRows = 1
        ReDim DATA(NumberOfRows, NumberOfFields)

        From = "quadalin.Stamm_PicData"
        Fields = "picfile_len,letzteaenderung_am" 'select PicFile_Len from quadalin.stamm_picdata where StammNr=x
        WHERE_ = "where StammNr=" & CStr(StammNr)
        OrderBy = ""

        If ReadXRowsXFields(From, Fields, WHERE_, OrderBy, NumberOfFields, NumberOfRows, DATA, 100, NumberOfSelRows, DataRead, 0, 0) = False Then
            DATA = Nothing
            Valid_Picture = False
            Exit Function
        End If

        If NumberOfSelRows = 0 Then
            DATA = Nothing
            Valid_Picture = False

            Exit Function
        End If


        ck1 = DATA(1, 2) 'letzteaenderung_am
        cl1 = valI(DATA(1, 1)) 'picfile_len
        ' Example with MaxBytesToPut 3000: cl1 = 7000 gives BlockCount 3, made of two full blocks
        ' plus 1000 bytes (2000 hex characters). cl1 = 6000 also gives 3, but the remainder is 0,
        ' so the loop stops at block 3 without reading it. cl1 = 0 reads nothing.
        BlockCount = (cl1 \ MaxBytesToPut) + 1

        ' Valid_Picture is cleared before reading, so an abort at any later point forces a fresh
        ' read on the next call.
        If Valid_Picture = False OrElse Not (StammNr = cl And ck1 = ck) Then 'changed
            Valid_Picture = False

            ' The name includes TS_SESSION_ID, and the old file is removed first because opening
            ' in Binary mode does not truncate an existing file.
            TempFileName = AppDir & TS_SESSION_ID & "PicData0.$$$"
            KillX(TempFileName)

            FileNo = FreeFile()
            FileOpen(FileNo, TempFileName, OpenMode.Binary)

            'komischer bug unter SQLExpress 2005
            If USE_MSSQL = True Or USE_FBSQL = True Then
                ' For MSSQL/FBSQL each block is its own row, keyed by StammNr and BlockNr.
                ' Otherwise each block is a numbered PicData_ column of one row, and WHERE_ stays
                ' the StammNr filter from the first read.
                From = "quadalin.Stamm_PicDataX"
            Else
                From = "quadalin.Stamm_PicData"
            End If

            For block = 1 To BlockCount
                If USE_MSSQL = True Or USE_FBSQL = True Then
                    Fields = "PicData"
                    WHERE_ = using2I("where StammNr=# and BlockNr=#", StammNr, block)
                Else
                    Fields = using1S("PicData_#", str0(block, 2))
                End If


                If block = BlockCount Then
                    ByteCount = (cl1 Mod MaxBytesToPut) * 2
                    If ByteCount = 0 Then
                        BlockCount = BlockCount - 1 'vorletzter block
                        Exit For
                    End If
                    bin = New String(Chr(0), ByteCount)
                Else
                    ByteCount = MaxBytesToPut * 2
                    bin = New String(Chr(0), ByteCount)
                End If


                ' A failed read closes the file and returns False, leaving Valid_Picture False.
                If Read_BinData(From, Fields, WHERE_, bin, ByteCount, 0, VerifyRec) = False Then
                    FileClose(FileNo)
                    Exit Function
                End If

                ' Each two-character pair of bin is converted by valHexStrB and written as one
                ' character, so TempX is half as long as the hex text.
                TempX = StringC(Chr(0), ByteCount \ 2)
                byteCount1 = 1
                For cnt = 1 To ByteCount Step 2
                    x = valHexStrB(Mid$(bin, cnt, 2))
                    Mid(TempX, byteCount1, 1) = Chr(x)
                    byteCount1 = byteCount1 + 1
                    ' Every 500 decoded characters the message queue is pumped. If the form has
                    ' been hidden meanwhile, the file is closed and True is returned without
                    ' loading, and the cleared Valid_Picture forces a reread next time.
                    If byteCount1 Mod 500 = 0 Then
                        If Me.Visible = True Then
                            Application.DoEvents()
                        Else
                            FileClose(FileNo)
                            Return (True)
                        End If

                    End If

                Next
                ' Each decoded block is written to the temp file in block order.
                FilePut(FileNo, TempX)
            Next
            FileClose(FileNo)
        End If

        If Me.Visible = False Then Return (True)

        ' ck and cl are updated only on a successful load; if Load_Picture fails, the function
        ' falls through and returns False.
        If Load_Picture(picTemp, picUser, TempFileName, False) = True Then
            ck = ck1
            cl = StammNr
            Valid_Picture = True
            Return (True)
        End If

    End Function

    ''' <summary>
    ''' Runs only in the intelligent or indexed transponder mode; in any other mode it accepts at
    ''' once. It rejects a new end time guBis that is earlier than LastTrsValidTo: it switches to
    ''' the first tab, focuses the end-date field, shows both dates and returns False. An equal or
    ''' later end passes.
    ''' </summary>
    Private Function GueltigCheck_TrsMode(ByVal LastTrsValidFrom As String, ByVal LastTrsValidTo As String, ByVal guVon As String, ByVal guBis As String) As Boolean

        If PRO_TRSMODE_INTELLIGENT = False And PRO_TRSMODE_INDIZIERT = False Then
            Return (True)
        End If

        Dim gv As Double
        Dim gb As Double
        Dim hu As String
        Dim Dat25Gr As String

        gv = valD(CStr(DateToInteger) & str0(TimeToInteger, 4))

        'gv: jetzt oder irgendwas neues
        'gb: vorhandene Zeitdaten
        gb = DateTimeDbToDouble(LastTrsValidTo)
        gv = DateTimeDbToDouble(guBis)
        ' Both values go through DateTimeDbToDouble, so the comparison is numeric on date and time
        ' together.
        If gb <> gv Then
            If gv < gb Then
                TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(10))
                pause(300)
                hu = DATABASE.DateTimeDbToGr(LastTrsValidTo)
                Dat25Gr = DATABASE.DateTimeDbToGr(guBis)

                MsgBox1(LG(1262) & vbCrLf & using2S(LG(1356), Dat25Gr, hu) & vbCrLf & vbCrLf & LG(405), MsgBoxStyle.Exclamation, "")
                Return (False)
            End If
        End If
        Return (True)

    End Function

    ''' <summary>
    ''' Validates the from and to date/time fields txtEdit(8) to (11) and returns their database
    ''' forms in guVon and guBis. The first invalid field returns False; with DoAction set it also
    ''' beeps, switches to the first tab and focuses that field, and every field that passes is
    ''' rewritten in its checked form. On success it sets gueltig and gueltigX from the current
    ''' time.
    ''' </summary>
    Private Function GueltigCheck(ByRef guVon As String, ByRef guBis As String, ByVal DoAction As Boolean) As Boolean

        Dim Date10, Time5 As String
        Dim gv As Double
        Dim gb As Double

        Date10 = ""
        Time5 = ""

        ' gueltig is cleared first, so any early exit leaves the period counted as not valid.
        gueltig = False

        If DateCheck(CStr(txtEdit(8).Text), Date10) = False Then
            If DoAction = True Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(8))
            Exit Function
        End If
        If DoAction = True Then txtEdit(8).Text = Date10

        If TimeCheck(CStr(txtEdit(9).Text), Time5) = False Then
            If DoAction = True Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(9))
            Exit Function
        End If
        If DoAction = True Then txtEdit(9).Text = Time5

        ' The start gets seconds ":00" and the end ":59" below, so the end covers its whole
        ' minute.
        guVon = Date10ToDb(Date10) & " " & Time5 & ":00"

        ' Date and time are joined into one number so that start, end and now can be compared
        ' numerically.
        gv = valD(CStr(Date10ToInteger(Date10)) & str0(Time5ToInteger(Time5), 4))

        If DateCheck(CStr(txtEdit(10).Text), Date10) = False Then
            If DoAction = True Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(10))
            Exit Function
        End If
        If DoAction = True Then txtEdit(10).Text = Date10

        If TimeCheck(CStr(txtEdit(11).Text), Time5) = False Then
            If DoAction = True Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(11))
            Exit Function
        End If
        If DoAction = True Then txtEdit(11).Text = Time5

        guBis = Date10ToDb(Date10) & " " & Time5 & ":59"

        gb = valD(CStr(Date10ToInteger(Date10)) & str0(Time5ToInteger(Time5), 4))

        ' An end before the start is rejected, while equal values are allowed.
        If gb < gv Then
            If DoAction = True Then BeepZ() : TabStamm.SelectedTab = _TabStamm_TabPage0 : xSetFocus(txtEdit(10))
            Exit Function
        End If

        Dim jetzt As Double

        jetzt = valD(CStr(DateToInteger) & str0(TimeToInteger, 4))

        ' gueltig means now lies within the period, with both ends included; gueltigX means the
        ' period starts in the future.
        gueltig = (gv <= jetzt And gb >= jetzt)
        gueltigX = (gv > jetzt)

        Return (True)

    End Function

    ''' <summary>
    ''' Clears GueltigKeyUp and shows picNichtGueltig when a field is invalid or the current time
    ''' lies outside the entered period.
    ''' </summary>
    Private Sub Check_Gueltig(ByVal DoAction As Boolean)

        Dim guVon As String
        Dim guBis As String


        guVon = ""
        guBis = ""

        GueltigKeyUp = False

        If GueltigCheck(guVon, guBis, DoAction) = False Then
            picNichtGueltig.Visible = True
            Exit Sub
        End If

        picNichtGueltig.Visible = Not gueltig
    End Sub

End Class
