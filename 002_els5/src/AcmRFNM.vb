' Fills the two list views for RF NetManager devices of one device type, and turns the main
' window's edit commands into actions for the "2D" and "6D" variants. Get_RFNM_lv12 sets the title
' and both column layouts and counts the matching devices. It then reads them in one query and
' adds a short item to lv1 and a detailed item to lv2 for each device. The two Handle_RFNM subs
' share that path: refresh reloads through Get_RFNM_lv12, while change and connect read the device
' number from character 6 of the selected lv2 key. The helper functions look up devices by number
' or host address and delete the per-reader extra rows of a device.
Option Explicit On 
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports cyvilor
Module AcmRFNM
    '############################################
    Public Function Get_RFNM_lv12(ByVal lv1 As ctrl_lv, _
                                ByVal lv2 As ctrl_lv, _
                                ByVal DeviceTyp2 As String, _
                                ByVal DeviceNrX As Integer, _
                                ByVal IsRefresh As Boolean) As Boolean
        '-------------------------------------------------------------------------------
        Dim RowsRead As Integer
        Dim li As ListViewItem
        Dim Found As Boolean
        ' Holds the lv2 item whose device number equals DeviceNrX; it is selected and scrolled
        ' into view only after the loop, once every row exists.
        Dim li_found As ListViewItem = Nothing
        Dim Found_Selected As Boolean
        Dim DbError As Boolean
        Dim iFctRFNM As New IP_FCT

        els5F.lv2_ClearTitle(True)

        ' Only the exact string "2D" picks the first tag and title; every other value, "6D"
        ' included, gets the second set.
        If DeviceTyp2 = "2D" Then

            lv2.Tag = "Key_RFNM"
            els5F.lblTitle.Text = USINGX.Using1s(LG(545), "ELS ACM RF NetManager V7/V8") & " ..."
            Last_Edit = UCase("ELS ACM RF NetManager V7/V8")

        Else

            lv2.Tag = "Key_RFNM_6D"
            els5F.lblTitle.Text = USINGX.Using1s(LG(545), "ENiQ ACM RF NetManager") & " ..."
            Last_Edit = UCase("ENiQ ACM RF NetManager")

        End If

        ' Keeps the finished title and shows the upper-case edit name in the first status-bar
        ' panel.
        Last_EditTitle = els5F.lblTitle.Text
        els5F.sb2.Items(0).Text = Last_Edit
        els5F.HelpContextID = 0

        'set listview column ===================================================
        With els5F.lvCol
            ' lvCol is a scratch header list that is cleared, filled and copied into a target list
            ' view; it is reused for lv2 below, so each copy must happen before the next Clear.
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(255), 140) 'Beschreibung
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(226), 150, HorizontalAlignment.Center) 'Leser-Seriennr
            .SetColumnTag("lesr")
            .FitColumnWidth0(0, 140)
        End With

        TVLV_FCT.CopyColumnHeaders(els5F.lvCol, lv1)

        'read data -------------------------------------------------------------------
        Dim a_data(,) As String
        Dim fields As String
        Dim where As String
        Dim order As String
        Dim DeviceNr As Integer
        Dim DeviceTyp As String
        Dim DeviceSNr As String
        Dim Desc As String
        Dim LineNr As Integer
        Dim LeserNr As String
        Dim LeserSNr As String
        Dim Status As Integer
        Dim LastEdit_Am As String
        Dim LastEdit_Von As String
        Dim MxNr As Integer
        Dim Idx As Integer
        Dim Liste As String
        Dim ip_a As String
        Dim ip_m As String
        Dim DevKey As String
        Dim sDevN As String
        Dim rfnm_rowcount As Integer

        ' lv2 layout; the Mandant column exists only when ShowMandant is True, and the loop adds
        ' its value under the same condition so every sub-item stays under its header.
        With els5F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(255), 140) 'Beschreibung
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(169), 60, HorizontalAlignment.Center)
            .SetColumnTag("d_id")
            .ColumnHeaders.Add(LG(290), 96)
            .SetColumnTag("dsnr")
            .ColumnHeaders.Add(LG(209), 96)
            .SetColumnTag("ip_a")
            .ColumnHeaders.Add(LG(1301), 96)
            .SetColumnTag("ip_m")
            .ColumnHeaders.Add(LG(1302), 96)
            .SetColumnTag("ip_g")
            .ColumnHeaders.Add(LG(67), 56, HorizontalAlignment.Center)
            .SetColumnTag("gbis")
            If ShowMandant = True Then
                .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(LG(150), 103)
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), 113)
            .SetColumnTag("gvon")
            .FitColumnWidth0(0, 140)
        End With

        TVLV_FCT.CopyColumnHeaders(els5F.lvCol, lv2)

        'zuerst die Leser lesen die dem RFNM zugeordnet sind 
        fields = "count(*)"
        ' The same filter serves the count and the full read, so both see only devices of the
        ' requested type.
        where = "where DeviceTyp=" & AddHk(DeviceTyp2)
        order = ""
        Dim FldCount As Integer = 1
        Dim RowCount As Integer = 1
        ' a_data is used 1-based: a single row and field receives the count, read back from
        ' a_data(1, 1).
        ReDim a_data(RowCount, FldCount)
        CheckMandant = True
        ' If the count read fails, the function returns False; both lists keep their new headers
        ' but get no rows.
        If ReadXRowsXFields("quadalin.Devices", fields, where, order, FldCount, _
                            RowCount, a_data, 100, RowsRead, Found, 0, 0) = False Then
            a_data = Nothing
            Found = False
            Get_RFNM_lv12 = Found
            Exit Function
        End If

        ' The count sizes the full read; with 3 matching devices a_data becomes (3, 13).
        RowCount = valI(a_data(1, 1)) 'count DeviceNr

        ' No devices counts as success: True is returned with empty lists and nothing is
        ' reselected.
        If RowCount = 0 Then
            a_data = Nothing
            Get_RFNM_lv12 = True
            Exit Function
        End If

        ' The 13 fields map by position to a_data columns 1 to 13 in the loop, so adding a field
        ' means changing FldCount and the indexes together.
        fields = "DeviceNr,DeviceTyp,DeviceSerienNr,Beschreibung,LineNr," & _
                 "TCP_HostAdresse,DX_I1,DX_I2,Status,LetzteAenderung_am," & _
                 "LetzteAenderung_von,MandantNr,LeserNr"
        ' Sorting by MandantNr first groups the rows by mandant, then by type and description.
        order = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        FldCount = 13
        ReDim a_data(RowCount, FldCount)
        CheckMandant = True
        If ReadXRowsXFields("quadalin.VDevices", fields, where, order, FldCount, _
                            RowCount, a_data, 100, RowsRead, Found, 0, 0) = False Then
            a_data = Nothing
            Found = False
            Get_RFNM_lv12 = Found
            Exit Function
        End If

        ' The loop runs to RowsRead, the number of rows actually returned, not to the counted
        ' RowCount.
        For Idx = 1 To RowsRead

            DeviceNr = valI(a_data(Idx, 1))
            DeviceTyp = a_data(Idx, 2)
            DeviceSNr = a_data(Idx, 3)
            Desc = a_data(Idx, 4)
            LineNr = valI(a_data(Idx, 5))
            ' The TCP host address goes into the lv2 IP column; with no host address, the two DX_I
            ' columns are left blank instead of being converted by LongToIP.
            LeserSNr = a_data(Idx, 6)
            If LeserSNr = "" Then
                ip_a = ""
                ip_m = ""
            Else
                ip_a = iFctRFNM.LongToIP(valI(a_data(Idx, 7)))
                ip_m = iFctRFNM.LongToIP(valI(a_data(Idx, 8)))
            End If
            Status = valI(a_data(Idx, 9))
            LastEdit_Am = a_data(Idx, 10)
            LastEdit_Von = a_data(Idx, 11)
            MxNr = valI(a_data(Idx, 12))
            LeserNr = a_data(Idx, 13)

            ' lv1 key; device 12 gives "tvlv-rfnm_12".
            DevKey = "tvlv-rfnm_" & DeviceNr

            'with lv1 ========================================================================
            lv1.ListItems.Add(DevKey, Desc, ICON_ACM_RFNM).SubItems.Add(LeserNr)

            ' lv2 key; for type "2D" and device 12 this yields "RF2D-12". The handlers read the
            ' number back with Mid(key, 6), which depends on the type part having two characters.
            sDevN = Using2s("RF#-#", DeviceTyp2, DeviceNr)
            ' Type and serial number joined with a dot for the serial-number column.
            Liste = Using2s("#.#", DeviceTyp, DeviceSNr)

            'with lv2 ========================================================================
            li = lv2.ListItems.Add(sDevN, Desc, ICON_ACM_RFNM)

            li.SubItems.Add(DeviceNr)
            li.SubItems.Add(Liste)
            li.SubItems.Add(LeserSNr)
            li.SubItems.Add(ip_a)
            li.SubItems.Add(ip_m)
            ' Number of other devices that share this device's host address. A database error
            ' leaves the function at once with its default False, and the lists stay partly
            ' filled.
            rfnm_rowcount = Get_AcmRFNM_DeviceCount(DeviceNr, DbError)
            If DbError Then Exit Function
            li.SubItems.Add(rfnm_rowcount)
            If ShowMandant = True Then
                li.SubItems.Add(MxNr)
            End If

            li.SubItems.Add(DateTimeDbToSort(LastEdit_Am))
            li.SubItems.Add(LastEdit_Von)

            ' Compares the raw device-number text with DeviceNrX; a value of -1 from refresh
            ' matches no row. If several rows matched, the last one would win.
            If a_data(Idx, 1) = CStr(DeviceNrX) Then
                li_found = li
                Found_Selected = True
            End If

        Next Idx

        ' Selects the remembered item and runs lv2's click handling for it, so the selection
        ' behaves as if the user had clicked it.
        If Found_Selected = True Then
            li_found.EnsureVisible()
            li_found.Selected = True
            lv2.DoClick(True)
            li_found = Nothing
        End If

        a_data = Nothing
        li = Nothing
        Found = True
        Get_RFNM_lv12 = Found

    End Function


    ''' <summary>
    ''' Carries out one edit command for the "2D" type. IdxMode is matched against AcmMode and a few
    ''' bare numbers; cases 2, 3 and 4 do nothing and jump to ex.
    ''' </summary>
    Public Sub Handle_RFNM_2D(ByVal tv1 As ctrl_tv, _
                              ByVal lv1 As ctrl_lv, _
                              ByVal lv2 As ctrl_lv, _
                              ByVal IdxMode As Integer)

        Dim Dummy As String
        Dim LesernName As String
        Dim DeviceTyp As String
        Dim DeviceNr As Integer
        Dim DbError As Boolean

        Select Case IdxMode

            Case Enums.AcmMode.AddNewAcmDevice 'add
                'insert leser in domdb only
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_INSERT) = False Then GoTo ex ' insert

                ' The type is passed already quoted; after a successful insert, the lines below
                ' read the new device from the shared ELS_5.Device record.
                Dummy = AddHk("2D")
                If DEVICE1.Insert_Device("", Dummy) = False Then GoTo ex 'insert ACM-Leser
                LesernName = DEVICE1.Get_LeserName50(ELS_5.Device.DeviceNr)

                ' Any answer other than Yes stops here, and the device inserted above stays in the
                ' database.
                Dummy = Using1s(LG(1185), LesernName) & ".?"
                If MsgBox1(Dummy, 36, "") <> vbYes Then
                    GoTo ex
                End If
                Dim DeviceTyp_t As String = ELS_5.Device.DeviceTyp.Value
                Dim DeviceTyp2_t As String = ELS_5.Device.DeviceTyp2.Value

                ' In this variant a failed authentication only shows a message, and the shared-key
                ' step still runs.
                If RFSTICK1.Handle_RF_DeviceAuthentication(DeviceTyp_t, DeviceTyp2_t, _
                                                           Device.DeviceSNr.Value, Device.DeviceDesc, False) = False Then
                    MsgBox1(LG(1189), vbExclamation, "")
                End If

                Dim SharedKeyFlag As Boolean
                DOMCOM1.PRO_SetSharedKey("", "", "", SharedKeyFlag, False, False)

            Case Enums.AcmMode.ChangeAcmDeviceData 'update 1
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_SELECT) = False Then GoTo ex ' update

                ' An empty key means nothing is selected (a beep); "multiselect" means more than
                ' one row is selected, which change does not support.
                Dim key As String = SelectedKey
                If key = "" Then BeepZ() : GoTo ex
                If key = "multiselect" Then MsgBox1(LG(153), vbInformation, "") : GoTo ex

                deviceF.Tag = "update"
                ' Mid(key, 6) drops the five-character prefix, so "RF2D-12" gives 12. Type, second
                ' type, line and buzzer state are loaded into the shared Device record before the
                ' dialog opens; any database error stops before it appears.
                Device.DeviceNr = valI(Mid(SelectedKey, 6))
                Device.DeviceTyp.Value = DEVICE1.Get_DeviceTyp(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex
                Device.DeviceTyp2.Value = DEVICE1.Get_DeviceTyp2(Device.DeviceNr, Device.DeviceTyp.Value, DbError)
                If DbError = True Then GoTo ex
                Device.LineNr = LINE1.Get_LineNr(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex
                Device.BuzzerOn = LINE1.Get_BuzzerActive(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex

                deviceF.ShowDialog()
                pause(100)

            Case 3  'delete
                GoTo ex


            Case Enums.AcmMode.DeleteAcmDevice 'delete
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_DELETE) = False Then GoTo ex ' delete

                DEVICE1.Delete_Devices_lv2(tv1, lv1, lv2)

            Case Enums.AcmMode.RefreshList 'refresh
                ' Refresh reselects the current device, unless lv2 holds a selected item that is
                ' no longer marked Selected; then -1 is passed so no row matches.
                DeviceNr = valI(Mid(SelectedKey, 6))
                If lv2.SelectedItem IsNot Nothing Then
                    If lv2.SelectedItem.Selected = False Then
                        DeviceNr = -1
                    End If
                End If
                ' Get_RFNM_lv12 uses the 2D layout only for "2D".
                DeviceTyp = "2D"
                Get_RFNM_lv12(lv1, lv2, DeviceTyp, DeviceNr, True)

            Case Enums.AcmMode.Connect 'live-data
                ' Connect jumps to label 2 below, past the Exit Sub.
                GoTo 2

            Case 2  'det-data
                GoTo ex

            Case 4
                GoTo ex

        End Select
        Exit Sub
2:
        ' Beeps and stops when no lv2 item is selected or ELSLINE_ONLINE2 is False.
        If lv2.SelectedItem Is Nothing Or ELSLINE_ONLINE2 = False Then
            BeepZ()
            Exit Sub
        End If

        ' The device-number text goes to the direct-connect form through its Tag; the main window
        ' is hidden while that form is shown non-modally.
        Dim DeviceNr3 As String = Mid(lv2.SelectedItem.Name, 6)
        directconnectF.Tag = DeviceNr3
        els5F.Visible = False
        directconnectF.Show()
ex:
    End Sub
    ''' <summary>
    ''' Same command handling as Handle_RFNM_2D but for type "6D", except that a failed
    ''' authentication ends the sub before the shared-key step.
    ''' </summary>
    Public Sub Handle_RFNM_6D(ByVal tv1 As ctrl_tv, _
                                 ByVal lv1 As ctrl_lv, _
                                 ByVal lv2 As ctrl_lv, _
                                 ByVal IdxMode As Integer)

        Dim Dummy As String
        Dim LesernName As String
        Dim DeviceTyp As String
        Dim DeviceNr As Integer
        Dim DbError As Boolean

        Select Case IdxMode

            Case Enums.AcmMode.AddNewAcmDevice 'add
                'insert leser in domdb only
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_INSERT) = False Then GoTo ex ' insert

                Dummy = AddHk("6D")
                If DEVICE1.Insert_Device("", Dummy) = False Then GoTo ex 'insert ACM-Leser
                LesernName = DEVICE1.Get_LeserName50(ELS_5.Device.DeviceNr)

                Dummy = Using1s(LG(1185), LesernName) & ".?"
                If MsgBox1(Dummy, 36, "") <> vbYes Then
                    GoTo ex
                End If

                Dim DeviceTyp_t As String = ELS_5.Device.DeviceTyp.Value
                Dim DeviceTyp2_t As String = ELS_5.Device.DeviceTyp2.Value

                If RFSTICK1.Handle_RF_DeviceAuthentication(DeviceTyp_t, DeviceTyp2_t, _
                                                           Device.DeviceSNr.Value, Device.DeviceDesc, False) = False Then
                    MsgBox1(LG(1189), vbExclamation, "")
                    ' Here the shared key is not set after an authentication failure.
                    Exit Sub
                End If

                Dim SharedKeyFlag As Boolean
                DOMCOM1.PRO_SetSharedKey("", "", "", SharedKeyFlag, False, False)

            Case Enums.AcmMode.ChangeAcmDeviceData 'update 1
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_SELECT) = False Then GoTo ex ' update

                Dim key As String = SelectedKey
                If key = "" Then BeepZ() : GoTo ex
                If key = "multiselect" Then MsgBox1(LG(153), vbInformation, "") : GoTo ex

                deviceF.Tag = "update"
                Device.DeviceNr = valI(Mid(SelectedKey, 6))
                Device.DeviceTyp.Value = DEVICE1.Get_DeviceTyp(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex
                Device.DeviceTyp2.Value = DEVICE1.Get_DeviceTyp2(Device.DeviceNr, Device.DeviceTyp.Value, DbError)
                If DbError = True Then GoTo ex
                Device.LineNr = LINE1.Get_LineNr(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex
                Device.BuzzerOn = LINE1.Get_BuzzerActive(Device.DeviceNr, DbError)
                If DbError = True Then GoTo ex

                deviceF.ShowDialog()
                pause(100)

            Case 3  'delete
                GoTo ex


            Case Enums.AcmMode.DeleteAcmDevice 'delete
                If USER1.Check_Access(MODULS.RFNetManager, ACCESS_DELETE) = False Then GoTo ex ' delete

                DEVICE1.Delete_Devices_lv2(tv1, lv1, lv2)

            Case Enums.AcmMode.RefreshList 'refresh
                DeviceNr = valI(Mid(SelectedKey, 6))
                If lv2.SelectedItem IsNot Nothing Then
                    If lv2.SelectedItem.Selected = False Then
                        DeviceNr = -1
                    End If
                End If
                DeviceTyp = "6D"
                Get_RFNM_lv12(lv1, lv2, DeviceTyp, DeviceNr, True)

            Case Enums.AcmMode.Connect 'live-data
                GoTo 2

            Case 2  'det-data
                GoTo ex


            Case 4
                GoTo ex

        End Select
        Exit Sub
2:
        If lv2.SelectedItem Is Nothing Or ELSLINE_ONLINE2 = False Then
            BeepZ()
            Exit Sub
        End If
        Dim DeviceNr3 As String = Mid(lv2.SelectedItem.Name, 6)
        directconnectF.Tag = DeviceNr3
        els5F.Visible = False
        directconnectF.Show()
ex:
    End Sub

    '############################################
    Public Function Get_AcmRFNM_DeviceCountX(ByVal DeviceNr As Integer, _
                                     ByRef DbError As Boolean) As Integer

        ' Counts other devices on the same host address that have DX_C3 set. For example, if
        ' device 12 shares its host with three devices and two of them have DX_C3, the result is
        ' 2.
        Dim Count As Integer
        Dim where As String
        Dim ipaddr As String

        ipaddr = Get_Field("quadalin.Devices", "TCP_HostAdresse", _
                           "where DeviceNr=" & DeviceNr, DbError, False)

        ' No host address, or a failed lookup, gives 0; DbError keeps the lookup's result for the
        ' caller.
        If ipaddr = "" OrElse DbError = True Then
            Get_AcmRFNM_DeviceCountX = 0
        Else

            where = "where TCP_HostAdresse=" & AddHk(ipaddr)
            where &= " and not (DX_C3 is NULL)"
            where &= Using1I(" and not (DeviceNr=#)", DeviceNr)
            Count = Get_Count("quadalin.Devices", where, 0, DbError)
            Get_AcmRFNM_DeviceCountX = Count

        End If

    End Function

    Public Function Get_AcmRFNM_DeviceCount(ByVal DeviceNr As Integer, _
                                     ByRef DbError As Boolean) As Integer
        '* search for rows

        Dim Count As Integer
        ' Same as Get_AcmRFNM_DeviceCountX but without the DX_C3 condition; in the example there,
        ' the result would be 3. Get_RFNM_lv12 uses it for its count column and stops on DbError.
        Dim where As String
        Dim ipaddr As String

        ipaddr = Get_Field("quadalin.Devices", "TCP_HostAdresse", _
                           "where DeviceNr=" & DeviceNr, DbError, False)

        If ipaddr = "" OrElse DbError = True Then
            Get_AcmRFNM_DeviceCount = 0
        Else

            where = "where TCP_HostAdresse=" & AddHk(ipaddr)
            where &= Using1I(" and not (DeviceNr=#)", DeviceNr)
            Count = Get_Count("quadalin.Devices", where, 0, DbError)
            Get_AcmRFNM_DeviceCount = Count

        End If

    End Function

    '############################################
    Public Function Get_AcmRFNM_DeviceSNr(ByVal RFNMTyp2 As String, _
                                     ByVal IPAddr As String, _
                                     ByRef DbError As Boolean) As String
        '* search for rows

        Dim DeviceSNr As String

        ' Single quotes in both values are doubled before they go between quotes in the filter; an
        ' empty result or an error both give "".
        DeviceSNr = Get_Field("quadalin.Devices", "DeviceSerienNr", _
                              Using2s("where DeviceTyp='#' and TCP_HostAdresse='#'", _
                                      Replace(RFNMTyp2, "'", "''"), Replace(IPAddr, "'", "''")), DbError, False)

        If DeviceSNr = "" OrElse DbError = True Then
            Get_AcmRFNM_DeviceSNr = ""
        Else
            Get_AcmRFNM_DeviceSNr = DeviceSNr
        End If

    End Function

    '############################################
    Public Function Get_AcmRFNM_DeviceNr(ByVal RFNMTyp2 As String, _
                                     ByVal IPAddr As String, _
                                     ByRef DbError As Boolean) As Integer
        '* search for rows

        Dim DeviceNr As String

        ' The number comes back as text and is converted with valI; 0 means not found or an error.
        DeviceNr = Get_Field("quadalin.Devices", "DeviceNr", _
                              Using2s("where DeviceTyp='#' and TCP_HostAdresse='#'", _
                                      Replace(RFNMTyp2, "'", "''"), Replace(IPAddr, "'", "''")), DbError, False)

        If DeviceNr = "" OrElse DbError = True Then
            Get_AcmRFNM_DeviceNr = 0
        Else
            Get_AcmRFNM_DeviceNr = valI(DeviceNr)
        End If

    End Function


    '############################################
    Public Function Get_AcmRFNM_Description(ByVal DeviceNr As Integer, _
                                            ByRef DbError As Boolean) As String
        '* search for rows

        Dim DeviceDesc As String

        ' An empty description is returned as it is; only DbError forces the "" result.
        DeviceDesc = Get_Field("quadalin.Devices", "Beschreibung", _
                          "where DeviceNr=" & DeviceNr, DbError, False)

        If DbError = True Then 'not found
            Get_AcmRFNM_Description = ""
        Else
            Get_AcmRFNM_Description = DeviceDesc
        End If

    End Function

    '############################################
    Public Function Delete_LeserIdx8(ByVal DeviceTyp As String, ByVal DeviceSNr As String) As Boolean
        '############################################
        '* delete leser in device_otherdata for RFNM
        Dim Where As String
        Dim Command As String
        Dim rowcount As Integer
        Dim DbError As Boolean
        Dim ExecError As Boolean

        ' Targets the Device_OtherData rows of reader indexes 1 to 8 for the given type and serial
        ' number, with quotes doubled as in the lookups above.
        Where = Using2s("where DeviceTyp='#' and DeviceSerienNr='#'", _
                        Replace(DeviceTyp, "'", "''"), Replace(DeviceSNr, "'", "''"))
        Where &= " and LeserIdx in (1,2,3,4,5,6,7,8)"
        ' Counts first so that no delete statement runs when nothing matches; a count error
        ' returns False, and zero rows return True.
        rowcount = Get_Count("quadalin.Device_OtherData", Where, 0, DbError)

        If DbError = True Then
            Delete_LeserIdx8 = False
            Exit Function
        End If

        If rowcount > 0 Then
            ' Builds "delete from quadalin.Device_OtherData " followed by the same filter that was
            ' counted.
            Command = Using1s("delete from # ", "quadalin.Device_OtherData") & Where

            If SQL_ExecDeleteStatement("quadalin.Device_OtherData", "", "", Command, 0, ExecError, "", -1, True) = False Then
                Return False
            End If
        End If

        Delete_LeserIdx8 = True

    End Function


    '############################################
End Module

''' <summary>
''' Edit commands of the main window as the RF NetManager branch receives them.
''' </summary>
Module Enums
    ''' <summary>
    ''' Values that IdxMode is compared against; the gaps 2, 3 and 4 appear as bare numbers in the
    ''' handlers' Select Case.
    ''' </summary>
    Enum AcmMode
        AddNewAcmDevice = 0
        ChangeAcmDeviceData = 1
        DeleteAcmDevice = 5
        RefreshList = 6
        Connect = 7
    End Enum
End Module

''' <summary>
''' Access entries of the program parts; the RF NetManager is a device.
''' </summary>
Enum MODULS
    RFNetManager = USER1.ZGR_GERAETE
End Enum
