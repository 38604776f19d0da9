' Manages which devices are assigned to a programming device or area
' (Device_Zuordnung.HandheldNr), fills the form's list views and combo boxes from the device
' tables, and keeps the HandheldCmd and HandheldStamm queues in step with rights changes. Device
' replies are fetched block by block with Send_DomCom and parsed as 5-byte records of type code
' plus serial number. Get_ZuodevDevicesOrAreas fills the shared xdevice array and marks each entry
' "ok"; Delete_HandheldCmd later reads the first TaggedDevices of those entries, so it must run
' after a fresh fill. The module fields SelectedHhXxx, hDevice_04 and HandheldCount_04 carry state
' between callers, and many reads set the global CheckMandant flag right before ReadXRowsXFields.
Imports cyvilor
Imports Microsoft.VisualBasic.Compatibility.VB6

Module HANDHELD1
    ''' <summary>
    ''' Comma-separated list pasted verbatim into an SQL "in (...)" clause by Delete_HandheldCmd: it
    ''' filters DeviceNr for "DN" and StammNr for "SN", and only while a mandant is selected. An
    ''' empty string turns the filter off.
    ''' </summary>
    Public SelectedHhXxx As String

    ''' <summary>
    ''' DeviceNr of every device of type '04' or '05', ordered by DeviceNr and stored from index 1
    ''' (index 0 unused). It is reallocated only when at least one row was read, so on zero rows the
    ''' old contents stay but HandheldCount_04 is 0.
    ''' </summary>
    Public hDevice_04() As Integer
    ''' <summary>
    ''' Number of valid entries in hDevice_04. Get_Handhelds_hDevice_04 resets it to 0 on every
    ''' call, so it stays 0 after USE_AREA_ZUO, a read error or an empty result.
    ''' </summary>
    Public HandheldCount_04 As Integer 'INTELLIGENT_ZUO

    ''' <summary>
    ''' Reassigns the dropped devices to a destination. Each dropped name is split on "_"; its last
    ''' part is the DeviceNr and the part before it the type, so "x_11_42" means type "11", device
    ''' 42. Destination "X0" or "X1" is an area list and only removes assignments. Any other
    ''' destination asks for confirmation, then replaces each device's assignment with one to
    ''' DestDeviceNr and writes a journal line. Returns True only after a successful Commit.
    ''' </summary>
    Public Function Device_Zuordnung_Aendern _
     (ByVal cbData As DataObject, _
      ByVal DestTyp As String, _
      ByVal DestDeviceNr As String, _
      Optional ByVal SetInactive As Boolean = False _
     ) As Boolean
        Dim Err As Boolean
        Dim SrcTyp As String, SrcDesc As String, TypDesc As String
        Dim SrcDeviceNr As Integer
        Dim ZuoDeviceNr As Integer, ZuoDeviceDesc As String
        Dim ScrDeclist As Specialized.StringCollection
        Dim fa() As String, n, i, faCnt As Integer
        Dim msg, msg2 As String, DestIsArea As Boolean
        Dim FlagX As MsgBoxStyle, IconX As Integer
        Dim fDerName As String
        Dim WDevMndt, WPtgNr, WDeviceNr As Integer

        ' False is the default result; every early exit below leaves it, so False also means
        ' "cancelled by the user".
        Device_Zuordnung_Aendern = False
        ZuoDeviceDesc = ""
        ' Dropped data without a file drop list, or with an empty one, only beeps and changes
        ' nothing.
        If cbData.ContainsFileDropList = False Then
            BeepZ()
            Exit Function
        End If
        ScrDeclist = cbData.GetFileDropList
        faCnt = ScrDeclist.Count
        If faCnt = 0 Then
            BeepZ()
            Exit Function
        End If
        ' Area destinations skip the description lookups and the dialog entirely and go straight
        ' to the delete loop.
        DestIsArea = DestTyp = "X0" Or DestTyp = "X1"
        If DestIsArea = False Then
            ' Both lookups validate the destination: an unknown type or device sets Err and ends
            ' the function before any question is shown.
            TypDesc = Get_DeviceTypDesc(DestTyp, Err)
            If Err = True Then Exit Function
            ZuoDeviceDesc = Get_DeviceDesc(DestDeviceNr, Err)
            If Err = True Then Exit Function
            ZuoDeviceDesc = Format2(TypDesc, ZuoDeviceDesc)

            ' With one dropped device the question names that device; with several it names the
            ' current list title instead of listing every source.
            If faCnt = 1 Then
                fa = Split(cbData.GetFileDropList(0), "_", , CompareMethod.Text)
                n = UBound(fa)
                TypDesc = Get_DeviceTypDesc(fa(n - 1), Err)
                If Err = True Then Exit Function
                SrcDesc = Get_DeviceDesc(fa(n), Err)
                If Err = True Then Exit Function
                SrcDesc = Format2(TypDesc, SrcDesc)
                msg2 = using2S(LG(1000), SrcDesc, ZuoDeviceDesc)

                ' In intelligent transponder mode a move to a type "FF" destination warns when the
                ' source type is in the fixed list, and FlagX makes the second button (No) the
                ' default so Enter does not confirm.
                If PRO_TRSMODE_INTELLIGENT AndAlso _
                 DestTyp = "FF" Then
                    fa = Split(ScrDeclist(0), "_", , CompareMethod.Text)
                    n = UBound(fa)
                    fDerName = fa(n - 1)
                    ' The type is compared in its AddHk form against the quoted code list, the
                    ' same form in which it is looked up in the multi-device branch below.
                    If InStr("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", _
                     AddHk(fDerName), CompareMethod.Text) > 0 Then
                        msg2 = msg2 & vbNewLine & vbNewLine & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                        msg2 = msg2 & vbNewLine & using1S(LG(1522), els5F.lblTitle.Text)
                        FlagX = vbDefaultButton2
                    End If
                End If

                ' FlagX is 0 unless the warning was added, so the first button stays the default
                ' otherwise. Any answer other than Yes exits with nothing changed.
                If MsgBox1(msg2, vbQuestion Or vbYesNo Or FlagX, "") _
                 <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            Else
                msg2 = using2S(LG(1002), els5F.lblTitle.Text, ZuoDeviceDesc)
                If PRO_TRSMODE_INTELLIGENT AndAlso _
                 DestTyp = "FF" Then
                    msg = ""
                    ' Collects the descriptions of all sources whose type is in the warning list;
                    ' IconX counts them. With one match the singular text LG(1522) is used, with
                    ' three matches LG(1523) gets "A, B, C".
                    For i = 1 To faCnt
                        fa = Split(ScrDeclist(i - 1), "_", , CompareMethod.Text)
                        n = UBound(fa)
                        fDerName = fa(n - 1)
                        If InStr("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", _
                         AddHk(fDerName), CompareMethod.Text) > 0 Then
                            SrcDesc = Get_DeviceDesc(fa(n), Err)
                            ' A failed description lookup ends the function before the dialog, so
                            ' nothing has been changed yet.
                            If Err = True Then Exit Function
                            IconX = IconX + 1
                            If msg = "" Then
                                msg = SrcDesc
                            Else
                                msg = msg & ", " & SrcDesc
                            End If
                        End If
                    Next i
                    If IconX > 0 Then
                        msg2 = msg2 & vbNewLine & vbNewLine & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                        If IconX = 1 Then
                            msg2 = msg2 & vbNewLine & using1S(LG(1522), msg)
                        Else
                            msg2 = msg2 & vbNewLine & using1S(LG(1523), msg)
                        End If
                        FlagX = vbDefaultButton2
                    End If
                End If
                If MsgBox1(msg2, vbQuestion Or vbYesNo Or FlagX, "") _
                 <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            End If

            ' DestDeviceNr arrives as text; valI gives the number used for the inserts, and the
            ' reader name replaces the earlier description for the journal text.
            ZuoDeviceNr = valI(DestDeviceNr)
            ZuoDeviceDesc = Get_LeserName50(ZuoDeviceNr)
        End If

        ' OrElse means Device_Status_Aendern runs only when SetInactive is True; if it then
        ' returns False, no assignment is touched and the function returns False.
        If Not SetInactive OrElse _
         Device_Status_Aendern(els5F.lv2, cbData, "0", "0", "0", DestIsArea, False) Then

            ' Every dropped device is processed in the same transaction; the first failing delete
            ' or insert sets Err and stops the loop, so Rollback is called instead of Commit.
            For i = 1 To faCnt
                fa = Split(ScrDeclist(i - 1), "_", , CompareMethod.Text)
                n = UBound(fa)
                SrcTyp = fa(n - 1)
                SrcDeviceNr = valI(fa(n))
                SrcDesc = Get_LeserName50(SrcDeviceNr)
                If DestIsArea Then
                    ' For an area destination the delete is called with the operator and current
                    ' mandant number; for a device destination with "" and -1, followed by the new
                    ' insert.
                    If Delete_Device_Zuordnung(SrcDeviceNr, bediener, mandant.MandantNr, False, WPtgNr) = False Then
                        Err = True
                        Exit For
                    End If
                Else
                    If Delete_Device_Zuordnung(SrcDeviceNr, "", -1, False, WPtgNr) = False Then
                        Err = True
                        Exit For
                    End If
                    ' WDevMndt and WDeviceNr, together with WPtgNr from the delete, are passed on
                    ' to RechteAenderungenAnzeigen after the commit; with several devices, the
                    ' values left by the last pass are the ones used.
                    If Insert_Device_Zuordnung(ZuoDeviceNr, _
                     SrcDeviceNr, "", -1, False, WDevMndt, WDeviceNr) = False Then
                        Err = True
                        Exit For
                    End If
                    ' Journal text has the form "source -> destination", for example "Door 3 ->
                    ' Area 2"; area moves write no journal line here.
                    msg = using2S("# -> #", SrcDesc, ZuoDeviceDesc)
                    Write_Journal("U", TBL_GERAETEZUORDNUNG, "", msg, bediener, mandant.MandantNr)
                End If
            Next i

            ' A failed Commit is treated like a failed row: Rollback is called and the result
            ' stays False, and rights changes are shown only after a successful commit.
            If Err Then
                Rollback()
            Else
                If Commit() = False Then
                    Rollback()
                Else
                    RechteAenderungenAnzeigen(WDevMndt, WPtgNr, WDeviceNr)

                    Device_Zuordnung_Aendern = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets column DX_S2 of one device row to 1 for deleted and 0 for not deleted. CInt(True) is -1
    ''' in Visual Basic, so Math.Abs turns it into 1. DoCommit is passed through, so callers inside
    ''' a larger transaction pass False and commit themselves. True means the statement ran;
    ''' AntZeilen is not checked, so an unknown DeviceNr still returns True.
    ''' </summary>
    Public Function SetHhDeletedFlag _
      (ByVal DeviceNr As Integer, ByVal SetDeleted As Boolean, ByVal DoCommit As Boolean) _
    As Boolean
        Const xTABLE As String = "quadalin.Devices"
        Dim s, sqls, sets As String, AntZeilen As Boolean

        SetHhDeletedFlag = False
        s = using1S("update # ", xTABLE)
        sets = "DX_S2=" & Math.Abs(CInt(SetDeleted))
        sqls = s & using2S("set # where devicenr=#", sets, DeviceNr)
        If SQL_ExecUpdateStatement(TBL_LESER, "", "", sqls, 0, AntZeilen, , , DoCommit) Then
            SetHhDeletedFlag = True
        End If
    End Function

    ''' <summary>
    ''' Reads DX_S2 back; the flag counts as set only when the value is exactly 1, so 0 or any other
    ''' value gives False.
    ''' </summary>
    Public Function GetHhDeletedFlag(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        GetHhDeletedFlag = Get_Result _
        ("quadalin.Devices", "DX_S2", "where DeviceNr=" & DeviceNr, DbError) = 1
    End Function

    ''' <summary>
    ''' Fills lv1 with devices not yet assigned to any programming device whose type suits
    ''' DeviceTyp. Each item gets key "D-type-DeviceNr", the description as text and subitems type
    ''' name, DeviceNr and reader number. Returns False on a database error and True otherwise,
    ''' including when the type is unknown.
    ''' </summary>
    Public Function Get_Free_Devices_lv1 _
     (ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal MandantNr As Integer, _
      ByVal ZuoDevMndt As Integer, ByVal lv1 As ctrl_lv _
     ) As Boolean

        Get_Free_Devices_lv1 = False

        Dim tab1, fnam1, where1, order, sel As String
        Dim fa(,) As String, faDim As Integer = 7, rCnt, r, IconIdx As Integer
        Dim cnt1, DXS2 As Integer, key, cDeviceDeclNr As String
        Dim flg1, flg2, DbError, ReadFlag As Boolean

        tab1 = "quadalin.Devices"
        ' The buffer is sized from the total number of devices, which bounds any filtered result
        ' read below.
        cnt1 = Get_Count(tab1, , 1, DbError)
        If DbError Then Exit Function

        ' Rows and columns of fa are used from index 1; row 0 and column 0 stay empty.
        ReDim fa(cnt1, faDim)

        tab1 = "quadalin.VDevices"
        fnam1 = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,TCP_HostAdresse"
        where1 = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr >0"
        ' The programming device type decides which child type codes may be listed; every branch
        ' except "FF" also requires status=0.
        Select Case DeviceTyp
            Case "04", "05"
                sel = using1S("where DeviceTyp in (#) and status=0", "'11','12','13'")
            Case "06", "07"
                sel = using1S("where DeviceTyp in (#) and status=0", "'14'")
            Case "08", "09"
                ' For types "08"/"09" the stored version widens the list: 22 or more allows '32'
                ' and '34', exactly 21 allows '32', anything lower allows only '15' and '16'.
                DXS2 = GetDxVersion(DeviceNr, DbError)
                If DbError Then Exit Function
                If DXS2 >= 22 Then
                    sel = using1S("where DeviceTyp in (#) and status=0", _
                     "'11','12','13','15','16','32','34'")
                ElseIf DXS2 = 21 Then
                    sel = using1S("where DeviceTyp in (#) and status=0", _
                     "'11','12','13','15','16','32'")
                Else
                    sel = using1S("where DeviceTyp in (#) and status=0", _
                     "'15','16'")
                End If
            Case "0A", "0B"
                ' flg1 marks a "0A"/"0B" target and flg2 an "FF" target; both are used below for
                ' the mandant rule, and flg2 also lets devices with a TCP host address through.
                flg1 = True
                sel = using1S("where DeviceTyp in (#) and status=0", _
                 "'11','12','13','15','18','32','34'")
            Case "FF"
                flg2 = True
                sel = using1S("where DeviceTyp in (#)", _
                 "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F','40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'")
            ' An unknown type beeps and returns True with an unchanged list, so callers see
            ' success rather than an error.
            Case Else
                BeepX()
                fa = Nothing
                Get_Free_Devices_lv1 = True
                Exit Function
        End Select
        ' Devices that already have an assignment with HandheldNr > 0 are excluded by the
        ' subquery.
        sel = sel & " and not DeviceNr in (" & where1 & ")"

        order = "order by DeviceTyp,Beschreibung,LeserNr"
        ' With ShowMandant and a mandant given, devices of mandant 0 and of that mandant are read;
        ' otherwise the global CheckMandant flag is set for the read.
        If ShowMandant Then
            If MandantNr > 0 Then
                sel = sel & using1I(" and MandantNr in (0,#)", MandantNr)
            End If
        Else
            CheckMandant = True
        End If
        If Not ReadXRowsXFields _
         (tab1, fnam1, sel, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        ' A row with a TCP host address (column 7) is skipped unless the target is type "FF".
        For r = 1 To rCnt
            If fa(r, 7) <> "" Then
                If flg2 = False Then Continue For
            End If
            cDeviceDeclNr = ""
            ' Rows of type "42" get their displayed type from the device's other data (key 300,
            ' "DeviceTyp"); a failed lookup returns False with the list only partly filled.
            If fa(r, 2) = "42" Then
                If Not Get_DeviceOtherData(valI(fa(r, 1)), 300, "DeviceTyp", cDeviceDeclNr) Then
                    Exit Function
                End If
            Else
                cDeviceDeclNr = fa(r, 2)
            End If
            ' Only codes in this table get an icon; a row with icon 0 is never added. So a code
            ' allowed by the query but absent here, such as '20' or '50' for an "FF" target, is
            ' read but never shown.
            Select Case cDeviceDeclNr
                Case "11" : IconIdx = 3

                Case "12" : IconIdx = 6

                Case "13" : IconIdx = 10

                Case "14" : IconIdx = 11

                Case "15" : IconIdx = 17

                Case "16" : IconIdx = 19

                Case "18" : IconIdx = 24

                Case "21", "22" : IconIdx = 35

                Case "26", "2E", "2F" : IconIdx = 30

                Case "32", "34", "36", "3C", "3E" : IconIdx = 30

                Case "3F" : IconIdx = 34

                Case "47", "48" : IconIdx = 37

                Case "28", "29" : IconIdx = 39

                Case "40", "41", "49", "4B", "4D", "4F" : IconIdx = 33

                Case Else
                    IconIdx = 0
            End Select
            ' In MANDANTEN_VERSION a shared device (mandant "0") is hidden when the target belongs
            ' to a mandant. For example, MandantNr 33 with ZuoDevMndt 33 hides a device of mandant
            ' 0. For a "0A", "0B" or "FF" target with ZuoDevMndt 0, every device with a non-zero
            ' mandant is hidden.
            If IconIdx > 0 Then
                ' Bsp : DeviceNr=4 MndtNr=33 D-11-8
                '                            33-04
                If MANDANTEN_VERSION Then
                    If MandantNr > 0 Then
                        If fa(r, 6) = "0" Then
                            If ZuoDevMndt > 0 Then
                                IconIdx = 0
                            End If
                        End If
                    End If
                    If IconIdx > 0 AndAlso (flg1 Or flg2) AndAlso ZuoDevMndt = 0 Then
                        If fa(r, 6) <> "0" Then
                            IconIdx = 0
                        End If
                    End If
                End If
            End If
            If IconIdx > 0 Then
                ' The key repeats the original type code from column 2, even for "42" rows whose
                ' icon came from the looked-up type.
                key = using2S("D-#-#", fa(r, 2), fa(r, 1))
                With lv1.ListItems.Add(key, fa(r, 5), IconIdx)
                    .SubItems.Add(fa(r, 3))  'DTName
                    .SubItems.Add(fa(r, 1))  'DeviceNr
                    .SubItems.Add(fa(r, 4))  'LeserNr
                End With
            End If
        Next r

        fa = Nothing
        Get_Free_Devices_lv1 = True
    End Function

    ''' <summary>
    ''' Fills lst with the devices assigned to ZuoDeviceNr and stores each DeviceNr as item data.
    ''' The text is the description with the reader number, or with the LG(169) label and DeviceNr
    ''' when the reader number is empty. ZuoDeviceNr 0 only clears the list; any non-zero value,
    ''' negative included, counts as true in the If.
    ''' </summary>
    Public Sub Get_Zuo_Devices_lstM _
     (ByVal MandantNr As Integer, ByVal ZuoDeviceNr As Integer, ByVal lst As ctrl_lst)

        Dim tab, where, fnam, order As String
        Dim fa(,) As String, faDim As Integer = 3, rCnt, r, rIdx As Integer, DeviceNr As Integer
        Dim cnt1 As Integer, ReadFlag, DbError As Boolean

        If lst.Items.Count > 0 Then lst.Items.Clear()
        If ZuoDeviceNr Then
            ' The buffer is sized from the total device count so every assigned device fits.
            cnt1 = Get_Count("quadalin.Devices", , 1, DbError)
            If DbError Then Exit Sub
            ReDim fa(cnt1, faDim)

            tab = "quadalin.VDevice_Zuordnung"
            fnam = "DeviceNr,LeserNr,Beschreibung"
            where = using1I("where HandheldNr=#", ZuoDeviceNr)
            order = "order by DeviceTyp,Beschreibung,LeserNr"
            ' Same mandant rule as the free-device list: mandant 0 plus the given one when
            ' ShowMandant is on, otherwise the global CheckMandant flag.
            If ShowMandant Then
                If MandantNr > 0 Then
                    where = where & using1I(" and MandantNr in (0,#)", MandantNr)
                End If
            Else
                CheckMandant = True
            End If
            If Not ReadXRowsXFields(tab, fnam, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
                fa = Nothing
                Exit Sub
            End If
            For r = 1 To rCnt
                DeviceNr = valI(fa(r, 1))
                If fa(r, 2) = "" Then
                    rIdx = lst.Items.Add(Format2(fa(r, 3), LG(169) & ": " & fa(r, 1)))
                Else
                    rIdx = lst.Items.Add(Format2(fa(r, 3), leser & ": " & fa(r, 2)))
                End If
                SetItemData(lst, rIdx, DeviceNr)
            Next r
            fa = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Lists the devices assigned to programming device DeviceNr in lv1. The columns are first
    ''' built in the shared control els5F.lvCol and then copied, so lvCol is overwritten on every
    ''' call. The key is NodeKey_type_DeviceNr, which tvlv_SplitX later splits into type and number.
    ''' </summary>
    Public Function Get_Handheld_DevicesShort_lv1 _
     (ByVal DeviceNr As Integer, ByVal NodeKey As String, ByVal lv1 As ctrl_lv _
     ) As Boolean

        Get_Handheld_DevicesShort_lv1 = False
        Dim ReadFlag, DbError As Boolean
        Dim fnam, where1, order, key, s, dname As String
        Dim cnt1, r, rCnt, IconIdx, maxlen, faDim As Integer, nn(4) As String
        Dim it As ListViewItem
        Dim fa(,) As String

        With els5F.lvCol
            .Clear()
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(255), CPixelsX(2100)) 'Beschr
            'Spalte1 = Beschreibung
            .SetColumnTag("desc")
            If Not V10_VERSION Then
                dname = "quadalin.Devices"
                ' The SQL length function differs per database dialect; the result is the longest
                ' DX_C2 text, which widens the type column.
                If USE_MSSQL Then
                    s = "max(len(DX_C2))"
                ElseIf USE_FBSQL Then
                    s = "max(strlen(DX_C2))"
                Else
                    s = "max(length(DX_C2))"
                End If
                where1 = "where DX_C2 is not null"
                s = Get_Field(dname, s, where1, DbError)
                If DbError Then Exit Function
                ' maxlen is capped at 20, so the type column is at most 2100 + 20*40 = 2900 units
                ' before CPixelsX converts it.
                maxlen = MinI(20, StringToInt(s))
                'Spalte2 = Typ
                .ColumnHeaders.Add(LG(256), CPixelsX(2100 + maxlen * 40))
                .SetColumnTag("dtyp")
            End If
            'Spalte3=Leser
            .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), _
             HorizontalAlignment.Center)
            .SetColumnTag("lesr")

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .FitColumnWidth1(1, 2100)
        End With

        Call CopyColumnHeaders(els5F.lvCol, lv1)

        ' The buffer is sized from the total device count, which bounds the assigned rows read
        ' below.
        cnt1 = Get_Count("quadalin.Devices", , 1, DbError)
        If DbError Then Exit Function

        faDim = 8
        ReDim fa(cnt1, faDim)

        dname = "quadalin.VDevice_Zuordnung"
        fnam = "Beschreibung,DeviceNr,LeserNr,DeviceTyp,DT_Beschreibung,MandantNr,Max_Transponder,DX_C2"
        where1 = using1I("where HandheldNr=#", DeviceNr)
        order = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr" 'desc (A..Z), asc (Z..A)
        CheckMandant = True
        If Not ReadXRowsXFields(dname, fnam, where1, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        For r = 1 To rCnt
            ' Column 5 (type description) is replaced by Check_XL, computed from the type code and
            ' Max_Transponder, before it is shown.
            fa(r, 5) = Check_XL(fa(r, 4), fa(r, 5), fa(r, 7))

            ' The icon comes from IconIdx_Device, using the type code and the DeviceNr.
            IconIdx = IconIdx_Device(fa(r, 4), valI(fa(r, 2)))

            ' For example NodeKey "N", type "11" and DeviceNr 42 give key "N_11_42".
            key = NodeKey & "_" & fa(r, 4) & "_" & fa(r, 2)
            it = lv1.ListItems.Add(key, fa(r, 1), IconIdx)
            ' Devices of mandant "0" are drawn in QBColor(1) so shared devices stand out.
            If fa(r, 6) = "0" Then
                it.ForeColor = ColorTranslator.FromOle(QBColor(1))
            End If
            If Not V10_VERSION Then
                If fa(r, 4) = "42" Then 'C-DOM-L
                    Dim dtyp As String = "", dtypIdx As Integer
                    Dim DeviceNr2 As Integer
                    DeviceNr2 = valI(fa(r, 2))
                    If Not Get_DeviceOtherData(DeviceNr2, 300, "DeviceTyp", dtyp) Then
                        fa = Nothing
                        Exit Function
                    End If
                    ' For type "42" the looked-up type code is read as hex text to index
                    ' xDeviceTypen; for example "1A" gives index 26.
                    dtypIdx = valHexStrI(dtyp)
                    it.SubItems.Add(Format2(xDeviceTypen(dtypIdx), fa(r, 5)))
                Else
                    ' Other types show the description together with the part of DX_C2 that
                    ' SplitField selects for the type code.
                    it.SubItems.Add(Format2(fa(r, 5), SplitField(fa(r, 8), fa(r, 4))))
                End If
            End If
            it.SubItems.Add(strSpaceS(fa(r, 3), LeserNrLen))
            If ShowMandant Then
                it.SubItems.Add(fa(r, 6))
            End If
        Next r

        fa = Nothing
        If it IsNot Nothing Then it = Nothing

        If lv1.View = View.List Then
            ' In list view the first column width is min(max(140, width\2) - 40, 240); width 600
            ' gives min(260, 240) = 240, width 200 gives 140 - 40 = 100.
            lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        End If

        Get_Handheld_DevicesShort_lv1 = True
    End Function

    ''' <summary>
    ''' Reloads hDevice_04 and HandheldCount_04 with every device of type '04' or '05'. Returns True
    ''' on success, on an empty result and when USE_AREA_ZUO is on.
    ''' </summary>
    Public Function Get_Handhelds_hDevice_04() As Boolean
        Dim sel, where, order, FieldList As String
        Dim fa(,) As String, faDim As Integer = 2, rCnt, r As Integer
        Dim cnt1 As Integer, ReadFlag, DbError As Boolean

        HandheldCount_04 = 0 'INTELLIGENT_ZUO

        ' With area assignment active no such devices are tracked, so the count stays 0 and the
        ' array is left as it was.
        If USE_AREA_ZUO Then Return True

        FieldList = "quadalin.Devices"
        sel = "DeviceNr,DeviceTyp"
        where = using1S("where DeviceTyp in (#)", "'04','05'")
        order = "order by DeviceNr" 'desc (A..Z), asc (Z..A)
        cnt1 = Get_Count(FieldList, where, 1, DbError)
        If DbError Then Exit Function

        ReDim fa(cnt1, faDim)

        If Not ReadXRowsXFields(FieldList, sel, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        ' With no rows the array is not reallocated and the count remains 0.
        If rCnt = 0 Then
            fa = Nothing
            Get_Handhelds_hDevice_04 = True
            Exit Function
        End If
        ReDim hDevice_04(rCnt)
        For r = 1 To rCnt
            hDevice_04(r) = valI(fa(r, 1))
        Next r
        fa = Nothing

        HandheldCount_04 = rCnt 'INTELLIGENT_ZUO

        Get_Handhelds_hDevice_04 = True
    End Function

    ''' <summary>
    ''' Lists the devices whose type is in DeviceTyp (an already-quoted list pasted into "in (#)")
    ''' in lv1 with icons by type. NodeKey "tvlv-area" replaces the type column with the
    ''' reference-event column in intelligent mode.
    ''' </summary>
    Public Function Get_HandheldsShort_lv1 _
     (ByVal DeviceTyp As String, ByVal NodeKey As String, ByVal lv1 As ctrl_lv _
     ) As Boolean
        Get_HandheldsShort_lv1 = False
        Dim ReadFlag, DbError, GroupOk As Boolean
        Dim fnam, where1, order, key, dname As String
        Dim cnt1, r, rCnt, IconIdx, faDim As Integer, ptgindiziert As Integer
        Dim it As ListViewItem
        Dim fa(,) As String

        With els5F.lvCol
            .Clear()
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(120), 140) 'Beschreibung
            'Spalte1 = Beschreibung
            .SetColumnTag("desc")
            If Not V10_VERSION Then
                If NodeKey = "tvlv-area" Then
                    If PRO_TRSMODE_INTELLIGENT Then
                        'Spalte x = Bezugereignis
                        .ColumnHeaders.Add(LG(1441), 47, HorizontalAlignment.Center)
                        .SetColumnTag("b_id")
                    End If
                Else
                    'Spalte2 = Typ
                    .ColumnHeaders.Add(LG(256), 140)
                    .SetColumnTag("dtyp")
                End If
            End If
            'Spalte3=Leser
            .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            .SetColumnTag("lesr")

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            ' FitColumnWidth0 is called here, while the other list builders call FitColumnWidth1;
            ' the column widths are given as plain numbers rather than through CPixelsX.
            .FitColumnWidth0(0, 140)
        End With

        Call CopyColumnHeaders(els5F.lvCol, lv1)

        dname = "quadalin.VDevices"
        where1 = using1S("where DeviceTyp in (#)", DeviceTyp)

        cnt1 = Get_Count(dname, where1, 1, DbError)
        If DbError Then Exit Function

        faDim = 8
        ReDim fa(cnt1, faDim)

        fnam = "Beschreibung,DeviceNr,DeviceTyp,LeserNr,MandantNr,DT_Beschreibung,Max_Transponder,DX_S4"
        order = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr" 'desc (A..Z), asc (Z..A)
        CheckMandant = True
        If Not ReadXRowsXFields(dname, fnam, where1, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        For r = 1 To rCnt
            ' Reset per row so that only type "FF" rows show a reference-event value.
            ptgindiziert = 0
            Select Case fa(r, 3)
                Case "04", "05", "06", "07" : IconIdx = ICON_HANDHELD

                Case "08", "09" : IconIdx = ICON_PDA_OEMBUTACM

                Case "0A", "0B" : IconIdx = ICON_MODEM

                Case "0E" : IconIdx = ICON_STG_BUT

                Case "31", "33", "35" : IconIdx = ICON_STG_ACM

                Case "24", "63" : IconIdx = ICON_STG_ACM

                ' An "FF" row in intelligent mode with DX_S4 > 0 gets ICON_AREA_ITLG only if
                ' AreaHasValidGroupID confirms a valid group ID; a lookup error ends the function
                ' with False.
                Case "FF" 'PDA
                    ptgindiziert = valI(fa(r, 8), True) 'MA_RF_Indizierbar
                    If PRO_TRSMODE_INTELLIGENT And ptgindiziert > 0 Then
                        GroupOk = AreaHasValidGroupID(valI(fa(r, 2)), DbError)
                        If DbError Then Exit Function
                        If GroupOk Then
                            IconIdx = ICON_AREA_ITLG
                        Else
                            IconIdx = ICON_AREA
                        End If
                    Else
                        IconIdx = ICON_AREA
                    End If

                Case Else
                    IconIdx = ICON_NEW
            End Select

            key = NodeKey & "_" & fa(r, 3) & "_" & fa(r, 2)
            it = lv1.ListItems.Add(key, fa(r, 1), IconIdx)
            If fa(r, 5) = "0" Then
                it.ForeColor = ColorTranslator.FromOle(QBColor(1))
            End If
            If Not V10_VERSION Then
                If NodeKey = "tvlv-area" Then
                    If PRO_TRSMODE_INTELLIGENT Then
                        ' A zero reference-event value is shown as three spaces; otherwise
                        ' strSpace brings the number to width 3.
                        If ptgindiziert = 0 Then
                            it.SubItems.Add("   ")
                        Else
                            it.SubItems.Add(strSpace(ptgindiziert, 3)) 'Bezugsereignis
                        End If
                    End If
                Else
                    ' The type text is passed through Check_XL only for rows whose chosen icon
                    ' index is 4.
                    If IconIdx = 4 Then
                        fa(r, 6) = Check_XL(fa(r, 3), fa(r, 6), fa(r, 7))
                    End If
                    it.SubItems.Add(fa(r, 6))
                End If
            End If
            it.SubItems.Add(strSpaceS(fa(r, 4), LeserNrLen))
            If ShowMandant Then
                it.SubItems.Add(fa(r, 5))
            End If
        Next r

        fa = Nothing
        If it IsNot Nothing Then it = Nothing

        If lv1.View = View.List Then
            lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        End If

        Get_HandheldsShort_lv1 = True
    End Function

    ''' <summary>
    ''' Rebuilds lv2 either as the area list (type "FF") or as the list of programming device types,
    ''' depending on IsAreaList. Handle_Refresh_lv2 is called with phase 1 before, 2 after each
    ''' added item and 3 at the end, around the refresh of the selection. A count query sizes the
    ''' buffer first, then the data are read; the row whose DeviceNr equals xDeviceNr is selected
    ''' and scrolled into view.
    ''' </summary>
    Public Function Get_HandheldsOrAreas_lv2 _
     (ByVal xDeviceNr As Integer, ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean _
     ) As Boolean
        Get_HandheldsOrAreas_lv2 = False
        Dim tab2, fld2, where, order As String
        Dim fa(,) As String, faDim As Integer, rCnt As Integer, DbCnt As Integer
        Dim Device_eGefunden, GroupOk As Boolean
        Dim r, IconIdx, MaxTrans, PtgIndiziert, DeviceNr As Integer

        Dim stat_, am, key As String
        Dim itSelect As ListViewItem = Nothing
        Dim itSeleted As ListViewItem = Nothing
        Dim DeviceTyp, SerNr, Handhelds As String
        Dim whereHH As String = ""
        Dim DeviceSelected As Boolean, DbError, ReadFlag As Boolean

        am = ""
        Handle_Refresh_lv2(1, lv2, itSelect, IsRefresh)
        els5F.lv2_ClearTitle()

        ' IsAreaList decides the list tag, title, edit label and help context, and later which
        ' columns and cells are built.
        If IsAreaList Then
            lv2.Tag = "Key_Areas"
            els5F.lblTitle.Text = using1S(LG(545), LG(1042))
            Last_Edit = UCase(LG(1042))
            els5F.HelpContextID = 4236
        Else
            lv2.Tag = "Key_Handhelds"
            els5F.lblTitle.Text = using1S(LG(545), LG(1056))
            Last_Edit = UCase(LG(1056))
            els5F.HelpContextID = 4231
        End If
        Last_EditTitle = els5F.lblTitle.Text
        els5F.sb2.Items(0).Text = Last_Edit

        ' The reader-number width is refreshed first because it sets the reader column width and
        ' the padding of every reader cell.
        DEVICE1.LeserNrLen = DEVICE1.Get_LeserLen(DbError)
        If DbError Then Exit Function

        With els5F.lvCol
            .Clear()
            .Width = lv2.Width

            If IsAreaList Then
                'Spalte1 = Bezeichnung
                .ColumnHeaders.Add(LG(1042), CPixelsX(2100))
                .SetColumnTag("desc")
                If PRO_TRSMODE_INTELLIGENT Then
                    'Spalte x = Bezugereignis
                    .ColumnHeaders.Add(LG(1441), CPixelsX(705), HorizontalAlignment.Center)
                    .SetColumnTag("b_id")
                End If
                'Spalte3=Leser
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
                .SetColumnTag("lesr")
                'Spalte4=Max.Anzahl der Transponder
                .ColumnHeaders.Add(LG(67), 56, HorizontalAlignment.Center)
                If ShowMandant Then
                    'Spalte5=Mandant
                    .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                    .SetColumnTag("mndt")
                End If
            Else
                'Spalte1 = Beschreibung
                .ColumnHeaders.Add(LG(255), CPixelsX(2100))
                .SetColumnTag("desc")
                If Not V10_VERSION Then
                    'Spalte2 = Typ
                    .ColumnHeaders.Add(LG(256), CPixelsX(2100))
                    .SetColumnTag("dtyp")
                End If
                'Spalte3 = Device_ID
                .ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center)
                .SetColumnTag("d_id")
                If UserIsDBA Then
                    'Spalte=SN
                    .ColumnHeaders.Add(LG(290), CPixelsX(1215))
                    .SetColumnTag("dsnr")
                End If
                'Spalte = Leser
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
                .SetColumnTag("lesr")

                If ShowMandant Then
                    'Spalte=Mandant
                    .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                    .SetColumnTag("mndt")
                End If
                .ColumnHeaders.Add(LG(292), CPixelsX(1305)) 'Status
                .SetColumnTag("stat")
            End If

            .ColumnHeaders.Add(LG(150), CPixelsX(1545)) 'Letzte Änderung am
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1695)) 'Letzte Änderung von
            .SetColumnTag("gvon")

            .FitColumnWidth1(1, 2100)
        End With

        Call CopyColumnHeaders(els5F.lvCol, lv2)

        'Handhelds...
        '-----------------------------
        tab2 = "quadalin.Devices"
        fld2 = "count(*)"
        If IsAreaList Then
            where = using1S("where DeviceTyp in ('#')", "FF")
        Else
            ' Non-area mode lists types '04' to '09' plus '0E', '24', '31', '33', '35' and '63';
            ' the same where clause is reused for the count and the data read.
            Handhelds = AddByComma("'04','05','06','07','08','09'", AddHk("0E"))
            Handhelds = AddByComma(Handhelds, AddHk("24"))
            Handhelds = AddByComma(Handhelds, AddHk("31"))
            Handhelds = AddByComma(Handhelds, AddHk("33"))
            Handhelds = AddByComma(Handhelds, AddHk("35"))
            Handhelds = AddByComma(Handhelds, AddHk("63"))
            where = using1S("where DeviceTyp in (#)", Handhelds)
        End If
        order = ""
        faDim = 1
        rCnt = 1
        ' A 1x1 buffer receives the count(*) value in fa(1,1).
        ReDim fa(rCnt, faDim)
        CheckMandant = True
        Device_eGefunden = ReadXRowsXFields _
         (tab2, fld2, where, order, faDim, rCnt, fa, 100, DbCnt, ReadFlag, 0, 0)
        If Device_eGefunden = False Then
            fa = Nothing
            Exit Function
        End If
        ' The count becomes the row capacity of the data read; zero returns True without reading
        ' data.
        rCnt = valI(fa(1, 1))
        If rCnt = 0 Then
            fa = Nothing
            Get_HandheldsOrAreas_lv2 = True
            Exit Function
        End If

        tab2 = "quadalin.VDevices"
        fld2 = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Max_Transponder,DX_S4"
        order = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr" 'desc (A..Z), asc (Z..A)
        faDim = 12
        ReDim fa(rCnt, faDim)
        CheckMandant = True
        Device_eGefunden = ReadXRowsXFields _
         (tab2, fld2, where, order, faDim, rCnt, fa, 100, DbCnt, ReadFlag, 0, 0)
        If Device_eGefunden = False Then
            fa = Nothing
            Exit Function
        End If

        For r = 1 To DbCnt
            DeviceNr = valI(fa(r, 1))

            ' Type and serial number are brought to lengths 2 and 8 with str0S, so keys and the
            ' serial text have a fixed shape, for example key "D-04-17" and text "04.0000ABCD".
            If Len(fa(r, 2)) <> 2 Then
                DeviceTyp = str0S(fa(r, 2), 2)
            Else
                DeviceTyp = fa(r, 2)
            End If

            If Len(fa(r, 4)) <> 8 Then
                SerNr = str0S(fa(r, 4), 8)
            Else
                SerNr = fa(r, 4)
            End If

            key = using2S("D-#-#", DeviceTyp, DeviceNr)
            stat_ = using2S("#.#", DeviceTyp, SerNr)

            Select Case DeviceTyp
                Case "04", "05", "06", "07" : IconIdx = ICON_HANDHELD

                Case "08", "09" : IconIdx = ICON_PDA_OEMBUTACM

                Case "0A", "0B" : IconIdx = ICON_MODEM

                Case "0E" : IconIdx = ICON_STG_BUT

                Case "31", "33", "35" : IconIdx = ICON_STG_ACM

                Case "24", "63" : IconIdx = ICON_STG_ACM

                Case "FF" 'PDA
                    ' PtgIndiziert is only assigned in this branch. In the area list every row has
                    ' type "FF", so each shown reference-event value belongs to its own row.
                    PtgIndiziert = valI(fa(r, 12), True) 'MA_RF_Indizierbar
                    If PRO_TRSMODE_INTELLIGENT And PtgIndiziert > 0 Then
                        GroupOk = AreaHasValidGroupID(DeviceNr, DbError)
                        If DbError Then Exit Function
                        If GroupOk Then
                            IconIdx = ICON_AREA_ITLG
                        Else
                            IconIdx = ICON_AREA
                        End If
                    Else
                        IconIdx = ICON_AREA
                    End If

                Case Else
                    IconIdx = ICON_NEW
            End Select

            ' Status "1" shows text LG(249); any other value shows LG(248). The area list has no
            ' status column.
            If IsAreaList = False Then
                Select Case fa(r, 7)
                    Case "1" : am = LG(249)

                    Case Else : am = LG(248)
                End Select
            End If
            itSelect = lv2.ListItems.Add(key, fa(r, 6), IconIdx)
            Handle_Refresh_lv2(2, lv2, itSelect, IsRefresh)
            If fa(r, 10) = "0" Then
                itSelect.ForeColor = ColorTranslator.FromOle(QBColor(1))
            End If
            If IsAreaList Then
                If PRO_TRSMODE_INTELLIGENT Then
                    If PtgIndiziert = 0 Then
                        itSelect.SubItems.Add("   ") '"Bezugsereignis"
                    Else
                        itSelect.SubItems.Add(strSpace(PtgIndiziert, 3)) '"Bezugsereignis"
                    End If
                End If
                itSelect.SubItems.Add(strSpaceS(fa(r, 5), LeserNrLen)) 'LeserNr
                ' For areas the fourth column shows how many devices are currently assigned,
                ' counted by a separate query for each row.
                whereHH = using1I("where HandheldNr=#", DeviceNr)
                MaxTrans = Get_Count("quadalin.Device_Zuordnung", whereHH, , DbError)
                If DbError Then Exit Function
                'Transponder
                itSelect.SubItems.Add(CStr(MaxTrans))
            Else
                If Not V10_VERSION Then
                    ' Only icon index 4 gets its type text recomputed with Check_XL, as in the
                    ' short list.
                    If IconIdx = 4 Then
                        fa(r, 3) = Check_XL(fa(r, 2), fa(r, 3), fa(r, 11))
                    End If
                    itSelect.SubItems.Add(fa(r, 3)) 'Typ
                End If
                itSelect.SubItems.Add(fa(r, 1)) 'Device_ID
                ' Only database administrators see the "type.serial" column, matching the header
                ' added above.
                If UserIsDBA Then
                    itSelect.SubItems.Add(stat_)
                End If
                itSelect.SubItems.Add(strSpaceS(fa(r, 5), LeserNrLen)) 'LeserNr
            End If
            If ShowMandant Then
                itSelect.SubItems.Add(fa(r, 10)) 'MandantNr
            End If
            If IsAreaList = False Then
                itSelect.SubItems.Add(am)
            End If
            itSelect.SubItems.Add(DateTimeDbToSort(fa(r, 8)))
            itSelect.SubItems.Add(fa(r, 9))

            ' Only the first row with DeviceNr equal to xDeviceNr is remembered; xDeviceNr 0
            ' normally matches nothing.
            If DeviceSelected = False Then
                If xDeviceNr = DeviceNr Then
                    itSeleted = itSelect
                    DeviceSelected = True
                End If
            End If
        Next r

        If DeviceSelected Then
            itSeleted.EnsureVisible()
            itSeleted.Selected = True
        End If

        fa = Nothing

        Handle_Refresh_lv2(3, lv2, itSelect, IsRefresh)

        Get_HandheldsOrAreas_lv2 = True
    End Function

    ''' <summary>
    ''' Fills cb with the devices of the quoted types in TypeSelect (DeviceNr &gt; 0). The first
    ''' entry is LG(385) with item data 0, and every other entry carries its DeviceNr. The entry for
    ''' ZuoDeviceNr is selected, or index 0 when it is not listed.
    ''' </summary>
    Public Sub Get_ZuoDevs_cb(ByVal MandantNr As Integer, ByVal DeviceMndt As Integer, ByVal ZuoDeviceNr As Integer, ByVal TypeSelect As String, ByVal cb As ComboBox)
        Dim tab, where, order, fnam As String
        Dim fa(,) As String, faDim As Integer = 5, rCnt, r, rIdx As Integer, DeviceNr As Integer
        Dim cnt1 As Integer, sel As Boolean, flg1, DbError, ReadFlag As Boolean

        If cb.Items.Count > 0 Then cb.Items.Clear()

        tab = "quadalin.Devices"
        where = using1S("where DeviceTyp in (#)", TypeSelect)
        where = where & " and DeviceNr >0"
        cnt1 = Get_Count(tab, where, 1, DbError)
        If DbError Then Exit Sub
        ReDim fa(cnt1, faDim)

        fnam = "DeviceNr,DeviceTyp,LeserNr,Beschreibung,MandantNr"
        order = "order by Beschreibung,LeserNr" 'desc (A..Z), asc (Z..A)
        ' For a device with a mandant, MandantSelectX1 extends the filter; for a device without
        ' one in MANDANTEN_VERSION, only mandant-0 devices are read.
        If DeviceMndt > 0 Then
            MandantSelectX1(MandantNr, tab, where)
        End If
        If DeviceMndt = 0 AndAlso _
         MANDANTEN_VERSION Then
            where = where & " and MandantNr=0"
        End If
        If Not ReadXRowsXFields(tab, fnam, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Sub
        End If
        rIdx = cb.Items.Add(LG(385))
        SetItemData(cb, rIdx, 0)
        For r = 1 To rCnt
            sel = True
            ' In HAENDLER_VERSION a device that has a mandant stays only if the edited device has
            ' a mandant, or if its mandant equals MandantNr.
            If HAENDLER_VERSION Then
                If fa(r, 5) <> "0" Then
                    sel = DeviceMndt > 0
                    If sel = False Then
                        sel = fa(r, 5) = CStr(MandantNr)
                    End If
                End If
            End If
            ' In MANDANTEN_VERSION, types "0A", "0B" and "FF" must match the edited device's
            ' mandant exactly: with DeviceMndt 5, mandant "5" stays while "0" and "7" are dropped;
            ' with DeviceMndt 0 only mandant "0" stays.
            If sel AndAlso MANDANTEN_VERSION Then
                Select Case fa(r, 2)
                    Case "0A", "0B", "FF" 'Modem, Handheld, Feuerwehr
                        If fa(r, 5) = "0" Then
                            sel = DeviceMndt = 0
                        Else
                            sel = (CStr(DeviceMndt) = fa(r, 5))
                        End If
                End Select
            End If
            If sel Then
                ' Without a reader number, "FF" devices show just the description and others the
                ' description with the LG(169) label and DeviceNr.
                If fa(r, 3) = "" Then
                    If fa(r, 2) = "FF" Then
                        rIdx = cb.Items.Add(fa(r, 4))
                    Else
                        rIdx = cb.Items.Add(Format2(fa(r, 4), LG(169) & ": " & fa(r, 1)))
                    End If
                Else
                    rIdx = cb.Items.Add(Format2(fa(r, 4), fa(r, 3)))
                End If
                DeviceNr = valI(fa(r, 1))
                SetItemData(cb, rIdx, DeviceNr)
                If DeviceNr = ZuoDeviceNr Then
                    cb.SelectedIndex = rIdx
                    flg1 = True
                End If
            End If
        Next r
        ' If no entry matched ZuoDeviceNr, the LG(385) entry is selected.
        If flg1 = False Then cb.SelectedIndex = 0
        fa = Nothing
    End Sub

    ''' <summary>
    ''' Reads ZuoDeviceDesc from view VDevice_Zuordnung2 for one device; the result is whatever
    ''' Get_Field returns, with DbError as its error flag.
    ''' </summary>
    Public Function Get_ZuoDevice_Desc _
     (DeviceNr As Integer, ByRef DbError As Boolean) As String
        Get_ZuoDevice_Desc = Get_Field _
         ("quadalin.VDevice_Zuordnung2", "ZuoDeviceDesc", "where DeviceNr=" & DeviceNr, DbError)
    End Function

    ''' <summary>
    ''' Returns the type text and description of the device this DeviceNr is assigned to. Only the
    ''' first row is read (capacity 1). Without an assignment both outputs are empty and the result
    ''' is still True; only a read error gives False.
    ''' </summary>
    Public Function Get_ZuoDevice_TypAndDesc(ByVal DeviceNr As Integer, ByRef xTyp As String, ByRef xDesc As String) As Boolean
        ' Wird benötigt, für Nachsehen, ob ein Hh auf mehreren Areas zugeortent ist. 

        xTyp = ""
        xDesc = ""

        Get_ZuoDevice_TypAndDesc = False
        Dim DBCnt, faDim, rCnt As Integer
        Dim tab1, fnam1, where1, order1 As String, ReadFlag As Boolean
        Dim fa(,) As String

        faDim = 2 '"ZuoDevice_Beschreibung,ZuoDevice_TypDesc"
        rCnt = 1
        ReDim fa(rCnt, faDim)
        fnam1 = "DT_Beschreibung,Beschreibung"
        where1 = "where DeviceNr in (" &
         "select HandheldNr from quadalin.Device_Zuordnung where DeviceNr=" & DeviceNr & ")"
        order1 = ""

        tab1 = "quadalin.VDevices"
        If Not ReadXRowsXFields(tab1, fnam1, where1, order1, faDim, rCnt, fa, 100, DBCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        If DBCnt > 0 Then
            'DT_Beschreibung
            xTyp = fa(1, 1)
            'DeviceDesc
            xDesc = fa(1, 2)
        End If
        fa = Nothing

        Get_ZuoDevice_TypAndDesc = True
    End Function

    ''' <summary>
    ''' Counts the devices assigned to DeviceNr through the view, with the global CheckMandant flag
    ''' set for the count.
    ''' </summary>
    Public Function Get_DeviceZuoCnt _
     (DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim where As String
        where = "where HandheldNr=" & DeviceNr
        CheckMandant = True
        Get_DeviceZuoCnt = _
         Get_Count("quadalin.VDevice_Zuordnung", where, , DbError)
    End Function

    ''' <summary>
    ''' Reads ZuoDeviceTyp from view VDevice_Zuordnung2, with the where clause built by
    ''' WhereDeviceNr.
    ''' </summary>
    Public Function Get_Device_ZuoDevTyp2 _
     (DeviceNr As Integer, ByRef DbError As Boolean) As String

        Get_Device_ZuoDevTyp2 = Get_Field _
         ("quadalin.VDevice_Zuordnung2", "ZuoDeviceTyp", WhereDeviceNr(DeviceNr), DbError)
    End Function

    ''' <summary>
    ''' Looks up the device that DeviceNr is assigned to and classifies it. ZuoDev is first reset
    ''' (DeviceNr 0, MandantNr -1, all flags False); no assignment, HandheldNr "0" or a missing
    ''' target row leave those defaults with DbError False. Only a failed read sets DbError.
    ''' </summary>
    Public Sub Get_Device_Zuordnung _
     (DeviceNr As Integer, ByRef ZuoDev As ZuoDeviceType, ByRef DbError As Boolean)
        Dim sel, from, fnam As String
        Dim fa(,) As String, faDim As Integer = 1, rCnt, DbCnt As Integer
        Dim flg As Boolean

        With ZuoDev
            .DeviceNr = 0
            .DeviceTyp.Value = ""
            .MandantNr = -1
            .IsProgramer = False
            .IsModem = False
            .IsArea = False
        End With
        DbError = False

        faDim = 1
        rCnt = 1
        ReDim fa(rCnt, faDim)
        from = "quadalin.Device_Zuordnung"
        fnam = "HandheldNr"
        sel = "where DeviceNr=" & DeviceNr
        If Not ReadXRowsXFields(from, fnam, sel, "", faDim, rCnt, fa, 100, DbCnt, flg, 0, 0) Then
            fa = Nothing
            DbError = True
            Exit Sub
        End If

        If DbCnt = 0 Then
            fa = Nothing
            Exit Sub
        End If

        If fa(1, 1) = "0" Then
            fa = Nothing
            Exit Sub
        End If
        ZuoDev.DeviceNr = valI(fa(1, 1))

        faDim = 2 '"DeviceTyp,MandantNr"
        rCnt = 1
        ReDim fa(rCnt, faDim)
        from = "quadalin.Devices"
        fnam = "DeviceTyp,MandantNr"
        sel = "where DeviceNr=" & ZuoDev.DeviceNr
        If Not ReadXRowsXFields(from, fnam, sel, "", faDim, rCnt, fa, 100, DbCnt, flg, 0, 0) Then
            fa = Nothing
            DbError = True
            Exit Sub
        End If
        If DbCnt = 0 Then
            fa = Nothing
            Exit Sub
        End If
        ZuoDev.DeviceTyp.Value = fa(1, 1)
        ZuoDev.MandantNr = valI(fa(1, 2))
        ' Exactly one flag is set: "0A"/"0B" mark a modem, "FF" an area, and every other type
        ' counts as a programmer.
        Select Case ZuoDev.DeviceTyp.Value
            Case "0A", "0B"
                ZuoDev.IsModem = True

            Case "FF"
                ZuoDev.IsArea = True

            Case Else
                ZuoDev.IsProgramer = True
        End Select
        fa = Nothing
    End Sub

    ''' <summary>
    ''' Fills the shared xdevice(1..n) array and TaggedDevices. With GetAreas it reads the areas
    ''' (type "FF") that have assigned devices of the types hdev can handle; otherwise it reads the
    ''' devices assigned to hdev. A non-zero DeviceNr restricts the read to that one device. Every
    ''' filled entry inherits hdev's IP address and port and is marked "ok" for Delete_HandheldCmd.
    ''' </summary>
    Public Function Get_ZuodevDevicesOrAreas _
     (ByVal GetAreas As Boolean, ByRef hdev As DeviceType, _
      ByVal DeviceNr As Integer, ByRef TaggedDevices As Integer, _
      ByRef DbError As Boolean _
     ) As Boolean
        TaggedDevices = 0
        Dim tab1, fnam2, order2 As String
        Dim fa(,) As String, faDim As Integer
        Dim cnt1, DbCnt As Integer, where, Handhelds, IP_Adresse, IP_Port As String
        Dim r, HandheldNr As Integer
        Dim ReadFlag As Boolean

        HandheldNr = hdev.DeviceNr
        IP_Adresse = hdev.IP_Adresse
        IP_Port = hdev.IP_Port

        fnam2 = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,SP_EreigLogs,SP_Ereignis,ZE_Buchung,MandantNr,LineNr,Max_Transponder,DX_S2,FTagKalenderNr"

        If GetAreas Then
            '-----------------------------
            ' Get Areas
            '-----------------------------

            tab1 = "quadalin.Devices dx"
            where = using1S("where DeviceTyp in ('#')", "FF")

            ' The allowed child types depend on hdev's type, and for "08"/"09" on ProgFlag.
            Select Case hdev.DeviceTyp.Value
                Case "04", "05"
                    Handhelds = "'11','12','13'" 'PTG11,12,13

                Case "06", "07"
                    Handhelds = "'14'" 'PTG14

                Case "08", "09"
                    ' Thresholds are checked from highest to lowest, so ProgFlag 45 takes the ">=
                    ' 41" list, exactly 21 the "'11','12','13','15','16','32'" list, and 10 only
                    ' "'15','16'".
                    If hdev.ProgFlag >= 54 Then
                        Handhelds = "'15','21','22','32','34','36','26','40','41','42','47','48','49','4B','4D','4F', '28', '29'" 'inkl. areas HAS IDs
                    ElseIf hdev.ProgFlag >= 53 Then
                        Handhelds = "'15','21','22','32','34','36','40','41','42','47','49','4B','4D','4F'" 'inkl. areas HAS IDs
                    ElseIf hdev.ProgFlag >= 41 Then
                        Handhelds = "'15','21','22','32','34','36','40','41','49','4B','4D','4F'" 'inkl. areas HAS IDs
                    ElseIf hdev.ProgFlag >= 40 Then
                        Handhelds = "'15','32','34','36','40','41','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 32 Then
                        Handhelds = "'11','12','13','15','16','32','34','36','40','41','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 30 Then
                        Handhelds = "'11','12','13','15','16','32','34','40','41','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 22 Then
                        Handhelds = "'11','12','13','15','16','32','34'"
                    ElseIf hdev.ProgFlag = 21 Then
                        Handhelds = "'11','12','13','15','16','32'"
                    Else
                        Handhelds = "'15','16'"
                    End If

                Case Else
                    ' Other hdev types use "''", which matches only an empty type code.
                    Handhelds = "''"
            End Select
            where = where & using1S(" and dx.DeviceNr in (#)", _
             using2S("select HandheldNr from # where DeviceTyp in (#)", _
             "quadalin.VDevice_Zuordnung", Handhelds))
        Else
            '-----------------------------
            ' Get Handhelds
            '-----------------------------
            tab1 = "quadalin.VDevice_Zuordnung"
            where = using1I("where HandheldNr=#", HandheldNr)
        End If

        ' Without a DeviceNr the count of matching rows sizes the buffer; with one DeviceNr a
        ' single row is expected, so the buffer holds one row.
        If DeviceNr = 0 Then
            '-----------------------------
            ' Alle Geräte zugeordnet
            '-----------------------------
            order2 = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr"

            cnt1 = Get_Count(tab1, where, 1, DbError)
            If DbError Then Exit Function
        Else
            'NUR EIN GERÄT aus der Gruppe
            order2 = ""
            where = where & " and DeviceNr=" & DeviceNr
            cnt1 = 1
        End If

        faDim = 13
        ReDim fa(cnt1, faDim)
        CheckMandant = True
        ' For areas with a selected mandant the filter is added explicitly and CheckMandant is
        ' cleared, so only one mandant filter applies.
        If GetAreas AndAlso mandant.MandantSelected Then
            where = where & " and MandantNr=" & mandant.MandantNr
            CheckMandant = False
        End If
        If Not ReadXRowsXFields _
         (tab1, fnam2, where, order2, faDim, cnt1, fa, 100, DbCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        If DbCnt > 0 Then
            ' ReDim replaces every previous xdevice entry; index 0 stays unused.
            ReDim xdevice(DbCnt)
            For r = 1 To DbCnt
                xdevice(r).Initialize()
                xdevice(r).FTagKalenderNr = valI(fa(r, 13))
                ' Column 12 holds DX_S2, stored here as ProgFlag; column 13 is FTagKalenderNr.
                xdevice(r).ProgFlag = valI(fa(r, 12))
                xdevice(r).LineNr = valI(fa(r, 10))
                xdevice(r).DeviceNr = valI(fa(r, 1))
                xdevice(r).DeviceTyp.Value = str0S(fa(r, 2), 2)
                xdevice(r).DeviceSNr.Value = str0S(fa(r, 3), 8)
                xdevice(r).LeserNr = fa(r, 4)
                xdevice(r).IP_Adresse = IP_Adresse
                xdevice(r).IP_Port = IP_Port
                xdevice(r).DeviceDesc = fa(r, 5)
                ' The event strings are unpacked into arrays of 15 and 255 entries.
                String1ToArray(fa(r, 6), xdevice(r).SP_EreigLogs, 15)
                String1ToArray(fa(r, 7), xdevice(r).SP_Ereignis, 255)
                xdevice(r).ZE_Buchung = valI(fa(r, 8))
                xdevice(r).MaxEventDateDb = 0
                xdevice(r).DeviceMndt = valI(fa(r, 9))

                ' For these device types the SPS configuration number is also looked up; a failure
                ' ends the function with False and a partly filled xdevice array.
                Select Case xdevice(r).DeviceTyp.Value
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        xdevice(r).SPS_ConfigNr = SPS1.Get_SPS_ConfigNr _
                        (xdevice(r).DeviceTyp.Value, xdevice(r).DeviceNr, DbError)
                        If DbError Then
                            fa = Nothing
                            Exit Function
                        End If
                End Select

                ' Devices under types "04" to "09" take hdev's Max_Transponder and Check_LineNr
                ' mode 0. All others keep their own value and use the default mode, or mode -1
                ' when hdev's type is in none of the listed groups.
                Select Case hdev.DeviceTyp.Value
                    Case "04", "05", "06", "07", "08", "09"
                        xdevice(r).Max_Transponder = hdev.Max_Transponder
                        Check_LineNr(xdevice(r), 0)
                    Case Else
                        xdevice(r).Max_Transponder = valI(fa(r, 11))

                        Select Case hdev.DeviceTyp.Value
                            Case "0A", "0B", "0E", "31", "33", "35"
                                Check_LineNr(xdevice(r))
                            Case "3D", "FF", "24", "63"
                                Check_LineNr(xdevice(r))
                            Case Else
                                Check_LineNr(xdevice(r), -1)
                        End Select
                End Select
                ' "ok" is the marker Delete_HandheldCmd requires before it adds an entry's
                ' DeviceNr to its delete list.
                xdevice(r).DeviceTypDesc = "ok"
            Next r
        End If

        fa = Nothing
        TaggedDevices = DbCnt
        Get_ZuodevDevicesOrAreas = True
    End Function

    ''' <summary>
    ''' Asks the device for its event devices with cmd, block index e = 0, 1, 2... until an empty
    ''' reply. Each reply is a sequence of 5-byte records: byte 1 gives the type code as two-digit
    ''' hex text, bytes 2-5 the serial number as eight hex digits. For example bytes 15 00 01 02 03
    ''' (hex) give type "15", serial "00010203". Known devices, and unknown ones the user agrees to
    ''' create, are returned as a comma list of DeviceNr.
    ''' </summary>
    Public Function Read_Handheld_EventDevices _
     (ByRef hdev As DeviceType, ByVal cmd As String, ByRef XxError As Boolean) As String

        Dim Antwort, ausgabe, xDeviceDeclNr, xDeviceTypHk, xDeviceSerienNr, xSerienNrHk As String
        Dim xDesc, xTypDesc As String
        Dim cnt1, e, i, i2 As Integer
        Dim NeuerDevice, xMndt, xStatus As Integer
        Dim Antwort2 As MsgBoxResult
        Dim AllYes, AllNo, TypOk As Boolean

        Read_Handheld_EventDevices = ""
        Antwort = ""
        ausgabe = ""
        xDesc = ""
        xTypDesc = ""
        XxError = False
        e = -1
        Do
            e = e + 1
            If Send_DomCom _
             (hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, cmd, _
              e, 0, True, Antwort) = False Then
                XxError = True
                Read_Handheld_EventDevices = ""
                Exit Function
            End If
            cnt1 = Len(Antwort)
            If cnt1 = 0 Then Exit Do

            ' A length that is not a multiple of 5 cannot be split into records, so the whole read
            ' is abandoned with XxError and an empty result.
            If (cnt1 Mod 5) <> 0 Then
                MsgBoxDbg("GET_DEVICES: MOD5-ERROR", MsgBoxStyle.Exclamation, "")
                XxError = True
                Read_Handheld_EventDevices = ""
                Exit Function
            End If

            For i = 1 To cnt1 Step 5
                xDeviceDeclNr = hex0(Asc(Mid(Antwort, i, 1)), 2)
                xDeviceTypHk = "'" & xDeviceDeclNr & "'"
                xDeviceSerienNr = ""
                For i2 = 1 To 4
                    xDeviceSerienNr = xDeviceSerienNr & hex0(Asc(Mid(Antwort, i + i2, 1)), 2)
                Next i2
                xSerienNrHk = AddHk(xDeviceSerienNr)

                ' For "O8" the listed type codes are accepted; any other cmd accepts only type
                ' "14". Rejected records only show a debug message.
                If cmd = "O8" Then
                    Select Case xDeviceDeclNr
                        Case "11", "12", "13", "15", "16" : TypOk = True

                        Case "21", "22" : TypOk = True

                        Case "26" : TypOk = True

                        Case "32", "34", "36" : TypOk = True

                        Case "40", "41", "47", "49", "4B", "4D", "4F" : TypOk = True

                        Case "48", "28", "29" : TypOk = True

                        Case Else
                            TypOk = False
                    End Select
                Else
                    TypOk = xDeviceDeclNr = "14"
                End If

                If TypOk Then
                    ' Get_DeviceInfo failing means the type/serial pair is not known; the user is
                    ' then asked whether to create it, unless a "to all" answer was already given.
                    If Not Get_DeviceInfo("", xDeviceTypHk, xSerienNrHk, NeuerDevice, xDesc, xTypDesc, xMndt, xStatus) Then
                        If Not (AllYes Or AllNo) Then
                            ' A failed type lookup leaves the loop, so the function returns the
                            ' list gathered so far with XxError True.
                            xTypDesc = Get_DeviceTypDesc(xDeviceDeclNr, XxError)
                            If XxError Then Exit Do
                            Antwort2 = MsgBox4(using2S(LG(166), hdev.DeviceDesc, xTypDesc & " " & xDeviceDeclNr & "." & xDeviceSerienNr) & " " & _
                             LG(1034) & vbNewLine & vbNewLine & LG(1035))
                            ' A result of 8 sets AllYes and Cancel sets AllNo; either one stops
                            ' further questions for the rest of the read.
                            AllYes = Antwort2 = 8
                            If Not AllYes Then
                                AllNo = Antwort2 = MsgBoxResult.Cancel
                            End If
                        End If
                        ' A dummy device is inserted when all were accepted or this one was
                        ' answered Yes; a failed insert ends the read with an empty result.
                        If (AllYes Or Antwort2 = MsgBoxResult.Yes) AndAlso _
                         Not Insert_Device_Dummy(xDeviceTypHk, xSerienNrHk, "", 0, bediener, mandant.MandantNr, 0, NeuerDevice, True) Then
                            XxError = True
                            Read_Handheld_EventDevices = ""
                            Exit Function
                        End If
                    End If
                    If NeuerDevice > 0 Then
                        ausgabe = AddByComma(ausgabe, CStr(NeuerDevice))
                    End If
                Else
                    MsgBoxDbg(using1S(LG(170), Format2(xDeviceTypHk, xSerienNrHk)), MsgBoxStyle.Exclamation, "")
                End If
            Next i
        Loop While cmd <> "O8" OrElse (hdev.DeviceTyp.Value = "08" Or hdev.DeviceTyp.Value = "09")

        Read_Handheld_EventDevices = ausgabe
    End Function

    ''' <summary>
    ''' Returns the transponder limit for DeviceNr. In DEFAULT_ELS_VERSION, when the device is
    ''' assigned to a programmer, the smaller of the two Max_Transponder values counts: 1000 on the
    ''' device and 500 on the programmer give 500. HandheldNr returns that programmer's number,
    ''' otherwise 0.
    ''' </summary>
    Public Function Get_MaxTransponder_Device _
     (ByVal DeviceNr As Integer, ByRef HandheldNr As Integer, ByRef DbError As Boolean) As Integer
        Dim ZuoDev As ZuoDeviceType
        Dim tab, fnam, where, order As String
        Dim fa(,) As String, faDim, rCnt, DbCnt As Integer
        Dim ReadFlag As Boolean

        ZuoDev.Initialize()
        HandheldNr = 0
        DbError = False
        Get_MaxTransponder_Device = 0

        If DEFAULT_ELS_VERSION Then
            Get_Device_Zuordnung(DeviceNr, ZuoDev, DbError)
            If DbError Then Exit Function
        End If

        faDim = 1
        rCnt = 2
        ReDim fa(rCnt, faDim)
        tab = "quadalin.Devices"
        fnam = "Max_Transponder"
        order = ""
        ' Modems and areas are not counted, so only the device's own value is read for them.
        If ZuoDev.DeviceNr > 0 And ZuoDev.IsProgramer Then
            HandheldNr = ZuoDev.DeviceNr
            where = using2I("where DeviceNr in (#,#)", HandheldNr, DeviceNr)
        Else
            where = "where DeviceNr=" & DeviceNr
        End If
        If Not ReadXRowsXFields(tab, fnam, where, order, faDim, rCnt, fa, 100, DbCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            DbError = True
            Exit Function
        End If
        If DbCnt = 0 Then
            fa = Nothing
            Exit Function
        End If
        ' With two rows the minimum is taken; row order does not matter. No row returns 0 without
        ' an error.
        If DbCnt = 1 Then
            Get_MaxTransponder_Device = valI(fa(1, 1))
        Else
            Get_MaxTransponder_Device = MinI(valI(fa(1, 1)), valI(fa(2, 1)))
        End If
        fa = Nothing
    End Function

    ''' <summary>
    ''' Returns the default transponder limit of a device type. Several types depend on the
    ''' transponder mode: indexed 32000, intelligent 300, otherwise 3000. Codes not listed return 0.
    ''' </summary>
    Public Function Get_MaxTransponder_Typ(ByVal DeviceTyp As String) As Integer
        Dim MaxTrans As Integer

        Select Case DeviceTyp
            Case "04", "05" : MaxTrans = 500

            Case "06", "07" : MaxTrans = 10

            Case "08", "09" : MaxTrans = 3000

            Case "0E", "31", "33", "35", "3D" : MaxTrans = 0

            Case "24", "63" : MaxTrans = 0

            Case "11" : MaxTrans = 500

            Case "12" : MaxTrans = 1000

            Case "13" : MaxTrans = 500

            Case "14" : MaxTrans = 10

            Case "15" : MaxTrans = 1000

            Case "16" : MaxTrans = 32000

            ' This is capped at 32000 even when dalvobex reports more.
            Case "18" : MaxTrans = MinI(32000, DOMCOM1.dalvobex.Max_Ptg_CardNr)

            Case "21", "22"
                If PRO_TRSMODE_INDIZIERT Then
                    MaxTrans = 32000
                ElseIf PRO_TRSMODE_INTELLIGENT Then
                    MaxTrans = 300
                Else
                    MaxTrans = 3000
                End If

            Case "32", "34" : MaxTrans = 1000

            Case "36"
                If PRO_TRSMODE_INDIZIERT Then
                    MaxTrans = 32000
                ElseIf PRO_TRSMODE_INTELLIGENT Then
                    MaxTrans = 300
                Else
                    MaxTrans = 3000
                End If

            Case "3C" : MaxTrans = 32000

            Case "3E" : MaxTrans = 3000

            Case "3F" : MaxTrans = 3000

            Case "40" : MaxTrans = 1000

            Case "42" : MaxTrans = 3000

            Case "41", "47", "49", "4B", "4D", "4F"
                If PRO_TRSMODE_INDIZIERT Then
                    MaxTrans = 32000
                ElseIf PRO_TRSMODE_INTELLIGENT Then
                    MaxTrans = 300
                Else
                    MaxTrans = 3000
                End If

            Case "26", "48", "28", "29"
                If PRO_TRSMODE_INTELLIGENT Then
                    MaxTrans = 300
                Else
                    MaxTrans = 3000
                End If

            Case "2D" : MaxTrans = 0

            Case "2E", "2F" : MaxTrans = 3000

            Case "50", "53", "58", "5C", "62", "71" : MaxTrans = 5000
        End Select

        Get_MaxTransponder_Typ = MaxTrans
    End Function

    ''' <summary>
    ''' Checks whether person StammNr may get one more right on DeviceNr. It compares the device's
    ''' rights count with its limit, and, for a device assigned to a programmer, the number of
    ''' distinct persons across that programmer's devices with the programmer's limit. On a refusal
    ''' a message is shown unless IgnoreErrMsg is already True, and IgnoreErrMsg is then set so
    ''' later calls in a batch stay silent.
    ''' </summary>
    Public Function Check_MaxTransponder _
     (ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef IgnoreErrMsg As Boolean) As Boolean
        Dim where, tab, fnam, subsel, HhName, DevName, msg, DeviceTyp As String
        Dim RechteCnt, HhStammCnt, StammCnt, MaxTrans, HhMaxTrans As Integer
        Dim HandheldNr, StammIndexNr As Integer
        Dim IsV10, DbError As Boolean

        Check_MaxTransponder = False
        ' With transponder checking switched off every request passes.
        If Not CheckTransponder Then
            Check_MaxTransponder = True
            Exit Function
        End If

        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            DeviceTyp = Get_DeviceTyp(CStr(DeviceNr), DbError)
            If DbError Then Exit Function
            Select Case DeviceTyp
                Case "21", "22", "26", "36", "3F", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                    ' In indexed mode a person with index 0 or higher passes at once, and in
                    ' intelligent mode a person with index -1 passes; every other case goes on to
                    ' the counting below.
                    StammIndexNr = Get_StammIndexNr(StammNr, DbError)
                    If DbError Then Exit Function
                    If PRO_TRSMODE_INDIZIERT Then
                        If StammIndexNr >= 0 Then
                            Check_MaxTransponder = True
                            Exit Function
                        End If
                    ElseIf PRO_TRSMODE_INTELLIGENT AndAlso StammIndexNr = -1 Then
                        Check_MaxTransponder = True
                        Exit Function
                    End If
            End Select
        Else
            DeviceTyp = ""
        End If

        MaxTrans = Get_MaxTransponder_Device(DeviceNr, HandheldNr, DbError)
        If DbError Then Exit Function

        tab = "quadalin.Device_Rechte"
        fnam = "count(*)"
        where = WhereDeviceNr(DeviceNr)
        RechteCnt = Get_Result(tab, fnam, where, DbError)
        If DbError Then Exit Function

        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            Select Case DeviceTyp
                Case "21", "22", "26", "36", "3F", "41", "47", "48", "49", "4B", "4D", "4F", "28", "29"
                    ' For these types only rights whose person has ST_S2 null are counted, and the
                    ' limit becomes 3000 for "3F" and 300 otherwise, replacing the value from
                    ' Get_MaxTransponder_Device.
                    where = where & " and (ST_S2 is null)"
                    RechteCnt = Get_Result("quadalin.VDevice_Rechte", fnam, where, DbError)
                    If DbError Then Exit Function
                    If DeviceTyp = "3F" Then
                        MaxTrans = 3000
                    Else
                        MaxTrans = 300
                    End If
            End Select
        End If

        ' Type "14" devices skip the programmer-level check when XXX_V10_DEVICES is on.
        If XXX_V10_DEVICES Then
            DeviceTyp = Get_DeviceTyp(CStr(DeviceNr), DbError)
            If DbError Then Exit Function
            IsV10 = DeviceTyp = "14"
        Else
            IsV10 = False
        End If

        If Not IsV10 And HandheldNr > 0 Then
            where = "where DeviceNr=" & HandheldNr
            fnam = "Max_Transponder"
            HhMaxTrans = Get_Result("quadalin.Devices", fnam, where, DbError)
            If DbError Then Exit Function

            fnam = "count(distinct StammNr)"
            subsel = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
            where = "where DeviceNr in (" & subsel & ")"
            HhStammCnt = Get_Result(tab, fnam, where, DbError)
            If DbError Then Exit Function

            ' The programmer limit blocks only persons not already present: with limit 500 and 500
            ' distinct persons, a person holding any right there still passes, while a new one is
            ' refused.
            If HhStammCnt >= HhMaxTrans Then
                fnam = "count(StammNr)"
                where = where & " and StammNr=" & StammNr
                StammCnt = Get_Result(tab, fnam, where, DbError)
                If DbError Then Exit Function
                If StammCnt = 0 Then
                    If Not IgnoreErrMsg Then
                        DevName = Get_LeserName50(DeviceNr)
                        msg = Get_KartenName50(StammNr) & vbNewLine & vbNewLine
                        HhName = Get_LeserName50(HandheldNr)
                        msg = msg & using2S(LG(391), DevName, HhName) & " "
                        msg = msg & using1I(LG(392), HhMaxTrans) & " "
                        msg = msg & using1I(LG(393), HhStammCnt) & " "
                        msg = msg & LG(388)
                        ' A count above the limit adds the LG(389)/LG(390) paragraph, shown only
                        ' when the stored data already exceed the limit.
                        If HhStammCnt > HhMaxTrans Then
                            msg = msg & vbNewLine & vbNewLine & LG(389) & " "
                            msg = msg & LG(390)
                        End If
                        MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                    End If
                    IgnoreErrMsg = True
                    Exit Function
                End If
            End If
        End If

        ' The device check uses >= because the new right would be one more: limit 300 with 300
        ' existing rights refuses; 299 passes.
        If RechteCnt >= MaxTrans Then
            If Not IgnoreErrMsg Then
                DevName = Get_LeserName50(DeviceNr)
                If StammNr > 0 Then
                    msg = Get_KartenName50(StammNr) & vbNewLine & vbNewLine
                Else
                    msg = ""
                End If
                msg = msg & using2S(LG(386), DevName, CStr(MaxTrans)) & vbNewLine
                msg = msg & using1I(LG(387), RechteCnt) & " "
                msg = msg & LG(388)
                ' An index of -2 adds a mode-specific note to the message.
                If StammIndexNr = -2 Then
                    If PRO_TRSMODE_INDIZIERT Then
                        msg = msg & vbNewLine & vbNewLine & "(" & LG(1424) & ")"
                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                        msg = msg & vbNewLine & vbNewLine & "(" & LG(1423) & ")"
                    End If
                End If
                If RechteCnt > MaxTrans Then
                    msg = msg & vbNewLine & vbNewLine & LG(389) & " "
                    msg = msg & LG(390)
                End If
                MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
            End If
            IgnoreErrMsg = True
        Else
            Check_MaxTransponder = True
        End If
    End Function

    ''' <summary>
    ''' Sends the online command "DI" with cmdpara to each device that holds a right for StammNr and
    ''' is assigned to a programming device. Returns False on an error or when no such device
    ''' exists; the results of Send_OnlineCmd are not checked.
    ''' </summary>
    Public Function Create_Hh_DeviceInfo _
     (ByVal StammNr As Integer, ByVal cmdpara As String, ByVal DoCommit As Boolean) As Boolean
        Dim tab, fnam, where, order, subsel As String
        Dim fa(,) As String, faDim, cnt1, rCnt, r, DeviceNr As Integer
        Dim ReadFlag, DbError As Boolean

        Create_Hh_DeviceInfo = False
        tab = "quadalin.VDevice_Zuordnung"
        fnam = "DeviceNr"
        subsel = "select DeviceNr from quadalin.Device_Rechte where StammNr=" & StammNr
        where = "where DeviceNr in (" & subsel & ") and HandheldNr >0"
        order = ""
        cnt1 = Get_Count(tab, where, 1, DbError)
        If DbError Then Exit Function

        faDim = 1
        ReDim fa(cnt1, faDim)
        CheckMandant = True
        If Not ReadXRowsXFields(tab, fnam, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If
        If rCnt = 0 Then
            fa = Nothing
            Exit Function
        End If
        For r = 1 To rCnt
            DeviceNr = valI(fa(r, 1))
            Send_OnlineCmd("DI", DeviceNr, 0, cmdpara, DoCommit, 0, False)
        Next r
        fa = Nothing

        Create_Hh_DeviceInfo = True
    End Function

    ''' <summary>
    ''' Counts the queued commands for one programming device; Get_ResultError reports a failed
    ''' query.
    ''' </summary>
    Public Function Get_HandheldCmdCount(ByVal HandheldNr As Integer, ByRef Get_ResultError As Boolean) As Integer
        Dim tab, fnam, where As String
        tab = "quadalin.HandheldCmd"
        fnam = "count(*)"
        where = "where HandheldNr=" & HandheldNr
        Get_HandheldCmdCount = Get_Result(tab, fnam, where, Get_ResultError)
    End Function

    ''' <summary>
    ''' Deletes queued commands of type kommando for HandheldNr. Returns True when rows were deleted
    ''' or the deleted flag changed, and DbError only for a failed statement. Nothing happens unless
    ''' IsHandheld is True and xblock is non-zero. No step commits, so the caller must commit or
    ''' roll back.
    ''' </summary>
    Public Function Delete_HandheldCmd _
     (ByVal IsHandheld As Boolean, ByVal HandheldNr As Integer, ByVal kommando As String, _
      ByVal TaggedDevices As Integer, ByVal xblock As Integer, ByRef DbError As Boolean) As Boolean
        Dim sel, tab, whereHh, sqls, where As String
        Dim DeviceList As String = ""
        Dim r As Integer
        Dim NoRows, FlagChanged As Boolean

        Delete_HandheldCmd = False
        DbError = False
        If Not IsHandheld Or xblock = 0 Then Exit Function

        sel = "where Kommando=" & AddHk(kommando)
        whereHh = " and HandheldNr=" & HandheldNr
        Select Case kommando
            ' With a selected mandant and a non-empty SelectedHhXxx, "DN" deletes only the listed
            ' DeviceNr and "SN" only the listed StammNr.
            Case "DN", "SN"
                where = sel & whereHh
                If mandant.MandantSelected AndAlso SelectedHhXxx <> "" Then
                    If kommando = "DN" Then
                        where = where & " and DeviceNr in (" & SelectedHhXxx & ")"
                    Else
                        where = where & " and StammNr in (" & SelectedHhXxx & ")"
                    End If
                End If

            Case "FE", "ZE"
                where = sel & whereHh

            Case "ZU"
                ' TaggedDevices -1 means the whole programming device: its deleted flag is cleared
                ' and DI, DS and ZU commands (plus DD when NEW_STANDARD_PROG) are deleted.
                If TaggedDevices = -1 Then
                    If SetHhDeletedFlag(HandheldNr, False, False) Then
                        FlagChanged = True
                    End If
                    If NEW_STANDARD_PROG Then
                        sel = "where Kommando in ('DD','DI','DS','ZU')"
                    Else
                        sel = "where Kommando in ('DI','DS','ZU')"
                    End If
                    where = sel & whereHh
                Else
                    ' Otherwise only commands for the "ok" entries in xdevice are deleted: with
                    ' NEW_STANDARD_PROG the deleted flag is set and sel stays at ZU, else DI and
                    ' ZU are deleted.
                    If NEW_STANDARD_PROG Then
                        If SetHhDeletedFlag(HandheldNr, True, False) Then
                            FlagChanged = True
                        End If
                    Else
                        sel = "where Kommando in ('DI','ZU')"
                    End If
                    ' Relies on xdevice(1..TaggedDevices) from the latest Get_ZuodevDevicesOrAreas
                    ' call; for example entries 3 and 7 marked "ok" give "DeviceNr in (3,7)".
                    For r = 1 To TaggedDevices
                        If xdevice(r).DeviceTypDesc = "ok" Then
                            If DeviceList = "" Then
                                DeviceList = CStr(xdevice(r).DeviceNr)
                            Else
                                DeviceList = DeviceList & "," & xdevice(r).DeviceNr
                            End If
                        End If
                    Next r
                    where = sel & whereHh & " and DeviceNr in (" & DeviceList & ")"
                End If

            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Delete_HandhelCmd", MsgBoxStyle.Exclamation, "ELS5 <Internal error>")
                where = sel & whereHh
        End Select

        tab = "quadalin.HandheldCmd"
        sqls = using2S("DELETE FROM # #", tab, where)
        If Not SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", sqls, 100100, NoRows, "", -1, False) Then
            DbError = True
        Else
            ' True when at least one row was deleted or SetHhDeletedFlag succeeded.
            Delete_HandheldCmd = Not NoRows Or FlagChanged
        End If
    End Function

    ''' <summary>
    ''' Removes HandheldStamm rows of a programming device: one person when StammNr &gt; 0, all of
    ''' them when StammNr is 0 or less. True means rows were deleted; DbError means the statement
    ''' failed.
    ''' </summary>
    Public Function Delete_HandheldStamm _
     (ByVal HandheldNr As Integer, ByVal StammNr As Integer, ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Boolean
        Dim tab, where, sqls As String
        Dim NoRows As Boolean

        DbError = False
        Delete_HandheldStamm = False
        tab = "quadalin.HandheldStamm"
        where = "where HandheldNr=" & HandheldNr
        If StammNr > 0 Then
            where = where & " and StammNr=" & StammNr
        End If
        sqls = using2S("DELETE FROM # #", tab, where)
        If Not SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", sqls, 100100, NoRows, "", -1, DoCommit) Then
            DbError = True
        Else
            Delete_HandheldStamm = Not NoRows
        End If
    End Function

    ''' <summary>
    ''' Rebuilds HandheldStamm for a programming device by inserting one row per distinct person
    ''' holding a right on any device assigned to it. Types "0A"/"0B" return False without doing
    ''' anything. True only when at least one insert affected a row and any requested commit
    ''' succeeded.
    ''' </summary>
    Public Function Insert_HandheldStamm_All _
     (ByVal HandheldNr As Integer, ByVal DeviceTyp As String, ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Boolean
        Dim tab, fnam, where, order, subsel, sqls, sqlStart As String
        Dim fa(,) As String, faDim, cnt1, rCnt, r As Integer
        Dim ReadFlag, NoRows, Inserted As Boolean

        Insert_HandheldStamm_All = False
        DbError = False
        Select Case DeviceTyp
            Case "0A", "0B"

            Case Else
                tab = "quadalin.Device_Rechte"
                fnam = "distinct StammNr"
                subsel = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
                where = "where DeviceNr in (" & subsel & ")"
                order = ""
                ' The buffer is sized from the count on Stamms, so it can hold every distinct
                ' person read below.
                cnt1 = Get_Count("quadalin.Stamms", "", MAX_PERSON, DbError)
                If DbError Then Exit Function

                faDim = 1
                ReDim fa(cnt1, faDim)
                If Not ReadXRowsXFields(tab, fnam, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
                    fa = Nothing
                    Exit Function
                End If
                ' No person with rights means nothing to insert and a False result without
                ' DbError.
                If rCnt = 0 Then
                    fa = Nothing
                    Exit Function
                End If

                tab = "quadalin.HandheldStamm"
                sqlStart = using2S("insert into # values(#, ", tab, CStr(HandheldNr))
                For r = 1 To rCnt
                    sqls = sqlStart & fa(r, 1) & ")"
                    ' Inserts run without committing; the first failed insert sets DbError and
                    ' stops, leaving earlier inserts uncommitted for the caller.
                    If SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", "", sqls, 0, NoRows, "", -1, False) Then
                        If Not Inserted Then
                            Inserted = Not NoRows
                        End If
                    Else
                        fa = Nothing
                        DbError = True
                        Exit Function
                    End If
                Next r
                ' With DoCommit a failed Commit is rolled back and the result stays False; without
                ' DoCommit the caller owns the transaction.
                If DoCommit AndAlso Not Commit() Then
                    Rollback()
                Else
                    Insert_HandheldStamm_All = Inserted
                End If
        End Select
    End Function

    ''' <summary>
    ''' Queues a command for a programming device in HandheldCmd and keeps HandheldStamm in step.
    ''' Only type "04"/"05" devices with USE_AREA_ZUO off get rows; all other types return True
    ''' without writing. "GU" becomes "ZU", and "SN"/"ZU" first add or remove the person's
    ''' HandheldStamm row. The "+" forms skip that step and only write the command row.
    ''' </summary>
    Public Function Write_HandheldCmd _
     (ByVal kommando As String, ByVal HandheldNr As Integer, ByVal DeviceNr As Integer, _
      ByVal StammNr As Integer, ByVal parameter As String, ByVal DoCommit As Boolean) As Boolean
        Dim DevTyp, subsel, tab, fnam, where, vals, sqls, whereStamm, order As String
        Dim fa(,) As String, faDim, RechteCnt, ZuoDeviceNr, DbCnt, r As Integer
        Dim InStamm, HasRechte, NoRows, DbError, ReadFlag As Boolean

        Write_HandheldCmd = False
        DevTyp = Get_DeviceTyp(CStr(HandheldNr), DbError)
        If DbError Then Exit Function

        Select Case DevTyp
            Case "04", "05"
                If USE_AREA_ZUO Then
                    Write_HandheldCmd = True
                    Exit Function
                End If
            Case Else
                Write_HandheldCmd = True
                Exit Function
        End Select

        Select Case kommando
            Case "GU"
                ' "G+" maps to ZU parameter "0", any other value to "1".
                If parameter = "G+" Then
                    vals = "0"
                Else
                    vals = "1"
                End If
                If Write_HandheldCmd("ZU", HandheldNr, DeviceNr, StammNr, vals, DoCommit) Then
                    Write_HandheldCmd = True
                End If
                Exit Function

            Case "SN", "ZU"
                tab = "quadalin.Device_Rechte"
                fnam = "count(StammNr)"
                subsel = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
                where = "where DeviceNr in (" & subsel & ")"
                whereStamm = where & " and StammNr=" & StammNr
                ' HasRechte is True when the person holds a right on any device assigned to this
                ' programming device; InStamm is True when the HandheldStamm row already exists.
                RechteCnt = Get_Result(tab, fnam, whereStamm, DbError)
                If DbError Then Exit Function
                HasRechte = RechteCnt > 0

                tab = "quadalin.HandheldStamm"
                fnam = "StammNr"
                where = "where HandheldNr=" & HandheldNr & " and StammNr=" & StammNr
                InStamm = Get_Field(tab, fnam, where, DbError) = CStr(StammNr)
                If DbError Then Exit Function

                ' With neither a row nor any right and no specific device there is nothing to
                ' queue, and the call succeeds.
                If Not (InStamm Or HasRechte) AndAlso DeviceNr = 0 Then
                    Write_HandheldCmd = True
                    Exit Function
                End If

                ' A person with rights but no row gets the row inserted, and for "ZU" an "SN"
                ' command is queued as well (through "SN+", which skips this step).
                If Not InStamm And HasRechte Then
                    vals = HandheldNr & ", "
                    vals = vals & StammNr
                    sqls = using2S("insert into # values(#)", tab, vals)
                    If Not SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", "", sqls, 0, NoRows, "", -1, DoCommit) Then
                        Exit Function
                    End If
                    If kommando = "ZU" AndAlso _
                     Not Write_HandheldCmd("SN+", HandheldNr, DeviceNr, StammNr, "null", DoCommit) Then
                        Exit Function
                    End If
                ElseIf InStamm And Not HasRechte Then
                    sqls = using2S("DELETE FROM # #", tab, where)
                    If Not SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", sqls, 0, NoRows, "", -1, DoCommit) Then
                        Exit Function
                    End If
                End If

                ' "ZU" with parameter "1" for the whole programming device queues one "ZU" row
                ' with parameter "0" per device the person has a right on, for example three
                ' rights give three rows, and writes no general row itself.
                If kommando = "ZU" AndAlso DeviceNr = 0 AndAlso parameter = "1" AndAlso RechteCnt > 0 Then
                    tab = "quadalin.Device_Rechte"
                    fnam = "DeviceNr"
                    order = "order by DeviceNr"
                    faDim = 1
                    ReDim fa(RechteCnt, faDim)
                    If Not ReadXRowsXFields(tab, fnam, whereStamm, order, faDim, RechteCnt, fa, 100, DbCnt, ReadFlag, 0, 0) Then
                        fa = Nothing
                        Exit Function
                    End If
                    For r = 1 To DbCnt
                        ZuoDeviceNr = valI(fa(r, 1))
                        If Not Write_HandheldCmd("ZU+", HandheldNr, ZuoDeviceNr, StammNr, "0", DoCommit) Then
                            fa = Nothing
                            Exit Function
                        End If
                    Next r
                    fa = Nothing
                    Write_HandheldCmd = True
                    Exit Function
                End If

            Case "SN+"
                kommando = "SN"

            Case "ZU+"
                kommando = "ZU"
        End Select

        ' The row starts with a timestamp and the command; the USE_MSSQL form has one value fewer
        ' at the start, while the other dialect writes null first and now(*) second.
        If USE_MSSQL Then
            vals = "current_timestamp," & AddHk(kommando) & ","
        Else
            vals = "null,now(*)," & AddHk(kommando) & ","
        End If
        vals = vals & HandheldNr & ","
        vals = vals & DeviceNr & ","
        vals = vals & StammNr & ","
        ' The text "null" becomes SQL NULL; any other parameter is quoted with single quotes
        ' doubled, so O'Neil is written as 'O''Neil'.
        If parameter = "null" Then
            vals = vals & "null"
        Else
            vals = vals & "'" & Replace(parameter, "'", "''") & "'"
        End If
        tab = "quadalin.HandheldCmd"
        sqls = using2S("insert into # values(#)", tab, vals)
        If SQL_ExecInsertStatement(TBL_HANDHELD_CMD, "", "", sqls, 0, NoRows, "", -1, DoCommit) Then
            Write_HandheldCmd = True
        End If
    End Function

    ''' <summary>
    ''' Runs the device menu action chosen by IdxMode: 0 new, 1 options, 5 delete, 10 program, 11
    ''' read events. Each action checks its access right or the device's active state first; any
    ''' other IdxMode does nothing.
    ''' </summary>
    Public Sub Handle_Handhelds _
     (ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, _
      ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)

        Dim DeviceTyp, xDeviceNr, xDesc, lv1Key As String, DbError As Boolean
        Select Case IdxMode
            Case 0 'Neu
                If Check_Access(ZGR_GERAETE, ACCESS_INSERT) = False Then Exit Sub

                DeviceTyp = ""

                ' The quoted type list offered for a new device is built from the feature flags;
                ' the second type of each pair is added only when UserIsQuadalin is True.
                If XXX_PG1_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("04"))
                    If UserIsQuadalin Then
                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("05"))
                    End If
                End If
                If XXX_V10_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("06"))
                    If UserIsQuadalin Then
                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("07"))
                    End If
                End If
                If XXX_PDA_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("08"))
                    If UserIsQuadalin Then
                        DeviceTyp = AddByComma1(DeviceTyp, AddHk("09"))
                    End If
                End If
                If XXX_BUT_LESER Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("0E"))
                End If
                If XXX_ACM_LESER Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("24"))
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("31"))
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("63"))
                End If
                If DeviceTyp = "" Then
                    MsgBox1(LG(401), MsgBoxStyle.Exclamation, "")
                Else
                    Insert_Device("", DeviceTyp)
                End If

            Case 1 'Optionen
                If Check_Access(ZGR_GERAETE, ACCESS_SELECT) = False Then Exit Sub

                ' An empty SelectedKey only beeps; "multiselect" opens the options dialog only
                ' while ELSDB_ONLINE1 is True.
                Select Case SelectedKey
                    Case ""
                        BeepZ()
                        Exit Sub

                    Case "multiselect"
                        If ELSDB_ONLINE1 Then
                            device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, DbError)
                            If DbError Then Exit Sub

                            optiondeviceF.ShowDialog()
                            DoEvents(False)
                            optiondeviceF.Unload()
                        Else
                            MsgBox1(LG(297), MsgBoxStyle.Information, "")
                        End If

                    Case Else
                        deviceF.Tag = "update"
                        'SelectedKey: DeviceTyp=2stellig, DeviceNr = 1..n
                        device.DeviceNr = valI(Mid(SelectedKey, 6))
                        device.DeviceTyp.Value = Mid(SelectedKey, 3, 2)
                        device.DeviceTyp2.Value = device.DeviceTyp.Value
                        device.LineNr = Get_LineNr(device.DeviceNr, DbError)
                        If DbError Then Exit Sub

                        device.BuzzerOn = Get_BuzzerActive(device.DeviceNr, DbError)
                        If DbError Then Exit Sub

                        deviceF.ShowDialog()
                        DoEvents(False)
                End Select

            Case 5 'Löschen
                If Check_Access(ZGR_GERAETE, ACCESS_DELETE) = False Then Exit Sub

                Delete_Devices_lv2(tv1, lv1, lv2)

            Case 10 'Programmieren
                ' Program and read events use the lv1 key "NodeKey_type_DeviceNr", split by
                ' tvlv_SplitX into type (part 1) and number (part 2); both need a selected lv1
                ' item.
                lv1Key = lv1.SelectedItem.Name
                DeviceTyp = tvlv_SplitX(lv1Key, 1)
                xDeviceNr = tvlv_SplitX(lv1Key, 2)
                xDesc = "<" & lv1.SelectedItem.Text & ">"
                If Display_DeviceInactive(xDeviceNr, DeviceTyp) Then Exit Sub
                Execute_Progdev(xDeviceNr, DeviceTyp, xDesc)

            Case 11 'Ereignisse lesen
                lv1Key = lv1.SelectedItem.Name
                DeviceTyp = tvlv_SplitX(lv1Key, 1)
                xDeviceNr = tvlv_SplitX(lv1Key, 2)
                If Display_DeviceInactive(xDeviceNr, DeviceTyp) = False Then
                    Read_Events(xDeviceNr)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lets the user pick an active (Status=1) programming device suitable for DeviceTyp and
    ''' returns its DeviceNr. It returns 0 when none exists, on cancel or on a read error (DbError
    ''' set). When the list holds exactly one item of type "04", that device is returned without
    ''' showing the dialog.
    ''' </summary>
    Public Function Select_HandheldNr _
     (ByVal DeviceTyp As String, ByRef DbError As Boolean) _
     As Integer
        Dim sel, dname, fnam, where, order, key, s As String
        Dim fa(,) As String, faDim As Integer, rCnt, r As Integer
        Dim cnt1, IconIdx, XDSet As Integer, flg3, ReadFlag As Boolean, it As ListViewItem
        Dim dlgRes As DialogResult

        DbError = False

        sel = "'04','05'"
        If DeviceTyp = "14" Then
            sel = AddByComma(sel, "'06','07'")
        End If
        sel = AddByComma(sel, AddHk("'08','09'"))
        sel = AddByComma(sel, AddHk("24"))
        sel = AddByComma(sel, AddHk("31"))
        sel = AddByComma(sel, AddHk("33"))
        sel = AddByComma(sel, AddHk("35"))
        sel = AddByComma(sel, AddHk("63"))

        dname = "quadalin.Devices"
        where = using1S("where DeviceTyp in (#)", sel)
        where = where & " and Status=1"
        cnt1 = Get_Count(dname, where, 0, DbError)
        If DbError Then Exit Function
        ' No active programming device shows LG(311) and returns 0 without DbError.
        If cnt1 = 0 Then
            'not programmable
            MsgBox1(LG(311), MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        faDim = 6
        ReDim fa(cnt1, faDim)

        fnam = "DeviceTyp,DeviceNr,Beschreibung,LeserNr,MandantNr,DX_S3"
        order = "order by DeviceTyp,Beschreibung,LeserNr" 'desc (A..Z), asc (Z..A)
        CheckMandant = True
        If Not ReadXRowsXFields(dname, fnam, where, order, faDim, cnt1, fa, 100, rCnt, ReadFlag, 0, 0) Then
            fa = Nothing
            Exit Function
        End If

        With selectF
            .Text = LG(1060) & " ..."
            .lblSelect.Text = ""
            .lvSelect.Clear()
            .lvSelect.ColumnHeaders.Add(LG(561)) 'Handheld
            .lvSelect.ColumnHeaders.Add(LG(226), _
            CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .lvSelect.MultiSelect = False
            .lvSelect.FitColumnWidth1(1, 1200)
            For r = 1 To rCnt
                key = using2S("D-#-#", fa(r, 1), fa(r, 2))
                Select Case fa(r, 1)
                    Case "04", "05" : IconIdx = SEL_ICON_HANDHELD

                    ' Types "08"/"09" are offered when DX_S3 is 0 or at least 21; values 1 to 20
                    ' get icon 0 and are not listed.
                    Case "08", "09"
                        XDSet = valI(fa(r, 6))
                        If XDSet < 21 Then
                            If XDSet = 0 Then
                                IconIdx = SEL_ICON_PDA_OEM
                            Else
                                IconIdx = 0
                            End If
                        Else
                            'StorageSet ">2.0"
                            IconIdx = SEL_ICON_PDA_OEM
                        End If

                    Case "31", "33", "35"
                        IconIdx = SEL_ICON_STG_ACM

                    Case "24", "63"
                        IconIdx = SEL_ICON_STG_ACM

                    Case Else
                        IconIdx = 0
                End Select
                If IconIdx > 0 Then
                    it = .lvSelect.ListItems.Add(key, fa(r, 3), IconIdx)
                    it.Selected = False
                    ' The first matching item is preselected: type "04" or "08" for device types
                    ' "11", "12" and "13", type "06" for "14".
                    Select Case DeviceTyp
                        Case "11", "12", "13"
                            If (fa(r, 1) = "04") Or (fa(r, 1) = "08") Then
                                If flg3 = False Then
                                    it.Selected = True
                                    flg3 = True
                                End If
                            End If
                        Case "14"
                            If fa(r, 1) = "06" Then
                                If flg3 = False Then
                                    it.Selected = True
                                    flg3 = True
                                End If
                            End If
                    End Select
                    it.SubItems.Add(strSpaceS(fa(r, 4), LeserNrLen))
                End If
            Next r
        End With

        fa = Nothing

        ' The automatic choice applies only when the single item is of type "04"; a single "08"
        ' item still opens the dialog.
        If selectF.lvSelect.ListItems.Count = 1 AndAlso _
         Mid(selectF.lvSelect.ListItems(0).Name, 3, 2) = "04" Then
            Select_HandheldNr = _
             valI(Mid(selectF.lvSelect.ListItems(0).Name, 6))
        Else
            selectF.HelpContextID = 0
            dlgRes = selectF.ShowDialog()
            DoEvents(False)
            If dlgRes = DialogResult.OK Then
                ' The dialog returns the chosen key in its Tag; Mid(,6) takes the number after
                ' "D-tt-".
                s = CStr(selectF.Tag)
                Select_HandheldNr = _
                 valI(Mid(s, 6))
            End If
        End If

    End Function

    ''' <summary>
    ''' Gets the version of programming device DeviceNr through Get_TaggedDevices and the xdevice(1)
    ''' entry it leaves, then queries the device. False when no device is found or a query fails; v2
    ''' is set only when the device was queried.
    ''' </summary>
    Public Function Get_HandheldVersion2 _
     (ByVal DeviceNr As Integer, ByRef v2 As Integer) _
     As Boolean

        Get_HandheldVersion2 = False
        Dim hDevice As DeviceType
        hDevice.Initialize()
        Dim Handhelds As Integer = 0, DevFound, Kill, DbError As Boolean
        Get_TaggedDevices(DeviceNr, Handhelds, DevFound, Kill, DbError)
        If DbError Then Exit Function
        If Handhelds = 0 Then Exit Function
        If Not DevFound Then Exit Function
        hDevice = xdevice(1)
        v2 = Get_HandheldVersion2(hDevice, DbError)
        If DbError = False Then
            Get_HandheldVersion2 = True
        End If

    End Function

    ''' <summary>
    ''' Sends "Q" and builds a two-digit version from the second and fourth characters of the reply,
    ''' for example "V2.3" gives "23", i.e. 23. The value is stored with UpdateDxVersion and passed
    ''' to dalvobex.Set_HandheldVersion. XxError is only ever set to True here, never cleared.
    ''' </summary>
    Public Function Get_HandheldVersion2 _
     (ByRef hdev As DeviceType, ByRef XxError As Boolean) As Integer
        Dim Antwort As String = ""
        Dim d2 As Integer

        If Send_DomCom _
         (hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, "Q", _
         -1, 0, True, Antwort) = False Then
            XxError = True
        Else
            d2 = valI(Mid(Antwort, 2, 1) & Mid(Antwort, 4, 1))
            If UpdateDxVersion(hdev.DeviceNr, d2) = False Then
                XxError = True
            Else
                DOMCOM1.dalvobex.Set_HandheldVersion(d2)
                Get_HandheldVersion2 = d2
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the device list of a programming device with command "B8", block by block until an
    ''' empty reply, using the same 5-byte record layout as Read_Handheld_EventDevices. Each record
    ''' of an accepted type is looked up in Devices by type and serial; the DeviceNr values found
    ''' are returned as a comma list.
    ''' </summary>
    Public Function Read_HandheldDevices _
     (ByRef hdev As DeviceType, ByRef XxError As Boolean) As String

        Dim Antwort, xDeviceDeclNr, xDeviceSerienNr, sel, sel2, c As String
        Dim ausgabe2 As String, Device_eGefunden As String
        Dim i, i2, cnt1, e As Integer

        Read_HandheldDevices = ""
        Antwort = ""
        ausgabe2 = ""
        XxError = False
        e = -1
        Do
            e = e + 1
            If Send_DomCom _
            (hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, "B8", _
             e, 0, True, Antwort) _
             = False Then
                XxError = True
                Read_HandheldDevices = ""
                Exit Function
            End If
            cnt1 = Len(Antwort)
            If cnt1 = 0 Then Exit Do

            If (cnt1 Mod 5) <> 0 Then
                MsgBoxDbg("GET_DEVICES: MOD5-ERROR", MsgBoxStyle.Exclamation, "")
                XxError = True
                Read_HandheldDevices = ""
                Exit Function
            End If

            For i = 1 To cnt1 Step 5
                xDeviceDeclNr = hex0(Asc(Mid(Antwort, i, 1)), 2)
                c = AddHk(xDeviceDeclNr)
                xDeviceSerienNr = ""
                For i2 = 1 To 4
                    xDeviceSerienNr = xDeviceSerienNr & hex0(Asc(Mid(Antwort, i + i2, 1)), 2)
                Next i2
                sel = AddHk(xDeviceSerienNr)
                Select Case xDeviceDeclNr
                    Case "11", "12", "13", "15", "16", "21", "22", "26", "32", "34", "36", "40", "41", "42", "47", "48", "49", "4B", "4D", "4F", "28", "29"

                        sel2 = using2S("where DeviceTyp=# and DeviceSerienNr=#", c, sel)
                        Device_eGefunden = Get_Field _
                         ("quadalin.Devices", "DeviceNr", sel2, XxError)
                        If XxError Then
                            Read_HandheldDevices = ""
                            Exit Function
                        End If
                        ' A serial not found under its reported type is tried again under type
                        ' "42"; if still unknown, the record is skipped without a message.
                        If Device_eGefunden = "" Then
                            c = AddHk("42")
                            sel2 = using2S("where DeviceTyp=# and DeviceSerienNr=#", c, sel)
                            Device_eGefunden = Get_Field _
                             ("quadalin.Devices", "DeviceNr", sel2, XxError)
                            If XxError Then
                                Read_HandheldDevices = ""
                                Exit Function
                            End If
                        End If
                        If Device_eGefunden = "" Then
                            Continue For
                        End If
                        If ausgabe2 = "" Then
                            ausgabe2 = Device_eGefunden
                        Else
                            ausgabe2 = ausgabe2 & "," & Device_eGefunden
                        End If
                    Case Else
                        ' Records of other types only produce a debug message and add nothing to
                        ' the result.
                        MsgBoxDbg(using1S(LG(170), Format2(c, sel)), MsgBoxStyle.Exclamation, "")
                End Select
            Next i
        Loop

        Read_HandheldDevices = ausgabe2

    End Function

    ''' <summary>
    ''' Returns True when none of the devices assigned to xDeviceNr has type "16" or "18", including
    ''' when none is assigned. A database error also gives False. The distinct type list comes from
    ''' Get_FieldList for USE_MSSQL or USE_FBSQL, and from a list() aggregate otherwise.
    ''' </summary>
    Public Function Check_DeviceZuo_ButPtg _
     (ByVal xDeviceNr As String) As Boolean

        Dim Types As String
        Dim DeviceType() As String, dt As Integer
        Dim DbError As Boolean

        If USE_MSSQL Or USE_FBSQL Then
            Types = Get_FieldList _
             ("quadalin.VDevice_Zuordnung", "distinct DeviceTyp", "where HandheldNr=" & xDeviceNr, DbError)
        Else
            Types = Get_Field _
             ("quadalin.VDevice_Zuordnung", "list(distinct DeviceTyp)", "where HandheldNr=" & xDeviceNr, DbError)
        End If
        If DbError = False Then
            ' An empty result splits into one empty element, which matches neither code, so the
            ' function returns True.
            DeviceType = Split(Types, ",", , CompareMethod.Text)
            If UBound(DeviceType) >= 0 Then
                For dt = LBound(DeviceType) To UBound(DeviceType)
                    If DeviceType(dt) = "16" Or DeviceType(dt) = "18" Then
                        Exit Function
                    End If
                Next dt
            End If
            Check_DeviceZuo_ButPtg = True
        End If

    End Function

End Module
