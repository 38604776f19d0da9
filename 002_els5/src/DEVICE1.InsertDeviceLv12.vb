' Reads, creates and displays device rows of quadalin.Devices. Insert_Device_Dummy takes the next
' free device number and assembles an insert from a column list and a value string that must match
' it position by position. When the row already exists, it switches to the number of the existing
' row with the same type and serial. For type "18" it builds a reader number and makes it unique
' through CheckIfEqualReaderNr. Insert_Device_lv12 reads one row of quadalin.VDevices and adds or
' updates matching items in two list views, and Refresh_Device_All_lv2 refreshes each selected
' item of the second view.
Option Strict Off
Option Explicit On

Imports cyvilor

Partial Module DEVICE1

    ''' <summary>
    ''' Matches the device by type and serial, both quoted with AddHk before using2S puts them into
    ''' the where clause; DbError is passed straight to Get_Result, so the caller reads the error
    ''' state from it.
    ''' </summary>
    Function Get_GeraetDeviceNr(ByVal dTyp As String, ByVal dSNr As String, ByRef DbError As Boolean) As Integer
        Dim s1, s2 As String
        Dim t1 As Integer
        s1 = "DeviceNr"
        s2 = using2S("where DeviceTyp=# and DeviceSerienNr=#", AddHk(dTyp), AddHk(dSNr))
        t1 = Get_Result("quadalin.Devices", s1, s2, DbError)
        Get_GeraetDeviceNr = t1
    End Function
    ''' <summary>
    ''' Uses the same type-and-serial where clause as Get_GeraetDeviceNr but reads the Beschreibung
    ''' text through Get_Field.
    ''' </summary>
    Function Get_GeraetDeviceDesc(ByVal dTyp As String, ByVal dSNr As String, ByRef DbError As Boolean) As String
        Dim s1, s2, t1 As String
        s1 = "Beschreibung"
        s2 = using2S("where DeviceTyp=# and DeviceSerienNr=#", AddHk(dTyp), AddHk(dSNr))
        t1 = Get_Field("quadalin.Devices", s1, s2, DbError, False)
        Get_GeraetDeviceDesc = t1
    End Function
    ''' <summary>
    ''' Returns a reader number not yet in quadalin.Devices, or "" on a DB error or when none can be
    ''' found. Input is cut to 20 characters. In EXTERN_KOMGEH mode it must be numeric, at most 3
    ''' characters and non-zero, and a taken number gives "". Otherwise "x" is appended until the
    ''' number is free, e.g. "1234" taken gives "1234x", then "1234xx". It gives up past 20
    ''' characters.
    ''' </summary>
    Function CheckIfEqualReaderNr(ByVal LeserNr As String, ByRef DbError As Boolean) As String
        Dim mykey As String
        Dim LeserNrTemp As String
        DbError = False
        If Len(LeserNr) > 20 Then
            LeserNrTemp = Left(LeserNr, 20)
        Else
            LeserNrTemp = LeserNr
        End If
        If EXTERN_KOMGEH Then
            If Len(LeserNrTemp) > 3 Then
                CheckIfEqualReaderNr = "" : Exit Function
            End If
            If Not IsNumeric(LeserNrTemp) Then
                CheckIfEqualReaderNr = "" : Exit Function
            End If
            ' Assigning the Integer back stores its decimal text (Option Strict Off allows the
            ' implicit conversion), so the lookup uses the number valI returns rather than the
            ' typed text.
            Dim wertIpr As Integer = valI(LeserNrTemp, False)
            If wertIpr = 0 Then
                CheckIfEqualReaderNr = "" : Exit Function
            End If
            LeserNrTemp = wertIpr
        End If
        Do
            ' The number counts as taken only when the returned field equals LeserNrTemp exactly;
            ' any other result ends the loop with that number.
            mykey = Get_Field("quadalin.Devices", "LeserNr", "where LeserNr=" & AddHk(LeserNrTemp), DbError, False)
            ' The error check comes before the comparison, so a failed lookup is never taken as a
            ' free number.
            If DbError Then CheckIfEqualReaderNr = "" : Exit Function
            If mykey = LeserNrTemp Then
                If EXTERN_KOMGEH Then
                    CheckIfEqualReaderNr = "" : Exit Function
                Else
                    LeserNrTemp = LeserNrTemp & "x"
                    If Len(LeserNrTemp) > 20 Then
                        CheckIfEqualReaderNr = "" : Exit Function
                    End If
                End If
            Else
                Exit Do
            End If
        Loop
        CheckIfEqualReaderNr = LeserNrTemp
    End Function
    Function Insert_Device_Dummy(ByVal dTypHk As String, ByVal dSNrHk As String, ByVal devName As String, ByVal status As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal LineNr As Integer, ByRef DeviceNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim retval, DbError, isAlreadyThere As Boolean
        ' A result of 0 skips all the work, and the function returns False without touching the
        ' database.
        DeviceNr = Get_NextFreeDeviceNr(False)
        If DeviceNr <> 0 Then
            Dim tmpDevTyp As String
            ' Mid from position 2 skips the first character of the AddHk result and keeps 2
            ' characters for the type and 8 for the serial, so longer input is cut.
            tmpDevTyp = Mid(AddHk(dTypHk), 2, 2)
            Dim tmpSnr As String
            tmpSnr = Mid(AddHk(dSNrHk), 2, 8)

            Dim tmpDesc As String
            ' With no name, the description joins type and serial with a dot, e.g. type "18" and
            ' serial "00001234" give "18.00001234".
            If devName = "" Then
                tmpDesc = tmpDevTyp & "." & tmpSnr
            Else
                tmpDesc = CheckSql(devName, True)
            End If
            Dim AIK_Value As String
            Dim TransponderMax As Integer
            TransponderMax = Get_MaxTransponder_Typ(tmpDevTyp)
            Dim myFtKalNr As Integer
            myFtKalNr = Get_Default_FTagKalenderNr(tmpDevTyp)

            Dim tmpDXC2 As String = "0"
            AIK_Value = "null"
            ' By position in Felder1, tmpDXC2 is stored in column DX_S1 and AIK_Value in DX_C2.
            If tmpDevTyp = "16" Then tmpDXC2 = "81" : AIK_Value = AddHk("6 " & SekPkt & ";1 " & SekPkt)
            Dim HandheldID As String
            HandheldID = "null"
            Dim tmpLeserNr As String
            If tmpDevTyp = "18" Then
                HandheldID = "'043C01010000'"
                tmpLeserNr = Build_PtgLeserNr(tmpSnr)
                tmpLeserNr = CheckIfEqualReaderNr(tmpLeserNr, DbError)
                ' Leaving here returns False because retval is still at its default.
                If DbError Then Exit Function
            Else
                tmpLeserNr = ""
            End If
            ' A non-empty DOMProddata._14_AIK overrides the DX_C2 value for any device type, and
            ' both DOMProddata objects are reinitialised once the value has been taken.
            If (DOMProddata._14_AIK <> "") Then
                AIK_Value = AddHk(DOMProddata._14_AIK)
                Call DOMProddataSC.Initialize()
                Call DOMProddata.Initialize()
            End If

            Dim Felder1 As String
            Dim Werte1 As String

            Dim s1, s2 As String
            ' Werte1 must list its 34 values in exactly this column order, because the insert maps
            ' them by position only; adding a column means adding a value at the same place.
            Felder1 = "(DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, DX_S0, DX_S1, DX_S2, DX_S3, DX_S4, DX_I1, DX_I2, DX_I3, DX_I4, DX_D1, DX_D2, DX_T1, DX_T2, DX_C1, DX_C2, DX_C3, DX_C4, Status, ZE_Buchung, SP_EreigLogs, SP_Ereignis, LetzteAenderung_am, LetzteAenderung_von, MandantNr)"
            Werte1 = DeviceNr & ","
            Werte1 = Werte1 & AddHk(tmpDevTyp) & ","
            Werte1 = Werte1 & AddHk(tmpSnr) & ","
            Werte1 = Werte1 & EncloseOrNull(tmpLeserNr) & ","
            Werte1 = Werte1 & "null" & ","
            Werte1 = Werte1 & "0" & ","
            Werte1 = Werte1 & AddHk(tmpDesc) & ","
            Werte1 = Werte1 & LineNr & ","
            Werte1 = Werte1 & TransponderMax & ","
            Werte1 = Werte1 & myFtKalNr & ","
            Werte1 = Werte1 & "0" & ","
            Werte1 = Werte1 & tmpDXC2 & ","
            Werte1 = Werte1 & "null,null,null,"
            Werte1 = Werte1 & "-256" & ","
            Werte1 = Werte1 & "0" & ","
            Werte1 = Werte1 & "0" & ","
            Werte1 = Werte1 & "null" & ","
            Werte1 = Werte1 & "null,null,null,null,"
            Werte1 = Werte1 & HandheldID & ","
            Werte1 = Werte1 & AIK_Value & ","
            Werte1 = Werte1 & "null,null,"
            Werte1 = Werte1 & status & ","
            Werte1 = Werte1 & "0" & "," 'ze_buchung
            Werte1 = Werte1 & AddHk(StringS("1", 16)) & ","
            Werte1 = Werte1 & AddHk(StringS("1", 256)) & ","
            ' now(*) goes into the SQL text as is, so the database supplies the change timestamp.
            Werte1 = Werte1 & "now(*)," & AddHk(uid) & ","
            Werte1 = Werte1 & DeviceMndt

            s1 = "quadalin.Devices"
            ' using2S fills each # in turn: first the table name with its column list, then the
            ' value list.
            s2 = using2S("insert into # values(#)", s1 & " " & Felder1, Werte1)

            Dim desc As String
            desc = LeserName(DeviceNr, "", tmpDesc, tmpDevTyp)

            ' isAlreadyThere reports that the row already existed. In that case DeviceNr is
            ' replaced by the existing row's number and no history is written. Otherwise
            ' Write_DeviceHistory_X records the new device.
            If SQL_ExecInsertStatement(TBL_LESER, tmpDevTyp, desc, s2, -196, isAlreadyThere, uid, DeviceMndt, DoCommit) Then
                If isAlreadyThere Then
                    DeviceNr = Get_GeraetDeviceNr(tmpDevTyp, tmpSnr, DbError) 'error wird schon anderstwo oder hoffentlich nie behandelt => fehler geht nicht hoch
                    If DbError Then Exit Function
                Else
                    Call Write_DeviceHistory_X(DeviceNr, uid, DoCommit)
                End If
                ' Type "42" also stores DeviceTyp2 and the serial through Write_DeviceOtherData. A
                ' failure there returns False even though the device row has already been
                ' inserted.
                If tmpDevTyp = "42" Then
                    Dim DevTyp2 As String
                    DevTyp2 = device.DeviceTyp2.Value 'z.b. 52 oder 51
                    If Not Write_DeviceOtherData(DeviceNr, 300, "DeviceTyp", DevTyp2) Then Exit Function
                    If Not Write_DeviceOtherData(DeviceNr, 300, "DeviceSerienNr", tmpSnr) Then Exit Function
                End If
                retval = True 'OK
            End If
        End If
        Insert_Device_Dummy = retval
    End Function


    ''' <summary>
    ''' Returns True only when exactly one row is read and key building is not stopped by ImAufbau.
    ''' lv1 gets the converted tree key and lv2 the plain key, and every column is then written to
    ''' both items through lv12_SetColumnText.
    ''' </summary>
    Function Insert_Device_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal DeviceNr As Integer, ByVal SetSelected As Boolean) As Boolean
        Dim retVal As Boolean
        Dim lvItem1 As ListViewItem = Nothing
        Dim lvItem2 As ListViewItem = Nothing
        Dim tabelle As String
        Dim attribute As String
        Dim where As String
        Dim order As String
        Dim val(,) As String
        Dim AnzSatz As Integer
        Dim keyVal2 As String
        Dim DevTypeDec As String
        Dim DevSnrDec As String
        Dim tvlvkey2 As String
        Dim tkey As String
        Dim StatusT1 As String
        Dim IconIdx As Integer
        Dim DbError As Boolean
        Dim ImAufbau As Boolean

        tabelle = "quadalin.VDevices"
        attribute = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,DX_C2,DX_S4"
        where = "where DeviceNr=" & DeviceNr
        order = ""
        Dim var2DimAnz, var2DimInd As Integer
        var2DimInd = 1
        var2DimAnz = 14
        ' The code reads val(1, k) as the k-th name in attribute, e.g. val(1, 8) is Beschreibung,
        ' val(1, 12) MandantNr and val(1, 13) DX_C2.
        ReDim val(var2DimInd, var2DimAnz)
        If Not ReadXRowsXFields(tabelle, attribute, where, order, var2DimAnz, var2DimInd, val, 100, AnzSatz, DbError, 0, 0) Then
            Erase val : Exit Function
        End If
        If AnzSatz <> 1 Then
            Erase val
            Exit Function
        End If
        ' Any active sort key in either view is set to -1 before items are added or changed.
        If lv1.SortKey >= 0 Then lv1.SortKey = -1
        If lv2.SortKey >= 0 Then lv2.SortKey = -1
        ' Type and serial are widened with str0S to 2 and 8 characters, the widths
        ' Insert_Device_Dummy stores.
        If Len(val(1, 2)) <> 2 Then
            DevTypeDec = str0S(val(1, 2), 2) : 'geht so
        Else
            DevTypeDec = val(1, 2) : 'geht so
        End If
        If Len(val(1, 4)) <> 8 Then
            DevSnrDec = str0S(val(1, 4), 8) : 'geht so
        Else
            DevSnrDec = val(1, 4) : 'geht so
        End If
        Dim isRF_RECS, isRF_SENS As Boolean
        ' Types "2D" and "6D" get "RF"-prefixed keys converted by their own TVLV_FCT functions.
        ' Every other type gets "D-type-number", e.g. type "05" and DeviceNr 12 give "D-05-12".
        ' tkey always keeps the unconverted key for lv2.
        isRF_RECS = (DevTypeDec = "2D")
        isRF_SENS = (DevTypeDec = "6D")
        If isRF_RECS Then
            tvlvkey2 = using2S("RF#-#", DevTypeDec, CStr(DeviceNr))
            tkey = tvlvkey2 'nicht mit den sensoren in Konflikt bringen
            tvlvkey2 = TVLV_FCT.tvlvRfnmKey(tvlvkey2)
        ElseIf isRF_SENS Then
            tvlvkey2 = using2S("RF#-#", DevTypeDec, CStr(DeviceNr))
            tkey = tvlvkey2 'nicht mit den sensoren in Konflikt bringen
            tvlvkey2 = TVLV_FCT.tvlvRfnm6DKey(tvlvkey2)
        Else
            tvlvkey2 = using2S("D-#-#", DevTypeDec, CStr(DeviceNr))
            tkey = tvlvkey2 'nicht mit den sensoren in Konflikt bringen
            tvlvkey2 = TVLV_FCT.tvlvDeviceKey(tvlvkey2, lv1.lKey, ImAufbau)
            ' When tvlvDeviceKey sets ImAufbau, the function returns False before either view is
            ' touched.
            If ImAufbau Then
                Erase val
                Exit Function 'ende
            End If
        End If
        keyVal2 = using2S("#.#", DevTypeDec, DevSnrDec)
        IconIdx = IconIdx_Device(DevTypeDec, DeviceNr)

        ' A status of "1" selects text LG(249); any other value selects LG(248).
        If val(1, 9) = CStr(1) Then
            StatusT1 = LG(249)
        Else
            StatusT1 = LG(248)
        End If
        ' lv1 is skipped when its lKey is "tvlv-geraet", so lvItem1 stays Nothing and is passed as
        ' Nothing to every later column call.
        If lv1.lKey <> "tvlv-geraet" Then
            If lv1.ItemExists(tvlvkey2) Then
                lvItem1 = lv1.ListItems(tvlvkey2)
                lv12_SetColumnText("desc", val(1, 8), lv1, lv2, lvItem1, lvItem2)
            Else
                'TreeView
                lvItem1 = lv1.ListItems.Add(tvlvkey2, val(1, 8), IconIdx)
                If Not SetSelected Then lvItem1.Selected = False
            End If
        End If
        If lv2.ItemExists(tkey) Then
            lvItem2 = lv2.ListItems(tkey)
            lv12_SetColumnText("desc", val(1, 8), lv1, lv2, lvItem1, lvItem2)
        Else
            lvItem2 = lv2.ListItems.Add(tkey, val(1, 8), IconIdx)
            ' ListView
            If Not SetSelected Then lvItem2.Selected = False
        End If
        ' Rows whose MandantNr is "0" get foreground colour QBColor(1) in both views.
        If val(1, 12) = "0" Then
            Call lv12_SetItemForeColor(QBColor(1), lvItem1, lvItem2)
        End If
        lv12_SetColumnText("dtyp", Format2(val(1, 3), SplitField(val(1, 13), DevTypeDec)), lv1, lv2, lvItem1, lvItem2)
        lv12_SetColumnText("d_id", val(1, 1), lv1, lv2, lvItem1, lvItem2)
        If UserIsDBA Then
            lv12_SetColumnText("dsnr", keyVal2, lv1, lv2, lvItem1, lvItem2)
        End If
        ' In intelligent mode, type "FF" shows DX_S4 in the b_id column through strSpace(anztr,
        ' 3), or three spaces when the value is 0.
        If PRO_TRSMODE_INTELLIGENT AndAlso DevTypeDec = "FF" Then
            ' b_id antrainiert ?
            Dim anztr As Integer
            anztr = valI(val(1, 14), False)
            Dim mystr As String
            If anztr = 0 Then
                mystr = "   "
            Else
                mystr = strSpace(anztr, 3)
            End If
            lv12_SetColumnText("b_id", mystr, lv1, lv2, lvItem1, lvItem2)
        End If

        lv12_SetColumnText("lesr", strSpaceS(val(1, 5), LeserNrLen), lv1, lv2, lvItem1, lvItem2)
        If ShowMandant Then
            lv12_SetColumnText("mndt", val(1, 12), lv1, lv2, lvItem1, lvItem2)
        End If
        lv12_SetColumnText("stat", StatusT1, lv1, lv2, lvItem1, lvItem2)
        ' The door and sabo columns start as ten dots each.
        lv12_SetColumnText("door", "..........", lv1, lv2, lvItem1, lvItem2)
        lv12_SetColumnText("sabo", "..........", lv1, lv2, lvItem1, lvItem2)
        lv12_SetColumnText("g_am", DateTimeDbToSort(val(1, 10)), lv1, lv2, lvItem1, lvItem2)
        lv12_SetColumnText("gvon", val(1, 11), lv1, lv2, lvItem1, lvItem2)
        ' Each item that exists becomes the only selection in its view and is scrolled into view;
        ' it is focused only when SetSelected is True.
        If lvItem1 IsNot Nothing Then lv1.UnSelectAll() : lvItem1.EnsureVisible() : If SetSelected Then Call ELS5_FCT.xSetFocused(lvItem1, True)
        If lvItem2 IsNot Nothing Then lv2.UnSelectAll() : lvItem2.EnsureVisible() : If SetSelected Then Call ELS5_FCT.xSetFocused(lvItem2, True)
        Call My.Forms.els5F.lv2_RefreshTitle()
        ' Only in ELSLINE_ONLINE2 mode are the new items passed to Refresh_Device_lv12.
        If ELSLINE_ONLINE2 Then
            Call Refresh_Device_lv12(lvItem1, lvItem2, False)
        End If
        Erase val
        retVal = True
        Insert_Device_lv12 = retVal
    End Function

    ''' <summary>
    ''' Refreshes each selected item of lv2 in order, passing Nothing for the lv1 item, and stops at
    ''' the first item whose refresh returns False.
    ''' </summary>
    Public Sub Refresh_Device_All_lv2(ByVal lv2 As ctrl_lv)
        ' 1 Geraet abfragen => dauert etwa 1 ms  => fast egal
        Dim lvItem2 As ListViewItem
        Dim idxItem As Integer
        With lv2
            For idxItem = 0 To .SelectCount - 1
                lvItem2 = .SelectedItems(idxItem)
                If Not Refresh_Device_lv12(Nothing, lvItem2, False) Then
                    Exit For
                End If
            Next
        End With
    End Sub
End Module
