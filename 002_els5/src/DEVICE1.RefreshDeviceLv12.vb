' Refreshes the list-view rows for one device and opens event and history views.
' Refresh_Device_lv12 reads the device's record from quadalin.VDevices and brings the type code
' and serial number to fixed lengths. It sorts the type code into capability flags, then writes
' column texts into the matching items of both lv1 and lv2, adding a live status query and network
' columns for some types. Read_Events shows the event dialog, either in general or for one device
' through Execute_EventX. It then builds a comma-separated list of device numbers from xdevice
' and, if rights allow and xLfdNr has left -1, shows a history form for that list.
Partial Module DEVICE1

    ''' <summary>
    ''' Returns True when ItmLv2 is Nothing or every step succeeds; a failed read, a wrong row count
    ''' or an xError from a helper leaves through Exit Function and returns False, possibly after
    ''' some columns have already been written.
    ''' </summary>
    Public Function Refresh_Device_lv12(ByVal ItmLv1 As System.Windows.Forms.ListViewItem, ByVal ItmLv2 As System.Windows.Forms.ListViewItem, ByVal RefreshTitle As Boolean) As Boolean
        If ItmLv2 Is Nothing Then Return True
        ' Mid$ from position 6 drops the first five characters of the item name; the rest is
        ' parsed as the DeviceNr used in the where clause.
        Dim ID As Integer = valI(Mid$(ItmLv2.Name, 6), False)

        Dim xtable As String, xfields As String
        Dim w As String, x As String, xdata(,) As String
        xtable = "quadalin.VDevices"
        ' The field order fixes the xdata column indexes used below: 1 DeviceNr, 2 DeviceTyp, 3
        ' DT_Beschreibung, 4 DeviceSerienNr, 5 LeserNr, 6 TCP_HostAdresse, 7 TCP_HostPort, 8
        ' Beschreibung, 9 Status, 10 and 11 the last-change fields, 12 MandantNr, 13 DX_C2, 14
        ' Max_Transponder, 15 LineNr, 16 DX_S4.
        xfields = "DeviceNr," &
                  "DeviceTyp," &
                  "DT_Beschreibung," &
                  "DeviceSerienNr," &
                  "LeserNr," &
                  "TCP_HostAdresse," &
                  "TCP_HostPort," &
                  "Beschreibung," &
                  "Status," &
                  "LetzteAenderung_am," &
                  "LetzteAenderung_von," &
                  "MandantNr," &
                  "DX_C2," &
                  "Max_Transponder," &
                  "LineNr," &
                  "DX_S4"
        w = "where DeviceNr=" & ID
        x = ""

        Const anz_Fields As Integer = 16
        Const anz_rows As Integer = 1
        ' Bounds (1,16) let the code index rows and fields from 1; row 0 and column 0 stay unused
        ' here.
        ReDim xdata(anz_rows, anz_Fields)
        Dim Rows As Integer, MoreData As Boolean
        Dim xError As Boolean = False
        Dim readOK As Boolean = ReadXRowsXFields(xtable, xfields, w, x, anz_Fields, anz_rows, xdata, 100, Rows, MoreData, 0, 0)
        ' Exactly one row must come back; an unknown device number or a failed read returns False
        ' without touching the items.
        If Not readOK Or Rows <> 1 Then Exit Function

        ID = valI(xdata(1, 1), False)
        ' DeviceNrLong holds TCP_HostAdresse and deviceCOMGBString holds TCP_HostPort; later an
        ' empty host address skips the DX_S0 check and blanks the IP columns.
        Dim DeviceNrLong As String = xdata(1, 6)
        Dim deviceCOMGBString As String = xdata(1, 7)
        Dim dtyp As String
        ' The type code is passed through str0S with length 2 so it can match the two-character
        ' codes of the Select Case below; the serial number gets the same treatment with length 8.
        If Len(xdata(1, 2)) <> 2 Then
            dtyp = str0S(xdata(1, 2), 2)
        Else
            dtyp = xdata(1, 2)
        End If
        Dim DeviceSerienNr As String
        If Len(xdata(1, 4)) <> 8 Then
            DeviceSerienNr = str0S(xdata(1, 4), 8)
        Else
            DeviceSerienNr = xdata(1, 4)
        End If

        Dim groupix As String
        If dtyp = "2D" Then
            groupix = using1S("RF2D-#", ID)
        ElseIf dtyp = "6D" Then
            groupix = using1S("RF6D-#", ID)
        Else
            groupix = using2S("D-#-#", dtyp, ID)
        End If


        ' Joins type code and serial number with a dot; this text is shown only to DBA users in
        ' the dsnr column.
        Dim ELSNr As String = using2S("#.#", dtyp, DeviceSerienNr)

        Dim isRDT As Boolean = False, needsTransponder As Boolean = False, needsLeser As Boolean = False
        Dim isFernbedienung As Boolean = False, isZutritt As Boolean = False, isExtern As Boolean = False
        Dim xdtyp As String = ""
        ' The flags steer later choices: needsLeser or isZutritt can change the status text, while
        ' isRDT, needsTransponder, isExtern, or isFernbedienung without needsLeser suppress the
        ' live status query. Codes not listed leave every flag False.
        Select Case dtyp
            Case "04", "05", "06", "07", "08"
                isRDT = True
            Case "09"
                isRDT = True
            Case "0E", "31", "33", "35", "FF"
                needsTransponder = True
            Case "24", "63"
                needsTransponder = True
            Case "0A", "0B"
                needsTransponder = True : needsLeser = True
            Case "11", "12", "13", "14", "15", "16"
                needsLeser = True
            Case "18"
                needsLeser = True
            Case "21"
                isFernbedienung = True : isZutritt = True
            Case "22"
                isFernbedienung = True : needsLeser = True
            Case "32", "34", "36", "3C", "3E", "3F"
                needsLeser = True
            Case "40", "41", "49", "4D"
                isFernbedienung = True : isZutritt = True
            Case "42"
                ' Type "42" takes its flags from a subtype read with Get_DeviceOtherData; the
                ' subtype's description from xDeviceTypen is merged into DT_Beschreibung, and any
                ' subtype not listed falls back to remote plus access. Unlike the top-level cases,
                ' subtypes "26", "48", "28" and "29" do not set isZutritt.
                If Not Get_DeviceOtherData(ID, 300, "DeviceTyp", xdtyp, "") Then Exit Function
                Dim xd As Integer = valHexStrI(xdtyp)
                Dim devtxt As String = xDeviceTypen(xd)
                xdata(1, 3) = Format2(devtxt, xdata(1, 3))
                Select Case xdtyp
                    Case "21"
                        isFernbedienung = True : isZutritt = True
                    Case "22"
                        isFernbedienung = True : needsLeser = True
                    Case "26"
                        isFernbedienung = True : needsLeser = True : isExtern = True
                    Case "36"
                        needsLeser = True
                    Case "47", "4B", "4F"
                        isFernbedienung = True : needsLeser = True
                    Case "48", "28", "29"
                        isFernbedienung = True : needsLeser = True : isExtern = True
                    Case Else
                        isFernbedienung = True : isZutritt = True
                End Select

            Case "47", "4B", "4F"
                isFernbedienung = True : needsLeser = True
            Case "26", "2E", "2F", "48", "28", "29"
                isFernbedienung = True : needsLeser = True : isZutritt = True : isExtern = True
            Case "2D", "6D"
                isFernbedienung = True : isZutritt = True : isExtern = True
            Case "50", "53", "58", "5C", "62", "71"
                isFernbedienung = True : needsLeser = True : isZutritt = True : isExtern = True
        End Select


        Dim idstatus As String

        ' Status "1" shows LG(249); otherwise LG(248), except that a reader or access device on a
        ' multi-line or single-line system with LineNr "0" shows the dotted placeholder.
        If xdata(1, 9) = "1" Then
            idstatus = LG(249)
        Else
            If (needsLeser Or isZutritt) And (LINE1.MultiLine Or LINE1.SingleLine) Then
                If xdata(1, 15) = "0" Then
                    idstatus = ".........."
                Else
                    idstatus = LG(248)
                End If
            Else
                idstatus = LG(248)
            End If
        End If

        lv12_SetColumnText("desc", xdata(1, 8), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        If RefreshTitle Then els5F.lblTitle.Text = ItmLv2.Text

        ' MandantNr "0" draws both items in QBColor(1), any other value in QBColor(0).
        If xdata(1, 12) = "0" Then
            lv12_SetItemForeColor(QBColor(1), ItmLv1, ItmLv2)
        Else
            lv12_SetItemForeColor(QBColor(0), ItmLv1, ItmLv2)
        End If
        ' Check_XL gets type, description and Max_Transponder; its result is combined with the
        ' part of DX_C2 that SplitField picks for this type.
        xdata(1, 3) = Check_XL(dtyp, xdata(1, 3), xdata(1, 14))
        lv12_SetColumnText("dtyp", Format2(xdata(1, 3), SplitField(xdata(1, 13), dtyp)), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("d_id", xdata(1, 1), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        If UserIsDBA Then lv12_SetColumnText("dsnr", ELSNr, els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)

        If PRO_TRSMODE_INTELLIGENT Then
            If dtyp = "FF" Then
                ' The b_id column is written only for type "FF" in intelligent transponder mode: a
                ' DX_S4 of 0 shows three blanks, any other value goes through strSpace with width
                ' 3. Only xError from AreaHasValidGroupID is acted on.
                Dim b_id As Integer = valI(xdata(1, 16), False)
                readOK = AreaHasValidGroupID(ID, xError)
                If xError Then Exit Function
                Dim BIdText As String
                If b_id = 0 Then BIdText = "   " Else BIdText = strSpace(b_id, 3)
                lv12_SetColumnText("b_id", BIdText, els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
            End If
        End If
        lv12_SetColumnText("lesr", strSpaceS(xdata(1, 5), LeserNrLen), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        If ShowMandant Then lv12_SetColumnText("mndt", xdata(1, 12), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("stat", idstatus, els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)

        Dim cidx As Integer
        ' The door and sabotage columns start as placeholders; cidx, the door column's index,
        ' tells whether a live status can be written.
        cidx = lv12_SetColumnText("door", "..........", els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("sabo", "..........", els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)

        lv12_SetColumnText("g_am", DateTimeDbToSort(xdata(1, 10)), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("gvon", xdata(1, 11), els5F.lv1, els5F.lv2, ItmLv1, ItmLv2)

        If cidx > 0 Then
            ' Example: type "22" sets isFernbedienung and needsLeser, so the query runs when
            ' Status is "1"; type "21" sets isFernbedienung without needsLeser and is skipped.
            If xdata(1, 9) = "1" AndAlso Not (isRDT Or needsTransponder Or (isFernbedienung And Not needsLeser) Or isExtern) Then
                If ELSLINE_ONLINE2 Then
                    idstatus = Get_OnlineStat(ID, xError)
                    If xError Then Exit Function
                Else
                    ' Send_DomCom is asked for a status with "R" unless the device has a host
                    ' address, DX_S0 is "2" or "4" and DX_C3 is not exactly 46 characters long; in
                    ' that case LG(351) is shown.
                    Dim action As Boolean = True
                    If DeviceNrLong <> "" Then
                        ' w still reads "where DeviceNr=" & ID and is reused against
                        ' quadalin.Devices.
                        Dim dxS0 As String = Get_Field("quadalin.Devices", "DX_S0", w, xError, False)
                        If xError Then Exit Function
                        If dxS0 = "2" Or dxS0 = "4" Then
                            Dim dxC3 As String = Get_Field("quadalin.Devices", "DX_C3", w, xError, False)
                            If xError Then Exit Function
                            action = Len(dxC3) = 46
                        End If
                    End If

                    If action Then
                        Send_DomCom(DeviceNrLong, deviceCOMGBString, dtyp, DeviceSerienNr, ItmLv2.Text, "R", -1, 0, False, idstatus)
                    Else
                        idstatus = LG(351)
                    End If

                End If

                Set_DevStat(dtyp, ID, idstatus, ItmLv2, cidx)
            End If

        End If

        ' For types "2D" and "6D" a second read of DX_I1 and DX_I2 reuses the same where clause;
        ' the ReDim discards the first record, which is no longer needed.
        If dtyp = "2D" OrElse dtyp = "6D" Then
            Dim xfieldsX As String
            xfieldsX = "DX_I1,DX_I2"

            Const X_anz_Fields As Integer = 2
            Const X_anz_rows As Integer = 1
            ReDim xdata(X_anz_rows, X_anz_Fields)
            readOK = ReadXRowsXFields(xtable, xfieldsX, w, x, X_anz_Fields, X_anz_rows, xdata, 100, Rows, MoreData, 0, 0)
            If Not readOK Or Rows <> 1 Then Exit Function
            Dim ipADR As String, ipGAT As String
            If DeviceNrLong = "" Then
                ipADR = "" : ipGAT = ""
            Else
                With New IP_FCT
                    ' Both values are parsed as integers and turned into IP address text; these
                    ' columns and the gbis device count exist only on lv2, so lv1 and ItmLv1 are
                    ' passed as Nothing.
                    ipADR = .LongToIP(valI(xdata(1, 1), False))
                    ipGAT = .LongToIP(valI(xdata(1, 2), False))
                End With
            End If
            lv12_SetColumnText("ip_a", DeviceNrLong, Nothing, els5F.lv2, Nothing, ItmLv2)
            lv12_SetColumnText("ip_m", ipADR, Nothing, els5F.lv2, Nothing, ItmLv2)
            lv12_SetColumnText("ip_g", ipGAT, Nothing, els5F.lv2, Nothing, ItmLv2)

            Dim L_Anzahl As Integer
            L_Anzahl = AcmRFNM.Get_AcmRFNM_DeviceCount(ID, xError)
            If xError Then Exit Function
            lv12_SetColumnText("gbis", CStr(L_Anzahl), Nothing, els5F.lv2, Nothing, ItmLv2)

        End If

        Return True

    End Function

    Public Sub Read_Events(Optional ByVal DeviceNrX As String = "")
        ' xLfdNr is reset so that the history form below opens only if it is no longer -1 after
        ' the event call.
        xLfdNr = -1
        If searchF_loaded Then searchF.Unload()
        If historyFX_loaded(0) Then historyFX(0).Close()
        If DeviceNrX = "" Then
            Execute_Event()
        Else
            Execute_EventX(DeviceNrX)
        End If

        ' Errors are ignored while joining xdevice entries from index 1; for devices 3 and 7 xList
        ' becomes "3,7", and an error while reading xdevice leaves xList partial or empty.
        On Error Resume Next
        Dim xList As String = ""
        Dim idx As Integer
        For idx = 1 To UBound(xdevice)
            If xList = "" Then
                xList = xdevice(idx).DeviceNr
            Else
                xList = xList & "," & xdevice(idx).DeviceNr
            End If
        Next idx
        On Error GoTo 0

        If xLfdNr <> -1 Then
            ' Both history rights must be ACCESS_ALL; an open second history form is closed and
            ' replaced by a new one bound to xList.
            If ZUGRIFFSRECHT(ZGR_HISTORY) = ACCESS_ALL Then
                If ZUGRIFFSRECHT(ZGR_HISTORY_ZUTRITT) = ACCESS_ALL Then
                    If historyFX_loaded(1) Then historyFX(1).Close()
                    historyFX(1) = New historyF
                    historyFX(1).Tag = "1"
                    historyFX(1).HelpContextID = 6210
                    historyFX(1).DeviceList = xList
                    historyFX(1).Show()
                End If
            End If
        End If

    End Sub

    Private Sub Execute_EventX(ByVal DeviceNrX As String)
        Dim vg As String = DeviceNrX
        ' The device number reaches eventF through its Tag before the modal dialog opens.
        eventF.Tag = vg
        If ConnectAsQuadalin() Then
            eventF.ShowDialog()
            pause(100)
            eventF.Unload()
        End If

        ' Runs whether or not the connection succeeded.
        DisconnectQuadalin()
    End Sub

End Module
