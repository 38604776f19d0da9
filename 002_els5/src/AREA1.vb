' Finds the devices assigned to a handheld's entries and lets the user pick from them.
' SelectAreaDevices drives the flow. It loads candidate entries into the shared xdevice array and
' may let the user pick some of them. It then calls Get_AreaDevices, which overwrites xdevice with
' the matching devices, filtered by the handheld's type and ProgFlag. After a second pick, the
' chosen device numbers are returned as a comma-separated list. Get_AreaProgFlag and
' RefreshArea_lv1 do smaller lookups: a flag query and a list-view column refresh.
Imports cyvilor

Module AREA1

    ''' <summary>
    ''' Returns True only when the highest non-null DX_S2 among Status=0 devices assigned to
    ''' handheld DeviceNr is exactly 1, so a maximum of 2 gives False. On a database error it
    ''' returns False with DbError set.
    ''' </summary>
    Public Function Get_AreaProgFlag(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim what As String
        Dim where As String
        Dim iVal As Integer
        what = "max(DX_S2)"
        ' The first # becomes the assignment table and the second the handheld number, giving a
        ' subquery of all devices assigned to that handheld.
        where = USINGX.using2S("where DeviceNr in (select DeviceNr from # where HandheldNr=#)", "quadalin.Device_Zuordnung", DeviceNr)
        where += " and Status=0 and DX_S2 is not null"
        iVal = ELS_5.Get_Result("quadalin.Devices", what, where, DbError)
        If DbError Then Return Nothing
        Get_AreaProgFlag = iVal = 1
    End Function

    ''' <summary>
    ''' For each selected row, the device number comes from the third part of the item name, and the
    ''' text from Get_ZuoDevice_Desc goes into the "area" column. A database error stops the loop
    ''' and returns False, leaving earlier rows already updated.
    ''' </summary>
    Public Function RefreshArea_lv1(ByVal lv1 As ctrl_lv) As Boolean
        Dim it As ListViewItem
        Dim DeviceDesc As String
        Dim i As Integer
        Dim DbError As Boolean
        For i = 0 To lv1.SelectCount - 1
            it = lv1.SelectedItems.Item(i)
            DeviceDesc = Get_ZuoDevice_Desc(valI(tvlv_SplitX(it.Name, 3), False), DbError)
            If DbError Then Return Nothing
            lv12_SetColumnText("area", DeviceDesc, lv1, Nothing, it, Nothing)
        Next
        RefreshArea_lv1 = True
    End Function

    ''' <summary>
    ''' Returns the number of devices picked and puts their DeviceNr values into SelAreaDevices as
    ''' "n1,n2,...". It returns 0 on cancel or on a database error, and DbError tells the two apart.
    ''' </summary>
    Public Function SelectAreaDevices(ByRef hdev As DeviceType, ByVal v2 As Integer, ByVal c1x As String, ByRef SelAreaDevices As String, _
                                      ByRef TaggedDevices As Integer, ByRef DbError As Boolean) As Integer
        Dim SelZuoDevicesList As String
        Dim DeviceDesc As String
        Dim DeviceText As String
        Dim Title As String
        Dim Flag As Integer
        Dim DeviceCount As Integer
        Dim z As Integer
        Dim topNode As Integer
' Restart point. Cancelling the device chooser in selection mode jumps back here so the user can
' choose entries again, which is why every output is reset first.
againX:
        SelZuoDevicesList = ""
        Flag = 0
        SelAreaDevices = ""
        DbError = False
        ' Loads the candidate entries into xdevice and their count into TaggedDevices. Their
        ' DeviceNr values are later used as HandheldNr filters by Get_AreaDevices.
        Get_ZuodevDevicesOrAreas(True, hdev, 0, TaggedDevices, DbError)
        If DbError Then Return Nothing
        DeviceDesc = hdev.DeviceDesc
        DeviceText = LG(1047)
        ' The first chooser appears only when MAX_LESER is above 1000 and ELSLINE_ONLINE2 is off.
        ' Otherwise the entries already marked "ok" are used without asking.
        If Not ELSLINE_ONLINE2 And MAX_LESER > 1000 Then
            If ChooseDevices_lv(TaggedDevices, 6110, DeviceDesc, DeviceText, 0, 1, True) = 0 Then Return Nothing
        End If
        ' Builds the comma list of chosen entries and counts them in Flag. Flag decides the title
        ' below: exactly one entry puts its own description in the title.
        For z = 1 To TaggedDevices
            If xdevice(z).DeviceTypDesc = "ok" Then
                If SelZuoDevicesList = "" Then
                    SelZuoDevicesList = xdevice(z).DeviceNr
                Else
                    SelZuoDevicesList += "," & xdevice(z).DeviceNr
                End If
                incrI(Flag, 1)
            End If
        Next
        ' Replaces xdevice with the devices of the chosen entries. An empty list yields zero
        ' devices, and a False result is reported as a database error.
        If Not Get_AreaDevices(hdev, SelZuoDevicesList, TaggedDevices) Then
            DbError = True
            Return Nothing
        End If
        If ELSLINE_ONLINE2 Or MAX_LESER <= 1000 Then
            Title = LG(1025)
        Else
            If Flag = 1 Then
                Title = Get_DeviceDesc(SelZuoDevicesList, DbError)
                If DbError Then Return Nothing
            Else
                Title = LG(1044)
            End If
            Title = using1S(LG(612), Title)
        End If
        DeviceDesc = Format2(DeviceDesc, c1x)
        topNode = 0
        If ChooseDevices_lv(TaggedDevices, 6110, DeviceDesc, Title, topNode, 2, True) = 0 Then
            If Not (ELSLINE_ONLINE2 Or MAX_LESER <= 1000) Then GoTo againX
            Return Nothing
        End If
        ' Collects each device still marked "ok". For type 42, the subtype in DeviceTyp2 decides
        ' usability: subtype "48" with v2 = 53 shows the warning and is skipped, while with v2 =
        ' 54 it is added.
        For z = 1 To TaggedDevices
            If xdevice(z).DeviceTypDesc = "ok" Then
                If xdevice(z).DeviceTyp.Value = "42" Then
                    Select Case xdevice(z).DeviceTyp2.Value
                        Case "26", "48", "28", "29"
                            If v2 < 54 Then
                                Title = xDeviceTypen(66) & " - "
                                Title += LeserName50(xdevice(z).DeviceNr, xdevice(z).LeserNr, _
                                                     xdevice(z).DeviceDesc, xdevice(z).DeviceTyp.Value)
                                MsgBox1(using1S(LG(1834), Title) & vbCrLf & vbCrLf & _
                                        "-> " & using2I(LG(1835), 5, 4), MsgBoxStyle.Exclamation, "")
                                Continue For
                            End If
                    End Select
                End If
                If SelAreaDevices = "" Then
                    SelAreaDevices = xdevice(z).DeviceNr
                Else
                    SelAreaDevices += "," & xdevice(z).DeviceNr
                End If
                incrI(DeviceCount, 1)
            End If
        Next
        SelectAreaDevices = DeviceCount
    End Function

    ''' <summary>
    ''' Fills xdevice(1..TaggedDevices) with devices whose HandheldNr is in AreaList and whose type
    ''' hdev accepts, marking each "ok". It returns False on a query failure, on an unsupported hdev
    ''' type (after a beep) or when a per-device lookup fails. TaggedDevices stays 0 on every
    ''' failure.
    ''' </summary>
    Public Function Get_AreaDevices(ByRef hdev As DeviceType, ByVal AreaList As String, ByRef TaggedDevices As Integer) As Boolean
        Dim what As String
        Dim from As String
        Dim where As String
        Dim orderby As String
        Dim String1 As String
        Dim String2 As String
        Dim shDeviceTyps As Integer
        Dim max_rows As Integer
        Dim max_lng As Integer
        Dim i As Integer
        Dim Found As Boolean
        Dim DbError As Boolean
        Dim sIP As String
        Dim sPort As String
        TaggedDevices = 0
        ' An empty list counts as success with zero devices, and xdevice is left untouched.
        If AreaList = "" Then Return True
        sIP = hdev.IP_Adresse
        sPort = hdev.IP_Port
        from = "quadalin.VDevice_Zuordnung"
        what = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,SP_EreigLogs,SP_Ereignis,ZE_Buchung," & _
               "MandantNr,LineNr,Max_Transponder,DX_S2,ZuoDeviceDesc,FTagKalenderNr"
        where = using1S("where HandheldNr in (#)", AreaList)
        ' String1 holds the quoted type codes the handheld type accepts. Types 04-09 also restrict
        ' to Status=0 and, under ELSLINE_ONLINE2, to LineNr=0; FF gets neither filter.
        If hdev.DeviceTyp.Value = "04" Or hdev.DeviceTyp.Value = "05" Then
            String1 = "'11','12','13'"
            where += " and Status=0"
            If ELSLINE_ONLINE2 Then where += " and LineNr=0"
        ElseIf hdev.DeviceTyp.Value = "06" Or hdev.DeviceTyp.Value = "07" Then
            String1 = "'14'"
            where += " and Status=0"
            If ELSLINE_ONLINE2 Then where += " and LineNr=0"
        ElseIf hdev.DeviceTyp.Value = "08" Or hdev.DeviceTyp.Value = "09" Then
            ' The tiers are checked from the highest down and the first bound met wins, so
            ' ProgFlag 45 takes the ">= 41" list.
            If hdev.ProgFlag >= 54 Then
                String1 = "'15','21','22','32','34','36','26','40','41','42','47','48','49','4B','4D','4F', '28', '29'"
            ElseIf hdev.ProgFlag >= 53 Then
                String1 = "'15','21','22','32','34','36','40','41','42','47','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 41 Then
                String1 = "'15','21','22','32','34','36','40','41','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 40 Then
                String1 = "'15','32','34','36','40','41','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 32 Then
                String1 = "'11','12','13','15','16','32','34','36','40','41','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 30 Then
                String1 = "'11','12','13','15','16','32','34','40','41','49','4B','4D','4F'"
            ElseIf hdev.ProgFlag >= 22 Then
                String1 = "'11','12','13','15','16','32','34'"
            ElseIf hdev.ProgFlag = 21 Then
                String1 = "'11','12','13','15','16','32'"
            Else
                String1 = "'15','16'"
            End If
            where += " and Status=0"
            If ELSLINE_ONLINE2 Then where += " and LineNr=0"
        ElseIf hdev.DeviceTyp.Value = "FF" Then
            String1 = "'11','12','13','14','15','16','18','20','21','22','26','2E','2F','32','34','36','3C','3E','3F'," & _
                      "'40','41','42','47','48','28','49','4B','4D','4F', '28', '29','50','53','58','5C','62','71'"
        Else
            BeepZ()
            Return Nothing
        End If
        ' From ProgFlag 54, types 48, 26 and 28 are swapped for '00' in the plain list and match
        ' only through the second branch, which requires DX_C1 longer than 24. The result reads "
        ' and (DeviceTyp in (...) or (DeviceTyp in ('48','26','28') and DeviceNr in (select
        ' ...)))".
        If hdev.ProgFlag >= 54 Then
            String1 = String1.Replace("'48'", "'00'")
            String1 = String1.Replace("'26'", "'00'")
            String1 = String1.Replace("'28'", "'00'")
            where += using2S(" and (DeviceTyp in (#) or (DeviceTyp in (#)", String1, "'48','26','28'")
            ' LEN is the SQL Server spelling and LENGTH the spelling for other databases.
            If USE_MSSQL Then
                where += " and DeviceNr in (select DeviceNr from quadalin.Devices where LEN(DX_C1) > 24)))"
            Else
                where += " and DeviceNr in (select DeviceNr from quadalin.Devices where LENGTH(DX_C1) > 24)))"
            End If
        Else
            where += using1S(" and DeviceTyp in (#)", String1)
        End If
        orderby = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr"
        ' The row count sizes the data array. Both dimensions are used from index 1, so column k
        ' holds the k-th field of the what list; for example, column 12 is DX_S2, which becomes
        ' ProgFlag.
        max_rows = Get_Count(from, where, 1, DbError)
        If DbError Then Return Nothing
        max_lng = 14
        Dim data(max_rows, max_lng) As String
        CheckMandant = True
        If Not ReadXRowsXFields(from, what, where, orderby, max_lng, max_rows, _
                                data, 100, shDeviceTyps, Found, 0, 0) Then
            data = Nothing
            Return Nothing
        End If
        ' With no rows, xdevice is not resized and keeps its old entries. TaggedDevices becomes 0,
        ' so loops over 1..TaggedDevices skip them.
        If shDeviceTyps > 0 Then
            ReDim xdevice(shDeviceTyps)
            For i = 1 To shDeviceTyps
                xdevice(i).Initialize()
                xdevice(i).FTagKalenderNr = valI(data(i, 14), False)
                xdevice(i).ZuoDeviceDesc = data(i, 13)
                xdevice(i).ProgFlag = valI(data(i, 12), False)
                xdevice(i).LineNr = valI(data(i, 10), False)
                xdevice(i).DeviceNr = valI(data(i, 1), False)
                xdevice(i).DeviceTyp.Value = str0S(data(i, 2), 2)
                xdevice(i).DeviceSNr.Value = str0S(data(i, 3), 8)
                xdevice(i).LeserNr = data(i, 4)
                ' Each loaded device takes the IP address and port of the handheld.
                xdevice(i).IP_Adresse = sIP
                xdevice(i).IP_Port = sPort
                xdevice(i).DeviceDesc = data(i, 5)
                String1ToArray(data(i, 6), xdevice(i).SP_EreigLogs, 15)
                String1ToArray(data(i, 7), xdevice(i).SP_Ereignis, 255)
                xdevice(i).ZE_Buchung = valI(data(i, 8), False)
                xdevice(i).MaxEventDateDb = 0
                xdevice(i).DeviceMndt = valI(data(i, 9), False)
                ' Type 42 devices store their real type in other data (300, "DeviceTyp"), and all
                ' others copy their own type. A failed lookup leaves through endX and returns
                ' False.
                If xdevice(i).DeviceTyp.Value = "42" Then
                    String2 = ""
                    If Not Get_DeviceOtherData(xdevice(i).DeviceNr, 300, "DeviceTyp", String2, "") Then GoTo endX
                Else
                    String2 = xdevice(i).DeviceTyp.Value
                End If
                xdevice(i).DeviceTyp2.Value = String2
                ' These subtypes also need their SPS configuration number, and a database error
                ' aborts the whole load.
                Select Case xdevice(i).DeviceTyp2.Value
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        xdevice(i).SPS_ConfigNr = SPS1.Get_SPS_ConfigNr(xdevice(i).DeviceTyp2.Value, xdevice(i).DeviceNr, DbError)
                        If DbError Then
                            data = Nothing
                            GoTo endX
                        End If
                End Select
                ' Under a handheld of type 04-09, devices take the handheld's Max_Transponder
                ' instead of their own column value.
                Select Case hdev.DeviceTyp.Value
                    Case "04", "05", "06", "07", "08", "09"
                        xdevice(i).Max_Transponder = hdev.Max_Transponder
                    Case Else
                        xdevice(i).Max_Transponder = valI(data(i, 11), False)
                End Select
                ' SelectAreaDevices keeps only entries still marked "ok" after its chooser
                ' returns.
                xdevice(i).DeviceTypDesc = "ok"
            Next
        End If
        data = Nothing
        TaggedDevices = shDeviceTyps
        Get_AreaDevices = True
endX:
    End Function

End Module
